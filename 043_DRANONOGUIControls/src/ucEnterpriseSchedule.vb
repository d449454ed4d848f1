' Draws a Gantt chart of upgrade schedules, with one series per checked technology option that has
' an upgrade map and one bar per date range of its suboptions; the baseline suboption's bar is
' highlighted. RefreshContents rebuilds the chart, reusing existing series and trimming leftovers.
' A chart-change handler rearranges the time axis only when the axis bounds move. The tooltip
' handler maps the hovered bar back to its option through the series Tag and names the suboption
' for those dates.
Imports C1.Win.C1Chart
Imports C1Common.Chart
Imports Common.Util

Partial Public Class ucEnterpriseSchedule
    Inherits ucEnterpriseTechOptControl

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only this overload turns on NeedIdleRefresh; the parameterless constructor leaves it at its
    ''' inherited value.
    ''' </summary>
    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)

        ' This call is required by the designer.
        InitializeComponent()

        Me.NeedIdleRefresh = True
    End Sub

    Public Overrides Sub RefreshContents()
        MyBase.RefreshContents()

        RebuildScheduleGantt()
    End Sub

    ''' <summary>
    ''' Series i is the i-th checked option that has an upgrade map, and each point is one entry of
    ''' that map, with the range start in Y and the range end in Y1.
    ''' </summary>
    Private Sub RebuildScheduleGantt()
        Dim solution As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
        Dim numOpts As Integer = CheckedOptions.Count
        Dim chartData As ChartDataSeriesCollection = gntSchedule.ChartGroups(0).ChartData.SeriesList
        ' When there are more series than checked options, the whole chart is disposed and
        ' recreated with the same layout rather than trimmed. Because gntSchedule is a WithEvents
        ' field, the Handles methods below attach to the new instance, and chartData must be
        ' re-read from it.
        If (numOpts < chartData.Count) Then
            Me.Controls.Remove(gntSchedule)
            gntSchedule.Dispose()
            gntSchedule = New ExtendedGanttChart()

            gntSchedule.BackColor = System.Drawing.SystemColors.Control
            gntSchedule.Dock = System.Windows.Forms.DockStyle.Fill
            gntSchedule.Location = New System.Drawing.Point(449, 0)
            gntSchedule.Name = "gntSchedule"
            gntSchedule.Size = New System.Drawing.Size(507, 613)
            gntSchedule.TabIndex = 2
            gntSchedule.ToolTip.Enabled = True
            Me.Controls.Add(gntSchedule)
            gntSchedule.BringToFront()
            chartData = gntSchedule.ChartGroups(0).ChartData.SeriesList
        End If

        ' EndUpdate in the Finally block also runs on the early Return when no solution is loaded,
        ' so the chart never stays in update mode.
        gntSchedule.BeginUpdate()
        Try
            Dim ptStyles As PointStylesCollection = gntSchedule.ChartGroups(0).ChartData.PointStylesList
            ' Labels are cleared before the solution check, so an empty solution leaves an empty
            ' chart.
            gntSchedule.ChartLabels.LabelsCollection.Clear()
            gntSchedule.ClearPointLabels()

            If (solution Is Nothing) Then
                chartData.Clear()
                Return
            End If

            ptStyles.Clear()
            'This could be sped up using the new technique of operating in CopyDataIn
            'on ChartDataArray's but might not be a significant factor
            TrimSeries(chartData, numOpts)
            ' i counts only options that have a map, so it can fall behind the option count, and
            ' it is the series index used for point labels and styles. Example: three checked
            ' options where the second has no map give series 0 and 1, and the final trim to 2
            ' drops the third.
            Dim i As Integer = 0
            For Each opt As TechnologyOption In CheckedOptions
                Dim schedOpts As IReadOnlyDateRangeMap(Of TechnologySuboption) = GetUpgradeMaps(opt)
                If (schedOpts Is Nothing) Then Continue For

                Dim optName As String = opt.StringID
                ' The arrays are sized to the map's entry count, and pointIndex fills them in the
                ' map's enumeration order.
                Dim pointX(schedOpts.Count - 1) As Date
                Dim pointX1(schedOpts.Count - 1) As Date
                Dim pointIndex = 0
                For Each schedOpt In schedOpts
                    Dim drangeOpt As TechnologySuboption = schedOpt.Value
                    pointX(pointIndex) = schedOpt.Key.Lower
                    pointX1(pointIndex) = schedOpt.Key.Upper
                    gntSchedule.AddPointLabel(i, pointIndex, drangeOpt.StringID, 0)
                    ' This is a reference comparison; the baseline suboption's bar gets its own
                    ' point style, a yellow gradient that overrides the series' steel blue.
                    If (opt.BaselineSuboption Is drangeOpt) Then
                        Dim ptstyle As PointStyle = ptStyles.AddNewPointStyle
                        With ptstyle.FillStyle
                            .Color1 = Color.White
                            .Color2 = Color.LightYellow
                            .FillType = FillTypeEnum.Gradient
                            .GradientStyle = GradientStyleEnum.Horizontal
                        End With
                        ptstyle.SeriesIndex = i
                        ptstyle.PointIndex = pointIndex
                    End If
                    pointIndex += 1
                Next
                Dim series As ChartDataSeries = GetSeries(chartData, i, optName & " of " & opt.Owner.StringID)
                With series.FillStyle
                    .Color1 = Color.White
                    .Color2 = Color.LightSteelBlue
                    .FillType = FillTypeEnum.Gradient
                    .GradientStyle = GradientStyleEnum.Horizontal
                End With
                ' The tooltip handler reads the option back from this Tag.
                series.Tag = opt
                series.Y.CopyDataIn(pointX)
                series.Y1.CopyDataIn(pointX1)
                i += 1
            Next
            TrimSeries(chartData, i)
        Finally
            gntSchedule.EndUpdate()
        End Try
    End Sub

    Private Sub TrimSeries(ByVal csc As ChartDataSeriesCollection, ByVal numSeries As Integer)
        While (csc.Count > numSeries)
            csc.RemoveAt(csc.Count - 1)
        End While
    End Sub


    ''' <summary>
    ''' Returns the existing series at index unchanged, label included; otherwise it adds series
    ''' until the collection reaches past index. Calls come with consecutive indexes from 0 after
    ''' trimming, so each call adds at most one series.
    ''' </summary>
    Private Function GetSeries(ByVal csc As ChartDataSeriesCollection, ByVal index As Int32, ByVal label As String) As ChartDataSeries
        If (index < csc.Count) Then
            Return csc(index)
        Else
            Dim ser As ChartDataSeries = Nothing
            While (index >= csc.Count)
                ser = gntSchedule.AddSeries(label, Nothing, 0)
            End While
            Return ser
        End If
    End Function

    Private _lastAxMin As Date
    Private _lastAxMax As Date
    ''' <summary>
    ''' The getter has a side effect: it stores the current bounds, converted from OLE Automation
    ''' dates, so it reports true only once per change. Both fields start at Date's default value,
    ''' so the first read is true unless the axis is exactly at that value.
    ''' </summary>
    Private ReadOnly Property AxisBoundsChanged As Boolean
        Get
            Dim axY = gntSchedule.ChartArea.AxisY
            Dim oldAxMin = _lastAxMin
            Dim oldAxMax = _lastAxMax
            _lastAxMin = Date.FromOADate(axY.Min)
            _lastAxMax = Date.FromOADate(axY.Max)
            Return oldAxMin <> _lastAxMin OrElse oldAxMax <> _lastAxMax
        End Get
    End Property


    Private Sub gntSchedule_ChartChanged(sender As Object, e As System.EventArgs) Handles gntSchedule.ChartChanged
        If (myViewMgr Is Nothing) Then Return


        ' The time axis is rearranged only when its bounds moved since the last check, so other
        ' chart changes with the same bounds do no work.
        If (AxisBoundsChanged) Then
            Dim solution = myViewMgr.CurrentSolution
            If (solution Is Nothing) Then Return

            UtilFuncs.DefaultArrangeTimeAxis(gntSchedule, solution.TimeframeProvider)
        End If
    End Sub

    Private Sub gntSchedule_ShowTooltip(sender As Object, e As C1.Win.C1Chart.ShowTooltipEventArgs) Handles gntSchedule.ShowTooltip


        Dim solution As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
        If (solution Is Nothing) Then Return

        ' These are the hovered bar's start and end dates. Series whose Tag holds no
        ' TechnologyOption leave TooltipText untouched.
        Dim optDates = gntSchedule.GetBarDates(e.SeriesIndex, e.PointIndex, 0)
        Dim ser = gntSchedule.ChartGroups(0).ChartData(e.SeriesIndex)
        Dim tecOpt = TryCast(ser.Tag, TechnologyOption)
        If (tecOpt Is Nothing) Then
            Return
        Else
            e.TooltipText = GetOptionTooltip(tecOpt, optDates)
        End If
    End Sub

    Private Function GetOptionTooltip(ByVal tecOpt As TechnologyOption, ByVal dates As Pair(Of Date, Date)) As String
        Dim schedOpts As IReadOnlyDateRangeMap(Of TechnologySuboption) = GetUpgradeMaps(tecOpt)
        If (schedOpts Is Nothing) Then Return String.Empty

        ' The hovered bar's dates are used as the key into the option's map to find the suboption.
        ' The text reads "suboption of option", followed by the range formatted with the short
        ' date format "d".
        Dim optDates As New DateRange(dates)
        Dim schedOpt As TechnologySuboption = schedOpts(optDates)

        Return schedOpt.StringID & " of " & tecOpt.StringID & " " & optDates.ToString("d")
    End Function
End Class
