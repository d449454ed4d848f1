Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid

Partial Public Class ucEditMGDesignOptions

    ''' <summary>
    ''' Tests the rows of every grid: the design options, the microgrid-level elements of the
    ''' selected option, and the bus-level elements of the selected bus option, whose results are
    ''' also summed up on the bus options tab. Each tab shows the most serious problem of its grid.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        errLog.Merge(UpdateRowErrors(Of MicrogridDesignOption)(gridDesOpts, AddressOf MyDataTester.Test, True))

        TestRowErrors(Of Line)(errLog, Nothing, gridLines, cdtpLines, AddressOf MyDataTester.Test)
        TestRowErrors(Of Transformer)(errLog, Nothing, gridTransformers, cdtpTrans, AddressOf MyDataTester.Test)
        TestRowErrors(Of Switch)(errLog, Nothing, gridSwitches, cdtpSwitches, AddressOf MyDataTester.Test)
        TestRowErrors(Of DieselTank)(errLog, Nothing, gridDTanks, cdtpDTanks, AddressOf MyDataTester.Test)
        TestRowErrors(Of PropaneTank)(errLog, Nothing, gridPTanks, cdtpPTanks, AddressOf MyDataTester.Test)
        TestRowErrors(Of ThermalLoad)(errLog, Nothing, gridThermLoads, cdtpThermLoads, AddressOf MyDataTester.Test)
        TestRowErrors(Of Node)(errLog, Nothing, gridNodes, cdtpNodes, AddressOf MyDataTester.Test)
        TestRowErrors(Of MicrogridDesignOptionNodeInsertion)(errLog, Nothing, gridNodeInserts, cdtpLineBreaks, AddressOf MyDataTester.Test)

        Dim boLog As New Log()
        Dim busOptLog As Log = UpdateRowErrors(Of BusDesignOption)(gridBusOpts, AddressOf MyDataTester.Test, True)
        boLog.Merge(busOptLog)
        errLog.Merge(busOptLog)
        TestRowErrors(Of DieselGenerator)(errLog, boLog, gridDGens, cdtpDGens, AddressOf MyDataTester.Test)
        TestRowErrors(Of PropaneGenerator)(errLog, boLog, gridPGens, cdtpPGens, AddressOf MyDataTester.Test)
        TestRowErrors(Of NaturalGasGenerator)(errLog, boLog, gridNGGens, cdtpNGGens, AddressOf MyDataTester.Test)
        TestRowErrors(Of SolarGenerator)(errLog, boLog, gridSGens, cdtpSGens, AddressOf MyDataTester.Test)
        TestRowErrors(Of WindGenerator)(errLog, boLog, gridWGens, cdtpWGens, AddressOf MyDataTester.Test)
        TestRowErrors(Of HydroGenerator)(errLog, boLog, gridHGens, cdtpHGens, AddressOf MyDataTester.Test)
        TestRowErrors(Of Battery)(errLog, boLog, gridBats, cdtpBats, AddressOf MyDataTester.Test)
        TestRowErrors(Of Inverter)(errLog, boLog, gridInverters, cdtpInvs, AddressOf MyDataTester.Test)
        TestRowErrors(Of UninterruptiblePowerSupply)(errLog, boLog, gridUPSs, cdtpUPSs, AddressOf MyDataTester.Test)
        TestRowErrors(Of LoadSection)(errLog, boLog, gridLoadSects, cdtpLoads, AddressOf MyDataTester.Test)
        cdtpBusOpts.ImageIndex = If(boLog.IsEmpty, -1, boLog.MostSeriousEntryCategory)

        Return errLog
    End Function

    Private Sub TestRowErrors(Of EntT)(errLog As Log, boLog As Log, grid As C1FlexGrid, tabPage As C1DockingTabPage, testFunc As Func(Of EntT, Log))
        Dim gridLog As Log = UpdateRowErrors(grid, testFunc, True)
        ' The most serious category is the image index, so the tab's image list follows the
        ' category order; -1 clears the icon.
        If tabPage IsNot Nothing Then tabPage.ImageIndex = If(gridLog.IsEmpty, -1, gridLog.MostSeriousEntryCategory)
        If boLog IsNot Nothing Then boLog.Merge(gridLog)
        errLog.Merge(gridLog)
    End Sub

End Class
