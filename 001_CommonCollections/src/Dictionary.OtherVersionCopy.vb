' Extends the framework's generic Dictionary so that it also satisfies the project's IDictionary
' and IReadOnlyDictionary interfaces, mapping each read-only member onto the inherited one. Keys
' and values for the read-only interface come back as CollectionWrapper views over the live key
' and value collections. The constructors forward to the base dictionary, deciding which comparer
' the new instance keeps.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.Serialization

''' <summary>
''' This implementation of IDictionary provides all the methods from the .NET 4.0 IDictionary interface. As such, it is mostly a wrapper around System.Collections.Generic.Dictionary.
''' </summary>
<Serializable>
Public Class Dictionary(Of KeyT, T)
  Inherits System.Collections.Generic.Dictionary(Of KeyT, T)
  Implements IDictionary(Of KeyT, T)


#Region "Backported New Methods"
  Public ReadOnly Property ReadOnlyKeys As IReadOnlyCollection(Of KeyT) Implements IReadOnlyDictionary(Of KeyT, T).Keys
    Get
      ' A new wrapper is made on each call, but it wraps the inherited Keys collection itself, so
      ' it reflects later additions and removals.
      Return New CollectionWrapper(Of KeyT)(Keys)
    End Get
  End Property

  Public ReadOnly Property ReadOnlyValues As IReadOnlyCollection(Of T) Implements IReadOnlyDictionary(Of KeyT, T).Values
    Get
      Return New CollectionWrapper(Of T)(Values)
    End Get
  End Property

  Private Sub IReadOnlyCollection_CopyTo(array() As KeyValuePair(Of KeyT, T), arrayIndex As Integer) Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).CopyTo
    '//basic implementation is fine
    DirectCast(Me, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T))).CopyTo(array, arrayIndex)
  End Sub
  Private Function IReadOnlyCollection_Contains(item As KeyValuePair(Of KeyT, T)) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
    '//basic implementation is fine
    Return DirectCast(Me, System.Collections.Generic.ICollection(Of KeyValuePair(Of KeyT, T))).Contains(item)
  End Function
  ''' <summary>
  ''' Linear scan over all pairs with the caller's comparer rather than a key lookup, so it costs
  ''' O(n). The comparer must not be Nothing, since Equals is called on it directly.
  ''' </summary>
  Public Overloads Function Contains(item As KeyValuePair(Of KeyT, T), comparer As IEqualityComparer(Of KeyValuePair(Of KeyT, T))) As Boolean Implements IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)).Contains
    For Each i In Me
      If comparer.Equals(i, item) Then
        Return True
      End If
    Next i
    Return False
  End Function

  Private Overloads Function ReadOnlyContainsKey(key As KeyT) As Boolean Implements IReadOnlyDictionary(Of KeyT, T).ContainsKey
    Return ContainsKey(key)
  End Function

  Private ReadOnly Property ReadOnlyCount As Integer Implements IReadOnlyDictionary(Of KeyT, T).Count
    Get
      Return Count
    End Get
  End Property

  Private ReadOnly Property IReadOnlyDictionary_Item(key As KeyT) As T Implements IReadOnlyDictionary(Of KeyT, T).Item
    Get
      Return Item(key)
    End Get
  End Property

  Private Overloads Function ReadOnlyTryGetValue(key As KeyT, ByRef value As T) As Boolean Implements IReadOnlyDictionary(Of KeyT, T).TryGetValue
    Return TryGetValue(key, value)
  End Function
#End Region


  '// item access
  Private Overloads Property IDictionary_Item(key As KeyT) As T Implements IDictionary(Of KeyT, T).Item
    Get
      ' Explicit implementation for the project's IDictionary. Reads and writes go straight to the
      ' inherited indexer, so reading a missing key throws KeyNotFoundException as in the base
      ' class.
      Return MyBase.Item(key)
    End Get
    Set(ByVal Value As T)
      MyBase.Item(key) = Value
    End Set
  End Property

#Region "Backported Constructors"
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(copy As IDictionary(Of KeyT, T))
    MyBase.New(copy)
  End Sub

  Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T))
    Me.New(copy, Nothing)
  End Sub

  Public Sub New(copy As System.Collections.Generic.Dictionary(Of KeyT, T))
    ' Copying from a framework Dictionary keeps its comparer, so a case-insensitive source stays
    ' case-insensitive.
    MyBase.New(copy, copy.Comparer)
  End Sub

  Public Sub New(copy As Dictionary(Of KeyT, T))
    MyBase.New(copy, copy.Comparer)
  End Sub

  Public Sub New(comparer As IEqualityComparer(Of KeyT))
    MyBase.New(comparer)
  End Sub

  Public Sub New(initCap As Integer)
    MyBase.New(initCap)
  End Sub

  Public Sub New(copy As IDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
    MyBase.New(copy, comparer)
  End Sub

  Public Sub New(copy As IReadOnlyDictionary(Of KeyT, T), comparer As IEqualityComparer(Of KeyT))
    ' The capacity is preset to the source count, and a Nothing comparer means the base default
    ' comparer. Pairs go in through Add, so two source keys that this comparer treats as equal
    ' make Add throw ArgumentException.
    MyBase.New(copy.Count, comparer)
    For Each kvp As KeyValuePair(Of KeyT, T) In copy
      Add(kvp.Key, kvp.Value)
    Next kvp
  End Sub

  Public Sub New(initCap As Integer, comparer As IEqualityComparer(Of KeyT))
    MyBase.New(initCap, comparer)
  End Sub

  '//copy constructor
  Protected Sub New(info As SerializationInfo, context As StreamingContext)
    MyBase.New(info, context)
  End Sub
#End Region

End Class
