' Gives ResultViewManager lookups over solver run data, the logic that turns its filter lists into
' per-configuration decisions and colors, and handlers that pass on change notifications from the
' visibility, selection and highlight filter lists. Lookups find a solver's SolverRunInfo in
' mySRIs and then read its IterationDataSet either by position or through the set's
' highest-iteration data under a reading lock. The filter helpers combine the user lists with the
' _autoVis and color filters, each in a fixed order of precedence. The list handlers add a context
' string to "ing" notifications, and on "ed" notifications they raise PropertyChanged, may clear a
' cache and record an undo step before raising the matching event of this class.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Drawing
Imports Common.Undoing
Imports Common.Util
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Entities
Imports System.Runtime.CompilerServices

Partial Public Class ResultViewManager
    Inherits Entity

#Region "Utility functions"

    ''' <summary>
    ''' Linear search comparing by reference (Is), so only the exact solver instance matches;
    ''' returns Nothing when the solver has no run info in mySRIs.
    ''' </summary>
    Protected ReadOnly Property RunInfo(ofSolver As SolverInterface) As SolverRunInfo
        Get
            For Each sri As SolverRunInfo In mySRIs
                If sri.Solver Is ofSolver Then Return sri
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Position of the last entry in the set; -1 when no iterations are recorded.
    ''' </summary>
    Protected Function GetLastIterationIndex(ofSols As SolverRunInfo) As Integer
        Return ofSols.AllData.Count - 1
    End Function
    ''' <summary>
    ''' Reads by position without taking the set's reading lock and expects at least one entry; with
    ''' none, the index passed is -1. The number comes from the first IterationData of the last
    ''' entry.
    ''' </summary>
    Protected Function GetLastIterationNumber(ofSols As SolverRunInfo) As Integer
        Dim allitdat As IterationDataSet = ofSols.AllData
        Return allitdat.AllData(allitdat.Count - 1).First.Iteration
    End Function
    ''' <summary>
    ''' itIndex is a position in the set; this returns the iteration number stored on that
    ''' position's first data item.
    ''' </summary>
    Protected Function GetIterationNumber(ofSols As SolverRunInfo, itIndex As Integer) As Integer
        Return ofSols.AllData.AllData(itIndex).First.Iteration
    End Function
    ''' <summary>
    ''' Only the first item of the entry at that position is returned.
    ''' </summary>
    Protected Function GetIterationData(ofSols As SolverRunInfo, itIndex As Integer) As IterationData
        Return ofSols.AllData.AllData(itIndex).First 'includes configurations and function evaluations in 1 object.
    End Function
    ''' <summary>
    ''' Unlike GetLastIterationNumber, this uses HighestIterationData rather than the last position,
    ''' and reads it while holding the set's reading lock. The Finally releases the lock even if
    ''' reading throws. Returns Nothing when there is no highest data or it holds no items.
    ''' </summary>
    Protected Function GetLastIterationData(ofSols As SolverRunInfo) As IterationData
        Dim itDat As IterationDataSet = ofSols.AllData
        itDat.LockForReading(-1)
        Try
            Dim hItIts As Common.Collections.IReadOnlyList(Of IterationData) = itDat.HighestIterationData
            Return If(hItIts IsNot Nothing, hItIts.FirstOrDefault, Nothing)
        Finally
            itDat.ReleaseReadingLock()
        End Try
    End Function
    ''' <summary>
    ''' When there is no last iteration, passing True returns the shared EMPTY_KEYED_COL instead of
    ''' Nothing, so callers can loop over the result without a null check.
    ''' </summary>
    Protected Function GetLastConfigurations(ofSols As SolverRunInfo, Optional retEmptySetIfNotFound As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, SOSUpgradeConfiguration)
        Dim lastItDat As IterationData = GetLastIterationData(ofSols)
        If lastItDat IsNot Nothing Then Return lastItDat.Configurations
        Return If(retEmptySetIfNotFound, EMPTY_KEYED_COL, Nothing)
    End Function
    ''' <summary>
    ''' The Nothing check covers only an entry that is Nothing; an out-of-range itIndex is not
    ''' handled here.
    ''' </summary>
    Protected Function GetConfigurations(ofSols As SolverRunInfo, itIndex As Integer, Optional retEmptySetIfNotFound As Boolean = False) As IReadOnlyKeyedCollection(Of Guid, SOSUpgradeConfiguration)
        Dim lastItDat As IterationData = GetIterationData(ofSols, itIndex)
        If lastItDat IsNot Nothing Then Return lastItDat.Configurations
        Return If(retEmptySetIfNotFound, EMPTY_KEYED_COL, Nothing)
    End Function
    ''' <summary>
    ''' Rebuilds _allRFGroups from the selected run infos only (mySelSRIs), in their order and then
    ''' each solver's group order; the first matching group is kept. Each Contains check scans the
    ''' whole list, so cost grows with the square of the group count.
    ''' </summary>
    Protected Sub RefreshAllRFGroupsList()
        _allRFGroups.Clear()
        Dim comp As New IUniquelyIdentified.NonGUIDComparer(Of ResponseFunctionGroup)
        For Each sel As SolverRunInfo In mySelSRIs
            For Each rfg As ResponseFunctionGroup In sel.Solver.ResponseFunctionGroups
                'ensure we are not adding the same RFG multiple times unless it is a duplicate (meaning the underlying function set has an issue)
                If Not _allRFGroups.Contains(rfg, comp) Then _allRFGroups.Add(rfg)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Logical AND: stops at the first filter that rejects, and an empty list means every
    ''' configuration is visible.
    ''' </summary>
    Protected Function ApplyVisibilityFilters(toConfig As SOSUpgradeConfiguration) As Boolean
        For Each vf As ISolutionFilter In myVisFilters
            If Not vf(toConfig) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Selects when any user filter matches, with the auto filter acting only as a gate. An empty
    ''' list, or a list holding only the auto filter, selects nothing. Example with [auto, A, B]: a
    ''' configuration that passes auto, fails A and passes B is selected; one that fails auto is
    ''' not, whatever A and B say. The loop skips the auto filter because it has already been
    ''' checked as the gate.
    ''' </summary>
    Protected Function ApplySelectionFilters(toConfig As SOSUpgradeConfiguration) As Boolean
        If mySelFilters.Count = 0 Then Return False
        If mySelFilters.Count = 1 Then
            If mySelFilters(0) Is _autoVisSelFilter Then Return False
        Else
            If mySelFilters.Contains(_autoVisSelFilter) Then
                If Not _autoVisSelFilter(toConfig) Then Return False
            End If
        End If

        For Each sf As ISolutionFilter In mySelFilters
            If sf Is _autoVisSelFilter Then Continue For
            If sf(toConfig) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Same rule as ApplySelectionFilters, with _autoVisHilFilter as the gate: any non-auto
    ''' highlight filter must match, and the auto filter alone highlights nothing.
    ''' </summary>
    Protected Function ApplyHighlightFilters(toConfig As SOSUpgradeConfiguration) As Boolean
        If myHilFilters.Count = 0 Then Return False
        If myHilFilters.Count = 1 Then
            If myHilFilters(0) Is _autoVisHilFilter Then Return False
        Else
            If myHilFilters.Contains(_autoVisHilFilter) Then
                If Not _autoVisHilFilter(toConfig) Then Return False
            End If
        End If

        For Each hf As ISolutionFilter In myHilFilters
            If hf Is _autoVisHilFilter Then Continue For
            If hf(toConfig) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Color.Empty means a filter has no opinion. Precedence is: highlight color filter, then
    ''' selection color filter, then user filters from last added to first, then the meta filter,
    ''' then black. Example: if both the highlight and selection filters give Empty, and of three
    ''' user filters index 2 gives Empty while index 1 gives red, the result is red and index 0 is
    ''' never asked.
    ''' </summary>
    Protected Function ApplyColorFilters(toSolution As SolutionInfo) As Color
        Dim cf As Color
        cf = _hilColorFilter(toSolution)
        If cf <> Drawing.Color.Empty Then Return cf
        cf = _selColorFilter(toSolution)
        If cf <> Drawing.Color.Empty Then Return cf
        Dim ix As Integer = myColorFilters.Count - 1 'iterate over user filters in reverse order
        Do While ix >= 0
            cf = myColorFilters(ix)(toSolution)
            If cf <> Drawing.Color.Empty Then Return cf
            ix -= 1
        Loop
        cf = _metaColorFilter(toSolution)
        If cf <> Drawing.Color.Empty Then Return cf
        Return Drawing.Color.Black
    End Function
    ''' <summary>
    ''' Overload in which the caller supplies the highlighted and selected states, so the
    ''' recommended display colors replace the highlight and selection color filters. Highlighted
    ''' wins over selected. The user filters and the meta filter then follow the same order as the
    ''' other overload, ending in black.
    ''' </summary>
    Protected Function ApplyColorFilters(toSolution As SolutionInfo, isHighlighted As Boolean, isSelected As Boolean) As Color
        If isHighlighted Then Return SolutionDisplayProperties.RecommendedHighlightedSolProps.Color
        If isSelected Then Return SolutionDisplayProperties.RecommendedSelectedSolProps.Color
        Dim c As Color
        Dim ix As Integer = myColorFilters.Count - 1 'iterate over user filters in reverse order
        Do While ix >= 0
            c = myColorFilters(ix)(toSolution)
            If c <> Drawing.Color.Empty Then Return c
            ix -= 1
        Loop
        c = _metaColorFilter(toSolution)
        If c = Nothing OrElse c = Drawing.Color.Empty Then Return Drawing.Color.Black
        Return c
    End Function

#End Region

#Region "Visibility Filters"

    ''' <summary>
    ''' The check reads the event's backing delegate, so the context string is only built when
    ''' someone is listening. The same args object from the list is passed on with only Context set.
    ''' </summary>
    Private Sub myVisFilters_AddingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles myVisFilters.AddingItem
        If AddingVisibilityFilterEvent Is Nothing Then Return
        args.Context = "Addition of visibility filter """ & args.Item.StringID & """ to " & GetTypeAndIDString() & "."
        RaiseEvent AddingVisibilityFilter(Me, args)
    End Sub
    Private Sub myVisFilters_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles myVisFilters.AfterAddingItem
        RaiseEvent AfterAddingVisibilityFilter(Me, args)
    End Sub
    ''' <summary>
    ''' The listeners are hooked and the visible cache is cleared before the undo pack is resolved,
    ''' so both happen even when no pack is available. When ResolveUndoPack returns Nothing,
    ''' AddedVisibilityFilter is not raised at all. The undo step records the item and its insert
    ''' index.
    ''' </summary>
    Private Sub myVisFilters_AddedItem(sender As Object, args As ModifiedListEventArgs(Of ISolutionFilter)) Handles myVisFilters.AddedItem
        RaisePropertyChanged("VisibilityFilters")
        AddVisibilityFilterListeners(args.Item)
        ClearVisibleSolCache() 'changing visibility filters can change solution visibilities. Need to update cache.
        Dim undoPack As IUndoPack = ResolveUndoPack(Of ISolutionFilter)(myVisFilters, AddedVisibilityFilterEvent)
        If undoPack Is Nothing Then Return
        undoPack.Add(New UndoableListInsert(Of ISolutionFilter)(myVisFilters, args.Item, args.Index, "Add """ & args.Item.StringID & """ to " & GetTypeAndIDString() & "."))
        RaiseEvent AddedVisibilityFilter(Me, New ModifiedListWithUndoEventArgs(Of ISolutionFilter)(args, undoPack))
    End Sub
    Private Sub myVisFilters_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of ISolutionFilter)) Handles myVisFilters.AddItemCanceled
        RaiseEvent AddVisibilityFilterCanceled(Me, args)
    End Sub
    ''' <summary>
    ''' Mirrors the adding handler: the context is built only when there are listeners.
    ''' </summary>
    Private Sub myVisFilters_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles myVisFilters.RemovingItem
        If RemovingVisibilityFilterEvent Is Nothing Then Return
        args.Context = "Removal of visibility filter """ & args.Item.StringID & """ from " & GetTypeAndIDString() & "."
        RaiseEvent RemovingVisibilityFilter(Me, args)
    End Sub
    Private Sub myVisFilters_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles myVisFilters.AfterRemovingItem
        RaiseEvent AfterRemovingVisibilityFilter(Me, args)
    End Sub
    ''' <summary>
    ''' Mirrors the added handler: listeners are unhooked and the cache is cleared before any undo
    ''' work. The remove step keeps the item and its old index so it can be put back in place.
    ''' </summary>
    Private Sub myVisFilters_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of ISolutionFilter)) Handles myVisFilters.RemovedItem
        RaisePropertyChanged("VisibilityFilters")
        RemoveVisibilityFilterListeners(args.Item)
        ClearVisibleSolCache() 'changing visibility filters can change solution visibilities. Need to update cache.
        Dim undoPack As IUndoPack = ResolveUndoPack(Of ISolutionFilter)(myVisFilters, RemovedVisibilityFilterEvent)
        If undoPack Is Nothing Then Return
        undoPack.Add(New CheckedUndoableListRemove(Of ISolutionFilter)(myVisFilters, args.Item, args.Index, "Remove visibility filter """ & args.Item.StringID & """ from " & GetTypeAndIDString() & "."))
        RaiseEvent RemovedVisibilityFilter(Me, New ModifiedListWithUndoEventArgs(Of ISolutionFilter)(args, undoPack))
    End Sub
    Private Sub myVisFilters_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of ISolutionFilter)) Handles myVisFilters.RemoveItemCanceled
        RaiseEvent RemoveVisibilityFilterCanceled(Me, args)
    End Sub
    ''' <summary>
    ''' Before the move, Index is the current position and NewIndex is the target. Example: moving
    ''' from 0 to 2 gives Index=0 and NewIndex=2 here, then OldIndex=0 and Index=2 in the moved
    ''' handler.
    ''' </summary>
    Private Sub myVisFilters_MovingItem(sender As Object, args As MovingListItemEventArgs(Of ISolutionFilter)) Handles myVisFilters.MovingItem
        If MovingVisibilityFilterEvent Is Nothing Then Return
        args.Context = "Move of visibility filter """ & args.Item.StringID & """ in " & GetTypeAndIDString() & " from index " & CStr(args.Index) & " to " & CStr(args.NewIndex) & "."
        RaiseEvent MovingVisibilityFilter(Me, args)
    End Sub
    Private Sub myVisFilters_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of ISolutionFilter)) Handles myVisFilters.AfterMovingItem
        RaiseEvent AfterMovingVisibilityFilter(Me, args)
    End Sub
    ''' <summary>
    ''' The visible cache is not cleared because ApplyVisibilityFilters is an AND, which gives the
    ''' same result in any filter order. The undo step calls the list's Move method through
    ''' reflection, using the same index pair in opposite orders so that one call reverses the
    ''' other.
    ''' </summary>
    Private Sub myVisFilters_MovedItem(sender As Object, args As MovedListItemEventArgs(Of ISolutionFilter)) Handles myVisFilters.MovedItem
        RaisePropertyChanged("VisibilityFilters")
        Dim undoPack As IUndoPack = ResolveUndoPack(Of ISolutionFilter)(myVisFilters, MovedVisibilityFilterEvent)
        If undoPack Is Nothing Then Return
        Dim moI As System.Reflection.MethodInfo = myVisFilters.GetType.GetMethod("Move") 'get method to add undoable for after moving the item
        undoPack.Add(New UndoableComplimentaryMethodCall(myVisFilters, moI, moI, New Object() {args.Index, args.OldIndex}, New Object() {args.OldIndex, args.Index}, "Move visibility filter """ & args.Item.StringID & """ in " & GetTypeAndIDString() & " from index " & CStr(args.OldIndex) & " to " & CStr(args.Index) & "."))
        RaiseEvent MovedVisibilityFilter(Me, New MovedListItemWithUndoEventArgs(Of ISolutionFilter)(args, undoPack))
    End Sub
    Private Sub myVisFilters_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of ISolutionFilter)) Handles myVisFilters.MoveItemCanceled
        RaiseEvent MoveVisibilityFilterCanceled(Me, args)
    End Sub
    ''' <summary>
    ''' The lists cannot create blank filters; a filter must be built elsewhere and then added.
    ''' </summary>
    Private Sub myVisFilters_CreateNewItem(forList As Object, ByRef item As ISolutionFilter) Handles myVisFilters.CreateNewItem
        Throw New ApplicationError("Visibility filters cannot be created by the collection.")
    End Sub

#End Region

#Region "Selection Filters"

    ''' <summary>
    ''' Same pattern as the visibility handlers, with the context built only when there are
    ''' listeners.
    ''' </summary>
    Private Sub mySelFilters_AddingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles mySelFilters.AddingItem
        If AddingSelectionFilterEvent Is Nothing Then Return
        args.Context = "Addition of selection filter """ & args.Item.StringID & """ to " & GetTypeAndIDString() & "."
        RaiseEvent AddingSelectionFilter(Me, args)
    End Sub
    Private Sub mySelFilters_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles mySelFilters.AfterAddingItem
        RaiseEvent AfterAddingSelectionFilter(Me, args)
    End Sub
    ''' <summary>
    ''' Clears the selected cache, not the visible one. As with visibility, AddedSelectionFilter
    ''' fires only when an undo pack resolves.
    ''' </summary>
    Private Sub mySelFilters_AddedItem(sender As Object, args As ModifiedListEventArgs(Of ISolutionFilter)) Handles mySelFilters.AddedItem
        RaisePropertyChanged("SelectionFilters")
        AddSelectionFilterListeners(args.Item)
        ClearSelectedSolCache() 'changing selection filters can change solution selected states. Need to update cache.
        Dim undoPack As IUndoPack = ResolveUndoPack(Of ISolutionFilter)(mySelFilters, AddedSelectionFilterEvent)
        If undoPack Is Nothing Then Return
        undoPack.Add(New UndoableListInsert(Of ISolutionFilter)(mySelFilters, args.Item, args.Index, "Add """ & args.Item.StringID & """ to " & GetTypeAndIDString() & "."))
        RaiseEvent AddedSelectionFilter(Me, New ModifiedListWithUndoEventArgs(Of ISolutionFilter)(args, undoPack))
    End Sub
    Private Sub mySelFilters_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of ISolutionFilter)) Handles mySelFilters.AddItemCanceled
        RaiseEvent AddSelectionFilterCanceled(Me, args)
    End Sub
    ''' <summary>
    ''' The removal context is built only when RemovingSelectionFilter has listeners.
    ''' </summary>
    Private Sub mySelFilters_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles mySelFilters.RemovingItem
        If RemovingSelectionFilterEvent Is Nothing Then Return
        args.Context = "Removal of selection filter """ & args.Item.StringID & """ from " & GetTypeAndIDString() & "."
        RaiseEvent RemovingSelectionFilter(Me, args)
    End Sub
    Private Sub mySelFilters_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles mySelFilters.AfterRemovingItem
        RaiseEvent AfterRemovingSelectionFilter(Me, args)
    End Sub
    ''' <summary>
    ''' Unhooks listeners and clears the selected cache before the undo step, whose remove entry
    ''' keeps the item and its old index.
    ''' </summary>
    Private Sub mySelFilters_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of ISolutionFilter)) Handles mySelFilters.RemovedItem
        RaisePropertyChanged("SelectionFilters")
        RemoveSelectionFilterListeners(args.Item)
        ClearSelectedSolCache() 'changing selection filters can change solution selected states. Need to update cache.
        Dim undoPack As IUndoPack = ResolveUndoPack(Of ISolutionFilter)(mySelFilters, RemovedSelectionFilterEvent)
        If undoPack Is Nothing Then Return
        undoPack.Add(New CheckedUndoableListRemove(Of ISolutionFilter)(mySelFilters, args.Item, args.Index, "Remove selection filter """ & args.Item.StringID & """ from " & GetTypeAndIDString() & "."))
        RaiseEvent RemovedSelectionFilter(Me, New ModifiedListWithUndoEventArgs(Of ISolutionFilter)(args, undoPack))
    End Sub
    Private Sub mySelFilters_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of ISolutionFilter)) Handles mySelFilters.RemoveItemCanceled
        RaiseEvent RemoveSelectionFilterCanceled(Me, args)
    End Sub
    ''' <summary>
    ''' Index and NewIndex are the positions before and after the pending move.
    ''' </summary>
    Private Sub mySelFilters_MovingItem(sender As Object, args As MovingListItemEventArgs(Of ISolutionFilter)) Handles mySelFilters.MovingItem
        If MovingSelectionFilterEvent Is Nothing Then Return
        args.Context = "Move of selection filter """ & args.Item.StringID & """ in " & GetTypeAndIDString() & " from index " & CStr(args.Index) & " to " & CStr(args.NewIndex) & "."
        RaiseEvent MovingSelectionFilter(Me, args)
    End Sub
    Private Sub mySelFilters_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of ISolutionFilter)) Handles mySelFilters.AfterMovingItem
        RaiseEvent AfterMovingSelectionFilter(Me, args)
    End Sub
    ''' <summary>
    ''' No cache clear: ApplySelectionFilters treats the auto filter as a gate and ORs the rest, so
    ''' the order of filters does not change the outcome. The undo step replays Move with the index
    ''' pair reversed.
    ''' </summary>
    Private Sub mySelFilters_MovedItem(sender As Object, args As MovedListItemEventArgs(Of ISolutionFilter)) Handles mySelFilters.MovedItem
        RaisePropertyChanged("SelectionFilters")
        Dim undoPack As IUndoPack = ResolveUndoPack(Of ISolutionFilter)(mySelFilters, MovedSelectionFilterEvent)
        If undoPack Is Nothing Then Return
        Dim moI As System.Reflection.MethodInfo = mySelFilters.GetType.GetMethod("Move") 'get method to add undoable for after moving the item
        undoPack.Add(New UndoableComplimentaryMethodCall(mySelFilters, moI, moI, New Object() {args.Index, args.OldIndex}, New Object() {args.OldIndex, args.Index}, "Move selection filter """ & args.Item.StringID & """ in " & GetTypeAndIDString() & " from index " & CStr(args.OldIndex) & " to " & CStr(args.Index) & "."))
        RaiseEvent MovedSelectionFilter(Me, New MovedListItemWithUndoEventArgs(Of ISolutionFilter)(args, undoPack))
    End Sub
    Private Sub mySelFilters_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of ISolutionFilter)) Handles mySelFilters.MoveItemCanceled
        RaiseEvent MoveSelectionFilterCanceled(Me, args)
    End Sub
    ''' <summary>
    ''' Selection filters must be built elsewhere and then added.
    ''' </summary>
    Private Sub mySelFilters_CreateNewItem(forList As Object, ByRef item As ISolutionFilter) Handles mySelFilters.CreateNewItem
        Throw New ApplicationError("Selection filters cannot be created by the collection.")
    End Sub

#End Region

#Region "Highlight Filters"

    ''' <summary>
    ''' Same pattern for highlight filters: the context is built only when AddingHighlightFilter has
    ''' listeners.
    ''' </summary>
    Private Sub myHilFilters_AddingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles myHilFilters.AddingItem
        If AddingHighlightFilterEvent Is Nothing Then Return
        args.Context = "Addition of highlight filter """ & args.Item.StringID & """ to " & GetTypeAndIDString() & "."
        RaiseEvent AddingHighlightFilter(Me, args)
    End Sub
    ''' <summary>
    ''' Forwards the list's args unchanged, with this manager as the sender.
    ''' </summary>
    Private Sub myHilFilters_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of ISolutionFilter)) Handles myHilFilters.AfterAddingItem
        RaiseEvent AfterAddingHighlightFilter(Me, args)
    End Sub

#End Region

End Class
