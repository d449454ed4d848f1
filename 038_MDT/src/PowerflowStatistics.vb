' Keeps weighted summaries of the power, current and losses seen on a path, and turns them into an
' HTML or plain-text report or into PropertyEntry rows. Each summary is a MinMaxWMeanMoment that
' its Set method replaces wholesale. Until SetPowerStatistics supplies a non-zero count,
' HasPowerflowResults is False and both property loaders return without adding anything. Power is
' shown in kW and current in Amps as stored, while every loss figure is multiplied by 1000 and
' shown in W. The site-aware report overload reuses the plain report and swaps in a header naming
' the DBT occurrence count.
Imports System.Math
Imports System.Text
Imports Common.Util.UtilFuncs
Imports Common.Util.UtilFuncs.HTML
<Serializable()> _
Public Class PowerflowStatistics
    Inherits Statistics
    Implements IPowerflowStatistics

    ''' <summary>
    ''' All three summaries start with a zero count. Only _power's count decides whether results
    ''' exist, so current or loss data set without power data stays hidden from both property
    ''' loaders.
    ''' </summary>
    Private _power As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)
    Private _current As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)
    Private _losses As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0) ' use to calculate power loss on path during outage of DPS
    ''' <summary>
    ''' Derived from _power, so it is kept out of JSON output instead of being stored.
    ''' </summary>
    <System.Text.Json.Serialization.JsonIgnore>
    Public ReadOnly Property HasPowerflowResults As Boolean Implements IPowerflowStatistics.HasPowerflowResults
        Get
            Return _power.Count > 0
        End Get
    End Property

    'HTML Formatted strings
    Public Overridable ReadOnly Property PowerflowReport(Optional inHTML As Boolean = True, Optional includeLosses As Boolean = True) As String Implements IPowerflowStatistics.PowerflowReport
        Get
            Dim nl As String = Newline(inHTML, 1)
            Dim tabStr As String = Tab(inHTML, 1)
            Dim rbu As New StringBuilder
            If inHTML Then rbu.Append("<html>")
            ' Uses the generic header here; the site-aware overload later searches for this exact
            ' text and replaces it.
            rbu.Append(Bold(GetHeaderText(Nothing), inHTML)).Append(nl)
            Dim theMean As Double = Math.Round(_power.Mean, 3)
            rbu.Append(Bold("Power: ", inHTML)).Append(nl)
            rbu.Append(tabStr).Append(Bold("Mean: ", inHTML)).Append(theMean).Append(" kW").Append(nl)
            Dim theMin As Double = Math.Round(_power.Min, 3)
            rbu.Append(tabStr).Append(Bold("Min: ", inHTML)).Append(theMin).Append(" kW").Append(nl)
            Dim theMax As Double = Math.Round(_power.Max, 3)
            rbu.Append(tabStr).Append(Bold("Max: ", inHTML)).Append(theMax).Append(" kW").Append(nl)
            ' A NaN deviation prints as ---- instead of a number; any other deviation is rounded
            ' like the neighbouring values.
            Dim theSD As Double = _power.WeightedStandardDeviation
            Dim sdString = UtilFuncs.NaNValueStr(theSD, Function(v) Math.Round(v, 3).ToString, "----")
            rbu.Append(tabStr).Append(Bold("Standard Deviation: ", inHTML)).Append(sdString).Append(" kW")
            rbu.Append(nl).Append(nl)
            theMean = Math.Round(_current.Mean, 3)
            rbu.Append(Bold("Current: ", inHTML)).Append(nl)
            rbu.Append(tabStr).Append(Bold("Mean: ", inHTML)).Append(theMean).Append(" Amps").Append(nl)
            theMin = Math.Round(_current.Min, 3)
            rbu.Append(tabStr).Append(Bold("Min: ", inHTML)).Append(theMin).Append(" Amps").Append(nl)
            theMax = Math.Round(_current.Max, 3)
            rbu.Append(tabStr).Append(Bold("Max: ", inHTML)).Append(theMax).Append(" Amps").Append(nl)
            theSD = _current.WeightedStandardDeviation
            sdString = UtilFuncs.NaNValueStr(theSD, Function(v) Math.Round(v, 3).ToString, "----")
            rbu.Append(tabStr).Append(Bold("Standard Deviation: ", inHTML)).Append(sdString).Append(" Amps")
            ' This early return has to close the html tag itself, because the closing step at the
            ' end of the getter is skipped.
            If Not includeLosses Then
                If inHTML Then rbu.Append("</html>")
                Return rbu.ToString
            End If
            rbu.Append(nl)
            rbu.Append(nl)
            rbu.Append(Bold("Losses:", inHTML)).Append(nl)
            ' Loss values are scaled by 1000 before rounding, so a stored mean of 0.0025 prints as
            ' 2.5 W. The deviation lambda below applies the same scaling.
            theMean = Math.Round(_losses.Mean * 1000, 3)
            rbu.Append(tabStr).Append(Bold("Mean: ", inHTML)).Append(theMean).Append(" W").Append(nl)
            theMin = Math.Round(_losses.Min * 1000, 3)
            rbu.Append(tabStr).Append(Bold("Min: ", inHTML)).Append(theMin).Append(" W").Append(nl)
            theMax = Math.Round(_losses.Max * 1000, 3)
            rbu.Append(tabStr).Append(Bold("Max: ", inHTML)).Append(theMax).Append(" W").Append(nl)
            theSD = _losses.WeightedStandardDeviation
            sdString = UtilFuncs.NaNValueStr(theSD, Function(v) Math.Round(v * 1000, 3).ToString, "----")
            rbu.Append(tabStr).Append(Bold("Standard Deviation: ", inHTML)).Append(sdString).Append(" W")
            If inHTML Then rbu.Append("</html>")
            Return rbu.ToString
        End Get
    End Property
    Public Overridable ReadOnly Property PowerflowReport(realSite As SiteRealization, Optional inHTML As Boolean = True, Optional includeLosses As Boolean = True) As String Implements IPowerflowStatistics.PowerflowReport
        Get
            ' Builds the ordinary report first, then swaps the generic header for the
            ' site-specific one. This works only while GetHeaderText(Nothing) produces exactly the
            ' text the other overload wrote.
            Return PowerflowReport(inHTML, includeLosses).Replace(GetHeaderText(Nothing), GetHeaderText(realSite))
        End Get
    End Property
    ''' <summary>
    ''' With no site, the header is just the label. With a site, the number of outage periods
    ''' recorded in the site's PowerUtilityStatistics is treated as the DBT occurrence count. That
    ''' count is turned into a phrase by MakePluralPhrase and appended in parentheses.
    ''' </summary>
    Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        Dim res = "Powerflow Statistics:"
        If realSite Is Nothing Then Return res
        Dim statsCount As ULong = realSite.PowerUtilityStatistics.OutageDuration.Count 'We assume a correspondence here between PowerUtilityStatistics and those in OperableStatistics
        Return res & " (" & MakePluralPhrase("DBT Occurrence", statsCount, False, True) & ")"
    End Function
    ''' <summary>
    ''' Each of the three Set methods replaces one summary outright with figures the caller
    ''' computed, including the weighted sum, mean and variance. Nothing is accumulated across
    ''' calls.
    ''' </summary>
    Public Sub SetPowerStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IPowerflowStatistics.SetPowerStatistics
        _power = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub
    Public Sub SetCurrentStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IPowerflowStatistics.SetCurrentStatistics
        _current = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub
    Public Sub SetLossStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IPowerflowStatistics.SetLossStatistics
        _losses = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub
    Public ReadOnly Property Power() As MinMaxWMeanMoment Implements IPowerflowStatistics.Power
        Get
            Return _power
        End Get
    End Property
    Public ReadOnly Property Current() As MinMaxWMeanMoment Implements IPowerflowStatistics.Current
        Get
            Return _current
        End Get
    End Property
    Public ReadOnly Property Losses() As MinMaxWMeanMoment Implements IPowerflowStatistics.Losses
        Get
            Return _losses
        End Get
    End Property
    ''' <summary>
    ''' Adds a Powerflow group holding Min, Max, Average and Standard Deviation rows for power, then
    ''' the same four for current, told apart by category. The Standard Deviation rows use the
    ''' weighted deviation. Losses are added as a sibling group under pe only when withLosses is
    ''' True.
    ''' </summary>
    Public Overridable Sub LoadPowerflowPropertyEntries(pe As PropertyEntry, Optional withLosses As Boolean = True) Implements IPowerflowStatistics.LoadPowerflowPropertyEntries
        If Not HasPowerflowResults Then Return
        ' The plural DBT-or-deployment term is used only in the group's description.
        Dim pluralTerm = Pluralize(DBTOrDeployment(False), False, True)
        Dim flowPE As PropertyEntry = pe.AddSubProperty("Powerflow", Nothing, "", "Statistics about the amount of power flowing over this path over the " & pluralTerm & ".", Nothing, Nothing, Nothing)
        With Power
            flowPE.AddSubProperty("Min", .Min, "Power", "The minimum power that flowed through this path during any " & OutageOrDeployment(False) & ".", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            flowPE.AddSubProperty("Max", .Max, "Power", "The maximum power that flowed through this path during any " & OutageOrDeployment(False) & ".", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            flowPE.AddSubProperty("Average", .Mean, "Power", "The average power that flowed through this path over all " & OutageOrDeployment(False) & "s.", PropertyEntry.POWER_STYLE, Nothing, Nothing)
            flowPE.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Power", "The standard deviation power that flowed through this path over all " & OutageOrDeployment(False) & "s.", PropertyEntry.POWER_STYLE, Nothing, Nothing)
        End With
        With Current
            flowPE.AddSubProperty("Min", .Min, "Current", "The minimum current that flowed through this path during any " & OutageOrDeployment(False) & ".", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
            flowPE.AddSubProperty("Max", .Max, "Current", "The maximum current that flowed through this path during any " & OutageOrDeployment(False) & ".", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
            flowPE.AddSubProperty("Average", .Mean, "Current", "The average current that flowed through this path over all " & OutageOrDeployment(False) & "s.", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
            flowPE.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Current", "The standard deviation current that flowed through this path over all " & OutageOrDeployment(False) & "s.", PropertyEntry.CURRENT_STYLE, Nothing, Nothing)
        End With
        If Not withLosses Then Return
        LoadPowerLossPropertyEntries(pe)
    End Sub
    ''' <summary>
    ''' Loads loss data, if available in stats
    ''' </summary>
    ''' <param name="pe">Property entry to which to load the data</param>
    ''' <remarks>Losses data applies only to <seealso cref="Path"/> objects, which call this method.</remarks>
    Public Overridable Sub LoadPowerLossPropertyEntries(pe As PropertyEntry)
        ' Applies the same power-count check as LoadPowerflowPropertyEntries, so loss data alone
        ' never produces rows.
        If Not HasPowerflowResults Then Return

        Dim pluralTerm = Pluralize(DBTOrDeployment(False), False, True)
        Dim lossPE As PropertyEntry = pe.AddSubProperty("Losses", Nothing, "", "Statistics about the amount of power lost over this path over the " & pluralTerm & ".", Nothing, Nothing, Nothing)
        ' As in the report, each loss figure is multiplied by 1000 and shown in the watts style,
        ' so a stored Max of 0.012 appears as 12.
        With Losses
            lossPE.AddSubProperty("Min", .Min * 1000, "Losses", "The minimum power loss through this path during any " & OutageOrDeployment(False) & ".", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
            lossPE.AddSubProperty("Max", .Max * 1000, "Losses", "The maximum power loss through this path during any " & OutageOrDeployment(False) & ".", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
            lossPE.AddSubProperty("Average", .Mean * 1000, "Losses", "The average power loss through this path over all " & OutageOrDeployment(False) & "s.", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
            lossPE.AddSubProperty("Standard Deviation", .WeightedStandardDeviation * 1000, "Losses", "The standard deviation power loss through this path over all " & OutageOrDeployment(False) & "s.", PropertyEntry.POWER_WATTS_STYLE, Nothing, Nothing)
        End With
    End Sub

#Region "Serialization"
    ''' <summary>
    ''' These keys must match the ones the deserializing constructor below reads.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("_power", _power)
        info.AddValue("_current", _current)
        info.AddValue("_losses", _losses)
    End Sub
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                                         context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        ' Reads the three summaries back under the same keys that GetObjectData writes.
        ExtractClassValue(_power, "_power", info, False)
        ExtractClassValue(_current, "_current", info, False)
        ExtractClassValue(_losses, "_losses", info, False)
    End Sub
#End Region 'Serialization

#Region "Constructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Uses the parameterless base constructor, so base Statistics state is not taken from the
    ''' source. Only the three summaries are rebuilt, as new instances.
    ''' </summary>
    Public Sub New(copy As PowerflowStatistics)
        _power = New MinMaxWMeanMoment(copy._power)
        _current = New MinMaxWMeanMoment(copy._current)
        _losses = New MinMaxWMeanMoment(copy._losses)
    End Sub
#End Region
End Class
