Imports MDT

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
End Class
