Imports Common.Logging
Imports MDT
Imports Tests.VB.MdtGuiTests

Public Class MdtImportersTests
    ' An OpenDSS file whose block comment opens and closes on one line: the lines after it are read.
    <Fact>
    Public Sub OpenDSSOneLineBlockCommentKeepsTheLinesAfterIt()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dss")
        IO.File.WriteAllLines(file, {"/* feeder of the test */", "New Line.L1 bus1=B1 bus2=B2 length=1 linecode=LC1"})
        Try
            Call New OpenDSSImporter().Import(file)
        Finally
            IO.File.Delete(file)
        End Try
        Dim mg = Driver.INSTANCE.Site.Microgrids.Single()
        Assert.Equal({"B1", "B2"}, mg.Busses.Select(Function(b) b.StringID).OrderBy(Function(n) n).ToArray())
        Assert.Equal(1, mg.Lines.Count)
    End Sub

    ' A year of hourly load whose every value is the day type of its own day, the year starting on a Monday:
    ' each month's average for a day type and hour is that day type, in every month.
    <Fact>
    Public Sub MSCLoadAveragesEachMonthByItsOwnDayTypes()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC()
        Dim msc = d.MicrogridSizingCapability
        Dim data = msc.Bus.LoadSections.Single().LoadDataSets.Single().LoadDataList
        data.Clear()
        For i As Integer = 0 To 8759
            data.Add(((i \ 24 + 1) Mod 7) + 1)
        Next
        Dim rows = New MSCInput(msc, False).LoadDataTableAsString().Split({Environment.NewLine}, StringSplitOptions.None)
        Assert.Equal(2016, rows.Length)
        For Each r In rows
            Dim f = r.Split(" "c) ' 1, month, day type, hour, load
            Assert.True(f(2) = f(4), r)
        Next
    End Sub

    ' On a machine whose regional settings write decimals with a comma, an OpenDSS line of length 1.5 and
    ' a ReNCAT power source of 2.5 kW keep their values.
    <Fact>
    Public Sub ImportersReadPointDecimalsUnderACommaCulture()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim dss = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dss")
        Dim json = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".json")
        IO.File.WriteAllLines(dss, {"New Line.L1 bus1=B1 bus2=B2 length=1.5 linecode=LC1"})
        IO.File.WriteAllText(json, "{""fileMetadata"":{""schemaVersion"":""1.0""},""infrastructure"":{""lines"":[{""id"":""L1"",""name"":""Line1""}]," &
            """switches"":[],""powerSources"":[{""id"":""P1"",""name"":""Gen1"",""line"":""L1"",""capacity_kW"":2.5}],""facilities"":[]," &
            """generatorPurchaseOptions"":{""discrete"":[]}},""serviceModel"":{""serviceLevels"":{}}," &
            """gridConfigurations"":[{""name"":""S1"",""switches"":[],""poweredSubgrids"":[{""powerLines"":[""L1""],""facilities"":{""powered"":[]}}]}]}")
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Call New OpenDSSImporter().Import(dss)
            Assert.Equal(1.5, Driver.INSTANCE.Site.Microgrids.Single().Lines.Single().Length)
            Driver.INSTANCE.DiscardSite()
            Call New ReNCATResultsImporter().Import(json)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            IO.File.Delete(dss) : IO.File.Delete(json)
        End Try
        Dim gen = Driver.INSTANCE.Site.Microgrids.Single().Busses.Single().NaturalGasGenerators.Single()
        Assert.Equal(2.5, gen.BaselineSpecification.Capacity)
    End Sub

    ' An OpenDSS line whose bus fields come last on the line: both its ends are found.
    <Fact>
    Public Sub OpenDSSBusAsTheLastFieldIsFound()
        SpecDbServer.InitializeModelDB()
        Driver.INSTANCE.DiscardSite()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dss")
        IO.File.WriteAllLines(file, {"New Line.L1 length=1 linecode=LC1 bus1=B1 bus2=B2"})
        Try
            Call New OpenDSSImporter().Import(file)
        Finally
            IO.File.Delete(file)
        End Try
        Dim ln = Driver.INSTANCE.Site.Microgrids.Single().Lines.Single()
        Assert.Equal("B1", ln.FirstNode.StringID)
        Assert.Equal("B2", ln.SecondNode.StringID)
    End Sub

    ' A water network junction whose demand has a base value and no pattern: the junction is read with that
    ' demand, at a multiplier of 1.
    <Fact>
    Public Sub WaterJunctionDemandWithoutPatternIsRead()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite()
        Dim json = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".json")
        IO.File.WriteAllText(json, "{""name"":""WN1"",""options"":{""time"":{""pattern_timestep"":3600}},""curves"":[],""patterns"":[]," &
            """nodes"":[{""node_type"":""Junction"",""name"":""J1"",""elevation"":1.0,""coordinates"":[0.0,0.0]," &
            """demand_timeseries_list"":[{""base_val"":0.5,""pattern_name"":null}]}],""links"":[]}")
        Dim wn As New WaterNetwork(d.Site, "WN1")
        Try
            Handle(New INPImporter(), "ParseWaterInputs", json, wn, New Log(), New Log())
        Finally
            IO.File.Delete(json)
        End Try
        Dim dem = DirectCast(wn.Junctions.Single().LoadDataSets.Single(), WaterDemand)
        Assert.Equal(0.5, dem.BaseDemand)
        Assert.NotEmpty(dem.LoadDataList)
        Assert.All(dem.LoadDataList, Sub(v) Assert.Equal(1.0, v))
    End Sub
End Class
