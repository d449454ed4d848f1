' Validates a model and manages its timeframe, utilization, suboption dependencies and technology
' options. VerifyUsability runs a fixed series of Check methods that all append to one shared Log.
' Most Check methods pass the current value to a matching Test method, so a candidate can be
' validated before it is assigned. The timeframe members forward to _timeframeHelper, and each
' setter wraps its change in an undo pack before UndoManager.ExecuteUndoablePropertyChange applies
' it. The dependency checks scan myNecSuboptDeps and myObvSuboptDeps and compare selected, hard
' dependencies that share a target suboption.
Option Strict On

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Exceptions
Imports Common.Entities
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Partial Public Class Model
    Inherits Common.Entities.Entity
    Implements ISOSEntity
    Implements ITimeframeProvider

#Region "Dependencies"

#Region "Necessitation"

    ''' <summary>
    ''' Gets whether any constraint or suboption dependency of the model uses the given
    ''' <see cref="ResponseFunction.EvaluationModeEnum">EvaluationMode</see>.
    ''' </summary>
    Public Overridable ReadOnly Property HasResponsesOfType(ByVal rType As ResponseFunction.EvaluationModeEnum) As Boolean
        Get
            ' Scans constraints, then necessitations, then obviations, and returns True at the
            ' first match. Selection state is not consulted, so unselected items also count.
            ' Returns False when all three collections are empty or none of them matches.
            Dim tCon As ModelConstraint
            For Each tCon In Constraints
                If tCon.EvaluationMode = rType Then Return True
            Next

            Dim tNec As NecessitationModelSuboptionDependency
            For Each tNec In myNecSuboptDeps
                If tNec.EvaluationMode = rType Then Return True
            Next tNec

            Dim tObv As ObviationModelSuboptionDependency
            For Each tObv In myObvSuboptDeps
                If tObv.EvaluationMode = rType Then Return True
            Next tObv

            Return False
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns the log unchanged as soon as any selected constraint, necessitation or obviation is
    ''' found. NO_RESP_FUNCS is added when none of the three collections holds a selected item,
    ''' which includes the case where all three are empty.
    ''' </summary>
    Public Overridable Function CheckHasResponseFunctions(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        Dim tConSelected As Boolean = False
        Dim tObvSelected As Boolean = False
        Dim tNecSelected As Boolean = False

        Dim tCon As ModelConstraint
        For Each tCon In myCons
            If tCon.IsSelected Then tConSelected = True
            If tConSelected Then Return errLog
        Next
        Dim tNec As NecessitationModelSuboptionDependency
        For Each tNec In myNecSuboptDeps
            If tNec.IsSelected Then tNecSelected = True
            If tNecSelected Then Return errLog
        Next
        Dim tObv As ObviationModelSuboptionDependency
        For Each tObv In myObvSuboptDeps
            If tObv.IsSelected Then tObvSelected = True
            If tObvSelected Then Return errLog
        Next

        ' Reached only after all three loops have finished without finding a selected item.
        LOGENTMGR.AddEntryIf(ERRS.NO_RESP_FUNCS, errLog, TMODriver.LogEntryRegistry, GetTypeAndIDString)
        Return errLog
    End Function

    ''' <summary>
    ''' Every check writes into the same log and none stops the sequence, so one call collects all
    ''' problems, in the order the checks run. An unselected model gets no usability checks at all.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)
        If Not IsSelected Then Return errLog

        ' Base entity checks run first, so their entries come before the model-specific ones.
        MyBase.VerifyUsability(errLog)
        CheckStartDate(errLog)
        CheckNumTimeIntervals(errLog)
        CheckTimeUnits(errLog)
        CheckTimeframe(errLog)
        CheckUtilization(errLog)
        CheckAllConstraints(errLog)
        CheckAllSuboptionDependencies(errLog)
        CheckAllTechnologyAreas(errLog)
        CheckTechnologyAreasForExclusivity(errLog)
        CheckHasTechnologyOptions(errLog)
        CheckLocalTechnologyOptions(errLog)
        CheckSharedTechnologyOptions(errLog)
        CheckUseSuboptionDependencies(errLog)
        CheckUseTechnologyOptions(errLog)
        CheckUsingOptionsOrVariables(errLog)
        CheckUseTechnologyAreas(errLog)
        CheckHasResponseFunctions(errLog)

        Return errLog
    End Function

#End Region

#Region "Timeframe definition"


#Region "Time units"

    ''' <summary>
    ''' The getter reads from the timeframe helper. The setter builds a sequential undo pack
    ''' labelled "time units" from the old and new values, then hands the value to the undo-pack
    ''' overload.
    ''' </summary>
    Public Property TimeUnits As TimeAccumulation.Units Implements ITimeframeProvider.TimeUnits
        Get
            Return _timeframeHelper.TimeUnits
        End Get
        Set(newUnits As TimeAccumulation.Units)
            ' Leaving an unchanged value alone avoids creating an undo record and raising change
            ' events for a no-op.
            If _timeframeHelper.TimeUnits = newUnits Then Return
            TimeUnits(Entities.UtilFuncs.BuildChangeUndoPack(Of Common.Time.TimeAccumulation.Units)(
                "time units",
                Me,
                TimeUnits, newUnits,
                ICompoundUndoable.BehaviorType.Sequential
                )) = newUnits
        End Set
    End Property

    ''' <summary>
    ''' Passes the helper's current value, the new value, the ResetTimeUnits delegate, the four
    ''' time-unit change events and the property-changed raiser to UndoManager, which records the
    ''' change in the given pack.
    ''' </summary>
    Public WriteOnly Property TimeUnits(ByVal undos As IUndoPack) As Common.Time.TimeAccumulation.Units
        Set(newUnits As Common.Time.TimeAccumulation.Units)
            UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, Common.Time.TimeAccumulation.Units)(Me, StringID, NameOf(TimeUnits), _timeframeHelper.TimeUnits, newUnits, AddressOf ResetTimeUnits,
                                                                                                                 ChangingTimeUnitsEvent, AfterChangingTimeUnitsEvent, ChangedTimeUnitsEvent, ChangeTimeUnitsCanceledEvent,
                                                                                                             Sub(s) MyBase.RaisePropertyChanged(s), TIME_UNITS_PROP, "Time units", String.Empty, undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Runs the candidate rules against the value that is currently stored.
    ''' </summary>
    Public Overridable Function CheckTimeUnits(Optional errLog As Log = Nothing) As Log
        Return TestTimeUnits(TimeUnits, errLog)
    End Function

    ''' <summary>
    ''' The first failing stage returns at once. A unit outside ALLOWED_DURATION_UNITS therefore
    ''' gets a single BAD_UNITS entry and is never compared with the system's units.
    ''' </summary>
    Public Overridable Function TestTimeUnits(potential As TimeAccumulation.Units, Optional errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        If Not DRANONO.SystemOfSystems.ALLOWED_DURATION_UNITS.Contains(potential) Then
            LOGENTMGR.AddEntryIf(ERRS.BAD_UNITS,
                                 errLog, Me, TMODriver.LogEntryRegistry,
                                 potential.ToString)
            Return errLog
        End If

        ' Compares the units by their enum order. A unit equal to the system's unit passes. Years
        ' passes only when the system also uses Years. Any other unit passes when it is not
        ' greater than the system's unit.
        Dim tSysPrec As Boolean = potential <= mySOS.TimeUnits AndAlso (potential = mySOS.TimeUnits OrElse potential <> TimeAccumulation.Units.Years)
        If Not tSysPrec Then
            LOGENTMGR.AddEntryIf(ERRS.INCOMPAT_TM_UNITS,
                                 errLog, Me, TMODriver.LogEntryRegistry,
                                 GetTypeAndIDString, potential.ToString, mySOS.GetTypeAndIDString, mySOS.TimeUnits.ToString)
            Return errLog
        End If

        Return errLog
    End Function

#End Region

#Region "Duration"

    ''' <summary>
    ''' Duration comes entirely from the timeframe helper, which the time-unit and interval setters
    ''' also feed.
    ''' </summary>
    Public ReadOnly Property Duration() As TimeAccumulation Implements ITimeframeProvider.Duration
        Get
            Return _timeframeHelper.Duration
        End Get
    End Property

#End Region

#Region "Dates"


    Public ReadOnly Property DateRange As DateRange Implements ITimeframeProvider.DateRange
        Get
            Return _timeframeHelper.DateRange
        End Get
    End Property

    ''' <summary>
    ''' The sorted set of dates and the set of date ranges below both come from the helper. The
    ''' obviation check walks the ranges one per interval.
    ''' </summary>
    Public Function EnumerateTimeframe() As Common.Collections.IReadOnlySortedIndexSet(Of Date) Implements ITimeframeProvider.EnumerateTimeframe
        Return _timeframeHelper.EnumerateTimeframe
    End Function

    Public Function EnumerateTimeframeRanges() As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) Implements ITimeframeProvider.EnumerateTimeframeRanges
        Return _timeframeHelper.EnumerateTimeframeRanges
    End Function

    ''' <summary>
    ''' Moves a date by numIncs intervals; with the default of 1 it gives the next interval's date.
    ''' </summary>
    Public Function IncrementDate(toInc As Date, Optional numIncs As Integer = 1) As Date Implements ITimeframeProvider.IncrementDate
        Return _timeframeHelper.IncrementDate(toInc, numIncs)
    End Function

#End Region

#Region "Num Time Intervals"

    ''' <summary>
    ''' The strict flag defaults to True and is passed to the helper unchanged.
    ''' </summary>
    Public ReadOnly Property NumTimeIntervals(ByVal from As Date, toDate As Date, Optional strict As Boolean = True) As Integer Implements ITimeframeProvider.NumTimeIntervals
        Get
            Return _timeframeHelper.NumTimeIntervals(from, toDate, strict)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the number of time periods in the evaluation duration.
    ''' </summary>
    Public Property NumTimeIntervals() As Integer Implements ITimeframeProvider.NumTimeIntervals
        Get
            Return _timeframeHelper.NumTimeIntervals
        End Get
        Set(ByVal value As Integer)
            ' The undo text pairs the current duration, formatted with "0", with the new count
            ' joined to the current unit name. A value of 12 with units Months gives the new-value
            ' text "12 Months".
            NumTimeIntervals(Entities.UtilFuncs.BuildChangeUndoPack("duration",
                                                                     Me,
                                                                     Duration.ToPrimaryUnitsString("0"), value & " " & TimeUnits.ToString,
                                                                     ICompoundUndoable.BehaviorType.Sequential
                                                                     )) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the number of time periods in the evaluation duration, recording the change in the given undo pack.
    ''' </summary>
    Public WriteOnly Property NumTimeIntervals(ByVal undos As IUndoPack) As Integer
        Set(numIncs As Integer)
            ' Follows the same undo pattern as TimeUnits, using ResetNumTimeIntervals, the
            ' interval-count events and NUM_INCS_PROP.
            UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, Integer)(Me, StringID, NameOf(NumTimeIntervals), _timeframeHelper.NumTimeIntervals, numIncs, AddressOf ResetNumTimeIntervals,
                                                                                     ChangingNumTimeIntervalsEvent, AfterChangingNumTimeIntervalsEvent, ChangedNumTimeIntervalsEvent, ChangeNumTimeIntervalsCanceledEvent,
                                                                             Sub(s) MyBase.RaisePropertyChanged(s), NUM_INCS_PROP, NameOf(NumTimeIntervals), String.Empty, undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' A valid count lies from 1 to mySOS.MaxNumTimeIncrements. The two tests are independent and
    ''' there is no early return. With a maximum of 100, a value of 0 logs NUM_INTERVALS_LE_0, 101
    ''' logs NUM_INTERVALS_GT_MAX, and 100 passes.
    ''' </summary>
    Public Overridable Function TestNumTimeIntervals(ByVal potential As Integer, Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        If potential <= 0 Then LOGENTMGR.AddEntryIf(ERRS.NUM_INTERVALS_LE_0, errLog, Me, TMODriver.LogEntryRegistry)
        If potential > mySOS.MaxNumTimeIncrements Then LOGENTMGR.AddEntryIf(ERRS.NUM_INTERVALS_GT_MAX, errLog, Me, TMODriver.LogEntryRegistry,
                                                mySOS.MaxNumTimeIncrements)

        Return errLog
    End Function

    Public Overridable Function CheckNumTimeIntervals(Optional ByVal errLog As Log = Nothing) As Log
        Return TestNumTimeIntervals(NumTimeIntervals, errLog)
    End Function

#End Region

    ''' <summary>
    ''' Compares only end dates: an end date equal to the system of systems' end date passes. The
    ''' entry reports both end dates as short date strings.
    ''' </summary>
    Public Overridable Function CheckTimeframe(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        If EndDate > mySOS.EndDate Then
            LOGENTMGR.AddEntryIf(ERRS.TIMEFRAME_OVERRUNS_SOS,
                                 errLog, Me, TMODriver.LogEntryRegistry,
                                 GetTypeAndIDString, mySOS.GetTypeAndIDString, TypeName, EndDate.ToShortDateString(), mySOS.TypeName, mySOS.EndDate.ToShortDateString())
        End If

        Return errLog
    End Function

#End Region

#Region "Utilization"

    ''' <summary>
    ''' The setter records the change in a sequential undo pack labelled "utilization", holding the
    ''' old and new values, through the undo-pack overload.
    ''' </summary>
    Public Property Utilization() As Double
        Get
            Return _utilization
        End Get
        Set(ByVal value As Double)
            Dim tUndos As New UndoPack("Change of utilization for " & GetTypeAndIDString() & " from " & _utilization & " to " & value & ".")
            Utilization(Entities.UtilFuncs.BuildChangeUndoPack("utilization",
                                                               Me,
                                                               _utilization, value,
                                                               ICompoundUndoable.BehaviorType.Sequential
                                                               )) = value
        End Set
    End Property

    Public WriteOnly Property Utilization(ByVal undos As IUndoPack) As Double
        Set(ByVal newUtilization As Double)
            ' Routes the utilization change through UndoManager with the four utilization events
            ' and UTIL_PROP, recording it in the supplied pack.
            UndoManager.ExecuteUndoablePropertyChange(Of Model, Double)(Me, NameOf(Utilization), _utilization, newUtilization,
                                                                        ChangingUtilizationEvent, AfterChangingUtilizationEvent, ChangedUtilizationEvent, ChangeUtilizationCanceledEvent,
                                                             Sub(s) MyBase.RaisePropertyChanged(s), UTIL_PROP, "Utilization change", String.Empty, undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Utilization must lie in the half-open range (0, 1]. For example, 0 and 1.2 log
    ''' UTIL_OUT_OF_RANGE, while 0.5 and 1 pass.
    ''' </summary>
    Public Overridable Function TestUtilization(potential As Double, Optional errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        If potential <= 0 OrElse potential > 1 Then LOGENTMGR.AddEntryIf(ERRS.UTIL_OUT_OF_RANGE, errLog, Me, TMODriver.LogEntryRegistry)

        Return errLog
    End Function

    Public Overridable Function CheckUtilization(Optional ByVal errLog As Log = Nothing) As Log
        Return TestUtilization(Utilization, errLog)
    End Function

#End Region

#Region "Necessitations"

#Region "Suboption dependencies"

    ''' <summary>
    ''' Returns the field itself, so callers work on the same collection that the necessitation
    ''' checks iterate.
    ''' </summary>
    Public ReadOnly Property NecessitationSuboptionDependencies() As IKeyedCollectionWithUndo(Of System.Guid, NecessitationModelSuboptionDependency)
        Get
            Return myNecSuboptDeps
        End Get
    End Property

    ''' <summary>
    ''' The log returned by VerifyEntities is reused for the cross-dependency check, so both kinds
    ''' of entries land in one log.
    ''' </summary>
    Public Overridable Function CheckNecessitationSuboptionDependencies(Optional ByVal errLog As Log = Nothing) As Log
        'First, check all the dependencies themselves
        errLog = Entities.UtilFuncs.VerifyEntities(myNecSuboptDeps, errLog, Nothing)

        'Now, check various levels of necessitation agreement...
        CheckNotNecessitatingMultipleSuboptionsOfOption(errLog)

        Return errLog
    End Function

#End Region

#End Region

#Region "Obviations"

#Region "Suboption dependencies"

    ''' <summary>
    ''' Returns the field itself, so callers share the collection that the obviation checks scan.
    ''' </summary>
    Public ReadOnly Property ObviationSuboptionDependencies() As IKeyedCollectionWithUndo(Of System.Guid, ObviationModelSuboptionDependency)
        Get
            Return myObvSuboptDeps
        End Get
    End Property

    Public Overridable Function CheckObviationSuboptionDependencies(Optional ByVal errLog As Log = Nothing) As Log
        'First, check all the dependencies themselves
        errLog = Entities.UtilFuncs.VerifyEntities(myObvSuboptDeps, errLog, Nothing)

        'Now, check for levels of obvious agreement...
        CheckNotObviatingAllSuboptionsOfOption(errLog)

        Return errLog
    End Function

#Region "Non-permission of all parent suboptions when permitting one or more options..."

#Region "Necessitation"

    ''' <summary>
    ''' Only selected necessitations are checked. The per-dependency overload also tests selection,
    ''' so it can be called on its own.
    ''' </summary>
    Public Overridable Function CheckNotNecessitatingMultipleSuboptionsOfOption(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        Dim tNec As NecessitationModelSuboptionDependency
        For Each tNec In myNecSuboptDeps
            If tNec.IsSelected Then CheckNotNecessitatingMultipleSuboptionsOfOption(tNec, errLog)
        Next tNec

        Return errLog
    End Function

    ''' <summary>
    ''' Looks only at selected, hard necessitations whose target suboption exists and is selected,
    ''' and whose parent option is also selected. Any other dependency returns the log untouched.
    ''' </summary>
    Public Overridable Function CheckNotNecessitatingMultipleSuboptionsOfOption(ByVal necDep As NecessitationModelSuboptionDependency, Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        If Not necDep.IsSelected Then Return errLog
        If necDep.Stiffness <> ResponseFunction.StiffnessLevel.Hard Then Return errLog

        Dim tSourceSelected As TechnologySuboption = necDep.TargetSuboption
        If tSourceSelected Is Nothing Then Return errLog

        Dim tOption As TechnologyOption = tSourceSelected.Option
        If Not tSourceSelected.IsSelected OrElse Not tOption.IsSelected Then Return errLog 'Cannot be necessitated as it cannot be turned on

        'First, get all 1-term terms of necDep having only one option-suboption
        Dim tHomoTerms As New Common.Collections.List(Of SuboptionDependencyTerm)(necDep.SuboptionTerms.Count)
        Dim tTerm As SuboptionDependencyTerm
        For Each tTerm In necDep.SuboptionTerms
            ' Only terms naming exactly one suboption are collected; terms with several suboptions
            ' are not compared.
            If tTerm.Suboptions.Count = 1 Then tHomoTerms.Add(tTerm)
        Next tTerm

        'Get out if none exist...
        If tHomoTerms.Count = 0 Then Return errLog

        'Second, loop over all other necDeps following the parent suboption and find other
        'hard necDeps for the same suboption having only one option-suboption. If any have the
        'same option and any suboption of that option, report an error.
        Dim tNecDep As NecessitationModelSuboptionDependency
        Dim tTerm2 As SuboptionDependencyTerm
        Dim tHomoTerm As SuboptionDependencyTerm
        ' Each other selected hard necessitation of the same target is compared term by term.
        ' Entry 22 is logged whenever one of its single-suboption terms shares an option with
        ' one of necDep's single-suboption terms, unless both name the same suboption.
        For Each tNecDep In myNecSuboptDeps
            ' Skipping necDep itself stops a dependency from being compared against its own terms.
            If tNecDep Is necDep OrElse Not tNecDep.IsSelected Then Continue For
            If tNecDep.TargetSuboption IsNot tSourceSelected Then Continue For
            If tNecDep.Stiffness <> ResponseFunction.StiffnessLevel.Hard Then Continue For
            For Each tTerm2 In tNecDep.SuboptionTerms
                If tTerm2.Suboptions.Count <> 1 Then Continue For
                Dim tSubTerm As TechnologySuboption = tTerm2.Suboptions(0)
                For Each tHomoTerm In tHomoTerms
                    ' For example, if necDep has the term {A1} and another hard necessitation of
                    ' the same target has {A2}, both under option A, an entry names the two
                    ' dependencies and option A. If both terms name A1, nothing is logged. The
                    ' outer loop also visits the other dependency as necDep, so each conflicting
                    ' pair is examined from both sides.
                    If tHomoTerm.Suboptions(0).Option Is tSubTerm.Option AndAlso tHomoTerm.Suboptions(0) IsNot tSubTerm Then LOGENTMGR.AddEntryIf(ERRS.NEC_MANY_SUBOPTS_OF_OPT,
                                                                                                   errLog, TMODriver.LogEntryRegistry,
                                                                                                   Common.Util.UtilFuncs.FirstCharUpper(necDep.GetTypeAndIDString), tNecDep.GetTypeAndIDString,
                                                                                                   tSubTerm.Option.GetTypeAndIDString)
                Next tHomoTerm
            Next tTerm2
        Next tNecDep

        Return errLog
    End Function

#End Region

#Region "Obviation"

    ''' <summary>
    ''' Checks each selected obviation through the per-dependency overload.
    ''' </summary>
    Public Overridable Function CheckNotObviatingAllSuboptionsOfOption(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        Dim tObv As ObviationModelSuboptionDependency
        For Each tObv In myObvSuboptDeps
            If tObv.IsSelected Then CheckNotObviatingAllSuboptionsOfOption(tObv, errLog)
        Next tObv

        Return errLog
    End Function

    ''' <summary>
    ''' For each distinct single-suboption term of a selected, hard obviation, checks every
    ''' timeframe range for other usable suboptions of that term's option. A range is reported when
    ''' no such suboption is left after removing those named by other hard obviations of the same
    ''' target.
    ''' </summary>
    Public Overridable Function CheckNotObviatingAllSuboptionsOfOption(ByVal obvDep As ObviationModelSuboptionDependency, Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)
        If Not obvDep.IsSelected Then Return errLog
        If obvDep.Stiffness <> ResponseFunction.StiffnessLevel.Hard Then Return errLog

        Dim tSourceSelected As TechnologySuboption = obvDep.TargetSuboption
        If tSourceSelected Is Nothing Then Return errLog

        Dim tOption As TechnologyOption = tSourceSelected.Option
        If Not tSourceSelected.IsSelected OrElse Not tOption.IsSelected Then Return errLog 'Cannot be obviated as it cannot be turned on

        'First, get all terms of obvDep that have only one option-suboption
        Dim tHomoTerms As New UIDHashSet(Of TechnologySuboption)(obvDep.SuboptionTerms.Count)
        Dim tTerm As SuboptionDependencyTerm
        For Each tTerm In obvDep.SuboptionTerms
            ' The UID set removes duplicates, so several terms naming the same suboption are
            ' evaluated once.
            If tTerm.Suboptions.Count <> 1 Then
                'We cannot evaluate these
            ElseIf tHomoTerms.Contains(tTerm.Suboptions(0)) Then
                'Do nothing, we've already got this one...
            Else 'Add this one to the list...
                tHomoTerms.Add(tTerm.Suboptions(0))
            End If
        Next tTerm

        'Get out if none exist...
        If tHomoTerms.Count = 0 Then Return errLog

        'Now, step through each interval that has a possibility of the dependency applying...
        Dim tHomoTerm As TechnologySuboption
        ' Each term suboption gets its own fresh range map, so one suboption's results never mix
        ' with another's.
        For Each tHomoTerm In tHomoTerms
            Dim tPermitsByIval As New DateRangeMap(Of Boolean)(NumTimeIntervals, True)
            Dim tTechOption As TechnologyOption = tHomoTerm.Option
            'Now, loop over the period and find all suboptions that can complete obviation...
            Dim tObsBySubOpt As UIDHashSet(Of TechnologySuboption)
            Dim tTestIval As DateRange
            ' Each timeframe range is judged on its own, using usability at the range's lower
            ' bound.
            For Each tTestIval In EnumerateTimeframeRanges()
                'Add all others in the same option
                tObsBySubOpt = New UIDHashSet(Of TechnologySuboption)(tTechOption.Suboptions.Count)
                Dim tSubOpt As TechnologySuboption
                For Each tSubOpt In tTechOption.Suboptions
                    ' A suboption keeps the option usable when it and the option are selected, its
                    ' usability probability at the start of the range is above zero, and it is not
                    ' one of obvDep's own term suboptions.
                    If tSubOpt.IsSelected AndAlso tTechOption.IsSelected AndAlso
                       tSubOpt.UsabilityProbability(tTestIval.Lower) > 0 AndAlso
                                                                                     Not tHomoTerms.Contains(tSubOpt) Then tObsBySubOpt.Add(tSubOpt) 'The suboption and option are selected, the suboption can be used, and it is not one of the obviating suboptions
                Next tSubOpt

                'Now, remove all those suboptions for which there is no longer to be consideration
                Dim tObv2 As ObviationModelSuboptionDependency
                ' Other selected, hard obviations of the same target remove the suboptions of
                ' their single-suboption terms from the candidates. Their multi-suboption terms
                ' remove nothing.
                For Each tObv2 In myObvSuboptDeps
                    If tObv2 Is obvDep OrElse Not tObv2.IsSelected Then
                        'Do nothing
                    ElseIf tObv2.TargetSuboption IsNot tSourceSelected Then
                        'Do nothing
                    ElseIf tObv2.Stiffness <> ResponseFunction.StiffnessLevel.Hard Then
                        'Do nothing
                    Else 'We've got to remove any suboption-terms that this dependency uses
                        Dim tTerm2 As SuboptionDependencyTerm
                        For Each tTerm2 In tObv2.SuboptionTerms
                            If tTerm2.Suboptions.Count <> 1 Then Continue For
                            tObsBySubOpt.Remove(tTerm2.Suboptions(0))
                        Next
                    End If
                Next tObv2

                ' For example, take option B with suboptions B1, B2 and B3. obvDep names {B1} and
                ' another hard obviation names {B2}, so only B3 remains. In a range where B3's
                ' probability is 0 the set is empty and that range is recorded; where B3 is
                ' usable, the range is not recorded.
                If tObsBySubOpt.Count = 0 Then tPermitsByIval.AddLastNoConflict(tTestIval, True, False)
            Next tTestIval

            'Now report every interval in which no other suboption of the option remains available
            For Each tRange As DateRange In tPermitsByIval.Keys
                ' Adds one entry per recorded range, naming the option and the range.
                LOGENTMGR.AddEntryIf(ERRS.OBV_ALL_SUBOPTS_OF_OPT,
                 errLog, TMODriver.LogEntryRegistry,
                 tTechOption.GetTypeAndIDString, tRange.ToString)
            Next tRange
        Next tHomoTerm

        Return errLog
    End Function

#End Region

#End Region

#End Region

#Region "All"

    ''' <summary>
    ''' Obviation checks run before necessitation checks, and both write into the same log.
    ''' </summary>
    Public Overridable Function CheckAllSuboptionDependencies(Optional ByVal errLog As Log = Nothing) As Log
        errLog = CheckObviationSuboptionDependencies(errLog)
        Return CheckNecessitationSuboptionDependencies(errLog)
    End Function

#End Region

#End Region

#Region "Technology options"

    Public ReadOnly Property LocalTechnologyOptions As IKeyedCollectionWithUndo(Of System.Guid, ModelTechnologyOption)
        Get
            Return myLocalTecOpts
        End Get
    End Property

    ''' <summary>
    ''' Returns a read-only view of the selected local options, kept apart from the full local
    ''' collection.
    ''' </summary>
    Public ReadOnly Property SelectedLocalTechnologyOptions As IReadOnlyKeyedCollection(Of Guid, ModelTechnologyOption)
        Get
            Return _localSelOpts
        End Get
    End Property

    Public Overridable Function CheckLocalTechnologyOptions(Optional ByVal errLog As Log = Nothing) As Log
        Return Entities.UtilFuncs.VerifyEntities(myLocalTecOpts, errLog, Nothing)
    End Function


    Public ReadOnly Property SharedTechnologyOptions As IKeyedCollectionWithUndo(Of System.Guid, SharedModelTechnologyOption)
        Get
            Return mySharedTecOpts
        End Get
    End Property


    Public ReadOnly Property SelectedSharedTechnologyOptions As IReadOnlyKeyedCollection(Of Guid, ModelTechnologyOption)
        Get
            Return _sharedSelOpts
        End Get
    End Property

    ''' <summary>
    ''' Creates a shared option bound to this model and the given system option and adds it. The
    ''' return value is the count after the add minus one, so with two existing options it returns
    ''' 2.
    ''' </summary>
    Public Function AddSharedTechnologyOption(forParent As SOSTechnologyOption) As Integer
        Dim tToAdd As New SharedModelTechnologyOption(Me, forParent)
        mySharedTecOpts.Add(tToAdd)
        Return mySharedTecOpts.Count - 1
    End Function


    ''' <summary>
    ''' Lookup goes through _sos2Shared. A parent with no mapped shared option gives Nothing rather
    ''' than an error.
    ''' </summary>
    Public Function GetSharedTechnologyOption(ofParent As SOSTechnologyOption) As SharedModelTechnologyOption
        Dim tResults As SharedModelTechnologyOption = Nothing
        _sos2Shared.TryGetValue(ofParent, tResults)
        Return tResults
    End Function


    ''' <summary>
    ''' Resolves the parent's option first and gives Nothing when that option has no shared
    ''' counterpart. Otherwise the shared option finds the matching suboption.
    ''' </summary>
    Public Function GetSharedTechnologySuboption(ofParent As SOSTechnologySuboption) As SharedModelTechnologySuboption
        Dim tOption As SharedModelTechnologyOption = GetSharedTechnologyOption(ofParent.SOSOption)
        If tOption Is Nothing Then Return Nothing
        Return tOption.GetSharedTechnologySubption(ofParent)
    End Function

    Public Overridable Function CheckSharedTechnologyOptions(Optional ByVal errLog As Log = Nothing) As Log
        Return Entities.UtilFuncs.VerifyEntities(mySharedTecOpts, errLog, Nothing)
    End Function


    Public Overridable Function CheckHasTechnologyOptions(Optional ByVal errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        Dim tSevereOnly As LogCategories = If(mySOS.Models.Count = 1,
                                              LogCategories.Error Or LogCategories.Critical,
                                              LogCategories.Error)
        ' A model that uses technology options must define and select at least one of them;
        ' one that uses none is reported by CheckUsingOptionsOrVariables instead.
        Dim tReportNoOpts As Boolean = UseTechnologyOptions
        Dim tReportNoSelOpts As Boolean = UseTechnologyOptions

        ' Runs only when UseTechnologyOptions is set. With no options defined at all,
        ' NO_OPTS_OR_VARS_DEF is logged. If options exist but none is selected,
        ' NO_SEL_OPTS_OR_VARS is logged instead. The ElseIf means at most one of these two entries
        ' is added.
        If mySharedTecOpts.Count = 0 AndAlso myLocalTecOpts.Count = 0 AndAlso tReportNoOpts Then
            LOGENTMGR.AddEntryIf(ERRS.NO_OPTS_OR_VARS_DEF, errLog, Me, TMODriver.LogEntryRegistry,
                                 Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))
        ElseIf _sharedSelOpts.Count = 0 AndAlso _localSelOpts.Count = 0 AndAlso tReportNoSelOpts Then
            LOGENTMGR.AddEntryIf(ERRS.NO_SEL_OPTS_OR_VARS,
                                 errLog, Me, TMODriver.LogEntryRegistry,
                                Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))
        End If
        Return errLog
    End Function

#End Region

#Region "Technology areas"

    ''' <summary>
    ''' Returns the result of ValidateLog without examining the technology areas.
    ''' </summary>
    Public Overridable Function CheckHasTechnologyAreas(Optional ByVal errLog As Log = Nothing) As Log
        Return Logging.UtilFuncs.ValidateLog(errLog)
    End Function


    ''' <summary>
    ''' Each technology area is verified first, and then CheckHasTechnologyAreas runs against the
    ''' same log.
    ''' </summary>
    Public Overridable Function CheckAllTechnologyAreas(Optional ByVal errLog As Log = Nothing) As Log
        errLog = Entities.UtilFuncs.VerifyEntities(myTecAreas, errLog, Nothing)
        CheckHasTechnologyAreas(errLog)
        Return errLog
    End Function

#End Region

End Class
