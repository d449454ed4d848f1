Option Strict On
Option Explicit On
Option Infer Off

Imports MDT
Imports System.Reflection

Imports MELVARIA.WaterTools.Constants
Imports MELVARIA.ReadWrite.MELVARIAKeyWords

Imports Common
Imports Common.Collections
Imports Common.ComponentModel
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Events
Imports Common.ExceptionManagement
Imports Common.ExceptionManagement.StandardExceptions
Imports Common.Identification
Imports Common.LibraryTools
Imports Common.Logging
Imports Common.RandomVariables
Imports Common.ReadWrite.Reporting
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.WaterOptions
Imports Common.DataManagement
Imports Common.DataManagement.FieldDataManagement
Imports Common.MathOptions


Namespace Global.MELVARIA
<Serializable> _
<TypeNameAttribute("water junction")> _
Partial Public Class WaterJunction
    Inherits WaterNodeEntity
    Implements ILoadContainer, IElevated, IGridComponent

#Region "Event Handlers"

#Region "Loads"

#Region "Collection"

    'Data set

    '**AddingLoadData
    <NonSerialized()> _
    Public Event AddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddingLoadDataSet
    '**AfterAddingLoadData
    <NonSerialized()> _
    Public Event AfterAddingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AfterAddingLoadDataSet
    '**AddedLoadData
    <NonSerialized()> _
    Public Event AddedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddedLoadDataSet
    '**AddLoadDataSetCanceled
    <NonSerialized()> _
    Public Event AddLoadDataSetCanceled As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyListCanceledEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AddLoadDataSetCanceled
    '**RemovingLoadDataSet
    <NonSerialized()> _
    Public Event RemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.RemovingLoadDataSet
    '**AfterRemovingLoadDataSet
    <NonSerialized()> _
    Public Event AfterRemovingLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifyingListEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.AfterRemovingLoadDataSet
    '**RemovedLoadDataSet
    <NonSerialized()> _
    Public Event RemovedLoadDataSet As Common.Events.UtilFuncs.EventHandler(Of ILoadContainer, ModifiedListWithUndoEventArgs(Of LoadDataWithTier)) _
        Implements ILoadContainer.RemovedLoadDataSet

#End Region

#End Region

#End Region

#Region "Fields"

    '**Log entry manager
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

    '**Property info objects
    Private Shared ReadOnly STARTDAY_PROP As PropertyInfo
    ''' <summary>
    ''' Each of these is Shared ReadOnly, so one PropertyInfo per property serves every junction
    ''' rather than one per instance.
    ''' </summary>
    Private Shared ReadOnly ELEVATION_PROP As PropertyInfo
    Private Shared ReadOnly INTERVAL_PROP As PropertyInfo
    Private Shared ReadOnly INTERVAL_UNITS_PROP As PropertyInfo
    Private Shared ReadOnly EMITTER_COEFF_PROP As PropertyInfo
    Private Shared ReadOnly PERIOD_PROP As PropertyInfo
    Private Shared ReadOnly PERIOD_UNITS_PROP As PropertyInfo

    '**Lists of allowed intervals
    Public Shared ReadOnly ALLOWED_INTERVAL_UNITS As Common.Collections.IReadOnlyList(Of Common.Time.TimeAccumulation.Units)
    ''' <summary>
    ''' This is a separate list, so the units allowed for the period need not be the same as those
    ''' allowed for the interval.
    ''' </summary>
    Public Shared ReadOnly ALLOWED_PERIOD_UNITS As Common.Collections.IReadOnlyList(Of Common.Time.TimeAccumulation.Units)

    '**Strings for xml writing
    Private Const START_DAY_TAG As String = "StartDay"
    ''' <summary>
    ''' These strings are the element names written to the xml files. Renaming one changes the file
    ''' format, so files written before would no longer match by name.
    ''' </summary>
    Private Const INTERVAL_TAG As String = "Interval"
    Private Const INT_UNITS_TAG As String = "IntervalUnits"
    Private Const PERIOD_TAG As String = "Period"
    Private Const PER_UNITS_TAG As String = "PeriodUnits"
    Private Const ELEV_TAG As String = "Elevation"
    Private Const EMIT_COEFF_TAG As String = "EmitterCoefficient"

    '**Attribues
    Private Shared ReadOnly ATTRIBUTES As WaterControlAttribute()

    '**Internal collection, access by loads
    '**Data set

    '**Interval for output by. This interval is used only for storing the data.
    Private _interval As Integer
    ''' <summary>
    ''' Units for _interval. The stored number has no meaning without them: 15 with minutes and 15
    ''' with hours are different intervals.
    ''' </summary>
    Private _intervalUnits As Common.Time.TimeAccumulation.Units
    '**Output period. This displays how many intervals of data are actually written in the output files. 
    '  This may be less than the total intervals. The output always starts at the 0 index.
    Private _period As Integer
    ''' <summary>
    ''' Units for _period, held apart from _intervalUnits. Compare the two only after converting to
    ''' a common unit. For example, a period of 2 days against an interval of 1 hour covers 48
    ''' intervals.
    ''' </summary>
    Private _periodUnits As Common.Time.TimeAccumulation.Units
    '**Day of the week for the start of the data. Counting starts from Sunday as 1.
    Private _startDay As DayTypeEnum

    '**Disables basic number of interval calculation. 
    Private _resizeSuspended As Boolean

    '**Caches previous statistics in case an element needs them for calculation.
    Private _lStatCache As Common.Tuples.Tuple(Of Double, Double, Double)
    ''' <summary>
    ''' Holds a second three-value statistics tuple with the same shape as _lStatCache. The two
    ''' caches are kept side by side.
    ''' </summary>
    Private _mlStatCache As Common.Tuples.Tuple(Of Double, Double, Double)

    '**Storage for elevation value.
    Private _elevation As Double
    '**Storage for emitter co-efficient
    Private _emitterCoeff As Double

#End Region

End Class

End Namespace
