' Declares the events the Driver class exposes around changes to its water pump specification list
' and its water storage tank specification list. Each event passes the Driver as a typed sender
' and an argument object for the affected spec type. The event names mark stages of an edit: an
' "-ing" stage, an "After" stage, a completed stage whose arguments carry undo data, and a
' "Canceled" stage. Shadows hides any same-named member inherited from Entities.Entity.
Imports System.Xml.Serialization
Imports MDT.ConfigurationData
Imports Common
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Common.Util

Partial Public NotInheritable Class Driver
    Inherits Entities.Entity

#Region "Events"
    'Event WaterPumpSpecification adding, add or action can be canceled
    Public Shadows Event AddedWaterPumpSpecification As Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterPumpSpec))
    ''' <summary>
    ''' Uses a different argument type from the completed add event above.
    ''' </summary>
    Public Shadows Event AddWaterPumpSpecificationCanceled As Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterPumpSpec))

    'Event WaterPumpSpecification removing, remove event can be canceled
    Public Shadows Event RemovingWaterPumpSpecification As Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPumpSpec))
    ''' <summary>
    ''' Uses the same argument type as RemovingWaterPumpSpecification, so one handler signature fits
    ''' both stages.
    ''' </summary>
    Public Shadows Event AfterRemovingWaterPumpSpecification As Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPumpSpec))
    Public Shadows Event RemovedWaterPumpSpecification As Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterPumpSpec))
    Public Shadows Event RemoveWaterPumpSpecificationCanceled As Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterPumpSpec))

    'Event WaterPumpSpecification moving, move can be canceled
    Public Shadows Event MovingWaterPumpSpecification As Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of WaterPumpSpec))
    ''' <summary>
    ''' Uses the same argument type as MovingWaterPumpSpecification.
    ''' </summary>
    Public Shadows Event AfterMovingWaterPumpSpecification As Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of WaterPumpSpec))
    ''' <summary>
    ''' Move events use list-item argument types, separate from those of the add and remove events.
    ''' </summary>
    Public Shadows Event MovedWaterPumpSpecification As Events.UtilFuncs.EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of WaterPumpSpec))
    Public Shadows Event MoveWaterPumpSpecificationCanceled As Events.UtilFuncs.EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of WaterPumpSpec))

    'Event WaterStorageTankSpecification adding
    Public Shadows Event AddingWaterStorageTankSpecification As Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterStorageTankSpec))
    ''' <summary>
    ''' Uses the same argument type as AddingWaterStorageTankSpecification.
    ''' </summary>
    Public Shadows Event AfterAddingWaterStorageTankSpecification As Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of WaterStorageTankSpec))
    Public Shadows Event AddedWaterStorageTankSpecification As Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec))

#End Region

End Class
