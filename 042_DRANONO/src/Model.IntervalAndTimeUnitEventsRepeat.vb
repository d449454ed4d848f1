' Declares the Model's notifications for two timeframe settings, the number of time intervals and
' the time units, as two sets of four events that fulfil ITimeframeProvider. In each set, two
' events carry ModifyingValueEventArgs, one carries ModifiedValueWithUndoEventArgs and one carries
' ModifyValueCanceledEventArgs, with the provider as sender.
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Time
Imports R = DRANONO.My.Resources
Imports DiaOpta
Imports System.Runtime.CompilerServices
Imports Common.Logging
Imports System.Diagnostics.CodeAnalysis
Imports Common.Collections
Imports Common.Undoing

Partial Public Class Model
    Inherits Common.Entities.Entity
    Implements ISOSEntity, ITimeframeProvider

#Region " Number of Time Intervals "
    ''' <summary>
    ''' The interval count is typed as Integer, and this event shares its argument type with
    ''' AfterChangingNumTimeIntervals.
    ''' </summary>
    Public Event ChangingNumTimeIntervals As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Integer)) Implements ITimeframeProvider.ChangingNumTimeIntervals
    Public Event AfterChangingNumTimeIntervals As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Integer)) Implements ITimeframeProvider.AfterChangingNumTimeIntervals
    ''' <summary>
    ''' Only this interval event's arguments are the with-undo type.
    ''' </summary>
    Public Event ChangedNumTimeIntervals As EventHandler(Of ITimeframeProvider, ModifiedValueWithUndoEventArgs(Of Integer)) Implements ITimeframeProvider.ChangedNumTimeIntervals
    Public Event ChangeNumTimeIntervalsCanceled As EventHandler(Of ITimeframeProvider, ModifyValueCanceledEventArgs(Of Integer)) Implements ITimeframeProvider.ChangeNumTimeIntervalsCanceled
#End Region

#Region " Time Units "
    ''' <summary>
    ''' This set has the same four-event shape as the interval events but is typed by
    ''' TimeAccumulation.Units instead of Integer.
    ''' </summary>
    Public Event ChangingTimeUnits As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ITimeframeProvider.ChangingTimeUnits
    Public Event AfterChangingTimeUnits As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ITimeframeProvider.AfterChangingTimeUnits
    Public Event ChangedTimeUnits As EventHandler(Of ITimeframeProvider, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Implements ITimeframeProvider.ChangedTimeUnits
    Public Event ChangeTimeUnitsCanceled As EventHandler(Of ITimeframeProvider, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Implements ITimeframeProvider.ChangeTimeUnitsCanceled

#End Region


#Region " Utilization "

#End Region

End Class
