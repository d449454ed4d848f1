Imports Common.Collections
Imports Common.Exceptions

''' <summary>
''' Shared base for the tree node insert and remove operations, holding the parent node, the child
''' node and the child position. Only the parent is validated: a null parent throws, while a null
''' child or any index is stored as given.
''' </summary>
Public MustInherit Class UndoableTreeNodeOperation(Of T)
  Inherits BasicUndoableImpl

#Region " Properties "

  Public ReadOnly Property ParentNode As Collections.ITreeNode(Of T)

  Public ReadOnly Property ChildNode As Collections.ITreeNode(Of T)

  Public ReadOnly Property Index As Integer

#End Region

#Region " Constructors "

  Sub New(ByVal prntNode As Collections.ITreeNode(Of T), _
    ByVal chldNode As Collections.ITreeNode(Of T), _
    ByVal index As Integer, Optional ByVal desc As String = "")
    MyBase.New(desc)
    _ParentNode = prntNode

    If ParentNode Is Nothing Then
      Throw New ApplicationError("An attempt was made to create " & _
        "an UndoableTreeNodeOperation object with a null parent node.")
    End If

    _ChildNode = chldNode
    _Index = index
  End Sub

#End Region

End Class
