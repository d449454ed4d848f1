''' <summary>
''' Names one response an evaluator is asked to compute and the kinds of value wanted for it: a
''' single value, values accumulated over the time frame, and values for each period. Maps share
''' these objects rather than cloning them, so they are read-only once built.
''' </summary>
<Serializable()> _
Public Class RequestedResponse

    Private ReadOnly _name As String
    Private ReadOnly _useSingle As Boolean
    Private ReadOnly _useCumulative As Boolean
    Private ReadOnly _usePeriod As Boolean

    ' Purpose: the name of the response function, which the evaluator's Response must carry back
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    ' Purpose: whether a single value is wanted for the response
    Public ReadOnly Property UseSingleValueResponse() As Boolean
        Get
            Return _useSingle
        End Get
    End Property

    ' Purpose: whether cumulative values, one for each period, are wanted for the response
    Public ReadOnly Property UseCumulativeResponses() As Boolean
        Get
            Return _useCumulative
        End Get
    End Property

    ' Purpose: whether a value for each period is wanted for the response
    Public ReadOnly Property UsePeriodResponses() As Boolean
        Get
            Return _usePeriod
        End Get
    End Property

    Public Sub New(ByVal name As String, ByVal useSingleValue As Boolean, ByVal useCumulative As Boolean, ByVal usePeriod As Boolean)
        _name = name
        _useSingle = useSingleValue
        _useCumulative = useCumulative
        _usePeriod = usePeriod
    End Sub
End Class
