Imports Common.Collections
Imports Common.Units.Simple

''' <summary>
''' Interface allowing multiple simulations to use the same implementation of failure duration and attribution statistic results and storage
''' </summary>
Public Interface IUnreliableStatistics
    Inherits IStatistics

    ''' <summary>
    ''' These setters take min, max, sum and count only, with no variance. They are read back as
    ''' MinMaxMeanStat.
    ''' </summary>
    Sub SetOutageDurationStatistics(min As Double, max As Double, sum As Double, count As ULong)

    Sub SetOperationalDurationStatistics(min As Double, max As Double, sum As Double, count As ULong)

    ''' <summary>
    ''' Attribution can be to a FailureMode or, in the overload below, a FragilityCurve. Both
    ''' are read back through the Guid-keyed OutageAttributions.
    ''' </summary>
    Sub SetOutageAttributionStatistics(failMode As FailureMode, min As Double, max As Double, sum As Double, count As ULong)

    Sub SetFailureModeStatistics(failMode As FailureMode, stats As FailureModeStatistics)

    Sub SetOutageAttributionStatistics(fragCurve As FragilityCurve, min As Double, max As Double, sum As Double, count As ULong)

    ReadOnly Property OutageDuration As MinMaxMeanStat
    ReadOnly Property OperationalDuration As MinMaxMeanStat

    ReadOnly Property OutageAttributions As IReadOnlyDictionary(Of Guid, MinMaxMeanStat)

    ReadOnly Property FailureModeStatistics(forMode As FailureMode) As FailureModeStatistics

    ReadOnly Property HasReliabilityFailures As Boolean

    ReadOnly Property UnreliableReport(Optional inHTML As Boolean = True) As String

    ReadOnly Property UnreliableReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String

    Overloads Sub CopyFrom(fromStats As IUnreliableStatistics)

    ''' <summary>
    ''' Entries go under "Failure Statistics" unless dtCat is given.
    ''' </summary>
    Sub LoadUnreliableStatProperties(Of FMT As FailureMode)(unrel As IUnreliable(Of FMT), spec As IUnreliable(Of FailureMode), pe As PropertyEntry, Optional dtCat As String = "Failure Statistics")

    ''' <summary>The statistics of every failure mode, keyed by the mode's GUID.</summary>
    ReadOnly Property FailureModeStatistics As IReadOnlyDictionary(Of Guid, FailureModeStatistics)
    ''' <summary>The outage durations attributed to a failure mode.</summary>
    ReadOnly Property OutageAttribution(forMode As FailureMode) As MinMaxMeanStat

End Interface
