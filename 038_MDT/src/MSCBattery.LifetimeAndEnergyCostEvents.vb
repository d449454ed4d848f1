' Declares the events MSCBattery exposes for edits to four Double settings: power max capacity,
' energy lifetime, power lifetime and energy fixed cost. Every handler receives the battery itself
' plus a generic event-args object typed on Double. Among these, power max capacity gets only a
' Changed and a Canceled event.
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Events
Imports Common.Util
Imports MDT.Entities
Imports Util.DblTools

Partial Public Class MSCBattery
    Inherits MSCEntity



#Region "Events"
    ''' <summary>
    ''' Changed events use undo-capable args, while Canceled events use a separate args type for an
    ''' aborted edit.
    ''' </summary>
    Public Event ChangedPowerMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePowerMaxCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))
    ''' <summary>
    ''' Each lifetime or fixed-cost setting has a Changing, AfterChanging, Changed and Canceled
    ''' event. Changing and AfterChanging share ModifyingValueEventArgs, so one handler signature
    ''' fits both.
    ''' </summary>
    Public Event ChangingEnergyLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingEnergyLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event ChangedEnergyLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeEnergyLifetimeCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))
    ''' <summary>
    ''' Power lifetime follows the same four-event pattern as energy lifetime.
    ''' </summary>
    Public Event ChangingPowerLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingPowerLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event ChangedPowerLifetime As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePowerLifetimeCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))
    ''' <summary>
    ''' Energy fixed cost repeats the pattern.
    ''' </summary>
    Public Event ChangingEnergyFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingEnergyFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event ChangedEnergyFixedCost As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeEnergyFixedCostCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))

#End Region 'Events

End Class
