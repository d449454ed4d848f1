' Provides value equality, disposal, archive round-tripping and list-event handling for a
' SystemOfSystems. Serialize writes the timeframe and flag settings, then the entity lists, then
' the four constraint subsets as UID order lists. Deserialize clears everything, reads each value
' with a default, rebuilds the entity lists, and only then reorders the subsets by the saved UIDs.
' The myTecOpts collection events are relayed as SystemOfSystems events. Added and removed items
' are also wrapped with an undo pack, and that wrapped event is what keeps the selection set and
' shared upgrades current.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Collections
Imports Common.Time
Imports Common.Exceptions
Imports Common.Entities
Imports Common.Undoing
Imports Common.Identified
Imports Common.Tuples
Imports Common.Serialization
Imports Common.Reflection
Imports Common.Logging
Imports Common.Events
Imports Common.Databinding

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

#Region "Operators"

    ''' <summary>
    ''' Checks get cheaper-first: reference identity, then base StructureNode equality, then counts
    ''' and flags, and only then element-by-element list and dictionary comparisons. The four
    ''' constraint subsets are compared with UniquelyIdentifiedComparer, while myCons, options,
    ''' dependencies, models, areas and compound options are passed Nothing as the comparer.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As SystemOfSystems, ByVal o2 As SystemOfSystems) As Boolean

        ' Same reference, including both being Nothing, is equal without looking at any field.
        If o1 Is o2 Then
            Return True
        ElseIf Not CType(o1, StructureNode) = CType(o2, StructureNode) Then
            Return False
        ElseIf o1.myObvSuboptDeps.Count <> o2.myObvSuboptDeps.Count OrElse _
            o1.myNecSuboptDeps.Count <> o2.myNecSuboptDeps.Count OrElse _
            o1.UseSuboptionDependencies <> o2.UseSuboptionDependencies Then
            Return False
        ElseIf o1.StartDate <> o2.StartDate OrElse _
            o1.NumTimeIntervals <> o2.NumTimeIntervals OrElse _
            o1.TimeUnits <> o2.TimeUnits OrElse _
            o1.myTecOpts.Count <> o2.myTecOpts.Count OrElse _
            o1._costConID <> o2._costConID OrElse _
            o1._probConID <> o2._probConID OrElse _
            o1._modelMults.Count <> o2._modelMults.Count OrElse _
            o1.myModels.Count <> o2.myModels.Count OrElse _
            o1.myCons.Count <> o2.myCons.Count OrElse _
            o1.myEffCons.Count <> o2.myEffCons.Count OrElse _
            o1.myNonEffCons.Count <> o2.myNonEffCons.Count OrElse _
            o1.myPreDefCons.Count <> o2.myPreDefCons.Count OrElse _
            o1.myUserDefCons.Count <> o2.myUserDefCons.Count OrElse _
            o1.myTecAreas.Count <> o2.myTecAreas.Count OrElse _
            o1.myCompOpts.Count <> o2.myCompOpts.Count OrElse _
            o1.UseTechnologyOptions <> o2.UseTechnologyOptions OrElse _
            o1.UseTechnologyAreas <> o2.UseTechnologyAreas Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSConstraint, SOSConstraint)(o1.myEffCons, o2.myEffCons, UniquelyIdentifiedComparer(Of SOSConstraint).INSTANCE) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSConstraint, SOSConstraint)(o1.myNonEffCons, o2.myNonEffCons, UniquelyIdentifiedComparer(Of SOSConstraint).INSTANCE) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSConstraint, SOSConstraint)(o1.myPreDefCons, o2.myPreDefCons, UniquelyIdentifiedComparer(Of SOSConstraint).INSTANCE) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSConstraint, SOSConstraint)(o1.myUserDefCons, o2.myUserDefCons, UniquelyIdentifiedComparer(Of SOSConstraint).INSTANCE) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSConstraint, SOSConstraint)(o1.myCons, o2.myCons, Nothing) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSTechnologyOption, SOSTechnologyOption)(o1.myTecOpts, o2.myTecOpts, Nothing) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of NecessitationSOSSuboptionDependency, NecessitationSOSSuboptionDependency)(o1.myNecSuboptDeps, o2.myNecSuboptDeps, Nothing) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of ObviationSOSSuboptionDependency, ObviationSOSSuboptionDependency)(o1.myObvSuboptDeps, o2.myObvSuboptDeps, Nothing) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of Model, Model)(o1.myModels, o2.myModels, Nothing) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of Guid, Integer, Integer)(o1._modelMults, o2._modelMults, Nothing) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSTechnologyArea, SOSTechnologyArea)(o1.myTecAreas, o2.myTecAreas, Nothing) Then
            Return False
        ElseIf Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSCompoundOption, SOSCompoundOption)(o1.myCompOpts, o2.myCompOpts, Nothing) Then
            Return False
        Else
            Return True
        End If

    End Operator

    ''' <summary>
    ''' Defined as the negation of =, so the two operators can never disagree.
    ''' </summary>
    Public Shared Operator <>(ByVal o1 As SystemOfSystems, ByVal o2 As SystemOfSystems) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region 'Operators

#Region "IDisposable"

    ''' <summary>
    ''' Standard dispose pattern: the timeframe helper is disposed only on the explicit path and at
    ''' most once, because _disposedValue guards it. The flag is set even when disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _disposedValue Then
            If disposing Then
                _timeframeHelper.Dispose()
            End If
        End If
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Suppresses finalization because Dispose(True) has already released the helper.
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'IDisposable

#Region "Serialization"

    ''' <summary>
    ''' Base node data is written first, then scalar settings, then entity lists. Constraint subsets
    ''' have no entity data of their own in the archive; only their member order is saved as UID
    ''' lists, which Deserialize applies after myCons is rebuilt.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        into.AddDate("StartDate", Me.StartDate)
        into.AddInt32("NumTimeIntervals", Me.NumTimeIntervals)
        into.AddByte("TimeUnits", CByte(Me.TimeUnits))
        ' An empty multiplicity map is not written at all; Deserialize then falls back to a new
        ' empty dictionary.
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(_modelMults) Then
            into.AddObject("Multiplicities", _modelMults)
        End If
        into.AddBoolean("UseSuboptionDependencies", Me.UseSuboptionDependencies)
        into.AddBoolean("UseTechnologyOptions", Me.UseTechnologyOptions)
        into.AddBoolean("UseTechnologyAreas", Me.UseTechnologyAreas)

        Common.Entities.UtilFuncs.SerializeEntities(into, myModels, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myCons, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myNecSuboptDeps, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myObvSuboptDeps, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myTecAreas, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myCompOpts, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myTecOpts, typeTag, errLog)
        ' Each subset order is stored only when the subset has members. Deserialize reads an
        ' absent key through ExtractIDList and hands the result to MatchOrder.
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myPreDefCons) Then into.AddObject("PreDefConOrder", Common.Identified.UtilFuncs.ExtractUIDs(myPreDefCons, True))
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myUserDefCons) Then into.AddObject("UserDefConOrder", Common.Identified.UtilFuncs.ExtractUIDs(myUserDefCons, True))
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myEffCons) Then into.AddObject("EffConOrder", Common.Identified.UtilFuncs.ExtractUIDs(myEffCons, True))
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myNonEffCons) Then into.AddObject("NonEffConOrder", Common.Identified.UtilFuncs.ExtractUIDs(myNonEffCons, True))

        Return errLog

    End Function

    ''' <summary>
    ''' ClearAllData runs first so loaded entities are not merged into existing ones. Every scalar
    ''' has a default for archives that lack the key, so a partial archive still gives a usable
    ''' timeframe.
    ''' </summary>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

        ClearAllData()

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Default timeframe starts on 1 January of next year. For example, when run during year Y
        ' the start is 1 January Y+1, and the interval default is the span from there to ten years
        ' later, expressed in YEARS units.
        Dim oneYearOut As New Date(System.DateTime.Now.Year + 1, 1, 1)
        Dim tenYearsNextDay As Date = TimeframeProviderHelper.IncrementDate(oneYearOut, TimeAccumulation.Units.YEARS, 10, False)
        Dim tenYearsPeriod As New TimeAccumulation(tenYearsNextDay - oneYearOut, TimeAccumulation.Units.YEARS)

        Dim u As New UndoPack("") With {.IsStacked = True}

        _timeframeHelper.StartDate = Common.Serialization.UtilFuncs.ExtractDate(from, "StartDate", oneYearOut, errLog, StringID, String.Empty)
        _timeframeHelper.NumTimeIntervals = Common.Serialization.UtilFuncs.ExtractInt32(from, "NumTimeIntervals", CInt(tenYearsPeriod.PrimaryUnitsOnly), errLog, StringID, String.Empty)
        _timeframeHelper.TimeUnits = CType(Common.Serialization.UtilFuncs.ExtractByte(from, "TimeUnits", CByte(TimeAccumulation.Units.YEARS), errLog, StringID, String.Empty), TimeAccumulation.Units)
        ' Nothing is passed as the log instead of errLog, so problems reading this key are not
        ' recorded there. This matters because Serialize omits the key whenever the map is empty.
        _modelMults = Common.Serialization.UtilFuncs.ExtractObject(Of Common.Collections.IDictionary(Of Guid, Integer))(from, "Multiplicities", New Common.Collections.Dictionary(Of Guid, Integer)(), Nothing, StringID, String.Empty)

        ' Each flag defaults to True when missing from the archive.
        _bools(Bools.USE_SUBOPTION_DEPENDENCIES) = Common.Serialization.UtilFuncs.ExtractBoolean(from, "UseSuboptionDependencies", True, errLog, StringID, String.Empty)
        _bools(Bools.USE_TECHNOLOGY_OPTIONS) = Common.Serialization.UtilFuncs.ExtractBoolean(from, "UseTechnologyOptions", True, errLog, StringID, String.Empty)
        ' The technology variables flag is never written by Serialize and is always cleared on
        ' load; outside this method only ResetUseTechnologyVariables sets it.
        _bools(Bools.USE_TECHNOLOGY_VARIABLES) = False
        _bools(Bools.USE_TECHNOLOGY_AREAS) = Common.Serialization.UtilFuncs.ExtractBoolean(from, "UseTechnologyAreas", True, errLog, StringID, String.Empty)

        Dim sl As SerializationListener = New SystemOfSystems.SerializationListener(Me, errLog)

        ' Models are restored before constraints, dependencies, compound options, areas and
        ' options, with Me passed as the owner of each loaded entity.
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myModels, False, Me)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myCons, False, Me)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myNecSuboptDeps, False, Me)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myObvSuboptDeps, False, Me)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myCompOpts, False, Me)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myTecAreas, False, Me)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myTecOpts, False, Me)

        Dim pd As System.Collections.Generic.ICollection(Of Guid) = Nothing
        Dim ud As System.Collections.Generic.ICollection(Of Guid) = Nothing
        Dim e As System.Collections.Generic.ICollection(Of Guid) = Nothing
        Dim ne As System.Collections.Generic.ICollection(Of Guid) = Nothing

        ' Order lists are read only after all entity lists exist, so MatchOrder works on subsets
        ' whose constraints are already loaded.
        pd = UtilFuncs.ExtractIDList(from, "PreDefConOrder", Me.StringID, Nothing, String.Empty)
        ud = UtilFuncs.ExtractIDList(from, "UserDefConOrder", Me.StringID, Nothing, String.Empty)
        e = UtilFuncs.ExtractIDList(from, "EffConOrder", Me.StringID, Nothing, String.Empty)
        ne = UtilFuncs.ExtractIDList(from, "NonEffConOrder", Me.StringID, Nothing, String.Empty)

        ' Each subset is matched to its saved UID order together with that subset's own
        ' RemovingItem handler.
        MatchOrder(ud, myUserDefCons, AddressOf myUserDefCons_RemovingItem)
        MatchOrder(pd, myPreDefCons, AddressOf myPreDefCons_RemovingItem)
        MatchOrder(ne, myNonEffCons, AddressOf myNonEffCons_RemovingItem)
        MatchOrder(e, myEffCons, AddressOf myEffCons_RemovingItem)

        Return errLog

    End Function

#End Region 'Serialization

#Region "Properties"

#Region "Database Interaction Properties"

    ''' <summary>
    ''' These setters write straight to _timeframeHelper and _bools. Unlike the entity list paths in
    ''' this file, they raise no event and record no undo entry here.
    ''' </summary>
    Protected Sub ResetNumTimeIntervals(ByVal toVal As Integer)
        _timeframeHelper.NumTimeIntervals = toVal
    End Sub
    Protected Sub ResetStartDate(ByVal toVal As DateTime)
        _timeframeHelper.StartDate = toVal
    End Sub
    Protected Sub ResetTimeUnits(ByVal toUnits As Common.Time.TimeAccumulation.Units)
        _timeframeHelper.TimeUnits = toUnits
    End Sub
    Protected Sub ResetUseSuboptionDependencies(toVal As Boolean)
        _bools(Bools.USE_SUBOPTION_DEPENDENCIES) = toVal
    End Sub
    Protected Sub ResetUseTechnologyOptions(toVal As Boolean)
        _bools(Bools.USE_TECHNOLOGY_OPTIONS) = toVal
    End Sub
    Protected Sub ResetUseTechnologyAreas(toVal As Boolean)
        _bools(Bools.USE_TECHNOLOGY_AREAS) = toVal
    End Sub
    ''' <summary>
    ''' This is the only setter for the technology variables flag shown here, and Deserialize resets
    ''' that flag to False.
    ''' </summary>
    Protected Sub ResetUseTechnologyVariables(toVal As Boolean)
        _bools(Bools.USE_TECHNOLOGY_VARIABLES) = toVal
    End Sub

#End Region 'Database Interaction Properties

#End Region 'Properties 

#Region "EventsHandling"

#Region "Models"

    ''' <summary>
    ''' Supplies the item for a list-driven "create new" request: a Model owned by Me, named with a
    ''' temporary name generated from "Model" against the current myModels.
    ''' </summary>
    Protected Overridable Sub myModels_CreateNewItem(ByVal forList As Object, ByRef item As Model) Handles myModels.CreateNewItem

        item = New Model(Me, Common.Identified.UtilFuncs.GenerateTempName("Model", 1, myModels, False, False))

    End Sub

    ''' <summary>
    ''' Keeps _selMods in step with the selection state of newly added models, and subscribes to
    ''' name and selection changes so later edits are tracked. The undo pack is unused here but lets
    ''' overrides record their own steps.
    ''' </summary>
    Protected Overridable Sub OnAddedModel(ByVal m As Model, ByVal undos As IUndoPack)

        If m.IsSelected Then
            _selMods.Add(m)
        End If

        AddHandler m.ChangingStringID, AddressOf model_ChangingStringID
        AddHandler m.ChangedIsSelected, AddressOf model_IsSelectedChanged

    End Sub
    ''' <summary>
    ''' Mirrors OnAddedModel. A removed model loses its multiplicity entry, and an undo step
    ''' restores the old value; a model with multiplicity 3 records a change from 3 to 0. Handlers
    ''' are detached so the removed model no longer affects _selMods.
    ''' </summary>
    Protected Overridable Sub OnRemovedModel(ByVal m As Model, ByVal undos As IUndoPack)

        Dim oldMult As Integer = 0
        If _modelMults.TryGetValue(m.GUID, oldMult) Then
            _modelMults.Remove(m.GUID)
            undos.Add(New UndoablePropertyChange(Me, MULTIPLICITY_PROP, oldMult, 0, "Change model multiplicity from " & oldMult & " to 0.", m))
        End If

        If m.IsSelected Then
            _selMods.Remove(m)
        End If

        RemoveHandler m.ChangingStringID, AddressOf model_ChangingStringID
        RemoveHandler m.ChangedIsSelected, AddressOf model_IsSelectedChanged

    End Sub
    ''' <summary>
    ''' Routes the class's own event to an overridable method so derived classes can extend
    ''' add/remove behaviour without re-subscribing.
    ''' </summary>
    Private Sub me_AddedModel(ByVal sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles Me.AddedModel
        OnAddedModel(args.Item, args.UndoPack)
    End Sub
    Private Sub me_RemovedModel(ByVal sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles Me.RemovedModel
        OnRemovedModel(args.Item, args.UndoPack)
    End Sub
#End Region 'Models

#Region "Technology Options"

    ''' <summary>
    ''' Validation of a new option is delegated to the shared me_AddingEntity logic against
    ''' myTecOpts, which can act on args before the add completes.
    ''' </summary>
    Private Sub me_AddingTechnologyOption(who As SystemOfSystems, args As ModifyingListEventArgs(Of SOSTechnologyOption)) Handles Me.AddingTechnologyOption
        Me.me_AddingEntity(args.Item, myTecOpts, args)
    End Sub
    ''' <summary>
    ''' Runs only when the undo-wrapped AddedTechnologyOption event is raised. It keeps _selOpts
    ''' matching selected options, and shared upgrades are reset because the option set changed.
    ''' </summary>
    Private Sub me_AddedTechnologyOption(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles Me.AddedTechnologyOption
        If args.Item.IsSelected Then
            _selOpts.Add(args.Item)
        End If

        ResetSharedSharedUpgrades()
    End Sub
    ''' <summary>
    ''' Mirror of the add handler. A removed selected option leaves _selOpts, and shared upgrades
    ''' are recomputed.
    ''' </summary>
    Private Sub me_RemovedTechnologyOption(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles Me.RemovedTechnologyOption
        If args.Item.IsSelected Then
            _selOpts.Remove(args.Item)
        End If

        ResetSharedSharedUpgrades()
    End Sub

#Region "CollectionEventHandling"

    ''' <summary>
    ''' With no subscribers the context string is not built and the event is skipped. Otherwise args
    ''' carries a readable description of the pending addition to listeners.
    ''' </summary>
    Private Sub myTecOpts_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.AddingItem

        If AddingTechnologyOptionEvent Is Nothing Then Return
        args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & "."
        RaiseEvent AddingTechnologyOption(Me, args)

    End Sub
    Private Sub myTecOpts_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.AfterAddingItem

        RaiseEvent AfterAddingTechnologyOption(Me, args)

    End Sub
    ''' <summary>
    ''' Order matters: handlers are attached and the property change raised before the undo pack is
    ''' created. AddedTechnologyOption is raised only when CreateUndoableListInsert returns a pack,
    ''' so when it returns Nothing, me_AddedTechnologyOption never runs and _selOpts is not updated.
    ''' </summary>
    Private Sub myTecOpts_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.AddedItem

        AddHandler args.Item.ChangingStringID, AddressOf tecOpt_ChangingStringID
        AddHandler args.Item.ChangedIsSelected, AddressOf tecOpt_IsSelectedChanged
        MyBase.RaisePropertyChanged("TechnologyOptions")

        Dim u As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(myTecOpts, AddedTechnologyOptionEvent, args, Me, "")
        If u IsNot Nothing Then
            RaiseEvent AddedTechnologyOption(Me, New ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)(args, u))
        End If

    End Sub
    Private Sub myTecOpts_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.AddItemCanceled

        RaiseEvent AddTechnologyOptionCanceled(Me, args)

    End Sub
    Private Sub myTecOpts_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.RemovingItem

        If RemovingTechnologyOptionEvent Is Nothing Then Return
        args.Context = "Removal of " & args.Item.GetTypeAndIDString() & " from " & GetTypeAndIDString() & "."
        RaiseEvent RemovingTechnologyOption(Me, args)

    End Sub
    Private Sub myTecOpts_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.AfterRemovingItem

        RaiseEvent AfterRemovingTechnologyOption(Me, args)

    End Sub
    ''' <summary>
    ''' Same sequence as AddedItem, using the checked remove helper. Only a non-Nothing undo pack
    ''' triggers RemovedTechnologyOption and, through it, the _selOpts and upgrade updates.
    ''' </summary>
    Private Sub myTecOpts_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.RemovedItem

        RemoveHandler args.Item.ChangingStringID, AddressOf tecOpt_ChangingStringID
        RemoveHandler args.Item.ChangedIsSelected, AddressOf tecOpt_IsSelectedChanged
        MyBase.RaisePropertyChanged("TechnologyOptions")

        Dim u As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(myTecOpts, RemovedTechnologyOptionEvent, args, Me, "")
        If u IsNot Nothing Then
            RaiseEvent RemovedTechnologyOption(Me, New ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)(args, u))
        End If

    End Sub
    Private Sub myTecOpts_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.RemoveItemCanceled

        RaiseEvent RemoveTechnologyOptionCanceled(Me, args)

    End Sub
    ''' <summary>
    ''' Like the adding and removing relays, the move context is built only when someone listens to
    ''' MovingTechnologyOption.
    ''' </summary>
    Private Sub myTecOpts_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.MovingItem

        If MovingTechnologyOptionEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Me, args)
        RaiseEvent MovingTechnologyOption(Me, args)

    End Sub
    ''' <summary>
    ''' After-move notification is relayed unconditionally, with the args unchanged from the
    ''' collection.
    ''' </summary>
    Private Sub myTecOpts_AfterMovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of SOSTechnologyOption)) Handles myTecOpts.AfterMovingItem

        RaiseEvent AfterMovingTechnologyOption(Me, args)

    End Sub

#End Region  'Collection Event Handling

#End Region 'Technology Options

#End Region 'Event Handling

End Class
