''' <summary>
''' Mirror of the list insert: Redo removes the element at Index and Undo reinserts Item there. Each
''' succeeds only when the list's count moved in the expected direction.
''' </summary>
Public Class UndoableListRemove(Of T)
  Inherits UndoableListItemOperation(Of T)

#Region " Constructors "

  Sub New(list As IList(Of T), item As T, index As Integer, Optional desc As String = "")
    MyBase.New(list, item, index, desc)
  End Sub

#End Region

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Dim previousCount As Integer = List.Count
      ' Removes by position without comparing the removed element to Item; Undo always restores
      ' the stored Item.
      List.RemoveAt(Index)
      Return previousCount > List.Count AndAlso OnSuccessfulRedo()
    End If
  End Function

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo()
    Else
      VerifyCanUndo()
      Dim previousCount As Integer = List.Count
      List.Insert(Index, Item)
      Return previousCount < List.Count AndAlso OnSuccessfulUndo()
    End If
  End Function

#End Region

End Class
