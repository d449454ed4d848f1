Imports Common.Util
Imports Common.Units.Managed
Imports Common.DataStructures

' <summary>
' Defines the behavior of a set of statistics which composite the 
' consumption of watts of a given load tier.
' </summary>
Public Interface IDemandStatistics
    Inherits IStatistics

#Region " PROPERTIES "

    ''' <summary>
    ''' Tiers are identified by String, the same type taken by every tier parameter below.
    ''' </summary>
    ReadOnly Property DemandTiers As System.Collections.Generic.IEnumerable(Of String)

#End Region

#Region " METHODS "

    ''' <summary>
    ''' Takes min, max, sum and count rather than a mean, so a mean is sum / count, for example
    ''' 30 / 3 = 10. A count of zero leaves the mean undefined.
    ''' </summary>
    Sub AddDropDataRecord(binVal As Double, min As Double, max As Double, sum As Double, count As ULong)

#Region " DEMAND VALUES "

    ''' <summary>
    ''' Each setter takes the moments for one String tier: min, max, sum, count and variance, in
    ''' that order.
    ''' </summary>
    Sub SetTotalDemandServedStatistics(tier As String, min As Double, max As Double, sum As Double, count As ULong, variance As Double)
    Sub SetTotalDemandNotServedStatistics(tier As String, min As Double, max As Double, sum As Double, count As ULong, variance As Double)
    Sub SetPostStartupDemandServedStatistics(tier As String, min As Double, max As Double, sum As Double, count As ULong, variance As Double)
    Sub SetPostStartupDemandNotServedStatistics(tier As String, min As Double, max As Double, sum As Double, count As ULong, variance As Double)
    Sub SetOutagesOnlyDemandNotServedStatistics(tier As String, min As Double, max As Double, sum As Double, count As ULong, variance As Double)

    ''' <summary>
    ''' Pairs a Double bin value with its statistics, matching the binVal passed to
    ''' AddDropDataRecord. Check HasDropData before relying on the contents.
    ''' </summary>
    ReadOnly Property GetDropData As IEnumerable(Of Pair(Of Double, MinMaxMeanStat))
    ReadOnly Property HasDropData As Boolean

    ReadOnly Property TotalDemandNotServed(tier As String) As MinMaxMeanMoment

    ' === PostStartupDemandServed ===
    ' STATISTICS describing the TOTAL POWER SERVED in FEEDERS post-startup.
    ReadOnly Property PostStartupDemandServed(tier As String) As MinMaxMeanMoment

    ' === PostStartupDemandNotServed ===
    ' STATISTICS describing the TOTAL POWER *NOT* SERVED in FEEDERS post startup.
    ReadOnly Property PostStartupDemandNotServed(tier As String) As MinMaxMeanMoment

    ' === OutagesOnlyDemandNotServed ===
    ' STATISTICS describing the TOTAL POWER *NOT* SERVED in FEEDERS post startup
    ' DURING PERIODS WHEN THE GRID IS NOT AVAILABLE FROM THE UTILITY, i.e.,
    ' also implies "!hasUtilityPower".
    ReadOnly Property OutagesOnlyDemandNotServed(tier As String) As MinMaxMeanMoment

#End Region

    ReadOnly Property TotalWaterAvailability(tier As String) As Double
    ReadOnly Property PostStartupWaterAvailability(tier As String) As Double

    ''' <summary>
    ''' Overload for a given site realization. unitSys defaults to Nothing and inHTML to True,
    ''' so the report is HTML unless told otherwise.
    ''' </summary>
    ReadOnly Property DemandReport(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
    ReadOnly Property DemandReport(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String

    Sub CopyFrom(fromStats As IDemandStatistics)

    ''' <summary>
    ''' Takes an UnreliableStatistics, not an IDemandStatistics, along with the property entry
    ''' to be filled.
    ''' </summary>
    Sub LoadDemandServicePropertyEntries(puStats As UnreliableStatistics, pe As PropertyEntry)

#End Region

    ReadOnly Property TotalDemandServed(tier As String) As MinMaxMeanMoment

End Interface
