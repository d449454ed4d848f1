Imports MDT
Imports Common.Distributions

''' <summary>
''' Both tests add specifications to Driver.INSTANCE, write them with SynchronizeSpecificationsDB,
''' read rows back through the typed table adapters, and end by removing the specs and synchronizing
''' again.
''' </summary>
Public Class SpecRoundTripTest
    ' Specifications written to the specification database read back as they were: exponential
    ' distributions keep their rate, and UPS efficiencies keep their places (0 to 100 percent).
    <Fact>
    Public Sub SpecificationsReadBackWhatTheModelWrites()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        ' The start-failure MTTR and both failure-mode distributions are exponentials given
        ' distinct rates (4, 0.0005, 0.125), so a rate written to the wrong field would show up.
        Dim dg As New DieselGeneratorSpec("RT DG") With {.Capacity = 100, .StartFailureMTTR = New Exponential(4.0, 0.0)}
        dg.FailureModes.Add(New FailureMode("RT failure") With {.MTBF = New Exponential(0.0005, 0.0), .MTTR = New Exponential(0.125, 0.0)})
        d.DieselGeneratorSpecifications.Add(dg)
        Dim ups As New UPSSpec("RT UPS")
        ' Charge efficiencies rise by 0.1 per index from 0.5 and discharge ones from 0.45, so each
        ' place holds a distinct value and a shift of places would fail the array comparison.
        For k = 0 To ups.NumberOfEfficiencyValues - 1
            ups.ChargeEfficiencies(k) = 0.5 + 0.1 * k : ups.DischargeEfficiencies(k) = 0.45 + 0.1 * k
        Next
        d.UninterruptiblePowerSupplySpecifications.Add(ups)
        Assert.False(d.SynchronizeSpecificationsDB(Nothing).HasErrors)

        ' Single requires exactly one failure-mode row owned by dg; its distribution strings are
        ' parsed back and the rates compared to twelve decimal places.
        Dim fm = New SpecificationDBDataSetTableAdapters.FailureModesTableAdapter().GetData().Single(Function(r) r.OwnerGUID = dg.GUID)
        Assert.Equal(0.0005, CType(UtilFuncs.ParseDistributionDBString(fm.MTBFDistStr), Exponential).Lambda, 12)
        Assert.Equal(0.125, CType(UtilFuncs.ParseDistributionDBString(fm.MTTRDistStr), Exponential).Lambda, 12)
        Dim dgRow = New SpecificationDBDataSetTableAdapters.DieselGeneratorSpecsTableAdapter().GetData().Single(Function(r) r.GUID = dg.GUID)
        ' The start-failure MTTR is read back through the DieselGeneratorSpec constructor that
        ' takes a table row.
        Assert.Equal(4.0, CType(New DieselGeneratorSpec(dgRow).StartFailureMTTR, Exponential).Lambda, 12)
        Dim upsRow = New SpecificationDBDataSetTableAdapters.UPSSpecsTableAdapter().GetData().Single(Function(r) r.GUID = ups.GUID)
        Dim back As New UPSSpec(upsRow)
        Assert.Equal(ups.ChargeEfficiencies.ToArray(), back.ChargeEfficiencies.ToArray())
        Assert.Equal(ups.DischargeEfficiencies.ToArray(), back.DischargeEfficiencies.ToArray())

        ' The specs are removed and synchronized once more; this result is not checked.
        d.DieselGeneratorSpecifications.Remove(dg) : d.UninterruptiblePowerSupplySpecifications.Remove(ups)
        d.SynchronizeSpecificationsDB(Nothing)
    End Sub

    ' A failure mode row deleted from the database behind the model (as the database manager may) fails its
    ' owner's update; the next specification's new failure mode is written all the same.
    <Fact>
    Public Sub FailedFailureModeUpdateLeavesTheNextSpecsSaved()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        Dim a As New DieselGeneratorSpec("FM A"), b As New DieselGeneratorSpec("FM B")
        Dim fa As New FailureMode("A failure") With {.MTBF = New Exponential(0.001, 0.0), .MTTR = New Exponential(0.5, 0.0)}
        a.FailureModes.Add(fa)
        d.DieselGeneratorSpecifications.Add(a) : d.DieselGeneratorSpecifications.Add(b)
        Assert.False(d.SynchronizeSpecificationsDB(Nothing).HasErrors)
        Dim fmAdapter As New SpecificationDBDataSetTableAdapters.FailureModesTableAdapter()
        Dim rows = fmAdapter.GetData()
        ' Deleting fa's row and writing that with Update leaves the database without a failure
        ' mode the model still holds.
        rows.Single(Function(r) r.GUID = fa.GUID).Delete()
        fmAdapter.Update(rows)

        ' Changing fa makes the next sync update a row that is gone, so HasErrors is expected; b's
        ' new failure mode must still be written as exactly one row.
        fa.MTBF = New Exponential(0.002, 0.0)
        b.FailureModes.Add(New FailureMode("B failure") With {.MTBF = New Exponential(0.001, 0.0), .MTTR = New Exponential(0.5, 0.0)})
        Assert.True(d.SynchronizeSpecificationsDB(Nothing).HasErrors)
        Assert.Single(fmAdapter.GetData().Where(Function(r) r.OwnerGUID = b.GUID))

        d.DieselGeneratorSpecifications.Remove(a) : d.DieselGeneratorSpecifications.Remove(b)
        d.SynchronizeSpecificationsDB(Nothing)
    End Sub
End Class
