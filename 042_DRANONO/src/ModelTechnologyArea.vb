Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Logging
Imports Common.Events
Imports Common.Exceptions
Imports Common.Util

''' <summary>
''' Entity describing a TechnologyArea in the model context, and providing appropriate access to ModelTechnologyOptions
''' </summary>
''' <remarks></remarks>
<TypeName("model technology area")> _
Public Class ModelTechnologyArea
    Inherits TechnologyArea
    Implements IModelEntity

    ''' <summary>
    ''' Create a new technology area associated with the specified model
    ''' </summary>
    ''' <param name="model"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal model As Model)
        Me.New(model, String.Empty)
    End Sub

    ''' <summary>
    ''' Create a new ModelTechnologyArea associated with the specified model and having the specified name.
    ''' </summary>
    ''' <param name="model"></param>
    ''' <param name="name"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal model As Model, ByVal name As String)
        MyBase.New(model, name, False)
        ' The option list is kept sorted and starts with room for eight entries.
        myTecOpts = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologyOption)(8, SortType.Default)
        ' The view wraps myTecOpts itself, so Options always shows the current entries typed as
        ' TechnologyOption.
        _baseOptView = New KeyedCollectionBaseView(Of System.Guid, ModelTechnologyOption, TechnologyOption)(myTecOpts)
        _opts2Resolve = Nothing
        ' Assigning the WithEvents field hooks the handler for the model's RemovedTechnologyOption
        ' event.
        myModel = model
        ' The system of systems is taken from the model once, at construction.
        mySOS = myModel.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Constructs a new instance of ModelTechnologyArea associated with the specified model and having the specified name.
    ''' </summary>
    ''' <param name="model"></param>
    ''' <param name="name"></param>
    ''' <param name="noBaselineOpt">flag indicating whether baselines should be generated for this area, use False for normal situations.</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal model As Model, ByVal name As String, ByVal noBaselineOpt As Boolean)
        MyBase.New(model, name, False)
        myTecOpts = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologyOption)(8, SortType.Default)
        _baseOptView = New KeyedCollectionBaseView(Of System.Guid, ModelTechnologyOption, TechnologyOption)(myTecOpts)
        _opts2Resolve = Nothing
        myModel = model
        mySOS = myModel.SystemOfSystems
    End Sub

    ''' <summary>
    ''' Constructs a new technology area in the specified Model as a copy of the specified TechnologyArea
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="forModel"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As ModelTechnologyArea, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
        ' Option ids from the copy are stored, not the options, and they become entries only when
        ' ResolveAllReferences runs, so until then ModelOptions stays empty.
        MyBase.New(copy, forModel, copyUID)
        myTecOpts = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologyOption)(8, SortType.Default)
        _baseOptView = New KeyedCollectionBaseView(Of System.Guid, ModelTechnologyOption, TechnologyOption)(myTecOpts)
        _opts2Resolve = Nothing
        myModel = forModel
        mySOS = myModel.SystemOfSystems
        'add tech opts for the specified tech area
        _opts2Resolve = Common.Identified.UtilFuncs.ExtractUIDs(Of ModelTechnologyOption)(copy.myTecOpts, True)
    End Sub

    ''' <summary>
    ''' Constructs a new TechnologyArea as a copy of copy.
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal copy As ModelTechnologyArea, Optional ByVal copyUID As Boolean = False)
        ' Copies into the same model and, unlike the other copy constructor, gets a new id by
        ' default.
        Me.New(copy, copy.Model, copyUID)
    End Sub

    ''' <summary>
    ''' Description of this entity.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of ModelTechnologyArea)(Me, "Name")
        End Get
    End Property

#Region " Options "

    ''' <summary>
    ''' Provides list of Options that if specified as selected in a design must be included, this is a parent of myTechOptions
    ''' so that local and baseline options are included for user selection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ModelOptions As IKeyedCollectionWithUndo(Of Guid, ModelTechnologyOption)
        Get
            ' This is the live list, so changes made through it raise this area's option events.
            Return myTecOpts
        End Get
    End Property

#Region " TechnologyArea Options settings "

    ''' <summary>
    ''' Each action has four notices: before, after the before step, done with an undo pack, and
    ''' canceled.
    ''' </summary>
    Public Event AddingOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifyingListEventArgs(Of ModelTechnologyOption))
    Public Event AfterAddingOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifyingListEventArgs(Of ModelTechnologyOption))
    Public Event AddedOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
    Public Event AddOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifyListCanceledEventArgs(Of ModelTechnologyOption))
    Public Event RemovingOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifyingListEventArgs(Of ModelTechnologyOption))
    Public Event AfterRemovingOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifyingListEventArgs(Of ModelTechnologyOption))
    Public Event RemovedOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
    Public Event RemoveOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, ModifyListCanceledEventArgs(Of ModelTechnologyOption))
    Public Event MovingOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, MovingListItemEventArgs(Of ModelTechnologyOption))
    Public Event AfterMovingOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, MovingListItemEventArgs(Of ModelTechnologyOption))
    Public Event MovedOption As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, MovedListItemWithUndoEventArgs(Of ModelTechnologyOption))
    Public Event MoveOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologyArea, MoveListItemCanceledEventArgs(Of ModelTechnologyOption))

#End Region

    ''' <summary>
    ''' Read-only access; add, remove and move go through ModelOptions.
    ''' </summary>
    Public Overrides ReadOnly Property Options As IReadOnlyKeyedCollection(Of Guid, TechnologyOption)
        Get
            Return _baseOptView
        End Get
    End Property
    'for maintaining ADD/REMOVE fast
    Private ReadOnly _baseOptView As KeyedCollectionBaseView(Of System.Guid, ModelTechnologyOption, TechnologyOption)

    Private WithEvents myTecOpts As UIDObservableKeyedBindingListWithUndo(Of ModelTechnologyOption)

#End Region


    ''' <summary>
    ''' Option ids waiting to be turned into options by ResolveAllReferences; Nothing when none are
    ''' pending.
    ''' </summary>
    Private _opts2Resolve As System.Collections.Generic.ICollection(Of System.Guid)

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' Nothing means no ids are pending, either for a new area or once resolution has run.
        If _opts2Resolve IsNot Nothing Then
            ' An empty pending list only needs clearing; there is nothing to look up.
            If _opts2Resolve.Count = 0 Then
                _opts2Resolve = Nothing
            Else
                For Each oID As Guid In _opts2Resolve
                    Dim opt As ModelTechnologyOption = Nothing
                    ' The id is first mapped by myModel.ResolveID and then looked up in this
                    ' model's LocalTechnologyOptions, so a copy made for another model picks up
                    ' that model's options.
                    UtilFuncs.ResolveReference(Of Guid, ModelTechnologyOption, ModelTechnologyOption)(myModel.LocalTechnologyOptions, myModel.ResolveID(oID), opt, Me)
                    Me.myTecOpts.Add(opt)
                Next
                ' Cleared once used, so a second ResolveAllReferences call does not add the same
                ' options again.
                _opts2Resolve = Nothing
            End If
        End If
    End Sub

    Public Overrides Sub ClearAllData()
        MyBase.ClearAllData()
        ' Events are held back during Clear, so clearing does not raise per-option remove notices
        ' or build undo packs.
        myTecOpts.SuspendEvents()
        myTecOpts.Clear()
        myTecOpts.ResumeEvents()
    End Sub
    'collaborators and owner/parent
    Public Overrides Sub Detach()
        ' Setting the WithEvents fields to Nothing unhooks their handlers, so a detached area no
        ' longer follows option removals in the model.
        myModel = Nothing
        mySOS = Nothing
        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' The clone gets option ids only; they are resolved against forModel when ResolveAllReferences
    ''' runs.
    ''' </summary>
    Public Overridable Overloads Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
        Return New ModelTechnologyArea(Me, forModel, copyUID)
    End Function

    ''' <summary>
    ''' Clones within this area's own model.
    ''' </summary>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New ModelTechnologyArea(Me, copyUID)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' The same instance is always equal.
        If obj Is Me Then Return True
        Dim other As ModelTechnologyArea = TryCast(obj, ModelTechnologyArea)
        If other IsNot Nothing Then
            ' Field comparison is done by the = operator.
            Return Me = other
        Else
            Return False
        End If
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim ota As ModelTechnologyArea = TryCast(other, ModelTechnologyArea)
        If ota Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        ' Unequal counts end the test before the item-by-item comparison.
        If Not (Me.myTecOpts.Count = ota.myTecOpts.Count) Then Return False
        ' Options are matched by id through idMap, so areas in different models can compare equal.
        If Not Common.Entities.UtilFuncs.IDListEquality(Of ModelTechnologyOption, ModelTechnologyOption)(Me.myTecOpts, ota.myTecOpts, idMap) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' checks equality ignoring GUIDs
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Overloads Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim ota As ModelTechnologyArea = TryCast(other, ModelTechnologyArea)
        'the following is cloned from TechnologyArea, however the orig area method caused ModelTechnologyOption to go to TechnologyOption
        'do not want this since it invariably must compare false to a ModelTechnologyOption that has the same Name but a different type
        'however for this reason the test is not good enough if coming from the TechnologyArea code.

        ''''CODE COPIED FROM TAREA and modified slightly to avoid throwing error on casting if typeof other is ModelTechnologyOption
        If ota Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        If Not (Me.myTecOpts.Count = ota.myTecOpts.Count) Then Return False
        ' Options are compared as ModelTechnologyOption with the comparer that ignores GUIDs.
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of ModelTechnologyOption, ModelTechnologyOption)(Me.myTecOpts, ota.myTecOpts, IUniquelyIdentified.NonGUIDComparer(Of ModelTechnologyOption).INSTANCE) Then Return False
        Return True
    End Function

    Public Overloads Shared Operator =(ByVal o1 As ModelTechnologyArea, ByVal o2 As ModelTechnologyArea) As Boolean
        ' Covers the same instance and two Nothing values.
        If o1 Is o2 Then Return True
        'means the feature attributes are all the same
        If Not (CType(o1, TechnologyArea) = CType(o2, TechnologyArea)) Then Return False
        If Not (o1.myTecOpts.Count = o2.myTecOpts.Count) Then Return False
        'Note: below comparer is cloned from TechnologyArea, however the orig area comparer caused ModelTechnologyOption to go to TechnologyOption
        '      do not want this since it invariably must compare false to a ModelTechnologyOption that has the same Name but a different type
        '      with the change introduced here, this should no longer happen
        If Not Common.Collections.UtilFuncs.ItemListEquality(Of ModelTechnologyOption, ModelTechnologyOption)(o1.myTecOpts, o2.myTecOpts, Nothing) Then Return False
        Return True
    End Operator
    Public Overloads Shared Operator <>(ByVal o1 As ModelTechnologyArea, ByVal o2 As ModelTechnologyArea) As Boolean
        ' Defined as the exact negation of =.
        Return Not (o1 = o2)
    End Operator

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' The Options entry is written only when the area holds at least one option.
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of ModelTechnologyOption)(myTecOpts) Then
            into.AddObject("Options", Common.Identified.UtilFuncs.ExtractUIDs(Of ModelTechnologyOption)(myTecOpts, True))
        End If
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Only the ids are read here; the options are added later by ResolveAllReferences.
        _opts2Resolve = UtilFuncs.ExtractIDList(from, "Options", StringID, errLog, "No Options")
        Return errLog
    End Function

#Region " Event handlers "

    Private Sub myTecOpts_AddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.AddingItem
        ' The context text is built only when a listener exists, e.g. "Addition of <option type
        ' and id> to <area type and id>."
        If AddingOptionEvent IsNot Nothing Then
            args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & "."
            RaiseEvent AddingOption(Me, args)
        End If
    End Sub
    Private Sub myTecOpts_AfterAddingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.AfterAddingItem
        RaiseEvent AfterAddingOption(Me, args)
    End Sub
    Private Sub myTecOpts_AddedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.AddedItem
        ' Options is a view over myTecOpts, so its change notice is raised for every add.
        MyBase.RaisePropertyChanged(NameOf(Options))
        ' AddedOption is raised only when an undo pack was created.
        Dim uPack As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of ModelTechnologyOption)(myTecOpts, AddedOptionEvent, args, Me, "")
        If uPack IsNot Nothing Then RaiseEvent AddedOption(Me, New ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)(args, uPack))
    End Sub
    Private Sub myTecOpts_AddItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.AddItemCanceled
        RaiseEvent AddOptionCanceled(Me, args)
    End Sub
    Private Sub myTecOpts_RemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.RemovingItem
        If RemovingOptionEvent IsNot Nothing Then
            args.Context = "Removal of " & args.Item.GetTypeAndIDString() & " from " & GetTypeAndIDString() & "."
            RaiseEvent RemovingOption(Me, args)
        End If
    End Sub
    Private Sub myTecOpts_AfterRemovingItem(sender As Object, args As Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.AfterRemovingItem
        RaiseEvent AfterRemovingOption(Me, args)
    End Sub

    Private Sub myTecOpts_RemovedItem(sender As Object, args As Common.Events.ModifiedListEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.RemovedItem
        MyBase.RaisePropertyChanged(NameOf(Options))
        ' Removal uses the checked undo variant; RemovedOption is raised only when a pack comes
        ' back.
        Dim uPack As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of ModelTechnologyOption)(myTecOpts, RemovedOptionEvent, args, Me, "")
        If uPack IsNot Nothing Then RaiseEvent RemovedOption(Me, New ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)(args, uPack))
    End Sub
    Private Sub myTecOpts_RemoveItemCanceled(sender As Object, args As Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.RemoveItemCanceled
        RaiseEvent RemoveOptionCanceled(Me, args)
    End Sub

    Private Sub myTecOpts_MovingItem(sender As Object, args As MovingListItemEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.MovingItem
        If MovingOptionEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of ModelTechnologyOption)(Me, args)
            RaiseEvent MovingOption(Me, args)
        End If
    End Sub
    Private Sub myTecOpts_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.AfterMovingItem
        RaiseEvent AfterMovingOption(Me, args)
    End Sub
    Private Sub myTecOpts_MovedItem(sender As Object, args As MovedListItemEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.MovedItem
        MyBase.RaisePropertyChanged(NameOf(Options))
        ' The move undo is built only when MovedOption has a listener.
        If MovedOptionEvent IsNot Nothing Then
            Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of ModelTechnologyOption)(Me, myTecOpts, args)
            RaiseEvent MovedOption(Me, New MovedListItemWithUndoEventArgs(Of ModelTechnologyOption)(args, undo))
        End If
    End Sub
    Private Sub myTecOpts_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of ModelTechnologyOption)) Handles myTecOpts.MoveItemCanceled
        RaiseEvent MoveOptionCanceled(Me, args)
    End Sub
    Private Sub myTecOpts_CreateNewItem(forList As Object, ByRef item As ModelTechnologyOption) Handles myTecOpts.CreateNewItem
        ' Options must come from the model's own list, so any request through the collection to
        ' make a new item throws.
        Throw New ApplicationError("A technology area cannot create new technology options via its collection.")
    End Sub


    ''' <summary>
    ''' Monitor model's event to detect whether a technology option has been removed and remove it from underlying collection
    ''' of myTechOptions so that the removal event was propagated.
    ''' 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub myModel_RemovedTechnologyOption(sender As Model, args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles myModel.RemovedTechnologyOption
        ' Not every model option belongs to this area, so only options held here are removed.
        If myTecOpts.Contains(args.Item) Then
            ' The model's undo pack is passed on, so undoing the model's removal also undoes this
            ' area's removal.
            myTecOpts.Remove(args.Item, args.UndoPack)
        End If
    End Sub

#End Region


#Region " Member variables and properties "

    Protected WithEvents myModel As Model
    Public ReadOnly Property Model As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property

    Protected WithEvents mySOS As SystemOfSystems
    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

#End Region

End Class
