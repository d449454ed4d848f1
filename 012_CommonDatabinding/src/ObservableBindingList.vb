' Keeps a list of T behind a data-binding and change-notification surface. Every add, insert,
' remove, replace and move goes through a two-stage veto: a "before" event, then an "after" event
' that shares the same args object. Only then does it change the backing list, raise ListChanged
' and raise a final done or canceled event. A current comparer set by Sort or ApplySort marks the
' list as sorted; while it is set, Add places items at a searched position, and explicit inserts
' re-check neighbouring order and drop the comparer if it is broken. Allow flags and event
' suspension are packed as bits in one byte, and the non-generic IList members check the runtime
' type and then forward to the typed members.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Util

''' <summary>
''' Represents a strongly typed list of objects that can be accessed
''' by index. Provides methods to search, sort, and manipulate
''' lists.
''' </summary>
''' <typeparam name="T">The type of elements in the list.</typeparam>
<Serializable>
Partial Public Class ObservableBindingList(Of T)
    Implements IBindingList(Of T), IModifiableList(Of T), IRaiseItemChangedEvents, ISortable(Of T)

#Region "Change Type Member Variables"

    ''' <summary>
    ''' Computed once for each constructed T by looking up an interface with this simple name. When
    ''' True, items get OnItemPropertyChanged attached as they enter the list and detached as they
    ''' leave it.
    ''' </summary>
    Private Shared ReadOnly T_RAISES_PROP_CHNG As Boolean = (GetType(T).GetInterface(
                               "INotifyPropertyChanged") IsNot Nothing)

    ''' <summary>
    ''' Filled once for each constructed T by the shared constructor, not per instance.
    ''' </summary>
    Private Shared ReadOnly T_PROPS As PropertyDescriptorCollection

#End Region

#Region "Private State Variables"

    ''' <summary>
    ''' Backing storage. Every read and write of items in this class ends here, so any change that
    ''' skips the members below also skips their events.
    ''' </summary>
    Private _guts As Common.Collections.List(Of T)
    ''' <summary>
    ''' A non-Nothing value is what makes IsSorted True. Sort sets it, and VerifySort resets it to
    ''' Nothing when a neighbour check finds two items out of order.
    ''' </summary>
    Private _currComparer As IComparer(Of T) = Nothing
    ''' <summary>
    ''' Initial bit pattern for the Bools flags. It is read and written only through BoolValue, one
    ''' bit per flag.
    ''' </summary>
    Private _bools As Byte = 31
    ''' <summary>
    ''' Equality used by the one-argument Contains and IndexOf. Remove relies on it too, through
    ''' IndexOf. The constructors replace it only when given a non-Nothing comparer.
    ''' </summary>
    Private _itemComparer As IEqualityComparer(Of T) = EqualityComparer(Of T).Default
    ''' <summary>
    ''' Algorithm used when Sort is asked for SortType.Default, and the one ApplySort always passes.
    ''' </summary>
    Private _sortType As SortType = SortType.Stable
    ''' <summary>
    ''' Created lazily by RegisterComparer and left Nothing until then, which is why every reader
    ''' checks it for Nothing first.
    ''' </summary>
    Private _comparerReg As Collections.Dictionary(Of PropertyDescriptor, IComparer)

#End Region

#Region "Shared Constructor"

    ''' <summary>
    ''' Runs once per constructed generic type, before the first instance or shared member of that
    ''' type is used.
    ''' </summary>
    Shared Sub New()
        'pre-calculate these static values once per CREL...
        T_PROPS = TypeDescriptor.GetProperties(GetType(T))

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Fired when the contents of the list change.
    ''' </summary>
    <NonSerialized()> Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged

    ''' <summary>
    ''' Fired when a new instance of <typeparamref name="T" /> is to be
    ''' added to the list for data-binding purposes.
    ''' </summary>
    ''' <remarks>This event is only fired when a new item is needed to
    ''' be added to the list for the purposes of data-binding. It
    ''' is not fired on each and every add operation.</remarks>
    <NonSerialized()> Public Event CreateNewItem As CreateNewItemDelegate

    ''' <summary>
    ''' Fired when a sort is applied to this list through <see cref="Sort" />.
    ''' </summary>
    <NonSerialized()> Public Event SortApplied As ISortable(Of T).EventHandler(Of ISortable(Of T), EventArgs) Implements ISortable(Of T).SortApplied


    ''' <summary>Fired when an item is about to be added to this list through any means.</summary>
    <NonSerialized()> Public Event AddingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IMutableList(Of T).AddingItem

    ''' <summary>Fired when an item is about to be added to this list through any means.
    ''' This event will only be raised if <see cref="AddingItem" /> is not canceled.</summary>
    <NonSerialized()> Public Event AfterAddingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IMutableList(Of T).AfterAddingItem

    ''' <summary>Fired when an item is added to this list through any means.
    ''' This event will only be raised if an item is added successfully.</summary>
    <NonSerialized()> Public Event AddedItem As EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IMutableList(Of T).AddedItem

    ''' <summary>Fired when an item is to be added to this list but was canceled
    ''' from vetoing either <see cref="AddingItem" /> or <see cref="AfterAddingItem" />.</summary>
    <NonSerialized()> Public Event AddItemCanceled As EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IMutableList(Of T).AddItemCanceled


    ''' <summary>
    ''' Fired when an item is about to be removed from this list through
    ''' any means.
    ''' </summary>
    ''' <remarks>This applies to calls to <see cref="Remove" />
    ''' and its overloads, <see cref="Clear" />, and
    ''' <see cref="RemoveAt" />.</remarks>
    <NonSerialized()> Public Event RemovingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IMutableList(Of T).RemovingItem

    ''' <summary>
    ''' Fired when an item is about to be removed from this list through
    ''' any means. This event will only raised if a call to
    ''' <see cref="RemovingItem" /> was not canceled.
    ''' </summary>
    ''' <remarks>This applies to calls to <see cref="Remove" />
    ''' and its overloads, <see cref="Clear" />, and
    ''' <see cref="RemoveAt" />.</remarks>
    <NonSerialized()> Public Event AfterRemovingItem As EventHandler(Of Object, ModifyingListEventArgs(Of T)) Implements IMutableList(Of T).AfterRemovingItem

    ''' <summary>
    ''' Fired when an item is removed from this list through
    ''' any means. This event will only be raised when an item is
    ''' successfully removed.
    ''' </summary>
    ''' <remarks>This applies to calls to <see cref="Remove" />
    ''' and its overloads, <see cref="Clear" />, and
    ''' <see cref="RemoveAt" />.</remarks>
    <NonSerialized()> Public Event RemovedItem As EventHandler(Of Object, ModifiedListEventArgs(Of T)) Implements IMutableList(Of T).RemovedItem

    ''' <summary>
    ''' Fired when an item is to be removed from this list but was canceled
    ''' from vetoing either <see cref="RemovingItem" /> or
    ''' <see cref="AfterRemovingItem" />.
    ''' </summary>
    ''' <remarks>This applies to calls to <see cref="Remove" />
    ''' and its overloads, <see cref="Clear" />, and
    ''' <see cref="RemoveAt" />.</remarks>
    <NonSerialized()> Public Event RemoveItemCanceled As EventHandler(Of Object, ModifyListCanceledEventArgs(Of T)) Implements IMutableList(Of T).RemoveItemCanceled


    ''' <summary>Fired when an item is about to be modified through
    ''' the indexer on this list.
    ''' </summary>
    <NonSerialized()> Public Event ChangingItem As EventHandler(Of Object, ModifyingListValueEventArgs(Of T)) Implements IModifiableList(Of T).ChangingItem


    ''' <summary>Fired when an item is about to be modified through
    ''' the indexer on this list. This event will only be raised if
    ''' the update is not canceled.
    ''' </summary>
    <NonSerialized()> Public Event AfterChangingItem As EventHandler(Of Object, ModifyingListValueEventArgs(Of T)) Implements IModifiableList(Of T).AfterChangingItem


    ''' <summary>Fired after an item is successfully modified through
    ''' the indexer on this list.
    ''' </summary>
    <NonSerialized()> Public Event ChangedItem As EventHandler(Of Object, ModifiedListValueEventArgs(Of T)) Implements IModifiableList(Of T).ChangedItem


    ''' <summary>Fired when an item is to be changed but was canceled
    ''' from vetoing either <see cref="ChangingItem" />
    ''' or <see cref="AfterChangingItem" />.
    ''' </summary>
    <NonSerialized()> Public Event ChangeItemCanceled As EventHandler(Of Object, ModifyListValueCanceledEventArgs(Of T)) Implements IModifiableList(Of T).ChangeItemCanceled

    ''' <summary>Fired when an item is about to be moved in the list using
    ''' methods of this class. Does not apply to sorting.</summary>
    <NonSerialized()> Public Event MovingItem As EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IMovableCollection(Of T).MovingItem


    ''' <summary>Fired when an item is about to be moved in the list using
    ''' methods of this class. This event will only be raised if the move
    ''' is not cancelled.</summary>
    <NonSerialized()> Public Event AfterMovingItem As EventHandler(Of Object, MovingListItemEventArgs(Of T)) Implements IMovableCollection(Of T).AfterMovingItem


    ''' <summary>Fired after an item is successfully moved in the list
    ''' using an method of this class.</summary>
    <NonSerialized()> Public Event MovedItem As EventHandler(Of Object, MovedListItemEventArgs(Of T)) Implements IMovableCollection(Of T).MovedItem


    ''' <summary>Fired when an item is about to be moved in the list using
    ''' methods of this class, but the move was canceled.</summary>
    <NonSerialized()> Public Event MoveItemCanceled As EventHandler(Of Object, MoveListItemCanceledEventArgs(Of T)) Implements IMovableCollection(Of T).MoveItemCanceled

#End Region

    ' returns the index of the added item, or -1 if
    ' add was canceled by event handler...
    Public Function Add(item As T) As Integer Implements IMutableList(Of T).Add
        ' With no current comparer, FindIndexForNewItem returns Count, so the item is appended;
        ' with one, the index comes from the binary search. verifySort is False because that index
        ' was chosen to keep the order.
        Dim index = FindIndexForNewItem(item)
        ' Insert returns False when a handler vetoes the add. In that case the list is unchanged
        ' and -1 is returned instead of the index.
        If Insert(index, item, False) Then
            Return index

        Else
            Return -1

        End If

    End Function

    ''' <summary>
    ''' Removes only the first match found with _itemComparer. It returns False both when nothing
    ''' matches and when the removal is vetoed.
    ''' </summary>
    Public Function Remove(item As T) As Boolean Implements IMutableList(Of T).Remove, IList(Of T).Remove
        ' With duplicates, for example [A, B, A], only index 0 is removed; the later A stays.
        Dim index = IndexOf(item)
        If index = -1 Then
            Return False

        Else
            Return RemoveAt(index)

        End If

    End Function

    ''' <summary>
    ''' Reading the item first means an out-of-range index throws before any event is raised.
    ''' RemoveAt does not consult AllowRemove.
    ''' </summary>
    Public Function RemoveAt(index As Integer) As Boolean Implements IMutableList(Of T).RemoveAt
        Dim removed As T = _guts(index)

        ' Created only when a handler is listening, so suspended events or no listeners leave
        ' cancel False and the removal always proceeds.
        Dim modInfo As ModifyingListEventArgs(Of T) = Nothing
        Dim cancel As Boolean = False

        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
           RemovingItemEvent IsNot Nothing Then
            modInfo = New ModifyingListEventArgs(Of T)(index,
                                                       removed,
                                                       String.Empty,
                                                       False)
            RaiseEvent RemovingItem(Me,
                                    modInfo)
            ' Cancel starts False, so only a handler setting it makes this True.
            cancel = modInfo.Cancel
        End If
        ' AfterRemovingItem is raised whether or not RemovingItem set Cancel. It receives the same
        ' args object, so it sees that Cancel and can change it.
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
           AfterRemovingItemEvent IsNot Nothing Then
            If modInfo Is Nothing Then
                modInfo = New ModifyingListEventArgs(Of T)(index,
                                                           removed,
                                                           String.Empty,
                                                           False)
            End If
            RaiseEvent AfterRemovingItem(Me,
                                         modInfo)
            ' The last handler's Cancel wins. Clearing Cancel here lets the removal go ahead even
            ' after RemovingItem vetoed it.
            cancel = modInfo.Cancel
        End If
        If Not cancel Then
            _guts.RemoveAt(index)
            ' Detaches the property-change handler so a removed item no longer raises list
            ' notifications. A Nothing item is skipped because there is nothing to detach from.
            If T_RAISES_PROP_CHNG AndAlso
               removed IsNot Nothing Then
                RemoveHandler DirectCast(removed,
                                         INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged

            End If
            ' ListChanged goes out before RemovedItem, so binding clients see the deletion first.
            ' The index is the removed item's old position.
            OnListChanged(ListChangedType.ItemDeleted,
                          index)
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent RemovedItem(Me,
                                       New ModifiedListEventArgs(Of T)(index,
                                                                       removed))

            End If

        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                ' modInfo is non-Nothing here because cancel can only be True after one of the
                ' veto events created it.
                RaiseEvent RemoveItemCanceled(Me,
                                              New ModifyListCanceledEventArgs(Of T)(modInfo))

            End If

        End If

        Return Not cancel

    End Function

    ''' <summary>
    ''' Runs the same Moving, AfterMoving, Moved or Canceled sequence as RemoveAt. Both indices must
    ''' be valid for the current list, and reading the item first throws on a bad currIndex before
    ''' any event.
    ''' </summary>
    Public Sub Move(currIndex As Integer,
                    newIndex As Integer) Implements IMovableCollection(Of T).Move

        Dim movInfo As MovingListItemEventArgs(Of T) = Nothing
        Dim cancel As Boolean = False

        Dim mov As T = _guts(currIndex)

        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
           MovingItemEvent IsNot Nothing Then
            movInfo = New MovingListItemEventArgs(Of T)(currIndex,
                                                        newIndex,
                                                        mov,
                                                        String.Empty,
                                                        False)
            RaiseEvent MovingItem(Me,
                                  movInfo)
            cancel = movInfo.Cancel
        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
           AfterMovingItemEvent IsNot Nothing Then
            If movInfo Is Nothing Then
                movInfo = New MovingListItemEventArgs(Of T)(currIndex,
                                                            newIndex,
                                                            mov,
                                                            String.Empty,
                                                            False)
            End If
            RaiseEvent AfterMovingItem(Me,
                                       movInfo)
            cancel = movInfo.Cancel
        End If
        If Not cancel Then
            ' newIndex is applied after the removal. For example, [A, B, C] with Move(0, 2)
            ' becomes [B, C] and then [B, C, A], while Move(2, 0) becomes [A, B] and then [C, A,
            ' B].
            _guts.RemoveAt(currIndex)
            _guts.Insert(newIndex,
                         mov)
            ' The ItemMoved notification carries both positions, new first and old second, as
            ' ListChangedEventArgs expects.
            OnListChanged(ListChangedType.ItemMoved,
                          newIndex,
                          currIndex)
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent MovedItem(Me,
                                     New MovedListItemEventArgs(Of T)(newIndex,
                                                                      currIndex,
                                                                      mov))

            End If

        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent MoveItemCanceled(Me,
                                            New MoveListItemCanceledEventArgs(Of T)(movInfo))

            End If

        End If

    End Sub

    ''' <summary>
    ''' Walks from the last index down so earlier indices stay valid as items go. Each RemoveAt
    ''' raises its own events and can be vetoed separately, so vetoed items stay in the list after
    ''' Clear.
    ''' </summary>
    Public Sub Clear() Implements IList(Of T).Clear, IList.Clear
        For index = Count - 1 To 0 Step -1
            RemoveAt(index)

        Next

    End Sub

    Public ReadOnly Property Count() As Integer Implements IList(Of T).Count, System.Collections.Generic.ICollection(Of T).Count, System.Collections.Generic.IReadOnlyCollection(Of T).Count, ICollection.Count
        Get
            Return _guts.Count

        End Get

    End Property

    ''' <summary>
    ''' Uses the instance comparer chosen at construction, which is EqualityComparer(Of T).Default
    ''' unless one was supplied.
    ''' </summary>
    Public Function Contains(item As T) As Boolean Implements IList(Of T).Contains, System.Collections.Generic.ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains
        Return _guts.Contains(item,
                              _itemComparer)

    End Function

    ''' <summary>
    ''' Same as Contains, but with a caller-supplied equality comparer in place of _itemComparer.
    ''' </summary>
    Public Function Contains(item As T,
                             comparer As IEqualityComparer(Of T)) As Boolean _
            Implements IList(Of T).Contains

        Return _guts.Contains(item,
                              comparer)

    End Function

    ''' <summary>
    ''' Returns the first index matching under the given comparer, leaving _itemComparer untouched.
    ''' </summary>
    Public Function IndexOf(item As T,
                            comparer As IEqualityComparer(Of T)) As Integer _
            Implements IList(Of T).IndexOf

        Return _guts.IndexOf(item,
                             comparer)
    End Function

    Public Sub CopyTo(array() As T,
                      arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo, IReadOnlyCollection(Of T).CopyTo
        _guts.CopyTo(array,
                     arrayIndex)

    End Sub

    Public ReadOnly Property ItemComparer As IEqualityComparer(Of T) Implements IMutableList(Of T).ItemComparer
        Get
            Return _itemComparer

        End Get

    End Property

    ''' <summary>
    ''' The public insert always passes verifySort True. An item placed out of order therefore
    ''' clears the current comparer instead of being moved.
    ''' </summary>
    Public Function Insert(index As Integer,
                           item As T) As Boolean Implements IMutableList(Of T).Insert
        Return Insert(index,
                      item,
                      True)

    End Function

    Public Property Capacity() As Integer Implements IModifiableList(Of T).Capacity
        Get
            Return _guts.Capacity

        End Get
        Set(value As Integer)
            _guts.Capacity = value

        End Set

    End Property

#Region "Strongly-Typed IList(Of T) Indexers"

    ''' <summary>
    ''' Read access goes straight to the backing list. Assignment replaces the item at index through
    ''' the ChangingItem, AfterChangingItem, ChangedItem or ChangeItemCanceled sequence.
    ''' </summary>
    Default Public Overridable Property Item(index As Integer) As T Implements IList(Of T).Item, System.Collections.Generic.IList(Of T).Item

        Get
            Return _guts(index)

        End Get
        Set(value As T)
            ' Reading the old value first makes a bad index throw before any event is raised.
            Dim old As T = _guts(index)

            Dim modInfo As ModifyingListValueEventArgs(Of T) = Nothing
            Dim cancel As Boolean = False

            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
               ChangingItemEvent IsNot Nothing Then
                modInfo = New ModifyingListValueEventArgs(Of T)(index,
                                                                old,
                                                                value,
                                                                String.Empty,
                                                                False)
                RaiseEvent ChangingItem(Me,
                                        modInfo)
                cancel = modInfo.Cancel
            End If
            ' AfterChangingItem receives the same args object as ChangingItem, so a Cancel set
            ' earlier is visible and can be reversed. The last value decides.
            If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
               AfterChangingItemEvent IsNot Nothing Then
                If modInfo Is Nothing Then
                    modInfo = New ModifyingListValueEventArgs(Of T)(index,
                                                                    old,
                                                                    value,
                                                                    String.Empty,
                                                                    False)
                End If
                RaiseEvent AfterChangingItem(Me,
                                             modInfo)
                cancel = modInfo.Cancel
            End If
            If Not cancel Then
                ' The new value is stored without any sort check, so IsSorted stays as it was.
                _guts(index) = value
                ' Swaps the property-change subscription from the old item to the new one.
                ' Detaching always happens, but attaching also needs RaisesItemChangedEvents, and
                ' Nothing is skipped on either side.
                If T_RAISES_PROP_CHNG AndAlso
                   old IsNot Nothing Then
                    RemoveHandler DirectCast(old,
                                             INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged

                End If
                If T_RAISES_PROP_CHNG AndAlso
                   RaisesItemChangedEvents AndAlso
                   value IsNot Nothing Then
                    AddHandler DirectCast(value,
                                          INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged

                End If
                ' Raised as ItemChanged at the same index, followed by ChangedItem carrying both
                ' the old and new values.
                OnListChanged(ListChangedType.ItemChanged,
                              index)
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                    RaiseEvent ChangedItem(Me,
                                           New ModifiedListValueEventArgs(Of T)(index,
                                                                                old,
                                                                                value))

                End If

            Else
                If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                    RaiseEvent ChangeItemCanceled(Me,
                                                  New ModifyListValueCanceledEventArgs(Of T)(modInfo))

                End If

            End If
        End Set

    End Property

#End Region

    Public Function GetEnumerator() As IEnumerator(Of T) _
            Implements IEnumerable(Of T).GetEnumerator

        ' Hands out the backing list's own enumerator, so no events run while iterating.
        Return CType(_guts.GetEnumerator(), IEnumerator(Of T))

    End Function

    ''' <summary>
    ''' Uses _itemComparer and returns the first match or the backing list's not-found result.
    ''' Remove treats -1 as not found.
    ''' </summary>
    Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf, System.Collections.Generic.IList(Of T).IndexOf, IReadOnlyList(Of T).IndexOf
        Return _guts.IndexOf(item,
                             _itemComparer)

    End Function

    ''' <summary>
    ''' Each Allow property reads its own bit in _bools through BoolValue, and the matching Set
    ''' method writes that same bit.
    ''' </summary>
    Public Overridable ReadOnly Property AllowRemove() As Boolean Implements IBindingList(Of T).AllowRemove
        Get
            Return BoolValue(Bools.ALLOW_REMOVE)

        End Get

    End Property

    Public Sub SetAllowRemove(allow As Boolean) Implements IBindingList(Of T).SetAllowRemove
        BoolValue(Bools.ALLOW_REMOVE) = allow

    End Sub


    Public Overridable ReadOnly Property AllowEdit() As Boolean Implements IBindingList(Of T).AllowEdit
        Get
            Return BoolValue(Bools.ALLOW_EDIT)

        End Get

    End Property

    Public Sub SetAllowEdit(allow As Boolean) Implements IBindingList(Of T).SetAllowEdit
        BoolValue(Bools.ALLOW_EDIT) = allow

    End Sub

    Public Overridable ReadOnly Property AllowNew() As Boolean Implements IBindingList(Of T).AllowNew
        Get
            Return BoolValue(Bools.ALLOW_NEW)

        End Get

    End Property

    Public Sub SetAllowNew(allow As Boolean) Implements IBindingList(Of T).SetAllowNew
        BoolValue(Bools.ALLOW_NEW) = allow

    End Sub

    ''' <summary>
    ''' Always True here, so OnListChanged raises ListChanged unless events are suspended. A
    ''' subclass overriding this to False silences every ListChanged.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsChangeNotification() As Boolean _
            Implements IBindingList(Of T).SupportsChangeNotification
        Get
            Return True

        End Get

    End Property

    Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            Return False

        End Get

    End Property

    Public Overridable Sub AddIndex(prop As PropertyDescriptor) _
            Implements IBindingList(Of T).AddIndex

        ' do nothing...

    End Sub

    Public Sub RemoveIndex(prop As PropertyDescriptor) _
            Implements IBindingList(Of T).RemoveIndex

        ' do nothing...

    End Sub

    Public Overridable Sub RemoveSort() Implements IBindingList(Of T).RemoveSort
        ' do nothing...

    End Sub


    ''' <summary>
    ''' Looks up a key comparer registered for this property and hands it to a PropertyComparer.
    ''' When none is registered, comp stays Nothing. The configured _sortType is passed instead of
    ''' Default.
    ''' </summary>
    Public Overridable Sub ApplySort(prop As PropertyDescriptor,
                                     direction As ListSortDirection) _
            Implements IBindingList(Of T).ApplySort

        Dim comp As IComparer = Nothing
        If _comparerReg IsNot Nothing Then
            _comparerReg.TryGetValue(prop,
                                     comp)
        End If
        Sort(New PropertyComparer(Of T)(prop,
                                        direction,
                                        comp,
                                        False),
             _sortType)

    End Sub


    ''' <summary>
    ''' Storing the comparer marks the list as sorted even when no sorting happens. Passing Nothing
    ''' unsorts the list, yet it still raises SortApplied and a Reset.
    ''' </summary>
    Public Overridable Sub Sort(comparer As IComparer(Of T),
                                Optional type As SortType = SortType.Default) _
            Implements ISortable(Of T).Sort

        ' The check comes before _currComparer changes, so a refused sort leaves the previous sort
        ' state intact.
        If Not SupportsSorting Then
            Throw New NotSupportedException(
                "ApplySort is not supported on a binding list unless sorting is supported.")

        End If
        _currComparer = comparer

        ' With zero or one item nothing is rearranged, but the comparer is still kept for later
        ' Add calls.
        If _currComparer IsNot Nothing AndAlso
           Count > 1 Then

            ' Default is resolved in two steps. For example, if _sortType is Quick then Default
            ' becomes Quick, and if _sortType is also Default it becomes Stable.
            If type = SortType.Default Then
                type = If(_sortType = SortType.Default,
                          SortType.Stable,
                          _sortType)

            End If
            Select Case type
                Case SortType.Quick
                    ' The backing list's own Sort is used for Quick, and it keeps no ordering
                    ' among items that compare equal.
                    _guts.Sort(_currComparer)

                Case SortType.Stable
                    ' Stable sorting goes through an insertion sort, which keeps equal items in
                    ' their existing relative order.
                    Common.Collections.UtilFuncs.InsertionSort(Of T)(_guts,
                                                                    _currComparer)

            End Select
        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent SortApplied(Me,
                                   EventArgs.Empty)

        End If
        ' Sorting may move any item, so a Reset with index -1 is raised instead of per-item moves.
        OnListChanged(ListChangedType.Reset,
                      -1)

    End Sub

    Public ReadOnly Property Comparer As IComparer(Of T) Implements ISortable(Of T).Comparer
        Get
            Return _currComparer

        End Get

    End Property

    ''' <summary>
    ''' Linear scan: the property value of each item is compared to key with Object.Equals. It
    ''' returns the first matching index, or -1 when nothing matches or the list is empty.
    ''' </summary>
    Public Overridable Function Find(prop As PropertyDescriptor,
                                     key As Object) As Integer _
            Implements IBindingList(Of T).Find

        If Not SupportsSearching Then
            Throw New NotSupportedException(
                "Find is not supported on a binding list unless searching is supported.")

        End If

        ' generic find operation; so linear find for now.
        ' sub-classes can override and apply more efficient methods of searching
        ' (binary if sorted, etc)...

        Dim idx As Integer = 0
        ' Enumerates the list itself, which yields the backing list's enumerator.
        For Each rec In Me
            Dim value As Object = prop.GetValue(rec)
            If Object.Equals(value, key) Then
                Return idx

            End If
            idx += 1
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Only comparers that implement IDirectionAwareComparer report a direction; any other
    ''' comparer, or none, reports Ascending.
    ''' </summary>
    Public Overridable ReadOnly Property SortDirection() As ListSortDirection _
            Implements IBindingList(Of T).SortDirection
        Get
            If TypeOf _currComparer Is IDirectionAwareComparer(Of T) Then
                Return DirectCast(_currComparer,
                                  IDirectionAwareComparer(Of T)).Direction
            Else
                Return ListSortDirection.Ascending
            End If

        End Get

    End Property

    ''' <summary>
    ''' Returns a property only when the current comparer is a PropertyComparer, as ApplySort
    ''' installs. Sort with any other comparer makes this Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property SortProperty() As PropertyDescriptor _
            Implements IBindingList(Of T).SortProperty
        Get
            If TypeOf _currComparer Is PropertyComparer(Of T) Then
                Return DirectCast(_currComparer,
                                  PropertyComparer(Of T)).Property

            Else
                Return Nothing

            End If

        End Get

    End Property

    ''' <summary>
    ''' True for as long as a comparer is set. Sort with Nothing, or VerifySort finding a broken
    ''' order, makes it False.
    ''' </summary>
    Public Overridable ReadOnly Property IsSorted() As Boolean _
            Implements IBindingList(Of T).IsSorted
        Get
            Return _currComparer IsNot Nothing

        End Get

    End Property

    Public Overridable ReadOnly Property SupportsSearching() As Boolean _
            Implements IBindingList(Of T).SupportsSearching
        Get
            Return BoolValue(Bools.ALLOW_SEARCH)

        End Get

    End Property

    Public Sub SetSupportsSearching(support As Boolean) _
            Implements IBindingList(Of T).SetSupportsSearching

        BoolValue(Bools.ALLOW_SEARCH) = support

    End Sub

    Public Overridable ReadOnly Property SupportsSorting() As Boolean _
            Implements IBindingList(Of T).SupportsSorting
        Get
            Return BoolValue(Bools.ALLOW_SORT)

        End Get

    End Property

    ''' <summary>
    ''' Sets the algorithm used by ApplySort and by Sort calls that pass SortType.Default. It does
    ''' not re-sort the existing items.
    ''' </summary>
    Public Property SortType As SortType Implements ISortable(Of T).SortType
        Get
            Return _sortType

        End Get
        Set(value As SortType)
            _sortType = value

        End Set

    End Property

    Public Sub SetSupportsSorting(support As Boolean) _
            Implements IBindingList(Of T).SetSupportsSorting

        BoolValue(Bools.ALLOW_SORT) = support

    End Sub

    ''' <summary>
    ''' Always True here. Insert and the indexer setter attach item handlers only while this is
    ''' True, and a subclass returning False stops new subscriptions.
    ''' </summary>
    Public Overridable ReadOnly Property RaisesItemChangedEvents() As Boolean _
            Implements IBindingList(Of T).RaisesItemChangedEvents
        Get
            Return True

        End Get

    End Property

    ''' <summary>
    ''' Keyed by PropertyDescriptor. Registering again for the same descriptor replaces the earlier
    ''' comparer, and the new comparer is used from the next ApplySort on.
    ''' </summary>
    Public Sub RegisterComparer(forProp As PropertyDescriptor,
                                keyCompare As IComparer) _
            Implements IBindingList(Of T).RegisterComparer

        If _comparerReg Is Nothing Then
            ' Capacity 4 is only the starting size; the dictionary grows as more descriptors are
            ' registered.
            _comparerReg = New Common.Collections.Dictionary(Of PropertyDescriptor, IComparer)(4)
        End If
        _comparerReg(forProp) = keyCompare

    End Sub

    ''' <summary>
    ''' Returns False both when nothing was ever registered and when this descriptor has no entry.
    ''' </summary>
    Public Function UnregisterComparer(forProp As PropertyDescriptor) As Boolean _
            Implements IBindingList(Of T).UnregisterComparer

        If _comparerReg Is Nothing Then
            Return False

        End If
        Return _comparerReg.Remove(forProp)

    End Function

    Public Function IsComparerRegistered(forProp As PropertyDescriptor) As Boolean _
            Implements IBindingList(Of T).IsComparerRegistered

        If _comparerReg Is Nothing Then
            Return False

        End If
        Return _comparerReg.ContainsKey(forProp)

    End Function

    ''' <summary>
    ''' A single flag, not a counter: one ResumeEvents call resumes events however many times
    ''' SuspendEvents was called. Events skipped while suspended are not queued or replayed.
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
    ''' Every list mutation funnels its binding notification through one of these overloads, and
    ''' each overload applies the same two gates: change notification supported and events not
    ''' suspended.
    ''' </summary>
    Protected Sub OnListChanged(ltType As ListChangedType,
                                index As Integer)
        If Not SupportsChangeNotification Then
            Return

        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me,
                                   New ListChangedEventArgs(ltType,
                                                            index))

        End If

    End Sub

    ''' <summary>
    ''' Used for ItemMoved, where the event args need both the new and the old position.
    ''' </summary>
    Protected Sub OnListChanged(ltType As ListChangedType,
                                newIndex As Integer,
                                oldIndex As Integer)
        If Not SupportsChangeNotification Then
            Return

        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me,
                                   New ListChangedEventArgs(ltType,
                                                            newIndex,
                                                            oldIndex))

        End If

    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType,
                                propDesc As PropertyDescriptor)
        If Not SupportsChangeNotification Then
            Return

        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me,
                                   New ListChangedEventArgs(ltType,
                                                            propDesc))

        End If

    End Sub

    Protected Sub OnListChanged(ltType As ListChangedType,
                                newIndex As Integer,
                                propDesc As PropertyDescriptor)
        If Not SupportsChangeNotification Then
            Return

        End If
        If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
            RaiseEvent ListChanged(Me,
                                   New ListChangedEventArgs(ltType,
                                                            newIndex,
                                                            propDesc))

        End If

    End Sub

    ''' <summary>
    ''' Needs AllowNew and at least one CreateNewItem listener. The item left in newItem after the
    ''' event is added through Add, so it lands at the sorted position when a comparer is set.
    ''' </summary>
    Protected Function AddNew() As Object Implements IBindingList.AddNew
        If Not AllowNew Then
            Throw New NotSupportedException(
                "This instance of the observable list is not set to allow addition of new items " &
                "using the add new method.")

        End If

        If CreateNewItemEvent Is Nothing Then
            Throw New ApplicationError("An attempt was made to use the AddNew method to add a new item " &
                                       "to a list but there are no listeners to the CreateNewItem " &
                                       "event to provide the new item.")
        End If

        ' Starts as the default of T. Add inserts whatever value newItem holds once the handlers
        ' return.
        Dim newItem As T = Nothing
        RaiseEvent CreateNewItem(Me,
                                 newItem)
        ' If the add is vetoed, Nothing is returned and the list is unchanged.
        If Add(newItem) >= 0 Then
            Return newItem

        Else
            Return Nothing

        End If
    End Function

    ''' <summary>
    ''' Shared body for every insertion path. Add passes verifySort False because the index was
    ''' searched for, while public inserts pass True so an arbitrary position is checked against the
    ''' current order.
    ''' </summary>
    Protected Function Insert(index As Integer,
                              item As T,
                              verifySort As Boolean) As Boolean

        Dim modInfo As ModifyingListEventArgs(Of T) = Nothing
        Dim cancel As Boolean = False

        ' Without listeners or with events suspended, modInfo stays Nothing and the insert cannot
        ' be canceled.
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
           AddingItemEvent IsNot Nothing Then
            modInfo = New ModifyingListEventArgs(Of T)(index,
                                                       item,
                                                       String.Empty,
                                                       False)
            RaiseEvent AddingItem(Me,
                                  modInfo)
            cancel = modInfo.Cancel
        End If
        ' AfterAddingItem runs regardless of AddingItem's Cancel and sees the same args object.
        ' Its final Cancel value decides whether the insert happens.
        If Not BoolValue(Bools.EVENTS_SUSPENDED) AndAlso
           AfterAddingItemEvent IsNot Nothing Then
            If modInfo Is Nothing Then
                modInfo = New ModifyingListEventArgs(Of T)(index,
                                                           item,
                                                           String.Empty,
                                                           False)
            End If
            RaiseEvent AfterAddingItem(Me,
                                       modInfo)
            cancel = modInfo.Cancel
        End If
        If Not cancel Then
            _guts.Insert(index,
                         item)
            ' Only the new item and its neighbours are checked. A broken order clears the comparer
            ' instead of moving the item.
            If verifySort Then
                Me.VerifySort(index)
            End If
            ' Subscribes to the item's PropertyChanged only after it is actually in the list.
            ' RemoveAt and the indexer setter detach it again.
            If T_RAISES_PROP_CHNG AndAlso
               RaisesItemChangedEvents AndAlso
               item IsNot Nothing Then
                AddHandler DirectCast(item,
                                      INotifyPropertyChanged).PropertyChanged, AddressOf OnItemPropertyChanged

            End If
            ' ListChanged ItemAdded comes before AddedItem, and both report the position where the
            ' item now sits.
            OnListChanged(ListChangedType.ItemAdded,
                          index)
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent AddedItem(Me,
                                     New ModifiedListEventArgs(Of T)(index,
                                                                     item))

            End If

        Else
            If Not BoolValue(Bools.EVENTS_SUSPENDED) Then
                RaiseEvent AddItemCanceled(Me,
                                           New ModifyListCanceledEventArgs(Of T)(modInfo))

            End If

        End If

        Return Not cancel

    End Function

    ''' <summary>
    ''' Each Bools value is used as a bit mask over _bools. For example, with _bools at 31, clearing
    ''' a flag of value 8 leaves 23, and reading that flag then gives False.
    ''' </summary>
    Private Property BoolValue(flag As Bools) As Boolean
        Get
            Return (_bools And CByte(flag)) <> 0

        End Get
        Set(value As Boolean)
            _bools = If(value,
                        _bools Or CByte(flag),
                        _bools And Not CByte(flag))

        End Set

    End Property

    ''' <summary>
    ''' ICollection(Of T).Add has no return value, so the index or -1 from Add is discarded. A
    ''' vetoed add is silent through this interface.
    ''' </summary>
    Private Sub NoReturnAdd(item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        Add(item)

    End Sub

    Private Sub NoReturnRemoveAt(index As Integer) Implements IList.RemoveAt, System.Collections.Generic.IList(Of T).RemoveAt
        RemoveAt(index)

    End Sub

    ''' <summary>
    ''' Goes through the verifying insert, the same as the public Insert.
    ''' </summary>
    Private Sub NoReturnInsert(index As Integer,
                               item As T) Implements System.Collections.Generic.IList(Of T).Insert
        Insert(index,
               item,
               True)

    End Sub

    ''' <summary>
    ''' Passes the whole range 0 to Count - 1 and uses the first element of the resulting pair as
    ''' the insertion position.
    ''' </summary>
    Private Function FindIndexForNewItem(item As T) As Integer
        Return BinarySearch(item,
                            0,
                            _guts.Count - 1).First

    End Function

    ' returns the last index of the operation by li and hi;
    ' or in the case of the list being unsorted or empty,
    ' returns the Count of the list...
    Private Function BinarySearch(item As T,
                                  lo As Integer,
                                  hi As Integer) As Pair(Of Integer,
                                                          Boolean)

        ' When unsorted, the pair is (Count, False), so a new item goes at the end. For example,
        ' an unsorted list of 3 gives index 3.
        If Not IsSorted Then
            Return Common.Util.UtilFuncs.MakePair(Of Integer, Boolean)(_guts.Count,
                                                                        False)

        Else
            ' The read-only view keeps the search helper from modifying the backing list. The
            ' search is ordered by the same comparer that sorted the list.
            Return Common.Collections.UtilFuncs.BinarySearch(Of T)(Common.Collections.UtilFuncs.AsReadOnly(Of T)(_guts),
                                                                  item,
                                                                  _currComparer,
                                                                  lo,
                                                                  hi)

        End If
    End Function

    ''' <summary>
    ''' Checks adjacent pairs around newIndex, or across the whole list when newIndex is negative.
    ''' On the first pair where the left item compares greater, it drops the comparer so the list
    ''' reports unsorted.
    ''' </summary>
    Private Function VerifySort(Optional newIndex As Integer = -1) As Boolean
        Dim count As Integer = _guts.Count
        If Not IsSorted OrElse
           count < 2 Then
            VerifySort = True

        Else
            ' An index past the end falls back to checking the whole list.
            If newIndex >= count Then
                newIndex = -1

            End If
            ' For example, with count 5 and newIndex 2, lo is 1 and hi is 3, so pairs (1,2) and
            ' (2,3) are compared. newIndex 0 checks only (0,1), and newIndex 4 checks only (3,4).
            Dim lo As Integer = If(newIndex <= 0,
                                   0,
                                   newIndex - 1)
            Dim hi As Integer = If(newIndex < 0,
                                   count - 1,
                                   Math.Min(count - 1,
                                            newIndex + 1))
            Dim sorted As Boolean = True
            ' hi - 1 is the last left-hand index, because each step compares l with l + 1.
            For l = lo To hi - 1
                Dim res As Integer = _currComparer.Compare(_guts(l),
                                                           _guts(l + 1))
                If res > 0 Then
                    sorted = False
                    Exit For

                End If
            Next
            If Not sorted Then
                ' Clearing the comparer also makes SortProperty return Nothing and SortDirection
                ' return Ascending, and later Adds append at the end.
                _currComparer = Nothing
            End If

        End If

    End Function

    ''' <summary>
    ''' Guards the non-generic IList entry points so that a value of another type is reported as an
    ''' ArgumentException rather than failing inside a cast.
    ''' </summary>
    Private Function VerifyType(item As [Object],
                                Optional throwIfNot As Boolean = True) As Boolean

        If TypeOf item Is T Then
            Return True

        End If
        If throwIfNot Then
            Throw New ArgumentException("An attempt was made to perform an operation" &
                                        " on a list holding items of type """ & GetType(T).Name &
                                        """ using an object of type """ & item.GetType().Name &
                                        """.")

        End If
        Return False

    End Function

#Region "Implemented Members For IList Interface"

    Private ReadOnly Property IReadOnlyList_Item(index As Integer) As T _
            Implements IReadOnlyList(Of T).Item

        Get
            Return _guts(index)

        End Get

    End Property

    ''' <summary>
    ''' The setter checks the type and then assigns through the typed indexer, so the full
    ''' change-event sequence and its veto apply.
    ''' </summary>
    Private Property IList_Item(index As Integer) As [Object] Implements IList.Item
        Get
            Return _guts(index)

        End Get
        Set(value As [Object])
            VerifyType(value,
                       True)
            'cancels and exceptions will surface here...
            Item(index) = CType(value, T)

        End Set

    End Property

    ''' <summary>
    ''' Mirrors the typed Add: the value goes at its sorted position, or is appended when unsorted,
    ''' and -1 means a handler vetoed it.
    ''' </summary>
    Private Function Add(value As [Object]) As Integer Implements IList.Add
        VerifyType(value,
                   True)

        Dim item = CType(value,
                         T)
        'cancel and exceptions surface here...
        Dim index As Integer = FindIndexForNewItem(item)
        If Not Insert(index,
                      item,
                      False) Then
            index = -1
        End If
        Return index

    End Function

    ''' <summary>
    ''' Enumerates the backing list directly, like the generic enumerator.
    ''' </summary>
    Public Function NonGenericGetEnumerator() As IEnumerator _
            Implements IEnumerable.GetEnumerator

        Return DirectCast(_guts, IEnumerable).GetEnumerator()

    End Function

    Private Function IList_IndexOf(value As [Object]) As Integer Implements IList.IndexOf
        VerifyType(value,
                   True)
        Return IndexOf(CType(value,
                             T))

    End Function

    ''' <summary>
    ''' Uses the verifying insert, so an out-of-order value clears the current comparer, the same as
    ''' the typed Insert.
    ''' </summary>
    Private Sub IList_Insert(index As Integer,
                             value As [Object]) Implements IList.Insert
        VerifyType(value,
                   True)
        Insert(index,
               CType(value, T),
               True)

    End Sub

    ''' <summary>
    ''' Any Boolean result from Remove, whether not found or vetoed, is dropped because IList.Remove
    ''' returns nothing.
    ''' </summary>
    Private Sub IList_Remove(item As [Object]) Implements IList.Remove
        VerifyType(item,
                   True)
        Remove(CType(item, T))

    End Sub

    ''' <summary>
    ''' Copies one element at a time with Array.SetValue starting at index. The target array's
    ''' element type must accept T, or SetValue throws.
    ''' </summary>
    Private Sub ICollection_CopyTo(array As Array,
                                   index As Integer) Implements ICollection.CopyTo
        'no VerifyType call necessary here...
        For Each item As T In _guts
            array.SetValue(item,
                           index)
            index += 1

        Next
    End Sub

    Private Function IList_Contains(item As [Object]) As Boolean Implements IList.Contains
        VerifyType(item,
                   True)
        Return Contains(CType(item, T))

    End Function

    ''' <summary>
    ''' Forwards to the backing list's own read-only flag.
    ''' </summary>
    Private ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly, IList.IsReadOnly
        Get
            Return DirectCast(_guts, System.Collections.Generic.ICollection(Of T)).IsReadOnly

        End Get

    End Property

#End Region

#Region "Implemented Members For ICollection Interface"

    ''' <summary>
    ''' Uses the backing list's SyncRoot when it is an ICollection, and otherwise falls back to the
    ''' backing list object itself as the lock target.
    ''' </summary>
    Private ReadOnly Property SyncRoot() As [Object] Implements ICollection.SyncRoot
        Get
            Return If(TypeOf _guts Is ICollection,
                      DirectCast(_guts,
                                 ICollection).SyncRoot,
                      _guts)

        End Get

    End Property

    ''' <summary>
    ''' Reports True only when the backing list is an ICollection that itself says it is
    ''' synchronized.
    ''' </summary>
    Private ReadOnly Property IsSynchronized() As Boolean _
            Implements ICollection.IsSynchronized
        Get
            Return TypeOf _guts Is ICollection AndAlso
                   DirectCast(_guts,
                              ICollection).IsSynchronized

        End Get

    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Every constructor leaves the list unsorted: _currComparer starts as Nothing, and _sortType
    ''' keeps its Stable initializer unless a sortType is passed.
    ''' </summary>
    Public Sub New()
        _guts = New Common.Collections.List(Of T)()

    End Sub

    ''' <summary>
    ''' initCap is passed to the backing list as its starting capacity.
    ''' </summary>
    Public Sub New(initCap As Integer,
                   Optional sortType As SortType = SortType.Stable)

        _guts = New Common.Collections.List(Of T)(initCap)
        _sortType = sortType

    End Sub

    ''' <summary>
    ''' A Nothing itemCompare keeps EqualityComparer(Of T).Default.
    ''' </summary>
    Public Sub New(itemCompare As IEqualityComparer(Of T),
                   Optional initCap As Integer = 0,
                   Optional sortType As SortType = SortType.Stable)

        _guts = New Common.Collections.List(Of T)(initCap)
        If itemCompare IsNot Nothing Then
            _itemComparer = itemCompare

        End If
        _sortType = sortType

    End Sub

    ''' <summary>
    ''' Items are added straight to the backing list in enumeration order, so no Adding, Added or
    ''' ListChanged events are raised for them.
    ''' </summary>
    Public Sub New(copy As IEnumerable(Of T),
                   Optional initCap As Integer = 0,
                   Optional sortType As SortType = SortType.Stable)

        _guts = New Common.Collections.List(Of T)(initCap)
        For Each item As T In copy
            _guts.Add(item)

        Next

        _sortType = sortType

    End Sub

    ''' <summary>
    ''' Builds the backing list from the other list's backing list. The other list's equality
    ''' comparer, current comparer and flags are not carried over.
    ''' </summary>
    Public Sub New(copy As ObservableBindingList(Of T),
                   Optional sortType As SortType = SortType.Stable)

        _guts = New Common.Collections.List(Of T)(copy._guts)
        _sortType = sortType

    End Sub

    ''' <summary>
    ''' Same as the enumerable copy constructor, with an equality comparer that replaces the default
    ''' only when it is non-Nothing.
    ''' </summary>
    Public Sub New(copy As IEnumerable(Of T),
                   itemCompare As IEqualityComparer(Of T),
                   Optional initCap As Integer = 0,
                   Optional sortType As SortType = SortType.Stable)

        _guts = New Common.Collections.List(Of T)(initCap)
        For Each item As T In copy
            _guts.Add(item)

        Next
        If itemCompare IsNot Nothing Then
            _itemComparer = itemCompare

        End If
        _sortType = sortType

    End Sub

    ''' <summary>
    ''' The new list's state comes from the copied items plus the given comparer and sortType. The
    ''' source list's sort state and flags are not taken over.
    ''' </summary>
    Public Sub New(copy As ObservableBindingList(Of T),
                   itemCompare As IEqualityComparer(Of T),
                   Optional initCap As Integer = 0,
                   Optional sortType As SortType = SortType.Stable)

        _guts = New Common.Collections.List(Of T)(copy._guts)
        If itemCompare IsNot Nothing Then
            _itemComparer = itemCompare

        End If
        _sortType = sortType

    End Sub

#End Region

End Class
