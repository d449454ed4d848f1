Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.Json.Serialization
Imports MDT.Statistics
Imports MDT.UtilFuncs
Imports System.Runtime.CompilerServices
Imports Common.Units.Managed
Imports Common.Util.UtilFuncs
Imports Common.Units.Managed.DimensionManager

''' <summary>
''' Statistics for bus realizations.
''' </summary>
<Serializable>
Public Class BusStatistics
    Inherits ResourcedLoadedStatistics
    Implements IVoltageStatistics

#Region "Private Members"
    ''' <summary>
    ''' Backing variable for voltage related statistics
    ''' </summary>
    Private _voltage As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)

#End Region

#Region "IVoltage Implementation Section"
    ''' <summary>
    ''' Interface for setting voltage statistics
    ''' </summary>
    Public Sub SetVoltageStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IVoltageStatistics.SetVoltageStatistics
        _voltage = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Gets the voltage related statistics
    ''' </summary>
    Public ReadOnly Property Voltage As MinMaxWMeanMoment Implements IVoltageStatistics.Voltage
        Get
            Return _voltage
        End Get
    End Property


    ''' <summary>
    ''' Serialization call
    ''' </summary>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
        ' The key "_voltage" must match the one read in the serialization constructor, or the
        ' value is not restored.
        info.AddValue("_voltage", _voltage)
    End Sub

    ''' <summary>
    ''' Outputs the voltage portion of the report
    ''' </summary>
    ''' <param name="unitSys">The units</param>
    ''' <param name="inHTML">Whether or not to output the result in HTML</param>
    Public Overridable ReadOnly Property VoltageReport(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            'Set unit defaults
            unitSys = If(unitSys Is Nothing, Driver.Units.WNTR, unitSys)

            Dim newLine As String = HTML.Newline(inHTML, 1)
            Dim tab As String = HTML.Tab(inHTML, 1)
            ' The leading space keeps the unit apart from the number, as in "240 V".
            Dim unitStr As String = $" {unitSys.UnitOf(DimensionManager.Voltage).ToUnitString(inHTML)}"

            'Set this up as a single repeatable string that handles it all for itself
            Dim result As New StringBuilder
            ' The html tags wrap the report only in HTML mode. Plain text gets neither the tags
            ' nor the rule.
            If inHTML Then result.Append("<html>")
            result.Append(HTML.Bold(GetHeaderText(), inHTML)).Append(newLine)
            If inHTML Then result.Append("<hr>")

            ' Values are rounded to three decimals for display only, so 239.98765 prints as
            ' 239.988. The stored moment keeps full precision.
            Dim mean As Double = Math.Round(_voltage.Mean, 3)
            result.Append(tab).Append(HTML.Bold("Mean: ", inHTML)).Append(mean & unitStr).Append(newLine)

            Dim min As Double = Math.Round(_voltage.Min, 3)
            result.Append(tab).Append(HTML.Bold("Min: ", inHTML)).Append(min & unitStr).Append(newLine)

            Dim max As Double = Math.Round(_voltage.Max, 3)
            result.Append(tab).Append(HTML.Bold("Max: ", inHTML)).Append(max & unitStr).Append(newLine)

            Dim sdf As Double = _voltage.WeightedStandardDeviation
            ' A NaN weighted deviation prints as "----". Any other value is rounded to three
            ' decimals.
            Dim sd As String = UtilFuncs.NaNValueStr(sdf, Function(v) Math.Round(v, 3).ToString, "----")
            result.Append(tab).Append(HTML.Bold("Standard Deviation: ", inHTML)).Append(sd & unitStr)

            If inHTML Then result.Append("</html>")
            Return result.ToString
        End Get
    End Property

    ''' <summary>
    ''' Gets the string report of the voltage statistics with outage count
    ''' </summary>
    ''' <param name="realSite">The ResourcedLoadSiteRealization that will be used for reporting outage frequencies</param>
    ''' <param name="unitSys">The units</param>
    ''' <param name="inHTML">Whether or not to output the result in HTML</param>
    Public Overridable ReadOnly Property VoltageReport(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            ' The report matches the one without a site, except that the header carries the
            ' site's outage count.
            Return VoltageReport(unitSys, inHTML).Replace(GetHeaderText(), GetHeaderText(realSite))
        End Get
    End Property

    ''' <summary>
    ''' Gets whether or not voltage stats have been calculated
    ''' </summary>
    <JsonIgnore>
    Public ReadOnly Property HasVoltageResults As Boolean Implements IVoltageStatistics.HasVoltageResults
        Get
            ' The moment starts out all zero, so this is true only after SetVoltageStatistics has
            ' been given a count above zero.
            Return _voltage.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Loads a Microgird's power statistics into a PropertyEntry
    ''' </summary>
    ''' <param name="pe">The PropertyEntry</param>
    ''' <param name="sr">The associated LoadSiteRealization</param>
    ''' <param name="b">The Bus</param>
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, sr As SiteRealization, b As Bus)
        ' Any of these three being Nothing ends the method with no entries added. The bus b must
        ' not be Nothing, because b.Microgrid is read without a check.
        If sr Is Nothing Then Exit Sub
        Dim pus As PowerUtilityStatistics = sr.PowerUtilityStatistics
        Dim mr As MicrogridRealization = sr?(b.Microgrid)
        If mr Is Nothing Then Exit Sub
        Dim br As BusRealization = mr?.BusRealization(b)
        If br Is Nothing Then Exit Sub

        ' Load-service entries are added only when the bus carries at least one load section.
        If br.LoadSections.Count > 0 Then
            LoadLoadServicePropertyEntries(pus, pe)
        End If
        ' Voltage entries depend on this statistics object having powerflow results, not on the
        ' bus realization.
        If UtilFuncs.HasPowerflowResults(Me) Then
            GetVoltageStatisticProperties(Me, pe)
        End If
        ' Each fuel type is tested on its own, so a bus with diesel and propane generators gets
        ' both sets of use and efficiency entries.
        If br.HasDieselGenerators Then
            LoadDieselUsePropertyEntries(pus, pe, Me)
            LoadDieselEfficiencyPropertyEntries(pus, pe)
        End If
        If br.HasPropaneGenerators Then
            LoadPropaneUsePropertyEntries(pus, pe, Me)
            LoadPropaneEfficiencyPropertyEntries(pus, pe)
        End If
        If br.HasNaturalGasGenerators Then
            LoadNaturalGasUsePropertyEntries(pus, pe, Me)
            LoadNaturalGasEfficiencyPropertyEntries(pus, pe)
        End If
    End Sub

    ''' <summary>
    ''' Loads data into the PropertyEntry for display
    ''' </summary>
    ''' <param name="pe">The PropertyEntry</param>
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry) Implements IVoltageStatistics.LoadPropertyEntries
        ' Unlike the site-based overload, this always adds the voltage entries, even when no
        ' results exist.
        GetVoltageStatisticProperties(Me, pe)
    End Sub
#End Region

#Region "Copy/Serialization Section"

    ''' <summary>
    ''' Gets the header text with the approriate DBT Occurrence info if passed in
    ''' </summary>
    ''' <param name="realSite">The realized site (optional)</param>
    ''' <returns>String</returns>
    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        Dim header As String = "Voltage Statistics:"
        If realSite Is Nothing Then Return header
        Dim anOcc As ULong = realSite.PowerUtilityStatistics.OutageDuration.Count
        ' The count shown is the number of recorded outage durations for the site.
        Return header & " (" & MakePluralPhrase("DBT Occurrence", anOcc, False, True) & ")"
    End Function

    ''' <summary>
    ''' Creates a new set of BusStatistics
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a new set of BusStatistics as a copy of another set
    ''' </summary>
    ''' <param name="copy">The statistics to copy from</param>
    Public Sub New(copy As BusStatistics)
        MyBase.New(copy)
        ' A new moment is built, so the copy and the source never share one instance.
        _voltage = New MinMaxWMeanMoment(copy._voltage)
    End Sub

    ''' <summary>
    ''' Creates a new set of BusStatistics from the values provided in the info
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        ' This reads the "_voltage" key written by GetObjectData, so both names must change
        ' together.
        ExtractClassValue(_voltage, "_voltage", info, False)
    End Sub
#End Region

End Class
