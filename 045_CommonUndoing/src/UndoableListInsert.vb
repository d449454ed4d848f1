''' <summary>
''' Records inserting Item into List at Index. Redo inserts it at that position and Undo removes
''' whatever sits there, and each runs its verify step unless that action is disabled.
''' </summary>
Public Class UndoableListInsert(Of T)
  Inherits UndoableListItemOperation(Of T)

#Region " Constructors "

  Sub New(list As IList(Of T), item As T, index As Integer, Optional desc As String = "")
    MyBase.New(list, item, index, desc)
  End Sub

#End Region

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo() ' skip this bit
    Else
      VerifyCanRedo()
      Dim prevCount As Integer = List.Count
      List.Insert(Index, Item)
      ' Success requires the count to grow; if the list ignores the insert, AndAlso skips
      ' OnSuccessfulRedo and returns False.
      Return prevCount < List.Count AndAlso OnSuccessfulRedo()
    End If
  End Function

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo() ' skip this bit
    Else
      VerifyCanUndo()
      Dim previousCount As Integer = List.Count
      ' Removes by position, not by value, so Index must still point at the inserted item when
      ' undoing.
      List.RemoveAt(Index)
      Return previousCount > List.Count AndAlso OnSuccessfulUndo()
    End If
  End Function

#End Region

End Class
