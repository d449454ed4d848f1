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
    Public Event AddingLineSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    Public Event AfterAddingLineSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    ''' <summary>
    ''' Only the Added and Removed events of a group carry undo arguments. The Adding and
    ''' AfterAdding events share one non-undo argument type, so a handler cannot tell them apart
    ''' by argument type alone.
    ''' </summary>
    Public Event AddedLineSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of LineSpec))
    ''' <summary>
    ''' Raised instead of the Added event when an addition does not go through, with
    ''' ModifyListCanceledEventArgs rather than undo arguments.
    ''' </summary>
    Public Event AddLineSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of LineSpec))
    Public Event RemovingLineSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    Public Event AfterRemovingLineSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of LineSpec))
    Public Event RemovedLineSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of LineSpec))
    ''' <summary>
    ''' The removal counterpart of AddLineSpecCanceled; it uses the same canceled argument type.
    ''' </summary>
    Public Event RemoveLineSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of LineSpec))

    ''' <summary>
    ''' Event names in this group mix the forms DieselGen and DieselGenerator, as in
    ''' AddingDieselGenSpec and AddedDieselGeneratorSpec. Handlers must be wired by each name
    ''' exactly as declared.
    ''' </summary>
    Public Event AddingDieselGenSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    Public Event AfterAddingDieselGenSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    Public Event AddedDieselGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
    Public Event AddDieselGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselGeneratorSpec))
    Public Event RemovingDieselGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    Public Event AfterRemovingDieselGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselGeneratorSpec))
    Public Event RemovedDieselGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
    ''' <summary>
    ''' This event keeps the name RemoveDieselGenSpeceratorCanceled as it stands, and any
    ''' Handles clause or AddHandler call must use that exact spelling.
    ''' </summary>
    Public Event RemoveDieselGenSpeceratorCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselGeneratorSpec))

    ''' <summary>
    ''' Like the diesel group, these names mix PropaneGen and PropaneGenerator, so subscribe by
    ''' the declared names.
    ''' </summary>
    Public Event AddingPropaneGenSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event AfterAddingPropaneGenSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event AddedPropaneGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
    Public Event AddPropaneGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))
    Public Event RemovingPropaneGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event AfterRemovingPropaneGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneGeneratorSpec))
    Public Event RemovedPropaneGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneGeneratorSpec))
    ''' <summary>
    ''' This event keeps the name RemovePropaneGenSpeceratorCanceled as it stands, and
    ''' subscribers must use that exact spelling.
    ''' </summary>
    Public Event RemovePropaneGenSpeceratorCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneGeneratorSpec))

    Public Event AddingSwitchSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterAddingSwitchSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AddedSwitchSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SwitchSpec))
    Public Event AddSwitchSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SwitchSpec))
    Public Event RemovingSwitchSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    Public Event AfterRemovingSwitchSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SwitchSpec))
    Public Event RemovedSwitchSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SwitchSpec))
    Public Event RemoveSwitchSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SwitchSpec))

    Public Event AddingNaturalGasGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterAddingNaturalGasGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AddedNaturalGasGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AddNaturalGasGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovingNaturalGasGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event AfterRemovingNaturalGasGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemovedNaturalGasGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
    Public Event RemoveNaturalGasGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec))

    Public Event AddingWindGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AfterAddingWindGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AddedWindGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
    Public Event AddWindGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of WindGeneratorSpec))
    Public Event RemovingWindGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event AfterRemovingWindGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of WindGeneratorSpec))
    Public Event RemovedWindGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of WindGeneratorSpec))
    Public Event RemoveWindGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of WindGeneratorSpec))

    Public Event AddingSolarGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AfterAddingSolarGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AddedSolarGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
    Public Event AddSolarGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SolarGeneratorSpec))
    Public Event RemovingSolarGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event AfterRemovingSolarGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of SolarGeneratorSpec))
    Public Event RemovedSolarGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of SolarGeneratorSpec))
    Public Event RemoveSolarGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of SolarGeneratorSpec))

    Public Event AddingHydroGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AfterAddingHydroGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AddedHydroGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
    Public Event AddHydroGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of HydroGeneratorSpec))
    Public Event RemovingHydroGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event AfterRemovingHydroGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of HydroGeneratorSpec))
    Public Event RemovedHydroGeneratorSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec))
    Public Event RemoveHydroGeneratorSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of HydroGeneratorSpec))

    Public Event AddingUPSSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    Public Event AfterAddingUPSSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    Public Event AddedUPSSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of UPSSpec))
    Public Event AddUPSSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of UPSSpec))
    Public Event RemovingUPSSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    Public Event AfterRemovingUPSSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of UPSSpec))
    Public Event RemovedUPSSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of UPSSpec))
    Public Event RemoveUPSSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of UPSSpec))

    Public Event AddingInverterSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    Public Event AfterAddingInverterSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    Public Event AddedInverterSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of InverterSpec))
    Public Event AddInverterSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of InverterSpec))
    Public Event RemovingInverterSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    Public Event AfterRemovingInverterSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of InverterSpec))
    Public Event RemovedInverterSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of InverterSpec))
    Public Event RemoveInverterSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of InverterSpec))

    Public Event AddingTransformerSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AfterAddingTransformerSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AddedTransformerSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of TransformerSpec))
    Public Event AddTransformerSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of TransformerSpec))
    Public Event RemovingTransformerSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event AfterRemovingTransformerSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of TransformerSpec))
    Public Event RemovedTransformerSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of TransformerSpec))
    Public Event RemoveTransformerSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of TransformerSpec))

    Public Event AddingDieselTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AfterAddingDieselTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AddedDieselTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
    Public Event AddDieselTankSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselTankSpec))
    Public Event RemovingDieselTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event AfterRemovingDieselTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of DieselTankSpec))
    Public Event RemovedDieselTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of DieselTankSpec))
    Public Event RemoveDieselTankSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of DieselTankSpec))

    Public Event AddingPropaneTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AfterAddingPropaneTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AddedPropaneTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
    Public Event AddPropaneTankSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneTankSpec))
    Public Event RemovingPropaneTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event AfterRemovingPropaneTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of PropaneTankSpec))
    Public Event RemovedPropaneTankSpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
    Public Event RemovePropaneTankSpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of PropaneTankSpec))

    Public Event AddingBatterySpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event AfterAddingBatterySpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event AddedBatterySpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of BatterySpec))
    Public Event AddBatterySpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of BatterySpec))
    Public Event RemovingBatterySpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event AfterRemovingBatterySpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of BatterySpec))
    Public Event RemovedBatterySpec As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of BatterySpec))
    Public Event RemoveBatterySpecCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of BatterySpec))

    ''' <summary>
    ''' Design option realizations are typed on the interface IComplexOptionRealization.
    ''' Handlers receive the interface and must test or cast for a concrete realization type.
    ''' </summary>
    Public Event AddingDesignOptionRealization As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    Public Event AfterAddingDesignOptionRealization As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    Public Event AddedDesignOptionRealization As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of IComplexOptionRealization))
    Public Event AddDesignOptionRealizationCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of IComplexOptionRealization))
    Public Event RemovingDesignOptionRealization As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    Public Event AfterRemovingDesignOptionRealization As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyingListEventArgs(Of IComplexOptionRealization))
    ''' <summary>
    ''' As with the spec groups, only this event and AddedDesignOptionRealization carry undo
    ''' arguments for realizations.
    ''' </summary>
    Public Event RemovedDesignOptionRealization As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifiedListWithUndoEventArgs(Of IComplexOptionRealization))
    Public Event RemoveDesignOptionRealizationCanceled As UtilFuncs.EventHandler(Of ParameterStudyConfig, ModifyListCanceledEventArgs(Of IComplexOptionRealization))


    ''' <summary>
    ''' The design option for which iSelectedRealizationOfDesOpt is valid.
    ''' </summary>
    ''' <remarks>Necessary to detect changes of the design option associated with a SimConfig entity.</remarks>
    Private _DesOptOfEntity As IComplexOption


End Class
