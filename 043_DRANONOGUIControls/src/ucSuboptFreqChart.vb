' Draws a histogram of how often each selected suboption of a set of technology options is used
' across the view manager's solver solutions. The chart uses one data series and one bar per
' usable suboption, and each option becomes a colored alarm-zone section. A hole point separates
' one section from the next. The indexes in _ptMetaData match the chart's point indexes, so
' tooltips and highlight filters can map a bar back to its suboption. Label creation and placement
' are deferred through the NeedsZoneLabels and NeedsLabelPositioning flags to Application.Idle.
' Scroll, resize and transform events also reposition the labels at once. Hovering a bar adds a
' highlight filter to the view manager, and leaving removes it.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1Chart
Imports DRANONO.UI
Imports System.Math
Imports DRANONO.UI.Charting
Imports DRANONO.JEGAFE.ManagedLibrary
Imports Common.Databinding
Imports Common.Util
Imports Common.Tuples

Partial Public Class ucSuboptFreqChart

    ''' <summary>
    ''' Repositioning is only scheduled here; the work happens on the next Application.Idle pass.
    ''' </summary>
    Public Sub RefreshLayout()
        NeedsLabelPositioning = True
    End Sub

    Public Sub RefreshContents()
        ' Reloads with the keys of _optionCache, which holds the options FindOption has been asked
        ' about in earlier use counts.
        ReloadTecOptHistogram(_optionCache.Keys)
    End Sub

    Public Sub RefreshContents(tecOpts As Common.Collections.IReadOnlyCollection(Of TechnologyOption))
        ReloadTecOptHistogram(tecOpts)
    End Sub

    ''' <summary>
    ''' The getter reads the control proxy. The setter applies the proxy's current setting to each
    ''' point label.
    ''' </summary>
    Public Property ShowSuboptionLabels As Boolean
        Get
            Return _controlProxy.ShowSuboptionLabels
        End Get
        Set(value As Boolean)
            ' Zone labels share the chart's label collection, so they are recognised through
            ' _zoneLabelMap and left visible.
            For Each lab As Label In chrtData.ChartLabels.LabelsCollection
                If Not _zoneLabelMap.Values.Contains(lab) Then
                    lab.Visible = ShowSuboptionLabels
                End If
            Next
            ' PositionDataLabels then hides any label whose anchor falls outside the plot area.
            If ShowSuboptionLabels Then PositionDataLabels()
        End Set
    End Property

    Public Sub ClearHighlightFilters()
        RemoveHighlightFilter()
    End Sub

    ''' <summary>
    ''' Returns Color.Empty for an option with no section, and setting it for such an option does
    ''' nothing. Because ExtractColors reads these zone colors before a reload, a color set here
    ''' carries over to the same option's new section.
    ''' </summary>
    Default Public Property SectionColor(forTecOpt As TechnologyOption) As Color
        Get
            Dim r As AlarmZone = Nothing
            If (_sectionCache.TryGetValue(forTecOpt, r)) Then
                Return r.BackColor
            End If
            Return Color.Empty
        End Get
        Set(value As Color)
            Dim r As AlarmZone = Nothing
            If (_sectionCache.TryGetValue(forTecOpt, r)) Then
                r.BackColor = value
            End If
        End Set
    End Property

#Region " Object Inventory "

    Protected WithEvents myViewMgr As ResultViewManager
    ''' <summary>
    ''' For each searched option, maps a solver run to the matching option found among that run's
    ''' base options. This memoizes FindOption.
    ''' </summary>
    Private ReadOnly _optionCache As UIDDictionary(Of TechnologyOption, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption))
    Private ReadOnly _varCache As UIDDictionary(Of TechnologyVariable, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyVariable))
    Private ReadOnly _controlProxy As ucSuboptFreqCharts.ControlProxy
    Private ReadOnly _extractor As IUpgradeMapProviderExtractor
    ''' <summary>
    ''' Rebuilt on every reload, with one zone per option passed in, whether or not its bars are
    ''' shown.
    ''' </summary>
    Private _sectionCache As UIDDictionary(Of TechnologyOption, AlarmZone)
    ''' <summary>
    ''' Set after a reload and consumed by application_Idle, which then creates one label per zone.
    ''' </summary>
    Private Property NeedsZoneLabels As Boolean
    Private Property NeedsLabelPositioning As Boolean
    ''' <summary>
    ''' Keyed by zone reference (see the constructor's comparer), so zones that compare equal are
    ''' still kept apart.
    ''' </summary>
    Private _zoneLabelMap As Common.Collections.Dictionary(Of AlarmZone, Label)
    ''' <summary>
    ''' Entry i describes chart point i. Entries for the gap points between sections are Nothing, so
    ''' callers must check for Nothing before use.
    ''' </summary>
    Private _ptMetaData As Common.Collections.List(Of PointMeta)
    ''' <summary>
    ''' The filter currently installed in myViewMgr.HighlightFilters, or Nothing when no bar is
    ''' highlighted.
    ''' </summary>
    Private _hilFilter As SpecificSuboptionFilter

#End Region


#Region " Load, Refresh, and Reload "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Drives the deferred label work in application_Idle.
        AddHandler Application.Idle, AddressOf application_Idle
    End Sub

    ''' <summary>
    ''' Clears all zones, labels and metadata, then rebuilds the series in two passes. The first
    ''' pass counts shown sections and their points to size the arrays. The second pass writes the
    ''' points, labels, zones and gaps. An empty input leaves the chart empty.
    ''' </summary>
    Protected Overridable Sub ReloadTecOptHistogram(tecOpts As IEnumerable(Of TechnologyOption))

        ' Colors are read before _sectionCache is cleared, so an option that was drawn before
        ' keeps its color.
        Dim ogColors As UIDDictionary(Of TechnologyOption, Color) = If(tecOpts.Count > 0, ExtractColors(), Nothing)

        _sectionCache.Clear()
        Dim alarmZones As AlarmZonesCollection = chrtData.ChartArea.PlotArea.AlarmZones
        _zoneLabelMap.Clear()
        alarmZones.Clear()
        Dim labels As LabelsCollection = chrtData.ChartLabels.LabelsCollection
        labels.Clear()
        _ptMetaData.Clear()

        ' The return comes after the clearing, so an empty option list leaves no stale zones or
        ' labels.
        If (tecOpts.Count = 0) Then Return


        Dim subOptSeries As ChartDataSeries = chrtData.ChartGroups.Group0.ChartData.SeriesList(0)

        Dim showSinOpts As Boolean = _controlProxy.ShowSingleSuboptions
        Dim showBaseSO As Boolean = _controlProxy.ShowBaselineSuboptions
        Dim numSols As Integer = myViewMgr.NumVisibleSolutions
        Dim nonSiSOListCount As Integer = 0
        Dim nonSiUseCount As Integer = 0
        For Each tecOpt As TechnologyOption In tecOpts
            Dim usableSuboptCount As Integer = CountUsableSuboptions(tecOpt, showBaseSO)
            ' A section is shown when single-suboption sections are allowed or it has at least two
            ' usable suboptions. Hidden sections add no points.
            If showSinOpts OrElse (usableSuboptCount > 1) Then
                nonSiUseCount += usableSuboptCount
                nonSiSOListCount += 1
            End If
        Next


        chrtData.BeginUpdate()

        ' clrCounter is the running point index across all sections. secCounter cycles through the
        ' fallback palette.
        Dim clrCounter As Integer = 0
        Dim secCounter As Integer = 0
        Dim secCnt As Integer = _controlProxy.SectionColors.Length

        Dim sosDim As ChartDataArray = subOptSeries.X
        Dim sosData As ChartDataArray = subOptSeries.Y

        sosDim.Clear()
        sosData.Clear()

        ' One point per usable suboption, plus one gap per shown section. Example:
        ' sections with 3 and 2 usable suboptions give 5 + 2 = 7.
        Dim pDataSize As Integer = If(myViewMgr Is Nothing, 0, nonSiUseCount + nonSiSOListCount)
        subOptSeries.PointData.Length = pDataSize
        ' The extra room covers the zone labels that AddAlarmZoneLabels adds later, one per shown
        ' section.
        labels.Capacity = subOptSeries.PointData.Length + nonSiSOListCount

        For Each tecOpt As TechnologyOption In tecOpts

            ' Point i is drawn at x = i + 1, so a section's first bar sits at clrCounter + 1 and
            ' the zone starts half a unit to its left. Example: clrCounter 4 puts the first bar at
            ' 5 and the zone edge at 4.5.
            Dim secStart As Double = clrCounter + 0.5

            Dim showSection As Boolean = (showSinOpts OrElse (CountUsableSuboptions(tecOpt, showBaseSO) > 1))
            If showSection Then
                For Each subOpt As TechnologySuboption In tecOpt.SelectedSuboptions
                    ' The same usability test that sized the arrays is applied here, so the number
                    ' of points written matches pDataSize.
                    If Not IsUsable(subOpt, showBaseSO) Then Continue For
                    Dim useDataVal As Double = ComputeUseDataValue(subOpt)
                    sosDim.Item(clrCounter) = (clrCounter + 1)
                    sosData.Item(clrCounter) = useDataVal

                    Dim ptLab As Label = labels.AddNewLabel()
                    ptLab.Visible = ShowSuboptionLabels
                    ' This is added at the same time as point clrCounter, which keeps _ptMetaData
                    ' aligned with point indexes.
                    _ptMetaData.Add(New PointMeta(subOpt, ptLab))

                    ptLab.Text = subOpt.StringID
                    ' Records the point index in AttachMethodData; PositionDataLabels later reads
                    ' it back to compute the pixel anchor.
                    Dim mData As AttachMethodData = ptLab.AttachMethodData
                    mData.GroupIndex = 0
                    mData.PointIndex = clrCounter
                    mData.SeriesIndex = 0
                    clrCounter += 1
                Next
            End If


            Dim iColor As Color = Color.Empty
            ' An option not present in the previous reload takes the next palette color, and Mod
            ' wraps the index around. Example: with 4 colors and secCounter 3, color 3 is used and
            ' secCounter returns to 0.
            If Not ogColors.TryGetValue(tecOpt, iColor) Then
                iColor = _controlProxy.SectionColors(secCounter)
                secCounter = (secCounter + 1) Mod secCnt
            End If
            ' The zone spans from half a unit before its first bar to half a unit after its last.
            ' Example: three bars at x 1 to 3 give near 0.5 and far 3.5. A hidden section gets a
            ' zone with equal near and far extents.
            Dim siZn As AlarmZone = alarmZones.AddNewZone()
            siZn.Name = tecOpt.StringID
            siZn.BackColor = iColor
            siZn.Shape = C1.Win.C1Chart.AlarmZoneShapeEnum.Rectangle
            siZn.LowerExtent = 0
            siZn.FarExtent = clrCounter + 0.5
            siZn.NearExtent = secStart
            siZn.Visible = True

            _sectionCache.Add(tecOpt, siZn)

            ' The gap point holds the chart's Hole value, so nothing is drawn there, and its
            ' Nothing metadata keeps later indexes aligned. Example: after bars at 1 to 3 the gap
            ' sits at x 4, and the next section starts at 4.5.
            If showSection Then
                sosDim.Item(clrCounter) = (clrCounter + 1)
                sosData.Item(clrCounter) = chrtData.ChartGroups.Group0.ChartData.Hole
                _ptMetaData.Add(Nothing)
                clrCounter += 1
            End If
        Next

        Dim sosxBar As AxisScrollBar = chrtData.ChartArea.AxisX.ScrollBar
        sosxBar.Min = 0
        ' pDataSize + 1 is the x of the last point, which lets the scroll range reach every bar.
        sosxBar.Max = pDataSize + 1

        ' Zone labels are created on the next Application.Idle pass. Data labels are placed now.
        NeedsZoneLabels = True
        PositionDataLabels()
        chrtData.Refresh()
        chrtData.EndUpdate()
    End Sub


    ''' <summary>
    ''' Adds one bold, centered, bordered label per zone, titled with the zone name. It records each
    ''' label in _zoneLabelMap, then asks for positioning, because the labels are placed only by
    ''' PositionAlarmZoneLabels.
    ''' </summary>
    Protected Sub AddAlarmZoneLabels()

        Dim alarmZones As AlarmZonesCollection = chrtData.ChartArea.PlotArea.AlarmZones
        Dim zoneLabels As LabelsCollection = chrtData.ChartLabels.LabelsCollection

        chrtData.BeginUpdate()

        For Each zone As AlarmZone In alarmZones
            Dim x1, y1, x2, y2 As Integer
            x1 = 0
            y1 = 0
            x2 = 0
            y2 = 0
            chrtData.ChartGroups.Group0.DataCoordToCoord(zone.NearExtent, 0, x1, y1)
            chrtData.ChartGroups.Group0.DataCoordToCoord(zone.FarExtent, 0, x2, y2)

            Dim zoneLabel As Label = zoneLabels.AddNewLabel()
            zoneLabel.Text = zone.Name
            zoneLabel.Style.HorizontalAlignment = Global.C1.Win.C1Chart.AlignHorzEnum.Center
            zoneLabel.Style.VerticalAlignment = C1.Win.C1Chart.AlignVertEnum.Top
            zoneLabel.Style.Font = New Font("Arial", 6, FontStyle.Bold)
            zoneLabel.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.Solid
            zoneLabel.Visible = True
            _zoneLabelMap(zone) = zoneLabel
        Next

        chrtData.EndUpdate()

        NeedsLabelPositioning = True
    End Sub

    ''' <summary>
    ''' Anchors each point label at the bottom of its bar. The test area is the plot area grown by 2
    ''' pixels on every side, so labels right on the plot edge stay visible.
    ''' </summary>
    Protected Sub PositionDataLabels()
        If Not ShowSuboptionLabels Then Return
        Dim seriesList As ChartDataSeriesCollection = chrtData.ChartGroups.Group0.ChartData.SeriesList
        If seriesList.Count = 0 Then Return
        Dim plotArea As PlotArea = chrtData.ChartArea.PlotArea
        Dim pArea As New Rectangle(plotArea.Location - New Size(2, 2), plotArea.Size + New Size(4, 4))
        Dim x As Integer = 0
        Dim y As Integer = 0

        chrtData.BeginUpdate()
        For Each metaD As PointMeta In _ptMetaData

            ' Skips gap points, which have no label.
            If metaD Is Nothing Then Continue For

            Dim ptLab As Label = metaD.Label
            Dim sOpt As TechnologySuboption = metaD.Suboption
            Dim ptInd As Integer = ptLab.AttachMethodData.PointIndex
            ' x = point index + 1 matches how ReloadTecOptHistogram places bars, and y = 0 puts
            ' the anchor on the baseline.
            chrtData.ChartGroups.Group0.DataCoordToCoord(ptInd + 1, 0, x, y)
            ptLab.AttachMethod = C1.Win.C1Chart.AttachMethodEnum.Coordinate
            With ptLab.AttachMethodData
                .X = x
                .Y = y
            End With
            ' Labels for bars scrolled out of view are hidden instead of being drawn outside the
            ' plot.
            ptLab.Visible = pArea.Contains(x, y)
            ptLab.Style.Rotation = C1.Win.C1Chart.RotationEnum.Rotate270
            ptLab.Compass = C1.Win.C1Chart.LabelCompassEnum.North
        Next
        chrtData.EndUpdate()
    End Sub

    ''' <summary>
    ''' Stretches each zone to the current y-axis maximum. It hides labels of zones outside the
    ''' visible x range, and otherwise sizes each label to the visible part of its zone and places
    ''' it just above the plot area.
    ''' </summary>
    Protected Sub PositionAlarmZoneLabels()

        Dim plotArea As PlotArea = chrtData.ChartArea.PlotArea
        Dim alarmZones As AlarmZonesCollection = plotArea.AlarmZones
        Dim zoneLabels As LabelsCollection = chrtData.ChartLabels.LabelsCollection
        Dim xAxis As Axis = chrtData.ChartArea.AxisX
        Dim yAxis As Axis = chrtData.ChartArea.AxisY
        Dim plotLoc As Point = plotArea.Location
        Dim labY As Integer = plotLoc.Y

        chrtData.BeginUpdate()
        For Each kvp As KeyValuePair(Of AlarmZone, Label) In _zoneLabelMap
            Dim zone As AlarmZone = kvp.Key

            ' Zones are created with no upper extent, so they are re-stretched here whenever the
            ' axis may have changed.
            zone.UpperExtent = yAxis.Max

            Dim zoneLabel As Label = kvp.Value
            zoneLabel.Visible = IsCurrentlyVisible(zone)
            If Not zoneLabel.Visible Then Continue For

            Dim x1, x2, y1, y2 As Integer
            x1 = 0
            y1 = 0
            x2 = 0
            y2 = 0
            ' Extents are clamped to the visible axis range, so a partly scrolled zone gets a
            ' label only as wide as what is shown. Example: a zone from 4.5 to 8.5 with axis
            ' minimum 6 starts its label at x 6.
            chrtData.ChartGroups.Group0.DataCoordToCoord(Max(xAxis.Min, zone.NearExtent), zone.UpperExtent, x1, y1)
            chrtData.ChartGroups.Group0.DataCoordToCoord(Min(xAxis.Max, zone.FarExtent), zone.UpperExtent, x2, y2)
            zoneLabel.AttachMethod = C1.Win.C1Chart.AttachMethodEnum.Coordinate
            With zoneLabel.AttachMethodData
                .X = x1
                ' The width must be set before Y is computed, and Y is set from the label's
                ' height: the label is centered half its height plus 2 pixels above the plot top.
                zoneLabel.Size = New Size(x2 - x1, zoneLabel.Size.Height)
                .Y = labY - zoneLabel.Size.Height / 2 - 2
            End With
        Next
        chrtData.EndUpdate()

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub chrtData_AxisScroll( _
            sender As System.Object, _
            e As C1.Win.C1Chart.AxisScrollEventArgs _
                ) Handles chrtData.AxisScroll
        ' Only horizontal scrolling moves zones and bars, so other axes are ignored. Positions
        ' update now and again at idle time, after the chart has settled.
        If (e.AxisId <> AxisIdEnum.X) Then Return

        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True

    End Sub

    ''' <summary>
    ''' Labels are created before they are positioned. AddAlarmZoneLabels sets
    ''' NeedsLabelPositioning, so new labels are placed in the same pass.
    ''' </summary>
    Private Sub application_Idle(ByVal sender As Object, ByVal args As EventArgs)
        If (NeedsZoneLabels) Then
            AddAlarmZoneLabels()
            NeedsZoneLabels = False
        End If
        If (NeedsLabelPositioning) Then
            PositionAlarmZoneLabels()
            PositionDataLabels()
            NeedsLabelPositioning = False
        End If
    End Sub

#End Region

#Region " Utility Functions "

    ''' <summary>
    ''' Counts with the same rule IsUsable applies during drawing, so section sizes and drawn points
    ''' agree.
    ''' </summary>
    Private Function CountUsableSuboptions(tecOpt As TechnologyOption, showBaselines As Boolean) As Integer
        Dim ret As Integer = 0
        For Each subOpt As TechnologySuboption In tecOpt.SelectedSuboptions
            If IsUsable(subOpt, showBaselines) Then ret += 1
        Next
        Return ret
    End Function


    ''' <summary>
    ''' A suboption is usable when it is selected, is not an excluded baseline, and has a positive
    ''' usability probability at the start of at least one selected time period. With no selected
    ''' periods it is never usable.
    ''' </summary>
    Private Function IsUsable(subOpt As TechnologySuboption, Optional showBaselines As Boolean = True) As Boolean
        If Not subOpt.IsSelected Then
            Return False
        ElseIf Not showBaselines AndAlso subOpt.IsBaselineSuboption Then
            Return False
        Else
            For Each tp As DateRange In myViewMgr.SelectedTimePeriods
                If subOpt.UsabilityProbability(tp.Lower) > 0 Then Return True
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same test for a variable. The result depends only on selection and usability probability at
    ''' each period start.
    ''' </summary>
    Private Function IsUsable(tecVar As TechnologyVariable) As Boolean
        If Not tecVar.IsSelected Then
            Return False
        Else
            For Each tp As DateRange In myViewMgr.SelectedTimePeriods
                Dim val As Tuple(Of Double, Double) = tecVar.Ranges(tp)
                If tecVar.UsabilityProbability(tp.Lower) > 0 Then Return True
            Next
            Return False
        End If
    End Function


    ''' <summary>
    ''' True when every selected period's range has equal bounds and all periods share the same
    ''' value. With no selected periods it returns True.
    ''' </summary>
    Private Function IsConstant(tecVar As TechnologyVariable) As Boolean
        Dim v As Tuple(Of Double, Double) = Nothing

        For Each tp As DateRange In myViewMgr.SelectedTimePeriods
            Dim vv As Tuple(Of Double, Double) = tecVar.Ranges(tp)
            If Not (vv.First = vv.Second) Then Return False
            If v Is Nothing Then
                v = vv
            ElseIf Not (v.First = vv.First AndAlso v.Second = vv.Second) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Constant within a single period when the range's lower and upper bounds match.
    ''' </summary>
    Private Function IsConstant(tecVar As TechnologyVariable, inDr As DateRange) As Boolean
        Dim v As Tuple(Of Double, Double) = tecVar.Ranges(inDr)
        Return (v.First = v.Second)
    End Function


    ''' <summary>
    ''' Snapshot of section colors keyed by option, taken before a reload clears the zones.
    ''' </summary>
    Private Function ExtractColors() As UIDDictionary(Of TechnologyOption, Color)

        Dim retDict As New UIDDictionary(Of TechnologyOption, Color)(_sectionCache.Count)
        For Each kvp As KeyValuePair(Of TechnologyOption, AlarmZone) In _sectionCache
            retDict.Add(kvp.Key, kvp.Value.BackColor)
        Next
        Return retDict
    End Function

    ''' <summary>
    ''' Uses the view type currently chosen on the control proxy.
    ''' </summary>
    Private Function ComputeUseDataValue(subOpt As TechnologySuboption) As Double
        Return ComputeUseDataValue(subOpt, _controlProxy.ViewType)
    End Function

    ''' <summary>
    ''' Returns 0 when no time period or no solution is selected. The unweighted count adds one per
    ''' upgrade configuration that uses the suboption as a base upgrade in any selected period. The
    ''' time-weighted count adds one per such period. The percentage types recurse and divide.
    ''' Example: a time-weighted count of 3 over 4 solutions and 2 periods gives 3 / 8 = 0.375.
    ''' </summary>
    Private Function ComputeUseDataValue(subOpt As TechnologySuboption, viewType As ucSuboptFreqCharts.ViewTypeEnum) As Double
        Dim timePeriods As IListWithUndo(Of DateRange) = myViewMgr.SelectedTimePeriods
        Dim tpCount As Integer = timePeriods.Count
        If tpCount = 0 Then Return 0

        Dim tecOpt As TechnologyOption = subOpt.Option
        Dim solCount As Integer = 0
        Dim solutions As IEnumerable(Of KeyValuePair(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration))) = Nothing
        ' The data type on the proxy picks whether all, only visible, or only selected solutions
        ' are counted, together with the matching count used for percentages.
        If _controlProxy.DataType = ucSuboptFreqCharts.DataTypeEnum.All Then
            solutions = myViewMgr.AllCurrentViewSolutions
            solCount = myViewMgr.NumCurrentSolutions
        ElseIf _controlProxy.DataType = ucSuboptFreqCharts.DataTypeEnum.VisibleOnly Then
            solutions = myViewMgr.AllCurrentVisibleViewSolutions
            solCount = myViewMgr.NumVisibleSolutions
        Else
            solutions = myViewMgr.AllCurrentSelectedViewSolutions
            solCount = myViewMgr.NumSelectedSolutions
        End If
        If solCount = 0 Then Return 0

        Dim ret As Double = 0
        For Each kvp As KeyValuePair(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)) In solutions
            ' A solution's own option object is found through the upgrade map of its first
            ' configuration. Solutions with no configurations, or where no match is found, are
            ' skipped.
            Dim foundOpt As TechnologyOption = If(kvp.Value.Count = 0, Nothing,
                FindOption(tecOpt, kvp.Key, _extractor.UpgradeMapProvider(kvp.Value.First())))
            If foundOpt Is Nothing Then Continue For

            If viewType = ucSuboptFreqCharts.ViewTypeEnum.Unweighted OrElse viewType = ucSuboptFreqCharts.ViewTypeEnum.TimeWeighted Then
                ' Unweighted counting stops at the first matching period of a configuration.
                ' Time-weighted counting goes on through every period.
                Dim onlyOnce As Boolean = (viewType = ucSuboptFreqCharts.ViewTypeEnum.Unweighted)
                For Each upConfig As SOSUpgradeConfiguration In kvp.Value
                    Dim ump As IUpgradeMapProvider = _extractor.UpgradeMapProvider(upConfig)
                    Dim baseMap As IReadOnlyDateRangeMap(Of TechnologySuboption) = ump.GetBaseUpgradeMap(foundOpt)
                    For Each tp As DateRange In timePeriods
                        If baseMap.ContainsKey(tp) Then
                            ' Suboptions are compared with NonGUIDEquals, not by reference.
                            If baseMap(tp).NonGUIDEquals(subOpt) Then
                                ret += 1
                                If onlyOnce Then Exit For
                            End If
                        End If
                    Next
                Next
            ElseIf viewType = ucSuboptFreqCharts.ViewTypeEnum.TimeWeightedPercentage Then
                ' Percentage types return from inside the loop at the first solution with a match;
                ' the recursive call does the full count over all solutions.
                Return ComputeUseDataValue(subOpt, ucSuboptFreqCharts.ViewTypeEnum.TimeWeighted) / (solCount * tpCount)
            ElseIf viewType = ucSuboptFreqCharts.ViewTypeEnum.UnweightedPercentage Then
                Return ComputeUseDataValue(subOpt, ucSuboptFreqCharts.ViewTypeEnum.Unweighted) / solCount
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Looks up, per searched option and solver run, the base option of that run that is
    ''' NonGUIDEquals to the searched option. Hits are memoized in _optionCache. A miss returns
    ''' Nothing and is not cached, so it is searched again next time.
    ''' </summary>
    Private Function FindOption(searchOpt As TechnologyOption, sri As SolverRunInfo, ump As IUpgradeMapProvider) As TechnologyOption
        If ump Is Nothing Then Return Nothing

        Dim sriMap As Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption) = Nothing
        If Not _optionCache.TryGetValue(searchOpt, sriMap) Then
            sriMap = New UIDDictionary(Of SolverRunInfo, TechnologyOption)(10)
            _optionCache.Add(searchOpt, sriMap)
        End If

        Dim found As TechnologyOption = Nothing
        If sriMap.TryGetValue(sri, found) Then Return found

        For Each opt As TechnologyOption In ump.GetAllBaseOptions()
            If opt.NonGUIDEquals(searchOpt) Then
                sriMap.Add(sri, opt)
                Return opt
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pixel positions change with size, so labels move at once and again at idle time.
    ''' </summary>
    Private Sub chrtData_Resize(sender As System.Object, e As System.EventArgs) Handles chrtData.Resize
        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True
    End Sub

#End Region

#Region "Tooltips"

    ''' <summary>
    ''' The tooltip is cleared first, so it never lingers when neither helper sets a new one.
    ''' </summary>
    Private Sub chrtData_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles chrtData.MouseMove
        SetTooltip("")
        ManageHighlightFilter(e.Location)
        ManageTooltip(e.Location)
    End Sub

    ''' <summary>
    ''' A bar under the cursor takes priority over the section behind it. A gap point has Nothing
    ''' metadata, and the null-conditional passes Nothing on, which clears the tooltip.
    ''' </summary>
    Private Sub ManageTooltip(loc As Drawing.Point)
        Dim zone As AlarmZone = AlarmZoneAt(loc)
        Dim ptIDs As (pointNum As Integer, pointIndex As Integer) = DataPointAt(loc)
        Dim isData As Boolean = (ptIDs.pointIndex >= 0)
        Dim isSection As Boolean = Not (zone Is Nothing)

        If isData Then
            Dim metaD As PointMeta = _ptMetaData(ptIDs.pointIndex)
            Dim subopt As TechnologySuboption = metaD?.Suboption
            SetTooltip(subopt)
        ElseIf isSection Then
            Dim tecOpt As TechnologyOption = Nothing

            ' Reverse lookup from zone to option by reference, since _sectionCache is keyed by
            ' option.
            For Each kvp As KeyValuePair(Of TechnologyOption, AlarmZone) In _sectionCache
                If kvp.Value Is zone Then
                    tecOpt = kvp.Key
                    Exit For
                End If
            Next
            SetTooltip(tecOpt)
        Else
            SetTooltip("")
        End If
    End Sub

    ''' <summary>
    ''' Highlights only when the cursor lies within the bar's height. Any other position, including
    ''' a gap point, removes the current filter.
    ''' </summary>
    Private Sub ManageHighlightFilter(loc As Point)
        Dim ptIDs As (pointNum As Integer, pointIndex As Integer) = DataPointAt(loc)
        If (ptIDs.pointIndex < 0) Then
            RemoveHighlightFilter()
        Else
            Dim metaD As PointMeta = _ptMetaData(ptIDs.pointIndex)
            If metaD Is Nothing Then
                RemoveHighlightFilter()
            Else
                Dim chrtGrp As ChartGroup = chrtData.ChartGroups.Group0
                Dim y As Double = 0
                Dim x As Double = 0
                chrtGrp.CoordToDataCoord(loc.X, loc.Y, x, y)
                If (y < CDbl(chrtGrp.ChartData.SeriesList(0).Y(ptIDs.pointIndex))) Then
                    Dim subopt As TechnologySuboption = _ptMetaData(ptIDs.pointIndex).Suboption
                    If subopt Is Nothing Then Return
                    InstallHighlightFilter(subopt, ptIDs.pointIndex)
                Else
                    RemoveHighlightFilter()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the plot area can contain zones; other regions return Nothing.
    ''' </summary>
    Private ReadOnly Property AlarmZoneAt(clientLoc As Drawing.Point) As AlarmZone
        Get
            Dim downType As ChartRegionEnum = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)
            If Not (downType = ChartRegionEnum.PlotArea) Then
                Return Nothing
            End If

            Dim alarmZones As AlarmZonesCollection = chrtData.ChartArea.PlotArea.AlarmZones
            Return alarmZones.AlarmZoneAtCoord(clientLoc.X, clientLoc.Y)
        End Get
    End Property

    ''' <summary>
    ''' Returns (-1, -1) when no bar is under the cursor. The second index reported by
    ''' CoordToDataIndex is the one used to read Y values and _ptMetaData, and it is returned as
    ''' pointIndex. A hit also requires the third index to be 0 and the cursor to be at or below the
    ''' bar's top.
    ''' </summary>
    Private ReadOnly Property DataPointAt(clientLoc As Point) As (pointNum As Integer, pointIndex As Integer)
        Get
            Dim nextChartGrp As ChartGroup = chrtData.ChartGroups.Group0
            Dim chartType As ChartRegionEnum = chrtData.ChartRegionFromCoord(clientLoc.X, clientLoc.Y)

            Dim y As Double = 0
            Dim x As Double = 0
            Dim atDP As Boolean = nextChartGrp.CoordToDataCoord(clientLoc.X, clientLoc.Y, x, y)
            ' Positions outside the plot area and more than 0.01 below the baseline are rejected
            ' before the index lookup.
            If (Not chartType = ChartRegionEnum.PlotArea AndAlso y < -0.01) Then Return (-1, -1)

            Dim pointIndex As Integer = -1
            Dim sIndex As Integer = -1
            Dim cdIndex As Integer = -1
            atDP = nextChartGrp.CoordToDataIndex(clientLoc.X, clientLoc.Y, CoordinateFocusEnum.XandYCoord, pointIndex, sIndex, cdIndex)
            If atDP AndAlso cdIndex = 0 AndAlso y <= CDbl(nextChartGrp.ChartData.SeriesList(0).Y(sIndex)) Then
                Return (pointIndex, sIndex)
            End If

            Return (-1, -1)
        End Get
    End Property


    ''' <summary>
    ''' Like DataPointAt but without the bar-height check.
    ''' </summary>
    Private ReadOnly Property IsOnPoint(clientLoc As Point) As Boolean
        Get
            Dim sindex As Integer = -1
            Dim cdIndex As Integer = -1
            Dim pointIndex As Integer = -1
            Dim nextChartGrp As ChartGroup = chrtData.ChartGroups.Group0
            Dim atDP As Boolean = nextChartGrp.CoordToDataIndex(clientLoc.X, clientLoc.Y, CoordinateFocusEnum.XandYCoord, pointIndex, sindex, cdIndex)
            Return atDP AndAlso cdIndex = 0
        End Get
    End Property

    ''' <summary>
    ''' Bold type-and-ID heading, with the option's notes as plain text after a blank line when any
    ''' exist.
    ''' </summary>
    Private Sub SetTooltip(tecOpt As TechnologyOption)
        If tecOpt Is Nothing Then
            SetTooltip("")
        Else
            Dim cText As String = Common.Util.UtilFuncs.PlainTextify(tecOpt.Notes)

            Dim cPhrase As String = String.Empty
            If Not String.IsNullOrEmpty(cText) Then cPhrase = Environment.NewLine +
                    Environment.NewLine + cText

            SetTooltip(Common.Util.UtilFuncs.HTML.Bold(Common.Util.UtilFuncs.EachWordUpper(tecOpt.GetTypeAndIDString()), True) &
                                    Common.Util.UtilFuncs.HTMLify(cPhrase, True))
        End If

    End Sub

    Private Sub SetTooltip(subOpt As TechnologySuboption)
        If subOpt Is Nothing Then
            SetTooltip("")
        Else
            ' The tooltip count is always the unweighted solution count, whatever view type the
            ' chart shows. Example text: "in 3 solutions."
            Dim useCt As Integer = CInt(ComputeUseDataValue(subOpt, ucSuboptFreqCharts.ViewTypeEnum.Unweighted))
            Dim cText As String = Common.Util.UtilFuncs.PlainTextify(subOpt.Notes)

            Dim cPhrase As String = String.Empty
            If Not String.IsNullOrEmpty(cText) Then _
                cPhrase = Environment.NewLine +
                    Environment.NewLine + cText

            SetTooltip(Common.Util.UtilFuncs.HTML.Bold(subOpt.StringID, True) &
                Common.Util.UtilFuncs.HTMLify(": in " & Common.Util.UtilFuncs.MakePluralPhrase(" solution", useCt, False, True) & "." & cPhrase, True))
        End If
    End Sub

    Private Sub SetTooltip(txt As String)
        Me.toolTip.SetToolTip(chrtData, txt)
    End Sub

    ''' <summary>
    ''' Nothing happens when the same bar is already highlighted, so mouse moves within a bar do not
    ''' re-add the filter.
    ''' </summary>
    Private Sub InstallHighlightFilter(subOpt As TechnologySuboption, pointIndex As Integer)
        If Not _hilFilter Is Nothing AndAlso _hilFilter.PointIndex = pointIndex Then Return
        RemoveHighlightFilter()
        ' The extractor comes from GetMapExtractor, which may return Nothing when no model or
        ' system of systems is found.
        _hilFilter = New SpecificSuboptionFilter("Solutions that use " & subOpt.GetTypeAndIDString() & " in any selected time period.",
                                                pointIndex, subOpt, myViewMgr, GetMapExtractor(), "", True)
        myViewMgr.HighlightFilters.Add(_hilFilter)
    End Sub

    ''' <summary>
    ''' Safe to call repeatedly, because the field is reset to Nothing once the filter is removed.
    ''' </summary>
    Private Sub RemoveHighlightFilter()
        If Not _hilFilter Is Nothing Then
            myViewMgr.HighlightFilters.Remove(_hilFilter)
            _hilFilter = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds an extractor from the nearest entity found in a Tag up the parent chain: a Model or a
    ''' SystemOfSystems. Any other entity gives Nothing.
    ''' </summary>
    Private Function GetMapExtractor() As IUpgradeMapProviderExtractor
        Dim obj As Common.Entities.IEntity = GetStructure(Me)
        If obj Is Nothing Then Return Nothing

        Dim model As Model = TryCast(obj, Model)
        If Not model Is Nothing Then
            Return New MultiSameModelUpgradeMapProviderExtractor(model)
        Else
            Dim sos As SystemOfSystems = TryCast(obj, SystemOfSystems)
            If Not sos Is Nothing Then
                Return New MultiSameSOSUpgradeMapProviderExtractor(sos)
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Walks up the parent chain until a control's Tag holds an entity. Reaching the top without
    ''' one returns Nothing.
    ''' </summary>
    Private Function GetStructure(fromCont As Control) As Common.Entities.IEntity
        If fromCont Is Nothing Then Return Nothing

        Dim test As Common.Entities.IEntity = TryCast(fromCont.Tag, Common.Entities.IEntity)
        If Not test Is Nothing Then
            Return test
        Else
            Return GetStructure(fromCont.Parent)
        End If
    End Function

    ''' <summary>
    ''' Leaving the control drops any highlight that the last mouse move left in place.
    ''' </summary>
    Private Sub me_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        RemoveHighlightFilter()
    End Sub

#End Region

#Region " Designer-generated "


    ''' <summary>
    ''' Zoom or transform changes the data-to-pixel mapping, so labels move at once and again at
    ''' idle time.
    ''' </summary>
    Private Sub chrtData_Transform(sender As Object, e As C1.Win.C1Chart.TransformEventArgs) Handles chrtData.Transform
        PositionAlarmZoneLabels()
        PositionDataLabels()
        NeedsLabelPositioning = True
    End Sub

#End Region

#Region " Utility Functions "

    ''' <summary>
    ''' A zone counts as visible when its extent overlaps the open x-axis range. Example: a zone
    ''' from 4.5 to 8.5 is hidden when the axis spans 9 to 20.
    ''' </summary>
    Private Function IsCurrentlyVisible(zone As AlarmZone) As Boolean
        Dim xAxis As Axis = chrtData.ChartArea.AxisX
        Return (zone.NearExtent < xAxis.Max AndAlso
                zone.FarExtent > xAxis.Min)
    End Function

#End Region


#Region " Creator "

    ''' <summary>
    ''' Collections and flags are set up before InitializeComponent, so any chart handler raised
    ''' during designer setup finds them ready.
    ''' </summary>
    Public Sub New( _
                viewMgr As ResultViewManager, _
                controlProx As ucSuboptFreqCharts.ControlProxy, _
                extractor As IUpgradeMapProviderExtractor _
                    )

        MyBase.New()

        _optionCache = New UIDDictionary(Of TechnologyOption, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyOption))(10)
        _varCache = New UIDDictionary(Of TechnologyVariable, Common.Collections.Dictionary(Of SolverRunInfo, TechnologyVariable))(10)
        _sectionCache = New UIDDictionary(Of TechnologyOption, AlarmZone)(16)
        NeedsZoneLabels = False
        NeedsLabelPositioning = False
        ' With the reference comparer, each AlarmZone object gets its own entry.
        _zoneLabelMap = New Common.Collections.Dictionary(Of AlarmZone, Label)(24, ReferenceEqualityComparer(Of AlarmZone).INSTANCE)
        _ptMetaData = New Common.Collections.List(Of PointMeta)(36)
        _hilFilter = Nothing

        myViewMgr = viewMgr
        _controlProxy = controlProx
        _extractor = extractor

        InitializeComponent()

    End Sub

#End Region

#Region "PointDetails"

    ''' <summary>
    ''' Pairs a drawn point with its suboption and label; stored in _ptMetaData at that point's
    ''' index.
    ''' </summary>
    Private Class PointMeta
        Public Property Suboption As TechnologySuboption
        Public Property Label As Label

        Public Sub New(subOpt As TechnologySuboption, lab As Label)
            Me.Suboption = subOpt
            Me.Label = lab
        End Sub
    End Class

    ''' <summary>
    ''' Adds the chart point index, which InstallHighlightFilter compares to decide whether the
    ''' hovered bar is already highlighted.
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

#End Region


    ''' <summary>
    ''' Becoming visible schedules repositioning, and becoming hidden cancels any pending
    ''' repositioning.
    ''' </summary>
    Private Sub me_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        NeedsLabelPositioning = Me.Visible
    End Sub


End Class
