''' <summary>
''' Keeps the control's selected lines in a keyed collection that uses each line as its own key, so
''' a line is held at most once and Contains is a key lookup. The public Add, Remove and Clear do
''' not touch the store; they call the owning control's OnSelectLine, OnDeselectLine and
''' OnClearSelection with True. The Simple members change the store directly, bypassing the control.
''' Reads by index, Count, Contains and enumeration go straight to the store.
''' </summary>
Public Class SelectedLineCollection
  Implements IEnumerable(Of Line)

  Private ReadOnly _guts As ObjectModel.KeyedCollection(Of Line, Line)
  Private _Owner As ParallelCoordinateControl
  Public ReadOnly Property Owner As ParallelCoordinateControl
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
    Owner.OnClearSelection(True)
  End Sub

  Public Sub Add(l As Line)
    Owner.OnSelectLine(l, True)
  End Sub

  Public Function Contains(l As Line) As Boolean
    Return _guts.Contains(l)
  End Function

  Public Sub Remove(l As Line)
    Owner.OnDeselectLine(l, True)
  End Sub

  Public Sub Remove(index As Integer)
    Owner.OnDeselectLine(Me(index), True)
  End Sub

  Friend Sub SimpleInsert(l As Line)
    _guts.Add(l)
  End Sub

  Friend Function SimpleRemove(l As Line) As Boolean
    Return _guts.Remove(l)
  End Function

  Public Sub SimpleClear()
    _guts.Clear()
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
