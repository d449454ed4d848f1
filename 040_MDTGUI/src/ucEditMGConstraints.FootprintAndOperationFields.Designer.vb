Imports MDT.Util
Imports C1.Win.C1Command
Imports C1.Win.C1Input

Partial Class ucEditMGConstraints
    Inherits MDTUserControl

#Region " Windows Form Designer generated code "

    Protected Friend WithEvents gridAvailFootMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspFootMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridFootMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    Protected Friend WithEvents ctpOpMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscOpMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailOpMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailOpMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspOpMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridOpMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList

    Protected Friend WithEvents cmsAddMetric As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddToChosen As System.Windows.Forms.ToolStripMenuItem

    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSummary1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridSummary As C1.Win.C1FlexGrid.C1FlexGrid

    Protected Friend WithEvents ConstraintBindingSource As System.Windows.Forms.BindingSource

    Protected Friend WithEvents ctpPFMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscPFMetrics As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailPFMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailPFMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspChosenPFMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridPFMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    Protected Friend WithEvents ctpMissionMetrics As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcMissions As C1.Win.C1Input.C1DropDownControl

    Protected Friend WithEvents SiteMissionConstraintBindingSource As System.Windows.Forms.BindingSource

    Protected Friend WithEvents cscMissions As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspAvailMissionMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridAvailMissionMetrics As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspMissionMetrics As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridMissionMetrics As C1.Win.C1FlexGrid.C1FlexGrid

    Protected Friend WithEvents SiteMissionFunctionConstraintBindingSource As System.Windows.Forms.BindingSource

#End Region

    ' Used to keep track of what system is currently selected
    Private WithEvents myMicrogrid As Microgrid
    Private WithEvents mySite As Site

    Private WithEvents myLoadMetrics As Common.Databinding.ObservableBindingListWithUndo(Of MicrogridLoadConstraint)
    Private WithEvents myCostMetrics As Common.Databinding.ObservableBindingListWithUndo(Of MicrogridCostConstraint)
    Private WithEvents myFuelMetrics As Common.Databinding.ObservableBindingListWithUndo(Of MicrogridFuelConstraint)
    Private WithEvents myEffMetrics As Common.Databinding.ObservableBindingListWithUndo(Of MicrogridEfficiencyConstraint)
    Private WithEvents myRenewMetrics As Common.Databinding.ObservableBindingListWithUndo(Of MicrogridRenewableConstraint)
    Private WithEvents myFootMetrics As Common.Databinding.ObservableBindingListWithUndo(Of MicrogridFootprintConstraint)
    Private WithEvents myOpMetrics As Common.Databinding.ObservableBindingListWithUndo(Of MicrogridOperationsConstraint)

End Class
