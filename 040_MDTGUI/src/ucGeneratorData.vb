Imports Common.Time
Imports Common.Util
Imports C1.Win.C1Chart

'''<summary> User control for generating artificial data </summary>
Public Class ucGeneratorData
	''' <summary> The field for the <see cref="DataConfig"/> property.  </summary>
	Private WithEvents myConfig As DataGeneratorConfig = DataGeneratorConfig.GetDefaultSolarConfiguration()

	''' <summary> Whether the plot needs to be updated </summary>
	Public Property NeedsPlotRebuild As Boolean = False
	Public Property NeedsZoom As Boolean = False

	''' <summary> The data configuration to generate the artificial data </summary>
	Public Property DataConfig As DataGeneratorConfig
		Get
			Return myConfig
		End Get
		Set(value As DataGeneratorConfig)
			myConfig = value
		End Set
	End Property

	''' <summary> Applies the given timestep system to this control </summary>
	Public Sub ApplyTimeProperties(ByVal fromCont As ILoadContainer)
		DataConfig.ApplyTimeProperties(fromCont)
	End Sub

	''' <summary> Updates the plot to reflect the latest data settings.</summary>
	''' <remarks> Sets the scrollbar and y-axis range to the extent of the data </remarks>
	Public Sub RefreshPlot()
		Dim generator As New DataGenerator
		Dim data = generator.GenerateYear(DataConfig)
        Dim cds = chartData.ChartGroups.Group0.ChartData
		Dim series As ChartDataSeries = cds.SeriesList(0)

        'Update number of data points
        series.PointData.Length = data.Count

		'update x-axis label
		ManageXAxisLabel()

        ' Starting at the opposite extremes lets the first point set both bounds.
        Dim maxYValue As Double = Double.MinValue
        Dim minYValue As Double = Double.MaxValue

		' Adjust the series labels
		series.Label = "Values"
		series.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None

		Dim xvals As ChartDataArray = series.X
		Dim yvals As ChartDataArray = series.Y
		For i As Integer = 0 To data.Length - 1
			' X values start at 1, and the scrollbar spans 0..Count.
			xvals(i) = i + 1
			yvals(i) = data(i)
            If data(i) > maxYValue Then _
                maxYValue = data(i)
            If data(i) < minYValue Then _
                minYValue = data(i)
        Next
        'update scrollbar size;
        With chartData.ChartArea.AxisX.ScrollBar
            .Min = 0
            .Max = data.Count
        End With

        'update y-axis min/max
        chartData.ChartArea.AxisY.SetMinMax(minYValue, maxYValue)
    End Sub

	Protected Overrides Sub OnLoad(e As System.EventArgs)
		MyBase.OnLoad(e)

		' Binds the fields to this instance, replacing the design-time type, before the first plot
		' and slider sync.
		DataGeneratorConfigBindingSource.DataSource = DataConfig

		RefreshPlot()

        'Update trackbar controls with the config values
        tbNoisiness.Value = CInt(DataConfig.NoiseStdDev * 100)

		txtAvgPeak.Text = DataConfig.DailyAmplitude.ToString
		tbPeakDifferential.Text = DataConfig.YearlyAmplitude.ToString

		' Sliders hold the negated phase in degrees, so a phase of -30 shows as slider value 30.
		' The scroll handlers negate it back.
		tbPeakMonth.Value = -CInt(DataConfig.YearlyPhase)
		tbPeakTOD.Value = -CInt(DataConfig.DailyPhase)

        ZoomFullScrollView()
        ManageMonthLabel()
        ManageTimeLabel()

        AddHandler Application.Idle, AddressOf application_Idle
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler Application.Idle, AddressOf application_Idle
    End Sub

	''' <summary> Updates the x-axis zoom to show the full extent of data. </summary>
	Private Sub ZoomFullX()
		Dim cds = chartData.ChartGroups.Group0.ChartData
		Dim series As ChartDataSeries = cds.SeriesList(0)

		'update x-axis
		chartData.ChartArea.AxisX.SetMinMax(0, myConfig.TimeSteps)
	End Sub

	''' <summary> Updates the scrollbar's settings to reflect that of the data </summary>
	Private Sub ZoomFullScrollView()
		Dim cds = chartData.ChartGroups.Group0.ChartData
		Dim series As ChartDataSeries = cds.SeriesList(0)

		'update scrollbar size
		With chartData.ChartArea.AxisX.ScrollBar
			.Min = 0
			.Max = myConfig.TimeSteps
		End With
	End Sub

	''' <summary> Updates the X Axis label to reflect the timestep and time unit used </summary>
	Private Sub ManageXAxisLabel()
		With chartData.ChartArea.AxisX
			Dim accumulation As TimeAccumulation = DataConfig.Period
			Dim amnt As Integer = CInt(accumulation.InPrimaryUnits)
			Dim unitText As String = accumulation.PrimaryUnits.ToString
			' A period of one primary unit shows just the unit name. A period of 15 gives "15
			' <unit> Intervals".
			Dim accumText As String = If(amnt = 1, unitText, $"{amnt} {unitText} Intervals")
			.Text = accumText
		End With
	End Sub

	''' <summary>
	''' Rebuilding and zooming wait for idle time, so a burst of slider or field changes redraws
	''' only once. Each flag is cleared after its work is done.
	''' </summary>
	Private Sub application_Idle(sender As Object, args As EventArgs)
        'Do nothing in design mode
        If DesignMode Then Exit Sub

        If NeedsPlotRebuild Then
            RefreshPlot()
            NeedsPlotRebuild = False
        End If

        If NeedsZoom Then
            ZoomFullX()
            ZoomFullScrollView()
            NeedsZoom = False
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
		DialogResult = DialogResult.Cancel
	End Sub

	Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click
		DialogResult = DialogResult.OK
	End Sub

	''' <summary>
	''' Resets the x zoom and scrollbar each time the drop-down opens.
	''' </summary>
	Private Sub me_Open(sender As Object, e As EventArgs) Handles MyBase.Open
		ZoomFullX()
		ZoomFullScrollView()

	End Sub

	Private Sub tbNoisiness_Scroll(sender As Object, e As EventArgs) Handles tbNoisiness.Scroll
		Dim newNoise As Double = CDbl(tbNoisiness.Value) / 100
		' An unchanged value leaves the config alone, so no rebuild is queued.
		If newNoise = DataConfig.NoiseStdDev Then Exit Sub

		DataConfig.NoiseStdDev = newNoise
		NeedsPlotRebuild = True
	End Sub

	Private Sub tbPeakMonth_Scroll(sender As Object, e As EventArgs) Handles tbPeakMonth.Scroll

		Dim newPhase As Integer = -tbPeakMonth.Value
        If newPhase = DataConfig.YearlyPhase Then Exit Sub

		DataConfig.YearlyPhase = newPhase
		ManageMonthLabel()
		NeedsPlotRebuild = True
	End Sub

	Private Sub ManageMonthLabel()
		Dim theDegrees As Double = DataConfig.YearlyPhase
		' Negated because the slider value is the negated phase. Only the slider position is
		' mapped to a calendar day.
		Dim DayOfYear As Integer = DegreesToDayOfYear(-theDegrees)

		Dim DayOfMonth As Integer = DayOfYearToDayOfMonth(DayOfYear)
		Dim MonthOfYear As Integer = DayOfYearToMonthOfYear(DayOfYear)

		' The fixed year and day 1 only serve to format the month name. The day of month comes
		' from the ordinal.
		Dim thedate = New Date(2023, MonthOfYear, 1)
		Dim strDayOfMonth As String = Common.Util.UtilFuncs.ToOrdinal(DayOfMonth)

        labMonth.Text = thedate.ToString("MMMM") & " " & strDayOfMonth
    End Sub

    Private Sub ManageTimeLabel()
		Dim theDegrees As Double = DataConfig.DailyPhase
		Dim timeOfDay As TimeSpan = DegreesToTimeOfDay(-theDegrees)

        labTOD.Text = timeOfDay.ToString("hh\:mm\:ss")
    End Sub

    Private Sub tbPeakTOD_Scroll(sender As Object, e As EventArgs) Handles tbPeakTOD.Scroll
		Dim newVal = -tbPeakTOD.Value
		If newVal = DataConfig.DailyPhase Then Exit Sub

        DataConfig.DailyPhase = newVal
        ManageTimeLabel()
		NeedsPlotRebuild = True
	End Sub

	Private Sub myConfig_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles myConfig.PropertyChanged
		If e.PropertyName = "NoiseStdDev" Then
			tbNoisiness.Value = CInt(DataConfig.NoiseStdDev * 100)

		ElseIf e.PropertyName = "TimeSteps" Then
			ZoomFullX()

		End If

        ' Any config change, including one typed into a bound field, triggers a rebuild and a full
        ' zoom on the next idle.
        NeedsPlotRebuild = True
        NeedsZoom = True
	End Sub

	Private Function DegreesToDayOfYear(deg As Double) As Integer
		With tbPeakMonth
			Dim pct = (deg - .Minimum) / (.Maximum - .Minimum)
			' Maps the slider span -90..270 onto days 1..365. For example, -90 gives day 1, 90
			' gives 0.5*364 rounded, plus 1, which is day 183, and 270 gives day 365.
			Return CType(pct * 364, Integer) + 1
		End With
	End Function

    ''' <summary> Returns the month-of-year (1-12) for a given day-of-year index (1-365) </summary>
	Private Shared Function DayOfYearToMonthOfYear(ByVal doy As Integer) As Integer
        Dim monthtot As Integer = 0
		For m = 1 To 12
			' 2023 is not a leap year, so the months add up to 365 days. Any day past 365 returns
			' -1.
			Dim daysInMonth As Integer = Date.DaysInMonth(2023, m)
			monthtot += daysInMonth
			If monthtot >= doy Then _
                Return m
        Next
		Return -1
    End Function

	Private Function DayOfYearToDayOfMonth(ByVal doy As Integer) As Integer
		Dim monthtot As Integer = 0
		For m = 1 To 12
			Dim daysInMonth As Integer = Date.DaysInMonth(2023, m)
			If daysInMonth + monthtot >= doy Then
				Return doy - monthtot
			End If
			monthtot += daysInMonth
		Next
		Return -1
	End Function

	Private Function DegreesToMonthOfYear(deg As Double) As Integer
		Dim doy As Integer = DegreesToDayOfYear(deg)
		Return DayOfYearToMonthOfYear(doy)
	End Function

	Private Function DegreesToTimeOfDay(deg As Double) As TimeSpan
		With tbPeakTOD
			Dim pct As Double = (deg - .Minimum) / (.Maximum - .Minimum)
			' Maps the slider span onto 0..24 hours. For example, 90 gives 0.5*24, which is
			' 12:00:00. At 270 the span is a full day, and the "hh" format then shows 00:00:00.
			Return TimeSpan.FromHours(pct * 24)
		End With
	End Function
End Class
