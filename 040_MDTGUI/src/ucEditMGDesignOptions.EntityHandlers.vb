#Region "Imports"

Imports Common.MDT_AC

Imports C1.Win.C1FlexGrid

Imports Common.DatabaseAccess
Imports Common.Files
Imports Common.Events

Imports MDT.Tools

Imports C1.Win.C1Chart

Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Imports Common.MDT_AC.Enumerations
Imports Common.Time
Imports MDT.GUI.Tools.Fonts
Imports MDT.Extensions
#End Region

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

#Region "Bus Option"

    'Handle all the relevant events of the bus option.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add bus to the handler tools.
    Protected Overridable Sub AddBusOptionHandlers(ByVal bdo As BusDesignOption)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If bdo IsNot Nothing Then
            ' The option's own values are hooked first, then its Bus, then its lists and each
            ' piece of equipment. RemoveBusOptionHandlers walks the same steps, so any step
            ' added here needs a matching step there, or the control keeps receiving events
            ' from an option it no longer edits.
            UtilFuncs.AddAllAffiliatedValueEvents(bdo, Me)
            ' DirectCast throws InvalidCastException when the option is not a BusEntity, so
            ' only bus-based options may be passed in. The Bus may be Nothing, and then only
            ' the option, its lists and its equipment are tracked.
            Dim bdoBus As Bus = DirectCast(bdo, BusEntity).Bus
            If bdoBus IsNot Nothing Then
                ' The option and its Bus are distinct objects, so values on the Bus need their
                ' own subscription alongside the option's.
                UtilFuncs.AddAllAffiliatedValueEvents(bdoBus, Me)
            End If

            'Keep this out here. Slightly simpler than in-line.
            Call UtilFuncs.AddAllListChangeEvents(bdo, Me, "DieselGenerator",
                                                         "NaturalGasGenerator",
                                                         "SolarGenerator",
                                                         "WindGenerator",
                                                         "HydroGenerator",
                                                         "Battery",
                                                         "Inverter",
                                                         "UninterruptiblePowerSupply",
                                                         "LoadSection")
            ' The list names just above are plain strings, so the compiler does not catch a
            ' renamed list member, and RemoveBusOptionHandlers must pass the same names. Each
            ' AddHandler adds one more delegate, so attaching the same option twice makes
            ' every handler run twice until it is removed twice.
            AddHandler bdo.AddedDieselGenerator, AddressOf bdo_AddedDieselGenerator
            AddHandler bdo.RemovedDieselGenerator, AddressOf bdo_RemovedDieselGenerator

            AddHandler bdo.AddedPropaneGenerator, AddressOf bdo_AddedPropaneGenerator
            AddHandler bdo.RemovedPropaneGenerator, AddressOf bdo_RemovedPropaneGenerator

            AddHandler bdo.AddedNaturalGasGenerator, AddressOf bdo_AddedNaturalGasGenerator
            AddHandler bdo.RemovedNaturalGasGenerator, AddressOf bdo_RemovedNaturalGasGenerator

            AddHandler bdo.AddedSolarGenerator, AddressOf bdo_AddedSolarGenerator
            AddHandler bdo.RemovedSolarGenerator, AddressOf bdo_RemovedSolarGenerator

            AddHandler bdo.AddedWindGenerator, AddressOf bdo_AddedWindGenerator
            AddHandler bdo.RemovedWindGenerator, AddressOf bdo_RemovedWindGenerator

            AddHandler bdo.AddedHydroGenerator, AddressOf bdo_AddedHydroGenerator
            AddHandler bdo.RemovedHydroGenerator, AddressOf bdo_RemovedHydroGenerator

            AddHandler bdo.AddedBattery, AddressOf bdo_AddedBattery
            AddHandler bdo.RemovedBattery, AddressOf bdo_RemovedBattery

            AddHandler bdo.AddedInverter, AddressOf bdo_AddedInverter
            AddHandler bdo.RemovedInverter, AddressOf bdo_RemovedInverter

            AddHandler bdo.AddedUninterruptiblePowerSupply, AddressOf bdo_AddedUPS
            AddHandler bdo.RemovedUninterruptiblePowerSupply, AddressOf bdo_RemovedUPS

            AddHandler bdo.AddedLoadSection, AddressOf bdo_AddedLoadSection
            AddHandler bdo.RemovedLoadSection, AddressOf bdo_RemovedLoadSection

            ' These loops reach only the items in the lists at this moment, and an empty list
            ' attaches nothing. A list that is Nothing makes For Each throw
            ' NullReferenceException. Items that are Nothing are skipped by the guard in each
            ' per-item method.
            For Each dg In bdo.DieselGenerators
                AddDieselGeneratorHandlers(dg)
            Next

            For Each pg In bdo.PropaneGenerators
                AddPropaneGeneratorHandlers(pg)
            Next

            For Each ng In bdo.NaturalGasGenerators
                AddNaturalGasGeneratorHandlers(ng)
            Next

            For Each wg In bdo.WindGenerators
                AddWindGeneratorHandlers(wg)
            Next

            For Each hg In bdo.HydroGenerators
                AddHydroGeneratorHandlers(hg)
            Next

            For Each sg In bdo.SolarGenerators
                AddSolarGeneratorHandlers(sg)
            Next

            For Each b In bdo.Batteries
                AddBatteryHandlers(b)
            Next

            For Each i In bdo.Inverters
                AddInverterHandlers(i)
            Next

            For Each ups In bdo.UninterruptiblePowerSupplies
                AddUPSHandlers(ups)
            Next

            For Each ls In bdo.LoadSections
                AddLoadSectionHandlers(ls)
            Next

        End If

    End Sub

    'Remove bus from the handler tools.
    Protected Overridable Sub RemoveBusOptionHandlers(ByVal bdo As BusDesignOption)

        'Keep trying to remove it from every field, and if it happens to be null it does nothing.
        If bdo IsNot Nothing Then
            ' The Bus is read again at removal time, so this detaches from whatever Bus the
            ' option holds now. Detach before the option's Bus is replaced, or the earlier Bus
            ' keeps this control's handlers.
            UtilFuncs.RemoveAllAffiliatedValueEvents(bdo, Me)
            Dim bdoBus As Bus = DirectCast(bdo, BusEntity).Bus
            If bdoBus IsNot Nothing Then
                UtilFuncs.RemoveAllAffiliatedValueEvents(bdoBus, Me)
            End If

            'Keep this line out here. Slightly simpler than in-line.
            Call UtilFuncs.RemoveAllListChangeEvents(bdo, Me, "DieselGenerator",
                                                         "NaturalGasGenerator",
                                                         "SolarGenerator",
                                                         "WindGenerator",
                                                         "HydroGenerator",
                                                         "Battery",
                                                         "Inverter",
                                                         "UninterruptiblePowerSupply",
                                                         "LoadSection")
            ' For ordinary events, RemoveHandler takes off one matching delegate and leaves
            ' the event unchanged when none is attached. Calling this on an option that was
            ' never attached therefore changes nothing.
            RemoveHandler bdo.AddedDieselGenerator, AddressOf bdo_AddedDieselGenerator
            RemoveHandler bdo.RemovedDieselGenerator, AddressOf bdo_RemovedDieselGenerator

            RemoveHandler bdo.AddedPropaneGenerator, AddressOf bdo_AddedPropaneGenerator
            RemoveHandler bdo.RemovedPropaneGenerator, AddressOf bdo_RemovedPropaneGenerator

            RemoveHandler bdo.AddedNaturalGasGenerator, AddressOf bdo_AddedNaturalGasGenerator
            RemoveHandler bdo.RemovedNaturalGasGenerator, AddressOf bdo_RemovedNaturalGasGenerator

            RemoveHandler bdo.AddedSolarGenerator, AddressOf bdo_AddedSolarGenerator
            RemoveHandler bdo.RemovedSolarGenerator, AddressOf bdo_RemovedSolarGenerator

            RemoveHandler bdo.AddedWindGenerator, AddressOf bdo_AddedWindGenerator
            RemoveHandler bdo.RemovedWindGenerator, AddressOf bdo_RemovedWindGenerator

            RemoveHandler bdo.AddedHydroGenerator, AddressOf bdo_AddedHydroGenerator
            RemoveHandler bdo.RemovedHydroGenerator, AddressOf bdo_RemovedHydroGenerator

            RemoveHandler bdo.AddedBattery, AddressOf bdo_AddedBattery
            RemoveHandler bdo.RemovedBattery, AddressOf bdo_RemovedBattery

            RemoveHandler bdo.AddedInverter, AddressOf bdo_AddedInverter
            RemoveHandler bdo.RemovedInverter, AddressOf bdo_RemovedInverter

            RemoveHandler bdo.AddedUninterruptiblePowerSupply, AddressOf bdo_AddedUPS
            RemoveHandler bdo.RemovedUninterruptiblePowerSupply, AddressOf bdo_RemovedUPS

            RemoveHandler bdo.AddedLoadSection, AddressOf bdo_AddedLoadSection
            RemoveHandler bdo.RemovedLoadSection, AddressOf bdo_RemovedLoadSection

            ' The equipment must still be in the option's lists when this runs. An item taken
            ' out of a list before detaching is not reached here and keeps this control's
            ' handlers.
            For Each dg In bdo.DieselGenerators
                RemoveDieselGeneratorHandlers(dg)
            Next

            For Each pg In bdo.PropaneGenerators
                RemovePropaneGeneratorHandlers(pg)
            Next

            For Each ng In bdo.NaturalGasGenerators
                RemoveNaturalGasGeneratorHandlers(ng)
            Next

            For Each wg In bdo.WindGenerators
                RemoveWindGeneratorHandlers(wg)
            Next

            For Each hg In bdo.HydroGenerators
                RemoveHydroGeneratorHandlers(hg)
            Next

            For Each sg In bdo.SolarGenerators
                RemoveSolarGeneratorHandlers(sg)
            Next

            For Each b In bdo.Batteries
                RemoveBatteryHandlers(b)
            Next

            For Each i In bdo.Inverters
                RemoveInverterHandlers(i)
            Next

            For Each ups In bdo.UninterruptiblePowerSupplies
                RemoveUPSHandlers(ups)
            Next

            For Each ls In bdo.LoadSections
                RemoveLoadSectionHandlers(ls)
            Next

        End If

    End Sub

#Region "Add"

#End Region

#End Region

#Region "Node Insertion Option"

    ''' <summary>
    ''' Node insertion options are given value tracking only, with no list names and no per-item
    ''' loops. A Nothing option is ignored.
    ''' </summary>
    Protected Overridable Sub AddNodeInsertionHandlers(ByVal ni As MicrogridDesignOptionNodeInsertion)

        If ni IsNot Nothing Then
            UtilFuncs.AddAllAffiliatedValueEvents(ni, Me)
        End If

    End Sub

    'Remove node insertion from the handler tools.
    Protected Overridable Sub RemoveNodeInsertionHandlers(ByVal ni As MicrogridDesignOptionNodeInsertion)

        ' This mirrors AddNodeInsertionHandlers step for step, and a Nothing option is
        ' ignored.
        If ni IsNot Nothing Then
            UtilFuncs.RemoveAllAffiliatedValueEvents(ni, Me)
        End If

    End Sub

#Region "Remove"

#End Region

#End Region

#Region "Supporting Equipment"

    '-----------------------------------------------------------------------------------------------------------------
#Region "Diesel Tank"

    'Handle all the relevant events of the tank option.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add tank to the handler tools.
    Protected Overridable Sub AddDieselTankHandlers(ByVal t As DieselTank)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If t IsNot Nothing Then
            ' "Specification" is passed by name as a string, so RemoveDieselTankHandlers must
            ' pass the identical name to detach the same list.
            UtilFuncs.AddAllListChangeEvents(t, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(t, Me)

            'Tanks have no children.

        End If

    End Sub

    'Remove tank from the handler tools.
    Protected Overridable Sub RemoveDieselTankHandlers(ByVal t As DieselTank)

        'Keep trying to remove tank from every field, and if it happens to be null it does nothing.
        If t IsNot Nothing Then
            ' The list name and the steps match AddDieselTankHandlers, so a tank attached
            ' there is fully detached here.
            UtilFuncs.RemoveAllListChangeEvents(t, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(t, Me)

            'Tanks have no children.

        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Propane Tank"

    'Handle all the relevant events of the tank option.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add tank to the handler tools.
    Protected Overridable Sub AddPropaneTankHandlers(ByVal t As PropaneTank)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If t IsNot Nothing Then
            ' "Specification" is passed by name as a string, so RemovePropaneTankHandlers must
            ' pass the identical name.
            UtilFuncs.AddAllListChangeEvents(t, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(t, Me)

            'Tanks have no children.

        End If

    End Sub

    'Remove tank from the handler tools.
    Protected Overridable Sub RemovePropaneTankHandlers(ByVal t As PropaneTank)

        'Keep trying to remove tank from every field, and if it happens to be null it does nothing.
        If t IsNot Nothing Then
            ' The list name and the steps match AddPropaneTankHandlers, so both stay in step.
            UtilFuncs.RemoveAllListChangeEvents(t, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(t, Me)

            'Tanks have no children.

        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Node"

    'Handle all the relevant events of the bus option.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add bus to the handler tools.
    Protected Overridable Sub AddNodeHandlers(ByVal t As Node)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If t IsNot Nothing Then
            ' Nodes get value tracking only, with no Specification list and no unreliable or
            ' fragile handlers, unlike switches and lines.
            UtilFuncs.AddAllAffiliatedValueEvents(t, Me)

            'Buses have no children.

        End If

    End Sub

    'Remove bus from the handler tools.
    Protected Overridable Sub RemoveNodeHandlers(ByVal t As Node)

        If t IsNot Nothing Then
            ' This mirrors AddNodeHandlers, and a Nothing node is ignored.
            UtilFuncs.RemoveAllAffiliatedValueEvents(t, Me)

            'Buses have no children.

        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Switch"

    'Handle all the relevant events of the switch.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add switch to the handler tools.
    Protected Overridable Sub AddSwitchHandlers(ByVal sw As Switch)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If sw IsNot Nothing Then
            ' Switches get the unreliable and fragile handlers, the Specification list and
            ' their own values. RemoveSwitchHandlers takes these off in the same order, so any
            ' change here needs the same change there.
            Call AddUnreliableHandlers(sw)
            Call AddFragileHandlers(sw)
            UtilFuncs.AddAllListChangeEvents(sw, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(sw, Me)
        End If

    End Sub

    'Remove switch from the handler tools.
    Protected Overridable Sub RemoveSwitchHandlers(ByVal sw As Switch)

        If sw IsNot Nothing Then
            ' The steps and the list name match AddSwitchHandlers, so a switch attached there
            ' is fully detached here.
            Call RemoveUnreliableHandlers(sw)
            Call RemoveFragileHandlers(sw)
            UtilFuncs.RemoveAllListChangeEvents(sw, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(sw, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Line"

    'Handle all the relevant events of the line.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add line to the handler tools.
    Protected Overridable Sub AddLineHandlers(ByVal l As Line)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If l IsNot Nothing Then
            ' Lines get the same four subscriptions as switches: unreliable, fragile, the
            ' Specification list and their own values.
            Call AddUnreliableHandlers(l)
            Call AddFragileHandlers(l)
            UtilFuncs.AddAllListChangeEvents(l, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(l, Me)
        End If

    End Sub

    'Remove line from the handler tools.
    Protected Overridable Sub RemoveLineHandlers(ByVal l As Line)

        If l IsNot Nothing Then
            ' The steps and the list name match AddLineHandlers, so both stay in step.
            Call RemoveUnreliableHandlers(l)
            Call RemoveFragileHandlers(l)
            UtilFuncs.RemoveAllListChangeEvents(l, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(l, Me)
        End If

    End Sub

#End Region
#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Power Sources"
#Region "Diesel Generator"

    'Handle all the relevant events of the gen.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add gen to the handler tools.
    Protected Overridable Sub AddDieselGeneratorHandlers(ByVal gen As DieselGenerator)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If gen IsNot Nothing Then
            ' Diesel generators pass "Tank" as well as "Specification" for list change
            ' tracking. Natural gas, wind, hydro and solar generators pass only
            ' "Specification".
            Call AddUnreliableHandlers(gen)
            Call AddFragileHandlers(gen)
            UtilFuncs.AddAllListChangeEvents(gen, Me, "Specification", "Tank")
            UtilFuncs.AddAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

    'Remove gen from the handler tools.
    Protected Overridable Sub RemoveDieselGeneratorHandlers(ByVal gen As DieselGenerator)

        If gen IsNot Nothing Then
            Call RemoveUnreliableHandlers(gen)
            Call RemoveFragileHandlers(gen)
            ' Both list names must stay identical to those in AddDieselGeneratorHandlers, or
            ' the Tank or Specification list keeps this control's handler.
            UtilFuncs.RemoveAllListChangeEvents(gen, Me, "Specification", "Tank")
            UtilFuncs.RemoveAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Propane Generator"

    'Handle all the relevant events of the gen.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add gen to the handler tools.
    Protected Overridable Sub AddPropaneGeneratorHandlers(ByVal gen As PropaneGenerator)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If gen IsNot Nothing Then
            ' Propane generators pass "Tank" as well as "Specification", the same as diesel
            ' generators.
            Call AddUnreliableHandlers(gen)
            Call AddFragileHandlers(gen)
            UtilFuncs.AddAllListChangeEvents(gen, Me, "Specification", "Tank")
            UtilFuncs.AddAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

    'Remove gen from the handler tools.
    Protected Overridable Sub RemovePropaneGeneratorHandlers(ByVal gen As PropaneGenerator)

        If gen IsNot Nothing Then
            Call RemoveUnreliableHandlers(gen)
            Call RemoveFragileHandlers(gen)
            ' Both list names must stay identical to those in AddPropaneGeneratorHandlers.
            UtilFuncs.RemoveAllListChangeEvents(gen, Me, "Specification", "Tank")
            UtilFuncs.RemoveAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Natural Gas Generator"

    'Handle all the relevant events of the gen.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add gen to the handler tools.
    Protected Overridable Sub AddNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If gen IsNot Nothing Then
            ' Natural gas generators pass only "Specification" for list change tracking, with
            ' no "Tank".
            Call AddUnreliableHandlers(gen)
            Call AddFragileHandlers(gen)
            UtilFuncs.AddAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

    'Remove gen from the handler tools.
    Protected Overridable Sub RemoveNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)

        If gen IsNot Nothing Then
            Call RemoveUnreliableHandlers(gen)
            Call RemoveFragileHandlers(gen)
            ' The list name must stay identical to the one in AddNaturalGasGeneratorHandlers.
            UtilFuncs.RemoveAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Wind Generator"

    'Handle all the relevant events of the gen.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add gen to the handler tools.
    Protected Overridable Sub AddWindGeneratorHandlers(ByVal gen As WindGenerator)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If gen IsNot Nothing Then
            ' Wind generators pass only "Specification" for list change tracking.
            Call AddUnreliableHandlers(gen)
            Call AddFragileHandlers(gen)
            UtilFuncs.AddAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

    'Remove gen from the handler tools.
    Protected Overridable Sub RemoveWindGeneratorHandlers(ByVal gen As WindGenerator)

        If gen IsNot Nothing Then
            Call RemoveUnreliableHandlers(gen)
            Call RemoveFragileHandlers(gen)
            ' The list name must stay identical to the one in AddWindGeneratorHandlers.
            UtilFuncs.RemoveAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Hydro Generator"

    'Handle all the relevant events of the gen.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add gen to the handler tools.
    Protected Overridable Sub AddHydroGeneratorHandlers(ByVal gen As HydroGenerator)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If gen IsNot Nothing Then
            ' Hydro generators pass only "Specification" for list change tracking.
            Call AddUnreliableHandlers(gen)
            Call AddFragileHandlers(gen)
            UtilFuncs.AddAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

    'Remove gen from the handler tools.
    Protected Overridable Sub RemoveHydroGeneratorHandlers(ByVal gen As HydroGenerator)

        If gen IsNot Nothing Then
            Call RemoveUnreliableHandlers(gen)
            Call RemoveFragileHandlers(gen)
            ' The list name must stay identical to the one in AddHydroGeneratorHandlers.
            UtilFuncs.RemoveAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Solar Generator"

    'Handle all the relevant events of the gen.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add gen to the handler tools.
    Protected Overridable Sub AddSolarGeneratorHandlers(ByVal gen As SolarGenerator)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If gen IsNot Nothing Then
            ' Solar generators pass only "Specification" for list change tracking.
            Call AddUnreliableHandlers(gen)
            Call AddFragileHandlers(gen)
            UtilFuncs.AddAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

    'Remove gen from the handler tools.
    Protected Overridable Sub RemoveSolarGeneratorHandlers(ByVal gen As SolarGenerator)

        If gen IsNot Nothing Then
            Call RemoveUnreliableHandlers(gen)
            Call RemoveFragileHandlers(gen)
            ' The list name must stay identical to the one in AddSolarGeneratorHandlers.
            UtilFuncs.RemoveAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(gen, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#End Region
#Region "Power Storage/Transfer"
#Region "Battery"

    'Handle all the relevant events of the bat.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add bat to the handler tools.
    Protected Overridable Sub AddBatteryHandlers(ByVal bat As Battery)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If bat IsNot Nothing Then
            ' Batteries get the unreliable and fragile handlers, the Specification list and
            ' their own values, the same set as the generators.
            Call AddUnreliableHandlers(bat)
            Call AddFragileHandlers(bat)
            UtilFuncs.AddAllListChangeEvents(bat, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(bat, Me)
        End If

    End Sub

    'Remove bat from the handler tools.
    Protected Overridable Sub RemoveBatteryHandlers(ByVal bat As Battery)

        If bat IsNot Nothing Then
            Call RemoveUnreliableHandlers(bat)
            Call RemoveFragileHandlers(bat)
            ' The list name and the order of steps must stay identical to those in
            ' AddBatteryHandlers.
            UtilFuncs.RemoveAllListChangeEvents(bat, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(bat, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "Inverter"

    'Handle all the relevant events of the inv.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add inv to the handler tools.
    Protected Overridable Sub AddInverterHandlers(ByVal inv As Inverter)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If inv IsNot Nothing Then
            ' Inverters get the unreliable and fragile handlers, the Specification list and
            ' their own values.
            Call AddUnreliableHandlers(inv)
            Call AddFragileHandlers(inv)
            UtilFuncs.AddAllListChangeEvents(inv, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(inv, Me)
        End If

    End Sub

    'Remove inv from the handler tools.
    Protected Overridable Sub RemoveInverterHandlers(ByVal inv As Inverter)

        If inv IsNot Nothing Then
            Call RemoveUnreliableHandlers(inv)
            Call RemoveFragileHandlers(inv)
            ' The list name and the order of steps must stay identical to those in
            ' AddInverterHandlers.
            UtilFuncs.RemoveAllListChangeEvents(inv, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(inv, Me)
        End If

    End Sub

#End Region
    '-----------------------------------------------------------------------------------------------------------------
#Region "UPS"

    'Handle all the relevant events of the ups.
    'Keeping this in the fields region makes it easier to keep track of.
    'It also enables some simple stuff such as collapsible regions.

    'Add ups to the handler tools.
    Protected Overridable Sub AddUPSHandlers(ByVal ups As UninterruptiblePowerSupply)

        'Keep trying to add it to every field, and if it happens to be null it does nothing.
        If ups IsNot Nothing Then
            ' Uninterruptible power supplies get the unreliable and fragile handlers, the
            ' Specification list and their own values. Calling this twice for the same item
            ' doubles every handler.
            Call AddUnreliableHandlers(ups)
            Call AddFragileHandlers(ups)
            UtilFuncs.AddAllListChangeEvents(ups, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(ups, Me)
        End If

    End Sub

#End Region
#End Region

End Class
