' Draws raw response values for one or more response functions in three charts: cumulative,
' per-period and single-value. RebuildChart clears and refills each chart. When exactly one
' function is shown it also adds objective and limit lines, with separate lower and upper limits
' for SEEK_VALUE functions. Value series carry their ResponseFunction in Tag. The point styles
' registered in the constructor raise Select events that pass through SelectPointStyle, which
' looks up that function's response data for the point's time range and colors the point
' super-optimal, feasible or infeasible. myRespFuncs and _currRespSet are state shared by every
' plotting method and by the select handler.
Imports C1.Win.C1Chart

Imports Common.Collections
Imports Common.Entities
Imports Common.Util

''' <summary>
''' Overrides RebuildChart, ResetTitles and SupportsMultipleResponseFunctions of the inherited view,
''' and reuses its response function list and current response set.
''' </summary>
Public Class ucResponseRawPlot
  Inherits ucResponseViewPlot

  ''' <summary>
  ''' Registers three custom point styles per chart, in the order infeasible, feasible,
  ''' super-optimal, and wires each one to its own chart's Select handler. That handler assigns the
  ''' final color, so the SymbolStyle colors set here are only starting values.
  ''' </summary>
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add necessary point selection events
    Dim seriesListCum As PointStylesCollection = chrtCumRespsC1.ChartGroups(0).ChartData.PointStylesList
    Dim seriesListPer As PointStylesCollection = chrtPerRespsC1.ChartGroups(0).ChartData.PointStylesList
    Dim seriesListSV As PointStylesCollection = chrtSingValC1.ChartGroups(0).ChartData.PointStylesList

    'Setup InFeasible series style
    Dim seriesStyleCum As PointStyle = New PointStyle
    seriesStyleCum.SymbolStyle.Color = INFEAS_COLOR
    ' Custom selection makes the chart raise Select, point by point, to decide whether this style
    ' applies.
    seriesStyleCum.Selection = PointStyleSelectionEnum.Custom
    seriesListCum.Add(seriesStyleCum)
    AddHandler seriesStyleCum.Select, AddressOf Me.cumPointStyle_Select

    Dim seriesStylePer As PointStyle = New PointStyle
    seriesStylePer.SymbolStyle.Color = INFEAS_COLOR
    seriesStylePer.Selection = PointStyleSelectionEnum.Custom
    seriesListPer.Add(seriesStylePer)
    AddHandler seriesStylePer.Select, AddressOf Me.perPointStyle_Select

    Dim seriesStyleSV As PointStyle = New PointStyle
    seriesStyleSV.SymbolStyle.Color = INFEAS_COLOR
    seriesStyleSV.Selection = PointStyleSelectionEnum.Custom
    seriesListSV.Add(seriesStyleSV)
    AddHandler seriesStyleSV.Select, AddressOf Me.svPointStyle_Select

    'Setup Feasible series style
    Dim seriesStyleCumFeas As PointStyle = New PointStyle
    seriesStyleCumFeas.SymbolStyle.Color = FEAS_COLOR
    seriesStyleCumFeas.Selection = PointStyleSelectionEnum.Custom
    seriesListCum.Add(seriesStyleCumFeas)
    AddHandler seriesStyleCumFeas.Select, AddressOf Me.cumPointStyle_Select

    Dim seriesStylePerFeas As PointStyle = New PointStyle
    seriesStylePerFeas.SymbolStyle.Color = FEAS_COLOR
    seriesStylePerFeas.Selection = PointStyleSelectionEnum.Custom
    seriesListPer.Add(seriesStylePerFeas)
    AddHandler seriesStylePerFeas.Select, AddressOf Me.perPointStyle_Select

    Dim seriesStyleSVFeas As PointStyle = New PointStyle
    seriesStyleSVFeas.SymbolStyle.Color = FEAS_COLOR
    seriesStyleSVFeas.Selection = PointStyleSelectionEnum.Custom
    seriesListSV.Add(seriesStyleSVFeas)
    AddHandler seriesStyleSVFeas.Select, AddressOf Me.svPointStyle_Select

    'Setup good series style
    Dim seriesStyleCumSupOpt As PointStyle = New PointStyle
    seriesStyleCumSupOpt.SymbolStyle.Color = SUP_OPT_COLOR
    seriesStyleCumSupOpt.Selection = PointStyleSelectionEnum.Custom
    seriesListCum.Add(seriesStyleCumSupOpt)
    AddHandler seriesStyleCumSupOpt.Select, AddressOf Me.cumPointStyle_Select

    Dim seriesStylePerSupOpt As PointStyle = New PointStyle
    seriesStylePerSupOpt.SymbolStyle.Color = SUP_OPT_COLOR
    seriesStylePerSupOpt.Selection = PointStyleSelectionEnum.Custom
    seriesListPer.Add(seriesStylePerSupOpt)
    AddHandler seriesStylePerSupOpt.Select, AddressOf Me.perPointStyle_Select

    Dim seriesStyleSVSupOpt As PointStyle = New PointStyle
    seriesStyleSVSupOpt.SymbolStyle.Color = SUP_OPT_COLOR
    seriesStyleSVSupOpt.Selection = PointStyleSelectionEnum.Custom
    seriesListSV.Add(seriesStyleSVSupOpt)
    AddHandler seriesStyleSVSupOpt.Select, AddressOf Me.svPointStyle_Select

  End Sub

  ''' <summary>
  ''' The default shows three to six decimals, e.g. 1.5 gives "1.500" and 1.23456789 gives
  ''' "1.234568".
  ''' </summary>
  Private _valueFormat As String = "0.000###"
  <System.ComponentModel.Category("Appearance")>
  Public Property ValueFormat() As String
    Get
      Return _valueFormat
    End Get
    Set(ByVal value As String)
      ' An equal value returns early, so assigning the same format does not trigger a full
      ' RebuildChart.
      If value = _valueFormat Then Exit Property
      _valueFormat = value
      RebuildChart()
    End Set
  End Property

  ''' <summary>
  ''' FromArgb takes alpha first, so all three colors are partly transparent, with alpha 150, 200
  ''' and 100 out of 255.
  ''' </summary>
  Private Shared ReadOnly FEAS_COLOR As Color = Color.FromArgb(150, 0, 255, 0)
  Private Shared ReadOnly INFEAS_COLOR As Color = Color.FromArgb(200, 255, 0, 0)
  Private Shared ReadOnly SUP_OPT_COLOR As Color = Color.FromArgb(100, 0, 0, 255)

  ''' <summary>
  ''' Super-optimal is tested before feasibility, so a value that is both is drawn blue. A value
  ''' that is neither is drawn red.
  ''' </summary>
  Private Shared ReadOnly Property PointColor(respFunc As ResponseFunction, respData As ResponseData, val As Double) As Color
    Get
      If respFunc.IsSuperOptimal(val, respData) Then
        Return SUP_OPT_COLOR
      Else
        Return If(respFunc.IsFeasible(val, respData, False), FEAS_COLOR, INFEAS_COLOR)
      End If
    End Get
  End Property

  ''' <summary>
  ''' Read-only and true, so whether objective and limit lines appear depends only on exactly one
  ''' function being shown.
  ''' </summary>
  Private ReadOnly _showLimObj As Boolean = True

  ''' <summary>
  ''' Each of the three charts is cleared and refilled from scratch. If Redraw(True) returns False,
  ''' the method stops before any chart is touched.
  ''' </summary>
  Public Overrides Sub RebuildChart()

    ' make sure chart setup
    If Not Me.Redraw(True) Then Exit Sub

    ' cumulative response chart
    PlotChartData(chrtCumRespsC1, ResponseFunction.ResponseTypeEnum.Cumulative)

    ' per-period response chart
    PlotChartData(chrtPerRespsC1, ResponseFunction.ResponseTypeEnum.PerPeriod)

    ' single value response
    PlotSingleValueChartData()

  End Sub

  ''' <summary>
  ''' Fills one time-series chart. Series order is objective (index 0), limit or lower limit (1),
  ''' upper limit (2, SEEK_VALUE only), then one value series per function that has responses of
  ''' respType. Without the objective block, value series start at index 0.
  ''' </summary>
  Private Sub PlotChartData(ByVal chart As C1Chart, respType As ResponseFunction.ResponseTypeEnum)

    ' Get the common data
    Dim seriesList As ChartDataSeriesCollection = chart.ChartGroups.Group0.ChartData.SeriesList
    seriesList.Clear()
    ' An empty function list leaves the chart with no series at all.
    If myRespFuncs.Count = 0 Then Exit Sub

    Dim hasResponses As Boolean = False
    For Each respFunc As ResponseFunction In myRespFuncs
      If HasResponseValues(respFunc, respType) Then
        hasResponses = True
        Exit For
      End If
    Next
    ' Stops when no function has values of this type, e.g. every function has
    ' UseCumulativeResponses False while the cumulative chart is drawn.
    If Not hasResponses Then Exit Sub

    Dim singleRespFunctionAndResponse As Boolean = (myRespFuncs.Count = 1)
    ' The first function supplies the time axis and the limit data even when several functions are
    ' shown.
    Dim respFunction As ResponseFunction = myRespFuncs(0)
    Dim showLimObj As Boolean = _showLimObj AndAlso singleRespFunctionAndResponse
    ' Example: one function with ImprovementType SEEK_VALUE gives objective, lower and upper limit
    ' lines. One function of another type gives objective and a single Limit line. Two functions
    ' give neither.
    Dim needBothLimits As Boolean = singleRespFunctionAndResponse AndAlso showLimObj AndAlso respFunction.ImprovementType = ImprovementType.SEEK_VALUE
    ManageLimitSeriesVisibility(chart, needBothLimits)

    ' Time ranges in sorted order; index t is also the point index in every series of this chart.
    Dim timeRanges As IReadOnlySortedIndexSet(Of DateRange) = respFunction.TimeframeProvider.EnumerateTimeframeRanges()

    Dim respDataMap As IReadOnlyDateRangeMap(Of ResponseData) = GetResponseData(respFunction, respType)

    ' First, the objective series
    If showLimObj Then


      Dim objectiveSeries As ChartDataSeries = seriesList.AddNewSeries()
      objectiveSeries.Label = "Objective"
      objectiveSeries.SymbolStyle.Shape = SymbolShapeEnum.None
      objectiveSeries.LineStyle.Pattern = LinePatternEnum.Solid
      objectiveSeries.LineStyle.Color = FEAS_COLOR
      objectiveSeries.LineStyle.Thickness = 2
      objectiveSeries.PointData.Length = timeRanges.Count

      Dim limitSeries1 As ChartDataSeries = seriesList.AddNewSeries()
      limitSeries1.SymbolStyle.Shape = SymbolShapeEnum.None
      limitSeries1.LineStyle.Pattern = LinePatternEnum.Solid
      limitSeries1.LineStyle.Color = INFEAS_COLOR
      limitSeries1.LineStyle.Thickness = 2
      limitSeries1.PointData.Length = timeRanges.Count

      Dim limitSeries2 As ChartDataSeries = Nothing
      If needBothLimits Then

        limitSeries1.Label = "Lower Limit"
        
        limitSeries2 = seriesList.AddNewSeries()
        limitSeries2.Label = "Upper Limit"
        limitSeries2.SymbolStyle.Shape = SymbolShapeEnum.None
        limitSeries2.LineStyle.Pattern = LinePatternEnum.Solid
        limitSeries2.LineStyle.Color = INFEAS_COLOR
        limitSeries2.LineStyle.Thickness = 2
        limitSeries2.PointData.Length = timeRanges.Count

      Else
        limitSeries1.Label = "Limit"
      End If

      ' Set up data arrays
      Dim objectiveXDataArray As ChartDataArray = objectiveSeries.X
      Dim objectiveYDataArray As ChartDataArray = objectiveSeries.Y

      Dim lim1XDataArray As ChartDataArray = limitSeries1.X
      Dim lim1YDataArray As ChartDataArray = limitSeries1.Y

      Dim lim2XDataArray As ChartDataArray = If(needBothLimits, limitSeries2.X, Nothing)
      Dim lim2YDataArray As ChartDataArray = If(needBothLimits, limitSeries2.Y, Nothing)

      ' Populate the data
      For t As Integer = 0 To timeRanges.Count - 1
        Dim dtRange As DateRange = timeRanges(t)
        ' Lookup is by DateRange, so respDataMap must hold an entry for every range the provider
        ' enumerates.
        Dim respData As ResponseData = respDataMap(dtRange)

        ' Each point is plotted at the start of its range.
        objectiveXDataArray(t) = dtRange.Lower
        objectiveYDataArray(t) = respData.Objective

        lim1XDataArray(t) = dtRange.Lower
        ' A single-limit function uses the stored Limit. SEEK_VALUE asks the function for a lower
        ' bound computed from the same data.
        lim1YDataArray(t) = If(needBothLimits, respFunction.LowerLimit(respData), respData.Limit)

        If needBothLimits Then

          lim2XDataArray(t) = dtRange.Lower
          lim2YDataArray(t) = If(needBothLimits, respFunction.UpperLimit(respData), 0)

        End If
      Next

    End If

    ' Then we create series for each response function - these will be where the style is modified to
    '  denote feasility
    Dim addedSeries As New List(Of ChartDataSeries)(myRespFuncs.Count)
    For Each respFunc As ResponseFunction In myRespFuncs

      ' Functions without this response type get no series, so series indexes do not line up with
      ' positions in myRespFuncs.
      If Not HasResponseValues(respFunc, respType) Then Continue For

      Dim series As ChartDataSeries = seriesList.AddNewSeries()
      series.Label = respFunc.StringID & ": Value"
      series.SymbolStyle.Shape = SymbolShapeEnum.Diamond
      series.LineStyle.Pattern = LinePatternEnum.Solid
      series.LineStyle.Color = Color.Blue
      series.LineStyle.Thickness = 2
      series.PointData.Length = timeRanges.Count

      ' SelectPointStyle uses this Tag to tell value series from the objective and limit lines,
      ' which have no Tag and are skipped there.
      series.Tag = respFunc
      addedSeries.Add(series)

      ' Set up data arrays
      Dim xDataArray As ChartDataArray = series.X
      Dim yDataArray As ChartDataArray = series.Y

      ' Populate the data
      Dim resp As Response = _currRespSet.Response(respFunc)
      ' Values are looked up with the first function's time ranges, so each function's value map
      ' is read at those same ranges.
      Dim respVals As IReadOnlyDateRangeMap(Of Double) = GetResponseValues(resp, respFunc, respType)

      For t As Integer = 0 To timeRanges.Count - 1
        xDataArray(t) = timeRanges(t).Lower

        Dim val As Double = respVals(timeRanges(t))
        yDataArray(t) = val

      Next

    Next

  End Sub

  ''' <summary>
  ''' Uses the same series layout as PlotChartData, but every series holds one point at the
  ''' timeframe's EndDate. Objective and limits come from the function's single-value properties
  ''' instead of per-range data.
  ''' </summary>
  Private Sub PlotSingleValueChartData()

    Dim seriesList As ChartDataSeriesCollection = chrtSingValC1.ChartGroups.Group0.ChartData.SeriesList
    seriesList.Clear()
    If myRespFuncs.Count = 0 Then Exit Sub

    Dim hasResponses As Boolean = False
    For Each respFunc As ResponseFunction In myRespFuncs
      ' Same test as HasResponseValues gives for the SingleValue type.
      If respFunc.UseSingleValueResponse Then
        hasResponses = True
        Exit For
      End If
    Next
    If Not hasResponses Then Exit Sub

    Dim singleRespFunctionAndResponse As Boolean = (myRespFuncs.Count = 1)
    Dim respFunction As ResponseFunction = myRespFuncs(0)
    Dim showLimObj As Boolean = _showLimObj AndAlso singleRespFunctionAndResponse
    Dim needBothLimits As Boolean = singleRespFunctionAndResponse AndAlso showLimObj AndAlso respFunction.ImprovementType = ImprovementType.SEEK_VALUE
    ManageLimitSeriesVisibility(chrtSingValC1, needBothLimits)

    ' First, the objective series
    If showLimObj Then

      Dim objectiveSeries As ChartDataSeries = seriesList.AddNewSeries()
      objectiveSeries.Label = "Objective"
      objectiveSeries.SymbolStyle.Shape = SymbolShapeEnum.Circle
      objectiveSeries.SymbolStyle.Color = FEAS_COLOR
      objectiveSeries.SymbolStyle.Size = 10
      objectiveSeries.LineStyle.Pattern = LinePatternEnum.Solid
      objectiveSeries.LineStyle.Color = FEAS_COLOR
      objectiveSeries.LineStyle.Thickness = 2
      objectiveSeries.PointData.Length = 1

      Dim limitSeries1 As ChartDataSeries = seriesList.AddNewSeries()
      limitSeries1.SymbolStyle.Shape = SymbolShapeEnum.Circle
      limitSeries1.SymbolStyle.Color = INFEAS_COLOR
      limitSeries1.SymbolStyle.Size = 10
      limitSeries1.LineStyle.Pattern = LinePatternEnum.Solid
      limitSeries1.LineStyle.Color = INFEAS_COLOR
      limitSeries1.LineStyle.Thickness = 2
      limitSeries1.PointData.Length = 1

      Dim limitSeries2 As ChartDataSeries = Nothing
      If needBothLimits Then

        limitSeries1.Label = "Lower Limit"

        limitSeries2 = seriesList.AddNewSeries()
        limitSeries2.Label = "Upper Limit"
        limitSeries2.SymbolStyle.Shape = SymbolShapeEnum.Circle
        limitSeries2.SymbolStyle.Color = INFEAS_COLOR
        limitSeries2.SymbolStyle.Size = 10
        limitSeries2.LineStyle.Pattern = LinePatternEnum.Solid
        limitSeries2.LineStyle.Color = INFEAS_COLOR
        limitSeries2.LineStyle.Thickness = 2
        limitSeries2.PointData.Length = 1

      Else
        limitSeries1.Label = "Limit"
      End If

      ' Set up data arrays
      Dim objectiveXDataArray As ChartDataArray = objectiveSeries.X
      Dim objectiveYDataArray As ChartDataArray = objectiveSeries.Y

      Dim lim1XDataArray As ChartDataArray = limitSeries1.X
      Dim lim1YDataArray As ChartDataArray = limitSeries1.Y

      Dim lim2XDataArray As ChartDataArray = If(needBothLimits, limitSeries2.X, Nothing)
      Dim lim2YDataArray As ChartDataArray = If(needBothLimits, limitSeries2.Y, Nothing)

      ' Populate the data
      Dim currTime As DateTime = respFunction.TimeframeProvider.EndDate
      Dim respData As ResponseData = respFunction.SingleValueResponseData

      objectiveXDataArray(0) = currTime
      objectiveYDataArray(0) = respFunction.SingleValueObjective

      lim1XDataArray(0) = currTime
      ' As in the time-series chart, SEEK_VALUE computes a lower bound, while other types plot
      ' SingleValueLimit directly.
      lim1YDataArray(0) = If(needBothLimits, respFunction.LowerLimit(respData), respFunction.SingleValueLimit)

      If needBothLimits Then

        lim2XDataArray(0) = currTime
        lim2YDataArray(0) = If(needBothLimits, respFunction.UpperLimit(respData), 0)

      End If

    End If

    ' Then we create series for each response function - these will be where the style is modified to
    '  denote feasility
    Dim addedSeries As New List(Of ChartDataSeries)(myRespFuncs.Count)
    For Each respFunc As ResponseFunction In myRespFuncs

      If Not respFunc.UseSingleValueResponse Then Continue For

      Dim series As ChartDataSeries = seriesList.AddNewSeries()
      series.Label = respFunc.StringID & ": Value"
      series.SymbolStyle.Shape = SymbolShapeEnum.Diamond
      series.LineStyle.Pattern = LinePatternEnum.Solid
      series.LineStyle.Color = Color.Blue
      series.LineStyle.Thickness = 2
      series.PointData.Length = 1

      series.Tag = respFunc
      addedSeries.Add(series)

      ' Set up data arrays
      Dim xDataArray As ChartDataArray = series.X
      Dim yDataArray As ChartDataArray = series.Y

      ' Populate the data
      Dim resp As Response = _currRespSet.Response(respFunc)
      ' Builds a one-entry map holding resp.SingularValue, read back below by position rather than
      ' by date range.
      Dim respVals As IReadOnlyDateRangeMap(Of Double) = GetResponseValues(resp, respFunc, ResponseFunction.ResponseTypeEnum.SingleValue)

      xDataArray(0) = respFunc.TimeframeProvider.EndDate
      ' Position 0 is the map's only entry.
      yDataArray(0) = respVals(0).Value


    Next

  End Sub

  ''' <summary>
  ''' Lets the base view hand this plot several response functions at once. Titles, units and the
  ''' limit lines then adapt to how many there are.
  ''' </summary>
  Public Overrides ReadOnly Property SupportsMultipleResponseFunctions As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' With one function, the title is that function formatted by TypeNameUpper with the pattern
  ''' shown, followed by "Raw Values". With several, it is just "Raw Values". The same prefix feeds
  ''' all three panel titles.
  ''' </summary>
  Protected Overrides Sub ResetTitles()

    Dim baseTitle As String = "Raw Values"

    ' Put the name in basetitle so that it shows up in the Three chart titles
    If myRespFuncs.Count = 1 Then
      baseTitle = Common.Entities.UtilFuncs.TypeNameUpper(myRespFuncs(0), "{0} ""{1}""") & " " & baseTitle
    End If

    ' Three titles
    cspCumulative.Text = baseTitle & ": Cumulative Responses"
    cspPerPeriod.Text = baseTitle & ": Per-Period Responses"
    cspSingleValue.Text = baseTitle & ": Single Value Response"

    ' Three Y axis titles
    baseTitle = "Response Value"
    ' Units appear only when all functions agree. For example, "m" and "m" give "Response Value
    ' (m)", while "m" and "ft" give "Response Value".
    Dim units As String = RespFuncUnits()
    If Not String.IsNullOrEmpty(units) Then baseTitle = baseTitle & " (" & units & ")"

    chrtCumRespsC1.ChartArea.AxisY.Text = baseTitle
    chrtPerRespsC1.ChartArea.AxisY.Text = baseTitle
    chrtSingValC1.ChartArea.AxisY.Text = baseTitle

  End Sub

#Region "Helpers"

  ''' <summary>
  ''' Works purely by series label. When both limits are not needed, an "Upper Limit" series is
  ''' hidden and "Lower Limit" is renamed "Limit". Otherwise "Upper Limit" is shown and "Limit" is
  ''' renamed "Lower Limit". Series with other labels are left as they are.
  ''' </summary>
  Private Shared Sub ManageLimitSeriesVisibility(chart As C1Chart, needBothLimits As Boolean)

    If Not needBothLimits Then
      For Each series As ChartDataSeries In chart.ChartGroups.Group0.ChartData.SeriesList
        If series.Label = "Upper Limit" Then series.Display = SeriesDisplayEnum.Hide
        If series.Label = "Lower Limit" Then series.Label = "Limit"
      Next
    Else
      For Each series As ChartDataSeries In chart.ChartGroups.Group0.ChartData.SeriesList
        If series.Label = "Upper Limit" Then series.Display = SeriesDisplayEnum.Show
        If series.Label = "Limit" Then series.Label = "Lower Limit"
      Next
    End If
  End Sub

  ''' <summary>
  ''' Returns the first function's units if every later function has the same string, and empty
  ''' otherwise. An empty function list also gives empty.
  ''' </summary>
  Private Function RespFuncUnits() As String

    If myRespFuncs.Count = 0 Then Return String.Empty

    Dim currUnits As String = myRespFuncs(0).Units

    For i As Integer = 1 To myRespFuncs.Count - 1
      If myRespFuncs(i).Units <> currUnits Then Return String.Empty
    Next

    Return currUnits

  End Function

  ''' <summary>
  ''' Maps a response type to the function's matching Use flag. An unrecognised type counts as
  ''' having no values.
  ''' </summary>
  Private Function HasResponseValues(respFunc As ResponseFunction, respType As ResponseFunction.ResponseTypeEnum) As Boolean
    Select Case respType
      Case ResponseFunction.ResponseTypeEnum.Cumulative
        Return respFunc.UseCumulativeResponses
      Case ResponseFunction.ResponseTypeEnum.PerPeriod
        Return respFunc.UsePeriodResponses
      Case ResponseFunction.ResponseTypeEnum.SingleValue
        Return respFunc.UseSingleValueResponse
      Case Else
        Return False
    End Select
  End Function

  ''' <summary>
  ''' Cumulative and per-period return the stored maps. Single value wraps SingularValue in a new
  ''' one-entry map keyed by the whole timeframe range, so callers can read it like the others.
  ''' Unrecognised types give Nothing.
  ''' </summary>
  Private Function GetResponseValues(resp As Response, respFunc As ResponseFunction, respType As ResponseFunction.ResponseTypeEnum) As IReadOnlyDateRangeMap(Of Double)
    Select Case respType
      Case ResponseFunction.ResponseTypeEnum.Cumulative
        Return resp.CumulativeValues
      Case ResponseFunction.ResponseTypeEnum.PerPeriod
        Return resp.PeriodValues
      Case ResponseFunction.ResponseTypeEnum.SingleValue
        Return New DateRangeMap(Of Double)(1, True) From {{respFunc.TimeframeProvider.DateRange, resp.SingularValue}}
      Case Else
        Return Nothing
    End Select
  End Function

  ''' <summary>
  ''' Mirrors GetResponseValues for ResponseData. The single-value map is keyed by the same
  ''' whole-timeframe DateRange that SelectPointStyle looks up.
  ''' </summary>
  Private Function GetResponseData(respFunc As ResponseFunction, respType As ResponseFunction.ResponseTypeEnum) As IReadOnlyDateRangeMap(Of ResponseData)
    Select Case respType
      Case ResponseFunction.ResponseTypeEnum.Cumulative
        Return respFunc.CumulativeResponseData
      Case ResponseFunction.ResponseTypeEnum.PerPeriod
        Return respFunc.PeriodResponseData
      Case ResponseFunction.ResponseTypeEnum.SingleValue
        Return New DateRangeMap(Of ResponseData)(1, True) From {{respFunc.TimeframeProvider.DateRange, respFunc.SingleValueResponseData}}
      Case Else
        Return Nothing
    End Select
  End Function

#End Region

  ' special select handler to recolor dot when selected
  Private Sub cumPointStyle_Select(sender As Object, e As C1.Win.C1Chart.PointStyleSelectEventArgs)
    ' The three handlers differ only in the chart and response type they pass on.
    SelectPointStyle(sender, e, chrtCumRespsC1, ResponseFunction.ResponseTypeEnum.Cumulative)
  End Sub
  Private Sub perPointStyle_Select(sender As Object, e As C1.Win.C1Chart.PointStyleSelectEventArgs)
    SelectPointStyle(sender, e, chrtPerRespsC1, ResponseFunction.ResponseTypeEnum.PerPeriod)
  End Sub
  Private Sub svPointStyle_Select(sender As Object, e As C1.Win.C1Chart.PointStyleSelectEventArgs)
    SelectPointStyle(sender, e, chrtSingValC1, ResponseFunction.ResponseTypeEnum.SingleValue)
  End Sub
  ''' <summary>
  ''' Runs each time a custom style is tested against a point. It finds the series by e.SeriesIndex,
  ''' takes the function from its Tag, and recomputes the point's color from the plotted Y value and
  ''' the ResponseData for that point's range.
  ''' </summary>
  Private Sub SelectPointStyle(sender As Object, e As C1.Win.C1Chart.PointStyleSelectEventArgs, chrt As C1.Win.C1Chart.C1Chart, respType As ResponseFunction.ResponseTypeEnum)
    Dim point As C1.Win.C1Chart.PointStyle = CType(sender, C1.Win.C1Chart.PointStyle)
    Dim series As ChartDataSeries = chrt.ChartGroups(0).ChartData(e.SeriesIndex)
    Dim respFunc As ResponseFunction = TryCast(series.Tag, ResponseFunction)
    ' Objective and limit series have no ResponseFunction Tag. Leaving e.Selected unset means this
    ' style is not applied to their points.
    If respFunc Is Nothing Then Exit Sub
    Dim resp As Response = _currRespSet.Response(respFunc)
    Dim timeRanges As IReadOnlySortedIndexSet(Of DateRange) = respFunc.TimeframeProvider.EnumerateTimeframeRanges()
    ' Point index t maps to timeRanges(t) because PlotChartData fills X and Y in that same order.
    ' The single value point is keyed by the whole timeframe range instead.
    Dim dtRange As DateRange = If(respType = ResponseFunction.ResponseTypeEnum.SingleValue, respFunc.TimeframeProvider.DateRange, timeRanges(e.PointIndex))
    Dim respDataMap As IReadOnlyDateRangeMap(Of ResponseData) = GetResponseData(respFunc, respType)
    ' Sets the color on the PointStyle that raised the event. For example, a Y the function judges
    ' feasible but not super-optimal turns it green.
    point.SymbolStyle.Color = PointColor(respFunc, respDataMap(dtRange), Convert.ToDouble(series.Y(e.PointIndex)))
    ' Every tagged point is accepted, so the computed color decides how the point looks, whichever
    ' of the three styles raised the event.
    e.Selected = True
  End Sub

End Class
