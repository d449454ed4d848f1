Imports Common

Imports Common.Events
Imports Common.Collections
Imports Common.Databinding

Imports MDT.Generation
Imports MDT.Transmission

Partial Public Class ParameterStudyConfig

    ''' <summary>
    ''' Each component type gets the same eight events, starting with line specs here. Adding
    ''' and AfterAdding carry ModifyingListEventArgs. Added carries
    ''' ModifiedListWithUndoEventArgs, so a subscriber gets what it needs to reverse the change.
    ''' AddCanceled carries ModifyListCanceledEventArgs. The four remove events mirror this
    ''' pattern, and new spec types should follow it so subscribers can handle every group the
    ''' same way.
    ''' </summary>
    Public Event AddingLineSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    ''' <summary>
    ''' AfterAddingLineSpec has the same delegate type as AddingLineSpec, so one handler method can
    ''' be attached to both. Only the event it was wired to shows which of the two stages it is
    ''' seeing.
    ''' </summary>
    Public Event AfterAddingLineSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    ''' <summary>
    ''' Only the Added and Removed events of a group carry undo arguments. The Adding and
    ''' AfterAdding events share one non-undo argument type, so a handler cannot tell them apart
    ''' by argument type alone.
    ''' </summary>
    Public Event AddedLineSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of LineSpec))
    ''' <summary>
    ''' Raised instead of the Added event when an addition does not go through, with
    ''' ModifyListCanceledEventArgs rather than undo arguments.
    ''' </summary>
    Public Event AddLineSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of LineSpec))
    ''' <summary>
    ''' RemovingLineSpec uses ModifyingListEventArgs(Of LineSpec), the same argument type as the two
    ''' add-side stage events. A handler shared between additions and removals cannot learn the
    ''' direction from its argument and has to be wired separately for each event.
    ''' </summary>
    Public Event RemovingLineSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    ''' <summary>
    ''' AfterRemovingLineSpec is the fourth LineSpec event typed on ModifyingListEventArgs(Of
    ''' LineSpec), after AddingLineSpec, AfterAddingLineSpec and RemovingLineSpec. Any code that
    ''' sorts handlers by argument type puts all four in one bucket.
    ''' </summary>
    Public Event AfterRemovingLineSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    ''' <summary>
    ''' RemovedLineSpec has exactly the delegate type of AddedLineSpec. An undo-aware handler can
    ''' serve both, but it must keep track of which event called it to know whether reversing means
    ''' removing or re-adding the LineSpec.
    ''' </summary>
    Public Event RemovedLineSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of LineSpec))
    ''' <summary>
    ''' The removal counterpart of AddLineSpecCanceled; it uses the same canceled argument type.
    ''' </summary>
    Public Event RemoveLineSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of LineSpec))

    ''' <summary>
    ''' Event names in this group mix the forms DieselGen and DieselGenerator, as in
    ''' AddingDieselGenSpec and AddedDieselGeneratorSpec. Handlers must be wired by each name
    ''' exactly as declared.
    ''' </summary>
    Public Event AddingDieselGenSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' In this group only AddingDieselGenSpec and AfterAddingDieselGenSpec use the short DieselGen
    ''' form. Five of the other six end in DieselGeneratorSpec, and the cancel-on-remove event has
    ''' its own spelling.
    ''' </summary>
    Public Event AfterAddingDieselGenSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' The element type is DieselGeneratorSpec for all eight events in this group, whichever name
    ''' form an event uses. Handlers are therefore interchangeable by delegate type within the
    ''' group, but not with the LineSpec handlers above.
    ''' </summary>
    Public Event AddedDieselGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' AddDieselGeneratorSpecCanceled follows the Add{X}Canceled pattern of the other groups, not
    ''' the Adding prefix. Its ModifyListCanceledEventArgs(Of DieselGeneratorSpec) argument cannot
    ''' be passed to an undo handler.
    ''' </summary>
    Public Event AddDieselGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' RemovingDieselGeneratorSpec and AfterRemovingDieselGeneratorSpec share
    ''' ModifyingListEventArgs(Of DieselGeneratorSpec) with the two add-side stage events of this
    ''' group. That gives four events whose handlers look identical by signature.
    ''' </summary>
    Public Event RemovingDieselGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    Public Event AfterRemovingDieselGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' RemovedDieselGeneratorSpec pairs with AddedDieselGeneratorSpec as the group's only two
    ''' events with undo arguments. A subscriber that records changes for reversal needs to attach
    ''' to both.
    ''' </summary>
    Public Event RemovedDieselGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' This event keeps the name RemoveDieselGenSpeceratorCanceled as it stands, and any
    ''' Handles clause or AddHandler call must use that exact spelling.
    ''' </summary>
    Public Event RemoveDieselGenSpeceratorCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselGeneratorSpec))

    ''' <summary>
    ''' Like the diesel group, these names mix PropaneGen and PropaneGenerator, so subscribe by
    ''' the declared names.
    ''' </summary>
    Public Event AddingPropaneGenSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    ''' <summary>
    ''' As in the diesel group, only AddingPropaneGenSpec and AfterAddingPropaneGenSpec use the
    ''' short PropaneGen form. The remaining propane generator events, apart from the
    ''' cancel-on-remove one, spell out PropaneGenerator.
    ''' </summary>
    Public Event AfterAddingPropaneGenSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    ''' <summary>
    ''' AddedPropaneGeneratorSpec uses ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec). Its
    ''' delegate differs from the diesel one only by the type argument, so a handler for one
    ''' generator kind cannot be attached to the other.
    ''' </summary>
    Public Event AddedPropaneGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
    Public Event AddPropaneGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))
    ''' <summary>
    ''' RemovingPropaneGeneratorSpec opens the removal half of the propane group. Its argument type
    ''' matches AddingPropaneGenSpec even though the names differ in form.
    ''' </summary>
    Public Event RemovingPropaneGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event AfterRemovingPropaneGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    ''' <summary>
    ''' RemovedPropaneGeneratorSpec is the removal counterpart of AddedPropaneGeneratorSpec and the
    ''' second propane event with undo arguments.
    ''' </summary>
    Public Event RemovedPropaneGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
    ''' <summary>
    ''' This event keeps the name RemovePropaneGenSpeceratorCanceled as it stands, and
    ''' subscribers must use that exact spelling.
    ''' </summary>
    Public Event RemovePropaneGenSpeceratorCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))

    ''' <summary>
    ''' The SwitchSpec group uses one uniform pattern for all eight names: Adding, AfterAdding,
    ''' Added, Add…Canceled, Removing, AfterRemoving, Removed and Remove…Canceled, each followed by
    ''' SwitchSpec. Names can be built mechanically from that pattern.
    ''' </summary>
    Public Event AddingSwitchSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterAddingSwitchSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    ''' <summary>
    ''' AddedSwitchSpec and RemovedSwitchSpec (below) are the two SwitchSpec events with undo
    ''' arguments. All other events in the group carry either ModifyingListEventArgs or
    ''' ModifyListCanceledEventArgs.
    ''' </summary>
    Public Event AddedSwitchSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SwitchSpec))
    Public Event AddSwitchSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SwitchSpec))
    Public Event RemovingSwitchSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterRemovingSwitchSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    Public Event RemovedSwitchSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SwitchSpec))
    ''' <summary>
    ''' RemoveSwitchSpecCanceled takes ModifyListCanceledEventArgs(Of SwitchSpec), the same type as
    ''' AddSwitchSpecCanceled. One cancel handler can serve both, but it must rely on its wiring to
    ''' tell addition from removal.
    ''' </summary>
    Public Event RemoveSwitchSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SwitchSpec))

    ''' <summary>
    ''' Unlike the diesel and propane groups, every NaturalGasGeneratorSpec event spells out
    ''' Generator in full. Its names follow the same uniform pattern as the SwitchSpec group.
    ''' </summary>
    Public Event AddingNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterAddingNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    ''' <summary>
    ''' AddedNaturalGasGeneratorSpec carries undo arguments typed on NaturalGasGeneratorSpec.
    ''' Subscribers of the other generator groups need separate handlers because the type argument
    ''' differs.
    ''' </summary>
    Public Event AddedNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AddNaturalGasGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovingNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterRemovingNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovedNaturalGasGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    ''' <summary>
    ''' RemoveNaturalGasGeneratorSpecCanceled closes the group with the canceled argument type. Its
    ''' name keeps the Remove…Canceled form used by every uniform group.
    ''' </summary>
    Public Event RemoveNaturalGasGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))

    ''' <summary>
    ''' The WindGeneratorSpec events follow the uniform eight-name pattern. Each is typed on
    ''' WindGeneratorSpec, so wiring a handler built for another element type fails at compile time,
    ''' since the delegate types differ.
    ''' </summary>
    Public Event AddingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AfterAddingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    ''' <summary>
    ''' AddedWindGeneratorSpec and RemovedWindGeneratorSpec are this group's undo-carrying events,
    ''' in the same positions as in every other group.
    ''' </summary>
    Public Event AddedWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
    Public Event AddWindGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of WindGeneratorSpec))
    Public Event RemovingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AfterRemovingWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event RemovedWindGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
    Public Event RemoveWindGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of WindGeneratorSpec))

    ''' <summary>
    ''' SolarGeneratorSpec gets the same eight events as the wind group, differing only in element
    ''' type.
    ''' </summary>
    Public Event AddingSolarGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AfterAddingSolarGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    ''' <summary>
    ''' AddedSolarGeneratorSpec gives subscribers ModifiedListWithUndoEventArgs(Of
    ''' SolarGeneratorSpec), which is what a handler needs to reverse the change, as the LineSpec
    ''' summary describes.
    ''' </summary>
    Public Event AddedSolarGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
    Public Event AddSolarGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SolarGeneratorSpec))
    Public Event RemovingSolarGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AfterRemovingSolarGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event RemovedSolarGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
    ''' <summary>
    ''' RemoveSolarGeneratorSpecCanceled is the removal cancel event for solar specs. It shares its
    ''' argument type with AddSolarGeneratorSpecCanceled.
    ''' </summary>
    Public Event RemoveSolarGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SolarGeneratorSpec))

    ''' <summary>
    ''' The HydroGeneratorSpec group is the last of the generator groups and uses the uniform naming
    ''' with Generator spelled out.
    ''' </summary>
    Public Event AddingHydroGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AfterAddingHydroGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AddedHydroGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
    Public Event AddHydroGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of HydroGeneratorSpec))
    Public Event RemovingHydroGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AfterRemovingHydroGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    ''' <summary>
    ''' RemovedHydroGeneratorSpec is the removal counterpart of AddedHydroGeneratorSpec and the only
    ''' other hydro event with undo arguments.
    ''' </summary>
    Public Event RemovedHydroGeneratorSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
    Public Event RemoveHydroGeneratorSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of HydroGeneratorSpec))

    ''' <summary>
    ''' The UPSSpec names keep the acronym in capitals inside each name, as in AddingUPSSpec and
    ''' RemoveUPSSpecCanceled. Handles clauses must match that casing as declared, for readability,
    ''' even though VB names are not case-sensitive.
    ''' </summary>
    Public Event AddingUPSSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    Public Event AfterAddingUPSSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    ''' <summary>
    ''' AddedUPSSpec carries ModifiedListWithUndoEventArgs(Of UPSSpec) and follows the same
    ''' eight-event layout as the groups above.
    ''' </summary>
    Public Event AddedUPSSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of UPSSpec))
    Public Event AddUPSSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of UPSSpec))
    Public Event RemovingUPSSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    Public Event AfterRemovingUPSSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    Public Event RemovedUPSSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of UPSSpec))
    Public Event RemoveUPSSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of UPSSpec))

    ''' <summary>
    ''' InverterSpec events follow the uniform pattern. Their element type is separate from UPSSpec
    ''' and BatterySpec, so each needs its own handlers.
    ''' </summary>
    Public Event AddingInverterSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    Public Event AfterAddingInverterSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    Public Event AddedInverterSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of InverterSpec))
    Public Event AddInverterSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of InverterSpec))
    Public Event RemovingInverterSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    Public Event AfterRemovingInverterSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    ''' <summary>
    ''' RemovedInverterSpec is the removal event carrying undo arguments for inverter specs.
    ''' </summary>
    Public Event RemovedInverterSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of InverterSpec))
    Public Event RemoveInverterSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of InverterSpec))

    ''' <summary>
    ''' TransformerSpec events follow the uniform pattern with the element type TransformerSpec
    ''' throughout.
    ''' </summary>
    Public Event AddingTransformerSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AfterAddingTransformerSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AddedTransformerSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of TransformerSpec))
    Public Event AddTransformerSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of TransformerSpec))
    Public Event RemovingTransformerSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AfterRemovingTransformerSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event RemovedTransformerSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of TransformerSpec))
    ''' <summary>
    ''' RemoveTransformerSpecCanceled uses the canceled argument type, not undo arguments, like
    ''' every Remove…Canceled event in this class.
    ''' </summary>
    Public Event RemoveTransformerSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of TransformerSpec))

    ''' <summary>
    ''' DieselTankSpec is a different element type from DieselGeneratorSpec. Diesel tank handlers
    ''' and diesel generator handlers are not interchangeable even though both names start with
    ''' Diesel.
    ''' </summary>
    Public Event AddingDieselTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AfterAddingDieselTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    ''' <summary>
    ''' AddedDieselTankSpec and RemovedDieselTankSpec are the undo-carrying pair for diesel tanks.
    ''' </summary>
    Public Event AddedDieselTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
    Public Event AddDieselTankSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselTankSpec))
    Public Event RemovingDieselTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AfterRemovingDieselTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event RemovedDieselTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
    Public Event RemoveDieselTankSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselTankSpec))

    ''' <summary>
    ''' PropaneTankSpec events mirror the diesel tank group. They are kept apart from the propane
    ''' generator events by element type, and use the uniform naming with no short forms.
    ''' </summary>
    Public Event AddingPropaneTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AfterAddingPropaneTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AddedPropaneTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
    Public Event AddPropaneTankSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneTankSpec))
    Public Event RemovingPropaneTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AfterRemovingPropaneTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    ''' <summary>
    ''' RemovedPropaneTankSpec carries ModifiedListWithUndoEventArgs(Of PropaneTankSpec) for
    ''' reversing a removal.
    ''' </summary>
    Public Event RemovedPropaneTankSpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
    Public Event RemovePropaneTankSpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneTankSpec))

    ''' <summary>
    ''' BatterySpec is the last spec group and follows the same eight-event pattern with uniform
    ''' names.
    ''' </summary>
    Public Event AddingBatterySpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event AfterAddingBatterySpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event AddedBatterySpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of BatterySpec))
    Public Event AddBatterySpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of BatterySpec))
    Public Event RemovingBatterySpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event AfterRemovingBatterySpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event RemovedBatterySpec As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of BatterySpec))
    ''' <summary>
    ''' RemoveBatterySpecCanceled ends the spec groups. Every spec group in this class declares
    ''' exactly one event for each of the eight stages.
    ''' </summary>
    Public Event RemoveBatterySpecCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of BatterySpec))

    ''' <summary>
    ''' Design option realizations are typed on the interface IComplexOptionRealization.
    ''' Handlers receive the interface and must test or cast for a concrete realization type.
    ''' </summary>
    Public Event AddingDesignOptionRealization As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    ''' <summary>
    ''' The realization events drop the Spec suffix, so names built from the spec pattern will not
    ''' match. This group's stage names are built on DesignOptionRealization.
    ''' </summary>
    Public Event AfterAddingDesignOptionRealization As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    ''' <summary>
    ''' AddedDesignOptionRealization hands subscribers undo arguments typed on the interface.
    ''' Reversing an addition needs no cast, but reading concrete data from the element does.
    ''' </summary>
    Public Event AddedDesignOptionRealization As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of IComplexOptionRealization))
    Public Event AddDesignOptionRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of IComplexOptionRealization))
    ''' <summary>
    ''' RemovingDesignOptionRealization shares ModifyingListEventArgs(Of IComplexOptionRealization)
    ''' with the two add-side stage events, following the same pattern as the spec groups.
    ''' </summary>
    Public Event RemovingDesignOptionRealization As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    ''' <summary>
    ''' AfterRemovingDesignOptionRealization is the fourth realization event with the non-undo
    ''' modifying argument type.
    ''' </summary>
    Public Event AfterRemovingDesignOptionRealization As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    ''' <summary>
    ''' As with the spec groups, only this event and AddedDesignOptionRealization carry undo
    ''' arguments for realizations.
    ''' </summary>
    Public Event RemovedDesignOptionRealization As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of IComplexOptionRealization))
    ''' <summary>
    ''' RemoveDesignOptionRealizationCanceled is the last event declared. In VB, raising any of
    ''' these events with no handler attached does nothing, so subscribers that miss a stage simply
    ''' receive no call for it.
    ''' </summary>
    Public Event RemoveDesignOptionRealizationCanceled As Common.Events.UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of IComplexOptionRealization))


    ''' <summary>
    ''' The design option for which iSelectedRealizationOfDesOpt is valid.
    ''' </summary>
    ''' <remarks>Necessary to detect changes of the design option associated with a SimConfig entity.</remarks>
    Private _DesOptOfEntity As IComplexOption


End Class
