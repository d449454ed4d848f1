Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Exceptions

''' <summary>
''' A subtype of <see cref="TechnologyOption"/> that is associated with a <see cref="SystemOfSystems"/>.  Each of its <see cref="TechnologySuboption"/>s
''' will also be of type <see cref="SOSTechnologySuboption"/>, which defines the same relationships.
''' </summary>
<Common.Util.TypeName("system of systems technology option")>
Public Class SOSTechnologyOption
    Inherits TechnologyOption
    Implements ISOSEntity

#Region "Private Attributes"

    Protected WithEvents mySOS As SystemOfSystems


    Private WithEvents mySubopts As UIDObservableKeyedBindingListWithUndo(Of SOSTechnologySuboption)
    ''' <summary>
    ''' The subset of mySubopts whose IsSelected flag is true. It is kept in step only by the add,
    ''' remove and IsSelectedChanged handlers, never by direct edits elsewhere in this class.
    ''' </summary>
    Private ReadOnly _selSubopts As UIDKeyedCollection(Of SOSTechnologySuboption)

    ''' <summary>
    ''' Guid.Empty after ClearAllData until a baseline is created or deserialized.
    ''' </summary>
    Private _mbtSuboptID As Guid

    ''' <summary>
    ''' These views expose the typed collections as TechnologySuboption collections for the base
    ''' class overrides.
    ''' </summary>
    Private ReadOnly _baseSuboptView As KeyedCollectionBaseView(Of Guid, SOSTechnologySuboption, TechnologySuboption)
    Private ReadOnly _baseSelSuboptView As KeyedCollectionBaseView(Of Guid, SOSTechnologySuboption, TechnologySuboption)

#End Region 'Private Attributes

#Region "Events Pertaining to Direct Members"

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event AddingSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifyingListEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event AfterAddingSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifyingListEventArgs(Of SOSTechnologySuboption))


    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event AddedSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event AddSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifyListCanceledEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event RemovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifyingListEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event AfterRemovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifyingListEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event RemovedSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event RemoveSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, ModifyListCanceledEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event MovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, MovingListItemEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event AfterMovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, MovingListItemEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event MovedSuboption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, MovedListItemWithUndoEventArgs(Of SOSTechnologySuboption))

    ''' <summary>
    ''' Forwards the event from <see cref="mySubopts"/>.
    ''' </summary>
    Public Event MoveSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyOption, MoveListItemCanceledEventArgs(Of SOSTechnologySuboption))


#End Region 'Events Pertaining to Direct Members

#Region "Properties"

    ''' <inheritdoc cref="ISOSEntity.SystemOfSystems" />
    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property


    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SOSTechnologyOption)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="TechnologySuboption"/>s in this technology option that are contained within the 
    ''' <see cref="SystemOfSystems"/> that 
    ''' owns this option.  Those technology suboptions can be selected or deselected.
    ''' </summary>
    Public ReadOnly Property SOSSuboptions As IKeyedCollectionWithUndo(Of Guid, SOSTechnologySuboption)
        Get
            Return mySubopts
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="TechnologySuboption"/>s in this technology option that are contained within the 
    ''' <see cref="SystemOfSystems"/> that 
    ''' owns this option, that are selected.
    ''' </summary>
    Public ReadOnly Property SelectedSOSSuboptions As IReadOnlyKeyedCollection(Of Guid, SOSTechnologySuboption)
        Get
            Return _selSubopts
        End Get
    End Property


    ''' <summary>
    ''' Returns the <see cref="TechnologySuboption"/>s in this technology option.  Those technology suboptions
    ''' can be selected or deselected.
    ''' </summary>
    Public Overrides ReadOnly Property Suboptions As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
        Get
            Return _baseSuboptView
        End Get
    End Property

    ''' <summary>
    ''' Returns the <see cref="TechnologySuboption"/>s in this technology option that are selected.
    ''' </summary>
    Public Overrides ReadOnly Property SelectedSuboptions As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
        Get
            Return _baseSelSuboptView
        End Get
    End Property

    ''' <summary>
    ''' The special suboption that represents the baseline technology that will be used if no actions are taken on affected assets.
    ''' This is one of the options in
    ''' <see cref="TechnologyOption.Suboptions"/> property collection.
    ''' It is always selected and is active in all actions.
    ''' </summary>
    Public ReadOnly Property MaintainBaselineSuboption As SOSTechnologySuboption
        Get
            ' TryGetItem leaves mbs as Nothing when the ID is not in the list, for example after
            ' ClearAllData or a failed load.
            Dim mbs As SOSTechnologySuboption = Nothing
            mySubopts.TryGetItem(_mbtSuboptID, mbs)
            Return mbs
        End Get
    End Property

    ''' <summary>
    ''' The special suboption that represents the baseline technology that will be used if no actions are taken on affected assets.
    ''' The creation of state is managed by the owning <see cref="TechnologyType"/>.  This suboption can be disabled, but never replaced,
    ''' i.e., it represents the technology that is used if nothing is done.
    ''' </summary>
    Public Overrides ReadOnly Property BaselineSuboption As TechnologySuboption
        Get
            Return MaintainBaselineSuboption
        End Get
    End Property

#End Region 'Properties

#Region "Public Methods"

    ''' <inheritdoc/>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New SOSTechnologyOption(Me, copyUID)
    End Function

    ''' <inheritdoc cref="ISOSEntity.Clone" />
    Public Overridable Overloads Function Clone(ByVal forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
        Return New SOSTechnologyOption(Me, forSOS, copyUID)
    End Function

    ''' <summary>
    ''' Calls the parent implementation and then resolves all references in the owning entities to the items in this technology option.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Suboptions resolve after the base, so anything the base resolves is already in place.
        For Each sub1 In mySubopts
            sub1.ResolveAllReferences()
        Next sub1
    End Sub

    ''' <summary>
    ''' Clears the parent reference and calls the parent implementation.
    ''' </summary>
    Public Overrides Sub Detach()
        ' The SOS reference is dropped before the base detaches.
        mySOS = Nothing
        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' Unparents and removes all owned data including the suboptions.
    ''' </summary>
    Public Overrides Sub ClearAllData()
        ' While events are suspended, the clear sends nothing to the handlers. That includes the
        ' guard that cancels removal of the baseline suboption, so this is the path by which the
        ' baseline can leave the list.
        mySubopts.SuspendEvents()
        For Each sub1 In mySubopts
            RemoveHandler sub1.ChangingStringID, AddressOf subOpt_ChangingStringID
            RemoveHandler sub1.ChangedIsSelected, AddressOf subOpt_IsSelectedChanged
        Next sub1
        Common.Entities.UtilFuncs.DetachEntities(mySubopts)
        mySubopts.Clear()
        ' The selected registry is cleared by hand because no RemovedSuboption event reaches
        ' me_RemovedTechnologyOption while events are suspended.
        _selSubopts.Clear()
        mySubopts.ResumeEvents()
        ' From here until a new baseline is set, MaintainBaselineSuboption and BaselineSuboption
        ' return Nothing.
        _mbtSuboptID = Guid.Empty
    End Sub

    ''' <summary>
    ''' Returns true when <paramref name="obj"/> is an equivalent object (same type, same property values).
    ''' </summary>
    Public Overrides Function equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As SOSTechnologyOption = TryCast(obj, SOSTechnologyOption)
        If other Is Nothing Then Return False
        ' Uses the = operator, which compares suboptions with no ID map, unlike the idMap
        ' overload.
        Return Me = other
    End Function
    ''' <inheritdoc />
    Public Overrides Function equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim myOther As SOSTechnologyOption = TryCast(other, SOSTechnologyOption)
        If myOther Is Nothing Then Return False
        ' The base class also checks that both are the same type.
        If Not MyBase.equals(other, idMap) Then Return False 'the base class decides for us if it's the same type
        ' Differing counts short-circuit before the item-by-item comparison.
        If mySubopts.Count <> myOther.mySubopts.Count Then Return False
        Return Common.Entities.UtilFuncs.ItemListEquality(mySubopts, myOther.mySubopts, idMap, True)
    End Function


    ''' <summary>
    ''' Returns true when <paramref name="other"/> is an equivalent object (same type, same property values) but excluding GUIDs and
    ''' references to other entities (deep equivalence).
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim myOther As SOSTechnologyOption = TryCast(other, SOSTechnologyOption)
        If myOther Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        If mySubopts.Count <> myOther.mySubopts.Count Then Return False
        ' The NonGUIDComparer compares suboptions while ignoring their GUIDs.
        Return Common.Collections.UtilFuncs.ItemListEquality(mySubopts, myOther.mySubopts, IUniquelyIdentified.NonGUIDComparer(Of SOSTechnologySuboption).INSTANCE)
    End Function

    ''' <summary>
    ''' Returns true when <paramref name="o1"/> is equivalent to <paramref name="o2"/> (same type, same property values).
    ''' </summary>
    Public Overloads Shared Operator =(ByVal o1 As SOSTechnologyOption, ByVal o2 As SOSTechnologyOption) As Boolean
        If o1 Is o2 Then Return True
        ' The casts select the TechnologyOption operator. Comparing the two SOSTechnologyOption
        ' values directly would call this same operator again and never return.
        If Not (CType(o1, TechnologyOption) = CType(o2, TechnologyOption)) Then Return False
        If o1.mySubopts.Count <> o2.mySubopts.Count Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(o1.mySubopts, o2.mySubopts, Nothing) Then Return False
        Return True
    End Operator


    ''' <summary>
    ''' Returns true when <paramref name="o1"/> is not equivalent to <paramref name="o2"/> (different type or property values).
    ''' </summary>
    Public Overloads Shared Operator <>(ByVal o1 As SOSTechnologyOption, ByVal o2 As SOSTechnologyOption) As Boolean
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' Serializes into the archive.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Serialization.IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Suboptions are written before the baseline ID; Deserialize reads them by key, in the
        ' opposite order.
        Common.Entities.UtilFuncs.SerializeEntities(into, mySubopts, typeTag, errLog)
        into.AddGuid("MaintainBaselineSuboptID", _mbtSuboptID)
        Return errLog
    End Function

    ''' <summary>
    ''' Deserializes from the archive. 
    ''' </summary>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Serialization.IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        ' Clears everything first, including the baseline created by the constructor, so the
        ' archive's suboptions and baseline ID replace it rather than being added beside it.
        ClearAllData()
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' The baseline ID is read before the suboptions are added, so it is already in place while
        ' the add handlers run.
        _mbtSuboptID = Common.Serialization.UtilFuncs.ExtractGuid(from, "MaintainBaselineSuboptID", StringID)
        'don't set the selected items!!! these are handled by the toplevel accumulation
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, mySubopts, False, Me)
        ' If the stored ID names no loaded suboption, the error is logged and the option is left
        ' without a baseline. The selection check below is skipped.
        If MaintainBaselineSuboption Is Nothing Then
            errLog.AddEntry(LogCategories.Error, "The deserialized input for " & GetTypeAndIDString() & " has an invalid reference to the baseline suboption." & _
                            "  A suboption with GUID " & _mbtSuboptID.ToString() & " does not exist.", Nothing)
            Return errLog
        End If
        ' The baseline must always be selected. Setting the flag raises ChangedIsSelected, which
        ' subOpt_IsSelectedChanged uses to add it to _selSubopts.
        If Not MaintainBaselineSuboption.IsSelected Then
            MaintainBaselineSuboption.IsSelected = True
            errLog.AddEntry(LogCategories.Warning, "The baseline suboption for " & GetTypeAndIDString() & " was marked as not selected." & _
                            "  This is not allowed and so the flag has been changed to selected.", Nothing)
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Returns internally stored <see cref="Guid"/> for the baseline suboption.
    ''' </summary>
    Friend Overrides ReadOnly Property BaselineSuboptionID As Guid
        Get
            Return _mbtSuboptID
        End Get
    End Property

#End Region 'Public Methods

#Region "Private Helper Methods"

#Region "Direct Members Handlers"


    Private Sub mySubopts_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.AddingItem
        ' With no listener, the call returns before building the context string.
        ' me_AddingSuboption normally listens, so this return is taken only while that handler is
        ' unhooked.
        If AddingSuboptionEvent Is Nothing Then Return
        args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to " & Me.GetTypeAndIDString() & "."
        RaiseEvent AddingSuboption(Me, args)
    End Sub

    Private Sub mySubopts_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.AfterAddingItem
        RaiseEvent AfterAddingSuboption(Me, args)
    End Sub

    Private Sub mySubopts_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.AddedItem

        ' These per-item handlers are attached on add and detached on remove. They must stay
        ' paired, so a removed suboption no longer affects naming or selection here.
        AddHandler args.Item.ChangingStringID, AddressOf subOpt_ChangingStringID
        AddHandler args.Item.ChangedIsSelected, AddressOf subOpt_IsSelectedChanged

        MyBase.RaisePropertyChanged("Suboptions")

        'create the undoing action
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(mySubopts, AddedSuboptionEvent, args, Me, "")
        ' AddedSuboption is raised only when an undo pack is created. Selected suboptions enter
        ' _selSubopts on add only through that event (see me_AddedTechnologySuboption).
        If undo IsNot Nothing Then RaiseEvent AddedSuboption(Me, New ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)(args, undo))

    End Sub

    Private Sub mySubopts_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.AddItemCanceled
        RaiseEvent AddSuboptionCanceled(Me, args)
    End Sub

    Private Sub mySubopts_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.RemovingItem
        If RemovingSuboptionEvent Is Nothing Then Return
        args.Context = "Removal of " & args.Item.GetTypeAndIDString() & " from " & Me.GetTypeAndIDString() & "."
        RaiseEvent RemovingSuboption(Me, args)
    End Sub

    Private Sub mySubopts_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.AfterRemovingItem
        RaiseEvent AfterRemovingSuboption(Me, args)
    End Sub

    Private Sub mySubopts_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.RemovedItem

        RemoveHandler args.Item.ChangingStringID, AddressOf subOpt_ChangingStringID
        RemoveHandler args.Item.ChangedIsSelected, AddressOf subOpt_IsSelectedChanged

        MyBase.RaisePropertyChanged("Suboptions")

        'create the undoing action
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(mySubopts, RemovedSuboptionEvent, args, Me, "")
        ' As with adding, RemovedSuboption, and with it removal from _selSubopts, happens only
        ' when an undo pack is created.
        If undo IsNot Nothing Then RaiseEvent RemovedSuboption(Me, New ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)(args, undo))
    End Sub

    Private Sub mySubopts_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.RemoveItemCanceled
        RaiseEvent RemoveSuboptionCanceled(Me, args)
    End Sub

    Private Sub mySubopts_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.MovingItem
        If MovingSuboptionEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Me, args)
        RaiseEvent MovingSuboption(Me, args)
    End Sub

    Private Sub mySubopts_AfterMovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.AfterMovingItem
        RaiseEvent AfterMovingSuboption(Me, args)
    End Sub

    Private Sub mySubopts_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.MovedItem
        MyBase.RaisePropertyChanged("Suboptions")
        ' PropertyChanged is raised on every move. The undo pack is built only when someone
        ' listens to MovedSuboption.
        If MovedSuboptionEvent Is Nothing Then Return
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, mySubopts, args)
        RaiseEvent MovedSuboption(Me, New MovedListItemWithUndoEventArgs(Of SOSTechnologySuboption)(args, undo))
    End Sub

    Private Sub mySubopts_MoveItemCanceled(ByVal sender As Object, ByVal args As MoveListItemCanceledEventArgs(Of SOSTechnologySuboption)) Handles mySubopts.MoveItemCanceled
        RaiseEvent MoveSuboptionCanceled(Me, args)
    End Sub

#End Region 'Direct Members Handlers

    ''' <summary>
    ''' Creates a new technology suboption to add to <see cref="mySubopts"/>.
    ''' </summary>
    Private Sub mySubopts_CreateNewItem(ByVal forList As Object, ByRef item As SOSTechnologySuboption) Handles mySubopts.CreateNewItem
        ' The name is generated against the current list so that a new item passes the uniqueness
        ' check in me_AddingSuboption.
        item = New SOSTechnologySuboption(Me, Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologySuboption)("Suboption", 1, mySubopts, False, False))
    End Sub

#Region "Internal Handlers"

    Private Sub me_AddedTechnologySuboption(ByVal sender As SOSTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)) Handles Me.AddedSuboption
        If args.Item.IsSelected Then _selSubopts.Add(args.Item)
    End Sub

    Private Sub me_RemovedTechnologyOption(ByVal sender As SOSTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)) Handles Me.RemovedSuboption
        If args.Item.IsSelected Then _selSubopts.Remove(args.Item)
    End Sub

    Private Sub me_RemovingSuboption(ByVal who As SOSTechnologyOption, ByVal args As ModifyingListEventArgs(Of SOSTechnologySuboption)) Handles Me.RemovingSuboption
        ' The baseline suboption can never be removed through the list. Only ClearAllData takes it
        ' out.
        If args.Item.GUID = _mbtSuboptID Then
            args.CancelWithReason("The baseline technology must be represented as a suboption even if it is nothing and can never be reapplied.", LogCategories.Error)
        End If
    End Sub

    Private Sub me_AddingSuboption(ByVal who As SOSTechnologyOption, ByVal args As ModifyingListEventArgs(Of SOSTechnologySuboption)) Handles Me.AddingSuboption
        ' Rejects a suboption whose name already exists in this option. It is the add-time half of
        ' the name rule that subOpt_ChangingStringID enforces on renames.
        Dim isUnique As Boolean = Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item, mySubopts)
        If Not isUnique Then
            args.CancelWithReason("Cannot add " & args.Item.GetTypeAndIDString() & " to " & Me.GetTypeAndIDString() & ".  A suboption by that name" & _
                       " already exists in the option.", LogCategories.Error)
        End If
    End Sub


#End Region 'Internal Handlers

#Region "SubOption Handlers"

    Private Sub subOpt_ChangingStringID(ByVal who As Identified.IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
        Dim subOpt As SOSTechnologySuboption = TryCast(who, SOSTechnologySuboption)
        ' The handler is attached only to items of mySubopts, which are all
        ' SOSTechnologySuboption. Any other sender is an internal error.
        If subOpt Is Nothing Then Throw New ApplicationError("A name change event for an entity of type " & who.GetType().Name & " was received by the method for processing those of type SOSTechnologySuboption.")
        ' A clashing rename is canceled, so the suboption keeps its old name and names stay unique
        ' within this option.
        If Not Common.Identified.UtilFuncs.CheckIDUniqueness(args.NewValue, who, mySubopts) Then
            args.CancelWithReason("Technology suboption names must be unique within the scope of a technology option and one with the name """ & args.NewValue & """ already exists in " & GetTypeAndIDString() & ".", LogCategories.Error)
        End If
    End Sub

    'the select flag registry is here
    Private Sub subOpt_IsSelectedChanged(ByVal sender As TechnologySuboption, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean))
        If Not args.NewValue Then 'changed to false
            ' The item is removed by GUID; the registry is keyed by Guid.
            _selSubopts.Remove(sender.GUID)
        Else 'changed to true
            ' The DirectCast holds because this handler is attached only to items of mySubopts.
            _selSubopts.Add(DirectCast(sender, SOSTechnologySuboption))
        End If
    End Sub

#End Region 'Technology Suboption Handlers

#End Region 'Private Helper Methods

#Region "Constructors"

    Public Sub New(ByVal sos As SystemOfSystems)
        ' An empty name is passed through to the main constructor.
        MyClass.New(sos, String.Empty)
    End Sub


    Public Sub New(ByVal sos As SystemOfSystems, ByVal name As String)
        MyBase.New(sos, name, False, True)

        ' Created before the views below, which wrap this list. The list is unsorted, so suboption
        ' order is whatever adds and moves leave.
        mySubopts = New UIDObservableKeyedBindingListWithUndo(Of SOSTechnologySuboption)(8, SortType.Default)


        ' _selSubopts must exist before the baseline is added, because the add handlers may write
        ' to it.
        _selSubopts = New UIDKeyedCollection(Of SOSTechnologySuboption)()

        _baseSuboptView = New KeyedCollectionBaseView(Of Guid, SOSTechnologySuboption, TechnologySuboption)(mySubopts)
        _baseSelSuboptView = New KeyedCollectionBaseView(Of Guid, SOSTechnologySuboption, TechnologySuboption)(_selSubopts)

        ' Set before the baseline suboption is created with Me as its owner.
        mySOS = sos

        'create the maintenance of baseline/do nothing option
        Dim myBaselineOption As New SOSTechnologySuboption(Me, "Maintain Baseline")
        ' The ID is set before Add so that handlers fired by the Add already see this item as the
        ' baseline.
        _mbtSuboptID = myBaselineOption.GUID
        ' The add goes through the normal events, so the name check runs against the still-empty
        ' list.
        mySubopts.Add(myBaselineOption)

    End Sub

    Public Sub New(ByVal copy As SOSTechnologyOption, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)

        mySubopts = New UIDObservableKeyedBindingListWithUndo(Of SOSTechnologySuboption)(8, SortType.Default)

        _selSubopts = New UIDKeyedCollection(Of SOSTechnologySuboption)()

        _baseSuboptView = New KeyedCollectionBaseView(Of Guid, SOSTechnologySuboption, TechnologySuboption)(mySubopts)
        _baseSelSuboptView = New KeyedCollectionBaseView(Of Guid, SOSTechnologySuboption, TechnologySuboption)(_selSubopts)

        ' Set before the suboptions are duplicated into this option.
        mySOS = forSOS

        'copy the suboptions
        RemoveHandler AddingSuboption, AddressOf me_AddingSuboption 'until name uniqueness can be assured
        ' The copy gets no new "Maintain Baseline" suboption. Its baseline must come from the
        ' duplicated list, so _mbtSuboptID must end up matching one of the duplicated items, or
        ' MaintainBaselineSuboption returns Nothing. The name uniqueness check on AddingSuboption
        ' is unhooked around this call and rehooked right after it.
        Me.DuplicateAll(copy.mySubopts, mySubopts, copyUID, copy._mbtSuboptID, _mbtSuboptID)
        ' Rehooked here, so any later add to the copy is checked for name uniqueness again.
        AddHandler AddingSuboption, AddressOf me_AddingSuboption

    End Sub

    Public Sub New(ByVal copy As SOSTechnologyOption, Optional ByVal copyUID As Boolean = False)
        ' Keeps the source's SOS. Here copyUID defaults to False, but in the forSOS overload it
        ' defaults to True.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region 'Constructors

End Class
