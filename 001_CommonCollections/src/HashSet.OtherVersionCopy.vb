Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' The HashSet class implements the ISet interface.
''' </summary>
<Serializable>
Public Class HashSet(Of T)
  Inherits System.Collections.Generic.HashSet(Of T)
  Implements ISet(Of T)
  Implements System.Collections.ICollection

  Public Overridable Function IsEmpty() As Boolean
    Return (Me.Count = 0)
  End Function

  '//explicit non-generic implmentations
  Private ReadOnly Property ICollection_IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
    Get
      ' Reports the set as not synchronized; callers must lock on SyncRoot themselves.
      Return False
    End Get
  End Property

  Private ReadOnly Property ICollection_SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
    Get
      ' SyncRoot is the set itself, so locking only protects it if every user locks on this same
      ' object.
      Return Me
    End Get
  End Property

  Private ReadOnly Property ICollection_IsReadOnly As Boolean Implements System.Collections.Generic.ICollection(Of T).IsReadOnly
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' SetValue throws if the array's element type cannot hold T. With too little room it throws
  ''' partway, after earlier slots are already written.
  ''' </summary>
  Private Sub ICollection_CopyTo(array As Array, arrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
    For Each item As T In Me
      array.SetValue(item, arrayIndex)
      arrayIndex += 1
    Next item
  End Sub

  Private Sub IReadOnlyCollection_CopyTo(array() As T, arrayIndex As Integer) Implements IReadOnlyCollection(Of T).CopyTo
    For Each item As T In Me
      ' Throws IndexOutOfRangeException once arrayIndex passes the array's end, leaving the
      ' earlier slots filled.
      array(arrayIndex) = item
      arrayIndex += 1
    Next item
  End Sub

  Private Function MiscInterfaceContains(item As T) As Boolean
    Return (MyBase.Contains(item))
  End Function

  Private Function ICollection_Contains(item As T) As Boolean Implements ICollection(Of T).Contains,
                                                                         IReadOnlyCollection(Of T).Contains
    Return (MiscInterfaceContains(item))
  End Function

  Private Function IReadOnlyCollection_Contains(item As T, comparer As IEqualityComparer(Of T)) As Boolean Implements IReadOnlyCollection(Of T).Contains
    ' A linear O(n) scan with the given comparer instead of the set's own. Enumerable.Contains
    ' uses the default comparer when this is Nothing.
    Return Enumerable.Contains(Of T)(Me, item, comparer)
  End Function

  Private ReadOnly Property MiscInterfaceCount As Integer Implements System.Collections.ICollection.Count, IReadOnlyCollection(Of T).Count
    Get
      Return Count()
    End Get
  End Property

  '//just delegate some constructors to the base class
  Public Sub New()
    MyBase.New()
  End Sub
  ''' <summary>
  ''' Constructs a new HashSet that is a copy of another collection.
  ''' </summary>
  Public Sub New(copy As IEnumerable(Of T))
    MyBase.New(copy)
  End Sub
  ''' <summary>
  ''' Constructs a new HashSet that is a copy of another HashSet.
  ''' </summary>
  Public Sub New(copy As HashSet(Of T))
    ' The copy uses the same comparer as the set being copied.
    MyBase.New(copy, If(copy Is Nothing, Nothing, copy.Comparer))
  End Sub
  ''' <summary>
  ''' constructs a new HashSet with the given comparer.
  ''' </summary>
  Public Sub New(comparer As IEqualityComparer(Of T))
    MyBase.New(comparer)
  End Sub
  ''' <summary>
  ''' Constructs a new HashSet that is a copy of another collection, using the given comparer.
  ''' </summary>
  Public Sub New(copy As IEnumerable(Of T), comparer As IEqualityComparer(Of T))
    MyBase.New(copy, comparer)
  End Sub
  ''' <summary>
  ''' Constructs a HashSet with a initial capacity of at least initCap. The actual value of the HashSet's capacity is implementation-specific.
  ''' </summary>
  Public Sub New(initCap As Integer)
    MyBase.New(initCap)
  End Sub
  ''' <summary>
  ''' Constructs a HashSet with a initial capacity of at least initCap, using the given comparer. The actual value of the HashSet's capacity is implementation-specific.
  ''' </summary>
  Public Sub New(initCap As Integer, comparer As IEqualityComparer(Of T))
    MyBase.New(initCap, comparer)
  End Sub

End Class
