''' <summary>
''' A set of statistics for automated simple controllers assigned to block loads
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class StartupControllerStatistics
    Inherits ControllerStatistics

    ''' <summary>
    ''' Adds no state of its own; copying and deserialization rest entirely on ControllerStatistics.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(copy As StartupControllerStatistics)
        MyBase.New(copy)
    End Sub
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub


End Class
