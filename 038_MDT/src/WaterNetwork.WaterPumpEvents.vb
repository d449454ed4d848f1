Imports Common.Databinding
Imports Common.Events
Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity

#Region "Fields"

#End Region

#Region " Events "

#Region " AddingWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in AddingWaterPump events. </summary>

    Public Event AddingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPump))

#End Region

#Region " AfterAddingWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in AfterAddingWaterPump events. </summary>

    Public Event AfterAddingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPump))

#End Region

#Region " AddedWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in AddedWaterPump events. </summary>

    Public Event AddedWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterPump))

#End Region

#Region " AddWaterPumpCanceledEvent "

    ''' <summary> Event queue for all listeners interested in AddWaterPumpCanceled events. </summary>

    Public Event AddWaterPumpCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterPump))

#End Region

#Region " RemovingWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in RemovingWaterPump events. </summary>

    Public Event RemovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPump))

#End Region

#Region " AfterRemovingWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in AfterRemovingWaterPump events. </summary>

    Public Event AfterRemovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterPump))

#End Region

#Region " RemovedWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in RemovedWaterPump events. </summary>

    Public Event RemovedWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterPump))

#End Region

#Region " RemoveWaterPumpCanceledEvent "

    ''' <summary> Event queue for all listeners interested in RemoveWaterPumpCanceled events. </summary>

    Public Event RemoveWaterPumpCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterPump))

#End Region

#Region " MovingWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in MovingWaterPump events. </summary>

    Public Event MovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterPump))

#End Region

#Region " AfterMovingWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in AfterMovingWaterPump events. </summary>

    Public Event AfterMovingWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterPump))

#End Region

#Region " MovedWaterPumpEvent "

    ''' <summary> Event queue for all listeners interested in MovedWaterPump events. </summary>

    Public Event MovedWaterPump As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovedListItemWithUndoEventArgs(Of WaterPump))

#End Region

#Region " MoveWaterPumpCanceledEvent "

    ''' <summary> Event queue for all listeners interested in MoveWaterPumpCanceled events. </summary>

    Public Event MoveWaterPumpCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MoveListItemCanceledEventArgs(Of WaterPump))

#End Region

#Region " AddingWaterStorageTankEvent "

    ''' <summary> Event queue for all listeners interested in AddingWaterStorageTank events. </summary>

    Public Event AddingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterStorageTank))

#End Region

#End Region

#Region "Properties"

#End Region

End Class
