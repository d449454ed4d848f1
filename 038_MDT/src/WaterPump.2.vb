Imports Common
Imports Common.Util
Imports Common.Events
Imports Common.Databinding
Imports MDT.WaterModel
Imports Common.Math

<TypeNameAttribute("water pump")>
Public Class WaterPump
    Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
    Implements ILoadSection, IElevated

#Region " Events "

    ''' <summary>
    ''' Each change has four events: two share one argument type (Moving/After), the done
    ''' event's arguments carry undo data, and a separate event reports cancellation.
    ''' </summary>
    Public Event MovingLoadDataSet As UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier))
    Public Event AfterMovingLoadDataSet As UtilFuncs.EventHandler(Of ILoadContainer, MovingListItemEventArgs(Of LoadDataWithTier))
    ''' <summary>
    ''' Listeners that record undo steps take them from this event's arguments, not from the
    ''' Moving events.
    ''' </summary>
    Public Event MovedLoadDataSet As UtilFuncs.EventHandler(Of ILoadContainer, MovedListItemWithUndoEventArgs(Of LoadDataWithTier))
    Public Event MoveLoadDataSetCanceled As UtilFuncs.EventHandler(Of ILoadContainer, MoveListItemCanceledEventArgs(Of LoadDataWithTier))

    ''' <summary>
    ''' Priority events pass the sender as ILoadSection, unlike the load data set and start day
    ''' events, which pass ILoadContainer.
    ''' </summary>
    Public Event ChangingPriority As UtilFuncs.EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of Integer))
    Public Event AfterChangingPriority As UtilFuncs.EventHandler(Of ILoadSection, ModifyingValueEventArgs(Of Integer))
    Public Event ChangedPriority As UtilFuncs.EventHandler(Of ILoadSection, ModifiedValueWithUndoEventArgs(Of Integer))
    Public Event ChangePriorityCanceled As UtilFuncs.EventHandler(Of ILoadSection, ModifyValueCanceledEventArgs(Of Integer))

    Public Event ChangingStartDay As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum))
    Public Event AfterChangingStartDay As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of DayTypeEnum))
    Public Event ChangedStartDay As UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of DayTypeEnum))
    Public Event ChangeStartDayCanceled As UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of DayTypeEnum))

#End Region

End Class
