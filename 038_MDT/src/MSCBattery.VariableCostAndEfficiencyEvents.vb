' Declares the change-notification events that MSCBattery exposes for four Double-valued settings:
' energy variable cost, power variable cost, and the flow battery's charge and discharge
' efficiencies. The events come in up to four kinds per setting. Changing and AfterChanging events
' carry ModifyingValueEventArgs(Of Double). Changed events carry ModifiedValueWithUndoEventArgs(Of
' Double), and Canceled events carry ModifyValueCanceledEventArgs(Of Double). Every handler uses
' the shared UtilFuncs.EventHandler signature, so subscribers receive the battery itself as a
' typed sender rather than a plain Object.
Partial Public Class MSCBattery
	Inherits MSCEntity

#Enable Warning BC42353, BC42356, BC42105, BC42016

#Region "Events"

#Region "Properties"

#Region "ChangedEnergyVariableCost"
	''' <exclude/>
	Public Event ChangedEnergyVariableCost As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
#End Region 'ChangedEnergyVariableCost

#Region "ChangeEnergyVariableCostCanceled"
	''' <exclude/>
	Public Event ChangeEnergyVariableCostCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyValueCanceledEventArgs(Of Double))
#End Region 'ChangeEnergyVariableCostCanceled

#Region "ChangingPowerVariableCost"
 ''' <exclude/>
Public Event ChangingPowerVariableCost As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
#End Region 'ChangingPowerVariableCost

#Region "AfterChangingPowerVariableCost"
	''' <exclude/>
	Public Event AfterChangingPowerVariableCost As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
#End Region 'AfterChangingPowerVariableCost

#Region "ChangedPowerVariableCost"
	''' <exclude/>
	Public Event ChangedPowerVariableCost As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
#End Region 'ChangedPowerVariableCost

#Region "ChangePowerVariableCostCanceled"
''' <summary>
''' Cancellation notice for a power variable cost change. It uses ModifyValueCanceledEventArgs
''' instead of the modifying or modified argument types, so handlers here must be written against
''' that distinct args class.
''' </summary>
Public Event ChangePowerVariableCostCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyValueCanceledEventArgs(Of Double))
#End Region 'ChangePowerVariableCostCanceled

#Region "ChangingFlowBatteryEffCharge"
 ''' <exclude/>
Public Event ChangingFlowBatteryEffCharge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
#End Region 'ChangingFlowBatteryEffCharge

#Region "AfterChangingFlowBatteryEffCharge"
	''' <exclude/>
	Public Event AfterChangingFlowBatteryEffCharge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
#End Region 'AfterChangingFlowBatteryEffCharge

#Region "ChangedFlowBatteryEffCharge"
	''' <exclude/>
	Public Event ChangedFlowBatteryEffCharge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
#End Region 'ChangedFlowBatteryEffCharge

#Region "ChangeFlowBatteryEffChargeCanceled"
''' <summary>
''' Cancellation notice for a charge efficiency change. Like the power cost one, it carries
''' ModifyValueCanceledEventArgs(Of Double) with the battery as the typed sender.
''' </summary>
Public Event ChangeFlowBatteryEffChargeCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyValueCanceledEventArgs(Of Double))
#End Region 'ChangeFlowBatteryEffChargeCanceled

#Region "ChangingFlowBatteryEffDischarge"
 ''' <exclude/>
Public Event ChangingFlowBatteryEffDischarge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
#End Region 'ChangingFlowBatteryEffDischarge

#Region "AfterChangingFlowBatteryEffDischarge"
	''' <exclude/>
	Public Event AfterChangingFlowBatteryEffDischarge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifyingValueEventArgs(Of Double))
#End Region 'AfterChangingFlowBatteryEffDischarge

#Region "ChangedFlowBatteryEffDischarge"
	''' <exclude/>
	Public Event ChangedFlowBatteryEffDischarge As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
#End Region 'ChangedFlowBatteryEffDischarge

#End Region 'Properties

#End Region 'Events

End Class
