''' <summary>
''' Adds no members to ControllerStatistics; each constructor passes straight to the base one for
''' default creation, copying or deserialization.
''' </summary>
<Serializable>
Public Class GridTiedControllerStatistics
    Inherits ControllerStatistics

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal copy As GridTiedControllerStatistics)
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' Deserialization constructor; it hands the stored state to the base class to rebuild.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class
