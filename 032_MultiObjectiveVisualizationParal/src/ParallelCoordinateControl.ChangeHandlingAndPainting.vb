#Region " Imports "

Imports System.Drawing.Drawing2D

#End Region

Partial Public Class ParallelCoordinateControl
    Inherits System.Windows.Forms.UserControl

#Region " Axes "

    Friend Function OnInsertAxis(index As Integer) As Axis

        ' // Get results from calling the event that preceeds execution, optionally to allow cancellation.
        Dim cancel As Boolean = False
        ' The event's hidden backing field is Nothing when no handler is attached, so the
        ' cancel arguments are built only when something can cancel.
        If (Me.BeforeAddAxisEvent IsNot Nothing) Then
            Dim cancelArgs As New AxisCancelEventArgs(index)
            RaiseEvent BeforeAddAxis(Me, cancelArgs)
            cancel = cancelArgs.Cancel
        End If

        ' // Execute the action if not canceled.
        Dim ax As Axis = Nothing
        If cancel Then
            ' // Raise the canceled event.
            RaiseEvent AddAxisCanceled(Me, New AxisEventArgs(index))
        Else
            ' // Add the axis into the collection.
            ax = Me.Axes.SimpleInsert(index)
            ' Axes after the inserted one move up a position, so their indices are renumbered
            ' from index + 1. This happens before the steps below look things up by index.
            ResetAxisIndices(index + 1)

            ' // Add change-listeners to the axis.
            AddHandler ax.PropertyChanged, AddressOf Me.axis_PropertyChanged

            ' // Add vertices into the lines in the parallel coordinate control.
            Me.InsertLineVertices(index)

            ' // Add graphics to the control.
            Me.InsertAxisGraphics(index, True)

            ' // Raise the event that follows execution.
            RaiseEvent AfterAddAxis(Me, New AxisEventArgs(index))
        End If

        ' // Let the user interface process pending messages every ten axes.
        If index Mod 10 = 0 Then
            ' Runs at indices 0, 10, 20 and so on, whether or not the insert was canceled.
            ' Queued paint and input messages are handled here, part-way through a batch.
            Application.DoEvents()
        End If

        ' // Return the newly added axis.
        Return ax

    End Function

    Friend Function OnRemoveAxis(index As Integer) As Axis

        ' // Get results from calling the event that preceeds execution, optionally to allow cancellation.
        Dim cancel As Boolean = False
        If (Me.BeforeRemoveAxisEvent IsNot Nothing) Then
            Dim cancelArgs As New AxisCancelEventArgs(index)
            RaiseEvent BeforeRemoveAxis(Me, cancelArgs)
            cancel = cancelArgs.Cancel
        End If

        ' // Execute the action if not canceled.
        Dim ax As Axis = Nothing
        If cancel Then
            ' // Raise the canceled event.
            RaiseEvent RemoveAxisCanceled(Me, New AxisEventArgs(index))
        Else

            ' // Remove graphics from the control.
            Me.RemoveAxisGraphics(index, True)

            ' // Remove the axis in the given position from the collection.
            ax = Me.Axes.SimpleRemove(index)
            ' After removal, the axis that followed now sits at index, so renumbering starts
            ' there.
            ResetAxisIndices(index)

            ' // Remove change-listeners from the axis.
            RemoveHandler ax.PropertyChanged, AddressOf Me.axis_PropertyChanged

            ' // Remove vertices from the lines in the parallel coordinate control.
            Me.RemoveLineVertices(index)

            ' // Rebuild the axis X-locations cache.
            Me.RebuildAxisXLocCache()

            ' // Rebuild the points cache.
            Me.RebuildPointCache()

            ' // Rebuild all the (visible) lines on the control.
            Me.RebuildLines()

            ' // Reset the status label's content.
            Me.ResetStatusLabelContents()

            ' // Raise the event that follows execution.
            RaiseEvent AfterRemoveAxis(Me, New AxisEventArgs(index))
        End If

        ' // Return the removed axis (nothing if canceled).
        Return ax

    End Function

#End Region
#Region " Lines "

    Friend Function OnInsertLine(index As Integer, Optional wantVisible As Boolean = True) As Line

        ' // Get results from calling the event that preceeds execution, optionally to allow cancellation.
        Dim cancel As Boolean = False
        If (Me.BeforeAddLineEvent IsNot Nothing) Then
            Dim cancelArgs As New LineCancelEventArgs(index)
            RaiseEvent BeforeAddLine(Me, cancelArgs)
            cancel = cancelArgs.Cancel
        End If

        ' // Execute the action if not canceled.
        Dim l As Line = Nothing
        If cancel Then
            ' // Raise the canceled event.
            RaiseEvent AddLineCanceled(Me, New LineEventArgs(index))
        Else
            ' // Add the line into the collection.
            l = Me.Lines.SimpleInsert(index)
            ' Lines after the inserted one move up a position, so they are renumbered from
            ' index + 1.
            Me.ResetLineIndices(index + 1)
            l.WantVisible = wantVisible

            ' // Update relevant data if not ignoring changes.
            If Not Me._bools(Bools.LoadingData) Then

                ' // Reset the status label's content.
                ResetStatusLabelContents()

                ' // Inform each axis that a line was added.
                For Each ax As Axis In Me.Axes
                    ax.OnLineAdded(l)
                Next

            End If

            ' // Raise the event that follows execution.
            RaiseEvent AfterAddLine(Me, New LineEventArgs(index))
        End If

        ' // Return the newly added line.
        Return l

    End Function

    Friend Function OnRemoveLine(index As Integer) As Line

        ' // Get results from calling the event that preceeds execution, optionally to allow cancellation.
        Dim cancel As Boolean = False
        If (Me.BeforeRemoveLineEvent IsNot Nothing) Then
            Dim cancelArgs As New LineCancelEventArgs(index)
            RaiseEvent BeforeRemoveLine(Me, cancelArgs)
            cancel = cancelArgs.Cancel
        End If

        ' // Execute the action if not canceled.
        Dim l As Line = Nothing
        If cancel Then
            ' // Raise the canceled event.
            RaiseEvent RemoveLineCanceled(Me, New LineEventArgs(index))
        Else
            ' // Remove the line in the given location from the collection.
            l = Me.Lines.SimpleRemove(index)
            ' The line that followed now sits at index, so renumbering starts there.
            Me.ResetLineIndices(index)

            ' // Make sure that the removal makes the line invisible !
            Me.OnMakeLineInvisible(l)

            ' // Update relevant data if not ignoring changes.
            If Not Me._bools(Bools.LoadingData) Then

                ' // Reset the status label's content.
                ResetStatusLabelContents()

                ' // Inform each axis that a line was removed.
                For Each ax As Axis In Me.Axes
                    ax.OnLineRemoved(l)
                Next

            End If

            ' // Raise the event that follows execution.
            RaiseEvent AfterRemoveLine(Me, New LineEventArgs(index))
        End If

        ' // Return the removed line (nothing if canceled).
        Return l

    End Function

    Friend Function OnSelectLine(l As Line, Optional raiseEvents As Boolean = True) As Boolean

        ' Selecting a line that is already selected changes nothing, raises no event and
        ' returns False. Otherwise the line becomes the current selected line.
        If Not Me.SelectedLines.Contains(l) Then

            ' // Make the line the "selected line".
            Me._selLine = l

            ' // Add the line into the collection.
            Me.SelectedLines.SimpleInsert(l)

            ' // Reset the status label's content.
            ResetStatusLabelContents()

            ' // Raise the event.
            If raiseEvents AndAlso Me.FiringSelectionEvents Then
                RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            End If

            ' // Invalidate the control.
            Me.Invalidate()

            ' // Return. 
            Return True

        Else

            Return False

        End If

    End Function

    Friend Function OnDeselectLine(l As Line, Optional raiseEvents As Boolean = True) As Boolean

        ' // Remove the given line from the collection.
        If Me.SelectedLines.SimpleRemove(l) Then

            ' // If removed line was the selected line, make it nothing.
            If Me._selLine Is l Then
                Me._selLine = Nothing
            End If

            ' // Reset the status label's content.
            ResetStatusLabelContents()

            ' // Raise the event.
            If raiseEvents AndAlso Me.FiringSelectionEvents Then
                RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            End If

            ' // Invalidate the control.
            Me.Invalidate()

            ' // Return.
            Return True

        Else

            ' // Return. 
            Return False

        End If

    End Function

    Friend Sub OnClearSelection(Optional raiseEvents As Boolean = True)

        ' Leaves early so clearing an empty selection raises no SelectionChanged.
        If Me.SelectedLines.Count = 0 Then
            Exit Sub
        End If

        ' // Clear the collection.
        Me.SelectedLines.SimpleClear()
        Me._selLine = Nothing

        ' // Reset the status label's content.
        ResetStatusLabelContents()

        ' // Raise the event.
        If raiseEvents AndAlso Me.FiringSelectionEvents Then
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End If

        ' // Invalidate the control.
        Me.Invalidate()

    End Sub

    Friend Sub OnClearVisible()

        If Me.VisibleLines.Count = 0 Then
            Exit Sub
        End If

        ' // Clear the collection.
        Me.VisibleLines.SimpleClear()

        ' // Reset the status label's content.
        ResetStatusLabelContents()

        ' // Rebuild the points cache.
        Me.RebuildPointCache()

        ' // Rebuild all the (visible) lines on the control.
        Me.RebuildLines()

    End Sub

    Friend Sub OnResetVisible()

        ' // Clear the both collections.
        Me.SelectedLines.SimpleClear()
        Me.VisibleLines.SimpleClear()

        ' // Add all that want to be visible into the VisibleLines collection again.
        Me.VisibleLines.SimpleInsertAllWanted(Me.Lines)

        ' // Reset the status label's content.
        ResetStatusLabelContents()

        ' // Rebuild the points cache.
        Me.RebuildPointCache()

        ' // Rebuild all the (visible) lines on the control.
        Me.RebuildLines()

    End Sub

    Friend Sub OnMakeLineVisible(l As Line)

        ' // Validate the make visible action.
        If Me.VisibleLines.Contains(l) OrElse Not Me.IsInVisibleRange(l) Then
            Exit Sub
        End If

        ' // Add the line to the VisibleLines lines collection.
        Me.VisibleLines.SimpleInsert(l)

        ' // Reset the status label's content.
        ResetStatusLabelContents()

        ' // Insert the line into the points cache.
        Me.InsertCachedPoint(l)

        ' // Rebuild all the (visible) lines on the control.
        Me.RebuildLines()

    End Sub

    Friend Sub OnMakeLineInvisible(l As Line)

        ' // Remove the line from the VisibleLines lines collection.
        If Not Me.VisibleLines.SimpleRemove(l) Then
            ' A line that was not visible is not deselected here.
            Exit Sub
        End If

        ' // Make sure no remains of l in the SelectedLines will remain, if there are, remove those too.
        Me.OnDeselectLine(l, True)

        ' // Reset the status label's content.
        ResetStatusLabelContents()

        ' // Remove the line from the points cache.
        Me.RemoveCachedPoint(l)

        ' // Rebuild all the (visible) lines on the control.
        Me.RebuildLines()

    End Sub

    Friend Sub OnLineChangedColor(l As Line)

        ' // Rebuild each of the (visible) lines.
        Me.RebuildLines()

    End Sub

    Friend Sub OnLineChangedWidth(l As Line)

        ' // Rebuild each of the (visible) lines.
        Me.RebuildLines()

    End Sub

    Friend Sub OnChangeVertex(l As Line, vertIndex As Integer, value As Double)

        ' // Get results from calling the event that preceeds execution, optionally to allow cancellation.
        Dim cancel As Boolean = False
        If (Me.BeforeChangeVertexEvent IsNot Nothing) Then
            Dim cancelArgs As New VertexCancelEventArgs(l.Index, vertIndex)
            RaiseEvent BeforeChangeVertex(Me, cancelArgs)
            cancel = cancelArgs.Cancel
        End If

        ' // Execute the action if not canceled.
        If cancel Then
            ' // Raise the canceled event.
            RaiseEvent ChangeVertexCanceled(Me, New VertexEventArgs(l.Index, vertIndex))
        Else

            ' // Update the given line with the supplied vertex.
            l.Vertices.SimpleSetVertex(vertIndex, value)

            ' // Update relevant data if not ignoring changes.
            If Not Me._bools(Bools.LoadingData) Then

                ' // Inform the given axis that its vertex has been changed.
                Me.Axes(vertIndex).OnVertexChanged(l)

                ' // Adjust the visible line.
                If l.Visible Then
                    Me.AmmendCachedPoint(l, vertIndex)
                End If

                ' // Raise the event that follows execution.
                RaiseEvent AfterChangeVertex(Me, New VertexEventArgs(l.Index, vertIndex))

            End If

        End If

    End Sub

#End Region
#Region " Transformations "

    Friend Sub OnAxisControlMouseDown(ac As AxisControl, e As MouseEventArgs)
        ' Axis-control coordinates are mapped to this control's coordinates, so
        ' ExecuteMouseDown treats the press as if it landed on the control.
        ExecuteMouseDown(New MouseEventArgs(e.Button, e.Clicks, Me.ToGlobalX(ac, e.X), Me.ToGlobalY(ac, e.Y), e.Delta))
    End Sub

    Friend Sub OnAxisControlMouseMove(ac As AxisControl, e As MouseEventArgs)
        ExecuteMouseMove(New MouseEventArgs(e.Button, e.Clicks, Me.ToGlobalX(ac, e.X), Me.ToGlobalY(ac, e.Y), e.Delta))
    End Sub

    Friend Sub OnAxisControlMouseUp(ac As AxisControl, e As MouseEventArgs)
        ExecuteMouseUp(New MouseEventArgs(e.Button, e.Clicks, Me.ToGlobalX(ac, e.X), Me.ToGlobalY(ac, e.Y), e.Delta))
    End Sub

    Friend Function ToAxisX(ac As AxisControl, acx As Integer) As Integer
        ' The result is relative to panAxes, not to the control. ToGlobalX adds the panel
        ' offsets too.
        Return acx + ac.Left
    End Function

    Friend Function ToAxisY(ac As AxisControl, acy As Integer) As Integer
        Return acy + ac.Top
    End Function

    Friend Function ToAxisRect(ac As AxisControl, acRect As Rectangle) As Rectangle
        Return New Rectangle(Me.ToAxisX(ac, acRect.X), Me.ToAxisY(ac, acRect.Y), acRect.Width, acRect.Height)
    End Function

    Friend Function ToGlobalX(ac As AxisControl, acx As Integer) As Integer
        ' Adds the offsets of panMain, panAxes and the axis control. With panMain.Left 5,
        ' panAxes.Left 10, ac.Left 100 and acx 3, the result is 118 in control coordinates.
        Return acx + Me.panMain.Left + Me.panAxes.Left + ac.Left
    End Function

    Friend Function ToGlobalY(ac As AxisControl, acy As Integer) As Integer
        Return acy + Me.panMain.Top + Me.panAxes.Top + ac.Top
    End Function

    Friend Function ToGlobalRect(ac As AxisControl, acRect As Rectangle) As Rectangle
        Return New Rectangle(Me.ToGlobalX(ac, acRect.X), Me.ToGlobalY(ac, acRect.Y), acRect.Width, acRect.Height)
    End Function

#End Region
#Region " Filtering "

    ''' <summary>
    ''' An index of -1 in the event arguments means no single axis.
    ''' </summary>
    Friend Sub OnBeginFilter(Optional ax As Axis = Nothing)

        ' // Set the filter flag.
        Me._bools(Bools.AxisSliding) = True

        ' // Raise the before-filter-event.
        RaiseEvent BeforeFilter(Me, New AxisFilterEventArgs(If(ax Is Nothing, -1, ax.Index), False))

    End Sub

    Friend Function OnEndFilter(Optional ax As Axis = Nothing, Optional filterOp As FilterOperation = FilterOperation.Unspecified) As Boolean

        ' // Unset the filter flag.
        Me._bools(Bools.AxisSliding) = False

        ' // Update only if filtering is not unspecified and wants change.
        If Not Me._bools(Bools.Filter) OrElse filterOp = FilterOperation.NoChange Then
            ' Returns without raising AfterFilter when no filter change is pending or the
            ' operation is NoChange. The filter flag is cleared before this check either way.
            Return False
        End If

        ' // Initialize relevant flags.
        Dim hasChanges As Boolean = False
        Dim lineRemoved As Boolean = False
        ' Lines are only added in the filterTop branch and only removed in the other specific
        ' branch. This relies on TopButtonUp and BottomButtonDown widening an axis range and
        ' the other operations narrowing it. Unspecified re-checks every line in both
        ' directions.
        Dim filterTop As Boolean = (filterOp = FilterOperation.TopButtonUp OrElse filterOp = FilterOperation.BottomButtonDown)

        ' // Update changes according to filtering operation.
        If filterOp = FilterOperation.Unspecified Then

            ' // Reset each line's visibility as well as other corresponding data (brute-force check).
            For Each l As Line In Me.Lines

                Dim toMakeVisible As Boolean = True
                For Each axs As Axis In Me.Axes
                    toMakeVisible = l.WantVisible AndAlso axs.IsInVisibleRange(l)
                    If Not toMakeVisible Then
                        Exit For
                    End If
                Next

                ' // Reset the visibility according to validation.
                If toMakeVisible <> l.Visible Then
                    If toMakeVisible Then
                        Me.VisibleLines.SimpleInsert(l)
                        Me.InsertCachedPoint(l)
                    ElseIf Me.VisibleLines.SimpleRemove(l) Then
                        Me.RemoveCachedPoint(l)
                        If Me.SelectedLines.SimpleRemove(l) Then
                            If Me._selLine Is l Then
                                Me._selLine = Nothing
                            End If
                            ' Only removing a selected line counts. One SelectionChanged is
                            ' raised after the whole pass, not one per line.
                            lineRemoved = True
                        End If
                    End If

                    ' // Handle alerting that changes have been made.
                    hasChanges = True
                End If

            Next

        ElseIf Not filterTop Then

            ' // Otherwise, reset only the lines that are visible.
            For i As Integer = Me.VisibleLines.Count - 1 To 0 Step -1
                Dim l As Line = Me.VisibleLines(i)
                Dim toMakeVisible As Boolean = l.WantVisible

                If toMakeVisible Then
                    If ax IsNot Nothing Then
                        ' With a specific axis only that axis is re-checked. A visible line
                        ' already passed every other axis, and one axis changing does not
                        ' affect the others.
                        toMakeVisible = ax.IsInVisibleRange(l)
                    Else
                        If l.WantVisible Then
                            For Each axs As Axis In Me.Axes
                                toMakeVisible = axs.IsInVisibleRange(l)
                                If Not toMakeVisible Then
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                ' // Reset the visibility according to validation.
                If Not toMakeVisible Then
                    If Me.VisibleLines.SimpleRemove(l) Then

                        Me.RemoveCachedPoint(l)

                        If Me.SelectedLines.SimpleRemove(l) Then
                            If Me._selLine Is l Then
                                Me._selLine = Nothing
                            End If
                            lineRemoved = True
                        End If

                    End If
                    ' Set whenever a line fails the check, even if it was already missing from
                    ' VisibleLines, so the lines are still rebuilt.
                    hasChanges = True
                End If

            Next

        Else

            ' // Finally handle the TopButtonUp and BottomButtonDown events which requires lines to be added instead of removed.
            If Me.VisibleLines.Count < Me.Lines.Count Then
                For Each l As Line In Me.Lines

                    ' // Skip a line that is already visible.
                    If Me.VisibleLines.Contains(l) Then
                        Continue For
                    End If

                    Dim toMakeVisible As Boolean = l.WantVisible
                    If toMakeVisible Then
                        For Each axs As Axis In Me.Axes
                            toMakeVisible = axs.IsInVisibleRange(l)
                            If Not toMakeVisible Then
                                Exit For
                            End If
                        Next
                    End If

                    ' // Reset the visibility according to validation.
                    If toMakeVisible Then
                        Me.VisibleLines.SimpleInsert(l)
                        Me.InsertCachedPoint(l)

                        hasChanges = True
                    End If

                Next
            End If

        End If

        ' // Rebuild the lines if any changes have been found.
        If hasChanges Then
            Me.RebuildLines()
        End If

        ' // Reset the status label's content.
        Me.ResetStatusLabelContents()

        ' // Fire the selection-changed event (if necessary).
        Dim raiseSelection As Boolean = (lineRemoved AndAlso Me.FiringSelectionEvents)
        If raiseSelection Then
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End If

        ' // Fire the event for end filter.
        RaiseEvent AfterFilter(Me, New AxisFilterEventArgs(If(ax Is Nothing, -1, ax.Index), hasChanges))

        ' // Return.
        Return hasChanges

    End Function

    Friend Sub OnTopChanged(ax As Axis, Optional filterOp As FilterOperation = FilterOperation.Unspecified)

        ' // Ignore until initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // End filter and refresh if filtering in real time or not filtering.
        If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then
            ' While a filter drag is running and real-time filtering is off, re-filtering
            ' waits for the OnEndFilter call that ends the drag.
            Me.OnEndFilter(ax, filterOp)
        End If

        ' // Update the grid to match the current filtering values.
        Dim ind As Integer = ax.Index
        ' Upper grid row 1 holds the top filter value and row 0 holds Max. Lower grid row 0
        ' holds the bottom filter value and row 1 holds Min. The column index is the axis
        ' index, and the guard skips axes whose column does not exist yet.
        If ind < Me.gridUpper.Columns.Count Then
            Me.ResetUpperGridValue(1, ind)
        End If

    End Sub

    Friend Sub OnBottomChanged(ax As Axis, Optional filterOp As FilterOperation = FilterOperation.Unspecified)

        ' // Ignore until initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // End filter and refresh if filtering in real time or not filtering.
        If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then
            Me.OnEndFilter(ax, filterOp)
        End If

        ' // Update the grid to match the current filtering values.
        Dim ind As Integer = ax.Index
        If ind < Me.gridLower.Columns.Count Then
            Me.ResetLowerGridValue(0, ind)
        End If

    End Sub

    Friend Sub OnBottomTopChanged(ax As Axis)

        ' // Ignore until initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // End filter and refresh if filtering in real time or not filtering.
        If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then
            Me.OnEndFilter(ax)
        End If

        ' // Update the grid to match the current filtering values.
        Dim ind As Integer = ax.Index
        If ind < Me.gridLower.Columns.Count Then
            Me.ResetLowerGridValue(0, ind)
            Me.ResetUpperGridValue(1, ind)
        End If

    End Sub

    Friend Sub OnMaxChanged(ax As Axis)

        ' // Ignore until initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Rebuild the points in the points cache with respect to the new Max.
        Me.RebuildPointCache()

        ' // Rebuild each of the (visible) lines.
        Me.RebuildLines()

        ' // Update the grid to match the current physical values.
        Dim ind As Integer = ax.Index
        ' Max changes the pixel mapping of every point on this axis, so the whole cache is
        ' rebuilt. Line visibility is not re-filtered here.
        If ind < Me.gridUpper.Columns.Count Then
            Me.ResetUpperGridValue(0, ind)
        End If

    End Sub

    Friend Sub OnMinChanged(ax As Axis)

        ' // Ignore until initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Rebuild the points in the points cache with respect to the new Min.
        Me.RebuildPointCache()

        ' // Rebuild each of the (visible) lines.
        Me.RebuildLines()

        ' // Update the grid to match the current physical values.
        Dim ind As Integer = ax.Index
        If ind < Me.gridLower.Columns.Count Then
            Me.ResetLowerGridValue(1, ind)
        End If

    End Sub

    Friend Sub OnMinMaxChanged(ax As Axis, Optional filterOp As FilterOperation = FilterOperation.Unspecified)

        ' // Ignore until initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // End filter and refresh if filtering in real time or not filtering.
        If Me._bools(Bools.RealTimeFilter) OrElse Not Me._bools(Bools.AxisSliding) Then
            Me.OnEndFilter(ax, filterOp)
        End If

        ' // Update the grid to match the current physical values.
        Dim ind As Integer = ax.Index
        If ind < Me.gridLower.Columns.Count Then
            Me.ResetLowerGridValue(1, ind)
            Me.ResetUpperGridValue(0, ind)
        End If

    End Sub

#End Region
#Region " Axis Controls "

    Friend ReadOnly Property Control(forAx As Axis) As AxisControl
        Get
            ' // Get the axis control for the given axis (nothing if it does not exist).
            Dim ind As Integer = forAx.Index
            ' Returns Nothing for an axis whose control has not been created yet.
            If ind >= Me._axisConts.Count Then
                Return Nothing
            Else
                Return Me._axisConts(ind)
            End If
        End Get
    End Property

#End Region
#Region " DataMap "

    Friend Sub OnDataMapChanged(ax As Axis)

        ' // Ignore until initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Update the grid to match the current filtering values.
        Dim ind As Integer = ax.Index

        Me.ResetUpperGridValue(1, ind)
        Me.ResetLowerGridValue(0, ind)

    End Sub

#End Region
#Region " Loading "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' // Do not layout while adding.
        Dim ignoreChangeValue As Boolean =
            Me.IgnoreChanges
        ' The caller's value is saved here and restored in Finally, even if a step below
        ' throws.
        Me.IgnoreChanges = False

        ' // Disable auto-scrolling along the way.
        Dim visibility As Boolean = Me.panMain.AutoScroll
        Me.panMain.AutoScroll = False

        Try

            ' // Set the original panAxes control that has the base collection.
            Me.panAxes.Owner = Me
            Me.panMain.Owner = Me

            ' // Configure icons to match the current colors.
            Me.tsItemConstant.Image =
                Me.CreateSolidIcon(Me._constColor)
            Me.tsItemGradient.Image =
                Me.CreateGradientIcon(Me._gradColor1, Me._gradColor2)

            ' Set before axis graphics are inserted, because the cache methods exit while this
            ' flag is False.
            Me._bools(Bools.Loaded) = True

            Me.SuspendLayout()

            ' Detached so panel resizes during graphics insertion don't run the handler
            ' repeatedly. RepositionAll lays everything out once, and Finally reattaches the
            ' handler even if insertion throws.
            RemoveHandler panAxes.Resize, AddressOf Me.panAxes_Resize
            Try
                For Each ax As Axis In Me.Axes
                    Me.InsertAxisGraphics(ax.Index, False)
                Next ax
                Me.RepositionAll()
            Finally
                AddHandler panAxes.Resize, AddressOf Me.panAxes_Resize

                Me.ResumeLayout()
            End Try

            ' // Rebuild the caches to contain the correct data.
            Me.RebuildPointCache()

            ' // Draw the lines of the data loaded before the control was shown.
            Me.RebuildLines()

            ' // Make sure grids are updated with the current values.
            Me.ReloadGrids()

            ' // Work-around: Axis tool strip.
            Me.ManageRealTimeFilterBtnToolTipText()

            ' // Set a drop down list for Color picking.
            Me.tscbColorAxis.ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
            Me.ManageColorMenu()

            ' // Show the check and image margins of the line color scheme menu.
            Dim dd As ToolStripDropDownMenu =
                DirectCast(Me.tsbLineColorScheme.DropDown, ToolStripDropDownMenu)
            dd.ShowCheckMargin = True
            dd.ShowImageMargin = True

            ' // Set icons to match the current gradient colors.
            Me.tsItemPrimary.Image =
                Me.CreateSolidIcon(Me._gradColor1)
            Me.tsItemSecondary.Image =
                Me.CreateSolidIcon(Me._gradColor2)

        Finally
            ' // Finally restore auto-scrolling.
            Me.panMain.AutoScroll = visibility

            ' // Unlock IgnoreChanges to update.
            Me.IgnoreChanges = ignoreChangeValue

        End Try

        ' // Call the base on-load method.
        MyBase.OnLoad(e)

    End Sub

#End Region
#Region " Painting "

    Protected ReadOnly Property FiringSelectionEvents As Boolean
        Get
            ' Gates every SelectionChanged raised in this class.
            Return Me._bools(Bools.FireSelectionEvents)
        End Get
    End Property

#Region " Overriden for Lines on Control (Background) "

    Protected Sub ManageColorMenu()

        ' // Add the new drop down items if Gradient background is wanted else clear the dropdown menu.
        RemoveHandler tsItemBackground.Click, AddressOf Me.tsItemBackground_Click
        If Me.GradientBackgroundColor Then
            tsItemBackground.DropDownItems.Add(Me.tsItemPrimaryBkgnd)
            tsItemBackground.DropDownItems.Add(Me.tsItemSecondaryBkgnd)
        Else
            AddHandler tsItemBackground.Click, AddressOf Me.tsItemBackground_Click
            tsItemBackground.DropDownItems.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Draw gradient on background when painting the background 
    ''' if gradient background is wanted.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' // Only draw gradient background when wanted and if changes to background 
        ' // were not made, otherwise just draw the whole background color.
        If Not Me.DrawGradientBackground(e.Graphics) Then
            MyBase.OnPaintBackground(e)
        End If

    End Sub

    Protected Overrides Sub OnBackColorChanged(e As System.EventArgs)

        ' // Change the background image of the button 
        ' // to reflect the new background color.
        Me.tsItemBackground.Image =
            Me.CreateSolidIcon(Me.BackColor)
        MyBase.OnBackColorChanged(e)

    End Sub
#End Region
#Region " Overriden for (Selected, visible and filtered) Lines on Panel "

    Protected Sub DrawSelectedLines(ByVal g As Graphics)

        ' //// Do not do stuff if nothing to do.
        If Me.SelectedLines.Count = 0 OrElse
           Me.Axes.Count < 2 Then
            Exit Sub
        End If
        For Each l As Line In Me.SelectedLines
            ' // Get the points array (cache).
            Dim points As Point() = Nothing
            ' A selected line without a cache entry is skipped rather than throwing.
            If Me._pointCache.TryGetValue(l, points) Then

                ' // Paint the path of cached points.
                Me._lPen.Color = l.Color
                Me._lPen.Width = l.Width
                g.DrawLines(Me._lPen, points)

            End If
        Next

    End Sub

    Protected Sub DrawVisibleLines(ByVal g As Graphics)

        ' //// Do not do stuff if nothing to do.
        If Me.VisibleLines.Count = 0 OrElse
           Me.Axes.Count < 2 Then
            Exit Sub
        End If

        ' // Do a fixed progress on the general progressbar.
        Me.tspbGeneral.Style = ProgressBarStyle.Continuous
        ' The bar shows only when the visible line count exceeds DEFAULT_AXIS_WIDTH.
        Me.tspbGeneral.Visible = (Me.VisibleLines.Count > DEFAULT_AXIS_WIDTH)
        Me.tspbGeneral.Minimum = 0
        Me.tspbGeneral.Maximum = Me.VisibleLines.Count
        Me.tspbGeneral.Value = 0

        ' // Validate progress report stepping.
        Dim progressStep As Integer =
            CInt(Me.VisibleLines.Count / 12)
        If progressStep > 0 Then

            ' // Draw each lines that wants to be visible.
            Dim ctr As Integer = 0
            For Each l As Line In Me.VisibleLines

                ' // Set the appropriate color and size of the pen to 
                ' // comply with the current line settings.
                Me._lPen.Color = l.Color
                Me._lPen.Width = l.Width

                ' // Paint the path of cached points.
                g.DrawLines(Me._lPen, Me._pointCache(l))

                ' // Do a fixed progress on the general progressbar.
                If ctr Mod progressStep = 0 Then
                    Me.tspbGeneral.Value = ctr
                End If
                ctr += 1

            Next l

        Else

            ' // Draw each lines that wants to be visible.
            For Each l As Line In Me.VisibleLines

                ' // Set the appropriate color and size of the pen to 
                ' // comply with the current line settings.
                Me._lPen.Color = l.Color
                Me._lPen.Width = l.Width

                ' // Paint the path of cached points.
                g.DrawLines(Me._lPen, Me._pointCache(l))

            Next l

        End If
        Me.tspbGeneral.Visible = False

    End Sub

    Protected Sub DrawPoints(ByVal g As Graphics)

        ' //// Do not do stuff if nothing to do.
        If Me.VisibleLines.Count = 0 OrElse
            Me.Axes.Count = 0 Then
            Exit Sub
        End If
        Dim progressVisible As Boolean = Me.tspbGeneral.Visible
        Me.tspbGeneral.Visible = Me.VisibleLines.Count > DEFAULT_AXIS_WIDTH
        Me.tspbGeneral.Minimum = 0
        Me.tspbGeneral.Maximum = Me.VisibleLines.Count
        Me.tspbGeneral.Value = 0

        ' // Validate progress report stepping.
        Dim progressStep As Integer =
            CInt(Me.VisibleLines.Count / 15)
        If progressStep > 0 Then

            ' // Draw each lines that wants to be visible.
            Dim ctr As Integer = 0
            For Each l As Line In Me.VisibleLines

                ' // Set the appropriate color and size of the brush to 
                ' // comply with the current line settings.
                Dim width As Integer = 4 * l.Width
                Me._pBrush.Color = l.Color
                g.FillEllipse(Me._pBrush,
                              New Rectangle(Me._pointCache(l)(0).X, Me._pointCache(l)(0).Y,
                                            width, width))

                ' // Do a fixed progress on the general progressbar.
                If ctr Mod progressStep = 0 Then
                    Me.tspbGeneral.Value = ctr
                End If
                ctr += 1
            Next l

        Else

            ' // Draw each lines that wants to be visible.
            For Each l As Line In Me.VisibleLines

                ' // Set the appropriate color and size of the brush to 
                ' // comply with the current line settings.
                Dim width As Integer = 4 * l.Width
                Me._pBrush.Color = l.Color
                g.FillEllipse(Me._pBrush,
                              New Rectangle(Me._pointCache(l)(0).X, Me._pointCache(l)(0).Y,
                                            width, width))
            Next l

        End If
        ' Restores the visibility found on entry instead of always hiding the bar.
        Me.tspbGeneral.Visible = progressVisible

    End Sub

#End Region
#Region " Draw Gradient Background "

    ''' <summary>
    ''' Draws the background gradient of the plot control 
    ''' (given that GradientBackgroundColor is true).
    ''' </summary>
    ''' <returns>True if background has been drawn, False if it was skipped.</returns>
    Protected Function DrawGradientBackground(ByVal g As Graphics) As Boolean

        ' // Only draw gradient background when wanted and if changes to background 
        ' // were not made, otherwise just draw the whole background color.
        If Not Me.GradientBackgroundColor OrElse
            Me.Width <= 0 OrElse
            Me.Height <= 0 OrElse
            Me.BackColor = Me.SecondaryBackgroundColor Then
            Return False
        End If

        ' // Create the background gradient.
        Dim bkgndRect As New RectangleF(0, 0, Me.Width, Me.Height)
        Dim bkgndBrush As New LinearGradientBrush(bkgndRect,
                                                  Me.SecondaryBackgroundColor, Me.BackColor,
                                                  LinearGradientMode.Vertical)

        ' // Draw the background.
        g.FillRectangle(bkgndBrush, bkgndRect)
        Return True

    End Function

#End Region
#End Region
#Region " Computations for Cached Data "

#Region " Cached Axis XLocations "

    Protected Sub RebuildAxisXLocCache()

        ' //// Do not re-build if locations cache was not ever initialized.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Rebuild the locations cache from scratch.
        Me._axisXLocCache =
            New Dictionary(Of Axis, Integer)(Me.Axes.Count)
        For Each ax As Axis In Me.Axes
            Me.InsertCachedAxisXLoc(ax)
        Next

    End Sub

    Protected Sub RemoveCachedAxisXLoc(ax As Axis)

        ' // Do not calculate if not allowed.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Remove the given ax from the ax X-location cache.
        Me._axisXLocCache.Remove(ax)

    End Sub

    Protected Sub InsertCachedAxisXLoc(ax As Axis)

        ' // Do not calculate if not allowed.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Insert the given ax into the ax X-location cache.
        Dim ac As AxisControl = Me._axisConts(ax.Index)
        Me._axisXLocCache.Add(ax, Me.ToAxisX(ac, ac.StemLocationX))

    End Sub

    Protected Sub AmmendCachedAxisXLoc(ax As Axis)

        ' // Do not calculate if not allowed.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Alter the entry of the given ax in the ax X-location cache.
        Dim ac As AxisControl = Me._axisConts(ax.Index)
        Me._axisXLocCache(ax) = Me.ToAxisX(ac, ac.StemLocationX)

    End Sub

#End Region
#Region " Cached Points "

    Protected Sub RebuildPointCache()

        ' // Do not build if not wanted to build.
        If Not Me._bools(Bools.Loaded) OrElse
            Me._bools(Bools.LoadingData) Then
            Exit Sub
        End If

        ' // Rebuild the points cache from scrath for all the (visible) lines.
        Me._pointCache.Clear()
        For Each l As Line In Me.VisibleLines
            Me.InsertCachedPoint(l)
        Next

    End Sub

    ''' <summary>
    ''' Ammends the path of points in PointCache for each visible line.
    ''' </summary>
    Protected Sub AmmendPointCache()

        ' // Do not do stuff if nothing to do.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Fix the path for each visible line.
        For Each l As Line In Me.VisibleLines

            ' // Get the path for the given line.
            Dim points As Point() =
                Me._pointCache(l)

            ' // Check that lines and axes synch.
            If Me._axisConts.Count = points.Length Then
                For Each ac As AxisControl In Me._axisConts
                    Dim i As Integer = ac.Index
                    points(i).X = Me._axisXLocCache(Me.Axes(i))
                    points(i).Y = Me.ToAxisY(ac, ac.PositionToPixel(l.Vertices(i)))
                Next ac

            Else
                Exit For

            End If

        Next l

    End Sub

    Protected Sub RemoveCachedPoint(forLine As Line)

        ' // Do not do stuff if nothing to do.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        Me._pointCache.Remove(forLine)

    End Sub

    Protected Sub InsertCachedPoint(l As Line)

        ' // Do not do stuff if nothing to do.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        ' // Create a points array for the given line.
        Dim points(Me.Axes.Count - 1) As Point

        ' // Set the point path for the line.
        Me._pointCache(l) = points

        ' //// Adding assumes that points aren't in the points cache.
        For i As Integer = 0 To Me._axisXLocCache.Count - 1
            Dim ac As AxisControl = Me._axisConts(i)
            points(i) = New Point(Me._axisXLocCache(Me.Axes(i)), Me.ToAxisY(ac, ac.PositionToPixel(l.Vertices(i))))
        Next

    End Sub

    Protected Sub AmmendCachedPoint(l As Line, vertInd As Integer)

        ' // Do not do stuff if nothing to do.
        If Not Me._bools(Bools.Loaded) Then
            Exit Sub
        End If

        Dim ac As AxisControl =
            Me._axisConts(vertInd)
        ' The line must already have a cache entry. Only the point at vertInd is replaced.
        Me._pointCache(l)(vertInd) =
            New Point(Me._axisXLocCache(Me.Axes(vertInd)), Me.ToAxisY(ac, ac.PositionToPixel(l.Vertices(vertInd))))

    End Sub

#End Region
#Region " Computations between Axes and Lines "

    Protected Sub RemoveLineVertices(index As Integer)

        For Each l As Line In Me.Lines
            ' // Remove the vertex at the given index.
            l.Vertices.Remove(index)
        Next l

    End Sub

    Protected Sub InsertLineVertices(index As Integer)

        For Each l As Line In Me.Lines
            ' // Add a zero vertex at the given index.
            l.Vertices.Insert(index, 0)
        Next l

    End Sub

#End Region
#Region " Axis Bounds "

    Protected ReadOnly Property AxisTop As Integer
        Get
            If Me._axisConts.Count = 0 Then
                ' -1 means there are no axes. Otherwise the value comes from the first axis
                ' only, in panAxes coordinates.
                Return -1
            Else
                Dim ac As AxisControl =
                    Me._axisConts(0)
                Return Me.ToAxisY(ac, ac.PositionToPixel(Me.Axes(0).UpperBound))
            End If
        End Get
    End Property

    Protected ReadOnly Property AxisBottom As Integer
        Get
            If Me._axisConts.Count = 0 Then
                Return -1
            Else
                Dim ac As AxisControl =
                    Me._axisConts(0)
                Return Me.ToAxisY(ac, ac.PositionToPixel(Me.Axes(0).LowerBound))
            End If
        End Get
    End Property

#End Region
#End Region
#Region " On Mouse movement over Axis "

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The base call runs first, so MouseDown handlers see the press before drag-selecting
        ' begins.
        MyBase.OnMouseDown(e)
        Me.ExecuteMouseDown(e)

    End Sub

    Protected Sub ExecuteMouseDown(ByVal e As MouseEventArgs)

        ' // If the left mouse button was pressed, begin preparations to draw an area-select region.
        If e.Button = MouseButtons.Left AndAlso _
            Me.VisibleLines.Count <> 0 AndAlso _
            Me.Axes.Count <> 0 Then
            Me._dragSelecting = True
            ' The drag start is kept in screen coordinates. Forwarded axis events are mapped
            ' to control coordinates first, so PointToScreen gives the right point.
            Me._dragSelInitPt = Me.PointToScreen(e.Location)
            Me._dragSelCurrPt = Me._dragSelInitPt
        End If

    End Sub

#End Region

End Class
