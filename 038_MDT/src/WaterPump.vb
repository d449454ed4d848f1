' Declares a water pump node entity, typed by its spec, that carries an elevation and holds tiered
' load data sets. It declares events for each stage of an elevation change and of adding or
' removing load data sets. Each event's sender type is the interface, so handlers see the pump as
' IElevated or ILoadContainer. Because the class implements ILoadSection while its load events
' implement ILoadContainer members, ILoadSection must include ILoadContainer.
Imports MDT.WaterPumpSpec.Able
Imports Common
Imports Common.Events
Imports Common.Extensions.Events
Imports Common.Structures
Imports DistributionSystemDomain
Imports DistributionSystemDomain.WaterSystem
Imports Common.Structures.Location
Imports MDT.WaterPumpSpec

''' <summary>
''' A water pump fitting connecting two piping runs to force water flow. 
''' </summary>
<Common.Util.TypeName("water pump")>
Partial Public Class WaterPump : Inherits MDT.SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
    Implements ILoadSection
    Implements IElevated

#Region " IElevated Implementation "

    ''' <summary>
    ''' Changing and AfterChanging share ModifyingValueEventArgs(Of Double), so one handler
    ''' signature fits both in-progress stages of an elevation change.
    ''' </summary>
    Public Event ChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) _
        Implements IElevated.ChangingElevation
    Public Event AfterChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyingValueEventArgs(Of Double)) _
        Implements IElevated.AfterChangingElevation
    ''' <summary>
    ''' Of the elevation events, only the completed-change event carries undo data, through
    ''' ModifiedValueWithUndoEventArgs.
    ''' </summary>
    Public Event ChangedElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifiedValueWithUndoEventArgs(Of Double)) _
        Implements IElevated.ChangedElevation
    Public Event ChangeElevationCanceled As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyValueCanceledEventArgs(Of Double)) _
        Implements IElevated.ChangeElevationCanceled

#End Region

#Region " ILoadContainer Implementation "

    ''' <summary>
    ''' Each list payload is a LoadDataWithTier, so every added or removed data set arrives paired
    ''' with its tier.
    ''' </summary>
    Public Event AddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddingLoadDataSet
    Public Event AfterAddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AfterAddingLoadDataSet
    Public Event AddedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddedLoadDataSet
    Public Event AddLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddLoadDataSetCanceled
    ''' <summary>
    ''' The removal events mirror the four add events with the same argument types, so one handler
    ''' can serve both adding and removing.
    ''' </summary>
    Public Event RemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.RemovingLoadDataSet
    Public Event AfterRemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AfterRemovingLoadDataSet
    Public Event RemovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.RemovedLoadDataSet
    Public Event RemoveLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.RemoveLoadDataSetCanceled

#End Region

End Class
