' Declares the events that let subscribers follow changes to four values of a battery: whether it
' must be purchased, its maximum energy capacity, and its minimum and maximum power capacity. Each
' value gets its own family of events, and every argument type is generic over that value's type:
' Boolean for the purchase flag and Double for the three capacities. The code here holds only
' declarations and raises no events.
Imports MDT.Database.ComponentDescriptions
Imports Common.Numerics
Imports Common.Util
Imports Common.Structures
Imports Common.Serialization.StringFormat
Imports Common.Exceptions
Imports Common.EntityFramework
Imports Common.Validation
Imports Common.Events
Imports System.Drawing
Imports System.Text.Json
Imports System.ComponentModel.DataAnnotations
Imports Common.Databinding
Imports MDT.JsonCodingAttributes

Partial Public Class MSCBattery
    Inherits MSCEntity

#Region "Events"

    ''' <summary>
    ''' Changing and AfterChanging use the same ModifyingValueEventArgs(Of Boolean) type, so one
    ''' handler method can be attached to both. The Changed and Canceled events use their own
    ''' argument types.
    ''' </summary>
    Public Event ChangingMustPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingMustPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedMustPurchase As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeMustPurchaseCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' Energy capacity uses the same four-event pattern as the purchase flag, with Double in place
    ''' of Boolean in every argument type.
    ''' </summary>
    Public Event ChangingEnergyMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingEnergyMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event ChangedEnergyMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangeEnergyMaxCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' The minimum and maximum power capacities are separate Double values with separate events, so
    ''' a handler on one is not called for changes to the other.
    ''' </summary>
    Public Event ChangingPowerMinCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingPowerMinCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event ChangedPowerMinCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifiedValueWithUndoEventArgs(Of Double))
    Public Event ChangePowerMinCapacityCanceled As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyValueCanceledEventArgs(Of Double))

    ''' <summary>
    ''' Only Changing and AfterChanging are declared for the maximum power capacity, both with
    ''' ModifyingValueEventArgs(Of Double).
    ''' </summary>
    Public Event ChangingPowerMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))
    Public Event AfterChangingPowerMaxCapacity As Common.Events.UtilFuncs.EventHandler(Of MSCBattery, ModifyingValueEventArgs(Of Double))


#End Region

End Class
