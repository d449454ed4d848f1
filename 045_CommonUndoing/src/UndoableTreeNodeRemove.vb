''' <summary>
''' Records removing ChildNode from ParentNode at Index. Redo removes the child at that position,
''' and Undo inserts the stored ChildNode back there, not whatever RemoveAt took out.
''' </summary>
Public Class UndoableTreeNodeRemove(Of T)
  Inherits UndoableTreeNodeOperation(Of T)

  Public Overrides Function Redo() As Boolean
    Return [Do](IUndoable.Action.Redo, AddressOf OnSuccessfulRedo, _
      Sub() VerifyCanRedo(), Sub() ParentNode.RemoveAt(Index))
  End Function

  Public Overrides Function Undo() As Boolean
    Return [Do](IUndoable.Action.Undo, AddressOf OnSuccessfulUndo, _
      Sub() VerifyCanUndo(), Sub() ParentNode.Insert(Index, ChildNode))
  End Function

  Private Function [Do](act As IUndoable.Action, succFunc As Func(Of Boolean), _
    verifyFunc As Action, doSub As Action) As Boolean
    If Disabled(act) Then
      Return succFunc()
    Else
      verifyFunc()
      Dim prevCount As Integer = ParentNode.Count
      doSub()
      ' Any change in the parent's count counts as success; the direction of the change is not
      ' checked.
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
