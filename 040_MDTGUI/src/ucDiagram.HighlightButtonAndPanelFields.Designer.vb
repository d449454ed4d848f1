Partial Class ucDiagram
    Inherits MDTUserControl

    Protected Friend WithEvents tsbHighlightInverters As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightTransformers As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightLoads As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightDieselTanks As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightPropaneTanks As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightBusses As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightUPSs As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tscDiagram As System.Windows.Forms.ToolStripContainer
    Protected Friend WithEvents tsbHighlightLines As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents cdtpVariables As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents tsbHighlightBatteries As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents cmsEditor As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents tsbHighlightNodes As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ucDesOptSelector As ucDesignOptionSelectorPanel
    Protected Friend WithEvents tsComboLinkType As System.Windows.Forms.ToolStripComboBox
    Protected Friend WithEvents tsbOrthogonal As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsbResetDiagram As System.Windows.Forms.ToolStripSplitButton
    Protected Friend WithEvents tsbItemMaintainNodeLocs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsbItemResetNodeLocs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cdtpVarSel As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucVarSel As ucVariableSelectionPanel
    Protected Friend WithEvents ucVarSummary As ucVariableSummaryPanel
    Protected Friend WithEvents cdtpPreDefLoads As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucPreDefLoads As ucPreDefLoadList
    Protected Friend WithEvents ccdDeps As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtDeps As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpDependencies As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ucDeps As ucDependencies
    Protected Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
End Class
