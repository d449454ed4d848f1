Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel.DataAnnotations
Imports System.Xml.Serialization

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports Common

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider

#Region "Commitments"
    ''' <summary>
    '''   Checks that the given Model has enough assigned locations to meet its total commitments in this
    '''   SystemOfSystems.
    ''' </summary>
    ''' <param name = "ofModel">Model for which check is performed.</param>
    ''' <param name = "errLog">If not <c>Nothing</c>, carries a <see cref = "Log">Log</see> to which to report
    '''   errors.</param>
    Public Overridable Function CheckCommitment(ByVal ofModel As Model, Optional ByVal errLog As Log = Nothing) _
        As Log
        ' Every AddEntry below dereferences errLog directly, so this call has to leave errLog
        ' set when the caller passed Nothing. Keep it first in the method.
        ValidateLog(errLog)
        ' ofModel in Me.Models is already verified
        Dim totPresent As Int32 = Me(ofModel)

        ' Equal totals log nothing. For example, 5 present against 3 committed gives a
        ' warning, and 2 present against 3 committed gives an error.
        Dim totComm As Int32 = TotalCommitment(ofModel)
        If totPresent > totComm Then
            ' There are more than enough present to meet total commitments in this SOS
            errLog.AddEntry(LogCategories.Warning,
                           "The total number of location assignments for " & ofModel.GetTypeAndIDString() & " (" & CStr(totComm) & ") is less than the total number in existence (" & CStr(totPresent) & ").")
        ElseIf totComm > totPresent Then
            ' This means there are not enough locations present to fill all assigned commitments
            errLog.AddEntry(LogCategories.Error,
                           "The total number of location assignments for " & ofModel.GetTypeAndIDString() & " (" & CStr(totComm) & ") is greater than the total number in existence (" & CStr(totPresent) & ").")
        End If

        Return errLog
    End Function

    ''' <summary>
    '''   Checks that the <see cref = "SelectedModels">Models</see> used in this <see cref = "SystemOfSystems">SystemOfSystems
    '''   </see> all have enough <see cref = "Model.NumPresent">present locations</see> to meet their
    '''   total commitments.
    ''' </summary>
    ''' <param name = "errLog">If not <c>Nothing</c>, carries a <see cref = "Log">Log</see> to which to report
    '''   errors.</param>
    Public Overridable Function CheckModelCommitments(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Only selected models are checked; unselected models in Models are never compared
        ' against their commitments.
        For Each currModel As Model In SelectedModels
            ' currModel is safe because it is in the right set of Models
            CheckCommitment(currModel, errLog)
        Next

        Return errLog
    End Function

#End Region

#Region "Timeframe"
    ''' <summary>Gets the maximum allowed number of time increments.</summary>
    Public ReadOnly Property MaxNumTimeIncrements() As Int32
        Get
            ' This is the upper bound that TestNumTimeIntervals applies to the interval count.
            Return MAX_TIME_INCS
        End Get
    End Property

    Public Function GetSharedConfigForNewSolution() As SharedUpgradeConfiguration
        ' If a shared config exists, every call returns that one instance. Otherwise each call
        ' builds a separate new config for this SOS.
        Return If(_sharedSharedConfig, New SharedUpgradeConfiguration(Me))
    End Function

    ''' <summary>
    ''' This is True exactly when a shared config instance exists to hand out.
    ''' </summary>
    Public ReadOnly Property CanShareSharedConfig As Boolean
        Get
            Return (_sharedSharedConfig IsNot Nothing)
        End Get
    End Property

    Public Function CloneSharedConfig(ByVal shConfig As SharedUpgradeConfiguration,
                                      Optional ByVal copyUID As Boolean =
                                                                 False) As SharedUpgradeConfiguration
        ' Cloning the shared config returns that same instance, so it stays a single object
        ' and copyUID is ignored. Any other config gets a new copy.
        If shConfig Is _sharedSharedConfig Then Return _sharedSharedConfig
        Return New SharedUpgradeConfiguration(shConfig, copyUID)
    End Function
#End Region 'Timeframe

#Region "Models"
    ''' <summary>
    ''' This is the full undoable model collection. Validation loops elsewhere iterate
    ''' SelectedModels, and the count checks use this one.
    ''' </summary>
    Public ReadOnly Property Models As IKeyedCollectionWithUndo(Of Guid, Model)
        Get
            Return myModels
        End Get
    End Property

    ''' <summary>
    ''' This is a read-only view; the commitment, model and response checks iterate it rather
    ''' than Models.
    ''' </summary>
    Public ReadOnly Property SelectedModels As IReadOnlyKeyedCollection(Of Guid, Model)
        Get
            Return _selMods
        End Get
    End Property

    Public Overridable Function CheckHasModels(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' This counts all models, including unselected ones. An SOS whose models are all
        ' unselected still passes here, although the per-model checks cover only
        ' SelectedModels.
        If (Models.Count = 0) Then errLog.AddEntry(LogCategories.Error, "There must be at least 1 model defined in the system of systems.")
        Return errLog
    End Function

    Public Overridable Function CheckModels(Optional ByVal errLog As Log = Nothing) As Log
        ' CheckHasModels leaves errLog non-Nothing, so the loop below can pass it on to each
        ' model.
        errLog = CheckHasModels(errLog)

        For Each mdl As Model In SelectedModels
            ' Check component Model
            mdl.VerifyUsability(errLog)
            ' Check that components' multiplicities are the same
            CheckMultiplicity(mdl, errLog)
        Next

        Return errLog
    End Function
#End Region 'Component Models

#Region "Suboptions and their dependencies"
    Public Property UseSuboptionDependencies As Boolean
        Get
            ' Each Use* flag owns a fixed slot in _bools. This one is slot 0, technology
            ' options use slot 1, and technology areas use slot 3. Sharing a slot would tie
            ' two settings together.
            Return _bools(Bools.USE_SUBOPTION_DEPENDENCIES)
        End Get
        Set(value As Boolean)
            ' Leaving early on an unchanged value keeps an empty change out of the undo
            ' history.
            If (value = UseSuboptionDependencies) Then Return
            ' The undo pack's label pairs the old and new flag values. Callers that already
            ' hold a pack can use the overload that takes IUndoPack to group this change with
            ' others.
            UseSuboptionDependencies(BuildChangeUndoPack(
                "suboption dependency use",
                Me, UseSuboptionDependencies, value)) = value
        End Set
    End Property
    Public WriteOnly Property UseSuboptionDependencies(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            ' The overload that takes a pack repeats the equality test, so callers that bypass
            ' the plain setter also skip no-op changes.
            If (value = UseSuboptionDependencies) Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of SystemOfSystems, Boolean)(
                Me,
                StringID,
                NameOf(UseSuboptionDependencies),
                _bools(Bools.USE_SUBOPTION_DEPENDENCIES),
                value,
                AddressOf ResetUseSuboptionDependencies,
                ChangingUseSuboptionDependenciesEvent,
                AfterChangingUseSuboptionDependenciesEvent,
                ChangedUseSuboptionDependenciesEvent,
                ChangeUseSuboptionDependenciesCanceledEvent,
                AddressOf RaisePropertyChanged,
                USE_SUBOPT_DEPS_PROP,
                "Use suboption dependencies",
                String.Empty,
                undos,
                Nothing,
                True
            )
        End Set
    End Property

    ''' <summary>
    ''' Each Check* method runs its Test* counterpart on the current value. Test* methods can
    ''' also be called with a proposed value before it is assigned.
    ''' </summary>
    Public Overridable Function CheckUseSuboptionDependencies(Optional ByVal errLog As Log = Nothing) As Log
        Return TestUseSuboptionDependencies(UseSuboptionDependencies, errLog)
    End Function

    Public Overridable Function TestUseSuboptionDependencies(potential As Boolean,
                                                             Optional ByVal errLog As Log = Nothing) As Log
        ' This only ensures a log exists; every value passes.
        Return ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Gets a list of all <see cref="NecessitationSOSSuboptionDependency">NecessitationSOSSuboptionDependency</see>s 
    ''' for which this <see cref="SystemOfSystems">SystemOfSystems</see> is the
    ''' <see cref="NecessitationSOSSuboptionDependency.Container">Container</see>.
    ''' </summary>
    Public ReadOnly Property NecessitationSuboptionDependencies As _
        IKeyedCollectionWithUndo(Of Guid, NecessitationSOSSuboptionDependency)
        Get
            Return myNecSuboptDeps
        End Get
    End Property

    Public Overridable Function CheckNecessitationSuboptionDependencies(Optional ByVal errLog As Log = Nothing) _
        As Log
        ' VerifyEntities returns the log it wrote to, and the follow-up check must receive
        ' that same log.
        errLog = VerifyEntities(myNecSuboptDeps, errLog)

        CheckNotNecessitatingMultipleSuboptionsOfOption(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Gets a list of all <see cref="ObviationSOSSuboptionDependency">ObviationSOSSuboptionDependency</see>s
    ''' for which this <see cref="SystemOfSystems">SystemOfSystems</see> is the
    ''' <see cref="ObviationSOSSuboptionDependency.Container">Container</see>.
    ''' </summary>
    Public ReadOnly Property ObviationSuboptionDependencies As _
        IKeyedCollectionWithUndo(Of Guid, ObviationSOSSuboptionDependency)
        Get
            Return myObvSuboptDeps
        End Get
    End Property
    Public Overridable Function CheckObviationSuboptionDependencies(Optional ByVal errLog As Log = Nothing) As Log
        ' As with necessitations, the log returned by VerifyEntities is reused for the
        ' option-level check.
        errLog = VerifyEntities(myObvSuboptDeps, errLog)

        CheckNotObviatingAllSuboptionsOfOption(errLog)

        Return errLog
    End Function

    Public Overridable Function CheckNotNecessitatingMultipleSuboptionsOfOption(
        Optional ByVal errLog As Log = Nothing) _
        As Log
        ValidateLog(errLog)
        For Each necDep As NecessitationSOSSuboptionDependency In myNecSuboptDeps
            ' Only selected necessitation dependencies are checked against necessitating
            ' multiple suboptions of one option.
            If necDep.IsSelected Then CheckNotNecessitatingMultipleSuboptionsOfOption(necDep, errLog)
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' Gets whether <see cref="SOSTechnologyOption">SOSTechnologyOption</see>s with uncertain suboption probabilities,
    ''' like those dependent on random variables and the randomized fraction, are present in this
    ''' <see cref="SystemOfSystems">SystemOfSystems</see>.
    ''' </summary>
    Public Overridable ReadOnly Property HasImperfectSuboptionProbabilities(
        Optional selectedOnly As Boolean = True) As Boolean
        Get
            Dim ts As IReadOnlySortedIndexSet(Of Date) = EnumerateTimeframe()
            For Each opt As SOSTechnologyOption In TechnologyOptions
                ' When selectedOnly is True, a suboption counts only if both it and its option
                ' are selected. When it is False, every suboption of every option counts.
                If (selectedOnly AndAlso Not opt.IsSelected) Then Continue For
                For Each subopt As TechnologySuboption In opt.Suboptions
                    If (selectedOnly AndAlso Not subopt.IsSelected) Then Continue For
                    ' The first suboption with imperfect probabilities ends the search.
                    If subopt.HasImperfectProbabilities Then Return True
                Next
            Next
            Return False
        End Get
    End Property
#End Region 'Suboptions and their dependencies

#Region "Technology Options, Areas, and Clusters"
    Public Property UseTechnologyOptions As Boolean
        Get
            Return _bools(Bools.USE_TECHNOLOGY_OPTIONS)
        End Get
        Set(value As Boolean)
            ' The same rule as the other flags applies: an unchanged value records nothing in
            ' the undo history.
            If (value = UseTechnologyOptions) Then Return
            UseTechnologyOptions(BuildChangeUndoPack(
                "technology options use",
                Me, UseTechnologyOptions, value)) = value
        End Set
    End Property
    Public WriteOnly Property UseTechnologyOptions(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            If (value = UseTechnologyOptions) Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of SystemOfSystems, Boolean)(
                Me,
                StringID,
                NameOf(UseTechnologyOptions),
                _bools(Bools.USE_TECHNOLOGY_OPTIONS),
                value,
                AddressOf ResetUseTechnologyOptions,
                ChangingUseTechnologyOptionsEvent,
                AfterChangingUseTechnologyOptionsEvent,
                ChangedUseTechnologyOptionsEvent,
                ChangeUseTechnologyOptionsCanceledEvent,
                AddressOf RaisePropertyChanged,
                USE_TEC_OPTS_PROP,
                "Use technology options",
                String.Empty,
                undos,
                Nothing,
                True
            )
        End Set
    End Property

    Public Overridable Function CheckUseTechnologyOptions(Optional ByVal errLog As Log = Nothing) As Log
        Return TestUseTechnologyOptions(UseTechnologyOptions, errLog)
    End Function

    Public Overridable Function TestUseTechnologyOptions(potential As Boolean,
                                                                  Optional ByVal errLog As Log = Nothing) As Log
        ' This only ensures a log exists; every value passes.
        Return ValidateLog(errLog)
    End Function

    Public Property UseTechnologyAreas As Boolean
        Get
            Return _bools(Bools.USE_TECHNOLOGY_AREAS)
        End Get
        Set(value As Boolean)
            ' The same rule applies to the technology-areas flag in slot 3.
            If (value = UseTechnologyAreas) Then Return
            UseTechnologyAreas(BuildChangeUndoPack(
                "technology areas use",
                Me, UseTechnologyAreas, value)) = value
        End Set
    End Property
    Public WriteOnly Property UseTechnologyAreas(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            If (value = UseTechnologyAreas) Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of SystemOfSystems, Boolean)(
                Me,
                StringID,
                NameOf(UseTechnologyAreas),
                _bools(Bools.USE_TECHNOLOGY_AREAS),
                value,
                AddressOf ResetUseTechnologyAreas,
                ChangingUseTechnologyAreasEvent,
                AfterChangingUseTechnologyAreasEvent,
                ChangedUseTechnologyAreasEvent,
                ChangeUseTechnologyAreasCanceledEvent,
                AddressOf RaisePropertyChanged,
                USE_TEC_AREAS_PROP,
                "Use technology areas",
                String.Empty,
                undos,
                Nothing,
                True
            )
        End Set
    End Property

    Public Overridable Function CheckUseTechnologyAreas(Optional ByVal errLog As Log = Nothing) As Log
        Return TestUseTechnologyAreas(UseTechnologyAreas, errLog)
    End Function

    Public Overridable Function TestUseTechnologyAreas(potential As Boolean,
                                                                  Optional ByVal errLog As Log = Nothing) As Log
        ' This only ensures a log exists; every value passes.
        Return ValidateLog(errLog)
    End Function
#End Region 'Technology Options, Areas, and Clusters

#Region "Timeframe"
    Public Property TimeUnits As TimeAccumulation.Units Implements ITimeframeProvider.TimeUnits
        Get
            Return _timeframeHelper.TimeUnits
        End Get
        Set(value As TimeAccumulation.Units)
            ' Only this plain setter compares against the current units. The overload that
            ' takes a pack forwards whatever it is given to the undo manager.
            If (_timeframeHelper.TimeUnits = value) Then Return
            TimeUnits(BuildChangeUndoPack("duration units", Me, _
                                            TimeUnits, value)) = value
        End Set
    End Property
    Public WriteOnly Property TimeUnits(undos As IUndoPack) As TimeAccumulation.Units
        Set(newUnits As TimeAccumulation.Units)
            ' Timeframe properties are routed through the undo manager typed as
            ' ITimeframeProvider, while the flag properties use SystemOfSystems.
            UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, TimeAccumulation.Units)(
                Me,
                StringID,
                NameOf(TimeUnits),
                _timeframeHelper.TimeUnits,
                newUnits,
                AddressOf ResetTimeUnits,
                ChangingTimeUnitsEvent,
                AfterChangingTimeUnitsEvent,
                ChangedTimeUnitsEvent,
                ChangeTimeUnitsCanceledEvent,
                AddressOf RaisePropertyChanged,
                TIME_UNITS_PROP,
                "Time units",
                String.Empty,
                undos,
                Nothing,
                True)
        End Set
    End Property

    Public Overridable Function CheckTimeUnits(Optional ByVal errLog As Log = Nothing) As Log
        Return TestTimeUnits(TimeUnits, errLog)
    End Function

    Public Overridable Function TestTimeUnits(potential As TimeAccumulation.Units,
                                              Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Only units listed in ALLOWED_DURATION_UNITS pass. Any other enum value is logged as
        ' an error rather than rejected by the setter.
        If (Not ALLOWED_DURATION_UNITS.Contains(potential)) Then _
            errLog.AddEntry(LogCategories.Error,
                            potential.ToString() & " are not acceptable units for modeling durations.")
        Return errLog
    End Function

    ''' <inheritdoc cref="ITimeframeProvider.IsValidDate(Date)"/>
    Public Function IsValidDate(ByVal d As Date) As Boolean _
        Implements ITimeframeProvider.IsValidDate
        ' Date validity is decided entirely by the timeframe helper that holds the start date,
        ' interval count and units.
        Return _timeframeHelper.IsValidDate(d)
    End Function

    Public ReadOnly Property Duration As TimeAccumulation Implements ITimeframeProvider.Duration
        Get
            Return _timeframeHelper.Duration
        End Get
    End Property

    Public ReadOnly Property DateRange As DateRange Implements ITimeframeProvider.DateRange
        Get
            Return _timeframeHelper.DateRange
        End Get
    End Property

    ''' <summary>
    ''' Enumerates the <see cref="IReadOnlySortedIndexSet(Of DateTime)">timeframe</see> of this
    ''' <see cref="SystemOfSystems">SystemOfSystems</see>.
    ''' </summary>
    Public Function EnumerateTimeframe() As IReadOnlySortedIndexSet(Of Date) _
        Implements ITimeframeProvider.EnumerateTimeframe
        Return _timeframeHelper.EnumerateTimeframe()
    End Function

    Public Function EnumerateTimeframeRanges() As IReadOnlySortedIndexSet(Of DateRange) _
        Implements ITimeframeProvider.EnumerateTimeframeRanges
        Return _timeframeHelper.EnumerateTimeframeRanges()
    End Function

    Public Function IncrementDate(ByVal toInc As Date, Optional ByVal numIncs As Int32 = 1) As Date _
        Implements ITimeframeProvider.IncrementDate
        ' numIncs defaults to 1, so one call with only a date advances it by a single time
        ' unit.
        Return _timeframeHelper.IncrementDate(toInc, numIncs)
    End Function

    ''' <inheritdoc cref="ITimeframeProvider.NumTimeIntervals"></inheritdoc>
    Public ReadOnly Property NumTimeIntervals(ByVal fromDate As Date,
                                              ByVal toDate As Date, Optional ByVal strict As Boolean = True) _
        As Int32 Implements ITimeframeProvider.NumTimeIntervals
        Get
            ' This defers to the helper's default indexed property with the same arguments,
            ' including the strict flag.
            Return _timeframeHelper.NumTimeIntervals(fromDate, toDate, strict)
        End Get
    End Property

    Public Property NumTimeIntervals As Int32 Implements ITimeframeProvider.NumTimeIntervals
        Get
            Return _timeframeHelper.NumTimeIntervals
        End Get
        Set(value As Int32)
            ' The label pairs the current duration text with the new count and unit name. For
            ' example, a value of 12 produces "12 " followed by the units' enum name.
            NumTimeIntervals(BuildChangeUndoPack("duration", Me, _
                                                Duration.ToPrimaryUnitsString("0"), _
                                                CStr(value) & " " & TimeUnits.ToString())) = value
        End Set
    End Property
    Public WriteOnly Property NumTimeIntervals(undos As IUndoPack) As Int32
        Set(numIncs As Int32)
            UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, Int32)(
                Me,
                StringID,
                NameOf(NumTimeIntervals),
                _timeframeHelper.NumTimeIntervals,
                numIncs,
                AddressOf ResetNumTimeIntervals,
                ChangingNumTimeIntervalsEvent,
                AfterChangingNumTimeIntervalsEvent,
                ChangedNumTimeIntervalsEvent,
                ChangeNumTimeIntervalsCanceledEvent,
                AddressOf RaisePropertyChanged,
                NUM_INCS_PROP,
                NameOf(NumTimeIntervals),
                String.Empty,
                undos,
                Nothing,
                True)
        End Set
    End Property

    Public Overridable Function TestNumTimeIntervals(potential As Int32,
                                                                       Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Valid counts run from 1 to MaxNumTimeIncrements inclusive. Zero and negative values
        ' share the first message, and values above the maximum get the second.
        If (potential <= 0) Then
            errLog.AddEntry(LogCategories.Error,
                            "System of system durations must be positive whole numbers of time units greater than 0.")
        ElseIf (potential > MaxNumTimeIncrements) Then
            errLog.AddEntry(LogCategories.Error,
                            "System of system durations cannot be greater than " & CStr(MaxNumTimeIncrements) & " increments.")
        End If
        Return errLog
    End Function

    Public Overridable Function CheckNumTimeIntervals(Optional ByVal errLog As Log = Nothing) As Log
        Return TestNumTimeIntervals(NumTimeIntervals, errLog)
    End Function

#Region "Timeframe Bounds"
    Public Property StartDate As Date Implements ITimeframeProvider.StartDate
        Get
            Return _timeframeHelper.StartDate
        End Get
        Set(value As Date)
            ' Both dates are rendered with the short-date format "d", so the label text
            ' depends on the current culture.
            StartDate(BuildChangeUndoPack("start date", Me, _
                                                StartDate.ToString("d"), value.ToString("d"))) = value
        End Set
    End Property
    Public WriteOnly Property StartDate(undos As IUndoPack) As Date
        Set(value As Date)
            UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, Date)(
                Me,
                StringID,
                NameOf(StartDate),
                _timeframeHelper.StartDate,
                value,
                AddressOf ResetStartDate,
                ChangingStartDateEvent,
                AfterChangingStartDateEvent,
                ChangedStartDateEvent,
                ChangeStartDateCanceledEvent,
                AddressOf RaisePropertyChanged,
                START_DATE_PROP,
                "Start date",
                String.Empty,
                undos,
                Nothing,
                True)
        End Set
    End Property

    Public ReadOnly Property EndDate As Date Implements ITimeframeProvider.EndDate
        Get
            ' The end date is derived by the helper from the start date, interval count and
            ' units. It has no setter, so it changes only through those three properties.
            Return _timeframeHelper.EndDate
        End Get
    End Property

    Public Overridable Function CheckStartDate(Optional ByVal errLog As Log = Nothing) As Log
        Return TestStartDate(StartDate, errLog)
    End Function

    Public Overridable Function TestStartDate(potential As Date, Optional ByVal errLog As Log = Nothing) As Log
        ' This only ensures a log exists; any start date passes.
        Return ValidateLog(errLog)
    End Function

#End Region 'Timeframe Bounds
#End Region 'Timeframe

#Region "Constraint, Suboption Dependency, and Response Function Utilities"
    ''' <summary>
    '''   Returns <c>True</c> if there are <see cref = "SOSConstraint">Constraints</see> having at least one
    '''   <see cref = "BoundedResponseFunction">HardLimit</see> defined for them that is either (a) not based
    '''   on a <see cref = "ModelContext">ModelContext</see> and which is thus valid for the analysis (not
    '''   only one particular <see cref = "Model">Model</see>) directly in the SOS, (b) in the
    '''   <see cref = "Echelon.Constituents">Constituents</see> of any <see cref = "Echelon">Echelons</see>,
    '''   or (c) for <see cref = "Model">Models</see> in this SystemOfSystems.
    ''' </summary>
    Public Overridable ReadOnly Property HasHardLimits As Boolean
        Get
            ' The checks return on the first hit in this order: constraints, necessitation
            ' dependencies, obviation dependencies, selected models, then subechelons.
            ' Constraints and dependencies count whether or not they are selected.
            For Each con As SOSConstraint In myCons
                ' Checks if Constraint has HardLimits
                If (con.HasAnyHardLimits) Then Return True
            Next

            '2021.02.05: This was missing. I believe that it is not yet gonna cause issues with null hard limit responses since the code calling this property should
            '            always be doing the validation.
            For Each nec As NecessitationSOSSuboptionDependency In myNecSuboptDeps
                If (nec.HasAnyHardLimits) Then Return True
            Next
            For Each obv As ObviationSOSSuboptionDependency In myObvSuboptDeps
                If (obv.HasAnyHardLimits) Then Return True
            Next

            ' Checks if Selected Models have hard limits
            For Each currModel As Model In SelectedModels
                If currModel.HasHardLimits Then Return True
            Next

            ' Check Echelons for hard-limits now that there is no Mission Thread / constraint relationship
            For Each ech As Echelon In Subechelons
                If ech.HasHardLimits Then Return True
            Next

            Return False
        End Get
    End Property

    ''' <summary>
    '''   Returns <c>True</c> if there are <see cref = "SOSConstraint">Constraints</see> at this level that have
    '''   any <see cref = "ResponseFunction">ResponseFunctions</see> <see cref = "ResponseFunction.EvaluationMode">
    '''   EvaluationMode</see> <see cref = "ResponseFunction.EvaluationModeEnum.Direct">Direct</see>. This
    '''   behavior is explicit; for other <see cref = "ResponseFunction.EvaluationModeEnum">EvaluationModes</see>, use
    '''   <see cref = "HasResponsesOfType">HasResponsesOfType(<see cref = "ResponseFunction.EvaluationModeEnum.Indirect">Indirect</see>
    '''   </see> or others.
    ''' </summary>
    Public Overridable ReadOnly Property HasResponses As Boolean
        Get
            ' Direct responses are defined directly in Parameters. Indirect responses in the SOS, however, are defined in Constraints which contain
            '   Calculations.
            If Me.myNecSuboptDeps.Count > 0 OrElse Me.myObvSuboptDeps.Count > 0 Then Return True
            ' This tests presence only. Any dependency or constraint makes it True, whatever
            ' its EvaluationMode or selection state. Models and echelons are not consulted.
            If myCons.Count > 0 Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    '''   Returns <c>True</c> if there are <see cref = "ResponseFunction">ResponseFunctions</see> with
    '''   <see cref = "ResponseFunction.EvaluationMode">EvaluationMode</see>
    '''   <see cref = "ResponseFunction.EvaluationModeEnum.Indirect">Indirect</see> at this level.
    ''' </summary>
    ''' <remarks>Internal <see cref = "ResponseFunction">ResponseFunctions</see> are also checked if
    ''' <paramref name = "checkEchsAndModels"></paramref> is <see langword = "True">true</see>.</remarks>
    ''' <param name = "checkEchsAndModels">If <c>true</c> (default), the method will check
    '''   <see cref = "SystemOfSystems">SystemOfSystems</see> subcomponents
    '''   <see cref = "Model">Models</see> and <see cref = "Echelon">Echelons</see> for Indirect
    '''   <see cref = "ResponseFunction">ResponseFunctions</see> as well.</param>
    Public Overridable ReadOnly Property HasIndirectResponses(Optional ByVal checkEchsAndModels As Boolean = True) _
        As Boolean
        Get
            ' This is the same as HasResponsesOfType with Indirect, including the echelon and
            ' model scan when checkEchsAndModels is True.
            Return Me.HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Indirect, checkEchsAndModels)
        End Get
    End Property

    ''' <summary>
    '''   Returns <c>True</c> if there are <see cref = "ResponseFunction">ResponseFunctions</see> with
    '''   <see cref = "ResponseFunction.EvaluationMode">EvaluationMode</see>
    '''   <see cref = "ResponseFunction.EvaluationModeEnum.Direct">Direct</see> at this level.
    ''' </summary>
    ''' <remarks>Internal <see cref = "ResponseFunction">ResponseFunctions</see> are also checked if
    ''' <paramref name = "checkEchsAndModels"></paramref> is <see langword = "True">true</see>.</remarks>
    ''' <param name = "checkEchsAndModels">If <c>true</c> (default), the method will check
    '''   <see cref = "SystemOfSystems">SystemOfSystems</see> subcomponents
    '''   <see cref = "Model">Models</see> and <see cref = "Echelon">Echelons</see> for Indirect
    '''   <see cref = "ResponseFunction">ResponseFunctions</see> as well.</param>
    Public Overridable ReadOnly Property HasDirectResponses(Optional ByVal checkEchsAndModels As Boolean = True) _
        As Boolean
        Get
            ' This is the same as HasResponsesOfType with Direct, including the echelon and
            ' model scan when checkEchsAndModels is True.
            Return Me.HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Direct, checkEchsAndModels)
        End Get
    End Property

    ''' <summary>
    '''   Returns <c>True</c> if there are <see cref = "ResponseFunction">ResponseFunctions</see> with
    '''   <see cref = "ResponseFunction.EvaluationMode">EvaluationMode</see>
    '''   <see cref = "ResponseFunction.EvaluationModeEnum.Internal">Internal</see> at this level.
    ''' </summary>
    ''' <remarks>Internal <see cref = "ResponseFunction">ResponseFunctions</see> are also checked if
    ''' <paramref name = "checkEchsAndModels"></paramref> is <see langword = "True">true</see>.</remarks>
    ''' <param name = "checkEchsAndModels">If <c>true</c> (default), the method will check
    '''   <see cref = "SystemOfSystems">SystemOfSystems</see> subcomponents
    '''   <see cref = "Model">Models</see> and <see cref = "Echelon">Echelons</see> for Indirect
    '''   <see cref = "ResponseFunction">ResponseFunctions</see> as well.</param>
    Public Overridable ReadOnly Property HasInternalResponses(Optional ByVal checkEchsAndModels As Boolean = True) _
        As Boolean
        Get
            ' This is the same as HasResponsesOfType with Internal, including the echelon and
            ' model scan when checkEchsAndModels is True.
            Return Me.HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Internal, checkEchsAndModels)
        End Get
    End Property

    ''' <summary>
    '''   Returns <c>True</c> if there are <see cref = "ResponseFunction">ResponseFunctions</see> of a particular
    '''   <paramref name = "rType"></paramref> at this level.
    ''' </summary>
    ''' <remarks>Internal <see cref = "ResponseFunction">ResponseFunctions</see> are also checked if
    ''' <paramref name = "checkEchsAndModels"></paramref> is <see langword = "True">true</see>.</remarks>
    ''' <param name = "rType">The <see cref = "ResponseFunction.EvaluationModeEnum">ResponseType</see> of response to get.
    ''' </param>
    Public Overridable ReadOnly Property HasResponsesOfType(ByVal rType As ResponseFunction.EvaluationModeEnum,
                                                         Optional ByVal checkEchsAndModels As Boolean _
                                                                        = True) As Boolean
        Get
            ' Constraints and both dependency kinds are always checked. Echelons and selected
            ' models are checked only when checkEchsAndModels is True.
            For Each con As SOSConstraint In Constraints
                If (con.EvaluationMode = rType) Then Return True
            Next

            For Each nec As NecessitationSOSSuboptionDependency In myNecSuboptDeps
                If (nec.EvaluationMode = rType) Then Return True
            Next
            For Each obv As ObviationSOSSuboptionDependency In myObvSuboptDeps
                If (obv.EvaluationMode = rType) Then Return True
            Next

            ' Checks if Echelons or Selected Models have responses of the type
            If (checkEchsAndModels) Then
                For Each ech As Echelon In Subechelons
                    If (ech.HasResponsesOfType(rType)) Then Return True
                Next
                For Each currModel As Model In SelectedModels
                    If (currModel.HasResponsesOfType(rType)) Then Return True
                Next
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    '''   Checks to ensure that at least 1
    '''   <see cref = "ResponseFunction">ResponseFunction</see> is defined on a <see cref = "SystemOfSystems">
    '''   SystemOfSystems</see>. This can be true if there are <see cref = "SOSConstraint">Constraints</see>,
    '''   <see cref = "Calculation">Calculations</see>, or <see cref = "Model">Models</see> OR if there are
    '''   <see cref = "Echelon">Echelons</see> (<see cref = "ICalculator">calculator</see> class objects) on
    '''   which there are <see cref = "Calculation">Calculations</see>.
    ''' </summary>
    Public Overridable Function CheckHasResponseFunctions(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Any model in myModels, selected or not, is enough to pass. Without models, at least
        ' one selected constraint or selected suboption dependency is needed. Echelons are not
        ' examined here.
        If (myModels.Count > 0) Then Return errLog

        For Each con As SOSConstraint In myCons
            If (con.IsSelected) Then Return errLog
        Next
        For Each nec As NecessitationSOSSuboptionDependency In myNecSuboptDeps
            If (nec.IsSelected) Then Return errLog
        Next
        For Each obv As ObviationSOSSuboptionDependency In myObvSuboptDeps
            If (obv.IsSelected) Then Return errLog
        Next

        ' Reached only when nothing above qualified. The entry is looked up by its registry
        ' number and is tagged with this SOS's type and ID string.
        LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_RESP_FUNCS, errLog, TMODriver.LogEntryRegistry, GetTypeAndIDString())
        Return errLog
    End Function
#End Region 'Constraint, Suboption Dependency, and Response Function Utilities

#Region "Capabilities"
    ''' <summary>
    ''' The base checks run first, and every check appends to the same log without stopping
    ''' early. A single call therefore reports all problems, in the order listed here.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' Time
        CheckStartDate(errLog)
        CheckNumTimeIntervals(errLog)
        CheckTimeUnits(errLog)

        ' Models
        CheckModels(errLog)
        ' This runs after CheckModels, so commitment messages follow each model's own
        ' usability messages in the log.
        CheckModelCommitments(errLog)

        ' Constraints
        CheckAllConstraints(errLog)

        ' Technology
        CheckTechnologyOptions(errLog)

        CheckUseSuboptionDependencies(errLog)
        CheckUseTechnologyOptions(errLog)
        CheckUseTechnologyAreas(errLog)

        CheckAllSuboptionDependencies(errLog)
        CheckAllTechnologyAreas(errLog)

        CheckTechnologyAreasForExclusivity(errLog)

        CheckHasTechnologyOptions(errLog)

        CheckHasResponseFunctions(errLog)

        Return errLog
    End Function
#End Region 'Capabilities

End Class 'SystemOfSystems
