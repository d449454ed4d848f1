' Keeps the view manager's structure map, structure selection, filter listeners and solution
' caches in step as solver run infos, filters and time periods are added or removed.
' `_structureMap` links each structure entity to a set of other entities tied to it, and
' `ContainsStructure` reads those links when deciding what stays selected. Adding a run info seeds
' time periods, merges its structure, adjusts the selection and assigns a display color; removal
' undoes these in reverse order. Filter and solver handlers clear the affected caches and then
' re-raise a manager-level event.
#Region "Option Statements"
Option Strict On
Option Explicit On
#End Region

#Region "Imports statements"
#End Region

Imports System.Drawing
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports System.Drawing.Drawing2D
Imports Common.Exceptions

Partial Public Class ResultViewManager
	Inherits Entity

#Region "Fields"

#End Region

#Region "Events"
#Region "Filters"
#End Region

#End Region

#Region "Constructors"
	''' <summary>
	''' Delegates to the named constructor overload with a fixed display name.
	''' </summary>
	Public Sub New()
		Me.New("Result View Manager")
	End Sub
#End Region

#Region "Methods"
#Region "Sim Structure Utils"
	''' <summary>
	''' Drops ent from the map and from the link set of every entity linked to it. If ent was a
	''' selected structure, the first linked entity takes its place so the structure stays selected.
	''' An entity absent from the map is ignored.
	''' </summary>
	Private Sub RemoveFromStructureMap(ByVal ent As IEntity, ByVal undos As IUndoPack)
		Dim nowChildren = FindHash(ent, False, False)
		If nowChildren Is Nothing Then Exit Sub
		If mySelStructures.Contains(ent) Then
			mySelStructures.Remove(ent)
			If nowChildren.Count > 0 Then mySelStructures.Add(nowChildren.First)
		End If

		For Each child In nowChildren
			Dim hash = FindHash(child, False, False)
			If hash IsNot Nothing Then hash.Remove(ent)
		Next
		_structureMap.Remove(ent)
	End Sub
	''' <summary>
	''' Linear scan that returns the first map entry whose key `NonGUIDEquals` the item. When none
	''' matches, the result is a default pair with a Nothing key and value, so callers must test Key
	''' rather than the pair.
	''' </summary>
	Private Function FindEquivalents(ByVal structureItem As IEntity) As KeyValuePair(Of IEntity, HashSet(Of IEntity))
		For Each kvp In _structureMap
			If structureItem.NonGUIDEquals(kvp.Key) Then Return kvp
		Next
		Return Nothing
	End Function
	''' <summary>
	''' With the default arguments a missing item throws. With throwIfNotFound False, a missing item
	''' either gets a new empty set added to the map (createIfNotFound True) or yields Nothing.
	''' createIfNotFound has no effect unless throwIfNotFound is False.
	''' </summary>
	Private Function FindHash(ByVal structureItem As IEntity, _
							  Optional ByVal throwIfNotFound As Boolean = True, _
							  Optional ByVal createIfNotFound As Boolean = False) As HashSet(Of IEntity)
		Dim ret As HashSet(Of IEntity) = Nothing
		If Not _structureMap.TryGetValue(structureItem, ret) Then
			If throwIfNotFound Then
				Throw New ApplicationError("Unable to find " + structureItem.GetTypeAndIDString + " in the structure map.")
			ElseIf createIfNotFound Then
				ret = New UIDHashSet(Of IEntity)(5)
				_structureMap.Add(structureItem, ret)
			End If
		End If
		Return ret
	End Function

#Region "SRI Happenings"
	''' <summary>
	''' mySRIs already contains the new item when this runs, so a count of 1 means this is the first
	''' run info. Only then is the time selection reset to every timeframe range of the system of
	''' systems.
	''' </summary>
	Private Sub me_AddedSolverRunInfo(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
			Handles Me.AddedSolverRunInfo
		If mySRIs.Count = 1 Then
			Dim ranges As IReadOnlySortedIndexSet(Of DateRange) = SystemOfSystems.EnumerateTimeframeRanges
			mySelTimePers.Clear(args.UndoPack)
			For Each range As DateRange In ranges
				mySelTimePers.Add(range, args.UndoPack)
			Next
		End If
		' The structure must be merged before `ManageStructureSelection`, because
		' `ContainsStructure` relies on the map's links to decide what to keep selected.
		MergeIntoStructure(args.Item.SystemOfSystems, args.UndoPack)
		mySelSRIs.Add(args.Item, args.UndoPack)
		ManageStructureSelection(args.Item, Nothing)

		'Pick the first series color that no other run info is using yet
		Dim newColor As Color = Drawing.Color.Empty
		' Takes the first palette color that no run's Display metadata uses. Example: with 3
		' palette colors all taken and 4 runs, the fallback below picks index 4 Mod 3 = 1.
		For Each candidate As Color In SERIES_COLORS
			Dim unused As Boolean = True
			For Each otherSRI As SolverRunInfo In mySRIs
				Dim meta As Object = RunInfoMeta(otherSRI).Item("Display")
				If meta IsNot Nothing Then
					Dim props As SolutionDisplayProperties = TryCast(meta, SolutionDisplayProperties)
					' Metadata that is not `SolutionDisplayProperties` is skipped rather than
					' counted as using a color.
					If props Is Nothing Then
						Continue For
					End If
					If props.Color = candidate Then
						unused = False
						Exit For
					End If
				End If
			Next
			If unused Then
				newColor = candidate
				Exit For
			End If
		Next
		If newColor = Drawing.Color.Empty Then newColor = SERIES_COLORS(mySRIs.Count Mod SERIES_COLORS.Count())
		RunInfoMeta(args.Item) = GetRunInfoMeta("Display", SolutionDisplayProperties.GetProps(newColor, 1.0F))
	End Sub
	''' <summary>
	''' Selection is adjusted before unmerging so the removed run's model links are still in the map
	''' when `ContainsStructure` checks them.
	''' </summary>
	Private Sub me_RemovedSolverRunInfo(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
			Handles Me.RemovedSolverRunInfo
		If mySRIs.Count = 0 Then mySelTimePers.Clear(args.UndoPack)
		mySelSRIs.Remove(args.Item, args.UndoPack)
		ManageStructureSelection(Nothing, args.Item)
		UnmergeFromStructure(args.Item.SystemOfSystems, args.UndoPack)
	End Sub
#End Region

	''' <summary>
	''' When no runs remain, everything is deselected only if the call comes from a removal.
	''' Otherwise it collects the models of the remaining runs, excluding the new one. Example:
	''' existing run A on model M1, new run B on M2 gives except={M1}; M2 is selected, except
	''' becomes {M1,M2}, and everything not linked to those two is deselected.
	''' </summary>
	Private Sub ManageStructureSelection(Optional ByVal newlyAddedSRI As SolverRunInfo = Nothing, _
										 Optional ByVal removedSRI As SolverRunInfo = Nothing)
		If mySRIs.Count = 0 Then
			If removedSRI Is Nothing Then
				'Do nothing
			Else
				DeselectAll()
			End If
		Else
			Dim exceptItems As New UIDHashSet(Of IEntity)(SystemOfSystems.Models.Count)
			For Each sri In mySRIs
				If sri Is newlyAddedSRI Then
					Continue For
				End If
				Dim ms = TryCast(sri.Solver, IModelSolver)
				If ms Is Nothing Then
					' If any remaining run's solver is not an `IModelSolver`, the method stops
					' without changing the selection.
					Return
				End If
				If Not exceptItems.Contains(ms.Model) Then
					exceptItems.Add(ms.Model)
				End If
			Next
			Dim newMs = If(newlyAddedSRI Is Nothing, Nothing, TryCast(newlyAddedSRI.Solver, IModelSolver))
			If newMs IsNot Nothing Then
				If Not exceptItems.Contains(newMs.Model) Then
					[Select](newMs.Model)
					exceptItems.Add(newMs.Model)
				End If
				DeselectAll(exceptItems)
			ElseIf Not newlyAddedSRI Is Nothing Then
				SelectAll(exceptItems)
			End If

			If removedSRI IsNot Nothing Then
				Dim ms = TryCast(removedSRI.Solver, IModelSolver)
				If ms IsNot Nothing Then
					' The removed run's model stays selected if it, or anything linked to it,
					' still belongs to a remaining run.
					If Not ContainsStructure(ms.Model, exceptItems) Then
						Deselect(ms.Model)
					End If
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Walks the system of systems, its selected models and, recursively, every echelon,
	''' deselecting whatever is not in (or linked to) except. With no system of systems it does
	''' nothing.
	''' </summary>
	Private Sub DeselectAll(Optional ByVal except As ICollection(Of IEntity) = Nothing)
		Dim sos = SystemOfSystems
		If sos Is Nothing Then Exit Sub

		If Not ContainsStructure(sos, except) Then Deselect(sos)
		For Each mdl As Model In sos.SelectedModels
			If Not ContainsStructure(mdl, except) Then Deselect(mdl)
		Next
		For Each ech In sos.Subechelons
			DeselectAll(ech, except)
		Next
	End Sub
	''' <summary>
	''' Recursive step for one echelon and all of its subechelons.
	''' </summary>
	Private Sub DeselectAll(ByVal ech As Echelon, Optional ByVal except As ICollection(Of IEntity) = Nothing)
		If Not ContainsStructure(ech, except) Then Deselect(ech)
		For Each e In ech.Subechelons
			DeselectAll(e, except)
		Next
	End Sub
	''' <summary>
	''' Mirror of `DeselectAll`, selecting instead of deselecting.
	''' </summary>
	Private Sub SelectAll(Optional ByVal except As ICollection(Of IEntity) = Nothing)
		Dim sos = SystemOfSystems
		If Not ContainsStructure(sos, except) Then [Select](sos)
		For Each mdl As Model In sos.SelectedModels
			If Not ContainsStructure(mdl, except) Then [Select](mdl)
		Next
		For Each ech In sos.Subechelons
			SelectAll(ech, except)
		Next
	End Sub
	Private Sub SelectAll(ByVal ech As Echelon, Optional ByVal except As ICollection(Of IEntity) = Nothing)
		If Not ContainsStructure(ech, except) Then [Select](ech)
		For Each e In ech.Subechelons
			SelectAll(e, except)
		Next
	End Sub
	''' <summary>
	''' A null or empty collection never contains anything. Otherwise ent counts as contained if it
	''' is in the collection directly or any entity linked to it in the structure map is.
	''' </summary>
	Private Function ContainsStructure(ByVal ent As IEntity, ByVal col As ICollection(Of IEntity)) As Boolean
		If col Is Nothing OrElse col.Count = 0 Then
			Return False
		ElseIf col.Contains(ent) Then
			Return True
		Else
			Dim hash = FindHash(ent, False, False)
			If hash Is Nothing Then
				Return False
			Else
				For Each item In hash
					If col.Contains(item) Then
						Return True
					End If
				Next
				Return False
			End If
		End If
	End Function
#End Region

#Region "Visible Solution Happenings"
	''' <summary>
	''' The first visibility filter brings in the automatic selection and highlight filters at the
	''' front of their lists. The Contains checks keep them from being inserted twice.
	''' </summary>
	Private Sub me_AddedVisibilityFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ISolutionFilter)) _
			Handles Me.AddedVisibilityFilter
		If Not mySelFilters.Contains(_autoVisSelFilter) Then mySelFilters.Insert(0, _autoVisSelFilter)
		If Not myHilFilters.Contains(_autoVisHilFilter) Then myHilFilters.Insert(0, _autoVisHilFilter)
	End Sub
	Private Sub me_RemovedVisibilityFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ISolutionFilter)) _
			Handles Me.RemovedVisibilityFilter
		' The automatic filters are removed only once the last visibility filter is gone.
		If myVisFilters.Count = 0 Then
			mySelFilters.Remove(_autoVisSelFilter)
			myHilFilters.Remove(_autoVisHilFilter)
		End If
	End Sub
	Private Sub me_RemovingSelectionFilter(ByVal sender As ResultViewManager, ByVal args As ModifyingListEventArgs(Of ISolutionFilter)) _
			Handles Me.RemovingSelectionFilter
		' Vetoes removing the automatic selection filter while any visibility filter is active, so
		' selection keeps honoring visibility.
		If args.Item Is _autoVisSelFilter AndAlso myVisFilters.Count > 0 Then args.CancelWithReason("Cannot remove the visible solution only selection filter if there are visibility filters in effect.", LogCategories.Information)
	End Sub
#End Region

	Private Sub me_AddingSelectedTimePeriod(ByVal sender _
												   As ResultViewManager, ByVal args _
												   As ModifyingListEventArgs(Of DateRange)) _
		Handles Me.AddingSelectedTimePeriod
		' Rejects duplicate time periods before they enter the list.
		If mySelTimePers.Contains(args.Item) Then
			args.CancelWithReason("Time period " & args.Item.ToString & " is already selected.", LogCategories.Information)
		End If
	End Sub

	Private Sub me_AddingSolverRunInfo(ByVal sender _
			 As ResultViewManager, ByVal args _
			 As ModifyingListEventArgs(Of SolverRunInfo)) _
		Handles Me.AddingSolverRunInfo
		' Adding a run info is cancelled when the usability check logs any errors.
		args.CancelIfErrors(VerifyRunInfoUsability(args.Item))
	End Sub

	''' <summary>
	''' The first run info is always accepted. For later ones, the system of systems is compared
	''' only with the first other run, and the running check looks only at the new run and the first
	''' other run. Problems are logged as Information entries and returned.
	''' </summary>
	Private Function VerifyRunInfoUsability(ByVal runInfo As SolverRunInfo, Optional ByVal errLog As Log = Nothing) As Log
		ValidateLog(errLog)

		If mySRIs.Count = 0 Then
			Return errLog
		End If

		'SystemOfSystems compatibility
		Dim comSOS = runInfo.SystemOfSystems
		For Each otherSRI In mySRIs
			If otherSRI Is runInfo Then
				Continue For
			ElseIf Not comSOS.NonGUIDEquals(otherSRI.SystemOfSystems) Then
				errLog.AddEntry(LogCategories.Information, "Multiple result set viewing is only allowed for result sets constructed for the same or equivalent Systems of Systems.  SOS """ & runInfo.SystemOfSystems.StringID & """ and """ & otherSRI.SystemOfSystems.StringID & """ are too dissimilar to view their results together.", Nothing)
				Return errLog
			Else
				Exit For
			End If
		Next

		'Solver still running
		If Not runInfo.Solver.IsFinished Then
			errLog.AddEntry(LogCategories.Information, "A running solver record cannot be added to a view manager that already has a solver record.  Running solver records cannot be mixed with any other solver records.", Nothing)
			Return errLog
		Else
			For Each otherSRI In mySRIs
				If otherSRI Is runInfo Then
					Continue For
				ElseIf Not otherSRI.Solver.IsFinished Then
					errLog.AddEntry(LogCategories.Information, "A solver record cannot be added to a view manager that already currently holds a running solver record. Running solver records cannot be mixed with any other solver records.", Nothing)
					Return errLog
				Else
					Exit For
				End If
			Next
		End If

		Return errLog
	End Function

#Region "Manage filters"
#Region "Manage Visibility Filters"
	''' <summary>
	''' Each `Add*Listeners` call here must be matched by the corresponding `Remove*Listeners` call,
	''' or the manager keeps receiving updates from filters it has dropped.
	''' </summary>
	Private Sub AddVisibilityFilterListeners(ByVal vf As ISolutionFilter)
		If vf Is Nothing Then Exit Sub
		AddHandler vf.Updated, AddressOf visFilter_Updated
	End Sub
	Private Sub RemoveVisibilityFilterListeners(ByVal vf As ISolutionFilter)
		If vf Is Nothing Then Exit Sub
		RemoveHandler vf.Updated, AddressOf visFilter_Updated
	End Sub

	Private Sub visFilter_Updated(ByVal sender As ISolutionFilter, ByVal args As EventArgs)
		' Ignores updates from filters no longer in the visibility list, then invalidates the
		' visible-solution cache before notifying listeners.
		If Not myVisFilters.Contains(sender) Then Exit Sub

		ClearVisibleSolCache()

		RaiseEvent VisibilityFilterUpdated(Me, New SingleValueEventArgs(Of ISolutionFilter)(sender))
	End Sub
#End Region

#Region "manage Selection filters"
	Private Sub AddSelectionFilterListeners(ByVal sf As ISolutionFilter)
		If sf Is Nothing Then Exit Sub
		AddHandler sf.Updated, AddressOf selFilter_Updated
	End Sub
	Private Sub RemoveSelectionFilterListeners(ByVal sf As ISolutionFilter)
		If sf Is Nothing Then Exit Sub
		RemoveHandler sf.Updated, AddressOf selFilter_Updated
	End Sub

	Private Sub selFilter_Updated(ByVal sender As ISolutionFilter, ByVal args As EventArgs)
		' Same pattern for selection filters, invalidating the selected-solution cache.
		If Not mySelFilters.Contains(sender) Then Exit Sub

		ClearSelectedSolCache()

		RaiseEvent SelectionFilterUpdated(Me, New SingleValueEventArgs(Of ISolutionFilter)(sender))
	End Sub
#End Region

#Region "Highlight Filters"
	Private Sub AddHighlightFilterListeners(ByVal sf As ISolutionFilter)
		If sf Is Nothing Then Exit Sub
		AddHandler sf.Updated, AddressOf hilFilter_Updated
	End Sub

	Private Sub RemoveHighlightFilterListeners(ByVal sf As ISolutionFilter)
		If sf Is Nothing Then Exit Sub
		RemoveHandler sf.Updated, AddressOf hilFilter_Updated
	End Sub

	Private Sub hilFilter_Updated(ByVal sender As ISolutionFilter, ByVal args As EventArgs)
		' Same pattern for highlight filters, invalidating the highlighted-solution cache.
		If Not myHilFilters.Contains(sender) Then Exit Sub
		ClearHighlightedSolCache()

		RaiseEvent HighlightFilterUpdated(Me, New SingleValueEventArgs(Of ISolutionFilter)(sender))
	End Sub

#End Region

#Region "ColorFilters"

	Private Sub AddColorFilterListeners(ByVal sf As IColorFilter)
		If sf Is Nothing Then Exit Sub
		AddHandler sf.Updated, AddressOf colorFilter_Updated
	End Sub

	Private Sub RemoveColorFilterListeners(ByVal sf As IColorFilter)
		If sf Is Nothing Then Exit Sub
		RemoveHandler sf.Updated, AddressOf colorFilter_Updated
	End Sub

	Private Sub colorFilter_Updated(ByVal sender As IColorFilter, ByVal args As EventArgs)
		' Color filter updates clear no cache here; they are only re-raised.
		If Not myColorFilters.Contains(sender) Then Exit Sub

		RaiseEvent ColorFilterUpdated(Me, New SingleValueEventArgs(Of IColorFilter)(sender))
	End Sub

#End Region

#End Region

	Private Sub AddSolverHandlers(ByVal toSolver As SolverInterface)
		If toSolver Is Nothing Then Exit Sub
		AddHandler toSolver.AfterStepped, AddressOf solver_AfterStepped
	End Sub
	Private Sub RemoveSolverHandlers(ByVal toSolver As SolverInterface)
		If toSolver Is Nothing Then Exit Sub
		RemoveHandler toSolver.AfterStepped, AddressOf solver_AfterStepped
	End Sub
	''' <summary>
	''' After each solver step, the run's cached latest configurations are dropped and its caches
	''' cleared so the next read recomputes them. The event reports the step change as previous and
	''' new values. Example: args.Value 5 gives (4, 5).
	''' </summary>
	Private Sub solver_AfterStepped(ByVal solver As SolverInterface, ByVal args As SingleValueEventArgs(Of Integer))
		Dim sri = RunInfo(solver)
		SyncLock _latestSols
			_latestSols.Remove(sri)
		End SyncLock
		ClearAllSolutionCaches(sri)
		CurrentSolution = Nothing
		RaiseEvent CurrentViewingSolutionsChanged(Me, New ModifiedDependentValueEventArgs(Of SolverRunInfo, Integer)(args.Value - 1, args.Value, sri))
	End Sub

	''' <summary>
	''' Clears the current-view, visible and selected caches for every run.
	''' </summary>
	Private Sub ClearAllSolutionCaches()
		ClearCurrentViewSolCache()
		ClearVisibleSolCache()
		ClearSelectedSolCache()
	End Sub
	''' <summary>
	''' Same three caches, limited to one run.
	''' </summary>
	Private Sub ClearAllSolutionCaches(ByVal sri As SolverRunInfo)
		ClearCurrentViewSolCache(sri)
		ClearVisibleSolCache(sri)
		ClearSelectedSolCache(sri)
	End Sub
	''' <summary>
	''' Fills the latest-configuration cache for every selected run and returns the shared
	''' dictionary itself.
	''' </summary>
	Private Function UpdateLatestSols(Optional ByVal forceAll As Boolean = False) As Dictionary(Of SolverRunInfo, IReadOnlyKeyedCollection(Of Guid, SOSUpgradeConfiguration))
		For Each sri In mySelSRIs
			UpdateLatestSols(sri, forceAll)
		Next
		Return _latestSols
	End Function
	Private Sub UpdateLatestSols(ByVal forSol As SolverRunInfo, Optional ByVal force As Boolean = False)
		' Recomputes only when forced or when the run has no cached entry, so entries removed
		' after a solver step are rebuilt lazily.
		If force OrElse Not _latestSols.ContainsKey(forSol) Then
			_latestSols(forSol) = GetLastConfigurations(forSol, False)
		End If
	End Sub
#End Region

End Class
