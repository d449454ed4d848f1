<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureSteepestDescent
    Inherits DRANONO.GUI.frmConfigureSolver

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
        Me.labAlgName = New System.Windows.Forms.Label()
        Me.txtAlgName = New System.Windows.Forms.TextBox()
        Me.SteepestDescentModelOptimizerBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.splitEvalFtns.Panel1.SuspendLayout()
        Me.splitEvalFtns.Panel2.SuspendLayout()
        Me.splitEvalFtns.SuspendLayout()
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcAlgorithmMain.SuspendLayout()
        Me.tpResponseGroups.SuspendLayout()
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitGroupFromResps.Panel1.SuspendLayout()
        Me.splitGroupFromResps.Panel2.SuspendLayout()
        Me.splitGroupFromResps.SuspendLayout()
        Me.splitRespFuncs.Panel1.SuspendLayout()
        Me.splitRespFuncs.Panel2.SuspendLayout()
        Me.splitRespFuncs.SuspendLayout()
        Me.gbGroupRespFuncs.SuspendLayout()
        Me.gbUnusedRespFuncs.SuspendLayout()
        Me.gbRespFuncGroups.SuspendLayout()
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        CType(Me.SteepestDescentModelOptimizerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tpAlgorithm
        '
        Me.tpAlgorithm.Controls.Add(Me.txtAlgName)
        Me.tpAlgorithm.Controls.Add(Me.labAlgName)
        '
        'tpResponseGroups
        '
        Me.tpResponseGroups.Size = New System.Drawing.Size(862, 383)
        '
        'gridRFGroups
        '
        Me.gridRFGroups.Rows.Count = 1
        Me.gridRFGroups.Rows.DefaultSize = 19
        Me.gridRFGroups.ShowCellLabels = True
        Me.gridRFGroups.Size = New System.Drawing.Size(285, 335)
        '
        'splitGroupFromResps
        '
        Me.splitGroupFromResps.Size = New System.Drawing.Size(862, 383)
        '
        'splitRespFuncs
        '
        Me.splitRespFuncs.Size = New System.Drawing.Size(567, 383)
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(5, 194)
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(5, 165)
        '
        'gbGroupRespFuncs
        '
        Me.gbGroupRespFuncs.Size = New System.Drawing.Size(250, 383)
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(274, 380)
        '
        'gbRespFuncGroups
        '
        Me.gbRespFuncGroups.Size = New System.Drawing.Size(291, 383)
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(5, 223)
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(5, 136)
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.Rows.Count = 1
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.ShowCellLabels = True
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(268, 361)
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.Rows.Count = 1
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.ShowCellLabels = True
        Me.gridGroupFuncs.Size = New System.Drawing.Size(244, 364)
        '
        'labAlgName
        '
        Me.labAlgName.AutoSize = True
        Me.labAlgName.Location = New System.Drawing.Point(10, 15)
        Me.labAlgName.Name = "labAlgName"
        Me.labAlgName.Size = New System.Drawing.Size(81, 13)
        Me.labAlgName.TabIndex = 0
        Me.labAlgName.Text = "Algorithm Name"
        '
        'txtAlgName
        '
        Me.txtAlgName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAlgName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SteepestDescentModelOptimizerBindingSource, "StringID", True))
        Me.txtAlgName.Location = New System.Drawing.Point(109, 12)
        Me.txtAlgName.Name = "txtAlgName"
        Me.txtAlgName.Size = New System.Drawing.Size(484, 20)
        Me.txtAlgName.TabIndex = 1
        Me.txtAlgName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.toolTip.SetToolTip(Me.txtAlgName, "A user supplied name for this solver instance")
        '
        'SteepestDescentModelOptimizerBindingSource
        '
        Me.SteepestDescentModelOptimizerBindingSource.DataSource = GetType(SteepestDescentModelOptimizer)
        '
        'frmConfigureSteepestDescent
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(874, 534)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureSteepestDescent"
        Me.hpMain.SetShowHelp(Me, True)
        Me.Text = "Edit Steepest Descent Solver Settings"
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.Panel2.PerformLayout()
        Me.splitMain.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.PerformLayout()
        Me.splitEvalFtns.Panel2.ResumeLayout(False)
        Me.splitEvalFtns.Panel2.PerformLayout()
        Me.splitEvalFtns.ResumeLayout(False)
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcAlgorithmMain.ResumeLayout(False)
        Me.tpResponseGroups.ResumeLayout(False)
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitGroupFromResps.Panel1.ResumeLayout(False)
        Me.splitGroupFromResps.Panel2.ResumeLayout(False)
        Me.splitGroupFromResps.ResumeLayout(False)
        Me.splitRespFuncs.Panel1.ResumeLayout(False)
        Me.splitRespFuncs.Panel2.ResumeLayout(False)
        Me.splitRespFuncs.ResumeLayout(False)
        Me.gbGroupRespFuncs.ResumeLayout(False)
        Me.gbUnusedRespFuncs.ResumeLayout(False)
        Me.gbRespFuncGroups.ResumeLayout(False)
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        CType(Me.SteepestDescentModelOptimizerBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents labAlgName As Label
    Protected Friend WithEvents txtAlgName As TextBox
    Protected Friend WithEvents SteepestDescentModelOptimizerBindingSource As BindingSource
End Class
