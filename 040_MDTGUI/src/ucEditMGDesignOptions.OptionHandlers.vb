' Keeps this control subscribed to the events of the microgrid design option it edits and of that
' option's child equipment. AddOptionHandlers attaches value, list and realization events to the
' option, then walks the option's existing bus options, node insertions, transformers, tanks,
' lines and switches to attach theirs, and RemoveOptionHandlers detaches the same set. While
' attached, the mdo_ handlers pass each added or removed item to its Add or Remove helper, so
' later members gain or lose subscriptions. The bdo_ handlers do the same for a bus option's
' generators, batteries, inverters, UPS units and load sections. Both calls should be paired on
' the same option object so no delegates outlive the editing.
Imports System.Linq
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports MDT.ExceptionExtensions
Imports tmo = TransformerModelObjects
Imports C1.Framework
Imports Common.Events
Imports MDT.Reliability
Imports Common
Imports MDT.PRM

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl

#Region "Properties"

#Region "Affiliated Controls"

#End Region 'Affiliated Controls

#End Region 'Properties

#Region "Event Handlers"

#Region "Helper Methods"

#Region "Design Option Handlers"

    ''' <summary>
    ''' Adds Handlers for the Microgrid Design Option
    ''' </summary>
    ''' <param name="mdo"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddOptionHandlers(ByVal mdo As MicrogridDesignOption)
        ' A Nothing option means there is nothing to edit, so the method returns without
        ' subscribing anything; RemoveOptionHandlers has the same guard, so both can be called
        ' with Nothing.
        If Not mdo Is Nothing Then
            AddAllAffiliatedValueEvents(mdo, Me)
            ' The options grid's bound name and notes cells change these, which the checks read.
            AddAllValueChangeEvents(mdo, Me, "StringID", "Notes")
            ' These list names must match the ones passed in RemoveOptionHandlers exactly; a name
            ' added here but not there leaves that list's events pointing at this control after
            ' the option is detached.
            AddAllListChangeEvents(mdo, Me, "Transformer", "Switch", "Line", "DieselTank", "ThermalLoad", "Node", "BusDesignOption", "NodeInsertion", "PropaneTank")

            'Connect the MDO list change
            AddHandler mdo.AddedTransformer, AddressOf mdo_AddedTransformer
            ' Each Added/Removed pair keeps per-item subscriptions in step with the option's lists
            ' after this call: an added transformer, for example, gets AddTransformerHandlers and
            ' a removed one gets RemoveTransformerHandlers.
            AddHandler mdo.RemovedTransformer, AddressOf mdo_RemovedTransformer
            AddHandler mdo.AddedSwitch, AddressOf mdo_AddedSwitch
            AddHandler mdo.RemovedSwitch, AddressOf mdo_RemovedSwitch
            AddHandler mdo.AddedLine, AddressOf mdo_AddedLine
            AddHandler mdo.RemovedLine, AddressOf mdo_RemovedLine
            AddHandler mdo.AddedDieselTank, AddressOf mdo_AddedDieselTank
            AddHandler mdo.RemovedDieselTank, AddressOf mdo_RemovedDieselTank
            AddHandler mdo.AddedPropaneTank, AddressOf mdo_AddedPropaneTank
            AddHandler mdo.RemovedPropaneTank, AddressOf mdo_RemovedPropaneTank
            AddHandler mdo.AddedThermalLoad, AddressOf mdo_AddedThermalLoad
            AddHandler mdo.RemovedThermalLoad, AddressOf mdo_RemovedThermalLoad
            AddHandler mdo.AddedNode, AddressOf mdo_AddedNode
            AddHandler mdo.RemovedNode, AddressOf mdo_RemovedNode
            AddHandler mdo.AddedBusDesignOption, AddressOf mdo_AddedBusDesignOption
            AddHandler mdo.RemovedBusDesignOption, AddressOf mdo_RemovedBusDesignOption
            AddHandler mdo.AddedNodeInsertion, AddressOf mdo_AddedNodeInsertion
            AddHandler mdo.RemovedNodeInsertion, AddressOf mdo_RemovedNodeInsertion
            ' Subscribed separately from the realization handlers below; RemoveOptionHandlers
            ' detaches it just after RemoveRealizationHandlers.
            AddHandler mdo.PreviousRealizationsInvalidated, AddressOf mdo_PreviousRealizationsInvalidated

            ' RemoveOptionHandlers calls RemoveRealizationHandlers with the same option to undo
            ' this.
            AddRealizationHandlers(mdo)

            'Add handlers to all the sub-existing nodes
            For Each bdo In mdo.BusOptions
                ' The Added events above fire only for items added from now on, so items already
                ' in the option must be walked here, or they would never get handlers.
                AddBusOptionHandlers(bdo)
            Next

            For Each mni In mdo.NodeInsertions
                ' Node insertions are kept in their own list, so they need their own loop as well
                ' as the bus options.
                AddNodeInsertionHandlers(mni)
            Next

            'add handlers to all the sub-existing nodes
            For Each t In mdo.Transformers
                ' Each transformer gets the unreliable, fragile, specification-list and
                ' affiliated-value subscriptions from AddTransformerHandlers.
                AddTransformerHandlers(t)
            Next

            For Each td In mdo.DieselTanks
                ' Diesel and propane tanks are separate lists with separate helpers, so each needs
                ' its own loop.
                AddDieselTankHandlers(td)
            Next

            For Each tp In mdo.PropaneTanks
                AddPropaneTankHandlers(tp)
            Next

            For Each l In mdo.Lines
                ' Lines and switches are handled the same way, one helper call per existing item.
                AddLineHandlers(l)
            Next

            For Each s In mdo.Switches
                ' Existing nodes and thermal loads are not walked here; AddNodeHandlers runs only
                ' from mdo_AddedNode, and the thermal load handlers do nothing.
                AddSwitchHandlers(s)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Removes handlers for the microgrid design option
    ''' </summary>
    ''' <param name="mdo"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveOptionHandlers(ByVal mdo As MicrogridDesignOption)
        ' Mirrors AddOptionHandlers step for step, so an option detached here stops calling this
        ' control.
        If Not mdo Is Nothing Then
            RemoveAllAffiliatedValueEvents(mdo, Me)
            RemoveAllValueChangeEvents(mdo, Me, "StringID", "Notes")
            ' Same list names as in AddOptionHandlers; keep the two in step.
            RemoveAllListChangeEvents(mdo, Me, "Transformer", "Switch", "Line", "DieselTank", "ThermalLoad", "Node", "BusDesignOption", "NodeInsertion", "PropaneTank")

            'Disconnect the MDO list change
            RemoveHandler mdo.AddedTransformer, AddressOf mdo_AddedTransformer
            ' Event sources hold references to their handlers, so any pair left attached keeps
            ' this control reachable and still reacting to an option it no longer shows.
            RemoveHandler mdo.RemovedTransformer, AddressOf mdo_RemovedTransformer
            RemoveHandler mdo.AddedSwitch, AddressOf mdo_AddedSwitch
            RemoveHandler mdo.RemovedSwitch, AddressOf mdo_RemovedSwitch
            RemoveHandler mdo.AddedLine, AddressOf mdo_AddedLine
            RemoveHandler mdo.RemovedLine, AddressOf mdo_RemovedLine
            RemoveHandler mdo.AddedDieselTank, AddressOf mdo_AddedDieselTank
            RemoveHandler mdo.RemovedDieselTank, AddressOf mdo_RemovedDieselTank
            RemoveHandler mdo.AddedPropaneTank, AddressOf mdo_AddedPropaneTank
            RemoveHandler mdo.RemovedPropaneTank, AddressOf mdo_RemovedPropaneTank
            RemoveHandler mdo.AddedThermalLoad, AddressOf mdo_AddedThermalLoad
            RemoveHandler mdo.RemovedThermalLoad, AddressOf mdo_RemovedThermalLoad
            RemoveHandler mdo.AddedNode, AddressOf mdo_AddedNode
            RemoveHandler mdo.RemovedNode, AddressOf mdo_RemovedNode
            RemoveHandler mdo.AddedBusDesignOption, AddressOf mdo_AddedBusDesignOption
            RemoveHandler mdo.RemovedBusDesignOption, AddressOf mdo_RemovedBusDesignOption
            RemoveHandler mdo.AddedNodeInsertion, AddressOf mdo_AddedNodeInsertion
            RemoveHandler mdo.RemovedNodeInsertion, AddressOf mdo_RemovedNodeInsertion

            ' Undoes AddRealizationHandlers for this option.
            RemoveRealizationHandlers(mdo)

            ' Counterpart of the subscription made in AddOptionHandlers.
            RemoveHandler mdo.PreviousRealizationsInvalidated, AddressOf mdo_PreviousRealizationsInvalidated

            'Remove handlers from all the sub-existing nodes
            For Each bdo In mdo.BusOptions
                ' Children still in the option are detached here because no Removed event fires
                ' for them when the whole option is let go.
                RemoveBusOptionHandlers(bdo)
            Next

            For Each mni In mdo.NodeInsertions
                RemoveNodeInsertionHandlers(mni)
            Next

            'remove handlers from all the sub-existing nodes
            For Each t In mdo.Transformers
                ' Undoes AddTransformerHandlers for each transformer still in the option.
                RemoveTransformerHandlers(t)
            Next

            For Each td In mdo.DieselTanks
                RemoveDieselTankHandlers(td)
            Next

            For Each tp In mdo.PropaneTanks
                RemovePropaneTankHandlers(tp)
            Next

            For Each l In mdo.Lines
                RemoveLineHandlers(l)
            Next

            For Each s In mdo.Switches
                ' Switches are the last existing children detached, as they were the last
                ' attached.
                RemoveSwitchHandlers(s)
            Next

        End If
    End Sub

#End Region 'Design Option Handlers

#Region "MDO List Change Handlers"

    ''' <summary>
    ''' Each forwarding handler ignores the sender and passes only args.Item to the matching Add or
    ''' Remove helper, so subscriptions follow list membership.
    ''' </summary>
    Protected Sub mdo_AddedTransformer(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Transformer))
        AddTransformerHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedTransformer(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Transformer))
        RemoveTransformerHandlers(args.Item)
    End Sub

    Protected Sub mdo_AddedSwitch(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Switch))
        AddSwitchHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedSwitch(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Switch))
        RemoveSwitchHandlers(args.Item)
    End Sub

    Protected Sub mdo_AddedLine(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Line))
        AddLineHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedLine(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Line))
        RemoveLineHandlers(args.Item)
    End Sub

    Protected Sub mdo_AddedDieselTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
        AddDieselTankHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedDieselTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of DieselTank))
        RemoveDieselTankHandlers(args.Item)
    End Sub

    Protected Sub mdo_AddedPropaneTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        AddPropaneTankHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedPropaneTank(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneTank))
        RemovePropaneTankHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' Thermal loads get no per-item handlers, so their add and remove events are accepted and
    ''' ignored.
    ''' </summary>
    Protected Sub mdo_AddedThermalLoad(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of ThermalLoad))
        'Nothing to do here currently
    End Sub

    Protected Sub mdo_RemovedThermalLoad(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of ThermalLoad))
        'Nothing to do here currently
    End Sub

    ''' <summary>
    ''' The only place AddNodeHandlers is reached in this file; nodes present before
    ''' AddOptionHandlers ran are not passed to it here.
    ''' </summary>
    Protected Sub mdo_AddedNode(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Node))
        AddNodeHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedNode(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Node))
        RemoveNodeHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' A bus option added later gets the same handlers as one found by the loop in
    ''' AddOptionHandlers.
    ''' </summary>
    Protected Sub mdo_AddedBusDesignOption(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of BusDesignOption))
        AddBusOptionHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedBusDesignOption(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of BusDesignOption))
        RemoveBusOptionHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' Node insertions added later get the same handlers as those found by the loop in
    ''' AddOptionHandlers.
    ''' </summary>
    Protected Sub mdo_AddedNodeInsertion(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))
        AddNodeInsertionHandlers(args.Item)
    End Sub

    Protected Sub mdo_RemovedNodeInsertion(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOptionNodeInsertion))
        RemoveNodeInsertionHandlers(args.Item)
    End Sub

    Protected Sub mdo_AddedRemovedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String))
        ' Adding or removing a taboo realization only marks the grid's EnumeratedSize column for
        ' repainting, so its cells are drawn again from current data; no other column is touched.
        gridDesOpts.Cols("EnumeratedSize").Invalidate()
    End Sub

#End Region 'MDO List Change Handlers

#Region "Bus Design Option List Change Handlers"

    ''' <summary>
    ''' Bus option handlers follow the same forwarding pattern for each generator type, one Add and
    ''' one Remove per list.
    ''' </summary>
    Protected Sub bdo_AddedDieselGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of DieselGenerator))
        AddDieselGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedDieselGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of DieselGenerator))
        RemoveDieselGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_AddedPropaneGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneGenerator))
        AddPropaneGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedPropaneGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneGenerator))
        RemovePropaneGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_AddedNaturalGasGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))
        AddNaturalGasGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedNaturalGasGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator))
        RemoveNaturalGasGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_AddedSolarGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of SolarGenerator))
        AddSolarGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedSolarGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of SolarGenerator))
        RemoveSolarGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_AddedWindGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WindGenerator))
        AddWindGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedWindGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of WindGenerator))
        RemoveWindGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_AddedHydroGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of HydroGenerator))
        AddHydroGeneratorHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedHydroGenerator(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of HydroGenerator))
        RemoveHydroGeneratorHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' Batteries, inverters and UPS units are forwarded the same way as the generators.
    ''' </summary>
    Protected Sub bdo_AddedBattery(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Battery))
        AddBatteryHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedBattery(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Battery))
        RemoveBatteryHandlers(args.Item)
    End Sub

    Protected Sub bdo_AddedInverter(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Inverter))
        AddInverterHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedInverter(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of Inverter))
        RemoveInverterHandlers(args.Item)
    End Sub

    Protected Sub bdo_AddedUPS(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply))
        AddUPSHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedUPS(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply))
        RemoveUPSHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' Load sections are typed by the ILoadSection interface, so AddLoadSectionHandlers receives
    ''' any implementation of it.
    ''' </summary>
    Protected Sub bdo_AddedLoadSection(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of ILoadSection))
        AddLoadSectionHandlers(args.Item)
    End Sub

    Protected Sub bdo_RemovedLoadSection(ByVal sender As BusDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of ILoadSection))
        RemoveLoadSectionHandlers(args.Item)
    End Sub

#End Region 'Bus Design Option List Change Handlers

#Region "Node Option Handlers"

    ''' <summary>
    ''' Adds Handlers for the Transformer
    ''' </summary>
    ''' <param name="t"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddTransformerHandlers(ByVal t As Transformer)
        ' Guards against a Nothing item from the list events or the option's transformer list;
        ' with Nothing nothing is subscribed.
        If Not t Is Nothing Then
            AddUnreliableHandlers(t)
            AddFragileHandlers(t)

            ' Only the Specification list of a transformer is watched for list changes.
            AddAllListChangeEvents(t, Me, "Specification")
            AddAllAffiliatedValueEvents(t, Me)
        End If
    End Sub

    ''' <summary>
    ''' Remove Handlers for the Transformer
    ''' </summary>
    ''' <param name="t"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveTransformerHandlers(ByVal t As Transformer)
        ' Mirrors AddTransformerHandlers so a removed transformer no longer raises events into
        ' this control.
        If Not t Is Nothing Then
            RemoveUnreliableHandlers(t)
            RemoveFragileHandlers(t)

            ' Must name the same list as AddTransformerHandlers to undo it.
            RemoveAllListChangeEvents(t, Me, "Specification")
            RemoveAllAffiliatedValueEvents(t, Me)
        End If
    End Sub

#End Region 'Node Option Handlers

#End Region 'Helper Methods

#End Region 'Event Handlers

End Class
