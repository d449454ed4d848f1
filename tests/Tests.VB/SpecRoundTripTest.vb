Imports MDT
Imports Common.Distributions

Public Class SpecRoundTripTest
    ' Specifications written to the specification database read back as they were: exponential
    ' distributions keep their rate, and UPS efficiencies keep their places (0 to 100 percent).
    <Fact>
    Public Sub SpecificationsReadBackWhatTheModelWrites()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        Dim dg As New DieselGeneratorSpec("RT DG") With {.Capacity = 100, .StartFailureMTTR = New Exponential(4.0, 0.0)}
        dg.FailureModes.Add(New FailureMode("RT failure") With {.MTBF = New Exponential(0.0005, 0.0), .MTTR = New Exponential(0.125, 0.0)})
        d.DieselGeneratorSpecifications.Add(dg)
        Dim ups As New UPSSpec("RT UPS")
        For k = 0 To ups.NumberOfEfficiencyValues - 1
            ups.ChargeEfficiencies(k) = 0.5 + 0.1 * k : ups.DischargeEfficiencies(k) = 0.45 + 0.1 * k
        Next
        d.UninterruptiblePowerSupplySpecifications.Add(ups)
        Assert.False(d.SynchronizeSpecificationsDB(Nothing).HasErrors)

        Dim fm = New SpecificationDBDataSetTableAdapters.FailureModesTableAdapter().GetData().Single(Function(r) r.OwnerGUID = dg.GUID)
        Assert.Equal(0.0005, CType(UtilFuncs.ParseDistributionDBString(fm.MTBFDistStr), Exponential).Lambda, 12)
        Assert.Equal(0.125, CType(UtilFuncs.ParseDistributionDBString(fm.MTTRDistStr), Exponential).Lambda, 12)
        Dim dgRow = New SpecificationDBDataSetTableAdapters.DieselGeneratorSpecsTableAdapter().GetData().Single(Function(r) r.GUID = dg.GUID)
        Assert.Equal(4.0, CType(New DieselGeneratorSpec(dgRow).StartFailureMTTR, Exponential).Lambda, 12)
        Dim upsRow = New SpecificationDBDataSetTableAdapters.UPSSpecsTableAdapter().GetData().Single(Function(r) r.GUID = ups.GUID)
        Dim back As New UPSSpec(upsRow)
        Assert.Equal(ups.ChargeEfficiencies.ToArray(), back.ChargeEfficiencies.ToArray())
        Assert.Equal(ups.DischargeEfficiencies.ToArray(), back.DischargeEfficiencies.ToArray())

        d.DieselGeneratorSpecifications.Remove(dg) : d.UninterruptiblePowerSupplySpecifications.Remove(ups)
        d.SynchronizeSpecificationsDB(Nothing)
    End Sub
End Class
