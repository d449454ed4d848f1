''' <summary>
''' Abstract statistics base for controllers that adds no state; its three constructors only pass
''' default, copy and serialization construction to Statistics.
''' </summary>
<Serializable> _
Public MustInherit Class ControllerStatistics : Inherits Statistics

#Region "Serialization"

    Public Sub New()
    End Sub

    Public Sub New(ByVal copy As ControllerStatistics)
        MyBase.New(copy)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class
