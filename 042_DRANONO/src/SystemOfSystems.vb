Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Time
Imports Common.Util
Imports System.Reflection

''' <summary>
''' Represents a system of systems.
''' </summary>
<TypeNameAttribute("system of systems")>
Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider, IDisposable

    ' Names of properties of this type

#Region "Events"

    ''' <summary>
    ''' Necessitation dependency adds: the pre-change event and its After counterpart both use
    ''' ModifyingListEventArgs, so a single handler method with that signature can be attached to
    ''' both stages.
    ''' </summary>
    Public Event AddingNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of NecessitationSOSSuboptionDependency))
    Public Event AfterAddingNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of NecessitationSOSSuboptionDependency))
    ''' <summary>
    ''' The completed add switches to ModifiedListWithUndoEventArgs, a different type from the
    ''' pre-change events, so a handler written for Adding cannot be attached here without its own
    ''' signature.
    ''' </summary>
    Public Event AddedNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of NecessitationSOSSuboptionDependency))
    ''' <summary>
    ''' Cancellation has a third argument type, ModifyListCanceledEventArgs, so handlers that react
    ''' to add, complete and cancel need three separate signatures.
    ''' </summary>
    Public Event AddNecessitationSuboptionDependencyCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of NecessitationSOSSuboptionDependency))
    ''' <summary>
    ''' Removal mirrors the add block with the same four argument types, so one handler per stage
    ''' can be attached to both the add and the remove events of this list.
    ''' </summary>
    Public Event RemovingNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of NecessitationSOSSuboptionDependency))
    Public Event AfterRemovingNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of NecessitationSOSSuboptionDependency))
    Public Event RemovedNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of NecessitationSOSSuboptionDependency))
    Public Event RemoveNecessitationSuboptionDependencyCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of NecessitationSOSSuboptionDependency))
    ''' <summary>
    ''' Moves use a separate argument family (MovingListItemEventArgs,
    ''' MovedListItemWithUndoEventArgs, MoveListItemCanceledEventArgs), so add or remove handlers do
    ''' not fit these events.
    ''' </summary>
    Public Event MovingNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of NecessitationSOSSuboptionDependency))
    Public Event AfterMovingNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of NecessitationSOSSuboptionDependency))
    Public Event MovedNecessitationSuboptionDependency As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of NecessitationSOSSuboptionDependency))
    Public Event MoveNecessitationSuboptionDependencyCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of NecessitationSOSSuboptionDependency))

    ''' <summary>
    ''' Obviation dependencies repeat the necessitation block event for event, but every argument is
    ''' typed on ObviationSOSSuboptionDependency, so a handler for the necessitation events does not
    ''' match these signatures.
    ''' </summary>
    Public Event AddingObviationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event AfterAddingObviationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event AddedObviationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event AddObviationSuboptionDependencyCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of ObviationSOSSuboptionDependency))
    ''' <summary>
    ''' As with necessitation, the pre-change and After removal events share ModifyingListEventArgs,
    ''' while completion and cancellation each take their own type.
    ''' </summary>
    Public Event RemovingObviationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event AfterRemovingObviationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event RemovedObviationSuboptionDependency As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event RemoveObviationSuboptionDependencyCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of ObviationSOSSuboptionDependency))
    ''' <summary>
    ''' Obviation moves use the same Moving, Moved-with-undo and Canceled argument family as every
    ''' other reorderable list in the class.
    ''' </summary>
    Public Event MovingObviationSuboptionDependency As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event AfterMovingObviationSuboptionDependency As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event MovedObviationSuboptionDependency As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of ObviationSOSSuboptionDependency))
    Public Event MoveObviationSuboptionDependencyCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of ObviationSOSSuboptionDependency))

    ''' <summary>
    ''' The full constraint list uses the standard twelve-event block typed on SOSConstraint; the
    ''' subset events declared below are a separate set.
    ''' </summary>
    Public Event AddingConstraint As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSConstraint))
    Public Event AfterAddingConstraint As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' Completion of a constraint add carries ModifiedListWithUndoEventArgs, whereas the subset
    ''' events below use ModifiedListEventArgs.
    ''' </summary>
    Public Event AddedConstraint As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSConstraint))
    Public Event AddConstraintCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSConstraint))
    Public Event RemovingConstraint As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSConstraint))
    Public Event AfterRemovingConstraint As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSConstraint))
    Public Event RemovedConstraint As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSConstraint))
    Public Event RemoveConstraintCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' Constraint moves follow the shared move family, so one move handler signature covers this
    ''' event, the pre-defined and the user-defined move events below.
    ''' </summary>
    Public Event MovingConstraint As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSConstraint))
    Public Event AfterMovingConstraint As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSConstraint))
    Public Event MovedConstraint As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of SOSConstraint))
    Public Event MoveConstraintCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' Effected and non-effected subsets have only Added and Removed events typed with plain
    ''' ModifiedListEventArgs, with no pre-change, After or Canceled stage declared for them.
    ''' </summary>
    Public Event AddedEffectedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    Public Event RemovedEffectedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' The non-effected pair matches the effected pair's argument type, so one handler method with
    ''' that signature can be attached to all four subset events.
    ''' </summary>
    Public Event AddedNonEffectedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    Public Event RemovedNonEffectedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' Pre-defined constraints get Added and Removed events with ModifiedListEventArgs, plus a full
    ''' move block using the WithUndo move argument type.
    ''' </summary>
    Public Event AddedPreDefinedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    Public Event RemovedPreDefinedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' Moving and AfterMoving share MovingListItemEventArgs, so one handler signature serves both
    ''' pre-move stages for pre-defined constraints.
    ''' </summary>
    Public Event MovingPreDefinedConstraint As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSConstraint))
    Public Event AfterMovingPreDefinedConstraint As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSConstraint))
    Public Event MovedPreDefinedConstraint As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of SOSConstraint))
    Public Event MovePreDefinedConstraintCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' User-defined constraints have the same shape as the pre-defined ones: plain Added and
    ''' Removed events, then a full move block.
    ''' </summary>
    Public Event AddedUserDefinedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    Public Event RemovedUserDefinedConstraint As EventHandler(Of SystemOfSystems, ModifiedListEventArgs(Of SOSConstraint))
    ''' <summary>
    ''' The user-defined move events use the same generic argument instantiations as the pre-defined
    ''' ones, so a single handler method can be attached to both subsets' move events.
    ''' </summary>
    Public Event MovingUserDefinedConstraint As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSConstraint))
    Public Event AfterMovingUserDefinedConstraint As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSConstraint))
    Public Event MovedUserDefinedConstraint As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of SOSConstraint))
    Public Event MoveUserDefinedConstraintCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of SOSConstraint))

    ''' <summary>
    ''' Technology areas use the standard twelve-event block typed on SOSTechnologyArea.
    ''' </summary>
    Public Event AddingTechnologyArea As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyArea))
    Public Event AfterAddingTechnologyArea As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyArea))
    Public Event AddedTechnologyArea As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSTechnologyArea))
    Public Event AddTechnologyAreaCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSTechnologyArea))
    ''' <summary>
    ''' Technology area removal mirrors the add stages with the same argument types.
    ''' </summary>
    Public Event RemovingTechnologyArea As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyArea))
    Public Event AfterRemovingTechnologyArea As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyArea))
    Public Event RemovedTechnologyArea As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSTechnologyArea))
    Public Event RemoveTechnologyAreaCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSTechnologyArea))
    ''' <summary>
    ''' Technology area moves use the shared move argument family.
    ''' </summary>
    Public Event MovingTechnologyArea As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSTechnologyArea))
    Public Event AfterMovingTechnologyArea As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSTechnologyArea))
    Public Event MovedTechnologyArea As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of SOSTechnologyArea))
    Public Event MoveTechnologyAreaCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of SOSTechnologyArea))

    ''' <summary>
    ''' Technology options use the standard twelve-event block typed on SOSTechnologyOption,
    ''' separate from the areas block above.
    ''' </summary>
    Public Event AddingTechnologyOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyOption))
    Public Event AfterAddingTechnologyOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyOption))
    Public Event AddedTechnologyOption As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSTechnologyOption))
    Public Event AddTechnologyOptionCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSTechnologyOption))
    ''' <summary>
    ''' Removal stages reuse the add argument types for technology options.
    ''' </summary>
    Public Event RemovingTechnologyOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyOption))
    Public Event AfterRemovingTechnologyOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSTechnologyOption))
    Public Event RemovedTechnologyOption As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSTechnologyOption))
    Public Event RemoveTechnologyOptionCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSTechnologyOption))
    ''' <summary>
    ''' Technology option moves follow the shared move family.
    ''' </summary>
    Public Event MovingTechnologyOption As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSTechnologyOption))
    Public Event AfterMovingTechnologyOption As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSTechnologyOption))
    Public Event MovedTechnologyOption As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of SOSTechnologyOption))
    Public Event MoveTechnologyOptionCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of SOSTechnologyOption))

    ''' <summary>
    ''' Models use the standard add and remove stages typed on Model, with a multiplicity block
    ''' between the remove and move events.
    ''' </summary>
    Public Event AddingModel As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Model))
    Public Event AfterAddingModel As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Model))
    Public Event AddedModel As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of Model))
    Public Event AddModelCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of Model))
    ''' <summary>
    ''' Model removal mirrors the add stages with the same argument types.
    ''' </summary>
    Public Event RemovingModel As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Model))
    Public Event AfterRemovingModel As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Model))
    Public Event RemovedModel As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of Model))
    Public Event RemoveModelCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of Model))
    ''' <summary>
    ''' Multiplicity changes use ModifyingDependentValueEventArgs(Of Model, Integer), so handlers
    ''' receive the model being changed together with an Integer value, unlike the single-value
    ''' Boolean events below.
    ''' </summary>
    Public Event ChangingModelMultiplicty As EventHandler(Of SystemOfSystems, ModifyingDependentValueEventArgs(Of Model, Integer))
    Public Event AfterChangingModelMultiplicty As EventHandler(Of SystemOfSystems, ModifyingDependentValueEventArgs(Of Model, Integer))
    ''' <summary>
    ''' The completed multiplicity change uses ModifiedDependentValueWithUndoEventArgs with the same
    ''' Model and Integer type arguments.
    ''' </summary>
    Public Event ChangedModelMultiplicty As EventHandler(Of SystemOfSystems, ModifiedDependentValueWithUndoEventArgs(Of Model, Integer))
    ''' <summary>
    ''' Cancellation uses ModifyDependentValueCanceledEventArgs, again keyed by model and carrying
    ''' an Integer.
    ''' </summary>
    Public Event ChangeModelMultiplicityCanceled As EventHandler(Of SystemOfSystems, ModifyDependentValueCanceledEventArgs(Of Model, Integer))
    ''' <summary>
    ''' Model moves use the shared move argument family typed on Model.
    ''' </summary>
    Public Event MovingModel As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of Model))
    Public Event AfterMovingModel As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of Model))
    Public Event MovedModel As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of Model))
    Public Event MoveModelCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of Model))

    ''' <summary>
    ''' Echelons declare only the pre-change and After stages of add and remove, so a subscriber
    ''' here cannot receive an Added, Removed, Canceled or move notification for an echelon.
    ''' </summary>
    Public Event AddingEchelon As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Echelon))
    Public Event AfterAddingEchelon As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Echelon))
    Public Event AddedEchelon As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of Echelon))
    Public Event AddEchelonCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of Echelon))
    ''' <summary>
    ''' Echelon removal uses the same ModifyingListEventArgs type as echelon adding, so one handler
    ''' signature serves all four echelon events.
    ''' </summary>
    Public Event RemovingEchelon As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Echelon))
    Public Event AfterRemovingEchelon As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of Echelon))


    ''' <summary>
    ''' The technology-options switch is a single Boolean value, so its events use
    ''' ModifyingValueEventArgs(Of Boolean) rather than a list or dependent-value type.
    ''' </summary>
    Public Event ChangingUseTechnologyOptions As EventHandler(Of SystemOfSystems, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingUseTechnologyOptions As EventHandler(Of SystemOfSystems, ModifyingValueEventArgs(Of Boolean))
    ''' <summary>
    ''' The completed switch change carries ModifiedValueWithUndoEventArgs(Of Boolean), distinct
    ''' from the pre-change type.
    ''' </summary>
    Public Event ChangedUseTechnologyOptions As EventHandler(Of SystemOfSystems, ModifiedValueWithUndoEventArgs(Of Boolean))
    ''' <summary>
    ''' A canceled switch change has its own ModifyValueCanceledEventArgs(Of Boolean) signature.
    ''' </summary>
    Public Event ChangeUseTechnologyOptionsCanceled As EventHandler(Of SystemOfSystems, ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' Compound options use the standard twelve-event block typed on SOSCompoundOption.
    ''' </summary>
    Public Event AddingCompoundOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSCompoundOption))
    Public Event AfterAddingCompoundOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSCompoundOption))
    Public Event AddedCompoundOption As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSCompoundOption))
    Public Event AddCompoundOptionCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSCompoundOption))
    ''' <summary>
    ''' Compound option removal mirrors the add stages with the same argument types.
    ''' </summary>
    Public Event RemovingCompoundOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSCompoundOption))
    Public Event AfterRemovingCompoundOption As EventHandler(Of SystemOfSystems, ModifyingListEventArgs(Of SOSCompoundOption))
    Public Event RemovedCompoundOption As EventHandler(Of SystemOfSystems, ModifiedListWithUndoEventArgs(Of SOSCompoundOption))
    Public Event RemoveCompoundOptionCanceled As EventHandler(Of SystemOfSystems, ModifyListCanceledEventArgs(Of SOSCompoundOption))
    ''' <summary>
    ''' Compound option moves follow the shared move family.
    ''' </summary>
    Public Event MovingCompoundOption As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSCompoundOption))
    Public Event AfterMovingCompoundOption As EventHandler(Of SystemOfSystems, MovingListItemEventArgs(Of SOSCompoundOption))
    Public Event MovedCompoundOption As EventHandler(Of SystemOfSystems, MovedListItemWithUndoEventArgs(Of SOSCompoundOption))
    Public Event MoveCompoundOptionCanceled As EventHandler(Of SystemOfSystems, MoveListItemCanceledEventArgs(Of SOSCompoundOption))

    ''' <summary>
    ''' The technology-areas switch has the same four Boolean event signatures as the
    ''' technology-options switch, so one handler per stage can be attached to both.
    ''' </summary>
    Public Event ChangingUseTechnologyAreas As EventHandler(Of SystemOfSystems, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingUseTechnologyAreas As EventHandler(Of SystemOfSystems, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedUseTechnologyAreas As EventHandler(Of SystemOfSystems, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeUseTechnologyAreasCanceled As EventHandler(Of SystemOfSystems, ModifyValueCanceledEventArgs(Of Boolean))

    ''' <summary>
    ''' The suboption-dependency switch repeats that Boolean pattern, making three switches whose
    ''' events share identical signatures.
    ''' </summary>
    Public Event ChangingUseSuboptionDependencies As EventHandler(Of SystemOfSystems, ModifyingValueEventArgs(Of Boolean))
    Public Event AfterChangingUseSuboptionDependencies As EventHandler(Of SystemOfSystems, ModifyingValueEventArgs(Of Boolean))
    Public Event ChangedUseSuboptionDependencies As EventHandler(Of SystemOfSystems, ModifiedValueWithUndoEventArgs(Of Boolean))
    Public Event ChangeUseSuboptionDependenciesCanceled As EventHandler(Of SystemOfSystems, ModifyValueCanceledEventArgs(Of Boolean))

#Region "Costs"

#End Region
#Region "Probabilities of Success"

#End Region
#Region "Other"

#End Region
#Region "Pre-Defined Constants"

    ''' <summary>
    ''' A list of time units that are acceptable by the system.
    ''' </summary>
    Public Shared ReadOnly ALLOWED_DURATION_UNITS As Common.Collections.IReadOnlyList(Of TimeAccumulation.Units)

    ''' <summary>
    ''' The maximum number of time increments allowed in a system of systems.
    ''' </summary>
    Public Const MAX_TIME_INCS As Integer = 500

    ''' <summary>The name of the solution algorithm state before a solution algorithm has been run.</summary>
    Public Const ROC_FOCUSED_NAME As String = "ROC Focused"
    ''' <summary>The name of the solution algorithm state after running a fundamental analysis.</summary>
    Public Const ROC_BROADER_NAME As String = "ROC Broader"

#End Region
#Region "Variables"

    ' An object that helps implement some of the properties in this object

    ''' <summary>The ID of the "Cost" constraint associated with the system of systems.</summary>
    Private _costConID As Guid

    ''' <summary>The ID of the "Probability of Success" constraint associated with the system of systems.</summary>
    Private _probConID As Guid

#End Region
#Region "Extra"

    ''' <summary>
    ''' The shared system of systems configuration.
    ''' </summary>
    ''' <remarks>The purpose of this object (whose reference may be altered without undoing) is to keep track of the last loaded system 
    ''' for time alignment in clones</remarks>
    Private _sharedSharedConfig As SharedUpgradeConfiguration

    ''' <summary>
    ''' Disposal flag for the IDisposable implementation the class declares; as a Boolean field it
    ''' starts False on every new instance.
    ''' </summary>
    Private _disposedValue As Boolean

#End Region

#End Region

End Class
