Imports MDT
Imports Common.Serialization

Public Class ResultsReloadTests
    ' What the program writes it reads back with no message: the model's file, then a run's results saved
    ' after it was cleared, as File > Save/Open and Results > Save Selected/Clear/Load do.
    <Fact>
    Public Sub SavedModelAndResultsReloadWithoutMessages()
        SpecDbServer.InitializeModelDB()
        Dim d As Driver = Driver.INSTANCE
        d.DiscardSite() : d.DiscardMSC() : d.DiscardSolvers() : d.DiscardPRMSettings()
        d.ResultViewManagers.Clear() : d.SolverRunInfos.Clear() ' earlier tests' runs
        Dim pump As WaterPump = Nothing, pumpLine As Line = Nothing
        MdtModelTests.Build(d, pump, pumpLine)
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim ser = Function(op As String, ext As String) SerializerUtils.GetSerializer(op, SerializerUtils.FindFileFormat(op, ext, True), path & ext)
        Assert.True(ser("SAVE INPUT", ".mbf").Save("INPUT", d).IsEmpty)
        Dim log = ser("OPEN INPUT", ".mbf").Load("INPUT", d, Nothing)
        Assert.True(log.IsEmpty, log.ToString())

        Dim ri As SolverRunInfo = d.GetCurrentRunInfo(Driver.AnalysisTypeEnum.ISLANDED)
        d.SolverRunInfos.Add(ri)
        Assert.False(ri.Solver.Setup(Nothing).HasErrors)
        While Not ri.Solver.IsFinishedStepping : ri.Solver.Run(Nothing) : End While
        ri.Solver.TakeDown(Nothing)
        Dim vm As New ResultViewManager() : vm.SolverRunInfos.Add(ri) : d.ResultViewManagers.Add(vm)
        d.OutputDataToSave.Clear() : d.OutputDataToSave.Add(vm)
        Assert.True(ser("SAVE OUTPUT", ".mof").Save("OUTPUT", d).IsEmpty)
        d.ResultViewManagers.Remove(vm) : d.SolverRunInfos.Remove(ri)
        log = ser("OPEN OUTPUT", ".mof").Load("OUTPUT", d, Nothing)
        IO.File.Delete(path & ".mbf") : IO.File.Delete(path & ".mof")
        Assert.True(log.IsEmpty, log.ToString())
        Assert.NotEmpty(d.SolverRunInfos.Single().AllData.HighestIterationData)
    End Sub

    ' A DRANONO run's shared upgrade configuration, written to XML, reads back with its SOSID (it was looked for
    ' beside the SharedUpgradeConfiguration element, not in it, and the reading stopped there).
    <Fact>
    Public Sub SharedUpgradeConfigurationReadsBackItsSOSID()
        Dim sos As New DRANONO.SystemOfSystems(), ver As New Version(1, 0)
        Dim saved As New ArchiveNodeImpl(GetType(DRANONO.SharedUpgradeConfiguration), "Shared", ver)
        Call New DRANONO.SharedUpgradeConfiguration(sos).Serialize(Nothing, saved, ver)
        Dim doc As New Xml.XmlDocument(), ser As New DRANONO.XMLSerializer()
        Dim scNode = doc.AppendChild(doc.CreateElement("SOSUpgradeConfiguration"))
        ser.WriteSharedUpgradeData(saved, doc, scNode)
        Dim read As New ArchiveNodeImpl(GetType(DRANONO.SharedUpgradeConfiguration), "Shared", ver)
        Dim log = ser.ReadSharedUpgradeData(scNode, read)
        Assert.True(log.IsEmpty, log.ToString())
        Assert.Equal(sos.GUID, read.GetGuid("SOSID"))
    End Sub
End Class
