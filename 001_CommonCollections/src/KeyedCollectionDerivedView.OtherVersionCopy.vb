''' <summary>Size access view on a keyed collection of items.</summary>
<Serializable()>
Public Class KeyedCollectionDerivedView(Of KeyT, BaseT, DerivedT As BaseT)
  Inherits ListDerivedView(Of BaseT, DerivedT)
  Implements IKeyedCollection(Of KeyT, DerivedT)

  ''' <summary>
  ''' Shadows the base view's field so keyed members reach the wrapped collection as
  ''' IKeyedCollection of BaseT. The constructor points both fields at the same object.
  ''' </summary>
  Protected Shadows _guts As IKeyedCollection(Of KeyT, BaseT)

#Region " Implements IKeyedCollection(Of KeyT,DerivedT) "

  Public Overloads Function Contains(ByVal item As DerivedT) _
  As Boolean Implements ICollection(Of DerivedT).Contains
    ' DerivedT widens to BaseT, so the item is passed to the wrapped collection unchanged.
    Return _guts.Contains(item)
  End Function

  Public Overloads Function Contains( _
    ByVal item As DerivedT, _
    ByVal comparer As IEqualityComparer(Of DerivedT)) _
  As Boolean Implements IKeyedCollection(Of KeyT, DerivedT).Contains, _
                        IReadOnlyCollection(Of DerivedT).Contains
    ' Uses the base view's comparer overload rather than the wrapped collection's.
    Return MyBase.Contains(item, comparer)
  End Function

  Public Shadows Function ContainsKey(ByVal key As KeyT) As Boolean _
  Implements IKeyedCollection(Of KeyT, DerivedT).ContainsKey, _
             IReadOnlyKeyedCollection(Of KeyT, DerivedT).ContainsKey
    Return _guts.ContainsKey(key)
  End Function

  Public Shadows ReadOnly Property Count() As Integer _
  Implements ICollection(Of DerivedT).Count, _
             IReadOnlyCollection(Of DerivedT).Count
    Get
      Return _guts.Count
    End Get
  End Property

  Public Overloads Function IndexOf(ByVal item As DerivedT) As Integer Implements IKeyedCollection(Of KeyT, DerivedT).IndexOf
    Return MyBase.IndexOf(item)
  End Function

  Public Overloads Function IndexOf(ByVal key As KeyT) As Integer
    ' Comparer is the shadowing property below, so keys are matched with the wrapped collection's
    ' comparer. The linear scan returns -1 when no item has the key.
    Dim keyComparer As IEqualityComparer(Of KeyT) = Comparer
    For index As Integer = 0 To Count - 1
      ' Me.Item casts each element to DerivedT.
      Dim item As DerivedT = Me.Item(index)
      Dim k As KeyT = GetKeyForItem(item)
      If keyComparer.Equals(key, k) Then Return index
    Next
    Return -1
  End Function

  Public Overloads Function IndexOf(ByVal item As DerivedT, _
    ByVal comparer As IEqualityComparer(Of DerivedT)) As Integer _
  Implements IReadOnlyList(Of DerivedT).IndexOf, _
             IKeyedCollection(Of KeyT, DerivedT).IndexOf
    ' A Nothing comparer falls back to default equality for DerivedT. A match on the first element
    ' returns 0.
    If comparer Is Nothing Then comparer = System.Collections.Generic.EqualityComparer(Of DerivedT).Default
    Dim index As Integer = 0
    For Each elem As DerivedT In Me
      If comparer.Equals(elem, item) Then Return index
      index += 1
    Next
    Return -1
  End Function

  Public Overloads Property Item(ByVal index As Integer) As DerivedT _
  Implements IList(Of DerivedT).Item, _
             IReadOnlyList(Of DerivedT).Item
    Get
      ' ListDerivedView's getter casts the wrapped element to DerivedT, so a BaseT of another type
      ' throws InvalidCastException.
      Return MyBase.Item(index)
    End Get
    Set(ByVal Value As DerivedT)
      MyBase.Item(index) = value
    End Set
  End Property

  ''' <summary>
  ''' Same access as Item, under the name the keyed interface requires.
  ''' </summary>
  Public Shadows Property ItemByIndex(ByVal index As Integer) As DerivedT _
  Implements IKeyedCollection(Of KeyT, DerivedT).ItemByIndex
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal Value As DerivedT)
      MyBase.Item(index) = value
    End Set
  End Property

  Public Sub Move(ByVal fromIndex As Integer, ByVal toIndex As Integer) Implements IKeyedCollection(Of KeyT, DerivedT).Move
    ' Move and Remove change the wrapped collection itself, so any other holder of it sees the
    ' change.
    _guts.Move(fromIndex, toIndex)
  End Sub

  Public Function Remove(ByVal key As KeyT) As Boolean Implements IKeyedCollection(Of KeyT, DerivedT).Remove
    Return _guts.Remove(key)
  End Function

  Public Shadows ReadOnly Property Comparer As IEqualityComparer(Of KeyT) _
  Implements IKeyedCollection(Of KeyT, DerivedT).Comparer, _
  IReadOnlyKeyedCollection(Of KeyT, DerivedT).Comparer
    Get
      Return _guts.Comparer
    End Get
  End Property

  Public Shadows ReadOnly Property ItemByKey(ByVal key As KeyT) As DerivedT _
  Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).Item, _
  IKeyedCollection(Of KeyT, DerivedT).Item
    Get
      ' The key is looked up among BaseT items. The DirectCast throws InvalidCastException when
      ' the found item is not a DerivedT.
      Return DirectCast(_guts.ItemByKey(key), DerivedT)
    End Get
  End Property

  Public Function TryGetItem(ByVal key As KeyT, ByRef item As DerivedT) As Boolean Implements IKeyedCollection(Of KeyT, DerivedT).TryGetItem
    ' A BaseT local is needed because a ByRef argument must match the parameter type exactly.
    Dim bitem As BaseT = Nothing
    If Not _guts.TryGetItem(key, bitem) Then
      ' Reset on a miss so the caller never keeps a stale value.
      item = Nothing
      Return False
    End If
    ' A hit whose item is not a DerivedT throws here instead of returning False.
    item = DirectCast(bitem, DerivedT)
    Return True
  End Function

  Public Function GetKeyForItem(ByVal item As DerivedT) As KeyT Implements IKeyedCollection(Of KeyT, DerivedT).GetKeyForItem
    ' DerivedT widens to BaseT, so the wrapped collection computes the key.
    Return _guts.GetKeyForItem(item)
  End Function

  ''' <summary>
  ''' This and the two properties below map the read-only interface's indexers onto ItemByKey and
  ''' ItemByIndex.
  ''' </summary>
  Private ReadOnly Property ReadOnlyItem(ByVal key As KeyT) As DerivedT Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).ItemByKey
    Get
      Return Me.ItemByKey(key)
    End Get
  End Property

  Private ReadOnly Property ReadOnlyItemAt(ByVal index As Integer) As DerivedT Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).Item
    Get
      Return Me.ItemByIndex(index)
    End Get
  End Property

  Private ReadOnly Property ReadOnlyItem_ByIndex(ByVal index As Integer) As DerivedT Implements IReadOnlyKeyedCollection(Of KeyT, DerivedT).ItemByIndex
    Get
      Return Me.ItemByIndex(index)
    End Get
  End Property

#End Region

  Public Sub New(ByVal wrapped As IKeyedCollection(Of KeyT, BaseT))
    ' ListDerivedView stores the same collection as IList of BaseT for the positional members.
    MyBase.New(wrapped)
    _guts = wrapped
  End Sub

End Class
