''' <summary>
''' A list removal that checks the list before changing it. Redo removes Item, found at Index or,
''' if the list has moved on, wherever it now is; when Item is already gone (the redo of the
''' removal it cascaded from took it again), Redo leaves the list as it is and succeeds. Undo puts
''' Item back at Index; when Index no longer fits, Undo fails (returns False) instead of throwing.
''' </summary>
Public Class CheckedUndoableListRemove(Of T)
  Inherits UndoableListRemove(Of T)

#Region " Undo/Redo "

  Public Overrides Function Redo() As Boolean
    If Disabled(IUndoable.Action.Redo) Then
      Return OnSuccessfulRedo()
    Else
      VerifyCanRedo()
      Dim at As Integer = Index
      If at < 0 OrElse at >= List.Count OrElse Not Object.Equals(List(at), Item) Then
        at = List.IndexOf(Item)
      End If
      If at < 0 Then Return OnSuccessfulRedo()
      Dim previousCount As Integer = List.Count
      List.RemoveAt(at)
      Return previousCount > List.Count AndAlso OnSuccessfulRedo()
    End If
  End Function

  Public Overrides Function Undo() As Boolean
    If Disabled(IUndoable.Action.Undo) Then
      Return OnSuccessfulUndo()
    Else
      VerifyCanUndo()
      If Index < 0 OrElse Index > List.Count Then Return False
      Dim previousCount As Integer = List.Count
      List.Insert(Index, Item)
      Return previousCount < List.Count AndAlso OnSuccessfulUndo()
    End If
  End Function

#End Region

#Region " Constructors "

  Sub New(list As IList(Of T), item As T, index As Integer, Optional desc As String = "")
    MyBase.New(list, item, index, desc)
  End Sub

#End Region

End Class
