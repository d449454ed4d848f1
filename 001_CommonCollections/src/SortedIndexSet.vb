Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.Serialization
Imports Util


''' <summary>
''' Represents a collection of objects that contain no duplicate elements.
''' </summary>
''' <typeparam name="T">The type of elements in the hash set.</typeparam>
<Serializable> Public Class SortedIndexSet(Of T)
    Implements IList(Of T), System.Collections.ICollection, IReadOnlySortedIndexSet(Of T)


    Public Sub New()
        ' Items are the keys of a SortedList whose values are Nothing, so they stay sorted by the
        ' comparer and an index names a position in that order. Adding or removing an item shifts
        ' every position after it.
        _guts = New SortedList(Of T, Object)
    End Sub

    Public Sub New(ByVal comparer As System.Collections.Generic.IComparer(Of T))
        _guts = New SortedList(Of T, Object)(comparer)
    End Sub

    'Might as well take advantage of initial size
    Public Sub New(ByVal copy As Generic.ICollection(Of T))
        ' Presizing from copy.Count avoids regrowing, but each Add still does a sorted insert. A
        ' duplicate in copy throws ArgumentException.
        _guts = New SortedList(Of T, Object)(copy.Count)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal copy As IReadOnlyCollection(Of T))
        _guts = New SortedList(Of T, Object)(copy.Count)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal copy As Generic.IEnumerable(Of T))
        ' No count is taken from a plain enumerable, so the list grows as items are added.
        _guts = New SortedList(Of T, Object)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal initCap As Integer)
        _guts = New SortedList(Of T, Object)(initCap)
    End Sub


    Public Sub New(ByVal copy As Generic.ICollection(Of T), ByVal comparer As IComparer(Of T))
        ' Orders by the given comparer, which also decides which items count as duplicates and
        ' make Add throw.
        _guts = New SortedList(Of T, Object)(copy.Count, comparer)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal copy As IReadOnlyCollection(Of T), ByVal comparer As IComparer(Of T))
        _guts = New SortedList(Of T, Object)(copy.Count, comparer)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub


    Public Sub New(ByVal copy As Generic.IEnumerable(Of T), ByVal comparer As IComparer(Of T))
        _guts = New SortedList(Of T, Object)(comparer)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal initCap As Integer, ByVal comparer As IComparer(Of T))
        _guts = New SortedList(Of T, Object)(initCap, comparer)
    End Sub

    '
    ' Serialization Stuff
    '
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    End Sub


    ''' <summary>
    ''' Adds an item to the Set. 
    ''' </summary>
    ''' <param name="item">The item to add.</param>
    Public Sub Add(ByVal item As T) Implements Generic.ICollection(Of T).Add
        ' SortedList.Add inserts at the sorted position and moves later items up by one. An item
        ' already present throws ArgumentException; a null item throws ArgumentNullException.
        _guts.Add(item, Nothing)
    End Sub


    ''' <summary>
    ''' Removes all items from this Set.
    ''' </summary>
    ''' <remarks>
    ''' The set shall remain empty.
    ''' </remarks>
    Public Sub Clear() Implements Generic.ICollection(Of T).Clear
        _guts.Clear()
    End Sub


    ''' <summary>
    ''' Checks for the presence of item in the set.
    ''' </summary>
    ''' <param name="item">The item to check for containment.</param>
    ''' <returns>True if the item exists in the set, false if it doesn't.</returns>
    ''' <remarks>Required by IReadOnlyCollection(Of T).</remarks>
    Public Overridable Function Contains(ByVal item As T) As Boolean Implements Generic.ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains, ICollection(Of T).Contains
        ' Binary search by the sort comparer, so an item counts as present when it compares equal,
        ' even if Equals says otherwise.
        Return _guts.ContainsKey(item)
    End Function


    ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
        Get
            ' SortedList exposes IsReadOnly only through its ICollection(Of KeyValuePair)
            ' interface, where it is always False.
            Return CType(_guts, System.Collections.Generic.ICollection(Of KeyValuePair(Of T, Object))).IsReadOnly
        End Get
    End Property


    ''' <summary>
    ''' Copies all items in this collection to an array, starting with index <paramref name="arrayIndex" />.
    ''' </summary>
    ''' <param name="array">The one-dimensional array to that is the destination for the items.</param>
    ''' <param name="arrayIndex">The first index in the array to copy an item to.</param>
    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements Generic.ICollection(Of T).CopyTo, IReadOnlyCollection(Of T).CopyTo
        ' Items are copied in sorted order.
        _guts.Keys.CopyTo(array, arrayIndex)
    End Sub


    ''' <summary>
    ''' Copies the elements of the ICollection(Of T) to an System.Array, starting at a specified System.Array index.
    ''' </summary>
    ''' <param name="array">The one-dimensional System.Array that is the destination of the elements copied from ICollection(Of T). The System.Array must have zero-based indexing.</param>
    ''' <param name="index">The zero-based index in array at which copying begins.</param>
    ''' <remarks>This methods is necessary to extend ICollection(Of T) to System.Collections.ICollection.</remarks>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' The array must be a T(); any other element type throws InvalidCastException.
        _guts.Keys.CopyTo(CType(array, T()), index)
    End Sub


    ''' <summary>
    ''' Returns the number of items in the collection.
    ''' </summary>
    Public ReadOnly Property Count() As Integer Implements Generic.ICollection(Of T).Count, System.Collections.ICollection.Count, IReadOnlyCollection(Of T).Count, ICollection(Of T).Count
        Get
            Return _guts.Count
        End Get
    End Property


    ''' <summary>
    ''' Returns whether the collection is empty of items or not.  
    ''' </summary>
    Public Overridable Function IsEmpty() As Boolean
        Return _guts.Count = 0
    End Function


    ''' <summary>
    ''' Removes the first occurrence of a specific object from the collection.
    ''' </summary>
    ''' <returns>True if item is successfully removed; otherwise, false. This method also returns false if item was not found in the collection.</returns>
    ''' <remarks>All items in a collection are unique, so only the first occurrence of an object can possibly be removed.</remarks>
    ''' 
    Public Overridable Function Remove(ByVal item As T) As Boolean Implements Generic.ICollection(Of T).Remove
        Return _guts.Remove(item)
    End Function


    ''' <summary>
    ''' Returns an enumerator interface for the keys in the list.
    ''' </summary>
    ''' <remarks>Required for IReadOnlyList(Of T).</remarks>
    Public Overridable Function GetEnumerator() As IEnumerator(Of T) Implements Generic.IEnumerable(Of T).GetEnumerator
        ' invoke the enumerator from the backing list
        Return _guts.Keys.GetEnumerator
    End Function


    ''' <summary>
    ''' Returns an item from a collection at index.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item, IList(Of T).Item
        Get
            ' Position follows the sort order. For items added as 3, 1, 2 with the default
            ' comparer, index 0 returns 1.
            Return _guts.Keys(index)
        End Get
        Set(ByVal Value As T)
            ' Replaces the item at index; the new item then takes its own sorted position.
            Dim old As T = _guts.Keys(index)
            _guts.RemoveAt(index)
            Try
                _guts.Add(Value, Nothing)
            Catch
                _guts.Add(old, Nothing)
                Throw
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Removes the item at index.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        ' Removes the item at that sorted position; later items move down one.
        _guts.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' Gets the index of the given item.
    ''' </summary>
    ''' <param name="item">The item to search for.</param>
    ''' <returns>The index of the item, or -1 if not found.</returns>
    ''' <remarks>Required by ICollection(Of T) and IReadOnlyList(Of T).</remarks>
    Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf, IReadOnlyList(Of T).IndexOf, System.Collections.Generic.IList(Of T).IndexOf
        ' Searches by the sort comparer and returns -1 when the item is absent. The overload that
        ' takes an IEqualityComparer scans linearly instead.
        Return _guts.Keys.IndexOf(item)
    End Function


    ''' <summary>
    ''' Checks for the presence of item in the collection, using the specified comparison.
    ''' </summary>
    ''' <param name="item">The item to check for containment.</param>
    ''' <param name="comparer">An optional comparer for the item.</param>
    ''' <returns>True if the item exists in the set, false if it doesn't.</returns>
    ''' <remarks>True if item is found in the collection; else, false.</remarks>
    Public Function Contains(ByVal item As T, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains
        ' A null comparer falls back to EqualityComparer(Of T).Default. The scan ignores the sort
        ' comparer, so its answer may differ from Contains(item).
        If comparer Is Nothing Then
            comparer = System.Collections.Generic.EqualityComparer(Of T).Default
        End If

        Dim itm As T
        For Each itm In Me
            If comparer.Equals(itm, item) Then
                Return True
            End If
        Next itm

        Return False
    End Function


    ''' <summary>
    ''' Obtains the index of item in the list.
    ''' </summary>
    ''' <returns>-1 if item is not in the list; the index otherwise.</returns>
    ''' <param name="item">The item to check for indexing.</param>
    ''' <param name="comparer">An alternative comparer function; if null, use default</param>
    ''' <remarks>This uses a linear (i.e. slow) search.</remarks>
    Public Function IndexOf(ByVal item As T, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) As Integer Implements IReadOnlyList(Of T).IndexOf
        If comparer Is Nothing Then
            comparer = System.Collections.Generic.EqualityComparer(Of T).Default
        End If

        ' Linear scan in sorted order that returns the first match's index, or -1.
        Dim index As Integer = 0
        For Each itm As T In Me
            If comparer.Equals(itm, item) Then
                Return index
            End If
            index += 1
        Next itm

        Return -1
    End Function


    ''' <summary>
    ''' Returns an enumerator interface for the keys in the list.
    ''' </summary>
    ''' <remarks>This is required for System.Collections.IEnumerable/ ICollection(Of System.Collections.ICollection).</remarks>
    Protected Overridable Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

        ' invoke the enumerator from the backing list
        Return _guts.Keys.GetEnumerator
    End Function


    ''' <summary>
    ''' Returns an item from a collection at index.
    ''' </summary>
    Private ReadOnly Property ReadOnlyItem(ByVal index As Integer) As T Implements IReadOnlyList(Of T).Item
        Get
            Return _guts.Keys(index)
        End Get
    End Property


    ''' <summary>
    ''' Returns whether access to the backing list is synchronized.
    ''' </summary>
    ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            ' SortedList implements IsSynchronized only through ICollection, hence the cast.
            Return CType(_guts, System.Collections.ICollection).IsSynchronized
        End Get
    End Property


    ''' <summary>
    ''' Returns an object for synchronization.
    ''' </summary>
    ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            ' SortedList implements SyncRoot only through ICollection, hence the cast.
            Return CType(_guts, System.Collections.ICollection).SyncRoot
        End Get
    End Property


    Private Sub InsertIntoList(ByVal index As Integer, ByVal item As T) Implements System.Collections.Generic.IList(Of T).Insert
        ' Position is fixed by the sort order, so insertion at a chosen index is refused with
        ' NotSupportedException; Add places items instead.
        Throw New NotSupportedException("Insert(index, item) is not defined for SortedIndexSet.  Cannot insert arbitrarily into a sorted list.")
    End Sub

    ''' <summary>
    ''' Friend, so code in the same assembly can reach the sorted list directly; values added by
    ''' this class are always Nothing.
    ''' </summary>
    Friend _guts As SortedList(Of T, Object)
End Class
