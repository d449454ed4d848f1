Imports Common.Collections


''' <summary>
''' Records sorting an ISortable list with NewComparer so that the sort can be reverted. The
''' constructor captures the list's current comparer; if there is none, it builds a
''' SpecificOrderComparer from the list instead. Undo sorts with that captured comparer and, for a
''' list that had no comparer, follows with Sort(Nothing).
''' </summary>
Public Class UndoableSort(Of T)
  Inherits BasicUndoableImpl

#Region " Properties "

  Private _prevCompare As IComparer(Of T)

  Public Property NewComparer As IComparer(Of T) = Nothing

#End Region

#Region " Undo/Redo "

  Private _list As ISortable(Of T)
  ''' <summary>
  ''' False marks a list that had no comparer when this operation was built.
  ''' </summary>
  Private _wasSorted As Boolean = True

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      ' With no NewComparer, Redo leaves the list as it is yet still reports success.
      If NewComparer IsNot Nothing Then
        _list.Sort(NewComparer)
      End If
      Return OnSuccessfulRedo()
    End If
  End Function

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo()
    Else
      VerifyCanUndo()
      _list.Sort(_prevCompare)
      If Not _wasSorted Then
        _list.Sort(Nothing)
      End If
      Return OnSuccessfulUndo()
    End If
  End Function

#End Region

#Region " Constructors "

  Sub New(l As ISortable(Of T), Optional desc As String = "")
    MyBase.New(desc)
    _list = l
    _prevCompare = _list.Comparer
    If _prevCompare Is Nothing Then
      _wasSorted = False
      _prevCompare = New SpecificOrderComparer(Of T)(l)
    End If
  End Sub

#End Region

End Class
