' Declares the events and private state of a microgrid design option, an entity that derives from
' MicrogridEntity and also acts as an IOptionalEntity and an IComplexOption. Each kind of content
' it holds (lines, bus design options, nodes, switches, transformers, diesel and propane tanks,
' thermal loads and node insertions) gets the same block of twelve events covering add, remove and
' move, each with its own pre-change, post-change and cancel argument types. Taboo realizations
' and the option's color instead get events that implement IComplexOption members. The fields hold
' two cached realization lists, a FixedPieces value, a suspension flag, the color and a spin lock,
' all private and open to every partial declaration of the class.
Option Explicit On
Option Strict On

Imports System.Drawing

Imports MDT.MicrogridDesignOption.Keys
Imports MDT.Microgrid

Imports Common

Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified.IdentifiedExtensions
Imports Common.Logging
Imports Common.Util
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Serialization.Xml

<TypeName("microgrid design option")>
Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity
    Implements IComplexOption

#Region "Events"

    ''' <summary>
    ''' The sender is typed as IComplexOption so this event can implement the interface event
    ''' directly. A handler attached through the class or through the interface joins the same
    ''' subscription list. Its InvalidateRealizationsEventArgs payload belongs to this event alone
    ''' and is not one of the list or value argument types used by the other events.
    ''' </summary>
    Public Event PreviousRealizationsInvalidated As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, InvalidateRealizationsEventArgs) _
        Implements IComplexOption.PreviousRealizationsInvalidated

#Region "Line Events"

    ''' <summary>
    ''' Every item block repeats this shape in the same order: adding, after-adding, added and
    ''' cancelled, then the same four stages for remove, then for move. The sender is typed as
    ''' MicrogridDesignOption, not IComplexOption, and none of these events has an Implements
    ''' clause, so they are reachable only through the concrete class. Because every argument type
    ''' is generic over the item type, Option Strict rejects a handler written for one item type
    ''' when it is attached to another block's event.
    ''' </summary>
    Public Event AddingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    ''' <summary>
    ''' AfterAddingLine uses ModifyingListEventArgs(Of Line), the same type as AddingLine, so one
    ''' handler method can serve both stages. Only the completed event changes to a different
    ''' argument type.
    ''' </summary>
    Public Event AfterAddingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    ''' <summary>
    ''' Of the four add-stage events, only this one's argument type, ModifiedListWithUndoEventArgs,
    ''' is named for undo.
    ''' </summary>
    Public Event AddedLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Line))

    ''' <summary>
    ''' The cancel stage has its own ModifyListCanceledEventArgs(Of Line), so a cancelled add can be
    ''' told apart from the other stages by its signature alone.
    ''' </summary>
    Public Event AddLineCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Line))

    ''' <summary>
    ''' Removal reuses exactly the four argument types of the add stages, so a handler with a
    ''' matching signature can be attached to both AddingLine and RemovingLine.
    ''' </summary>
    Public Event RemovingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    Public Event AfterRemovingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    Public Event RemovedLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Line))

    Public Event RemoveLineCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Line))

    ''' <summary>
    ''' Move events use a separate argument family, MovingListItemEventArgs and its relatives, so
    ''' handlers written for add or remove do not fit these signatures.
    ''' </summary>
    Public Event MovingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Line))

    Public Event AfterMovingLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Line))

    ''' <summary>
    ''' As with add and remove, only the completed move carries an argument type named for undo,
    ''' MovedListItemWithUndoEventArgs(Of Line).
    ''' </summary>
    Public Event MovedLine As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Line))

    Public Event MoveLineCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Line))

#End Region ' Line Events

#Region "Bus Design Option Events"

    ''' <summary>
    ''' This is the same twelve-event block with BusDesignOption as the item type. The sender is
    ''' still the owning MicrogridDesignOption, so a handler shared by several options can use its
    ''' first parameter to tell which option's list changed.
    ''' </summary>
    Public Event AddingBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event AfterAddingBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event AddedBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of BusDesignOption))

    Public Event AddBusDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of BusDesignOption))

    Public Event RemovingBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event AfterRemovingBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event RemovedBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of BusDesignOption))

    Public Event RemoveBusDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of BusDesignOption))

    Public Event MovingBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of BusDesignOption))

    Public Event AfterMovingBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of BusDesignOption))

    Public Event MovedBusDesignOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of BusDesignOption))

    Public Event MoveBusDesignOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of BusDesignOption))

#End Region ' Bus Design Option Events

#Region "Node Events"

    ''' <summary>
    ''' Node events follow the item-block shape. They are separate from the node insertion events
    ''' further down, whose item type is MicrogridDesignOptionNodeInsertion, so a handler typed for
    ''' Node does not fit those events.
    ''' </summary>
    Public Event AddingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event AfterAddingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event AddedNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Node))

    Public Event AddNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Node))

    Public Event RemovingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event AfterRemovingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event RemovedNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Node))

    Public Event RemoveNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Node))

    Public Event MovingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Node))

    Public Event AfterMovingNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Node))

    Public Event MovedNode As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Node))

    Public Event MoveNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Node))

#End Region ' Node Events

#Region "Switch Events"

    ''' <summary>
    ''' Switch items get the same twelve declarations. VB events cannot be generic, so each item
    ''' type needs its own full block written out in this shape.
    ''' </summary>
    Public Event AddingSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event AfterAddingSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event AddedSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Switch))

    Public Event AddSwitchCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Switch))

    Public Event RemovingSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event AfterRemovingSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event RemovedSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Switch))

    Public Event RemoveSwitchCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Switch))

    Public Event MovingSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Switch))

    Public Event AfterMovingSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Switch))

    Public Event MovedSwitch As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Switch))

    Public Event MoveSwitchCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Switch))

#End Region ' Switch Events

#Region "Transformer Events"

    ''' <summary>
    ''' In the transformer block, as in every block, Adding and AfterAdding share one delegate type,
    ''' and so do Removing and AfterRemoving, and Moving and AfterMoving.
    ''' </summary>
    Public Event AddingTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event AfterAddingTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event AddedTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Transformer))

    Public Event AddTransformerCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Transformer))

    Public Event RemovingTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event AfterRemovingTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event RemovedTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Transformer))

    Public Event RemoveTransformerCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Transformer))

    Public Event MovingTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Transformer))

    Public Event AfterMovingTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Transformer))

    Public Event MovedTransformer As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Transformer))

    Public Event MoveTransformerCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Transformer))

#End Region ' Transformer Events

#Region "DieselTank Events"

    ''' <summary>
    ''' DieselTank and PropaneTank are distinct item types, so each fuel has its own event block
    ''' rather than one shared set of tank events.
    ''' </summary>
    Public Event AddingDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event AfterAddingDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event AddedDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of DieselTank))

    Public Event AddDieselTankCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of DieselTank))

    Public Event RemovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event AfterRemovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event RemovedDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of DieselTank))

    Public Event RemoveDieselTankCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of DieselTank))

    Public Event MovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of DieselTank))

    Public Event AfterMovingDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of DieselTank))

    Public Event MovedDieselTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of DieselTank))

    Public Event MoveDieselTankCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of DieselTank))

#End Region ' DieselTank Events

#Region "Propane Events"

    ''' <summary>
    ''' The region label says only Propane, but every event in it is named for and typed on
    ''' PropaneTank, matching the diesel block above.
    ''' </summary>
    Public Event AddingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event AfterAddingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event AddedPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of PropaneTank))

    Public Event AddPropaneTankCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of PropaneTank))

    Public Event RemovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event AfterRemovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event RemovedPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of PropaneTank))

    Public Event RemovePropaneTankCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of PropaneTank))

    Public Event MovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of PropaneTank))

    Public Event AfterMovingPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of PropaneTank))

    Public Event MovedPropaneTank As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of PropaneTank))

    Public Event MovePropaneTankCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of PropaneTank))

#End Region ' Propane Events

#Region "ThermalLoad Events"

    ''' <summary>
    ''' These are twelve events for ThermalLoad items, in the same add, remove and move order as
    ''' every other item block.
    ''' </summary>
    Public Event AddingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event AfterAddingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event AddedThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of ThermalLoad))

    Public Event AddThermalLoadCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of ThermalLoad))

    Public Event RemovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event AfterRemovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event RemovedThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of ThermalLoad))

    Public Event RemoveThermalLoadCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of ThermalLoad))

    Public Event MovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of ThermalLoad))

    Public Event AfterMovingThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of ThermalLoad))

    Public Event MovedThermalLoad As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of ThermalLoad))

    Public Event MoveThermalLoadCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of ThermalLoad))

#End Region ' ThermalLoad Events

#Region "Insert Node Events"

    ''' <summary>
    ''' The event names here use NodeInsertion, while the item type is
    ''' MicrogridDesignOptionNodeInsertion. The argument types are generic over that type, so these
    ''' events are distinct in signature from the Node events.
    ''' </summary>
    Public Event AddingNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AfterAddingNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AddedNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AddNodeInsertionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event RemovingNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AfterRemovingNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event RemovedNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event RemoveNodeInsertionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event MovingNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AfterMovingNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event MovedNodeInsertion As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event MoveNodeInsertionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of MicrogridDesignOptionNodeInsertion))

#End Region ' Insert Node Events

#Region "Taboo Realization Events"

    ''' <summary>
    ''' Taboo realization events are the interface-backed counterpart of the item blocks. Each one
    ''' implements the matching IComplexOption event, its sender is IComplexOption, and its items
    ''' are plain Strings. Only add and remove stages are declared; there are no moving or moved
    ''' events, so these events expose no reordering of taboo entries.
    ''' </summary>
    Public Event AddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.AddingTabooRealization

    Public Event AfterAddingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.AfterAddingTabooRealization

    ''' <summary>
    ''' As in the item blocks, only the completed stages, added and removed, carry argument types
    ''' named for undo.
    ''' </summary>
    Public Event AddedTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) _
        Implements IComplexOption.AddedTabooRealization

    Public Event AddTabooRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) _
        Implements IComplexOption.AddTabooRealizationCanceled

    Public Event RemovingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.RemovingTabooRealization

    Public Event AfterRemovingTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.AfterRemovingTabooRealization

    Public Event RemovedTabooRealization As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) _
        Implements IComplexOption.RemovedTabooRealization

    Public Event RemoveTabooRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) _
        Implements IComplexOption.RemoveTabooRealizationCanceled

#End Region ' Taboo Realization Events

#Region "Color Events"

    ''' <summary>
    ''' Color changes use the value-change family of arguments (ModifyingValueEventArgs,
    ''' ModifiedValueWithUndoEventArgs and ModifyValueCanceledEventArgs) over System.Drawing.Color,
    ''' not the list types, because a single value is replaced rather than items being added or
    ''' removed.
    ''' </summary>
    Public Event ChangingColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Color)) _
        Implements IComplexOption.ChangingColor

    Public Event AfterChangingColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Color)) _
        Implements IComplexOption.AfterChangingColor

    ''' <summary>
    ''' ChangedColor is the only color event whose argument type is named for undo, mirroring the
    ''' completed stages of the list events.
    ''' </summary>
    Public Event ChangedColor As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifiedValueWithUndoEventArgs(Of Color)) _
        Implements IComplexOption.ChangedColor

    Public Event ChangeColorCanceled As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, ModifyValueCanceledEventArgs(Of Color)) _
        Implements IComplexOption.ChangeColorCanceled

#End Region ' Color Events

#End Region ' Events

#Region "Constants"

    ''' <summary>
    ''' Private constants are visible to every partial declaration of MicrogridDesignOption, so any
    ''' part of the class may rely on this exact text. Changing it changes every place that uses the
    ''' name.
    ''' </summary>
    Private Const TABOO_TAGS_TAG As String = "TabooTags"
    ''' <summary>
    ''' This tag name is paired with TABOO_TAGS_TAG and held to the same rule: the text must stay
    ''' identical wherever the class uses it.
    ''' </summary>
    Private Const COLOR_TAG As String = "Color"

#End Region ' Constants

#Region "Static Fields"

#End Region ' Static Fields

#Region "Fields"

    ''' <summary>
    ''' Both realization caches are typed as Common.Collections.IList, spelled out in full. As
    ''' reference-typed fields they hold Nothing until assigned, so code that reads them has to
    ''' allow for an unset cache.
    ''' </summary>
    Private _cachedReals As Common.Collections.IList(Of MicrogridDesignOptionRealization)
    ''' <summary>
    ''' This is a separate field from _cachedReals, so the two caches can be assigned independently.
    ''' Code that refreshes one without the other leaves them describing different states of the
    ''' option.
    ''' </summary>
    Private _cachedNonTabooReals As Common.Collections.IList(Of MicrogridDesignOptionRealization)

    Private _fixedPieces As FixedPieces
    ''' <summary>
    ''' The flag starts as False, so on a new instance taboo clearing is not suspended until some
    ''' code sets it.
    ''' </summary>
    Private _tabooClearSuspended As Boolean
    ''' <summary>
    ''' System.Drawing.Color is a structure, so until it is assigned this field holds Color.Empty,
    ''' the type's default value, and not any named color.
    ''' </summary>
    Private _color As Color
    ''' <summary>
    ''' SpinLock is a mutable structure, so this field must stay non-ReadOnly and be used in place.
    ''' A ReadOnly field or a copied local would enter and exit a copy, leaving the real lock
    ''' untouched. SpinLock is also not reentrant, so code that holds it must not call anything that
    ''' tries to enter it again on the same thread.
    ''' </summary>
    Private _enumLock As System.Threading.SpinLock

#End Region ' Fields

End Class ' MicrogridDesignOption
