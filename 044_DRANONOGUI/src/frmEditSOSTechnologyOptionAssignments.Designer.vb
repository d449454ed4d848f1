<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditSOSTechnologyOptionAssignments
    Inherits TMOSOSForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.gridModels = New C1.Win.C1FlexGrid.C1FlexGrid()
		Me.ModelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
		Me.panMain = New System.Windows.Forms.Panel()
		CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.panFormBtns.SuspendLayout()
		CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.panMain.SuspendLayout()
		Me.SuspendLayout()
		'
		'gridModels
		'
		Me.gridModels.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
		Me.gridModels.AllowFiltering = True
		Me.gridModels.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
		Me.gridModels.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.gridModels.AutoClipboard = True
		Me.gridModels.AutoGenerateColumns = False
		Me.gridModels.ColumnInfo = "2,1,1,0,0,85,Columns:0{Width:40;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:150;Name:""StringID"";Caption:""Model Name"";AllowEditing:Fal" &
    "se;Style:""DataType:System.String;TextAlign:LeftCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
		Me.gridModels.DataSource = Me.ModelBindingSource
		Me.gridModels.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
		Me.gridModels.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
		Me.gridModels.Location = New System.Drawing.Point(0, 0)
		Me.gridModels.Name = "gridModels"
		Me.gridModels.Rows.Count = 2
		Me.gridModels.Rows.DefaultSize = 17
		Me.gridModels.ShowCellLabels = True
		Me.gridModels.Rows.Fixed = 2
		Me.gridModels.Size = New System.Drawing.Size(497, 300)
		Me.gridModels.TabIndex = 11
		Me.gridModels.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.System
		'
		'ModelBindingSource
		'
		Me.ModelBindingSource.DataSource = GetType(Model)
		'
		'panMain
		'
		Me.panMain.Controls.Add(Me.gridModels)
		Me.panMain.Dock = System.Windows.Forms.DockStyle.Fill
		Me.panMain.Location = New System.Drawing.Point(0, 49)
		Me.panMain.Name = "panMain"
		Me.panMain.Size = New System.Drawing.Size(500, 300)
		Me.panMain.TabIndex = 12
		'
		'frmEditSOSTechnologyOptionAssignments
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(500, 400)
		Me.Controls.Add(Me.panMain)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
		Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
		Me.MinimumSize = New System.Drawing.Size(500, 350)
		Me.Name = "frmEditSOSTechnologyOptionAssignments"
		Me.hpMain.SetShowHelp(Me, True)
		Me.Text = "Edit Shared Option Assignments"
		Me.Controls.SetChildIndex(Me.tspLeft, 0)
		Me.Controls.SetChildIndex(Me.tspBottom, 0)
		Me.Controls.SetChildIndex(Me.tspRight, 0)
		Me.Controls.SetChildIndex(Me.tspTop, 0)
		Me.Controls.SetChildIndex(Me.panFormBtns, 0)
		Me.Controls.SetChildIndex(Me.panMain, 0)
		CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.panFormBtns.ResumeLayout(False)
		CType(Me.gridModels, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
		Me.panMain.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Protected Friend WithEvents gridModels As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents panMain As System.Windows.Forms.Panel
    Protected Friend WithEvents ModelBindingSource As System.Windows.Forms.BindingSource
End Class
