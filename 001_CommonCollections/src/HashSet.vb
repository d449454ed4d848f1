Imports System
Imports System.Runtime.Serialization


''' <summary>
''' Represents a collection of objects that contain no duplicate elements.
''' </summary>
''' <typeparam name="T">The type of elements in the hash set.</typeparam>
<Serializable> _
Public Class HashSet(Of T)
    Implements ICollection(Of T), System.Collections.ICollection, ISerializable, IDeserializationCallback


    ''' <summary>
    ''' Items are stored as keys of a Dictionary whose values this class always sets to Nothing.
    ''' Only the keys carry meaning, so lookups use the dictionary's hashing and its comparer.
    ''' </summary>
    Public Sub New()
        _guts = New System.Collections.Generic.Dictionary(Of T, Object)
    End Sub

    Public Sub New(ByVal copy As System.Collections.Generic.IEnumerable(Of T))
        ' Sizing the dictionary from copy.Count() spares rehashing during the adds. A repeated
        ' item in copy makes Add throw ArgumentException, because this constructor does not skip
        ' duplicates.
        _guts = New System.Collections.Generic.Dictionary(Of T, Object)(copy.Count())
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal copy As HashSet(Of T))
        ' Takes the source set's comparer as well as its size, so the copy treats the same items
        ' as equal.
        _guts = New System.Collections.Generic.Dictionary(Of T, Object)(copy.Count, copy.Comparer)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T))
        _guts = New System.Collections.Generic.Dictionary(Of T, Object)(comparer)
    End Sub

    Public Sub New(ByVal copy As System.Collections.Generic.IEnumerable(Of T), ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T))
        _guts = New System.Collections.Generic.Dictionary(Of T, Object)(copy.Count(), comparer)
        For Each item As T In copy
            Add(item)
        Next item
    End Sub

    Public Sub New(ByVal initCap As Integer)
        ' initCap only presizes the dictionary; it is not a limit on the number of items.
        _guts = New System.Collections.Generic.Dictionary(Of T, Object)(initCap)
    End Sub

    Public Sub New(ByVal initCap As Integer, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T))
        _guts = New System.Collections.Generic.Dictionary(Of T, Object)(initCap, comparer)
    End Sub

    '
    ' Serialization Stuff
    '
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The backing dictionary reads itself back; OnDeserialization completes it.
        _guts = New SerializedGuts(info, context)
    End Sub

    ''' <summary>
    ''' Opens the dictionary's serialization constructor to this set.
    ''' </summary>
    <Serializable>
    Private Class SerializedGuts
        Inherits System.Collections.Generic.Dictionary(Of T, Object)
        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class


    ''' <summary>
    ''' Adds an item to the Set. 
    ''' </summary>
    ''' <param name="item">The item to add.</param>
    Public Overridable Sub Add(ByVal item As T) Implements System.Collections.Generic.ICollection(Of T).Add
        ' Dictionary.Add throws ArgumentException for an item already present and
        ' ArgumentNullException for a null item; AddIfNotPresent is the way to skip duplicates.
        _guts.Add(item, Nothing)
    End Sub


    ''' <summary>
    ''' Adds an item to the Set only if it is not already present.
    ''' </summary>
    ''' <param name="item">The item to add.</param>
    ''' <returns>True if the item was already present in the set.</returns>
    Public Overridable Function AddIfNotPresent(ByVal item As T) As Boolean
        ' Returns True when the item was already there, not when it was added. A new item costs
        ' two lookups.
        Dim found As Boolean = Contains(item)
        If Not found Then
            Add(item)
        End If
        Return found
    End Function


    ''' <summary>
    ''' Removes all items from this Set.
    ''' </summary>
    Public Overridable Sub Clear() Implements System.Collections.Generic.ICollection(Of T).Clear
        _guts.Clear()
    End Sub


    ''' <summary>
    ''' Checks for the presence of item in the set.
    ''' </summary>
    ''' <param name="item">The item to check for containment.</param>
    ''' <returns>True if the item exists in the set, false if it doesn't.</returns>
    Public Overridable Function Contains(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Contains, IReadOnlyCollection(Of T).Contains, ICollection(Of T).Contains
        Return _guts.ContainsKey(item)
    End Function


    ''' <summary>
    ''' Determines whether a value is contained in the collection, using the specified comparer.
    ''' </summary>
    ''' <returns>true if item is found in the collection; else, false.</returns>
    ''' <param name="comparer">comparer determines how item is compared with items in the set; if null, use default</param>
    ''' <remarks>This uses a linear (i.e., slow) search.</remarks>
    Public Function Contains(ByVal item As T, ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains
        ' Linear scan with the given comparer, which may differ from the set's own. An item can be
        ' found here and not by Contains(item), or the reverse.
        If comparer Is Nothing Then
            comparer = System.Collections.Generic.EqualityComparer(Of T).Default
        End If

        For Each itm As T In Me
            If comparer.Equals(itm, item) Then
                Return True
            End If
        Next itm

        Return False
    End Function


    ''' <summary>
    ''' Copies all items in this collection to an array, starting with index <paramref name="arrayIndex" />.
    ''' </summary>
    ''' <param name="array">The one-dimensional array to that is the destination for the items.</param>
    ''' <param name="arrayIndex">The first index in the array to copy an item to.</param>
    Public Overridable Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of T).CopyTo, IReadOnlyCollection(Of T).CopyTo
        ' Items come out in the dictionary's key order, which follows no sort.
        _guts.Keys.CopyTo(array, arrayIndex)
    End Sub


    ''' <summary>
    ''' Copies the elements of the set to an System.Array, starting at a specified System.Array index.
    ''' </summary>
    Public Overridable Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' The array must be a T(); any other element type throws InvalidCastException from the
        ' cast.
        _guts.Keys.CopyTo(CType(array, T()), index)
    End Sub


    ''' <summary>
    ''' Returns the number of items in the set.
    ''' </summary>
    Public Overridable ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of T).Count, System.Collections.ICollection.Count, IReadOnlyCollection(Of T).Count, ICollection(Of T).Count
        Get
            Return _guts.Count
        End Get
    End Property


    ''' <summary>
    ''' Returns whether the set is empty of items or not.  
    ''' </summary>
    Public Overridable Function IsEmpty() As Boolean
        Return Count = 0
    End Function


    ''' <summary>
    ''' Removes an item from the set.
    ''' </summary>
    ''' <returns>True if item is successfully removed; otherwise, false.</returns>
    Public Overridable Function Remove(ByVal item As T) As Boolean Implements System.Collections.Generic.ICollection(Of T).Remove
        Return _guts.Remove(item)
    End Function


    ''' <summary>
    ''' Returns an enumerator interface for the items in the set.
    ''' </summary>
    Public Overridable Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
        Return _guts.Keys.GetEnumerator()
    End Function


    ''' <summary>
    ''' Returns the EqualityComparer used for this set.
    ''' </summary>
    Public Overridable ReadOnly Property Comparer() As System.Collections.Generic.IEqualityComparer(Of T)
        Get
            Return _guts.Comparer
        End Get
    End Property


    Protected Overridable Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _guts.Keys.GetEnumerator()
    End Function


    Private ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            ' Dictionary implements IsSynchronized only through ICollection, hence the cast.
            Return CType(_guts, System.Collections.ICollection).IsSynchronized
        End Get
    End Property


    Private ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            ' Dictionary implements SyncRoot only through ICollection, hence the cast.
            Return CType(_guts, System.Collections.ICollection).SyncRoot
        End Get
    End Property


    Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' The set is serialized as its backing dictionary, which includes the comparer.
        _guts.GetObjectData(info, context)
    End Sub


    Private Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
        _guts.OnDeserialization(sender)
    End Sub


    Private ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
        Get
            ' Dictionary exposes IsReadOnly only through its ICollection(Of KeyValuePair)
            ' interface, where it is always False.
            Return CType(_guts, System.Collections.Generic.ICollection(Of System.Collections.Generic.KeyValuePair(Of T, Object))).IsReadOnly
        End Get
    End Property


    Private _guts As System.Collections.Generic.Dictionary(Of T, Object)
End Class
