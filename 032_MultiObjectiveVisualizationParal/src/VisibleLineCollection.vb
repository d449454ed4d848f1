''' <summary>
''' Keeps the control's visible lines in a keyed collection that uses each line as its own key, so a
''' line appears at most once and lookups are by key. The public Add, Remove, Clear and Reset leave
''' the store alone and call the owning control's OnMakeLineVisible, OnMakeLineInvisible,
''' OnClearVisible and OnResetVisible. The Friend Simple members change the store directly.
''' SimpleInsertAllWanted adds each line whose WantVisible is True, in the source order. Reads go
''' straight to the store.
''' </summary>
Public Class VisibleLineCollection
  Implements IEnumerable(Of Line)

  Private ReadOnly _guts As ObjectModel.KeyedCollection(Of Line, Line)
  Private _Owner As ParallelCoordinateControl
  Private ReadOnly Property Owner As ParallelCoordinateControl
    Get
      Return _Owner
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator(Of Line) Implements IEnumerable(Of Line).GetEnumerator
    Return _guts.GetEnumerator()
  End Function

  Default Public ReadOnly Property Item(index As Integer) As Line
    Get
      Return _guts(index)
    End Get
  End Property

  Public ReadOnly Property Count As Integer
    Get
      Return _guts.Count
    End Get
  End Property

  Public Sub Clear()
    Owner.OnClearVisible()
  End Sub

  Public Sub Reset()
    Owner.OnResetVisible()
  End Sub

  Public Sub Add(l As Line)
    Owner.OnMakeLineVisible(l)
  End Sub

  Public Function Contains(l As Line) As Boolean
    Return _guts.Contains(l)
  End Function

  Public Sub Remove(l As Line)
    Owner.OnMakeLineInvisible(l)
  End Sub

  Friend Sub SimpleInsert(l As Line)
    _guts.Add(l)
  End Sub

  Friend Function SimpleRemove(l As Line) As Boolean
    Return _guts.Remove(l)
  End Function

  Friend Sub SimpleClear()
    _guts.Clear()
  End Sub

  Friend Sub SimpleInsertAllWanted([from] As IEnumerable(Of Line))
    For Each l As Line In [from]
      If l.WantVisible Then
        _guts.Add(l)
      End If
    Next
  End Sub

  Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return GetEnumerator()
  End Function

  Friend Sub New(pcc As ParallelCoordinateControl)
    _Owner = pcc
    _guts = New InnerCol()
  End Sub

  Private Class InnerCol
    Inherits ObjectModel.KeyedCollection(Of Line, Line)

    Protected Overrides Function GetKeyForItem(item As Line) As Line
      Return item
    End Function
  End Class
End Class
