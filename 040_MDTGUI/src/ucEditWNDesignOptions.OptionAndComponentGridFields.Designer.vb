Partial Class ucEditWNDesignOptions
    Inherits MDT.GUI.MDTUserControl

    Protected Friend WithEvents cscDesOpts As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspOptions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridDesOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspComps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents ccdDef As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtDes As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpPipes As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcFragCurves As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcPipeNodes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcPipeSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridPipes As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpValves As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcValveSpecs As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents gridValves As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cdtpJunctions As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridTanks As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cddcTankSpecs As C1.Win.C1Input.C1DropDownControl

    Protected Friend WithEvents gridReservoirs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridJunctions As C1.Win.C1FlexGrid.C1FlexGrid
End Class
