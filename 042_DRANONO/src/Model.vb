Option Strict Off
Option Explicit On

Imports TMO.IDListExtensions
Imports System.ComponentModel
Imports System.Reflection

Imports Common.Databinding
Imports Common.Entities
Imports Common.Util
Imports Common.Reflection
Imports Common.Logging

Imports Common.Serialization
Imports TMO.Serialization

''' <summary>
''' This class contains the information common to all of the different models (counterfactuals)
''' associated with a single analysis run.  Some of the information presented here may be overridden
''' at the model level.
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("model")>
Partial Public Class Model
    Inherits Entity
    Implements ISOSEntity, ITimeframeProvider, IDisposable

#Region "Events"

    ' Necessitation suboption dependencies
    Public Event AddingNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' AfterAdding shares the ModifyingListEventArgs type with Adding. The two earlier stages
    ''' see the same argument shape and no undo record.
    ''' </summary>
    Public Event AfterAddingNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' Within each add, remove or move set, only the Added, Removed or Moved stage uses a
    ''' WithUndo argument type. Handlers that record undo steps must hook that stage, not Adding
    ''' or AfterAdding.
    ''' </summary>
    Public Event AddedNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' Cancellation has its own ModifyListCanceledEventArgs type, separate from the Modifying
    ''' and Modified stages.
    ''' </summary>
    Public Event AddNecessitationSuboptionDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' Removal events for necessitation dependencies mirror the add set one for one. Removing and
    ''' AfterRemoving share ModifyingListEventArgs, Removed carries the undo record, and the
    ''' canceled stage has its own type. A handler written for the add stages therefore fits these
    ''' same signatures.
    ''' </summary>
    Public Event RemovingNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' AfterRemoving has the same signature as Removing, so one handler method can be attached to
    ''' both. Such a handler cannot tell from its argument type which of the two stages raised it.
    ''' </summary>
    Public Event AfterRemovingNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' Removed is where a removed necessitation dependency reaches handlers together with an undo
    ''' record, through ModifiedListWithUndoEventArgs.
    ''' </summary>
    Public Event RemovedNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' A handler written for Removed cannot be attached here without changing its parameter type,
    ''' because the canceled stage uses ModifyListCanceledEventArgs.
    ''' </summary>
    Public Event RemoveNecessitationSuboptionDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' Move events take their argument types from Common.Databinding, unlike add and remove,
    ''' which use Common.Events.
    ''' </summary>
    Public Event MovingNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' AfterMoving reuses Moving's MovingListItemEventArgs, so both pre-move stages hand handlers
    ''' the same argument shape.
    ''' </summary>
    Public Event AfterMovingNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' Moved is the one move stage whose argument type carries an undo record,
    ''' MovedListItemWithUndoEventArgs from Common.Databinding.
    ''' </summary>
    Public Event MovedNecessitationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of NecessitationModelSuboptionDependency))
    ''' <summary>
    ''' Move cancellation has its own MoveListItemCanceledEventArgs type, separate from both the
    ''' moving and moved argument types.
    ''' </summary>
    Public Event MoveNecessitationSuboptionDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of NecessitationModelSuboptionDependency))

    ' Obviation suboption dependencies
    Public Event AddingObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' Obviation dependency events repeat the necessitation set, with
    ''' ObviationModelSuboptionDependency as the item type. They are separate events, so a handler
    ''' attached to one dependency list is not attached to the other.
    ''' </summary>
    Public Event AfterAddingObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' As with necessitation dependencies, Added is the add stage that carries an undo record for
    ''' an obviation dependency.
    ''' </summary>
    Public Event AddedObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' The canceled add for obviation dependencies uses ModifyListCanceledEventArgs, the same
    ''' argument family as the other canceled list events.
    ''' </summary>
    Public Event AddObviationSuboptionDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' Removing and AfterRemoving for obviation dependencies share ModifyingListEventArgs, so their
    ''' handlers are interchangeable at the type level.
    ''' </summary>
    Public Event RemovingObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ObviationModelSuboptionDependency))
    Public Event AfterRemovingObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' Removed carries the undo record for an obviation dependency removal, matching the
    ''' necessitation Removed event.
    ''' </summary>
    Public Event RemovedObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency))
    Public Event RemoveObviationSuboptionDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' Obviation dependency moves take their arguments from Common.Databinding, like every other
    ''' move event in this class, while add and remove use Common.Events.
    ''' </summary>
    Public Event MovingObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ObviationModelSuboptionDependency))
    Public Event AfterMovingObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' Moved is the obviation move stage with an undo-capable argument type.
    ''' </summary>
    Public Event MovedObviationSuboptionDependency As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of ObviationModelSuboptionDependency))
    ''' <summary>
    ''' The move cancellation type is distinct, so a Moved handler cannot also be wired to this
    ''' event without a different signature.
    ''' </summary>
    Public Event MoveObviationSuboptionDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of ObviationModelSuboptionDependency))

    ' Constraints
    Public Event AddingConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Constraints have the full twelve-event set of add, remove and move, each with four stages.
    ''' This contrasts with the effected, non-effected, predefined and user-defined constraint
    ''' events further down, which raise reduced sets over the same ModelConstraint type.
    ''' </summary>
    Public Event AfterAddingConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Added for constraints passes ModifiedListWithUndoEventArgs, so unlike the effected or
    ''' predefined Added events, handlers here receive an undo record.
    ''' </summary>
    Public Event AddedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' The canceled add for constraints is typed separately from the Adding stage, with
    ''' ModifyListCanceledEventArgs.
    ''' </summary>
    Public Event AddConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Removing and AfterRemoving for constraints share ModifyingListEventArgs of ModelConstraint.
    ''' </summary>
    Public Event RemovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
    Public Event AfterRemovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Removed for constraints is the removal stage that carries an undo record; the effected and
    ''' non-effected Removed events below do not.
    ''' </summary>
    Public Event RemovedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelConstraint))
    Public Event RemoveConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Constraint moves use the Common.Databinding argument types, the same as the predefined and
    ''' user-defined move events that also carry ModelConstraint.
    ''' </summary>
    Public Event MovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
    Public Event AfterMovingConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Moved for constraints carries MovedListItemWithUndoEventArgs, the same argument type used on
    ''' the predefined and user-defined Moved events.
    ''' </summary>
    Public Event MovedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' MoveConstraintCanceled shares its exact signature with MovePreDefinedConstraintCanceled and
    ''' MoveUserDefinedConstraintCanceled, so one handler method can serve all three.
    ''' </summary>
    Public Event MoveConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of ModelConstraint))

    ' Effected and non-effected constraints
    Public Event AddedEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' These effected and non-effected events use the plain ModifiedListEventArgs, so no undo
    ''' record is passed to handlers. There is also no Adding or Canceled stage and no move
    ''' events for these lists.
    ''' </summary>
    Public Event RemovedEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' The non-effected Added event has the same signature as AddedEffectedConstraint. A single
    ''' handler can be attached to both, but it then cannot tell from its arguments which list
    ''' changed.
    ''' </summary>
    Public Event AddedNonEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Removal of a non-effected constraint passes the plain ModifiedListEventArgs, with no undo
    ''' record, like the effected removal above.
    ''' </summary>
    Public Event RemovedNonEffectedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))

    ' Predefined constraints
    Public Event AddedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Predefined constraints raise only Added and Removed with plain arguments that carry no
    ''' undo record. Their moves, however, have the full Moving, AfterMoving, Moved and Canceled
    ''' set, with undo arguments on Moved.
    ''' </summary>
    Public Event RemovedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Predefined constraint moves have four stages, unlike predefined add and remove. Moving and
    ''' AfterMoving share MovingListItemEventArgs of ModelConstraint.
    ''' </summary>
    Public Event MovingPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' AfterMoving for predefined constraints uses the same argument type as Moving, so both
    ''' pre-move handlers see one argument shape.
    ''' </summary>
    Public Event AfterMovingPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Moved is the predefined constraint event that carries an undo record, since Added and
    ''' Removed for this list use the plain argument type.
    ''' </summary>
    Public Event MovedPreDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Predefined move cancellation uses MoveListItemCanceledEventArgs, matching the canceled move
    ''' events of the other lists.
    ''' </summary>
    Public Event MovePreDefinedConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of ModelConstraint))

    ' User-defined constraints
    Public Event AddedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' User-defined constraints follow the same split as predefined ones: add and remove have
    ''' no undo arguments, while moves carry undo on Moved.
    ''' </summary>
    Public Event RemovedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' User-defined constraint moves mirror the predefined ones, with the same four ModelConstraint
    ''' argument types, so the same handler methods fit either list.
    ''' </summary>
    Public Event MovingUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
    Public Event AfterMovingUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' Moved for user-defined constraints carries MovedListItemWithUndoEventArgs; add and remove on
    ''' this list carry no undo record.
    ''' </summary>
    Public Event MovedUserDefinedConstraint As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelConstraint))
    ''' <summary>
    ''' The canceled move for user-defined constraints has the same signature as the predefined and
    ''' general constraint canceled moves.
    ''' </summary>
    Public Event MoveUserDefinedConstraintCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of ModelConstraint))

    ' UseTechnologyOptions
    Public Event ChangingUseTechnologyOptions As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' Value-change events follow the same staging as list events. AfterChanging shares
    ''' Changing's argument type, and only Changed carries the undo record.
    ''' </summary>
    Public Event AfterChangingUseTechnologyOptions As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' ChangedUseTechnologyOptions passes ModifiedValueWithUndoEventArgs of Boolean, so handlers
    ''' receive the change together with an undo record.
    ''' </summary>
    Public Event ChangedUseTechnologyOptions As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    ''' <summary>
    ''' A canceled change of the technology options switch arrives as ModifyValueCanceledEventArgs
    ''' of Boolean, separate from the Changing type.
    ''' </summary>
    Public Event ChangeUseTechnologyOptionsCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyValueCanceledEventArgs(Of Boolean))

    ' UseTechnologyAreas
    Public Event ChangingUseTechnologyAreas As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' The same four-stage Boolean pattern as the technology options switch.
    ''' </summary>
    Public Event AfterChangingUseTechnologyAreas As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' Changed for the technology areas switch carries the undo-capable Boolean argument, matching
    ''' the technology options switch.
    ''' </summary>
    Public Event ChangedUseTechnologyAreas As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    ''' <summary>
    ''' The canceled stage of the technology areas switch has the same signature as the canceled
    ''' technology options event, so one handler method fits both.
    ''' </summary>
    Public Event ChangeUseTechnologyAreasCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyValueCanceledEventArgs(Of Boolean))

    ' UseSuboptionDependencies
    Public Event ChangingUseSuboptionDependencies As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' The same four-stage Boolean pattern again.
    ''' </summary>
    Public Event AfterChangingUseSuboptionDependencies As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' Changed for the suboption dependencies switch carries ModifiedValueWithUndoEventArgs of
    ''' Boolean.
    ''' </summary>
    Public Event ChangedUseSuboptionDependencies As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    ''' <summary>
    ''' These three Boolean switch cancellations share one signature. A shared handler cannot tell
    ''' which switch raised it from the argument type alone.
    ''' </summary>
    Public Event ChangeUseSuboptionDependenciesCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyValueCanceledEventArgs(Of Boolean))

    ' Technology areas
    Public Event AddingTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyArea))
    ''' <summary>
    ''' Technology area events use the full add, remove and move set with ModelTechnologyArea as the
    ''' item type. AfterAdding shares Adding's ModifyingListEventArgs.
    ''' </summary>
    Public Event AfterAddingTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyArea))
    ''' <summary>
    ''' Added for technology areas carries ModifiedListWithUndoEventArgs of ModelTechnologyArea.
    ''' </summary>
    Public Event AddedTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyArea))
    Public Event AddTechnologyAreaCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyArea))
    ''' <summary>
    ''' Removing and AfterRemoving for technology areas share ModifyingListEventArgs.
    ''' </summary>
    Public Event RemovingTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyArea))
    Public Event AfterRemovingTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyArea))
    ''' <summary>
    ''' Removed is the technology area removal stage with an undo record.
    ''' </summary>
    Public Event RemovedTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyArea))
    Public Event RemoveTechnologyAreaCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyArea))
    ''' <summary>
    ''' Technology area moves use the Common.Databinding types, like the other move events.
    ''' </summary>
    Public Event MovingTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelTechnologyArea))
    Public Event AfterMovingTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelTechnologyArea))
    ''' <summary>
    ''' Moved carries MovedListItemWithUndoEventArgs of ModelTechnologyArea.
    ''' </summary>
    Public Event MovedTechnologyArea As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelTechnologyArea))
    ''' <summary>
    ''' Technology area move cancellation has its own MoveListItemCanceledEventArgs type.
    ''' </summary>
    Public Event MoveTechnologyAreaCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of ModelTechnologyArea))

    ' Local technology options
    Public Event AddingTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption))
    ''' <summary>
    ''' Local technology option events use ModelTechnologyOption. They are declared apart from the
    ''' shared option events below, which use SharedModelTechnologyOption, so a handler typed for
    ''' one cannot be attached to the other.
    ''' </summary>
    Public Event AfterAddingTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption))
    ''' <summary>
    ''' Added for local technology options carries an undo record.
    ''' </summary>
    Public Event AddedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
    Public Event AddTechnologyOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption))
    ''' <summary>
    ''' Removing and AfterRemoving for local technology options share ModifyingListEventArgs.
    ''' </summary>
    Public Event RemovingTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption))
    Public Event AfterRemovingTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelTechnologyOption))
    ''' <summary>
    ''' Removed for local technology options carries ModifiedListWithUndoEventArgs.
    ''' </summary>
    Public Event RemovedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption))
    Public Event RemoveTechnologyOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelTechnologyOption))
    ''' <summary>
    ''' Local technology option moves use the Common.Databinding argument types.
    ''' </summary>
    Public Event MovingTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelTechnologyOption))
    Public Event AfterMovingTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelTechnologyOption))
    ''' <summary>
    ''' Moved for local options is the move stage with an undo record.
    ''' </summary>
    Public Event MovedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelTechnologyOption))
    Public Event MoveTechnologyOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of ModelTechnologyOption))

    ' Shared technology options
    Public Event AddingSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of SharedModelTechnologyOption))
    ''' <summary>
    ''' Shared technology option events follow the same twelve-event set, typed on
    ''' SharedModelTechnologyOption.
    ''' </summary>
    Public Event AfterAddingSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of SharedModelTechnologyOption))
    ''' <summary>
    ''' Added for shared options carries ModifiedListWithUndoEventArgs of
    ''' SharedModelTechnologyOption.
    ''' </summary>
    Public Event AddedSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of SharedModelTechnologyOption))
    Public Event AddSharedTechnologyOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of SharedModelTechnologyOption))
    Public Event RemovingSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of SharedModelTechnologyOption))
    Public Event AfterRemovingSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of SharedModelTechnologyOption))
    ''' <summary>
    ''' Removed for shared options is the removal stage with an undo record.
    ''' </summary>
    Public Event RemovedSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of SharedModelTechnologyOption))
    Public Event RemoveSharedTechnologyOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of SharedModelTechnologyOption))
    ''' <summary>
    ''' Shared option moves use MovingListItemEventArgs for both the Moving and AfterMoving stages.
    ''' </summary>
    Public Event MovingSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of SharedModelTechnologyOption))
    Public Event AfterMovingSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of SharedModelTechnologyOption))
    ''' <summary>
    ''' Moved for shared options carries MovedListItemWithUndoEventArgs.
    ''' </summary>
    Public Event MovedSharedTechnologyOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of SharedModelTechnologyOption))
    Public Event MoveSharedTechnologyOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of SharedModelTechnologyOption))

    ' Compound options
    Public Event AddingCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelCompoundOption))
    ''' <summary>
    ''' Compound option events repeat the full list pattern with ModelCompoundOption as the item
    ''' type. AfterAdding shares Adding's argument type.
    ''' </summary>
    Public Event AfterAddingCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelCompoundOption))
    ''' <summary>
    ''' Added for compound options carries an undo record.
    ''' </summary>
    Public Event AddedCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelCompoundOption))
    Public Event AddCompoundOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelCompoundOption))
    ''' <summary>
    ''' Removing and AfterRemoving for compound options share ModifyingListEventArgs.
    ''' </summary>
    Public Event RemovingCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelCompoundOption))
    Public Event AfterRemovingCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingListEventArgs(Of ModelCompoundOption))
    ''' <summary>
    ''' Removed for compound options carries ModifiedListWithUndoEventArgs.
    ''' </summary>
    Public Event RemovedCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedListWithUndoEventArgs(Of ModelCompoundOption))
    Public Event RemoveCompoundOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyListCanceledEventArgs(Of ModelCompoundOption))
    ''' <summary>
    ''' Compound option moves use the Common.Databinding argument types.
    ''' </summary>
    Public Event MovingCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelCompoundOption))
    Public Event AfterMovingCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovingListItemEventArgs(Of ModelCompoundOption))
    ''' <summary>
    ''' Moved for compound options is the move stage with an undo record.
    ''' </summary>
    Public Event MovedCompoundOption As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MovedListItemWithUndoEventArgs(Of ModelCompoundOption))
    Public Event MoveCompoundOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Databinding.MoveListItemCanceledEventArgs(Of ModelCompoundOption))

    ' StartDate
    Public Event ChangingStartDate As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Date)) Implements ITimeframeProvider.ChangingStartDate
    ''' <summary>
    ''' The timeframe events implement ITimeframeProvider, so their sender is typed as the
    ''' interface rather than Model. A handler that needs Model members has to cast the sender.
    ''' Changing this type would break the Implements clause.
    ''' </summary>
    Public Event AfterChangingStartDate As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Date)) Implements ITimeframeProvider.AfterChangingStartDate
    ''' <summary>
    ''' ChangedStartDate carries ModifiedValueWithUndoEventArgs of Date and is bound to
    ''' ITimeframeProvider.ChangedStartDate, so subscribers through the interface receive the same
    ''' event.
    ''' </summary>
    Public Event ChangedStartDate As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifiedValueWithUndoEventArgs(Of Date)) Implements ITimeframeProvider.ChangedStartDate
    ''' <summary>
    ''' The canceled start date change implements the matching interface member, and its Date type
    ''' must agree with the interface declaration.
    ''' </summary>
    Public Event ChangeStartDateCanceled As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyValueCanceledEventArgs(Of Date)) Implements ITimeframeProvider.ChangeStartDateCanceled

    ' NumTimeIntervals
    Public Event ChangingNumTimeIntervals As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Integer)) Implements ITimeframeProvider.ChangingNumTimeIntervals
    ''' <summary>
    ''' Like the start date events, the sender is ITimeframeProvider so the signature matches
    ''' the interface member.
    ''' </summary>
    Public Event AfterChangingNumTimeIntervals As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Integer)) Implements ITimeframeProvider.AfterChangingNumTimeIntervals
    ''' <summary>
    ''' Changed for the interval count carries an undo record over Integer and implements the
    ''' interface member of the same name.
    ''' </summary>
    Public Event ChangedNumTimeIntervals As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifiedValueWithUndoEventArgs(Of Integer)) Implements ITimeframeProvider.ChangedNumTimeIntervals
    ''' <summary>
    ''' The canceled interval count change is also part of ITimeframeProvider, with an
    ''' ITimeframeProvider sender.
    ''' </summary>
    Public Event ChangeNumTimeIntervalsCanceled As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyValueCanceledEventArgs(Of Integer)) Implements ITimeframeProvider.ChangeNumTimeIntervalsCanceled

    ' TimeUnits
    Public Event ChangingTimeUnits As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.ChangingTimeUnits
    ''' <summary>
    ''' TimeAccumulation.Units follows the same interface-typed sender rule as the other
    ''' timeframe events.
    ''' </summary>
    Public Event AfterChangingTimeUnits As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.AfterChangingTimeUnits
    ''' <summary>
    ''' Changed for time units carries ModifiedValueWithUndoEventArgs of TimeAccumulation.Units and
    ''' implements the interface event.
    ''' </summary>
    Public Event ChangedTimeUnits As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.ChangedTimeUnits
    ''' <summary>
    ''' The canceled time units change implements ITimeframeProvider.ChangeTimeUnitsCanceled, so its
    ''' argument type is fixed by that interface.
    ''' </summary>
    Public Event ChangeTimeUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyValueCanceledEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.ChangeTimeUnitsCanceled

    ' Utilization
    Public Event ChangingUtilization As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' Utilization is a Double, and its Changed stage carries the undo record like the other
    ''' value settings.
    ''' </summary>
    Public Event AfterChangingUtilization As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' ChangedUtilization uses a Model sender, not ITimeframeProvider, because it implements no
    ''' interface member; handlers get Model members without a cast.
    ''' </summary>
    Public Event ChangedUtilization As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' The canceled utilization change uses ModifyValueCanceledEventArgs of Double.
    ''' </summary>
    Public Event ChangeUtilizationCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyValueCanceledEventArgs(Of Double))

    ' IsSelected
    Public Event ChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' IsSelected changes can be undone through the Changed stage, like the other settings.
    ''' </summary>
    Public Event AfterChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' ChangedIsSelected carries ModifiedValueWithUndoEventArgs of Boolean and has a Model-typed
    ''' sender.
    ''' </summary>
    Public Event ChangedIsSelected As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean))
    ''' <summary>
    ''' The canceled selection change shares its Boolean canceled argument type with the three
    ''' switch cancellation events above.
    ''' </summary>
    Public Event ChangeIsSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of Model, Common.Events.ModifyValueCanceledEventArgs(Of Boolean))

#End Region ' Events

#Region "Constants"

#Region "Predefined constraint prototypes"

#End Region ' Predefined constraint prototypes

#End Region ' Constants

#Region "Fields"

    ' Suboption Dependencies

    ' The GUID of the cost constraint associated with this model.
    Private _costConID As Guid

    ' The GUID of the probability constraint associated with this model.
    Private _probConID As Guid

    ''' <summary>
    ''' A Boolean field starts as False, so a newly built Model counts as not yet disposed until
    ''' disposal sets this flag.
    ''' </summary>
    Private _disposedValue As Boolean ' To detect redundant calls to Dispose.

#End Region ' Fields

End Class
