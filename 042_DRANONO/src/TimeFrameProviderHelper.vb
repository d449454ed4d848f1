Option Strict On
Option Explicit On
Option Infer Off

Imports System.Diagnostics.Contracts

Imports Common.Time
Imports System.Threading

''' <summary>
''' Class for providing information on the code timeframe.  Intended to be expanded over time.
''' </summary>
Public Class TimeframeProviderHelper
  Implements IDisposable

#Region "Class Fields"

#Region "Backing Fields"
  ''' <summary>
  ''' _endDate, _dateRange and _duration are derived from _startDate, _numIncs and _units. Every
  ''' setter of those three recomputes all of them and clears both caches.
  ''' </summary>
  Private _startDate As Date
  Private _endDate As Date
  ''' <summary>
  ''' Number of time intervals of timeframe
  ''' </summary>
  Private _numIncs As Integer
  Private _units As Common.Time.TimeAccumulation.Units

  ''' <summary>
  '''  Set of contiguous time intervals starting with _startDate
  ''' </summary>
  Private _dateRange As DateRange
  Private _duration As TimeAccumulation

  ''' <summary>
  ''' Data that results from a call to EnumerateTimeFrame().  Originally cache variable that may be deleted if
  ''' results change.
  ''' </summary>
  Private _enumedTimeframe As Common.Collections.SortedIndexSet(Of Date)
  ''' <summary>
  ''' Used to cover multithreding situations where multiple greenthreads may try to access the time frame enumeration
  ''' cache and attempt to set its value at the same time.
  ''' </summary>
  Private _enumedTFCacheSpinLock As New SpinLock
  Private _enumedTimeframeRange As Common.Collections.SortedIndexSet(Of DateRange)
  ''' <summary>
  ''' SpinLock is a value type, so these locks must remain mutable fields. A ReadOnly field or a
  ''' local copy would lock a copy.
  ''' </summary>
  Private _enumedTFRangeCacheSpinLock As New SpinLock
  Private _disposedValue As Boolean	' To detect redundant calls
#End Region '"Backing Fields"

#End Region '"Class Fields"

#Region "Constructors"

#End Region '"Constructors"

#Region "Class Field Access"

#Region "Properties"

  ''' <summary>
  ''' Start date for data frame.
  ''' </summary>
  Public Property StartDate As Date

    Get
      Return _startDate
    End Get
    Set(value As Date)

      'Exit when there is no change otherwise perform full data mutation
      If _startDate = value Then
        ' An unchanged value returns early, so the cached enumerations survive.
        Exit Property
      Else
        _startDate = value
      End If

      'End Date is now truly dependent;  Do not Directly use EndDate.
      _endDate = IncrementDate(_startDate, _numIncs)
      'Adjusted by MARGIN to give a buffer for time indexing errors.  Will not raise timeranges before the time they are valid but may clip an interval by MARGIN
      _dateRange = New DateRange(_startDate, _endDate - DRANONO.DateRange.MARGIN, True)
      ' The end date steps from the start by whole units, so month-end days clamp. For example,
      ' the 31st plus one month lands on the last day of a shorter month.
      _duration = New TimeAccumulation(_endDate - _startDate, _units)
      ' Both caches are cleared so the next enumeration reflects the new bounds.
      _enumedTimeframe = Nothing
      _enumedTimeframeRange = Nothing
    End Set

  End Property

  Public Property TimeUnits As Common.Time.TimeAccumulation.Units
    Get
      Return _units
    End Get
    Set(value As Common.Time.TimeAccumulation.Units)
      'Exit when there is no change otherwise perform full data mutation
      If _units = value Then
        Exit Property
      Else
        _units = value
      End If

      'End Date is now truly dependent;  Do not Directly use EndDate.
      _endDate = IncrementDate(_startDate, _numIncs)
      'Adjusted by MARGIN to give a buffer for time indexing errors.  Will not raise timeranges before the time they are valid but may clip an interval by MARGIN
      _dateRange = New DateRange(_startDate, _endDate - DRANONO.DateRange.MARGIN, True)
      ' Same recomputation as in StartDate, because the end date depends on the units.
      _duration = New TimeAccumulation(_endDate - _startDate, _units)
      _enumedTimeframe = Nothing
      _enumedTimeframeRange = Nothing
    End Set
  End Property

  Public Property NumTimeIntervals As Integer
    Get
      Return _numIncs
    End Get
    Set(value As Integer)
      'Exit when there is no change otherwise perform full data mutation
      If _numIncs = value Then
        Exit Property
      Else
        _numIncs = value
      End If

      'End Date is now truly dependent;  Do not Directly use EndDate.
      _endDate = IncrementDate(_startDate, _numIncs)
      'Adjusted by MARGIN to give a buffer for time indexing errors.  Will not raise timeranges before the time they are valid but may clip an interval by MARGIN
      _dateRange = New DateRange(_startDate, _endDate - DRANONO.DateRange.MARGIN, True)
      ' Same recomputation as in StartDate, because the end date depends on the interval count.
      _duration = New TimeAccumulation(_endDate - _startDate, _units)
      _enumedTimeframe = Nothing
      _enumedTimeframeRange = Nothing
    End Set

  End Property

  Public ReadOnly Property Duration As TimeAccumulation
    Get
      Return _duration
    End Get
  End Property

#End Region '"Properties"

#End Region '"Class Field Access"

#Region "Class Methods"

  Public Function IsValidDate(ByVal d As Date) As Boolean
    ' A date is valid if it lies within [start, end], with both ends inclusive, and falls
    ' exactly on an interval boundary. A strict count returns Integer.MinValue for dates between
    ' boundaries.
    Return Not (d < _startDate OrElse d > _endDate) AndAlso NumTimeIntervals(_startDate, d) <> Integer.MinValue
  End Function

  Public ReadOnly Property EndDate As Date
    Get
      Return _endDate
    End Get
  End Property

  Public ReadOnly Property DateRange As DateRange
    Get
      Return _dateRange
    End Get
  End Property

  ''' <summary>
  ''' Enumerates date intervals in timeframe.
  ''' </summary>
  ''' <returns>DateRanges with applicable time boundaries per interval in timeframe.</returns>
  ''' <remarks>Day of week for weekly time frame is system dependent.
  ''' EndDate must be before or at TimeFrame end date, or else code will fail.
  ''' Result will be written in case of successful results to cache variable and will not be recalculated based on later passing of changed EndDate (Enumeration Cache results not reset).   A change of a Time Frame boundary (beginning or ending date) results in reset of cache.
  ''' Intended to mimic Enumerate Timeframe in R_FSoln, but may be more relaxed due to less specific scope and to support EndDates other than at the end of the time frame.</remarks>
  Public Function EnumerateTimeframe() As Common.Collections.IReadOnlySortedIndexSet(Of Date)
    ' Enter sets tookLock only once the lock is held, so Finally releases only a lock that was
    ' taken. SpinLock is not reentrant, so nothing under the lock may call back into this
    ' method.
    Dim tookLock As Boolean = False
    Try
      'Lock for cache variable is grabbed.
      Me._enumedTFCacheSpinLock.Enter(tookLock)
      If (Me._enumedTimeframe Is Nothing) Then
        ' The list holds exactly _numIncs interval start dates. _endDate itself is not included.
        Me._enumedTimeframe = EnumerateTimeframe(Me._startDate, Me._endDate, Me._units, Me._numIncs)
      End If
      Return Me._enumedTimeframe
    Finally
      If (tookLock) Then
        ' The argument of Exit is the memory-barrier flag, and it is True here because tookLock
        ' is True.
        Me._enumedTFCacheSpinLock.Exit(tookLock)
      End If
    End Try
  End Function

  Public Shared Function EnumerateTimeframe(ByVal startDate As Date, ByVal endDate As Date, ByVal units As Common.Time.TimeAccumulation.Units, Optional ByVal numIncs As Integer = -1) As Common.Collections.SortedIndexSet(Of Date)
    If (numIncs < 0) Then
      ' Non-strict, so an endDate between boundaries still gives a count rather than
      ' Integer.MinValue.
      numIncs = NumTimeIntervals(startDate, endDate, units, False)
    End If
    Dim retVal As New Common.Collections.SortedIndexSet(Of Date)(numIncs)
    Dim currDate As Date = startDate
    For i As Integer = 1 To numIncs
      retVal.Add(currDate)
      ' Each date steps from startDate, not from the previous one, so a day clamped at month end
      ' does not stay clamped in later months.
      currDate = IncrementDate(startDate, units, i)
    Next
    Return retVal
  End Function

  Public Function EnumerateTimeframeRanges() As Common.Collections.IReadOnlySortedIndexSet(Of DateRange)
    Dim tookLock As Boolean = False
    Try
      'Lock for cache variable is grabbed.
      Me._enumedTFRangeCacheSpinLock.Enter(tookLock)
      If (Me._enumedTimeframeRange Is Nothing) Then
        Me._enumedTimeframeRange = EnumerateTimeframeRanges(Me._startDate, Me._endDate, Me._units, Me._numIncs)
      End If
      Return Me._enumedTimeframeRange
    Finally
      If (tookLock) Then
        Me._enumedTFRangeCacheSpinLock.Exit()
      End If
    End Try
  End Function

  Public Shared Function EnumerateTimeframeRanges(ByVal startDate As Date, ByVal endDate As Date, ByVal units As Common.Time.TimeAccumulation.Units, Optional ByVal numIncs As Integer = -1) As Common.Collections.SortedIndexSet(Of DateRange)
    If (numIncs < 0) Then
      numIncs = NumTimeIntervals(startDate, endDate, units, False)
    End If

    Dim currDate As Date = startDate
    Dim retVal As New Common.Collections.SortedIndexSet(Of DateRange)(numIncs, Common.Collections.RangeComparer(Of Date, DateRange).INSTANCE)
    For i As Integer = 1 To numIncs
      Dim nextDate As Date = IncrementDate(startDate, units, i)
      ' Each range ends MARGIN before the next range starts, so adjacent ranges do not share
      ' their boundary instant.
      retVal.Add(New DateRange(currDate, nextDate - DRANONO.DateRange.MARGIN, True))
      currDate = nextDate
    Next
    Return retVal
  End Function

  ''' <summary>
  ''' Method used to increment dates based on time frame specification.
  ''' </summary>
  ''' <param name="toInc">Date that will be moved forward or backward in time represented by this TimeAccumulation instance.</param>
  ''' <param name="numIncs">Number of increments to make of the TimeFrameProviderHelper object when incrementing. Can be positive or negative.</param>
  ''' <returns>Date incremented/decremented by increment represented by relativeDelta amount.</returns>
  Public Function IncrementDate(ByVal toInc As Date, Optional ByVal numIncs As Integer = 1) As Date
    Return IncrementDate(toInc, _units, numIncs)
  End Function

  ''' <summary>
  ''' Method used to increment dates based on given time units and increment.
  ''' </summary>
  ''' <param name="toInc">Date that will be moved forward or backward in time represented by this TimeAccumulation instance.</param>
  ''' <param name="numIncs">Number of increments to make of the TimeFrameProviderHelper object when incrementing. Can be positive or negative.</param>
  ''' <returns>Date incremented/decremented by increment represented by relativeDelta amount.</returns>
  ''' <remarks>Type relative decrement easily, as the vector direction is carried in the TImeAccumulation instance unlike in
  ''' .NET TimeSpans</remarks>
  Public Shared Function IncrementDate(ByVal toInc As Date, ByVal givenUnits As Common.Time.TimeAccumulation.Units, Optional ByVal numIncs As Integer = 1, Optional ByVal throwOnError As Boolean = False) As Date
    ' Zero steps returns the input before the unit is checked, so even an unsupported unit does
    ' not throw.
    If (numIncs) = 0 Then Return toInc
    Try
      Select Case givenUnits
        Case Common.Time.TimeAccumulation.Units.Months
          Return toInc.AddMonths(numIncs)
        Case Common.Time.TimeAccumulation.Units.Years
          Return toInc.AddYears(numIncs)
        Case Common.Time.TimeAccumulation.Units.QuarterYears
          ' 3 * numIncs is overflow-checked, and an OverflowException is not caught by the clamp
          ' below.
          Return toInc.AddMonths(3 * numIncs)
        Case Common.Time.TimeAccumulation.Units.HalfYears
          Return toInc.AddMonths(6 * numIncs)
        Case Common.Time.TimeAccumulation.Units.FiveYears
          Return toInc.AddYears(5 * numIncs)
        Case Common.Time.TimeAccumulation.Units.Weeks
          Return toInc.AddDays(7 * numIncs)
        Case Common.Time.TimeAccumulation.Units.Days
          Return toInc.AddDays(numIncs)
        Case Common.Time.TimeAccumulation.Units.Hours
          Return toInc.AddHours(numIncs)
        Case Common.Time.TimeAccumulation.Units.Minutes
          Return toInc.AddMinutes((numIncs))
        Case Common.Time.TimeAccumulation.Units.Seconds
          Return toInc.AddSeconds((numIncs))
        Case Common.Time.TimeAccumulation.Units.Milliseconds
          Return toInc.AddMilliseconds(numIncs)
        Case Else
          ' ApplicationError is not an ArgumentOutOfRangeException, so an unsupported unit
          ' throws whatever throwOnError is.
          Throw New Common.Exceptions.ApplicationError("Invalid time unit """ & givenUnits.ToString() & """ in time frame provider IncrementDate method.")
      End Select
    Catch va As ArgumentOutOfRangeException
      If (throwOnError) Then
        Throw
      Else
        ' An out-of-range result clamps to Date.MinValue for backward steps and Date.MaxValue
        ' for forward steps.
        Return If(numIncs < 0, Date.MinValue, Date.MaxValue)
      End If
    End Try

    'It should impossible to get here and things would have failed by this point if the Date.Add_ operation threw
    Contract.Assert(False, "IncrementMethod reached unreachable code after Try-Catch block")
  End Function

  Public Function IncrementDate(ByVal toInc As Date, ByVal numIncs As Double) As Date
    ' An Integer argument binds to the Integer overload, so this overload is reached only with a
    ' Double.
    Return IncrementDate(toInc, _units, numIncs)
  End Function
  Public Shared Function IncrementDate(ByVal toInc As Date, ByVal givenUnits As Common.Time.TimeAccumulation.Units, ByVal numIncs As Double, Optional ByVal throwOnError As Boolean = False) As Date
    If (numIncs) = 0 Then Return toInc
    'Fit into integers if possible (keeps backwards flexibility and be a common case).
    Dim intIncs As Integer = CInt(Math.Truncate(numIncs))
    ' Whole values go to the Integer overload so the results match it exactly.
    If (intIncs = numIncs) Then
      Return IncrementDate(toInc, givenUnits, CInt(numIncs), throwOnError)
    Else
      Try
        'Integer Values Case - Add relative delta 1st and then additional partial fractional date.
        Select Case givenUnits
          Case Common.Time.TimeAccumulation.Units.Months
            Dim temp As Date = toInc.AddMonths(intIncs)
            Dim fractionLeft As Double = numIncs - intIncs
            ' The fraction is scaled by the length of the month reached after the whole months.
            ' For example, 0.5 adds 15 days in a 30-day month and 15.5 days in a 31-day month.
            Dim daysInCurrMonth As Integer = Date.DaysInMonth(temp.Year, temp.Month)
            Return temp.AddDays(daysInCurrMonth * fractionLeft)
          Case Common.Time.TimeAccumulation.Units.Years
            Dim temp As Date = toInc.AddYears(intIncs)
            Dim fractionLeft As Double = numIncs - intIncs
            ' A fractional year becomes months. For example, 2.25 years is 2 years plus 12 *
            ' 0.25 = 3 months, which takes the whole-month path.
            Return IncrementDate(temp, Common.Time.TimeAccumulation.Units.Months, 12 * fractionLeft, throwOnError)
          Case Common.Time.TimeAccumulation.Units.QuarterYears
            Dim temp As Date = toInc.AddMonths(3 * intIncs)
            Dim fractionLeft As Double = numIncs - intIncs
            Return IncrementDate(temp, Common.Time.TimeAccumulation.Units.Months, 3 * fractionLeft, throwOnError)
          Case Common.Time.TimeAccumulation.Units.HalfYears
            Dim temp As Date = toInc.AddMonths(6 * intIncs)
            Dim fractionLeft As Double = numIncs - intIncs
            Return IncrementDate(temp, Common.Time.TimeAccumulation.Units.Months, 6 * fractionLeft, throwOnError)
          Case Common.Time.TimeAccumulation.Units.FiveYears
            Dim temp As Date = toInc.AddYears(5 * intIncs)
            Dim fractionLeft As Double = numIncs - intIncs
            ' For example, 1.5 quinquennials is 5 years plus 2.5 years, which in turn becomes 2
            ' years plus 6 months.
            Return IncrementDate(temp, Common.Time.TimeAccumulation.Units.Years, 5 * fractionLeft, throwOnError)
          Case Common.Time.TimeAccumulation.Units.Weeks
            ' Weeks and sub-day units scale linearly with no calendar adjustment.
            Return toInc.AddDays(7 * numIncs)
          Case Common.Time.TimeAccumulation.Units.Days
            Return toInc.AddDays(numIncs)
          Case Common.Time.TimeAccumulation.Units.Hours
            Return toInc.AddHours(numIncs)
          Case Common.Time.TimeAccumulation.Units.Minutes
            Return toInc.AddMinutes(numIncs)
          Case Common.Time.TimeAccumulation.Units.Seconds
            Return toInc.AddSeconds(numIncs)
          Case Common.Time.TimeAccumulation.Units.Milliseconds
            Return toInc.AddMilliseconds(numIncs)
          Case Else
            Throw New Common.Exceptions.ApplicationError("Invalid time unit """ & givenUnits.ToString() & """ in time frame provider IncrementDate method.")
        End Select
      Catch va As ArgumentOutOfRangeException
        If (throwOnError) Then
          Throw
        Else
          Return If(numIncs < 0, Date.MinValue, Date.MaxValue)
        End If
      End Try
    End If

    'It should impossible to get here and things would have failed by this point if the Date.Add_ operation threw
    Contract.Assert(False, "IncrementMethod reached unreachable code after Try-Catch block")


  End Function

  ''' <summary>
  ''' Finds the first date on or before a given date that is in the timeframe range defined by _startDate and _units. In
  ''' other words, for a given date, if there is a time range in the timeframe range at or before this date, the latest one is returned.
  ''' This method is intended as a better replacement for the BinarySearch method used by CumThEcn.
  ''' </summary>
  ''' <param name="beforeOrAt">Given date.</param>
  ''' <returns>First date on or before <paramref name="beforeOrAt"/> in the timeframe range.</returns>
  ''' <remarks></remarks>
  Public Function LastValidDate(ByVal beforeOrAt As Date) As Date
    Return LastValidDate(beforeOrAt, _startDate, _units)
  End Function

  ''' <summary>
  ''' Finds the first date on or before a given date that is in the timeframe range defined by <paramref name="givenStart"/> and <paramref name="givenUnits"/>. In
  ''' other words, for a given date, if there is a time range in the timeframe range at or before this date, the latest one is returned.
  ''' This method is intended as a better replacement for the BinarySearch method used by CumThEcn.
  ''' </summary>
  ''' <param name="beforeOrAt">Given date.</param>
  ''' <returns>First date on or before <paramref name="beforeOrAt"/> in the timeframe range.</returns>
  ''' <remarks></remarks>
  Public Shared Function LastValidDate(ByVal beforeOrAt As Date, ByVal givenStart As Date, ByVal givenUnits As Common.Time.TimeAccumulation.Units) As Date
    ' Floor picks the boundary at or before the date. Before the start date this gives a
    ' boundary earlier than the start: -0.5 units floors to -1.
    Dim numIncs As Integer = CInt(Math.Floor(New Common.Time.TimeAccumulation(beforeOrAt - givenStart, givenUnits).InPrimaryUnits()))
    ' The unit length is approximate, so a boundary after short months can floor one too low.
    If IncrementDate(givenStart, givenUnits, numIncs + 1) <= beforeOrAt Then numIncs += 1
    Return IncrementDate(givenStart, givenUnits, numIncs)
  End Function

  ''' <summary>
  ''' Finds the first date on or after a given date that is in the timeframe range defined by _startDate and _units. In
  ''' other words, for a given date, if there is a time range in the timeframe range after the given date, the earliest one is returned.
  ''' </summary>
  ''' <param name="afterOrAt">Given date.</param>
  ''' <returns>First date on or after <paramref name="afterOrAt"/> in the timeframe range.</returns>
  ''' <remarks></remarks>
  Public Function NextValidDate(ByVal afterOrAt As Date) As Date
    Return NextValidDate(afterOrAt, _startDate, _units)
  End Function

  ''' <summary>
  ''' Finds the first date on or after a given date that is in the timeframe range defined by <paramref name="givenStart"/> and <paramref name="givenUnits"/>.
  ''' </summary>
  ''' <param name="afterOrAt">Given date.</param>
  ''' <returns>First date on or after <paramref name="afterOrAt"/> in the timeframe range.</returns>
  ''' <remarks></remarks>
  Public Shared Function NextValidDate(ByVal afterOrAt As Date, ByVal givenStart As Date, ByVal givenUnits As Common.Time.TimeAccumulation.Units) As Date
    ' Ceiling picks the boundary at or after the date. On an exact boundary Floor and Ceiling
    ' agree.
    Dim numIncs As Integer = CInt(Math.Ceiling(New Common.Time.TimeAccumulation(afterOrAt - givenStart, givenUnits).InPrimaryUnits()))
    Return IncrementDate(givenStart, givenUnits, numIncs)
  End Function

  ''' <summary>
  ''' Finds the closest date (in time) to the date passed in-- the dates just on either side of this date are searched
  ''' and the closest one is returned.
  ''' </summary>
  ''' <param name="toOrAt">Date to compare against timeframe dates</param>
  ''' <returns>Date in set of valid timeframe dates to toOrAt</returns>
  ''' <remarks>If the input date to be matched falls exactly between the last valid date and the next valid date, this method
  ''' returns the last valid date (i.e. biases early).</remarks>
  Public Function NearestValidDate(ByVal toOrAt As Date) As Date
    Return NearestValidDate(toOrAt, _startDate, _units)
  End Function
  ''' <summary>
  ''' Finds the closest date (in time) to the date passed in-- the dates just on either side of this date are searched
  ''' and the closest one is returned.
  ''' </summary>
  ''' <param name="toOrAt">Date to compare against timeframe dates</param>
  ''' <returns>Date in set of valid timeframe dates to toOrAt</returns>
  ''' <remarks>If the input date to be matched falls exactly between the last valid date and the next valid date, this method
  ''' returns the last valid date (i.e. biases early).</remarks>
  Public Shared Function NearestValidDate(ByVal toOrAt As Date, ByVal givenStart As Date, ByVal givenUnits As Common.Time.TimeAccumulation.Units) As Date
    ' low holds the following boundary from NextValidDate, and hi holds the preceding boundary
    ' from LastValidDate.
    Dim low As Date = NextValidDate(toOrAt, givenStart, givenUnits)
    Dim hi As Date = LastValidDate(toOrAt, givenStart, givenUnits)

    ' The strict < sends an exact tie to hi, the earlier boundary.
    Return If(low - toOrAt < toOrAt - hi, low, hi)
  End Function


  ''' <summary>
  ''' Search for the number of intervals between two time period.
  ''' </summary>
  ''' <param name="fromDate">Date to start measuring time frame</param>
  ''' <param name="toDate">Date to end measuring time frame</param>
  ''' <param name="strict">Indicates how to methods should act if <paramref name="fromDate"/> and
  ''' <paramref name="toDate"/> fall exactly on a time interval. <c>False</c> errors on the true side of the timeframe
  ''' (the one farthest for UNN), <c>True</c> errors on the unsupported side of the timeframe (that closest to UNN).</param>
  ''' <returns>Number of time intervals between dates.</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property NumTimeIntervals(ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal strict As Boolean = True) As Integer
    Get
      Return NumTimeIntervals(fromDate, toDate, _units, strict)
    End Get
  End Property


  ''' <summary>
  ''' Search for the number of intervals between two time period.
  ''' </summary>
  ''' <param name="fromDate">Date to start measuring time frame</param>
  ''' <param name="toDate">Date to end measuring time frame</param>
  ''' <param name="strict">Indicates how to methods should act if <paramref name="fromDate"/> and
  ''' <paramref name="toDate"/> fall exactly on a time interval. <c>False</c> errors on the true side of the timeframe
  ''' (the one farthest for UNN), <c>True</c> errors on the unsupported side of the timeframe (that closest to UNN).</param>
  ''' <returns>Number of time intervals between dates.</returns>
  ''' <remarks></remarks>
  Public Shared ReadOnly Property NumTimeIntervals(ByVal fromDate As Date, ByVal toDate As Date, ByVal givenUnits As Common.Time.TimeAccumulation.Units, Optional ByVal strict As Boolean = True) As Integer
    Get
      '--- Calculate numIncs based on ratio of time intervals and standardized time units ---
      Dim numIncs As Integer = CInt((New Common.Time.TimeAccumulation(toDate - fromDate, givenUnits).InPrimaryUnits()))
      '--- Calculate an approximate end date based on the first numIncs intervals -- unlikely on its own to be exactly matching the desired day ---
      Dim estEndDate As Date = IncrementDate(fromDate, givenUnits, numIncs)
      ' The first estimate rounds the span in units with CInt. Calendar units vary in length
      ' (months run 28 to 31 days), so the estimate is then corrected one unit at a time. Strict
      ' mode returns Integer.MinValue when toDate is not on a boundary. Non-strict mode returns
      ' the count of the last boundary short of toDate. Equal dates return 0.
      If estEndDate = toDate Then
        Return numIncs
      ElseIf IsTooFar(fromDate, toDate, estEndDate) Then
        '--- New computational path
        '---Loops by 1
        '--- We know that estEndDate is wrong by at least one iteration past toDate. We now
        '--- Determine whether <= numIncs intervals are correct
        '  ********************* OR *****************
        '--- > numIncs intervals are correct
        Dim multiple As Integer = If((numIncs < 0), 1, -1)
        ' The estimate has overshot toDate, so the loop steps back toward fromDate, opposite to
        ' the sign of numIncs.
        Dim newNum As Integer = multiple

        Dim estNextEndDate As Date

        'The current date if it is after the requested date is not the intervals of interest.  Next date is ahead or correct
        While True
          ' Each trial re-increments from estEndDate by the total newNum, not from the previous
          ' trial, so month-end clamping does not accumulate.
          estNextEndDate = IncrementDate(estEndDate, givenUnits, newNum)

          If estNextEndDate = toDate Then
            Return numIncs + newNum
          ElseIf IsNotFarEnough(fromDate, toDate, estNextEndDate) Then
            ' Passing toDate without hitting it means toDate lies between two boundaries.
            If strict Then Return Integer.MinValue Else Return numIncs + newNum    'returns the interval before or at the toDate
          Else
            newNum += multiple
          End If
        End While
      Else         'IsNotFarEnough(fromDate, toDate, estEndDate) = True
        '--- The estimated number of increments is pointing to a date that is too early -- we want to find how
        '--- many increments to add to </> numIncs. The cases of either increments before (for a negative numIncs) or 
        '--- after (for a positive numIncs) give the same result as this branch.
        '--- To accomplish this scenario on either positive or negative numIncs, we "flip" things so we are 
        '--- incrementing in the same direction that linearlly takes us towards toDate.
        Dim multiple As Integer = If((toDate < fromDate), -1, 1)
        ' The estimate falls short of toDate, so the loop keeps stepping toward toDate. The
        ' direction comes from the dates, as numIncs is 0 when a backward range is under one unit.
        Dim newNum As Integer = multiple
        Dim estNextEndDate As Date

        ' Loops by 1
        While True
          estNextEndDate = IncrementDate(estEndDate, givenUnits, newNum)        'The current date if it is before the requested date is not the intervals of interest.  Next date is correct or after

          If estNextEndDate = toDate Then          'Increments to get here is newNum
            Return numIncs + newNum
          ElseIf IsTooFar(fromDate, toDate, estNextEndDate) Then          'Increments to get here are currentMultiplier - (1 + loopCounter)
            ' Non-strict mode backs off one step to the last boundary before toDate.
            If strict Then Return Integer.MinValue Else Return numIncs + newNum - multiple
          Else
            newNum += multiple
          End If
        End While
      End If
    End Get
  End Property

#Region "IDisposable Support"
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Dispose only records the flag. The spin locks and caches hold nothing that needs
    ' releasing.
    Me._disposedValue = True
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#End Region '"Class Methods"

  ''' <summary>
  ''' "Too far" is judged along the direction from fromDate to toDate. Both tests are False when
  ''' the dates are equal, so the callers' equality check decides that case.
  ''' </summary>
  Private Shared Function IsTooFar(ByVal fromDate As Date, ByVal toDate As Date, ByVal testDate As Date) As Boolean
    If (fromDate < toDate) Then
      Return testDate > toDate
    ElseIf (fromDate > toDate) Then
      Return testDate < toDate
    Else        'fromDate = toDate
      Return False
    End If
  End Function

  Private Shared Function IsNotFarEnough(ByVal fromDate As Date, ByVal toDate As Date, ByVal testDate As Date) As Boolean
    If (fromDate < toDate) Then
      Return testDate < toDate
    ElseIf (fromDate > toDate) Then
      Return testDate > toDate
    Else        'fromDate = toDate
      Return False
    End If
  End Function

End Class
