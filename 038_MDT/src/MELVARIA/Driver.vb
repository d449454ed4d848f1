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
Namespace Global.MELVARIA
Partial Public NotInheritable Class Driver
    Inherits Entity

    ''' <summary>
    ''' Load tier additions declare only the completed and cancelled events here; unlike line
    ''' specifications, no Adding or AfterAdding pair is declared in this part.
    ''' </summary>
    Public Event AddedLoadTier As UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LoadTier))
    Public Event AddLoadTierCanceled As UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LoadTier))
    ''' <summary>
    ''' Removing and AfterRemoving share ModifyingListEventArgs; only Removed carries undo data.
    ''' </summary>
    Public Event RemovingLoadTier As UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    Public Event AfterRemovingLoadTier As UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    Public Event RemovedLoadTier As UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LoadTier))
    Public Event RemoveLoadTierCanceled As UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LoadTier))
    ''' <summary>
    ''' Move events take Common.Databinding argument types, not the list-modification types used for
    ''' adds and removes.
    ''' </summary>
    Public Event MovingLoadTier As UtilFuncs.EventHandler(Of Driver, Common.Databinding.MovingListItemEventArgs(Of LoadTier))
    Public Event AfterMovingLoadTier As UtilFuncs.EventHandler(Of Driver, Common.Databinding.MovingListItemEventArgs(Of LoadTier))
    Public Event MovedLoadTier As UtilFuncs.EventHandler(Of Driver, Common.Databinding.MovedListItemWithUndoEventArgs(Of LoadTier))
    Public Event MoveLoadTierCanceled As UtilFuncs.EventHandler(Of Driver, Common.Databinding.MoveListItemCanceledEventArgs(Of LoadTier))

    ''' <summary>
    ''' Line specifications declare add events only in this part.
    ''' </summary>
    Public Event AddingLineSpecification As UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event AfterAddingLineSpecification As UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event AddedLineSpecification As UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LineSpec))
    Public Event AddLineSpecificationCanceled As UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LineSpec))

End Class
End Namespace
