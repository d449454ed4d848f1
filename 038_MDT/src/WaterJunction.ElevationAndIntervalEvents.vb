Imports MDT
Imports Common
Imports Common.Events
Imports System.ComponentModel.DataAnnotations

Namespace Global.MDT

    ''' <summary>
    ''' A hydraulic water junction
    ''' </summary>
    Partial Public Class WaterJunction
        Inherits WaterNodeEntity
        Implements ILoadContainer, IElevated, IGridComponent

#Region "Elevation handling"

        ''' <summary>
        ''' Fires just prior to a canceled change to the Elevation
        ''' </summary>
        ''' <remarks>Subscribers might need to be re-entrant.
        ''' Elevation should generally remain in sync with the
        ''' cross-sectional information. Canceling a change here will probably
        ''' need to be dealt with BEFORE this event is fired in order to maintain
        ''' an internally consistent state.</remarks>
        Public Event ChangeElevationCanceled As Common.Events.UtilFuncs.EventHandler(Of IElevated, ModifyValueCanceledEventArgs(Of Double)) _
        Implements IElevated.ChangeElevationCanceled

#End Region

#Region "Interval handling"

        ''' <summary>
        ''' Fires just prior to change to the Interval
        ''' </summary>
        ''' <remarks>Choose "after" or "before" depending on need for application of all
        ''' related changes.</remarks>
        Public Event ChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) _
        Implements ILoadContainer.ChangingInterval

        ''' <summary>
        ''' Fires after changing Interval
        ''' </summary>
        ''' <remarks>Choose "after" or "before" depending on need for application of all
        ''' related changes.</remarks>
        Public Event AfterChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) _
        Implements ILoadContainer.AfterChangingInterval

        ''' <summary>
        ''' Fires after a change to the Interval
        ''' </summary>
        Public Event ChangedInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) _
        Implements ILoadContainer.ChangedInterval

        ''' <summary>
        ''' Fires just prior to a canceled change to the Interval
        ''' </summary>
        Public Event ChangeIntervalCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) _
        Implements ILoadContainer.ChangeIntervalCanceled

#End Region

#Region "Interval units handling"

        ''' <summary>
        ''' Fires just prior to change to the IntervalUnits
        ''' </summary>
        ''' <remarks>Choose "after" or "before" depending on need for application of all
        ''' related changes.</remarks>
        Public Event ChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Time.TimeAccumulation.Units)) _
        Implements ILoadContainer.ChangingIntervalUnits

        ''' <summary>
        ''' Fires after changing IntervalUnits
        ''' </summary>
        ''' <remarks>Choose "after" or "before" depending on need for application of all
        ''' related changes.</remarks>
        Public Event AfterChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Time.TimeAccumulation.Units)) _
        Implements ILoadContainer.AfterChangingIntervalUnits

        ''' <summary>
        ''' Fires after a change to the IntervalUnits
        ''' </summary>
        Public Event ChangedIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Time.TimeAccumulation.Units)) _
        Implements ILoadContainer.ChangedIntervalUnits

        ''' <summary>
        ''' Fires just prior to a canceled change to the IntervalUnits
        ''' </summary>
        Public Event ChangeIntervalUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Time.TimeAccumulation.Units)) _
        Implements ILoadContainer.ChangeIntervalUnitsCanceled

#End Region

#Region "Period handling"

        ''' <summary>
        ''' Fires just prior to change to the Period
        ''' </summary>
        ''' <remarks>Choose "after" or "before" depending on need for application of all
        ''' related changes.</remarks>
        Public Event ChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) _
        Implements ILoadContainer.ChangingPeriod

        ''' <summary>
        ''' Fires after changing Period
        ''' </summary>
        ''' <remarks>Choose "after" or "before" depending on need for application of all
        ''' related changes.</remarks>
        Public Event AfterChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) _
        Implements ILoadContainer.AfterChangingPeriod

        ''' <summary>
        ''' Fires after a change to the Period
        ''' </summary>
        Public Event ChangedPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) _
        Implements ILoadContainer.ChangedPeriod

#End Region

    End Class

End Namespace
