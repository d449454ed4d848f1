Option Strict On

Imports TMO.UnitDba
Imports TMO.DataManager

Imports Common
Imports Common.Entities
Imports Common.Time
Imports Common.Serialization
Imports Common.Collections
Imports Common.Identification
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Events
Imports Common.Logging
Imports Common.Util
Imports Common.Exceptions

Imports System.Reflection
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Drawing
Imports System.Runtime.CompilerServices

Partial Public MustInherit Class TechnologySuboption
    Inherits Entity

#Region " Fields "

#End Region

#Region " PropertyInfos "

#End Region

#Region " Lists "

#End Region

#Region " Properties "

#End Region

#Region " Event Handlers "

#Region " START DATE "

    ''' <summary>
    ''' Moves this suboption's Constraint effect values forward or backward to accommodate the given
    ''' old start date value. The constituent effects are grouped into undo packs by status quo, baseline
    ''' suboption, and sensitivity (DCID).
    ''' </summary>
    ''' <param name="oldStartDt">The DateTime representing the previous value of the suboption's
    ''' start date.</param>
    ''' <param name="undos">The IUndoPack reference to which Undoable items are being added.</param>
    Protected Overridable Sub UpdateAllMatrixEffectsForStartDateChange(ByVal oldStartDt As Date,
                                                                       ByVal undos As IUndoPack)
        ' Hands over the three constraint value properties and the undo description. Moves are
        ' worked out from the old start date against the inner timeframe.
        UpdateMatrixForStartDateChange(Of TechnologySuboption, Constraint, Double)(Me, _conMods, oldStartDt,
                                                                                   Me.CON_IMPL_VAL_PROP_WITH_UNDO, Me.CON_SUST_VAL_PROP_WITH_UNDO, Me.CON_SALV_VAL_PROP_WITH_UNDO,
                                                                                   "Move constraint effects for start date", undos)
    End Sub

    ''' <summary>
    ''' The base implementation does nothing. Every timeframe handler calls it last, after
    ''' probabilities, dynamic effects and matrices, so an override sees those already moved.
    ''' </summary>
    Protected Overridable Sub UpdateAllMapEffects(ByVal oldStart As Date, ByVal oldUnits As TimeAccumulation.Units, ByVal undos As IUndoPack)
    End Sub
#End Region

#Region " UNITS "

    ''' <summary>
    ''' Does the work of moving items in this suboption's effects matrix forward or backward for the
    ''' given old units. The constituent items are moved based on the old units, which contextualize
    ''' this suboption's inner timeframe.
    ''' </summary>
    ''' <typeparam name="SuboptT">The Type of technology suboption (subtype of TechnologySuboption).</typeparam>
    ''' <typeparam name="EffectT">The Type of values stored in the given matrix.</typeparam>
    ''' <param name="who">The suboption whose matrix is being moved.</param>
    ''' <param name="toUpdate">The matrix to update.</param>
    ''' <param name="defEff">The default effect value written to cleared cells.</param>
    ''' <param name="oldUnits">The Units enumeration value representing the old units.</param>
    ''' <param name="chngProp">The PropertyInfo instance defining the undoable property.</param>
    ''' <param name="args">An array of conservatively declared Object variables holding the arguments
    ''' that will be passed to the property setter when changes are made to the effects matrix.</param>
    Private Overloads Shared Sub PerformMatrixUpdateForUnitChange(Of SuboptT As TechnologySuboption, EffectT)(ByVal who As SuboptT,
                                                                                                              ByVal toUpdate As IReadOnlySortedDictionary(Of DateTime, SortedList(Of DateTime, EffectT)),
                                                                                                              ByVal defEff As EffectT, ByVal oldUnits As TimeAccumulation.Units,
                                                                                                              ByVal chngProp As PropertyInfo,
                                                                                                              ByVal args As Object())
        ' The start date does not change with a unit change. One inner start date therefore
        ' serves both for counting old intervals and for placing the converted dates.
        Dim inner As ITimeframeProvider = who.myInnerTimeProvider

        Dim innerStartDate As DateTime = inner.StartDate

        ' SetValue below changes the live matrix. Enumerating a SortedList while it is
        ' modified throws, so both loops walk a copy taken before any write.
        Dim dictCopy As SortedList(Of DateTime, SortedList(Of DateTime, EffectT)) = DeepCopyEffectsMatrix(toUpdate)

        ' First clear all the existing cells.
        For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In dictCopy
            ' Only args(1) and args(2) are written here. args(0) and any later entries stay as
            ' the caller set them.
            args(1) = kvp.Key
            For Each date1 As DateTime In kvp.Value.Keys
                args(2) = date1
                ' Every cell is reset before any value is rewritten. A moved value may land on
                ' a date that still holds an unmoved value, and clearing first stops stale
                ' values from surviving at dates nothing moves to.
                chngProp.SetValue(who, defEff, args)
            Next date1
        Next kvp

        ' Then write the values at their converted dates.
        For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In dictCopy
            ' Interval index in the old units, counted from the unchanged start. IncrementDate
            ' then re-places it in the current units, so the Nth interval stays the Nth
            ' interval. For example, a row 3 months after the start becomes the row 3
            ' intervals after the start in the new units.
            Dim rowIncs As Integer = TimeframeProviderHelper.NumTimeIntervals(innerStartDate, kvp.Key, oldUnits, True)
            args(1) = inner.IncrementDate(innerStartDate, rowIncs)
            For Each subKvp As KeyValuePair(Of DateTime, EffectT) In kvp.Value
                Dim colIncs As Integer = TimeframeProviderHelper.NumTimeIntervals(innerStartDate, subKvp.Key, oldUnits, True)
                args(2) = inner.IncrementDate(innerStartDate, colIncs)
                ' If two old dates convert to the same new cell, the later one in sorted order
                ' is written last and its value is kept.
                chngProp.SetValue(who, subKvp.Value, args)
            Next subKvp
        Next kvp
    End Sub

#End Region

#Region " NUM INTERVALS "

    ''' <summary>
    ''' Resets to the default effect every item in this suboption's effects matrix whose row or column
    ''' date lies at or beyond the end date of the inner timeframe.
    ''' </summary>
    ''' <typeparam name="SuboptT">The Type of technology suboption (subtype of TechnologySuboption).</typeparam>
    ''' <typeparam name="EffectT">The Type of values stored in the given matrix.</typeparam>
    ''' <param name="who">The suboption whose matrix is being updated.</param>
    ''' <param name="toUpdate">The matrix to update.</param>
    ''' <param name="defEff">The default effect value written to cleared cells.</param>
    ''' <param name="oldNumIncs">The Integer old number of increments.</param>
    ''' <param name="chngProp">The PropertyInfo instance defining the undoable property.</param>
    ''' <param name="args">An array of conservatively declared Object variables holding the arguments
    ''' that will be passed to the property setter when changes are made to the effects matrix.</param>
    Private Overloads Shared Sub PerformMatrixUpdateForNumIncrementsChange(Of SuboptT As TechnologySuboption, EffectT)(ByVal who As SuboptT,
                                           ByVal toUpdate As IReadOnlySortedDictionary(Of DateTime, SortedList(Of DateTime, EffectT)),
                                           ByVal defEff As EffectT, ByVal oldNumIncs As Integer, ByVal chngProp As PropertyInfo,
                                           ByVal args As Object())
        Dim inner As ITimeframeProvider = who.myInnerTimeProvider

        ' Cells dated at or after this end date are reset. When the interval count grows,
        ' nothing lies past the end, so nothing is written.
        Dim handleDate As Date = inner.EndDate

        ' A copy is needed because SetValue changes the matrix being enumerated.
        Dim dictCopy As SortedList(Of DateTime, SortedList(Of DateTime, EffectT)) = DeepCopyEffectsMatrix(toUpdate)

        For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In dictCopy
            args(1) = kvp.Key
            ' A row at or after the end is reset in every column, whatever the column dates
            ' are.
            Dim rowPastEnd As Boolean = Date.Compare(kvp.Key, handleDate) >= 0
            For Each date1 As DateTime In kvp.Value.Keys
                If rowPastEnd OrElse Date.Compare(date1, handleDate) >= 0 Then
                    args(2) = date1
                    chngProp.SetValue(who, defEff, args)
                End If
            Next date1
        Next kvp
    End Sub

#End Region

#Region " START DATE "

    ''' <summary>
    ''' Does the work of moving items in this suboption's effects matrix forward or backward for the
    ''' given old start date. The constituent items are moved based on the units which contextualize
    ''' this suboption's inner timeframe.
    ''' </summary>
    ''' <typeparam name="SuboptT">The Type of technology suboption (subtype of TechnologySuboption).</typeparam>
    ''' <typeparam name="EffectT">The Type of values stored in the given matrix.</typeparam>
    ''' <param name="who">The suboption whose matrix is being moved.</param>
    ''' <param name="toUpdate">The matrix to update.</param>
    ''' <param name="defEff">The default effect value written to cleared cells.</param>
    ''' <param name="oldStartDt">The Date old start date.</param>
    ''' <param name="chngProp">The PropertyInfo instance defining the undoable property.</param>
    ''' <param name="args">An array of conservatively declared Object variables holding the arguments
    ''' that will be passed to the property setter when changes are made to the effects matrix.</param>
    Private Overloads Shared Sub PerformMatrixUpdateForStartDateChange(Of SuboptT As TechnologySuboption, EffectT)(ByVal who As SuboptT,
                                                                                                                   ByVal toUpdate As IReadOnlySortedDictionary(Of DateTime, SortedList(Of DateTime, EffectT)),
                                                                                                                   ByVal defEff As EffectT, ByVal oldStartDt As Date,
                                                                                                                   ByVal chngProp As PropertyInfo,
                                                                                                                   ByVal args As Object())
        ' The values are read after the change, so inner.StartDate is already the new start
        ' and oldStartDt is the only record of the old one.
        Dim inner As ITimeframeProvider = who.myInnerTimeProvider
        ' A start-date change leaves the units alone, so the current units are also the old
        ' units.
        Dim oldUnits As TimeAccumulation.Units = inner.TimeUnits

        Dim innerStartDate As DateTime = inner.StartDate

        ' The same copy-then-write pattern as the unit change. Both loops must run off the
        ' copy and not the live matrix.
        Dim dictCopy As SortedList(Of DateTime, SortedList(Of DateTime, EffectT)) = DeepCopyEffectsMatrix(toUpdate)

        ' First clear all the existing cells.
        For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In dictCopy
            args(1) = kvp.Key
            For Each date1 As DateTime In kvp.Value.Keys
                args(2) = date1
                ' Every cell is cleared before any is rewritten. Otherwise a value moved onto
                ' a date not yet visited could be cleared afterwards, and cells that nothing
                ' moves to would keep old values.
                chngProp.SetValue(who, defEff, args)
            Next date1
        Next kvp

        ' Then write the values at their moved dates.
        For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In dictCopy
            ' Offset from the old start in intervals, applied to the new start. For example,
            ' with monthly units, an old start of January 1 and a row dated April 1 give 3
            ' intervals, so after a move to July 1 the row lands on October 1.
            Dim rowIncs As Integer = TimeframeProviderHelper.NumTimeIntervals(oldStartDt, kvp.Key, oldUnits, True)
            args(1) = inner.IncrementDate(innerStartDate, rowIncs)
            For Each subKvp As KeyValuePair(Of DateTime, EffectT) In kvp.Value
                Dim colIncs As Integer = TimeframeProviderHelper.NumTimeIntervals(oldStartDt, subKvp.Key, oldUnits, True)
                args(2) = inner.IncrementDate(innerStartDate, colIncs)
                chngProp.SetValue(who, subKvp.Value, args)
            Next subKvp
        Next kvp
    End Sub

    ''' <summary>
    ''' Creates a new dictionary as a deep copy of the given effects matrix.
    ''' </summary>
    ''' <typeparam name="EffectT">The Type of values stored in the given matrix.</typeparam>
    ''' <param name="toCopy">The matrix to copy.</param>
    ''' <returns>The new nested SortedList object that represents the deep copy of the given
    ''' effects matrix.</returns>
    Private Overloads Shared Function DeepCopyEffectsMatrix(Of EffectT)(
                                    ByVal toCopy As IReadOnlySortedDictionary(Of DateTime, SortedList(Of DateTime, EffectT))) As SortedList(Of DateTime, SortedList(Of DateTime, EffectT))
        ' Only the SortedList containers are new. The EffectT values are copied as they are,
        ' so reference-type effects would still be shared with the source.
        Dim rtn As New SortedList(Of DateTime, SortedList(Of DateTime, EffectT))(toCopy.Count)
        For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In toCopy
            Dim innerVal As IDictionary(Of DateTime, EffectT) = kvp.Value
            rtn.Add(kvp.Key, New SortedList(Of DateTime, EffectT)(innerVal.AsReadOnlyDictionary()))
        Next kvp
        Return rtn
    End Function

#End Region


#End Region

#Region " Returns Proper Comparer "

#Region " ID Comparer "

    ''' <summary>
    ''' effArg is never read. It only lets type inference pick the overload that matches the
    ''' effect structure of the dictionary passed in.
    ''' </summary>
    Private Overloads Shared Function MakeEffectComparer(Of EntityT As IEntity, EffectT)(
            ByVal effArg As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)), ByVal idMap As GUIDMapManager) _
            As EffectStructureIDComparer(Of EntityT, EffectMatrix(Of EntityT, EffectT))
        Return New EffectStructureIDComparer(Of EntityT, EffectMatrix(Of EntityT, EffectT))(idMap)
    End Function

    Private Overloads Shared Function MakeEffectComparer(Of EntityT As IEntity, EffectT)(
            ByVal effArg As Dictionary(Of Guid, EffectMap(Of EntityT, EffectT)), ByVal idMap As GUIDMapManager) _
            As EffectStructureIDComparer(Of EntityT, EffectMap(Of EntityT, EffectT))
        Return New EffectStructureIDComparer(Of EntityT, EffectMap(Of EntityT, EffectT))(idMap)
    End Function

    Private Overloads Shared Function MakeEffectComparer(Of EntityT As IEntity, EffectT)(
            ByVal effArg As Dictionary(Of Guid, Modification(Of EntityT, EffectT)), ByVal idMap As GUIDMapManager) _
            As EffectStructureIDComparer(Of EntityT, Modification(Of EntityT, EffectT))
        Return New EffectStructureIDComparer(Of EntityT, Modification(Of EntityT, EffectT))(idMap)
    End Function

#End Region

#Region " NonID Comparer "

    ''' <summary>
    ''' effArg is never read. It only selects the overload, and this family builds comparers
    ''' that take no GUIDMapManager.
    ''' </summary>
    Private Overloads Shared Function MakeEffectComparer(Of EntityT As IEntity, EffectT)(
            ByVal effArg As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT))) _
            As EffectStructureNonIDComparer(Of EntityT, EffectMatrix(Of EntityT, EffectT))
        Return New EffectStructureNonIDComparer(Of EntityT, EffectMatrix(Of EntityT, EffectT))()
    End Function

    Private Overloads Shared Function MakeEffectComparer(Of EntityT As IEntity, EffectT)(
            ByVal effArg As Dictionary(Of Guid, EffectMap(Of EntityT, EffectT))) _
            As EffectStructureNonIDComparer(Of EntityT, EffectMap(Of EntityT, EffectT))
        Return New EffectStructureNonIDComparer(Of EntityT, EffectMap(Of EntityT, EffectT))()
    End Function

    Private Overloads Shared Function MakeEffectComparer(Of EntityT As IEntity, EffectT)(
            ByVal effArg As Dictionary(Of Guid, Modification(Of EntityT, EffectT))) _
            As EffectStructureNonIDComparer(Of EntityT, Modification(Of EntityT, EffectT))
        Return New EffectStructureNonIDComparer(Of EntityT, Modification(Of EntityT, EffectT))()
    End Function

#End Region

#End Region

#Region " Update Dynamic Effects "

#Region " Updates to Usage Levels "

#Region " Update Usability and Implementability"

    ''' <summary>
    ''' Moves the usability probabilities forward or backward to accommodate the given old start date value.
    ''' </summary>
    ''' <param name="oldStart">The DateTime representing the previous value of the suboption's
    ''' start date.</param>
    ''' <param name="oldUnits">The Units enumeration value representing the old units.</param>
    ''' <param name="undos">The IUndoPack reference to which Undoable items are being added.</param>
    Private Sub UpdateUsabilityProbs(ByVal oldStart As Date, ByVal oldUnits As TimeAccumulation.Units,
                                     ByVal undos As IUndoPack)
        ' Passes the _useProbs list itself, so UpdateProbMap rewrites the field in place.
        UpdateProbMap(Me._useProbs, USABLE_PROB_PROP, oldStart, oldUnits, undos)
    End Sub

    ''' <summary>
    ''' Moves the implementability probabilities forward or backward to accommodate the given old start
    ''' date value.
    ''' </summary>
    ''' <param name="oldStart">The DateTime representing the previous value of the suboption's
    ''' start date.</param>
    ''' <param name="oldUnits">The Units enumeration value representing the old units.</param>
    ''' <param name="undos">The IUndoPack reference to which Undoable items are being added.</param>
    Private Sub UpdateImplementabilityProbs(ByVal oldStart As Date, ByVal oldUnits As TimeAccumulation.Units,
                                            ByVal undos As IUndoPack)
        ' Passes the _implProbs list itself, so UpdateProbMap rewrites the field in place.
        UpdateProbMap(Me._implProbs, IMPL_PROB_PROP, oldStart, oldUnits, undos)
    End Sub

    ''' <summary>
    ''' Moves the usage levels in the given probability map forward or backward to accommodate the given
    ''' old start date value. Values that fall at or after the end date are removed.
    ''' </summary>
    ''' <param name="map">The SortedList containing the usage level values to move.</param>
    ''' <param name="chngProp">The PropertyInfo instance representing the property whose probability map
    ''' the given list is. This property must have both getter and setter methods.</param>
    ''' <param name="oldStart">The Date representing the previous value of the suboption's start date.</param>
    ''' <param name="oldUnits">The Units enumeration value representing the old units.</param>
    ''' <param name="undos">The IUndoPack to which undoable items are added.</param>
    Private Sub UpdateProbMap(ByVal map As SortedList(Of Date, Double), ByVal chngProp As PropertyInfo,
                              ByVal oldStart As Date, ByVal oldUnits As TimeAccumulation.Units, ByVal undos As IUndoPack)
        ' An empty map needs no move and adds no undo entries.
        If map.Count = 0 Then Return

        ' New dates are placed from the outer provider's start and units, but the cut-off is
        ' the inner provider's end date.
        Dim outer As ITimeframeProvider = Me.myOuterTimeProvider
        Dim inner As ITimeframeProvider = Me.myInnerTimeProvider

        ' First convert to numeric units for processing purposes.
        ' Any date values coming at or after the end date are to be removed.
        Dim mapCopy As New Dictionary(Of Integer, Double)(map.Count)
        ' Read once. All entries are tested against the end date as it stands after the
        ' change.
        Dim endDt As Date = inner.EndDate
        For Each kvp As KeyValuePair(Of Date, Double) In map
            ' Interval index in the old units from the old start. For example, with monthly
            ' units, an old start of January 1 and a probability dated April 1 give 3.
            Dim incs As Integer = TimeframeProviderHelper.NumTimeIntervals(oldStart, kvp.Key, oldUnits, True)
            ' Get the converted date value of the probability date
            Dim dtOfIncs As Date = outer.IncrementDate(outer.StartDate, incs)

            ' An entry landing exactly on the end date is dropped as well, not only those
            ' beyond it.
            If Date.Compare(dtOfIncs, endDt) >= 0 Then
                ' Remove the item
                If undos IsNot Nothing Then
                    ' Removals get an undo entry only when an undo pack is supplied. The entry
                    ' records the old date and value.
                    Dim remUndo As IUndoable = New UndoableProbabilityRemoval(Me, chngProp, kvp.Value, 1.0R, kvp.Key)
                    undos.Add(remUndo)
                End If
            Else
                ' Keyed by interval index. If two old dates give the same index, the later one
                ' in iteration order overwrites the earlier.
                mapCopy(incs) = kvp.Value
            End If
        Next kvp

        ' Replace items in the SortedList with items from the dictionary copy
        map.Clear()
        ' Dictionary order does not matter here, because the SortedList re-sorts on insertion.
        For Each kvp As KeyValuePair(Of Integer, Double) In mapCopy
            Dim newDate As Date = outer.IncrementDate(outer.StartDate, kvp.Key)
            map(newDate) = kvp.Value
        Next kvp
    End Sub

#End Region

#End Region

#End Region

#Region " Event Handlers "

#Region " myOuterTimeProvider event handlers "

#Region " Start Date "

    ''' <summary>
    ''' Records that a change of start date is now in progress for the outer timeframe provider.
    ''' </summary>
    ''' <remarks>This is necessary because multiple inner provider event handlers are called before
    ''' the outer provider's event handlers, and inner functions like Constraint.UpdateRHS can
    ''' throw if they are called in a state where the inner provider has been updated but the outer provider has not.</remarks>
    Private Sub myOuterTimeProvider_ChangingStartDate(ByVal who As ITimeframeProvider,
                                                                ByVal args As ModifyingValueEventArgs(Of DateTime)) Handles myOuterTimeProvider.ChangingStartDate
        ' Raised before the inner handlers run. Setting the flag here keeps the inner handlers
        ' from acting while only the inner timeframe has been updated.
        Me._outerProviderChangeInProgress = True
    End Sub

    Private Sub myOuterTimeProvider_ChangedStartDate(ByVal who As ITimeframeProvider,
                                                                ByVal args As ModifiedValueWithUndoEventArgs(Of DateTime)) Handles myOuterTimeProvider.ChangedStartDate
        ' The outer start date has changed but its units have not, so the current units are
        ' passed as the old units.
        Me.UpdateUsabilityProbs(args.OldValue, who.TimeUnits, args.UndoPack)
        Me.UpdateImplementabilityProbs(args.OldValue, who.TimeUnits, args.UndoPack)
        Me.UpdateAllDynamicEffects(args.OldValue, who.TimeUnits, args.UndoPack)
        ' Matrices follow the inner timeframe. That method takes only the old start date and
        ' reads the units itself.
        Me.UpdateAllMatrixEffectsForStartDateChange(args.OldValue, args.UndoPack)
        Me.UpdateAllMapEffects(args.OldValue, who.TimeUnits, args.UndoPack)

        ' Cleared only after every update, so inner handlers raised during these updates still
        ' return early.
        Me._outerProviderChangeInProgress = False
    End Sub

    Private Sub myOuterTimeProvider_ChangeStartDateCanceled(ByVal who As ITimeframeProvider,
                                                                      ByVal args As ModifyValueCanceledEventArgs(Of DateTime)) Handles myOuterTimeProvider.ChangeStartDateCanceled
        ' A canceled change raises no Changed event. Without this reset, every later inner
        ' change would be ignored.
        Me._outerProviderChangeInProgress = False
    End Sub

#End Region

#Region " Num Iterations "

    ''' <summary>
    ''' Records that a change of duration is now in progress for the outer timeframe provider.
    ''' </summary>
    ''' <remarks>This is necessary because multiple inner provider event handlers are called before
    ''' the outer provider's event handlers, and inner functions like TechnologySuboption.UpdateRHS can
    ''' throw if they are called in a state where the inner provider has been updated but the outer provider has not.</remarks>
    Private Sub myOuterTimeProvider_ChangingNumTimeIntervals(ByVal who As ITimeframeProvider,
                                                                    ByVal args As ModifyingValueEventArgs(Of Integer)) Handles myOuterTimeProvider.ChangingNumTimeIntervals
        Me._outerProviderChangeInProgress = True
    End Sub

    Private Sub myOuterTimeProvider_ChangedNumTimeIntervals(ByVal who As ITimeframeProvider,
                                                            ByVal args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myOuterTimeProvider.ChangedNumTimeIntervals
        ' Start and units are unchanged, so each probability maps back onto its own date. The
        ' effect is to drop entries now at or past the new end.
        Me.UpdateUsabilityProbs(who.StartDate, who.TimeUnits, args.UndoPack)
        Me.UpdateImplementabilityProbs(who.StartDate, who.TimeUnits, args.UndoPack)
        Me.UpdateAllDynamicEffects(who.StartDate, who.TimeUnits, args.UndoPack)
        ' Matrices are cut by the inner end date. The old interval count is passed through.
        Me.UpdateAllMatrixEffectsForNumIntervalsChange(args.OldValue, args.UndoPack)
        Me.UpdateAllMapEffects(who.StartDate, who.TimeUnits, args.UndoPack)

        Me._outerProviderChangeInProgress = False
    End Sub

    Private Sub myOuterTimeProvider_ChangeDurationCanceled(ByVal who As ITimeframeProvider,
                                                            ByVal args As ModifyValueCanceledEventArgs(Of Integer)) Handles myOuterTimeProvider.ChangeNumTimeIntervalsCanceled
        ' Resets the flag on cancel, as the start-date cancel does.
        Me._outerProviderChangeInProgress = False
    End Sub

#End Region

#Region " Num Periods "

    ''' <summary>
    ''' Records that a change of time unit is now in progress for the outer timeframe provider.
    ''' </summary>
    ''' <remarks>This is necessary because multiple inner provider event handlers are called before
    ''' the outer provider's event handlers, and inner functions like Constraint.UpdateRHS can
    ''' throw if they are called in a state where the inner provider has been updated but the outer provider has not.</remarks>
    Private Sub myOuterTimeProvider_ChangingTimeUnits(ByVal who As ITimeframeProvider,
                                                                ByVal args As ModifyingValueEventArgs(Of TimeAccumulation.Units)) Handles myOuterTimeProvider.ChangingTimeUnits
        Me._outerProviderChangeInProgress = True
    End Sub

    Private Sub myOuterTimeProvider_ChangedTimeUnits(ByVal who As ITimeframeProvider,
                                                                    ByVal args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles myOuterTimeProvider.ChangedTimeUnits
        ' The start is unchanged, so each probability keeps its interval index and moves to
        ' that index in the new units.
        Me.UpdateUsabilityProbs(who.StartDate, args.OldValue, args.UndoPack)
        Me.UpdateImplementabilityProbs(who.StartDate, args.OldValue, args.UndoPack)
        Me.UpdateAllDynamicEffects(who.StartDate, args.OldValue, args.UndoPack)
        ' As in the inner handler, an override of UpdateAllMatrixEffectsForUnitChange moves its
        ' own matrices too.
        Me.UpdateAllMatrixEffectsForUnitChange(args.OldValue, args.UndoPack)
        Me.UpdateAllMapEffects(who.StartDate, args.OldValue, args.UndoPack)

        Me._outerProviderChangeInProgress = False
    End Sub

    Private Sub myOuterTimeProvider_ChangeTimeUnitsCanceled(ByVal who As ITimeframeProvider,
                                                                     ByVal args As ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Handles myOuterTimeProvider.ChangeTimeUnitsCanceled
        ' Resets the flag on cancel, as the start-date cancel does.
        Me._outerProviderChangeInProgress = False
    End Sub

#End Region

#End Region

#Region " myInnerTimeProvider event handlers "

#Region " Start Date "

    Private Sub myInnerTimeProvider_ChangedStartDate(ByVal who As ITimeframeProvider,
                                                               ByVal args As ModifiedValueWithUndoEventArgs(Of DateTime)) Handles myInnerTimeProvider.ChangedStartDate
        ' While an outer change is pending, the outer Changed handler does this work. Acting
        ' here first could run against a half-updated state.
        If Me._outerProviderChangeInProgress Then Return

        Dim outer As ITimeframeProvider = Me.myOuterTimeProvider

        ' The outer start and units have not changed here, so probabilities keep their dates
        ' and only those at or past the inner end date are removed.
        Me.UpdateUsabilityProbs(outer.StartDate, outer.TimeUnits, args.UndoPack)
        Me.UpdateImplementabilityProbs(outer.StartDate, outer.TimeUnits, args.UndoPack)
        Me.UpdateAllDynamicEffects(outer.StartDate, outer.TimeUnits, args.UndoPack)
        ' Unlike the probabilities, matrices move by the inner provider's old start date.
        Me.UpdateAllMatrixEffectsForStartDateChange(args.OldValue, args.UndoPack)
        Me.UpdateAllMapEffects(outer.StartDate, outer.TimeUnits, args.UndoPack)
    End Sub

#End Region

#Region " Num Iterations "

    Private Sub myInnerTimeProvider_ChangedNumTimeIntervals(ByVal who As ITimeframeProvider,
                                                                      ByVal args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myInnerTimeProvider.ChangedNumTimeIntervals
        ' While an outer change is pending, the outer Changed handler does this work.
        If Me._outerProviderChangeInProgress Then Return

        Dim outer As ITimeframeProvider = Me.myOuterTimeProvider

        Me.UpdateUsabilityProbs(outer.StartDate, outer.TimeUnits, args.UndoPack)
        Me.UpdateImplementabilityProbs(outer.StartDate, outer.TimeUnits, args.UndoPack)
        Me.UpdateAllDynamicEffects(outer.StartDate, outer.TimeUnits, args.UndoPack)
        Me.UpdateAllMatrixEffectsForNumIntervalsChange(args.OldValue, args.UndoPack)
        Me.UpdateAllMapEffects(outer.StartDate, outer.TimeUnits, args.UndoPack)
    End Sub

#End Region

#Region " Time Units "

    ''' <summary>
    ''' Probabilities and dynamic effects are converted from the inner provider's old units but
    ''' placed by the outer provider's start and units.
    ''' </summary>
    Private Sub myInnerTimeProvider_ChangedTimeUnits(ByVal who As ITimeframeProvider,
                                                               ByVal args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles myInnerTimeProvider.ChangedTimeUnits
        ' While an outer change is pending, the outer Changed handler does this work.
        If Me._outerProviderChangeInProgress Then Return

        Dim outer As ITimeframeProvider = Me.myOuterTimeProvider

        Me.UpdateUsabilityProbs(outer.StartDate, args.OldValue, args.UndoPack)
        Me.UpdateImplementabilityProbs(outer.StartDate, args.OldValue, args.UndoPack)
        Me.UpdateAllDynamicEffects(outer.StartDate, args.OldValue, args.UndoPack)
        Me.UpdateAllMatrixEffectsForUnitChange(args.OldValue, args.UndoPack)
        Me.UpdateAllMapEffects(outer.StartDate, args.OldValue, args.UndoPack)
    End Sub

#End Region

#End Region

#Region " TechnologySuboption event (me) handlers "

    ''' <summary>
    ''' Handles cancellation upon attempts to deselect a baseline suboption.
    ''' </summary>
    ''' <param name="sender">The baseline TechnologySuboption referenced by Me.</param>
    ''' <param name="args">The ModifyingValueEventArgs instance containing the event data.</param>
    Private Sub me_ChangingIsSelected(ByVal sender As TechnologySuboption,
                              ByVal args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingIsSelected
        ' Cancels only the deselection of the baseline suboption; selecting it goes through.
        If Me.IsBaselineSuboption AndAlso Not args.NewValue Then args.CancelWithReason("The baseline suboption cannot be deselected.", LogCategories.Information)
    End Sub

#Region " Probability Testing "

    Private Sub me_ChangingUsabilityProbability(ByVal who As TechnologySuboption,
                                                ByVal args As ModifyingDependentValueEventArgs(Of Date, Double)) Handles Me.ChangingUsabilityProbability
        ' args.Dependent is the date of the probability. The change is canceled only when the
        ' test reports errors.
        args.CancelIfErrors(TestUsabilityProbability(args.Dependent, args.NewValue, Nothing))
    End Sub

    Private Sub me_ChangingImplementabilityProbability(ByVal who As TechnologySuboption,
                                           ByVal args As ModifyingDependentValueEventArgs(Of Date, Double)) Handles Me.ChangingImplementabilityProbability
        ' The same test-then-cancel rule as usability, applied to implementability.
        args.CancelIfErrors(TestImplementabilityProbability(args.Dependent, args.NewValue, Nothing))
    End Sub

#End Region

#End Region

#End Region

End Class
