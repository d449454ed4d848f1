' A generic list over an inner list (_guts) that raises cancelable events around every add,
' remove, replace and move, and reports each change as a ListChanged notification for data
' binding. Each operation raises its before event and its after event on one shared argument
' object, and the last Cancel value wins. If not canceled, the inner list is changed, ListChanged
' is raised, then the done event; if canceled, only the canceled event is raised. While a sort
' comparer is current, Add places new items by binary search, and explicit inserts check their
' neighbours and drop the comparer if the order breaks. Items whose type implements
' INotifyPropertyChanged are subscribed when inserted or assigned, so their property changes
' surface as ItemChanged notifications. Behaviour flags, including event suspension, live as bits
' in one byte read through BoolValue.
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Util
Imports System.ComponentModel

<Serializable()>
Partial Public Class ObservableBindingList(Of T) : Implements IBindingList(Of T), IRaiseItemChangedEvents, Collections.ISortable(Of T)

    ''' <summary>
    ''' Runs once for each closed type T. The interface check is on the declared T, not on runtime
    ''' items, so with T = Object no item is ever subscribed even if the objects implement
    ''' INotifyPropertyChanged. T_PROPS caches T's descriptors so OnItemPropertyChanged can map
    ''' property names without reflecting on each notification.
    ''' </summary>
    Shared Sub New()
        T_RAISES_PROP_CHNG = GetType(T).GetInterface("INotifyPropertyChanged") IsNot Nothing
        T_PROPS = TypeDescriptor.GetProperties(GetType(T))
    End Sub



    ''' <summary>
    ''' Each operation has four events: a cancelable before event, an after event that gets the same
    ''' argument object and can still cancel, a done event, and a canceled event. NonSerialized
    ''' keeps the handler delegates out of a serialized list.
    ''' </summary>
    <NonSerialized()> Public Event AddingItem As Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IModifiableList(Of T).AddingItem
    <NonSerialized()> Public Event AfterAddingItem As Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IBindingList(Of T).AfterAddingItem
    <NonSerialized()> Public Event AddedItem As Events.UtilFuncs.EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IBindingList(Of T).AddedItem
    <NonSerialized()> Public Event AddItemCanceled As Events.UtilFuncs.EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IBindingList(Of T).AddItemCanceled


    <NonSerialized()> Public Event RemovingItem As Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IModifiableList(Of T).RemovingItem
    <NonSerialized()> Public Event AfterRemovingItem As Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IBindingList(Of T).AfterRemovingItem
    <NonSerialized()> Public Event RemovedItem As Events.UtilFuncs.EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IBindingList(Of T).RemovedItem
    <NonSerialized()> Public Event RemoveItemCanceled As Events.UtilFuncs.EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IBindingList(Of T).RemoveItemCanceled


    <NonSerialized()> Public Event ChangingItem As Events.UtilFuncs.EventHandler(Of Object, ModifyingListValueEventArgs(Of T)) Implements IModifiableList(Of T).ChangingItem
    <NonSerialized()> Public Event AfterChangingItem As Events.UtilFuncs.EventHandler(Of Object, ModifyingListValueEventArgs(Of T)) Implements IModifiableList(Of T).AfterChangingItem
    <NonSerialized()> Public Event ChangedItem As Events.UtilFuncs.EventHandler(Of Object, ModifiedListValueEventArgs(Of T)) Implements IModifiableList(Of T).ChangedItem
    <NonSerialized()> Public Event ChangeItemCanceled As Events.UtilFuncs.EventHandler(Of Object, ModifyListValueCanceledEventArgs(Of T)) Implements IModifiableList(Of T).ChangeItemCanceled


    ''' <summary>
    ''' MovingItem and AfterMovingItem carry both indexes, so a handler can veto a move based on its
    ''' destination as well as its source.
    ''' </summary>
    <NonSerialized()> Public Event MovingItem As Events.UtilFuncs.EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IMoveableList(Of T).MovingItem
    <NonSerialized()> Public Event AfterMovingItem As Events.UtilFuncs.EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IBindingList(Of T).AfterMovingItem
    <NonSerialized()> Public Event MovedItem As Events.UtilFuncs.EventHandler(Of Object, MovedListItemEventArgs(Of T)) Implements IBindingList(Of T).MovedItem
    <NonSerialized()> Public Event MoveItemCanceled As Events.UtilFuncs.EventHandler(Of Object, MoveListItemCanceledEventArgs(Of T)) Implements IBindingList(Of T).MoveItemCanceled


    ''' <summary>
    ''' Position comes from FindIndexForNewItem: the end of the list when there is no current
    ''' comparer, otherwise the binary search position. For example, with three unsorted items the
    ''' index is 3 and the item is appended. The sort check is skipped because the comparer itself
    ''' chose the slot. The result is -1 when a handler cancels.
    ''' </summary>
    Public Function Add(item As T) As Integer Implements IModifiableList(Of T).Add
        Dim index As Integer
        Dim ins As Boolean

        index = FindIndexForNewItem(item)
        ins = Insert(index, item, False)

        If ins Then Return index Else Return -1
    End Function

    ''' <summary>
    ''' Only the first item equal under _itemComparer is removed. False means either that no item
    ''' matched or that a handler canceled the removal.
    ''' </summary>
    Public Function Remove(item As T) As Boolean Implements IModifiableList(Of T).Remove
        Dim i As Integer
        Dim removed As Boolean

        i = IndexOf(item)

        If i = -1 Then Return False
        removed = RemoveAt(i)

        Return removed
    End Function

    ''' <summary>
    ''' The item is read before any event is raised, so handlers and the done or canceled events see
    ''' the object that is being removed.
    ''' </summary>
    Public Function RemoveAt(index As Integer) As Boolean Implements IModifiableList(Of T).RemoveAt
        Dim item As T
        Dim args As ModifyingListEventArgs(Of T)
        Dim canceled As Boolean

        item = _guts(index)
        args = Nothing
        canceled = False

        ' Arguments are created only when someone listens. If no before or after handler exists,
        ' canceled stays False and the removal always proceeds.
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso RemovingItemEvent IsNot Nothing Then
            args = New ModifyingListEventArgs(Of T)(index, item, "", False)
            RaiseEvent RemovingItem(Me, args)
            canceled = args.Cancel
        End If

        ' Reuses the argument object from RemovingItem, so an AfterRemovingItem handler sees the
        ' Cancel value set earlier and can overturn it.
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterRemovingItemEvent IsNot Nothing Then
            If args Is Nothing Then args = New ModifyingListEventArgs(Of T)(index, item, "", False)
            RaiseEvent AfterRemovingItem(Me, args)
            canceled = args.Cancel
        End If

        If Not canceled Then
            _guts.RemoveAt(index)
            ' Unhooks the notification handler so a removed item no longer raises ItemChanged
            ' against this list.
            If T_RAISES_PROP_CHNG Then RemoveHandler DirectCast(item, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            ' ListChanged is raised before RemovedItem, and both use the index the item had before
            ' removal.
            OnListChanged(ListChangedType.ItemDeleted, index)

            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent RemovedItem(Me, New ModifiedListEventArgs(Of T)(index, item))
        Else
            ' args is never Nothing here, because canceled can only become True after an event has
            ' filled args.
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent RemoveItemCanceled(Me, New ModifyListCanceledEventArgs(Of T)(args))
        End If


        Return Not canceled
    End Function

    ''' <summary>
    ''' Moving an item onto its own index returns before any event is raised. Move does not call
    ''' VerifySort, so the current comparer stays in place after a move.
    ''' </summary>
    Public Sub Move(currIndex As Integer, newIndex As Integer) Implements IMoveableList(Of T).Move
        Dim args As MovingListItemEventArgs(Of T)
        Dim canceled As Boolean
        Dim item As T

        If currIndex = newIndex Then Return

        args = Nothing
        canceled = False
        item = _guts(currIndex)

        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso MovingItemEvent IsNot Nothing Then
            args = New MovingListItemEventArgs(Of T)(currIndex, newIndex, item, "", False)
            RaiseEvent MovingItem(Me, args)
            canceled = args.Cancel
        End If

        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterMovingItemEvent IsNot Nothing Then
            If args Is Nothing Then args = New MovingListItemEventArgs(Of T)(currIndex, newIndex, item, "", False)
            RaiseEvent AfterMovingItem(Me, args)
            canceled = args.Cancel
        End If

        If Not canceled Then
            ' The move is a remove followed by an insert, so newIndex counts positions after the
            ' removal. For example, Move(0, 2) on [A,B,C,D] first gives [B,C,D] and then
            ' [B,C,A,D].
            _guts.RemoveAt(currIndex)
            _guts.Insert(newIndex, item)
            ' ListChangedEventArgs takes the new index first and the old one second, matching the
            ' ItemMoved convention.
            OnListChanged(ListChangedType.ItemMoved, newIndex, currIndex)

            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent MovedItem(Me, New MovedListItemEventArgs(Of T)(newIndex, currIndex, item))
            End If
        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent MoveItemCanceled(Me, New MoveListItemCanceledEventArgs(Of T)(args))
        End If

    End Sub

    ''' <summary>
    ''' Removes items from the end so the indexes still to be visited stay valid. Each removal
    ''' raises its own events and can be canceled separately, so a cancel leaves that item in the
    ''' list. No single Reset notification is raised.
    ''' </summary>
    Public Sub Clear() Implements IModifiableList(Of T).Clear
        For i = Count - 1 To 0 Step -1
            RemoveAt(i)
        Next
    End Sub


    Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of T).Count
        Get
            Return _guts.Count
        End Get
    End Property

    ''' <summary>
    ''' Equality uses the list's own item comparer, the same one IndexOf and Remove use.
    ''' </summary>
    Public Function Contains(item As T) As Boolean Implements IReadOnlyList(Of T).Contains
        Return _guts.Contains(item, _itemComparer)
    End Function

    ''' <summary>
    ''' This overload and the IndexOf overload below ignore _itemComparer and use the comparer the
    ''' caller passes.
    ''' </summary>
    Public Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean
        Return _guts.Contains(item, comparer)
    End Function

    Public Function IndexOf(item As T, comparer As IEqualityComparer(Of T)) As Integer
        Return _guts.IndexOf(item, comparer)
    End Function

    Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements IReadOnlyCollection(Of T).CopyTo
        _guts.CopyTo(array, arrayIndex)
    End Sub

    Public ReadOnly Property ItemComparer As IEqualityComparer(Of T) Implements IReadOnlyList(Of T).ItemComparer
        Get
            Return _itemComparer
        End Get
    End Property


    ''' <summary>
    ''' The public insert always checks the sort order, because the caller picks the index. An item
    ''' that breaks the order clears the comparer rather than being moved.
    ''' </summary>
    Public Function Insert(index As Integer, item As T) As Boolean Implements IOrderableList(Of T).Insert
        Return Insert(index, item, True)
    End Function


    Public Property Capacity As Integer Implements IOrderableList(Of T).Capacity
        Get
            Return _guts.Capacity
        End Get
        Set(value As Integer)
            _guts.Capacity = value
        End Set
    End Property


    ''' <summary>
    ''' The getter reads the inner list directly. The setter follows the same before, after, done
    ''' and canceled pattern as removal. It does not call VerifySort, so a replacement keeps the
    ''' current comparer.
    ''' </summary>
    Public Overridable Property Item(index As Integer) As T Implements IOrderableList(Of T).Item
        Get
            Return _guts(index)
        End Get
        Set(value As T)
            Dim oldObj As T
            Dim args As ModifyingListValueEventArgs(Of T)
            Dim canceled As Boolean

            oldObj = _guts(index)
            args = Nothing
            canceled = False

            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso ChangingItemEvent IsNot Nothing Then
                args = New ModifyingListValueEventArgs(Of T)(index, oldObj, value, "", False)
                RaiseEvent ChangingItem(Me, args)
                canceled = args.Cancel
            End If

            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterChangingItemEvent IsNot Nothing Then
                If args Is Nothing Then args = New ModifyingListValueEventArgs(Of T)(index, oldObj, value, "", False)
                RaiseEvent AfterChangingItem(Me, args)
                canceled = args.Cancel
            End If


            ' The new value is stored before ListChanged is raised, so binding clients that
            ' re-read the index see the new item.
            If Not canceled Then
                _guts(index) = value
                ' The old item is unhooked and the new one hooked, with Nothing guarded on both
                ' sides. The new item is hooked only when RaisesItemChangedEvents is True, which
                ' mirrors Insert.
                If T_RAISES_PROP_CHNG AndAlso oldObj IsNot Nothing Then RemoveHandler DirectCast(oldObj, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents AndAlso value IsNot Nothing Then AddHandler DirectCast(value, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
                OnListChanged(ListChangedType.ItemChanged, index)

                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                    RaiseEvent ChangedItem(Me, New ModifiedListValueEventArgs(Of T)(index, oldObj, value))
                End If
            Else
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                    RaiseEvent ChangeItemCanceled(Me, New ModifyListValueCanceledEventArgs(Of T)(args))
                End If
            End If

        End Set
    End Property


    ''' <summary>
    ''' Enumerates the inner list directly and raises no events.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return _guts.GetEnumerator
    End Function

    Public Function IndexOf(item As T) As Integer Implements IOrderableList(Of T).IndexOf
        Return _guts.IndexOf(item, _itemComparer)
    End Function


    ''' <summary>
    ''' The Allow flags are reported to binding clients. Of the members here, only AddNew consults
    ''' one of them, AllowNew.
    ''' </summary>
    Public Overridable ReadOnly Property AllowRemove As Boolean Implements IBindingList(Of T).AllowRemove
        Get
            Return BoolValue(Bools.ALLOW_REMOVE)
        End Get
    End Property

    Public Sub SetAllowRemove(allow As Boolean)
        BoolValue(Bools.ALLOW_REMOVE) = allow
    End Sub



    Public Overridable ReadOnly Property AllowEdit As Boolean Implements IBindingList(Of T).AllowEdit
        Get
            Return BoolValue(Bools.ALLOW_EDIT)
        End Get
    End Property

    Public Sub SetAllowEdit(allow As Boolean)
        BoolValue(Bools.ALLOW_EDIT) = allow
    End Sub


    Public Overridable ReadOnly Property AllowNew As Boolean Implements IBindingList(Of T).AllowNew
        Get
            Return BoolValue(Bools.ALLOW_NEW)
        End Get
    End Property

    Public Sub SetAllowNew(allow As Boolean)
        BoolValue(Bools.ALLOW_NEW) = allow
    End Sub


    ''' <summary>
    ''' Every OnListChanged overload checks this property, so an override that returns False
    ''' silences ListChanged entirely.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList(Of T).SupportsChangeNotification
        Get
            Return True
        End Get
    End Property


    Public ReadOnly Property IsFixedSize As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' AddIndex, RemoveIndex and RemoveSort do nothing here. RemoveSort leaves _currComparer set.
    ''' </summary>
    Public Overridable Sub AddIndex(prop As ComponentModel.PropertyDescriptor) Implements IBindingList(Of T).AddIndex
    End Sub

    Public Sub RemoveIndex(prop As ComponentModel.PropertyDescriptor) Implements IBindingList(Of T).RemoveIndex
    End Sub

    Public Overridable Sub RemoveSort() Implements IBindingList(Of T).RemoveSort
    End Sub

    ''' <summary>
    ''' Looks up a key comparer registered for the property. TryGetValue leaves keyCompare as
    ''' Nothing if none is registered. The property comparer is then built with the requested
    ''' direction and the sort runs with the list's configured SortType.
    ''' </summary>
    Public Overridable Sub ApplySort(prop As ComponentModel.PropertyDescriptor, direction As ComponentModel.ListSortDirection) Implements IBindingList(Of T).ApplySort
        Dim keyCompare As IComparer = Nothing
        If _comparerReg IsNot Nothing Then _comparerReg.TryGetValue(prop, keyCompare)
        Sort(New PropertyComparer(Of T)(prop, direction, keyCompare, False), _sortType)
    End Sub

    ''' <summary>
    ''' The comparer is stored even when there are fewer than two items, so later Adds keep to the
    ''' order. Passing Nothing clears the sorted state but still raises SortApplied and Reset.
    ''' </summary>
    Public Overridable Sub Sort(comparer As IComparer(Of T), Optional [type] As SortType = SortType.Auto) Implements ISortable(Of T).Sort
        If Not SupportsSorting Then Throw New NotSupportedException("ApplySort is not supported on a binding list unless sorting is supported.")

        _currComparer = comparer

        If _currComparer IsNot Nothing AndAlso Count >= 2 Then

            ' Auto resolves to the list's own SortType, and to Insertion if that is Auto too. For
            ' example, with SortType set to Quick, Sort(c) uses List.Sort. A type other than Quick
            ' or Insertion reorders nothing.
            If [type] = SortType.Auto Then [type] = If(_sortType = SortType.Auto, SortType.Insertion, _sortType)

            If [type] = SortType.Quick Then
                _guts.Sort(_currComparer)
            ElseIf [type] = SortType.Insertion Then
                Collections.UtilFuncs.InsertionSort(Of T)(_guts, _currComparer)
            End If

        End If

        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent SortApplied(Me, EventArgs.Empty)
        ' A Reset notification with index -1 tells binding clients to re-read the whole list.
        OnListChanged(ListChangedType.Reset, -1)
    End Sub

    Public ReadOnly Property Comparer As IComparer(Of T) Implements ISortable(Of T).Comparer
        Get
            Return _currComparer
        End Get
    End Property

    ''' <summary>
    ''' Scans linearly in list order and returns the first match. The scan ignores the sort order
    ''' and any registered comparers. Items whose property value is Nothing never match, so a key of
    ''' Nothing returns -1. Matching uses Object.Equals, so a boxed Integer 5 does not equal a Long
    ''' key 5.
    ''' </summary>
    Public Overridable Function Find(prop As ComponentModel.PropertyDescriptor, key As Object) As Integer Implements IBindingList(Of T).Find
        If Not SupportsSearching Then Throw New NotSupportedException("Find is not supported on a binding list unless searching is supported.")

        Dim i As Integer
        i = 0

        For Each listItem In Me
            Dim value As Object = prop.GetValue(listItem)
            If value IsNot Nothing AndAlso value.Equals(key) Then Return i
            i += 1
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Falls back to Ascending when there is no comparer or the comparer does not expose a
    ''' direction.
    ''' </summary>
    Public Overridable ReadOnly Property SortDirection As System.ComponentModel.ListSortDirection Implements IBindingList(Of T).SortDirection
        Get
            If TypeOf _currComparer Is IDirectionAwareComparer(Of T) Then
                Return DirectCast(_currComparer, IDirectionAwareComparer(Of T)).Direction
            Else
                Return ComponentModel.ListSortDirection.Ascending
            End If
        End Get
    End Property

    ''' <summary>
    ''' Non-null only when the current comparer is a PropertyComparer, which is the kind ApplySort
    ''' installs.
    ''' </summary>
    Public Overridable ReadOnly Property SortProperty As System.ComponentModel.PropertyDescriptor Implements IBindingList(Of T).SortProperty
        Get
            If TypeOf _currComparer Is PropertyComparer(Of T) Then
                Return DirectCast(_currComparer, PropertyComparer(Of T)).[Property]
            Else
                Return Nothing
            End If
        End Get
    End Property


    ''' <summary>
    ''' Sorted means only that a comparer is current. VerifySort clears the comparer once it finds
    ''' items out of order.
    ''' </summary>
    Public Overridable ReadOnly Property IsSorted As Boolean Implements IBindingList(Of T).IsSorted
        Get
            Return _currComparer IsNot Nothing
        End Get
    End Property


    Public Overridable ReadOnly Property SupportsSearching As Boolean Implements IBindingList(Of T).SupportsSearching
        Get
            Return BoolValue(Bools.ALLOW_SEARCH)
        End Get
    End Property

    Public Sub SetSupportsSearching(support As Boolean)
        BoolValue(Bools.ALLOW_SEARCH) = support
    End Sub

    Public Overridable ReadOnly Property SupportsSorting As Boolean Implements IBindingList(Of T).SupportsSorting
        Get
            Return BoolValue(Bools.ALLOW_SORT)
        End Get
    End Property


    ''' <summary>
    ''' The constructors overwrite this default with their sortType argument.
    ''' </summary>
    Private _sortType As SortType = SortType.Insertion
    Public Property SortType As SortType Implements ISortable(Of T).SortType
        Get
            Return _sortType
        End Get
        Set(value As SortType)
            _sortType = value
        End Set
    End Property


    Public Sub SetSupportsSorting(support As Boolean)
        BoolValue(Bools.ALLOW_SORT) = support
    End Sub


    ''' <summary>
    ''' Insert and the Item setter subscribe to item notifications only while this is True.
    ''' Overriding it to False stops new subscriptions, but removals still unhook.
    ''' </summary>
    Public Overridable ReadOnly Property RaisesItemChangedEvents As Boolean Implements System.ComponentModel.IRaiseItemChangedEvents.RaisesItemChangedEvents
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The dictionary is created on first registration with an initial capacity of 4. Registering
    ''' again for the same descriptor replaces the earlier comparer. Only later ApplySort calls use
    ''' it, and the list is not re-sorted now.
    ''' </summary>
    Public Sub RegisterComparer(forProp As ComponentModel.PropertyDescriptor, keyCompare As IComparer) Implements IBindingList(Of T).RegisterComparer
        If _comparerReg Is Nothing Then _comparerReg = New Collections.Dictionary(Of ComponentModel.PropertyDescriptor, IComparer)(4)
        _comparerReg(forProp) = keyCompare
    End Sub

    Public Function UnregisterComparer(forProp As ComponentModel.PropertyDescriptor) As Boolean Implements IBindingList(Of T).UnregisterComparer
        If _comparerReg Is Nothing Then Return False

        Return _comparerReg.Remove(forProp)
    End Function

    Public Function IsComparerRegistered(forProp As ComponentModel.PropertyDescriptor) As Boolean Implements IBindingList(Of T).IsComparerRegistered
        If _comparerReg Is Nothing Then Return False
        Return _comparerReg.ContainsKey(forProp)
    End Function

    ''' <summary>
    ''' Suspension is a single flag, not a counter, so the first ResumeEvents re-enables events even
    ''' after nested suspends. Changes made while suspended raise neither custom events nor
    ''' ListChanged, and no catch-up Reset is raised on resume.
    ''' </summary>
    Public Sub SuspendEvents() Implements IBindingList(Of T).SuspendEvents
        BoolValue(Bools.EVENTS_SUSPENDED) = True
    End Sub

    Public Sub ResumeEvents() Implements IBindingList(Of T).ResumeEvents
        BoolValue(Bools.EVENTS_SUSPENDED) = False
    End Sub

    Public Property EventsSuspended As Boolean Implements IBindingList(Of T).EventsSuspended
        Get
            Return BoolValue(Bools.EVENTS_SUSPENDED)
        End Get
        Set(value As Boolean)
            BoolValue(Bools.EVENTS_SUSPENDED) = value
        End Set
    End Property

    ''' <summary>
    ''' Handler hooked onto items. The property name is resolved case-insensitively against T's
    ''' cached descriptors, and a name with no matching descriptor raises nothing. The index comes
    ''' from IndexOf, so it is the first equal item under _itemComparer, or -1 if the item is no
    ''' longer in the list.
    ''' </summary>
    Protected Sub OnItemPropertyChanged(item As Object, e As PropertyChangedEventArgs)
        If Not TypeOf item Is T Then
            Throw New ApplicationError("Received an item property changed notification for an item of type """ & item.GetType().Name & """ in an observable list holding items of type """ & GetType(T).Name & """")
        End If

        Dim changedItem As T = DirectCast(item, T)
        Dim prop As PropertyDescriptor = T_PROPS.Find(e.PropertyName, True)

        If prop IsNot Nothing Then OnListChanged(ListChangedType.ItemChanged, IndexOf(changedItem), prop)
    End Sub

    ''' <summary>
    ''' The four overloads map onto the matching ListChangedEventArgs constructors, and all of them
    ''' are gated on change notification being supported and events not being suspended.
    ''' </summary>
    Protected Sub OnListChanged(ltType As ListChangedType, index As Integer)
        If SupportsChangeNotification AndAlso Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, index))
        End If
    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType, newIndex As Integer, oldIndex As Integer)
        If SupportsChangeNotification AndAlso Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, oldIndex))
        End If
    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType, propDesc As PropertyDescriptor)
        If SupportsChangeNotification AndAlso Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, propDesc))
        End If
    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType, newIndex As Integer, propDesc As PropertyDescriptor)
        If SupportsChangeNotification AndAlso Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, propDesc))
        End If
    End Sub

    ''' <summary>
    ''' Requires AllowNew and at least one CreateNewItem handler. newItem starts as Nothing and
    ''' holds whatever value it has after the handlers run. The item then goes through Add, so it
    ''' lands in sorted position, and Nothing is returned if a handler cancels the add.
    ''' </summary>
    Protected Function AddNew() As Object Implements IBindingList.AddNew
        If Not AllowNew Then Throw New NotSupportedException("This instance of the observable list is not set to allow addition of new items using the add new method.")
        If CreateNewItemEvent Is Nothing Then Throw New ApplicationError("An attempt was made to use the AddNew method to add a new item to a list but there are no listeners to the CreateNewItem event to provide the new item.")

        Dim newItem As T
        newItem = Nothing

        RaiseEvent CreateNewItem(Me, newItem)

        If Add(newItem) >= 0 Then Return newItem Else Return Nothing
    End Function

    ''' <summary>
    ''' This is the single insertion path for Add, AddNew and the IList inserts. checkSort is False
    ''' when the comparer already chose the index and True when the caller did. The order of steps
    ''' is: insert, check the sort, hook the item, raise ListChanged, raise AddedItem.
    ''' </summary>
    Protected Function Insert(index As Integer, item As T, checkSort As Boolean) As Boolean
        Dim args As ModifyingListEventArgs(Of T)
        Dim canceled As Boolean

        args = Nothing
        canceled = False

        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AddingItemEvent IsNot Nothing Then
            args = New ModifyingListEventArgs(Of T)(index, item, "", False)
            RaiseEvent AddingItem(Me, args)
            canceled = args.Cancel
        End If

        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterAddingItemEvent IsNot Nothing Then
            If args Is Nothing Then args = New ModifyingListEventArgs(Of T)(index, item, "", False)
            RaiseEvent AfterAddingItem(Me, args)
            canceled = args.Cancel
        End If

        If Not canceled Then
            _guts.Insert(index, item)
            ' Only the neighbours of the new index are compared, which is enough as long as the
            ' rest of the list was already in order.
            If checkSort Then VerifySort(index)
            If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then AddHandler DirectCast(item, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            OnListChanged(ListChangedType.ItemAdded, index)

            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent AddedItem(Me, New ModifiedListEventArgs(Of T)(index, item))
        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent AddItemCanceled(Me, New ModifyListCanceledEventArgs(Of T)(args))
        End If

        Return Not canceled
    End Function

    ''' <summary>
    ''' Each Bools value is a bit mask within one byte. For example, with _bools = 0101b, setting
    ''' 0010b gives 0111b, and clearing 0100b from that gives 0011b. The Bools values must fit in a
    ''' byte because of CByte.
    ''' </summary>
    Private Property BoolValue(flag As Bools) As Boolean
        Get
            Return (_bools And CByte(flag)) <> 0
        End Get
        Set(value As Boolean)
            _bools = If(value, _bools Or CByte(flag), _bools And Not CByte(flag))
        End Set
    End Property

    ''' <summary>
    ''' IList(Of T).Add has no return value, so the -1 that signals a canceled add is lost.
    ''' </summary>
    Private Sub NoReturnAdd(item As T) Implements IList(Of T).Add
        Add(item)
    End Sub

    ''' <summary>
    ''' The non-generic and generic RemoveAt both land here, and neither reports whether a handler
    ''' canceled the removal.
    ''' </summary>
    Private Sub NoReturnRemoveAt(index As Integer) Implements System.Collections.IList.RemoveAt, IList(Of T).RemoveAt
        RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Goes through the sort-checking insert, the same as the public Insert.
    ''' </summary>
    Private Sub NoReturnInsert(index As Integer, item As T) Implements IList(Of T).Insert
        Insert(index, item, True)
    End Sub

    ''' <summary>
    ''' The search covers the whole list, 0 to Count - 1, which is -1 when the list is empty. Only
    ''' the position in the pair is used; the found flag is ignored.
    ''' </summary>
    Private Function FindIndexForNewItem(item As T) As Integer
        Return BinarySearch(item, 0, _guts.Count - 1).First
    End Function

    ''' <summary>
    ''' Without a comparer the result is (Count, False), meaning append at the end and not found.
    ''' </summary>
    Private Function BinarySearch(item As T, lo As Integer, hi As Integer) As Pair(Of Integer, Boolean)
        If Not IsSorted Then
            Return Util.UtilFuncs.MakePair(Of Integer, Boolean)(_guts.Count, False)
        Else
            Return Collections.UtilFuncs.BinarySearch(Of T)(Collections.UtilFuncs.AsReadOnly(Of T)(_guts), item, _currComparer, lo, hi)
        End If
    End Function

    ''' <summary>
    ''' With a valid newIndex, only the pairs next to it are compared. For example, with 5 items and
    ''' newIndex 2, it checks (1,2) and (2,3); newIndex 0 checks (0,1); newIndex 4 checks (3,4). An
    ''' index of -1, or one past the end, scans every adjacent pair. One inversion is enough to drop
    ''' the comparer, after which Adds append.
    ''' </summary>
    Private Function VerifySort(Optional newIndex As Integer = -1) As Boolean
        Dim result As Boolean
        Dim itemCount As Integer = _guts.Count

        If Not IsSorted OrElse itemCount < 2 Then
            result = True
        Else
            ' An index at or beyond the count is treated as unknown and the whole list is scanned.
            If newIndex >= itemCount Then newIndex = -1

            Dim first As Integer = If(newIndex <= 0, 0, newIndex - 1)
            Dim last As Integer = If(newIndex < 0, itemCount - 1, Math.Min(itemCount - 1, newIndex + 1))
            Dim sorted As Boolean = True

            For i = first To last - 1
                If _currComparer.Compare(_guts(i), _guts(i + 1)) > 0 Then
                    sorted = False
                    Exit For
                End If
            Next

            If Not sorted Then _currComparer = Nothing
        End If

        ' result is True only on the early-out branch and otherwise stays False whatever the check
        ' found; the caller in Insert ignores it.
        Return result
    End Function

    ''' <summary>
    ''' The non-generic members call this before DirectCast, so an object of the wrong type raises
    ''' ArgumentException with both type names rather than a cast error.
    ''' </summary>
    Private Function VerifyType(item As Object, Optional throwIfNot As Boolean = True) As Boolean
        If TypeOf item Is T Then
            Return True
        Else
            If throwIfNot Then Throw New ArgumentException("An attempt was made to perform an operation on a list holding items of type """ & GetType(T).Name & """ using an object of type """ & item.GetType().Name & """.")
            Return False
        End If
    End Function

    Private ReadOnly Property ReadOnlyItem(index As Integer) As T Implements System.Collections.Generic.IReadOnlyList(Of T).Item
        Get
            Return _guts(index)
        End Get
    End Property

    ''' <summary>
    ''' The setter goes through the typed Item setter, so non-generic assignments raise the same
    ''' events and swap handlers the same way.
    ''' </summary>
    Private Property NonGenericItem(index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return _guts(index)
        End Get
        Set(value As Object)
            VerifyType(value, True)
            Me.Item(index) = DirectCast(value, T)
        End Set
    End Property

    ''' <summary>
    ''' Validates the type, then places the item the way Add does: binary search position and no
    ''' sort check.
    ''' </summary>
    Private Function NonGenericAdd(value As Object) As Integer Implements System.Collections.IList.Add
        VerifyType(value, True)

        Dim newItem As T = DirectCast(value, T)
        Dim index As Integer = FindIndexForNewItem(newItem)

        Insert(index, newItem, False)
        Return index
    End Function

    Public Function NonGenericGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return DirectCast(_guts, IEnumerable).GetEnumerator()
    End Function

    Private Function NonGenericIndexOf(value As Object) As Integer Implements System.Collections.IList.IndexOf
        VerifyType(value, True)
        Return IndexOf(DirectCast(value, T))
    End Function

    Private Sub NonGenericInsert(index As Integer, value As Object) Implements System.Collections.IList.Insert
        VerifyType(value, True)
        Insert(index, DirectCast(value, T), True)
    End Sub

    Private Sub NonGenericRemove(item As Object) Implements System.Collections.IList.Remove
        VerifyType(item, True)
        Remove(DirectCast(item, T))
    End Sub

    ''' <summary>
    ''' Copies element by element with SetValue, so any array whose element type accepts T works. A
    ''' bad index or an incompatible element type throws partway through, with earlier elements
    ''' already written.
    ''' </summary>
    Private Sub NonGenericCopyTo(array As Array, index As Integer) Implements System.Collections.ICollection.CopyTo
        For Each element In _guts
            array.SetValue(element, index)
            index += 1
        Next
    End Sub

    Private Function NonGenericContains(item As Object) As Boolean Implements System.Collections.IList.Contains
        VerifyType(item, True)
        Return Contains(DirectCast(item, T))
    End Function

    ''' <summary>
    ''' Reports whatever the inner list reports for IsReadOnly.
    ''' </summary>
    Private ReadOnly Property IsReadOnly As Boolean Implements System.Collections.IList.IsReadOnly, IList(Of T).IsReadOnly
        Get
            Return DirectCast(_guts, ICollection(Of T)).IsReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Locking on this SyncRoot locks the same object as the inner collection. The fallback applies
    ''' only when the cast yields Nothing.
    ''' </summary>
    Private ReadOnly Property SyncRoot As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Dim coll As System.Collections.ICollection = _guts
            If coll IsNot Nothing Then Return coll.SyncRoot
            Return _guts
        End Get
    End Property

    Private ReadOnly Property IsSynchronized As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Dim coll As System.Collections.ICollection = _guts
            Return coll IsNot Nothing AndAlso coll.IsSynchronized
        End Get
    End Property

    ''' <summary>
    ''' None of the constructors raise events, check the sort order or hook item notifications,
    ''' including for copied items. An item comparer is replaced only when one is supplied.
    ''' </summary>
    Public Sub New()
        _guts = New Collections.List(Of T)
    End Sub

    Public Sub New(initCap As Integer, Optional sortType As SortType = SortType.Insertion)
        _guts = New Collections.List(Of T)(initCap)
        _sortType = sortType
    End Sub

    Public Sub New(itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Insertion)
        _guts = New Collections.List(Of T)(initCap)
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Items are appended in enumeration order. initCap only presizes the list, and it grows as
    ''' needed.
    ''' </summary>
    Public Sub New(copy As IEnumerable(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Insertion)
        _guts = New Collections.List(Of T)(initCap)
        For Each copyItem In copy
            _guts.Add(copyItem)
        Next

        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copies only the other list's items. Its comparers, flags and registered key comparers are
    ''' not carried over.
    ''' </summary>
    Public Sub New(copy As ObservableBindingList(Of T), Optional sortType As SortType = SortType.Insertion)
        _guts = New Collections.List(Of T)(copy._guts)
        _sortType = sortType
    End Sub

    Public Sub New(copy As IEnumerable(Of T), itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Insertion)
        _guts = New Collections.List(Of T)(initCap)
        For Each copyItem In copy
            _guts.Add(copyItem)
        Next

        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' initCap is not passed on here; the new inner list is built straight from the copied list's
    ''' items.
    ''' </summary>
    Public Sub New(copy As ObservableBindingList(Of T), itemCompare As IEqualityComparer(Of T), Optional initCap As Integer = 0, Optional sortType As SortType = SortType.Insertion)
        _guts = New Collections.List(Of T)(copy._guts)
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

End Class
