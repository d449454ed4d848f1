' Declares events that this part of WaterNetworkDesignOption offers subscribers for changes to its
' water valve and water reservoir lists, each with the option itself as sender. Valve events cover
' removing and moving in stages, with separate argument types for in-progress, completed-with-undo
' and canceled steps; reservoir events cover adding.
Imports System.Drawing
Imports Common.Databinding

Imports Common.Events
Imports Common.Logging
Imports Common.Util

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements MDT.IOptionalEntity
    Implements MDT.IComplexOption

#Region "Events"

    ''' <summary>
    ''' Uses the same canceled-argument type as RemoveWaterValveCanceled, so one handler signature
    ''' can serve both.
    ''' </summary>
    Public Event AddWaterValveCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifyListCanceledEventArgs(Of WaterValve))
    ''' <summary>
    ''' RemovingWaterValve and AfterRemovingWaterValve share ModifyingListEventArgs, so one handler
    ''' can be attached to both.
    ''' </summary>
    Public Event RemovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifyingListEventArgs(Of WaterValve))
    Public Event AfterRemovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifyingListEventArgs(Of WaterValve))
    ''' <summary>
    ''' The completed step passes ModifiedListWithUndoEventArgs instead of the in-progress type.
    ''' </summary>
    Public Event RemovedWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of WaterValve))
    Public Event RemoveWaterValveCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifyListCanceledEventArgs(Of WaterValve))
    ''' <summary>
    ''' Move events take their argument types from Common.Databinding rather than Common.Events.
    ''' </summary>
    Public Event MovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Databinding.MovingListItemEventArgs(Of WaterValve))
    Public Event AfterMovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Databinding.MovingListItemEventArgs(Of WaterValve))
    Public Event MovedWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Databinding.MovedListItemWithUndoEventArgs(Of WaterValve))
    Public Event MoveWaterValveCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Databinding.MoveListItemCanceledEventArgs(Of WaterValve))

    ''' <summary>
    ''' Reservoir adding follows the same in-progress, after and completed-with-undo argument
    ''' pattern as the valve events.
    ''' </summary>
    Public Event AddingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifyingListEventArgs(Of WaterReservoir))
    Public Event AfterAddingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifyingListEventArgs(Of WaterReservoir))
    Public Event AddedWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, Common.Events.ModifiedListWithUndoEventArgs(Of WaterReservoir))

#End Region

End Class
