<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSOSChooseModel
	Inherits TMOSOSForm

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.gridModels = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.ModelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.panFormBtns.SuspendLayout()
		CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'panFormBtns
		'
		Me.panFormBtns.Location = New System.Drawing.Point(0, 600)
		Me.panFormBtns.Size = New System.Drawing.Size(355, 29)
		'
		'tspLeft
		'
		Me.tspLeft.Size = New System.Drawing.Size(0, 629)
		'
		'tspBottom
		'
		Me.tspBottom.Location = New System.Drawing.Point(0, 629)
		Me.tspBottom.Size = New System.Drawing.Size(355, 0)
		'
		'tspRight
		'
		Me.tspRight.Location = New System.Drawing.Point(355, 0)
		Me.tspRight.Size = New System.Drawing.Size(0, 629)
		'
		'tspTop
		'
		Me.tspTop.Size = New System.Drawing.Size(355, 49)
		'
		'gridModels
		'
		Me.gridModels.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
		Me.gridModels.AllowEditing = False
		Me.gridModels.AllowFiltering = True
		Me.gridModels.AutoClipboard = True
		Me.gridModels.AutoGenerateColumns = False
		Me.gridModels.ColumnInfo = "2,1,0,0,0,85,Columns:0{Width:30;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:52;Name:""StringID"";Caption:""Name"";AllowEditing:False;Style:""DataType:Syste" & _
	"m.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
		Me.gridModels.DataSource = Me.ModelBindingSource
		Me.gridModels.Dock = System.Windows.Forms.DockStyle.Fill
		Me.gridModels.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
		Me.gridModels.ExtendLastCol = True
		Me.gridModels.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
		Me.gridModels.Location = New System.Drawing.Point(0, 49)
		Me.gridModels.Name = "gridModels"
		Me.gridModels.Rows.Count = 1
		Me.gridModels.Rows.DefaultSize = 17
		Me.gridModels.ShowCellLabels = True
		Me.gridModels.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
		Me.gridModels.Size = New System.Drawing.Size(355, 551)
		Me.gridModels.TabIndex = 0
		Me.gridModels.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
		'
		'ModelBindingSource
		'
		Me.ModelBindingSource.DataSource = GetType(Model)
		'
		'frmSOSChooseModel
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(355, 651)
		Me.Controls.Add(Me.gridModels)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
		Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
		Me.Name = "frmSOSChooseModel"
		Me.hpMain.SetShowHelp(Me, True)
		Me.Text = "Select A Model"
		Me.Controls.SetChildIndex(Me.tspLeft, 0)
		Me.Controls.SetChildIndex(Me.tspBottom, 0)
		Me.Controls.SetChildIndex(Me.tspRight, 0)
		Me.Controls.SetChildIndex(Me.tspTop, 0)
		Me.Controls.SetChildIndex(Me.panFormBtns, 0)
		Me.Controls.SetChildIndex(Me.gridModels, 0)
		CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.panFormBtns.ResumeLayout(False)
		CType(Me.gridModels, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Protected Friend WithEvents gridModels As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents ModelBindingSource As System.Windows.Forms.BindingSource
End Class
