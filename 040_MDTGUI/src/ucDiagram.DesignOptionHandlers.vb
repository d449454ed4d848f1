' Keeps the diagram control subscribed to the change events of a microgrid design option and of
' everything nested beneath it, so the diagram hears when parts are added, removed or recoloured.
' The add and remove methods mirror each other. Each one first wires or unwires the option's own
' events. It then walks every child collection through ExecuteForEach and hands each item to a
' per-type helper defined elsewhere in the class. Bus design options go one level further, into
' their load sections, generators, storage and converters. The methods must be called in pairs on
' the same object, because RemoveHandler only detaches delegates that match the ones AddHandler
' attached, and a second Add without a Remove in between subscribes everything again.
Imports MDT.GUI.Progress
Imports MDT.GUI.Util
Imports System.Numerics
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Data
Imports Common.Data.Validation
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Extensions.UnitsOfMeasure
Imports Common.Threading
Imports MDT
Imports MDT.Collections
Imports MDT.Data
Imports MDT.Experiments
Imports MDT.Extensions
Imports MDT.GUI.Controls.Util
Imports MDT.GUI.Enums
Imports MDT.GUI.ExtensionMethods
Imports MDT.GUI.ParameterGrid
Imports MDT.GUI.Wizards.ParamWizards
Imports MDT.Lookups
Imports MDT.SG
Imports Northwoods.Go
Imports Northwoods.Go.Layout
Imports drawing = System.Drawing
Imports Common.Extensions
Imports MDT.GUI.Extensions


Partial Public Class ucDiagram
       Inherits MDTUserControl

#Region " Event Handlers "

#Region "Diesel Gen"


#End Region

#End Region

#Region " Add / Remove Handlers "


       ''' <summary>
       ''' The option-level events are wired before the existing children are walked. The walk
       ''' covers only the items already in the collections at call time; items added later reach
       ''' the diagram through the Added* events subscribed here. Any handler added or dropped in
       ''' this method must get the matching change in RemoveMicrogridDesignOptionHandlers.
       ''' </summary>
       Protected Overridable Sub AddMicrogridDesignOptionHandlers(mdo As MicrogridDesignOption)

           ' mdo
           UtilFuncs.AddAllAffiliatedValueEvents(mdo, Me)
           AddHandler mdo.ChangedColor, AddressOf mdo_ChangedColor
           AddHandler mdo.AddedBusDesignOption, AddressOf mdo_AddedBusDesignOption
           AddHandler mdo.AddedNode, AddressOf mdo_AddedNode
           AddHandler mdo.AddedLine, AddressOf mdo_AddedLine
           ' Only buses and lines have dedicated child walks further down. Switches, transformers,
           ' tanks and thermal loads all get the generic AddNodeHandlers wiring.
           AddHandler mdo.AddedSwitch, AddressOf mdo_AddedSwitch
           AddHandler mdo.AddedTransformer, AddressOf mdo_AddedTransformer
           AddHandler mdo.AddedDieselTank, AddressOf mdo_AddedDieselTank
           AddHandler mdo.AddedPropaneTank, AddressOf mdo_AddedPropaneTank
           AddHandler mdo.AddedThermalLoad, AddressOf mdo_AddedThermalLoad
           AddHandler mdo.RemovedBusDesignOption, AddressOf mdo_RemovedBusDesignOption
           AddHandler mdo.RemovedNode, AddressOf mdo_RemovedNode
           AddHandler mdo.RemovedLine, AddressOf mdo_RemovedLine
           AddHandler mdo.RemovedSwitch, AddressOf mdo_RemovedSwitch
           AddHandler mdo.RemovedTransformer, AddressOf mdo_RemovedTransformer
           AddHandler mdo.RemovedDieselTank, AddressOf mdo_RemovedDieselTank
           AddHandler mdo.RemovedPropaneTank, AddressOf mdo_RemovedPropaneTank
           ' After this point the existing children are wired. BusOptions goes through
           ' AddBusDesignOptionHandlers, which recurses into each bus's equipment. Lines use
           ' AddLineHandlers, and every other collection uses AddNodeHandlers.
           AddHandler mdo.RemovedThermalLoad, AddressOf mdo_RemovedThermalLoad

           ' busses
           ExecuteForEach(Of BusDesignOption)(mdo.BusOptions, Sub(n) AddBusDesignOptionHandlers(n), 500)

           ' nodes
           ExecuteForEach(Of Node)(mdo.Nodes, Sub(n) AddNodeHandlers(n), 500)

           ' lines
           ExecuteForEach(Of Line)(mdo.Lines, Sub(n) AddLineHandlers(n), 500)

           ' switches
           ExecuteForEach(Of Switch)(mdo.Switches, Sub(n) AddNodeHandlers(n), 500)

           ' transformers
           ExecuteForEach(Of Transformer)(mdo.Transformers, Sub(n) AddNodeHandlers(n), 500)

           ' diesel tanks
           ExecuteForEach(Of DieselTank)(mdo.DieselTanks, Sub(n) AddNodeHandlers(n), 500)

           ' propane tanks
           ExecuteForEach(Of PropaneTank)(mdo.PropaneTanks, Sub(n) AddNodeHandlers(n), 500)

           ' thermal loads
           ExecuteForEach(Of ThermalLoad)(mdo.ThermalLoads, Sub(n) AddNodeHandlers(n), 500)

       End Sub
       ''' <summary>
       ''' Reverses AddMicrogridDesignOptionHandlers one for one, with the same events, handlers and
       ''' per-collection helpers. Items removed from the option before this call are no longer in
       ''' its collections, so this walk does not reach them.
       ''' </summary>
       Protected Overridable Sub RemoveMicrogridDesignOptionHandlers(mdo As MicrogridDesignOption)

           ' mdo
           UtilFuncs.RemoveAllAffiliatedValueEvents(mdo, Me)
           ' Each RemoveHandler here must name the same handler method as its AddHandler
           ' counterpart, or the subscription stays attached.
           RemoveHandler mdo.ChangedColor, AddressOf mdo_ChangedColor
           RemoveHandler mdo.AddedBusDesignOption, AddressOf mdo_AddedBusDesignOption
           RemoveHandler mdo.AddedNode, AddressOf mdo_AddedNode
           RemoveHandler mdo.AddedLine, AddressOf mdo_AddedLine
           RemoveHandler mdo.AddedSwitch, AddressOf mdo_AddedSwitch
           RemoveHandler mdo.AddedTransformer, AddressOf mdo_AddedTransformer
           RemoveHandler mdo.AddedDieselTank, AddressOf mdo_AddedDieselTank
           RemoveHandler mdo.AddedPropaneTank, AddressOf mdo_AddedPropaneTank
           RemoveHandler mdo.AddedThermalLoad, AddressOf mdo_AddedThermalLoad
           RemoveHandler mdo.RemovedBusDesignOption, AddressOf mdo_RemovedBusDesignOption
           RemoveHandler mdo.RemovedNode, AddressOf mdo_RemovedNode
           RemoveHandler mdo.RemovedLine, AddressOf mdo_RemovedLine
           RemoveHandler mdo.RemovedSwitch, AddressOf mdo_RemovedSwitch
           RemoveHandler mdo.RemovedTransformer, AddressOf mdo_RemovedTransformer
           RemoveHandler mdo.RemovedDieselTank, AddressOf mdo_RemovedDieselTank
           RemoveHandler mdo.RemovedPropaneTank, AddressOf mdo_RemovedPropaneTank
           ' The child walks that follow mirror the add side: buses and lines use their own remove
           ' helpers, and every other collection uses RemoveNodeHandlers.
           RemoveHandler mdo.RemovedThermalLoad, AddressOf mdo_RemovedThermalLoad

           ' busses
           ExecuteForEach(Of BusDesignOption)(mdo.BusOptions, Sub(n) RemoveBusDesignOptionHandlers(n), 500)

           ' nodes
           ExecuteForEach(Of Node)(mdo.Nodes, Sub(n) RemoveNodeHandlers(n), 500)

           ' lines
           ExecuteForEach(Of Line)(mdo.Lines, Sub(n) RemoveLineHandlers(n), 500)

           ' switches
           ExecuteForEach(Of Switch)(mdo.Switches, Sub(n) RemoveNodeHandlers(n), 500)

           ' transformers
           ExecuteForEach(Of Transformer)(mdo.Transformers, Sub(n) RemoveNodeHandlers(n), 500)

           ' diesel tank
           ExecuteForEach(Of DieselTank)(mdo.DieselTanks, Sub(n) RemoveNodeHandlers(n), 500)

           ' propane tanks
           ExecuteForEach(Of PropaneTank)(mdo.PropaneTanks, Sub(n) RemoveNodeHandlers(n), 500)

           ' thermal loads
           ExecuteForEach(Of ThermalLoad)(mdo.ThermalLoads, Sub(n) RemoveNodeHandlers(n), 500)

       End Sub

       ''' <summary>
       ''' Wires one bus design option. This covers its bus node when needed, the bus-level
       ''' add/remove events, and every item already attached to the bus.
       ''' </summary>
       Protected Overridable Sub AddBusDesignOptionHandlers(bdo As BusDesignOption)

           ' A bus found in myMicrogrid.Busses is skipped, so this path gives node handlers only
           ' to buses that are not in that collection. That keeps a bus from being subscribed a
           ' second time through this option.
           If Not myMicrogrid.Busses.Contains(bdo.Bus) Then AddNodeHandlers(bdo.Bus)

           ' Load sections and the solar, wind, hydro, battery, inverter and UPS events all share
           ' the generic OnAddedItem handler.
           AddHandler bdo.AddedLoadSection, AddressOf OnAddedItem
           ' Diesel, propane and natural gas generators are the exceptions, with their own
           ' bus-level handlers for additions.
           AddHandler bdo.AddedDieselGenerator, AddressOf OnBusAddedDieselGenerator
           AddHandler bdo.AddedPropaneGenerator, AddressOf OnBusAddedPropaneGenerator
           AddHandler bdo.AddedNaturalGasGenerator, AddressOf OnBusAddedNaturalGasGenerator
           AddHandler bdo.AddedSolarGenerator, AddressOf OnAddedItem
           AddHandler bdo.AddedWindGenerator, AddressOf OnAddedItem
           AddHandler bdo.AddedHydroGenerator, AddressOf OnAddedItem
           AddHandler bdo.AddedBattery, AddressOf OnAddedItem
           AddHandler bdo.AddedInverter, AddressOf OnAddedItem
           AddHandler bdo.AddedUninterruptiblePowerSupply, AddressOf OnAddedItem
           ' Removal follows the same split. Most kinds go to OnRemovedItem, and the three
           ' fuel-burning generator types have dedicated handlers.
           AddHandler bdo.RemovedLoadSection, AddressOf OnRemovedItem
           AddHandler bdo.RemovedDieselGenerator, AddressOf OnBusRemovedDieselGenerator
           AddHandler bdo.RemovedPropaneGenerator, AddressOf OnBusRemovedPropaneGenerator
           AddHandler bdo.RemovedNaturalGasGenerator, AddressOf OnBusRemovedNaturalGasGenerator
           AddHandler bdo.RemovedSolarGenerator, AddressOf OnRemovedItem
           AddHandler bdo.RemovedWindGenerator, AddressOf OnRemovedItem
           AddHandler bdo.RemovedHydroGenerator, AddressOf OnRemovedItem
           AddHandler bdo.RemovedBattery, AddressOf OnRemovedItem
           AddHandler bdo.RemovedInverter, AddressOf OnRemovedItem
           AddHandler bdo.RemovedUninterruptiblePowerSupply, AddressOf OnRemovedItem

           ' Load sections are walked through the ILoadSection interface and get their own helper,
           ' as do the three fuel-burning generator types.
           ExecuteForEach(Of ILoadSection)(bdo.LoadSections, Sub(n) AddLoadSectionHandlers(n), 500)
           ExecuteForEach(Of DieselGenerator)(bdo.DieselGenerators, Sub(n) AddDieselGeneratorHandlers(n), 500)
           ExecuteForEach(Of PropaneGenerator)(bdo.PropaneGenerators, Sub(n) AddPropaneGeneratorHandlers(n), 500)
           ExecuteForEach(Of NaturalGasGenerator)(bdo.NaturalGasGenerators, Sub(n) AddNaturalGasGeneratorHandlers(n), 500)
           ' Solar, wind and hydro generators, batteries, inverters and UPS units only get the
           ' generic node wiring.
           ExecuteForEach(Of SolarGenerator)(bdo.SolarGenerators, Sub(n) AddNodeHandlers(n), 500)
           ExecuteForEach(Of WindGenerator)(bdo.WindGenerators, Sub(n) AddNodeHandlers(n), 500)
           ExecuteForEach(Of HydroGenerator)(bdo.HydroGenerators, Sub(n) AddNodeHandlers(n), 500)
           ExecuteForEach(Of Battery)(bdo.Batteries, Sub(n) AddNodeHandlers(n), 500)
           ExecuteForEach(Of Inverter)(bdo.Inverters, Sub(n) AddNodeHandlers(n), 500)
           ExecuteForEach(Of UninterruptiblePowerSupply)(bdo.UninterruptiblePowerSupplies, Sub(n) AddNodeHandlers(n), 500)

       End Sub
       ''' <summary>
       ''' Undoes AddBusDesignOptionHandlers for one bus design option, detaching the bus-level
       ''' events and then the handlers on each attached item.
       ''' </summary>
       Protected Overridable Sub RemoveBusDesignOptionHandlers(bdo As BusDesignOption)

           ' This is the same membership test as on the add side, and it must give the same answer
           ' at removal time. If the bus has joined or left myMicrogrid.Busses since the handlers
           ' were added, its node handlers are either left attached or removed through this path
           ' when they were never added here.
           If Not myMicrogrid.Busses.Contains(bdo.Bus) Then RemoveNodeHandlers(bdo.Bus)

           ' Each line removes exactly the delegate attached by the matching line in
           ' AddBusDesignOptionHandlers, including the three dedicated generator handlers.
           RemoveHandler bdo.AddedLoadSection, AddressOf OnAddedItem
           RemoveHandler bdo.AddedDieselGenerator, AddressOf OnBusAddedDieselGenerator
           RemoveHandler bdo.AddedPropaneGenerator, AddressOf OnBusAddedPropaneGenerator
           RemoveHandler bdo.AddedNaturalGasGenerator, AddressOf OnBusAddedNaturalGasGenerator
           RemoveHandler bdo.AddedSolarGenerator, AddressOf OnAddedItem
           RemoveHandler bdo.AddedWindGenerator, AddressOf OnAddedItem
           RemoveHandler bdo.AddedHydroGenerator, AddressOf OnAddedItem
           RemoveHandler bdo.AddedBattery, AddressOf OnAddedItem
           RemoveHandler bdo.AddedInverter, AddressOf OnAddedItem
           RemoveHandler bdo.AddedUninterruptiblePowerSupply, AddressOf OnAddedItem
           RemoveHandler bdo.RemovedLoadSection, AddressOf OnRemovedItem
           RemoveHandler bdo.RemovedDieselGenerator, AddressOf OnBusRemovedDieselGenerator
           RemoveHandler bdo.RemovedPropaneGenerator, AddressOf OnBusRemovedPropaneGenerator
           RemoveHandler bdo.RemovedNaturalGasGenerator, AddressOf OnBusRemovedNaturalGasGenerator
           RemoveHandler bdo.RemovedSolarGenerator, AddressOf OnRemovedItem
           RemoveHandler bdo.RemovedWindGenerator, AddressOf OnRemovedItem
           RemoveHandler bdo.RemovedHydroGenerator, AddressOf OnRemovedItem
           RemoveHandler bdo.RemovedBattery, AddressOf OnRemovedItem
           RemoveHandler bdo.RemovedInverter, AddressOf OnRemovedItem
           RemoveHandler bdo.RemovedUninterruptiblePowerSupply, AddressOf OnRemovedItem

           ' Each per-item removal uses the counterpart of the helper used when adding: the
           ' dedicated remove methods for load sections and fuel generators, and
           ' RemoveNodeHandlers for the rest.
           ExecuteForEach(Of ILoadSection)(bdo.LoadSections, Sub(n) RemoveLoadSectionHandlers(n), 500)
           ExecuteForEach(Of DieselGenerator)(bdo.DieselGenerators, Sub(n) RemoveDieselGeneratorHandlers(n), 500)
           ExecuteForEach(Of PropaneGenerator)(bdo.PropaneGenerators, Sub(n) RemovePropaneGeneratorHandlers(n), 500)
           ExecuteForEach(Of NaturalGasGenerator)(bdo.NaturalGasGenerators, Sub(n) RemoveNaturalGasGeneratorHandlers(n), 500)
           ' These six collections match the generic AddNodeHandlers walks on the add side, so
           ' they are unwired with RemoveNodeHandlers.
           ExecuteForEach(Of SolarGenerator)(bdo.SolarGenerators, Sub(n) RemoveNodeHandlers(n), 500)
           ExecuteForEach(Of WindGenerator)(bdo.WindGenerators, Sub(n) RemoveNodeHandlers(n), 500)
           ExecuteForEach(Of HydroGenerator)(bdo.HydroGenerators, Sub(n) RemoveNodeHandlers(n), 500)
           ExecuteForEach(Of Battery)(bdo.Batteries, Sub(n) RemoveNodeHandlers(n), 500)
           ExecuteForEach(Of Inverter)(bdo.Inverters, Sub(n) RemoveNodeHandlers(n), 500)
           ExecuteForEach(Of UninterruptiblePowerSupply)(bdo.UninterruptiblePowerSupplies, Sub(n) RemoveNodeHandlers(n), 500)

       End Sub

#End Region

#Region " Add/Remove/Nullify "

#End Region

#Region " Creating Nodes "

#End Region

   End Class
