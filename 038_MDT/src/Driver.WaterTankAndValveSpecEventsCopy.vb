' Declares public events on the partial Driver entity that report changes to its lists of water
' storage tank specifications (add canceled, remove, move) and water valve specifications (add).
' Every event uses the generic EventHandler from Common.Events.UtilFuncs, with Driver as its first
' type argument and a list-event argument type built on the item spec type. Subscribers attach
' with the usual Visual Basic Handles or AddHandler syntax.
Option Strict On
Option Explicit On
Option Infer On

Imports MDT
Imports Common.Entities
Imports Common.Events
Imports Common.Databinding

Namespace Global.MDT
    Partial Public NotInheritable Class Driver
        Inherits Entity

#Region "Events"

#Region "Add water storage tank specification"

        ''' <summary>
        ''' The add-tank region holds only this canceled event, whose arguments are
        ''' ModifyListCanceledEventArgs of WaterStorageTankSpec.
        ''' </summary>
        Public Event AddWaterStorageTankSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterStorageTankSpec))

#End Region

#Region "Remove water storage tank specification"

        Public Event RemovingWaterStorageTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterStorageTankSpec))

        ''' <summary>
        ''' Shares the ModifyingListEventArgs type with RemovingWaterStorageTankSpecification, so
        ''' one handler method can subscribe to both.
        ''' </summary>
        Public Event AfterRemovingWaterStorageTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterStorageTankSpec))

        ''' <summary>
        ''' Uses ModifiedListWithUndoEventArgs, a different argument type from the two removal
        ''' events above it.
        ''' </summary>
        Public Event RemovedWaterStorageTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec))

        Public Event RemoveWaterStorageTankSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterStorageTankSpec))

#End Region

#Region "Move water storage tank specification"

        Public Event MovingWaterStorageTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of WaterStorageTankSpec))

        ''' <summary>
        ''' Shares MovingListItemEventArgs with MovingWaterStorageTankSpecification, so one handler
        ''' method fits both.
        ''' </summary>
        Public Event AfterMovingWaterStorageTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of WaterStorageTankSpec))

        Public Event MovedWaterStorageTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of WaterStorageTankSpec))

        ''' <summary>
        ''' Moves use their own canceled type, MoveListItemCanceledEventArgs, unlike the
        ''' ModifyListCanceledEventArgs of add and remove.
        ''' </summary>
        Public Event MoveWaterStorageTankSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of WaterStorageTankSpec))

#End Region
#Region "Add water valve specification"

        ''' <summary>
        ''' Follows the same four-event pattern and argument types as tank removal, but for
        ''' WaterValveSpec items.
        ''' </summary>
        Public Event AddingWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))

        Public Event AfterAddingWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))

        Public Event AddedWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterValveSpec))

        Public Event AddWaterValveSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterValveSpec))

#End Region

#End Region

    End Class
End Namespace
