Imports MDT.MDTModelDesignOption
Imports Common
Imports Common.Util
Imports Common.Time
Imports DRANONO
Imports Common.DataManagement
Imports System.ComponentModel
Imports Common.Databinding
Imports Common.DataManagement.ValidationUtils
Imports Common.ErrorFormatting
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Collections
Imports System.Math
Imports Common.Identified
Imports System.Text.Json
Imports MDT.MDTModelPowerFlow
Imports MDT.Util.DeferralEligibilityCalculator
Imports Common.Entities
Imports Common.Events

<Common.Util.TypeName("microgrid")>
Partial Public Class Microgrid
    Inherits DRANONO.Model
    Implements ISiteEntity

#Region "Events"

#Region "Bankable Events"

#Region "Part 1: Public and Friend definitions"

#Region "Definitions for Adding Line"

    ''' <summary>
    ''' Each collection below has a set of four events with the same shape. The first two carry
    ''' ModifyingListEventArgs, the third carries ModifiedListWithUndoEventArgs and the fourth
    ''' carries ModifyListCanceledEventArgs. Only the third uses an argument type with undo in its
    ''' name. This two-argument handler types the sender as Microgrid, so handlers need no cast. A
    ''' new collection needs all four declarations with these same argument types.
    ''' </summary>
    Public Event AddingLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Line))
    ''' <summary>
    ''' AfterAddingLine has exactly the same delegate type as AddingLine, so one handler method can
    ''' be attached to both with AddHandler. The arguments alone then do not show which of the two
    ''' events called it, so separate methods are needed where the difference matters.
    ''' </summary>
    Public Event AfterAddingLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Line))
    ''' <summary>
    ''' AddedLine's second parameter type differs from the Modifying type above, so a handler
    ''' written for AddingLine does not fit here. VB's relaxed delegate conversion still lets a Sub
    ''' with no parameters be attached through AddressOf to this or any event in the class.
    ''' </summary>
    Public Event AddedLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Line))
    ''' <summary>
    ''' Until the first handler is attached, the compiler-generated backing field
    ''' (AddLineCanceledEvent here) is Nothing. RaiseEvent checks for that, so raising an event
    ''' nobody listens to does nothing and does not throw.
    ''' </summary>
    Public Event AddLineCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Line))
#End Region

#Region "Definitions for Removing Line"

    ''' <summary>
    ''' RemovingLine uses the same argument type as AddingLine and AfterAddingLine. One handler can
    ''' therefore serve both adding and removing lines, but the argument type alone does not tell it
    ''' which operation is under way.
    ''' </summary>
    Public Event RemovingLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Line))
    ''' <summary>
    ''' Handlers run in the order they were attached. If one throws, the handlers after it are
    ''' skipped and the exception passes back to the code that executed RaiseEvent.
    ''' </summary>
    Public Event AfterRemovingLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Line))
    ''' <summary>
    ''' Only code inside Microgrid, including its other partial parts, can RaiseEvent any of these.
    ''' Code outside the class can only attach or detach handlers.
    ''' </summary>
    Public Event RemovedLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Line))
    ''' <summary>
    ''' The delegate list holds a reference to each instance handler's object, so a subscriber stays
    ''' reachable as long as this Microgrid does. Unless the subscriber calls RemoveHandler, its
    ''' lifetime is tied to the Microgrid's.
    ''' </summary>
    Public Event RemoveLineCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Line))
#End Region

#Region "Definitions for Moving Line"

    ''' <summary>
    ''' Move events use the list-item argument family instead of the list one. The first two carry
    ''' MovingListItemEventArgs, the third MovedListItemWithUndoEventArgs and the fourth
    ''' MoveListItemCanceledEventArgs.
    ''' </summary>
    Public Event MovingLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Line))
    ''' <summary>
    ''' AfterMovingLine shares MovingLine's delegate type, so as with adding, one method can be
    ''' attached to both.
    ''' </summary>
    Public Event AfterMovingLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Line))
    ''' <summary>
    ''' A handler attached here must accept MovedListItemWithUndoEventArgs(Of Line) or a type that
    ''' argument converts to. The Added and Removed handlers for lines are written for a different
    ''' argument type.
    ''' </summary>
    Public Event MovedLine As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of Line))
    ''' <summary>
    ''' Together with the add and remove sets, this completes twelve declarations for Line: four
    ''' each for adding, removing and moving.
    ''' </summary>
    Public Event MoveLineCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of Line))

#End Region

#Region "Definitions for Adding Bus"

    ''' <summary>
    ''' The Bus declarations repeat the Line pattern with Bus in every type argument. Every
    ''' collection declared here follows that pattern, so adding a collection means copying all
    ''' twelve declarations with the new element type.
    ''' </summary>
    Public Event AddingBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Bus))
    Public Event AfterAddingBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Bus))
    ''' <summary>
    ''' Each of these field-like events gets its own hidden backing delegate field, named after the
    ''' event with Event appended, for example AddedBusEvent.
    ''' </summary>
    Public Event AddedBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Bus))
    Public Event AddBusCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Bus))
#End Region

#Region "Definitions for Removing Bus"

    ''' <summary>
    ''' Subscribing to bus removal means attaching to RemovingBus, AfterRemovingBus, RemovedBus or
    ''' RemoveBusCanceled separately. Attaching to one event does not attach to the others.
    ''' </summary>
    Public Event RemovingBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Bus))
    Public Event AfterRemovingBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Bus))
    ''' <summary>
    ''' RemovedBus and AddedBus share the ModifiedListWithUndoEventArgs(Of Bus) type, so one handler
    ''' method can listen for both kinds of change to the bus list.
    ''' </summary>
    Public Event RemovedBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Bus))
    Public Event RemoveBusCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Bus))
#End Region

#Region "Definitions for Moving Bus"

    ''' <summary>
    ''' Bus moves use the item argument family, as line moves do. A handler written for AddingBus
    ''' therefore does not match MovingBus's signature.
    ''' </summary>
    Public Event MovingBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Bus))
    Public Event AfterMovingBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Bus))
    ''' <summary>
    ''' As with every event here, this event's backing field is Nothing on a new Microgrid and holds
    ''' a delegate only after AddHandler.
    ''' </summary>
    Public Event MovedBus As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of Bus))
    Public Event MoveBusCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of Bus))

#End Region

#Region "Definitions for Adding Node"

    ''' <summary>
    ''' Node has the same twelve-event layout. A fresh Microgrid therefore carries twelve more
    ''' backing delegate fields for nodes, all Nothing until handlers attach.
    ''' </summary>
    Public Event AddingNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Node))
    Public Event AfterAddingNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Node))
    ''' <summary>
    ''' AddedNode is the undo-named member of the node add set. Its argument type matches
    ''' RemovedNode's, not AddingNode's.
    ''' </summary>
    Public Event AddedNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Node))
    Public Event AddNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Node))
#End Region

#Region "Definitions for Removing Node"

    ''' <summary>
    ''' As with lines and buses, RemovingNode's argument type is the same as AddingNode's.
    ''' </summary>
    Public Event RemovingNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Node))
    Public Event AfterRemovingNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Node))
    Public Event RemovedNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Node))
    Public Event RemoveNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Node))
#End Region

#Region "Definitions for Moving Node"

    ''' <summary>
    ''' Node moves use MovingListItemEventArgs(Of Node) for both MovingNode and AfterMovingNode.
    ''' </summary>
    Public Event MovingNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Node))
    Public Event AfterMovingNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Node))
    Public Event MovedNode As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of Node))
    Public Event MoveNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of Node))

#End Region

#Region "Definitions for Adding Switch"

    ''' <summary>
    ''' Switch events use Switch as the element type. A handler cannot attach to the Switch set and
    ''' the Node set with one method unless it omits its parameters through relaxed conversion.
    ''' </summary>
    Public Event AddingSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Switch))
    Public Event AfterAddingSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Switch))
    Public Event AddedSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Switch))
    Public Event AddSwitchCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Switch))
#End Region

#Region "Definitions for Removing Switch"

    ''' <summary>
    ''' Detaching with RemoveHandler must name the same event and the same method that was attached.
    ''' Removing a handler that was never attached does nothing.
    ''' </summary>
    Public Event RemovingSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Switch))
    Public Event AfterRemovingSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Switch))
    Public Event RemovedSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Switch))
    Public Event RemoveSwitchCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Switch))
#End Region

#Region "Definitions for Moving Switch"

    ''' <summary>
    ''' The moving set for switches mirrors the sets for lines, buses and nodes.
    ''' </summary>
    Public Event MovingSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Switch))
    Public Event AfterMovingSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Switch))
    Public Event MovedSwitch As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of Switch))
    Public Event MoveSwitchCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of Switch))

#End Region

#Region "Definitions for Adding DieselTank"

    ''' <summary>
    ''' DieselTank and PropaneTank each have their own full set of twelve events. Code watching
    ''' changes to both tank collections must attach to both sets.
    ''' </summary>
    Public Event AddingDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of DieselTank))
    Public Event AfterAddingDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of DieselTank))
    ''' <summary>
    ''' AddedDieselTank is raised with ModifiedListWithUndoEventArgs(Of DieselTank). A handler for
    ''' AddedPropaneTank is typed on PropaneTank instead.
    ''' </summary>
    Public Event AddedDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of DieselTank))
    Public Event AddDieselTankCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of DieselTank))
#End Region

#Region "Definitions for Removing DieselTank"

    ''' <summary>
    ''' The removal set for diesel tanks follows the same four-event shape as the other collections.
    ''' </summary>
    Public Event RemovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of DieselTank))
    Public Event AfterRemovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of DieselTank))
    Public Event RemovedDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of DieselTank))
    Public Event RemoveDieselTankCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of DieselTank))
#End Region

#Region "Definitions for Moving DieselTank"

    ''' <summary>
    ''' Diesel tank moves use the item argument family typed on DieselTank.
    ''' </summary>
    Public Event MovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of DieselTank))
    Public Event AfterMovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of DieselTank))
    Public Event MovedDieselTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of DieselTank))
    Public Event MoveDieselTankCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of DieselTank))

#End Region

#Region "Definitions for Adding PropaneTank"

    ''' <summary>
    ''' PropaneTank repeats the DieselTank layout with its own element type.
    ''' </summary>
    Public Event AddingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of PropaneTank))
    Public Event AfterAddingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of PropaneTank))
    Public Event AddedPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of PropaneTank))
    Public Event AddPropaneTankCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of PropaneTank))
#End Region

#Region "Definitions for Removing PropaneTank"

    ''' <summary>
    ''' The PropaneTank removal events share argument types with the PropaneTank add events in
    ''' matching positions: first, second, third and fourth.
    ''' </summary>
    Public Event RemovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of PropaneTank))
    Public Event AfterRemovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of PropaneTank))
    Public Event RemovedPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of PropaneTank))
    Public Event RemovePropaneTankCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of PropaneTank))
#End Region

#Region "Definitions for Moving PropaneTank"

    ''' <summary>
    ''' The PropaneTank move set uses MovingListItemEventArgs(Of PropaneTank) for its first two
    ''' events.
    ''' </summary>
    Public Event MovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of PropaneTank))
    Public Event AfterMovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of PropaneTank))
    Public Event MovedPropaneTank As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of PropaneTank))
    Public Event MovePropaneTankCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of PropaneTank))

#End Region

#Region "Definitions for Adding ThermalLoad"

    ''' <summary>
    ''' ThermalLoad has the same twelve declarations. Adding and removing share
    ''' ModifyingListEventArgs(Of ThermalLoad) for their first two events.
    ''' </summary>
    Public Event AddingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of ThermalLoad))
    Public Event AfterAddingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of ThermalLoad))
    Public Event AddedThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of ThermalLoad))
    Public Event AddThermalLoadCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of ThermalLoad))
#End Region

#Region "Definitions for Removing ThermalLoad"

    ''' <summary>
    ''' A handler attached to RemovingThermalLoad is not called for AddingThermalLoad. Each event
    ''' keeps its own handler list even where the types match.
    ''' </summary>
    Public Event RemovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of ThermalLoad))
    Public Event AfterRemovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of ThermalLoad))
    Public Event RemovedThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of ThermalLoad))
    Public Event RemoveThermalLoadCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of ThermalLoad))
#End Region

#Region "Definitions for Moving ThermalLoad"

    ''' <summary>
    ''' ThermalLoad moves follow the same item-family pattern as the other collections.
    ''' </summary>
    Public Event MovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of ThermalLoad))
    Public Event AfterMovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of ThermalLoad))
    Public Event MovedThermalLoad As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of ThermalLoad))
    Public Event MoveThermalLoadCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of ThermalLoad))

#End Region

#Region "Definitions for Adding Transformer"

    ''' <summary>
    ''' Transformer is the last collection with an unprefixed element type. Its events copy the Line
    ''' layout exactly.
    ''' </summary>
    Public Event AddingTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Transformer))
    Public Event AfterAddingTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Transformer))
    Public Event AddedTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Transformer))
    Public Event AddTransformerCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Transformer))
#End Region

#Region "Definitions for Removing Transformer"

    ''' <summary>
    ''' The transformer removal set pairs with the add set above in argument types, position by
    ''' position.
    ''' </summary>
    Public Event RemovingTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Transformer))
    Public Event AfterRemovingTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of Transformer))
    Public Event RemovedTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of Transformer))
    Public Event RemoveTransformerCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of Transformer))
#End Region

#Region "Definitions for Moving Transformer"

    ''' <summary>
    ''' The transformer move events complete its twelve declarations.
    ''' </summary>
    Public Event MovingTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Transformer))
    Public Event AfterMovingTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of Transformer))
    Public Event MovedTransformer As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of Transformer))
    Public Event MoveTransformerCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of Transformer))

#End Region

#Region "Definitions for Adding NodeGroup"

    ''' <summary>
    ''' The node group, dependency and design option events use the Microgrid-prefixed element
    ''' types, while their event names drop that prefix.
    ''' </summary>
    Public Event AddingNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNodeGroup))
    ''' <summary>
    ''' A handler here must take MicrogridNodeGroup in its argument type. That differs from the Node
    ''' events' element type, so node and node group handlers are not interchangeable.
    ''' </summary>
    Public Event AfterAddingNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNodeGroup))
    Public Event AddedNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of MicrogridNodeGroup))
    Public Event AddNodeGroupCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of MicrogridNodeGroup))
#End Region

#Region "Definitions for Removing NodeGroup"

    ''' <summary>
    ''' The node group removal set uses the same argument types as the node group add set.
    ''' </summary>
    Public Event RemovingNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNodeGroup))
    Public Event AfterRemovingNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNodeGroup))
    Public Event RemovedNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of MicrogridNodeGroup))
    Public Event RemoveNodeGroupCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of MicrogridNodeGroup))
#End Region

#Region "Definitions for Moving NodeGroup"

    ''' <summary>
    ''' Node group moves take MovingListItemEventArgs(Of MicrogridNodeGroup) for Moving and
    ''' AfterMoving.
    ''' </summary>
    Public Event MovingNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of MicrogridNodeGroup))
    Public Event AfterMovingNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of MicrogridNodeGroup))
    Public Event MovedNodeGroup As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of MicrogridNodeGroup))
    Public Event MoveNodeGroupCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of MicrogridNodeGroup))

#End Region

#Region "Definitions for Adding NecessitationDependency"

    ''' <summary>
    ''' NecessitationDependency events follow the node group naming pattern: the event names drop
    ''' the Microgrid prefix that the element type keeps.
    ''' </summary>
    Public Event AddingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNecessitationDependency))
    Public Event AfterAddingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNecessitationDependency))
    Public Event AddedNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of MicrogridNecessitationDependency))
    Public Event AddNecessitationDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of MicrogridNecessitationDependency))
#End Region

#Region "Definitions for Removing NecessitationDependency"

    ''' <summary>
    ''' The dependency removal events share argument types with the dependency add events in
    ''' matching positions.
    ''' </summary>
    Public Event RemovingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNecessitationDependency))
    Public Event AfterRemovingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridNecessitationDependency))
    Public Event RemovedNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of MicrogridNecessitationDependency))
    Public Event RemoveNecessitationDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of MicrogridNecessitationDependency))
#End Region

#Region "Definitions for Moving NecessitationDependency"

    ''' <summary>
    ''' Dependency moves complete the twelve declarations for MicrogridNecessitationDependency.
    ''' </summary>
    Public Event MovingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of MicrogridNecessitationDependency))
    Public Event AfterMovingNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of MicrogridNecessitationDependency))
    Public Event MovedNecessitationDependency As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of MicrogridNecessitationDependency))
    Public Event MoveNecessitationDependencyCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of MicrogridNecessitationDependency))

#End Region

#Region "Definitions for Adding DesignOption"

    ''' <summary>
    ''' The design option set is the last list collection here. It keeps the same add, remove and
    ''' move layout with MicrogridDesignOption as the element type.
    ''' </summary>
    Public Event AddingDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridDesignOption))
    Public Event AfterAddingDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridDesignOption))
    Public Event AddedDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of MicrogridDesignOption))
    Public Event AddDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of MicrogridDesignOption))
#End Region

#Region "Definitions for Removing DesignOption"

    ''' <summary>
    ''' The design option removal events mirror the design option add set in argument types.
    ''' </summary>
    Public Event RemovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridDesignOption))
    Public Event AfterRemovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingListEventArgs(Of MicrogridDesignOption))
    Public Event RemovedDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedListWithUndoEventArgs(Of MicrogridDesignOption))
    Public Event RemoveDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyListCanceledEventArgs(Of MicrogridDesignOption))
#End Region

#Region "Definitions for Moving DesignOption"

    ''' <summary>
    ''' The design option move set uses the item argument family like every other move set in the
    ''' class.
    ''' </summary>
    Public Event MovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of MicrogridDesignOption))
    Public Event AfterMovingDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovingListItemEventArgs(Of MicrogridDesignOption))
    Public Event MovedDesignOption As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MovedListItemWithUndoEventArgs(Of MicrogridDesignOption))
    Public Event MoveDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, MoveListItemCanceledEventArgs(Of MicrogridDesignOption))

#End Region

#Region "Definitions for Changing SpinningReserve"

    ''' <summary>
    ''' Value changes use a parallel set typed on the value itself. ModifyingValueEventArgs(Of
    ''' Double) matches _spinReserve, so changing that field's type means changing all four
    ''' declarations and every handler signature with it.
    ''' </summary>
    Public Event ChangingSpinningReserve As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' AfterChangingSpinningReserve shares the Changing event's argument type, so one handler can
    ''' be attached to both value-change stages.
    ''' </summary>
    Public Event AfterChangingSpinningReserve As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' Double admits NaN, infinities and negative values. Nothing in these argument types rules
    ''' them out, so any range rule must be checked where the value is set.
    ''' </summary>
    Public Event ChangedSpinningReserve As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' Value-change cancellation has its own argument type, ModifyValueCanceledEventArgs, separate
    ''' from the list family's cancel type.
    ''' </summary>
    Public Event ChangeSpinningReserveCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyValueCanceledEventArgs(Of Double))
#End Region

#Region "Definitions for Changing MinRunningFossilGenerators"

    ''' <summary>
    ''' This set is typed UInteger to match _minRunningFossilGens, so a handler cannot receive a
    ''' negative count through these arguments.
    ''' </summary>
    Public Event ChangingMinRunningFossilGenerators As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingValueEventArgs(Of UInteger))
    ''' <summary>
    ''' UInteger runs from 0 to 4294967295. With VB's default overflow checking, converting a
    ''' negative Integer with CUInt throws OverflowException before any value could reach these
    ''' events.
    ''' </summary>
    Public Event AfterChangingMinRunningFossilGenerators As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyingValueEventArgs(Of UInteger))
    ''' <summary>
    ''' The Changed event for this count carries ModifiedValueWithUndoEventArgs(Of UInteger),
    ''' matching the Double-typed pattern used for the spinning reserve.
    ''' </summary>
    Public Event ChangedMinRunningFossilGenerators As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifiedValueWithUndoEventArgs(Of UInteger))
    Public Event ChangeMinRunningFossilGeneratorsCanceled As Common.Events.UtilFuncs.EventHandler(Of Microgrid, ModifyValueCanceledEventArgs(Of UInteger))
#End Region

#Region "Definitions for Changing Site"

    ''' <summary>
    ''' These four events take ISiteEntity as the sender type, not Microgrid. An event that
    ''' Implements an interface event must use exactly that event's delegate type. Handlers that
    ''' need the Microgrid itself have to cast the sender.
    ''' </summary>
    Public Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
    ''' <summary>
    ''' Because Implements binds this public event to the interface event, handlers attached through
    ''' a Microgrid reference and through an ISiteEntity reference go into the same list.
    ''' </summary>
    Public Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
    ''' <summary>
    ''' ChangedSite takes ModifiedValueWithUndoEventArgs(Of Site), keeping the same four-stage shape
    ''' as the two value sets above.
    ''' </summary>
    Public Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
    Public Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled
#End Region

#End Region

#End Region

#Region "Events"

#Region "Part 1: Public and Friend definitions"

    ''' <summary>
    ''' This event uses its own delegate type rather than the two-argument handler above, so its
    ''' signature is fixed by that delegate and not by a sender and argument pair.
    ''' </summary>
    Public Event OnNetworkSimplified As OnNetworkSimplifiedEventHandler
#End Region
#End Region

#End Region


#Region "Class Properties"

    ''' <summary>
    ''' As a Const, the string is inlined at each use. Being Private, it can be read from any
    ''' partial part of Microgrid but from nowhere outside it. Its text is identical to the name
    ''' stem of the SpinningReserve events.
    ''' </summary>
    Private Const SPIN_RESERVE_TAG As String = "SpinningReserve"
    ''' <summary>
    ''' This tag text is shorter than the name MinRunningFossilGenerators used in the events, so
    ''' neither can be derived from the other.
    ''' </summary>
    Private Const MIN_FOSSIL_GEN_TAG As String = "MinRunningFossilGens"

    ''' <summary>
    ''' ReadOnly allows assignment only in the declaration or a constructor, so this reference stays
    ''' the same for the object's lifetime. The object it refers to can still change.
    ''' </summary>
    Private ReadOnly myCostConstraint As MDTModelCostConstraint

    ''' <summary>
    ''' The full name binds this field to Common.Tuples.Tuple and not to System.Tuple.
    ''' </summary>
    Private _lStatCache As Common.Tuples.Tuple(Of Double, Double, Double)
    ''' <summary>
    ''' Without an initializer, this list is Nothing until assigned, so code reading it must handle
    ''' Nothing. Typed as IList, it exposes mutating members to whoever holds the reference.
    ''' </summary>
    Private _allPthCacheWithOpts As IList(Of Path)
    ''' <summary>
    ''' Like the field above, this list starts as Nothing and accepts any IList(Of Path)
    ''' implementation. The two fields are independent, so assigning one leaves the other unchanged.
    ''' </summary>
    Private _defPthCache As IList(Of Path)
    ''' <summary>
    ''' The value type is written as Common.Collections.IReadOnlyList to pin it to that interface.
    ''' .NET Framework 4.8 also defines System.Collections.Generic.IReadOnlyList, which Imports
    ''' Common.Collections could otherwise collide with.
    ''' </summary>
    Private _assetPthCache As UIDDictionary(Of IUniquelyIdentified, Common.Collections.IReadOnlyList(Of Path))

#Region "Public and Friend Fields and Properties"
#End Region

#End Region

#Region "Old Application Synchronization Properties"
#End Region

#Region "Old Application mulitplexed calculation Results Helper definitions"

#End Region

#Region "ISiteEntity Implementation"

    ''' <summary>
    ''' The delegate type comes from ISiteEntity. Because of Implements, this declaration must keep
    ''' that exact type.
    ''' </summary>
    Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved
#End Region

End Class
