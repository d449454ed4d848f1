' Declares the events a WaterNetworkDesignOption exposes for changes to its water reservoir and
' water junction lists. Each event uses the shared generic EventHandler, whose first type argument
' types the sender as WaterNetworkDesignOption. The argument types sort the events into groups:
' Removing, Moving and Adding events and their After counterparts take ModifyingList or
' MovingListItem arguments, the Removed, Moved and Added events take WithUndo arguments, and the
' Canceled events take canceled arguments.
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Util.SerializationConstants

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity
    Implements IComplexOption

    ' handlers for adding water reservoirs
    Public Event AddWaterReservoirCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterReservoir))

    ' handlers for removing water reservoirs
    Public Event RemovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterReservoir))
    ''' <summary>
    ''' Uses the same argument type as RemovingWaterReservoir, so one handler signature fits both
    ''' events.
    ''' </summary>
    Public Event AfterRemovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterReservoir))
    ''' <summary>
    ''' Takes ModifiedListWithUndoEventArgs rather than the ModifyingList arguments of the two
    ''' events above.
    ''' </summary>
    Public Event RemovedWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterReservoir))
    Public Event RemoveWaterReservoirCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterReservoir))

    ' handlers for moving water reservoirs
    Public Event MovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterReservoir))
    Public Event AfterMovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterReservoir))
    ''' <summary>
    ''' Takes MovedListItemWithUndoEventArgs, unlike the MovingListItem arguments of the two events
    ''' above.
    ''' </summary>
    Public Event MovedWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovedListItemWithUndoEventArgs(Of WaterReservoir))
    Public Event MoveWaterReservoirCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MoveListItemCanceledEventArgs(Of WaterReservoir))

    ' handlers for adding water junctions
    Public Event AddingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterJunction))
    Public Event AfterAddingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, _
                                                             ModifyingListEventArgs(Of WaterJunction))
    ''' <summary>
    ''' Pairs with AddingWaterJunction and AfterAddingWaterJunction in the same way that
    ''' RemovedWaterReservoir pairs with the removing events.
    ''' </summary>
    Public Event AddedWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterJunction))

End Class
