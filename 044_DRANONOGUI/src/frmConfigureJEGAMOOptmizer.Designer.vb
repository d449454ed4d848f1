<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureJEGAMOOptmizer
    Inherits frmConfigureSOLLENIX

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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tpNiching = New System.Windows.Forms.TabPage()
        Me.comboCacheNiched = New System.Windows.Forms.ComboBox()
        Me.JEGAMOOptimizerBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labNiching = New System.Windows.Forms.Label()
        Me.comboNiching = New System.Windows.Forms.ComboBox()
        Me.txtNichePct = New System.Windows.Forms.TextBox()
        Me.labCacheNiched = New System.Windows.Forms.Label()
        Me.labNichePct = New System.Windows.Forms.Label()
        Me.labMaxNicheDes = New System.Windows.Forms.Label()
        Me.txtMaxNicheDes = New System.Windows.Forms.TextBox()
        Me.tpSelection = New System.Windows.Forms.TabPage()
        Me.txtDomCutoff = New System.Windows.Forms.TextBox()
        Me.labDomCutoff = New System.Windows.Forms.Label()
        Me.labMaxNicheCacheSize = New System.Windows.Forms.Label()
        Me.txtMaxNicheCacheSize = New System.Windows.Forms.TextBox()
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
        Me.tplMoveBtns.SuspendLayout()
        Me.panRFGps.SuspendLayout()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.tpNiching.SuspendLayout()
        CType(Me.JEGAMOOptimizerBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSelection.SuspendLayout()
        Me.SuspendLayout()
        '
        'ckbStoreDiscards
        '
        Me.ckbStoreDiscards.Location = New System.Drawing.Point(6, 188)
        '
        'ckbPrintPop
        '
        Me.ckbPrintPop.Location = New System.Drawing.Point(6, 153)
        '
        'tpCrossover
        '
        Me.tpCrossover.Size = New System.Drawing.Size(862, 297)
        '
        'tpMutation
        '
        Me.tpMutation.Size = New System.Drawing.Size(862, 297)
        '
        'tpConvergence
        '
        Me.tpConvergence.Size = New System.Drawing.Size(862, 297)
        '
        'tpLogging
        '
        Me.tpLogging.Size = New System.Drawing.Size(862, 297)
        '
        'tpInitialization
        '
        Me.tpInitialization.Size = New System.Drawing.Size(862, 297)
        '
        'toolTip
        '
        Me.toolTip.SetToolTip(Me.btnResetEvalConcur, "Reset to the number of processors available.")
        '
        'splitMain
        '
        Me.splitMain.Size = New System.Drawing.Size(874, 393)
        '
        'tcAlgorithmMain
        '
        Me.tcAlgorithmMain.Controls.Add(Me.tpSelection)
        Me.tcAlgorithmMain.Controls.Add(Me.tpNiching)
        Me.tcAlgorithmMain.Size = New System.Drawing.Size(870, 297)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpLogging, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpConvergence, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpNiching, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpSelection, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpMutation, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpCrossover, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpInitialization, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpResponseGroups, 0)
        Me.tcAlgorithmMain.Controls.SetChildIndex(Me.tpAlgorithm, 0)
        '
        'tpAlgorithm
        '
        Me.tpAlgorithm.Size = New System.Drawing.Size(862, 271)
        '
        'tpResponseGroups
        '
        Me.tpResponseGroups.Size = New System.Drawing.Size(862, 297)
        '
        'gridRFGroups
        '
        Me.gridRFGroups.Rows.Count = 1
        Me.gridRFGroups.Rows.DefaultSize = 19
        Me.gridRFGroups.ShowCellLabels = True
        Me.gridRFGroups.Size = New System.Drawing.Size(285, 249)
        '
        'splitGroupFromResps
        '
        Me.splitGroupFromResps.Size = New System.Drawing.Size(862, 297)
        '
        'splitRespFuncs
        '
        Me.splitRespFuncs.Size = New System.Drawing.Size(567, 297)
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(5, 151)
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(5, 122)
        '
        'gbGroupRespFuncs
        '
        Me.gbGroupRespFuncs.Size = New System.Drawing.Size(250, 297)
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(274, 294)
        '
        'gbRespFuncGroups
        '
        Me.gbRespFuncGroups.Size = New System.Drawing.Size(291, 297)
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(5, 180)
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(5, 93)
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.Rows.Count = 1
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.ShowCellLabels = True
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(268, 275)
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.Rows.Count = 1
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.ShowCellLabels = True
        Me.gridGroupFuncs.Size = New System.Drawing.Size(244, 278)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 442)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 471)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 471)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 471)
        '
        'tpNiching
        '
        Me.tpNiching.Controls.Add(Me.txtMaxNicheCacheSize)
        Me.tpNiching.Controls.Add(Me.labMaxNicheCacheSize)
        Me.tpNiching.Controls.Add(Me.comboCacheNiched)
        Me.tpNiching.Controls.Add(Me.labNiching)
        Me.tpNiching.Controls.Add(Me.comboNiching)
        Me.tpNiching.Controls.Add(Me.txtNichePct)
        Me.tpNiching.Controls.Add(Me.labCacheNiched)
        Me.tpNiching.Controls.Add(Me.labNichePct)
        Me.tpNiching.Controls.Add(Me.labMaxNicheDes)
        Me.tpNiching.Controls.Add(Me.txtMaxNicheDes)
        Me.tpNiching.Location = New System.Drawing.Point(4, 22)
        Me.tpNiching.Name = "tpNiching"
        Me.tpNiching.Size = New System.Drawing.Size(862, 297)
        Me.tpNiching.TabIndex = 5
        Me.tpNiching.Text = "Niching"
        Me.tpNiching.UseVisualStyleBackColor = True
        '
        'comboCacheNiched
        '
        Me.comboCacheNiched.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.JEGAMOOptimizerBindingSource, "CacheNichedDesigns", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboCacheNiched.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCacheNiched.FormattingEnabled = True
        Me.comboCacheNiched.Location = New System.Drawing.Point(149, 84)
        Me.comboCacheNiched.Name = "comboCacheNiched"
        Me.comboCacheNiched.Size = New System.Drawing.Size(220, 21)
        Me.comboCacheNiched.TabIndex = 45
        '
        'JEGAMOOptimizerBindingSource
        '
        Me.JEGAMOOptimizerBindingSource.DataSource = GetType(DRANONO.JEGAMOOptimizer)
        '
        'labNiching
        '
        Me.labNiching.AutoSize = True
        Me.labNiching.Location = New System.Drawing.Point(15, 14)
        Me.labNiching.Name = "labNiching"
        Me.labNiching.Size = New System.Drawing.Size(82, 13)
        Me.labNiching.TabIndex = 40
        Me.labNiching.Text = "Niching Method"
        '
        'comboNiching
        '
        Me.comboNiching.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboNiching.DataBindings.Add(New System.Windows.Forms.Binding("SelectedItem", Me.JEGAMOOptimizerBindingSource, "NicherName", True, System.Windows.Forms.DataSourceUpdateMode.Never))
        Me.comboNiching.FormattingEnabled = True
        Me.comboNiching.Location = New System.Drawing.Point(149, 11)
        Me.comboNiching.Name = "comboNiching"
        Me.comboNiching.Size = New System.Drawing.Size(688, 21)
        Me.comboNiching.TabIndex = 41
        '
        'txtNichePct
        '
        Me.txtNichePct.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNichePct.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.JEGAMOOptimizerBindingSource, "NichingPercentage", True))
        Me.txtNichePct.Location = New System.Drawing.Point(149, 48)
        Me.txtNichePct.Name = "txtNichePct"
        Me.txtNichePct.Size = New System.Drawing.Size(688, 20)
        Me.txtNichePct.TabIndex = 43
        '
        'labCacheNiched
        '
        Me.labCacheNiched.AutoSize = True
        Me.labCacheNiched.Location = New System.Drawing.Point(15, 87)
        Me.labCacheNiched.Name = "labCacheNiched"
        Me.labCacheNiched.Size = New System.Drawing.Size(116, 13)
        Me.labCacheNiched.TabIndex = 44
        Me.labCacheNiched.Text = "Cache Niched Designs"
        '
        'labNichePct
        '
        Me.labNichePct.AutoSize = True
        Me.labNichePct.Location = New System.Drawing.Point(15, 51)
        Me.labNichePct.Name = "labNichePct"
        Me.labNichePct.Size = New System.Drawing.Size(93, 13)
        Me.labNichePct.TabIndex = 42
        Me.labNichePct.Text = "Niche Percentage"
        '
        'labMaxNicheDes
        '
        Me.labMaxNicheDes.AutoSize = True
        Me.labMaxNicheDes.Location = New System.Drawing.Point(15, 123)
        Me.labMaxNicheDes.Name = "labMaxNicheDes"
        Me.labMaxNicheDes.Size = New System.Drawing.Size(99, 13)
        Me.labMaxNicheDes.TabIndex = 46
        Me.labMaxNicheDes.Text = "Max Niche Designs"
        '
        'txtMaxNicheDes
        '
        Me.txtMaxNicheDes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxNicheDes.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.JEGAMOOptimizerBindingSource, "MaxNicheDesigns", True))
        Me.txtMaxNicheDes.Location = New System.Drawing.Point(149, 120)
        Me.txtMaxNicheDes.Name = "txtMaxNicheDes"
        Me.txtMaxNicheDes.Size = New System.Drawing.Size(688, 20)
        Me.txtMaxNicheDes.TabIndex = 45
        '
        'tpSelection
        '
        Me.tpSelection.Controls.Add(Me.txtDomCutoff)
        Me.tpSelection.Controls.Add(Me.labDomCutoff)
        Me.tpSelection.Location = New System.Drawing.Point(4, 22)
        Me.tpSelection.Name = "tpSelection"
        Me.tpSelection.Size = New System.Drawing.Size(862, 297)
        Me.tpSelection.TabIndex = 6
        Me.tpSelection.Text = "Selection"
        Me.tpSelection.UseVisualStyleBackColor = True
        '
        'txtDomCutoff
        '
        Me.txtDomCutoff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDomCutoff.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.JEGAMOOptimizerBindingSource, "DominationCutoff", True))
        Me.txtDomCutoff.Location = New System.Drawing.Point(119, 20)
        Me.txtDomCutoff.Name = "txtDomCutoff"
        Me.txtDomCutoff.Size = New System.Drawing.Size(711, 20)
        Me.txtDomCutoff.TabIndex = 1
        '
        'labDomCutoff
        '
        Me.labDomCutoff.AutoSize = True
        Me.labDomCutoff.Location = New System.Drawing.Point(12, 23)
        Me.labDomCutoff.Name = "labDomCutoff"
        Me.labDomCutoff.Size = New System.Drawing.Size(91, 13)
        Me.labDomCutoff.TabIndex = 0
        Me.labDomCutoff.Text = "Domination Cutoff"
        '
        'labMaxNicheCacheSize
        '
        Me.labMaxNicheCacheSize.AutoSize = True
        Me.labMaxNicheCacheSize.Location = New System.Drawing.Point(418, 87)
        Me.labMaxNicheCacheSize.Name = "labMaxNicheCacheSize"
        Me.labMaxNicheCacheSize.Size = New System.Drawing.Size(115, 13)
        Me.labMaxNicheCacheSize.TabIndex = 47
        Me.labMaxNicheCacheSize.Text = "Max Niche Cache Size"
        '
        'txtMaxNicheCacheSize
        '
        Me.txtMaxNicheCacheSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxNicheCacheSize.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.JEGAMOOptimizerBindingSource, "MaxNicheCacheSize", True))
        Me.txtMaxNicheCacheSize.Location = New System.Drawing.Point(539, 84)
        Me.txtMaxNicheCacheSize.Name = "txtMaxNicheCacheSize"
        Me.txtMaxNicheCacheSize.Size = New System.Drawing.Size(298, 20)
        Me.txtMaxNicheCacheSize.TabIndex = 48
        '
        'frmConfigureJEGAMOOptmizer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(874, 493)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureJEGAMOOptmizer"
        Me.hpMain.SetShowHelp(Me, True)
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
        Me.tplMoveBtns.ResumeLayout(False)
        Me.panRFGps.ResumeLayout(False)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.tpNiching.ResumeLayout(False)
        Me.tpNiching.PerformLayout()
        CType(Me.JEGAMOOptimizerBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSelection.ResumeLayout(False)
        Me.tpSelection.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents tpNiching As TabPage
    Protected Friend WithEvents comboCacheNiched As ComboBox
    Protected Friend WithEvents labNiching As Label
    Protected Friend WithEvents comboNiching As ComboBox
    Protected Friend WithEvents txtNichePct As TextBox
    Protected Friend WithEvents labCacheNiched As Label
    Protected Friend WithEvents labNichePct As Label
    Protected Friend WithEvents labMaxNicheDes As Label
    Protected Friend WithEvents txtMaxNicheDes As TextBox
    Protected Friend WithEvents JEGAMOOptimizerBindingSource As BindingSource
    Protected Friend WithEvents tpSelection As TabPage
    Protected Friend WithEvents txtDomCutoff As TextBox
    Protected Friend WithEvents labDomCutoff As Label
    Protected Friend WithEvents txtMaxNicheCacheSize As TextBox
    Protected Friend WithEvents labMaxNicheCacheSize As Label
End Class
