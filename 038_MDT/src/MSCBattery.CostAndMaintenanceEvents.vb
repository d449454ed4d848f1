' Declares the change-notification events for a battery's cost and maintenance values, each with a
' typed MSCBattery sender and Double-valued arguments. Option Strict Off permits late binding and
' implicit narrowing conversions within this file.
Option Strict Off

Imports MDT.MSCFiles

Imports Common
Imports Common.Util
Imports Common.IO
Imports Common.Identification
Imports Common.Logging
Imports Common.Undoing
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Entities
Imports Common.EntitiesV2



Partial Public Class MSCBattery
       Inherits MSCEntity

#Region "Costs/maintenance"

       ''' <summary>
       ''' Power fixed cost events: the two Changing events share ModifyingValueEventArgs, the
       ''' Changed event carries ModifiedValueWithUndoEventArgs, and the Canceled event carries
       ''' ModifyValueCanceledEventArgs.
       ''' </summary>
       Public Event ChangingPowerFixedCost As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
       Public Event AfterChangingPowerFixedCost As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
       Public Event ChangedPowerFixedCost As EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
       Public Event ChangePowerFixedCostCanceled As EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))

       ''' <summary>
       ''' Energy fixed maintenance uses the same four argument types in the same order, so one
       ''' handler written for a Double value can be attached to matching events of any of these
       ''' values.
       ''' </summary>
       Public Event ChangingEnergyFixedMaintenance As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
       Public Event AfterChangingEnergyFixedMaintenance As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
       Public Event ChangedEnergyFixedMaintenance As EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
       Public Event ChangeEnergyFixedMaintenanceCanceled As EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))

       ''' <summary>
       ''' Power fixed maintenance repeats that four-event set.
       ''' </summary>
       Public Event ChangingPowerFixedMaintenance As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
       Public Event AfterChangingPowerFixedMaintenance As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
       Public Event ChangedPowerFixedMaintenance As EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
       Public Event ChangePowerFixedMaintenanceCanceled As EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))

       ''' <summary>
       ''' Energy variable cost declares only the two events using ModifyingValueEventArgs, so
       ''' subscribers find no Changed or Canceled event for it.
       ''' </summary>
       Public Event ChangingEnergyVariableCost As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
       Public Event AfterChangingEnergyVariableCost As EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))

#End Region 'Costs

   End Class
