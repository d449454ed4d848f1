' Presents an IKeyedCollection(Of KeyT, T) through that interface plus the list and read-only list
' interfaces, forwarding nearly every call to the collection held in _guts. The public constructor
' also hands the collection to the CollectionWrapper base, so base members and these members act
' on one object. IndexOf by key is computed here: it walks positions and compares keys using the
' wrapped collection's comparer and key function.
Imports System.Runtime.Serialization

''' <summary>Wraps a KeyedCollection with filtering and conversion to
''' the T or KeyT type, as specified.</summary>
<Serializable()> _
Public Class KeyedCollectionWrapper(Of KeyT, T)
  Inherits CollectionWrapper(Of T)
  Implements IKeyedCollection(Of KeyT, T)

  ''' <summary>
  ''' Typed as IKeyedCollection so the keyed members need no cast; the base holds its own reference.
  ''' </summary>
  Private _guts As IKeyedCollection(Of KeyT, T)

#Region " Implements IKeyedCollection(Of KeyT,T) "

  Public Shadows ReadOnly Property Count() As Integer _
  Implements IKeyedCollection(Of KeyT, T).Count, _
             IReadOnlyCollection(Of T).Count
    Get
      Return _guts.Count
    End Get
  End Property

  Public Overloads Function Contains(ByVal item As T) As Boolean Implements IKeyedCollection(Of KeyT, T).Contains
    Return _guts.Contains(item)
  End Function

  Public Overloads Function Contains( _
    ByVal item As T, _
    ByVal comparer As IEqualityComparer(Of T)) _
  As Boolean Implements IKeyedCollection(Of KeyT, T).Contains, _
                        IReadOnlyCollection(Of T).Contains
    Return _guts.Contains(item, comparer)
  End Function

  Public Shadows Function ContainsKey(ByVal key As KeyT) As Boolean _
  Implements IReadOnlyKeyedCollection(Of KeyT, T).ContainsKey, _
             IKeyedCollection(Of KeyT, T).ContainsKey
    Return _guts.ContainsKey(key)
  End Function

  Public Overloads Function IndexOf(ByVal item As T) As Integer _
  Implements IKeyedCollection(Of KeyT, T).IndexOf, _
             IList(Of T).IndexOf, _
             IReadOnlyList(Of T).IndexOf
    Return _guts.IndexOf(item)
  End Function

  Public Overloads Function IndexOf(ByVal item As T, _
    ByVal comparer As IEqualityComparer(Of T)) As Integer _
  Implements IKeyedCollection(Of KeyT, T).IndexOf, _
             IReadOnlyList(Of T).IndexOf
    ' The CType selects the IReadOnlyList overload of IndexOf that takes a comparer.
    Return CType(_guts, IReadOnlyList(Of T)).IndexOf(item, comparer)
  End Function

  Public Overloads Function IndexOf(ByVal key As KeyT) As Integer
    ' A linear scan. A key matched by the item at position 1 returns 1, and no match returns -1.
    Dim keyComparer As IEqualityComparer(Of KeyT) = Comparer
    For index As Integer = 0 To Count - 1
      Dim item As T = Me.Item(index)
      Dim k As KeyT = _guts.GetKeyForItem(item)
      If keyComparer.Equals(key, k) Then Return index
    Next
    Return -1
  End Function

  Public Shadows Function Remove(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, T).Remove
    Return _guts.Remove(key)
  End Function

  Public Shadows Property Item(ByVal index As Integer) As T _
  Implements IKeyedCollection(Of KeyT, T).Item, IList(Of T).Item
    Get
      Return _guts.Item(index)
    End Get
    Set(ByVal Value As T)
      _guts.Item(index) = Value
    End Set
  End Property

  ''' <summary>
  ''' Insert and RemoveAt change the wrapped collection directly.
  ''' </summary>
  Public Sub Insert(ByVal index As Integer, ByVal item As T)
    _guts.Insert(index, item)
  End Sub

  Public Sub RemoveAt(ByVal index As Integer)
    _guts.RemoveAt(index)
  End Sub

  Public Shadows ReadOnly Property Comparer() As System.Collections.Generic.IEqualityComparer(Of KeyT) _
  Implements IKeyedCollection(Of KeyT, T).Comparer
    Get
      Return _guts.Comparer
    End Get
  End Property

  Public Function TryGetItem(ByVal key As KeyT, ByRef item As T) As Boolean Implements IKeyedCollection(Of KeyT, T).TryGetItem
    Return _guts.TryGetItem(key, item)
  End Function

  Public Shadows Property ItemByIndex(ByVal index As Integer) As T _
  Implements IKeyedCollection(Of KeyT, T).ItemByIndex
    Get
      Return _guts.ItemByIndex(index)
    End Get
    Set(ByVal value As T)
      _guts.ItemByIndex(index) = value
    End Set
  End Property

  Public Shadows ReadOnly Property ItemByKey(ByVal key As KeyT) As T _
  Implements IReadOnlyKeyedCollection(Of KeyT, T).ItemByKey
    Get
      Return _guts.ItemByKey(key)
    End Get
  End Property

  ''' <summary>
  ''' Delegates reordering entirely to the wrapped collection, so its index rules apply.
  ''' </summary>
  Public Shadows Sub Move(ByVal fromIndex As Integer, ByVal toIndex As Integer) Implements IKeyedCollection(Of KeyT, T).Move
    _guts.Move(fromIndex, toIndex)
  End Sub

  Public Function GetKeyForItem(ByVal item As T) As KeyT Implements IKeyedCollection(Of KeyT, T).GetKeyForItem
    Return _guts.GetKeyForItem(item)
  End Function

  Private ReadOnly Property ReadOnlyItem(ByVal key As KeyT) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).Item
    Get
      ' Indexes the wrapped collection through its default property, by key here and by position
      ' in the member below.
      Return _guts(key)
    End Get
  End Property

  Private ReadOnly Property ReadOnlyItem(ByVal index As Integer) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).ItemByIndex
    Get
      Return _guts(index)
    End Get
  End Property

#End Region

  Public Sub New(ByVal guts As IKeyedCollection(Of KeyT, T))
    MyBase.New(guts)
    _guts = guts
  End Sub

  Public Sub New( _
    ByVal info As SerializationInfo, _
    ByVal context As StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class
