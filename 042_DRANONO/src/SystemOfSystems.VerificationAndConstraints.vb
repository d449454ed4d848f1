Imports TMO.UnitConverter
Imports Common.Databinding
Imports Common.Util
Imports Common.Entities
Imports Common.Collections
Imports Common.Logging
Imports Common.Exceptions
Imports TMO.SharedTechOptTypeFuncs
Imports TMO.NecessitationSuboptionDependencyTypeFuncs
Imports TMO.ObviationSuboptionDependencyTypeFuncs
Imports TMO.CompoundOptionTypeFuncs
Imports TMO.SharedTechAreaTypeFuncs
Imports TMO.SystemOfSystemsModule
Imports Common.Checking
Imports Common.Collections.Extensions


Partial Public Class SystemOfSystems : Inherits StructureNode : Implements ITimeframeProvider, IDisposable

#Region "Shared Fields, Properties, Etc."

#End Region

#Region "Enclosed Data Fields"

#End Region

#Region "Verification"

#Region "Suboption Dependencies"
    ''' <summary>Returns true if necDep is a hard necessitation dependency, and makes it necessary for at
    ''' least one of a series of suboptions (for targetSubopt) constituent terms to be selected.</summary>
    ''' <param name="necDep">The necessitation dependency being checked.</param>
    Public Overridable Function CheckNotNecessitatingMultipleSuboptionsOfOption(necDep As NecessitationSOSSuboptionDependency,
                                                                                   Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Unselected or soft dependencies, or a target suboption or option that is not selected,
        ' end the check with the log unchanged.
        If Not necDep.IsSelected Then Return errLog
        If Not (necDep.Stiffness = ResponseFunction.StiffnessLevel.Hard) Then Return errLog
        Dim targetSubopt As TechnologySuboption = necDep.TargetSuboption
        If targetSubopt Is Nothing Then Return errLog
        Dim targetOpt As TechnologyOption = targetSubopt.Option
        If Not targetSubopt.IsSelected OrElse Not targetOpt.IsSelected Then Return errLog

        ' Only terms naming exactly one suboption take part; a term listing several suboptions is
        ' never compared. If none qualify, the method returns with the log unchanged.
        Dim terms As List(Of SuboptionDependencyTerm) = New List(Of SuboptionDependencyTerm)(necDep.SuboptionTerms.Count)
        For Each term As SuboptionDependencyTerm In necDep.SuboptionTerms
            If term.Suboptions.Count = 1 Then terms.Add(term)
        Next term
        If terms.Count = 0 Then Return errLog

        ' Other selected, hard necessitation dependencies on the same target suboption are
        ' compared term by term. A pair whose single suboptions differ but belong to one option is
        ' logged from necDep's side, so each pair is reported again when the other dependency is
        ' checked.
        For Each necDep2 As NecessitationSOSSuboptionDependency In myNecSuboptDeps
            If (necDep2 Is necDep) OrElse (Not necDep2.IsSelected) Then Continue For
            If Not (necDep2.TargetSuboption Is targetSubopt) Then Continue For
            If Not (necDep2.Stiffness = ResponseFunction.StiffnessLevel.Hard) Then Continue For
            For Each term As SuboptionDependencyTerm In necDep2.SuboptionTerms
                If Not (term.Suboptions.Count = 1) Then Continue For
                Dim sub2 As TechnologySuboption = term.Suboptions(0)
                For Each term2 As SuboptionDependencyTerm In terms
                    ' Every matching pair of terms adds its own entry, so one dependency can
                    ' produce several entries.
                    If term2.Suboptions(0).Option Is sub2.Option AndAlso Not (term2.Suboptions(0) Is sub2) Then _
                          LOGENTMGR.AddEntryIf(ERRS.NEC_MANY_SUBOPTS_OF_OPT, errLog, TMODriver.LogEntryRegistry, _
                                               FirstCharUpper(necDep.GetTypeAndIDString()), necDep2.GetTypeAndIDString(), sub2.Option.GetTypeAndIDString())
                Next term2
            Next term
        Next necDep2
        Return errLog
    End Function

    ''' <summary>Checks this SoS to ensure that no combination of the selected suboption dependencies 
    ''' obviates all suboptions of a selected technology option due to an incompatibility with other
    ''' selected technology options.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckNotObviatingAllSuboptionsOfOption(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each obvDep As ObviationSOSSuboptionDependency In myObvSuboptDeps
            ' Only selected dependencies are passed on; the overload also returns early for
            ' unselected ones.
            If obvDep.IsSelected Then CheckNotObviatingAllSuboptionsOfOption(obvDep, errLog)
        Next obvDep
        Return errLog
    End Function

    ''' <summary>Returns true if obvDep is a hard obviation dependency, and there exists a period 
    ''' of time over which all suboptions of obvDep's target gets obviated by 
    ''' combinations of obiation dependencies of obvDep.Subopts.</summary>
    ''' <param name="obvDep">The obviation dependency being checked.</param>
    Public Overridable Function CheckNotObviatingAllSuboptionsOfOption(ByVal obvDep As ObviationSOSSuboptionDependency, _
                                                                       Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Same entry conditions as the necessitation check: selected, hard, with a selected target
        ' suboption and target option.
        If Not obvDep.IsSelected Then Return errLog
        If Not (obvDep.Stiffness = ResponseFunction.StiffnessLevel.Hard) Then Return errLog
        Dim targetSubopt As TechnologySuboption = obvDep.TargetSuboption
        If targetSubopt Is Nothing Then Return errLog
        Dim targetOpt As TechnologyOption = targetSubopt.Option
        If Not targetSubopt.IsSelected OrElse Not targetOpt.IsSelected Then Return errLog

        ' Distinct suboptions from obvDep's single-suboption terms. If none are found there is
        ' nothing to test, and the method returns before any timeframe work.
        Dim uniqueSuboptsInTerms As UIDHashSet(Of TechnologySuboption) = New UIDHashSet(Of TechnologySuboption)(obvDep.SuboptionTerms.Count)
        For Each term As SuboptionDependencyTerm In obvDep.SuboptionTerms
            If Not (term.Suboptions.Count = 1) Then Continue For
            If uniqueSuboptsInTerms.Contains(term.Suboptions(0)) Then Continue For
            uniqueSuboptsInTerms.Add(term.Suboptions(0))
        Next term
        If uniqueSuboptsInTerms.Count = 0 Then Return errLog

        For Each subopt As TechnologySuboption In uniqueSuboptsInTerms
            ' Built fresh for each term suboption; only the ranges added inside the loop are
            ' reported below.
            Dim isOBV As DateRangeMap(Of Boolean) = New DateRangeMap(Of Boolean)(NumTimeIntervals, True)
            ' This is the option owning the term's suboption, not targetOpt (the option of
            ' obvDep's own target); the survivor search below runs over this option's suboptions.
            Dim targetOption As TechnologyOption = subopt.Option
            For Each tr As DateRange In EnumerateTimeframeRanges()
                'if all other suboptions are obviated OR dependent upon an obviated dependency for any given timeframe,
                'then the check must be made.  Realistically, however, having only one other suboption that is NOT obv
                'forfeits the possibility of everything being obv
                'find all other non obv suboptions in the option first
                Dim slopes As UIDHashSet(Of TechnologySuboption) = New UIDHashSet(Of TechnologySuboption) _
                      (targetOption.Suboptions.Count)
                ' Survivors are suboptions of that option that could still be chosen in tr: both
                ' they and the option are selected, and their usability probability at the start
                ' of tr is above zero. Suboptions named in obvDep's own terms are never survivors.
                For Each otherSub As TechnologySuboption In targetOption.Suboptions
                    ' Usability is sampled only at tr.Lower, so a suboption whose probability is
                    ' zero at the start of a range never counts as a survivor for that range.
                    If otherSub.IsSelected AndAlso targetOption.IsSelected AndAlso _
                          otherSub.UsabilityProbability(tr.Lower) > 0 _
                          AndAlso Not uniqueSuboptsInTerms.Contains(otherSub) Then
                        slopes.Add(otherSub)
                    End If
                Next
                'remove all non obv suboptions if they are currently in an obv dependency
                For Each obvDep2 As ObviationSOSSuboptionDependency In myObvSuboptDeps
                    If (obvDep2 Is obvDep) OrElse (Not obvDep2.IsSelected) Then Continue For
                    If Not (obvDep2.TargetSuboption Is targetSubopt) Then Continue For
                    If Not (obvDep2.Stiffness = ResponseFunction.StiffnessLevel.Hard) Then Continue For

                    For Each term2 As SuboptionDependencyTerm In obvDep2.SuboptionTerms
                        'eliminate non obv suboptions out.
                        'if all other non obviated suboptions have been successfully eliminated, 
                        'then for timeframe tr, the option will be obviated.
                        If (term2.Suboptions.Count = 1) Then slopes.Remove(term2.Suboptions(0))
                    Next
                Next obvDep2
                ' No survivor left means every suboption of the option is excluded for tr, so tr
                ' is recorded as a fully obviated range.
                If slopes.Count = 0 Then
                    isOBV.AddLastNoConflict(tr, True, False)
                End If
            Next tr
            ' One warning per recorded range and per distinct term suboption, so an option reached
            ' through several term suboptions is reported once for each of them.
            For Each lastmap As DateRange In isOBV.Keys
                LOGENTMGR.AddEntryIf(ERRS.OBV_ALL_SUBOPTS_OF_OPT, errLog, TMODriver.LogEntryRegistry, _
                                           targetOption.GetTypeAndIDString(), lastmap.ToString)
            Next lastmap
        Next subopt
        Return errLog
    End Function


    ''' <summary>Performs the various suboption dependency checks on this SoS.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckAllSuboptionDependencies(Optional ByVal errLog As Log = Nothing) As Log
        ' The obviation check runs first, and both checks write to the same log, which is returned.
        errLog = CheckObviationSuboptionDependencies(errLog)
        Return CheckNecessitationSuboptionDependencies(errLog)
    End Function
#End Region

#Region "Constraints"

#Region "General"
    ''' <summary>Gets the read-only collection of constraints associated with this System of Systems.</summary>
    Public ReadOnly Property Constraints() As IKeyedCollectionWithUndo(Of Guid, SOSConstraint)
        Get
            Return myCons
        End Get
    End Property

    ''' <summary>Gets the read-only collection of constraints specific to models which
    ''' are effected.</summary>
    Public ReadOnly Property EffectedConstraints() As IKeyedCollectionWithUndo(Of Guid, SOSConstraint)
        Get
            Return myEffCons
        End Get
    End Property

    ''' <summary>Gets the read-only collection of constraints specific to models which
    ''' are not effected.</summary>
    Public ReadOnly Property NonEffectedConstraints() As IKeyedCollectionWithUndo(Of Guid, SOSConstraint)
        Get
            Return myNonEffCons
        End Get
    End Property

    ''' <summary>Gets the read-only collection of constraints that are
    ''' created by the driver.</summary>
    Public ReadOnly Property PreDefinedConstraints() As IKeyedCollectionWithUndo(Of Guid, SOSConstraint)
        Get
            Return myPreDefCons
        End Get
    End Property

    ''' <summary>Gets the read-only collection of constraints that are added to the 
    ''' system by the user.</summary>
    Public ReadOnly Property UserDefinedConstraints() As IKeyedCollectionWithUndo(Of Guid, SOSConstraint)
        Get
            Return myUserDefCons
        End Get
    End Property


    ''' <summary>Ensures that at least one constraint exists for this SoS.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckHasConstraints(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function

    ''' <summary>Ensures that this SoS has a cost constraint.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckHasCostConstraint(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A cost constraint that is missing and one that is present but unselected both count as
        ' absent. This is logged as a warning, not an error.
        If CostConstraint Is Nothing OrElse Not CostConstraint.IsSelected Then
            errLog.AddEntry(LogCategories.Warning, FirstCharUpper(GetTypeAndIDString()) & " does not have a cost constraint.  This will result in a total disregard for cost in an optimization.", Nothing)
        End If
        Return errLog
    End Function

    ''' <summary>Ensures that this SoS has a total probability constraint.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckHasProbabilityConstraint(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim probConNotRequiredButHasDeps As Boolean = False
        If ProbabilityConstraint Is Nothing OrElse Not ProbabilityConstraint.IsSelected Then
            ' The warning is raised only when some suboption probability is imperfect. With all
            ' probabilities perfect, a missing probability constraint is not reported.
            If HasImperfectSuboptionProbabilities(True) OrElse probConNotRequiredButHasDeps Then _
                  errLog.AddEntry(LogCategories.Warning, FirstCharUpper(GetTypeAndIDString()) & " does not have a total " & _
                                        "probability constraint.  This will result in a total disregard for suboption probability in an optimization.", Nothing)
        End If
        Return errLog
    End Function

    ''' <summary>Ensures that all constraints is this SoS pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckAllConstraints(Optional ByVal errLog As Log = Nothing) As Log
        ' Reassigned so that VerifyEntities writes to the log CheckHasConstraints returned, even
        ' when the caller passed Nothing.
        errLog = CheckHasConstraints(errLog)
        VerifyEntities(myCons, errLog, Nothing)
        Return errLog
    End Function

    ''' <summary>Ensures that constraints which effect models of the SoS pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckEffectedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return VerifyEntities(myEffCons, errLog, Nothing)
    End Function

    ''' <summary>Ensures that constraints which do not effect models pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckNonEffectedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return VerifyEntities(myNonEffCons, errLog, Nothing)
    End Function

    ''' <summary>Ensures that user-defined constraints pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckUserDefinedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return VerifyEntities(myUserDefCons, errLog, Nothing)
    End Function

    ''' <summary>Ensures that the pre-defined constraints, which are created by the driver, pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckPreDefinedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return VerifyEntities(myPreDefCons, errLog, Nothing)
    End Function
#End Region

#Region "Cost Constraint"
    ''' <summary>Gets the cost constraint object for this SoS.</summary>
    Public ReadOnly Property CostConstraint() As SOSCostConstraint
        Get
            Dim result As SOSConstraint = Nothing
            ' TryGetItem leaves result as Nothing when the ID is not in myCons, so the property
            ' returns Nothing. CType throws InvalidCastException if the constraint under this ID
            ' is not a cost constraint.
            myCons.TryGetItem(_costConID, result)
            Return CType(result, SOSCostConstraint)
        End Get
    End Property

#End Region

#Region "Probability Constraint"

    ''' <summary>Gets the Probability Constraint for this SoS.</summary>
    Public ReadOnly Property ProbabilityConstraint() As SOSProbabilityConstraint
        Get
            Dim result As SOSConstraint = Nothing
            ' Returns Nothing when _probConID is not in myCons. It throws InvalidCastException if
            ' the stored constraint is of another type.
            myCons.TryGetItem(_probConID, result)
            Return CType(result, SOSProbabilityConstraint)
        End Get
    End Property


#End Region

#End Region

#Region "Technology Options"
    ''' <summary>Gets the read-only list of SOS-specific technology options 
    ''' attributed to this SoS.</summary>
    Public ReadOnly Property TechnologyOptions() As IKeyedCollectionWithUndo(Of Guid, SOSTechnologyOption)
        Get
            Return myTecOpts
        End Get
    End Property

    Public ReadOnly Property SelectedTechnologyOptions() As IReadOnlyKeyedCollection(Of Guid, SOSTechnologyOption)
        Get
            ' Exposed only through the read-only interface; the collection is assigned once, at
            ' construction.
            Return _selOpts
        End Get
    End Property

    ''' <summary>Ensures that AT LEAST one technology option exists in this SoS.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckHasTechnologyOptions(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function
#End Region

#Region "Technology Areas"
    ''' <summary>Gets the read-only list of technology areas located in this SoS.</summary>
    Public ReadOnly Property TechnologyAreas() As IKeyedCollectionWithUndo(Of Guid, SOSTechnologyArea)
        Get
            Return myTecAreas
        End Get
    End Property

    ''' <summary>Ensures that all the technology areas in the area pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckTechnologyAreas(Optional ByVal errLog As Log = Nothing) As Log
        Return VerifyEntities(myTecAreas, errLog, Nothing)
    End Function
#End Region

#Region "Compound Options"
    ''' <summary>Gets the read-only list of compound options in this SoS.</summary>
    Public ReadOnly Property CompoundOptions() As IKeyedCollectionWithUndo(Of Guid, SOSCompoundOption)
        Get
            Return myCompOpts
        End Get
    End Property

    ''' <summary>Ensures that all the compound options pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckCompoundOptions(Optional ByVal errLog As Log = Nothing) As Log
        Return VerifyEntities(myCompOpts, errLog, Nothing)
    End Function
#End Region

#Region "Check Entire Tree"
    Public Overridable Function CheckTechnologyOptions(Optional ByVal errLog As Log = Nothing) As Log
        ' The returned log is kept so the two checks that follow add to the same log.
        errLog = VerifyEntities(myTecOpts, errLog, Nothing)
        CheckHasTechnologyOptions(errLog)
        CheckAllTechnologyOptionUsage(errLog)
        Return errLog
    End Function

#End Region

#Region "Check Usage in Models"

    Public Overridable Function CheckTechnologyOptionUsage(ByVal tecOpt As SOSTechnologyOption, _
                                                           Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        For Each mdl As Model In SelectedModels
            ' The first selected model sharing tecOpt ends the check without a warning. With no
            ' selected models, every option gets the warning.
            If Not (mdl.GetSharedTechnologyOption(tecOpt) Is Nothing) Then Return errLog
        Next
        errLog.AddEntry(LogCategories.Warning, FirstCharUpper(tecOpt.GetTypeAndIDString()) + " is not being used by any selected models.", Nothing)
        Return errLog
    End Function

    Public Overridable Function CheckAllTechnologyOptionUsage(Optional errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        ' Iterates over all options, selected or not, so an unselected option that no selected
        ' model uses is also warned about.
        For Each tecOpt As SOSTechnologyOption In TechnologyOptions
            CheckTechnologyOptionUsage(tecOpt, errLog)
        Next
        Return errLog
    End Function

#End Region


    ''' <summary>Ensures that all tech areas are included in this SoS pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckHasTechnologyAreas(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function

    ''' <summary>Ensures that all technology areas located in this SoS pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckAllTechnologyAreas(Optional ByVal errLog As Log = Nothing) As Log
        ' The returned log is kept so CheckHasTechnologyAreas adds to the same log.
        errLog = VerifyEntities(myTecAreas, errLog, Nothing)
        CheckHasTechnologyAreas(errLog)
        Return errLog
    End Function

    ''' <summary>Ensures that all technology areas flagged for exclusivity don't include the same option.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckTechnologyAreasForExclusivity(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        For Each tecArea As SOSTechnologyArea In myTecAreas
            CheckTechnologyAreaForExclusivity(tecArea, errLog)
        Next tecArea

        Return errLog
    End Function

    ''' <summary>Ensures that compound options pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckHasCompoundOptions(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Return errLog
    End Function

    ''' <summary>Ensures that all compound options pass verification.</summary>
    ''' <param name="errLog">The Log containing the error information to add to if an error is found.  If
    ''' omitted, error information will be added to the static ErrLog member variable.</param>
    Public Overridable Function CheckAllCompoundOptions(Optional ByVal errLog As Log = Nothing) As Log
        ' The returned log is kept so CheckHasCompoundOptions adds to the same log.
        errLog = VerifyEntities(myCompOpts, errLog, Nothing)
        CheckHasCompoundOptions(errLog)
        Return errLog
    End Function

    Public Overridable Function CheckTechnologyAreaForExclusivity(tecArea As SOSTechnologyArea, _
                                                                  Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Only exclusive areas are checked. An option shared by two exclusive areas is therefore
        ' logged once from each side.
        If Not tecArea.IsExclusive Then Return errLog
        'Check that no tec option of the exclusive tecArea is contained in another area -- we'll do that
        'by iterating through myTecAreas and comparing all other areas with tecArea.
        For Each otherArea As SOSTechnologyArea In myTecAreas
            If (otherArea Is tecArea) Then Continue For
            For Each opt As SOSTechnologyOption In tecArea.SOSOptions
                ' Logged as an error, one entry per shared option per other area.
                If otherArea.SOSOptions.Contains(opt) Then
                    errLog.AddEntry(LogCategories.Error, "Exclusive " & tecArea.GetTypeAndIDString() & " contains a reference to " & _
                                    opt.GetTypeAndIDString() & " which is also referenced by " & otherArea.GetTypeAndIDString() & _
                                    ".  This is a violation of the exclusivity requirement.", Nothing)
                End If
            Next opt
        Next otherArea

        Return errLog
    End Function


#End Region

#Region "Constraint Prototypes"
    ''' <summary>Gets the cost constraint prototype.</summary>
    Public Shared ReadOnly Property CostConstraintPrototype() As ConstraintPrototype
        Get
            Return COST_CON_PROTO
        End Get
    End Property

    ''' <summary>Gets the Probability Constraint universally accepted default constraint prototype.</summary>
    Public Shared ReadOnly Property ProbabilityConstraintPrototype() As ConstraintPrototype
        Get
            Return PROB_CON_PROTO
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of the TECHNICAL constraint prototypes of Constraints that are 
    ''' common for multiple SoSs.
    ''' </summary>
    ''' <value>The constraint prototypes.</value>
    Public Shared ReadOnly Property ConstraintPrototypes() As IReadOnlyKeyedCollection(Of String, ConstraintPrototype)
        Get
            Return CON_PROTOS
        End Get
    End Property

#End Region

#Region "Cloning"
    Public Overrides Function Clone(Optional ByVal copyUIDs As Boolean = False) As IEntity
        Return New SystemOfSystems(Me, copyUIDs)
    End Function

    Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
        ' This overload always throws; SoS copies go through Clone(Boolean) and the copy
        ' constructor.
        Throw New ApplicationError("The Clone(SystemofSystems, Boolean) method is not supported by the " & _
                                   "SystemOfSystems class.  Please use the Clone(Boolean) overload instead.")
    End Function
#End Region

#Region "Check for ToDo Notes"
    Public Overridable Function CheckSOSNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckModelNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myModels, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckConstraintNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myCons, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckNecSuboptDepNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myNecSuboptDeps, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckObvSuboptDepNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myObvSuboptDeps, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckTecOptNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTecOpts, toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckTechnologyAreaNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTecAreas, toDoLog, ignoreCase)
    End Function

    Public Overridable Function ChecCompoundOptionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myCompOpts, toDoLog, ignoreCase)
    End Function


    Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, _
                                                 Optional ignoreCase As Boolean = True) As Log

        ' Base notes are checked first, and the returned log is kept so each collection check
        ' below appends to it.
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)

        CheckConstraintNotesForToDos(toDoLog, ignoreCase)
        CheckModelNotesForToDos(toDoLog, ignoreCase)
        CheckNecSuboptDepNotesForToDos(toDoLog, ignoreCase)
        CheckObvSuboptDepNotesForToDos(toDoLog, ignoreCase)
        CheckTecOptNotesForToDos(toDoLog, ignoreCase)
        CheckTechnologyAreaNotesForToDos(toDoLog, ignoreCase)
        ChecCompoundOptionNotesForToDos(toDoLog, ignoreCase)

        Return toDoLog

    End Function

#End Region

#Region "ResolveReferences"
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        Common.Entities.UtilFuncs.ResolveAllReferences(myCons, myModels, myTecOpts, myTecAreas, myCompOpts)
        Common.Entities.UtilFuncs.ResolveAllReferences(myNecSuboptDeps, myObvSuboptDeps)

        ' Remapped so that CostConstraint and ProbabilityConstraint keep finding their constraints
        ' in myCons after the IDs change.
        _costConID = ResolveID(_costConID)
        _probConID = ResolveID(_probConID)

        ' Built as a new dictionary because the keys themselves change. Dictionary.Add throws
        ' ArgumentException if two old keys resolve to the same Guid.
        Dim newModMult As Dictionary(Of Guid, Integer) = New Dictionary(Of Guid, Integer)(_modelMults.Count)
        For Each kvp As KeyValuePair(Of Guid, Integer) In _modelMults
            newModMult.Add(ResolveID(kvp.Key), kvp.Value)
        Next
        ' Replaces the map only after every key has resolved; an exception in the loop leaves the
        ' old map in place.
        _modelMults = newModMult
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        ' Base references are verified first, and the same log collects entries from every
        ' collection.
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myCons, myModels, myTecOpts, myTecAreas, myCompOpts)
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myNecSuboptDeps, myObvSuboptDeps)

        Return errLog
    End Function

    Public Overrides Sub ClearIDMaps()
        MyBase.ClearIDMaps()

        ClearAllIDMaps(myCons, myModels, myTecOpts, myTecAreas, myCompOpts)
        ClearAllIDMaps(myNecSuboptDeps, myObvSuboptDeps)

    End Sub
#End Region

End Class
