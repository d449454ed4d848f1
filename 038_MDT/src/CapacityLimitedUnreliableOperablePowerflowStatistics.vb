Imports System.Runtime.Serialization
Imports System.Text
Imports System.Runtime.CompilerServices
Imports System.Text.Json.Serialization
Imports MDT.Statistics
Imports Common.Units.Managed
Imports Common.Util.UtilFuncs
Imports MDT.UtilFuncs

''' <summary>
''' Statistics for Line circuit components
''' </summary>
<Serializable>
Public Class CapacityLimitedUnreliableOperablePowerflowStatistics
    Inherits CapacityLimitedUnreliableOperableStatistics
    Implements IPowerflowStatistics

#Region "Private Members"

    ''' <summary>
    ''' Backing variable for power related statistics
    ''' </summary>
    Private _power As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)

    ''' <summary>
    ''' Backing variable for current related statistics
    ''' </summary>
    Private _current As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)

    ''' <summary>
    ''' Backing variable for losses related statistics
    ''' </summary>
    Private _losses As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)

#End Region

#Region "IPowerflow"

    ''' <summary>
    ''' Sets the statistics related to power flowing through the line
    ''' </summary>
    Public Sub SetPowerStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IPowerflowStatistics.SetPowerStatistics
        ' Each setter replaces its whole moment, so a later call discards earlier power values.
        _power = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Sets the statistics related to current flowing through the line
    ''' </summary>
    Public Sub SetCurrentStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IPowerflowStatistics.SetCurrentStatistics
        ' This replaces the whole current moment, in the same way as the power setter.
        _current = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Sets the statistics related to losses related to the line
    ''' </summary>
    Public Sub SetLossStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IPowerflowStatistics.SetLossStatistics
        ' Losses are stored in the unit their readers expect. The report and property entries
        ' multiply by 1000 to show watts.
        _losses = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Gets whether or not powerflow stats have been calculated
    ''' </summary>
    <JsonIgnore>
    Public ReadOnly Property HasPowerflowResults As Boolean Implements IPowerflowStatistics.HasPowerflowResults
        Get
            ' Only the power count is checked. Current and loss moments are assumed to be set
            ' alongside power.
            Return _power.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Gets the overall string report of powerflow results, as well as losses for both
    ''' normal sheets and outage sheets - called by SIMM
    ''' </summary>
    ''' <param name="inHTML">Whether the output should be in html format</param>
    ''' <param name="includeLosses">Whether the losses metric should be included in the output</param>
    Public Overridable ReadOnly Property PowerflowReport(Optional inHTML As Boolean = True, Optional includeLosses As Boolean = True) As String Implements IPowerflowStatistics.PowerflowReport
        Get
            Dim newLine As String = HTML.Newline(inHTML, 1)
            Dim tab As String = HTML.Tab(inHTML, 1)

            'Set this up as a single repeatable string that handles it all for itself
            Dim result As New StringBuilder
            If inHTML Then result.Append("<html>")
            result.Append(HTML.Bold(GetHeaderText(), inHTML)).Append(newLine)
            If inHTML Then result.Append("<hr>")

            '=====================================================================================================================================================================
            '    Power Summary
            '=====================================================================================================================================================================
            Dim mean As Double = Math.Round(_power.Mean, 3)
            result.Append(HTML.Bold("Power: ", inHTML)).Append(newLine)
            ' Units here are fixed text ("kW", "Amps", "W"). They are not taken from a unit system
            ' as in the voltage and overload reports.
            result.Append(tab).Append(HTML.Bold("Mean: ", inHTML)).Append(mean).Append(" kW").Append(newLine)

            Dim min As Double = Math.Round(_power.Min, 3)
            result.Append(tab).Append(HTML.Bold("Min: ", inHTML)).Append(min).Append(" kW").Append(newLine)

            Dim max As Double = Math.Round(_power.Max, 3)
            result.Append(tab).Append(HTML.Bold("Max: ", inHTML)).Append(max).Append(" kW").Append(newLine)

            Dim sdf As Double = _power.WeightedStandardDeviation
            Dim sd As String = UtilFuncs.NaNValueStr(sdf, Function(v) Math.Round(v, 3).ToString, "----")
            result.Append(tab).Append(HTML.Bold("Standard Deviation: ", inHTML)).Append(sd).Append(" kW")


            ' Two line breaks leave a blank line between the power and current sections. The
            ' losses section is separated the same way.
            result.Append(newLine).Append(newLine)
            '=====================================================================================================================================================================
            '    Current Summary
            '=====================================================================================================================================================================
            mean = Math.Round(_current.Mean, 3)
            result.Append(HTML.Bold("Current: ", inHTML)).Append(newLine)
            result.Append(tab).Append(HTML.Bold("Mean: ", inHTML)).Append(mean).Append(" Amps").Append(newLine)

            min = Math.Round(_current.Min, 3)
            result.Append(tab).Append(HTML.Bold("Min: ", inHTML)).Append(min).Append(" Amps").Append(newLine)

            max = Math.Round(_current.Max, 3)
            result.Append(tab).Append(HTML.Bold("Max: ", inHTML)).Append(max).Append(" Amps").Append(newLine)

            sdf = _current.WeightedStandardDeviation
            sd = UtilFuncs.NaNValueStr(sdf, Function(v) Math.Round(v, 3).ToString, "----")

            result.Append(tab).Append(HTML.Bold("Standard Deviation: ", inHTML)).Append(sd).Append(" Amps")

            ' When losses are left out, the report ends right after the current section.
            If Not includeLosses Then Return result.Append(If(inHTML, "</html>", "")).ToString()

            result.Append(newLine)
            result.Append(newLine)
            '=====================================================================================================================================================================
            '    Watts Lost
            '=====================================================================================================================================================================
            result.Append(HTML.Bold("Losses:", inHTML)).Append(newLine)
            ' Losses are multiplied by 1000 to print in watts, so a stored 0.0125 shows as 12.5 W.
            ' Min, max and deviation use the same factor.
            mean = Math.Round(_losses.Mean * 1000, 3)
            result.Append(tab).Append(HTML.Bold("Mean: ", inHTML)).Append(mean).Append(" W").Append(newLine)

            min = Math.Round(_losses.Min * 1000, 3)
            result.Append(tab).Append(HTML.Bold("Min: ", inHTML)).Append(min).Append(" W").Append(newLine)

            max = Math.Round(_losses.Max * 1000, 3)
            result.Append(tab).Append(HTML.Bold("Max: ", inHTML)).Append(max).Append(" W").Append(newLine)

            sdf = _losses.WeightedStandardDeviation
            ' The scaling happens inside the formatter, so the NaN test sees the raw deviation and
            ' a NaN still prints "----".
            sd = UtilFuncs.NaNValueStr(sdf, Function(v) Math.Round(v * 1000, 3).ToString, "----")
            result.Append(tab).Append(HTML.Bold("Standard Deviation: ", inHTML)).Append(sd).Append(" W")

            If inHTML Then result.Append("</html>")
            Return result.ToString
        End Get
    End Property

    ''' <summary>
    ''' Gets the overall string report of powerflow results, as well as losses for both
    ''' normal sheets and outage sheets.
    ''' </summary>
    ''' <param name="realSite">The ResourcedLoadSiteRealization that will be used for reporting outage frequencies</param>
    ''' <param name="inHTML">Whether the output should be in html format</param>
    ''' <param name="includeLosses">Whether losses should be included</param>
    Public Overridable ReadOnly Property PowerflowReport(realSite As SiteRealization, Optional inHTML As Boolean = True, Optional includeLosses As Boolean = True) As String Implements IPowerflowStatistics.PowerflowReport
        Get
            ' The site argument adds the outage occurrence count to the header. The rest equals
            ' the report built from inHTML and includeLosses alone.
            Return PowerflowReport(inHTML, includeLosses).Replace(HTML.Bold(GetHeaderText(), inHTML), HTML.Bold(GetHeaderText(realSite), inHTML))
        End Get
    End Property

    ''' <summary>
    ''' Gets the power related statistics
    ''' </summary>
    Public ReadOnly Property Power As MinMaxWMeanMoment Implements IPowerflowStatistics.Power
        Get
            Return _power
        End Get
    End Property

    ''' <summary>
    ''' Gets the current related statistics
    ''' </summary>
    Public ReadOnly Property Current As MinMaxWMeanMoment Implements IPowerflowStatistics.Current
        Get
            Return _current
        End Get
    End Property

    ''' <summary>
    ''' Gets the loss related statistics
    ''' </summary>
    Public ReadOnly Property Losses As MinMaxWMeanMoment Implements IPowerflowStatistics.Losses
        Get
            Return _losses
        End Get
    End Property

    ''' <summary>
    ''' Loads data into the PropertyEntry for display
    ''' </summary>
    ''' <param name="unrel">The IUnreliable interface from which to get FMT-specific unreliable stats.</param>
    ''' <param name="spec">The specified IUnreliable to reference if the primary "unrel" is a substitute. Otherwise, Nothing.</param>
    ''' <param name="puStats">The power utility stats for the line's microgrid</param>
    ''' <param name="pe">The PropertyEntry to modify</param>
    Public Overridable Sub LoadCapacityLimitedUnreliableOperablePowerflowStatisticsPropertyEntries(Of FMT As FailureMode)(unrel As IUnreliable(Of FMT), spec As IUnreliable(Of FailureMode), puStats As PowerUtilityStatistics, pe As PropertyEntry, Optional dtCat As String = "Failure Statistics", Optional otCat As String = "Operating Statistics", Optional withLosses As Boolean = True)
        'Load the initial stats
        LoadCapacityLimitedUnreliableOperableStatisticsPropertyEntries(unrel, spec, puStats, pe, dtCat, otCat)
        'Load the powerflow specific Section
        LoadPowerflowPropertyEntries(pe, withLosses)
    End Sub

    ''' <summary>
    ''' Loads data into the PropertyEntry for display
    ''' </summary>
    ''' <param name="pe">The PropertyEntry to modify</param>
    ''' <param name="withLosses">Designates if we are loading losses in the PropertyEntry</param>
    Public Overridable Sub LoadPowerflowPropertyEntries(pe As PropertyEntry, Optional withLosses As Boolean = True) Implements IPowerflowStatistics.LoadPowerflowPropertyEntries
        ' Power, current and loss entries share the labels "Min", "Max", "Average" and "Standard
        ' Deviation". The category argument ("Power", "Current", "Losses") keeps them apart.
        With Power
            ' OutageOrDeployment(False) supplies the event word in each description, so one text
            ' serves both outage and deployment runs.
            pe.AddSubProperty("Min", .Min, "Power", $"The minimum power that flowed through this path during any {OutageOrDeployment(False)}.", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Max", .Max, "Power", $"The maximum power that flowed through this path during any {OutageOrDeployment(False)}.", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Average", .Mean, "Power", $"The average power that flowed through this path over all {OutageOrDeployment(False)}s.", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Power", $"The standard deviation power that flowed through this path over all {OutageOrDeployment(False)}s.", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End With
        With Current
            pe.AddSubProperty("Min", .Min, "Current", $"The minimum current that flowed through this path during any {OutageOrDeployment(False)}.", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Max", .Max, "Current", $"The maximum current that flowed through this path during any {OutageOrDeployment(False)}.", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Average", .Mean, "Current", $"The average current that flowed through this path over all {OutageOrDeployment(False)}s.", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Current", $"The standard deviation current that flowed through this path over all {OutageOrDeployment(False)}s.", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
        End With
        ' With withLosses False, only the power and current groups are added.
        If Not withLosses Then Exit Sub
        With Losses
            ' The factor of 1000 matches the watts style of these entries. It is the same scaling
            ' the text report uses.
            pe.AddSubProperty("Min", .Min * 1000, "Losses", $"The minimum power loss through this path during any {OutageOrDeployment(False)}.", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Max", .Max * 1000, "Losses", $"The maximum power loss through this path during any {OutageOrDeployment(False)}.", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Average", .Mean * 1000, "Losses", $"The average power loss through this path over all {OutageOrDeployment(False)}s.", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
            pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation * 1000, "Losses", $"The standard deviation power loss through this path over all {OutageOrDeployment(False)}s.", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
        End With
    End Sub
#End Region

#Region "Copy/Serialization Section"
    ''' <summary>
    ''' Report the values of this instance for serialization
    ''' </summary>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
        ' The keys "_power", "_current" and "_losses" must match those read in the serialization
        ' constructor.
        info.AddValue("_power", _power)
        info.AddValue("_current", _current)
        info.AddValue("_losses", _losses)
    End Sub

    ''' <summary>
    ''' Gets the header text with the approriate DBT Occurrence info if passed in
    ''' </summary>
    ''' <param name="realSite">The realized site (optional)</param>
    ''' <returns>String</returns>
    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        Dim header As String = "Powerflow Statistics:"
        If realSite Is Nothing Then Return header
        Dim anOcc As ULong = realSite.PowerUtilityStatistics.OutageDuration.Count
        Return header & " (" & MakePluralPhrase("DBT Occurrence", anOcc, False, True) & ")"
    End Function

    ''' <summary>
    ''' Creates a new instance with 0 values.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a new instance with values copied from an existing instance.
    ''' </summary>
    ''' <param name="copy">The statistics to copy.</param>
    Public Sub New(copy As CapacityLimitedUnreliableOperablePowerflowStatistics)
        MyBase.New(copy)
        ' Each moment is rebuilt, so the copy and the source never share a moment instance.
        _power = New MinMaxWMeanMoment(copy._power)
        _current = New MinMaxWMeanMoment(copy._current)
        _losses = New MinMaxWMeanMoment(copy._losses)
    End Sub

    ''' <summary>
    ''' Create a new instance with values from info
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        ' These keys are written by GetObjectData, and both sides have to stay in step.
        ExtractClassValue(_power, "_power", info, False)
        ExtractClassValue(_current, "_current", info, False)
        ExtractClassValue(_losses, "_losses", info, False)
    End Sub
#End Region

End Class
