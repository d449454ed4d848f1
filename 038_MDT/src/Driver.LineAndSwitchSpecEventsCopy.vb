' Declares the events a Driver exposes for changes to its line and switch specification lists. The
' events are grouped by operation: removing and moving line specifications, and adding and
' removing switch specifications. Each event uses the shared generic handler type, with the Driver
' as sender and an argument type matching the stage of the change.
Option Strict On
Option Explicit On

Imports MDT
Imports MELVARIA.Driver
Imports Common.Util
Imports Common.DataManagement
Imports Common.DataEntities
Imports Common.Events
Imports Common.Undoing
Imports Common
Imports Common.Entities
Imports Common.DataMng
Imports Common.Databinding
Imports Common.Serialization
Imports Common.ManagedUnits
Imports Common.Numeric

Namespace Global.MDT
Partial Public NotInheritable Class Driver
    Inherits Common.Entities.Entity

#Region " Events "

    ''' <summary>
    ''' The pre-change removal events both carry ModifyingListEventArgs, so handlers receive the
    ''' same argument type before and after the removal step.
    ''' </summary>
    Public Event RemovingLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event AfterRemovingLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    ''' <summary>
    ''' The completed-removal event switches to ModifiedListWithUndoEventArgs, the argument type
    ''' that carries undo data.
    ''' </summary>
    Public Event RemovedLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LineSpec))
    ''' <summary>
    ''' The canceled removal uses its own ModifyListCanceledEventArgs rather than the modifying or
    ''' modified argument types.
    ''' </summary>
    Public Event RemoveLineSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LineSpec))

    ''' <summary>
    ''' Move events use the list-item argument types from Databinding, not the ModifyingList types
    ''' used for add and remove.
    ''' </summary>
    Public Event MovingLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, Databinding.MovingListItemEventArgs(Of LineSpec))
    Public Event AfterMovingLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, Databinding.MovingListItemEventArgs(Of LineSpec))
    ''' <summary>
    ''' The completed move carries undo data through MovedListItemWithUndoEventArgs.
    ''' </summary>
    Public Event MovedLineSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of LineSpec))
    Public Event MoveLineSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of LineSpec))

    ''' <summary>
    ''' Switch specification additions follow the same four-event pattern and argument types as line
    ''' specification removal.
    ''' </summary>
    Public Event AddingSwitchSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterAddingSwitchSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AddedSwitchSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of SwitchSpec))
    Public Event AddSwitchSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of SwitchSpec))

    ''' <summary>
    ''' Removal of switch specifications declares only the before and after events, both with
    ''' ModifyingListEventArgs.
    ''' </summary>
    Public Event RemovingSwitchSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterRemovingSwitchSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))

#End Region

End Class
End Namespace
