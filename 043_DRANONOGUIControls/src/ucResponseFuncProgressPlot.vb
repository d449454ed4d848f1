' Plots how one response function's value changes over solver iterations, showing the minimum,
' maximum and mean across each iteration's configurations, plus flat limit and objective lines.
' Setting the response function or date range refreshes the date-range combo and flags the chart
' for redraw, and the two combos change the response type and range afterwards. RefreshChart cuts
' the series back to the three base series, adds limit and objective series to suit the
' improvement type, and then fills points while holding a read lock on the main solver run's data.
' The chained Response properties turn a configuration into a number, with Double.MinValue meaning
' "no value".
Option Strict On
Imports System.ComponentModel
Imports C1.Win.C1Chart
Imports Common
Imports Common.Collections
Imports Common.Util
Imports DRANONO.UI

Partial Public Class ucResponseFuncProgressPlot
    Inherits ucResponseProgressPlot
    ''' <summary>
    ''' Chooses which value of a Response is read: its singular value, or its period or cumulative
    ''' value keyed by the date range's lower bound. The constructor binds comboRespType to these
    ''' values.
    ''' </summary>
    Public Enum ResponseType
        [Single]
        Period
        Cumulative
    End Enum
#Region "Properties"
    Protected WithEvents myRespFunc As ResponseFunction
    ''' <summary>
    ''' Replaced in the constructor by the first value bound to comboRespType.
    ''' </summary>
    Private _respType As ResponseType = ResponseType.Single
    ''' <summary>
    ''' Only Period and Cumulative use this; while it is Nothing those types yield Double.MinValue,
    ''' so no statistic points are plotted.
    ''' </summary>
    Private _dtRng As DateRange
    <Browsable(False)> _
    Public Property ResponseFunction() As ResponseFunction
        Get
            Return myRespFunc
        End Get
        Set(ByVal value As ResponseFunction)
            ' Reference equality check, so assigning the same object does not rebuild the combo or
            ' force a redraw.
            If value Is myRespFunc Then Return
            myRespFunc = value
            ' Keeps the current date range when the new function's timeframe provider still offers
            ' it.
            ReloadDateRangeCombo()
            ResetTitle()
            Me.NeedImmediateRefresh = True
        End Set
    End Property
    <Browsable(False)> _
    Public Property DateRange() As DateRange
        Get
            Return _dtRng
        End Get
        Set(ByVal value As DateRange)
            If value Is _dtRng Then Return
            _dtRng = value
            ' Selects the range in the combo without raising its change handler, so the redraw
            ' comes only from NeedImmediateRefresh.
            ManageDateRangeItem()
            Me.NeedImmediateRefresh = True
        End Set
    End Property
#End Region
#Region "Overrides"
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
    End Sub
    Protected Overrides Sub OnDisposed(ByVal e As EventArgs)
        MyBase.OnDisposed(e)
        ' Dropped after base disposal so the control no longer holds the function.
        myRespFunc = Nothing
    End Sub
    Protected Overrides Sub RefreshChart()
        If Not IsConfigured Then Return
        chrtProgress.ChartArea.AxisY.Text = YLabel
        Dim sers As ChartDataSeriesCollection = chrtProgress.ChartGroups.Group0.ChartData.SeriesList
        ' Keeps the first three series, which the loop below finds by label as Min, Max and Mean,
        ' and removes the limit and objective series added by the previous refresh.
        Do While sers.Count > 3
            sers.RemoveAt(sers.Count - 1)
        Loop
        Dim minSer As ChartDataSeries = Nothing
        Dim maxSer As ChartDataSeries = Nothing
        Dim avgSer As ChartDataSeries = Nothing
        For Each ser As ChartDataSeries In sers
            ser.X.Clear()
            ser.Y.Clear()
            If ser.Label = "Min" Then minSer = ser
            If ser.Label = "Max" Then maxSer = ser
            If ser.Label = "Mean" Then avgSer = ser
        Next
        Dim arrMinX As ChartDataArray = minSer.X
        Dim arrMaxX As ChartDataArray = maxSer.X
        Dim arrAvgX As ChartDataArray = avgSer.X
        Dim arrMinY As ChartDataArray = minSer.Y
        Dim arrMaxY As ChartDataArray = maxSer.Y
        Dim arrAvgY As ChartDataArray = avgSer.Y

        Dim firstIteration As Integer = Me.FirstShownIteration
        Dim lastIteration As Integer = Me.LastShownIteration
        ' -1 means no bound was set, so only an explicit inverted range such as first 10, last 5
        ' stops here.
        If lastIteration > -1 AndAlso lastIteration < firstIteration Then Return

        Dim firstIter As Integer = -1
        Dim lastIter As Integer = -1

        Dim maxValue As Double = Double.MinValue
        Dim minValue As Double = Double.MaxValue

        ' Starts as "a function exists" and is narrowed below to whether the function uses the
        ' chosen response type.
        Dim applicable As Boolean = (myRespFunc IsNot Nothing)
        Dim hasImprovementLimits As Boolean = applicable
        Dim hasHeuristicObjectives As Boolean = applicable

        Dim rd As ResponseData = Nothing
        If Me._respType = ResponseType.Single Then
            If myRespFunc Is Nothing OrElse Not myRespFunc.UseSingleValueResponse Then
                applicable = False
            Else
                rd = myRespFunc.SingleValueResponseData
            End If
        ElseIf Me._respType = ResponseType.Period Then
            If myRespFunc Is Nothing OrElse Not myRespFunc.UsePeriodResponses Then
                applicable = False
            Else
                rd = myRespFunc.PeriodResponseData(_dtRng)
            End If
        ElseIf Me._respType = ResponseType.Cumulative Then
            If myRespFunc Is Nothing OrElse Not myRespFunc.UseCumulativeResponses Then
                applicable = False
            Else
                rd = myRespFunc.CumulativeResponseData(_dtRng)
            End If
        End If
        Dim apImp As ImprovementType = ImprovementType.SEEK_VALUE
        If applicable AndAlso myRespFunc IsNot Nothing AndAlso rd IsNot Nothing Then apImp = myRespFunc.ApparentImprovementType(rd)

        ' Under SEEK_VALUE both limit lines show; otherwise an apparent MINIMIZE shows only the
        ' upper limit and an apparent MAXIMIZE only the lower. AndAlso keeps
        ' myRespFunc.ImprovementType from being read when nothing applies.
        hasImprovementLimits = (applicable AndAlso (myRespFunc.ImprovementType = ImprovementType.SEEK_VALUE OrElse apImp = ImprovementType.MINIMIZE))
        hasHeuristicObjectives = (applicable AndAlso (myRespFunc.ImprovementType = ImprovementType.SEEK_VALUE OrElse apImp = ImprovementType.MAXIMIZE))

        ' These extremes stand when there is no response data.
        Dim lowerLimit As Double = Double.MinValue
        Dim upperLimit As Double = Double.MaxValue
        Dim objective As Double = 0
        If myRespFunc IsNot Nothing AndAlso rd IsNot Nothing Then
            lowerLimit = myRespFunc.LowerLimit(rd)
            upperLimit = myRespFunc.UpperLimit(rd)
            objective = rd.Objective
        End If

        ' Added after the three base series in the order lower, upper, objective, which the
        ' trimming loop above removes again on the next refresh.
        Dim llSer As ChartDataSeries = If(hasHeuristicObjectives, sers.AddNewSeries(), Nothing)
        Dim ulSer As ChartDataSeries = If(hasImprovementLimits, sers.AddNewSeries(), Nothing)
        Dim objSer As ChartDataSeries = If(applicable, sers.AddNewSeries(), Nothing)

        ' A lone limit line is labelled plain "Limit"; when both exist they are told apart as
        ' lower and upper.
        If hasHeuristicObjectives <> hasImprovementLimits Then
            If llSer IsNot Nothing Then llSer.Label = "Limit"
            If ulSer IsNot Nothing Then ulSer.Label = "Limit"
        ElseIf hasHeuristicObjectives Then
            llSer.Label = "Lower Limit"
            ulSer.Label = "Upper Limit"
        End If
        If llSer IsNot Nothing Then
            With llSer.LineStyle
                .Color = Drawing.Color.Red
                .Pattern = LinePatternEnum.Dash
            End With
            With llSer.SymbolStyle
                .Shape = SymbolShapeEnum.Box
                .Size = 2
                .Color = Drawing.Color.Red
            End With
        End If
        If ulSer IsNot Nothing Then
            With ulSer.LineStyle
                .Color = Drawing.Color.Red
                .Pattern = LinePatternEnum.Dash
            End With
            With ulSer.SymbolStyle
                .Shape = SymbolShapeEnum.Box
                .Size = 2
                .Color = Drawing.Color.Red
            End With
        End If
        If objSer IsNot Nothing Then
            objSer.Label = "Objective"
            With objSer.LineStyle
                .Color = Drawing.Color.Lime
                .Pattern = LinePatternEnum.Dash
            End With
            With objSer.SymbolStyle
                .Shape = SymbolShapeEnum.Box
                .Size = 2
                .Color = Drawing.Color.Lime
            End With
        End If

        Dim index As Integer = 0
        Dim info As SolverRunInfo = myViewMgr.MainSolverRunInfo
        ' Returning here leaves the series cleared, so the chart shows no points.
        If info Is Nothing Then Return
        Dim data As IterationDataSet = info.AllData
        ' Held until the Finally block, so the lock is released even if filling the series throws.
        data.LockForReading(-1)
        Try
            ' With no set bound, the first non-empty entry of AllData supplies the first iteration
            ' number, and the backward scan below supplies the last.
            If Me.FirstShownIteration = -1 Then
                For Each iters As Common.Collections.List(Of IterationData) In data.AllData
                    If iters Is Nothing OrElse iters.Count = 0 Then Continue For
                    firstIteration = iters(0).Iteration
                    Exit For
                Next
            End If
            If Me.LastShownIteration = -1 Then
                For i As Integer = data.AllData.Count - 1 To 0 Step -1
                    Dim iters As Common.Collections.List(Of IterationData) = data.AllData(i)
                    If iters Is Nothing OrElse iters.Count = 0 Then Continue For
                    lastIteration = iters(0).Iteration
                    Exit For
                Next
            End If
            For Each ser As ChartDataSeries In sers
                ' Every series, limit lines included, is sized to the iteration span; for example
                ' first 3 and last 7 gives 5 points, and an inverted span gives 0.
                ser.PointData.Length = Math.Max((lastIteration - firstIteration) + 1, 0)
            Next
            For iterNum As Integer = firstIteration To lastIteration
                ' Looked up by iteration number, and iterations with no data or no configurations
                ' add no points.
                Dim iters As Common.Collections.IReadOnlyList(Of IterationData) = data.DataItems(iterNum)
                If iters Is Nothing OrElse iters.Count = 0 Then Continue For
                ' Only the first IterationData of each iteration is plotted.
                Dim iter As IterationData = iters(0)
                If iter.Configurations.Count = 0 Then Continue For

                If firstIter = -1 Then firstIter = iterNum
                lastIter = Math.Max(lastIter, iterNum)

                Dim fromConfig As SOSUpgradeConfiguration = iter.Configurations(0)
                ' The first configuration seeds max, min and the running sum, so the loop starts
                ' at 1; responses 2, 5 and 8 give max 8, min 2 and mean 15 / 3 = 5.
                Dim maxResp As Double = Me.Response(fromConfig, Me._respType, Me._dtRng)
                Dim minResp As Double = maxResp
                Dim avgResp As Double = maxResp
                Dim i As Integer
                For i = 1 To iter.Configurations.Count - 1
                    Dim fromConf As SOSUpgradeConfiguration = iter.Configurations(i)
                    Dim resp As Double = Me.Response(ResponseSetExtractor.ResponseSet(fromConf, Nothing), Me._respType, Me._dtRng)
                    maxResp = Math.Max(maxResp, resp)
                    minResp = Math.Min(minResp, resp)
                    avgResp += resp
                Next
                avgResp /= iter.Configurations.Count
                ' A missing response adds Double.MinValue to the sum, so whenever the minimum is
                ' missing the mean is set to the same marker rather than plotted as a huge
                ' negative.
                If minResp = Double.MinValue Then avgResp = Double.MinValue

                maxValue = Math.Max(0, maxValue)
                minValue = Math.Min(minResp, minValue)
                If hasImprovementLimits Then maxValue = Math.Max(maxValue, upperLimit)
                If hasHeuristicObjectives Then minValue = Math.Min(minValue, lowerLimit)
                If applicable Then
                    maxValue = Math.Max(maxValue, objective)
                    minValue = Math.Min(minValue, objective)
                End If

                Dim iterNo As Integer = iter.Iteration
                Dim dataWritten As Boolean = False
                Dim isLegit As Boolean = True
                ' Each statistic is written only when it is a real value, so a missing one leaves
                ' its slot unset.
                If maxResp > Double.MinValue Then
                    arrMaxX(index) = iterNo
                    arrMaxY(index) = maxResp
                    dataWritten = True
                End If
                If avgResp > Double.MinValue Then
                    arrAvgX(index) = iterNo
                    arrAvgY(index) = avgResp
                    dataWritten = True
                End If
                If minResp > Double.MinValue Then
                    arrMinX(index) = iterNo
                    arrMinY(index) = minResp
                    dataWritten = True
                End If

                ' Limit and objective values are the same at every iteration and share the
                ' statistics' index, so the lines are flat.
                If llSer IsNot Nothing Then
                    llSer.X(index) = iterNo
                    llSer.Y(index) = lowerLimit
                End If
                If ulSer IsNot Nothing Then
                    ulSer.X(index) = iterNo
                    ulSer.Y(index) = upperLimit
                End If
                If objSer IsNot Nothing Then
                    objSer.X(index) = iterNo
                    objSer.Y(index) = objective
                End If
                ' Advances only when at least one statistic point was written.
                If dataWritten Then index += 1
            Next
        Finally
            data.ReleaseReadingLock()
        End Try
    End Sub
    ''' <summary>
    ''' Turns a configuration into its ResponseSet, then defers to the ResponseSet overload below.
    ''' </summary>
    Protected Overridable Overloads Default ReadOnly Property Response(ByVal fromConfig As SOSUpgradeConfiguration, _
                                                               ByVal respType As ucResponseFuncProgressPlot.ResponseType, _
                                                               ByVal dtRng As DateRange) As Double
        Get
            Return Me.Response(ResponseSetExtractor.ResponseSet(fromConfig, Nothing), respType, dtRng)
        End Get
    End Property
    ''' <summary>
    ''' Uses the control's current response type and date range.
    ''' </summary>
    Protected Overridable Overloads Default ReadOnly Property Response(ByVal fromRS As ResponseSet) As Double
        Get
            Return Me.Response(fromRS, Me._respType, Me._dtRng)
        End Get
    End Property
    Protected Overridable Overloads Default ReadOnly Property Response(ByVal fromRespSet As ResponseSet, _
                                                               ByVal respType As ucResponseFuncProgressPlot.ResponseType, _
                                                               ByVal dtRng As DateRange) As Double
        Get
            ' Picks out the Response belonging to the plotted function before reading its value.
            Return Me.Response(fromRespSet.Response(Me.myRespFunc), respType, dtRng)
        End Get
    End Property
    Protected Overridable Overloads Default ReadOnly Property Response(ByVal fromResp As Response, _
                                                               ByVal respType As ucResponseFuncProgressPlot.ResponseType, _
                                                               ByVal dtRng As DateRange) As Double
        Get
            ' Period and cumulative values need a range to key on, so without one the marker for
            ' "no value" comes back at once.
            If respType <> ucResponseFuncProgressPlot.ResponseType.Single AndAlso dtRng Is Nothing Then Return Double.MinValue
            Dim value As Double = Double.MinValue
            Select Case respType
                Case ucResponseFuncProgressPlot.ResponseType.Single
                    ' A Response with no single value falls through to return value, which is
                    ' still Double.MinValue.
                    If fromResp.HasSingleValue Then
                        Return fromResp.SingularValue
                    End If
                Case ucResponseFuncProgressPlot.ResponseType.Period
                    ' Values are keyed by the range's Lower bound; a missing key gives the "no
                    ' value" marker.
                    If Not fromResp.PeriodValues.TryGetValue(dtRng.Lower, value) Then
                        Return Double.MinValue
                    End If
                Case ucResponseFuncProgressPlot.ResponseType.Cumulative
                    If Not fromResp.CumulativeValues.TryGetValue(dtRng.Lower, value) Then
                        Return Double.MinValue
                    End If
            End Select
            Return value
        End Get
    End Property
    ''' <summary>
    ''' Built from the function's type-and-ID string with each word capitalised, or empty when no
    ''' function is set.
    ''' </summary>
    Protected Overrides ReadOnly Property Title() As String
        Get
            If myRespFunc Is Nothing Then
                Return String.Empty
            Else
                Return Common.Util.UtilFuncs.EachWordUpper(myRespFunc.GetTypeAndIDString())
            End If
        End Get
    End Property
    ''' <summary>
    ''' RefreshChart writes this to the Y axis; empty or null units show as "Unitless".
    ''' </summary>
    Protected Overrides ReadOnly Property YLabel() As String
        Get
            If myRespFunc Is Nothing Then
                Return String.Empty
            Else
                Return If(String.IsNullOrEmpty(myRespFunc.Units), "Unitless", myRespFunc.Units)
            End If
        End Get
    End Property
#End Region
#Region "Private Methods"
    ''' <summary>
    ''' With no function the combo is unbound, emptied and disabled. Otherwise it is bound to a new
    ''' list of the timeframe provider's ranges, and the previous range is restored if the list
    ''' contains it.
    ''' </summary>
    Private Sub ReloadDateRangeCombo()
        If myRespFunc Is Nothing Then
            Me.comboDateRange.DataSource = Nothing
            Me.comboDateRange.Items.Clear()
            Me.comboDateRange.Enabled = False
        Else
            Dim tfp As ITimeframeProvider = myRespFunc.TimeframeProvider

            Dim dtRngs As New BindingList(Of DateRange)
            ' Captured before binding, because binding the combo can change its selection and
            ' raise the handler that overwrites _dtRng.
            Dim prevRng As DateRange = _dtRng
            Me.comboDateRange.DataSource = Common.Collections.UtilFuncs.CopyTo(tfp.EnumerateTimeframeRanges(), dtRngs)
            If prevRng IsNot Nothing AndAlso dtRngs.Contains(prevRng) Then _dtRng = prevRng
            ManageDateRangeCombo()
            ' Shows the kept range, or whatever the binding left in _dtRng.
            Me.comboDateRange.SelectedItem = _dtRng
        End If
    End Sub
    Private Sub ManageDateRangeItem()
        ' Detached around the programmatic selection so it does not trigger RefreshChart and
        ' overwrite _dtRng from the combo.
        RemoveHandler Me.comboDateRange.SelectedValueChanged, _
            AddressOf comboDateRange_SelectedValueChanged
        Me.comboDateRange.SelectedItem = _dtRng
        AddHandler Me.comboDateRange.SelectedValueChanged, _
            AddressOf comboDateRange_SelectedValueChanged
    End Sub
    Private Sub ManageDateRangeCombo()
        ' Only Period and Cumulative use a date range, and a single offered range leaves nothing
        ' to choose.
        Me.comboDateRange.Enabled = _respType <> ResponseType.Single AndAlso _
                                    Me.comboDateRange.Items.Count > 1
    End Sub
#End Region
#Region "Control Events"
    Private Sub comboRespType_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles comboRespType.SelectedValueChanged
        ' The combo is bound to ResponseType values, so SelectedValue converts straight back.
        Dim respType As ResponseType = CType(Me.comboRespType.SelectedValue, ResponseType)
        If respType <> Me._respType Then
            Me._respType = respType
            ' Redraws only on a real change, but the date-range combo's enabled state is updated
            ' either way.
            RefreshContents()
        End If
        Me.ManageDateRangeCombo()
    End Sub
    Private Sub comboDateRange_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
    Handles comboDateRange.SelectedValueChanged
        Dim dtRng As DateRange = CType(Me.comboDateRange.SelectedValue, DateRange)
        ' The Nothing check comes first so the first selection is always taken and never compared
        ' against Nothing.
        If Me._dtRng Is Nothing OrElse dtRng <> Me._dtRng Then
            Me._dtRng = dtRng
            ' A range change redraws the chart directly instead of calling RefreshContents.
            RefreshChart()
        End If
    End Sub
#End Region
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.comboRespType.DataSource = [Enum].GetValues(GetType(ResponseType))
        ' Binding the enum leaves its first value, Single, selected, and that becomes the starting
        ' type.
        Me._respType = CType(Me.comboRespType.SelectedValue, ResponseType)
        If Me.myRespFunc IsNot Nothing Then
            If Me.myRespFunc.UseSingleValueResponse Then
                Me.comboRespType.SelectedItem = ResponseType.Single
            ElseIf Me.myRespFunc.UsePeriodResponses Then
                Me.comboRespType.SelectedItem = ResponseType.Period
            ElseIf Me.myRespFunc.UseCumulativeResponses Then
                Me.comboRespType.SelectedItem = ResponseType.Cumulative
            End If
        End If
        ' No function is set yet, so this leaves the date-range combo unbound and disabled until
        ' ResponseFunction is assigned.
        ReloadDateRangeCombo()
        ManageDateRangeCombo()
        Me.NeedImmediateRefresh = True
    End Sub
End Class
