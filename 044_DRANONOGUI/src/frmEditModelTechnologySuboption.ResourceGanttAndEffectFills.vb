Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1Common.Chart
Imports Common.Undoing

''' <summary>
''' User interface for editing a suboption.
''' </summary>
Partial Public Class frmEditModelTechnologySuboption
    Inherits TMOModelForm

#Region "Fields"

#End Region

#Region "Form controls"

#End Region

#Region "Methods"

#Region "Resource Gantt Mouse Handling Code"

    ''' <summary>
    ''' Handles key up events over the resource gantt chart.
    ''' </summary>
    Private Sub gntResMods_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles gntResMods.KeyUp

        ' For now, delete the current task.
        If e.KeyCode = Keys.Delete Then
            ' Handled stops the Delete key from being processed again after the task is deleted.
            DeleteCurrentTask()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Handles mouse down events over the resource gantt chart.
    ''' </summary>
    Private Sub gntResMods_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles gntResMods.MouseDown

        'Arrow button clicks are a special case, so reset all flags here
        'Shift or Ctrl pressed can be used for time range selection, ignore the rest.
        If ModifierKeys <> Keys.None Then Return

        Dim bd As ExtendedGanttChart.BarData = gntResMods.BarHitTest(e.X, e.Y, 0)
        Dim loc As BarLocation = BarLocation.Other

        ' Flags are cleared before hit testing so a new click never inherits a previous drag.
        _moving = False
        _sizing = False
        _creating = False
        ' Both positions start at the click point, so the first move's delta is measured from
        ' here. The move/size "changed" test also uses this point.
        _lastMousePos = e.Location
        _mouseDownPos = e.Location

        'Check if the user clicked on some area of a task
        If bd IsNot Nothing Then
            'Verify that the current task is still valid
            'Temporarily accept pseudo-item series == 0
            If bd.Series = 0 OrElse (bd.Series > 0 AndAlso bd.Point > 0) Then
                'Find out where within the task's bounds the user clicked
                Dim r As Rectangle = GetOutlineRectangle(bd.Series, bd.Point)

                ' The outline is inset from the hit-test bounds, so the inset strips count as
                ' edges. For a bar 20 pixels high the inset is 2 pixels: a click in the last 2
                ' pixels on the right is RightEdge, in the first 2 on the left is LeftEdge, and
                ' anything between is a move.
                If e.X > r.X + r.Width Then
                    loc = BarLocation.RightEdge
                ElseIf e.X < r.X Then
                    loc = BarLocation.LeftEdge
                Else
                    loc = BarLocation.Other
                End If
            Else
                'Not a valid bar, so treat like empty space
                bd = Nothing
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            'If the user clicked in empty space, determine if they're trying to create a new task
            'or if they're looking at tasks in the middle of the chart and are trying to right
            'click.

            'Get the current location of the plot area
            'Resource chart has an unusual size and doesn't work properly w/o resetting
            gntResMods.ChartArea.ResetSizeDefault()
            Dim plotSize As Size = gntResMods.ChartArea.PlotArea.Size
            Dim plotLoc As Point = gntResMods.ChartArea.PlotArea.Location
            Dim r As Rectangle = New Rectangle(plotLoc, plotSize)

            If Not r.Contains(e.Location) Then
                'The user clicked on somethng other than the plot area
                _creating = False
            Else
                'The user clicked on the plot area; do we have a series there?
                Dim cg As ChartGroup = gntResMods.ChartGroups(0)
                Dim ptf_x As Single
                Dim ptf_y As Single
                Dim ord As Integer = 0

                'Convert the clicked point into data coordinates to get the start date
                cg.CoordToDataCoord(e.X, e.Y, ptf_x, ptf_y)
                ' The time axis value comes back in the y output, so ptf_y is read as an OLE
                ' Automation date. ptf_x is not used.
                Dim barStart As DateTime = DateTime.FromOADate(ptf_y)
                ' A new bar starts DateRange.MARGIN long, so it has width before the user drags
                ' its end.
                Dim barEnd As DateTime = barStart + DateRange.MARGIN

                Dim series As Integer = GetResModGanttSeriesIndex(e.Y)

                If series > -1 Then
                    'This is the first click where a user wants to create a task; record state and
                    'create a basic task.
                    _creating = True

                    'Enter the new task into the group using the data structures of the
                    'C1.Win.C1Chart namespace
                    Dim cds As ChartDataSeries = cg.ChartData(series)
                    ' This finds the first bar in the series that starts after the click and
                    ' inserts before it, which keeps the series ordered by start date. If no bar
                    ' starts later, ord ends at cds.Length and the bar is appended. An empty
                    ' series inserts at 0.
                    For ord = 0 To cds.Length - 1
                        Dim x As DateTime = CDate(cds.Y(ord))

                        If barStart < x Then
                            Exit For
                        End If
                    Next ord

                    ' Start and end go into Y and Y1 at the same index, so the pair stays aligned
                    ' for every later lookup by point.
                    cds.Y.Insert(ord, barStart)
                    cds.Y1.Insert(ord, barEnd)

                    'Next, prepare to send it to the BarClicked event
                    bd = New ExtendedGanttChart.BarData(series, ord, barStart, barEnd)
                    ' Treating the new bar as grabbed by its right edge means the same drag that
                    ' follows extends its end date.
                    loc = BarLocation.RightEdge
                End If
            End If
        End If

        SetCurrentTask(bd, loc)

        'If the user clicked with the left button, then they are trying to either move a task
        'or size it
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _currBar IsNot Nothing Then
            ' A left click in the middle of a bar moves it, and a click on either edge sizes it. A
            ' right click sets neither, so the selection stays for the context menu.
            _moving = (_currBar.Location = BarLocation.Other)
            _sizing = Not _moving

            Me.gntResMods.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Handles mouse up events over the resource gantt chart.
    ''' </summary>
    Private Sub gntResMods_MouseUp(ByVal sender As Object, ByVal args As System.Windows.Forms.MouseEventArgs) _
        Handles gntResMods.MouseUp

        ' Mouse up with no selected bar, including after a click on empty space, has nothing to
        ' commit.
        If _currBar Is Nothing Then Return

        'Create the new and old date ranges
        Dim oldR As DateRange = New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)

        ' oldR comes from the BarData captured at mouse down. newR reads the series as the drag
        ' left it, so the two differ only if the bar was changed.
        Dim series As Integer = _currBar.Data.Series
        Dim cds As ChartDataSeries = gntResMods.ChartGroups(0).ChartData(series)
        Dim point As Integer = _currBar.Data.Point

        Dim newR As DateRange = New DateRange(CDate(cds.Y(point)), CDate(cds.Y1(point)))

        'Handle mouse up actions based on the current task activity
        If args.Button = Windows.Forms.MouseButtons.Left Then
            If _creating Then
                'The user created a new task by clicking in the chart; create the new task
                'or revert to the original appearance.
                If _created Then
                    ' _created is only set by a sizing move that left the mouse-down point. A
                    ' click without a drag rebuilds the chart instead of creating a range.
                    OnBarCreated(newR, cds)
                Else
                    RebuildResourceGantt()
                End If
            ElseIf _moving Then
                'The user moved the task
                If _moved Then
                    OnBarMoved(oldR, newR, cds)
                End If
            ElseIf _sizing Then
                'The user resized the task
                If _sized Then
                    OnBarSized(oldR, newR, cds)
                End If
            Else
                'The user clicked on the current item.  This is not an error and the current control
                'should become unselected.
                SetCurrentTask(Nothing, BarLocation.Other)
            End If
        End If

        ' All activity flags are cleared so the next mouse move doesn't continue a finished drag.
        ' _currBar is kept, so the bar stays selected for Delete and the context menu.
        _moving = False
        _sizing = False
        _creating = False
        _moved = False
        _sized = False
        _created = False
        _lastMousePos = args.Location
    End Sub

    ''' <summary>
    ''' Yields the series index of the chart series that the point represents based on the
    ''' point's location or -1 if there are no series on the chart.
    ''' </summary>
    ''' <param name="fromYLoc">Y location of the point.</param>
    Private Function GetResModGanttSeriesIndex(ByVal fromYLoc As Integer) As Integer

        Dim cg As ChartGroup = Me.gntResMods.ChartGroups(0)
        Dim _cdsc As ChartDataSeriesCollection = cg.ChartData.SeriesList

        If _cdsc.Count = 0 Then
            Return -1
        End If

        For i As Integer = 0 To _cdsc.Count - 1
            ' Each series' row band is taken from the rectangle of its point 0. Bounds are
            ' inclusive, so a y on the boundary between two rows goes to the lower index.
            Dim r As Rectangle = cg.DataIndexToRect(i, 0)

            'Handle the case where the gantt chart is drawing bars non-contigously
            If r.Y <= fromYLoc AndAlso r.Y + r.Height >= fromYLoc Then
                Return i
            End If
        Next i

        Return -1
    End Function

    ''' <summary>
    ''' Returns a rectangle describing the outline of the task in the specified series and
    ''' point of the resource gantt; the rectangle is inset relative to the task's bounds from
    ''' the main text in the Gantt chart to make the outline more visually appealing.
    ''' </summary>
    ''' <param name="forSeries">The series index.</param>
    ''' <param name="forPoint">The point index.</param>
    Private Function GetOutlineRectangle(ByVal forSeries As Integer, ByVal forPoint As Integer) As Rectangle

        'Convert the mouse point into data coordinates to get the inner Gantt's data ranges
        Dim r As Rectangle = gntResMods.ChartGroups(0).DataIndexToRect(forSeries, forPoint)

        'Inset the outline rectangle's bounds because of the outline width
        Dim offset As Integer = CInt(Math.Floor(r.Height * OUTLINE_INSET))
        ' A negative Inflate shrinks every side by offset. For a height of 25, offset is
        ' Floor(2.5) = 2, so the rectangle loses 4 pixels in each dimension.
        r.Inflate(-offset, -offset)

        Return r
    End Function

    ''' <summary>
    ''' Used for drawing the current task being created or modified.
    ''' </summary>
    Private Sub series_PostDraw(ByVal sender As Object, ByVal e As C1.Win.C1Chart.PostDrawSeriesEventArgs)

        If _currBar Is Nothing Then Return

        Dim b As ExtendedGanttChart.BarData = _currBar.Data
        ' The dashed outline is drawn after the series, so it sits on top of the selected bar.
        ' With no selection nothing is drawn.
        e.Graphics.DrawRectangle(DASH_PEN, GetOutlineRectangle(b.Series, b.Point))
    End Sub

    ''' <summary>
    ''' Sets the _currTask to the specified task on the gantt chart and indicates where the
    ''' event took place.
    ''' </summary>
    ''' <param name="tsk">Bar to set as the current bar.</param>
    ''' <param name="loc">Location that the use is interacting with.</param>
    Private Sub SetCurrentTask(ByVal tsk As ExtendedGanttChart.BarData, ByVal loc As BarLocation)

        If tsk IsNot Nothing Then
            ' A fresh BarInfo is made each time, so an earlier reference to _currBar never sees a
            ' later selection.
            _currBar = New BarInfo

            _currBar.Data = tsk
            _currBar.Location = loc
        Else
            _currBar = Nothing
        End If
    End Sub

#Region "Gantt Update Methods"


    ''' <summary>
    ''' Rebuilds the resource Gantt.  Typically used when a bar is created and then discarded.
    ''' </summary>
    Private Sub RebuildResourceGantt()
        ' Nothing happens unless _rebuildGantt is set. OnBarMoved clears it.
        If Not _rebuildGantt Then Return
    End Sub

    ''' <summary>
    ''' Occurs when a bar is created on the resource Gantt chart by clicking the mouse.  Note
    ''' that in-progress button clicks do not occur at separate points on the chart from
    ''' unfinished clicks, so the relevant variables must be checked.
    ''' </summary>
    ''' <param name="newRng">The new date range for the task.</param>
    ''' <param name="cds">ChartDataSeries for the resource(s) in the bar's series.</param>
    Private Sub OnBarCreated(newRng As DateRange, cds As ChartDataSeries)

    End Sub

    ''' <summary>
    ''' Occurs when a bar is moved earlier or later in the timeframe, including being dragged 
    ''' causing resetting a suboption's implementation date.
    ''' </summary>
    ''' <param name="oldRng">Range before the move.</param>
    ''' <param name="newRng">Range after the move.</param>
    ''' <param name="cds">ChartDataSeries for the resource(s) in the bar's series.</param>
    Private Sub OnBarMoved(oldRng As DateRange, newRng As DateRange, cds As ChartDataSeries)

        _rebuildGantt = False
    End Sub

    ''' <summary>
    ''' Occurs when a bar is sized and the end date of a suboption's use date is modified.
    ''' </summary>
    ''' <param name="oldRng">Range before the sizing.</param>
    ''' <param name="newRng">Range after the sizing.</param>
    ''' <param name="cds">ChartDataSeries for the resource(s) in the bar's series.</param>
    Private Sub OnBarSized(oldRng As DateRange, newRng As DateRange, cds As ChartDataSeries)

    End Sub

    ''' <summary>
    ''' Handles when a measure value ranges are modified and fix up the model on changes
    ''' if necessary.
    ''' </summary>
    ''' <param name="implDt">Implementation date modified.</param>
    ''' <param name="oldRng">Use range before the change.</param>
    ''' <param name="newRng">Use range after the change.</param>
    ''' <param name="newVal">Value placed in the range.</param>
    ''' <param name="undos">Undos to add to.</param>
    ''' <param name="rebuild">'True'/default if rebuilding at certain points, 
    ''' 'False' only if updating data (used with fill commands right now).</param>
    Private Sub OnRangeChanged(implDt As DateTime, oldRng As DateRange, newRng As DateRange, _
        newVal As Double, undos As IUndoPack, Optional rebuild As Boolean = True)

    End Sub

#End Region

    ''' <summary>
    ''' Handles mouse move events over the resource gantt chart by moving or sizing the
    ''' current bar or by updating the cursor over a bar's edges.
    ''' </summary>
    Private Sub gntResMods_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles gntResMods.MouseMove

        ' Shift or Ctrl drags are left to time range selection, as in mouse down, so no bar moves
        ' or sizes while they are held.
        If ModifierKeys <> Keys.None Then Return

        Dim rangeStart As DateTime = StartDate
        Dim rangeEnd As DateTime = EndDate

        ' The cursor is reset on every move, so SizeWE shows only while the pointer is over a bar
        ' edge.
        Me.Cursor = Cursors.Default

        ' This is compared with the mouse-down point, not the last move. Returning the pointer
        ' exactly to where it was pressed clears _moved or _sized again, so mouse up then skips
        ' OnBarMoved or OnBarSized.
        Dim changed As Boolean = _mouseDownPos <> e.Location

        If _moving Then
            _moved = changed

            Dim cg As ChartGroup = gntResMods.ChartGroups(0)
            Dim pt As Point = e.Location

            If pt <> _lastMousePos Then
                Dim ptf_x As Single
                Dim ptf_y As Single
                Dim lastPtf_y As Single

                'Convert the current and the last mouse points into data coordinates
                cg.CoordToDataCoord(pt.X, pt.Y, ptf_x, ptf_y)
                cg.CoordToDataCoord(_lastMousePos.X, _lastMousePos.Y, ptf_x, lastPtf_y)
                ' The delta is measured from the previous mouse position, so each move shifts the
                ' bar by one step. Going from 10 Jan to 12 Jan adds two days to both start and
                ' end.
                Dim delta As TimeSpan = DateTime.FromOADate(ptf_y) - DateTime.FromOADate(lastPtf_y)

                Dim cds As ChartDataSeries = cg.ChartData.SeriesList(_currBar.Data.Series)
                Dim idx As Integer = _currBar.Data.Point
                ' A step that would take either end outside StartDate..EndDate is dropped whole
                ' rather than clamped. _lastMousePos still advances, so the bar stays where it was
                ' and doesn't catch up later.
                Dim newStart As DateTime = CDate(cds.Y(idx)) + delta
                Dim newEnd As DateTime = CDate(cds.Y1(idx)) + delta

                'Only move the bar while it stays within the timeframe
                If newStart >= rangeStart AndAlso newEnd <= rangeEnd Then
                    cds.Y(idx) = newStart
                    cds.Y1(idx) = newEnd
                End If
            End If
        ElseIf _sizing Then
            _sized = changed
            ' _created is set here too because a newly created bar is handed over as a right-edge
            ' sizing. Mouse up only creates it if the pointer moved.
            _created = changed

            Dim cg As ChartGroup = gntResMods.ChartGroups(0)
            Dim pt As Point = e.Location
            Dim cds As ChartDataSeries = cg.ChartData.SeriesList(_currBar.Data.Series)
            Dim idx As Integer = _currBar.Data.Point
            Dim otherDt As DateTime = DateTime.MinValue
            Dim cmp As CompareFunc = Nothing
            Dim arr As ChartDataArray = Nothing

            'Determine which edge is sized and how it compares to the opposite edge
            If _currBar.Location = BarLocation.LeftEdge Then
                ' Dragging the left edge changes the start array and is checked against the end
                ' date. Dragging the right edge changes the end array and is checked against the
                ' start.
                arr = cds.Y
                otherDt = CDate(cds.Y1(idx))
                cmp = Function(d1 As DateTime, d2 As DateTime) Less(d1, d2)
            ElseIf _currBar.Location = BarLocation.RightEdge Then
                arr = cds.Y1
                otherDt = CDate(cds.Y(idx))
                cmp = Function(d1 As DateTime, d2 As DateTime) Greater(d1, d2)
            End If

            Dim ptf_x As Single
            Dim ptf_y As Single
            Dim lastPtf_y As Single

            cg.CoordToDataCoord(pt.X, pt.Y, ptf_x, ptf_y)
            cg.CoordToDataCoord(_lastMousePos.X, _lastMousePos.Y, ptf_x, lastPtf_y)
            Dim delta As TimeSpan = DateTime.FromOADate(ptf_y) - DateTime.FromOADate(lastPtf_y)
            Dim newDt As DateTime = CDate(arr(idx)) + delta

            ' The new edge must stay inside the timeframe and strictly on its own side of the
            ' other edge. A left edge can never reach the end date, and a right edge can never
            ' reach the start date, so a bar never gets zero or negative length.
            If newDt >= rangeStart AndAlso newDt <= rangeEnd AndAlso cmp(newDt, otherDt) Then
                arr(idx) = newDt
            End If
        Else
            'Show the sizing cursor over the edges of a bar
            Dim bd As ExtendedGanttChart.BarData = gntResMods.BarHitTest(e.X, e.Y, 0)

            If bd IsNot Nothing Then
                Dim r As Rectangle = GetOutlineRectangle(bd.Series, bd.Point)

                If e.X > r.X + r.Width Then
                    Me.Cursor = Cursors.SizeWE
                ElseIf e.X < r.X Then
                    Me.Cursor = Cursors.SizeWE
                End If
            End If
        End If

        ' The position is saved after every move so the next delta starts here. Refresh redraws
        ' the series and its dashed outline.
        _lastMousePos = e.Location
        gntResMods.Refresh()
    End Sub

    ''' <summary>
    ''' Yields whether the first date is earlier than the second.
    ''' </summary>
    Private Shared Function Less(ByVal d1 As DateTime, ByVal d2 As DateTime) As Boolean
        Return d1 < d2
    End Function

    ''' <summary>
    ''' Yields whether the first date is later than the second.
    ''' </summary>
    Private Shared Function Greater(ByVal d1 As DateTime, ByVal d2 As DateTime) As Boolean
        Return d1 > d2
    End Function

#End Region

#Region "Resource Gantt Menu Code"

    ''' <summary>
    ''' Handles the Opening event of the _cmsResGantt context menu strip.
    ''' </summary>
    Private Sub cmsResGantt_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles cmsResGantt.Opening

        ' Determine whether the current bar is null to determine whether or not to enable
        ' the items that depend on a current task existing.
        With Me
            .cmsItemResFillLeft.Enabled = (_currBar IsNot Nothing)
            .cmsItemResFillRight.Enabled = (_currBar IsNot Nothing)
            .cmsItemResFillBoth.Enabled = (_currBar IsNot Nothing)
            .cmsItemResDeleteRange.Enabled = (_currBar IsNot Nothing)
            .cmsItemResEditRng.Enabled = (_currBar IsNot Nothing)

            ' Determine if the last mouse event took place in the areas of the chart that
            ' permit adding ranges or enabling the Copy Down.
            Dim serIdx As Integer = Me.GetResModGanttSeriesIndex(_lastMousePos.Y)

            Dim _cpa As PlotArea = gntResMods.ChartArea.PlotArea
            ' A point left of the plot area lies in the row-label strip, which allows Copy Down
            ' for that row without a selected bar.
            Dim leftOfPlotArea As Boolean = _lastMousePos.X < _cpa.Location.X

            ' Only allow range additions within the plot area itself (not even the left side).
            Dim inPlotArea As Boolean = (New Rectangle(_cpa.Location, _cpa.Size)).Contains(_lastMousePos)


            ' Adding a range needs an empty spot: inside the plot area, over a series row, and
            ' with no bar selected.
            Me.cmsItemAddRng.Enabled = (inPlotArea AndAlso serIdx >= 0) AndAlso (_currBar Is Nothing)

            ' Copy Down is allowed either from a row label or with a bar selected.
            Me.cmsItemResCopyDownOffset.Enabled = (leftOfPlotArea AndAlso serIdx >= 0) OrElse (_currBar IsNot Nothing)
            Me.cmsItemResCopyDownStraight.Enabled = (leftOfPlotArea AndAlso serIdx >= 0) OrElse (_currBar IsNot Nothing)
        End With 'Me
    End Sub

    ''' <summary>
    ''' Handles fill right menu click.
    ''' </summary>
    Private Sub cmsItemResFillRight_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResFillRight.Click

    End Sub

    ''' <summary>
    ''' Handles fill left menu click.
    ''' </summary>
    Private Sub cmsItemResFillLeft_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResFillLeft.Click

        If _currBar Is Nothing Then Return
    End Sub
    ''' <summary>
    ''' Handles fill both menu click.
    ''' </summary>
    Private Sub cmsItemResFillBoth_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResFillBoth.Click

        If _currBar Is Nothing Then Return
    End Sub

    ''' <summary>
    ''' Handles copy down with offset menu click.
    ''' </summary>
    Private Sub cmsItemResCopyDownOffset_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResCopyDownOffset.Click

    End Sub

    ''' <summary>
    ''' Handles copy row offset menu click.
    ''' </summary>
    Private Sub cmsItemResCopyDownStraight_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResCopyDownStraight.Click

    End Sub


    ''' <summary>
    ''' Handles delete selected task call.
    ''' </summary>
    Private Sub DeleteCurrentTask()
    End Sub

    ''' <summary>
    ''' Handles delete menu call.
    ''' </summary>
    Private Sub cmsItemResDeleteRange_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResDeleteRange.Click

        DeleteCurrentTask()
    End Sub


    ''' <summary>
    ''' Handles editing of a bar call (from menu item or double click).
    ''' </summary>
    Private Sub cmsItemResEditRng_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResEditRng.Click

        ' The menu item can be enabled only with a bar selected. The check still guards a click
        ' with no selection.
        If _currBar IsNot Nothing Then EditTask(_currBar.Data)
    End Sub

    Private Sub cmsItemResRngClear_Click(sender As System.Object, e As System.EventArgs) _
        Handles cmsItemResRngClear.Click

    End Sub

    ''' <summary>
    ''' Handles the User chart's double-click event. Opens the edit task dialog. 
    ''' </summary>
    Private Sub gntResMods_BarMouseDoubleClick(ByVal sender As Object, ByVal args As C1Common.Chart.BarMouseEventArgs) _
        Handles gntResMods.BarMouseDoubleClick

        ' No special handling of modifier keys is added at this time 
        EditTask(args.BarData)
    End Sub

    ''' <summary>
    ''' Edits a task.
    ''' </summary>
    ''' <param name="toEdit">The Task to edit.</param>
    Private Sub EditTask(ByVal toEdit As ExtendedGanttChart.BarData)
    End Sub

#End Region

#Region "Effects Matrix Grid Events"

    ''' <summary>
    ''' Handles the situation where the tech sub's list of salvage effects/constraint have been changed
    ''' by updating the interface grid and the undo system.
    ''' </summary>
    ''' <param name="sender">The suboption.</param>
    ''' <param name="args">The event arguments bundle.</param>
    Private Sub mySuboption_ChangedConstraintSalvageValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) _
        Handles mySuboption.ChangedConstraintSalvageValueModifier

        'Update the grid, if that effect currently exists in the grid
        If GetSelectedConstraint() Is args.Entity Then _
           gridConSalvEffs.Invalidate()

        'Mark the option as dirty, update the undo stack
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Handles the situation where the tech sub's implementation list of effects/constraint have been changed
    ''' by updating the interface grid and the undo system.
    ''' </summary>
    ''' <param name="sender">The suboption.</param>
    ''' <param name="args">The event arguments bundle.</param>
    Private Sub mySuboption_ChangedConstraintImplementationValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) _
        Handles mySuboption.ChangedConstraintImplementationValueModifier

        'Update the grid, if that effect currently exists in the grid
        If GetSelectedConstraint() Is args.Entity Then _
            gridConImplEffs.Invalidate()

        'Mark the option as dirty, update the undo stack
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Handles the situation where the tech sub's sustainment list of effects/constraint has been changed
    ''' by updating the interface grid and the undo system
    ''' </summary>
    ''' <param name="sender">The suboption.</param>
    ''' <param name="args">The event arguments bundle.</param>
    Private Sub mySuboption_ChangedConstraintSustainmentValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) _
        Handles mySuboption.ChangedConstraintSustainmentValueModifier

        'Update the grid, if that effect currently exists in the grid
        If GetSelectedConstraint() Is args.Entity Then _
          gridConSustEffs.Invalidate()

        'Mark the option as dirty, update the undo stack
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

#Region "Effect Recoveries"

    Private Sub btnRecoverAll_Click(sender As Object, e As EventArgs) _
        Handles btnRecoverAll.Click

        'Recover 100% of all implementation effects
        RecoverPercentage(1)
    End Sub

    Private Sub btnRecoverPct_Click(sender As Object, e As EventArgs) _
        Handles btnRecoverPct.Click

        'Display a small form asking for a percentage (0-100)
        Using getPct As New frmGetPercentage()
            getPct.BindDismissButtons()

            ' Cancelling the dialog leaves every salvage value unchanged. The entered value is
            ' divided by 100, so 25 becomes 0.25 of the implementation total.
            If getPct.ShowDialog() <> DialogResult.OK Then Return

            'This value is interpreted to be a percentage in scope.
            Dim value As Double = getPct.Percentage / 100

            'Recover the value
            RecoverPercentage(value)
        End Using

    End Sub

    Private Sub btnRecoverNone_Click(sender As Object, e As EventArgs) _
        Handles btnRecoverNone.Click

        'Recover 0% of all implementation effects
        RecoverPercentage(0)
    End Sub

    ''' <summary>
    ''' Recovers the specified percentage of implementation costs over empty equipment at all time periods
    ''' after the item is implemented assuming one that is recovered is only recoverable for the following
    ''' time period.
    ''' </summary>
    Private Sub RecoverPercentage(pct As Double)
        'Get the constraint's effects
        Dim con As ModelConstraint = GetSelectedConstraint()

        'Is this constraint part of this technology's effects?
        If con Is Nothing OrElse Not mySuboption.EffectsConstraint(con) Then Return

        Dim cumulativeEffects As TechnologySuboption.EffectMatrix(Of Constraint, Double) = _
            mySuboption.ConstraintEffects(con)
        Dim tech As ModelTechnologySuboption = Me.mySuboption
        Dim implementable As Boolean = Me.myOption.MaintainBaselineSuboption IsNot tech

        Dim timeframe As Common.Collections.IReadOnlySortedIndexSet(Of DateTime) = myModel.EnumerateTimeframe()

        'New undo pack: Recovers a refunded % of all IFC costs.  
        Dim undo As IUndoPack = New Common.Undoing.UndoPack(
            "Recover " & pct * 100 & "% of all implementation effects on " &
            con.GetTypeAndIDString() & " by " & mySuboption.GetTypeAndIDString(True) &
            " accrued at each time period.")

        ' Each implementation period implIdx sets salvage only for use periods after it. With
        ' periods t0, t1, t2 and pct 0.5, row t0 gets half its total at t1 and t2, row t1 gets
        ' half its total at t2, and row t2 gets nothing because no later period exists.
        For implIdx As Integer = 0 To timeframe.Count - 1
            Dim totalImpl As Double = 0

            'Get the total implementation cost for all implementations 0 through i
            'ASSUMPTION: All implementation costs have zero salvage value.  We only need
            'to refund the current period's implementation effect, which is hidden by the user
            'whether or not the implementation cost is recoverable.
            For i As Integer = 0 To implIdx
                ' This sums ImplementationEffect(timeframe(implIdx), timeframe(i)) for i from 0
                ' through implIdx. For implIdx = 1 that is the effect at t0 plus the effect at t1,
                ' so later use periods never add to the total.
                totalImpl += cumulativeEffects.ImplementationEffect(timeframe(implIdx), timeframe(i))
            Next i

            'For periods starting with the next time frame, revise the effects of the salvage value
            For useIdx As Integer = (implIdx + 1) To timeframe.Count - 1
                ' Every write goes into the same undo pack, so one undo reverts the whole
                ' recovery. A pct of 0 writes zeros into every cell after implementation rather
                ' than skipping them.
                mySuboption.ConstraintSalvageValueModifier(con, timeframe(implIdx), timeframe(useIdx), undo) _
                    = totalImpl * pct
            Next
        Next
    End Sub

#End Region

#Region "C1 Grid Utility Methods"

    ''' <summary>
    ''' Sets the sustainment constraint effect in the current suboption.
    ''' </summary>
    ''' <param name="con">Constraint to modify.</param>
    ''' <param name="implDt">Implementation date.</param>
    ''' <param name="atDt">Date in the use range.</param>
    ''' <param name="undos">Undo stack to modify.</param>
    ''' <param name="value">Dollar value for the constraint's sustainment cost measure.</param>
    Private Sub SetConSustEffect(ByVal con As Constraint, ByVal implDt As DateTime, ByVal atDt As DateTime, _
            ByVal undos As IUndoPack, ByVal value As Double)

        mySuboption.ConstraintSustainmentValueModifier(con, implDt, atDt, undos) = value
    End Sub

    ''' <summary>
    ''' Sets the acquisition constraint effect in the current suboption.
    ''' </summary>
    ''' <param name="con">Constraint to modify.</param>
    ''' <param name="implDt">Implementation date.</param>
    ''' <param name="atDt">Date in the use range.</param>
    ''' <param name="undos">Undo stack to modify.</param>
    ''' <param name="value">Dollar value for the constraint's acquisition cost measure.</param>
    Private Sub SetConImplEffect(ByVal con As Constraint, ByVal implDt As DateTime, ByVal atDt As DateTime, _
            ByVal undos As IUndoPack, ByVal value As Double)

        mySuboption.ConstraintImplementationValueModifier(con, implDt, atDt, undos) = value
    End Sub

    ''' <summary>
    ''' Sets the salvage constraint effect in the current suboption.
    ''' </summary>
    ''' <param name="con">Constraint to modify.</param>
    ''' <param name="implDt">Implementation date.</param>
    ''' <param name="atDt">Date in the use range.</param>
    ''' <param name="undos">Undo stack to modify.</param>
    ''' <param name="value">Dollar value for the measure value.</param>
    Private Sub SetConSalvEffect(ByVal con As Constraint, ByVal implDt As DateTime, ByVal atDt As DateTime, _
            ByVal undos As IUndoPack, ByVal value As Double)

        mySuboption.ConstraintSalvageValueModifier(con, implDt, atDt, undos) = value
    End Sub

    ''' <summary>
    ''' Fills the measure ranges to the right of the selected range in the first selected
    ''' constraint with the same measure value.
    ''' </summary>
    ''' <param name="fromGrid">Grid to copy from.</param>
    ''' <param name="effType">Effect to fill in (displays "salvage").</param>
    ''' <param name="usableFunc">Function that returns true if the effect in the first cell
    ''' is OK to fill in and false otherwise.</param>
    ''' <param name="effSub">Method that actually alters the model.</param>
    ''' <param name="undos">Undo pack to use, or 'Nothing'/default for a new one.</param>
    Private Sub FillConEffRight(ByVal fromGrid As C1FlexGrid, ByVal effType As String, _
        ByVal usableFunc As Func(Of Integer, Integer, Boolean), _
        ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double), _
        Optional ByVal undos As IUndoPack = Nothing)

        ' A cell struck with the right mouse button takes precedence over the grid's current cell.
        Dim r As Integer = fromGrid.Row
        Dim c As Integer = fromGrid.Col

        If _strikeCell IsNot Nothing Then
            r = _strikeCell.First
            c = _strikeCell.Second
        End If

        'If the action took place on a fixed cell, exit
        If r < fromGrid.Rows.Fixed OrElse c < fromGrid.Cols.Fixed Then Return

        'If we have more than one cell selected, exit
        Dim selection As CellRange = fromGrid.Selection

        ' Only a single-cell selection is filled. Any range selection makes the fill do nothing.
        If selection.r2 <> selection.r1 OrElse selection.c2 <> selection.c1 Then Return

        'Get the current constraint and determine what the user right-clicked on
        Dim con As ModelConstraint = Me.GetSelectedConstraint

        'Make sure a constraint is selected and the tech sub includes effects from that constraint
        If con Is Nothing OrElse Me.mySuboption.ConstraintEffects(con) Is Nothing Then Return

        Dim implDate As DateTime = Me.GetImplDate(fromGrid, r)
        Dim useDate As DateTime = Me.GetUseDate(fromGrid, c)
        ' The source value is read from the grid cell, so it must hold a boxed Double. DirectCast
        ' does no conversion.
        Dim val As Double = DirectCast(fromGrid(r, c), Double)
        Dim timeframe As Common.Collections.IReadOnlySortedIndexSet(Of DateTime) = Me.mySuboption.EnumerateTimeframe()

        ' A pack passed in, as FillConEffBoth does, is shared, so both halves of a two-way fill
        ' undo together.
        If undos Is Nothing Then _
            undos = New UndoPack("Fill " & effType & " effect value " & val & " from " & _
                implDate.ToShortDateString & ", " & useDate.ToShortDateString & " of " & _
                mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString & " to the right.")

        ' The source cell's use date is found by its index in the suboption's timeframe, and only
        ' later periods are written. The source cell itself is not rewritten.
        Dim sdIdx As Integer = timeframe.IndexOf(useDate)

        For i As Integer = sdIdx + 1 To timeframe.Count - 1
            If usableFunc(r, i + fromGrid.Cols.Fixed) Then effSub(con, implDate, timeframe(i), undos, val)
            c += 1
        Next
    End Sub

    ''' <summary>
    ''' Fills the measure ranges to the left of the selected range in the first selected
    ''' constraint with the same measure value.
    ''' </summary>
    ''' <param name="fromGrid">Grid to copy from.</param>
    ''' <param name="effType">Effect to fill in (displays "salvage").</param>
    ''' <param name="usableFunc">Function that returns true if the effect in the first cell
    ''' is OK to fill in and false otherwise.</param>
    ''' <param name="effSub">Method that actually alters the model.</param>
    ''' <param name="undos">Undo pack to use, or 'Nothing'/default for a new one.</param>
    Private Sub FillConEffLeft(ByVal fromGrid As C1FlexGrid, ByVal effType As String, _
        ByVal usableFunc As Func(Of Integer, Integer, Boolean), _
        ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double), _
        Optional ByVal undos As IUndoPack = Nothing)

        Dim r As Integer = fromGrid.Row
        Dim c As Integer = fromGrid.Col

        If _strikeCell IsNot Nothing Then
            r = _strikeCell.First
            c = _strikeCell.Second
        End If

        'If the action took place on a fixed cell, exit
        If r < fromGrid.Rows.Fixed OrElse c < fromGrid.Cols.Fixed Then Return

        'If we have more than one cell selected, exit
        Dim selection As CellRange = fromGrid.Selection

        If selection.r2 <> selection.r1 OrElse selection.c2 <> selection.c1 Then Return

        'Get the current constraint and determine what the user right-clicked on
        Dim con As ModelConstraint = Me.GetSelectedConstraint

        'Make sure a constraint is selected and the tech sub includes effects from that constraint
        If con Is Nothing OrElse Me.mySuboption.ConstraintEffects(con) Is Nothing Then Return

        Dim implDate As DateTime = Me.GetImplDate(fromGrid, r)
        Dim useDate As DateTime = Me.GetUseDate(fromGrid, c)
        Dim val As Double = DirectCast(fromGrid(r, c), Double)
        Dim timeframe As Common.Collections.IReadOnlySortedIndexSet(Of DateTime) = Me.mySuboption.EnumerateTimeframe()

        If undos Is Nothing Then _
            undos = New UndoPack("Fill " & effType & " effect value " & val & " from " & _
                implDate.ToShortDateString & ", " & useDate.ToShortDateString & " of " & _
                mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString & " to the left.")

        ' Only periods before the source are written, walking from nearest to earliest.
        Dim sdIdx As Integer = timeframe.IndexOf(useDate)

        For i As Integer = sdIdx - 1 To 0 Step -1
            ' Grid column i + Cols.Fixed is the column of period i. With one fixed column, period
            ' 3 is column 4.
            If usableFunc(r, i + fromGrid.Cols.Fixed) Then effSub(con, implDate, timeframe(i), undos, val)
        Next
    End Sub

    ''' <summary>
    ''' Fills the measure ranges to the both side of the selected range in the first selected
    ''' constraint with the same measure value.
    ''' </summary>
    ''' <param name="fromGrid">Grid to copy from.</param>
    ''' <param name="effType">Effect to fill in (displays "salvage").</param>
    ''' <param name="usableFunc">Function that returns true if the effect in the first cell
    ''' is OK to fill in and false otherwise.</param>
    ''' <param name="effSub">Method that actually alters the model.</param>
    ''' <param name="undos">Undo pack to use, or 'Nothing'/default for a new one.</param>
    Private Sub FillConEffBoth(ByVal fromGrid As C1FlexGrid, ByVal effType As String, _
        ByVal usableFunc As Func(Of Integer, Integer, Boolean), _
        ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double), _
        Optional ByVal undos As IUndoPack = Nothing)

        'Get the current constraint and determine what the user right-clicked on
        Dim con As ModelConstraint = Me.GetSelectedConstraint

        'Make sure a constraint is selected and the tech sub includes effects from that constraint
        If con Is Nothing OrElse Me.mySuboption.ConstraintEffects(con) Is Nothing Then Return

        ' This reads the grid's current cell, not _strikeCell. The left and right fills it calls
        ' do prefer _strikeCell.
        Dim implDate As DateTime = Me.GetImplDate(fromGrid, fromGrid.Row)
        Dim useDate As DateTime = Me.GetUseDate(fromGrid, fromGrid.Col)
        Dim val As Double = DirectCast(fromGrid(fromGrid.Row, fromGrid.Col), Double)

        If undos Is Nothing Then _
            undos = New UndoPack("Fill " & effType & " effect value " & val & " from " & _
                implDate.ToShortDateString & ", " & useDate.ToShortDateString & " of " & _
                mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString & " in both directions.")

        'Put effects to left
        FillConEffLeft(fromGrid, effType, usableFunc, effSub, undos)

        'Put effects to right
        FillConEffRight(fromGrid, effType, usableFunc, effSub, undos)
    End Sub

    ''' <summary>
    ''' Fills the measure ranges in each period from the specified starting column
    ''' downward diagonally in the specified grid starting with the selected cell (if 
    ''' not fixed) or the current cell.
    ''' </summary>
    ''' <param name="fromGrid">Grid to copy from.</param>
    ''' <param name="effType">Effect to fill in (displays "salvage").</param>
    ''' <param name="usableFunc">Function that returns true if the effect in the first cell
    ''' is OK to fill in and false otherwise.</param>
    ''' <param name="effSub">Method that actually alters the model.</param>
    ''' <param name="undos">Undo pack to use, or 'Nothing'/default for a new one.</param>
    Private Sub FillConEffDownOffset(ByVal fromGrid As C1FlexGrid, ByVal effType As String, _
        ByVal usableFunc As Func(Of Integer, Integer, Boolean), _
        ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double), _
        Optional ByVal undos As IUndoPack = Nothing)
        'If the use date is blank, fill in the effects for this row; otherwise, fill in the effects 
        'for this cell and all of the cells below this time frame.
        Dim c As Integer = fromGrid.Col

        If _strikeCell IsNot Nothing Then
            c = _strikeCell.Second
        End If

        ' When GetUseDate yields DateTime.MinValue for the column, the whole row is filled
        ' diagonally. Otherwise only from the selected cell.
        If Me.GetUseDate(fromGrid, c) = DateTime.MinValue Then
            FillConEffRowDownOffset(fromGrid, effType, usableFunc, effSub, undos)
        Else
            FillConEffSelectionDownOffset(fromGrid, effType, usableFunc, effSub, undos)
        End If
    End Sub

    ''' <summary>
    ''' Fills the measure ranges from the specified starting column and row outward diagonally in
    ''' the specified grid starting with the selected cell (if not fixed) or the current cell.
    ''' </summary>
    ''' <param name="fromGrid">Grid to copy from.</param>
    ''' <param name="effType">Effect to fill in (displays "salvage").</param>
    ''' <param name="usableFunc">Function that returns true if the effect in the first cell
    ''' is OK to fill in and false otherwise.</param>
    ''' <param name="effSub">Method that actually alters the model.</param>
    ''' <param name="undos">Undo pack to use, or 'Nothing'/default for a new one.</param>
    Private Sub FillConEffRowDownOffset(ByVal fromGrid As C1FlexGrid, ByVal effType As String, _
        ByVal usableFunc As Func(Of Integer, Integer, Boolean), _
        ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double), _
        Optional ByVal undos As IUndoPack = Nothing)
        'Get the current constraint and determine what the user right-clicked on
        Dim con As ModelConstraint = Me.GetSelectedConstraint()

        'Make sure a constraint is selected and the tech sub includes effects from that constraint
        If con Is Nothing OrElse Me.mySuboption.ConstraintEffects(con) Is Nothing Then Return

        Dim timeframe As Common.Collections.IReadOnlySortedIndexSet(Of DateTime) = Me.myModel.EnumerateTimeframe()

        ' The struck row takes precedence over the current row, the same way the other fills
        ' choose their row.
        Dim r As Integer = fromGrid.Row

        If _strikeCell IsNot Nothing Then
            r = _strikeCell.First
        End If

        Dim implDt As DateTime = Me.GetImplDate(fromGrid, r)

        'Set up the undo pack if need be.
        If undos Is Nothing Then _
            undos = New UndoPack("Fill all " & effType & " effects from " & implDt.ToShortDateString & " of " & _
                mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString & " down diagonally.")

        Dim timeCount As Integer = timeframe.Count
        ' This is the index of the row's implementation date in the model timeframe. The diagonal
        ' walk treats it as the source row's timeframe index.
        Dim rInc As Integer = timeframe.IndexOf(implDt)
        Dim fixedRows As Integer = fromGrid.Rows.Fixed
        Dim fixedCols As Integer = fromGrid.Cols.Fixed

        ' Each column j of the implementation row is a source, and its value is copied down the
        ' diagonal. Row and use period both advance by one per step, so the lag between
        ' implementation and use stays the same as the source cell's.
        For j As Integer = 0 To timeCount - 1
            Dim i As Integer = rInc
            Dim k As Integer = j 'use this as the column increment

            ' Grid row i + fixedRows and column j + fixedCols map to timeframe indexes i and j.
            ' With one fixed row and one fixed column, period 2 is grid cell (3, 3).
            If usableFunc(i + fixedRows, j + fixedCols) Then
                Dim val As Double = DirectCast(fromGrid(i + fixedRows, j + fixedCols), Double)

                i += 1
                k += 1

                ' The walk stops as soon as either index reaches timeCount. With four periods,
                ' rInc = 1 and j = 0, it writes (2,1) and (3,2). Sources in the last column write
                ' nothing.
                While k < timeCount AndAlso i < timeCount
                    If usableFunc(i + fixedRows, k + fixedCols) Then
                        effSub(con, timeframe(i), timeframe(k), undos, val)
                    End If

                    i += 1
                    k += 1
                End While
            End If
        Next
    End Sub

#End Region

#End Region

#End Region

End Class
