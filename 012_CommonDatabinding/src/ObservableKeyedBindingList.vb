Imports System.ComponentModel
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Util
Imports UtilFuncs = Common.Collections.UtilFuncs
Imports CollectionsUtil = Common.Collections.UtilFuncs

''' <summary>
''' Implements the base behavior for many of the observable binding lists with keys.
''' </summary>
''' <typeparam name="KeyT">The type of the keys for the items.</typeparam>
''' <typeparam name="T">The type of the items in the list.</typeparam>
<Serializable>
Partial Public MustInherit Class ObservableKeyedBindingList(Of KeyT, T)
  Implements IKeyedCollection(Of KeyT, T), ISortable(Of T), IBindingList(Of T), IRaiseItemChangedEvents

  ''' <summary>
  ''' This is checked once per closed generic type, by interface name. When True, items are cast
  ''' to INotifyPropertyChanged to hook and unhook OnItemPropertyChanged.
  ''' </summary>
  Private Shared ReadOnly T_RAISES_PROP_CHNG As Boolean = GetType(T).GetInterface("INotifyPropertyChanged") IsNot Nothing
  Private Shared ReadOnly T_PROPS As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))

  Private _currComparer As IComparer(Of T) = Nothing
  ''' <summary>
  ''' 31 is binary 11111, so every flag held in the five lowest bits starts out set.
  ''' </summary>
  Private _bools As Byte = 31
  Private _itemComparer As IEqualityComparer(Of T) = EqualityComparer(Of T).Default
  ''' <summary>
  ''' Sort uses this when called with USE_DEFAULT, and ApplySort always passes it.
  ''' </summary>
  Private _sortType As SortType = SortType.INSERTION_SORT
  ''' <summary>
  ''' Holds the items both in list order and by key; every read and write goes through it.
  ''' </summary>
  Private _guts As KeyedCollectionImpl
  ''' <summary>
  ''' Created on the first RegisterComparer call; Nothing means no comparer is registered. Only
  ''' ApplySort reads it.
  ''' </summary>
  Private _comparerReg As Dictionary(Of PropertyDescriptor, IComparer)

''' <summary>
''' Allows to handle the use of the AddNew method. Set the handler to create a new item when the
''' listener to the event is called. This is used to prevent the default new behavior and instead
''' creates the item for the listener to add to it's collection.
''' </summary>
''' <param name="sender">This list.</param>
''' <param name="item">The item to add. Set to null to add nothing.</param>
Public Delegate Sub CreateNewItemDelegate(sender As ObservableKeyedBindingList(Of KeyT, T), ByRef item As T)

<NonSerialized()> Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged

<NonSerialized()> Public Event CreateNewItem As CreateNewItemDelegate

<NonSerialized()> Public Event SortApplied As ISortable(Of T).EventHandler(Of ISortable(Of T), EventArgs) Implements ISortable(Of T).SortApplied

<NonSerialized()> Public Event AddingItem As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IKeyedMutator(Of T).AddingItem

<NonSerialized()> Public Event AfterAddingItem As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IKeyedMutator(Of T).AfterAddingItem

<NonSerialized()> Public Event AddedItem As Common.Events.UtilFuncs.EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IKeyedMutator(Of T).AddedItem

<NonSerialized()> Public Event AddItemCanceled As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IKeyedMutator(Of T).AddItemCanceled

<NonSerialized()> Public Event RemovingItem As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IKeyedMutator(Of T).RemovingItem

<NonSerialized()> Public Event AfterRemovingItem As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IKeyedMutator(Of T).AfterRemovingItem

<NonSerialized()> Public Event RemovedItem As Common.Events.UtilFuncs.EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IKeyedMutator(Of T).RemovedItem

<NonSerialized()> Public Event RemoveItemCanceled As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IKeyedMutator(Of T).RemoveItemCanceled

<NonSerialized()> Public Event MovingItem As Common.Events.UtilFuncs.EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IKeyedMutator(Of T).MovingItem

<NonSerialized()> Public Event AfterMovingItem As Common.Events.UtilFuncs.EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IKeyedMutator(Of T).AfterMovingItem

<NonSerialized()> Public Event MovedItem As Common.Events.UtilFuncs.EventHandler(Of Object, MovedListItemEventArgs(Of T)) Implements IKeyedMutator(Of T).MovedItem

<NonSerialized()> Public Event MoveItemCanceled As Common.Events.UtilFuncs.EventHandler(Of Object, MoveListItemCanceledEventArgs(Of T)) Implements IKeyedMutator(Of T).MoveItemCanceled

''' <summary>
''' Adds an item to the list.
''' </summary>
''' <param name="item">The item to insert.</param>
''' <returns>The index where the item was added, -1 if the addition did not happen.</returns>
Public Function Add(item As T) As Integer
  ' When the list is sorted, this index keeps the order, so the insert skips VerifySort. The
  ' result is -1 only when a listener cancels.
  Dim index As Integer = FindIndexForNewItem(item)
  If Me.Insert(index, item, False) Then Return index
  Return -1
End Function

Public Function Remove(key As KeyT) As Boolean Implements IMutableKeyedCollection(Of KeyT, T).Remove
  Dim item As T = Nothing
  ' Resolves the key to the stored item, so removal goes through the same events as removal by
  ' index.
  If Not _guts.TryGetItem(key, item) Then Return False
  Return Remove(item)
End Function

Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
  ' The key check avoids a linear scan for items whose key is absent. The index is then found
  ' with the item comparer.
  If Not Me.ContainsKey(Me.GetKeyForItem(item)) Then Return False
  Dim index As Integer = Me.IndexOf(item)
  If index = -1 Then Return False
  Return RemoveAt(index)
End Function

''' <summary>
''' Removes the item at the supplied index.
''' </summary>
''' <param name="index">The index of the item to remove.</param>
Public Function RemoveAt(index As Integer) As Boolean Implements IMutableList(Of T).RemoveAt, IMutableKeyedCollection(Of KeyT, T).RemoveAt
  ' Reading the item first makes an out-of-range index throw before any event is raised.
  Dim item As T = _guts(index)
  Dim args As ModifyingListEventArgs(Of T) = Nothing
  Dim cancel As Boolean = False

  ' Pre-events are raised only when a handler is attached. args is built lazily and reused, so
  ' both events see the same Cancel flag.
  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) AndAlso RemovingItemEvent IsNot Nothing Then
    args = New ModifyingListEventArgs(Of T)(index, item, "", False)
    RaiseEvent RemovingItem(Me, args)
    cancel = args.Cancel
  End If

  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterRemovingItemEvent IsNot Nothing Then
    If args Is Nothing Then
      args = New ModifyingListEventArgs(Of T)(index, item, "", False)
    End If
    RaiseEvent AfterRemovingItem(Me, args)
    ' Both pre-events share one args object, so the value of Cancel after AfterRemovingItem is
    ' final. A handler here can undo a cancel set in RemovingItem, or impose one.
    cancel = args.Cancel
  End If

  If Not cancel Then
    ' Unhooking the handler stops changes in the removed item from reaching this list and drops
    ' the item's reference to it.
    _guts.RemoveAt(index)
    If T_RAISES_PROP_CHNG Then
      Dim itemAsNotifyPropChng = DirectCast(item, INotifyPropertyChanged)
      RemoveHandler itemAsNotifyPropChng.PropertyChanged, AddressOf OnItemPropertyChanged
    End If
    ' ListChanged is raised before RemovedItem, so bound views already show the removal when
    ' RemovedItem handlers run.
    OnListChanged(ListChangedType.ItemDeleted, index)

    If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then
      RaiseEvent RemovedItem(Me, New ModifiedListEventArgs(Of T)(index, item))
    End If
  Else
    If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then
      ' args is never Nothing on this branch, because cancel only becomes True by reading
      ' args.Cancel.
      RaiseEvent RemoveItemCanceled(Me, New ModifyListCanceledEventArgs(Of T)(args))
    End If
  End If

  Return Not cancel
End Function

Public Sub Move(currIndex As Integer, newIndex As Integer) Implements IKeyedCollection(Of KeyT, T).Move, IBindingList(Of T).Move
  Dim args As MovingListItemEventArgs(Of T) = Nothing
  Dim cancel As Boolean = False

  ' An out-of-range currIndex throws here, before any event.
  Dim item As T = _guts(currIndex)
  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) AndAlso MovingItemEvent IsNot Nothing Then
    args = New MovingListItemEventArgs(Of T)(currIndex, newIndex, item, "", False)
    RaiseEvent MovingItem(Me, args)
    cancel = args.Cancel
  End If

  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterMovingItemEvent IsNot Nothing Then
    If args Is Nothing Then
      args = New MovingListItemEventArgs(Of T)(currIndex, newIndex, item, "", False)
    End If
    RaiseEvent AfterMovingItem(Me, args)
    cancel = args.Cancel
  End If

  If Not cancel Then
    ' newIndex applies to the list after the item has been taken out. With 5 items, Move(1, 4)
    ' puts the item last, and newIndex must stay at or below Count - 1.
    _guts.RemoveAt(currIndex)
    _guts.Insert(newIndex, item)
    If T_RAISES_PROP_CHNG Then
      Dim itemAsNotifyPropChng = DirectCast(item, INotifyPropertyChanged)
      RemoveHandler itemAsNotifyPropChng.PropertyChanged, AddressOf OnItemPropertyChanged
      If RaisesItemChangedEvents Then AddHandler itemAsNotifyPropChng.PropertyChanged, AddressOf OnItemPropertyChanged
    End If
    ' No sort check runs on a move; _currComparer is kept as it was.
    OnListChanged(ListChangedType.ItemMoved, newIndex, currIndex)

    If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then
      RaiseEvent MovedItem(Me, New MovedListItemEventArgs(Of T)(newIndex, currIndex, item))
    End If
  Else
    If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then
      RaiseEvent MoveItemCanceled(Me, New MoveListItemCanceledEventArgs(Of T)(args))
    End If
  End If
End Sub

''' <summary>
''' Clears the collection.
''' </summary>
Public Sub Clear() Implements ICollection(Of T).Clear, IList.Clear
  'we opt to iterate backwards to try to minimize item shifting
  For i As Integer = Me.Count - 1 To 0 Step -1
    ' Each removal raises its own events and can be canceled, so Clear may leave items behind.
    ' Removing from the end never shifts the lower indexes still to be visited, whether or not a
    ' removal is canceled.
    RemoveAt(i)
  Next
End Sub

''' <summary>
''' Gets the number of items in the list.
''' </summary>
Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count, IMutableList(Of T).Count, ICollection.Count, IMutableKeyedCollection(Of KeyT, T).Count
  Get
    Return _guts.Count
  End Get
End Property

''' <summary>
''' Determines if an item is in the collection.
''' </summary>
''' <param name="item">The item to check for.</param>
''' <returns>True if the item is in the collection, false otherwise.</returns>
Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains, IMutableList(Of T).Contains
  ' Matches by item comparer, not by key.
  Return _guts.Contains(item, _itemComparer)
End Function

''' <summary>
''' Determines if an item is in the collection.
''' </summary>
''' <param name="item">The item to check for.</param>
''' <param name="comparer">The comparer to use when checking for the item, must not be null.</param>
''' <returns>True if the item is in the collection, false otherwise.</returns>
Public Function Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IMutableList(Of T).Contains
  Return _guts.Contains(item, comparer)
End Function

''' <summary>
''' Gets the index of an item, if it is present in the collection.
''' </summary>
''' <param name="item">The item to find.</param>
''' <returns>The index of the item or -1 if it is not in the list.</returns>
Public Function IndexOf(item As T, comparer As IEqualityComparer(Of T)) As Integer Implements IMutableList(Of T).IndexOf
  Return _guts.IndexOf(item, comparer)
End Function

''' <summary>
''' Gets the index of the item with the supplied key, comparing items with the supplied comparer.
''' </summary>
''' <param name="key">The key of the item to find.</param>
''' <returns>The index of the item or -1 if it is not in the list.</returns>
Public Function IndexOf(key As KeyT, comparer As IEqualityComparer(Of T)) As Integer Implements IKeyedCollection(Of KeyT, T).IndexOf
  Dim item As T = Nothing
  If Not _guts.TryGetItem(key, item) Then Return -1
  Return _guts.IndexOf(item, comparer)
End Function

''' <summary>
''' Copies the elements of the collection to the supplied array.
''' </summary>
''' <param name="array">The array to copy to.</param>
''' <param name="arrayIndex">The index to start at.</param>
Public Sub CopyTo(array As T(), arrayIndex As Integer) Implements ICollection(Of T).CopyTo, IMutableList(Of T).CopyTo
  _guts.CopyTo(array, arrayIndex)
End Sub

''' <summary>
''' Gets the comparer used to compare items.
''' </summary>
Public ReadOnly Property Comparer As IEqualityComparer(Of KeyT) Implements IKeyedCollection(Of KeyT, T).Comparer
  Get
    ' This is the key comparer held by the inner collection, not the item comparer.
    Return _guts.Comparer
  End Get
End Property

''' <summary>
''' Gets the item-based comparer.
''' </summary>
''' <value>The item comparer.</value>
Public ReadOnly Property ItemComparer As IEqualityComparer(Of T) Implements IMutableList(Of T).ItemComparer
  Get
    Return _itemComparer
  End Get
End Property

''' <summary>
''' Determines if an item is in the collection.
''' </summary>
''' <param name="key">The key to check for.</param>
''' <returns>True if the key has an associated item in the collection, false otherwise.</returns>
Public Function ContainsKey(key As KeyT) As Boolean Implements IMutableKeyedCollection(Of KeyT, T).ContainsKey
  Return _guts.ContainsKey(key)
End Function

''' <summary>
''' Inserts an item into the collection at the specified index.
''' </summary>
''' <param name="index">The index to insert at.</param>
''' <param name="item">The item to insert.</param>
''' <returns>True if the item was added false otherwise.</returns>
Public Function Insert(index As Integer, item As T) As Boolean Implements IMutableList(Of T).Insert, IMutableKeyedCollection(Of KeyT, T).Insert
  ' The caller picks the index, so the sort is verified afterwards; an out-of-order insert drops
  ' the sorted state.
  Return Insert(index, item, True)
End Function

''' <summary>
''' Gets or sets the item at the specified index. Setting removes the current item and inserts
''' the new one in its place.
''' </summary>
''' <param name="index">The index.</param>
''' <returns>The item.</returns>
Default Public Overridable Property Item(index As Integer) As T
  Get
    Return _guts(index)
  End Get
  Set(value As T)
    Dim oldCount As Integer = Me.Count
    Me.RemoveAt(index)
    ' The new value is inserted only if the removal went through; a canceled RemoveAt keeps the
    ' old item and ignores the value. If the insert is then canceled, the old item is already
    ' gone.
    If Not Me.Count = oldCount Then
      Insert(index, value, True)
    End If
  End Set
End Property

''' <summary>
''' Gets the item with the specified key.
''' </summary>
''' <param name="key">The key.</param>
''' <returns>The item.</returns>
Default Public ReadOnly Property Item(key As KeyT) As T
  Get
    Return _guts(key)
  End Get
End Property

''' <summary>
''' Gets the item at the specified index.
''' </summary>
''' <param name="index">The index.</param>
''' <value>The item to set. This maps to the set_Item of the underlying collection.</value>
''' <returns>The item.</returns>
Public Property ItemByIndex(index As Integer) As T Implements IKeyedCollection(Of KeyT, T).ItemByIndex
  Get
    Return _guts(index)
  End Get
  Set(value As T)
    ' This writes straight to the inner collection. It raises no cancellable events and no
    ' ListChanged, leaves property-changed handlers as they are, and runs no sort check.
    _guts(index) = value
  End Set
End Property

''' <summary>
''' Gets the item with the specified key.
''' </summary>
''' <param name="key">The key.</param>
''' <returns>The item.</returns>
Public ReadOnly Property ItemByKey(key As KeyT) As T Implements IKeyedCollection(Of KeyT, T).ItemByKey
  Get
    ' Uses the key indexer, which throws KeyNotFoundException when the key is absent.
    Return Me(key)
  End Get
End Property

''' <summary>
''' Gets an enumerator to visit each item in the collection.
''' </summary>
''' <returns>The enumerator.</returns>
Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
  ' The enumerator comes from the inner list, so adding or removing items while enumerating
  ' throws InvalidOperationException.
  Return _guts.GetEnumerator
End Function

''' <summary>
''' Gets the index of the supplied item.
''' </summary>
''' <param name="item">The item to find</param>
''' <returns>The index or -1 if not in the collection.</returns>
Public Function IndexOf(item As T) As Integer Implements IMutableList(Of T).IndexOf
  Return _guts.IndexOf(item, _itemComparer)
End Function

''' <summary>
''' Gets the index of the item with the supplied key.
''' </summary>
''' <param name="key">The key of the item to find.</param>
''' <returns>The index of the item with the given key or -1 if the item is not in the collection.</returns>
Public Function IndexOf(key As KeyT) As Integer Implements IKeyedCollection(Of KeyT, T).IndexOf
  Dim item As T = Nothing
  ' The key lookup goes through the inner dictionary, then the index is found by scanning with
  ' the item comparer.
  If Not TryGetItem(key, item) Then Return -1
  Return _guts.IndexOf(item, _itemComparer)
End Function

''' <summary>
''' Tries to get the item with the specified key.
''' </summary>
''' <param name="key">The key.</param>
''' <param name="item">The item.</param>
''' <returns><c>true</c> if the collection contains the key,
''' <c>false</c> otherwise.</returns>
Public Function TryGetItem(key As KeyT, ByRef item As T) As Boolean Implements IKeyedCollection(Of KeyT, T).TryGetItem
  Return _guts.TryGetItem(key, item)
End Function

''' <summary>
''' Determines if items can be removed from this list.
''' </summary>
''' <value><c>true</c> if allowing remove; otherwise, <c>false</c>.</value>
Public Overridable ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
  Get
    Return Me.BoolValue(Bools.ALLOW_REMOVE)
  End Get
End Property

''' <summary>
''' Sets whether remove operations are allowed on this list.
''' </summary>
''' <param name="allow">Whether to allow or not.</param>
Public Sub SetAllowRemove(allow As Boolean)
  Me.BoolValue(Bools.ALLOW_REMOVE) = allow
End Sub

''' <summary>
''' Determines if items can be changed in this list.
''' </summary>
''' <value><c>true</c> if allowing edit; otherwise, <c>false</c>.</value>
Public Overridable ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
  Get
    Return Me.BoolValue(Bools.ALLOW_EDIT)
  End Get
End Property

''' <summary>
''' Sets whether modifications to existing list items are allowed.
''' </summary>
''' <param name="allow">Whether to allow or not.</param>
Public Sub SetAllowEdit(allow As Boolean)
  Me.BoolValue(Bools.ALLOW_EDIT) = allow
End Sub

''' <summary>
''' Determines if items can be added to this list.
''' </summary>
''' <value><c>true</c> if allowing new; otherwise, <c>false</c>.</value>
Public Overridable ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
  Get
    Return Me.BoolValue(Bools.ALLOW_NEW)
  End Get
End Property

''' <summary>
''' Sets whether addition of new items via the add new method is allowed.
''' </summary>
''' <param name="allow">Whether to allow or not.</param>
Public Sub SetAllowNew(allow As Boolean)
  Me.BoolValue(Bools.ALLOW_NEW) = allow
End Sub

''' <summary>
''' Gets whether this list supports change notifications.
''' </summary>
''' <value><c>true</c> if [supports change notification]; otherwise, <c>false</c>.</value>
Public Overridable ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList.SupportsChangeNotification
  Get
    ' This is always True here, so OnListChanged stops early only when a subclass overrides this
    ' or events are suspended.
    Return True
  End Get
End Property

''' <summary>
''' Gets if the list is fixed size.
''' </summary>
Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
  Get
    Return False
  End Get
End Property

''' <summary>
''' Adds the PropertyDescriptor to the indexes used for searching.
''' </summary>
''' <param name="prop">The property to add as a search index.</param>
Public Overridable Sub AddIndex(prop As PropertyDescriptor) Implements IBindingList.AddIndex
  'this functionality is not planned due to a lack of need for it at this time
End Sub

''' <summary>
''' Removes the PropertyDescriptor from the indexes used for searching.
''' </summary>
''' <param name="prop">The property to remove as a search index.</param>
Public Sub RemoveIndex(prop As PropertyDescriptor) Implements IBindingList.RemoveIndex
  'this functionality is not planned due to a lack of need for it at this time
End Sub

''' <summary>
''' Removes the current sorting.
''' </summary>
Public Overridable Sub RemoveSort() Implements ISortable(Of T).RemoveSort, IBindingList.RemoveSort
End Sub

''' <summary>
''' Sorts the collection for the given property and direction.
''' </summary>
''' <param name="prop">The property to sort on.</param>
''' <param name="direction">The direction to sort in.</param>
Public Overridable Sub ApplySort(prop As PropertyDescriptor, direction As ListSortDirection) Implements IBindingList.ApplySort
  Dim keyComparer As IComparer = Nothing
  ' With no comparer registered for prop, PropertyComparer receives Nothing.
  If _comparerReg IsNot Nothing Then _comparerReg.TryGetValue(prop, keyComparer)
  Sort(New PropertyComparer(Of T)(prop, direction, keyComparer, False), _sortType)
End Sub

''' <summary>
''' Sorts this collection.
''' </summary>
''' <param name="comparer">The compare to sort with.</param>
''' <param name="type">The type of sort to apply.</param>
Public Overridable Sub Sort(comparer As IComparer(Of T), Optional type As SortType = SortType.USE_DEFAULT) Implements ISortable(Of T).Sort
  If Not Me.SupportsSorting Then
    Throw New NotSupportedException("ApplySort is not supported on a binding list unless sorting is supported.")
  End If

  ' With fewer than two items, the comparer is not stored and IsSorted does not change, yet
  ' SortApplied and the Reset notification still fire. With two or more items, a Nothing
  ' comparer clears the sort and returns before any event.
  If Me.Count >= 2 Then
    _currComparer = comparer
    If _currComparer Is Nothing Then Return

    If type = SortType.USE_DEFAULT Then
      ' USE_DEFAULT falls back to this list's SortType, and to insertion sort when that is
      ' USE_DEFAULT too.
      type = If(_sortType = SortType.USE_DEFAULT, SortType.INSERTION_SORT, _sortType)
    End If

    'copy data to a temp list
    Dim temp As New List(Of T)(_guts)
    If type = SortType.QUICK_SORT Then
      ' List(Of T).Sort is not stable, so items that compare equal can change their relative
      ' order.
      temp.Sort(_currComparer)
    ElseIf type = SortType.INSERTION_SORT Then
      UtilFuncs.InsertionSort(temp, _currComparer)
    End If

    'recreate binding list
    _guts.Clear()
    For Each item As T In temp
      _guts.Add(item)
    Next
  End If

  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then
    RaiseEvent SortApplied(Me, EventArgs.Empty)
  End If

  OnListChanged(ListChangedType.Reset, -1)
End Sub

Private ReadOnly Property IComparerAsSorted As IComparer(Of T) Implements ISortable(Of T).Comparer
  Get
    Return _currComparer
  End Get
End Property

#Region " Searching functionality. "

''' <summary>
''' Searches for an item using the supplied property and key value. Returns -1 if not present.
''' </summary>
''' <param name="prop">The property to search on.</param>
''' <param name="key">The key to search for.</param>
''' <returns>The index of the item or -1 if not present.</returns>
''' <remarks>this is a very slow process.</remarks>
Public Overridable Function Find(prop As PropertyDescriptor, key As Object) As Integer Implements IBindingList.Find
  If Not Me.SupportsSearching Then
    Throw New NotSupportedException("Find is not supported on a binding list unless searching is supported.")
  End If

  Dim index As Integer = 0
  ' This is a linear scan in list order; the first item whose property value Equals key wins.
  Using iter As IEnumerator(Of T) = GetEnumerator()
    While iter.MoveNext
      Dim item As T = iter.Current
      If Object.Equals(prop.GetValue(item), key) Then Return index
      index += 1
    End While
  End Using

  Return -1
End Function

#End Region

#Region " Sorting functionality. "

''' <summary>
''' Gets the direction the list is sorted in.
''' </summary>
''' <value>The direction the list is sorted in.</value>
Public Overridable ReadOnly Property SortDirection As ListSortDirection Implements IBindingList.SortDirection
  Get
    ' Ascending is reported whenever the comparer carries no direction, including when the list
    ' is unsorted.
    Dim ibl As IDirectionAwareComparer(Of T) = TryCast(_currComparer, IDirectionAwareComparer(Of T))
    Return If(ibl IsNot Nothing, ibl.Direction, ListSortDirection.Ascending)
  End Get
End Property

''' <summary>
''' Gets the property that the list is sorted by.
''' </summary>
''' <value>The property the list is sorted by.</value>
Public Overridable ReadOnly Property SortProperty As PropertyDescriptor Implements IBindingList.SortProperty
  Get
    ' A custom comparer passed to Sort leaves this Nothing even though IsSorted is True.
    Dim ibl As PropertyComparer(Of T) = TryCast(_currComparer, PropertyComparer(Of T))
    Return If(ibl IsNot Nothing, ibl.[Property], Nothing)
  End Get
End Property

''' <summary>
''' Gets if list is sorted according to sorting in effect.
''' </summary>
''' <value><c>true</c> if this instance is currently sorted; otherwise, <c>false</c>.</value>
Public Overridable ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted, ISortable(Of T).IsSorted
  Get
    ' The comparer is set only by Sort with at least two items. It is cleared by Sort with
    ' Nothing, or by VerifySort when the order breaks.
    Return _currComparer IsNot Nothing
  End Get
End Property

''' <summary>
''' Gets whether this list supports searching.
''' </summary>
''' <value>Whether this list supports searching.</value>
Public Overridable ReadOnly Property SupportsSearching As Boolean Implements IBindingList.SupportsSearching
  Get
    Return Me.BoolValue(Bools.ALLOW_SEARCH)
  End Get
End Property

''' <summary>
''' Sets whether the list should allow searching.
''' </summary>
''' <param name="support">Whether to support searching or not.</param>
Public Sub SetSupportsSearching(support As Boolean)
  Me.BoolValue(Bools.ALLOW_SEARCH) = support
End Sub

''' <summary>
''' Gets whether this list supports sorting.
''' </summary>
''' <value>Whether this list supports sorting.</value>
Public Overridable ReadOnly Property SupportsSorting As Boolean Implements IBindingList.SupportsSorting
  Get
    Return Me.BoolValue(Bools.ALLOW_SORT)
  End Get
End Property

''' <summary>
''' Gets or sets the type of sorting to apply for pre-existing data when the default behavior is used.
''' By default, insertion sort is used.
''' </summary>
''' <value>The type of the sort.</value>
Public Property SortType As SortType Implements ISortable(Of T).SortType
  Get
    Return _sortType
  End Get
  Set(value As SortType)
    _sortType = value
  End Set
End Property

''' <summary>
''' Sets whether the list should allow sorting.
''' </summary>
''' <param name="support">Whether to support sorting or not.</param>
Public Sub SetSupportsSorting(support As Boolean)
  Me.BoolValue(Bools.ALLOW_SORT) = support
End Sub

#End Region

''' <summary>
''' Gets whether this list raises item changed events.
''' </summary>
''' <value><c>true</c> if [raises item changed events]; otherwise, <c>false</c>.</value>
''' <remarks>this interface is used to support sorting and searching. As such, other methods which
''' support those behaviors should throw an exception if they are called and this property is
''' false.</remarks>
Public Overridable ReadOnly Property RaisesItemChangedEvents As Boolean Implements IRaiseItemChangedEvents.RaisesItemChangedEvents
  Get
    Return True
  End Get
End Property

Public Sub RegisterComparer(forProp As PropertyDescriptor, keyCompare As IComparer)
  If _comparerReg Is Nothing Then
    _comparerReg = New Dictionary(Of PropertyDescriptor, IComparer)(4)
  End If
  ' Registering again for the same property replaces the earlier comparer.
  _comparerReg(forProp) = keyCompare
End Sub

Public Function UnregisterComparer(forProp As PropertyDescriptor) As Boolean
  If _comparerReg Is Nothing Then Return False
  Return _comparerReg.Remove(forProp)
End Function

Public Function IsComparerRegistered(forProp As PropertyDescriptor) As Boolean
  If _comparerReg Is Nothing Then Return False
  Return _comparerReg.ContainsKey(forProp)
End Function

Public Sub SuspendEvents() Implements IEventSuspender.SuspendEvents
  ' Suspension silences every event, including ListChanged, and ResumeEvents raises no Reset.
  ' Bound views therefore do not learn of changes made while suspended.
  Me.BoolValue(Bools.EVENTS_SUSPENDED) = True
End Sub

Public Sub ResumeEvents() Implements IEventSuspender.ResumeEvents
  Me.BoolValue(Bools.EVENTS_SUSPENDED) = False
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list. Key comparison through the
''' default equality comparer and item comparison always uses the default equality
''' comparer. This also uses a default threshold and does not provide a default sorting type.
''' </summary>
Public Sub New()
  ' A threshold of 0 makes KeyedCollection build its key dictionary on the first add.
  _guts = New KeyedCollectionImpl(Me, 0)
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list. Items are compared using the
''' default equality comparer.
''' </summary>
''' <param name="keyCompare">The key to compare keys with.</param>
Public Sub New(keyCompare As IEqualityComparer(Of KeyT), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, keyCompare, threshold)
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list. Key comparison through the
''' default equality comparer and item comparison uses the given comparer.
''' </summary>
''' <param name="itemCompare">The item comparer.</param>
Public Sub New(itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, threshold)
  ' Nothing keeps the default item comparer.
  If itemCompare IsNot Nothing Then _itemComparer = itemCompare
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="keyCompare">The key comparer.</param>
''' <param name="itemCompare">The item comparer.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(keyCompare As IEqualityComparer(Of KeyT), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, keyCompare, threshold)
  If itemCompare IsNot Nothing Then _itemComparer = itemCompare
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As IEnumerable(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  ' The copy is keyed while this constructor runs, so GetKeyForItem is called before any derived
  ' constructor body has run.
  _guts = New KeyedCollectionImpl(Me, copy, threshold)
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As ObservableKeyedBindingList(Of KeyT, T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  ' Only the items are copied. The source's item comparer, sort state, flags and event handlers
  ' are not.
  _guts = New KeyedCollectionImpl(Me, copy._guts, threshold)
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="keyCompare">The key comparer.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As IEnumerable(Of T), keyCompare As IEqualityComparer(Of KeyT), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, copy, keyCompare, threshold)
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="itemCompare">The item comparer.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As IEnumerable(Of T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  ' Nothing here makes the inner collection use the default key comparer.
  _guts = New KeyedCollectionImpl(Me, copy, Nothing, threshold)
  If itemCompare IsNot Nothing Then _itemComparer = itemCompare
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="keyCompare">The key comparer.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As IEnumerable(Of T), keyCompare As IEqualityComparer(Of KeyT), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, copy, keyCompare, threshold)
  If itemCompare IsNot Nothing Then _itemComparer = itemCompare
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="keyCompare">The key comparer.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As ObservableKeyedBindingList(Of KeyT, T), keyCompare As IEqualityComparer(Of KeyT), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, copy._guts, keyCompare, threshold)
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="itemCompare">The item comparer.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As ObservableKeyedBindingList(Of KeyT, T), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, copy._guts, Nothing, threshold)
  If itemCompare IsNot Nothing Then _itemComparer = itemCompare
  _sortType = sortType
End Sub

''' <summary>
''' Constructs an instance of the observable keyed binding list.
''' </summary>
''' <param name="copy">The collection to copy.</param>
''' <param name="keyCompare">The key comparer.</param>
''' <param name="itemCompare">The item comparer.</param>
''' <param name="sortType">The type of sort to use.</param>
Public Sub New(copy As ObservableKeyedBindingList(Of KeyT, T), keyCompare As IEqualityComparer(Of KeyT), itemCompare As IEqualityComparer(Of T), Optional threshold As Integer = 0, Optional sortType As SortType = SortType.INSERTION_SORT)
  _guts = New KeyedCollectionImpl(Me, copy._guts, keyCompare, threshold)
  If itemCompare IsNot Nothing Then _itemComparer = itemCompare
  _sortType = sortType
End Sub

#Region " Protected level functionality. "
#Region " OnListChanged functionality. "

''' <summary>
''' Invokes the ListChanged event.
''' </summary>
''' <param name="ltType">The type of list change that occured.</param>
''' <param name="index">The index that was added/deleted/moved.</param>
''' <param name="oldIndex">The previous index for an item if moved, or the old index in all other cases (where this does not apply). If -1 it is not considered.</param>
Protected Sub OnListChanged(ltType As ListChangedType, index As Integer, Optional oldIndex As Integer = -1)
  ' SupportsChangeNotification is overridable; a subclass returning False turns ListChanged off
  ' entirely.
  If Not Me.SupportsChangeNotification Then Exit Sub
  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, index, oldIndex))
End Sub

''' <summary>
''' Invokes the ListChanged event.
''' </summary>
''' <param name="ltType">The type of list change that occured.</param>
''' <param name="propDesc">The property that triggered the change. Nothing if does not apply.</param>
Protected Sub OnListChanged(ltType As ListChangedType, propDesc As PropertyDescriptor)
  If Not Me.SupportsChangeNotification Then Exit Sub
  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, propDesc))
End Sub

''' <summary>
''' Invokes the ListChanged event.
''' </summary>
''' <param name="ltType">The type of list change that occured.</param>
''' <param name="newIndex">The index relevant to the list change. -1 if not relevant.</param>
''' <param name="propDesc">The property that triggered the change.</param>
Protected Sub OnListChanged(ltType As ListChangedType, newIndex As Integer, propDesc As PropertyDescriptor)
  If Not Me.SupportsChangeNotification Then Exit Sub
  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, propDesc))
End Sub

#End Region

#Region " Top level list modifcation behavior. "

''' <summary>
''' Adds a new item to the list. This method uses the create new item event to create the item
''' to be added. Throws a NotSupportedException if the AllowNew property returns false and an
''' ApplicationError if nothing listens to the create new item event. The item is added to the
''' binding list when the addition is not canceled.
''' </summary>
''' <returns>The new item.</returns>
Protected Function AddNew() As Object Implements IBindingList.AddNew
  If Not Me.AllowNew Then
    Throw New NotSupportedException("This instance of the observable keyed binding list is not set to allow addition of new items using the add new method.")
  End If

  ' Without a handler there is no way to build the item, so this fails before any add event.
  If CreateNewItemEvent Is Nothing Then
    Throw New ApplicationError("An attempt was made to use the AddNew method to add a new item to a keyed binding list but there are no listeners to the CreateNewItem event to provide the new item.")
  End If

  Dim newItem As T = Nothing
  RaiseEvent CreateNewItem(Me, newItem)
  ' Not binds more loosely than the comparison in Visual Basic, so this reads as Not
  ' (Add(newItem) < 0). The new item is returned unless a listener canceled the add and Add gave
  ' -1.
  If Not Add(newItem) < 0 Then Return newItem
  Return Nothing
End Function

''' <summary>
''' Inserts an item into this collection at the specified index and potentially verifies that
''' the sort is still valid.
''' </summary>
''' <param name="index">The index at which to insert.</param>
''' <param name="item">The item to insert.</param>
''' <param name="verifySort">Whether to verify the sort of the collection.</param>
''' <returns>True if inserted, false otherwise.</returns>
Protected Function Insert(index As Integer, item As T, verifySort As Boolean) As Boolean
  Dim args As ModifyingListEventArgs(Of T) = Nothing
  Dim cancel As Boolean = False

  ' This follows the same shared-args pattern as RemoveAt: the Cancel value after
  ' AfterAddingItem decides.
  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AddingItemEvent IsNot Nothing Then
    args = New ModifyingListEventArgs(Of T)(index, item, "", False)
    RaiseEvent AddingItem(Me, args)
    cancel = args.Cancel
  End If

  If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) AndAlso AfterAddingItemEvent IsNot Nothing Then
    If args Is Nothing Then
      args = New ModifyingListEventArgs(Of T)(index, item, "", False)
    End If
    RaiseEvent AfterAddingItem(Me, args)
    cancel = args.Cancel
  End If

  If Not cancel Then
    ' A duplicate key makes this throw after the pre-add events have already run.
    _guts.Insert(index, item)
    If verifySort Then
      ' VerifySort compares only the new item with its neighbours. An out-of-order insert is not
      ' refused; it makes the list unsorted.
      Me.VerifySort(index)
    End If
    If T_RAISES_PROP_CHNG AndAlso RaisesItemChangedEvents Then
      Dim itemAsNotifyPropChng = DirectCast(item, INotifyPropertyChanged)
      AddHandler itemAsNotifyPropChng.PropertyChanged, AddressOf OnItemPropertyChanged
    End If
    ' ListChanged comes after the sort check, so a handler reading IsSorted sees the updated
    ' state.
    OnListChanged(ListChangedType.ItemAdded, index)


    If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then
      RaiseEvent AddedItem(Me, New ModifiedListEventArgs(Of T)(index, item))
    End If
  Else
    If Not Me.BoolValue(Bools.EVENTS_SUSPENDED) Then
      RaiseEvent AddItemCanceled(Me, New ModifyListCanceledEventArgs(Of T)(args))
    End If
  End If

  Return Not cancel
End Function

#End Region

#Region " Utility properties, functions and delegates. "

Private Property BoolValue(flag As Bools) As Boolean
  Get
    ' Each Bools value is one bit of _bools, so the flags must be distinct single bits no
    ' greater than 128. For example, clearing flag 4 from 31 gives 31 And Not 4 = 27.
    Return (_bools And CByte(flag)) <> 0
  End Get
  Set(value As Boolean)
    _bools = If(value, _bools Or CByte(flag), _bools And Not CByte(flag))
  End Set
End Property

''' <summary>
''' Gets the item at the specified index.
''' </summary>
''' <param name="index">The index.</param>
''' <returns>The item.</returns>
Private ReadOnly Property ReadOnlyItem(index As Integer) As T
  Get
    Return _guts(index)
  End Get
End Property

''' <summary>
''' Finds the index for the insert to allow for binary insertion searching.
''' </summary>
''' <param name="item">The item to search for.</param>
''' <returns>The index for the item.</returns>
Private Function FindIndexForNewItem(item As T) As Integer
  Return BinarySearch(item, 0, _guts.Count - 1).First
End Function

''' <summary>
''' Uses binary search to find the index for a value in this list. If this list is not sorted
''' then a pair indicating that the index is at the end of the list and it is unsorted is 
''' returned.
''' </summary>
''' <param name="item">The item to search for.</param>
''' <param name="lo">The lower bound of the range to search.</param>
''' <param name="hi">The upper bound of the range to search.</param>
''' <returns>A pair indicating whether the found index is the insert index if the list was sorted
''' or a direct index of the item if it was found and whether the list is sorted. If the list
''' is sorted the index value after the search will represent the index that the value
''' should be inserted at to maintain sort order.</returns>
Private Function BinarySearch(item As T, lo As Integer, hi As Integer) As Pair(Of Integer, Boolean)
  If Not Me.IsSorted Then
    ' An unsorted list puts every new item at the end, at index Count.
    Return Common.Util.UtilFuncs.MakePair(_guts.Count, False)
  End If

  ' The search result only means something while _guts is ordered by _currComparer. That is why
  ' inserts at a caller-chosen index run VerifySort and drop the comparer once the order breaks.
  Return CollectionsUtil.BinarySearch(CollectionsUtil.AsReadOnly(_guts), item, _currComparer, lo, hi)
End Function

''' <summary>
''' Verifies whether the sort is still valid around the index supplied, checking the items
''' next to it on each side. If the order is broken, the list is no longer considered sorted.
''' </summary>
''' <param name="newIndex">The hint indicating the center of the range. If not within the bounds
''' of the list, the entire list is checked.</param>
''' <returns>True if the list is not sorted or holds fewer than two items, false otherwise.</returns>
Private Function VerifySort(Optional newIndex As Integer = -1) As Boolean
  Dim len As Integer = _guts.Count
  If Not Me.IsSorted OrElse len < 2 Then Return True

  If newIndex >= len Then
    newIndex = -1
  End If
  ' The checked window is the new item and one neighbour on each side. With 5 items and newIndex
  ' 2, the pairs (1,2) and (2,3) are compared. newIndex 0 compares only (0,1). newIndex -1, or 5
  ' and above, checks every pair from 0 to 4.
  Dim first As Integer = If(newIndex <= 0, 0, newIndex - 1)
  Dim finish As Integer = If(newIndex < 0, len - 1, Math.Min(len - 1, newIndex + 1))

  Dim sorted As Boolean = True
  For i As Integer = first To finish - 1
    Dim res As Integer = _currComparer.Compare(_guts(i), _guts(i + 1))
    If res > 0 Then
      sorted = False
      Exit For
    End If
  Next
  ' Dropping the comparer marks the list unsorted. IsSorted turns False, SortProperty gives
  ' Nothing, and later Add calls append at the end instead of searching for a slot.
  If Not sorted Then _currComparer = Nothing
End Function

''' <summary>
''' Verifies an untyped item of the sort expected by the list. If the value is not of the needed
''' type then an exception is thrown iff desired by the user of this function. If not it returns
''' false.
''' </summary>
''' <param name="item">The item.</param>
''' <param name="throwIfNot">Whether to throw on a non-casting item.</param>
''' <returns>Whether the item is of the appropriate type.</returns>
Private Function VerifyType(item As Object, Optional throwIfNot As Boolean = True) As Boolean
  ' TypeOf ... Is T also accepts subtypes of T.
  If TypeOf item Is T Then Return True
  If throwIfNot Then
    Throw New ArgumentException("An attempt was made to perform an operation on a collection holding items of type """ &
                                GetType(T).Name & """ using an object of type """ & item.GetType().Name & """.")
  End If
  Return False
End Function

#End Region

#End Region

#Region " Non-generic list functionality. "

Private Property NonGenericItem(index As Integer) As Object Implements IList.Item
  Get
    Return _guts(index)
  End Get
  Set(value As Object)
    VerifyType(value, True)
    ' Like ItemByIndex, this bypasses the events, the ListChanged notification and the sort
    ' check.
    _guts(index) = DirectCast(value, T)
  End Set
End Property

Private Function NonGenericAdd(value As Object) As Integer Implements IList.Add
  VerifyType(value, True)
  Dim item As T = DirectCast(value, T)
  Dim index As Integer = FindIndexForNewItem(item)
  If Not Insert(index, item, False) Then Return -1
  Return index
End Function

Public Function NonGenericGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
  Return DirectCast(_guts, IEnumerable).GetEnumerator()
End Function

Private Function NonGenericIndexOf(value As Object) As Integer Implements IList.IndexOf
  VerifyType(value, True)
  Return IndexOf(DirectCast(value, T))
End Function

Private Sub NonGenericInsert(index As Integer, value As Object) Implements IList.Insert
  VerifyType(value, True)
  ' An explicit index may break the order, so the sort is verified.
  Insert(index, DirectCast(value, T), True)
End Sub

Private Sub NonGenericRemove(item As Object) Implements IList.Remove
  VerifyType(item, True)
  Remove(DirectCast(item, T))
End Sub

Private Sub NonGenericCopyTo(target As Array, index As Integer) Implements ICollection.CopyTo
  ' Array.SetValue throws InvalidCastException when the target's element type cannot hold T.
  For Each item As T In _guts
    target.SetValue(item, index)
    index += 1
  Next
End Sub

Private Function NonGenericContains(item As Object) As Boolean Implements IList.Contains
  VerifyType(item, True)
  Return Contains(DirectCast(item, T))
End Function

Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly, IList.IsReadOnly
  Get
    Return DirectCast(_guts, ICollection(Of T)).IsReadOnly
  End Get
End Property

Private ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
  Get
    ' The lock object is the inner collection's SyncRoot.
    If TypeOf _guts Is ICollection Then Return DirectCast(_guts, ICollection).SyncRoot
    Return _guts
  End Get
End Property

Private ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
  Get
    If TypeOf _guts Is ICollection Then Return DirectCast(_guts, ICollection).IsSynchronized
    Return False
  End Get
End Property

#End Region

#Region " Private level functionality. "

''' <summary>
''' The type used to store the guts of this list.
''' </summary>
<Serializable>
Private Class KeyedCollectionImpl
  Inherits KeyedCollection(Of KeyT, T)

  ''' <summary>
  ''' Keys always come from the outer list's GetKeyForItem. KeyedCollection fills its key
  ''' dictionary at insert time, so an item's key must not change while the item is stored, or
  ''' lookups by key miss it.
  ''' </summary>
  Protected Overrides Function GetKeyForItem(item As T) As KeyT
    Return _list.GetKeyForItem(item)
  End Function

  Public Sub New(list As ObservableKeyedBindingList(Of KeyT, T), Optional threshold As Integer = 0)
    ' A Nothing comparer makes KeyedCollection use the default equality comparer for KeyT.
    MyBase.New(Nothing, threshold)
    _list = list
  End Sub

  Public Sub New(list As ObservableKeyedBindingList(Of KeyT, T), keyCompare As IEqualityComparer(Of KeyT), Optional threshold As Integer = 0)
    MyBase.New(keyCompare, threshold)
    _list = list
  End Sub

  Public Sub New(list As ObservableKeyedBindingList(Of KeyT, T), copy As IEnumerable(Of T), Optional threshold As Integer = 0)
    MyBase.New(Nothing, threshold)
    _list = list
    ' Items are added straight to the inner collection, so no events are raised and no
    ' property-changed handlers are attached for copied items. A duplicate key throws
    ' ArgumentException.
    For Each item As T In copy
      Me.Add(item)
    Next
  End Sub

  Public Sub New(list As ObservableKeyedBindingList(Of KeyT, T), copy As IEnumerable(Of T),
                 keyCompare As IEqualityComparer(Of KeyT), Optional threshold As Integer = 0)
    MyBase.New(keyCompare, threshold)
    _list = list
    For Each item As T In copy
      Me.Add(item)
    Next
  End Sub

  Private ReadOnly _list As ObservableKeyedBindingList(Of KeyT, T)
End Class

Private Sub NoReturnAdd(item As T) Implements ICollection(Of T).Add
  ' The index is dropped, so a canceled add passes silently through ICollection(Of T).Add.
  Me.Add(item)
End Sub

Private Sub NoReturnRemoveAt(index As Integer) Implements IList.RemoveAt
  ' The Boolean is dropped, so a canceled removal passes silently through IList.RemoveAt.
  Me.RemoveAt(index)
End Sub

Private Sub NoReturnInsert(index As Integer, item As T)
  Insert(index, item, True)
End Sub

#End Region

End Class
