' Declares the events a WaterNetwork exposes around removing and reordering its water junctions
' and adding and removing its design options. Every event uses the same generic handler type, with
' the network as sender and an argument object typed to the list item involved. Each operation's
' group pairs two events taking in-progress arguments with one taking undo-bearing completion
' arguments and one taking cancellation arguments.
Imports MDT
Imports System.Windows.Forms

Imports MELVARIA
Imports Common.Events
Imports Common.Entities
Imports Common.Logging
Imports Common.Identified
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Util
Imports Common.Undoing
Imports Common
Imports Common.Serialization
Imports System.Text.Json
Imports Common.Collections
Imports Common.Progress
Imports Numeric.MultiTypeMaths

Imports DRANONO

Namespace Global.MDT
Partial Public Class WaterNetwork
    Inherits Model
    Implements ISiteEntity

#Region "Events"
    ''' <summary>
    ''' Both removal events before RemovedWaterJunction share ModifyingListEventArgs, so one handler
    ''' method can subscribe to either.
    ''' </summary>
    Public Event RemovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterJunction))
    Public Event AfterRemovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterJunction))
    Public Event RemovedWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterJunction))
    Public Event RemoveWaterJunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterJunction))

    ''' <summary>
    ''' The moving group passes MovingListItemEventArgs to both in-progress events rather than the
    ''' list-modification arguments the removal group uses.
    ''' </summary>
    Public Event MovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterJunction))
    Public Event AfterMovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovingListItemEventArgs(Of WaterJunction))
    Public Event MovedWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MovedListItemWithUndoEventArgs(Of WaterJunction))
    Public Event MoveWaterJunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, MoveListItemCanceledEventArgs(Of WaterJunction))

    ''' <summary>
    ''' Mirrors the removal group's argument types, with WaterNetworkDesignOption as the item type.
    ''' </summary>
    Public Event AddingDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterNetworkDesignOption))
    Public Event AfterAddingDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterNetworkDesignOption))
    Public Event AddedDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption))
    Public Event AddDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyListCanceledEventArgs(Of WaterNetworkDesignOption))

    ''' <summary>
    ''' Shares its argument type with AddingDesignOption, so one handler method can serve both.
    ''' </summary>
    Public Event RemovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of WaterNetwork, ModifyingListEventArgs(Of WaterNetworkDesignOption))

#End Region 'Events
End Class
End Namespace
