''' <summary>
''' Axis event data that adds a ViewChanged flag to the inherited axis index. Both values are fixed
''' by the assembly-only constructor.
''' </summary>
Public Class AxisFilterEventArgs
    Inherits AxisEventArgs


    Private _ViewChanged As Boolean
    Public ReadOnly Property ViewChanged() As Boolean
        Get
            Return _ViewChanged
        End Get
    End Property

    Friend Sub New(ByVal index As Integer, ByVal viewChanged As Boolean)
        MyBase.New(index)
        _ViewChanged = viewChanged
    End Sub
End Class
