Imports MDT
Namespace Global.MDT
''' <summary>
''' Main class for defining a Null hazard. 
''' </summary>
Public Class NullHazard
    Inherits Hazard

    ''' <summary>
    ''' Always True, so callers test IsNull rather than checking for Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property IsNull As Boolean
        Get
            Return True
        End Get
    End Property

    Public Sub New()
        MyBase.New(String.Empty)
    End Sub

End Class

End Namespace
