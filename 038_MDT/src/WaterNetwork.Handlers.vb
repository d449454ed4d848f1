' Keeps a water network's child collections consistent as pumps, tanks, valves, reservoirs,
' junctions and design options are added, removed or renamed. Each add is first checked for a
' unique StringID and cancelled on a clash. Once an item is added it is subscribed to rename
' checks, and once removed it is unsubscribed and told it was deleted under the same undo pack.
' Junctions and their load data sets also route every timing or load-data change into one shared
' load-statistics cache, which is cleared on each such change. The rest of the file builds a
' node-then-edge graph from the collections, clones entities into this network while updating its
' ID map, registers shared log-entry prototypes, and wraps nodes in temporary junctions.
Option Explicit On
Option Infer On

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Units.Managed
Imports Common.Identified
Imports Common.Util
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Data
Imports Common.Events
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Numeric
Imports Common.Distributions
Imports Common.Time
Imports Common.Time.TimeAccumulation
Imports Common.Tuples
Imports DRANONO


Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity


#Region "Constructors"

    ''' <summary>
    ''' Creates a new water network within the given site [s] with an empty name.
    ''' </summary>
    ''' <param name="s">The site that holds this water network.</param>
    Public Sub New(s As Site)
        ' Delegates to the two-argument constructor so that all real initialization lives in one
        ' place.
        Me.New(s, String.Empty)
    End Sub

#End Region

#Region "Handlers"

    ' Pump events.
    Private Sub me_AddingWaterPump(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterPump)) Handles Me.AddingWaterPump

        ' Confirm that the given pumpname doesn't already exist in the list.
        If Not CheckIDUniqueness(args.Item.StringID, myPumps) Then
            ' The reason is logged under the error category and names the item's type and the
            ' clashing ID, so the user sees which pump name collided.
            args.CancelWithReason($"{args.Item.TypeName} names must be unique And one with the name ""{args.Item.StringID}"" already exists in the water network.", LogCategories.Error)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Runs only after a successful add, so pumps rejected by the uniqueness check above never get
    ''' a rename subscription.
    ''' </summary>
    Private Sub me_AddedWaterPump(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterPump)) Handles Me.AddedWaterPump
        ' Later renames of this pump are then checked against myPumps through
        ' pump_ChangingStringID, which keeps the uniqueness rule enforced after the add as well.
        AddHandler args.Item.ChangingStringID, AddressOf pump_ChangingStringID
    End Sub

    Private Sub me_RemovedWaterPump(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterPump)) Handles Me.RemovedWaterPump
        ' The handler is detached before the deletion notice so that a removed pump no longer
        ' routes renames into this network's list.
        RemoveHandler args.Item.ChangingStringID, AddressOf pump_ChangingStringID
        ' Passing the removal's undo pack lets the pump's own deletion work be recorded together
        ' with the removal.
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ' Tank events.
    Private Sub me_AddingWaterTank(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterStorageTank)) Handles Me.AddingWaterStorageTank

        ' Confirm that the given tankname doesn't already exist in the list.
        If Not CheckIDUniqueness(args.Item.StringID, myTanks) Then
            ' Same rule as for pumps: a duplicate tank name cancels the add with an error-category
            ' reason.
            args.CancelWithReason($"{args.Item.TypeName} names must be unique And one with the name ""{args.Item.StringID}"" already exists in the water network.", LogCategories.Error)
            Return
        End If

    End Sub

    Private Sub me_AddedWaterStorageTank(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles Me.AddedWaterStorageTank
        ' Routes future tank renames through tank_ChangingStringID so names stay unique within
        ' myTanks.
        AddHandler args.Item.ChangingStringID, AddressOf tank_ChangingStringID
    End Sub

    Private Sub me_RemovedWaterStorageTank(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles Me.RemovedWaterStorageTank
        ' Unsubscribes first, then notifies the tank of its deletion under the removal's undo
        ' pack, mirroring the pump handler.
        RemoveHandler args.Item.ChangingStringID, AddressOf tank_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ' Valve events.
    Private Sub me_AddingWaterValve(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterValve)) Handles Me.AddingWaterValve
        ' Confirm that the given valvename doesn't already exist in the list.
        If Not CheckIDUniqueness(args.Item.StringID, myValves) Then
            ' A valve whose StringID already appears in myValves is rejected here, before it joins
            ' the list.
            args.CancelWithReason($"{args.Item.TypeName} names must be unique And one with the name ""{args.Item.StringID}"" already exists in the water network.", LogCategories.Error)
            Return
        End If
    End Sub

    Private Sub me_AddedWaterValve(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterValve)) Handles Me.AddedWaterValve
        ' Pairs with the RemoveHandler in me_RemovedWaterValve; both must refer to the same method
        ' or the detach has no effect.
        AddHandler args.Item.ChangingStringID, AddressOf valve_ChangingStringID
    End Sub

    Private Sub me_RemovedWaterValve(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterValve)) Handles Me.RemovedWaterValve
        ' Detach and deletion notice, in the same order as the other entity kinds.
        RemoveHandler args.Item.ChangingStringID, AddressOf valve_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ' Reservoir events.
    Private Sub me_AddingWaterReservoir(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterReservoir)) Handles Me.AddingWaterReservoir
        ' Confirm that the given reservoirname doesn't already exist in the list.
        If Not CheckIDUniqueness(args.Item.StringID, myReservoirs) Then
            ' Reservoir names are checked only against myReservoirs, so a reservoir may share a
            ' name with an entity of another kind.
            args.CancelWithReason($"{args.Item.TypeName} names must be unique And one with the name ""{args.Item.StringID}"" already exists in the water network.", LogCategories.Error)
            Return
        End If
    End Sub

    Private Sub me_AddedWaterReservoir(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterReservoir)) Handles Me.AddedWaterReservoir
        ' Subscribes the reservoir to rename checks against myReservoirs.
        AddHandler args.Item.ChangingStringID, AddressOf reservoir_ChangingStringID
    End Sub

    Private Sub me_RemovedWaterReservoir(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterReservoir)) Handles Me.RemovedWaterReservoir
        ' Mirrors the added handler, then passes the undo pack on to the reservoir's deletion.
        RemoveHandler args.Item.ChangingStringID, AddressOf reservoir_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

    ' Junction events.
    Private Sub me_AddingWaterJunction(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterJunction)) Handles Me.AddingWaterJunction
        ' Confirm that the given junctionname doesn't already exist in the list.
        If Not CheckIDUniqueness(args.Item.StringID, myJunctions) Then
            ' Junction names must be unique within myJunctions; a clash cancels the add with an
            ' error-category reason.
            args.CancelWithReason($"{args.Item.TypeName} names must be unique And one with the name ""{args.Item.StringID}"" already exists in the water network.", LogCategories.Error)
            Return
        End If
    End Sub

    Private Sub me_AddedWaterJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles Me.AddedWaterJunction

        ' Junctions get the rename check like every other kind, plus the load-cache wiring below.
        AddHandler args.Item.ChangingStringID, AddressOf junction_ChangingStringID
        ' Subscribes to the junction's timing and load-data events, including load data sets it
        ' already holds.
        AddJunctionHandlers(args.Item)
        ' A new junction changes the set of loads, so any cached statistics are out of date at
        ' once.
        ClearLoadStatCache()

    End Sub

    Private Sub me_RemovedWaterJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction)) Handles Me.RemovedWaterJunction
        ' Teardown runs in reverse: rename handler, deletion notice, load handlers, then a cache
        ' clear, because the junction's loads no longer count.
        RemoveHandler args.Item.ChangingStringID, AddressOf junction_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
        RemoveJunctionHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ' Design Option events.
    Private Sub me_AddingDesignOption(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterNetworkDesignOption)) Handles Me.AddingDesignOption
        ' Design options follow the same uniqueness rule, checked against myDesOpts.
        If Not CheckIDUniqueness(args.Item.StringID, myDesOpts) Then
            args.CancelWithReason($"{args.Item.TypeName} names must be unique And one with the name ""{args.Item.StringID}"" already exists in the water network.", LogCategories.Error)
            Return
        End If
    End Sub

    Private Sub me_AddedDesignOption(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption)) Handles Me.AddedDesignOption
        ' Routes design-option renames through desOpt_ChangingStringID.
        AddHandler args.Item.ChangingStringID, AddressOf desOpt_ChangingStringID
    End Sub

    Private Sub me_RemovedDesignOption(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption)) Handles Me.RemovedDesignOption
        ' Detaches the rename check, then passes the removal's undo pack to the option's deletion.
        RemoveHandler args.Item.ChangingStringID, AddressOf desOpt_ChangingStringID
        args.Item.OnDeleted(args.UndoPack)
    End Sub

#End Region

#Region "Functions"

#Disable Warning IDE0051 ' Remove unused private members
    ''' <summary>
    ''' For each of the seven collections, passes the collection, a property name, a type tag and a
    ''' factory lambda to TieObservableCollectionOfEntityWithUndo. Each factory builds a new entity
    ''' owned by this network, named by GenerateTempName from a prefix such as "Pipe" and a starting
    ''' number of 1 over the same collection.
    ''' </summary>
    Private Sub TieAllCollections()

        ' Tie to WaterPipes
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetwork, WaterPipe)(Me, myPipes, "Pipes",
                                                                                      "WaterPipe",
                                                                                      Function() New WaterPipe(Me, GenerateTempName(Of WaterPipe)("Pipe", 1, myPipes, False, False)))

        ' Tie to WaterValves
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetwork, WaterValve)(Me, myValves, "Valves",
                                                                                      "WaterValve",
                                                                                      Function() New WaterValve(Me, GenerateTempName(Of WaterValve)("Valve", 1, myValves, False, False)))

        ' Tie to WaterStorageTanks
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetwork, WaterStorageTank)(Me, myTanks, "Tanks",
                                                                                      "WaterStorageTank",
                                                                                      Function() New WaterStorageTank(Me, GenerateTempName(Of WaterStorageTank)("Tank", 1, myTanks, False, False)))

        ' Tie to WaterJunctions
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetwork, WaterJunction)(Me, myJunctions, "Junctions",
                                                                                      "WaterJunction",
                                                                                      Function() New WaterJunction(Me, GenerateTempName(Of WaterJunction)("Junction", 1, myJunctions, False, False)))

        ' Tie to design options
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetwork, WaterNetworkDesignOption)(Me, myDesOpts, "WaterNetworkDesignOptions",
                                                                                                 "DesignOption",
                                                                                                 Function() New WaterNetworkDesignOption(Me, GenerateTempName(Of WaterNetworkDesignOption)("Design Option", 1, myDesOpts, False, False)))

        ' Tie to WaterReservoirs
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetwork, WaterReservoir)(Me, myReservoirs, "Reservoirs",
                                                                                      "WaterReservoir",
                                                                                      Function() New WaterReservoir(Me, GenerateTempName(Of WaterReservoir)("Reservoir", 1, myReservoirs, False, False)))

        ' Tie to WaterPumps
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, WaterNetwork, WaterPump)(Me, myPumps, "Pumps",
                                                                                      "WaterPump",
                                                                                      Function() New WaterPump(Me, GenerateTempName(Of WaterPump)("Pump", 1, myPumps, False, False)))
    End Sub
#Enable Warning IDE0051 ' Remove unused private members

    ''' <summary>
    ''' Attaches the handlers that keep the load statistics cache current to the given junction [wj].
    ''' </summary>
    Private Sub AddJunctionHandlers(wj As WaterJunction)

        ' Changing the interval, the period or either unit changes how load data are read, so each
        ' of these events clears the cache through the shared Object-typed handler.
        AddHandler wj.ChangedInterval, AddressOf me_ClearLoadStatCache
        AddHandler wj.ChangedIntervalUnits, AddressOf me_ClearLoadStatCache
        AddHandler wj.ChangedPeriod, AddressOf me_ClearLoadStatCache
        AddHandler wj.ChangedPeriodUnits, AddressOf me_ClearLoadStatCache
        ' These two handlers keep the per-data-set subscriptions in step as load data sets come
        ' and go on the junction.
        AddHandler wj.AddedLoadDataSet, AddressOf junction_AddedLoadDataSet
        AddHandler wj.RemovedLoadDataSet, AddressOf junction_RemovedLoadDataSet

        ' AddedLoadDataSet fires only for sets added later, so sets the junction already holds are
        ' wired here.
        For Each ldt As LoadDataWithTier In wj.LoadDataSets
            AddTierLoadConfigurationHandlers(ldt)
        Next

    End Sub

    ''' <summary>
    ''' Detaches the handlers that keep the load statistics cache current from the given junction [wj].
    ''' </summary>
    Private Sub RemoveJunctionHandlers(wj As WaterJunction)

        ' Must detach exactly what AddJunctionHandlers attached, or a removed junction would keep
        ' clearing this network's cache.
        RemoveHandler wj.ChangedInterval, AddressOf me_ClearLoadStatCache
        RemoveHandler wj.ChangedIntervalUnits, AddressOf me_ClearLoadStatCache
        RemoveHandler wj.ChangedPeriod, AddressOf me_ClearLoadStatCache
        RemoveHandler wj.ChangedPeriodUnits, AddressOf me_ClearLoadStatCache
        RemoveHandler wj.AddedLoadDataSet, AddressOf junction_AddedLoadDataSet
        RemoveHandler wj.RemovedLoadDataSet, AddressOf junction_RemovedLoadDataSet

        ' Unwires every data set the junction still holds at removal time.
        For Each ldt As LoadDataWithTier In wj.LoadDataSets
            RemoveTierLoadConfigurationHandlers(ldt)
        Next

    End Sub

    ''' <summary>
    ''' Wires the new data set so that its later edits clear the cache, and clears the cache now
    ''' because the set of loads has grown.
    ''' </summary>
    Private Sub junction_AddedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        AddTierLoadConfigurationHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Unwires the removed data set and clears the cache, since its loads no longer count.
    ''' </summary>
    Private Sub junction_RemovedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        RemoveTierLoadConfigurationHandlers(args.Item)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Any change to a data set's list, to one of its items or to its stored configuration clears
    ''' the cache.
    ''' </summary>
    Private Sub AddTierLoadConfigurationHandlers(tlc As LoadDataWithTier)
        AddHandler tlc.ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        AddHandler tlc.ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache
        AddHandler tlc.ChangedStoredConfiguration, AddressOf me_ClearLoadStatCache
    End Sub

    ''' <summary>
    ''' Mirror of AddTierLoadConfigurationHandlers; the three events must match one for one.
    ''' </summary>
    Private Sub RemoveTierLoadConfigurationHandlers(tlc As LoadDataWithTier)
        RemoveHandler tlc.ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        RemoveHandler tlc.ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache
        RemoveHandler tlc.ChangedStoredConfiguration, AddressOf me_ClearLoadStatCache
    End Sub

    ''' <summary>
    ''' Discards the cached load statistics.
    ''' </summary>
    Private Sub ClearLoadStatCache()
        ' Every junction, load-data and timing change handled in this file funnels here, and
        ' setting the field to Nothing drops the cached statistics.
        _lStatCache = Nothing
    End Sub

    ''' <summary>
    ''' The loose Object parameters let VB's relaxed delegate conversion attach this one method to
    ''' events whose delegate signatures differ.
    ''' </summary>
    Private Sub me_ClearLoadStatCache(sender As Object, args As Object)
        ClearLoadStatCache()
    End Sub

    ''' <summary>
    ''' Returns the comparer's shared INSTANCE for T instead of creating a new comparer per call.
    ''' </summary>
    Private Shared Function NGC(Of T As IUniquelyIdentified)() As IUniquelyIdentified.NonGUIDComparer(Of T)
        Return IUniquelyIdentified.NonGUIDComparer(Of T).INSTANCE
    End Function

#End Region

#Region "Static"

    ' 1. Fields

    ''' <summary>
    ''' Manages log entries.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(WaterNetwork), False)

    ' Stores the property info for the unit system on this class
    Private Shared ReadOnly UNIT_SYS_PROP As System.Reflection.PropertyInfo = GetType(WaterNetwork).GetProperty(UNIT_SYS_TAG, System.Type.EmptyTypes)

    ' This is a list of allowed unit systems.  See IUsesUnits for more details.
    Private Shared ReadOnly ALLOWED_UNIT_SYSTEMS As List(Of Common.Units.Managed.System) =
        New List(Of Common.Units.Managed.System)(2) From {Driver.Units.WNTR, Driver.Units.US}

    ' 2. Constructor

    Shared Sub New()

        ' The message template uses {0}, {1} and {2}, followed by three argument descriptions in
        ' the same order: this network, then two entities whose periods conflict.
        LOGENTMGR.Prototype(ERRS.INCOMPATIBLE_PERIOD_UNITS) = MakePrototype(LogCategories.Error,
                          "{0} has incompatible junction demands And/Or reservoir head patterns (ex. {1} And {2}).",
                          "WNTR requires that the period Of all time series data be the same.  " +
                          "This can be achieved only If all periods are the same Or evenly divisible by one another " +
                          "(i.e. the smallest period used In any data can be evenly divided into any other larger units.",
                          "The type And name Of this water network.",
                          "The type And name Of an entity With incompatible period data.",
                          "The type And name Of another entity With incompatible period data.")

        ' This template has a single placeholder, so exactly one argument description follows.
        LOGENTMGR.Prototype(ERRS.NO_DEMANDS) = MakePrototype(LogCategories.Error,
                          "{0} has no water demands defined.",
                          "There are no water demands defined within the water network or any complex design options for the water network.  " +
                          "If there are any demands defined, they are all effectively zero.  " +
                          "As such, it will be impossible for the optimizer to make sensible design recommendations and the water network solver may be unable to solve the hydraulic equations.",
                          "The type and name of this water network.")

        ' Runs after both prototypes are registered, once per type, when the shared constructor
        ' executes.
        LOGENTMGR.AssertEntityType(GetType(WaterNetwork))

    End Sub

#End Region

#Region "TMO-Derived Functions"

    ''' <summary>
    ''' When a demand constraint is added, it is filled in automatically with the only load tier, if
    ''' there is just one.
    ''' </summary>
    Private Sub me_AddedConstraint(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles Me.AddedConstraint
        ' TryCast yields Nothing for any other constraint type, which then leaves the method
        ' untouched.
        Dim asDemCon As WaterNetworkDemandConstraint = TryCast(args.Item, WaterNetworkDemandConstraint)

        If Not asDemCon Is Nothing Then

            ' Is there only one load tier?
            Dim uut As IReadOnlyCollection(Of LoadTier) = Me.UsedLoadTiers

            ' Guards against a missing tier collection and against ambiguity: with tiers {A} the
            ' constraint gets A; with {A, B} or none it is left unset.
            If Not uut Is Nothing AndAlso uut.Count = 1 Then
                ' Writing through the add's undo pack means undoing the add also undoes this tier
                ' assignment.
                asDemCon.LoadTier(args.UndoPack) = uut(0)
            End If

        End If

    End Sub

#End Region

#Region "Node-Edge Graph"

    ''' <summary>
    ''' Builds a network graph of the network.
    ''' </summary>
    Private Function BuildGraphEdgesOnly(g As Graph) As Graph

        ' Expects g to already hold the nodes (for example from BuildGraphNodesOnly); only edges
        ' are added, and the same graph is returned.
        Dim obp As WaterPipe

        For Each obp In myPipes

            ' Fixed pipes carry their first specification on the edge; other pipes carry Nothing.
            ' Each endpoint is looked up through the graph's indexer.
            Dim aEx As New GEdge(obp, If(obp.IsFixed, obp.Specifications(0), Nothing)) With
            {
                .Node1 = g(obp.FirstNode),
                .Node2 = g(obp.SecondNode)
            }

            ' An end that resolves to Nothing is left unlinked, so a pipe whose node is absent
            ' from g gets a one-sided or dangling edge. FirstNode takes the edge as outgoing and
            ' SecondNode as incoming, which directs each edge from first to second.
            If Not aEx.Node1 Is Nothing Then aEx.Node1.OutEdges.Add(aEx)
            If Not aEx.Node2 Is Nothing Then aEx.Node2.InEdges.Add(aEx)

        Next

        Return g

    End Function

#Disable Warning IDE0051 ' Remove unused private members
    ''' <summary>
    ''' Builds a network graph of the network with edges [only!]
    ''' </summary>
    Private Function BuildGraphEdgesOnly(g As Graph, withReals As IEnumerable(Of WaterNetworkDesignOptionRealization)) As Graph

        Dim obp As WaterPipe

        ' Same construction as the overload above, except that pipes reporting IsNull are skipped
        ' entirely.
        For Each obp In myPipes

            If obp.IsNull Then Continue For

            ' Fixed pipes again carry their first specification; endpoints are resolved through g.
            Dim aEx As New GEdge(obp, If(obp.IsFixed, obp.Specifications(0), Nothing)) With
            {
                .Node1 = g(obp.FirstNode),
                .Node2 = g(obp.SecondNode)
            }

            ' Links the edge out of FirstNode and into SecondNode only where the lookup found a
            ' node.
            If Not aEx.Node1 Is Nothing Then aEx.Node1.OutEdges.Add(aEx)
            If Not aEx.Node2 Is Nothing Then aEx.Node2.InEdges.Add(aEx)

        Next

        Return g

    End Function
#Enable Warning IDE0051 ' Remove unused private members

    ''' <summary>
    ''' Builds a graph with nodes [only!]
    ''' </summary>
    Private Function BuildGraphNodesOnly() As Graph

        ' Every node kind except pipes goes into a fresh graph; pipes become edges later, in
        ' BuildGraphEdgesOnly.
        Dim g As New Graph

        ' Each node is marked CannotBeNull; the order of the five calls only affects the order in
        ' which nodes are added.
        AddGraphNodes(Me.myPumps, g, INullable.NullStatusEnum.CannotBeNull)
        AddGraphNodes(Me.myTanks, g, INullable.NullStatusEnum.CannotBeNull)
        AddGraphNodes(Me.myValves, g, INullable.NullStatusEnum.CannotBeNull)
        AddGraphNodes(Me.myReservoirs, g, INullable.NullStatusEnum.CannotBeNull)
        AddGraphNodes(Me.myJunctions, g, INullable.NullStatusEnum.CannotBeNull)

        Return g

    End Function

    ''' <summary>
    ''' Accepts IEnumerable(Of IWaterNode), so each typed collection above is passed through
    ''' interface covariance.
    ''' </summary>
    Private Shared Sub AddGraphNodes(fromList As IEnumerable(Of IWaterNode), intoGraph As Graph, nullStatus As INullable.NullStatusEnum)
        For Each nd In fromList
            ' One GNode per entity, with the given null status and Nothing as the third argument.
            intoGraph.Add(New GNode(nd, nullStatus, Nothing))
        Next
    End Sub

#End Region

#Region "Handlers"

    Private Sub pipe_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        ' All rename handlers delegate to the shared entity_ChangingStringID with the matching
        ' collection and a display name used for that kind.
        UtilFuncs.entity_ChangingStringID(Of Guid, WaterPipe)(who, Me, Me.myPipes, "Pipe", args)
    End Sub

    Private Sub pump_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        ' The display name here is "Water Pump", which differs from the "Pump" prefix used for
        ' generated names.
        UtilFuncs.entity_ChangingStringID(Of Guid, WaterPump)(who, Me, Me.myPumps, "Water Pump", args)
    End Sub

    Private Sub tank_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, WaterStorageTank)(who, Me, Me.myTanks, "Water Tank", args)
    End Sub

    Private Sub valve_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, WaterValve)(who, Me, Me.myValves, "Valve", args)
    End Sub

    Private Sub reservoir_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, WaterReservoir)(who, Me, Me.myReservoirs, "Reservoir", args)
    End Sub

    Private Sub junction_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        ' Junction renames are checked against myJunctions only.
        UtilFuncs.entity_ChangingStringID(Of Guid, WaterJunction)(who, Me, Me.myJunctions, "Junction", args)
    End Sub

    Private Sub desOpt_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        UtilFuncs.entity_ChangingStringID(Of Guid, WaterNetworkDesignOption)(who, Me, Me.myDesOpts, "Design Option", args)
    End Sub

#End Region

#Region "Duplication Infrastructure"

    ''' <summary>
    ''' Clones the entities in source order, each through Duplicate, into the target collection.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {Entity, IWaterEntity})(from As IEnumerable(Of ET),
                                                              into As IKeyedCollection(Of Guid, ET),
                                                              copyUID As Boolean)

        For Each frm In from
            Duplicate(frm, into, copyUID)
        Next

    End Sub

    Private Sub Duplicate(Of ET As {Entity, IWaterEntity})(ent As ET,
                                    into As IKeyedCollection(Of Guid, ET),
                                    copyUID As Boolean)

        ' The clone is made through IWaterEntity with this network as its owner; copyUID decides
        ' whether it keeps the source GUID.
        Dim [to] As ET = DirectCast(CType(ent, IWaterEntity).Clone(Me, copyUID), ET)
        ' The clone is added before its IDs are absorbed, so the collection holds it when the map
        ' is updated.
        into.Add([to])
        Me.IDMapManager.AbsorbFrom([to])
        ' When a fresh GUID was issued, maps the source entity to its copy's GUID so the copy can
        ' be found from the original.
        If Not copyUID Then Me.IDMapManager(ent) = [to].GUID
    End Sub

#End Region

#Region "Expansion Analysis"

#Disable Warning IDE0051 ' Remove unused private members
    Private Sub LoadDummyOption()

        ' Acts only while there are no local technology options, so repeated calls add at most one
        ' dummy.
        If Me.LocalTechnologyOptions.Count <= 0 Then

            'Add a dummy option and suboption
            Dim dummyOpt As New DRANONO.ModelTechnologyOption(Me, "DUMMY")
            Me.LocalTechnologyOptions.Add(dummyOpt)

            ' The dummy option gets exactly one suboption, bound to this network's site.
            dummyOpt.ModelSuboptions.Add(New ModelTechnologySuboption(dummyOpt,
                                                                      Me.Site,
                                                                      "Dummy Subopt"))
        End If
    End Sub
#Enable Warning IDE0051 ' Remove unused private members
    ''' <summary>
    ''' Applies the single-node overload to every node in turn; an exception thrown for one node
    ''' stops the loop there.
    ''' </summary>
    Private Sub MakeAllTemporaryJunctions(Of NodeT As {Class, IWaterNode, IElevated})(nodeSet As IEnumerable(Of NodeT))
        ' This method will identify junctions with repetitive series of pipes connecting the same locations
        ' ex. Junction 1 -> Junction 2, then Junction 2 -> Junction 5 -> Junction 6 -> Junction 1
        ' That last set of two pipes would still permit 1 -> 2 To have more than one pipe, but not if We make Junction 2 into a temporary junction!

        For Each nd In nodeSet
            ' Each call recomputes the node's pipes and neighbours from current state.
            MakeAllTemporaryJunctions(nd)
        Next
    End Sub

    Private Sub MakeAllTemporaryJunctions(Of NodeT As {Class, IWaterNode, IElevated})(node As NodeT)
        ' This method will identify and cause all Junctions with degree == 2 to become temporary.
        ' In other words, if TWO pipes are attached to a junction, then we can eliminate the junction and connect the pipes together
        ' Upon doing so, we'd be adding the DESIGN length of both pipes together and adding some additional segmentation in the process
        ' At the end, We're just trying to remove unnecessary nodes, to make things more simple

        ' It's possible that the connected pipe set will be smaller if we find that two pipes [connected to this junction] run
        ' parallel to each other (to the same exact nodes)---at least partially.  In that circumstance the design length is the
        ' length of the ayobay With the greatest length.

        Dim aList As IList(Of WaterPipe) = FindAllPipes(node, False),
              tNodes As ICollection(Of IWaterNode) = FindAllConnectedNodes(node, aList, False)

        ' More than two distinct neighbours aborts with ApplicationError; one or two neighbours
        ' pass, and zero makes the loop below do nothing.
        If tNodes.Count > 2 Then
            Throw New ApplicationError(Util.UtilFuncs.FirstCharUpper(Entities.UtilFuncs.GetTypeAndIDString(node)) +
                                       " has too many (>2) other nodes attached To it.  It should have exactly 2.")
        End If

        ' Example: pipes p1 and p2 run to A and p3 runs to B, so tNodes is {A, B}; one temporary
        ' junction covers {p1, p2} and another covers {p3}.
        For Each fn In tNodes

            ' Passes the pipes from aList that FindAllPipes selects for this neighbour fn.
            MakeTemporaryJunction(Of NodeT)(node, FindAllPipes(node, fn, aList))

        Next
    End Sub

    ''' <summary>
    ''' Puts a temporary junction between node and the given pipes (all running to one neighbour),
    ''' at the node's elevation, and records it in TemporaryJunctions.
    ''' </summary>
    Private Sub MakeTemporaryJunction(Of NodeT As {Class, IWaterNode, IElevated})(node As NodeT, pipes As IEnumerable(Of WaterPipe))
        ' Null or empty pipe sets add no junction at all.
        If Common.Collections.UtilFuncs.IsNullOrEmpty(pipes) Then Exit Sub
        Dim tj As New TemporaryWaterJunction(node, pipes)
        ' The temporary junction takes the original node's elevation, which is why NodeT must
        ' implement IElevated.
        tj.Elevation = node.Elevation
        ' Recorded in TemporaryJunctions, one entry per neighbour group.
        TemporaryJunctions.Add(tj)
    End Sub
#End Region

#Region "Data"

#End Region

End Class
