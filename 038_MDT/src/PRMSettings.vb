Imports System.ComponentModel.DataAnnotations
Imports System.Reflection

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Describes the settings of islanded performance and reliability evaluation runs.
''' </summary>
<TypeName("islanded performance and reliability evaluation settings")>
Public Class PRMSettings
	Inherits SiteEntity

	''' <summary>
	''' The islanded simulation modes.
	''' </summary>
	Public Enum PowerflowTypeEnum

		''' <summary>
		''' The numeric value of each member is written to project files by Serialize, so
		''' existing numbers must stay as they are.
		''' </summary>
		<Display(Name:="No Powerflow Calculations")>
		<System.ComponentModel.Description("Do only power and energy balance without computing the resulting powerflows.")>
		None = 0

		<Display(Name:="DC Powerflow Calculations")>
		<System.ComponentModel.Description("Treat the system as a DC system using only the real components of impedance, voltage, etc.")>
		DC = 1

		<Display(Name:="AC Powerflow Calculations")>
		<System.ComponentModel.Description("Treat the system as an AC system using both real and imaginary components of impedance, voltage, etc.")>
		AC = 2

	End Enum

	''' <summary>
	''' Setting on the precision of powerflow calculations during islanded simulation.
	''' </summary>
	Public Enum PowerflowPrecisionEnum

		''' <summary>
		''' These numbers are saved in project files and read back with CType, so members must
		''' keep their values. Medium (2) is the default.
		''' </summary>
		<Display(Name:="Full")>
		<System.ComponentModel.Description("Use full precision of all PF parameters in the solution.")>
		Full = 0

		<Display(Name:="High")>
		<System.ComponentModel.Description("Round a small amount precision away from the PF parameters in the solution process to increase cache hits (round to ~10E-6 Watts).")>
		High = 1

		<Display(Name:="Medium")>
		<System.ComponentModel.Description("Round precision away from the PF parameters in the solution process to increase cache hits (round to ~10e-4 Watts).")>
		Medium = 2

		<Display(Name:="Low")>
		<System.ComponentModel.Description("Round significant precision away from the PF parameters in the solution process to increase cache hits (round to ~10e-2 Watts).")>
		Low = 3

	End Enum

#Region "Settings Fields and Properties"

#Region "Simulation Length"

	''' <summary>
	''' Fired when the <see cref="SimulationYears"/> property is about to be modified, can cancel the change.
	''' </summary>
	Public Event ChangingSimulationYears As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of Double))

	''' <summary>
	''' Fired after the <see cref="SimulationYears"/> property is changed, cannot cancel the change.
	''' </summary>
	Public Event AfterChangingSimulationYears As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of Double))

	''' <summary>
	''' Fired when the <see cref="SimulationYears"/> has been modified.
	''' </summary>
	Public Event ChangedSimulationYears As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifiedValueWithUndoEventArgs(Of Double))

	''' <summary>
	''' Fired when an attempted change of <see cref="SimulationYears"/> is canceled.
	''' </summary>
	Public Event ChangeSimulationYearsCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyValueCanceledEventArgs(Of Double))

	''' <summary>
	''' Fired when a microgrid settings is about to be added to <see cref="MicrogridSettings"/>, can cancel the change.
	''' </summary>
	Public Event AddingMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingListEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired after a microgrid settings is added to <see cref="MicrogridSettings"/>, cannot cancel the change.
	''' </summary>
	Public Event AfterAddingMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingListEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when a microgrid settings is added to the <see cref="MicrogridSettings"/>.
	''' </summary>
	Public Event AddedMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifiedListWithUndoEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when an attempted add of a microgrid settings is canceled.
	''' </summary>
	Public Event AddMicrogridSettingsCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyListCanceledEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when a microgrid settings is about to be removed from <see cref="MicrogridSettings"/>, can cancel the change.
	''' </summary>
	Public Event RemovingMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingListEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired after a microgrid settings is removed from <see cref="MicrogridSettings"/>, cannot cancel the change.
	''' </summary>
	Public Event AfterRemovingMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingListEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when a microgrid settings is removed from the <see cref="MicrogridSettings"/>.
	''' </summary>
	Public Event RemovedMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifiedListWithUndoEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when an attempted removal of a microgrid settings is canceled.
	''' </summary>
	Public Event RemoveMicrogridSettingsCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyListCanceledEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when the <see cref="MicrogridSettings"/> is about to be modified, can cancel the change.
	''' </summary>
	Public Event MovingMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, MovingListItemEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired after the <see cref="MicrogridSettings"/> is changed, cannot cancel the change.
	''' </summary>
	Public Event AfterMovingMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, MovingListItemEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when the <see cref="MicrogridSettings"/> has been modified.
	''' </summary>
	Public Event MovedMicrogridSettings As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, MovedListItemWithUndoEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when an attempted change of the <see cref="MicrogridSettings"/> is canceled.
	''' </summary>
	Public Event MoveMicrogridSettingsCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, MoveListItemCanceledEventArgs(Of PRMMicrogridSettings))

	''' <summary>
	''' Fired when the <see cref="PowerflowType"/> property is about to be modified, can cancel the change.
	''' </summary>
	Public Event ChangingPowerflowType As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of PowerflowTypeEnum))

	''' <summary>
	''' Fired after the <see cref="PowerflowType"/> property is changed, cannot cancel the change.
	''' </summary>
	Public Event AfterChangingPowerflowType As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of PowerflowTypeEnum))

	''' <summary>
	''' Fired when the choice of <see cref="PowerflowType"/> has been modified.
	''' </summary>
	Public Event ChangedPowerflowType As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifiedValueWithUndoEventArgs(Of PowerflowTypeEnum))

	''' <summary>
	''' Fired when an attempted change of <see cref="PowerflowType"/> is canceled.
	''' </summary>
	Public Event ChangePowerflowTypeCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyValueCanceledEventArgs(Of PowerflowTypeEnum))

	''' <summary>
	''' Fired when the <see cref="PowerflowPrecision"/> property is about to be modified, can cancel the change.
	''' </summary>
	Public Event ChangingPowerflowPrecision As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of PowerflowPrecisionEnum))

	''' <summary>
	''' Fired after the <see cref="PowerflowPrecision"/> property is changed, cannot cancel the change.
	''' </summary>
	Public Event AfterChangingPowerflowPrecision As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of PowerflowPrecisionEnum))

	''' <summary>
	''' Fired when the choice of <see cref="PowerflowPrecision"/> has been modified.
	''' </summary>
	Public Event ChangedPowerflowPrecision As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifiedValueWithUndoEventArgs(Of PowerflowPrecisionEnum))

	''' <summary>
	''' Fired when an attempted change of <see cref="PowerflowPrecision"/> is canceled.
	''' </summary>
	Public Event ChangePowerflowPrecisionCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyValueCanceledEventArgs(Of PowerflowPrecisionEnum))

	''' <summary>
	''' Fired when the <see cref="UseReliability"/> property is about to be modified, can cancel the change.
	''' </summary>
	Public Event ChangingUseReliability As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Fired after the <see cref="UseReliability"/> property is changed, cannot cancel the change.
	''' </summary>
	Public Event AfterChangingUseReliability As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Fired when the choice of <see cref="UseReliability"/> has been modified.
	''' </summary>
	Public Event ChangedUseReliability As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifiedValueWithUndoEventArgs(Of Boolean))

	''' <summary>
	''' Fired when an attempted change of <see cref="UseReliability"/> is canceled.
	''' </summary>
	Public Event ChangeUseReliabilityCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyValueCanceledEventArgs(Of Boolean))

	''' <summary>
	''' Fired when the <see cref="UseFragility"/> property is about to be modified, can cancel the change.
	''' </summary>
	Public Event ChangingUseFragility As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Fired after the <see cref="UseFragility"/> property is changed, cannot cancel the change.
	''' </summary>
	Public Event AfterChangingUseFragility As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Fired when the <see cref="UseFragility"/> has been modified.
	''' </summary>
	Public Event ChangedUseFragility As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifiedValueWithUndoEventArgs(Of Boolean))

	''' <summary>
	''' Fired when an attempted change of <see cref="UseFragility"/> is canceled.
	''' </summary>
	Public Event ChangeUseFragilityCanceled As Common.Events.UtilFuncs.EventHandler(Of PRMSettings, ModifyValueCanceledEventArgs(Of Boolean))

#End Region

#Region "Error Logging"

	''' <summary>
	''' Manages the creation of log entries
	''' </summary>
	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(PRMSettings), False)

	''' <summary>
	''' The ids of different errors.
	''' </summary>
	Private Enum ERRS
		''' <summary>
		''' The number of years you set the islanded simulator to run is not positive (error).
		''' </summary>
		NON_POSITIVE_SIM_YEARS = 0

		''' <summary>
		''' The islanded simulator is set for no powerflow calculations during islanded simulation but a microgrid requires such calculations.
		''' </summary>
		NEED_PF_CALCS = 1

		''' <summary>
		''' There are reliability problems warning.
		''' </summary>
		IGNORE_RELIABILITY = 2

		''' <summary>
		''' There are fragility problems warning.
		''' </summary>
		IGNORE_FRAGILITY = 3

	End Enum

	''' <summary>
	''' Sets up the log entry prototypes.
	''' </summary>
	Shared Sub New()
		' Every ERRS id needs a prototype before an entry can be added. NON_POSITIVE_SIM_YEARS
		' is an input error, while the other three are only warnings.
		LOGENTMGR.Prototype(ERRS.NON_POSITIVE_SIM_YEARS) = MakePrototype(LogCategories.Error, "The number of years of islanded simulation must be greater than 0.", "The islanded simulator must operate for a positive amount of time.  Generally, this amount of time should be long enough so that many replications of the modeled utility outage occur.")
		LOGENTMGR.Prototype(ERRS.IGNORE_RELIABILITY) = MakePrototype(LogCategories.WARNING, "There are reliability inputs (failure modes) in the model but the simulator is set to ignore them.", "There are reliability inputs but they will be ignored during a solve.  If this is the intent, then this warning can be safely ignored.")
		LOGENTMGR.Prototype(ERRS.IGNORE_FRAGILITY) = MakePrototype(LogCategories.WARNING, "There are fragility inputs (fragility curves) in the model but the simulator is set to ignore them.", "There are fragility inputs but they will be ignored during a solve.  If this is the intent, then this warning can be safely ignored.")
		LOGENTMGR.Prototype(ERRS.NEED_PF_CALCS) = MakePrototype(LogCategories.WARNING, "Powerflow calculations are Not specified but are needed by 1 Or more microgrids.", "One Or more of the modeled microgrids require powerflow calculations in order to populate some configured metrics.  However, the islanded simulator Is Not configured to compute these values.  To fix this, either choose the appropriate powerflow calculations or remove any powerflow dependent metrics from all microgrids.")
		' This runs after all prototypes are set up.
		LOGENTMGR.AssertEntityType(GetType(PRMSettings))

	End Sub

#End Region

#Region "Field names"

	''' <summary>
	''' Reflection information for <see cref="SimulationYears"/>.
	''' </summary>
	Private Shared ReadOnly SIM_YEARS_PROP As PropertyInfo = GetType(PRMSettings).GetProperty(SIM_YRS_TAG, Type.EmptyTypes)

	''' <summary>
	''' Reflection information for <see cref="PowerflowType"/>.
	''' </summary>
	Private Shared ReadOnly PF_TYPE_PROP As PropertyInfo = GetType(PRMSettings).GetProperty(PF_TYPE_TAG, Type.EmptyTypes)

	''' <summary>
	''' Reflection information for <see cref="PowerflowPrecision"/>.
	''' </summary>
	Private Shared ReadOnly PF_PREC_PROP As PropertyInfo = GetType(PRMSettings).GetProperty(PF_PREC_TAG, Type.EmptyTypes)

	''' <summary>
	''' Reflection information for <see cref="UseReliability"/>.
	''' </summary>
	Private Shared ReadOnly USE_RELIABILITY_PROP As PropertyInfo = GetType(PRMSettings).GetProperty(USE_REL_TAG, Type.EmptyTypes)

	''' <summary>
	''' Reflection information for <see cref="UseFragility"/>.
	''' </summary>
	Private Shared ReadOnly USE_FRAGILITY_PROP As PropertyInfo = GetType(PRMSettings).GetProperty(USE_FRAG_TAG, Type.EmptyTypes)

#End Region

#Region "Serialization Tags"

	''' <summary>
	''' The serialization identifier for the simulation length.
	''' </summary>
	Private Const SIM_YRS_TAG As String = "SimulationYears"

	''' <summary>
	''' The serialization identifier for the powerflow type.
	''' </summary>
	Private Const PF_TYPE_TAG As String = "PowerflowType"

	''' <summary>
	''' The serialization identifier for the powerflow precision.
	''' </summary>
	Private Const PF_PREC_TAG As String = "PowerflowPrecision"

	''' <summary>
	''' The serialization identifier for the reliability use.
	''' </summary>
	Private Const USE_REL_TAG As String = "UseReliability"

	''' <summary>
	''' The serialization identifier for the fragility use.
	''' </summary>
	Private Const USE_FRAG_TAG As String = "UseFragility"

#End Region

	''' <summary>
	''' The number of years to simulate for.
	''' </summary>
	Private _simYears As Double = 1000.0

	''' <summary>
	''' The reference to the integrated system driver.
	''' </summary>
	Private WithEvents myApp As Driver = Driver.INSTANCE

	''' <summary>
	''' Manages the list of microgrid specific settings
	''' </summary>
	Private WithEvents myMGSettings As MGSettingsCol = New MGSettingsCol()

#Region "Simulation Length"

	''' <summary>
	''' Get the # of years to simulate for.
	''' </summary>
	<EventAffiliatedValue>
	Public Property SimulationYears As Double
		Get
			' The value is returned without any check. A value loaded from a file or restored
			' by undo may be non-positive until CheckSimulationYears flags it.
			Return _simYears
		End Get
		Set(value As Double)
			' A plain assignment still runs through the undoable path, using a fresh undo pack
			' of its own.
			SimulationYears(New UndoPack("")) = value
		End Set
	End Property

	''' <summary>
	''' Set the # of years to simulate for.
	''' </summary>
	Public WriteOnly Property SimulationYears(ByVal undos As IUndoPack) As Double
		Set(ByVal value As Double)
			' Assigning the current value is a no-op, so no events fire and no undo entry is
			' recorded.
			If (value <> Me.SimulationYears) Then
				' The Changing event can cancel here; me_ChangingSimulationYears rejects any
				' value of 0 or below. On undo or redo, the field is restored through
				' ResetSimulationYears, which writes it without that check.
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of PRMSettings, Double)(Me, Me.StringID, SIM_YRS_TAG, _simYears, value,
					Sub(v) ResetSimulationYears(v), ChangingSimulationYearsEvent, AfterChangingSimulationYearsEvent, ChangedSimulationYearsEvent,
					ChangeSimulationYearsCanceledEvent, AddressOf MyBase.RaisePropertyChanged, SIM_YEARS_PROP,
					"simulation years change", Common.Entities.UtilFuncs.BuildChangeDescription(Of Double)("Simulation Years", Me, _simYears, value), undos, Nothing, True)
			End If
		End Set
	End Property

#End Region

#Region "Powerflow"

	''' <summary>
	''' The type of powerflow calculations.
	''' </summary>
	Private _pfType As PowerflowTypeEnum = PowerflowTypeEnum.None

	''' <summary>
	''' Get the  powerflow type.
	''' </summary>
	<EventAffiliatedValue>
	Public Property PowerflowType As PowerflowTypeEnum
		Get
			Return _pfType

		End Get
		Set(ByVal value As PowerflowTypeEnum)
			' A plain assignment is made undoable with a fresh undo pack.
			PowerflowType(New UndoPack("")) = value

		End Set
	End Property

	''' <summary>
	''' Set the powerflow type, changed with an undo/redo.
	''' </summary>
	Public WriteOnly Property PowerflowType(ByVal undos As IUndoPack) As PowerflowTypeEnum
		Set(ByVal value As PowerflowTypeEnum)
			' Equal values skip the undo manager, so no events are raised and no undo entry is
			' made.
			If (value <> Me.PowerflowType) Then
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of PRMSettings, PowerflowTypeEnum)(Me, Me.StringID, PF_TYPE_TAG, _pfType, value,
					Sub(v) ResetPowerflowType(v), ChangingPowerflowTypeEvent, AfterChangingPowerflowTypeEvent, ChangedPowerflowTypeEvent,
					ChangePowerflowTypeCanceledEvent, AddressOf MyBase.RaisePropertyChanged, PF_TYPE_PROP, "powerflow type change",
					Common.Entities.UtilFuncs.BuildChangeDescription(Of PowerflowTypeEnum)("Powerflow Type", Me, _pfType, value), undos, Nothing, True)

			End If

		End Set
	End Property

	''' <summary>
	''' Gets whether any of the powerflow calculations will be performed.
	''' </summary>
	Public ReadOnly Property WillComputePowerflow As Boolean
		Get
			' Both DC and AC count as computing powerflow. Only None returns False.
			Return (Me.PowerflowType <> PowerflowTypeEnum.None)

		End Get
	End Property

	''' <summary>
	''' The type of precision used in powerflow calculations.
	''' </summary>
	Private _pfPrec As PowerflowPrecisionEnum = PowerflowPrecisionEnum.Medium

	''' <summary>
	''' Get the  powerflow precision.
	''' </summary>
	<EventAffiliatedValue>
	Public Property PowerflowPrecision As PowerflowPrecisionEnum
		Get
			Return _pfPrec
		End Get
		Set(ByVal value As PowerflowPrecisionEnum)
			PowerflowPrecision(New UndoPack("")) = value
		End Set
	End Property

	''' <summary>
	''' Set the powerflow precision, changed with an undo/redo.
	''' </summary>
	Public WriteOnly Property PowerflowPrecision(ByVal undos As IUndoPack) As PowerflowPrecisionEnum
		Set(ByVal value As PowerflowPrecisionEnum)
			' Equal values skip the undo manager, so no events are raised and no undo entry is
			' made.
			If (value <> Me.PowerflowPrecision) Then
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of PRMSettings, PowerflowPrecisionEnum)(Me, Me.StringID, PF_PREC_TAG, _pfPrec, value,
					Sub(v) ResetPowerflowPrecision(v), ChangingPowerflowPrecisionEvent, AfterChangingPowerflowPrecisionEvent, ChangedPowerflowPrecisionEvent,
					ChangePowerflowPrecisionCanceledEvent, AddressOf MyBase.RaisePropertyChanged, PF_PREC_PROP, "powerflow precision change",
					Common.Entities.UtilFuncs.BuildChangeDescription(Of PowerflowPrecisionEnum)("Powerflow Precision", Me, _pfPrec, value), undos, Nothing, True)
			End If

		End Set
	End Property

	''' <summary>
	''' Whether or not to use reliability data (failure modes) in islanded simulation.
	''' </summary>
	Private _useReliability As Boolean = True

	''' <summary>
	''' Get whether or not to use reliability data (failure modes)  in islanded simulation.
	''' </summary>
	<EventAffiliatedValue>
	Public Property UseReliability As Boolean
		Get
			Return _useReliability
		End Get
		Set(value As Boolean)
			UseReliability(New UndoPack("")) = value
		End Set
	End Property

	''' <summary>
	''' Set whether or not to use reliability data (failure modes)  in islanded simulation.
	''' </summary>
	Public WriteOnly Property UseReliability(ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			' Equal values skip the undo manager, so no events are raised and no undo entry is
			' made.
			If (value <> Me.UseReliability) Then
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of PRMSettings, Boolean)(Me, Me.StringID, USE_REL_TAG, _useReliability, value,
					Sub(v) ResetUseReliability(v), ChangingUseReliabilityEvent, AfterChangingUseReliabilityEvent, ChangedUseReliabilityEvent,
					ChangeUseReliabilityCanceledEvent, AddressOf MyBase.RaisePropertyChanged, USE_RELIABILITY_PROP, "use reliability change",
					Common.Entities.UtilFuncs.BuildChangeDescription(Of Boolean)("Use Reliability", Me, _useReliability, value), undos, Nothing, True)
			End If

		End Set
	End Property

	''' <summary>
	''' What's wrong regarding the use reliability setting.
	''' </summary>
	Public Overridable Function CheckUseReliability(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		ValidateLog(errLog)

		'It is ok to be a "useReliability="false" if there are no failuremode at all.
		If Not Me.UseReliability AndAlso Me.Site.HasAnyFailureModes Then
			LOGENTMGR.AddEntryIf(ERRS.IGNORE_RELIABILITY, errLog, Me, Driver.LogEntryRegistry)
		End If

		Return errLog
	End Function

	''' <summary>
	''' Whether or not to use fragility in islanded simulation.
	''' </summary>
	Private _useFragility As Boolean = True

	''' <summary>
	''' Get whether or not to use fragility in islanded simulation.
	''' </summary>
	<EventAffiliatedValue>
	Public Property UseFragility As Boolean
		Get
			Return _useFragility

		End Get
		Set(value As Boolean)
			UseFragility(New UndoPack("")) = value

		End Set
	End Property

	''' <summary>
	''' Set whether or not to use fragility in islanded simulation.
	''' </summary>
	Public WriteOnly Property UseFragility(ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			' Equal values skip the undo manager, so no events are raised and no undo entry is
			' made.
			If (value <> Me.UseFragility) Then
				MyBase.UndoManager.ExecuteUndoablePropertyChange(Of PRMSettings, Boolean)(Me, Me.StringID, USE_FRAG_TAG, _useFragility, value,
					Sub(v) ResetUseFragility(v), ChangingUseFragilityEvent, AfterChangingUseFragilityEvent, ChangedUseFragilityEvent,
					ChangeUseFragilityCanceledEvent, AddressOf MyBase.RaisePropertyChanged, USE_FRAGILITY_PROP, "use fragility change",
					Common.Entities.UtilFuncs.BuildChangeDescription(Of Boolean)("Use Fragility", Me, _useFragility, value), undos, Nothing, True)
			End If

		End Set
	End Property

	''' <summary>
	''' What's wrong regarding the use fragility setting.
	''' </summary>
	Public Overridable Function CheckUseFragility(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		ValidateLog(errLog)

		'It is ok to be a "useFragility="false" if there are no fragility inputs at all.
		If Not Me.UseFragility AndAlso Me.Site.HasAnyFragility Then
			LOGENTMGR.AddEntryIf(ERRS.IGNORE_FRAGILITY, errLog, Me, Driver.LogEntryRegistry)
		End If

		Return errLog
	End Function

	''' <summary>
	''' The resulting number of simulated utility outages if the simulator runs for <see cref="SimulationYears"/> years.  This value will be approximate when
	''' utility outages by year are modeled.
	''' </summary>
	Public ReadOnly Property EstimatedSimulatedOutages() As Double
		Get
			Dim pu As PowerUtility = Me.Site.PowerUtility

			' For example, 1000 years at 0.5 outages per year gives 500 outages. Because
			' outages per year is approximate, so is the result.
			Return _simYears * pu.ApproximateOutagesPerYear

		End Get
	End Property

#End Region

#End Region

#Region "Simulation Units"

	''' <summary>
	''' Answers whether or not we should use an infinite amount of diesel fuel for the given <paramref name="ofTank"/>.
	''' </summary>
	Public Property UseInfiniteDieselFuel(ByVal ofTank As DieselTank) As Boolean
		Get
			' Reading or writing a tank's flag goes through the getter that creates missing
			' microgrid settings. A tank whose microgrid has no settings yet gets default ones
			' added first.
			Return MicrogridSettings(ofTank.Microgrid)(ofTank)

		End Get
		Set(ByVal value As Boolean)
			MicrogridSettings(ofTank.Microgrid)(ofTank) = value

		End Set
	End Property

	''' <summary>
	''' Set whether or not we should use an infinite amount of diesel fuel for the given <paramref name="ofTank"/>, changed with an undo/redo.
	''' </summary>
	Public WriteOnly Property UseInfiniteDieselFuel(ByVal ofTank As DieselTank, ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			' The undo pack is passed on, so the change is recorded in the caller's undo
			' group.
			MicrogridSettings(ofTank.Microgrid)(ofTank, undos) = value

		End Set
	End Property

	''' <summary>
	''' Answers whether or not we should use an infinite amount of propane for the given <paramref name="ofTank"/>.
	''' </summary>
	Public Property UseInfinitePropane(ByVal ofTank As PropaneTank) As Boolean
		Get
			Return MicrogridSettings(ofTank.Microgrid).UseInfinitePropane(ofTank)

		End Get
		Set(ByVal value As Boolean)
			MicrogridSettings(ofTank.Microgrid).UseInfinitePropane(ofTank) = value
		End Set
	End Property

	''' <summary>
	''' Set whether or not we should use an infinite amount of propane for the given <paramref name="ofTank"/>, changed with an undo/redo.
	''' </summary>
	Public WriteOnly Property UseInfinitePropane(ByVal ofTank As PropaneTank, ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			MicrogridSettings(ofTank.Microgrid).UseInfinitePropane(ofTank, undos) = value
		End Set
	End Property

#End Region

#Region "Microgrid specific data"

	''' <summary>
	''' Manages the settings for individual microgrids.
	''' </summary>
	Private Class MGSettingsCol
		Inherits ObservableKeyedBindingListWithUndo(Of Microgrid, PRMMicrogridSettings)

		''' <summary>
		''' Creates a new collection.
		''' </summary>
		Public Sub New()
			' Microgrids are matched by unique identity, and items are kept in the order they
			' were added.
			MyBase.New(UniquelyIdentifiedComparer(Of Microgrid).INSTANCE, 8, SortType.ADD_ORDER)

		End Sub

		''' <summary>
		''' Gets the key for the item.
		''' </summary>
		Protected Overrides Function GetKeyForItem(ByVal item As PRMMicrogridSettings) As Microgrid
			' The key is read from the item itself. An item with no microgrid cannot be keyed,
			' which is why unresolved settings are held in ResolveData instead.
			Return item.Microgrid
		End Function

	End Class

	''' <summary>
	''' Get the collection of microgrid islanded settings.
	''' </summary>
	Public ReadOnly Property MicrogridSettings As IReadOnlyKeyedCollection(Of Microgrid, PRMMicrogridSettings)
		Get
			Return Me.myMGSettings

		End Get
	End Property

	''' <summary>
	''' Gets the settings for the given microgrid.
	''' </summary>
	Public ReadOnly Property MicrogridSettings(ByVal forMG As Microgrid) As PRMMicrogridSettings
		Get
			' Reading the settings of a microgrid that has none creates and adds default
			' settings. Even a plain read can therefore grow the collection, and it never
			' returns Nothing for a microgrid.
			Dim settings As PRMMicrogridSettings = Nothing

			If Not Me.myMGSettings.TryGetItem(forMG, settings) Then
				settings = New PRMMicrogridSettings(forMG)
				Me.myMGSettings.Add(settings)

			End If

			Return settings

		End Get
	End Property

	''' <summary>
	''' Check to see if the microgrid settings is valid.
	''' </summary>
	Public Overridable Function CheckMicrogridSettings(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		Return Common.Entities.UtilFuncs.VerifyEntities(Me.myMGSettings, errLog, Nothing)

	End Function


#End Region

#Region "Comparisons"

	''' <summary>
	''' Returns <c>True</c> if the object is equal to the other.
	''' </summary>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		If (obj Is Me) Then Return True
		Dim other As PRMSettings = TryCast(obj, PRMSettings)

		' Equality is delegated to the = operator once the type matches.
		Return ((other IsNot Nothing) AndAlso (Me = other))

	End Function

	''' <summary>
	''' Returns <c>True</c> if the other entity is equal to this.
	''' </summary>
	Public Overrides Function Equals(ByVal other As Common.Entities.IEntity, ByVal idMap As Common.Entities.GUIDMapManager) As Boolean
		If (other Is Me) Then Return True
		Dim settings As PRMSettings = TryCast(other, PRMSettings)

		If (settings Is Nothing) Then Return False
		If Not MyBase.Equals(other, idMap) Then Return False
		' All five scalar settings must match before the microgrid settings are compared.
		If (_simYears <> settings._simYears) OrElse (_pfType <> settings._pfType) OrElse (_pfPrec <> settings._pfPrec) OrElse (_useReliability <> settings._useReliability) OrElse (_useFragility <> settings._useFragility) Then Return False

		' Microgrid settings are compared using the ID map, so entities copied with new IDs
		' can still match their originals.
		Return Common.Entities.UtilFuncs.ItemListEquality(Of PRMMicrogridSettings, PRMMicrogridSettings)(settings.myMGSettings, myMGSettings, idMap, True)

	End Function

	''' <summary>
	''' Returns <c>True</c> if the other uniquely identified object has the same non-GUID data as this.
	''' </summary>
	Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
		If (other Is Me) Then Return True
		Dim settings As PRMSettings = TryCast(other, PRMSettings)

		If (settings Is Nothing) Then Return False
		If Not MyBase.NonGUIDEquals(other) Then Return False
		If (_simYears <> settings._simYears) OrElse (_pfType <> settings._pfType) OrElse (_pfPrec <> settings._pfPrec) OrElse (_useReliability <> settings._useReliability) OrElse (_useFragility <> settings._useFragility) Then Return False

		' Microgrid settings are compared on their non-GUID data only, so copies with
		' different IDs compare equal.
		Return Common.Collections.UtilFuncs.ItemListEquality(Of PRMMicrogridSettings, PRMMicrogridSettings)(settings.myMGSettings, myMGSettings, IUniquelyIdentified.NonGUIDComparer(Of PRMMicrogridSettings).INSTANCE)

	End Function

	''' <summary>
	''' Returns <c>True</c> if the objects are equal.
	''' </summary>
	Public Shared Operator =(ByVal o1 As PRMSettings, ByVal o2 As PRMSettings) As Boolean
		' The base Entity data is compared first; any difference there ends the comparison.
		If Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then Return False
		If (o1._simYears <> o2._simYears) OrElse (o1._pfType <> o2._pfType) OrElse (o1._pfPrec <> o2._pfPrec) OrElse (o1._useReliability <> o2._useReliability) OrElse (o1._useFragility <> o2._useFragility) Then Return False

		' No comparer is passed, so the microgrid settings are compared with their own
		' equality.
		Return Common.Collections.UtilFuncs.ItemListEquality(Of PRMMicrogridSettings, PRMMicrogridSettings)(o1.myMGSettings, o2.myMGSettings, Nothing)

	End Operator

	''' <summary>
	''' Returns <c>True</c> when the <paramref name="o1"/> and <paramref name="o2"/> are NOT equal.
	''' </summary>
	Public Shared Operator <>(ByVal o1 As PRMSettings, ByVal o2 As PRMSettings) As Boolean
		' Defined as the exact negation of =, so the two operators cannot disagree.
		Return Not (o1 = o2)

	End Operator


#End Region

#Region "Serialization"

	''' <summary>
	''' Add entries to the serialization node.
	''' </summary>
	Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Common.Serialization.IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

		' The tag strings are also the property names looked up by reflection for the
		' property-change calls. Renaming a property or a tag without the other leaves that
		' PropertyInfo empty.
		into.AddDouble(SIM_YRS_TAG, _simYears)
		' Enum values are stored as their Int32 numbers. Changing the numbers given to the
		' members of PowerflowTypeEnum or PowerflowPrecisionEnum changes how saved projects
		' load.
		into.AddInt32(PF_TYPE_TAG, _pfType)
		into.AddInt32(PF_PREC_TAG, _pfPrec)
		into.AddBoolean(USE_REL_TAG, _useReliability)
		into.AddBoolean(USE_FRAG_TAG, _useFragility)

		' Microgrid settings are written after the scalar fields and read back in the same
		' order in Deserialize.
		Common.Entities.UtilFuncs.SerializeEntities(into, myMGSettings, typeTag, errLog)

		Return errLog

	End Function

	''' <summary>
	''' The data waiting to be resolved after a deserialization or a copy across sites.
	''' </summary>
	Private _resDat As ResolveData

	''' <summary>
	''' Reads data from the serialization node.
	''' </summary>
	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Common.Serialization.IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

		' A settings object must carry a name after loading, so an empty one is replaced and
		' the replacement is logged as a warning.
		If String.IsNullOrEmpty(Me.StringID) Then
			Me.StringID = "Islanded Simulation Settings"

			errLog.AddEntry(LogCategories.WARNING, "The settings object for the islanded simulation loaded an empty name.  It was changed to ""Islanded Simulation Settings"".", Nothing)

		End If

		Dim tempIntValue As Integer = 0
		' A value stored as a 32-bit integer is accepted first and widened to Double.
		' Otherwise the value is read as a Double, falling back to 1000 years, the same as the
		' field's default.
		If from.TryGetInt32(SIM_YRS_TAG, tempIntValue) Then
			' Writing the field directly skips the Changing event, so a non-positive value can
			' be loaded. CheckSimulationYears is what reports it afterwards.
			_simYears = tempIntValue
		Else
			_simYears = ExtractDouble(from, SIM_YRS_TAG, 1000.0, errLog, Me.StringID, "")
		End If

		' A missing entry falls back to 0, which is PowerflowTypeEnum.None and matches the
		' field's default.
		_pfType = CType(ExtractInt32(from, PF_TYPE_TAG, 0, errLog, Me.StringID, "No Powerflow"), PowerflowTypeEnum)
		' A missing entry falls back to Medium, the field's default; its display name is
		' passed along for the log message.
		_pfPrec = CType(ExtractInt32(from, PF_PREC_TAG, PowerflowPrecisionEnum.Medium, errLog, Me.StringID, Common.Util.UtilFuncs.GetEnumDisplayValue(Of PowerflowPrecisionEnum)(PowerflowPrecisionEnum.Medium, "Name")), PowerflowPrecisionEnum)
		' Both flags default to True when absent, matching the field defaults.
		_useReliability = ExtractBoolean(from, USE_REL_TAG, True, errLog, Me.StringID, "")
		_useFragility = ExtractBoolean(from, USE_FRAG_TAG, True, errLog, Me.StringID, "")

		' Microgrid settings read from the file are held here rather than in myMGSettings.
		' That collection is keyed by each item's Microgrid, and those references are only
		' bound later, in ResolveAllReferences. Each deserialization replaces any data still
		' waiting from an earlier load or copy.
		_resDat = New ResolveData() With {.MGSettings = New Common.Databinding.UIDKeyedCollection(Of PRMMicrogridSettings)()}
		Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, _resDat.MGSettings, False)

		Return errLog

	End Function

	''' <summary>
	''' This is used to manage the resolution of data.
	''' </summary>
	Private Class ResolveData

		''' <summary>
		''' Get or set the collection of microgrid specific settings.
		''' </summary>
		Public Property MGSettings() As Common.Databinding.UIDKeyedCollection(Of PRMMicrogridSettings) = New Common.Databinding.UIDKeyedCollection(Of PRMMicrogridSettings)()

	End Class

	''' <summary>
	''' Tells all child entities to resolve references.
	''' </summary>
	Public Overrides Sub ResolveAllReferences()
		MyBase.ResolveAllReferences()

		If (_resDat IsNot Nothing) Then

			' Each waiting setting is bound to this settings' site before it is added. The
			' order matters because the live collection takes its key from the microgrid that
			' this call sets.
			For Each mgSetting In _resDat.MGSettings
				mgSetting.ResolveAllReferences(Me.mySite)
				Me.myMGSettings.Add(mgSetting)
			Next

			' Any waiting item that now appears in the live collection is dropped from the
			' waiting set.
			For Each mgSetting In Me.myMGSettings
				_resDat.MGSettings.Remove(mgSetting)
			Next

			' The waiting data is cleared only when every item made it into the live
			' collection. Otherwise it stays, and the leftover items are seen again on the
			' next call.
			If (_resDat.MGSettings.Count = 0) Then _resDat = Nothing

		End If

	End Sub

	''' <summary>
	''' Tells all child items to verify that all of their references are resolved after a deserialization.
	''' </summary>
	Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.VerifyAllReferencesResolved(errLog)

		If (_resDat IsNot Nothing) Then
		End If

		Return errLog

	End Function


#End Region

#Region "Living List Events"

	''' <summary>
	''' Reset whether or not to use reliability data in islanded simulation.
	''' </summary>
	Protected Sub ResetUseReliability(ByVal toVal As Boolean)
		_useReliability = toVal

	End Sub

	''' <summary>
	''' Reset whether or not to use fragility in islanded simulation.
	''' </summary>
	Protected Sub ResetUseFragility(ByVal toVal As Boolean)
		_useFragility = toVal

	End Sub

	''' <summary>
	''' Reset the number of years to simulate for.
	''' </summary>
	Protected Sub ResetSimulationYears(ByVal toVal As Double)
		_simYears = toVal

	End Sub

	''' <summary>
	''' Reset the powerflow type.
	''' </summary>
	Protected Sub ResetPowerflowType(ByVal pfType As PowerflowTypeEnum)
		_pfType = pfType

	End Sub

	''' <summary>
	''' Reset the powerflow precision.
	''' </summary>
	Protected Sub ResetPowerflowPrecision(ByVal pfPrec As PowerflowPrecisionEnum)
		_pfPrec = pfPrec

	End Sub

#Region "Site"

	''' <summary>
	''' Handles the case when a model is added.
	''' </summary>
	Private Sub mySite_AddedModel(ByVal sender As DRANONO.SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.AddedModel
		' A new microgrid gets its settings at once through the creating getter. The returned
		' value is unused; only the side effect matters.
		Dim mg As Microgrid = TryCast(args.Item, Microgrid)
		If (mg IsNot Nothing) Then
			' this will create the microgrid's settings
			Dim prmMGSetting = Me.MicrogridSettings(mg)

		End If

	End Sub

	''' <summary>
	''' Handles the case when a model is removed.
	''' </summary>
	Private Sub mySite_RemovedModel(ByVal sender As DRANONO.SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.RemovedModel
		Dim mg As Microgrid = TryCast(args.Item, Microgrid)
		If (mg IsNot Nothing) Then
			' The settings are removed by their microgrid key, since the collection is keyed
			' by Microgrid.
			Me.myMGSettings.Remove(mg)
		End If

	End Sub

#End Region

#End Region

#Region "Throttled Events"

	''' <summary>
	''' Handles the case when the simulation length is changing and modifies if needed.
	''' </summary>
	Private Sub me_ChangingSimulationYears(ByVal sender As PRMSettings, ByVal args As ModifyingValueEventArgs(Of Double)) Handles Me.ChangingSimulationYears
		' Zero is rejected along with negatives, because a run needs a positive length. The
		' reason given matches the NON_POSITIVE_SIM_YEARS log text.
		If (args.NewValue <= 0.0) Then
			args.CancelWithReason("The number of years of islanded simulation must be greater than 0.", LogCategories.Error)
		End If

	End Sub

#End Region

#Region "Construction and Cloning"

	''' <summary>
	''' Creates a new settings object.
	''' </summary>
	Public Sub New(ByVal forSite As Site)
		' This default name matches the one given on load when a saved name is empty.
		Me.New(forSite, "Islanded Simulation Settings")

	End Sub

	''' <summary>
	''' Creates a new settings object.
	''' </summary>
	Public Sub New(ByVal forSite As Site, ByVal name As String)
		MyBase.New(forSite, name, True, True)

	End Sub

	''' <summary>
	''' Creates a deep copy of the object.
	''' </summary>
	Public Sub New(ByVal copy As PRMSettings, Optional ByVal copyUID As Boolean = False)
		' Copying without naming a site keeps the source's site, so this path always takes the
		' same-site branch below.
		Me.New(copy, copy.mySite, copyUID)

	End Sub

	''' <summary>
	''' Creates a deep copy of the object.
	''' </summary>
	Public Sub New(ByVal copy As PRMSettings, ByVal forSite As Site, Optional ByVal copyUID As Boolean = False)
		MyBase.New(copy, forSite, copyUID)

		'basic
		Me._simYears = copy._simYears
		Me._pfType = copy._pfType
		Me._pfPrec = copy._pfPrec
		Me._useReliability = copy._useReliability
		Me._useFragility = copy._useFragility

		' Site identity is compared by reference. Only the very same site object takes the
		' direct-copy branch.
		If (forSite Is copy.Site) Then
			' copying the settings within the same site
			' the powerflow manager clones the settings for each copy of the system model
			' do not do this at istantiation, because these settings should be tored in the site files
			For Each mgSetting In copy.MicrogridSettings
				' Within one site, the clones keep pointing at the same microgrids, so they
				' can go straight into the keyed collection.
				Me.myMGSettings.Add(DirectCast(mgSetting.Clone(copyUID), PRMMicrogridSettings))
			Next

		Else
			' copying the settings across two different sites
			_resDat = New ResolveData()
			For Each mgSetting In copy.myMGSettings
				Dim prmMGSetting = DirectCast(mgSetting.Clone(copyUID), PRMMicrogridSettings)
				prmMGSetting.ResetMicrogrid(Nothing)

				_resDat.MGSettings.Add(prmMGSetting)
			Next

		End If

	End Sub

#End Region

#Region "Helper Functions"

	''' <summary>
	''' Registers the settings log entries.
	''' </summary>
	Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
		' Base entity log entries are registered before this class's own entries.
		Entity.RegisterAllLogEntries(reg)

		LOGENTMGR.RegisterAllEntries(reg)

	End Sub

	''' <summary>
	''' Gets the log entry prototypes that could be in the to do log for this entity.
	''' </summary>
	Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of Common.Logging.LogEntryPrototype))
		MyBase.GetEntryPrototypes(into)

		' The prototypes of this class are added after those of the base class.
		into.AddRange(LOGENTMGR.AllPrototypes)

	End Sub

	''' <summary>
	''' Looks through the microgrids for to do comments defining to dos.
	''' </summary>
	Public Overridable Function CheckMicrogirdSettingsNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
		Return Entities.UtilFuncs.CheckNotesForToDos(Me.myMGSettings, toDoLog, ignoreCase)

	End Function

	''' <summary>
	''' Looks through the settings for to do comments defining to dos.
	''' </summary>
	Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
		' Microgrid to-dos go into the log before the settings' own to-dos.
		toDoLog = Me.CheckMicrogirdSettingsNotesForToDos(toDoLog, ignoreCase)

		Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)

	End Function

#End Region

#Region "Powerflow Calculations"

	''' <summary>
	''' Verify there are powerflow calculations if needed.
	''' </summary>
	Public Overridable Function CheckPowerflowType(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		ValidateLog(errLog)

		If (Me.WillComputePowerflow) Then
		Else
			' The loop does not stop at the first match, so the entry is offered once for
			' every microgrid that needs powerflow results.
			For Each mg As Microgrid In Me.Site.Microgrids
				If (mg.NeedsPowerflowCalculations) Then
					LOGENTMGR.AddEntryIf(ERRS.NEED_PF_CALCS, errLog, Me, Driver.LogEntryRegistry)
				End If
			Next

		End If

		Return errLog

	End Function

	''' <summary>
	''' Verify the powerflow precision setting.
	''' </summary>
	Public Overridable Function CheckPowerflowPrecision(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		ValidateLog(errLog)

		If (Me.WillComputePowerflow) Then
		End If

		Return errLog

	End Function


#End Region

#Region "Check the Verifiable"

	''' <summary>
	''' Returns <c>True</c> if the settings are OK.
	''' </summary>
	Public Overrides Function VerifyUsability(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		errLog = MyBase.VerifyUsability(errLog)

		' Every check runs and writes into the same log; none stops the others.
		Me.CheckMicrogridSettings(errLog)
		Me.CheckSimulationYears(errLog)
		Me.CheckPowerflowType(errLog)
		Me.CheckPowerflowPrecision(errLog)
		Me.CheckUseReliability(errLog)
		Me.CheckUseFragility(errLog)

		Return errLog

	End Function

	''' <summary>
	''' Verifies that the simulation years is positive.
	''' </summary>
	Public Overridable Function CheckSimulationYears(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
		ValidateLog(errLog)

		' This repeats the rule enforced by the Changing handler, because values set by
		' Deserialize or by the Reset methods never pass through that handler.
		If (_simYears <= 0) Then LOGENTMGR.AddEntryIf(ERRS.NON_POSITIVE_SIM_YEARS, errLog, Me, Driver.LogEntryRegistry)
		Return errLog

	End Function

#End Region

#Region "Cloning"

	''' <summary>
	''' Creates a deep clone of this object but with new IDs.
	''' </summary>
	Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
		' The clone stays on the same site, so its microgrid settings are copied directly
		' rather than held for resolving.
		Return New PRMSettings(Me, copyUID)

	End Function

	''' <summary>
	''' Creates a deep clone of this object that belongs to the given site with new IDs.
	''' </summary>
	Public Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
		' A different site sends the microgrid settings through the resolve step in the copy
		' constructor.
		Return New PRMSettings(Me, forSite, copyUID)

	End Function

#End Region

#Region "Displayable"

	''' <summary>
	''' Gets the display name of this type.
	''' </summary>
	Public Overrides ReadOnly Property TypeName As String
		Get
			Return Common.Util.UtilFuncs.GetTypeName(Of PRMSettings)(Me, "Name")
		End Get
	End Property

	''' <summary>
	''' Cannot install this object directly, needs to be added to a system config.
	''' </summary>
	Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As IUndoPack = Nothing)
		' These settings must arrive through a system configuration, so installing them
		' directly always throws.
		Throw New ApplicationError("Cannot install PRM settings directly into a site.")

	End Sub

#End Region

End Class
