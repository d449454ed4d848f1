''' <summary>
''' Cancelable event data carrying the integer index of one axis, set only within the assembly.
''' </summary>
Public Class AxisCancelEventArgs
    Inherits System.ComponentModel.CancelEventArgs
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
