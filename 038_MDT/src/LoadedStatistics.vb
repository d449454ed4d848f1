Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.Json.Serialization
Imports Common.Numeric
Imports Common.Units.Managed
Imports Common.Util.UtilFuncs

''' <summary>
''' Defines the <see cref="LoadedStatistics" /> class.
''' </summary>
<Serializable>
Public Class LoadedStatistics
    Inherits Statistics
    Implements ILoadedStatistics

    ''' <summary>
    ''' A singleton statistics object to be used when a zero statistics is needed.
    ''' </summary>
    Public Shared ReadOnly EMPTY As New LoadedStatistics()
#Region "Fields"

    <JsonPropertyName("TotalLoadServed")>
    Private _totalLS As New List(Of MinMaxMeanMoment)(4)

    <JsonPropertyName("TotalLoadNotServed")>
    Private _totalLNS As New List(Of MinMaxMeanMoment)(4)

    <JsonPropertyName("PostStartupTotalLoadServed")>
    Private _postStartupLS As New List(Of MinMaxMeanMoment)(4)

    <JsonPropertyName("PostStartupTotalLoadNotServed")>
    Private _postStartupLNS As New List(Of MinMaxMeanMoment)(4)

    <JsonPropertyName("OutageOnlyLoadServed")>
    Private _outOnlyLNS As New List(Of MinMaxMeanMoment)(4)

    ''' <summary>
    ''' The two drop lists carry no JSON name attribute, unlike the load and histogram lists
    ''' above.
    ''' </summary>
    Private _overallDrops As New List(Of MinMaxMeanMoment)(4)
    Private _postStartupDrops As New List(Of MinMaxMeanMoment)(4)

    <JsonPropertyName("PostStartupDBTAvailabilityHistograms")>
    Private _postStartupDBTAvailHists As New List(Of HistogramStat)

    <JsonPropertyName("OverallDBTAvailabilityHistograms")>
    Private _overallDBTAvailHists As New List(Of HistogramStat)
#End Region

#Region "Default Constructor"

    ''' <summary>
    ''' Creates a new instance of the <see cref="LoadedStatistics" /> class.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Copy Constructor"

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy"> The <see cref="ILoadedStatistics" /> to copy from. </param>
    Public Sub New(ByVal copy As ILoadedStatistics)
        ' The base statistics are copied first. CopyFrom then allocates fresh lists for the
        ' fields of this class.
        MyBase.New(copy)
        'NOW COPY THE LOADED STATISTICS.
        CopyFrom(copy)
    End Sub
#End Region

#Region "Deserialization Constructor"

    ''' <summary>
    ''' Creates a new instance of the <see cref="LoadedStatistics" /> class.
    ''' </summary>
    ''' <param name="info"> The info. </param>
    ''' <param name="context"> The context. </param>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The base state is read first, then the keys written by GetObjectData. The keys come
        ' from NameOf on the fields, so renaming a field changes its key, and streams written
        ' under the old name will no longer be found.
        MyBase.New(info, context)
        'NOW EXTRACT THE DATA UNIQUE TO THIS CLASS.
        ExtractMinMaxMeanMomentVector(_totalLS, NameOf(_totalLS), info)
        ExtractMinMaxMeanMomentVector(_totalLNS, NameOf(_totalLNS), info)
        ExtractMinMaxMeanMomentVector(_postStartupLS, NameOf(_postStartupLS), info)
        ExtractMinMaxMeanMomentVector(_postStartupLNS, NameOf(_postStartupLNS), info)
        ExtractMinMaxMeanMomentVector(_outOnlyLNS, NameOf(_outOnlyLNS), info)
        ExtractClassValue(_overallDrops, NameOf(_overallDrops), info, False)
        ExtractClassValue(_postStartupDrops, NameOf(_postStartupDrops), info, False)
        ExtractClassValue(_postStartupDBTAvailHists, NameOf(_postStartupDBTAvailHists), info, False)
        ExtractClassValue(_overallDBTAvailHists, NameOf(_overallDBTAvailHists), info, False)
    End Sub
#End Region

#Region "Loaded: Load Related - Drop"

    ''' <summary>
    ''' Gets the overall data for the drop.
    ''' </summary>
    ''' <value>
    ''' The overall drop data.
    ''' </value>
    Public ReadOnly Property GetOverallDropData As IReadOnlyList(Of MinMaxMeanMoment) Implements ILoadedStatistics.GetOverallDropData
        Get
            Return _overallDrops
        End Get
    End Property

    ''' <summary>
    ''' Gets the post start up data for the drop.
    ''' </summary>
    ''' <value>
    ''' The post start up drop data.
    ''' </value>
    Public ReadOnly Property GetPostStartupDropData As IReadOnlyList(Of MinMaxMeanMoment) Implements ILoadedStatistics.GetPostStartupDropData
        Get
            Return _postStartupDrops
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether [has drop data].
    ''' </summary>
    ''' <value>
    '''   <c>true</c> if [has drop data]; otherwise, <c>false</c>.
    ''' </value>
    <JsonIgnore()>
    Public ReadOnly Property HasDropData As Boolean Implements ILoadedStatistics.HasDropData
        Get
            ' This is true when either the overall or the post-startup drop list holds a tier
            ' with a nonzero count.
            Return HasOverallDropData OrElse HasPostStartupDropData
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether [has overall drop data].
    ''' </summary>
    ''' <value>
    '''   <c>true</c> if [has overall drop data]; otherwise, <c>false</c>.
    ''' </value>
    <JsonIgnore()>
    Public ReadOnly Property HasOverallDropData As Boolean
        Get
            Return TestForDropData(_overallDrops)
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether [has post startup drop data].
    ''' </summary>
    ''' <value>
    '''   <c>true</c> if [has post startup drop data]; otherwise, <c>false</c>.
    ''' </value>
    <JsonIgnore()>
    Public ReadOnly Property HasPostStartupDropData As Boolean
        Get
            Return TestForDropData(_postStartupDrops)
        End Get
    End Property

#End Region

#Region "Loaded: Load Related - TotalLoadServed"

    ''' <summary>
    ''' Gets total load served by program at the specified tier.
    ''' </summary>
    ''' <param name="tier"> The tier index. </param>
    ''' <returns> The statistic as a <see cref="MinMaxMeanMoment" /> object.</returns>
    ReadOnly Property TotalLoadServed(ByVal tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.TotalLoadServed
        Get
            ' The tier is a direct list index. A tier past the end throws, and a padded tier
            ' returns Nothing.
            Return _totalLS(tier)
        End Get
    End Property

    ''' <summary>
    ''' Gets the total load served by all tiers for the program.
    ''' </summary>
    ''' <value>
    ''' The total amount of load served across all tiers (MW-hr).
    ''' </value>
    Public ReadOnly Property TotalLoadServed As Double Implements ILoadedStatistics.TotalLoadServed
        Get
            ' Nothing entries left by tier padding count as zero, so the all-tier total does
            ' not fail on gaps.
            Return _totalLS.Sum(Function(x) If(x Is Nothing, 0, x.Sum))
        End Get
    End Property

#End Region

#Region "Loaded: Load Related - TotalLoadNotServed"

    ''' <summary>
    ''' Gets total load NOT served by program at the specified tier.
    ''' </summary>
    ''' <param name="tier"> The tier index. </param>
    ''' <returns> The statistic as a <see cref="MinMaxMeanMoment" /> object.</returns>
    ReadOnly Property TotalLoadNotServed(ByVal tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.TotalLoadNotServed
        Get
            Return _totalLNS(tier)
        End Get
    End Property

    ''' <summary>
    ''' Gets the total load NOT served by all tiers of the program.
    ''' </summary>
    ''' <value>
    ''' The total load not served across all tiers (MWHr).
    ''' </value>
    Public ReadOnly Property TotalLoadNotServed As Double Implements ILoadedStatistics.TotalLoadNotServed
        Get
            Return _totalLNS.Sum(Function(x) If(x Is Nothing, 0, x.Sum))
        End Get
    End Property

#End Region

#Region "Loaded: Load Related - PostStartupLoadServed"

    ''' <summary>
    ''' Gets the post startup load served.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <returns>The statistic as a <see cref="MinMaxMeanMoment" /> object.</returns>
    ReadOnly Property PostStartupLoadServed(ByVal tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.PostStartupLoadServed
        Get
            Return _postStartupLS(tier)
        End Get
    End Property

    ''' <summary>
    ''' Gets the post startup load served (all tiers).
    ''' </summary>
    ''' <value>
    ''' The post startup load served (MWHr).
    ''' </value>
    Public ReadOnly Property PostStartupLoadServed As Double Implements ILoadedStatistics.PostStartupLoadServed
        Get
            Return _postStartupLS.Sum(Function(x) If(x Is Nothing, 0, x.Sum))
        End Get
    End Property

#End Region

#Region "Loaded: Load Related - PostStartupLoadNotServed"

    ''' <summary>
    ''' Gets the post startup load not served.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <returns>The statistic as a <see cref="MinMaxMeanMoment" /> object.</returns>
    ReadOnly Property PostStartupLoadNotServed(ByVal tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.PostStartupLoadNotServed
        Get
            Return _postStartupLNS(tier)
        End Get
    End Property

    ''' <summary>
    ''' Load not served post startup (up to but not including last period).
    ''' </summary>
    ''' <value>
    ''' The post startup load not served.
    ''' </value>
    Public ReadOnly Property PostStartupLoadNotServed As Double Implements ILoadedStatistics.PostStartupLoadNotServed
        Get
            Return _postStartupLNS.Sum(Function(x) If(x Is Nothing, 0, x.Sum))
        End Get
    End Property

#End Region

#Region "Loaded: Load Related - OutagesOnlyLoadNotServed"

    ''' <summary>
    ''' Gets the not served load accumulated over only those occurrences that suffered some outage loss.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <returns>The indexed <see cref="MinMaxMeanMoment" /></returns>
    ReadOnly Property OutagesOnlyLoadNotServed(ByVal tier As Integer) As MinMaxMeanMoment Implements ILoadedStatistics.OutagesOnlyLoadNotServed
        Get
            Return _outOnlyLNS(tier)
        End Get
    End Property

    ''' <summary>
    ''' Gets the outages only total for all tiers.
    ''' </summary>
    ''' <value>
    ''' The outage load not served (MWHr)
    ''' </value>
    Public ReadOnly Property OutagesOnlyLoadNotServed As Double Implements ILoadedStatistics.OutagesOnlyLoadNotServed
        Get
            Return _outOnlyLNS.Sum(Function(x) If(x Is Nothing, 0, x.Sum))
        End Get
    End Property

#End Region

#Region "Loaded: Total And Post-Startup Availability at Tier Levels"

    ''' <summary>
    ''' Computes the total energy availability for a specified tier.
    ''' </summary>
    ''' <param name="tier">The tier specifier.</param>
    ''' <returns>The durational weighted availability.</returns>
    ReadOnly Property TotalEnergyAvailability(ByVal tier As Integer) As Double Implements ILoadedStatistics.TotalEnergyAvailability
        Get
            ' Availability reads the tier's entry from both lists, so both must reach that
            ' tier.
            Return ComputeAvailability(tier, _totalLS, _totalLNS)
        End Get
    End Property

    ''' <summary>
    ''' Computes the post startup energy availability for a specified tier.
    ''' </summary>
    ''' <param name="tier">The tier specifier.</param>
    ''' <returns>The durational weighted availability.</returns>
    ReadOnly Property PostStartupEnergyAvailability(ByVal tier As Integer) As Double Implements ILoadedStatistics.PostStartupEnergyAvailability
        Get
            Return ComputeAvailability(tier, _postStartupLS, _postStartupLNS)
        End Get
    End Property

#End Region

#Region "Histograms of Energy Unavailability"

    ''' <summary>
    ''' Gets the histogram of post startup energy unavailability in hours by tier.
    ''' </summary>
    ''' <param name="tier">The tier index.</param>
    ReadOnly Property PostStartupPerDBTEnergyAvailabilityHistogram(ByVal tier As Integer) As HistogramStat Implements ILoadedStatistics.PostStartupPerDBTEnergyAvailabilityHistogram
        Get
            Return _postStartupDBTAvailHists(tier)
        End Get
    End Property

    ''' <summary>
    ''' Gets the histogram of overall energy unavailability in hours by tier.
    ''' </summary>
    ''' <param name="tier">The tier index.</param>
    ReadOnly Property OverallPerDBTEnergyAvailabilityHistogram(ByVal tier As Integer) As HistogramStat Implements ILoadedStatistics.OverallPerDBTEnergyAvailabilityHistogram
        Get
            Return _overallDBTAvailHists(tier)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Gets the maximum load tier used by this program.
    ''' </summary>
    ''' <value>
    ''' The maximum load tier.
    ''' </value>
    <JsonIgnore()>
    Public ReadOnly Property MaxLoadTier As Integer Implements ILoadedStatistics.MaxLoadTier
        Get
            ' The highest tier index is one less than the longest of the five load lists, and
            ' -1 when all are empty. The drop lists and histogram lists do not take part, so a
            ' tier present only there is not counted.
            Return MathExt.Max({_totalLS.Count, _totalLNS.Count, _postStartupLS.Count, _postStartupLNS.Count, _outOnlyLNS.Count}) - 1
        End Get
    End Property

#Region "Methods and Functions"

    ''' <summary>
    ''' Gets a value indicating whether this instance has statistics for the given tier.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <returns><c>True</c> if the statistics are found, <c>false</c> otherwise.</returns>
    ReadOnly Property HasStatisticsForTier(ByVal tier As Integer) As Boolean Implements ILoadedStatistics.HasStatisticsForTier
        Get
            ' Tiers outside the range from MinNonZeroTier to MaxLoadTier return False without
            ' touching the lists. Inside that range each list is checked only where it reaches
            ' that tier and holds an entry there.
            If tier < MinNonZeroTier OrElse tier > MaxLoadTier Then Return False
            Return HasCountAt(_totalLNS, tier) _
                   OrElse HasCountAt(_totalLS, tier) _
                   OrElse HasCountAt(_postStartupLS, tier) _
                   OrElse HasCountAt(_totalLS, tier) _
                   OrElse HasCountAt(_totalLNS, tier) _
                   OrElse HasCountAt(_postStartupLS, tier) _
                   OrElse HasCountAt(_postStartupLNS, tier) _
                   OrElse HasCountAt(_outOnlyLNS, tier) _
                   OrElse HasCountAt(_overallDrops, tier)
        End Get
    End Property

    ''' <summary>
    ''' Add dropped data.  The assumption is that the overall is called before the post startup...
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="min">The minimum amount of the drop.</param>
    ''' <param name="max">The maximum amount of the drop.</param>
    ''' <param name="sum">The sum of the drop amounts.</param>
    ''' <param name="count">The number of outages in which the program was dropped.</param>
    ''' <param name="variance">The variance.</param>
    Public Sub AddOverallDropDataRecord(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double) Implements ILoadedStatistics.AddOverallDropDataRecord
        ' Each call overwrites the tier's overall drop record; it does not add to it.
        AssignStatValues(_overallDrops, tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Add dropped data.  The assumption is that the overall is called before the post startup...
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="min">The minimum amount of the drop.</param>
    ''' <param name="max">The maximum amount of the drop.</param>
    ''' <param name="sum">The sum of the drop amounts.</param>
    ''' <param name="count">The number of outages in which the program was dropped.</param>
    ''' <param name="variance">The variance.</param>
    Public Sub AddPostStartupDropDataRecord(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double) Implements ILoadedStatistics.AddPostStartupDropDataRecord
        AssignStatValues(_postStartupDrops, tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Adds the post startup per dbt energy availability record.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="binVal">The value of the bin to increment the count.</param>
    ''' <param name="count">The increment in the bin's count.</param>
    Public Sub AddPostStartupDBTEnergyAvailabilityRecord(ByVal tier As Integer, ByVal binVal As Double, ByVal count As ULong) Implements ILoadedStatistics.AddPostStartupDBTEnergyAvailabilityRecord
        ' Unlike the drop and load setters, histogram records accumulate counts across calls.
        AddHistogramData(tier, _postStartupDBTAvailHists, binVal, count)
    End Sub

    ''' <summary>
    ''' Adds the overall per dbt energy availability record.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="binVal">The value of the bin to increment the count.</param>
    ''' <param name="count">The increment in the bin's count.</param>
    Public Sub AddOverallDBTEnergyAvailabilityRecord(ByVal tier As Integer, ByVal binVal As Double, ByVal count As ULong) Implements ILoadedStatistics.AddOverallDBTEnergyAvailabilityRecord
        AddHistogramData(tier, _overallDBTAvailHists, binVal, count)
    End Sub

    ''' <summary>
    ''' Assigns data values to the StatSet
    ''' </summary>
    ''' <param name="tier">The tier index.</param>
    ''' <param name="min">The minimum value.</param>
    ''' <param name="max">The maximum value.</param>
    ''' <param name="sum">The sum.</param>
    ''' <param name="count">The count.</param>
    ''' <param name="variance">The variance.</param>
    Public Sub SetTotalLoadServedStatistics(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double) Implements ILoadedStatistics.SetTotalLoadServedStatistics
        AssignStatValues(_totalLS, tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Assigns data values to the StatSet
    ''' </summary>
    ''' <param name="tier">The tier index.</param>
    ''' <param name="min">The minimum value.</param>
    ''' <param name="max">The maximum value.</param>
    ''' <param name="sum">The sum.</param>
    ''' <param name="count">The count.</param>
    ''' <param name="variance">The variance.</param>
    Public Sub SetTotalLoadNotServedStatistics(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double) Implements ILoadedStatistics.SetTotalLoadNotServedStatistics
        AssignStatValues(_totalLNS, tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Sets the post startup load served.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="min">The minimum.</param>
    ''' <param name="max">The maximum.</param>
    ''' <param name="sum">The sum.</param>
    ''' <param name="count">The count.</param>
    ''' <param name="variance">The variance.</param>
    Public Sub SetPostStartupLoadServedStatistics(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double) Implements ILoadedStatistics.SetPostStartupLoadServedStatistics
        AssignStatValues(_postStartupLS, tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Sets the post startup load not served statistics.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="min">The minimum.</param>
    ''' <param name="max">The maximum.</param>
    ''' <param name="sum">The sum.</param>
    ''' <param name="count">The count.</param>
    ''' <param name="variance">The variance.</param>
    Public Sub SetPostStartupLoadNotServedStatistics(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double) Implements ILoadedStatistics.SetPostStartupLoadNotServedStatistics
        AssignStatValues(_postStartupLNS, tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Sets the outages only load not served statistics.   An "outage only" is an occurrence that includes any type of outage effect.
    ''' This includes hard faults as well as events such as DBT crew replacement.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="min">The minimum.</param>
    ''' <param name="max">The maximum.</param>
    ''' <param name="sum">The sum.</param>
    ''' <param name="count">The count.</param>
    ''' <param name="variance">The variance.</param>
    Public Sub SetOutagesOnlyLoadNotServedStatistics(ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double) Implements ILoadedStatistics.SetOutagesOnlyLoadNotServedStatistics
        AssignStatValues(_outOnlyLNS, tier, min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Gets the unit report.
    ''' </summary>
    ''' <param name="inHTML">if set to <c>true</c> [in HTML].</param>
    ''' <returns><see cref="String" /></returns>
    Overridable ReadOnly Property LoadedReport(Optional inHTML As Boolean = True) As String Implements ILoadedStatistics.LoadedReport
        Get
            ' HTML.Newline, HTML.Bold and HTML.Tab take inHTML, so the same code builds both
            ' the plain and the HTML report.
            Dim lineBreak As String = HTML.Newline(inHTML, 1)
            Dim s As New StringBuilder(256)
            If inHTML Then s.Append("<html>")
            s.Append(HTML.Bold("Load Service Statistics:", inHTML)).Append(lineBreak)
            If inHTML Then s.Append("<hr>")
            If inHTML Then s.Append("</html>")
            Return s.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Gets the load report.
    ''' </summary>
    ''' <param name="realSite">The real site.</param>
    ''' <param name="inHTML">if set to <c>true</c> [in HTML].</param>
    ''' <returns>System.String.</returns>
    Overridable ReadOnly Property LoadedReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements ILoadedStatistics.LoadedReport
        Get
            Dim lineBreak As String = HTML.Newline(inHTML, 1)
            Dim indent As String = HTML.Tab(inHTML, 1)
            Dim s As String = LoadedReport(inHTML)
            ' This swaps the plain header for one that carries the total outage time. It only
            ' works while LoadedReport(inHTML) writes exactly the text GetHeaderText()
            ' returns, so changing either string silently stops the replacement.
            s = s.Replace(GetHeaderText(), GetHeaderText(realSite))
            Dim sb As New StringBuilder(s)
            If inHTML Then sb.Append("<html>")
            With realSite.PowerUtilityStatistics
                Dim totalOutageDur As Double = .OutageDuration.Sum, outageCnt As ULong = .OutageDuration.Count, meanDurPU As Double = .OutageDuration.Mean
                ' The loop starts at 0 even when MinNonZeroTier is -1 because no tier has
                ' demand.
                For tier = Math.Max(0, MinNonZeroTier) To MaxLoadTier
                    ' Tiers without a served entry or without any statistics are left out of
                    ' the report entirely.
                    If tier >= 0 AndAlso _totalLS(tier) IsNot Nothing AndAlso HasStatisticsForTier(tier) Then
                        Dim ldTier As LoadTier = Driver.INSTANCE.FindTier(tier)
                        ' When no LoadTier is found for this priority, the heading falls back
                        ' to the bare priority number.
                        If ldTier Is Nothing Then
                            sb.Append(HTML.Bold("Tier with Priority = " & tier, inHTML)).Append(lineBreak)
                        Else
                            sb.Append(HTML.Bold(ldTier.StringID & " (Priority=" & ldTier.Priority & ")", inHTML)).Append(lineBreak)
                        End If
                        ' This is the share of outages in which the tier lost some load: the
                        ' not-served record count over the outage count. For example, 3 of 12
                        ' outages gives 0.25, shown as "25%". With no outages it is 0 rather
                        ' than a division by zero.
                        Dim occurrencesWithLoadLostOverall As Double = If(outageCnt = 0, 0, CDbl(_totalLNS(tier).Count) / outageCnt)
                        Dim occurrencesWithLoadLostPostStartup As Double = If(outageCnt = 0, 0, CDbl(_postStartupLNS(tier).Count) / outageCnt)
                        Dim tierLoadServed As Double = _totalLS(tier).Sum
                        Dim tierLoadNotServed As Double = _totalLNS(tier).Sum
                        Dim tierPostStartupLoadServed As Double = _postStartupLS(tier).Sum
                        Dim tierPostStartupLoadNotServed As Double = _postStartupLNS(tier).Sum
                        Dim tierOutagesOnlyLoadNotServed As Double = _outOnlyLNS(tier).Sum
                        Dim tierTotalAvailability As Double = TotalEnergyAvailability(tier)
                        Dim tierPostStartupAvailability As Double = PostStartupEnergyAvailability(tier)
                        sb.Append(lineBreak)
                        sb.Append(indent).Append(HTML.Bold(HTML.Underline("Overall:", inHTML), inHTML)).Append(lineBreak)
                        ' The "0.####%" format multiplies by 100 and keeps up to four
                        ' decimals. For example, 0.99995 shows as "99.995%".
                        sb.Append(indent).Append(indent).Append(HTML.Bold(tierTotalAvailability.ToString("0.####%"), inHTML)).Append(" Energy Availability").Append(lineBreak)
                        sb.Append(indent).Append(indent).Append(HTML.Bold(occurrencesWithLoadLostOverall.ToString("0.##%"), inHTML)).Append(" of ").Append(UtilFuncs.DBTOrDeployment(False)).Append(" Occurrences Suffered Some Load Loss").Append(lineBreak)
                        Dim scaledEnergy As DoubleQuantity = UtilFuncs.ScaleEnergyValue(tierLoadServed)
                        sb.Append(indent).Append(indent).Append(HTML.Bold(scaledEnergy.ToString("#,0.##"), inHTML)).Append(" Total Load Served").Append(lineBreak)
                        scaledEnergy = UtilFuncs.ScaleEnergyValue(tierLoadNotServed)
                        sb.Append(indent).Append(indent).Append(HTML.Bold(scaledEnergy.ToString("#,0.##"), inHTML)).Append(" Total Load Not Served").Append(lineBreak)
                        sb.Append(lineBreak)
                        sb.Append(indent).Append(HTML.Bold(HTML.Underline("Post-Startup Only:", inHTML), inHTML)).Append(lineBreak)
                        sb.Append(indent).Append(indent).Append(HTML.Bold(tierPostStartupAvailability.ToString("0.####%"), inHTML)).Append(" Energy Availability").Append(lineBreak)
                        sb.Append(indent).Append(indent).Append(HTML.Bold(occurrencesWithLoadLostPostStartup.ToString("0.##%"), inHTML)).Append(" of ").Append(UtilFuncs.DBTOrDeployment(False)).Append(" Occurrences Suffered Some Load Loss").Append(lineBreak)
                        scaledEnergy = UtilFuncs.ScaleEnergyValue(tierPostStartupLoadServed)
                        sb.Append(indent).Append(indent).Append(HTML.Bold(scaledEnergy.ToString("#,0.##"), inHTML)).Append(" Total Load Served").Append(lineBreak)
                        scaledEnergy = UtilFuncs.ScaleEnergyValue(tierPostStartupLoadNotServed)
                        sb.Append(indent).Append(indent).Append(HTML.Bold(scaledEnergy.ToString("#,0.##"), inHTML)).Append(" Total Load Not Served").Append(lineBreak)
                        sb.Append(lineBreak)
                    End If
                Next
            End With
            If inHTML Then sb.Append("</html>")
            Return sb.ToString()
        End Get
    End Property

    Public Overridable Sub LoadLoadServicePropertyEntries(ByVal puStats As UnreliableStatistics, ByVal pe As PropertyEntry) Implements ILoadedStatistics.LoadLoadServicePropertyEntries
        ' The property entries are built by UtilFuncs from this instance and the given
        ' power-utility statistics.
        UtilFuncs.LoadLoadServicePropertyEntries(Me, puStats, pe)
    End Sub

    ''' <summary>
    ''' Gets the minimum tier having a sum not equal to 0.
    ''' </summary>
    ''' <value>
    ''' The minimum tier.
    ''' </value>
    <JsonIgnore()>
    Public ReadOnly Property MinNonZeroTier As Integer Implements ILoadedStatistics.MinNonZeroTier
        Get
            For tier = 0 To MaxLoadTier
                ' This finds the first tier whose served plus not-served sum is nonzero, and
                ' returns -1 when no tier qualifies. Only the served entry is checked for
                ' Nothing, so the not-served list is expected to hold an entry at every tier
                ' the served list has.
                If _totalLS(tier) IsNot Nothing AndAlso _totalLS(tier).Sum + _totalLNS(tier).Sum <> 0 Then
                    Return tier
                End If
            Next
            Return -1
        End Get
    End Property

    Public Overrides Function ToString(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Dim baseStr As String = MyBase.ToString(unitSys, inHTML), lineBreak As String = HTML.Newline(inHTML, 1)
        ' The blank-line separator is added only when the base produced text, so an empty base
        ' does not leave a gap before the loaded report.
        If Not String.IsNullOrEmpty(baseStr) Then baseStr &= lineBreak & lineBreak
        If inHTML Then baseStr = "<html>" & baseStr & "</html>"
        Return baseStr & LoadedReport(inHTML)
    End Function

    Public Overrides Function ToString(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Dim baseStr As String = MyBase.ToString(realSite, unitSys, inHTML), lineBreak As String = HTML.Newline(inHTML, 1)
        If Not String.IsNullOrEmpty(baseStr) Then baseStr &= lineBreak & lineBreak
        If inHTML Then baseStr = "<html>" & baseStr & "</html>"
        Return baseStr & LoadedReport(realSite, inHTML)
    End Function

    ''' <summary>
    ''' Copy a <paramref name="fromStats"/> into this object.
    ''' </summary>
    ''' <param name="fromStats">The object of type <see cref="ILoadedStatistics"/>  from which to copy.</param>
    Public Sub CopyFrom(fromStats As ILoadedStatistics) Implements ILoadedStatistics.CopyFrom
        ' All lists are replaced, so anything this instance held before is discarded rather
        ' than merged. Capacity is sized from the source's highest tier; when the source has
        ' no tiers, maxTier is -1 and the capacity is 0.
        Dim maxTier As Integer = fromStats.MaxLoadTier
        'ALLOCATE DATA
        _totalLS = New List(Of MinMaxMeanMoment)(maxTier + 1)
        _totalLNS = New List(Of MinMaxMeanMoment)(maxTier + 1)
        _postStartupLS = New List(Of MinMaxMeanMoment)(maxTier + 1)
        _postStartupLNS = New List(Of MinMaxMeanMoment)(maxTier + 1)
        _outOnlyLNS = New List(Of MinMaxMeanMoment)(maxTier + 1)
        _overallDrops = New List(Of MinMaxMeanMoment)(maxTier + 1)
        _postStartupDrops = New List(Of MinMaxMeanMoment)(maxTier + 1)
        ' Histogram lists are sized like the others, and like them are padded for tiers
        ' below minTier.
        _postStartupDBTAvailHists = New List(Of HistogramStat)(maxTier + 1)
        _overallDBTAvailHists = New List(Of HistogramStat)(maxTier + 1)
        ' MinNonZeroTier is -1 when the source has no tier with demand, so it is clamped to 0
        ' to give a valid start for the loops below.
        Dim minTier As Integer = Math.Max(0, fromStats.MinNonZeroTier)
        'ADD EMPTY, NULL ENTRIES FOR THE QUANTITIES ON WHICH THIS TIER DOES NOT DEPEND.
        For tier = 0 To minTier - 1
            _totalLS.Add(Nothing)
            _totalLNS.Add(Nothing)
            _postStartupLS.Add(Nothing)
            _postStartupLNS.Add(Nothing)
            _outOnlyLNS.Add(Nothing)
            _overallDrops.Add(Nothing)
            _postStartupDrops.Add(Nothing)
            _postStartupDBTAvailHists.Add(Nothing)
            _overallDBTAvailHists.Add(Nothing)
        Next
        ' CopyData and CopyHistogram append, and a null source entry appends Nothing, so each
        ' tier keeps its index in the target list.
        Dim fromLoaded As LoadedStatistics = TryCast(fromStats, LoadedStatistics)
        For tier = minTier To maxTier
            If tier < fromStats.GetOverallDropData.Count Then CopyData(fromStats.GetOverallDropData(tier), _overallDrops)
            If tier < fromStats.GetPostStartupDropData.Count Then CopyData(fromStats.GetPostStartupDropData(tier), _postStartupDrops)
            CopyData(fromStats.TotalLoadServed(tier), _totalLS)
            CopyData(fromStats.TotalLoadNotServed(tier), _totalLNS)
            CopyData(fromStats.PostStartupLoadServed(tier), _postStartupLS)
            CopyData(fromStats.PostStartupLoadNotServed(tier), _postStartupLNS)
            CopyData(fromStats.OutagesOnlyLoadNotServed(tier), _outOnlyLNS)
            If fromLoaded Is Nothing OrElse tier < fromLoaded._postStartupDBTAvailHists.Count Then CopyHistogram(fromStats.PostStartupPerDBTEnergyAvailabilityHistogram(tier), _postStartupDBTAvailHists)
            If fromLoaded Is Nothing OrElse tier < fromLoaded._overallDBTAvailHists.Count Then CopyHistogram(fromStats.OverallPerDBTEnergyAvailabilityHistogram(tier), _overallDBTAvailHists)
        Next
    End Sub

    ''' <summary>
    ''' Handles the serialization of this object.
    ''' </summary>
    ''' <param name="info"> </param>
    ''' <param name="context"> </param>
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.GetObjectData(info, context)
        ' These keys must match the names read back in the deserialization constructor. Both
        ' sides use NameOf on the same fields, so they stay in step only while the fields keep
        ' their names.
        info.AddValue(NameOf(_totalLS), _totalLS)
        info.AddValue(NameOf(_totalLNS), _totalLNS)
        info.AddValue(NameOf(_postStartupLS), _postStartupLS)
        info.AddValue(NameOf(_postStartupLNS), _postStartupLNS)
        info.AddValue(NameOf(_outOnlyLNS), _outOnlyLNS)
        info.AddValue(NameOf(_overallDrops), _overallDrops)
        info.AddValue(NameOf(_postStartupDrops), _postStartupDrops)
        info.AddValue(NameOf(_postStartupDBTAvailHists), _postStartupDBTAvailHists)
        info.AddValue(NameOf(_overallDBTAvailHists), _overallDBTAvailHists)
    End Sub

    ''' <summary>
    ''' True if <paramref name="statList"/> reaches <paramref name="tier"/> and holds an entry there with a count above 0.
    ''' </summary>
    Private Shared Function HasCountAt(ByVal statList As IReadOnlyList(Of MinMaxMeanMoment), ByVal tier As Integer) As Boolean
        Return tier < statList.Count AndAlso statList(tier) IsNot Nothing AndAlso statList(tier).Count > 0
    End Function

    ''' <summary>
    ''' Examines the drop to determine if it has a count greater than 0.
    ''' </summary>
    ''' <param name="dropDat">The drop data as a <see cref="System.Collections.Generic.IReadOnlyList(Of T)" /> of <see cref="MinMaxMeanMoment"/>.</param>
    ''' <returns>True if the <paramref name="dropDat" /> has data having count greater than 0, or false otherwise.</returns>
    Private Shared Function TestForDropData(ByVal dropDat As IReadOnlyList(Of MinMaxMeanMoment)) As Boolean
        ' Nothing entries are ignored. The first tier with a count above zero is enough to
        ' return True.
        If dropDat.Count = 0 Then Return False
        For Each drp In dropDat
            If drp IsNot Nothing AndAlso drp.Count > 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Computes the specified availability for the given tier.
    ''' </summary>
    ''' <param name="tier">The tier.</param>
    ''' <param name="tlsVec">The energy served vector.</param>
    ''' <param name="tlnsVec">The energy not served vector.</param>
    ''' <returns>The computed availability.</returns>
    Private Shared Function ComputeAvailability(ByVal tier As Integer, ByVal tlsVec As IList(Of MinMaxMeanMoment), ByVal tlnsVec As IList(Of MinMaxMeanMoment)) As Double
        Dim tls As Double = tlsVec(tier).Sum, tlns As Double = tlnsVec(tier).Sum
        ' Availability is energy served over energy demanded, where demand is served plus not
        ' served. For example, 95 MWh served and 5 MWh not served gives 95 / 100 = 0.95. When
        ' both sums are zero the tier had no demand, and the result is 1 rather than a
        ' division by zero.
        Return If(tls + tlns = 0, 1, tls / (tls + tlns))
    End Function

    ''' <summary>
    ''' Adds histogram data to the specified histogram list.
    ''' </summary>
    ''' <param name="tier">The tier of the record.</param>
    ''' <param name="histList">The list of <see cref="HistogramStat" /> objects.</param>
    ''' <param name="binVal">The value of the bin to increment the count.</param>
    ''' <param name="count">The increment in the bin's count.</param>
    Private Shared Sub AddHistogramData(ByVal tier As Integer, ByVal histList As List(Of HistogramStat), ByVal binVal As Double, ByVal count As ULong)
        ' The capacity is raised once to cover the tier before padding, so tiers may arrive in
        ' any order.
        If histList.Capacity < tier + 1 Then
            histList.Capacity = tier + 1
        End If
        ' Missing tiers are padded with Nothing so that histList(tier) is a valid index. For
        ' example, a first record for tier 3 on an empty list adds four entries, with tiers 0
        ' to 2 left as Nothing.
        While tier >= histList.Count
            histList.Add(Nothing)
        End While
        ' A histogram is created on the first record for its tier. Later records for the same
        ' tier add to that same histogram.
        If (histList(tier) Is Nothing) Then histList(tier) = New HistogramStat()
        histList(tier).AddDataPoint(binVal, count)
    End Sub

    'HELPER FUNCTION TO COPY VALUES.
    'IT WOULD SEEM THE COPY CONSTRUCTOR OF ITEM WOULD BE THE NATURAL WAY TO DO THIS...
    Private Shared Sub CopyData(ByVal val As MinMaxMeanMoment, ByVal intoCol As IList(Of MinMaxMeanMoment))
        ' A new MinMaxMeanMoment is built from val instead of adding val itself, so this
        ' instance and the source do not hold the same object.
        intoCol.Add(If(val Is Nothing, Nothing, New MinMaxMeanMoment(val)))
    End Sub

    Private Shared Sub CopyHistogram(val As HistogramStat, intoCol As IList(Of HistogramStat))
        ' A new HistogramStat is built from val, so later AddDataPoint calls on either
        ' instance do not reach the other.
        intoCol.Add(If(val Is Nothing, Nothing, New HistogramStat(val)))
    End Sub

    ''' <summary>
    ''' Gets the header text for the Loaded Report.
    ''' </summary>
    ''' <param name="realSite">The object of type <see cref="SiteRealization"/> on which to base the header.  If <c>Nothing</c>, then
    ''' the "simulation" version of the header is returned.</param>
    ''' <returns>A string with only the essential information for use in the header.</returns>
    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        Dim header As String = "Load Service Statistics:"
        If realSite Is Nothing Then Return header
        ' The duration is rounded to three places first, and the pluralization decision uses
        ' that rounded value, not the raw sum.
        Dim dbtDur As Double = Math.Round(realSite.PowerUtilityStatistics.OutageDuration.Sum, 3)
        Dim unitName As String = Driver.Units.Hour.ToUnitString()
        Return header & " (Total DBT Time " & dbtDur.ToString("#,0.##") & " " & PluralizeIf(unitName, dbtDur, False, True) & ")"
    End Function

    ''' <summary>
    ''' Helper for loading the min max mean moment stats
    ''' </summary>
    ''' <param name="statList">The stats list to load into.</param>
    ''' <param name="tier">The tier index.</param>
    ''' <param name="min">The minimum value.</param>
    ''' <param name="max">The maximum value.</param>
    ''' <param name="sum">The sum.</param>
    ''' <param name="count">The count.</param>
    ''' <param name="variance">The variance.</param>
    Private Shared Sub AssignStatValues(ByVal statList As List(Of MinMaxMeanMoment), ByVal tier As Integer, ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal variance As Double)
        ' This uses the same growth and padding as AddHistogramData. Gaps below the tier stay
        ' Nothing until they are set.
        If statList.Capacity < tier + 1 Then
            statList.Capacity = tier + 1
        End If
        While tier >= statList.Count
            statList.Add(Nothing)
        End While
        ' The tier's entry is replaced, not accumulated, so a second call for the same tier
        ' discards the first values.
        statList(tier) = New MinMaxMeanMoment(min, max, sum, count, variance)
    End Sub
#End Region
End Class
