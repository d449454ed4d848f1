Imports System.Text
Imports System.Text.Json.Serialization
Imports Common.Collections
Imports Common.Identified
Imports Common.Units
Imports Common.Util
Imports Common.Util.UtilFuncs

''' <summary>
''' A version of <see cref="Statistics"/> that accumulates data about <see
''' cref="IUnreliable"/> <see cref="IHasFacilities"/>
''' </summary>
<Serializable>
Public Class UnreliableStatistics
    Inherits Statistics
    Implements IUnreliableStatistics


#Region "Member Data"
    ' Durations:
    ' (one entry per time the object failed to meet operations)
    Private _outageDuration As New MinMaxMeanStat(0, 0, 0, 0)
    Private _operationalDuration As New MinMaxMeanStat(0, 0, 0, 0)

    'FailureModeStatistics
    Private _failModeStats As New Dictionary(Of Guid, FailureModeStatistics)(4)

    'Outage Contributions
    Private _outageAttribution As New Dictionary(Of Guid, MinMaxMeanStat)(4)

#End Region

    ''' <summary>
    '''Static Instance of an Empty Unreliable Statistics.
    ''' </summary>
    Public Shared ReadOnly EMPTY As New UnreliableStatistics()

#Region "IUnreliableStatistics Setters"
    ''' <summary>
    ''' Reports Statistics about the duration of the outages of a Powered Component or Microgrid.
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="sum"></param>
    ''' <param name="count"></param>
    Public Sub SetOutageDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageDurationStatistics
        ' Replaces any earlier values rather than merging with them.
        _outageDuration = New MinMaxMeanStat(min, max, sum, count)
    End Sub

    ''' <summary>
    ''' Reports Statistics about the duration over which a Powered Component or Microgrid is Operational.
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <param name="sum"></param>
    ''' <param name="count"></param>
    Public Sub SetOperationalDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOperationalDurationStatistics
        _operationalDuration = New MinMaxMeanStat(min, max, sum, count)
    End Sub

    ''' <summary>
    ''' Reports Outage Contribution Statistics. For Each Failure Mode define in the Spec there should
    ''' be a call to this method. If it is possible (defined by ModelSpec setting AlwaysReportOutageContribution)
    ''' this method may be called even if there are no cause out an outage.
    ''' </summary>
    ''' <param name="failMode">The Failure Mode this data is for</param>
    ''' <param name="min">Minimum Observation</param>
    ''' <param name="max">Maximum Observation</param>
    ''' <param name="sum">Sum of Observations</param>
    ''' <param name="count">Number of Observations</param>
    Sub SetOutageAttributionStatistics(failMode As FailureMode, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
        Dim mmmc = New MinMaxMeanStat(min, max, sum, count)
        Dim key As Guid = failMode.GUID
        ' A repeated call for the same GUID overwrites the earlier values instead of throwing, so
        ' the last report wins.
        If _outageAttribution.ContainsKey(key) Then
            _outageAttribution(key) = mmmc
        Else
            _outageAttribution.Add(key, mmmc)
        End If
    End Sub

    ''' <summary>
    ''' Reports Outage Contribution Statistics. For Each Fragility  Curve. it may be possible 
    ''' this method may be called even if there are no cause out an outage.
    ''' </summary>
    ''' <param name="fragCurve">The Fragility Curve this data is for</param>
    ''' <param name="min">Minimum Observation</param>
    ''' <param name="max">Maximum Observation</param>
    ''' <param name="sum">Sum of Observations</param>
    ''' <param name="count">Number of Observations</param>
    Sub SetOutageAttributionStatistics(fragCurve As FragilityCurve, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
        Dim mmmc = New MinMaxMeanStat(min, max, sum, count)
        Dim key As Guid = fragCurve.GUID
        ' Same rule as the failure-mode overload. A curve and a mode with the same GUID would
        ' overwrite each other here.
        If _outageAttribution.ContainsKey(key) Then
            _outageAttribution(key) = mmmc
        Else
            _outageAttribution.Add(key, mmmc)
        End If
    End Sub

    ''' <summary>
    ''' Reports Statistics for a given failure Mode. There should be exactly one call to this
    ''' method for each FailureMode defined for the <see cref="PoweredComponentSpec"/> associated 
    ''' with this <see cref="UnreliableStatistics"/>
    ''' </summary>
    ''' <param name="failMode">The FailMode Statistics</param>
    ''' <param name="stats">The FailMode Statistics</param>
    Public Sub SetFailureModeStatistics(failMode As FailureMode, stats As FailureModeStatistics) Implements IUnreliableStatistics.SetFailureModeStatistics
        ' Dictionary.Add throws ArgumentException on a second call for the same failure mode,
        ' which enforces one call per mode.
        _failModeStats.Add(failMode.GUID, stats)
    End Sub

#End Region

#Region "IUnreliableStatistics Implementation"

    Public ReadOnly Property OutageDuration As MinMaxMeanStat Implements IUnreliableStatistics.OutageDuration
        Get
            Return _outageDuration
        End Get
    End Property

    Public ReadOnly Property OperationalDuration As MinMaxMeanStat Implements IUnreliableStatistics.OperationalDuration
        Get
            Return _operationalDuration
        End Get
    End Property

    Public ReadOnly Property FailureModeStatistics As IReadOnlyDictionary(Of Guid, FailureModeStatistics) Implements IUnreliableStatistics.FailureModeStatistics
        Get
            ' Returns the live dictionary, not a copy, so later Set calls are visible through this
            ' reference.
            Return _failModeStats
        End Get
    End Property

    Public ReadOnly Property FailureModeStatistics(ofFailMode As FailureMode) As FailureModeStatistics Implements IUnreliableStatistics.FailureModeStatistics
        Get
            Dim fms As FailureModeStatistics = Nothing
            ' Returns Nothing, the type's default, when no statistics were set for this mode.
            _failModeStats.TryGetValue(ofFailMode.GUID, fms)
            Return fms
        End Get
    End Property

    Public ReadOnly Property OutageAttributions As IReadOnlyDictionary(Of Guid, MinMaxMeanStat) Implements IUnreliableStatistics.OutageAttributions
        Get
            Return _outageAttribution
        End Get
    End Property

    Public ReadOnly Property OutageAttribution(forMode As FailureMode) As MinMaxMeanStat Implements IUnreliableStatistics.OutageAttribution
        Get
            Dim mmms As MinMaxMeanStat = Nothing
            ' Yields the default when the mode was never reported. Only failure-mode keys are
            ' looked up here; fragility-curve entries are reached through OutageAttributions.
            _outageAttribution.TryGetValue(forMode.GUID, mmms)
            Return mmms
        End Get
    End Property

    ''' <summary>
    ''' As <see cref="IUnreliableStatistics.UnreliableReport"/>.
    ''' </summary>
    ''' <param name="realSite"></param>
    ''' <param name="inHTML"></param>
    ''' <returns></returns>
    Public Overridable ReadOnly Property UnreliableReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
        Get
            Dim newLine As String = HTML.Newline(inHTML, 1)
            Dim report1 As String = UnreliableReport(inHTML)
            ' Swaps the site-free header for the one that shows the DBT count. This only works
            ' while GetHeaderText() returns exactly the text the site-free report wrote.
            report1 = report1.Replace(GetHeaderText, GetHeaderText(realSite))
            Dim report = New StringBuilder(report1)

            If inHTML Then report.Append("<html>")
            Dim posStats = realSite.PowerUtilityStatistics
            Dim totDbtDuration As Double = posStats.OutageDuration.Sum
            Dim totNumberOfDbts As ULong = posStats.OutageDuration.Count
            Dim meanDurationOfDbts As Double = posStats.OutageDuration.Mean
            report.Append(newLine).Append(newLine)
            Dim numFailures As ULong = _outageDuration.Count
            ' VB "/" on two ULongs gives a Double, so the ratio keeps its fraction. Several
            ' failures can fall in one DBT, so the ratio is capped at 1: for example, 3 failures
            ' over 2 DBTs gives 1.5, which is shown as 100%. With no DBT it shows 0%.
            report.Append(HTML.Bold("Likelihood of any Failure during DBT: ", inHTML)).Append(If(totNumberOfDbts = 0UL, 0.0, Math.Min(numFailures / totNumberOfDbts, 1)).ToString("0.##%")).Append(newLine)
            If inHTML Then report.Append("</html>")

            Return report.ToString
        End Get
    End Property


    Public Overrides Function [ToString](Optional unitSys As Common.Units.Managed.System = Nothing,
                            Optional inHTML As Boolean = True) As String
        Dim report = MyBase.ToString(unitSys, inHTML)
        Dim newLine = HTML.Newline(inHTML, 1)
        ' The blank-line separator is added only when the base report has content.
        If Not String.IsNullOrEmpty(report) Then report &= newLine & newLine
        If inHTML Then report = $"<html>{report}</html>"

        Return $"{report}{UnreliableReport(inHTML)}"
    End Function

    Public Overrides Function [ToString](realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing,
                                         Optional inHTML As Boolean = True) As String
        Dim report = MyBase.ToString(realSite, unitSys, inHTML)
        Dim newLine = HTML.Newline(inHTML, 1)
        If Not String.IsNullOrEmpty(report) Then report &= newLine & newLine
        If inHTML Then report = $"<html>{report}</html>"

        Return $"{report}{UnreliableReport(realSite, inHTML)}"
    End Function

    ''' <summary>
    ''' <c>True</c> if any failures were experienced; <c>False</c> otherwise. 
    ''' </summary>
    ''' <value><c>True</c> if any failures were experienced, <c>False</c> otherwise. </value>
    <JsonIgnore>
    Public ReadOnly Property HasReliabilityFailures As Boolean Implements IUnreliableStatistics.HasReliabilityFailures
        Get
            ' Derived from the outage count, so it is excluded from JSON.
            Return _outageDuration.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' As <see cref="IUnreliableStatistics.CopyFrom"/>
    ''' </summary>
    ''' <param name="fromStats"></param>
    Public Sub CopyFrom(fromStats As IUnreliableStatistics) Implements IUnreliableStatistics.CopyFrom
        _operationalDuration = New MinMaxMeanStat(fromStats.OperationalDuration)
        _outageDuration = New MinMaxMeanStat(fromStats.OutageDuration)
        ' Clearing first means entries absent from fromStats do not survive the copy. New
        ' instances are built for each entry, so the two objects do not share statistics.
        _outageAttribution.Clear()
        For Each kvp In fromStats.OutageAttributions
            _outageAttribution.Add(kvp.Key, New MinMaxMeanStat(kvp.Value))
        Next
        _failModeStats.Clear()
        For Each kvp In fromStats.FailureModeStatistics
            _failModeStats.Add(kvp.Key, New FailureModeStatistics(kvp.Value))
        Next
    End Sub

    ''' <summary>
    ''' Saves state information about this class to be generally writable to <paramref name="pe"/>.
    ''' </summary>
    ''' <param name="unrel">The Unreliable that generating these statistics.</param>
    ''' <param name="spec">The spec of <paramref name="unrel"/>.</param>
    ''' <param name="pe">The PropertyEntry to add entries to.</param>
    ''' <param name="dtCat">(optional; default "Failure Statistics") The Property category to assign to the PropertyEntries. </param>
    Public Overridable Sub LoadUnreliableStatProperties(Of FMT As FailureMode)(
                            unrel As IUnreliable(Of FMT), spec As IUnreliable(Of FailureMode),
                            pe As PropertyEntry, Optional dtCat As String = "Failure Statistics") _
                            Implements IUnreliableStatistics.LoadUnreliableStatProperties
        UtilFuncs.LoadUnreliableStatPropertyEntries(unrel, Me, spec, pe, dtCat)
    End Sub

    'Serialization
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        ' These entry names must match the ones read in the deserialization constructor.
        info.AddValue("_outageDuration", _outageDuration)
        info.AddValue("_operationalDuration", _operationalDuration)
        info.AddValue("_outageAttribution", _outageAttribution)
        info.AddValue("_failModeStats", _failModeStats)

    End Sub

#End Region

    ''' <summary>
    ''' Generates a report of the outage statistics.
    ''' </summary>
    ''' <param name="inHTML"></param>
    ''' <returns></returns>
    Public Overridable ReadOnly Property UnreliableReport(Optional inHTML As Boolean = True) As String _
         Implements IUnreliableStatistics.UnreliableReport
        Get
            Dim newLine = HTML.Newline(inHTML, 1)
            Dim t = HTML.Tab(inHTML, 1)
            Dim report As New StringBuilder()
            If inHTML Then report.Append("<html>")
            report.Append(HTML.Bold(GetHeaderText, inHTML)).Append(newLine)
            If inHTML Then report.Append("<hr>")
            Dim numFailures As ULong = _outageDuration.Count
            report.Append(t).Append(HTML.Bold("Count: ", inHTML)).Append(MakePluralPhrase("Total Failure", numFailures, False, True)).Append(newLine)
            Dim timeUnit = Driver.Units.Hour.ToUnitString()
            ' Durations are labelled in hours and rounded to three decimals, so 12.34567 shows as
            ' 12.346.
            Dim totalOutageHours As Double = Math.Round(_outageDuration.Sum, 3)
            report.Append(t).Append(HTML.Bold("Total Downtime (All DBTs): ", inHTML)).Append(MakePluralPhrase(timeUnit, totalOutageHours, False, True, "N")).Append(newLine)
            Dim meanOutageHours As Double = Math.Round(_outageDuration.Mean, 3)
            report.Append(t).Append(HTML.Bold("Mean: ", inHTML)).Append(MakePluralPhrase(timeUnit, meanOutageHours, False, True, "N")).Append(newLine)
            Dim minOutageHours As Double = Math.Round(_outageDuration.Min, 3)
            report.Append(t).Append(HTML.Bold("Min: ", inHTML)).Append(MakePluralPhrase(timeUnit, minOutageHours, False, True, "N")).Append(newLine)
            Dim maxOutageHours As Double = Math.Round(_outageDuration.Max, 3)
            ' The last line has no trailing newline; callers append their own separator.
            report.Append(t).Append(HTML.Bold("Max: ", inHTML)).Append(MakePluralPhrase(timeUnit, maxOutageHours, False, True, "N"))
            If inHTML Then report.Append("</html>")
            Return report.ToString()
        End Get
    End Property

    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        Dim ret As String = "Reliability Statistics:"
        If realSite Is Nothing Then Return ret
        ' Each power-utility outage counts as one DBT occurrence.
        Dim totNumberOfDbts As ULong = realSite.PowerUtilityStatistics.OutageDuration.Count

        Return $"{ret} ({MakePluralPhrase("DBT Occurrence", totNumberOfDbts, False, True)})"

    End Function

#Region "Constructors"

    ''' <summary>
    ''' Empty Construtor
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(copy As IUnreliableStatistics)
        MyBase.New(copy)
        ' The base constructor copies the base data, and CopyFrom then replaces this class's
        ' fields.
        CopyFrom(copy)
    End Sub

    'Deserialization constructor.
    Protected Sub New(info As Runtime.Serialization.SerializationInfo,
                      context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' These names must match the ones written in GetObjectData.
        ExtractClassValue(_outageDuration, "_outageDuration", info, False)
        ExtractClassValue(_operationalDuration, "_operationalDuration", info, False)
        ExtractClassValue(_outageAttribution, "_outageAttribution", info, False)
        ExtractClassValue(_failModeStats, "_failModeStats", info, False)
    End Sub
#End Region

End Class
