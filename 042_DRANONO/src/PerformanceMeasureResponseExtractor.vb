''' <summary>
''' Gets the Response for the single PerformanceMeasure fixed at construction by looking that
''' measure up in whichever ResponseSet is passed in.
''' </summary>
Public Class PerformanceMeasureResponseExtractor
    Implements IResponseExtractor

    Private ReadOnly _perfMeas As PerformanceMeasure

    Public ReadOnly Property Response(from As ResponseSet) As Response Implements IResponseExtractor.Response
        Get
            Return from.Response(_perfMeas)
        End Get
    End Property

    Public Sub New(forPerfMeas As PerformanceMeasure)
        _perfMeas = forPerfMeas
    End Sub

End Class
