' Declares the change-notification events the water pump exposes as a load container, a voltage
' node and a bus entity. Each event is bound to its interface member through an explicit
' Implements clause, so handlers receive the pump typed as that interface. Each value follows one
' naming scheme: Changing and AfterChanging events carry ModifyingValueEventArgs, a Changed event
' carries arguments with undo data, and period units and voltage also have a Canceled event.
Imports System.ComponentModel.DataAnnotations
Imports System.Numerics
Imports System.Text.Json.Serialization
Imports Common
Imports Common.Events
Imports Common.Numerics
Imports Common.Reflection
Partial Public Class WaterPump
    Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
    Implements ILoadSection, IElevated


    ''' <summary>
    ''' Period units are a Time.TimeAccumulation.Units value, and the sender is typed as
    ''' ILoadContainer rather than as the pump's own class.
    ''' </summary>
    Public Event ChangingPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Time.TimeAccumulation.Units)) Implements ILoadContainer.ChangingPeriodUnits
    Public Event AfterChangingPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Time.TimeAccumulation.Units)) Implements ILoadContainer.AfterChangingPeriodUnits
    Public Event ChangedPeriodUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Time.TimeAccumulation.Units)) Implements ILoadContainer.ChangedPeriodUnits
    Public Event ChangePeriodUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Time.TimeAccumulation.Units)) Implements ILoadContainer.ChangePeriodUnitsCanceled

    ''' <summary>
    ''' Voltage travels as a System.Numerics.Complex, so handlers get both magnitude and phase of
    ''' the node voltage.
    ''' </summary>
    Public Event ChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.ChangingVoltage
    Public Event AfterChangingVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex)) Implements IVoltageNode.AfterChangingVoltage
    Public Event ChangedVoltage As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex)) Implements IVoltageNode.ChangedVoltage
    Public Event ChangeVoltageCanceled As Common.Events.UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex)) Implements IVoltageNode.ChangeVoltageCanceled

    ''' <summary>
    ''' Bus events pass the Bus object itself as the value, with the sender typed as IBusEntity.
    ''' </summary>
    Public Event ChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.ChangingBus
    Public Event AfterChangingBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus)) Implements IBusEntity.AfterChangingBus
    Public Event ChangedBus As Common.Events.UtilFuncs.EventHandler(Of IBusEntity, ModifiedValueWithUndoEventArgs(Of Bus)) Implements IBusEntity.ChangedBus

End Class
