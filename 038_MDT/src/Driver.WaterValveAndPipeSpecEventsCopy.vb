' Declares the events the Driver entity exposes for list changes to its water specifications:
' removing and reordering valve specs, and adding and removing pipe specs. Each event passes the
' Driver as sender, and its argument type marks the stage of the change.
Imports MDT
Imports Common
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.ManagedUnits
Imports Common.Reflection
Imports Common.Util
Imports MELVARIA

Imports System.Drawing
Imports System.Numerics

Namespace Global.MDT

    Partial Public NotInheritable Class Driver
        Inherits Entity

#Region "Events"

        ''' <summary>
        ''' Removing and AfterRemoving share ModifyingListEventArgs, while the completed removal
        ''' carries ModifiedListWithUndoEventArgs and a canceled one ModifyListCanceledEventArgs, so
        ''' handlers can tell the stage from the argument type.
        ''' </summary>
        Public Event RemovingWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))
        Public Event AfterRemovingWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))
        Public Event RemovedWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterValveSpec))
        Public Event RemoveWaterValveSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterValveSpec))
        ''' <summary>
        ''' Moves follow the same split: MovingListItemEventArgs for both pre-move stages,
        ''' MovedListItemWithUndoEventArgs when done, MoveListItemCanceledEventArgs on cancel.
        ''' </summary>
        Public Event MovingWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of WaterValveSpec))
        Public Event AfterMovingWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of WaterValveSpec))
        Public Event MovedWaterValveSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of WaterValveSpec))
        Public Event MoveWaterValveSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of WaterValveSpec))
        ''' <summary>
        ''' Pipe additions use the same four argument types, typed on WaterPipeSpec instead of
        ''' WaterValveSpec.
        ''' </summary>
        Public Event AddingWaterPipeSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPipeSpec))
        Public Event AfterAddingWaterPipeSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPipeSpec))
        Public Event AddedWaterPipeSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterPipeSpec))
        Public Event AddWaterPipeSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterPipeSpec))
        ''' <summary>
        ''' Pipe removal shares the ModifyingListEventArgs of WaterPipeSpec used by the adding
        ''' stages.
        ''' </summary>
        Public Event RemovingWaterPipeSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPipeSpec))

#End Region

    End Class

End Namespace
