Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>Models a single DER to be considered within a solution sequence by the MTG (MicroGrid)</summary>
<TypeNameAttribute("DER technology")>
Public Class DER
	Inherits MSCEntity

#Region "Events"

	''' <summary>Notifies the DER to prepare for a change in flag denoting if a candidate DER is already or not owned by the site</summary>
	Public Event ChangingUsedSwitch As EventHandler(Of DER, ModifyingValueEventArgs(Of Boolean))
	''' <summary>
	''' Each property's four events are handed to UndoManager.ExecuteUndoablePropertyChange in
	''' the order Changing, AfterChanging, Changed, Canceled. The handlers at the end of the
	''' class attach to the Changing events of the Double properties to refuse out-of-range
	''' values.
	''' </summary>
	Public Event AfterChangingUsedSwitch As EventHandler(Of DER, ModifyingValueEventArgs(Of Boolean))
	Public Event ChangedUsedSwitch As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Boolean))
	Public Event ChangeUsedSwitchCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Boolean))

	''' <summary>Notifies the DER to prepare for a change in flag denoting if a candidate DER is a gas-fired technology</summary>
	Public Event ChangingGasFired As EventHandler(Of DER, ModifyingValueEventArgs(Of Boolean))
	Public Event AfterChangingGasFired As EventHandler(Of DER, ModifyingValueEventArgs(Of Boolean))
	Public Event ChangedGasFired As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Boolean))
	Public Event ChangeGasFiredCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Boolean))

#Region "ReplicatedMG"

	''' <summary>Notifies the DER to prepare for a change in capital cost value</summary>
	Public Event ChangingFixedCost As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingFixedCost As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedFixedCost As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeFixedCostCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER to prepare for a change in variable capital cost value</summary>
	Public Event ChangingVariableCost As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingVariableCost As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedVariableCost As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeVariableCostCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER to prepare for a change in fixed maintenance cost value</summary>
	Public Event ChangingFixedMaintenance As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingFixedMaintenance As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedFixedMaintenance As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeFixedMaintenanceCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER to prepare for a change in sprint capacity value</summary>
	Public Event ChangingSprintCap As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingSprintCap As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedSprintCap As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeSprintCapCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER to prepare for a change in min. load value</summary>
	Public Event ChangingMinLoad As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingMinLoad As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedMinLoad As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeMinLoadCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER to prepare for a change in efficiency value</summary>
	Public Event ChangingEfficiency As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingEfficiency As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedEfficiency As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeEfficiencyCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER to prepare for a change in its lifetime value</summary>
	Public Event ChangingLifetime As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingLifetime As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedLifetime As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeLifetimeCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER to prepare for a change in its Fuel Type value</summary>
	Public Event ChangingFuelType As EventHandler(Of DER, ModifyingValueEventArgs(Of FuelType))
	Public Event AfterChangingFuelType As EventHandler(Of DER, ModifyingValueEventArgs(Of FuelType))
	Public Event ChangedFuelType As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of FuelType))
	Public Event ChangeFuelTypeCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of FuelType))

	''' <summary>Notifies the DER to prepare for a change in its Max. Annual Hours value</summary>
	Public Event ChangingMaxAnnualHours As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingMaxAnnualHours As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedMaxAnnualHours As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeMaxAnnualHoursCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER it needs to prepare for a change in its min. purchase quantity value</summary>
	Public Event ChangingMinPurchase As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingMinPurchase As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedMinPurchase As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeMinPurchaseCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>Notifies the DER it needs to prepare for a change in its max. purchase quantity value</summary>
	Public Event ChangingMaxPurchase As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event AfterChangingMaxPurchase As EventHandler(Of DER, ModifyingValueEventArgs(Of Double))
	Public Event ChangedMaxPurchase As EventHandler(Of DER, ModifiedValueWithUndoEventArgs(Of Double))
	Public Event ChangeMaxPurchaseCanceled As EventHandler(Of DER, ModifyValueCanceledEventArgs(Of Double))

#End Region

#End Region 'Events

#Region "Constants"

	''' <summary>
	''' Type.EmptyTypes selects the plain property, because each name also has a WriteOnly
	''' overload that takes an IUndoPack. A lookup by name alone would match both overloads and
	''' throw AmbiguousMatchException. The tag constants serve both as property names here and
	''' as archive keys in Serialize and Deserialize. Renaming a property without its tag leaves
	''' this field Nothing, and renaming a tag changes the key written to and read from files.
	''' </summary>
	Private Shared ReadOnly FIXEDCOST_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(FIX_COST_TAG, Type.EmptyTypes)
	Private Shared ReadOnly VARIABLECOST_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(VAR_COST_TAG, Type.EmptyTypes)
	Private Shared ReadOnly FIXEDMAINTENANCE_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(FIX_MAINT_TAG, Type.EmptyTypes)
	Private Shared ReadOnly SPRINTCAP_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(SPRNT_CAP_TAG, Type.EmptyTypes)
	Private Shared ReadOnly MINLOAD_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(MIN_LOAD_TAG, Type.EmptyTypes)
	Private Shared ReadOnly EFFICIENCY_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(EFF_TAG, Type.EmptyTypes)
	''' <summary>
	''' Fuel type is looked up with NameOf rather than a tag because the archive stores only the
	''' fuel type's GUID, under FTYPE_ID_TAG.
	''' </summary>
	Private Shared ReadOnly FUELTYPE_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(NameOf(FuelType), Type.EmptyTypes)
	Private Shared ReadOnly MAXANNUALHOURS_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(MAX_ANNUAL_TAG, Type.EmptyTypes)
	Private Shared ReadOnly MINPURCHASE_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(MIN_PURCH_TAG, Type.EmptyTypes)
	Private Shared ReadOnly MAXPURCHASE_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(MAX_PURCH_TAG, Type.EmptyTypes)
	Private Shared ReadOnly GASFIRED_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(GAS_FIRE_TAG, Type.EmptyTypes)
	Private Shared ReadOnly USEDSWITCH_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(USED_SW_TAG, Type.EmptyTypes)
	Private Shared ReadOnly LIFETIME_PROP As System.Reflection.PropertyInfo = GetType(DER).GetProperty(LIFETIME_TAG, Type.EmptyTypes)

	Private Const USED_SW_TAG As String = "UsedSwitch"
	Private Const GAS_FIRE_TAG As String = "GasFired"
	Private Const FIX_COST_TAG As String = "FixedCost"
	Private Const VAR_COST_TAG As String = "VariableCost"
	Private Const FIX_MAINT_TAG As String = "FixedMaintenance"
	Private Const SPRNT_CAP_TAG As String = "SprintCap"
	Private Const MIN_LOAD_TAG As String = "MinLoad"
	Private Const EFF_TAG As String = "Efficiency"
	Private Const MAX_ANNUAL_TAG As String = "MaxAnnualHours"
	Private Const MAX_PURCH_TAG As String = "MaxPurchase"
	Private Const MIN_PURCH_TAG As String = "MinPurchase"
	Private Const LIFETIME_TAG As String = "Lifetime"
	Private Const FTYPE_ID_TAG As String = "FuelTypeID"
#End Region 'Constants

#Region "ResolveData"
	''' <summary>
	''' This holds the saved fuel type ID between Deserialize and ResolveAllReferences. It is
	''' Nothing before any load, and again once the ID has been resolved or was empty.
	''' </summary>
	Private Class ResolveData
		Public Property FuelTypeID As Guid
	End Class

	Private _resDat As ResolveData = Nothing

#End Region

#Region "Attributes"

	Protected WithEvents myDriver As Driver = Driver.INSTANCE

	''' <summary>Flag denoting if this DER is already in service by the site</summary>
	Private _usedSwitch As Boolean = False
	''' <summary>Flag denoting if this DER is a gas-fired technology</summary>
	Private _gasFired As Boolean = False

#Region "ReplicatedMG"

	''' <summary>Capital component of the cost function approximating the DER</summary>
	Private _fixedCost As Double = 0
	''' <summary>Variable component of the cost function approximating the DER</summary>
	Private _variableCost As Double = 0
	''' <summary>The annual fixed O&M cost ($/kW-year)</summary>
	Private _fixedMaintenance As Double = 0
	''' <summary>The maximum allowable nameplate capacity for this DER according to the industry/engineering experts.
	''' It removes innacuracies in the k_fit constant of the fixed cost function estimations.</summary>
	Private _sprintCap As Double = 10000000000.0
	''' <summary>The minimum load the DER can maintain during operation</summary>
	Private _minLoad As Double = 0
	''' <summary>Ratio of Energy Out to the Energy In [kWh lost to generate 1 kWh of energy] v[kWh used to produce 1 kWh]</summary>
	Private _efficiency As Double = 1
	''' <summary>Ratio of total # of hours used by year</summary>
	Private _maxAnnualHours As Double = 8784
	''' <summary>The minimum required purchase requirement for a DER</summary>
	Private _minPurchase As Double = 0
	''' <summary>The maximum allowable purchase requirement for a DER</summary>
	Private _maxPurchase As Double = 0
	''' <summary>Defines the fuel type used by the DER.  Can be either gas, fuel oil or water for gas fired and diesel for non-gas fired DER</summary>
	Private _fuelType As FuelType
	''' <summary>Expected life time of the DER starting at NameplateStartDate</summary>
	Private _lifetime As Double = 20

#End Region

#End Region 'Attributes

#Region "Properties"

#Region "ReplicatedMG"

	Public Overrides ReadOnly Property TypeName As String
		Get
			Return GetTypeName(Of DER)(Me, "Name")
		End Get

	End Property

	''' <summary>
	''' StringID is regenerated against the names already in into.DERs before the add, so the
	''' DER goes in under a name chosen with that collection in view.
	''' </summary>
	Public Overrides Sub Install(into As MicrogridSizingCapability, Optional undos As Undoing.IUndoPack = Nothing)
		StringID = GenerateTempName(Of DER)(StringID, 1, into.DERs, True, False)
		into.DERs.Add(Me, undos)
	End Sub

	''' <summary>
	''' A DER can only be installed into a MicrogridSizingCapability; installing one into a Site
	''' always throws.
	''' </summary>
	Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
		Throw New ApplicationError("Cannot install a DER directly into a site.")
	End Sub
#End Region

	<EventAffiliatedValueAttribute()>
	Public Property UsedSwitch As Boolean
		Get
			Return _usedSwitch
		End Get
		Set(value As Boolean)
			' Each plain assignment gets its own fresh UndoPack, so it is undone as a single
			' step. To undo several changes together, pass one shared pack to the indexed
			' overload.
			UsedSwitch(New UndoPack("")) = value
		End Set
	End Property

	<System.Runtime.CompilerServices.IndexerName(USED_SW_TAG)>
	Public WriteOnly Property UsedSwitch(undos As IUndoPack) As Boolean
		Set(value As Boolean)
			If value = _usedSwitch Then Return
			' Boolean properties use the overload without StringID and without a reset
			' delegate, and no Changing handler in this class vets them.
			UndoManager.ExecuteUndoablePropertyChange(Me, USED_SW_TAG, _usedSwitch, value,
				ChangingUsedSwitchEvent, AfterChangingUsedSwitchEvent, ChangedUsedSwitchEvent, ChangeUsedSwitchCanceledEvent,
				AddressOf RaisePropertyChanged, USEDSWITCH_PROP, "used switch change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Boolean)("Used Switch", Me, UsedSwitch, value),
				undos, Nothing, True)
		End Set
	End Property

	<EventAffiliatedValueAttribute()>
	Public Property GasFired As Boolean
		Get
			Return _gasFired
		End Get
		Set(value As Boolean)
			GasFired(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property GasFired(undos As IUndoPack) As Boolean
		Set(value As Boolean)
			If value = _gasFired Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, GAS_FIRE_TAG, _gasFired, value,
				ChangingGasFiredEvent, AfterChangingGasFiredEvent, ChangedGasFiredEvent, ChangeGasFiredCanceledEvent,
				AddressOf RaisePropertyChanged, GASFIRED_PROP, "gas-fired change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Boolean)("Gas-Fired", Me, GasFired, value),
				undos, Nothing, True)
		End Set
	End Property

#Region "ReplicatedMG"

	''' <summary>
	''' Gets the capital component of the cost function approximating the DER
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property FixedCost As Double
		Get
			Return _fixedCost
		End Get
		Set(value As Double)
			FixedCost(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property FixedCost(undos As IUndoPack) As Double
		Set(value As Double)
			' Assigning the current value returns before any undo entry is made or any event
			' is raised. NaN never equals itself, so assigning NaN always goes through the
			' undo manager, even when the field already holds NaN.
			If value = _fixedCost Then Return
			' The lambda lets the undo manager write the field directly. That path bypasses
			' this setter, so neither the equality check above nor the Changing-event tests
			' run on it. The description is built before the change, so FixedCost in that call
			' still reads the old value.
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, FIX_COST_TAG, _fixedCost, value,
				Sub(v As Double) ResetFixedCost(v),
				ChangingFixedCostEvent, AfterChangingFixedCostEvent, ChangedFixedCostEvent, ChangeFixedCostCanceledEvent,
				AddressOf RaisePropertyChanged, FIXEDCOST_PROP, "Upfront Fixed Capital Cost change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("upfront fixed capital cost", Me, FixedCost, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the variable component of the cost function approximating the DER
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property VariableCost As Double
		Get
			Return _variableCost
		End Get
		Set(value As Double)
			VariableCost(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property VariableCost(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _variableCost Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, VAR_COST_TAG, _variableCost, value,
				Sub(v As Double) ResetVariableCost(v),
				ChangingVariableCostEvent, AfterChangingVariableCostEvent, ChangedVariableCostEvent, ChangeVariableCostCanceledEvent,
				AddressOf RaisePropertyChanged, VARIABLECOST_PROP, "variable capital cost change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Variable Capital Cost", Me, VariableCost, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the expected annual fixed O&M cost of the DER in $/KW-year
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property FixedMaintenance As Double
		Get
			Return _fixedMaintenance
		End Get
		Set(value As Double)
			FixedMaintenance(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property FixedMaintenance(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _fixedMaintenance Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, FIX_MAINT_TAG, _fixedMaintenance, value,
				Sub(v As Double) ResetFixedMaintenance(v),
				ChangingFixedMaintenanceEvent, AfterChangingFixedMaintenanceEvent, ChangedFixedMaintenanceEvent, ChangeFixedMaintenanceCanceledEvent,
				AddressOf RaisePropertyChanged, FIXEDMAINTENANCE_PROP, "annual maintenance cost change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("annual maintenance cost", Me, FixedMaintenance, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the maximum allowable nameplate capacity for this DER according to the industry/engineering experts
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property SprintCap As Double
		Get
			Return _sprintCap
		End Get
		Set(value As Double)
			SprintCap(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property SprintCap(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _sprintCap Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, SPRNT_CAP_TAG, _sprintCap, value,
				Sub(v As Double) ResetSprintCap(v),
				ChangingSprintCapEvent, AfterChangingSprintCapEvent, ChangedSprintCapEvent, ChangeSprintCapCanceledEvent,
				AddressOf RaisePropertyChanged, SPRINTCAP_PROP, "nameplate capacity change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("nameplate capacity", Me, SprintCap, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the minimum load the DER can maintain during operation
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property MinLoad As Double
		Get
			Return _minLoad
		End Get
		Set(value As Double)
			MinLoad(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property MinLoad(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _minLoad Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, MIN_LOAD_TAG, _minLoad, value,
				Sub(v As Double) ResetMinLoad(v),
				ChangingMinLoadEvent, AfterChangingMinLoadEvent, ChangedMinLoadEvent, ChangeMinLoadCanceledEvent,
				AddressOf RaisePropertyChanged, MINLOAD_PROP, "Minimum Load to operate change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("minimum load to operate", Me, MinLoad, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the ratio of Energy Output to the Energy Input (kWh lost to generate 1 kWh of energy. i.e. 90% effficiency = 0.9 value)
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property Efficiency As Double
		Get
			Return _efficiency
		End Get
		Set(value As Double)
			Efficiency(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property Efficiency(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _efficiency Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, EFF_TAG, _efficiency, value,
				Sub(v As Double) ResetEfficiency(v),
				ChangingEfficiencyEvent, AfterChangingEfficiencyEvent, ChangedEfficiencyEvent, ChangeEfficiencyCanceledEvent,
				AddressOf RaisePropertyChanged, EFFICIENCY_PROP, "efficiency change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)(EFF_TAG, Me, Efficiency, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the maximum annual hours the resource can be used
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property MaxAnnualHours As Double
		Get
			Return _maxAnnualHours
		End Get
		Set(value As Double)
			MaxAnnualHours(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property MaxAnnualHours(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _maxAnnualHours Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, MAX_ANNUAL_TAG, _maxAnnualHours, value,
				Sub(v As Double) ResetMaxAnnualHours(v),
				ChangingMaxAnnualHoursEvent, AfterChangingMaxAnnualHoursEvent, ChangedMaxAnnualHoursEvent, ChangeMaxAnnualHoursCanceledEvent,
				AddressOf RaisePropertyChanged, MAXANNUALHOURS_PROP, "Maximum Annual Hours of DER Usage change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("maximum annual hours of DER usage", Me, MaxAnnualHours, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the minimum purchase quantity required for the DER
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property MinPurchase As Double
		Get
			Return _minPurchase
		End Get
		Set(value As Double)
			MinPurchase(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property MinPurchase(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _minPurchase Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, MIN_PURCH_TAG, _minPurchase, value,
				Sub(v As Double) ResetMinPurchase(v),
				ChangingMinPurchaseEvent, AfterChangingMinPurchaseEvent, ChangedMinPurchaseEvent, ChangeMinPurchaseCanceledEvent,
				AddressOf RaisePropertyChanged, MINPURCHASE_PROP, "Minimum DER Purchase Allowed change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("minimum DER purchase allowed", Me, MinPurchase, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	''' Gets the maximum purchase quantity required for the DER
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property MaxPurchase As Double
		Get
			Return _maxPurchase
		End Get
		Set(value As Double)
			MaxPurchase(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property MaxPurchase(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _maxPurchase Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, MAX_PURCH_TAG, _maxPurchase, value,
				Sub(v As Double) ResetMaxPurchase(v),
				ChangingMaxPurchaseEvent, AfterChangingMaxPurchaseEvent, ChangedMaxPurchaseEvent, ChangeMaxPurchaseCanceledEvent,
				AddressOf RaisePropertyChanged, MAXPURCHASE_PROP, "Maximum DER Purchase Allowed change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("maximum DER purchase allowed", Me, MaxPurchase, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	'''  Defines the fuel type used by the DER.  Can be either gas, fuel oil or water when the DER in gas fired and diesel in non-gas fired DER
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property FuelType As FuelType
		Get
			Return _fuelType
		End Get
		Set(value As FuelType)
			FuelType(New UndoPack("")) = value
		End Set
	End Property

	Public WriteOnly Property FuelType(undos As IUndoPack) As FuelType
		Set(value As FuelType)
			' There is no early return on an equal value here, so assigning the current fuel
			' type still goes through the undo manager and raises its events.
			UndoManager.ExecuteUndoablePropertyChange(Me, NameOf(FuelType), _fuelType, value,
				ChangingFuelTypeEvent, AfterChangingFuelTypeEvent, ChangedFuelTypeEvent, ChangeFuelTypeCanceledEvent,
				AddressOf RaisePropertyChanged, FUELTYPE_PROP, "fuel type change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of FuelType)("Fuel Type", Me, _fuelType, value),
				undos, Nothing, True)
		End Set
	End Property

	''' <summary>
	'''  Defines the epected life time of the DER when started from NamplateStartDate
	''' </summary>
	<EventAffiliatedValueAttribute()>
	Public Property Lifetime As Double
		Get
			Return _lifetime
		End Get
		Set(Value As Double)
			Lifetime(New UndoPack("")) = Value
		End Set
	End Property

	Public WriteOnly Property Lifetime(undos As IUndoPack) As Double
		Set(value As Double)
			If value = _lifetime Then Return
			UndoManager.ExecuteUndoablePropertyChange(Me, StringID, LIFETIME_TAG, _lifetime, value,
				Sub(v As Double) ResetLifetime(v),
				ChangingLifetimeEvent, AfterChangingLifetimeEvent, ChangedLifetimeEvent, ChangeLifetimeCanceledEvent,
				AddressOf RaisePropertyChanged, LIFETIME_PROP, "equipment lifetime change",
				Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Equipment Lifetime", Me, Lifetime, value),
				undos, Nothing, True)
		End Set
	End Property

#End Region

#End Region 'Properties

#Region "ReplicatedMG"

#Region "Check"

#Region "Description"

	''' <summary>
	''' The upfront fixed capital cost to install a DER into an Active Microgrid Portfolio is determined at runtime by a function of size (kW), type, and technology variants.
	''' A check is addded to ensure that the fixed cost value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 $.
	''' </summary>
	''' <remarks>
	''' Upfront fixed capital cost Value Required
	''' Microgrid Type = 'Active microgrid Portfolio'
	''' DER Technology (standard or emergency) installed into an active microgrid Portfolio
	''' 
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 $
	''' </remarks>
#End Region

	Public Overridable Function CheckFixedCost(Optional errLog As Log = Nothing) As Log
		Return TestFixedCost(_fixedCost, errLog)
	End Function

	''' <summary>
	''' The value is a parameter so that one rule serves both the stored value (through
	''' CheckFixedCost) and a proposed value (through the Changing handler). Only strictly
	''' negative values fail. Zero passes, and NaN also passes because NaN &lt; 0 is False; the
	''' same holds for every single-bound Test method in this class.
	''' </summary>
	Public Overridable Function TestFixedCost(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.FIXEDCOST_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' The variable capital cost to install a DER into an Active Microgrid Portfolio is determined at runtime by a function of size (kW), type, and technology variants.
	''' A check is addded to ensure that the variable cost value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 $/KW-year.
	''' </summary>
	''' <remarks>
	''' Variable capital cost Value Required
	''' Microgrid Type = 'Active microgrid Portfolio'
	''' DER Technology (standard or emergency) installed into an active microgrid Portfolio
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 $/KW-year
	''' </remarks>
#End Region

	Public Overridable Function CheckVariableCost(Optional errLog As Log = Nothing) As Log
		Return TestVariableCost(_variableCost, errLog)
	End Function

	Public Overridable Function TestVariableCost(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.VARIABLECOST_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' The Annual Maintenance Cost value is entered by the User based on system Input.
	''' A check is addded to ensure that the annual maintenance cost value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 $.
	''' </summary>
	''' <remarks>
	''' Annual Maintenance Cost Value Required
	''' Ranges
	''' Fixed Field Limits
	''' Fixed = 0 $
	''' </remarks>
#End Region

	Public Overridable Function CheckFixedMaintenance(Optional errLog As Log = Nothing) As Log
		Return TestFixedMaintenance(_fixedMaintenance, errLog)
	End Function

	Public Overridable Function TestFixedMaintenance(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.FIXEDMAINTENANCE_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' The nameplate capacity is entered by the User based on system Input.
	''' A check is addded to ensure that the nameplate capacity value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
	''' </summary>
	''' <remarks>
	''' Nameplate capacity Value Required
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 kW
	''' </remarks>
#End Region

	Public Overridable Function CheckSprintCap(Optional errLog As Log = Nothing) As Log
		Return TestSprintCap(_sprintCap, errLog)
	End Function

	Public Overridable Function TestSprintCap(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.SPRINTCAP_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"
	Public Overridable Function CheckMinLoad(Optional errLog As Log = Nothing) As Log
		Return TestMinLoad(_minLoad, errLog)
	End Function

	''' <summary>
	''' The Minimum Load to operate is entered by the User based on system Input.
	''' A check is addded to ensure that the minimum load to operate value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
	''' </summary>
	''' <remarks>
	''' Minimum Load to operate Value Required
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 kW
	''' </remarks>
#End Region

	Public Overridable Function TestMinLoad(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.MINLOAD_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' The nameplate capacity is entered by the User based on system Input.
	''' A check is addded to ensure that the efficiency value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
	''' </summary>
	''' <remarks>
	''' Efficiency Value Required
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 {DIMENSIONLESS}	Maximum = 1 {DIMENSIONLESS}
	''' </remarks>
#End Region

	Public Overridable Function CheckEfficiency(Optional errLog As Log = Nothing) As Log
		Return TestEfficiency(_efficiency, errLog)
	End Function

	Public Overridable Function TestEfficiency(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.EFFICIENCY_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		' Both bounds are inclusive, so 0 and 1 pass while 1.01 fails. No single value can
		' trigger both entries.
		If potential > 1 Then LOGENTMGR.AddEntryIf(CInt(ERRS.EFFICIENCY_GT_1), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' The maximum annual hours the resource can be used is entered by the User based on system Input.
	''' A check is addded to ensure that the maximum annual hours the resource can be used value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 hr.
	''' </summary>
	''' <remarks>
	''' maximum annual hours value Required
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 hr
	''' </remarks>
#End Region

	Public Overridable Function CheckMaxAnnualHours(Optional errLog As Log = Nothing) As Log
		Return TestMaxAnnualHours(_maxAnnualHours, errLog)
	End Function

	Public Overridable Function TestMaxAnnualHours(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.MAXANNUALHOURS_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' The maximum DER purchase Allowed is entered by the User based on system Input.
	''' A check is addded to ensure that the maximum DER purchase Allowed value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
	''' </summary>
	''' <remarks>
	''' maximum DER purchase Allowed value Required
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 kW
	''' </remarks>
#End Region

	Public Overridable Function CheckMaxPurchase(Optional errLog As Log = Nothing) As Log
		Return TestMaxPurchase(_maxPurchase, errLog)
	End Function

	Public Overridable Function TestMaxPurchase(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.MAXPURCHASE_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' The minimum DER purchase Allowed is entered by the User based on system Input.
	''' A check is addded to ensure that the minimum DER purchase Allowed value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
	''' </summary>
	''' <remarks>
	''' minimum DER purchase Allowed value Required
	''' Ranges
	''' Variable Field Limits
	''' Minimum = 0 kW
	''' </remarks>
#End Region

	Public Overridable Function CheckMinPurchase(Optional errLog As Log = Nothing) As Log
		Return TestMinPurchase(_minPurchase, errLog)
	End Function

	Public Overridable Function TestMinPurchase(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.MINPURCHASE_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Description"

	''' <summary>
	''' minimum DER purchase Allowed is entered by the User based on system Input.
	''' A check is addded to ensure that the minimum DER purchase Allowed value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
	''' </summary>
	''' <remarks>
	''' minimum DER purchase Allowed value Required
	''' Less than maximum DER purchase Allowed value
	''' Ranges
	''' Variable Field Limits
	''' Minimum less than or equal to Maximum Constraint
	''' </remarks>
#End Region

	Public Overridable Function CheckMinMaxPurchase(Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		' Equal limits pass; only MaxPurchase below MinPurchase fails. Because MaxPurchase
		' defaults to 0, setting MinPurchase to 5 on its own triggers this error until
		' MaxPurchase is raised to at least 5.
		If MaxPurchase < MinPurchase Then LOGENTMGR.AddEntryIf(CInt(ERRS.MIN_GT_MAX), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

#Region "Base"

	Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
		errLog = MyBase.VerifyUsability(errLog)

#Region "ReplicatedMG"

		' The return values are not reassigned, so each check must add its entries to the
		' errLog instance returned by the base call. Every check runs, and one failure does
		' not stop the ones after it.
		CheckFixedCost(errLog)                            'TC0905
		CheckVariableCost(errLog)                         'TC0906
		CheckFixedMaintenance(errLog)                     'TC0907
		CheckSprintCap(errLog)                            'TC0908
		CheckMinLoad(errLog)                              'TC0909
		CheckEfficiency(errLog)                           'TC0909
		CheckMaxAnnualHours(errLog)                       'TC0910
		CheckMinPurchase(errLog)                          'TC0911
		CheckMaxPurchase(errLog)                          'TC0912
		CheckMinMaxPurchase(errLog)                       'TC0912
		CheckLifetime(errLog)
		CheckFuelType(errLog)                             'TC0914

#End Region

		Return errLog

	End Function

	''' <summary>
	''' Base prototypes are added first, followed by every prototype registered for DER.
	''' </summary>
	Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub

	Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
		MSCEntity.RegisterAllLogEntries(reg)           'We have to register bases' entrie before implicity calling the regsitration method of this object (It is a dictionary in the driver)
		LOGENTMGR.RegisterAllEntries(reg)
	End Sub

	Public Overridable Function CheckLineNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
		Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
	End Function

#End Region

	Public Overridable Function CheckLifetime(Optional errLog As Log = Nothing) As Log
		Return TestLifetime(_lifetime, errLog)
	End Function

	Public Overridable Function TestLifetime(ByVal potential As Double, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		If potential < 0 Then LOGENTMGR.AddEntryIf(CInt(ERRS.LIFETIME_LT_0), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

	''' <summary>
	''' This checks against the stored gas-fired flag. Changing GasFired afterwards does not
	''' re-run this check until VerifyUsability is called again.
	''' </summary>
	Public Overridable Function CheckFuelType(Optional errLog As Log = Nothing) As Log
		Return TestFuelType(_fuelType, Me._gasFired, errLog)
	End Function

	Public Overridable Function TestFuelType(ByVal potential As FuelType, ByVal isGasFired As Boolean, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		' A fuel type is required only for a DER that is not gas-fired; a gas-fired DER with
		' no fuel type passes. The flag is a parameter, so a fuel type can be tested against a
		' gas-fired setting other than the stored one.
		If Not isGasFired AndAlso potential Is Nothing Then _
			LOGENTMGR.AddEntryIf(CInt(ERRS.FUEL_TYPE_NOTHING), errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
		Return errLog
	End Function

	''' <summary>
	''' Members are numbered from 0 in declaration order, so inserting one in the middle shifts
	''' the keys of every later member.
	''' </summary>
	Private Enum ERRS
		FIXEDCOST_LT_0
		VARIABLECOST_LT_0
		FIXEDMAINTENANCE_LT_0
		SPRINTCAP_LT_0
		MINLOAD_LT_0
		EFFICIENCY_LT_0
		EFFICIENCY_GT_1
		MAXANNUALHOURS_LT_0
		MAXPURCHASE_LT_0
		MINPURCHASE_LT_0
		MIN_GT_MAX
		LIFETIME_LT_0
		FUEL_TYPE_NOTHING
	End Enum

#End Region

#Region "Errors"

	''' <summary>
	''' Shared field initializers run before the body of Shared Sub New, so LOGENTMGR already
	''' exists when the prototypes are registered there. Each ERRS member's integer value is its
	''' prototype key, and the Test methods must add entries with that same key.
	''' </summary>
	Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DER), False)

	Shared Sub New()

#Region "Description"
		'TC0905
		' The upfront fixed capital cost to install a DER into an Active Microgrid Portfolio is determined at runtime by a function of size (kW), type, and technology variants.
		' A check is addded to ensure that the fixed cost value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 $.
		' Upfront fixed capital cost Value Required
		' Microgrid Type = 'Active microgrid Portfolio'
		' DER Technology (standard or emergency) installed into an active microgrid Portfolio
		' Ranges
		' Variable Field Limits
		' Minimum = 0 $
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.FIXEDCOST_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative upfront fixed capital cost value.",
			"The upfront fixed capital cost value must be greater than or equal to 0. Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0906
		' The variable capital cost is determined at runtime by a function of size (kW), type, and technology variants.
		' A check is addded to ensure that the fixed cost value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 $.
		' Variable capital cost Value Required
		' Microgrid Type = 'Active microgrid Portfolio'
		' DER Technology (standard or emergency) installed into an active microgrid Portfolio
		' Ranges
		' Variable Field Limits
		' Minimum = 0 $
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.VARIABLECOST_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative variable capital cost value.",
			"The variable capital cost value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0907
		' The Annual Maintenance Cost value is entered by the User based on system Input.
		' A check is addded to ensure that the annual maintenance cost value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 $.
		' Annual Maintenance Cost Value Required
		' Ranges
		' Fixed Field Limits
		' Fixed = 0 $
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.FIXEDMAINTENANCE_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative annual maintenance cost value.",
			"The annual maintenance cost value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0908
		' The nameplate capacity is entered by the User based on system Input.
		' A check is addded to ensure that the nameplate capacity value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
		' Nameplate capacity Value Required
		' Ranges
		' Variable Field Limits
		' Minimum = 0 kW
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.SPRINTCAP_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative nameplate capacity value.",
			"The nameplate capacity value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0909
		' The Minimum Load to operate is entered by the User based on system Input.
		' A check is addded to ensure that the minimum load to operate value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
		' Minimum Load to operate Value Required
		' Ranges
		' Variable Field Limits
		' Minimum = 0 kW
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.MINLOAD_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative minimum load to operate value.",
			"The minimum load to operate value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0910
		' The nameplate capacity is entered by the User based on system Input.
		' A check is addded to ensure that the efficiency value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
		' Efficiency Value Required
		' Ranges
		' Variable Field Limits
		' Minimum = 0 {DIMENSIONLESS}	Maximum = 1 {DIMENSIONLESS}
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.EFFICIENCY_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative efficiency value.",
			"The efficiency value must be greater than or equal to 0 and less than or equal to 1." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

		LOGENTMGR.Prototype(CInt(ERRS.EFFICIENCY_GT_1)) = MakePrototype(LogCategories.Error,
			"{0} cannot have an efficiency value greater than 1.",
			"The efficiency value must be greater than or equal to 0 and less than or equal to 1." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0911
		' The maximum annual hours the resource can be used is entered by the User based on system Input.
		' A check is addded to ensure that the maximum annual hours the resource can be used value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 hr.
		' maximum annual hours value Required
		' Ranges
		' Variable Field Limits
		' Minimum = 0 hr
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.MAXANNUALHOURS_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative maximum annual hours of DER usage value.",
			"The maximum annual hours of DER usage value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0912
		' The maximum DER purchase Allowed is entered by the User based on system Input.
		' A check is addded to ensure that the maximum DER purchase Allowed value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
		' maximum DER purchase Allowed value Required
		' Ranges
		' Variable Field Limits
		' Minimum = 0 kW
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.MAXPURCHASE_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative maximum DER purchase allowed value.",
			"The maximum DER purchase allowed value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0913
		' minimum DER purchase Allowed is entered by the User based on system Input.
		' A check is addded to ensure that the minimum DER purchase Allowed value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
		' minimum DER purchase Allowed value Required
		' Ranges
		' Variable Field Limits
		' Minimum = 0 kW
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.MINPURCHASE_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative minimum DER purchase allowed value.",
			"The minimum DER purchase allowed value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

#Region "Description"
		'TC0914
		' minimum DER purchase Allowed is entered by the User based on system Input.
		' A check is addded to ensure that the minimum DER purchase Allowed value for all DER in an Active Microgrid Portfolio is greater than or equal to 0 kW.
		' minimum DER purchase Allowed value Required
		' Less than maximum DER purchase Allowed value
		' Ranges
		' Variable Field Limits
		' Minimum less than or equal to Maximum Constraint
#End Region

		LOGENTMGR.Prototype(CInt(ERRS.MIN_GT_MAX)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a minimum purchase quantity that is greater than the maximum.",
			"The maximum purchase quantity allowed must be greater than or equal to the minimum.",
			"The type and name of this DER.")

		LOGENTMGR.Prototype(CInt(ERRS.LIFETIME_LT_0)) = MakePrototype(LogCategories.Error,
			"{0} cannot have a negative equipment lifetime value.",
			"The equipment lifetime value must be greater than or equal to 0." &
			"  Negative values are not allowed.",
			"The type and name of this DER.")

		LOGENTMGR.Prototype(CInt(ERRS.FUEL_TYPE_NOTHING)) = MakePrototype(LogCategories.Error,
			"{0} does not have a fuel type assigned.",
			"The Non-Gas fired DER fuel type must have a fuel type assigned.  Empty values are not allowed.",
			"The type and name of this DER.")

		LOGENTMGR.AssertEntityType(GetType(DER))
	End Sub

#End Region

	''' <summary>
	''' The CType fixes the first argument's type, so this call binds to New(mg, name) and not
	''' to a copy constructor whose first parameter is a DER.
	''' </summary>
	Public Sub New()
		Me.New(CType(Nothing, MicrogridSizingCapability), String.Empty)
	End Sub

	Public Sub New(mg As MicrogridSizingCapability)
		Me.New(mg, String.Empty)
	End Sub

	Public Sub New(mg As MicrogridSizingCapability, name As String)
		MyBase.New(mg, name)
	End Sub

	''' <summary>
	''' The copy is created for the same MicrogridSizingCapability as the source.
	''' </summary>
	Public Sub New(copy As DER, Optional copyUID As Boolean = False)
		Me.New(copy, copy.MicrogridSizingCapability, copyUID)
	End Sub

	''' <summary>
	''' _fuelType is assigned by reference, so the copy shares the source's FuelType object.
	''' Pending resolve data in _resDat is not carried over.
	''' </summary>
	Public Sub New(copy As DER, forMG As MicrogridSizingCapability, Optional copyUID As Boolean = False)
		MyBase.New(copy, forMG, copyUID)
		_usedSwitch = copy._usedSwitch

#Region "ReplicatedMG"

		_gasFired = copy._gasFired
		_fixedCost = copy._fixedCost
		_variableCost = copy._variableCost
		_fixedMaintenance = copy._fixedMaintenance
		_sprintCap = copy._sprintCap
		_minLoad = copy._minLoad
		_efficiency = copy._efficiency
		_fuelType = copy._fuelType
		_maxAnnualHours = copy._maxAnnualHours
		_minPurchase = copy._minPurchase
		_maxPurchase = copy._maxPurchase
		_lifetime = copy._lifetime

#End Region

	End Sub

	Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
		Return New DER(Me, copyUID)
	End Function

	Public Overrides Function Clone(forMG As MicrogridSizingCapability, Optional copyUID As Boolean = False) As IMSCEntity
		Return New DER(Me, forMG, copyUID)
	End Function

	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Me Then Return True
		Dim typedOther As DER = TryCast(obj, DER)
		' Equality through Equals(Object) goes through the = operator, which first applies the
		' Entity-level comparison and then the DER fields.
		Return typedOther IsNot Nothing AndAlso Me = typedOther
	End Function

	Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
		If other Is Me Then Return True
		Dim typedOther As DER = TryCast(other, DER)
		If typedOther Is Nothing Then Return False
		If Not MyBase.Equals(other, idMap) Then Return False

#Region "ReplicatedMG"

		Return typedOther._usedSwitch = _usedSwitch AndAlso
		   typedOther._gasFired = _gasFired AndAlso
		   typedOther._fixedCost = _fixedCost AndAlso
		   typedOther._variableCost = _variableCost AndAlso
		   typedOther._fixedMaintenance = _fixedMaintenance AndAlso
		   typedOther._sprintCap = _sprintCap AndAlso
		   typedOther._minLoad = _minLoad AndAlso
		   typedOther._efficiency = _efficiency AndAlso
		   typedOther._maxAnnualHours = _maxAnnualHours AndAlso
		   typedOther._minPurchase = _minPurchase AndAlso
		   typedOther._maxPurchase = _maxPurchase AndAlso
		   typedOther._fuelType = _fuelType AndAlso
		   typedOther._lifetime = _lifetime

#End Region

	End Function

	Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
		If other Is Me Then Return True
		Dim typedOther As DER = TryCast(other, DER)
		If typedOther Is Nothing Then Return False
		If Not MyBase.NonGUIDEquals(other) Then Return False

#Region "ReplicatedMG"

		Return typedOther._usedSwitch = _usedSwitch AndAlso
		   typedOther._gasFired = _gasFired AndAlso
		   typedOther._fixedCost = _fixedCost AndAlso
		   typedOther._variableCost = _variableCost AndAlso
		   typedOther._fixedMaintenance = _fixedMaintenance AndAlso
		   typedOther._sprintCap = _sprintCap AndAlso
		   typedOther._minLoad = _minLoad AndAlso
		   typedOther._efficiency = _efficiency AndAlso
		   typedOther._maxAnnualHours = _maxAnnualHours AndAlso
		   typedOther._minPurchase = _minPurchase AndAlso
		   typedOther._maxPurchase = _maxPurchase AndAlso
		   typedOther._fuelType = _fuelType AndAlso
		   typedOther._lifetime = _lifetime

#End Region

	End Function

	''' <summary>
	''' The same instance, or two Nothing references, compare equal on the first line. The field
	''' list here must stay in step with Equals(other, idMap), NonGUIDEquals, the copy
	''' constructor, Serialize and Deserialize. A field left out of any of them is lost on copy
	''' or load, or is ignored when comparing. Doubles are compared exactly, so a DER holding
	''' NaN in any field is not equal even to its own clone.
	''' </summary>
	Public Shared Operator =(o1 As DER, o2 As DER) As Boolean
		If o1 Is o2 Then Return True
		If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

#Region "ReplicatedMG"

		Return o1._usedSwitch = o2._usedSwitch AndAlso
			o1._gasFired = o2._gasFired AndAlso
			o1._fixedCost = o2._fixedCost AndAlso
			o1._variableCost = o2._variableCost AndAlso
			o1._fixedMaintenance = o2._fixedMaintenance AndAlso
			o1._sprintCap = o2._sprintCap AndAlso
			o1._minLoad = o2._minLoad AndAlso
			o1._efficiency = o2._efficiency AndAlso
			o1._maxAnnualHours = o2._maxAnnualHours AndAlso
			o1._minPurchase = o2._minPurchase AndAlso
			o1._maxPurchase = o2._maxPurchase AndAlso
			o1._fuelType = o2._fuelType AndAlso
			o1._lifetime = o2._lifetime

#End Region

	End Operator

	Public Shared Operator <>(o1 As DER, o2 As DER) As Boolean
		' This is defined as the negation of =, so the two operators can never disagree.
		Return Not o1 = o2
	End Operator

	Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
		' Every field written here must be read back under the same tag in Deserialize, with a
		' default equal to its field initializer. A missing fuel type is written as
		' Guid.Empty.
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
		into.AddBoolean(USED_SW_TAG, _usedSwitch)
		into.AddBoolean(GAS_FIRE_TAG, _gasFired)
		into.AddDouble(FIX_COST_TAG, _fixedCost)
		into.AddDouble(VAR_COST_TAG, _variableCost)
		into.AddDouble(FIX_MAINT_TAG, _fixedMaintenance)
		into.AddDouble(SPRNT_CAP_TAG, _sprintCap)
		into.AddDouble(MIN_LOAD_TAG, _minLoad)
		into.AddDouble(EFF_TAG, _efficiency)
		into.AddDouble(MAX_ANNUAL_TAG, _maxAnnualHours)
		into.AddDouble(MAX_PURCH_TAG, _maxPurchase)
		into.AddDouble(MIN_PURCH_TAG, _minPurchase)
		into.AddDouble(LIFETIME_TAG, _lifetime)
		' A DER with no fuel type is saved with Guid.Empty, which ResolveAllReferences treats
		' as nothing left to resolve.
		into.AddGuid(FTYPE_ID_TAG, If(_fuelType Is Nothing, Guid.Empty, _fuelType.GUID))
		Return errLog
	End Function

	Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
		' Loaded values go straight into the fields and bypass the setters. No undo entry is
		' made, no Changing event is raised and no range test runs, so a negative value read
		' from a file is only reported later by VerifyUsability. Each default here must equal
		' the field's initializer so that a missing tag gives the same value as a newly
		' constructed DER.
		_usedSwitch = from.ExtractBoolean(USED_SW_TAG, False, errLog, StringID, "")
		_gasFired = from.ExtractBoolean(GAS_FIRE_TAG, False, errLog, StringID, "")
		_fixedCost = from.ExtractDouble(FIX_COST_TAG, 0, errLog, StringID, "")
		_variableCost = from.ExtractDouble(VAR_COST_TAG, 0, errLog, StringID, "")
		_fixedMaintenance = from.ExtractDouble(FIX_MAINT_TAG, 0, errLog, StringID, "")
		_sprintCap = from.ExtractDouble(SPRNT_CAP_TAG, 10000000000.0, errLog, StringID, "")
		_minLoad = from.ExtractDouble(MIN_LOAD_TAG, 0, errLog, StringID, "")
		_efficiency = from.ExtractDouble(EFF_TAG, 1, errLog, StringID, "")
		_maxAnnualHours = from.ExtractDouble(MAX_ANNUAL_TAG, 8784, errLog, StringID, "")
		_maxPurchase = from.ExtractDouble(MAX_PURCH_TAG, 0, errLog, StringID, "")
		_minPurchase = from.ExtractDouble(MIN_PURCH_TAG, 0, errLog, StringID, "")
		_lifetime = from.ExtractDouble(LIFETIME_TAG, 20, errLog, StringID, "")
		' Only the fuel type's GUID is kept at this stage; _fuelType is not touched here and
		' is looked up later in ResolveAllReferences. A file without the tag yields
		' Guid.Empty, and ResolveAllReferences then discards the resolve data whether or not a
		' fuel type was found.
		_resDat = New ResolveData With {.FuelTypeID = from.ExtractGuid(FTYPE_ID_TAG, Guid.Empty, errLog, StringID, "Unassigned Fuel Type")}

		'Older files stored the annual maintenance cost per kW; convert it to a per-unit value
		Dim conversionVersion As New Version(1, 2, 1139, 0)
		' Files written by application version 1.2.1139.0 or earlier hold FixedMaintenance per
		' kW, and multiplying by SprintCap gives a per-unit figure. For example, 15 $/kW-year
		' with a SprintCap of 200 becomes 3000 $/unit-year. This relies on _sprintCap already
		' having been read above, so this block must stay after that line. If the file has no
		' SprintCap tag, the default passed to ExtractDouble becomes the multiplier.
		If forAppVersion <= conversionVersion Then
			Dim oldMaintenance As Double = _fixedMaintenance
			_fixedMaintenance *= _sprintCap
			' The warning is logged only when the value actually changed, so a maintenance
			' cost of 0 or a SprintCap of exactly 1 converts without any message.
			If oldMaintenance <> _fixedMaintenance Then
				errLog.AddEntry(LogCategories.Warning, "Due to upgrades in the MSC model, an automatic conversion of the annual maintenance cost value for DER """ & StringID & """ from " & CStr(oldMaintenance) & "$/kW-year to " & CStr(_fixedMaintenance) & "$/unit-year has taken place.", Nothing)
			End If
		End If
		Return errLog
	End Function

	Public Overrides Sub ResolveAllReferences()
		MyBase.ResolveAllReferences()

		' The saved ID is first mapped through mySite.ResolveID and then looked up in the
		' market's fuel types. On success the ID is cleared and the resolve data is dropped.
		' On failure with a non-empty saved ID, the resolve data is kept with that ID, so a
		' later call can try again.
		If _resDat IsNot Nothing AndAlso myMSC IsNot Nothing Then
			Dim ftID As Guid = mySite.ResolveID(_resDat.FuelTypeID)
			If myMSC.Market.FuelTypes.TryGetItem(ftID, _fuelType) Then _resDat.FuelTypeID = Guid.Empty
			If _resDat.FuelTypeID = Guid.Empty Then _resDat = Nothing
		End If

	End Sub

	Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
		errLog = MyBase.VerifyAllReferencesResolved(errLog)
		Return errLog
	End Function

	''' <summary>
	''' These write the field only, with no undo entry, no events and no range test. They are
	''' the reset delegates handed to UndoManager by the Double setters.
	''' </summary>
	Protected Sub ResetFixedCost(toVal As Double)
		_fixedCost = toVal
	End Sub
	Protected Sub ResetVariableCost(toVal As Double)
		_variableCost = toVal
	End Sub
	Protected Sub ResetFixedMaintenance(toVal As Double)
		_fixedMaintenance = toVal
	End Sub
	Protected Sub ResetSprintCap(toVal As Double)
		_sprintCap = toVal
	End Sub
	Protected Sub ResetMinLoad(toVal As Double)
		_minLoad = toVal
	End Sub
	Protected Sub ResetEfficiency(toVal As Double)
		_efficiency = toVal
	End Sub
	Protected Sub ResetMaxAnnualHours(toVal As Double)
		_maxAnnualHours = toVal
	End Sub

	Protected Sub ResetMinPurchase(toVal As Double)
		_minPurchase = toVal
	End Sub

	Protected Sub ResetMaxPurchase(toVal As Double)
		_maxPurchase = toVal
	End Sub

	Protected Sub ResetLifetime(toVal As Double)
		_lifetime = toVal
	End Sub

	''' <summary>
	''' Each handler runs the matching Test on the proposed value and cancels the change if an
	''' error is logged. As a result, a negative value, or an efficiency above 1, never reaches
	''' the field through a setter. The rule that MinPurchase must not exceed MaxPurchase is not
	''' checked on change; it is reported only by CheckMinMaxPurchase.
	''' </summary>
	Private Sub me_ChangingFixedCost(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingFixedCost
		args.CancelIfErrors(TestFixedCost(args.NewValue))
	End Sub
	Private Sub me_ChangingVariableCost(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingVariableCost
		args.CancelIfErrors(TestVariableCost(args.NewValue))
	End Sub
	Private Sub me_ChangingFixedMaintenance(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingFixedMaintenance
		args.CancelIfErrors(TestFixedMaintenance(args.NewValue))
	End Sub
	Private Sub me_ChangingSprintCap(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingSprintCap
		args.CancelIfErrors(TestSprintCap(args.NewValue))
	End Sub
	Private Sub me_ChangingMinLoad(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMinLoad
		args.CancelIfErrors(TestMinLoad(args.NewValue))
	End Sub
	Private Sub me_ChangingEfficiency(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingEfficiency
		args.CancelIfErrors(TestEfficiency(args.NewValue))
	End Sub
	Private Sub me_ChangingMaxAnnualHours(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMaxAnnualHours
		args.CancelIfErrors(TestMaxAnnualHours(args.NewValue))
	End Sub
	Private Sub me_ChangingMaxPurchase(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingMaxPurchase
		args.CancelIfErrors(TestMaxPurchase(args.NewValue))
	End Sub
	Private Sub me_ChangingLifetime(sender As DER, args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingLifetime
		args.CancelIfErrors(TestLifetime(args.NewValue))
	End Sub
#End Region

End Class
