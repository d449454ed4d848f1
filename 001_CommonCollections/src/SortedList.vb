''' <summary>
''' A Sorted List that uses the default comparer to determine the index of the element.
''' </summary>
''' <typeparam name="KeyT">The type of the key.</typeparam>
''' <typeparam name="T">The type of the object.</typeparam>
''' <remarks>Sorts the element when they are added.</remarks>
<Serializable()>
Public Class SortedList(Of KeyT, T)

    Inherits Generic.SortedList(Of KeyT, T)

    Implements IDictionary(Of KeyT, T), IReadOnlySortedDictionary(Of KeyT, T)

#Region "Explicit Interface Implementations"
    ''' <summary>
    ''' Every access builds a new wrapper around the base Keys list, so the keys come in the
    ''' order set by the key comparer.
    ''' </summary>
    Public ReadOnly Property ReadOnlyKeys As IReadOnlyList(Of KeyT) Implements IReadOnlySortedDictionary(Of KeyT, T).Keys
        Get
            Return New ListWrapper(Of KeyT)(Me.Keys)
        End Get
    End Property
    ''' <summary>
    ''' Builds a new wrapper on every access. Values are aligned by index with ReadOnlyKeys.
    ''' </summary>
    Public ReadOnly Property ReadOnlyValues As IReadOnlyList(Of T) Implements IReadOnlySortedDictionary(Of KeyT, T).Values
        Get
            Return New ListWrapper(Of T)(Me.Values)
        End Get
    End Property


    ''' <summary>
    ''' Private, so this member is reached only through the interface. The base class's public
    ''' Keys stays the one callers see on the class itself.
    ''' </summary>
    Private ReadOnly Property ReadOnlyKeysAsCollection As IReadOnlyCollection(Of KeyT) Implements IDictionary(Of KeyT, T).Keys, IReadOnlyDictionary(Of KeyT, T).Keys
        Get
            Return New ListWrapper(Of KeyT)(Me.Keys)
        End Get
    End Property
    Private ReadOnly Property ReadOnlyValuesAsCollection As IReadOnlyCollection(Of T) Implements IDictionary(Of KeyT, T).Values, IReadOnlyDictionary(Of KeyT, T).Values
        Get
            Return New ListWrapper(Of T)(Me.Values)
        End Get
    End Property


    ''' <summary>
    ''' The cast routes the call to the base list's own collection implementation rather than to
    ''' this private member.
    ''' </summary>
    Private Sub ReadOnlyCopyTo(array() As KeyValuePair(Of KeyT, T), arrayIndex As Integer) Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).CopyTo
        CType(Me, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T))).CopyTo(array, arrayIndex)
    End Sub
    Private Function ReadOnlyContains(item As KeyValuePair(Of KeyT, T)) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
        Return CType(Me, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T))).Contains(item)
    End Function
    ''' <summary>
    ''' Linear scan in key order over whole key-value pairs, so it cannot use the sorted key
    ''' lookup. It stops at the first match and returns False on an empty list.
    ''' </summary>
    Public Function Contains(item As KeyValuePair(Of KeyT, T), comparer As Generic.IEqualityComparer(Of Generic.KeyValuePair(Of KeyT, T))) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
        For Each element In Me
            If comparer.Equals(element, item) Then Return True
        Next
        Return False
    End Function

    Private Function ReadOnlyContainsKey(key As KeyT) As Boolean
        Return MyBase.ContainsKey(key)
    End Function
    ''' <summary>
    ''' Both interfaces share one implementation, which is the base class's lookup through the
    ''' key comparer.
    ''' </summary>
    Private Function ReadOnlyContainsKey2(key As KeyT) As Boolean Implements IReadOnlyDictionary(Of KeyT, T).ContainsKey, IDictionary(Of KeyT, T).ContainsKey
        Return ReadOnlyContainsKey(key)
    End Function


    ''' <summary>
    ''' Me.Count here is the base Count, because this property has a different name.
    ''' </summary>
    Private ReadOnly Property ReadOnlyCount As Integer Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Count, IDictionary(Of KeyT, T).Count
        Get
            Return Me.Count
        End Get
    End Property

    ''' <summary>
    ''' A missing key throws KeyNotFoundException from the base list.
    ''' </summary>
    Private ReadOnly Property ReadOnlyItem(key As KeyT) As T Implements IReadOnlyDictionary(Of KeyT, T).Item
        Get
            Return MyBase.Item(key)
        End Get
    End Property
    ''' <summary>
    ''' Setting a value adds the key if it is absent and replaces the value if the key is
    ''' present. Sorted order is kept either way.
    ''' </summary>
    Private Property DictionaryItem(key As KeyT) As T Implements IDictionary(Of KeyT, T).Item
        Get
            Return MyBase.Item(key)
        End Get
        Set(value As T)
            MyBase.Item(key) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False and the default of T when the key is absent.
    ''' </summary>
    Private Function ReadOnlyTryGetValue(key As KeyT, ByRef value As T) As Boolean
        Return MyBase.TryGetValue(key, value)
    End Function
    Private Function ReadOnlyTryGetValue2(key As KeyT, ByRef value As T) As Boolean Implements IReadOnlyDictionary(Of KeyT, T).TryGetValue, IDictionary(Of KeyT, T).TryGetValue
        Return Me.ReadOnlyTryGetValue(key, value)
    End Function

#End Region
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(copy As Generic.IDictionary(Of KeyT, T))
        MyBase.New(copy)
    End Sub
    Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T))
        ' Capacity is reserved for all entries up front. Each Add then inserts at its sorted
        ' position, so the source order does not matter.
        MyBase.New(copy.Count)
        For Each item As KeyValuePair(Of KeyT, T) In copy
            MyBase.Add(item.Key, item.Value)
        Next
    End Sub
    ''' <summary>
    ''' Creates a new instance of the <see cref="SortedList(Of KeyT, T)"/>.
    ''' </summary>
    ''' <param name="comparer">The comparer that is used to compare the keys.</param>
    Public Sub New(comparer As Generic.IComparer(Of KeyT))
        MyBase.New(comparer)
    End Sub

    Public Sub New(initCap As Integer)
        MyBase.New(initCap)
    End Sub

    ''' <summary>
    ''' Creates a copy of the given dictionary.
    ''' </summary>
    ''' <param name="copy">The dictionary to copy.</param>
    ''' <param name="comparer">The comparer that is used to compare the keys.</param>
    ''' <remarks>The keys of the dictionary will be kept sorted.</remarks>
    Public Sub New(copy As Generic.IDictionary(Of KeyT, T), comparer As Generic.IComparer(Of KeyT))
        MyBase.New(copy, comparer)
    End Sub
    ''' <summary>
    ''' Creates a copy of the given dictionary.
    ''' </summary>
    ''' <param name="copy">The dictionary to copy.</param>
    ''' <param name="comparer">The comparer that is used to compare the keys.</param>
    ''' <remarks>The keys of the dictionary will be kept sorted.</remarks>
    Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T), comparer As Generic.IComparer(Of KeyT))
        ' A duplicate key under this comparer makes Add throw and stops the copy.
        MyBase.New(copy.Count, comparer)
        For Each item As KeyValuePair(Of KeyT, T) In copy
            MyBase.Add(item.Key, item.Value)
        Next
    End Sub

    Public Sub New(initCap As Integer, comparer As Generic.IComparer(Of KeyT))
        MyBase.New(initCap, comparer)
    End Sub
#Region "Serialization"
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New()
    End Sub
#End Region
End Class
