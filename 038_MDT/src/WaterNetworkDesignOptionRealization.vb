' A realization ties one water network design option to concrete specification choices for
' individual pipes, valves, storage tanks and pumps, plus the option's shared fixed pieces. The
' four variable maps are created lazily, and the read accessors merge them with the fixed pieces.
' Graph building, cost, volume and weight totals, text output and installation each walk both
' sources. Serialization stores only GUIDs: Deserialize parks them in a ResolveData holder, and
' ResolveAllReferences must be called afterwards with the water network to turn them back into the
' option, items and specs. Network and site always come from the design option and cannot be
' reassigned here.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Identified
Imports Common.Events
Imports Common.Util
Imports System.Text

Public Class WaterNetworkDesignOptionRealization

 Inherits BasicStringAndUniquelyIdentified
 Implements IWaterEntity
 Implements ISerializable
 Implements IVerifiable
 Implements IComplexOptionRealization

#Region " Fields "

 ''' <summary>
 ''' Shared zero-capacity maps returned when neither the variable map nor the fixed pieces hold
 ''' entries, so callers get an empty collection instead of Nothing; the item accessors return their
 ''' Keys.
 ''' </summary>
 Private Shared ReadOnly EMPTY_VALVES As IReadOnlyDictionary(Of WaterValve, WaterValveSpec) = New Dictionary(Of WaterValve, WaterValveSpec)(0)
 Private Shared ReadOnly EMPTY_PIPES As IReadOnlyDictionary(Of WaterPipe, WaterPipeSpec) = New Dictionary(Of WaterPipe, WaterPipeSpec)(0)
 Private Shared ReadOnly EMPTY_TANKS As IReadOnlyDictionary(Of WaterStorageTank, WaterStorageTankSpec) = New Dictionary(Of WaterStorageTank, WaterStorageTankSpec)(0)
 Private Shared ReadOnly EMPTY_PUMPS As IReadOnlyDictionary(Of WaterPump, WaterPumpSpec) = New Dictionary(Of WaterPump, WaterPumpSpec)(0)

#End Region

#Region " Fields and Properties "

 ''' <summary>
 ''' Owning design option, which supplies WaterNetwork, Site, the empty-realization name and the
 ''' fixed parts; Nothing until a constructor sets it or ResolveAllReferences looks it up by GUID.
 ''' </summary>
 Private _desOpt As WaterNetworkDesignOption

 ''' <summary>
 ''' Variable choices per asset kind; each map stays Nothing until the first Add or resolve creates
 ''' it, so every reader tests for Nothing first. An entry whose spec IsNull marks the asset for
 ''' removal: Install removes it, and graph building and the non-null item filters skip it.
 ''' </summary>
 Private _pipes As Dictionary(Of WaterPipe, WaterPipeSpec)
 Private _valves As Dictionary(Of WaterValve, WaterValveSpec)
 Private _tanks As Dictionary(Of WaterStorageTank, WaterStorageTankSpec)
 Private _pumps As Dictionary(Of WaterPump, WaterPumpSpec)

 ''' <summary>
 ''' GUIDs read by Deserialize that are still waiting for ResolveAllReferences to match them;
 ''' Nothing when nothing is pending.
 ''' </summary>
 Private _resDat As ResolveData

#End Region

#Region " Serialization tags "

 Private Const GUID_TAG As String = "GUID"
 Private Const STRING_ID_TAG As String = "StringID"
 ''' <summary>
 ''' Records whether FixedItems was the shared EMPTY instance (a reference test), so loading can
 ''' choose between EMPTY and the option's FixedParts.
 ''' </summary>
 Private Const EMPTY_FIXED_PCS_TAG As String = "EmptyFixedPieces"
 Private Const DES_OPT_ID_TAG As String = "DesignOptionID"

 Private Const PIPE_INFO_TAG As String = "WaterPipeInfo"
 Private Const VALVE_INFO_TAG As String = "WaterValveInfo"
 Private Const PUMP_INFO_TAG As String = "WaterPumpInfo"
 Private Const TANK_INFO_TAG As String = "WaterStorageTankInfo"

#End Region

 Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
 Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

 Private Event ChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangingWaterNetwork
 Private Event AfterChangingWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) Implements IWaterEntity.AfterChangingWaterNetwork
 Private Event ChangedWaterNetwork As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifiedValueWithUndoEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangedWaterNetwork
 Private Event ChangeWaterNetworkCanceled As Common.Events.UtilFuncs.EventHandler(Of IWaterEntity, ModifyValueCanceledEventArgs(Of WaterNetwork)) Implements IWaterEntity.ChangeWaterNetworkCanceled

 Public Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
 Public Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
 Public Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
 Public Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled

 Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

 Public Property FixedItems As WaterNetworkDesignOption.FixedPieces


#Region " Constructors "

 ''' <summary>
 ''' Used before deserialization: there is no option, the fixed pieces are empty and the name is
 ''' empty until Deserialize and ResolveAllReferences fill them in.
 ''' </summary>
 Public Sub New()
   Me.New(Nothing, WaterNetworkDesignOption.FixedPieces.EMPTY, String.Empty)
 End Sub

 Public Sub New(forOpt As WaterNetworkDesignOption, Optional name As String = "")
   Me.New(forOpt, WaterNetworkDesignOption.FixedPieces.EMPTY, name)
 End Sub

 ''' <summary>
 ''' The four variable maps are left Nothing here and created on first use.
 ''' </summary>
 Public Sub New(forOpt As WaterNetworkDesignOption, fixedParts As WaterNetworkDesignOption.FixedPieces, Optional name As String = "")
   MyBase.New(name)
   FixedItems = fixedParts
   _desOpt = forOpt
 End Sub

 Public Sub New(copy As WaterNetworkDesignOptionRealization, Optional copyUID As Boolean = True)
   Me.New(copy, copy._desOpt, copyUID)
 End Sub

 ''' <summary>
 ''' Entries are copied into new Dictionary instances, so item and spec objects are shared with the
 ''' source but later adds to either map do not affect the other. FixedItems is shared by reference,
 ''' which keeps the EMPTY reference test in Serialize meaningful.
 ''' </summary>
 Public Sub New(copy As WaterNetworkDesignOptionRealization, forOpt As WaterNetworkDesignOption, Optional copyUID As Boolean = True)
   MyBase.New(copy, copyUID)
   _desOpt = forOpt
   If copy._tanks IsNot Nothing Then
     _tanks = New Dictionary(Of WaterStorageTank, WaterStorageTankSpec)(copy._tanks)
   End If
   If copy._valves IsNot Nothing Then
     _valves = New Dictionary(Of WaterValve, WaterValveSpec)(copy._valves)
   End If
   If copy._pumps IsNot Nothing Then
     _pumps = New Dictionary(Of WaterPump, WaterPumpSpec)(copy._pumps)
   End If
   If copy._pipes IsNot Nothing Then
     _pipes = New Dictionary(Of WaterPipe, WaterPipeSpec)(copy._pipes)
   End If
   FixedItems = copy.FixedItems
 End Sub

#End Region


 ''' <summary>
 ''' Follows the design option and yields Nothing when no option is set; assigning always throws
 ''' because the network can only change through the option.
 ''' </summary>
 Public Property WaterNetwork As WaterNetwork Implements IWaterEntity.WaterNetwork
   Get
     Return _desOpt?.WaterNetwork
   End Get
   Set(value As WaterNetwork)
     Throw New ApplicationError("Cannot change the water network assignment of a design option realization.")
   End Set
 End Property

 Public WriteOnly Property WaterNetwork(undos As IUndoPack) As WaterNetwork Implements IWaterEntity.WaterNetwork
   Set(wn As WaterNetwork)
     Throw New ApplicationError("Cannot change the water network assignment of a design option realization.")
   End Set
 End Property

 Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
 End Sub

 ''' <summary>
 ''' Passes the undo pack on to OnRemoved listeners so the removal can be undone with the rest of
 ''' the operation.
 ''' </summary>
 Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted

   ' trigger event to remove Site
   RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))

 End Sub


#Region " IComplexOptionRealization interface "

 Public ReadOnly Property [Option] As IComplexOption Implements IComplexOptionRealization.[Option]
   Get
     Return _desOpt
   End Get
 End Property

 Public ReadOnly Property WaterOption As WaterNetworkDesignOption
   Get
     Return _desOpt
   End Get
 End Property

#End Region


#Region " ISiteEntity interface "

 ''' <summary>
 ''' Taken from the design option like WaterNetwork; both setters always throw.
 ''' </summary>
 Public Property Site As Site Implements ISiteEntity.Site
   Get
     Return _desOpt?.Site
   End Get
   Set(s As Site)
     Throw New ApplicationError("Cannot reset the site of a water network design option realization.")
   End Set
 End Property

 Public WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
   Set(s As Site)
     Throw New ApplicationError("Cannot reset the site of a water network design option realization.")
   End Set
 End Property

#End Region


 ''' <summary>
 ''' A fresh empty array on every call, because a realization carries no control attributes of its
 ''' own.
 ''' </summary>
 Public ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute) Implements IWaterEntity.ControlAttributes
   Get
     Return New WaterControlAttribute() {}
   End Get
 End Property

 Public ReadOnly Property Junctions As IReadOnlyCollection(Of WaterJunction)
   Get
     Return FixedItems.Junctions
   End Get
 End Property


 Public ReadOnly Property Reservoirs As IReadOnlyCollection(Of WaterReservoir)
   Get
     Return FixedItems.Reservoirs
   End Get
 End Property


 ''' <summary>
 ''' Dictionary.Add throws if this pipe already has a choice, so each asset can be selected only
 ''' once per realization; ValidateMap creates the map on the first add.
 ''' </summary>
 Public Sub AddPipe(l As WaterPipe, spec As WaterPipeSpec)
   ValidateMap(_pipes).Add(l, spec)
 End Sub

 ''' <summary>
 ''' Union of variable and fixed pipe keys. For example, with 2 variable pipes (one with a null
 ''' spec) and 3 fixed non-null pipes, nonNullOnly gives 4 items and the default gives 5.
 ''' </summary>
 Public ReadOnly Property Pipes(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of WaterPipe)
   Get
     Return GetItems(Of WaterPipe, WaterPipeSpec)(_pipes, FixedItems.Pipes, nonNullOnly, EMPTY_PIPES.Keys)
   End Get
 End Property

 Public ReadOnly Property PipeSelections As IReadOnlyDictionary(Of WaterPipe, WaterPipeSpec)
   Get
     Return GetSelections(Of WaterPipe, WaterPipeSpec)(_pipes, FixedItems.Pipes, EMPTY_PIPES)
   End Get
 End Property


 Public Sub AddValve(t As WaterValve, spec As WaterValveSpec)
   ValidateMap(_valves).Add(t, spec)
 End Sub


 Public ReadOnly Property Valves(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of WaterValve)
   Get
     Return GetItems(Of WaterValve, WaterValveSpec)(_valves, FixedItems.Valves, nonNullOnly, EMPTY_VALVES.Keys)
   End Get
 End Property

 Public ReadOnly Property ValveSelections As IReadOnlyDictionary(Of WaterValve, WaterValveSpec)
   Get
     Return GetSelections(Of WaterValve, WaterValveSpec)(_valves, FixedItems.Valves, EMPTY_VALVES)
   End Get
 End Property


 Public Sub AddStorageTank(t As WaterStorageTank, spec As WaterStorageTankSpec)
   ValidateMap(_tanks).Add(t, spec)
 End Sub

 Public ReadOnly Property Tanks(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of WaterStorageTank)
   Get
     Return GetItems(Of WaterStorageTank, WaterStorageTankSpec)(_tanks, FixedItems.Tanks, nonNullOnly, EMPTY_TANKS.Keys)
   End Get
 End Property

 Public ReadOnly Property TankSelections As IReadOnlyDictionary(Of WaterStorageTank, WaterStorageTankSpec)
   Get
     Return GetSelections(Of WaterStorageTank, WaterStorageTankSpec)(_tanks, FixedItems.Tanks, EMPTY_TANKS)
   End Get
 End Property

 Public Sub AddPump(t As WaterPump, spec As WaterPumpSpec)
   ValidateMap(_pumps).Add(t, spec)
 End Sub

 Public ReadOnly Property Pumps(Optional nonNullOnly As Boolean = False) As IReadOnlyCollection(Of WaterPump)
   Get
     Return GetItems(Of WaterPump, WaterPumpSpec)(_pumps, FixedItems.Pumps, nonNullOnly, EMPTY_PUMPS.Keys)
   End Get
 End Property


 Public ReadOnly Property PumpSelections As IReadOnlyDictionary(Of WaterPump, WaterPumpSpec)
   Get
     Return GetSelections(Of WaterPump, WaterPumpSpec)(_pumps, FixedItems.Pumps, EMPTY_PUMPS)
   End Get
 End Property


 ''' <summary>
 ''' True when this realization's name equals the option's designated empty-realization name;
 ''' _desOpt must already be set.
 ''' </summary>
 Public ReadOnly Property IsTheEmptyRealization As Boolean Implements IComplexOptionRealization.IsTheEmptyRealization
   Get
     Return (Me.StringID = _desOpt.EmptyRealizationName)
   End Get
 End Property


 Public ReadOnly Property IsEmpty() As Boolean Implements IComplexOptionRealization.IsEmpty
   Get
     ' Empty only when the fixed pieces are empty and none of the four variable maps has a key.
     Return FixedItems.IsEmpty AndAlso Not HasVariableFeatures
   End Get
 End Property

 Public ReadOnly Property HasVariableFeatures As Boolean
   Get
     ' The ?. operators pass Nothing for maps that were never created, which AllNullOrEmpty treats
     ' like empty maps.
     Return Not AllNullOrEmpty(_valves?.Keys, _tanks?.Keys, _pipes?.Keys, _pumps?.Keys)
   End Get
 End Property

 Public Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.ConvertAllUnits

 End Sub

 ''' <summary>
 ''' Nodes go in before edges because AppendEdgesIntoGraph looks its endpoints up in the graph.
 ''' </summary>
 Public Function BuildGraph() As WaterNetwork.Graph
   Dim g As New WaterNetwork.Graph()
   AppendIntoGraph(g)
   Return g
 End Function


 Public ReadOnly Property IndexInName As Integer Implements IComplexOptionRealization.IndexInName
   Get
     Return IndexInName(Me.StringID)
   End Get
 End Property

 ''' <summary>
 ''' Returns the trailing integer of a name after trimming. For "Option 12", ci walks back from
 ''' index 8 to the space at index 6, and Substring(7) gives 12. A name made only of digits, such as
 ''' "42", runs ci to -1 and parses the whole string. A name without a trailing digit returns -1,
 ''' and a digit run beyond the Integer range makes Integer.Parse throw.
 ''' </summary>
 Public Shared ReadOnly Property IndexInName(name As String) As Integer
   Get
     Dim sn As String = name.Trim()

     If Not Char.IsDigit(sn.Last()) Then Return -1

     Dim ci As Integer = 0
     ci = sn.Length - 1
     While ci >= 0 AndAlso Char.IsDigit(sn(ci))
       ci -= 1
     End While

     If ci >= sn.Length - 1 Then Return 0

     Return Integer.Parse(sn.Substring(ci + 1))
   End Get
 End Property


 Public Sub AppendIntoGraph(g As WaterNetwork.Graph)
   AppendNodesIntoGraph(g, True)
   AppendEdgesIntoGraph(g)
 End Sub

 ''' <summary>
 ''' Junctions and reservoirs are added as non-null nodes with no spec. Valves, tanks and pumps,
 ''' fixed ones first and then variable ones, are added only when their spec is not null, and each
 ''' node carries its spec.
 ''' </summary>
 Public Sub AppendNodesIntoGraph(g As WaterNetwork.Graph, Optional includeWaterValves As Boolean = True)
   Dim nullStatus As INullable.NullStatusEnum = INullable.NullStatusEnum.CannotBeNull

   AddGraphNodes(Of WaterJunction)(FixedItems.Junctions, g, nullStatus)
   AddGraphNodes(Of WaterReservoir)(FixedItems.Reservoirs, g, nullStatus)

   AddSpecifiedGraphNodes(Of WaterValve, WaterValveSpec)(FixedItems.Valves, g)
   AddSpecifiedGraphNodes(Of WaterStorageTank, WaterStorageTankSpec)(FixedItems.Tanks, g)
   AddSpecifiedGraphNodes(Of WaterPump, WaterPumpSpec)(FixedItems.Pumps, g)

   AddSpecifiedGraphNodes(Of WaterValve, WaterValveSpec)(_valves, g)
   AddSpecifiedGraphNodes(Of WaterStorageTank, WaterStorageTankSpec)(_tanks, g)
   AddSpecifiedGraphNodes(Of WaterPump, WaterPumpSpec)(_pumps, g)
 End Sub


 Public Overridable ReadOnly Property WNTRTypeName As String _
  Implements IWaterEntity.WNTRTypeName

   Get
     Return "Realization"
   End Get

 End Property

 ''' <summary>
 ''' Variable pipes are copied into a UID-keyed dictionary first and fixed pipes after them. Each
 ''' pipe with a non-null spec becomes an edge from FirstNode to SecondNode, recorded as an out-edge
 ''' of the first node and an in-edge of the second. Endpoints outside this realization get
 ''' placeholder nodes, so the nodes must already be appended.
 ''' </summary>
 Public Sub AppendEdgesIntoGraph(g As WaterNetwork.Graph)
   Dim uidSet As New Databinding.UIDDictionary(Of WaterPipe, WaterPipeSpec)(50)
   Dim wls As New List(Of WaterPipe)(10)
   If _pipes IsNot Nothing Then
     Common.Collections.UtilFuncs.CopyTo(_pipes, uidSet)
   End If
   If FixedItems.Pipes IsNot Nothing Then
     Common.Collections.UtilFuncs.CopyTo(FixedItems.Pipes, uidSet)
   End If

   For Each kvp In uidSet
     If Not kvp.Value.IsNull Then
       Dim edge As New WaterNetwork.GEdge(kvp.Key)

       ' find the from node (first node of linkage that is at this graph)
       edge.Node1 = GetValidatedGraphNode(g, kvp.Key.FirstNode)
       edge.Node2 = GetValidatedGraphNode(g, kvp.Key.SecondNode)

       edge.Node1.OutEdges.Add(edge)
       edge.Node2.InEdges.Add(edge)
     End If
   Next
   For Each wl In wls
     Dim edge As New WaterNetwork.GEdge(wl)

     ' find the from node (first node of linkage that is at this graph)
     edge.Node1 = GetValidatedGraphNode(g, wl.FirstNode)
     edge.Node2 = GetValidatedGraphNode(g, wl.SecondNode)

     edge.Node1.OutEdges.Add(edge)
     edge.Node2.InEdges.Add(edge)
   Next
 End Sub

 ''' <summary>
 ''' Fixed pieces are installed first, then each variable map. A null spec removes the item from the
 ''' network collection; otherwise the item's specification list is replaced by the chosen spec and
 ''' the item is added.
 ''' </summary>
 Public Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.Install
   FixedItems?.Install(into)

   Install(Of WaterPipe, WaterPipeSpec)(_pipes, into.Pipes)
   Install(Of WaterValve, WaterValveSpec)(_valves, into.Valves)
   Install(Of WaterStorageTank, WaterStorageTankSpec)(_tanks, into.Tanks)
   Install(Of WaterPump, WaterPumpSpec)(_pumps, into.Pumps)
 End Sub

 Public Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
   UtilFuncs.InstallWaterNetEntity(Me, into, "Water Network Design Option Realization", Nothing)
 End Sub

 ''' <summary>
 ''' Registers this realization on the target before routing each variable entry to that target's
 ''' add method, or to its remove method when the spec is null.
 ''' </summary>
 Public Sub Install(into As WaterNetworkRealization)
   FixedItems?.Install(into)

   into.SetRealization(Me)

   Install(Of WaterPipe, WaterPipeSpec)(_pipes, AddressOf into.AddPipe, AddressOf into.RemovePipe)
   Install(Of WaterValve, WaterValveSpec)(_valves, AddressOf into.AddValve, AddressOf into.RemoveValve)
   Install(Of WaterPump, WaterPumpSpec)(_pumps, AddressOf into.AddPump, AddressOf into.RemovePump)
   Install(Of WaterStorageTank, WaterStorageTankSpec)(_tanks, AddressOf into.AddTank, AddressOf into.RemoveTank)
 End Sub

 ''' <summary>
 ''' Decimal total of the fixed pieces' cost and the capital cost of each existing variable map;
 ''' pipes use their own pipe cost routine instead of ComputeTotalCapitalCost.
 ''' </summary>
 Public Function ComputePurchaseCost() As Decimal

   Dim val As Decimal = 0

   If FixedItems IsNot Nothing Then
     val += FixedItems.ComputePurchaseCost()
   End If

   If _valves IsNot Nothing Then val += ComputeTotalCapitalCost(_valves)
   If _tanks IsNot Nothing Then val += ComputeTotalCapitalCost(_tanks)
   If _pipes IsNot Nothing Then val += ComputeTotalCapitalPipeCost(_pipes)
   If _pumps IsNot Nothing Then val += ComputeTotalCapitalCost(_pumps)

   Return val

 End Function


 ''' <summary>
 ''' Valve, pump and tank specs add their Volume once each, while a pipe's spec Volume is multiplied
 ''' by the pipe's Length. For example, a spec Volume of 0.5 on a pipe of length 20 adds 10.
 ''' </summary>
 Public Function ComputeVolume() As Double

   Dim val As Double = 0.0

   If FixedItems IsNot Nothing Then
     val += FixedItems.ComputeVolume()
   End If

   val += ComputeSumOfValues(_valves, Function(spec) spec.Volume)
   val += ComputeSumOfValues(_pumps, Function(spec) spec.Volume)
   val += ComputeSumOfValues(_tanks, Function(spec) spec.Volume)

   If _pipes IsNot Nothing Then val += _pipes.Sum(Function(kvp) kvp.Value.Volume * kvp.Key.Length)

   Return val
 End Function

 ''' <summary>
 ''' Same scheme as ComputeVolume: a flat Weight per valve, pump and tank spec, and spec Weight
 ''' times Length for each pipe.
 ''' </summary>
 Public Function ComputeWeight() As Double

   Dim val As Double = 0.0

   If FixedItems IsNot Nothing Then
     val += FixedItems.ComputeWeight()
   End If

   val += ComputeSumOfValues(_valves, Function(spec) spec.Weight)
   val += ComputeSumOfValues(_pumps, Function(spec) spec.Weight)
   val += ComputeSumOfValues(_tanks, Function(spec) spec.Weight)

   If _pipes IsNot Nothing Then val += _pipes.Sum(Function(kvp) kvp.Value.Weight * kvp.Key.Length)

   Return val
 End Function


 ''' <summary>
 ''' Keeps both the design option and the UID, through the copy constructor with copyUID defaulting
 ''' to True.
 ''' </summary>
 Public Function Clone() As WaterNetworkDesignOptionRealization
   Return New WaterNetworkDesignOptionRealization(Me)
 End Function

 ''' <summary>
 ''' Both interface clones always throw, because a realization needs a design option, which these
 ''' signatures cannot provide.
 ''' </summary>
 Public Function Clone(forMG As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity Implements IWaterEntity.Clone
   Throw New ApplicationError("A WaterNetworkDesignOptionRealization cannot be cloned without a water network design option.")
 End Function

 Public Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
   Throw New ApplicationError("A WaterNetworkDesignOptionRealization cannot be cloned without a water network design option.")
 End Function


 ''' <summary>
 ''' Fixed pieces are rendered into a separate builder one level deeper and appended only if they
 ''' produce text. Variable maps are written only when at least one has keys, each indented by
 ''' leadTabs plus one tab. Returns the caller's builder, or a new 1 KB one.
 ''' </summary>
 Public Overridable Function WriteText(Optional leadTabs As Integer = 0, Optional bufWdth As Integer = 100,
                                       Optional outTxt As StringBuilder = Nothing,
                                       Optional writeSingularHeaders As Boolean = False,
                                       Optional inHTML As Boolean = True) As StringBuilder _
  Implements IComplexOptionRealization.WriteText

   If outTxt Is Nothing Then outTxt = New StringBuilder(1024)

   Dim tabs As String = HTML.Tab(inHTML, leadTabs) + HTML.Tab(inHTML)
   Dim tabsPlus As String = tabs + HTML.Tab(inHTML)


   If FixedItems IsNot Nothing AndAlso Not FixedItems.IsEmpty Then
     Dim fixedPcs As New StringBuilder(512)
     FixedItems.WriteText(leadTabs + 1, bufWdth, fixedPcs, writeSingularHeaders, inHTML)

     Dim axLines As String = fixedPcs.ToString()
     If Not String.IsNullOrEmpty(axLines) Then outTxt.Append(axLines)

   End If

   If HasVariableFeatures Then
     AppendAllText(outTxt, "Pipes", _pipes, tabs, writeSingularHeaders, inHTML)
     AppendAllText(outTxt, "Valves", _valves, tabs, writeSingularHeaders, inHTML)
     AppendAllText(outTxt, "Pumps", _pumps, tabs, writeSingularHeaders, inHTML)
     AppendAllText(outTxt, "Tanks", _tanks, tabs, writeSingularHeaders, inHTML)
   End If


   Return outTxt
 End Function

 ''' <summary>
 ''' Compares by reference only. It checks the fixed reservoirs and junctions and the variable pump,
 ''' valve and tank maps, whatever their spec.
 ''' </summary>
 Public Function ContainsNode(n As IWaterNode) As Boolean
   For Each r In Reservoirs
     If n Is r Then Return True
   Next
   For Each j In Junctions
     If n Is j Then Return True
   Next

   If ContainsNode(Of WaterPump, WaterPumpSpec)(_pumps, n) Then Return True
   If ContainsNode(Of WaterValve, WaterValveSpec)(_valves, n) Then Return True
   If ContainsNode(Of WaterStorageTank, WaterStorageTankSpec)(_tanks, n) Then Return True

   Return False
 End Function


 ''' <summary>
 ''' Adds no checks of its own; it returns the log as ValidateLog leaves it.
 ''' </summary>
 Public Function VerifyUsability(Optional errLog As Log = Nothing) As Log Implements IVerifiable.VerifyUsability
   ValidateLog(errLog)
   Return errLog
 End Function

 ''' <summary>
 ''' Objects that are not ISpecifiedBase yield Nothing. The search looks at the variable maps by
 ''' reference in the order tanks, pipes, pumps, valves, so the first match wins, and only then
 ''' falls back to the fixed pieces.
 ''' </summary>
 Public Function FindSpecification(forItem As Object) As Specification
   Dim swt As ISpecifiedBase = TryCast(forItem, ISpecifiedBase)
   If swt Is Nothing Then Return Nothing

   If _tanks IsNot Nothing Then
     For Each kvp In _tanks
       If kvp.Key Is forItem Then Return kvp.Value
     Next
   End If
   If _pipes IsNot Nothing Then
     For Each kvp In _pipes
       If kvp.Key Is forItem Then Return kvp.Value
     Next
   End If
   If _pumps IsNot Nothing Then
     For Each kvp In _pumps
       If kvp.Key Is forItem Then Return kvp.Value
     Next
   End If
   If _valves IsNot Nothing Then
     For Each kvp In _valves
       If kvp.Key Is forItem Then Return kvp.Value
     Next
   End If

   Dim junkSpec As Specification = FixedItems.FindSpecification(swt)
   If junkSpec IsNot Nothing Then Return junkSpec

   Return Nothing
 End Function


 ''' <summary>
 ''' The Serializing event fires before anything is written. A missing option is stored as
 ''' Guid.Empty. Each non-empty map is written as item GUID to spec GUID, with a Nothing spec
 ''' written as Guid.Empty.
 ''' </summary>
 Public Overridable Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log _
   Implements ISerializable.Serialize
   ValidateLog(errLog)

   RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

   into.AddGuid(GUID_TAG, GUID)
   into.AddString(STRING_ID_TAG, StringID)
   into.AddBoolean(EMPTY_FIXED_PCS_TAG, FixedItems Is WaterNetworkDesignOption.FixedPieces.EMPTY)
   into.AddGuid(DES_OPT_ID_TAG, If(_desOpt Is Nothing, Guid.Empty, _desOpt.GUID))

   If Not IsNullOrEmpty(_pipes) Then into.AddObject(PIPE_INFO_TAG, MakeSerializable(Of WaterPipe, WaterPipeSpec)(_pipes))
   If Not IsNullOrEmpty(_valves) Then into.AddObject(VALVE_INFO_TAG, MakeSerializable(Of WaterValve, WaterValveSpec)(_valves))
   If Not IsNullOrEmpty(_pumps) Then into.AddObject(PUMP_INFO_TAG, MakeSerializable(Of WaterPump, WaterPumpSpec)(_pumps))
   If Not IsNullOrEmpty(_tanks) Then into.AddObject(TANK_INFO_TAG, MakeSerializable(Of WaterStorageTank, WaterStorageTankSpec)(_tanks))


   Return errLog
 End Function

 ''' <summary>
 ''' Only GUIDs are read here, because the option, items and specs may not exist yet;
 ''' ResolveAllReferences must run afterwards. A missing fixed-pieces flag leaves EmptyFixedPieces
 ''' without a value, so resolving then decides by name.
 ''' </summary>
 Public Overridable Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                              Optional errLog As Log = Nothing) As Log _
   Implements ISerializable.Deserialize
   ValidateLog(errLog)

   RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))

   ResetStringID(ExtractString(from, STRING_ID_TAG, from.Name, errLog, "", ""))
   ResetUID(ExtractGuid(from, GUID_TAG, StringID))

   _resDat = New ResolveData()
   Dim tmpBool As Boolean = False
   If Not from.TryGetBoolean(EMPTY_FIXED_PCS_TAG, tmpBool) Then
     _resDat.EmptyFixedPieces = Nothing
   Else
     _resDat.EmptyFixedPieces = tmpBool
   End If
   _resDat.OptionID = ExtractGuid(from, DES_OPT_ID_TAG, StringID)

   _resDat.WaterPipeInfo = ExtractObject(from, PIPE_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")
   _resDat.WaterValveInfo = ExtractObject(from, VALVE_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")
   _resDat.WaterPumpInfo = ExtractObject(from, PUMP_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")
   _resDat.WaterStorageTankInfo = ExtractObject(from, TANK_INFO_TAG, DirectCast(Nothing, IDictionary(Of Guid, Guid)), Nothing, StringID, "")

   Return errLog
 End Function

#Region " IEntity "

 ''' <summary>
 ''' Does nothing when nothing is pending. Otherwise it finds the option by GUID and clears OptionID
 ''' on success, and throws if no option is known after that. Each map is then resolved, with items
 ''' searched in the option first and then in the network, and specs in the Driver's global spec
 ''' lists. Unresolved data is kept for a later call.
 ''' </summary>
 Public Sub ResolveAllReferences(wn As WaterNetwork)
   If _resDat Is Nothing Then Return

   If _resDat.OptionID <> Guid.Empty AndAlso wn.DesignOptions.TryGetItem(_resDat.OptionID, _desOpt) Then
     _resDat.OptionID = Guid.Empty
   End If
   If _desOpt Is Nothing Then
     Throw New ApplicationError("Unable to resolve reference to microgrid design option in realization " + Me.StringID)
   End If
   ResolveInfo(_resDat.WaterPipeInfo, _pipes, _desOpt.Pipes, wn.Pipes, Driver.INSTANCE.WaterPipeSpecifications)
   ResolveInfo(_resDat.WaterValveInfo, _valves, _desOpt.Valves, wn.Valves, Driver.INSTANCE.WaterValveSpecifications)
   ResolveInfo(_resDat.WaterPumpInfo, _pumps, _desOpt.Pumps, wn.Pumps, Driver.INSTANCE.WaterPumpSpecifications)
   ResolveInfo(_resDat.WaterStorageTankInfo, _tanks, _desOpt.Tanks, wn.Tanks, Driver.INSTANCE.WaterTankSpecifications)

   If Not _resDat.EmptyFixedPieces.HasValue Then
     ' Without a stored flag, a realization named like the option's empty realization gets EMPTY,
     ' and any other realization gets the option's FixedParts.
     FixedItems = If(Me.StringID = _desOpt.EmptyRealizationName, WaterNetworkDesignOption.FixedPieces.EMPTY, _desOpt.FixedParts)
   Else
     FixedItems = If(_resDat.EmptyFixedPieces.Value, WaterNetworkDesignOption.FixedPieces.EMPTY, _desOpt.FixedParts)
   End If

   ' IsFullyResolved also sets drained maps to Nothing. The holder is dropped only when the option
   ' and every map entry have been matched.
   If _resDat.IsFullyResolved Then _resDat = Nothing
 End Sub

 Public Overridable Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
   ValidateLog(errLog)

   If _resDat Is Nothing Then Return errLog

   Return errLog
 End Function


#End Region


#Region " Resolve Data Class "


 ''' <summary>
 ''' Pending resolution state: the option GUID, item-to-spec GUID pairs per asset kind, and the
 ''' optional fixed-pieces flag.
 ''' </summary>
 Protected Class ResolveData

   Public Property OptionID As Guid

   Public Property WaterPipeInfo As IDictionary(Of Guid, Guid)

   Public Property WaterStorageTankInfo As IDictionary(Of Guid, Guid)

   Public Property WaterValveInfo As IDictionary(Of Guid, Guid)

   Public Property WaterPumpInfo As IDictionary(Of Guid, Guid)

   Public Property EmptyFixedPieces As Boolean?

   ''' <summary>
   ''' Has a side effect: ReduceAllCollections sets empty maps to Nothing before the test.
   ''' </summary>
   Public ReadOnly Property IsFullyResolved As Boolean
     Get
       Return ReduceAllCollections() AndAlso OptionID = Guid.Empty
     End Get
   End Property

   Public Function ReduceAllCollections() As Boolean
     If WaterPipeInfo IsNot Nothing AndAlso WaterPipeInfo.Count = 0 Then WaterPipeInfo = Nothing
     If WaterStorageTankInfo IsNot Nothing AndAlso WaterStorageTankInfo.Count = 0 Then WaterStorageTankInfo = Nothing
     If WaterValveInfo IsNot Nothing AndAlso WaterValveInfo.Count = 0 Then WaterValveInfo = Nothing
     If WaterPumpInfo IsNot Nothing AndAlso WaterPumpInfo.Count = 0 Then WaterPumpInfo = Nothing
     Return WaterPipeInfo Is Nothing AndAlso WaterStorageTankInfo Is Nothing AndAlso WaterValveInfo Is Nothing AndAlso WaterPumpInfo Is Nothing
   End Function
 End Class


#End Region

#Region " Protected functions "

 ''' <summary>
 ''' A pair resolves only when both the item and its spec are found. For example, with 3 pending
 ''' pipes of which 2 have a matching item and spec, myCol gains 2 entries and infoCol keeps 1.
 ''' Resolved keys are removed after the loop because a dictionary cannot change while it is being
 ''' enumerated, and ByRef lets the method create myCol or set infoCol to Nothing in the caller's
 ''' fields.
 ''' </summary>
 Protected Sub ResolveInfo(Of ItemT As IUniquelyIdentified, SpecT) _
  (ByRef infoCol As IDictionary(Of Guid, Guid), ByRef myCol As Dictionary(Of ItemT, SpecT),
   masterItemList1 As IReadOnlyKeyedCollection(Of Guid, ItemT), masterItemList2 As IReadOnlyKeyedCollection(Of Guid, ItemT),
   masterSpecList As IReadOnlyKeyedCollection(Of Guid, SpecT))

   If infoCol Is Nothing Then Exit Sub

   If infoCol.Count = 0 Then
     infoCol = Nothing
     Exit Sub
   End If

   Dim resolvedKeys As New List(Of Guid)(infoCol.Count)
   For Each kvp In infoCol
     Dim item As ItemT = Nothing
     If Not masterItemList1.TryGetItem(kvp.Key, item) Then
       masterItemList2.TryGetItem(kvp.Key, item)
     End If
     If item IsNot Nothing Then
       Dim spec As SpecT = Nothing
       If masterSpecList.TryGetItem(kvp.Value, spec) Then
         If myCol Is Nothing Then myCol = New UIDDictionary(Of ItemT, SpecT)(infoCol.Count)
         myCol.Add(item, spec)
         resolvedKeys.Add(kvp.Key)
       End If
     End If
   Next

   For Each uid In resolvedKeys
     infoCol.Remove(uid)
   Next

   If infoCol.Count = 0 Then infoCol = Nothing
 End Sub

 Protected Function MakeSerializable(Of T As IUniquelyIdentified)(data As IEnumerable(Of T)) As System.Collections.Generic.List(Of Guid)
   Return ExtractUIDs(data, True)
 End Function

 ''' <summary>
 ''' Returns Nothing for a Nothing input; the dictionary is sized to the entry count, and a repeated
 ''' item GUID would make Add throw.
 ''' </summary>
 Protected Function MakeSerializable(Of T As IUniquelyIdentified, SpecT As IUniquelyIdentified) _
  (data As IEnumerable(Of KeyValuePair(Of T, SpecT))) As Dictionary(Of Guid, Guid)

   If data Is Nothing Then Return Nothing

   Dim uids As New Dictionary(Of Guid, Guid)(data.Count())
   For Each kvp In data
     Dim specUID As Guid = If(kvp.Value Is Nothing, Guid.Empty, kvp.Value.GUID)
     uids.Add(kvp.Key.GUID, specUID)
   Next

   Return uids
 End Function

#End Region

#Region " Private Shared functions "

 ''' <summary>
 ''' A header such as "Pipes:" is written, and the following lines indented one more tab, when there
 ''' are several assets or writeSingularHeaders is set. With several assets each line names the item
 ''' by StringID; with a single asset it uses the type-and-ID string. A blank line closes the
 ''' section.
 ''' </summary>
 Private Shared Sub AppendAllText(Of ItemT As Entities.IEntity, SpecT) _
  (outTxt As Text.StringBuilder, assetType As String, assets As IDictionary(Of ItemT, SpecT),
   tabs As String, Optional writeSingularHeaders As Boolean = False, Optional inHTML As Boolean = True)

   If IsNullOrEmpty(assets) Then Exit Sub

   If assets.Count > 1 OrElse writeSingularHeaders Then
     outTxt.Append(tabs).Append(assetType).Append(":").Append(HTML.Newline(inHTML))
     tabs += HTML.Tab(inHTML)
   End If

   Dim dispType As Boolean = (assets.Count > 1)

   For Each kvp As KeyValuePair(Of ItemT, SpecT) In assets

     Dim typeDesc As String = EachWordUpper(If(dispType, kvp.Key.StringID, kvp.Key.GetTypeAndIDString()))

     outTxt.Append(tabs).Append(typeDesc).Append(" -> ").Append(kvp.Value.ToString()).Append(HTML.Newline(inHTML))

   Next

   outTxt.Append(HTML.Newline(inHTML))

 End Sub

 ''' <summary>
 ''' A missing map counts as zero; valFunc reads one numeric property from each spec.
 ''' </summary>
 Private Shared Function ComputeSumOfValues(Of AssetT, SpecT As Specification) _
  (col As Dictionary(Of AssetT, SpecT), valFunc As Func(Of Specification, Double)) As Double

   If col Is Nothing Then Return 0.0

   Dim sum As Double = 0.0

   For Each spec In col.Values
     sum += valFunc(spec)
   Next

   Return sum
 End Function

 ''' <summary>
 ''' The spec list is cleared before the chosen spec is added, so the installed item ends up with
 ''' exactly one specification.
 ''' </summary>
 Private Shared Sub Install(Of ItemT As ISpecified(Of SpecT), SpecT As Specification) _
  (fullCol As IReadOnlyDictionary(Of ItemT, SpecT), intoCol As ICollection(Of ItemT))
   If fullCol Is Nothing Then Return

   For Each kvp In fullCol
     If kvp.Value.IsNull Then
       intoCol.Remove(kvp.Key)
     Else
       Dim specs As IKeyedCollectionWithUndo(Of Guid, SpecT) = kvp.Key.Specifications
       specs.Clear()
       specs.Add(kvp.Value)
       intoCol.Add(kvp.Key)
     End If
   Next
 End Sub

 Private Shared Sub Install(Of ItemT, SpecT As Specification) _
  (fullCol As IReadOnlyDictionary(Of ItemT, SpecT), addMeth As Action(Of ItemT, SpecT), removeMeth As Action(Of ItemT))
   If fullCol Is Nothing Then Return

   For Each kvp In fullCol
     If kvp.Value.IsNull Then
       removeMeth(kvp.Key)
     Else
       addMeth(kvp.Key, kvp.Value)
     End If
   Next

 End Sub


 ''' <summary>
 ''' Returns emptySet when both sources are empty, and a new filtered list when nonNullOnly is set.
 ''' Otherwise it returns the existing key collection when only one source has entries, or a new
 ''' list of variable keys followed by fixed keys, in which a key present in both appears twice.
 ''' </summary>
 Private Shared Function GetItems(Of ItemT, SpecT As Specification) _
  (dict As IReadOnlyDictionary(Of ItemT, SpecT), fixedSet As IReadOnlyDictionary(Of ItemT, SpecT),
   nonNullOnly As Boolean, emptySet As IReadOnlyCollection(Of ItemT)) As IReadOnlyCollection(Of ItemT)

   If IsNullOrEmpty(dict) AndAlso IsNullOrEmpty(fixedSet) Then Return emptySet

   If nonNullOnly Then
     Dim len = If(dict Is Nothing, 0, dict.Count) + If(fixedSet Is Nothing, 0, fixedSet.Count)
     Dim items As New List(Of ItemT)(len)
     If dict IsNot Nothing Then
       For Each kvp In dict
         If Not kvp.Value.IsNull Then items.Add(kvp.Key)
       Next
     End If
     If fixedSet IsNot Nothing Then
       For Each kvp In fixedSet
         If Not kvp.Value.IsNull Then
           items.Add(kvp.Key)
         End If
       Next
     End If
     Return items
   End If

   If IsNullOrEmpty(dict) Then Return fixedSet.Keys
   If IsNullOrEmpty(fixedSet) Then Return dict.Keys

   Dim keys = New List(Of ItemT)(dict.Keys)
   keys.AddRange(fixedSet.Keys)
   Return keys

 End Function

 ''' <summary>
 ''' When only one source has entries, that map itself is returned rather than a copy. When both do,
 ''' a new dictionary is built from the variable map with the fixed entries copied in.
 ''' </summary>
 Private Shared Function GetSelections(Of ItemT, SpecT As Specification) _
  (dict As IReadOnlyDictionary(Of ItemT, SpecT), fixedSet As IReadOnlyDictionary(Of ItemT, SpecT),
   emptySet As IReadOnlyDictionary(Of ItemT, SpecT)) As IReadOnlyDictionary(Of ItemT, SpecT)

   If IsNullOrEmpty(dict) AndAlso IsNullOrEmpty(fixedSet) Then Return emptySet
   If IsNullOrEmpty(dict) Then Return fixedSet
   If IsNullOrEmpty(fixedSet) Then Return dict

   Return Common.Collections.UtilFuncs.CopyTo(fixedSet, New Dictionary(Of ItemT, SpecT)(dict))

 End Function

#End Region


 ''' <summary>
 ''' The graph indexer returns an empty node for an unknown endpoint. ValidateGraphNode then swaps
 ''' in a real node, passing it ByRef, so the edge always receives the node that is actually in the
 ''' graph.
 ''' </summary>
 Private Function GetValidatedGraphNode(g As WaterNetwork.Graph, n As IWaterNode) As WaterNetwork.GNode
   Dim gNode As WaterNetwork.GNode = g(n)
   ValidateGraphNode(g, gNode, n)
   Return gNode
 End Function

 Private Sub ValidateGraphNode(g As WaterNetwork.Graph, ByRef gNode As WaterNetwork.GNode, n As IWaterNode)
   ' Only non-null endpoints that are not members of this realization get a placeholder node,
   ' which is non-null and has no spec.
   If gNode.IsEmpty AndAlso n IsNot Nothing AndAlso Not n.IsNull AndAlso Not ContainsNode(n) Then
     ' if the node does not exist, create it, and add it to the graph, connect it to the graph since only needed topologically
     gNode = New WaterNetwork.GNode(n, INullable.NullStatusEnum.CannotBeNull, Nothing)
     g.Add(gNode)
   End If
 End Sub

 ''' <summary>
 ''' Returns the item itself when it already belongs to forWN; otherwise it clones it for that
 ''' network and resolves the clone's references before returning it.
 ''' </summary>
 Private Shared Function CloneIf(Of T As {IWaterEntity, Entities.Entity})(item As T, forWN As WaterNetwork,
                                                                 Optional copyUID As Boolean = True) As T
   If forWN Is item.WaterNetwork Then Return item

   Dim cln As T = DirectCast(CType(item, IWaterEntity).Clone(forWN, copyUID), T)
   cln.ResolveAllReferences()

   Return cln
 End Function


 ''' <summary>
 ''' Creates the list on first use and writes it back through ByRef, so the caller's field keeps the
 ''' new instance.
 ''' </summary>
 Private Shared Function ValidateList(Of T)(ByRef l As List(Of T), Optional initCap As Integer = 5) As List(Of T)
   If l Is Nothing Then l = New List(Of T)(initCap)
   Return l
 End Function


 ''' <summary>
 ''' Lazily creates a UID-keyed dictionary with capacity 5 and stores it in the caller's field
 ''' through ByRef; every Add method depends on this.
 ''' </summary>
 Private Shared Function ValidateMap(Of KeyT As IUniquelyIdentified, ValT) _
  (ByRef d As Dictionary(Of KeyT, ValT), Optional initCap As Integer = 5) As Dictionary(Of KeyT, ValT)
   If d Is Nothing Then d = New UIDDictionary(Of KeyT, ValT)(initCap)
   Return d
 End Function

 ''' <summary>
 ''' Adds only nodes with a non-null spec that are not already among the path elements.
 ''' </summary>
 Private Sub LoadNodes(Of NodeT As {IWaterNode, IEntity}, SpecT As Specification) _
  (fromNodes As IReadOnlyDictionary(Of NodeT, SpecT), inPthElems As IReadOnlyCollection(Of IEntity),
   intoCol As ICollection(Of IEntity))

   If fromNodes Is Nothing Then Exit Sub

   For Each kvp In fromNodes
     If Not kvp.Value.IsNull AndAlso Not inPthElems.Contains(kvp.Key) Then
       intoCol.Add(kvp.Key)
     End If
   Next
 End Sub

 ''' <summary>
 ''' Searches the keys by reference, whatever their spec; a missing map gives False.
 ''' </summary>
 Private Function ContainsNode(Of NodeT As {Class, IWaterNode, IEntity}, SpecT As Specification) _
  (fromNodes As IReadOnlyDictionary(Of NodeT, SpecT), toFind As IWaterNode) As Boolean

   If fromNodes Is Nothing Then Return False

   For Each kvp In fromNodes
     If kvp.Key Is toFind Then Return True
   Next

   Return False
 End Function


 ''' <summary>
 ''' Every item is added with the given null status and no spec attached.
 ''' </summary>
 Private Shared Sub AddGraphNodes(Of T As IWaterNode)(fromList As IEnumerable(Of T), intoGraph As WaterNetwork.Graph,
                                                      nullStatus As INullable.NullStatusEnum)
   For Each itm In fromList
     intoGraph.Add(New WaterNetwork.GNode(itm, nullStatus, Nothing))
   Next
 End Sub

 ''' <summary>
 ''' Entries with a null spec are skipped, and each added node is non-null and carries its chosen
 ''' spec.
 ''' </summary>
 Private Sub AddSpecifiedGraphNodes(Of T As IWaterNode, SpecT As Specification) _
  (fromNodes As IReadOnlyDictionary(Of T, SpecT), intoGraph As WaterNetwork.Graph)
   If fromNodes Is Nothing Then Exit Sub
   For Each kvp In fromNodes
     If Not kvp.Value.IsNull Then
       intoGraph.Add(New WaterNetwork.GNode(kvp.Key, INullable.NullStatusEnum.CannotBeNull, kvp.Value))
     End If
   Next
 End Sub

End Class
