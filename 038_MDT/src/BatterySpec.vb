Option Strict On
Option Explicit On
Option Infer Off

Imports System.Reflection
Imports System.Xml

Imports Common
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Units
Imports Common.Util

Imports MDT.SpecificationDBDataSet
Imports System.Numerics

''' <summary>
''' A battery specification is a template described by an owner
''' which can be used to specify the use of a battery 
''' being instantiated.  
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("battery specification")>
Public Class BatterySpec : Inherits Specification
  Implements IVoltageNode

  ''' <summary>Enumerates the various error conditions that can be
  ''' returned by this class.</summary>
  ''' <remarks></remarks>
  Private Enum ERRS
    ''' <summary>
    ''' Each member is an integer key for LOGENTMGR. OUT_POWER refers to the discharge rate and
    ''' IN_POWER to the charge rate. Every member needs a prototype in the shared constructor.
    ''' </summary>
    ZERO_OUT_POWER_CAP = 0
    NEGATIVE_OUT_POWER_CAP
    ZERO_IN_POWER_CAP
    NEGATIVE_IN_POWER_CAP
    ZERO_ENERGY_CAP
    NEGATIVE_ENERGY_CAP
    ZERO_CHARGE_EFF
    NEGATIVE_CHARGE_EFF
    CHARGE_EFF_GT_1
    ZERO_DISCHARGE_EFF
    NEGATIVE_DISCHARGE_EFF
    DISCHARGE_EFF_GT_1
    MAX_SOC_LT_MIN_SOC
    MAX_SOC_LT_0
    MAX_SOC_GT_1
    MAX_SOC_EQ_0
    MIN_SOC_LT_0
    MIN_SOC_GT_1
    MIN_SOC_EQ_1
    DESIRED_SOC_LT_MIN_SOC
    DESIRED_SOC_GT_MAX_SOC
    DESIRED_SOC_LT_0
    DESIRED_SOC_GT_1
  End Enum

  ''' <summary>An instance of LogEntryManager to handle log entries for the class.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = _
    New LogEntryManager(Of Integer)(GetType(BatterySpec), False)

  ''' <summary>The maximum charge rate modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingMaxChargeRate As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The maximum charge rate modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingMaxChargeRate As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The active maximum charge rate modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedMaxChargeRate As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>The maximum charge rate canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeMaxChargeRateCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>The maximum discharge rate modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingMaxDischargeRate As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The maximum discharge rate modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingMaxDischargeRate As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The active maximum discharge rate modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedMaxDischargeRate As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>The maximum discharge rate canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeMaxDischargeRateCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>The maximum energy capacity modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingEnergyCapacity As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The maximum energy capacity modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingEnergyCapacity As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The active maximum energy capacity modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedEnergyCapacity As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>The maximum energy capacity canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeEnergyCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>The maximum state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingMaxStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The maximum state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingMaxStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The active maximum state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedMaxStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>The maximum state of charge canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeMaxStateOfChargeCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>The minimum state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingMinStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The minimum state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingMinStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The active minimum state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedMinStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>The minimum state of charge canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeMinStateOfChargeCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>The desired state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingDesiredStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The desired state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingDesiredStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingValueEventArgs(Of Double))

  ''' <summary>The active desired state of charge modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedDesiredStateOfCharge As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedValueWithUndoEventArgs(Of Double))

  ''' <summary>The desired state of charge canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeDesiredStateOfChargeCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyValueCanceledEventArgs(Of Double))

  ''' <summary>The  charging efficiency modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingChargingEfficiency As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingListValueEventArgs(Of Double))

  ''' <summary>The  charging efficiency modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingChargingEfficiency As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingListValueEventArgs(Of Double))

  ''' <summary>The active  charging efficiency modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedChargingEfficiency As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedListValueWithUndoEventArgs(Of Double))

  ''' <summary>The  charging efficiency canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeChargingEfficiencyCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyListValueCanceledEventArgs(Of Double))

  ''' <summary>The  discharging efficiency modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingDischargingEfficiency As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingListValueEventArgs(Of Double))

  ''' <summary>The  discharging efficiency modified event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingDischargingEfficiency As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyingListValueEventArgs(Of Double))

  ''' <summary>The active  discharging efficiency modified event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedDischargingEfficiency As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifiedListValueWithUndoEventArgs(Of Double))

  ''' <summary>The  discharging efficiency canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeDischargingEfficiencyCanceled As Common.Events.UtilFuncs.EventHandler(Of BatterySpec, ModifyListValueCanceledEventArgs(Of Double))

  ''' <summary>The voltage changing event.</summary>
  ''' <remarks></remarks>
  Public Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) _
      Implements IVoltageNode.ChangingVoltage

  ''' <summary>The voltage after changing event.</summary>
  ''' <remarks></remarks>
  Public Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) _
      Implements IVoltageNode.AfterChangingVoltage

  ''' <summary>The voltage changed event.</summary>
  ''' <remarks></remarks>
  Public Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) _
      Implements IVoltageNode.ChangedVoltage

  ''' <summary>The voltage change canceled event.</summary>
  ''' <remarks></remarks>
  Public Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) _
      Implements IVoltageNode.ChangeVoltageCanceled

  ''' <summary>The reference to the reflection PropertyInfo for maximum charge rate.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly MAX_CHG_RATE_PROP As PropertyInfo = _
      GetType(BatterySpec).GetProperty(MAX_CHRG_RATE_TAG, Type.EmptyTypes)

  ''' <summary>The reference to the reflection PropertyInfo for maximum discharge rate.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly MAX_DSCHG_RATE_PROP As PropertyInfo = _
      GetType(BatterySpec).GetProperty(MAX_DSCHRG_RATE_TAG, Type.EmptyTypes)

  ''' <summary>The reference to the reflection PropertyInfo for Energy Capacity.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly ENG_CAP_PROP As PropertyInfo = _
      GetType(BatterySpec).GetProperty(ENG_CAP_TAG, Type.EmptyTypes)

  ''' <summary>The reference to the reflection PropertyInfo for maximum state of charge.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly MAX_SOC_PROP As PropertyInfo = _
      GetType(BatterySpec).GetProperty(MAX_SOC_TAG, Type.EmptyTypes)

  ''' <summary>The reference to the reflection PropertyInfo for minumum state of charge.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly MIN_SOC_PROP As PropertyInfo = _
      GetType(BatterySpec).GetProperty(MIN_SOC_TAG, Type.EmptyTypes)

  ''' <summary>The reference to the reflection PropertyInfo for desired state of charge.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly DESIRED_SOC_PROP As PropertyInfo = _
      GetType(BatterySpec).GetProperty(DES_SOC_TAG, Type.EmptyTypes)

  ''' <summary>The default values for charging efficiency.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly DEF_CHRG_EFF_VALS As Double() = {1.0, 1.0, 1.0, 1.0, 1.0}

  ''' <summary>The default values for discharging efficiency.</summary>
  ''' <remarks></remarks>
  Private Shared ReadOnly DEF_DISCHRG_EFF_VALS As Double() = {1.0, 1.0, 1.0, 1.0, 1.0}

  ''' <summary>The XML tag for the charging rate value for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const MAX_CHRG_RATE_TAG As String = "MaxChargeRate"

  ''' <summary>The XML tag for the discharging rate value for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const MAX_DSCHRG_RATE_TAG As String = "MaxDischargeRate"

  ''' <summary>The XML tag for the energy capacity value for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const ENG_CAP_TAG As String = "EnergyCapacity"

  ''' <summary>The XML tag for the charging efficiencies for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const CHRG_EFF_TAG As String = "ChargingEfficiencies"

  ''' <summary>The XML tag for the discharging efficiencies for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const DISCHRG_EFF_TAG As String = "DishargingEfficiencies"

  ''' <summary>The XML tag for the minimum state of charge value for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const MIN_SOC_TAG As String = "MinStateOfCharge"

  ''' <summary>The XML tag for the maximum state of charge value for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const MAX_SOC_TAG As String = "MaxStateOfCharge"

  ''' <summary>The XML tag for the desired state of charge value for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const DES_SOC_TAG As String = "DesiredStateOfCharge"

  ''' <summary>The XML tag for the voltage value for this battery spec.</summary>
  ''' <remarks></remarks>
  Private Const VOLT_TAG As String = "Voltage"

  ''' <summary>The maximum charge rate of the battery.</summary>
  ''' <remarks></remarks>
  Private _maxChargeRate As Double
  
  ''' <summary>The maximum discharge rate of the battery.</summary>
  ''' <remarks></remarks>
  Private _maxDischargeRate As Double

  ''' <summary>The maximum energy capacity of the battery.</summary>
  ''' <remarks></remarks>
  Private _energyCap As Double

  ''' <summary>The list of charge efficiencies possible with the battery.</summary>
  ''' <remarks></remarks>
  Private WithEvents myChrgEffVals As ObservableBindingListWithUndo(Of Double)
  
  ''' <summary>The list of discharge efficiencies possible with the battery.</summary>
  ''' <remarks></remarks>
  Private WithEvents myDischrgEffVals As ObservableBindingListWithUndo(Of Double)

  ''' <summary>The minimum state of charge value.</summary>
  ''' <remarks></remarks>
  Private _minSOC As Double

  ''' <summary>The maximum state of charge value.</summary>
  ''' <remarks></remarks>
  Private _maxSOC As Double

  ''' <summary>The desired state of charge value.</summary>
  ''' <remarks></remarks>
  Private _desiredSOC As Double

  ''' <summary>Store the nominal voltage of the battery in per unit values
  ''' defined by the system in which it is instantiated.</summary>
  ''' <remarks></remarks>
  Private _voltage As Complex
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
    End Get
  End Property

  Public Overrides Function InstallSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' Installs into the driver's BatterySpecifications collection with the given undo pack.
    Return ExecuteInstallSelf(Me, Driver.INSTANCE.BatterySpecifications, undos)
  End Function

  Public Overrides Function UpdateSelf(Optional ByVal undos As IUndoPack = Nothing) As Boolean
    ' Updates the matching entry in the driver's BatterySpecifications collection.
    Return ExecuteUpdateSelf(Me, Driver.INSTANCE.BatterySpecifications, undos)
  End Function


  ''' <summary>Return a constant indicating how many charging and discharging efficiency values
  ''' are kept by this battery spec.  Currently, 5 values are used (along the lines of
  ''' BatPac).</summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property NumberOfEfficiencyValues As Integer
    Get
      ' The count of five must stay in step with DEF_CHRG_EFF_VALS and DEF_DISCHRG_EFF_VALS, the
      ' padding target in Deserialize, and the five efficiency columns read from
      ' BatterySpecsRow.
      Return 5
    End Get
  End Property

  ''' <summary>Gets or sets the maximum charge rate (in watts) for this battery type.</summary>
  ''' <value>Must be non-negative.</value>
  ''' <remarks></remarks>
  <EventAffiliatedValueAttribute()>
  Public Property MaxChargeRate As Double
    Get
      Return _maxChargeRate
    End Get
    Set(ByVal value As Double)
      ' Each plain assignment gets its own fresh, unnamed undo pack, so it is a separate undo
      ' step.
      MaxChargeRate(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' This overload takes an undo pack so callers can group several edits into one undo step.
  ''' MAX_CHG_RATE_PROP is found with GetProperty(..., Type.EmptyTypes), which selects the
  ''' parameterless MaxChargeRate and not this indexed one. The lookup uses the MAX_CHRG_RATE_TAG
  ''' string, so the tag must keep matching the property name or the reflected PropertyInfo is
  ''' lost.
  ''' </summary>
  Public WriteOnly Property MaxChargeRate(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      ' Passes the field, the four event delegates, the reflected property and a change
      ' description to the undo manager. Listeners of ChangingMaxChargeRate can cancel the
      ' change before the field is written.
      UndoManager.ExecuteUndoablePropertyChange(Of BatterySpec, Double)( _
                Me, MAX_CHRG_RATE_TAG, _maxChargeRate, value, _
                ChangingMaxChargeRateEvent, AfterChangingMaxChargeRateEvent, ChangedMaxChargeRateEvent, ChangeMaxChargeRateCanceledEvent, _
                AddressOf MyBase.RaisePropertyChanged, MAX_CHG_RATE_PROP, _
                "max charge rate change", _
                Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Max Charge Rate", Me, _maxChargeRate, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>Gets or sets the maximum discharge rate (in watts) for this battery type.</summary>
  ''' <value>Must be non-negative.</value>
  ''' <remarks></remarks>
  <EventAffiliatedValueAttribute()>
  Public Property MaxDischargeRate As Double
    Get
      Return _maxDischargeRate
    End Get
    Set(ByVal value As Double)
      MaxDischargeRate(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' As with MaxChargeRate, MAX_DSCHG_RATE_PROP resolves to the parameterless overload through
  ''' Type.EmptyTypes, and its lookup depends on MAX_DSCHRG_RATE_TAG matching this property name.
  ''' </summary>
  Public WriteOnly Property MaxDischargeRate(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Of BatterySpec, Double)( _
                Me, MAX_DSCHRG_RATE_TAG, _maxDischargeRate, value, _
                ChangingMaxDischargeRateEvent, AfterChangingMaxDischargeRateEvent, ChangedMaxDischargeRateEvent, ChangeMaxDischargeRateCanceledEvent, _
                AddressOf MyBase.RaisePropertyChanged, MAX_DSCHG_RATE_PROP, _
                "max discharge rate change", _
                Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Max Discharge Rate", Me, _maxDischargeRate, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>Gets or sets the energy capacity (in watt-hours) for this battery type.</summary>
  ''' <value>Must be non-negative.</value>
  ''' <remarks></remarks>
  <EventAffiliatedValueAttribute()>
  Public Property EnergyCapacity As Double
    Get
      Return _energyCap
    End Get
    Set(ByVal value As Double)
      EnergyCapacity(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' ENG_CAP_PROP is looked up by ENG_CAP_TAG, so the tag and the property name EnergyCapacity
  ''' must stay identical.
  ''' </summary>
  Public WriteOnly Property EnergyCapacity(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Of BatterySpec, Double)( _
                Me, ENG_CAP_TAG, _energyCap, value, _
                ChangingEnergyCapacityEvent, AfterChangingEnergyCapacityEvent, ChangedEnergyCapacityEvent, ChangeEnergyCapacityCanceledEvent, _
                AddressOf MyBase.RaisePropertyChanged, ENG_CAP_PROP, _
                "energy capacity change", _
                Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Energy Capacity", Me, _energyCap, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>Gets or sets the maximum state of charge for the battery.</summary>
  ''' <value>Must be in the range (0,1].</value>
  ''' <remarks></remarks>
  <EventAffiliatedValueAttribute()>
  Public Property MaxStateOfCharge As Double
    Get
      Return _maxSOC
    End Get
    Set(ByVal value As Double)
      MaxStateOfCharge(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' The proposed value is screened by me_ChangingMaxStateOfCharge through TestMaxStateOfCharge.
  ''' That test checks only the absolute range, not the relation to the minimum.
  ''' </summary>
  Public WriteOnly Property MaxStateOfCharge(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Of BatterySpec, Double)( _
          Me, MAX_SOC_TAG, _maxSOC, value, _
          ChangingMaxStateOfChargeEvent, AfterChangingMaxStateOfChargeEvent, ChangedMaxStateOfChargeEvent, ChangeMaxStateOfChargeCanceledEvent, _
          AddressOf MyBase.RaisePropertyChanged, MAX_SOC_PROP, _
                  "max state of change", _
                  Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Max State of Charge", Me, _maxSOC, value), undos, Nothing, True)
    End Set
  End Property
  Public Overridable Function CheckMaxStateOfCharge(Optional ByVal errLog As Log = Nothing) As Log
    errLog = TestMaxStateOfCharge(_maxSOC, errLog)
    ' The relative check runs after the absolute ones and allows equality. With a minimum of
    ' 0.1, a maximum of 0.1 passes and 0.05 logs MAX_SOC_LT_MIN_SOC.
    If _maxSOC < _minSOC Then _
        LOGENTMGR.AddEntryIf(ERRS.MAX_SOC_LT_MIN_SOC, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function
  ''' <summary>
  ''' The clean range is (0,1]. A negative value logs only MAX_SOC_LT_0, exactly 0 logs only
  ''' MAX_SOC_EQ_0, and 1.2 logs MAX_SOC_GT_1.
  ''' </summary>
  Public Overridable Function TestMaxStateOfCharge(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' An instance with IsNull set is not range-checked, and the log comes back without entries
    ' from this test.
    If IsNull Then Return errLog

    If potential < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.MAX_SOC_LT_0, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential > 1 Then _
        LOGENTMGR.AddEntryIf(ERRS.MAX_SOC_GT_1, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential = 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.MAX_SOC_EQ_0, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Gets or sets the minimum state of charge for the battery.</summary>
  ''' <value>Must be in the range [0,1).</value>
  ''' <remarks></remarks>
  <EventAffiliatedValueAttribute()>
  Public Property MinStateOfCharge As Double
    Get
      Return _minSOC
    End Get
    Set(ByVal value As Double)
      MinStateOfCharge(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' The proposed value is screened by me_ChangingMinStateOfCharge, which checks the range [0,1]
  ''' only. Nothing at set time compares it with the maximum or desired values.
  ''' </summary>
  Public WriteOnly Property MinStateOfCharge(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Of BatterySpec, Double)( _
          Me, MIN_SOC_TAG, _minSOC, value, _
          ChangingMinStateOfChargeEvent, AfterChangingMinStateOfChargeEvent, ChangedMinStateOfChargeEvent, ChangeMinStateOfChargeCanceledEvent, _
          AddressOf MyBase.RaisePropertyChanged, MIN_SOC_PROP, _
                  "max state of charge change", _
                  Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Min State of Charge", Me, _minSOC, value), undos, Nothing, True)
    End Set
  End Property
  Public Overridable Function CheckMinStateOfCharge(Optional ByVal errLog As Log = Nothing) As Log
    Return TestMinStateOfCharge(_minSOC, errLog)
  End Function
  ''' <summary>
  ''' The clean range is [0,1). A value of 0 is accepted, exactly 1 logs MIN_SOC_EQ_1, and above 1
  ''' logs MIN_SOC_GT_1.
  ''' </summary>
  Public Overridable Function TestMinStateOfCharge(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If IsNull Then Return errLog

    If potential < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.MIN_SOC_LT_0, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential > 1 Then _
        LOGENTMGR.AddEntryIf(ERRS.MIN_SOC_GT_1, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential = 1 Then _
        LOGENTMGR.AddEntryIf(ERRS.MIN_SOC_EQ_1, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Gets or sets the desired state of charge for the battery.</summary>
  ''' <value>Must be in the range [0,1].</value>
  ''' <remarks></remarks>
  <EventAffiliatedValueAttribute()>
  Public Property DesiredStateOfCharge As Double
    Get
      Return _desiredSOC
    End Get
    Set(ByVal value As Double)
      DesiredStateOfCharge(New UndoPack("")) = value
    End Set
  End Property
  ''' <summary>
  ''' Screened by me_ChangingDesiredStateOfCharge against [0,1] only. Whether it lies between the
  ''' minimum and maximum is reported by CheckDesiredStateOfCharge.
  ''' </summary>
  Public WriteOnly Property DesiredStateOfCharge(ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      UndoManager.ExecuteUndoablePropertyChange(Of BatterySpec, Double)( _
          Me, DES_SOC_TAG, _desiredSOC, value, _
          ChangingDesiredStateOfChargeEvent, AfterChangingDesiredStateOfChargeEvent, ChangedDesiredStateOfChargeEvent, ChangeDesiredStateOfChargeCanceledEvent, _
          AddressOf MyBase.RaisePropertyChanged, DESIRED_SOC_PROP, _
                  "desired state of charge change", _
                  Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Desired State of Charge", Me, _desiredSOC, value), undos, Nothing, True)
    End Set
  End Property
  Public Overridable Function CheckDesiredStateOfCharge(Optional ByVal errLog As Log = Nothing) As Log
    errLog = TestDesiredStateOfCharge(_desiredSOC, errLog)
    ' The desired value must lie in [min, max], with both ends allowed. With min 0.1 and max
    ' 0.9, a desired value of 0.95 logs DESIRED_SOC_GT_MAX_SOC. A value of 1.2 also logs
    ' DESIRED_SOC_GT_1 from the test above.
    If _desiredSOC < _minSOC Then _
        LOGENTMGR.AddEntryIf(ERRS.DESIRED_SOC_LT_MIN_SOC, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If _desiredSOC > _maxSOC Then _
        LOGENTMGR.AddEntryIf(ERRS.DESIRED_SOC_GT_MAX_SOC, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function
  ''' <summary>
  ''' The clean range is [0,1] inclusive. Unlike the maximum, 0 is accepted without an entry.
  ''' </summary>
  Public Overridable Function TestDesiredStateOfCharge(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If IsNull Then Return errLog

    If potential < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.DESIRED_SOC_LT_0, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential > 1 Then _
        LOGENTMGR.AddEntryIf(ERRS.DESIRED_SOC_GT_1, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Gets and sets the nominal voltage of the battery.</summary>
  ''' <value>The value should be in per unit values based on the voltage level
  ''' of the system/bus to which this battery is attached.</value>
  ''' <remarks>Note that complex values for voltage
  ''' can be set (representing both active and reactive values), but actual battery
  ''' storage devices will not provide reactive power.</remarks>
  Public Property Voltage() As Complex _
      Implements IVoltageNode.Voltage
    Get
      Return _voltage
    End Get
    Set(ByVal value As Complex)
      Voltage(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property Voltage(ByVal undos As IUndoPack) As Complex _
      Implements IVoltageNode.Voltage
    Set(ByVal value As Complex)
      ' _voltage is set through the lambda, so the shared voltage helper can run the undo and
      ' event sequence for this class.
      UtilFuncs.SetVoltage(UndoManager, Me, value, _
           ChangingVoltageEvent, AfterChangingVoltageEvent, ChangedVoltageEvent, ChangeVoltageCanceledEvent, _
           AddressOf MyBase.RaisePropertyChanged, _
           undos, _
           Sub(v As Complex) _voltage = v, True)
    End Set
  End Property
  Public Property RealVoltage() As Double Implements IVoltageNode.RealVoltage
    Get
      Return _voltage.Real
    End Get
    Set(ByVal value As Double)
      RealVoltage(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property RealVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.RealVoltage
    Set(ByVal value As Double)
      ' Keeps the current reactive part and replaces only the real part. With 1.0+0.05i, setting
      ' 0.98 gives 0.98+0.05i. It runs through Voltage(undos), so events and undo apply.
      Voltage(undos) = New Complex(value, _voltage.Imaginary)
    End Set
  End Property
  Public Property ReactiveVoltage() As Double Implements IVoltageNode.ReactiveVoltage
    Get
      Return _voltage.Imaginary
    End Get
    Set(ByVal value As Double)
      ReactiveVoltage(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property ReactiveVoltage(ByVal undos As IUndoPack) As Double Implements IVoltageNode.ReactiveVoltage
    Set(ByVal value As Double)
      ' Keeps the real part and replaces only the reactive part, through the same undoable path.
      Voltage(undos) = New Complex(_voltage.Real, value)
    End Set
  End Property
  Public Overridable Function CheckVoltage(Optional ByVal errLog As Log = Nothing) As Log
    Return ValidateLog(errLog)
  End Function

  ''' <summary>Gets the list of charge efficiencies.</summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property ChargeEfficiencies As IListWithUndo(Of Double)
    Get
      Return myChrgEffVals
    End Get
  End Property

  ''' <summary>Gets the list of discharge efficiencies.</summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property DischargeEfficiencies As IListWithUndo(Of Double)
    Get
      Return myDischrgEffVals
    End Get
  End Property

  ''' <summary>Provide a check to see if each charge efficiency value is within the bounds
  ''' (0,1].</summary>
  ''' <param name="errLog">A log for errors or warnings.</param>
  ''' <returns>The log of errors and warnings.</returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckChargeEfficiencies(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Every slot is tested into the same log, so several bad slots can each add an entry.
    For Each eff As Double In myChrgEffVals
      TestChargeEfficiencies(eff, errLog)
    Next

    Return errLog
  End Function
  ''' <summary>
  ''' The clean range is (0,1]. Below 0 logs NEGATIVE_CHARGE_EFF, exactly 0 logs a warning, and
  ''' above 1 is an error.
  ''' </summary>
  Public Overridable Function TestChargeEfficiencies(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If IsNull Then Return errLog

    If potential < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_CHARGE_EFF, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential = 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.ZERO_CHARGE_EFF, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential > 1 Then _
        LOGENTMGR.AddEntryIf(ERRS.CHARGE_EFF_GT_1, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Provide a check to see if each discharge efficiency value is within the bounds
  ''' (0,1].</summary>
  ''' <param name="errLog">A log for errors or warnings.</param>
  ''' <returns>The log of errors and warnings.</returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckDischargeEfficiencies(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    For Each eff As Double In myDischrgEffVals
      TestDischargeEfficiencies(eff, errLog)
    Next

    Return errLog
  End Function

  ''' <summary>
  ''' The clean range is (0,1], with the same categories as the charge test, using the DISCHARGE
  ''' entries.
  ''' </summary>
  Public Overridable Function TestDischargeEfficiencies(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If IsNull Then Return errLog

    If potential < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_DISCHARGE_EFF, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential = 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.ZERO_DISCHARGE_EFF, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If potential > 1 Then _
        LOGENTMGR.AddEntryIf(ERRS.DISCHARGE_EFF_GT_1, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Provide a check to see that maximum charge rate is strictly positive
  ''' and that is within the bounds of [0,inf).</summary>
  ''' <param name="errLog">A log for errors or warnings.</param>
  ''' <returns>The log of errors and warnings.</returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckMaxChargeRate(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If IsNull Then Return errLog

    ' "IN" power entries belong to charging. A negative rate is an error, while exactly 0 is
    ' only a warning.
    If _maxChargeRate < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_IN_POWER_CAP, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If _maxChargeRate = 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.ZERO_IN_POWER_CAP, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Provide a check to see that maximum discharging rate is strictly positive
  ''' and that is within the bounds of [0,inf).</summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckMaxDischargeRate(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If IsNull Then Return errLog

    ' "OUT" power entries belong to discharging. Negative is an error and 0 is a warning.
    If _maxDischargeRate < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_OUT_POWER_CAP, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If _maxDischargeRate = 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.ZERO_OUT_POWER_CAP, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Provide a check to see that energy capacity is strictly positive
  ''' and that is within the bounds of [0,inf).</summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckEnergyCapacity(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    If IsNull Then Return errLog

    ' Unlike the rates, a zero energy capacity is registered as an error. A freshly constructed
    ' spec keeps capacity 0 until it is set, so it fails this check.
    If _energyCap < 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_ENERGY_CAP, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))
    If _energyCap = 0 Then _
        LOGENTMGR.AddEntryIf(ERRS.ZERO_ENERGY_CAP, errLog, Me, Driver.LogEntryRegistry, _
                             FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
  End Function

  ''' <summary>Takes all efficiency values (both charge and discharge) from another instance.</summary>
  ''' <param name="from">The instance from which to take the values.</param>
  ''' <param name="undos">An optional undo pack for resolving changes.</param>
  ''' <remarks></remarks>
  Public Sub TakeAllEfficiencies(ByVal [from] As BatterySpec, Optional ByVal undos As IUndoPack = Nothing)
    ' One pack is shared by both helpers so that charge and discharge changes undo together.
    If undos Is Nothing Then _
        undos = New UndoPack("Copy all efficiency values from " & [from].StringID & " to " & StringID)
    TakeChargeEfficiencies([from], undos)
    TakeDischargeEfficiencies([from], undos)
  End Sub
  Public Sub TakeChargeEfficiencies(ByVal [from] As BatterySpec, Optional ByVal undos As IUndoPack = Nothing)
    If undos Is Nothing Then _
        undos = New UndoPack("Copy all charge efficiency values from " & [from].StringID & " to " & StringID)

    ' Copies by index up to the source count through the undoable indexer. Existing slots are
    ' overwritten and no add or remove is attempted.
    Dim chrgs As IListWithUndo(Of Double) = [from].ChargeEfficiencies
    For i As Integer = 0 To chrgs.Count - 1
      ChargeEfficiencies.Item(i, undos) = chrgs(i)
    Next
  End Sub
  Public Sub TakeDischargeEfficiencies(ByVal [from] As BatterySpec, Optional ByVal undos As IUndoPack = Nothing)
    If undos Is Nothing Then _
        undos = New UndoPack("Copy all discharge efficiency values from " & [from].StringID & " to " & StringID)

    ' The local is named chrgs, but it holds the discharge list of from.
    Dim chrgs As IListWithUndo(Of Double) = [from].DischargeEfficiencies
    For i As Integer = 0 To chrgs.Count - 1
      DischargeEfficiencies.Item(i, undos) = chrgs(i)
    Next
  End Sub

#Region " LOG MAINTENANCE "

#Region " Property Entries "

  Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
    MyBase.LoadPropertyEntries(pe)
    ' An instance with IsNull set shows only the base entries. The efficiency lists are
    ' formatted with "p", so 0.95 appears as a percentage.
    If Not IsNull Then
      pe.AddSubProperty("Charging Efficiencies", UtilFuncs.FormatListToReadonlyStringList(ChargeEfficiencies, "p"), "", "", Nothing, Nothing, Nothing)
      pe.AddSubProperty("Discharging Efficiencies", UtilFuncs.FormatListToReadonlyStringList(DischargeEfficiencies, "p"), "", "", Nothing, Nothing, Nothing)
      pe.AddSubProperty("Energy Capacity", EnergyCapacity, "", "", PropertyEntry.ENERGY_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Charge Rate", MaxChargeRate, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Discharge Rate", MaxDischargeRate, "", "", PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Min State of Charge", MinStateOfCharge, "", "", PropertyEntry.PCT2_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max State of Charge", MaxStateOfCharge, "", "", PropertyEntry.PCT2_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Desired State of Charge", DesiredStateOfCharge, "", "", PropertyEntry.PCT2_STYLE, Nothing, Nothing)
      UtilFuncs.GetNominalVoltageProperties(pe, Me)
    End If
  End Sub

#End Region

#Region " Basic Checks "

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' The base checks run first and return the log. Each check below appends to that same log,
    ' so their return values are not needed.
    errLog = MyBase.VerifyUsability(errLog)
    CheckMaxChargeRate(errLog)
    CheckMaxDischargeRate(errLog)
    CheckEnergyCapacity(errLog)
    CheckDischargeEfficiencies(errLog)
    ' Discharge efficiencies are checked before charge efficiencies, so their entries appear
    ' first in the log.
    CheckChargeEfficiencies(errLog)
    CheckMinStateOfCharge(errLog)
    CheckMaxStateOfCharge(errLog)
    CheckDesiredStateOfCharge(errLog)
    CheckVoltage(errLog)
    Return errLog
  End Function

  Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
    ' The base prototypes are added before this class's prototypes.
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Shared methods cannot be overridden, so Shadows is used. The base entries are registered
  ''' first, then this class's own entries.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    Specification.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region

#End Region

  ''' <summary>Provides a series of possible tests and warnings for notes describing
  ''' To Dos about this battery spec.</summary>
  ''' <param name="toDoLog"></param>
  ''' <param name="ignoreCase"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckBatterySpecNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    ' Delegates to the shared note scan; ignoreCase defaults to True.
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

#Region " CLONE, EQUALS, AND COPY "

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New BatterySpec(Me, copyUID)
  End Function

  Public Overrides Sub CopyFrom(ByVal other As IEntity, Optional ByVal copyUID As Boolean = False, Optional ByVal undos As IUndoPack = Nothing)
    ' Copying onto itself would only add no-op undo entries, so it returns at once.
    If other Is Me Then Return
    If undos Is Nothing Then undos = Common.Entities.UtilFuncs.BuildCopyFromUndoPack(other, Me)

    MyBase.CopyFrom(other, copyUID, undos)

    ' Anything that is not a BatterySpec gets only the base Specification fields.
    Dim battspec As BatterySpec = TryCast(other, BatterySpec)
    If battspec Is Nothing Then Return

    ' Values go through the undoable setters with the one shared pack, so the whole copy undoes
    ' as a single step and each Changing handler may still cancel an individual value.
    Me.MaxChargeRate(undos) = battspec._maxChargeRate
    Me.MaxDischargeRate(undos) = battspec._maxDischargeRate
    Me.EnergyCapacity(undos) = battspec._energyCap

    ' The setters at this point only test absolute ranges. Copying the minimum before the
    ' maximum cannot be refused because of their relation to each other.
    Me.MinStateOfCharge(undos) = battspec._minSOC
    Me.MaxStateOfCharge(undos) = battspec._maxSOC
    Me.DesiredStateOfCharge(undos) = battspec._desiredSOC

    Me.Voltage(undos) = battspec._voltage

    ' Assigns slot by slot through the undoable indexer, so the lists keep their fixed length
    ' and the add/remove guards are never triggered. The source and target are expected to hold
    ' the same count.
    For i As Integer = 0 To (battspec.myChrgEffVals.Count - 1)
      myChrgEffVals.Item(i, undos) = battspec.myChrgEffVals(i)
    Next

    For i As Integer = 0 To (battspec.myDischrgEffVals.Count - 1)
      myDischrgEffVals.Item(i, undos) = battspec.myDischrgEffVals(i)
    Next

  End Sub

  Public Overrides Function Difference(ByVal other As Specification, Optional ByVal intoDict As Common.Collections.IDictionary(Of String, Pair(Of Object, Object)) = Nothing) As Common.Collections.IDictionary(Of String, Pair(Of Object, Object))

    intoDict = MyBase.Difference(other, intoDict)
    ' The base differences are kept even when other is missing or is not a BatterySpec.
    If other Is Nothing Then Return intoDict

    Dim bother As BatterySpec = TryCast(other, BatterySpec)
    If bother Is Nothing Then Return intoDict

    ' Doubles are compared exactly, with no tolerance. Values that print alike but differ in the
    ' last bit still count as a difference. Each Pair holds this value first and the other value
    ' second.
    If Me.MaxChargeRate <> bother.MaxChargeRate Then _
      intoDict.Add("Maximum Charge Rate", New Pair(Of Object, Object)(Me.MaxChargeRate, bother.MaxChargeRate))
    If Me.MaxDischargeRate <> bother.MaxDischargeRate Then _
      intoDict.Add("Maximum Discharge Rate", New Pair(Of Object, Object)(Me.MaxDischargeRate, bother.MaxDischargeRate))
    If Me.EnergyCapacity <> bother.EnergyCapacity Then _
      intoDict.Add("Energy Capacity", New Pair(Of Object, Object)(Me.EnergyCapacity, bother.EnergyCapacity))
    If Me.MinStateOfCharge <> bother.MinStateOfCharge Then _
      intoDict.Add("Minimum State of Charge", New Pair(Of Object, Object)(Me.MinStateOfCharge, bother.MinStateOfCharge))
    If Me.MaxStateOfCharge <> bother.MaxStateOfCharge Then _
      intoDict.Add("Maximum State of Charge", New Pair(Of Object, Object)(Me.MaxStateOfCharge, bother.MaxStateOfCharge))
    If Me.DesiredStateOfCharge <> bother.DesiredStateOfCharge Then _
      intoDict.Add("Desired State of Charge", New Pair(Of Object, Object)(Me.DesiredStateOfCharge, bother.DesiredStateOfCharge))
    If Me.Voltage <> bother.Voltage Then _
     intoDict.Add(VOLT_TAG, New Pair(Of Object, Object)(Me.Voltage, bother.Voltage))

    ' The lists are compared as joined text. {1, 1, 1, 1, 0.9} becomes "1;1;1;1;0.9". A single
    ' differing slot reports the whole list as one pair of strings.
    Dim mystring As String = String.Join(";", Me.ChargeEfficiencies)
    Dim bothstring As String = String.Join(";", bother.ChargeEfficiencies)
    If mystring <> bothstring Then _
      intoDict.Add("Charge Efficiencies", New Pair(Of Object, Object)(mystring, bothstring))

    mystring = String.Join(";", Me.DischargeEfficiencies)
    bothstring = String.Join(";", bother.DischargeEfficiencies)
    If mystring <> bothstring Then _
      intoDict.Add("Discharge Efficiencies", New Pair(Of Object, Object)(mystring, bothstring))

    Return intoDict
  End Function

  ''' <summary>
  ''' Delegates to the = operator, which compares the base Specification and then every battery
  ''' field.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As BatterySpec = TryCast(obj, BatterySpec)
    Return other IsNot Nothing AndAlso Me = other
  End Function

  ''' <summary>
  ''' The base comparison gets the GUID map. The battery fields and lists must match exactly.
  ''' </summary>
  Public Overrides Overloads Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim bother As BatterySpec = TryCast(other, BatterySpec)
    If bother Is Nothing Then Return False

    If Not MyBase.Equals(other, idMap) Then Return False

    ' All scalar fields, including the complex voltage, must match exactly.
    If _
        Me._maxChargeRate <> bother._maxChargeRate OrElse _
        Me._maxDischargeRate <> bother._maxDischargeRate OrElse _
        Me._energyCap <> bother._energyCap OrElse _
        Me._minSOC <> bother._minSOC OrElse Me._maxSOC <> bother._maxSOC OrElse Me._desiredSOC <> bother._desiredSOC OrElse _
        Me._voltage <> bother._voltage _
        Then _
      Return False

    ' Both efficiency lists are compared item by item, in order.
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(Me.myChrgEffVals, bother.myChrgEffVals, Nothing) Then _
      Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(Me.myDischrgEffVals, bother.myDischrgEffVals, Nothing) Then _
      Return False

    Return True
  End Function

  ''' <summary>
  ''' The GUID is left to the base, which excludes it. All battery fields and both lists must
  ''' still match.
  ''' </summary>
  Public Overrides Overloads Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
    If Me Is other Then Return True

    Dim bother As BatterySpec = TryCast(other, BatterySpec)
    If bother Is Nothing Then Return False

    If Not MyBase.NonGUIDEquals(other) Then Return False

    If _
        Me._maxChargeRate <> bother._maxChargeRate OrElse _
        Me._maxDischargeRate <> bother._maxDischargeRate OrElse _
        Me._energyCap <> bother._energyCap OrElse _
        Me._minSOC <> bother._minSOC OrElse Me._maxSOC <> bother._maxSOC OrElse Me._desiredSOC <> bother._desiredSOC OrElse _
        Me._voltage <> bother._voltage _
        Then _
      Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(Me.myChrgEffVals, bother.myChrgEffVals, Nothing) Then _
      Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(Me.myDischrgEffVals, bother.myDischrgEffVals, Nothing) Then _
      Return False

    Return True
  End Function

  Public Shared Operator =(ByVal o1 As BatterySpec, ByVal o2 As BatterySpec) As Boolean
    ' Covers the case where both are the same instance, including both being Nothing, before any
    ' fields are read.
    If o1 Is o2 Then Return True
    ' The base fields are compared through Specification's own operator before the battery
    ' fields.
    If Not CType(o1, Specification) = CType(o2, Specification) Then Return False

    If _
        o1._maxChargeRate <> o2._maxChargeRate OrElse _
        o1._maxDischargeRate <> o2._maxDischargeRate OrElse _
        o1._energyCap <> o2._energyCap OrElse _
        o1._minSOC <> o2._minSOC OrElse o1._maxSOC <> o2._maxSOC OrElse o1._desiredSOC <> o2._desiredSOC OrElse _
        o1._voltage <> o2._voltage _
        Then _
      Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(o1.myChrgEffVals, o2.myChrgEffVals, Nothing) Then _
      Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(o1.myDischrgEffVals, o2.myDischrgEffVals, Nothing) Then _
      Return False

    Return True
  End Operator

  Public Shared Operator <>(ByVal o1 As BatterySpec, ByVal o2 As BatterySpec) As Boolean
    ' Defined as the exact negation of the = operator.
    Return Not o1 = o2
  End Operator

#End Region

#Region " SERIALIZATION "

  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Each value is written under its tag constant. Deserialize reads the same tags, so a
    ' renamed tag stops older archives from supplying that value.
    into.AddDouble(MAX_CHRG_RATE_TAG, _maxChargeRate)
    into.AddDouble(MAX_DSCHRG_RATE_TAG, _maxDischargeRate)
    into.AddDouble(ENG_CAP_TAG, _energyCap)
    into.AddObject(CHRG_EFF_TAG, myChrgEffVals)
    into.AddObject(DISCHRG_EFF_TAG, myDischrgEffVals)
    into.AddDouble(MIN_SOC_TAG, _minSOC)
    into.AddDouble(MAX_SOC_TAG, _maxSOC)
    into.AddDouble(DES_SOC_TAG, _desiredSOC)
    ' The voltage is stored as a complex value, so both the real and reactive parts round-trip.
    into.AddComplex(VOLT_TAG, _voltage)
    Return errLog
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Fields are assigned directly, so no Changing events, validation handlers or undo entries
    ' run during a load. Out-of-range stored values are only reported later by VerifyUsability.
    ' Missing rates and capacity default to 0, and a missing voltage defaults to zero.
    _maxChargeRate = from.ExtractDouble(MAX_CHRG_RATE_TAG, 0, errLog, StringID, "")
    _maxDischargeRate = from.ExtractDouble(MAX_DSCHRG_RATE_TAG, 0, errLog, StringID, "")
    _energyCap = from.ExtractDouble(ENG_CAP_TAG, 0, errLog, StringID, "")
    _voltage = from.ExtractComplex(VOLT_TAG, Complex.Zero, errLog, StringID, UtilFuncs.VoltageString(Complex.Zero, "No", "No", Nothing))

    Dim StartEffVersion As New Version(1, 0, 740, 0)
    If forAppVersion <= StartEffVersion Then
      Dim defeff As Double = from.ExtractDouble(CHRG_EFF_TAG, 1, errLog, StringID, "1.0 for all rates")
      ' Events are suspended while the list is rebuilt. The AddingItem and RemovingItem handlers
      ' below cancel every add and remove, and the AddedItem and RemovedItem handlers throw, so
      ' Clear and Add would not get through otherwise. Every SuspendEvents must be paired with
      ' ResumeEvents.
      myChrgEffVals.SuspendEvents()
      myChrgEffVals.Clear()
      myChrgEffVals.Add(defeff)
      myChrgEffVals.Add(defeff)
      myChrgEffVals.Add(defeff)
      myChrgEffVals.Add(defeff)
      myChrgEffVals.Add(defeff)
      myChrgEffVals.ResumeEvents()

      defeff = from.ExtractDouble(DISCHRG_EFF_TAG, 1, errLog, StringID, "1.0 for all rates")
      myDischrgEffVals.SuspendEvents()
      myDischrgEffVals.Clear()
      myDischrgEffVals.Add(defeff)
      myDischrgEffVals.Add(defeff)
      myDischrgEffVals.Add(defeff)
      myDischrgEffVals.Add(defeff)
      myDischrgEffVals.Add(defeff)
      myDischrgEffVals.ResumeEvents()
    Else
      ' Newer archives store the efficiency list as an object. It replaces the current contents
      ' while events are suspended, for the same reason as the older branch.
      Dim effs As IEnumerable(Of Double) = from.ExtractObject(Of IEnumerable(Of Double))(CHRG_EFF_TAG, StringID)
      myChrgEffVals.SuspendEvents()
      myChrgEffVals.Clear()
      effs.CopyTo(myChrgEffVals)
      ' A shorter stored list is padded to five by repeating its last value. For example, {0.9,
      ' 0.95, 0.97} becomes {0.9, 0.95, 0.97, 0.97, 0.97}. The padding needs at least one stored
      ' value. The loop only pads, so a longer stored list is kept as it is.
      Dim lasteff As Double = myChrgEffVals.Last
      While myChrgEffVals.Count < 5
        myChrgEffVals.Add(lasteff)
      End While
      myChrgEffVals.ResumeEvents()

      ' The discharge list is read under DISCHRG_EFF_TAG's exact string, the same key Serialize
      ' writes. Changing that string would stop existing archives from supplying their discharge
      ' values.
      effs = from.ExtractObject(Of IEnumerable(Of Double))(DISCHRG_EFF_TAG, StringID)
      myDischrgEffVals.SuspendEvents()
      myDischrgEffVals.Clear()
      effs.CopyTo(myDischrgEffVals)
      lasteff = myDischrgEffVals.Last
      While myDischrgEffVals.Count < 5
        myDischrgEffVals.Add(lasteff)
      End While
      myDischrgEffVals.ResumeEvents()
    End If

    ' These fallbacks match the constructor defaults of 0.1, 0.9 and 0.7. They are read after
    ' the efficiency lists, but each value has its own tag, so the order does not matter to the
    ' archive.
    _minSOC = from.ExtractDouble(MIN_SOC_TAG, 0.1, errLog, StringID, "")
    _maxSOC = from.ExtractDouble(MAX_SOC_TAG, 0.9, errLog, StringID, "")
    _desiredSOC = from.ExtractDouble(DES_SOC_TAG, 0.7, errLog, StringID, "")

    Return errLog
  End Function

#End Region

#Region " EVENT HANDLERS "

  ''' <summary>Handles the event where the container for charging efficiencies tries
  ''' to add or remove items -- i.e. when a row tries to get added or removed
  ''' to and from the dataview.  In this case, items cannot be added or removed
  ''' and the cancel event is raised (if not already).</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_AddingRemovingItem(ByVal sender As Object, _
                                          ByVal args As ModifyingListEventArgs(Of Double)) _
      Handles myChrgEffVals.AddingItem, _
      myChrgEffVals.RemovingItem
    ' The list length is fixed at DEF_CHRG_EFF_VALS.Count, which is five. Adds and removes are
    ' cancelled with an Error-category reason, so a grid row insert or delete is refused.
    args.CancelWithReason("The number of charging efficiency values allowed for a battery specification is fixed at " & _
                          DEF_CHRG_EFF_VALS.Count & ".  Values cannot be added or removed.", LogCategories.Error)
  End Sub

  ''' <summary>Handles the event where the container for charging efficiencies tries
  ''' to add or remove items -- i.e. when a row gets added or removed from the dataview.  
  ''' In this case, items should not be added or removed and so this method should
  ''' not get called.  An application error exception is thrown if the event
  ''' is handled here.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_AddedRemovedItem(ByVal sender As Object, _
                                   ByVal args As ModifiedListEventArgs(Of Double)) _
      Handles myChrgEffVals.AddedItem, _
        myChrgEffVals.RemovedItem
    ' This handler throws so that an add or remove that got past the cancel above shows up at
    ' once, instead of silently changing the slot count.
    Throw New Exceptions.ApplicationError("The number of charging efficiency values allowed for a battery specification is fixed at " & _
                                          DEF_CHRG_EFF_VALS.Count & _
                                          ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (AddedItem).")
  End Sub

  ''' <summary>Handles the event where the container for charging efficiencies tries
  ''' to move its items around in the list -- i.e. when a user tries to drag 
  ''' rows around in the dataview.  Items should not be moved in this
  ''' case.  A cancel event is issued (if not already).</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_MovingItem(ByVal sender As Object, _
                                       ByVal args As MovingListItemEventArgs(Of Double)) _
      Handles myChrgEffVals.MovingItem
    ' Slots are positional, with each index tied to one percentage label and one database
    ' column. Reordering would mislabel the values, so moves are cancelled.
    args.CancelWithReason("The charging efficiency values of a battery specification are in a predefined order and cannot be moved around.", LogCategories.Error)
  End Sub

  ''' <summary>Handles the event where the container for charging efficiencies moves
  ''' items around in the list  -- i.e. when a row gets moved around in the 
  ''' dataview.  Objects should not be moved like this, and so this
  ''' block should never be reached.  An application error is thrown if
  ''' this method is reached.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_MovedItem(ByVal sender As Object, _
                                      ByVal args As MovedListItemEventArgs(Of Double)) _
      Handles myChrgEffVals.MovedItem
    ' This is only reached if a move got past the MovingItem cancel. It throws so the fixed
    ' order is never silently changed.
    Throw New Exceptions.ApplicationError("The charging efficiency values of " & Me.GetTypeAndIDString & " are in a predefined order and cannot be moved around.  It should not have been possible to reach this block of code (MovedItem).")
  End Sub

  ''' <summary>Handles the event that charging efficiencies are trying to change.  In this case,
  ''' the event is stored and forwarded back to the cng item sender.  
  ''' This block strongly additional checks can go to ensure that the value change to be fostered is allowed.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_ChangingItem(ByVal sender As Object, _
                                            ByVal args As ModifyingListValueEventArgs(Of Double)) _
      Handles myChrgEffVals.ChangingItem
    If ChangingChargingEfficiencyEvent IsNot Nothing Then
      ' The slot index is shown as a percentage in steps of 25%. Index 0 gives 0%, index 3 gives
      ' 0.75 or 75%, and index 4 gives 100%. This matches the database columns ChargeEff0
      ' through ChargeEff100. The context string is only built when a handler is attached.
      args.Context = "Change of " & (args.Index * 0.25).ToString("p") & " charging efficiency of " & GetTypeAndIDString & _
                     " from " & args.CurrentValue.ToString("p") & _
                     " to " & args.NewValue.ToString("p") & "."
      RaiseEvent ChangingChargingEfficiency(Me, args)
    End If
  End Sub

  ''' <summary>Handles the event where an charging efficiency 
  ''' is about to be changed.  This block of code sends the event back to the changing item
  ''' sender.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_AfterChangingItem(ByVal sender As Object, _
                                            ByVal args As ModifyingListValueEventArgs(Of Double)) _
      Handles myChrgEffVals.AfterChangingItem
    RaiseEvent AfterChangingChargingEfficiency(Me, args)
  End Sub

  ''' <summary>Handles the event where  efficiency has been successfully updated.
  ''' This block stores and forwards the event to the modified item list
  ''' sender.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_ChangedItem(ByVal sender As Object, _
                                            ByVal args As ModifiedListValueEventArgs(Of Double)) _
      Handles myChrgEffVals.ChangedItem
    ' PropertyChanged is raised before the undo pack is resolved, so bindings refresh even when
    ' no pack is found.
    MyBase.RaisePropertyChanged("ChargeEfficiencies")
    ' An undo entry is recorded and ChangedChargingEfficiency is raised only when a pack can be
    ' resolved. The entry keeps the old value, the new value and the index, so undoing it
    ' restores just that slot.
    Dim undos As IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of Double)( _
        Me.myChrgEffVals, ChangedChargingEfficiencyEvent)
    If undos IsNot Nothing Then
      undos.Add(New UndoableListValueChange(Of Double)( _
          myChrgEffVals, args.OldValue, args.NewValue, args.Index, _
          "Change of " & (args.Index * 0.25).ToString("p") & " charging efficiency of " & Me.GetTypeAndIDString & _
          " from " & args.OldValue.ToString("p") & _
          " to " & args.NewValue.ToString("p") & "."))
      RaiseEvent ChangedChargingEfficiency(Me, New ModifiedListValueWithUndoEventArgs(Of Double)(args, undos))
    End If
  End Sub

  ''' <summary>Handles the event where the attempted modification of a battery spec's
  ''' efficiency is canceled.  If the even is to be handled, it should be 
  ''' broadcast to the sender.</summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">Arguments regarding the canceled event.</param>
  ''' <remarks></remarks>
  Private Sub myChrgEffVals_ChangeItemCanceled(ByVal sender As Object, _
                                            ByVal args As ModifyListValueCanceledEventArgs(Of Double)) _
      Handles myChrgEffVals.ChangeItemCanceled
    RaiseEvent ChangeChargingEfficiencyCanceled(Me, args)
  End Sub

  ''' <summary>Handles the event where the container for discharging efficiencies tries
  ''' to add or remove items -- i.e. when a row tries to get added to or removed
  ''' from the dataview.  In this case, items should not be added or removed.
  ''' A cancel event is issues (if not already).</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_AddingRemovingItem(ByVal sender As Object, _
                                          ByVal args As ModifyingListEventArgs(Of Double)) _
      Handles myDischrgEffVals.AddingItem, _
      myDischrgEffVals.RemovingItem
    ' The length is fixed at DEF_DISCHRG_EFF_VALS.Count, which is five. Adds and removes are
    ' cancelled with an Error-category reason.
    args.CancelWithReason("The number of discharging efficiency values allowed for a battery specification is fixed at " & _
                          DEF_DISCHRG_EFF_VALS.Count & ".  Values cannot be added or removed.", LogCategories.Error)
  End Sub

  ''' <summary>Handles the event where the container for discharging efficiencies tries
  ''' to add or remove items -- i.e. when a row gets added or removed from the dataview.  
  ''' In this case, items should not be added or removed and so this method should
  ''' not get called.  An application error exception is thrown if the event
  ''' is handled here.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_AddedRemovedItem(ByVal sender As Object, _
                                   ByVal args As ModifiedListEventArgs(Of Double)) _
      Handles myDischrgEffVals.AddedItem, _
        myDischrgEffVals.RemovedItem
    ' Throws so that an add or remove that slipped past the cancel cannot change the slot count
    ' unnoticed.
    Throw New Exceptions.ApplicationError("The number of discharging efficiency values allowed for a battery specification is fixed at " & _
                                          DEF_DISCHRG_EFF_VALS.Count & _
                                          ".  Values cannot be added or removed.  It should not have been possible to reach this block of code (AddedItem).")
  End Sub

  ''' <summary>Handles the event where the container for discharging efficiencies tries
  ''' to move its items around in the list -- i.e. when a user tries to drag 
  ''' rows around in the dataview.  Items should not be moved in this case.
  ''' A cancel event is issued (if not already).</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_MovingItem(ByVal sender As Object, _
                                       ByVal args As MovingListItemEventArgs(Of Double)) _
      Handles myDischrgEffVals.MovingItem
    ' Discharge slots are positional in the same way as the charge slots, so moves are
    ' cancelled.
    args.CancelWithReason("The discharging efficiency values of a battery specification are in a predefined order and cannot be moved around.", LogCategories.Error)
  End Sub

  ''' <summary>Handles the event where the container for discharging efficiencies moves
  ''' items around in the list  -- i.e. when a row gets moved around in the 
  ''' dataview.  Objects should not be moved like this, and so this
  ''' block should never be reached.  An application error is thrown if
  ''' this method is reached.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_MovedItem(ByVal sender As Object, _
                                      ByVal args As MovedListItemEventArgs(Of Double)) _
      Handles myDischrgEffVals.MovedItem
    ' This is only reached if a move got past the MovingItem cancel, and it throws to protect
    ' the fixed order.
    Throw New Exceptions.ApplicationError("The discharging efficiency values of " & Me.GetTypeAndIDString & " are in a predefined order and cannot be moved around.  It should not have been possible to reach this block of code (MovedItem).")
  End Sub

  ''' <summary>Handles the event that discharging efficiencies are trying to change.  In this case,
  ''' the event is stored and forwarded back to the cng item sender.  
  ''' This block strongly additional checks can go to ensure that the value change to be fostered is allowed.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_ChangingItem(ByVal sender As Object, _
                                               ByVal args As ModifyingListValueEventArgs(Of Double)) _
      Handles myDischrgEffVals.ChangingItem
    If ChangingDischargingEfficiencyEvent IsNot Nothing Then
      ' Index times 0.25 labels the slot from 0% to 100%, the same as for charging. For example,
      ' index 1 is shown as 25%.
      args.Context = "Change of " & (args.Index * 0.25).ToString("p") & " discharging efficiency of " & GetTypeAndIDString & _
                     " from " & args.CurrentValue.ToString("p") & _
                     " to " & args.NewValue.ToString("p") & "."
      RaiseEvent ChangingDischargingEfficiency(Me, args)
    End If
  End Sub

  ''' <summary>Handles the event where  discharging efficiency
  ''' is about to be changed.  This block of code sends the event back to the changing item
  ''' sender.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_AfterChangingItem(ByVal sender As Object, _
                                                 ByVal args As ModifyingListValueEventArgs(Of Double)) _
      Handles myDischrgEffVals.AfterChangingItem
    RaiseEvent AfterChangingDischargingEfficiency(Me, args)
  End Sub

  ''' <summary>Handles the event where  discharging efficiency has been successfully updated.
  ''' This block stores and forwards the event to the modified item list
  ''' sender.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_ChangedItem(ByVal sender As Object, _
                                            ByVal args As ModifiedListValueEventArgs(Of Double)) _
      Handles myDischrgEffVals.ChangedItem
    ' PropertyChanged is raised first so bindings refresh whether or not an undo pack resolves.
    ' The undo entry records the index together with the old and new values.
    MyBase.RaisePropertyChanged("DischargeEfficiencies")
    Dim undos As IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of Double)( _
        Me.myDischrgEffVals, ChangedDischargingEfficiencyEvent)
    If undos IsNot Nothing Then
      undos.Add(New UndoableListValueChange(Of Double)( _
          myDischrgEffVals, args.OldValue, args.NewValue, args.Index, _
          "Change of " & (args.Index * 0.25).ToString("p") & " discharging efficiency of " & Me.GetTypeAndIDString & _
          " from " & args.OldValue.ToString("p") & _
          " to " & args.NewValue.ToString("p") & "."))
      RaiseEvent ChangedDischargingEfficiency(Me, New ModifiedListValueWithUndoEventArgs(Of Double)(args, undos))
    End If
  End Sub

  ''' <summary>Handles the event where the attempted modification of a battery spec's
  ''' discharging efficiency is canceled.  If the even is to be handled, it should be 
  ''' broadcast to the sender.</summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">Arguments regarding the canceled event.</param>
  ''' <remarks></remarks>
  Private Sub myDischrgEffVals_ChangeItemCanceled(ByVal sender As Object, _
                                            ByVal args As ModifyListValueCanceledEventArgs(Of Double)) _
      Handles myDischrgEffVals.ChangeItemCanceled
    RaiseEvent ChangeDischargingEfficiencyCanceled(Me, args)
  End Sub

#Region " Variable Change Events "


  ''' <summary>Accepts the canceling maximum state of change event.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub me_ChangingMaxStateOfCharge(ByVal sender As BatterySpec, ByVal args As ModifyingValueEventArgs(Of Double)) _
      Handles Me.ChangingMaxStateOfCharge
    ' Each proposed value is tested against a new, empty log. Entries from other checks
    ' therefore cannot cancel this change; only what the new value itself produces counts.
    args.CancelIfErrors(TestMaxStateOfCharge(args.NewValue, Nothing))
  End Sub

  ''' <summary>Accepts the canceling minimum state of change event.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub me_ChangingMinStateOfCharge(ByVal sender As BatterySpec, ByVal args As ModifyingValueEventArgs(Of Double)) _
      Handles Me.ChangingMinStateOfCharge
    ' Tests the proposed minimum with a new log. A value of exactly 1 logs MIN_SOC_EQ_1, which
    ' is registered as a warning.
    args.CancelIfErrors(TestMinStateOfCharge(args.NewValue, Nothing))
  End Sub

  ''' <summary>Accepts the canceling desired state of change event.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub me_ChangingDesiredStateOfCharge(ByVal sender As BatterySpec, ByVal args As ModifyingValueEventArgs(Of Double)) _
      Handles Me.ChangingDesiredStateOfCharge
    ' Only the absolute range is tested here. For example, 0.95 is accepted even when the
    ' maximum is 0.9.
    args.CancelIfErrors(TestDesiredStateOfCharge(args.NewValue, Nothing))
  End Sub

  ''' <summary>Accepts the canceling charging efficiency event.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub me_ChangingChargingEfficiency(ByVal sender As BatterySpec, ByVal args As ModifyingValueEventArgs(Of Double)) _
      Handles Me.ChangingChargingEfficiency
    ' Screens each proposed charging efficiency with the same rules as CheckChargeEfficiencies.
    args.CancelIfErrors(TestChargeEfficiencies(args.NewValue, Nothing))
  End Sub

  ''' <summary>Accepts the canceling discharging efficiency event.</summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  ''' <remarks></remarks>
  Private Sub me_ChangingDischargingEfficiency(ByVal sender As BatterySpec, ByVal args As ModifyingValueEventArgs(Of Double)) _
      Handles Me.ChangingDischargingEfficiency
    ' Screens each proposed discharging efficiency with the same rules as
    ' CheckDischargeEfficiencies.
    args.CancelIfErrors(TestDischargeEfficiencies(args.NewValue, Nothing))
  End Sub


#End Region

#End Region

  ''' <summary>Registers the log entry prototypes used by this class.</summary>
  ''' <remarks></remarks>
  Shared Sub New()
    ' Prototypes are registered once per type, before any instance exists. The category sets the
    ' severity: zero rates are warnings, zero capacity is an error, and each out-of-range
    ' efficiency or state-of-charge value has its own category.
    LOGENTMGR.Prototype(ERRS.NEGATIVE_IN_POWER_CAP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} has a negative maximum charge rate.", _
        "The rates for both charge and discharge must be specified as non-negative numbers.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_IN_POWER_CAP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, _
        "{0} has a maximum charge rate value of zero.", _
        "Battery charge rate values should be greater than 0.  They can be equal to zero if you wish this to be an energy only battery.  However, be aware that such a battery will not be useful in the analyses carried out by the MDT.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_OUT_POWER_CAP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} has a negative maximum discharge rate.", _
        "The rates for both charge and discharge must be specified as non-negative numbers.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_OUT_POWER_CAP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, _
        "{0} has a maximum discharge rate value of zero.", _
        "Battery discharge rate values should be greater than 0.  They can be equal to zero if you wish this to be an energy only battery.  However, be aware that such a battery will not be useful in the analyses carried out by the MDT.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_ENERGY_CAP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} has a negative energy capacity.", _
        "The amount of energy stored by a battery must be a non-negative number.  The value can be 0 if you wish this to be a power only battery.  However, be aware that such a battery will not be useful in the analyses carried out by the MDT.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_ENERGY_CAP) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} has an energy capacity value of zero.", _
        "Battery energy capacity values must be greater than 0.  The MDT cannot make use of a power-only battery.  Numerical issues would result in the underlying simulation.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_CHARGE_EFF) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a negative charging efficiency value.", _
        "The charging efficiency must be specified as a non-negative number and should generally be positive.  A negative charging efficiency would effectively reverse the operation of the battery.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_CHARGE_EFF) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, _
        "{0} should not have a charging efficiency value of zero.", _
        "Battery charge efficiencies should be greater than 0.  A value of 0 renders the battery unchargeable and therefore practically useless as a storage device.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.CHARGE_EFF_GT_1) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a charging efficiency value greater than 1 (100%).", _
        "Battery charge efficiencies must be less than or equal to 1.  A value greater than 1 would effectively generate power out of thin air.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_DISCHARGE_EFF) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a negative discharging efficiency value.", _
        "The discharging efficiency must be specified as a non-negative number and should generally be positive.  A negative discharging efficiency would effectively reverse the operation of the battery.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.ZERO_DISCHARGE_EFF) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, _
        "{0} should not have a discharging efficiency value of zero.", _
        "Battery discharge efficiencies should be greater than 0.  A value of 0 renders the battery un-dischargeable and therefore practically useless as a device that can provide power.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.DISCHARGE_EFF_GT_1) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a discharging efficiency value greater than 1 (100%).", _
        "Battery discharge efficiencies must be less than or equal to 1.  A value greater than 1 would effectively generate power out of thin air.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.MIN_SOC_GT_1) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a minimum state of charge value greater than 1 (100%).", _
        "Battery state of charge values must be less than or equal to 1.  A value greater than 1 would indicate that the battery can at a minimum hold more energy than it is rated to hold.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.MIN_SOC_EQ_1) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, _
        "{0} should not have a minimum state of charge value equal to 1 (100%).", _
        "A minimum allowable state of charge of 100% would result in a battery that cannot be discharged.  If this is the intent, then you can safely ignore this warning.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.MAX_SOC_GT_1) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a maximum state of charge value greater than 1 (100%).", _
        "Battery state of charge values must be less than or equal to 1.  A value greater than 1 would indicate that the battery is capable of holding more energy than it is rated to hold.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.MAX_SOC_EQ_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, _
        "{0} should not have a maximum state of charge value equal to 0 (0%).", _
        "A maximum allowable state of charge of 0% would result in a battery that cannot be charged and therefore cannot ever provide any power either.  If this is the intent, then you can safely ignore this warning.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.DESIRED_SOC_GT_1) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a desired state of charge value greater than 1 (100%).", _
        "Battery state of charge values must be less than or equal to 1.  A value greater than 1 would indicate that it is desired that this battery hold more energy than it is rated to hold.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.MIN_SOC_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a minimum state of charge value less than 0 (0%).", _
        "Battery state of charge values must be greater than or equal to 0.  A value less than 0 would indicate that the battery can be discharged to less than 0 energy stored.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.MAX_SOC_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a maximum state of charge value less than 0 (0%).", _
        "Battery state of charge values must be greater than or equal to 0.  A value less than 0 would indicate that the battery can be discharged to less than 0 energy stored.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.DESIRED_SOC_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, _
        "{0} cannot have a desired state of charge value less than 0 (0%).", _
        "Battery state of charge values must be greater than or equal to 0.  A value less than 0 would indicate that it is desired that this battery can be discharged to less than 0 energy stored.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.MAX_SOC_LT_MIN_SOC) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a maximum state of charge value that is less than the minimum.", _
        "A maximum that is less than the minimum would result in logic errors in the battery controllers.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.DESIRED_SOC_LT_MIN_SOC) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a desired state of charge value that is less than the minimum.", _
        "A desired that is less than the minimum would result in logic errors in the battery controllers.", _
        New String() {"The type and name of this battery specification."})
    LOGENTMGR.Prototype(ERRS.DESIRED_SOC_GT_MAX_SOC) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, _
        "{0} cannot have a desired state of charge value that is greater than the maximum.", _
        "A desired that is greater than the maximum would result in logic errors in the battery controllers.", _
        New String() {"The type and name of this battery specification."})
    ' Runs only after every ERRS member has a prototype.
    LOGENTMGR.AssertEntityType(GetType(BatterySpec))
  End Sub

  ''' <summary>Construct a blank battery specification.</summary>
  ''' <remarks></remarks>
  Public Sub New()
    Me.New(String.Empty)
  End Sub

  ''' <summary>Constructs a batery specification with the given name.</summary>
  ''' <param name="name"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal name As String)
    MyBase.New(name)

    ' The defaults satisfy min ≤ desired ≤ max. Rates, capacity and voltage stay at zero until
    ' they are set.
    _minSOC = 0.1
    _maxSOC = 0.9
    _desiredSOC = 0.7

    ' Each list is built from the five-element default arrays, so a new spec starts with five
    ' slots at 1.0.
    myChrgEffVals = New ObservableBindingListWithUndo(Of Double)(DEF_CHRG_EFF_VALS, 0, Common.Collections.SortType.Unsorted)
    myDischrgEffVals = New ObservableBindingListWithUndo(Of Double)(DEF_DISCHRG_EFF_VALS, 0, Common.Collections.SortType.Unsorted)
  End Sub

  ''' <summary>Constructs a battery specification from data stored an a SQL database.</summary>
  ''' <param name="specRow">A data row containing battery information.</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal specRow As BatterySpecsRow)
    ' Builds the defaults first, then restores the stored GUID so the spec keeps its database
    ' identity.
    Me.New(specRow.StringID)
    Me.ResetUID(specRow.GUID)
    Me.Notes = specRow.Notes
    ' These public setters each create their own undo pack and raise Changing events, so stored
    ' values pass through the same validation handlers as user edits.
    Me.MaxChargeRate = specRow.MaxChargeRate
    Me.MaxDischargeRate = specRow.MaxDischargeRate

    ' Slots 0 to 4 take the columns suffixed 0, 25, 50, 75 and 100, matching the 25% step labels
    ' used in the change descriptions.
    Me.ChargeEfficiencies(0) = specRow.ChargeEff0
    Me.ChargeEfficiencies(1) = specRow.ChargeEff25
    Me.ChargeEfficiencies(2) = specRow.ChargeEff50
    Me.ChargeEfficiencies(3) = specRow.ChargeEff75
    Me.ChargeEfficiencies(4) = specRow.ChargeEff100

    Me.DischargeEfficiencies(0) = specRow.DischargeEff0
    Me.DischargeEfficiencies(1) = specRow.DischargeEff25
    Me.DischargeEfficiencies(2) = specRow.DischargeEff50
    Me.DischargeEfficiencies(3) = specRow.DischargeEff75
    Me.DischargeEfficiencies(4) = specRow.DischargeEff100

    Me.EnergyCapacity = specRow.EnergyCapacity
    ' The maximum is set before the minimum and desired values. Set-time tests check absolute
    ' range only, so this order does not cause relation-based cancellations.
    Me.MaxStateOfCharge = specRow.MaxStateOfCharge
    Me.MinStateOfCharge = specRow.MinStateOfCharge
    Me.DesiredStateOfCharge = specRow.DesiredStateOfCharge

    Me.OperationalCost = specRow.OpCost
    Me.Cost = specRow.Cost
    Me.Volume = specRow.Volume
    Me.Weight = specRow.Weight
    Me.UnitSystem = MDT.Specification.FindUnitSystem(specRow.UnitSystem)

    ' Voltage is assembled from separate real and reactive columns.
    Me.Voltage = New Complex(specRow.VoltageReal, specRow.VoltageReactive)
  End Sub

  ''' <summary>Copies a batery specification.</summary>
  ''' <param name="copy"></param>
  ''' <param name="copyUID">Set to true to copy the UID.  Otherwise, it ensures that a new, unique UID is generated.</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal copy As BatterySpec, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

    _minSOC = 0.1
    _maxSOC = 0.9
    _desiredSOC = 0.7

    ' Fields are copied directly, without events or undo entries, because the instance is still
    ' being built.
    _maxChargeRate = copy._maxChargeRate
    _maxDischargeRate = copy._maxDischargeRate

    _energyCap = copy._energyCap

    ' New list objects are built from the source lists. Later edits to either spec's lists do
    ' not reach the other.
    myChrgEffVals = New ObservableBindingListWithUndo(Of Double)( _
      copy.myChrgEffVals, Common.Collections.SortType.Unsorted)
    myDischrgEffVals = New ObservableBindingListWithUndo(Of Double)( _
      copy.myDischrgEffVals, Common.Collections.SortType.Unsorted)

    ' These overwrite the defaults set above with the source's values.
    _minSOC = copy._minSOC
    _maxSOC = copy._maxSOC
    _desiredSOC = copy._desiredSOC
    _voltage = copy._voltage
  End Sub

End Class
