' Declares, for the water network design option, events for removing and moving storage tanks, for
' a canceled tank addition and for adding valves, each passing the option itself as the typed
' sender.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Databinding
Imports Common.Events

Partial Public Class WaterNetworkDesignOption
   Inherits WaterEntity
   Implements IOptionalEntity
   Implements IComplexOption

#Region "DRIVEN EVENTS"

   ''' <summary>
   ''' Uses ModifyListCanceledEventArgs, the same argument type as RemoveWaterStorageTankCanceled,
   ''' so one handler signature can serve both.
   ''' </summary>
   Public Event AddWaterStorageTankCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterStorageTank))

   ''' <summary>
   ''' Shares ModifyingListEventArgs with AfterRemovingWaterStorageTank.
   ''' </summary>
   Public Event RemovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterStorageTank))

   Public Event AfterRemovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterStorageTank))

   ''' <summary>
   ''' Of the tank removal events, only this one passes arguments of the WithUndo type.
   ''' </summary>
   Public Event RemovedWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterStorageTank))

   Public Event RemoveWaterStorageTankCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterStorageTank))

   ''' <summary>
   ''' Both the Moving and AfterMoving forms use MovingListItemEventArgs.
   ''' </summary>
   Public Event MovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterStorageTank))

   Public Event AfterMovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterStorageTank))

   Public Event MovedWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovedListItemWithUndoEventArgs(Of WaterStorageTank))

   Public Event MoveWaterStorageTankCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MoveListItemCanceledEventArgs(Of WaterStorageTank))

   ''' <summary>
   ''' Valve events use ModifyingListEventArgs for the Adding and AfterAdding forms, and an
   ''' undo-carrying type for Added.
   ''' </summary>
   Public Event AddingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterValve))

   Public Event AfterAddingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterValve))

   Public Event AddedWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterValve))

#End Region  ' DRIVEN EVENTS

End Class
