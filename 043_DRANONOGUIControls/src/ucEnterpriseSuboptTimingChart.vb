Imports DRANONO.GUI.Controls.ResultViewManager
Imports Common
Imports Common.Databinding
Imports Common.Util

Imports C1.Win.C1Chart

Public Class ucEnterpriseSuboptTimingChart
    Inherits ucEnterpriseTechOptControl

#Region " Constructor "
    Public Sub New(ByVal viewMgr As ResultViewManager, ByVal controlProx As ucSuboptTiming.ControlProxy)
        _controlProxy = controlProx
        myViewMgr = viewMgr

        InitializeComponent()

        ' A single point style with selection All routes every point through pointStyle_Select,
        ' which sets each point's color.
        chrtData.ChartGroups(0).ChartData.PointStylesList.Add(New PointStyle)
        CType(chrtData.ChartGroups(0).ChartData.PointStylesList(0), PointStyle).Selection = C1.Win.C1Chart.PointStyleSelectionEnum.All
        AddHandler CType(chrtData.ChartGroups(0).ChartData.PointStylesList(0), PointStyle).Select, AddressOf pointStyle_Select

        Me.Dock = System.Windows.Forms.DockStyle.Fill
    End Sub
#End Region

#Region " Fields "
    Private ReadOnly _optionCache As New UIDDictionary(Of TechnologyOption, Collections.Dictionary(Of SolverRunInfo, TechnologyOption))(10)
    Private ReadOnly _controlProxy As ucSuboptTiming.ControlProxy
    Private _sectionCache As New UIDDictionary(Of TechnologyOption, AlarmZone)(16)
#End Region

#Region " Methods "
    Private Property NeedsZoneLabels As Boolean = False
    Private Property NeedsLabelPositioning As Boolean = False

    ''' <summary>
    ''' Zones are keyed by identity, so zones with equal values still get separate labels.
    ''' </summary>
    Private _zoneLabelMap As New Collections.Dictionary(Of AlarmZone, Label)(24, Util.ReferenceEqualityComparer(Of AlarmZone).INSTANCE)
    Private _ptMetaData As New Collections.List(Of Collections.List(Of PointMeta))(36)
    Private _hilFilter As SpecificSuboptionFilter = Nothing

    ''' <summary>
    ''' Marks whether the layout of labels should be recomputed at the next opportunity.
    ''' </summary>
    Public Sub RefreshLayout()
        Me.NeedsLabelPositioning = True
    End Sub

    ''' <summary>
    ''' Resets the chart and its data
    ''' </summary>
    Public Overrides Sub RefreshContents()
        MyBase.RefreshContents()
        ReloadTimingChart()
    End Sub

    ''' <summary>
    ''' Gets or sets whether to display suboption name labels next to measurements.
    ''' </summary>
    Public Property ShowSuboptionLabels() As Boolean
        Get
            Return _controlProxy.ShowSuboptionLabels
        End Get
        Set(ByVal value As Boolean)
            ' The value is not stored here; the getter reads it from the control proxy. Turning
            ' labels off clears the suboption axis labels at once. Turning them on relies on the
            ' idle refresh.
            If Not value Then
                'Not enough room; too many numbers
                Me.chrtData.ChartArea.AxisX.ValueLabels.Clear()
                Me.chrtData.Refresh()
                Me.NeedsLabelPositioning = True
            Else
                Me.NeedIdleRefresh = True
            End If
        End Set
    End Property

    Public Sub ClearHighlightFilters()
    End Sub

    Protected Sub AddAlarmZoneLabels()
        Dim azc As AlarmZonesCollection = chrtData.ChartArea.PlotArea.AlarmZones
        Dim labs As LabelsCollection = chrtData.ChartLabels.LabelsCollection
        For Each zone As AlarmZone In azc
            Dim startx As Integer = 0, starty As Integer = 0, endx As Integer = 0, endy As Integer = 0
            chrtData.ChartGroups.Group0.DataCoordToCoord(zone.NearExtent, 0, startx, starty)
            chrtData.ChartGroups.Group0.DataCoordToCoord(zone.FarExtent, 0, endx, endy)
            Dim newLab As Label = labs.AddNewLabel
            newLab.Text = zone.Name
            newLab.Style.HorizontalAlignment = AlignHorzEnum.Far
            newLab.Style.VerticalAlignment = AlignVertEnum.Center
            newLab.Style.Font = New Drawing.Font("Arial", 8.0!, Drawing.FontStyle.Regular)
            newLab.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
            newLab.Style.Rotation = RotationEnum.Rotate90
            newLab.Compass = LabelCompassEnum.West
            newLab.Visible = True
            Me._zoneLabelMap(zone) = newLab
        Next
        Me.NeedsLabelPositioning = True
    End Sub

    ''' <summary>
    ''' Causes zone name labels to be positioned by calling PositionAlarmZoneLabels directly, bypassing
    ''' the need to wait until the next idle event.
    ''' </summary>
    ''' <remarks>Normally, ApplicationIdle event handles when to reposition the AlarmZone labels. It is
    ''' called after everything else is done (i.e., after a resize has been completed). However, that
    ''' event is not raised during a resize (or while moving the side-by-side comparison dividers),
    ''' but it must still be done there too (otherwise, the labels are not moved as expected).</remarks>
    Protected Sub PositionAlarmZoneLabels()
        Dim pa As PlotArea = chrtData.ChartArea.PlotArea
        Dim azc As AlarmZonesCollection = pa.AlarmZones
        Dim labs As LabelsCollection = chrtData.ChartLabels.LabelsCollection
        Dim xAxis = chrtData.ChartArea.AxisX
        Dim paX As Integer = pa.Location.X + pa.Size.Width

        chrtData.BeginUpdate()
        For Each zoneKVP In Me._zoneLabelMap
            Dim zone = zoneKVP.Key
            Dim label = zoneKVP.Value

            'TFS 5592: Need to only show the label when it's actually in the viewing range
            'DO this by seeing if the axis span crosses the alarm zone span
            'This statment just sets it to the intersection so that we appropriately display the label
            Dim visible As Boolean = Me.IsCurrentlyVisible(zone)
            label.Visible = visible
            If Not visible Then
                Continue For
            End If

            Dim startx As Integer = 0
            Dim starty As Integer = 0
            Dim endx As Integer = 0
            Dim endy As Integer = 0
            ' The extents are clamped to the visible axis range, so the label only spans the
            ' visible part of a partly scrolled zone.
            chrtData.ChartGroups.Group0.DataCoordToCoord(Math.Max(xAxis.Min, zone.NearExtent), zone.UpperExtent, startx, starty)
            chrtData.ChartGroups.Group0.DataCoordToCoord(Math.Min(xAxis.Max, zone.FarExtent), zone.UpperExtent, endx, endy)
            label.AttachMethod = AttachMethodEnum.Coordinate
            ' The label is placed just outside the right edge of the plot area. Its vertical span
            ' comes from the zone's X extents.
            label.AttachMethodData.X = paX + (label.Size.Width / 2.0) + 2
            label.AttachMethodData.Y = starty
            label.Size = New Size(label.Size.Width, endy - starty)
        Next
        chrtData.EndUpdate()
    End Sub

    Protected Sub PositionDataLabels()
        Dim data = chrtData.ChartGroups.Group0.ChartData.SeriesList
        If data.Count = 0 Then
            Return 'nothing plotted yet -- no labels either then
        End If
        Dim pts = data(0).Y
        Dim area = chrtData.ChartArea.PlotArea
        ' The plot area is widened by 2 pixels on each side, so labels for points on its border
        ' stay visible.
        Dim ptArea As New Drawing.Rectangle((area.Location - New System.Drawing.Size(2, 2)), area.Size + New System.Drawing.Size(4, 4))

        If pts.Length = 0 Then
            Return
        End If

        Dim sx As Integer = 0
        Dim sy As Integer = 0
        Dim xAxis = chrtData.ChartArea.AxisX

        chrtData.BeginUpdate()

        For j As Integer = 0 To _ptMetaData.Count - 1
            Dim meta = _ptMetaData(j)
            If meta Is Nothing Then
                Continue For
            End If
            For i As Integer = 0 To meta.Count - 1
                Dim subPtMeta = meta(i)
                If subPtMeta Is Nothing Then
                    Continue For
                End If
                Dim lbl = subPtMeta.Label
                Dim subOpt = subPtMeta.Suboption
                Dim collIndex = lbl.AttachMethodData.PointIndex
                Dim percentCovered As Double = subPtMeta.Value
                ' Point index i is drawn at X = i + 1, and the label is pinned at the base of
                ' series j.
                chrtData.ChartGroups.Group0.DataCoordToCoord(i + 1, j, sx, sy)
                lbl.AttachMethod = AttachMethodEnum.Coordinate
                With lbl.AttachMethodData
                    .X = sx
                    .Y = sy
                End With
                lbl.Visible = Me.ShowSuboptionLabels AndAlso ptArea.Contains(sx, sy)
                lbl.Compass = LabelCompassEnum.East
            Next
        Next
        chrtData.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adjusts the labels that denote the alarm zones
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle()
        MyBase.OnApplicationIdle()

        ' Zone labels must exist before they are positioned. AddAlarmZoneLabels sets
        ' NeedsLabelPositioning, so the same idle pass positions them.
        If NeedsZoneLabels Then
            AddAlarmZoneLabels()
            NeedsZoneLabels = False
        End If

        If NeedsLabelPositioning Then
            PositionAlarmZoneLabels()
            PositionDataLabels()
            NeedsLabelPositioning = False
        End If
    End Sub

    Private Sub ReloadTimingChart()
        Dim allSelectedOpts As Collections.IReadOnlyList(Of TechnologyOption) = Me.CheckedOptions

        Dim data = chrtData.ChartGroups.Group0.ChartData.SeriesList
        data.Clear()

        'Clear out the AlarmZones collection
        Dim azc = chrtData.ChartArea.PlotArea.AlarmZones
        ' The label map is cleared along with the labels it refers to. All caches are emptied
        ' before the early returns so stale metadata cannot point into a rebuilt chart.
        _zoneLabelMap.Clear()
        azc.Clear()
        Dim labs As LabelsCollection = chrtData.ChartLabels.LabelsCollection
        labs.Clear()
        _sectionCache.Clear()
        _ptMetaData.Clear()
        If Me.myViewMgr Is Nothing Then
            Return
        End If

        Dim allDrs As Databinding.IListWithUndo(Of DateRange) = myViewMgr.SelectedTimePeriods
        Dim yMax = allDrs.Count
        If allDrs.Count = 0 Then
            Return
        End If

        Dim starts As Date = myViewMgr.SystemOfSystems.StartDate
        Dim ends As Date = myViewMgr.SystemOfSystems.EndDate
        Dim hole As Double = chrtData.ChartGroups.Group0.ChartData.Hole
        Dim xAxis = chrtData.ChartArea.AxisX
        Dim yAxis = chrtData.ChartArea.AxisY

        'New idea: Millions of Stacked Data Series (1 per date range)
        'Want ChartFX to behave as an advanced Gantt chart. Why not hack something together to do it?
        'Each Data Series will be a DateRange from the overall set of selected data ranges in the Timeline
        'All data series have X values stacked directly on top of each other (so we need N points for each one).
        'Y value is the % of solutions selected.
        'Need to override # of solutions to total solutions in these DRs
        yAxis.Min = 0
        yAxis.Max = yMax

        xAxis.ValueLabels.Clear()
        yAxis.ValueLabels.Clear()

        'Put value labels on Y axis
        'NOTE: for now, "every other one" hardcoded here...we need user control (or need to auto-adapt for # of time periods)
        '      AND we need proper spacing likely...more #'s may require font compression or increasing space between ticks
        Dim cntr As Integer = 0
        For i = 0 To allDrs.Count - 1
            ' Only every other period gets a date label, starting with the first (indices 0, 2, 4
            ' and so on).
            If cntr Mod 2 = 0 Then
                Dim vlab = yAxis.ValueLabels.AddNewLabel
                vlab.NumericValue = i
                vlab.Text = allDrs(i).Lower.ToShortDateString
            End If
            cntr += 1
        Next

        chrtData.BeginUpdate()
        Try
            Dim usableOptCount = 0
            Dim usableSubCount = 0
            For Each currOpt In allSelectedOpts
                Dim selSubOpts = Me.CountUsableSuboptions(currOpt)
                If selSubOpts > 0 Then
                    usableSubCount += selSubOpts
                    usableOptCount += 1
                End If
            Next
            If usableOptCount = 0 Then
                Return
            End If
            ' Each usable suboption takes one X slot and each drawn option adds one gap slot after
            ' it. Example: options with 3 and 2 usable suboptions give xMax = 5 + 2 = 7, with
            ' points at X 1..3, a gap at 4, points at 5..6 and a gap at 7.
            Dim xMax = usableSubCount + usableOptCount

            With data
                .Capacity = yMax
                For Each dr In allDrs
                    Dim ds As ChartDataSeries = data.AddNewSeries
                    ds.Label = dr.ToString
                    ds.Tag = dr
                    _ptMetaData.Add(New Collections.List(Of PointMeta)(allDrs.Count))
                    ds.PointData.Length = xMax
                    ' The series fill is transparent; the visible color comes from the point
                    ' style.
                    ds.FillStyle.Color1 = Drawing.Color.Transparent
                Next

                Dim totPts = usableSubCount + usableOptCount
                Dim k As Integer = 0
                Dim sectionIndex As Integer = 0
                For Each selOpt In allSelectedOpts
                    Dim startOfSection As Double = k + 0.5
                    Dim usableSubopts = CountUsableSuboptions(selOpt)
                    Dim draw = usableSubopts > 0
                    If draw Then
                        For Each [sub] As TechnologySuboption In selOpt.SelectedSuboptions
                            If Not IsUsable([sub]) Then
                                Continue For
                            End If
                            Dim dsIndex As Integer = 0
                            Dim newPointLabel = xAxis.ValueLabels.AddNewLabel
                            newPointLabel.NumericValue = k + 1
                            ' A "*" prefix marks a baseline suboption on the axis.
                            newPointLabel.Text = If([sub].IsBaselineSuboption, "*", String.Empty) + [sub].StringID

                            For Each dr In allDrs
                                Dim usageFactor As Double = ComputeUseDataValue([sub], allDrs, dsIndex)
                                Dim dsi As ChartDataSeries = data(dsIndex)
                                Dim arr1 As ChartDataArray = dsi.Y
                                Dim arr2 As ChartDataArray = dsi.X

                                arr2(k) = k + 1
                                ' Every point has height 1, so the stacked series fill
                                ' 0..allDrs.Count on the Y axis. The usage share is shown by color
                                ' opacity in pointStyle_Select, not by bar height.
                                arr1(k) = 1 '100%

                                Dim newZoneLabel = labs.AddNewLabel
                                newZoneLabel.Visible = Me.ShowSuboptionLabels
                                newZoneLabel.Text = usageFactor.ToString("0.##%")
                                With newZoneLabel.AttachMethodData
                                    .GroupIndex = 0
                                    .PointIndex = k
                                    .SeriesIndex = dsIndex
                                End With
                                ' Every series list gets exactly one entry per X slot, with
                                ' Nothing for gap slots. So _ptMetaData(series)(pointIndex) lines
                                ' up with chart point indices, and the tooltip, highlight and
                                ' point style code all index it that way.
                                _ptMetaData(dsIndex).Add(New PointMeta([sub], newZoneLabel, usageFactor))

                                dsIndex += 1
                            Next
                            k += 1
                        Next

                        Dim az As AlarmZone = azc.AddNewZone
                        az.Name = selOpt.Owner.StringID & "/" & selOpt.StringID

                        'Crap...just darn crap. Alarm zones are shaped, and I want to shape them differently and have arrows in the 
                        'labels denote maneuver/observation. Can't just have arrows on certain sides. Can I draw? Probably could
                        'Good thing is that gray zone that applies to the region covered by the quadrant doesn't have to be used
                        'at all. Can I customize the labels at all, or are they always teXtBoXeS?
                        _sectionCache.Add(selOpt, az)
                        ' SectionColors must hold at least one color, since sectionIndex is taken
                        ' Mod its length. Colors advance only for drawn options and wrap around,
                        ' so with 3 colors the fourth section reuses the first color.
                        az.BackColor = _controlProxy.SectionColors(sectionIndex)
                        az.Shape = C1.Win.C1Chart.AlarmZoneShapeEnum.CompleteSpan
                        az.LowerExtent = 0
                        az.UpperExtent = allDrs.Count
                        ' Zones span half a slot either side of their points. Example: points at X
                        ' 1..3 give extents 0.5..3.5, leaving the gap slot at 4 outside both
                        ' neighbouring sections.
                        az.FarExtent = k + 0.5
                        az.NearExtent = startOfSection
                        az.Visible = True
                        sectionIndex = (sectionIndex + 1) Mod _controlProxy.SectionColors.Length
                    End If

                    'Gotta fill region between enterprise options too though, don't we?!
                    'Yeah, we do. And the Y values for it should be 0 for all series proletariats
                    If draw Then
                        For i = 0 To data.Count - 1
                            Dim series = data(i)
                            Dim arr1 = series.X
                            Dim arr2 = series.Y
                            arr1(k) = k + 1
                            ' Gap slots get the chart's hole value, so nothing is drawn between
                            ' option sections.
                            arr2(k) = hole
                            Me._ptMetaData(i).Add(Nothing)
                        Next
                        k += 1
                    End If
                Next
            End With

            'Finish setting up the zoom/scroll bars
            With xAxis.ScrollBar
                .Min = 0
                .Max = xMax
            End With
            With yAxis.ScrollBar
                .Min = yAxis.Min
                .Max = yAxis.Max
            End With

            NeedsZoneLabels = True
            NeedsLabelPositioning = True

            Dim act = chrtData.Interaction.Actions("Scale")
            'Shouldn't need to resize time axis since we aren't rotating dates
            If allDrs.Count <= 10 Then
                act.Axis = AxisFlagEnum.AxisX
            Else
                act.Axis = AxisFlagEnum.AxisX Or AxisFlagEnum.AxisY
            End If

        Finally
            chrtData.Refresh()
            chrtData.EndUpdate()
        End Try
    End Sub

#Region " Tooltip methods "
    Private Sub ManageTooltip(ByVal loc As Drawing.Point)
        Dim azFound = Me(loc)
        Dim data = DataPointAt(loc)
        Dim pointFound = (data.Item2 >= 0)
        Dim azFoundB = (azFound IsNot Nothing)
        ' Data points take priority over the option section behind them.
        If pointFound Then
            If data.Item1 < _ptMetaData.Count Then
                SetTooltip(_ptMetaData(data.Item1)(data.Item2), data.Item1)
            End If
        ElseIf azFoundB Then
            Dim problemOpt As TechnologyOption = Nothing
            ' Zones are mapped back to options by reference, matching the AlarmZone instances
            ' stored in _sectionCache.
            For Each kvp In Me._sectionCache
                If kvp.Value Is azFound Then
                    problemOpt = kvp.Key
                    Exit For
                End If
            Next
            SetTooltip(problemOpt)
        Else
            SetTooltip("")
        End If
    End Sub
    Private Sub SetTooltip(ByVal tecOpt As TechnologyOption)
        If tecOpt Is Nothing Then
            SetTooltip("")
            Return
        End If
        Dim noteContent As String = Common.Util.UtilFuncs.PlainTextify(tecOpt.Notes)
        Dim noteIntro As String = String.Empty
        If Not String.IsNullOrEmpty(noteContent) Then
            noteIntro = Environment.NewLine + Environment.NewLine + noteContent
        End If
        Dim lbl As String = Common.Util.UtilFuncs.HTML.Bold(tecOpt.Owner.StringID + "/" + tecOpt.StringID, True) + Common.Util.UtilFuncs.HTMLify(noteIntro, True)

        SetTooltip(lbl)
    End Sub
    Private Sub SetTooltip(ByVal ptInfo As PointMeta, ByVal series As Integer)
        If ptInfo Is Nothing Then
            SetTooltip("")
            Return
        End If
        Dim value As Double = ptInfo.Value
        Dim subOpt As TechnologySuboption = ptInfo.Suboption
        Dim drs As Databinding.IListWithUndo(Of DateRange) = myViewMgr.SelectedTimePeriods
        Dim ttDr = drs(series)

        Dim noteContent As String = Common.Util.UtilFuncs.PlainTextify(subOpt.Notes)
        Dim noteIntro As String = String.Empty
        If Not String.IsNullOrEmpty(noteContent) Then
            noteIntro = Environment.NewLine + Environment.NewLine + noteContent
        End If
        Dim lbl As String = Common.Util.UtilFuncs.HTML.Bold(subOpt.StringID, True) _
                            + Common.Util.UtilFuncs.HTMLify((": in " + value.ToString("0.##%") + " of solutions in " + ttDr.ToString + "." + noteIntro), True)

        Me.SetTooltip(lbl)
    End Sub
    Private Sub SetTooltip(ByVal txt As String)
        Me.toolTip.SetToolTip(chrtData, txt)
    End Sub

    Protected Default ReadOnly Property AlarmZoneAt(ByVal clientLoc As Drawing.Point) As AlarmZone
        Get
            Dim zoneFound As AlarmZone = Nothing
            Dim reg As ChartRegionEnum = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)
            'If the foudn region is the plotArea, then we try to discover if there's any guff in the AlarmZone
            If ChartRegionEnum.PlotArea = reg Then
                Dim plotArea As PlotArea = Me.chrtData.ChartArea.PlotArea
                Dim zones As AlarmZonesCollection = plotArea.AlarmZones
                zoneFound = zones.AlarmZoneAtCoord(clientLoc.X, clientLoc.Y)
            End If
            Return zoneFound
        End Get
    End Property
    ''' <summary>
    ''' Returns (series index, point index) only when the cursor is directly on a point. Otherwise
    ''' it returns (-1, -1), and callers test Item2 for that.
    ''' </summary>
    Private ReadOnly Property DataPointAt(ByVal clientLoc As Drawing.Point) As (Integer, Integer)
        Get
            Dim group As ChartGroup = Me.chrtData.ChartGroups.Group0
            Dim region As ChartRegionEnum = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)
            Dim xNo As Double = 0
            Dim yNo As Double = 0
            Dim ok As Boolean = group.CoordToDataCoord(clientLoc.X, clientLoc.Y, yNo, xNo)
            If region <> ChartRegionEnum.PlotArea AndAlso xNo < -0.01 Then
                Return (-1, -1)
            End If
            Dim param1 As Integer = -1
            Dim param2 As Integer = -1
            Dim param3 As Integer = -1
            ok = group.CoordToDataIndex(clientLoc.X, clientLoc.Y, CoordinateFocusEnum.YCoord, param1, param2, param3)
            If ok AndAlso param3 = 0 Then
                'we got the seriesIndex = 0
                'lets pass back this pointIndex
                Return (param1, param2)
            End If
            Return (-1, -1)
        End Get
    End Property
#End Region

    'We'll need to figure out the % of solutions that use each alternative for this option.
    'We iterate over the current visible solution set.
    'If there is an appearance of the given subopt, then we total that occurrence.
    'Since we have to map the solution to its Base base on (ConfigName, OptName, SubOptName, ModName)
    '  then I'm assuming that these were just the enterprise options that were turned on for that solution.
    'We might then need to get the option that was turned on for any given solution. Note that you can have
    '  more than one subopt for each option turned on for each solution, I think.
    Private Sub chrtData_Resize(sender As Object, e As EventArgs) Handles chrtData.Resize
        ' Labels are positioned immediately because no idle event arrives during a resize. The
        ' flag also requests one more pass once things settle.
        PositionAlarmZoneLabels()
        PositionDataLabels()
        Me.NeedsLabelPositioning = True
    End Sub

    Private Function IsCurrentlyVisible(ByVal zone As AlarmZone) As Boolean
        Dim axis = Me.chrtData.ChartArea.AxisX
        ' The overlap test is strict, so a zone that only touches the axis edge is treated as
        ' hidden.
        Return zone.NearExtent < axis.Max AndAlso zone.FarExtent > axis.Min
    End Function

    Private Function ComputeUseDataValue(ByVal subOpt As TechnologySuboption, ByVal drs As Collections.IReadOnlyList(Of DateRange), ByVal index As Integer) As Double
        Dim optCount As Integer = 0
        Dim impCount As Double = 0
        Dim opt As TechnologyOption = subOpt.Option
        Dim tpDs As Collections.IReadOnlySortedIndexSet(Of DateRange) = subOpt.InnerTimeProvider.EnumerateTimeframeRanges
        Dim sols = Me.GetCurrentSolutionSet
        If sols.Count = 0 Then
            Return 0.0
        End If

        Dim showImplsOnly As Boolean = Me._controlProxy.ShowImplementationDatesOnly
        Dim implDr As DateRange = drs(index)
        Dim isFirstDr As Boolean = implDr = tpDs(0)
        Dim dateIndex As Integer = tpDs.IndexOf(implDr)
        ' The previous range is taken from the suboption's own timeframe ranges, located by the
        ' position of the selected period within them.
        Dim prevDr As DateRange = If(showImplsOnly AndAlso Not isFirstDr, tpDs(dateIndex - 1), Nothing)

        For Each solKVP In sols
            Dim sri As SolverRunInfo = solKVP.Key
            optCount += solKVP.Value.Count
            ' The option is resolved from the first configuration only, and that result is then
            ' used for every configuration of the same solver run.
            Dim selOpt As TechnologyOption = If(solKVP.Value.Count = 0, Nothing, Me.FindOption(opt, sri, solKVP.Value.First))
            If selOpt Is Nothing Then
                'The option doesn't appear 
                Continue For
            End If
            For Each upgConfig In solKVP.Value
                Dim ump As IUpgradeMapProvider = FindExtractor(selOpt).UpgradeMapProvider(upgConfig)
                Dim rdrm As IReadOnlyDateRangeMap(Of TechnologySuboption) = ump.GetBaseUpgradeMap(selOpt)
                If Not showImplsOnly Then
                    'Really just count up everywhere the Suboption appears
                    'None of the previous-year determining code needs to be run
                    If rdrm(implDr).NonGUIDEquals(subOpt) Then
                        impCount += 1.0
                    End If
                Else
                    'Only count the suboption if it doesn't appear in a previous year
                    'This is also why we have to do everything above, including the first-year only stuff
                    If prevDr IsNot Nothing Then
                        ' When only implementation dates are shown, a match counts only if the
                        ' map's value changed from the previous timeframe range.
                        If rdrm(implDr).NonGUIDEquals(subOpt) AndAlso Not rdrm(implDr).Equals(rdrm(prevDr)) Then
                            impCount += 1.0
                        End If
                    Else
                        ' In the first timeframe range there is no previous value to compare with,
                        ' so a baseline suboption is never counted as implemented there.
                        If rdrm(implDr).NonGUIDEquals(subOpt) AndAlso Not subOpt.IsBaselineSuboption Then
                            impCount += 1.0
                        End If
                    End If
                End If
            Next
        Next

        ' The result is the share of all configurations across the solution set whose base upgrade
        ' map holds the suboption in this period. Example: solutions with 3 and 1 configurations
        ' and 2 matches give 2 / 4 = 50%. Configurations whose option could not be found still
        ' count in the denominator.
        Return impCount / optCount
    End Function

    Private Function GetCurrentSolutionSet() As IEnumerable(Of KeyValuePair(Of SolverRunInfo, Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)))
        If Me._controlProxy.DataType = ucSuboptTiming.DataTypeEnum.All Then
            Return myViewMgr.AllCurrentViewSolutions
        ElseIf Me._controlProxy.DataType = ucSuboptTiming.DataTypeEnum.VisibleOnly Then
            Return myViewMgr.AllCurrentVisibleViewSolutions
        Else
            Return myViewMgr.AllCurrentSelectedViewSolutions
        End If
    End Function

    Private Function CountUsableSuboptions(ByVal tecOpt As TechnologyOption) As Integer
        Dim showBaselineSOs As Boolean = Me._controlProxy.ShowBaselineSuboptions
        Dim selSubOpts As Integer = 0
        For Each so In tecOpt.SelectedSuboptions
            If IsUsable(so) Then
                selSubOpts += 1
            End If
        Next
        Return selSubOpts
    End Function

    Private Function IsUsable(ByVal subOpt As TechnologySuboption) As Boolean
        Dim showBaselineSOs As Boolean = Me._controlProxy.ShowBaselineSuboptions

        If Not subOpt.IsSelected Then
            Return False
        End If

        If Not showBaselineSOs AndAlso subOpt.IsBaselineSuboption Then
            Return False
        End If

        Return True
    End Function

    Private Sub chrtData_Transform(ByVal sender As Object, ByVal e As C1.Win.C1Chart.TransformEventArgs) Handles chrtData.Transform
        ' A zoom or scroll transform moves the plot, so labels are repositioned at once and again
        ' at the next idle.
        PositionAlarmZoneLabels()
        PositionDataLabels()
        Me.NeedsLabelPositioning = True
    End Sub

    Private Function FindExtractor(ByVal searchOpt As TechnologyOption) As IUpgradeMapProviderExtractor
        Dim sosOpt As SOSTechnologyOption = TryCast(searchOpt, SOSTechnologyOption)
        If sosOpt IsNot Nothing Then
            Return New MultiSameSOSUpgradeMapProviderExtractor(sosOpt.SystemOfSystems)
        End If
        Dim modOpt As ModelTechnologyOption = TryCast(searchOpt, ModelTechnologyOption)
        If modOpt IsNot Nothing Then
            Return New MultiSameModelUpgradeMapProviderExtractor(modOpt.Model)
        End If
        ' Option types other than system or model options have no extractor.
        Return Nothing
    End Function

    Private Function FindOption(ByVal searchOpt As TechnologyOption, ByVal sri As SolverRunInfo, ByVal upgConfig As SOSUpgradeConfiguration) As TechnologyOption
        Dim sos As SystemOfSystems = Me.myViewMgr.SystemOfSystems
        Dim foundOpt As TechnologyOption = FindOption(searchOpt, sri, DirectCast(upgConfig, IUpgradeMapProvider))
        If foundOpt IsNot Nothing Then
            Return foundOpt
        End If
        ' The system-level configuration is tried first, then each model configuration in turn.
        For Each mdlUpgConfig In upgConfig.ModelUpgradeConfigs.Values
            foundOpt = FindOption(searchOpt, sri, mdlUpgConfig)
            If foundOpt IsNot Nothing Then
                Return foundOpt
            End If
        Next
        'Somehow, we've fallen through. Not good. Not fatal either...probably.
        Return Nothing
    End Function

    Private Function FindOption(ByVal searchOpt As TechnologyOption, ByVal sri As SolverRunInfo, ByVal ump As IUpgradeMapProvider) As TechnologyOption
        If ump Is Nothing Then
            Return Nothing
        End If
        Dim lookupByRuns As Collections.Dictionary(Of SolverRunInfo, TechnologyOption) = Nothing
        If Not _optionCache.TryGetValue(searchOpt, lookupByRuns) Then
            lookupByRuns = New UIDDictionary(Of SolverRunInfo, TechnologyOption)(10)
            _optionCache.Add(searchOpt, lookupByRuns)
        End If

        Dim testOpt As TechnologyOption = Nothing
        ' Only successful lookups are stored, so a run whose option is not found is searched again
        ' on every call.
        If lookupByRuns.TryGetValue(sri, testOpt) Then
            'Probably shouldn't happen, but may wind up caching nothing. OK...
            Return testOpt
        End If

        For Each opt As TechnologyOption In ump.GetAllBaseOptions
            ' Options are matched by NonGUIDEquals on both the option and its owner, so clones
            ' from other solver runs match.
            If opt.NonGUIDEquals(searchOpt) AndAlso opt.Owner.NonGUIDEquals(searchOpt.Owner) Then
                lookupByRuns.Add(sri, opt)
                Return opt
            End If
        Next
        'Nope...not found
        Return Nothing
    End Function

    Private Sub chrtData_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles chrtData.MouseMove
        ' The tooltip is cleared first, so it stays empty when nothing is under the cursor.
        SetTooltip("")

        ManageHighlightFilter(e.Location)
        ManageTooltip(e.Location)
    End Sub

#Region "Highlight filtering code"
    Private Sub ManageHighlightFilter(ByVal loc As Drawing.Point)
        Dim data = DataPointAt(loc)
        If data.Item2 < 0 Then
            RemoveHighlightFilter()
            Return
        End If
        Dim pts = _ptMetaData(data.Item1)
        If pts Is Nothing Then
            RemoveHighlightFilter()
            Return
        End If
        Dim ptMeta = pts(data.Item2)
        Dim subOpt = ptMeta.Suboption
        Dim drToFind = myViewMgr.SelectedTimePeriods(data.Item1)

        ' If the same suboption and range are already highlighted, this returns early, so mouse
        ' moves over one point do not re-add the filter each time.
        If Me._hilFilter IsNot Nothing AndAlso Me._hilFilter.Suboption Is subOpt AndAlso Me._hilFilter.DateRanges.Contains(drToFind) Then
            Return
        End If

        RemoveHighlightFilter()

        Dim group As ChartGroup = Me.chrtData.ChartGroups.Group0
        Dim region As ChartRegionEnum = chrtData.ChartRegionFromCoord(loc.X, loc.Y)
        Dim xNo As Double = 0
        Dim yNo As Double = 0
        Dim ok As Boolean = group.CoordToDataCoord(loc.X, loc.Y, yNo, xNo)
        If ok Then
            InstallHighlightFilter(data.Item1, data.Item2)
        Else
            RemoveHighlightFilter()
        End If
    End Sub

    Private Sub InstallHighlightFilter(ByVal series As Integer, ByVal pt As Integer)
        ' At most one highlight filter is installed at a time, so callers must remove the old one
        ' first.
        If Me._hilFilter IsNot Nothing Then
            Return
        End If

        Dim ptMeta = Me._ptMetaData(series)(pt)
        Dim subOpt = ptMeta.Suboption
        Dim drToFind = myViewMgr.SelectedTimePeriods(series)

        RemoveHighlightFilter()
        Me._hilFilter = New SpecificSuboptionFilter("Solutions that use " + subOpt.GetTypeAndIDString + " in any selected time period.", _
                                                             subOpt, drToFind, myViewMgr, FindExtractor(subOpt.Option), "", True)
        myViewMgr.HighlightFilters.Add(Me._hilFilter)
    End Sub

    Private Sub RemoveHighlightFilter()
        ' Removing the filter when none is installed does nothing.
        If Me._hilFilter Is Nothing Then
            Return
        End If
        myViewMgr.HighlightFilters.Remove(Me._hilFilter)
        Me._hilFilter = Nothing
    End Sub

    ''' <summary>
    ''' The series index is used as a position in the suboption's own timeframe ranges.
    ''' </summary>
    Private Shared Function GetDateRange(ByVal forSubOpt As TechnologySuboption, ByVal forSeries As Integer) As DateRange
        Dim drs As Collections.IReadOnlySortedIndexSet(Of DateRange) = forSubOpt.InnerTimeProvider.EnumerateTimeframeRanges
        Return drs(forSeries)
    End Function

    Private Sub pointStyle_Select(ByVal sender As Object, ByVal e As C1.Win.C1Chart.PointStyleSelectEventArgs)
        Dim ps As PointStyle = CType(sender, PointStyle)
        Dim ptMeta As PointMeta = Me._ptMetaData(e.SeriesIndex)(e.PointIndex)
        ' Gap slots carry Nothing, so they keep the default transparent fill.
        If ptMeta Is Nothing Then
            Return
        End If
        Dim subOpt As TechnologySuboption = ptMeta.Suboption
        If subOpt Is Nothing Then
            Return
        End If
        Dim tecOpt As TechnologyOption = subOpt.Option
        If tecOpt Is Nothing Then
            Return
        End If
        Dim section As AlarmZone = Me._sectionCache(tecOpt)
        ' Alpha is the usage share scaled to 0..255, so 0.4 gives 102. Value stays within 0..1
        ' because a configuration adds at most one to the numerator and always adds one to the
        ' denominator.
        ps.FillStyle.Color1 = Drawing.Color.FromArgb(CInt(ptMeta.Value * 255), section.BackColor)
        e.Selected = True
    End Sub

    Private Class PointMeta
        Public Property Suboption As TechnologySuboption
        Public Property Label As Label
        Public Property Value As Double
        Public Sub New(ByVal subOpt As TechnologySuboption, ByVal lab As Label, ByVal value As Double)
            Me.Suboption = subOpt
            Me.Label = lab
            Me.Value = value
        End Sub
    End Class

#End Region

    Private Sub chrtData_AxisScroll(sender As Object, e As C1.Win.C1Chart.AxisScrollEventArgs) Handles chrtData.AxisScroll
        Me.NeedsLabelPositioning = True
    End Sub

    Private Sub chrtData_VisibleChanged(sender As Object, e As System.EventArgs) Handles chrtData.VisibleChanged
        If Me.chrtData.Visible Then
            Me.NeedsLabelPositioning = True
        End If
    End Sub

#Region "Filters"

    'TFS 5897: Duplicating old SubOptImplementFilter behavior into a two-part filter 
    'One that applies to all baseclones matching a specific subopt -- for a specific time period
    Private Class SpecificSuboptionFilter
        Inherits ResultViewManager.SpecificSuboptionFilter

        Public Sub New(ByVal name As String, ByVal subOpt As TechnologySuboption, ByVal dr As DateRange, ByVal viewMgr As ResultViewManager, ByVal extractor As IUpgradeMapProviderExtractor, ByVal desc As String, ByVal trueIfPresent As Boolean)
            MyBase.New(name, subOpt, viewMgr, extractor, desc, trueIfPresent)
            Me.AddDateRange(dr)
        End Sub

    End Class

    Private Class SuboptionImplFilter
        Inherits SpecificSuboptionFilter

        Private _prevDr As DateRange = Nothing

        ''' <summary>
        ''' This passes only configurations where the suboption is newly implemented in the date
        ''' range. Either the previous range held something else, or, in the first range, the
        ''' suboption is not baseline. trueIfPresent inverts every outcome. This mirrors the
        ''' implementation-only counting in ComputeUseDataValue.
        ''' </summary>
        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Dim returnIfHas As Boolean = MyBase.ReturnIfHasSuboption
                If MyBase.Filter(config) <> returnIfHas Then
                    Return Not returnIfHas
                ElseIf _prevDr Is Nothing Then
                    Return If(MyBase.Suboption.IsBaselineSuboption, Not returnIfHas, returnIfHas)
                Else
                    Dim ump As IUpgradeMapProvider = MyBase.UpgradeMapProviderExtractor.UpgradeMapProvider(config)
                    Dim baseOpt As TechnologyOption = MyBase.FindOption(config.SystemOfSystems, ump)
                    Dim rdrm As IReadOnlyDateRangeMap(Of TechnologySuboption) = ump.GetBaseUpgradeMap(baseOpt)
                    Return If(rdrm(_prevDr).NonGUIDEquals(MyBase.Suboption), Not returnIfHas, returnIfHas)
                End If
            End Get
        End Property

        Public Sub New(ByVal name As String, ByVal subOpt As TechnologySuboption, ByVal dr As DateRange, ByVal viewMgr As ResultViewManager, ByVal extractor As IUpgradeMapProviderExtractor, ByVal desc As String, ByVal trueIfPresent As Boolean)
            ' _prevDr is the range just before dr in the suboption's own timeframe ranges.
            MyBase.New(name, subOpt, dr, viewMgr, extractor, desc, trueIfPresent)
            Dim drs As Collections.IReadOnlySortedIndexSet(Of DateRange) = subOpt.InnerTimeProvider.EnumerateTimeframeRanges
            Dim drIndex As Integer = drs.IndexOf(dr)
            ' An index of 0 or a range that is not found leaves _prevDr as Nothing, and the filter
            ' then applies the first-period rule.
            If drIndex > 0 Then
                _prevDr = drs(drIndex - 1)
            End If
        End Sub

    End Class

#End Region

#End Region

End Class
