Imports Northwoods.Go

''' <summary>
''' Node that represents a Mission node as a car in a Train system
''' </summary>
''' 
Public Class MissionNode
  Inherits MissionDiagramNodeBase

  ''' <summary>
  ''' TreeNode is Nothing here, so the base DeleteEntity, which reads the node's ParentNode, must
  ''' not run. This override deletes nothing.
  ''' </summary>
  Public Overrides Sub DeleteEntity(ByVal undos As Common.Undoing.IUndoPack)
    ' There is no ManagedUnit to delete.  For the moment, we just ignore this, but in the future, 
    '   this may be used to delete every child entity in the Mission.
  End Sub

  Public Overrides ReadOnly Property TreeNode As Common.Collections.ITreeNode(Of Object)
    Get
      Return Nothing
    End Get
  End Property

  Public Sub New(ByVal onView As GoView)
    MyBase.New(onView)

    Initialize()
  End Sub

End Class
