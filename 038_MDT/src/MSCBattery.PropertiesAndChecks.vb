Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

Partial Public Class MSCBattery
    Inherits MSCEntity

#Region "Properties"

    ''' <summary>Get whether the target is mandatory to the study..</summary>
    <EventAffiliatedValue>
    Public Overloads Property MustPurchase As Boolean
        Get
            ' The getter returns the backing field directly. Reading never makes an undo record or
            ' raises an event; only the setters do.
            Return _mustPurchase
        End Get
        Set(value As Boolean)
            ' Plain assignment goes through the indexed overload with a fresh UndoPack(""). Every
            ' change made this way is still undoable and raises the same Changing, AfterChanging,
            ' Changed and Canceled events. Callers that already hold an undo pack should assign
            ' through the indexed form so the change is recorded in their pack.
            MustPurchase(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Boolean
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property MustPurchase(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            ' Assigning the current value does nothing. No undo entry is made, no events are
            ' raised and no property-changed notification is sent. Unlike the Double setters, this
            ' call passes neither StringID nor a Reset callback. The BuildChangeDescription
            ' arguments are evaluated before the change runs, so the description holds the old
            ' value and the new one.
            If value <> _mustPurchase Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, MUST_PUR_TAG, _mustPurchase, value, ChangingMustPurchaseEvent, AfterChangingMustPurchaseEvent, ChangedMustPurchaseEvent, ChangeMustPurchaseCanceledEvent, Sub(s As String) RaisePropertyChanged(s), MUSTPURCHASE_PROP, "must investments change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Boolean)("Must Investments", Me, MustPurchase, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the Maximum Capacity Allowed of the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property EnergyMaxCapacity As Double
        Get
            Return _energyMaxCapacity
        End Get
        Set(ByVal value As Double)
            EnergyMaxCapacity(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property EnergyMaxCapacity(undos As IUndoPack) As Double
        Set(value As Double)
            ' Every Double setter below follows this pattern. The arguments are the tag, the
            ' current field, the new value, a Reset callback, the four change events, a
            ' property-name constant, an undo label and a description. Keep that order, and keep
            ' each Reset callback paired with its own field. The names do not always match:
            ' EnergyMaxCapacity uses ResetEnergyMaxPurchase. The guard is an exact Double
            ' inequality, so even a tiny rounding difference counts as a change. Because NaN <>
            ' NaN is True, a NaN assignment always passes the guard. The setter itself does not
            ' reject negative input; the Test functions only log negative values.
            If value <> _energyMaxCapacity Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, ENG_MAX_TAG, _energyMaxCapacity, value, Sub(v As Double) ResetEnergyMaxPurchase(v), ChangingEnergyMaxCapacityEvent, AfterChangingEnergyMaxCapacityEvent, ChangedEnergyMaxCapacityEvent, ChangeEnergyMaxCapacityCanceledEvent, Sub(s As String) RaisePropertyChanged(s), ENERGYMAXCAPACITY_PROP, "energy max purchase change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Energy Max Purchase", Me, EnergyMaxCapacity, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the Lifetime of the battery in years.</summary>
    <EventAffiliatedValue>
    Public Overloads Property EnergyLifetime As Double
        Get
            Return _energyLifetime
        End Get
        Set(ByVal value As Double)
            EnergyLifetime(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property EnergyLifetime(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback for _energyLifetime is ResetEnergyLifetime. The summary gives the
            ' unit as years.
            If value <> _energyLifetime Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, ENG_LIFE_TAG, _energyLifetime, value, Sub(v As Double) ResetEnergyLifetime(v), ChangingEnergyLifetimeEvent, AfterChangingEnergyLifetimeEvent, ChangedEnergyLifetimeEvent, ChangeEnergyLifetimeCanceledEvent, Sub(s As String) RaisePropertyChanged(s), ENERGYLIFETIME_PROP, "energy lifetime change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Energy Lifetime", Me, EnergyLifetime, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the cost upfront (not variable cost included) to purchase the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property EnergyFixedCost As Double
        Get
            Return _energyFixedCost
        End Get
        Set(ByVal value As Double)
            EnergyFixedCost(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property EnergyFixedCost(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback for _energyFixedCost is ResetEnergyFixedCost. TestEnergyFixedCost
            ' reports negative values separately.
            If value <> _energyFixedCost Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, ENG_FIXED_COST_TAG, _energyFixedCost, value, Sub(v As Double) ResetEnergyFixedCost(v), ChangingEnergyFixedCostEvent, AfterChangingEnergyFixedCostEvent, ChangedEnergyFixedCostEvent, ChangeEnergyFixedCostCanceledEvent, Sub(s As String) RaisePropertyChanged(s), ENERGYFIXEDCOST_PROP, "energy fixed cost change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Energy Fixed Cost", Me, EnergyFixedCost, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the annual upkeep cost of the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property EnergyFixedMaintenance As Double
        Get
            Return _energyFixedMaintenance
        End Get
        Set(ByVal value As Double)
            EnergyFixedMaintenance(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property EnergyFixedMaintenance(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback for _energyFixedMaintenance is ResetEnergyMaintCost. Keep it in
            ' step with CheckEnergyMaintCost when renaming.
            If value <> _energyFixedMaintenance Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, ENG_FIXED_MAINT_TAG, _energyFixedMaintenance, value, Sub(v As Double) ResetEnergyMaintCost(v), ChangingEnergyFixedMaintenanceEvent, AfterChangingEnergyFixedMaintenanceEvent, ChangedEnergyFixedMaintenanceEvent, ChangeEnergyFixedMaintenanceCanceledEvent, Sub(s As String) RaisePropertyChanged(s), ENERGYFIXEDMAINTENANCE_PROP, "energy maintenance cost change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Energy Maintenance Cost", Me, EnergyFixedMaintenance, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the variable cost to purchase the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property EnergyVariableCost As Double
        Get
            Return _energyVariableCost
        End Get
        Set(ByVal value As Double)
            EnergyVariableCost(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property EnergyVariableCost(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback for _energyVariableCost is ResetEnergyVariableCost.
            If value <> _energyVariableCost Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, ENG_VAR_COST_TAG, _energyVariableCost, value, Sub(v As Double) ResetEnergyVariableCost(v), ChangingEnergyVariableCostEvent, AfterChangingEnergyVariableCostEvent, ChangedEnergyVariableCostEvent, ChangeEnergyVariableCostCanceledEvent, Sub(s As String) RaisePropertyChanged(s), ENERGYVARIABLECOST_PROP, "energy variable cost change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Energy Variable Cost", Me, EnergyVariableCost, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the Maximum Capacity Allowed of the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property PowerMaxCapacity As Double
        Get
            Return _powerMaxCapacity
        End Get
        Set(ByVal value As Double)
            PowerMaxCapacity(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property PowerMaxCapacity(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback for PowerMaxCapacity is ResetPowerMaxPurchase. The undo label and
            ' description call it "Maximum Capacity Allowed", without "power".
            If value <> _powerMaxCapacity Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, POW_MAX_CAP_TAG, _powerMaxCapacity, value, Sub(v As Double) ResetPowerMaxPurchase(v), ChangingPowerMaxCapacityEvent, AfterChangingPowerMaxCapacityEvent, ChangedPowerMaxCapacityEvent, ChangePowerMaxCapacityCanceledEvent, Sub(s As String) RaisePropertyChanged(s), POWERMAXCAPACITY_PROP, "maximum capacity allowed change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Maximum Capacity Allowed", Me, PowerMaxCapacity, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the Minimum Capacity Allowed of the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property PowerMinCapacity As Double
        Get
            Return _powerMinCapacity
        End Get
        Set(ByVal value As Double)
            PowerMinCapacity(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property PowerMinCapacity(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback for PowerMinCapacity is ResetPowerMinPurchase. The label is
            ' "Minimum Capacity Allowed".
            If value <> _powerMinCapacity Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, POW_MIN_CAP_TAG, _powerMinCapacity, value, Sub(v As Double) ResetPowerMinPurchase(v), ChangingPowerMinCapacityEvent, AfterChangingPowerMinCapacityEvent, ChangedPowerMinCapacityEvent, ChangePowerMinCapacityCanceledEvent, Sub(s As String) RaisePropertyChanged(s), POWERMINCAPACITY_PROP, "minimum capacity allowed change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Minimum Capacity Allowed", Me, PowerMinCapacity, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the Lifetime of the battery in years.</summary>
    <EventAffiliatedValue>
    Public Overloads Property PowerLifetime As Double
        Get
            Return _powerLifetime
        End Get
        Set(ByVal value As Double)
            PowerLifetime(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property PowerLifetime(undos As IUndoPack) As Double
        Set(value As Double)
            ' The label and description say "Equipment Lifetime", not "Power Lifetime". Search by
            ' these strings when matching UI or log text to this property.
            If value <> _powerLifetime Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, POW_LIFE_TAG, _powerLifetime, value, Sub(v As Double) ResetPowerLifetime(v), ChangingPowerLifetimeEvent, AfterChangingPowerLifetimeEvent, ChangedPowerLifetimeEvent, ChangePowerLifetimeCanceledEvent, Sub(s As String) RaisePropertyChanged(s), POWERLIFETIME_PROP, "equipment lifetime change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Equipment Lifetime", Me, PowerLifetime, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the cost upfront (not variable cost included) to purchase the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property PowerFixedCost As Double
        Get
            Return _powerFixedCost
        End Get
        Set(ByVal value As Double)
            PowerFixedCost(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property PowerFixedCost(undos As IUndoPack) As Double
        Set(value As Double)
            ' The label for PowerFixedCost is "Upfront Fixed Capital Cost".
            If value <> _powerFixedCost Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, POW_FIXED_COST_TAG, _powerFixedCost, value, Sub(v As Double) ResetPowerFixedCost(v), ChangingPowerFixedCostEvent, AfterChangingPowerFixedCostEvent, ChangedPowerFixedCostEvent, ChangePowerFixedCostCanceledEvent, Sub(s As String) RaisePropertyChanged(s), POWERFIXEDCOST_PROP, "upfront fixed capital cost change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Upfront Fixed Capital Cost", Me, PowerFixedCost, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the annual upkeep cost of the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property PowerFixedMaintenance As Double
        Get
            Return _powerFixedMaintenance
        End Get
        Set(ByVal value As Double)
            PowerFixedMaintenance(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property PowerFixedMaintenance(undos As IUndoPack) As Double
        Set(value As Double)
            ' The label for PowerFixedMaintenance is "Annual Maintenance Cost". Its Reset callback
            ' is ResetPowerMaintCost.
            If value <> _powerFixedMaintenance Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, POW_FIXED_MAINT_TAG, _powerFixedMaintenance, value, Sub(v As Double) ResetPowerMaintCost(v), ChangingPowerFixedMaintenanceEvent, AfterChangingPowerFixedMaintenanceEvent, ChangedPowerFixedMaintenanceEvent, ChangePowerFixedMaintenanceCanceledEvent, Sub(s As String) RaisePropertyChanged(s), POWERFIXEDMAINTENANCE_PROP, "annual maintenance cost change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Annual Maintenance Cost", Me, PowerFixedMaintenance, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the variable cost to purchase the battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property PowerVariableCost As Double
        Get
            Return _powerVariableCost
        End Get
        Set(ByVal value As Double)
            PowerVariableCost(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property PowerVariableCost(undos As IUndoPack) As Double
        Set(value As Double)
            ' The label for PowerVariableCost is "Upfront Variable Capital Cost".
            If value <> _powerVariableCost Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, POW_VAR_COST_TAG, _powerVariableCost, value, Sub(v As Double) ResetPowerVariableCost(v), ChangingPowerVariableCostEvent, AfterChangingPowerVariableCostEvent, ChangedPowerVariableCostEvent, ChangePowerVariableCostCanceledEvent, Sub(s As String) RaisePropertyChanged(s), POWERVARIABLECOST_PROP, "upfront variable capital cost change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Upfront Variable Capital Cost", Me, PowerVariableCost, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the efficiency to charge battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property FlowBatteryEffCharge As Double
        Get
            Return _flowBatteryEffCharge
        End Get
        Set(ByVal value As Double)
            FlowBatteryEffCharge(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property FlowBatteryEffCharge(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback is ResetChargingEfficiency. No Check or Test function in this
            ' file covers this value.
            If value <> _flowBatteryEffCharge Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, FLOW_BAT_EFF_CHRG_TAG, _flowBatteryEffCharge, value, Sub(v As Double) ResetChargingEfficiency(v), ChangingFlowBatteryEffChargeEvent, AfterChangingFlowBatteryEffChargeEvent, ChangedFlowBatteryEffChargeEvent, ChangeFlowBatteryEffChargeCanceledEvent, Sub(s As String) RaisePropertyChanged(s), FLOWBATTERYEFFCHARGE_PROP, "charging efficiency change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Charging Efficiency", Me, FlowBatteryEffCharge, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the efficiency to discharge battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property FlowBatteryEffDischarge As Double
        Get
            Return _flowBatteryEffDischarge
        End Get
        Set(ByVal value As Double)
            FlowBatteryEffDischarge(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property FlowBatteryEffDischarge(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback is ResetDischargingEfficiency. No Check or Test function in this
            ' file covers this value.
            If value <> _flowBatteryEffDischarge Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, FLOW_BAT_EFF_DISCHRG_TAG, _flowBatteryEffDischarge, value, Sub(v As Double) ResetDischargingEfficiency(v), ChangingFlowBatteryEffDischargeEvent, AfterChangingFlowBatteryEffDischargeEvent, ChangedFlowBatteryEffDischargeEvent, ChangeFlowBatteryEffDischargeCanceledEvent, Sub(s As String) RaisePropertyChanged(s), FLOWBATTERYEFFDISCHARGE_PROP, "discharging efficiency change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Discharging Efficiency", Me, FlowBatteryEffDischarge, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the charge lost (%) per hour-of-storage .</summary>
    <EventAffiliatedValue>
    Public Overloads Property FlowBatteryEffDecay As Double
        Get
            Return _flowBatteryEffDecay
        End Get
        Set(ByVal value As Double)
            FlowBatteryEffDecay(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property FlowBatteryEffDecay(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback is ResetChargeLost. The value is stored exactly as given, with no
            ' scaling applied here.
            If value <> _flowBatteryEffDecay Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, FLOW_BAT_EFF_DECAY_TAG, _flowBatteryEffDecay, value, Sub(v As Double) ResetChargeLost(v), ChangingFlowBatteryEffDecayEvent, AfterChangingFlowBatteryEffDecayEvent, ChangedFlowBatteryEffDecayEvent, ChangeFlowBatteryEffDecayCanceledEvent, Sub(s As String) RaisePropertyChanged(s), FLOWBATTERYEFFDECAY_PROP, "Fraction of Energy Lost per Hour", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("fraction of energy lost per hour", Me, FlowBatteryEffDecay, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the minimum state of charge level of flow battery.</summary>
    <EventAffiliatedValue>
    Public Overloads Property FlowBatteryMinStateOfCharge As Double
        Get
            Return _flowBatteryMinStateOfCharge
        End Get
        Set(ByVal value As Double)
            FlowBatteryMinStateOfCharge(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property FlowBatteryMinStateOfCharge(undos As IUndoPack) As Double
        Set(value As Double)
            ' The Reset callback is ResetMinStateOfCharge. The value is stored exactly as given.
            If value <> _flowBatteryMinStateOfCharge Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, FLOW_BAT_MIN_SOC_TAG, _flowBatteryMinStateOfCharge, value, Sub(v As Double) ResetMinStateOfCharge(v), ChangingFlowBatteryMinStateOfChargeEvent, AfterChangingFlowBatteryMinStateOfChargeEvent, ChangedFlowBatteryMinStateOfChargeEvent, ChangeFlowBatteryMinStateOfChargeCanceledEvent, Sub(s As String) RaisePropertyChanged(s), FLOWBATTERYMINSTATEOFCHARGE_PROP, "minimum state of charge change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Minimum State of Charge", Me, FlowBatteryMinStateOfCharge, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>Get the rating of the power converter RM is the ratio of the power rating (measured in kW) of the power converter divided by the energy rating (measured in kWh) of the battery bank.</summary>
    <EventAffiliatedValue>
    Public Overloads Property PowerEnergyRatio As Double
        Get
            Return _powerEnergyRatio
        End Get
        Set(ByVal value As Double)
            PowerEnergyRatio(New UndoPack("")) = value
        End Set
    End Property

    ''' <remarks>
    ''' This section implements the common functions for setting the respective property of type Double
    ''' <paramref name="value"/> should be the value to assign to the property.
    ''' </remarks>
    Public Overloads WriteOnly Property PowerEnergyRatio(undos As IUndoPack) As Double
        Set(value As Double)
            ' As an example, a 50 kW converter on a 200 kWh battery bank gives 50 / 200 = 0.25.
            ' The ratio is stored as entered. Nothing here derives it from PowerMaxCapacity or
            ' EnergyMaxCapacity, and changing those does not update it.
            If value <> _powerEnergyRatio Then _
                                UndoManager.ExecuteUndoablePropertyChange(Me, StringID, POW_ENG_RAT_TAG, _powerEnergyRatio, value, Sub(v As Double) ResetPowerEnergyRatio(v), ChangingPowerEnergyRatioEvent, AfterChangingPowerEnergyRatioEvent, ChangedPowerEnergyRatioEvent, ChangePowerEnergyRatioCanceledEvent, Sub(s As String) RaisePropertyChanged(s), POWERENERGYRATIO_PROP, "power/energy ratio change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Power/Energy Ratio", Me, PowerEnergyRatio, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' An MSCBattery cannot be installed as a standalone entity into an MSC. This 
    ''' operation will raise an exception.
    ''' </summary>
    ''' <param name="into">Data entity (<c>MicrogridSizingCapability</c>) for MSC.</param>
    ''' <param name="undos">The undo pack to track the change (nothing if not recording undo).</param>
    Public Overrides Sub Install(ByVal into As MicrogridSizingCapability, Optional ByVal undos As IUndoPack = Nothing)
        ' This always throws, whatever into and undos hold. Nothing is recorded in undos before
        ' the throw.
        Throw New ApplicationError("Cannot install an MSC battery directly into an MSC.")
    End Sub

    ''' <summary>
    ''' An MSCBattery cannot be installed as a standalone entity into a site. This operation
    ''' will raise an exception.
    ''' </summary>
    ''' <param name="into">Data entity (<c>Site</c>) for the site.</param>
    ''' <param name="undos">The undo pack to track the change (nothing if not recording undo).</param>
    Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
        ' This always throws ApplicationError for a Site as well, and undos is left untouched.
        Throw New ApplicationError("Cannot install an MSC battery directly into a site.")
    End Sub

#End Region 'Properties

#Region "Change Checking"

    ''' <summary>
    ''' Each Check function tests the stored field, and its Test function takes a candidate value.
    ''' This lets a value be vetted before it is assigned, with the same rule and the same log key.
    ''' </summary>
    Public Overridable Function CheckEnergyVariableCost(Optional ByVal errLog As Log = Nothing) As Log
        Return TestEnergyVariableCost(_energyVariableCost, errLog)
    End Function

    ''' <summary>
    ''' This rule holds for every Test function here. Only strictly negative values produce a log
    ''' entry. Zero passes, and NaN also passes because NaN &lt; 0.0 is False. Nothing is thrown and
    ''' no field is changed. ValidateLog runs before errLog is used, and the same log is returned so
    ''' several checks can be chained into it.
    ''' </summary>
    Public Overridable Function TestEnergyVariableCost(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The message argument is the type-and-ID string with its first character upper-cased, so
        ' the log text starts with a capital letter.
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ENERGYVARIABLECOST_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    Public Overridable Function CheckEnergyFixedCost(Optional ByVal errLog As Log = Nothing) As Log
        Return TestEnergyFixedCost(_energyFixedCost, errLog)
    End Function

    ''' <summary>
    ''' This logs under MSCBatteryEnergyFixCostNegative only when potential is below zero.
    ''' </summary>
    Public Overridable Function TestEnergyFixedCost(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ENERGYFIXEDCOST_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ''' <summary>
    ''' This checks _energyFixedMaintenance, the field behind EnergyFixedMaintenance. It uses the
    ''' MaintCost naming, like its Reset callback.
    ''' </summary>
    Public Overridable Function CheckEnergyMaintCost(Optional ByVal errLog As Log = Nothing) As Log
        Return TestEnergyMaintCost(_energyFixedMaintenance, errLog)
    End Function

    ''' <summary>
    ''' This logs under MSCBatteryEnergyMaintCostNegative only when potential is below zero.
    ''' </summary>
    Public Overridable Function TestEnergyMaintCost(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ENERGYMAINTCOST_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    Public Overridable Function CheckEnergyLifetime(Optional ByVal errLog As Log = Nothing) As Log
        Return TestEnergyLifetime(_energyLifetime, errLog)
    End Function

    ''' <summary>
    ''' A zero lifetime is not flagged; only values below zero are logged.
    ''' </summary>
    Public Overridable Function TestEnergyLifetime(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ENERGYLIFETIME_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ''' <summary>
    ''' The name says MaxPurchase, but this checks _energyMaxCapacity, the field behind
    ''' EnergyMaxCapacity. The log key it reports uses "MaxCapacity".
    ''' </summary>
    Public Overridable Function CheckEnergyMaxPurchase(Optional ByVal errLog As Log = Nothing) As Log
        Return TestEnergyMaxPurchase(_energyMaxCapacity, errLog)
    End Function

    ''' <summary>
    ''' A zero maximum is not flagged; only values below zero are logged.
    ''' </summary>
    Public Overridable Function TestEnergyMaxPurchase(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ENERGYMAXPURCHASE_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    Public Overridable Function CheckPowerVariableCost(Optional ByVal errLog As Log = Nothing) As Log
        Return TestPowerVariableCost(_powerVariableCost, errLog)
    End Function

    ''' <summary>
    ''' This logs under MSCBatteryPowerVarCostNegative only when potential is below zero.
    ''' </summary>
    Public Overridable Function TestPowerVariableCost(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERVARIABLECOST_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    Public Overridable Function CheckPowerFixedCost(Optional ByVal errLog As Log = Nothing) As Log
        Return TestPowerFixedCost(_powerFixedCost, errLog)
    End Function

    ''' <summary>
    ''' This logs under MSCBatteryPowerFixCostNegative only when potential is below zero.
    ''' </summary>
    Public Overridable Function TestPowerFixedCost(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERFIXEDCOST_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ''' <summary>
    ''' This checks _powerFixedMaintenance, the field behind PowerFixedMaintenance.
    ''' </summary>
    Public Overridable Function CheckPowerMaintCost(Optional ByVal errLog As Log = Nothing) As Log
        Return TestPowerMaintCost(_powerFixedMaintenance, errLog)
    End Function

    ''' <summary>
    ''' This logs under MSCBatteryPowerMaintCostNegative only when potential is below zero.
    ''' </summary>
    Public Overridable Function TestPowerMaintCost(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERMAINTCOST_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    Public Overridable Function CheckPowerLifetime(Optional ByVal errLog As Log = Nothing) As Log
        Return TestPowerLifetime(_powerLifetime, errLog)
    End Function

    ''' <summary>
    ''' A zero power lifetime is not flagged; only values below zero are logged.
    ''' </summary>
    Public Overridable Function TestPowerLifetime(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERLIFETIME_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ''' <summary>
    ''' The name says MaxPurchase, but this checks _powerMaxCapacity, the field behind
    ''' PowerMaxCapacity.
    ''' </summary>
    Public Overridable Function CheckPowerMaxPurchase(Optional ByVal errLog As Log = Nothing) As Log
        Return TestPowerMaxPurchase(_powerMaxCapacity, errLog)
    End Function

    ''' <summary>
    ''' A zero power maximum is not flagged; only values below zero are logged.
    ''' </summary>
    Public Overridable Function TestPowerMaxPurchase(ByVal potential As Double, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0.0 Then LOGENTMGR.AddEntryIf(Of String)(ERRS.POWERMAXPURCHASE_LT_0, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ''' <summary>
    ''' This checks _powerMinCapacity, the field behind PowerMinCapacity, through
    ''' TestPowerMinPurchase.
    ''' </summary>
    Public Overridable Function CheckPowerMinPurchase(Optional ByVal errLog As Log = Nothing) As Log
        Return TestPowerMinPurchase(_powerMinCapacity, errLog)
    End Function

#End Region 'Change Checking

End Class
