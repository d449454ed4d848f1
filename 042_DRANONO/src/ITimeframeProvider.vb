Imports Common.Collections
Imports Common.Events
Imports Common.Identified
Imports Common.Time


''' <summary>
''' TMO's Time is expressed in terms of units, consisting of
''' a start date, time unit measure (e.g., Month, FY-Qtr, Year, etc.)
''' and a count of time intervals of that unit.
''' </summary>
Public Interface ITimeframeProvider
    Inherits IStringIdentified

#Region "Events"

    '   --------------------NumTimeIntervals------------------------

    Event ChangingNumTimeIntervals As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Integer))
    ''' <summary>
    ''' Each of the three settable properties raises this same group of four events.
    ''' </summary>
    Event AfterChangingNumTimeIntervals As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Integer))
    ''' <summary>
    ''' Changed args carry undo information, unlike the pending-value args of Changing and
    ''' AfterChanging.
    ''' </summary>
    Event ChangedNumTimeIntervals As EventHandler(Of ITimeframeProvider, ModifiedValueWithUndoEventArgs(Of Integer))
    Event ChangeNumTimeIntervalsCanceled As EventHandler(Of ITimeframeProvider, ModifyValueCanceledEventArgs(Of Integer))

    '   --------------------StartDate-------------------------------

    Event ChangingStartDate As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Date))
    Event AfterChangingStartDate As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of Date))
    Event ChangedStartDate As EventHandler(Of ITimeframeProvider, ModifiedValueWithUndoEventArgs(Of Date))
    Event ChangeStartDateCanceled As EventHandler(Of ITimeframeProvider, ModifyValueCanceledEventArgs(Of Date))

    '   --------------------TimeUnits-------------------------------

    Event ChangingTimeUnits As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of TimeAccumulation.Units))
    Event AfterChangingTimeUnits As EventHandler(Of ITimeframeProvider, ModifyingValueEventArgs(Of TimeAccumulation.Units))
    Event ChangedTimeUnits As EventHandler(Of ITimeframeProvider, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units))
    Event ChangeTimeUnitsCanceled As EventHandler(Of ITimeframeProvider, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units))

    ' ** Events do not take into account modifications to cached EndDate or Duration
    '    properties.
    ' If desired, just subscribe to each of the three Changed events
    '    and recompute those properties when any one of the Changed events fires.

#End Region

#Region "Properties"

    ''' <summary>
    ''' Moving StartDate shifts the whole timeframe, so EndDate moves with it.
    ''' </summary>
    Property StartDate() As Date

    ''' <summary>
    ''' With Month units and 12 intervals, EndDate lands exactly 12 months after StartDate, at the
    ''' start of the unit after the last one.
    ''' </summary>
    Property NumTimeIntervals As Integer

    ''' <summary>
    ''' Changing units alters the length of every interval, so EndDate shifts even with
    ''' NumTimeIntervals fixed.
    ''' </summary>
    Property TimeUnits() As TimeAccumulation.Units

    ' Actually returns the start of the endIndex'th unit after the start.
    'ie: (start) + (the next unit after (index-1) inc periods)
    ReadOnly Property EndDate() As Date

    ReadOnly Property Duration() As TimeAccumulation

    ReadOnly Property DateRange() As DateRange

#End Region

#Region "Members and Methods"

    ''' <summary>
    ''' Enumerates the timeframe, starting at <see cref="StartDate"></see>,
    ''' with one entry for every time unit in the timeframe.
    ''' </summary>
    Function EnumerateTimeframe() As IReadOnlySortedIndexSet(Of Date)
    ''' <summary>
    ''' Range counterpart of EnumerateTimeframe, with one entry per time unit.
    ''' </summary>
    Function EnumerateTimeframeRanges() As IReadOnlySortedIndexSet(Of DateRange)

    '''<summary>
    '''Returns the NumIncs'th increment of the given <paramref name="toInc" /> value.
    '''</summary>
    '''<param name="toInc" >The date to be incremented.</param>
    '''<param name="numIncs">Number of increments, can be negative or zero.</param>
    '''<remarks>Will return the date min/max value if the input
    '''exceeds the min/max.</remarks>
    Function IncrementDate(toInc As Date, Optional numIncs As Integer = 1) As Date


    ''' <summary>
    ''' Computes and returns the number of time intervals between the given dates in this timeframe.
    ''' </summary>
    ReadOnly Property NumTimeIntervals(fromDate As Date, toDate As Date, Optional strict As Boolean = True) As Integer

    Function IsValidDate(d As Date) As Boolean

#End Region

End Interface
