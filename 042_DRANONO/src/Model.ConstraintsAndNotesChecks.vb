Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging

Partial Public Class Model
    Inherits Entity
    Implements ISOSEntity, ITimeframeProvider, IDisposable

#Region "Constraint Prototypes"

    Public Shared ReadOnly Property CostConstraintPrototype As ConstraintPrototype
        Get
            Return COST_CON_PROTO
        End Get
    End Property

    Public Shared ReadOnly Property ProbabilityConstraintPrototype As ConstraintPrototype
        Get
            Return PROB_CON_PROTO
        End Get
    End Property

    Public Shared ReadOnly Property ConstraintPrototypes As IReadOnlyKeyedCollection(Of String, ConstraintPrototype)
        Get
            Return CON_PROTOS
        End Get
    End Property

#End Region

#Region "Technology Areas and Compound Options"

    ''' <summary>
    ''' Runs the single-area check for each area. Non-exclusive areas return at once.
    ''' </summary>
    Public Overridable Function CheckTechnologyAreasForExclusivity(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        For Each tecArea As ModelTechnologyArea In myTecAreas
            CheckTechnologyAreaForExclusivity(tecArea, errLog)
        Next
        Return errLog
    End Function

    Public Overridable Function CheckTechnologyAreaForExclusivity(ByVal tecArea As ModelTechnologyArea, Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Only exclusive areas are checked against the rest. Other areas may share options freely.
        If Not tecArea.IsExclusive Then
            Return errLog
        Else
            ' Every other area is compared, exclusive or not, so an exclusive area sharing an
            ' option with a non-exclusive one is still logged. Two exclusive areas that share an
            ' option log it twice, once from each side.
            For Each otherArea As ModelTechnologyArea In myTecAreas
                If otherArea IsNot tecArea Then
                    For Each tecOpt As ModelTechnologyOption In tecArea.ModelOptions
                        If otherArea.ModelOptions.Contains(tecOpt) Then
                            ' Entry 15 gets the exclusive area, the shared option and the other
                            ' area. There is one entry per shared option per overlapping area, so
                            ' two shared options with one other area give two entries.
                            LOGENTMGR.AddEntryIf(ERRS.TEC_AREA_EXCLUSIVE_VIOL, errLog, Me, TMODriver.LogEntryRegistry,
                                                 tecArea.GetTypeAndIDString(), tecOpt.GetTypeAndIDString(), otherArea.GetTypeAndIDString())
                        End If
                    Next
                End If
            Next
            Return errLog
        End If
    End Function

    Public Overridable Function CheckHasCompoundOptions(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    Public Overridable Function CheckAllCompoundOptions(Optional ByVal errLog As Log = Nothing) As Log
        ' errLog is replaced with the log that VerifyEntities returns, so the following check adds
        ' to that same log.
        errLog = Common.Entities.UtilFuncs.VerifyEntities(myCompOpts, errLog, Nothing)
        CheckHasCompoundOptions(errLog)
        Return errLog
    End Function

    Public ReadOnly Property TechnologyAreas As IKeyedCollectionWithUndo(Of Guid, ModelTechnologyArea)
        Get
            Return myTecAreas
        End Get
    End Property

    Public Overridable Function CheckTechnologyAreas(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myTecAreas, errLog, Nothing)
    End Function

    Public ReadOnly Property CompoundOptions As IKeyedCollectionWithUndo(Of Guid, ModelCompoundOption)
        Get
            Return myCompOpts
        End Get
    End Property

    Public Overridable Function CheckCompoundOptions(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myCompOpts, errLog, Nothing)
    End Function

#End Region

#Region "Constraints"

    Public ReadOnly Property Constraints As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
        Get
            Return myCons
        End Get
    End Property

    Public ReadOnly Property EffectedConstraints As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
        Get
            Return myEffCons
        End Get
    End Property

    Public ReadOnly Property NonEffectedConstraints As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
        Get
            Return myNonEffCons
        End Get
    End Property

    Public ReadOnly Property PreDefinedConstraints As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
        Get
            Return myPreDefCons
        End Get
    End Property

    Public ReadOnly Property UserDefinedConstraints As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
        Get
            Return myUserDefCons
        End Get
    End Property

    Public Overridable Function CheckHasCostConstraint(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' A cost constraint must always exist and be selected. A missing or unselected one logs
        ' entry 17.
        If CostConstraint Is Nothing OrElse Not CostConstraint.IsSelected Then
            LOGENTMGR.AddEntryIf(ERRS.NO_COST_CONSTRAINT, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckHasProbabilityConstraint(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' The probability constraint is required only when suboption probabilities are imperfect.
        ' That check runs only if the constraint is missing or unselected, so a selected
        ' constraint skips it entirely.
        If (ProbabilityConstraint Is Nothing OrElse Not ProbabilityConstraint.IsSelected) AndAlso HasImperfectSuboptionProbabilities(True) Then
            LOGENTMGR.AddEntryIf(ERRS.NO_PROB_CONSTRAINT, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If
        Return errLog
    End Function

    Public Overridable Function CheckAllConstraints(Optional ByVal errLog As Log = Nothing) As Log
        ' errLog is replaced with the log that VerifyEntities returns, so both Has checks add to
        ' that same log.
        errLog = Common.Entities.UtilFuncs.VerifyEntities(myCons, errLog, Nothing)
        CheckHasCostConstraint(errLog)
        CheckHasProbabilityConstraint(errLog)
        Return errLog
    End Function

    Public Overridable Function CheckEffectedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myEffCons, errLog, Nothing)
    End Function

    Public Overridable Function CheckNonEffectedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myNonEffCons, errLog, Nothing)
    End Function

    Public Overridable Function CheckUserDefinedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myUserDefCons, errLog, Nothing)
    End Function

    Public Overridable Function CheckPreDefinedConstraints(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myPreDefCons, errLog, Nothing)
    End Function

    Public ReadOnly Property CostConstraint As ModelCostConstraint
        Get
            Dim con As ModelConstraint = Nothing
            ' Only the predefined list is searched. If the ID is absent, con stays Nothing and
            ' DirectCast passes Nothing through. A predefined constraint of another type under
            ' this ID would throw InvalidCastException.
            myPreDefCons.TryGetItem(_costConID, con)
            Return DirectCast(con, ModelCostConstraint)
        End Get
    End Property

    Public ReadOnly Property ProbabilityConstraint As ModelProbabilityConstraint
        Get
            Dim con As ModelConstraint = Nothing
            myPreDefCons.TryGetItem(_probConID, con)
            Return DirectCast(con, ModelProbabilityConstraint)
        End Get
    End Property

#End Region

    Public Overrides Function Clone(Optional ByVal copyUIDs As Boolean = False) As IEntity
        Return New Model(Me, copyUIDs)
    End Function

    Public Overloads Overridable Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
        Return New Model(Me, forSOS, copyUID)
    End Function

    ''' <summary>
    ''' Clears this Model's ID maps.
    ''' </summary>
    Public Overrides Sub ClearIDMaps()
        ' Base maps are cleared first, then the child collections, in the same groups as
        ' ResolveAllReferences.
        MyBase.ClearIDMaps()
        Common.Entities.UtilFuncs.ClearAllIDMaps(myCons)
        Common.Entities.UtilFuncs.ClearAllIDMaps(myNecSuboptDeps, myObvSuboptDeps)
        Common.Entities.UtilFuncs.ClearAllIDMaps(myLocalTecOpts, mySharedTecOpts, myTecAreas, myCompOpts)
    End Sub

#Region "Notes Checking"

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for this Model.
    ''' </summary>
    Public Overridable Function CheckModelNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                        Optional ByVal ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for the <see cref="Constraint"/>s in this Model.
    ''' </summary>
    Public Overridable Function CheckConstraintNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                             Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myCons, toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for the <see cref="NecessitationModelSuboptionDependency"/>s in this Model.
    ''' </summary>
    Public Overridable Function CheckNecSuboptDepNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                               Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myNecSuboptDeps, toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for the <see cref="ObviationModelSuboptionDependency"/>s in this Model.
    ''' </summary>
    Public Overridable Function CheckObvSuboptDepNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                               Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myObvSuboptDeps, toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for the local <see cref="ModelTechnologyOption"/>s in this Model.
    ''' </summary>
    Public Overridable Function CheckLocalTecOptNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                              Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myLocalTecOpts, toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for the shared <see cref="ModelTechnologyOption"/>s in this Model.
    ''' </summary>
    Public Overridable Function CheckSharedTecOptNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                               Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(mySharedTecOpts, toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for the <see cref="ModelTechnologyArea"/>s in this Model.
    ''' </summary>
    Public Overridable Function CheckTechnologyAreaNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                                 Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTecAreas, toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Checks for instances of "todo", "to do", "tbd", and "to be determined" within the
    ''' notes for the <see cref="ModelCompoundOption"/>s in this Model.
    ''' </summary>
    Public Overridable Function ChecCompoundOptionNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                                Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myCompOpts, toDoLog, ignoreCase)
    End Function

    Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        ' The base result is kept, so every later check writes into the same log, whichever log
        ' the base returns.
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        CheckConstraintNotesForToDos(toDoLog, ignoreCase)
        CheckNecSuboptDepNotesForToDos(toDoLog, ignoreCase)
        CheckObvSuboptDepNotesForToDos(toDoLog, ignoreCase)
        CheckLocalTecOptNotesForToDos(toDoLog, ignoreCase)
        CheckSharedTecOptNotesForToDos(toDoLog, ignoreCase)
        CheckTechnologyAreaNotesForToDos(toDoLog, ignoreCase)
        ChecCompoundOptionNotesForToDos(toDoLog, ignoreCase)
        Return toDoLog
    End Function
#End Region

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        Common.Entities.UtilFuncs.ResolveAllReferences(myCons)
        Common.Entities.UtilFuncs.ResolveAllReferences(myNecSuboptDeps, myObvSuboptDeps)
        Common.Entities.UtilFuncs.ResolveAllReferences(myLocalTecOpts, mySharedTecOpts, myTecAreas, myCompOpts)

        ' This loop runs only after the children are resolved, so each key is a shared option's
        ' Parent as it stands after resolution. The indexer adds or overwrites entries, and
        ' nothing is removed here. A later option with the same Parent replaces an earlier one.
        For Each sharedTecOpt As SharedModelTechnologyOption In SharedTechnologyOptions
            _sos2Shared(sharedTecOpt.Parent) = sharedTecOpt
        Next

        ' The IDs are mapped after the collections are resolved, so the lookups in CostConstraint
        ' and ProbabilityConstraint use the resolved IDs.
        _costConID = ResolveID(_costConID)
        _probConID = ResolveID(_probConID)
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(myCons, errLog)
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myNecSuboptDeps, myObvSuboptDeps)
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myLocalTecOpts, mySharedTecOpts, myTecAreas, myCompOpts)
        Return errLog
    End Function

    Public Overrides Sub ClearAllData()
        MyBase.ClearAllData()

        ' Suspend Events for, detach and clear the Suboption Dependency Collections.
        myNecSuboptDeps.SuspendEvents()
        myObvSuboptDeps.SuspendEvents()
        ' Dependencies are detached and cleared in their own suspended block before the
        ' constraints and options are touched.
        Common.Entities.UtilFuncs.DetachEntities(myObvSuboptDeps, myNecSuboptDeps)
        myObvSuboptDeps.Clear()
        myNecSuboptDeps.Clear()
        myObvSuboptDeps.ResumeEvents()
        myNecSuboptDeps.ResumeEvents()

        ' Events stay suspended until every collection and property below has been reset, so
        ' handlers never see a half-cleared model.
        myCons.SuspendEvents()
        myEffCons.SuspendEvents()
        myNonEffCons.SuspendEvents()
        myPreDefCons.SuspendEvents()
        myUserDefCons.SuspendEvents()
        myLocalTecOpts.SuspendEvents()
        mySharedTecOpts.SuspendEvents()
        myTecAreas.SuspendEvents()
        myCompOpts.SuspendEvents()

        ' Detach all entities that are going to be cleared.
        Common.Entities.UtilFuncs.DetachEntities(myCons, myEffCons, myNonEffCons, myPreDefCons, myUserDefCons, myLocalTecOpts, mySharedTecOpts, myTecAreas, myCompOpts)

        ' Clear all Collections.
        _localSelOpts.Clear()
        _sharedSelOpts.Clear()
        myCons.Clear()
        myEffCons.Clear()
        myNonEffCons.Clear()
        myPreDefCons.Clear()
        myUserDefCons.Clear()
        myLocalTecOpts.Clear()
        mySharedTecOpts.Clear()
        myTecAreas.Clear()
        myCompOpts.Clear()

        ' Clear all Properties.
        _utilization = 1.0
        ' myPreDefCons is already empty, so CostConstraint and ProbabilityConstraint return
        ' Nothing until new constraints and IDs are set. CheckHasCostConstraint would then log
        ' entry 17.
        _costConID = Guid.Empty
        _probConID = Guid.Empty
        ' Every flag in _bools goes back to True, along with the utilization of 1.0 above.
        _bools.SetAll(True)

        ' Resume Events for All Collections.
        myCons.ResumeEvents()
        myEffCons.ResumeEvents()
        myNonEffCons.ResumeEvents()
        myPreDefCons.ResumeEvents()
        myUserDefCons.ResumeEvents()
        myLocalTecOpts.ResumeEvents()
        mySharedTecOpts.ResumeEvents()
        myTecAreas.ResumeEvents()
        myCompOpts.ResumeEvents()
    End Sub

    Public Overrides Sub Detach()
        ' mySOS is declared WithEvents, so setting it to Nothing also unhooks this model's
        ' handlers before the base detach runs.
        mySOS = Nothing
        MyBase.Detach()
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim otherModel As Model = TryCast(obj, Model)
            ' Any other Model falls back to the = operator. Nothing or a non-Model gives False.
            Return otherModel IsNot Nothing AndAlso Me = otherModel
        End If
    End Function

    ''' <summary>
    ''' Checks for type-specific equality between this Model and the given <paramref name="other"/> entity,
    ''' mapping the IDs of this Model to those of the other one via the given <paramref name="idMap"/>.
    ''' </summary>
    ''' <param name="other">The other entity to check for equality.</param>
    ''' <param name="idMap">The map from the IDs of this Model to the IDs of the other one.</param>
    ''' <returns>True, if the given <paramref name="other"/> entity is a Model equal to this one; False, otherwise.</returns>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        ' Checks run in a fixed order, and the first difference returns False. The cost and
        ' probability constraint IDs are compared last, mapped through idMap.
        If other Is Me Then
            Return True
        ElseIf Not MyBase.Equals(other, idMap) Then ' other is not equal to Me based on the base class Entity's equality check
            Return False
        Else
            Dim otherModel As Model = TryCast(other, Model)
            ' Counts and scalar fields are compared before any list, so the costlier item-by-item
            ' comparisons run only on models of the same shape.
            If otherModel Is Nothing Then ' other is not a Model
                Return False
            ElseIf myObvSuboptDeps.Count <> otherModel.myObvSuboptDeps.Count OrElse ' don't have same number of Obviation Dependencies in their collection
                   myNecSuboptDeps.Count <> otherModel.myNecSuboptDeps.Count Then ' don't have same number of Necessitation Dependencies in their collection
                Return False
            ElseIf UseSuboptionDependencies <> otherModel.UseSuboptionDependencies Then ' don't have same UseSuboptionDependencies
                Return False
            ElseIf (_utilization <> otherModel._utilization OrElse ' don't have same utilization
                    NumTimeIntervals <> otherModel.NumTimeIntervals OrElse ' don't have same number of time intervals
                    TimeUnits <> otherModel.TimeUnits OrElse ' don't have same time units
                    StartDate <> otherModel.StartDate OrElse ' don't have same start dates
                    myLocalTecOpts.Count <> otherModel.myLocalTecOpts.Count OrElse ' don't have same number of local technology options
                    mySharedTecOpts.Count <> otherModel.mySharedTecOpts.Count OrElse ' don't have same number of shared technology options
                    myTecAreas.Count <> otherModel.myTecAreas.Count OrElse ' don't have same number of technology areas
                    myCompOpts.Count <> otherModel.myCompOpts.Count OrElse ' don't have same number of compound options
                    myCons.Count <> otherModel.myCons.Count OrElse ' don't have same number of constraints
                    myEffCons.Count <> otherModel.myEffCons.Count OrElse ' don't have same number of effected constraints
                    myNonEffCons.Count <> otherModel.myNonEffCons.Count OrElse ' don't have same number of non-effected constraints
                    myPreDefCons.Count <> otherModel.myPreDefCons.Count OrElse ' don't have same number of pre-defined constraints
                    myUserDefCons.Count <> otherModel.myUserDefCons.Count OrElse ' don't have same number of user-defined constraints
                    UseTechnologyOptions <> otherModel.UseTechnologyOptions OrElse
                    UseTechnologyAreas <> otherModel.UseTechnologyAreas) OrElse
                   IsSelected <> otherModel.IsSelected Then ' don't have same selection status
                Return False

            ' Validate lists in sequence
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(myCons, otherModel.myCons, idMap, True) Then
                ' Constraints are compared item by item through myCons. The four constraint
                ' subsets below are compared only by their mapped IDs.
                Return False
            ElseIf Not Common.Entities.UtilFuncs.IDListEquality(myEffCons, otherModel.myEffCons, idMap) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.IDListEquality(myNonEffCons, otherModel.myNonEffCons, idMap) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.IDListEquality(myPreDefCons, otherModel.myPreDefCons, idMap) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.IDListEquality(myUserDefCons, otherModel.myUserDefCons, idMap) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(myLocalTecOpts, otherModel.myLocalTecOpts, idMap, True) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(mySharedTecOpts, otherModel.mySharedTecOpts, idMap, True) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(myNecSuboptDeps, otherModel.myNecSuboptDeps, idMap, True) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(myObvSuboptDeps, otherModel.myObvSuboptDeps, idMap, True) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(myTecAreas, otherModel.myTecAreas, idMap, True) Then
                Return False
            ElseIf Not Common.Entities.UtilFuncs.ItemListEquality(myCompOpts, otherModel.myCompOpts, idMap, True) Then
                Return False
            Else
                ' Validate the ID references
                Return idMap(_costConID) = otherModel._costConID AndAlso ' same ID for cost constraint
                       idMap(_probConID) = otherModel._probConID ' same ID for probability constraint
            End If
        End If
    End Function

End Class
