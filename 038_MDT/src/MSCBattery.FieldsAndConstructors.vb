' Holds the stored settings, reflected property handles, validation log-entry templates and
' constructors of a battery entity that belongs to a microgrid sizing capability. Every stored
' value is a Boolean or Double with a default, and the copy constructor carries each one over
' after the base class has copied the shared entity data. The shared constructor fills a type-wide
' log manager with one template per ERRS member before any instance exists. The templates' wording
' sets the limits the values are checked against: costs, lifetimes and capacities at least 0,
' characteristics between 0 and 1, and a power/energy ratio above 0.
#Region "Imports"

Imports System.Reflection
Imports Common.Logging

#End Region

Partial Public Class MSCBattery
    Inherits MSCEntity

#Region "Properties"
    ''' <summary>
    ''' Each handle is looked up once for the whole type by the property name held in the tag
    ''' constant; passing EmptyTypes selects the parameterless property of that name, and reflection
    ''' yields Nothing if no such property exists. Shared field initializers run before the body of
    ''' the shared constructor.
    ''' </summary>
    Private Shared ReadOnly ALLOWPURCHASE_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(ALLOW_PUR_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly MUSTPURCHASE_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(MUST_PUR_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly ENERGYMAXCAPACITY_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(ENG_MAX_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly POWERMAXCAPACITY_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(POW_MAX_CAP_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly POWERMINCAPACITY_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(POW_MIN_CAP_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly ENERGYLIFETIME_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(ENG_LIFE_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly POWERLIFETIME_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(POW_LIFE_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly ENERGYFIXEDCOST_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(ENG_FIXED_COST_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly POWERFIXEDCOST_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(POW_FIXED_COST_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly ENERGYFIXEDMAINTENANCE_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(ENG_FIXED_MAINT_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly POWERFIXEDMAINTENANCE_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(POW_FIXED_MAINT_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly ENERGYVARIABLECOST_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(ENG_VAR_COST_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly POWERVARIABLECOST_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(POW_VAR_COST_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly FLOWBATTERYEFFCHARGE_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(FLOW_BAT_EFF_CHRG_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly FLOWBATTERYEFFDISCHARGE_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(FLOW_BAT_EFF_DISCHRG_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly FLOWBATTERYEFFDECAY_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(FLOW_BAT_EFF_DECAY_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly FLOWBATTERYMINSTATEOFCHARGE_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(FLOW_BAT_MIN_SOC_TAG, System.Type.EmptyTypes)
    Private Shared ReadOnly POWERENERGYRATIO_PROP As PropertyInfo = GetType(MSCBattery).GetProperty(POW_ENG_RAT_TAG, System.Type.EmptyTypes)
#End Region

    ''' <summary>
    ''' Each instance holds whatever Driver.INSTANCE returns when the object is built. WithEvents
    ''' allows Handles clauses in this class to attach to that object's events.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

#Region "Private declarations"

#Region "Storage"
    ''' <summary>
    ''' Both purchase flags start False, so a new battery avoids the "Must Purchase" warning and
    ''' error templates. Those templates fire when must-purchase is set together with a zero minimum
    ''' or with purchase not allowed.
    ''' </summary>
    Private _allowPurchase As Boolean = False
    Private _mustPurchase As Boolean = False
    Private _energyMaxCapacity As Double = 0
    ''' <summary>
    ''' Lifetime defaults to 20, while every cost and capacity starts at 0. A battery built without
    ''' settings therefore passes all of the non-negative checks.
    ''' </summary>
    Private _energyLifetime As Double = 20
    Private _energyFixedCost As Double = 0
    Private _energyFixedMaintenance As Double = 0
    Private _energyVariableCost As Double = 0

    ''' <summary>
    ''' Minimum and maximum power both start at 0. Because 0 &gt; 0 is false, the
    ''' POWERMIN_GT_POWERMAX condition does not hold at construction.
    ''' </summary>
    Private _powerMinCapacity As Double = 0
    Private _powerMaxCapacity As Double = 0
    Private _powerLifetime As Double = 20
    Private _powerFixedCost As Double = 0
    Private _powerFixedMaintenance As Double = 0
    Private _powerVariableCost As Double = 0

    ''' <summary>
    ''' Charge and discharge efficiencies default to 1, decay and minimum state of charge to 0, and
    ''' the ratio to 1. Each default sits inside the 0 to 1 range, and the ratio is strictly above
    ''' 0, as the templates below require.
    ''' </summary>
    Private _flowBatteryEffCharge As Double = 1
    Private _flowBatteryEffDischarge As Double = 1
    Private _flowBatteryEffDecay As Double = 0
    Private _flowBatteryMinStateOfCharge As Double = 0
    Private _powerEnergyRatio As Double = 1
#End Region

#End Region

#Region "Type-specific Log Entry Management"
    ''' <summary>
    ''' Belongs only to MSCBattery. MSCEntity declares its own private manager of the same name, and
    ''' private shared members are not inherited, so the two never collide.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MSCBattery), False)

    ''' <summary>
    ''' Keys each template by an ERRS member converted to Integer. Each template gets a category, a
    ''' message whose {0} is filled with the battery's type and name, an explanatory text and a
    ''' description of that one argument. All templates are stored before the final AssertEntityType
    ''' call on this type.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.ENERGYFIXEDCOST_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative fixed cost.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.ENERGYVARIABLECOST_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative variable cost.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.ENERGYMAINTCOST_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative maintenance cost.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.ENERGYLIFETIME_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative lifetime.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.ENERGYMAXPURCHASE_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative maximum purchase allowed.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.POWERFIXEDCOST_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative fixed cost.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.POWERVARIABLECOST_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative variable cost.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.POWERMAINTCOST_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative maintenance cost.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.POWERLIFETIME_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative lifetime.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.POWERMAXPURCHASE_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative maximum purchase allowed.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.POWERMINPURCHASE_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative minimum purchase allowed.", "All battery values must be greater than or equal to 0.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        ' This is a relational rule between two values, not a sign check. For example, a minimum
        ' of 5 with a maximum of 3 breaks it, while 3 with 3 passes.
        LOGENTMGR.Prototype(ERRS.POWERMIN_GT_POWERMAX) = MakePrototype(LogCategories.Error, "{0} cannot have a minimum power purchase that is greater than the maximum.", "The maximum power purchase allowed must be greater than or equal to the minimum", New String() {"The type and name of this battery."})
        ' The eight efficiency, charge-loss and minimum state-of-charge templates pair up as
        ' below-0 and above-1 checks, so each of these values has to fall in the closed range 0 to
        ' 1.
        LOGENTMGR.Prototype(ERRS.CHARGINGEFF_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative charging efficiency.", "All battery characteristic values must be greater than or equal to 0 and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.DISCHARGINGEFF_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative discharging efficiency.", "All battery characteristic values must be greater than or equal to 0.  and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.CHARGELOST_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative fraction of charge lost.", "All battery characteristic values must be greater than or equal to 0.  and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.MINSTATEOFCHARGE_LT_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative minimum state of charge.", "All battery characteristic values must be greater than or equal to 0 and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.CHARGINGEFF_GT_1) = MakePrototype(LogCategories.Error, "{0} cannot have a charging efficiency greater than 1.", "All battery characteristic values must be greater than or equal to 0 and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.DISCHARGINGEFF_GT_1) = MakePrototype(LogCategories.Error, "{0} cannot have a discharging efficiency greater than 1.", "All battery characteristic values must be greater than or equal to 0.  and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.CHARGELOST_GT_1) = MakePrototype(LogCategories.Error, "{0} cannot have a fraction of charge lost greater than 1.", "All battery characteristic values must be greater than or equal to 0.  and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        LOGENTMGR.Prototype(ERRS.MINSTATEOFCHARGE_GT_1) = MakePrototype(LogCategories.Error, "{0} cannot have a minimum state of charge greater than 1.", "All battery characteristic values must be greater than or equal to 0 and less than or equal to 1.  Negative values are not allowed.", New String() {"The type and name of this battery."})
        ' This is the only strict bound. A ratio of 0 is rejected, while every other value is
        ' allowed to equal 0.
        LOGENTMGR.Prototype(ERRS.POWERENERGYRATIO_LTE_0) = MakePrototype(LogCategories.Error, "{0} cannot have a negative or zero power/energy ratio.", "Battery Power/Energy Ratio must be greater than 0 Values less than or equal to 0 are not allowed.", New String() {"The type and name of this battery."})
        ' This is the only template with Warning category. A must-purchase battery with a minimum
        ' of 0 is still accepted, because buying 0 units is possible, but it effectively acts as
        ' an optional purchase.
        LOGENTMGR.Prototype(ERRS.MUST_PURCHASE_0_MIN) = MakePrototype(LogCategories.Warning, "{0} is marked ""Must Purchase"" but has a minimum purchase quantity of 0.", "Typically, if marked ""Must Purchase"", a minimum greater than 0 would be used to avoid an effective decision to not purchase by selecting a quantity of 0 instead.", New String() {"The type and name of this battery."})
        ' This is the contradictory flag combination, logged as an error.
        LOGENTMGR.Prototype(ERRS.MUST_PURCHASE_NO_ALLOW) = MakePrototype(LogCategories.Error, "{0} is marked ""Must Purchase"" and also marked ""Do Not Allow Purchase"". This is a contradiction.", "If purchase is not allowed, then the ""Must Purchase"" property must not be set.", New String() {"The type and name of this battery."})
        LOGENTMGR.AssertEntityType(GetType(MSCBattery))
    End Sub
#End Region

    ''' <summary>
    ''' Members take consecutive values from 0 in declaration order, and those integers are the
    ''' template keys. For example, MUST_PURCHASE_NO_ALLOW is 21 and MUST_PURCHASE_0_MIN is 22, even
    ''' though their templates are assigned in the opposite order. Inserting or removing a member
    ''' shifts the key of every member after it.
    ''' </summary>
    Private Enum ERRS
        ENERGYFIXEDCOST_LT_0
        ENERGYVARIABLECOST_LT_0
        ENERGYMAINTCOST_LT_0
        ENERGYLIFETIME_LT_0
        ENERGYMAXPURCHASE_LT_0
        POWERFIXEDCOST_LT_0
        POWERVARIABLECOST_LT_0
        POWERMAINTCOST_LT_0
        POWERLIFETIME_LT_0
        POWERMAXPURCHASE_LT_0
        POWERMINPURCHASE_LT_0
        POWERMIN_GT_POWERMAX
        CHARGINGEFF_LT_0
        DISCHARGINGEFF_LT_0
        CHARGELOST_LT_0
        MINSTATEOFCHARGE_LT_0
        CHARGINGEFF_GT_1
        DISCHARGINGEFF_GT_1
        CHARGELOST_GT_1
        MINSTATEOFCHARGE_GT_1
        POWERENERGYRATIO_LTE_0
        MUST_PURCHASE_NO_ALLOW
        MUST_PURCHASE_0_MIN
    End Enum

    'Defaults
    Public Sub New()
        ' Passes Nothing as the capability. MSCEntity then passes Nothing as the site, and every
        ' field keeps its initializer default.
        Me.New(Nothing, String.Empty)
    End Sub

    Public Sub New(ByVal mg As MicrogridSizingCapability)
        ' Passes an empty name and a capability that may be Nothing.
        Me.New(mg, String.Empty)
    End Sub

    Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal name As String)
        MyBase.New(mg, name)
    End Sub

    ''' <summary>
    ''' Reads copy.MicrogridSizingCapability, so copy has to be non-Nothing. The clone ends up
    ''' attached to the same capability as its source.
    ''' </summary>
    Public Sub New(ByVal copy As MSCBattery, Optional copyUID As Boolean = False)
        Me.New(copy, copy.MicrogridSizingCapability, copyUID)
    End Sub

    ''' <summary>
    ''' Copies into the capability given by forMG, whose Site the MSCEntity copy constructor reads,
    ''' so forMG must be non-Nothing here, unlike in the name-based constructors. Field initializers
    ''' run after MyBase.New, and the assignments below then overwrite them. A storage field left
    ''' out of this list would silently revert to its default in copies.
    ''' </summary>
    Public Sub New(ByVal copy As MSCBattery, ByVal forMG As MicrogridSizingCapability,
                   Optional copyUID As Boolean = False)
        ' copyUID is only forwarded to the base class; this class reads no identity of its own.
        MyBase.New(copy, forMG, copyUID)
        ' All copied values are Boolean or Double, so the clone gets independent values. Changing
        ' one afterwards never affects the source battery.
        _allowPurchase = copy._allowPurchase
        _mustPurchase = copy._mustPurchase
        _energyMaxCapacity = copy._energyMaxCapacity
        _energyLifetime = copy._energyLifetime
        _energyFixedCost = copy._energyFixedCost
        _energyFixedMaintenance = copy._energyFixedMaintenance
        _energyVariableCost = copy._energyVariableCost

        ' Maximum is copied before minimum, and the order does not matter because no check runs
        ' between the assignments.
        _powerMaxCapacity = copy._powerMaxCapacity
        _powerMinCapacity = copy._powerMinCapacity
        _powerLifetime = copy._powerLifetime
        _powerFixedCost = copy._powerFixedCost
        _powerFixedMaintenance = copy._powerFixedMaintenance
        _powerVariableCost = copy._powerVariableCost

        ' The battery characteristics and the power/energy ratio are copied last and exactly as
        ' stored, so out-of-range values in the source carry over to the clone.
        _flowBatteryEffCharge = copy._flowBatteryEffCharge
        _flowBatteryEffDischarge = copy._flowBatteryEffDischarge
        _flowBatteryEffDecay = copy._flowBatteryEffDecay
        _flowBatteryMinStateOfCharge = copy._flowBatteryMinStateOfCharge
        _powerEnergyRatio = copy._powerEnergyRatio
    End Sub

#Region "Serialization"
#Region "Energy"
#End Region

#Region "Power"
#End Region

#Region "Battery"
#End Region

#End Region

End Class
