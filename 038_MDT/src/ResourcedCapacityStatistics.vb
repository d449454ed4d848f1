#Region "Option Statements"

Option Explicit On
Option Infer On
Option Strict On

#End Region

Imports System.Text
Imports UnrelStats = MDT.UnreliableStatistics

''' <summary>
''' Keeps two groups of statistics side by side: capacity overloads, held in this class's own fields
''' and set only as whole values, and reliability statistics, handed off to the wrapped UnrelStats
''' object. The class implements both interfaces by routing each member to one group or the other.
''' </summary>
<Serializable()>
Public MustInherit Class ResourcedCapacityStatistics
    Inherits Statistics
    Implements IUnreliableStatistics
    Implements ICapacityLimitedStatistics

    ''' <summary>
    ''' This field is read directly by every getter but written only through ValidateUnrelStats or
    ''' CopyFrom. Until one of those runs, reads return whatever the shared EMPTY instance holds.
    ''' </summary>
    <Json.Serialization.JsonPropertyName("UnreliableStats")>
    Private _unrelStats As UnrelStats = UnrelStats.EMPTY

    ''' <summary>
    ''' Starts at zero with a count of zero, so HasCapacityOverloads is False and the report shows
    ''' zeros until SetOverloadStatistics is called.
    ''' </summary>
    Private _overLoad As New MinMaxWMeanMoment(
            min:=0,
            max:=0,
            sum:=0,
            count:=0,
            sumOfWeights:=0,
            weightedSum:=0,
            weightedMean:=0,
            weightedVariance:=0)

    ''' <summary>
    ''' Overload period durations, which OverloadReport shows in hours. Like _overLoad it starts
    ''' with a count of zero, but HasCapacityOverloads never looks at it.
    ''' </summary>
    Private _overloadPeriods As New MinMaxMeanMoment(min:=0,
                                                     max:=0,
                                                     sum:=0,
                                                     count:=0,
                                                     variance:=0)

    ''' <summary>
    ''' Each instance gets its own histogram here. The copy constructor replaces it with a copy, and
    ''' serialization writes it under the key "_overloadHist".
    ''' </summary>
    Public Property OverloadHistogram() As HistogramStat = New HistogramStat Implements ICapacityLimitedStatistics.OverloadHistogram

    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property HasCapacityOverloads As Boolean Implements ICapacityLimitedStatistics.HasCapacityOverloads
        Get
            ' Only the overload count decides this. If overload periods have been set but
            ' _overLoad still has a count of zero, the result is still False.
            Return _overLoad.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Passes this object and the utility statistics on to the shared helper, which fills pe with
    ''' the capacity-limited entries.
    ''' </summary>
    Public Overridable Sub LoadCapacityLimitedStatProperties(puStats As PowerUtilityStatistics, pe As PropertyEntry)  Implements ICapacityLimitedStatistics.LoadCapacityLimitedStatProperties
        UtilFuncs.LoadCapacityLimitedPropertyEntries(Me, puStats, pe)
    End Sub

    ''' <summary>
    ''' gets a string that summarizes the overload statistics
    ''' </summary>
    ''' <param name="inHTML"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property OverloadReport(Optional inHTML As Boolean = True) As String Implements ICapacityLimitedStatistics.OverloadReport
        Get
            ' The inHTML flag drives all of the formatting. It picks markup or plain-text
            ' separators, and it also decides whether the html wrapper and the horizontal rule are
            ' written.
            Dim nline As String = Common.Util.UtilFuncs.HTML.Newline(inHTML)
            Dim tab As String = Common.Util.UtilFuncs.HTML.Tab(inHTML)

            Dim sb As New Text.StringBuilder
            If inHTML Then
                sb.Append("<html>")
            End If
            ' Called with no site, GetHeaderText returns the plain heading. The site overload of
            ' OverloadReport searches for this exact text, so changing the heading here also
            ' changes what that Replace call can find.
            sb.Append(Common.Util.UtilFuncs.HTML.Bold(GetHeaderText, inHTML)).Append(nline)
            If inHTML Then
                sb.Append("<hr>")
            End If

            ' The count is written as a plural phrase. Mean, Min and Max are rounded to three
            ' decimals, so 12.34567 is shown as 12.346 kW.
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Count: ", inHTML)).Append(Common.Util.UtilFuncs.MakePluralPhrase("Total Overload", _overLoad.Count, False)).Append(nline)
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Mean: ", inHTML)).Append(Math.Round(_overLoad.Mean, 3)).Append(" kW").Append(nline)
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Min: ", inHTML)).Append(Math.Round(_overLoad.Min, 3)).Append(" kW").Append(nline)
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Max: ", inHTML)).Append(Math.Round(_overLoad.Max, 3)).Append(" kW").Append(nline).Append(nline)

            ' This block follows the same pattern as the overload block but uses _overloadPeriods
            ' and hours. The last line ends with no newline, so the site overload starts its
            ' addendum with two newlines.
            sb.Append(Common.Util.UtilFuncs.HTML.Bold("Overload Periods", inHTML)).Append(nline)
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Count: ", inHTML)).Append(Common.Util.UtilFuncs.MakePluralPhrase("Total Overload Period", _overloadPeriods.Count, False)).Append(nline)
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Mean: ", inHTML)).Append(Math.Round(_overloadPeriods.Mean, 3)).Append(" Hrs").Append(nline)
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Min: ", inHTML)).Append(Math.Round(_overloadPeriods.Min, 3)).Append(" Hrs").Append(nline)
            sb.Append(tab).Append(Common.Util.UtilFuncs.HTML.Bold("Max: ", inHTML)).Append(Math.Round(_overloadPeriods.Max, 3)).Append(" Hrs")
            If inHTML Then
                sb.Append("</html>")
            End If
            Return sb.ToString
        End Get
    End Property

    ''' <summary>
    ''' gets an overload report with addendum for reliability statistics from the supplied site realization
    ''' </summary>
    ''' <param name="realSite"></param>
    ''' <param name="inHTML"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Json.Serialization.JsonIgnore>
    Overridable ReadOnly Property OverloadReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements ICapacityLimitedStatistics.OverloadReport
        Get
            ' Uses the same inHTML flag as the plain report, so the addendum's line breaks match
            ' the text it is appended to.
            Dim nline As String = Common.Util.UtilFuncs.HTML.Newline(inHTML)
            ' Builds on the plain report and swaps its generic heading for the site heading.
            ' Replace changes every occurrence of the heading text.
            Dim bstr As String = OverloadReport(inHTML)
            ' The replacement heading adds the site's outage occurrence count in parentheses. That
            ' count comes from realSite.PowerUtilityStatistics.OutageDuration.Count.
            bstr = bstr.Replace(GetHeaderText, GetHeaderText(realSite))

            Dim sb As New Text.StringBuilder(bstr)

            If inHTML Then sb.Append("<html>")
            ' Every outage figure in this block comes from the site's power utility statistics,
            ' not from this object's own _unrelStats.
            With realSite.PowerUtilityStatistics
                Dim rsEh = .OutageDuration.Sum
                ' This occurrence count is the denominator of the likelihood shown below. When it
                ' is zero, the If returns 0.0, so no division takes place.
                Dim rsEhc = .OutageDuration.Count
                Dim rsEhMean = .OutageDuration.Mean
                sb.Append(nline).Append(nline)

                ' Despite the name, this holds a count of overload periods. The ratio is worked
                ' out only in the Append call below.
                Dim AnyRate = _overloadPeriods.Count

                ' Overload periods per outage occurrence, capped at 1, and 0 with no occurrence.
                ' For example, 1 period over 4 occurrences shows 25%, and 3 over 2 shows 100%.
                sb.Append(Common.Util.UtilFuncs.HTML.Bold("Likelihood of any overloads during DBT: ", inHTML)).Append(If(rsEhc = 0, 0.0, Math.Min(AnyRate / rsEhc, 1)).ToString("0.##%")).Append(nline)

            End With

            If inHTML Then sb.Append("</html>")
            Return sb.ToString
        End Get
    End Property


    ''' <summary>
    ''' Replaces the whole overload moment instead of adding a sample to it. A count above zero
    ''' turns HasCapacityOverloads to True, and setting a count of zero turns it back to False.
    ''' </summary>
    Public Sub SetOverloadStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements ICapacityLimitedStatistics.SetOverloadStatistics
        _overLoad = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Replaces only the period moment. _overLoad is left as it was, so the two can be set
    ''' independently and in either order.
    ''' </summary>
    Public Sub SetOverloadPeriodStatistics(min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ICapacityLimitedStatistics.SetOverloadPeriodStatistics
        _overloadPeriods = New MinMaxMeanMoment(min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Goes through ValidateUnrelStats, so the first reliability write on an object still holding
    ''' EMPTY gives it a private instance before storing anything.
    ''' </summary>
    Public Sub SetFailureModeStatistics(failMode As FailureMode, stats As FailureModeStatistics) Implements IUnreliableStatistics.SetFailureModeStatistics
        ValidateUnrelStats().SetFailureModeStatistics(failMode, stats)
    End Sub

    Public ReadOnly Property Overload As MinMaxWMeanMoment Implements ICapacityLimitedStatistics.Overload
        Get
            Return _overLoad
        End Get
    End Property

    Public ReadOnly Property OverloadPeriods As MinMaxMeanMoment Implements ICapacityLimitedStatistics.OverloadPeriods
        Get
            Return _overloadPeriods
        End Get
    End Property

    ''' <summary>
    ''' This is a read, so it does not call ValidateUnrelStats. Before any write, it returns the
    ''' dictionary of the shared EMPTY instance.
    ''' </summary>
    ReadOnly Property FailureModeStatistics As Common.Collections.IReadOnlyDictionary(Of Guid, FailureModeStatistics) Implements IUnreliableStatistics.FailureModeStatistics
        Get
            Return _unrelStats.FailureModeStatistics
        End Get
    End Property

    ''' <summary>
    ''' The lookup is passed straight on. What happens for a failure mode with no entry is decided
    ''' by UnrelStats.
    ''' </summary>
    Public ReadOnly Property FailureModeStatistics(ofFailMode As FailureMode) As FailureModeStatistics Implements IUnreliableStatistics.FailureModeStatistics
        Get
            Return _unrelStats.FailureModeStatistics(ofFailMode)
        End Get
    End Property

    ''' <summary>
    ''' Like every setter on the reliability side, this writes through ValidateUnrelStats and never
    ''' touches _unrelStats directly.
    ''' </summary>
    Public Sub SetOutageDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageDurationStatistics
        ValidateUnrelStats().SetOutageDurationStatistics(min, max, sum, count)
    End Sub

    Public Sub SetOperationalDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOperationalDurationStatistics
        ValidateUnrelStats().SetOperationalDurationStatistics(min, max, sum, count)
    End Sub

    ''' <summary>
    ''' ValidateUnrelStats is called here without parentheses. It is still the same function call,
    ''' so the EMPTY replacement still happens.
    ''' </summary>
    Public Sub SetOutageAttributionStatistics(failMode As FailureMode, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
        ValidateUnrelStats.SetOutageAttributionStatistics(failMode, min, max, sum, count)
    End Sub

    ''' <summary>
    ''' Same path as the FailureMode overload, keyed by a fragility curve instead.
    ''' </summary>
    Public Sub SetOutageAttributionStatistics(fragCurve As FragilityCurve, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
        ValidateUnrelStats.SetOutageAttributionStatistics(fragCurve, min, max, sum, count)
    End Sub


    ''' <summary>
    ''' This getter and the ones that follow are JsonIgnore'd because they only pass values through.
    ''' Their data reaches JSON inside the UnreliableStats property.
    ''' </summary>
    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property OutageDuration As MinMaxMeanStat Implements IUnreliableStatistics.OutageDuration
        Get
            Return _unrelStats.OutageDuration
        End Get
    End Property

    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property OperationalDuration As MinMaxMeanStat Implements IUnreliableStatistics.OperationalDuration
        Get
            Return _unrelStats.OperationalDuration
        End Get
    End Property

    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property OutageAttributions As Common.Collections.IReadOnlyDictionary(Of Guid, MinMaxMeanStat) Implements IUnreliableStatistics.OutageAttributions
        Get
            Return _unrelStats.OutageAttributions
        End Get
    End Property

    Public ReadOnly Property OutageAttribution(forMode As FailureMode) As MinMaxMeanStat Implements IUnreliableStatistics.OutageAttribution
        Get
            Return _unrelStats.OutageAttribution(forMode)
        End Get
    End Property

    ''' <summary>
    ''' The answer comes entirely from the wrapped statistics. The overload fields play no part in
    ''' it.
    ''' </summary>
    <Json.Serialization.JsonIgnore>
    Public ReadOnly Property HasReliabilityFailures As Boolean Implements IUnreliableStatistics.HasReliabilityFailures
        Get
            Return _unrelStats.HasReliabilityFailures
        End Get
    End Property

    ''' <summary>
    ''' Both reliability reports come from _unrelStats alone. No overload data is added to them
    ''' here.
    ''' </summary>
    Public Overridable ReadOnly Property UnreliableReport(Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
        Get
            Return _unrelStats.UnreliableReport(inHTML)
        End Get
    End Property

    Public Overridable ReadOnly Property UnreliableReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
        Get
            Return _unrelStats.UnreliableReport(realSite, inHTML)
        End Get
    End Property

    ''' <summary>
    ''' Always builds a new instance from fromStats, which replaces EMPTY or any private instance
    ''' already held. The overload fields are left untouched.
    ''' </summary>
    Public Sub CopyFrom(fromStats As IUnreliableStatistics) Implements IUnreliableStatistics.CopyFrom
        _unrelStats = New UnrelStats(fromStats)
    End Sub


    ''' <summary>
    ''' Forwards the type parameter and passes this object as the statistics source. dtCat defaults
    ''' to "Failure Statistics".
    ''' </summary>
    Public Overridable Sub LoadUnreliableStatProperties(Of FMT As FailureMode)(unrel As IUnreliable(Of FMT), spec As IUnreliable(Of FailureMode), pe As PropertyEntry, Optional dtCat As String = "Failure Statistics") Implements IUnreliableStatistics.LoadUnreliableStatProperties
        UtilFuncs.LoadUnreliableStatPropertyEntries(Of FMT)(unrel, Me, spec, pe, dtCat)
    End Sub


    ''' <summary>
    ''' These key names must match the ones extracted in the deserialization constructor.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        ' The base data is written first, in the same order as the base call in the
        ' deserialization constructor.
        MyBase.GetObjectData(info, context)
        info.AddValue("_unrelStats", _unrelStats)
        info.AddValue("_overLoad", _overLoad)
        info.AddValue("_overloadPeriods", _overloadPeriods)
        info.AddValue("_overloadHist", OverloadHistogram)
    End Sub

    ''' <summary>
    ''' This is Protected so that subclasses also write through it. It returns the field itself, so
    ''' changes made through the result land in this object's statistics.
    ''' </summary>
    Protected Function ValidateUnrelStats() As UnreliableStatistics

        ' EMPTY is one shared instance. Writing through it would change every object still holding
        ' it, so a private instance replaces it before any write.
        If _unrelStats Is UnrelStats.EMPTY Then
            _unrelStats = New UnrelStats
        End If

        Return _unrelStats

    End Function

    ''' <summary>
    ''' With no site realization only the plain heading is returned. Otherwise the count of outage
    ''' occurrences is appended in parentheses.
    ''' </summary>
    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        ' This text must stay identical in both branches, because the site report finds it in the
        ' plain report by plain string matching.
        Dim heading = "Overload Statistics:"
        If realSite Is Nothing Then
            Return heading
        End If

        With realSite.PowerUtilityStatistics
            Dim Ehc = .OutageDuration.Count
            ' The count is read the same way as the likelihood denominator in OverloadReport, so
            ' the heading and the percentage use the same occurrence count.
            Return $"{heading} ({Common.Util.UtilFuncs.MakePluralPhrase("DBT Occurrence", Ehc, False)})"
        End With

    End Function


    ''' <summary>
    ''' All fields keep their initializers: EMPTY reliability statistics, zeroed moments and an
    ''' empty histogram.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(copy As ResourcedCapacityStatistics)
        ' The base class copies its own state first. Only this class's fields are handled below.
        MyBase.New(copy)

        ' If the source still holds the shared EMPTY, this copy keeps the field's initial EMPTY
        ' instead of creating an instance.
        If Not copy._unrelStats Is UnreliableStatistics.EMPTY Then
            _unrelStats = New UnreliableStatistics(copy._unrelStats)
        End If

        ' Each moment is built new from the source's value through its copy constructor, so later
        ' Set calls on one object replace only that object's field.
        _overLoad = New MinMaxWMeanMoment(copy._overLoad)
        _overloadPeriods = New MinMaxMeanMoment(copy._overloadPeriods)
        ' The histogram is rebuilt in the same way instead of being assigned from the source
        ' directly.
        OverloadHistogram = New HistogramStat(copy.OverloadHistogram)

    End Sub

    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        ' The base class reads its own entries first, which matches the order used by
        ' GetObjectData.
        MyBase.New(info, context)

        ' These keys are the ones written by GetObjectData. If an entry is not extracted, the
        ' field keeps its initial value: EMPTY, zeros or a new histogram.
        Statistics.ExtractClassValue(_unrelStats, "_unrelStats", info)

        ' The keys "_overLoad", "_overloadPeriods" and "_overloadHist" must stay the same as those
        ' written by GetObjectData.
        Statistics.ExtractClassValue(_overLoad, "_overLoad", info)
        Statistics.ExtractClassValue(_overloadPeriods, "_overloadPeriods", info)
        Statistics.ExtractClassValue(OverloadHistogram, "_overloadHist", info)

    End Sub


End Class
