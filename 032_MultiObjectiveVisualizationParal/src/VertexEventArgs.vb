''' <summary>
''' Event arguments for a single vertex of a line: both classes add the vertex index to their line
''' argument base class, and the second adds it to the cancelable line arguments.
''' </summary>
Public Class VertexEventArgs
  Inherits LineEventArgs

  Private _Vertex As Integer
  Public ReadOnly Property Vertex As Integer
    Get
      Return _Vertex
    End Get
  End Property

  Friend Sub New(lineIndex As Integer, vertexIndex As Integer)
    MyBase.New(lineIndex)
    _Vertex = vertexIndex
  End Sub
End Class

Public Class VertexCancelEventArgs
  Inherits LineCancelEventArgs

  Private _Vertex As Integer
  Public ReadOnly Property Vertex As Integer
    Get
      Return _Vertex
    End Get
  End Property

  Friend Sub New(lineIndex As Integer, vertexIndex As Integer)
    MyBase.New(lineIndex)
    _Vertex = vertexIndex
  End Sub
End Class
