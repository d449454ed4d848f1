''' <summary>
''' Views a list of TrueT as a list of its base type BaseT. Reads, removals and Clear are allowed,
''' while Add, Insert and the Item setter throw NotSupportedException. Reads go through
''' ListBaseView. The removing members use the _guts field declared here, which the constructor sets
''' to the same list, so a removal changes the wrapped list for every holder of it.
''' </summary>
Public Class ListBaseViewWithRemove(Of TrueT As BaseT, BaseT)
  Inherits ListBaseView(Of TrueT, BaseT)
  Implements IList(Of BaseT)

  Public Shadows ReadOnly Property Count() As Integer _
  Implements System.Collections.Generic.ICollection(Of BaseT).Count, ICollection(Of BaseT).Count, IReadOnlyList(Of BaseT).Count
    Get
      Return MyBase.Count
    End Get
  End Property

  Public Shadows Property Item(ByVal index As Integer) As BaseT _
  Implements System.Collections.Generic.IList(Of BaseT).Item, IList(Of BaseT).Item, IReadOnlyList(Of BaseT).Item
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal value As BaseT)
      Throw New NotSupportedException( _
        "Cannot add or replace items in a list base view (with remove).")
    End Set
  End Property

  Public Overloads Function IndexOf(ByVal item As BaseT) As Integer Implements IList(Of BaseT).IndexOf, System.Collections.Generic.IList(Of BaseT).IndexOf
    Return MyBase.IndexOf(item)
  End Function

  Public Shadows ReadOnly Property IsReadOnly() As Boolean Implements IList(Of BaseT).IsReadOnly
    Get
      ' Reports the wrapped list's flag, so it can be False even though additions through this
      ' view always throw.
      Return _guts.IsReadOnly
    End Get
  End Property

  Public Overloads Function Contains( _
    ByVal item As BaseT) As Boolean _
  Implements ICollection(Of BaseT).Contains, System.Collections.Generic.ICollection(Of BaseT).Contains
    Return MyBase.Contains(item)
  End Function

  Public Shadows Function Remove(ByVal item As BaseT) As Boolean Implements IList(Of BaseT).Remove
    ' The DirectCast throws InvalidCastException for a non-Nothing item that is not a TrueT; a
    ' Nothing item passes the cast.
    Return _guts.Remove(DirectCast(item, TrueT))
  End Function

  Public Shadows Sub RemoveAt(ByVal index As Integer) Implements IList(Of BaseT).RemoveAt
    _guts.RemoveAt(index)
  End Sub

  Public Shadows Sub Clear() Implements IList(Of BaseT).Clear
    ' Empties the wrapped list itself, not just this view.
    _guts.Clear()
  End Sub

  Public Overloads Sub Insert(ByVal index As Integer, ByVal item As BaseT) Implements IList(Of BaseT).Insert
    Throw New NotSupportedException( _
      "Cannot insert items into a list base view (with remove).")
  End Sub

  Public Overloads Sub Add(ByVal item As BaseT) Implements IList(Of BaseT).Add
    Throw New NotSupportedException( _
      "Cannot add items into a list base view (with remove).")
  End Sub

  Public Overloads Sub CopyTo(ByVal array() As BaseT, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of BaseT).CopyTo
    MyBase.CopyTo(array, arrayIndex)
  End Sub

  Public Sub New(ByVal wrapped As IList(Of TrueT))
    MyBase.New(wrapped)
    ' Assigned after the base constructor, from the same list it received.
    _guts = wrapped
  End Sub

  ''' <summary>
  ''' The wrapped list, kept typed as a writable list so removals reach it.
  ''' </summary>
  Private ReadOnly _guts As IList(Of TrueT)

End Class
