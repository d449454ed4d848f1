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
End Class
