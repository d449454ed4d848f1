Partial Class ucEditMGDesignOptions
    Inherits MDTUserControl

    Protected Friend WithEvents gridLines As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpTrans As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcTransSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridTransformers As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpSwitches As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcSwitchSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridSwitches As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpDTanks As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcDTankSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridDTanks As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpNodes As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridNodes As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpBusOpts As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cscBusOpts As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspBusOptAssets As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents ccdBusAssets As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtBusAssets As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpDGens As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcDGenThermalLoad As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcDTanks As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcDGenSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridDGens As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpNGGens As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcNGGenThermalLoad As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcNGGenSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridNGGens As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpSGens As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcSResources As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcSGenSpecs As C1.Win.C1Input.C1DropDownControl
End Class
