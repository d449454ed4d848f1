''' <summary>
''' A set of statistics for a generator that consumes a resource.
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public MustInherit Class ResourcedGeneratorStatistics
    Inherits GeneratorStatistics

    ''' <summary>
    ''' Adds no fields. Every constructor only forwards, so copy and deserialization behaviour comes
    ''' from GeneratorStatistics.
    ''' </summary>
    Public Sub New(incUsableHeat As Boolean, incOverallEff As Boolean)
        MyBase.New(incUsableHeat, incOverallEff)
    End Sub

    Public Sub New(copy As ResourcedGeneratorStatistics)
        MyBase.New(copy)
    End Sub

    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub


End Class
