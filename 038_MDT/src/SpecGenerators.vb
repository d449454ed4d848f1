Imports System.Numerics
Imports [Common]
Imports [Common].Exceptions
Imports [Common].Identified
Imports [Common].Util
Imports [Common].Undoing
Imports [Common].Logging
Imports [TMO]

''' <summary>
''' BatterySpecGenerator is capable of generating a set of battery specifications given article information.
''' </summary>
''' <remarks></remarks>
Public Class BatterySpecGenerator
    Inherits SpecificationGenerator

    ''' <summary>
    ''' With KWH, energy capacity values are used as given. With Hours, each value is multiplied
    ''' by the charge rate during generation.
    ''' </summary>
    Public Enum EngCapUnitsEnum
        KWH
        Hours
    End Enum

#Region "State Variables"

    ''' <summary>
    ''' This is Complex zero until it is set.
    ''' </summary>
    Private _voltage As Complex 'nominal voltage

    ''' <summary>
    ''' The defaults give ten charge rates: 100, 200, up to 1000.
    ''' </summary>
    Private _lowChrgRate As Double = 100
    Private _highChrgRate As Double = 1000 'charge rate is symmetric for (dis)charge.
    Private _chrgRateInc As Double = 100 'charge rate is symmetric for (dis)charge.

    ''' <summary>
    ''' Equal defaults give a single energy value of 1, which in Hours mode makes each capacity
    ''' equal to its charge rate.
    ''' </summary>
    Private _lowEngCap As Double = 1.0
    Private _highEngCap As Double = 1.0
    Private _engCapInc As Double = 1.0
    Private _energyUnits As EngCapUnitsEnum = EngCapUnitsEnum.Hours

    Private _costEngMult As Double = 100.0
    Private _opCostEngMult As Double = 100.0
    Private _weightEngMult As Double = 300.0
    Private _volEngMult As Double = 200.0

    ''' <summary>
    ''' These values are copied unchanged into every generated spec.
    ''' </summary>
    Private _minSOC As Double = 0.1
    Private _maxSOC As Double = 0.9
    Private _desSOC As Double = 0.6

    ''' <summary>
    ''' The charge efficiencies of the battery.
    ''' </summary>
    Private ReadOnly _chrgEffs As Double() = {0.916515, 0.916515, 0.916515, 0.916515, 0.916515}

    ''' <summary>
    ''' The (dis)charge efficiencies of the battery.
    ''' </summary>
    Private ReadOnly _dischrgEffs As Double() = {0.916515, 0.916515, 0.916515, 0.916515, 0.916515}

#End Region

#Region "Voltage Properties"

    ''' <summary>
    ''' Tells whether or not the energy units of this generator are defined in KWH
    ''' or not.
    ''' </summary>
    Public Property EnergyDefinedInKWH As Boolean
        Get
            ' Only two units exist, so this property and EnergyDefinedInHours are always
            ' complements. Setting either one to False selects the other unit.
            Return Me.EnergyUnits = EngCapUnitsEnum.KWH
        End Get
        Set(value As Boolean)
            Me.EnergyUnits = If(value, EngCapUnitsEnum.KWH, EngCapUnitsEnum.Hours)
        End Set
    End Property

    ''' <summary>
    ''' Tells whether or not the energy units of this generator are defined in Hours
    ''' or not.
    ''' </summary>
    Public Property EnergyDefinedInHours As Boolean
        Get
            Return Me.EnergyUnits = EngCapUnitsEnum.Hours
        End Get
        Set(value As Boolean)
            Me.EnergyUnits = If(value, EngCapUnitsEnum.Hours, EngCapUnitsEnum.KWH)
        End Set
    End Property

    ''' <summary>
    ''' Tells whether energy capacity is defined in Hours or KWH.
    ''' </summary>
    Public Property EnergyUnits As EngCapUnitsEnum
        Get
            Return _energyUnits
        End Get
        Set(value As EngCapUnitsEnum)
            _energyUnits = value
            RaisePropertyChanged(NameOf(EnergyUnits))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the low charge rate
    ''' </summary>
    Public Property LowChargeRate() As Double
        Get
            Return _lowChrgRate
        End Get
        Set(ByVal value As Double)
            _lowChrgRate = value
            RaisePropertyChanged(NameOf(LowChargeRate))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the high charge rate
    ''' </summary>
    Public Property HighChargeRate() As Double
        Get
            Return _highChrgRate
        End Get
        Set(ByVal value As Double)
            _highChrgRate = value
            RaisePropertyChanged(NameOf(HighChargeRate))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the charge rate increment
    ''' </summary>
    Public Property ChargeRateIncrement() As Double
        Get
            Return _chrgRateInc
        End Get
        Set(ByVal value As Double)
            _chrgRateInc = value
            RaisePropertyChanged(NameOf(ChargeRateIncrement))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the low Energy Capacity Value.  This value depends on the current <see cref="EnergyUnits"/>.
    ''' </summary>
    Public Property LowEnergyCapacity() As Double
        Get
            Return _lowEngCap
        End Get
        Set(ByVal value As Double)
            _lowEngCap = value
            RaisePropertyChanged(NameOf(LowEnergyCapacity))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the high Energy Capacity Value.  This value depends on the current <see cref="EnergyUnits"/>.
    ''' </summary>
    Public Property HighEnergyCapacity() As Double
        Get
            Return _highEngCap
        End Get
        Set(ByVal value As Double)
            _highEngCap = value
            RaisePropertyChanged(NameOf(HighEnergyCapacity))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Energy Capacity Increment
    ''' </summary>
    Public Property EnergyCapacityIncrement() As Double
        Get
            Return _engCapInc
        End Get
        Set(ByVal value As Double)
            _engCapInc = value
            RaisePropertyChanged(NameOf(EnergyCapacityIncrement))
        End Set
    End Property

#End Region

#Region "Cost Multipliers"

    Public Property EnergyCostMultiplier() As Double
        Get
            Return _costEngMult
        End Get
        Set(ByVal value As Double)
            _costEngMult = value
            RaisePropertyChanged(NameOf(EnergyCostMultiplier))
        End Set
    End Property

    Public Property EnergyOperationalCostMultiplier() As Double
        Get
            Return _opCostEngMult
        End Get
        Set(ByVal value As Double)
            _opCostEngMult = value
            RaisePropertyChanged(NameOf(EnergyOperationalCostMultiplier))
        End Set
    End Property

    Public Property EnergyWeightMultiplier() As Double
        Get
            Return _weightEngMult
        End Get
        Set(ByVal value As Double)
            _weightEngMult = value
            RaisePropertyChanged(NameOf(EnergyWeightMultiplier))
        End Set
    End Property

    Public Property EnergyVolumeMultiplier() As Double
        Get
            Return _volEngMult
        End Get
        Set(ByVal value As Double)
            _volEngMult = value
            RaisePropertyChanged(NameOf(EnergyVolumeMultiplier))
        End Set
    End Property

#End Region

#Region "Charge and Discharge Eff"

    ''' <summary>
    ''' Gets or sets the charge efficiency at the given index.
    ''' </summary>
    Default Public Property ChargeEfficiency(ByVal index As Integer) As Double
        Get
            ' The index must be 0 to 4, since the array holds five entries; any other index
            ' raises IndexOutOfRangeException.
            Return _chrgEffs(index)
        End Get
        Set(ByVal value As Double)
            _chrgEffs(index) = value
            ' The change notice names ChargeEfficiency without the index, so listeners cannot
            ' tell which entry changed.
            RaisePropertyChanged("ChargeEfficiency")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the discharge efficiency at the given index.
    ''' </summary>
    Public Property DischargeEfficiency(ByVal index As Integer) As Double
        Get
            Return _dischrgEffs(index)
        End Get
        Set(ByVal value As Double)
            _dischrgEffs(index) = value
            RaisePropertyChanged(NameOf(DischargeEfficiency))
        End Set
    End Property

#End Region

#Region "Pattern Elements"

    Public Overrides Function DecodeNamePattern(name As String, forSpec As Specification) As String

        Dim basic As String = MyBase.DecodeNamePattern(name, forSpec)

        Dim bSpec As BatterySpec = TryCast(forSpec, BatterySpec)
        ' <Power> becomes the max charge rate and <Energy> becomes the energy capacity; these
        ' are the two tokens that LoadNamePatternElements adds.
        Dim basic2 As String = basic.Replace("<Power>", bSpec.MaxChargeRate.ToString()).Replace("<Energy>", bSpec.EnergyCapacity.ToString())

        Return GenerateTempName(basic2, 1, Driver.INSTANCE.BatterySpecifications, True, False)

    End Function

#End Region

#Region "Built-In Property Generation"

    Public Overrides Function MakeCostValue(forSpec As Specification) As Decimal

        Dim baseC As Decimal
        Dim pSpec As BatterySpec = TryCast(forSpec, BatterySpec)
        If pSpec Is Nothing Then Return baseC
        ' A non-battery spec returns 0. For the energy term alone, the default multiplier
        ' gives 100 × 1000 kWh, adding 100000 to the cost.
        baseC = BaseCost + CostMultiplier * pSpec.MaxChargeRate + EnergyCostMultiplier * pSpec.EnergyCapacity
        Return baseC
    End Function

    Public Overrides Function MakeOperationalCostValue(forSpec As Specification) As Decimal
        Dim baseC As Decimal
        Dim pSpec As BatterySpec = TryCast(forSpec, BatterySpec)
        If pSpec Is Nothing Then Return baseC
        ' The operational cost starts from the same BaseCost as the purchase cost, but uses
        ' its own energy multiplier.
        baseC = BaseCost + OperationalCostMultiplier * pSpec.MaxChargeRate + EnergyOperationalCostMultiplier * pSpec.EnergyCapacity
        Return baseC
    End Function

    Public Overrides Function MakeWeightValue(forSpec As Specification) As Double
        Dim baseC As Double
        Dim pSpec As BatterySpec = TryCast(forSpec, BatterySpec)
        If pSpec Is Nothing Then Return baseC
        ' A non-battery spec gets 0. With the default multiplier of 300, 1000 kWh of capacity
        ' adds 300000 to the weight.
        baseC = BaseWeight + WeightMultiplier * pSpec.MaxChargeRate + EnergyWeightMultiplier * pSpec.EnergyCapacity
        Return baseC
    End Function

    Public Overrides Function MakeVolumeValue(forSpec As Specification) As Double
        Dim baseC As Double
        Dim pSpec As BatterySpec = TryCast(forSpec, BatterySpec)
        If pSpec Is Nothing Then Return baseC
        ' A non-battery spec gets 0. The default energy term adds 200 per unit of capacity.
        baseC = BaseVolume + VolumeMultiplier * pSpec.MaxChargeRate + EnergyVolumeMultiplier * pSpec.EnergyCapacity
        Return baseC
    End Function

#End Region

#Region "Battery Properties"

    ''' <summary>
    ''' Voltage allows the user to specify nominal voltage.
    ''' </summary>
    Public Property Voltage() As Complex
        Get
            Return _voltage
        End Get
        Set(ByVal value As Complex)
            _voltage = value
            RaisePropertyChanged(NameOf(Voltage))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the real part of the voltage
    ''' </summary>
    Public Property RealVoltage As System.Double
        Get
            Return Voltage.Real
        End Get
        Set(value As System.Double)
            ' Setting the real part keeps the current reactive part; ReactiveVoltage keeps the
            ' real part in the same way.
            Voltage = New Complex(value, ReactiveVoltage)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the reactive part of the voltage
    ''' </summary>
    Public Property ReactiveVoltage As System.Double
        Get
            Return Voltage.Imaginary
        End Get
        Set(value As System.Double)
            Voltage = New Complex(RealVoltage, value)
        End Set
    End Property

    ''' <summary>
    ''' Min State of charge gives the minimum allowed charge between 0 and 1.
    ''' </summary>
    Public Property MinimumStateOfCharge() As Double
        Get
            Return _minSOC
        End Get
        Set(ByVal value As Double)
            _minSOC = value
            RaisePropertyChanged(NameOf(MinimumStateOfCharge))
        End Set
    End Property

    ''' <summary>
    ''' Max State of charge gives the maximum allowed charge between 0 and 1.
    ''' </summary>
    Public Property MaximumStateOfCharge() As Double
        Get
            Return _maxSOC
        End Get
        Set(ByVal value As Double)
            _maxSOC = value
            RaisePropertyChanged(NameOf(MaximumStateOfCharge))
        End Set
    End Property

    ''' <summary>
    ''' DesiredStateOfCharge indicates the most desirable state of charge.
    ''' </summary>
    Public Property DesiredStateOfCharge() As Double
        Get
            Return _desSOC
        End Get
        Set(ByVal value As Double)
            _desSOC = value
            RaisePropertyChanged(NameOf(DesiredStateOfCharge))
        End Set
    End Property

    Public Overrides Sub InstallProperties(into As Specification)
        MyBase.InstallProperties(into)
        Dim pSpec As BatterySpec = TryCast(into, BatterySpec)
        If pSpec IsNot Nothing Then
            ' Only BatterySpec targets receive the voltage. Other specifications get just the
            ' base properties.
            pSpec.Voltage = Me.Voltage
        End If
    End Sub

#End Region

    Public Overrides ReadOnly Property SpecificationTypeName As String
        Get
            Return GetTypeName(Of BatterySpec)("Name")
        End Get
    End Property

    Public Overrides Sub Generate()
        MakeBatterySpecs(Of BatterySpec)()
    End Sub

    Public Overrides Sub LoadNamePatternElements(into As List(Of String))
        MyBase.LoadNamePatternElements(into)
        ' These are the tokens that DecodeNamePattern replaces.
        into.AddRange({"<Power>", "<Energy>"})
    End Sub

#Region "Verification"

    Public Overridable Function CheckMinEnergyCapacity(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        'check that min cap is not negative....
        If LowEnergyCapacity < 0 Then
            errLog.AddEntry(LogCategories.Error, "The minimum energy capacity is less than 0.  Negative capacity values may result.")
        End If

        Return errLog

    End Function

    Public Overridable Function CheckMaxEnergyCapacity(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        'check that max cap is not negative....
        If HighEnergyCapacity < 0 Then
            errLog.AddEntry(LogCategories.Error, "The maximum energy capacity is less than 0.  Negative capacity values may result.")
        End If

        Return errLog
    End Function

    Public Overridable Function CheckEnergyCapacityIncrement(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Equal bounds skip the increment check because MakeBatterySpecs then uses a step of
        ' 1.
        If _lowEngCap = _highEngCap Then
            Return errLog
        End If

        'check that inc is non-zero or positive...if not equal min and max
        If EnergyCapacityIncrement <= 0 Then
            errLog.AddEntry(LogCategories.Warning, "The energy capacity increment is less than or equal to 0.  The increment must be a strictly positive number if the low and high are not the same..")
        End If

        Return errLog
    End Function

    Public Overridable Function CheckEnergyCapacityValues(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        'check that min <= max where equality means that they're the same.....

        If LowEnergyCapacity > HighEnergyCapacity Then
            ' With low above high and a positive step, the generation For loop runs zero times
            ' and no specs are made. This case is reported only as a warning.
            errLog.AddEntry(LogCategories.Warning, "The min energy capacity is greater than the max energy capacity.  It must be less or equal and should be strictly less than.")
        End If

        Return errLog
    End Function

    Public Overridable Function CheckMinChargeRate(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        'check that min charge rate is not negative....
        If LowChargeRate < 0 Then
            errLog.AddEntry(LogCategories.Error, "The minimum charge rate is less than 0.  Negative capacity values may result.")
        End If

        Return errLog
    End Function

    Public Overridable Function CheckMaxChargeRate(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        'check that max charge rate is not negative....
        If HighChargeRate < 0 Then
            errLog.AddEntry(LogCategories.Error, "The maximum charge rate is less than 0.  Negative capacity values may result.")
        End If

        Return errLog
    End Function

    Public Overridable Function CheckChargeRateIncrement(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Equal bounds need no usable increment, since generation then forces a step of 1.
        If _lowChrgRate = _highChrgRate Then
            Return errLog
        End If

        'check that inc is non-zero or positive...if not equal min and max
        If ChargeRateIncrement <= 0 Then
            errLog.AddEntry(LogCategories.Warning, "The charge rate increment is less than or equal to 0.  The increment must be a strictly positive number if the low and high are not the same.")
        End If

        Return errLog
    End Function

    Public Overridable Function CheckChargeRateValues(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        'check that min <= max where equality means that they're the same.....

        If LowChargeRate > HighChargeRate Then
            ' As with energy, low above high yields no generated specs.
            errLog.AddEntry(LogCategories.Warning, "The min charge rate is greater than the max charge rate. It must be less or equal and should be strictly less than.")
        End If

        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' Each check adds to the same log and none stops the others, so every problem is
        ' reported in one pass.
        CheckMinEnergyCapacity(errLog)
        CheckMaxEnergyCapacity(errLog)
        CheckEnergyCapacityIncrement(errLog)
        CheckEnergyCapacityValues(errLog)

        CheckMinChargeRate(errLog)
        CheckMaxChargeRate(errLog)
        CheckChargeRateIncrement(errLog)
        CheckChargeRateValues(errLog)

        Return errLog
    End Function

#End Region


#Region "Helper"

    Protected Sub MakeBatterySpecs(Of SpecT As {BatterySpec, New})()

        Dim engL As Double = LowEnergyCapacity
        Dim engH As Double = HighEnergyCapacity
        ' When the low and high energy are equal the step is forced to 1, so the loop runs
        ' once even if the increment is 0 or negative. A zero step would never advance the
        ' loop.
        Dim engI As Double = If(engL = engH, 1.0, EnergyCapacityIncrement)

        Dim chrgL As Double = LowChargeRate
        Dim chrgH As Double = HighChargeRate
        ' The same rule applies to charge rate: equal bounds give exactly one pass whatever
        ' ChargeRateIncrement holds.
        Dim chrgI As Double = If(chrgL = chrgH, 1.0, ChargeRateIncrement)
        If engI = 0 OrElse chrgI = 0 Then Return

        ' Every spec generated below is installed into this one pack, which is labelled with
        ' the NamePattern.
        Dim pack As New UndoPack("Generate Battery Specifications (" & NamePattern & ").", ICompoundUndoable.BehaviorType.Sequential)

        ' The outer loop runs over charge rates and the inner loop over energy capacities, so
        ' one spec is made per pair. The defaults (rates 100 to 1000 step 100, energy 1 to 1)
        ' give 10 specs. Each end is widened by a hundred-millionth of a step, so the drift
        ' described below cannot drop the last value (0.1 to 0.3 step 0.1 gives three).
        For it As Double = chrgL To chrgH + chrgI / 100000000.0 Step chrgI

            ' The Double loop variable gathers rounding error from repeated addition, so the
            ' rate is rounded to 8 places. For example, 0.1 added three times gives
            ' 0.30000000000000004, which is stored as 0.3.
            Dim chgRate As Double = Math.Round(it, 8)

            For iteng As Double = engL To engH + engI / 100000000.0 Step engI

                ' In Hours mode the capacity is hours times charge rate, using the unrounded
                ' loop value; for example, 2 hours at 500 gives 1000. In KWH mode the loop
                ' value is the capacity itself.
                Dim baseVal As Double = If(EnergyDefinedInHours, iteng * it, iteng)

                Dim pGen As New SpecT
                pGen.MaxChargeRate = chgRate
                ' Charge and discharge rates are always equal in generated specs.
                pGen.MaxDischargeRate = chgRate
                pGen.MinStateOfCharge = MinimumStateOfCharge
                pGen.MaxStateOfCharge = MaximumStateOfCharge
                pGen.DesiredStateOfCharge = DesiredStateOfCharge
                pGen.EnergyCapacity = Math.Round(baseVal, 8)

                ' Exactly five efficiencies are copied, at indices 0 to 4, matching the
                ' generator arrays. The spec's arrays must hold at least five entries.
                For j As Integer = 0 To 4
                    pGen.ChargeEfficiencies(j) = _chrgEffs(j)
                    pGen.DischargeEfficiencies(j) = _dischrgEffs(j)
                Next


                'install whatever property values this may have
                Me.InstallProperties(pGen)


                pGen.InstallSelf(pack)
            Next
        Next

    End Sub

#End Region

End Class


''' <summary>
''' CapacitatedImpedingSpecGenerator is a base class capable of a generating a set of PoweredCoreSpecs
''' given article information.  They are capacitated and impede.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class CapacitatedImpedingSpecGenerator
    Inherits CapacitatedSpecGenerator

#Region "State"

    ''' <summary>
    ''' This is Complex zero until it is set, so CheckResistance warns by default.
    ''' </summary>
    Private _impedance As Complex 'nominal impedance

#End Region

#Region "Properties"

    ''' <summary>
    ''' Resistance allows the user to specify nominal resistance and reactance.
    ''' </summary>
    Public Property Impedance() As Complex
        Get
            Return _impedance
        End Get
        Set(ByVal value As Complex)
            _impedance = value
            RaisePropertyChanged(NameOf(Impedance))
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the real part of the impedance (resistance)
    ''' </summary>
    Public Property RealImpedance As Double
        Get
            Return Impedance.Real
        End Get
        Set(value As Double)
            ' Setting the resistance keeps the current reactance; ReactiveImpedance keeps the
            ' resistance in the same way.
            Impedance = New Complex(value, ReactiveImpedance)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the reactive part of the impedance (reactance)
    ''' </summary>
    Public Property ReactiveImpedance As Double
        Get
            Return Impedance.Imaginary
        End Get
        Set(value As Double)
            Impedance = New Complex(RealImpedance, value)
        End Set
    End Property

#End Region

#Region "Installation"

    Public Overrides Sub InstallProperties(into As Specification)
        MyBase.InstallProperties(into)
        Dim pSpec As IImpedes = TryCast(into, IImpedes)
        If pSpec IsNot Nothing Then
            ' Only targets that implement IImpedes receive the impedance.
            pSpec.Impedance = Me.Impedance
        End If
    End Sub

#End Region

#Region "Verification"

    Public Overridable Function CheckResistance(Optional errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)
        ' This is used only in the text of the zero warning.
        Dim state As String = "resistance"

        'check that resistance is not negative....
        If _impedance.Real < 0 Then
            errLog.AddEntry(LogCategories.Error, "The resistance value cannot be less than 0.")
        End If

        ' The warning fires only when both parts are 0. For example, 0 + 5i passes without a
        ' warning even though its resistance is 0.
        If _impedance = Complex.Zero Then
            errLog.AddEntry(LogCategories.Warning, "The " & state & " is 0.  If this is desired, you can ignore this warning..")
        End If

        Return errLog

    End Function

    Public Overridable Function CheckReactance(Optional errLog As Log = Nothing) As Log
        Logging.UtilFuncs.ValidateLog(errLog)

        'check that reactance is not negative....
        If _impedance.Imaginary < 0 Then
            errLog.AddEntry(LogCategories.Error, "The reactance value cannot be less than 0.")
        End If

        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' Both checks add to the log returned by the base, so base problems and impedance
        ' problems appear together.
        CheckResistance(errLog)
        CheckReactance(errLog)

        Return errLog
    End Function

#End Region

End Class
