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
    ''' Each property has its own events rather than one shared change event, so handlers must
    ''' subscribe per property. All of them pass a Double value.
    ''' </summary>
    Public Event ChangedPowerMaxCapacity As UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePowerMaxCapacityCanceled As UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))
    ''' <summary>
    ''' Changing and AfterChanging share ModifyingValueEventArgs(Of Double), so one handler
    ''' method can serve both phases of an energy-lifetime change.
    ''' </summary>
    Public Event ChangingEnergyLifetime As UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingEnergyLifetime As UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' Changed and Canceled take different argument types, so they need separate handler
    ''' methods.
    ''' </summary>
    Public Event ChangedEnergyLifetime As UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeEnergyLifetimeCanceled As UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))
    Public Event ChangingPowerLifetime As UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingPowerLifetime As UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event ChangedPowerLifetime As UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePowerLifetimeCanceled As UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))
    Public Event ChangingEnergyFixedCost As UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingEnergyFixedCost As UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event ChangedEnergyFixedCost As UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeEnergyFixedCostCanceled As UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))

#End Region 'Events

End Class
