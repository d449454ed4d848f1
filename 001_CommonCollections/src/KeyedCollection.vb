' Extends the framework KeyedCollection so it can be created with a key comparer, a
' dictionary-creation threshold and initial contents. It exposes keyed and indexed access through
' IKeyedCollection and the read-only keyed interfaces. Subclasses still supply GetKeyForItem,
' which every key lookup depends on. Most members forward to the framework base, while the
' comparer-taking Contains and IndexOf and the key-taking IndexOf do linear scans. Many interface
' members are mapped through private methods so the base class's own public overloads stay visible
' unchanged.
Imports System.Runtime.Serialization

''' <summary>This class is a user-creatable extension of
''' System.Collections.ObjectModel.KeyedCollection(of KeyT,T), which
''' has user-accessible GetKeyForItem and a user-accessible dictionary
''' of keyed elements. This dictionary is optional, however.</summary>
<Serializable()> _
Public MustInherit Class KeyedCollection(Of KeyT, T)
  Inherits System.Collections.ObjectModel.KeyedCollection(Of KeyT, T)
  Implements ICollection(Of T), _
             IList(Of T), _
             IKeyedCollection(Of KeyT, T)

#Region " Public Implementations "

  ''' <summary>
  ''' Shadows only to attach the interfaces; the value is the base Count.
  ''' </summary>
  Public Shadows ReadOnly Property Count() As Integer _
  Implements ICollection(Of T).Count, IKeyedCollection(Of KeyT, T).Count
    Get
      Return MyBase.Count
    End Get
  End Property

  Public Function TryGetItem( _
    ByVal key As KeyT, _
    ByRef item As T) As Boolean _
  Implements IReadOnlyKeyedCollection(Of KeyT, T).TryGetItem
    ' The framework creates its key Dictionary only once the item count passes the creation
    ' threshold, so it can be Nothing. With the default threshold 0, an empty collection has none
    ' and takes the fallback below.
    If Dictionary IsNot Nothing Then
      Return Dictionary.TryGetValue(key, item)
    Else
      ' Cleared first so a miss hands back the default of T.
      item = Nothing
      If Not ContainsKey(key) Then Return False
      item = Me.Item(key)
      Return True
    End If
  End Function

  Public Shadows Function ContainsKey(ByVal key As KeyT) As Boolean _
  Implements IReadOnlyKeyedCollection(Of KeyT, T).ContainsKey, _
             IKeyedCollection(Of KeyT, T).ContainsKey
    ' This is the framework's Contains(KeyT), a key lookup, not an item search.
    Return MyBase.Contains(key)
  End Function

  Public Shadows Function Contains( _
    ByVal item As T, _
    ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) _
  As Boolean _
  Implements IReadOnlyCollection(Of T).Contains, IKeyedCollection(Of KeyT, T).Contains
    ' A Nothing comparer means default equality for T.
    If comparer Is Nothing Then comparer = System.Collections.Generic.EqualityComparer(Of T).Default
    For Each elem As T In Me
      If comparer.Equals(elem, item) Then Return True
    Next
    Return False
  End Function

  Public Shadows Function IndexOf( _
    ByVal item As T, _
    ByVal comparer As System.Collections.Generic.IEqualityComparer(Of T)) _
  As Integer _
  Implements IReadOnlyList(Of T).IndexOf, IKeyedCollection(Of KeyT, T).IndexOf
    If comparer Is Nothing Then comparer = System.Collections.Generic.EqualityComparer(Of T).Default
    Dim index As Integer = 0
    ' Positions follow enumeration order, which is list order. A match on the third element
    ' returns 2, and no match returns -1.
    For Each elem As T In Me
      If comparer.Equals(elem, item) Then Return index
      index += 1
    Next
    Return -1
  End Function

#End Region

  ''' <summary>
  ''' Applies the key comparer to GetKeyForItem of every item in turn. It costs a full scan even
  ''' when the key dictionary exists, and returns -1 for an absent key.
  ''' </summary>
  Public Shadows Function IndexOf(ByVal key As KeyT) As Integer _
  Implements IReadOnlyKeyedCollection(Of KeyT, T).IndexOf
    Dim keyComparer As IEqualityComparer(Of KeyT) = Comparer
    For index As Integer = 0 To Count - 1
      Dim item As T = Me(index)
      Dim k As KeyT = GetKeyForItem(item)
      If keyComparer.Equals(key, k) Then Return index
    Next
    Return -1
  End Function

  ''' <summary>
  ''' One property serves IList(Of T).Item and the keyed interfaces' index access. The setter uses
  ''' the framework's replace, which also updates the key dictionary.
  ''' </summary>
  Public Property ItemByIndex(ByVal index As Integer) As T _
  Implements IList(Of T).Item, IKeyedCollection(Of KeyT, T).Item, _
             IKeyedCollection(Of KeyT, T).ItemByIndex, IReadOnlyKeyedCollection(Of KeyT, T).ItemByIndex
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal value As T)
      MyBase.Item(index) = value
    End Set
  End Property

  Public ReadOnly Property ItemByKey(ByVal key As KeyT) As T _
  Implements IKeyedCollection(Of KeyT, T).Item, _
             IReadOnlyKeyedCollection(Of KeyT, T).Item
    Get
      ' The framework indexer throws KeyNotFoundException for an absent key.
      Return MyBase.Item(key)
    End Get
  End Property

  Public Sub Move(ByVal fromIndex As Integer, _
                  ByVal toIndex As Integer) _
  Implements IKeyedCollection(Of KeyT, T).Move
    ' Equal indices would otherwise cost a pointless remove and insert.
    If fromIndex = toIndex Then Exit Sub
    Dim item As T = ItemByIndex(fromIndex)
    ' Removing first shifts later items down, so toIndex applies to the shortened list. Moving
    ' index 0 to 2 in [a,b,c,d] gives [b,c,a,d].
    RemoveAt(fromIndex)
    Insert(toIndex, item)
  End Sub


#Region " Private Implementations "

#Region "Explicit Implementations"

  ''' <summary>
  ''' Exposes the protected GetKeyForItem through the read-only interface.
  ''' </summary>
  Private Function ReadOnlyGetKeyForItem(ByVal item As T) As KeyT Implements _
    IReadOnlyKeyedCollection(Of KeyT, T).GetKeyForItem
    Return GetKeyForItem(item)
  End Function

  ''' <summary>
  ''' Removes by key through the framework and returns False when the key is absent.
  ''' </summary>
  Private Function RemoveKey(ByVal key As KeyT) As Boolean _
  Implements IKeyedCollection(Of KeyT, T).Remove
    Return MyBase.Remove(key)
  End Function

  Private Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) _
  Implements IReadOnlyCollection(Of T).CopyTo
    MyBase.CopyTo(array, arrayIndex)
  End Sub

  Private Function ReadOnlyContains(ByVal item As T) As Boolean _
  Implements ICollection(Of T).Contains, _
             IReadOnlyKeyedCollection(Of KeyT, T).Contains, _
             IKeyedCollection(Of KeyT, T).Contains
    Return MyBase.Contains(item)
  End Function

  Private ReadOnly Property ReadOnlyCount() As Integer _
    Implements System.Collections.Generic.IReadOnlyCollection(Of T).Count
    Get
      Return MyBase.Count
    End Get
  End Property

  Private Function ReadOnlyIndexOf(ByVal item As T) As Integer _
  Implements IReadOnlyList(Of T).IndexOf, IList(Of T).IndexOf, IKeyedCollection(Of KeyT, T).IndexOf
    Return MyBase.IndexOf(item)
  End Function

  Private ReadOnly Property ReadOnlyListItem(ByVal index As Integer) As T _
    Implements System.Collections.Generic.IReadOnlyList(Of T).Item
    Get
      ' Me.Item(Integer) resolves to the base positional indexer.
      Return Me.Item(index)
    End Get
  End Property

  Private ReadOnly Property ReadOnlyComparer() As IEqualityComparer(Of KeyT) Implements IReadOnlyKeyedCollection(Of KeyT, T).Comparer
    Get
      Return Comparer
    End Get
  End Property

  Private ReadOnly Property ReadOnlyKeyedCollectionItem(ByVal key As KeyT) As T Implements IReadOnlyKeyedCollection(Of KeyT, T).ItemByKey
    Get
      Return MyBase.Item(key)
    End Get
  End Property

#End Region

#End Region

  Private Property ShadowingItem(ByVal index As Integer) As T
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal value As T)
      MyBase.Item(index) = value
    End Set
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New( _
    ByVal compare As IEqualityComparer(Of KeyT), _
    Optional ByVal threshold As Integer = 0)
    ' A threshold of 0 creates the key dictionary on the first add, and -1 never creates it.
    MyBase.New(compare, threshold)
  End Sub

  Public Sub New( _
    ByVal copy As IEnumerable(Of T), _
    Optional ByVal threshold As Integer = 0)
    ' A Nothing comparer makes the base use the default key comparer.
    MyBase.New(Nothing, threshold)
    For Each item As T In copy
      ' GetKeyForItem runs here, before any subclass constructor body, so it must not rely on
      ' fields that body sets. A duplicate key in copy throws partway through the loop.
      MyBase.Add(item)
    Next
  End Sub

  Public Sub New( _
    ByVal copy As IEnumerable(Of T), _
    ByVal compare As IEqualityComparer(Of KeyT), _
    Optional ByVal threshold As Integer = 0)
    MyBase.New(compare, threshold)
    For Each item As T In copy
      MyBase.Add(item)
    Next
  End Sub

  Protected Sub New(ByVal info As SerializationInfo, _
                     ByVal context As StreamingContext)
    MyBase.New()
  End Sub

End Class
