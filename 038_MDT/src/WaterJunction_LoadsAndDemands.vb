#Region "Imports statements"
Imports System.Text.Json.Serialization
Imports Common
Imports Common.Collections
Imports Common.Threading
Imports Common.Entities
Imports Common.Distributions
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports MDT.UtilFuncs
Imports Common.Time
Imports Common.Serialization

#End Region

Partial Public Class WaterJunction

#Region "Demands, Losses, leaks"

#Region "Event handlers"

#Region "ICollection handlers for myDemands"

    ''' <summary>
    ''' A duplicate name cancels the add, but AddingLoadDataSet is still raised below.
    ''' </summary>
    Private Sub myDemands_AddingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.AddingItem

        ' these properties are the same for the first item, so only need to check the first.
        If Not CheckIDUniqueness(args.Item.StringID, myDemands) Then
            args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ &
                args.Item.StringID & """ already exists in the junction.",
                                  LogCategories.Error)
        End If

        ' We only get one event - see where to pass it along to for return event info.
        If AddingLoadDataSetEvent IsNot Nothing Then
            ' me_AddingLoadDataSet handles this event, so it always has at least that subscriber.
            ' The type check and the size-limit check therefore always run.
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of WaterJunction, LoadDataWithTier)(Me, args)
            RaiseEvent AddingLoadDataSet(Me, args)
        End If

    End Sub

    Private Sub myDemands_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.AfterAddingItem

        RaiseEvent AfterAddingLoadDataSet(Me, args)

    End Sub

    Private Sub myDemands_AddedItem(sender As Object, args As ModifiedListEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.AddedItem

        ' This pairs with the RemoveHandler in myDemands_RemovedItem. Keep both so a removed
        ' demand does not go on routing renames through this junction.
        AddHandler args.Item.ChangingStringID, AddressOf tlConfig_ChangingStringID ' make sure that record of item name changes.

        RaisePropertyChanged("LoadDataSets")

        ' AddedLoadDataSet is raised only when an undo is created. Without one,
        ' me_AddedLoadDataSet does not run: the stat cache is not cleared and the cache handlers
        ' are not attached.
        Dim undos = Common.Entities.UtilFuncs.CreateUndoableListInsert(myDemands, AddedLoadDataSetEvent, args, Me)

        ' No undo pack means no one wants the add to stick, so it's like it never happened..
        If undos Is Nothing Then Return
        RaiseEvent AddedLoadDataSet(Me, New ModifiedListWithUndoEventArgs(Of LoadDataWithTier)(args, undos))

    End Sub
    Private Sub myDemands_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.AddItemCanceled

        RaiseEvent AddLoadDataSetCanceled(Me, args)

    End Sub

    Private Sub myDemands_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.RemovingItem

        ' We only get one event - see where to pass it along to for return event info.
        If RemovingLoadDataSetEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of WaterJunction, LoadDataWithTier)(Me, args)
            RaiseEvent RemovingLoadDataSet(Me, args)
        End If

    End Sub

    Private Sub myDemands_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.AfterRemovingItem

        RaiseEvent AfterRemovingLoadDataSet(Me, args)

    End Sub


    Private Sub myDemands_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.RemovedItem

        RemoveHandler args.Item.ChangingStringID, AddressOf tlConfig_ChangingStringID ' make sure that record of item name changes.

        RaisePropertyChanged("LoadDataSets")

        ' RemovedLoadDataSet is raised only when an undo is created. Only then does
        ' me_RemovedLoadDataSet detach the cache handlers and clear the stat cache.
        Dim undos = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(myDemands, RemovedLoadDataSetEvent, args, Me)

        ' No undo pack means no one wants the add to stick, so it's like it never happened.
        If undos Is Nothing Then Return
        RaiseEvent RemovedLoadDataSet(Me, New ModifiedListWithUndoEventArgs(Of LoadDataWithTier)(args, undos))

    End Sub

    Private Sub myDemands_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.RemoveItemCanceled

        RaiseEvent RemoveLoadDataSetCanceled(Me, args)

    End Sub

    Private Sub myDemands_MovingItem(sender As Object, args As MovingListItemEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.MovingItem

        ' We only get one event - see where to pass it along to for return event info.
        If MovingLoadDataSetEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of LoadDataWithTier)(Me, args)
            RaiseEvent MovingLoadDataSet(Me, args)
        End If

    End Sub

    Private Sub myDemands_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.AfterMovingItem

        RaiseEvent AfterMovingLoadDataSet(Me, args)

    End Sub

    Private Sub myDemands_MovedItem(sender As Object, args As MovedListItemEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.MovedItem

        RaisePropertyChanged("LoadDataSets")

        ' The move undo is built only when someone listens for MovedLoadDataSet.
        If MovedLoadDataSetEvent IsNot Nothing Then
            Dim undos = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, myDemands, args)
            RaiseEvent MovedLoadDataSet(Me, New MovedListItemWithUndoEventArgs(Of LoadDataWithTier)(args, undos))
        End If

    End Sub

    Private Sub myDemands_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of LoadDataWithTier)) _
            Handles myDemands.MoveItemCanceled

        RaiseEvent MoveLoadDataSetCanceled(Me, args)

    End Sub

    Private Sub myDemands_CreateNewItem(forList As Object, ByRef item As LoadDataWithTier) _
            Handles myDemands.CreateNewItem

        ' New rows are always WaterDemand, so they pass the type check in me_AddingLoadDataSet.
        ' The temporary name is generated from "Water Demand" against the current list.
        item = New WaterDemand(Common.Identified.UtilFuncs.GenerateTempName("Water Demand", , myDemands),
                                     Me)

    End Sub

#End Region

#End Region

#Region "Property getters"

#End Region

#Region "Table display support"
    Private Shared Sub GetDemandsProperties(wd As WaterDemand, ByRef pe As PropertyEntry,
                                            Optional ByVal style As PropertyStyle = Nothing)

        ' A missing style falls back to POWER_STYLE.
        If style Is Nothing Then style = PropertyEntry.POWER_STYLE

        'Name isn't shown on the table so this has to be shown here so user can be sure that they are, e.g., editting min load, not max load.
        If wd.LoadTier IsNot Nothing Then _
            pe.AddSubProperty("Tier", wd.LoadTier.StringID)

        ' Come right out and give (derived) user load values, too.
        ' see also WaterDemand.StatusNotes
        Dim tri = wd.LoadValues
        ' The displayed values are the base demand scaled by each load factor. Example: with a
        ' base demand of 2 and factors 0.5, 1 and 1.5, the table shows Min 1, Average 2 and Max 3.
        Dim n = wd.BaseDemand
        pe.AddSubProperty("Min", n * tri.First, ,, style)
        pe.AddSubProperty("Average", n * tri.Second, ,, style)
        pe.AddSubProperty("Max", n * tri.Third, ,, style)

        If Not String.IsNullOrEmpty(wd.Notes) Then pe.AddSubProperty("Notes", wd.Notes)

    End Sub

#End Region

#Region "Private utility functions"
    ''' <summary>
    ''' Forces recalculation of the load stat cache when it is next used.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearLoadStatCache()

        ' Both caches are dropped together so neither outlives a change to the data the other is
        ' built from.
        _lStatCache = Nothing
        _mlStatCache = Nothing

    End Sub

#End Region

#Region "Event Handling"
    ''' <summary>
    ''' Handles generic events that require clearing the load stat cache.
    ''' </summary>
    ''' <param name="sender">The entity being modified.</param>
    ''' <param name="args">Ignored.</param>
    ''' <remarks></remarks>
    Private Sub me_ClearLoadStatCache(ByVal sender As Object, ByVal args As Object)

        ClearLoadStatCache()

    End Sub
#End Region

#Region "Initialization"

#End Region

#Region "Private Event handlers"

    ''' <summary>
    ''' Used to synchronize the name of the load configuration with the name of the constituent time series.
    ''' </summary>
    ''' <param name="who">The junction whose name has changed</param>
    ''' <param name="args">The old and new names</param>
    ''' ''' <remarks></remarks>
    Private Sub tlConfig_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))


        ' The cast assumes the sender is a WaterDemand. me_AddingLoadDataSet throws for any other
        ' type, so only WaterDemand items get this handler.
        entity_ChangingStringID(Of Guid, LoadDataWithTier)(CType(who, WaterDemand), Me, myDemands, "Water Demand", args)

    End Sub

#End Region

#Region "Internal communication allowances"

#End Region

#Region "Private utility functions"

    Private Sub DuplicateAll(Of ET As IEntity)(from As IReadOnlyCollection(Of ET),
                                                    into As IKeyedCollection(Of Guid, ET), copyUID As Boolean)
        For Each it In from
            ' A clone keeps the source's GUID only when copyUID is True.
            Dim clo = CType(it.Clone(copyUID), ET)
            into.Add(clo)
            ' The clone's own IDs are absorbed before the old-to-new mapping is recorded.
            IDMapManager.AbsorbFrom(clo)


            ' When new GUIDs are issued, the source is mapped to its clone so references to the
            ' original can be redirected.
            If Not copyUID Then IDMapManager(it) = clo.GUID

        Next
    End Sub
#End Region

#Region "Loading and Demands Dataset Event Handlers"

    Private Sub me_AddedLoadDataSet(ByVal sender As ILoadContainer, ByVal args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
            Handles Me.AddedLoadDataSet

        ClearLoadStatCache()
        ' The handlers attached here make later edits to the series clear the stat cache.
        AddLoadDataSetHandlers(args.Item)

    End Sub

    Private Sub me_RemovedLoadDataSet(ByVal sender As ILoadContainer, ByVal args As ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
            Handles Me.RemovedLoadDataSet

        ' The handlers are detached before the cache is cleared, so later edits to a removed data
        ' set no longer touch this junction's cache.
        RemoveLoadDataSetHandlers(args.Item)
        ClearLoadStatCache()

    End Sub

    Private Sub AddLoadDataSetHandlers(ByVal tlc As LoadDataWithTier)

        AddHandler tlc.ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        AddHandler tlc.ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache

    End Sub
    Private Sub RemoveLoadDataSetHandlers(ByVal tlc As LoadDataWithTier)

        RemoveHandler tlc.ChangedLoadDataList, AddressOf me_ClearLoadStatCache
        RemoveHandler tlc.ChangedLoadDataListItem, AddressOf me_ClearLoadStatCache

    End Sub

    ''' <summary>
    ''' Any change to interval, period or their units changes the number of periods, so every demand
    ''' series is resized.
    ''' </summary>
    Private Sub me_CausesDataListResize(ByVal sender As ILoadContainer, ByVal args As UndoPackEventArgs) _
            Handles Me.ChangedInterval, Me.ChangedIntervalUnits, Me.ChangedPeriod, Me.ChangedPeriodUnits

        ClearLoadStatCache()

        ' While resizing is suspended, the series keep their length even though the settings
        ' changed. Only the stat cache is cleared.
        If Not _resizeSuspended Then
            For Each tlConfig In myDemands
                ' The resize goes into the same undo pack as the setting change that caused it.
                tlConfig.LoadDataList(args.UndoPack) = tlConfig.ResizeDataList(numTimePeriods(TimeAccumulation.Units.DAYS))
            Next
        End If
    End Sub

    Private Sub me_AddingLoadDataSet(ByVal sender As ILoadContainer, ByVal args As ModifyingListEventArgs(Of LoadDataWithTier)) _
            Handles Me.AddingLoadDataSet

        ' A wrong type throws instead of cancelling, unlike the duplicate-name and size-limit
        ' cases.
        If Not TypeOf (args.Item) Is WaterDemand Then _
            Throw New ApplicationError(
                "A water junction must receive data sets of type WaterDemand.  Cannot accept the provided " &
                args.Item.GetType.Name & ".")

        ' The count is taken before the add, so at most MaxDataSets data sets are ever accepted.
        If LoadDataSets.Count >= MaxDataSets Then args.CancelWithReason(FirstCharUpper(GetTypeAndIDString) & " already has the maximum allowable number of data sets (" & MaxDataSets.ToString & ").", LogCategories.Error)

    End Sub
#End Region

#End Region


End Class
