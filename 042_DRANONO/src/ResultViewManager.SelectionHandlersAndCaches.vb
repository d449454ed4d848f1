Imports Common.Undoing
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Util

Partial Public Class ResultViewManager
    Inherits Common.Entities.Entity

#Region "Solver Run Infos"

    '''<summary>Do not call directly.</summary>
    Private Sub mySelSRIs_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of SolverRunInfo)) _
        Handles mySelSRIs.AddedItem
        RaisePropertyChanged(NameOf(SelectedRunInfos))
        Dim pack As IUndoPack = mySelSRIs.ResolveUndoPack()
        ' Without an active undo pack, only the property change is reported. The insert is not
        ' recorded, OnSolverRunInfoSelected does not run and AddedSelectedRunInfo is not
        ' raised.
        If pack Is Nothing Then Return
        pack.Add(New UndoableListInsert(Of SolverRunInfo)(mySelSRIs, args.Item, args.Index,
                                                          "Add selected solver run info """ & args.Item.ToString() & """ to " & GetTypeAndIDString() & "."))
        ' This runs after the insert is recorded and receives the same pack as the insert.
        OnSolverRunInfoSelected(args.Item, pack)
        ' The event args carry the pack, so listeners see the undo unit this addition belongs
        ' to.
        RaiseEvent AddedSelectedRunInfo(Me, New ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, pack))
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelSRIs_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of SolverRunInfo)) _
        Handles mySelSRIs.AddItemCanceled
        RaiseEvent AddSelectedRunInfoCanceled(Me, args)
    End Sub
    '''<summary>Do not call directly.  Use RemoveSolverRunInfoFromView instead.</summary>
    Private Sub mySelSRIs_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) _
        Handles mySelSRIs.RemovingItem
        ' With no subscribers, this skips building the context string, which calls ToString on
        ' the item.
        If RemovingSelectedRunInfoEvent Is Nothing Then Return
        args.Context = "Removal of selected solver run info """ & args.Item.ToString() & """ from " & GetTypeAndIDString() & "."
        RaiseEvent RemovingSelectedRunInfo(Me, args)
    End Sub
    '''<summary>Do not call directly.  Use RemoveSolverRunInfoFromView instead.</summary>
    Private Sub mySelSRIs_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of SolverRunInfo)) _
        Handles mySelSRIs.AfterRemovingItem
        RaiseEvent AfterRemovingSelectedRunInfo(Me, args)
    End Sub
    '''<summary>Do not call directly.  Use RemoveSolverRunInfoFromView instead.</summary>
    Private Sub mySelSRIs_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of SolverRunInfo)) _
        Handles mySelSRIs.RemovedItem
        RaisePropertyChanged(NameOf(SelectedRunInfos))
        Dim pack As IUndoPack = mySelSRIs.ResolveUndoPack()
        pack.Add(New CheckedUndoableListRemove(Of SolverRunInfo)(mySelSRIs, args.Item, args.Index, "Remove selected solver run info """ & args.Item.ToString() & """ from " & GetTypeAndIDString() & "."))
        ' This runs after the removal is recorded and receives the same pack as the removal.
        OnSolverRunInfoDeselected(args.Item, pack)
        RaiseEvent RemovedSelectedRunInfo(Me, New ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, pack))
    End Sub
    '''<summary>Do not call directly.  Use RemoveSolverRunInfoFromView instead.</summary>
    Private Sub mySelSRIs_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of SolverRunInfo)) _
        Handles mySelSRIs.RemoveItemCanceled
        RaiseEvent RemoveSelectedRunInfoCanceled(Me, args)
    End Sub

    '''<summary>Will throw an ApplicationError if invoked.</summary>
    Private Sub mySelSRIs_CreateNewItem(forList As Object, ByRef item As SolverRunInfo) Handles mySelSRIs.CreateNewItem
        ' Entries must be existing SolverRunInfo objects added by the caller; the collection
        ' never creates them.
        Throw New ApplicationError("Selected solver run infos cannot be created by the collection.")
    End Sub

#End Region 'Solver Run Infos

#Region "Selected Structures"

    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of IEntity)) _
        Handles mySelStructures.AddingItem
        ' With no subscribers, this skips building the context string, which calls ToString on
        ' the item.
        If AddingSelectedStructureEvent Is Nothing Then Return
        args.Context = "Addition of selected structure """ & args.Item.ToString() & """ to " & GetTypeAndIDString() & "."
        RaiseEvent AddingSelectedStructure(Me, args)
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of IEntity)) _
        Handles mySelStructures.AfterAddingItem
        RaiseEvent AfterAddingSelectedStructure(Me, args)
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of IEntity)) _
        Handles mySelStructures.AddedItem
        ' The property change is raised before the undo check, so bindings update even when no
        ' undo pack is active.
        RaisePropertyChanged(NameOf(SelectedStructures))
        Dim pack As IUndoPack = mySelStructures.ResolveUndoPack()
        ' Without an active undo pack, the insert is not recorded and AddedSelectedStructure
        ' is not raised.
        If pack Is Nothing Then Return
        pack.Add(New UndoableListInsert(Of IEntity)(mySelStructures, args.Item, args.Index,
                                                    "Add selected structure """ & args.Item.ToString() & """ to " & GetTypeAndIDString() & "."))
        RaiseEvent AddedSelectedStructure(Me, New ModifiedListWithUndoEventArgs(Of IEntity)(args, pack))
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of IEntity)) _
        Handles mySelStructures.AddItemCanceled
        RaiseEvent AddSelectedStructureCanceled(Me, args)
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of IEntity)) _
        Handles mySelStructures.RemovingItem
        If RemovingSelectedStructureEvent Is Nothing Then Return
        args.Context = "Removal of selected structure """ & args.Item.ToString() & """ from " & GetTypeAndIDString() & "."
        RaiseEvent RemovingSelectedStructure(Me, args)
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of IEntity)) _
        Handles mySelStructures.AfterRemovingItem
        RaiseEvent AfterRemovingSelectedStructure(Me, args)
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of IEntity)) _
        Handles mySelStructures.RemovedItem
        RaisePropertyChanged(NameOf(SelectedStructures))
        Dim pack As IUndoPack = CreateCheckedUndoableListRemove(Of IEntity)(mySelStructures, RemovedSelectedStructureEvent, args, Me, "selected structure")
        ' When no pack is returned, RemovedSelectedStructure is not raised, although the
        ' property change above has already been reported.
        If pack Is Nothing Then Return
        RaiseEvent RemovedSelectedStructure(Me, New ModifiedListWithUndoEventArgs(Of IEntity)(args, pack))
    End Sub
    '''<summary>Do not call directly.</summary>
    Private Sub mySelStructures_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of IEntity)) _
        Handles mySelStructures.RemoveItemCanceled
        RaiseEvent RemoveSelectedStructureCanceled(Me, args)
    End Sub

    '''<summary>Will throw an ApplicationError if invoked.</summary>
    Private Sub mySelStructures_CreateNewItem(forList As Object, ByRef item As IEntity) Handles mySelStructures.CreateNewItem
        ' Entries must be existing entities added by the caller; the collection never creates
        ' them.
        Throw New ApplicationError("Selected structures cannot be created by the collection.")
    End Sub

#End Region 'Selected Structures

#Region "Current Solutions"

    '''<summary>Clears the solution caches for the current solver run(s).</summary>
    Private Sub ClearCurrentViewSolCache()
        ' Every access to a cache locks the dictionary object itself, so loads, clears and
        ' removals on the same cache cannot interleave.
        SyncLock _currViewSolCache : _currViewSolCache.Clear() : End SyncLock
    End Sub

    '''<summary>Clears the solution caches for the given solver run.</summary>
    Private Sub ClearCurrentViewSolCache(sri As SolverRunInfo)
        SyncLock _currViewSolCache : _currViewSolCache.Remove(sri) : End SyncLock
    End Sub

    '''<summary>Loads the solution caches for the current solver runs.</summary>
    Private Sub LoadCurrentViewSolCache()
        SyncLock _currViewSolCache
            For Each sri As SolverRunInfo In mySelSRIs
                ' Existing entries are kept as they are. To force a reload for one run, clear
                ' its entry first with ClearCurrentViewSolCache(sri).
                If Not _currViewSolCache.ContainsKey(sri) _
                    Then _currViewSolCache.Add(sri, ViewedIterationData(sri))
            Next
            ' Important for handling case where solutions were deleted or removed
            ' while a ResultsView was closed but remains open but not visible.
            If _currViewSolCache.Count > mySelSRIs.Count _
                Then
                ' The capacity is the number of stale entries, e.g. 5 cached runs with 3
                ' selected gives room for 2 removals.
                Dim rmvs As New List(Of SolverRunInfo)(_currViewSolCache.Count - mySelSRIs.Count)
                ' Keys are collected first and removed afterwards, because removing from a
                ' dictionary while enumerating its Keys throws InvalidOperationException.
                For Each sriinCache As SolverRunInfo In _currViewSolCache.Keys
                    If Not mySelSRIs.Contains(sriinCache) Then rmvs.Add(sriinCache)
                Next
                For Each rmv As SolverRunInfo In rmvs
                    ' ClearCurrentViewSolCache locks _currViewSolCache again on the same
                    ' thread. SyncLock uses Monitor, which is reentrant, so this does not
                    ' deadlock.
                    ClearCurrentViewSolCache(rmv)
                Next
            End If
        End SyncLock
    End Sub

#End Region

#Region "Visible Solutions"

    '''<summary>Clears the <see cref="_visSolCache">visible solution cache</see> of all solver runs.</summary>
    Private Sub ClearVisibleSolCache()
        SyncLock _visSolCache : _visSolCache.Clear() : End SyncLock
    End Sub

    '''<summary>Clears the <see cref="_visSolCache">visible solution cache</see> for the given solver run.</summary>
    Private Sub ClearVisibleSolCache(sri As SolverRunInfo)
        SyncLock _visSolCache : _visSolCache.Remove(sri) : End SyncLock
    End Sub

    '''<summary>Sets the visible solution cache for all solver runs.</summary>
    Private Sub LoadVisibleSolCache()
        SyncLock _visSolCache
            For Each sriIsVisSols As KeyValuePair(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration)) In AllCurrentViewSolutions
                ' Only runs without an entry are computed. A run whose visibility changed must
                ' be cleared first or its old set stays in use.
                If Not _visSolCache.ContainsKey(sriIsVisSols.Key) Then
                    ' The capacity is the run's full solution count, an upper bound on how
                    ' many can be visible.
                    Dim viss As New UIDHashSet(Of SOSUpgradeConfiguration)(sriIsVisSols.Value.Count)
                    For Each sos As SOSUpgradeConfiguration In sriIsVisSols.Value
                        ' The Contains check keeps each visible solution in the set once.
                        If IsVisible(sos) AndAlso Not viss.Contains(sos) Then viss.Add(sos)
                    Next
                    _visSolCache.Add(sriIsVisSols.Key, viss)
                End If
            Next
        End SyncLock
    End Sub

#End Region

#Region "Selected Solutions"

    '''<summary>Clears the <see cref="_selSolCache">selected solution cache</see> of all solver runs.</summary>
    Private Sub ClearSelectedSolCache()
        SyncLock _selSolCache : _selSolCache.Clear() : End SyncLock
    End Sub

    '''<summary>Clears the <see cref="_selSolCache">selected solution cache</see> for the given solver run.</summary>
    Private Sub ClearSelectedSolCache(sri As SolverRunInfo)
        SyncLock _selSolCache : _selSolCache.Remove(sri) : End SyncLock
    End Sub

    '''<summary>Sets the Selected solution cache for all solver runs.</summary>
    Private Sub LoadSelectedSolCache()
        SyncLock _selSolCache
            For Each sriSelSols As KeyValuePair(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration)) In AllCurrentViewSolutions
                If Not _selSolCache.ContainsKey(sriSelSols.Key) Then
                    Dim sels As New UIDHashSet(Of SOSUpgradeConfiguration)(sriSelSols.Value.Count)
                    For Each sos As SOSUpgradeConfiguration In sriSelSols.Value
                        If IsSelected(sos) Then sels.Add(sos)
                    Next
                    _selSolCache.Add(sriSelSols.Key, sels)
                End If
            Next
        End SyncLock
    End Sub

#End Region

#Region "Highlighted Solutions"

    '''<summary>Clears the <see cref="_hilSolCache">Highlighted solution cache</see> of all solver runs.</summary>
    Private Sub ClearHighlightedSolCache()
        SyncLock _hilSolCache : _hilSolCache.Clear() : End SyncLock
    End Sub

    '''<summary>Clears the <see cref="_hilSolCache">Highlighted solution cache</see> for the given solver run.</summary>
    Private Sub ClearHighlightedSolCache(sri As SolverRunInfo)
        SyncLock _hilSolCache : _hilSolCache.Remove(sri) : End SyncLock
    End Sub

    '''<summary>Sets the Highlighted solution cache for all solver runs.</summary>
    Private Sub LoadHighlightedSolCache()
        SyncLock _hilSolCache
            For Each sriHilSols As KeyValuePair(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration)) In AllCurrentViewSolutions
                If Not _hilSolCache.ContainsKey(sriHilSols.Key) Then
                    Dim hils As New UIDHashSet(Of SOSUpgradeConfiguration)(sriHilSols.Value.Count)
                    For Each sos As SOSUpgradeConfiguration In sriHilSols.Value
                        If IsHighlighted(sos) Then hils.Add(sos)
                    Next
                    _hilSolCache.Add(sriHilSols.Key, hils)
                End If
            Next
        End SyncLock
    End Sub

#End Region 'Highlighted Solutions

#Region "Response Functions"

    '''<summary>Refreshes all Response Functions and Response Function Groups in the view.</summary>
    '''<remarks><see cref="AllRFGroups"/> should've been cleared by <see cref="ResultViewManager.ClearViewWorkingData"/></remarks>
    Private Sub OnSolverRunInfoSelected(sri As SolverRunInfo, undos As IUndoPack)
        ' Groups are matched with NonGUIDComparer rather than default equality. A group from
        ' this solver is added only when no group already in the list compares equal under it.
        Dim rfgComparer As New IUniquelyIdentified.NonGUIDComparer(Of ResponseFunctionGroup)
        For Each rfg As ResponseFunctionGroup In sri.Solver.ResponseFunctionGroups
            If Not _allRFGroups.Contains(rfg, rfgComparer) _
                Then _allRFGroups.Add(rfg)
        Next
        ' These handlers are removed again by RemoveSolverHandlers when the run is deselected.
        AddSolverHandlers(sri.Solver)
        ' The cache is only extended while it already holds entries. An empty cache is left
        ' for LoadCurrentViewSolCache to build in full on its next call.
        If _currViewSolCache.Count > 0 Then _currViewSolCache.Add(sri, GetLastConfigurations(sri, True))
    End Sub

    '''<summary>Removes all visibility, selection, and highlights for Response Functions for the given solver run.</summary>
    Private Sub OnSolverRunInfoDeselected(sri As SolverRunInfo, undos As IUndoPack)
        RemoveSolverHandlers(sri.Solver)

        '   Checks if the data is visible so that GUIs can be updated
        If _currSol IsNot Nothing Then
            Dim iterSols As IReadOnlyCollection(Of SOSUpgradeConfiguration) = Nothing
            If _currViewSolCache.TryGetValue(sri, iterSols) AndAlso iterSols.Contains(_currSol.Solution) _
                Then CurrentSolutionInfo = Nothing
        End If

        ' Removing sri's entries, view indices and latest solutions keeps every per-run cache
        ' keyed only by selected runs.
        ClearAllSolutionCaches(sri)
        _viewSolIndices.Remove(sri)
        _latestSols.Remove(sri)

        ' Response function groups still used by other selected runs are kept by this refresh.
        RefreshAllRFGroupsList() '    Removes any loaded Response Functions in the AllRFGroups, unless they are shared by other SRIs (checking is done automatically)
        ' This catches the case the cache check missed, such as when sri had no cache entry,
        ' by comparing the current solution's run directly.
        If _currSol IsNot Nothing AndAlso _currSol.RunInfo Is sri Then CurrentSolutionInfo = Nothing 'I.e. we closed the current SRI's plots
    End Sub

#End Region 'Response Functions

#Region "Globally Selected SOS"

    '''<summary>Updates the <paramref name="sos"/> system of systems and its constituents at
    ''' all echelons deeper than the globally selected ones to the maps
    ''' of all selected system configurations</summary>
    ''' <param name="sos">The <see cref="SystemOfSystems"/> being selected and
    ''' whose structure tree is being updated.</param>
    ''' <remarks>Mutates <see cref="SelectedStructures"/>.
    ''' Use InvalidateSelectedStructureMappings() to unload the cache of all mappings before
    ''' invoking to force reloading of the mappings with the locations from the system configurations.</remarks>
    Private Sub MergeIntoStructure(sos As SystemOfSystems, undos As IUndoPack)
        ' An empty map means a first load. The whole tree is rebuilt and every echelon is made
        ' Selected. Otherwise existing entries are merged without changing selection.
        If _structureMap.Count = 0 Then
            '---Load the selected cache system config mapping
            'mySelStructures should be cleared before reaching this point but
            ' just in case...
            mySelStructures.Clear()
            FindHash(sos, False, True)
            mySelStructures.Add(sos)
            For Each mdl As Model In sos.SelectedModels
                FindHash(mdl, False, True)
                mySelStructures.Add(mdl)
            Next
            For Each ech As Echelon In sos.Subechelons
                MergeIntoStructureMap(ech, undos, True)
            Next
        Else
            '---Update the selected cache system config mapping from the current data model states
            MergeIntoStructureMap(CType(sos, IEntity), undos)
            For Each mdl As Model In sos.SelectedModels
                MergeIntoStructureMap(mdl, undos)
            Next
            For Each ech As Echelon In sos.Subechelons
                MergeIntoStructureMap(ech, undos)
            Next
        End If
    End Sub

    '''<summary>Updates the <paramref name="ech"/> entity and its constituents to the maps of all
    ''' Selected system configurations</summary>
    ''' <param name="ech">The next deepest <see cref="Echelon"/> with which to find equivalent entities
    ''' and update their sets of each other as equivalents.</param>
    ''' <param name="undos"></param>
    ''' <param name="makeSelected">makes an ordinary entity Selected
    ''' (same as a <see cref="Select(Common.Entities.IEntity)"/> command).
    ''' Defaults to <c>False</c>.</param>
    Private Sub MergeIntoStructureMap(ech As Echelon,
                                      undos As IUndoPack,
                                      Optional makeSelected As Boolean = False)
        '---Mutate the map associated with the given echelon
        MergeIntoStructureMap(CType(ech, IEntity), undos)
        ' Selecting happens after the echelon's own map entry is merged and before its
        ' subechelons are visited.
        If makeSelected Then [Select](ech)
        '---Recurse through the remaining echelons:
        For Each subech As Echelon In ech.Subechelons
            ' makeSelected is passed down unchanged, so a subtree is either selected as a
            ' whole or left as it is.
            MergeIntoStructureMap(subech, undos, makeSelected)
        Next
    End Sub

    '''<summary>Mutates the map of the <paramref name="ent"/> from the map associated with it
    ''' in a Selected system systems, by including all known equivalents of
    ''' the <paramref name="ent"/> from the new map to the new map
    ''' while including <paramref name="ent"/> to all of its equivalents new maps.</summary>
    ''' <param name="ent">The <see cref="IEntity"/> whose associated system configuration
    ''' should be updated with its known equivalents from other configurations.</param>
    ''' <param name="undos"></param>
    ''' <remarks>Only the given <paramref name="ent"/>'s entry in the cache dictionary is changed,
    ''' not all of its equivalents.</remarks>
    Private Sub MergeIntoStructureMap(ent As IEntity, undos As IUndoPack)
        '---Find all equivalents from the newly-seleted system configuration
        Dim eqivKVP As KeyValuePair(Of IEntity, HashSet(Of IEntity)) = FindEquivalents(ent)
        ' AndAlso binds tighter than OrElse, so this reads: the equivalent is ent itself, or
        ' both are non-Nothing with equal GUIDs. Either way ent has no other equivalent to
        ' merge, and it returns before FindHash runs.
        If eqivKVP.Key Is ent OrElse
            eqivKVP.Key IsNot Nothing AndAlso ent IsNot Nothing AndAlso
            eqivKVP.Key.GUID = ent.GUID Then Return
        '---Map the given entity to include
        ' these equivalents and show current selections of ent's equivalents.
        Dim newHS As HashSet(Of IEntity) = FindHash(ent, False, True)
        ' A Nothing key means no equivalent was found. ent's set is left without additions and
        ' no other set gains ent.
        If eqivKVP.Key IsNot Nothing Then
            If Not newHS.Contains(eqivKVP.Key) Then newHS.Add(eqivKVP.Key)
            For Each e As IEntity In eqivKVP.Value
                If Not newHS.Contains(e) Then newHS.Add(e)
            Next
            'Map all equivalents to the given entity in their current configurations
            For Each e2 As IEntity In newHS
                Dim newHS2 As HashSet(Of IEntity) = FindHash(e2, True, False)
                If Not newHS2.Contains(ent) Then newHS2.Add(ent)
            Next
        End If
    End Sub

    '''<summary>Mutates the map of given <paramref name="sos"/> and its constituents configuration
    ''' from the cache of mappings by removing all SelectedStructures from each list</summary>
    ''' <param name="sos"></param>
    ''' <param name="undos"></param>
    ''' <remarks>Use to unload the <paramref name="sos"/>
    ''' structure in the event there are no other mentions of it anywhere else in the view.
    ''' Purposely does not change anything else in the rest of the structure.</remarks>
    Private Sub UnmergeFromStructure(sos As SystemOfSystems, undos As IUndoPack)
        ' With an empty map there is nothing to remove.
        If _structureMap.Count = 0 Then Return
        '---Get a good size list of selectables
        Dim selecteds As New List(Of IEntity)(1 + sos.SelectedModels.Count + (sos.Subechelons.Count * 2))
        ' The flag turns False when any run in mySRIs still uses sos. The structure map
        ' entries are removed only when no run refers to sos any more.
        Dim foundAnyUsedSelections As Boolean = True
        For Each sri As SolverRunInfo In mySRIs
            If sri.SystemOfSystems Is sos Then
                foundAnyUsedSelections = False
                Exit For
            End If
        Next
        '---Refill the list from the current data model states,
        ' remove all unselected equivalents from this cache
        If foundAnyUsedSelections Then
            RemoveFromStructureMap(CType(sos, IEntity), undos)
            For Each mdl As Model In sos.SelectedModels
                RemoveFromStructureMap(mdl, undos)
            Next
            For Each ech As Echelon In sos.Subechelons
                ' ech is typed as Echelon here, so this binds to the recursive overload and
                ' covers each subechelon's whole subtree.
                RemoveFromStructureMap(ech, undos)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The first call casts ech to IEntity to bind to the IEntity overload. Passing ech
    ''' directly would bind back to this Echelon overload and recurse without end. The same
    ''' holds in the Echelon overload of MergeIntoStructureMap.
    ''' </summary>
    Private Sub RemoveFromStructureMap(ech As Echelon,
                                       undos As IUndoPack)
        '---Mutate the map associated with the given echelon
        RemoveFromStructureMap(CType(ech, IEntity), undos)
        '---Recurse through the remaining echelons:
        For Each subech As Echelon In ech.Subechelons
            RemoveFromStructureMap(subech, undos)
        Next
    End Sub

#End Region 'Globally Selected SOS

End Class
