''' <summary>
''' Carries a microgrid controller's statistics plus silent-watch time figures and a histogram of
''' silent-watch start times of day. Silent-watch time is replaced in one call, not accumulated.
''' </summary>
<Serializable>
Public Class PRIDAVIKMicrogridControllerStatistics
    Inherits MicrogridControllerStatistics

    Sub New()
        MyBase.New()
    End Sub
    Sub New(copy As PRIDAVIKMicrogridControllerStatistics)
        MyBase.New(copy)
        ' New instances are built from the source's fields rather than reusing its references.
        _silentWatchTime = New MinMaxSumVariance(copy._silentWatchTime)
        _SilentWatchStartTimeOfDayHist = New HistogramStat(copy._SilentWatchStartTimeOfDayHist)
    End Sub

    ''' <summary>
    ''' Starts at all zeros, so SilentWatchTime reads empty until the setter runs.
    ''' </summary>
    Private _silentWatchTime As New MinMaxSumVariance(0, 0, 0, 0, 0, 0)
    Private _SilentWatchStartTimeOfDayHist As New HistogramStat
    ReadOnly Property SilentWatchStartTimeOfDayHist As HistogramStat
        Get
            Return _SilentWatchStartTimeOfDayHist
        End Get
    End Property

    Public Sub SetSilentWatchTimeStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _silentWatchTime = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    ReadOnly Property SilentWatchTime As MinMaxSumVariance
        Get
            Return _silentWatchTime
        End Get
    End Property

End Class
