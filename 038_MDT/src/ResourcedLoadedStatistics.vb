' Combines the resource statistics of its base class with the full set of load-service statistics
' by holding a LoadedStatistics instance and forwarding every ILoadedStatistics member to it.
' Per-tier records, histograms and reports are therefore all stored and produced by _lsImpl, and
' this class keeps no load data of its own. Serialization writes the base values and then lets
' _lsImpl write into the same SerializationInfo. The deserialization constructor rebuilds both
' from that same object in the same order. MergeStatValues is a shared helper that folds one
' tier's record into a per-tier list.
#Region "Option Statements"

Option Explicit On
Option Infer On
Option Strict Off
#End Region

Imports HistStat = MDT.HistogramStat

''' <summary>
''' Binary serialization goes through GetObjectData and the protected info constructor, which write
''' and read _lsImpl's values in the same SerializationInfo as the base class's.
''' </summary>
<Serializable()>
Public Class ResourcedLoadedStatistics
    Inherits ResourcedStatistics
    Implements ILoadedStatistics

    '''<summery>
    ''' this property exists as a blank instance of loaded statistics to pass into the LoadedReport method
    ''' for facilities that might not be electrically connected in a simulation.
    ''' in this case, the statistic report wouldn't be null, instead a properly formatted string with
    ''' the appropriate HTML formatting with no data would be reported.
    '''</summery>
    Public Shared ReadOnly EMPTY As New ResourcedLoadedStatistics

    ''' <summary>
    ''' Backing store for every load-service member below; the initializer gives each new instance
    ''' its own empty set, which the copy and deserialization constructors then replace.
    ''' </summary>
    Private _lsImpl As New LoadedStatistics
    ''' <summary>
    ''' Histograms are kept per load tier; tier is passed straight through, so what an unrecorded
    ''' tier returns is decided by LoadedStatistics.
    ''' </summary>
    Public ReadOnly Property PostStartupPerDBTEnergyAvailabilityHistogram(tier As Integer) As HistStat Implements ILoadedStatistics.PostStartupPerDBTEnergyAvailabilityHistogram
        Get
            Return _lsImpl.PostStartupPerDBTEnergyAvailabilityHistogram(tier)
        End Get
    End Property

    Public ReadOnly Property OverallPerDBTEnergyAvailabilityHistogram(tier As Integer) As HistogramStat Implements ILoadedStatistics.OverallPerDBTEnergyAvailabilityHistogram
        Get
            Return _lsImpl.OverallPerDBTEnergyAvailabilityHistogram(tier)
        End Get
    End Property

    ''' <summary>
    ''' Records go straight into _lsImpl; the post-startup and overall histograms are filled by
    ''' separate calls, and one does not feed the other here.
    ''' </summary>
    Public Sub AddPostStartupDBTEnergyAvailabilityRecord(tier As Integer, binVal As Double, count As ULong) Implements ILoadedStatistics.AddPostStartupDBTEnergyAvailabilityRecord
        _lsImpl.AddPostStartupDBTEnergyAvailabilityRecord(tier, binVal, count)
    End Sub

    Public Sub AddOverallDBTEnergyAvailabilityRecord(tier As Integer, binVal As Double, count As ULong) Implements ILoadedStatistics.AddOverallDBTEnergyAvailabilityRecord
        _lsImpl.AddOverallDBTEnergyAvailabilityRecord(tier, binVal, count)
    End Sub

    ''' <summary>
    ''' Setting this swaps the whole backing object, so every query, report and serialized value
    ''' afterwards comes from the assigned instance; nothing from the previous one is kept here.
    ''' </summary>
    Public Property LoadedImpl As LoadedStatistics
        Get
            Return _lsImpl
        End Get
        Set(ByVal value As LoadedStatistics)
            _lsImpl = value
        End Set
    End Property

    Public ReadOnly Property HasStatisticsForTier(tier As Integer) As Boolean Implements ILoadedStatistics.HasStatisticsForTier
        Get
            Return _lsImpl.HasStatisticsForTier(tier)
        End Get
    End Property

    ''' <summary>
    ''' Kept out of JSON output; the value is read from _lsImpl on each access.
    ''' </summary>
    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property MaxLoadTier As Integer Implements ILoadedStatistics.MaxLoadTier
        Get
            Return _lsImpl.MaxLoadTier
        End Get
    End Property

    ''' <summary>
    ''' Like the setters below, forwards all six values unchanged; how repeated calls for one tier
    ''' combine is decided by _lsImpl.
    ''' </summary>
    Public Sub AddOverallDropDataRecord(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.AddOverallDropDataRecord
        _lsImpl.AddOverallDropDataRecord(tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Adds a record of the a frequency of loads dropped during post startup
    ''' </summary>
    ''' <param name="tier"></param>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="sum"></param>
    ''' <param name="count"></param>
    ''' <param name="variance"></param>
    ''' <remarks></remarks>
    Public Sub AddPostStartupDropDataRecord(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.AddPostStartupDropDataRecord
        _lsImpl.AddPostStartupDropDataRecord(tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' The Set methods cover total, post-startup and outages-only figures per tier; each forwards
    ''' to the matching method on _lsImpl with the same arguments.
    ''' </summary>
    Public Sub SetTotalLoadServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetTotalLoadServedStatistics
        _lsImpl.SetTotalLoadServedStatistics(tier, min, max, sum, count, variance)
    End Sub

    Public Sub SetTotalLoadNotServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetTotalLoadNotServedStatistics
        _lsImpl.SetTotalLoadNotServedStatistics(tier, min, max, sum, count, variance)
    End Sub

    Public Sub SetPostStartupLoadServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetPostStartupLoadServedStatistics
        _lsImpl.SetPostStartupLoadServedStatistics(tier, min, max, sum, count, variance)
    End Sub

    Public Sub SetPostStartupLoadNotServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetPostStartupLoadNotServedStatistics
        _lsImpl.SetPostStartupLoadNotServedStatistics(tier, min, max, sum, count, variance)
    End Sub

    Public Sub SetOutagesOnlyLoadNotServedStatistics(tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ILoadedStatistics.SetOutagesOnlyLoadNotServedStatistics
        _lsImpl.SetOutagesOnlyLoadNotServedStatistics(tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' gets the drop data for the entire simulation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property GetOverallDropData As IReadOnlyList(Of MinMaxMeanMoment) Implements ILoadedStatistics.GetOverallDropData
        Get
            ' Returned as the read-only list that _lsImpl gives, not a copy made here.
            Return _lsImpl.GetOverallDropData
        End Get
    End Property

    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property GetPostStartupDropData As IReadOnlyList(Of MinMaxMeanMoment) Implements ILoadedStatistics.GetPostStartupDropData
        Get
            Return _lsImpl.GetPostStartupDropData
        End Get
    End Property


    ''' <summary>
    ''' gets a boolean indicating whether the statistics have drop (load not served) data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property HasDropData As Boolean Implements ILoadedStatistics.HasDropData
        Get
            Return _lsImpl.HasDropData
        End Get
    End Property

    ''' <summary>
    ''' The tier overload returns one tier's summary, while the parameterless overload below returns
    ''' a single Double; both are read from _lsImpl.
    ''' </summary>
    Public ReadOnly Property TotalLoadServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.TotalLoadServed
        Get
            Return _lsImpl.TotalLoadServed(tier)
        End Get
    End Property

    Public ReadOnly Property TotalLoadServed() As Double Implements ILoadedStatistics.TotalLoadServed
        Get
            Return _lsImpl.TotalLoadServed
        End Get
    End Property

    Public ReadOnly Property TotalLoadNotServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.TotalLoadNotServed
        Get
            Return _lsImpl.TotalLoadNotServed(tier)
        End Get
    End Property

    Public ReadOnly Property TotalLoadNotServed() As Double Implements ILoadedStatistics.TotalLoadNotServed
        Get
            Return _lsImpl.TotalLoadNotServed
        End Get
    End Property

    ''' <summary>
    ''' returns the stats for load served after the startup period
    ''' </summary>
    ''' <param name="tier"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PostStartupLoadServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.PostStartupLoadServed
        Get
            Return _lsImpl.PostStartupLoadServed(tier)
        End Get
    End Property

    ''' <summary>
    ''' returns the sum of the load served after the startup period on every tier
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PostStartupLoadServed() As Double Implements ILoadedStatistics.PostStartupLoadServed
        Get
            Return _lsImpl.PostStartupLoadServed
        End Get
    End Property

    ''' <summary>
    ''' returns the post startup load not served for the given load tier
    ''' </summary>
    ''' <param name="tier">The tier of load to query</param>
    ''' <returns></returns>
    Public ReadOnly Property PostStartupLoadNotServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.PostStartupLoadNotServed
        Get
            Return _lsImpl.PostStartupLoadNotServed(tier)
        End Get
    End Property

    ''' <summary>
    ''' returns the sum of the post startup LNS on all tiers
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PostStartupLoadNotServed() As Double Implements ILoadedStatistics.PostStartupLoadNotServed
        Get
            Return _lsImpl.PostStartupLoadNotServed
        End Get
    End Property

    ''' <summary>
    ''' Outages-only figures are a third load-not-served view beside the total and post-startup
    ''' ones, each with its own tier and parameterless overloads.
    ''' </summary>
    Public ReadOnly Property OutagesOnlyLoadNotServed(tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.OutagesOnlyLoadNotServed
        Get
            Return _lsImpl.OutagesOnlyLoadNotServed(tier)
        End Get

    End Property

    Public ReadOnly Property OutagesOnlyLoadNotServed() As Double Implements ILoadedStatistics.OutagesOnlyLoadNotServed
        Get
            Return _lsImpl.OutagesOnlyLoadNotServed
        End Get
    End Property

    ''' <summary>
    ''' The average daily energy availability for this load during outages over the complete simulation
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property TotalEnergyAvailability(tier As Integer) As Double Implements ILoadedStatistics.TotalEnergyAvailability
        Get
            Return _lsImpl.TotalEnergyAvailability(tier)
        End Get
    End Property

    ''' <summary>
    ''' The average daily energy availability for this load after startup and during outages over the complete simulation
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property PostStartupEnergyAvailability(tier As Integer) As Double Implements ILoadedStatistics.PostStartupEnergyAvailability
        Get
            Return _lsImpl.PostStartupEnergyAvailability(tier)
        End Get
    End Property

    ''' <summary>
    ''' Overridable, so a derived class can replace the report; this version returns _lsImpl's text
    ''' in the requested format.
    ''' </summary>
    Public Overridable ReadOnly Property LoadedReport(Optional inHTML As Boolean = True) As String Implements ILoadedStatistics.LoadedReport
        Get
            Return _lsImpl.LoadedReport(inHTML)
        End Get
    End Property

    ''' <summary>
    ''' The overload taking a SiteRealization hands it to _lsImpl along with the format flag.
    ''' </summary>
    Public Overridable ReadOnly Property LoadedReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements ILoadedStatistics.LoadedReport
        Get
            Return _lsImpl.LoadedReport(realSite, inHTML)
        End Get
    End Property

    Public Overridable Sub LoadLoadServicePropertyEntries(puStats As UnreliableStatistics, pe As PropertyEntry) Implements ILoadedStatistics.LoadLoadServicePropertyEntries
        ' Passes Me rather than _lsImpl, so the helper is handed this instance, including the
        ' resource statistics from the base class.
        UtilFuncs.LoadLoadServicePropertyEntries(Me, puStats, pe)
    End Sub

    Private Function FindSubProp(inProp As PropertyEntry, name As String, cat As String) As PropertyEntry
        ' Matches on both name and category and returns the first hit, or Nothing when no
        ' sub-property matches.
        Return (From chld In inProp.SubProperties
                Where chld.Name = name AndAlso chld.Category = cat
                ).FirstOrDefault
    End Function

    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property MinNonZeroTier As Integer Implements ILoadedStatistics.MinNonZeroTier
        Get
            Return _lsImpl.MinNonZeroTier
        End Get
    End Property

    ''' <summary>
    ''' Copies into the existing _lsImpl instead of replacing it, so a LoadedStatistics assigned
    ''' through LoadedImpl is the one that receives the data.
    ''' </summary>
    Public Sub CopyFrom(fromStats As ILoadedStatistics) Implements ILoadedStatistics.CopyFrom
        _lsImpl.CopyFrom(fromStats)
    End Sub

    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        ' Base values are written before _lsImpl adds its own to the same info, so the key names
        ' of the two must not collide; the info constructor reads them back in this order.
        MyBase.GetObjectData(info, context)
        _lsImpl.GetObjectData(info, context)
    End Sub

    Protected Shared Sub MergeStatValues(statList As List(Of MinMaxMeanMoment), tier As Integer, min As Double, max As Double, sum As Double, count As ULong, variance As Double)
        ''start building up list of tiers
        If statList.Capacity < tier + 1 Then
            statList.Capacity = tier + 1
        End If

        ' Pads with Nothing until index tier exists; for example, with Count 1 and tier 3, three
        ' Nothing entries are added, giving Count 4 with slots 1 to 3 empty.
        Do Until tier < statList.Count
            statList.Add(Nothing)
        Loop

        ' An empty slot takes the incoming record as it is.
        If statList(tier) Is Nothing Then
            statList(tier) = New MinMaxMeanMoment(min, max, sum, count, variance)
        Else
            ' The With block holds the old record while the new one is built from it; for example,
            ' old (min 2, max 5, sum 10, count 4, variance 1) merged with (1, 7, 6, 2, 0.5) gives
            ' (1, 7, 16, 6, 1.5), and the variances are simply added.
            With statList(tier)
                statList(tier) = New MinMaxMeanMoment(Math.Min(.Min, min),
                                                      Math.Max(.Max, max),
                                                      .Sum + sum,
                                                      .Count + count,
                                                      .Variance + variance)
            End With
        End If
    End Sub

    ''' <summary>
    ''' _lsImpl keeps the empty instance from its field initializer.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(copy As ResourcedLoadedStatistics)
        MyBase.New(copy)
        ' Builds a separate LoadedStatistics from the source's, replacing the one from the
        ' initializer, so the copy and the source do not share a backing instance.
        _lsImpl = New LoadedStatistics(copy._lsImpl)
    End Sub
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' Rebuilds _lsImpl from the same SerializationInfo the base just read, matching the order
        ' used in GetObjectData.
        _lsImpl = New LoadedStatistics(info, context)

    End Sub


End Class
