Imports System.ComponentModel
Imports System.Text.Json.Serialization
Imports MDT.Database
Imports Common
Imports Common.ExceptionHelper
Imports Common.Time
Imports Common.Caching
Imports Common.Caching.ApplicationCaches
Imports Common.Collections
Imports Common.Collections.Tuples
Imports Common.ComponentModel
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Events
Imports Common.IO.Compression
Imports Common.Logging
Imports Common.Random
Imports Common.Undoing
Imports Common.Util
Imports MDT.ExceptionHelper
Imports MDT.Serialization
Imports DRANONO

Partial Public Class Site
   Inherits SystemOfSystems

#Region "Events"

   ''' <summary>
   ''' Raised after removing a hydro resource from the list, but before reordering the items. With undo support.
   ''' </summary>
   Public Event RemovedHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of HydroResource))
   ''' <summary>
   ''' Raised after a ´remove hydro resource´ was canceled. This happens if the event´s handler sets the cancel flag of a CancelEventArgs to True. Before the operation could be canceled.
   ''' </summary>
   Public Event RemoveHydroResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyListCanceledEventArgs(Of HydroResource))

   ''' <summary>
   ''' Raised while moving a ´HydroResource´ item inside the list.
   ''' </summary>
   Public Event MovingHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, MovingListItemEventArgs(Of HydroResource))
   ''' <summary>
   ''' Raised after moving an item inside the list. This happens after the confirmation dialog.
   ''' </summary>
   Public Event AfterMovingHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, MovingListItemEventArgs(Of HydroResource))
   ''' <summary>
   ''' Raised after moving an item inside the list. And after refreshing the list. With undo support.
   ''' </summary>
   Public Event MovedHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, MovedListItemWithUndoEventArgs(Of HydroResource))
   ''' <summary>
   ''' Raised after a ´move item´ was canceled. This happens if the event´s handler sets the cancel flag of a CancelEventArgs to True. Before the operation could be canceled.
   ''' </summary>
   Public Event MoveHydroResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, MoveListItemCanceledEventArgs(Of HydroResource))


   ''' <summary>
   ''' Raised before adding mission.
   ''' </summary>
   Public Event AddingMission As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of Mission))
   ''' <summary>
   ''' Raised after adding mission to the list, but before reordering the items.
   ''' </summary>
   Public Event AfterAddingMission As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of Mission))
   ''' <summary>
   ''' Raised after adding mission to the list and after reordering the items. With undo support.
   ''' </summary>
   Public Event AddedMission As Common.Events.UtilFuncs.EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of Mission))
   ''' <summary>
   ''' Raised after an ´add mission´ was canceled. This happens if the event´s handler sets the cancel flag of a CancelEventArgs to True. Before the operation could be canceled.
   ''' </summary>
   Public Event AddMissionCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyListCanceledEventArgs(Of Mission))


   ''' <summary>
   ''' Raised after removing mission from the list, but before reordering the items.
   ''' </summary>
   Public Event RemovingMission As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of Mission))
   ''' <summary>
   ''' Raised after removing mission from the list and after reordering the items.
   ''' </summary>
   Public Event AfterRemovingMission As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyingListEventArgs(Of Mission))
   ''' <summary>
   ''' Raised after removing mission from the list and after reordering the items. With undo support.
   ''' </summary>
   Public Event RemovedMission As Common.Events.UtilFuncs.EventHandler(Of Site, ModifiedListWithUndoEventArgs(Of Mission))
   ''' <summary>
   ''' Raised after a ´remove mission´ was canceled. This happens if the event´s handler sets the cancel flag of a CancelEventArgs to True. Before the operation could be canceled.
   ''' </summary>
   Public Event RemoveMissionCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, ModifyListCanceledEventArgs(Of Mission))

#End Region
End Class
