' Turns a MicrogridSizingCapability into the plain-text blocks a solver reads. These cover market
' tariffs, demand-period and demand-type maps, load and resource profiles, and DER, storage, solar
' and wind parameters. Most public ...AsString methods build a DataTable with one row per month,
' day type and hour slot (or month and hour), write values into it over month and hour ranges that
' may wrap around the year or day, and then join each row's cells with spaces. Hourly year-long
' series are averaged into typical days using the calendar of DIM_YEAR. The nested classes share
' the outer class's private shared helpers for ranges, indices and US-culture number formatting.
' Per-item parameters are written as "param X :=" blocks, or as "#" when no item is in use.
Imports MDT.Time.Extensions
Imports Common.Collections
Imports Common.Databinding
Imports System.Globalization
Imports System.Environment
Imports System.Text

''' <summary>
''' Input for the model solver.
''' </summary>
Public Class MSCInput
    ''' <summary>
    ''' The dimension year that will be used to map month/hour combinations for
    ''' a given day-of-week.
    ''' </summary>
    ''' <remarks>
    ''' Arbitrarily chosen.
    ''' </remarks>
    Private Const DIM_YEAR As Integer = 2019

    ''' <summary>
    ''' Source of every live read in this class, such as the market choices, interest rate, demand
    ''' maps and load sections; it is set once by the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _msc As MicrogridSizingCapability
    Private _Market As MyMarketInput
    Private _DERInput As MyDERInvestments
    Private _ContinuousInput As MyContinuousInput
    Private _BaseCaseCost As Double
    Private _IsBaseline As Boolean

    Public Property Market() As MyMarketInput
        Get
            Return _Market
        End Get

        Set(ByVal value As MyMarketInput)
            _Market = value
        End Set
    End Property


    Public Property DERInput() As MyDERInvestments
        Get
            Return _DERInput
        End Get

        Set(ByVal value As MyDERInvestments)
            _DERInput = value
        End Set
    End Property


    Public Property ContinuousInput() As MyContinuousInput
        Get
            Return _ContinuousInput
        End Get

        Set(ByVal value As MyContinuousInput)
            _ContinuousInput = value
        End Set
    End Property

    Public Property BaseCaseCost() As Double
        Get
            Return _BaseCaseCost
        End Get
        Set(ByVal value As Double)
            _BaseCaseCost = value
        End Set
    End Property


    Public Property IsBaseline() As Boolean
        Get
            Return _IsBaseline
        End Get

        Set(ByVal value As Boolean)
            _IsBaseline = value
        End Set
    End Property

    Public ReadOnly Property MicrogridSizingCapability() As MicrogridSizingCapability
        Get
            Return _msc
        End Get
    End Property

#Region "Market Choices"
    ''' <summary>
    ''' Read from the market on every call, so it always reflects the market's current setting
    ''' rather than a copy taken at construction.
    ''' </summary>
    Public ReadOnly Property UseNetMetering As Boolean
        Get
            Return _msc.Market.UseNetMetering
        End Get
    End Property

    Public ReadOnly Property UseExcessSalesPrice As Boolean
        Get
            Dim m As Market = _msc.Market
            ' All four conditions must hold. With net metering on, ExcessSalePriceIsDifferent set
            ' and sales unconstrained, an excess price of 0.05 against a purchase price of 0.05
            ' still gives False, because the two prices are equal.
            Return Me.UseNetMetering AndAlso m.ExcessSalePriceIsDifferent AndAlso m.ExcessSalePrice <> m.SimplePurchasePrice _
                                        AndAlso m.SalesNotConstrained
        End Get
    End Property

    Public ReadOnly Property ExcessSalesPrice As Double
        Get
            Return _msc.Market.ExcessSalePrice
        End Get
    End Property

    Public ReadOnly Property ConstrainExcessSales As Boolean
        Get
            ' Sales are treated as constrained only under net metering; without it, ConstrainSales
            ' is ignored.
            Return Me.UseNetMetering AndAlso _msc.Market.ConstrainSales
        End Get
    End Property

#Region "Interest Rate"
    Public ReadOnly Property IntRate As Double
        Get
            Return _msc.InterestRate
        End Get
    End Property


#End Region
#Region "PaybackPeriod"
    Public ReadOnly Property MaxPaybackPeriod As Double
        Get
            Return _msc.MaxPaybackPeriod
        End Get
    End Property
#End Region

#Region "Demand Rate Periods"
    ''' <summary>
    ''' Each output line reads "month hour period 1", with one line for every month and hour slot
    ''' that some electricity rate assigns to a non-zero period. The lines are separated by newlines
    ''' and have no trailing newline.
    ''' </summary>
    Public Function GetDemandPeriodsAsString() As String
        Using table As DataTable = Me.GetDemandPeriods()
            Return DemandDataTableAsString(table)
        End Using
    End Function

    ''' <summary>
    ''' Starts from every month and hour slot with Period 0, stamps the period of each electricity
    ''' rate over its month and hour range, and then drops the slots left at 0.
    ''' </summary>
    Private Function GetDemandPeriods() As DataTable
        Dim table As New DataTable
        Dim colType As Type = Type.GetType("System.Int32")
        Dim col As DataColumn = New DataColumn("Month")
        col.DataType = colType
        table.Columns.Add(col)

        col = New DataColumn("Hour")
        col.DataType = colType
        table.Columns.Add(col)

        col = New DataColumn("Period")
        col.DataType = colType
        col.DefaultValue = 0
        table.Columns.Add(col)

        col = New DataColumn("Include")
        col.DataType = colType
        col.DefaultValue = 0
        table.Columns.Add(col)

        Dim row As DataRow = Nothing
        ' Rows are added month-major, so the row for month m and hour h sits at index (m - 1) *
        ' NUM_HOURS_PER_DAY + (h - 1); SetDemandTableValue depends on exactly this layout.
        For i As Integer = 1 To 12
            For j As Integer = 1 To ConstantsLibrary.NUM_HOURS_PER_DAY
                row = table.NewRow()
                row(0) = i
                row(1) = j
                row(3) = 0
                table.Rows.Add(row)
            Next
        Next

        ' Rates are applied in list order, so where two rates cover the same slot, the later one's
        ' period is the one kept.
        For Each er As ElectricityRate In _msc.Market.ElectricityRates
            SetDemandTableValue(table, er.StartMonth, er.EndMonth, er.StartHour, er.EndHour, er.DemandPeriod)
        Next

        ' Remove not-included periods:
        Dim dr() As DataRow = table.Select("Period = '0'")
        ' Select returns a separate array of rows, so rows can be removed from the table while
        ' that array is looped over.
        For Each dd As DataRow In dr
            table.Rows.Remove(dd)
        Next
        Return table
    End Function
#End Region

#Region "Demand Rate Types"
    ''' <summary>
    ''' Same format as GetDemandPeriodsAsString, but the third value is the demand type taken from
    ''' the market's demand rates.
    ''' </summary>
    Public Function GetDemandTypesAsString() As String
        Using table As DataTable = Me.GetDemandTypes()
            Return DemandDataTableAsString(table)
        End Using
    End Function

    ''' <summary>
    ''' Mirrors GetDemandPeriods: every month and hour slot starts at type 0, demand-rate ranges
    ''' stamp their type, and the slots still at 0 are removed.
    ''' </summary>
    Private Function GetDemandTypes() As DataTable
        Dim table As New DataTable
        Dim colType As Type = Type.GetType("System.Int32")
        Dim col As DataColumn = New DataColumn("Month")
        col.DataType = colType
        table.Columns.Add(col)

        col = New DataColumn("Hour")
        col.DataType = colType
        table.Columns.Add(col)

        col = New DataColumn("Type")
        col.DataType = colType
        col.DefaultValue = 0
        table.Columns.Add(col)

        col = New DataColumn("Include")
        col.DataType = colType
        col.DefaultValue = 0
        table.Columns.Add(col)

        Dim row As DataRow = Nothing
        For i As Integer = 1 To 12
            For j As Integer = 1 To ConstantsLibrary.NUM_HOURS_PER_DAY
                row = table.NewRow()
                row(0) = i
                row(1) = j
                row(3) = 0
                table.Rows.Add(row)
            Next
        Next

        ' Later demand rates overwrite earlier ones where their month and hour ranges overlap.
        For Each dr As DemandRate In _msc.Market.DemandRates
            SetDemandTableValue(table, dr.StartMonth, dr.EndMonth, dr.StartHour, dr.EndHour, dr.DemandType)
        Next

        ' Remove not-included types:
        Dim del() As DataRow = table.Select("Type = '0'")
        For Each dd As DataRow In del
            table.Rows.Remove(dd)
        Next
        Return table
    End Function
#End Region

#Region "Hourly Load"
    ''' <summary>
    ''' Each line is "1 month dayType hour load", prefixed with the literal 1 and a space. Inside
    ''' this method, ToString(table(i)) binds to the shared DataRow overload, so load values are
    ''' written with '.' decimals.
    ''' </summary>
    Public Function LoadDataTableAsString() As String
        Dim sb As New StringBuilder(1024)
        Using table As DataTable = GetLoad()
            ' The loop stops one row early and the last row is appended separately, so the result
            ' ends without a trailing newline.
            For i As Integer = 0 To table.Rows.Count - 2
                sb.Append("1 ").Append(ToString(table(i))).AppendLine()
            Next
            sb.Append("1 ").Append(ToString(table(table.Rows.Count - 1)))
            Return sb.ToString()
        End Using
    End Function

#End Region

#Region "Utility"
    ''' <summary>
    ''' Uses each cell's default ToString rather than the US-culture helpers; the demand tables
    ''' passed here hold only integers, so culture does not change the output.
    ''' </summary>
    Private Function DemandDataTableAsString(ByVal table As DataTable) As String
        Return String.Join(Environment.NewLine, From x As DataRow In table.Rows _
                                                        Select String.Join(" ", x.ItemArray))
    End Function

    ''' <summary>
    ''' Writes value into the Period or Type column (index 2) and sets Include (index 3) to 1 for
    ''' every slot from startHour to endHour in every month from startMonth to endMonth. Both ranges
    ''' may wrap: the months through December to January, the hours through HOUR_23 to HOUR_0.
    ''' </summary>
    Private Sub SetDemandTableValue(ByVal table As DataTable, ByVal startMonth As MonthEnum,
                                    ByVal endMonth As MonthEnum, ByVal startHour As HourEnum,
                                    ByVal endHour As HourEnum, ByVal value As Integer)
        Dim mo As MonthEnum = startMonth
        Dim ho As HourEnum = startHour

        ' For example, a range from month 11 to month 2 covers 4 months, visited in the order 11,
        ' 12, 1, 2.
        Dim numMonths As Integer = Me.GetNumMonthsInRange(startMonth, endMonth)
        Dim numHours As Integer = 0
        ' The hour count excludes the start hour. From 8 to 12 gives 4; from 22 to 2 gives (24 -
        ' 22) + 2 = 4. Equal start and end take the else branch and give 24.
        If startHour < endHour Then
            numHours = endHour - startHour
        Else
            numHours = (ConstantsLibrary.NUM_HOURS_PER_DAY - startHour) + endHour
        End If

        For i As Integer = 0 To numMonths - 1
            ' The loop bound is inclusive, so numHours + 1 slots are written: hours 8 through 12
            ' gives five slots. With equal start and end, all 24 hours are written and the start
            ' hour is visited twice.
            For j As Integer = 0 To numHours
                ' Index into the month-major table built by the caller. Month 3 at hour 9 gives 2
                ' * 24 + 8 = 56.
                Dim ind As Integer = ((mo - 1) * ConstantsLibrary.NUM_HOURS_PER_DAY) + (ho - 1)
                Dim val As Integer = CType(table(ind)(2), Integer)
                table(ind)(2) = value
                table(ind)(3) = 1
                ho = Me.GetNextHour(ho)
            Next
            mo = Me.GetNextMonth(mo)
            ' The hour cursor goes back to startHour so that each month in the range receives the
            ' same hours.
            ho = startHour
        Next
    End Sub

    ''' <summary>
    ''' Builds a typical-day load profile: for each month, day of week and hour, the average of that
    ''' hour over every occurrence of that weekday in the month. These averages are summed across
    ''' all load data sets of all load sections on the bus.
    ''' </summary>
    Private Function GetLoad() As DataTable
        Dim table As New DataTable
        Dim colType As Type = Type.GetType("System.Int32")
        Dim col As DataColumn = New DataColumn("Month")
        col.DataType = colType
        table.Columns.Add(col)

        col = New DataColumn("DayType")
        col.DataType = colType
        table.Columns.Add(col)

        col = New DataColumn("Hour")
        col.DataType = colType
        table.Columns.Add(col)

        col = New DataColumn("Load")
        col.DataType = Type.GetType("System.Double")
        col.DefaultValue = 0
        table.Columns.Add(col)

        ' Creates 12 × 7 × 24 = 2016 rows in month, day-type and hour order. The fill loop below
        ' walks dataIndex in the same order and relies on that match.
        For i As MonthEnum = MonthEnum.January To MonthEnum.December
            For j As DayTypeEnum = DayTypeEnum.Sunday To DayTypeEnum.Saturday
                For k As HourEnum = HourEnum.HOUR_0 To HourEnum.HOUR_23
                    Dim row As DataRow = table.NewRow()
                    row(0) = i
                    row(1) = j
                    row(2) = k
                    table.Rows.Add(row)
                Next
            Next
        Next

        ' Every data set restarts dataIndex at 0 and adds its averages to the Load column, so the
        ' table ends up holding the sum over all sets.
        For Each l As ILoadSection In _msc.Bus.LoadSections
            ' January 1 is taken to be a Monday for every series. The first weekday of every later
            ' month is derived from this.
            Dim startDay As DayTypeEnum = DayTypeEnum.Monday
            For Each ld As LoadDataWithTier In l.LoadDataSets
                ' 1 year of load:
                Dim data As IListWithUndo(Of Double) = ld.LoadDataList
                ' Each data set is read as one year of hourly values, indexed from 0 at the first
                ' hour of January 1.
                Dim dataIndex As Integer = 0
                For Each m As MonthEnum In System.Enum.GetValues(GetType(MonthEnum))
                    Dim ds As DayTypeEnum = startDay
                    ' January keeps startDay; later months get their first weekday from
                    ' GetStartDayForMonth.
                    If m > MonthEnum.January Then
                        ds = Me.GetStartDayForMonth(m, startDay)
                    End If
                    'following lines are to increase efficiency. we create a dictionary of day,int
                    'all the keys are stored in cache. the ints are index of when each day begins, based on the current month.
                    Dim iDays As Integer = 0
                    ' Maps each weekday to its day offset from the month's first day. If a month
                    ' starts on Thursday, Thursday maps to 0, Friday to 1 and so on, with
                    ' Wednesday at 6.
                    Dim slotMonth As New Common.Collections.Dictionary(Of DayTypeEnum, Integer)(ConstantsLibrary.NUM_DAYS_PER_WEEK)
                    For Each d As DayTypeEnum In System.Enum.GetValues(GetType(DayTypeEnum))
                        slotMonth.Add(ds, iDays)
                        ' After the seven steps, ds has wrapped back to the month's first weekday,
                        ' and GetNumDaysInMonth below receives that value.
                        ds = Me.GetNextDay(ds)
                        iDays = iDays + 1
                    Next
                    For Each d As DayTypeEnum In System.Enum.GetValues(GetType(DayTypeEnum))
                        For h As HourEnum = HourEnum.HOUR_0 To HourEnum.HOUR_23
                            'count the number of times the current day-of-week occurs in the current month
                            Dim iDaysInMonth As Integer = Me.GetNumDaysInMonth(m, ds, d)
                            ' Index of the first occurrence of weekday d at hour h. For March,
                            ' with January starting on Monday, the month starts on Thursday and
                            ' Sunday has offset 3, so the index is 59 * 24 + 3 * 24 + h - 1 = 1488
                            ' + h - 1.
                            Dim datetim As Integer = Me.GetMonthOffset(m) + slotMonth.Item(d) * ConstantsLibrary.NUM_HOURS_PER_DAY + h - 1 'base 0
                            Dim total As Double = 0
                            ' Steps one week (168 hours) at a time. Continuing the March example,
                            ' Sunday's first hour sums the indices 1488, 1656, 1824 and 1992, and
                            ' then divides by 4.
                            For o As Integer = 1 To iDaysInMonth
                                total = total + data.Item(datetim)
                                datetim = datetim + (ConstantsLibrary.NUM_DAYS_PER_WEEK * ConstantsLibrary.NUM_HOURS_PER_DAY)
                            Next
                            Dim avg As Double = total / iDaysInMonth
                            Dim currentValue As Double = CDbl(table(dataIndex)(3))
                            ' Adds to the running value instead of overwriting it, which is what
                            ' totals the load across sections and data sets.
                            table(dataIndex)(3) = avg + currentValue
                            'Adding the totals for all the load serving entities in all the microgrids
                            dataIndex = dataIndex + 1
                        Next
                    Next
                Next
            Next
        Next
        Return table
    End Function

    ''' <summary>
    ''' Returns the month after m, wrapping from December to January. Month ranges that cross the
    ''' year end rely on this wrap.
    ''' </summary>
    Private Shared Function GetNextMonth(ByVal m As MonthEnum) As MonthEnum
        If m <> MonthEnum.December Then
            Return CType(m + 1, MonthEnum)
        Else
            Return MonthEnum.January
        End If
    End Function

    ''' <summary>
    ''' Day type of the first of month m, from janFirst, the day type of January 1, and the days
    ''' in the months before it: ((days + janFirst - 1) mod 7) + 1. For March from a Monday (2),
    ''' 31 + 28 = 59, and 60 mod 7 = 4, so the result is 5 (Thursday).
    ''' </summary>
    Private Shared Function GetStartDayForMonth(ByVal m As MonthEnum, ByVal janFirst As DayTypeEnum) As DayTypeEnum
        ' numMonths counts January through m inclusive, so the loop below adds the lengths of only
        ' the months before m.
        Dim numMonths As Integer = GetNumMonthsInRange(MonthEnum.January, m)
        Dim sum As Integer = 0
        Dim j As MonthEnum = MonthEnum.January
        For i As Integer = 0 To numMonths - 2
            sum = sum + Date.DaysInMonth(DIM_YEAR, j)
            j = GetNextMonth(j)
        Next
        ' Day types here run 1 to 7, which is why the value is shifted down by 1 before the modulo
        ' and back up after it.
        Dim result As Integer = ((sum + CInt(janFirst) - 1) Mod ConstantsLibrary.NUM_DAYS_PER_WEEK) + 1
        Return CType(result, DayTypeEnum) 'if sum is 364, result is janFirst
    End Function

    ''' <summary>
    ''' Hour index of the first hour of month m within a non-leap year. January gives 0 because its
    ''' loop never runs; March gives (31 + 28) * 24 = 1416.
    ''' </summary>
    Private Shared Function GetMonthOffset(ByVal m As MonthEnum) As Integer
        Dim numMonths As Integer = GetNumMonthsInRange(MonthEnum.January, m)
        Dim sum As Integer = 0
        Dim j As MonthEnum = MonthEnum.January
        For i As Integer = 0 To numMonths - 2
            sum = sum + Date.DaysInMonth(DIM_YEAR, j)
            j = GetNextMonth(j)
        Next

        Return sum * ConstantsLibrary.NUM_HOURS_PER_DAY
    End Function

    ''' <summary>
    ''' Returns the next hour slot, wrapping from HOUR_23 to HOUR_0 so that hour ranges can run past
    ''' midnight.
    ''' </summary>
    Private Shared Function GetNextHour(ByVal h As HourEnum) As HourEnum
        If h <> HourEnum.HOUR_23 Then
            Return CType(h + 1, HourEnum)
        Else
            Return HourEnum.HOUR_0
        End If
    End Function

    ''' <summary>
    ''' Returns the next day type, wrapping from Saturday back to Sunday.
    ''' </summary>
    Private Shared Function GetNextDay(ByVal day As DayTypeEnum) As DayTypeEnum
        If day <> DayTypeEnum.Saturday Then
            Return CType(day + 1, DayTypeEnum)
        Else
            Return DayTypeEnum.Sunday
        End If
    End Function


    ''' <summary>
    ''' Counts how often weekday day occurs in a month whose first weekday is startDay: 5 for the
    ''' first three weekdays of a 31-day month or the first two of a 30-day month, and 4 otherwise.
    ''' </summary>
    Private Shared Function GetNumDaysInMonth(ByVal month As MonthEnum,
                                              ByVal startDay As DayTypeEnum, ByVal day As DayTypeEnum) As Integer
        ' DIM_YEAR 2019 is not a leap year, so February always has 28 days and the 29-day case,
        ' which would leave the result at 0, does not arise.
        Dim numDaysInMonth As Integer = Date.DaysInMonth(DIM_YEAR, month)
        Dim result As Integer = 0
        Dim secondDay As DayTypeEnum = GetNextDay(startDay)
        Dim thirdDay As DayTypeEnum = GetNextDay(secondDay)

        ' Three elements can occur 5 times in a 31-day month:
        If numDaysInMonth = 31 Then
            If (day = startDay OrElse day = secondDay OrElse day = thirdDay) Then
                result = 5
            Else
                result = 4
            End If
        ElseIf numDaysInMonth = 30 Then
            ' Two elements can occur 5 times in a 30-day month:
            If day = startDay OrElse day = secondDay Then
                result = 5
            Else
                result = 4
            End If
        ElseIf numDaysInMonth = 28 Then
            ' None occurs 5 times in a 28-day month.
            result = 4
        End If
        Return result
    End Function

    ''' <summary>
    ''' Get the number of months in a range, accounting for wraparound if necessary.
    ''' </summary>
    Private Shared Function GetNumMonthsInRange(ByVal startMonth As MonthEnum, ByVal endMonth As MonthEnum) As Integer
        ' Counts months inclusively and wraps past December. Equal months give 1, and 3 to 5 gives
        ' 3.
        Dim result As Integer = 0
        If startMonth = endMonth Then
            result = 1
        ElseIf startMonth < endMonth Then
            result = endMonth - startMonth + 1
        Else
            ' For example, from month 11 to month 2: (12 - 11) + 2 + 1 = 4.
            result = (CType(MonthEnum.December, Byte) - startMonth) + endMonth + 1
        End If
        Return result
    End Function

    ''' <summary>
    ''' Rows are formatted like those of LoadDataTableAsString, numbers with US_CULTURE.
    ''' </summary>
    Private Shared Function DataTableAsString(ByVal table As DataTable) As String
        ' Shared by the nested classes, each of which passes its own tables here.
        Return String.Join(Environment.NewLine, From x As DataRow In table.Rows _
                                                        Select ToString(x))
    End Function

    ''' <summary>
    ''' Joins the cells with single spaces and leaves no trailing space. A row of 3, 2 and 0.5
    ''' becomes "3 2 0.5" whatever the system culture is.
    ''' </summary>
    Private Shared Function ToString(ByVal dr As DataRow) As String
        Dim s As String = String.Empty
        For i As Integer = 0 To dr.ItemArray.Count - 2
            Dim obj As Object = dr.ItemArray(i)
            s &= ToString(obj) & " "
        Next
        ' The last cell is appended without a separator. A row with no columns would fail here,
        ' but every table in this class has at least two columns.
        s &= ToString(dr.ItemArray.Last)
        Return s
    End Function

    Private Shared Function ToString(ByVal obj As Object) As String
        ' DBNull cells are not Nothing; they fall through to obj.ToString and produce an empty
        ' string.
        If obj Is Nothing Then Return String.Empty

        If TypeOf obj Is Double Then
            Return USCulture(CType(obj, Double))
        ElseIf TypeOf obj Is Single Then
            Return USCulture(CType(obj, Single))
        ElseIf TypeOf obj Is Decimal Then
            Return USCulture(CType(obj, Decimal))
        Else
            Return obj.ToString
        End If
    End Function

    ''' <summary>
    ''' Shared culture instance used by every USCulture overload, so output numbers always use '.'
    ''' as the decimal separator.
    ''' </summary>
    Private Shared ReadOnly US_CULTURE As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")

    Private Shared Function USCulture(ByVal value As Double) As String
        'returns the number with a '.' decimal separator regardless of the system culture
        Return value.ToString(US_CULTURE)
    End Function

    Private Shared Function USCulture(ByVal value As Single) As String
        Return value.ToString(US_CULTURE)
    End Function

    Private Shared Function USCulture(ByVal value As Decimal) As String
        Return value.ToString(US_CULTURE)
    End Function

#End Region
#End Region

    ''' <summary>
    ''' Wraps the capability's market, DERs and continuous technologies in the three nested
    ''' builders. _baseline only sets IsBaseline; the baseline-aware nested methods receive their
    ''' flag as a parameter.
    ''' </summary>
    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal _baseline As Boolean)
        _msc = msc
        Me.Market = New MyMarketInput(msc.Market)
        Me.DERInput = New MyDERInvestments(msc.DERs)
        Me.ContinuousInput = New MyContinuousInput(msc.Battery, msc.SolarGenerator, msc.WindGenerators)
        Me.IsBaseline = _baseline
    End Sub

    ''' <summary>
    ''' Builds the market tables (energy rates, demand charges, natural gas prices and hourly
    ''' prices) from a Market, using the outer class's shared range and formatting helpers.
    ''' </summary>
    Public Class MyMarketInput
        Private ReadOnly _market As Market
        Public Sub New(ByVal market As Market)
            _market = market
            ' These scalar properties are copied once, at construction. Later changes to the
            ' market are not seen by them, whereas the table builders below read _market each time
            ' they run.
            Me.CarbonEmissionRate = _market.CarbonEmissionRate
            Me.NGCarbonEmissionRate = _market.NGCarbonEmissionRate
            Me.MonthlyElectricFee = _market.MonthlyElectricFee
            Me.MonthlyNGBasicFee = _market.MonthlyNGBasicFee
            Me.MonthlyNGDieselFee = _market.MonthlyNGDieselFee
            Me.ContractDemandCharge = _market.ContractDemandCharge
            Me.StandbyCharge = _market.StandbyCharge
            Me.CarbonTax = _market.CarbonTax
        End Sub


#Region "Constructor Variable Instantiation."

        Public Property CarbonEmissionRate As Double = 0

        Public Property NGCarbonEmissionRate As Double = 0

        Public Property MonthlyElectricFee() As Double = 0

        Public Property MonthlyNGBasicFee() As Double = 0

        Public Property MonthlyNGDieselFee() As Double = 0

        Public Property ContractDemandCharge() As Double = 0

        Public Property StandbyCharge() As Double = 0

        Public Property CarbonTax As Double = 0

#End Region

        ''' <summary>
        ''' Produces one line per month and demand period, "month period rate". Pairs that no
        ''' electricity rate covers show 0.
        ''' </summary>
        Public Function GetElectricityRatesAsString() As String
            Using table As DataTable = Me.GetElectricityRates()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetMonthlyDemandRatesAsString() As String
            Using table As DataTable = Me.GetMonthlyDemandRates()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetDailyDemandRatesAsString() As String
            Using table As DataTable = Me.GetDailyDemandRates()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetNGPricesAsString() As String
            Using table As DataTable = Me.GetNGPrices()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetPXAsString() As String
            Using table As DataTable = Me.GetPX()
                Return DataTableAsString(table)
            End Using
        End Function

#Region "Electricity Rates"
        ''' <summary>
        ''' The table has 12 × (number of demand periods) rows in month-major order. Only each
        ''' rate's month range and demand period pick the rows it fills; its hours do not.
        ''' </summary>
        Private Function GetElectricityRates() As DataTable
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("Month")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Period")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Rate")
            col.DataType = Type.GetType("System.Double")
            table.Columns.Add(col)
            col.DefaultValue = 0

            ' Row positions below assume the demand-period values run from 1 to periods.Length in
            ' order, which is the order GetValues returns.
            Dim periods As Array = System.Enum.GetValues(GetType(DemandPeriodEnum))
            Dim row As DataRow = Nothing
            For i As Integer = 1 To 12
                For Each p As DemandPeriodEnum In periods
                    row = table.NewRow()
                    row(0) = i
                    row(1) = p
                    table.Rows.Add(row)
                Next
            Next

            ' Fill in for months, for each range of hours:
            For Each er As ElectricityRate In _market.ElectricityRates
                Dim numMonths As Integer = GetNumMonthsInRange(er.StartMonth, er.EndMonth)
                Dim m As MonthEnum = er.StartMonth
                For j As Integer = 0 To numMonths - 1
                    ' With three periods, for instance, March and period 2 gives (3 - 1) * 3 + (2
                    ' - 1) = 7.
                    Dim ind As Integer = ((m - 1) * periods.Length) + (er.DemandPeriod - 1)
                    ' A later rate covering the same month and period overwrites an earlier one.
                    table(ind)("Rate") = er.Rate
                    m = GetNextMonth(m)
                Next
            Next
            Return table
        End Function

        ''' <summary>
        ''' One row per month and demand type holding the daily demand charge. Rates whose daily
        ''' value is 0 are skipped, so they never clear a value set by an earlier rate.
        ''' </summary>
        Private Function GetDailyDemandRates() As DataTable
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("Month")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Demand Type")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Rate")
            col.DataType = Type.GetType("System.Double")
            table.Columns.Add(col)
            col.DefaultValue = 0

            Dim types As Array = System.Enum.GetValues(GetType(DemandTypeEnum))
            Dim row As DataRow = Nothing
            For i As Integer = 1 To 12
                For Each t In types
                    row = table.NewRow()
                    row(0) = i
                    row(1) = t
                    table.Rows.Add(row)
                Next
            Next

            ' Fill in for months, for each range of hours:
            For Each dr As DemandRate In _market.DemandRates
                If dr.DailyRate <> 0 Then
                    Me.SetDemandRateTableValue(table, dr.StartMonth, dr.EndMonth, dr.DemandType, dr.DailyRate,
                                               types.Length)
                End If
            Next
            Return table
        End Function

        ''' <summary>
        ''' Same as GetDailyDemandRates but with each demand rate's monthly charge; zero monthly
        ''' rates are skipped in the same way.
        ''' </summary>
        Private Function GetMonthlyDemandRates() As DataTable
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("Month")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Demand Type")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Rate")
            col.DataType = Type.GetType("System.Double")
            table.Columns.Add(col)
            col.DefaultValue = 0

            Dim types As Array = System.Enum.GetValues(GetType(DemandTypeEnum))
            Dim row As DataRow = Nothing
            For i As Integer = 1 To 12
                For Each t In types
                    row = table.NewRow()
                    row(0) = i
                    row(1) = t
                    table.Rows.Add(row)
                Next
            Next

            ' Fill in for months, for each range of hours:
            For Each dr As DemandRate In _market.DemandRates
                If dr.MonthlyRate <> 0 Then
                    Me.SetDemandRateTableValue(table, dr.StartMonth, dr.EndMonth, dr.DemandType, dr.MonthlyRate,
                                               types.Length)
                End If
            Next
            Return table
        End Function

        ''' <summary>
        ''' Twelve rows, one per month, filled from the natural gas price ranges. Later ranges win
        ''' where they overlap, and uncovered months stay at 0.
        ''' </summary>
        Private Function GetNGPrices() As DataTable
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("Month")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Rate")
            col.DataType = Type.GetType("System.Double")
            col.DefaultValue = 0
            table.Columns.Add(col)

            Dim row As DataRow = Nothing
            For i As Integer = 1 To 12
                row = table.NewRow()
                row(0) = i
                table.Rows.Add(row)
            Next

            ' Fill in for months, for each range of hours:
            For Each dr As NaturalGasPrice In _market.NaturalGasPrices
                Dim numMonths As Integer = GetNumMonthsInRange(dr.StartMonth, dr.EndMonth)
                Dim mo As MonthEnum = dr.StartMonth
                For j As Integer = 0 To numMonths - 1
                    ' Months are numbered 1 to 12, so row index month - 1 picks that month's row.
                    Dim ind As Integer = CType(mo, Integer) - 1
                    table(ind)("Rate") = dr.Rate
                    mo = GetNextMonth(mo)
                Next
            Next
            Return table
        End Function

        ''' <summary>
        ''' Writes rate into every month of a possibly wrapping month range for one demand type,
        ''' using the month-major layout with enumCount rows per month.
        ''' </summary>
        Private Sub SetDemandRateTableValue(ByVal table As DataTable, ByVal startMonth As MonthEnum,
                                            ByVal endMonth As MonthEnum, ByVal demandType As DemandTypeEnum,
                                            ByVal rate As Double, ByVal enumCount As Integer)
            Dim numMonths As Integer = GetNumMonthsInRange(startMonth, endMonth)
            Dim mo As MonthEnum = startMonth

            For i As Integer = 0 To numMonths - 1
                ' For example, with enumCount 2, month 4 and type 2: 3 * 2 + 1 = 7.
                Dim ind As Integer = ((mo - 1) * enumCount) + (demandType - 1)
                ' The Byte index widens to Integer and selects column 2, the Rate column.
                table(ind)(CByte(2)) = rate
                mo = GetNextMonth(mo)
            Next
        End Sub
#End Region

#Region "Load Profile"

        ''' <summary>
        ''' Hourly price table for every month, weekday and hour. Under net metering every covered
        ''' slot gets the simple purchase price; otherwise it gets the price entry's own rate.
        ''' </summary>
        Private Function GetPX() As DataTable
            Dim useNetMetering As Boolean = _market.UseNetMetering
            Dim simplePurchasePrice As Double = _market.SimplePurchasePrice
            ' The lambda captures the two locals read above, so the net-metering flag and price
            ' are fixed for the whole table build.
            Return GetPXVal("Rate", Function(emp As ElectricityMarketPrice) If(useNetMetering, simplePurchasePrice, emp.Rate))
        End Function

        ''' <summary>
        ''' rateColName only names the value column. extractor picks the value written for each
        ''' price entry, and every slot outside all entries' ranges stays 0.
        ''' </summary>
        Private Function GetPXVal(ByVal rateColName As String, ByVal extractor As Func(Of ElectricityMarketPrice, Double)) As DataTable
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("Month") With {
                .DataType = colType
            }
            table.Columns.Add(col)

            col = New DataColumn("Day") With {
                .DataType = colType,
                .DefaultValue = 0
                }
            table.Columns.Add(col)

            col = New DataColumn("Hour") With {
                               .DataType = colType
                        }
            table.Columns.Add(col)

            col = New DataColumn(rateColName) With {
                .DataType = Type.GetType("System.Double"),
                .DefaultValue = 0
                }
            table.Columns.Add(col)


            'fill table with one row per month, day type and hour.
            Dim row As DataRow = Nothing
            ' Creates 12 × 7 × 24 = 2016 rows in month, day-type and hour order; the location
            ' formula below depends on this order.
            For i As MonthEnum = MonthEnum.January To MonthEnum.December
                For j As DayTypeEnum = DayTypeEnum.Sunday To DayTypeEnum.Saturday
                    For k As HourEnum = HourEnum.HOUR_0 To HourEnum.HOUR_23
                        row = table.NewRow()
                        row(0) = i
                        row(1) = j
                        row(2) = k
                        table.Rows.Add(row)
                    Next
                Next
            Next
            ' Each entry fills a single day type across its month range and hour range. Entries
            ' later in the list overwrite earlier ones where they overlap.
            For Each emp As ElectricityMarketPrice In _market.ElectricityMarketPrices
                'one day per rate, on this day, for this many months.
                Dim endHour As HourEnum = emp.EndHour
                Dim startHour As HourEnum = emp.StartHour
                Dim mo As MonthEnum = emp.StartMonth
                Dim ho As HourEnum = startHour
                Dim maxMonthConstraint As Integer = GetNumMonthsInRange(emp.StartMonth, emp.EndMonth)
                ' If start is before end, the count is end - start. Otherwise it is 24, so the
                ' loop below walks a full day beginning at the start hour.
                Dim maxHourConstraint As Byte = If(startHour < endHour, endHour - startHour, ConstantsLibrary.NUM_HOURS_PER_DAY)

                'For run 1 to rate one month, 1 day of week,  2 hours of day
                'for run 2 to rate one month, 7 days of week, 2 hours of day.
                'for run 3 to rate two month, 7 days of week, 2 hours of day.
                For iMonths As Integer = 0 To maxMonthConstraint - 1
                    ' The bound is inclusive. Start 9 and end 11 gives jHours from 0 to 2, which
                    ' writes hours 9, 10 and 11.
                    For jHours As Integer = 0 To maxHourConstraint
                        'for iMonths from 0 to 1, jHours from 0 to 2: > run 1
                        'for iMonths from 0 to 1, jHours from 0 to 2 again: > run 2
                        'for iMonths from 0 to 2, jHours from 0 to 2 again: > run 3
                        Dim location As Integer = (mo - 1) * ConstantsLibrary.NUM_HOURS_PER_DAY * ConstantsLibrary.NUM_DAYS_PER_WEEK + ((emp.DayType - 1) * ConstantsLibrary.NUM_HOURS_PER_DAY) + ho - 1
                        table(location)(3) = extractor.Invoke(emp)

                        ho = GetNextHour(ho)
                    Next
                    mo = GetNextMonth(mo)
                    ' The hour cursor goes back to the start hour so that every month in the range
                    ' gets the same hours.
                    ho = startHour
                Next
            Next

            Return table
        End Function


#End Region

    End Class

    ''' <summary>
    ''' Serialises the battery, solar and wind parameters. Battery energy, battery power and solar
    ''' go into fixed three-row tables; wind generators go into indexed "param" blocks.
    ''' </summary>
    Public Class MyContinuousInput
        Private ReadOnly _batt As MSCBattery
        Private ReadOnly _solar As MSCSolarGenerator
        Private ReadOnly _wind As IKeyedCollectionWithUndo(Of Guid, MSCWindGenerator)

        Public ReadOnly Property SolarGenerator() As MSCSolarGenerator
            Get
                Return Me._solar
            End Get
        End Property

        Public ReadOnly Property Battery() As MSCBattery
            Get
                Return Me._batt
            End Get
        End Property

        Public ReadOnly Property WindGenerators() As Common.Collections.IReadOnlyKeyedCollection(Of Guid, MSCWindGenerator)
            Get
                Return Me._wind
            End Get
        End Property


        Public Sub New(ByVal batt As MSCBattery, ByVal solar As MSCSolarGenerator, ByVal wind As IKeyedCollectionWithUndo(Of Guid, MSCWindGenerator))
            _batt = batt
            _solar = solar
            _wind = wind
        End Sub

        ''' <summary>
        ''' Baseline runs force every must-purchase flag to 0.
        ''' </summary>
        Public Function GetMustPurchaseAsString(ByVal isBaseline As Boolean) As String
            Using table As DataTable = Me.GetMustPurchase(isBaseline)
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetAllowPurchaseAsString(ByVal isBaseline As Boolean) As String
            Using table As DataTable = Me.GetAllowPurchase(isBaseline)
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetFixedCostAsString() As String
            Using table As DataTable = Me.GetFixedCost()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetFixedMaintenanceAsString() As String
            Using table As DataTable = Me.GetFixedMaintenance()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetVariableCostAsString() As String
            Using table As DataTable = Me.GetVariableCost()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetLifetimeAsString() As String
            Using table As DataTable = Me.GetLifetime_l()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetMaxCapacityAsString() As String
            Using table As DataTable = Me.GetMaxCapacity()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetMinCapacityAsString() As String
            Using table As DataTable = Me.GetMinCapacity()
                Return DataTableAsString(table)
            End Using
        End Function

        Public Function GetFlowBatteryEfficiencyCharge() As Double
            Return Me._batt.FlowBatteryEffCharge
        End Function

        Public Function GetFlowBatteryEfficiencyDischarge() As Double
            Return Me._batt.FlowBatteryEffDischarge
        End Function

        Public Function GetFlowBatteryEfficiencyDecay() As Double
            Return Me._batt.FlowBatteryEffDecay
        End Function

        Public Function GetFlowBatteryMinStateofCharge() As Double
            Return Me._batt.FlowBatteryMinStateOfCharge
        End Function

#Region "Continuous"
        ''' <summary>
        ''' Returns 1 where purchase is allowed and the run is not a baseline, and 0 otherwise.
        ''' Battery energy and battery power share the battery's single AllowPurchase flag.
        ''' </summary>
        Private Function GetAllowPurchase(ByVal isBaseline As Boolean) As DataTable
            Return Me.CreateInvestmentTable(If(isBaseline OrElse Not _batt.AllowPurchase, 0, 1),
                                            If(isBaseline OrElse Not _batt.AllowPurchase, 0, 1),
                                            If(isBaseline OrElse Not _solar.AllowPurchase, 0, 1))
        End Function

        ''' <summary>
        ''' Same shape as GetAllowPurchase, using MustPurchase. A baseline always gives three zeros.
        ''' </summary>
        Private Function GetMustPurchase(ByVal isBaseline As Boolean) As DataTable
            Return Me.CreateInvestmentTable(If(isBaseline OrElse Not _batt.MustPurchase, 0, 1),
                                            If(isBaseline OrElse Not _batt.MustPurchase, 0, 1),
                                            If(isBaseline OrElse Not _solar.MustPurchase, 0, 1))
        End Function

        ''' <summary>
        ''' The Double overload of CreateInvestmentTable is chosen because these costs are Doubles.
        ''' </summary>
        Private Function GetFixedCost() As DataTable
            Return CreateInvestmentTable(_batt.EnergyFixedCost, _batt.PowerFixedCost, _solar.FixedCost)
        End Function

        Private Function GetFixedMaintenance() As DataTable
            Return CreateInvestmentTable(_batt.EnergyFixedMaintenance, _batt.PowerFixedMaintenance,
                                         _solar.FixedMaintenance)
        End Function

        Private Function GetVariableCost() As DataTable
            Return CreateInvestmentTable(_batt.EnergyVariableCost, _batt.PowerVariableCost, _solar.VariableCost)
        End Function

        Public Function GetBatteryPowerEnergyRatio() As Double
            Return _batt.PowerEnergyRatio
        End Function


        Private Function GetLifetime_l() As DataTable
            Return CreateInvestmentTable(_batt.EnergyLifetime, _batt.PowerLifetime, _solar.Lifetime)
        End Function

        Private Function GetMaxCapacity() As DataTable
            ' Energy capacity is power capacity divided by the power-to-energy ratio: 100 with a
            ' ratio of 0.5 gives 200. A ratio of 0 gives infinity, since this is Double division.
            Dim i_BattEnergyMaxCapacity As Double = _batt.PowerMaxCapacity * (1 / _batt.PowerEnergyRatio)
            Return CreateInvestmentTable(i_BattEnergyMaxCapacity, _batt.PowerMaxCapacity, _solar.MaxCapacity)
        End Function

        Private Function GetMinCapacity() As DataTable
            Dim i_BattEnergyMinCapacity As Double = _batt.PowerMinCapacity * (1 / _batt.PowerEnergyRatio)
            Return CreateInvestmentTable(i_BattEnergyMinCapacity, _batt.PowerMinCapacity, _solar.MinCapacity)
        End Function
#End Region

        ''' <summary>
        ''' Lines are "month hour average" for the solar resource series, using the month-by-hour
        ''' averages from GetWindOrSolarResource.
        ''' </summary>
        Public Function GetSolarInsolationDataTableAsString() As String
            Using table As DataTable = Me.GetWindOrSolarResource(_solar.SolarResource.LoadDataList)
                Return DataTableAsString(table)
            End Using
        End Function

        ''' <summary>
        ''' Writes a "set W :=" block listing the 1-based positions of the used wind generators, or
        ''' "#" if none is used.
        ''' </summary>
        Public Function GetWindIndicesAsString() As String
            Dim sb As New StringBuilder(128)
            ' cnt advances for every generator, used or not, so a generator keeps the same index
            ' in every wind block. Skipping unused ones would break the match between blocks.
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            ' Trim removes the last line's trailing space and newline; the earlier lines keep
            ' their trailing space.
            Return If(sb.Length = 0, "#", "set W :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        Public Function GetWindNameplateCapacityAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        ' Each used generator contributes "index SprintCap", written with '.'
                        ' decimals.
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " " & USCulture(.SprintCap) & " ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param Maxp_w :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        Public Function GetWindMaxPurchaseAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " " & USCulture(.MaxPurchase) & " ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param MaxWindPurchase :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        ''' <summary>
        ''' Baseline variant: lists the same indices as GetWindMaxPurchaseAsString but writes 0 for
        ''' each, under the same parameter name.
        ''' </summary>
        Public Function GetWindMaxPurchaseBasecaseAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " 0 ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param MaxWindPurchase :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        Public Function GetWindMinPurchaseAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " " & USCulture(.MinPurchase) & " ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param MinWindPurchase :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        ''' <summary>
        ''' Baseline variant of GetWindMinPurchaseAsString, writing 0 for every used generator.
        ''' </summary>
        Public Function GetWindMinPurchaseBasecaseAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " 0 ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param MinWindPurchase :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        Public Function GetWindLifetimeAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While (wind.MoveNext())
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " " & USCulture(.Lifetime) & " ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param Lifetime_w :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        Public Function GetWindCapCostAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " " & USCulture(.FixedCost) & " ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param WindCapCost :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        Public Function GetWindMaintCostAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using wind As IEnumerator(Of MSCWindGenerator) = Me._wind.GetEnumerator()
                While wind.MoveNext()
                    With wind.Current
                        If .UsedSwitch Then sb.AppendLine(cnt.ToString & " " & USCulture(.FixedMaintenance) & " ")
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return If(sb.Length = 0, "#", "param WindMaintCost :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function


        ''' <summary>
        ''' For each used generator, writes its month-by-hour resource averages as "index month hour
        ''' average", using the same 1-based positions as the other wind blocks.
        ''' </summary>
        Public Function GetWindResourceDataTableAsString() As String
            'only return wind resource for the windfarm where windFarm.usedswitch = true
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 0
            Dim max As Integer = Me._wind.Count
            For i As Integer = 1 To max
                ' Copy of the loop variable for the query below.
                Dim i1 As Integer = i
                ' Generators are read by position here, unlike the enumerator loops elsewhere;
                ' both walk the collection by position, so the indices agree.
                Dim windFarm As MSCWindGenerator = Me._wind(i - 1)
                If windFarm.UsedSwitch = True Then
                    Using table As DataTable = Me.GetWindOrSolarResource(windFarm.WindResource.LoadDataList)
                        Dim data As String = String.Join(Environment.NewLine, From x As DataRow In table.Rows
                                                                              Select (i1.ToString & " " + MSCInput.ToString(x)))
                        sb.AppendLine(data)
                    End Using
                End If

            Next
            Return If(sb.Length = 0, "#", "param WindCapacity :=" & Environment.NewLine) & sb.ToString().Trim()
        End Function

        ''' <summary>
        ''' Averages a year-long hourly series into 12 × 24 values: for each month and hour, the
        ''' mean of that hour over all days of the month in the non-leap year DIM_YEAR.
        ''' </summary>
        Private Function GetWindOrSolarResource(ByVal data As IListWithUndo(Of Double)) As DataTable
            'returns one average per month and hour of day.
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("Month")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Hour")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("Load")
            col.DataType = Type.GetType("System.Double")
            col.DefaultValue = 0
            table.Columns.Add(col)

            Dim row As DataRow = Nothing
            For i As Integer = 1 To 12
                For j As Integer = 1 To ConstantsLibrary.NUM_HOURS_PER_DAY
                    row = table.NewRow()
                    row(0) = i
                    row(1) = j
                    table.Rows.Add(row)
                Next
            Next

            ' When an hour's day loop ends, datetim has advanced by daysInMonth; after all 24
            ' hours it has advanced by the month's full hour count, so it marks the next month's
            ' start.
            Dim datetim As Integer = 0 'a running total of hours that passes
            For m As MonthEnum = MonthEnum.January To MonthEnum.December
                Dim daysInMonth As Integer = Date.DaysInMonth(DIM_YEAR, m)
                Dim monthStart As Integer = datetim
                For h As HourEnum = HourEnum.HOUR_0 To HourEnum.HOUR_23
                    ' The offsets treat the hour values as running 1 to 24. For February,
                    ' monthStart is 744, and the first hour sums 744, 768, ... up to 1392 over 28
                    ' days, reading at most index 8759 in December.
                    Dim datetimHour As Integer = monthStart + (h - 1)
                    Dim total As Double = 0
                    For iDays As Integer = 1 To daysInMonth
                        total = total + data(datetimHour)
                        datetimHour = datetimHour + ConstantsLibrary.NUM_HOURS_PER_DAY
                        datetim = datetim + 1
                    Next
                    'daysinmonth cannot be 0
                    Dim avg As Double = total / daysInMonth
                    ' Row for month m and hour h in the month-major 12 × 24 table. February at the
                    ' first hour is row 24.
                    Dim location As Integer = ((CByte(m) - 1) * CByte(ConstantsLibrary.NUM_HOURS_PER_DAY)) + (CInt(h) - 1)
                    table(location)(2) = avg
                Next

            Next

            Return table
        End Function

        ''' <summary>
        ''' Integer overload, chosen when the three values are Integers, such as the 0/1 purchase
        ''' flags. It emits three rows with fixed ids 3, 4 and 6 in column I, holding the
        ''' battery-energy, battery-power and solar values in that order.
        ''' </summary>
        Private Function CreateInvestmentTable(ByRef valForBattEnergy As Integer, ByRef valForBattPower As Integer, ByRef valForSolar As Integer) As DataTable
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("I")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("AllowPurchase")
            col.DataType = colType
            table.Columns.Add(col)
            col.DefaultValue = 0

            Dim row As DataRow = table.NewRow()
            'Sections such as energy, generators and power lines may be used as groupings of the included assets
            row(0) = 3
            row(1) = valForBattEnergy
            table.Rows.Add(row)

            row = table.NewRow()
            row(0) = 4
            row(1) = valForBattPower
            table.Rows.Add(row)

            row = table.NewRow()
            row(0) = 6
            row(1) = valForSolar
            table.Rows.Add(row)

            Return table
        End Function

        ''' <summary>
        ''' Double overload for costs, maintenance, lifetimes and capacities. The layout is the
        ''' same, with the value column typed Double but still named AllowPurchase.
        ''' </summary>
        Private Function CreateInvestmentTable(ByRef valForBattEnergy As Double, ByRef valForBattPower As Double, ByRef valForSolar As Double) As DataTable
            Dim table As New DataTable
            Dim colType As Type = Type.GetType("System.Int32")
            Dim col As DataColumn = New DataColumn("I")
            col.DataType = colType
            table.Columns.Add(col)

            col = New DataColumn("AllowPurchase")
            col.DataType = Type.GetType("System.Double")
            table.Columns.Add(col)
            col.DefaultValue = 0

            Dim row As DataRow = table.NewRow()
            'Sections such as energy, generators and power lines may be used as groupings of the included assets
            row(0) = 3
            row(1) = valForBattEnergy
            table.Rows.Add(row)

            row = table.NewRow()
            row(0) = 4
            row(1) = valForBattPower
            table.Rows.Add(row)

            row = table.NewRow()
            row(0) = 6
            row(1) = valForSolar
            table.Rows.Add(row)

            Return table
        End Function

    End Class

    ''' <summary>
    ''' Serialises the DER list into solver blocks. Every method numbers DERs by 1-based position in
    ''' DERInvestments, including unused ones, so one index refers to the same DER in every block.
    ''' </summary>
    Public Class MyDERInvestments
        Public ReadOnly Property DERInvestments As Common.Collections.List(Of DER)
        Public Sub New(ByVal derInvestments As IKeyedCollectionWithUndo(Of Guid, DER))
            _DERInvestments = New Common.Collections.List(Of DER)(derInvestments)
        End Sub
#Region "Set I"
        ''' <summary>
        ''' Space-separated positions of the used DERs. Unlike the param blocks, an empty result is
        ''' an empty string, not "#".
        ''' </summary>
        Public Function GetSetIAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    If der.Current.UsedSwitch Then sb.Append(cnt.ToString & " ")
                    cnt = cnt + 1
                End While
            End Using
            Return sb.ToString().Trim()
        End Function


        ''' <summary>
        ''' Positions of DERs that are both used and gas-fired, space-separated; the result is empty
        ''' if there are none.
        ''' </summary>
        Public Function GetSetINGAsString() As String
            Dim sb As New StringBuilder(512)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then
                            If .GasFired Then
                                sb.Append(cnt.ToString & " ")
                            End If
                        End If
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return sb.ToString().Trim
        End Function
#End Region
        ''' <summary>
        ''' Writes "index FixedCost" for each used DER under "param CapCost_i :=", or "#" when no
        ''' DER is used.
        ''' </summary>
        Public Function GetCapitalCostsAsString() As String
            Dim sb As New StringBuilder(512)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString & " " & USCulture(.FixedCost) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param CapCost_i :=" & Environment.NewLine) & sb.ToString().Trim())
        End Function

        Public Function GetAnnualMaintenanceCostsAsString() As String
            Dim sb As New StringBuilder(512)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString & " " & USCulture(.FixedMaintenance) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param OMFix_i :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        Public Function GetVariableCostsAsString() As String
            'Maintenance and Fuel Costs
            Dim sb As New StringBuilder(512)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString & " " & USCulture(.VariableCost) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param OMVar_i :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        Public Function GetNameplateCapcityAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString() & " " & USCulture(.SprintCap) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param Maxp_i :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        Public Function GetEfficiencyAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString() & " " & USCulture(.Efficiency) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While

            End Using
            Return (If(sb.Length = 0, "#", "param E :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        Public Function GetLifetimeAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString() & " " & USCulture(.Lifetime) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param Lifetime_i :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        Public Function GetMinLoadAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString() & " " & USCulture(.MinLoad) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param MinLoad :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        Public Function GetMaxAnnualHoursAsString() As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then sb.Append(cnt.ToString() & " " & USCulture(.MaxAnnualHours) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param MaxAnnualHours :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        ''' <summary>
        ''' When isBaseline is True, every used DER is written with 0 instead of its maximum
        ''' purchase.
        ''' </summary>
        Public Function GetMaxPurchaseAsString(ByVal isBaseline As Boolean) As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        Dim maxPurch As Double = If(isBaseline, 0, .MaxPurchase)
                        If .UsedSwitch Then sb.Append(cnt.ToString() & " " & USCulture(maxPurch) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param MaxPurchase :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        ''' <summary>
        ''' Baseline runs write 0 for every used DER; otherwise each DER's MinPurchase is written.
        ''' </summary>
        Public Function GetMinPurchaseAsString(ByVal isBaseline As Boolean) As String
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        Dim minPurch As Double = If(isBaseline, 0, .MinPurchase)
                        If .UsedSwitch Then sb.Append(cnt.ToString() & " " & USCulture(minPurch) & Environment.NewLine)
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param MinPurchase :=" & Environment.NewLine) & sb.ToString().Trim)
        End Function

        ''' <summary>
        ''' Covers only DERs that are used and not gas-fired, writing their fuel type's rate. It
        ''' gives "#" when no such DER exists, even if gas-fired DERs are in use.
        ''' </summary>
        Public Function GetFuelPriceAsString() As String

            'Fuel Prices in set I
            Dim sb As New StringBuilder(128)
            Dim cnt As Integer = 1
            Using der As IEnumerator(Of DER) = Me.DERInvestments.GetEnumerator()
                While der.MoveNext()
                    With der.Current
                        If .UsedSwitch Then
                            If Not .GasFired Then
                                Dim fuelRate As Double = 0
                                ' A DER with no fuel type is written with price 0.
                                If .FuelType IsNot Nothing Then
                                    fuelRate = .FuelType.Rate
                                End If
                                sb.Append(cnt.ToString() & " " & USCulture(fuelRate) & Environment.NewLine)
                            End If
                        End If
                        cnt = cnt + 1
                    End With
                End While
            End Using
            Return (If(sb.Length = 0, "#", "param OtherFuelPrice :=" & Environment.NewLine) & sb.ToString().Trim)

        End Function
    End Class

End Class
