''' <summary>
''' Event data for a caption change, carrying the axis index and the caption before and after the
''' change. All three are fixed at construction inside the assembly and exposed read-only to
''' handlers.
''' </summary>
Public Class ChangedCaptionEventArgs
    Inherits EventArgs
    Private _Axis As Integer
    Private _OldCaption As String
    Private _NewCaption As String

    Public ReadOnly Property Axis() As Integer
        Get
            Return _Axis
        End Get
    End Property
    Public ReadOnly Property OldCaption() As String
        Get
            Return _OldCaption
        End Get
    End Property
    Public ReadOnly Property NewCaption() As String
        Get
            Return _NewCaption
        End Get
    End Property
    Friend Sub New(ByVal index As Integer, ByVal oldCaption As String, ByVal newCaption As String)
        _Axis = index
        _OldCaption = oldCaption
        _NewCaption = newCaption
    End Sub
End Class
