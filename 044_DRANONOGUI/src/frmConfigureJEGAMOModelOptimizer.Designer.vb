<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureJEGAMOModelOptimizer
    Inherits DRANONO.GUI.frmConfigureJEGAMOOptmizer

    '''<summary>
    '''Clean up any resources being used.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tpModel = New System.Windows.Forms.TabPage
        Me.gbDesSpace = New System.Windows.Forms.GroupBox
        Me.rtbDesSpace = New System.Windows.Forms.RichTextBox
        Me.labModName = New System.Windows.Forms.Label
        Me.txtModName = New System.Windows.Forms.TextBox
        Me.ModelBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tpNiching.SuspendLayout()
        CType(Me.JEGAMOOptimizerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSelection.SuspendLayout()
        Me.tpCrossover.SuspendLayout()
        Me.tpMutation.SuspendLayout()
        Me.tpConvergence.SuspendLayout()
        Me.tpLogging.SuspendLayout()
        Me.tpInitialization.SuspendLayout()
        CType(Me.SOLLENIXInterfaceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.splitEvalFtns.Panel1.SuspendLayout()
        Me.splitEvalFtns.Panel2.SuspendLayout()
        Me.splitEvalFtns.SuspendLayout()
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcAlgorithmMain.SuspendLayout()
        Me.tpAlgorithm.SuspendLayout()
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
        Me.tpModel.SuspendLayout()
        Me.gbDesSpace.SuspendLayout()
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tpNiching
        '
        Me.tpNiching.Size = New System.Drawing.Size(862, 342)
        '
        'tpSelection
        '
        Me.tpSelection.Size = New System.Drawing.Size(862, 342)
        '
        'ckbStoreDiscards
        '
        Me.ckbStoreDiscards.Location = New System.Drawing.Point(6, 187)
        '
        'ckbPrintPop
        '
        Me.ckbPrintPop.Location = New System.Drawing.Point(6, 152)
        '
        'tpCrossover
        '
        Me.tpCrossover.Size = New System.Drawing.Size(862, 342)
        '
        'tpMutation
        '
        Me.tpMutation.Size = New System.Drawing.Size(862, 342)
        '
        'tpConvergence
        '
        Me.tpConvergence.Size = New System.Drawing.Size(862, 342)
        '
        'tpLogging
        '
        Me.tpLogging.Size = New System.Drawing.Size(862, 342)
        '
        'tpInitialization
        '
        Me.tpInitialization.Size = New System.Drawing.Size(862, 342)
        '
        'toolTip
        '
        Me.toolTip.SetToolTip(Me.btnResetEvalConcur, "Reset to the number of processors available.")
        '
        'splitMain
        '
        Me.splitMain.Size = New System.Drawing.Size(874, 363)
        '
        'tcAlgorithmMain
        '
        Me.tcAlgorithmMain.Controls.Add(Me.tpModel)
        Me.tcAlgorithmMain.Size = New System.Drawing.Size(870, 267)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpSelection, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpModel, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpLogging, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpConvergence, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpNiching, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpMutation, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpCrossover, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpInitialization, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpResponseGroups, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpAlgorithm, 0)
        '
        'tpAlgorithm
        '
        Me.tpAlgorithm.Size = New System.Drawing.Size(862, 241)
        '
        'tpResponseGroups
        '
        Me.tpResponseGroups.Size = New System.Drawing.Size(862, 342)
        '
        'gridRFGroups
        '
        Me.gridRFGroups.Rows.Count = 1
        Me.gridRFGroups.Rows.DefaultSize = 19
        Me.gridRFGroups.ShowCellLabels = True
        Me.gridRFGroups.Size = New System.Drawing.Size(285, 184)
        '
        'splitGroupFromResps
        '
        Me.splitGroupFromResps.Size = New System.Drawing.Size(862, 342)
        '
        'splitRespFuncs
        '
        Me.splitRespFuncs.Size = New System.Drawing.Size(567, 342)
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(5, 119)
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(5, 90)
        '
        'gbGroupRespFuncs
        '
        Me.gbGroupRespFuncs.Size = New System.Drawing.Size(250, 342)
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(274, 229)
        '
        'gbRespFuncGroups
        '
        Me.gbRespFuncGroups.Size = New System.Drawing.Size(291, 342)
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(5, 148)
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(5, 61)
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.Rows.Count = 1
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.ShowCellLabels = True
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(268, 210)
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.Rows.Count = 1
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.ShowCellLabels = True
        Me.gridGroupFuncs.Size = New System.Drawing.Size(244, 323)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 412)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 441)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 441)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 441)
        '
        'tpModel
        '
        Me.tpModel.Controls.Add(Me.gbDesSpace)
        Me.tpModel.Controls.Add(Me.labModName)
        Me.tpModel.Controls.Add(Me.txtModName)
        Me.tpModel.Location = New System.Drawing.Point(4, 22)
        Me.tpModel.Name = "tpModel"
        Me.tpModel.Size = New System.Drawing.Size(862, 342)
        Me.tpModel.TabIndex = 6
        Me.tpModel.Text = "Model"
        Me.tpModel.UseVisualStyleBackColor = True
        '
        'gbDesSpace
        '
        Me.gbDesSpace.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDesSpace.Controls.Add(Me.rtbDesSpace)
        Me.gbDesSpace.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDesSpace.ForeColor = System.Drawing.Color.Black
        Me.gbDesSpace.Location = New System.Drawing.Point(5, 34)
        Me.gbDesSpace.Name = "gbDesSpace"
        Me.gbDesSpace.Size = New System.Drawing.Size(853, 301)
        Me.gbDesSpace.TabIndex = 5
        Me.gbDesSpace.TabStop = False
        Me.gbDesSpace.Text = "Design Space Summary"
        '
        'rtbDesSpace
        '
        Me.rtbDesSpace.BackColor = System.Drawing.SystemColors.Info
        Me.rtbDesSpace.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbDesSpace.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbDesSpace.Location = New System.Drawing.Point(3, 16)
        Me.rtbDesSpace.Name = "rtbDesSpace"
        Me.rtbDesSpace.ReadOnly = True
        Me.rtbDesSpace.ShowSelectionMargin = True
        Me.rtbDesSpace.Size = New System.Drawing.Size(847, 282)
        Me.rtbDesSpace.TabIndex = 0
        Me.rtbDesSpace.Text = ""
        '
        'labModName
        '
        Me.labModName.AutoSize = True
        Me.labModName.Location = New System.Drawing.Point(15, 11)
        Me.labModName.Name = "labModName"
        Me.labModName.Size = New System.Drawing.Size(67, 13)
        Me.labModName.TabIndex = 4
        Me.labModName.Text = "Model Name"
        '
        'txtModName
        '
        Me.txtModName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtModName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.ModelBindingSource, "StringID", True))
        Me.txtModName.Location = New System.Drawing.Point(100, 8)
        Me.txtModName.Name = "txtModName"
        Me.txtModName.ReadOnly = True
        Me.txtModName.Size = New System.Drawing.Size(736, 20)
        Me.txtModName.TabIndex = 3
        '
        'ModelBindingSource
        '
        Me.ModelBindingSource.DataSource = GetType(DRANONO.Model)
        '
        'frmConfigureJEGAMOModelOptimizer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(874, 463)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureJEGAMOModelOptimizer"
        Me.hpMain.SetShowHelp(Me, True)
        Me.tpNiching.ResumeLayout(False)
        Me.tpNiching.PerformLayout()
        CType(Me.JEGAMOOptimizerBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSelection.ResumeLayout(False)
        Me.tpSelection.PerformLayout()
        Me.tpCrossover.ResumeLayout(False)
        Me.tpCrossover.PerformLayout()
        Me.tpMutation.ResumeLayout(False)
        Me.tpMutation.PerformLayout()
        Me.tpConvergence.ResumeLayout(False)
        Me.tpConvergence.PerformLayout()
        Me.tpLogging.ResumeLayout(False)
        Me.tpLogging.PerformLayout()
        Me.tpInitialization.ResumeLayout(False)
        Me.tpInitialization.PerformLayout()
        CType(Me.SOLLENIXInterfaceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.PerformLayout()
        Me.splitEvalFtns.Panel2.ResumeLayout(False)
        Me.splitEvalFtns.Panel2.PerformLayout()
        Me.splitEvalFtns.ResumeLayout(False)
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcAlgorithmMain.ResumeLayout(False)
        Me.tpAlgorithm.ResumeLayout(False)
        Me.tpAlgorithm.PerformLayout()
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
        Me.tpModel.ResumeLayout(False)
        Me.tpModel.PerformLayout()
        Me.gbDesSpace.ResumeLayout(False)
        CType(Me.ModelBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents tpModel As System.Windows.Forms.TabPage
    Protected Friend WithEvents gbDesSpace As System.Windows.Forms.GroupBox
    Protected Friend WithEvents rtbDesSpace As System.Windows.Forms.RichTextBox
    Protected Friend WithEvents labModName As System.Windows.Forms.Label
    Protected Friend WithEvents txtModName As System.Windows.Forms.TextBox
    Protected Friend WithEvents ModelBindingSource As System.Windows.Forms.BindingSource
End Class
