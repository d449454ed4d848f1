Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

    Protected Friend WithEvents gridSGens As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpWGens As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcWResources As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcWGenSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridWGens As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpHGens As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcHResources As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcHGenSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridHGens As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpBats As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcBatSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridBats As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpUPSs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcLoadSect As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcUPSSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridUPSs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpInvs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcInvSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridInverters As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpLoads As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridLoadSects As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspBusOpts As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridBusOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpThermLoads As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridThermLoads As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpLineBreaks As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcLine As C1.Win.C1Input.C1DropDownControl

End Class
