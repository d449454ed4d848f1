' Produces one synthetic time series per call from a DataGeneratorConfig. Each series is built
' from a yearly sinusoid, a daily sinusoid, a constant shift and optional Gaussian noise.
' GenerateYear hands the config to Generate, which picks a shaping routine by ConfigurationType;
' hydro reuses the wind routine and thermal reuses the building-load routine. Solar, wind and
' hydro results are then divided by their cap in ConvertToPercentage, while load series stay in
' their own units. Each routine that has noise sets the mean and deviation of one shared normal
' distribution before sampling from it.
Imports Common
Imports Common.Random
Imports Common.Distributions
Imports Common.Util

Public Class DataGenerator

    Public Enum Season
        Summer
        Winter
    End Enum

    Private Const TPO2 As Double = 3 * Math.PI / 2
    Private Const TWOPI As Double = 2 * Math.PI
    Private Const PID180 As Double = Math.PI / 180

    Private Shared ReadOnly RNG As DotNetRandom = New DotNetRandom()
    ''' <summary>
    ''' Shared by all instances and calls, so the Mean and StandardDeviation written by one
    ''' generator stay in place until the next generator with noise overwrites them.
    ''' </summary>
    Private Shared ReadOnly UDist As Normal = New Normal()

    ''' <summary>
    ''' Returns an array of TimeSteps values, so a TimeSteps of 0 gives an empty array because the
    ''' loops never run.
    ''' </summary>
    Public Function GenerateYear(ByVal config As DataGeneratorConfig) As Double()
        Dim radiances = Generate(config)

        Return radiances
    End Function

    Private Function Generate(ByVal config As DataGeneratorConfig) As Double()
        ' NONE, or any value outside the five handled cases, reaches the ArgumentException.
        Select Case config.ConfigurationType
            Case DataGeneratorConfig.DataGeneratorConfigurationType.BUILDINGLOAD
                Return GenerateBuildingLoad(config)
            Case DataGeneratorConfig.DataGeneratorConfigurationType.SOLAR
                Dim radiances = GenerateSolar(config)
                ConvertToPercentage(radiances, config.DailyMaxCutOff)
                Return radiances
            Case DataGeneratorConfig.DataGeneratorConfigurationType.WIND
                Dim radiances = GenerateWind(config)
                ConvertToPercentage(radiances, config.MaxRatedPower)
                Return radiances
            Case DataGeneratorConfig.DataGeneratorConfigurationType.HYDRO
                Dim radiances = GenerateHydro(config)
                ConvertToPercentage(radiances, config.MaxRatedPower)
                Return radiances
            Case DataGeneratorConfig.DataGeneratorConfigurationType.THERMAL
                Return GenerateThermalLoad(config)
            Case Else
                Throw New ArgumentException("A configuration type of Building Load, Solar, Wind, Thermal, or Hydro must be selected")
        End Select

    End Function

    ''' <summary>
    ''' Solar output is the yearly plus daily terms only while the daily sine is positive; otherwise
    ''' combo is zero, which models night. With DailyPeriods 365 over 8760 steps, dailyOmega gives
    ''' one daily cycle per 24 steps. A DailyPhase of -90 turns the sine into minus cosine, so
    ''' output is positive only at steps 7 to 17 of each 24-step cycle.
    ''' </summary>
    Private Function GenerateSolar(ByVal config As DataGeneratorConfig) As Double()
        Dim generatedData(config.TimeSteps - 1) As Double
        'omega = 2*pi*freq
        'frequency for yearly changes
        Dim yearlyOmega As Double = config.YearlyPeriod / config.TimeSteps * TWOPI

        'variables for daily numbers
        'eqn: amp * sin(omega * t + phase)
        'omega = 2 * pi/period
        Dim dailyOmega As Double = config.DailyPeriods / config.TimeSteps * TWOPI

        'must convert from degrees to radians
        Dim yearlyPhase As Double = config.YearlyPhase * PID180
        Dim dailyPhase As Double = config.DailyPhase * PID180

        Dim hasDaily As Boolean = config.DailyAmplitude <> 0.0
        Dim hasYearly As Boolean = config.YearlyAmplitude <> 0.0

        ' Noise is on if either the mean or the deviation is nonzero; when both are zero, no
        ' sample is drawn at all.
        Dim hasNoise As Boolean = config.NoiseStdDev <> 0.0 OrElse config.NoiseMean <> 0.0
        If hasNoise Then
            UDist.Mean = config.NoiseMean
            UDist.StandardDeviation = config.NoiseStdDev
        End If

        Dim yearlyRounded, dailyRounded, noise As Double
        ' i starts at 1, so the first sample is taken one step past phase zero and stored at index
        ' i-1.
        For i As Integer = 1 To config.TimeSteps
            yearlyRounded = 0.0
            If hasYearly Then
                yearlyRounded = config.YearlyAmplitude * Math.Sin(yearlyOmega * i + yearlyPhase)
            End If

            dailyRounded = 0.0
            If hasDaily Then
                dailyRounded = config.DailyAmplitude * Math.Sin(dailyOmega * i + dailyPhase)
            End If

            'daylight
            noise = 0.0
            If hasNoise Then
                ' Noise is drawn only in daylight, so night steps carry no randomness.
                noise = If(dailyRounded > 0, UDist.NextRandom(RNG), 0.0)
            End If

            Dim combo As Double = If(dailyRounded > 0, yearlyRounded + dailyRounded, 0.0)

            ' Night steps still add OverallShift, so a positive shift lifts nights above zero. The
            ' sum is then clamped to 0..DailyMaxCutOff and rounded to 2 places before any scaling.
            Dim pre As Double = Math.Max(0.0, combo + config.OverallShift + noise)
            generatedData(i - 1) = Math.Round(Math.Min(config.DailyMaxCutOff, pre), 2)
        Next

        Return generatedData
    End Function

    ''' <summary>
    ''' Unlike solar, wind has no night gating and draws noise at every step. With a daily amplitude
    ''' of 0.2, the lifted daily term spans 0.2 to 0.6 and the yearly term adds up to ±0.05. The sum
    ''' is clamped to 0..MaxRatedPower.
    ''' </summary>
    Private Function GenerateWind(ByVal config As DataGeneratorConfig) As Double()
        Dim generatedData(config.TimeSteps - 1) As Double

        'omega = 2*pi*freq
        'frequency for yearly changes
        Dim yearlyOmega As Double = config.YearlyPeriod / config.TimeSteps * TWOPI

        'variables for daily numbers
        'eqn: Sin(omega * t + phase)
        'omega = 2 * pi/period
        Dim dailyOmega As Double = config.DailyPeriods / config.TimeSteps * TWOPI

        'must convert from degrees to radians
        Dim yearlyPhase As Double = config.YearlyPhase * PID180
        Dim dailyPhase As Double = config.DailyPhase * PID180
        Dim hasDaily As Boolean = config.DailyAmplitude <> 0.0
        Dim hasYearly As Boolean = config.YearlyAmplitude <> 0.0

        Dim hasNoise As Boolean = config.NoiseStdDev <> 0.0 OrElse config.NoiseMean <> 0.0
        If hasNoise Then
            UDist.Mean = config.NoiseMean
            UDist.StandardDeviation = config.NoiseStdDev
        End If

        Dim yearlyRounded, dailyRounded As Double
        For i As Integer = 1 To config.TimeSteps
            yearlyRounded = 0.0
            If hasYearly Then
                yearlyRounded = config.YearlyAmplitude * Math.Sin(yearlyOmega * i + yearlyPhase)
            End If

            dailyRounded = 0.0
            If hasDaily Then
                ' 2*dailyAmp so that the daily term is never negative
                dailyRounded = config.DailyAmplitude * Math.Sin(dailyOmega * i + dailyPhase) + (2 * config.DailyAmplitude)
            End If

            Dim noise As Double
            If hasNoise Then
                noise = UDist.NextRandom(RNG)
            Else
                noise = 0.0
            End If
            Dim preRounded As Double = yearlyRounded + dailyRounded + config.OverallShift + noise

            ' Sums outside the range snap to the bound without rounding; only in-range values are
            ' rounded, to 4 places.
            If preRounded < 0.0 Then
                generatedData(i - 1) = 0.0
            ElseIf preRounded > config.MaxRatedPower Then
                generatedData(i - 1) = config.MaxRatedPower
            Else
                generatedData(i - 1) = Math.Max(Math.Round(preRounded, 4), 0)
            End If
        Next

        Return generatedData
    End Function

    ''' <summary>
    ''' Hydro uses the wind shape unchanged; only its default config differs.
    ''' </summary>
    Private Function GenerateHydro(ByVal config As DataGeneratorConfig) As Double()
        Return GenerateWind(config)
    End Function

    ''' <summary>
    ''' Load has no day/night gating and no upper cap: the sum is rounded to 2 places and floored at
    ''' 0. With shift 100 and both amplitudes 5, values sit between 90 and 110 before noise is
    ''' added.
    ''' </summary>
    Private Function GenerateBuildingLoad(ByVal config As DataGeneratorConfig) As Double()
        Dim generatedData(config.TimeSteps - 1) As Double

        'omega = 2*pi*freq
        'frequency for yearly changes
        Dim yearlyOmega As Double = config.YearlyPeriod / config.TimeSteps * TWOPI

        'variables for daily numbers
        'eqn: amp * sin(omega * t + phase)
        'omega = 2 * pi/period
        Dim dailyOmega As Double = config.DailyPeriods / config.TimeSteps * TWOPI

        'must convert from degrees to radians
        Dim yearlyPhase As Double = config.YearlyPhase * PID180
        Dim dailyPhase As Double = config.DailyPhase * PID180
        Dim hasNoise As Boolean = config.NoiseStdDev <> 0.0 OrElse config.NoiseMean <> 0.0
        If hasNoise Then
            UDist.Mean = config.NoiseMean
            UDist.StandardDeviation = config.NoiseStdDev
        End If

        Dim hasDaily As Boolean = config.DailyAmplitude <> 0.0
        Dim hasYearly As Boolean = config.YearlyAmplitude <> 0.0

        Dim yearlyRounded, dailyRounded As Double
        For i As Integer = 1 To config.TimeSteps
            yearlyRounded = 0.0
            If hasYearly Then
                yearlyRounded = config.YearlyAmplitude * Math.Sin(yearlyOmega * i + yearlyPhase)
            End If

            dailyRounded = 0.0
            If hasDaily Then
                dailyRounded = config.DailyAmplitude * Math.Sin(dailyOmega * i + dailyPhase)
            End If

            Dim noise As Double
            If hasNoise Then
                noise = UDist.NextRandom(RNG)
            Else
                noise = 0.0
            End If

            Dim pre As Double = yearlyRounded + dailyRounded + config.OverallShift + noise

            generatedData(i - 1) = Math.Max(Math.Round(pre, 2), 0)
        Next

        Return generatedData
    End Function

    ''' <summary>
    ''' Thermal load shares the building-load shape exactly.
    ''' </summary>
    Private Function GenerateThermalLoad(ByVal config As DataGeneratorConfig) As Double()
        Return GenerateBuildingLoad(config)
    End Function

    ''' <summary>
    ''' Multiplying by 100 and then by 0.01 cancels, so each value becomes data/upperBound rounded
    ''' to 3 places, a fraction of the cap: 0.45 with a cap of 0.9 becomes 0.5. The array is changed
    ''' in place. A zero cap produces infinities or NaN instead of an exception.
    ''' </summary>
    Private Sub ConvertToPercentage(ByVal data() As Double, ByVal upperBound As Double)
        For i As Integer = 0 To data.Length - 1
            data(i) = Math.Round(data(i) * 100.0 / upperBound * 0.01, 3)
        Next
    End Sub

End Class
