' Draws a bar chart of how often each selected suboption of the checked technology options is used
' across the current solutions. Each option's bars sit inside a coloured alarm-zone section, and
' an empty hole point separates one section from the next. ReloadTecOptHistogram rebuilds the
' series, the zones, the data labels and the parallel _pointInfo list, then sets flags so that
' OnApplicationIdle adds and places the labels once the chart has pixel coordinates; scroll,
' resize and transform events place them again. Bar heights come from ComputeUseDataValue, which
' maps each option onto each solver run's equivalent through the cached FindOption lookups. Moving
' the mouse over a bar or section shows a tooltip and keeps one highlight filter on the view
' manager for the hovered suboption.
Option Strict On
Option Explicit On

Imports DRANONO.GUI.Controls.ucSuboptFreqCharts

Imports C1.Win.C1Chart
Imports C1.Win.C1SuperTooltip
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports DRANONO
Imports Common.Collections.CollectionExtensions

Partial Public Class ucEnterpriseSuboptFreqChart
    Inherits ucEnterpriseTechOptControl

    ''' <summary>
    ''' Pairs a plotted suboption with the data label drawn for its bar; _pointInfo holds one of
    ''' these for each bar, in point-index order.
    ''' </summary>
    Private Class PointMeta
        Public Property Suboption As TechnologySuboption
        Public Property Label As Label

        Public Sub New(subOpt As TechnologySuboption, lab As Label)
            MyBase.New()

            Suboption = subOpt
            Label = lab
        End Sub

    End Class

    ''' <summary>
    ''' Highlight filter that also records which chart point it was made for, so
    ''' InstallHighlightFilter can keep it while the cursor stays over the same bar.
    ''' </summary>
    Private Class SpecificSuboptionFilter
        Inherits ResultViewManager.SpecificSuboptionSelRangeFilter

        Public ReadOnly Property PointIndex As Integer

        Public Sub New(name As String, ptNum As Integer, subOpt As TechnologySuboption, viewMgr As ResultViewManager,
                       extractor As IUpgradeMapProviderExtractor, desc As String, trueIfPresent As Boolean)
            MyBase.New(name, subOpt, viewMgr, extractor, desc, trueIfPresent)

            PointIndex = ptNum
        End Sub

    End Class

    ''' <summary>
    ''' For each option, the equivalent option found in each solver run's upgrade maps; FindOption
    ''' fills it lazily, and ReloadTecOptHistogram does not clear it.
    ''' </summary>
    Private ReadOnly _optionCache As UIDDictionary(Of TechnologyOption, Dictionary(Of SolverRunInfo, TechnologyOption)) =
    New UIDDictionary(Of TechnologyOption, Dictionary(Of SolverRunInfo, TechnologyOption))(10)
    Private ReadOnly _varCache As UIDDictionary(Of TechnologyVariable, Dictionary(Of SolverRunInfo, TechnologyVariable)) =
    New UIDDictionary(Of TechnologyVariable, Dictionary(Of SolverRunInfo, TechnologyVariable))(10)
    Private ReadOnly _controlProxy As ControlProxy
    ''' <summary>
    ''' Maps each charted option to its section zone. It is rebuilt on every reload and used by
    ''' SectionColor, by colour preservation and by the tooltip's reverse lookup from zone to
    ''' option.
    ''' </summary>
    Private _sectionCache As UIDDictionary(Of TechnologyOption, AlarmZone) =
    New UIDDictionary(Of TechnologyOption, AlarmZone)(16)
    ''' <summary>
    ''' Set by ReloadTecOptHistogram and consumed at idle time, because zone labels are built only
    ''' after the chart has been refreshed.
    ''' </summary>
    Private Property NeedsZoneLabels As Boolean = False
    ''' <summary>
    ''' Deferred request to re-place the zone and data labels on the next idle pass.
    ''' </summary>
    Private Property NeedsLabelPositioning As Boolean = False
    ''' <summary>
    ''' Keys compare by reference, so each zone object maps only to the label made for it.
    ''' </summary>
    Private _zoneLabelMap As New Dictionary(Of AlarmZone, Label)(24, ReferenceEqualityComparer(Of AlarmZone).INSTANCE)
    ''' <summary>
    ''' Indexed like the series points: a PointMeta for each bar and Nothing for each hole point
    ''' between sections. A point index from a hit test can therefore index this list directly.
    ''' </summary>
    Private _pointInfo As New List(Of PointMeta)(36)
    ''' <summary>
    ''' The single highlight filter this control currently has on the view manager, or Nothing.
    ''' </summary>
    Private _hilFilter As SpecificSuboptionFilter = Nothing

    Public Sub RefreshLayout()
        ' Only flags the work; the labels move on the next OnApplicationIdle.
        NeedsLabelPositioning = True
    End Sub

    Public Overrides Sub RefreshContents()
        MyBase.RefreshContents()
        ReloadTecOptHistogram()
    End Sub

    Public Property ShowSuboptionLabels As Boolean
        Get
            Return _controlProxy.ShowSuboptionLabels
        End Get
        Set(showLabels As Boolean)
            ' The flag applied is read back from _controlProxy through the getter. Zone labels,
            ' found through _zoneLabelMap, are left alone and only point labels change.
            For Each dataLbl As Label In chrtData.ChartLabels.LabelsCollection
                If Not _zoneLabelMap.Values.Contains(dataLbl) Then dataLbl.Visible = ShowSuboptionLabels
            Next
            ' Labels that become visible are placed at once, since their stored positions may be
            ' stale.
            If ShowSuboptionLabels Then PositionDataLabels()
        End Set
    End Property
    Public Sub ClearHighlightFilters()
        RemoveHighlightFilter()
    End Sub

    ''' <summary>
    ''' For an option that has no section in the current chart, Get returns Color.Empty and Set does
    ''' nothing.
    ''' </summary>
    Default Public Property SectionColor(forTecOpt As TechnologyOption) As Color
        Get
            Dim lastSection As AlarmZone = Nothing
            If _sectionCache.TryGetValue(forTecOpt, lastSection) Then Return lastSection.BackColor
            Return Color.Empty
        End Get
        Set(value As Color)
            Dim lastSection As AlarmZone = Nothing
            If _sectionCache.TryGetValue(forTecOpt, lastSection) Then lastSection.BackColor = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Get rid of pre-defined data.
        With chrtData.ChartGroups.Group0.ChartData.SeriesList(0)
            ' Clears the designer's sample points so the series is empty before the first reload.
            .X.Clear()
            .Y.Clear()
        End With
    End Sub

    Protected Overrides Sub OnApplicationIdle()
        MyBase.OnApplicationIdle()

        ' Zone labels are added before positioning. AddAlarmZoneLabels sets NeedsLabelPositioning
        ' again, so the new labels are placed in this same pass.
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

    Protected Sub ReloadTecOptHistogram()
        Dim checkedOpts = CheckedOptions

        'Preserve current colors.
        Dim checkedColorDict = If(checkedOpts.Count > 0, ExtractColors(), Nothing)
        _sectionCache.Clear()
        _pointInfo.Clear()

        ' With nothing checked, the series, zones and labels from the previous reload stay on the
        ' chart; only the caches are emptied.
        If checkedOpts.Count = 0 Then Return

        'Retrieve the series into the default group.
        Dim series = chrtData.ChartGroups.Group0.ChartData.SeriesList(0)

        Dim singleColorOnly = _controlProxy.ShowSingleSuboptions
        Dim showBaselines = _controlProxy.ShowBaselineSuboptions
        Dim numVisibleSols As Integer = myViewMgr.NumVisibleSolutions

        ' This first pass counts sections and bars so the point array and label capacity can be
        ' sized. An option's bars count only when single-suboption display is on or it has more
        ' than one usable suboption.
        Dim numSecs As Integer = 0
        Dim numSubOpts As Integer = 0
        For Each tecOpt In checkedOpts
            Dim possibleUsable As Integer = CountUsableSuboptions(tecOpt, showBaselines)
            If singleColorOnly OrElse possibleUsable > 1 Then
                numSubOpts += possibleUsable
                numSecs += 1
            End If
        Next tecOpt

        chrtData.BeginUpdate()
        Dim ptNum As Integer = 0
        Dim colorIndex As Integer = 0
        Dim numColors As Integer = _controlProxy.SectionColors.Length
        Dim numPoints As Integer = 0
        With series
            'Reset ALL series assigned point values to default (0)
            Dim xVals = .X, yVals = .Y
            xVals.Clear()
            yVals.Clear()

            ' Each section's bars plus one hole between neighbouring sections. For sections of 3
            ' and 2 bars this gives 3 + 2 + 2 − 1 = 4 + 2 = 6 points.
            numPoints = If(myViewMgr Is Nothing, 0, numSubOpts + numSecs - 1)
            .PointData.Length = numPoints

            Dim bars = chrtData.ChartArea.PlotArea.AlarmZones
            bars.Clear()
            _zoneLabelMap.Clear()

            Dim datLabels = chrtData.ChartLabels.LabelsCollection
            datLabels.Clear()
            ' Room for one label per point plus one per section, for the zone labels added later.
            datLabels.Capacity = .PointData.Length + numSecs

            ' When any two options share a StringID, every section name is prefixed with its
            ' owner's StringID.
            Dim namesAlwaysFull = TestNeedFullNames()
            For Each tecOpt In checkedOpts
                ' NearExtent of this option's zone: half a unit left of its first bar, which sits
                ' at x = ptNum + 1.
                Dim yPos As Double = ptNum + 0.5

                ' An option that fails this test still gets a zone but no bars. Its NearExtent and
                ' FarExtent are then both ptNum + 0.5, so the zone has zero width.
                Dim useGap As Boolean = singleColorOnly OrElse CountUsableSuboptions(tecOpt, showBaselines) > 1
                If useGap Then
                    For Each subOpt In tecOpt.SelectedSuboptions
                        ' Each suboption is tested again, so only those counted by
                        ' CountUsableSuboptions become bars.
                        If Not IsUsable(subOpt, showBaselines) Then Continue For
                        Dim val As Double = ComputeUseDataValue(subOpt)

                        ' X values are one-based: point index 0 is drawn at x = 1.
                        ' PositionDataLabels uses the same ptNum + 1 mapping.
                        xVals(ptNum) = ptNum + 1
                        yVals(ptNum) = val

                        Dim dataLbl = datLabels.AddNewLabel()
                        dataLbl.Visible = ShowSuboptionLabels

                        ' Added in the same order as the points, which keeps each _pointInfo index
                        ' equal to its point index.
                        _pointInfo.Add(New PointMeta(subOpt, dataLbl))

                        dataLbl.Text = subOpt.StringID
                        ' Attaches the label to this data point; PositionDataLabels later reads
                        ' PointIndex back to find the bar's pixel position.
                        With dataLbl.AttachMethodData
                            .GroupIndex = 0
                            .PointIndex = ptNum
                            .SeriesIndex = 0
                        End With

                        ptNum += 1
                    Next subOpt
                End If

                Dim clr As Color = Color.Empty

                ' An option that was not in the previous chart takes the next palette colour,
                ' cycling with Mod. With 4 colours, the fifth new option reuses the first colour.
                If Not checkedColorDict.TryGetValue(tecOpt, clr) Then
                    clr = _controlProxy.SectionColors(colorIndex)
                    colorIndex = (colorIndex + 1) Mod numColors
                End If

                Dim lastSec = bars.AddNewZone

                lastSec.Name = If(namesAlwaysFull, tecOpt.Owner.StringID & "/" & tecOpt.StringID, tecOpt.StringID)
                lastSec.BackColor = clr
                lastSec.Shape = AlarmZoneShapeEnum.Rectangle
                lastSec.LowerExtent = 0
                ' Worked example: bars at points 0–2 (x = 1–3) give NearExtent 0.5 and FarExtent
                ' 3.5, so the zone covers exactly those three bars.
                lastSec.FarExtent = ptNum + 0.5
                lastSec.NearExtent = yPos
                lastSec.Visible = True

                _sectionCache.Add(tecOpt, lastSec)

                ' The hole point after the section takes the chart's Hole value as Y, so no bar is
                ' drawn for it. Its _pointInfo entry is Nothing, so hovering it shows no tooltip
                ' and installs no filter.
                If useGap Then
                    xVals(ptNum) = ptNum + 1
                    yVals(ptNum) = chrtData.ChartGroups.Group0.ChartData.Hole
                    _pointInfo.Add(Nothing)
                    ptNum += 1
                End If
            Next tecOpt
        End With

        With chrtData.ChartArea.AxisX.ScrollBar
            .Min = 0
            .Max = numPoints + 1 'Adjusting for "max" == "first invisible point."
        End With

        ' Zone labels need pixel coordinates from a laid-out chart, so they are deferred to
        ' OnApplicationIdle after the refresh below.
        NeedsZoneLabels = True

        'This should cause the labels to be added at idle time.
        chrtData.Refresh()

        NeedsLabelPositioning = True

        chrtData.EndUpdate()
    End Sub

    ''' <summary>
    ''' Scans all options, not only the checked ones, so section names do not change as options are
    ''' checked or unchecked. Returns True at the first repeated StringID.
    ''' </summary>
    Private Function TestNeedFullNames() As Boolean
        Dim seenStrIDs As New HashSet(Of String)(AllOptions.Count)
        For Each checkedOpt In AllOptions
            If seenStrIDs.Contains(checkedOpt.StringID) Then Return True
            seenStrIDs.Add(checkedOpt.StringID)
        Next
        Return False
    End Function

#Region "Label zone-ing and positioning"
    'Add labels corresponding to the barriers.
    Protected Sub AddAlarmZoneLabels()
        ' Adds one bold, bordered label per zone, with the zone's name as text, and records it in
        ' _zoneLabelMap. Its position is set later by PositionAlarmZoneLabels, hence the flag at
        ' the end.
        Dim zones = chrtData.ChartArea.PlotArea.AlarmZones
        Dim labels = chrtData.ChartLabels.LabelsCollection
        chrtData.BeginUpdate()
        For Each alarm As AlarmZone In zones
            'Make one under each barrier.
            Dim coordX1 As Integer = 0
            Dim coordY1 As Integer = 0
            chrtData.ChartGroups.Group0.DataCoordToCoord(alarm.NearExtent, 0, coordX1, coordY1)
            Dim coordX2 As Integer = 0
            Dim coordY2 As Integer = 0
            chrtData.ChartGroups.Group0.DataCoordToCoord(alarm.FarExtent, 0, coordX2, coordY2)

            Dim lastLabel = labels.AddNewLabel()
            lastLabel.Text = alarm.Name
            lastLabel.Style.HorizontalAlignment = AlignHorzEnum.Far
            lastLabel.Style.VerticalAlignment = AlignVertEnum.Center
            lastLabel.Style.Font = New Font("Arial", 6, FontStyle.Bold)
            lastLabel.Style.Border.BorderStyle = BorderStyleEnum.Solid
            lastLabel.Visible = True
            _zoneLabelMap(alarm) = lastLabel
        Next alarm

        chrtData.EndUpdate()

        NeedsLabelPositioning = True
    End Sub

    'Set positions for each data label (point label)
    Protected Sub PositionDataLabels()
        ' While labels are hidden their positions are not updated; the ShowSuboptionLabels setter
        ' calls this again when they are turned on.
        If Not ShowSuboptionLabels Then Return

        Dim series = chrtData.ChartGroups.Group0.ChartData.SeriesList
        If series.Count = 0 Then Return

        Dim xAxis = chrtData.ChartArea.AxisX
        Dim plot = chrtData.ChartArea.PlotArea

        Dim ptPlotAreaBeginX As Integer = plot.Location.X
        Dim ptPlotAreaEndX As Integer = plot.Location.X + plot.Size.Width
        ' The plot rectangle widened by 2 pixels on every side. A label is shown only when its
        ' bar's x falls inside it, which hides labels of bars scrolled out of view but keeps those
        ' on the edge.
        Dim vizPlotArea As New Rectangle(plot.Location - New Size(2, 2), plot.Size + New Size(4, 4))

        chrtData.BeginUpdate()

        For Each ptInfo In _pointInfo
            ' Hole points have no label.
            If ptInfo Is Nothing Then Continue For

            Dim dataLabel = ptInfo.Label
            Dim subOpt = ptInfo.Suboption

            'Retrieve screen coords for the datum matching this label
            Dim ptNum As Integer = dataLabel.AttachMethodData.PointIndex
            Dim coordX As Integer = 0
            Dim coordY As Integer = 0
            ' Pixel position of the bar's base: x = ptNum + 1 matches the X values set in
            ' ReloadTecOptHistogram, and y = 0 is the bottom of the axis.
            chrtData.ChartGroups.Group0.DataCoordToCoord(ptNum + 1, 0, coordX, coordY)
            'Place suboption name directly above the data point.
            dataLabel.AttachMethod = AttachMethodEnum.Coordinate
            With dataLabel.AttachMethodData
                .X = coordX
                ' Four pixels above the base. With the 270-degree rotation and north compass
                ' below, the text runs upward from the bar's foot.
                .Y = coordY - 4
            End With
            'Reset datalabel visibility relative to this point's visibility status.
            dataLabel.Visible = coordX >= vizPlotArea.Left AndAlso coordX <= vizPlotArea.Right
            dataLabel.Style.Rotation = RotationEnum.Rotate270
            dataLabel.Compass = LabelCompassEnum.North
        Next

        chrtData.EndUpdate()
    End Sub

    Protected Sub PositionAlarmZoneLabels()
        Dim tempX As Integer = 0
        Dim y As Integer = 0
        ' Pixel y of the top of the Y axis; every zone label is placed just above it.
        Dim retVal = chrtData.ChartGroups.Group0.DataCoordToCoord(0, chrtData.ChartArea.AxisY.Max, tempX, y)

        Dim zones = chrtData.ChartArea.PlotArea.AlarmZones
        Dim labels = chrtData.ChartLabels.LabelsCollection

        Dim xAxis = chrtData.ChartArea.AxisX
        Dim yAxis = chrtData.ChartArea.AxisY

        chrtData.BeginUpdate()

        For Each entry In _zoneLabelMap
            Dim alarm = entry.Key
            ' Each zone is stretched to the current Y maximum, so sections span the full height
            ' after the axis changes.
            alarm.UpperExtent = yAxis.Max

            Dim lbl = entry.Value
            ' Labels of zones lying wholly outside the visible X range are hidden and skipped.
            lbl.Visible = IsCurrentlyVisible(alarm)
            If Not lbl.Visible Then Continue For

            Dim coordX1 As Integer = 0
            Dim coordY1 As Integer = 0
            Dim coordX2 As Integer = 0
            Dim coordY2 As Integer = 0

            ' Extents are clamped to the visible axis range, so a partly scrolled-out zone gets a
            ' label only as wide as its visible part.
            chrtData.ChartGroups.Group0.DataCoordToCoord(Math.Max(xAxis.Min, alarm.NearExtent), 0, coordX1, coordY1)
            chrtData.ChartGroups.Group0.DataCoordToCoord(Math.Min(xAxis.Max, alarm.FarExtent), 0, coordX2, coordY2)

            lbl.AttachMethod = AttachMethodEnum.Coordinate
            lbl.AttachMethodData.X = coordX1
            lbl.Size = New Size(coordX2 - coordX1, lbl.Size.Height)
            ' Puts the label half its height plus 2 pixels above the top of the plot.
            lbl.AttachMethodData.Y = y - ((lbl.Size.Height / 2.0) + 2)
        Next

        chrtData.EndUpdate()
    End Sub
#End Region 'Label zone-ing and positioning

#Region "GUI Event handlers"
    ''' <summary>
    ''' Repositions at once and again at the next idle pass, after the chart has settled.
    ''' </summary>
    Private Sub chrtData_AxisScroll(sender As Object, e As AxisScrollEventArgs) Handles chrtData.AxisScroll
        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True
    End Sub

    Private Sub chrtData_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles chrtData.MouseMove
        Dim evLoc As Point = e.Location
        Dim grp = chrtData.ChartGroups.Group0

        ' The tooltip is cleared first, and the highlight is updated before the new tooltip is
        ' chosen.
        SetTooltip("")
        ManageHighlightFilter(evLoc)
        ManageTooltip(evLoc)
    End Sub

    Private Sub ManageTooltip(loc As Point)
        Dim barHit = AlarmZoneAt(loc)
        Dim ptDat = DataPointAt(loc)
        ' A bar hit takes precedence over the section zone the bar sits in.
        Dim ptHit = (ptDat.Item2 >= 0)
        Dim barZoneHit = (barHit IsNot Nothing)

        If ptHit Then
            Dim ptInfo = _pointInfo(ptDat.Item2)
            ' Hole points have Nothing in _pointInfo, so the suboption overload falls back to an
            ' empty tooltip.
            Dim subOpt = ptInfo?.Suboption
            SetTooltip(subOpt)
        ElseIf barZoneHit Then
            Dim tecOpt As TechnologyOption = Nothing
            ' Linear reverse lookup by reference, to find which option the hit zone belongs to.
            For Each entry In _sectionCache
                If entry.Value Is barHit Then
                    tecOpt = entry.Key
                    Exit For
                End If
            Next
            SetTooltip(tecOpt)
        Else
            SetTooltip("")
        End If
    End Sub

    Private Sub ManageHighlightFilter(loc As Point)
        Dim grp = chrtData.ChartGroups.Group0
        Dim ptDat = DataPointAt(loc)
        Dim ptHit = (ptDat.Item2 >= 0)

        ' The filter is removed when the cursor is off every bar, over a hole point, or above the
        ' bar's top.
        If Not ptHit Then
            RemoveHighlightFilter()
            Return
        End If

        Dim ptInfo = _pointInfo(ptDat.Item2)
        If ptInfo Is Nothing Then
            RemoveHighlightFilter()
            Return
        End If

        Dim y As Double = 0
        Dim x As Double = 0
        grp.CoordToDataCoord(loc.X, loc.Y, x, y)

        If y >= CDbl(grp.ChartData.SeriesList(0).Y(ptDat.Item2)) Then
            RemoveHighlightFilter()
            Return
        End If

        Dim subOpt = ptInfo.Suboption
        If subOpt Is Nothing Then Return

        InstallHighlightFilter(subOpt, ptDat.Item2)
    End Sub

    ''' <summary>
    ''' Keeps the existing filter while the cursor stays on the same point index; any other point
    ''' replaces it. At most one filter from this control is therefore in the view manager at a
    ''' time.
    ''' </summary>
    Private Sub InstallHighlightFilter(subOpt As TechnologySuboption, pointIndex As Integer)
        'Uninstall existing filter with a different period.
        If _hilFilter IsNot Nothing AndAlso _hilFilter.PointIndex = pointIndex Then Return 'Not so fast, chum.
        RemoveHighlightFilter()

        _hilFilter = New SpecificSuboptionFilter("Solutions that use " & subOpt.GetTypeAndIDString() & " in any selected time period.", pointIndex,
                                                subOpt, myViewMgr, FindExtractor(subOpt.Option), "", True)
        myViewMgr.HighlightFilters.Add(_hilFilter)
    End Sub

    Private ReadOnly Property AlarmZoneAt(clientLoc As Point) As AlarmZone
        Get
            ' Only hits inside the plot area count; anything else yields Nothing.
            Dim rgn = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)
            If rgn <> ChartRegionEnum.PlotArea Then Return Nothing

            Dim zones = chrtData.ChartArea.PlotArea.AlarmZones
            Return zones.AlarmZoneAtCoord(clientLoc.X, clientLoc.Y)
        End Get
    End Property

    ''' <summary>
    ''' Returns (series, point) for the bar under the cursor, or (-1, -1). Outside the plot area, a
    ''' cursor below y = −0.01 in data units is rejected at once. A hit must also have subNum 0 and
    ''' lie at or below the top of that bar, so empty space above a short bar does not count.
    ''' </summary>
    Private ReadOnly Property DataPointAt(clientLoc As Point) As (seriesNum As Integer, ptNum As Integer)
        Get
            Dim grp = chrtData.ChartGroups.Group0
            Dim rgn = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)
            Dim x As Double = 0
            Dim y As Double = 0
            Dim wasXYOK = grp.CoordToDataCoord(clientLoc.X, clientLoc.Y, x, y)

            If rgn <> ChartRegionEnum.PlotArea AndAlso y < -0.01 Then Return (-1, -1)

            Dim seriesNum = -1
            Dim ptNum = -1
            Dim subNum = -1
            If grp.CoordToDataIndex(clientLoc.X, clientLoc.Y, CoordinateFocusEnum.XandYCoord, seriesNum, ptNum, subNum) AndAlso subNum = 0 Then
                If y <= CDbl(grp.ChartData.SeriesList(0).Y(ptNum)) Then
                    Return (seriesNum, ptNum)
                End If
            End If
            Return (-1, -1)
        End Get
    End Property

    Private Sub SetTooltip(tecOpt As TechnologyOption)
        If tecOpt Is Nothing Then
            SetTooltip("")
            Return
        End If

        ' Notes are converted to plain text and, if not empty, appended after a blank line below
        ' the bold heading.
        Dim descr As String = PlainTextify(tecOpt.Notes)

        Dim descPhrase As String = String.Empty
        If Not String.IsNullOrEmpty(descr) Then
            descPhrase = Environment.NewLine & Environment.NewLine & descr
        End If

        SetTooltip(HTML.Bold(EachWordUpper(tecOpt.GetTypeAndIDString()), True) & HTMLify(descPhrase, True))
    End Sub

    ''' <summary>
    ''' True when the chart maps the location to a data index with subNum 0; unlike DataPointAt, the
    ''' bar's height is not checked.
    ''' </summary>
    Private ReadOnly Property IsOnPoint(clientLoc As Point) As Boolean
        Get
            Dim seriesNum As Integer = -1, ptNum As Integer = -1, subNum As Integer = -1
            Dim grp = chrtData.ChartGroups.Group0
            Return grp.CoordToDataIndex(clientLoc.X, clientLoc.Y, CoordinateFocusEnum.XandYCoord, seriesNum, ptNum, subNum) AndAlso
               subNum = 0
        End Get
    End Property

    Private Sub SetTooltip(subOpt As TechnologySuboption)
        If subOpt Is Nothing Then
            SetTooltip("")
            Return
        End If

        ' The bar's value, converted with CInt, is passed as the count to MakePluralPhrase.
        Dim val As Integer = CInt(ComputeUseDataValue(subOpt))

        Dim descr As String = PlainTextify(subOpt.Notes)

        Dim descPhrase As String = String.Empty
        If Not String.IsNullOrEmpty(descr) Then
            descPhrase = Environment.NewLine & Environment.NewLine & descr
        End If

        SetTooltip(HTML.Bold(subOpt.StringID, True) & HTMLify(": in " & MakePluralPhrase(" solution", val, False, True) & "." & descPhrase, True))
    End Sub

    Private Sub SetTooltip(txt As String)
        toolTip.SetToolTip(chrtData, txt)
    End Sub
#End Region 'GUI event handlers

#Region "Chart functions"
    ''' <summary>
    ''' A snapshot of each section's current colour keyed by option, taken before _sectionCache is
    ''' cleared.
    ''' </summary>
    Private Function ExtractColors() As UIDDictionary(Of TechnologyOption, Color)
        Dim result As New UIDDictionary(Of TechnologyOption, Color)(_sectionCache.Count)

        For Each entry In _sectionCache
            result.Add(entry.Key, entry.Value.BackColor)
        Next

        Return result
    End Function

    Private Function CountUsableSuboptions(tecOpt As TechnologyOption, showBaselines As Boolean) As Integer
        Dim result As Integer = 0

        For Each subOpt In tecOpt.SelectedSuboptions
            If IsUsable(subOpt, showBaselines) Then result += 1
        Next subOpt

        Return result
    End Function

    ''' <summary>
    ''' A suboption is usable when it is selected, is not a baseline suboption unless baselines are
    ''' shown, and has UsabilityProbability above zero at the lower bound of at least one selected
    ''' time period. With no selected periods it is never usable.
    ''' </summary>
    Private Function IsUsable(subOpt As TechnologySuboption, Optional showBaselines As Boolean = True) As Boolean
        If Not subOpt.IsSelected OrElse (Not showBaselines AndAlso subOpt.IsBaselineSuboption) Then Return False

        For Each prd In myViewMgr.SelectedTimePeriods
            If subOpt.UsabilityProbability(prd.Lower) > 0 Then Return True
        Next prd

        Return False
    End Function

    ''' <summary>
    ''' Uses the view type chosen on _controlProxy.
    ''' </summary>
    Private Function ComputeUseDataValue(subOpt As TechnologySuboption) As Double
        Return ComputeUseDataValue(subOpt, _controlProxy.ViewType)
    End Function

    ''' <summary>
    ''' Computes one bar's value. Which solutions are counted depends on the proxy's DataType: all
    ''' current, visible only, or otherwise selected. The result is 0 when there are no selected
    ''' periods or no such solutions.
    ''' </summary>
    Private Function ComputeUseDataValue(subOpt As TechnologySuboption, viewType As ViewTypeEnum) As Double
        Dim selPeriods = myViewMgr.SelectedTimePeriods
        Dim periodSum As Integer = selPeriods.Count

        If periodSum = 0 Then Return 0

        Dim tecOpt = subOpt.Option

        'If i'm not raw freq, measure freq.
        'If I'm not allsolve, how many sols is this based on?
        Dim solMultSum As Integer = 0
        Dim solKVPs As IEnumerable(Of KeyValuePair(Of SolverRunInfo, IReadOnlyCollection(Of SOSUpgradeConfiguration))) = Nothing

        If _controlProxy.DataType = DataTypeEnum.All Then
            solKVPs = myViewMgr.AllCurrentViewSolutions
            solMultSum = myViewMgr.NumCurrentSolutions
        ElseIf _controlProxy.DataType = DataTypeEnum.VisibleOnly Then
            solKVPs = myViewMgr.AllCurrentVisibleViewSolutions
            solMultSum = myViewMgr.NumVisibleSolutions
        Else
            solKVPs = myViewMgr.AllCurrentSelectedViewSolutions
            solMultSum = myViewMgr.NumSelectedSolutions
        End If

        If solMultSum = 0 Then Return 0

        Dim rawFreq As Double = 0

        ' Each entry is a solver run with its upgrade configurations. The option is mapped to that
        ' run's equivalent, found from its first configuration; runs with no configurations or no
        ' equivalent are skipped.
        For Each solKVP In solKVPs
            'Correct freq charts to respect tecopt identity across upgrade configs
            Dim realTecOpt As TechnologyOption =
                    If((solKVP.Value.Count = 0), Nothing, FindOption(tecOpt, solKVP.Key, solKVP.Value.First()))

            If realTecOpt Is Nothing Then Continue For

            Select Case viewType
                Case ViewTypeEnum.Unweighted, ViewTypeEnum.TimeWeighted
                    ' Unweighted counts each configuration once if the suboption is used in any
                    ' selected period; time-weighted counts every matching period. With 3 periods,
                    ' a configuration using the suboption in 2 of them adds 1 unweighted and 2
                    ' time-weighted.
                    Dim allOfOne As Boolean = viewType = ViewTypeEnum.Unweighted

                    For Each upCfg In solKVP.Value
                        Dim upgMapPrv = FindExtractor(realTecOpt).UpgradeMapProvider(upCfg)
                        Dim udt = upgMapPrv.GetBaseUpgradeMap(realTecOpt)

                        For Each prd In selPeriods
                            ' The single-line If applies to both statements, and Exit For leaves
                            ' only the period loop, moving on to the next configuration.
                            If udt.ContainsKey(prd) AndAlso udt(prd).NonGUIDEquals(subOpt) Then rawFreq += 1 : If allOfOne Then Exit For
                        Next prd
                    Next upCfg
                Case ViewTypeEnum.TimeWeightedPercentage
                    ' Percentages recompute the full count and return from inside the loop at the
                    ' first run that maps the option. For example, 6 time-weighted uses over 4
                    ' solutions and 3 periods give 6 / (4 × 3) = 0.5, and 3 unweighted uses over 4
                    ' solutions give 0.75.
                    Return ComputeUseDataValue(subOpt, ViewTypeEnum.TimeWeighted) / (solMultSum * periodSum)
                Case ViewTypeEnum.UnweightedPercentage
                    Return ComputeUseDataValue(subOpt, ViewTypeEnum.Unweighted) / solMultSum
            End Select
        Next solKVP

        Return rawFreq
    End Function

    Private Sub chrtData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles chrtData.Resize
        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True
    End Sub

    ''' <summary>
    ''' Chooses the extractor by the option's concrete type: an SOSTechnologyOption gets one built
    ''' on its SystemOfSystems, and a ModelTechnologyOption gets one built on its Model. Any other
    ''' type yields Nothing, and each call builds a new extractor.
    ''' </summary>
    Private Function FindExtractor(searchOpt As TechnologyOption) As IUpgradeMapProviderExtractor
        Dim sosOpt = TryCast(searchOpt, SOSTechnologyOption)
        If Not (sosOpt Is Nothing) Then Return New MultiSameSOSUpgradeMapProviderExtractor(sosOpt.SystemOfSystems)
        Dim modOpt = TryCast(searchOpt, ModelTechnologyOption)
        If Not (modOpt Is Nothing) Then Return New MultiSameModelUpgradeMapProviderExtractor(modOpt.Model)
        Return Nothing
    End Function

    ''' <summary>
    ''' Searches the configuration itself first, then each of its model upgrade configurations, and
    ''' returns the first equivalent found.
    ''' </summary>
    Private Function FindOption(searchOpt As TechnologyOption, sri As SolverRunInfo, upgConfig As SOSUpgradeConfiguration) As TechnologyOption
        Dim sysOfSys = myViewMgr.SystemOfSystems

        Dim firstTry As TechnologyOption = FindOption(searchOpt, sri, DirectCast(upgConfig, IUpgradeMapProvider))
        If Not (firstTry Is Nothing) Then Return firstTry

        For Each modUpgCfg In upgConfig.ModelUpgradeConfigs.Values
            firstTry = FindOption(searchOpt, sri, DirectCast(modUpgCfg, IUpgradeMapProvider))
            If Not (firstTry Is Nothing) Then Return firstTry
        Next modUpgCfg

        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the base option equal to searchOpt, ignoring GUIDs, whose owner matches the same way.
    ''' Results are cached per option and solver run. Only hits are cached, so a miss scans again,
    ''' and once a run has a cached hit it is returned whichever provider is passed.
    ''' </summary>
    Private Function FindOption(searchOpt As TechnologyOption, sri As SolverRunInfo, ump As IUpgradeMapProvider) As TechnologyOption
        If ump Is Nothing Then Return Nothing
        Dim searchDict As Dictionary(Of SolverRunInfo, TechnologyOption) = Nothing

        If Not _optionCache.TryGetValue(searchOpt, searchDict) Then
            searchDict = New UIDDictionary(Of SolverRunInfo, TechnologyOption)(10)
            _optionCache.Add(searchOpt, searchDict)
        End If

        Dim cachedOpt As TechnologyOption = Nothing

        If searchDict.TryGetValue(sri, cachedOpt) Then Return cachedOpt

        For Each opt In ump.GetAllBaseOptions()
            If opt.NonGUIDEquals(searchOpt) AndAlso (opt.Owner.NonGUIDEquals(searchOpt.Owner)) Then
                searchDict.Add(sri, opt)
                Return opt
            End If
        Next opt

        Return Nothing
    End Function

    Private Sub RemoveHighlightFilter()
        ' Does nothing when no filter is installed, so it can be called on every mouse move.
        If _hilFilter Is Nothing Then Return

        myViewMgr.HighlightFilters.Remove(_hilFilter)
        _hilFilter = Nothing
    End Sub

    ''' <summary>
    ''' Leaving the control drops the highlight, so it does not stay on after the cursor has gone.
    ''' </summary>
    Private Sub me_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
        RemoveHighlightFilter()
    End Sub

    Private Sub chrtData_Transform(sender As Object, e As TransformEventArgs) Handles chrtData.Transform
        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True
    End Sub

    Private Function IsCurrentlyVisible(zone As AlarmZone) As Boolean
        Dim xAxis = chrtData.ChartArea.AxisX

        ' The comparisons are strict, so a zone that only touches an axis edge counts as not
        ' visible.
        Return zone.NearExtent < xAxis.Max AndAlso zone.FarExtent > xAxis.Min
    End Function

    Private Sub me_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        ' Becoming visible requests repositioning; hiding the control cancels any pending request.
        NeedsLabelPositioning = Visible
    End Sub
#End Region 'Chart functions

#Region "Constructors"
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' _controlProxy is ReadOnly and set only here. The chart's settings (view type, data type,
    ''' palette, label and baseline flags) are all read from it.
    ''' </summary>
    Public Sub New(viewMgr As ResultViewManager, controlProx As ControlProxy)
        MyBase.New(viewMgr)
        _controlProxy = controlProx
        InitializeComponent()
    End Sub

#End Region 'Constructors

End Class
