Imports System.Text
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' One variant of a microgrid design option: a chosen specification for each variable line,
''' transformer, switch and fuel tank of the option, one realization of each of its bus design
''' options, plus the option's fixed pieces. Microgrid and site are read through the design option.
''' </summary>
Public Class MicrogridDesignOptionRealization
    Inherits BasicStringAndUniquelyIdentified
    Implements ISerializable
    Implements IVerifiable
    Implements IComplexOptionRealization

#Region " Fields "

    ''' <summary>
    ''' Shared by every instance and returned when nothing is selected; they stay empty.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LINES As IReadOnlyDictionary(Of Line, LineSpec) = New Dictionary(Of Line, LineSpec)(0)
    ''' <summary>
    ''' These shared empty maps are what the selection getters hand out when neither the variable
    ''' map nor the fixed pieces hold anything. That way callers get an empty collection rather than
    ''' Nothing.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SWITCHES As IReadOnlyDictionary(Of Switch, SwitchSpec) = New Dictionary(Of Switch, SwitchSpec)(0)
    Private Shared ReadOnly EMPTY_TRANSFORMERS As IReadOnlyDictionary(Of Transformer, TransformerSpec) = New Dictionary(Of Transformer, TransformerSpec)(0)
    Private Shared ReadOnly EMPTY_DTANKS As IReadOnlyDictionary(Of DieselTank, DieselTankSpec) = New Dictionary(Of DieselTank, DieselTankSpec)(0)
    Private Shared ReadOnly EMPTY_PTANKS As IReadOnlyDictionary(Of PropaneTank, PropaneTankSpec) = New Dictionary(Of PropaneTank, PropaneTankSpec)(0)
    Private Shared ReadOnly EMPTY_BUS_REALS As IReadOnlyList(Of BusDesignOptionRealization) = New List(Of BusDesignOptionRealization)(0)

    ''' <summary>
    ''' This is the design option this realization is a variant of. It stays Nothing after the
    ''' parameterless constructor until ResolveAllReferences looks it up by GUID in the microgrid.
    ''' Microgrid, Site, IsTheEmptyRealization and ResolveAllReferences read through it.
    ''' </summary>
    Private _desOpt As MicrogridDesignOption

    ''' <summary>
    ''' Each map stays Nothing until its first entry. A specification whose IsNull is true marks its
    ''' item as left out of this realization.
    ''' </summary>
    Private _lines As Dictionary(Of Line, LineSpec)
    Private _switches As Dictionary(Of Switch, SwitchSpec)
    Private _transformers As Dictionary(Of Transformer, TransformerSpec)
    Private _dieselTanks As Dictionary(Of DieselTank, DieselTankSpec)
    Private _propaneTanks As Dictionary(Of PropaneTank, PropaneTankSpec)
    ''' <summary>
    ''' Like the maps, this list stays Nothing until AddBusOptionRealization adds a first entry or
    ''' Deserialize finds at least one bus realization in the archive.
    ''' </summary>
    Private _busReals As List(Of BusDesignOptionRealization)

    ''' <summary>Nothing unless Deserialize ran and some references are still unresolved.</summary>
    Private _resDat As ResolveData

#End Region

#Region " Serialization tags "

    ''' <summary>
    ''' These are the keys Serialize writes and Deserialize reads. Changing one means archives
    ''' already written under the other key no longer yield that value.
    ''' </summary>
    Private Const GUID_TAG As String = "GUID"
    Private Const STRING_ID_TAG As String = "StringID"
    ''' <summary>
    ''' Deserialize treats this key as optional. When it is absent, EmptyFixedPieces stays Nothing
    ''' and ResolveAllReferences decides the fixed pieces by the realization's name instead.
    ''' </summary>
    Private Const EMPTY_FIXED_PCS_TAG As String = "EmptyFixedPieces"
    Private Const DES_OPT_ID_TAG As String = "DesignOptionID"
    Private Const LINE_INFO_TAG As String = "LineInfo"
    Private Const SWITCH_INFO_TAG As String = "SwitchInfo"
    Private Const TRANSFORMER_INFO_TAG As String = "TransformerInfo"
    Private Const DTANK_INFO_TAG As String = "DieselTankInfo"
    Private Const PTANK_INFO_TAG As String = "PropaneTankInfo"

#End Region

    ''' <summary>
    ''' Each event is raised at the start of its method, before any tag is written or read.
    ''' </summary>
    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

    ''' <summary>
    ''' This may be Nothing. The getters, IsEmpty, WriteText, AppendNodesIntoGraph, Install and the
    ''' Compute methods here all treat Nothing like an empty set of fixed pieces.
    ''' </summary>
    Public Property FixedItems As MicrogridDesignOption.FixedPieces

#Region " Constructors "

    ''' <summary>
    ''' This leaves the name empty, the design option Nothing and the fixed pieces the shared EMPTY
    ''' instance. Deserialize later sets the name and UID, and ResolveAllReferences binds the option
    ''' and replaces FixedItems.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, MicrogridDesignOption.FixedPieces.EMPTY, String.Empty)
    End Sub

    ''' <summary>
    ''' The fixed pieces default to the shared EMPTY instance, so Serialize records EmptyFixedPieces
    ''' as True for such a realization.
    ''' </summary>
    Public Sub New(forOpt As MicrogridDesignOption, Optional name As String = "")
        Me.New(forOpt, MicrogridDesignOption.FixedPieces.EMPTY, name)
    End Sub

    ''' <summary>
    ''' FixedItems is kept by reference; Serialize compares it with FixedPieces.EMPTY using Is.
    ''' </summary>
    Public Sub New(forOpt As MicrogridDesignOption, fixedParts As MicrogridDesignOption.FixedPieces, Optional name As String = "")
        MyBase.New(name)
        FixedItems = fixedParts
        _desOpt = forOpt
    End Sub

    ''' <summary>
    ''' The copy keeps the source's design option; the overload below lets a caller attach it to
    ''' another option instead.
    ''' </summary>
    Public Sub New(copy As MicrogridDesignOptionRealization, Optional copyUID As Boolean = True)
        Me.New(copy, copy._desOpt, copyUID)
    End Sub

    ''' <summary>
    ''' The maps are copied into new dictionaries holding the same items and specifications; the
    ''' bus realizations are copied for the same bus options.
    ''' </summary>
    Public Sub New(copy As MicrogridDesignOptionRealization, forOpt As MicrogridDesignOption, Optional copyUID As Boolean = True)
        ' copyUID is also handed to each copied bus realization, so the copy and its bus
        ' realizations are treated alike.
        MyBase.New(copy, copyUID)
        _desOpt = forOpt
        ' A map that is Nothing in the source stays Nothing here, which keeps the rule that a map
        ' exists only once it has an entry.
        If copy._lines IsNot Nothing Then _lines = New UIDDictionary(Of Line, LineSpec)(copy._lines)
        If copy._switches IsNot Nothing Then _switches = New UIDDictionary(Of Switch, SwitchSpec)(copy._switches)
        If copy._transformers IsNot Nothing Then _transformers = New UIDDictionary(Of Transformer, TransformerSpec)(copy._transformers)
        If copy._dieselTanks IsNot Nothing Then _dieselTanks = New UIDDictionary(Of DieselTank, DieselTankSpec)(copy._dieselTanks)
        If copy._propaneTanks IsNot Nothing Then _propaneTanks = New UIDDictionary(Of PropaneTank, PropaneTankSpec)(copy._propaneTanks)
        If copy._busReals IsNot Nothing Then
            _busReals = New List(Of BusDesignOptionRealization)(copy._busReals.Count)
            For Each br In copy._busReals
                _busReals.Add(New BusDesignOptionRealization(br, copyUID))
            Next
        End If
        ' FixedItems is assigned as a reference, so a source holding FixedPieces.EMPTY still
        ' passes the Is test in Serialize.
        FixedItems = copy.FixedItems
    End Sub

#End Region

#Region " Owner "

    ''' <summary>
    ''' This and MicrogridOption return the same field; this one is typed for the
    ''' IComplexOptionRealization interface.
    ''' </summary>
    Public ReadOnly Property [Option] As IComplexOption Implements IComplexOptionRealization.[Option]
        Get
            Return _desOpt
        End Get
    End Property

    Public ReadOnly Property MicrogridOption As MicrogridDesignOption
        Get
            Return _desOpt
        End Get
    End Property

    ''' <summary>
    ''' Both Microgrid and Site are Nothing while no design option is bound.
    ''' </summary>
    Public ReadOnly Property Microgrid As Microgrid
        Get
            Return _desOpt?.Microgrid
        End Get
    End Property

    Public ReadOnly Property Site As Site
        Get
            Return _desOpt?.Site
        End Get
    End Property

#End Region

#Region " Selections "

    ''' <summary>
    ''' ValidateMap creates the map on first use. Adding a line that is already a key fails the way
    ''' Dictionary.Add does, so this cannot replace a specification. Pass a null specification to
    ''' leave the line out.
    ''' </summary>
    Public Sub AddLineSpec(l As Line, spec As LineSpec)
        ValidateMap(_lines).Add(l, spec)
    End Sub

    ''' <summary>
    ''' This returns the keys of the variable map followed by those of the fixed pieces. With
    ''' nonNullOnly set, items whose specification IsNull are dropped. When both sources are empty,
    ''' the shared empty key collection is returned.
    ''' </summary>
    Public ReadOnly Property Lines(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of Line)
        Get
            Return GetItems(_lines, FixedItems?.Lines, nonNullOnly, EMPTY_LINES.Keys)
        End Get
    End Property

    ''' <summary>
    ''' When only one of the two sources has entries, that dictionary itself is returned rather than
    ''' a copy. Only when both have entries is a new merged dictionary built.
    ''' </summary>
    Public ReadOnly Property LineSelections As IReadOnlyDictionary(Of Line, LineSpec)
        Get
            Return GetSelections(_lines, FixedItems?.Lines, EMPTY_LINES)
        End Get
    End Property

    Public Sub AddSwitchSpec(sw As Switch, spec As SwitchSpec)
        ValidateMap(_switches).Add(sw, spec)
    End Sub

    Public ReadOnly Property Switches(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of Switch)
        Get
            Return GetItems(_switches, FixedItems?.Switches, nonNullOnly, EMPTY_SWITCHES.Keys)
        End Get
    End Property

    Public ReadOnly Property SwitchSelections As IReadOnlyDictionary(Of Switch, SwitchSpec)
        Get
            Return GetSelections(_switches, FixedItems?.Switches, EMPTY_SWITCHES)
        End Get
    End Property

    Public Sub AddTransformerSpec(t As Transformer, spec As TransformerSpec)
        ValidateMap(_transformers).Add(t, spec)
    End Sub

    Public ReadOnly Property Transformers(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of Transformer)
        Get
            Return GetItems(_transformers, FixedItems?.Transformers, nonNullOnly, EMPTY_TRANSFORMERS.Keys)
        End Get
    End Property

    Public ReadOnly Property TransformerSelections As IReadOnlyDictionary(Of Transformer, TransformerSpec)
        Get
            Return GetSelections(_transformers, FixedItems?.Transformers, EMPTY_TRANSFORMERS)
        End Get
    End Property

    Public Sub AddDieselTankSpec(dt As DieselTank, spec As DieselTankSpec)
        ValidateMap(_dieselTanks).Add(dt, spec)
    End Sub

    Public ReadOnly Property DieselTanks(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of DieselTank)
        Get
            Return GetItems(_dieselTanks, FixedItems?.DieselTanks, nonNullOnly, EMPTY_DTANKS.Keys)
        End Get
    End Property

    Public ReadOnly Property DieselTankSelections As IReadOnlyDictionary(Of DieselTank, DieselTankSpec)
        Get
            Return GetSelections(_dieselTanks, FixedItems?.DieselTanks, EMPTY_DTANKS)
        End Get
    End Property

    Public Sub AddPropaneTankSpec(pt As PropaneTank, spec As PropaneTankSpec)
        ValidateMap(_propaneTanks).Add(pt, spec)
    End Sub

    Public ReadOnly Property PropaneTanks(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of PropaneTank)
        Get
            Return GetItems(_propaneTanks, FixedItems?.PropaneTanks, nonNullOnly, EMPTY_PTANKS.Keys)
        End Get
    End Property

    Public ReadOnly Property PropaneTankSelections As IReadOnlyDictionary(Of PropaneTank, PropaneTankSpec)
        Get
            Return GetSelections(_propaneTanks, FixedItems?.PropaneTanks, EMPTY_PTANKS)
        End Get
    End Property

    ''' <summary>
    ''' The list starts with room for four entries. No check is made for a second realization of the
    ''' same bus option.
    ''' </summary>
    Public Sub AddBusOptionRealization(real As BusDesignOptionRealization)
        If _busReals Is Nothing Then _busReals = New List(Of BusDesignOptionRealization)(4)
        _busReals.Add(real)
    End Sub

    ''' <summary>
    ''' The realizations of the option's bus design options; Nothing while there is none.
    ''' </summary>
    Public ReadOnly Property BusRealizations As IReadOnlyList(Of BusDesignOptionRealization)
        Get
            Return _busReals
        End Get
    End Property

    ''' <summary>
    ''' Each total only adds up the bus realizations' values. Lines, switches, transformers, tanks
    ''' and fixed pieces add nothing to these figures.
    ''' </summary>
    Public ReadOnly Property TotalDieselGeneration As Double
        Get
            Return SumOverBusRealizations(Function(br) br.TotalDieselGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalNaturalGasGeneration As Double
        Get
            Return SumOverBusRealizations(Function(br) br.TotalNaturalGasGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalPropaneGeneration As Double
        Get
            Return SumOverBusRealizations(Function(br) br.TotalPropaneGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalSolarGeneration As Double
        Get
            Return SumOverBusRealizations(Function(br) br.TotalSolarGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalWindGeneration As Double
        Get
            Return SumOverBusRealizations(Function(br) br.TotalWindGeneration)
        End Get
    End Property

    Public ReadOnly Property TotalHydroGeneration As Double
        Get
            Return SumOverBusRealizations(Function(br) br.TotalHydroGeneration)
        End Get
    End Property

    ''' <summary>
    ''' With no bus realizations this is 0. For example, two bus realizations giving 50 and 30 for a
    ''' source sum to 80.
    ''' </summary>
    Private Function SumOverBusRealizations(valFunc As Func(Of BusDesignOptionRealization, Double)) As Double
        If _busReals Is Nothing Then Return 0.0
        Return _busReals.Sum(valFunc)
    End Function

#End Region

#Region " IComplexOptionRealization "

    ''' <summary>
    ''' Compares names, not content; IsEmpty checks content.
    ''' </summary>
    Public ReadOnly Property IsTheEmptyRealization As Boolean Implements IComplexOptionRealization.IsTheEmptyRealization
        Get
            ' This reads _desOpt.EmptyRealizationName, so it needs a bound design option.
            Return (Me.StringID = _desOpt.EmptyRealizationName)
        End Get
    End Property

    ''' <summary>
    ''' True when the fixed pieces are empty and nothing is selected, here or in a bus realization.
    ''' </summary>
    Public ReadOnly Property IsEmpty() As Boolean Implements IComplexOptionRealization.IsEmpty
        Get
            ' A Nothing FixedItems counts as empty here, the same as an IsEmpty set of fixed
            ' pieces.
            Return (FixedItems Is Nothing OrElse FixedItems.IsEmpty) AndAlso Not HasVariableFeatures
        End Get
    End Property

    Public ReadOnly Property HasVariableFeatures As Boolean
        Get
            ' Only the keys are tested, not the specifications. A map holding an item with a null
            ' specification therefore still counts as a variable feature. A bus realization counts
            ' only when it is not IsEmpty.
            If Not AllNullOrEmpty(_lines?.Keys, _switches?.Keys, _transformers?.Keys, _dieselTanks?.Keys, _propaneTanks?.Keys) Then Return True
            If _busReals IsNot Nothing Then
                For Each br In _busReals
                    If Not br.IsEmpty Then Return True
                Next
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property IndexInName As Integer Implements IComplexOptionRealization.IndexInName
        Get
            ' This passes the realization's own name to the shared overload below.
            Return IndexInName(Me.StringID)
        End Get
    End Property

    ''' <summary>
    ''' The trailing run of digits of a realization name: "Option 12" gives 12, "Option" gives -1.
    ''' </summary>
    Public Shared ReadOnly Property IndexInName(name As String) As Integer
        Get
            ' Surrounding spaces are ignored. For a name such as "Bus 3 rev 12", trimming leaves
            ' 12 characters and the last one, '2', is a digit.
            Dim sn As String = name.Trim()
            If sn.Length = 0 OrElse Not Char.IsDigit(sn.Last()) Then Return -1

            ' The scan walks back from index 11 past '2' and '1' and stops at the space at index
            ' 9. The substring from 10 is "12", which gives 12. For an all-digit name, ci ends at
            ' -1 and the whole name is parsed. A digit run too long for Integer makes
            ' Integer.Parse throw.
            Dim ci As Integer = sn.Length - 1
            While ci >= 0 AndAlso Char.IsDigit(sn(ci))
                ci -= 1
            End While

            Return Integer.Parse(sn.Substring(ci + 1))
        End Get
    End Property

    Public Overridable Function WriteText(Optional leadTabs As Integer = 0, Optional bufWdth As Integer = 100,
                                          Optional outTxt As StringBuilder = Nothing,
                                          Optional writeSingularHeaders As Boolean = False,
                                          Optional inHTML As Boolean = True) As StringBuilder _
        Implements IComplexOptionRealization.WriteText

        ' A new builder is made when the caller passes none. The same builder is returned, so
        ' callers can pass it on to further writers.
        If outTxt Is Nothing Then outTxt = New StringBuilder(1024)

        ' The group lines are indented one level deeper than leadTabs, matching the leadTabs + 1
        ' handed to the fixed pieces and the bus realizations.
        Dim tabs As String = HTML.Tab(inHTML, leadTabs) + HTML.Tab(inHTML)

        If FixedItems IsNot Nothing AndAlso Not FixedItems.IsEmpty Then
            FixedItems.WriteText(leadTabs + 1, bufWdth, outTxt, writeSingularHeaders, inHTML)
        End If

        ' Groups are written in the order lines, transformers, switches, tanks; empty ones are
        ' skipped. Each bus realization follows with its own selections.
        AppendAllText(outTxt, "Lines", _lines, tabs, writeSingularHeaders, inHTML)
        AppendAllText(outTxt, "Transformers", _transformers, tabs, writeSingularHeaders, inHTML)
        AppendAllText(outTxt, "Switches", _switches, tabs, writeSingularHeaders, inHTML)
        AppendAllText(outTxt, "Diesel Tanks", _dieselTanks, tabs, writeSingularHeaders, inHTML)
        AppendAllText(outTxt, "Propane Tanks", _propaneTanks, tabs, writeSingularHeaders, inHTML)

        If _busReals IsNot Nothing Then
            For Each br In _busReals
                ' An empty bus realization adds no text at all.
                If Not br.IsEmpty Then br.WriteText(leadTabs + 1, bufWdth, outTxt, inHTML)
            Next
        End If

        Return outTxt
    End Function

    Public Overrides Function ToString() As String
        Return StringID
    End Function

#End Region

#Region " Graph "

    ''' <summary>
    ''' All paths of the microgrid with this realization's assets placed in it.
    ''' </summary>
    Public Function BuildAllPaths() As IList(Of Path)
        ' The microgrid is reached through the design option, so this needs a bound option. The
        ' realization is passed as a one-element array.
        Return Microgrid.BuildAllPaths(New MicrogridDesignOptionRealization() {Me})
    End Function

    ''' <summary>
    ''' The assets this realization places (with non-null specifications: lines, switches,
    ''' transformers and the bus options' equipment and load sections) that lie on none of
    ''' <paramref name="paths"/>.
    ''' </summary>
    Public Function FindAssetsNotInPaths(paths As IEnumerable(Of Path)) As Common.Collections.List(Of IEntity)
        ' Candidates are gathered first. Each is then tested against every path, so the cost grows
        ' as candidates times paths.
        Dim candidates As New Common.Collections.List(Of IEntity)(16)
        candidates.AddRange(Lines(True))
        candidates.AddRange(Switches(True))
        candidates.AddRange(Transformers(True))
        For Each br As BusDesignOptionRealization In BusRealizations
            If br.LoadSections IsNot Nothing Then candidates.AddRange(br.LoadSections)
            candidates.AddRange(br.DieselGenerators(True))
            candidates.AddRange(br.NaturalGasGenerators(True))
            candidates.AddRange(br.PropaneGenerators(True))
            candidates.AddRange(br.SolarGenerators(True))
            candidates.AddRange(br.WindGenerators(True))
            candidates.AddRange(br.HydroGenerators(True))
            candidates.AddRange(br.Batteries(True))
            candidates.AddRange(br.Inverters(True))
            candidates.AddRange(br.UPSs(True))
        Next
        ' The result never grows past the candidate count, so it is sized to that.
        Dim orphans As New Common.Collections.List(Of IEntity)(candidates.Count)
        For Each ent As IEntity In candidates
            Dim onPath As Boolean = False
            ' paths is enumerated again for each candidate, so a lazily built sequence would be
            ' rebuilt every time. Pass a materialized collection.
            For Each pth As Path In paths
                ' The first path containing the asset is enough to keep it out of the result.
                If pth.Contains(ent) Then onPath = True : Exit For
            Next
            If Not onPath Then orphans.Add(ent)
        Next
        Return orphans
    End Function

    Public Sub AppendIntoGraph(g As Microgrid.Graph)
        ' Nodes go in before edges because AppendEdgesIntoGraph looks up both line ends in the
        ' graph.
        AppendNodesIntoGraph(g, True)
        AppendEdgesIntoGraph(g)
    End Sub

    ''' <summary>
    ''' Adds the nodes of this realization: the option's nodes, the selected switches and
    ''' (optionally) transformers, the buses of the bus realizations and their selected equipment.
    ''' Items with a null specification are left out.
    ''' </summary>
    Public Sub AppendNodesIntoGraph(g As Microgrid.Graph, Optional includeTransformers As Boolean = True)
        ' Every node added here, fixed or selected, is marked as one that cannot be null.
        Const nullable As INullable.NullStatusEnum = INullable.NullStatusEnum.CannotBeNull

        If FixedItems?.Nodes IsNot Nothing Then
            For Each n In FixedItems.Nodes
                ' Fixed nodes carry no specification, hence the Nothing.
                If Not g.ContainsKey(n) Then g.Add(New Microgrid.GNode(n, nullable, Nothing))
            Next
        End If
        ' SwitchSelections and TransformerSelections merge the fixed pieces with the variable
        ' choices, so both kinds are added.
        AddSpecifiedGraphNodes(SwitchSelections, g)
        If includeTransformers Then AddSpecifiedGraphNodes(TransformerSelections, g)

        If _busReals IsNot Nothing Then
            For Each br In _busReals
                Dim b As Bus = br.Bus
                ' The ContainsKey checks let nodes shared between bus realizations, or already in
                ' the graph, be added only once. The first GNode made for a node is kept.
                If b IsNot Nothing AndAlso Not g.ContainsKey(b) Then g.Add(New Microgrid.GNode(b, nullable, Nothing))
                AddSpecifiedGraphNodes(br.DieselGeneratorSelections, g)
                AddSpecifiedGraphNodes(br.NaturalGasGeneratorSelections, g)
                AddSpecifiedGraphNodes(br.PropaneGeneratorSelections, g)
                AddSpecifiedGraphNodes(br.SolarGeneratorSelections, g)
                AddSpecifiedGraphNodes(br.WindGeneratorSelections, g)
                AddSpecifiedGraphNodes(br.HydroGeneratorSelections, g)
                AddSpecifiedGraphNodes(br.BatterySelections, g)
                AddSpecifiedGraphNodes(br.UPSSelections, g)
                AddSpecifiedGraphNodes(br.InverterSelections, g)
                ' Load sections are added whatever their state, with no specification.
                For Each ls In br.LoadSections
                    If Not g.ContainsKey(ls) Then g.Add(New Microgrid.GNode(ls, nullable, Nothing))
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds an edge for each selected line whose specification is not null. Both ends must
    ''' already be nodes of the graph.
    ''' </summary>
    Public Sub AppendEdgesIntoGraph(g As Microgrid.Graph)
        ' LineSelections includes the fixed lines as well as the variable ones.
        For Each kvp In LineSelections
            If kvp.Value Is Nothing OrElse kvp.Value.IsNull Then Continue For
            Dim e As New Microgrid.GEdge(kvp.Key, kvp.Value)
            ' The edge runs from FirstNode to SecondNode. It is listed as an out edge of the first
            ' node and an in edge of the second, and is reached only through those node lists.
            e.Node1 = g(kvp.Key.FirstNode)
            e.Node2 = g(kvp.Key.SecondNode)
            e.Node1.OutEdges.Add(e)
            e.Node2.InEdges.Add(e)
        Next
    End Sub

    Private Shared Sub AddSpecifiedGraphNodes(Of T As IMicrogridNode, SpecT As Specification) _
        (fromNodes As IReadOnlyDictionary(Of T, SpecT), intoGraph As Microgrid.Graph)
        If fromNodes Is Nothing Then Exit Sub
        For Each kvp In fromNodes
            ' A selection with no specification, or a null one, adds no node, and a node already
            ' present keeps its existing GNode.
            If kvp.Value IsNot Nothing AndAlso Not kvp.Value.IsNull AndAlso Not intoGraph.ContainsKey(kvp.Key) Then
                intoGraph.Add(New Microgrid.GNode(kvp.Key, INullable.NullStatusEnum.CannotBeNull, kvp.Value))
            End If
        Next
    End Sub

#End Region

#Region " Installation and measures "

    ''' <summary>
    ''' Records this realization in the microgrid realization and installs the fixed pieces, each
    ''' selected item (an item with a null specification is removed) and each bus realization.
    ''' </summary>
    Public Sub Install(into As MicrogridRealization)
        ' The fixed pieces go in first. The realization is then recorded, and only after that are
        ' the variable items and bus realizations added.
        FixedItems?.Install(into)

        into.SetRealization(Me)

        ' For each map, an item whose specification IsNull is removed from the microgrid
        ' realization, and any other item is added with its specification.
        Install(Of Line, LineSpec)(_lines, AddressOf into.AddLine, AddressOf into.RemoveLine)
        Install(Of Transformer, TransformerSpec)(_transformers, AddressOf into.AddTransformer, AddressOf into.RemoveTransformer)
        Install(Of Switch, SwitchSpec)(_switches, AddressOf into.AddSwitch, AddressOf into.RemoveSwitch)
        Install(Of DieselTank, DieselTankSpec)(_dieselTanks, AddressOf into.AddDieselTank, AddressOf into.RemoveDieselTank)
        Install(Of PropaneTank, PropaneTankSpec)(_propaneTanks, AddressOf into.AddPropaneTank, AddressOf into.RemovePropaneTank)

        If _busReals IsNot Nothing Then
            For Each br In _busReals
                br.Install(into)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Makes this realization part of microgrid <paramref name="into"/> itself, as
    ''' BusDesignOptionRealization.Install(Bus) does for a bus: each selected asset keeps only its
    ''' selected specification and joins the microgrid's collection (an asset whose selection is
    ''' the null specification is taken out), and each bus option realization is installed into its
    ''' bus. Used when a parameter study fixes a design option's choice.
    ''' </summary>
    Public Sub Install(into As Microgrid, undos As IUndoPack)
        ' Each change goes through undos, so the whole installation can be reverted through that
        ' pack.
        InstallIntoModel(Of Line, LineSpec)(_lines, into.Lines, undos)
        InstallIntoModel(Of Transformer, TransformerSpec)(_transformers, into.Transformers, undos)
        InstallIntoModel(Of Switch, SwitchSpec)(_switches, into.Switches, undos)
        InstallIntoModel(Of DieselTank, DieselTankSpec)(_dieselTanks, into.DieselTanks, undos)
        InstallIntoModel(Of PropaneTank, PropaneTankSpec)(_propaneTanks, into.PropaneTanks, undos)
        If _busReals IsNot Nothing Then
            For Each br In _busReals
                ' A bus realization whose Bus is Nothing is skipped.
                If br.Bus IsNot Nothing Then br.Install(br.Bus, undos)
            Next
        End If
    End Sub

    Private Shared Sub InstallIntoModel(Of ItemT As ISpecified(Of SpecT), SpecT As Specification)(
        selections As IReadOnlyDictionary(Of ItemT, SpecT), intoCol As IKeyedCollectionWithUndo(Of Guid, ItemT), undos As IUndoPack)
        If selections Is Nothing Then Return
        For Each kvp As KeyValuePair(Of ItemT, SpecT) In selections
            ' A missing or null specification takes the item out of the microgrid's collection, if
            ' it is in it.
            If kvp.Value Is Nothing OrElse kvp.Value.IsNull Then
                If intoCol.Contains(kvp.Key) Then intoCol.Remove(kvp.Key, undos)
            Else
                ' Clearing, then adding, then setting the baseline leaves the item with exactly
                ' one specification, the selected one, which is also its baseline.
                kvp.Key.Specifications.Clear(undos)
                kvp.Key.Specifications.Add(kvp.Value, undos)
                kvp.Key.BaselineSpecification(undos) = kvp.Value
                ' An item already in the collection is not added a second time.
                If Not intoCol.Contains(kvp.Key) Then intoCol.Add(kvp.Key, undos)
            End If
        Next
    End Sub

    Public Function ComputePurchaseCost() As Decimal
        Dim val As Decimal = 0
        ' Capital costs are summed as Decimal. Entries whose specification is missing or IsNull
        ' add nothing, because ComputeSumOfValues skips them.
        If FixedItems IsNot Nothing Then val += FixedItems.ComputePurchaseCost()
        val += ComputeSumOfValues(_lines, Function(ln, spec) UtilFuncs.ComputeCapitalCost(ln, spec))
        val += ComputeSumOfValues(_transformers, Function(t, spec) UtilFuncs.ComputeCapitalCost(t, spec))
        val += ComputeSumOfValues(_switches, Function(sw, spec) UtilFuncs.ComputeCapitalCost(sw, spec))
        val += ComputeSumOfValues(_dieselTanks, Function(dt, spec) UtilFuncs.ComputeCapitalCost(dt, spec))
        val += ComputeSumOfValues(_propaneTanks, Function(pt, spec) UtilFuncs.ComputeCapitalCost(pt, spec))
        If _busReals IsNot Nothing Then
            For Each br In _busReals
                val += br.ComputePurchaseCost()
            Next
        End If
        Return val
    End Function

    Public Function ComputeVolume() As Double
        Dim val As Double = 0.0
        If FixedItems IsNot Nothing Then val += FixedItems.ComputeVolume()
        ' ComputeSumOfSpecValues adds the value of every specification in the map, with no IsNull
        ' test.
        val += ComputeSumOfSpecValues(_transformers, Function(spec) spec.Volume)
        val += ComputeSumOfSpecValues(_switches, Function(spec) spec.Volume)
        val += ComputeSumOfSpecValues(_dieselTanks, Function(spec) spec.Volume)
        val += ComputeSumOfSpecValues(_propaneTanks, Function(spec) spec.Volume)
        ' A line's volume is its specification's per-length value times the line length.
        If _lines IsNot Nothing Then val += _lines.Sum(Function(kvp) kvp.Value.Volume * kvp.Key.Length)
        If _busReals IsNot Nothing Then
            For Each br In _busReals
                val += br.ComputeVolume()
            Next
        End If
        Return val
    End Function

    Public Function ComputeWeight() As Double
        Dim val As Double = 0.0
        If FixedItems IsNot Nothing Then val += FixedItems.ComputeWeight()
        val += ComputeSumOfSpecValues(_transformers, Function(spec) spec.Weight)
        val += ComputeSumOfSpecValues(_switches, Function(spec) spec.Weight)
        val += ComputeSumOfSpecValues(_dieselTanks, Function(spec) spec.Weight)
        val += ComputeSumOfSpecValues(_propaneTanks, Function(spec) spec.Weight)
        If _lines IsNot Nothing Then val += _lines.Sum(Function(kvp) kvp.Value.Weight * kvp.Key.Length)
        If _busReals IsNot Nothing Then
            For Each br In _busReals
                val += br.ComputeWeight()
            Next
        End If
        Return val
    End Function

    ''' <summary>
    ''' The specification selected for an item of this realization (its bus realizations included),
    ''' or Nothing.
    ''' </summary>
    Public Function FindSpecification(forItem As Object) As Specification
        ' kvp is typed Object, so Key and Value are resolved late at run time. Keys are matched by
        ' reference with Is, not by GUID. The search order is lines, transformers, switches,
        ' diesel tanks, propane tanks, then each bus realization; the first match wins.
        For Each sels As IEnumerable In New IEnumerable() {_lines, _transformers, _switches, _dieselTanks, _propaneTanks}
            If sels Is Nothing Then Continue For
            For Each kvp As Object In sels
                If kvp.Key Is forItem Then Return DirectCast(kvp.Value, Specification)
            Next
        Next
        If _busReals IsNot Nothing Then
            For Each br In _busReals
                Dim spec As Specification = br.FindSpecification(forItem)
                If spec IsNot Nothing Then Return spec
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The clone keeps the UID and the design option, because copyUID defaults to True.
    ''' </summary>
    Public Function Clone() As MicrogridDesignOptionRealization
        Return New MicrogridDesignOptionRealization(Me)
    End Function

#End Region

#Region " Verification "

    Public Function VerifyUsability(Optional errLog As Log = Nothing) As Log Implements IVerifiable.VerifyUsability
        ValidateLog(errLog)
        If _busReals IsNot Nothing Then
            For Each br In _busReals
                ' Only the bus realizations are checked, each given this realization as context.
                ' The realization's own maps are not verified here.
                br.VerifyUsability(Me, errLog)
            Next
        End If
        Return errLog
    End Function

    Public Overridable Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' _resDat is Nothing either when Deserialize never ran or when ResolveAllReferences
        ' finished everything, so only a partial resolve is reported.
        If _resDat IsNot Nothing AndAlso Not _resDat.IsFullyResolved Then
            errLog.AddError($"Not all items of the design option realization ""{StringID}"" could be resolved.", Nothing)
        End If
        If _busReals IsNot Nothing Then
            For Each br In _busReals
                br.VerifyAllReferencesResolved(errLog)
            Next
        End If
        Return errLog
    End Function

#End Region

#Region " Serialization "

    Public Overridable Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log Implements ISerializable.Serialize
        ValidateLog(errLog)

        ' Handlers run before any tag is written.
        RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

        into.AddGuid(GUID_TAG, GUID)
        into.AddString(STRING_ID_TAG, StringID)
        ' Only whether FixedItems is the shared EMPTY instance is written; the pieces themselves are
        ' taken again from the design option on resolve.
        into.AddBoolean(EMPTY_FIXED_PCS_TAG, FixedItems Is MicrogridDesignOption.FixedPieces.EMPTY)
        ' With no design option, Guid.Empty is written. ResolveAllReferences then finds no option
        ' and throws.
        into.AddGuid(DES_OPT_ID_TAG, If(_desOpt Is Nothing, Guid.Empty, _desOpt.GUID))

        ' Empty maps are not written, and Deserialize reads a missing tag as Nothing. Each map is
        ' stored as item GUID to specification GUID.
        If Not IsNullOrEmpty(_lines) Then into.AddObject(LINE_INFO_TAG, MakeSerializable(_lines))
        If Not IsNullOrEmpty(_switches) Then into.AddObject(SWITCH_INFO_TAG, MakeSerializable(_switches))
        If Not IsNullOrEmpty(_transformers) Then into.AddObject(TRANSFORMER_INFO_TAG, MakeSerializable(_transformers))
        If Not IsNullOrEmpty(_dieselTanks) Then into.AddObject(DTANK_INFO_TAG, MakeSerializable(_dieselTanks))
        If Not IsNullOrEmpty(_propaneTanks) Then into.AddObject(PTANK_INFO_TAG, MakeSerializable(_propaneTanks))

        If _busReals IsNot Nothing Then
            For Each br In _busReals
                ' Bus realizations are written as child nodes keyed by their GUID text.
                ' Deserialize collects them again through DeserializeEntities.
                into.AddChild(br, typeTag, br.GUID.ToString(), errLog)
            Next
        End If

        Return errLog
    End Function

    Public Overridable Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                            Optional errLog As Log = Nothing) As Log Implements ISerializable.Deserialize
        ValidateLog(errLog)

        RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))

        ' The name is read first because the later extracts use StringID as the context for their
        ' messages.
        ResetStringID(ExtractString(from, STRING_ID_TAG, from.Name, errLog, "", ""))
        ResetUID(ExtractGuid(from, GUID_TAG, StringID))

        ' A fresh ResolveData replaces any earlier one. Every reference stays a GUID until
        ' ResolveAllReferences runs.
        _resDat = New ResolveData()
        Dim tmpBool As Boolean = False
        ' EmptyFixedPieces keeps its Nothing value when the tag is missing, which sends
        ' ResolveAllReferences to the name-based rule.
        If from.TryGetBoolean(EMPTY_FIXED_PCS_TAG, tmpBool) Then _resDat.EmptyFixedPieces = tmpBool
        _resDat.OptionID = ExtractGuid(from, DES_OPT_ID_TAG, StringID)

        ' A missing tag leaves the map Nothing, which IsFullyResolved treats as done.
        _resDat.LineInfo = ExtractObject(from, LINE_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")
        _resDat.SwitchInfo = ExtractObject(from, SWITCH_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")
        _resDat.TransformerInfo = ExtractObject(from, TRANSFORMER_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")
        _resDat.DieselTankInfo = ExtractObject(from, DTANK_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")
        _resDat.PropaneTankInfo = ExtractObject(from, PTANK_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")

        Dim tmpReals As New List(Of BusDesignOptionRealization)(4)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, tmpReals, False)
        ' An empty list is dropped, so _busReals stays Nothing when the archive holds no bus
        ' realization.
        If tmpReals.Count > 0 Then _busReals = tmpReals

        Return errLog
    End Function

    ''' <summary>
    ''' Binds the IDs read by Deserialize to the items of the design option (or of its microgrid)
    ''' and to the driver's specifications. Unresolved IDs are kept for a later call.
    ''' </summary>
    Public Sub ResolveAllReferences(mg As Microgrid)
        If _resDat IsNot Nothing Then
            ' On success, TryGetItem fills _desOpt and OptionID is cleared, so IsFullyResolved can
            ' become true. If the option is still unbound afterwards, the whole resolve stops with
            ' an ApplicationError.
            If mg.DesignOptions.TryGetItem(_resDat.OptionID, _desOpt) Then _resDat.OptionID = Guid.Empty
            If _desOpt Is Nothing Then
                Throw New ApplicationError("Unable to resolve reference to microgrid design option in realization " + Me.StringID)
            End If

            ' Specifications are looked up only in the driver's lists, while items come from the
            ' design option or the microgrid.
            Dim drv As Driver = Driver.INSTANCE
            ' Each call moves the entries it can match into the realization's map and removes them
            ' from the info map. An info map it empties is set to Nothing.
            ResolveInfo(_resDat.LineInfo, _lines, _desOpt.Lines, mg.Lines, drv.LineSpecifications)
            ResolveInfo(_resDat.SwitchInfo, _switches, _desOpt.Switches, mg.Switches, drv.SwitchSpecifications)
            ResolveInfo(_resDat.TransformerInfo, _transformers, _desOpt.Transformers, mg.Transformers, drv.TransformerSpecifications)
            ResolveInfo(_resDat.DieselTankInfo, _dieselTanks, _desOpt.DieselTanks, mg.DieselTanks, drv.DieselTankSpecifications)
            ResolveInfo(_resDat.PropaneTankInfo, _propaneTanks, _desOpt.PropaneTanks, mg.PropaneTanks, drv.PropaneTankSpecifications)

            ' For an archive without the flag, a realization named as the option's
            ' EmptyRealizationName gets FixedPieces.EMPTY, and any other gets the option's
            ' FixedParts. When the flag is present, it alone decides.
            If Not _resDat.EmptyFixedPieces.HasValue Then
                FixedItems = If(Me.StringID = _desOpt.EmptyRealizationName, MicrogridDesignOption.FixedPieces.EMPTY, _desOpt.FixedParts)
            Else
                FixedItems = If(_resDat.EmptyFixedPieces.Value, MicrogridDesignOption.FixedPieces.EMPTY, _desOpt.FixedParts)
            End If

            ' If some entries are still unresolved, _resDat is kept, so a later call retries only
            ' the remaining GUIDs.
            If _resDat.IsFullyResolved Then _resDat = Nothing
        End If

        ' Bus realizations are resolved on every call with a bound option, even when this
        ' realization's own data was already resolved.
        If _busReals IsNot Nothing AndAlso _desOpt IsNot Nothing Then
            For Each br In _busReals
                br.ResolveAllReferences(_desOpt)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Holds the GUIDs read by Deserialize until ResolveAllReferences maps them to live objects;
    ''' each map goes from item GUID to specification GUID.
    ''' </summary>
    Protected Class ResolveData

        ''' <summary>
        ''' This becomes Guid.Empty once the option is found.
        ''' </summary>
        Public Property OptionID As Guid
        Public Property LineInfo As IDictionary(Of Guid, Guid)
        Public Property SwitchInfo As IDictionary(Of Guid, Guid)
        Public Property TransformerInfo As IDictionary(Of Guid, Guid)
        Public Property DieselTankInfo As IDictionary(Of Guid, Guid)
        Public Property PropaneTankInfo As IDictionary(Of Guid, Guid)
        ''' <summary>
        ''' This is Nothing when the archive has no EmptyFixedPieces tag.
        ''' </summary>
        Public Property EmptyFixedPieces As Boolean?

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' This needs every info map to be Nothing or empty and the option ID to be
                ' cleared.
                Return IsNullOrEmpty(LineInfo) AndAlso IsNullOrEmpty(SwitchInfo) AndAlso IsNullOrEmpty(TransformerInfo) AndAlso
                       IsNullOrEmpty(DieselTankInfo) AndAlso IsNullOrEmpty(PropaneTankInfo) AndAlso OptionID = Guid.Empty
            End Get
        End Property

    End Class

#End Region

#Region " Helpers "

    ''' <summary>
    ''' Items are looked up first in the design option's list, then in the microgrid's. An entry is
    ''' resolved only when both its item and its specification are found.
    ''' </summary>
    Private Shared Sub ResolveInfo(Of ItemT As IUniquelyIdentified, SpecT) _
        (ByRef infoCol As IDictionary(Of Guid, Guid), ByRef myCol As Dictionary(Of ItemT, SpecT),
         masterItemList1 As IReadOnlyKeyedCollection(Of Guid, ItemT), masterItemList2 As IReadOnlyKeyedCollection(Of Guid, ItemT),
         masterSpecList As IReadOnlyKeyedCollection(Of Guid, SpecT))

        ' With no info map, there is nothing to resolve for this item kind.
        If infoCol Is Nothing Then Exit Sub

        ' Resolved keys are removed only after the loop, because a dictionary cannot be changed
        ' while it is being enumerated.
        Dim resolvedKeys As New List(Of Guid)(infoCol.Count)
        For Each kvp In infoCol
            Dim item As ItemT = Nothing
            ' The design option's list takes precedence; the microgrid's list is tried only when
            ' the first lookup fails.
            If Not masterItemList1.TryGetItem(kvp.Key, item) Then masterItemList2.TryGetItem(kvp.Key, item)
            If item IsNot Nothing Then
                Dim spec As SpecT = Nothing
                If masterSpecList.TryGetItem(kvp.Value, spec) Then
                    ' The map is created on the first match, which keeps the
                    ' Nothing-until-first-entry rule. Because it is ByRef, the caller's field is
                    ' set.
                    If myCol Is Nothing Then myCol = New UIDDictionary(Of ItemT, SpecT)(infoCol.Count)
                    myCol.Add(item, spec)
                    resolvedKeys.Add(kvp.Key)
                End If
            End If
        Next

        For Each uid In resolvedKeys
            infoCol.Remove(uid)
        Next
        ' When the ResolveData property is passed ByRef, VB writes the value back after the call,
        ' so the stored info map becomes Nothing as well.
        If infoCol.Count = 0 Then infoCol = Nothing
    End Sub

    Private Shared Function MakeSerializable(Of T As IUniquelyIdentified, SpecT As IUniquelyIdentified) _
        (data As IEnumerable(Of KeyValuePair(Of T, SpecT))) As Dictionary(Of Guid, Guid)
        Dim uids As New Dictionary(Of Guid, Guid)()
        For Each kvp In data
            ' A Nothing specification is stored as Guid.Empty.
            uids.Add(kvp.Key.GUID, If(kvp.Value Is Nothing, Guid.Empty, kvp.Value.GUID))
        Next
        Return uids
    End Function

    Private Shared Sub AppendAllText(Of ItemT As Entities.IEntity, SpecT) _
        (outTxt As StringBuilder, assetType As String, assets As IDictionary(Of ItemT, SpecT),
         tabs As String, Optional writeSingularHeaders As Boolean = False, Optional inHTML As Boolean = True)

        ' An empty or Nothing group writes nothing, not even its blank line.
        If IsNullOrEmpty(assets) Then Exit Sub

        ' A header is written only for several items or when forced, and entries under a header
        ' are indented one more tab.
        If assets.Count > 1 OrElse writeSingularHeaders Then
            outTxt.Append(tabs).Append(assetType).Append(":").Append(HTML.Newline(inHTML))
            tabs += HTML.Tab(inHTML)
        End If

        ' With several items only StringIDs are shown, since the header names the type. A single
        ' item shows its type and ID string instead, even when writeSingularHeaders forced a
        ' header.
        Dim dispType As Boolean = (assets.Count > 1)
        For Each kvp As KeyValuePair(Of ItemT, SpecT) In assets
            Dim typeDesc As String = EachWordUpper(If(dispType, kvp.Key.StringID, kvp.Key.GetTypeAndIDString()))
            outTxt.Append(tabs).Append(typeDesc).Append(" -> ").Append(kvp.Value.ToString()).Append(HTML.Newline(inHTML))
        Next
        ' A blank line closes each written group.
        outTxt.Append(HTML.Newline(inHTML))
    End Sub

    Private Shared Function ComputeSumOfValues(Of AssetT, SpecT As Specification) _
        (col As Dictionary(Of AssetT, SpecT), valFunc As Func(Of AssetT, SpecT, Decimal)) As Decimal
        If col Is Nothing Then Return 0D
        Dim sum As Decimal = 0D
        For Each kvp In col
            ' Missing or null specifications add no cost.
            If kvp.Value IsNot Nothing AndAlso Not kvp.Value.IsNull Then sum += valFunc(kvp.Key, kvp.Value)
        Next
        Return sum
    End Function

    Private Shared Function ComputeSumOfSpecValues(Of AssetT, SpecT As Specification) _
        (col As Dictionary(Of AssetT, SpecT), valFunc As Func(Of SpecT, Double)) As Double
        If col Is Nothing Then Return 0.0
        Dim sum As Double = 0.0
        ' Every value in the map is summed, with no filter.
        For Each spec In col.Values
            sum += valFunc(spec)
        Next
        Return sum
    End Function

    Private Shared Sub Install(Of ItemT, SpecT As Specification) _
        (fullCol As IReadOnlyDictionary(Of ItemT, SpecT), addMeth As Action(Of ItemT, SpecT), removeMeth As Action(Of ItemT))
        If fullCol Is Nothing Then Return
        For Each kvp In fullCol
            ' IsNull selects removal; any other specification is installed with its item.
            If kvp.Value.IsNull Then
                removeMeth(kvp.Key)
            Else
                addMeth(kvp.Key, kvp.Value)
            End If
        Next
    End Sub

    Private Shared Function GetItems(Of ItemT, SpecT As Specification) _
        (dict As IReadOnlyDictionary(Of ItemT, SpecT), fixedSet As IReadOnlyDictionary(Of ItemT, SpecT),
         nonNullOnly As Boolean, emptySet As IReadOnlyCollection(Of ItemT)) As IReadOnlyCollection(Of ItemT)

        ' The shared empty set is returned in place of building an empty list.
        If IsNullOrEmpty(dict) AndAlso IsNullOrEmpty(fixedSet) Then Return emptySet

        Dim items As New List(Of ItemT)()
        ' Variable entries come first, then the fixed ones.
        For Each part In {dict, fixedSet}
            If part Is Nothing Then Continue For
            For Each kvp In part
                If Not nonNullOnly OrElse Not kvp.Value.IsNull Then items.Add(kvp.Key)
            Next
        Next
        Return items
    End Function

    Private Shared Function GetSelections(Of ItemT, SpecT As Specification) _
        (dict As IReadOnlyDictionary(Of ItemT, SpecT), fixedSet As IReadOnlyDictionary(Of ItemT, SpecT),
         emptySet As IReadOnlyDictionary(Of ItemT, SpecT)) As IReadOnlyDictionary(Of ItemT, SpecT)

        If IsNullOrEmpty(dict) AndAlso IsNullOrEmpty(fixedSet) Then Return emptySet
        ' The source dictionary itself is returned, not a copy.
        If IsNullOrEmpty(dict) Then Return fixedSet
        If IsNullOrEmpty(fixedSet) Then Return dict

        Dim merged As New Dictionary(Of ItemT, SpecT)()
        ' The fixed pieces are written last, so when an item appears in both maps, its fixed
        ' specification wins in the merged result.
        For Each part In {dict, fixedSet}
            For Each kvp In part
                merged(kvp.Key) = kvp.Value
            Next
        Next
        Return merged
    End Function

    Private Shared Function ValidateMap(Of KeyT As IUniquelyIdentified, ValT)(ByRef d As Dictionary(Of KeyT, ValT)) As Dictionary(Of KeyT, ValT)
        ' The map starts with room for five entries. Because d is ByRef, the caller's field is set
        ' to it.
        If d Is Nothing Then d = New UIDDictionary(Of KeyT, ValT)(5)
        Return d
    End Function

#End Region

End Class
