Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Common
Imports Common.Events
Imports Common.Entities
Imports Common.Collections
Imports Common.Logging
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Curves
Imports Common.Time
Imports Common.Tuples
Imports Common.Identified
Imports Common.Serialization

Partial Public MustInherit Class TechnologySuboption
    Inherits Entity

#Region " Properties "

    ''' <summary> Set a non-default implementability probability. </summary>
    ''' <param name="atDate">Must be within the effective time period of the associated option. </param>
    Public WriteOnly Property ImplementabilityProbability _
                              (ByVal atDate As Date, _
                               ByVal undos As IUndoPack) As Double
        Set(ByVal newProb As Double)
            ' The value is compared before the date is tested, so setting the current value
            ' returns silently even for a date outside the option's effective period.
            Dim OldProb As Double = ImplementabilityProbability(atDate)
            If newProb = OldProb Then Return
            TestDateValue(atDate)

            ' The ...Event field is the event's backing delegate. Nothing means no handler, so the
            ' message is only built when someone can cancel.
            If ChangingImplementabilityProbabilityEvent IsNot Nothing Then
                Dim ChangingArgs As New ModifyingDependentValueEventArgs(Of Date, Double)(OldProb, newProb, atDate, _
                    String.Concat("Changing of the probability of implementability of ", GetTypeAndIDString(True), " at date ", atDate.ToShortDateString()), False)
                RaiseEvent ChangingImplementabilityProbability(Me, ChangingArgs)
                ' On cancellation nothing is stored and no undo is recorded.
                If ChangingArgs.Cancel Then
                    RaiseEvent ChangeImplementabilityProbabilityCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of Date, Double)(ChangingArgs))
                    Return
                End If
            End If

            Try
                ' 1 is the default, so it is never stored. Removing the date keeps _implProbs
                ' limited to non-default values, which HasNonUnityImplProbabilities and HasEffects
                ' rely on.
                If newProb = 1 Then
                    _implProbs.Remove(atDate)
                Else : _implProbs(atDate) = newProb
                End If
                ' The undo entry carries the date, so undoing restores the probability at that
                ' date only.
                undos.Add(New UndoablePropertyChange(Me, IMPL_PROB_PROP, OldProb, newProb, atDate))
                RaiseEvent ChangedImplementabilityProbability(Me, New ModifiedDependentValueWithUndoEventArgs(Of Date, Double)(OldProb, newProb, atDate, undos))
            Catch e As Exception
                ' Any failure while storing, recording the undo or notifying is reported as a
                ' cancellation rather than rethrown. No handler for the canceled event means the
                ' failure goes unreported.
                If ChangeImplementabilityProbabilityCanceledEvent IsNot Nothing Then
                    Dim Args As New ModifyingDependentValueEventArgs(Of Date, Double)(OldProb, newProb, atDate, _
                        String.Concat("Changing of the probability of implementability of ", GetTypeAndIDString(True), " at date ", atDate.ToShortDateString()), False)
                    Args.CancelWithReason(ExtractFullMessage(e, True, False), LogCategories.Error)
                    RaiseEvent ChangeImplementabilityProbabilityCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of Date, Double)(Args))
                End If
                ' Returning here skips RaisePropertyChanged, so it only fires after a completed
                ' change.
                Return
            End Try
            MyBase.RaisePropertyChanged("ImplementabilityProbability")
        End Set
    End Property

    ''' <summary>
    ''' Checks to make sure that the current implementability probabilities are valid.
    ''' </summary>
    Public Overridable Function CheckImplementabilityProbabilities(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' An empty map means every date has probability 1, so there is nothing to log.
        If _implProbs.Count = 0 Then Return errLog

        ' Log invalid implementability probabilities.
        Dim NonZeroProbAtAnyDate As Boolean = False
        For Each KVP As KeyValuePair(Of Date, Double) In _implProbs
            Dim prob As Double = KVP.Value
            If prob < 0 OrElse prob > 1 Then
                ' Registry entry 0 takes the kind of probability, the identifier and the date.
                ' TestImplementabilityProbability uses the same entry for a single candidate
                ' value.
                LOGENTMGR.AddEntryIf(ERRS.PROBABILITY_OUT_OF_RANGE, errLog, TMODriver.LogEntryRegistry, _
                    New Object() {"implementability", GetTypeAndIDString(True), KVP.Key.ToShortDateString()})
            End If
            ' This only tracks stored values. Dates left at the default are accounted for after
            ' the loop.
            If prob > 0 Then NonZeroProbAtAnyDate = True
        Next KVP

        ' Log messages for suboptions that can never be implemented.
        If Not NonZeroProbAtAnyDate Then NonZeroProbAtAnyDate = (_implProbs.Count < NumTimeIntervals)

        ' Dates without an entry keep the default probability of 1, so fewer stored entries than
        ' time intervals means some date is still implementable. Example: 5 intervals with 4
        ' stored zeros leaves one date at 1, and nothing is reported.
        If Not NonZeroProbAtAnyDate Then
            ' Only non-baseline suboptions are reported here.
            If Not IsBaselineSuboption Then
                Dim Severity As LogCategories = If(IsBaselineSuboption, LogCategories.Error, LogCategories.Error)
                Dim Detail As String
                ' A zero-length modeling duration is named as the cause instead of the
                ' probabilities.
                If myInnerTimeProvider.Duration.InPrimaryUnits() = 0 Then
                    Detail = "The modeling duration is 0."
                Else : Detail = "All implementability probabilities are 0."
                End If
                If IsBaselineSuboption Then
                    Detail &= "  This indicates that this baseline technology can never be re-implemented if replaced."
                Else
                    Detail &= "  Because this is not the baseline technology and is therefore not initially in use, it cannot ever be used.  If this is the intent, the you should also make sure that all usability probabilities are 0 so that the application can reduce the size of the search space."
                End If
                LOGENTMGR.AddEntryIf(If(IsBaselineSuboption, ERRS.NO_USABLE_TIMES_BASELINE, ERRS.NO_USABLE_TIMES_NON_BASELINE), errLog, TMODriver.LogEntryRegistry, _
                    New Object() {FirstCharUpper(GetTypeAndIDString(True)), Detail})
            End If
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Tests the implementability probability to see if it is within the required range of 0 to 1.
    ''' </summary>
    ''' <param name="d"></param>
    ''' <param name="prob"></param>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overridable Function TestImplementabilityProbability(ByVal d As Date, ByVal prob As Double, _
            Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Checks one candidate value without storing it, using the same log entry as the
        ' stored-value check.
        If prob < 0 OrElse prob > 1 Then _
            LOGENTMGR.AddEntryIf(ERRS.PROBABILITY_OUT_OF_RANGE, errLog, TMODriver.LogEntryRegistry, _
                New Object() {"implementability", GetTypeAndIDString(True), d.ToShortDateString()})
        Return errLog
    End Function

    ''' <summary>
    ''' Provides access to the custom implementability probabilities enumerated by this suboption.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' The entries are keyed by the effective date.
    ''' </remarks>
    Public ReadOnly Property CustomImplementabilityProbabilities As Common.Collections.IReadOnlyDictionary(Of Date, Double)
        Get
            ' This exposes the live map rather than a copy, so later changes show through it.
            ' Dates absent from it were either never set or were set to 1.
            Return _implProbs
        End Get
    End Property

    ''' <summary>
    ''' Checks to make sure that all usability probabilities are greater than implementability probabilities for
    ''' all probability entries that exist.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overridable Function CheckProbabilityRelationships(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' First make sure that the implementability probability is less than or equal to the corresponding usability
        ' probability.
        Dim AllDates As IReadOnlySortedIndexSet(Of Date) = EnumerateTimeframe()
        ' Uses the getters, so dates without stored values are compared at their defaults.
        ' Implementability above usability at the same date is reported under entry 3.
        For Each d As Date In AllDates
            Dim ip As Double = ImplementabilityProbability(d)
            Dim up As Double = UsabilityProbability(d)
            If ip > up Then
                LOGENTMGR.AddEntryIf(ERRS.IMPL_PROB_GT_USE_PROB, errLog, TMODriver.LogEntryRegistry, _
                        New Object() {GetTypeAndIDString(True), d.ToShortDateString()})
            End If
        Next d

        ' Now make sure that we've got the right pattern of usability and implementability probabilities
        If Not IsBaselineSuboption Then
            ' Get the last date before the first implementable date at which there's a nonzero usability probability
            '   but no implementability probability.  Note that if unfound, the value is MaxValue.
            Dim NoUseProbDate As Date = Date.MaxValue
            ' Walks dates in ascending order up to the first date with positive implementability,
            ' keeping the latest earlier date with positive usability. A non-baseline suboption is
            ' not initially in use, so usability before it can be implemented is reported.
            ' Example: usability 0.5,0.5,1 with implementability 0,0,1 records the second date.
            For Each d As Date In AllDates
                Dim ip As Double = ImplementabilityProbability(d)
                If ip > 0 Then Exit For
                Dim up As Double = UsabilityProbability(d)
                If up > 0 Then NoUseProbDate = d
            Next d
            ' Date.MaxValue is the marker for "no such date found".
            If NoUseProbDate < Date.MaxValue Then
                LOGENTMGR.AddEntryIf(ERRS.USE_PROBS_NOT_0_IN_UNUSABLE_TIME, errLog, TMODriver.LogEntryRegistry, _
                    New Object() {NoUseProbDate.ToShortDateString(), GetTypeAndIDString(True)})
            End If
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Indicates whether or not this suboption is linked to a baseline technology and therefore initially valid and 
    ''' usable in the modeling.
    ''' </summary>
    ''' <remarks>
    ''' If a data object is processing configured (see CONF), then this can't change during execution.
    ''' </remarks>
    Public ReadOnly Property IsBaselineSuboption As Boolean
        Get
            ' Depends on myOption, so this is only valid before Detach.
            Return ([Option].BaselineSuboptionID = GUID)
        End Get
    End Property

    ''' <summary>
    ''' The option to which this suboption belongs.
    ''' </summary>
    Public ReadOnly Property [Option] As TechnologyOption
        Get
            Return myOption
        End Get
    End Property

    ''' <summary>
    ''' The number of modeling discretization blocks over which the suboption is valid.
    ''' </summary>
    ''' <value></value>
    Public ReadOnly Property NumTimeIntervals As Integer
        Get
            ' NOTE: we need to cross by the effective limit since the timeframe limits can be modified to exceed
            '   the option effective limit.
            Dim T1 As Date = myOuterTimeProvider.StartDate
            ' The end is the earlier of the outer and inner end dates. Example: with an outer
            ' frame of 10 intervals and an inner frame ending after 6, the count covers 6.
            Dim T2 As Date = myInnerTimeProvider.EndDate
            Dim T3 As Date = myOuterTimeProvider.EndDate
            Return myOuterTimeProvider.NumTimeIntervals(T1, If(T3 < T2, T3, T2), False)
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Outputs an enumerable list of all <see cref="Date"/>s within the time bounds of this suboption, sorted 
    ''' in ascending order.
    ''' </summary>
    ''' <returns></returns>
    Public Function EnumerateTimeframe() As IReadOnlySortedIndexSet(Of Date)
        Dim p As ITimeframeProvider = myOuterTimeProvider
        ' With a single provider there is nothing to clip against, so its own enumeration is used.
        If p Is myInnerTimeProvider Then Return p.EnumerateTimeframe()

        ' NOTE: we need to cross by the effective limit since the timeframe limits can be modified to exceed
        '   the option effective limit.
        Dim D1 As Date = p.StartDate
        Dim D2 As Date = myInnerTimeProvider.EndDate
        Dim D3 As Date = p.EndDate
        Dim EndD As Date = If(D3 < D2, D3, D2)
        ' Built from the same clipped range that NumTimeIntervals counts.
        Dim S As New SortedIndexSet(Of Date)(p.NumTimeIntervals(D1, EndD, False))
        ' Adds interval start dates only. EndD itself is excluded, and the set is empty when EndD
        ' is not after the start.
        While D1 < EndD
            S.Add(D1)
            ' Stepped from the start, so a month-end start day does not drift.
            D1 = p.IncrementDate(p.StartDate, S.Count)
        End While
        Return S
    End Function

    ''' <summary>
    ''' Outputs an enumerable list of all ranges within the interval of this estimate
    ''' </summary>
    ''' <returns></returns>
    Public Function EnumerateTimeframeRanges() As IReadOnlySortedIndexSet(Of DateRange)
        Dim p As ITimeframeProvider = myOuterTimeProvider
        If p Is myInnerTimeProvider Then Return p.EnumerateTimeframeRanges()

        Dim D1 As Date = p.StartDate
        Dim D2 As Date = myInnerTimeProvider.EndDate
        Dim D3 As Date = p.EndDate
        Dim EndD As Date = If(D3 < D2, D3, D2)
        Dim S As New SortedIndexSet(Of DateRange)(p.NumTimeIntervals(D1, EndD, False), RangeComparer(Of Date, DateRange).INSTANCE)
        Do While D1 < EndD
            Dim D4 As Date = p.IncrementDate(p.StartDate, S.Count + 1)
            ' Each range ends MARGIN before the next start, so neighbouring ranges do not overlap.
            S.Add(New DateRange(D1, D4 - DateRange.MARGIN, True))
            D1 = D4
        Loop
        Return S
    End Function

#End Region

#Region " Constraint Implementation "

#Region " Constraint Value Modifiers "

    ''' <summary>
    ''' Gets or set the amount by which the constraint value should be modified by this option if implemented and present
    ''' ages  Should be 0 by default for all allowed explanatory variables.
    ''' </summary>
    ''' <param name="con"></param>
    ''' <param name="implDt"></param>
    ''' <param name="atDate"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The value may not be known before this technology is developed, though some may be used to model certain constraints.
    ''' </remarks>
    Public Overloads Property ConstraintImplementationValueModifier(ByVal con As Constraint, ByVal implDt As Date, ByVal atDate As Date) As Double
        Get
            ' Assumes con already has an entry in _conMods, that is, EffectsConstraint(con) is
            ' True. ConstraintEffects is the lookup that tolerates a missing entry.
            Return _conMods(con.GUID).ImplementationEffect(implDt, atDate)
        End Get
        Set(ByVal value As Double)
            ' Forwards with no undo pack.
            ConstraintImplementationValueModifier(con, implDt, atDate, Nothing) = value
        End Set
    End Property
    Public Overloads WriteOnly Property ConstraintImplementationValueModifier(ByVal con As Constraint, _
                                                                    ByVal implDt As Date, ByVal atDate As Date, _
                                                                    ByVal undos As IUndoPack) As Double
        Set(ByVal value As Double)
            SetImplementationEffect(Of TechnologySuboption, Constraint, Double)(Me, _conMods, con, value, implDt, atDate, 0, 0, 0, AddingConstraintEffectsEvent, AddedConstraintEffectsEvent, AddConstraintEffectsCanceledEvent, ChangingConstraintImplementationValueModifierEvent, ChangedConstraintImplementationValueModifierEvent, ChangeConstraintImplementationValueModifierCanceledEvent, CON_IMPL_VAL_PROP, " constraint implementation value for " & con.GetTypeAndIDString(), undos)
        End Set
    End Property


    ''' <summary>
    ''' Gets or set the amount by which the constraint value should be modified by this option if implemented and present
    ''' at the given ages.  Should be 0 by default for all allowed explanatory variables.
    ''' </summary>
    ''' <param name="con"></param>
    ''' <param name="implDate"></param>
    ''' <param name="sustainDate"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Sustainment constraint value modification amounts should be 0 for all allowed explanatory variables, as
    ''' they can be represented more compactly using the object's <see cref="CanSustain"/> status.
    ''' </remarks>
    Public Overloads Property ConstraintSustainmentValueModifier(ByVal con As Constraint, ByVal implDate As Date, ByVal sustainDate As Date) As Double
        Get
            ' Same precondition as the implementation getter: con must already have effects.
            Return _conMods(con.GUID).SustainmentEffect(implDate, sustainDate)
        End Get
        Set(ByVal value As Double)
            ConstraintSustainmentValueModifier(con, implDate, sustainDate, Nothing) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or set the amount by which the constraint value should be modified by this option if implemented and present
    ''' at the given ages.  Should be 0 by default for all allowed explanatory variables.
    ''' </summary>
    ''' <param name="con"></param>
    ''' <param name="implDate"></param>
    ''' <param name="sustainDate"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' Sustainment constraint value modification amounts should be 0 for all allowed explanatory variables, as
    ''' they can be represented more compactly using the object's <see cref="CanSustain"/> status.
    ''' </remarks>
    Public Overloads Property ConstraintSustainmentValueModifier(ByVal con As Constraint, ByVal implDate As Date, ByVal sustainDate As Date, _
                                                                 ByVal undos As IUndoPack) As Double
        Get
            ' The undo pack plays no part in reading.
            Return _conMods(con.GUID).SustainmentEffect(implDate, sustainDate)
        End Get
        Set(ByVal value As Double)
            SetSustainmentEffect(Of TechnologySuboption, Constraint, Double)(Me, _conMods, con, value, implDate, sustainDate, 0, 0, 0, AddingConstraintEffectsEvent, AddedConstraintEffectsEvent, AddConstraintEffectsCanceledEvent, ChangingConstraintSustainmentValueModifierEvent, ChangedConstraintSustainmentValueModifierEvent, ChangeConstraintSustainmentValueModifierCanceledEvent, CON_SUST_VAL_PROP, " constraint sustainment value for " & con.GetTypeAndIDString(), undos)
        End Set
    End Property

    ''' <summary>
    ''' Gets or set the amount by which the constraint value should be modified by this option if implemented and 
    ''' salvaged at the given ages.  Should be 0 by default for all allowed explanatory variables.
    ''' </summary>
    ''' <param name="con"></param>
    ''' <param name="implDt"></param>
    ''' <param name="salvageDate"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' The value may not be known before this technology is developed.
    ''' </remarks>
    Public Overloads Property ConstraintSalvageValueModifier(ByVal con As Constraint, ByVal implDt As Date, ByVal salvageDate As Date) As Double
        Get
            ' Same precondition as the implementation getter: con must already have effects.
            Return _conMods(con.GUID).SalvageEffect(implDt, salvageDate)
        End Get
        Set(ByVal value As Double)
            ConstraintSalvageValueModifier(con, implDt, salvageDate, Nothing) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or set the amount by which the constraint value should be modified by this option if implemented and 
    ''' salvaged at the given ages.  Should be 0 by default for all allowed explanatory variables.
    ''' </summary>
    ''' <param name="con"></param>
    ''' <param name="implDate"></param>
    ''' <param name="salvageDate"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' The value may not be known before this technology is developed.
    ''' </remarks>
    Public Overloads Property ConstraintSalvageValueModifier(ByVal con As Constraint, ByVal implDate As Date, ByVal salvageDate As Date, _
                                                             ByVal undos As IUndoPack) As Double
        Get
            Return _conMods(con.GUID).SalvageEffect(implDate, salvageDate)
        End Get
        Set(ByVal value As Double)
            SetSalvageEffect(Of TechnologySuboption, Constraint, Double)(Me, _conMods, con, value, implDate, salvageDate, 0, 0, 0, AddingConstraintEffectsEvent, AddedConstraintEffectsEvent, AddConstraintEffectsCanceledEvent, ChangingConstraintSalvageValueModifierEvent, ChangedConstraintSalvageValueModifierEvent, ChangeConstraintSalvageValueModifierCanceledEvent, CON_SALV_VAL_PROP, " constraint salvage value for " & con.GetTypeAndIDString(), undos)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether or not this effects the given constraint.
    ''' </summary>
    Public Overloads Property EffectsConstraint(ByVal con As Constraint) As Boolean
        Get
            Return _conMods.ContainsKey(con.GUID)
        End Get
        Set(ByVal value As Boolean)
            EffectsConstraint(con, Nothing) = value
        End Set
    End Property
    Public Overloads WriteOnly Property EffectsConstraint(ByVal con As Constraint, ByVal undos As IUndoPack) As Boolean
        Set(ByVal value As Boolean)
            ' Returning early when the state is unchanged avoids raising add or remove events for
            ' a no-op.
            If value = EffectsConstraint(con) Then Return
            If Not value Then
                RemoveConstraintEffects(con, undos)
            Else : AddConstraintEffects(con, undos)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Adds effects for the given constraint to those already protrayed by this technology.
    ''' </summary>
    ''' <param name="con"></param>
    Public Function AddConstraintEffects(ByVal con As Constraint) As Boolean
        Return AddConstraintEffects(con, Nothing)
    End Function
    Public Function AddConstraintEffects(ByVal con As Constraint, ByVal undos As IUndoPack) As Boolean
        Return AddEffects(Of TechnologySuboption, Constraint, Double, EffectMatrix(Of Constraint, Double))(Me, _conMods, _
            New EffectMatrixImpl(Of Constraint, Double)(con, Me, 0, 0, 0, 20), AddingConstraintEffectsEvent, AddedConstraintEffectsEvent, _
            AddConstraintEffectsCanceledEvent, EFF_CON_PROP, " effects for " & con.GetTypeAndIDString(), undos)
    End Function

    ''' <summary>
    ''' Removes effects from the given constraint to those already protrayed by this technology.
    ''' </summary>
    ''' <param name="con"></param>
    Public Overloads Function RemoveConstraintEffects(ByVal con As Constraint) As Boolean
        Return RemoveConstraintEffects(con, Nothing)
    End Function

    ''' <summary>
    ''' Removes effects from the given constraint to those already protrayed by this technology.
    ''' </summary>
    ''' <param name="con"></param>
    Public Overloads Function RemoveConstraintEffects(ByVal con As Constraint, ByVal undos As IUndoPack) As Boolean
        Return RemoveMatrixEffects(Of TechnologySuboption, Constraint, Double)(Me, _conMods, con, RemovingConstraintEffectsEvent, RemovedConstraintEffectsEvent, RemoveConstraintEffectsCanceledEvent, Function(ByVal c As Constraint) RemoveConstraintEffects(c), CON_IMPL_VAL_PROP, CON_SUST_VAL_PROP, CON_SALV_VAL_PROP, EFF_CON_PROP, undos, " effects for " & con.GetTypeAndIDString(), "ConstraintEffects")
    End Function

    ''' <summary>
    ''' Provides access to a collection containing all effect matrices describing constraint modifications
    ''' made by this option.
    ''' </summary>
    Public ReadOnly Property AllConstraintValueEffects As Common.Collections.IReadOnlyCollection(Of EffectMatrix(Of Constraint, Double))
        Get
            Return New Common.Collections.CollectionWrapper(Of EffectMatrix(Of Constraint, Double))(_conMods.Values)
        End Get
    End Property

    ''' <summary>
    ''' Checks effects for all constraints used by this option.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overridable Function CheckAllConstraintEffects(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each E As EffectMatrix(Of Constraint, Double) In _conMods.Values
            ' Each matrix is checked through its own Entity, so only constraints with effects are
            ' visited.
            CheckConstraintEffects(E.Entity, errLog)
        Next E
        Return errLog
    End Function

    ''' <summary>
    ''' Provides access to the collection of constraint effects shown by this suboption.
    ''' </summary>
    ''' <param name="ofCon"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' If no value controls are present, the function will return <c>Nothing</c>.
    ''' </remarks>
    Public ReadOnly Property ConstraintEffects(ByVal ofCon As Constraint) As EffectMatrix(Of Constraint, Double)
        Get
            Dim EDS As EffectMatrix(Of Constraint, Double) = Nothing
            ' TryGetValue leaves EDS as Nothing when con has no effects, and that is what is
            ' returned.
            _conMods.TryGetValue(ofCon.GUID, EDS)
            Return EDS
        End Get
    End Property

    ''' <summary>
    ''' Verifies that the effect on a given constraint is modeled as expected.
    ''' </summary>
    ''' <param name="con"></param>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overridable Function CheckConstraintEffects(ByVal con As Constraint, Optional ByVal errLog As Log = Nothing) As Log
        ' Passes whether con currently has effects, so a constraint without a matrix is still
        ' checked.
        Return CheckEffectsResponseFunction(con, EffectsConstraint(con), errLog)
    End Function

#End Region

    ''' <summary>
    ''' Indicates whether or not the suboption has any effects modeled on any part of the system.
    ''' </summary>
    Public Overridable ReadOnly Property HasEffects As Boolean
        Get
            ' If there exists any constraint modifiers or any custom probabilities 
            ' then this does have effects.
            Return (_conMods.Count > 0) OrElse (_implProbs.Count > 0) OrElse (_useProbs.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not any portion of the implementability probabilities described by this option
    ''' is less than 1.
    ''' </summary>
    Public ReadOnly Property HasImperfectImplProbabilities As Boolean
        Get
            If _implProbs.Count = 0 Then Return False

            ' Peform special processing for single update.
            If myOption.IsSingleUpdate Then
                Dim InnerTP As ITimeframeProvider = myInnerTimeProvider
                Dim FutureTempl As IReadOnlySortedIndexSet(Of Date) = InnerTP.EnumerateTimeframe()
                Dim FirstImplDoubleModified As Boolean = False
                For Each D As Date In FutureTempl

                    ' An implementation probability other than 0 or 1 on any date makes the estimate return true.
                    Dim proj As Double = ImplementabilityProbability(D)
                    If FirstImplDoubleModified Then
                        If proj = 1 Then
                            Continue For
                        ElseIf proj > 0 Then
                            Return True
                        ElseIf UsabilityProbability(D) <> 0 Then
                            Return True
                        End If
                    ElseIf proj = 1 Then
                        FirstImplDoubleModified = True
                    ElseIf proj <> 0 Then
                        Return True
                    End If
                Next D

            Else
                ' Outside single update, any stored positive value counts. The setter never stores
                ' 1, so this catches values in (0,1) and above 1, while stored zeros alone give
                ' False.
                For Each Prob As Double In _implProbs.Values
                    If Prob > 0 Then Return True
                Next Prob
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not any portion of the use probabilities described by this option
    ''' is less than 1.
    ''' </summary>
    Public ReadOnly Property HasImperfectUseProbabilities As Boolean
        Get
            ' Counts any stored positive use probability, as the non-single-update branch does for
            ' implementability.
            For Each Prob As Double In _useProbs.Values
                If Prob > 0 Then Return True
            Next Prob
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not any portion of the use or implementability probabilities described by this option
    ''' is less than 1.
    ''' </summary>
    Public ReadOnly Property HasImperfectProbabilities As Boolean
        Get
            ' HasImperfectImplProbabilities is evaluated first, and the use check runs only when
            ' it is False.
            Return HasImperfectImplProbabilities OrElse HasImperfectUseProbabilities
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not any implementability probabilities are specified.
    ''' </summary>
    Public ReadOnly Property HasNonUnityImplProbabilities As Boolean
        Get
            Return (_implProbs.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not any use probabilities are specified.
    ''' </summary>
    Public ReadOnly Property HasNonUnityUseProbabilities As Boolean
        Get
            Return (_useProbs.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not any use or implementability probabilities are specified.
    ''' </summary>
    Public ReadOnly Property HasNonUnityProbabilities As Boolean
        Get
            ' True as soon as either map holds any entry, including stored zeros.
            Return (_useProbs.Count > 0) OrElse (_implProbs.Count > 0)
        End Get
    End Property

    ''' <summary>
    ''' Verifies the consistency and correctness of the suboption given all options selected for use in modeling.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log

        ' Call the base function to do the standard work of verification.
        ValidateLog(errLog)
        ' An unselected suboption, or one whose option is unselected, returns before any check,
        ' including the base checks.
        If Not IsSelected OrElse Not [Option].IsSelected Then Return errLog
        MyBase.VerifyUsability(errLog)

        ' Check all of the Constraint modifiers
        CheckAllConstraintEffects(errLog)

        ' Check the various other parts of the suboption
        CheckUsabilityProbabilities(errLog)
        ' Implementability is checked on its own before being compared against usability in
        ' CheckProbabilityRelationships.
        CheckImplementabilityProbabilities(errLog)
        CheckProbabilityRelationships(errLog)
        CheckIsSelected(errLog)

        Return errLog

    End Function

    ''' <summary>
    ''' Removes all modeled data from the suboption.  Does not modify change log information.
    ''' </summary>
    Public Overrides Sub ClearAllData()
        ' The base data is cleared first, then the constraint effects and both probability maps.
        MyBase.ClearAllData()
        _conMods.Clear()
        _useProbs.Clear()
        _implProbs.Clear()
    End Sub

    Public Overrides Sub Detach()
        ' After this, IsBaselineSuboption, NumTimeIntervals and both enumerations dereference
        ' Nothing and cannot be used.
        myOption = Nothing
        myInnerTimeProvider = Nothing
        myOuterTimeProvider = Nothing
        MyBase.Detach()
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As TechnologySuboption = TryCast(obj, TechnologySuboption)
        If other Is Nothing Then Return False
        ' Reference identity answers first; otherwise the class's = operator decides.
        Return (Me = other)
    End Function

    ''' <summary>
    ''' Compares this option to another object for complete equality.
    ''' </summary>
    ''' <param name="other"></param>
    ''' <param name="idMap"></param>
    ''' <returns></returns>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim toe As TechnologySuboption = TryCast(other, TechnologySuboption)
        If toe Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        ' Count and selection mismatches reject before any dictionary walk.
        If (_useProbs.Count <> toe._useProbs.Count) OrElse _
                (_implProbs.Count <> toe._implProbs.Count) OrElse _
                (_conMods.Count <> toe._conMods.Count) OrElse _
                (_selected <> toe._selected) Then Return False
        If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(_useProbs, toe._useProbs, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(_implProbs, toe._implProbs, Nothing) Then Return False
        ' Effect matrices are compared through idMap, so matrices keyed by different GUIDs can
        ' still match.
        If Not Common.Entities.UtilFuncs.ItemDictionaryEquality(_conMods, toe._conMods, idMap, MakeEffectComparer(_conMods, idMap)) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Compares this object to another object independent of the specific GUIDs.  Use this in unit testing
    ''' when reference data is reconstituted.
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim toe As TechnologySuboption = TryCast(other, TechnologySuboption)
        If toe Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        ' NonGUIDCompareEffects only checks that every matrix of the first map has a match in the
        ' second. The equal-count test here is what stops extra matrices in toe from passing.
        If (_useProbs.Count <> toe._useProbs.Count) OrElse _
                (_implProbs.Count <> toe._implProbs.Count) OrElse _
                (_conMods.Count <> toe._conMods.Count) OrElse _
                (_selected <> toe._selected) Then Return False
        If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(_useProbs, toe._useProbs, Nothing) Then Return False
        If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(_implProbs, toe._implProbs, Nothing) Then Return False
        If Not NonGUIDCompareEffects(Of EffectMatrix(Of Constraint, Double), _
                        EffectStructureNonIDComparer(Of Constraint, EffectMatrix(Of Constraint, Double)))(_conMods, toe._conMods, MakeEffectComparer(_conMods)) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Compares two dictionary structures of effect structures independent of the specific GUIDs.
    ''' </summary>
    ''' <typeparam name="EDST"></typeparam>
    ''' <typeparam name="COMPT"></typeparam>
    ''' <param name="eff1"></param>
    ''' <param name="eff2"></param>
    ''' <returns></returns>
    Private Shared Function NonGUIDCompareEffects(Of EDST, COMPT As IEqualityComparer(Of EDST))( _
               ByVal eff1 As Common.Collections.Dictionary(Of Guid, EDST), _
               ByVal eff2 As Common.Collections.Dictionary(Of Guid, EDST), ByVal comp As COMPT) As Boolean
        ' Pairwise search that ignores the GUID keys, so its cost grows with the product of both
        ' map sizes.
        For Each EDS1 As EDST In eff1.Values
            Dim Found As Boolean = False
            For Each EDS2 As EDST In eff2.Values
                If comp.Equals(EDS1, EDS2) Then
                    Found = True
                    Exit For
                End If
            Next EDS2
            If Not Found Then Return False
        Next EDS1
        Return True
    End Function

#End Region

End Class
