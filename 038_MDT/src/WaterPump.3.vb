Imports System.ComponentModel.DataAnnotations
Imports System.Numerics
Imports System.Text.Json.Serialization
Imports Common
Imports Common.Events
Imports Common.Numerics
Imports Common.Reflection
<Util.TypeName("water pump")>
Partial Public Class WaterPump
    Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
    Implements ILoadSection, IElevated

    ''' <summary>
    ''' Sent with the Integer period value when a period change is cancelled. Handlers receive the
    ''' pump typed as ILoadContainer.
    ''' </summary>
    Public Event ChangePeriodCanceled As UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer))

    ''' <summary>
    ''' Changing and AfterChanging share one argument type, so one handler can serve both. Changed
    ''' carries undo data for the completed edit.
    ''' </summary>
    Public Event ChangingPeriodUnits As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Time.TimeAccumulation.Units))
    Public Event AfterChangingPeriodUnits As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Time.TimeAccumulation.Units))
    Public Event ChangedPeriodUnits As UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Time.TimeAccumulation.Units))
    Public Event ChangePeriodUnitsCanceled As UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Time.TimeAccumulation.Units))

    ''' <summary>
    ''' Voltage events carry a System.Numerics.Complex value and pass the pump as IVoltageNode.
    ''' </summary>
    Public Event ChangingVoltage As UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex))
    Public Event AfterChangingVoltage As UtilFuncs.EventHandler(Of IVoltageNode, ModifyingValueEventArgs(Of Complex))
    Public Event ChangedVoltage As UtilFuncs.EventHandler(Of IVoltageNode, ModifiedValueWithUndoEventArgs(Of Complex))
    Public Event ChangeVoltageCanceled As UtilFuncs.EventHandler(Of IVoltageNode, ModifyValueCanceledEventArgs(Of Complex))

    ''' <summary>
    ''' Bus events pass the pump as IBusEntity, so bus handlers need no reference to WaterPump.
    ''' </summary>
    Public Event ChangingBus As UtilFuncs.EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus))
    Public Event AfterChangingBus As UtilFuncs.EventHandler(Of IBusEntity, ModifyingValueEventArgs(Of Bus))
    Public Event ChangedBus As UtilFuncs.EventHandler(Of IBusEntity, ModifiedValueWithUndoEventArgs(Of Bus))

End Class
