Imports Common.Serialization
Imports Common.Undoing
Imports Common.Logging
Imports System.IO
Imports Common.Util
Imports Common.GUI.Util
Imports Common.Entities
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Time
Imports Common.Units.Managed
Imports System.Text.Json

''' <summary>
''' Class to import JSON file formatted as a PandaPower tabular network.
''' </summary>
Public Class PandaPowerImporter : Inherits BasicImporterImpl
  REM Constants
  ''' <summary>
  ''' Short message used when asking the user whether to install switches before each load imported from PandaPower.
  ''' </summary>
  Public Const INSTALL_SWITCH_MSG As String = "Would you like to install switches before each load imported?"
  ''' <summary>
  ''' FileFormat information for PandaPower files.
  ''' </summary>
  Public Shared ReadOnly JSON_FORMAT As FileFormat = New FileFormat("Panda Power Files", "json")
  ''' <summary>
  ''' FileFormatGroup containing JSON_FORMAT (only).
  ''' </summary>
  Public Shared ReadOnly FORMAT_GROUP As FileFormatGroup = New FileFormatGroup("Panda Power Files", JSON_FORMAT)
  ''' <summary>
  ''' Conversion from kilometers to feet.
  ''' </summary>
  Private Shared ReadOnly KmToFtConverter As Conversion = Driver.Units.Converter.SearchForConversion(Driver.Units.Kilometer, UnitManager.Foot())

  REM Fields
  ''' <summary>
  ''' A <see cref="Microgrid"/> to add to.
  ''' </summary>
  Private _mg As Microgrid = Nothing
  ''' <summary>
  ''' The path to the fromFile.
  ''' </summary>
  Private _filePath As String = String.Empty
  ''' <summary>
  ''' The JDocument being read from.
  ''' </summary>
  Private _jDoc As JsonDocument
  ''' <summary>
  ''' True to install switches before each load.
  ''' </summary>
  Private _installLoadSwitches As Boolean = False
    Private ReadOnly _madeTransSpecs As Dictionary(Of Double, TransformerSpec) = New Dictionary(Of Double, TransformerSpec)(16)
    Private ReadOnly _madeNGSpecs As Dictionary(Of Double, NaturalGasGeneratorSpec) = New Dictionary(Of Double, NaturalGasGeneratorSpec)(16)
    Private _lineSpec As LineSpec = Nothing
    Private _perfectLineSpec As LineSpec = Nothing

  REM Constructor
  Public Sub New()
    MyBase.New(Nothing)
  End Sub

  REM Overridden methods
  Public Overrides Function Import(fromFile As String) As Log
    REM Install the circuits from file.  Store new model in _mg.
    _filePath = IO.Path.GetDirectoryName(fromFile)
    Dim importUndos As New UndoPack("Install imported circuits from """ & fromFile & """.", ICompoundUndoable.BehaviorType.Sequential)
    ' Imports go into the first existing microgrid. A new one, named after the file, is created
    ' only when the site has none.
    _mg = Driver.INSTANCE.Site.Microgrids.FirstOrDefault
    If _mg Is Nothing Then
      _mg = New Microgrid(driver.INSTANCE.Site, IO.Path.GetFileName(fromFile))
      driver.INSTANCE.Site.Models.Add(_mg, importUndos)

    End If

    Dim errLog As New Log
    REM Determine whether we should be installing load switches
    Dim int As New ImporterExporterInputArgs(New Log(), GraphicalMessageManager.Style.OK, INSTALL_SWITCH_MSG, errLog)
    ' The user is asked before anything is parsed. Only an answer of Yes turns on load switches.
    RaiseNeedUserInput(int)
    Dim response As GraphicalMessageManager.OperationResult = int.Response
    _installLoadSwitches = (response = GraphicalMessageManager.OperationResult.Yes)

    ' Name checking stays suspended for the whole import. It is resumed in Finally, so a parse
    ' exception still restores it.
    _mg.SuspendNameChecking()
    Try
      ' Exceptions thrown by the row parsers are not caught here. They leave Import with whatever
      ' was already added to importUndos.
      Dim deserializedNetwork = Deserialize(fromFile, importUndos)
      Return deserializedNetwork.Second
    Finally
      _mg.ResumeNameChecking()
    End Try
  End Function

  Protected Overridable Function Deserialize(fromFile As String, undos As IUndoPack) As Pair(Of WaterNetwork, Log)
    Dim errLog As Log = New Log()
    ParsePandaPowerFile(fromFile, undos, errLog)
    ' Only the log carries results; the network part of the pair is always Nothing.
    Return MakePair(CType(Nothing, WaterNetwork), errLog)
  End Function

  Private Sub ParsePandaPowerFile(fromFile As String, undos As IUndoPack, errLog As Log)
    REM Check for error in specifying file
    If Not File.Exists(fromFile) Then
      errLog.AddEntry(LogCategories.Error, $"Unable to find file ""{fromFile}"".", Nothing) : Return
    End If

    Dim site As Site = Driver.INSTANCE.Site
    REM Create new document (opens reading stream behind the scenes)
    Using readStream As FileStream = File.OpenRead(fromFile)
      _jDoc = JsonDocument.Parse(readStream)
    End Using

    REM Extract and define each tabular set of elements in sequence.
    Try
      ParseBusses(undos)
      ParseLoads(undos)
      ParseTransformers(undos)
      ParseLines(undos)
      ParseSwitches(undos)
      ParseGenerators(undos)
    Finally
      ' Releases the document once the tables have been read or a row parser has thrown. Each row
      ' parser has already copied out the values it needs.
      _jDoc.Dispose()
    End Try
  End Sub

  Private Sub ParseBusses(undos As IUndoPack)
    ParseFunc("bus", AddressOf ParseBus, undos)
  End Sub

  Private Sub ParseBus(dataRowElem As JsonElement, colVec As List(Of JsonElement), index As Integer, undos As IUndoPack)
    REM Come up with only the needed options
    Dim busElems As New List(Of JsonElement)(dataRowElem.EnumerateArray())
    Dim name As String = String.Empty
    Dim nomVoltage As Double = 0

    REM Get the desired information
    For i As Integer = 0 To colVec.Count - 1
      Dim p As String = colVec(i).GetString()
      Dim pje As JsonElement = busElems(i)
      Select Case p
        Case "name" : name = pje.GetString()
        Case "vn_kv" : nomVoltage = pje.GetDouble()
      End Select
    Next

    REM Make the bus
    _mg.Busses.Add(New Bus(_mg, name) With {
                   .RealVoltage = nomVoltage,
                   .Notes = $"Imported from PandaPower.  Index = {index}"},
                   undos)
  End Sub

  Private Sub ParseLines(undos As IUndoPack)
    ParseFunc("line", AddressOf ParseLine, undos)
  End Sub

  Private Sub ParseLine(dataRowElem As JsonElement, colVec As List(Of JsonElement), index As Integer, undos As IUndoPack)
    REM Come up with only the needed options
    Dim lineElems As New List(Of JsonElement)(dataRowElem.EnumerateArray())
    Dim name As String = String.Empty
    Dim fBusIndex As Integer = -1
    Dim tBusIndex As Integer = -1
    Dim length As Double = 0

    REM Get the desired information
    For i As Integer = 0 To colVec.Count - 1
      ' Row values are matched to column names by position, so each row needs at least as many
      ' entries as there are columns. A missing column leaves its default, and a missing bus
      ' column stays -1 and throws below.
      Dim p As String = colVec(i).GetString()
      Dim pje As JsonElement = lineElems(i)
      Select Case p
        Case "name" : name = pje.GetString()
        Case "from_bus" : fBusIndex = pje.GetInt32()
        Case "to_bus" : tBusIndex = pje.GetInt32()
        Case "length_km" : length = pje.GetDouble()
      End Select
    Next

    REM Get bus nodes
    If fBusIndex = -1 Then Throw New ArgumentException($"No hv_bus found while reading line {name} from panda power file.")
    If tBusIndex = -1 Then Throw New ArgumentException($"No lv_bus found while reading line {name} from panda power file.")

    Dim fBus As Bus = FindBusByIndex(fBusIndex)
    Dim tBus As Bus = FindBusByIndex(tBusIndex)

    If fBus Is Nothing Then Throw New ArgumentException($"No bus with index {fBusIndex} found while reading line {name} from panda power file.")
    If tBus Is Nothing Then Throw New ArgumentException($"No bus with index {tBusIndex} found while reading line {name} from panda power file.")

    REM Find or Make the spec
    Dim lineSpec As LineSpec = GetLineSpec(undos)
    ' Converts kilometers to feet and rounds to 3 decimals, for example 1.5 km gives 4921.26 ft.
    Dim l As Line = MakeLine(fBus, tBus, undos, Math.Round(KmToFtConverter.Convert(length), 3))
    l.StringID = name
    l.BaselineSpecification = lineSpec
    l.Specifications.Add(lineSpec)
    l.Notes = $"Imported from PandaPower.  Index = {index}"
  End Sub

  Private Sub ParseTransformers(undos As IUndoPack)
    ParseFunc("trafo", AddressOf ParseTransformer, undos)
  End Sub

  Private Sub ParseTransformer(dataRowElem As JsonElement, colVec As List(Of JsonElement), index As Integer, undos As IUndoPack)
    REM Come up with only the needed options
    Dim trafoElems As New List(Of JsonElement)(dataRowElem.EnumerateArray())
    Dim name As String = String.Empty
    Dim hvBusIndex As Integer = -1
    Dim lvBusIndex As Integer = -1
    Dim ratedPowerMVA As Double = 0

    REM Get the desired information
    For i As Integer = 0 To colVec.Count - 1
      Dim p As String = colVec(i).GetString()
      Dim pje As JsonElement = trafoElems(i)
      Select Case p
        Case "name" : name = pje.GetString()
        Case "hv_bus" : hvBusIndex = pje.GetInt32()
        Case "lv_bus" : lvBusIndex = pje.GetInt32()
        Case "sn_mva" : ratedPowerMVA = pje.GetDouble()
      End Select
    Next

    REM Get bus nodes
    If hvBusIndex = -1 Then Throw New ArgumentException($"No hv_bus found while reading transformer {name} from panda power file.")
    If lvBusIndex = -1 Then Throw New ArgumentException($"No lv_bus found while reading transformer {name} from panda power file.")

    Dim hvBus As Bus = FindBusByIndex(hvBusIndex)
    Dim lvBus As Bus = FindBusByIndex(lvBusIndex)

    If hvBus Is Nothing Then Throw New ArgumentException($"No bus with index {hvBusIndex} found while reading transformer {name} from panda power file.")
    If lvBus Is Nothing Then Throw New ArgumentException($"No bus with index {lvBusIndex} found while reading transformer {name} from panda power file.")

    REM Find or Make the spec
    Dim transSpec As TransformerSpec = GetTransformerSpec(ratedPowerMVA, undos)
    Dim t As Transformer
    t = New Transformer(_mg, name) With {
      .Notes = $"Imported from PandaPower.  Index = {index}",
      .BaselineSpecification = transSpec
    }
    t.Specifications.Add(transSpec)
    _mg.Transformers.Add(t, undos)
    ' A transformer is tied to its buses only through these two perfect lines, high-voltage side
    ' first.
    MakePerfectLine(hvBus, t, undos)
    MakePerfectLine(lvBus, t, undos)
  End Sub

  Private Function GetGeneratorSpec(powMW As Double, undos As IUndoPack) As NaturalGasGeneratorSpec
    REM Check whether we've already created a spec with that data
    Dim powW As Double = powMW * 1000
    Dim ngs As NaturalGasGeneratorSpec = Nothing
    If _madeNGSpecs.TryGetValue(powW, ngs) Then
      REM Got one, return it to save time
      Return ngs
    Else
      REM Get the desired spec
      Dim goalSpecs As IKeyedCollectionWithUndo(Of Guid, NaturalGasGeneratorSpec) = Driver.INSTANCE.NaturalGasGeneratorSpecifications
      REM Get the spec name
      Dim goalNewName As String = "Panda Spec " & CType(powMW, String)
      Dim nameTaken As Boolean = False
      For Each spec As NaturalGasGeneratorSpec In goalSpecs
        If spec.StringID = goalNewName Then
          nameTaken = True
          REM Same name means must share data
          If spec.Capacity = powW Then
            _madeNGSpecs.Add(powW, spec)
            Return spec
          End If
        End If
      Next
      Dim specName As String
      REM If no spec with correct name was found, make one.
      If Not nameTaken Then
        specName = goalNewName
      Else
        specName = GenerateTempName(goalNewName, 1, goalSpecs, False, False)
      End If
      ngs = New NaturalGasGeneratorSpec(specName) With {.Capacity = powW}
      goalSpecs.Add(ngs, undos)
      _madeNGSpecs.Add(powW, ngs)
      Return ngs
    End If
  End Function

  Private Function GetTransformerSpec(mVA As Double, undos As IUndoPack) As TransformerSpec
    REM Check whether we've already created a spec with that data
    Dim powW As Double = mVA * 1000
    Dim ts As TransformerSpec = Nothing
    If _madeTransSpecs.TryGetValue(powW, ts) Then
      REM Got one, return it to save time
      Return ts
    Else
      REM Get the desired spec
      Dim goalSpecs As IKeyedCollectionWithUndo(Of Guid, TransformerSpec) = Driver.INSTANCE.TransformerSpecifications
      REM Get the spec name
      Dim goalNewName As String = "Panda Spec " & CStr(mVA)
      Dim nameTaken As Boolean = False
      For Each spec As TransformerSpec In goalSpecs
        If spec.StringID = goalNewName Then
          nameTaken = True
          REM Same name means must share data
          If spec.Capacity = powW Then
            _madeTransSpecs.Add(powW, spec)
            Return spec
          End If
        End If
      Next
      Dim specName As String
      REM If no spec with correct name was found, make one.
      If Not nameTaken Then
        specName = goalNewName
      Else
        specName = GenerateTempName(goalNewName, 1, goalSpecs, False, False)
      End If
      ts = New TransformerSpec(specName) With {.Capacity = powW}
      goalSpecs.Add(ts, undos)
      _madeTransSpecs.Add(powW, ts)
      Return ts
    End If
  End Function

  ''' <summary>
  ''' Not cached, so every call scans the switch specs by name. The first "Panda Switch" found is
  ''' shared by all imported switches.
  ''' </summary>
  Private Function GetSwitchSpec(undos As IUndoPack) As SwitchSpec
    REM Check whether we've already created a spec with that data
    Dim ss As SwitchSpec = Nothing
    REM Get the desired spec
    Dim goalSpecs As IKeyedCollectionWithUndo(Of Guid, SwitchSpec) = Driver.INSTANCE.SwitchSpecifications
    REM Get the spec name
    Dim goalName As String = "Panda Switch"
    For Each spec As SwitchSpec In goalSpecs
      If spec.StringID = goalName Then
        REM Same name means must share data
        Return spec
      End If
    Next
    REM If no spec with correct name was found, make one.
    ss = New SwitchSpec(goalName)
    goalSpecs.Add(ss, undos)
    Return ss
  End Function

  Private Function GetLineSpec(undos As IUndoPack) As LineSpec
    REM Check whether we've already created a spec with that data
    If _lineSpec IsNot Nothing Then Return _lineSpec

    REM Get the desired spec
    Dim goalSpecs As IKeyedCollectionWithUndo(Of Guid, LineSpec) = Driver.INSTANCE.LineSpecifications
    REM Get the spec name
    Dim goalName As String = "Panda Line"
    ' Stops at the first spec named "Panda Line", so _lineSpec holds either that spec or the new
    ' one created below. Every later call returns it.
    For Each spec As LineSpec In goalSpecs
      _lineSpec = spec
      If spec.StringID = goalName Then
        REM Same name means must share data
        Return spec
      End If
    Next

    REM If no spec with correct name was found, make one.
    _lineSpec = New LineSpec(goalName)
    goalSpecs.Add(_lineSpec, undos)
    Return _lineSpec
  End Function

  Private Sub ParseGenerators(undos As IUndoPack)
    ParseFunc("gen", AddressOf ParseGenerator, undos)
  End Sub

  Private Sub ParseSwitches(undos As IUndoPack)
    ParseFunc("switch", AddressOf ParseSwitch, undos)
  End Sub

  Private Sub ParseSwitch(dataRowElem As JsonElement, colVec As List(Of JsonElement), index As Integer, undos As IUndoPack)
    REM Come up with only the needed options
    Dim switchElems As New List(Of JsonElement)(dataRowElem.EnumerateArray())
    Dim name As String = String.Empty
    Dim busIndex As Integer = -1
    Dim elementIndex As Integer = -1
    Dim connect As String = String.Empty
    ' A switch with no "closed" column defaults to normally closed.
    Dim switchClosed As Boolean = True

    REM Get the desired information
    For i As Integer = 0 To colVec.Count - 1
      Dim p As JsonElement = colVec(i)
      Dim ps As String = p.GetString()
      Dim pje As JsonElement = switchElems(i)
      Select Case ps
        Case "name" : name = pje.GetString()
        Case "bus" : busIndex = pje.GetInt32()
        Case "element" : elementIndex = pje.GetInt32()
        Case "et" : connect = pje.GetString()
        Case "closed" : switchClosed = pje.GetBoolean()
      End Select
    Next

    REM Get bus nodes
    If busIndex = -1 Then Throw New ArgumentException($"No bus found while reading switch {name} from panda power file.")

    Dim myBus As Bus = FindBusByIndex(busIndex)

    If myBus Is Nothing Then Throw New ArgumentException($"No bus with index {busIndex} found while reading switch {name} from panda power file.")

    REM Find or Make the spec
    Dim defState As Switch.DefaultStateEnum = If(switchClosed, Switch.DefaultStateEnum.NormallyClosed, Switch.DefaultStateEnum.NormallyOpen)
    Dim switchSpec As SwitchSpec = GetSwitchSpec(undos)
    Dim s As Switch
    s = New Switch(_mg, name) With {
      .Notes = $"Imported from PandaPower.  Index = {index}",
      .DefaultState = defState,
      .BaselineSpecification = switchSpec
    }
    s.Specifications.Add(switchSpec)
    _mg.Switches.Add(s, undos)
    MakePerfectLine(myBus, s, undos)

    REM Make line to element the switch neighbors
    Select Case connect.ToLower
      Case "b"
        MakePerfectLine(FindBusByIndex(elementIndex), s, undos)
      Case "t"
        MakePerfectLine(FindTransformerByIndex(elementIndex), s, undos)
      Case "l"
        ' A line already has both ends from ParseLine, so the switch takes an end only if one is
        ' empty. Otherwise the switch stays connected to its bus alone.
        Dim e As Line = FindLineByIndex(elementIndex)
        If Not e.HasFirstNode Then
          e.FirstNode = s
        Else
          If Not e.HasSecondNode Then e.SecondNode = s
        End If
    End Select
  End Sub

  Private Sub ParseGenerator(dataRowElem As JsonElement, colVec As List(Of JsonElement), index As Integer, undos As IUndoPack)
    REM Come up with only the needed options
    Dim genElems As New List(Of JsonElement)(dataRowElem.EnumerateArray())
    Dim name As String = String.Empty
    Dim busIndex As Integer = -1
    Dim powMW As Double = 0

    REM Get the desired information
    For i As Integer = 0 To colVec.Count - 1
      Dim p As String = colVec(i).GetString()
      Dim pje As JsonElement = genElems(i)
      Select Case p
        Case "name" : name = pje.GetString()
        Case "bus" : busIndex = pje.GetInt32()
        Case "p_mw" : powMW = pje.GetDouble()
      End Select
    Next

    REM Get bus nodes
    If busIndex = -1 Then Throw New ArgumentException($"No bus found while reading generator {name} from panda power file.")

    Dim myBus As Bus = FindBusByIndex(busIndex)

    If myBus Is Nothing Then Throw New ArgumentException($"No bus with index {busIndex} found while reading generator {name} from panda power file.")

    REM Find or Make the spec
    Dim ngSpec As NaturalGasGeneratorSpec = GetGeneratorSpec(powMW, undos)
    Dim g As NaturalGasGenerator
    g = New NaturalGasGenerator(myBus, name) With {
      .Notes = $"Imported from PandaPower.  Index = {index}",
      .BaselineSpecification = ngSpec
    }
    g.Specifications.Add(ngSpec)
    myBus.NaturalGasGenerators.Add(g, undos)
    ' The generator is both created on its bus and joined to it by a perfect line.
    MakePerfectLine(myBus, g, undos)
  End Sub

  Private Function MakeLine(n1 As IMicrogridNode, n2 As IMicrogridNode, undos As IUndoPack, Optional length As Double = 1) As Line
    Dim l As Line = New Line(_mg) With {
      .FirstNode = n1,
      .SecondNode = n2,
      .Length = length
    }
    ' Lines get a default name here. Callers that have a file name overwrite it through StringID.
    l.ResetToDefaultName(Nothing)
    _mg.Lines.Add(l, undos)
    Return l
  End Function

  ''' <summary>
  ''' Used for internal connections that have no counterpart in the file. The length defaults to 1.
  ''' </summary>
  Private Function MakePerfectLine(n1 As IMicrogridNode, n2 As IMicrogridNode, undos As IUndoPack, Optional length As Double = 1) As Line
    Dim perfSpec As LineSpec = FindOrMakePerfectLineSpec
    Dim l As Line = MakeLine(n1, n2, undos, length)
    l.BaselineSpecification = perfSpec
    l.Specifications.Add(perfSpec)
    Return l
  End Function

  REM Parse the loads
  Private Sub ParseLoads(undos As IUndoPack)
    ParseFunc("load", AddressOf ParseLoad, undos)
  End Sub

  Private Sub ParseLoad(dataRowElem As JsonElement, colVec As List(Of JsonElement), index As Integer, undos As IUndoPack)
    REM Come up with only the needed options
    Dim loadElems As New List(Of JsonElement)(dataRowElem.EnumerateArray())
    Dim name As String = String.Empty
    Dim powSet As Double = 0
    Dim busIndex As Integer = -1
    Dim scale As Double = 1

    REM Get the desired information
    For i As Integer = 0 To colVec.Count - 1
      Dim p = colVec(i).GetString()
      Dim pje = loadElems(i)
      Select Case p
        Case "name" : name = pje.GetString()
        Case "p_mw" : powSet = pje.GetDouble()
        Case "bus" : busIndex = pje.GetInt32()
        Case "scaling" : scale = pje.GetDouble()
      End Select
    Next

    REM Get bus node
    If busIndex = -1 Then Throw New ArgumentException($"No bus found while reading load {name} from panda power file.")

    Dim myBus As Bus = FindBusByIndex(busIndex)

    If myBus Is Nothing Then Throw New ArgumentException($"No bus with index {busIndex} found while reading load {name} from panda power file.")

    REM make the actual loadData.
    Dim l As LoadSection = New LoadSection(myBus, name) With {
      .Period = 1,
      .Interval = 1,
      .PeriodUnits = TimeAccumulation.Units.Minutes,
      .IntervalUnits = TimeAccumulation.Units.Minutes,
      .Notes = $"Imported from PandaPower.  Index = {index}"
    }
    Dim ld As New LoadDataWithTier(name, l, 0) With {.LoadTier = Driver.INSTANCE.LoadTiers(1) }
    ' Stored demand is scaling times p_mw times 1000, for example 0.2 MW at scaling 0.5 gives 100.
    ' A missing "scaling" column counts as 1.
    ld.LoadDataList()(0) = scale * powSet * 1000
    l.LoadDataSets.Add(ld)
    myBus.LoadSections.Add(l, undos)

    REM Make the switch before the load
    If _installLoadSwitches Then
      REM Get the desired spec
      Dim sSpec As SwitchSpec = GetSwitchSpec(undos)
      Dim sw As Switch
      sw = New Switch(_mg, "SW-" & name) With {
        .BaselineSpecification = sSpec,
        .Notes = $"Made by MDT for load {name}"
      }
      sw.Specifications.Add(sSpec)
      _mg.Switches.Add(sw, undos)
      MakePerfectLine(myBus, sw, undos)
      MakePerfectLine(sw, l, undos)
    Else
      REM Add relevant Loadsection directly to the model
      MakePerfectLine(myBus, l, undos)
    End If
  End Sub

  ''' <summary>
  ''' Each table's "_object" value is itself a JSON string, so it is parsed a second time. Each row
  ''' of "data" is then handed to the parser with its matching value from "index". That value
  ''' becomes the "Index = n" in Notes that the Find*ByIndex lookups match on.
  ''' </summary>
  Private Sub ParseFunc(elemNodeName As String, parser As Action(Of JsonElement, List(Of JsonElement), Integer, IUndoPack), undos As IUndoPack)
    Dim tabularElem As JsonElement = GetProperty(GetProperty(GetProperty(_jDoc.RootElement, "_object"), elemNodeName), "_object")
    REM Get data from the tabular file first.
    Using dataDoc As JsonDocument = JsonDocument.Parse(tabularElem.GetString())
      Dim dataMainNode As JsonElement = dataDoc.RootElement
      Dim columns As JsonElement = GetProperty(dataMainNode, "columns")
      Dim colVec As New List(Of JsonElement)(columns.EnumerateArray())
      Dim index As JsonElement = GetProperty(dataMainNode, "index")
      Dim indVec As New List(Of JsonElement)(index.EnumerateArray())
      Dim data As JsonElement = GetProperty(dataMainNode, "data")
      Dim ind As Integer = 0
      For Each item In (data.EnumerateArray())
        parser(item, colVec, indVec(ind).GetInt32(), undos)
        ind = ind + 1
      Next
    End Using
  End Sub

  REM Utilities
  Private Function FindOrMakePerfectLineSpec() As LineSpec
    ' The perfect line spec is cached for the whole import and reused by every connecting line.
    If _perfectLineSpec IsNot Nothing Then Return _perfectLineSpec
    Dim goalName As String = "Perfect Line"
    For Each ls As LineSpec In Driver.INSTANCE.LineSpecifications
      If ls.StringID = goalName Then
        _perfectLineSpec = ls
        Return ls
      End If
    Next

    REM Make a perfect line spec
    _perfectLineSpec = New LineSpec(goalName) With {.Capacity = Double.MaxValue, .Resistance = 0, .Reactance = 0, .Cost = 0.0D, .OperationalCost = 0.0D}
    Driver.INSTANCE.LineSpecifications.Add(_perfectLineSpec)
    Return _perfectLineSpec
  End Function

  Private Function FindLineByIndex(index As Integer) As Line
    REM Note: First tries to return item at index.  Returns first entity whose notes end with the index value.
    Return FindItemByIndex(of Line)(index, _mg.Lines)
  End Function

  Private Function FindBusByIndex(index As Integer) As Bus
    REM Note: First tries to return item at index.  Returns first entity whose notes end with the index value.
    Return FindItemByIndex(Of Bus)(index, _mg.Busses)
  End Function

  Private Function FindTransformerByIndex(index As Integer) As Transformer
    REM Note: First tries to return item at index.  Returns first entity whose notes end with the index value.
    Return FindItemByIndex(Of Transformer)(index, _mg.Transformers)
  End Function

  ''' <summary>
  ''' Looks up an item imported from a given row. The item at that position is checked first and
  ''' used only if its Notes end with the row number. Otherwise all items are scanned, because items
  ''' already in the microgrid shift the positions.
  ''' </summary>
  Private Function FindItemByIndex(Of T As IEntity)(index As Integer, elems As IEnumerable(Of T)) As T
    REM Note: First tries to return item at index.  Returns first entity whose notes end with the index value.
    If elems.Count = 0 Then Return Nothing

    ' Guards the positional lookup, so an index past the end goes straight to the scan.
    Dim candidate As T = If(index >= elems.Count, Nothing, elems.ElementAtOrDefault(index))
    If candidate IsNot Nothing AndAlso candidate.Notes.EndsWith($"Index = {index}") Then
      Return candidate
    Else
      For Each item In elems
        If item.Notes.EndsWith($"Index = {index}") Then
          Return item
        End If
      Next
    End If

    Return Nothing
  End Function

  Private Shared Function GetProperty(fromNode As JsonElement, name As String) As JsonElement
    Return TryGetJSONProperty(fromNode, name, True).Item2
  End Function

End Class
