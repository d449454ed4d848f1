' Declares events on the Driver partial class for changes to its diesel generator and diesel tank
' specification lists. Each event passes the Driver as sender along with typed list-change
' arguments. Subscribers choose their handler signature by argument type.
Imports MDT
Imports MELVARIA.Common.Events
Imports MELVARIA.Common.Util
Imports MELVARIA.Common.Entities
Imports MELVARIA.Common.Databinding

Namespace Global.MDT
    Partial Public NotInheritable Class Driver
        Inherits Entity

#Region "Public Instance Procedures"

#Region "Specifications"

#Region "DieselGeneratorSpec"

        ''' <summary>
        ''' Only cancelled removal and moving are declared for generator specifications here, unlike
        ''' the fuller add and remove set for tanks below.
        ''' </summary>
        Public Event RemoveDieselGeneratorSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of DieselGeneratorSpec))
        ''' <summary>
        ''' The moving and after-moving events share MovingListItemEventArgs, so one handler
        ''' signature fits both.
        ''' </summary>
        Public Event MovingDieselGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of DieselGeneratorSpec))
        Public Event AfterMovingDieselGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovingListItemEventArgs(Of DieselGeneratorSpec))
        ''' <summary>
        ''' The moved event's arguments carry undo data, unlike those of the two moving events.
        ''' </summary>
        Public Event MovedDieselGeneratorSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of DieselGeneratorSpec))
        ''' <summary>
        ''' Cancelled moves use a different argument type from cancelled removals.
        ''' </summary>
        Public Event MoveDieselGeneratorSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of DieselGeneratorSpec))

#End Region

#Region "DieselTankSpec"

        ''' <summary>
        ''' Adding and after-adding share ModifyingListEventArgs, while added switches to the
        ''' undo-carrying ModifiedListWithUndoEventArgs.
        ''' </summary>
        Public Event AddingDieselTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
        Public Event AfterAddingDieselTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
        Public Event AddedDieselTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
        Public Event AddDieselTankSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of DieselTankSpec))
        ''' <summary>
        ''' The removal events use the same argument types as the add events, so handlers can serve
        ''' both.
        ''' </summary>
        Public Event RemovingDieselTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
        Public Event AfterRemovingDieselTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
        Public Event RemovedDieselTankSpecification As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
        ''' <summary>
        ''' Uses the same argument type as the cancelled generator removal above.
        ''' </summary>
        Public Event RemoveDieselTankSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of Driver, ModifyListCanceledEventArgs(Of DieselTankSpec))

#End Region

#End Region

#End Region

    End Class
End Namespace
