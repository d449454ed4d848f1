' Extends generator statistics with fuel used, start attempts and successful starts, each held as
' a summary that its Set method replaces whole. Two GeneratorReport overloads append a fuel-use
' section and a starts section to the base report, in HTML or plain text. The second overload also
' swaps the generic header for a site-specific one. The property-entry loader writes failure
' statistics, optional usable heat, fuel use with an energy-per-fuel rate, successful starts with
' a success ratio, and start attempts. The three summaries are serialized under their field names
' and rebuilt by the copy and deserializing constructors.
Option Explicit On

Imports System.Text
Imports MDT.MarshalByRefObjectExt
Imports Common
Imports Common.MathExt
Imports Common.Util
Imports Common.Units.Natural
Imports Common.Units.Managed

<Serializable>
Public Class FuelBasedGeneratorStatistics : Inherits ResourcedGeneratorStatistics

#Region "Fuel Used"

    ''' <summary>
    ''' Zero summary with count 0, so FuelUsed is readable before SetFuelUsedStatistics is called.
    ''' </summary>
    Private _fuelUsed As New MinMaxSumVariance(0.0R, 0.0R, 0.0R, 0UL, 0.0R, 0.0R)

    Public Sub SetFuelUsedStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal immediateMean As Double, ByVal variance As Double)
        Me._fuelUsed = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    Public ReadOnly Property FuelUsed() As MinMaxSumVariance
        Get
            Return Me._fuelUsed
        End Get
    End Property

#End Region

#Region "Start Attempts"

    ''' <summary>
    ''' Built from unsigned min, max, sum and count; zero until SetStartAttemptsStatistics replaces
    ''' it.
    ''' </summary>
    Private _startAttempts As New MinMaxMeanStat(0, 0, 0, 0)

    ''' <summary>
    ''' Sets the start attempts statistics of this instance.
    ''' </summary>
    Public Sub SetStartAttemptsStatistics(ByVal min As ULong, ByVal max As ULong, ByVal sum As ULong, ByVal count As ULong)

        Me._startAttempts = New MinMaxMeanStat(min, max, sum, count)

    End Sub

    ''' <summary>
    ''' Gets the start attempts statistics of this instance.
    ''' </summary>
    Public ReadOnly Property StartAttempts() As MinMaxMeanStat
        Get
            Return Me._startAttempts
        End Get
    End Property

#End Region

#Region "Starts"

    Private _starts As New MinMaxMeanStat(0, 0, 0, 0)

    ''' <summary>
    ''' Sets the starts statistics of this instance.
    ''' </summary>
    Public Sub SetStartsStatistics(ByVal min As ULong, ByVal max As ULong, ByVal sum As ULong, ByVal count As ULong)

        Me._starts = New MinMaxMeanStat(min, max, sum, count)

    End Sub

    ''' <summary>
    ''' Gets the starts statistics of this instance.
    ''' </summary>
    Public ReadOnly Property Starts() As MinMaxMeanStat
        Get
            Return Me._starts
        End Get
    End Property

#End Region

    <Json.Serialization.JsonIgnore>
    Public Overridable Overloads ReadOnly Property GeneratorReport(ByVal fuelUseUnits As Unit, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional ByVal inHTML As Boolean = True) As String
        Get
            ' Falls back to Driver.Units.WNTR when no unit system is supplied.
            If unitSys Is Nothing Then unitSys = Driver.Units.WNTR

            ' Line and tab separators are chosen by inHTML, so the same code yields markup or
            ' plain text.
            Dim sLine As String = Common.Util.UtilFuncs.HTML.Newline(inHTML)
            Dim sTab As String = Common.Util.UtilFuncs.HTML.Tab(inHTML)
            ' The builder is seeded with the base report, so the fuel and starts sections follow
            ' the base content.
            Dim sb As New StringBuilder(MyBase.GeneratorReport(unitSys, inHTML))

            If inHTML Then sb.Append("<html>")

            sb.Append(sLine).Append(sLine).Append(sTab)
            sb.Append(Common.Util.UtilFuncs.HTML.Bold(Common.Util.UtilFuncs.HTML.Underline("Fuel Use", inHTML), inHTML)).Append(sLine)
            ' Fuel use is shown in fuelUseUnits with up to three decimals; the report covers
            ' successful starts but not start attempts, which appear only in property entries.
            GeneratorStatistics.AppendData(sb, Me._fuelUsed, fuelUseUnits, "#,##0.###", , inHTML, True)

            sb.Append(sLine)
            sb.Append(sLine)
            sb.Append(sTab).Append(Common.Util.UtilFuncs.HTML.Bold(Common.Util.UtilFuncs.HTML.Underline("Starts", inHTML), inHTML)).Append(sLine)
            GeneratorStatistics.AppendData(sb, _starts, Unit.Unitless, "0", , inHTML, True)

            If inHTML Then sb.Append("</html>")

            Return sb.ToString
        End Get
    End Property

    <Json.Serialization.JsonIgnore>
    Public Overridable Overloads ReadOnly Property GeneratorReport(ByVal realSite As SiteRealization, ByVal fuelUseUnits As Unit, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional ByVal inHTML As Boolean = True) As String
        Get
            ' Builds the report with the generic header text from GetHeaderText(Nothing), then
            ' replaces every occurrence of it with the header for realSite.
            Return Me.GeneratorReport(fuelUseUnits, unitSys, inHTML).Replace(GeneratorStatistics.GetHeaderText(Nothing), GeneratorStatistics.GetHeaderText(realSite)).ToString
        End Get
    End Property

    Public Overridable Sub LoadFuelBasedGeneratorStatisticsPropertyEntries(Of SpecT As {FossilGeneratorSpec, IVoltageNode})(ByVal pe As PropertyEntry, ByVal gen As FossilGenerator(Of SpecT), ByVal spec As SpecT, ByVal sr As SiteRealization, ByVal fUseStyle As PropertyStyle, ByVal fUseRateStyle As PropertyStyle)

        With Me
            ' Failure statistics come first, with spec passed as IUnreliable(Of FailureMode).
            Me.LoadGeneratorStatisticPropertyEntries(Of SpecT)(pe, gen, CType(spec, IUnreliable(Of FailureMode)), sr, "Failure Statistics")

            ' The "Usable Heat Produced" category and its histogram are added only for generators
            ' that have a thermal load.
            If gen.ThermalLoad IsNot Nothing Then
                Dim heatCat As String = "Usable Heat Produced"
                Dim heatTotal As Double = .Heat.Sum
                pe.AddSubProperty("Min", .Heat.Min, heatCat, , PropertyEntry.ENERGY_STYLE)
                pe.AddSubProperty("Max", .Heat.Max, heatCat, , PropertyEntry.ENERGY_STYLE)
                pe.AddSubProperty("Average", .Heat.Mean, heatCat, , PropertyEntry.ENERGY_STYLE)
                pe.AddSubProperty("Total", heatTotal, heatCat, , PropertyEntry.ENERGY_STYLE)
                pe.AddSubProperty("Standard Deviation", .Heat.StandardDeviation, heatCat, , PropertyEntry.ENERGY_STYLE)
                pe.AddSubProperty("Variance", .Heat.Variance, heatCat, , PropertyEntry.ENERGY_VAR_STYLE)
                UtilFuncs.WriteGeneratorHeatUtilHistogram(Me, pe, PropertyEntry.PCT2_STYLE)
            End If

            Dim fuqStats As MinMaxSumVariance = .FuelUsed
            Dim minFU As Double = fuqStats.Min
            Dim maxFU As Double = fuqStats.Max
            ' eFU is mean energy, not fuel; it feeds the energy rate below.
            Dim eFU As Double = .Energy.Mean
            Dim avgFU As Double = fuqStats.Mean
            Dim stdevFU As Double = fuqStats.StandardDeviation
            Dim varianceFU As Double = fuqStats.Variance
            ' Energy per unit of fuel from the two means: mean energy 500 with mean fuel 25 gives
            ' 20. It is 0 when average fuel is not positive, which avoids dividing by zero.
            Dim avgR As Double = If(avgFU > 0, eFU / avgFU, 0)

            pe.AddSubProperty("Min", minFU, "Fuel Used", , fUseStyle)
            pe.AddSubProperty("Max", maxFU, "Fuel Used", , fUseStyle)
            pe.AddSubProperty("Average", avgFU, "Fuel Used", , fUseStyle)
            pe.AddSubProperty("Standard Deviation", stdevFU, "Fuel Used", , fUseStyle)
            pe.AddSubProperty("Variance", varianceFU, "Fuel Used", , fUseStyle)
            pe.AddSubProperty("Energy Rate", avgR, "Fuel Used", , fUseRateStyle)

            ' Per-period figures use the per-DBT start style, while the total uses the plain
            ' starts style.
            Dim startsStats As MinMaxMeanStat = Me.Starts
            Dim minS As Double = startsStats.Min
            Dim maxS As Double = startsStats.Max
            Dim avgS As Double = startsStats.Mean
            Dim totalS As Double = startsStats.Sum

            pe.AddSubProperty("Min", minS, "Successful Starts", , PropertyEntry.START_ATTEMPT_PER_DBT_STYLE)
            pe.AddSubProperty("Max", maxS, "Successful Starts", , PropertyEntry.START_ATTEMPT_PER_DBT_STYLE)
            pe.AddSubProperty("Average", avgS, "Successful Starts", , PropertyEntry.START_ATTEMPT_PER_DBT_STYLE)
            pe.AddSubProperty("Total", totalS, "Successful Starts", , PropertyEntry.STARTS_STYLE)

            Dim startAttStats As MinMaxMeanStat = Me.StartAttempts
            Dim totalSA As Double = startAttStats.Sum
            Dim minSA As Double = startAttStats.Min
            Dim maxSA As Double = startAttStats.Max
            Dim avgSA As Double = startAttStats.Mean

            ' Success ratio of mean starts to mean attempts: 3 starts over 4 attempts gives 0.75,
            ' shown as a percentage. It is 0 when no attempts were recorded.
            Dim pr As Double = If(startAttStats.Mean > 0, startsStats.Mean / startAttStats.Mean, 0)
            pe.AddSubProperty("Percentage", pr, "Successful Starts", , PropertyEntry.PCT2_STYLE)

            pe.AddSubProperty("Min", minSA, "Start Attempts", , PropertyEntry.START_ATTEMPT_PER_DBT_STYLE)
            pe.AddSubProperty("Max", maxSA, "Start Attempts", , PropertyEntry.START_ATTEMPT_PER_DBT_STYLE)
            pe.AddSubProperty("Average", avgSA, "Start Attempts", , PropertyEntry.START_ATTEMPT_PER_DBT_STYLE)
            pe.AddSubProperty("Total", totalSA, "Start Attempts", , PropertyEntry.STARTS_STYLE)
        End With

    End Sub

#Region "Serialization"

    ''' <summary>
    ''' Keys equal the field names and must match those read back by the deserializing constructor.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)

        info.AddValue("_fuelUsed", Me._fuelUsed)
        info.AddValue("_startAttempts", Me._startAttempts)
        info.AddValue("_starts", Me._starts)
    End Sub

    ''' <summary>
    ''' Only forwards the heat and efficiency flags to the base; the three summaries keep their zero
    ''' initializers.
    ''' </summary>
    Public Sub New(ByVal incUsableHeat As Boolean, ByVal incOverallEff As Boolean)
        MyBase.New(incUsableHeat, incOverallEff)
    End Sub

    Public Sub New(ByVal copy As FuelBasedGeneratorStatistics)
        MyBase.New(copy)
        ' Each summary is rebuilt as a new object from the source's values rather than shared.
        Me._fuelUsed = New MinMaxSumVariance(copy._fuelUsed)
        Me._startAttempts = New MinMaxMeanStat(copy._startAttempts)
        Me._starts = New MinMaxMeanStat(copy._starts)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)

        ' Restores the three summaries under the keys GetObjectData writes, after the base state.
        ExtractClassValue(Of MinMaxSumVariance)(Me._fuelUsed, "_fuelUsed", info, False)
        ExtractClassValue(Of MinMaxMeanStat)(Me._startAttempts, "_startAttempts", info, False)
        ExtractClassValue(Of MinMaxMeanStat)(Me._starts, "_starts", info, False)
    End Sub

#End Region

End Class
