' Reads OpenDSS text files and builds their busses, lines, loads, transformers and generators into
' a microgrid of the current site. Import takes the site's first microgrid or makes one, asks
' whether loads get switches, then runs Deserialize with name checking suspended. Each file has
' its comments stripped and its continuation lines joined, then is dispatched line by line:
' Redirect recurses into another file, New creates an object, and BusCoords loads coordinates and
' places assets around located busses. Transformer codes may be defined after the transformers
' that use them, so code names wait in _transCodeMap until ResolveTransformerSpecs runs after
' parsing ends.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports MDT.TMO

Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Class used to import OpenDSS files into MDT.
''' </summary>
Public Class OpenDSSImporter
  Inherits BasicImporterImpl

#Region "Inner Types"

  ''' <summary>
  ''' Holds one XfmrCode definition: its name as the string ID and the capacity read from its kvas
  ''' list. ParseTransformerCode fills it and ResolveTransformerSpecs reads it.
  ''' </summary>
  Private Class XFrmrCode
    Inherits BasicStringIdentified

    Private _KVA As System.Double = 0

    Public Sub New()
      MyBase.New("")
    End Sub

    Public Property KVA As System.Double
      Get
        Return _KVA
      End Get
      Set(value As Double)
        _KVA = value
      End Set
    End Property

  End Class

#End Region 'Inner Types

#Region "Fields"

  Private ReadOnly _tabooDSSFiles As New HashSet(Of String)(10)
  ''' <summary>
  ''' Target microgrid for the whole import; Import sets it once and every parse and placement
  ''' method reads it.
  ''' </summary>
  Private _mg As Microgrid = Nothing
  ''' <summary>
  ''' Directory of the file given to Import. Every Redirect and BusCoords path is combined with it,
  ''' so a nested redirect resolves against this top-level directory rather than against the
  ''' redirecting file's own directory.
  ''' </summary>
  Private _filePath As String = String.Empty
  ''' <summary>
  ''' Busses given coordinates, in file order; a bus listed twice in a coordinates file is added
  ''' twice. Placement of loads and generators walks only this list.
  ''' </summary>
  Private ReadOnly _locatedBusses As New List(Of Bus)(256)
  ''' <summary>
  ''' Cached 'Perfect Line' spec, filled on first use by FindOrMakePerfectLineSpec; Import does not
  ''' reset it, so later imports on this instance reuse it.
  ''' </summary>
  Private _perfectLineSpec As LineSpec = Nothing
  ''' <summary>
  ''' True only when the user answers Yes to INSTALL_SWITCH_MSG; No and Cancel both leave it False
  ''' and the import still continues.
  ''' </summary>
  Private _installLoadSwitches As Boolean = False

  ''' <summary>Xfrm Codes indexed by string ID.</summary>
  Private _xfrmCodes As New StringIDKeyedCollection(Of XFrmrCode)

  ''' <summary>
  ''' Contains XfrmrCode name given to every transformer so that specs may be reconciled later after all data has been loaded.
  ''' </summary>
  Private _transCodeMap As New UIDDictionary(Of Transformer, String)

  ''' <summary>
  ''' When True, ParseCoordFile flips bus y values using _maxY before placing the other assets.
  ''' </summary>
  Private _invertCoords As Boolean = True
  ''' <summary>
  ''' Largest y read from any coordinates file; it starts at 0, so if every y is negative it stays
  ''' 0.
  ''' </summary>
  Private _maxY As Single = 0

#End Region 'Fields

#Region "Constructors"

  Public Sub New()
    MyBase.New(Nothing)
  End Sub

#End Region 'Constructors

#Region "Properties"

  ''' <summary>
  ''' Read by ParseCoordFile while an import runs, so it must be set before Import to affect that
  ''' import.
  ''' </summary>
  Public Property InvertBusCoordinatesForDisplay As Boolean
    Get
      Return _invertCoords
    End Get
    Set(value As Boolean)
      _invertCoords = value
    End Set
  End Property

#End Region 'Properties

#Region "Methods"

  Public Overrides Function [Import](fromFile As System.String) As Log

    _tabooDSSFiles.Clear()
    ' Only the directory is kept; all later relative paths are resolved against it.
    _filePath = IO.Path.GetDirectoryName(fromFile)

    Dim importUndos As UndoPack = New UndoPack($"Install imported circuits from ""{fromFile}"".", ICompoundUndoable.BehaviorType.Sequential)

    ' Reuses the site's first microgrid when one exists, so imported objects are added alongside
    ' whatever it already holds. Only when none exists is a new one, named after the file, added
    ' through the undo pack.
    _mg = Driver.INSTANCE.Site.Microgrids.FirstOrDefault()
    If _mg Is Nothing Then
      _mg = New Microgrid(Driver.INSTANCE.Site, IO.Path.GetFileName(fromFile))
      Driver.INSTANCE.Site.Models.Add(_mg, importUndos)
    End If

    Dim warnLog As New Log()
    ' The answer is read from args.Response right after RaiseNeedUserInput returns, so the handler
    ' must fill it in before returning.
    Dim args As New ImporterExporterInputArgs(New Log(), GraphicalMessageManager.Style.YES_NO_CANCEL, INSTALL_SWITCH_MSG, warnLog)
    RaiseNeedUserInput(args)
    Dim response As GraphicalMessageManager.OperationResult = args.Response
    _installLoadSwitches = (response = GraphicalMessageManager.OperationResult.Yes)


    ' Name checking stays off while objects are created, and the Finally resumes it even if
    ' parsing throws.
    _mg.SuspendNameChecking()
    Try
      ' Only the log half of the pair is returned; Deserialize always puts Nothing in the network
      ' half.
      Return Deserialize(fromFile, importUndos).Second
    Finally
      _mg.ResumeNameChecking()
    End Try
  End Function

  Protected Overridable Function Deserialize(fromFile As String, undos As IUndoPack) _
                                                                          As Pair(Of WaterNetwork, Log)

    Dim retLog As New Log()
    ' Parsing must finish before ResolveTransformerSpecs, since XfmrCode definitions can follow
    ' the transformers that name them.
    ParseDSSFile(fromFile, undos, retLog)
    ResolveTransformerSpecs()
    Return Common.Util.UtilFuncs.MakePair(Of WaterNetwork, Log)(Nothing, retLog)
  End Function

  ''' <summary>
  ''' Called from <see cref="OpenDSSImporter.Import()"/>, this function reads the file at the given path and imports the data
  ''' into the <see cref="OpenDSSImporter._mg">microgrid</see>.
  ''' </summary>
  Private Sub ParseDSSFile(fromFile As String, undos As IUndoPack, errLog As Log)
    ' A missing file, including a Redirect or nested Redirect target, is logged and skipped
    ' instead of throwing, so the rest of the import continues.
    If Not File.Exists(fromFile) Then
      errLog.AddEntry(LogCategories.ERROR, $"Unable to find redirect file ""{fromFile}"".", Nothing)
    Else
      Dim lines() As String = File.ReadAllLines(fromFile)

      'Pre-process the lines.
      lines = StripComments(lines)
      ' Comments are stripped before continuation lines are joined, so an inline '!' comment on
      ' one physical line cannot cut off the lines merged after it.
      lines = MergeBrokenLines(lines)

      ParseAllLines(lines, undos, errLog)
    End If
  End Sub

  ''' <summary>
  ''' Transformer specs are given a name in the circuit instance which is used to lookup the same name in a
  ''' <see cref="Me._xfrmCodes">linecode table.</see>.  This function must be called after all data has been loaded.
  ''' </summary>
  Private Sub ResolveTransformerSpecs()
    ' Transformers with no xfmrcode on their line, or whose code has no XfmrCode definition
    ' anywhere in the files, are left without a spec.
    For Each trans As Transformer In _mg.Transformers
      Dim transCode As String = Nothing
      If _transCodeMap.TryGetValue(trans, transCode) Then
        Dim xCode As XFrmrCode = Nothing
        If _xfrmCodes.TryGetItem(transCode, xCode) Then
          ' An existing spec with the same name is reused and its Capacity is overwritten with
          ' this code's KVA each time. For example, two transformers on code T500 with kvas=[500
          ' 500] share one spec with Capacity 500.
          Dim xfSpec As TransformerSpec = FindTransformerSpec(transCode)
          If xfSpec Is Nothing Then
            xfSpec = New TransformerSpec(transCode)
            Driver.INSTANCE.TransformerSpecifications.Add(xfSpec)
          End If
          xfSpec.Capacity = xCode.KVA
          trans.BaselineSpecification = xfSpec
          trans.Specifications.Add(xfSpec)
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Coordinates are applied when the BusCoords line is reached, so only loads, transformers,
  ''' switches and generators created earlier in the files get placed. The order matters: busses are
  ''' flipped first, assets are then placed relative to bus positions, transformers and switches use
  ''' their line neighbours, and TranslateDisplay shifts everything last so the smallest x and y
  ''' become 0.
  ''' </summary>
  Private Sub ParseCoordFile(fromFile As String, undos As IUndoPack, errLog As Log)
    If Not File.Exists(fromFile) Then
      errLog.AddEntry(LogCategories.ERROR, $"Unable to find bus coordinates file ""{fromFile}"".", Nothing)
    Else
      Dim lines() As String = File.ReadAllLines(fromFile)
      ParseAllBusCoords(lines, undos, errLog)

      If _invertCoords Then
        TranslateAllForDisplay()
      End If

      LocateLoadsNearBusses()
      LocateTransformersNearNodes()
      LocateSwitchesNearNodes()
      LocateGeneratorsNearBusses()

      TranslateDisplay(undos)
    End If
  End Sub

  ''' <summary>
  ''' Two passes over the same kinds of objects: the first finds the smallest x and y across
  ''' transformers, switches, nodes, busses and each bus's loads, generators, inverters and UPS
  ''' units, and the second subtracts those minimums. For example, with minimums (-30, 10) a point
  ''' at (0, 40) moves to (30, 30). Both passes must cover the same object kinds, or an object left
  ''' out of the first could end with a negative coordinate.
  ''' </summary>
  Private Sub TranslateDisplay(undos As IUndoPack)
    'Find minimum x and y values of busses/loads/generators
    Dim minX As Single = Single.MaxValue
    Dim minY As Single = Single.MaxValue

    For Each trans As Transformer In _mg.Transformers
      Dim transLoc As PointF = trans.Location

      If transLoc.X < minX Then minX = transLoc.X

      If transLoc.Y < minY Then minY = transLoc.Y
    Next

    For Each sw As Switch In _mg.Switches
      Dim swLoc As PointF = sw.Location

      If swLoc.X < minX Then minX = swLoc.X

      If swLoc.Y < minY Then minY = swLoc.Y
    Next

    For Each node As Node In _mg.Nodes
      Dim nodLoc As PointF = node.Location

      If nodLoc.X < minX Then minX = nodLoc.X

      If nodLoc.Y < minY Then minY = nodLoc.Y
    Next

    For Each bus As Bus In _mg.Busses
      Dim busLoc As PointF = bus.Location

      If busLoc.X < minX Then minX = busLoc.X

      If busLoc.Y < minY Then minY = busLoc.Y

      For Each l As ILoadSection In bus.LoadSections
        Dim lLoc As PointF = l.Location

        If lLoc.X < minX Then minX = lLoc.X

        If lLoc.Y < minY Then minY = lLoc.Y
      Next


      For Each gDie As DieselGenerator In bus.DieselGenerators
        Dim gLoc As PointF = gDie.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next

      For Each gGas As NaturalGasGenerator In bus.NaturalGasGenerators
        Dim gLoc As PointF = gGas.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next

      For Each gProp As PropaneGenerator In bus.PropaneGenerators
        Dim gLoc As PointF = gProp.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next

      For Each gSolar As SolarGenerator In bus.SolarGenerators
        Dim gLoc As PointF = gSolar.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next

      For Each gWind As WindGenerator In bus.WindGenerators
        Dim gLoc As PointF = gWind.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next

      For Each gHydr As HydroGenerator In bus.HydroGenerators
        Dim gLoc As PointF = gHydr.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next

      For Each gInv As Inverter In bus.Inverters
        Dim gLoc As PointF = gInv.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next

      For Each gUPS As UninterruptiblePowerSupply In bus.UninterruptiblePowerSupplies
        Dim gLoc As PointF = gUPS.Location

        If gLoc.X < minX Then minX = gLoc.X

        If gLoc.Y < minY Then minY = gLoc.Y
      Next
    Next

    'Translate minimums to zero.
    For Each trans As Transformer In _mg.Transformers
      Dim transLoc As PointF = trans.Location

      ' Written through the undo pack, so the shift is recorded with the rest of the import.
      trans.Location(undos) = New PointF(transLoc.X - minX, transLoc.Y - minY)
    Next

    For Each sw As Switch In _mg.Switches
      Dim swLoc As PointF = sw.Location

      sw.Location(undos) = New PointF(swLoc.X - minX, swLoc.Y - minY)
    Next

    For Each node As Node In _mg.Nodes
      Dim nodLoc As PointF = node.Location

      node.Location(undos) = New PointF(nodLoc.X - minX, nodLoc.Y - minY)
    Next

    For Each bus As Bus In _mg.Busses
      Dim busLoc As PointF = bus.Location

      bus.Location(undos) = New PointF(busLoc.X - minX, busLoc.Y - minY)

      For Each l As ILoadSection In bus.LoadSections
        Dim lLoc As PointF = l.Location

        l.Location(undos) = New PointF(lLoc.X - minX, lLoc.Y - minY)
      Next


      For Each gDie As DieselGenerator In bus.DieselGenerators
        Dim gLoc As PointF = gDie.Location

        gDie.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next

      For Each gGas As NaturalGasGenerator In bus.NaturalGasGenerators
        Dim gLoc As PointF = gGas.Location

        gGas.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next

      For Each gProp As PropaneGenerator In bus.PropaneGenerators
        Dim gLoc As PointF = gProp.Location

        gProp.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next

      For Each gSolar As SolarGenerator In bus.SolarGenerators
        Dim gLoc As PointF = gSolar.Location

        gSolar.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next

      For Each gWind As WindGenerator In bus.WindGenerators
        Dim gLoc As PointF = gWind.Location

        gWind.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next

      For Each gHydr As HydroGenerator In bus.HydroGenerators
        Dim gLoc As PointF = gHydr.Location

        gHydr.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next

      For Each gInv As Inverter In bus.Inverters
        Dim gLoc As PointF = gInv.Location

        gInv.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next

      For Each gUPS As UninterruptiblePowerSupply In bus.UninterruptiblePowerSupplies
        Dim gLoc As PointF = gUPS.Location

        gUPS.Location(undos) = New PointF(gLoc.X - minX, gLoc.Y - minY)
      Next
    Next
  End Sub

  ''' <summary>
  ''' Sums the distance over every pair of located busses, divides by the number of busses, and
  ''' derives a scale from that value. It then scales offsets from the first located bus and moves
  ''' that bus to (750, 750). Example: busses at (0,0), (3,4) and (6,8) give pair distances 5, 10
  ''' and 5, a total of 20, a value of 20/3 and a scale of 18.75, so (3,4) moves to (806.25, 825).
  ''' It reads the first entry of _locatedBusses, so at least one must exist.
  ''' </summary>
  Private Sub ScaleForDisplay(undos As IUndoPack)
    'Use a fixed scale:
    Dim maxLineLength As Double = Double.MinValue    'Not known yet

    'Find average line length between all located busses.
    Dim totLen As Double = 0
    Dim busCode As List(Of Bus) = _locatedBusses
    For fromIdx As Int32 = 0 To busCode.Count - 1
      For toIdx As Int32 = fromIdx + 1 To busCode.Count - 1
        Dim fromBus As Bus = busCode(fromIdx)
        Dim toBus As Bus = busCode(toIdx)
        If fromBus IsNot Nothing AndAlso toBus IsNot Nothing Then
          Dim revisedDist As Double = ComputeDistance(fromBus, toBus)
          totLen += revisedDist
          maxLineLength = Math.Max(maxLineLength, revisedDist)
        End If
      Next
    Next

    'Set up a scaling function.
    'Compute a scale value from average length so that all links run ~125 pix.
    Dim scale As Double = 125 / (totLen / busCode.Count)

    'Scale all assets so that average line length is 125 and translate all so that the 
    'first activated bus is at 750, 750.
    Dim minBus As Bus = busCode(0)
    ' PointF is a structure, so minLoc keeps the first bus's original position even after that bus
    ' is moved to trans at the end; every offset below depends on that.
    Dim minLoc As PointF = minBus.Location
    Dim trans As New PointF(750, 750)

    'Set the rest of the assets.
    For i As Int32 = 1 To busCode.Count - 1
      Dim tBus As Bus = busCode(i)
      Dim dy As Single = tBus.Location.Y - minLoc.Y
      Dim dx As Single = tBus.Location.X - minLoc.X
      Dim sqT As Double = dy * scale
      Dim sqL As Double = dx * scale
      Dim nPt As New PointF(CSng(trans.X + sqL), CSng(trans.Y + sqT))
      tBus.Location(undos) = nPt
    Next

    'Scale the first activated bus and translate.
    minBus.Location(undos) = trans
  End Sub

  Private Sub LocateTransformersNearNodes()
    LocateNodesBetweenNodes(Of Transformer)(_mg.Transformers)
  End Sub

  Private Sub LocateSwitchesNearNodes()
    LocateNodesBetweenNodes(Of [Switch])(_mg.Switches)
  End Sub

  ''' <summary>
  ''' Places each transformer or switch from its line neighbours. With one connected line it is
  ''' dropped near the node at the other end; with two it goes to the midpoint of the two far ends,
  ''' so neighbours at (0,0) and (10,4) put it at (5,2). Nodes with no connected line keep their
  ''' position, and lines beyond the second are not looked at.
  ''' </summary>
  Private Sub LocateNodesBetweenNodes(Of T As IMicrogridNode)(nodes As IEnumerable(Of T))
    For Each tg As T In nodes
      Dim firstLine As Line = Nothing
      Dim secLine As Line = Nothing
      'A line connected to both Transformer ends is not allowed.
      For Each l As Line In _mg.Lines
        If l.ConnectsTo(tg) Then
          If firstLine Is Nothing Then
            firstLine = l
          ElseIf secLine Is Nothing Then
            secLine = l
            Exit For
          End If
        End If
      Next
      If firstLine IsNot Nothing OrElse secLine IsNot Nothing Then
        If (firstLine Is Nothing) OrElse (secLine Is Nothing) Then
          'Only one line - drop along that line.
          Dim ml As Line = If(firstLine, secLine)
          'Place in line by computing a location perpendicular to the line...
          tg.Location = UtilFuncs.ComputeDropLocation(tg, ml.OtherNode(tg), Function(pt As PointF) False)
        Else
          'Two ties - place along line.
          Dim otherFirst As IMicrogridNode = firstLine.OtherNode(tg)
          Dim otherSec As IMicrogridNode = secLine.OtherNode(tg)
          Dim xA As Single = otherFirst.Location.X
          Dim xB As Single = otherSec.Location.X
          Dim yA As Single = otherFirst.Location.Y
          Dim yB As Single = otherSec.Location.Y
          Dim widthDiff As Single = xB - xA
          Dim heightDiff As Single = yB - yA
          Dim halfWidth As Single = widthDiff / 2.0F
          Dim halfHeight As Single = heightDiff / 2.0F
          tg.Location = New PointF(xA + halfWidth, yA + halfHeight)
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Walks _locatedBusses only, so loads on busses without coordinates are not moved.
  ''' </summary>
  Private Sub LocateLoadsNearBusses()
    LocateAssetsNearBusses(Of ILoadSection)(Function(b As Bus) (b.LoadSections))
  End Sub

  ''' <summary>
  ''' Diesel, natural gas, propane, solar, wind and hydro generators are placed; inverters and UPS
  ''' units are not placed here, though TranslateDisplay still shifts them.
  ''' </summary>
  Private Sub LocateGeneratorsNearBusses()
    LocateAssetsNearBusses(Of DieselGenerator)(Function(b As Bus) (b.DieselGenerators))
    LocateAssetsNearBusses(Of NaturalGasGenerator)(Function(b As Bus) (b.NaturalGasGenerators))
    LocateAssetsNearBusses(Of PropaneGenerator)(Function(b As Bus) (b.PropaneGenerators))
    LocateAssetsNearBusses(Of SolarGenerator)(Function(b As Bus) (b.SolarGenerators))
    LocateAssetsNearBusses(Of WindGenerator)(Function(b As Bus) (b.WindGenerators))
    LocateAssetsNearBusses(Of HydroGenerator)(Function(b As Bus) (b.HydroGenerators))
  End Sub

  ''' <summary>
  ''' c counts the assets already placed at the current bus, and j restarts at -1 for each asset, so
  ''' the predicate returns True on its first c calls and False after. The first asset's predicate
  ''' answers False at once; the third answers True twice first. c restarts at 0 for every bus.
  ''' </summary>
  Private Sub LocateAssetsNearBusses(Of AssetT As INode)(assetExtractor As Func(Of Bus, IEnumerable(Of AssetT)))
    For Each b As Bus In _locatedBusses
      Dim c As Integer = 0
      For Each l As AssetT In assetExtractor.Invoke(b)
        Dim j As Integer = -1
        l.Location = UtilFuncs.ComputeDropLocation(l, b, Function(pt As PointF)
                                                           j += 1
                                                           Return j < c
                                                         End Function)
        c += 1
      Next
    Next
  End Sub

  ''' <summary>
  ''' Mirrors y about the largest y and adds a 50 margin: y' = _maxY + 50 - y, so with _maxY 200 a
  ''' bus at y 200 goes to 50 and one at y 0 goes to 250. Every bus in the microgrid is flipped,
  ''' including busses with no coordinates and busses that were already in a reused microgrid.
  ''' </summary>
  Private Sub TranslateAllForDisplay()
    For Each b As Bus In _mg.Busses
      b.Location = New PointF(b.Location.X, -b.Location.Y + _maxY + 50)
    Next
  End Sub

  Private Shared Function ComputeDistance(n1 As INode, n2 As INode) As Double
    Return ComputeDistance(n1.Location, n2.Location)
  End Function

  ''' <summary>
  ''' Euclidean distance with the differences held in Single before the square root; (0,0) to (3,4)
  ''' gives 5.
  ''' </summary>
  Private Shared Function ComputeDistance(n1 As PointF, n2 As PointF) As Double
    Dim dX As Single = n2.X - n1.X
    Dim dY As Single = n2.Y - n1.Y
    Return Math.Sqrt(dX * dX + dY * dY)
  End Function

  ''' <summary>
  ''' Each line is split on commas, spaces and tabs with empty fields removed, so 'B1, 10.5, 20'
  ''' gives name B1, x 10.5 and y 20. Lines with fewer than three fields, blank ones included, are
  ''' skipped without a log entry, and fields after the third are ignored. Numbers are parsed with
  ''' the invariant culture, so the decimal mark is a period.
  ''' </summary>
  Private Sub ParseAllBusCoords(lines() As String, undos As IUndoPack, errLog As Log)
    For Each line As String In lines
      Dim lParts() As String = line.Split({","c, " "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
      If lParts.Length >= 3 Then
        Dim busName As String = lParts.First()
        Dim sX As String = lParts(1)
        Dim sY As String = lParts(2)
        Dim x As Double = 0.0
        Dim y As Double = 0.0
        If Not Double.TryParse(sX, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, x) Then
          errLog.AddEntry(LogCategories.ERROR, $"Unable to parse ""{sX}"" as a number for use as the x coordinate value for bus ""{busName}"".  Skipping.", Nothing)
        ElseIf Not Double.TryParse(sY, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, y) Then
          errLog.AddEntry(LogCategories.ERROR, $"Unable to parse ""{sY}"" as a number for use as the y coordinate value for bus ""{busName}"".  Skipping.", Nothing)
        Else
          ' An unknown name creates a new bus, so a coordinates entry can add a bus that no other
          ' object references.
          Dim b As Bus = GetBus(busName, undos)
          ' The file coordinates are appended to any existing notes, separated by a blank line,
          ' keeping a record of them once flipping and translation change Location.
          If Not String.IsNullOrEmpty(b.Notes) Then
            b.Notes &= Environment.NewLine & Environment.NewLine
          End If
          b.Notes &= "Original Location:" & Environment.NewLine & vbTab & "X: " & x.ToString() & Environment.NewLine & vbTab & "Y: " & y.ToString() & Environment.NewLine
          b.Location(undos) = New PointF(CSng(x), CSng(y))
          ' Tracked for TranslateAllForDisplay, which runs only after this whole file has been
          ' read.
          _maxY = Math.Max(CSng(y), _maxY)
          _locatedBusses.Add(b)
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Appends each following continuation line (one starting with '~ ', 'M ' or 'More ') to the line
  ''' before it, minus its marker. For example, 'New Line.L1 Bus1=a' followed by '~ Bus2=b' becomes
  ''' 'New Line.L1 Bus1=a Bus2=b'. Continuation lines also remain as entries of their own, but
  ''' ParseAllLines ignores them because they start with none of its keywords; the output has as
  ''' many entries as the input.
  ''' </summary>
  Private Function MergeBrokenLines(lines() As String) As String()
    Dim mergedLines As New List(Of String)(lines.Count)

    For i As Int32 = 0 To lines.Count - 1
      Dim curLine As String = lines(i)
      For j As Int32 = i + 1 To lines.Count - 1
        Dim newLine As String = lines(j).Trim()
        If Not IsContinuationLine(newLine) Then
          Exit For
        End If
        curLine &= ConvertContinuationLine(newLine)
      Next
      mergedLines.Add(curLine)
    Next

    Return mergedLines.ToArray()
  End Function

  ''' <summary>
  ''' Only the marker is removed and the space after it is kept, so '~ kW=5' becomes ' kW=5'. The
  ''' leading space matters because every property regex needs whitespace before the property name.
  ''' </summary>
  Private Shared Function ConvertContinuationLine(lstr As String) As String
    lstr = lstr.Trim()
    Dim replStr As String
    If (lstr.StartsWith("~ ", CCIC)) Then
      replStr = lstr.Remove(0, 1)
    ElseIf (lstr.StartsWith("M ", CCIC)) Then
      replStr = lstr.Remove(0, 1)
    ElseIf (lstr.StartsWith("More ", CCIC)) Then
      replStr = lstr.Remove(0, 4)
    Else
      replStr = lstr
    End If

    Return replStr
  End Function

  ''' <summary>
  ''' Matching ignores case, and the marker must be followed by a space, so '~kW=5' is not a
  ''' continuation.
  ''' </summary>
  Private Shared Function IsContinuationLine(lstr As String) As Boolean
    lstr = lstr.Trim()
    If (lstr.StartsWith("~ ", CCIC)) Then
      Return True
    ElseIf (lstr.StartsWith("M ", CCIC)) Then
      Return True
    ElseIf (lstr.StartsWith("More ", CCIC)) Then
      Return True
    End If

    Return False
  End Function

  Private Function StripComments(lines() As String) As String()
    Dim strippedLines As New List(Of String)(lines.Count)
    Dim inCmtBlock As Boolean = False
    For Each line As String In lines
      Dim tline As String = line.Trim()
      'First the comes that we can always just toss:

      If tline.StartsWith("//") Then
        Continue For
      End If
      'Comment that we need to look out for:
      If inCmtBlock Then
        If tline.IndexOf("*/") <> -1 Then
          inCmtBlock = False
        End If
        Continue For
      ElseIf tline.StartsWith("/*") Then
        inCmtBlock = (tline.IndexOf("*/", 2) = -1)
        Continue For
      End If

      'Strip in-line comments.
      Dim bangIdx As Int32 = tline.IndexOf("!")
      If (bangIdx >= 1) Then
        'Retain.
        strippedLines.Add(tline.Substring(0, bangIdx).Trim())
      ElseIf (bangIdx = 0) Then
        Continue For
      Else
        strippedLines.Add(tline)
      End If
    Next

    Return strippedLines.ToArray()
  End Function

  ''' <summary>
  ''' Dispatches on the leading keyword, ignoring case, and skips blank or unrecognized lines. The
  ''' original-case line is passed on, so names keep their case. A Redirect is parsed completely,
  ''' recursively, before the next line here, so objects are created in the order they appear once
  ''' every file is expanded in place.
  ''' </summary>
  Private Sub ParseAllLines(lines() As String, undos As IUndoPack, errLog As Log)
    For Each line As String In lines
      Dim l As String = line.Trim()
      Dim lower As String = l.ToLower()
      If l.Length = 0 Then
        Continue For
      End If
      'Need to check for anything beginning with "new" but excluding linecode.
      If lower.StartsWith("redirect", CCIC) Then
        ParseRedirect(l, undos, errLog)
      ElseIf lower.StartsWith("new", CCIC) Then
        ParseNewObject(l, undos, errLog)
      ElseIf lower.StartsWith("buscoords", CCIC) Then
        ParseBusCoordinates(l, undos, errLog)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Takes everything after the eight letters of 'redirect' as the file name; 'Redirect lines.dss'
  ''' reads lines.dss from _filePath.
  ''' </summary>
  Private Sub ParseRedirect(line As String, undos As IUndoPack, errLog As Log)
    Dim redirString As String = line.Trim().Substring(8).Trim()
    redirString = IO.Path.Combine(_filePath, redirString)
    ParseDSSFile(redirString, undos, errLog)
  End Sub

  ''' <summary>
  ''' Skips the nine letters of 'buscoords'; 'BusCoords coords.csv' loads coords.csv from _filePath.
  ''' </summary>
  Private Sub ParseBusCoordinates(line As String, undos As IUndoPack, errLog As Log)
    Dim coordStr As String = line.Trim().Substring(9).Trim()
    coordStr = IO.Path.Combine(_filePath, coordStr)
    ParseCoordFile(coordStr, undos, errLog)
  End Sub

  ''' <summary>
  ''' The type is the text between 'new ' and the first period, starting one character later when a
  ''' quote follows 'new '. So 'New Line.L1 ...' gives 'line' and 'New "Load.X' gives 'load'.
  ''' Exactly one space after 'new' is expected, and types other than the six handled here, such as
  ''' linecode, are ignored without a log entry.
  ''' </summary>
  Private Sub ParseNewObject(line As String, undos As IUndoPack, errLog As Log)
    Dim idx As Int32 = line.IndexOf("."c)
    If idx >= 0 AndAlso line.Length >= 6 Then
      Dim skip As Int32 = If(line(4) = """"c, 5, 4)
      Dim type As String = line.Substring(skip, idx - skip).ToLower()
      Select Case type
        Case "line"
          ParseLine(line, undos, errLog)
        Case "load"
          ParseLoad(line, undos, errLog)
        Case "xfmrcode"
          ParseTransformerCode(line, undos, errLog)
        Case "transformer"
          ParseTransformer(line, undos, errLog)
        Case "generator"
          ParseGenerator(line, undos, errLog)
        Case "pvsystem"
          ParsePVSystem(line, undos, errLog)
      End Select
    End If
  End Sub

  ''' <summary>
  ''' The name runs from just after the first period to the next space, with a closing quote
  ''' dropped; the returned position is where property matching starts. For 'New Line.L1 Bus1=a' the
  ''' name is 'L1' and the position is 11, the space before Bus1. A space must follow the name on
  ''' the line.
  ''' </summary>
  Private Function ReadName(line As String) As System.ValueTuple(Of String, Int32)
    Dim nStart As Int32 = line.IndexOf(".") + 1
    Dim nEnd As Int32 = line.IndexOf(" ", nStart)
    If (line(nEnd - 1) = """") Then
      nEnd -= 1
    End If
    Dim nm As String = line.Substring(nStart, nEnd - nStart)
    Return (nm, nEnd)
  End Function

  ''' <summary>
  ''' Uses the first two busses found as the line's ends; a line with only one bus gets no second
  ''' node. A missing or unparsable length becomes 0 with a logged error. The linecode only names a
  ''' spec: an existing LineSpec with that StringID is reused, otherwise an empty one is created and
  ''' registered globally, so no electrical values are read from the file here.
  ''' </summary>
  Private Sub ParseLine(line As String, undos As IUndoPack, errLog As Log)
    Dim lReadVals As (nm As String, loc As Int32) = ReadName(line)
    Dim lName As String = lReadVals.nm
    Dim strtLoc As Int32 = lReadVals.loc
    Dim busList As HashSet(Of Bus) = ReadAllBusses(line, strtLoc, undos, errLog)
    'It would be a failure condition to have more than two busses in the busList, but we'll just take the first two.
    Dim firstBus As Bus = busList.FirstOrDefault()
    Dim secBus As Bus = If(busList.Count > 1, busList(1), Nothing)

    Dim lenMatch As System.Text.RegularExpressions.Match = LENGTH_RX.Match(line, strtLoc)
    Dim length As System.Double = 0.0
    If lenMatch.Success Then
      ' The last group holds the captured value; every regex read in this class takes its value
      ' the same way.
      Dim sLen As System.String = lenMatch.Groups(lenMatch.Groups.Count - 1).Value
      If Not System.Double.TryParse(sLen, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, length) Then
        errLog.AddEntry(LogCategories.ERROR, $"Unable to parse ""{sLen}"" as a number for use as the length value for line ""{lName}"".  Using default value of {length}.", Nothing)
      End If
    Else
      errLog.AddEntry(LogCategories.ERROR, $"Unable to find a length value for line ""{lName}"".  Using default value of {length}.", Nothing)
    End If

    Dim lineCodeMatch As Match = LINE_CODE_RX.Match(line, strtLoc)
    Dim lineCodeStr As System.String = Nothing
    If lineCodeMatch.Success Then
      lineCodeStr = lineCodeMatch.Groups(lineCodeMatch.Groups.Count - 1).Value
    Else
      errLog.AddEntry(LogCategories.ERROR, $"Did not find a LineCode entry for line ""{lName}"".  No specifications will be assigned.", Nothing)
    End If

    Dim l As Line = New Line(_mg, lName) With {.FirstNode = firstBus, .SecondNode = secBus, .Length = length}
    l.ResetToDefaultName(Nothing)
    If lineCodeStr IsNot Nothing Then
      Dim lSpec As LineSpec = FindLineSpec(lineCodeStr)
      If (lSpec Is Nothing) Then
        lSpec = New LineSpec(lineCodeStr)
        Driver.INSTANCE.LineSpecifications.Add(lSpec)
      End If
      l.BaselineSpecification = lSpec
      l.Specifications.Add(lSpec)
    End If
    _mg.Lines.Add(l, undos)
  End Sub

  ''' <summary>
  ''' Linear search by exact, case-sensitive StringID; returns Nothing when no spec matches.
  ''' FindTransformerSpec below works the same way.
  ''' </summary>
  Private Function FindLineSpec(specName As String) As LineSpec
    For Each spc As LineSpec In Driver.INSTANCE.LineSpecifications
      If (spc.StringID = specName) Then
        Return spc
      End If
    Next

    Return Nothing
  End Function

  Private Function FindTransformerSpec(specName As String) As TransformerSpec
    For Each spc As TransformerSpec In Driver.INSTANCE.TransformerSpecifications
      If (spc.StringID = specName) Then
        Return spc
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Supplies the spec for every internal link the importer adds between a bus and a transformer,
  ''' generator, load or switch: unlimited capacity, zero resistance and reactance, and zero costs.
  ''' An existing spec named 'Perfect Line' is reused as it is, whatever its values.
  ''' </summary>
  Private Function FindOrMakePerfectLineSpec() As LineSpec
    If _perfectLineSpec IsNot Nothing Then
      Return _perfectLineSpec
    Else
      'Search for "Perfect Line" spec.
      For Each lSpc As LineSpec In Driver.INSTANCE.LineSpecifications
        If lSpc.StringID = "Perfect Line" Then
          _perfectLineSpec = lSpc
          Return lSpc
        End If
      Next

      'Make a new perfect line if it doesn't exist:
      _perfectLineSpec = New LineSpec("Perfect Line") With {.Capacity = Double.MaxValue, .Resistance = 0.0, .Reactance = 0.0, .Cost = 0.0D, .OperationalCost = 0.0D}
      Driver.INSTANCE.LineSpecifications.Add(_perfectLineSpec)

      Return _perfectLineSpec
    End If
  End Function

  ''' <summary>
  ''' Collects busses from 'busN=name' properties first, then from 'buses=[a, b]' lists, stripping
  ''' phase suffixes and creating unknown busses. The result is a set, so a bus named twice appears
  ''' once, and its order follows first appearance across the two passes. For 'New Line.L1
  ''' Bus1=a.1.2.3 Bus2=b' it returns a, then b.
  ''' </summary>
  Private Function ReadAllBusses(line As String, startLoc As Int32, undos As IUndoPack, errLog As Log) As HashSet(Of Bus)
    Dim busList As New UIDHashSet(Of Bus)(2)

    Dim tStartLoc As Int32 = startLoc

    Dim busRxMatch As Match = BUS_RX.Match(line, tStartLoc)
    While (busRxMatch.Success)
      Dim l As GroupCollection = busRxMatch.Groups
      If (l.Count > 0) Then
        Dim bName As String = l(l.Count - 1).Value
        bName = ParsePhasedName(bName)
        Dim b As Bus = GetBus(bName, undos)

        If b IsNot Nothing Then
          busList.Add(b)
        End If
      End If
      ' Back up two characters so the whitespace the previous match used as its trailing EOL_RX can
      ' serve as the leading \s+ of the next match; without this, adjacent bus fields would be
      ' skipped.
      tStartLoc = busRxMatch.Index + busRxMatch.Length - 2
      busRxMatch = BUS_RX.Match(line, tStartLoc)
    End While

    tStartLoc = startLoc
    busRxMatch = BUS_TUP_RX.Match(line, tStartLoc)
    While (busRxMatch.Success)
      Dim l As GroupCollection = busRxMatch.Groups
      If (l.Count > 0) Then
        Dim bNames() As String = l(l.Count - 1).Value.Split({","c, " "c}, StringSplitOptions.RemoveEmptyEntries)
        For Each bName As String In bNames
          If (Not String.IsNullOrEmpty(bName)) Then
            bName = ParsePhasedName(bName)
            Dim b As Bus = GetBus(bName, undos)

            If b IsNot Nothing Then
              busList.Add(b)
            End If
          End If
        Next
      End If
      ' Same two-character step back as in the single-bus loop, so consecutive list properties are
      ' all found.
      tStartLoc = busRxMatch.Index + busRxMatch.Length - 2
      busRxMatch = BUS_TUP_RX.Match(line, tStartLoc)
    End While

    Return busList
  End Function

  ''' <summary>
  ''' Every bus on the line is tied to the transformer by its own one-unit perfect line, so a
  ''' two-winding entry gives two links. The xfmrcode value is only recorded here; the spec is
  ''' assigned in ResolveTransformerSpecs because the XfmrCode definition may come later in the
  ''' files.
  ''' </summary>
  Private Sub ParseTransformer(line As String, undos As IUndoPack, errLog As Log)
    Dim tReadVals As (nm As String, loc As Int32) = ReadName(line)
    Dim tnm As String = tReadVals.nm
    Dim strtLok As Int32 = tReadVals.loc
    Dim busList As HashSet(Of Bus) = ReadAllBusses(line, strtLok, undos, errLog)

    Dim t As New Transformer(_mg, tnm)
    _mg.Transformers.Add(t, undos)

    Dim lSpecX As LineSpec = FindOrMakePerfectLineSpec()

    For Each b As Bus In busList
      Dim tLine As New Line(_mg) With {.FirstNode = b, .SecondNode = t, .Length = 1.0}
      'Apply default name:
      tLine.ResetToDefaultName(Nothing)
      tLine.Specifications.Add(lSpecX)
      tLine.BaselineSpecification = lSpecX
      _mg.Lines.Add(tLine, undos)
    Next

    'Establish the baseline specification after all data has been read.
    Dim xfMtch As Match = XFMR_CODE_RX.Match(line, strtLok)
    Dim xfCode As String = Nothing
    If xfMtch.Success Then
      xfCode = xfMtch.Groups(xfMtch.Groups.Count - 1).Value
      _transCodeMap.Add(t, xfCode)
    Else
      errLog.AddEntry(LogCategories.ERROR, $"Did not find a transformer code entry for line ""{tnm}"".  No specifications will be assigned.", Nothing)
    End If
  End Sub

  ''' <summary>
  ''' The code is registered even when no kvas list is found, leaving KVA at 0. From 'kvas=[500
  ''' 750]' the last captured group, 750, becomes KVA, and the first value is matched but not read.
  ''' A value that fails to parse leaves KVA at 0 without a log entry.
  ''' </summary>
  Private Sub ParseTransformerCode(line As String, undos As IUndoPack, errLog As Log)
    Dim tReadVals As (nm As String, loc As Int32) = ReadName(line)
    Dim xfCd As New XFrmrCode() With {.StringID = tReadVals.nm}
    _xfrmCodes.Add(xfCd)

    Dim kavsMatch As Match = KVAS_RX.Match(line, tReadVals.loc)
    Dim kvas As System.Double = 0.0
    If kavsMatch.Success Then
      Dim gpLst As GroupCollection = kavsMatch.Groups
      If (gpLst.Count > 0) Then
        Dim kvaStr = gpLst(gpLst.Count - 1).Value
        System.Double.TryParse(kvaStr, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, kvas)
        xfCd.KVA = kvas
      End If
    End If
  End Sub

  ''' <summary>
  ''' Attaches a solar generator to the first bus found and links it by a one-unit perfect line.
  ''' Unlike ParseGenerator there is no fallback bus, so the entry needs at least one bus property.
  ''' </summary>
  Private Sub ParsePVSystem(line As String, undos As IUndoPack, errLog As Log)
    'We'll merge solar and PV - not sure if that's a good idea yet.
    Dim gReadVals As (nm As String, loc As Int32) = ReadName(line)
    Dim gnm As String = gReadVals.nm
    Dim strtLok As Int32 = gReadVals.loc
    Dim busList As HashSet(Of Bus) = ReadAllBusses(line, strtLok, undos, errLog)
    Dim firstBus As Bus = busList.FirstOrDefault()

    Dim g As New SolarGenerator(firstBus, gnm)
    firstBus.SolarGenerators.Add(g, undos)
    Dim lSpecX As LineSpec = FindOrMakePerfectLineSpec()
    Dim l As New Line(_mg) With {.FirstNode = firstBus, .SecondNode = g, .Length = 1.0}
    l.ResetToDefaultName(Nothing)
    l.Specifications.Add(lSpecX)
    l.BaselineSpecification = lSpecX
    _mg.Lines.Add(l, undos)
  End Sub

  ''' <summary>
  ''' Every generator entry becomes a diesel generator. If no bus is found, a new bus named 'Bus for
  ''' &lt;name&gt;' is created so the generator still has something to attach to.
  ''' </summary>
  Private Sub ParseGenerator(line As String, undos As IUndoPack, errLog As Log)
    Dim gReadVals As (nm As String, loc As Int32) = ReadName(line)
    Dim gnm As String = gReadVals.nm
    Dim strtLok As Int32 = gReadVals.loc
    Dim busList As HashSet(Of Bus) = ReadAllBusses(line, strtLok, undos, errLog)
    Dim firstBus As Bus = busList.FirstOrDefault()
    Dim secBus As Bus = If(busList.Count > 1, busList(1), Nothing)

    If firstBus Is Nothing Then
      firstBus = secBus
    End If

    Dim genInstallBus As Bus = firstBus
    If (genInstallBus Is Nothing) Then
      genInstallBus = New Bus(_mg, $"Bus for {gReadVals.nm}")
      _mg.Busses.Add(genInstallBus)
    End If
    Dim g As New DieselGenerator(genInstallBus, gReadVals.nm)
    genInstallBus.DieselGenerators.Add(g, undos)
    Dim lSpecX As LineSpec = FindOrMakePerfectLineSpec()
    Dim l As New Line(_mg) With {.FirstNode = genInstallBus, .SecondNode = g, .Length = 1.0}
    l.ResetToDefaultName(Nothing)
    l.Specifications.Add(lSpecX)
    l.BaselineSpecification = lSpecX
    _mg.Lines.Add(l, undos)
  End Sub

  Private Function ParsePhasedName(pName As String) As String
    pName = pName.Trim()
    'Highly specific hack to read bus names in the format busXX.# or busXX.#.#.# and to remove the phase.  Some systems use phased names for busses.
    Dim knwnX0 As Boolean = False
    Dim knwnX1 As Boolean = False
    Dim knwnX2 As Boolean = False
    Dim breakDone As Boolean = False
    While (Not breakDone)
      If pName.Length < 3 Then
        Exit While
      Else
        Dim fix As String = pName.Substring(pName.Length - 2, 2)
        Select Case fix
          Case ".0"
            ' '.0' is removed without counting toward the three phases.
            Exit Select 'Keep going.
          Case ".1"
            If knwnX0 Then
              Exit While
            Else
              knwnX0 = True
            End If
          Case ".2"
            If (knwnX1) Then
              Exit While
            Else
              knwnX1 = True
            End If
          Case ".3"
            If (knwnX2) Then
              Exit While
            Else
              knwnX2 = True
            End If
          Case Else
            Exit While
        End Select
      End If
      pName = pName.Substring(0, pName.Length - 2)
      breakDone = knwnX0 And knwnX1 And knwnX2
    End While
    Return pName
  End Function

  ''' <summary>
  ''' Every bus reference in lines, loads, transformers, generators and coordinate files goes
  ''' through here, so the first place a name is seen creates the bus.
  ''' </summary>
  Private Function GetBus(bName As String, undos As IUndoPack) As Bus
    Dim b As Bus = FindBus(bName)
    If b Is Nothing Then
      b = New Bus(_mg, bName)
      _mg.Busses.Add(b, undos)
    End If
    Return b
  End Function

  ''' <summary>
  ''' Linear, case-sensitive search, so names differing only in case are separate busses.
  ''' </summary>
  Private Function FindBus(bName As String) As Bus
    For Each b As Bus In _mg.Busses
      If b.StringID = bName Then
        Return b
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' A load stores apparent power only: with kW=3 and kvar=4 the single load value is sqrt(9+16) =
  ''' 5. Missing values default to 0, and only unparsable ones are logged. The load attaches to the
  ''' first bus found, either directly or through a switch named 'SW-&lt;name&gt;' when the user
  ''' asked for switches; each link is a one-unit perfect line.
  ''' </summary>
  Private Sub ParseLoad(line As String, undos As IUndoPack, errLog As Log)
    Dim lReadVals As (nm As String, loc As Int32) = ReadName(line)
    Dim strtLoc As Int32 = lReadVals.loc
    Dim lName As String = lReadVals.nm
    Dim busPick As Bus = ReadAllBusses(line, strtLoc, undos, errLog).FirstOrDefault()
    Dim kW As Match = KW_RX.Match(line, strtLoc)
    Dim pReal As Double = 0.0
    If kW.Success Then
      Dim val As String = kW.Groups(kW.Groups.Count - 1).Value
      If Not Double.TryParse(val, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, pReal) Then
        errLog.AddEntry(LogCategories.ERROR, $"Unable to parse ""{val}"" as a number for use as the real power value for load ""{lName}"".  Using default value of {pReal}.", Nothing)
      End If
    End If
    Dim kVAr As Match = KVAR_RX.Match(line, strtLoc)
    Dim pReact As Double = 0.0
    If kVAr.Success Then
      Dim val As String = kVAr.Groups(kVAr.Groups.Count - 1).Value
      If Not Double.TryParse(val, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, pReact) Then
        errLog.AddEntry(LogCategories.ERROR, $"Unable to parse ""{val}"" as a number for use as the reactive power value for load ""{lName}"".  Using default value of {pReact}.", Nothing)
      End If
    End If

    Dim apparPower As Double = Math.Sqrt(pReal * pReal + pReact * pReact)

    ' One-hour period and interval. The data set uses the entry at index 1 of LoadTiers, and its
    ' first value receives the apparent power.
    Dim ls As New LoadSection(busPick, lName) With {.Period = 1, .Interval = 1, .PeriodUnits = TimeAccumulation.Units.HOURS, .IntervalUnits = TimeAccumulation.Units.HOURS}
    Dim ln As New LoadDataWithTier(lName, ls, 0.0) With {.LoadTier = Driver.INSTANCE.LoadTiers(1)}
    ln.LoadDataList().Item(0, undos) = apparPower
    ls.LoadDataSets.Add(ln)
    busPick.LoadSections.Add(ls)

    'Secure a link with a perfect line:
    Dim lineSpX As LineSpec = FindOrMakePerfectLineSpec()

    'Insert a switch if the setting is set to insert switches.
    If (_installLoadSwitches) Then
      Dim loadSwitch As New [Switch](_mg, $"SW-{lName}")
      loadSwitch.Notes = $"Made by MDT for load {lName}"
      _mg.Switches.Add(loadSwitch, undos)
      'Insert the switch between the load and bus.
      Dim s2B As New Line(_mg) With {.FirstNode = busPick, .SecondNode = loadSwitch, .Length = 1.0}
      s2B.ResetToDefaultName(Nothing)
      s2B.Specifications.Add(lineSpX)
      s2B.BaselineSpecification = lineSpX
      _mg.Lines.Add(s2B, undos)
      Dim s2L As New Line(_mg) With {.FirstNode = loadSwitch, .SecondNode = ls, .Length = 1.0}
      s2L.ResetToDefaultName(Nothing)
      s2L.Specifications.Add(lineSpX)
      s2L.BaselineSpecification = lineSpX
      _mg.Lines.Add(s2L, undos)
    Else
      'Need a line for the load as well.
      Dim l As New Line(_mg) With {.FirstNode = busPick, .SecondNode = ls, .Length = 1.0}
      l.ResetToDefaultName(Nothing)
      l.Specifications.Add(lineSpX)
      l.BaselineSpecification = lineSpX
      _mg.Lines.Add(l, undos)
    End If
  End Sub

#End Region 'Methods

#Region "Fields"

  ''' <summary>
  ''' File format and group this importer offers for OpenDSS input.
  ''' </summary>
  Public Shared ReadOnly DSS_FORMAT As FileFormat = New FileFormat("OpenDSS Files", "dss")
  Public Shared ReadOnly FORMAT_GROUP As FileFormatGroup = New FileFormatGroup("OpenDSS Input Files", {DSS_FORMAT})

  ''' <summary>
  ''' Current-culture, case-insensitive comparison used by the keyword and marker tests.
  ''' </summary>
  Private Const CCIC As StringComparison = System.StringComparison.CurrentCultureIgnoreCase
  ''' <summary>
  ''' Digits with an optional fractional part and no sign or exponent. It can also match an empty
  ''' string, so 'kW= ' captures '', which then fails to parse.
  ''' </summary>
  Private Const FLOAT_RX As String = "(\d*(?:\.\d*)?)"
  ''' <summary>
  ''' Lets a value end at whitespace or at the end of the line, so a match consumes one whitespace
  ''' character that the next property needs; ReadAllBusses steps back to reuse it.
  ''' </summary>
  Private Const EOL_RX As String = "(?:\s|$)"

  ''' <summary>
  ''' Whitespace is required before the value, and whitespace or the end of the line after it.
  ''' </summary>
  Private Shared ReadOnly BUS_RX As New Regex("\s+bus(\d*)\s*=\s*([^\s]*)" & EOL_RX, RegexOptions.IgnoreCase)
  ''' <summary>
  ''' Matches 'buses=' followed by a bracketed or parenthesized list, capturing the text inside for
  ''' ReadAllBusses to split on commas and spaces.
  ''' </summary>
  Private Shared ReadOnly BUS_TUP_RX As New Regex("\s+bus?es\s*=\s*[\(\[](.*?)[\]\)]" & EOL_RX, RegexOptions.IgnoreCase)
  Private Shared ReadOnly LENGTH_RX As New Regex("\s+length\s*=\s*(\d*(?:\.\d*)?)" & EOL_RX, RegexOptions.IgnoreCase)
  ''' <summary>
  ''' Captures all non-space text after the key, so a quoted code name keeps its quotes;
  ''' XFMR_CODE_RX below works the same way.
  ''' </summary>
  Private Shared ReadOnly LINE_CODE_RX As New Regex("\s+linecode\s*=\s*(\S*)" & EOL_RX, RegexOptions.IgnoreCase)
  Private Shared ReadOnly XFMR_CODE_RX As New Regex("\s+xfmrcode\s*=\s*(\S*)" & EOL_RX, RegexOptions.IgnoreCase)
  Private Shared ReadOnly KW_RX As New Regex("\s+kw\s*=\s*" & FLOAT_RX & EOL_RX, RegexOptions.IgnoreCase)
  Private Shared ReadOnly KVAR_RX As New Regex("\s+kvar\s*=\s*" & FLOAT_RX & EOL_RX, RegexOptions.IgnoreCase)
  ''' <summary>
  ''' Matches a bracketed pair of numbers separated by whitespace, such as [500 750]; lists with
  ''' commas or with more than two values do not match.
  ''' </summary>
  Private Shared ReadOnly KVAS_RX As New Regex("\s+kvas\s*=\s*\[" & FLOAT_RX & "\s+" & FLOAT_RX & "\]" & EOL_RX, RegexOptions.IgnoreCase)

  ''' <summary>
  ''' Prompt shown by Import; only a Yes answer sets _installLoadSwitches.
  ''' </summary>
  Public Const INSTALL_SWITCH_MSG As String = "Would you like to install switches before each load imported?"

#End Region 'Fields

End Class
