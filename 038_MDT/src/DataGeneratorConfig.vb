' Holds the parameters that DataGenerator reads to shape a series: step count, constant shift,
' yearly and daily sinusoid settings, noise settings, and caps for solar and for wind or hydro.
' Each property setter stores a new value and raises PropertyChanged through PropertyChangedBase
' only when it differs from the stored one. Instances come only from the shared GetDefault
' functions, which start from the private constructor's NaN values and then set one type's fields.
' Every default leaves TimeSteps at 0, so ApplyTimeProperties, or a direct TimeSteps assignment,
' is needed before generating. ApplyTimeProperties derives TimeSteps, YearlyPeriod, DailyPeriods
' and Period from a load container's interval and period.
Imports Common.Util
Imports Common.Time

Public Class DataGeneratorConfig
    Inherits PropertyChangedBase

    ''' <summary>
    ''' NONE is only the constructor's starting value; DataGenerator throws on it.
    ''' </summary>
    Public Enum DataGeneratorConfigurationType
        NONE
        SOLAR
        WIND
        HYDRO
        BUILDINGLOAD
        THERMAL
    End Enum

    Private _timeSteps As Integer
    'this is the shift that sits for the entire generation
    Private _shift As Double 'y = sin(x + phase) + shift

    ''' <summary>
    ''' YearlyPeriod and DailyPeriods count full cycles across the whole series, since the generator
    ''' divides them by TimeSteps; phases are in degrees.
    ''' </summary>
    Private _yearlyPer, _yearlyAmp, _yearlyPhase As Double 'years
    Private _dailyPer, _dailyAmp, _dailyPhase As Double
    ''' <summary>
    ''' Caps solar output and is also the divisor that scales solar values in ConvertToPercentage.
    ''' </summary>
    Private _dailyMaxCutoff As Double

    Private _mean, _stdDev As Double 'noise

    'there is no negative wind power
    Private _maxRatePow As Double

    ''' <summary>
    ''' Starts as a default TimeAccumulation until ApplyTimeProperties assigns a copy of the
    ''' container's period.
    ''' </summary>
    Private _period As New TimeAccumulation()

    ''' <summary>
    ''' An auto-property, so changing it raises no PropertyChanged, unlike every other property
    ''' here.
    ''' </summary>
    Public Property ConfigurationType As DataGeneratorConfigurationType

    Public Property TimeSteps As Integer
        Get
            Return _timeSteps
        End Get
        Set(value As Integer)
            ' Integer comparison, so setting the same count raises nothing. The Double setters
            ' below behave differently for NaN: NaN <> NaN is True, so assigning NaN raises the
            ' event every time.
            If _timeSteps <> value Then
                _timeSteps = value
                RaisePropertyChanged("TimeSteps")
            End If
        End Set
    End Property

    Public Property OverallShift As Double
        Get
            Return _shift
        End Get
        Set(value As Double)
            If _shift <> value Then
                _shift = value
                RaisePropertyChanged("OverallShift")
            End If
        End Set
    End Property

    Public Property YearlyPeriod As Double
        Get
            Return _yearlyPer
        End Get
        Set(value As Double)
            If _yearlyPer <> value Then
                _yearlyPer = value
                RaisePropertyChanged("YearlyPeriod")
            End If
        End Set
    End Property

    Public Property YearlyAmplitude As Double
        Get
            Return _yearlyAmp
        End Get
        Set(value As Double)
            If _yearlyAmp <> value Then
                _yearlyAmp = value
                RaisePropertyChanged("YearlyAmplitude")
            End If
        End Set
    End Property

    Public Property YearlyPhase As Double
        Get
            Return _yearlyPhase
        End Get
        Set(value As Double)
            If _yearlyPhase <> value Then
                _yearlyPhase = value
                RaisePropertyChanged("YearlyPhase")
            End If
        End Set
    End Property

    Public Property DailyPeriods As Double
        Get
            Return _dailyPer
        End Get
        Set(value As Double)
            If _dailyPer <> value Then
                _dailyPer = value
                RaisePropertyChanged("DailyPeriods")
            End If
        End Set
    End Property

    Public Property DailyAmplitude As Double
        Get
            Return _dailyAmp
        End Get
        Set(value As Double)
            If _dailyAmp <> value Then
                _dailyAmp = value
                RaisePropertyChanged("DailyAmplitude")
            End If
        End Set
    End Property

    Public Property DailyPhase As Double
        Get
            Return _dailyPhase
        End Get
        Set(value As Double)
            If _dailyPhase <> value Then
                _dailyPhase = value
                RaisePropertyChanged("DailyPhase")
            End If
        End Set
    End Property

    Public Property DailyMaxCutOff As Double
        Get
            Return _dailyMaxCutoff
        End Get
        Set(value As Double)
            If _dailyMaxCutoff <> value Then
                _dailyMaxCutoff = value
                RaisePropertyChanged("DailyMaxCutOff")
            End If
        End Set
    End Property

    Public Property NoiseMean As Double
        Get
            Return _mean
        End Get
        Set(value As Double)
            If _mean <> value Then
                _mean = value
                RaisePropertyChanged("NoiseMean")
            End If
        End Set
    End Property

    Public Property NoiseStdDev As Double
        Get
            Return _stdDev
        End Get
        Set(value As Double)
            If _stdDev <> value Then
                _stdDev = value
                RaisePropertyChanged("NoiseStdDev")
            End If
        End Set
    End Property

    Public Property MaxRatedPower As Double
        Get
            Return _maxRatePow
        End Get
        Set(value As Double)
            If _maxRatePow <> value Then
                _maxRatePow = value
                RaisePropertyChanged("MaxRatedPower")
            End If
        End Set
    End Property

    Public Property Period As TimeAccumulation
        Get
            Return _period
        End Get
        Set(value As TimeAccumulation)
            ' Relies on TimeAccumulation's own = operator, so what counts as a change is defined
            ' by that type.
            If Not (_period = value) Then
                _period = value
                RaisePropertyChanged("Period")
            End If
        End Set
    End Property

    ''' <summary>
    ''' In the arithmetic below, Interval is the span to cover and Period is the length of one step:
    ''' for hourly periods, 24 / period gives steps per day. When the interval is shorter than one
    ''' period, nothing is changed.
    ''' </summary>
    Public Sub ApplyTimeProperties(ByVal fromCont As ILoadContainer)
        Dim intervalUnits As TimeAccumulation.Units = fromCont.IntervalUnits
        Dim periodUnits As TimeAccumulation.Units = fromCont.PeriodUnits
        Dim interval As Integer = fromCont.Interval
        Dim period As Integer = fromCont.Period

        Dim inter As New TimeAccumulation(interval, intervalUnits)
        Dim pd As New TimeAccumulation(period, periodUnits)

        ' Period receives a separate copy passed through ResetToMaxUnits, so pd keeps its original
        ' units for the step math.
        Dim periodCopy As New TimeAccumulation(pd)
        periodCopy.ResetToMaxUnits()

        If inter < pd Then
            'nothing is applied
        Else
            ' This is the starting count: interval over period in milliseconds, rounded by CInt.
            ' For Days, and for any unit not listed below, this value is kept.
            Dim stepsPerYear As Integer = CInt(inter.InMilliseconds / pd.InMilliseconds)
            YearlyPeriod = inter.InYears
            DailyPeriods = inter.InDays
            Me.Period = periodCopy

            ' Sub-day units replace the count with a one-year figure using floating division: 1
            ' hour gives 365*24 = 8760, 15 minutes gives 365*96 = 35040, and 7 hours gives
            ' 365*3.43, which CInt makes 1251.
            Select Case periodUnits
                Case TimeAccumulation.Units.Days
                Case TimeAccumulation.Units.Hours
                    stepsPerYear = CInt(365 * (24 / period))
                Case TimeAccumulation.Units.Minutes
                    stepsPerYear = CInt(365 * (1440 / period))
                Case TimeAccumulation.Units.Seconds
                    stepsPerYear = CInt(365 * (86400.0 / period))
            End Select

            ' Multiplies a sub-day one-year count by YearlyPeriod: hourly steps with YearlyPeriod 2
            ' give 17520. CInt rounds halves to even.
            If YearlyPeriod <> 1 AndAlso (periodUnits = TimeAccumulation.Units.Hours OrElse
                    periodUnits = TimeAccumulation.Units.Minutes OrElse
                    periodUnits = TimeAccumulation.Units.Seconds) Then
                stepsPerYear = CInt(stepsPerYear * YearlyPeriod)
            End If

            TimeSteps = stepsPerYear
        End If
    End Sub

    ''' <summary>
    ''' Wind default: 365 daily cycles per yearly cycle, and daily phase 90 so the daily sine starts
    ''' at its peak. Noise deviation is 0.1 and the cap is 1.0. DailyMaxCutOff stays NaN because the
    ''' wind routine does not read it.
    ''' </summary>
    Public Shared Function GetDefaultWindConfiguration() As DataGeneratorConfig
        Return New DataGeneratorConfig() With {.TimeSteps = 0, .OverallShift = 0,
            .YearlyPeriod = 1, .YearlyAmplitude = 0.05, .YearlyPhase = 0,
            .DailyPeriods = 365, .DailyAmplitude = 0.2, .DailyPhase = 90,
            .NoiseMean = 0, .NoiseStdDev = 0.1, .MaxRatedPower = 1.0, .ConfigurationType = DataGeneratorConfigurationType.WIND}
    End Function

    'hydro is tidal, that's why it's periodic and not stochastic
    Public Shared Function GetDefaultHydroConfiguration() As DataGeneratorConfig
        ' Same as the wind default except for yearly phase -30 and daily phase 0, so the daily
        ' term starts at its mid value rather than its peak.
        Return New DataGeneratorConfig() With {.TimeSteps = 0, .OverallShift = 0,
            .YearlyPeriod = 1, .YearlyAmplitude = 0.05, .YearlyPhase = -30,
            .DailyPeriods = 365, .DailyAmplitude = 0.2, .DailyPhase = 0,
            .NoiseMean = 0, .NoiseStdDev = 0.1, .MaxRatedPower = 1.0, .ConfigurationType = DataGeneratorConfigurationType.HYDRO}
    End Function

    ''' <summary>
    ''' Values centre on 100 with ±5 yearly and daily swings and a noise deviation of 0.5.
    ''' MaxRatedPower stays 0 and DailyMaxCutOff stays NaN; load generation reads neither.
    ''' </summary>
    Public Shared Function GetDefaultBuildLoadConfiguration() As DataGeneratorConfig
        Return New DataGeneratorConfig() With {.TimeSteps = 0,
            .OverallShift = 100, .YearlyPeriod = 1, .YearlyAmplitude = 5,
            .YearlyPhase = -109, .DailyPeriods = 365, .DailyAmplitude = 5,
            .DailyPhase = -90, .NoiseMean = 0, .NoiseStdDev = 0.5, .ConfigurationType = DataGeneratorConfigurationType.BUILDINGLOAD}
    End Function

    ''' <summary>
    ''' DailyMaxCutOff 1.0 is both the clamp and the divisor, so scaled output stays within 0..1.
    ''' The noise deviation of 0.4 applies only to daylight steps.
    ''' </summary>
    Public Shared Function GetDefaultSolarConfiguration() As DataGeneratorConfig
        Return New DataGeneratorConfig() With {.TimeSteps = 0,
            .OverallShift = 0, .YearlyPeriod = 1, .YearlyAmplitude = 0.1,
            .YearlyPhase = -90, .DailyPeriods = 365, .DailyAmplitude = 0.8,
            .DailyPhase = -90, .NoiseMean = 0, .NoiseStdDev = 0.4, .MaxRatedPower = 1.0, .DailyMaxCutOff = 1.0, .ConfigurationType = DataGeneratorConfigurationType.SOLAR}
    End Function

    ''' <summary>
    ''' Identical to the building-load default except for ConfigurationType.
    ''' </summary>
    Public Shared Function GetDefaultThermalLoadConfiguration() As DataGeneratorConfig
        Return New DataGeneratorConfig() With {.TimeSteps = 0,
            .OverallShift = 100, .YearlyPeriod = 1, .YearlyAmplitude = 5,
            .YearlyPhase = -109, .DailyPeriods = 365, .DailyAmplitude = 5,
            .DailyPhase = -90, .NoiseMean = 0, .NoiseStdDev = 0.5, .ConfigurationType = DataGeneratorConfigurationType.THERMAL}
    End Function

    ''' <summary>
    ''' Private, so only the factory functions above create instances. TimeSteps = 0 raises no event
    ''' because the field is already 0. Each NaN assignment does raise one, because 0 &lt;&gt; NaN,
    ''' and any field a default leaves unset stays NaN.
    ''' </summary>
    Private Sub New()
        TimeSteps = 0
        OverallShift = Double.NaN
        YearlyPeriod = Double.NaN
        YearlyAmplitude = Double.NaN
        YearlyPhase = Double.NaN
        DailyPeriods = Double.NaN
        DailyAmplitude = Double.NaN
        DailyPhase = Double.NaN
        DailyMaxCutOff = Double.NaN
        NoiseMean = Double.NaN
        NoiseStdDev = Double.NaN
        ConfigurationType = DataGeneratorConfigurationType.NONE
    End Sub

End Class
