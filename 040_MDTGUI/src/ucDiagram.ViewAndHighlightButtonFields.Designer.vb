Partial Class ucDiagram
    Inherits MDTUserControl

    Protected Friend WithEvents pgProperties As ucPropertiesGrid
    Protected Friend WithEvents goOverview As Northwoods.Go.GoOverview
    Protected Friend WithEvents gvDiagram As MDT.GUI.MDTGoView
    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtOverview As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpOverview As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtProperties As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpProperties As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents cdtpComplexOptions As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cbShowComplexOptions As System.Windows.Forms.CheckBox
    Protected Friend WithEvents tsbPrintDiagram As ToolStripButton
    Protected Friend WithEvents tsbExportDiagram As ToolStripDropDownButton
    Protected Friend WithEvents tsmExportVisible As ToolStripMenuItem
    Protected Friend WithEvents tsmExportDocument As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Protected Friend WithEvents tsbCopyDiagramToClipboard As ToolStripButton
    Protected Friend WithEvents cdtpPaths As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridPaths As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents PathBindingSource As BindingSource
    Protected Friend WithEvents btnRefreshPaths As Button
    Protected Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Protected Friend WithEvents tsbShowDieselTanks As ToolStripButton
    Protected Friend WithEvents cmsDiagram As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemConnectLoads As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConnectLoadsWithSwitches As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConnectLoadsWithoutSwitches As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsHighlights As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbHighlightDieselGens As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightPropaneGens As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightNatGasGens As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightSolar As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightSwitches As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbHighlightWind As System.Windows.Forms.ToolStripButton
End Class
