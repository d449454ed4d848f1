Imports System.Drawing.Imaging
Imports Common
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Util
Imports C1.Win.C1Chart3D

Partial Public Class ucParetoPlot3D
    Inherits ucViewManaged


    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.Repaint), _
     System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("True if the values should be shown on the axes of the plot and false " & _
                                       "otherwise.")> _
    Public Property ShowAxisValues() As Boolean
        Get
            ' Only the X axis is read here. The setter always writes the same format to X, Y and
            ' Z, so X stands for all three.
            Return chrtPareto.ChartArea.AxisX.AnnoFormat <> C1.Win.C1Chart3D.FormatEnum.User0
        End Get

        Set(ByVal value As Boolean)
            Dim format As C1.Win.C1Chart3D.FormatEnum = If(value, C1.Win.C1Chart3D.FormatEnum.General, _
                                                           C1.Win.C1Chart3D.FormatEnum.User0)
            ' An empty format string goes with General (values shown). The "+ ;- " string goes with
            ' User0 (values hidden).
            Dim formatString As String = If(value, String.Empty, "+ ;- ")
            With chrtPareto.ChartArea
                .AxisX.AnnoFormat = format
                .AxisY.AnnoFormat = format
                .AxisZ.AnnoFormat = format

                .AxisX.AnnoFormatString = formatString
                .AxisY.AnnoFormatString = formatString
                .AxisZ.AnnoFormatString = formatString
            End With
        End Set
    End Property


#Region "View Controls"

    <System.ComponentModel.Bindable(True), _
    System.ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.Repaint), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("The viewpoint to serve as the initial viewpoint of the chart.")> _
    Public Property CurrentView() As ViewEnum
        Get
            Return _view
        End Get

        Set(ByVal value As ViewEnum)
            ' Custom throws. A value not listed here leaves both the chart and _view unchanged.
            Select Case value
                Case ViewEnum.NorthEast
                    SetNorthEastView()
                Case ViewEnum.Front
                    SetFrontView()
                Case ViewEnum.Right
                    SetRightView()
                Case ViewEnum.SouthEast
                    SetSouthEastView()
                Case ViewEnum.SouthWest
                    SetSouthWestView()
                Case ViewEnum.NorthWest
                    SetNorthWestView()
                Case ViewEnum.Top
                    SetTopView()
                Case ViewEnum.Bottom
                    SetBottomView()
                Case ViewEnum.Left
                    SetLeftView()
                Case ViewEnum.Back
                    SetBackView()
                Case ViewEnum.Custom
                    Throw New ArgumentException("ViewEnum.Custom cannot be specified in the set portion of the " & _
                                                "CurrentView property.")
            End Select
        End Set
    End Property


    Public Sub SetFrontView()
        ' The other presets call this first, so their rotations always start from the front
        ' orientation rather than adding to the previous one.
        chrtPareto.ChartArea.View.View3D = View3DEnum.Front
        ' Callers set _view after calling this method, because this line would otherwise leave
        ' _view as Front.
        _view = ViewEnum.Front
    End Sub


    Public Sub SetBackView()
        SetFrontView()
        ' Rotations are in degrees and are applied after the front reset.
        chrtPareto.ChartArea.View.RotationY = 180
        _view = ViewEnum.Back
    End Sub


    Public Sub SetLeftView()
        SetFrontView()
        chrtPareto.ChartArea.View.RotationY = 90
        _view = ViewEnum.Left
    End Sub


    Public Sub SetRightView()
        SetFrontView()
        chrtPareto.ChartArea.View.RotationY = -90
        _view = ViewEnum.Right
    End Sub


    Public Sub SetTopView()
        SetFrontView()
        chrtPareto.ChartArea.View.RotationX = -90
        _view = ViewEnum.Top
    End Sub


    Public Sub SetBottomView()
        SetFrontView()
        chrtPareto.ChartArea.View.RotationX = 90
        _view = ViewEnum.Bottom
    End Sub


    Public Sub SetNorthEastView()
        SetFrontView()
        With chrtPareto.ChartArea.View
            ' Northeast and northwest differ only in the sign of RotationY. North and south differ
            ' only in the sign of RotationX.
            .RotationY = -30      'value in degrees
            .RotationX = -30      'value in degrees
        End With
        _view = ViewEnum.NorthEast
    End Sub


    Public Sub SetNorthWestView()
        SetFrontView()
        With chrtPareto.ChartArea.View
            .RotationY = 30      'value in degrees
            .RotationX = -30     'value in degrees
        End With
        _view = ViewEnum.NorthWest
    End Sub


    Public Sub SetSouthEastView()
        SetFrontView()
        With chrtPareto.ChartArea.View
            .RotationY = -30     'value in degrees
            .RotationX = 30      'value in degrees
        End With
        _view = ViewEnum.SouthEast
    End Sub


    Public Sub SetSouthWestView()
        SetFrontView()
        With chrtPareto.ChartArea.View
            .RotationY = 30      'value in degrees
            .RotationX = 30      'value in degrees
        End With
        _view = ViewEnum.SouthWest
    End Sub

#End Region

    <System.ComponentModel.Browsable(False)> _
    Public Property ShowOnlyFeasible() As Boolean
        Get
            ' Without a view manager this reads False, and the setter does nothing, not even
            ' ResetRadios.
            Return myViewMgr IsNot Nothing AndAlso _
                   myViewMgr.VisibilityFilters.Contains(_hideInfeasFilter)
        End Get

        Set(ByVal value As Boolean)
            If myViewMgr IsNot Nothing Then
                If value Then
                    myViewMgr.VisibilityFilters.Add(_hideInfeasFilter)
                Else
                    myViewMgr.VisibilityFilters.Remove(_hideInfeasFilter)
                End If
                ResetRadios()
            End If
        End Set
    End Property


    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.Repaint), _
     System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("Whether or not to show the indexes of the points on the chart.")> _
    Public Property ShowPointLabels() As Boolean
        Get
            Return _showPointLabels
        End Get

        Set(ByVal value As Boolean)
            ' An unchanged value returns early, so the chart is not touched again.
            If _showPointLabels = value Then Return
            _showPointLabels = value
            ManagePointLabels()
        End Set
    End Property


    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.Repaint), _
     System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("Whether or not to show grid lines on the forward facing planes of the " & _
                                       "chart.")> _
    Public Property ShowGrids() As Boolean
        Get
            Return _showGrids
        End Get

        Set(ByVal value As Boolean)
            If _showGrids = value Then Return
            _showGrids = value
            ManageGrids()
        End Set
    End Property


    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.Repaint), _
     System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("Whether or not to show lines dropped from the points to the YZ " & _
                                       "plane.")> _
    Public Property ShowDropLines() As Boolean
        Get
            Return _showDropLines
        End Get

        Set(ByVal value As Boolean)
            If _showDropLines = value Then Return
            _showDropLines = value
            ManageDropLines()
        End Set
    End Property


    ''' <summary>
    ''' Redraws the pareto plot.  This function is long, because it handles all the different possibilities that 
    ''' could arise based on the GUI data.
    ''' </summary>
    Public Sub RedrawChart()
        ' The readouts are zeroed before the manager check, so a control without a manager shows
        ' zeros and not stale counts.
        tslFeasibleDat.Text = "0"
        tslInfeasibleDat.Text = "0"
        tslNumPtsDat.Text = "0"

        If myViewMgr Is Nothing Then Return

        ' Get the old number of dimensions
        Dim oldNumDims = _numDims
        Dim showLabels As Boolean = Me.ShowPointLabels

        ' BeginUpdate is always paired with the EndUpdate in the Finally block, including on the
        ' early Return and on the fitness exception below.
        chrtPareto.BeginUpdate()

        ' We wrap everything in a try/finally block so that the EndUpdate is always called on the chart.
        Try
            'do the rest of initialization before potentially exiting
            Dim numPts As Integer = myViewMgr.NumCurrentSolutions
            ' This keeps the smallest point count seen across redraws.
            m_leastNumPoints = Math.Min(m_leastNumPoints, numPts)
            Dim chrtSeries As New Chart3DDataSetPoint
            ' A fresh empty data set is attached before the empty check, so the previous points
            ' are cleared even when there are no solutions.
            chrtPareto.ChartGroups(0).ChartData.SetPoint = chrtSeries
            ' Set the number of dimensions back to zero each time.
            _numDims = 0

            ' All the stuff below will be handled automatically by the managing function.
            If numPts = 0 Then Return
            ' We want to refresh the point labels because we are going to be adding new points.
            _needPtLabelRefresh = True

            ' Determine how many dimensions the user has selected to display
            For Each group In _axisGroups
                ' Each non-null entry of _axisGroups counts as one displayed dimension. Indexes 0,
                ' 1 and 2 map to X, Y and Z.
                If group IsNot Nothing Then
                    _numDims += 1
                End If
            Next

            ' Extract the current axis set.
            Dim xGroup As ResponseFunctionGroup = _axisGroups(0)
            Dim yGroup As ResponseFunctionGroup = _axisGroups(1)
            Dim zGroup As ResponseFunctionGroup = _axisGroups(2)

            ' Get all the solutions.
            Dim vSlns = myViewMgr.AllCurrentVisibleViewSolutions

            ' Set the axis labels, if necessary.
            With chrtPareto.ChartArea
                .AxisX.Title = If(xGroup Is Nothing, String.Empty, "Group " & ControlChars.Quote & _
                                                                   xGroup.StringID & ControlChars.Quote & " Fitness")
                .AxisY.Title = If(yGroup Is Nothing, String.Empty, "Group " & ControlChars.Quote & _
                                                                   yGroup.StringID & ControlChars.Quote & " Fitness")
                .AxisZ.Title = If(zGroup Is Nothing, String.Empty, "Group " & ControlChars.Quote & _
                                                                   zGroup.StringID & ControlChars.Quote & " Fitness")
            End With

            'need to track solutions for later use in applying multiple point metadata filters
            'don't include any selection filters
            Dim counter As Integer = 0
            ' The capacity is only a preallocation. The list grows by one entry per distinct
            ' display property within each solution set.
            _visSeriesInfo = New List(Of Pair(Of SolutionDisplayProperties, List(Of SOSUpgradeConfiguration)))(vSlns.Count * 10)
            Dim showSol As Boolean
            Dim feasNum As Integer = 0
            Dim infeasNum As Integer = 0
            _ser2SRIMap.Clear()
            ' Series are keyed per solution set, because propToInd is rebuilt for each key. For
            ' example, set A with red and blue points and set B with red points gives three
            ' series, and _ser2SRIMap = [A, A, B].
            For Each kvp In vSlns
                'need to iterate various display properties to distinguish different potential series
                Dim propToInd As New Dictionary(Of SolutionDisplayProperties, Integer)(25)
                For Each sol In kvp.Value
                    ' True here means the solution has a limit violation, so it is counted as
                    ' infeasible. Every solution is still added to a series whatever this value
                    ' is.
                    showSol = sol.HasAnyLimitViolations(False, True)
                    If showSol Then
                        infeasNum += 1
                    Else
                        feasNum += 1
                    End If
                    'get point shape properties
                    Dim cdp = myViewMgr.DisplayProperties(sol, kvp.Key)
                    Dim ptShapeInd As Integer = 0
                    If Not propToInd.TryGetValue(cdp, ptShapeInd) Then
                        ' The new series index equals the current list length. _ser2SRIMap,
                        ' _visSeriesInfo and the chart series added below therefore share one
                        ' index.
                        ptShapeInd = _visSeriesInfo.Count
                        'need to make a new series
                        propToInd.Add(cdp, ptShapeInd)
                        _ser2SRIMap.Add(kvp.Key)
                        _visSeriesInfo.Add(Common.Util.UtilFuncs.MakePair(cdp, New List(Of SOSUpgradeConfiguration)(kvp.Value.Count)))
                    End If
                    'add solution
                    'add to current index list
                    _visSeriesInfo(ptShapeInd).Second.Add(sol)
                Next
            Next

            'create series
            For i = 0 To _visSeriesInfo.Count - 1
                Dim pSInfo = _visSeriesInfo(i)
                ' Each entry holds at least one solution, because an entry is only created while
                ' adding a solution, so this array is never empty.
                Dim chrtPts(pSInfo.Second.Count - 1) As Chart3DPoint
                Dim newSeriesInd As Integer
                For j = 0 To pSInfo.Second.Count - 1
                    Dim sol = pSInfo.Second(j)

                    'now get fitness and set coordinates
                    Dim coords(2) As Double
                    Dim gp As ResponseFunctionGroup
                    For k = 0 To 2
                        gp = _axisGroups(k)
                        ' An axis with no group leaves that coordinate at 0.
                        If gp Is Nothing Then Continue For
                        Dim gpVal As Double = 0
                        If sol.TransformedResponses.TryGetValue(gp.GetTypeAndIDString(), gpVal) Then
                            coords(k) = gpVal
                        Else
                            ' This exception leaves the readouts at "0". Series added before it
                            ' remain on the chart, and the Finally block still runs.
                            Throw New ApplicationError("Unable to get fitness value for " & gp.GetTypeAndIDString() & _
                                                       " from a response set.")
                        End If
                    Next
                    'now set coords
                    chrtPts(j).X = coords(0)
                    chrtPts(j).Y = coords(1)
                    chrtPts(j).Z = coords(2)
                Next
                ' Series are added in _visSeriesInfo order, so the returned index matches i.
                ' ManagePointLabels relies on this order.
                newSeriesInd = chrtSeries.AddSeries(chrtPts)
                With chrtSeries.SeriesCollection(newSeriesInd).Style.SymbolStyle
                    .Color = pSInfo.First.Color
                    .Shape = SymbolShapeEnum.Sphere
                    ' The size is the base point size times the display weight, rounded by CInt.
                    ' For example, 5 * 1.5 = 7.5 gives 8, and 5 * 0.5 = 2.5 gives 2.
                    .Size = CInt(_ptSize * pSInfo.First.Weight)

                End With
            Next
            'update up/infeasible readout
            tslFeasibleDat.Text = feasNum.ToString()
            tslInfeasibleDat.Text = infeasNum.ToString()
            tslNumPtsDat.Text = (feasNum + infeasNum).ToString()
            ' Do any exlusive autoscaling that is deemed necessary.
            ScaleUpAxes()
        Finally

            ' This runs on every exit, so control states follow the dimension count even for an
            ' empty or failed redraw.
            ManageControls()

            ' If the number of dimensions changed, we reset the view dependent stuff.
            If oldNumDims <> _numDims Then
                ManageView()
            End If

            AssertAutoscaling(False)

            ' The legend and labels are updated after EndUpdate. The labels use the _visSeriesInfo
            ' and _needPtLabelRefresh values set above.
            chrtPareto.EndUpdate()
            ManageActionLegend()
            ManagePointLabels()
        End Try
    End Sub

    Public Sub CopyChartToClipboard()
        chrtPareto.SaveImage(ImageFormat.Jpeg, chrtPareto.Size)
    End Sub

#Region "Point Size Controls"


    <System.ComponentModel.Bindable(True), _
     System.ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.Repaint), _
     System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.Description("The size in pixels of the points that appear on the chart.")> _
    Public Property PointSize() As Integer
        Get
            Return _ptSize
        End Get

        Set(ByVal value As Integer)
            ' An unchanged value returns before the range check. Values above 10 throw and leave
            ' _ptSize unchanged.
            If value = _ptSize Then Return
            If value > 10 Then
                Throw New ArgumentException("The PointSize of the 3D Pareto Plot cannot be less than 1 or larger " & _
                                            "than 10.")
            End If
            _ptSize = value
            ' The chart is updated before the point size control.
            ManagePointSize()
            ManagePointSizeControl()
        End Set
    End Property
#End Region

#Region " Overrides Events Needed Upon Load or Dispose "

    ''' <summary>
    ''' Causes the chart to refresh its contents by redrawing the chart.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        RedrawChart()
        ResetRadios()
    End Sub


    ''' <summary>
    ''' Loads the control.
    ''' </summary>
    ''' <param name="e">the parameters to the event</param>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Reset the radio buttons.
        ResetRadios()

        ' Update the dropline and grid checkboxes.
        ManagePointLabelsCheck()
        ManageDropLines()
        ManageDropLinesCheck()
        ManageGrids()
        ManageShowGridsCheck()
        ManagePointSize()
        ManagePointSizeControl()
        ManageControls()
        ManageView()

        'hook event handlers
        AddHandler chrtPareto.ChartArea.View.AfterRotate, AddressOf chrtPareto_AfterRotate
        AddHandler nudPointSize.ValueChanged, AddressOf nudPointSize_ValueChanged
        ManageActionLegend()
        ManageActionLabel()
    End Sub


    ''' <summary>
    ''' Disposes this control.
    ''' </summary>
    ''' <param name="e">the parameters to the event</param>
    Protected Overrides Sub OnDisposed(ByVal e As EventArgs)
        ' Manager events are detached first, so no manager event reaches this control while it and
        ' its filters are being torn down.
        SuspendManagerListening()
        MyBase.OnDisposed(e)

        ' Dispose of the various list objects we created.
        mySelFilter = Nothing
        myDupFilter = Nothing
        myDupFilterAll = Nothing
        mySelVisFilter = Nothing
        _hideInfeasFilter = Nothing
        If _visSeriesInfo IsNot Nothing Then _visSeriesInfo.Clear()
        _infeasColorFilter = Nothing
        If _ser2SRIMap IsNot Nothing Then _ser2SRIMap.Clear()
    End Sub

#End Region

#Region "Event Handlers"

    Protected Overrides Sub OnViewManagerChanged(ByVal prevMgr As ResultViewManager)
        ' Autoscaling is enabled before the axis combos and filters are rebuilt for the new
        ' manager. The base handler runs last.
        AssertAutoscaling(True)

        RebindAxisCombos()

        ResolveSelectionFilter()
        ResolveSelectionVisiblityFilter()
        ResolveFeasibilityVisibilityFilter()
        ResolveFeasibilityColorFilter()
        ResolveDuplicateFilter()
        ResolveDuplicateFilterAll()

        MyBase.OnViewManagerChanged(prevMgr)
    End Sub


    ''' <summary>
    ''' Occurs whenever the chart area is repainted. We use this to draw the square used for selection.
    ''' </summary>
    ''' <param name="args">paremeters of the paint</param>
    Protected Sub paretoChrt_OnPaint(ByVal sender As Object, ByVal args As System.Windows.Forms.PaintEventArgs) Handles chrtPareto.Paint
        ' If we're in the middle of dragging, we draw the selection rectangle.
        If _dragSelecting Then
            ' The rectangle is drawn only while a drag is in progress, on top of the chart's own
            ' painting.
            Dim selRec As Rectangle = GetNormalizedRectangle(_dragSelInitPt, _dragSelCurrPt)
            args.Graphics.DrawRectangle(_selPen, selRec)
        End If
    End Sub


    Protected Overrides Sub SuspendManagerListening()
        If myViewMgr Is Nothing Then Return
        ' This list must match ResumeManagerListening exactly. A handler added there but not
        ' removed here would stay attached to the old manager, and a repeated resume would fire it
        ' twice.
        RemoveHandler myViewMgr.AddedVisibilityFilter, AddressOf myViewMgr_OnFilterChange
        RemoveHandler myViewMgr.RemovedVisibilityFilter, AddressOf myViewMgr_OnFilterChange
        RemoveHandler myViewMgr.VisibilityFilterUpdated, AddressOf myViewMgr_OnFilterChange
        RemoveHandler myViewMgr.AddedSelectionFilter, AddressOf myViewMgr_OnFilterChange
        RemoveHandler myViewMgr.RemovedSelectionFilter, AddressOf myViewMgr_OnFilterChange
        RemoveHandler myViewMgr.BulkPointMetadataChange, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.PointMetadataPropertyAdded, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.PointMetadataPropertyChanged, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.PointMetadataPropertyRemoved, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.BulkRunInfoMetadataChange, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.RunInfoMetadataChanged, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.RunInfoMetadataPropertyAdded, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.RunInfoMetadataPropertyChanged, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.RunInfoMetadataPropertyRemoved, AddressOf myViewMgr_MetadataChange
        RemoveHandler myViewMgr.AddedSelectedRunInfo, AddressOf myViewMgr_ChangedSelectedRunInfos
        RemoveHandler myViewMgr.RemovedSelectedRunInfo, AddressOf myViewMgr_ChangedSelectedRunInfos
        RemoveHandler myViewMgr.SelectionFilterUpdated, AddressOf myViewMgr_SelectionFilterUpdated
    End Sub

    Protected Overrides Sub ResumeManagerListening()
        If myViewMgr Is Nothing Then Return
        ' Every AddHandler here needs a matching RemoveHandler in SuspendManagerListening.
        AddHandler myViewMgr.AddedVisibilityFilter, AddressOf myViewMgr_OnFilterChange
        AddHandler myViewMgr.RemovedVisibilityFilter, AddressOf myViewMgr_OnFilterChange
        AddHandler myViewMgr.VisibilityFilterUpdated, AddressOf myViewMgr_OnFilterChange
        AddHandler myViewMgr.AddedSelectionFilter, AddressOf myViewMgr_OnFilterChange
        AddHandler myViewMgr.RemovedSelectionFilter, AddressOf myViewMgr_OnFilterChange
        AddHandler myViewMgr.BulkPointMetadataChange, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.PointMetadataPropertyAdded, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.PointMetadataPropertyChanged, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.PointMetadataPropertyRemoved, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.BulkRunInfoMetadataChange, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.RunInfoMetadataChanged, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.RunInfoMetadataPropertyAdded, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.RunInfoMetadataPropertyChanged, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.RunInfoMetadataPropertyRemoved, AddressOf myViewMgr_MetadataChange
        AddHandler myViewMgr.AddedSelectedRunInfo, AddressOf myViewMgr_ChangedSelectedRunInfos
        AddHandler myViewMgr.RemovedSelectedRunInfo, AddressOf myViewMgr_ChangedSelectedRunInfos
        AddHandler myViewMgr.SelectionFilterUpdated, AddressOf myViewMgr_SelectionFilterUpdated
    End Sub
#End Region


    ''' <summary>
    ''' Manages the view of the chart.
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' This routine determines the best view for the current combination of response functions chosen for each 
    ''' axis.
    ''' </remarks>
    Protected Sub ManageView()
        ' Determine how many dimensions the user has selected to display
        Dim xDefined As Boolean = (_axisGroups(0) IsNot Nothing)
        Dim yDefined As Boolean = (_axisGroups(1) IsNot Nothing)
        Dim zDefined As Boolean = (_axisGroups(2) IsNot Nothing)

        ' The choice is made from which axes are set. X only, Y only, or X and Y gives the front
        ' view. Z only, or Y and Z, gives the left view. X and Z gives the bottom view. All three
        ' give the northeast view.
        Dim neCond As Boolean = xDefined AndAlso Not yDefined AndAlso Not zDefined
        Dim seCond As Boolean = Not xDefined AndAlso yDefined AndAlso Not zDefined
        Dim fCond As Boolean = Not xDefined AndAlso Not yDefined AndAlso zDefined
        Dim rCond As Boolean = xDefined AndAlso yDefined AndAlso Not zDefined
        Dim tCond As Boolean = xDefined AndAlso Not yDefined AndAlso zDefined
        Dim lCond As Boolean = Not xDefined AndAlso yDefined AndAlso zDefined
        Dim neiCond As Boolean = xDefined AndAlso yDefined AndAlso zDefined

        ' _numDims comes from the last RedrawChart, while the conditions read _axisGroups
        ' directly. A zero count forces the front view whatever axes are set.
        If _numDims = 0 OrElse neCond OrElse seCond OrElse rCond Then
            SetFrontView()
        ElseIf fCond OrElse lCond Then
            SetLeftView()
        ElseIf tCond Then
            SetBottomView()
        ElseIf neiCond Then
            SetNorthEastView()
        End If

        ' Handle the case that we're showing fewer than 3 dimensions
        With chrtPareto.Interaction.Actions
            ' Rotation actions are enabled only for three dimensions. Reset and Scale are always
            ' enabled.
            .Item("Rotate").Enabled = _numDims > 2
            .Item("Reset").Enabled = True
            .Item("Scale").Enabled = True
            .Item("SetFreeRotation").Enabled = _numDims > 2
            .Item("SetRotationAxisX").Enabled = _numDims > 2
            .Item("SetRotationAxisY").Enabled = _numDims > 2
            .Item("SetRotationAxisZ").Enabled = _numDims > 2
        End With
    End Sub


    Protected Sub ManageControls()
        ' Enable the view buttons as necessary.
        ManageViewButtons()

        ' Disable the Dropline checkbox if the number of dims is less than 3
        If _numDims < 3 Then
            cbDropLines.Checked = False
            cbDropLines.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Manages the enabled state of the Orthographic and Isometric buttons.
    ''' </summary>
    Protected Sub ManageViewButtons()
        btnBottomOrtho.Enabled = _numDims > 2
        btnTopOrtho.Enabled = _numDims > 2
        btnRightOrtho.Enabled = _numDims > 2
        btnLeftOrtho.Enabled = _numDims > 2
        ' Front and back stay available for any dimension count. The other presets need three
        ' dimensions.
        btnFrontOrtho.Enabled = True
        btnBackOrtho.Enabled = True
        btnNEIso.Enabled = _numDims > 2
        btnNWIso.Enabled = _numDims > 2
        btnSEIso.Enabled = _numDims > 2
        btnSWIso.Enabled = _numDims > 2
    End Sub


    Protected Sub ManageGrids()
        'should only grid the planes that face forward
        Dim cArea = chrtPareto.ChartArea

        ' X has ends on the XY and XZ planes
        With cArea.AxisX.MajorGrid
            ' Each axis grid is switched on the two planes that contain that axis, all from the
            ' one flag.
            .IsOnXYPlane = _showGrids
            .IsOnXZPlane = _showGrids
        End With

        ' Y has ends on the XY and YZ planes
        With cArea.AxisY.MajorGrid
            .IsOnXYPlane = _showGrids
            .IsOnYZPlane = _showGrids
        End With

        ' Z has ends on the XZ and YZ planes
        With cArea.AxisZ.MajorGrid
            .IsOnXZPlane = _showGrids
            .IsOnYZPlane = _showGrids
        End With
    End Sub

    Protected Sub ManageShowGridsCheck()
        ' The handler is detached while Checked is set from the field, so this sync does not feed
        ' back into cbShowGrids_CheckedChanged.
        RemoveHandler cbShowGrids.CheckedChanged, AddressOf cbShowGrids_CheckedChanged
        cbShowGrids.Checked = _showGrids
        AddHandler cbShowGrids.CheckedChanged, AddressOf cbShowGrids_CheckedChanged
    End Sub

    Protected Sub ManagePointLabels()
        Dim shown As Boolean = ShowPointLabels
        Dim ptLabColl As Chart3DLabelsCollection = chrtPareto.ChartLabels.LabelsCollection
        ' Visibility is applied to every existing label on each call, even when no rebuild
        ' follows.
        For Each ptLab As Chart3DLabel In ptLabColl
            ptLab.Visible = shown
        Next

        ' A rebuild happens only after RedrawChart sets the flag. When labels are hidden, the flag
        ' stays set, so the rebuild happens once they are shown.
        If Not _needPtLabelRefresh Then Return
        If shown AndAlso _visSeriesInfo IsNot Nothing Then
            'We enlarge the cache size here to room for at most the current solutions.  We are also assuming that the current solutions and all other points besides the current ones are disjoint.
            'This is a valid assumption since currently the only way solutions could be registered as other points is by adding them via copying and pasting.
            Dim numPts As Integer = myViewMgr.NumCurrentSolutions
            ' Capacity never shrinks here. Extra labels are removed at the end instead.
            ptLabColl.Capacity = Math.Max(numPts, ptLabColl.Count)
            'keeps track of how many labels we have used
            Dim counter As Integer = 0
            ' Existing labels are reused in order until they run out, and new ones are added after
            ' that. For example, 5 labels for 3 points reuses 3 and removes 2, while 2 labels for
            ' 4 points reuses 2 and adds 2.
            Dim recycle As Boolean = (counter < ptLabColl.Count)
            Dim txt As String
            For i = 0 To _visSeriesInfo.Count - 1
                Dim pSInfo = _visSeriesInfo(i)
                For j = 0 To pSInfo.Second.Count - 1
                    Dim sol = pSInfo.Second(j)
                    txt = sol.EvaluationNumber.ToString()
                    Dim lab = If(recycle, ptLabColl(counter), ptLabColl.AddNewLabel())
                    counter += 1

                    With lab.AttachMethodData
                        ' Point and series indexes follow the same loop order used to add the
                        ' chart series, so each label attaches to its own point.
                        .PointIndex = j
                        .SeriesIndex = i
                    End With

                    If recycle Then
                        'here we assume points are inserted into the label collection in the order in which we go through the series
                        recycle = (counter < ptLabColl.Count)
                        ' An unchanged text is skipped, but the attach indexes above have already
                        ' been updated.
                        If lab.Text = txt Then Continue For
                    Else
                        'label was just added
                        lab.Offset = 2
                        lab.AttachMethod = AttachMethodEnum.DataIndex
                        lab.Visible = True
                    End If

                    lab.Text = sol.EvaluationNumber.ToString()
                Next
            Next
            ' Labels beyond the number of points are removed from the end.
            While ptLabColl.Count > counter
                ptLabColl.RemoveAt(ptLabColl.Count - 1)
            End While
            _needPtLabelRefresh = False
        End If
    End Sub

End Class
