#Region " Imports "

Imports System.Drawing
Imports System.Runtime.Serialization
Imports System.Text.Json.Serialization

Imports Common
Imports Common.Util
Imports Common.DataManagement
Imports Common.Collections
Imports Common.Structures.Extensions

#End Region ' Imports

#Region " GridStatistics Class "

''' <summary>
''' This class contains the statistics that are only for a microgrid and not for the load service or any of the components (including loads).
''' </summary>
<Serializable()> _
Public Class GridStatistics
    Inherits ResourcedLoadedStatistics

#Region " Constructors "

    ''' <summary>
    ''' Creates a new GridStatistics.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new GridStatistics from the specified copy.
    ''' </summary>
    ''' <param name="copy">The stats to copy.</param>
    Public Sub New(ByVal copy As GridStatistics)
        ' The base statistics are copied first. The field initializers then run, and the
        ' assignments below overwrite those zeroed defaults.
        MyBase.New(copy)

        _dispatchAttempts = New Mean(copy._dispatchAttempts)
        _powerflowSolves = New Mean(copy._powerflowSolves)
        _powerflowCalls = New Mean(copy._powerflowCalls)
        _dispatchChanges = New Mean(copy._dispatchChanges)

        _fossilOffTime = New MinMaxSumVariance(copy._fossilOffTime)
        _timeSteps = New MinMaxMeanStat(copy._timeSteps)
        _startUpTime = New MinMaxMeanStat(copy._startUpTime)
        _spinningReserve = New MinMaxWMeanMoment(copy._spinningReserve)
        _losses = New MinMaxWMeanMoment(copy._losses)

        AverageAssetOverloadDuration = copy.AverageAssetOverloadDuration
        MaximumAssetOverloadDuration = copy.MaximumAssetOverloadDuration
        ' A new HistogramStat is built from the source's histogram rather than sharing the
        ' same reference.
        SpinReserveHistogram = New HistogramStat(copy.SpinReserveHistogram)

        ' The copy gets a new dictionary, so setting counts on either instance does not affect
        ' the other. The values are UInteger and are therefore copied by value.
        _pfSolveReturns = New Dictionary(Of IpoptReturnCodes, UInteger)(copy._pfSolveReturns)

        PowerflowPrecision = copy.PowerflowPrecision
    End Sub

#End Region ' Constructors

#Region " Methods "

    ''' <summary>
    ''' Sets the statistics related to that aggregated time step duration statistics for this microgrid.
    ''' These statistics include the max, min, sum and count values of the time step duration.
    ''' </summary>
    ''' <param name="min">The minimum time step duration seen during the simulation.</param>
    ''' <param name="max">The maximum time step duration seen during the simulation.</param>
    ''' <param name="sum">The sum of time step duration aggregated during the simulation.</param>
    ''' <param name="count">The number of time steps thta were aggregated during the simulation.</param>
    ''' <remarks>The resulting mean of the values aggregated will be the sum of time step durations which were aggregated divided by the number of time steps.</remarks>
    Public Sub SetTimeStepsStatistics(ByVal min As Double, _
                                      ByVal max As Double, _
                                      ByVal sum As Double, _
                                      ByVal count As ULong)
        ' This assigns a new object rather than updating the existing one. Any reference
        ' previously returned by TimeSteps keeps the old values. The same holds for every Set
        ' method that builds a new statistic.
        _timeSteps = New MinMaxMeanStat(min, max, sum, count)
    End Sub

    ''' <summary>
    ''' Sets how many times each return code was encountered on powerflow solves.
    ''' </summary>
    ''' <param name="retCode">The return code for a powerflow solve.</param>
    ''' <param name="count">The number of times the solve encountered the given return code.</param>
    Public Sub SetPowerflowSolverReturnCodeCount(ByVal retCode As IpoptReturnCodes, ByVal count As UInteger)
        ' An existing count for the code is replaced, not added to. Calling this twice with 3
        ' and then 4 leaves 4.
        If _pfSolveReturns.ContainsKey(retCode) Then
            _pfSolveReturns(retCode) = count
        Else
            _pfSolveReturns.Add(retCode, count)
        End If
    End Sub

    ''' <summary>
    ''' Gets the statistic related to how often each return code was encountered on power flow solving.
    ''' </summary>
    Public ReadOnly Property PowerflowSolverReturnCodes() As IReadOnlyDictionary(Of IpoptReturnCodes, UInteger)
        Get
            ' This returns the live dictionary through a read-only interface. Later calls to
            ' SetPowerflowSolverReturnCodeCount change what holders of this reference see.
            Return _pfSolveReturns
        End Get
    End Property

    ''' <summary>
    ''' Sets the statistics related to that aggregated fossil off time statistics for this microgrid.
    ''' These statistics include the max, min, sum and count values of the fossil offtime durations.
    ''' </summary>
    ''' <param name="min">The minimum fossil offtime duration seen during the simulation.</param>
    ''' <param name="max">The maximum fossil offtime duration seen during the simulation.</param>
    ''' <param name="sum">The sum of fossil offtime durations aggregated during the simulation.</param>
    ''' <param name="count">The number of fossil offtime events that were aggregated during the simulation.</param>
    ''' <param name="immediateMean">The immediate mean of events aggregated.</param>
    ''' <param name="variance">The variance of events aggregated.</param>
    Public Sub SetFossilOffTimeStatistics(ByVal min As Double, _
                                          ByVal max As Double, _
                                          ByVal sum As Double, _
                                          ByVal count As ULong, _
                                          ByVal immediateMean As Double, _
                                          ByVal variance As Double)
        _fossilOffTime = New MinMaxSumVariance(min, max, sum, count, immediateMean, variance)
    End Sub

    ''' <summary>
    ''' Sets the statistics related to the aggregated startup time statistics for this microgrid.
    ''' These statistics include the max, min, sum and count values of the startup time.
    ''' </summary>
    ''' <param name="min">The minimum startup time seen during the simulation.</param>
    ''' <param name="max">The maximum startup time seen during the simulation.</param>
    ''' <param name="sum">The sum of startup times aggregated during the simulation.</param>
    ''' <param name="count">The number of startup times that were aggregated during the simulation.</param>
    Public Sub SetStartUpTimeStatistics(ByVal min As Double, _
                                        ByVal max As Double, _
                                        ByVal sum As Double, _
                                        ByVal count As ULong)
        _startUpTime = New MinMaxMeanStat(min, max, sum, count)
    End Sub

    ''' <summary>
    ''' Sets the statistics related to that aggregated spinning reserve statistics for this microgrid.
    ''' </summary>
    ''' <param name="min">The minimum spinning reserve.</param>
    ''' <param name="max">The maximum spinning reserve.</param>
    ''' <param name="sum">The sum of spinning reserve samples.</param>
    ''' <param name="count">The number of spinning reserve samples aggregated.</param>
    ''' <param name="sumOfWeights">The sum of all weights for the samples aggregated.</param>
    ''' <param name="weightedSum">The weighted sum of samples aggregated.</param>
    ''' <param name="weightedMean">The weighted mean of samples aggregated.</param>
    ''' <param name="weightedVariance">The weighted variance of samples aggregated.</param>
    Public Sub SetSpinningReserveStatistics(ByVal min As Double,
                                            ByVal max As Double,
                                            ByVal sum As Double,
                                            ByVal count As ULong,
                                            ByVal sumOfWeights As Double,
                                            ByVal weightedSum As Double,
                                            ByVal weightedMean As Double,
                                            ByVal weightedVariance As Double)
        _spinningReserve = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Sets system loss statistics.
    ''' </summary>
    ''' <param name="min">The minimum power loss aggregated.</param>
    ''' <param name="max">The maximum power loss aggregated.</param>
    ''' <param name="sum">The sum of power losses aggregated.</param>
    ''' <param name="count">The number of power losses aggregated.</param>
    ''' <param name="sumOfWeights">The sum of weights of power losses aggregated.</param>
    ''' <param name="weightedSum">The weighted sum of power losses aggregated.</param>
    ''' <param name="weightedMean">The weighted mean of power losses aggregated.</param>
    ''' <param name="weightedVariance">The weighted variance of power losses aggregated.</param>
    Public Sub SetSystemLossStatistics(ByVal min As Double, ByVal max As Double, ByVal sum As Double, ByVal count As ULong, ByVal sumOfWeights As Double, ByVal weightedSum As Double, ByVal weightedMean As Double, ByVal weightedVariance As Double)
        _losses = New MinMaxWMeanMoment(min, max, sum, count, sumOfWeights, weightedSum, weightedMean, weightedVariance)
    End Sub

    ''' <summary>
    ''' Sets the dispatch attempts statistics, representing the number of times generation
    ''' dispatching was attempted during the simulation.
    ''' </summary>
    ''' <param name="sum">The sum of dispatch attempt values.</param>
    ''' <param name="count">The number of dispatch attempt values.</param>
    ''' <remarks>The mean represents the average number of times dispatching was atttempted in a time step aggregated during the simulation.</remarks>
    Public Sub SetDispatchAttemptsStatistics(ByVal sum As ULong, ByVal count As ULong)
        ' The ULong sum is converted to Double. Sums above 2^53 lose exact integer precision.
        _dispatchAttempts = New Mean(CType(sum, Double), count)
    End Sub

    ''' <summary>
    ''' Sets the dispatch changes statistics, representing the number of times generation
    ''' dispatching resulted in changes to generator settings during the simulation.
    ''' </summary>
    ''' <param name="sum">The sum of dispatch change values.</param>
    ''' <param name="count">The number of dispatch change values.</param>
    Public Sub SetDispatchChangesStatistics(ByVal sum As ULong, ByVal count As ULong)
        _dispatchChanges = New Mean(CType(sum, Double), count)
    End Sub

    ''' <summary>
    ''' Sets the powerflow solve stat, representing the number of times
    ''' the powerflow was solved and the power flow called into.
    ''' </summary>
    ''' <param name="sum">The sum of solve values.</param>
    ''' <param name="count">The number of solve values.</param>
    Public Sub SetPowerflowSolveStatistics(ByVal sum As ULong, ByVal count As ULong)
        _powerflowSolves = New Mean(CType(sum, Double), count)
    End Sub

    ''' <summary>
    ''' Sets the powerflow call stat, representing the number of times
    ''' the powerflow was called, independent of if solves happened.
    ''' </summary>
    ''' <param name="sum">The sum of call values.</param>
    ''' <param name="count">The number of call values.</param>
    Public Sub SetPowerflowCallStatistics(ByVal sum As ULong, ByVal count As ULong)
        _powerflowCalls = New Mean(CType(sum, Double), count)
    End Sub

    ''' <summary>
    ''' Sets the average overload statistic.
    ''' </summary>
    ''' <param name="overloadDur">The average duration of overloads.</param>
    Public Sub SetAverageOverloadDuration(ByVal overloadDur As Double)
        AverageAssetOverloadDuration = overloadDur
    End Sub

    ''' <summary>
    ''' Sets the max overload statistic.
    ''' </summary>
    ''' <param name="overloadDur">The maximum duration of overloads.</param>
    Public Sub SetMaximumOverloadDuration(ByVal overloadDur As Double)
        MaximumAssetOverloadDuration = overloadDur
    End Sub

    ''' <summary>
    ''' A class representing the min, max, mean, variance, and count of the time steps.
    ''' </summary>
    Public ReadOnly Property TimeSteps() As MinMaxMeanStat

        Get
            Return _timeSteps
        End Get
    End Property

    ''' <summary>
    ''' A class representing the min, max, sum, variance, and count of the 
    ''' total duration fossils are off.
    ''' </summary>
    Public ReadOnly Property FossilOffTime() As MinMaxSumVariance
        Get
            Return _fossilOffTime
        End Get
    End Property

    ''' <summary>
    ''' A class representing the min, max, mean, variance, and count of the statup times
    ''' for this microgrid.  Note that startup times are from the time we realize enough 
    ''' power in the system such that a startup time event should occur, to the time 
    ''' when the distributed generators being ramped up in was required, such that total 
    ''' dispatched generation is not less than 0.
    ''' </summary>
    Public ReadOnly Property StartUpTime() As MinMaxMeanStat
        Get
            Return _startUpTime
        End Get
    End Property

    ''' <summary>
    ''' A class representing the min, max, mean, variance, and count of the 
    ''' microgrid wide spinning reserve.
    ''' </summary>
    Public ReadOnly Property SpinningReserve() As MinMaxWMeanMoment
        Get
            Return _spinningReserve
        End Get
    End Property

    ''' <summary>
    ''' A class representing the min, max, mean, variance, and count of the 
    ''' microgrid overall system losses.
    ''' </summary>
    Public ReadOnly Property SystemLosses() As MinMaxWMeanMoment
        Get
            Return _losses
        End Get
    End Property

    ''' <summary>
    ''' A class representing the mean number of times dispatch is attempted.
    ''' </summary>
    Public ReadOnly Property DispatchAttempts() As Mean
        Get
            Return _dispatchAttempts
        End Get
    End Property

    ''' <summary>
    ''' A class representing the mean number of times dispatching
    ''' resulted in changes to generator settings.
    ''' </summary>
    Public ReadOnly Property DispatchChanges() As Mean
        Get
            Return _dispatchChanges
        End Get
    End Property

    ''' <summary>
    ''' A class representing the mean, number of times the powerflow was solved per microgrid.
    ''' </summary>
    Public ReadOnly Property PowerflowSolves() As Mean
        Get
            Return _powerflowSolves
        End Get
    End Property

    ''' <summary>
    ''' A class representing the mean, number of times the powerflow was called 
    ''' into per microgrid.
    ''' </summary>
    Public ReadOnly Property PowerflowCalls() As Mean
        Get
            Return _powerflowCalls
        End Get
    End Property

    ''' <summary>
    ''' Loads the stat data into the appropraite property entries.
    ''' </summary>
    ''' <param name="pe">The property entry which will hold all sub-property stats.</param>
    ''' <param name="sr">The site realization.</param>
    ''' <param name="mgr">The microgrid entity.</param>
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, sr As SiteRealization, mgr As MicrogridRealization)
        ' The utility statistics are fetched once and shared by the load service loader and
        ' the three fuel loaders below.
        Dim pus As PowerUtilityStatistics = sr.PowerUtilityStatistics

        ' Entries are appended to pe in the order of the calls in this method.
        LoadLoadServicePropertyEntries(pus, pe)

        pe.AddSubProperty("Average Dispatch Attempts", _
                          DispatchAttempts.Value, _
                          "Dispatching", _
                          "The average number of times generation dispatching occurred during any " & UtilFuncs.OutageOrDeployment & ".", _
                          PropertyEntry.PER_OUTAGE_STYLE)
        pe.AddSubProperty("Average Dispatch Changes", _
                          DispatchChanges.Value, _
                          "Dispatching", _
                          "The average number of times generation dispatching resulted " & _
                          "in a change to generator settings during any " & UtilFuncs.OutageOrDeployment & ".", _
                          PropertyEntry.PER_OUTAGE_STYLE)
        pe.AddSubProperty("Average Time Step Duration", _
                          TimeSteps.Mean, _
                          "Simulation Time Steps", _
                          "The average duration of simulation time steps for this microgrid during any " & UtilFuncs.OutageOrDeployment & ".", _
                          PropertyEntry.HOURS_STYLE)
        pe.AddSubProperty("Min Time Step Duration", _
                          TimeSteps.Min, _
                          "Simulation Time Steps", _
                          "The minimum duration of any simulation time step for this microgrid during any " & UtilFuncs.OutageOrDeployment & ".", _
                          PropertyEntry.HOURS_STYLE)
        pe.AddSubProperty("Max Time Step Duration", _
                          TimeSteps.Max, _
                          "Simulation Time Steps", _
                          "The maximum duration of any simulation time step for this microgrid during any " & UtilFuncs.OutageOrDeployment & ".", _
                          PropertyEntry.HOURS_STYLE)
        ' No style is given, so the count is shown as a plain number rather than per outage or
        ' in hours.
        pe.AddSubProperty("Total Number of Time Steps", _
                          TimeSteps.Count, _
                          "Simulation Time Steps", _
                          "The total number of simulation time steps for this microgrid over all " & Util.UtilFuncs.Pluralize(UtilFuncs.OutageOrDeployment) & ".")

        LoadPowerflowPropertyEntries(pe)
        LoadStartupTimePropertyEntries(pe)
        LoadFossilOffTimePropertyEntries(pe)

        LoadRenewablePenetrationPropertyEntries(pe, mgr, sr)

        ' Me is passed so the fuel loaders read this microgrid's statistics alongside the
        ' site-wide utility statistics.
        LoadDieselUsePropertyEntries(pus, pe, Me)
        LoadDieselEfficiencyPropertyEntries(pus, pe)

        LoadPropaneUsePropertyEntries(pus, pe, Me)
        LoadPropaneEfficiencyPropertyEntries(pus, pe)

        LoadNaturalGasUsePropertyEntries(pus, pe, Me)
        LoadNaturalGasEfficiencyPropertyEntries(pus, pe)

        LoadSpinningReservePropertyEntries(pe)

        LoadPowerLossPropertyEntries(pe)

        ' will load for entire system including microgrids
        Dim de As MinMaxSumVariance = Me.DieselEnergyGenerated

        ' Each fuel section is added only when its statistic exists and has a positive total.
        ' A design with no diesel, propane or natural gas output shows no rows for that fuel.
        If de IsNot Nothing AndAlso de.Sum > 0 Then
            Dim deSub As PropertyEntry = pe.AddSubProperty("Diesel Energy Generated", Nothing, "Generation")

            deSub.AddSubProperty("Min", _
                                 de.Min, _
                                 "", _
                                 "The minimum amount of diesel energy generated during any " & UtilFuncs.OutageOrDeployment & ".", _
                                 PropertyEntry.ENERGY_STYLE)
            deSub.AddSubProperty("Max", _
                                 de.Max, _
                                 "", _
                                 "The maximum amount of diesel energy generated during any " & UtilFuncs.OutageOrDeployment & ".", _
                                 PropertyEntry.ENERGY_STYLE)
            deSub.AddSubProperty("Average", _
                                 de.Mean, _
                                 "", _
                                 "The average amount of diesel energy generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
            deSub.AddSubProperty("Standard Deviation", _
                                 de.StandardDeviation, _
                                 "", _
                                 "The standard deviation of diesel energy generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
            deSub.AddSubProperty("Total", _
                                 de.Sum, _
                                 "", _
                                 "The total amount of diesel energy generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
        End If

        Dim pe_ As MinMaxSumVariance = Me.PropaneEnergyGenerated

        If pe_ IsNot Nothing AndAlso pe_.Sum > 0 Then
            Dim pSub As PropertyEntry = pe.AddSubProperty("Propane Energy Generated", Nothing, "Generation")

            pSub.AddSubProperty("Min", _
                                 pe_.Min, _
                                 "", _
                                 "The minimum amount of propane energy generated during any " & UtilFuncs.OutageOrDeployment & ".", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Max", _
                                 pe_.Max, _
                                 "", _
                                 "The maximum amount of propane energy generated during any " & UtilFuncs.OutageOrDeployment & ".", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Average", _
                                 pe_.Mean, _
                                 "", _
                                 "The average amount of propane energy generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Standard Deviation", _
                                 pe_.StandardDeviation, _
                                 "", _
                                 "The standard deviation of propane energy generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Total", _
                                 pe_.Sum, _
                                 "", _
                                 "The total amount of propane energy generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
        End If

        Dim ngr As MinMaxSumVariance = Me.NaturalGasEnergyGenerated

        If ngr IsNot Nothing AndAlso ngr.Sum > 0 Then
            Dim pSub As PropertyEntry = pe.AddSubProperty("Natural Gas Energy Generated", Nothing, "Generation")

            pSub.AddSubProperty("Min", _
                                 ngr.Min, _
                                 "", _
                                 "The minimum amount of natural gas generated during any " & UtilFuncs.OutageOrDeployment & ".", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Max", _
                                 ngr.Max, _
                                 "", _
                                 "The maximum amount of natural gas generated during any " & UtilFuncs.OutageOrDeployment & ".", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Average", _
                                 ngr.Mean, _
                                 "", _
                                 "The average amount of natural gas generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Standard Deviation", _
                                 ngr.StandardDeviation, _
                                 "", _
                                 "The standard deviation of natural gas energy generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
            pSub.AddSubProperty("Total", _
                                 ngr.Sum, _
                                 "", _
                                 "The total amount of natural gas generated over all " & UtilFuncs.OutageOrDeployment & "s.", _
                                 PropertyEntry.ENERGY_STYLE)
        End If

        If sr.HasRenewableGenerators Then
            ' The renewable checks read Sum directly on each statistic. A source with a zero
            ' total gets no section, but it still takes part in the rate below.
            Dim solarExists As Boolean = Me.SolarGenerated.Sum > 0
            Dim windExists As Boolean = Me.WindGenerated.Sum > 0
            Dim hydroExists As Boolean = Me.HydroGenerated.Sum > 0

            If solarExists Then
                LoadSolarStatisticPropertyEntries(pe, True)
            End If

            If windExists Then
                LoadWindStatisticPropertyEntries(pe, True)
            End If

            If hydroExists Then
                LoadHydroStatisticPropertyEntries(pe, True)
            End If

            ' r is the fossil total of diesel, natural gas and propane. It reads the sums
            ' directly, without the Nothing checks used in the sections above.
            Dim r As Double = de.Sum
            r += ngr.Sum
            r += pe_.Sum

            Dim solar = Me.SolarGenerated
            Dim wind = Me.WindGenerated
            Dim hydro = Me.HydroGenerated

            Dim ren As Double = solar.Sum + wind.Sum + hydro.Sum

            Dim tot As Double = ren + r
            Dim pct As Double = 0

            ' The rate is the renewable share of all energy counted here, as a fraction from 0
            ' to 1. For example, 300 renewable and 700 fossil gives 300 / 1000 = 0.3. With no
            ' renewable energy it stays 0, which also avoids 0 / 0 when nothing was generated.
            ' With renewables and no fossil energy it is set to exactly 1.
            If ren > 0 Then
                If r = 0 Then
                    pct = 1
                Else
                    pct = ren / tot
                End If
            End If

            ' The rate is placed under its own "Energy Supplied by Renewables" entry in the
            ' Generation category, added only when the site has renewable generators.
            pe.AddSubProperty("Energy Supplied by Renewables", Nothing, "Generation"). _
                AddSubProperty("Rate", _
                               pct, _
                               "", _
                             "The % of load served by renewable sources over all " & UtilFuncs.OutageOrDeployment & "s.", _
                PropertyEntry.PCT2_STYLE)
        End If
    End Sub

    ''' <summary>
    ''' Gets whether any powerflow return codes were recorded.
    ''' </summary>
    <JsonIgnore()> _
    Public ReadOnly Property HasPowerflowResults() As Boolean
        Get
            Return _pfSolveReturns.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Loads powerflow property entries.
    ''' </summary>
    ''' <param name="pe">The parent property entry.</param>
    Public Overridable Sub LoadPowerflowPropertyEntries(ByVal pe As PropertyEntry)
        ' The whole powerflow solver section is added only when at least one return code was
        ' recorded. This gate also keeps the share denominators below from being built over an
        ' empty dictionary.
        If HasPowerflowResults Then
            Dim pfSub As PropertyEntry = pe.AddSubProperty("Powerflow Solver", _
                                                           Nothing, _
                                                           "", _
                                                           "Statistics about the powerflow solver usage and success rate.")

            ' The precision is shown by the display name of its enum value rather than by its
            ' number.
            pfSub.AddSubProperty("Solving Precision", _
                                 Util.UtilFuncs.GetEnumDisplayValue(Of PRMSettings.PowerflowPrecisionEnum)(PowerflowPrecision, "Name"), _
                                 "", _
                                 "The precision used to pull prior solutions out of the solution cache.  " & _
                                 "Lower precision allows for use of more approximate solutions thus " & _
                                 "reducing invocations of the solver.")

            ' Average and total solves are shown next to average and total calls, so the
            ' effect of cache hits is visible by comparing the two.
            pfSub.AddSubProperty("Average Number of Solves", _
                                    PowerflowSolves.Value, _
                                    "", _
                                    "The average number of times the powerflow solver was run " & _
                                    "during any " & UtilFuncs.OutageOrDeployment & " (excluding cache hits).", _
                                    PropertyEntry.PER_OUTAGE_STYLE)

            ' The total is passed as preformatted text instead of a number with a style. For
            ' example, 1234567 becomes "1,234,567", and fractional parts show at most two
            ' decimals.
            pfSub.AddSubProperty("Total Number of Solves", _
                                 PowerflowSolves.Sum.ToString("#,##0.##"), _
                                 "", _
                                 "The total number of times the powerflow solver was run " & _
                                 "during all " & Util.UtilFuncs.Pluralize(UtilFuncs.OutageOrDeployment) & " (excluding cache hits).")

            pfSub.AddSubProperty("Average Number of Calls", _
                                  PowerflowCalls.Value, _
                                    "", _
                                    "The average number of times the powerflow solve routine was called " & _
                                    "during any " & UtilFuncs.OutageOrDeployment & " (independent of cache hits).", _
                                    PropertyEntry.PER_OUTAGE_STYLE)

            pfSub.AddSubProperty("Total Number of Calls", _
                                 PowerflowCalls.Sum.ToString("#,##0.##"), _
                                 "", _
                                 "The total number of times the powerflow solve routine was called " & _
                                 "during all " & Util.UtilFuncs.Pluralize(UtilFuncs.OutageOrDeployment) & " (independent of cache hits).")

            Dim pfCodes = PowerflowSolverReturnCodes
            Dim totReturnCodes As UInteger = 0

            ' This totals every recorded return code, including codes that are not listed
            ' explicitly below. The totals become the denominator for each code's share, so
            ' the shares add up to 1.
            For Each kvp In pfCodes
                totReturnCodes += kvp.Value
            Next

            Dim pfSubCodes As PropertyEntry = _
                pfSub.AddSubProperty( _
                     "Return Codes", _
                     Nothing, _
                     "", _
                     "Indicates the ability of the powerflow solver to achieve answers " & _
                     "to the powerflow problem.  Use to estimate accuracy of powerflow results.")

            ' This set records which codes already received a colored entry, so that the loop
            ' after the fixed list only adds the remaining codes and no code appears twice.
            Dim processedCodes As New HashSet(Of IpoptReturnCodes)(10)

            ' The fixed calls below set the display order, from the best outcome to the worst,
            ' and attach a color to each. A code that was never recorded gets no row.
            AddReturnCodeEntry(IpoptReturnCodes.Solve_Succeeded, pfCodes, totReturnCodes, pfSubCodes, processedCodes, Color.LightGreen, _
                               Util.UtilFuncs.GetEnumDisplayValue(IpoptReturnCodes.Solve_Succeeded, "Description") & _
                               " This is the ideal return code.  If this represents the vast majority of return codes, then the powerflow results are trustworthy.")
            AddReturnCodeEntry(IpoptReturnCodes.Solved_To_Acceptable_Level, pfCodes, totReturnCodes, pfSubCodes, processedCodes, Color.GreenYellow, _
                               Util.UtilFuncs.GetEnumDisplayValue(IpoptReturnCodes.Solved_To_Acceptable_Level, "Description") & _
                               " If this represents the majority of return codes, then the powerflow results are trustworthy.")
            AddReturnCodeEntry(IpoptReturnCodes.Feasible_Point_Found, pfCodes, totReturnCodes, pfSubCodes, processedCodes, Color.LightGoldenrodYellow, _
                               Util.UtilFuncs.GetEnumDisplayValue(IpoptReturnCodes.Feasible_Point_Found, "Description") & _
                               " If this represents the vast majority of return codes, then the powerflow results are trustworthy.")
            AddReturnCodeEntry(IpoptReturnCodes.Maximum_Iterations_Exceeded, pfCodes, totReturnCodes, pfSubCodes, processedCodes, Color.Red, _
                               Util.UtilFuncs.GetEnumDisplayValue(IpoptReturnCodes.Maximum_Iterations_Exceeded, "Description") & _
                               " If this represents a significant percentage of return codes, then the powerflow results are not trustworthy.")
            AddReturnCodeEntry(IpoptReturnCodes.Infeasible_Problem_Detected, pfCodes, totReturnCodes, pfSubCodes, processedCodes, Color.Red, _
                               Util.UtilFuncs.GetEnumDisplayValue(IpoptReturnCodes.Infeasible_Problem_Detected, "Description") & _
                               " If this represents a significant percentage of return codes, then the powerflow results are not trustworthy.")

            For Each kvp In pfCodes
                If Not processedCodes.Contains(kvp.Key) Then
                    ' Any code without a dedicated entry above is listed here without a color,
                    ' in the dictionary's enumeration order. Its share is count divided by the
                    ' overall total. If every recorded count is zero, this Double division
                    ' gives NaN rather than throwing.
                    pfSubCodes.AddSubProperty( _
                          Util.UtilFuncs.GetEnumDisplayValue(kvp.Key, "Name"), _
                          CType(kvp.Value, Double) / CType(totReturnCodes, Double), _
                          "", "", PropertyEntry.PCT2_STYLE)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads system power loss property entries.
    ''' </summary>
    ''' <param name="pe">The parent property entry.</param>
    Public Overridable Sub LoadPowerLossPropertyEntries(ByVal pe As PropertyEntry)
        ' The losses section uses the same gate as the solver section, so it is omitted when
        ' no powerflow return codes were recorded.
        If HasPowerflowResults Then
            Dim timeDur As String = Util.UtilFuncs.Pluralize(UtilFuncs.DBTOrDeployment)

            Dim sysSub As PropertyEntry = pe.AddSubProperty("System Losses", _
                                                            Nothing, _
                                                            "", _
                                                            "Statistics about the amount of power lost in the powerflow over the " & timeDur & ".")

            With SystemLosses
                ' Math.Log10(.Mean) < 1 holds whenever the mean loss is below 10, not below 1.
                ' In that case every value is multiplied by 1000 and shown in the watts style;
                ' otherwise the values are shown unscaled in the power style. For example, a
                ' mean of 2.5 gives a log of about 0.40, so 2.5 is shown as 2500 watts, while
                ' a mean of 12 gives about 1.08 and stays at 12. A mean of 0 gives negative
                ' infinity and picks watts. A negative mean gives NaN, which compares false
                ' and keeps the unscaled style.
                Dim lessthanOne As Boolean = Math.Log10(.Mean) < 1
                Dim mult As Double = If(lessthanOne, 1000.0, 1)
                Dim prop As PropertyStyle = If(lessthanOne, PropertyEntry.POWER_WATTS_STYLE, PropertyEntry.POWER_STYLE)

                sysSub.AddSubProperty("Min", .Min * mult, "", "The minimum power loss that occurred during any " & UtilFuncs.OutageOrDeployment & ".", prop)
                sysSub.AddSubProperty("Max", .Max * mult, "", "The maximum power loss that occurred during any " & UtilFuncs.OutageOrDeployment & ".", prop)
                sysSub.AddSubProperty("Average", .Mean * mult, "", "The average power loss over all " & timeDur, prop)
                ' The standard deviation uses the same multiplier and style as Min, Max and
                ' Average, so all four rows are in one unit.
                sysSub.AddSubProperty("Standard Deviation", .WeightedStandardDeviation * mult, "", "The standard deviation of power loss over all " & timeDur, prop)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Loads microgrid startup property entries.
    ''' </summary>
    ''' <param name="pe">The parent property entry.</param>
    Public Overridable Sub LoadStartupTimePropertyEntries(ByVal pe As PropertyEntry)
        ' Unlike the powerflow and fossil sections, the startup section is always added, even
        ' when no startup events were aggregated.
        Dim startSub As PropertyEntry = pe.AddSubProperty("Startup Time", _
                                                          Nothing, _
                                                          "", _
                                                          "Statistics about the amount of time it takes to form the microgrid from the onset of " & UtilFuncs.AorAnDBTOrDeployment & ".")

        With StartUpTime
            ' Startup times are multiplied by 60 for the minutes style, so stored values are
            ' in the unit that is 60 minutes. For example, 0.25 is shown as 15 minutes.
            startSub.AddSubProperty("Min", .Min * 60, "", "The minimum microgrid startup time for any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.MINUTES_STYLE)
            startSub.AddSubProperty("Max", .Max * 60, "", "The maximum microgrid startup time for any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.MINUTES_STYLE)
            startSub.AddSubProperty("Average", .Mean * 60, "", "The average microgrid startup time for all " & UtilFuncs.OutageOrDeployment & "s.", PropertyEntry.MINUTES_STYLE)
        End With
    End Sub

    ''' <summary>
    ''' Loads microgrid fossil generator off time  property entries.
    ''' </summary>
    ''' <param name="pe">The parent property entry.</param>
    Public Overridable Sub LoadFossilOffTimePropertyEntries(ByVal pe As PropertyEntry)
        ' The section is skipped entirely when the statistic is Nothing.
        If FossilOffTime IsNot Nothing Then
            Dim fossilSub As PropertyEntry = pe.AddSubProperty("Fossil Off Time", _
                                                               Nothing, _
                                                               "", _
                                                               "Statistics about the amount of time the microgrid is able to operate with all fossil generators off.")

            With FossilOffTime
                ' Fossil off times are passed unscaled to the hours style, unlike startup
                ' times, which are converted to minutes.
                fossilSub.AddSubProperty("Min", .Min, "", "The minimum time spent with fossil's off for any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.HOURS_STYLE)
                fossilSub.AddSubProperty("Max", .Max, "", "The maximum time spent with fossil's off for any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.HOURS_STYLE)
                fossilSub.AddSubProperty("Average", .Mean, "", "The average time spent with fossil's off for any " & UtilFuncs.OutageOrDeployment & "s.", PropertyEntry.HOURS_STYLE)
                fossilSub.AddSubProperty("Standard Deviation", .StandardDeviation, "", "The standard deviation of time spent with fossil's off for any " & UtilFuncs.OutageOrDeployment & "s.", PropertyEntry.HOURS_STYLE)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Loads microgrid spinning reserve property entries.
    ''' </summary>
    ''' <param name="pe">The parent property entry.</param>
    Public Overridable Sub LoadSpinningReservePropertyEntries(ByVal pe As PropertyEntry)
        ' The spinning reserve section, including its histogram, is always added and is not
        ' gated on any results.
        Dim timeDur As String = Util.UtilFuncs.Pluralize(UtilFuncs.DBTOrDeployment)
        Dim srSub As PropertyEntry = pe.AddSubProperty("Spinning Reserve", _
                                                       Nothing, _
                                                       "", _
                                                       "Statistics about the amount of spinning reserve in the system during " & timeDur & ".")

        With SpinningReserve
            ' Spinning reserve values are rates shown with the percent style, so they are
            ' expected as fractions where 1 means 100%.
            srSub.AddSubProperty("Min", .Min, "", "The minimum spinning reserve rate that occurred during any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.PCT2_STYLE)
            srSub.AddSubProperty("Max", .Max, "", "The maximum spinning reserve rate that occurred during any " & UtilFuncs.OutageOrDeployment & ".", PropertyEntry.PCT2_STYLE)
            srSub.AddSubProperty("Average", .Mean, "", "The average spinning reserve rate over all " & timeDur & ".", PropertyEntry.PCT2_STYLE)
            srSub.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "", "The standard deviation of spinning reserve rate over all " & timeDur & ".", PropertyEntry.PCT2_STYLE)
        End With

        ' The histogram rows are appended under the same spinning reserve entry as the summary
        ' rows above.
        UtilFuncs.WriteHistogram(SpinReserveHistogram, srSub, "", -1, "p0", PropertyEntry.PCT2_STYLE, "Histogram (% of " & UtilFuncs.DBTOrDeployment(True) & " Time)")
    End Sub

#Region " Serialization "

    ''' <summary>
    ''' Every key written here must match the key read in the deserialization constructor.
    ''' Several keys differ from the member names, for example "_avgOverloadDur",
    ''' "_maxOverloadDur" and "_spinningReserveHist". Renaming a key would leave data written
    ''' under the old name unread.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                                       ByVal context As System.Runtime.Serialization.StreamingContext)
        ' Base data is written first, and the base constructor reads it first when this object
        ' is deserialized.
        MyBase.GetObjectData(info, context)

        info.AddValue("_dispatchAttempts", _dispatchAttempts)
        info.AddValue("_powerflowSolves", _powerflowSolves)
        info.AddValue("_powerflowCalls", _powerflowCalls)
        info.AddValue("_dispatchChanges", _dispatchChanges)
        info.AddValue("_fossilOffTime", _fossilOffTime)
        info.AddValue("_timeSteps", _timeSteps)
        info.AddValue("_startUpTime", _startUpTime)
        info.AddValue("_spinningReserve", _spinningReserve)
        info.AddValue("_losses", _losses)
        info.AddValue("_avgOverloadDur", AverageAssetOverloadDuration)
        info.AddValue("_maxOverloadDur", MaximumAssetOverloadDuration)

        info.AddValue("_pfSolveReturns", _pfSolveReturns)
        info.AddValue("_spinningReserveHist", SpinReserveHistogram)

        info.AddValue("_powerflowPrecision", PowerflowPrecision)
    End Sub

    ''' <summary>
    ''' Values are looked up by key name, so the read order here does not need to match the
    ''' write order in GetObjectData.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)

        Statistics.ExtractClassValue(_dispatchAttempts, "_dispatchAttempts", info)
        Statistics.ExtractClassValue(_dispatchChanges, "_dispatchChanges", info)
        Statistics.ExtractClassValue(_powerflowSolves, "_powerflowSolves", info)
        Statistics.ExtractClassValue(_powerflowCalls, "_powerflowCalls", info)
        Statistics.ExtractClassValue(_fossilOffTime, "_fossilOffTime", info)
        Statistics.ExtractClassValue(_timeSteps, "_timeSteps", info)
        Statistics.ExtractClassValue(_startUpTime, "_startUpTime", info)

        ' The overload durations and the powerflow precision are value types and are read with
        ' the struct helper. The statistic objects and the dictionary use the class helper.
        Statistics.ExtractStructValue(AverageAssetOverloadDuration, "_avgOverloadDur", info)
        Statistics.ExtractStructValue(MaximumAssetOverloadDuration, "_maxOverloadDur", info)

        Statistics.ExtractClassValue(_spinningReserve, "_spinningReserve", info)
        Statistics.ExtractClassValue(_losses, "_losses", info)
        Statistics.ExtractClassValue(_pfSolveReturns, "_pfSolveReturns", info)
        Statistics.ExtractClassValue(SpinReserveHistogram, "_spinningReserveHist", info)

        Statistics.ExtractStructValue(PowerflowPrecision, "_powerflowPrecision", info)
    End Sub

#End Region 'Serialization

#End Region ' Methods

#Region " Properties "

    ''' <summary>
    ''' Every statistic starts as a zeroed object, so a fresh instance reports zeros rather than
    ''' Nothing. Visual Basic runs these initializers after MyBase.New and before each
    ''' constructor body.
    ''' </summary>
    Private _dispatchAttempts As New Mean(0, 0)
    Private _dispatchChanges As New Mean(0, 0)
    Private _powerflowSolves As New Mean(0, 0)
    Private _powerflowCalls As New Mean(0, 0)

    Private _fossilOffTime As New MinMaxSumVariance(0, 0, 0, 0, 0, 0)
    Private _timeSteps As New MinMaxMeanStat(0, 0, 0, 0)
    Private _startUpTime As New MinMaxMeanStat(0, 0, 0, 0)

    ''' <summary>
    ''' The spinning reserve and loss statistics are weighted. Their reported standard
    ''' deviations are the weighted ones.
    ''' </summary>
    Private _spinningReserve As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)

    ''' <summary>
    ''' Gets or sets the average asset overload duration.
    ''' </summary>
    Public Property AverageAssetOverloadDuration() As Double = 0

    ''' <summary>
    ''' Gets or sets the max asset overload duration.
    ''' </summary>
    Public Property MaximumAssetOverloadDuration() As Double = 0

    ''' <summary>
    ''' Gets a histogram stat used to compute spin reserve values.
    ''' </summary>
    Public Property SpinReserveHistogram As HistogramStat = New HistogramStat

    Private _losses As New MinMaxWMeanMoment(0, 0, 0, 0, 0, 0, 0, 0)

    ''' <summary>
    ''' ReadOnly fixes the dictionary reference, so counts change only through
    ''' SetPowerflowSolverReturnCodeCount. The capacity of 6 is only an initial size.
    ''' </summary>
    Private ReadOnly _pfSolveReturns As New Dictionary(Of IpoptReturnCodes, UInteger)(6)

#Region " Powerflow Properties "

    ''' <summary>
    ''' When never set, this holds the enum's zero value, and that value is what is copied,
    ''' serialized and shown as Solving Precision.
    ''' </summary>
    Public Property PowerflowPrecision As PRMSettings.PowerflowPrecisionEnum

#End Region ' Powerflow Properties
    ''' <summary>
    ''' Adds one colored percentage row for retCode, but only when that code was recorded, and
    ''' marks it in used so the catch-all loop skips it. When the code is absent, nothing is
    ''' added and used is left unchanged.
    ''' </summary>
    Private Shared Sub AddReturnCodeEntry(ByVal retCode As IpoptReturnCodes, _
                                    ByVal pfCodes As IReadOnlyDictionary(Of IpoptReturnCodes, UInteger), _
                                    ByVal nRetCodes As UInteger, ByVal pfSub As PropertyEntry, ByVal used As HashSet(Of IpoptReturnCodes), _
                                    ByVal c As Color, Optional desc As String = "")
        Dim val As UInteger

        If pfCodes.TryGetValue(retCode, val) Then
            pfSub.AddSubProperty(Util.UtilFuncs.GetEnumDisplayValue(retCode, "Name"), _
                                 CType(val, Double) / CType(nRetCodes, Double), "", _
                                    desc, _
                                 New PropertyStyle(PropertyEntry.PCT2_STYLE, c))
            used.Add(retCode)
        End If
    End Sub

#End Region ' Properties

End Class

#End Region ' GridStatistics Class
