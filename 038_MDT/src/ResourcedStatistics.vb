' Stores resource statistics on top of the base Statistics: fuel consumed, energy generated per
' fuel, renewable energy applied and spilled, spill peaks, renewable penetration, and overall
' generator and battery figures. Values arrive already computed, through the Set* methods (which
' replace whole stat objects) and through the Overall* properties, so the class does no
' accumulation itself. The Load*PropertyEntries methods read the stored values back through the
' getters and add them as labelled sub-entries under a caller's PropertyEntry. Where load
' statistics are supplied, they also derive energy-per-fuel rates. State is kept across
' serialization by GetObjectData and the protected constructor, which must use the same key
' strings, and the copy constructor rebuilds every stat from another instance.
Option Strict On
Imports Common.MDT
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Common.Util.GeneralUtilities
''' <summary>
''' The Min/Max/Sum/Variance fields each summarise one quantity across outages or deployments. Set*
''' methods are the only way to change them, and the Load* methods only read them.
''' </summary>
Public Class ResourcedStatistics
    Inherits Statistics

#Region "Constructors"

    ''' <summary>
    ''' Every stat stays at the fresh object its field initializer creates, and every Overall* value
    ''' stays at 0.0; EMPTY is built this way.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each stat field gets a new object built from the matching field of copy, so the two
    ''' instances never hold the same stat reference. MyBase.New(copy) runs first, and VB runs this
    ''' class's field initializers right after it, before the lines below overwrite those defaults.
    ''' </summary>
    Public Sub New(copy As ResourcedStatistics)
        MyBase.New(copy)
        _dieselUsed = New MinMaxSumVariance(copy._dieselUsed)
        _propaneUsed = New MinMaxSumVariance(copy._propaneUsed)
        _naturalGasUsed = New MinMaxSumVariance(copy._naturalGasUsed)

        _dieselEnergyGenerated = New MinMaxSumVariance(copy._dieselEnergyGenerated)
        _propaneEnergyGenerated = New MinMaxSumVariance(copy._propaneEnergyGenerated)
        _natGasEnergyGenerated = New MinMaxSumVariance(copy._natGasEnergyGenerated)

        _solarGenerated = New MinMaxSumVariance(copy._solarGenerated)
        _solarSpilled = New MinMaxSumVariance(copy._solarSpilled)
        _maxSolarPowerSpilled = New MaxStat(copy._maxSolarPowerSpilled)

        _windGenerated = New MinMaxSumVariance(copy._windGenerated)
        _windSpilled = New MinMaxSumVariance(copy._windSpilled)
        _maxWindPowerSpilled = New MaxStat(copy._maxWindPowerSpilled)

        _hydroGenerated = New MinMaxSumVariance(copy._hydroGenerated)
        _hydroSpilled = New MinMaxSumVariance(copy._hydroSpilled)
        _maxHydroPowerSpilled = New MaxStat(copy._maxHydroPowerSpilled)

        ' The penetration stat is a weighted type and uses its own copy constructor, as do the
        ' three MaxStat spill peaks above.
        _renewablesPenetration = New MinMaxWMeanMoment(copy._renewablesPenetration)

        ' Overall* values are Doubles, so plain assignment gives this instance its own independent
        ' value.
        OverallDieselEfficiency = copy.OverallDieselEfficiency
        OverallDieselUtilization = copy.OverallDieselUtilization

        OverallPropaneEfficiency = copy.OverallPropaneEfficiency
        OverallPropaneUtilization = copy.OverallPropaneUtilization

        OverallNaturalGasEfficiency = copy.OverallNaturalGasEfficiency
        OverallNaturalGasUtilization = copy.OverallNaturalGasUtilization

        OverallBatteryChargeEfficiency = copy.OverallBatteryChargeEfficiency
        OverallBatteryDischargeEfficiency = copy.OverallBatteryDischargeEfficiency
        ' If copy's histogram is Nothing, the fallback is this instance's own histogram, which at
        ' this point is still the empty HistogramStat from the property initializer. A new
        ' HistogramStat is then built from whichever one If chose, so the constructor is never
        ' handed Nothing.
        RenewablesPenetrationHistogram = New HistogramStat(If(copy.RenewablesPenetrationHistogram, RenewablesPenetrationHistogram))
    End Sub


    ''' <summary>
    ''' Rebuilds an instance from serialized data; MyBase.New reads the base data first. For a
    ''' stored value to reach its field, each key string here must match the one GetObjectData
    ''' writes.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)

        ExtractMinMaxSumVariance(_dieselUsed, "_dieselUsed", info)
        ExtractMinMaxSumVariance(_propaneUsed, "_propaneUsed", info)
        ExtractMinMaxSumVariance(_naturalGasUsed, "_naturalGasUsed", info)

        ' These three calls pass a second key name after the one GetObjectData writes. That second
        ' name is never written by this class, so it can only be present in data produced
        ' elsewhere.
        ExtractMinMaxSumVariance(_dieselEnergyGenerated, "_dieselEnergyGenerated", "_dieselGenerated", info)
        ExtractMinMaxSumVariance(_propaneEnergyGenerated, "_propaneEnergyGenerated", "_propaneGenerated", info)
        ExtractMinMaxSumVariance(_natGasEnergyGenerated, "_natGasEnergyGenerated", "_natGasGenerated", info)

        ExtractMinMaxSumVariance(_solarGenerated, "_solarGenerated", info)
        ExtractMinMaxSumVariance(_solarSpilled, "_solarSpilled", info)
        ' Spill peaks and the penetration stat are read with ExtractClassValue rather than
        ' ExtractMinMaxSumVariance, since their types are MaxStat and MinMaxWMeanMoment.
        ExtractClassValue(_maxSolarPowerSpilled, "_maxSolarPowerSpilled", info, False)

        ExtractMinMaxSumVariance(_windGenerated, "_windGenerated", info)
        ExtractMinMaxSumVariance(_windSpilled, "_windSpilled", info)
        ExtractClassValue(_maxWindPowerSpilled, "_maxWindPowerSpilled", info, False)

        ExtractMinMaxSumVariance(_hydroGenerated, "_hydroGenerated", info)
        ExtractMinMaxSumVariance(_hydroSpilled, "_hydroSpilled", info)
        ExtractClassValue(_maxHydroPowerSpilled, "_maxHydroPowerSpilled", info, False)

        ExtractClassValue(_renewablesPenetration, "_renewablesPenetration", info, False)

        ' The stream keys for the Overall* values are short names such as _avgDGEff that differ
        ' from the property names. Renaming a property is harmless, but changing a key string here
        ' or in GetObjectData stops saved data from reaching the property.
        ExtractStructValue(OverallDieselEfficiency, "_avgDGEff", info, False)
        ExtractStructValue(OverallDieselUtilization, "_avgDGUtil", info, False)

        ExtractStructValue(OverallPropaneEfficiency, "_avgPGEff", info, False)
        ExtractStructValue(OverallPropaneUtilization, "_avgPGUtil", info, False)

        ExtractStructValue(OverallNaturalGasEfficiency, "_avgNGEff", info, False)
        ExtractStructValue(OverallNaturalGasUtilization, "_avgNGUtil", info, False)

        ExtractStructValue(OverallBatteryChargeEfficiency, "_avgBatChrgEff", info, False)
        ExtractStructValue(OverallBatteryDischargeEfficiency, "_avgBatDischrgEff", info, False)

        ' The key _renewPenHist pairs with the last AddValue in GetObjectData.
        ExtractClassValue(RenewablesPenetrationHistogram, "_renewPenHist", info, False)
    End Sub

#End Region 'Constructors

    ''' <summary>
    ''' Shared default instance with empty stats and zero Overall* values, created once when the
    ''' type is first used; every reference to EMPTY sees the same object.
    ''' </summary>
    Public Shared ReadOnly EMPTY As ResourcedStatistics = New ResourcedStatistics()

    ''' <summary>
    ''' Fuel consumed, one stat per fuel. The use-entry methods format diesel and propane in
    ''' gallon-per-outage style and natural gas in NAT_GAS_STYLE.
    ''' </summary>
    Private _dieselUsed As MinMaxSumVariance = New MinMaxSumVariance()
    Private _propaneUsed As MinMaxSumVariance = New MinMaxSumVariance()
    Private _naturalGasUsed As MinMaxSumVariance = New MinMaxSumVariance()

    ''' <summary>
    ''' Energy produced by each fuel's generators. The Load*UsePropertyEntries methods divide each
    ''' Mean by the matching fuel-use Mean to get an energy-per-fuel rate. Declaration order does
    ''' not matter for serialization, which goes by key name.
    ''' </summary>
    Private _propaneEnergyGenerated As MinMaxSumVariance = New MinMaxSumVariance()
    Private _dieselEnergyGenerated As MinMaxSumVariance = New MinMaxSumVariance()
    Private _natGasEnergyGenerated As MinMaxSumVariance = New MinMaxSumVariance()

    ''' <summary>
    ''' Each renewable source has three fields: energy applied to load, energy spilled, and a
    ''' MaxStat holding only the peak spilled power. The peak is reported in power style rather than
    ''' energy style.
    ''' </summary>
    Private _solarGenerated As MinMaxSumVariance = New MinMaxSumVariance()
    Private _solarSpilled As MinMaxSumVariance = New MinMaxSumVariance()
    Private _maxSolarPowerSpilled As MaxStat = New MaxStat()

    Private _windGenerated As MinMaxSumVariance = New MinMaxSumVariance()
    Private _windSpilled As MinMaxSumVariance = New MinMaxSumVariance()
    Private _maxWindPowerSpilled As MaxStat = New MaxStat()

    Private _hydroGenerated As MinMaxSumVariance = New MinMaxSumVariance()
    Private _hydroSpilled As MinMaxSumVariance = New MinMaxSumVariance()
    Private _maxHydroPowerSpilled As MaxStat = New MaxStat()

    ''' <summary>
    ''' Weighted stat: besides min, max, sum and count, its setter takes a sum of weights, a
    ''' weighted sum, a weighted mean and a weighted variance.
    ''' </summary>
    Private _renewablesPenetration As MinMaxWMeanMoment = New MinMaxWMeanMoment()

    ''' <summary>
    ''' Overall* values are plain numbers set directly by callers. The Average* getters below return
    ''' these same values under other names, and the efficiency entry methods show them as
    ''' two-decimal percentages.
    ''' </summary>
    Public Property OverallDieselEfficiency As Double = 0.0
    Public Property OverallPropaneEfficiency As Double = 0.0
    Public Property OverallNaturalGasEfficiency As Double = 0.0

    Public Property OverallDieselUtilization As Double = 0.0
    Public Property OverallPropaneUtilization As Double = 0.0
    Public Property OverallNaturalGasUtilization As Double = 0.0
    Public Property OverallBatteryChargeEfficiency As Double = 0.0
    Public Property OverallBatteryDischargeEfficiency As Double = 0.0
    ''' <summary>
    ''' Histogram of renewable penetration, written by LoadRenewablePenetrationPropertyEntries with
    ''' bins scaled against total outage time.
    ''' </summary>
    Public Property RenewablesPenetrationHistogram As HistogramStat = New HistogramStat()

#Region "Resource Statistics"

#Region "Setters"
    ''' <summary>
    ''' Each Set* method swaps in a new stat object built from already computed figures instead of
    ''' updating the current one, so an object a caller got earlier from a getter keeps the old
    ''' values. Arguments pass straight through in the order min, max, sum, count, immediateMean,
    ''' variance.
    ''' </summary>
    Public Sub SetDieselUsedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _dieselUsed = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetPropaneUsedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _propaneUsed = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetNaturalGasUsedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _naturalGasUsed = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    Public Sub SetDieselEnergyGeneratedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _dieselEnergyGenerated = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetPropaneEnergyGeneratedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _propaneEnergyGenerated = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetNaturalGasEnergyGeneratedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _natGasEnergyGenerated = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    Public Sub SetSolarGeneratedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _solarGenerated = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetSolarEnergySpilledStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _solarSpilled = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    ''' <summary>
    ''' A spill peak is a single number, so these setters take only the maximum.
    ''' </summary>
    Public Sub SetMaxSolarPowerSpilledStatistics(max As Double)
        _maxSolarPowerSpilled = New MaxStat(max)
    End Sub

    Public Sub SetWindGeneratedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _windGenerated = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetWindEnergySpilledStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _windSpilled = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetMaxWindPowerSpilledStatistics(max As Double)
        _maxWindPowerSpilled = New MaxStat(max)
    End Sub

    Public Sub SetHydroGeneratedStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _hydroGenerated = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetHydroEnergySpilledStatistics(min As Double, max As Double, sum As Double, count As ULong, immediateMean As Double, variance As Double)
        _hydroSpilled = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub
    Public Sub SetMaxHydroPowerSpilledStatistics(max As Double)
        _maxHydroPowerSpilled = New MaxStat(max)
    End Sub

    ''' <summary>
    ''' Argument order must match the MinMaxWMeanMoment constructor: min, max, sum, count,
    ''' sumOfWeights, weightedSum, weightedMean, weightedVariance. Swapping two of the Doubles still
    ''' compiles but stores the wrong figures.
    ''' </summary>
    Public Sub SetRenewablesPenetrationStatistics(min As Double, max As Double, sum As Double, count As ULong, sumOfWeights As Double, weightedSum As Double, weightedMean As Double, weightedVariance As Double)
        _renewablesPenetration = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub
#End Region 'Setters

#Region "Getters"
    ''' <summary>
    ''' The getters return the stored field itself and build no new object; a later Set* call
    ''' replaces the field rather than changing what an earlier caller holds.
    ''' </summary>
    Public ReadOnly Property DieselUse As MinMaxSumVariance
        Get
            Return _dieselUsed
        End Get
    End Property
    Public ReadOnly Property PropaneUse As MinMaxSumVariance
        Get
            Return _propaneUsed
        End Get
    End Property
    Public ReadOnly Property NaturalGasUse As MinMaxSumVariance
        Get
            Return _naturalGasUsed
        End Get
    End Property

    Public ReadOnly Property DieselEnergyGenerated As MinMaxSumVariance
        Get
            Return _dieselEnergyGenerated
        End Get
    End Property
    Public ReadOnly Property PropaneEnergyGenerated As MinMaxSumVariance
        Get
            Return _propaneEnergyGenerated
        End Get
    End Property
    Public ReadOnly Property NaturalGasEnergyGenerated As MinMaxSumVariance
        Get
            Return _natGasEnergyGenerated
        End Get
    End Property

    Public ReadOnly Property SolarGenerated As MinMaxSumVariance
        Get
            Return _solarGenerated
        End Get
    End Property
    Public ReadOnly Property SolarEnergySpilled As MinMaxSumVariance
        Get
            Return _solarSpilled
        End Get
    End Property
    Public ReadOnly Property MaxSolarPowerSpilled As MaxStat
        Get
            Return _maxSolarPowerSpilled
        End Get
    End Property
    Public ReadOnly Property WindGenerated As MinMaxSumVariance
        Get
            Return _windGenerated
        End Get
    End Property
    Public ReadOnly Property WindEnergySpilled As MinMaxSumVariance
        Get
            Return _windSpilled
        End Get
    End Property
    Public ReadOnly Property MaxWindPowerSpilled As MaxStat
        Get
            Return _maxWindPowerSpilled
        End Get
    End Property

    Public ReadOnly Property HydroGenerated As MinMaxSumVariance
        Get
            Return _hydroGenerated
        End Get
    End Property
    Public ReadOnly Property HydroEnergySpilled As MinMaxSumVariance
        Get
            Return _hydroSpilled
        End Get
    End Property
    Public ReadOnly Property MaxHydroPowerSpilled As MaxStat
        Get
            Return _maxHydroPowerSpilled
        End Get
    End Property

    Public ReadOnly Property RenewablesPenetration As MinMaxWMeanMoment
        Get
            Return _renewablesPenetration
        End Get
    End Property

    ''' <summary>
    ''' Read-only aliases: each Average* property returns the Overall* property for the same fuel or
    ''' battery direction, so both names always agree.
    ''' </summary>
    Public ReadOnly Property AverageDieselGeneratorEfficiency As Double
        Get
            Return OverallDieselEfficiency
        End Get
    End Property
    Public ReadOnly Property AverageDieselGeneratorUtilization As Double
        Get
            Return OverallDieselUtilization
        End Get
    End Property
    Public ReadOnly Property AveragePropaneGeneratorEfficiency As Double
        Get
            Return OverallPropaneEfficiency
        End Get
    End Property
    Public ReadOnly Property AveragePropaneGeneratorUtilization As Double
        Get
            Return OverallPropaneUtilization
        End Get
    End Property
    Public ReadOnly Property AverageNaturalGasGeneratorEfficiency As Double
        Get
            Return OverallNaturalGasEfficiency
        End Get
    End Property
    Public ReadOnly Property AverageNaturalGasGeneratorUtilization As Double
        Get
            Return OverallNaturalGasUtilization
        End Get
    End Property
    Public ReadOnly Property AverageBatteryChargeEfficiency As Double
        Get
            Return OverallBatteryChargeEfficiency
        End Get
    End Property
    Public ReadOnly Property AverageBatteryDischargeEfficiency As Double
        Get
            Return OverallBatteryDischargeEfficiency
        End Get
    End Property
#End Region 'Getters

#Region "Property Entries"

    ''' <summary>
    ''' Adds a 'Diesel Fuel Use' group under se with the min, max, mean and standard deviation of
    ''' fuel used per outage. When lStats is given, it also adds two energy-per-fuel rates; without
    ''' lStats, only the four figures appear.
    ''' </summary>
    Public Overridable Sub LoadDieselUsePropertyEntries(puStats As PowerUtilityStatistics, se As PropertyEntry, Optional lStats As ILoadedStatistics = Nothing)
        Dim dieselProperty = se.AddSubProperty("Diesel Fuel Use", Nothing, "", $"Statistics about the amount of diesel fuel used during {Common.Util.UtilFuncs.Pluralize(UtilFuncs.OutageOrDeployment) }.")
        ' The outage count turns the total load served into a per-outage figure.
        Dim numOutages As ULong = puStats.OutageDuration.Count
        ' Inside the With block, the dot members read DieselUse; DieselEnergyGenerated below is
        ' read through the class getter, not the With target.
        With DieselUse
            dieselProperty.AddSubProperty("Min", .Min, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            dieselProperty.AddSubProperty("Max", .Max, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            dieselProperty.AddSubProperty("Average", .Mean, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            dieselProperty.AddSubProperty("Standard Deviation", .StandardDeviation, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            If lStats IsNot Nothing Then
                ' Example: TotalLoadServed of 1200 over 4 outages gives 300 per outage. With a
                ' diesel-use mean of 50, the overall rate is 300 / 50 = 6, and a
                ' DieselEnergyGenerated mean of 200 gives a diesel rate of 200 / 50 = 4. The
                ' overall rate counts load served from every source, so it can exceed the diesel
                ' rate.
                Dim totalLoadEnergyPerOutage = lStats.TotalLoadServed / numOutages
                ' A mean fuel use of zero or less gives 0.0 instead of dividing by it.
                Dim totalEnergyRate = If(.Mean > 0.0, totalLoadEnergyPerOutage / .Mean, 0.0) ' energy per fuel
                Dim dieselEnergyPerOutage = DieselEnergyGenerated.Mean ' energy per outage
                Dim dieselEnergyRate = If(.Mean > 0.0, dieselEnergyPerOutage / .Mean, 0.0) ' energy per fuel
                dieselProperty.AddSubProperty("Diesel Energy Rate", dieselEnergyRate, "", "The rate of diesel energy generated per unit of fuel burn (including only diesel energy sources).", PropertyEntry.ENERGY_PER_GAL_STYLE)
                dieselProperty.AddSubProperty("Overall Energy Rate", totalEnergyRate, "", "The rate of overall energy generated per unit of fuel burn (including all energy sources).", PropertyEntry.ENERGY_PER_GAL_STYLE)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same layout as the diesel method but for natural gas, using NAT_GAS_STYLE for amounts and
    ''' ENERGY_PER_NG_STYLE for rates; its heading names the period with UtilFuncs.DBTOrDeployment.
    ''' </summary>
    Public Overridable Sub LoadNaturalGasUsePropertyEntries(puStats As PowerUtilityStatistics, se As PropertyEntry, Optional lStats As ILoadedStatistics = Nothing)
        Dim naturalGasProperty = se.AddSubProperty("Natural Gas Use", Nothing, "", $"Statistics about the amount of natural gas used during {Common.Util.UtilFuncs.Pluralize(UtilFuncs.DBTOrDeployment) }.")
        Dim numOutages As ULong = puStats.OutageDuration.Count
        With NaturalGasUse
            naturalGasProperty.AddSubProperty("Min", .Min, "", "", PropertyEntry.NAT_GAS_STYLE)
            naturalGasProperty.AddSubProperty("Max", .Max, "", "", PropertyEntry.NAT_GAS_STYLE)
            naturalGasProperty.AddSubProperty("Average", .Mean, "", "", PropertyEntry.NAT_GAS_STYLE)
            naturalGasProperty.AddSubProperty("Standard Deviation", .StandardDeviation, "", "", PropertyEntry.NAT_GAS_STYLE)
            If lStats IsNot Nothing Then
                Dim totalLoadEnergyPerOutage = lStats.TotalLoadServed / numOutages
                ' With a natural-gas-use mean of 0, both rates come out 0.0, though the per-outage
                ' load above is still computed.
                Dim totalEnergyRate = If(.Mean > 0.0, totalLoadEnergyPerOutage / .Mean, 0.0) ' energy per fuel 
                Dim naturalGasEnergyPerOutage = NaturalGasEnergyGenerated.Mean ' energy per outage
                Dim naturalGasEnergyRate = If(.Mean > 0.0, naturalGasEnergyPerOutage / .Mean, 0.0) ' energy per fuel
                naturalGasProperty.AddSubProperty("Natural Gas Energy Rate", naturalGasEnergyRate, "", "The rate of natural gas energy generated per unit of fuel burn (including only natural gas energy sources).", PropertyEntry.ENERGY_PER_NG_STYLE)
                naturalGasProperty.AddSubProperty("Overall Energy Rate", totalEnergyRate, "", "The rate of overall energy generated per unit of natural gas burn (including all energy sources).", PropertyEntry.ENERGY_PER_NG_STYLE)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same steps as the diesel method, reading PropaneUse and PropaneEnergyGenerated; propane
    ''' shares the gallon-based styles with diesel.
    ''' </summary>
    Public Overridable Sub LoadPropaneUsePropertyEntries(puStats As PowerUtilityStatistics, se As PropertyEntry, Optional lStats As ILoadedStatistics = Nothing)
        Dim propaneProperty = se.AddSubProperty("Propane Fuel Use", Nothing, "", $"Statistics about the amount of propane fuel used during {Common.Util.UtilFuncs.Pluralize(UtilFuncs.OutageOrDeployment) }.")
        Dim numOutages As ULong = puStats.OutageDuration.Count
        With PropaneUse
            propaneProperty.AddSubProperty("Min", .Min, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            propaneProperty.AddSubProperty("Max", .Max, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            propaneProperty.AddSubProperty("Average", .Mean, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            propaneProperty.AddSubProperty("Standard Deviation", .StandardDeviation, "", "", PropertyEntry.GAL_PER_OUTAGE_STYLE)
            If lStats IsNot Nothing Then
                Dim totalLoadEnergyPerOutage = lStats.TotalLoadServed / numOutages
                Dim totalEnergyRate = If(.Mean > 0.0, totalLoadEnergyPerOutage / .Mean, 0.0) ' energy per fuel
                Dim propaneEnergyPerOutage = PropaneEnergyGenerated.Mean ' energy per outage
                Dim propaneEnergyRate = If(.Mean > 0.0, propaneEnergyPerOutage / .Mean, 0.0) ' energy per fuel
                propaneProperty.AddSubProperty("Propane Energy Rate", propaneEnergyRate, "", "The rate of propane energy generated per unit of fuel burn (including only propane energy sources).", PropertyEntry.ENERGY_PER_GAL_STYLE)
                propaneProperty.AddSubProperty("Overall Energy Rate", totalEnergyRate, "", "The rate of overall energy generated per unit of fuel burn (including all energy sources).", PropertyEntry.ENERGY_PER_GAL_STYLE)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds two groups under pe, both tagged 'Generation': wind applied to load and wind spilled.
    ''' Applied entries carry custom display text, while spilled entries use only the value and its
    ''' style.
    ''' </summary>
    Public Overridable Sub LoadWindStatisticPropertyEntries(pe As PropertyEntry, Optional inHTML As Boolean = True)
        Dim windApplied = pe.AddSubProperty("Wind Applied to Load", Nothing, "Generation")
        With WindGenerated
            Dim windMin = .Min
            ' The last argument is display text made of three parts: the value's ToString, a line
            ' break whose form depends on inHTML, and a note that spilled energy is excluded.
            windApplied.AddSubProperty("Min", windMin, "", $"The minimum amount of wind applied to load during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE, windMin.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim windMax = .Max
            windApplied.AddSubProperty("Max", windMax, "", $"The maximum amount of wind applied to load during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE, windMax.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim windMean = .Mean
            windApplied.AddSubProperty("Average", windMean, "", $"The average amount of wind applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, windMean.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim windStdev = .StandardDeviation
            windApplied.AddSubProperty("Standard Deviation", windStdev, "", $"The standard deviation of the amount of wind applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, windStdev.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            ' Total is the stat's Sum across all outages, the only applied figure that is neither
            ' bounded nor averaged.
            Dim windSum = .Sum
            windApplied.AddSubProperty("Total", windSum, "", $"The total amount of wind applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, windSum.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")
        End With

        Dim windSpilled = pe.AddSubProperty("Wind Spilled", Nothing, "Generation")
        With WindEnergySpilled
            windSpilled.AddSubProperty("Min", .Min, "", $"The minimum amount of wind spilled during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE)
            windSpilled.AddSubProperty("Max", .Max, "", $"The maximum amount of wind spilled during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE)
            windSpilled.AddSubProperty("Average", .Mean, "", $"The average amount of wind spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            windSpilled.AddSubProperty("Standard Deviation", .StandardDeviation, "", $"The standard deviation of the amount of wind spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            windSpilled.AddSubProperty("Total", .Sum, "", $"The total amount of wind spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            ' Max power spilled comes from the separate MaxStat, not from WindEnergySpilled, and
            ' is the only entry in this group in POWER_STYLE.
            windSpilled.AddSubProperty("Max Power Spilled", MaxWindPowerSpilled.Max, "", $"The max instantaneous wind power spilled at any time over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.POWER_STYLE)
        End With
    End Sub

    ''' <summary>
    ''' Solar counterpart of the wind method, reading SolarGenerated, SolarEnergySpilled and
    ''' MaxSolarPowerSpilled; labels, tags and display text follow the same pattern.
    ''' </summary>
    Public Overridable Sub LoadSolarStatisticPropertyEntries(pe As PropertyEntry, Optional inHTML As Boolean = True)
        Dim solarApplied = pe.AddSubProperty("Solar Applied to Load", Nothing, "Generation")
        With SolarGenerated
            Dim solarMin = .Min
            solarApplied.AddSubProperty("Min", solarMin, "", $"The minimum amount of solar applied to load during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE, solarMin.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim solarMax = .Max
            solarApplied.AddSubProperty("Max", solarMax, "", $"The maximum amount of solar applied to load during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE, solarMax.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim solarMean = .Mean
            solarApplied.AddSubProperty("Average", solarMean, "", $"The average amount of solar applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, solarMean.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim solarStdev = .StandardDeviation
            solarApplied.AddSubProperty("Standard Deviation", solarStdev, "", $"The standard deviation of the amount of solar applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, solarStdev.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim solarSum = .Sum
            solarApplied.AddSubProperty("Total", solarSum, "", $"The total amount of solar applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, solarSum.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")
        End With

        Dim solarSpilled = pe.AddSubProperty("Solar Spilled", Nothing, "Generation")
        With SolarEnergySpilled
            solarSpilled.AddSubProperty("Min", .Min, "", $"The minimum amount of solar spilled during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE)
            solarSpilled.AddSubProperty("Max", .Max, "", $"The maximum amount of solar spilled during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE)
            solarSpilled.AddSubProperty("Average", .Mean, "", $"The average amount of solar spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            solarSpilled.AddSubProperty("Standard Deviation", .StandardDeviation, "", $"The standard deviation of the amount of solar spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            solarSpilled.AddSubProperty("Total", .Sum, "", $"The total amount of solar spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            ' The solar spill peak comes from its own MaxStat, in power rather than energy style.
            solarSpilled.AddSubProperty("Max Power Spilled", MaxSolarPowerSpilled.Max, "", $"The max instantaneous solar power spilled at any time over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.POWER_STYLE)
        End With
    End Sub

    ''' <summary>
    ''' Hydro counterpart of the wind method, reading HydroGenerated, HydroEnergySpilled and
    ''' MaxHydroPowerSpilled with the same labels and display-text pattern.
    ''' </summary>
    Public Overridable Sub LoadHydroStatisticPropertyEntries(pe As PropertyEntry, Optional inHTML As Boolean = True)
        Dim hydroApplied = pe.AddSubProperty("Hydro Applied to Load", Nothing, "Generation")
        With HydroGenerated
            Dim hydroMin = .Min
            hydroApplied.AddSubProperty("Min", hydroMin, "", $"The minimum amount of hydro applied to load during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE, hydroMin.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim hydroMax = .Max
            hydroApplied.AddSubProperty("Max", hydroMax, "", $"The maximum amount of hydro applied to load during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE, hydroMax.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim hydroMean = .Mean
            hydroApplied.AddSubProperty("Average", hydroMean, "", $"The average amount of hydro applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, hydroMean.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim hydroStdev = .StandardDeviation
            hydroApplied.AddSubProperty("Standard Deviation", hydroStdev, "", $"The standard deviation of the amount of hydro applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, hydroStdev.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")

            Dim hydroSum = .Sum
            hydroApplied.AddSubProperty("Total", hydroSum, "", $"The total amount of hydro applied to load over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE, hydroSum.ToString + Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) + "*Not including energy spilled.")
        End With

        Dim hydroSpilled = pe.AddSubProperty("Hydro Spilled", Nothing, "Generation")
        With HydroEnergySpilled
            hydroSpilled.AddSubProperty("Min", .Min, "", $"The minimum amount of hydro spilled during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE)
            hydroSpilled.AddSubProperty("Max", .Max, "", $"The maximum amount of hydro spilled during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.ENERGY_STYLE)
            hydroSpilled.AddSubProperty("Average", .Mean, "", $"The average amount of hydro spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            hydroSpilled.AddSubProperty("Standard Deviation", .StandardDeviation, "", $"The standard deviation of the amount of hydro spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            hydroSpilled.AddSubProperty("Total", .Sum, "", $"The total amount of hydro spilled over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.ENERGY_STYLE)
            ' The hydro spill peak is likewise read from its own MaxStat.
            hydroSpilled.AddSubProperty("Max Power Spilled", MaxHydroPowerSpilled.Max, "", $"The max instantaneous hydro power spilled at any time over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.POWER_STYLE)
        End With
    End Sub

    ''' <summary>
    ''' Adds the natural gas efficiency and utilization rows only when the total natural gas used is
    ''' above zero. A zero or negative sum skips both rows, so a run where that fuel was never
    ''' burned shows neither.
    ''' </summary>
    Public Overridable Sub LoadNaturalGasEfficiencyPropertyEntries(puStats As PowerUtilityStatistics, pe As PropertyEntry)
        If NaturalGasUse.Sum > 0.0 Then
            pe.AddSubProperty("Overall Natural Gas Generator Efficiency", OverallNaturalGasEfficiency, "Generation", "The time-averaged efficiency of all relevant natural gas generators", PropertyEntry.PCT2_STYLE)
            pe.AddSubProperty("Overall Natural Gas Generator Utilization", OverallNaturalGasUtilization, "Generation", "The time-averaged utilization of all relevant natural gas generators", PropertyEntry.PCT2_STYLE)
        End If
    End Sub

    ''' <summary>
    ''' Diesel rows appear only when total diesel used is above zero; otherwise pe is left
    ''' unchanged.
    ''' </summary>
    Public Overridable Sub LoadDieselEfficiencyPropertyEntries(puStats As PowerUtilityStatistics, pe As PropertyEntry)
        If DieselUse.Sum > 0.0 Then
            pe.AddSubProperty("Overall Diesel Generator Efficiency", OverallDieselEfficiency, "Generation", "The time-averaged efficiency of all relevant diesel generators.", PropertyEntry.PCT2_STYLE)
            pe.AddSubProperty("Overall Diesel Generator Utilization", OverallDieselUtilization, "Generation", "The time-averaged utilization of all relevant diesel generators", PropertyEntry.PCT2_STYLE)
        End If
    End Sub

    ''' <summary>
    ''' Propane rows appear only when total propane used is above zero, with the same percentage
    ''' style as the other fuels.
    ''' </summary>
    Public Overridable Sub LoadPropaneEfficiencyPropertyEntries(puStats As PowerUtilityStatistics, pe As PropertyEntry)
        If PropaneUse.Sum > 0.0 Then
            pe.AddSubProperty("Overall Propane Generator Efficiency", OverallPropaneEfficiency, "Generation", "The time-averaged efficiency of all relevant propane generators.", PropertyEntry.PCT2_STYLE)
            pe.AddSubProperty("Overall Propane Generator Utilization", OverallPropaneUtilization, "Generation", "The time-averaged utilization of all relevant propane generators", PropertyEntry.PCT2_STYLE)
        End If
    End Sub

    ''' <summary>
    ''' Adds a 'Renewable Penetration' group with min, max, mean and standard deviation as
    ''' percentages, then a histogram under the same group. The mean comes from .Mean, while the
    ''' spread comes from .WeightedStandardDeviation.
    ''' </summary>
    Public Overridable Sub LoadRenewablePenetrationPropertyEntries(pe As PropertyEntry, mgr As MicrogridRealization, sr As SiteRealization)
        Dim renewablePenetration = pe.AddSubProperty("Renewable Penetration", Nothing, "", $"Statistics about the percentage of energy supplied during {UtilFuncs.AorAnDBTOrDeployment} that comes from renewable sources.")
        With RenewablesPenetration
            renewablePenetration.AddSubProperty("Min", .Min, "", $"The minimum renewable penetration that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
            renewablePenetration.AddSubProperty("Max", .Max, "", $"The maximum renewable penetration that occurred during any {UtilFuncs.OutageOrDeployment}.", PropertyEntry.PCT2_STYLE)
            renewablePenetration.AddSubProperty("Average", .Mean, "", $"The average renewable penetration over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
            renewablePenetration.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "", $"The standard deviation of renewable penetration over all {UtilFuncs.OutageOrDeployment}s.", PropertyEntry.PCT2_STYLE)
        End With
        ' Total outage time comes from sr's PowerUtilityStatistics rather than from this object,
        ' summed over every outage duration.
        Dim totalOutageTime = sr.PowerUtilityStatistics.OutageDuration.Sum
        ' The histogram is written under the penetration entry and labelled as a share of
        ' outage or deployment time. Bins are shares of the total outage time.
        UtilFuncs.WriteHistogram(RenewablesPenetrationHistogram, renewablePenetration, "", totalOutageTime, "0.00%", PropertyEntry.PCT2_STYLE, $"Histogram (% of {UtilFuncs.DBTOrDeployment(True)} Time)")
    End Sub

#End Region 'Property Entries

#End Region 'Resource Statistics

    ''' <summary>
    ''' Writes this class's state after the base data, using the same key names the protected
    ''' constructor reads. Any key added or renamed here needs the same change there.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)

        ' Stat objects are stored whole, each under a key equal to its field name.
        info.AddValue("_dieselUsed", _dieselUsed)
        info.AddValue("_propaneUsed", _propaneUsed)
        info.AddValue("_naturalGasUsed", _naturalGasUsed)

        info.AddValue("_dieselEnergyGenerated", _dieselEnergyGenerated)
        info.AddValue("_propaneEnergyGenerated", _propaneEnergyGenerated)
        info.AddValue("_natGasEnergyGenerated", _natGasEnergyGenerated)

        info.AddValue("_solarGenerated", _solarGenerated)
        info.AddValue("_solarSpilled", _solarSpilled)
        info.AddValue("_maxSolarPowerSpilled", _maxSolarPowerSpilled)

        info.AddValue("_windGenerated", _windGenerated)
        info.AddValue("_windSpilled", _windSpilled)
        info.AddValue("_maxWindPowerSpilled", _maxWindPowerSpilled)

        info.AddValue("_hydroGenerated", _hydroGenerated)
        info.AddValue("_hydroSpilled", _hydroSpilled)
        info.AddValue("_maxHydroPowerSpilled", _maxHydroPowerSpilled)

        info.AddValue("_renewablesPenetration", _renewablesPenetration)

        ' The Overall* values and the histogram use short stream keys that pair with the
        ' ExtractStructValue and ExtractClassValue calls in the protected constructor, not with
        ' the property names.
        info.AddValue("_avgDGEff", OverallDieselEfficiency)
        info.AddValue("_avgDGUtil", OverallDieselUtilization)
        info.AddValue("_avgPGEff", OverallPropaneEfficiency)
        info.AddValue("_avgPGUtil", OverallPropaneUtilization)
        info.AddValue("_avgNGEff", OverallNaturalGasEfficiency)
        info.AddValue("_avgNGUtil", OverallNaturalGasUtilization)
        info.AddValue("_avgBatChrgEff", OverallBatteryChargeEfficiency)
        info.AddValue("_avgBatDischrgEff", OverallBatteryDischargeEfficiency)
        info.AddValue("_renewPenHist", RenewablesPenetrationHistogram)
    End Sub

End Class
