' Draws a grid of technology suboptions against the selected time periods on a C1Chart. Each
' cell's label shows the share of current solutions that use, or newly adopt, that suboption in
' that period. ReloadTimingChart rebuilds the series, one alarm zone per option, and the labels.
' It records every cell in _ptMetaData, so tooltips, click coloring and highlight filters can map
' a chart point back to its suboption and period. Zone labels and label placement are deferred
' through flags that the Application.Idle handler consumes, so labels only settle after a reload
' once an idle pass has run. Hovering over a cell installs a single highlight filter on the view
' manager and swaps it as the cursor moves.
Imports C1.Win.C1Chart

Imports Common.Collections
Imports Common.Databinding
Imports Common.Util
Imports C1.Win.C1SuperTooltip
Imports C1.Win.C1Command

Public Class ucSuboptTimingChart


#Region " Types "
    ''' <summary>
    ''' Per-cell record linking a chart point to its suboption, the value label drawn for it, and
    ''' the fraction of solutions computed for it; tooltips and the click color read Value from here
    ''' rather than from the chart data.
    ''' </summary>
    Private Class PointMeta
        Public Property Suboption As TechnologySuboption
        Public Property Label As C1.Win.C1Chart.Label
        Public Property Value As Double
        Public Sub New(subOpt As TechnologySuboption, lab As C1.Win.C1Chart.Label, value As Double)
            Me.Suboption = subOpt
            Me.Label = lab
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Restricts the base suboption filter to one period by adding the given date range right after
    ''' base construction.
    ''' </summary>
    Private Class SpecificSuboptionFilter
        Inherits ResultViewManager.SpecificSuboptionFilter

        Public Sub New(name As String, subOpt As TechnologySuboption, dr As DateRange,
                       viewMgr As ResultViewManager, extractor As IUpgradeMapProviderExtractor,
                       desc As String, trueIfPresent As Boolean)
            MyBase.New(name, subOpt, viewMgr, extractor, desc, trueIfPresent)
            AddDateRange(dr)
        End Sub
    End Class

    ''' <summary>
    ''' Filter for the implementation-dates mode: a configuration passes only when it uses the
    ''' suboption in the given period and did not already use an equal suboption in the period
    ''' before.
    ''' </summary>
    Private Class SuboptionImplFilter
        Inherits SpecificSuboptionFilter

        ''' <summary>
        ''' The suboption's own timeframe range just before the filtered one; stays Nothing when the
        ''' filtered range is first among those ranges or not found in them.
        ''' </summary>
        Private _prevDr As DateRange = Nothing

        Public Overrides Default ReadOnly Property Filter(config As SOSUpgradeConfiguration) As Boolean
            Get
                Dim trueIfPresent = ReturnIfHasSuboption
                ' Base check failed, meaning the suboption is not used in this period, so the
                ' config is rejected whatever comes next.
                If MyBase.Filter(config) <> trueIfPresent Then
                    Return Not trueIfPresent
                End If

                ' With no previous period, a baseline suboption is treated as already present and
                ' so not newly implemented; any other suboption counts as implemented here.
                If _prevDr Is Nothing Then
                    Return If(Suboption.IsBaselineSuboption, Not trueIfPresent, trueIfPresent)
                End If

                Dim ump = UpgradeMapProviderExtractor.UpgradeMapProvider(config)
                Dim searchOpt = FindOption(config.SystemOfSystems, ump)
                Dim map = ump.GetBaseUpgradeMap(searchOpt)
                ' Same suboption already in place in the previous period means no new
                ' implementation; with trueIfPresent True, a config using it in both periods
                ' yields False.
                If map.Item(_prevDr).NonGUIDEquals(Suboption) Then
                    Return Not trueIfPresent
                End If

                Return trueIfPresent
            End Get
        End Property

        ''' <summary>
        ''' Looks up dr among the suboption's timeframe ranges to remember its predecessor; IndexOf
        ''' giving 0 or -1 leaves _prevDr Nothing, so Filter treats the period as the first.
        ''' </summary>
        Public Sub New(name As String, subOpt As TechnologySuboption, dr As DateRange,
                       viewMgr As ResultViewManager, extractor As IUpgradeMapProviderExtractor,
                       desc As String, trueIfPresent As Boolean)
            MyBase.New(name, subOpt, dr, viewMgr, extractor, desc, trueIfPresent)

            Dim drs = subOpt.InnerTimeProvider.EnumerateTimeframeRanges
            Dim drIndex = drs.IndexOf(dr)
            If drIndex > 0 Then
                _prevDr = drs.Item(drIndex - 1)
            End If
        End Sub
    End Class
#End Region

#Region " Private variables "
    ''' <summary>
    ''' Supplies solution sets, selected periods and highlight filters; a reload stops right after
    ''' clearing the chart when this is Nothing.
    ''' </summary>
    Protected WithEvents myViewMgr As ResultViewManager
    ''' <summary>
    ''' Option lookups keyed by the searched option, then by solver run, holding the matching option
    ''' found in that run's upgrade maps; its keys also serve as the option list for the
    ''' parameterless RefreshContents.
    ''' </summary>
    Private ReadOnly _optionCache As New UIDDictionary(Of TechnologyOption, Dictionary(Of SolverRunInfo, TechnologyOption))(10)
    Private ReadOnly _controlProxy As ucSuboptTiming.ControlProxy
    ''' <summary>
    ''' Alarm zone drawn for each technology option in the current chart; cleared on every reload
    ''' and used both to find a zone's option for tooltips and to get its color for clicked points.
    ''' </summary>
    Private _sectionCache As UIDDictionary(Of TechnologyOption, AlarmZone) = New UIDDictionary(Of TechnologyOption, AlarmZone)(16)
    ''' <summary>
    ''' Set by reloads; application_Idle creates the zone labels and clears it.
    ''' </summary>
    Private Property NeedsZoneLabels As Boolean = False
    ''' <summary>
    ''' Set by reloads, scrolls, resizes and the label toggle; application_Idle repositions all
    ''' labels and clears it.
    ''' </summary>
    Private Property NeedsLabelPositioning As Boolean = False
    ''' <summary>
    ''' Set when suboption labels are switched back on; application_Idle runs a full reload and
    ''' clears it.
    ''' </summary>
    Private Property NeedIdleRefresh As Boolean = False
    ''' <summary>
    ''' Rotated name label for each alarm zone, keyed by reference identity so zones that compare
    ''' equal still keep separate labels.
    ''' </summary>
    Private _zoneLabelMap As New Dictionary(Of AlarmZone, Label)(24, ReferenceEqualityComparer(Of AlarmZone).INSTANCE)
    ''' <summary>
    ''' Outer index is the series, which is the selected period; inner index is the chart point
    ''' index, with a Nothing entry at each separator column so inner positions line up with X
    ''' indices.
    ''' </summary>
    Private _ptMetaData As New List(Of List(Of PointMeta))(36)
    ''' <summary>
    ''' The one highlight filter this control currently has in the view manager, or Nothing.
    ''' </summary>
    Private _hilFilter As SpecificSuboptionFilter = Nothing
#End Region

    Public Sub New(viewMgr As ResultViewManager, controlProx As ucSuboptTiming.ControlProxy)
        myViewMgr = viewMgr
        _controlProxy = controlProx

        ' This call is required by the designer.
        InitializeComponent()

        ' Adds a point style that replaces the normal style of a clicked point; pointStyle_Select
        ' picks its color per point.
        With chrtData.ChartGroups.Item(0).ChartData.PointStylesList
            Dim clickStyle As PointStyle = New PointStyle()
            clickStyle.Selection = PointStyleSelectionEnum.ReplaceStyle Or PointStyleSelectionEnum.Click
            .Add(clickStyle)

            AddHandler clickStyle.Select, AddressOf pointStyle_Select
        End With

        Me.Dock = DockStyle.Fill

    End Sub

    Public Sub RefreshLayout()
        ' Only raises the flag; the labels move on the next idle pass.
        NeedsLabelPositioning = True
    End Sub

    Public Sub RefreshContents()
        ' Rebuilds from every option that has gone through FindOption so far, not from a
        ' caller-supplied list.
        ReloadTimingChart(_optionCache.Keys)
    End Sub

    Public Sub RefreshContents(tecOpts As IReadOnlyCollection(Of TechnologyOption))
        ReloadTimingChart(tecOpts)
    End Sub

    Public Property ShowSuboptionLabels As Boolean
        Get
            Return _controlProxy.ShowSuboptionLabels
        End Get
        Set(value As Boolean)
            ' Hiding clears the x-axis labels at once; showing defers a full reload to idle, since
            ' those labels are only built inside ReloadTimingChart.
            If Not value Then
                chrtData.ChartArea.AxisX.ValueLabels.Clear()
                chrtData.Refresh()
                NeedsLabelPositioning = True
            Else
                NeedIdleRefresh = True
            End If
        End Set
    End Property

    Public Sub ClearHighlightFilters()
        RemoveHighlightFilter()
    End Sub

#Region " Event handlers "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The idle handler drives all deferred label work and starts only once the control has
        ' loaded.
        AddHandler Application.Idle, AddressOf application_Idle
    End Sub

    ''' <summary>
    ''' Creates one rotated, west-facing label per alarm zone carrying the zone name and records it
    ''' in _zoneLabelMap; the real positions come from PositionAlarmZoneLabels, which the flag set
    ''' at the end requests.
    ''' </summary>
    Protected Sub AddAlarmZoneLabels()
        Dim alarmZones = chrtData.ChartArea.PlotArea.AlarmZones
        Dim labels = chrtData.ChartLabels.LabelsCollection

        For Each zone As AlarmZone In alarmZones

            Dim nearLeft As Integer = 0
            Dim nearTop As Integer = 0
            chrtData.ChartGroups.Group0.DataCoordToCoord(zone.NearExtent, 0, nearLeft, nearTop)
            Dim farRight As Integer = 0
            Dim farBottom As Integer = 0
            chrtData.ChartGroups.Group0.DataCoordToCoord(zone.FarExtent, 0, farRight, farBottom)

            Dim lab As C1.Win.C1Chart.Label = labels.AddNewLabel()
            lab.Text = zone.Name
            lab.Style.HorizontalAlignment = AlignHorzEnum.Center
            lab.Style.VerticalAlignment = AlignVertEnum.Center
            lab.Style.Font = New Font("Arial", 8, FontStyle.Regular)
            lab.Style.Border.BorderStyle = BorderStyleEnum.None
            lab.Style.Rotation = RotationEnum.Rotate90
            lab.Compass = LabelCompassEnum.West
            lab.Visible = True
            _zoneLabelMap.Item(zone) = lab

        Next
        NeedsLabelPositioning = True

    End Sub

    ''' <summary>
    ''' Places each zone label just right of the plot area and sizes it to the screen distance
    ''' between the zone's clamped extents; labels of zones wholly outside the current X axis range
    ''' are hidden and skipped.
    ''' </summary>
    Protected Sub PositionAlarmZoneLabels()
        Dim area = chrtData.ChartArea.PlotArea
        Dim alarmZones = area.AlarmZones
        Dim labels = chrtData.ChartLabels.LabelsCollection
        Dim ax = chrtData.ChartArea.AxisX

        ' Right edge of the plot area in pixels, shared by every zone label.
        Dim zoneMaxX = area.Location.X + area.Size.Width

        chrtData.BeginUpdate()
        For Each kvpLabInfo As KeyValuePair(Of AlarmZone, Label) In _zoneLabelMap
            Dim zone = kvpLabInfo.Key
            Dim lab = kvpLabInfo.Value

            Dim isVisible = IsCurrentlyVisible(zone)
            lab.Visible = isVisible

            If Not isVisible Then
                Continue For
            End If

            Dim nearLeft As Integer = 0
            Dim nearTop As Integer = 0
            Dim farRight As Integer = 0
            Dim farBottom As Integer = 0
            ' Clamping the extents to the axis range keeps a partly scrolled zone's label within
            ' its visible part.
            chrtData.ChartGroups.Group0.DataCoordToCoord(Math.Max(ax.Min, zone.NearExtent), zone.UpperExtent, nearLeft, nearTop)
            chrtData.ChartGroups.Group0.DataCoordToCoord(Math.Min(ax.Max, zone.FarExtent), zone.UpperExtent, farRight, farBottom)

            lab.AttachMethod = AttachMethodEnum.Coordinate
            ' X is the label's centre, so half its width plus 2 px keeps it clear of the plot
            ' edge.
            lab.AttachMethodData.X = zoneMaxX + lab.Size.Width / 2.0 + 2
            lab.AttachMethodData.Y = nearTop
            lab.Size = New Size(lab.Size.Width, (farBottom - nearTop))
        Next
        chrtData.EndUpdate()
    End Sub

    ''' <summary>
    ''' Moves each value label onto its cell in pixels. Data X i + 1 matches the X values set during
    ''' reload, and data Y j is the period index of the series. Separator entries are Nothing and
    ''' are skipped.
    ''' </summary>
    Protected Sub PositionDataLabels()
        Dim group0 = chrtData.ChartGroups.Group0
        Dim series = group0.ChartData.SeriesList
        If series.Count = 0 Then
            Exit Sub
        End If

        Dim yVals = series(0).Y
        Dim area = chrtData.ChartArea.PlotArea
        ' Plot area grown by 2 px on each side so labels sitting on the border are not hidden by
        ' rounding.
        Dim plotExtent = New Rectangle(area.Location - New Size(2, 2), area.Size + New Size(4, 4))

        If yVals.Length = 0 Then
            Exit Sub
        End If

        Dim pt_left As Integer = 0
        Dim pt_top As Integer = 0

        Dim axisX = chrtData.ChartArea.AxisX

        chrtData.BeginUpdate()
        For j = 0 To _ptMetaData.Count - 1
            Dim ptListEntry = _ptMetaData(j)
            If ptListEntry Is Nothing Then
                Continue For
            End If

            For i = 0 To ptListEntry.Count - 1
                Dim ptInfo = ptListEntry(i)
                If ptInfo Is Nothing Then
                    Continue For
                End If

                Dim lab = ptInfo.Label
                Dim subOpt = ptInfo.Suboption
                Dim ptIndex = lab.AttachMethodData.PointIndex
                Dim value = ptInfo.Value

                group0.DataCoordToCoord(i + 1, j, pt_left, pt_top)

                lab.AttachMethod = AttachMethodEnum.Coordinate
                With lab.AttachMethodData
                    .X = pt_left
                    .Y = pt_top
                End With

                ' Labels whose cell is scrolled out of the plot area are hidden.
                lab.Visible = plotExtent.Contains(pt_left, pt_top)
                lab.Compass = LabelCompassEnum.South
            Next
        Next
        chrtData.EndUpdate()
    End Sub

    ''' <summary>
    ''' Order matters: zone labels are created before positioning in the same pass. A reload here
    ''' clears all labels and raises NeedsZoneLabels again, so those zone labels appear on the
    ''' following idle pass.
    ''' </summary>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        If NeedsZoneLabels Then
            AddAlarmZoneLabels()
            NeedsZoneLabels = False
        End If

        If NeedIdleRefresh Then
            RefreshContents()
            NeedIdleRefresh = False
        End If

        If NeedsLabelPositioning Then
            PositionAlarmZoneLabels()
            PositionDataLabels()
            NeedsLabelPositioning = False
        End If
    End Sub

#End Region

#Region " Utility functions "
#Region " Init "

    ''' <summary>
    ''' Reads the entity from this control's Tag; the control argument is not used.
    ''' </summary>
    Private Function GetStructure(forCont As Control) As Common.Entities.IEntity
        Return TryCast(Tag, Common.Entities.IEntity)
    End Function

    ''' <summary>
    ''' Chooses an extractor from the Tag entity: a Model gives the model-level extractor, a
    ''' SystemOfSystems the SOS-level one, and anything else Nothing.
    ''' </summary>
    Private Function GetMapExtractor(forCont As Control) As IUpgradeMapProviderExtractor
        Dim entity = GetStructure(forCont)
        If entity Is Nothing Then
            Return Nothing
        End If

        Dim mdl = TryCast(entity, Model)
        If mdl IsNot Nothing Then
            Return New MultiSameModelUpgradeMapProviderExtractor(mdl)
        End If

        Dim sos = TryCast(entity, SystemOfSystems)
        If sos IsNot Nothing Then
            Return New MultiSameSOSUpgradeMapProviderExtractor(sos)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a filter for one cell. In implementation-dates mode it is a SuboptionImplFilter, so
    ''' only first-time adoption in that period matches; otherwise any use in the period does.
    ''' </summary>
    Private Function BuildFilter(forSeries As Integer, forPt As Integer) As SpecificSuboptionFilter
        Dim premd = _ptMetaData(forSeries)(forPt)
        Dim showImplDates = _controlProxy.ShowImplementationDatesOnly
        Dim subOpt = premd.Suboption
        Dim dr = GetDateRange(subOpt, forSeries)
        Dim tecOpt = subOpt.Option

        If showImplDates Then
            Return New SuboptionImplFilter(
                "Solutions that implement " & subOpt.GetTypeAndIDString() & " of " & subOpt.Option.Owner.GetTypeAndIDString() & " in period " & dr.ToString() & ".",
                subOpt,
                dr,
                myViewMgr, FindExtractor(tecOpt), "", True)
        Else
            Return New SpecificSuboptionFilter(
                "Solutions that use " & subOpt.GetTypeAndIDString() & " of " & subOpt.Option.Owner.GetTypeAndIDString() & " in period " & dr.ToString() & ".",
                subOpt,
                dr,
                myViewMgr, FindExtractor(tecOpt), "", True)
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the whole chart: one series per selected period and one X column per usable
    ''' suboption, plus a separator column after each option. An alarm zone spans each option's
    ''' columns, and one value label is placed per cell.
    ''' </summary>
    Private Sub ReloadTimingChart(tecOpts As IEnumerable(Of TechnologyOption))
        'Clean up what we've already got
        Dim group0Series = chrtData.ChartGroups.Group0.ChartData.SeriesList
        ' Everything is cleared before the view manager and period checks, so a missing view
        ' manager or no selected periods leaves an empty chart.
        group0Series.Clear()
        Dim alarmZones = chrtData.ChartArea.PlotArea.AlarmZones
        _zoneLabelMap.Clear()
        alarmZones.Clear()
        Dim labels = chrtData.ChartLabels.LabelsCollection
        labels.Clear()
        _sectionCache.Clear()
        _ptMetaData.Clear()

        If myViewMgr Is Nothing Then
            Exit Sub
        End If

        Dim selectedTimePeriods = myViewMgr.SelectedTimePeriods
        Dim numTimePeriods = selectedTimePeriods.Count
        If selectedTimePeriods.Count = 0 Then
            Exit Sub
        End If

        'Get some simplistic information out of the way
        Dim sosStartDate As Date = myViewMgr.SystemOfSystems.StartDate
        Dim sosStopDate As Date = myViewMgr.SystemOfSystems.EndDate
        Dim dataHole As Double = chrtData.ChartGroups.Group0.ChartData.Hole
        Dim axisX As Axis = chrtData.ChartArea.AxisX
        Dim axisY As Axis = chrtData.ChartArea.AxisY

        'Prepare axes
        axisY.Min = 0
        ' One Y unit per selected period.
        axisY.Max = numTimePeriods

        axisX.ValueLabels.Clear()
        axisY.ValueLabels.Clear()
        Dim xadd_add As Integer = 0

        For period As Integer = 0 To selectedTimePeriods.Count - 1
            ' Only every other period gets a date label: with 5 periods, labels sit at 0, 2 and 4
            ' and show each period's lower bound.
            If xadd_add Mod 2 = 0 Then
                Dim dtLab As ValueLabel = axisY.ValueLabels.AddNewLabel()
                dtLab.NumericValue = period
                dtLab.Text = selectedTimePeriods(period).Lower.ToShortDateString()
            End If
            xadd_add += 1
        Next


        chrtData.BeginUpdate()
        ' An Exit Sub inside Try still runs Finally, so the chart's update batch is always closed.
        Try
            'First step: we need to find out how many options to produce and allocate x-axis space
            Dim tecOptCount As Integer = 0
            Dim usableSubOptCount As Integer = 0
            ' First pass only counts. tecOpts is enumerated again below and must yield the same
            ' items in the same order, or the point arrays will not match xLimit.
            For Each tecOpt In tecOpts
                Dim oneToxAdd = CountUsableSuboptions(tecOpt)
                If oneToxAdd > 0 Then
                    usableSubOptCount += oneToxAdd
                    tecOptCount += 1
                End If
            Next
            If tecOptCount = 0 Then
                Exit Sub
            End If
            ' One column per usable suboption plus one separator per option: options with 2 and 3
            ' usable suboptions give 5 + 2 = 7 points.
            Dim xLimit = usableSubOptCount + tecOptCount

            'Create the correct number of series
            group0Series.Capacity = numTimePeriods
            ' One series per period, in selection order. Its Tag holds the range read back by
            ' GetDateRange, and its transparent fill leaves the cells' look to zones and labels.
            For Each dr In selectedTimePeriods
                Dim series = group0Series.AddNewSeries()
                series.Label = dr.ToString()
                series.Tag = dr
                _ptMetaData.Add(New List(Of PointMeta)(selectedTimePeriods.Count))

                'Size the data to the correct size
                series.PointData.Length = xLimit

                series.FillStyle.Color1 = Color.Transparent
            Next

            Dim usableOptTracker = 0
            Dim sectionTracker = 0

            For Each tecOpt In tecOpts

                ' Left edge of this option's zone, half a unit before its first column.
                Dim usableOptXOffset As Double = usableOptTracker + 0.5
                Dim hasUsableSubOpts = CountUsableSuboptions(tecOpt) > 0
                If hasUsableSubOpts Then
                    For Each subOpt In tecOpt.SelectedSuboptions
                        If Not IsUsable(subOpt) Then
                            Continue For
                        End If

                        Dim pt_index As Integer = 0
                        Dim lab As ValueLabel = axisX.ValueLabels.AddNewLabel()
                        ' Label value tracker + 1 equals that column's point X value; a leading
                        ' "*" marks a baseline suboption.
                        lab.NumericValue = usableOptTracker + 1
                        lab.Text = (If(subOpt.IsBaselineSuboption, "*", String.Empty)) & subOpt.StringID


                        For Each dr In selectedTimePeriods
                            ' pt_index walks the series in the same order as selectedTimePeriods,
                            ' so each series gets the value for its own period.
                            Dim useValue = ComputeUseDataValue(subOpt, selectedTimePeriods, pt_index)
                            Dim series = group0Series(pt_index)
                            Dim yArray = series.Y
                            Dim xArray = series.X
                            xArray(usableOptTracker) = usableOptTracker + 1
                            ' Every Y is 1; the percentage lives only in the label text and in
                            ' PointMeta.
                            yArray(usableOptTracker) = 1

                            Dim valueLab As Label = labels.AddNewLabel()
                            With valueLab
                                .Visible = True
                                .Text = useValue.ToString("0.##%")
                                With .AttachMethodData
                                    .GroupIndex = 0
                                    ' Attached to the data point at first; PositionDataLabels
                                    ' later switches it to pixel coordinates.
                                    .PointIndex = usableOptTracker
                                    .SeriesIndex = pt_index
                                End With
                            End With
                            _ptMetaData(pt_index).Add(New PointMeta(subOpt, valueLab, useValue))

                            pt_index += 1
                        Next
                        usableOptTracker += 1
                    Next

                    'Add the section alarm zone
                    Dim section = alarmZones.AddNewZone()
                    section.Name = tecOpt.Owner.StringID & "/" & tecOpt.StringID
                    _sectionCache.Add(tecOpt, section)
                    section.BackColor = _controlProxy.SectionColors(sectionTracker)
                    section.Shape = AlarmZoneShapeEnum.Rectangle
                    section.LowerExtent = 0
                    section.UpperExtent = selectedTimePeriods.Count
                    section.FarExtent = usableOptTracker + 0.5
                    section.NearExtent = usableOptXOffset
                    section.Visible = True
                    ' Colors cycle: with three section colors, the fourth option reuses the first.
                    sectionTracker = (sectionTracker + 1) Mod _controlProxy.SectionColors.Length

                End If

                ' Separator column: the chart's hole value leaves it empty, and the Nothing
                ' appended to each _ptMetaData list keeps inner indices equal to point indices.
                If hasUsableSubOpts Then
                    'X-values are shared between series so just increment by adding some data holes
                    For z1 = 0 To group0Series.Count - 1
                        Dim thisSeries = group0Series(z1)
                        thisSeries.X(usableOptTracker) = usableOptTracker + 1
                        thisSeries.Y(usableOptTracker) = dataHole
                        _ptMetaData(z1).Add(Nothing)
                    Next

                    usableOptTracker += 1
                End If

            Next

            Dim scroll As AxisScrollBar = axisX.ScrollBar
            scroll.Min = 0
            scroll.Max = xLimit
            scroll = Nothing

            Dim yScroll As AxisScrollBar = axisY.ScrollBar
            yScroll.Min = axisY.Min
            yScroll.Max = axisY.Max
            yScroll = Nothing

            'Add alarm zone labels
            NeedsZoneLabels = True
            NeedsLabelPositioning = True

            'Configure interaction limits
            Dim actScale As Action = chrtData.Interaction.Actions("Scale")
            ' With up to 10 periods, scaling is limited to X; with more, both axes can be scaled.
            actScale.Axis = If(selectedTimePeriods.Count <= 10, AxisFlagEnum.AxisX, AxisFlagEnum.AxisXY)
            actScale = Nothing

        Finally
            chrtData.Refresh()
            chrtData.EndUpdate()
        End Try

    End Sub
#End Region

#Region " Tooltip management "

    ''' <summary>
    ''' A data point under the cursor takes precedence over a zone. A separator cell has Nothing
    ''' metadata, which clears the tooltip, as does empty space.
    ''' </summary>
    Private Sub ManageTooltip(loc As Point)
        Dim zone = AlarmZoneAt(loc)
        Dim dp = DataPointAt(loc)
        Dim hasDataPoint = dp.Item2 >= 0
        Dim hasAlarmZone = zone IsNot Nothing

        If hasDataPoint Then
            If dp.Item1 < _ptMetaData.Count Then
                SetTooltip(_ptMetaData(dp.Item1)(dp.Item2), dp.Item1)
            End If
        ElseIf hasAlarmZone Then
            Dim tecOpt As TechnologyOption = Nothing
            ' Reverse lookup by reference from the hovered zone to its option; Nothing is passed
            ' on when no zone matches.
            For Each kvpSec In _sectionCache
                If kvpSec.Value Is zone Then
                    tecOpt = kvpSec.Key
                    Exit For
                End If
            Next
            SetTooltip(tecOpt)
        Else
            SetTooltip("")
        End If
    End Sub

    ''' <summary>
    ''' Bold "owner/option" heading, followed by the option's notes after a blank line when they are
    ''' non-empty.
    ''' </summary>
    Private Sub SetTooltip(tecOpt As TechnologyOption)
        If tecOpt Is Nothing Then
            SetTooltip("")
            Exit Sub
        End If

        Dim descText As String = PlainTextify(tecOpt.Notes)
        Dim descPortion = If(String.IsNullOrEmpty(descText), String.Empty, Environment.NewLine & Environment.NewLine & descText)

        SetTooltip(HTML.Bold(tecOpt.Owner.StringID & "/" & tecOpt.StringID, True) & HTMLify(descPortion, True))
    End Sub
    ''' <summary>
    ''' The value is formatted with "0.##%", so 0.125 shows as "12.5%"; the period comes from the
    ''' hovered series.
    ''' </summary>
    Private Sub SetTooltip(ptInfo As PointMeta, series As Integer)
        If ptInfo Is Nothing Then
            SetTooltip("")
            Exit Sub
        End If

        Dim value = ptInfo.Value
        Dim subOpt = ptInfo.Suboption
        Dim dr = GetDateRange(subOpt, series)

        Dim descText As String = PlainTextify(subOpt.Notes)
        Dim descPortion = If(String.IsNullOrEmpty(descText), String.Empty, Environment.NewLine & Environment.NewLine & descText)

        SetTooltip(HTML.Bold(subOpt.StringID, True) &
                   HTMLify(": in " & value.ToString("0.##%") & " of solutions in " & dr.ToString() & "." & descPortion, True))
    End Sub
    Private Sub SetTooltip(txt As String)
        toolTip.SetToolTip(chrtData, txt)
    End Sub

#End Region

#Region " Timing chart maximum and minimum computation "

    ''' <summary>
    ''' Returns the alarm zone under a client point, or Nothing when the point is outside the plot
    ''' area.
    ''' </summary>
    Protected Default ReadOnly Property AlarmZoneAt(clientLoc As Point) As AlarmZone
        Get
            Dim cRegion = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)
            If cRegion <> ChartRegionEnum.PlotArea Then
                Return Nothing
            End If

            Dim alarmZones = chrtData.ChartArea.PlotArea.AlarmZones
            Return alarmZones.AlarmZoneAtCoord(clientLoc.X, clientLoc.Y)
        End Get
    End Property

    ''' <summary>
    ''' Returns (series, point) for the cell under the cursor, or (-1, -1); only hits on the first Y
    ''' list (yList 0) count.
    ''' </summary>
    Private ReadOnly Property DataPointAt(clientLoc As Point) As _
        System.ValueTuple(Of Integer, Integer)
        Get
            Dim group = chrtData.ChartGroups.Group0
            Dim region = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)

            Dim x As Double = 0
            Dim y As Double = 0
            Dim ok = group.CoordToDataCoord(clientLoc.X, clientLoc.Y, y, x)

            'Failed conversion or value computation
            If region <> ChartRegionEnum.PlotArea AndAlso
               x < -0.01 Then
                Return New System.ValueTuple(Of Integer, Integer)(-1, -1)
            End If

            Dim series As Integer = -1
            Dim point As Integer = -1
            Dim yList As Integer = -1
            ok = group.CoordToDataIndex(clientLoc.X, clientLoc.Y, CoordinateFocusEnum.YCoord, series, point, yList)

            If ok AndAlso yList = 0 Then
                Return New System.ValueTuple(Of Integer, Integer)(series, point)
            End If
            Return New System.ValueTuple(Of Integer, Integer)(-1, -1)
        End Get
    End Property
#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' Repositions right away and also flags another pass for the next idle cycle.
    ''' </summary>
    Private Sub chrtData_Resize(sender As Object, e As EventArgs) Handles chrtData.Resize
        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True
    End Sub

    ''' <summary>
    ''' A zone counts as visible when its X interval overlaps the axis range at all: a zone from 3.5
    ''' to 6.5 with the axis at 0 to 4 is visible.
    ''' </summary>
    Private Function IsCurrentlyVisible(zone As AlarmZone) As Boolean
        Dim area = chrtData.ChartArea.AxisX
        Return zone.NearExtent < area.Max AndAlso zone.FarExtent > area.Min
    End Function

    ''' <summary>
    ''' Fraction of configurations in the current solution set whose base upgrade map holds subOpt
    ''' in drs(index). In implementation-dates mode, only configurations that adopt it in that
    ''' period count.
    ''' </summary>
    Private Function ComputeUseDataValue(subOpt As TechnologySuboption, drs As IReadOnlyList(Of DateRange), index As Integer) As Double
        'Gather data
        Dim tecOpt = subOpt.Option
        Dim solSetSize = 0
        Dim allDrs = subOpt.InnerTimeProvider.EnumerateTimeframeRanges()
        Dim solutionSet = GetCurrentSolutionSet()
        If solutionSet.Count = 0 Then
            Return 0.0
        End If
        Dim useIsImplOnly = _controlProxy.ShowImplementationDatesOnly
        Dim dr = drs.Item(index)
        ' The previous range is taken from the suboption's own ranges and is only needed in
        ' implementation mode; the first range has none.
        Dim isFirstDateRange = dr = allDrs.Item(0)
        Dim drIndex = allDrs.IndexOf(dr)
        Dim prevDr As DateRange = If(useIsImplOnly AndAlso Not isFirstDateRange, allDrs.Item(drIndex - 1), Nothing)

        Dim count As Double = 0

        For Each kvp In solutionSet
            ' solSetSize counts every configuration, including runs whose option cannot be
            ' matched, so those runs lower the fraction.
            solSetSize += kvp.Value.Count
            ' The matching option is looked up once per run from its first configuration and
            ' reused for all of that run's configurations.
            Dim searchOpt = If(kvp.Value.Count = 0, Nothing, FindOption(tecOpt, kvp.Key, kvp.Value.First))
            If searchOpt Is Nothing Then
                Continue For
            End If

            For Each config In kvp.Value
                Dim ump = FindExtractor(searchOpt).UpgradeMapProvider(config)
                Dim map = ump.GetBaseUpgradeMap(searchOpt)
                Dim curSubOpt = map.Item(dr)

                ' Plain mode: any configuration whose suboption in this period equals subOpt
                ' counts.
                If Not useIsImplOnly Then
                    If curSubOpt.NonGUIDEquals(subOpt) Then
                        count += 1
                    End If
                Else
                    ' Counted only when the previous period's suboption is a different object from
                    ' this one, meaning the suboption was newly adopted.
                    If prevDr IsNot Nothing Then
                        Dim prevSubOpt As TechnologySuboption = map.Item(prevDr)
                        If curSubOpt.NonGUIDEquals(subOpt) AndAlso
                           Not prevSubOpt Is curSubOpt Then
                            count += 1
                        End If
                    Else
                        ' In the first period, baseline suboptions are never counted.
                        If curSubOpt.NonGUIDEquals(subOpt) AndAlso
                           Not subOpt.IsBaselineSuboption Then
                            count += 1
                        End If
                    End If
                End If

            Next
        Next

        ' For example, 3 matching out of 10 configurations gives 0.3, shown as "30%".
        Return count / solSetSize
    End Function

    ''' <summary>
    ''' Chooses the solutions by the proxy's DataType: All, VisibleOnly, or otherwise the selected
    ''' ones.
    ''' </summary>
    Private Function GetCurrentSolutionSet() As IEnumerable(Of KeyValuePair(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration)))
        If _controlProxy.DataType = ucSuboptTiming.DataTypeEnum.All Then
            Return myViewMgr.AllCurrentViewSolutions
        ElseIf _controlProxy.DataType = ucSuboptTiming.DataTypeEnum.VisibleOnly Then
            Return myViewMgr.AllCurrentVisibleViewSolutions
        End If

        Return myViewMgr.AllCurrentSelectedViewSolutions
    End Function

    Private Function CountUsableSuboptions(tecOpt As TechnologyOption) As Integer
        Dim showBaselineSubOpts = _controlProxy.ShowBaselineSuboptions
        Dim usableSubOptCount = 0
        For Each subOpt In tecOpt.SelectedSuboptions
            If IsUsable(subOpt) Then
                usableSubOptCount += 1
            End If
        Next
        Return usableSubOptCount
    End Function

    ''' <summary>
    ''' Usable means selected and, unless baseline suboptions are shown, not baseline.
    ''' </summary>
    Private Function IsUsable(subOpt As TechnologySuboption) As Boolean
        Dim showBaselineSubOpts = _controlProxy.ShowBaselineSuboptions

        If Not subOpt.IsSelected Then
            Return False
        ElseIf Not showBaselineSubOpts AndAlso subOpt.IsBaselineSuboption Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same handling as a resize: reposition now and again on idle.
    ''' </summary>
    Private Sub chrtData_Transform(sender As Object, e As TransformEventArgs) Handles chrtData.Transform
        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True
    End Sub

    ''' <summary>
    ''' An SOS-level option gives an SOS extractor over its SystemOfSystems, a model-level option
    ''' gives a model extractor over its Model, and anything else gives Nothing.
    ''' </summary>
    Private Function FindExtractor(searchOpt As TechnologyOption) As IUpgradeMapProviderExtractor
        Dim sosBased = TryCast(searchOpt, SOSTechnologyOption)
        If sosBased IsNot Nothing Then
            Return New MultiSameSOSUpgradeMapProviderExtractor(sosBased.SystemOfSystems)
        End If

        Dim modelBased = TryCast(searchOpt, ModelTechnologyOption)
        If modelBased IsNot Nothing Then
            Return New MultiSameModelUpgradeMapProviderExtractor(modelBased.Model)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Tries the configuration as an SOS-level provider first, then each model-level configuration,
    ''' returning the first match.
    ''' </summary>
    Private Function FindOption(searchOpt As TechnologyOption,
                                sri As SolverRunInfo,
                                upgConfig As SOSUpgradeConfiguration) As TechnologyOption
        Dim sos = myViewMgr.SystemOfSystems

        'First pass with an SOS level upgrade map provider.

        Dim foundOpt = FindOption(searchOpt, sri, CType(upgConfig, IUpgradeMapProvider))
        If foundOpt IsNot Nothing Then
            Return foundOpt
        End If

        'Second pass with a model level upgrade map provider.
        For Each mupc In upgConfig.ModelUpgradeConfigs.Values
            foundOpt = FindOption(searchOpt, sri, CType(mupc, IUpgradeMapProvider))
            If foundOpt IsNot Nothing Then
                Return foundOpt
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Cached per option and per run, but only hits are stored, so a run with no match is searched
    ''' again on every call. A match needs both the option and its owner to be NonGUIDEquals to the
    ''' searched ones.
    ''' </summary>
    Private Function FindOption(searchOpt As TechnologyOption, sri As SolverRunInfo, ump As IUpgradeMapProvider) As TechnologyOption
        'Beware, horrible hack.

        If ump Is Nothing Then
            Return Nothing
        End If

        Dim optCache As Dictionary(Of SolverRunInfo, TechnologyOption) = Nothing
        If Not _optionCache.TryGetValue(searchOpt, optCache) Then
            optCache = New UIDDictionary(Of SolverRunInfo, TechnologyOption)(10)
            _optionCache.Add(searchOpt, optCache)
        End If

        Dim matchOpt As TechnologyOption = Nothing
        If optCache.TryGetValue(sri, matchOpt) Then
            Return matchOpt
        End If

        For Each curOpt In ump.GetAllBaseOptions()
            If curOpt.NonGUIDEquals(searchOpt) AndAlso
               curOpt.Owner.NonGUIDEquals(searchOpt.Owner) Then
                optCache.Add(sri, curOpt)
                Return curOpt
            End If
        Next

        Return Nothing
    End Function

    Private Sub chrtData_MouseMove(sender As Object, e As MouseEventArgs) Handles chrtData.MouseMove
        ' Clearing first keeps stale text from lingering when ManageTooltip finds nothing.
        SetTooltip("")

        ManageHighlightFilter(e.Location)

        ManageTooltip(e.Location)
    End Sub

    ''' <summary>
    ''' Keeps the current filter while the cursor stays on the same suboption and period; otherwise
    ''' it replaces the filter, and separator cells or empty space remove it.
    ''' </summary>
    Private Sub ManageHighlightFilter(loc As Point)
        Dim dp = DataPointAt(loc)
        If dp.Item2 < 0 Then
            RemoveHighlightFilter()
            Exit Sub
        End If

        Dim series = _ptMetaData(dp.Item1)
        If series Is Nothing Then
            RemoveHighlightFilter()
            Exit Sub
        End If

        Dim ptMeta = series(dp.Item2)
        If ptMeta Is Nothing Then
            RemoveHighlightFilter()
            Exit Sub
        End If
        Dim subOpt = ptMeta.Suboption
        Dim dr = GetDateRange(subOpt, dp.Item1)

        If _hilFilter IsNot Nothing AndAlso
           _hilFilter.Suboption Is subOpt AndAlso
           _hilFilter.DateRanges.Contains(dr) Then
            Exit Sub
        End If

        RemoveHighlightFilter()
        Dim group = chrtData.ChartGroups.Group0
        Dim tmpX As Double = 0
        Dim tmpY As Double = 0

        Dim converted = group.CoordToDataCoord(loc.X, loc.Y, tmpY, tmpX)
        If converted Then
            InstallHighlightFilter(dp.Item1, dp.Item2)
        Else
            RemoveHighlightFilter()
        End If
    End Sub

    ''' <summary>
    ''' Returns the date range stored on the chart series at the given index, which is the selected
    ''' period that series shows.
    ''' </summary>
    Private Function GetDateRange(forSubOpt As TechnologySuboption, forSeries As Integer) As DateRange
        Return CType(chrtData.ChartGroups.Group0.ChartData.SeriesList(forSeries).Tag, DateRange)
    End Function

    ''' <summary>
    ''' Returns unchanged when a filter already exists, so callers remove the old one first.
    ''' </summary>
    Private Sub InstallHighlightFilter(series As Integer, pt As Integer)
        If _hilFilter IsNot Nothing Then
            Exit Sub
        End If

        Dim premd = _ptMetaData(series)(pt)
        Dim subOpt = premd.Suboption
        Dim dr = GetDateRange(subOpt, series)

        RemoveHighlightFilter()

        _hilFilter = New SpecificSuboptionFilter(
            "Solutions that use " & subOpt.GetTypeAndIDString() & " in any selected time period.",
            subOpt,
            dr,
            myViewMgr, FindExtractor(subOpt.Option), "", True
        )

        ' Adding it to the view manager's HighlightFilters makes it take effect;
        ' RemoveHighlightFilter undoes exactly this step.
        myViewMgr.HighlightFilters.Add(_hilFilter)
    End Sub

    Private Sub RemoveHighlightFilter()
        If _hilFilter Is Nothing Then
            Exit Sub
        End If

        myViewMgr.HighlightFilters.Remove(_hilFilter)
        _hilFilter = Nothing
    End Sub

    ''' <summary>
    ''' Colors a clicked cell with its option's zone color, opacity scaled by its value: 0.2 gives
    ''' alpha 51. Separator cells have no metadata and are ignored.
    ''' </summary>
    Private Sub pointStyle_Select(sender As Object, e As PointStyleSelectEventArgs)
        Dim ps As PointStyle = sender

        Dim ptMeta = _ptMetaData(e.SeriesIndex)(e.PointIndex)
        If ptMeta Is Nothing Then
            Exit Sub
        End If

        Dim subOpt = ptMeta.Suboption
        If subOpt Is Nothing Then
            Exit Sub
        End If

        Dim tecOpt = subOpt.Option
        Dim az As AlarmZone = _sectionCache.Item(tecOpt)

        ps.FillStyle.Color1 = Color.FromArgb(CInt(ptMeta.Value * 255), az.BackColor)

        e.Selected = True
    End Sub

    Private Sub chrtData_AxisScroll(sender As Object, e As AxisScrollEventArgs) Handles chrtData.AxisScroll
        ' Scrolling only flags; the labels follow on the next idle pass.
        NeedsLabelPositioning = True
    End Sub

    Private Sub chrtData_VisibleChanged(sender As Object, e As EventArgs) Handles chrtData.VisibleChanged
        ' Positioning is flagged again when the chart becomes visible.
        If chrtData.Visible Then
            NeedsLabelPositioning = True
        End If
    End Sub

#End Region
#End Region

End Class
