Imports System.Runtime.Serialization
Imports System.Text
Imports System.Text.Json.Serialization

Imports Common.Collections
Imports Common.Util
Imports Common.Units.Managed
Imports Common.Util.PropertyExtensions
Imports Common.Util.UtilFuncs
Imports Common.Util.UtilFuncs.HTML
Imports MDT.DesignModeUtils
Imports MDT.Time
Imports universeBase

''' <summary><para>Statistics code common to all generator archetypes.</para></summary>
<Serializable>
Public MustInherit Class GeneratorStatistics : Inherits OperableStatistics

    Implements IUnreliableStatistics
    Implements IDeserializationCallback
    Implements IVoltageStatistics

#Region "Private Fields"

    ''' <summary>The unreliable statistics object to support failure behaviors.</summary>
    <JsonPropertyName("UnreliableStats")> Private _unrelStats As UnreliableStatistics = UnreliableStatistics.EMPTY

    ''' <summary>The energy production statistics</summary>
    Private _energy As New MinMaxSumVariance(0.0, 0.0, 0.0, 0UL, 0.0, 0.0)

    ''' <summary>The heat production statistics.</summary>
    Private _heat As New MinMaxSumVariance(0.0, 0.0, 0.0, 0UL, 0.0, 0.0)

    ''' <summary>The utilization statistics</summary>
    Private _utilization As New MinMaxSumVariance(0.0, 0.0, 0.0, 0UL, 0.0, 0.0)

    ''' <summary>The efficiency statistics.</summary>
    Private _efficiency As New MinMaxSumVariance(0.0, 0.0, 0.0, 0UL, 0.0, 0.0)

    ''' <summary>The overall efficiency statistics.</summary>
    Private _overallEff As New MinMaxSumVariance(0.0, 0.0, 0.0, 0UL, 0.0, 0.0)

    ''' <summary>
    ''' The field starts with an empty histogram so a new instance can be reported without a
    ''' check. The setter accepts any value, including Nothing.
    ''' </summary>
    Private _HeatUtilizationHistogram As New HistogramStat
    ''' <summary>The Heat Utilization histogram.</summary>
    Public Property HeatUtilizationHistogram As HistogramStat
        Get
            Return Me._HeatUtilizationHistogram
        End Get
        Set(value As HistogramStat)
            Me._HeatUtilizationHistogram = value
        End Set
    End Property

    ''' <summary>Whether or not to include usable heat statistics.</summary>
    <JsonPropertyName("InclUsableHeat")> Private ReadOnly _incUsableHeat As Boolean = True

    ''' <summary>Whether or not to include overall efficiency statistics</summary>
    <JsonPropertyName("InclOverallEff")> Private ReadOnly _incOverallEff As Boolean = True

    ''' <summary>
    ''' The field starts with an empty histogram so a new instance can be reported without a
    ''' check. The setter accepts any value, including Nothing.
    ''' </summary>
    Private _UtilizationHistogram As New HistogramStat
    ''' <summary>The Utilization histogram.</summary>
    Public Property UtilizationHistogram As HistogramStat
        Get
            Return Me._UtilizationHistogram
        End Get
        Set(value As HistogramStat)
            Me._UtilizationHistogram = value
        End Set
    End Property

    ''' <summary>The voltage statistics for the generator</summary>
    Private _voltage As New MinMaxWMeanMoment(0.0, 0.0, 0.0, 0UL, 0.0, 0.0, 0.0, 0.0)


#End Region 'Private Fields

#Region "Public Methods"

#Region "Set"

#Region "Voltage"
    Public Sub SetVoltageStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double) Implements IVoltageStatistics.SetVoltageStatistics
        ' The whole statistic is replaced; earlier values are not merged with the new ones.
        Me._voltage = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    Public ReadOnly Property Voltage As MinMaxWMeanMoment Implements IVoltageStatistics.Voltage
        Get
            Return Me._voltage
        End Get
    End Property
#End Region 'Voltage

    ''' <summary>Sets this energy production statistics object's data.</summary>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    ''' <param name="immediateMean">The current sample mean.</param>
    ''' <param name="variance">The current population variance.</param>
    Public Sub SetEnergyStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        ' Each Set method replaces the stored statistic outright; nothing accumulates across
        ' calls.
        Me._energy = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    ''' <summary>Sets this heat production statistics object's data.</summary>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    ''' <param name="immediateMean">The current sample mean.</param>
    ''' <param name="variance">The current population variance.</param>
    Public Sub SetHeatStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        Me._heat = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    ''' <summary>Sets this utilization statistics object's data.</summary>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    ''' <param name="immediateMean">The current sample mean.</param>
    ''' <param name="variance">The current population variance.</param>
    Public Sub SetUtilizationStatistics(min As Double, max As Double, sum As Double, count As ULong,
                                        immediateMean As Double, variance As Double)
        Me._utilization = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    ''' <summary>Sets this efficiency statistics object's data.</summary>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    ''' <param name="immediateMean">The current sample mean.</param>
    ''' <param name="variance">The current population variance.</param>
    Public Sub SetEfficiencyStatistics(min As Double, max As Double, sum As Double, count As ULong,
                                       immediateMean As Double, variance As Double)
        Me._efficiency = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    ''' <summary>Sets this overall efficiency statistics object's data.</summary>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    ''' <param name="immediateMean">The current sample mean.</param>
    ''' <param name="variance">The current population variance.</param>
    Public Sub SetOverallEfficiencyStatistics(min As Double, max As Double, sum As Double, count As ULong,
                                              immediateMean As Double, variance As Double)
        Me._overallEff = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    ''' <summary>Set the statistics for a given failure mode.</summary>
    ''' <param name="failMode">The failure mode whose associated statistics to set.</param>
    ''' <param name="fmStats">The statistics to set.</param>
    ''' <exception cref="ArgumentNullException">Thrown when <paramref name="failMode"/> or <paramref name="fmStats" /> is <c>Nothing/null</c>.</exception>
    Public Sub SetFailureModeStatistics(failMode As FailureMode, fmStats As FailureModeStatistics) Implements IUnreliableStatistics.SetFailureModeStatistics
        Me.ValidateUnrelStats.SetFailureModeStatistics(failMode, fmStats)
    End Sub
#End Region 'Set

#Region "Get"
    ''' <summary>Gets the energy production statistics.</summary>
    ReadOnly Property Energy As MinMaxSumVariance
        Get
            Return Me._energy
        End Get
    End Property

    ''' <summary>Gets the heat production statistics.</summary>
    ReadOnly Property Heat As MinMaxSumVariance
        Get
            Return Me._heat
        End Get
    End Property

    ''' <summary>Gets the utilization statistics.</summary>
    ReadOnly Property Utilization As MinMaxSumVariance
        Get
            Return Me._utilization
        End Get
    End Property

    ''' <summary>Gets the efficiency statistics.</summary>
    ReadOnly Property Efficiency As MinMaxSumVariance
        Get
            Return Me._efficiency
        End Get
    End Property

    ''' <summary>Gets the overall efficiency statistics.</summary>
    ReadOnly Property OverallEfficiency As MinMaxSumVariance
        Get
            Return Me._overallEff
        End Get
    End Property

    ''' <summary>Gets the statistics of the failure modes of this instance.</summary>
    Public ReadOnly Property FailureModeStatistics As Common.Collections.IReadOnlyDictionary(Of Guid, FailureModeStatistics) Implements IUnreliableStatistics.FailureModeStatistics
        Get
            Return Me._unrelStats.FailureModeStatistics
        End Get
    End Property

    ''' <summary>Gets the statistics for a given failure mode.</summary>
    ''' <param name="ofFailMode">The failure mode whose statistics to get.</param>
    Public ReadOnly Property FailureModeStatistics(ofFailMode As FailureMode) As FailureModeStatistics Implements IUnreliableStatistics.FailureModeStatistics
        Get
            Return Me._unrelStats.FailureModeStatistics(ofFailMode)
        End Get
    End Property

#End Region 'Get

#Region "Validate"
    ''' <summary>Get the validated unreliable statistics for the following set methods.</summary>
    ''' <returns>The validated statistics.</returns>
    ''' <remarks>After validation, it is guaranteed that the underlying instance is not <see cref="UnreliableStatistics.EMPTY"/>.</remarks>
    Protected Function ValidateUnrelStats() As UnreliableStatistics
        ' This is an identity test against the shared EMPTY instance. Replacing it before use
        ' means the outage setters below act on an UnreliableStatistics owned by this object,
        ' not on the instance every object starts with.
        If Me._unrelStats Is UnreliableStatistics.EMPTY Then
            Me._unrelStats = New UnreliableStatistics
        End If
        Return Me._unrelStats
    End Function
#End Region 'Validate

#Region "Outage Modes"
    ''' <summary>Sets the overall outage duration statistics.</summary>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    Public Sub SetOutageDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageDurationStatistics
        ' ValidateUnrelStats runs first, so the outage data lands in an instance owned by this
        ' object.
        Me.ValidateUnrelStats.SetOutageDurationStatistics(min, max, sum, count)
    End Sub

    ''' <summary>Sets the operational duration statistics.</summary>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    Public Sub SetOperationalDurationStatistics(min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOperationalDurationStatistics
        Me.ValidateUnrelStats.SetOperationalDurationStatistics(min, max, sum, count)
    End Sub

    ''' <summary>Set the statistics for the time a given failure mode required to effect an outage.</summary>
    ''' <param name="failMode">The failure mode whose associated statistics to set.</param>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    ''' <exception cref="ArgumentNullException">Thrown when <paramref name="failMode" /> is <c>Nothing/null</c>.</exception>
    ''' <exception cref="KeyNotFoundException">Thrown when <paramref name="failMode" /> was not found in this instance.</exception>
    Public Sub SetOutageAttributionStatistics(failMode As FailureMode, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
        Me.ValidateUnrelStats.SetOutageAttributionStatistics(failMode, min, max, sum, count)
    End Sub

    ''' <summary>Set the statistics for the time a given fragility curve required to effect an outage.</summary>
    ''' <param name="fragCurve">The fragility curve whose associated statistics to set.</param>
    ''' <param name="min">The minimum value encountered.</param>
    ''' <param name="max">The maximum value encountered.</param>
    ''' <param name="sum">The sum of all the encountered values.</param>
    ''' <param name="count">The number of values that generated the sum.</param>
    ''' <exception cref="ArgumentNullException">Thrown when <paramref name="fragCurve" /> is <c>Nothing/null</c>.</exception>
    ''' <exception cref="KeyNotFoundException">Thrown when <paramref name="fragCurve" /> was not found in this instance.</exception>
    Public Sub SetOutageAttributionStatistics(fragCurve As FragilityCurve, min As Double, max As Double, sum As Double, count As ULong) Implements IUnreliableStatistics.SetOutageAttributionStatistics
        Me.ValidateUnrelStats.SetOutageAttributionStatistics(fragCurve, min, max, sum, count)
    End Sub

    ''' <summary>Gets the statistics of the amount of time when an outage was effected by failure modes.</summary>
    <JsonIgnore> Public ReadOnly Property OutageDuration As MinMaxMeanStat Implements IUnreliableStatistics.OutageDuration
        Get
            Return Me._unrelStats.OutageDuration
        End Get
    End Property

    ''' <summary>Gets the statistics of the amount of time when Not in an outage.</summary>
    <JsonIgnore> Public ReadOnly Property OperationalDuration As MinMaxMeanStat Implements IUnreliableStatistics.OperationalDuration
        Get
            Return Me._unrelStats.OperationalDuration
        End Get
    End Property

    ''' <summary>Gets the statistics of the amount of time when a failure mode can effect an outage.</summary>
    <JsonIgnore> Public ReadOnly Property OutageAttributions As Common.Collections.IReadOnlyDictionary(Of Guid, MinMaxMeanStat) Implements IUnreliableStatistics.OutageAttributions
        Get
            Return Me._unrelStats.OutageAttributions
        End Get
    End Property

    ''' <summary>Gets the statistics for when the given failure mode was actually the reason for an outage.</summary>
    ''' <param name="forMode">The failure mode whose outage attribution statistics to get.</param>
    ''' <returns>The outage attribution statistics associated with the given failure mode.</returns>
    Public ReadOnly Property OutageAttribution(forMode As FailureMode) As MinMaxMeanStat Implements IUnreliableStatistics.OutageAttribution
        Get
            Return Me._unrelStats.OutageAttribution(forMode)
        End Get
    End Property
#End Region 'Outage Modes

#Region "Failures"
    ''' <summary>True if there were reliability failures, false otherwise.</summary>
    <JsonIgnore> Public ReadOnly Property HasReliabilityFailures As Boolean Implements IUnreliableStatistics.HasReliabilityFailures
        Get
            Return Me._unrelStats.HasReliabilityFailures
        End Get
    End Property
#End Region 'Failures

#Region "Reporting"
    ''' <summary>
    ''' Provides a <see cref="System.String">string</see> report on the generator statistics.  Does Not include the <see cref="ToString" /> of the base statistics.
    ''' </summary>
    ''' <param name="unitSys">The <see cref="UnitSystem" /> to use.  Will use the Abstract units if Nothing.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    Public Overridable Overloads ReadOnly Property GeneratorReport(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Get
            Dim newln As String = Newline(inHTML, 1)
            Dim tb As String = Tab(inHTML)
            Dim builder As New StringBuilder
            If inHTML Then builder.Append("<html>")
            ' Nothing falls back to the WNTR unit system of Driver.Units.
            unitSys = If(unitSys Is Nothing, Driver.Units.WNTR, unitSys)
            Dim kwhUnit As Unit = Driver.Units.KilowattHour
            builder.Append(Bold(GetHeaderText(), inHTML)).Append(newln)
            If inHTML Then builder.Append("<hr>")
            Dim hrs As Unit = Driver.Units.Hour

            'Run Time
            builder.Append(tb).Append(Bold(Underline("Run Time", inHTML), inHTML)).Append(newln)
            ' Run and down times are labelled in hours from Driver.Units.
            AppendData(builder, Me.OperatingDuration, hrs, inHTML:=inHTML)
            builder.Append(newln).Append(newln)

            'Down time
            builder.Append(tb).Append(Bold(Underline("Down Time", inHTML), inHTML)).Append(newln)
            AppendData(builder, Me.NonOperatingDuration, hrs, inHTML:=inHTML)
            builder.Append(newln).Append(newln)

            'Energy
            builder.Append(tb).Append(Bold(Underline("Energy Produced", inHTML), inHTML)).Append(newln)
            ' Energy and heat are labelled in kilowatt-hours from Driver.Units, with the unit
            ' left singular.
            AppendData(builder, Me._energy, kwhUnit, pluralizeUnits:=False, inHTML:=inHTML)
            builder.Append(newln).Append(newln)

            ' Usable Heat
            If Me._incUsableHeat Then
                builder.Append(tb).Append(Bold(Underline("Usable Heat Provided", inHTML), inHTML)).Append(newln)
                AppendData(builder, Me._heat, kwhUnit, pluralizeUnits:=False, inHTML:=inHTML)
                builder.Append(newln).Append(newln)
            End If

            ' Usage statistics
            builder.Append(tb).Append(Bold(Underline("Utilization", inHTML), inHTML)).Append(newln)
            ' Format "p" multiplies by 100, so utilization is held as a fraction: 0.853 prints
            ' as 85.30 % in the usual culture. AppendData rounds to three decimals first, so
            ' 0.85349 also prints as 85.30 %.
            AppendData(builder, Me._utilization, Unit.Unitless, formatSpec:="p", pluralizeUnits:=False, inHTML:=inHTML)
            builder.Append(newln).Append(newln)

            'Efficiency
            builder.Append(tb).Append(Bold(Underline("Efficiency", inHTML), inHTML)).Append(newln)
            AppendData(builder, Me._efficiency, Unit.Unitless, formatSpec:="p", pluralizeUnits:=False, inHTML:=inHTML)

            ' The separating newlines sit inside the If. When overall efficiency is omitted,
            ' the report ends right after the efficiency block with no trailing blank lines.
            If Me._incOverallEff Then
                builder.Append(newln).Append(newln)
                builder.Append(tb).Append(Bold(Underline("Overall Efficiency", inHTML), inHTML)).Append(newln)
                AppendData(builder, Me._overallEff, Unit.Unitless, formatSpec:="p", pluralizeUnits:=False, inHTML:=inHTML)
            End If
            If inHTML Then builder.Append("</html>")
            Return builder.ToString
        End Get
    End Property

    ''' <summary>
    ''' Provides a <see cref="System.String">string</see> report on the generator statistics.  Does Not include the <see cref="ToString(SiteRealization, Common.Units.Managed.System, Boolean)" /> of the base statistics.
    ''' </summary>
    ''' <param name="realSite">The <see cref="SiteRealization">site realization</see> from where this instance was gathered.</param>
    ''' <param name="unitSys">The <see cref="UnitSystem" /> to use.  Will use the Abstract units if Nothing.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    Public Overridable Overloads ReadOnly Property GeneratorReport(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Get
            ' The plain header text is swapped for the site header, which starts with the same
            ' words and adds the total DBT time. The swap only works while the report contains
            ' GetHeaderText() verbatim.
            Return Me.GeneratorReport(unitSys, inHTML).Replace(GetHeaderText, GetHeaderText(realSite)).ToString
        End Get
    End Property

    ''' <summary>
    ''' Creates a string representation of a GeneratorStatistics instance.
    ''' </summary>
    ''' <param name="unitSys">The <see cref="UnitSystem" /> to use.  Will use the Abstract units if Nothing.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    ''' <returns>A string representation of this instance's state.</returns>
    Public Overrides Overloads Function ToString(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Dim base As String = MyBase.ToString(unitSys, inHTML)
        Dim nwln As String = Newline(inHTML:=inHTML)
        ' Separators are added only when the base report has content, so an empty base adds no
        ' leading blank lines.
        If Not String.IsNullOrEmpty(base) Then base &= nwln & nwln

        'make the production report
        If inHTML Then base = "<html>" & base & "</html>"
        ' In HTML mode the base report sits in its own html element, and the generator report,
        ' which wraps itself, follows it.
        Return base & Me.GeneratorReport(unitSys, inHTML)
    End Function

    ''' <summary>Builds a string report of the failure modes of this generator.</summary>
    ''' <param name="inHTML">Whether or not to generate the string in HTML.</param>
    ''' <returns>A string report of the failure modes of this generator.</returns>
    Public Overridable Overloads ReadOnly Property UnreliableReport(Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
        Get
            Return Me._unrelStats.UnreliableReport(inHTML)
        End Get
    End Property

    ''' <summary>Builds a string report of the failure modes of this generator.</summary>
    ''' <param name="realSite">The site realization from where this instance was gathered.</param>
    ''' <param name="inHTML">Whether or not to generate the string in HTML.</param>
    ''' <returns>A string report of the failure modes of this generator.</returns>
    Public Overridable Overloads ReadOnly Property UnreliableReport(realSite As SiteRealization, Optional inHTML As Boolean = True) As String Implements IUnreliableStatistics.UnreliableReport
        Get
            Return Me._unrelStats.UnreliableReport(realSite, inHTML)
        End Get
    End Property

    ''' <summary>
    ''' Creates a string representation of a GeneratorStatistics instance.
    ''' </summary>
    ''' <param name="realSite">The <see cref="SiteRealization">site realization</see> from where this instance was gathered.</param>
    ''' <param name="unitSys">The <see cref="UnitSystem" /> to use.  Will use the Abstract units if Nothing.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    ''' <returns>A string representation of this instance's state.</returns>
    Public Overrides Overloads Function ToString(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Dim base As String = MyBase.ToString(realSite, unitSys, inHTML)
        Dim nwln As String = Newline(inHTML:=inHTML)
        If Not String.IsNullOrEmpty(base) Then base &= nwln & nwln

        'make the production report
        If inHTML Then base = "<html>" & base & "</html>"

        ' Same layout as the overload without a site; the site is passed on so both headers
        ' carry site data.
        Return base & Me.GeneratorReport(realSite, unitSys, inHTML)
    End Function

    ''' <summary>Appends the minimum, maximum, mean and optionally the total of a statistic to a report.</summary>
    ''' <param name="toBuf">The buffer to which to append.</param>
    ''' <param name="toWrite">The statistic to write.</param>
    ''' <param name="units">The units of the statistic.</param>
    ''' <param name="formatSpec">The numeric format specifier.</param>
    ''' <param name="pluralizeUnits">Whether or not to pluralize the units.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    ''' <param name="includeTotal">Whether or not to include the total.</param>
    Protected Shared Sub AppendData(toBuf As StringBuilder, toWrite As MinMaxMeanStat, units As Unit, Optional formatSpec As String = "N",
                                    Optional pluralizeUnits As Boolean = True, Optional inHTML As Boolean = True, Optional includeTotal As Boolean = False)
        Dim newln As String = Newline(inHTML, 1)
        Dim tb As String = Tab(inHTML, 1)
        ' Values are rounded to three decimals before formatting. With the default "N" (two
        ' decimals in most cultures), 12.3456 becomes 12.346 and then prints as 12.35.
        Dim total As Double = Math.Round(toWrite.Sum, 3)
        Dim min As Double = Math.Round(toWrite.Min, 3)
        Dim max As Double = Math.Round(toWrite.Max, 3)
        Dim mean As Double = Math.Round(toWrite.Mean, 3)
        Dim unitStr As String = units.ToUnitString(inHTML)
        ' No call in this class passes includeTotal, so these generator report sections show
        ' min, max and mean only.
        If includeTotal Then
            toBuf.Append(tb).Append(tb).Append(Bold("Total: ", inHTML)).Append(total.ToString(formatSpec)).Append(" "c).Append(unitStr).Append(newln)
        End If
        ' Every line ends with a newline, so the MinMaxSumVariance overload can continue right
        ' after the mean line.
        toBuf.Append(tb).Append(tb).Append(Bold("Min: ", inHTML)).Append(min.ToString(formatSpec)).Append(" "c).Append(unitStr).Append(newln)
        toBuf.Append(tb).Append(tb).Append(Bold("Max: ", inHTML)).Append(max.ToString(formatSpec)).Append(" "c).Append(unitStr).Append(newln)
        toBuf.Append(tb).Append(tb).Append(Bold("Mean: ", inHTML)).Append(mean.ToString(formatSpec)).Append(" "c).Append(unitStr).Append(newln)
    End Sub

    ''' <summary>Appends the minimum, maximum, mean, standard deviation, variance and optionally the total of a statistic to a report.</summary>
    ''' <param name="toBuf">The buffer to which to append.</param>
    ''' <param name="toWrite">The statistic to write.</param>
    ''' <param name="units">The units of the statistic.</param>
    ''' <param name="formatSpec">The numeric format specifier.</param>
    ''' <param name="pluralizeUnits">Whether or not to pluralize the units.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    ''' <param name="includeTotal">Whether or not to include the total.</param>
    Protected Shared Sub AppendData(toBuf As StringBuilder, toWrite As MinMaxSumVariance, units As Unit, Optional formatSpec As String = "N",
                                    Optional pluralizeUnits As Boolean = True, Optional inHTML As Boolean = True, Optional includeTotal As Boolean = False)
        Dim newln As String = Newline(inHTML, 1)
        Dim tb As String = Tab(inHTML, 1)
        ' The cast makes overload resolution pick the MinMaxMeanStat version for the min, max,
        ' mean and total lines. Without it this same overload would be chosen again and would
        ' recurse until the stack overflows.
        AppendData(toBuf, CType(toWrite, MinMaxMeanStat), units, formatSpec, pluralizeUnits, inHTML, includeTotal)
        Dim var As Double = Math.Round(toWrite.Variance, 3)
        ' The square root is taken of the unrounded variance and then rounded. Example: a
        ' variance of 2.25 gives 1.5.
        Dim stdDev As Double = Math.Round(Math.Sqrt(toWrite.Variance), 3)
        Dim unitStr As String = units.ToUnitString(inHTML)
        toBuf.Append(tb).Append(tb).Append(Bold("Standard Deviation: ", inHTML)).Append(stdDev.ToString(formatSpec)).Append(" "c).Append(unitStr).Append(newln)
        ' Variance is reported in the squared unit, e.g. kWh multiplied by kWh for energy.
        Dim sqUnitStr As String = (units * units).ToUnitString(inHTML)
        ' There is no trailing newline, so each caller decides the spacing after the block, as
        ' GeneratorReport does with two newlines.
        toBuf.Append(tb).Append(tb).Append(Bold("Variance: ", inHTML)).Append(var.ToString(formatSpec)).Append(" "c).Append(sqUnitStr)
    End Sub
#End Region 'Reporting

    ''' <summary>Copy relevant field data from one instance to this instance.</summary>
    ''' <param name="fromStats">The statistics from which to copy values.</param>
    Public Sub CopyFrom(fromStats As IUnreliableStatistics) Implements IUnreliableStatistics.CopyFrom
        ' This always creates a new object, even when fromStats holds no data. After this call
        ' ValidateUnrelStats no longer sees the EMPTY instance.
        Me._unrelStats = New UnreliableStatistics(fromStats)
    End Sub

#End Region 'Public Methods

#Region "Serialization"
    ''' <summary>
    ''' This runs after the object graph is deserialized. If extraction left the heat statistics
    ''' or the heat histogram Nothing, they are reset to empty values so the report and
    ''' property-entry code can read them.
    ''' </summary>
    Public Sub OnDeserialization(sender As Object) Implements IDeserializationCallback.OnDeserialization
        If Me._heat Is Nothing Then
            Me._heat = New MinMaxSumVariance(0, 0, 0, 0, 0, 0)
        End If
        If Me.HeatUtilizationHistogram Is Nothing Then
            Me.HeatUtilizationHistogram = New HistogramStat
        End If
    End Sub

    ''' <summary>
    ''' Populates a SerializationInfo with the data needed to serialize the target object.
    ''' </summary>
    ''' <param name="info">The SerializationInfo to populate with data.</param>
    ''' <param name="context">The destination for this serialization.(Can be null)</param>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        ' Base data is written first, then this class's fields, under the keys the
        ' deserialization constructor reads back.
        MyBase.GetObjectData(info, context)
        info.AddValue("_unrelStats", Me._unrelStats)
        info.AddValue("_energy", Me._energy)
        info.AddValue("_heat", Me._heat)
        info.AddValue("_utilization", Me._utilization)
        info.AddValue("_efficiency", Me._efficiency)
        info.AddValue("_overallEff", Me._overallEff)

        info.AddValue("_utilHist", Me.UtilizationHistogram)
        info.AddValue("_heatUtilHist", Me.HeatUtilizationHistogram)

        info.AddValue("_incUsableHeat", Me._incUsableHeat)
        info.AddValue("_incOverallEff", Me._incOverallEff)

        info.AddValue("_voltage", Me._voltage)
    End Sub
#End Region 'Serialization

#Region "Voltage Reporting"
    ''' <summary>
    ''' Provides a <see cref="System.String">string</see> report on the generator voltage statistics.
    ''' </summary>
    ''' <param name="unitSys">The <see cref="UnitSystem" /> to use.  Will use the Abstract units if Nothing.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    Public Overridable Overloads ReadOnly Property VoltageReport(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            Dim nwln As String = Newline(inHTML:=inHTML)
            Dim tb As String = Tab(inHTML)
            ' Nothing falls back to the WNTR unit system of Driver.Units.
            unitSys = If(unitSys Is Nothing, Driver.Units.WNTR, unitSys)
            ' Only the voltage report takes its unit from unitSys; the leading space separates
            ' the unit from the number.
            Dim volts As String = String.Concat(" ", unitSys.UnitOf(DimensionManager.Voltage).ToUnitString(inHTML))
            Dim builder As New StringBuilder
            If inHTML Then builder.Append("<html>")
            builder.Append(Bold(GetVoltageHeaderText, inHTML)).Append(nwln)
            If inHTML Then builder.Append("<hr>")
            ' Append(Double) uses the current culture's default number formatting, not a
            ' format spec as AppendData does.
            Dim mean As Double = Math.Round(Me._voltage.Mean, 3)
            builder.Append(tb).Append(Bold("Mean: ", inHTML)).Append(mean).Append(volts).Append(nwln)
            Dim min As Double = Math.Round(Me._voltage.Min, 3)
            builder.Append(tb).Append(Bold("Min: ", inHTML)).Append(min).Append(volts).Append(nwln)
            Dim max As Double = Math.Round(Me._voltage.Max, 3)
            builder.Append(tb).Append(Bold("Max: ", inHTML)).Append(max).Append(volts).Append(nwln)
            ' The lambda formats the weighted standard deviation to three decimals; "----" is
            ' the alternative text passed to NaNValueStr.
            Dim stdDev As String = NaNValueStr(Me._voltage.WeightedStandardDeviation, Function(v As Double) Math.Round(v, 3).ToString, "----")
            builder.Append(tb).Append(Bold("Standard Deviation: ", inHTML)).Append(stdDev).Append(volts)
            If inHTML Then builder.Append("</html>")
            Return builder.ToString
        End Get
    End Property

    ''' <summary>
    ''' Provides a <see cref="System.String">string</see> report on the generator voltage statistics.
    ''' </summary>
    ''' <param name="realSite">The <see cref="SiteRealization">site realization</see> from where this instance was gathered.</param>
    ''' <param name="unitSys">The <see cref="UnitSystem" /> to use.  Will use the Abstract units if Nothing.</param>
    ''' <param name="inHTML"><c>True</c> to include HTML decorations, <c>false</c> otherwise.</param>
    Public Overridable Overloads ReadOnly Property VoltageReport(realSite As SiteRealization, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String Implements IVoltageStatistics.VoltageReport
        Get
            Return Me.VoltageReport(unitSys, inHTML).Replace(GetVoltageHeaderText, GetVoltageHeaderText(realSite)).ToString
        End Get
    End Property

#End Region

#Region "Property Entries"
    ''' <summary><c>True</c> if this instance has voltage results, <c>false</c> otherwise.</summary>
    <JsonIgnore> ReadOnly Property HasVoltageResults As Boolean Implements IVoltageStatistics.HasVoltageResults
        Get
            ' The initial voltage statistics have a count of zero, so this stays false until
            ' SetVoltageStatistics supplies a non-zero count.
            Return Me._voltage.Count > 0
        End Get
    End Property

    ''' <summary>Adds my Unreliable report to a property entry.</summary>
    ''' <param name="unrel">The unreliable implementation whose statistics should be represented in <paramref name="pe"/>.</param>
    ''' <param name="spec">The specification from where the unreliable failure modes originate.</param>
    ''' <param name="pe">The property entry in which to write the unreliable report.</param>
    ''' <param name="dtCat">The category for the property entries.</param>
    Public Overridable Sub LoadUnreliableStatProperties(Of FMT As FailureMode)(unrel As IUnreliable(Of FMT), spec As IUnreliable(Of FailureMode), pe As PropertyEntry,
                                                                                Optional dtCat As String = "Failure Statistics") Implements IUnreliableStatistics.LoadUnreliableStatProperties
        LoadUnreliableStatPropertyEntries(unrel, Me, spec, pe, dtCat)
    End Sub

    ''' <summary>Add Generator statistics to certain property entries.</summary>
    ''' <param name="pe">The property entry object to which values get added.</param>
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry) Implements IVoltageStatistics.LoadPropertyEntries
        ' Unlike LoadGeneratorStatisticPropertyEntries, this adds voltage entries whether or
        ' not any voltage results exist.
        GetVoltageStatisticProperties(Me, pe)
    End Sub

    ''' <summary>Add Generator statistics to certain property entries.</summary>
    ''' <typeparam name="SpecT">The type of the <paramref name="spec"/> and <paramref name="gen"/>.</typeparam>
    ''' <param name="pe">The property entry object to which values get added.</param>
    ''' <param name="gen">The generator whose statistics are represented in <paramref name="pe"/>.</param>
    ''' <param name="spec">The specification driving <paramref name="gen"/>.</param>
    ''' <param name="sr">The site realization that holds the microgrid realization of <paramref name="gen"/>.</param>
    ''' <param name="dtCat">The category for the property entries.</param>
    Public Overridable Sub LoadGeneratorStatisticPropertyEntries(Of SpecT As {Specification, IVoltageNode})(pe As PropertyEntry, gen As Generator(Of SpecT),
                                                                                                           spec As IUnreliable(Of FailureMode),
                                                                                                           sr As SiteRealization,
                                                                                                           Optional dtCat As String = "Failure Statistics")
        ' Utilization is a fraction, so the percentage styles apply. Variance gets its own
        ' style because it is in squared units.
        With Me.Utilization
            Dim min As Double = .Min
            pe.AddSubProperty("Min", min, "Utilization", "The minimum utilization rate experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim max As Double = .Max
            pe.AddSubProperty("Max", max, "Utilization", "The maximum utilization rate experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim mean As Double = .Mean
            pe.AddSubProperty("Average", mean, "Utilization", "The average utilization rate experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim stdDev As Double = .StandardDeviation
            pe.AddSubProperty("Standard Deviation", stdDev, "Utilization", "The standard deviation of the utilization rates experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim var As Double = .Variance
            pe.AddSubProperty("Variance", var, "Utilization", "The variance of the utilization rates experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_VAR_STYLE)
            WriteGeneratorUtilHistogram(Me, pe, PropertyEntry.PCT2_STYLE)
        End With

        With Me.Efficiency
            Dim min As Double = .Min
            pe.AddSubProperty("Min", min, "Efficiency", "The minimum efficiency experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim max As Double = .Max
            pe.AddSubProperty("Max", max, "Efficiency", "The maximum efficiency experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim mean As Double = .Mean
            pe.AddSubProperty("Average", mean, "Efficiency", "The average efficiency experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim stdDev As Double = .StandardDeviation
            pe.AddSubProperty("Standard Deviation", stdDev, "Efficiency", "The standard deviation of the efficiencies experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim var As Double = .Variance
            pe.AddSubProperty("Variance", var, "Efficiency", "The variance of the efficiencies experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_VAR_STYLE)
        End With

        With Me.OverallEfficiency
            Dim min As Double = .Min
            pe.AddSubProperty("Min", min, "Overall Efficiency", "The minimum overall efficiency experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim max As Double = .Max
            pe.AddSubProperty("Max", max, "Overall Efficiency", "The maximum overall efficiency experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim mean As Double = .Mean
            pe.AddSubProperty("Average", mean, "Overall Efficiency", "The average overall efficiency experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim stdDev As Double = .StandardDeviation
            pe.AddSubProperty("Standard Deviation", stdDev, "Overall Efficiency", "The standard deviation of the overall efficiencies experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_STYLE)
            Dim var As Double = .Variance
            pe.AddSubProperty("Variance", var, "Overall Efficiency", "The variance of the overall efficiencies experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.PCT2_VAR_STYLE)
        End With

        ' Durations are in hours. Unlike utilization and efficiency, run time and down time
        ' also get a total entry.
        With Me.OperatingDuration
            Dim min As Double = .Min
            pe.AddSubProperty("Min", min, "Run Time", "The minimum operating duration experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim max As Double = .Max
            pe.AddSubProperty("Max", max, "Run Time", "The maximum operating duration experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim mean As Double = .Mean
            pe.AddSubProperty("Average", mean, "Run Time", "The average operating duration experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim stdDev As Double = .StandardDeviation
            pe.AddSubProperty("Standard Deviation", stdDev, "Run Time", "The standard deviation of operating durations experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim total As Double = .Sum
            pe.AddSubProperty("Total", total, "Run Time", "The total of operating durations experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim var As Double = .Variance
            pe.AddSubProperty("Variance", var, "Run Time", "The variance of operating durations experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_VAR_STYLE)
        End With

        With Me.NonOperatingDuration
            Dim min As Double = .Min
            pe.AddSubProperty("Min", min, "Down Time", "The minimum non-operating duration experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim max As Double = .Max
            pe.AddSubProperty("Max", max, "Down Time", "The maximum non-operating duration experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim mean As Double = .Mean
            pe.AddSubProperty("Average", mean, "Down Time", "The average non-operating duration experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim stdDev As Double = .StandardDeviation
            pe.AddSubProperty("Standard Deviation", stdDev, "Down Time", "The standard deviation of non-operating durations experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim total As Double = .Sum
            pe.AddSubProperty("Total", total, "Down Time", "The total of non-operating durations experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_STYLE)
            Dim var As Double = .Variance
            pe.AddSubProperty("Variance", var, "Down Time", "The variance of non-operating durations experienced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.HOURS_VAR_STYLE)
        End With

        ' This total is the denominator for this generator's share of the microgrid's energy.
        Dim totalGenEnergyProduced As Double = TotalEnergyProduced(sr?(gen.Microgrid))
        With Me.Energy
            Dim min As Double = .Min
            Dim max As Double = .Max
            Dim mean As Double = .Mean
            Dim stdDev As Double = .StandardDeviation
            Dim total As Double = .Sum
            ' Double division by zero gives NaN or Infinity, not an exception. The text built
            ' below only uses this ratio when the microgrid total is positive. Example: 250
            ' kWh out of a 1,000 kWh total gives 0.25.
            Dim pctOfTotalEnergy As Double = total / totalGenEnergyProduced
            Dim var As Double = .Variance

            ' With the "P" format, 0.25 shows as 25.00 % in the usual culture. When the
            ' microgrid produced nothing, the node value is an empty string, so no NaN or
            ' Infinity reaches the grid.
            Dim pDesc As String = If(totalGenEnergyProduced > 0, (pctOfTotalEnergy).ToString("P") & " of total", "")

            ' The energy entries hang under their own "Energy Produced" node with an empty
            ' category. The node's value is the share-of-total text.
            Dim eProduced As PropertyEntry = pe.AddSubProperty("Energy Produced", pDesc, "", "The useful energy produced by this generator.  This does Not count any energy that was spilled.  For total energy that could have been produced when energy can be spilled, add the two.")
            eProduced.AddSubProperty("Min", min, "", "The minimum energy produced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.ENERGY_STYLE)
            eProduced.AddSubProperty("Max", max, "", "The maximum energy produced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.ENERGY_STYLE)
            eProduced.AddSubProperty("Average", mean, "", "The average energy produced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.ENERGY_STYLE)
            eProduced.AddSubProperty("Standard Deviation", stdDev, "", "The standard deviation of energy produced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.ENERGY_STYLE)
            eProduced.AddSubProperty("Total", total, "", "The total of energy produced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.ENERGY_STYLE)
            eProduced.AddSubProperty("Variance", var, "", "The variance of energy produced by this asset during any " & OutageOrDeployment(False) & ".", PropertyEntry.ENERGY_VAR_STYLE)
        End With

        'voltage
        If Me.HasVoltageResults Then
            ' Here voltage entries are added only when results exist, while
            ' LoadPropertyEntries adds them in every case.
            GetVoltageStatisticProperties(Me, pe)
        End If

        'failure modes
        LoadUnreliableStatProperties(gen, spec, pe, dtCat)
    End Sub
#End Region 'Property Entries

#Region "Supporting Datatypes"
#Region "Variables"
    ''' <summary>Builds a string for [use in] the Generator report header.</summary>
    ''' <param name="realSite">The site realization from where this instance was gathered.</param>
    ''' <returns>A string for [use in] the Generator report header</returns>
    Protected Shared Function GetHeaderText(Optional realSite As SiteRealization = Nothing) As String
        ' This exact text is what the site overload of GeneratorReport searches for and
        ' replaces.
        Dim baseText As String = "Generator Statistics:"
        If realSite Is Nothing Then
            Return baseText
        Else
            ' The total is rounded to three decimals and then formatted with at most two, with
            ' thousands separators: 1234.567 prints as 1,234.57.
            Dim totalTime As Double = Math.Round(realSite.PowerUtilityStatistics.OutageDuration.Sum, 3)
            Dim hrsText As String = Driver.Units.Hour.ToUnitString()
            Return baseText & " (Total DBT Time " & totalTime.ToString("#,###.##") & " " & PluralizeIf(hrsText, totalTime, False, True) & ")"
        End If
    End Function

    ''' <summary>Builds a string for [use in] the Voltage report header.</summary>
    ''' <param name="realSite">The site realization from where this instance was gathered.</param>
    ''' <returns>A string for [use in] the Voltage report header</returns>
    Private Shared Function GetVoltageHeaderText(Optional realSite As SiteRealization = Nothing) As String
        Dim baseText As String = "Voltage Statistics:"
        If realSite Is Nothing Then
            Return baseText
        Else
            ' The number of power utility outages, used for the pluralized occurrence phrase.
            Dim count As ULong = realSite.PowerUtilityStatistics.OutageDuration.Count
            Return baseText & " (" & MakePluralPhrase("DBT Occurrence", count) & ")"
        End If
    End Function
#End Region 'Variables

#Region "Functions"
    ''' <summary>Gets the total amount of energy delivered by a MicrogridRealization.</summary>
    ''' <param name="mgr">The microgrid realization from which to get the total energy delivered.</param>
    ''' <returns>The total amount of energy delivered.</returns>
    Protected Shared ReadOnly Property TotalLoadServed(mgr As MicrogridRealization) As Double
        Get
            Dim tier As Integer
            With mgr.GridStatistics
                tier = .MinNonZeroTier
            End With
            ' A negative tier means no tier served load, so no tier is visited and 0 is
            ' returned.
            If tier < 0 Then
                Return 0
            Else
                Dim res As Double = 0
                With mgr.GridStatistics
                    ' The range is inclusive at both ends. MinNonZeroTier 2 and MaxLoadTier 4
                    ' sum tiers 2, 3 and 4; lower tiers are never visited.
                    For t As Integer = tier To .MaxLoadTier
                        res += .TotalLoadServed(t).Sum
                    Next t
                End With
                Return res
            End If
        End Get
    End Property

    ''' <summary>Gets the total amount of energy produced by the buses of a MicrogridRealization.</summary>
    ''' <param name="mgr">The microgrid realization from which to get the total energy produced.</param>
    Protected Shared ReadOnly Property TotalEnergyProduced(mgr As MicrogridRealization) As Double
        Get
            ' Sums the six per-fuel energy totals of every bus; a microgrid with no buses
            ' gives 0. Example: two buses with 100 and 50 kWh diesel, plus 20 kWh solar on the
            ' second, give 170.
            Dim res As Double = 0
            For Each bus As BusRealization In mgr.BusRealizations
                res += bus.TotalDieselEnergyProduced
                res += bus.TotalNaturalGasEnergyProduced
                res += bus.TotalPropaneEnergyProduced
                res += bus.TotalWindEnergyProduced
                res += bus.TotalHydroEnergyProduced
                res += bus.TotalSolarEnergyProduced
            Next bus
            Return res
        End Get
    End Property
#End Region 'Functions
#End Region 'Supporting Datatypes

#Region "Constructors"
    ''' <summary>Instantiates this instance to a default state.</summary>
    Public Sub New(incUsableHeat As Boolean, incOverallEff As Boolean)
        MyBase.New()
        ' Both flags are ReadOnly, so only the constructors set them. They decide whether
        ' GeneratorReport includes the heat and overall-efficiency sections.
        Me._incUsableHeat = incUsableHeat
        Me._incOverallEff = incOverallEff
    End Sub

    ''' <summary>Copy constructor.</summary>
    ''' <param name="copy">The instance to copy.</param>
    Public Sub New(copy As GeneratorStatistics)
        ' The base copy runs first. Each statistic below is rebuilt through New rather than
        ' assigned, so the copy's fields reference new objects, not the source's.
        MyBase.New(copy)

        ' When the source still holds EMPTY, the copy keeps its initializer, so
        ' ValidateUnrelStats still recognizes it. Any other source gets a new
        ' UnreliableStatistics built from it, not a shared reference.
        If copy._unrelStats IsNot UnreliableStatistics.EMPTY Then
            Me._unrelStats = New UnreliableStatistics(copy._unrelStats)
        End If
        Me._energy = New MinMaxSumVariance(copy._energy)
        Me._heat = New MinMaxSumVariance(copy._heat)
        Me._utilization = New MinMaxSumVariance(copy._utilization)
        Me._efficiency = New MinMaxSumVariance(copy._efficiency)
        Me._overallEff = New MinMaxSumVariance(copy._overallEff)
        Me.UtilizationHistogram = New HistogramStat(copy.UtilizationHistogram)
        Me.HeatUtilizationHistogram = New HistogramStat(copy.HeatUtilizationHistogram)
        Me._incUsableHeat = copy._incUsableHeat
        Me._incOverallEff = copy._incOverallEff
        Me._voltage = New MinMaxWMeanMoment(copy._voltage)
    End Sub

    ''' <summary>Deserialization constructor.</summary>
    ''' <param name="info">The serialization info.</param>
    ''' <param name="context">The streaming context.</param>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
        ' NameOf yields the bare field name, so these keys match the literals written in
        ' GetObjectData. Renaming a field changes the key read here while GetObjectData still
        ' writes the old literal, and saved data would no longer load into that field.
        ExtractClassValue(Of UnreliableStatistics)(Me._unrelStats, NameOf(Me._unrelStats), info)
        ExtractClassValue(Of MinMaxSumVariance)(Me._energy, NameOf(Me._energy), info)
        ExtractClassValue(Of MinMaxSumVariance)(Me._heat, NameOf(Me._heat), info)
        ExtractClassValue(Of MinMaxSumVariance)(Me._utilization, NameOf(Me._utilization), info)
        ExtractClassValue(Of MinMaxSumVariance)(Me._efficiency, NameOf(Me._efficiency), info)
        ExtractClassValue(Of MinMaxSumVariance)(Me._overallEff, NameOf(Me._overallEff), info)
        ' The histogram keys are literals, not NameOf, and must stay identical to the ones
        ' written in GetObjectData.
        ExtractClassValue(Of HistogramStat)(Me.UtilizationHistogram, "_utilHist", info)
        ExtractClassValue(Of HistogramStat)(Me.HeatUtilizationHistogram, "_heatUtilHist", info)
        ExtractStructValue(Of Boolean)(Me._incUsableHeat, NameOf(Me._incUsableHeat), info)
        ExtractStructValue(Of Boolean)(Me._incOverallEff, NameOf(Me._incOverallEff), info)
        ExtractClassValue(Of MinMaxWMeanMoment)(Me._voltage, NameOf(Me._voltage), info)
    End Sub
#End Region 'Constructors

End Class
