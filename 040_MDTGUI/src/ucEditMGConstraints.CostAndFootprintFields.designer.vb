Partial Class ucEditMGConstraints
    Inherits MDTUserControl

    Protected Friend WithEvents cdtMain As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents ctpCostMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscCostMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailCostMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailCostMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspCostMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridCostMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ctpLoadMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscLoadMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailLoadMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailLoadMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspLoadMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cddcLoadTier As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridLoadMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ctpFuelMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscFuelMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailFuelMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailFuelMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspFuelMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridFuelMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ctpRenewMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscRenewMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailRenewMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailRenewMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspRenewMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridRenewMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ctpEffMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscEffMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailEffMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailEffMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspEffMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridEffMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ctpFaultMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscFaultMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailFaultMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailFaultMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspFaultMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridFaultMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ctpFootMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscFootMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailFootMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
End Class
