' Answers queries over the solver run infos this view knows about and tracks per-view state for
' their solutions. Finder methods walk each run info's iteration data under its read lock, from
' the whole view down to one run and one iteration, to locate a solution or pick the one with the
' largest extracted response value. Selection, visibility, highlight and color answers come from
' filter collections, and the cached per-run solution sets are rebuilt lazily when they cover
' fewer run infos than are selected. Comparison solutions are grouped per run info with undo
' support, and serialization stores only run info IDs, which ResolveSRIReferences must later turn
' back into objects.
Partial Public Class ResultViewManager
    Inherits Common.Entities.Entity

#Region "Solutions and Solver Run Infos"

#Region "Solutions"

    ''' <summary>
    ''' Returns a SolutionInfo object initialized to a given solution or 
    ''' null if the given solution doesn't exist in any of the solver run infos
    ''' that are known to this view.
    ''' </summary>
    ''' <param name="ofSol">The solution to query for</param>
    ''' <returns>A SolutionInfo object refering to inSol with its run info and iteration number initialized.</returns>
    Public Function FindSolutionInfo(
            ByVal ofSol As SosUpgradeConfiguration) _
        As SolutionInfo
        ' Run infos are checked in collection order, and within each one iterations are checked
        ' from the last index back, so the newest iteration holding the solution is reported. Only
        ' the first IterationData of each iteration is searched.
        If ofSol Is Nothing Then Return Nothing
        For Each sri As SolverRunInfo In mySRIs
            Dim data As IterationDataSet = sri.AllData
            ' The Finally block releases this lock on every path, including the early Return from
            ' inside the loop.
            data.LockForReading(-1)
            Try
                For ix As Int32 = data.AllData.Count - 1 To 0 Step -1
                    Dim sols As Common.Collections.IReadOnlyKeyedCollection(Of Guid, SosUpgradeConfiguration) =
                        data.AllData(ix)(0).Configurations
                    If sols.Contains(ofSol) Then
                        Return New SolutionInfo(ofSol, sri, data.Iterations(ix))
                    End If
                Next ix
            Finally
                data.ReleaseReadingLock()
            End Try
        Next sri
        Return Nothing
    End Function

    ''' <summary>
    ''' Same backward search as FindSolutionInfo but limited to one run info; returns the matching
    ''' iteration number, or -1 when no iteration's first IterationData contains the solution.
    ''' </summary>
    Public Function FindIterationNum(ByVal ofSol As SosUpgradeConfiguration,
                                     ByVal sri As SolverRunInfo) As Int32
        Dim data As IterationDataSet = sri.AllData
        data.LockForReading(-1)
        Try
            For ix As Int32 = data.AllData.Count - 1 To 0 Step -1
                Dim sols As Common.Collections.IReadOnlyKeyedCollection(Of Guid, SosUpgradeConfiguration) =
                    data.AllData(ix)(0).Configurations
                If sols.Contains(ofSol) Then
                    Return data.Iterations(ix)
                End If
            Next ix
        Finally
            data.ReleaseReadingLock()
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Picks the best solution from each run info and keeps the one with the largest value. The
    ''' comparison is strict, so on a tie the earlier run info wins; for run values 3, 5 and 5 the
    ''' first run scoring 5 is returned. Nothing is returned when no run yields a candidate.
    ''' </summary>
    Public Function FindHighestValueSolution(ByVal respSetExtract As IResponseSetExtractor,
                                             ByVal respValExtract As IResponseValueExtractor) _
        As SolutionInfo
        Dim result As SolutionInfo = Nothing
        Dim highestVal As Double = Double.MinValue
        For Each sri As SolverRunInfo In mySRIs
            Dim candidateSol As SolutionInfo = FindHighestValueSolution(sri, respSetExtract, respValExtract)
            If candidateSol Is Nothing Then Continue For
            ' The value is extracted again here because SolutionInfo does not carry the score
            ' computed by the per-run overload.
            Dim candVal As Double = respValExtract(respSetExtract(candidateSol.Solution, Nothing))
            If candVal > highestVal Then
                result = candidateSol
                highestVal = candVal
            End If
        Next sri
        Return result
    End Function

    ''' <summary>
    ''' Compares the best solution of every iteration in one run info. The per-iteration overload
    ''' takes the same read lock again while this one holds it, so the lock is acquired twice on one
    ''' thread.
    ''' </summary>
    Public Function FindHighestValueSolution(ByVal inSRI As SolverRunInfo,
                                             ByVal respSetExtract As IResponseSetExtractor,
                                             ByVal respValExtract As IResponseValueExtractor) _
        As SolutionInfo
        Dim dataSet As IterationDataSet = inSRI.AllData
        dataSet.LockForReading(-1)
        Try
            Dim result As SolutionInfo = Nothing
            ' Starting from Double.MinValue with a strict comparison means a solution scoring
            ' exactly Double.MinValue, or NaN, is never chosen.
            Dim highestVal As Double = Double.MinValue
            For Each itNum As Int32 In inSRI.AllData.Iterations
                Dim candidateSol As SolutionInfo = FindHighestValueSolution(inSRI, itNum, respSetExtract, respValExtract)
                If candidateSol Is Nothing Then Continue For
                Dim candVal As Double = respValExtract(respSetExtract(candidateSol.Solution, Nothing))
                If candVal > highestVal Then
                    result = candidateSol
                    highestVal = candVal
                End If
            Next itNum
            Return result
        Finally
            dataSet.ReleaseReadingLock()
        End Try
    End Function

    ''' <summary>
    ''' Scans every configuration in every IterationData of one iteration, unlike FindSolutionInfo,
    ''' which looks only at the first. An iteration number of -1, or one not in the data set, falls
    ''' back to the highest iteration: with iterations 1, 2 and 5, asking for 3 scans iteration 5.
    ''' </summary>
    Public Function FindHighestValueSolution(ByVal inSRI As SolverRunInfo,
                                             ByVal inItNum As Int32,
                                             ByVal respSetExtract As IResponseSetExtractor,
                                             ByVal respValExtract As IResponseValueExtractor) _
        As SolutionInfo
        Dim dataSet As IterationDataSet = inSRI.AllData
        dataSet.LockForReading(-1)
        Try
            Dim allSols As Common.Collections.IReadOnlyList(Of IterationData) = Nothing
            If inItNum = -1 Then
                ' inItNum is overwritten so the returned SolutionInfo names the iteration that was
                ' actually scanned, not the one requested.
                inItNum = dataSet.HighestIteration
                allSols = dataSet.HighestIterationData
            Else
                Dim itIx As Int32 = dataSet.IndexOf(inItNum)
                If itIx < 0 Then
                    inItNum = dataSet.HighestIteration
                    allSols = dataSet.HighestIterationData
                Else
                    allSols = dataSet.AllData(itIx)
                End If
            End If

            Dim maxVal As Double = Double.MinValue
            Dim maxSol As SosUpgradeConfiguration = Nothing
            If allSols IsNot Nothing Then
                For Each sd As IterationData In allSols
                    For Each sol As SosUpgradeConfiguration In sd.Configurations
                        ' The response set is requested with Nothing as its second argument and
                        ' then reduced to one number; the largest number wins, and the first
                        ' configuration reaching it is kept.
                        Dim val As Double = respValExtract(respSetExtract(sol, Nothing))
                        If val > maxVal Then
                            maxVal = val
                            maxSol = sol
                        End If
                    Next sol
                Next sd
            End If

            ' When the scanned iteration has no configurations, or none beats Double.MinValue, no
            ' SolutionInfo is built.
            Return If(maxSol Is Nothing, Nothing, New SolutionInfo(maxSol, inSRI, inItNum))
        Finally
            dataSet.ReleaseReadingLock()
        End Try
    End Function

#End Region

#Region "Solver Run Infos"

    ''' <summary>
    ''' All of the solver run infos available.
    ''' </summary>
    Public ReadOnly Property SolverRunInfos _
        As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, SolverRunInfo)
        Get
            Return mySRIs
        End Get
    End Property

    Public ReadOnly Property AllResponseFunctionGroups _
        As Common.Collections.IReadOnlyList(Of ResponseFunctionGroup)
        Get
            Return _allRFGroups
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Gets or sets the Iteration Number for which this view is viewing/manipulating solutions.
    ''' </summary>
    ''' <value>Raises a CurrentViewingSolutionsChanged event when set to a new value</value>
    Public Property ViewedIterationIndex(ByVal ofSols As SolverRunInfo) As Int32
        Get
            ' A run info with no stored entry reports -1, the value that means no specific
            ' iteration is being viewed.
            Dim result As Int32 = 0
            If _viewSolIndices.TryGetValue(ofSols, result) Then Return result Else Return -1
        End Get
        Set(ByVal value As Int32)
            Dim oldVal As Int32 = 0
            Dim hasOldValue As Boolean = _viewSolIndices.TryGetValue(ofSols, oldVal)
            ' Only an existing entry with the same value short-circuits; setting -1 on a run info
            ' with no entry still clears its cache and raises the event with -1 as both old and
            ' new value.
            If hasOldValue AndAlso oldVal = value Then Return
            ' -1 is never stored: it removes the entry, so the getter's default of -1 then
            ' applies.
            If value = -1 Then
                _viewSolIndices.Remove(ofSols)
            Else
                _viewSolIndices(ofSols) = value
            End If
            ' The cached solution set for this run info depends on the viewed iteration, so it is
            ' dropped before listeners are told of the change.
            ClearCurrentViewSolCache(ofSols)
            RaiseEvent CurrentViewingSolutionsChanged(Me,
                    New Common.Events.ModifiedDependentValueEventArgs(Of SolverRunInfo, Int32)(
                        If(hasOldValue, oldVal, -1), value, ofSols))
        End Set
    End Property

    ''' <summary>
    ''' Returns the set of configurations that should be filtered and displayed in this view.
    ''' It does NOT force the set of solutions to include any selected solutions from previous
    ''' iterations.
    ''' </summary>
    ''' <param name="ofSols">Result View Data</param>
    ''' <returns>All solutions at the viewed iteration.</returns>
    Public ReadOnly Property ViewedIterationData(ByVal ofSols As SolverRunInfo) _
        As Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration)
        Get
            Dim result As Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration) = Nothing
            ' A cache miss is computed by GetLastConfigurations but is not stored into the cache
            ' here.
            If _currViewSolCache.TryGetValue(ofSols, result) Then Return result
            Return GetLastConfigurations(ofSols, True)
        End Get
    End Property

#End Region

#Region "structures"

    ''' <summary>
    ''' An entity counts as selected when it is in the selection itself or when any entity mapped to
    ''' it in _structureMap is selected.
    ''' </summary>
    Public ReadOnly Property IsSelected(ByVal structureItem As Common.Entities.IEntity) As Boolean
        Get
            If mySelStructures.Contains(structureItem) Then Return True
            Dim hashItems As Common.Collections.HashSet(Of Common.Entities.IEntity) = Nothing
            If Not _structureMap.TryGetValue(structureItem, hashItems) Then Return False
            For Each selStruct As Common.Entities.IEntity In hashItems
                If mySelStructures.Contains(selStruct) Then Return True
            Next selStruct
            Return False
        End Get
    End Property

    Public Sub [Select](ByVal structureItem As Common.Entities.IEntity)
        ' Adding is skipped when the item or any entity FindHash relates to it is already
        ' selected, so a structure is never added beside a related one that already covers it.
        If mySelStructures.Contains(structureItem) Then Return
        For Each hashItem As Common.Entities.IEntity In FindHash(structureItem, True, False)
            If mySelStructures.Contains(hashItem) Then Return
        Next hashItem
        mySelStructures.Add(structureItem)
    End Sub

    ''' <summary>
    ''' Removes the item and every related entity returned by FindHash, so a structure selected
    ''' through a related entity is deselected as well.
    ''' </summary>
    Public Sub Deselect(ByVal structureitem As Common.Entities.IEntity)
        mySelStructures.Remove(structureitem)
        For Each hashItem As Common.Entities.IEntity In FindHash(structureitem, True, False)
            mySelStructures.Remove(hashItem)
        Next hashItem
    End Sub

#End Region

#Region "Selections"

    Public ReadOnly Property IsSelected(ByVal sol As SosUpgradeConfiguration) As Boolean
        Get
            Return ApplySelectionFilters(sol)
        End Get
    End Property

    Public ReadOnly Property SelectionFilters _
        As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, ISolutionFilter)
        Get
            Return mySelFilters
        End Get
    End Property

#End Region

#Region "Visibilities"

    Public ReadOnly Property IsVisible(ByVal sol As SosUpgradeConfiguration) As Boolean
        Get
            Return ApplyVisibilityFilters(sol)
        End Get
    End Property

    Public ReadOnly Property VisibilityFilters _
        As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, ISolutionFilter)
        Get
            Return myVisFilters
        End Get
    End Property

#End Region

#Region "Highlights"

    Public ReadOnly Property IsHighlighted(ByVal sol As SosUpgradeConfiguration) As Boolean
        Get
            Return ApplyHighlightFilters(sol)
        End Get
    End Property

    Public ReadOnly Property HighlightFilters _
        As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, ISolutionFilter)
        Get
            Return myHilFilters
        End Get
    End Property

#End Region

#Region "Colors"

    Public ReadOnly Property Color(ByVal ofSolution As SolutionInfo) As System.Drawing.Color
        Get
            Return ApplyColorFilters(ofSolution)
        End Get
    End Property

    Public ReadOnly Property ColorFilters _
        As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, IColorFilter)
        Get
            Return myColorFilters
        End Get
    End Property

#End Region

#Region "Display Properties"

    ''' <summary>
    ''' Highlighting takes priority over selection, and both over color filters. Otherwise the last
    ''' color filter returning a non-empty color decides, and saved "Display" properties of the
    ''' solution are reused when no filter color applies or it matches their color. Saved red with
    ''' filter red keeps the saved props; filter blue gives blue with the saved weight; no saved
    ''' props and no filter color gives black with weight 1.
    ''' </summary>
    Public ReadOnly Property DisplayProperties(ByVal ofSolution As SolutionInfo) As SolutionDisplayProperties
        Get
            Dim result As SolutionDisplayProperties = Nothing
            If IsHighlighted(ofSolution.Solution) Then
                result = SolutionDisplayProperties.RecommendedHighlightedSolProps
            ElseIf IsSelected(ofSolution.Solution) Then
                result = SolutionDisplayProperties.RecommendedSelectedSolProps
            Else
                Dim colorResult As System.Drawing.Color = System.Drawing.Color.Empty
                ' Filters are walked from the end, so later filters override earlier ones.
                For f As Int32 = myColorFilters.Count - 1 To 0 Step -1
                    colorResult = myColorFilters(f)(ofSolution)
                    If colorResult <> System.Drawing.Color.Empty Then Exit For
                Next f
                Dim savedProps As SolutionDisplayProperties = TryCast(Me(ofSolution)("Display"), SolutionDisplayProperties)
                If savedProps IsNot Nothing AndAlso
                   (colorResult = System.Drawing.Color.Empty OrElse colorResult = savedProps.Color) Then
                    result = savedProps
                Else
                    If savedProps Is Nothing AndAlso colorResult = System.Drawing.Color.Empty Then _
                        colorResult = System.Drawing.Color.Black
                    result = SolutionDisplayProperties.GetProps(colorResult, If(savedProps Is Nothing, 1, savedProps.Weight))
                End If
            End If
            ' The current solution keeps the color chosen above but takes the weight recommended
            ' for the current solution.
            If ofSolution.Solution Is CurrentSolution Then _
                result = SolutionDisplayProperties.GetProps(result.Color, SolutionDisplayProperties.RecommendedCurrentSolProps.Weight)
            Return result
        End Get
    End Property

    Public ReadOnly Property DisplayProperties(ByVal ofSol As SosUpgradeConfiguration,
                                               ByVal sri As SolverRunInfo) As SolutionDisplayProperties
        Get
            ' Builds a SolutionInfo with iteration -1, so the display lookup does not depend on a
            ' specific iteration.
            Return DisplayProperties(New SolutionInfo(ofSol, sri, -1))
        End Get
    End Property

#End Region

#Region "Current View Solutions"

    ''' <summary>
    ''' Returns all solutions being displayed by this view.
    ''' </summary>
    Public ReadOnly Property AllCurrentViewSolutions() _
        As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration))
        Get
            SyncLock _currViewSolCache
                ' The cache is reloaded only when it holds fewer run infos than are selected; the
                ' dictionary itself is returned, so callers read it after the lock has been
                ' released.
                If _currViewSolCache.Count _
                  < mySelSRIs.Count Then 'Check for number of solver run infos that are of selected status.
                    LoadCurrentViewSolCache()
                End If
                Return _currViewSolCache
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns all visible solutions being displayed by this view.
    ''' </summary>
    Public ReadOnly Property AllCurrentVisibleViewSolutions _
            As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration))
        Get
            SyncLock _visSolCache
                ' Same count-based lazy reload as the view cache, applied to the visible-solution
                ' cache.
                If _visSolCache.Count <
                    mySelSRIs.Count Then LoadVisibleSolCache()
                Return _visSolCache
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns all selected solutions being displayed by this view.
    ''' </summary>
    Public ReadOnly Property AllCurrentSelectedViewSolutions _
           As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration))
        Get
            SyncLock _selSolCache
                If _selSolCache.Count <
                    mySelSRIs.Count Then LoadSelectedSolCache()
                Return _selSolCache
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns all highlighted solutions being displayed by this view.
    ''' </summary>
    Public ReadOnly Property AllCurrentHighlightedViewSolutions _
           As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration))
        Get
            SyncLock _hilSolCache
                If _hilSolCache.Count <
                    mySelSRIs.Count Then LoadHighlightedSolCache()
                Return _hilSolCache
            End SyncLock
        End Get
    End Property

#End Region

#Region "Comparison Solutions"

    ''' <summary>
    ''' Listeners of AddingComparisonSolution and AfterAddingComparisonSolution share one args
    ''' object, so a cancel set by the first stays in effect unless the second clears it; the second
    ''' event is raised before the solution is added. A solution whose ID is already listed for its
    ''' run info is rejected with a cancel reason instead of being added twice.
    ''' </summary>
    Public Sub AddComparisonSolution(ByVal sol As SolutionInfo, Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
        Dim args As Common.Events.SingleValueCancelEventArgs(Of SolutionInfo) = Nothing
        Dim canceled As Boolean = False
        ' Testing the event backing fields keeps the args from being allocated when nobody
        ' listens.
        If AddingComparisonSolutionEvent IsNot Nothing Then
            args = New Common.Events.SingleValueCancelEventArgs(Of SolutionInfo)(
                "Add of solution with ID " & sol.ID & " to list of comparison solutions.", False)
            RaiseEvent AddingComparisonSolution(Me, args)
            canceled = args.Cancel
        End If
        If AfterAddingComparisonSolutionEvent IsNot Nothing Then
            If args Is Nothing Then _
                args = New Common.Events.SingleValueCancelEventArgs(Of SolutionInfo)(
                    "Add of solution with ID " & sol.ID & " to list of comparison solutions.", False)
            RaiseEvent AfterAddingComparisonSolution(Me, args)
            canceled = args.Cancel
        End If
        If canceled Then
            ' canceled can only be True after args was created above, so copying args here never
            ' sees Nothing.
            RaiseEvent AddComparisonSolutionCanceled(Me, New Common.Events.SingleValueCancelEventArgs(Of SolutionInfo)(args))
            Return
        End If

        Dim solIDs As Common.Collections.IKeyedCollection(Of Int32, SolutionInfo) = Nothing
        ' Comparison solutions are grouped by run info; a group is created on the first add for
        ' that run info.
        If Not _comparisonSols.TryGetValue(sol.RunInfo, solIDs) Then
            solIDs = New Common.Identified.IntegerKeyedCollection(Of SolutionInfo)()
            _comparisonSols.Add(sol.RunInfo, solIDs)
        End If

        If solIDs.ContainsKey(sol.ID) Then
            If AddComparisonSolutionCanceledEvent IsNot Nothing Then
                If args Is Nothing Then _
                    args = New Common.Events.SingleValueCancelEventArgs(Of SolutionInfo)(
                        "Add of solution with ID " & sol.ID & " to list of comparison solutions.", False)
                args.CancelWithReason(
                    "A solution with id " & sol.ID & " is already selected for comparisons.",
                    Common.Logging.LogCategories.Information)
                RaiseEvent AddComparisonSolutionCanceled(Me, args)
            End If
            Return
        End If

        If undos Is Nothing Then _
            undos = New Common.Undoing.UndoPack("Add solution with ID " & sol.ID & " to comparison list.")
        ' The undo entry finds the two methods by name through reflection, so they must stay
        ' public and not overloaded, or GetMethod would fail to resolve them.
        Dim selfType As Type = Me.GetType()
        undos.Add(New Common.Undoing.UndoableComplimentaryMethodCall(
                      Me, selfType.GetMethod("RemoveComparisonSolution"), selfType.GetMethod("AddComparisonSolution"),
                      New Object() {sol}, New Object() {sol}, "Add solution with ID " & sol.ID & " to comparison list."))

        ' The solution is added only after the undo entry is recorded, and the same pack is passed
        ' on in the event so listeners can add to it.
        solIDs.Add(sol)
        RaiseEvent AddedComparisonSolution(Me, New Common.Events.SingleValueWithUndoEventArgs(Of SolutionInfo)(sol, undos))
    End Sub

    Public Function RemoveComparisonSolution(ByVal sol As SolutionInfo,
                                             Optional ByVal undos As Common.Undoing.IUndoPack = Nothing) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Removes solutions from the last run info group backwards, passing one undo pack to every
    ''' removal. The first removal that reports False ends the method at once, leaving the remaining
    ''' groups and the dictionary untouched.
    ''' </summary>
    Public Sub ClearComparisonSolution(Optional ByVal undos As Common.Undoing.IUndoPack = Nothing)
        If undos Is Nothing Then _
            undos = New Common.Undoing.UndoPack("Clear all comparison list solutions.")
        Do While _comparisonSols.Count > 0
            Dim lastSRI As KeyValuePair(Of SolverRunInfo, Common.Collections.IKeyedCollection(Of Int32, SolutionInfo)) =
                _comparisonSols.Last
            Do While lastSRI.Value.Count > 0
                Dim lastSol As SolutionInfo = lastSRI.Value.Last
                If Not RemoveComparisonSolution(lastSol, undos) Then Return
            Loop
        Loop
        _comparisonSols.Clear()
    End Sub

    Public ReadOnly Property AllCurrentComparisonViewSolutions() _
        As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyKeyedCollection(Of Int32, SolutionInfo))
        Get
            ' A new read-only wrapper around _comparisonSols is built on each call rather than a
            ' copy of the dictionary.
            Return New Common.Collections.DictionaryBaseView(Of SolverRunInfo, Common.Collections.IKeyedCollection(Of Int32, SolutionInfo), Common.Collections.IReadOnlyKeyedCollection(Of Int32, SolutionInfo))(_comparisonSols)
        End Get
    End Property

#End Region

#Region "Solution Counts"

    ''' <summary>
    ''' Gets the total number of solutions on the tree, both visible and invisible, that this view is
    ''' displaying.
    ''' </summary>
    Public ReadOnly Property NumCurrentSolutions As Int32
        Get
            Dim result As Int32 = 0
            ' Reading AllCurrentViewSolutions can trigger a cache reload first.
            For Each sols As Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration) In AllCurrentViewSolutions.Values
                result += sols.Count
            Next sols
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The number of solutions visible on the tree.
    ''' </summary>
    Public ReadOnly Property NumVisibleSolutions() As Int32
        Get
            ' With no visibility filters every current solution counts as visible, so the full
            ' count is returned without touching the visible cache.
            If myVisFilters.Count = 0 Then Return NumCurrentSolutions
            Dim result As Int32 = 0
            For Each sols As Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration) In AllCurrentVisibleViewSolutions.Values
                result += sols.Count
            Next sols
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The number of solutions selected on the tree.
    ''' </summary>
    Public ReadOnly Property NumSelectedSolutions() As Int32
        Get
            ' With no selection filters the count is 0, so the selected cache is not loaded.
            If mySelFilters.Count = 0 Then Return 0
            Dim result As Int32 = 0
            For Each sols As Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration) In AllCurrentSelectedViewSolutions.Values
                result += sols.Count
            Next sols
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The number of highlighted solutions on the tree.
    ''' </summary>
    Public ReadOnly Property NumHighlightedSolutions() As Int32
        Get
            ' With no highlight filters the count is 0 without loading the highlighted cache.
            If myHilFilters.Count = 0 Then Return 0
            Dim result As Int32 = 0
            For Each sols As Common.Collections.IReadOnlyCollection(Of SosUpgradeConfiguration) In AllCurrentHighlightedViewSolutions.Values
                result += sols.Count
            Next sols
            Return result
        End Get
    End Property

#End Region

    Public ReadOnly Property LatestSolutions() As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyKeyedCollection(Of Guid, SosUpgradeConfiguration))
        Get
            SyncLock _latestSols
                ' As with the view caches, a rebuild through UpdateLatestSols happens only when
                ' the entry count differs from the number of selected run infos.
                Return If(_latestSols.Count = mySelSRIs.Count,
                          _latestSols, UpdateLatestSols(False))
            End SyncLock
        End Get
    End Property

#Region "helper methods"

    ''' <summary>
    ''' A FunctionMeasure is attributed to the owner of the function it measures; any other response
    ''' function is attributed to its own owner.
    ''' </summary>
    Public Function FindStructure(ByVal rf As ResponseFunction) As Common.Entities.IEntity
        Dim validMeasure As FunctionMeasure = TryCast(rf, FunctionMeasure)
        If validMeasure IsNot Nothing Then Return validMeasure.Function.Owner
        Return rf.Owner
    End Function

#End Region

#Region "Serialization"

    Public Overrides Function Serialize(ByVal typeTag As Object,
                                        ByVal into As Common.Serialization.IOutputArchiveNode,
                                        ByVal forAppVersion As System.Version,
                                        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Run infos are written as their UIDs, not as objects, and the entry is left out entirely
        ' when there are none.
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(mySRIs) Then _
            into.AddObject("SolverRunInfos", Common.Identified.UtilFuncs.ExtractUIDs(mySRIs, True))
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object,
                                          ByVal from As Common.Serialization.IInputArchiveNode,
                                          ByVal forAppVersion As System.Version,
                                          Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Only the IDs are read here; the run info objects are attached later by
        ' ResolveSRIReferences, so mySRIs stays unfilled until that call.
        _sris2Resolve = UtilFuncs.ExtractIDList(from, "SolverRunInfos", MyBase.StringID, Nothing, "No Run Infos")
        Return errLog
    End Function

    Protected Overridable Sub ResolveSRIReferences(Of SRI_T As SolverRunInfo)(
            ByVal allSRIs As Common.Collections.IReadOnlyKeyedCollection(Of Guid, SRI_T))
        ' Returns at once when there is nothing pending, including after an earlier call resolved
        ' every ID.
        If Common.Collections.UtilFuncs.IsNullOrEmpty(_sris2Resolve) Then Return
        Dim remSris As New Common.Collections.List(Of Guid)(_sris2Resolve.Count)
        For Each sriRef As Guid In _sris2Resolve
            Dim resSRI As SRI_T = Nothing
            ' IDs not found in allSRIs stay pending, so a later call with a larger collection can
            ' still resolve them.
            If allSRIs.TryGetItem(sriRef, resSRI) Then
                mySRIs.Add(resSRI)
                remSris.Add(sriRef)
            End If
        Next sriRef
        ' Resolved IDs are removed in a second pass so the pending list is not changed while it is
        ' being enumerated.
        For Each s As Guid In remSris
            _sris2Resolve.Remove(s)
        Next s
        ' Setting the list to Nothing once all IDs are resolved lets later calls take the early
        ' return.
        If _sris2Resolve.Count = 0 Then _sris2Resolve = Nothing
    End Sub

#End Region

End Class
