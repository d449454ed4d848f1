Imports Common.Collections
Imports System.ComponentModel

Imports Common.Events
Imports Common.Exceptions
Imports Common.Util

' BEGIN: Common.Databinding
''' <summary>
''' An implementation of the <see cref="IBindingList(Of T)"/> interface that allows direct access to 
''' the items based on a key value, where the key values of the items are contained within the items. 
''' </summary>
''' <typeparam name="KeyT">The type of the key for each item.</typeparam>
''' <typeparam name="T">The type of items held in the list.</typeparam>
<Serializable()>
Public MustInherit Class ObservableKeyedBindingList(Of KeyT, T)
    Implements IKeyedCollection(Of KeyT, T),
               IBindingList(Of T),
               System.ComponentModel.IRaiseItemChangedEvents,
               ISortable(Of T)


#Region "Inner Class: KeyedCollectionImpl"

    <Serializable()>
    Private Class KeyedCollectionImpl
        Inherits KeyedCollection(Of KeyT, T)

        Private ReadOnly _list As ObservableKeyedBindingList(Of KeyT, T)

        ''' <summary>
        ''' The key comes from the outer list's overridable GetKeyForItem. The copy constructors
        ''' run this while the outer list is still being constructed. An override must therefore
        ''' derive the key from the item alone, not from fields that its own class sets up
        ''' later.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As T) As KeyT
            Return _list.GetKeyForItem(item)
        End Function

        Public Sub New(ByVal list As ObservableKeyedBindingList(Of KeyT, T), Optional ByVal threshold As Integer = 0)
            MyBase.New(CType(Nothing, IEqualityComparer(Of KeyT)), threshold)
            _list = list
        End Sub

        Public Sub New(ByVal list As ObservableKeyedBindingList(Of KeyT, T), ByVal keyCompare As IEqualityComparer(Of KeyT),
                        Optional ByVal threshold As Integer = 0)
            MyBase.New(keyCompare, threshold)
            _list = list
        End Sub

        Public Sub New(ByVal list As ObservableKeyedBindingList(Of KeyT, T), ByVal copy As IEnumerable(Of T), Optional ByVal threshold As Integer = 0)
            MyBase.New(CType(Nothing, IEqualityComparer(Of KeyT)), threshold)
            ' _list must be assigned before the loop. Each Add asks the base collection for
            ' the item's key, and that request comes back through _list to the outer list's
            ' GetKeyForItem.
            _list = list
            ' Copied items go straight into the inner collection. No adding events are raised
            ' and no property change handler is attached to them. They keep the source order
            ' and no sort is applied.
            For Each item As T In copy
                Me.Add(item)
            Next
        End Sub

        Public Sub New(ByVal list As ObservableKeyedBindingList(Of KeyT, T), ByVal copy As IEnumerable(Of T),
                        ByVal keyCompare As IEqualityComparer(Of KeyT), Optional ByVal threshold As Integer = 0)
            MyBase.New(keyCompare, threshold)
            ' Same ordering rule as the other copy constructor: the Add calls below need
            ' _list.
            _list = list
            For Each item As T In copy
                Me.Add(item)
            Next
        End Sub
    End Class

#End Region

    ' Flags for use with _bools
    <Flags()>
    Private Enum Bools As Byte
        ALLOW_REMOVE = 1
        ALLOW_EDIT = 2
        ALLOW_NEW = 4
        ALLOW_SEARCH = 8
        ALLOW_SORT = 16
        ''' <summary>
        ''' Not part of the default set, so events are raised from construction on.
        ''' </summary>
        EVENTS_SUSPENDED = 128
    End Enum

    ''' <summary>
    ''' This is the single store for both the order and the key lookup; every index used by the
    ''' list refers to it.
    ''' </summary>
    Private ReadOnly _guts As KeyedCollection(Of KeyT, T)
    ''' <summary>
    ''' Nothing means the list is unsorted.
    ''' </summary>
    Private _currComparer As IComparer(Of T) = Nothing
    ''' <summary>
    ''' The default is 31, with every allowance on and events not suspended. Suspending events
    ''' sets the high bit: 31 Or 128 = 159.
    ''' </summary>
    Private _bools As Byte = (Bools.ALLOW_REMOVE Or Bools.ALLOW_EDIT Or Bools.ALLOW_NEW _
                              Or Bools.ALLOW_SEARCH Or Bools.ALLOW_SORT)
    Private ReadOnly _itemComparer As IEqualityComparer(Of T) = EqualityComparer(Of T).Default
    Private _sortType As SortType = SortType.Stable
    ''' <summary>
    ''' Created on the first registration. Nothing means no comparers are registered, and every
    ''' reader checks for that.
    ''' </summary>
    Private _comparerReg As Dictionary(Of PropertyDescriptor, IComparer)

    ''' <summary>
    ''' Evaluated once per closed generic type from the declared T, not from each item's runtime
    ''' type. When T itself does not implement INotifyPropertyChanged, no item is hooked, even
    ''' one whose runtime type does.
    ''' </summary>
    Private Shared ReadOnly T_RAISES_PROP_CHNG As Boolean = (GetType(T).GetInterface(NameOf(INotifyPropertyChanged)) IsNot Nothing)
    ''' <summary>
    ''' Property names in change notifications are looked up in the descriptors of the declared
    ''' T.
    ''' </summary>
    Private Shared ReadOnly T_PROPS As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))

    <NonSerialized()> Public Event ListChanged As ListChangedEventHandler Implements IBindingList(Of T).ListChanged

    <NonSerialized()> Public Event CreateNewItem As CreateNewItemDelegate
    Public Delegate Sub CreateNewItemDelegate(ByVal list As ObservableKeyedBindingList(Of KeyT, T), ByRef newItem As T)

    <NonSerialized()> Public Event SortApplied As ISortable(Of T).EventHandler(Of ISortable(Of T), EventArgs) Implements ISortable(Of T).SortApplied


    ''' <summary>
    ''' Event that is raised before an item is added to the binding list by way of the <see cref="Insert(Integer, T)"/> 
    ''' or <see cref="Add">Add</see> methods.
    ''' </summary>
    <NonSerialized()> Public Event AddingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IBindingList(Of T).AddingItem

    ''' <summary>
    ''' Event that is raised after the <see cref="AddingItem"/> event but before the item has been added 
    ''' to the list.  If the event handler cancels the operation then the item will not be added to the list.
    ''' </summary>
    <NonSerialized()> Public Event AfterAddingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IBindingList(Of T).AfterAddingItem

    ''' <summary>
    ''' Event that is raised after an item has been added to the binding list by way of the <see cref="Insert(Integer, T)"/> 
    ''' or <see cref="Add">Add</see> methods and after the item has been added.
    ''' </summary>
    <NonSerialized()> Public Event AddedItem As EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IBindingList(Of T).AddedItem

    ''' <summary>
    ''' Event that is raised when an item was <b>not</b> added due to the event handler(s) canceling the operation.
    ''' </summary>
    <NonSerialized()> Public Event AddItemCanceled As EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IBindingList(Of T).AddItemCanceled

    ''' <summary>
    ''' Event that is raised before an item is removed from the binding list using <see cref="Remove(T)">Remove</see> or 
    ''' <see cref="RemoveAt">RemoveAt</see>.
    ''' </summary>
    <NonSerialized()> Public Event RemovingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IBindingList(Of T).RemovingItem

    ''' <summary>
    ''' Event that is raised after the <see cref="RemovingItem"/> event and before the actual removal of the item.
    ''' </summary>
    <NonSerialized()> Public Event AfterRemovingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IBindingList(Of T).AfterRemovingItem

    ''' <summary>
    ''' Event that is raised after an item is removed from the binding list using <see cref="Remove(T)">Remove</see> or 
    ''' <see cref="RemoveAt">RemoveAt</see>.
    ''' </summary>
    <NonSerialized()> Public Event RemovedItem As EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IBindingList(Of T).RemovedItem

    ''' <summary>
    ''' Event that is raised when an item was <b>not</b> removed due to the event handler(s) canceling the operation.
    ''' </summary>
    <NonSerialized()> Public Event RemoveItemCanceled As EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IBindingList(Of T).RemoveItemCanceled

    ''' <summary>
    ''' Event that is raised before the item existing at a particular index is moved to a new index within the collection.
    ''' </summary>
    <NonSerialized()> Public Event MovingItem As EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IBindingList(Of T).MovingItem

    ''' <summary>
    ''' Event that is raised after the <see cref="MovingItem"/> event and before the item is moved.
    ''' </summary>
    <NonSerialized()> Public Event AfterMovingItem As EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IBindingList(Of T).AfterMovingItem

    ''' <summary>
    ''' Event that is raised after the item existing at a particular index has been moved to a new index within the collection.
    ''' </summary>
    <NonSerialized()> Public Event MovedItem As EventHandler(Of Object, MovedListItemEventArgs(Of T)) Implements IBindingList(Of T).MovedItem

    ''' <summary>
    ''' Event that is raised after the item existing at a particular index has <b>not</b> been moved to a new index within 
    ''' the collection due to the cancellation by one or more of the event handlers.
    ''' </summary>
    <NonSerialized()> Public Event MoveItemCanceled As EventHandler(Of Object, MoveListItemCanceledEventArgs(Of T)) Implements IBindingList(Of T).MoveItemCanceled

    ''' <summary>
    ''' Returns the key value for a given item in the list.
    ''' </summary>
    ''' <param name="item">The item in the list</param>
    ''' <returns>The key value for the <paramref name="item"/></returns>
    Protected MustOverride Function GetKeyForItem(ByVal item As T) As KeyT Implements IReadOnlyKeyedCollection(Of KeyT, T).GetKeyForItem

    ''' <summary>
    ''' Adds a single item to the list and returns the index of the item in the list if the addition was successful.
    ''' </summary>
    ''' <param name="item">The new item to add to the list.</param>
    ''' <returns>The index of the new item in the list if it was added successfully, otherwise -1 is returned to indicate that 
    ''' there was an error adding the new item.</returns>
    Public Function Add(ByVal item As T) As Integer Implements IMutableList(Of T).Add
        ' When sorted, the index comes from a search over the whole list with the current
        ' comparer; when not sorted, it is Count, so the item is appended.
        Dim index As Integer = FindIndexForNewItem(item)
        ' verifySort is False because the index was chosen to fit the current sort.
        If Insert(index, item, False) = True Then
            Return index
        Else
            ' -1 is returned only when a handler canceled the addition.
            Return -1
        End If
    End Function

#Region "Removal Methods"

    ''' <summary>
    ''' Removes the single item in the list with the given key value.
    ''' </summary>
    ''' <param name="key">The key value of the item to be removed.</param>
    ''' <returns><c>True</c> if the item was in the list and was removed and <c>False</c> if the item was not in the list.</returns>
    Public Function Remove(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, T).Remove
        Dim item As T = Nothing
        If _guts.TryGetItem(key, item) = False Then Return False
        Return Me.Remove(item)
    End Function

    ''' <summary>
    ''' Removes the item passed from the list.
    ''' </summary>
    ''' <param name="item">The item to be removed.</param>
    ''' <returns><c>True</c> if the item was in the list and was removed and <c>False</c> if the item was not in the list.</returns>
    Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove, IMutableList(Of T).Remove
        ' The key lookup runs first, so an item whose key is absent is rejected without a
        ' scan.
        If Me.ContainsKey(GetKeyForItem(item)) = False Then Return False
        ' The position is found by the item comparer, not by key. An item that shares a key
        ' with a stored item but is not equal to it under that comparer gives -1 and is not
        ' removed.
        Dim ndx As Integer = Me.IndexOf(item)
        If ndx = -1 Then Return False

        Return Me.RemoveAt(ndx)
    End Function

    ''' <summary>
    ''' Removes the item at the given index from the binding list.
    ''' </summary>
    ''' <param name="index">The index of the item to be removed.</param>
    ''' <returns><c>True</c> if the item was removed and <c>False</c> if the removal was canceled.</returns>
    Public Function RemoveAt(ByVal index As Integer) As Boolean Implements IMutableList(Of T).RemoveAt
        ' Get the item at the index being removed
        Dim item As T = _guts(index)

        ' RemovingItem and AfterRemovingItem share one argument object. AfterRemovingItem
        ' handlers see the Cancel value left by RemovingItem and may set it either way; only
        ' the value after the last handler decides.
        Dim evntArgs As ModifyingListEventArgs(Of T) = Nothing
        Dim cancel As Boolean = False

        ' While events are suspended neither event is raised. A removal then cannot be
        ' canceled and always goes ahead.
        If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False AndAlso RemovingItemEvent IsNot Nothing Then
            evntArgs = New ModifyingListEventArgs(Of T)(index, item, "", False)
            RaiseEvent RemovingItem(Me, evntArgs)
            cancel = evntArgs.Cancel
        End If

        If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False AndAlso AfterRemovingItemEvent IsNot Nothing Then
            If evntArgs Is Nothing Then evntArgs = New ModifyingListEventArgs(Of T)(index, item, "", False)

            RaiseEvent AfterRemovingItem(Me, evntArgs)
            ' This overwrites rather than combines, so a cancel set during RemovingItem can be
            ' undone here.
            cancel = evntArgs.Cancel
        End If

        If cancel = False Then
            ' Not canceled so remove the item from the collection
            _guts.RemoveAt(index)

            ' If the type T raises property changed events, then remove this instance as a listener on those events
            If T_RAISES_PROP_CHNG = True Then
                ' The handler is detached so that later changes on the removed item no longer
                ' reach OnItemPropertyChanged, which would report them at index -1.
                RemoveHandler DirectCast(item, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged
            End If

            ' Not canceled so now raise the list changed event
            OnListChanged(ListChangedType.ItemDeleted, index)

            If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
                RaiseEvent RemovedItem(Me, New ModifiedListEventArgs(Of T)(index, item))
            End If

        Else ' Operation canceled
            If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
                ' evntArgs is never Nothing here: cancel only becomes True after one of the
                ' two events above has created it.
                RaiseEvent RemoveItemCanceled(Me, New ModifyListCanceledEventArgs(Of T)(evntArgs))
            End If
        End If

        Return (cancel = False)
    End Function

    ''' <summary>
    ''' Moves the item at the current index to a new index within the list.
    ''' </summary>
    ''' <param name="currIndex">The index of the item to move.</param>
    ''' <param name="newIndex">The index to move the item to.</param>
    Public Sub Move(ByVal currIndex As Integer, ByVal newIndex As Integer) Implements IKeyedCollection(Of KeyT, T).Move, IBindingList(Of T).Move
        ' Moving an item onto its own index raises no events at all.
        If currIndex <> newIndex Then
            Dim evntArgs As MovingListItemEventArgs(Of T) = Nothing
            Dim cancel As Boolean = False
            Dim item As T = _guts(currIndex)

            If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False AndAlso MovingItemEvent IsNot Nothing Then
                evntArgs = New MovingListItemEventArgs(Of T)(currIndex, newIndex, item, "", False)
                RaiseEvent MovingItem(Me, evntArgs)
                cancel = evntArgs.Cancel
            End If

            If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False AndAlso AfterMovingItemEvent IsNot Nothing Then
                If evntArgs Is Nothing Then evntArgs = New MovingListItemEventArgs(Of T)(currIndex, newIndex, item, "", False)

                RaiseEvent AfterMovingItem(Me, evntArgs)
                cancel = evntArgs.Cancel
            End If

            If cancel = False Then
                ' Not canceled so move the item within the collection
                _guts.Move(currIndex, newIndex)

                ' The old position travels as oldIndex; for example Move(2, 5) raises
                ' ItemMoved with index 5 and oldIndex 2.
                OnListChanged(ListChangedType.ItemMoved, newIndex, currIndex)

                If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
                    RaiseEvent MovedItem(Me, New MovedListItemEventArgs(Of T)(newIndex, currIndex, item))
                End If

            Else ' Operation canceled
                If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
                    RaiseEvent MoveItemCanceled(Me, New MoveListItemCanceledEventArgs(Of T)(evntArgs))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clear all the items from the list.
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of T).Clear, System.Collections.IList.Clear

        ' Removal runs from the end so the indices of items not yet visited do not shift.
        ' Every removal goes through RemoveAt, so each one raises its own events and
        ' ItemDeleted and may be canceled. Canceled items stay in the list, and no single
        ' Reset is raised.
        For i As Integer = Me.Count - 1 To 0 Step -1
            Me.RemoveAt(i)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Get the count of the items in the list.
    ''' </summary>
    ''' <value>The number of items in the list.</value>
    Public ReadOnly Property Count As Integer Implements ICollection(Of T).Count, System.Collections.ICollection.Count, System.Collections.Generic.ICollection(Of T).Count, System.Collections.Generic.IReadOnlyCollection(Of T).Count, IKeyedCollection(Of KeyT, T).Count
        Get
            Return _guts.Count
        End Get
    End Property

    Public Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains, System.Collections.Generic.ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains, IKeyedCollection(Of KeyT, T).Contains
        ' Matches by the item comparer rather than by key.
        Return _guts.Contains(item, _itemComparer)
    End Function

    ''' <summary>
    ''' Determines whether the given item exists in the collection.
    ''' </summary>
    ''' <param name="item">The item to search for in the list.</param>
    ''' <param name="comparer">An equality comparer for the items in the list.</param>
    ''' <returns><c>True</c> if the item is found in the list or <c>False</c> if it is not found.</returns>
    Public Function Contains(ByVal item As T, ByVal comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains, IKeyedCollection(Of KeyT, T).Contains
        Return _guts.Contains(item, comparer)
    End Function

    ''' <summary>
    ''' Gets the index of the item passed from the list.
    ''' </summary>
    ''' <param name="item">The item to get the index of.</param>
    ''' <param name="comparer">An equality comparer for the items in the list.</param>
    ''' <returns>The index of the <paramref name="item"/> in the list if that item exists in the list.  Otherwise &#45;1 is returned 
    ''' if the <paramref name="item"/> was not in the list.</returns>
    Public Function IndexOf(ByVal item As T, ByVal comparer As IEqualityComparer(Of T)) As Integer Implements IReadOnlyList(Of T).IndexOf, IKeyedCollection(Of KeyT, T).IndexOf
        Return _guts.IndexOf(item, comparer)
    End Function

    ''' <summary>
    ''' Gets the index in the list of an item with a given key value.
    ''' </summary>
    ''' <param name="key">The key of the item to get the index of in the list.</param>
    ''' <param name="comparer">An equality comparer for the items in the list.</param>
    ''' <returns>The index of the item that has the given <paramref name="key"/> value in the list or 
    ''' &#45;1 is returned if the key was not found in the list.</returns>
    Public Function IndexOf(ByVal key As KeyT, ByVal comparer As IEqualityComparer(Of T)) As Integer
        Dim item As T = Nothing

        If _guts.TryGetItem(key, item) = True Then
            ' Returns -1 when the key is present but the given comparer does not consider the
            ' stored item equal to itself.
            Return _guts.IndexOf(item, comparer)
        Else
            Return -1
        End If

    End Function

    ''' <summary>
    ''' Copies the items in the collection to the array passed starting at the given index.
    ''' </summary>
    ''' <param name="array">The array to copy this collection's items into.</param>
    ''' <param name="arrayIndex">The starting index in <paramref name="array"/>.</param>
    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo, IReadOnlyCollection(Of T).CopyTo
        _guts.CopyTo(array, arrayIndex)
    End Sub

#Region "Non-interface members"

    ''' <summary>
    ''' Get the equality comparer used to compare key values for items in the list.
    ''' </summary>
    Public ReadOnly Property Comparer As IEqualityComparer(Of KeyT) Implements IKeyedCollection(Of KeyT, T).Comparer
        Get
            Return _guts.Comparer
        End Get
    End Property

    ''' <summary>
    ''' Get the equality comparer used to compare items in the list without regard to the key.
    ''' </summary>
    Public ReadOnly Property ItemComparer As IEqualityComparer(Of T) Implements IMutableList(Of T).ItemComparer
        Get
            Return _itemComparer
        End Get
    End Property

    ''' <summary>
    ''' Determines whether a given key exists in the collection.
    ''' </summary>
    ''' <param name="key">The key to search for in the list.</param>
    ''' <returns><c>True</c> is the key exists in the list or <c>False</c> if it does not.</returns>
    Public Function ContainsKey(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, T).ContainsKey, IReadOnlyKeyedCollection(Of KeyT, T).ContainsKey
        Return _guts.ContainsKey(key)
    End Function


    ''' <summary>
    ''' Adds a new item at the index given.
    ''' </summary>
    ''' <param name="index">The index to insert the item at.</param>
    ''' <param name="item">The item to add to the list.</param>
    ''' <returns><c>True</c> if the item was added or <c>False</c> if the addition was canceled.</returns>
    ''' <remarks>The sort of the list is verified around the inserted item after the insertion.</remarks>
    Public Function Insert(ByVal index As Integer, ByVal item As T) As Boolean Implements IMutableList(Of T).Insert
        Return Insert(index, item, True)
    End Function

    ''' <summary>
    ''' Get or set the item at the given index in the list.
    ''' </summary>
    ''' <value>The item at the given index.</value>
    ''' <remarks>Setting an item removes the existing item at the index and inserts the new one there; if the 
    ''' removal is canceled, nothing is inserted.</remarks>
    Default Public Overridable Property Item(ByVal index As Integer) As T Implements IList(Of T).Item, System.Collections.Generic.IList(Of T).Item, IKeyedCollection(Of KeyT, T).Item
        Get
            Return _guts(index)
        End Get
        Set(value As T)
            ' Replacement is a full removal followed by a full insertion, each with its own
            ' events and chance to cancel. Bound views get ItemDeleted and then ItemAdded, not
            ' ItemChanged.
            Dim sz As Integer = Me.Count
            Dim old As T = _guts(index)
            RemoveAt(index)

            ' If the item was not removed at the index (either out of range or the remove was canceled), then just return
            If Me.Count = sz Then Return

            ' If this insertion is canceled after the removal succeeded, the old item is put back
            ' at its index, so a canceled replacement leaves the list as it was.
            If Not Insert(index, value, True) Then Insert(index, old, False)
        End Set
    End Property

    ''' <summary>
    ''' Get the item for the given key in the collection.
    ''' </summary>
    ''' <param name="key">The key to locate the item for.</param>
    ''' <returns>The item for the <paramref name="key"/> in the collection.</returns>
    Default Public ReadOnly Property Item(ByVal key As KeyT) As T Implements IKeyedCollection(Of KeyT, T).Item, IReadOnlyKeyedCollection(Of KeyT, T).Item
        Get
            Return _guts(key)
        End Get
    End Property

    ''' <summary>
    ''' Get an enumerator for the items in the collection.
    ''' </summary>
    ''' <returns>An enumerator for the items in the collection.</returns>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return _guts.GetEnumerator()
    End Function

    ''' <summary>
    ''' Get the index of the item.
    ''' </summary>
    ''' <param name="item">The item to find the index of.</param>
    ''' <returns>The index of the item in the list or &#45;1 if the item is not in the list.</returns>
    Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf, System.Collections.Generic.IList(Of T).IndexOf, IReadOnlyList(Of T).IndexOf, IKeyedCollection(Of KeyT, T).IndexOf
        Return _guts.IndexOf(item, _itemComparer)
    End Function

    ''' <summary>
    ''' Finds the position of an item in the collection with a specific key.
    ''' </summary>
    ''' <param name="key">The key to locate in the collection.</param>
    ''' <returns>The index of the item in the collection corresponding to the 
    ''' <paramref name="key"/> or &#45;1 if the key was not found.</returns>
    Public Function IndexOf(ByVal key As KeyT) As Integer Implements IReadOnlyKeyedCollection(Of KeyT, T).IndexOf
        Dim item As T = Nothing

        If TryGetItem(key, item) = True Then
            Return _guts.IndexOf(item, _itemComparer)
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Tests whether a given key is in the collection or not and if so, returns the value for that key.
    ''' </summary>
    ''' <param name="key">The key to be tested.</param>
    ''' <param name="item">A variable that will be assigned the value of the item in the list that has 
    ''' the same key as the key value passed as the <paramref name="key"/> parameter or the default value 
    ''' of type <typeparamref name="T"/> if the key was not found in the list.</param>
    ''' <returns><c>True</c> if the key was found in the list or <c>False</c> if the key was not found.</returns>
    Public Function TryGetItem(ByVal key As KeyT, ByRef item As T) As Boolean Implements IKeyedCollection(Of KeyT, T).TryGetItem
        Return _guts.TryGetItem(key, item)
    End Function

#Region "Properties"

    ''' <summary>
    ''' Gets the option to allow items to be removed from the collection.
    ''' </summary>
    ''' <value><c>True</c> to allow items to be removed or <c>False</c> to prevent the removing of items.</value>
    Public Overridable ReadOnly Property AllowRemove As Boolean Implements IBindingList.AllowRemove
        Get
            ' AllowRemove is only reported to binding consumers; Remove, RemoveAt and Clear do
            ' not consult it.
            Return BoolValue(Bools.ALLOW_REMOVE)
        End Get
    End Property

    Public Sub SetAllowRemove(ByVal allow As Boolean) Implements IBindingList(Of T).SetAllowRemove
        Me.BoolValue(Bools.ALLOW_REMOVE) = allow
    End Sub

    ''' <summary>
    ''' Gets a value indicating if items in the list may be changed.
    ''' </summary>
    ''' <value><c>True</c> if items in the list can be edited and <c>False</c> if they cannot.</value>
    Public Overridable ReadOnly Property AllowEdit As Boolean Implements IBindingList.AllowEdit
        Get
            ' AllowEdit is only reported; none of the setters consult it.
            Return BoolValue(Bools.ALLOW_EDIT)
        End Get
    End Property

    Public Sub SetAllowEdit(ByVal allow As Boolean) Implements IBindingList(Of T).SetAllowEdit
        Me.BoolValue(Bools.ALLOW_EDIT) = allow
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether new items can be added to the list using the 
    ''' <see cref="AddNew">AddNew</see> method.
    ''' </summary>
    ''' <value><c>True</c> if the list can have new items added to it and <c>False</c> if items cannot be added to the list with 
    ''' <see cref="AddNew">AddNew</see>.</value>
    Public Overridable ReadOnly Property AllowNew As Boolean Implements IBindingList.AllowNew
        Get
            Return BoolValue(Bools.ALLOW_NEW)
        End Get
    End Property

    Public Sub SetAllowNew(ByVal allow As Boolean) Implements IBindingList(Of T).SetAllowNew
        Me.BoolValue(Bools.ALLOW_NEW) = allow
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether change notifications are supported for the items in the list.
    ''' </summary>
    ''' <value>Always <c>True</c> in this class.</value>
    Public Overridable ReadOnly Property SupportsChangeNotification As Boolean Implements IBindingList.SupportsChangeNotification
        Get
            ' Every OnListChanged overload checks this, so an override returning False
            ' silences ListChanged but none of the other list events.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Get the flag indicating if the size of the list is fixed.
    ''' </summary>
    ''' <value><c>False</c> because the collection can always grow.</value>
    Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Sorting, Searching, and Find Helper Routines"

    ''' <summary>
    ''' This method is not implemented in this class because this class keeps an internal list that it 
    ''' uses as the key index list and therefore does not support having indexes added from the outside.  
    ''' </summary>
    ''' <param name="prop">A <see cref="PropertyDescriptor"/> object that identifies the property that 
    ''' will be used in queries with the resulting index.</param>
    ''' <remarks>The method silently ignores any calls to it.</remarks>
    Public Overridable Sub AddIndex(ByVal prop As PropertyDescriptor) Implements IBindingList.AddIndex
    End Sub

    Public Sub RemoveIndex(ByVal prop As PropertyDescriptor) Implements IBindingList.RemoveIndex
    End Sub

    ''' <summary>
    ''' Does nothing in this class; the current sort stays applied.
    ''' </summary>
    Public Overridable Sub RemoveSort() Implements IBindingList.RemoveSort
    End Sub

    ''' <summary>
    ''' Applies the sort to the property given in the direction given, using any comparer registered for that property.
    ''' </summary>
    ''' <param name="prop">The property to sort the list on.</param>
    ''' <param name="direction">The direction of the sort applied.</param>
    Public Overridable Sub ApplySort(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection) Implements IBindingList.ApplySort
        Dim comp As IComparer = Nothing
        ' The lookup uses prop as a dictionary key, so a Nothing prop throws once any comparer
        ' has been registered.
        If _comparerReg IsNot Nothing Then _comparerReg.TryGetValue(prop, comp)
        ' ApplySort always uses the instance's SortType; SortType.Default is resolved inside
        ' Sort.
        Me.Sort(New PropertyComparer(Of T)(prop, direction, comp, False), _sortType)
    End Sub

    ''' <summary>
    ''' Sorts this list in place with the given comparer.
    ''' </summary>
    ''' <param name="comparer">The comparer to use for the sort.  If <c>Nothing</c> is passed, the list is not sorted.</param>
    ''' <param name="type">The sort algorithm to use when performing the sort where <c>Default</c> means to use this instance's 
    ''' default algorithm.</param>
    Public Overridable Sub Sort(ByVal comparer As IComparer(Of T), Optional ByVal type As SortType = SortType.Default) Implements ISortable(Of T).Sort
        ' Sorting switched off throws even for an empty or one-item list. The message names
        ' ApplySort because ApplySort also ends up here.
        If Me.SupportsSorting = False Then Throw New NotSupportedException("ApplySort is not supported on a binding list unless sorting is supported.")

        ' Set the comparer to use
        _currComparer = comparer
        ' A Nothing comparer marks the list unsorted (IsSorted False) and returns before
        ' SortApplied and the Reset are raised.
        If _currComparer Is Nothing Then Return

        ' Make sure there's something to sort...
        If Me.Count >= 2 Then

            ' Use any default sort type local or otherwise
            If type = SortType.Default Then type = If(_sortType = SortType.Default, SortType.Stable, _sortType)

            ' Get an intermediate list to sort in
            Dim list As New List(Of T)(_guts)
            ' type is no longer Default here. Default falls back to the instance's SortType
            ' and, if that is also Default, to Insertion; for example SortType = Default with
            ' type = Default gives Insertion. List.Sort is not a stable sort, so with Intro
            ' equal items may change their relative order.
            If type = SortType.Quick Then
                list.Sort(_currComparer)

            ElseIf type = SortType.Stable Then
                Common.Collections.UtilFuncs.InsertionSort(list, _currComparer)
            End If

            ' The inner collection is rebuilt from the sorted copy without raising item
            ' events. The same instances come back with the same keys, so their property
            ' change handlers stay attached.
            _guts.Clear()

            ' Now copy all the items back into the list sorted
            For Each item As T In list
                _guts.Add(item)
            Next
        End If

        If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then RaiseEvent SortApplied(Me, EventArgs.Empty)
        ' A single Reset with index -1 tells bound views to reread the whole list, rather than
        ' one notification per moved item. SortApplied is raised just before it.
        OnListChanged(ListChangedType.Reset, -1)
    End Sub

    Private ReadOnly Property SortComparer As IComparer(Of T) Implements ISortable(Of T).Comparer
        Get
            Return _currComparer
        End Get
    End Property

    ''' <summary>
    ''' Finds the first occurrence of the item with the given value for the given property on that item.
    ''' </summary>
    ''' <param name="prop">The property to match <paramref name="key"/> against.</param>
    ''' <param name="key">The value to match.</param>
    ''' <returns>The index of the first occurrence of the item in the list whose <paramref name="prop"/> property has a value equal to
    ''' the value of <paramref name="key"/> provided.  If no item is found in the list with the given <paramref name="prop"/> property 
    ''' value of <paramref name="key"/>, then &#45;1 is returned.</returns>
    Public Overridable Function Find(ByVal prop As PropertyDescriptor, ByVal key As Object) As Integer Implements IBindingList.Find
        If Me.SupportsSearching = False Then Throw New NotSupportedException("Find is not supported on a binding list unless searching is supported.")

        ' Have to do a linear search for the value in the list
        Dim i As Integer = 0

        For Each item As T In Me
            ' The property value's own Equals decides the match. A boxed Integer 1 does not
            ' equal a boxed Long 1, so key must have the property's exact type. An item whose
            ' property value is Nothing matches only a Nothing key. The first match in list order
            ' wins.
            If Object.Equals(prop.GetValue(item), key) Then
                Return i
            Else
                i += 1
            End If
        Next

        Return -1  ' not found
    End Function

    ''' <summary>
    ''' Gets the direction the binding list is sorted on.
    ''' </summary>
    ''' <value>The direction that the binding list is sorted on.</value>
    Public Overridable ReadOnly Property SortDirection As ListSortDirection Implements IBindingList.SortDirection
        Get
            Dim cmp As IDirectionAwareComparer(Of T) = TryCast(_currComparer, IDirectionAwareComparer(Of T))

            ' Only direction-aware comparers report a direction. Any other comparer, and an
            ' unsorted list, report Ascending.
            If cmp IsNot Nothing Then
                Return cmp.Direction
            Else
                Return ListSortDirection.Ascending
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a <see cref="PropertyDescriptor"/> object indicating which property is being used for sorting the list.
    ''' </summary>
    ''' <value>The property on the underlying items being used to sort this binding list.</value>
    Public Overridable ReadOnly Property SortProperty As PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Dim cmp As PropertyComparer(Of T) = TryCast(_currComparer, PropertyComparer(Of T))
            ' A comparer passed directly to Sort that is not a PropertyComparer leaves this
            ' Nothing even though IsSorted is True.
            If cmp IsNot Nothing Then
                Return cmp.Property
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the list is sorted or not.
    ''' </summary>
    ''' <value><c>True</c> if there is a sort currently applied and <c>False</c> if nothing is sorted.</value>
    ''' <remarks>A <c>Nothing</c> comparer implies that the list is unsorted.</remarks>
    Public Overridable ReadOnly Property IsSorted As Boolean Implements IBindingList.IsSorted
        Get
            ' IsSorted turns False when VerifySort finds items out of order or when Sort is
            ' given Nothing.
            Return _currComparer IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the list supports searching using <see cref="Find">Find</see>.
    ''' </summary>
    ''' <value><c>True</c> if the list can be searched through <see cref="Find">Find</see> and <c>False</c> if not.</value>
    Public Overridable ReadOnly Property SupportsSearching As Boolean Implements IBindingList.SupportsSearching
        Get
            ' Find throws while this is off.
            Return BoolValue(Bools.ALLOW_SEARCH)
        End Get
    End Property

    Public Sub SetSupportsSearching(ByVal support As Boolean) Implements IBindingList(Of T).SetSupportsSearching
        BoolValue(Bools.ALLOW_SEARCH) = support
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the list supports sorting.
    ''' </summary>
    ''' <value><c>True</c> if the list can be sorted through <see cref="ApplySort">ApplySort</see> and <c>False</c> if not.</value>
    Public Overridable ReadOnly Property SupportsSorting As Boolean Implements IBindingList.SupportsSorting
        Get
            ' Sort and ApplySort throw while this is off.
            Return BoolValue(Bools.ALLOW_SORT)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the <see cref="SortType"/> to use in future sorts on the list unless explicitly 
    ''' over-ridden when calling <see cref="Sort"/>.
    ''' </summary>
    ''' <value>The <see cref="SortType"/> to use in future sorts on the list unless explicitly over-ridden.</value>
    Public Property SortType As SortType Implements ISortable(Of T).SortType
        Get
            Return _sortType
        End Get
        Set(value As SortType)
            _sortType = value
        End Set
    End Property

    Public Sub SetSupportsSorting(ByVal support As Boolean) Implements IBindingList(Of T).SetSupportsSorting
        BoolValue(Bools.ALLOW_SORT) = support
    End Sub

#End Region

#Region "Change Events, Suspension, and Comparer Registration"

    ''' <summary>
    ''' Gets a value indicating whether or not the list will raise item change events.
    ''' </summary>
    ''' <value>Always <c>True</c> in this class.</value>
    Public Overridable ReadOnly Property RaisesItemChangedEvents As Boolean Implements IRaiseItemChangedEvents.RaisesItemChangedEvents
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Register the given explicit comparer for a given property on the items in the list.
    ''' </summary>
    ''' <param name="forProp">The property whose comparison the given <paramref name="keyCompare"/> comparer applies to.</param>
    ''' <param name="keyCompare">The comparer to use when sorting on the property.</param>
    Public Sub RegisterComparer(ByVal forProp As PropertyDescriptor, ByVal keyCompare As IComparer) Implements IBindingList(Of T).RegisterComparer
        If _comparerReg Is Nothing Then _comparerReg = New Dictionary(Of PropertyDescriptor, IComparer)(4)
        ' A second registration for the same property replaces the first. It takes effect at
        ' the next ApplySort and does not re-sort the current list.
        _comparerReg(forProp) = keyCompare
    End Sub

    ''' <summary>
    ''' Unregister the previously registered comparer for the given property.
    ''' </summary>
    ''' <param name="forProp">The property to unregister.</param>
    ''' <returns><c>True</c> if the given property was registered and the comparer was unregistered or 
    ''' <c>False</c> if it was not registered.</returns>
    Public Function UnregisterComparer(ByVal forProp As PropertyDescriptor) As Boolean Implements IBindingList(Of T).UnregisterComparer
        If _comparerReg Is Nothing Then Return False

        ' Unregistering does not change the sort already applied.
        Return _comparerReg.Remove(forProp)
    End Function

    ''' <summary>
    ''' Gets a value indicating whether a comparer is registered for a given property or not.
    ''' </summary>
    ''' <param name="forProp">The listed property to check.</param>
    ''' <returns><c>True</c> if <paramref name="forProp"/> is registered to a comparer or <c>False</c> if it is not.</returns>
    Public Function IsComparerRegistered(ByVal forProp As PropertyDescriptor) As Boolean Implements IBindingList(Of T).IsComparerRegistered
        If _comparerReg Is Nothing Then Return False

        Return _comparerReg.ContainsKey(forProp)
    End Function

    ''' <summary>
    ''' Suspend raising the events on the list.
    ''' </summary>
    Public Sub SuspendEvents() Implements IBindingList(Of T).SuspendEvents
        ' This is a single flag, not a count, so the first ResumeEvents re-enables events even
        ' after nested suspends. Changes made while suspended are not replayed on resume.
        ' Adds, removes and moves cannot be canceled while suspended, because the cancel
        ' events are not raised.
        Me.BoolValue(Bools.EVENTS_SUSPENDED) = True
    End Sub

    ''' <summary>
    ''' Resume raising the events on the list.
    ''' </summary>
    Public Sub ResumeEvents() Implements IBindingList(Of T).ResumeEvents
        Me.BoolValue(Bools.EVENTS_SUSPENDED) = False
    End Sub

#End Region

#End Region

#Region "Get/Set of item by index or key"

    ''' <summary>
    ''' Get or set the item at a given index of the collection.
    ''' </summary>
    ''' <param name="index">The index of the item.</param>
    ''' <value>The new value for the item at the given index.</value>
    ''' <remarks>Setting the item replaces it directly in the internal keyed collection without raising 
    ''' the list's events.</remarks>
    Public Property ItemByIndex(ByVal index As Integer) As T Implements IKeyedCollection(Of KeyT, T).ItemByIndex, IReadOnlyKeyedCollection(Of KeyT, T).ItemByIndex
        Get
            Return _guts(index)
        End Get
        Set(value As T)
            ' Replaces the item in the inner collection directly. Unlike the default Item
            ' setter, no handlers are attached or detached and the sort is not checked.
            _guts(index) = value
        End Set
    End Property

    ''' <summary>
    ''' Get the item with a given <paramref name="key"/> in the collection.
    ''' </summary>
    ''' <param name="key">The key value of the item to get.</param>
    ''' <returns>The item that has the specified <paramref name="key"/> value.</returns>
    Public ReadOnly Property ItemByKey(ByVal key As KeyT) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).ItemByKey
        Get
            Return Me.Item(key)
        End Get
    End Property

#End Region

#Region "Event Raising Routines"

    ''' <summary>
    ''' Handles the property changed notification of an item in the list and raises the <see cref="ListChanged"/> 
    ''' event for the changed property.
    ''' </summary>
    ''' <param name="item">The item whose property changed.</param>
    ''' <param name="e">The arguments naming the changed property.</param>
    Protected Sub OnItemPropertyChanged(ByVal item As Object, ByVal e As PropertyChangedEventArgs)
        ' Handlers are only attached to items of type T, so any other sender type throws here.
        If Not TypeOf item Is T Then Throw New ApplicationError("Received an item property changed notification for an item of type """ & _
                                                                item.GetType().Name & """ in an observable keyed binding list holding items of type """ & _
                                                                GetType(T).Name & """")

        Dim changedItem As T = DirectCast(item, T)
        ' The lookup ignores case. A property name with no descriptor on T raises no
        ' ListChanged at all.
        Dim propDesc As PropertyDescriptor = T_PROPS.Find(e.PropertyName, True)

        If propDesc IsNot Nothing Then
            ' The index comes from a scan by the item comparer. If an earlier item is equal to
            ' the changed one under that comparer, the earlier index is reported.
            OnListChanged(ListChangedType.ItemChanged, IndexOf(changedItem), propDesc)
        End If
    End Sub

    ''' <summary>
    ''' Raises the <see cref="ListChanged"/> event for the given change if change notification is supported and 
    ''' events have not been suspended.
    ''' </summary>
    ''' <param name="ltType">The type of change being made.</param>
    ''' <param name="index">The index at which the change is occurring.</param>
    ''' <param name="oldIndex">The index of an item that is being moved.</param>
    Protected Sub OnListChanged(ByVal ltType As ListChangedType, ByVal index As Integer, Optional ByVal oldIndex As Integer = -1)

        ' oldIndex stays -1 for every change except a move.
        If SupportsChangeNotification = True AndAlso Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, index, oldIndex))
        End If

    End Sub

    ''' <summary>
    ''' Raises the <see cref="ListChanged"/> event for the given change if change notification is supported and 
    ''' events have not been suspended.
    ''' </summary>
    ''' <param name="ltType">The type of change being made.</param>
    ''' <param name="propDesc">The property on the items whose property changed.</param>
    Protected Sub OnListChanged(ByVal ltType As ListChangedType, ByVal propDesc As PropertyDescriptor)

        If SupportsChangeNotification = True AndAlso Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, propDesc))
        End If

    End Sub

    ''' <summary>
    ''' Raises the <see cref="ListChanged"/> event for the given change if change notification is supported and 
    ''' events have not been suspended.
    ''' </summary>
    ''' <param name="ltType">The type of change being made.</param>
    ''' <param name="newIndex">The index at which the change is occurring.</param>
    ''' <param name="propDesc">The property on the items whose property changed.</param>
    Protected Sub OnListChanged(ByVal ltType As ListChangedType, ByVal newIndex As Integer, ByVal propDesc As PropertyDescriptor)
        If SupportsChangeNotification = True AndAlso Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ltType, newIndex, propDesc))
        End If
    End Sub

#End Region

#Region "Item Adding and AddNew"

#Region "AddNew"

    ''' <summary>
    ''' Adds a new item to the list.
    ''' </summary>
    ''' <returns>The new object added to the list or <c>Nothing</c> if the addition was canceled.</returns>
    ''' <remarks>With this class, you can only add a new item with this method if there is a listener to the 
    ''' <see cref="CreateNewItem"/> event who will fill in the new object to add.</remarks>
    ''' <exception cref="NotSupportedException">Thrown if new items cannot be added to the list.</exception>
    ''' <exception cref="ApplicationError">Thrown if the <see cref="CreateNewItem"/> has no registered listeners to initialize the new item.</exception>
    Protected Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
        ' Although Protected, this is still reachable through IBindingList.AddNew, which is
        ' how binding consumers call it. Only this method enforces AllowNew.
        If Me.AllowNew = False Then Throw New NotSupportedException("This instance of the observable keyed binding list is not set to allow addition of new items using the add new method.")
        If CreateNewItemEvent Is Nothing Then Throw New ApplicationError("An attempt was made to use the AddNew method to add a new item to a keyed binding list but there are no listeners to the CreateNewItem event to provide the new item.")

        Dim item As T = Nothing
        ' newItem is passed ByRef to each handler in turn, so the last handler that assigns it
        ' wins. If none assigns it, the default of T is what gets added.
        RaiseEvent CreateNewItem(Me, item)

        ' Now try to add the newly created item
        If Me.Add(item) >= 0 Then Return item

        Return Nothing
    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Does the work of inserting the item into the list at the given index.
    ''' </summary>
    ''' <param name="index">The index to insert the item at.</param>
    ''' <param name="item">The item to add to the collection.</param>
    ''' <param name="verifySort"><c>True</c> to verify the sort around the inserted item after the insertion.</param>
    ''' <returns><c>True</c> if the item was successfully added to the collection or <c>False</c> if it was not.</returns>
    Protected Function Insert(ByVal index As Integer, ByVal item As T, ByVal verifySort As Boolean) As Boolean
        ' Runs the same two-stage cancel as RemoveAt with a shared argument object, and no
        ' cancel is possible while events are suspended. On success the order is: inner
        ' insert, sort check when asked, property change handler, ListChanged ItemAdded, then
        ' AddedItem, so ListChanged listeners already see the updated IsSorted. The handler is
        ' attached only when RaisesItemChangedEvents is True, so an override returning False
        ' leaves items unhooked. An exception from the inner insert propagates after
        ' AddingItem and AfterAddingItem have run, and no AddedItem or ListChanged follows.
        Dim evntArgs As ModifyingListEventArgs(Of T) = Nothing
        Dim cancel As Boolean = False

        If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False AndAlso AddingItemEvent IsNot Nothing Then
            ' Raise the before add event and check if we should cancel the add
            evntArgs = New ModifyingListEventArgs(Of T)(index, item, "", False)
            RaiseEvent AddingItem(Me, evntArgs)
            cancel = evntArgs.Cancel
        End If

        If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False AndAlso AfterAddingItemEvent IsNot Nothing Then
            ' Raise the after add event and check if we should cancel the add due to this
            If evntArgs Is Nothing Then evntArgs = New ModifyingListEventArgs(Of T)(index, item, "", False)

            RaiseEvent AfterAddingItem(Me, evntArgs)
            ' This overwrites rather than combines, so a cancel set during AddingItem can be
            ' undone here.
            cancel = evntArgs.Cancel
        End If

        ' Now that we have possibly canceled processing, see if we proceed and add the item to the collection
        If cancel = False Then
            ' Not canceled so add the item to the collection.
            _guts.Insert(index, item)

            ' Now verify the sort if indicated
            If verifySort = True Then Me.VerifySort(index)

            ' If the type T raises property changed events, then add this instance as a listener on those events
            If T_RAISES_PROP_CHNG = True AndAlso Me.RaisesItemChangedEvents = True Then AddHandler DirectCast(item, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged

            ' And now call the ListChanged event
            OnListChanged(ListChangedType.ItemAdded, index)

            If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
                RaiseEvent AddedItem(Me, New ModifiedListEventArgs(Of T)(index, item))
            End If

        Else
            ' Operation canceled
            If Me.BoolValue(Bools.EVENTS_SUSPENDED) = False Then
                ' evntArgs is never Nothing here: cancel only becomes True after one of the
                ' events above has created it.
                RaiseEvent AddItemCanceled(Me, New ModifyListCanceledEventArgs(Of T)(evntArgs))
            End If
        End If

        Return Not cancel
    End Function

#End Region

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Basic Constructor
    ''' </summary>
    Public Sub New()
        Me._guts = New KeyedCollectionImpl(Me)
    End Sub

    ''' <summary>
    ''' Constructor with key comparer selection
    ''' </summary>
    ''' <param name="keyCompare">The comparer to use.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal keyCompare As IEqualityComparer(Of KeyT), Optional ByVal threshold As Integer = 0, _
                   Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, keyCompare, threshold)
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Constructor with item comparer selection
    ''' </summary>
    ''' <param name="itemCompare">The comparer for items without regard to the key.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal itemCompare As IEqualityComparer(Of T), Optional ByVal threshold As Integer = 0, _
                   Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, threshold)
        ' A Nothing itemCompare keeps EqualityComparer(Of T).Default.
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Constructor with key and item comparer selection 
    ''' </summary>
    ''' <param name="keyCompare">The comparer for the key values of items.</param>
    ''' <param name="itemCompare">The comparer for items without regard to the key.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal keyCompare As IEqualityComparer(Of KeyT), ByVal itemCompare As IEqualityComparer(Of T), _
                   Optional ByVal threshold As Integer = 0, Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, keyCompare, threshold)
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor
    ''' </summary>
    ''' <param name="copy">The enumerable list to make a copy of for this collection.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As IEnumerable(Of T), Optional ByVal threshold As Integer = 0, _
                   Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, copy, threshold)
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor
    ''' </summary>
    ''' <param name="copy">The list to make a copy of for this collection.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As ObservableKeyedBindingList(Of KeyT, T), Optional ByVal threshold As Integer = 0, _
                   Optional ByVal sortType As SortType = SortType.Stable)
        ' Only the items are taken, in the source's current order. The source's key comparer,
        ' item comparer, sort state, flags and registered comparers are not carried over.
        Me._guts = New KeyedCollectionImpl(Me, copy._guts, threshold)
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor with Key Comparer
    ''' </summary>
    ''' <param name="copy">The enumerable list to make a copy of for this collection.</param>
    ''' <param name="keyCompare">The comparer for the key values of items.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As IEnumerable(Of T), ByVal keyCompare As IEqualityComparer(Of KeyT), _
                   Optional ByVal threshold As Integer = 0, Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, copy, keyCompare, threshold)
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor with Item Comparer
    ''' </summary>
    ''' <param name="copy">The enumerable list to make a copy of for this collection.</param>
    ''' <param name="itemCompare">The comparer for items without regard to the key.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As IEnumerable(Of T), ByVal itemCompare As IEqualityComparer(Of T), _
                   Optional ByVal threshold As Integer = 0, Optional ByVal sortType As SortType = SortType.Stable)
        ' Passing Nothing as the key comparer gives the same base construction as the
        ' constructors that take no key comparer.
        Me._guts = New KeyedCollectionImpl(Me, copy, Nothing, threshold)
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor with Key and Item Comparer
    ''' </summary>
    ''' <param name="copy">The enumerable list to make a copy of for this collection.</param>
    ''' <param name="keyCompare">The comparer for the key values of items.</param>
    ''' <param name="itemCompare">The comparer for items without regard to the key.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As IEnumerable(Of T), ByVal keyCompare As IEqualityComparer(Of KeyT), _
                   ByVal itemCompare As IEqualityComparer(Of T), Optional ByVal threshold As Integer = 0, _
                   Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, copy, keyCompare, threshold)
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor with Key Comparer
    ''' </summary>
    ''' <param name="copy">The list to make a copy of for this collection.</param>
    ''' <param name="keyCompare">The comparer for the key values of items.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As ObservableKeyedBindingList(Of KeyT, T), ByVal keyCompare As IEqualityComparer(Of KeyT), _
                   Optional ByVal threshold As Integer = 0, Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, copy._guts, keyCompare, threshold)
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor with Item Comparer
    ''' </summary>
    ''' <param name="copy">The list to make a copy of for this collection.</param>
    ''' <param name="itemCompare">The comparer for items without regard to the key.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As ObservableKeyedBindingList(Of KeyT, T), ByVal itemCompare As IEqualityComparer(Of T), _
                   Optional ByVal threshold As Integer = 0, Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, copy._guts, Nothing, threshold)
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub

    ''' <summary>
    ''' Copy Constructor with Key and Item Comparer
    ''' </summary>
    ''' <param name="copy">The list to make a copy of for this collection.</param>
    ''' <param name="keyCompare">The comparer for the key values of items.</param>
    ''' <param name="itemCompare">The comparer for items without regard to the key.</param>
    ''' <param name="threshold">The threshold at which to start using the map table 
    ''' instead of performing linear searches over the list of keys. A value of 
    ''' <c>0</c> means the map table should be used immediately. <c>Integer.MaxValue</c>
    ''' to never use the map table. Any other value indicates the inclusive length at 
    ''' which to switch from linear to table based searching.</param>
    ''' <param name="sortType">Optional sort type that determines the default sort method to use 
    ''' when sorting the list. The default value is <see cref="SortType.Stable"/>.</param>
    Public Sub New(ByVal copy As ObservableKeyedBindingList(Of KeyT, T), ByVal keyCompare As IEqualityComparer(Of KeyT), _
                   ByVal itemCompare As IEqualityComparer(Of T), Optional ByVal threshold As Integer = 0, _
                   Optional ByVal sortType As SortType = SortType.Stable)
        Me._guts = New KeyedCollectionImpl(Me, copy._guts, keyCompare, threshold)
        If itemCompare IsNot Nothing Then _itemComparer = itemCompare
        _sortType = sortType
    End Sub
#End Region

#Region "Bool Flag Helpers"

    Private Property BoolValue(ByVal flag As Bools) As Boolean
        Get
            Return (_bools And flag) <> 0
        End Get
        Set(value As Boolean)
            If value = True Then
                _bools = _bools Or flag

            Else
                ' Not on the flag complements its byte. Example: the default 31 with
                ' ALLOW_SEARCH (8) cleared is 31 And 247 = 23.
                _bools = _bools And Not flag
            End If

        End Set

    End Property

#End Region

#Region "Internal Methods"

    ''' <summary>
    ''' Adds the item to the collection through the <see cref="Add">Add</see> method without returning its index.
    ''' </summary>
    ''' <param name="item">The item to add</param>
    Private Sub NoReturnAdd(ByVal item As T) Implements ICollection(Of T).Add
        ' ICollection.Add discards the result, so a canceled addition is silent on this path.
        Me.Add(item)
    End Sub

    ''' <summary>
    ''' Removes the item at a given index through the <see cref="RemoveAt">RemoveAt</see> method without 
    ''' returning the result.
    ''' </summary>
    ''' <param name="index">The index to remove the item at</param>
    Private Sub NoReturnRemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt, System.Collections.IList.RemoveAt
        Me.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Inserts an item at a particular index and verifies the sort around it, without returning the result.
    ''' </summary>
    ''' <param name="index">The index to insert at.</param>
    ''' <param name="item">The item to insert into the list.</param>
    Private Sub NoReturnInsert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
        Me.Insert(index, item, True)
    End Sub

#End Region

#Region "Key Lookup Management Methods"

    ''' <summary>
    ''' Gets the index at which a new item should be inserted, keeping the current sort if one is applied 
    ''' or placing the item at the end of the list otherwise.
    ''' </summary>
    ''' <param name="item">The item to find the insertion index for.</param>
    Private Function FindIndexForNewItem(ByVal item As T) As Integer
        Return BinarySearch(item, 0, _guts.Count - 1).First
    End Function

    Private Function BinarySearch(ByVal item As T, ByVal lo As Integer, ByVal hi As Integer) As Pair(Of Integer, Boolean)
        ' With no sort the position is Count, the end of the list. With a sort on an empty
        ' list, hi is -1.
        If IsSorted = False Then Return Common.Util.UtilFuncs.MakePair(_guts.Count, False)

        Return Common.Collections.UtilFuncs.BinarySearch(Common.Collections.UtilFuncs.AsReadOnly(_guts), item, _currComparer, lo, hi)


    End Function

#End Region

#Region "Internal / Helper Functions"

    ''' <summary>
    ''' This function will check to see and verify that the list is sorted in the order set and 
    ''' if the order is not correct then the current comparer is cleared so that the list is no longer 
    ''' considered sorted.
    ''' </summary>
    ''' <param name="newIndex">Used to limit the verfication time by verifying that the spot on the 
    ''' list at which a new item has been placed is still in a proper spot.  If this is 
    ''' negative (meaning no limit), then the entire list is iterated to verify the sort order.</param>
    ''' <returns><c>True</c> if the list is not sorted or has fewer than two items.</returns>
    Private Function VerifySort(Optional ByVal newIndex As Integer = -1) As Boolean
        Dim cnt As Integer = _guts.Count

        If IsSorted = False OrElse cnt < 2 Then Return True

        If newIndex >= cnt Then newIndex = -1

        ' Only the neighbours of newIndex are checked when it is in range. Example with cnt =
        ' 5: newIndex = 2 gives lo = 1 and hi = 3, so pairs (1,2) and (2,3) are compared.
        ' newIndex = 0 gives lo = 0 and hi = 1. A negative or out-of-range newIndex gives lo =
        ' 0 and hi = 4, the whole list.
        Dim lo As Integer = If(newIndex <= 0, 0, newIndex - 1)
        Dim hi As Integer = If(newIndex < 0, cnt - 1, Math.Min(cnt - 1, newIndex + 1))
        Dim goodSort As Boolean = True

        ' See if the list is still in the required sort order.
        For i As Integer = lo To hi - 1
            If _currComparer.Compare(_guts(i), _guts(i + 1)) > 0 Then
                goodSort = False
                Exit For
            End If
        Next

        ' If not in order, turn this off for now.
        If goodSort = False Then
            ' Once cleared, IsSorted is False and SortProperty is Nothing, and later Adds
            ' append at the end instead of searching. The sort is not restored by itself; only
            ' a new Sort or ApplySort sets it again.
            _currComparer = Nothing
        End If

    End Function

    ''' <summary>
    ''' Checks that the <see cref="Object"/> to put in the list is of the correct type.
    ''' </summary>
    ''' <param name="item">The <see cref="Object"/> to verify the type of.</param>
    ''' <returns><c>True</c> is the <paramref name="item"/> is of type <typeparamref name="T"/> or 
    ''' <c>False</c> if it is not.</returns>
    Private Function VerifyType(ByVal item As Object, Optional ByVal throwIfNot As Boolean = True) As Boolean
        ' Nothing never passes this check, even when T is a reference type.
        If TypeOf item Is T Then Return True

        If throwIfNot = True Then Throw New ArgumentException("An attempt was made to perform an operation on a collection holding items " & _
                                       "of type """ & GetType(T).Name & """ using an object of type """ & _
                                       item.GetType().Name & """.")

        Return False

    End Function

#End Region

#Region "Explicit Interface Implementations"

#Region "IBindingList"

#Region "Properties"

    ''' <summary>
    ''' Get the indexed item.
    ''' </summary>
    ''' <value>The item at the given index.</value>
    Private ReadOnly Property ReadOnlyItem(ByVal index As Integer) As T Implements System.Collections.Generic.IReadOnlyList(Of T).Item
        Get
            Return _guts(index)
        End Get
    End Property

    ''' <summary>
    ''' Get or set the indexed item through the non-generic <see cref="System.Collections.IList"/> interface.
    ''' </summary>
    ''' <value>The item at the given index.</value>
    Private Property IListItem(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return _guts(index)
        End Get
        Set(value As Object)
            VerifyType(value, True)
            ' The non-generic setter writes straight into the inner collection, with none of
            ' the remove and insert events of the generic Item setter, no handler changes and
            ' no sort check.
            _guts(index) = DirectCast(value, T)
        End Set
    End Property

#End Region

#Region "Methods"

#Region "Other IList, etc. Methods"

    Private Function AddObject(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        VerifyType(value)
        Dim item As T = DirectCast(value, T)
        Dim index As Integer = FindIndexForNewItem(item)
        If Insert(index, item, False) = False Then Return -1
        Return index
    End Function

    ''' <summary>
    ''' Gets a non-generic enumerator for this collection.
    ''' </summary>
    ''' <returns>A non-type-safe <see cref="System.Collections.IEnumerator"/> object for this collection.</returns>
    Public Function NonGenericGetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return DirectCast(_guts, System.Collections.IEnumerable).GetEnumerator()
    End Function

    Private Function IndexOfObject(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        VerifyType(value)
        Return Me.IndexOf(DirectCast(value, T))
    End Function

    Private Sub InsertObject(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        VerifyType(value)
        ' Inserts through this interface check the sort around the new item, as the generic
        ' Insert does.
        Me.Insert(index, DirectCast(value, T), True)
    End Sub

    Private Sub RemoveObject(ByVal item As Object) Implements System.Collections.IList.Remove
        VerifyType(item)
        Me.Remove(DirectCast(item, T))
    End Sub

#Region "CopyTo"

    ''' <summary>
    ''' Copies this collection to the <see cref="Object"/> array given at the index given as a non-type-safe array.
    ''' </summary>
    ''' <param name="array">The array to copy the items of this collection into.</param>
    ''' <param name="index">The index at which to start putting the items.</param>
    Private Sub CopyToObject(ByVal array As Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo

        For Each itm As T In _guts
            ' Array.SetValue checks each element. An array that is too short, or of an
            ' incompatible element type, fails partway through and leaves the earlier elements
            ' written.
            array.SetValue(itm, index)
            index += 1
        Next

    End Sub

#End Region

    Private Function ContainsObject(ByVal item As Object) As Boolean Implements System.Collections.IList.Contains
        ' A non-T value throws ArgumentException instead of returning False.
        VerifyType(item)
        Return Me.Contains(DirectCast(item, T))
    End Function

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Determine is the list is read only.
    ''' </summary>
    ''' <value><c>True</c> if the list is read only or <c>False</c> if it is not.</value>
    Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly, System.Collections.IList.IsReadOnly
        Get
            Return DirectCast(_guts, ICollection(Of T)).IsReadOnly
        End Get
    End Property

    Private ReadOnly Property SyncRoot As Object Implements System.Collections.ICollection.SyncRoot
        Get
            ' Nothing when the inner collection does not implement the non-generic
            ' ICollection.
            Return TryCast(_guts, System.Collections.ICollection)?.SyncRoot
        End Get
    End Property

    Private ReadOnly Property IsSynchronized As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return TryCast(_guts, System.Collections.ICollection)?.IsSynchronized
        End Get
    End Property
#End Region

#End Region

#End Region

End Class
' END: Common.Databinding
