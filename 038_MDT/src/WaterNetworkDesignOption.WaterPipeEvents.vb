Imports Common.Databinding
Imports Common.Events
Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity
    Implements IComplexOption

    ''' <summary>
    ''' Event raised when adding a water pipe is canceled.
    ''' </summary>
    Public Event AddWaterPipeCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised when a water pipe is being removed.
    ''' </summary>
    Public Event RemovingWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised after the water pipe is removed.
    ''' </summary>
    Public Event AfterRemovingWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised when a water pipe is removed.
    ''' </summary>
    Public Event RemovedWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised when removing a water pipe is canceled.
    ''' </summary>
    Public Event RemoveWaterPipeCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised when a water pipe is being moved.
    ''' </summary>
    Public Event MovingWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised after the water pipe has been moved.
    ''' </summary>
    Public Event AfterMovingWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised when a pipe is moved.
    ''' </summary>
    Public Event MovedWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovedListItemWithUndoEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised when moving a water pipe is canceled.
    ''' </summary>
    Public Event MoveWaterPipeCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MoveListItemCanceledEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Event raised when a water pump is being added.
    ''' </summary>
    Public Event AddingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPump))

    ''' <summary>
    ''' Event raised after the water pump is added.
    ''' </summary>
    Public Event AfterAddingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPump))

    ''' <summary>
    ''' Event raised when a water pump is added.
    ''' </summary>
    Public Event AddedWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPump))

End Class
