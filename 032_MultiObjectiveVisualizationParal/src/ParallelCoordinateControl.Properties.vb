Imports System.ComponentModel

Partial Public Class ParallelCoordinateControl
    Inherits UserControl

#Region "Properties"

#Region "Behavior"

#Region "Lines-Related"

    ''' <summary>
    ''' The Lines to be displayed by this ParallelCoordinateControl. These
    ''' Lines do not have to be related to each other in any way, and will be
    ''' displayed on the same plot nonetheless.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Description("The lines to be displayed on this parallel coordinate control")>
    Public ReadOnly Property Lines() As LineCollection
        Get
            Return _Lines
        End Get
    End Property

    ''' <summary>
    ''' The Lines that are currently visible on this ParallelCoordinateControl.
    ''' These Lines must ALL be contained in the Lines collection.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Description("The lines to be currently visible on this parallel coordinate control")>
    Public ReadOnly Property VisibleLines() As VisibleLineCollection
        Get
            Return _VisibleLines
        End Get
    End Property

    ''' <summary>
    ''' None at the moment; kept as part of the databinding-framework-like
    ''' implementation to make a database control easier to make later.
    ''' </summary>
    <Category("Data")>
    Public Property DataMember() As String

    ''' <summary>
    ''' None at the moment --- but can add it later when this control becomes
    ''' full-fledged for database stuff. Nonetheless, is entirely conform to
    ''' the data binding convensions as if it worked.
    ''' </summary>
    <Bindable(True)>
    <Category("Data")>
    Public Property DataSource() As Object

    ''' <summary>
    ''' The Lines that are currently selected on this ParallelCoordinateControl.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Description("The lines to be currently selected on this parallel coordinate control")>
    Public ReadOnly Property SelectedLines() As SelectedLineCollection
        Get
            Return _SelectedLines
        End Get
    End Property

    Private WithEvents myPrntForm As Form
    Private WithEvents myMDIPrntForm As Form
    Private WithEvents myPrntControl As Control

#End Region

#Region "Grids"

    ''' <summary>
    ''' Whether or not to show the gridUpper and gridLower DataGridViews above
    ''' and below each axis in the MDI main window for this ParallelCoordinateControl.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Category("Appearance")>
    <Description("Whether or not to display the grids showing the top, bottom, max, and min values for each axis on this parallel coordinate control.")>
    Public Property ShowGrids() As Boolean
        Get
            Return _bools(13)
        End Get
        Set(ByVal value As Boolean)
            ' The grid visibility is applied even when the value is unchanged. The layout is
            ' rebuilt only when the value actually changes.
            Dim wasShowing As Boolean = ShowGrids

            Me.gridLower.Visible = value
            Me.gridUpper.Visible = value

            If value <> wasShowing Then
                _bools(13) = value
                Dim prevRedraw As Boolean = Me.Redraw
                Me.Redraw = False
                Try

                    ' Need to reposition all, ammend the point cache, then rebuild
                    ' all the lines, and re-load the grids if newly showing
                    RepositionAll()
                    AmmendPointCache()
                    RebuildLines()
                    If value Then ReloadGrids()

                Finally
                    Me.Redraw = prevRedraw
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Whether or not to allow the editting of the values in the grid above
    ''' and below each Axis. This property is independent of the ShowGrids
    ''' property --- that being set to False will not change the return value
    ''' of this property.
    ''' </summary>
    <Category("Behavior")>
    <Description("Whether or not to allow the user to edit the values in the upper and lower grids.")>
    Public Property ReadOnlyGrids() As Boolean
        Get
            ' This returns True only when both grids are read-only.
            Return Me.gridLower.ReadOnly AndAlso Me.gridUpper.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            Me.gridLower.ReadOnly = value
            Me.gridUpper.ReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Whether or not sliders are enabled for possible filtering. Setting
    ''' this to false will render a ParallelCoordinateControl incapable of filtering,
    ''' but this property can be useful in controlling sliders while other
    ''' filtering operations are executed.
    ''' </summary>
    <Category("Behavior")>
    <Description("Whether or not to allow the user to move the sliders at the top and bottom of the axes.")>
    Public Property SlidersEnabled() As Boolean
        Get
            Return _bools(8)
        End Get
        Set(ByVal value As Boolean)
            _bools(8) = value
            For Each ac As AxisControl In _axisConts
                ac.ManageSliderButtons()
            Next
        End Set
    End Property

    ''' <summary>
    ''' Scrolls the specified Axis into the Main view of the ParallelCoordinateControl. If
    ''' the specified Axis is larger than the view area for horizontal scrolling,
    ''' then it is brought into the viewing area as much as possible.
    ''' </summary>
    Public Sub ScrollAxisIntoView(ByVal index As Integer)
        ' Without a horizontal scroll bar every axis is already in view, so nothing is done.
        If Me.panMain.HorizontalScroll.Visible Then
            ' Show at least part, and if possible, all, of the AxisControl
            ' at the specified index.
            index = Math.Min(_axisConts.Count - 1, Math.Max(index, 0))
            Dim centerX As Integer = _axisXLocCache.Item(Me.Axes.Item(index))
            Dim w As Integer = _axisConts.Item(index).Width
            ' CInt rounds halves to even. For w = 101, w / 2 = 50.5 gives 50, so minX and maxX can
            ' span one pixel less than w.
            Dim minX As Integer = centerX - CInt(w / 2)
            Dim maxX As Integer = centerX + CInt(w / 2)
            ' AutoScrollPosition.X is zero or negative, so negating it gives the left edge of the
            ' view in panel coordinates. For example, scrolled by 300 it gives X = -300, so
            ' leftVis = 300 and rightVis = 300 + panMain.Width.
            Dim leftVis As Integer = 0 - Me.panMain.AutoScrollPosition.X
            Dim rightVis As Integer = leftVis + Me.panMain.Width

            If minX < leftVis OrElse maxX > rightVis Then

                Dim maxView As Integer = Me.panAxes.Width - Me.panMain.Width
                Dim p As Point = Me.panMain.AutoScrollPosition
                If minX < leftVis Then
                    p.X = minX
                ElseIf maxX > rightVis Then
                    p.X = minX + w - Me.panMain.Width
                End If
                Me.panMain.AutoScrollPosition = p

            End If
        End If
    End Sub

    Public Property ScrollPosition() As Point
        Get
            Return Me.panMain.AutoScrollPosition
        End Get
        Set(ByVal value As Point)
            Me.panMain.AutoScrollPosition = value
        End Set
    End Property

#End Region

#Region "Data Loading and Resetting"

    ''' <summary>
    ''' Completely empties the ParallelCoordinateControl of all data and axes, and returns
    ''' it to its original state.
    ''' </summary>
    Public Sub Clear()
        ' Turn off redrawing before clearing.
        Dim prevRedraw As Boolean = Me.Redraw
        Me.Redraw = False
        Try

            ' Stop the Axes from rescaling while everything is removed
            For Each ax As Axis In Me.Axes
                ' AutoScale is turned off first so that removing lines does not make each axis
                ' rescale while it is being emptied.
                ax.AutoScale = False
            Next

            Me.Lines.Clear()
            Me.Axes.Clear()

            ' The following simply clears any other components that may exist elsewhere
            _axisConts.Clear()

            ResetStatusLabelContents()
            _axisXLocCache.Clear()

            SelectedLines.Clear()
            VisibleLines.Clear()

        Finally
            ' Restoring True here rebuilds the now empty view once.
            Me.Redraw = prevRedraw
        End Try
    End Sub

    ''' <summary>
    ''' Clears the selection of lines on this ParallelCoordinateControl.
    ''' </summary>
    Public Sub ClearSelection()
        OnClearSelection(True)
    End Sub

    ''' <summary>
    ''' Should be called whenever loading begins for an individual axis of
    ''' data, following BeginLoadingAxes and before EndLoadingAxes. Such
    ''' manipulation has been developed to speed up the loading process so that
    ''' axis bounds are discovered for each Axis using an optimized algorithn,
    ''' before the ParallelCoordinateControl attempts to re paint itself. The alternative
    ''' is to update the Bottom and Top upon each addition of point, causing
    ''' the ParallelCoordinateControl to re-draw for each point added.
    ''' </summary>
    Public Sub BeginLoadingData()
        ' This must be paired with EndLoadingData, which discovers each axis bound once instead of
        ' once per added point.
        _bools(10) = True
    End Sub

    ''' <summary>
    ''' Should be called when data loading is complete. Following a call to
    ''' this method, AxisControls can visually react to changes of Top and Bottom.
    ''' See BeginLoadingData for more information.
    ''' </summary>
    Public Sub EndLoadingData()
        If IsDisposed Then
            Exit Sub ' Form Closing...
        End If
        ' Filtering stays suspended while each axis discovers its bounds. Without this, every
        ' OnBottomTopChanged could start its own filter pass, one per axis.
        SuspendFiltering()
        For Each ax As Axis In Me.Axes
            ax.DiscoverLowerUpper()
            OnBottomTopChanged(ax)
        Next
        ' False skips the filter pass here. The single OnEndFilter below runs only after the
        ' loading flag is cleared and the point cache is rebuilt.
        ResumeFiltering(False)

        ' Data loading is complete
        _bools(10) = False

        ' The point cache is rebuilt only after every axis has its final bounds. Building it
        ' earlier would map the points against stale ranges.
        RebuildPointCache()

        ' Just re-apply the filters, which re-builds lines
        If Not OnEndFilter(Nothing, FilterOperation.Unspecified) Then
            ' If no lines were deleted or shown, rebuild them
            ' because the lines will most likely not be drawn
            RebuildLines()
        End If

        ' The status labels are reset last so that the counts reflect the filter pass above.
        ResetStatusLabelContents()
    End Sub

    ''' <summary>
    ''' Should be called whenever loading begins for a group of points
    ''' flush with empty data (no points, just Axes) from now on to occur.
    ''' </summary>
    Public Sub BeginLoadingAxes()
        If IsDisposed Then
            Exit Sub ' Form Closing...
        End If
        _bools(11) = True
        ' The marquee bar stays visible until EndLoadingAxes hides it.
        Me.tspbGeneral.Visible = True
        Me.tspbGeneral.Style = ProgressBarStyle.Marquee

        _bools(9) = False
        _bools(17) = False

        If _bools(6) Then

            ' Turn off painting temorarily while Axes are being loaded
            ' to prevent a flickering problem (WM_SETREDRAW)
            Me.panAxes.SuspendLayout()
            Me.panMain.SuspendLayout()
            ' Message 11 with a wParam of 0 stops painting, and EndLoadingAxes sends it again with
            ' 1. If the two calls are not paired, these controls stay frozen.
            SendMessage(Me.panMain.Handle, 11, 0, Nothing)
            SendMessage(Me.panAxes.Handle, 11, 0, Nothing)
            SendMessage(Me.gridLower.Handle, 11, 0, Nothing)
            SendMessage(Me.gridUpper.Handle, 11, 0, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Should be called whenever loading is complete for a group of points
    ''' flush with empty data (no points, just Axes), signifing that subsequent
    ''' point data can be added.
    ''' </summary>
    Public Sub EndLoadingAxes()
        If IsDisposed Then
            Exit Sub ' Form Closing...
        End If

        ' This must test the same flag as BeginLoadingAxes. If _bools(6) changes between the two
        ' calls, the SuspendLayout and ResumeLayout calls and the redraw messages no longer pair
        ' up.
        If _bools(6) Then

            ' Re-enable painting that was temporarily blocked (WM_SETREDRAW)
            SendMessage(Me.panMain.Handle, 11, 1, Nothing)
            SendMessage(Me.panAxes.Handle, 11, 1, Nothing)
            SendMessage(Me.gridLower.Handle, 11, 1, Nothing)
            SendMessage(Me.gridUpper.Handle, 11, 1, Nothing)
            Dim w As Integer = 0
            If Me.Axes.Count > 0 Then
                Dim axLast As Axis = Me.Axes(Me.Axes.Count - 1)
                ' This relies on _axisConts being indexed the same way as the axes. With no axes
                ' the grids shrink to zero width.
                w = _axisConts.Item(axLast.Index).Right
            End If
            Me.gridLower.Width = w
            Me.gridUpper.Width = w
            Me.panAxes.ResumeLayout(True)
            Me.panMain.ResumeLayout(True)

        End If

        ' These flags are restored to True only after painting has resumed.
        _bools(17) = True
        _bools(9) = True

        AdjustColorAxisDropDownWidth()

        Me.tspbGeneral.Visible = False
        Me.tspbGeneral.Style = ProgressBarStyle.Marquee

        _bools(11) = False
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Suspends filter operations on this ParallelCoordinateControl.
    ''' </summary>
    Public Sub SuspendFiltering()
        ' Suspensions nest. Each SuspendFiltering needs exactly one matching ResumeFiltering, and
        ' filtering comes back only when the count returns to zero.
        _sfCt += 1
        If _sfCt > 0 Then _bools(7) = False
    End Sub

    ''' <summary>
    ''' Re-eables filter operations on this ParallelCoordinateControl. The parameter
    ''' specifies whether or not a re-drawing of the control is to occur. The
    ''' default value is True.
    ''' </summary>
    Public Sub ResumeFiltering(Optional ByVal executeFilter As Boolean = True)
        ' Only the outermost resume, the one that brings the count back to zero, re-enables
        ' filtering and runs the filter. Inner resumes only decrement the count.
        _sfCt -= 1
        If _sfCt = 0 Then
            _bools(7) = True
            If executeFilter Then
                ' Just re-perform the filter process if ever called
                ' in the future. This will run the processes necessary
                ' to filter out the lines if new filters are applied
                ' because the funN pointers are built in to the Axis
                ' classes and are not set outside.
                OnEndFilter(Nothing, FilterOperation.Unspecified)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Suspends the firing of the SelectionChanged event for lines in this
    ''' ParallelCoordinateControl.
    ''' </summary>
    Public Sub SuspendSelectionEvents()
        _sSelFCt += 1
        If _sSelFCt > 0 Then _bools(16) = False
    End Sub

    ''' <summary>
    ''' Re-enable the firing of the SelectionChanged event for lines in this
    ''' ParallelCoordinateControl.
    ''' </summary>
    Public Sub ResumeSelectionEvents(Optional ByVal executeFire As Boolean = True)
        ' This nests like ResumeFiltering. SelectionChanged fires once, on the outermost resume,
        ' whether or not the selection actually changed while events were suspended.
        _sSelFCt -= 1
        If _sSelFCt = 0 Then
            _bools(16) = True
            If executeFire Then
                RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            End If
        End If
    End Sub

#End Region

#Region "Appearance"

    ''' <summary>
    ''' Whether or not to use the gradient mode which draws shades of two colors
    ''' blended together as the background color of this ParallelCoordinateControl, or to
    ''' use its normal background color property.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Category("Appearance")>
    <DisplayName("Gradient Background Color")>
    <Description("Whether or not to display the background color as a gradient on this parallel coordinate control.")>
    Public Property GradientBackgroundColor() As Boolean
        Get
            Return _bools(0)
        End Get
        Set(ByVal value As Boolean)
            ' This rebuilds the lines on every set, even when the value is unchanged.
            _bools(0) = value
            ManageColorMenu()
            RebuildLines()
        End Set
    End Property

    ''' <summary>
    ''' The color to blend with the background color when drawing in Gradient
    ''' mode.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Category("Appearance")>
    <DisplayName("Secondary Background Color")>
    <Description("The color to mix with the background color when drawing in gradient mode.")>
    Public Property SecondaryBackgroundColor() As Color
        Get
            Return _secondaryColor
        End Get
        Set(ByVal value As Color)
            _secondaryColor = value
            RebuildLines()
            Me.tsItemSecondaryBkgnd.Image = CreateSolidIcon(_secondaryColor)
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
            RebuildLines()
            Me.tsItemPrimaryBkgnd.Image = CreateSolidIcon(Me.BackColor)
        End Set
    End Property

    ''' <summary>
    ''' Determines whether or not to show the central stems of the axes.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Category("Appearance")>
    <Description("Whether or not to display the central stems for each axis on this parallel coordinate control.")>
    Public Property ShowStems() As Boolean
        Get
            Return _bools(12)
        End Get
        Set(ByVal value As Boolean)
            ' Make sure it actually differs from the current value
            Dim shown As Boolean = ShowStems

            ' ShowStem is pushed to every axis only on a real change.
            If value <> shown Then
                _bools(12) = value
                For Each ax As Axis In Axes
                    ax.ShowStem = value
                Next
                Invalidate() ' Draw the stems anew
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines the fore color all the axis slider buttons.
    ''' </summary>
    Public Property AxisButtonForeColor() As Color
        Get
            Return _axisBtnForeColor
        End Get
        Set(ByVal value As Color)
            For Each ac As AxisControl In _axisConts
                ac.ButtonForeColor = value
            Next
            _axisBtnForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Determines the fore color of the labels of the Axes in
    ''' this ParallelCoordinateControl.
    ''' </summary>
    Public Property AxisLabelForeColor() As Color
        Get
            Return _axisLabForeColor
        End Get
        Set(ByVal value As Color)
            For Each ac As AxisControl In _axisConts
                ac.LabelForeColor = value
            Next
            _axisLabForeColor = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Selects the specified Line. A null value or a non-visible Line
    ''' will clear the SelectedLines. If the value specified must also be
    ''' a Line contained within the Lines for this ParallelCoordinateControl.
    ''' </summary>
    <Browsable(False)>
    Public Property SelectedLine() As Line
        Get
            Return _selLine
        End Get
        Set(ByVal value As Line)
            ' Clear the selection
            Dim prevSelLines As Boolean = (Me.SelectedLines.Count > 0)
            OnClearSelection(False)

            If value IsNot Nothing Then
                ' Select only the 1 new Line specified (NOT add)
                prevSelLines = prevSelLines Or OnSelectLine(value, False)
            End If

            ' Raise SelectionChanged event
            If prevSelLines AndAlso FiringSelectionEvents Then
                RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Whether or not to do real-time filtering of lines in the
    ''' ParallelCoordinateControl. If True, filtering lines will occur
    ''' as the sliders on the AxisControls are moved on MouseMove events
    ''' as well as on MouseUp events. If False, filtering will
    ''' only occur on MouseUp events. Setting to False may result in increases
    ''' in performance, depending on how many lines are in the collection.
    ''' </summary>
    <Bindable(True)>
    <Category("Behavior")>
    <Description("Whether or not to filter lines in real time as sliders are moved on this parallel coordinate control.")>
    Public Property RealTimeFilter() As Boolean
        Get
            Return _bools(2)
        End Get
        Set(ByVal value As Boolean)
            _bools(2) = value
            ManageRealTimeFilterBtnToolTipText()
        End Set
    End Property

    ''' <summary>
    ''' Whether or not to show the status control which lists the number
    ''' of lines currently filtered in and out of this ParallelCoordinateControl.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Category("Appearance")>
    <Description("Whether or not to display the status strip along the bottom of this parallel coordinate control.")>
    Public Property ShowStatusStrip() As Boolean
        Get
            Return _bools(14)
        End Get
        Set(ByVal value As Boolean)
            ' Show/Hide the status strip
            Me.stripStatus.Visible = value

            ' The strip visibility is applied even when unchanged, but the layout is repositioned
            ' only on a real change.
            If ShowStatusStrip <> value Then
                _bools(14) = value
                ' Make the change
                RepositionAll()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Whether or not to show the menu bar along the top of this
    ''' ParallelCoordinateControl.
    ''' </summary>
    <Bindable(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <Category("Appearance")>
    <Description("Whether or not to display the main menu along the top of this parallel coordinate control.")>
    Public Property ShowMenu() As Boolean
        Get
            Return _bools(15)
        End Get
        Set(ByVal value As Boolean)
            ' Show/Hide the main menu
            Me.tsMain.Visible = value

            ' The menu visibility is applied even when unchanged, but the layout is repositioned
            ' only on a real change.
            If ShowMenu <> value Then
                _bools(15) = value
                ' Make the change
                RepositionAll()
            End If
        End Set
    End Property

    Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String)
        ' ** Only sets as the control is not intended to be a fully-fledged
        ' ** bound control for now...
        Me.DataSource = dataSource
        Me.DataMember = dataMember
    End Sub

    ''' <summary>
    ''' Minimizes the range of all the Axes in this ParallelCoordinateControl to be the
    ''' minimum range needed for display of all visible lines (may be smaller
    ''' than the actual total range).
    ''' </summary>
    Public Sub MinimizeAxisRanges()
        If Me.Axes.Count = 0 Then Exit Sub
        ' With no visible lines there is no range to fit, so the full bounds are used instead.
        If Me.VisibleLines.Count = 0 Then
            MaximizeAxisRanges()
            Exit Sub
        End If

        ' Each line must have one vertex per axis, indexed by Axis.Index. The ranges are seeded
        ' from the first visible line, so no sentinel values are needed.
        Dim maxV(Me.Axes.Count - 1) As Double
        Dim minV(Me.Axes.Count - 1) As Double

        Dim l1 As Line = Me.VisibleLines.Item(0)
        For i As Integer = 0 To Me.Axes.Count - 1
            minV(i) = l1.Vertices(i)
            maxV(i) = l1.Vertices(i)
        Next

        For k As Integer = 1 To Me.VisibleLines.Count - 1
            l1 = Me.VisibleLines.Item(k)
            For i As Integer = 0 To Me.Axes.Count - 1
                minV(i) = Math.Min(minV(i), l1.Vertices(i))
                maxV(i) = Math.Max(maxV(i), l1.Vertices(i))
            Next
        Next

        ' Re-position each Axis
        Dim fire As Boolean = Me.Redraw
        Me.Redraw = False
        ' Filtering is suspended so that all the axes move before one filter pass runs, in the
        ' ResumeFiltering in Finally.
        SuspendFiltering()
        Try
            For Each ax As Axis In Me.Axes
                Dim index As Integer = ax.Index
                ' The new range is clamped inside the axis bounds. For example, with visible
                ' values 2 to 8 and bounds 0 to 5, Bottom becomes 2 and Top becomes 5.
                Dim newL As Double = Math.Max(minV(index), ax.LowerBound)
                Dim newU As Double = Math.Min(maxV(index), ax.UpperBound)
                ax.SetBottomTop(newL, newU)
            Next

        Finally
            Me.Redraw = fire
            ResumeFiltering()
        End Try
    End Sub

    ''' <summary>
    ''' Minimizes the range of the specified Axis in this ParallelCoordinateControl to be the
    ''' minimum range needed for display of all visible Lines.
    ''' </summary>
    Public Sub MinimizeAxisRange(ByVal ax As Axis)
        ' The loop below needs at least one visible line to replace the MinValue and MaxValue
        ' seeds. This check guarantees it.
        If Me.VisibleLines.Count = 0 Then
            MaximizeAxisRange(ax)
            Exit Sub
        End If

        Dim u, l As Double
        u = Double.MinValue
        l = Double.MaxValue
        Dim index As Integer = ax.Index
        For Each vl As Line In Me.VisibleLines
            l = Math.Min(l, vl.Vertices(index))
            u = Math.Max(u, vl.Vertices(index))
        Next

        l = Math.Max(l, ax.LowerBound)
        u = Math.Min(u, ax.UpperBound)
        ax.SetBottomTop(l, u)
    End Sub

    ''' <summary>
    ''' Maximizes the range of all the Axes in this ParallelCoordinateControl to be the
    ''' most restrictive bounds defined for each (the full extent of the
    ''' bounds defined for each individual Axis). Note that this will only
    ''' maximize the ranges of the filters, and will not maximize the ranges
    ''' of their data --- for that, see MaximizeAxisBoundsToData.
    ''' </summary>
    Public Sub MaximizeAxisRanges()
        Dim maxed As Boolean = True
        For Each ax As Axis In Me.Axes
            If Not ax.IsMaximized Then
                maxed = False
                Exit For
            End If
        Next

        ' When every axis is already maximized, SetBottomTop would change nothing and so would not
        ' refilter. Lines that are still hidden are therefore shown by filtering explicitly. With
        ' no axes, maxed stays True.
        If maxed Then
            If Me.VisibleLines.Count < Me.Lines.Count Then
                OnEndFilter(Nothing, FilterOperation.Unspecified)
            End If
        Else
            Dim fire As Boolean = Me.Redraw
            Me.Redraw = False
            SuspendFiltering()
            Try
                For Each ax As Axis In Me.Axes
                    ax.SetBottomTop(ax.LowerBound, ax.UpperBound)
                Next
            Finally
                Me.Redraw = fire
                ResumeFiltering()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maximizes the range of the specified Axis in this ParallelCoordinateControl to be the
    ''' most restrictive bounds defined for it (the full extent of the bounds
    ''' defined for it). Note that this will only maximize the range of the
    ''' specified filters, and will not maximize the range of their data ---
    ''' for that, see MaximizeAxisBoundsToData.
    ''' </summary>
    Public Sub MaximizeAxisRange(ByVal ax As Axis)
        If ax.IsMaximized Then
            ' This follows the same rule as MaximizeAxisRanges. An axis that is already maximized
            ' only refilters when some lines are hidden.
            If Me.VisibleLines.Count <> Me.Lines.Count Then
                OnEndFilter(ax, FilterOperation.Unspecified)
            End If
        Else
            ax.SetBottomTop(ax.LowerBound, ax.UpperBound)
        End If
    End Sub

    ''' <summary>
    ''' Sets the most restrictive bounds all Axes within this ParallelCoordinateControl to be
    ''' equivalent to the current bounds for each Axis (current ranges) as determined
    ''' by the current positions of the respective filters. Note that this
    ''' function is uneffective if the bounds are already set coinciding with
    ''' the filters.
    ''' </summary>
    Public Sub ResetAxisBoundsToFilterLocations()
        If Me.Axes.Count = 0 Then Exit Sub
        Dim fire As Boolean = Me.Redraw
        Me.Redraw = False
        SuspendFiltering()
        Try
            For Each ax As Axis In Me.Axes
                ResetAxisBoundsToFilterLocations(ax)
            Next
        Finally
            Me.Redraw = fire
            ResumeFiltering()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the most restrictive bounds of the specified Axis within this
    ''' ParallelCoordinateControl to be equivalent to the current bounds for the axis
    ''' (current ranges) as determined by the current positions of the respective
    ''' filter. If the bounds are already set coinciding with the filter,
    ''' then nothing happens.
    ''' </summary>
    Public Sub ResetAxisBoundsToFilterLocations(ByVal ax As Axis)
        Dim newLower As Double = ax.Bottom
        Dim newUpper As Double = ax.Top
        If newLower <> ax.LowerBound OrElse newUpper <> ax.UpperBound Then
            ax.SetLowerUpper(newLower, newUpper)
        End If
    End Sub

    ''' <summary>
    ''' Maximizes the bounds of all the Axes in this ParallelCoordinateControl to be the
    ''' bounds where the minimum and maximum values of the data lie. This
    ''' function affects the bound values, not the current locations of
    ''' the Axes. If the bounds are already set coinciding with the data,
    ''' then nothing happens. Furthermore, this function does not change
    ''' the current locations of the filters (sliders) in the Axes.
    ''' </summary>
    Public Sub MaximizeAxisBoundsToData()
        If Me.Axes.Count = 0 Then Exit Sub
        ' This scans all lines, filtered or not. With no lines the bounds are left unchanged.
        If Me.Lines.Count = 0 Then Exit Sub

        ' Recalculate all the upper and lower bounds based on all the
        ' Lines, and set the upper and lower bounds accordingly
        ' in the Axes
        Dim maxV(Me.Axes.Count - 1) As Double
        Dim minV(Me.Axes.Count - 1) As Double

        Dim l1 As Line = Me.Lines.Item(0)
        For i As Integer = 0 To Me.Axes.Count - 1
            minV(i) = l1.Vertices(i)
            maxV(i) = l1.Vertices(i)
        Next

        For k As Integer = 1 To Me.Lines.Count - 1
            l1 = Me.Lines.Item(k)
            For i As Integer = 0 To Me.Axes.Count - 1
                minV(i) = Math.Min(minV(i), l1.Vertices(i))
                maxV(i) = Math.Max(maxV(i), l1.Vertices(i))
            Next
        Next

        Dim fire As Boolean = Me.Redraw
        Me.Redraw = False
        SuspendFiltering()
        Try
            For Each ax As Axis In Me.Axes
                Dim index As Integer = ax.Index
                ' Only the bounds change here. Bottom and Top, the slider positions, are left to
                ' SetLowerUpper.
                ax.SetLowerUpper(minV(index), maxV(index))
            Next

        Finally
            Me.Redraw = fire
            ResumeFiltering()
        End Try
    End Sub

    ''' <summary>
    ''' Maximizes the bound of the specified Axis in this ParallelCoordinateControl to be the
    ''' bound where the minimum and maximum values of the data lies. This
    ''' function affects the bound values, not the current locations of
    ''' the Axes. If the bounds are already set coinciding with the data,
    ''' then nothing happens. Furthermore, this function does not change
    ''' the curent location's of the filters (sliders) in the Axes.
    ''' </summary>
    Public Sub MaximizeAxisBoundsToData(ByVal ax As Axis)
        ' At least one line is required, otherwise MinValue and MaxValue would be written as the
        ' bounds.
        If Me.Lines.Count = 0 Then Exit Sub
        ' Recalculate the upper and lower bounds based on all the
        ' Lines, and set the upper and lower bounds accordingly
        ' in the Axis
        Dim u, l As Double
        u = Double.MinValue
        l = Double.MaxValue
        Dim index As Integer = ax.Index
        For Each vl As Line In Me.Lines
            l = Math.Min(l, vl.Vertices(index))
            u = Math.Max(u, vl.Vertices(index))
        Next
        ax.SetLowerUpper(l, u)
    End Sub

#End Region

#Region "Run-Time Only"

    ''' <summary>
    ''' Whether or not to continue and redraw this ParallelCoordinateControl after any change
    ''' that has been made. If changes need to be made, then the value of this
    ''' should be set to False, changes should be made, and then set to True
    ''' (redrawing the ParallelCoordinateControl). Note that setting this to true DOES
    ''' trigger a redraw of the ParallelCoordinateControl
    ''' </summary>
    <Browsable(False)>
    Public Overloads Property Redraw(Optional ByVal invalidateOnTrue As Boolean = True) As Boolean
        Get
            Return _bools(3)
        End Get
        Set(ByVal value As Boolean)
            ' Setting True rebuilds the lines and status labels every time, even when Redraw was
            ' already True. Setting False only stores the flag.
            _bools(3) = value
            ' The save, set False, then restore in Finally pattern used throughout nests safely.
            ' Restoring False costs nothing, and only restoring True triggers the rebuild.
            If invalidateOnTrue Then
                If value Then
                    ResetStatusLabelContents()
                    RebuildLines()
                End If
            End If
        End Set
    End Property

#Region "Color Scheme Application and Selection"

    ''' <summary>
    ''' Specifies the current color scheme for this parallel coordinate control.
    ''' </summary>
    <Browsable(False)>
    Public Property ColorScheme() As ColorSchemes
        Get
            Return _currScheme
        End Get
        Set(ByVal value As ColorSchemes)
            _currScheme = value

            ' Re-apply the color scheme for the current color Axis
            RescaleColors(Me.ColorAxis, False)
            ' The scheme is reapplied even when the value is unchanged.
            ManageGradientSubitems()
        End Set
    End Property

    ''' <summary>
    ''' Applies the current color scheme on the current color Axis.
    ''' </summary>
    Public Sub RescaleColors(ByVal forAxis As Axis, Optional ByVal fullRange As Boolean = False)
        ' Any ColorSchemes value other than these three leaves the colors as they are, but still
        ' resets the menu checks and raises the event.
        If _currScheme = ColorSchemes.Rainbow Then
            ApplyRainbowColorScheme(forAxis, fullRange)
        ElseIf _currScheme = ColorSchemes.Constant Then
            ApplyConstColorScheme()
        ElseIf _currScheme = ColorSchemes.Gradient Then
            ApplyGradientColorScheme(forAxis, fullRange)
        End If
        ResetColorSchemeMenuItemChecks()

        ' A Nothing axis is reported as index -1.
        RaiseEvent AfterColorSchemeApplied(Me, New AxisEventArgs(If(forAxis Is Nothing, -1, forAxis.Index)))
    End Sub

    ''' <summary>
    ''' The color that all the Lines will be in the view form if the constant
    ''' color scheme is applied.
    ''' </summary>
    Public Property ConstantSchemeColor() As Color
        Get
            Return _constColor
        End Get
        Set(ByVal value As Color)
            ' An unchanged color returns early, so neither the colors nor the menu icon are
            ' refreshed.
            If value = _constColor Then Exit Property
            _constColor = value
            If _currScheme = ColorSchemes.Constant Then
                ' Refresh the color schemes if necessary
                RescaleColors(Me.ColorAxis, False)
            End If

            Me.tsItemConstant.Image = CreateSolidIcon(_constColor)
        End Set
    End Property

    ''' <summary>
    ''' The starting color of the gradient color scheme.
    ''' </summary>
    Public Property GradientSchemeColor1() As Color
        Get
            Return _gradColor1
        End Get
        Set(ByVal value As Color)
            ' An unchanged color returns early, so neither the colors nor the icons are refreshed.
            If value = _gradColor1 Then Exit Property
            _gradColor1 = value
            If _currScheme = ColorSchemes.Gradient Then
                RescaleColors(Me.ColorAxis, False)
            End If
            Me.tsItemGradient.Image = CreateGradientIcon(_gradColor1, _gradColor2)
            Me.tsItemPrimary.Image = CreateSolidIcon(_gradColor1)
        End Set
    End Property

    ''' <summary>
    ''' The ending color of the gradient color scheme.
    ''' </summary>
    Public Property GradientSchemeColor2() As Color
        Get
            Return _gradColor2
        End Get
        Set(ByVal value As Color)
            ' An unchanged color returns early, so neither the colors nor the icons are refreshed.
            If value = _gradColor2 Then Exit Property
            _gradColor2 = value
            If _currScheme = ColorSchemes.Gradient Then
                RescaleColors(Me.ColorAxis, False)
            End If
            Me.tsItemGradient.Image = CreateGradientIcon(_gradColor1, _gradColor2)
            Me.tsItemSecondary.Image = CreateSolidIcon(_gradColor2)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Whether the specified line is within the current visible range of all
    ''' the Axes in this ParallelCoordinateControl.
    ''' </summary>
    Public Function IsInVisibleRange(ByVal l As Line) As Boolean
        For Each ax As Axis In Me.Axes
            If Not ax.IsInVisibleRange(l) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Whether the specified line is within the full range of all
    ''' the Axes in this ParallelCoordinateControl.
    ''' </summary>
    Public Function IsInFullRange(ByVal l As Line) As Boolean
        For Each ax As Axis In Me.Axes
            If Not ax.IsInFullRange(l) Then Return False
        Next
        Return True
    End Function

    <Browsable(False)>
    Public Property ColorAxis() As Axis
        Get
            ' This returns Nothing when no item is selected in the combo box.
            Return DirectCast(Me.tscbColorAxis.SelectedItem, Axis)
        End Get
        Set(ByVal value As Axis)
            If value Is Nothing Then
                Me.tscbColorAxis.SelectedIndex = -1
            Else
                ' Only axes in Axes are accepted. Nothing clears the color axis.
                If Not Me.Axes.Contains(value) Then
                    Throw New ArgumentException("Attempt to set the current color axis to one that is not an axis of the parallel coordinate control.")
                Else
                    Me.tscbColorAxis.SelectedItem = value
                End If
            End If
        End Set
    End Property

#End Region

#Region "'Window'-Level Events of Parent Form and Accordingly Changing State from View Form"

    ''' <summary>
    ''' Pre-processes a Win32 message directed at the parent form of
    ''' this ParallelCoordinateControl. Maximizing and restoring the parent form
    ''' turns off redrawing until the message has been processed.
    ''' </summary>
    ''' <returns>True if the window message was processed; false if not.</returns>
    Public Function ParentFormWndProcBegin(ByVal m As Message) As Boolean
        ' Win32 uses the low four bits of a WM_SYSCOMMAND wParam internally, so they are masked
        ' off before comparing. Message &H112 is WM_SYSCOMMAND.
        Dim wp As Int64 = m.WParam.ToInt64 And &HFFF0
        ' Short-circuit testing using AndAlso
        ' ** No big deal for such low frequency event.
        If m.Msg = &H112 AndAlso (wp = &HF030 OrElse wp = &HF120) Then
            ' Starting resizing (from maximizing/restoring)
            ' SysCommand (Maximize) is &HF030, and (Restore) is &HF120
            _bools(4) = Me.Redraw
            Me.Redraw = False
            ' True only reports that the message matched. Nothing here consumes the message or
            ' stops it from being processed.
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Post-processes a Win32 message directed at the parent form of this
    ''' ParallelCoordinateControl.
    ''' </summary>
    Public Function ParentFormWndProcEnd(ByVal m As Message) As Boolean
        Dim wp As Int64 = m.WParam.ToInt64 And &HFFF0
        ' Short-circuit testing using AndAlso
        ' ** No big deal for such low level events...
        If m.Msg = &H112 AndAlso (wp = &HF030 OrElse wp = &HF120) Then
            ' Ending resizing (from maximizing/restoring)
            ' Restore the previous redraw state
            ' SysCommand (Maximize) is &HF030, and (Restore) is &HF120
            Me.Redraw = _bools(4)
            Return True
        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Simply calls MaximizeAxisRanges if moveFilters is true, and
    ''' calls OnEndFilter to refilter --- thus showing all the lines, if
    ''' moveFilters is false.
    ''' </summary>
    Public Sub ShowAllLines(Optional ByVal moveFilters As Boolean = False)
        If moveFilters Then
            MaximizeAxisRanges()
        Else
            ' This refilters without moving the sliders, so lines outside the current slider
            ' ranges stay hidden.
            OnEndFilter(Nothing, FilterOperation.Unspecified)
        End If
    End Sub

    ''' <summary>
    ''' Sets the visible lines to be all the selected lines, leaving in
    ''' the visible selected lines only.
    ''' </summary>
    Public Sub ShowSelectedLines()
        Dim prevRedraw As Boolean = Me.Redraw
        Me.Redraw = False
        Try
            ' The visible set is replaced by the selection, so unselected lines disappear until
            ' the next filter pass.
            Me.VisibleLines.Clear()

            ' Insert all the selected lines into the VisibleLines collection
            Me.VisibleLines.SimpleInsertAllWanted(Me.SelectedLines)
            ResetStatusLabelContents()
            RebuildPointCache()

            RaiseEvent OnViewOnlySelected(Me, EventArgs.Empty)

        Finally
            ' Restoring True triggers the rebuild for the new visible set.
            Me.Redraw = prevRedraw
        End Try
    End Sub

#End Region

#Region "Methods Intended only for MDI (Multiple Document Interface) Form (in/out pass-through calls)"

#Region "Location and Size"

    ''' <summary>
    ''' Return the top-most Y coordinate of the main panel
    ''' relative to the editor.
    ''' </summary>
    Public ReadOnly Property MainPanelYOffset() As Integer
        Get
            Return Me.panMain.Top
        End Get
    End Property

    ''' <summary>
    ''' Return the top-most Y coordinate of the axes panel
    ''' relative to the main panel.
    ''' </summary>
    Public ReadOnly Property AxisPanelYOffset() As Integer
        Get
            Return Me.panAxes.Top
        End Get
    End Property

    ''' <summary>
    ''' Return the left-most X coordinate of the axes panel
    ''' relative to the parallel coordinate control.
    ''' </summary>
    Public ReadOnly Property AxisPanelXOffset() As Integer
        Get
            ' This is the scrolled distance as a positive number, 0 when not scrolled.
            Return 0 - Me.panMain.AutoScrollPosition.X
        End Get
    End Property

    ''' <summary>
    ''' Return the center X coordinate of the Axis at the
    ''' specified index,
    ''' relative to the main panel.
    ''' </summary>
    Public ReadOnly Property AxisXPosition(ByVal index As Integer) As Integer
        Get
            Return AxisXPosition(Me.Axes.Item(index))
        End Get
    End Property

    ''' <summary>
    ''' Return the center X coordinate of the specified Axis,
    ''' relative to the main panel.
    ''' </summary>
    Public ReadOnly Property AxisXPosition(ByVal ax As Axis) As Integer
        Get
            ' The cache holds centers in unscrolled panel coordinates. Adding the non-positive
            ' scroll X shifts them into view coordinates. For example, a center of 500 scrolled by
            ' 300 gives 200.
            Return _axisXLocCache.Item(ax) + Me.panMain.AutoScrollPosition.X
        End Get
    End Property

    ''' <summary>
    ''' Return the Y coordinate of the specified Axis relative to the view
    ''' form where the y-value of specified position corresponds to
    ''' the Bottom/Top of the Axis.
    ''' </summary>
    Public ReadOnly Property AxisYPosition(ByVal index As Integer, ByVal drawY As Double) As Integer
        Get
            ' Convert the value into a pixel location relative to the AxisControl
            ' Then convert the location to that of the axes panel
            Dim ac As AxisControl = _axisConts(index)
            ' Adding the panel tops moves the AxisControl-relative pixel into control coordinates.
            Return Me.panAxes.Top + Me.panMain.Top + ToAxisY(ac, ac.PositionToPixel(drawY))
        End Get
    End Property

    ''' <summary>
    ''' Return the Y coordinate of the specified Axis relative to the view
    ''' form where the y-value of specified position corresponds to
    ''' the Bottom/Top of the Axis.
    ''' </summary>
    Public ReadOnly Property AxisYPosition(ByVal ax As Axis, ByVal drawY As Double) As Integer
        Get
            Return AxisYPosition(ax.Index, drawY)
        End Get
    End Property

    ''' <summary>
    ''' Return the y-value that lies at pixY pixels from the top of the
    ''' view form. This is the logical equivalent of calling PixelToPosition
    ''' on the Axis Control for the specified index/Axis, but is simpler
    ''' for those parent forms without the Axis-Control background.
    ''' </summary>
    Public ReadOnly Property AxisYPosition(ByVal index As Integer, ByVal pixY As Integer) As Double
        Get
            ' Convert the screen-absolute pixel Point into an AxisControl-relative position, then
            ' convert it into a position value
            Dim ac As AxisControl = _axisConts(index)
            ' The code treats pixY as a screen coordinate, because PointToClient converts from
            ' screen to AxisControl coordinates. The X of 0 is ignored, since only the resulting Y
            ' is used.
            Dim p As Point = New Point(0, pixY)
            p = ac.PointToClient(p)
            Return ac.PixelToPosition(p.Y)
        End Get
    End Property

    ''' <summary>
    ''' Return the y-value that lies at pixY pixels from the top of the
    ''' view form. This is the logical equivalent of calling PixelToPosition
    ''' on the Axis Control for the specified index/Axis, but is simpler
    ''' for those parent forms without the Axis-Control background.
    ''' </summary>
    Public ReadOnly Property AxisYPosition(ByVal ax As Axis, ByVal pixY As Integer) As Double
        Get
            Return AxisYPosition(ax.Index, pixY)
        End Get
    End Property

    ''' <summary>
    ''' Returns the width that neatly fits all the Axes in the form,
    ''' but no less than a "minimum ideal width".
    ''' </summary>
    Public ReadOnly Property IdealWidth() As Integer
        Get
            If _axisConts.Count = 0 Then
                ' With no axes the ideal width is fixed at 200.
                Return 200
            ElseIf _axisConts.Count = 1 Then
                Return _axisConts(0).Width
            Else
                ' The span runs from the left edge of the first axis control to the right edge of
                ' the last one.
                Return _axisConts(_axisConts.Count - 1).Right - _axisConts(0).Left
            End If
        End Get
    End Property

#End Region

#End Region

End Class
