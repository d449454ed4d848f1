' Models a valve node in a water network that stores an elevation and an operation source node,
' which sets the valve's direction of operation. Both values change through the undo manager,
' which raises the matching Changing, AfterChanging, Changed and Canceled events. Handlers for the
' network's pipe and node add/remove events keep the source node on a connected neighbour. That
' automatic upkeep stops between SuspendSourceNodeManagement and ResumeSourceNodeManagement.
' Serialization and copying keep only the source node's GUID in ResolveData, and
' ResolveAllReferences later searches the network, microgrid buses and design options to turn it
' back into a node. Validation requires a source node and exactly two connected nodes, and
' MakeTechnologyOption builds one suboption per specification.
Imports Common.DataManagement, Common.Collections, Common.Entities, Common.Undoing, Common.Util, Common.Logging, Common.Serialization, Common.Events, Common.Units.Managed

Imports FLog = Common.Logging.UtilFuncs


''' <summary>Represents a valve in a water network.</summary>
<Util.TypeName("water valve")>
Public Class WaterValve
  Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterValveSpec)
  Implements IElevated, IGridComponent

#Region "Private data"

  ''' <summary>
  ''' Shared log entry manager keyed by the ERRS values; the shared constructor registers its
  ''' message prototypes before any instance can log.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterValve), False)
  ''' <summary>
  ''' Passing Type.EmptyTypes picks the parameterless Elevation overload rather than the one indexed
  ''' by an undo pack, so change notifications carry that property.
  ''' </summary>
  Private Shared ReadOnly ELEVATION_PROP As System.Reflection.PropertyInfo = GetType(WaterValve).GetProperty(ELEV_TAG, Type.EmptyTypes)
  ''' <summary>
  ''' Same lookup for OperationSourceNode; the string must match the property name or this handle is
  ''' Nothing.
  ''' </summary>
  Private Shared ReadOnly OP_SRC_NODE_PROP As System.Reflection.PropertyInfo = _
                              GetType(WaterValve).GetProperty("OperationSourceNode", Type.EmptyTypes)

#End Region

#Region "Base Entity Accessors"

  ''' <summary>
  ''' WithEvents lets myDriver_RemovedWaterValveSpecification run whenever the shared driver removes
  ''' a valve specification.
  ''' </summary>
  Protected WithEvents myDriver As Driver = Driver.INSTANCE

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of WaterValve)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' A single Boolean, not a counter: two Suspend calls followed by one Resume turn management back
  ''' on.
  ''' </summary>
  Public Sub SuspendSourceNodeManagement()
    Me._suspendSrcNodeMgmt = True
  End Sub
  Public Sub ResumeSourceNodeManagement()
    Me._suspendSrcNodeMgmt = False
  End Sub

  ''' <summary>
  ''' Runs when the network gains a pipe. If the pipe touches this valve and no source node is set
  ''' yet, the pipe's far end becomes the source. A pump at the far end makes the pump the reference
  ''' for flow direction. If the new pipe then ends at this valve, every other non-pump pipe not
  ''' already starting here is flipped so that it starts at the valve.
  ''' </summary>
  Public Sub OnWaterPipeAddedToOwner(ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe))
    ' While management is suspended, pipe additions leave the source node and the pipe orientation
    ' untouched.
    If Me._suspendSrcNodeMgmt Then Return

    If args.Item.ConnectsTo(Me) Then
      Dim newPipe As WaterPipe = args.Item
      Dim otherNode As IWaterNode = newPipe.OtherNode(Me)
      ' Goes through the undoable setter with the event's pack, so undoing the pipe addition also
      ' undoes this assignment.
      If ((otherNode IsNot Nothing) AndAlso (Me._opDirSrcNode Is Nothing)) Then Me.OperationSourceNode(args.UndoPack) = otherNode
      If TypeOf otherNode Is WaterPump Then
        UtilFuncs.ManageFlowDirection(args.Item, otherNode, args.UndoPack)
        Dim pipes As Common.Collections.IList(Of WaterPipe) = UtilFuncs.FindAllPipes(Me, False)
        ' Worked once from the new pipe's orientation. For example, if the new pipe runs from the
        ' pump to this valve, SecondNode is the valve and the other pipes get switched.
        Dim should_switch As Boolean = newPipe.SecondNode Is Me
        For Each pipe As WaterPipe In pipes
          ' The new pipe was already handled by ManageFlowDirection, and pipes leading to pumps
          ' keep their own orientation.
          If (pipe Is newPipe) OrElse TypeOf pipe.OtherNode(Me) Is WaterPump Then Continue For

          If should_switch Then
            If (pipe.FirstNode IsNot Me) Then
              pipe.SwitchNodes(args.UndoPack)
            End If
          End If
        Next
      Else
        ' For any neighbour that is not a pump, the valve itself is the reference node for the new
        ' pipe's flow direction.
        UtilFuncs.ManageFlowDirection(args.Item, Me, args.UndoPack)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Runs when the network loses a pipe. If the source node is no longer reachable,
  ''' VerifySourceNode fills an empty source first. Then, if the removed pipe touched this valve,
  ''' the source moves to a neighbour other than the old source through the undoable setter. That
  ''' can be Nothing when no other pipe remains.
  ''' </summary>
  Public Sub OnWaterPipeRemovedFromOwner(ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe))
    If Me._suspendSrcNodeMgmt Then Return

    If Not Me.IsConnectedTo(Me._opDirSrcNode) Then
      Me.VerifySourceNode()
    End If
    If args.Item.ConnectsTo(Me) AndAlso (Not Me.IsConnectedTo(Me._opDirSrcNode)) Then Me.OperationSourceNode(args.UndoPack) = Me.OtherNode(Me._opDirSrcNode)
  End Sub

  ''' <summary>
  ''' Shows elevation in the "Basic Properties" group with the "#,##0.##" format, labelled in the
  ''' network's current length unit.
  ''' </summary>
  Public Overrides Sub LoadPropertyEntries( _
      ByVal pe As PropertyEntry, Optional ByVal sr As SiteRealization = Nothing)
    MyBase.LoadPropertyEntries(pe, sr)
    pe.AddSubProperty(ELEV_TAG, Me._elevation, "Basic Properties", "", _
                      PropertyEntry.MakeStyle("", "#,##0.##", Me.ElevationUnits))
  End Sub

  Public Overrides Function GetChosenSpecification( _
      ByVal fromSR As SiteRealization) As WaterValveSpec
    Return Nothing
  End Function

#End Region 'Base Entity Accessors

#Region "Specification Requirements Nullifyer Implementation"

  ''' <summary>
  ''' Two connections, matching the exactly-two-nodes rule that CheckNumberOfConnections enforces.
  ''' </summary>
  Public Overrides ReadOnly Property MinConnections() As Integer
    Get
      Return 2
    End Get
  End Property

  ''' <summary>
  ''' Used as the fallback specification, for example when the driver removes the current baseline
  ''' specification.
  ''' </summary>
  Public Overrides ReadOnly Property NullSpecification() As Specification
    Get
      Return Driver.INSTANCE.NullWaterValveSpec
    End Get
  End Property

  ''' <summary>
  ''' All valve specifications come from the shared driver; ResolveAllReferences resolves against
  ''' the same list.
  ''' </summary>
  Public Overrides ReadOnly Property AllSpecifications() As Generic.IEnumerable(Of Specification)
    Get
      Return Driver.INSTANCE.WaterValveSpecifications
    End Get
  End Property

#End Region 'Specification Requirements Nullifyer Implementation

#Region "Elevation Accessors"

  ''' <summary>
  ''' Raw stored value in the network's unit system. Only ResetElevation, Deserialize and the copy
  ''' constructor write it directly, so those writes raise no change events.
  ''' </summary>
  Protected _elevation As Double = 0

  <Undoable()> _
  Public Property Elevation() As Double Implements IElevated.Elevation
    Get
      Return Me._elevation
    End Get
    Set(ByVal value As Double)
      ' Without a caller's pack, a fresh UndoPack is created: the change still raises events, but
      ' its reversal is not added to any existing pack.
      Me.Elevation(New UndoPack("")) = value
    End Set
  End Property

  ''' <summary>Sets the elevation, tracking meta-data and undo
  ''' data along the way.</summary>
  ''' <param name="undos">The <see cref="IUndoPack">undo pack</see>
  ''' to which reverse actions for this change should be added.</param>
  ''' <value>The new value to assign to the 
  ''' element.</value> 
  Public WriteOnly Property Elevation(ByVal undos As IUndoPack) As Double Implements IElevated.Elevation
    Set(ByVal value As Double)
      ' Hands the old and new values, the raw writer ResetElevation, the four elevation events,
      ' RaisePropertyChanged, the reflection handle and a readable description to the undo
      ' manager, which records the reversal in undos.
      Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValve, _
                                                   IElevated, _
                                                   Double)(Me, _
                                                           Me, _
                                                           ELEV_TAG, _
                                                           Me._elevation, _
                                                           value, _
                                                           AddressOf Me.ResetElevation, _
                                                           Me.ChangingElevationEvent, _
                                                           Me.AfterChangingElevationEvent, _
                                                           Me.ChangedElevationEvent, _
                                                           Me.ChangeElevationCanceledEvent, _
                                                           AddressOf Me.RaisePropertyChanged, _
                                                           ELEVATION_PROP, _
                                                           "elevation change", _
                                                           Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(ELEV_TAG, Me, _
                                                                                             Me._elevation, value), _
                                                           undos)
    End Set
  End Property

  Public Shared ReadOnly Property ElevationDescription() As String
    Get
      ' Display text is looked up by type and the "Elevation" tag.
      Return UtilFuncs.GetDisplayValue(GetType(WaterValve), ELEV_TAG)
    End Get
  End Property

  Public Overridable Function CheckElevation(Optional ByVal errLog As Log = Nothing) As Log Implements IElevated.CheckElevation
    ' Makes no elevation-specific checks; it only passes the log through ValidateLog.
    Return ValidateLog(errLog)
  End Function

#Region "Dynamic Unit Getters"

  ''' <summary>Gets the base units of the elevation property.</summary>
  ''' <value>The <see cref="Unit">units</see> of 
  ''' height on this 
  ''' <see cref="WaterValve">valve</see>.</value>
  ''' <remarks>These units are derived from the containing water network.</remarks>
  Public ReadOnly Property ElevationUnits As Unit Implements IElevated.ElevationUnits
    Get
      ' Units follow the owning network's unit system. Switching systems changes the reported unit
      ' but not the stored number, which is why ConvertAllUnits must rewrite the value.
      Return WaterValve.ElevationUnits(Me.myWaterNet.UnitSystem)
    End Get
  End Property
  ''' <summary>Gets the base units of the elevation property in the given unit system.</summary>
  ''' <param name="fromSys">The unit system
  ''' whose units for this property shall be retrieved.</param>
  ''' <value>The <see cref="Unit">units</see> of height on this
  ''' valve in the given unit system.</value>
  Public Shared ReadOnly Property ElevationUnits(ByVal fromSys As Common.Units.Managed.System) As Unit
    Get
      ' Elevation is a length, so any unit system maps it to its Length unit.
      Return fromSys.Length
    End Get
  End Property

#End Region 'Dynamic Unit Getters

#Region "Unit System Converters"

  Public Function ConvertElevation(ByVal toSys As Common.Units.Managed.System) As Double Implements IElevated.ConvertElevation
    ' Converts from the network's current system to toSys.
    Return ConvertElevation(Me.myWaterNet.UnitSystem, toSys)
  End Function
  Public Function ConvertElevation(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System) As Double Implements IElevated.ConvertElevation
    Return ConvertElevationValue(Me.Elevation, fromSys, toSys)
  End Function
  Public Shared Function ConvertElevationValue(ByVal value As Double, _
                                               ByVal fromSys As Common.Units.Managed.System, _
                                               ByVal toSys As Common.Units.Managed.System) As Double
    ' The selector lambda lets the shared converter ask for the length unit of both the source and
    ' the target system.
    Return UtilFuncs.ConvertValue(value, fromSys, toSys, _
                                  Function(sys As Common.Units.Managed.System) WaterValve.ElevationUnits(sys), 6)
  End Function

#End Region 'Unit System Converters

  Public Overridable Function CheckNumberOfConnections(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Counts distinct connected nodes. For example, three neighbours log TOO_MANY_CONNECTIONS, one
    ' or zero log TOO_FEW_CONNECTIONS, and exactly two log nothing.
    Dim connSet As Common.Collections.ICollection(Of IWaterNode) = UtilFuncs.FindAllConnectedNodes(Me, Nothing, True)
    If (connSet.Count > 2) Then
      LOGENTMGR.AddEntryIf(ERRS.TOO_MANY_CONNECTIONS, errLog, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()))
    End If
    If (connSet.Count < 2) Then
      LOGENTMGR.AddEntryIf(ERRS.TOO_FEW_CONNECTIONS, errLog, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' Base checks run first, then the source node check, then the connection count, all collected
    ' into the same log.
    errLog = MyBase.VerifyUsability(errLog)
    Me.CheckOperationSourceNode(errLog)
    Me.CheckNumberOfConnections(errLog)
    Return errLog
  End Function

#Region "Specifications Management"

  Private Sub myDriver_RemovedWaterValveSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValveSpec)) Handles myDriver.RemovedWaterValveSpecification
    ' Drops the removed specification and, if it was the baseline, falls back to the null
    ' specification. Both steps use the event's undo pack, so undoing the removal restores them.
    Me.Specifications.Remove(args.Item, args.UndoPack)
    If (Me.BaselineSpecification Is args.Item) Then Me.BaselineSpecification(args.UndoPack) = Driver.INSTANCE.NullWaterValveSpec
  End Sub

  ''' <summary>
  ''' Finds the node at the other end of the given pipes.
  ''' </summary>
  ''' <param name="otherThan">
  ''' The node to exclude from results if it corresponds 
  ''' to a connection.
  ''' </param>
  ''' <param name="inPipes">The pipes in which to find a 
  ''' connected node.</param>
  ''' <returns>Returns the connected node (or valve), not
  ''' otherThan.</returns>
  Private Function OtherPipeNode(ByVal otherThan As IWaterNode, _
                                 ByVal inPipes As Generic.IEnumerable(Of WaterPipe)) As IWaterNode
    ' Returns the first far end, in pipe order, that is neither otherThan nor Nothing. For
    ' example, with pipes to A then B, otherThan A gives B and otherThan Nothing gives A. Returns
    ' Nothing if no pipe qualifies.
    Dim otherNode As IWaterNode
    For Each pipe As WaterPipe In inPipes
      otherNode = pipe.OtherNode(Me)
      If (otherNode IsNot otherThan) AndAlso _
         (otherNode IsNot Nothing) Then Return otherNode
    Next

    Return Nothing
  End Function

#End Region 'Specifications Management

#Region "Complex Options"

  Public Overridable ReadOnly Property IsInComplexOption As Boolean Implements IGridComponent.IsInComplexOption
    Get
      ' Membership means a complex option containing this valve was found.
      Return Me.ComplexOption IsNot Nothing
    End Get
  End Property

  Public Overridable ReadOnly Property ComplexOption As IComplexOption Implements IGridComponent.ComplexOption
    Get
      ' Searches the Valves collection of each design option for this valve.
      Return UtilFuncs.FindWaterEntityComplexOption(Of WaterValve)(Me, Function(wndo As WaterNetworkDesignOption) wndo.Valves)
    End Get
  End Property

#End Region 'Complex Options

  Public Overrides ReadOnly Property ControlAttributes As Generic.IEnumerable(Of WaterControlAttribute)
    Get
      ' Shared array built once in the shared constructor: FLOW, STATUS and SETTING.
      Return ATTRIBUTES
    End Get
  End Property

  Public Overrides ReadOnly Property WNTRTypeName As String
    Get
      Return "Valve"
    End Get
  End Property

#Region "Cloning Interfaces"

  ''' <summary>
  ''' Adds the valve to the network's valves, renamed if its name is taken there.
  ''' </summary>
  Public Overrides Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing)
    ' StringID is replaced before the add, so the Valves collection receives the unique name.
    StringID = GenerateTempName(Of WaterValve)(StringID, 1, into.Valves, True, False)
    into.Valves.Add(Me, undos)
  End Sub

  ''' <summary>
  ''' A valve belongs to a water network, so it cannot be installed into a site directly.
  ''' </summary>
  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    Throw New Common.Exceptions.ApplicationError("A water valve cannot be installed into a site without a water network.")
  End Sub

  Public Overrides Function Clone(ByVal forWN As WaterNetwork, Optional ByVal copyUID As Boolean = False) As IWaterEntity
    ' The clone keeps only the source node's GUID; it points at a node only after
    ' ResolveAllReferences runs in the target network.
    Return New WaterValve(Me, forWN, copyUID)
  End Function

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New WaterValve(Me, copyUID)
  End Function

#End Region ' Cloning Interfaces

  Public Overrides Function MakeTechnologyOption() As ModelTechnologyOption
    ' With fewer than two specifications there is no choice to model, so no option is built. For
    ' example, a single specification returns Nothing.
    If (Me.Specifications.Count < 2) Then Return Nothing

    Dim toRet As New WaterValveOption(Me.myWaterNet, Me)

    ' The option is conditioned before the suboptions are added.
    UtilFuncs.ConditionTechnologyOption(toRet)
    Me.MakeAllSuboptions(toRet)

    Return toRet
  End Function

#Region "Normalization"

  ''' <summary>Performs an operation forcing maximum connectivity
  ''' among water pipes that share common water nodes.</summary>
  ''' <param name="undos">Optional undo record-keeper.</param>
  Public Sub NormalizePipes(Optional ByVal undos As IUndoPack = Nothing)
    UtilFuncs.NormalizePipes(Me, undos)
  End Sub

  ''' <summary>Performs an operation forcing maximum connectivity
  ''' among water pipes that share common water nodes.
  ''' Note: a new pipe will be added to the water network.</summary>
  ''' <param name="newPipeHint">A hint about the maximum 
  ''' connecting pipe after the node has been added to the
  ''' model.</param>
  ''' <param name="undos">Optional undo record-keeper.</param>
  Public Sub NormalizePipes(ByVal newPipeHint As WaterPipe, Optional ByVal undos As IUndoPack = Nothing)
    UtilFuncs.NormalizePipes(Me, newPipeHint, undos)
  End Sub

#End Region ' Normalization

#Region "Other Node Discovery"

  ''' <summary>Gets other node to which this node is connected, not
  ''' the one given by <paramref name="otherThan" />
  ''' Avoids returning <paramref name="otherThan" />, which makes it
  ''' possible to cross valves, dropping the idea that valves ONLY
  ''' connect to pipes...</summary>
  ''' <param name="otherThan">The node to exclude from results
  ''' if it corresponds to a connection.</param>
  ''' <value>Returns the connected node, not otherThan.</value>
  Public ReadOnly Property OtherNode(ByVal otherThan As IWaterNode) As IWaterNode
    Get
      ' OtherNode(Nothing) yields the first connected neighbour, which the handlers and reference
      ' resolution use as the default source node.
      Dim pipes As Common.Collections.IList(Of WaterPipe) = UtilFuncs.FindAllPipes(Me, True)
      Return Me.OtherPipeNode(otherThan, pipes)
    End Get
  End Property

#End Region ' Other Node Discovery

#Region "Flow Direction Control"

  Public Sub SwitchFlowDirection(Optional ByVal undos As IUndoPack = Nothing)
    UtilFuncs.SwitchFlowDirection(Me, undos)
  End Sub

#End Region ' Flow Direction Control

  Public Overrides Sub ConvertAllUnits(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System, Optional ByVal undos As IUndoPack = Nothing)
    ' Elevation is the only unit-bearing value; the converted number is written through the
    ' undoable setter so the change can be reversed with undos.
    Me.Elevation(undos) = Me.ConvertElevation(fromSys, toSys)
  End Sub

#End Region 'Elevation Accessors

#Region "Simulation Management"

  ''' <summary>
  ''' Looks up a node by GUID. On a hit it clears the caller's id to Guid.Empty, which callers use
  ''' as the found signal. On an empty id or a miss it returns Nothing and leaves id unchanged.
  ''' </summary>
  Private Function FindNode(ByRef id As Guid) As IWaterNode
    If (id = Guid.Empty) Then Return Nothing
    Dim nets As WaterNetwork = Me.myWaterNet
    ' The network may map the stored ID to a current one; each typed search below uses the mapped
    ' ID.
    Dim resID As Guid = nets.ResolveID(id)

    ' Search order: network pumps, microgrid bus load sections, tanks, valves, reservoirs,
    ' junctions, then the same five node sets in each design option. The first match wins.
    Dim cand As IWaterNode = Me.FindNode(Of WaterPump)(resID, nets.Pumps)
    ' The generic overload clears resID only on a hit, so an empty resID here means cand was
    ' found.
    If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

    Dim loadSect As ILoadSection = Nothing
    For Each mgrid As Microgrid In Me.Site.Microgrids
      For Each mgBus As Bus In mgrid.Busses
        ' Load sections are matched with each bus's own mapping of the original id, not with
        ' resID, and a hit is returned cast to WaterPump.
        If mgBus.LoadSections.TryGetItem(mgBus.ResolveID(id), loadSect) Then
          id = Guid.Empty : Return CType(loadSect, WaterPump)
        End If
      Next
    Next

    cand = Me.FindNode(Of WaterStorageTank)(resID, nets.Tanks)
    If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

    cand = Me.FindNode(Of WaterValve)(resID, nets.Valves)
    If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

    cand = Me.FindNode(Of WaterReservoir)(resID, nets.Reservoirs)
    If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

    cand = Me.FindNode(Of WaterJunction)(resID, nets.Junctions)
    If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

    For Each design As WaterNetworkDesignOption In nets.DesignOptions
      cand = Me.FindNode(Of WaterPump)(resID, design.Pumps)
      If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

      cand = Me.FindNode(Of WaterStorageTank)(resID, design.Tanks)
      If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

      cand = Me.FindNode(Of WaterValve)(resID, design.Valves)
      If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

      cand = Me.FindNode(Of WaterReservoir)(resID, design.Reservoirs)
      If (resID = Guid.Empty) Then id = Guid.Empty : Return cand

      cand = Me.FindNode(Of WaterJunction)(resID, design.Junctions)
      If (resID = Guid.Empty) Then id = Guid.Empty : Return cand
    Next

    Return Nothing
  End Function
  ''' <summary>
  ''' Returns Nothing for an empty id or a miss. On a hit it clears the caller's id so the caller
  ''' can tell a match from an absent entry.
  ''' </summary>
  Private Function FindNode(Of NodeT As IWaterNode)(ByRef id As Guid, ByVal inSet As IReadOnlyKeyedCollection(Of Guid, NodeT)) As NodeT
    If (id = Guid.Empty) Then Return Nothing
    Dim cand As NodeT = Nothing
    If Not inSet.TryGetItem(id, cand) Then Return Nothing
    id = Guid.Empty
    Return cand
  End Function

#End Region ' Simulation Management

#Region "Serialization of Output"

  Public Overrides Function Serialize(ByVal typeTag As Object, _
                                      ByVal into As IOutputArchiveNode, _
                                      ByVal forAppVersion As Version, _
                                      Optional ByVal errLog As Log = Nothing) As Log
    ' Base data is written first; elevation and the source GUID follow under their tags.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddDouble(ELEV_TAG, Me._elevation)
    ' A missing source node is written as Guid.Empty, which reads back as "no node assigned".
    into.AddGuid(OP_DIR_SRC_TAG, If(Me._opDirSrcNode Is Nothing, Guid.Empty, Me._opDirSrcNode.GUID))

    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, _
                                        ByVal from As IInputArchiveNode, _
                                        ByVal forAppVersion As Version, _
                                        Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' A missing elevation entry reads as 0.0.
    Me._elevation = ExtractDouble(from, ELEV_TAG, _
                                  0.0R, errLog, _
                                  Me.StringID, "")
    ' Only the GUID is kept here; it becomes a node later, in ResolveAllReferences.
    Me._resDat = New ResolveData() With _
                 {.SrcNodeID = ExtractGuid(from, OP_DIR_SRC_TAG, _
                                           Guid.Empty, errLog, _
                                           Me.StringID, "No node assigned")}

    Return errLog
  End Function

  ''' <summary>
  ''' Pending source node GUID from Deserialize or the copy constructor; Nothing once resolved or
  ''' when nothing is pending.
  ''' </summary>
  Private _resDat As ResolveData = Nothing

  Private Class ResolveData

    Public Property SrcNodeID As Guid

  End Class

  ''' <summary>
  ''' Resolves base references and specifications, then the pending source node.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    Me.ResolveSpecificationReferences(Driver.INSTANCE.WaterValveSpecifications)
    If (Me._resDat IsNot Nothing) Then
      ' FindNode clears SrcNodeID on a match. The field is written directly, bypassing undo and
      ' events.
      Me._opDirSrcNode = Me.FindNode(Me._resDat.SrcNodeID)

      ' _resDat is dropped only when the ID is now empty, meaning it was found or never set. An
      ' unresolved GUID keeps _resDat, so a later call searches again.
      If (Me._resDat.SrcNodeID = Guid.Empty) Then Me._resDat = Nothing
      ' Falls back to the first connected neighbour. For example, a saved GUID missing from the
      ' network still leaves the valve with a source node if it has any pipe.
      If (Me._opDirSrcNode Is Nothing) Then Me._opDirSrcNode = Me.OtherNode(Nothing)
    End If
  End Sub

#End Region ' Serialization of Output

#Region "Constants"

  ''' <summary>
  ''' ELEV_TAG is both the archive key and the reflection property name, so it must stay
  ''' "Elevation". Changing either tag stops existing archives from reading back.
  ''' </summary>
  Private Const ELEV_TAG As String = "Elevation"
  Private Const OP_DIR_SRC_TAG As String = "OpDirSrcTag"

  Private Shared ReadOnly ATTRIBUTES As WaterControlAttribute()
  ''' <summary>
  ''' Registers one message prototype per ERRS value; {0} receives the valve's type and ID string,
  ''' capitalised by FirstCharUpper.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NO_SOURCE_NODE) = FLog.MakePrototype(LogCategories.Error, _
                                                                   "A source node defining direction of operation has not been assigned for {0}.", _
                                                                   "Direction of operation for a water valve is defined by assigning a source node.  This must be in place in order to perform a hydraulics analysis.  Operation means different things for different valve types.  It could be flow direction, direction of pressure reduction, etc.", _
                                                                   New String() {})
    LOGENTMGR.Prototype(ERRS.TOO_MANY_CONNECTIONS) = FLog.MakePrototype(LogCategories.Error, _
                                                                         "{0} is connected to more than two nodes.", _
                                                                         "A water valve must be connected to exactly two nodes in order to perform a hydraulics analysis.", _
                                                                         New String() {})
    LOGENTMGR.Prototype(ERRS.TOO_FEW_CONNECTIONS) = FLog.MakePrototype(LogCategories.Error, _
                                                                        "{0} is connected to fewer than two nodes.", _
                                                                        "A water valve must be connected to exactly two nodes in order to perform a hydraulics analysis.", _
                                                                        New String() {})
    LOGENTMGR.AssertEntityType(GetType(WaterValve))
    ' Control attributes for this valve: FLOW and SETTING as Double, STATUS as a link status
    ' value.
    ATTRIBUTES = New WaterControlAttribute() {New WaterControlAttribute("FLOW", GetType(Double)),
                                              New WaterControlAttribute("STATUS", GetType(WNTRSettings.LinkStatusEnum)),
                                              New WaterControlAttribute("SETTING", GetType(Double))}
  End Sub

#End Region

#Region "Direct Replication Constructor"

  Public Sub New(ByVal wn As WaterNetwork)
    ' A valve created this way starts with an empty name.
    Me.New(wn, String.Empty)
  End Sub
  Public Sub New(ByVal wn As WaterNetwork, ByVal name As String)
    MyBase.New(wn, name)
  End Sub
  Public Sub New(ByVal copy As WaterValve, Optional ByVal copyUID As Boolean = False)
    ' Copying without a target network keeps the copy in the source valve's own network.
    Me.New(copy, copy.WaterNetwork, copyUID)
  End Sub
  Public Sub New(ByVal copy As WaterValve, ByVal forWN As WaterNetwork, _
                 Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forWN, copyUID)
    Me._elevation = copy._elevation
    ' Takes only the source node's GUID; the node object is not shared, and resolution happens
    ' within the clone's network.
    Me._resDat = New ResolveData() With {.SrcNodeID = If(copy._opDirSrcNode Is Nothing, Guid.Empty, copy._opDirSrcNode.GUID)}
  End Sub

#End Region 'Direct Replication Constructor

#Region "Network Change Handlers"

  Private Sub myWaterNet_AddedWaterPipe(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe)) Handles myWaterNet.AddedWaterPipe
    ' Network pipe events are forwarded so the source node and pipe orientation follow topology
    ' changes.
    Me.OnWaterPipeAddedToOwner(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterPipe(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPipe)) Handles myWaterNet.RemovedWaterPipe
    Me.OnWaterPipeRemovedFromOwner(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterJunction(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles myWaterNet.RemovedWaterJunction
    ' Removal and addition events for each node type below all route into the same two handlers.
    Me.OnNetworkRemovedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_AddedWaterJunction(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles myWaterNet.AddedWaterJunction
    Me.OnNetworkAddedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_RemovedWaterValve(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve)) Handles myWaterNet.RemovedWaterValve
    Me.OnNetworkRemovedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_AddedWaterValve(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValve)) Handles myWaterNet.AddedWaterValve
    Me.OnNetworkAddedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_RemovedWaterReservoir(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir)) Handles myWaterNet.RemovedWaterReservoir
    Me.OnNetworkRemovedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_AddedWaterReservoir(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterReservoir)) Handles myWaterNet.AddedWaterReservoir
    Me.OnNetworkAddedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_RemovedWaterPump(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump)) Handles myWaterNet.RemovedWaterPump
    Me.OnNetworkRemovedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_AddedWaterPump(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterPump)) Handles myWaterNet.AddedWaterPump
    Me.OnNetworkAddedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_RemovedWaterTank(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles myWaterNet.RemovedWaterStorageTank
    Me.OnNetworkRemovedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_AddedWaterStorageTank(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles myWaterNet.AddedWaterStorageTank
    Me.OnNetworkAddedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub OnNetworkRemovedNode(ByVal removed As IWaterNode, ByVal undos As IUndoPack)
    ' Only a removed node that is the current source triggers reassignment, to the first remaining
    ' neighbour, which may be Nothing. The event's undo pack is used.
    If (Not Me._suspendSrcNodeMgmt) AndAlso (Me._opDirSrcNode Is removed) Then
      Me.OperationSourceNode(undos) = Me.OtherNode(Nothing)
    End If
  End Sub

  Private Sub OnNetworkAddedNode(ByVal added As IWaterNode, ByVal undos As IUndoPack)
    ' Adopts the added node only when management is active, a source is set, that source is no
    ' longer connected, and the added node is connected. An empty source is filled by the
    ' pipe-added handler instead.
    If (Not Me._suspendSrcNodeMgmt) AndAlso (Me._opDirSrcNode IsNot Nothing) AndAlso _
       (Not Me.IsConnectedTo(Me.OperationSourceNode)) AndAlso Me.IsConnectedTo(added) Then
      Me.OperationSourceNode(undos) = added
    End If
  End Sub

#End Region 'Network Change Handlers

#Region "Directionality Control"
  ' Note: directionality is arbitrarily defined between the valve and 
  '       its other connected node.

#Region "Flow Control"
  ' Note: flow is controlled via the OperationSourceNode

#Region "Fields"

  ''' <summary>
  ''' Node defining the direction of operation. ResetOperationSourceNode, VerifySourceNode and
  ''' ResolveAllReferences write it directly, without raising events.
  ''' </summary>
  Private _opDirSrcNode As IWaterNode

  ''' <summary>
  ''' Handed to the undo manager by the OperationSourceNode setter.
  ''' </summary>
  Public Event ChangingOperationSourceNode As Common.Events.UtilFuncs.EventHandler(Of WaterValve, ModifyingValueEventArgs(Of IWaterNode))
  Public Event AfterChangingOperationSourceNode As Common.Events.UtilFuncs.EventHandler(Of WaterValve, ModifyingValueEventArgs(Of IWaterNode))
  Public Event ChangedOperationSourceNode As Common.Events.UtilFuncs.EventHandler(Of WaterValve, ModifiedValueWithUndoEventArgs(Of IWaterNode))
  Public Event ChangeOperationSourceNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterValve, ModifyValueCanceledEventArgs(Of IWaterNode))

  ''' <summary>Gets/sets the node which is the source of the direction.</summary>
  ''' <remarks>Alias for the flow from Me into <see cref="OtherNode" />, from
  ''' the <see cref="IWaterNode">nodes</see> at the ends of the associated 
  ''' <see cref="WaterValve">valve</see>.</remarks>
  <EventAffiliatedValue()> _
  Public Property OperationSourceNode() As IWaterNode
    Get
      Return Me._opDirSrcNode
    End Get
    Set(value As IWaterNode)
      ' A fresh UndoPack keeps the change undoable and evented without adding to any caller's
      ' pack.
      Me.OperationSourceNode(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>Sets the value for this
  ''' <see cref="WaterValve">valve</see>'s operation source <see cref="IWaterNode">
  ''' node</see> with full support for undo.</summary>
  ''' <param name="undos">The <see cref="IUndoPack">undo pack</see>
  ''' to which reverse actions for this change should be added to 
  ''' provide full support for undo.</param>
  ''' <value>The new value to assign to the 
  ''' element.</value>
  Public WriteOnly Property OperationSourceNode(ByVal undos As IUndoPack) As IWaterNode
    Set(ByVal value As IWaterNode)
      ' Delegates to the undo manager with ResetOperationSourceNode as the raw writer. The setter
      ' itself does not check that the node is connected to this valve.
      Me.UndoManager.ExecuteUndoablePropertyChange(Of WaterValve, _
                                                   WaterValve, _
                                                   IWaterNode)(Me, _
                                                               Me, _
                                                               "OperationSourceNode", _
                                                               Me._opDirSrcNode, _
                                                               value, _
                                                               AddressOf Me.ResetOperationSourceNode, _
                                                               Me.ChangingOperationSourceNodeEvent, _
                                                               Me.AfterChangingOperationSourceNodeEvent, _
                                                               Me.ChangedOperationSourceNodeEvent, _
                                                               Me.ChangeOperationSourceNodeCanceledEvent, _
                                                               AddressOf Me.RaisePropertyChanged, _
                                                               OP_SRC_NODE_PROP, _
                                                               "operation source node", _
                                                               Common.Entities.UtilFuncs.BuildChangeDescription(Of IWaterNode)("Operation Source Node", Me, _
                                                                                                     Me._opDirSrcNode, value), _
                                                               undos)
    End Set
  End Property

  Public Shared ReadOnly Property OperationSourceNodeDescription() As String
    Get
      ' Display text is looked up under the "OperationSourceNodeDescription" key.
      Return UtilFuncs.GetDisplayValue(GetType(WaterValve), "OperationSourceNodeDescription")
    End Get
  End Property

  Public Overridable Function CheckOperationSourceNode(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Only a missing source node is logged; whether the node is connected is not checked here.
    If (Me.OperationSourceNode Is Nothing) Then
      LOGENTMGR.AddEntryIf(ERRS.NO_SOURCE_NODE, errLog, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString()))
    End If
    Return errLog
  End Function

  Protected Sub ResetOperationSourceNode(ByVal newOpSrcDir As IWaterNode)
    ' Raw writer used by the undo manager to apply and reverse changes; it raises no events.
    Me._opDirSrcNode = newOpSrcDir
  End Sub

#End Region ' Fields

#End Region ' Flow Control

#End Region ' Directionality Control

  ''' <summary>
  ''' Keys for the LOGENTMGR prototypes registered in the shared constructor.
  ''' </summary>
  Private Enum ERRS As Integer
    NO_SOURCE_NODE = 0
    TOO_MANY_CONNECTIONS = 1
    TOO_FEW_CONNECTIONS = 2
  End Enum

#Region "Connectivity Checkers"

  Private Sub VerifySourceNode()
    If Me._suspendSrcNodeMgmt Then Return

    ' An empty source is filled with the first neighbour by writing the field directly, so the
    ' assignment has no undo record and raises no change events.
    If (Me.OperationSourceNode Is Nothing) Then
      Me._opDirSrcNode = Me.OtherNode(Nothing)
    Else
      Dim connSet As Common.Collections.IList(Of WaterPipe) = UtilFuncs.FindAllPipes(Me, False)
      For Each pipe As WaterPipe In connSet
        If Not pipe.ConnectsTo(Me.OperationSourceNode) Then Continue For
        Return
      Next
    End If
  End Sub

  Private ReadOnly Property IsConnectedTo(ByVal toNode As IWaterNode) As Boolean
    Get
      ' True when at least one pipe joins this valve to toNode.
      Return UtilFuncs.FindAllPipes(Me, toNode).Count > 0
    End Get
  End Property

#End Region 'Connectivity Checkers

  ''' <summary>
  ''' Shared by every automatic source node update; set and cleared only through Suspend and Resume.
  ''' </summary>
  Private _suspendSrcNodeMgmt As Boolean = False

#Region "Technology Generator Functions"

  Private Sub MakeAllSuboptions(ByVal into As WaterValveOption)
    If into Is Nothing Then Return
    ' One suboption per specification, in the order of Specifications.
    For Each valveSpecInst As WaterValveSpec In Me.Specifications
      Me.MakeSuboption(valveSpecInst, into)
    Next
  End Sub

  Private Sub MakeSuboption(ByVal forSpec As WaterValveSpec, ByVal into As WaterValveOption)
    If into Is Nothing Then Return
    ' Each suboption is tied to the option, the valve's network and one specification.
    into.ModelSuboptions.Add(New WaterValveSpecSuboption(into, Me.myWaterNet, forSpec))
  End Sub

#End Region 'Technology Generator Functions

#Region "IGridComponent"

  ''' <summary>
  ''' Handed to the undo manager by the Elevation setter, which raises them around each elevation
  ''' change.
  ''' </summary>
  Public Event ChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) Implements IElevated.ChangingElevation
  Public Event AfterChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) Implements IElevated.AfterChangingElevation
  Public Event ChangedElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifiedValueWithUndoEventArgs(Of Double)) Implements IElevated.ChangedElevation
  Public Event ChangeElevationCanceled As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyValueCanceledEventArgs(Of Double)) Implements IElevated.ChangeElevationCanceled

  Protected Sub ResetElevation(ByVal newElev As Double)
    ' Raw writer used by the undo manager to apply and reverse elevation changes; it raises no
    ' events.
    Me._elevation = newElev
  End Sub

#End Region 'IGridComponent

End Class ' WaterValve
