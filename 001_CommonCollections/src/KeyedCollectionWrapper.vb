Imports System
Imports System.Collections.Generic
Imports System.Runtime.Serialization


''' <summary>
''' A keyed list which wraps around an existing IKeyedCollection, forwarding calls to
''' the wrapped list.
''' </summary>
<Serializable> _
Public Class KeyedCollectionWrapper(Of KeyT, T)
    Inherits CollectionWrapper(Of T)
    Implements Common.Collections.IKeyedCollection(Of KeyT, T)


    ''' <summary>
    ''' The keyed collection is given to the base class and also kept here, so keyed calls, indexed
    ''' calls and the base class's collection calls all reach one object.
    ''' </summary>
    Public Sub New(ByVal guts As IKeyedCollection(Of KeyT, T))
        MyBase.New(guts)
        _guts = guts
    End Sub

    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub


    ''' <summary>
    ''' Returns the number of items in the list.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements IKeyedCollection(Of KeyT, T).Count
        Get
            ' Reads the count from the wrapped keyed collection directly.
            Return _guts.Count
        End Get
    End Property


    ''' <summary>
    ''' Determines whether a value is contained in the collection.
    ''' </summary>
    ''' <returns>true if item is found in the collection; otherwise, false.</returns>
    Public Shadows Function Contains(ByVal item As T) As Boolean Implements IKeyedCollection(Of KeyT, T).Contains
        Return _guts.Contains(item)
    End Function


    ''' <summary>
    ''' Determines whether a value is contained in the IList, using the specified comparer.
    ''' </summary>
    ''' <returns>true if item is found in the IList; otherwise, false.</returns>
    ''' <param name="comparer">comparer determines how items in the IList are compared with item.</param>
    ''' <remarks>
    ''' Unlike other "Contains" functions in other containers, no object is specified as it does not 
    ''' make sense to search a random, unordered IList for an object.  Instead, an item and a comparer are 
    ''' specified and the IList checks each item in turn.  If the comparer compares that item with 
    ''' the given object, then it returns true.  If no item compares with the given object, or the 
    ''' IList is empty, then return false.
    ''' </remarks>
    Public Shadows Function Contains(ByVal item As T, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) As Boolean Implements IKeyedCollection(Of KeyT, T).Contains
        Return _guts.Contains(item, comparer)
    End Function


    ''' <summary>
    ''' Determines whether this collection contains and item with the given <paramref name="key" />.  
    ''' Uses the keyed collection's default EqualityComparer(Of KeyT).
    ''' </summary>
    ''' <returns>True if this contains an item with key <paramref name="key" />.</returns>
    ''' <doc_note>This documentation is complete.</doc_note>
    Public Function ContainsKey(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, T).ContainsKey, IReadOnlyKeyedCollection(Of KeyT, T).ContainsKey
        Return _guts.ContainsKey(key)
    End Function


    Public Function IndexOf(ByVal item As T) As Integer Implements IKeyedCollection(Of KeyT, T).IndexOf, IList(Of T).IndexOf, IReadOnlyList(Of T).IndexOf, System.Collections.Generic.IList(Of T).IndexOf
        Return _guts.IndexOf(item)
    End Function

    Public Function IndexOf(ByVal item As T, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) As Integer Implements IReadOnlyList(Of T).IndexOf, IKeyedCollection(Of KeyT, T).IndexOf
        ' The cast picks the wrapped collection's IReadOnlyList(Of T) overload that takes a
        ' comparer, so that collection decides how a null comparer is treated.
        Return CType(_guts, IReadOnlyList(Of T)).IndexOf(item, comparer)
    End Function


    Public Function IndexOf(ByVal key As KeyT) As Integer Implements IReadOnlyKeyedCollection(Of KeyT, T).IndexOf
        ' Linear scan that recomputes each item's key with the wrapped collection's GetKeyForItem
        ' and compares keys with the collection's own comparer. It returns the first matching
        ' position; on an empty collection the loop runs from 0 to -1, so the body never runs and
        ' -1 is returned.
        Dim comparer As System.Collections.Generic.IEqualityComparer(Of KeyT) = Me.Comparer
        Dim i As Integer
        For i = 0 To Me.Count - 1
            Dim item As T = Me(i)
            Dim itemKey As KeyT = _guts.GetKeyForItem(item)
            If comparer.Equals(key, itemKey) Then
                Return i
            End If
        Next i
        Return -1
    End Function


    ''' <summary>
    ''' Removes the item identified by key from the list.  
    ''' </summary>
    ''' <returns>true if the item was found and removed.</returns>
    ''' <remarks>Any items in the list above the key are moved down one.</remarks>
    Public Shadows Function Remove(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, T).Remove
        ' The wrapped collection alone decides whether a key matches and what is removed.
        Return _guts.Remove(key)
    End Function


    ''' <summary>
    ''' Returns an item from a collection based on the index.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As T Implements System.Collections.Generic.IList(Of T).Item, IKeyedCollection(Of KeyT, T).Item, IList(Of T).Item
        Get
            Return _guts(index)
        End Get
        Set(ByVal Value As T)
            _guts(index) = Value
        End Set
    End Property


    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements System.Collections.Generic.IList(Of T).Insert
        _guts.Insert(index, item)
    End Sub


    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of T).RemoveAt
        _guts.RemoveAt(index)
    End Sub


    ''' <summary>
    ''' Returns the EqualityComparer used for this list.
    ''' </summary>
    Public ReadOnly Property Comparer() As System.Collections.Generic.IEqualityComparer(Of KeyT) Implements IReadOnlyKeyedCollection(Of KeyT, T).Comparer
        Get
            Return _guts.Comparer
        End Get
    End Property


    ''' <summary>
    ''' Attempts to retrive the value from the list given by key.
    ''' </summary>
    ''' <param name="key">The search key.</param>
    ''' <param name="item">The parameter is passed uninitialized and thus, a defalt variable should be passed in.</param>
    ''' <returns>True if the item is found and set.</returns>
    ''' <remarks>This is very similar to items in common collection such as Dictionary's TryGetValue, as it prevents the jitter from checking twice whether an item exists, without throwing an exception.</remarks>
    Public Function TryGetItem(ByVal key As KeyT, ByRef item As T) As Boolean Implements IReadOnlyKeyedCollection(Of KeyT, T).TryGetItem
        ' item is passed by reference straight through, so the wrapped collection alone decides
        ' what it holds when the key is missing.
        Return _guts.TryGetItem(key, item)
    End Function

    ''' <summary>
    ''' Redirects the this[index] operator to IList(Of T)
    ''' </summary>
    Public Shadows Property ItemByIndex(ByVal index As Integer) As T Implements IKeyedCollection(Of KeyT, T).ItemByIndex, IReadOnlyKeyedCollection(Of KeyT, T).ItemByIndex
        Get
            Return _guts.ItemByIndex(index)
        End Get
        Set(ByVal Value As T)
            _guts.ItemByIndex(index) = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns an item from a collection, given the key.
    ''' </summary>
    ''' <exception cref="KeyNotFoundException">When key is not found on TryGetValue.</exception>
    Public ReadOnly Property ItemByKey(ByVal key As KeyT) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).ItemByKey
        Get
            ' The cast selects ItemByKey on the wrapped collection's read-only keyed interface; a
            ' missing key is handled there.
            Return CType(_guts, IReadOnlyKeyedCollection(Of KeyT, T)).ItemByKey(key)
        End Get
    End Property


    ''' <summary>
    ''' Moves the item at <paramref name="fromIndex" /> to <paramref name="toIndex" />.
    ''' </summary>
    Public Sub Move(ByVal fromIndex As Integer, ByVal toIndex As Integer) Implements IKeyedCollection(Of KeyT, T).Move
        ' Both indexes are interpreted by the wrapped collection.
        _guts.Move(fromIndex, toIndex)
    End Sub


    ''' <summary>
    ''' Returns the key of an item within the list.
    ''' </summary>
    ''' <remarks>
    ''' This method is used internally, but is public so that users may search the
    ''' list for key values which may be not have any meaning outside of the list.
    ''' </remarks>
    Public Function GetKeyForItem(ByVal item As T) As KeyT Implements IReadOnlyKeyedCollection(Of KeyT, T).GetKeyForItem
        Return _guts.GetKeyForItem(item)
    End Function


    ''' <summary>
    ''' These private members implement the key and index Item properties of the keyed interfaces;
    ''' callers holding the class type use ItemByKey and the default Item instead.
    ''' </summary>
    Private Overloads ReadOnly Property ReadOnlyItem(ByVal key As KeyT) As T Implements IKeyedCollection(Of KeyT, T).Item, IReadOnlyKeyedCollection(Of KeyT, T).Item
        Get
            Return _guts(key)
        End Get
    End Property

    Private Overloads ReadOnly Property ReadOnlyItem(ByVal index As Integer) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).Item
        Get
            Return _guts(index)
        End Get
    End Property

    ''' <summary>
    ''' Typed reference to the same collection given to the base, needed for the keyed members.
    ''' </summary>
    Private _guts As Common.Collections.IKeyedCollection(Of KeyT, T)
End Class
