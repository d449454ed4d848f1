Imports C1.Win.C1FlexGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditEchelonModels
    Inherits DRANONO.GUI.TMOEchelonForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditEchelonModels))
        Me.gridModels = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.ModelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.gridModels, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridModels
        '
        Me.gridModels.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridModels.AllowFiltering = True
        Me.gridModels.AutoClipboard = True
        Me.gridModels.AutoGenerateColumns = False
        Me.gridModels.ColumnInfo = resources.GetString("gridModels.ColumnInfo")
        Me.gridModels.DataSource = Me.ModelBindingSource
        Me.gridModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridModels.EditOptions = CType((((((C1.Win.C1FlexGrid.EditFlags.AutoSearch Or C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick) _
            Or C1.Win.C1FlexGrid.EditFlags.MultiCheck) _
            Or C1.Win.C1FlexGrid.EditFlags.ExitOnLeftRightKeys) _
            Or C1.Win.C1FlexGrid.EditFlags.DelayedCommit) _
            Or C1.Win.C1FlexGrid.EditFlags.EditOnRequest), C1.Win.C1FlexGrid.EditFlags)
        Me.gridModels.ExtendLastCol = True
        Me.gridModels.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridModels.Location = New System.Drawing.Point(0, 49)
        Me.gridModels.Name = "gridModels"
        Me.gridModels.Rows.Count = 1
        Me.gridModels.Rows.DefaultSize = 17
        Me.gridModels.ShowCellLabels = True
        Me.gridModels.Size = New System.Drawing.Size(500, 300)
        Me.gridModels.TabIndex = 11
        '
        'ModelBindingSource
        '
        Me.ModelBindingSource.DataSource = GetType(Model)
        '
        'frmEditEchelonModels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 400)
        Me.Controls.Add(Me.gridModels)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(450, 350)
        Me.Name = "frmEditEchelonModels"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Model Assignments"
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
