' Shows every current-view solution of a result view manager as a line in a parallel coordinate
' plot, with one axis per response function group, and keeps the plot and the manager's filters in
' step in both directions. Axis range changes become AxisFilter visibility filters in the manager.
' Line selection feeds a SelectionFilter, the plot's color scheme is captured in a ColorFilter,
' and "view only selected" fills a SelectionVisibilityFilter. Manager events come back as
' refreshed line colors, widths, selection and visibility, and handlers use Me(filter) to skip
' events raised by this control's own filters. ReloadAxes must run before ReloadData, because
' vertices are indexed by axis and each line's Tag holds the (run info, configuration) tuple that
' the rest of the code casts back.
Imports DRANONO
Imports DRANONO.DataProcessing.MOO
Imports MultiObjectiveVisualization
Imports MultiObjectiveVisualization.ParallelCoordinates
Imports Common.Collections
Imports Common.Events

Partial Public Class ucResponseGroupPCC
    Inherits ucViewManaged

    ''' <summary>
    ''' Visibility filter for one axis: a solution passes when its transformed response for the
    ''' group lies in the closed range [Bottom, Top]. For example, with Bottom 2 and Top 5, the
    ''' values 2 and 5 pass and 5.01 fails.
    ''' </summary>
    Private Class AxisFilter
        Inherits ResultViewManager.BasicSolutionFilter

        Private _rfGp As ResponseFunctionGroup
        Private _bottom As Double
        Private _top As Double

        Public Property Top() As Double
            Get
                Return _top
            End Get
            Set(ByVal value As Double)
                ' Assigning the value it already holds raises no update, so listeners only hear
                ' about real range changes.
                If value = _top Then Exit Property
                _top = value
                MyBase.RaiseUpdatedEvent()
            End Set
        End Property

        Public Property Bottom() As Double
            Get
                Return _bottom
            End Get
            Set(ByVal value As Double)
                If value = _bottom Then Exit Property
                _bottom = value
                MyBase.RaiseUpdatedEvent()
            End Set
        End Property

        Public ReadOnly Property ResponseFunctionGroup() As ResponseFunctionGroup
            Get
                Return _rfGp
            End Get
        End Property

        ''' <summary>
        ''' Default property that the manager calls per configuration; both bounds are inclusive.
        ''' </summary>
        Default Public Overrides ReadOnly Property Filter(ByVal config As SOSUpgradeConfiguration) As Boolean
            Get
                Dim myVal As Double = GetResponseValue(config, _rfGp)
                Return myVal >= _bottom AndAlso myVal <= _top
            End Get
        End Property

        Public Sub New(ByVal name As String, ByVal rfGp As ResponseFunctionGroup, ByVal bottom As Double, ByVal top As Double)
            MyBase.New(name, "")
            _rfGp = rfGp
            _bottom = bottom
            _top = top
        End Sub
    End Class

    ''' <summary>
    ''' Selection filter holding the solutions of the lines selected in the plot; it adds itself to
    ''' the manager's selection filters when lines are selected and removes itself when none are.
    ''' </summary>
    Private Class SelectionFilter
        Inherits ResultViewManager.SolutionGroupSolutionFilter
        ''' <summary>
        ''' True except while ReloadAxes resumes selection events, so that the empty selection left
        ''' by rebuilding the axes does not drop this filter from the manager.
        ''' </summary>
        Private _remFilter As Boolean = True

        Public Property RemoveFilterOnUpdate() As Boolean
            Get
                Return _remFilter
            End Get
            Set(ByVal value As Boolean)
                _remFilter = value
            End Set
        End Property

        ''' <summary>
        ''' Copies the plot's selection into the filter. Lines are read through the Tag tuple's
        ''' Second item.
        ''' </summary>
        Public Sub UpdateFilterSols(ByVal forPCC As ParallelCoordinateControl, ByVal forMgr As ResultViewManager)
            If forPCC.SelectedLines.Count = 0 Then
                If _remFilter Then forMgr.SelectionFilters.Remove(Me)
            Else
                BeginUpdate()
                Dim ode As Boolean = Clear()
                For Each myLine As Line In forPCC.SelectedLines
                    Dim mySol As SOSUpgradeConfiguration = DirectCast(myLine.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second
                    ' Solutions the manager already reports as selected are not added again.
                    If forMgr.IsSelected(mySol) Then Continue For
                    ' Or, not OrElse, so Add runs for every line; ode ends up True if Clear or any
                    ' Add changed the set, and EndUpdate receives that flag.
                    ode = ode Or Add(mySol)
                Next
                EndUpdate(ode)
                ' Adding only when absent keeps the filter in the manager list at most once.
                If Not forMgr.SelectionFilters.Contains(Me) Then forMgr.SelectionFilters.Add(Me)
            End If
            UpdateStringID()
        End Sub

        ''' <summary>
        ''' Pushes the manager's selection back onto the plot. Selection events are suspended so
        ''' that setting Selected does not re-enter SelectionChanged and UpdateFilterSols.
        ''' </summary>
        Public Sub UpdatePCCSols(ByVal forPCC As ParallelCoordinateControl, ByVal forMgr As ResultViewManager)
            forPCC.SuspendSelectionEvents()
            Try
                forPCC.ClearSelection()
                For Each myLine As Line In forPCC.Lines
                    myLine.Selected = forMgr.IsSelected(DirectCast(myLine.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second)
                Next
            Finally
                forPCC.ResumeSelectionEvents(False)
            End Try
        End Sub

        Private Sub UpdateStringID()
            ' The ID shows the current count, e.g. "(3)" after three solutions are added.
            MyBase.StringID = String.Format("Selected Lines of Response Function Group PCC ({0})", MyBase.Configurations.Count)
        End Sub

        Public Sub New(ByVal forPCC As ParallelCoordinateControl, ByVal forMgr As ResultViewManager)
            MyBase.New("Selected Lines of Response Function PCC", "Filters out any solution not in the accumulated set of specific solutions.")
            UpdateFilterSols(forPCC, forMgr)
        End Sub
    End Class

    ''' <summary>
    ''' Visibility filter filled by "view only selected"; it keeps a fixed set of solutions and has
    ''' no logic of its own.
    ''' </summary>
    Private Class SelectionVisibilityFilter
        Inherits ResultViewManager.SolutionGroupSolutionFilter
        Public Sub New(ByVal name As String)
            MyBase.New(name, "Filters out any solution not in the accumulated set of specific solutions.")
        End Sub
    End Class

    ''' <summary>
    ''' Color filter that mirrors the plot's color scheme in the manager, so other views can show
    ''' the same line colors; it also remembers the scheme so the plot can restore it after a
    ''' reload.
    ''' </summary>
    Private Class ColorFilter
        Inherits ResultViewManager.SpecificSolutionColorFilter

        ''' <summary>
        ''' Enough of the plot's color settings to reapply them: the scheme, up to two colors, and
        ''' the color axis index, where -1 means no axis.
        ''' </summary>
        Private Class SchemeInfo
            Public Scheme As ParallelCoordinateControl.ColorSchemes
            Public Color1 As System.Drawing.Color
            Public Color2 As System.Drawing.Color
            Public Axis As Integer

            Public Sub Clear()
                Scheme = ParallelCoordinateControl.ColorSchemes.None
                Color1 = System.Drawing.Color.Empty
                Color2 = System.Drawing.Color.Empty
                Axis = -1
            End Sub
        End Class

        Private _schemeInfo As New SchemeInfo()

        ''' <summary>
        ''' Rebuilds the filter from the plot's current scheme. The mapping is emptied first, with
        ''' EndUpdate(False), and the stored scheme info is reset before the new values are
        ''' captured.
        ''' </summary>
        Public Sub UpdateFilterSols(ByVal forPCC As ParallelCoordinateControl, ByVal forMgr As ResultViewManager)
            If forMgr Is Nothing Then Exit Sub
            BeginUpdate()
            Clear()
            EndUpdate(False)
            _schemeInfo.Clear()
            _schemeInfo.Scheme = forPCC.ColorScheme
            Select Case forPCC.ColorScheme
                Case ParallelCoordinateControl.ColorSchemes.None
                    ' With no scheme the filter leaves the manager. The
                    ' pccRFGroups_AfterColorSchemeApplied handler also removes it.
                    forMgr.ColorFilters.Remove(Me)
                Case ParallelCoordinateControl.ColorSchemes.Constant
                    _schemeInfo.Color1 = forPCC.ConstantSchemeColor
                    ' A constant scheme stores no per-solution map, because the Color property
                    ' returns Color1 for every solution, so only an update is raised.
                    MyBase.RaiseUpdatedEvent()
                Case ParallelCoordinateControl.ColorSchemes.DiscreteMap, ParallelCoordinateControl.ColorSchemes.Gradient
                    ' For discrete and gradient schemes, the color each line ends up with is
                    ' copied into the map, keyed by solution, along with the axis index the colors
                    ' came from.
                    _schemeInfo.Axis = forPCC.ColorAxis.Index
                    Dim mySols As New Common.Collections.Dictionary(Of SOSUpgradeConfiguration, System.Drawing.Color)(forPCC.Lines.Count)
                    For Each myLine As Line In forPCC.Lines
                        Dim mySol As SOSUpgradeConfiguration = DirectCast(myLine.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second
                        mySols.Add(mySol, myLine.Color)
                    Next
                    MyBase.Add(mySols)
            End Select
            ' The gradient's end colors are stored outside the Select, after the map has been
            ' built.
            If forPCC.ColorScheme = ParallelCoordinateControl.ColorSchemes.Gradient Then
                _schemeInfo.Color1 = forPCC.GradientSchemeColor1
                _schemeInfo.Color2 = forPCC.GradientSchemeColor2
            End If
        End Sub

        ''' <summary>
        ''' Paints each line with the color the filter holds for its solution, with redraw turned
        ''' off during the loop and restored to its former state afterwards.
        ''' </summary>
        Public Sub UpdatePCCSols(ByVal forPCC As ParallelCoordinateControl, ByVal forMgr As ResultViewManager)
            Dim origRedraw As Boolean = forPCC.Redraw(True)
            forPCC.Redraw(True) = False
            Try
                For Each l As Line In forPCC.Lines
                    Dim mySol As SOSUpgradeConfiguration = DirectCast(l.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second
                    l.Color = Colors(mySol)
                Next
            Finally
                forPCC.Redraw(origRedraw) = origRedraw
            End Try
        End Sub

        Default Public Overrides ReadOnly Property Color(ByVal solInfo As ResultViewManager.SolutionInfo) As System.Drawing.Color
            Get
                ' A constant scheme ignores the map and gives Color1 to every solution. Other
                ' schemes fall back to the base mapping, which per its description returns an
                ' empty color for unmapped solutions.
                If _schemeInfo.Scheme = ParallelCoordinateControl.ColorSchemes.Constant Then Return _schemeInfo.Color1
                Return MyBase.Color(solInfo)
            End Get
        End Property

        ''' <summary>
        ''' Reapplies the stored scheme to the plot, for example after ReloadPCC has rebuilt axes
        ''' and lines. The AfterColorSchemeApplied handler is detached while the scheme is set, so
        ''' UpdateFilterSols does not capture the half-restored state and overwrite the stored info.
        ''' </summary>
        Public Sub InstallSchemeInfo(ByVal uc As ucResponseGroupPCC, ByVal forPCC As ParallelCoordinateControl)
            If _schemeInfo Is Nothing Then Exit Sub
            Dim origRedraw As Boolean = forPCC.Redraw(True)
            forPCC.Redraw(True) = False
            RemoveHandler forPCC.AfterColorSchemeApplied, AddressOf uc.pccRFGroups_AfterColorSchemeApplied
            Try
                Select Case _schemeInfo.Scheme
                    Case ParallelCoordinateControl.ColorSchemes.DiscreteMap, ParallelCoordinateControl.ColorSchemes.Gradient
                        ' The color axis is restored before the scheme is set, so that the scheme
                        ' is applied on that axis. The bounds check skips the axis when the
                        ' rebuilt plot has fewer axes than the stored index.
                        If _schemeInfo.Axis >= 0 AndAlso _schemeInfo.Axis < forPCC.Axes.Count Then forPCC.ColorAxis = forPCC.Axes(_schemeInfo.Axis)
                End Select
                forPCC.ColorScheme = _schemeInfo.Scheme
                Select Case _schemeInfo.Scheme
                    Case ParallelCoordinateControl.ColorSchemes.Constant
                        forPCC.ConstantSchemeColor = _schemeInfo.Color1
                    Case ParallelCoordinateControl.ColorSchemes.Gradient
                        forPCC.GradientSchemeColor1 = _schemeInfo.Color1
                        forPCC.GradientSchemeColor2 = _schemeInfo.Color2
                End Select
            Finally
                ' The handler is reattached and redraw restored in Finally, so an exception while
                ' restoring leaves the control's wiring as it was.
                AddHandler forPCC.AfterColorSchemeApplied, AddressOf uc.pccRFGroups_AfterColorSchemeApplied
                forPCC.Redraw(origRedraw) = origRedraw
            End Try
        End Sub

        Public Sub New(ByVal forPCC As ParallelCoordinateControl, ByVal forMgr As ResultViewManager)
            MyBase.New("Response Function Group PCC Color Scheme", "Applies the color mapped to each point in the contained mapping.  For any solution not mapped, the return is an empty color.")
            UpdateFilterSols(forPCC, forMgr)
        End Sub
    End Class

    ''' <summary>
    ''' Maps each plot axis to the AxisFilter that holds its range; an axis has at most one entry.
    ''' The value 100 is only the initial capacity.
    ''' </summary>
    Private ReadOnly _axFilters As New Common.Collections.Dictionary(Of ParallelCoordinates.Axis, AxisFilter)(100)
    ''' <summary>
    ''' Axis captured in BeforeRemoveAxis, so AfterRemoveAxis can find its filter; cleared again
    ''' when removal finishes or is canceled.
    ''' </summary>
    Private _ax2Rem As ParallelCoordinates.Axis = Nothing
    ''' <summary>
    ''' WithEvents so that mySelFilter_Updated can react to its Updated event.
    ''' </summary>
    Private WithEvents mySelFilter As SelectionFilter
    Private WithEvents myColorFilter As ColorFilter
    Private WithEvents mySelVisFilter As SelectionVisibilityFilter

    Public Overrides Sub RefreshContents()
        If Not IsDisposed Then ReloadPCC()
    End Sub

#Region "View Functions"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.NeedIdleRefresh = True
    End Sub

    Protected Overrides Sub OnDisposed(ByVal e As System.EventArgs)
        MyBase.OnDisposed(e)
        mySelFilter = Nothing
        myColorFilter = Nothing
    End Sub

    ''' <summary>
    ''' Attaches to whatever filters the new manager already holds before the base handler runs. The
    ''' color scheme is not installed here, because ReloadPCC installs it after rebuilding.
    ''' </summary>
    Protected Overrides Sub OnViewManagerChanged(ByVal prevMgr As ResultViewManager)
        DiscoverSelectionFilter()
        DiscoverColorFilter(False)
        DiscoverAxisFilters()
        DiscoverSelectionVisibilityFilter()
        MyBase.OnViewManagerChanged(prevMgr)
    End Sub

    ''' <summary>
    ''' Full rebuild: axes first, then lines, because ReloadData indexes vertices by axis. The
    ''' stored color scheme is reapplied last, over the freshly loaded lines.
    ''' </summary>
    Protected Sub ReloadPCC()
        If Not IsConfigured Then Exit Sub
        Dim origRedraw As Boolean = pccRFGroups.Redraw(True)
        pccRFGroups.Redraw(True) = False
        Try
            ReloadAxes()
            ReloadData()
            If myColorFilter IsNot Nothing Then myColorFilter.InstallSchemeInfo(Me, pccRFGroups)
        Finally
            pccRFGroups.Redraw(origRedraw) = origRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds one axis per response function group, with the group kept in the axis Tag.
    ''' Filtering and selection events stay suspended until the Finally block.
    ''' </summary>
    Protected Sub ReloadAxes()
        If Not IsConfigured Then Exit Sub
        Dim origRedraw As Boolean = pccRFGroups.Redraw(True)
        pccRFGroups.Redraw(True) = False
        pccRFGroups.SuspendSelectionEvents()
        pccRFGroups.SuspendFiltering()
        pccRFGroups.BeginLoadingAxes()
        Try
            ' Removes this control's axis filters from the manager and forgets them before the old
            ' axes are cleared, because the dictionary is keyed by axis objects that are about to
            ' go away.
            ClearAllAxisFilters()
            pccRFGroups.Clear()
            If myViewMgr Is Nothing Then Exit Sub
            Dim myRFGps As Common.Collections.IReadOnlyList(Of ResponseFunctionGroup) = myViewMgr.AllResponseFunctionGroups
            For Each myRFGp As ResponseFunctionGroup In myRFGps
                Dim myAx As ParallelCoordinates.Axis = pccRFGroups.Axes.Add()
                myAx.Caption = myRFGp.StringID
                myAx.Tag = myRFGp
                myAx.AutoScale = True
                myAx.DecimalPrecision = 15
            Next
            ' Attaches any AxisFilter still in the manager whose response function group matches
            ' one of the new axes.
            DiscoverAxisFilters()
        Finally
            pccRFGroups.EndLoadingAxes()
            pccRFGroups.ResumeFiltering(True)
            ' Resuming selection events with an empty selection would otherwise make
            ' SelectionFilter.UpdateFilterSols remove the filter from the manager, so removal is
            ' turned off around the resume.
            If mySelFilter IsNot Nothing Then mySelFilter.RemoveFilterOnUpdate = False
            pccRFGroups.ResumeSelectionEvents(True)
            If mySelFilter IsNot Nothing Then mySelFilter.RemoveFilterOnUpdate = True
            pccRFGroups.Redraw(origRedraw) = origRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Adds one line per configuration of every run in the manager's current view. Each line's Tag
    ''' is a (run info, configuration) tuple, and each vertex is the configuration's transformed
    ''' response for that axis's group.
    ''' </summary>
    Protected Sub ReloadData()
        If Not IsConfigured Then Exit Sub
        pccRFGroups.SuspendFiltering()
        pccRFGroups.SuspendSelectionEvents()
        pccRFGroups.BeginLoadingData()
        Try
            pccRFGroups.Lines.Clear()
            If myViewMgr Is Nothing Then Exit Sub
            Dim mySols As Common.Collections.IReadOnlyDictionary(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)) = myViewMgr.AllCurrentViewSolutions
            For Each kvp As KeyValuePair(Of SolverRunInfo, Common.Collections.IReadOnlyCollection(Of SOSUpgradeConfiguration)) In mySols
                For Each myConfig As SOSUpgradeConfiguration In kvp.Value
                    Dim myResp As SOSUpgradeConfiguration = myConfig
                    Dim myLine As Line = pccRFGroups.Lines.Add
                    myLine.Tag = Common.Tuples.UtilFuncs.MakeTuple(kvp.Key, myConfig)
                    For Each myAx As ParallelCoordinates.Axis In pccRFGroups.Axes
                        ' Vertices are set by axis index, so the axes must already exist from
                        ' ReloadAxes.
                        myLine.Vertices(myAx.Index) = GetResponseValue(myResp, DirectCast(myAx.Tag, ResponseFunctionGroup))
                    Next
                    ResetLineProps(myLine)
                    ResetLineVisibility(myLine)
                Next
            Next
        Finally
            pccRFGroups.EndLoadingData()
            ' Runs after EndLoadingData, so ranges fit the newly loaded values, while axes whose
            ' filter is in the manager keep that filter's range.
            MaximizeRangesRespectFilters()
            pccRFGroups.ResumeFiltering(True)
            pccRFGroups.ResumeSelectionEvents(False)
        End Try
    End Sub

    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As System.EventArgs) Handles myViewMgr.CurrentSolutionChanged
        ResetLineProps()
    End Sub

    Private Sub myViewMgr_MetadataChange(ByVal sender As ResultViewManager, ByVal args As System.EventArgs) _
        Handles myViewMgr.BulkPointMetadataChange, myViewMgr.PointMetadataChanged, myViewMgr.PointMetadataPropertyAdded, myViewMgr.PointMetadataPropertyChanged, _
                myViewMgr.PointMetadataPropertyRemoved, myViewMgr.BulkRunInfoMetadataChange, myViewMgr.RunInfoMetadataChanged, _
                myViewMgr.RunInfoMetadataPropertyAdded, myViewMgr.RunInfoMetadataPropertyChanged, myViewMgr.RunInfoMetadataPropertyRemoved
        ResetLineProps()
    End Sub

#End Region

#Region "Axis Filters"

    ''' <summary>
    ''' Axes with a filter in the manager keep the filter's range. The others are widened to fit
    ''' the data just loaded.
    ''' </summary>
    Private Sub MaximizeRangesRespectFilters()
        For Each myAx As ParallelCoordinates.Axis In pccRFGroups.Axes
            Dim axFilter As AxisFilter = Nothing
            ' OrElse stops at the first reason to maximize: no filter for the axis, no manager, or
            ' a filter the manager does not currently hold.
            If Not _axFilters.TryGetValue(myAx, axFilter) OrElse myViewMgr Is Nothing OrElse Not myViewMgr.VisibilityFilters.Contains(axFilter) Then
                pccRFGroups.MaximizeAxisRange(myAx)
            Else
                myAx.SetBottomTop(axFilter.Bottom, axFilter.Top)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes every axis filter of this control from the manager, then empties the map.
    ''' </summary>
    Private Sub ClearAllAxisFilters()
        For Each myFilt As AxisFilter In _axFilters.Values
            myViewMgr.VisibilityFilters.Remove(myFilt)
        Next
        Me._axFilters.Clear()
    End Sub

    Private Sub CreateAllAxisFilters()
        For Each ax As ParallelCoordinates.Axis In pccRFGroups.Axes
            Me._axFilters.Add(ax, New AxisFilter(CreateAxisFilterIDString(ax), DirectCast(ax.Tag, ResponseFunctionGroup), ax.Bottom, ax.Top))
        Next
    End Sub

    ''' <summary>
    ''' When the manager drops one of this control's axis filters, the matching axis is widened back
    ''' to the full data range.
    ''' </summary>
    Private Sub myViewMgr_RemovedVisibilityFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedVisibilityFilter
        If Not Me(args.Item) Then Exit Sub
        For Each kvp As KeyValuePair(Of ParallelCoordinates.Axis, AxisFilter) In Me._axFilters
            If kvp.Value Is args.Item Then
                pccRFGroups.MaximizeAxisRange(kvp.Key)
                Exit For
            End If
        Next
    End Sub

    Private Sub myViewMgr_AddedVisibilityFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedVisibilityFilter
        ' A filter already held gets its range back on its axis. Any other axis filter is attached
        ' to the first axis that accepts it.
        Dim addFilt As AxisFilter = TryCast(args.Item, AxisFilter)
        If addFilt Is Nothing Then Exit Sub
        If Me(args.Item) Then
            For Each kvp As KeyValuePair(Of ParallelCoordinates.Axis, AxisFilter) In Me._axFilters
                If kvp.Value Is addFilt Then
                    pccRFGroups.SuspendFiltering()
                    Try
                        kvp.Key.SetBottomTop(addFilt.Bottom, addFilt.Top)
                    Finally
                        pccRFGroups.ResumeFiltering(False)
                    End Try
                    Exit For
                End If
            Next
        Else
            For Each ax As ParallelCoordinates.Axis In pccRFGroups.Axes
                If TryAttachFilterToAxis(args.Item, ax) Then Exit For
            Next
        End If
        ' Visibility is recomputed for every change, whether or not the filter belongs to this
        ' control.
        ResetLineVisibilities()
    End Sub

#End Region

#Region "Filters"

    ''' <summary>
    ''' Reuses the first ColorFilter in the manager, or makes a new one. A new filter is not added
    ''' to the manager here; pccRFGroups_AfterColorSchemeApplied adds it once a scheme is applied.
    ''' </summary>
    Private Sub DiscoverColorFilter(Optional ByVal installScheme As Boolean = True)
        If myViewMgr Is Nothing Then Exit Sub
        For Each myFilt As ResultViewManager.IColorFilter In myViewMgr.ColorFilters
            Dim myColFilt As ColorFilter = TryCast(myFilt, ColorFilter)
            If myColFilt Is Nothing Then Continue For
            myColorFilter = myColFilt
            Exit For
        Next
        If myColorFilter Is Nothing Then
            myColorFilter = New ColorFilter(pccRFGroups, myViewMgr)
        Else
            ' A reused filter can reapply its stored scheme; the line colors are always repainted
            ' from its map.
            If installScheme Then myColorFilter.InstallSchemeInfo(Me, pccRFGroups)
            myColorFilter.UpdatePCCSols(pccRFGroups, myViewMgr)
        End If
    End Sub

    ''' <summary>
    ''' Reuses the first SelectionVisibilityFilter in the manager or creates one. It is only added
    ''' to the manager by pccRespFuncs_OnViewOnlySelected.
    ''' </summary>
    Private Sub DiscoverSelectionVisibilityFilter()
        If myViewMgr Is Nothing Then Exit Sub
        For Each myFilt As ResultViewManager.ISolutionFilter In myViewMgr.VisibilityFilters
            Dim myVisFilt As SelectionVisibilityFilter = TryCast(myFilt, SelectionVisibilityFilter)
            If myVisFilt Is Nothing Then Continue For
            Me.mySelVisFilter = myVisFilt
            Exit For
        Next
        If Me.mySelVisFilter Is Nothing Then
            Me.mySelVisFilter = New SelectionVisibilityFilter("Selected Solutions of Response Function Group PCC")
        End If
    End Sub

    ''' <summary>
    ''' Reuses the manager's SelectionFilter and pushes its selection onto the plot. A new one is
    ''' built from the plot's current selection and adds itself to the manager only if lines are
    ''' selected.
    ''' </summary>
    Private Sub DiscoverSelectionFilter()
        If myViewMgr Is Nothing Then Exit Sub
        For Each myFilt As ResultViewManager.ISolutionFilter In myViewMgr.SelectionFilters
            Dim mySelFilt As SelectionFilter = TryCast(myFilt, SelectionFilter)
            If mySelFilt Is Nothing Then Continue For
            Me.mySelFilter = mySelFilt
            Me.mySelFilter.UpdatePCCSols(pccRFGroups, myViewMgr)
            Exit For
        Next
        If Me.mySelFilter Is Nothing Then
            Me.mySelFilter = New SelectionFilter(pccRFGroups, myViewMgr)
        End If
    End Sub

    Private Sub DiscoverAxisFilters()
        ' With no visibility filters there is nothing to attach, so the axis loop is skipped.
        If myViewMgr Is Nothing OrElse myViewMgr.VisibilityFilters.Count = 0 Then Exit Sub
        For Each myAx As ParallelCoordinates.Axis In pccRFGroups.Axes
            DiscoverAxisFilter(myAx)
        Next
    End Sub

    ''' <summary>
    ''' Gives the axis the first visibility filter that TryAttachFilterToAxis accepts.
    ''' </summary>
    Private Sub DiscoverAxisFilter(ByVal forAxis As ParallelCoordinates.Axis)
        For Each myFilt As ResultViewManager.ISolutionFilter In myViewMgr.VisibilityFilters
            If TryAttachFilterToAxis(myFilt, forAxis) Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Returns True if the filter is already on this axis, or if it is an AxisFilter for the same
    ''' response function group and is now attached. Attaching sets the axis range to the filter's
    ''' bounds. Non-axis filters and other groups return False, and a second, different filter for
    ''' an occupied axis throws.
    ''' </summary>
    Private Function TryAttachFilterToAxis(ByVal filter As ResultViewManager.ISolutionFilter, ByVal ax As ParallelCoordinates.Axis) As Boolean
        Dim newFilt As AxisFilter = TryCast(filter, AxisFilter)
        If newFilt Is Nothing Then Return False

        Dim oldFilt As AxisFilter = Nothing
        _axFilters.TryGetValue(ax, oldFilt)

        If oldFilt Is filter Then Return True
        Dim myRfGp As ResponseFunctionGroup = CType(ax.Tag, ResponseFunctionGroup)
        If Not myRfGp.Equals(newFilt.ResponseFunctionGroup) Then Return False
        If oldFilt IsNot Nothing Then Throw New Common.Exceptions.ApplicationError("Attempt to attach axis filter """ & filter.ToString & """ to an axis that is already attached to a filter.")
        ' Filtering is suspended while the range moves, and the Finally block resumes it with
        ' False, so setting the bounds does not trigger the control's own filtering on each bound.
        pccRFGroups.SuspendFiltering()
        Try
            ax.SetBottomTop(newFilt.Bottom, newFilt.Top)
            _axFilters.Item(ax) = newFilt
            Return True
        Finally
            pccRFGroups.ResumeFiltering(False)
        End Try
    End Function

    ''' <summary>
    ''' Every line is made visible before the plot filters. AfterFilter then recomputes visibility
    ''' from the manager, which combines all visibility filters.
    ''' </summary>
    Private Sub pccRespFuncs_BeforeFilter(ByVal sender As Object, ByVal e As AxisFilterEventArgs) Handles pccRFGroups.BeforeFilter
        For Each myLine As Line In pccRFGroups.Lines
            myLine.Visible(True) = True
        Next
    End Sub

    Private Sub pccRFGroups_AfterFilter(ByVal sender As Object, ByVal e As AxisFilterEventArgs) Handles pccRFGroups.AfterFilter
        ' An axis index of -1 means the filter pass covered all axes, so each axis is checked.
        If e.Axis = -1 Then
            For Each ax As ParallelCoordinates.Axis In pccRFGroups.Axes
                OnAfterFilter(ax, e.ViewChanged)
            Next
        Else
            OnAfterFilter(pccRFGroups.Axes(e.Axis), e.ViewChanged)
        End If
        ResetLineVisibilities()
    End Sub

    ''' <summary>
    ''' Syncs one axis with its AxisFilter after the plot has filtered: a maximized axis drops its
    ''' filter from the manager, and any narrower range is written into the filter and makes sure it
    ''' is in the manager.
    ''' </summary>
    Private Sub OnAfterFilter(ByVal ax As ParallelCoordinates.Axis, ByVal viewChanged As Boolean)
        Dim axFilt As AxisFilter = Nothing
        If Not _axFilters.TryGetValue(ax, axFilt) Then
            'if this wasn't a full reset, then create the filter
            If ax.IsMaximized Then Exit Sub
            axFilt = New AxisFilter(CreateAxisFilterIDString(ax), DirectCast(ax.Tag, ResponseFunctionGroup), ax.Bottom, ax.Top)
            _axFilters.Add(ax, axFilt)
        End If

        'add or update the filter
        If Not viewChanged Then RemoveHandler myViewMgr.VisibilityFilterUpdated, AddressOf myViewMgr_UpdatedVisibilityFilters
        If ax.IsMaximized Then
            'if the axis has been maximized, then no filtering possible
            myViewMgr.VisibilityFilters.Remove(axFilt)
        Else
            'otherwise, make sure the filter is updated and set in the dataview
            If axFilt.Top <> ax.Top OrElse axFilt.Bottom <> ax.Bottom Then
                ' Both bounds are set between BeginUpdate and EndUpdate(True), as the other
                ' batched filter changes in this class are.
                axFilt.BeginUpdate()
                axFilt.Top = ax.Top
                axFilt.Bottom = ax.Bottom
                axFilt.EndUpdate(True)
            End If
            If Not myViewMgr.VisibilityFilters.Contains(axFilt) Then myViewMgr.VisibilityFilters.Add(axFilt)
        End If
        If Not viewChanged Then AddHandler myViewMgr.VisibilityFilterUpdated, AddressOf myViewMgr_UpdatedVisibilityFilters
        ' The ID is rebuilt from the current range; for example, caption Cost with range 1 to 5
        ' gives "Cost outside range [1, 5]".
        axFilt.StringID = CreateAxisFilterIDString(ax)
    End Sub

    Private Shared Function CreateAxisFilterIDString(ByVal forAx As ParallelCoordinates.Axis) As String
        Return forAx.Caption & " outside range [" & forAx.Bottom & ", " & forAx.Top & "]"
    End Function

    ''' <summary>
    ''' Each time the user applies a scheme, the color filter recaptures it. The filter is then
    ''' removed from the manager for the None scheme, or added if it is not already there.
    ''' </summary>
    Private Sub pccRFGroups_AfterColorSchemeApplied(ByVal sender As Object, ByVal e As AxisEventArgs) Handles pccRFGroups.AfterColorSchemeApplied
        If myColorFilter Is Nothing Then Exit Sub
        myColorFilter.UpdateFilterSols(pccRFGroups, myViewMgr)
        If pccRFGroups.ColorScheme = ParallelCoordinateControl.ColorSchemes.None Then
            myViewMgr.ColorFilters.Remove(myColorFilter)
        ElseIf Not myViewMgr.ColorFilters.Contains(myColorFilter) Then
            myViewMgr.ColorFilters.Add(myColorFilter)
        End If
    End Sub

    Private Sub pccRFGroups_BeforeRemoveAxis(ByVal sender As Object, ByVal e As AxisCancelEventArgs) Handles pccRFGroups.BeforeRemoveAxis
        ' Keeps the axis object now, because by AfterRemoveAxis it is no longer in the plot's axis
        ' list.
        _ax2Rem = pccRFGroups.Axes(e.Axis)
    End Sub

    Private Sub pccRFGroups_AfterAddAxis(ByVal sender As Object, ByVal e As AxisEventArgs) Handles pccRFGroups.AfterAddAxis
        Dim myAx As ParallelCoordinates.Axis = pccRFGroups.Axes(e.Axis)
        Dim axFilt As AxisFilter = Nothing
        ' Axes that already have a filter, or whose Tag holds no response function group, are left
        ' alone.
        If _axFilters.TryGetValue(myAx, axFilt) Then Exit Sub
        Dim myRFGp As ResponseFunctionGroup = CType(myAx.Tag, ResponseFunctionGroup)
        If myRFGp Is Nothing Then Exit Sub
        ' The new filter starts at the axis's current range. It is only added to the manager
        ' later, by OnAfterFilter.
        _axFilters.Add(myAx, New AxisFilter(CreateAxisFilterIDString(myAx), myRFGp, myAx.Bottom, myAx.Top))
    End Sub

    Private Sub pccRFGroups_AfterRemoveAxis(ByVal sender As Object, ByVal e As AxisEventArgs) _
        Handles pccRFGroups.AfterRemoveAxis
        If _ax2Rem Is Nothing Then Exit Sub
        Dim oldFilt As AxisFilter = Nothing
        ' Removing the axis also removes its filter from the map and from the manager.
        If Not _axFilters.TryGetValue(_ax2Rem, oldFilt) Then Exit Sub
        _axFilters.Remove(_ax2Rem)
        myViewMgr.VisibilityFilters.Remove(oldFilt)
        _ax2Rem = Nothing
    End Sub

    Private Sub pccRFGroups_RemoveAxisCanceled(ByVal sender As Object, ByVal e As AxisEventArgs) _
        Handles pccRFGroups.RemoveAxisCanceled
        _ax2Rem = Nothing
    End Sub

    ''' <summary>
    ''' A change in which runs are selected changes the solution set, so the lines are rebuilt while
    ''' the axes are kept.
    ''' </summary>
    Private Sub myViewMgr_ChangedSelectedRunInfos(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles myViewMgr.AddedSelectedRunInfo, myViewMgr.RemovedSelectedRunInfo
        ReloadData()
    End Sub

    ''' <summary>
    ''' Filters owned by this control are skipped, because their own paths already reset visibility.
    ''' </summary>
    Private Sub myViewMgr_AddedRemovedVisibilityFilters(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedVisibilityFilter, myViewMgr.AddedVisibilityFilter
        If Not Me(args.Item) Then ResetLineVisibilities()
    End Sub

    Private Sub myViewMgr_UpdatedVisibilityFilters(ByVal sender As ResultViewManager, ByVal args As SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.VisibilityFilterUpdated
        If Not Me(args.Value) Then ResetLineVisibilities()
    End Sub

#End Region

#Region "Line Properties"

    ''' <summary>
    ''' Used as Me(filter) to tell whether a visibility filter is one of this control's axis
    ''' filters, so handlers can skip events this control caused.
    ''' </summary>
    Default Protected ReadOnly Property IsMyFilter(ByVal filter As ResultViewManager.ISolutionFilter) As Boolean
        Get
            Dim axFilt As AxisFilter = TryCast(filter, AxisFilter)
            Return axFilt IsNot Nothing AndAlso _axFilters.ContainsValue(axFilt)
        End Get
    End Property

    ''' <summary>
    ''' Overload for color filters; True only for this control's ColorFilter.
    ''' </summary>
    Default Protected ReadOnly Property IsMyFilter(ByVal filter As ResultViewManager.IColorFilter) As Boolean
        Get
            Return filter Is myColorFilter
        End Get
    End Property

    Private Sub ResetLineVisibilities()
        If myViewMgr Is Nothing Then Exit Sub
        Dim origRedraw As Boolean = pccRFGroups.Redraw(True)
        pccRFGroups.Redraw(True) = False
        Try
            For Each l As Line In pccRFGroups.Lines
                ResetLineVisibility(l)
            Next
        Finally
            pccRFGroups.Redraw(origRedraw) = origRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Shows the line only if the manager reports its solution visible, and returns that result.
    ''' </summary>
    Private Function ResetLineVisibility(ByVal l As Line) As Boolean
        Dim sol As SOSUpgradeConfiguration = DirectCast(l.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second
        Dim isVis As Boolean = myViewMgr.IsVisible(sol)
        l.Visible(True) = isVis
        Return isVis
    End Function

    Private Sub myViewMgr_AddedRemovedFilters(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) _
        Handles myViewMgr.RemovedSelectionFilter, myViewMgr.AddedSelectionFilter, myViewMgr.RemovedHighlightFilter, myViewMgr.AddedHighlightFilter
        ' Selection and highlight changes from other filters refresh every line's width, color and
        ' selection.
        If Not Me(args.Item) Then ResetLineProps()
    End Sub

    Private Sub myViewMgr_UpdatedFilters(ByVal sender As ResultViewManager, ByVal args As SingleValueEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.SelectionFilterUpdated, myViewMgr.HighlightFilterUpdated
        If Not Me(args.Value) Then ResetLineProps()
    End Sub

    Private Sub myViewMgr_AddedColorFilters(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.IColorFilter)) Handles myViewMgr.AddedColorFilter
        If Not Me(args.Item) Then ResetLineProps()
    End Sub

    ''' <summary>
    ''' Runs even for this control's own color filter, because removing or moving a filter changes
    ''' which color wins.
    ''' </summary>
    Private Sub myViewMgr_RemovedColorFilters(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.RemovedColorFilter, myViewMgr.MovedColorFilter
        ResetLineProps()
    End Sub

    Private Sub myViewMgr_UpdatedColorFilters(ByVal sender As ResultViewManager, ByVal args As SingleValueEventArgs(Of ResultViewManager.IColorFilter)) Handles myViewMgr.ColorFilterUpdated
        If Not Me(args.Value) Then ResetLineProps()
    End Sub

    ''' <summary>
    ''' When the manager drops this control's selection filter, the plot selection and the filter's
    ''' contents are both cleared.
    ''' </summary>
    Private Sub myViewMgr_RemovedSelectionFilter(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedSelectionFilter
        If args.Item Is mySelFilter Then
            pccRFGroups.ClearSelection()
            mySelFilter.Clear()
        End If
    End Sub

    ''' <summary>
    ''' User selection goes to the filter first, then back to the plot. The second call marks every
    ''' line that the manager now reports as selected, including lines selected through other
    ''' filters.
    ''' </summary>
    Private Sub pccRFGroups_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles pccRFGroups.SelectionChanged
        mySelFilter.UpdateFilterSols(pccRFGroups, myViewMgr)
        mySelFilter.UpdatePCCSols(pccRFGroups, myViewMgr)
    End Sub

    Private Sub ResetLineVisibility()
        If myViewMgr Is Nothing Then Exit Sub
        Dim origRedraw As Boolean = pccRFGroups.Redraw(True)
        pccRFGroups.Redraw(True) = False
        pccRFGroups.SuspendSelectionEvents()
        Try
            For Each l As Line In pccRFGroups.Lines
                ResetLineVisibility(l)
            Next
        Finally
            pccRFGroups.Redraw(origRedraw) = origRedraw
            pccRFGroups.ResumeSelectionEvents(False)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes width, color and selection of every line from the manager. Selection events are
    ''' suspended so that setting Selected does not feed back into the SelectionFilter.
    ''' </summary>
    Private Sub ResetLineProps()
        If myViewMgr Is Nothing Then Exit Sub
        Dim origRedraw As Boolean = pccRFGroups.Redraw(True)
        pccRFGroups.Redraw(True) = False
        pccRFGroups.SuspendSelectionEvents()
        Try
            For Each l As Line In pccRFGroups.Lines
                ResetLineProps(l)
            Next
        Finally
            pccRFGroups.Redraw(origRedraw) = origRedraw
            pccRFGroups.ResumeSelectionEvents(False)
        End Try
    End Sub

    Private Sub ResetLineProps(ByVal l As Line)
        Dim myTag As Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration) = DirectCast(l.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration))
        Dim myInfo As SolverRunInfo = myTag.First
        Dim mySol As SOSUpgradeConfiguration = myTag.Second
        Dim prop As SolutionDisplayProperties = myViewMgr.DisplayProperties(mySol, myInfo)
        ' CInt rounds to the nearest integer, with ties going to the even number, so a weight of
        ' 2.5 gives width 2 and 3.5 gives 4.
        l.Width = CInt(1.0F * prop.Weight)
        l.Color = prop.Color
        l.Selected = myViewMgr.IsSelected(mySol)
    End Sub

#End Region

    ''' <summary>
    ''' Reads the configuration's transformed response under the group's type-and-ID key; AxisFilter
    ''' and ReloadData both use this, so the filtered values match the plotted ones.
    ''' </summary>
    Private Shared Function GetResponseValue(ByVal fromSet As ResponseSet, ByVal rfGp As ResponseFunctionGroup) As Double
        Return fromSet.TransformedResponse(rfGp.GetTypeAndIDString())
    End Function

    ''' <summary>
    ''' Whenever the selection filter changes, the plot's SelectedLine becomes the manager's current
    ''' solution for that line's run. With no manager or no such line, nothing changes.
    ''' </summary>
    Private Sub mySelFilter_Updated(ByVal sender As ResultViewManager.ISolutionFilter, ByVal args As EventArgs) Handles mySelFilter.Updated
        If myViewMgr Is Nothing Then Exit Sub
        Dim selLine As Line = pccRFGroups.SelectedLine
        If selLine Is Nothing Then Exit Sub
        Dim myTag As Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration) = DirectCast(selLine.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration))
        myViewMgr.CurrentSolution(myTag.First, -1) = myTag.Second
    End Sub

#Region "Visibility Filter"

    ''' <summary>
    ''' Replaces the visibility filter's contents with the selected lines' solutions, inside
    ''' BeginUpdate and EndUpdate(True), and then makes sure the manager holds the filter.
    ''' </summary>
    Private Sub pccRespFuncs_OnViewOnlySelected(ByVal sender As Object, ByVal e As EventArgs) _
        Handles pccRFGroups.OnViewOnlySelected
        Me.mySelVisFilter.BeginUpdate()
        Try
            Me.mySelVisFilter.Clear()
            For Each l As Line In pccRFGroups.SelectedLines
                Dim sol As SOSUpgradeConfiguration = DirectCast(l.Tag, Common.Tuples.Tuple(Of SolverRunInfo, SOSUpgradeConfiguration)).Second
                Me.mySelVisFilter.Add(sol)
            Next
        Finally
            Me.mySelVisFilter.EndUpdate(True)
        End Try
        With myViewMgr.VisibilityFilters
            If Not .Contains(Me.mySelVisFilter) Then .Add(Me.mySelVisFilter)
        End With
    End Sub

    ''' <summary>
    ''' Showing all in range removes the selected-only filter from the manager and empties it for
    ''' the next use.
    ''' </summary>
    Private Sub pccRespFuncs_OnViewAllInRange(ByVal sender As Object, ByVal e As EventArgs) _
        Handles pccRFGroups.OnViewAllInRange
        myViewMgr.VisibilityFilters.Remove(Me.mySelVisFilter)
        Me.mySelVisFilter.Clear()
    End Sub

#End Region

    ''' <summary>
    ''' Filters are found later, in OnViewManagerChanged, when a manager is assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyBase.New(viewMgr)
        InitializeComponent()
        ' With a manager given up front, existing filters are found at once, and the stored color
        ' scheme is installed on the plot.
        DiscoverSelectionFilter()
        DiscoverAxisFilters()
        DiscoverColorFilter(True)
        DiscoverSelectionVisibilityFilter()
    End Sub
End Class
