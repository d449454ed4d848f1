Imports Common.VectorReadOnlyList

''' <summary>
''' Interface allowing multiple simulations to use the same implementation of results determination and storage
''' </summary>
Public Interface ILoadedStatistics
    Inherits IStatistics

    ''' <summary>
    ''' The tier argument taken by the members below is a load tier index; this property gives
    ''' the highest one these statistics cover.
    ''' </summary>
    ReadOnly Property MaxLoadTier As Integer

    ''' <summary>
    ''' Adds count occurrences of binVal for the tier.
    ''' PostStartupPerDBTEnergyAvailabilityHistogram reads them back.
    ''' </summary>
    Sub AddPostStartupDBTEnergyAvailabilityRecord(ByVal tier As Integer, binVal As Double, count As ULong)

    ''' <summary>
    ''' Adds count occurrences of binVal for the tier. OverallPerDBTEnergyAvailabilityHistogram
    ''' reads them back.
    ''' </summary>
    Sub AddOverallDBTEnergyAvailabilityRecord(ByVal tier As Integer, binVal As Double, count As ULong)

    ''' <summary>
    ''' Adds one single-value-sized record to the overall drop statistics  - splitting the single double into its min, max and sum.
    ''' </summary>
    ''' <param name="tier">The load tier for the record</param>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="sum"></param>
    ''' <param name="count"></param>
    ''' <param name="variance"></param>
    ''' <remarks></remarks>
    Sub AddOverallDropDataRecord(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double)

    ''' <summary>
    ''' Adds one single-value-sized record to the post startup drop statistics  - splitting the single double into its min, max and sum.
    ''' </summary>
    ''' <param name="tier">The load tier for the record</param>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="sum"></param>
    ''' <param name="count"></param>
    ''' <param name="variance"></param>
    ''' <remarks></remarks>
    Sub AddPostStartupDropDataRecord(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double)

    ''' <summary>
    ''' The setters take raw moments rather than a mean, which follows as sum / count. For
    ''' example, sum 120 over count 4 gives 30.
    ''' </summary>
    Sub SetTotalLoadServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double)

    Sub SetTotalLoadNotServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double)

    Sub SetPostStartupLoadServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double)

    Sub SetPostStartupLoadNotServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double)

    Sub SetOutagesOnlyLoadNotServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double)

    ''' <summary>
    ''' Holds the moments passed to AddOverallDropDataRecord.
    ''' </summary>
    ReadOnly Property GetOverallDropData As IReadOnlyList(Of MinMaxMeanMoment)

    ''' <summary>
    ''' Holds the moments passed to AddPostStartupDropDataRecord.
    ''' </summary>
    ReadOnly Property GetPostStartupDropData As IReadOnlyList(Of MinMaxMeanMoment)

    ReadOnly Property HasDropData As Boolean

    ReadOnly Property TotalLoadNotServed(tier As Integer) As MinMaxMeanMoment

    ReadOnly Property PostStartupLoadServed(tier As Integer) As MinMaxMeanMoment

    ReadOnly Property PostStartupLoadNotServed(tier As Integer) As MinMaxMeanMoment

    ReadOnly Property OutagesOnlyLoadNotServed(tier As Integer) As MinMaxMeanMoment

    ReadOnly Property TotalEnergyAvailability(tier As Integer) As Double

    ReadOnly Property PostStartupEnergyAvailability(tier As Integer) As Double

    ''' <summary>
    ''' Both report overloads default to HTML output. The second also takes a SiteRealization.
    ''' </summary>
    ReadOnly Property LoadedReport(Optional inHTML As Boolean = True) As String

    ReadOnly Property LoadedReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String

    Sub LoadLoadServicePropertyEntries(puStats As UnreliableStatistics, pe As PropertyEntry)

    ReadOnly Property HasStatisticsForTier(tier As Integer) As Boolean

    ReadOnly Property MinNonZeroTier As Integer

    ReadOnly Property PostStartupPerDBTEnergyAvailabilityHistogram(tier As Integer) As HistogramStat

    ReadOnly Property OverallPerDBTEnergyAvailabilityHistogram(tier As Integer) As HistogramStat

    ''' <summary>
    ''' Each statistics interface declares its own CopyFrom, so a class implementing several of
    ''' them must provide every overload.
    ''' </summary>
    Overloads Sub CopyFrom(fromStats As ILoadedStatistics)

    ReadOnly Property TotalLoadServed(tier As Integer) As MinMaxMeanMoment
    ''' <summary>Totals over all tiers.</summary>
    ReadOnly Property TotalLoadServed As Double
    ReadOnly Property TotalLoadNotServed As Double
    ReadOnly Property PostStartupLoadServed As Double
    ReadOnly Property PostStartupLoadNotServed As Double
    ReadOnly Property OutagesOnlyLoadNotServed As Double

End Interface
