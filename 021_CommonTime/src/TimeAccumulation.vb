' Represents a signed span of time held as a whole number of milliseconds, together with a
' preferred unit used to read, print and scale it. Every unit is converted through fixed
' millisecond constants that model a 365-day year and a 30-day month, so calendar lengths never
' vary. Add, Subtract and Reset change the stored total in place and return the structure. The
' operators work on by-value copies, so their operands are left unchanged. The In... methods give
' fractional amounts, the Total... properties round those to Long, and the ...Only properties
' split the total into remainders that ToString joins into text that Parse reads back.
Imports System.Text.Json.Serialization
Imports System.Text.RegularExpressions

<Serializable()>
Public Structure TimeAccumulation
    Implements IEquatable(Of TimeAccumulation), IComparable(Of TimeAccumulation)

#Region "Fields"

    ''' <summary>
    ''' The unit table assumes a 365-day year, a 30-day month and a 7-day week. Months per year is
    ''' therefore 365/30 = 12.1666... rather than 12, and weeks per year is 365/7. The five-year
    ''' values are five times the year values, e.g. 5 × 31,536,000,000 = 157,680,000,000 ms, which
    ''' needs a Long.
    ''' </summary>
    <NonSerialized()> Public Const MONTHS_IN_FIVEYEAR As Double = 60.83333333333334R
    <NonSerialized()> Public Const HALVES_IN_FIVEYEAR As Long = 10
    <NonSerialized()> Public Const QUARTERS_IN_FIVEYEAR As Long = 20
    <NonSerialized()> Public Const WEEKS_IN_FIVEYEAR As Double = 260.7142857142857R
    <NonSerialized()> Public Const DAYS_IN_FIVEYEAR As Long = 1825
    <NonSerialized()> Public Const HOURS_IN_FIVEYEAR As Long = 43800
    <NonSerialized()> Public Const MINUTES_IN_FIVEYEAR As Long = 2628000
    <NonSerialized()> Public Const SECONDS_IN_FIVEYEAR As Long = 157680000
    <NonSerialized()> Public Const MILLISECONDS_IN_FIVEYEAR As Long = 157680000000

    <NonSerialized()> Public Const MONTHS_IN_YEAR As Double = 12.166666666666668R
    <NonSerialized()> Public Const HALVES_IN_YEAR As Long = 2
    <NonSerialized()> Public Const QUARTERS_IN_YEAR As Long = 4
    <NonSerialized()> Public Const WEEKS_IN_YEAR As Double = 52.142857142857146R
    <NonSerialized()> Public Const DAYS_IN_YEAR As Long = 365
    <NonSerialized()> Public Const HOURS_IN_YEAR As Long = 8760
    <NonSerialized()> Public Const MINUTES_IN_YEAR As Long = 525600
    <NonSerialized()> Public Const SECONDS_IN_YEAR As Long = 31536000
    <NonSerialized()> Public Const MILLISECONDS_IN_YEAR As Long = 31536000000

    ''' <summary>
    ''' Half-year and quarter-year values are Double because a half-year is 182.5 days and a quarter
    ''' is 91.25 days. Products with these constants stay Double until they are converted to a Long
    ''' millisecond count.
    ''' </summary>
    <NonSerialized()> Public Const QUARTERS_IN_HALF As Double = 2.0R
    <NonSerialized()> Public Const MONTHS_IN_HALF As Double = 6.083333333333334R
    <NonSerialized()> Public Const WEEKS_IN_HALF As Double = 26.071428571428573R
    <NonSerialized()> Public Const DAYS_IN_HALF As Double = 182.5R
    <NonSerialized()> Public Const HOURS_IN_HALF As Double = 4380.0R
    <NonSerialized()> Public Const MINUTES_IN_HALF As Double = 262800.0R
    <NonSerialized()> Public Const SECONDS_IN_HALF As Double = 15768000.0R
    <NonSerialized()> Public Const MILLISECONDS_IN_HALF As Double = 15768000000.0R

    <NonSerialized()> Public Const MONTHS_IN_QUARTER As Double = 3.041666666666667R
    <NonSerialized()> Public Const WEEKS_IN_QUARTER As Double = 13.035714285714286R
    <NonSerialized()> Public Const DAYS_IN_QUARTER As Double = 91.25R
    <NonSerialized()> Public Const HOURS_IN_QUARTER As Double = 2190.0R
    <NonSerialized()> Public Const MINUTES_IN_QUARTER As Double = 131400.0R
    <NonSerialized()> Public Const SECONDS_IN_QUARTER As Double = 7884000.0R
    <NonSerialized()> Public Const MILLISECONDS_IN_QUARTER As Double = 7884000000.0R

    ''' <summary>
    ''' A month is exactly 30 days (2,592,000,000 ms) throughout this structure, so twelve months
    ''' add up to 360 days, not one year.
    ''' </summary>
    <NonSerialized()> Public Const WEEKS_IN_MONTH As Double = 4.285714285714286R
    <NonSerialized()> Public Const DAYS_IN_MONTH As Long = 30
    <NonSerialized()> Public Const HOURS_IN_MONTH As Long = 720
    <NonSerialized()> Public Const MINUTES_IN_MONTH As Long = 43200
    <NonSerialized()> Public Const SECONDS_IN_MONTH As Long = 2592000
    <NonSerialized()> Public Const MILLISECONDS_IN_MONTH As Long = 2592000000

    <NonSerialized()> Public Const DAYS_IN_WEEK As Long = 7
    <NonSerialized()> Public Const HOURS_IN_WEEK As Long = 168
    <NonSerialized()> Public Const MINUTES_IN_WEEK As Long = 10080
    <NonSerialized()> Public Const SECONDS_IN_WEEK As Long = 604800
    <NonSerialized()> Public Const MILLISECONDS_IN_WEEK As Long = 604800000

    <NonSerialized()> Public Const HOURS_IN_DAY As Long = 24
    <NonSerialized()> Public Const MINUTES_IN_DAY As Long = 1440
    <NonSerialized()> Public Const SECONDS_IN_DAY As Long = 86400
    <NonSerialized()> Public Const MILLISECONDS_IN_DAY As Long = 86400000

    <NonSerialized()> Public Const MINUTES_IN_HOUR As Long = 60
    <NonSerialized()> Public Const SECONDS_IN_HOUR As Long = 3600
    <NonSerialized()> Public Const MILLISECONDS_IN_HOUR As Long = 3600000

    <NonSerialized()> Public Const SECONDS_IN_MINUTE As Long = 60
    <NonSerialized()> Public Const MILLISECONDS_IN_MINUTE As Long = 60000

    <NonSerialized()> Public Const MILLISECONDS_IN_SECOND As Long = 1000

    ''' <summary>
    ''' Signed millisecond count that holds the entire amount; conversions, comparisons and
    ''' arithmetic all work from it, and a negative value means a negative span.
    ''' </summary>
    Private _totalTime As Long
    ''' <summary>
    ''' Preferred unit for reading and printing the amount. Changing it through PrimaryUnits leaves
    ''' _totalTime as it is, yet the unit still takes part in Equals and GetHashCode.
    ''' </summary>
    Private _primaryUnits As Units
    ''' <summary>
    ''' Matches the text ToString writes. Group 1 is an optional leading minus, group 2 the required
    ''' years before '-', group 3 optional weeks followed by ', ', and group 4 optional days
    ''' followed by '.'. Groups 5 to 7 are hours, minutes and seconds, and group 8 is an optional
    ''' one-to-three-digit fraction of a second.
    ''' </summary>
    <NonSerialized()>
    Private Shared ReadOnly PARSE_RX As New Regex("^(-?)(?:(\d+)-)(?:(\d+), )?(?:(\d+)\.)?(\d+)\:(\d+)\:(\d+)(?:\.(\d{1,3}))?$")

#End Region

#Region "Functions"

    ''' <summary>
    ''' Byte-backed unit list ordered from smallest to largest, with Undefined last. The unit
    ''' switches in this structure have no case for Undefined and throw when given it.
    ''' </summary>
    Public Enum Units As Byte
        Milliseconds = 0 : Seconds : Minutes : Hours : Days : Weeks : Months : Years : QuarterYears : HalfYears : FiveYears : Undefined
    End Enum

    ''' <summary>
    ''' Turns an amount in the given unit into milliseconds by multiplying by the matching constant.
    ''' The Double product is narrowed to Long on return, rounding to the nearest millisecond, e.g.
    ''' 1.5 Hours gives 1.5 × 3,600,000 = 5,400,000. Undefined falls to Case Else and throws.
    ''' </summary>
    Public Shared Function GetMillisecondsInUnits(initTime As Double, primaryUnits As Units) As Long
        Select Case primaryUnits
            Case Units.Days : Return initTime * MILLISECONDS_IN_DAY
            Case Units.Hours : Return initTime * MILLISECONDS_IN_HOUR
            Case Units.Milliseconds : Return initTime
            Case Units.Minutes : Return initTime * MILLISECONDS_IN_MINUTE
            Case Units.Seconds : Return initTime * MILLISECONDS_IN_SECOND
            Case Units.Weeks : Return initTime * MILLISECONDS_IN_WEEK
            Case Units.Months : Return initTime * MILLISECONDS_IN_MONTH
            Case Units.QuarterYears : Return initTime * MILLISECONDS_IN_QUARTER
            Case Units.HalfYears : Return initTime * MILLISECONDS_IN_HALF
            Case Units.Years : Return initTime * MILLISECONDS_IN_YEAR
            Case Units.FiveYears : Return initTime * MILLISECONDS_IN_FIVEYEAR
            Case Else : Throw New Exception("Invalid units supplied to constructor in time accumulation object")
        End Select
    End Function

    ''' <summary>
    ''' Converts a bare amount between units by way of milliseconds. With the default amount of 1 it
    ''' yields a ratio, e.g. Convert(Days, Hours) goes 1 day → 86,400,000 ms → 24.
    ''' </summary>
    Public Shared Function Convert(from As Units, into As Units, Optional amount As Double = 1.0R) As Double
        Return InUnits(from, into, amount)
    End Function

    ''' <summary>
    ''' The structure arrives by value, so only the returned copy gets the new unit. Its millisecond
    ''' total is kept, so it is the amount reported in the primary unit that changes.
    ''' </summary>
    Public Shared Function Convert(from As TimeAccumulation, ByVal into As Units) As TimeAccumulation
        from.PrimaryUnits = into
        Return from
    End Function

    ''' <summary>
    ''' Orders by milliseconds alone, so two values with the same total but different units compare
    ''' as 0 while Equals still returns False for them.
    ''' </summary>
    Public Function CompareTo(other As TimeAccumulation) As Integer Implements IComparable(Of TimeAccumulation).CompareTo
        Return _totalTime.CompareTo(other._totalTime)
    End Function

    ''' <summary>
    ''' Enum.Parse returns Object, which is converted to Units on return. With ignoreCase left True,
    ''' 'hours' and 'HOURS' both give Units.Hours, and a name not in the enum makes Enum.Parse
    ''' throw.
    ''' </summary>
    Public Shared Function UnitsFromString(str As String, Optional ignoreCase As Boolean = True) As Units
        Return [Enum].Parse(GetType(Units), str, ignoreCase)
    End Function

#End Region

#Region "PrimaryUnits Properties"

    ''' <summary>
    ''' Keeps the number and swaps the unit under it: the setter reads the amount in the old unit
    ''' and rebuilds the total from that same number in the new unit. For 7,200,000 ms in Hours,
    ''' setting Days reads 2 and resets to 2 days, which is 172,800,000 ms.
    ''' </summary>
    <JsonIgnore()>
    Public Property PrimaryUnitsScaled As Units
        Get
            Return PrimaryUnits
        End Get
        Set(value As Units) 'После присвоения будет изменено значение _primaryUnits и _totalTime
            If value <> _primaryUnits Then
                Dim oldUnitsAmt As Double = InPrimaryUnits()
                Reset(oldUnitsAmt, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes only how the stored total is read, leaving _totalTime untouched; 7,200,000 ms
    ''' reports 2 as Hours and 120 as Minutes. PrimaryUnitsScaled is the setter that rewrites the
    ''' total.
    ''' </summary>
    Public Property PrimaryUnits As Units
        Get
            Return _primaryUnits
        End Get
        Set(value As Units) 'После присвоения изменится только значение _primaryUnits
            If value <> _primaryUnits Then
                _primaryUnits = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Picks the largest unit in which the total is a whole number. It tries five-years, years,
    ''' half-years, quarter-years, weeks, days, hours, minutes, seconds and milliseconds in that
    ''' order; months are not among the candidates. A value already in FiveYears is left alone. For
    ''' 5,400,000 ms, hours give 1.5 and minutes give 90, so Minutes is chosen.
    ''' </summary>
    Public Sub ResetToMaxUnits()
        If _primaryUnits <> Units.FiveYears Then
            ' A zero total is whole in every unit, so it lands on FiveYears here.
            If IsWhole(InUnits(Units.FiveYears)) Then
                _primaryUnits = Units.FiveYears
            ElseIf IsWhole(InUnits(Units.Years)) Then
                _primaryUnits = Units.Years
            ElseIf IsWhole(InUnits(Units.HalfYears)) Then
                _primaryUnits = Units.HalfYears
            ElseIf IsWhole(InUnits(Units.QuarterYears)) Then
                _primaryUnits = Units.QuarterYears
            ElseIf IsWhole(InUnits(Units.Weeks)) Then
                _primaryUnits = Units.Weeks
            ElseIf IsWhole(InUnits(Units.Days)) Then
                _primaryUnits = Units.Days
            ElseIf IsWhole(InUnits(Units.Hours)) Then
                _primaryUnits = Units.Hours
            ElseIf IsWhole(InUnits(Units.Minutes)) Then
                _primaryUnits = Units.Minutes
            ElseIf IsWhole(InUnits(Units.Seconds)) Then
                _primaryUnits = Units.Seconds
            ElseIf IsWhole(InUnits(Units.Milliseconds)) Then
                _primaryUnits = Units.Milliseconds
            End If
        End If
    End Sub

#End Region

#Region "Adding and subtracting values"

#Region "Adding"

    ''' <summary>
    ''' Adds only the other value's milliseconds; this instance keeps its own primary unit.
    ''' </summary>
    Public Function Add(other As TimeAccumulation) As TimeAccumulation
        Return AddMilliseconds(other._totalTime)
    End Function

    ''' <summary>
    ''' The temporary built here converts amt through GetMillisecondsInUnits, so 2 Weeks adds
    ''' 1,209,600,000 ms. An Undefined unit throws from that constructor.
    ''' </summary>
    Public Function Add(amt As Double, ByVal inUnits As Units) As TimeAccumulation
        Return Add(New TimeAccumulation(amt, inUnits))
    End Function

    ''' <summary>
    ''' Each AddXxx multiplies by its millisecond constant and hands the Double to AddMilliseconds,
    ''' whose Long parameter rounds it, e.g. AddDays(1.5) adds 129,600,000 ms.
    ''' </summary>
    Public Function AddFiveYears(fiveYears As Double) As TimeAccumulation
        Return AddMilliseconds(fiveYears * MILLISECONDS_IN_FIVEYEAR)
    End Function

    Public Function AddYears(years As Double) As TimeAccumulation
        Return AddMilliseconds(years * MILLISECONDS_IN_YEAR)
    End Function

    Public Function AddHalfYears(halfYears As Double) As TimeAccumulation
        Return AddMilliseconds(halfYears * MILLISECONDS_IN_HALF)
    End Function

    Public Function AddQuarterYears(quarterYears As Double) As TimeAccumulation
        Return AddMilliseconds(quarterYears * MILLISECONDS_IN_QUARTER)
    End Function

    Public Function AddMonths(months As Double) As TimeAccumulation
        Return AddMilliseconds(months * MILLISECONDS_IN_MONTH)
    End Function

    Public Function AddWeeks(weeks As Double) As TimeAccumulation
        Return AddMilliseconds(weeks * MILLISECONDS_IN_WEEK)
    End Function

    Public Function AddDays(days As Double) As TimeAccumulation
        Return AddMilliseconds(days * MILLISECONDS_IN_DAY)
    End Function

    Public Function AddHours(hrs As Double) As TimeAccumulation
        Return AddMilliseconds(hrs * MILLISECONDS_IN_HOUR)
    End Function

    Public Function AddMinutes(mins As Double) As TimeAccumulation
        Return AddMilliseconds(mins * MILLISECONDS_IN_MINUTE)
    End Function

    Public Function AddSeconds(secs As Double) As TimeAccumulation
        Return AddMilliseconds(secs * MILLISECONDS_IN_SECOND)
    End Function

    ''' <summary>
    ''' Changes _totalTime in place and returns Me, which for a structure is a copy taken after the
    ''' change. A chained call such as x.AddDays(1).AddHours(1) therefore applies the second step to
    ''' that copy, not to x.
    ''' </summary>
    Public Function AddMilliseconds(msecs As Long) As TimeAccumulation
        If msecs <> 0 Then _totalTime += msecs
        Return Me
    End Function

    ''' <summary>
    ''' Interprets amt in the current primary unit, so with Hours set, AddPrimaryUnits(2) adds
    ''' 7,200,000 ms.
    ''' </summary>
    Public Function AddPrimaryUnits(amt As Double) As TimeAccumulation
        Return Add(amt, _primaryUnits)
    End Function

#End Region

#Region "Subtracting"

    ''' <summary>
    ''' Mirror of Add: only the other value's milliseconds are removed, and the result may go
    ''' negative.
    ''' </summary>
    Public Function Subtract(other As TimeAccumulation) As TimeAccumulation
        Return SubtractMilliseconds(other._totalTime)
    End Function

    ''' <summary>
    ''' Uses the same conversion path as Add(amt, inUnits), so 3 Days removes 259,200,000 ms.
    ''' </summary>
    Public Function Subtract(amt As Double, ByVal inUnits As Units) As TimeAccumulation
        Return Subtract(New TimeAccumulation(amt, inUnits))
    End Function

    ''' <summary>
    ''' Each SubtractXxx follows the AddXxx pattern, rounding the Double product to whole
    ''' milliseconds before it is removed.
    ''' </summary>
    Public Function SubtractFiveYears(fiveYears As Double) As TimeAccumulation
        Return SubtractMilliseconds(fiveYears * MILLISECONDS_IN_FIVEYEAR)
    End Function

    Public Function SubtractYears(years As Double) As TimeAccumulation
        Return SubtractMilliseconds(years * MILLISECONDS_IN_YEAR)
    End Function

    Public Function SubtractHalfYears(halfYears As Double) As TimeAccumulation
        Return SubtractMilliseconds(halfYears * MILLISECONDS_IN_HALF)
    End Function

    Public Function SubtractQuarterYears(quarterYears As Double) As TimeAccumulation
        Return SubtractMilliseconds(quarterYears * MILLISECONDS_IN_QUARTER)
    End Function

    Public Function SubtractMonths(months As Double) As TimeAccumulation
        Return SubtractMilliseconds(months * MILLISECONDS_IN_MONTH)
    End Function

    Public Function SubtractWeeks(weeks As Double) As TimeAccumulation
        Return SubtractMilliseconds(weeks * MILLISECONDS_IN_WEEK)
    End Function

    Public Function SubtractDays(days As Double) As TimeAccumulation
        Return SubtractMilliseconds(days * MILLISECONDS_IN_DAY)
    End Function

    Public Function SubtractHours(hrs As Double) As TimeAccumulation
        Return SubtractMilliseconds(hrs * MILLISECONDS_IN_HOUR)
    End Function

    Public Function SubtractMinutes(mins As Double) As TimeAccumulation
        Return SubtractMilliseconds(mins * MILLISECONDS_IN_MINUTE)
    End Function

    Public Function SubtractSeconds(secs As Double) As TimeAccumulation
        Return SubtractMilliseconds(secs * MILLISECONDS_IN_SECOND)
    End Function

    ''' <summary>
    ''' Like AddMilliseconds, this changes the instance it is called on and returns a copy of the
    ''' result.
    ''' </summary>
    Public Function SubtractMilliseconds(msecs As Long) As TimeAccumulation
        If msecs <> 0 Then _totalTime -= msecs
        Return Me
    End Function

    ''' <summary>
    ''' Interprets amt in the current primary unit, as AddPrimaryUnits does.
    ''' </summary>
    Public Function SubtractPrimaryUnits(amt As Double) As TimeAccumulation
        Return Subtract(amt, _primaryUnits)
    End Function

#End Region

#End Region

#Region "Total Time Properties"

    ''' <summary>
    ''' The Total... properties take the fractional InXxx result and convert it to Long, which
    ''' rounds to the nearest whole unit with ties going to even. So 1.5 years reports 2, and 2.5
    ''' years also reports 2.
    ''' </summary>
    <JsonIgnore()>
    Public ReadOnly Property TotalFiveYears As Long
        Get
            Return InFiveYears()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalYears As Long
        Get
            Return InYears()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalHalfYears As Long
        Get
            Return InHalfYears()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalQuarterYears As Long
        Get
            Return InQuarterYears()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalMonths As Long
        Get
            Return InMonths()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalWeeks As Long
        Get
            Return InWeeks()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalDays As Long
        Get
            Return InDays()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalHours As Long
        Get
            Return InHours()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalMinutes As Long
        Get
            Return InMinutes()
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalSeconds As Long
        Get
            ' Uses / rather than \, so the Double quotient is rounded, not truncated: 1,500 ms
            ' gives 2 and 2,500 ms also gives 2.
            Return _totalTime / MILLISECONDS_IN_SECOND
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property TotalMilliseconds As Long
        Get
            Return _totalTime
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property, so t(Units.Hours) reads TotalHours. Each case forwards to the
    ''' matching rounded total, and Undefined throws.
    ''' </summary>
    <JsonIgnore()>
    Default ReadOnly Property TotalUnits(inUnits As Units) As Long
        Get
            Select Case inUnits
                Case Units.Days : Return TotalDays
                Case Units.Hours : Return TotalHours
                Case Units.Milliseconds : Return _totalTime
                Case Units.Minutes : Return TotalMinutes
                Case Units.Seconds : Return TotalSeconds
                Case Units.Weeks : Return TotalWeeks
                Case Units.Months : Return TotalMonths
                Case Units.QuarterYears : Return TotalQuarterYears
                Case Units.HalfYears : Return TotalHalfYears
                Case Units.Years : Return TotalYears
                Case Units.FiveYears : Return TotalFiveYears
                Case Else : Throw New Exception("Invalid units supplied to TotalUnits method in time accumulation object")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Rounded total in whatever unit _primaryUnits currently holds.
    ''' </summary>
    <JsonIgnore()>
    Public ReadOnly Property TotalPrimaryUnits As Long
        Get
            Return TotalUnits(_primaryUnits)
        End Get
    End Property

#End Region

#Region "Unit properties hiding time relative to smaller units (i.e. minutes not rolled into hours etc)"

    ''' <summary>
    ''' There is no remainder step above months: the five-year, year, half-year and quarter-year
    ''' 'only' values return the rounded totals.
    ''' </summary>
    <JsonIgnore()>
    Public ReadOnly Property FiveYearsOnly As Long
        Get
            Return TotalFiveYears
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property YearsOnly As Long
        Get
            Return TotalYears
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property HalfYearsOnly As Long
        Get
            Return TotalHalfYears
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property QuarterYearsOnly As Long
        Get
            Return TotalQuarterYears
        End Get
    End Property

    ''' <summary>
    ''' Mod keeps the sign of _totalTime, so for a negative total these parts are negative too.
    ''' The months remainder is divided as Double and rounded; the smaller parts are truncated.
    ''' </summary>
    <JsonIgnore()>
    Public ReadOnly Property MonthsOnly As Long
        Get
            ' Example: 403 days is 34,819,200,000 ms, and its year remainder is 3,283,200,000 ms
            ' (38 days). Then 3,283,200,000 / 2,592,000,000 = 1.27, which rounds to 1 month.
            Return (_totalTime Mod MILLISECONDS_IN_YEAR) / MILLISECONDS_IN_MONTH
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property WeeksOnly As Long
        Get
            ' Weeks are counted from the same year remainder as months, not from what is left
            ' after months, so the two overlap. The 38-day remainder above gives 5 weeks, with \
            ' truncating toward zero.
            Return (_totalTime Mod MILLISECONDS_IN_YEAR) \ MILLISECONDS_IN_WEEK
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property DaysOnly As Long
        Get
            ' Days left after whole weeks within the year: for the 38-day remainder, 38 mod 7
            ' leaves 3 days.
            Return ((_totalTime Mod MILLISECONDS_IN_YEAR) Mod MILLISECONDS_IN_WEEK) \ MILLISECONDS_IN_DAY
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property HoursOnly As Long
        Get
            ' Each of these takes the remainder within the next larger unit and truncates with \.
            ' For example, 90,061,001 ms gives 1 hour, 1 minute, 1 second and 1 ms.
            Return (_totalTime Mod MILLISECONDS_IN_DAY) \ MILLISECONDS_IN_HOUR
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property MinutesOnly As Long
        Get
            Return (_totalTime Mod MILLISECONDS_IN_HOUR) \ MILLISECONDS_IN_MINUTE
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property SecondsOnly As Long
        Get
            Return (_totalTime Mod MILLISECONDS_IN_MINUTE) \ MILLISECONDS_IN_SECOND
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property MillisecondsOnly As Long
        Get
            Return _totalTime Mod MILLISECONDS_IN_SECOND
        End Get
    End Property

    ''' <summary>
    ''' Indexed counterpart of the ...Only properties; like TotalUnits, it throws on Undefined.
    ''' </summary>
    <JsonIgnore()>
    Public ReadOnly Property UnitsOnly(inUnits As Units) As Long
        Get
            Select Case inUnits
                Case Units.Days : Return DaysOnly
                Case Units.Hours : Return HoursOnly
                Case Units.Milliseconds : Return MillisecondsOnly
                Case Units.Minutes : Return MinutesOnly
                Case Units.Seconds : Return SecondsOnly
                Case Units.Weeks : Return WeeksOnly
                Case Units.Months : Return MonthsOnly
                Case Units.QuarterYears : Return QuarterYearsOnly
                Case Units.HalfYears : Return HalfYearsOnly
                Case Units.Years : Return YearsOnly
                Case Units.FiveYears : Return FiveYearsOnly
                Case Else : Throw New Exception("Invalid units supplied to UnitsOnly method in time accumulation object")
            End Select
        End Get
    End Property

    <JsonIgnore()>
    Public ReadOnly Property PrimaryUnitsOnly As Long
        Get
            Return UnitsOnly(_primaryUnits)
        End Get
    End Property

#End Region

#Region "Unit Conversions: InXXX methods"

    Public Function InFiveYears() As Double
        Return InFiveYears(_totalTime)
    End Function

    ''' <summary>
    ''' The InXxx pairs divide the millisecond total as a Double and keep the fraction: 5,400,000 ms
    ''' is 1.5 hours and 0.0625 days. Each instance form passes _totalTime to its shared form.
    ''' </summary>
    Public Shared Function InFiveYears(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_FIVEYEAR
    End Function

    Public Function InYears() As Double
        Return InYears(_totalTime)
    End Function

    Public Shared Function InYears(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_YEAR
    End Function

    Public Function InHalfYears() As Double
        Return InHalfYears(_totalTime)
    End Function

    Public Shared Function InHalfYears(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_HALF
    End Function

    Public Function InQuarterYears() As Double
        Return InQuarterYears(_totalTime)
    End Function

    Public Shared Function InQuarterYears(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_QUARTER
    End Function

    Public Function InMonths() As Double
        Return InMonths(_totalTime)
    End Function

    Public Shared Function InMonths(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_MONTH
    End Function

    Public Function InWeeks() As Double
        Return InWeeks(_totalTime)
    End Function

    Public Shared Function InWeeks(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_WEEK
    End Function

    Public Function InDays() As Double
        Return InDays(_totalTime)
    End Function

    Public Shared Function InDays(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_DAY
    End Function

    Public Function InHours() As Double
        Return InHours(_totalTime)
    End Function

    Public Shared Function InHours(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_HOUR
    End Function

    Public Function InMinutes() As Double
        Return InMinutes(_totalTime)
    End Function

    Public Shared Function InMinutes(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_MINUTE
    End Function

    Public Function InSeconds() As Double
        Return InSeconds(_totalTime)
    End Function

    Public Shared Function InSeconds(mSecs As Long) As Double
        Return mSecs / MILLISECONDS_IN_SECOND
    End Function

    Public Function InMilliseconds() As Double
        Return InMilliseconds(_totalTime)
    End Function

    ''' <summary>
    ''' Returns the Long count unchanged, widened to Double.
    ''' </summary>
    Public Shared Function InMilliseconds(mSecs As Long) As Double
        Return mSecs
    End Function

    ''' <summary>
    ''' Converts amt from one unit to another through a Long millisecond count, so the source amount
    ''' is rounded to whole milliseconds before the division. Equal units skip that step and return
    ''' amt untouched, even for Undefined. Example: 2 Weeks to Days goes 1,209,600,000 ms → 14.
    ''' </summary>
    Public Shared Function InUnits(fromUnits As Units, toUnits As Units, amt As Double) As Double
        If fromUnits = toUnits Then Return amt
        Dim initMs = GetMillisecondsInUnits(amt, fromUnits)
        Select Case toUnits
            Case Units.Days : Return InDays(initMs)
            Case Units.Hours : Return InHours(initMs)
            Case Units.Milliseconds : Return InMilliseconds(initMs)
            Case Units.Minutes : Return InMinutes(initMs)
            Case Units.Seconds : Return InSeconds(initMs)
            Case Units.Weeks : Return InWeeks(initMs)
            Case Units.Months : Return InMonths(initMs)
            Case Units.QuarterYears : Return InQuarterYears(initMs)
            Case Units.HalfYears : Return InHalfYears(initMs)
            Case Units.Years : Return InYears(initMs)
            Case Units.FiveYears : Return InFiveYears(initMs)
            Case Else : Throw New Exception("Invalid units supplied to TimeAccumulation.InUnits method.")
        End Select
    End Function

    ''' <summary>
    ''' Instance form: reads _totalTime in the requested unit without rounding; Undefined throws.
    ''' </summary>
    Public Function InUnits(tmUnits As Units) As Double
        Select Case tmUnits
            Case Units.Days : Return InDays()
            Case Units.Hours : Return InHours()
            Case Units.Milliseconds : Return InMilliseconds()
            Case Units.Minutes : Return InMinutes()
            Case Units.Seconds : Return InSeconds()
            Case Units.Weeks : Return InWeeks()
            Case Units.Months : Return InMonths()
            Case Units.QuarterYears : Return InQuarterYears()
            Case Units.HalfYears : Return InHalfYears()
            Case Units.Years : Return InYears()
            Case Units.FiveYears : Return InFiveYears()
            Case Else : Throw New Exception("Invalid units supplied to InUnits method in time accumulation object")
        End Select
    End Function

    ''' <summary>
    ''' Fractional amount in the current primary unit, used by PrimaryUnitsScaled,
    ''' ToPrimaryUnitsString and GetHashCode.
    ''' </summary>
    Public Function InPrimaryUnits() As Double
        Return InUnits(_primaryUnits)
    End Function

#End Region

#Region "Various methods including structure-specific and type conversions, Reset, Parse, Equals and GetHashCode"

    ''' <summary>
    ''' Clears the total but keeps the primary unit.
    ''' </summary>
    Public Function Reset() As TimeAccumulation
        If _totalTime <> 0 Then _totalTime = 0
        Return Me
    End Function

    ''' <summary>
    ''' Copies both the total and the primary unit from amt, so the result equals amt under Equals.
    ''' </summary>
    Public Function Reset(amt As TimeAccumulation) As TimeAccumulation
        Dim otherTime = amt._totalTime
        If _totalTime <> otherTime Then _totalTime = amt._totalTime
        PrimaryUnits = amt.PrimaryUnits
        Return Me
    End Function

    ''' <summary>
    ''' Interprets toAmt in the current primary unit: with Minutes set, Reset(90) stores 5,400,000
    ''' ms.
    ''' </summary>
    Public Function Reset(toAmt As Double) As TimeAccumulation
        _totalTime = 0
        Return AddPrimaryUnits(toAmt)
    End Function

    ''' <summary>
    ''' Replaces both unit and total. The temporary converts toAmt to milliseconds in the new unit,
    ''' and the Reset(TimeAccumulation) overload copies both fields.
    ''' </summary>
    Public Function Reset(toAmt As Double, inUnits As Units) As TimeAccumulation
        Return Reset(New TimeAccumulation(toAmt, inUnits))
    End Function

    ''' <summary>
    ''' Builds text of the form [-]years-[weeks, ][dd.]hh:mm:ss.fff, which Parse accepts. For
    ''' 90,061,001 ms, years is 0 and the rounded weeks total is 0, so no weeks field is written.
    ''' The rounded days total is 1, so days appear, giving 0-01.01:01:01.001.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim ticksStr As String = String.Empty
        ' Because the parts below can be negative, each one is printed through Math.Abs, and
        ' this single leading "-" carries the sign. The years field is always written; weeks
        ' and days appear only when their rounded total is nonzero.
        If _totalTime < 0 Then
            ticksStr = "-"
        End If
        ' Integer division truncates toward zero, so Math.Abs gives the whole-year count for
        ' either sign.
        ticksStr &= Math.Abs(_totalTime \ MILLISECONDS_IN_YEAR).ToString() & "-"
        ' The weeks and days fields are gated on the rounded totals, not on the ...Only parts they
        ' print.
        If TotalWeeks <> 0L Then
            ticksStr &= Math.Abs(WeeksOnly).ToString() & ", "
        End If
        If TotalDays <> 0L Then
            ticksStr &= Format(Math.Abs(DaysOnly), "00") & "."
        End If

        'Always displayed!!!!
        ticksStr &= Format(Math.Abs(HoursOnly), "00") & ":"
        ticksStr &= Format(Math.Abs(MinutesOnly), "00") & ":"
        ticksStr &= Format(Math.Abs(SecondsOnly), "00") & "."
        ticksStr &= Format(Math.Abs(MillisecondsOnly), "000")

        Return ticksStr
    End Function

    ''' <summary>
    ''' Prints the fractional amount in the primary unit, using the optional numeric format,
    ''' followed by the enum name. An amount of exactly 1 trims trailing 's', so 86,400,000 ms in
    ''' Days gives '1 Day' and 172,800,000 ms gives '2 Days'.
    ''' </summary>
    Public Function ToPrimaryUnitsString(Optional format As String = Nothing) As String
        Dim unitStr = PrimaryUnits.ToString()
        If InPrimaryUnits() = 1 Then
            unitStr = unitStr.TrimEnd("s"c)
        End If
        Return InPrimaryUnits().ToString(format) & " " & unitStr
    End Function

    ''' <summary>
    ''' TimeSpan counts 100-nanosecond ticks, 10,000 per millisecond, so 1,500 ms becomes 15,000,000
    ''' ticks.
    ''' </summary>
    Public Function ToTimeSpan() As TimeSpan
        Return New TimeSpan(_totalTime * TimeSpan.TicksPerMillisecond)
    End Function

    ''' <summary>
    ''' Anything that is not a boxed TimeAccumulation, including Nothing, is unequal. Otherwise the
    ''' value is unboxed and passed to the typed overload.
    ''' </summary>
    Public Overrides Function Equals(other As Object) As Boolean
        If Not TypeOf other Is TimeAccumulation Then
            Return False
        Else
            Return Equals(CType(other, TimeAccumulation))
        End If
    End Function

    ''' <summary>
    ''' Equality needs both the same milliseconds and the same primary unit, so 3,600,000 ms
    ''' labelled Minutes is not equal to 3,600,000 ms labelled Hours.
    ''' </summary>
    Public Overloads Function Equals(other As TimeAccumulation) As Boolean Implements IEquatable(Of TimeAccumulation).Equals
        Return (_totalTime = other._totalTime) AndAlso (PrimaryUnits = other.PrimaryUnits)
    End Function

    ''' <summary>
    ''' The ordering operators look only at milliseconds, agreeing with CompareTo rather than with
    ''' Equals.
    ''' </summary>
    Public Shared Operator <(t1 As TimeAccumulation, t2 As TimeAccumulation) As Boolean
        Return t1._totalTime < t2._totalTime
    End Operator

    Public Shared Operator >(t1 As TimeAccumulation, t2 As TimeAccumulation) As Boolean
        Return t1._totalTime > t2._totalTime
    End Operator

    Public Shared Operator <=(t1 As TimeAccumulation, t2 As TimeAccumulation) As Boolean
        Return t1._totalTime <= t2._totalTime
    End Operator

    Public Shared Operator >=(t1 As TimeAccumulation, t2 As TimeAccumulation) As Boolean
        Return t1._totalTime >= t2._totalTime
    End Operator

    ''' <summary>
    ''' = and &lt;&gt; go through Equals and so also compare primary units.
    ''' </summary>
    Public Shared Operator =(t1 As TimeAccumulation, t2 As TimeAccumulation) As Boolean
        Return t1.Equals(t2)
    End Operator

    Public Shared Operator <>(t1 As TimeAccumulation, t2 As TimeAccumulation) As Boolean
        Return Not (t1 = t2)
    End Operator

    ''' <summary>
    ''' t1 is a by-value copy, so neither operand changes; the sum carries t1's primary unit.
    ''' </summary>
    Public Shared Operator +(t1 As TimeAccumulation, t2 As TimeAccumulation) As TimeAccumulation
        Return t1.AddMilliseconds(t2.TotalMilliseconds)
    End Operator

    Public Shared Operator +(t1 As TimeAccumulation, t2 As TimeSpan) As TimeAccumulation
        ' TimeSpan.TotalMilliseconds is a Double, and CLng rounds it to the nearest millisecond,
        ' so sub-millisecond ticks are lost.
        Return t1.AddMilliseconds(CLng(t2.TotalMilliseconds))
    End Operator

    Public Shared Operator +(t1 As TimeSpan, t2 As TimeAccumulation) As TimeAccumulation
        ' Here the result carries the TimeAccumulation's primary unit, since the TimeSpan has
        ' none.
        Return t2.AddMilliseconds(CLng(t1.TotalMilliseconds))
    End Operator

    ''' <summary>
    ''' Date.AddMilliseconds takes the total as a Double and returns a new Date.
    ''' </summary>
    Public Shared Operator +(t1 As Date, t2 As TimeAccumulation) As Date
        Return t1.AddMilliseconds(t2.InMilliseconds())
    End Operator

    Public Shared Operator -(t1 As TimeAccumulation, t2 As TimeAccumulation) As TimeAccumulation
        Return t1.SubtractMilliseconds(t2.TotalMilliseconds)
    End Operator

    Public Shared Operator -(t1 As TimeAccumulation, t2 As TimeSpan) As TimeAccumulation
        Return t1.SubtractMilliseconds(CLng(t2.TotalMilliseconds))
    End Operator

    Public Shared Operator -(t1 As TimeSpan, t2 As TimeAccumulation) As TimeAccumulation
        ' Computes t2 minus t1 on a copy of t2 and negates it with the * operator, giving t1 − t2.
        ' For a 5,000 ms TimeSpan and 2,000 ms t2, this is (2,000 − 5,000) × −1 = 3,000 ms, in
        ' t2's unit.
        Return t2.SubtractMilliseconds(CLng(t1.TotalMilliseconds)) * -1.0F
    End Operator

    Public Shared Operator -(t1 As Date, t2 As TimeAccumulation) As Date
        ' The Date result comes from DateTime.Subtract with the TimeSpan form of t2.
        Return t1.Subtract(t2.ToTimeSpan())
    End Operator

    Public Shared Operator *(t As TimeAccumulation, m As Double) As TimeAccumulation
        ' Scales the total and keeps t's unit, and CLng rounds the product: 2 hours × 1.5 gives
        ' 10,800,000 ms.
        Return New TimeAccumulation(t._primaryUnits) With {._totalTime = CLng(m * t._totalTime)}
    End Operator

    Public Shared Operator *(m As Double, t As TimeAccumulation) As TimeAccumulation
        Return t * m
    End Operator

    Public Shared Operator /(t As TimeAccumulation, m As Double) As TimeAccumulation
        ' Divides the total as a Double and rounds with CLng: 7,200,000 ms / 3 gives 2,400,000 ms.
        Return New TimeAccumulation(t._primaryUnits) With {._totalTime = CLng(t._totalTime / m)}
    End Operator

    Public Shared Operator /(t1 As TimeAccumulation, t2 As TimeAccumulation) As Double
        ' Ratio of two spans as a Double: 7,200,000 / 3,600,000 = 2. A zero divisor follows Double
        ' division and yields Infinity or NaN instead of throwing.
        Return t1._totalTime / t2._totalTime
    End Operator

    Public Shared Operator /(t1 As TimeSpan, t2 As TimeAccumulation) As Double
        ' Mixed ratios set the TimeSpan's fractional milliseconds against the whole millisecond
        ' total.
        Return t1.TotalMilliseconds / t2._totalTime
    End Operator

    Public Shared Operator /(t1 As TimeAccumulation, t2 As TimeSpan) As Double
        Return t1._totalTime / t2.TotalMilliseconds
    End Operator

    ''' <summary>
    ''' Reads the ToString layout back: each group that is present is added in its own unit, the
    ''' fraction is right-padded to three digits, and the sign is applied last. '1-2, 03.04:05:06.7'
    ''' gives 1 year, 2 weeks, 3 days, 4:05:06 and 700 ms. The result keeps the default primary
    ''' unit, Milliseconds.
    ''' </summary>
    Public Shared Function Parse(ts As String) As TimeAccumulation
        Dim m As Match = PARSE_RX.Match(ts)
        ' Any mismatch throws ArgumentException with the input quoted.
        If Not m.Success Then Throw New ArgumentException("Parse of TimeAccumulation text failed for """ & ts & """.  The string does not match the time accumulation pattern.")
        Dim retVal As New TimeAccumulation
        ' Years, weeks and days are added only when their groups captured text, each going through
        ' the matching AddXxx and its rounding.
        If m.Groups(2).Length <> 0 Then retVal.AddYears(Double.Parse(m.Groups(2).ToString()))
        If m.Groups(3).Length <> 0 Then retVal.AddWeeks(Double.Parse(m.Groups(3).ToString()))
        If m.Groups(4).Length <> 0 Then retVal.AddDays(Double.Parse(m.Groups(4).ToString()))
        retVal.AddHours(Double.Parse(m.Groups(5).ToString()))
        retVal.AddMinutes(Double.Parse(m.Groups(6).ToString()))
        retVal.AddSeconds(Double.Parse(m.Groups(7).ToString()))
        If m.Groups(8).Length <> 0 Then
            Dim msStr = m.Groups(8).ToString()
            ' Padding turns the fraction into a millisecond count: '7' becomes 700 and '45'
            ' becomes 450.
            retVal.AddMilliseconds(Long.Parse(msStr.PadRight(3, "0"c)))
        End If
        ' The sign applies to the whole span, so the components are parsed as positives first and
        ' the total is negated once.
        If m.Groups(1).ToString().Length <> 0 Then retVal._totalTime *= -1
        Return retVal
    End Function

    ''' <summary>
    ''' Combines the hash of the amount in the primary unit with the hash of the unit, so values
    ''' equal under Equals share both inputs and get the same hash. The mix is summed in Long, and
    ''' its first four bytes are read back as an Integer.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Dim dh As Integer = Me.InPrimaryUnits().GetHashCode()
        Dim sh As Integer = _primaryUnits.GetHashCode()
        Dim mix As Long = CLng(sh) + &H9E3779B9 + CLng(dh << 6) + CLng(dh >> 2)
        Return dh Xor BitConverter.ToInt32(BitConverter.GetBytes(mix), 0)
    End Function

#End Region

#Region "Private support methods"

    ''' <summary>
    ''' True when val has no fractional part, for negative values as well, e.g. 90 but not 1.5.
    ''' </summary>
    Private Shared Function IsWhole(val As Double) As Boolean
        Return Math.Floor(val) = val
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Zero total in the given unit.
    ''' </summary>
    Public Sub New(primaryUnits As Units)
        Me.New(0, primaryUnits)
    End Sub

    ''' <summary>
    ''' Field-by-field copy of both total and unit.
    ''' </summary>
    Public Sub New(copy As TimeAccumulation)
        _primaryUnits = copy._primaryUnits : _totalTime = copy._totalTime
    End Sub

    Public Sub New(fromSpan As TimeSpan, Optional initUnits As Units = Units.Milliseconds)
        ' The TimeSpan's Double milliseconds are rounded into the Long total. initUnits only
        ' labels the value and is not used to convert it.
        _primaryUnits = initUnits : _totalTime = fromSpan.TotalMilliseconds
    End Sub

    ''' <summary>
    ''' A bare number is taken as milliseconds.
    ''' </summary>
    Public Sub New(initTime As Double)
        Me.New(initTime, Units.Milliseconds)
    End Sub

    Public Sub New(initTime As Double, primaryUnits As Units)
        _primaryUnits = primaryUnits
        ' Converts initTime from primaryUnits into milliseconds. Undefined throws here, so this
        ' path never builds an instance with that unit.
        _totalTime = GetMillisecondsInUnits(initTime, primaryUnits)
    End Sub

#End Region

End Structure
