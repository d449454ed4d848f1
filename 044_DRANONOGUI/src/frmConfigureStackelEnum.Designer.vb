<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureStackelEnum
    Inherits frmConfigureSolver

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
        Me.txtRandSeed = New System.Windows.Forms.TextBox()
        Me.StackelbergEnumerativeSolverBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labRandSeed = New System.Windows.Forms.Label()
        Me.splitMain.Panel1.SuspendLayout
        Me.splitMain.Panel2.SuspendLayout
        Me.splitMain.SuspendLayout
        Me.splitEvalFtns.Panel1.SuspendLayout
        Me.splitEvalFtns.Panel2.SuspendLayout
        Me.splitEvalFtns.SuspendLayout
        CType(Me.SolverInterfaceBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        Me.tcAlgorithmMain.SuspendLayout
        Me.tpAlgorithm.SuspendLayout
        Me.tpResponseGroups.SuspendLayout
        CType(Me.ResponseFunctionGroupBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.gridRFGroups,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.ResponseFunctionBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        Me.splitGroupFromResps.Panel1.SuspendLayout
        Me.splitGroupFromResps.Panel2.SuspendLayout
        Me.splitGroupFromResps.SuspendLayout
        Me.splitRespFuncs.Panel1.SuspendLayout
        Me.splitRespFuncs.Panel2.SuspendLayout
        Me.splitRespFuncs.SuspendLayout
        Me.gbGroupRespFuncs.SuspendLayout
        Me.gbUnusedRespFuncs.SuspendLayout
        Me.gbRespFuncGroups.SuspendLayout
        CType(Me.gridUnusedRespFuncs,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.gridGroupFuncs,System.ComponentModel.ISupportInitialize).BeginInit
        Me.tplMoveBtns.SuspendLayout
        Me.panRFGps.SuspendLayout
        CType(Me.MMInputCheckFailedBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        Me.panFormBtns.SuspendLayout
        CType(Me.StackelbergEnumerativeSolverBindingSource,System.ComponentModel.ISupportInitialize).BeginInit
        Me.SuspendLayout
        '
        'splitMain
        '
        '
        'splitMain.Panel1
        '
        '
        'splitMain.Panel2
        '
        Me.splitMain.Size = New System.Drawing.Size(874, 434)
        '
        'btnNotes
        '
        Me.btnNotes.Location = New System.Drawing.Point(795, 9)
        '
        'txtName
        '
        Me.txtName.Size = New System.Drawing.Size(705, 20)
        '
        'btnEditEvaler
        '
        Me.btnEditEvaler.Location = New System.Drawing.Point(337, 7)
        '
        'comboEvaler
        '
        Me.comboEvaler.Size = New System.Drawing.Size(270, 21)
        '
        'splitEvalFtns
        '
        '
        'splitEvalFtns.Panel1
        '
        '
        'splitEvalFtns.Panel2
        '
        Me.splitEvalFtns.Size = New System.Drawing.Size(866, 43)
        Me.splitEvalFtns.SplitterDistance = 402
        '
        'btnEditFtnsAssess
        '
        Me.btnEditFtnsAssess.Location = New System.Drawing.Point(390, 7)
        '
        'comboFtnsAssess
        '
        Me.comboFtnsAssess.Size = New System.Drawing.Size(285, 21)
        '
        'tcAlgorithmMain
        '
        Me.tcAlgorithmMain.Size = New System.Drawing.Size(870, 338)
        '
        'tpAlgorithm
        '
        Me.tpAlgorithm.Controls.Add(Me.txtRandSeed)
        Me.tpAlgorithm.Controls.Add(Me.labRandSeed)
        Me.tpAlgorithm.Size = New System.Drawing.Size(862, 312)
        '
        'tpResponseGroups
        '
        Me.tpResponseGroups.Size = New System.Drawing.Size(1162, 617)
        '
        'gridRFGroups
        '
        Me.gridRFGroups.Rows.Count = 1
        Me.gridRFGroups.Rows.DefaultSize = 19
        Me.gridRFGroups.ShowCellLabels = true
        Me.gridRFGroups.Size = New System.Drawing.Size(382, 566)
        '
        'splitGroupFromResps
        '
        Me.splitGroupFromResps.Size = New System.Drawing.Size(1162, 617)
        Me.splitGroupFromResps.SplitterDistance = 388
        '
        'splitRespFuncs
        '
        Me.splitRespFuncs.Size = New System.Drawing.Size(770, 617)
        Me.splitRespFuncs.SplitterDistance = 249
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(5, -189)
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(5, -218)
        '
        'gbGroupRespFuncs
        '
        Me.gbGroupRespFuncs.Size = New System.Drawing.Size(88, 617)
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(650, 617)
        '
        'gbRespFuncGroups
        '
        Me.gbRespFuncGroups.Size = New System.Drawing.Size(388, 617)
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(5, -160)
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(5, -247)
        '
        'btnRemRFGroup
        '
        Me.btnRemRFGroup.Location = New System.Drawing.Point(62, 6)
        '
        'btnAddRFGroup
        '
        Me.btnAddRFGroup.Location = New System.Drawing.Point(126, 6)
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.Rows.Count = 1
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.ShowCellLabels = true
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(644, 598)
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.Rows.Count = 1
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.ShowCellLabels = true
        Me.gridGroupFuncs.Size = New System.Drawing.Size(82, 598)
        '
        'tplMoveBtns
        '
        Me.tplMoveBtns.Size = New System.Drawing.Size(28, 617)
        '
        'panRFGps
        '
        Me.panRFGps.Location = New System.Drawing.Point(3, 582)
        Me.panRFGps.Size = New System.Drawing.Size(382, 32)
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(325, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(244, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 483)
        Me.panFormBtns.Size = New System.Drawing.Size(874, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 512)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 512)
        Me.tspBottom.Size = New System.Drawing.Size(874, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(874, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 512)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(874, 49)
        '
        'txtRandSeed
        '
        Me.txtRandSeed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtRandSeed.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.StackelbergEnumerativeSolverBindingSource, "RandomSeed", true))
        Me.txtRandSeed.Location = New System.Drawing.Point(116, 15)
        Me.txtRandSeed.Name = "txtRandSeed"
        Me.txtRandSeed.Size = New System.Drawing.Size(716, 20)
        Me.txtRandSeed.TabIndex = 42
        Me.txtRandSeed.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'StackelbergEnumerativeSolverBindingSource
        '
        Me.StackelbergEnumerativeSolverBindingSource.DataSource = GetType(StackelbergEnumerativeSolver)
        '
        'labRandSeed
        '
        Me.labRandSeed.AutoSize = true
        Me.labRandSeed.Location = New System.Drawing.Point(17, 18)
        Me.labRandSeed.Name = "labRandSeed"
        Me.labRandSeed.Size = New System.Drawing.Size(75, 13)
        Me.labRandSeed.TabIndex = 43
        Me.labRandSeed.Text = "Random Seed"
        '
        'frmConfigureStackelEnum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(874, 534)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MinimumSize = New System.Drawing.Size(400, 300)
        Me.Name = "frmConfigureStackelEnum"
        Me.hpMain.SetShowHelp(Me, true)
        Me.Text = "Edit Stackelberg Enumerative Solver Settings"
        Me.splitMain.Panel1.ResumeLayout(false)
        Me.splitMain.Panel1.PerformLayout
        Me.splitMain.Panel2.ResumeLayout(false)
        Me.splitMain.ResumeLayout(false)
        Me.splitEvalFtns.Panel1.ResumeLayout(false)
        Me.splitEvalFtns.Panel1.PerformLayout
        Me.splitEvalFtns.Panel2.ResumeLayout(false)
        Me.splitEvalFtns.Panel2.PerformLayout
        Me.splitEvalFtns.ResumeLayout(false)
        CType(Me.SolverInterfaceBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        Me.tcAlgorithmMain.ResumeLayout(false)
        Me.tpAlgorithm.ResumeLayout(false)
        Me.tpAlgorithm.PerformLayout
        Me.tpResponseGroups.ResumeLayout(false)
        CType(Me.ResponseFunctionGroupBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.gridRFGroups,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.ResponseFunctionBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        Me.splitGroupFromResps.Panel1.ResumeLayout(false)
        Me.splitGroupFromResps.Panel2.ResumeLayout(false)
        Me.splitGroupFromResps.ResumeLayout(false)
        Me.splitRespFuncs.Panel1.ResumeLayout(false)
        Me.splitRespFuncs.Panel2.ResumeLayout(false)
        Me.splitRespFuncs.ResumeLayout(false)
        Me.gbGroupRespFuncs.ResumeLayout(false)
        Me.gbUnusedRespFuncs.ResumeLayout(false)
        Me.gbRespFuncGroups.ResumeLayout(false)
        CType(Me.gridUnusedRespFuncs,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.gridGroupFuncs,System.ComponentModel.ISupportInitialize).EndInit
        Me.tplMoveBtns.ResumeLayout(false)
        Me.panRFGps.ResumeLayout(false)
        CType(Me.MMInputCheckFailedBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        Me.panFormBtns.ResumeLayout(false)
        CType(Me.StackelbergEnumerativeSolverBindingSource,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Protected Friend WithEvents txtRandSeed As System.Windows.Forms.TextBox
    Protected Friend WithEvents labRandSeed As System.Windows.Forms.Label
    Protected Friend WithEvents StackelbergEnumerativeSolverBindingSource As System.Windows.Forms.BindingSource
End Class
