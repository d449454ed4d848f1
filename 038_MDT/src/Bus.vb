Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text.Json
Imports Common.Collections
Imports Common.DataManagement.EPRI
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Logging.Util
Imports Common.Reflection
Imports Common.Tuples
Imports Common.Util
Imports libjegafe_m_r_mt_dl.IO.EPRI
Imports MDT.Electrical
Imports MDT.ExtensionMethods


''' <summary>
''' A network bus.
''' </summary>
<TypeName("bus")>
Partial Public Class Bus
    Inherits Node

#Region "Event Declarations"

    ''' <summary>
    ''' Load section events come in three families of four: add, remove and move. Adding and
    ''' AfterAdding carry ModifyingListEventArgs, which hold no undo data. Only Added carries
    ''' the WithUndo arguments, and the canceled event has its own canceled argument type.
    ''' Handlers receive the sender already typed as Bus, so no cast is needed.
    ''' </summary>
    Public Event AddingLoadSection As EventHandler(Of Bus, ModifyingListEventArgs(Of ILoadSection))

    ''' <summary>
    ''' AfterAddingLoadSection takes the same argument type as AddingLoadSection, so one handler
    ''' with the signature (Bus, ModifyingListEventArgs(Of ILoadSection)) can be attached to both
    ''' events with AddHandler.
    ''' </summary>
    Public Event AfterAddingLoadSection As EventHandler(Of Bus, ModifyingListEventArgs(Of ILoadSection))

    ''' <summary>
    ''' The argument type here differs from the one used by the Adding pair, so a handler written
    ''' for AddingLoadSection will not bind to this event; it needs a handler of its own signature.
    ''' </summary>
    Public Event AddedLoadSection As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of ILoadSection))

    ''' <summary>
    ''' ModifyListCanceledEventArgs(Of ILoadSection) is also the argument type of
    ''' RemoveLoadSectionCanceled, so a single handler can watch both canceled outcomes.
    ''' </summary>
    Public Event AddLoadSectionCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of ILoadSection))

    ''' <summary>
    ''' Removing reuses the argument type of the adding pair, so one handler of that signature can
    ''' be attached to all four of Adding, AfterAdding, Removing and AfterRemoving. Such a handler
    ''' cannot tell from the argument type alone which of the four it is handling.
    ''' </summary>
    Public Event RemovingLoadSection As EventHandler(Of Bus, ModifyingListEventArgs(Of ILoadSection))

    Public Event AfterRemovingLoadSection As EventHandler(Of Bus, ModifyingListEventArgs(Of ILoadSection))

    ''' <summary>
    ''' RemovedLoadSection shares ModifiedListWithUndoEventArgs(Of ILoadSection) with
    ''' AddedLoadSection, so a handler shared between them cannot tell an add from a remove by
    ''' argument type alone.
    ''' </summary>
    Public Event RemovedLoadSection As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of ILoadSection))

    Public Event RemoveLoadSectionCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of ILoadSection))

    ''' <summary>
    ''' Move events use list-item argument types rather than the list argument types used by add
    ''' and remove. Again, only the Moved event carries undo arguments.
    ''' </summary>
    Public Event MovingLoadSection As EventHandler(Of Bus, MovingListItemEventArgs(Of ILoadSection))

    ''' <summary>
    ''' Because move events use a different argument type from add and remove, a move handler can be
    ''' shared only between MovingLoadSection and AfterMovingLoadSection, never with the add or
    ''' remove events.
    ''' </summary>
    Public Event AfterMovingLoadSection As EventHandler(Of Bus, MovingListItemEventArgs(Of ILoadSection))

    Public Event MovedLoadSection As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of ILoadSection))

    ''' <summary>
    ''' MoveListItemCanceledEventArgs is a different type from ModifyListCanceledEventArgs, so this
    ''' canceled event cannot share a handler with the add or remove canceled events.
    ''' </summary>
    Public Event MoveLoadSectionCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of ILoadSection))

    ''' <summary>
    ''' Every device type from here on repeats the same twelve events with the same argument
    ''' pattern, changing only the item type. Adding a new device type takes all twelve to keep
    ''' that pattern.
    ''' </summary>
    Public Event AddingDieselGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of DieselGenerator))

    ''' <summary>
    ''' The item type here is DieselGenerator rather than ILoadSection, so handlers for the
    ''' generator families bind only to their own family. A handler typed on one generator class
    ''' cannot be attached to another family's events.
    ''' </summary>
    Public Event AfterAddingDieselGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of DieselGenerator))

    Public Event AddedDieselGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of DieselGenerator))

    Public Event AddDieselGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of DieselGenerator))

    Public Event RemovingDieselGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of DieselGenerator))

    Public Event AfterRemovingDieselGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of DieselGenerator))

    Public Event RemovedDieselGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of DieselGenerator))

    Public Event RemoveDieselGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of DieselGenerator))

    Public Event MovingDieselGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of DieselGenerator))

    Public Event AfterMovingDieselGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of DieselGenerator))

    Public Event MovedDieselGenerator As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of DieselGenerator))

    Public Event MoveDieselGeneratorCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of DieselGenerator))

    ''' <summary>
    ''' Each device family has its own separate twelve events. A listener that follows every
    ''' generator on a bus must therefore attach to the events of each generator class one by one,
    ''' because subscribing to the diesel events does not subscribe it to these.
    ''' </summary>
    Public Event AddingNaturalGasGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of NaturalGasGenerator))

    Public Event AfterAddingNaturalGasGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of NaturalGasGenerator))

    Public Event AddedNaturalGasGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))

    Public Event AddNaturalGasGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of NaturalGasGenerator))

    Public Event RemovingNaturalGasGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of NaturalGasGenerator))

    Public Event AfterRemovingNaturalGasGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of NaturalGasGenerator))

    Public Event RemovedNaturalGasGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))

    Public Event RemoveNaturalGasGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of NaturalGasGenerator))

    Public Event MovingNaturalGasGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of NaturalGasGenerator))

    Public Event AfterMovingNaturalGasGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of NaturalGasGenerator))

    Public Event MovedNaturalGasGenerator As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of NaturalGasGenerator))

    Public Event MoveNaturalGasGeneratorCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of NaturalGasGenerator))

    Public Event AddingPropaneGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of PropaneGenerator))

    Public Event AfterAddingPropaneGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of PropaneGenerator))

    Public Event AddedPropaneGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of PropaneGenerator))

    Public Event AddPropaneGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of PropaneGenerator))

    Public Event RemovingPropaneGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of PropaneGenerator))

    Public Event AfterRemovingPropaneGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of PropaneGenerator))

    Public Event RemovedPropaneGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of PropaneGenerator))

    Public Event RemovePropaneGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of PropaneGenerator))

    Public Event MovingPropaneGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of PropaneGenerator))

    Public Event AfterMovingPropaneGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of PropaneGenerator))

    Public Event MovedPropaneGenerator As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of PropaneGenerator))

    Public Event MovePropaneGeneratorCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of PropaneGenerator))

    ''' <summary>
    ''' These events are declared with an explicit delegate type, so only Bus itself can raise them
    ''' with RaiseEvent. Outside code and classes derived from Bus can add and remove handlers but
    ''' cannot raise the events.
    ''' </summary>
    Public Event AddingWindGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of WindGenerator))

    Public Event AfterAddingWindGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of WindGenerator))

    Public Event AddedWindGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of WindGenerator))

    Public Event AddWindGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of WindGenerator))

    Public Event RemovingWindGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of WindGenerator))

    Public Event AfterRemovingWindGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of WindGenerator))

    Public Event RemovedWindGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of WindGenerator))

    Public Event RemoveWindGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of WindGenerator))

    Public Event MovingWindGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of WindGenerator))

    Public Event AfterMovingWindGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of WindGenerator))

    Public Event MovedWindGenerator As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of WindGenerator))

    Public Event MoveWindGeneratorCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of WindGenerator))

    ''' <summary>
    ''' The event is backed by a multicast delegate, so its handlers run synchronously on the thread
    ''' that raises it, in the order in which they were attached.
    ''' </summary>
    Public Event AddingHydroGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of HydroGenerator))

    Public Event AfterAddingHydroGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of HydroGenerator))

    Public Event AddedHydroGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of HydroGenerator))

    Public Event AddHydroGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of HydroGenerator))

    Public Event RemovingHydroGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of HydroGenerator))

    Public Event AfterRemovingHydroGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of HydroGenerator))

    Public Event RemovedHydroGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of HydroGenerator))

    Public Event RemoveHydroGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of HydroGenerator))

    Public Event MovingHydroGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of HydroGenerator))

    Public Event AfterMovingHydroGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of HydroGenerator))

    Public Event MovedHydroGenerator As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of HydroGenerator))

    Public Event MoveHydroGeneratorCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of HydroGenerator))

    ''' <summary>
    ''' If one handler throws, the remaining handlers in the invocation list are not called, and the
    ''' exception propagates to the RaiseEvent call.
    ''' </summary>
    Public Event AddingSolarGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of SolarGenerator))

    Public Event AfterAddingSolarGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of SolarGenerator))

    Public Event AddedSolarGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of SolarGenerator))

    Public Event AddSolarGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of SolarGenerator))

    Public Event RemovingSolarGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of SolarGenerator))

    Public Event AfterRemovingSolarGenerator As EventHandler(Of Bus, ModifyingListEventArgs(Of SolarGenerator))

    Public Event RemovedSolarGenerator As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of SolarGenerator))

    Public Event RemoveSolarGeneratorCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of SolarGenerator))

    Public Event MovingSolarGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of SolarGenerator))

    Public Event AfterMovingSolarGenerator As EventHandler(Of Bus, MovingListItemEventArgs(Of SolarGenerator))

    Public Event MovedSolarGenerator As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of SolarGenerator))

    Public Event MoveSolarGeneratorCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of SolarGenerator))

    ''' <summary>
    ''' In Visual Basic, RaiseEvent on an event with no attached handlers does nothing, so raising
    ''' any of these events needs no null check.
    ''' </summary>
    Public Event AddingBattery As EventHandler(Of Bus, ModifyingListEventArgs(Of Battery))

    Public Event AfterAddingBattery As EventHandler(Of Bus, ModifyingListEventArgs(Of Battery))

    Public Event AddedBattery As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of Battery))

    Public Event AddBatteryCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of Battery))

    Public Event RemovingBattery As EventHandler(Of Bus, ModifyingListEventArgs(Of Battery))

    Public Event AfterRemovingBattery As EventHandler(Of Bus, ModifyingListEventArgs(Of Battery))

    Public Event RemovedBattery As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of Battery))

    Public Event RemoveBatteryCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of Battery))

    Public Event MovingBattery As EventHandler(Of Bus, MovingListItemEventArgs(Of Battery))

    Public Event AfterMovingBattery As EventHandler(Of Bus, MovingListItemEventArgs(Of Battery))

    Public Event MovedBattery As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of Battery))

    Public Event MoveBatteryCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of Battery))

    ''' <summary>
    ''' These are instance events, so a listener attached to one bus hears only that bus's inverter
    ''' changes. To watch every bus in a network, a listener has to attach to each Bus object
    ''' separately.
    ''' </summary>
    Public Event AddingInverter As EventHandler(Of Bus, ModifyingListEventArgs(Of Inverter))

    Public Event AfterAddingInverter As EventHandler(Of Bus, ModifyingListEventArgs(Of Inverter))

    Public Event AddedInverter As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of Inverter))

    Public Event AddInverterCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of Inverter))

    Public Event RemovingInverter As EventHandler(Of Bus, ModifyingListEventArgs(Of Inverter))

    Public Event AfterRemovingInverter As EventHandler(Of Bus, ModifyingListEventArgs(Of Inverter))

    Public Event RemovedInverter As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of Inverter))

    Public Event RemoveInverterCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of Inverter))

    Public Event MovingInverter As EventHandler(Of Bus, MovingListItemEventArgs(Of Inverter))

    Public Event AfterMovingInverter As EventHandler(Of Bus, MovingListItemEventArgs(Of Inverter))

    Public Event MovedInverter As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of Inverter))

    Public Event MoveInverterCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of Inverter))

    ''' <summary>
    ''' This is the tenth and last list family: load sections plus nine device types, each with
    ''' twelve events. That makes 10 × 12 = 120 list events before the four priority events that
    ''' follow.
    ''' </summary>
    Public Event AddingUninterruptiblePowerSupply As EventHandler(Of Bus, ModifyingListEventArgs(Of UninterruptiblePowerSupply))

    Public Event AfterAddingUninterruptiblePowerSupply As EventHandler(Of Bus, ModifyingListEventArgs(Of UninterruptiblePowerSupply))

    Public Event AddedUninterruptiblePowerSupply As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply))

    Public Event AddUninterruptiblePowerSupplyCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of UninterruptiblePowerSupply))

    Public Event RemovingUninterruptiblePowerSupply As EventHandler(Of Bus, ModifyingListEventArgs(Of UninterruptiblePowerSupply))

    Public Event AfterRemovingUninterruptiblePowerSupply As EventHandler(Of Bus, ModifyingListEventArgs(Of UninterruptiblePowerSupply))

    Public Event RemovedUninterruptiblePowerSupply As EventHandler(Of Bus, ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply))

    Public Event RemoveUninterruptiblePowerSupplyCanceled As EventHandler(Of Bus, ModifyListCanceledEventArgs(Of UninterruptiblePowerSupply))

    Public Event MovingUninterruptiblePowerSupply As EventHandler(Of Bus, MovingListItemEventArgs(Of UninterruptiblePowerSupply))

    Public Event AfterMovingUninterruptiblePowerSupply As EventHandler(Of Bus, MovingListItemEventArgs(Of UninterruptiblePowerSupply))

    Public Event MovedUninterruptiblePowerSupply As EventHandler(Of Bus, MovedListItemWithUndoEventArgs(Of UninterruptiblePowerSupply))

    ''' <summary>
    ''' This is the last of the list events. Every canceled event in the class uses either
    ''' ModifyListCanceledEventArgs or MoveListItemCanceledEventArgs, except the priority one below.
    ''' </summary>
    Public Event MoveUninterruptiblePowerSupplyCanceled As EventHandler(Of Bus, MoveListItemCanceledEventArgs(Of UninterruptiblePowerSupply))

    ''' <summary>
    ''' Priority uses value-change argument types over Integer instead of list types. As with
    ''' the lists, only ChangedPriority carries undo arguments.
    ''' </summary>
    Public Event ChangingPriority As EventHandler(Of Bus, ModifyingValueEventArgs(Of Integer))

    ''' <summary>
    ''' AfterChangingPriority has the same argument type as ChangingPriority, so one handler of that
    ''' signature can serve both events.
    ''' </summary>
    Public Event AfterChangingPriority As EventHandler(Of Bus, ModifyingValueEventArgs(Of Integer))

    ''' <summary>
    ''' Under Option Strict On, a ChangedPriority handler that stores a value from these arguments
    ''' in a narrower type such as Short needs an explicit conversion. Widening to Long or Double
    ''' needs none.
    ''' </summary>
    Public Event ChangedPriority As EventHandler(Of Bus, ModifiedValueWithUndoEventArgs(Of Integer))

    ''' <summary>
    ''' ModifyValueCanceledEventArgs(Of Integer) matches none of the list canceled types, so no list
    ''' canceled handler can be reused for this event.
    ''' </summary>
    Public Event ChangePriorityCanceled As EventHandler(Of Bus, ModifyValueCanceledEventArgs(Of Integer))

#End Region 'Event Declarations

#Region "Fields"

    ''' <summary>
    ''' Private constants are fixed at compile time, so changing either text changes the key at
    ''' every place in this class that uses it.
    ''' </summary>
    Private Const PRIORITY_TAG As String = "Priority"
    ''' <summary>
    ''' Like PRIORITY_TAG, this key is Private, so only Bus's own members can use it, and classes
    ''' derived from Bus cannot read it. Two tags with the same text would be indistinguishable
    ''' wherever they are used as keys.
    ''' </summary>
    Private Const PUMP_IDS_TAG As String = "PumpIDs"

    ''' <summary>
    ''' An Integer field starts at zero, so a bus has priority 0 until something assigns it. The
    ''' priority events are typed on Integer to match this field.
    ''' </summary>
    Private _priority As Integer
    ''' <summary>
    ''' Fully qualified so it binds to the Common.Tuples type rather than any other Tuple in
    ''' scope. It is Nothing until first assigned, so any reader has to allow for an unfilled
    ''' cache.
    ''' </summary>
    Private _lStatCache As Common.Tuples.Tuple(Of Double, Double, Double)         'Status, Demand, Generation
    ''' <summary>
    ''' Keyed by Guid and typed as IEntity, so one view can hold entries drawn from all of the
    ''' differently typed lists above.
    ''' </summary>
    Private _allAssets As MultiKeyedCollectionView(Of Guid, IEntity)
    ''' <summary>
    ''' A Boolean field starts as False, so this flag stays off until some member of Bus sets it to
    ''' True.
    ''' </summary>
    Private _validateNames As Boolean
    ''' <summary>
    ''' This field starts at the default value of ResolveData: Nothing if ResolveData is a class, or
    ''' a zeroed instance if it is a structure. Readers must allow for it being unset until it is
    ''' first assigned.
    ''' </summary>
    Private _resDat As ResolveData

#End Region 'Fields

End Class 'Bus
