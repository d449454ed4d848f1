' Turns mouse input on a parallel-coordinate chart into line selections, and keeps the axis
' controls, value grids and line colours in step with the Axes and Lines collections. A
' left-button drag draws a reversible dashed frame in screen coordinates from OnMouseMove. On
' release, OnMouseUp first checks for a click on an axis header label, then either selects the
' lines crossing the sweep box or toggles the lines near a single point, and raises
' SelectionChanged once. Inserting or removing an axis keeps _axisConts, the colour-axis drop-down
' items and the grid columns aligned by position with Axes, so every index-based lookup here
' depends on that order. Grid writes detach their CellValueChanged handlers so that programmatic
' updates do not run the edit handlers.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports MultiObjectiveVisualization.PlotData

Partial Public Class ParallelCoordinateControl
    Inherits UserControl

#Region "protected Methods"
    ''' <summary>
    ''' Handles mouse move events for the user control. If the Left button is
    ''' depressed and the control is in the middle of a selection sweep, then
    ''' the sweep-box is updated.
    ''' </summary>
    ''' <param name="e">The MouseEventArgs for the user-event.</param>
    ''' <remarks>When raised by the base class, the <i>e.Location</i> 
    ''' property of <i>e</i> is in client (Not AutoScroll-offset-adjusted)
    ''' coordinates. The owning (containing) form must notify the user control 
    ''' if the container form is scrolled via the scrollbars and if this
    ''' processing takes place outside of the base.OnMouseMove handler. Events
    ''' coming from the ParallelCoordinateControl.MouseMove event handler in response
    ''' to the base.OnMouseMove(e As MouseEventArgs) call are automatically 
    ''' adjusted for AutoScroll off-set values.</remarks>
    ''' <seealso cref="AutoScrollPosition"/>
    ''' <seealso cref="AutoScrollOffset"/>
    ''' <seealso cref="OnMouseUp"/>
    Protected Sub ExecuteMouseMove(ByVal e As MouseEventArgs)
        ' Acts only during a left-button drag; both drag points are kept in screen coordinates
        ' because DrawReversibleFrame draws in screen space.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _
        _dragSelecting Then  ' being "called" is _atop_ the sweep...
            ' Drawing the previous rectangle again inverts it back, which erases it, so each move
            ' leaves exactly one dashed frame on screen.
            ControlPaint.DrawReversibleFrame(GetNormalizedRectangle(_dragSelInitPt, _dragSelCurrPt), BackColor, FrameStyle.Dashed)
            _dragSelCurrPt = Me.PointToScreen(e.Location)
            ControlPaint.DrawReversibleFrame(GetNormalizedRectangle(_dragSelInitPt, _dragSelCurrPt), BackColor, FrameStyle.Dashed)
        End If
    End Sub

    ''' <summary>
    ''' Handles mouse up events for the user control. If the Left button is
    ''' up and a selection sweep has been completed, then all not-selected lines 
    ''' which are included within the sweep-box are selected and those selected are 
    ''' included are de-selected. If neither is the case, then the mouse-point
    ''' is tested for proximity to the nearest line and that line, if close enough,
    ''' selected or de-selected (otherwise, the mouse is clicked on nothing).
    ''' </summary>
    ''' <param name="e">The MouseEventArgs for the user-event.</param>
    ''' <remarks>When raised by the base class, the <i>e.Location</i> 
    ''' property of <i>e</i> is in client (Not AutoScroll-offset-adjusted)
    ''' coordinates. The owning (containing) form must notify the user control 
    ''' if the container form is scrolled via the scrollbars and if this
    ''' processing takes place outside of the base.OnMouseUp handler. Events
    ''' coming from the ParallelCoordinateControl.MouseUp event handler in response
    ''' to the base.OnMouseUp(e As MouseEventArgs) call are automatically 
    ''' adjusted for AutoScroll off-set values.</remarks>
    ''' <seealso cref="AutoScrollPosition"/>
    ''' <seealso cref="AutoScrollOffset"/>
    ''' <seealso cref="OnMouseMove"/>
    Protected Sub ExecuteMouseUp(ByVal e As MouseEventArgs)
        ' Only left-button releases are handled, and with no axes there is nothing to hit-test or
        ' select.
        If e.Button <> Windows.Forms.MouseButtons.Left OrElse _
        Axes.Count = 0 Then Exit Sub

        Dim selChanged As Boolean

        ' A click on an axis header label takes priority: the axis index is raised through
        ' AxisHeaderClicked and the selection is left untouched.
        Dim phaseIdx As Integer = DoHeaderClickCheck(e)
        If phaseIdx >= 0 Then
            Dim axEvt As New AxisEventArgs(phaseIdx)
            RaiseEvent AxisHeaderClicked(Me, axEvt)
            Return
        End If

        If VisibleLines.Count = 0 Then Exit Sub

        selChanged = False
        ' Without Ctrl the existing selection is dropped first, and selChanged records whether
        ' anything had been selected, so clearing alone still counts as a change; with Ctrl the
        ' new hits are added to the existing selection.
        If (ModifierKeys And Keys.Control) = 0 Then
            selChanged = SelectedLines.Count > 0
            OnClearSelection(False)
        End If

        ' Ends the sweep and takes the release point in screen coordinates so that it can be
        ' compared with _dragSelInitPt.
        _dragSelecting = False
        _dragSelCurrPt = Me.PointToScreen(e.Location)

        ' Any movement between press and release counts as a sweep, and identical points count as
        ' a click. The frame last drawn by ExecuteMouseMove is inverted once more here to erase it
        ' before selecting.
        If _dragSelCurrPt <> _dragSelInitPt Then ' selections in the sweep-box
            ControlPaint.DrawReversibleFrame(GetNormalizedRectangle(_dragSelCurrPt, _dragSelInitPt), BackColor, FrameStyle.Dashed)
            If _dragSelCurrPt <> _dragSelInitPt Then
                Dim initPt, currPt As Point
                ' The box is converted back to client coordinates before it is hit-tested against
                ' the line segments.
                initPt = Me.PointToClient(_dragSelInitPt)
                currPt = Me.PointToClient(_dragSelCurrPt)

                Dim sweep As Rectangle = GetNormalizedRectangle(currPt, initPt)
                ' Or keeps a change already recorded by the clearing step; the count is only
                ' tested for being above zero.
                selChanged = selChanged Or SelectAllInBox(sweep) > 0
            End If
        Else    ' or "single-point" selection toggling
            selChanged = selChanged Or DoSinglePointSelection(e)
        End If

        ' Both selection paths call their helpers with raiseEvents False, so this is the single
        ' SelectionChanged for the whole gesture, and it fires only while FiringSelectionEvents is
        ' on.
        If selChanged AndAlso FiringSelectionEvents Then
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End If
    End Sub
#End Region

#Region "Overriden base methods"
    ''' <summary>
    ''' The base call runs first, so MouseMove subscribers see the event before the sweep frame is
    ''' redrawn.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ExecuteMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        ExecuteMouseUp(e)
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Maps each line's value on forAxis onto a six-band hue scale, where the range bottom maps to
    ''' 0 and the top maps to 6. With Bottom 0 and Top 60 the ratio is 0.1, so a vertex of 15 gives
    ''' linVal 1.5, which falls in the Red-&gt;Yellow band and produces (255, 191, 0). With
    ''' fullRange, UpperBound and LowerBound replace Top and Bottom.
    ''' </summary>
    Private Sub ApplyRainbowColorScheme(forAxis As Axis, Optional fullRange As Boolean = False)
        If forAxis Is Nothing Then Exit Sub

        ' HoldingLayouts is cleared while colours are assigned and restored in Finally, so an
        ' exception from a line still leaves the flag as it was.
        Dim holdIt As Boolean = Me(PROPS.HoldingLayouts)
        Me(PROPS.HoldingLayouts) = False

        Try
            Dim aTopVal As Double = forAxis.Top
            Dim aBotVal As Double = forAxis.Bottom
            If fullRange Then
                aTopVal = forAxis.UpperBound
                aBotVal = forAxis.LowerBound
            End If
            Dim axIndex As Integer = forAxis.Index

            Dim ratio As Double = 1.0R
            ' When Top equals Bottom the ratio stays 1, so linVal is simply the raw difference
            ' from the bottom value.
            If aTopVal <> aBotVal Then ratio = 6 / (aTopVal - aBotVal)

            For Each ln As Line In Lines ' cycle thru lines and set color
                Dim linVal As Double = (ln.Vertices(axIndex) - aBotVal) * ratio
                ' Select Case tests the bands in order, so each Is <= n case covers the half-open
                ' interval above the previous limit. Values at or below the bottom are red, and
                ' anything above 6 is purple.
                Select Case linVal
                    Case Is <= 0
                        ln.Color = Color.Red
                    Case Is <= 2    ' Red -> Yellow
                        ln.Color = Color.FromArgb(255, CType(((linVal / 2) * 255), Integer), 0)
                    Case Is <= 3    ' Yellow -> Green
                        ln.Color = Color.FromArgb(CType(((3 - linVal) * 255), Integer), 255, 0)
                    Case Is <= 4    ' Green -> Cyan
                        ln.Color = Color.FromArgb(0, CType(((4 - linVal) * 255), Integer), CType(((linVal - 3) * 255), Integer))
                    Case Is <= 5    ' Cyan -> Blue
                        ln.Color = Color.FromArgb(0, 0, CType(((3 - linVal / 2) * 255), Integer))
                    Case Is <= 6    ' Blue -> Violet
                        ln.Color = Color.FromArgb(CType(((linVal - 5) / 2 * 255), Integer), 0, 127)
                    Case Else
                        ln.Color = Color.Purple ' violet
                End Select
            Next
        Finally
            Me(PROPS.HoldingLayouts) = holdIt
        End Try
    End Sub

    ''' <summary>
    ''' Gives every line the same _constColor, with the same HoldingLayouts save-and-restore as the
    ''' other schemes.
    ''' </summary>
    Private Sub ApplyConstColorScheme()
        Dim holdIt As Boolean = Me(PROPS.HoldingLayouts)
        Me(PROPS.HoldingLayouts) = False

        Try
            For Each ln As Line In Lines
                ln.Color = _constColor
            Next
        Finally
            Me(PROPS.HoldingLayouts) = holdIt
        End Try
    End Sub

    ''' <summary>
    ''' Blends linearly from _gradColor2 at the range bottom to _gradColor1 at the top. With Bottom
    ''' 0, Top 10 and a vertex of 2.5, linRatio is 0.25, so colour 1 = red and colour 2 = blue give
    ''' R = 64 and B = 191.
    ''' </summary>
    Private Sub ApplyGradientColorScheme(forAxis As Axis, Optional fullRange As Boolean = False)
        If forAxis Is Nothing Then Exit Sub

        Dim holdIt As Boolean = Me(PROPS.HoldingLayouts)
        Me(PROPS.HoldingLayouts) = False

        Dim aTopVal As Double = forAxis.Top
        Dim aBotVal As Double = forAxis.Bottom
        If fullRange Then
            aTopVal = forAxis.UpperBound
            aBotVal = forAxis.LowerBound
        End If
        Dim axIndex As Integer = forAxis.Index

        ' A zero range is replaced by 1 to avoid dividing by zero; the clamp below then puts every
        ' line at one end of the blend.
        Dim axRange As Double = aTopVal - aBotVal
        If axRange = 0 Then axRange = 1

        Try
            For Each ln As Line In Lines ' cycle thru lines and set color
                ' Values outside the range are clamped to [0, 1], so lines beyond the axis limits
                ' take the end colours rather than overflowing the Byte conversion.
                Dim linRatio As Double = Math.Min(Math.Max((ln.Vertices(axIndex) - aBotVal) / axRange, 0), 1)
                Dim linFrac As Double = 1 - linRatio
                ln.Color = Color.FromArgb( _
                    CType(_gradColor1.R * linRatio + _gradColor2.R * linFrac, Byte), _
                    CType(_gradColor1.G * linRatio + _gradColor2.G * linFrac, Byte), _
                    CType(_gradColor1.B * linRatio + _gradColor2.B * linFrac, Byte))
            Next
        Finally
            Me(PROPS.HoldingLayouts) = holdIt
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the axis whose header label lies under the mouse, or -1. e.X/e.Y are
    ''' relative to this control, and the axis controls sit in nested containers, so the point is
    ''' first moved into the coordinate space of their shared parent.
    ''' </summary>
    Private Function DoHeaderClickCheck(e As MouseEventArgs) As Integer
        Dim x As Integer = e.X
        Dim y As Integer = e.Y

        ' With no axis controls there are no headers to hit.
        Dim aCont As AxisControl = _axisConts.FirstOrDefault  ' FirstOrDefault returns nothing on an empty list
        If aCont Is Nothing Then
            Return -1
        End If

        Dim par As Control = aCont.Parent
        ' Each ancestor's Left/Top is relative to its own parent, so subtracting them one level at
        ' a time, up to Me, converts the point. panAxes.Left already carries the scroll offset set
        ' by RepositionAll.
        While par IsNot Me
            x -= par.Left
            y -= par.Top
            par = par.Parent
        End While

        ' Picks the control whose horizontal span contains x, using a half-open range so that
        ' adjacent controls never both match.
        Dim ac As AxisControl = _axisConts.FirstOrDefault(Function(a As AxisControl) x >= a.Left AndAlso x < a.Right)
        If ac Is Nothing Then Return -1

        ' IsPointInLabel expects coordinates local to the axis control.
        If ac.IsPointInLabel(x - ac.Left, y - ac.Top) Then
            Return ac.Index
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Toggles the lines under a click. The point must lie vertically inside the axes panel
    ''' (shifted by panMain.Top) and horizontally between the first and last axis stems. It then
    ''' walks the axes from left to right, testing either the lines at one axis or the segments
    ''' between two neighbouring axes.
    ''' </summary>
    Private Function DoSinglePointSelection(e As MouseEventArgs) As Boolean
        Dim hPos As Integer = panMain.Top

        ' MUST be "within" the panel in the VERTICAL AXIS-CHECK DIRECTION (Y-values)...
        If e.Y > hPos + panAxes.Bottom OrElse _
            e.Y < hPos + panAxes.Top Then Return False

        ' MUST be "within" the X-values of the first and last axes in the HORIZONTAL DIRECTION...
        Dim loAx As AxisControl = _axisConts.Item(0)
        ' ExecuteMouseUp returns when there are no axes, so Item(0) and the last item exist here.
        Dim hiAx As AxisControl = _axisConts.Item(_axisConts.Count - 1)
        If e.X > ToAxisX(hiAx, hiAx.StemLocationX()) OrElse _
            e.X < ToAxisX(loAx, loAx.StemLocationX()) Then Return False

        Dim selChanged As Boolean = False
        ' Axes are scanned in order, so the first stem at or right of x decides the case: within
        ' one pixel of a stem it tests vertices on that axis; otherwise it tests the segment from
        ' the previous axis to this one.
        For Each aCont As AxisControl In _axisConts
            Dim xLoc As Integer = ToGlobalX(aCont, aCont.StemLocationX())
            If Math.Abs(xLoc - e.X) <= 1 Then ' within one pixel?
                selChanged = selChanged Or SelectLines(aCont, e.Y, False) > 0
                Exit For ' that are ON that axis?
            ElseIf xLoc > e.X Then
                ' Reaching this branch means x lies left of this stem but past the previous one,
                ' so the pair (Index - 1, Index) brackets the click.
                selChanged = selChanged Or SelectLines(_axisConts.Item(aCont.Index - 1), aCont, e.X, e.Y, False) > 0
                Exit For
            End If
        Next

        Return selChanged
    End Function

    ''' <summary>
    ''' Visible lines which are within a sweep-box are selected.
    ''' </summary>
    ''' <param name="box">The bounding box in which lines will be selected.</param>
    ''' <returns>The number of lines selected in the sweep-box.</returns>
    ''' <remarks>Newly selected lines which are not within the sweep-box are not
    ''' considered.</remarks>
    Private Function SelectAllInBox(ByVal box As Rectangle) As Integer
        ' Narrows the box test to the axis pairs whose connecting segments can cross the box.
        ' Suppose there is no scroll, controls are 100 wide from 0, and the stems land at 50, 150
        ' and 250. A box from x = 120 to x = 180 first meets control 1; since 120 < 150, loAx
        ' steps back to 0. Control 1's right edge (200) also exceeds 180, and since 180 > 150,
        ' hiAx becomes 2, so segments 0-1 and 1-2 are tested.
        Dim loAx As Integer = -1
        Dim hiAx As Integer = -1

        ' track & record the indices of the lowest and highest axes that
        ' are visible (either entirely or partially) within the sweep box
        Dim xOffset As Integer = panMain.AutoScrollPosition.X
        ' Control bounds are relative to panAxes, so they are shifted by the scroll x before being
        ' compared with the box.
        For indx As Integer = 0 To _axisConts.Count - 1
            Dim temp As AxisControl = _axisConts.Item(indx) : Dim rect As Rectangle = temp.Bounds
            rect.Offset(New Point(xOffset, 0))
            Dim xPos As Integer = ToGlobalX(temp, temp.StemLocationX())

            ' Until an intersecting control is found, controls left of the box are skipped.
            If loAx = -1 Then
                If box.IntersectsWith(rect) Then
                    loAx = If(box.Left < xPos, _
                                Math.Max(indx - 1, 0), _
                                indx)
                Else
                    Continue For
                End If
            End If

            ' The first control, from loAx onward, whose right edge lies past the box closes the
            ' range; the neighbour is included only if the box reaches past this control's stem.
            If loAx <> -1 AndAlso box.Right < rect.Right Then
                hiAx = If(box.Right > xPos, _
                        Math.Min(indx + 1, _axisConts.Count - 1), _
                        indx)
                Exit For
            End If
        Next
        ' A box running past every control extends the range to the last axis. If no control
        ' intersects, both values stay -1.
        If loAx <> -1 AndAlso hiAx = -1 Then hiAx = _axisConts.Count - 1

        Return SelectAllInBox(box, loAx, hiAx)
    End Function

    ''' <summary>
    ''' Tests every visible line, segment by segment between adjacent axes from loAx to hiAx. Each
    ''' segment runs from one stem at the line's vertex pixel to the next stem. Lines found here are
    ''' only selected, never deselected.
    ''' </summary>
    Private Function SelectAllInBox(ByVal box As Rectangle, ByVal loAx As Integer, ByVal hiAx As Integer) As Integer
        ' Covers both the no-hit case (-1, -1) and a box that touches a single axis, since no
        ' segment lies between equal indices.
        If loAx = hiAx Then Return 0

        Dim tally As Integer = 0
        ' tally counts each segment for which OnSelectLine reports True, so a caller should treat
        ' it only as zero or not zero.
        For Each ln As Line In VisibleLines
            For indx As Integer = loAx To hiAx - 1
                Dim temp As AxisControl = _axisConts.Item(indx)
                Dim rBound As AxisControl = _axisConts.Item(indx + 1)
                Dim xPos As Integer = ToGlobalX(temp, temp.StemLocationX())
                Dim xPos2 As Integer = ToGlobalX(rBound, rBound.StemLocationX())
                Dim yPos As Integer = ToGlobalY(temp, temp.PositionToPixel(ln.Vertices(temp.Index)))
                Dim yPos2 As Integer = ToGlobalY(rBound, rBound.PositionToPixel(ln.Vertices(rBound.Index)))
                Dim pt As New Point(xPos, yPos)
                Dim pt2 As New Point(xPos2, yPos2)
                If LineIntersectsRect(pt, pt2, box) AndAlso OnSelectLine(ln, False) Then
                    tally += 1
                End If
            Next
        Next

        Return tally
    End Function

    ' lines intersect if either end point is inside the rectangle, or if 
    '   either line actually intersects a line of the rectangle
    Private Shared Function LineIntersectsRect(ByVal p1 As Point, ByVal p2 As Point, ByVal r As Rectangle) As Boolean
        ' Rectangle.Contains excludes the Right and Bottom edges, so an endpoint lying exactly on
        ' those edges is caught only by the edge-crossing tests.
        Return r.Contains(p1) OrElse r.Contains(p2) OrElse _
            LineIntersectsLine(p1, p2, New Point(r.X, r.Y), New Point(r.Right, r.Y)) OrElse _
            LineIntersectsLine(p1, p2, New Point(r.Right, r.Y), New Point(r.Right, r.Bottom)) OrElse _
            LineIntersectsLine(p1, p2, New Point(r.Right, r.Bottom), New Point(r.X, r.Bottom)) OrElse _
            LineIntersectsLine(p1, p2, New Point(r.X, r.Bottom), New Point(r.X, r.Y))
    End Function

    ''' <summary>
    ''' Parametric segment intersection. d is the cross product of the two direction vectors, r is
    ''' the position along the first segment and s the position along the second; both must lie in
    ''' [0, 1]. For (0,0)-(10,10) against (0,10)-(10,0), q = -100 and d = -200, giving r = 0.5, and
    ''' the second q = -100 gives s = 0.5, so the segments cross.
    ''' </summary>
    Private Shared Function LineIntersectsLine(ByVal l1p1 As Point, ByVal l1p2 As Point, _
                                               ByVal l2p1 As Point, ByVal l2p2 As Point) As Boolean
        Dim q As Integer = (l1p1.Y - l2p1.Y) * (l2p2.X - l2p1.X) - (l1p1.X - l2p1.X) * (l2p2.Y - l2p1.Y)
        Dim d As Integer = (l1p2.X - l1p1.X) * (l2p2.Y - l2p1.Y) - (l1p2.Y - l1p1.Y) * (l2p2.X - l2p1.X)

        ' d = 0 means parallel or collinear directions, which are reported as no crossing.
        If d = 0 Then
            Return False
        End If

        Dim r As Double = q / d
        q = (l1p1.Y - l2p1.Y) * (l1p2.X - l1p1.X) - (l1p1.X - l2p1.X) * (l1p2.Y - l1p1.Y)
        Dim s As Double = q / d

        Return r >= 0.0F AndAlso r <= 1 AndAlso s >= 0 AndAlso s <= 1.0F
    End Function

    ''' <summary>
    ''' Builds a rectangle with non-negative size whatever the drag direction: (100,80) and (40,20)
    ''' give X 40, Y 20, width 60, height 60.
    ''' </summary>
    Private Function GetNormalizedRectangle(ByVal pt1 As Point, ByVal pt2 As Point) As Rectangle
        Return New Rectangle( _
            Math.Min(pt1.X, pt2.X), Math.Min(pt1.Y, pt2.Y), _
            Math.Abs(pt2.X - pt1.X), Math.Abs(pt2.Y - pt1.Y))
    End Function

    ''' <summary>
    ''' Refreshes the four count labels, but is skipped while HoldingLayouts is set.
    ''' </summary>
    Private Sub ResetStatusLabelContents()
        If Me(PROPS.HoldingLayouts) Then
            Exit Sub    ' wait until we've resumed...
        End If

        ' AutoScrollPosition reads back negative offsets but is set with positive ones, so the
        ' saved point is negated when restoring it after the label updates.
        Dim ap As Point = panMain.AutoScrollPosition
        panMain.SuspendLayout()
        Try
            labAxesData.Text = Axes.Count.ToString
            labTotalData.Text = Lines.Count.ToString
            labVisibleData.Text = VisibleLines.Count.ToString
            labSelectedData.Text = SelectedLines.Count.ToString
        Finally
            panMain.AutoScrollPosition = New Point(-ap.X, -ap.Y)
            panMain.ResumeLayout(False)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the current scheme to its menu item; an unmatched scheme leaves Nothing, which unchecks
    ''' every item.
    ''' </summary>
    Private Sub ResetColorSchemeMenuItemChecks()
        Dim newOne As ToolStripMenuItem = Nothing

        Select Case _currScheme
            Case ColorSchemes.Rainbow
                newOne = tsItemRainbow

            Case ColorSchemes.Constant
                newOne = tsItemConstant

            Case ColorSchemes.Gradient
                newOne = tsItemGradient
        End Select

        ResetColorSchemeMenuItemChecks(newOne)
    End Sub

    ''' <summary>
    ''' Checks only the item identical to current. For Each casts each drop-down entry, so every
    ''' entry must be a ToolStripMenuItem.
    ''' </summary>
    Private Sub ResetColorSchemeMenuItemChecks(ByVal current As ToolStripMenuItem)
        For Each tsi As ToolStripMenuItem In tsbLineColorScheme.DropDownItems
            tsi.Checked = tsi Is current
        Next
    End Sub

    ''' <summary>
    ''' The Primary and Secondary sub-items exist under the Gradient item only while Gradient is the
    ''' current scheme; clearing first means repeated calls never add them twice.
    ''' </summary>
    Private Sub ManageGradientSubitems()
        tsItemGradient.DropDownItems.Clear()

        If _currScheme <> ColorSchemes.Gradient Then
            Return
        End If

        With tsItemGradient.DropDownItems
            .Add(tsItemPrimary)
            .Add(tsItemSecondary)
        End With
    End Sub

    ''' <summary>
    ''' Keeps the MDI parent reference in step when the tracked form is itself reparented.
    ''' </summary>
    Private Sub parent_ParentChanged(ByVal sender As Object, ByVal args As EventArgs) Handles myPrntForm.ParentChanged
        Me.myMDIPrntForm = Me.myPrntForm.MdiParent
    End Sub

    ''' <summary>
    ''' Recursively subscribes the focus handlers on a control and all its descendants.
    ''' RemoveChildControlHandlers mirrors it, so both must walk the same tree.
    ''' </summary>
    Private Sub AddChildControlHandlers(child As Control)
        AddHandler child.Enter, AddressOf anyChild_Enter
        AddHandler child.GotFocus, AddressOf anyChild_GotFocus
        AddHandler child.LostFocus, AddressOf anyChild_LostFocus

        For Each c As Control In child.Controls
            AddChildControlHandlers(c)
        Next
    End Sub

    Private Sub RemoveChildControlHandlers(child As Control)
        RemoveHandler child.Enter, AddressOf anyChild_Enter
        RemoveHandler child.GotFocus, AddressOf anyChild_GotFocus
        RemoveHandler child.LostFocus, AddressOf anyChild_LostFocus

        For Each c As Control In child.Controls
            RemoveChildControlHandlers(c)
        Next
    End Sub

    ''' <summary>
    ''' Runs when this control or the tracked top ancestor is reparented. Inside a form, it tracks
    ''' the form and its MDI parent. Otherwise it tracks the topmost ancestor, whose ParentChanged
    ''' (through the WithEvents field) fires when that chain later lands on a form.
    ''' </summary>
    Private Sub control_ParentChanged(ByVal sender As Object, ByVal args As EventArgs) Handles myPrntControl.ParentChanged, Me.ParentChanged
        Dim theForm As Form = Me.ParentForm
        If theForm Is Nothing Then
            Me.myPrntControl = TopmostParent()
            Me.myPrntForm = Nothing
            Me.myMDIPrntForm = Nothing
        Else
            Me.myPrntControl = Nothing
            Me.myPrntForm = theForm
            Me.myMDIPrntForm = theForm.MdiParent
        End If
    End Sub

    ''' <summary>
    ''' Recurses up the Parent chain; a control without a parent is its own topmost parent.
    ''' </summary>
    Private Function TopmostParent(Optional ofCont As Control = Nothing) As Control
        If ofCont Is Nothing Then ofCont = Me
        If ofCont.Parent Is Nothing Then
            Return ofCont
        Else
            Return TopmostParent(ofCont.Parent)
        End If
    End Function

    ''' <summary>
    ''' Detaches the axis PropertyChanged handlers. Setting the WithEvents parent fields to Nothing
    ''' also drops their Handles subscriptions.
    ''' </summary>
    Private Sub me_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        For Each a As Axis In Axes
            RemoveHandler a.PropertyChanged, AddressOf axis_PropertyChanged
        Next

        myPrntForm = Nothing
        myMDIPrntForm = Nothing
        myPrntControl = Nothing
    End Sub

    ''' <summary>
    ''' The upper grid shows UpperBound in row 0 and Top in row 1; the lower grid shows Bottom in
    ''' row 0 and LowerBound in row 1. The Axis indexer supplies the cell text for a value.
    ''' </summary>
    Private Sub ResetAllGridValues()
        ResetLowerGridValues()
        ResetUpperGridValues()
    End Sub

    Private Sub ResetLowerGridValues()
        For i As Integer = 0 To Axes.Count - 1
            ResetLowerGridValue(0, i)
            ResetLowerGridValue(1, i)
        Next
    End Sub

    Private Sub ResetLowerGridValues(col As Integer)
        ResetLowerGridValue(0, col)
        ResetLowerGridValue(1, col)
    End Sub

    ''' <summary>
    ''' Only rows 0 and 1 are written; any other row value is ignored.
    ''' </summary>
    Private Sub ResetLowerGridValue(row As Integer, col As Integer)
        Dim aEnd As Axis = Axes(col)
        If row = 1 Then
            SetLowerGridValue(row, col, aEnd(aEnd.LowerBound))
        ElseIf row = 0 Then
            SetLowerGridValue(row, col, aEnd(aEnd.Bottom))
        End If
    End Sub

    ''' <summary>
    ''' The Axes(col) lookup fails on an invalid column before the grid is touched.
    ''' </summary>
    Private Sub SetLowerGridValue(row As Integer, col As Integer, val As String)
        Dim axEnd As Axis = Axes(col) ' to validate the axis here...

        For i As Integer = 0 To 1
            RemoveHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        Next
        Try
            ' The handler is detached so this programmatic write does not run
            ' gridLower_CellValueChanged, and Finally re-attaches it even if the write throws.
            gridLower.Item(col, row).Value = val
        Finally
            AddHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        End Try
    End Sub

    Private Sub ResetUpperGridValues()
        For i As Integer = 0 To Axes.Count - 1
            ResetUpperGridValue(0, i)
            ResetUpperGridValue(1, i)
        Next
    End Sub

    Private Sub ResetUpperGridValues(col As Integer)
        ResetUpperGridValue(0, col)
        ResetUpperGridValue(1, col)
    End Sub

    ''' <summary>
    ''' Same row mapping as the lower grid but inverted: the outer bound is on top here.
    ''' </summary>
    Private Sub ResetUpperGridValue(row As Integer, col As Integer)
        Dim aEnd As Axis = Axes(col)
        If row = 0 Then
            SetUpperGridValue(row, col, aEnd(aEnd.UpperBound))
        ElseIf row = 1 Then
            SetUpperGridValue(row, col, aEnd(aEnd.Top))
        End If
    End Sub

    ''' <summary>
    ''' Same detach-write-reattach pattern as SetLowerGridValue, applied to the upper grid.
    ''' </summary>
    Private Sub SetUpperGridValue(row As Integer, col As Integer, val As String)
        Dim axEnd As Axis = Axes(col) ' to validate the axis here...

        ' to avoid (annoying) fake event recursion...
        For i As Integer = 0 To 1
            RemoveHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
        Next
        Try
            gridUpper.Item(col, row).Value = val
        Finally
            AddHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites every grid cell from the axes, but only when _bools(6) is set.
    ''' </summary>
    Private Sub ReloadGrids()
        If Not _bools(6) Then
            Exit Sub
        End If

        For i As Integer = 0 To 1
            RemoveHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
            RemoveHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        Next
        Try
            ResetAllGridValues()
        Finally
            ' Each nested Set call re-attaches its own handler, so removing before adding leaves
            ' exactly one subscription per grid rather than two.
            RemoveHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
            RemoveHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
            AddHandler gridUpper.CellValueChanged, AddressOf gridUpper_CellValueChanged
            AddHandler gridLower.CellValueChanged, AddressOf gridLower_CellValueChanged
        End Try
    End Sub

    ' Inserts necessary graphics items for data at end axis.
    Private Sub InsertAxisGraphics(index As Integer, Optional reposition As Boolean = True)
        ' Index must already be valid in Axes. The order matters: the axis control is created
        ' first because InsertGridColumns reads _axisConts(index).Width. reposition lets batch
        ' callers lay out once at the end.
        If Not _bools(6) Then
            Exit Sub
        End If

        Dim axType As Axis = Axes(index)
        InsertAxisControl(index)
        InsertColorableAxis(index)
        InsertGridColumns(index)
        InsertCachedAxisXLoc(axType)
        If reposition Then RepositionAll()
    End Sub

    ' Removes necessary graphics for data at end axis.
    Private Sub RemoveAxisGraphics(index As Integer, Optional reposition As Boolean = True)
        ' Axes(index) is read first, so this must be called while the axis is still in Axes.
        If Not _bools(6) Then
            Exit Sub
        End If

        Dim axType As Axis = Axes(index)
        RemoveAxisControl(index)
        RemoveColorableAxis(index)
        RemoveGridColumns(index)
        RemoveCachedAxisXLoc(axType)
        If reposition Then RepositionAll()
    End Sub

    ''' <summary>
    ''' Renumbers from startIndex so that each Index again equals the item's position; vertex
    ''' lookups and _axisConts access elsewhere in this code rely on that match.
    ''' </summary>
    Private Sub ResetAxisIndices(Optional startIndex As Integer = 0)
        For i As Integer = startIndex To Axes.Count - 1
            Axes(i).Index = i
        Next
    End Sub

    Private Sub ResetLineIndices(Optional startIndex As Integer = 0)
        For i As Integer = startIndex To Lines.Count - 1
            Lines(i).Index = i
        Next
    End Sub

    ''' <summary>
    ''' Places the new control at the right edge of the previous one (or at 0) and shifts later
    ''' controls right by its width. With two controls of width W at 0 and W, inserting at 1 puts
    ''' the new one at W, moves the old second to 2W, and widens panAxes to 3W.
    ''' </summary>
    Private Sub InsertAxisControl(index As Integer)
        Dim aEnd As Axis = Axes(index)
        Dim axCont As New AxisControl(aEnd)
        With axCont
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
            .ButtonForeColor = _axisBtnForeColor
            .Height = panAxes.ClientSize.Height
            .LabelForeColor = _axisLabForeColor
            .Left = If(index > 0, _axisConts(index - 1).Right, 0)
            .Top = 0
            .Width = DEFAULT_AXIS_WIDTH
        End With

        For i As Integer = index To _axisConts.Count - 1
            _axisConts.Item(i).Left += axCont.Width
        Next

        _axisConts.Insert(index, axCont)
        panAxes.Controls.Add(axCont)
        panAxes.Width = _axisConts(_axisConts.Count - 1).Right
        ResetStatusLabelContents()

        ' add the axis container control's Enter/GotFocus/LostFocus event handler
        AddChildControlHandlers(axCont)
    End Sub

    ''' <summary>
    ''' Inserts a column at index in each grid, or reformats the existing one when the grid already
    ''' has as many columns as there are axes, then fills that column's two rows. Column 0 is made
    ''' one pixel narrower than its axis control. _bools(9) is cleared while this runs and set again
    ''' at the end.
    ''' </summary>
    Private Sub InsertGridColumns(index As Integer)
        Dim offset As Integer = If(index = 0, 1, 0)
        _bools(9) = False

        ' local variables used as marker flags
        Dim lowFirst As Boolean = (gridLower.Columns.Count = 0)
        Dim upFirst As Boolean = (gridUpper.Columns.Count = 0)

        ' extend the upper grid one column...
        If gridUpper.Columns.Count < Axes.Count Then
            ' add a new column
            Dim colU As New DataGridViewTextBoxColumn
            ' The width comes from _axisConts, so InsertAxisControl must have run for this index.
            colU.Width = _axisConts(index).Width - offset
            colU.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridUpper.Columns.Insert(index, colU)

            ' if the first time, then set a couple of values
            If upFirst Then
                gridUpper.RowCount = 2
            End If
        Else
            ' reformat a column
            Dim colU As DataGridViewColumn = gridUpper.Columns(index)
            colU.Width = _axisConts(index).Width - offset
            colU.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        ' extend the lower grid one column...
        If gridLower.Columns.Count < Axes.Count Then
            ' add a new column
            Dim colL As New DataGridViewTextBoxColumn
            colL.Width = _axisConts(index).Width - offset
            colL.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridLower.Columns.Insert(index, colL)

            ' if the first time, then set a couple of values
            If lowFirst Then
                gridLower.RowCount = 2
            End If
        Else
            ' reformat a column
            Dim colL As DataGridViewColumn = gridLower.Columns(index)
            colL.Width = _axisConts(index).Width - offset
            colL.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        ' Both grids are forced to exactly two rows before the column's cells are written.
        gridUpper.RowCount = 2
        gridLower.RowCount = 2
        ResetLowerGridValues(index)
        ResetUpperGridValues(index)
        _bools(9) = True
    End Sub

    ''' <summary>
    ''' Only Caption changes matter. Removing and reinserting the same axis at its Index makes the
    ''' drop-down show its new text, which relies on the item positions matching the axis indices.
    ''' </summary>
    Private Sub axis_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        If Not _bools(6) OrElse _
            e.PropertyName <> "Caption" Then Exit Sub

        Dim myIndex As Integer = DirectCast(sender, Axis).Index
        tscbColorAxis.Items.RemoveAt(myIndex)
        tscbColorAxis.Items.Insert(myIndex, sender)
        AdjustColorAxisDropDownWidth()
    End Sub

    ''' <summary>
    ''' The validation handlers are detached while columns are removed, and Finally restores them.
    ''' </summary>
    Private Sub RemoveGridColumns(index As Integer)
        RemoveHandler gridLower.CellValidating, AddressOf gridLower_CellValidating
        RemoveHandler gridUpper.CellValidating, AddressOf gridUpper_CellValidating

        Try
            gridUpper.Columns.RemoveAt(index)
            gridLower.Columns.RemoveAt(index)
        Finally
            AddHandler gridLower.CellValidating, AddressOf gridLower_CellValidating
            AddHandler gridUpper.CellValidating, AddressOf gridUpper_CellValidating
        End Try
    End Sub

    ''' <summary>
    ''' Items are inserted at the axis position so that combo index equals axis index.
    ''' </summary>
    Private Sub InsertColorableAxis(index As Integer)
        tscbColorAxis.Items.Insert(index, Axes(index))
        AdjustColorAxisDropDownWidth()
    End Sub

    Private Sub RemoveColorableAxis(index As Integer)
        ' Skipped once the control is disposed or the item list is gone.
        If Me.IsDisposed OrElse tscbColorAxis.Items Is Nothing Then
            Exit Sub
        End If

        tscbColorAxis.Items.RemoveAt(index)
        AdjustColorAxisDropDownWidth()
    End Sub

    ''' <summary>
    ''' Stacks the layout. panMain fills the client height minus any visible toolbar and status
    ''' strip, and sits below the toolbar. Inside panMain, the upper grid, the axes panel and the
    ''' lower grid are laid from the top, each shifted left by the non-positive scroll x. The axes
    ''' panel takes whatever height the visible grids leave.
    ''' </summary>
    Private Sub RepositionAll()
        Dim hold As Boolean = Me(PROPS.HoldingLayouts)
        Me(PROPS.HoldingLayouts) = False

        Try
            Dim ap As Point = panMain.AutoScrollPosition : Dim ro As Integer
            Dim dh As Integer = Me.ClientRectangle.Height
            If ShowMenu Then dh -= tsMain.Height
            If ShowStatusStrip Then dh -= stripStatus.Height
            If dh <> panMain.Height Then panMain.Height = dh
            ro = If(ShowMenu, tsMain.Bottom, 0)
            If ro <> panMain.Top Then panMain.Top = ro

            ' Adding back the scroll x, which is zero or negative, turns the panel's right edge
            ' into its full unscrolled width, and that width is applied to both grids.
            Dim dw As Integer = panAxes.Right - ap.X

            Dim mcr As Rectangle = panMain.ClientRectangle
            Dim ih As Integer = mcr.Top
            Dim gh As Integer = 0
            If gridUpper.Visible Then gh += gridUpper.Height
            If gridLower.Visible Then gh += gridLower.Height
            If gridUpper.Visible Then
                gridUpper.Top = ih : gridUpper.Left = mcr.Left + ap.X : gridUpper.Width = dw
                ih = gridUpper.Bottom
            End If

            panAxes.Top = ih : panAxes.Left = mcr.Left + ap.X : panAxes.Width = dw
            panAxes.Height = mcr.Height - gh
            ih = panAxes.Bottom

            If gridLower.Visible Then
                gridLower.Top = ih : gridLower.Left = mcr.Left + ap.X : gridLower.Width = dw
                ih = gridLower.Bottom
            End If

        Finally
            Me(PROPS.HoldingLayouts) = hold
        End Try
    End Sub

    ''' <summary>
    ''' Detaches the focus handlers before disposing, then shifts later controls left by the removed
    ''' width. With no controls left, panAxes shrinks to width 0.
    ''' </summary>
    Private Sub RemoveAxisControl(index As Integer)
        Dim offset As Integer = _axisConts(index).Width
        Dim axCont As AxisControl = _axisConts(index)
        RemoveChildControlHandlers(axCont)

        panAxes.Controls.Remove(axCont)
        _axisConts.RemoveAt(index)
        axCont.Dispose()

        For i As Integer = index To _axisConts.Count - 1
            _axisConts.Item(i).Left -= offset
        Next
        panAxes.Width = If(_axisConts.Count > 0, _axisConts(_axisConts.Count - 1).Right, 0)
        ResetStatusLabelContents()
    End Sub

    ''' <summary>
    ''' Toggles each visible line whose vertex on this axis lies within one pixel of y. The result
    ''' counts the changes that OnSelectLine or OnDeselectLine reported, and this overload raises no
    ''' SelectionChanged of its own.
    ''' </summary>
    Private Function SelectLines(ByVal onAxis As AxisControl, ByVal y As Integer, Optional ByVal raiseEvents As Boolean = True) As Integer
        Dim tally As Integer = 0
        Dim axis As Integer = onAxis.Index
        For Each ln As Line In VisibleLines
            If Math.Abs(ToGlobalY(onAxis, onAxis.PositionToPixel(ln.Vertices(axis))) - y) <= 1 Then
                If SelectedLines.Contains(ln) Then
                    If OnDeselectLine(ln, raiseEvents) Then
                        tally += 1
                    End If
                Else
                    If OnSelectLine(ln, raiseEvents) Then
                        tally += 1
                    End If
                End If
            End If
        Next

        Return tally
    End Function

    Private Function SelectLines(ByVal lAxis As AxisControl, _
                                 ByVal rAxis As AxisControl, _
                                 ByVal x As Integer, ByVal y As Integer, _
                                 Optional ByVal raiseEvents As Boolean = True) As Integer
        Dim lAxX As Integer = ToGlobalX(lAxis, lAxis.StemLocationX())
        Dim rAxX As Integer = ToGlobalX(rAxis, rAxis.StemLocationX())

        Dim tally As Integer = 0
        For Each ln As Line In VisibleLines
            Dim lAxY As Integer = ToGlobalY(lAxis, lAxis.PositionToPixel(ln.Vertices(lAxis.Index)))
            Dim rAxY As Integer = ToGlobalY(rAxis, rAxis.PositionToPixel(ln.Vertices(rAxis.Index)))

            ' Only lines whose two endpoint y values bracket y, inclusive, go on to the distance
            ' test.
            If y < lAxY AndAlso y < rAxY OrElse _
             y > lAxY AndAlso y > rAxY Then Continue For ' beyond some extreme y (over-kill, really)
            ' m and b are the negated slope and intercept, so m*x + y + b = 0 on the line, and the
            ' next test is the perpendicular distance. With endpoints (100,50) and (200,150), m =
            ' -1 and b = 50; the point (150,101) gives 1 / sqrt 2 ≈ 0.71, within 2, so that line
            ' toggles.
            Dim m As Double = -(rAxY - lAxY) / (rAxX - lAxX)   ' rise/run slope
            Dim b As Double = -(rAxY + m * rAxX)

            ' is yPos within +/- 2 Pixel of the line when it sits across the xPos point?
            ' with the Y-values positive increasing downward...
            If Math.Abs((m * x + y + b) / Math.Sqrt(m ^ 2 + 1)) <= 2 Then
                If SelectedLines.Contains(ln) Then
                    If OnDeselectLine(ln, False) Then
                        tally += 1
                    End If
                Else
                    If OnSelectLine(ln, False) Then
                        tally += 1
                    End If
                End If
            End If
        Next

        ' Unlike the one-axis overload, this one raises SelectionChanged itself when asked;
        ' DoSinglePointSelection passes False and leaves the event to ExecuteMouseUp.
        If tally > 0 AndAlso _
         raiseEvents AndAlso _
         FiringSelectionEvents Then
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End If

        Return tally
    End Function
#End Region

End Class
