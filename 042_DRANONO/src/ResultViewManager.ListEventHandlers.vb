' Re-publishes change notifications from the manager's filter, time-period and solver-run-info
' lists as events of the manager itself, so listeners subscribe to one entity instead of to each
' list. Each list follows the same cycle. A "-ing" handler fills in a readable Context and
' forwards the pending change, and an "After" handler forwards the after-change notice. An "-ed"
' handler raises PropertyChanged, keeps per-item listeners and the selected-solution cache in
' step, records an undo entry in a pack resolved for the list, and forwards that pack with the
' args. "Canceled" notices pass through unchanged, and every CreateNewItem handler throws, so
' items must be built elsewhere and inserted ready-made.
Imports Entities = Common.Entities
Imports Undoing = Common.Undoing
Imports Events = Common.Events
Imports Common.Entities
Imports Common.Util
Imports Common.Databinding
Imports Common.Collections
Imports Common.XMLSerialization
Imports Common.Identified
Imports Common.Containers

Partial Public Class ResultViewManager
  Inherits Entities.Entity


#Region "Collection event handlers"

  ''' <summary>
  ''' Runs once a highlight filter is already in the list. PropertyChanged, listener wiring and the
  ''' cache reset all happen before the undo check, so bindings and item hooks stay correct even
  ''' when no undo pack exists and the method returns early.
  ''' </summary>
  Private Sub myHilFilters_AddedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of ISolutionFilter)) Handles myHilFilters.AddedItem
    RaisePropertyChanged("HighlightFilters")
    AddHighlightFilterListeners(args.Item)
    ClearSelectedSolCache()
    ' ResolveUndoPack is given both the list and the AddedHighlightFilter delegate; a Nothing
    ' result means there is nowhere to record the change, and then the AddedHighlightFilter event
    ' is not raised at all.
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myHilFilters, AddedHighlightFilterEvent)
    If (pack Is Nothing) Then Return
    ' The insert entry stores the item together with the index it landed at, so undo can take it
    ' out of that slot. The cast to IStringIdentified throws InvalidCastException for an item that
    ' does not implement it, and that happens after the item is already in the list.
    pack.Add(New Undoing.UndoableListInsert(Of ISolutionFilter)(myHilFilters, args.Item, args.Index, "Add """ & CType(args.Item, IStringIdentified).StringID & """" & " to " & GetTypeAndIDString() & "."))
    RaiseEvent AddedHighlightFilter(Me, New Events.ModifiedListWithUndoEventArgs(Of ISolutionFilter)(args, pack))
  End Sub

  ''' <summary>
  ''' Cancel notices carry no undo work and are forwarded with the original args.
  ''' </summary>
  Private Sub myHilFilters_AddItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ISolutionFilter)) Handles myHilFilters.AddItemCanceled
    RaiseEvent AddHighlightFilterCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Context is set only when someone handles RemovingHighlightFilter, so the description string is
  ''' never built when there is no listener to read it.
  ''' </summary>
  Private Sub myHilFilters_RemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ISolutionFilter)) Handles myHilFilters.RemovingItem
    If (Not RemovingHighlightFilterEvent Is Nothing) Then
      args.Context = "Removal of highlight filter """ & CType(args.Item, IStringIdentified).StringID & """ from " & GetTypeAndIDString() & "."
      RaiseEvent RemovingHighlightFilter(Me, args)
    End If
  End Sub

  ''' <summary>
  ''' The after-removal notice is forwarded as is, with the same args object.
  ''' </summary>
  Private Sub myHilFilters_AfterRemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ISolutionFilter)) Handles myHilFilters.AfterRemovingItem
    RaiseEvent AfterRemovingHighlightFilter(Me, args)
  End Sub

  ''' <summary>
  ''' Mirror of the add handler: the listeners attached by AddHighlightFilterListeners on add are
  ''' detached here, and the cache is reset before the undo check.
  ''' </summary>
  Private Sub myHilFilters_RemovedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of ISolutionFilter)) Handles myHilFilters.RemovedItem
    RaisePropertyChanged("HighlightFilters")
    RemoveHighlightFilterListeners(args.Item)
    ClearSelectedSolCache()
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myHilFilters, RemovedHighlightFilterEvent)
    If (pack Is Nothing) Then Return
    ' The checked remove entry keeps the old index, so undo can put the filter back at its former
    ' position rather than at the end.
    pack.Add(New Undoing.CheckedUndoableListRemove(Of ISolutionFilter)(myHilFilters, args.Item, args.Index, "Remove highlight filter """ & CType(args.Item, IStringIdentified).StringID & """ from " & GetTypeAndIDString() & "."))
    RaiseEvent RemovedHighlightFilter(Me, New Events.ModifiedListWithUndoEventArgs(Of ISolutionFilter)(args, pack))
  End Sub

  Private Sub myHilFilters_RemoveItemCanceled(ByVal sender As Object, ByVal args As Events.ModifyListCanceledEventArgs(Of ISolutionFilter)) Handles myHilFilters.RemoveItemCanceled
    RaiseEvent RemoveHighlightFilterCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' The pending move is described with its current Index and target NewIndex; after the move the
  ''' same two positions arrive as OldIndex and Index in MovedItem.
  ''' </summary>
  Private Sub myHilFilters_MovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter)) Handles myHilFilters.MovingItem
    If (Not MovingHighlightFilterEvent Is Nothing) Then
      args.Context = "Move of highlight filter """ & CType(args.Item, IStringIdentified).StringID & """ in " & GetTypeAndIDString() & " from index " & args.Index & " to " & args.NewIndex & "."
      RaiseEvent MovingHighlightFilter(Me, args)
    End If
  End Sub

  Private Sub myHilFilters_AfterMovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of ISolutionFilter)) Handles myHilFilters.AfterMovingItem
    RaiseEvent AfterMovingHighlightFilter(Me, args)
  End Sub


  ''' <summary>
  ''' A move only changes order, so no listeners are touched and the selected-solution cache is left
  ''' alone here, unlike add and remove.
  ''' </summary>
  Private Sub myHilFilters_MovedItem(ByVal sender As Object, ByVal args As Common.Databinding.MovedListItemEventArgs(Of ISolutionFilter)) Handles myHilFilters.MovedItem
    RaisePropertyChanged("HighlightFilters")
    Dim pack As Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myHilFilters, MovedHighlightFilterEvent)
    If (pack Is Nothing) Then Return
    ' Move is found by name through reflection at run time; renaming it, or adding an overload on
    ' the list type, makes GetMethod return Nothing or throw AmbiguousMatchException.
    Dim method As Reflection.MethodInfo = myHilFilters.GetType.GetMethod("Move")
    ' The same Move method is stored twice with mirrored argument arrays: for a filter moved from
    ' index 2 to 5, one call gets (5, 2) and puts it back, the other gets (2, 5) and repeats the
    ' move.
    pack.Add(New Undoing.UndoableComplimentaryMethodCall(myHilFilters, method, method, New Object() {args.Index, args.OldIndex}, New Object() {args.OldIndex, args.Index}, "Move highlight filter """ & CType(args.Item, IStringIdentified).StringID & """ in " & GetTypeAndIDString() & " from index " & args.OldIndex & " to " & args.Index & "."))
    RaiseEvent MovedHighlightFilter(Me, New Common.Databinding.MovedListItemWithUndoEventArgs(Of ISolutionFilter)(args, pack))
  End Sub

  Private Sub myHilFilters_MoveItemCanceled(ByVal sender As Object, ByVal args As Common.Databinding.MoveListItemCanceledEventArgs(Of ISolutionFilter)) Handles myHilFilters.MoveItemCanceled
    RaiseEvent MoveHighlightFilterCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Throwing here stops the collection from producing an item on its own; highlight filters only
  ''' enter the list through an explicit add of a finished object.
  ''' </summary>
  Private Sub myHilFilters_CreateNewItem(ByVal forList As Object, ByRef item As ISolutionFilter) Handles myHilFilters.CreateNewItem
    Throw New Common.Exceptions.ApplicationError("Highlight filters cannot be created by the collection.")
  End Sub

  ''' <summary>
  ''' Color filters follow the highlight-filter cycle, with an AddingItem step that names the filter
  ''' in Context before it is inserted, again only when a listener exists.
  ''' </summary>
  Private Sub myColorFilters_AddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of IColorFilter)) Handles myColorFilters.AddingItem
    If (Not AddingColorFilterEvent Is Nothing) Then
      args.Context = "Addition of color filter """ & CType(args.Item, IStringIdentified).StringID & """ to " & GetTypeAndIDString() & "."
      RaiseEvent AddingColorFilter(Me, args)
    End If
  End Sub

  Private Sub myColorFilters_AfterAddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of IColorFilter)) Handles myColorFilters.AfterAddingItem
    RaiseEvent AfterAddingColorFilter(Me, args)
  End Sub

  ''' <summary>
  ''' Same order as for highlight filters: notify, hook the new color filter, drop the
  ''' selected-solution cache, then record undo only if a pack resolves.
  ''' </summary>
  Private Sub myColorFilters_AddedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of IColorFilter)) Handles myColorFilters.AddedItem
    RaisePropertyChanged("ColorFilters")
    AddColorFilterListeners(args.Item)
    ' Cleared on every add and every remove of a color filter, so no cached selection outlives a
    ' change to the filter set.
    ClearSelectedSolCache()
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myColorFilters, AddedColorFilterEvent)
    If (pack Is Nothing) Then Return
    pack.Add(New Undoing.UndoableListInsert(Of IColorFilter)(myColorFilters, args.Item, args.Index, "Add """ & CType(args.Item, IStringIdentified).StringID & """" & " to " & GetTypeAndIDString() & "."))
    RaiseEvent AddedColorFilter(Me, New Events.ModifiedListWithUndoEventArgs(Of IColorFilter)(args, pack))
  End Sub

  Private Sub myColorFilters_AddItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of IColorFilter)) Handles myColorFilters.AddItemCanceled
    RaiseEvent AddColorFilterCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' The removal Context is built only for an existing RemovingColorFilter handler, matching the
  ''' highlight-filter handler.
  ''' </summary>
  Private Sub myColorFilters_RemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of IColorFilter)) Handles myColorFilters.RemovingItem
    If (Not RemovingColorFilterEvent Is Nothing) Then
      args.Context = "Removal of color filter """ & CType(args.Item, IStringIdentified).StringID & """ from " & GetTypeAndIDString() & "."
      RaiseEvent RemovingColorFilter(Me, args)
    End If
  End Sub

  Private Sub myColorFilters_AfterRemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of IColorFilter)) Handles myColorFilters.AfterRemovingItem
    RaiseEvent AfterRemovingColorFilter(Me, args)
  End Sub

  ''' <summary>
  ''' Listeners come off and the cache is cleared before the undo check, so both happen even when no
  ''' pack resolves and the RemovedColorFilter event is skipped.
  ''' </summary>
  Private Sub myColorFilters_RemovedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of IColorFilter)) Handles myColorFilters.RemovedItem
    RaisePropertyChanged("ColorFilters")
    RemoveColorFilterListeners(args.Item)
    ClearSelectedSolCache()
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myColorFilters, RemovedColorFilterEvent)
    If (pack Is Nothing) Then Return
    pack.Add(New Undoing.CheckedUndoableListRemove(Of IColorFilter)(myColorFilters, args.Item, args.Index, "Remove color filter """ & CType(args.Item, IStringIdentified).StringID & """ from " & GetTypeAndIDString() & "."))
    RaiseEvent RemovedColorFilter(Me, New Events.ModifiedListWithUndoEventArgs(Of IColorFilter)(args, pack))
  End Sub

  Private Sub myColorFilters_RemoveItemCanceled(ByVal sender As Object, ByVal args As Events.ModifyListCanceledEventArgs(Of IColorFilter)) Handles myColorFilters.RemoveItemCanceled
    RaiseEvent RemoveColorFilterCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Index is the current position and NewIndex the target; for the MovedItem handler the same
  ''' values become OldIndex and Index.
  ''' </summary>
  Private Sub myColorFilters_MovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of IColorFilter)) Handles myColorFilters.MovingItem
    If (Not MovingColorFilterEvent Is Nothing) Then
      args.Context = "Move of color filter """ & CType(args.Item, IStringIdentified).StringID & """ in " & GetTypeAndIDString() & " from index " & args.Index & " to " & args.NewIndex & "."
      RaiseEvent MovingColorFilter(Me, args)
    End If
  End Sub

  Private Sub myColorFilters_AfterMovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of IColorFilter)) Handles myColorFilters.AfterMovingItem
    RaiseEvent AfterMovingColorFilter(Me, args)
  End Sub

  ''' <summary>
  ''' Same mirrored Move pair as for highlight filters: a filter moved from 0 to 3 is recorded as
  ''' the calls (3, 0) and (0, 3).
  ''' </summary>
  Private Sub myColorFilters_MovedItem(ByVal sender As Object, ByVal args As Common.Databinding.MovedListItemEventArgs(Of IColorFilter)) Handles myColorFilters.MovedItem
    RaisePropertyChanged("ColorFilters")
    Dim pack As Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(myColorFilters, MovedColorFilterEvent)
    If (pack Is Nothing) Then Return
    Dim method As Reflection.MethodInfo = myColorFilters.GetType.GetMethod("Move")
    pack.Add(New Undoing.UndoableComplimentaryMethodCall(myColorFilters, method, method, New Object() {args.Index, args.OldIndex}, New Object() {args.OldIndex, args.Index}, "Move color filter """ & CType(args.Item, IStringIdentified).StringID & """ in " & GetTypeAndIDString() & " from index " & args.OldIndex & " to " & args.Index & "."))
    RaiseEvent MovedColorFilter(Me, New Common.Databinding.MovedListItemWithUndoEventArgs(Of IColorFilter)(args, pack))
  End Sub

  Private Sub myColorFilters_MoveItemCanceled(ByVal sender As Object, ByVal args As Common.Databinding.MoveListItemCanceledEventArgs(Of IColorFilter)) Handles myColorFilters.MoveItemCanceled
    RaiseEvent MoveColorFilterCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' As for highlight filters, the collection may not make color filters by itself.
  ''' </summary>
  Private Sub myColorFilters_CreateNewItem(ByVal forList As Object, ByRef item As IColorFilter) Handles myColorFilters.CreateNewItem
    Throw New Common.Exceptions.ApplicationError("Color filters cannot be created by the collection.")
  End Sub

  ''' <summary>
  ''' Time periods are DateRange values, not IStringIdentified, so their text comes from ToString
  ''' rather than a StringID cast.
  ''' </summary>
  Private Sub mySelTimePer_AddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of DateRange)) Handles mySelTimePers.AddingItem
    If (Not AddingSelectedTimePeriodEvent Is Nothing) Then
      args.Context = "Addition of selected time period """ & args.Item.ToString() & """ to " & GetTypeAndIDString() & "."
      RaiseEvent AddingSelectedTimePeriod(Me, args)
    End If
  End Sub

  Private Sub mySelTimePer_AfterAddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of DateRange)) Handles mySelTimePers.AfterAddingItem
    RaiseEvent AfterAddingSelectedTimePeriod(Me, args)
  End Sub

  ''' <summary>
  ''' On add only PropertyChanged and undo are needed; there is no listener wiring or cache reset
  ''' for periods. The period sits at args.Index and undo removes it from there.
  ''' </summary>
  Private Sub mySelTimePer_AddedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of DateRange)) Handles mySelTimePers.AddedItem
    RaisePropertyChanged("SelectedTimePeriods")
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(mySelTimePers, AddedSelectedTimePeriodEvent)
    If (pack Is Nothing) Then Return
    pack.Add(New Undoing.UndoableListInsert(Of DateRange)(mySelTimePers, args.Item, args.Index, "Add selected time period """ & args.Item.ToString() & """ to " & GetTypeAndIDString() & "."))
    RaiseEvent AddedSelectedTimePeriod(Me, New Events.ModifiedListWithUndoEventArgs(Of DateRange)(args, pack))
  End Sub

  Private Sub mySelTimePer_AddItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of DateRange)) Handles mySelTimePers.AddItemCanceled
    RaiseEvent AddSelectedTimePeriodCanceled(Me, args)
  End Sub

  Private Sub mySelTimePer_RemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of DateRange)) Handles mySelTimePers.RemovingItem
    If (Not RemovingSelectedTimePeriodEvent Is Nothing) Then
      args.Context = "Removal of selected time period """ & args.Item.ToString() & """ from " & GetTypeAndIDString() & "."
      RaiseEvent RemovingSelectedTimePeriod(Me, args)
    End If
  End Sub

  Private Sub mySelTimePer_AfterRemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of DateRange)) Handles mySelTimePers.AfterRemovingItem
    RaiseEvent AfterRemovingSelectedTimePeriod(Me, args)
  End Sub

  ''' <summary>
  ''' The checked remove entry keeps args.Index so undo restores the period at the same position;
  ''' without a pack the RemovedSelectedTimePeriod event is skipped, though PropertyChanged was
  ''' already raised.
  ''' </summary>
  Private Sub mySelTimePer_RemovedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of DateRange)) Handles mySelTimePers.RemovedItem
    RaisePropertyChanged("SelectedTimePeriods")
    Dim pack As Common.Undoing.IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(mySelTimePers, RemovedSelectedTimePeriodEvent)
    If (pack Is Nothing) Then Return
    pack.Add(New Undoing.CheckedUndoableListRemove(Of DateRange)(mySelTimePers, args.Item, args.Index, "Remove selected time period """ & args.Item.ToString() & """ from " & GetTypeAndIDString() & "."))
    RaiseEvent RemovedSelectedTimePeriod(Me, New Events.ModifiedListWithUndoEventArgs(Of DateRange)(args, pack))
  End Sub

  Private Sub mySelTimePer_RemoveItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of DateRange)) Handles mySelTimePers.RemoveItemCanceled
    RaiseEvent RemoveSelectedTimePeriodCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Periods must be built by the caller and added; the collection cannot create a default one.
  ''' </summary>
  Private Sub mySelTimePer_CreateNewItem(ByVal forList As Object, ByRef item As DateRange) Handles mySelTimePers.CreateNewItem
    Throw New Common.Exceptions.ApplicationError("Selected time periods cannot be created by the collection.")
  End Sub

  ''' <summary>
  ''' Solver run infos are named by their own GetTypeAndIDString in Context, rather than by a
  ''' StringID cast.
  ''' </summary>
  Private Sub mySRIs_AddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) Handles mySRIs.AddingItem
    If (Not AddingSolverRunInfoEvent Is Nothing) Then
      args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to " & Me.GetTypeAndIDString() & "."
      RaiseEvent AddingSolverRunInfo(Me, args)
    End If
  End Sub

  Private Sub mySRIs_AfterAddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) Handles mySRIs.AfterAddingItem
    RaiseEvent AfterAddingSolverRunInfo(Me, args)
  End Sub

  ''' <summary>
  ''' Undo creation is delegated to Entities.UtilFuncs.CreateUndoableListInsert, which receives the
  ''' list, the event delegate, the args and this manager, with an empty description string.
  ''' </summary>
  Private Sub mySRIs_AddedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of SolverRunInfo)) Handles mySRIs.AddedItem
    RaisePropertyChanged("SolverRunInfos")
    Dim pack As Common.Undoing.IUndoPack = Entities.UtilFuncs.CreateUndoableListInsert(mySRIs, AddedSolverRunInfoEvent, args, Me, "")
    ' Only a pack that resolved leads to AddedSolverRunInfo; PropertyChanged has already been
    ' raised either way.
    If (Not pack Is Nothing) Then
      RaiseEvent AddedSolverRunInfo(Me, New Events.ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, pack))
    End If
  End Sub

  Private Sub mySRIs_AddItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SolverRunInfo)) Handles mySRIs.AddItemCanceled
    RaiseEvent AddSolverRunInfoCanceled(Me, args)
  End Sub

  Private Sub mySRIs_RemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) Handles mySRIs.RemovingItem
    If (Not RemovingSolverRunInfoEvent Is Nothing) Then
      args.Context = "Removal of " & args.Item.GetTypeAndIDString() & " from " & Me.GetTypeAndIDString() & "."
      RaiseEvent RemovingSolverRunInfo(Me, args)
    End If
  End Sub

  Private Sub mySRIs_AfterRemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) Handles mySRIs.AfterRemovingItem
    RaiseEvent AfterRemovingSolverRunInfo(Me, args)
  End Sub

  Private Sub mySRIs_RemovedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of SolverRunInfo)) Handles mySRIs.RemovedItem
    RaisePropertyChanged("SolverRunInfos")
    ' Same delegation for removal, through the checked remove helper, again with an empty
    ' description.
    Dim pack As Common.Undoing.IUndoPack = Entities.UtilFuncs.CreateCheckedUndoableListRemove(mySRIs, RemovedSolverRunInfoEvent, args, Me, "")
    If (Not pack Is Nothing) Then
      RaiseEvent RemovedSolverRunInfo(Me, New Events.ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, pack))
    End If
  End Sub

  Private Sub mySRIs_RemoveItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SolverRunInfo)) Handles mySRIs.RemoveItemCanceled
    RaiseEvent RemoveSolverRunInfoCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' The moving Context text comes from MakeMovingItemContext rather than being built inline, and
  ''' only when a MovingSolverRunInfo handler exists.
  ''' </summary>
  Private Sub mySRIs_MovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of SolverRunInfo)) Handles mySRIs.MovingItem
    If (Not MovingSolverRunInfoEvent Is Nothing) Then
      args.Context = Entities.UtilFuncs.MakeMovingItemContext(Of SolverRunInfo)(Me, args)
      RaiseEvent MovingSolverRunInfo(Me, args)
    End If
  End Sub

  Private Sub mySRIs_AfterMovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of SolverRunInfo)) Handles mySRIs.AfterMovingItem
    RaiseEvent AfterMovingSolverRunInfo(Me, args)
  End Sub

  ''' <summary>
  ''' Unlike the other lists, no pack is looked up through ResolveUndoPack here. The helper builds
  ''' the move undo only when MovedSolverRunInfo has handlers, and the event is then raised with
  ''' whatever pack the helper returned, without a Nothing check.
  ''' </summary>
  Private Sub mySRIs_MovedItem(ByVal sender As Object, ByVal args As Common.Databinding.MovedListItemEventArgs(Of SolverRunInfo)) Handles mySRIs.MovedItem
    RaisePropertyChanged("SolverRunInfos")
    If (Not MovedSolverRunInfoEvent Is Nothing) Then
      Dim pack As Common.Undoing.IUndoPack = Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, mySRIs, args)
      RaiseEvent MovedSolverRunInfo(Me, New Common.Databinding.MovedListItemWithUndoEventArgs(Of SolverRunInfo)(args, pack))
    End If
  End Sub

  Private Sub mySRIs_MoveItemCanceled(ByVal sender As Object, ByVal args As Common.Databinding.MoveListItemCanceledEventArgs(Of SolverRunInfo)) Handles mySRIs.MoveItemCanceled
    RaiseEvent MoveSolverRunInfoCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Run infos, too, must be built outside the collection and inserted.
  ''' </summary>
  Private Sub mySRIs_CreateNewItem(ByVal forList As Object, ByRef item As SolverRunInfo) Handles mySRIs.CreateNewItem
    Throw New Common.Exceptions.ApplicationError("A ResultViewManager cannot create a new SolverRunInfo via the collection.")
  End Sub

  ''' <summary>
  ''' The selected subset of run infos names items by ToString in Context, whereas mySRIs uses
  ''' GetTypeAndIDString for items of the same type.
  ''' </summary>
  Private Sub mySelSRIs_AddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) Handles mySelSRIs.AddingItem
    If (Not AddingSelectedRunInfoEvent Is Nothing) Then
      args.Context = "Addition of selected solver run info """ & args.Item.ToString() & """ to " & GetTypeAndIDString() & "."
      RaiseEvent AddingSelectedRunInfo(Me, args)
    End If
  End Sub

  ''' <summary>
  ''' Forwards the after-add notice for a selected run info, passing the same args object the list
  ''' raised.
  ''' </summary>
  Private Sub mySelSRIs_AfterAddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) Handles mySelSRIs.AfterAddingItem
    RaiseEvent AfterAddingSelectedRunInfo(Me, args)
  End Sub


#End Region
End Class
