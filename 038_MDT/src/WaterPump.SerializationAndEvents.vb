' Gives the water pump value equality, archive reading and writing, deferred reference resolution
' and forwarding of its load-data list events. Serialize writes the scalar settings, the GUIDs of
' the microgrid and water source node, and the load configurations. Deserialize reads the settings
' back but only parks the two GUIDs in _resDat; ResolveAllReferences later turns them into objects
' through FindNode, which searches the water network, the site's load sections and the design
' options. Each change to myLoadConfigs is vetted, re-raised under pump-level event names with
' copied arguments, and, once done, wrapped in an undo pack.
Imports Common
Imports Common.Entities
Imports Common.Collections
Imports Common.Identified
Imports Common.Data
Imports Common.Undoing
Imports Common.Events
Imports Common.Time
Imports Common.Serialization
Imports Common.Databinding
Imports Common.Util
Imports Common.Logging
Imports Common.LoggingStatics
Imports System.Numerics

''' <summary>
''' A paritial class integrating the water pump.
''' </summary>
Partial Public Class WaterPump
  Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
  Implements ILoadSection, IElevated

#Region "Public Methods"

#Region "Equality and Comparison"

  ''' <exclude></exclude>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    ' Compares the base entity state first, then the load configurations and water source node
    ' through idMap so that mapped GUIDs count as the same, then the eight scalar settings; the
    ' first mismatch returns False.
    If other Is Me Then Return True
    'this conditions is about comparing by value and that stops at the Entity level
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim wp = TryCast(other, WaterPump)
    ' An other that is not a WaterPump is unequal.
    If wp Is Nothing Then Return False
    ' Load configurations are compared item by item through idMap.
    If Not Common.Entities.UtilFuncs.ItemListEquality(Of LoadDataWithTier,
                            LoadDataWithTier)(wp.myLoadConfigs,
                                              Me.myLoadConfigs,
                                              idMap, True) Then Return False
    ' The source node may be Nothing on either side, which EqualsMaybeNull allows for; the TryCast
    ' to IEntity lets the comparison go through idMap.
    If Not Common.Entities.UtilFuncs.EqualsMaybeNull(Of IEntity, IEntity)(TryCast(wp._wtrSrcNode, IEntity),
                                                TryCast(Me._wtrSrcNode, IEntity),
                                                idMap) Then Return False
    Return wp._interval = _interval AndAlso wp._intervalUnits = _intervalUnits AndAlso
        wp._period = _period AndAlso wp._periodUnits = _periodUnits AndAlso
        wp._startDay = _startDay AndAlso wp._elevation = _elevation AndAlso
        wp._priority = _priority AndAlso wp._initStatus = _initStatus
  End Function

  ''' <exclude></exclude>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    ' Runs the same checks as Equals, but list items go through NonGUIDComparer and the source
    ' node through UniquelyIdentifiedComparer instead of an idMap.
    If other Is Me Then Return True
    'these conditions is about comparing by value and that stops at the Entity level
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim wp = TryCast(other, WaterPump)
    If wp Is Nothing Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of LoadDataWithTier,
                            LoadDataWithTier)(wp.myLoadConfigs,
                                              Me.myLoadConfigs,
                                              IUniquelyIdentified.NonGUIDComparer(Of LoadDataWithTier).INSTANCE) _
      Then Return False
    If Not Common.Util.UtilFuncs.EqualsMaybeNull(Of IEntity,
                           IEntity)(TryCast(wp._wtrSrcNode, IEntity),
                                    TryCast(Me._wtrSrcNode, IEntity),
                                    UniquelyIdentifiedComparer(Of IEntity).INSTANCE) Then Return False
    Return wp._interval = _interval AndAlso wp._intervalUnits = _intervalUnits AndAlso
        wp._period = _period AndAlso wp._periodUnits = _periodUnits AndAlso
        wp._startDay = _startDay AndAlso wp._elevation = _elevation AndAlso
        wp._priority = _priority AndAlso wp._initStatus = _initStatus
  End Function

  ''' <summary>
  ''' Backs the = and &lt;&gt; operators: base-level equality through the base operator, then load
  ''' configurations via NonGUIDComparer, the source node with no comparer given, then the same
  ''' eight scalar settings as Equals.
  ''' </summary>
  Public Shared Operator =(o1 As WaterPump, o2 As WaterPump) As Boolean
    ' The same instance, or Nothing on both sides, is equal without further checks.
    If o1 Is o2 Then Return True
    If Not CType(o1, SpecifiedUnreliableFragileSiteNodeEntity(Of WaterPumpSpec)) = CType(o2, SpecifiedUnreliableFragileSiteNodeEntity(Of WaterPumpSpec)) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of LoadDataWithTier, LoadDataWithTier)(o1.myLoadConfigs,
                                                                   o2.myLoadConfigs,
                                                                   IUniquelyIdentified.NonGUIDComparer(Of LoadDataWithTier).INSTANCE) Then Return False
    If Not Common.Util.UtilFuncs.EqualsMaybeNull(Of IEntity, IEntity)(TryCast(o1._wtrSrcNode, IEntity),
                                                TryCast(o2._wtrSrcNode, IEntity),
                                                Nothing) Then Return False

    Return o1._interval = o2._interval AndAlso o1._intervalUnits = o2._intervalUnits AndAlso
        o1._period = o2._period AndAlso o1._periodUnits = o2._periodUnits AndAlso
        o1._startDay = o2._startDay AndAlso o1._elevation = o2._elevation AndAlso
        o1._priority = o2._priority AndAlso o1._initStatus = o2._initStatus
  End Operator

  Public Shared Operator <>(o1 As WaterPump, o2 As WaterPump) As Boolean
    ' Defined as the negation of = so the two operators always agree.
    Return Not o1 = o2
  End Operator

#End Region 'Equality and Comparison

#Region "Serialization and Deserialization"

  ''' <summary>
  ''' Writes the base state first, then each setting under its own tag with enums narrowed to a Byte
  ''' or Int32, then the load configurations as child entities, and returns the errLog chain from
  ''' the base call onward.
  ''' </summary>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    '-from entity config section - none
    '-from base class config section
    into.AddInt32(PRIORITY_TAG, Me._priority)
    into.AddByte(START_DAY_TAG, CByte(_startDay))
    into.AddInt32(INTERVAL_TAG, _interval)
    into.AddByte(INT_UNITS_TAG, CByte(_intervalUnits))
    into.AddInt32(PERIOD_TAG, _period)
    into.AddByte(PER_UNITS_TAG, CByte(_periodUnits))
    into.AddDouble(ELEV_TAG, _elevation)
    into.AddInt32(INIT_STAT_TAG, CInt(_initStatus))
    ' Referenced objects are written only as GUIDs, Guid.Empty standing for none;
    ' ResolveAllReferences treats an empty source ID as nothing to look up.
    into.AddGuid(MG_ID_TAG, If(myMicrogrid Is Nothing, Guid.Empty, myMicrogrid.GUID))
    into.AddGuid(WTR_DIR_SRC_TAG, If(_wtrSrcNode Is Nothing, Guid.Empty, _wtrSrcNode.GUID))
    '-from child config sections
    Common.Entities.UtilFuncs.SerializeEntities(Of LoadDataWithTier)(into, myLoadConfigs, typeTag, errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Mirrors Serialize, passing errLog into every extraction; each tag that is absent falls back to
  ''' the default given, e.g. priority 0, start day Monday, interval 1, period 15, elevation 0.0 and
  ''' initial status 0.
  ''' </summary>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    '-not reading in type tag because it is used to determine the type to be deserialized, thus it has already been read.
    '-from entity config section - none
    '-from base class config section
    Me._priority = from.ExtractInt32(PRIORITY_TAG, 0, errLog, StringID, "")
    Me._startDay = CType(from.ExtractByte(START_DAY_TAG, CByte(DayTypeEnum.Monday), errLog, StringID, Util.UtilFuncs.GetEnumDisplayValue(Of DayTypeEnum)(DayTypeEnum.Monday, "Name")), DayTypeEnum)
    Me._interval = from.ExtractInt32(INTERVAL_TAG, 1, errLog, StringID, "")
    ' Unit bytes are cast straight back to TimeAccumulation.Units, so the numeric values of those
    ' enum members must stay stable for saved archives to load.
    Me._intervalUnits = CType(from.ExtractByte(INT_UNITS_TAG, CByte(7), errLog, StringID, ""), TimeAccumulation.Units)
    Me._period = from.ExtractInt32(PERIOD_TAG, 15, errLog, StringID, "")
    Me._periodUnits = CType(from.ExtractByte(PER_UNITS_TAG, CByte(2), errLog, StringID, ""), TimeAccumulation.Units)
    Me._elevation = from.ExtractDouble(ELEV_TAG, 0.0, errLog, StringID, "")
    Me._initStatus = CType(from.ExtractInt32(INIT_STAT_TAG, 0, errLog, StringID, Util.UtilFuncs.GetEnumDisplayValue(Of WNTRSettings.LinkStatusEnum)(WNTRSettings.LinkStatusEnum.Open, "Name")), WNTRSettings.LinkStatusEnum)
    '-from child config sections
    Common.Entities.UtilFuncs.DeserializeEntities(Of LoadDataWithTier)(typeTag, from, errLog, myLoadConfigs, False, Me, 0.0)
    ' Only the GUIDs are kept here; myMicrogrid and _wtrSrcNode stay unset until
    ' ResolveAllReferences looks them up, so it must run after deserialization.
    Me._resDat = New ResolveData With
    {
      .MicrogridID = from.ExtractGuid(MG_ID_TAG, Guid.Empty, errLog, StringID, ""),
      .SrcNodeID = from.ExtractGuid(WTR_DIR_SRC_TAG, Guid.Empty, errLog, StringID, "No node assigned")
    }

    Return errLog
  End Function

#End Region 'Serialization and Deserialization

#Region "Reference resolution and verification"

  ''' <exclude></exclude>
  Public Overrides Sub ResolveAllReferences()
    ' Base references, load configurations and specification references are resolved on every
    ' call, before the pump's own deferred IDs.
    MyBase.ResolveAllReferences()
    Common.Entities.UtilFuncs.ResolveAllReferences(myLoadConfigs)
    Me.ResolveSpecificationReferences(Driver.INSTANCE.WaterPumpSpecifications)
    ' Without a site nothing can be looked up, so _resDat is kept for a later call.
    If (Me._resDat IsNot Nothing) AndAlso mySite IsNot Nothing Then
      If _resDat.IsFullyResolved Then
        _resDat = Nothing
      Else
        ' The stored microgrid ID is first mapped through the site's ResolveID, then looked up
        ' among the site's microgrids.
        mySite.Microgrids.TryGetItem(mySite.ResolveID(_resDat.MicrogridID), myMicrogrid)
        ' FindNode takes the ID ByRef and sets it to Guid.Empty when it finds a node, so a
        ' successful lookup makes the next line clear _resDat; an ID that is not found stays,
        ' leaving _resDat in place for a later call.
        Me._wtrSrcNode = FindNode(_resDat.SrcNodeID)
        If _resDat.SrcNodeID = Guid.Empty Then _resDat = Nothing
        ' With no resolved source node, falls back to whatever OtherNode returns when excluding
        ' nothing.
        If Me._wtrSrcNode Is Nothing Then Me._wtrSrcNode = Me.OtherNode(Nothing)
      End If
    End If
  End Sub

  ''' <exclude></exclude>
  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    ' Checks the base entity and each load configuration, collecting problems into the same errLog
    ' that is returned.
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    Common.Entities.UtilFuncs.VerifyAllReferencesResolved(myLoadConfigs, errLog)
    Return errLog
  End Function

#End Region 'Reference resolution and verification

#Region "Bubble up events"

  ''' <summary>
  ''' These checks come before the subscriber test, so they cancel the addition even when no one
  ''' listens: a duplicate StringID, or a full list, e.g. MaxDataSets of 3 with 3 sets already
  ''' present.
  ''' </summary>
  Private Sub myLoadConfigs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AddingItem
    If Not Common.Identified.UtilFuncs.CheckIDUniqueness(Of LoadDataWithTier)(args.Item.StringID, myLoadConfigs) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ _
                            & args.Item.StringID & """ already exists in the water pump load section.",
                            CType(9, LogCategories))
    End If
    If LoadDataSets.Count >= MaxDataSets Then
      args.CancelWithReason(Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) & "already has the maximum allowable number of data sets (" & MaxDataSets.ToString() & ").",
                            CType(9, LogCategories))
    End If
    ' With no subscribers nothing more is done; otherwise subscribers get a copy of args carrying
    ' the addition context, and only their Cancel decision is copied back.
    If AddingLoadDataSetEvent Is Nothing Then Return
    args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of WaterPump, LoadDataWithTier)(Me, args)
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) =
      ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AddingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  ''' <summary>
  ''' Same copy-and-copy-back-Cancel pattern as AddingItem, without building a context.
  ''' </summary>
  Private Sub myLoadConfigs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AfterAddingItem
    If AfterAddingLoadDataSetEvent Is Nothing Then Return
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) =
      ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AfterAddingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  ''' <summary>
  ''' Hooks the new item's rename event so renames of listed items reach tlConfig_ChangingStringID;
  ''' RemovedItem removes the same handler.
  ''' </summary>
  Private Sub myLoadConfigs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AddedItem
    AddHandler args.Item.ChangingStringID, AddressOf tlConfig_ChangingStringID
    ' Raised on every addition, so bindings refresh even when AddedLoadDataSet has no listeners.
    MyBase.RaisePropertyChanged("LoadDataSets")
    ' The event field itself is handed to CreateUndoableListInsert, and AddedLoadDataSet is raised
    ' only when an undo pack comes back.
    Dim um As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of LoadDataWithTier)(myLoadConfigs, AddedLoadDataSetEvent, args, Me, "")
    If um Is Nothing Then Return
    RaiseEvent AddedLoadDataSet(Me, ModifiedListWithUndoEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args, um))
  End Sub

  Private Sub myLoadConfigs_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AddItemCanceled
    If AddLoadDataSetCanceledEvent Is Nothing Then Return
    RaiseEvent AddLoadDataSetCanceled(Me, ModifyListCanceledEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args))
  End Sub

  ''' <summary>
  ''' Removal has no built-in checks; only subscribers can cancel it, and with none the removal
  ''' proceeds.
  ''' </summary>
  Private Sub myLoadConfigs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.RemovingItem
    If RemovingLoadDataSetEvent Is Nothing Then Return
    args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of WaterPump, LoadDataWithTier)(Me, args)
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) =
      ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent RemovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  ''' <summary>
  ''' Builds the removal context as RemovingItem does, but only when AfterRemovingLoadDataSet has
  ''' subscribers.
  ''' </summary>
  Private Sub myLoadConfigs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AfterRemovingItem
    If AfterRemovingLoadDataSetEvent Is Nothing Then Return
    args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of WaterPump, LoadDataWithTier)(Me, args)
    Dim em As ModifyingListEventArgs(Of LoadDataWithTier) =
      ModifyingListEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AfterRemovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.RemovedItem
    RemoveHandler args.Item.ChangingStringID, AddressOf tlConfig_ChangingStringID
    MyBase.RaisePropertyChanged("LoadDataSets")
    ' Uses the checked removal variant; RemovedLoadDataSet is raised only when it returns an undo
    ' pack.
    Dim um As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of LoadDataWithTier)(myLoadConfigs, RemovedLoadDataSetEvent, args, Me, "")
    If um Is Nothing Then Return
    RaiseEvent RemovedLoadDataSet(Me, ModifiedListWithUndoEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args, um))
  End Sub

  Private Sub myLoadConfigs_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.RemoveItemCanceled
    If RemoveLoadDataSetCanceledEvent Is Nothing Then Return
    RaiseEvent RemoveLoadDataSetCanceled(Me, ModifyListCanceledEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args))
  End Sub

  ''' <summary>
  ''' Same pattern as RemovingItem, with a move context and move arguments.
  ''' </summary>
  Private Sub myLoadConfigs_MovingItem(sender As Object, args As MovingListItemEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.MovingItem
    If MovingLoadDataSetEvent Is Nothing Then Return
    args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of LoadDataWithTier)(Me, args)
    Dim em As MovingListItemEventArgs(Of LoadDataWithTier) =
      MovingListItemEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent MovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  Private Sub myLoadConfigs_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.AfterMovingItem
    If AfterMovingLoadDataSetEvent Is Nothing Then Return
    Dim em As MovingListItemEventArgs(Of LoadDataWithTier) =
      MovingListItemEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args)
    RaiseEvent AfterMovingLoadDataSet(Me, em)
    args.Cancel = em.Cancel
  End Sub

  ''' <summary>
  ''' The property change is raised before the subscriber test so bindings refresh on every move;
  ''' the undo pack is built only when someone listens, and MovedLoadDataSet is then raised with
  ''' whatever CreateComplementaryMethodUndoForMove returned.
  ''' </summary>
  Private Sub myLoadConfigs_MovedItem(sender As Object, args As MovedListItemEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.MovedItem
    MyBase.RaisePropertyChanged("LoadDataSets")
    If MovedLoadDataSetEvent Is Nothing Then Return
    Dim um As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of LoadDataWithTier)(Me, myLoadConfigs, args)
    RaiseEvent MovedLoadDataSet(Me, MovedListItemWithUndoEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args, um))
  End Sub

  Private Sub myLoadConfigs_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of LoadDataWithTier)) Handles myLoadConfigs.MoveItemCanceled
    If MoveLoadDataSetCanceledEvent Is Nothing Then Return
    RaiseEvent MoveLoadDataSetCanceled(Me, MoveListItemCanceledEventArgs(Of LoadDataWithTier).MakeCopy(Of LoadDataWithTier)(args))
  End Sub

  ''' <exclude></exclude>
  Private Sub myLoadConfigs_CreateNewItem(forList As Object, ByRef item As LoadDataWithTier) Handles myLoadConfigs.CreateNewItem
    ' Supplies the item the list creates: a temporary name based on "Load Configuration",
    ' generated against the names already in myLoadConfigs, with this pump as owner.
    item = New LoadDataWithTier(Common.Identified.UtilFuncs.GenerateTempName(Of LoadDataWithTier)("Load Configuration", 1, myLoadConfigs, False, False), Me, 0.0)
  End Sub

#End Region 'Bubble up events

#End Region 'Public Methods

#Region "Protected Methods"

  ''' <summary>
  ''' resets the initial status
  ''' </summary>
  ''' <param name="toVal">The value to give the _initstatus field</param>
  Protected Sub ResetInitialStatus(toVal As WNTRSettings.LinkStatusEnum)
    ' Assigns the field directly, with no undo record or property-change notification.
    _initStatus = toVal
  End Sub

  ''' <summary>
  ''' Resets the Water Source Node of this unit
  ''' </summary>
  ''' <param name="newWtrSrcNode">The new water source node for this unit.</param>
  Protected Sub ResetWaterSourceNode(newWtrSrcNode As IWaterNode)
    _wtrSrcNode = newWtrSrcNode
  End Sub

  ''' <summary>
  ''' Determines the voltage level as the max of all specs in this component's specification table
  ''' </summary>
  ''' <returns>the highest voltage level of an element in this unit's specification table</returns>
  Protected Function DetermineVoltageLevel() As Complex
    ' The predicate filters out null specs, so they have no say in the level returned.
    Return UtilFuncs.DetermineVoltageLevel(Of WaterPumpSpec)(Specifications, Function(spc As WaterPumpSpec) Not spc.IsNull)
  End Function

  ''' <summary>
  ''' resets the priority of the water pump. This means the operational priority of the water pump when in service.
  ''' 0 means nothing is preferred. A non-zero value means lower is a higher priority.
  ''' </summary>
  ''' <param name="toVal">The value to set the priority to</param>
  Protected Sub ResetPriority(toVal As Integer)
    _priority = toVal
  End Sub

  ''' <summary>
  ''' Sets the voltage level of all specs in this component's specification table
  ''' </summary>
  Protected Sub SetAllVoltageLevels(value As Numerics.Complex, undos As IUndoPack)
    ' Every spec in the table, null ones included, gets the value, all recording into the one
    ' undos pack passed in.
    For Each spc As WaterPumpSpec In Specifications
      spc.Voltage(undos) = value
    Next
  End Sub

  ''' <summary>
  ''' Resets the elevation of this unit
  ''' </summary>
  ''' <param name="newElev">The new elevation for this unit.</param>
  Protected Sub ResetElevation(newElev As Double)
    _elevation = newElev
  End Sub

#End Region 'Protected Methods

#Region "Private Methods"

  ''' <summary>
  ''' Walks the pipes in order and returns the far end of the first pipe whose end away from this
  ''' pump is neither otherThan nor Nothing; with no such pipe, or no pipes, returns Nothing. E.g.
  ''' pipes leading to A and B with otherThan A gives B.
  ''' </summary>
  Private Function OtherPipeNode(otherThan As IWaterNode, inPipes As IEnumerable(Of WaterPipe)) As IWaterNode
    For Each pipe In inPipes
      Dim otherNode = pipe.OtherNode(Me)
      If otherNode IsNot otherThan AndAlso otherNode IsNot Nothing Then
        Return otherNode
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Searches, first hit winning: network pumps, then load sections on every bus of every
  ''' microgrid, then network tanks, valves, reservoirs and junctions, then the same five
  ''' collections in each design option. On success the ByRef id is set to Guid.Empty; on failure it
  ''' is left as given, and an empty id returns Nothing at once.
  ''' </summary>
  Private Function FindNode(ByRef id As Guid) As IWaterNode
    If id = Guid.Empty Then Return Nothing
    Dim curNet As WaterNetwork = myWaterNet
    ' This mapped ID is used for all network collections; the generic overload clears resID on a
    ' hit, and each step below reads success from that rather than from the returned node.
    Dim resID As Guid = curNet.ResolveID(id)

    Dim nde As IWaterNode = Me.FindNode(Of WaterPump)(resID, curNet.Pumps)
    If resID = Guid.Empty Then
      'unset both parameters if found the node.
      id = Guid.Empty
      Return nde
    End If

    ' Each bus maps the original id through its own ResolveID before looking in its load sections;
    ' a hit is returned cast to WaterPump.
    Dim ldSect As ILoadSection = Nothing
    For Each m As Microgrid In Me.Site.Microgrids
      For Each b As Bus In m.Busses
        Dim ldID As Guid = b.ResolveID(id)
        If b.LoadSections.TryGetItem(ldID, ldSect) Then
          'unset both parameters if found the node.
          id = Guid.Empty
          Return DirectCast(ldSect, WaterPump)
        End If
      Next
    Next

    ' Example: an ID belonging to a tank misses the pumps and load sections, is found here, and
    ' the tank is returned.
    nde = Me.FindNode(Of WaterStorageTank)(resID, curNet.Tanks)
    If resID = Guid.Empty Then
      id = Guid.Empty
      Return nde
    End If

    nde = Me.FindNode(Of WaterValve)(resID, curNet.Valves)
    If resID = Guid.Empty Then
      id = Guid.Empty
      Return nde
    End If

    nde = Me.FindNode(Of WaterReservoir)(resID, curNet.Reservoirs)
    If resID = Guid.Empty Then
      id = Guid.Empty
      Return nde
    End If

    nde = Me.FindNode(Of WaterJunction)(resID, curNet.Junctions)
    If resID = Guid.Empty Then
      id = Guid.Empty
      Return nde
    End If

    ' Design options are searched last, with the ID as mapped by the main network.
    For Each net As WaterNetworkDesignOption In curNet.DesignOptions
      nde = Me.FindNode(Of WaterPump)(resID, net.Pumps)
      If resID = Guid.Empty Then
        id = Guid.Empty
        Return nde
      End If

      nde = Me.FindNode(Of WaterStorageTank)(resID, net.Tanks)
      If resID = Guid.Empty Then
        id = Guid.Empty
        Return nde
      End If

      nde = Me.FindNode(Of WaterValve)(resID, net.Valves)
      If resID = Guid.Empty Then
        id = Guid.Empty
        Return nde
      End If

      nde = Me.FindNode(Of WaterReservoir)(resID, net.Reservoirs)
      If resID = Guid.Empty Then
        id = Guid.Empty
        Return nde
      End If

      nde = Me.FindNode(Of WaterJunction)(resID, net.Junctions)
      If resID = Guid.Empty Then
        id = Guid.Empty
        Return nde
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Returns Nothing and leaves id unchanged when id is empty or not in inSet; on a hit clears id
  ''' to Guid.Empty, which callers use as the success signal.
  ''' </summary>
  Private Function FindNode(Of NodeT As IWaterNode)(ByRef id As Guid, inSet As IReadOnlyKeyedCollection(Of Guid, NodeT)) As NodeT
    If id = Guid.Empty Then Return Nothing
    Dim res As NodeT = Nothing
    If Not inSet.TryGetItem(id, res) Then Return Nothing
    id = Guid.Empty
    Return res
  End Function

  ''' <summary>
  ''' Passes the network's pipe events on to the base handlers with the full arguments, undo pack
  ''' included.
  ''' </summary>
  Private Sub myWaterNet_AddedWaterPipe(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterPipe))
    OnWaterPipeAddedToOwner(args)
  End Sub

  Private Sub myWaterNet_RemovedWaterPipe(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterPipe))
    OnWaterPipeRemovedFromOwner(args)
  End Sub

  ''' <summary>
  ''' Junction and valve events pass the node and the event's undo pack to the base node handlers.
  ''' </summary>
  Private Sub myWaterNet_RemovedWaterJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction))
    OnNetworkRemovedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_AddedWaterJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction))
    OnNetworkAddedNode(args.Item, args.UndoPack)
  End Sub

  Private Sub myWaterNet_RemovedWaterValve(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterValve))
    OnNetworkRemovedNode(args.Item, args.UndoPack)
  End Sub

#End Region 'Private Methods

End Class
