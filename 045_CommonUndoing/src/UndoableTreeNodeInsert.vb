''' <summary>
''' Records inserting ChildNode under ParentNode at Index. Redo inserts it there and Undo removes
''' the child at that position. Both go through one helper that verifies the action, runs the change
''' and compares the parent's child count.
''' </summary>
Public Class UndoableTreeNodeInsert(Of T)
  Inherits UndoableTreeNodeOperation(Of T)

  Public Overrides Function Redo() As Boolean
    Return [Do](IUndoable.Action.Redo, AddressOf OnSuccessfulRedo, _
      Sub() VerifyCanRedo(), Sub() ParentNode.Insert(Index, ChildNode))
  End Function

  Public Overrides Function Undo() As Boolean
    Return [Do](IUndoable.Action.Undo, AddressOf OnSuccessfulUndo, _
      Sub() VerifyCanUndo(), Sub() ParentNode.RemoveAt(Index))
  End Function

  Private Function [Do](act As IUndoable.Action, succFunc As Func(Of Boolean), verifyFunc As Action, doSub As Action) As Boolean
    ' When the action is disabled, the change is skipped and only the success callback decides the
    ' result.
    If Disabled(act) Then
      Return succFunc()
    Else
      verifyFunc()
      ' Example: a parent with 3 children that ignores the insert still has 3 afterwards, so the
      ' result is False without calling succFunc.
      Dim prevCount As Integer = ParentNode.Count
      doSub()
      ' Success is judged only by the parent's child count having changed after doSub.
      Return prevCount <> ParentNode.Count AndAlso succFunc()
    End If
  End Function

#Region " Constructors "

  Sub New(ByVal prntNode As Collections.ITreeNode(Of T), _
    ByVal chldNode As Collections.ITreeNode(Of T), _
    ByVal index As Integer, Optional ByVal desc As String = "")
    MyBase.New(prntNode, chldNode, index, desc)
  End Sub

#End Region

End Class
