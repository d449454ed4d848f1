' Declares the events through which a Driver reports changes to its LoadTier and LineSpec lists,
' always with the Driver as sender. Each kind of change pairs an argument type for the stages
' named before and after it, a with-undo type for the completed change and a canceled type.
' Handlers attach with AddHandler.
Imports MDT
Imports System.Text.Json.Serialization
Imports System.Xml.Serialization
Imports Common.Collections
Imports Common.Entities
Imports Common.Reflection
Imports Common.Events
Imports Common.Util
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.Serialization
Imports Common.Logging
Imports Common.Time
Imports System.Numerics
Imports Common.Tuples
Namespace Global.MDT
Partial Public NotInheritable Class Driver
    Inherits Entity

    ''' <summary>
    ''' LoadTier additions are declared only with a completed event and a canceled event.
    ''' </summary>
    Public Event AddedLoadTier As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LoadTier))
    Public Event AddLoadTierCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LoadTier))
    ''' <summary>
    ''' Removing and AfterRemoving share ModifyingListEventArgs, so one handler method fits both.
    ''' </summary>
    Public Event RemovingLoadTier As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    Public Event AfterRemovingLoadTier As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    Public Event RemovedLoadTier As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LoadTier))
    Public Event RemoveLoadTierCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LoadTier))
    ''' <summary>
    ''' Move events take Common.Databinding list-item argument types, not the list-modification
    ''' types used for adds and removes.
    ''' </summary>
    Public Event MovingLoadTier As Common.Events.UtilFuncs.EventHandler(Of Driver, Common.Databinding.MovingListItemEventArgs(Of LoadTier))
    Public Event AfterMovingLoadTier As Common.Events.UtilFuncs.EventHandler(Of Driver, Common.Databinding.MovingListItemEventArgs(Of LoadTier))
    Public Event MovedLoadTier As Common.Events.UtilFuncs.EventHandler(Of Driver, Common.Databinding.MovedListItemWithUndoEventArgs(Of LoadTier))
    Public Event MoveLoadTierCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, Common.Databinding.MoveListItemCanceledEventArgs(Of LoadTier))

    ''' <summary>
    ''' LineSpec additions use the same four stages as LoadTier removals.
    ''' </summary>
    Public Event AddingLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event AfterAddingLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event AddedLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LineSpec))
    Public Event AddLineSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LineSpec))

End Class
End Namespace
