Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports MDT
Imports MDT.GUI
Imports Tests.VB.MdtGuiTests

Public Class MdtResultsViewTests
    ' A parameter study's results form hands its view manager to the response values chart in its own OnLoad,
    ' while the chart's tab is hidden: the chart takes it unloaded and fills its grid once it is shown.
    <Fact> Public Sub ResponseValuesChartTakesAManagerBeforeItIsShown()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        d.Site.Microgrids.Clear()
        Dim mg = MdtModelTests.Build(d, Nothing, Nothing), dg = mg.Busses(0).DieselGenerators(0)
        Dim cable As New LineSpec("Cable") : d.LineSpecifications.Add(cable)
        For Each ln In mg.Lines : ln.Specifications.Add(cable) : Next
        Dim spec As New DieselGeneratorSpec("DG 150 kW") With {.Capacity = 150} : d.DieselGeneratorSpecifications.Add(spec)
        dg.Specifications.Add(spec)
        Dim vm = RunStudy(d, dg) ' the generator's study of its two sizes

        Using host As New Form, chart As New ucResponseValuesChart With {.Dock = DockStyle.Fill}
            chart.ViewManager = vm
            host.Controls.Add(chart) : host.Show() : Application.DoEvents()
            Dim grid = DirectCast(M(chart, "gridSpecs"), C1FlexGrid)
            Assert.Equal(2, grid.Rows.Cast(Of Row)().Count(Function(r) TypeOf r.DataSource Is DieselGeneratorSpec))
        End Using
    End Sub

    ' A study of the second of two microgrids (the first pasted as the second): the solver's copy of the site
    ' takes the selections into the studied microgrid alone, and the chart finds the varied generator there
    ' and plots that microgrid's purchase cost for each size.
    <Fact> Public Sub StudyOfTheSecondMicrogridRunsAndIsCharted()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        d.Site.Microgrids.Clear()
        Dim mg1 = MdtModelTests.Build(d, Nothing, Nothing)
        Dim cable As New LineSpec("Cable") : d.LineSpecifications.Add(cable)
        For Each ln In mg1.Lines : ln.Specifications.Add(cable) : Next
        Dim mg2 = DirectCast(mg1.Clone(d.Site), Microgrid) : mg2.StringID = "MG2" : d.Site.Microgrids.Add(mg2)
        Dim dg = mg2.Busses(0).DieselGenerators(0)
        Dim spec As New DieselGeneratorSpec("DG 150 kW") With {.Capacity = 150, .Cost = 7} : d.DieselGeneratorSpecifications.Add(spec)
        dg.Specifications.Add(spec)
        Dim vm = RunStudy(d, dg)

        Using host As New Form, chart As New ucResponseValuesChart With {.Dock = DockStyle.Fill}
            chart.ViewManager = vm
            host.Controls.Add(chart) : host.Show() : Application.DoEvents()
            Dim grid = DirectCast(M(chart, "gridSpecs"), C1FlexGrid)
            Assert.Equal(2, grid.Rows.Cast(Of Row)().Count(Function(r) TypeOf r.DataSource Is DieselGeneratorSpec))
            Dim costs = DirectCast(M(chart, "chrtRespVals"), C1.Win.C1Chart.C1Chart).ChartGroups.Group0.ChartData.SeriesList(0)
            Assert.Equal("Purchase Cost", costs.Label)
            Assert.Equal({0.0, 7.0}, {CDbl(costs.Y(0)), CDbl(costs.Y(1))})
        End Using
    End Sub

    ' The study of the generator's sizes, set up as the main window's Run sets it up, and run to its end.
    Private Shared Function RunStudy(d As Driver, dg As DieselGenerator) As DRANONO.ResultViewManager
        d.ParameterStudyConfiguration = New ParameterStudyConfig()
        For Each s In dg.Specifications : d.ParameterStudyConfiguration.AddSpecification(dg, s) : Next
        d.ParameterStudySolver = New ParameterStudySolver(d.Site, d.ParameterStudyConfiguration)
        d.ParameterStudySolver.CopyResponseGroups(d.Solver)
        d.ParameterStudySolver.Evaluator = DirectCast(d.Solver.Evaluator.Clone(False), DRANONO.Evaluator)
        d.ParameterStudySolver.FitnessAssessor = DirectCast(d.Solver.FitnessAssessor.Clone(False), DRANONO.FitnessAssessor)
        Dim ri As DRANONO.SolverRunInfo = d.GetCurrentRunInfo(Driver.AnalysisTypeEnum.PARAMETER_STUDY)
        ri.Solver.Evaluator = New MDT.PRM.Evaluator(TryCast(ri.Solver.Evaluator, DRANONO.SOSEvaluator), False)
        Assert.False(ri.Solver.Setup(Nothing).HasErrors)
        While Not ri.Solver.IsFinishedStepping : ri.Solver.Run(Nothing) : End While
        ri.Solver.TakeDown(Nothing)
        Dim vm As New DRANONO.ResultViewManager : vm.SolverRunInfos.Add(ri)
        Return vm
    End Function

    ' A diagram's properties grid first shows its empty default (no microgrid yet, as a results form's diagram
    ' loads) and then a microgrid: the grid ends its update on the empty one, so it draws the microgrid's rows.
    <Fact> Public Sub DiagramPropertiesGridDrawsAfterAnEmptySelection()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Using host As New Form, diagram As New ucDiagram With {.Dock = DockStyle.Fill}
            host.Controls.Add(diagram) : host.Show() : Application.DoEvents()
            Dim pg = M(diagram, "pgProperties"), grid = DirectCast(M(pg, "gridProps"), C1FlexGrid)
            Handle(pg, "application_Idle", Nothing, EventArgs.Empty) ' the idle pass that rebuilds the grid
            Assert.Equal(grid.Rows.Fixed, grid.Rows.Count)
            diagram.Initialize(mg) : Handle(pg, "application_Idle", Nothing, EventArgs.Empty)
            Assert.True(grid.Rows.Count > grid.Rows.Fixed)
            Assert.True(grid.Redraw)
        End Using
    End Sub

    ' The load report asks each tier from the first with demand to the last whether it has statistics: a tier
    ' between whose load records all count 0 (and with no drop record, as the evaluator writes none) has none.
    <Fact> Public Sub LoadTierWithoutRecordsHasNoStatistics()
        Dim s As New LoadedStatistics()
        For tier = 0 To 1
            Dim n As ULong = If(tier = 0, 1UL, 0UL), e As Double = If(tier = 0, 10.0, 0.0)
            s.SetTotalLoadServedStatistics(tier, e, e, e, n, 0) : s.SetTotalLoadNotServedStatistics(tier, 0, 0, 0, n, 0)
            s.SetPostStartupLoadServedStatistics(tier, e, e, e, n, 0) : s.SetPostStartupLoadNotServedStatistics(tier, 0, 0, 0, n, 0)
            s.SetOutagesOnlyLoadNotServedStatistics(tier, 0, 0, 0, n, 0)
        Next
        Assert.True(s.HasStatisticsForTier(0))
        Assert.False(s.HasStatisticsForTier(1))
    End Sub

    ' A microgrid given to the design options editor after it has loaded reaches its diesel and propane tank
    ' pickers too, so they list that microgrid's tanks.
    <Fact> Public Sub DesignOptionTankPickersTakeAMicrogridSetAfterLoad()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim dt As New DieselTank(mg, "DT1") : mg.DieselTanks.Add(dt)
        Dim pt As New PropaneTank(mg, "PT1") : mg.PropaneTanks.Add(pt)
        Using host As New Form, uc As New ucEditMGDesignOptions With {.Dock = DockStyle.Fill}
            host.Controls.Add(uc) : host.Show() : Application.DoEvents()
            uc.Microgrid = mg
            For Each n In {"_dTankEditor", "_pTankEditor"}
                Dim picker = uc.GetType().GetField(n, F).GetValue(uc)
                Dim grid = DirectCast(picker.GetType().GetProperty("Grid").GetValue(picker), C1FlexGrid)
                Dim tanks = Enumerable.Range(grid.Rows.Fixed, grid.Rows.Count - grid.Rows.Fixed).Select(Function(r) grid(r, grid.Cols("Tanks").Index))
                Assert.Contains(If(n = "_dTankEditor", CObj(dt), pt), tanks)
            Next
        End Using
    End Sub
End Class
