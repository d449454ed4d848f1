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
    ''' This event is declared with the interface's own delegate type, because Implements
    ''' requires the signatures to match exactly. That is why the sender is typed IComplexOption
    ''' here, while the per-list events below pass MicrogridDesignOption. Handlers attached
    ''' through IComplexOption and through this class receive the same event.
    ''' </summary>
    Public Event PreviousRealizationsInvalidated As UtilFuncs.EventHandler(Of IComplexOption, InvalidateRealizationsEventArgs) _
        Implements IComplexOption.PreviousRealizationsInvalidated

#Region "Line Events"

    ''' <summary>
    ''' Each item list gets the same twelve events: Adding, AfterAdding, Added and AddCanceled,
    ''' then the same four stages for Remove and Move. The two before stages share
    ''' ModifyingListEventArgs, the completed stage carries the with-undo args and the canceled
    ''' stage has its own type. A handler therefore cannot be moved to another stage without
    ''' changing its parameter type.
    ''' </summary>
    Public Event AddingLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    Public Event AfterAddingLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    Public Event AddedLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Line))

    Public Event AddLineCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Line))

    Public Event RemovingLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    Public Event AfterRemovingLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Line))

    Public Event RemovedLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Line))

    Public Event RemoveLineCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Line))

    ''' <summary>
    ''' Move stages use the moving-item argument types rather than the add and remove ones. A
    ''' handler written for adding or removing cannot be attached here unchanged.
    ''' </summary>
    Public Event MovingLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Line))

    Public Event AfterMovingLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Line))

    Public Event MovedLine As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Line))

    Public Event MoveLineCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Line))

#End Region ' Line Events

#Region "Bus Design Option Events"

    ''' <summary>
    ''' These events are typed on BusDesignOption, but the field holding bus options is a
    ''' BusOptionMap, not one of the keyed binding lists. Do not assume it behaves like the
    ''' other lists.
    ''' </summary>
    Public Event AddingBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event AfterAddingBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event AddedBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of BusDesignOption))

    Public Event AddBusDesignOptionCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of BusDesignOption))

    Public Event RemovingBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event AfterRemovingBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of BusDesignOption))

    Public Event RemovedBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of BusDesignOption))

    Public Event RemoveBusDesignOptionCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of BusDesignOption))

    Public Event MovingBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of BusDesignOption))

    Public Event AfterMovingBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of BusDesignOption))

    Public Event MovedBusDesignOption As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of BusDesignOption))

    Public Event MoveBusDesignOptionCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of BusDesignOption))

#End Region ' Bus Design Option Events

#Region "Node Events"

    Public Event AddingNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event AfterAddingNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event AddedNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Node))

    Public Event AddNodeCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Node))

    Public Event RemovingNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event AfterRemovingNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Node))

    Public Event RemovedNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Node))

    Public Event RemoveNodeCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Node))

    Public Event MovingNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Node))

    Public Event AfterMovingNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Node))

    Public Event MovedNode As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Node))

    Public Event MoveNodeCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Node))

#End Region ' Node Events

#Region "Switch Events"

    Public Event AddingSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event AfterAddingSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event AddedSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Switch))

    Public Event AddSwitchCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Switch))

    Public Event RemovingSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event AfterRemovingSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Switch))

    Public Event RemovedSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Switch))

    Public Event RemoveSwitchCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Switch))

    Public Event MovingSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Switch))

    Public Event AfterMovingSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Switch))

    Public Event MovedSwitch As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Switch))

    Public Event MoveSwitchCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Switch))

#End Region ' Switch Events

#Region "Transformer Events"

    Public Event AddingTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event AfterAddingTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event AddedTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Transformer))

    Public Event AddTransformerCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Transformer))

    Public Event RemovingTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event AfterRemovingTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of Transformer))

    Public Event RemovedTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of Transformer))

    Public Event RemoveTransformerCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of Transformer))

    Public Event MovingTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Transformer))

    Public Event AfterMovingTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of Transformer))

    Public Event MovedTransformer As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of Transformer))

    Public Event MoveTransformerCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of Transformer))

#End Region ' Transformer Events

#Region "DieselTank Events"

    Public Event AddingDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event AfterAddingDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event AddedDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of DieselTank))

    Public Event AddDieselTankCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of DieselTank))

    Public Event RemovingDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event AfterRemovingDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of DieselTank))

    Public Event RemovedDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of DieselTank))

    Public Event RemoveDieselTankCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of DieselTank))

    Public Event MovingDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of DieselTank))

    Public Event AfterMovingDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of DieselTank))

    Public Event MovedDieselTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of DieselTank))

    Public Event MoveDieselTankCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of DieselTank))

#End Region ' DieselTank Events

#Region "Propane Events"

    ''' <summary>
    ''' The region is labelled Propane, but the element type is PropaneTank, matching
    ''' myPropaneTanks.
    ''' </summary>
    Public Event AddingPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event AfterAddingPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event AddedPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of PropaneTank))

    Public Event AddPropaneTankCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of PropaneTank))

    Public Event RemovingPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event AfterRemovingPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of PropaneTank))

    Public Event RemovedPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of PropaneTank))

    Public Event RemovePropaneTankCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of PropaneTank))

    Public Event MovingPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of PropaneTank))

    Public Event AfterMovingPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of PropaneTank))

    Public Event MovedPropaneTank As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of PropaneTank))

    Public Event MovePropaneTankCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of PropaneTank))

#End Region ' Propane Events

#Region "ThermalLoad Events"

    Public Event AddingThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event AfterAddingThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event AddedThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of ThermalLoad))

    Public Event AddThermalLoadCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of ThermalLoad))

    Public Event RemovingThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event AfterRemovingThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of ThermalLoad))

    Public Event RemovedThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of ThermalLoad))

    Public Event RemoveThermalLoadCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of ThermalLoad))

    Public Event MovingThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of ThermalLoad))

    Public Event AfterMovingThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of ThermalLoad))

    Public Event MovedThermalLoad As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of ThermalLoad))

    Public Event MoveThermalLoadCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of ThermalLoad))

#End Region ' ThermalLoad Events

#Region "Insert Node Events"

    ''' <summary>
    ''' The element type is MicrogridDesignOptionNodeInsertion, matching myInsertions. Handlers
    ''' must use that type, not Node.
    ''' </summary>
    Public Event AddingNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AfterAddingNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AddedNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AddNodeInsertionCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event RemovingNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AfterRemovingNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyingListEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event RemovedNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event RemoveNodeInsertionCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, ModifyListCanceledEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event MovingNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event AfterMovingNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovingListItemEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event MovedNodeInsertion As UtilFuncs.EventHandler(Of MicrogridDesignOption, MovedListItemWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))

    Public Event MoveNodeInsertionCanceled As UtilFuncs.EventHandler(Of MicrogridDesignOption, MoveListItemCanceledEventArgs(Of MicrogridDesignOptionNodeInsertion))

#End Region ' Insert Node Events

#Region "Taboo Realization Events"

    ''' <summary>
    ''' Taboo realizations are plain strings and only have add and remove stages; no move events
    ''' are declared for them. Each Implements clause binds to the interface member by name, so
    ''' renaming a member of IComplexOption means editing the matching clause here.
    ''' </summary>
    Public Event AddingTabooRealization As UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.AddingTabooRealization

    Public Event AfterAddingTabooRealization As UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.AfterAddingTabooRealization

    Public Event AddedTabooRealization As UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) _
        Implements IComplexOption.AddedTabooRealization

    Public Event AddTabooRealizationCanceled As UtilFuncs.EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) _
        Implements IComplexOption.AddTabooRealizationCanceled

    Public Event RemovingTabooRealization As UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.RemovingTabooRealization

    Public Event AfterRemovingTabooRealization As UtilFuncs.EventHandler(Of IComplexOption, ModifyingListEventArgs(Of String)) _
        Implements IComplexOption.AfterRemovingTabooRealization

    Public Event RemovedTabooRealization As UtilFuncs.EventHandler(Of IComplexOption, ModifiedListWithUndoEventArgs(Of String)) _
        Implements IComplexOption.RemovedTabooRealization

    Public Event RemoveTabooRealizationCanceled As UtilFuncs.EventHandler(Of IComplexOption, ModifyListCanceledEventArgs(Of String)) _
        Implements IComplexOption.RemoveTabooRealizationCanceled

#End Region ' Taboo Realization Events

#Region "Color Events"

    ''' <summary>
    ''' Colour changes use value arguments rather than list arguments, since a single Color is
    ''' replaced instead of an item being inserted. Like the taboo events, the sender is typed
    ''' IComplexOption to satisfy the interface.
    ''' </summary>
    Public Event ChangingColor As UtilFuncs.EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Color)) _
        Implements IComplexOption.ChangingColor

    Public Event AfterChangingColor As UtilFuncs.EventHandler(Of IComplexOption, ModifyingValueEventArgs(Of Color)) _
        Implements IComplexOption.AfterChangingColor

    Public Event ChangedColor As UtilFuncs.EventHandler(Of IComplexOption, ModifiedValueWithUndoEventArgs(Of Color)) _
        Implements IComplexOption.ChangedColor

    Public Event ChangeColorCanceled As UtilFuncs.EventHandler(Of IComplexOption, ModifyValueCanceledEventArgs(Of Color)) _
        Implements IComplexOption.ChangeColorCanceled

#End Region ' Color Events

#End Region ' Events

#Region "Constants"

    ''' <summary>
    ''' These tag strings are kept as private constants so every use in the class reads the same
    ''' text. Changing a value changes the tag under which that data is looked up.
    ''' </summary>
    Private Const TABOO_TAGS_TAG As String = "TabooTags"
    Private Const COLOR_TAG As String = "Color"

#End Region ' Constants

#Region "Static Fields"

#End Region ' Static Fields

#Region "Fields"

    ''' <summary>
    ''' These are two separate cached lists. They keep whatever was last stored in them until
    ''' code assigns them again, so a change to any item list or to the taboo list can leave
    ''' either one stale.
    ''' </summary>
    Private _cachedReals As Common.Collections.IList(Of MicrogridDesignOptionRealization)
    Private _cachedNonTabooReals As Common.Collections.IList(Of MicrogridDesignOptionRealization)

    Private _fixedPieces As FixedPieces
    ''' <summary>
    ''' This flag starts as False because Visual Basic initializes Boolean fields that way, so
    ''' clearing is not suspended until something sets it.
    ''' </summary>
    Private _tabooClearSuspended As Boolean
    ''' <summary>
    ''' Until it is assigned, this holds the default Color, which is Color.Empty. Color.Empty
    ''' reports IsEmpty and compares unequal to Color.Black, even though both have zero red,
    ''' green and blue.
    ''' </summary>
    Private _color As Color
    ''' <summary>
    ''' SpinLock is a mutable structure, so this field must stay non-ReadOnly and must never be
    ''' copied into a local. Otherwise Enter and Exit would act on a copy and lock nothing.
    ''' SpinLock is also not reentrant: taking it again on the thread that already holds it does
    ''' not nest.
    ''' </summary>
    Private _enumLock As System.Threading.SpinLock

#End Region ' Fields

End Class ' MicrogridDesignOption
