''' <summary>
''' Provides a drop-down form for tuning the configuration that builds synthetic load data, and
''' previews one generated year in a chart. OnLoad binds the config, fills the trackbars and text
''' boxes from it, draws the plot and subscribes to Application.Idle. Scroll handlers and the
''' config's PropertyChanged event only write values and raise the NeedsPlotRebuild and NeedsZoom
''' flags. The idle handler then does the expensive regeneration and zooming once and clears the
''' flags. The Generate and Cancel buttons close the form by setting DialogResult, and disposal
''' removes the idle subscription.
''' </summary>
Public Class ucGenLoadData
    Inherits C1.Win.C1Input.DropDownForm

#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so myConfig_PropertyChanged follows whichever config object is currently
    ''' held here.
    ''' </summary>
    Private WithEvents myConfig As DataGeneratorConfig = DataGeneratorConfig.GetDefaultBuildLoadConfiguration


    ''' <summary>
    ''' Gets or sets the boolean flag indicating if the plot representing the data must be regenerated
    ''' </summary>
    ''' <returns> True if plot needs to be regenerated</returns>
    ''' <remarks></remarks>
    Public Property NeedsPlotRebuild As Boolean = False

    ''' <summary>
    ''' Gets or sets the boolean flag indicating if the plot should be zoomed back out when a property is changed.
    ''' </summary>
    ''' <returns>True if the plot should be re-zoomed</returns>
    ''' <remarks>When the plot needs to be zoomed back out to display the full timeframe, then set NeedsPlotRebuild to true.</remarks>
    Public Property NeedsZoom As Boolean = False


    ''' <summary>
    ''' Gets or sets the configuration defining how synthetic data should be built
    ''' </summary>
    ''' <value>A <see cref="DataGeneratorConfig"/></value>
    ''' <returns>A <see cref="DataGeneratorConfig"/></returns>
    ''' <remarks></remarks>
    Public Property DataConfig() As DataGeneratorConfig
        Get
            Return myConfig
        End Get
        Set(ByVal value As DataGeneratorConfig)
            ' Because the field is WithEvents, this assignment also moves the PropertyChanged
            ' subscription to the new object.
            myConfig = value
        End Set
    End Property

    Public Sub ApplyTimeProperties(ByVal fromCont As ILoadContainer)
        DataConfig.ApplyTimeProperties(fromCont)
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' Runs a full DataGenerator year on every call and copies it into the first chart series. It
    ''' records the lowest and highest values so the Y axis fits the data exactly.
    ''' </summary>
    Public Sub RefreshPlot()
        Dim gen As New DataGenerator
        Dim data() As Double = gen.GenerateYear(DataConfig)

        Dim myData As C1.Win.C1Chart.ChartDataSeries = chartData.ChartGroups.Group0.ChartData.SeriesList(0)
        ' The point arrays are resized before the loop so each index written below exists.
        myData.PointData.Length = data.Count

        ManageXAxisLabel()

        Dim maxVal As Double = Double.MinValue
        Dim minVal As Double = Double.MaxValue

        myData.Label = "Values"
        myData.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.None

        Dim xArray As C1.Win.C1Chart.ChartDataArray = myData.X
        Dim yArray As C1.Win.C1Chart.ChartDataArray = myData.Y

        For I As Integer = 0 To data.Length - 1
            ' X values are 1-based, so sample 0 is drawn at 1 and the last sample at data.Length.
            xArray(I) = I + 1
            yArray(I) = data(I)

            If data(I) > maxVal Then
                maxVal = data(I)
            End If

            If data(I) < minVal Then
                minVal = data(I)
            End If
        Next

        With chartData.ChartArea.AxisX.ScrollBar
            .Min = 0
            .Max = data.Count
        End With

        chartData.ChartArea.AxisY.SetMinMax(minVal, maxVal)

    End Sub

    ''' <summary>
    ''' The order matters: the config is bound and plotted before the controls are seeded, and the
    ''' labels are built last from the seeded config.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        DataGeneratorConfigBindingSource.DataSource = DataConfig()

        RefreshPlot()

        ' The trackbar holds the noise level times 100, so a NoiseStdDev of 0.25 shows as 25.
        tbNoisiness.Value = DataConfig.NoiseStdDev * 100
        txtAvgPeak.Text = DataConfig.DailyAmplitude.ToString
        tbPeakDifferential.Text = DataConfig.YearlyAmplitude.ToString
        ' The phases are stored as the negative of the trackbar position; the scroll handlers
        ' apply the same negation.
        tbPeakMonth.Value = DataConfig.YearlyPhase * -1
        tbPeakTOD.Value = DataConfig.DailyPhase * -1

        ZoomFullScrollView()

        ManageMonthLabel()
        ManageTimeLabel()

        ' Paired with the RemoveHandler in me_Disposed, so the idle work stops once the form is
        ' gone.
        AddHandler Application.Idle, AddressOf application_Idle
    End Sub

    Private Sub ZoomFullX()
        Dim myData As C1.Win.C1Chart.ChartDataSeries = chartData.ChartGroups.Group0.ChartData.SeriesList(0)

        With chartData.ChartArea.AxisX
            ' Sets the visible X range to the whole run of TimeSteps, undoing any zoom.
            .SetMinMax(0, myConfig.TimeSteps)
        End With
    End Sub

    Private Sub ZoomFullScrollView()
        Dim myData As C1.Win.C1Chart.ChartDataSeries = chartData.ChartGroups.Group0.ChartData.SeriesList(0)

        With chartData.ChartArea.AxisX.ScrollBar
            .Min = 0
            .Max = myConfig.TimeSteps
        End With
    End Sub

    ''' <summary>
    ''' Builds the X axis title from the config period. With an InPrimaryUnits of 1 it shows only
    ''' the unit name; with 15 it reads "15 &lt;unit&gt; Intervals".
    ''' </summary>
    Private Sub ManageXAxisLabel()
        With chartData.ChartArea.AxisX
            Dim accum As Common.Time.TimeAccumulation = DataConfig.Period
            Dim within As Integer = accum.InPrimaryUnits
            Dim uni As String = accum.PrimaryUnits.ToString()

            Dim label As String
            If within = 1 Then
                label = uni
            Else
                label = String.Concat(within, " ", uni, " Intervals")
            End If

            .Text = label

        End With
    End Sub

#End Region

#Region "EventHandlers"

#Region "Basic Funcionality"

    ''' <summary>
    ''' Rebuilds are deferred to idle time, so a burst of scroll events costs one regeneration
    ''' rather than one per event.
    ''' </summary>
    Private Sub application_Idle(ByVal sender As Object, ByVal args As EventArgs)

        'The following method call needs to be done to allow the designer to work right
        If Me.DesignMode Then Exit Sub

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

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerate.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

#End Region

    Private Sub me_Open(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Open
        ZoomFullX()
        ZoomFullScrollView()
    End Sub

    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler Application.Idle, AddressOf application_Idle
    End Sub


#Region "Simple Control Codebehind"

    ''' <summary>
    ''' Converts the trackbar back to a deviation, so 37 gives 0.37. The plot is only flagged when
    ''' the value really changes.
    ''' </summary>
    Private Sub tbNoisiness_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbNoisiness.Scroll
        Dim v As Double = tbNoisiness.Value / 100

        If v <> DataConfig.NoiseStdDev Then
            DataConfig.NoiseStdDev = v
            NeedsPlotRebuild = True
        End If
    End Sub

    Private Sub tbPeakMonth_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPeakMonth.Scroll
        Dim v As Integer = tbPeakMonth.Value * -1

        If v <> DataConfig.YearlyPhase Then
            DataConfig.YearlyPhase = v
            ManageMonthLabel()
            NeedsPlotRebuild = True
        End If
    End Sub

    Private Sub ManageMonthLabel()
        Dim phase As Double = DataConfig.YearlyPhase
        ' The phase is negated back to the trackbar scale before it is mapped to a day of the
        ' year.
        Dim doy As Integer = DegreesToDayOfYear(-phase)
        Dim dom As Integer = DayOfYearToDayOfMonth(doy)
        Dim moy As Integer = DayOfYearToMonthOfYear(doy)
        ' The month is shown by name only, so the first day of a fixed non-leap year is enough to
        ' format it.
        Dim d As Date = New Date(2023, moy, 1)

        Dim str As String = Common.Util.UtilFuncs.ToOrdinal(dom)

        labMonth.Text = d.ToString("MMMM") + " " + str
    End Sub

    Private Sub ManageTimeLabel()
        Dim phase As Double = DataConfig.DailyPhase
        Dim tod As TimeSpan = DegreesToTimeOfDay(-phase)

        ' Escaped colons are needed for TimeSpan custom formats. A full 24 hours becomes one day,
        ' which hh shows as 00.
        labTOD.Text = tod.ToString("hh\:mm\:ss")
    End Sub

    Private Sub tbPeakTOD_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbPeakTOD.Scroll
        Dim v As Integer = tbPeakTOD.Value * -1

        If v <> DataConfig.DailyPhase Then
            DataConfig.DailyPhase = v
            ManageTimeLabel()
            NeedsPlotRebuild = True
        End If
    End Sub


    ''' <summary>
    ''' Setting a TrackBar's Value from code does not raise its Scroll event, so syncing tbNoisiness
    ''' here does not feed back into tbNoisiness_Scroll. Every property change also requests a
    ''' rebuild and a re-zoom.
    ''' </summary>
    Private Sub myConfig_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles myConfig.PropertyChanged
        If e.PropertyName = "NoiseStdDev" Then
            tbNoisiness.Value = DataConfig.NoiseStdDev * 100
        ElseIf e.PropertyName = "TimeSteps" Then
            ZoomFullX()
        End If

        NeedsPlotRebuild = True
        NeedsZoom = True
    End Sub

    Private Function DegreesToDayOfYear(ByVal deg As Double) As Integer
        ' Maps the trackbar range linearly onto days 1 to 365. For example, with Minimum 0 and
        ' Maximum 360, a value of 180 gives CInt(182) + 1 = 183.
        Return CInt((deg - tbPeakMonth.Minimum) / (tbPeakMonth.Maximum - tbPeakMonth.Minimum) * 364) + 1
    End Function

    ''' <summary>
    ''' Adds up month lengths of a non-leap year until they reach doy. For example, 32 passes
    ''' January's 31 and reaches 59 in February, so it returns 2. A doy above 365 returns -1.
    ''' </summary>
    Private Shared Function DayOfYearToMonthOfYear(ByVal doy As Integer) As Integer
        Dim totalCounted As Integer = 0

        For I As Integer = 1 To 12
            Dim monthDays As Integer = Date.DaysInMonth(2023, I)
            totalCounted += monthDays

            If totalCounted >= doy Then
                Return I
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Subtracts the days of the earlier months: a doy of 32 gives 32 - 31 = 1. It returns -1 past
    ''' 365.
    ''' </summary>
    Private Function DayOfYearToDayOfMonth(ByVal doy As Integer) As Integer
        Dim totalCounted As Integer = 0

        For I As Integer = 1 To 12
            Dim monthDays As Integer = Date.DaysInMonth(2023, I)

            If monthDays + totalCounted >= doy Then
                Return doy - totalCounted
            End If

            totalCounted += monthDays
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Combines the linear degree mapping with the month lookup above.
    ''' </summary>
    Private Function DegreesToMonthOfYear(ByVal deg As Double) As Integer
        Dim doy As Integer = DegreesToDayOfYear(deg)

        Return DayOfYearToMonthOfYear(doy)

    End Function

    Private Function DegreesToTimeOfDay(ByVal deg As Double) As TimeSpan
        ' Uses the same linear scaling as the month mapping, but onto 0 to 24 hours. With Minimum
        ' 0 and Maximum 360, a value of 90 gives 6 hours.
        Dim hrs As Double = ((deg - tbPeakTOD.Minimum) / (tbPeakTOD.Maximum - tbPeakTOD.Minimum) * 24)

        Return TimeSpan.FromHours(hrs)
    End Function


#End Region

#End Region

    ''' <summary>
    ''' The designer must create the controls here before OnLoad reads and writes them.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
