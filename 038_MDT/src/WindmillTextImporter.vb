' Imports a fixed-width text report of a distribution circuit into the site's first microgrid,
' creating one named after the file if the site has none. The whole file is read once, and each
' named block is cut out between its dash lines. Each row of a block is sliced into columns at
' fixed character offsets, and the row becomes a bus, transformer, switch or line whose parent
' name is recorded. Once every block is read, parents are looked up by name, first among the
' file's entities and then among the microgrid's existing ones, and the lines and nodes are wired
' together. Missing line ends are then filled with blank nodes, the lines are added, and consumers
' are attached last as load sections.
Imports System.Text.RegularExpressions

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Util
Imports Tuples = Common.Tuples.UtilFuncs

Partial Public Class WindmillTextImporter
    Inherits Common.Serialization.BasicImporterImpl

    ''' <summary>
    ''' Describes the single text format this importer reads; FORMAT_GROUP wraps it so the format
    ''' can be offered as one group of input files.
    ''' </summary>
    Public Shared ReadOnly TXT_FORMAT As New FileFormat("Windmill Export Files", "txt")

    Public Shared ReadOnly FORMAT_GROUP As New FileFormatGroup("Windmill Input Files", TXT_FORMAT)

#Region "Parsing Constants"

    ''' <summary>
    ''' Block titles and the section header are searched with the current culture and case ignored.
    ''' </summary>
    Private Const CCIC As StringComparison = StringComparison.CurrentCultureIgnoreCase

    Private Const FLOAT_RX As String = "([0-9]*(?:\.[0-9]*)?)"

    ''' <summary>
    ''' Matches a line made only of hyphens, with an optional trailing carriage return so CRLF files
    ''' match too; Multiline makes ^ and $ work per line.
    ''' </summary>
    Private Shared ReadOnly DASH_LINE_RX As Regex = New Regex("^\-+\r?$", RegexOptions.Multiline)

    ''' <summary>
    ''' Matches one non-empty line; ReadAllBlockLines uses it to step through the data rows between
    ''' two dash lines.
    ''' </summary>
    Private Shared ReadOnly FULL_LINE_RX As Regex = New Regex("^.+\r?$", RegexOptions.Multiline)

    ''' <summary>
    ''' Each tuple holds a column title, the character offset of that column and how the offset is
    ''' read. A field runs from its offset up to the next entry's offset, so the last entry only
    ''' bounds the one before it and is never read itself. For DECIMALPOINT the offset is where the
    ''' decimal point of a right-aligned number sits; for example, Length is read from its digits
    ''' before offset 147 up to offset 152.
    ''' </summary>
    Private Shared ReadOnly OVERHEAD_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(11) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 42, LocType.START),
        Tuples.MakeTuple("Map Location", 46, LocType.START),
        Tuples.MakeTuple("All Ph Same", 66, LocType.START),
        Tuples.MakeTuple("Phase A", 74, LocType.START),
        Tuples.MakeTuple("Phase B", 91, LocType.START),
        Tuples.MakeTuple("Phase C", 108, LocType.START),
        Tuples.MakeTuple("Neutral", 125, LocType.START),
        Tuples.MakeTuple("Length", 147, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Construction Code", 152, LocType.START)
    }

    ''' <summary>
    ''' Same layout as the overhead table; the two are kept apart so either report can change on its
    ''' own.
    ''' </summary>
    Private Shared ReadOnly UNDERGROUND_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(11) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 42, LocType.START),
        Tuples.MakeTuple("Map Location", 46, LocType.START),
        Tuples.MakeTuple("All Ph Same", 66, LocType.START),
        Tuples.MakeTuple("Phase A", 74, LocType.START),
        Tuples.MakeTuple("Phase B", 91, LocType.START),
        Tuples.MakeTuple("Phase C", 108, LocType.START),
        Tuples.MakeTuple("Neutral", 125, LocType.START),
        Tuples.MakeTuple("Length", 147, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Construction Code", 152, LocType.START)
    }

    ''' <summary>
    ''' Meter Number is last, so it only ends the kV field and is not read; parsing uses only
    ''' Element Name and Parent Name from this table.
    ''' </summary>
    Private Shared ReadOnly CONSUMER_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(11) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 42, LocType.START),
        Tuples.MakeTuple("Map Location", 46, LocType.START),
        Tuples.MakeTuple("Upline device", 68, LocType.START),
        Tuples.MakeTuple("Transformer", 85, LocType.START),
        Tuples.MakeTuple("Active", 102, LocType.START),
        Tuples.MakeTuple("Consumer Type", 110, LocType.START),
        Tuples.MakeTuple("kV", 140, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Meter Number", 148, LocType.DECIMALPOINT)
    }

    Private Shared ReadOnly REGULATOR_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(2) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START)
    }

    ''' <summary>
    ''' The transformer report places Cnf at 52 rather than 42, so a transformer row cannot be read
    ''' with the shared node offsets.
    ''' </summary>
    Private Shared ReadOnly TRANSFORMER_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(15) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 52, LocType.START),
        Tuples.MakeTuple("Impedance Phase A", 64, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Impedance Phase B", 78, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Impedance Phase C", 92, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Form Code", 100, LocType.START),
        Tuples.MakeTuple("In Cfg", 112, LocType.START),
        Tuples.MakeTuple("Input Kv", 121, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Out Cfg", 127, LocType.START),
        Tuples.MakeTuple("Output Kv", 136, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Type", 141, LocType.START),
        Tuples.MakeTuple("KVA A", 157, LocType.START),
        Tuples.MakeTuple("KVA B", 165, LocType.START),
        Tuples.MakeTuple("KVA C", 173, LocType.START)
    }

    ''' <summary>
    ''' Source rows have no Parent Name column, so sources are created as buses with no parent.
    ''' </summary>
    Private Shared ReadOnly SOURCE_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(6) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Cnf", 26, LocType.START),
        Tuples.MakeTuple("Map Location", 30, LocType.START),
        Tuples.MakeTuple("Bus Volts R", 54, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Bus Volts I", 62, LocType.DECIMALPOINT),
        Tuples.MakeTuple("Base KV", 68, LocType.DECIMALPOINT)
    }

    Private Shared ReadOnly SWITCH_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(7) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 42, LocType.START),
        Tuples.MakeTuple("Map Location", 46, LocType.START),
        Tuples.MakeTuple("Status", 69, LocType.START),
        Tuples.MakeTuple("Partner Name", 82, LocType.START),
        Tuples.MakeTuple("Switch ID", 100, LocType.START)
    }

    ''' <summary>
    ''' Device rows differ from node rows only in having the All Ph Same column at 67, which moves
    ''' the start of the Map Location field's end.
    ''' </summary>
    Private Shared ReadOnly DEVICE_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(6) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 42, LocType.START),
        Tuples.MakeTuple("Map Location", 46, LocType.START),
        Tuples.MakeTuple("All Ph Same", 67, LocType.START),
        Tuples.MakeTuple("Feeder Number", 74, LocType.START)
    }

    ''' <summary>
    ''' Feeder Number is last, so Map Location runs from 46 to 74 and Feeder Number itself is not
    ''' read.
    ''' </summary>
    Private Shared ReadOnly NODE_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(6) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 42, LocType.START),
        Tuples.MakeTuple("Map Location", 46, LocType.START),
        Tuples.MakeTuple("Feeder Number", 74, LocType.START)
    }

    Private Shared ReadOnly GENERATOR_HEADERS As List(Of Tuple(Of String, Integer, LocType)) = New List(Of Tuple(Of String, Integer, LocType))(5) From {
        Tuples.MakeTuple("Element Name", 0, LocType.START),
        Tuples.MakeTuple("Parent Name", 26, LocType.START),
        Tuples.MakeTuple("Cnf", 42, LocType.START),
        Tuples.MakeTuple("Map Location", 46, LocType.START),
        Tuples.MakeTuple("Rated Kv", 115, LocType.DECIMALPOINT)
    }

#End Region

    ''' <summary>
    ''' Target microgrid, set by Import before any parsing; each created entity is built against it.
    ''' </summary>
    Private _mg As Microgrid = Nothing

    ''' <summary>
    ''' Maps each created child entity to the parent name from its row; it is filled by the parse
    ''' methods and resolved in AssignAllParents. Nothing in this class clears it, so a second
    ''' Import on the same instance starts with the first import's entries.
    ''' </summary>
    Private ReadOnly _parents As UIDDictionary(Of IMicrogridEntity, String) = New UIDDictionary(Of IMicrogridEntity, String)(256)

    ''' <summary>
    ''' Name-to-entity lookup used to find parents. It holds the file's entities, and FindParent
    ''' adds the microgrid's existing entities on its first miss.
    ''' </summary>
    Private ReadOnly _nameMap As Dictionary(Of String, IMicrogridEntity) = New Dictionary(Of String, IMicrogridEntity)(2048)

    ''' <summary>
    ''' Set once the microgrid's existing entities have been added to the name map, so FindParent
    ''' loads them at most once.
    ''' </summary>
    Private _mgNamesLoaded As Boolean = False

    ''' <summary>
    ''' Current stage text and percentage; UpdateProgress reuses them to add a row count to the
    ''' status.
    ''' </summary>
    Private _currStatStr As String = ""
    Private _currProgVal As Double = 0

    ''' <summary>
    ''' Lines from the file and node-to-node connectors are held here until both ends are set, and
    ''' only then added to the microgrid.
    ''' </summary>
    Private ReadOnly _allLines As List(Of Line) = New List(Of Line)(10000)

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>
    ''' All changes go into one undo pack named after the file. The returned log is the one filled
    ''' during parsing.
    ''' </summary>
    Public Overrides Function Import(fromFile As String) As Log
        Dim undoPack As New Undoing.UndoPack("Install imported circuits from """ & fromFile & """.")

        ' Only the first microgrid is used. A new one is added to the site's models under the same
        ' undo pack, so undoing the import also removes it.
        _mg = Driver.INSTANCE.Site.Microgrids.FirstOrDefault()
        If _mg Is Nothing Then
            _mg = New Microgrid(Driver.INSTANCE.Site, IO.Path.GetFileName(fromFile))
            Driver.INSTANCE.Site.Models.Add(_mg, undoPack)
        End If

        Dim nuggetAndLog = Deserialize(fromFile, undoPack)
        Dim errLog = nuggetAndLog.Second

        Dim success = Not errLog.HasErrors

        Return errLog
    End Function

    ''' <summary>
    ''' The WaterNetwork half of the returned pair is always Nothing here; the importer only adds
    ''' entities to the microgrid held in _mg.
    ''' </summary>
    Protected Overridable Function Deserialize(fromFile As String, undos As Undoing.IUndoPack) As Pair(Of WaterNetwork, Log)
        Dim errLog As New Log

        ParseTxtFile(fromFile, undos, errLog)

        Return Util.UtilFuncs.MakePair(CType(Nothing, WaterNetwork), errLog)
    End Function

    Private Sub ParseTxtFile(fromFile As String, undos As Undoing.IUndoPack, errLog As Log)
        ParseNodes(fromFile, undos, errLog)

        ' Resets progress to 0 with an empty status once parsing ends.
        SetCurrent(0, String.Empty, True)
    End Sub

    ''' <summary>
    ''' The order of stages matters. Every named entity must be created before AssignAllParents
    ''' resolves names. Lines must have their ends set before they are pushed into the microgrid.
    ''' Consumers come last because a consumer whose parent is a line takes that line's second node,
    ''' which only exists after parents are assigned.
    ''' </summary>
    Private Sub ParseNodes(fromFile As String, undos As Undoing.IUndoPack, errLog As Log)
        ' The full text is kept in memory, and each Read call below searches it again for its own
        ' block.
        Dim lines = My.Computer.FileSystem.ReadAllText(fromFile)

        _currStatStr = "Parsing Node Elements"
        _currProgVal = 0
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim nodeLines = ReadNodeLines(lines, undos, errLog)
        ParseNodeLines(nodeLines, undos, errLog)

        _currStatStr = "Parsing Transformer Elements"
        _currProgVal = 5
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim transformerLines = ReadTransformerLines(lines, undos, errLog)
        ParseTranformerLines(transformerLines, undos, errLog)

        _currStatStr = "Parsing Transformer Elements"
        _currProgVal = 10
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim switchLines = ReadSwitchLines(lines, undos, errLog)
        ParseSwitchLines(switchLines, undos, errLog)

        _currStatStr = "Parsing Device Elements"
        _currProgVal = 25
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim deviceLines = ReadDeviceLines(lines, undos, errLog)
        ParseDeviceLines(deviceLines, undos, errLog)

        _currStatStr = "Parsing Source Elements"
        _currProgVal = 50
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim sourceLines = ReadSourceLines(lines, undos, errLog)
        ParseSourceLines(sourceLines, undos, errLog)

        _currStatStr = "Parsing Overhead Line Elements"
        _currProgVal = 50
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim lineAndTxLines = ReadOverheadLineLines(lines, undos, errLog)
        ParseLineLines(lineAndTxLines, OVERHEAD_HEADERS, undos, errLog)

        _currStatStr = "Parsing Underground Line Elements"
        _currProgVal = 75
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim UGLines = ReadUndergroundLineLines(lines, undos, errLog)
        ParseLineLines(UGLines, UNDERGROUND_HEADERS, undos, errLog)

        _currStatStr = "Attaching All Nodes and Lines"
        _currProgVal = 90
        SetCurrent(_currProgVal, _currStatStr, True)
        ' Runs after every block that records a parent has been parsed, so a parent named later in
        ' the file can still be found.
        AssignAllParents(undos, errLog)

        _currStatStr = "Creating All Blank Nodes"
        _currProgVal = 95
        SetCurrent(_currProgVal, _currStatStr, True)
        ' Must follow AssignAllParents, which fills the ends it can; only ends still empty get
        ' blank nodes.
        CreateAllBlankNodes(undos, errLog)

        ' Pushes both the file's lines and the connector lines made in AssignAllParents.
        PushAllLinesIntoMG(undos, errLog)

        _currStatStr = "Parsing Consumer Elements"
        _currProgVal = 95
        SetCurrent(_currProgVal, _currStatStr, True)
        Dim customerLines = ReadConsumerLines(lines, undos, errLog)
        ParseConsumerLines(customerLines, undos, errLog)

        _currStatStr = "Done Parsing Elements"
        _currProgVal = 100
        SetCurrent(_currProgVal, _currStatStr, True)
    End Sub

    ''' <summary>
    ''' Uses the undo-aware add, unlike MakeLine, so these lines are undone with the import.
    ''' </summary>
    Private Sub PushAllLinesIntoMG(undos As Undoing.IUndoPack, errLog As Log)
        For Each line In _allLines
            _mg.Lines.Add(line, undos)
        Next
    End Sub

    ''' <summary>
    ''' Guarantees both ends of each held line are set before the line joins the microgrid. An end
    ''' with no resolvable parent gets a fresh blank node of its own.
    ''' </summary>
    Private Sub CreateAllBlankNodes(undos As Undoing.IUndoPack, errLog As Log)
        For Each line In _allLines
            If line.FirstNode Is Nothing Then line.FirstNode = New Microgrid.BlankNode(_mg)
            If line.SecondNode Is Nothing Then line.SecondNode = New Microgrid.BlankNode(_mg)
        Next
    End Sub

    ''' <summary>
    ''' Wires each child to its resolved parent by type. A line under a node starts at that node. A
    ''' line under a line starts at the parent's second node, which is created once and shared by
    ''' later children. A node under a node gets a new connector line of length 1. A node under a
    ''' line becomes that line's second node. A parent name that resolves to nothing matches no
    ''' branch, so the child stays unattached.
    ''' </summary>
    Private Sub AssignAllParents(undos As Undoing.IUndoPack, errLog As Log)
        Dim index = 0
        ' Progress is shown only for 250 or more entries and updated every 50.
        Dim showProg = _parents.Count >= 250
        For Each pair In _parents
            Dim child = pair.Key
            Dim parentName = pair.Value

            ' May trigger loading of the microgrid's existing names on the first name the map
            ' lacks.
            Dim parent = FindParent(parentName)
            Dim childAsNode = TryCast(child, IMicrogridNode)
            Dim childAsLine = TryCast(child, Line)
            Dim childIsNode = childAsNode IsNot Nothing
            Dim childIsLine = childAsLine IsNot Nothing
            Dim parentAsNode = TryCast(parent, IMicrogridNode)
            Dim parentAsLine = TryCast(parent, Line)
            Dim parentIsNode = parentAsNode IsNot Nothing
            Dim parentIsLine = parentAsLine IsNot Nothing
            If childIsLine AndAlso parentIsNode Then
                childAsLine.FirstNode = parentAsNode
            ElseIf childIsLine AndAlso parentIsLine Then
                Dim parentNode = parentAsLine.SecondNode
                If parentNode Is Nothing Then
                    Dim newNode = New Node(_mg, "Link """ & childAsLine.StringID & """ to """ & parentAsLine.StringID & """")
                    _mg.Nodes.Add(newNode, undos)
                    parentNode = newNode
                    parentAsLine.SecondNode = newNode
                End If
                childAsLine.FirstNode = parentNode
            ElseIf childIsNode AndAlso parentIsNode Then
                Dim line = New Line(_mg) With {.Length = 1, .FirstNode = parentAsNode, .SecondNode = childAsNode}
                line.ResetToDefaultName(Nothing)
                _allLines.Add(line)
            ElseIf childIsNode AndAlso parentIsLine Then
                parentAsLine.SecondNode = childAsNode
            End If

            ' The returned count must be kept, since UpdateProgress does not store it.
            index = UpdateProgress(showProg, index, _parents.Count, 50)
        Next
    End Sub

    ''' <summary>
    ''' Registers the microgrid entities of <paramref name="items"/> in the name map under their names,
    ''' so that parents named in the file can be found among the entities the microgrid already holds.
    ''' A name already in the map keeps its first entity.
    ''' </summary>
    Private Sub LoadAllNames(Of T As IMicrogridEntity)(items As IEnumerable(Of T))
        For Each item In items
            If Not _nameMap.ContainsKey(item.StringID) Then _nameMap.Add(item.StringID, item)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for a name found neither in the file nor in the microgrid. The recursive
    ''' call ends after one step, because LoadMGNamesIntoMap sets _mgNamesLoaded and the second miss
    ''' returns.
    ''' </summary>
    Private Function FindParent(p As String) As IMicrogridEntity
        Dim toRet As IMicrogridEntity = Nothing

        If _nameMap.TryGetValue(p, toRet) Then
            Return toRet
        ElseIf _mgNamesLoaded Then
            Return Nothing
        End If

        LoadMGNamesIntoMap()
        Return FindParent(p)
    End Function

    ''' <summary>
    ''' Shared by the overhead and underground blocks, which pass their own header tables. Lines are
    ''' only held here; they reach the microgrid after their ends are wired.
    ''' </summary>
    Private Sub ParseLineLines(lines As List(Of String), headerInfos As IReadOnlyList(Of Tuple(Of String, Integer, LocType)), undos As Undoing.IUndoPack, errLog As Log)
        Dim showProg = lines.Count >= 500
        Dim index = 0
        For Each l In lines
            Dim dict = ParseLineElements(l, headerInfos)

            Dim name = dict("Element Name")
            Dim prntName = dict("Parent Name")
            ' Double.Parse uses the invariant culture and throws FormatException on an empty or
            ' non-numeric Length column.
            Dim len = Double.Parse(dict("Length"), System.Globalization.CultureInfo.InvariantCulture)

            Dim line As New Line(_mg, name) With {.Length = len}
            _allLines.Add(line)

            ' Every line records a parent, even one whose name later resolves to nothing.
            _parents.Add(line, prntName)

            ' Unlike the node, transformer, switch and source parsers, a repeated line name is
            ' tolerated here and the first entity keeps the name.
            If Not _nameMap.ContainsKey(name) Then
                _nameMap.Add(name, line)
            End If

            index = UpdateProgress(showProg, index, lines.Count, 100)
        Next
    End Sub

    ''' <summary>
    ''' Each node row becomes a bus added to the microgrid at once, with its parent name kept for
    ''' AssignAllParents.
    ''' </summary>
    Private Sub ParseNodeLines(lines As List(Of String), undos As Undoing.IUndoPack, errLog As Log)
        Dim showProg = lines.Count >= 500
        Dim index = 0
        For Each l In lines
            Dim dict = ParseLineElements(l, NODE_HEADERS)

            Dim name = dict("Element Name")
            Dim prntName = dict("Parent Name")

            Dim bus = New Bus(_mg, name)
            _mg.Busses.Add(bus, undos)
            _parents.Add(bus, prntName)

            ' Dictionary.Add throws ArgumentException if the name is already in the map, for
            ' example when the same name appears in an earlier block.
            _nameMap.Add(name, bus)

            index = UpdateProgress(showProg, index, lines.Count, 100)
        Next
    End Sub

    ''' <summary>
    ''' Offsets count from the start of the row string as ReadAllBlockLines returned it, which has
    ''' been trimmed. The result has one key per header except the last, so callers may only look up
    ''' keys that are not the final entry.
    ''' </summary>
    Private Function ParseLineElements(l As String, headerInfos As IReadOnlyList(Of Tuple(Of String, Integer, LocType))) As Dictionary(Of String, String)
        Dim toRet As New Dictionary(Of String, String)(headerInfos.Count)

        ' Stops one short of the end because each field needs the next header's offset as its end.
        For i = 0 To headerInfos.Count - 2
            Dim headInfo = headerInfos(i)
            Dim key = headInfo.First
            Dim index = headInfo.Second
            Dim indType = headInfo.Third
            Dim nextIndex = headerInfos(i + 1).Second
            Dim ele = ParseElement(l, index, nextIndex, indType)

            toRet.Add(key, ele)
        Next

        Return toRet
    End Function

    Private Sub LoadMGNamesIntoMap()
        LoadAllNames(_mg.Lines)
        LoadAllNames(_mg.Switches)
        LoadAllNames(_mg.Transformers)
        LoadAllNames(_mg.Busses)
        LoadAllNames(_mg.Nodes)

        For Each bus In _mg.Busses
            LoadAllNames(bus.DieselGenerators)
            LoadAllNames(bus.NaturalGasGenerators)
            LoadAllNames(bus.SolarGenerators)
            LoadAllNames(bus.WindGenerators)
            LoadAllNames(bus.HydroGenerators)
            LoadAllNames(bus.Batteries)
            LoadAllNames(bus.Inverters)
            LoadAllNames(bus.UninterruptiblePowerSupplies)
        Next

        _mgNamesLoaded = True
    End Sub

    Private Function UpdateProgress(showProg As Boolean, index As Integer, total As Integer, Optional intervalCt As Integer = 100) As Integer
        If showProg Then
            index += 1

            If index Mod intervalCt = 0 Then
                SetCurrent(_currProgVal, _currStatStr & " (" & index & "/" & total & ")", True)
            End If
        End If

        Return index
    End Function

    ''' <summary>
    ''' Cuts one field out of a fixed-width row and trims it.
    ''' </summary>
    Private Function ParseElement(l As String, index As Integer, nextIndex As Integer, indType As LocType) As String
        ' A row that ends before the field starts gives an empty field rather than an exception.
        If index > l.Length Then Return String.Empty
        ' A short final field is cut off at the end of the row.
        nextIndex = Math.Min(nextIndex, l.Length)

        If indType = LocType.START Then
            Return l.Substring(index, nextIndex - index).Trim()
        End If

        'For things with a decimal point.
        Dim c As Char
        ' Walks left from the decimal point past the integer digits. The first non-digit, usually
        ' a space, ends the walk and is kept in the cut, where Trim removes it; a leading minus
        ' sign stays in the value. Example: with "12.5" and the point at 147, the walk stops at
        ' the space at 144 and the cut from 144 to 152 trims to "12.5". A number whose digits
        ' reach the start of the row walks past index 0 and throws.
        Do
            index -= 1
            c = l(index)
        Loop While Char.IsDigit(c)

        ' The fraction digits must end before nextIndex, since the cut stops there.
        Return l.Substring(index, nextIndex - index).Trim()
    End Function

    ''' <summary>
    ''' Each transformer row becomes a transformer with its parent recorded. A name already in the
    ''' map makes Add throw.
    ''' </summary>
    Private Sub ParseTranformerLines(lines As List(Of String), undos As Undoing.IUndoPack, errLog As Log)
        Dim showProg = lines.Count >= 500
        Dim index = 0
        For Each l In lines
            Dim dict = ParseLineElements(l, TRANSFORMER_HEADERS)

            Dim name = dict("Element Name")
            Dim prntName = dict("Parent Name")

            Dim tx As New Transformer(_mg, name)
            _mg.Transformers.Add(tx, undos)

            _parents.Add(tx, prntName)
            _nameMap.Add(name, tx)

            index = UpdateProgress(showProg, index, lines.Count, 100)
        Next
    End Sub

    ''' <summary>
    ''' Each switch row becomes a switch whose default state comes from the Status column.
    ''' </summary>
    Private Sub ParseSwitchLines(lines As List(Of String), undos As Undoing.IUndoPack, errLog As Log)
        Dim showProg = lines.Count >= 500
        Dim index = 0
        For Each l In lines
            Dim dict = ParseLineElements(l, SWITCH_HEADERS)

            Dim name = dict("Element Name")
            Dim prntName = dict("Parent Name")
            ' Only a Status of exactly Open gives NormallyOpen; any other text, including an empty
            ' field, gives NormallyClosed.
            Dim def = If(dict("Status") = "Open", Switch.DefaultStateEnum.NormallyOpen, Switch.DefaultStateEnum.NormallyClosed)

            Dim sw As New Switch(_mg, name) With {.DefaultState = def}
            _mg.Switches.Add(sw, undos)

            _parents.Add(sw, prntName)
            _nameMap.Add(name, sw)

            index = UpdateProgress(showProg, index, lines.Count, 100)
        Next
    End Sub

    ''' <summary>
    ''' Each consumer becomes a load section joined by a new line to the bus it names as parent. A
    ''' parent that is a line stands for the bus at that line's far end. A consumer whose parent
    ''' resolves to no bus is skipped.
    ''' </summary>
    Private Sub ParseConsumerLines(lines As List(Of String), undos As Undoing.IUndoPack, errLog As Log)
        Dim showProg = lines.Count >= 500
        Dim index = 0
        For Each l In lines
            Dim dict = ParseLineElements(l, CONSUMER_HEADERS)

            Dim name = dict("Element Name")
            Dim parent = FindParent(dict("Parent Name"))
            Dim prntBus = TryCast(parent, Bus)
            ' A line's second node is set by this point, but only a bus there counts. A link node
            ' or blank node leaves prntBus as Nothing and the consumer is skipped, with nothing
            ' written to the log.
            If prntBus Is Nothing AndAlso TypeOf parent Is Line Then prntBus = TryCast(DirectCast(parent, Line).SecondNode, Bus)
            If prntBus IsNot Nothing Then ConnectLoadToBusUsingLine(name, prntBus)

            index = UpdateProgress(showProg, index, lines.Count, 100)
        Next
    End Sub

    ''' <summary>
    ''' The load section is created first because it is the second end of the connecting line.
    ''' </summary>
    Private Sub ConnectLoadToBusUsingLine(name As String, prntBus As Bus)
        Dim loadSect = MakeLoadSection(name, prntBus)
        MakeLine(prntBus, loadSect)
    End Sub

    ''' <summary>
    ''' Used for consumer connectors, which bypass _allLines and go straight into the microgrid.
    ''' </summary>
    Private Sub MakeLine(fn As IMicrogridNode, sn As IMicrogridNode)
        Dim line As New Line(_mg)

        ' This Add overload takes no undo pack, so these lines are not recorded in the import's
        ' undo pack.
        _mg.Lines.Add(line)

        line.FirstNode = fn
        line.SecondNode = sn

        ' The default name is reset only after both ends are set.
        line.ResetToDefaultName(Nothing)
    End Sub

    ''' <summary>
    ''' Each consumer gets a load section on its parent bus, with period and interval of one year
    ''' and a single data set tied to LoadTiers(1).
    ''' </summary>
    Private Shared Function MakeLoadSection(name As String, prntBus As Bus) As LoadSection
        Dim loadSect As New LoadSection(prntBus, name) With {.Period = 1, .Interval = 1, .PeriodUnits = Time.TimeAccumulation.Units.Years, .IntervalUnits = Time.TimeAccumulation.Units.Years}
        Dim dataWTier As New LoadDataWithTier(name, loadSect, 0) With {.LoadTier = Driver.INSTANCE.LoadTiers(1)}
        loadSect.LoadDataSets.Add(dataWTier)
        prntBus.LoadSections.Add(loadSect)
        Return loadSect
    End Function

    ''' <summary>
    ''' Sources become buses with no parent entry, so they act as roots that other elements can name
    ''' as parents.
    ''' </summary>
    Private Sub ParseSourceLines(lines As List(Of String), undos As Undoing.IUndoPack, errLog As Log)
        Dim showProg = lines.Count >= 500
        Dim index = 0
        For Each l In lines
            Dim dict = ParseLineElements(l, SOURCE_HEADERS)

            Dim name = dict("Element Name")

            Dim bus = New Bus(_mg, name)
            _mg.Busses.Add(bus, undos)

            ' A source name that repeats an earlier node, device or transformer name makes Add
            ' throw.
            _nameMap.Add(name, bus)

            index = UpdateProgress(showProg, index, lines.Count, 100)
        Next
    End Sub

    ''' <summary>
    ''' Devices are imported as buses, parsed like nodes but with the device column layout.
    ''' </summary>
    Private Sub ParseDeviceLines(lines As List(Of String), undos As Undoing.IUndoPack, errLog As Log)
        Dim showProg = lines.Count >= 500
        Dim index = 0
        For Each l In lines
            Dim dict = ParseLineElements(l, DEVICE_HEADERS)

            Dim name = dict("Element Name")
            Dim prntName = dict("Parent Name")

            Dim bus = New Bus(_mg, name)
            _mg.Busses.Add(bus, undos)
            _parents.Add(bus, prntName)

            _nameMap.Add(name, bus)

            index = UpdateProgress(showProg, index, lines.Count, 100)
        Next
    End Sub

    ''' <summary>
    ''' Each Read method below differs only in the block title it passes.
    ''' </summary>
    Private Function ReadConsumerLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Consumer Elements", undos, errLog)
    End Function

    Private Function ReadUndergroundLineLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Underground Elements", undos, errLog)
    End Function

    Private Function ReadOverheadLineLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Overhead Elements", undos, errLog)
    End Function

    Private Function ReadTransformerLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Transformer Elements", undos, errLog)
    End Function

    Private Function ReadSwitchLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Switch Elements", undos, errLog)
    End Function

    Private Function ReadSourceLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Source Elements", undos, errLog)
    End Function

    Private Function ReadDeviceLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Device Elements", undos, errLog)
    End Function

    Private Function ReadNodeLines(fileTxt As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Return ReadAllBlockLines(fileTxt, "Node Elements", undos, errLog)
    End Function

    ''' <summary>
    ''' Expects each block to look like: the title, a dash line, the column header row, a dash line,
    ''' the data rows, and a closing dash line. It returns the data rows trimmed, with blank lines
    ''' dropped. Any missing piece gives an empty list, so an absent or malformed block simply
    ''' yields no rows.
    ''' </summary>
    Private Function ReadAllBlockLines(fileTxt As String, blockName As String, undos As Undoing.IUndoPack, errLog As Log) As List(Of String)
        Const GET_ALL_FUNC_HEADER As String = "Circuit Element Data Report"

        Dim toRet As New List(Of String)(64)

        ' A report that says the block is empty yields no rows, wherever that sentence appears in
        ' the file.
        If fileTxt.IndexOf("No " & blockName & " in Database", CCIC) >= 0 Then Return toRet

        ' Only the first occurrence of the title is used.
        Dim nodeStartIndex = fileTxt.IndexOf(blockName, CCIC)
        If nodeStartIndex < 0 Then Return toRet

        ' The search window ends at the next section header after the title, or at the end of the
        ' file, so dash lines from a later section are never taken for this block's.
        Dim blockStartIndex = fileTxt.IndexOf(GET_ALL_FUNC_HEADER, nodeStartIndex, CCIC)
        If blockStartIndex = -1 Then blockStartIndex = fileTxt.Length
        Dim maxLength = blockStartIndex - nodeStartIndex

        ' The first dash line in the window closes the title area.
        Dim topDash = DASH_LINE_RX.Match(fileTxt, nodeStartIndex, maxLength)
        If Not topDash.Success Then Return toRet

        Dim headerStartIndex = topDash.Index + topDash.Length
        ' The second dash line closes the column header row.
        Dim headerDash = DASH_LINE_RX.Match(fileTxt, headerStartIndex, blockStartIndex - headerStartIndex)
        If Not headerDash.Success Then Return toRet

        Dim contentsStartIndex = headerDash.Index + headerDash.Length
        ' The third dash line ends the data rows; without it the block yields nothing.
        Dim nextDash = DASH_LINE_RX.Match(fileTxt, contentsStartIndex, blockStartIndex - contentsStartIndex)
        If Not nextDash.Success Then Return toRet

        Dim fullLineStart = contentsStartIndex
        Dim fullLineLength = nextDash.Index - fullLineStart
        ' Each match is confined to the span before the closing dash line, so rows past it are
        ' never read.
        Dim fullLine = FULL_LINE_RX.Match(fileTxt, fullLineStart, fullLineLength)
        While fullLine.Success
            Dim gcol = fullLine.Groups()
            If gcol.Count > 0 Then
                ' Trim also removes the carriage return that the pattern may include.
                Dim l = gcol(0).Value.Trim()
                If Not String.IsNullOrEmpty(l) Then
                    toRet.Add(l)
                End If
            End If

            ' The next search starts where this row ended, and its length shrinks so it still
            ' stops at the closing dash line.
            fullLineStart = fullLine.Index + fullLine.Length
            fullLineLength = nextDash.Index - fullLineStart
            fullLine = FULL_LINE_RX.Match(fileTxt, fullLineStart, fullLineLength)
        End While

        Return toRet
    End Function

    ''' <summary>
    ''' How a header offset is read: START marks where a left-aligned field begins, and DECIMALPOINT
    ''' marks the decimal point of a right-aligned number.
    ''' </summary>
    Private Enum LocType
        START
        DECIMALPOINT
    End Enum

End Class
