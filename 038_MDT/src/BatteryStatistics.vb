Imports MDT.Statistics
Imports Common.Util
Imports MDT.SolarCalculator
Imports Common.Collections
Imports Common.Units.Managed
Imports System.Text
Imports System.Runtime.Serialization
Imports Common

''' <summary>
''' Provides statistics for a Battery over the temporal span of the calling <see cref="SiteRealization"/> object.
''' Statistics include failure and operating statistics including power production and load through
''' the battery over all operating periods.
''' </summary>
''' <remarks>
''' On construction, this object is tightly unintialized (i.e. contains empty values). As data is introduced to the object
''' capturing battery statistics, the object becomes tightly initialized with its statistics being updated.
''' </remarks>
<Serializable> Public Class BatteryStatistics
  Inherits OperableStatistics
  Implements IUnreliableStatistics
  Implements IVoltageStatistics


  '''<summary>The overall failure statistics</summary>
  <Json.Serialization.JsonPropertyName("UnreliableStats")> Private _unrelStats As UnreliableStatistics = UnreliableStatistics.EMPTY


#Region "Voltage Attributes, Interface, and Methods"

  ''' <remarks>
  ''' Take care not to mix volts with kilovolts in this <see cref="MinMaxWMeanMoment"/> since
  ''' weighted statistical propertes are stored in <see cref="_voltage"/>, of which are
  ''' important properties.
  ''' </remarks>
  Private _voltage As MinMaxWMeanMoment = New MinMaxWMeanMoment(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R, 0.0R, 0.0R)

  Public Sub SetVoltageStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IVoltageStatistics.SetVoltageStatistics
    ' This replaces the whole voltage statistic; nothing from an earlier call is merged.
    _voltage = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
  End Sub

  ''' <inheritdoc/>
  Public ReadOnly Property Voltage As MinMaxWMeanMoment Implements IVoltageStatistics.Voltage
    Get
      Return _voltage
    End Get
  End Property

  ''' <summary>
  ''' Gets a report of the voltage statistics.
  ''' </summary>
  Public Overridable ReadOnly Property VoltageReport(realSite As SiteRealization,
                                                    Optional unitSys As Units.Managed.System = Nothing,
                                                    Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
    Get
      Return Me.VoltageReport(unitSys, inHTML).Replace(GetHeaderText(), GetHeaderText(realSite))
    End Get
  End Property

  ''' <summary>
  ''' Gets a report of the voltage statistics.
  ''' </summary>
  Public Overridable ReadOnly Property VoltageReport(Optional unitSys As Units.Managed.System = Nothing,
                                                    Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
    Get
      ' With no unit system given, the report falls back to Driver.Units.WNTR.
      If unitSys Is Nothing Then unitSys = Driver.Units.WNTR

      Dim nlStr As String = Util.UtilFuncs.HTML.Newline(inHTML)
      Dim tabStr As String = Util.UtilFuncs.HTML.Tab(inHTML)
      ' The leading space separates each number from its unit symbol.
      Dim volts As String = $" {unitSys.UnitOf(DimensionManager.Voltage).ToUnitString(inHTML)}"
      Dim sb As New StringBuilder
      ' The html wrapper is added only for HTML output; the closing tag below follows the same
      ' rule.
      If inHTML Then sb.Append("<html>")

      sb.Append(Util.UtilFuncs.HTML.Bold(GetHeaderText(), inHTML)).Append(nlStr)
      If inHTML Then sb.Append("<hr>")

      ' voltage stats
      Dim v As Double = Math.Round(Me._voltage.Mean, 3)
      sb.Append(tabStr).Append(Util.UtilFuncs.HTML.Bold("Mean: ", inHTML)).Append(v & volts).Append(nlStr)
      v = Math.Round(Me._voltage.Min, 3)
      sb.Append(tabStr).Append(Util.UtilFuncs.HTML.Bold("Min: ", inHTML)).Append(v & volts).Append(nlStr)
      v = Math.Round(Me._voltage.Max, 3)
      sb.Append(tabStr).Append(Util.UtilFuncs.HTML.Bold("Max: ", inHTML)).Append(v & volts).Append(nlStr)
      ' A NaN standard deviation is shown as "----" instead of a number. Otherwise the value is
      ' rounded to three decimals.
      Dim sdev As String = UtilFuncs.NaNValueStr(Me._voltage.WeightedStandardDeviation, Function(x) Math.Round(x, 3).ToString, "----")
      sb.Append(tabStr).Append(Util.UtilFuncs.HTML.Bold("Standard Deviation: ", inHTML)).Append(sdev).Append(volts)

      If inHTML Then sb.Append("</html>")
      Return sb.ToString
    End Get
  End Property

  ''' <summary>
  ''' Gets if this object contains voltage results
  ''' </summary>
  <Json.Serialization.JsonIgnore>
  Public ReadOnly Property HasVoltageResults As Boolean Implements IVoltageStatistics.HasVoltageResults
    Get
      ' Only the sample count decides whether results exist. A freshly built object has all-zero
      ' values and a count of 0, so it reports no results.
      Return Me._voltage.Count > 0
    End Get
  End Property

#End Region

#Region "Soc Related Attributes and Methods"
  Public Sub SetStateOfChargeStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)
    ' This replaces the whole state-of-charge statistic; earlier values are discarded.
    _stateOfCharge = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
  End Sub
  '''<summary>The state of charge over all operating periods</summary>
  Private _stateOfCharge As MinMaxWMeanMoment = New MinMaxWMeanMoment(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R, 0.0R, 0.0R)

  '''<summary>Gets the state of charge statistics over all operating periods</summary>
  Public ReadOnly Property StateOfCharge As MinMaxWMeanMoment
    Get
      Return _stateOfCharge
    End Get
  End Property

  '''<summary>Gets the histogram of the state of charge over all operating periods</summary>
  Public ReadOnly Property StateOfChargeHistogram As HistogramStat

  '''<summary>Gets the histograms of the state of charge for each time-of-day block</summary>
  Public ReadOnly Property TimeOfDayStateOfChargeHistogram As SortedDictionary(Of Double, HistogramStat)

  '''<summary>The charge rate statistics applied to the battery over all operating periods</summary>
  Private _chargeRate As MinMaxWMeanMoment = New MinMaxWMeanMoment(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R, 0.0R, 0.0R)
  Public Sub SetChargeRateStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)
    ' This replaces the whole charge rate statistic; earlier values are discarded.
    _chargeRate = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
  End Sub

  '''<summary>Gets the charge rate statistics over all operating periods</summary>
  Public ReadOnly Property ChargeRate As MinMaxWMeanMoment
    Get
      Return _chargeRate
    End Get
  End Property

  '''<summary>The outage load statistics applied to the battery over all outages</summary>
  Private _dischargeRate As MinMaxWMeanMoment = New MinMaxWMeanMoment(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R, 0.0R, 0.0R)

  ''' <summary>
  ''' sets discharge rate statistics
  ''' </summary>
  ''' <param name="min">Sets the min discharge rate</param>
  ''' <param name="max">Sets the max discharge rate</param>
  ''' <param name="sum">Sets the sum of all discharge rate</param>
  ''' <param name="count">Sets count of all discharge rate</param>
  Public Sub SetDischargeRateStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)
    ' This replaces the whole discharge rate statistic; earlier values are discarded.
    _dischargeRate = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
  End Sub

  '''<summary>Gets the discharge rate statistics</summary>
  Public ReadOnly Property DischargeRate As MinMaxWMeanMoment
    Get
      Return _dischargeRate
    End Get
  End Property

  '''<summary>The charge efficiency statistics applied to the battery over all charging periods</summary>
  Private _chargeEfficiency As MinMaxSumVariance = New MinMaxSumVariance(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R)

  ''' <summary>
  ''' sets charge efficiency statistics
  ''' </summary>
  ''' <param name="min">Sets the min charge efficiency</param>
  ''' <param name="max">Sets the max charge efficiency</param>
  ''' <param name="sum">Sets the sum of all charge efficiencies</param>
  ''' <param name="count">Sets count of all charge efficiencies</param>
  ''' <param name="immediateMean">Sets the current time-step mean</param>
  ''' <param name="variance">Sets variance in charge efficiencies between time-steps</param>
  Public Sub SetChargeEfficiencyStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
    ' This replaces the whole charge efficiency statistic; earlier values are discarded.
    _chargeEfficiency = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
  End Sub

  '''<summary>Gets the charge efficiency statistics</summary>
  Public ReadOnly Property ChargeEfficiency As MinMaxSumVariance
    Get
      Return _chargeEfficiency
    End Get
  End Property

  '''<summary>The outage load statistics applied to the battery over all outages</summary>
  Private _dischargeEfficiency As MinMaxSumVariance = New MinMaxSumVariance(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R)

  ''' <summary>
  ''' sets discharge efficiency statistics
  ''' </summary>
  ''' <param name="min">Sets the min discharge efficiency</param>
  ''' <param name="max">Sets the max discharge efficiency</param>
  ''' <param name="sum">Sets the sum of all discharge efficiencies</param>
  ''' <param name="count">Sets count of all discharge efficiencies</param>
  ''' <param name="immediateMean">Sets the current time-step mean</param>
  ''' <param name="variance">Sets variance in discharge efficiencies between time-steps</param>
  Public Sub SetDischargeEfficiencyStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
    ' This replaces the whole discharge efficiency statistic; earlier values are discarded.
    _dischargeEfficiency = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
  End Sub

  '''<summary>Gets the discharge efficiency statistics</summary>
  Public ReadOnly Property DischargeEfficiency As MinMaxSumVariance
    Get
      Return _dischargeEfficiency
    End Get
  End Property

  ''' <summary>
  ''' Sets the failure statistics for a failure mode.
  ''' </summary>
  ''' <param name="failMode">The failure mode of which to set the statistics</param>
  ''' <param name="stats">The fail mode; if nothing, the stored statistics would be cleared</param>
  Public Sub SetFailureModeStatistics(failMode As FailureMode, stats As FailureModeStatistics) Implements IUnreliableStatistics.SetFailureModeStatistics
    Me.ValidateUnrelStats.SetFailureModeStatistics(failMode, stats)
  End Sub

  ''' <summary>
  ''' A enumeration of potential power sources for a battery
  ''' </summary>
  Public Enum ChargeSources
    ''' <summary>
    ''' Represents energy from fossil fuel crafted power
    ''' </summary>
    Fossil = 0
    ''' <summary>
    ''' Represents energy from solar power
    ''' </summary>
    Renewable = 1
  End Enum

  ''' <summary>
  ''' Sets the power generation attributes from a power source during battery lightly charging.
  ''' </summary>
  ''' <param name="src">The source to set values</param>
  ''' <param name="min">sets the min amount of % power in charging comes from this source.</param>
  ''' <param name="max">sets the max amount of % power in charging comes from this source.</param>
  ''' <param name="sum">sets sum of %power in charging comes from this source.</param>
  ''' <param name="count">Sets the number of additions that went into the sum (the total number of measurements).</param>
  Public Sub SetChargeSourceAttributionStatistics(src As ChargeSources, min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double)
    Dim statObj As New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
    ' Only one entry is kept per source; a second call for the same source replaces the earlier
    ' statistics.
    If Me._chrgSrcAttribution.ContainsKey(src) Then
      Me._chrgSrcAttribution(src) = statObj
    Else
      Me._chrgSrcAttribution.Add(src, statObj)
    End If
  End Sub

#Region "Generator Related Attributes"
  ''' <summary>
  ''' The capacity of 4 is only a starting size; the enum defines two sources.
  ''' </summary>
  Private _chrgSrcAttribution As New Dictionary(Of ChargeSources, MinMaxWMean)(4)
  ''' <summary>
  ''' Gets the low-level statistics which present the percentage of power during lightly charging that has been attributed to each Source.
  ''' </summary>
  Public ReadOnly Property ChargeSourceAttributionStatistics As IReadOnlyDictionary(Of ChargeSources, MinMaxWMean)
    Get
      Return Me._chrgSrcAttribution
    End Get
  End Property


  ''' <summary>
  ''' Gets the statistic on % of energy that came from a source during outages.
  ''' </summary>
  <Json.Serialization.JsonIgnore>
  Public ReadOnly Property ChargeSourceAttributionStatistics(ofSrc As ChargeSources) As MinMaxWMean
    Get
      Dim satObj As MinMaxWMean = Nothing
      ' When the source has no entry, TryGetValue leaves satObj at Nothing and that is what is
      ' returned.
      Me._chrgSrcAttribution.TryGetValue(ofSrc, satObj)
      Return satObj
    End Get
  End Property

#End Region

#End Region

#Region "Outage Related Attributes and Methods"

#Region "Failure Related Attributes"

  ''' <summary>
  ''' Gets the statistic violation 
  ''' </summary>
  Public ReadOnly Property FailureModeStatistics(ofFailMode As FailureMode) As FailureModeStatistics Implements IUnreliableStatistics.FailureModeStatistics
    Get
      ' Failure mode lookups go straight to the held UnreliableStatistics, which can be the
      ' shared EMPTY instance.
      Return Me._unrelStats.FailureModeStatistics(ofFailMode)
    End Get
  End Property


  ''' <summary>
  ''' Gets the low-level statistics which present the FailureStats for each of the WeatherFailureMode.
  ''' </summary>
  Public ReadOnly Property FailureModeStatistics As IReadOnlyDictionary(Of Guid, FailureModeStatistics) Implements IUnreliableStatistics.FailureModeStatistics
    Get
      Return Me._unrelStats.FailureModeStatistics
    End Get
  End Property

#End Region

#Region "Outage Duration Attribute"
  Public Sub SetOutageDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageDurationStatistics
    ' Going through ValidateUnrelStats keeps the shared EMPTY instance unchanged. Every object
    ' that has not yet recorded outages keeps sharing it.
    Me.ValidateUnrelStats.SetOutageDurationStatistics(min, max, sum, count)
  End Sub

  ''' <summary>
  ''' Gets the statistics related to outage duration.
  ''' </summary>
  Public ReadOnly Property OutageDuration As MinMaxMeanStat Implements IUnreliableStatistics.OutageDuration
    Get
      ' Readers use _unrelStats directly, so before any write they see the values of the shared
      ' EMPTY instance.
      Return Me._unrelStats.OutageDuration
    End Get
  End Property

#End Region

#Region "Operational Duration Attribute"
  Public Sub SetOperationalDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOperationalDurationStatistics
    ' Same rule as the outage duration setter: write only through ValidateUnrelStats.
    Me.ValidateUnrelStats.SetOperationalDurationStatistics(min, max, sum, count)
  End Sub

  ''' <summary>
  ''' Gets the statistics related to operational duration.
  ''' </summary>
  Public ReadOnly Property OperationalDuration As MinMaxMeanStat Implements IUnreliableStatistics.OperationalDuration
    Get
      Return Me._unrelStats.OperationalDuration
    End Get
  End Property

#End Region

#Region "Outage Attributions Attributes"

  Public Sub SetOutageAttributionStatistics(failMode As FailureMode, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
    ' Same rule as the outage duration setter: write only through ValidateUnrelStats.
    Me.ValidateUnrelStats.SetOutageAttributionStatistics(failMode, min, max, sum, count)
  End Sub

  Public Sub SetOutageAttributionStatistics(fragCurve As FragilityCurve, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
    ' Same rule as the outage duration setter: write only through ValidateUnrelStats.
    Me.ValidateUnrelStats.SetOutageAttributionStatistics(fragCurve, min, max, sum, count)
  End Sub

  ''' <summary>
  ''' Gets the duration of outage statistic for each FailureMode.
  ''' </summary>
  Public ReadOnly Property OutageAttributions As IReadOnlyDictionary(Of Guid, MinMaxMeanStat) Implements IUnreliableStatistics.OutageAttributions
    Get
      Return Me._unrelStats.OutageAttributions
    End Get
  End Property

  ''' <summary>
  ''' Gets the duration of outage statistics for the failure mode.
  ''' </summary>
  Public ReadOnly Property OutageAttribution(ByVal forMode As FailureMode) As MinMaxMeanStat Implements IUnreliableStatistics.OutageAttribution
    Get
      Return Me._unrelStats.OutageAttribution(forMode)
    End Get
  End Property

  ''' <summary>
  ''' Gets whether there are reliability failures (i.e., there are reliability type FailureModeStatistics).
  ''' </summary>
  Public ReadOnly Property HasReliabilityFailures As Boolean Implements IUnreliableStatistics.HasReliabilityFailures
    Get
      Return Me._unrelStats.HasReliabilityFailures
    End Get
  End Property

  ''' <inheritdoc/>
  Public Overridable ReadOnly Property UnreliableReport(Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
    Get
      Return _unrelStats.UnreliableReport(inHTML)
    End Get
  End Property

  ''' <inheritdoc/>
  Public Overridable ReadOnly Property UnreliableReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
    Get
      Return Me._unrelStats.UnreliableReport(realSite, inHTML)
    End Get
  End Property

#End Region

  Public Sub CopyFrom(fromStats As IUnreliableStatistics) Implements IUnreliableStatistics.CopyFrom
    ' The wrapper built here is never the EMPTY instance, so later setters write into it
    ' directly instead of replacing it.
    _unrelStats = New UnreliableStatistics(fromStats)
  End Sub

#End Region

#Region "Load Propety Entries"

  ''' <summary>
  ''' Adds the the child <see cref="Common.PropertyEntry"/> of <paramref name="pe"/> with the property information set based on the current state of this object.
  ''' </summary>
  ''' <param name="pe">Object that all parameter entries will be added to</param>
  ''' <param name="sr">The site realization corresponding to the statistics being recorded</param>
  ''' <param name="forEntity">The module to which these statistics are associated to</param>
  Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, sr As SiteRealization, forEntity As IUnreliable(Of FailureMode), forSpec As BatterySpec)

    'load the outage duration stats
    UtilFuncs.GetVoltageStatisticProperties(Me, pe)
    Me.LoadUnreliableStatProperties(Of FailureMode)(forEntity, forSpec, pe, "Failure Statistics")

    Me.LoadOperatingPropertyEntries(pe, "Operating Statistics")

    ' soc
    With Me.StateOfCharge
      pe.AddSubProperty("Min", .Min, "State of Charge", $"The minimum state of charge that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Max", .Max, "State of Charge", $"The maximum state of charge that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Average", .Mean, "State of Charge", $"The average state of charge over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "State of Charge", $"The standard deviation of the state of charge over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
    End With
    ' The overall histogram is normalised by the total utility outage duration of the site
    ' realization, so each bin reads as a share of all outage time.
    Dim sumMeth As Double = sr.PowerUtilityStatistics.OutageDuration.Sum
    UtilFuncs.WriteHistogram(Me.StateOfChargeHistogram, pe, "State of Charge", sumMeth, "0.00%", PropertyEntry.PCT2_STYLE, $"Histogram (% of {UtilFuncs.DBTOrDeployment(True)} Time)")

    Dim ts As PropertyEntry = pe.AddSubProperty("Time of Day SOC Histograms")
    ' A SortedDictionary walks its keys in ascending order, so the blocks are listed from
    ' earliest to latest.
    For Each kvp In Me.TimeOfDayStateOfChargeHistogram
      Dim socHist = kvp.Value
      ' Keys mark the end hour of a one-hour block. For example, key 14 is labelled as the span
      ' from hour 13 to hour 14.
      Dim timeOfDayDesc = $"{UtilFuncs.HrsToMilitaryTime(kvp.Key - 1)} to {UtilFuncs.HrsToMilitaryTime(kvp.Key)}"
      ' Each time-of-day histogram is normalised by its own value sum instead of the total
      ' outage time, so the bins of one block add up to that block alone.
      Dim denominator = kvp.Value.ComputeValueSum
      UtilFuncs.WriteHistogram(socHist, ts, timeOfDayDesc, denominator, "0.00%", PropertyEntry.PCT2_STYLE, "Histogram (% of Each Time Block)")
    Next

    ' charge rate
    With Me.ChargeRate
      pe.AddSubProperty("Min", .Min, "Charge Rate", $"The minimum charge rate that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Max", .Max, "Charge Rate", $"The maximum charge rate that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Average", .Mean, "Charge Rate", $"The average charge rate over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Charge Rate", $"The standard deviation of the charge rate over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.POWER_STYLE)
    End With

    ' charge efficiency
    With Me.ChargeEfficiency
      pe.AddSubProperty("Min", .Min, "Charge Efficiency", $"The minimum charge efficiency that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Max", .Max, "Charge Efficiency", $"The maximum charge efficiency that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Average", .Mean, "Charge Efficiency", $"The average charge efficiency over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
      ' MinMaxSumVariance has no weighted form, so the efficiency sections use the plain
      ' standard deviation. The rate and state-of-charge sections use the weighted one.
      pe.AddSubProperty("Standard Deviation", .StandardDeviation, "Charge Efficiency", $"The standard deviation of the charge efficiency over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
    End With

    ' discharge rate
    With Me.DischargeRate
      pe.AddSubProperty("Min", .Min, "Discharge Rate", $"The minimum discharge rate that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Max", .Max, "Discharge Rate", $"The maximum discharge rate that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Average", .Mean, "Discharge Rate", $"The average discharge rate over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Discharge Rate", $"The standard deviation of the discharge rate over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.POWER_STYLE)
    End With

    ' discharge efficiency
    With Me.DischargeEfficiency
      pe.AddSubProperty("Min", .Min, "Discharge Efficiency", $"The minimum discharge efficiency that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Max", .Max, "Discharge Efficiency", $"The maximum discharge efficiency that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Average", .Mean, "Discharge Efficiency", $"The average discharge efficiency over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
      pe.AddSubProperty("Standard Deviation", .StandardDeviation, "Discharge Efficiency", $"The standard deviation of the discharge efficiency over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
    End With

    ' Charge Source Attribution
    If Me._chrgSrcAttribution.Count <> 0 Then
      Dim csPE = pe.AddSubProperty("Charging Sources", , , "The percentage of power generation from either fossil or renewable sources applied to the charging of this battery.")      ''Here there are two fixed subproperty which are renewable and fossil and the code is built based on fixed sources assuming these two subproperties do not change.
      Me.LoadChargeSourcePropertyEntries(csPE, ChargeSources.Renewable, "Renewable")
      Me.LoadChargeSourcePropertyEntries(csPE, ChargeSources.Fossil, "Fossil")
    End If

  End Sub

  ''' <inheritdoc/>
  Public Overridable Sub LoadUnreliableStatProperties(Of FMT As FailureMode)(unrel As IUnreliable(Of FMT), spec As IUnreliable(Of FailureMode), pe As PropertyEntry, Optional dtCat As String = "Failure Statistics") Implements IUnreliableStatistics.LoadUnreliableStatProperties
    'note: batteries don't cure
    UtilFuncs.LoadUnreliableStatPropertyEntries(unrel, Me, spec, pe, dtCat)
  End Sub

  ''' <inheritdoc cref="LoadPropertyEntries(PropertyEntry, SiteRealization, IUnreliable(Of FailureMode), BatterySpec)"/>
  Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry) Implements IVoltageStatistics.LoadPropertyEntries
    'load the outage duration stats
    UtilFuncs.GetVoltageStatisticProperties(Me, pe)
  End Sub

#End Region

#Region "Serializable Constructs"
  Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
    ' The base class data is written first, matching the base call that comes first in the
    ' deserialization constructor.
    MyBase.GetObjectData(info, context)
    ' These key names must match the ones read in the deserialization constructor. Renaming a
    ' key on either side stops previously saved data from loading that value.
    info.AddValue("_unrelStats", Me._unrelStats)
    info.AddValue("_stateOfCharge", Me._stateOfCharge)
    info.AddValue("_chargeRate", Me._chargeRate)
    info.AddValue("_dischargeRate", Me._dischargeRate)
    info.AddValue("_chargeEfficiency", Me._chargeEfficiency)
    info.AddValue("_dischargeEfficiency", Me._dischargeEfficiency)
    info.AddValue("_socHist", Me.StateOfChargeHistogram)
    info.AddValue("_todSocHist", Me.TimeOfDayStateOfChargeHistogram)
    info.AddValue("_chrgSrcAttribution", Me._chrgSrcAttribution)
    info.AddValue("_voltage", Me._voltage)
  End Sub

#End Region


#Region "Private Helper Functions"
  ''' <summary>
  ''' Ensures that the _unrelStats member variable holds something other than the empty instance before returning its value.
  ''' </summary>
  ''' <returns>The value of <see cref="_unrelStats"/> where the empty instance has been made non empty.</returns>
  Protected Function ValidateUnrelStats() As UnreliableStatistics
    ' Setters must come through here rather than touch _unrelStats directly. The test is by
    ' reference against the shared EMPTY instance, so the first write swaps in a private
    ' UnreliableStatistics and the shared one is not written through this path.
    If Me._unrelStats Is UnreliableStatistics.EMPTY Then
      Me._unrelStats = New UnreliableStatistics()
    End If
    Return Me._unrelStats
  End Function

  Private Sub LoadChargeSourcePropertyEntries(csPE As PropertyEntry, src As ChargeSources, cat As String)

    'lazy man's (but effective) way of making the description sentence...
    Dim srcDesc = cat.ToLower

    Dim statObj As MinMaxWMean = Nothing
    ' A source with no recorded statistics adds no entries, so the group can hold a single
    ' source.
    If Me._chrgSrcAttribution.TryGetValue(src, statObj) Then
      With statObj
        csPE.AddSubProperty("Min", .Min, cat, $"The minimum percentage of power that was provided by {srcDesc} sources during charging.", PropertyEntry.PCT2_STYLE)
        csPE.AddSubProperty("Max", .Max, cat, $"The maximum percentage of power that was provided by {srcDesc} sources during charging.", PropertyEntry.PCT2_STYLE)
        ' The average here is the weighted mean, which matches the time-weighted wording of the
        ' description. The other sections report the plain mean.
        csPE.AddSubProperty("Average", .WeightedMean, cat, $"The time-weighted average of power that was provided by {srcDesc} sources during charging.", PropertyEntry.PCT2_STYLE)
      End With
    End If
  End Sub

  Private Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
    Dim voltageCaption = $"{"Voltage Statistics:"}"
    If realSite Is Nothing Then
      Return voltageCaption
    Else
      ' The outage count used in the header is the number of utility outage durations recorded
      ' for the site realization.
      Dim numOutages = realSite.PowerUtilityStatistics.OutageDuration.Count
      Return $"{voltageCaption} ({Util.UtilFuncs.MakePluralPhrase("DBT Occurrence", numOutages)})"
    End If
  End Function

#End Region

  ''' <summary>
  ''' Creates a new instance of the <see cref="BatteryStatistics"/> object.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    ' Both histograms are created in every constructor, so the properties are never Nothing.
    ' LoadPropertyEntries iterates them without a check.
    _StateOfChargeHistogram = New HistogramStat
    _TimeOfDayStateOfChargeHistogram = New SortedDictionary(Of Double, HistogramStat)

  End Sub

  ''' <summary>
  ''' Copy constructor.
  ''' </summary>
  ''' <param name="copy">The object to deep-copy.</param>
  Public Sub New(copy As BatteryStatistics)
    ' The base copy runs first so the base class state is in place before the battery fields are
    ' set.
    MyBase.New(copy)

    ' The copy gets its own histograms, filled from the source's, instead of sharing the source's
    ' instances.
    _StateOfChargeHistogram = New HistogramStat(copy.StateOfChargeHistogram)
    _TimeOfDayStateOfChargeHistogram = New SortedDictionary(Of Double, HistogramStat)
    For Each kvp In copy.TimeOfDayStateOfChargeHistogram
      _TimeOfDayStateOfChargeHistogram.Add(kvp.Key, New HistogramStat(kvp.Value))
    Next

    ' A source still holding the shared EMPTY instance is not copied, so the copy also keeps
    ' EMPTY. ValidateUnrelStats then still recognises it by reference and creates a private
    ' instance on the copy's first write.
    If Not copy._unrelStats Is UnreliableStatistics.EMPTY Then Me._unrelStats = New UnreliableStatistics(copy._unrelStats)
    ' A new MinMaxWMeanMoment is built from the source, so the copy does not hold the source's
    ' voltage object.
    Me._voltage = New MinMaxWMeanMoment(copy._voltage)
    Me._stateOfCharge = New MinMaxWMeanMoment(copy._stateOfCharge)
    Me._chargeRate = New MinMaxWMeanMoment(copy._chargeRate)
    Me._dischargeRate = New MinMaxWMeanMoment(copy._dischargeRate)
    Me._chargeEfficiency = New MinMaxSumVariance(copy._chargeEfficiency)
    Me._dischargeEfficiency = New MinMaxSumVariance(copy._dischargeEfficiency)
    For Each kvp In copy._chrgSrcAttribution
      Me._chrgSrcAttribution.Add(kvp.Key, New MinMaxWMean(kvp.Value))
    Next

  End Sub

  ''' <summary>
  ''' Deserialization constructor.
  ''' </summary>
  ''' <param name="info"></param>
  ''' <param name="context"></param>
  Protected Sub New(info As SerializationInfo, context As StreamingContext)
    MyBase.New(info, context)

    ' The histograms exist before the stored values are read below, so they are never Nothing
    ' even when a key yields nothing.
    _StateOfChargeHistogram = New HistogramStat
    _TimeOfDayStateOfChargeHistogram = New SortedDictionary(Of Double, HistogramStat)

    ExtractClassValue(Me._unrelStats, "_unrelStats", info, False)
    ExtractClassValue(Me._stateOfCharge, "_stateOfCharge", info, False)
    ExtractClassValue(Me._chargeRate, "_chargeRate", info, False)
    ExtractClassValue(Me._dischargeRate, "_dischargeRate", info, False)
    ExtractClassValue(Me._chargeEfficiency, "_chargeEfficiency", info, False)
    ExtractClassValue(Me._dischargeEfficiency, "_dischargeEfficiency", info, False)
    ExtractClassValue(Me.StateOfChargeHistogram, "_socHist", info, False)
    ExtractClassValue(Me._TimeOfDayStateOfChargeHistogram, "_todSocHist", info, False)
    ExtractClassValue(Me._chrgSrcAttribution, "_chrgSrcAttribution", info, False)
    ExtractClassValue(Me._voltage, "_voltage", info, False)

  End Sub
End Class
