Imports MDT
Imports Common.Serialization

Public Class MdtModelTests
    ' One microgrid: a bus with a load section, a diesel generator and the line between bus and load; a water
    ' pump hangs on the bus through a line of its own.
    Friend Shared Function Build(d As Driver, ByRef pump As WaterPump, ByRef pumpLine As Line) As Microgrid
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim bus As New Bus(mg, "Bus1") : mg.Busses.Add(bus)
        Dim yrs = Common.Time.TimeAccumulation.Units.Years
        Dim ls As New LoadSection(bus, "Load1") With {.Period = 1, .Interval = 1, .PeriodUnits = yrs, .IntervalUnits = yrs}
        ls.LoadDataSets.Add(New LoadDataWithTier("Load1 data", ls, 50.0) With {.LoadTier = d.LoadTiers(0)})
        bus.LoadSections.Add(ls)
        Dim spec As New DieselGeneratorSpec("DG 100 kW") With {.Capacity = 100}
        d.DieselGeneratorSpecifications.Add(spec)
        Dim dg As New DieselGenerator(bus, "DG1") : dg.Specifications.Add(spec) : bus.DieselGenerators.Add(dg)
        Dim ln As New Line(mg, "Line1") : mg.Lines.Add(ln) : ln.FirstNode = bus : ln.SecondNode = ls
        Dim wn As New WaterNetwork(d.Site, "WN1")
        pump = New WaterPump(wn, bus, "Pump1") : wn.Pumps.Add(pump) : bus.LoadSections.Add(pump)
        pumpLine = New Line(mg, "PumpLine") : mg.Lines.Add(pumpLine) : pumpLine.FirstNode = bus : pumpLine.SecondNode = pump
        Return mg
    End Function

    <Fact>
    Public Sub SiteSavesReloadsAndRunsIslanded()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings() ' a new model, as File New makes it
        Dim pump As WaterPump = Nothing, pumpLine As Line = Nothing
        Build(d, pump, pumpLine)

        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mbf")
        Dim saveLog = SerializerUtils.GetSerializer("SAVE INPUT", SerializerUtils.FindFileFormat("SAVE INPUT", ".mbf", True), path).Save("INPUT", d)
        Assert.False(saveLog.HasErrors, saveLog.ToString())
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        Dim loadLog = SerializerUtils.GetSerializer("OPEN INPUT", SerializerUtils.FindFileFormat("OPEN INPUT", ".mbf", True), path).Load("INPUT", d, Nothing)
        Assert.False(loadLog.HasErrors, loadLog.ToString())
        IO.File.Delete(path)
        Dim mg = d.Site.Microgrids.Single(Function(m) m.StringID = "MG1")
        Assert.Equal(2, mg.Lines.Count)
        Assert.Equal("DG1", mg.Busses.Single().DieselGenerators.Single().StringID)

        Dim ri As DRANONO.SolverRunInfo = d.GetCurrentRunInfo(Driver.AnalysisTypeEnum.ISLANDED)
        d.SolverRunInfos.Add(ri)
        Dim solver = ri.Solver
        Assert.False(solver.Setup(Nothing).HasErrors)
        While Not solver.IsFinishedStepping
            solver.Run(Nothing)
        End While
        solver.TakeDown(Nothing)
        Assert.NotEmpty(ri.AllData.HighestIterationData)
    End Sub

    ' WaterPump's handler of its microgrid's RemovedLine: with no line left to a bus, the pump leaves the bus.
    <Fact>
    Public Sub RemovingThePumpsLineDetachesItFromTheBus()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim pump As WaterPump = Nothing, pumpLine As Line = Nothing
        Dim mg = Build(d, pump, pumpLine)
        Dim bus = pump.Bus
        Assert.Contains(pump, bus.LoadSections)
        mg.Lines.Remove(pumpLine)
        Assert.Null(pump.Bus)
        Assert.DoesNotContain(pump, bus.LoadSections)
    End Sub

    ' A specification table that lost its null row gets it back from the sync, which reports it through the
    ' caller's follow-up (here the water pump's warning).
    <Fact>
    Public Sub SyncWritesBackAMissingNullSpecAndWarns()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        Dim ds = DirectCast(GetType(Driver).GetField("sdbDataSet", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d), SpecificationDBDataSet)
        Dim nullRow = ds.WaterPumpSpecs.Single(Function(r) r.Guid = Guid.Empty)
        ds.WaterPumpSpecs.RemoveWaterPumpSpecsRow(nullRow) : ds.WaterPumpSpecs.AcceptChanges()
        Dim errs = d.SynchronizeSpecificationsDB(Nothing)
        Assert.Contains("null water pump specification (empty GUID)", errs.ToString())
        Assert.Single(ds.WaterPumpSpecs.Where(Function(r) r.Guid = Guid.Empty))
    End Sub

    ' An operations metric its microgrid does not hold is reported by the check it logs through.
    <Fact>
    Public Sub UnownedMetricIsReported()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim m As New MDT.PRM.SilentWatchConstraint(mg)
        Assert.Contains("has not been added to the Microgrid", m.CheckIsOwned(Nothing).ToString())
        mg.Constraints.Add(m)
        Assert.DoesNotContain("has not been added", m.CheckIsOwned(Nothing).ToString())
    End Sub

    ' frmMDT's Save As builds its dialog's filter from the formats the driver registers under "SAVE INPUT".
    <Fact>
    Public Sub SaveAsOffersTheModelFormats()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        Dim map = Driver.FileFormatManager.CreateFilterMap("SAVE INPUT")
        Assert.Contains("*.mbf", map.Filter)
        Assert.Contains("*.mjf", map.Filter)
    End Sub

    ' A tank's name change is checked against the tanks of its own kind: a propane tank takes a new name, a
    ' diesel tank is refused the name of another diesel tank.
    <Fact>
    Public Sub TanksAreRenamedAgainstTheirOwnKind()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim pt As New PropaneTank(mg, "P1") : mg.PropaneTanks.Add(pt)
        pt.StringID = "P2"
        Assert.Equal("P2", pt.StringID)
        Dim t1 As New DieselTank(mg, "T1"), t2 As New DieselTank(mg, "T2")
        mg.DieselTanks.Add(t1) : mg.DieselTanks.Add(t2)
        t2.StringID = "T1"
        Assert.Equal("T2", t2.StringID)
    End Sub

    ' Copying a design option whose node insertion has no line yet gives a copy whose insertion has none.
    <Fact>
    Public Sub DesignOptionWithAnInsertionWithoutALineCanBeCopied()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim opt As New MicrogridDesignOption(mg, "Opt1")
        opt.NodeInsertions.Add(New MicrogridDesignOptionNodeInsertion(mg, "Ins1"))
        Dim cl = DirectCast(opt.Clone(), MicrogridDesignOption)
        Assert.Null(cl.NodeInsertions.Single().Line)
    End Sub

    ' A design option that holds nothing fails the input check as having no components.
    <Fact>
    Public Sub EmptyDesignOptionIsReported()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg As New Microgrid(d.Site, "MG1") : d.Site.Microgrids.Add(mg)
        Dim opt As New MicrogridDesignOption(mg, "Opt1")
        Assert.Contains("does not have any components", opt.CheckForEmptyOption(Nothing).ToString())
    End Sub

    ' A line named after its nodes with text of its own after that is not default-named: a node's new name
    ' leaves it as it is, while a line with the plain default name follows the node.
    <Fact>
    Public Sub LineKeepsItsOwnNameWhenANodeIsRenamed()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim pump As WaterPump = Nothing, pumpLine As Line = Nothing
        Dim mg = Build(d, pump, pumpLine)
        Dim ln = mg.Lines.Single(Function(l) l.StringID = "Line1")
        ln.StringID = "Line ""Bus1"" to ""Load1"" feeder"
        pumpLine.StringID = "Line ""Bus1"" to ""Pump1"""
        mg.Busses.Single().StringID = "Bus2"
        Assert.Equal("Line ""Bus1"" to ""Load1"" feeder", ln.StringID)
        Assert.Equal("Line ""Bus2"" to ""Pump1""", pumpLine.StringID)
    End Sub

    ' A dependency term whose variable goes from a design option (with a realization chosen) to an asset still
    ' shows its choice; the realization's name is no specification of the asset.
    <Fact>
    Public Sub DependencyTermTakesAnAssetAfterARealization()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim mg = Build(d, Nothing, Nothing)
        Dim mdo As New MicrogridDesignOption(mg, "DO1") : mg.DesignOptions.Add(mdo)
        Dim term As New DependencyTerm With {.OptionEntity = mdo}
        term.SuboptionEntity = "Realization 1"
        term.OptionEntity = mg.Busses.Single().DieselGenerators.Single()
        Assert.Equal(String.Empty, term.SuboptionDisplayName)
    End Sub

    ' The water service report of a site names each tier of its results, also one the model no longer has
    ' (renamed after the run), and its header gives the site's total DBT time.
    <Fact>
    Public Sub DemandReportNamesATierTheModelNoLongerHas()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim sr As New SiteRealization(d.Site) With {.PowerUtilityStatistics = New PowerUtilityStatistics()}
        Dim ds As New DemandStatistics()
        ds.SetTotalDemandServedStatistics("Old tier", 1, 1, 1, 1, 0)
        ds.SetTotalDemandNotServedStatistics("Old tier", 0, 0, 0, 1, 0)
        ds.SetPostStartupDemandServedStatistics("Old tier", 1, 1, 1, 1, 0)
        ds.SetPostStartupDemandNotServedStatistics("Old tier", 0, 0, 0, 1, 0)
        Dim rpt = ds.DemandReport(sr, New WaterNetwork(d.Site, "WN1").UnitSystem, False)
        Assert.Contains("Old tier", rpt)
        Assert.Contains("Total DBT Time", rpt)
    End Sub

    ' A thermal load's service report for a site with no DBT occurrence shows no load loss, not zero over zero.
    <Fact>
    Public Sub ThermalLoadReportOfASiteWithNoDBTShowsNoLoss()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim sr As New SiteRealization(d.Site) With {.PowerUtilityStatistics = New PowerUtilityStatistics()}
        Dim rpt = New ThermalLoadStatistics().LoadedReport(sr, False)
        Assert.Contains((0.0).ToString("p") & " of DBT Occurrences Suffered Some Load Loss", rpt)
    End Sub

    ' A voltage report given a site, as the diagram's voltage tooltip asks for it, counts the site's DBTs
    ' in its header.
    <Fact>
    Public Sub VoltageReportWithASiteCountsItsDBTs()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim sr As New SiteRealization(d.Site) With {.PowerUtilityStatistics = New PowerUtilityStatistics()}
        For Each stats As IVoltageStatistics In New IVoltageStatistics() {New BusStatistics(), New NodeStatistics(), New LoadSectionStatistics()}
            stats.SetVoltageStatistics(1, 1, 1, 1, 1, 1, 1, 0)
            Assert.Contains("DBT Occurrence", stats.VoltageReport(sr, Nothing, False))
        Next
    End Sub

    ' A model saved with no UI settings writes no configuration node; reopened, its drawing asks whether
    ' the configuration is empty.
    <Fact>
    Public Sub EmptyUIConfigurationReloads()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".bin")
        Try
            Assert.False(New BinarySerializer(file).Save("INPUT", New CustomSavedData()).HasErrors)
            Dim back As New CustomSavedData()
            Call New BinarySerializer(file).Load("INPUT", back)
            Assert.True(back.IsEmpty)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ' Binary files bind only the types the program's files hold: an example model still opens, and a file
    ' holding another type (a StringBuilder) is refused by the profile readers and the plain binary serializer.
    <Fact>
    Public Sub BinaryFilesBindOnlyTheTypesTheyHold()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")) : IO.Directory.CreateDirectory(dir)
        Try
            Dim model = IO.Path.Combine(dir, "islanded.mbf")
            IO.File.Copy(IO.Path.Combine(SpecDbServer.Root, "024_MDT/examples/islanded.mbf"), model)
            Dim log = SerializerUtils.GetSerializer("OPEN INPUT", SerializerUtils.FindFileFormat("OPEN INPUT", ".mbf", True), model).Load("INPUT", d, Nothing)
            Assert.False(log.HasErrors, log.ToString())
            Assert.Single(d.Site.Microgrids)

            Dim other = IO.Path.Combine(dir, "other.msrd")
            Dim ar As New Archive()
            For Each t In {GetType(StoredResourceProfile), GetType(StoredTierLoadConfiguration), GetType(TestEntity)}
                ar.AddEmptyNode(t).AddObject("Text", New System.Text.StringBuilder("text"))
            Next
            Using s As New IO.FileStream(other, IO.FileMode.Create)
                ar.WriteFormatted(New Runtime.Serialization.Formatters.Binary.BinaryFormatter(), s)
            End Using
            Assert.Throws(Of TypeLoadException)(Function() New StoredResourceProfile(other, d.Site).LoadResourceData())
            Assert.Contains("System.Text.StringBuilder", New StoredTierLoadConfiguration(other).LoadNotesOnly().ToString())
            Assert.Contains("System.Text.StringBuilder", New BinarySerializer(other, False).Load("TEST", New TestEntity()).ToString())
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' Generated data for a load of two years in daily steps has one step a day.
    <Fact>
    Public Sub GeneratedDataOfTwoYearsInDaysHasOneStepADay()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim pump As WaterPump = Nothing, pumpLine As Line = Nothing
        Dim ls = Build(d, pump, pumpLine).Busses.Single().LoadSections.OfType(Of LoadSection)().First()
        ls.Interval = 2 : ls.IntervalUnits = Common.Time.TimeAccumulation.Units.Years
        ls.Period = 1 : ls.PeriodUnits = Common.Time.TimeAccumulation.Units.Days
        Dim cfg = DataGeneratorConfig.GetDefaultBuildLoadConfiguration()
        cfg.ApplyTimeProperties(ls)
        Assert.Equal(730, cfg.TimeSteps)
    End Sub

    ' A PandaPower network whose bus rows carry the index values 1 and 11 (rows removed before it was saved):
    ' its line joins the buses that its from_bus and to_bus name.
    <Fact>
    Public Sub PandaPowerLineJoinsTheBusesItsIndexValuesName()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim table = Function(cols As String, idx As String, rows As String) _
            "{""_object"":" & Text.Json.JsonSerializer.Serialize($"{{""columns"":[{cols}],""index"":[{idx}],""data"":[{rows}]}}") & "}"
        Dim none = table("", "", "")
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".json")
        IO.File.WriteAllText(file, "{""_object"":{""bus"":" & table("""name"",""vn_kv""", "1,11", "[""B1"",0.4],[""B11"",0.4]") &
            ",""line"":" & table("""name"",""from_bus"",""to_bus"",""length_km""", "0", "[""L1"",11,1,1.0]") &
            ",""load"":" & none & ",""trafo"":" & none & ",""switch"":" & none & ",""gen"":" & none & "}}")
        Try
            Call New PandaPowerImporter().Import(file)
        Finally
            IO.File.Delete(file)
        End Try
        Dim ln = Driver.INSTANCE.Site.Microgrids.Single().Lines.Single()
        Assert.Equal("B11", DirectCast(ln.FirstNode, Bus).StringID)
        Assert.Equal("B1", DirectCast(ln.SecondNode, Bus).StringID)
    End Sub

    ' A ReNCAT result file without a service model section, or without a power source section, imports its
    ' subgrid's bus and facility, with only the missing section warned of.
    <Theory>
    <InlineData("serviceModel")>
    <InlineData("powerSources")>
    Public Sub ReNCATFileWithoutASectionImports(missing As String)
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".json")
        IO.File.WriteAllText(file, ("{""fileMetadata"":{""schemaVersion"":""1.0""},""infrastructure"":{""lines"":[{""id"":""L1"",""name"":""Line1""}]," &
            """switches"":[],""powerSources"":[],""facilities"":[{""id"":""F1"",""name"":""Fac1"",""line"":""L1"",""load_kW"":10}]," &
            """generatorPurchaseOptions"":{""discrete"":[]}},""serviceModel"":{""serviceLevels"":{}}," &
            """gridConfigurations"":[{""name"":""S1"",""switches"":[],""poweredSubgrids"":[{""powerLines"":[""L1""],""facilities"":{""powered"":[""F1""]}}]}]}").Replace($"""{missing}"":", """unused"":"))
        Dim log As Common.Logging.Log
        Try
            log = New ReNCATResultsImporter().Import(file)
        Finally
            IO.File.Delete(file)
        End Try
        Assert.DoesNotContain("Failed to import", log.ToString())
        Assert.Contains(missing, log.ToString())
        Assert.Equal("Fac1", Driver.INSTANCE.Site.Microgrids.Single().Busses.Single().LoadSections.Single().StringID)
    End Sub

    ' The market's price checks, called with no log, return a log that holds an unnamed price's error.
    <Fact>
    Public Sub MarketPriceChecksWithNoLogReportTheirItems()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim m = Driver.INSTANCE.MicrogridSizingCapability.Market
        m.NaturalGasPrices.Add(New NaturalGasPrice(m))
        m.ElectricityMarketPrices.Add(New ElectricityMarketPrice(m))
        m.FuelTypes.Add(New FuelType(m))
        Assert.True(m.CheckNaturalGasPrices().HasErrors)
        Assert.True(m.CheckElectricityMarketPrices().HasErrors)
        Assert.True(m.CheckFuelPrices().HasErrors)
    End Sub

    ' A copy of controller statistics carries their silent-watch time and start-time histogram.
    <Fact>
    Public Sub ControllerStatisticsCopyKeepsSilentWatchData()
        Dim st As New PRIDAVIKMicrogridControllerStatistics()
        st.SetSilentWatchTimeStatistics(1, 5, 6, 2, 3, 0.5)
        st.SilentWatchStartTimeOfDayHist.AddDataPoint(8, 2)
        Dim cp As New PRIDAVIKMicrogridControllerStatistics(st)
        Assert.Equal(2UL, cp.SilentWatchTime.Count)
        Assert.Equal(0.5, cp.SilentWatchTime.Variance)
        Assert.Equal(2.0, cp.SilentWatchStartTimeOfDayHist.ComputeValueSum())
    End Sub

    ' A generator made for the microgrid, with no bus yet: its references verify and it saves (an empty bus id).
    <Fact>
    Public Sub GeneratorWithoutABusVerifiesAndSaves()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim dg As New DieselGenerator(New Microgrid(d.Site, "MG1"))
        dg.VerifyAllReferencesResolved(Nothing)
        Dim node = New Archive(New Version(1, 0)).AddEmptyNode(GetType(DieselGenerator), dg.GUID.ToString())
        dg.Serialize(GetType(DieselGenerator), node, New Version(1, 0))
    End Sub

    ' Fixed times: mode A fails at 10 and takes 1 to repair, B would fail only at 1000. One breakdown gives
    ' MTBF 10 and MTTR 1; with modes that are never repaired the run ends at the first breakdown.
    <Fact>
    Public Sub ReliabilityIsAveragedOverTheBreakdownsSimulated()
        Dim a As New FailureMode("A") With {.MTBF = New Common.Distributions.Fixed(10.0), .MTTR = New Common.Distributions.Fixed(1.0)}
        Dim b As New FailureMode("B") With {.MTBF = New Common.Distributions.Fixed(1000.0), .MTTR = New Common.Distributions.Fixed(1.0)}
        Dim est = MDT.UtilFuncs.EstimateReliability({a, b}, 1)
        Assert.Equal(10.0, est.First, 6)
        Assert.Equal(1.0, est.Second, 6)
        a.MTTR = Nothing : b.MTTR = Nothing
        est = MDT.UtilFuncs.EstimateReliability({a, b})
        Assert.Equal(10.0, est.First, 6)
        Assert.Equal(Double.PositiveInfinity, est.Second)
    End Sub

    ' A pipe whose own name starts with its default name keeps it when an end junction is renamed.
    <Fact>
    Public Sub PipeKeepsItsOwnNameWhenAJunctionIsRenamed()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim wn As New WaterNetwork(d.Site, "WN1")
        Dim j1 As New WaterJunction(wn, "J1") : wn.Junctions.Add(j1)
        Dim j2 As New WaterJunction(wn, "J2") : wn.Junctions.Add(j2)
        Dim p As New WaterPipe(wn, "P1") : wn.Pipes.Add(p) : p.FirstNode = j1 : p.SecondNode = j2
        p.StringID = "Pipe ""J1"" to ""J2"" main"
        j1.StringID = "J3"
        Assert.Equal("Pipe ""J1"" to ""J2"" main", p.StringID)
    End Sub

    ' A tank of a water design option can be renamed.
    <Fact>
    Public Sub TankOfAWaterDesignOptionCanBeRenamed()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim wn As New WaterNetwork(d.Site, "WN1")
        Dim wdo As New WaterNetworkDesignOption(wn, "DO1") : wn.DesignOptions.Add(wdo)
        Dim t As New WaterStorageTank(wn, "T1") : wdo.Tanks.Add(t)
        t.StringID = "T2"
        Assert.Equal("T2", t.StringID)
    End Sub

    ' The tank report given a site, as the tank indicator asks for it, names the site's DBT count once.
    <Fact>
    Public Sub TankReportWithASiteCountsItsDBTsOnce()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim sr As New SiteRealization(d.Site) With {.PowerUtilityStatistics = New PowerUtilityStatistics()}
        Dim ts As New WaterTankStatistics()
        ts.SetDemandStatistics(1, 1, 1, 1, 1, 1, 1)
        ts.SetLevelStatistics(1, 1, 1, 1, 1, 1, 1)
        Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(ts.TankReport(sr, Nothing, True), "DBT Occurrence").Count)
    End Sub

    ' A new thermal load holds one value per period of its default interval: a year of hourly data.
    <Fact>
    Public Sub NewThermalLoadHoldsAYearOfHourlyData()
        SpecDbServer.InitializeModelDB()
        Dim tl As New ThermalLoad(DirectCast(Nothing, Microgrid))
        Assert.Equal(8760, tl.NumTimePeriods())
        Assert.Equal(8760, tl.LoadDataList.Count)
    End Sub

    ' A time-weighted mean has its values' units: feet become metres, hours as weights change nothing.
    <Fact>
    Public Sub WeightedMeanConvertsByItsValueUnitsOnly()
        SpecDbServer.InitializeModelDB()
        Dim us = Driver.Units.US, si = Driver.Units.WNTR
        Dim w As New WMean(2, 2.0, 10.0, 5.0)
        w.ConvertAllUnits(us.Length, si.Length, us.Time, si.Time)
        Assert.Equal(1.524, w.Mean, 6)
        Assert.Equal(7200.0, w.SumOfWeights, 6)
    End Sub

    ' Flows convert between minutes and hours by sixty: 1 gal/min is 60 gal/h.
    <Fact>
    Public Sub GallonsPerMinuteAreSixtyGallonsPerHour()
        Assert.Equal(60.0, MDT.UtilFuncs.ConvertValue(1.0, Driver.Units.GallonPerMinute, Driver.Units.GallonPerHour), 9)
    End Sub

    ' Natural gas converts by a million: 1,000,000 BTU is 1 MMBTU.
    <Fact>
    Public Sub AMillionBtuAreOneMmbtu()
        Assert.Equal(1.0, MDT.UtilFuncs.ConvertValue(1000000.0, Driver.Units.BTU, Driver.Units.MMBTU), 9)
    End Sub

    ' A copied hazard has its own intensity distribution: the copy's units leave the source's alone.
    <Fact>
    Public Sub CopiedHazardKeepsItsOwnIntensityDistribution()
        Dim h As New Hazard("Wind") With {.Units = "m/s", .IntensityGenerator = New Common.Distributions.Fixed(10.0)}
        Dim c = DirectCast(h.Clone(), Hazard)
        c.Units = "mph"
        Assert.Equal("m/s", h.IntensityGenerator.Units)
    End Sub

    ' A load set whose tier the model does not have: its unresolved reference is reported with the tier's id.
    <Fact>
    Public Sub UnresolvedLoadTierIsReportedWithItsID()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim tier As New LoadTier("Gone")
        Dim ld As New LoadDataWithTier("Load data") With {.LoadTier = tier}
        Dim node = New Archive(New Version(1, 0)).AddEmptyNode(GetType(LoadDataWithTier), ld.GUID.ToString())
        ld.Serialize(GetType(LoadDataWithTier), node, New Version(1, 0))
        Dim back As New LoadDataWithTier()
        back.Deserialize(GetType(LoadDataWithTier), DirectCast(node, IInputArchiveNode), New Version(1, 0))
        back.ResolveAllReferences()
        Assert.Contains(tier.GUID.ToString(), back.VerifyAllReferencesResolved(Nothing).ToString())
    End Sub
    ' A copy of battery statistics carries their charge data: state of charge, rates, efficiencies, histograms
    ' and where the charge came from.
    <Fact>
    Public Sub CopiedBatteryStatisticsKeepTheirChargeData()
        Dim b As New BatteryStatistics()
        b.SetStateOfChargeStatistics(0.2, 0.9, 5.5, 10UL, 10, 5.5, 0.55, 0.01)
        b.SetChargeRateStatistics(1, 3, 20, 10UL, 10, 20, 2, 0.5)
        b.SetDischargeRateStatistics(2, 4, 30, 10UL, 10, 30, 3, 0.5)
        b.SetChargeEfficiencyStatistics(0.9, 0.9, 9, 10UL, 0.9, 0)
        b.SetDischargeEfficiencyStatistics(0.8, 0.8, 8, 10UL, 0.8, 0)
        b.StateOfChargeHistogram.AddDataPoint(0.5, 1.0)
        Dim tod As New HistogramStat() : tod.AddDataPoint(0.5, 2.0) : b.TimeOfDayStateOfChargeHistogram.Add(6.0, tod)
        b.SetChargeSourceAttributionStatistics(BatteryStatistics.ChargeSources.Renewable, 0.1, 0.7, 4, 10UL, 10, 4, 0.4)
        Dim c As New BatteryStatistics(b)
        Assert.Equal(0.55, c.StateOfCharge.WeightedMean)
        Assert.Equal(2.0, c.ChargeRate.WeightedMean)
        Assert.Equal(3.0, c.DischargeRate.WeightedMean)
        Assert.Equal(9.0, c.ChargeEfficiency.Sum)
        Assert.Equal(8.0, c.DischargeEfficiency.Sum)
        Assert.Equal(1.0, c.StateOfChargeHistogram.Data.Single().Second)
        Assert.Equal(2.0, c.TimeOfDayStateOfChargeHistogram(6.0).Data.Single().Second)
        Assert.Equal(0.4, c.ChargeSourceAttributionStatistics(BatteryStatistics.ChargeSources.Renewable).WeightedMean)
    End Sub

    ' A new demand rate, whose daily and monthly rates are both 0, is not usable.
    <Fact>
    Public Sub NewDemandRateWithBothRatesZeroIsUnusable()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim r As New DemandRate(Driver.INSTANCE.MicrogridSizingCapability.Market, "Rate1")
        Assert.Contains("Both daily and monthly peak demand rates", r.VerifyUsability().ToString())
    End Sub

    ' A market reports the errors of its unusable natural gas prices, market prices and fuel types.
    <Fact>
    Public Sub MarketVerificationReportsItsUnusablePrices()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim m = Driver.INSTANCE.MicrogridSizingCapability.Market
        Dim before = m.VerifyUsability().Count(Common.Logging.LogCategories.Error)
        Dim ng As New NaturalGasPrice(m), mp As New ElectricityMarketPrice(m), ft As New FuelType(m)
        m.NaturalGasPrices.Add(ng) : m.ElectricityMarketPrices.Add(mp) : m.FuelTypes.Add(ft)
        Dim own = ng.VerifyUsability().Count(Common.Logging.LogCategories.Error) + mp.VerifyUsability().Count(Common.Logging.LogCategories.Error) + ft.VerifyUsability().Count(Common.Logging.LogCategories.Error)
        Assert.True(own > 0)
        Assert.Equal(before + own, m.VerifyUsability().Count(Common.Logging.LogCategories.Error))
    End Sub

    ' Results that hold no statistics for a microgrid load none for it, with a warning.
    <Fact>
    Public Sub LoadingResultsWithoutAMicrogridsStatisticsLoadsNone()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim pump As WaterPump = Nothing, pumpLine As Line = Nothing
        Build(d, pump, pumpLine)
        Dim sr As New SiteRealization(d.Site)
        Dim node = New Archive(New Version(1, 0)).AddEmptyNode(GetType(SiteUpgradeConfiguration), "Results")
        Dim log = sr.LoadStatistics(DirectCast(node, IInputArchiveNode))
        Assert.Contains("No Statistics Recorded", log.ToString())
    End Sub
End Class
