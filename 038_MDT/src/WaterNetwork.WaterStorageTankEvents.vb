Imports MDT
Imports Common.Util
Imports DRANONO
Imports Common.Events
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing

Namespace Global.MDT
Partial Public Class WaterNetwork
    Inherits Model
    Implements ISiteEntity

#Region "Water storage tanks management events"

    '''<summary>
    ''' After adding a water storage tank, but before change events are triggered. 
    ''' The guidelines of <see cref="AddedWaterStorageTank"/> also hold for this event.
    ''' </summary>
    Public Event AfterAddingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterStorageTank))

    '''<summary>
    ''' After adding a water storage tank, and after change events are triggered. 
    ''' Guidelines:
    ''' <para>Goal : After adding a water storage tank, and after change events are triggered.</para>
    ''' <para>Sender : The Water Network to which the water storage tank has been added.</para>
    ''' <para>Event arguments : A <see cref="ModifiedListWithUndoEventArgs(Of MELVARIA.WaterStorageTank)"/>
    ''' object with the modified list and the water storage tank.
    ''' You can use the Undoing information to undo the modification.</para>
    ''' <para>Performer : 
    ''' <list type="bullet">
    ''' <item>The method <see cref="AddWaterStorageTank"/>.</item>
    ''' </list></para>
    ''' <para>Parameter guarantees : 
    ''' <list type="bullet">
    ''' <item>The modified list is not Nothing.</item>
    ''' <item>The water storage tank is not Nothing.</item>
    ''' <item>The modified list contains the water storage tank.</item>
    ''' </list></para>
    ''' <para>Event data relationships : 
    ''' <list type="bullet">
    ''' <item>The Undoing information has the ModificationCountAfterUndo increased
    ''' with respect to the state prior to the addition but before change events are triggered.</item>
    ''' </list></para>
    '''</summary>
    Public Event AddedWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterStorageTank))

    '''<summary>
    ''' Cancel adding a water storage tank, before all event handlers have run. If a handler cancels the operation,
    ''' the <see cref="AddedWaterStorageTank"/> event will not fire. The value of the Cancel Eventargs indicates whether the addition
    ''' was canceled. 
    ''' The guidelines of <see cref="AddedWaterStorageTank"/> also hold for this event.
    ''' </summary>
    Public Event AddWaterStorageTankCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterStorageTank))

    ''' <summary>
    ''' Shares its argument type with AfterRemovingWaterStorageTank, so one handler signature fits
    ''' both.
    ''' </summary>
    Public Event RemovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterStorageTank))
    Public Event AfterRemovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterStorageTank))
    ''' <summary>
    ''' Only this removal event carries undo information. RemovingWaterStorageTank and
    ''' AfterRemovingWaterStorageTank use ModifyingListEventArgs, like AfterAddingWaterStorageTank.
    ''' </summary>
    Public Event RemovedWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterStorageTank))
    ''' <summary>
    ''' Uses the same argument type as AddWaterStorageTankCanceled, whose Cancel value tells whether
    ''' the change was canceled.
    ''' </summary>
    Public Event RemoveWaterStorageTankCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterStorageTank))

#End Region '"WaterStorageTank management events

#Region "WaterStorageTank moving events"

    Public Event MovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterStorageTank))
    Public Event AfterMovingWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterStorageTank))
    ''' <summary>
    ''' Undo information for a reorder comes only with this event. MovingWaterStorageTank and
    ''' AfterMovingWaterStorageTank both use MovingListItemEventArgs.
    ''' </summary>
    Public Event MovedWaterStorageTank As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovedListItemWithUndoEventArgs(Of WaterStorageTank))
    ''' <summary>
    ''' The cancel arguments for a move use their own type, MoveListItemCanceledEventArgs, not the
    ''' one used for adding and removing.
    ''' </summary>
    Public Event MoveWaterStorageTankCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MoveListItemCanceledEventArgs(Of WaterStorageTank))

#End Region '"WaterStorageTank moving events"
#Region "WaterValves management events"

    ''' <summary>
    ''' Both valve events use ModifyingListEventArgs, so neither carries undo information. No cancel
    ''' event is declared for valves.
    ''' </summary>
    Public Event AddingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterValve))
    Public Event AfterAddingWaterValve As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterValve))

#End Region ' "WaterValves management events"
End Class
End Namespace
