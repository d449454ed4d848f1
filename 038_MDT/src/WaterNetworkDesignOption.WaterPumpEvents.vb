' Declares the list-change events of WaterNetworkDesignOption for its WaterPump and
' WaterStorageTank items; each event uses the option itself as sender and a generic argument class
' from Common.Events bound to the item type.
Imports MDT.Utils
Imports MDT.Utils.ChangeStatus
Imports MDT.var_functions
Imports Common
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Util
Imports Common.Exceptions
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports MDT.JSON

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity, IComplexOption

#Region "Events"

#Region "WaterPump"

    ''' <summary>
    ''' Cancellation events use the ModifyListCanceledEventArgs type, which is separate from the
    ''' ModifyingListEventArgs type of the in-progress events.
    ''' </summary>
    Public Event AddWaterPumpCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterPump))

    ''' <summary>
    ''' Removal is split into stages: RemovingWaterPump and AfterRemovingWaterPump share
    ''' ModifyingListEventArgs, while RemovedWaterPump carries ModifiedListWithUndoEventArgs, so
    ''' only the final stage's arguments are undo-typed.
    ''' </summary>
    Public Event RemovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPump))
    Public Event AfterRemovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPump))
    Public Event RemovedWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPump))
    Public Event RemoveWaterPumpCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterPump))

    ''' <summary>
    ''' Moves follow the same staging, with MovingListItemEventArgs for the two in-progress events
    ''' and MovedListItemWithUndoEventArgs for the completed move.
    ''' </summary>
    Public Event MovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterPump))
    Public Event AfterMovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterPump))
    Public Event MovedWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovedListItemWithUndoEventArgs(Of WaterPump))
    Public Event MoveWaterPumpCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MoveListItemCanceledEventArgs(Of WaterPump))

#End Region

#Region "WaterStorageTank"
    ''' <summary>
    ''' Tank additions use the same staging, with ModifyingListEventArgs for both in-progress
    ''' events.
    ''' </summary>
    Public Event AddingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterStorageTank))
    Public Event AfterAddingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterStorageTank))

    ''' <summary>
    ''' The completed add carries ModifiedListWithUndoEventArgs, the same argument type that
    ''' RemovedWaterPump uses.
    ''' </summary>
    Public Event AddedWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterStorageTank))

#End Region

#End Region

End Class
