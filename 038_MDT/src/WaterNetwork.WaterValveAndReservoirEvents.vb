' Declares the events a WaterNetwork exposes around changes to its water valve list (add, remove,
' move) and its water reservoir list (add). Each change has events typed by phase:
' ModifyingListEventArgs or MovingListItemEventArgs for a pending step, WithUndo argument types
' for a completed one, and Canceled argument types when the change is called off. Handlers receive
' the WaterNetwork itself as the typed sender.
Option Explicit On
Option Infer Off
Option Strict On

Imports Common.Databinding
Imports Common.Events
Imports Common.Util

Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity

    'Events
    Public Event AddedWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterValve))

    Public Event AddWaterValveCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterValve))

    ''' <summary>
    ''' RemovingWaterValve and AfterRemovingWaterValve share one argument type, so a single handler
    ''' can serve both.
    ''' </summary>
    Public Event RemovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterValve))

    Public Event AfterRemovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterValve))

    Public Event RemovedWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterValve))

    Public Event RemoveWaterValveCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterValve))

    Public Event MovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterValve))

    Public Event AfterMovingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterValve))

    ''' <summary>
    ''' Uses MovedListItemWithUndoEventArgs, unlike the pending move events.
    ''' </summary>
    Public Event MovedWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovedListItemWithUndoEventArgs(Of WaterValve))

    Public Event MoveWaterValveCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MoveListItemCanceledEventArgs(Of WaterValve))

    Public Event AddingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterReservoir))

    Public Event AfterAddingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterReservoir))

    Public Event AddedWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterReservoir))

End Class
