Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.Json.Serialization
Imports MDT.Statistics
Imports Common.Units.Managed
Imports MDT.UtilFuncs
Imports Common.Util.UtilFuncs

''' <summary>
''' Base statistics for flow components that can be overloaded
''' </summary>
<Serializable>
Public MustInherit Class CapacityLimitedStatistics
    Inherits Statistics
    Implements ICapacityLimitedStatistics

#Region "Private Members"

    ''' <summary>
    ''' Backing variable for overload related statistics
    ''' </summary>
    Private _overload As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)

    ''' <summary>
    ''' Backing variable for overload periods related statistics
    ''' </summary>
    Private _overloadPeriods As New MinMaxMeanMoment(0, 0, 0, 0, 0)

    ''' <summary>
    ''' The histogram recording of minutes(or time intervals) of overload that
    ''' were experienced during this portion of the event
    ''' </summary>
    Public Property OverloadHistogram As HistogramStat = New HistogramStat() Implements ICapacityLimitedStatistics.OverloadHistogram
#End Region

#Region "ICapacityLimited"
    ''' <summary>
    ''' Gets whether or not overload stats have been calculated
    ''' </summary>
    ''' <returns>Boolean</returns>
    <JsonIgnore>
    Public ReadOnly Property HasCapacityOverloads As Boolean Implements ICapacityLimitedStatistics.HasCapacityOverloads
        Get
            ' True only once SetOverloadStatistics has been given a count above zero. The
            ' zero-filled default reports false.
            Return _overload.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Gets the overall string report of overload results with no outage or measure stats
    ''' called by the W(M)ORST sheets
    ''' </summary>
    ''' <param name="inHTML">Whether the output should be in html format</param>
    ''' <returns>String</returns>
    Public Overridable ReadOnly Property OverloadReport(Optional inHTML As Boolean = True) As String Implements ICapacityLimitedStatistics.OverloadReport
        Get
            Dim newLine As String = HTML.Newline(inHTML, 1)
            Dim tab As String = HTML.Tab(inHTML, 1)
            ' Overload values are always labeled in kilowatts, whatever unit system is in use
            ' elsewhere.
            Dim unitStr As String = $" {UnitManager.Kilowatt().ToUnitString(inHTML)}"

            'Set this up as a single repeatable string that handles it all for itself
            Dim result As New StringBuilder
            If inHTML Then result.Append("<html>")
            result.Append(HTML.Bold(GetHeaderText(), inHTML)).Append(newLine)
            If inHTML Then result.Append("<hr>")

            Dim ct As ULong = _overload.Count
            ' The count is the number of overload samples in the moment. It is not a number of
            ' distinct outages.
            result.Append(tab).Append(HTML.Bold("Count: ", inHTML)).Append($"{MakePluralPhrase("Total Overload", ct, False, True)}").Append(newLine)

            Dim mean As Double = Math.Round(_overload.Mean, 3)
            result.Append(tab).Append(HTML.Bold("Mean: ", inHTML)).Append(mean).Append(unitStr).Append(newLine)

            Dim min As Double = Math.Round(_overload.Min, 3)
            result.Append(tab).Append(HTML.Bold("Min: ", inHTML)).Append(min).Append(unitStr).Append(newLine)

            Dim max As Double = Math.Round(_overload.Max, 3)
            result.Append(tab).Append(HTML.Bold("Max: ", inHTML)).Append(max).Append(unitStr)

            If inHTML Then result.Append("</html>")
            Return result.ToString
        End Get
    End Property

    ''' <summary>
    ''' Gets the overall string report of overload related statistics with
    ''' outage frequencies. Called by the MORE sheet
    ''' </summary>
    ''' <param name="realSite">The ResourcedLoadSiteRealization that will be used for reporting outage frequencies</param>
    ''' <param name="inHTML">Whether the output should be in html format</param>
    ''' <returns>String</returns>
    Public Overridable ReadOnly Property OverloadReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements ICapacityLimitedStatistics.OverloadReport
        Get
            Dim newLine As String = HTML.Newline(inHTML, 1)
            ' The overload lines are taken from the report without a site, so both versions show
            ' the same count, mean, min and max.
            Dim result As String = OverloadReport(inHTML)
            ' The plain report is built first. Its header is then found by exact text and replaced
            ' with the site header that carries the occurrence count. Both sides come from
            ' GetHeaderText, so they stay in step.
            result = result.Replace(GetHeaderText(), GetHeaderText(realSite))

            Dim summary As New StringBuilder(result)
            If inHTML Then summary.Append("<html>")
            With realSite.PowerUtilityStatistics
                Dim sum As ULong = .OutageDuration.Sum
                Dim ct As ULong = .OutageDuration.Count
                Dim avg As Double = .OutageDuration.Mean
                summary.Append(newLine).Append(newLine)
                '======================================================================================================================================
                ' Chance of overload and droop/overload properties
                Dim overloadCt As ULong = _overloadPeriods.Count
                ' The ratio is worked out in floating point, so 2 outages with overload over 5 DBT occurrences
                ' shows 40% and not 0. Math.Min caps it at 1, so 7 over 5 shows 100%.
                Dim likelihood As Double = If(ct = 0UL, 0.0, Math.Min(overloadCt / ct, 1))
                summary.Append(HTML.Bold("Likelihood of any overloads during DBT: ", inHTML)).Append(likelihood.ToString("0.##%")).Append(newLine)
                '======================================================================================================================================
            End With
            If inHTML Then summary.Append("</html>")

            Return summary.ToString
        End Get
    End Property

    ''' <summary>
    ''' Sets the statistics related to measures capacity applied to the operation of the component
    ''' </summary>
    Public Sub SetOverloadStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements ICapacityLimitedStatistics.SetOverloadStatistics
        ' The whole moment is replaced, not merged. Each call discards earlier overload values.
        _overload = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Sets the statistics related to measures capacity applied to the operation of the component over multiple periods
    ''' </summary>
    ''' <param name="min">The minimum of deployment minutes over all outages</param>
    ''' <param name="max">The maximum of deployment minutes over all outages</param>
    ''' <param name="sum">The total deployment minutes over all outages</param>
    ''' <param name="count">The number of outages that experienced capacity deployment</param>
    ''' <param name="variance">The variance of statistics for this measure over all outages.</param>
    Public Sub SetOverloadPeriodStatistics(min As Double, max As Double, sum As Double, count As ULong, variance As Double) Implements ICapacityLimitedStatistics.SetOverloadPeriodStatistics
        ' Per the parameter notes, count here is outages that had overload, and sum is total
        ' minutes across all of them.
        _overloadPeriods = New MinMaxMeanMoment(min, max, sum, count, variance)
    End Sub

    ''' <summary>
    ''' Gets the overload related statistics
    ''' </summary>
    Public ReadOnly Property Overload As MinMaxWMeanMoment Implements ICapacityLimitedStatistics.Overload
        Get
            Return _overload
        End Get
    End Property

    ''' <summary>
    ''' Gets the overload periods related statistics
    ''' </summary>
    ''' <returns>MinMaxMeanMoment</returns>
    Public ReadOnly Property OverloadPeriods As MinMaxMeanMoment Implements ICapacityLimitedStatistics.OverloadPeriods
        Get
            Return _overloadPeriods
        End Get
    End Property

    ''' <summary>
    ''' Load the capacity portions of the statistics into the PropertyEntry
    ''' </summary>
    ''' <param name="puStats">The power utility stats used to load some properites</param>
    ''' <param name="pe">The PropertyEntry</param>
    Public Overridable Sub LoadCapacityLimitedStatProperties(puStats As PowerUtilityStatistics, pe As PropertyEntry) Implements ICapacityLimitedStatistics.LoadCapacityLimitedStatProperties
        ' The display entries are filled through the shared helper, with this instance as the
        ' source.
        LoadCapacityLimitedPropertyEntries(Me, puStats, pe)
    End Sub

#End Region

#Region "Copy/Serialization Section"
    ''' <summary>
    ''' Report the values of this instance for serialization
    ''' </summary>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
        ' The keys "_overload" and "_overloadHist" must match those read back in the serialization
        ' constructor.
        info.AddValue("_overload", _overload)
        ' The histogram is stored under "_overloadHist", the name read back in the serialization
        ' constructor.
        info.AddValue("_overloadHist", OverloadHistogram)
        info.AddValue("_overloadPeriods", _overloadPeriods)
    End Sub

    ''' <summary>
    ''' Gets the header text with the approriate DBT Occurrence info if passed in
    ''' </summary>
    ''' <param name="realSite">The realized site (optional)</param>
    ''' <returns>String</returns>
    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        Dim header As String = "Overload Statistics:"
        If realSite Is Nothing Then Return header
        Dim anOcc As ULong = realSite.PowerUtilityStatistics.OutageDuration.Count
        Return header & " (" & MakePluralPhrase("DBT Occurrence", anOcc, False, True) & ")"
    End Function

    ''' <summary>
    ''' Instantiates a new instance with 0 values
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    Public Sub New(copy As CapacityLimitedStatistics)
        MyBase.New(copy)
        _overload = New MinMaxWMeanMoment(copy._overload)
        _overloadPeriods = New MinMaxMeanMoment(copy._overloadPeriods)
        OverloadHistogram = New HistogramStat(copy.OverloadHistogram)
    End Sub

    ''' <summary>
    ''' Instantiate a new instance with values from info
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        ' This reads the keys written by GetObjectData. Renaming one side without the other leaves
        ' the default values in place.
        ExtractClassValue(_overload, "_overload", info, False)
        ExtractClassValue(OverloadHistogram, "_overloadHist", info, False)
        ExtractClassValue(_overloadPeriods, "_overloadPeriods", info, False)
    End Sub
#End Region

End Class
