Imports C1.Win.C1Chart3D
Imports DRANONO
Imports Common
Imports Common.Util
Imports Common.Extensions
Imports Common.Entities

Partial Public Class ucParetoPlot3D
    Inherits ucViewManaged

#Region " GUI Functionality - View Options "

    ''' <summary>
    ''' Gets the distance (in pixels) from the given point to the point specified.
    ''' </summary>
    ''' <param name="fromPixX">The X pixel SOURCE position.</param>
    ''' <param name="fromPixY">The Y pixel SOURCE position.</param>
    ''' <param name="toDataSeries">The data series holding the TO point.</param>
    ''' <param name="toDataPoint">The TO data point index.</param>
    ''' <returns>The pixel distance between the pixel position and the given point,
    ''' or <see cref="Double.MaxValue"/> if the "to" point cannot be represented
    ''' as a valid pixel location.</returns>
    Private Function GetPixelDistance(ByVal fromPixX As Int32, ByVal fromPixY As Int32, ByVal toDataSeries As Int32, ByVal [toDataPoint] As Int32) As [Double]
        Dim cData As Chart3DData = chrtPareto.ChartGroups(0).ChartData
        Dim cPointSer As Chart3DPointSeries = cData.SetPoint.SeriesCollection(toDataSeries)
        Dim cDataPoint As Chart3DPoint = cPointSer.Item([toDataPoint])
        Dim iPX As Int32 = -1
        Dim iPY As Int32 = -1
        If (Not cData.DataCoordToCoord(cDataPoint.X, cDataPoint.Y, cDataPoint.Z, iPX, iPY)) Then
            ' MaxValue exceeds any allowable distance, so a point that cannot be projected to
            ' a pixel never counts as a hit.
            Return [Double].MaxValue
        End If

        Dim deltaX As Int32 = (fromPixX - iPX)
        Dim deltaY As Int32 = (fromPixY - iPY)

        ' Euclidean pixel distance. For example, offsets of 3 and 4 pixels give 5.0, which
        ' fails the default 4-pixel test in GetChosenPoint.
        Return Math.Sqrt(deltaX * deltaX + deltaY * deltaY)
    End Function

    ''' <summary>
    ''' Gets the distance (in pixels) from the given point to the point specified.
    ''' </summary>
    ''' <param name="fromPixLoc">The mouse location.</param>
    ''' <param name="toDataSeries">The data series holding the TO point.</param>
    ''' <param name="toDataPoint">The TO data point index.</param>
    ''' <returns>The pixel distance between the pixel position and the given point.</returns>
    Private Function GetPixelDistance(ByVal fromPixLoc As Point, ByVal toDataSeries As Int32, ByVal toDataPoint As Int32) As [Double]
        Return GetPixelDistance(fromPixLoc.X, fromPixLoc.Y, toDataSeries, toDataPoint)
    End Function

    ''' <summary>
    ''' Tests if the passed-in pixel location is on top of a data point, within the given allowable distance.
    ''' </summary>
    ''' <param name="pixLoc">The pixel location to test.</param>
    ''' <param name="allowableDistance">The allowable distance.</param>
    ''' <returns>True iff the pixel location "sits on top of" a data point: the 
    ''' pixel location is within <paramref name="allowableDistance"/> (default is 4 pixels) pixels
    ''' of a data point in this dynamic pareto chart.</returns>
    Private Function IsOnPoint(ByVal pixLoc As Point, Optional ByVal allowableDistance As [Double] = 4.0F) As Boolean
        Return Me.IsOnPoint(pixLoc.X, pixLoc.Y, allowableDistance)
    End Function

    ''' <summary>
    ''' Tests if the passed-in pixel location is on top of a data point, within the given allowable distance.
    ''' </summary>
    ''' <param name="pixX">The pixel X-coordinate to test.</param>
    ''' <param name="pixY">The pixel Y-coordinate to test.</param>
    ''' <param name="allowableDistance">The allowable distance.</param>
    ''' <returns>True iff the pixel location "sits on top of" a data point: the 
    ''' pixel location is within <paramref name="allowableDistance"/> (default is 4 pixels) pixels
    ''' of a data point in this dynamic pareto chart.</returns>
    Private Function IsOnPoint(ByVal pixX As Int32, ByVal pixY As Int32, Optional ByVal allowableDistance As [Double] = 4.0F) As Boolean
        Dim pChosen As Pair(Of Int32, Int32) = Me.GetChosenPoint(pixX, pixY, allowableDistance)
        ' A hit needs both indices to be non-negative, since GetChosenPoint signals a miss
        ' with (-1, -1).
        Return (pChosen.First >= 0 AndAlso pChosen.Second >= 0)
    End Function

    ''' <summary>
    ''' Gets the CLOSEST chosen point to the input pixel location.
    ''' </summary>
    ''' <param name="pixX">The pixel X-coordinate to test.</param>
    ''' <param name="pixY">The pixel Y-coordinate to test.</param>
    ''' <param name="allowableDistance">The absolute allowable distance from a 
    ''' given pixel location to a valid chosen data point.  Default is 4 pixels.</param>
    ''' <returns>The <see cref="Pair(Of Int32, Int32)"/> representing the (series,
    ''' point) index (0-based) that represents the CLOSEST chosen data point to the
    ''' input pixel location.  Returns (-1, -1) if no point is within the allowable
    ''' distance.</returns>
    Private Function GetChosenPoint(ByVal pixX As Int32, ByVal pixY As Int32, Optional ByVal allowableDistance As [Double] = 4.0F) As Pair(Of Int32, Int32)
        Dim cData As Chart3DData = chrtPareto.ChartGroups(0).ChartData
        ' With no series there is nothing to hit, so the chart lookup is skipped.
        If (cData.SetPoint.SeriesCollection.Count = 0) Then
            Return Common.Util.UtilFuncs.MakePair(-1, -1)
        End If

        Dim iSer As Int32 = -1
        Dim iPt As Int32 = -1
        Try
            ' The series and point reported here are then checked against allowableDistance,
            ' so a point farther away than that is still rejected.
            If (Not cData.CoordToDataIndex(pixX, pixY, iSer, iPt)) Then
                Return Common.Util.UtilFuncs.MakePair(-1, -1)
            End If

            Dim dblDist As [Double] = Me.GetPixelDistance(pixX, pixY, iSer, iPt)
            If (dblDist > allowableDistance) Then
                Return Common.Util.UtilFuncs.MakePair(-1, -1)
            End If

            Return Common.Util.UtilFuncs.MakePair(iSer, iPt)
        Catch
            ' Any exception from the chart lookup or index access is reported as (-1, -1), the
            ' same as a miss.
            Return Common.Util.UtilFuncs.MakePair(-1, -1)
        End Try
    End Function

    ''' <summary>
    ''' Gets the CLOSEST chosen point to the input pixel location.
    ''' </summary>
    ''' <param name="pixLoc">The pixel location.</param>
    ''' <param name="allowableDistance">The absolute allowable distance from a 
    ''' given pixel location to a valid chosen data point.  Default is 4 pixels.</param>
    ''' <returns>The <see cref="Pair(Of Int32, Int32)"/> representing the (series,
    ''' point) index (0-based) that represents the CLOSEST chosen data point to the
    ''' input pixel location.  Returns (-1, -1) if no point is within the allowable
    ''' distance.</returns>
    Private Function GetChosenPoint(ByVal pixLoc As Point, Optional ByVal allowableDistance As [Double] = 4.0F) As Pair(Of Int32, Int32)
        Return Me.GetChosenPoint(pixLoc.X, pixLoc.Y, allowableDistance)
    End Function

    Protected Sub ManagePointSize()
        Dim cSetPoint As Chart3DDataSetPoint = chrtPareto.ChartGroups(0).ChartData.SetPoint
        ' MUST use C# null comparison here for proper behavior!!!
        If cSetPoint Is Nothing Then
            Return
        End If

        For iSer As Int32 = 0 To cSetPoint.SeriesCollection.Count - 1
            Dim cPointSer As Chart3DPointSeries = cSetPoint.SeriesCollection(iSer)
            ' Each series' symbol size is the base size scaled by that series' weight and
            ' rounded by CInt, to even on ties. A base of 4 with weight 1.5 gives 6, and with
            ' weight 0.6 gives 2.4, stored as 2. _visSeriesInfo needs an entry for every
            ' series index.
            cPointSer.Style.SymbolStyle.Size = CInt(_ptSize * _visSeriesInfo(iSer).First.Weight)
        Next iSer
    End Sub

    Protected Sub ManagePointSizeControl()
        ' Setting Value from code must not re-enter the PointSize setter through ValueChanged.
        ' NumericUpDown throws if _ptSize lies outside its Minimum..Maximum.
        RemoveHandler nudPointSize.ValueChanged, AddressOf Me.nudPointSize_ValueChanged
        nudPointSize.Value = _ptSize
        AddHandler nudPointSize.ValueChanged, AddressOf Me.nudPointSize_ValueChanged
    End Sub

    Private Sub nudPointSize_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Convert.ToInt32 on the Decimal value rounds half to even, so 4.5 becomes 4.
        Me.PointSize = Convert.ToInt32(Me.nudPointSize.Value)
    End Sub

    Private Sub tsbCopyChart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbCopyChart.Click
        Me.CopyChartToClipboard()
    End Sub

#End Region 'GUI Functionality - View Options

#Region " GUI Functionality - Path Visibility/Coloring/Labeling "

    Private Sub myViewMgr_MetadataChange(ByVal sender As ResultViewManager, ByVal args As EventArgs) _
        Handles myViewMgr.BulkPointMetadataChange, myViewMgr.PointMetadataChanged,
                myViewMgr.PointMetadataPropertyAdded, myViewMgr.PointMetadataPropertyChanged,
                myViewMgr.PointMetadataPropertyRemoved, myViewMgr.BulkRunInfoMetadataChange,
                myViewMgr.RunInfoMetadataChanged, myViewMgr.RunInfoMetadataPropertyAdded,
                myViewMgr.RunInfoMetadataPropertyChanged, myViewMgr.RunInfoMetadataPropertyRemoved
        ' Handlers in this region only flag NeedIdleRefresh and do no drawing themselves.
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_OnFilterChange(ByVal sender As ResultViewManager, ByVal args As EventArgs) _
        Handles myViewMgr.AddedVisibilityFilter, myViewMgr.RemovedVisibilityFilter,
                myViewMgr.VisibilityFilterUpdated, myViewMgr.AddedSelectionFilter,
                myViewMgr.RemovedSelectionFilter, myViewMgr.AddedHighlightFilter,
                myViewMgr.RemovedHighlightFilter, myViewMgr.HighlightFilterUpdated,
                myViewMgr.AddedColorFilter, myViewMgr.RemovedColorFilter,
                myViewMgr.ColorFilterUpdated, myViewMgr.MovedColorFilter
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedSelectedRunInfos(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
        Handles myViewMgr.AddedSelectedRunInfo, myViewMgr.RemovedSelectedRunInfo
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_SelectionFilterUpdated(ByVal sender As ResultViewManager, ByVal args As Common.Events.SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.SelectionFilterUpdated
        ' If the only (selection) filter was removed, then remove the filter from the selection filters in the ViewManager
        If ((args.Value Is Me.mySelFilter) AndAlso (Me.mySelFilter.Configurations.Count = 0)) Then
            Me.myViewMgr.SelectionFilters.Remove(Me.mySelFilter)
        Else
            ' Updates to any other selection filter, or to this one while it still has
            ' configurations, only flag a refresh.
            Me.NeedIdleRefresh = True
        End If
    End Sub

    Private Sub myViewMgr_VisibilityFilterUpdated(ByVal sender As ResultViewManager, ByVal args As Common.Events.SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.VisibilityFilterUpdated
        ' If the only (visibility) filter was removed, then remove the filter from the visibility filters in the ViewManager
        If ((args.Value Is Me.mySelVisFilter) AndAlso (Me.mySelVisFilter.Configurations.Count = 0)) Then
            Me.myViewMgr.VisibilityFilters.Remove(Me.mySelVisFilter)
        Else
            Me.NeedIdleRefresh = True
        End If
    End Sub

    ''' <summary>
    ''' Reuses the manager's existing InfeasibilityVisibilityFilter when there is one, so this
    ''' control works on the same instance the manager holds. Only the first match is used.
    ''' </summary>
    Private Sub ResolveFeasibilityVisibilityFilter()
        _hideInfeasFilter = Nothing
        ' Evaluated before the null check. With no manager, sos is Nothing and a newly built
        ' filter gets no response-set extractor.
        Dim sos As SystemOfSystems = Me.myViewMgr?.SystemOfSystems
        If (Me.myViewMgr IsNot Nothing) Then
            For Each solFilt As ResultViewManager.ISolutionFilter In Me.myViewMgr.VisibilityFilters
                Dim volFilt As InfeasibilityVisibilityFilter = TryCast(solFilt, InfeasibilityVisibilityFilter)
                If (volFilt IsNot Nothing) Then
                    _hideInfeasFilter = volFilt
                    Exit For
                End If
            Next solFilt
        End If

        If (Me._hideInfeasFilter Is Nothing) Then
            ' A newly created filter is only held here; it is not added to the manager's
            ' VisibilityFilters.
            _hideInfeasFilter = New InfeasibilityVisibilityFilter("Solutions with Limit Violations", sos)
        End If
    End Sub

    Protected Sub ResolveSelectionFilter()
        Me.mySelFilter = Nothing
        If (Me.myViewMgr IsNot Nothing) Then
            For Each solFilt As ResultViewManager.ISolutionFilter In Me.myViewMgr.SelectionFilters
                Dim volFilt As SelectionFilter = TryCast(solFilt, SelectionFilter)
                If (volFilt IsNot Nothing) Then
                    Me.mySelFilter = volFilt
                    Exit For
                End If
            Next solFilt
        End If

        If (Me.mySelFilter Is Nothing) Then
            ' A newly created selection filter is only held here; it is not added to
            ' SelectionFilters.
            Me.mySelFilter = New SelectionFilter("Selected Solutions of 3D Pareto Chart")
        End If
    End Sub

    Protected Sub ResolveSelectionVisiblityFilter()
        Me.mySelVisFilter = Nothing
        If (Me.myViewMgr IsNot Nothing) Then
            For Each solFilt As ResultViewManager.ISolutionFilter In Me.myViewMgr.VisibilityFilters
                Dim volFilt As SelectionVisibilityFilter = TryCast(solFilt, SelectionVisibilityFilter)
                If (volFilt IsNot Nothing) Then
                    Me.mySelVisFilter = volFilt
                    Exit For
                End If
            Next solFilt
        End If

        If (Me.mySelVisFilter Is Nothing) Then
            Me.mySelVisFilter = New SelectionVisibilityFilter("Selected Solutions of 3D Pareto Chart")
        End If
    End Sub

    Private Sub ResolveFeasibilityColorFilter()
        _infeasColorFilter = Nothing
        If (Me.myViewMgr IsNot Nothing) Then
            For Each colFilt As ResultViewManager.IColorFilter In Me.myViewMgr.ColorFilters
                Dim feasFilt As FeasibilityColorFilter = TryCast(colFilt, FeasibilityColorFilter)
                If (feasFilt IsNot Nothing) Then
                    _infeasColorFilter = feasFilt
                    Exit For
                End If
            Next colFilt
        End If

        Dim sos As SystemOfSystems = Me.myViewMgr?.SystemOfSystems
        If (Me._infeasColorFilter Is Nothing) Then
            _infeasColorFilter = New FeasibilityColorFilter("Color by Feasibility", sos)
        End If

        ' The checkbox is re-synced every time the filter is resolved, since the instance it
        ' reflects may have changed.
        Me.ManageColorByFeasButton()
    End Sub

#End Region 'GUI Functionality - Path Visibility/Coloring/Labeling

#Region " Event Handlers "

    Private Sub comboXAxis_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboXAxis.SelectedValueChanged
        Me.ResetAxisGroup(comboXAxis, 0)
    End Sub

    Private Sub comboYAxis_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboYAxis.SelectedValueChanged
        Me.ResetAxisGroup(comboYAxis, 1)
    End Sub

    Private Sub comboZAxis_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboZAxis.SelectedValueChanged
        Me.ResetAxisGroup(comboZAxis, 2)
    End Sub

    Private Sub ResetAxisGroup(ByVal fromCombo As ComboBox, ByVal axIndex As Int32)
        Dim rfgWrap As RFGroupComboWrap = TryCast(fromCombo.SelectedItem, RFGroupComboWrap)
        ' If nothing is selected, or the item is not an RFGroupComboWrap, the axis group
        ' becomes Nothing.
        _axisGroups(axIndex) = rfgWrap?.ResponseFunctionGroup
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub ckbColorByFeas_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbColorByFeas.CheckedChanged
        If (Me.myViewMgr Is Nothing) Then Return
        If (Me._infeasColorFilter Is Nothing) Then
            Me.ResolveFeasibilityColorFilter()
        End If
        If (Me._infeasColorFilter Is Nothing) Then Return

        ' The filter is toggled by whether the manager already holds it, not by the checkbox
        ' value. The AddedColorFilter/RemovedColorFilter handler then re-syncs the checkbox
        ' from the list.
        With (Me.myViewMgr.ColorFilters)
            If (.Contains(Me._infeasColorFilter)) Then
                .Remove(Me._infeasColorFilter)
            Else
                .Add(Me._infeasColorFilter)
            End If
        End With
    End Sub

    Private Sub myViewMgr_AddedColorFilter(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.IColorFilter)) Handles myViewMgr.AddedColorFilter, myViewMgr.RemovedColorFilter
        ' FeasibilityColorFilter here is this control's nested class, which shadows
        ' ResultViewManager.FeasibilityColorFilter, and the exact type match ignores
        ' subclasses. So only this control's own feasibility color filter triggers a rescan.
        ' After a removal the rescan finds none, creates a fresh unattached instance and
        ' re-syncs the checkbox to unchecked.
        If (args.Item.GetType Is GetType(FeasibilityColorFilter)) Then
            Me.ResolveFeasibilityColorFilter()
        End If
    End Sub

    Private Sub ManageColorByFeasButton()
        ' The handler is detached while Checked is set from code. Otherwise the assignment
        ' would raise CheckedChanged and add or remove the filter a second time.
        RemoveHandler ckbColorByFeas.CheckedChanged, AddressOf Me.ckbColorByFeas_CheckedChanged
        ckbColorByFeas.Checked = (Me.myViewMgr IsNot Nothing AndAlso Me.myViewMgr.ColorFilters.Contains(_infeasColorFilter))
        AddHandler ckbColorByFeas.CheckedChanged, AddressOf Me.ckbColorByFeas_CheckedChanged
    End Sub

    Private Sub btnRescaleAxes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRescaleAxes.Click
        Me.ScaleAxes()
    End Sub

#Region "Duplicates Filter"

    Private Sub ResolveDuplicateFilter()
        Me.myDupFilter = Nothing
        If (Me.myViewMgr Is Nothing) Then
            Return
        End If

        For Each solFilt As ResultViewManager.ISolutionFilter In Me.myViewMgr.VisibilityFilters
            Dim dupFilt As DuplicateFilter = TryCast(solFilt, DuplicateFilter)
            If (dupFilt IsNot Nothing) Then
                Me.myDupFilter = dupFilt
                Exit For
            End If
        Next solFilt

        If (Me.myDupFilter Is Nothing) Then
            ' Built from the manager's current view solutions at the time of resolving.
            Me.myDupFilter = New DuplicateFilter("Last Period Duplicate Filter", Me.myViewMgr.AllCurrentViewSolutions)
        End If
    End Sub

    Private Sub ResolveDuplicateFilterAll()
        Me.myDupFilterAll = Nothing
        If (Me.myViewMgr Is Nothing) Then
            Return
        End If

        For Each solFilt As ResultViewManager.ISolutionFilter In Me.myViewMgr.VisibilityFilters
            Dim dupFilt As DuplicateFilterAll = TryCast(solFilt, DuplicateFilterAll)
            If (dupFilt IsNot Nothing) Then
                Me.myDupFilterAll = dupFilt
                Exit For
            End If
        Next solFilt

        If (Me.myDupFilterAll Is Nothing) Then
            Me.myDupFilterAll = New DuplicateFilterAll("Last Period Duplicate Filter", Me.myViewMgr.AllCurrentViewSolutions)
        End If
    End Sub

    Private Sub ckbDupFilter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbDupFilter.CheckedChanged
        If (Me.ckbDupFilter.Checked) Then
            ' Each check builds a new filter from AllCurrentViewSolutions at that moment
            ' rather than reusing the resolved one. Unchecking removes exactly the instance
            ' held and clears the field.
            Me.myDupFilter = New DuplicateFilter("Last Period Duplicate Filter", Me.myViewMgr.AllCurrentViewSolutions)
            Me.myViewMgr.VisibilityFilters.Add(Me.myDupFilter)
        Else
            Me.myViewMgr.VisibilityFilters.Remove(Me.myDupFilter)
            Me.myDupFilter = Nothing
        End If
    End Sub

    Private Sub ckbDupFilterAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbDupFilterAll.CheckedChanged
        If (Me.ckbDupFilterAll.Checked) Then
            ' Same as the last-period box: a new filter per check, built from the solutions
            ' current at that moment.
            Me.myDupFilterAll = New DuplicateFilterAll("All Periods Duplicate Filter", Me.myViewMgr.AllCurrentViewSolutions)
            Me.myViewMgr.VisibilityFilters.Add(Me.myDupFilterAll)
        Else
            Me.myViewMgr.VisibilityFilters.Remove(Me.myDupFilterAll)
            Me.myDupFilterAll = Nothing
        End If
    End Sub

#End Region 'Duplicates Filter

#End Region 'Event Handlers

    Public Sub New()
        _showPointLabels = False
        _showGrids = True
        _showDropLines = False
        _numDims = 0
        _view = ViewEnum.Custom
        _ptSize = 4
        _ser2SRIMap = New Common.Collections.List(Of SolverRunInfo)(100)
        _initGroupAssigned = False
        ' The bound 2 gives three slots, 0 to 2. These match the axIndex values X=0, Y=1, Z=2
        ' passed by the combo handlers.
        _axisGroups = New ResponseFunctionGroup(2) {}
        _axisCombos = New ComboBox(2) {}
        _dragSelecting = False
        _dragSelInitPt = Nothing
        _dragSelCurrPt = Nothing
        _selPen = New Pen(Color.Black) With {.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash}
        _needPtLabelRefresh = True
        InitializeComponent()
        ' The combos exist only after InitializeComponent, so they are stored here, after it.
        _axisCombos(0) = comboXAxis
        _axisCombos(1) = comboYAxis
        _axisCombos(2) = comboZAxis
    End Sub

    ''' <summary>
    ''' Initializes the same fields as the parameterless constructor, so a change to one must be
    ''' made in both.
    ''' </summary>
    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)
        _showPointLabels = False
        _showGrids = True
        _showDropLines = False
        _numDims = 0
        _view = ViewEnum.Custom
        _ptSize = 4
        _ser2SRIMap = New Common.Collections.List(Of SolverRunInfo)(100)
        _initGroupAssigned = False
        _axisGroups = New ResponseFunctionGroup(2) {}
        _axisCombos = New ComboBox(2) {}
        _dragSelecting = False
        _dragSelInitPt = Nothing
        _dragSelCurrPt = Nothing
        _selPen = New Pen(Color.Black) With {.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash}
        _needPtLabelRefresh = True
        InitializeComponent()
        _axisCombos(0) = comboXAxis
        _axisCombos(1) = comboYAxis
        _axisCombos(2) = comboZAxis
    End Sub

    Private Class InfeasibilityVisibilityFilter
        Inherits ResultViewManager.ViolationsSolutionFilter

        Public Sub New(ByVal name As String, ByVal sos As SystemOfSystems)
            MyBase.New(name, Nothing, True, False, True, "Filters out any solutions that have limit violations.")
            Me.ResetSOS(sos)
        End Sub

        Public Sub ResetSOS(ByVal sos As SystemOfSystems)
            ' With no system of systems, the extractor is cleared rather than built.
            MyBase.ResponseSetExtractor = If(sos Is Nothing, Nothing, New MultiSameSOSResponseSetExtractor(sos))
        End Sub
    End Class

    Private Class SelectionFilter
        Inherits ResultViewManager.SolutionGroupSolutionFilter

        Public Sub New(ByVal name As String)
            MyBase.New(name, "Filters out any solution not in the accumulated set of specific solutions.")
        End Sub
    End Class

    ''' <summary>
    ''' Kept as a separate type from SelectionFilter even though the bodies match. This lets the
    ''' TryCast scans in ResolveSelectionFilter and ResolveSelectionVisiblityFilter each find
    ''' only their own kind of filter.
    ''' </summary>
    Private Class SelectionVisibilityFilter
        Inherits ResultViewManager.SolutionGroupSolutionFilter

        Public Sub New(ByVal name As String)
            MyBase.New(name, "Filters out any solution not in the accumulated set of specific solutions.")
        End Sub
    End Class

    Partial Private Class FeasibilityColorFilter
        Inherits ResultViewManager.FeasibilityColorFilter

        Public Sub ResetSOS(ByVal sos As SystemOfSystems)
            ' Same rule as the visibility filter: a Nothing sos clears the extractor.
            MyBase.ResponseSetExtractor = If(sos Is Nothing, Nothing, New MultiSameSOSResponseSetExtractor(sos))
        End Sub
    End Class

End Class
