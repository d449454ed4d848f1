' Declares the WaterPump events that fulfil the load-data interfaces for three kinds of edit:
' moving a load data set, changing the priority, and changing the start day. Each kind has four
' events. The first two in each set share an argument type, the third carries an argument with
' undo data, and the fourth carries a cancellation argument. Handlers receive the pump typed as
' the interface that owns the event.
Imports Common
Imports Common.Util
Imports Common.Events
Imports Common.Databinding
Imports MDT.WaterModel
Imports Common.Math

Partial Public Class WaterPump
    Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
    Implements ILoadSection, IElevated

#Region " Events "

    ''' <summary>
    ''' The sender is typed ILoadContainer, so handlers attached through that interface get this
    ''' pump without casting to WaterPump.
    ''' </summary>
    Public Event MovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovingLoadDataSet
    Public Event AfterMovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.AfterMovingLoadDataSet
    ''' <summary>
    ''' Unlike the two events above, this argument type carries undo data for the move.
    ''' </summary>
    Public Event MovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MovedListItemWithUndoEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MovedLoadDataSet
    Public Event MoveLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, MoveListItemCanceledEventArgs(Of LoadDataWithTier)) Implements ILoadContainer.MoveLoadDataSetCanceled

    ''' <summary>
    ''' Priority events pass an Integer value and are bound to ILoadSection rather than
    ''' ILoadContainer.
    ''' </summary>
    Public Event ChangingPriority As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of Integer)) Implements ILoadSection.ChangingPriority
    Public Event AfterChangingPriority As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of Integer)) Implements ILoadSection.AfterChangingPriority
    Public Event ChangedPriority As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadSection.ChangedPriority
    Public Event ChangePriorityCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadSection, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadSection.ChangePriorityCanceled

    ''' <summary>
    ''' Start-day events carry a DayTypeEnum value and belong to ILoadContainer, like the move
    ''' events.
    ''' </summary>
    Public Event ChangingStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangingStartDay
    Public Event AfterChangingStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum)) Implements ILoadContainer.AfterChangingStartDay
    Public Event ChangedStartDay As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangedStartDay
    Public Event ChangeStartDayCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of DayTypeEnum)) Implements ILoadContainer.ChangeStartDayCanceled

#End Region

End Class
