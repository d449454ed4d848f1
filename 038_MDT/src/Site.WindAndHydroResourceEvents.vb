' Declares the events a Site raises while wind resources are removed or moved and hydro resources
' are added or removed. Each operation's events are typed by phase. The "-ing" and "After…ing"
' events share a pending-change argument type. The "-ed" events carry an argument type that
' includes undo information. The "Canceled" events carry a cancellation argument type. Every
' handler gets the Site as its first, strongly typed argument. The class is partial, so these
' declarations add to the rest of Site.
Imports DRANONO
Imports MDT.Dispatchable_Object
Imports Common.Collections.Generic

Imports Common
Imports Common.Structures
Imports MDT.WindDataFile.DataHeight
Imports MDT.WindDeployment
Imports MDT.WindDataFile

Partial Public Class Site
    Inherits SystemOfSystems

#Region " Events "

#Region " Remove Wind Resource "

    ' removing wind resource event
    Public Event RemovingWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyingListEventArgs(Of WindResource))

    ' after removing wind resource
    Public Event AfterRemovingWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyingListEventArgs(Of WindResource))

    ' removed wind resource event 
    Public Event RemovedWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifiedListWithUndoEventArgs(Of WindResource))

    ' removed wind resource event cancelled
    Public Event RemoveWindResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyListCanceledEventArgs(Of WindResource))

#End Region

#Region " Move Wind Resource "

    '' move wind resource event
    Public Event MovingWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Databinding.MovingListItemEventArgs(Of WindResource))
    ''' <summary>
    ''' Uses the same MovingListItemEventArgs type as MovingWindResource, so one handler method can
    ''' subscribe to both pre-move events.
    ''' </summary>
    Public Event AfterMovingWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Databinding.MovingListItemEventArgs(Of WindResource))
    ''' <summary>
    ''' Unlike the other move events, this one passes MovedListItemWithUndoEventArgs, whose type
    ''' indicates undo information for the completed move.
    ''' </summary>
    Public Event MovedWindResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Databinding.MovedListItemWithUndoEventArgs(Of WindResource))
    ' Cancel moving of wind resource.
    Public Event MoveWindResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Databinding.MoveListItemCanceledEventArgs(Of WindResource))

#End Region

#Region " Add Hydro Resource "

    ' adding hydro resource event
    Public Event AddingHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyingListEventArgs(Of MDT.HydroResource))

    ' after adding hydro resource
    Public Event AfterAddingHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyingListEventArgs(Of HydroResource))

    ' added hydro resource event
    Public Event AddedHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifiedListWithUndoEventArgs(Of HydroResource))

    ' added hydro resource event cancelled.
    Public Event AddHydroResourceCanceled As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyListCanceledEventArgs(Of HydroResource))

#End Region

#Region " Remove Hydro Resource "

    ' removing hydro resource event
    Public Event RemovingHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyingListEventArgs(Of MDT.HydroResource))

    ' after removing hydro resource
    Public Event AfterRemovingHydroResource As Common.Events.UtilFuncs.EventHandler(Of Site, Common.Events.ModifyingListEventArgs(Of HydroResource))

#End Region ' Remove Hydro Resource 
#End Region ' Events 
End Class
