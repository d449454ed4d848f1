''' <summary>
''' Event data carrying the integer index of one axis, fixed by the assembly-only constructor.
''' </summary>
Public Class AxisEventArgs
    Inherits System.EventArgs

    Private _Axis As Integer
    Public ReadOnly Property Axis() As Integer
        Get
            Return _Axis
        End Get
    End Property

    Friend Sub New(ByVal index As Integer)
        _Axis = index
    End Sub
End Class
