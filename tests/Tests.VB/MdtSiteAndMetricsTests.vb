Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports Common.Wizard.GUI
Imports Common.Serialization
Imports MDT
Imports MDT.GUI
Imports Tests.VB.MdtGuiTests

Public Class MdtSiteAndMetricsTests
    Private Shared Function Page(Of T As Form)(main As frmMDT) As T ' a new model with one microgrid, on the input page of form T
        Handle(main, "OnFileNew", EventArgs.Empty)
        Handle(main, "cmsItemAddMicrogrid_Click", Nothing, EventArgs.Empty)
        Dim wg = DirectCast(M(main, "wgInput"), WizardGrid)
        wg.CurrentEntry = Entry(wg, GetType(T).Name) : Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().Single()
    End Function

    ' Missions page: typing on the Mission Functions new-row line adds a mission function.
    <Fact> Public Sub MissionFunctionCanBeAdded()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            Dim grid = DirectCast(M(M(Page(Of frmMissions)(main), "ucMissionEdit"), "gridMissionFuncs"), C1FlexGrid)
            grid.StartEditing(grid.Rows.Count - 1, grid.Cols("StringID").Index)
            grid.FinishEditing()
            Assert.Single(Driver.INSTANCE.Site.MissionFunctions)
        End Sub)
    End Sub

    ' Metrics page: after a click in a cell of the microgrid's row, a double-clicked available metric joins its metrics.
    <Fact> Public Sub MetricDoubleClickedAfterACellClickJoinsTheMicrogrid()
        SpecDbServer.InitializeModelDB()
        OnMainWindow(Sub(main)
            Dim frm = Page(Of frmMGConstraints)(main)
            Dim mgs = DirectCast(M(frm, "gridMicrogrids"), C1FlexGrid)
            mgs.Select(mgs.Rows.Fixed, mgs.Cols("Notes").Index) : Application.DoEvents()
            Dim mg = DirectCast(mgs.Rows(mgs.Rows.Fixed).DataSource, Microgrid), before = mg.Constraints.Count
            Dim avail = DirectCast(M(M(frm, "ucEditMGCons"), "gridAvailCostMetrics"), C1FlexGrid)
            Dim cell = avail.GetCellRect(avail.Rows.Fixed, avail.Cols.Fixed)
            Handle(M(frm, "ucEditMGCons"), "mgProtoGrid_MouseDoubleClick", avail, New MouseEventArgs(MouseButtons.Left, 2, cell.X + 2, cell.Y + 2, 0))
            Assert.Equal(before + 1, mg.Constraints.Count)
        End Sub)
    End Sub

    ' Water network metrics: the editor offers the water metrics to pick, and a picked one joins the network.
    <Fact> Public Sub WaterMetricsAreOfferedAndAPickedOneJoinsTheNetwork()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim wn As New WaterNetwork(d.Site, "WN1"), before = wn.Constraints.Count
        Using frm As New Global.Common.Application.GUI.frmBase(), ed As New ucEditWNConstraints()
            frm.Controls.Add(ed) : frm.Show() : Application.DoEvents()
            ed.WaterNetwork = wn
            Dim load = DirectCast(M(ed, "gridAvailLoadMetrics"), C1FlexGrid), cost = DirectCast(M(ed, "gridAvailCostMetrics"), C1FlexGrid)
            Assert.Equal(load.Rows.Fixed + 1, load.Rows.Count)
            Assert.Equal(cost.Rows.Fixed + 2, cost.Rows.Count)
            Handle(ed, "AddWaterNetMetricToChosen", load, load.Rows.Fixed)
            Assert.IsType(Of MDT.PRM.WaterAvailabilityConstraint)(wn.Constraints.Last())
            Assert.Equal(before + 1, wn.Constraints.Count)
            frm.Close()
        End Using
    End Sub

    ' The solar and hydro data grids keep one row per time period; a row past a shorter data list reads 0 as the
    ' grid paints it, and a write to it is dropped.
    <Fact> Public Sub SolarAndHydroRowsPastTheirDataReadZero()
        SpecDbServer.InitializeModelDB()
        Dim sr As New SolarResource(), hr As New HydroResource()
        Dim sRow As New ucSolarResource.SolarDataRow(sr, TimeSpan.Zero, sr.LoadDataList.Count + 5)
        Assert.Equal(0.0, sRow(0)) : sRow(0) = 5.0
        Dim hRow As New ucHydroResource.HydroDataRow(hr, TimeSpan.Zero, hr.LoadDataList.Count + 5)
        Assert.Equal(0.0, hRow(0)) : hRow(0) = 5.0
    End Sub

    ' A mission copied within its site watches its nested operator nodes: a function added under one is
    ' reported as a mission change.
    <Fact> Public Sub CopiedMissionReportsAdditionsUnderNestedNodes()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mf1 As New MissionFunction(d.Site, "MF1"), mf2 As New MissionFunction(d.Site, "MF2")
        d.Site.MissionFunctions.Add(mf1) : d.Site.MissionFunctions.Add(mf2)
        Dim ms As New Mission(d.Site, "M1"), orNode As New DRANONO.OrNode()
        ms.MissionFunctions.AddChild(orNode) : orNode.AddChild(mf1)
        Dim copy As New Mission(ms), added = 0
        AddHandler copy.AddedMissionFunctionNode, Sub(s, a) added += 1
        DirectCast(copy.MissionFunctions.ChildNodes.Single(), DRANONO.OrNode).AddChild(mf2, New Global.Common.Undoing.UndoPack(""))
        Assert.Equal(1, added)
    End Sub

    ' A microgrid gathers its lines that have failure modes or fragility curves.
    <Fact> Public Sub MicrogridGathersItsFailingAndFragileLines()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim ln As New Line(mg, "Line1") : mg.Lines.Add(ln)
        ln.FailureModes.Add(New FailureMode("Line failure"))
        ln.FragilityCurves.Add(New Hazard("Flood"), New FragilityCurve("Flood curve"))
        Assert.Same(ln, Assert.Single(mg.GatherAllFailureElements()))
        Assert.Same(ln, Assert.Single(mg.GatherAllFragileElements()))
    End Sub

    ' The islanded settings of a microgrid with propane tanks alone keep a tank's infinite-fuel flag over a save.
    <Fact> Public Sub InfinitePropaneOfAPropaneOnlyMicrogridIsSaved()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim tank As New PropaneTank(mg, "PT1") : mg.PropaneTanks.Add(tank)
        d.PRMSettings.MicrogridSettings(mg).UseInfinitePropane(tank) = True
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mbf")
        Dim saveLog = SerializerUtils.GetSerializer("SAVE INPUT", SerializerUtils.FindFileFormat("SAVE INPUT", ".mbf", True), path).Save("INPUT", d)
        Assert.False(saveLog.HasErrors, saveLog.ToString())
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        Dim loadLog = SerializerUtils.GetSerializer("OPEN INPUT", SerializerUtils.FindFileFormat("OPEN INPUT", ".mbf", True), path).Load("INPUT", d, Nothing)
        IO.File.Delete(path)
        Assert.False(loadLog.HasErrors, loadLog.ToString())
        Dim mg2 = d.Site.Microgrids.Single(Function(m) m.StringID = "MG1")
        Assert.True(d.PRMSettings.MicrogridSettings(mg2).UseInfinitePropane(mg2.PropaneTanks.Single()))
    End Sub

    ' A load of two load sets: a stored profile of another period given to the first set is refused and not kept.
    <Fact> Public Sub UnsyncedProfileForTheFirstOfTwoLoadSetsIsRefused()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim b As New Bus(mg, "B1") : mg.Busses.Add(b)
        Dim ls As New LoadSection(b, "L1") : b.LoadSections.Add(ls)
        ls.LoadDataSets.Add(New LoadDataWithTier("D1", ls)) : ls.LoadDataSets.Add(New LoadDataWithTier("D2", ls))
        Dim prof As New StoredTierLoadConfiguration() With {.Interval = ls.Interval, .IntervalUnits = ls.IntervalUnits,
            .Period = ls.Period + 1, .PeriodUnits = ls.PeriodUnits}
        ls.LoadDataSets(0).StoredConfiguration = prof
        Assert.Null(ls.LoadDataSets(0).StoredConfiguration)
    End Sub
End Class
