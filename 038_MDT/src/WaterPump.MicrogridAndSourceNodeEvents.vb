' Declares the change-notification events of the water pump for its bus, microgrid, water source
' node and initial link status. Each event carries a typed payload: ModifyingValueEventArgs for
' the two pre-change events, ModifiedValueWithUndoEventArgs for the completed change, and
' ModifyValueCanceledEventArgs for a cancellation.
Imports Common.Events
Imports Common.Events.UtilFuncs

Public Partial Class WaterPump
    Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
    Implements ILoadSection, IElevated

#Region "Events"

    ''' <summary>
    ''' The sender is typed as IBusEntity because the Implements clause requires a signature
    ''' matching the interface event.
    ''' </summary>
    Public Event ChangeBusCanceled As EventHandler(Of IBusEntity, ModifyValueCanceledEventArgs(Of Bus)) Implements IBusEntity.ChangeBusCanceled

    ''' <summary>
    ''' All four microgrid events are bound to IMicrogridEntity, so handlers subscribed through that
    ''' interface receive the pump as an IMicrogridEntity.
    ''' </summary>
    Public Event ChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid
    Public Event AfterChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid
    Public Event ChangedMicrogrid As EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid
    Public Event ChangeMicrogridCanceled As EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled

    ''' <summary>
    ''' These events have no Implements clause, so the sender is the concrete WaterPump and
    ''' subscribers need a WaterPump reference rather than an interface.
    ''' </summary>
    Public Event ChangingWaterSourceNode As EventHandler(Of WaterPump, ModifyingValueEventArgs(Of IWaterNode))
    Public Event AfterChangingWaterSourceNode As EventHandler(Of WaterPump, ModifyingValueEventArgs(Of IWaterNode))
    Public Event ChangedWaterSourceNode As EventHandler(Of WaterPump, ModifiedValueWithUndoEventArgs(Of IWaterNode))
    Public Event ChangeWaterSourceNodeCanceled As EventHandler(Of WaterPump, ModifyValueCanceledEventArgs(Of IWaterNode))

    ''' <summary>
    ''' The sender is typed as ILoadSection even though no Implements clause binds these events, and
    ''' the payloads hold WNTRSettings.LinkStatusEnum values.
    ''' </summary>
    Public Event ChangingInitialStatus As EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of WNTRSettings.LinkStatusEnum))
    Public Event AfterChangingInitialStatus As EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of WNTRSettings.LinkStatusEnum))
    Public Event ChangedInitialStatus As EventHandler(Of ILoadSection, ModifiedValueWithUndoEventArgs(Of WNTRSettings.LinkStatusEnum))

#End Region

End Class
