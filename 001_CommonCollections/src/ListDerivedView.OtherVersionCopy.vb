''' <summary>Write access view on a list of objects all of a derived type,
''' behind a collection of objects all of a base type, isolating the
''' client from the implementation; allows access only to items of the
''' derived type, preventing the client from adding an object of some
''' differing derived type var that he won't be able to access through
''' us.</summary>
<Serializable()>
Public Class ListDerivedView(Of BaseT, DerivedT As BaseT)
  Inherits ReadOnlyListDerivedView(Of BaseT, DerivedT)
  Implements IList(Of DerivedT)

  ''' <summary>
  ''' Shadows the base field to keep a writable IList reference; it is the same object the base
  ''' constructor received.
  ''' </summary>
  Protected Shadows _guts As IList(Of BaseT)

#Region " Implements IList(Of DerivedT) "

  Public Overloads Function IndexOf(ByVal item As DerivedT) As Integer Implements IList(Of DerivedT).IndexOf
    ' DerivedT widens to BaseT, so the item passes straight to the wrapped list.
    Return _guts.IndexOf(item)
  End Function

  Public Overloads Property Item(ByVal index As Integer) As DerivedT Implements IList(Of DerivedT).Item, IReadOnlyList(Of DerivedT).Item
    Get
      ' Throws InvalidCastException if the element at this index is not a DerivedT.
      Return DirectCast(_guts.Item(index), DerivedT)
    End Get
    Set(value As DerivedT)
      ' The setter, Add and Insert accept only DerivedT, so writes through this view never store
      ' another derived type.
      _guts.Item(index) = value
    End Set
  End Property
  Public Overloads Sub Insert(ByVal index As Integer, ByVal item As DerivedT) Implements System.Collections.Generic.IList(Of DerivedT).Insert
    _guts.Insert(index, item)
  End Sub
  Public Overloads Sub RemoveAt(ByVal index As Integer) Implements System.Collections.Generic.IList(Of DerivedT).RemoveAt
    _guts.RemoveAt(index)
  End Sub

  Public Overloads Function Contains(ByVal item As DerivedT) As Boolean Implements ICollection(Of DerivedT).Contains
    Return DirectCast(_guts, ICollection(Of BaseT)).Contains(item)
  End Function

  Public Overloads Sub CopyTo( _
  ByVal array() As DerivedT, _
  ByVal arrayIndex As Integer) _
  Implements System.Collections.Generic.ICollection(Of DerivedT).CopyTo
    ' We cannot simply map CopyTo through to the wrapped object,
    ' because the array is of the derived type. So, we copy the
    ' objects over individually, converting each to the derived type.
    For Each baseItem As BaseT In _guts
      ' A non-DerivedT element raises InvalidCastException here. The array needs room for Count
      ' items from arrayIndex; otherwise IndexOutOfRangeException is raised midway. Either way,
      ' slots already written stay written.
      Dim derivedItem As DerivedT = DirectCast(baseItem, DerivedT)
      array(arrayIndex) = derivedItem
      arrayIndex += 1
    Next
  End Sub

  Public Overloads ReadOnly Property Count() As Integer Implements ICollection(Of DerivedT).Count, _
                                                                   IReadOnlyCollection(Of DerivedT).Count
    Get
      Return _guts.Count
    End Get
  End Property
  Public Overloads Sub Clear() Implements System.Collections.Generic.ICollection(Of DerivedT).Clear
    _guts.Clear()
  End Sub
  Public Overloads Sub Add(ByVal item As DerivedT) Implements System.Collections.Generic.ICollection(Of DerivedT).Add
    _guts.Add(item)
  End Sub
  Public Overloads ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of DerivedT).IsReadOnly, _
                                                                         IReadOnlyCollection(Of DerivedT).IsReadOnly
    Get
      Return _guts.IsReadOnly
    End Get
  End Property

  Public Overloads Function Remove(ByVal item As DerivedT) As Boolean Implements System.Collections.Generic.ICollection(Of DerivedT).Remove
    Return _guts.Remove(item)
  End Function

#End Region

  Public Sub New(ByVal wrapped As IList(Of BaseT))
    MyBase.New(wrapped)
    ' The base constructor receives the same list, so both fields refer to one object.
    _guts = wrapped
  End Sub

End Class
