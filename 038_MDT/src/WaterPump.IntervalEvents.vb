' Declares the pump's notification points for edits to three load-condition settings: an integer
' interval, its time-accumulation units and an integer period. Each setting gets four events that
' fill the matching ILoadContainer event members, told apart by argument type: two carry a pending
' value, one a finished change with undo data, and one a cancellation. Handlers receive the pump
' typed as ILoadContainer.
Imports MDT
Imports Common.Events
Imports Common.Time
Imports Common.Util

Namespace Global.MDT
    ''' <summary>
    ''' A water pump node in the water network.
    ''' </summary>
    Partial Public Class WaterPump
        Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
        Implements ILoadSection
        Implements IElevated

#Region "ILoadSection"

#Disable Warning IDE0060 ' Remove unused parameter
        ''' <inheritdoc/>
        Public Sub CreateLoads(out As List(Of ILoadSection))

        End Sub
#Enable Warning IDE0060 ' Remove unused parameter

#End Region ' ILoadSection

#Region "LoadCondition"

#Region "IsIntervalAllowed"
        ''' <summary>
        ''' Both ChangingInterval and AfterChangingInterval take ModifyingValueEventArgs, so
        ''' handlers of either see the Integer as a pending value, not a finished change.
        ''' </summary>
        Public Event ChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingInterval
        Public Event AfterChangingInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingInterval
        ''' <summary>
        ''' Only this interval event passes ModifiedValueWithUndoEventArgs, the one argument type
        ''' here that carries undo data for a completed change.
        ''' </summary>
        Public Event ChangedInterval As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedInterval
        Public Event ChangeIntervalCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangeIntervalCanceled

        ''' <summary>
        ''' Same four-event pattern as the interval, but typed by TimeAccumulation.Units, so
        ''' handlers get the unit enumeration value instead of a count.
        ''' </summary>
        Public Event ChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangingIntervalUnits
        Public Event AfterChangingIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.AfterChangingIntervalUnits
        Public Event ChangedIntervalUnits As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangedIntervalUnits
        Public Event ChangeIntervalUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangeIntervalUnitsCanceled
#End Region

#Region "IsPeriodAllowed"

        ''' <summary>
        ''' Period events mirror the interval group with Integer values, so handlers can subscribe
        ''' to period edits without receiving interval ones.
        ''' </summary>
        Public Event ChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.ChangingPeriod
        Public Event AfterChangingPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer)) Implements ILoadContainer.AfterChangingPeriod
        Public Event ChangedPeriod As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ILoadContainer.ChangedPeriod
        Public Event ChangePeriodCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangePeriodCanceled

#End Region

#End Region ' LoadCondition

    End Class
End Namespace
