Imports System.Text.Json.Serialization
Imports JsonIgnoreAttribute = System.Text.Json.Serialization.JsonIgnoreAttribute

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Partial Public Class Model
    Inherits Entity

#Region "Private Routines"
    ' Listens for name changes of an added necessitation dependency
    Private Sub myNecSuboptDeps_AddedItem(sender As Object, args As ModifiedListEventArgs(Of NecessitationModelSuboptionDependency)) Handles myNecSuboptDeps.AddedItem
        Dim dep = args.Item
        ' Renames are validated only while the dependency is in the collection. The handler is
        ' detached on removal.
        AddHandler CType(dep, BasicStringIdentified).ChangingStringID, AddressOf necSubOptDep_ChangingStringID
    End Sub
    ' Stops listening for name changes of a removed necessitation dependency
    Private Sub myNecSuboptDeps_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of NecessitationModelSuboptionDependency)) Handles myNecSuboptDeps.RemovedItem
        Dim dep = args.Item
        RemoveHandler CType(dep, BasicStringIdentified).ChangingStringID, AddressOf necSubOptDep_ChangingStringID
    End Sub

    ' Listens for name changes of an added obviation dependency
    Private Sub me_AddedObviationSuboptionDependency(sender As Object, args As ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency)) Handles Me.AddedObviationSuboptionDependency
        Dim dep = args.Item
        AddHandler CType(dep, BasicStringIdentified).ChangingStringID, AddressOf obvSubOptDep_ChangingStringID
    End Sub
    ' Stops listening for name changes of a removed obviation dependency
    Private Sub me_RemovedObviationSuboptionDependency(sender As Object, args As ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency)) Handles Me.RemovedObviationSuboptionDependency
        Dim dep = args.Item
        RemoveHandler CType(dep, BasicStringIdentified).ChangingStringID, AddressOf obvSubOptDep_ChangingStringID
    End Sub

    ' One of the Model's local technology options is added to the model.
    Private Sub me_AddedTechnologyOption(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles Me.AddedTechnologyOption
        If args.Item.IsSelected Then
            _localSelOpts.Add(args.Item)
        End If
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf tecOpt_ChangingStringID
        ' The selected set is filled from the option's state when it is added. From then on it
        ' follows ChangedIsSelected, so the two must be hooked together and unhooked together.
        AddHandler args.Item.ChangedIsSelected, AddressOf localTecOpt_IsSelectedChanged
    End Sub
    ' One of the Model's local technology options is removed from the model.
    Private Sub me_RemovedTechnologyOption(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles Me.RemovedTechnologyOption
        ' Only selected options are in the selected set, so only those are taken out.
        If args.Item.IsSelected Then
            _localSelOpts.Remove(args.Item)
        End If
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf tecOpt_ChangingStringID
        RemoveHandler args.Item.ChangedIsSelected, AddressOf localTecOpt_IsSelectedChanged
    End Sub
    ' One of the Model's local technology options is selected or deselected
    Private Sub localTecOpt_IsSelectedChanged(sender As TechnologyOption, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not args.NewValue Then
            ' Removal goes by GUID while addition goes by the option itself. Deselecting an option
            ' that is not in the set is not guarded here.
            _localSelOpts.Remove(CType(sender, BasicStringAndUniquelyIdentified).GUID)
        Else
            _localSelOpts.Add(CType(sender, ModelTechnologyOption))
        End If
    End Sub

    ' Adding technology area
    Private Sub me_AddingTechnologyArea(who As Model, args As ModifyingListEventArgs(Of ModelTechnologyArea)) Handles Me.AddingTechnologyArea
        me_AddingEntity(args.Item, myTecAreas, args)
    End Sub
    ' Added technology area
    Private Sub me_AddedTechnologyArea(sender As Object, args As ModifiedListWithUndoEventArgs(Of ModelTechnologyArea)) Handles Me.AddedTechnologyArea
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf tecArea_ChangingStringID
    End Sub
    ' Removed technology area
    Private Sub me_RemovedTechnologyArea(sender As Object, args As ModifiedListWithUndoEventArgs(Of ModelTechnologyArea)) Handles Me.RemovedTechnologyArea
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf tecArea_ChangingStringID
    End Sub
    ' An attempt to add a compound option to the model.
    Private Sub me_AddingCompoundOption(who As Model, args As ModifyingListEventArgs(Of ModelCompoundOption)) Handles Me.AddingCompoundOption
        me_AddingEntity(args.Item, myCompOpts, args)
    End Sub
    ' A compound option is added to the model
    Private Sub me_AddedCompoundOption(sender As Object, args As ModifiedListWithUndoEventArgs(Of ModelCompoundOption)) Handles Me.AddedCompoundOption
        AddHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf compOpt_ChangingStringID
    End Sub
    ' A compound option is removed from the model
    Private Sub me_RemovedCompoundOption(sender As Object, args As ModifiedListWithUndoEventArgs(Of ModelCompoundOption)) Handles Me.RemovedCompoundOption
        RemoveHandler CType(args.Item, BasicStringIdentified).ChangingStringID, AddressOf compOpt_ChangingStringID
    End Sub

    ' One of the Model's shared technology options is added to the model.
    Private Sub me_AddedSharedTechnologyOption(sender As Model, args As ModifiedListWithUndoEventArgs(Of SharedModelTechnologyOption)) Handles Me.AddedSharedTechnologyOption
        If args.Item.IsSelected Then
            _sharedSelOpts.Add(args.Item)
        End If
        If args.Item.Parent IsNot Nothing Then
            ' Options without a parent are not entered in this map.
            _sos2Shared.Item(args.Item.Parent) = args.Item
        End If
        AddHandler args.Item.ChangedIsSelected, AddressOf sharedTecOpt_IsSelectedChanged
    End Sub
    ' One of the Model's shared technology options is removed from the model.
    Private Sub me_RemovedSharedTechnologyOption(sender As Model, args As ModifiedListWithUndoEventArgs(Of SharedModelTechnologyOption)) Handles Me.RemovedSharedTechnologyOption
        If args.Item.IsSelected Then
            _sharedSelOpts.Remove(args.Item)
        End If
        If args.Item.Parent IsNot Nothing Then
            _sos2Shared.Remove(args.Item.Parent)
        End If
        RemoveHandler args.Item.ChangedIsSelected, AddressOf sharedTecOpt_IsSelectedChanged
    End Sub
    Private Sub mySharedTecOpts_CreateNewItem(forList As Object, ByRef item As SharedModelTechnologyOption) Handles mySharedTecOpts.CreateNewItem
        ' Shared options come only from duplicating system options, so the collection's new-item
        ' factory always throws. The shared collection is tied without a factory for the same
        ' reason.
        Throw New ApplicationError("Shared technology options cannot be created by the model.  They must be duplicated from SOSTechnologyOptions.")
    End Sub
    ' One of the Model's shared technology options is selected or deselected
    Private Sub sharedTecOpt_IsSelectedChanged(sender As TechnologyOption, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not args.NewValue Then
            _sharedSelOpts.Remove(CType(sender, BasicStringAndUniquelyIdentified).GUID)
        Else
            _sharedSelOpts.Add(CType(sender, SharedModelTechnologyOption))
        End If
    End Sub


    ' Ties all the collections to listen for and add appropriate hooks (or remove/replace them) when elements are replaced, added, and removed.
    Private Sub TieAllCollections()
        ' Each factory builds its temporary name against its own collection, so a newly created
        ' item does not collide with an existing name there.
        Call TieObservableCollectionOfEntityWithUndo(Me, myLocalTecOpts, NameOf(LocalTechnologyOptions), NameOf(TechnologyOption),
                                                     Function() New ModelTechnologyOption(Me, GenerateTempName(Of ModelTechnologyOption)("Technology Option", 1, myLocalTecOpts)))
        Call TieObservableCollectionOfEntityWithUndo(Me, myTecAreas, NameOf(TechnologyAreas), NameOf(TechnologyArea),
                                                     Function() New ModelTechnologyArea(Me, GenerateTempName(Of ModelTechnologyArea)("Area", 1, myTecAreas)))
        Call TieObservableCollectionOfEntityWithUndo(Me, myCompOpts, NameOf(CompoundOptions), NameOf(CompoundOption),
                                                     Function() New ModelCompoundOption(Me, GenerateTempName(Of ModelCompoundOption)("Compound Option", 1, myCompOpts)))
        ' Shared options come from the system of systems, so this list makes none of its own.
        Call TieObservableCollectionOfEntityWithUndo(Me, mySharedTecOpts, NameOf(SharedTechnologyOptions), "SharedTechnologyOption", Nothing)
        Call TieObservableCollectionOfEntityWithUndo(Me, myNecSuboptDeps, NameOf(NecessitationSuboptionDependencies), "NecessitationSuboptionDependency",
                                                     Function() New NecessitationModelSuboptionDependency(Me, GenerateTempName(Of NecessitationModelSuboptionDependency)("Necessitation Dependency", 1, myNecSuboptDeps)))
        Call TieObservableCollectionOfEntityWithUndo(Me, myObvSuboptDeps, NameOf(ObviationSuboptionDependencies), "ObviationSuboptionDependency",
                                                     Function() New ObviationModelSuboptionDependency(Me, GenerateTempName(Of ObviationModelSuboptionDependency)("Obviation Dependency", 1, myObvSuboptDeps)))
    End Sub

    ' Checks if the constraint may be added (only one cost and one probability constraint, unique names)
    Private Sub me_AddingConstraint(who As Model, args As ModifyingListEventArgs(Of ModelConstraint)) Handles Me.AddingConstraint
        ' The single-instance rules for cost and probability constraints are checked before name
        ' uniqueness. A second one is refused even if its name is unique.
        If TypeOf args.Item Is ModelCostConstraint AndAlso CostConstraint IsNot Nothing Then
            args.CancelWithReason("Only 1 cost constraint can be present in the model and one with the name """ &
                                  CostConstraint.StringID & """ already exists.", LogCategories.ERROR)
        ElseIf TypeOf args.Item Is ModelProbabilityConstraint AndAlso ProbabilityConstraint IsNot Nothing Then
            args.CancelWithReason("Only 1 total probability constraint can be present in the model and one with the name """ &
                                  ProbabilityConstraint.StringID & """ already exists.", LogCategories.ERROR)
        Else
            Call me_AddingEntity(args.Item, myCons, args)
        End If
    End Sub
    ' After a constraint has been added...
    Private Sub me_AddedConstraint(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles Me.AddedConstraint
        ' Cost goes to predefined and effective, probability to predefined and non-effective,
        ' anything else to user-defined and effective. The GUID of each predefined constraint is
        ' kept.
        If TypeOf args.Item Is ModelCostConstraint Then
            ' If the new constraint is a cost constraint...
            Call myPreDefCons.Add(args.Item)
            Call myEffCons.Add(args.Item)
            _costConID = CType(args.Item, BasicStringAndUniquelyIdentified).GUID
        ElseIf TypeOf args.Item Is ModelProbabilityConstraint Then
            ' If the new constraint is a total probability constraint...
            Call myPreDefCons.Add(args.Item)
            Call myNonEffCons.Add(args.Item)
            _probConID = CType(args.Item, BasicStringAndUniquelyIdentified).GUID
        Else
            ' If the new constraint is a user-defined constraint 
            Call myUserDefCons.Add(args.Item)
            Call myEffCons.Add(args.Item)
        End If
    End Sub
    ' After a constraint has been removed...
    Private Sub me_RemovedConstraint(who As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles Me.RemovedConstraint
        Dim conGUID = CType(args.Item, BasicStringAndUniquelyIdentified).GUID
        ' The constraint is removed from every subset without checking which of them hold it.
        Call myEffCons.Remove(conGUID)
        Call myNonEffCons.Remove(conGUID)
        Call myPreDefCons.Remove(conGUID)
        Call myUserDefCons.Remove(conGUID)
        If TypeOf args.Item Is ModelCostConstraint Then
            ' Cleared so the single-instance check no longer sees the removed constraint.
            _costConID = Guid.Empty
        ElseIf TypeOf args.Item Is ModelProbabilityConstraint Then
            _probConID = Guid.Empty
        End If
    End Sub
    ' Checks validity of trying to add a necessitation dependency to the model.
    Private Sub me_AddingNecessitationSuboptionDependency(who As Model, args As ModifyingListEventArgs(Of NecessitationModelSuboptionDependency)) Handles Me.AddingNecessitationSuboptionDependency
        me_AddingEntity(args.Item, myNecSuboptDeps, args)
    End Sub
    ' Checks validity of trying to add a obviation dependency to the model.
    Private Sub me_AddingObviationSuboptionDependency(who As Model, args As ModifyingListEventArgs(Of ObviationModelSuboptionDependency)) Handles Me.AddingObviationSuboptionDependency
        me_AddingEntity(args.Item, myObvSuboptDeps, args)
    End Sub
    Private Sub me_AddingTechnologyOption(who As Model, args As ModifyingListEventArgs(Of ModelTechnologyOption)) Handles Me.AddingTechnologyOption
        me_AddingEntity(args.Item, myLocalTecOpts, args)
    End Sub
    Private Sub me_AddingEntity(Of EntityT As IEntity)(e As EntityT, into As IReadOnlyKeyedCollection(Of Guid, EntityT), cancel As ReasonedCancelEventArgs)
        ' Names are unique only within the target collection. The same name may appear in two
        ' different collections of the model.
        If Not Identified.UtilFuncs.CheckIDUniqueness(CType(e, IStringIdentified), into) Then
            cancel.CancelWithReason("Cannot add " & e.GetTypeAndIDString() & " to " &
                GetTypeAndIDString() & ".  A " & e.TypeName & " by that name already exists.", LogCategories.ERROR)
        End If
    End Sub

    ' Validates a change in the start date
    Private Sub me_ChangingStartDate(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of DateTime)) Handles Me.ChangingStartDate
        args.CancelIfErrors(TestStartDate(args.NewValue, Nothing))
    End Sub
    Private Sub me_ChangingNumTimeIntervals(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingNumTimeIntervals
        args.CancelIfErrors(TestNumTimeIntervals(args.NewValue, Nothing))
    End Sub
    Private Sub me_ChangingTimeUnits(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of TimeAccumulation.Units)) Handles Me.ChangingTimeUnits
        args.CancelIfErrors(TestTimeUnits(args.NewValue, Nothing))
    End Sub
    Private Sub me_ChangingUtilization(who As Model, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingUtilization
        args.CancelIfErrors(TestUtilization(args.NewValue, Nothing))
    End Sub
    Private Sub me_ChangedStartDate(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of DateTime)) Handles Me.ChangedStartDate
        ' A new start date can push the end past the system end. The interval count is shortened
        ' instead of moving the start. If no valid end lies after the start, nothing is trimmed.
        If EndDate > mySOS.EndDate Then
            ' Constrain model num intervals
            Dim newEnd = _timeframeHelper.LastValidDate(mySOS.EndDate)
            If newEnd > StartDate Then
                Dim newNInt = NumTimeIntervals(StartDate, newEnd, True)
                ' The interval change joins the start date change's undo pack, so a single undo
                ' reverts both.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, Integer)(Me, StringID, "NumTimeIntervals", _timeframeHelper.NumTimeIntervals, newNInt,
                                                                                                 Sub(t) ResetNumTimeIntervals(t), Nothing, Nothing, ChangedNumTimeIntervalsEvent, Nothing,
                                                                                                 Sub(s) MyBase.RaisePropertyChanged(s), NUM_INCS_PROP, "NumTimeIntervals", String.Empty,
                                                                                                 args.UndoPack, Nothing, True)
            End If
        End If
    End Sub

    ' Verifies that a necessitation dependency may be renamed and if so raises the event corresponding to that renaming
    Private Sub necSubOptDep_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(who, myNecSuboptDeps, "Necessitation Suboption Dependency", args)
    End Sub
    ' Verifies that an obviation dependency may be renamed and if so raises the event corresponding to that renaming
    Private Sub obvSubOptDep_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(who, myObvSuboptDeps, "Obviation Suboption Dependency", args)
    End Sub
    ' Verifies that a constraint may be renamed and if so raises the event corresponding to that renaming
    Private Sub con_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(who, myCons, "Constraint", args)
    End Sub
    ' Verifies that a technology option may be renamed and if so raises the event corresponding to that renaming
    Private Sub tecOpt_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(who, myLocalTecOpts, "Technology option", args)
    End Sub
    ' Verifies that an area may be renamed and if so raises the event corresponding to that renaming
    Private Sub tecArea_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(who, myTecAreas, "Technology area", args)
    End Sub
    ' Verifies that a compound option may be renamed and if so raises the event corresponding to that renaming
    Private Sub compOpt_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        entity_ChangingStringID(who, myCompOpts, "Compound option", args)
    End Sub
    ' Verifies that an entity may be renamed and if so raises the event corresponding to that renaming
    Private Sub entity_ChangingStringID(Of KeyT, T As {Class, IStringIdentified})(who As IStringIdentified,
                                                                                  inCol As IReadOnlyKeyedCollection(Of KeyT, T),
                                                                                  tag As String,
                                                                                  args As ModifyingValueEventArgs(Of String))
        VerifyType(Of IStringIdentified, T)(who)
        VerifyChangingStringID(Of KeyT, T)(CType(who, T), inCol, tag, args)
    End Sub
    ' Ensures that the ID can be changed to the desired value
    Private Sub VerifyChangingStringID(Of KeyT, T As {Class, IStringIdentified})(who As T,
                                                                                 inCol As IReadOnlyKeyedCollection(Of KeyT, T),
                                                                                 tag As String,
                                                                                 args As ModifyingValueEventArgs(Of String))
        ' The context is set before the check, so a cancellation carries it.
        args.Context = tag & " name change"
        ' The entity being renamed is passed along with its proposed name.
        If Not Identified.UtilFuncs.CheckIDUniqueness(args.NewValue, CType(who, IStringIdentified), inCol) Then
            args.CancelWithReason(tag & " names must be unique and one with the name """ &
                                  args.NewValue & """ already exists in " & GetTypeAndIDString() & ".", LogCategories.ERROR)
        End If
    End Sub

    ''' <summary>
    ''' Every rename of a prototype is cancelled, whatever the new name.
    ''' </summary>
    Private Shared Sub prototype_ChangingStringID(proto As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        args.CancelWithReason("Model performance and reliability measure prototypes cannot be renamed.", LogCategories.ERROR)
    End Sub
    Private Sub mySOS_RemovedTechnologyOption(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.RemovedTechnologyOption
        Dim sharedOpt = GetSharedTechnologyOption(args.Item)
        If sharedOpt IsNot Nothing Then
            Dim idx = mySharedTecOpts.IndexOf(sharedOpt)
            ' Uses the system's undo pack, so undoing the system-level removal also brings back
            ' this model's shared copy.
            mySharedTecOpts.RemoveAt(idx, args.UndoPack)
        End If
    End Sub
    Private Sub mySOS_ChangedStartDate(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of DateTime)) Handles mySOS.ChangedStartDate
        ' Three cases. A model exactly aligned with the old start and duration follows the system.
        ' A model still inside the new window is left alone. Otherwise the start is shifted by the
        ' model's old offset from the system start.
        If StartDate = args.OldValue AndAlso
           [Duration] = who.Duration Then
            ' We are perfectly aligned with the new start date
            StartDate(args.UndoPack) = who.StartDate
#Disable Warning IDE0045 ' Convert to conditional expression
        ElseIf StartDate >= who.StartDate AndAlso
               EndDate <= who.EndDate Then
            ' We stay the same if nothing bad happens
#Enable Warning IDE0045 ' Convert to conditional expression
        Else
            ' We must increment so we don't leave the successor interval
            Dim offset = CInt(New TimeAccumulation(StartDate - args.OldValue, TimeUnits).InPrimaryUnits())
            StartDate(args.UndoPack) = IncrementDate(who.StartDate, offset)
        End If
    End Sub
    Private Sub mySOS_ChangedNumTimeIntervals(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles mySOS.ChangedNumTimeIntervals
        ' If the model had the system's old interval count in the same units, it takes the new
        ' count. If its end still fits, nothing changes. Otherwise the count is recomputed from
        ' the model's own start to the system end.
        If NumTimeIntervals = args.OldValue AndAlso
           TimeUnits = who.TimeUnits Then
            ' We are perfectly aligned with the new end date
            NumTimeIntervals(args.UndoPack) = who.NumTimeIntervals
#Disable Warning IDE0045 ' Convert to conditional expression
        ElseIf EndDate <= who.EndDate Then
            ' We stay the same if nothing bad happens
#Enable Warning IDE0045 ' Convert to conditional expression
        Else
            ' We must increment so we don't leave the successor interval
            Dim newNumIntervals = TimeframeProviderHelper.NumTimeIntervals(StartDate, who.EndDate, TimeUnits, False)
            NumTimeIntervals(args.UndoPack) = newNumIntervals
        End If
    End Sub
    Private Sub mySOS_ChangedTimeUnits(who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles mySOS.ChangedTimeUnits
        ' Same three-way rule as for the interval count. Here the aligned case requires the model
        ' to have had the system's old units and the same interval count.
        If NumTimeIntervals = who.NumTimeIntervals AndAlso
           TimeUnits = args.OldValue Then
            ' We are perfectly aligned with the new end date
            TimeUnits(args.UndoPack) = who.TimeUnits
#Disable Warning IDE0045 ' Convert to conditional expression
        ElseIf EndDate <= who.EndDate Then
            ' We stay the same if nothing bad happens
#Enable Warning IDE0045 ' Convert to conditional expression
        Else
            ' We must push back at least one time interval so we couldn't possibly leave the successor interval
            Dim sosEndDate As DateTime = who.EndDate
            Dim nInt = NumTimeIntervals
            Dim oNInt = who.NumTimeIntervals
            ' Stepping back by the smaller of the two interval counts keeps the window inside the
            ' system. For example, if the model has 12 intervals and the system has 6, the offset
            ' is -6.
            Dim offset As Integer = -Math.Min(nInt, oNInt)
            ' We have to track the new end date, so set start date to set the duration properly
            If TimeUnits = mySOS.TimeUnits Then
                ' Both units match here, so the start is set so the window ends at the system end,
                ' offset intervals back.
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, DateTime)(Me, StringID, "StartDate", _timeframeHelper.StartDate, who.IncrementDate(who.EndDate, offset),
                                                                                                  Nothing, Nothing, ChangedStartDateEvent, Nothing,
                                                                                                  Sub(s) MyBase.RaisePropertyChanged(s), START_DATE_PROP, "Start date", String.Empty,
                                                                                                  args.UndoPack, Util.UtilFuncs.FalseEqualsTester(Of DateTime).INSTANCE, True)
            Else
                ' The model's own interval count is measured back from the system end in the
                ' model's units. Only if that lands before the system start does the model adopt
                ' the system's units.
                Dim newSD = TimeframeProviderHelper.IncrementDate(sosEndDate, TimeUnits, -nInt, False)
                If newSD < who.StartDate Then
                    ' We might as well set the time units now if we aren't going to fix it all via StartDate adjust call
                    TimeUnits(args.UndoPack) = who.Duration.PrimaryUnits
                    StartDate(args.UndoPack) = TimeframeProviderHelper.IncrementDate(sosEndDate, TimeUnits, offset, False)
                Else
                    StartDate(args.UndoPack) = newSD
                End If
            End If
        End If
    End Sub
#End Region

#Region "Constructor Helpers"
    ''' <summary>
    ''' Clones each entity into this model and lets the ID map absorb the clone. When new UIDs are
    ''' made, the source is mapped to the clone's GUID so references to it can be redirected.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {IModelEntity, Entity})(from As IReadOnlyCollection(Of ET),
                                                              into As IKeyedCollection(Of Guid, ET),
                                                              copyUID As Boolean)
        For Each keyVal In from
            Dim cc = CType(DirectCast(keyVal, IModelEntity).Clone(Me, copyUID), ET)
            into.Add(cc)
            IDMapManager.AbsorbFrom(CType(cc, IEntity))
            If Not copyUID Then
                IDMapManager.Item(keyVal) = cc.GUID
            End If
        Next
    End Sub
    ''' <summary>
    ''' Like the other overload, but it also reports the clone GUID of the entity whose GUID equals
    ''' uid2Match. If none matches, uid2Assign keeps its incoming value.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {IModelEntity, Entity})(from As IReadOnlyCollection(Of ET),
                                                              into As IKeyedCollection(Of Guid, ET),
                                                              copyUID As Boolean,
                                                              uid2Match As Guid, ByRef uid2Assign As Guid)
        For Each keyVal In from
            Dim cc = CType(DirectCast(keyVal, IModelEntity).Clone(Me, copyUID), ET)
            into.Add(cc)
            If keyVal.GUID = uid2Match Then
                uid2Assign = cc.GUID
            End If
            ' Unlike the other overload, the ID map is updated only when new UIDs are made.
            If Not copyUID Then
                IDMapManager.AbsorbFrom(CType(cc, IEntity))
                IDMapManager.Item(keyVal) = cc.GUID
            End If
        Next
    End Sub
#End Region

End Class
