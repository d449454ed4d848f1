' Declares part of the Driver class: public events that let listeners follow changes to a list of
' UPSSpec items, plus one event for adding a TransformerSpec. Adding, removing and moving UPSSpec
' items each have four events. Every event passes the Driver as its sender.
Imports MDT
Imports MELVARIA.EnumExtensions
Imports MELVARIA.ListExtensions
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Databinding
Imports Common.Units
Imports Common.Identified
Imports Common.Logging
Imports Common.DataManagement
Imports Common.Progression

Namespace Global.MDT

    Partial Public NotInheritable Class Driver
        Inherits Entity

#Region "Events"

        ''' <summary>
        ''' Within the adding group, this event and the next share ModifyingListEventArgs, so a
        ''' handler can serve both.
        ''' </summary>
        Public Event AddingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
        Public Event AfterAddingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
        ''' <summary>
        ''' Only the completed event uses an argument type with undo in its name.
        ''' </summary>
        Public Event AddedUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of UPSSpec))
        ''' <summary>
        ''' The canceled event has its own argument type, ModifyListCanceledEventArgs.
        ''' </summary>
        Public Event AddUninterruptiblePowerSupplySpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of UPSSpec))

        Public Event RemovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
        Public Event AfterRemovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
        Public Event RemovedUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of UPSSpec))
        Public Event RemoveUninterruptiblePowerSupplySpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of UPSSpec))

        ''' <summary>
        ''' The move events use list-item argument types, not the list-modification types used for
        ''' adding and removing.
        ''' </summary>
        Public Event MovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of UPSSpec))
        Public Event AfterMovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of UPSSpec))
        Public Event MovedUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of UPSSpec))
        Public Event MoveUninterruptiblePowerSupplySpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of UPSSpec))

        ''' <summary>
        ''' Of the TransformerSpec events, only this adding event is declared.
        ''' </summary>
        Public Event AddingTransformerSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of TransformerSpec))

#End Region

    End Class

End Namespace
