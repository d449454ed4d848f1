''' <summary>
''' Adds no state of its own. Its constructors only forward, so subclasses can reach the base
''' copy and deserialization paths.
''' </summary>
<Serializable> _
Public MustInherit Class CapacityLimitedUnreliableStatistics : Inherits ResourcedCapacityStatistics
    
#Region "Serialization"

    ''' <summary>
    ''' Constructs a default instance.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructs a copy.
    ''' </summary>
    Public Sub New(ByVal copy As CapacityLimitedUnreliableStatistics)
        ' Copying is done entirely by the base class.
        MyBase.New(copy)
    End Sub

    ''' <summary>
    ''' Constructs a new instance according to the specified serialization info and streaming context.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class
