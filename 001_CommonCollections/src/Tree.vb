''' <summary>
''' Root-level TreeNode: new trees start without a parent, and Clone returns a Tree copy rather than
''' a plain TreeNode.
''' </summary>
<Serializable()> Public Class Tree(Of T)

    Inherits TreeNode(Of T)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal topValue As T)
        MyBase.New(topValue, Nothing)
    End Sub
    Public Sub New(ByVal copy As Tree(Of T))
        MyBase.New(copy)
    End Sub

    Public Overrides Function Clone() As ITreeNode(Of T)
        Return New Tree(Of T)(Me)
    End Function

End Class
