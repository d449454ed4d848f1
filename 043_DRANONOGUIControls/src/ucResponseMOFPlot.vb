' Draws margins of feasibility for the first response function against the current response set,
' as three charts: cumulative, per-period and single value. RebuildChart empties every chart and
' the label cache, resets the titles, then gets the evaluation response data and passes each part
' to its plot routine. PlotData turns each date range into a flat two-point segment at its degree
' of satisfaction, and starts a new series wherever ranges are not adjacent. When raw values are
' shown, the plot routines store formatted raw values in _ptLabels keyed by series times point
' count plus point, and chrtResps_GetPointLabel reads them back with the same formula.
Imports ChartFX.WinForms

Imports Common
Imports Common.Collections
Imports Common.ChartFX
Imports Common.Entities
Imports Common.Util


Public Class ucResponseMOFPlot

    ''' <summary>
    ''' Shared legend attributes; INVIS_ATTRS is assigned after plotting to hide each chart's series
    ''' legend entries.
    ''' </summary>
    Private Shared ReadOnly INVIS_ATTRS As LegendItemAttributes = New LegendItemAttributes()
    Private Shared ReadOnly VIS_ATTRS As LegendItemAttributes = New LegendItemAttributes()
    ''' <summary>
    ''' Runs once before any instance uses the shared attributes, so their visibility is set before
    ''' they are first assigned.
    ''' </summary>
    Shared Sub New()
        INVIS_ATTRS.Visible = False
        VIS_ATTRS.Visible = True
    End Sub


    ' Whether or not to show raw response values as data labels on the charts (default = true)
    Private _showRawValues As Boolean = True
    <System.ComponentModel.Category("Appearance")>
    Public Property ShowRawValues() As Boolean
        Get
            Return _showRawValues
        End Get
        Set(value As Boolean)
            ' Skips the rebuild when the value is unchanged, since RebuildChart clears and redraws
            ' all three charts.
            If (value = _showRawValues) Then
                Return
            End If
            _showRawValues = value
            RebuildChart()
        End Set
    End Property


    ''' <summary>
    ''' Format passed to Double.ToString for every raw-value label; changing it rebuilds the charts
    ''' so existing labels pick it up.
    ''' </summary>
    Private _rawValueFormat As String = "0.000###"
    <System.ComponentModel.Category("Appearance")>
    Public Property RawValueFormat() As String
        Get
            Return _rawValueFormat
        End Get
        Set(value As String)
            If (value = _rawValueFormat) Then
                Return
            End If
            _rawValueFormat = value
            RebuildChart()
        End Set
    End Property


    ''' <summary>
    ''' Every routine here reads only myRespFuncs.FirstOrDefault(), so any further functions would
    ''' be ignored.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsMultipleResponseFunctions() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Maps each chart to a key built from series and point index, and the formatted raw value. This is filled only while
    ''' raw values are shown.
    ''' </summary>
    Private ReadOnly _ptLabels As Dictionary(Of Chart, Dictionary(Of Integer, String)) = New Dictionary(Of Chart, Dictionary(Of Integer, String))(2)

    Public Overrides Sub RebuildChart()

        If (Not Me.Redraw(True)) Then
            Return
        End If

        chrtCumResps.Data.Clear()
        ' Zeroing Points and Series makes the plot routines start at index 0; PlotSingleValueData
        ' takes Data.Points as its next index, so its point lands at 0.
        chrtCumResps.Data.Points = 0
        chrtCumResps.Data.Series = 0
        chrtCumResps.LegendBox.Visible = False

        chrtPerResps.Data.Clear()
        chrtPerResps.Data.Points = 0
        chrtPerResps.Data.Series = 0
        chrtPerResps.LegendBox.Visible = False

        chrtSingValResps.Data.Clear()
        chrtSingValResps.Data.Points = 0
        chrtSingValResps.Data.Series = 0
        chrtSingValResps.LegendBox.Visible = False

        ' Cleared on every rebuild so labels from earlier data never survive; it stays empty while
        ' raw values are off.
        _ptLabels.Clear()

        ResetTitles()

        Dim respFunc As ResponseFunction = myRespFuncs.FirstOrDefault()

        ' With no function or no response set, the charts stay empty but keep the titles just
        ' reset.
        If (respFunc Is Nothing OrElse Nothing Is _currRespSet) Then
            Return
        End If

        Dim rData As ResponseFunction.EvaluationResponseData = respFunc.GetEvaluationResponseData()

        ' Dictionaries are created only under this flag, and the plot routines write to
        ' _ptLabels(chart) only under the same flag, so the lookups there always find a key.
        If (_showRawValues) Then
            _ptLabels.Add(chrtCumResps, New Dictionary(Of Integer, String)(rData.Cumulative.Count))
            _ptLabels.Add(chrtPerResps, New Dictionary(Of Integer, String)(rData.Period.Count))
            _ptLabels.Add(chrtSingValResps, New Dictionary(Of Integer, String)(1))
        End If

        chrtCumResps.AxisY.Notify = _showRawValues
        chrtPerResps.AxisY.Notify = _showRawValues
        chrtSingValResps.AxisY.Notify = _showRawValues

        PlotCumulativeData(rData.Cumulative)
        PlotPeriodData(rData.Period)
        PlotSingleValueData(rData.SingleValue)

        ' Make the LegendBox's items invisible after the call to PlotData()...otherwise Chart-FX 
        ' removes its underlying LegendItemAttributes from the LegendBox and throws exceptions
        ' later on because of the missing attributes.
        chrtCumResps.LegendBox.ItemAttributes(chrtCumResps.Series) = INVIS_ATTRS
        chrtPerResps.LegendBox.ItemAttributes(chrtPerResps.Series) = INVIS_ATTRS
        chrtSingValResps.LegendBox.ItemAttributes(chrtSingValResps.Series) = INVIS_ATTRS

        ' Disable certain commands by default.
        chrtCumResps.Commands(CommandId.ShowSeriesAttributesFormPatterns).Enabled = False
        chrtCumResps.Commands(CommandId.ShowSeriesAttributesFormCustomColors).Enabled = False
        chrtPerResps.Commands(CommandId.ShowSeriesAttributesFormPatterns).Enabled = False
        chrtPerResps.Commands(CommandId.ShowSeriesAttributesFormCustomColors).Enabled = False
        chrtSingValResps.Commands(CommandId.ShowSeriesAttributesFormPatterns).Enabled = False
        chrtSingValResps.Commands(CommandId.ShowSeriesAttributesFormCustomColors).Enabled = False

    End Sub

    Protected Overrides Sub ResetTitles()

        ' Default title, used alone when there is no response function; otherwise it gets a prefix
        ' built from the function by TypeNameUpper.
        Dim axisTitle As String = "Margins of Feasibility"

        Dim respFunc As ResponseFunction = myRespFuncs.FirstOrDefault()

        If (Not respFunc Is Nothing) Then
            axisTitle = Common.Entities.UtilFuncs.TypeNameUpper(respFunc, "{0} ""{1}""") & " " & axisTitle
        End If

        cspCumulative.Text = axisTitle & ": Cumulative Responses"
        cspPerPeriod.Text = axisTitle & ": Per-Period Responses"
        cspSingleValue.Text = axisTitle & ": Single Value Response"

    End Sub

    Private Sub PlotCumulativeData(rData As IReadOnlyDateRangeMap(Of ResponseData))

        Dim respFunc As ResponseFunction = myRespFuncs.FirstOrDefault()
        ' respFunc is not Nothing here because RebuildChart returns early otherwise; the response
        ' is looked up before the Use check.
        Dim respValues As Response = _currRespSet.Response(respFunc)

        If (respFunc.UseCumulativeResponses) Then
            PlotData(chrtCumResps, rData, respValues.CumulativeValues)
        End If

    End Sub

    Private Sub PlotPeriodData(rData As IReadOnlyDateRangeMap(Of ResponseData))

        Dim respFunc As ResponseFunction = myRespFuncs.FirstOrDefault()
        Dim respValues As Response = _currRespSet.Response(respFunc)

        If (respFunc.UsePeriodResponses) Then
            PlotData(chrtPerResps, rData, respValues.PeriodValues)
        End If

    End Sub

    Private Sub PlotSingleValueData(rData As ResponseData)
        Dim respFunc As ResponseFunction = myRespFuncs.FirstOrDefault()

        ' Leaves the chart empty, with its legend hidden, when single-value responses are off or
        ' no data exists.
        If (Not respFunc.UseSingleValueResponse OrElse rData Is Nothing) Then
            Return
        End If

        Dim respValues As Response = _currRespSet.Response(respFunc)

        chrtSingValResps.LegendBox.Visible = True
        chrtSingValResps.AxisX.LabelsFormat.Format = AxisFormat.None
        ' Data.Points was reset to 0 by RebuildChart, so this is the only point and sits at x = 0.
        Dim nextIndex As Integer = chrtSingValResps.Data.Points
        chrtSingValResps.Data.Points += 1
        Dim xData As IDataArray = chrtSingValResps.Data.X
        Dim yData As IDataArray = chrtSingValResps.Data.Y
        Dim respValue As Double = respValues.SingularValue
        Dim degOfSatis As Double = respFunc.DegreeOfSatisfaction(respValue, rData, False)

        xData(0, nextIndex) = 0.0
        yData(0, nextIndex) = degOfSatis
        If (_showRawValues) Then
            ' gets a new data label on the chart...
            _ptLabels(chrtSingValResps).Add(nextIndex, respValue.ToString(_rawValueFormat))
        End If

        ' The y range always covers 0 to 1: a satisfaction of 1.3 zooms to 0..1.3, and -0.2 zooms
        ' to -0.2..1.
        Common.ChartFX.UtilFuncs.AutoZoom(Math.Min(0.0, degOfSatis), Math.Max(1.0, degOfSatis), chrtSingValResps.AxisY, True, 0, True, 1000.0)
    End Sub


    Private Sub PlotData(chart As Chart, rData As IReadOnlyDateRangeMap(Of ResponseData),
                                             values As IReadOnlyDateRangeMap(Of Double))

        ' With either map empty, nothing is drawn and the legend stays hidden from the reset in
        ' RebuildChart.
        If (rData.Count = 0 OrElse values.Count = 0) Then
            Return
        End If

        Dim respFunc As ResponseFunction = myRespFuncs.FirstOrDefault()

        chart.AxisX.LabelsFormat.Format = AxisFormat.Date

        ' Set the min and max dates (X Axis) from the response function's timeframe.
        With respFunc.TimeframeProvider

            Dim minDate As DateTime = .StartDate
            Dim maxDate As DateTime = .EndDate

            ' the min and max values should be set at the same time so Chart-FX will clearly set the min/max
            With chart.AxisX
                .Min = minDate.ToOADate
                .Max = maxDate.ToOADate
            End With

        End With

        chart.LegendBox.Visible = True

        chart.Data.Series = 1

        Dim nextPt As Integer = 0
        Dim xData As IDataArray = chart.Data.X
        Dim yData As IDataArray = chart.Data.Y
        Dim nextSeries As Integer = 0
        Dim series As SeriesAttributes = chart.Series(0)
        Dim prevRange As DateRange = Nothing
        ' Starting at 0 and 1 keeps the 0..1 band in view whatever the data holds.
        Dim minVal As Double = 0.0, maxVal As Double = 1.0

        ' Each returned range is used below to index both values and rData, so it must resolve in
        ' both maps.
        Dim rangeValues As SortedIndexSet(Of DateRange) = DateRangeMap(Of Double).BreakIntoRanges(values, rData)

        ' Points is a per-series slot count fixed here for the whole plot; the label key depends
        ' on it. Example: 3 ranges give 6 slots, so series 1, point 2 maps to key 1*6+2 = 8.
        chart.Data.Points = rangeValues.Count * 2

        For Each range As DateRange In rangeValues

            Dim respValue As Double = values(range)
            Dim data As ResponseData = rData(range)
            Dim degOfSatis As Double = respFunc.DegreeOfSatisfaction(respValue, data, False)
            Dim minDate As DateTime = range.Lower
            Dim maxDate As DateTime = range.Upper

            ' A gap between consecutive ranges starts a new series so the line is not drawn across
            ' the gap; point numbering restarts at 0 in it.
            If (Nothing IsNot prevRange AndAlso Not range.IsAdjacent(prevRange)) Then

                chart.Data.Series += 1
                nextSeries = chart.Data.Series - 1
                Dim newSeries As SeriesAttributes = chart.Series(nextSeries)
                ' keep the series color and markers consistent with the first series in this case
                newSeries.Color = series.Color
                newSeries.MarkerShape = series.MarkerShape
                newSeries.MarkerSize = series.MarkerSize
                nextPt = 0

            End If

            If (_showRawValues) Then
                ' Remember the display string of the raw value for the current data point.
                ' This will get used as a data label for the bar/segment.
                _ptLabels(chart).Add(nextSeries * chart.Data.Points + nextPt, respValue.ToString(_rawValueFormat))
            End If

            ' Left-most data point.
            xData(nextSeries, nextPt) = minDate.ToOADate
            yData(nextSeries, nextPt) = degOfSatis
            nextPt += 1

            ' Right-most data point.
            xData(nextSeries, nextPt) = maxDate.ToOADate
            yData(nextSeries, nextPt) = degOfSatis

            nextPt += 1
            prevRange = range

            minVal = Math.Min(minVal, degOfSatis)
            maxVal = Math.Max(maxVal, degOfSatis)

        Next

        ' Zooms the y axis to the span gathered over all segments, as the single-value chart does.
        Common.ChartFX.UtilFuncs.AutoZoom(minVal, maxVal, chart.AxisY, True, 0, True, 1000.0)

    End Sub


    ''' <summary>
    ''' Supplies the stored raw-value text for a point on any of the three charts.
    ''' </summary>
    Private Sub chrtResps_GetPointLabel(sender As Object, e As PointLabelEventArgs) Handles chrtSingValResps.GetPointLabel, chrtCumResps.GetPointLabel, chrtPerResps.GetPointLabel

        If (Not _showRawValues) Then
            Return
        End If

        Dim labels As Dictionary(Of Integer, String) = Nothing

        ' A chart with no dictionary keeps its default label text.
        If (Not _ptLabels.TryGetValue(CType(sender, Chart), labels)) Then
            Return
        End If

        ' Blanks the default text first so points without a stored label show nothing.
        e.Text = String.Empty

        Dim label As String = Nothing

        ' Rebuilds the key from the chart's current Data.Points, which matches the key stored
        ' during plotting as long as no rebuild changed the count.
        If (labels.TryGetValue(e.Series * CType(sender, Chart).Data.Points + e.Point, label)) Then
            e.Text = label
        End If

    End Sub

End Class
