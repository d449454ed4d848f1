Imports System.Text.Json.Serialization
Imports Common
Imports Common.Collections
Imports Common.Distributions
Imports Common.Util
Imports Common.Util.UtilFuncs

''' <summary>
'''       Structure for holding detailed reliability statistics related to a Water Pump type.
''' </summary>
<Serializable> Public Class WaterPumpStatistics
  Inherits LoadSectionStatistics
  Implements IWaterLinkStatistics

#Region "Member Variables"

  ''' <summary>
  ''' The JSON names fix the keys used by System.Text.Json; binary serialization uses the keys
  ''' written in GetObjectData instead.
  ''' </summary>
  <JsonPropertyName("OpStats")> Private _opStats As OperableStatistics
  ''' <summary>
  ''' Starts as the shared EMPTY instance. Writers go through ValidateUnrelStats, which swaps in a
  ''' private instance first.
  ''' </summary>
  <JsonPropertyName("UnreliableStats")> Private _unrelStats As UnreliableStatistics
  ''' <summary>
  ''' Power load is pump-only. The flow and open fields repeat those of WaterLinkStatistics
  ''' because this class derives from load-section statistics, not link statistics.
  ''' </summary>
  Private _powerLoad As MinMaxWMean
  Private _fractionOpen As MinMaxWMean
  Private _flowrate As MinMaxWMean

#End Region


#Region "Unit Conversion Support"

  ''' <inheritdoc/>
  Public Overrides Sub ConvertAllResultUnits(
      fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System)
    ' The same system instance on both sides means nothing to convert, and returning here also
    ' skips the base conversion.
    If Object.ReferenceEquals(fromSys, toSys) Then Return
    MyBase.ConvertAllResultUnits(fromSys, toSys)
    ' Flow statistics may never have been set, so they are converted only when present.
    If _flowrate IsNot Nothing Then
      Dim fromUnit As Common.Units.Managed.Unit = fromSys.UnitOf(Driver.Units.Demand)
      Dim toUnit As Common.Units.Managed.Unit = toSys.UnitOf(Driver.Units.Demand)
      _flowrate.ConvertAllUnits(fromUnit, toUnit, fromSys.Time, toSys.Time)
    End If
  End Sub

#End Region

#Region "Flowrate Statistics"

  ''' <summary>
  '''       Sets the statistics information collected on the flowrate experienced on this link.
  ''' </summary>
  ''' <param name="min">             The min. </param>
  ''' <param name="max">             The max. </param>
  ''' <param name="sum">             The sum. </param>
  ''' <param name="count">           Number of. </param>
  ''' <param name="sumOfWeights">    The sum of weights. </param>
  ''' <param name="weightedSum">     The weighted sum. </param>
  ''' <param name="weightedMean">    The weighted mean. </param>
  Public Sub SetFlowrateStatistics(
  min As Double, max As Double, sum As Double, count As ULong,
  sumOfWeights As Double, weightedSum As Double, weightedMean As Double) _
  Implements IWaterLinkStatistics.SetFlowrateStatistics
    ' Replaces any earlier flow statistics; the values arrive already aggregated.
    _flowrate = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
  End Sub

  ''' <summary>
  '''       Gets the collected statistics on the flowrate on this link.
  ''' </summary>
  Public ReadOnly Property Flowrate As MinMaxWMean Implements IWaterLinkStatistics.Flowrate
    Get
      Return _flowrate
    End Get
  End Property

#End Region

#Region "Open Statistics"

  ''' <summary>
  '''       Sets the statistics information collected on the fraction of time this link is open.
  ''' </summary>
  ''' <param name="min">             The min. </param>
  ''' <param name="max">             The max. </param>
  ''' <param name="sum">             The sum. </param>
  ''' <param name="count">           Number of. </param>
  ''' <param name="sumOfWeights">    The sum of weights. </param>
  ''' <param name="weightedSum">     The weighted sum. </param>
  ''' <param name="weightedMean">    The weighted mean. </param>
  Public Sub SetFractionOpenStatistics(
    min As Double, max As Double, sum As Double, count As ULong,
    sumOfWeights As Double, weightedSum As Double, weightedMean As Double) _
    Implements IWaterLinkStatistics.SetFractionOpenStatistics
    ' Replaces any earlier fraction-open statistics.
    _fractionOpen = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
  End Sub

  ''' <summary>
  '''       Gets the collected statistics on the fraction time open information on this link.
  ''' </summary>
  Public ReadOnly Property FractionOpen As MinMaxWMean _
  Implements IWaterLinkStatistics.FractionOpen
    Get
      Return _fractionOpen
    End Get
  End Property

#End Region

#Region "Power Load Statistics"

  ''' <summary>
  '''       Sets the collected statistics on the power load on this pump over its lifecycle.
  ''' </summary>
  ''' <param name="min">             The min. </param>
  ''' <param name="max">             The max. </param>
  ''' <param name="sum">             The sum. </param>
  ''' <param name="count">           Number of. </param>
  ''' <param name="sumOfWeights">    The sum of weights. </param>
  ''' <param name="weightedSum">     The weighted sum. </param>
  ''' <param name="weightedMean">    The weighted mean. </param>
  Public Sub SetPowerLoadStatistics(
  min As Double, max As Double, sum As Double, count As ULong,
  sumOfWeights As Double, weightedSum As Double, weightedMean As Double)
    ' Replaces any earlier power load statistics; nothing is merged.
    _powerLoad = New MinMaxWMean(min, max, sum, count, sumOfWeights, weightedSum, weightedMean)
  End Sub

  ''' <summary>
  '''       Gets the collected statistics on the power load on this pump over its lifecycle.
  ''' </summary>
  Public ReadOnly Property PowerLoad() As MinMaxWMean
    Get
      Return _powerLoad
    End Get
  End Property

#End Region

#Region "Operational Statistics"

  ''' <summary>
  '''       Gets the total cost of operation for this asset over the realization.
  ''' </summary>
  ''' <value> The operation cost. </value>
  Public ReadOnly Property OperationalCost As Decimal
    Get
      ' Operating values all delegate to _opStats, which every constructor creates before
      ' anything reads it.
      Return _opStats.OperationalCost
    End Get
  End Property

  ''' <summary>
  '''       Gets the statistics related to the length of time this asset was in a Non Operating mode.
  ''' </summary>
  ''' <value> The non operating duration statistics. </value>
  <JsonIgnore> Public ReadOnly Property NonOperatingDuration As MinMaxSumVariance _
  Implements IOperableStatistics.NonOperatingDuration
    Get
      Return _opStats.NonOperatingDuration
    End Get
  End Property


  ''' <summary>
  '''       Gets the statistics related to the length of time this asset was in an Operating mode.
  ''' </summary>
  ''' <value> The operating duration statistics. </value>
  <JsonIgnore> Public ReadOnly Property OperatingDuration As MinMaxSumVariance Implements IOperableStatistics.OperatingDuration
    Get
      Return _opStats.OperatingDuration
    End Get
  End Property


  ''' <inheritdoc cref="IOperableStatistics.SetNonOperatingDurationStatistics"/>
  Public Sub SetNonOperatingDurationStatistics(
    min As Double, max As Double, sum As Double, count As ULong,
    immediateMean As Double, variance As Double) Implements IOperableStatistics.SetNonOperatingDurationStatistics
    ' The held operating statistics keep the values; this class keeps no copy of its own.
    _opStats.SetNonOperatingDurationStatistics(min, max, sum, count, immediateMean, variance)
  End Sub


  ''' <inheritdoc cref="IOperableStatistics.SetOperatingDurationStatistics"/>
  Public Sub SetOperatingDurationStatistics(
  min As Double, max As Double, sum As Double, count As ULong,
  immediateMean As Double, variance As Double) Implements IOperableStatistics.SetOperatingDurationStatistics
    _opStats.SetOperatingDurationStatistics(min, max, sum, count, immediateMean, variance)
  End Sub


  ''' <inheritdoc/>
  Public Sub SetFailureModeStatistics(failMode As FailureMode, stats As FailureModeStatistics) Implements IUnreliableStatistics.SetFailureModeStatistics
    ValidateUnrelStats().SetFailureModeStatistics(failMode, stats)
  End Sub

  ''' <inheritdoc cref="IUnreliableStatistics.FailureModeStatistics()"/>
  Public ReadOnly Property FailureModeStatistics() As IReadOnlyDictionary(Of Guid, FailureModeStatistics) Implements IUnreliableStatistics.FailureModeStatistics
    Get
      ' Reads may use the shared EMPTY instance directly, because nothing is written through
      ' this path.
      Return _unrelStats.FailureModeStatistics
    End Get
  End Property

  ''' <inheritdoc cref="IUnreliableStatistics.FailureModeStatistics(FailureMode)"/>
  Public ReadOnly Property FailureModeStatistics(ofFailMode As FailureMode) As FailureModeStatistics Implements IUnreliableStatistics.FailureModeStatistics
    Get
      Return _unrelStats.FailureModeStatistics(ofFailMode)
    End Get
  End Property

  ''' <inheritdoc/>
  Public Sub SetOutageDurationStatistics(
        min As Double, max As Double, sum As Double, count As ULong) _
        Implements IUnreliableStatistics.SetOutageDurationStatistics
    ' Goes through ValidateUnrelStats so writes never land on the shared EMPTY instance.
    ValidateUnrelStats().SetOutageDurationStatistics(min, max, sum, count)
  End Sub

  ''' <inheritdoc/>
  Public Sub SetOperationalDurationStatistics(
        min As Double, max As Double, sum As Double, count As ULong) _
        Implements IUnreliableStatistics.SetOperationalDurationStatistics
    ValidateUnrelStats().SetOperationalDurationStatistics(min, max, sum, count)
  End Sub

  ''' <inheritdoc/>
  Public Sub SetOutageAttributionStatistics(
        failMode As FailureMode, min As Double, max As Double, sum As Double, count As ULong) _
        Implements IUnreliableStatistics.SetOutageAttributionStatistics
    ValidateUnrelStats().SetOutageAttributionStatistics(failMode, min, max, sum, count)
  End Sub

  ''' <inheritdoc/>
  Public Sub SetOutageAttributionStatistics(
        fragCurve As FragilityCurve, min As Double, max As Double, sum As Double, count As ULong) _
        Implements IUnreliableStatistics.SetOutageAttributionStatistics
    ValidateUnrelStats().SetOutageAttributionStatistics(fragCurve, min, max, sum, count)
  End Sub

  ''' <inheritdoc  cref="IUnreliableStatistics.OutageDuration"/>
  <JsonIgnore> Public ReadOnly Property OutageDuration As MinMaxMeanStat Implements IUnreliableStatistics.OutageDuration
    Get
      Return _unrelStats.OutageDuration
    End Get
  End Property

  ''' <inheritdoc  cref="IUnreliableStatistics.OperationalDuration"/>
  <JsonIgnore> Public ReadOnly Property OperationalDuration As MinMaxMeanStat Implements IUnreliableStatistics.OperationalDuration
    Get
      Return _unrelStats.OperationalDuration
    End Get
  End Property

  ''' <inheritdoc cref="IUnreliableStatistics.OutageAttributions"/>
  <JsonIgnore> Public ReadOnly Property OutageAttributions As IReadOnlyDictionary(Of Guid, MinMaxMeanStat) Implements IUnreliableStatistics.OutageAttributions
    Get
      Return _unrelStats.OutageAttributions
    End Get
  End Property

  ''' <inheritdoc cref="IUnreliableStatistics.OutageAttribution(FailureMode)"/>
  Public ReadOnly Property OutageAttribution(forMode As FailureMode) As MinMaxMeanStat Implements IUnreliableStatistics.OutageAttribution
    Get
      Return _unrelStats.OutageAttribution(forMode)
    End Get
  End Property

  ''' <inheritdoc cref="IUnreliableStatistics.HasReliabilityFailures"/>
  <JsonIgnore> Public ReadOnly Property HasReliabilityFailures() As Boolean Implements IUnreliableStatistics.HasReliabilityFailures
    Get
      Return _unrelStats.HasReliabilityFailures
    End Get
  End Property

  ''' <inheritdoc cref="IUnreliableStatistics.UnreliableReport"/>
  Public Overridable ReadOnly Property UnreliableReport(Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
    Get
      Return _unrelStats.UnreliableReport(inHTML)
    End Get
  End Property

  ''' <inheritdoc cref="IUnreliableStatistics.UnreliableReport"/>
  Public Overridable ReadOnly Property UnreliableReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
    Get
      Return _unrelStats.UnreliableReport(realSite, inHTML)
    End Get
  End Property

#End Region

#Region "Set Support"

  ''' <summary>
  '''       Sets the total cost of operation for this asset over the realization.
  ''' </summary>
  ''' <param name="opCost"> The operation cost. </param>
  Public Sub SetOperationalCost(opCost As Decimal) Implements IOperableStatistics.SetOperationalCost
    _opStats.OperationalCost = opCost
  End Sub

  ''' <inheritdoc/>
  Public Sub CopyFrom(fromStats As IOperableStatistics) Implements IOperableStatistics.CopyFrom
    ' Replaces the operating statistics with a new instance built from the source; the old
    ' instance is dropped.
    _opStats = New OperableStatistics(fromStats)
  End Sub

  ''' <inheritdoc/>
  Public Sub CopyFrom(fromStats As IUnreliableStatistics) Implements IUnreliableStatistics.CopyFrom
    ' The new instance is never EMPTY, so later writes keep using it as is.
    _unrelStats = New UnreliableStatistics(fromStats)
  End Sub

  Public Sub CopyFrom(fromStats As IWaterLinkStatistics) Implements IWaterLinkStatistics.CopyFrom
    ' Builds new flow and open instances instead of sharing the source's objects.
    _flowrate = New MinMaxWMean(fromStats.Flowrate)
    _fractionOpen = New MinMaxWMean(fromStats.FractionOpen)
  End Sub

#End Region

#Region "Reporting and Console Support"

  Public Overridable Sub LoadWaterPumpPropertyEntries(
        unrel As IUnreliable(Of FailureMode), spec As IUnreliable(Of FailureMode),
        pe As PropertyEntry, sr As SiteRealization
      )
    ' The call order sets the display order: link values, failures, operating time, voltage,
    ' load service, then power load.
    GetWaterLinkStatProperties(Me, pe)
    LoadUnreliableStatProperties(unrel, spec, pe)

    LoadOperatingPropertyEntries(pe)

    ' Voltage entries appear only when voltage results were recorded.
    If HasVoltageResults Then
      GetVoltageStatisticProperties(Me, pe)
    End If

    ' sr must not be Nothing, since its power utility statistics are read here.
    LoadLoadServicePropertyEntries(sr.PowerUtilityStatistics, pe)

    ' PowerLoad must have been set, since its members are read directly.
    With PowerLoad
      pe.AddSubProperty("Min", .Min, "Power Load",
                        "The minimum power load at any point for this pump.",
                        PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Max", .Max, "Power Load",
                        "The maximum power load at any point for this pump.",
                        PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Mean", .Mean, "Power Load",
                        "The average power load for this pump.",
                        PropertyEntry.POWER_STYLE)
      pe.AddSubProperty("Weighted Mean", .WeightedMean, "Power Load",
                        "The time averaged power load for this pump.",
                        PropertyEntry.POWER_STYLE)
    End With
  End Sub

  Public Overridable Sub LoadOperatingPropertyEntries(pe As PropertyEntry, Optional otCat As String = "Operating Statistics") Implements IOperableStatistics.LoadOperatingPropertyEntries
    With Me.OperatingDuration
      Dim operations As ULong = .Count
      Dim cost As Decimal = Me.OperationalCost
      pe.AddSubProperty("Occurrences", operations, otCat,
                        "The number of operating periods that occurred.")
      ' With no operating periods, the cost and time details are left out and only the zero
      ' count appears.
      If operations > 0 Then
        ' Cost is shown in dollars per year, e.g. 1234.5 shows as "$1,234.5 per Year".
        Dim opCostStyle As New PropertyStyle("", "$#,##0.## per Year", "")
        pe.AddSubProperty("Operational Cost", cost, otCat,
                          "The annual cost of operation of this asset.", opCostStyle)
        ' A group entry with no value of its own, holding the time statistics listed below it.
        Dim myPE As PropertyEntry = pe.AddSubProperty("Operating Time", Nothing, otCat)
        Dim min As Double = Me.OperatingDuration.Min
        myPE.AddSubProperty("Min", min, "",
                            $"The minimum amount of operating time recorded for this asset for any {OutageOrDeployment()}",
                            PropertyEntry.HOURS_STYLE)
        Dim max As Double = Me.OperatingDuration.Max
        myPE.AddSubProperty("Max", max, "",
                            $"The maximum amount of operating time recorded for this asset for any {OutageOrDeployment()}",
                            PropertyEntry.HOURS_STYLE)
        Dim mean As Double = Me.OperatingDuration.Mean
        myPE.AddSubProperty("Average", mean, "",
                            $"The average amount of operating time recorded for this asset for all {OutageOrDeployment()}s",
                            PropertyEntry.HOURS_STYLE)
        Dim std As Double = Me.OperatingDuration.StandardDeviation
        myPE.AddSubProperty("Standard Deviation", std, "",
                            $"The standard deviation of all operating time recorded for this asset for all {OutageOrDeployment()}s",
                            PropertyEntry.HOURS_STYLE)
        Dim sum As Double = Me.OperatingDuration.Sum
        myPE.AddSubProperty("Total", sum, "",
                            $"The sum of all operating time recorded for this asset for all {OutageOrDeployment()}s",
                            PropertyEntry.HOURS_STYLE)
      End If
    End With
  End Sub

  Public Overridable Sub LoadUnreliableStatProperties(Of FMT As FailureMode)(unrel As IUnreliable(Of FMT), spec As IUnreliable(Of FailureMode),
        pe As PropertyEntry, Optional dtCat As String = "Failure Statistics") Implements IUnreliableStatistics.LoadUnreliableStatProperties
    ' Passes Me as the statistics source, so the entries read this pump's delegated failure
    ' statistics.
    LoadUnreliableStatPropertyEntries(unrel, Me, spec, pe, dtCat)
  End Sub

#End Region

#Region "Serialization Support"

  Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo,
                                     context As Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
    ' Keys must match the names read back in the serialization constructor.
    info.AddValue("_opStats", _opStats)
    info.AddValue("_unrelStats", _unrelStats)
    info.AddValue("_powerLoad", _powerLoad)
    info.AddValue("_flowrate", _flowrate)
    info.AddValue("_fractionOpen", _fractionOpen)
  End Sub

#End Region

#Region "Utility"

  Protected Function ValidateUnrelStats() As UnreliableStatistics
    ' Reference comparison means only the shared EMPTY object is replaced; a private instance
    ' already present is kept.
    If _unrelStats Is UnreliableStatistics.EMPTY Then _unrelStats = New UnreliableStatistics()
    Return _unrelStats
  End Function

#End Region

#Region "Copy Constructors"

  Public Sub New()
    ' Fresh operating statistics but the shared EMPTY failure statistics, so reads work before
    ' any failure data exists.
    _opStats = New OperableStatistics
    _unrelStats = UnreliableStatistics.EMPTY
  End Sub

  Public Sub New(copy As WaterPumpStatistics)
    MyBase.New(copy)
    _opStats = New OperableStatistics
    _unrelStats = UnreliableStatistics.EMPTY
    ' The casts pick the CopyFrom overload for each interface; the copy implements all three, so
    ' an uncast call would not resolve to one of them.
    CopyFrom(CType(copy, IOperableStatistics))
    CopyFrom(CType(copy, IUnreliableStatistics))
    CopyFrom(CType(copy, IWaterLinkStatistics))
    ' Power load is not covered by any CopyFrom, so it is copied here.
    _powerLoad = New MinMaxWMean(copy._powerLoad)
  End Sub

#End Region

#Region "Serialization Support"

  ''' <summary>
  '''   Basic Constructor used for serialization.
  ''' </summary>
  ''' <param name="info">    The Serialization info containing all object information. </param>
  ''' <param name="context"> The Serialization context to use within this objects creation. </param>
  Protected Sub New(info As Runtime.Serialization.SerializationInfo,
                    context As Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
    ' Each holder gets a default value before the stored values are read.
    _opStats = New OperableStatistics
    _unrelStats = UnreliableStatistics.EMPTY
    ' Keys must match the names written in GetObjectData.
    ExtractClassValue(_opStats, "_opStats", info)
    ExtractClassValue(_unrelStats, "_unrelStats", info)
    ExtractClassValue(_powerLoad, "_powerLoad", info)
    ExtractClassValue(_flowrate, "_flowrate", info)
    ExtractClassValue(_fractionOpen, "_fractionOpen", info)
  End Sub

#End Region

End Class
