Option Strict On
Option Explicit On
Imports MDT.TMO
Imports Common.Util.TypeNameStr
Imports Common.Serialization.Json.PropertyNames.Name
Imports Common.Util


Partial Public Class WaterNetwork
    Inherits DRANONO.Model
    Implements ISiteEntity


#Region " Events "

    ''' <summary>
    ''' Occurs when adding a <see cref="WaterReservoir">water reservoir</see> to this water network is canceled by an event handler.
    ''' </summary>
    Public Event AddWaterReservoirCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifyListCanceledEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs before a <see cref="WaterReservoir">water reservoir</see> is removed from this water network.
    ''' </summary>
    Public Event RemovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifyingListEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs after a <see cref="WaterReservoir">water reservoir</see> is removed from this water network.
    ''' </summary>
    Public Event AfterRemovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifyingListEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs when a <see cref="WaterReservoir">water reservoir</see> is removed from this water network.
    ''' </summary>
    Public Event RemovedWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifiedListWithUndoEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs when removing a <see cref="WaterReservoir">water reservoir</see> from this water network is canceled
    ''' by an event handler.
    ''' </summary>
    Public Event RemoveWaterReservoirCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifyListCanceledEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs before a <see cref="WaterReservoir">water reservoir</see> is moved within this water network.
    ''' </summary>
    Public Event MovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Databinding.MovingListItemEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs before moving a <see cref="WaterReservoir">water reservoir</see> within this water network.
    ''' </summary>
    Public Event AfterMovingWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Databinding.MovingListItemEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs after a <see cref="WaterReservoir">water reservoir</see> is moved within this water network.
    ''' </summary>
    Public Event MovedWaterReservoir As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Databinding.MovedListItemWithUndoEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs when moving a <see cref="WaterReservoir">water reservoir</see> within this water network is canceled by an event handler.
    ''' </summary>
    Public Event MoveWaterReservoirCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Databinding.MoveListItemCanceledEventArgs(Of WaterReservoir))

    ''' <summary>
    ''' Occurs before a <see cref="WaterJunction">water junction</see> is added to this water network.
    ''' </summary>
    Public Event AddingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifyingListEventArgs(Of WaterJunction))

    ''' <summary>
    ''' Occurs after a <see cref="WaterJunction">water junction</see> is added to this water network.
    ''' </summary>
    Public Event AfterAddingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifyingListEventArgs(Of WaterJunction))

    ''' <summary>
    ''' Occurs when a <see cref="WaterJunction">water junction</see> is added to this water network.
    ''' </summary>
    Public Event AddedWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifiedListWithUndoEventArgs(Of WaterJunction))

    ''' <summary>
    ''' Occurs when adding a <see cref="WaterJunction">water junction</see> to this water network is canceled by an event handler.
    ''' </summary>
    Public Event AddWaterJunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, Common.Events.ModifyListCanceledEventArgs(Of WaterJunction))

#End Region

End Class
