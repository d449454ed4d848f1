' Manages the Driver's specification catalogs. The "not used" testers cast a spec to its concrete
' type and build two selector delegates that read item collections from a container and from its
' design option. They return the negation of the matching UtilFuncs "used" check: the microgrid
' one for lines, switches, transformers and tanks, the bus one for generators and storage, and the
' water network one for water items. GetNullSpec returns the entry stored under Guid.Empty, asking
' a caller-supplied function to add it when it is missing. The StringID handlers forward rename
' requests to one shared utility, and the assign helpers copy entity and spec values into DataRow
' columns only where they differ.
Imports Common
Imports Common.Entities
Imports Common.Structures
Imports Common.Util
Imports Common.DataManagement
Imports Common.Logging
Imports Common.Distributions
Imports Common.Undoing
Imports Common.Extensions
Imports Common.Collections

Partial Public NotInheritable Class Driver
  Inherits Entity

#Region " PRIVATE MEMBERS "

#End Region 'PRIVATE MEMBERS

#Region " METHODS: SPECIFICATION NOT USED TESTERS "

  ''' <summary>
  ''' Returns True only when UtilFuncs.IsMicrogridItemSpecificationUsed returns False for this spec.
  ''' The parameter is typed IVerifiable, but DirectCast needs a LineSpec at run time. Any other
  ''' spec type throws InvalidCastException, while Nothing passes through the cast as Nothing.
  ''' </summary>
  Private Function IsLineSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, LineSpec)
    ' The two selectors let the shared helper reach the lines held by a Microgrid and by a
    ' MicrogridDesignOption without knowing the item type. Every tester below uses this same pair
    ' shape, with only the collection property and the helper changed.
    Dim getLinesFromMG As Func(Of Microgrid, IEnumerable(Of Line)) = Function(mg As Microgrid) mg.Lines
    Dim getLinesFromMGDO As Func(Of MicrogridDesignOption, IEnumerable(Of Line)) = Function(mdo As MicrogridDesignOption) mdo.Lines
    Return Not UtilFuncs.IsMicrogridItemSpecificationUsed(lSpec, getLinesFromMG, getLinesFromMGDO)
  End Function

  ''' <summary>
  ''' Same pattern as the line tester, applied to switches. The cast requires a SwitchSpec, and the
  ''' selectors read the Switches property of the microgrid and of its design option.
  ''' </summary>
  Private Function IsSwitchSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, SwitchSpec)
    Dim getSwitchesFromMG As Func(Of Microgrid, IEnumerable(Of Switch)) =
      Function(mg As Microgrid) mg.Switches
    Dim getSwitchesFromMGDO As Func(Of MicrogridDesignOption, IEnumerable(Of Switch)) =
      Function(mdo As MicrogridDesignOption) mdo.Switches
    Return Not UtilFuncs.IsMicrogridItemSpecificationUsed(lSpec, getSwitchesFromMG, getSwitchesFromMGDO)
  End Function

  ''' <summary>
  ''' Same microgrid-level pattern for transformers, using the Transformers collections of both
  ''' containers.
  ''' </summary>
  Private Function IsTransformerSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, TransformerSpec)
    Dim getTransformersFromMG As Func(Of Microgrid, IEnumerable(Of Transformer)) =
      Function(mg As Microgrid) mg.Transformers
    Dim getTransformersFromMGDO As Func(Of MicrogridDesignOption, IEnumerable(Of Transformer)) =
      Function(mdo As MicrogridDesignOption) mdo.Transformers
    Return Not UtilFuncs.IsMicrogridItemSpecificationUsed(lSpec, getTransformersFromMG, getTransformersFromMGDO)
  End Function

  ''' <summary>
  ''' Diesel tanks are read from the microgrid and its design option, not from buses, so this tester
  ''' uses the microgrid helper like lines and switches do.
  ''' </summary>
  Private Function IsDieselTankSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, DieselTankSpec)
    Dim getTanksFromMG As Func(Of Microgrid, IEnumerable(Of DieselTank)) =
      Function(mg As Microgrid) mg.DieselTanks
    Dim getTanksFromMGDO As Func(Of MicrogridDesignOption, IEnumerable(Of DieselTank)) =
      Function(mdo As MicrogridDesignOption) mdo.DieselTanks
    Return Not UtilFuncs.IsMicrogridItemSpecificationUsed(lSpec, getTanksFromMG, getTanksFromMGDO)
  End Function

  ''' <summary>
  ''' Propane tanks follow the diesel tank tester exactly, with PropaneTankSpec and the PropaneTanks
  ''' collections.
  ''' </summary>
  Private Function IsPropaneTankSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, PropaneTankSpec)
    Dim getTanksFromMG As Func(Of Microgrid, IEnumerable(Of PropaneTank)) =
      Function(mg As Microgrid) mg.PropaneTanks
    Dim getTanksFromMGDO As Func(Of MicrogridDesignOption, IEnumerable(Of PropaneTank)) =
      Function(mdo As MicrogridDesignOption) mdo.PropaneTanks
    Return Not UtilFuncs.IsMicrogridItemSpecificationUsed(lSpec, getTanksFromMG, getTanksFromMGDO)
  End Function

  ''' <summary>
  ''' From here through the UPS tester, the selectors take a Bus and a BusDesignOption and the
  ''' result comes from UtilFuncs.IsBusItemSpecificationUsed. These items are read from bus
  ''' collections instead of from the microgrid.
  ''' </summary>
  Private Function IsDieselGeneratorSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, DieselGeneratorSpec)
    Dim getGensFromBus As Func(Of Bus, IEnumerable(Of DieselGenerator)) =
      Function(b As Bus) b.DieselGenerators
    Dim getGensFromBusDO As Func(Of BusDesignOption, IEnumerable(Of DieselGenerator)) =
      Function(bdo As BusDesignOption) bdo.DieselGenerators
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getGensFromBus, getGensFromBusDO)
  End Function

  ''' <summary>
  ''' Natural gas variant of the bus-level tester. The cast requires a NaturalGasGeneratorSpec.
  ''' </summary>
  Private Function IsNaturalGasGeneratorSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, NaturalGasGeneratorSpec)
    Dim getGensFromBus As Func(Of Bus, IEnumerable(Of NaturalGasGenerator)) =
      Function(b As Bus) b.NaturalGasGenerators
    Dim getGensFromBusDO As Func(Of BusDesignOption, IEnumerable(Of NaturalGasGenerator)) =
      Function(bdo As BusDesignOption) bdo.NaturalGasGenerators
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getGensFromBus, getGensFromBusDO)
  End Function

  ''' <summary>
  ''' Propane generator variant of the bus-level tester, reading PropaneGenerators from both bus
  ''' containers.
  ''' </summary>
  Private Function IsPropaneGeneratorSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, PropaneGeneratorSpec)
    Dim getGensFromBus As Func(Of Bus, IEnumerable(Of PropaneGenerator)) =
      Function(b As Bus) b.PropaneGenerators
    Dim getGensFromBusDO As Func(Of BusDesignOption, IEnumerable(Of PropaneGenerator)) =
      Function(bdo As BusDesignOption) bdo.PropaneGenerators
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getGensFromBus, getGensFromBusDO)
  End Function

  ''' <summary>
  ''' Solar generator variant of the bus-level tester.
  ''' </summary>
  Private Function IsSolarGeneratorSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, SolarGeneratorSpec)
    Dim getGensFromBus As Func(Of Bus, IEnumerable(Of SolarGenerator)) =
      Function(b As Bus) b.SolarGenerators
    Dim getGensFromBusDO As Func(Of BusDesignOption, IEnumerable(Of SolarGenerator)) =
      Function(bdo As BusDesignOption) bdo.SolarGenerators
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getGensFromBus, getGensFromBusDO)
  End Function

  ''' <summary>
  ''' Wind generator variant of the bus-level tester.
  ''' </summary>
  Private Function IsWindGeneratorSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, WindGeneratorSpec)
    Dim getGensFromBus As Func(Of Bus, IEnumerable(Of WindGenerator)) =
      Function(b As Bus) b.WindGenerators
    Dim getGensFromBusDO As Func(Of BusDesignOption, IEnumerable(Of WindGenerator)) =
      Function(bdo As BusDesignOption) bdo.WindGenerators
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getGensFromBus, getGensFromBusDO)
  End Function

  ''' <summary>
  ''' Hydro generator variant of the bus-level tester.
  ''' </summary>
  Private Function IsHydroGeneratorSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, HydroGeneratorSpec)
    Dim getGensFromBus As Func(Of Bus, IEnumerable(Of HydroGenerator)) =
      Function(b As Bus) b.HydroGenerators
    Dim getGensFromBusDO As Func(Of BusDesignOption, IEnumerable(Of HydroGenerator)) =
      Function(bdo As BusDesignOption) bdo.HydroGenerators
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getGensFromBus, getGensFromBusDO)
  End Function

  ''' <summary>
  ''' Batteries use the same bus-level check as the generators, reading Batteries from Bus and
  ''' BusDesignOption.
  ''' </summary>
  Private Function IsBatterySpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, BatterySpec)
    Dim getBatsFromBus As Func(Of Bus, IEnumerable(Of Battery)) =
      Function(b As Bus) b.Batteries
    Dim getBatsFromBusDO As Func(Of BusDesignOption, IEnumerable(Of Battery)) =
      Function(bdo As BusDesignOption) bdo.Batteries
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getBatsFromBus, getBatsFromBusDO)
  End Function

  ''' <summary>
  ''' Inverters use the bus-level check with the Inverters collections.
  ''' </summary>
  Private Function IsInverterSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, InverterSpec)
    Dim getInvsFromBus As Func(Of Bus, IEnumerable(Of Inverter)) =
      Function(b As Bus) b.Inverters
    Dim getInvsFromBusDO As Func(Of BusDesignOption, IEnumerable(Of Inverter)) =
      Function(bdo As BusDesignOption) bdo.Inverters
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getInvsFromBus, getInvsFromBusDO)
  End Function

  ''' <summary>
  ''' The spec class is UPSSpec, but the collections hold UninterruptiblePowerSupply items, so the
  ''' selector types must name the item class and not the spec.
  ''' </summary>
  Private Function IsUPSSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, UPSSpec)
    Dim getUPSsFromBus As Func(Of Bus, IEnumerable(Of UninterruptiblePowerSupply)) =
      Function(b As Bus) b.UninterruptiblePowerSupplies
    Dim getUPSsFromBusDO As Func(Of BusDesignOption, IEnumerable(Of UninterruptiblePowerSupply)) =
      Function(bdo As BusDesignOption) bdo.UninterruptiblePowerSupplies
    Return Not UtilFuncs.IsBusItemSpecificationUsed(lSpec, getUPSsFromBus, getUPSsFromBusDO)
  End Function

  ''' <summary>
  ''' From here on, the water item testers pass WaterNetwork and WaterNetworkDesignOption selectors
  ''' to UtilFuncs.IsWaterNetworkItemSpecificationUsed, following the same negation pattern.
  ''' </summary>
  Private Function IsWaterPipeSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, WaterPipeSpec)
    Dim getPipesFromWN As Func(Of WaterNetwork, IEnumerable(Of WaterPipe)) =
      Function(wn As WaterNetwork) wn.Pipes
    Dim getPipesFromWNDO As Func(Of WaterNetworkDesignOption, IEnumerable(Of WaterPipe)) =
      Function(wndo As WaterNetworkDesignOption) wndo.Pipes
    Return Not UtilFuncs.IsWaterNetworkItemSpecificationUsed(lSpec, getPipesFromWN, getPipesFromWNDO)
  End Function

  ''' <summary>
  ''' Water pump variant, reading Pumps from the network and its design option.
  ''' </summary>
  Private Function IsWaterPumpSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, WaterPumpSpec)
    Dim getPumpsFromWN As Func(Of WaterNetwork, IEnumerable(Of WaterPump)) =
      Function(wn As WaterNetwork) wn.Pumps
    Dim getPumpsFromWNDO As Func(Of WaterNetworkDesignOption, IEnumerable(Of WaterPump)) =
      Function(wndo As WaterNetworkDesignOption) wndo.Pumps
    Return Not UtilFuncs.IsWaterNetworkItemSpecificationUsed(lSpec, getPumpsFromWN, getPumpsFromWNDO)
  End Function

  ''' <summary>
  ''' Water valve variant, reading Valves from both water containers.
  ''' </summary>
  Private Function IsWaterValveSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, WaterValveSpec)
    Dim getValvesFromWN As Func(Of WaterNetwork, IEnumerable(Of WaterValve)) =
      Function(wn As WaterNetwork) wn.Valves
    Dim getValvesFromWNDO As Func(Of WaterNetworkDesignOption, IEnumerable(Of WaterValve)) =
      Function(wndo As WaterNetworkDesignOption) wndo.Valves
    Return Not UtilFuncs.IsWaterNetworkItemSpecificationUsed(lSpec, getValvesFromWN, getValvesFromWNDO)
  End Function

  ''' <summary>
  ''' The cast target is WaterStorageTankSpec and the selectors read the Tanks property, so the spec
  ''' and collection names differ here.
  ''' </summary>
  Private Function IsWaterTankSpecNotUsed(ByVal spec As IVerifiable) As Boolean
    Dim lSpec = DirectCast(spec, WaterStorageTankSpec)
    Dim getTanksFromWN As Func(Of WaterNetwork, IEnumerable(Of WaterStorageTank)) =
      Function(wn As WaterNetwork) wn.Tanks
    Dim getTanksFromWNDO As Func(Of WaterNetworkDesignOption, IEnumerable(Of WaterStorageTank)) =
      Function(wndo As WaterNetworkDesignOption) wndo.Tanks
    Return Not UtilFuncs.IsWaterNetworkItemSpecificationUsed(lSpec, getTanksFromWN, getTanksFromWNDO)
  End Function

#End Region 'METHODS: SPECIFICATION NOT USED TESTERS

#Region " METHODS: NULL SPEC REQUEST GETTERS "

  ''' <summary>
  ''' Looks up the entry keyed by Guid.Empty in the read-only master list. On a miss it delegates
  ''' creation to addFunc, because the list itself offers no add method. The result is the stored
  ''' instance, or Nothing when addFunc reports failure.
  ''' </summary>
  Private Shared Function GetNullSpec(Of SpecT)(ByVal masterList As IReadOnlyKeyedCollection(Of Guid, SpecT),
                                                 ByVal addFunc As Func(Of Boolean)) As SpecT

    Dim nullSpec As SpecT = Nothing
    ' A hit returns at once, so addFunc runs only when no Guid.Empty entry exists yet. Repeated
    ' calls therefore do not add duplicates.
    If masterList.TryGetItem(Guid.Empty, nullSpec) Then
      Return nullSpec
    ElseIf Not addFunc.Invoke() Then
      Return Nothing
    Else
      ' addFunc returns only a Boolean, so the new entry must be read back from the list. That way
      ' the caller receives the instance the collection actually holds.
      masterList.TryGetItem(Guid.Empty, nullSpec)
      Return nullSpec
    End If

  End Function

#End Region 'METHODS: NULL SPEC REQUEST GETTERS

#Region " METHODS: EDITOR "

  ''' <summary>
  ''' Runs when a ResultViewManager is reported as removed from an undoable list. It drops the same
  ''' item from _output2Save.
  ''' </summary>
  Private Sub me_RemovedResultViewer(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager))

    ' args.Item is the removed manager. Removing it here keeps _output2Save from holding a viewer
    ' the Driver no longer lists.
    Me._output2Save.Remove(args.Item)

  End Sub

  ''' <summary>
  ''' Load tiers are not specifications, but renames follow the same route: the cast tier, this
  ''' Driver, myLoadTiers and the label "Load Tier" go to the shared utility.
  ''' </summary>
  Private Sub loadTier_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                            ByVal args As Events.ModifyingValueEventArgs(Of String))
      ' Call UTILITY function
      UtilFuncs.entity_ChangingStringID(Of Guid, LoadTier)(DirectCast(who, LoadTier),
                                                           Me,
                                                           Me.myLoadTiers,
                                                           "Load Tier",
                                                           args)
  End Sub
  ''' <summary>
  ''' Handles a pending StringID change on a LineSpec. The sender, this Driver, the master line spec
  ''' collection and a label are passed with args to UtilFuncs.entity_ChangingStringID, which
  ''' receives the proposed value through args. This handler must be attached only to LineSpec
  ''' events, because the DirectCast throws for any other type.
  ''' </summary>
  Private Sub lineSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                        ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, LineSpec)(DirectCast(who, LineSpec),
                                                         Me,
                                                         Me.myLineSpecs,
                                                         "Line Specification",
                                                         args)
  End Sub

  ''' <summary>
  ''' Switch spec variant. The collection passed is mySwitchSpecs, so the new name is checked
  ''' against switch specs only.
  ''' </summary>
  Private Sub switchSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                          ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, SwitchSpec)(DirectCast(who, SwitchSpec),
                                                           Me,
                                                           Me.mySwitchSpecs,
                                                           "Switch Specification",
                                                           args)
  End Sub

  ''' <summary>
  ''' Diesel generator spec variant, paired with myDGenSpecs.
  ''' </summary>
  Private Sub dGenSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                        ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, DieselGeneratorSpec)(DirectCast(who, DieselGeneratorSpec),
                                                                    Me,
                                                                    Me.myDGenSpecs,
                                                                    "Diesel Generator Specification",
                                                                    args)
  End Sub

  ''' <summary>
  ''' Diesel tank spec variant, paired with myDTankSpecs.
  ''' </summary>
  Private Sub dTankSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                         ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, DieselTankSpec)(DirectCast(who, DieselTankSpec),
                                                               Me,
                                                               Me.myDTankSpecs,
                                                               "Diesel Tank Specification",
                                                               args)
  End Sub

  ''' <summary>
  ''' Propane tank spec variant, paired with myPTankSpecs.
  ''' </summary>
  Private Sub pTankSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                         ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, PropaneTankSpec)(DirectCast(who, PropaneTankSpec),
                                                                Me,
                                                                Me.myPTankSpecs,
                                                                "Propane Tank Specification",
                                                                args)
  End Sub

  ''' <summary>
  ''' Natural gas generator spec variant, paired with myNGGenSpecs.
  ''' </summary>
  Private Sub ngGenSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                         ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, NaturalGasGeneratorSpec)(DirectCast(who, NaturalGasGeneratorSpec),
                                                                        Me,
                                                                        Me.myNGGenSpecs,
                                                                        "Natural Gas Generator Specification",
                                                                        args)
  End Sub

  ''' <summary>
  ''' Propane generator spec variant, paired with myPGenSpecs.
  ''' </summary>
  Private Sub pGenSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                        ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, PropaneGeneratorSpec)(DirectCast(who, PropaneGeneratorSpec),
                                                                     Me,
                                                                     Me.myPGenSpecs,
                                                                     "Propane Generator Specification",
                                                                     args)
  End Sub


  ''' <summary>
  ''' Wind generator spec variant, paired with myWGenSpecs.
  ''' </summary>
  Private Sub wGenSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                        ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, WindGeneratorSpec)(DirectCast(who, WindGeneratorSpec),
                                                                  Me,
                                                                  Me.myWGenSpecs,
                                                                  "Wind Generator Specification",
                                                                  args)

  End Sub

  ''' <summary>
  ''' Hydro generator spec variant, paired with myHGenSpecs.
  ''' </summary>
  Private Sub hGenSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                        ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, HydroGeneratorSpec)(DirectCast(who, HydroGeneratorSpec),
                                                                   Me,
                                                                   Me.myHGenSpecs,
                                                                   "Hydro Generator Specification",
                                                                   args)

  End Sub

  ''' <summary>
  ''' Solar generator spec variant, paired with mySGenSpecs.
  ''' </summary>
  Private Sub sGenSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                        ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, SolarGeneratorSpec)(DirectCast(who, SolarGeneratorSpec),
                                                                   Me,
                                                                   Me.mySGenSpecs,
                                                                   "Solar Generator Specification",
                                                                   args)

  End Sub

  ''' <summary>
  ''' Battery spec variant, paired with myBatSpecs.
  ''' </summary>
  Private Sub batSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                       ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, BatterySpec)(DirectCast(who, BatterySpec),
                                                            Me,
                                                            Me.myBatSpecs,
                                                            "Battery Specification",
                                                            args)

  End Sub

  ''' <summary>
  ''' Inverter spec variant, paired with myInvSpecs.
  ''' </summary>
  Private Sub invSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                       ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, InverterSpec)(DirectCast(who, InverterSpec),
                                                             Me,
                                                             Me.myInvSpecs,
                                                             "Inverter Specification",
                                                             args)

  End Sub

  ''' <summary>
  ''' UPS spec variant. The cast type is UPSSpec, and the label spells the kind out in full.
  ''' </summary>
  Private Sub upsSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                       ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, UPSSpec)(DirectCast(who, UPSSpec),
                                                        Me,
                                                        Me.myUPSSpecs,
                                                        "Uninterruptible Power Supply Specification",
                                                        args)

  End Sub

  ''' <summary>
  ''' Transformer spec variant, paired with myTransSpecs.
  ''' </summary>
  Private Sub transSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                         ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, TransformerSpec)(DirectCast(who, TransformerSpec),
                                                                Me,
                                                                Me.myTransSpecs,
                                                                "Transformer Specification",
                                                                args)

  End Sub

  ''' <summary>
  ''' Water pump spec variant, paired with myWtrPumpSpecs.
  ''' </summary>
  Private Sub wtrPumpSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                           ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, WaterPumpSpec)(DirectCast(who, WaterPumpSpec),
                                                              Me,
                                                              Me.myWtrPumpSpecs,
                                                              "Water Pump Specification",
                                                              args)

  End Sub

  ''' <summary>
  ''' Water valve spec variant, paired with myWtrValveSpecs.
  ''' </summary>
  Private Sub wtrValveSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                            ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, WaterValveSpec)(DirectCast(who, WaterValveSpec),
                                                               Me,
                                                               Me.myWtrValveSpecs,
                                                               "Water Valve Specification",
                                                               args)

  End Sub

  ''' <summary>
  ''' Water tank spec variant. The cast type is WaterStorageTankSpec, but the label is "Water Tank
  ''' Specification".
  ''' </summary>
  Private Sub wtrTankSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                           ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, WaterStorageTankSpec)(DirectCast(who, WaterStorageTankSpec),
                                                                     Me,
                                                                     Me.myWtrTankSpecs,
                                                                     "Water Tank Specification",
                                                                     args)

  End Sub

  ''' <summary>
  ''' Water pipe spec variant, paired with myWtrPipeSpecs.
  ''' </summary>
  Private Sub wtrPipeSpec_ChangingStringID(ByVal who As Identified.IStringIdentified,
                                           ByVal args As Events.ModifyingValueEventArgs(Of String))

    UtilFuncs.entity_ChangingStringID(Of Guid, WaterPipeSpec)(DirectCast(who, WaterPipeSpec),
                                                              Me,
                                                              Me.myWtrPipeSpecs,
                                                              "Water Pipe Specification",
                                                              args)

  End Sub

  ''' <summary>
  ''' Copies the three columns every entity row shares. EntT is inferred as IEntity, so each lambda
  ''' reads through the interface.
  ''' </summary>
  Private Sub AssignEntityProperties(ByVal fromEnt As IEntity, ByVal toRow As DataRow)

    ' The row's table must contain a StringID column. Columns(name) yields Nothing for an unknown
    ' name, and indexing the row with Nothing then fails.
    ExecutePropAssign("StringID", fromEnt, toRow, Function(ent) ent.StringID)
    ExecutePropAssign("Notes", fromEnt, toRow, Function(ent) ent.Notes)
    ' GUID is written like the other values, so an unchanged key leaves the cell untouched.
    ExecutePropAssign("GUID", fromEnt, toRow, Function(ent) ent.GUID)

  End Sub

  ''' <summary>
  ''' Writes one value into the named column of toRow only when the cell is DBNull or holds a
  ''' different value. Skipping equal values means no DataTable column-change events fire for that
  ''' cell. EntT and ValT are inferred from the arguments, so one method serves both IEntity and
  ''' Specification callers.
  ''' </summary>
  Private Shared Sub ExecutePropAssign(Of EntT, ValT)(ByVal colName As String,
                                                      ByVal fromSpec As EntT,
                                                      ByVal toRow As DataRow,
                                                      ByVal specValFunc As Func(Of EntT, ValT))

    ' Setup
    Dim toCol = toRow.Table.Columns(colName)

    ' get value
    Dim curValO = toRow.Item(toCol)
    ' newValO is the boxed result of the selector. The comparison below uses Object.Equals on
    ' boxed values, so the type matters as well as the number. For example, a stored Double 5.0
    ' against a new Double 5.0 is equal and nothing is written, while a stored Integer 5 against a
    ' Double 5.0 is not equal and is overwritten.
    Dim newValO = specValFunc.Invoke(fromSpec)

    ' Check for value assignment
    If curValO Is DBNull.Value OrElse Not curValO.Equals(newValO) Then
      ' Only reached for a DBNull cell or a changed value. A cell that was DBNull is always
      ' written, even when the new value matches nothing stored.
      toRow.Item(toCol) = newValO
    End If

  End Sub

  ''' <summary>
  ''' Fills a spec row by first applying the shared entity columns, then the five spec-level
  ''' columns. The row's table therefore needs all eight columns.
  ''' </summary>
  Private Sub AssignSpecProperties(ByVal fromSpec As Specification, ByVal toRow As DataRow)

    ' Runs first so the identity columns are set before the spec values. A Specification can be
    ' passed where IEntity is expected, so no cast is needed.
    AssignEntityProperties(fromSpec, toRow)
    ExecutePropAssign("Volume", fromSpec, toRow, Function(spec) spec.Volume)
    ExecutePropAssign("Cost", fromSpec, toRow, Function(spec) spec.Cost)
    ExecutePropAssign("OpCost", fromSpec, toRow, Function(spec) spec.OperationalCost)
    ExecutePropAssign("Weight", fromSpec, toRow, Function(spec) spec.Weight)
    ' UnitSystem is stored as the spec returns it. Because of the Equals check, it is rewritten
    ' only when the boxed value differs from the cell.
    ExecutePropAssign("UnitSystem", fromSpec, toRow, Function(spec) spec.UnitSystem)

  End Sub


#End Region 'METHODS: EDITOR

End Class
