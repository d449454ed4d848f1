Imports Microsoft.VisualBasic.FileIO

Imports TMO.DBManagers

Imports Common
Imports Common.Collections
Imports Common.Data
Imports Common.Debug
Imports Common.UtilFuncs
Imports Common.DataComparer
Imports Common.Extensions
Imports Common.Time


Imports TMO.UnitConversion

Partial Public Class SystemOfSystems
    Inherits StructureNode
    Implements ITimeframeProvider
    Implements System.IDisposable

#Region " ChangeNTI "
    ''' <summary> Occurs after changing the number of time intervals has failed. </summary>
    Public Event ChangeNumTimeIntervalsCanceled As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyValueCanceledEventArgs(Of Integer)) Implements ITimeframeProvider.ChangeNumTimeIntervalsCanceled
#End Region

#Region " ChangeTU "
    ''' <summary> Occurs prior to changing time units via the <see cref="ChangeTU(Units, UndoRedo.UndoRedoData)"/> function. </summary>
    ''' <remarks> This event is fired before the time units are actually changed. </remarks>
    Public Event ChangingTimeUnits As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.ChangingTimeUnits

    ''' <summary> Occurs after time units have been changed via the <see cref="ChangeTU(Units, UndoRedo.UndoRedoData)"/> function. </summary>
    ''' <remarks> This event is fired after the time units are actually changed. </remarks>
    Public Event AfterChangingTimeUnits As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyingValueEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.AfterChangingTimeUnits

    ''' <summary> Occurs after time units have been changed via the <see cref="ChangeTU(Units, UndoRedo.UndoRedoData)"/> function. </summary>
    ''' <remarks> This event is fired after the time units have been changed and the <see cref="AfterChangingTimeUnits"/> event has been fired. </remarks>
    Public Event ChangedTimeUnits As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.ChangedTimeUnits

    ''' <summary> Occurs after time units have failed to be changed via the <see cref="ChangeTU(Units, UndoRedo.UndoRedoData)"/> function. </summary>
    Public Event ChangeTimeUnitsCanceled As Common.Events.UtilFuncs.EventHandler(Of ITimeframeProvider, Common.Events.ModifyValueCanceledEventArgs(Of Common.Time.TimeAccumulation.Units)) Implements ITimeframeProvider.ChangeTimeUnitsCanceled
#End Region

#Region " ChangeUseTG "

#End Region

#Region " AddRemTG "

#End Region

End Class
