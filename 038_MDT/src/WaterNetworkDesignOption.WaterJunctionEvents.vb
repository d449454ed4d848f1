' Declares the events this partial class exposes for changes to its water junction list and to its
' list of taboo realizations, which are held as String items. Junction events use the concrete
' option as sender. Taboo realization events use IComplexOption as sender and are bound to that
' interface's events through Implements clauses. Within each group, the argument type marks the
' phase: modifying or moving arguments for the pending and after steps, WithUndo arguments for the
' completed change, and Canceled arguments for an aborted one.
Imports MDT.WaterNetwork.BaseModel
Imports Common.Entities.Collection.Data
Imports Common.ManagedUnits
Imports Common.Entities.Collection.Generic
Imports Common.Util
Imports Common.Identified
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Random
Imports Common.Reflection
Imports Common.Exceptions
Imports Common.Progress
Imports MDT.Water.Network.Design.Traversing
Imports Common.DataManagement
Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity, IComplexOption

#Region "Waterjunction events"

    ''' <summary>
    ''' Adding a junction has only a canceled event in this region, whereas removing and moving each
    ''' have four phase events.
    ''' </summary>
    Public Event AddWaterJunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterJunction))

    Public Event RemovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterJunction))
    Public Event AfterRemovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterJunction))
    ''' <summary>
    ''' The completed removal carries ModifiedListWithUndoEventArgs instead of the modifying
    ''' arguments, so handlers receive undo-capable data.
    ''' </summary>
    Public Event RemovedWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterJunction))
    Public Event RemoveWaterJunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyListCanceledEventArgs(Of WaterJunction))

    Public Event MovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterJunction))
    Public Event AfterMovingWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovingListItemEventArgs(Of WaterJunction))
    ''' <summary>
    ''' Moves follow the same pattern: MovedListItemWithUndoEventArgs marks the completed move.
    ''' </summary>
    Public Event MovedWaterJunction As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MovedListItemWithUndoEventArgs(Of WaterJunction))
    Public Event MoveWaterJunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, MoveListItemCanceledEventArgs(Of WaterJunction))


#End Region

#Region "Taboo realization events"

    ''' <summary>
    ''' The Implements clause ties each of these four events to its IComplexOption counterpart.
    ''' </summary>
    Public Event AddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.AddingTabooRealization
    Public Event AfterAddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) Implements IComplexOption.AfterAddingTabooRealization
    Public Event AddedTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) Implements IComplexOption.AddedTabooRealization
    Public Event AddTabooRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) Implements IComplexOption.AddTabooRealizationCanceled

#End Region

End Class
