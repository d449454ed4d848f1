''' <summary>
''' The statistics gathered for one failure mode of an unreliable item during simulation: the
''' operational time between failures of the mode and the downtime the mode caused.
''' </summary>
<Serializable>
Public Class FailureModeStatistics

    ''' <summary>Statistics of the operational time between two failures of this mode.</summary>
    Public ReadOnly Property OperationalDuration As MinMaxMeanStat

    ''' <summary>Statistics of the downtime caused by each failure of this mode.</summary>
    Public ReadOnly Property OutageDuration As MinMaxMeanStat

    Public Sub New()
        Me.New(New MinMaxMeanStat(0, 0, 0, 0), New MinMaxMeanStat(0, 0, 0, 0))
    End Sub

    Public Sub New(operationalDuration As MinMaxMeanStat, outageDuration As MinMaxMeanStat)
        Me.OperationalDuration = operationalDuration
        Me.OutageDuration = outageDuration
    End Sub

    ''' <summary>
    ''' Copy constructor; the copy holds its own statistics objects.
    ''' </summary>
    Public Sub New(copy As FailureModeStatistics)
        Me.New(New MinMaxMeanStat(copy.OperationalDuration), New MinMaxMeanStat(copy.OutageDuration))
    End Sub

End Class
