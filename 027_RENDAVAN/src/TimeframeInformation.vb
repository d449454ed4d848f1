' Describes a time frame as a start date plus a count of calendar or clock units, and splits it
' into consecutive periods. The constructor derives EndDate by stepping StartDate forward,
' IncrementDate does all unit arithmetic, and EnumerateTimeframe builds and caches the period list
' under a lock. The shared NumIncrements overload works the other way. It estimates a unit count
' from a nominal unit length, then steps one unit at a time until it lands on or passes the target
' date.
Imports System.Runtime.Serialization

''' <summary>
''' Serialization carries the four properties and the cached period array; the lock object is
''' excluded and recreated in OnDeserialization.
''' </summary>
<Serializable()> _
Public Class TimeframeInformation
    Implements IDeserializationCallback

    ''' <summary>
    ''' Subtracted from the start of the next period to give the inclusive end of the current one.
    ''' </summary>
    <NonSerialized()> _
    Public Shared ReadOnly MARGIN As New TimeSpan(0, 0, 0, 0, 1)

    ' The first date and time in the time frame
    Public Property StartDate As Date
     
    ' The last date and time in the time frame
    Public Property EndDate As Date

    Public Enum Units As Byte
        Milliseconds = 0
        Seconds
        Minutes
        Hours
        Days
        Weeks
        Months
        Years
        QuarterYears
        HalfYears
        FiveYears
    End Enum

    ' Time unit used in the time frame
    Public Property TimeUnits As Units
    
    ' Number of time units (number of years, number of months [possibly 24], etc), inclusive, used in the time frame
    Public Property NumIncrements As Integer

   Public ReadOnly Property FullRange() As DatePair
        Get
            Return New DatePair(StartDate, EndDate)
        End Get
    End Property

    ''' <summary>
    ''' For a three-month frame from 1 Jan, EndDate is 1 Apr 00:00 and this range ends at 31 Mar
    ''' 23:59:59.999, matching the last enumerated period.
    ''' </summary>
    Public ReadOnly Property AdjustedRange() As DatePair
        Get
            Return New DatePair(StartDate, EndDate - MARGIN)
        End Get
    End Property

    ''' <summary>
    ''' Returns the next period's start, one TimeUnits step after periodStart, with no MARGIN
    ''' subtracted.
    ''' </summary>
    Public Function GetPeriodEndDate(ByVal periodStart As Date) As Date
        Return IncrementDate(periodStart, TimeUnits, 1)
    End Function

    ''' <summary>
    ''' Gives the inclusive end of a one-unit period: Months from 1 Jan 00:00 gives 31 Jan
    ''' 23:59:59.999.
    ''' </summary>
    Public Shared Function GetPeriodEndDate(ByVal periodStart As Date, ByVal givenUnits As Units) As Date
        Return IncrementDate(periodStart, givenUnits, 1) - MARGIN
    End Function

    Private _ranges As DatePair()
    ''' <summary>
    ''' Not serialized, so OnDeserialization must recreate it before EnumerateTimeframe can lock on
    ''' it.
    ''' </summary>
    <NonSerialized()> Private _rngLock As New Object

    ''' <summary>
    ''' Built once, on the first call; later calls return the same array instance, and the lock
    ''' makes concurrent first callers wait for a single build.
    ''' </summary>
    Public Function EnumerateTimeframe() As DatePair()
        SyncLock _rngLock
            If _ranges IsNot Nothing Then
                Return _ranges
            End If
            ' A NumIncrements of zero yields an empty array.
            _ranges = New DatePair(NumIncrements - 1) {}
            Dim currentDate As Date = StartDate
            For i As Integer = 0 To NumIncrements - 1
                ' Each period starts where the previous one ended, and each end steps from StartDate,
                ' so month-end clamping does not carry forward: 31 Jan, 28 Feb, 31 Mar in a non-leap year.
                Dim incrementedDate As Date = IncrementDate(StartDate, i + 1)
                ' Ending one MARGIN before the next start keeps the periods contiguous and
                ' non-overlapping.
                _ranges(i) = New DatePair(currentDate, incrementedDate - MARGIN)
                currentDate = incrementedDate
            Next
            Return _ranges
        End SyncLock
    End Function

    ' Gets the total, inclusive, number of iterations, in the given time units, between the two dates given
    Public Shared ReadOnly Property NumIncrements(ByVal fromDate As Date, ByVal toDate As Date, ByVal givenUnits As Units, Optional ByVal strict As Boolean = True) As Integer
        Get
            ' Get the approximation
            Dim numIncrs As Integer = CInt((toDate - fromDate).TotalMilliseconds / MillisecondsPer(givenUnits))
            ' The rounded estimate is checked by real calendar arithmetic: for Months from 1 Jan
            ' to 1 Apr in a non-leap year, 90 days over 30 gives 3, and adding 3 months lands
            ' exactly on 1 Apr.
            Dim incrementedDate As Date = IncrementDate(fromDate, givenUnits, numIncrs)
            If incrementedDate = toDate Then
                Return numIncrs
            ElseIf IsTooFar(fromDate, toDate, incrementedDate) Then
                ' The estimate overshot, so steps move back toward fromDate; the step is +1 when
                ' the count is negative, since the frame then runs backwards.
                Dim stepping As Integer = If(numIncrs < 0, 1, -1)
                Dim steps As Integer = stepping
                Do
                    Dim steppedDate As Date = IncrementDate(incrementedDate, givenUnits, steps)
                    If steppedDate = toDate Then
                        Return numIncrs + steps
                    ElseIf IsNotFarEnough(fromDate, toDate, steppedDate) Then
                        ' Stepping back passed toDate without hitting it: strict gives
                        ' Integer.MinValue, otherwise the count falling just short.
                        If strict Then
                            Return Integer.MinValue
                        Else
                            Return numIncrs + steps
                        End If
                    End If
                    steps += stepping
                Loop
            Else
                ' The estimate fell short: from 1 Jan to 15 Mar in Months, 73 days over 30 rounds
                ' to 2, giving 1 Mar, and the next step reaches 1 Apr.
                Dim stepping As Integer = If(toDate < fromDate, -1, 1)
                Dim steps As Integer = stepping
                Do
                    Dim steppedDate As Date = IncrementDate(incrementedDate, givenUnits, steps)
                    If steppedDate = toDate Then
                        Return numIncrs + steps
                    ElseIf IsTooFar(fromDate, toDate, steppedDate) Then
                        ' In that example strict returns Integer.MinValue; otherwise 2, the last
                        ' count not past toDate.
                        If strict Then
                            Return Integer.MinValue
                        Else
                            Return numIncrs + steps - stepping
                        End If
                    End If
                    steps += stepping
                Loop
            End If
        End Get
    End Property

    ' Adds the given number of units to the given datetime and returns the result
    Public Function IncrementDate(ByVal toInc As Date, Optional ByVal numIncs As Integer = 1, Optional ByVal throwOnError As Boolean = False) As Date
        Return IncrementDate(toInc, TimeUnits, numIncs, throwOnError)
    End Function

    ' Adds the given number of units to the given datetime and returns the result
    Public Shared Function IncrementDate(ByVal toInc As Date, ByVal givenUnits As Units, Optional ByVal numIncs As Integer = 1, Optional ByVal throwOnError As Boolean = False) As Date
        If numIncs = 0 Then
            Return toInc
        End If
        Try
            Select Case givenUnits
                Case Units.Years
                    Return toInc.AddYears(numIncs)
                Case Units.Months
                    Return toInc.AddMonths(numIncs)
                Case Units.QuarterYears
                    ' Month-based units inherit AddMonths clamping: 31 Aug plus one quarter is 30
                    ' Nov.
                    Return toInc.AddMonths(numIncs * 3)
                Case Units.HalfYears
                    Return toInc.AddMonths(numIncs * 6)
                Case Units.FiveYears
                    Return toInc.AddYears(numIncs * 5)
                Case Units.Weeks
                    Return toInc.AddDays(numIncs * 7)
                Case Units.Days
                    Return toInc.AddDays(numIncs)
                Case Units.Hours
                    Return toInc.AddHours(numIncs)
                Case Units.Minutes
                    Return toInc.AddMinutes(numIncs)
                Case Units.Seconds
                    Return toInc.AddSeconds(numIncs)
                Case Units.Milliseconds
                    Return toInc.AddMilliseconds(numIncs)
                Case Else
                    Throw New ArgumentException("Invalid time unit """ & givenUnits.ToString() & """ in time frame provider IncrementDate method.")
            End Select
        Catch
            ' Out-of-range results and the invalid-unit exception both land here; without
            ' throwOnError the result clamps to Date.MinValue for negative counts and
            ' Date.MaxValue otherwise.
            If throwOnError Then
                Throw
            ElseIf numIncs < 0 Then
                Return Date.MinValue
            Else
                Return Date.MaxValue
            End If
        End Try
    End Function

    ''' <summary>
    ''' True when testDate has passed toDate in the direction from fromDate; if both are equal, any
    ''' date at or before fromDate counts.
    ''' </summary>
    Private Shared Function IsTooFar(ByVal fromDate As Date, ByVal toDate As Date, ByVal testDate As Date) As Boolean
        If fromDate < toDate Then
            Return (testDate > toDate)
        ElseIf fromDate > toDate Then
            Return (testDate < toDate)
        Else
            Return (testDate <= fromDate)
        End If
    End Function

    ''' <summary>
    ''' Mirror of IsTooFar: true when testDate has not yet reached toDate; if both are equal, any
    ''' date at or after fromDate counts.
    ''' </summary>
    Private Shared Function IsNotFarEnough(ByVal fromDate As Date, ByVal toDate As Date, ByVal testDate As Date) As Boolean
        If fromDate < toDate Then
            Return (testDate < toDate)
        ElseIf fromDate > toDate Then
            Return (testDate > toDate)
        Else
            Return (testDate >= fromDate)
        End If
    End Function

    ' Returns the milliseconds in one increment of the given units
    ' Can be used to roughly validate the length of a time frame
    Private Shared ReadOnly Property MillisecondsPer(ByVal givenUnits As Units, Optional ByVal throwOnError As Boolean = False) As Long
        Get
            ' Nominal lengths serve only the estimate in NumIncrements: 365-day years and 30-day
            ' months, with the stepping there correcting the difference. An unknown unit gives 0
            ' unless throwOnError is set.
            Select Case givenUnits
                Case Units.Years
                    Return CLng((24 * 365) * TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.Months
                    Return CLng((24 * 30) * TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.QuarterYears
                    Return CLng((24 * 30 * 3) * TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.HalfYears
                    Return CLng((24 * 30 * 6) * TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.FiveYears
                    Return CLng((24 * 365 * 5) * TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.Weeks
                    Return CLng((24 * 7) * TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.Days
                    Return CLng(24 * TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.Hours
                    Return CLng(TimeSpan.TicksPerHour \ TimeSpan.TicksPerMillisecond)
                Case Units.Minutes
                    Return CLng(TimeSpan.TicksPerMinute \ TimeSpan.TicksPerMillisecond)
                Case Units.Seconds
                    Return CLng(TimeSpan.TicksPerSecond \ TimeSpan.TicksPerMillisecond)
                Case Units.Milliseconds
                    Return 1
                Case Else
                    If throwOnError Then
                        Throw New ArgumentException("Invalid time unit """ & givenUnits.ToString() & """ in time frame provider IncrementDate method.")
                    End If
                    Return 0
            End Select
        End Get
    End Property

    ' Purpose: constructor; sets the underlying time frame units, start date, and end date
    Protected Friend Sub New(ByVal startDate As Date, ByVal numIncs As Integer, ByVal timeUnits As Units)
        Me.StartDate = startDate
        Me.NumIncrements = numIncs
        ' Must precede the next line, because the instance IncrementDate reads TimeUnits.
        Me.TimeUnits = timeUnits
        EndDate = IncrementDate(startDate, numIncs)
    End Sub

    ' Purpose: rebuilds the post-deserialization deleted state
    Public Sub OnDeserialization(ByVal sender As Object) Implements IDeserializationCallback.OnDeserialization
        ' Field initializers do not run during deserialization, so without this SyncLock would get
        ' Nothing and throw.
        _rngLock = New Object()
    End Sub
End Class
