Imports Common
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing

Partial Public Class BusDesignOption
    Inherits BusEntity

#Region "Solar Generators"

    'RemovingSolarGenerator
    Public Event RemovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifyingListEventArgs(Of SolarGenerator))

    'AfterRemovingSolarGenerator
    Public Event AfterRemovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifyingListEventArgs(Of SolarGenerator))

    'RemovedSolarGenerator
    Public Event RemovedSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifiedListWithUndoEventArgs(Of SolarGenerator))

    'RemoveSolarGeneratorCanceled
    Public Event RemoveSolarGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifyListCanceledEventArgs(Of SolarGenerator))

    'MovingSolarGenerator
    Public Event MovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, MovingListItemEventArgs(Of SolarGenerator))

    'AfterMovingSolarGenerator
    Public Event AfterMovingSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, MovingListItemEventArgs(Of SolarGenerator))

    'MovedSolarGenerator
    Public Event MovedSolarGenerator As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, MovedListItemWithUndoEventArgs(Of SolarGenerator))

    'MoveSolarGeneratorCanceled
    Public Event MoveSolarGeneratorCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, MoveListItemCanceledEventArgs(Of SolarGenerator))

#End Region

#Region "Battery"

    'AddingBattery
    Public Event AddingBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifyingListEventArgs(Of Battery))

    'AfterAddingBattery
    Public Event AfterAddingBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifyingListEventArgs(Of Battery))

    'AddedBattery
    Public Event AddedBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifiedListWithUndoEventArgs(Of Battery))

    'AddBatteryCanceled
    Public Event AddBatteryCanceled As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifyListCanceledEventArgs(Of Battery))

    'RemovingBattery
    Public Event RemovingBattery As Common.Events.UtilFuncs.EventHandler(Of BusDesignOption, ModifyingListEventArgs(Of Battery))

#End Region


End Class
