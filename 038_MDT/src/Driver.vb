' Declares the Driver entity's change notifications and the state it keeps. There are single-value
' change events for the site, the solvers and the settings objects, list events for solver run
' records and result viewers, and, for most specification kinds, a set of events around adding,
' removing and moving entries. Pre-change events carry ModifyingListEventArgs or
' MovingListItemEventArgs, completed changes carry the undo-capable payloads, and canceled changes
' carry their own cancel payload, so a handler's argument type shows which stage it serves. The
' fields hold a shared Driver instance and log manager, the last serialized setting values, and
' one table adapter per table of the specification data set. With Option Strict On and Option
' Infer Off, every local and every narrowing conversion in this code must be typed and converted
' explicitly.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Collections
Imports Common.Data
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Units
Imports Common.Util
Imports MDT.Tiers
Imports System.ComponentModel
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Xml.Serialization
Imports MDT.CopyTool


''' <inheritdoc />
<[Common].Util.TypeNameAttribute("driver")>
Partial Public NotInheritable Class Driver
    Inherits Entity

    ' Modification events
    '''<summary>
    '''Subscribe to this event to perform some action after every <see cref="Site"/> is set.
    '''</summary>
    Public Event ChangedSite As EventHandler(Of Driver, ModifiedValueEventArgs(Of Site))

    ''' <summary>
    ''' This Event will be triggered when a new solver is set.
    ''' </summary>
    Public Event ChangedSolver As EventHandler(Of Driver, ModifiedValueEventArgs(Of DRANONO.SolverInterface))

    'Parameter Study
    ''' <summary>
    ''' This Event will be triggered when a new solver is set.
    ''' </summary>
    Public Event ChangedMSCSolver As EventHandler(Of Driver, ModifiedValueEventArgs(Of MicrogridSizingSolver))


    ''' <summary>
    ''' This Event will be triggered when a new solver is set.
    ''' </summary>
    Public Event ChangedParameterStudySolver As EventHandler(Of Driver, ModifiedValueEventArgs(Of DRANONO.SolverInterface))

    ''' <inheritdoc cref="PRMSettings"/>
    Public Event ChangedPRMSettings As EventHandler(Of Driver, ModifiedValueEventArgs(Of PRMSettings))

    ''' <inheritdoc cref="WNTRSettings"/>
    Public Event ChangedWNTRSettings As EventHandler(Of Driver, ModifiedValueEventArgs(Of WNTRSettings))

    ''' <inheritdoc cref="MicrogridSizingCapability"/>
    Public Event ChangedMSC As EventHandler(Of Driver, ModifiedValueEventArgs(Of MicrogridSizingCapability))

    ''' <inheritdoc cref="ParameterStudyConfig"/>
    Public Event ChangedParameterStudyConfig As EventHandler(Of Driver, ModifiedValueEventArgs(Of ParameterStudyConfig))

#Region "Solver Run Information"
    ''<summary>
    ''Subscribe to this event to perform some action after every <see cref="SolverRunInfo"/> is added.
    ''</summary>
    Public Event AddedRunInfo As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of SolverRunInfo))

    ''<summary>
    ''Subscribe to this event to perform some action after every <see cref="SolverRunInfo"/> is removed.
    ''</summary>
    Public Event RemovedRunInfo As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of SolverRunInfo))
#End Region

#Region "Result Viewer Manager"
    ''<summary>
    ''Subscribe to this event to perform some action after every <see cref="ResultViewManager"/> is added.
    ''</summary>
    Public Event AddedResultViewer As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of ResultViewManager))

    ''<summary>
    ''Subscribe to this event to perform some action after every <see cref="ResultViewManager"/> is removed.
    ''</summary>
    Public Event RemovedResultViewer As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of ResultViewManager))
#End Region

#Region "Auxiliary Items"
#Region "Load Tier"
    ''<summary>
    ''Subscribe to this event to perform some action before a <see cref="LoadTier"/> is added.
    ''</summary>
    Public Event AddingLoadTier As EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    ''' <summary>
    ''' AfterAddingLoadTier uses the same ModifyingListEventArgs payload as AddingLoadTier, so one
    ''' handler method with that signature can be attached to both pre-add stages without an
    ''' adapter.
    ''' </summary>
    Public Event AfterAddingLoadTier As EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    ''' <summary>
    ''' Of the four add events for load tiers, this is the only one whose payload is
    ''' ModifiedListWithUndoEventArgs, the same argument type used by the run-info and result-viewer
    ''' list events above.
    ''' </summary>
    Public Event AddedLoadTier As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LoadTier))
    ''' <summary>
    ''' The cancel notification carries ModifyListCanceledEventArgs, a different type from both the
    ''' pre-add payload and the undo-capable completed payload, so a cancel handler needs its own
    ''' signature.
    ''' </summary>
    Public Event AddLoadTierCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LoadTier))
    ''' <summary>
    ''' The remove stage repeats the add stage's shape and payload types: two ModifyingListEventArgs
    ''' events, one undo-capable completed event, and one cancel event.
    ''' </summary>
    Public Event RemovingLoadTier As EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    Public Event AfterRemovingLoadTier As EventHandler(Of Driver, ModifyingListEventArgs(Of LoadTier))
    ''' <summary>
    ''' Completed removals carry ModifiedListWithUndoEventArgs, the same type as completed
    ''' additions, so one handler can serve both when it does not need to tell add from remove by
    ''' event.
    ''' </summary>
    Public Event RemovedLoadTier As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LoadTier))
    Public Event RemoveLoadTierCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LoadTier))
    ''' <summary>
    ''' Moves use MovingListItemEventArgs rather than the list-modification payloads, so a move
    ''' handler needs these argument types instead of the ones used by add and remove handlers.
    ''' </summary>
    Public Event MovingLoadTier As EventHandler(Of Driver, MovingListItemEventArgs(Of LoadTier))
    Public Event AfterMovingLoadTier As EventHandler(Of Driver, MovingListItemEventArgs(Of LoadTier))
    ''' <summary>
    ''' The completed move is the only move-stage event with the undo-capable
    ''' MovedListItemWithUndoEventArgs payload; the two pre-move events share
    ''' MovingListItemEventArgs.
    ''' </summary>
    Public Event MovedLoadTier As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of LoadTier))
    ''' <summary>
    ''' Move cancellation carries MoveListItemCanceledEventArgs, which keeps it separate from the
    ''' add and remove cancel events typed with ModifyListCanceledEventArgs.
    ''' </summary>
    Public Event MoveLoadTierCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of LoadTier))
#End Region

#Region "Line Spec"
    ''' <summary>
    ''' Line specifications get the same twelve-event add, remove and move set as load tiers, typed
    ''' to LineSpec. Each specification kind has its own set, so a subscriber that follows every
    ''' kind must attach to each set separately.
    ''' </summary>
    Public Event AddingLineSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event AfterAddingLineSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    ''' <summary>
    ''' Handlers here receive ModifiedListWithUndoEventArgs(Of LineSpec); because the generic
    ''' argument differs per kind, a handler written for LineSpec does not match the corresponding
    ''' event of another specification type.
    ''' </summary>
    Public Event AddedLineSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LineSpec))
    Public Event AddLineSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LineSpec))
    Public Event RemovingLineSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event AfterRemovingLineSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of LineSpec))
    Public Event RemovedLineSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of LineSpec))
    Public Event RemoveLineSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of LineSpec))
    Public Event MovingLineSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of LineSpec))
    Public Event AfterMovingLineSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of LineSpec))
    ''' <summary>
    ''' Completed line-spec moves arrive as MovedListItemWithUndoEventArgs(Of LineSpec), matching
    ''' the move payload pattern of every other full event set in this class.
    ''' </summary>
    Public Event MovedLineSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of LineSpec))
    Public Event MoveLineSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of LineSpec))
#End Region

#Region "Switch Spec"
    ''' <summary>
    ''' Switch specifications follow the same twelve-event pattern, typed to SwitchSpec.
    ''' </summary>
    Public Event AddingSwitchSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterAddingSwitchSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AddedSwitchSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of SwitchSpec))
    Public Event AddSwitchSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of SwitchSpec))
    Public Event RemovingSwitchSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterRemovingSwitchSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SwitchSpec))
    Public Event RemovedSwitchSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of SwitchSpec))
    Public Event RemoveSwitchSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of SwitchSpec))
    Public Event MovingSwitchSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of SwitchSpec))
    Public Event AfterMovingSwitchSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of SwitchSpec))
    Public Event MovedSwitchSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of SwitchSpec))
    Public Event MoveSwitchSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of SwitchSpec))
#End Region

#End Region


#Region "Generator"

#Region "DGen Spec"
    ''<summary>
    ''Subscribe to this event to perform some action before a <see cref="DieselGeneratorSpec"/> is added.
    ''</summary>
    Public Event AddingDieselGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' The diesel generator pre-add pair shares ModifyingListEventArgs(Of DieselGeneratorSpec), the
    ''' same arrangement as the load-tier set.
    ''' </summary>
    Public Event AfterAddingDieselGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselGeneratorSpec))

    ''<summary>
    ''Subscribe to this event to perform some action after a <see cref="DieselGeneratorSpec"/> is added.
    ''</summary>
    Public Event AddedDieselGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' The add cancel event for diesel generator specs uses ModifyListCanceledEventArgs, as every
    ''' add cancel event in this class does.
    ''' </summary>
    Public Event AddDieselGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of DieselGeneratorSpec))

    ''<summary>
    ''Subscribe to this event to perform some action before a <see cref="DieselGeneratorSpec"/> is removed.
    ''</summary>
    Public Event RemovingDieselGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' The second pre-remove event shares the Removing event's payload type, so the two remove
    ''' stages differ only by name.
    ''' </summary>
    Public Event AfterRemovingDieselGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselGeneratorSpec))

    ''<summary>
    ''Subscribe to this event to perform some action after a <see cref="DieselGeneratorSpec"/> is removed.
    ''</summary>
    Public Event RemovedDieselGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' From here to the end of the region, the diesel generator set completes the twelve-event
    ''' shape with the remove cancel event and the four move-stage events.
    ''' </summary>
    Public Event RemoveDieselGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of DieselGeneratorSpec))
    Public Event MovingDieselGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of DieselGeneratorSpec))
    Public Event AfterMovingDieselGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' The undo-capable move payload for diesel generator specs, typed
    ''' MovedListItemWithUndoEventArgs(Of DieselGeneratorSpec).
    ''' </summary>
    Public Event MovedDieselGeneratorSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of DieselGeneratorSpec))
    Public Event MoveDieselGeneratorSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of DieselGeneratorSpec))

#End Region

#Region "DTank Spec"
    ''' <summary>
    ''' Diesel tank specifications have a full twelve-event set declared in the generator region,
    ''' typed to DieselTankSpec.
    ''' </summary>
    Public Event AddingDieselTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AfterAddingDieselTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AddedDieselTankSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
    Public Event AddDieselTankSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of DieselTankSpec))
    Public Event RemovingDieselTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AfterRemovingDieselTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event RemovedDieselTankSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
    Public Event RemoveDieselTankSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of DieselTankSpec))
    Public Event MovingDieselTankSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of DieselTankSpec))
    Public Event AfterMovingDieselTankSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of DieselTankSpec))
    Public Event MovedDieselTankSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of DieselTankSpec))
    Public Event MoveDieselTankSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of DieselTankSpec))
#End Region

#Region "PTank Spec"
    ''' <summary>
    ''' Propane tank specifications follow the same twelve-event pattern, typed to PropaneTankSpec.
    ''' </summary>
    Public Event AddingPropaneTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AfterAddingPropaneTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AddedPropaneTankSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
    Public Event AddPropaneTankSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of PropaneTankSpec))
    Public Event RemovingPropaneTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AfterRemovingPropaneTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event RemovedPropaneTankSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
    Public Event RemovePropaneTankSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of PropaneTankSpec))
    Public Event MovingPropaneTankSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of PropaneTankSpec))
    Public Event AfterMovingPropaneTankSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of PropaneTankSpec))
    Public Event MovedPropaneTankSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of PropaneTankSpec))
    Public Event MovePropaneTankSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of PropaneTankSpec))
#End Region

#Region "NGGen Spec"
    ''' <summary>
    ''' Natural gas generator specifications follow the same twelve-event pattern, typed to
    ''' NaturalGasGeneratorSpec.
    ''' </summary>
    Public Event AddingNaturalGasGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterAddingNaturalGasGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AddedNaturalGasGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AddNaturalGasGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovingNaturalGasGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterRemovingNaturalGasGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovedNaturalGasGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemoveNaturalGasGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
    Public Event MovingNaturalGasGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterMovingNaturalGasGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of NaturalGasGeneratorSpec))
    Public Event MovedNaturalGasGeneratorSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event MoveNaturalGasGeneratorSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of NaturalGasGeneratorSpec))
#End Region

#Region "PGen Spec"
    ''' <summary>
    ''' Propane generator specifications follow the same twelve-event pattern, typed to
    ''' PropaneGeneratorSpec.
    ''' </summary>
    Public Event AddingPropaneGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event AfterAddingPropaneGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event AddedPropaneGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
    Public Event AddPropaneGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))
    Public Event RemovingPropaneGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event AfterRemovingPropaneGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event RemovedPropaneGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
    Public Event RemovePropaneGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))
    Public Event MovingPropaneGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of PropaneGeneratorSpec))
    Public Event AfterMovingPropaneGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of PropaneGeneratorSpec))
    Public Event MovedPropaneGeneratorSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of PropaneGeneratorSpec))
    Public Event MovePropaneGeneratorSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of PropaneGeneratorSpec))
#End Region

#Region "WGen Spec"
    ''' <summary>
    ''' Wind generator specifications follow the same twelve-event pattern, typed to
    ''' WindGeneratorSpec.
    ''' </summary>
    Public Event AddingWindGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AfterAddingWindGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AddedWindGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
    Public Event AddWindGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WindGeneratorSpec))
    Public Event RemovingWindGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AfterRemovingWindGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event RemovedWindGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
    Public Event RemoveWindGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WindGeneratorSpec))
    Public Event MovingWindGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WindGeneratorSpec))
    Public Event AfterMovingWindGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WindGeneratorSpec))
    Public Event MovedWindGeneratorSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of WindGeneratorSpec))
    Public Event MoveWindGeneratorSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of WindGeneratorSpec))
#End Region

#Region "HGen Spec"
    ''' <summary>
    ''' Hydro generator specifications follow the same twelve-event pattern, typed to
    ''' HydroGeneratorSpec.
    ''' </summary>
    Public Event AddingHydroGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AfterAddingHydroGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AddedHydroGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
    Public Event AddHydroGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of HydroGeneratorSpec))
    Public Event RemovingHydroGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AfterRemovingHydroGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event RemovedHydroGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
    Public Event RemoveHydroGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of HydroGeneratorSpec))
    Public Event MovingHydroGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of HydroGeneratorSpec))
    Public Event AfterMovingHydroGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of HydroGeneratorSpec))
    Public Event MovedHydroGeneratorSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of HydroGeneratorSpec))
    Public Event MoveHydroGeneratorSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of HydroGeneratorSpec))
#End Region

#Region "SGen Spec"
    ''' <summary>
    ''' Solar generator specifications follow the same twelve-event pattern, typed to
    ''' SolarGeneratorSpec; this is the last set in the generator region.
    ''' </summary>
    Public Event AddingSolarGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AfterAddingSolarGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AddedSolarGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
    Public Event AddSolarGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of SolarGeneratorSpec))
    Public Event RemovingSolarGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AfterRemovingSolarGeneratorSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event RemovedSolarGeneratorSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
    Public Event RemoveSolarGeneratorSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of SolarGeneratorSpec))
    Public Event MovingSolarGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of SolarGeneratorSpec))
    Public Event AfterMovingSolarGeneratorSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of SolarGeneratorSpec))
    Public Event MovedSolarGeneratorSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of SolarGeneratorSpec))
    Public Event MoveSolarGeneratorSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of SolarGeneratorSpec))
#End Region

#End Region

#Region "Battery"
#Region "Battery Spec"
    ''<summary>
    ''Subscribe to this event to perform some action before a <see cref="BatterySpec"/> is added.
    ''</summary>
    Public Event AddingBatterySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of BatterySpec))
    ''' <summary>
    ''' The second pre-add battery event has the same ModifyingListEventArgs(Of BatterySpec) payload
    ''' as AddingBatterySpecification.
    ''' </summary>
    Public Event AfterAddingBatterySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of BatterySpec))

    ''<summary>
    ''Subscribe to this event to perform some action after a <see cref="BatterySpec"/> is added.
    ''</summary>
    Public Event AddedBatterySpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of BatterySpec))
    ''' <summary>
    ''' The battery add cancel event carries ModifyListCanceledEventArgs(Of BatterySpec).
    ''' </summary>
    Public Event AddBatterySpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of BatterySpec))

    ''<summary>
    ''Subscribe to this event to perform some action before a <see cref="BatterySpec"/> is removed.
    ''</summary>
    Public Event RemovingBatterySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of BatterySpec))
    ''' <summary>
    ''' The second pre-remove battery event shares the Removing event's payload type.
    ''' </summary>
    Public Event AfterRemovingBatterySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of BatterySpec))

    ''<summary>
    ''Subscribe to this event to perform some action after a <see cref="BatterySpec"/> is removed.
    ''</summary>
    Public Event RemovedBatterySpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of BatterySpec))
    ''' <summary>
    ''' This line and the four that follow complete the battery set: the remove cancel event and the
    ''' four move-stage events with the move-specific payload types.
    ''' </summary>
    Public Event RemoveBatterySpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of BatterySpec))
    Public Event MovingBatterySpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of BatterySpec))
    Public Event AfterMovingBatterySpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of BatterySpec))
    Public Event MovedBatterySpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of BatterySpec))
    Public Event MoveBatterySpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of BatterySpec))
#End Region
#End Region

#Region "Acc"

#Region "Inverter Spec"
    ''<summary>
    ''Subscribe to this event to perform some action before a <see cref="InverterSpec"/> is added.
    ''</summary>
    Public Event AddingInverterSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of InverterSpec))
    ''' <summary>
    ''' The second pre-add inverter event has the same payload type as AddingInverterSpecification.
    ''' </summary>
    Public Event AfterAddingInverterSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of InverterSpec))

    ''<summary>
    ''Subscribe to this event to perform some action after a <see cref="InverterSpec"/> is added.
    ''</summary>
    Public Event AddedInverterSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of InverterSpec))
    ''' <summary>
    ''' The inverter add cancel event carries ModifyListCanceledEventArgs(Of InverterSpec).
    ''' </summary>
    Public Event AddInverterSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of InverterSpec))

    ''<summary>
    ''Subscribe to this event to perform some action before a <see cref="InverterSpec"/> is removed.
    ''</summary>
    Public Event RemovingInverterSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of InverterSpec))
    ''' <summary>
    ''' The second pre-remove inverter event shares the Removing event's payload type.
    ''' </summary>
    Public Event AfterRemovingInverterSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of InverterSpec))

    ''<summary>
    ''Subscribe to this event to perform some action after a <see cref="InverterSpec"/> is removed.
    ''</summary>
    Public Event RemovedInverterSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of InverterSpec))
    ''' <summary>
    ''' This line and the four that follow complete the inverter set: the remove cancel event and
    ''' the move-stage events.
    ''' </summary>
    Public Event RemoveInverterSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of InverterSpec))
    Public Event MovingInverterSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of InverterSpec))
    Public Event AfterMovingInverterSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of InverterSpec))
    Public Event MovedInverterSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of InverterSpec))
    Public Event MoveInverterSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of InverterSpec))

#End Region

#Region "UPS Spec"
    ''' <summary>
    ''' These event names spell out UninterruptiblePowerSupply while the item type is UPSSpec, so a
    ''' search by type name will not find the event names. The full twelve-event pattern applies.
    ''' </summary>
    Public Event AddingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
    Public Event AfterAddingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
    Public Event AddedUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of UPSSpec))
    Public Event AddUninterruptiblePowerSupplySpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of UPSSpec))
    Public Event RemovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
    Public Event AfterRemovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of UPSSpec))
    Public Event RemovedUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of UPSSpec))
    Public Event RemoveUninterruptiblePowerSupplySpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of UPSSpec))
    Public Event MovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of UPSSpec))
    Public Event AfterMovingUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of UPSSpec))
    ''' <summary>
    ''' Completed UPS moves carry MovedListItemWithUndoEventArgs(Of UPSSpec), the same move payload
    ''' pattern as the other specification kinds.
    ''' </summary>
    Public Event MovedUninterruptiblePowerSupplySpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of UPSSpec))
    Public Event MoveUninterruptiblePowerSupplySpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of UPSSpec))
#End Region

#Region "Transformer Spec"
    ''' <summary>
    ''' Transformer specifications follow the same twelve-event pattern, typed to TransformerSpec.
    ''' </summary>
    Public Event AddingTransformerSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AfterAddingTransformerSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AddedTransformerSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of TransformerSpec))
    Public Event AddTransformerSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of TransformerSpec))
    Public Event RemovingTransformerSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AfterRemovingTransformerSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of TransformerSpec))
    Public Event RemovedTransformerSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of TransformerSpec))
    Public Event RemoveTransformerSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of TransformerSpec))
    Public Event MovingTransformerSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of TransformerSpec))
    Public Event AfterMovingTransformerSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of TransformerSpec))
    Public Event MovedTransformerSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of TransformerSpec))
    Public Event MoveTransformerSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of TransformerSpec))
#End Region

#End Region

#Region "Water"
#Region "Water Pump Spec"
    ''' <summary>
    ''' The water pump region declares only these two events, both with ModifyingListEventArgs(Of
    ''' WaterPumpSpec).
    ''' </summary>
    Public Event AddingWaterPumpSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPumpSpec))
    ''' <summary>
    ''' The second water pump event shares the first one's payload type, so a single handler can
    ''' serve both.
    ''' </summary>
    Public Event AfterAddingWaterPumpSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPumpSpec))
#End Region

#Region "Water Storage Tank Spec"
    ''' <summary>
    ''' For WaterStorageTankSpec, the only add-side event declared is this cancel notification; the
    ''' remove and move stages below follow the full four-stage shape.
    ''' </summary>
    Public Event AddWaterStorageTankSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterStorageTankSpec))
    Public Event RemovingWaterStorageTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterStorageTankSpec))
    Public Event AfterRemovingWaterStorageTankSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterStorageTankSpec))
    ''' <summary>
    ''' The completed removal of a storage tank spec carries ModifiedListWithUndoEventArgs(Of
    ''' WaterStorageTankSpec), like every completed removal in this class.
    ''' </summary>
    Public Event RemovedWaterStorageTankSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec))
    Public Event RemoveWaterStorageTankSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterStorageTankSpec))
    ''' <summary>
    ''' Storage tank move events use the move-specific payload types, matching the other
    ''' specification kinds.
    ''' </summary>
    Public Event MovingWaterStorageTankSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WaterStorageTankSpec))
    Public Event AfterMovingWaterStorageTankSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WaterStorageTankSpec))
    Public Event MovedWaterStorageTankSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of WaterStorageTankSpec))
    Public Event MoveWaterStorageTankSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of WaterStorageTankSpec))
#End Region

#Region "Water Valve Spec"
    ''' <summary>
    ''' Water valve specifications have the full twelve-event set, typed to WaterValveSpec.
    ''' </summary>
    Public Event AddingWaterValveSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))
    Public Event AfterAddingWaterValveSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))
    Public Event AddedWaterValveSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterValveSpec))
    Public Event AddWaterValveSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterValveSpec))
    Public Event RemovingWaterValveSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))
    Public Event AfterRemovingWaterValveSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterValveSpec))
    Public Event RemovedWaterValveSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterValveSpec))
    Public Event RemoveWaterValveSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterValveSpec))
    Public Event MovingWaterValveSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WaterValveSpec))
    Public Event AfterMovingWaterValveSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WaterValveSpec))
    Public Event MovedWaterValveSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of WaterValveSpec))
    Public Event MoveWaterValveSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of WaterValveSpec))
#End Region

#Region "Water Pipe Spec"
    ''' <summary>
    ''' Water pipe specifications have the full twelve-event set, typed to WaterPipeSpec; this is
    ''' the last event set in the class.
    ''' </summary>
    Public Event AddingWaterPipeSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPipeSpec))
    Public Event AfterAddingWaterPipeSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPipeSpec))
    Public Event AddedWaterPipeSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterPipeSpec))
    Public Event AddWaterPipeSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterPipeSpec))
    Public Event RemovingWaterPipeSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPipeSpec))
    Public Event AfterRemovingWaterPipeSpecification As EventHandler(Of Driver, ModifyingListEventArgs(Of WaterPipeSpec))
    Public Event RemovedWaterPipeSpecification As EventHandler(Of Driver, ModifiedListWithUndoEventArgs(Of WaterPipeSpec))
    Public Event RemoveWaterPipeSpecificationCanceled As EventHandler(Of Driver, ModifyListCanceledEventArgs(Of WaterPipeSpec))
    Public Event MovingWaterPipeSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WaterPipeSpec))
    Public Event AfterMovingWaterPipeSpecification As EventHandler(Of Driver, MovingListItemEventArgs(Of WaterPipeSpec))
    Public Event MovedWaterPipeSpecification As EventHandler(Of Driver, MovedListItemWithUndoEventArgs(Of WaterPipeSpec))
    Public Event MoveWaterPipeSpecificationCanceled As EventHandler(Of Driver, MoveListItemCanceledEventArgs(Of WaterPipeSpec))
#End Region

#End Region

#Region "Fields"
    ''' <summary>
    ''' Because INSTANCE is Shared ReadOnly, it can be assigned only by a Shared initializer or
    ''' Shared constructor of Driver. After that, every caller reading Driver.INSTANCE gets the same
    ''' reference for the life of the application domain.
    ''' </summary>
    Public Shared ReadOnly INSTANCE As Driver
    ''' <summary>
    ''' Shared and read-only, so one log entry manager, parameterized by Integer, serves all Driver
    ''' objects and cannot be replaced after type initialization.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)
    ''' <summary>
    ''' Private constant for the taboo-tag key; changing its text changes every lookup in this class
    ''' that uses it.
    ''' </summary>
    Private Const TABOO_TAGS_TAG As String = "TabooTags"
    ''' <summary>
    ''' Companion key to TABOO_TAGS_TAG, named for per-type taboo tags; the two strings must stay
    ''' distinct so the two entries do not collide.
    ''' </summary>
    Private Const TABOO_TYPE_TAGS_TAG As String = "TabooTagsForTypes"
    ''' <summary>
    ''' The path starts at SOFTWARE and has no hive prefix, so the caller has to open it under a
    ''' base key such as Registry.LocalMachine. A 32-bit process reading HKLM SOFTWARE on 64-bit
    ''' Windows is redirected to the WOW6432Node view unless it picks a RegistryView explicitly.
    ''' </summary>
    Public Const MDT_HKLM_REG_PTH As String = "SOFTWARE\Northwind Labs\Microgrid Design Toolkit"
    ''' <summary>
    ''' Public value name meant for use beneath the registry path above; exposing it as a constant
    ''' lets other classes read the same value name.
    ''' </summary>
    Public Const MDT_HKLM_GLOBAL_PLUGIN_FOLDER_KEY As String = "mdt_pvlib_plugin_folder"

    ''' <summary>
    ''' Each _lastSerialized field is typed to match the payload of one single-value Changed event
    ''' above: PRM settings, site, solver, sizing capability, sizing solver, and parameter-study
    ''' solver.
    ''' </summary>
    Private _lastSerializedPRM As PRMSettings
    ''' <summary>
    ''' Reference-typed, so this field is Nothing until assigned; code comparing it with the current
    ''' site has to allow for that.
    ''' </summary>
    Private _lastSerializedSite As Site
    ''' <summary>
    ''' This field and _lastSerializedParamStudySolver have the same type, DRANONO.SolverInterface.
    ''' Assigning one in place of the other still compiles, so keep the pairing with ChangedSolver
    ''' and ChangedParameterStudySolver straight by name.
    ''' </summary>
    Private _lastSerializedSolver As DRANONO.SolverInterface
    Private _lastSerializedMSC As MicrogridSizingCapability
    Private _lastSerializedMSCSolver As MicrogridSizingSolver
    ''' <summary>
    ''' This is the parameter-study counterpart of _lastSerializedSolver, with the same interface
    ''' type.
    ''' </summary>
    Private _lastSerializedParamStudySolver As DRANONO.SolverInterface
    ''' <summary>
    ''' ReadOnly fixes only the reference: the UIDHashSet itself cannot be replaced after
    ''' construction, but result viewers can still be added to or removed from it.
    ''' </summary>
    Private ReadOnly _output2Save As UIDHashSet(Of ResultViewManager)
    ''' <summary>
    ''' The typed data set whose tables the adapters below fill and update. It is ReadOnly, so every
    ''' adapter works against this one instance for the Driver's lifetime.
    ''' </summary>
    Private ReadOnly sdbDataSet As SpecificationDBDataSet
    ''' <summary>
    ''' Each typed TableAdapter from here down moves rows between the database and its matching
    ''' DataTable in sdbDataSet, typically through Fill and Update. All are ReadOnly, so they are
    ''' assigned once during construction.
    ''' </summary>
    Private ReadOnly lsTabAdapter As SpecificationDBDataSetTableAdapters.LineSpecsTableAdapter
    Private ReadOnly swTabAdapter As SpecificationDBDataSetTableAdapters.SwitchSpecsTableAdapter
    Private ReadOnly dgsTabAdapter As SpecificationDBDataSetTableAdapters.DieselGeneratorSpecsTableAdapter
    Private ReadOnly ngsTabAdapter As SpecificationDBDataSetTableAdapters.NaturalGasGeneratorSpecsTableAdapter
    Private ReadOnly psTabAdapter As SpecificationDBDataSetTableAdapters.PropaneGeneratorSpecsTableAdapter
    Private ReadOnly wsTabAdapter As SpecificationDBDataSetTableAdapters.WindGeneratorSpecsTableAdapter
    Private ReadOnly hsTabAdapter As SpecificationDBDataSetTableAdapters.HydroGeneratorSpecsTableAdapter
    Private ReadOnly ssTabAdapter As SpecificationDBDataSetTableAdapters.SolarGeneratorSpecsTableAdapter
    ''' <summary>
    ''' The battery adapter is separate from the inverter and UPS adapters, mirroring the separate
    ''' event sets for those specification kinds.
    ''' </summary>
    Private ReadOnly bsTabAdapter As SpecificationDBDataSetTableAdapters.BatterySpecsTableAdapter
    Private ReadOnly isTabAdapter As SpecificationDBDataSetTableAdapters.InverterSpecsTableAdapter
    Private ReadOnly upsTabAdapter As SpecificationDBDataSetTableAdapters.UPSSpecsTableAdapter
    Private ReadOnly transTabAdapter As SpecificationDBDataSetTableAdapters.TransformerSpecsTableAdapter
    Private ReadOnly dTankTabAdapter As SpecificationDBDataSetTableAdapters.DieselTankSpecsTableAdapter
    Private ReadOnly pTankTabAdapter As SpecificationDBDataSetTableAdapters.PropaneTankSpecsTableAdapter
    ''' <summary>
    ''' The water pump spec adapter; the three adapters that follow serve the value tables, not the
    ''' spec tables.
    ''' </summary>
    Private ReadOnly wPumpTabAdapter As SpecificationDBDataSetTableAdapters.WaterPumpSpecsTableAdapter
    ''' <summary>
    ''' This adapter serves a table of head-versus-flow values, separate from the pump spec rows
    ''' loaded by wPumpTabAdapter.
    ''' </summary>
    Private ReadOnly wHeadVsFlowAdapter As SpecificationDBDataSetTableAdapters.HeadVsFlowValuesTableAdapter
    ''' <summary>
    ''' This adapter serves a table of head-loss values, kept apart from the water spec tables.
    ''' </summary>
    Private ReadOnly wHeadLossAdapter As SpecificationDBDataSetTableAdapters.HeadLossValuesTableAdapter
    ''' <summary>
    ''' This adapter serves a table of volume-versus-level values, kept apart from the water storage
    ''' tank spec table.
    ''' </summary>
    Private ReadOnly wVolVsLevAdapter As SpecificationDBDataSetTableAdapters.VolumeVsLevelValuesTableAdapter
    Private ReadOnly wTankTabAdapter As SpecificationDBDataSetTableAdapters.WaterStorageTankSpecsTableAdapter
    Private ReadOnly wPipeTabAdapter As SpecificationDBDataSetTableAdapters.WaterPipeSpecsTableAdapter
    Private ReadOnly wValveTabAdapter As SpecificationDBDataSetTableAdapters.WaterValveSpecsTableAdapter
    ''' <summary>
    ''' This adapter serves the failure modes table, which has no matching event set in this class.
    ''' </summary>
    Private ReadOnly fmTabAdapter As SpecificationDBDataSetTableAdapters.FailureModesTableAdapter
    ''' <summary>
    ''' This adapter reads the version info table, which is the natural source for _dbVersion.
    ''' </summary>
    Private ReadOnly dbVerAdapter As SpecificationDBDataSetTableAdapters.VersionInfoTableAdapter
    ''' <summary>
    ''' System.Version compares component by component and treats an absent build or revision as -1.
    ''' For example, 1.2 sorts before 1.2.0, so version checks must use the same number of
    ''' components on both sides.
    ''' </summary>
    Private _dbVersion As Version
    ''' <summary>
    ''' As an enum-typed field, _Interface holds the member whose underlying value is 0 until it is
    ''' assigned, not Nothing.
    ''' </summary>
    Private _Interface As InterfaceEnum
#End Region

End Class
