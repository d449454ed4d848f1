Imports Common.Collections

Public Class ObservableTree(Of T)
    Inherits ObservableTreeNode(Of T)

    ''' <summary>
    ''' Builds the copy through this class's copy constructor, so the clone is an
    ''' ObservableTree, not a plain ObservableTreeNode.
    ''' </summary>
    Public Overrides Function Clone() As ITreeNode(Of T)
        Return New ObservableTree(Of T)(Me)
    End Function

    ''' <summary>Used for creating the initial tree.</summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal topValue As T)
        MyBase.New(topValue, Nothing)
    End Sub
    ''' <summary>Used to create a copy.</summary>
    ''' <remarks>Makes sure a proper tree structure is made if ObservableTreeNode(Of T) is inherited.</remarks>
    Public Sub New(ByVal copy As ObservableTree(Of T))
        ' The base copy constructor builds the copied structure.
        MyBase.New(copy)
    End Sub
End Class
