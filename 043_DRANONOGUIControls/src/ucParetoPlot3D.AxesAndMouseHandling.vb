' Drives the 3-D Pareto chart's axis scaling, option check boxes, action legend, axis-group combos
' and keyboard/mouse interaction. The held modifier keys, read live from Control.ModifierKeys,
' pick one action by name in GetAction, and the status label, legend grid and mouse-up logic all
' depend on those names. A left-button gesture runs MouseDown (may start a drag box), MouseMove
' (grows the box or shows a point tooltip), then MouseUp (box select, visibility filter or
' single-point pick), sharing the _dragSelecting/_dragSelInitPt/_dragSelCurrPt state. Series
' indices in _visSeriesInfo and _ser2SRIMap must line up with the chart's SeriesCollection order,
' and with point order inside each series. Results go to the view manager through mySelFilter and
' mySelVisFilter.
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Entities
Imports Common.Util
Imports C1.Win.C1Chart3D
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports DRANONO.GUI.Controls.ucParetoPlot3D

Partial Public Class ucParetoPlot3D
    Inherits ucViewManaged

    ' List of pairs<series properties, list of <solution config>

    Protected Sub ManagePointLabelsCheck()
        ' Syncs the check box to _showPointLabels with its handler detached, so the assignment
        ' does not run cbPointLabels_CheckedChanged and write ShowPointLabels back while it is
        ' only being displayed.
        RemoveHandler cbPointLabels.CheckedChanged, AddressOf Me.cbPointLabels_CheckedChanged
        cbPointLabels.Checked = _showPointLabels

        AddHandler cbPointLabels.CheckedChanged, AddressOf Me.cbPointLabels_CheckedChanged
    End Sub

    ''' <summary>
    ''' Pushes _showDropLines onto the first chart group; ManageDropLinesCheck reads the chart back,
    ''' so call this one first.
    ''' </summary>
    Protected Sub ManageDropLines()
        chrtPareto.ChartGroups(0).Elevation.DropLines = _showDropLines
    End Sub

    ''' <summary>
    ''' Mirrors the chart's current drop-line state into the check box; the handler is detached so
    ''' the sync does not set ShowDropLines again.
    ''' </summary>
    Protected Sub ManageDropLinesCheck()
        RemoveHandler cbDropLines.CheckedChanged, AddressOf Me.cbDroplines_CheckedChanged
        cbDropLines.Checked = chrtPareto.ChartGroups(0).Elevation.DropLines
        AddHandler cbDropLines.CheckedChanged, AddressOf Me.cbDroplines_CheckedChanged
    End Sub

    Private Sub gridActionKey_MouseMove(
            ByVal sender As Object, _
            ByVal e As System.Windows.Forms.MouseEventArgs) _
            Handles gridActionKey.MouseMove
        ' Hovered rows show the help text that ManageActionLegend stored in each row's UserData; a
        ' row with no UserData, or a hit outside the row range, clears the tooltip.
        Dim hti As HitTestInfo = gridActionKey.HitTest(e.X, e.Y)
        Dim hitRow As Int32 = hti.Row

        If hitRow >= 0 AndAlso hitRow < gridActionKey.Rows.Count Then
            Dim tipText As Object = gridActionKey.Rows(hitRow).UserData
            toolTip.SetToolTip(gridActionKey, If(tipText Is Nothing, Nothing, tipText.ToString()))
        Else
            toolTip.SetToolTip(gridActionKey, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Turns automatic min/max on or off for all three axes together, so they never end up with
    ''' mixed scaling modes.
    ''' </summary>
    Private Sub AssertAutoscaling(ByVal scale As Boolean)
        With chrtPareto.ChartArea
            With .AxisX
                .AutoMin = scale
                .AutoMax = scale
            End With
            With .AxisY
                .AutoMin = scale
                .AutoMax = scale
            End With
            With .AxisZ
                .AutoMin = scale
                .AutoMax = scale
            End With
        End With
    End Sub

    ''' <summary>
    ''' Grows the axes only: each new range is the union of the current axis bounds and the data
    ''' bounds, so zooming out never shrinks the view. Example: axis 0..50 with data 2.3..61.7 gives
    ''' 0..61.7, and since the span 61.7 is at least 10 the bounds round out to 0..62; a span under
    ''' 10, such as 0.2..3.7, keeps its fractional ends.
    ''' </summary>
    Private Sub ScaleUpAxes()
        Dim setPoint As Chart3DDataSetPoint = chrtPareto.ChartGroups(0).ChartData.SetPoint
        If setPoint.SeriesCollection.Count = 0 Then Return

        Dim intvl As Double = 0

        ' If we dont have data, forget it
        Dim isData As Boolean = False
        ' The scan stops at the first series holding any point; data bounds are only read when at
        ' least one point exists.
        For Each ser As Chart3DPointSeries In setPoint.SeriesCollection
            If ser.Count > 0 Then
                isData = True
                Exit For
            End If
        Next

        If Not isData Then Return

        With chrtPareto.ChartArea
            With .AxisX
                Dim minX As Double = Math.Min(setPoint.MinX, .Min)
                Dim maxX As Double = Math.Max(setPoint.MaxX, .Max)
                intvl = maxX - minX
                .Min = If(intvl >= 10, Math.Floor(minX), minX)
                .Max = If(intvl >= 10, Math.Ceiling(maxX), maxX)
                .AutoMajor = True
                .AutoMinor = True
            End With

            With .AxisY
                Dim minY As Double = Math.Min(setPoint.MinY, .Min)
                Dim maxY As Double = Math.Max(setPoint.MaxY, .Max)
                intvl = maxY - minY
                .Min = If(intvl >= 10, Math.Floor(minY), minY)
                .Max = If(intvl >= 10, Math.Ceiling(maxY), maxY)
                .AutoMajor = True
                .AutoMinor = True
            End With

            With .AxisZ
                Dim minZ As Double = Math.Min(setPoint.MinZ, .Min)
                Dim maxZ As Double = Math.Max(setPoint.MaxZ, .Max)
                intvl = maxZ - minZ
                .Min = If(intvl >= 10, Math.Floor(minZ), minZ)
                .Max = If(intvl >= 10, Math.Ceiling(maxZ), maxZ)
                .AutoMajor = True
                .AutoMinor = True
            End With
        End With
    End Sub

    ''' <summary>
    ''' Fits each axis exactly to the data bounds, so unlike ScaleUpAxes it can shrink the view.
    ''' Spans of 10 or more are widened to whole numbers (floor of min, ceiling of max); smaller
    ''' spans keep exact ends so that small ranges are not flattened.
    ''' </summary>
    Private Sub ScaleAxes()
        Dim setPoint As Chart3DDataSetPoint = chrtPareto.ChartGroups(0).ChartData.SetPoint

        Dim intvl As Double = 0

        With chrtPareto.ChartArea
            With .AxisX
                Dim minX As Double = setPoint.MinX
                Dim maxX As Double = setPoint.MaxX
                intvl = maxX - minX
                .Min = If(intvl >= 10, Math.Floor(minX), minX)
                .Max = If(intvl >= 10, Math.Ceiling(maxX), maxX)
                .AutoMajor = True
                .AutoMinor = True
            End With

            With .AxisY
                Dim minY As Double = setPoint.MinY
                Dim maxY As Double = setPoint.MaxY
                intvl = maxY - minY
                .Min = If(intvl >= 10, Math.Floor(minY), minY)
                .Max = If(intvl >= 10, Math.Ceiling(maxY), maxY)
                .AutoMajor = True
                .AutoMinor = True
            End With

            With .AxisZ
                Dim minZ As Double = setPoint.MinZ
                Dim maxZ As Double = setPoint.MaxZ
                intvl = maxZ - minZ
                .Min = If(intvl >= 10, Math.Floor(minZ), minZ)
                .Max = If(intvl >= 10, Math.Ceiling(maxZ), maxZ)
                .AutoMajor = True
                .AutoMinor = True
            End With
        End With
    End Sub

    ''' <summary>
    ''' Fills the modifier-key legend. Its action names must match the strings returned by
    ''' GetAction, because the status label shows those and MouseUp tests them for "Select".
    ''' BeginUpdate/EndUpdate sit in Try/Finally so the grid resumes painting even if filling fails.
    ''' </summary>
    Private Sub ManageActionLegend()
        Dim is3Dims As Boolean = _numDims > 2

        gridActionKey.BeginUpdate()

        Try
            ' Eight rows: row 0 is not touched here, and rows 1 to 7 each take one modifier
            ' combination, its action name and its tooltip text.
            gridActionKey.Rows.Count = 8

            gridActionKey(1, 0) = "<None>"
            gridActionKey(1, 1) = "Exclusive Select"
            gridActionKey.Rows(1).UserData = _
                "Selects points in a rectangle.  Any selected points " _
                    & "that do not lie in the resulting rectangle will be deselected."

            gridActionKey(2, 0) = "Control"
            gridActionKey(2, 1) = "Inclusive Select"
            gridActionKey.Rows(2).UserData = _
                "Selects points in a rectangle.  Any unselected points " _
                    & "in the resulting rectangle will be added to the currently " _
                    & "selected points.  No ed-selections will occur as a result of this operation."


            gridActionKey(3, 0) = "Control + Alt"
            gridActionKey(3, 1) = "Select for Visibility"
            gridActionKey.Rows(3).UserData = _
                "Chooses points in a rectangle to be the only visible. " _
                & "Any points not in the resulting rectangle will become invisible."

            Dim rotTip As String = "Rotates the view with the movement of the mouse."
            gridActionKey(4, 0) = "Shift"
            ' Same two-dimension test as GetAction, so the legend and the status label agree on
            ' when rotation is disabled.
            If _numDims < 3 Then
                gridActionKey(4, 1) = "Rotate (Disabled)"

                rotTip = rotTip & "  " & _
                    "This function is currently disabled because only two plot axes " & _
                    "are in use.  Therefore there is no 3rd dimension for rotation."
            Else
                gridActionKey(4, 1) = "Rotate"
            End If
            gridActionKey.Rows(4).UserData = rotTip

            gridActionKey(5, 0) = "Shift + Alt"
            gridActionKey(5, 1) = "Zoom Area"
            gridActionKey.Rows(5).UserData = _
                "Selects a rectangular region to zoom to.  " & _
                "The bounds of the rectangle will become the bounds of the visible region of the plot."

            gridActionKey(6, 0) = "Shift + Control"
            gridActionKey(6, 1) = "Scale"
            gridActionKey.Rows(6).UserData = _
                "Scales the view up and down with the movement of the mouse."

            gridActionKey(7, 0) = "Alt"
            gridActionKey(7, 1) = "Translate"
            gridActionKey.Rows(7).UserData = _
                "Moves (pans) the view left, right, up and down " & _
                "with the movement of the mouse."

            ' Column widths are fitted only after all texts are in place, including the longer
            ' "Rotate (Disabled)" variant.
            gridActionKey.AutoSizeCols()
        Finally
            gridActionKey.EndUpdate()

        End Try


    End Sub


    ''' <summary>
    ''' Rebuilds the three axis combos from the view manager's response-function groups. The change
    ''' handlers are detached while selections and data sources are cleared, and reattached in
    ''' Finally, so the early Exit Sub for a missing view manager still restores them and skips the
    ''' selection step below.
    ''' </summary>
    Private Sub RebindAxisCombos()
        RemoveHandler comboXAxis.SelectedValueChanged, AddressOf comboXAxis_SelectedValueChanged
        RemoveHandler comboYAxis.SelectedValueChanged, AddressOf comboYAxis_SelectedValueChanged
        RemoveHandler comboZAxis.SelectedValueChanged, AddressOf comboZAxis_SelectedValueChanged

        Dim allRespFuncGrps As Common.Collections.IReadOnlyList(Of ResponseFunctionGroup) = Nothing

        Try
            comboXAxis.SelectedItem = -1
            comboYAxis.SelectedItem = -1
            comboZAxis.SelectedItem = -1

            comboXAxis.DataSource = Nothing
            comboYAxis.DataSource = Nothing
            comboZAxis.DataSource = Nothing

            If myViewMgr Is Nothing Then Exit Sub
            allRespFuncGrps = myViewMgr.AllResponseFunctionGroups

            ' Each combo gets its own BindingList, so the three combos keep independent selections
            ' instead of sharing one binding position. Entry 0 is always the "None" wrapper around
            ' Nothing.
            For i As Integer = 0 To 2
                Dim newSource As New BindingList(Of RFGroupComboWrap)
                ' Unless the userr disable it, "None" should always be present for the axes
                ' even if there is just 1 real axis to map.
                newSource.Add(New RFGroupComboWrap(Nothing))
                For Each grp As ResponseFunctionGroup In allRespFuncGrps
                    newSource.Add(New RFGroupComboWrap(grp))
                Next

                _axisCombos(i).DataSource = newSource
            Next

        Finally
            AddHandler comboXAxis.SelectedValueChanged, AddressOf comboXAxis_SelectedValueChanged
            AddHandler comboYAxis.SelectedValueChanged, AddressOf comboYAxis_SelectedValueChanged
            AddHandler comboZAxis.SelectedValueChanged, AddressOf comboZAxis_SelectedValueChanged
        End Try

        ' The handlers are attached again at this point, so the selections made below run the axis
        ' change handlers just as a user choice would.
        If Not _initGroupAssigned Then

            ' First time assigning response function groups, so find the fittest set and assign groups in priority order
            Dim numGrps As Integer = Math.Min(allRespFuncGrps.Count - 1, 2)

            ' Assigns groups in list order to as many combos as there are groups, up to three.
            ' Example: 5 groups gives min(4, 2) = 2, so indices 0 to 2; 1 group fills only the
            ' first combo; 0 groups gives -1 and the loop does not run.
            For i As Integer = 0 To numGrps
                Dim grpWrap As New RFGroupComboWrap(allRespFuncGrps(i))
                ' A freshly built wrapper is assigned, so it selects a list entry only if
                ' RFGroupComboWrap equality matches it to one of the wrappers created above.
                _axisCombos(i).SelectedItem = grpWrap
            Next

            _initGroupAssigned = True
        Else
            ' Not first time assigning groups, so keep selected group for each axis
            Dim numGrps As Integer = _axisGroups.Count - 1

            ' Restores each axis's previous group by index into _axisCombos, so _axisGroups may
            ' hold at most as many entries as there are combos.
            For i As Integer = 0 To numGrps
                Dim grp As ResponseFunctionGroup = _axisGroups(i)
                Dim comboItem As New RFGroupComboWrap(grp)

                _axisCombos(i).SelectedItem = comboItem
            Next
        End If
    End Sub

    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As EventArgs) _
            Handles myViewMgr.CurrentSolutionChanged

        ' Defers the redraw to idle time instead of rebuilding the plot on every solution change.
        NeedIdleRefresh = True

    End Sub

    Private Sub myViewMgr_AddedSolverRunInfo(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
            Handles myViewMgr.AddedSolverRunInfo

        ' If we get from 0 to 1 runs, need to rebind to the solution data
        If sender.SolverRunInfos.Count = 1 Then OnViewManagerChanged(sender)
    End Sub

    Private Sub myViewMgr_RemovedSolverRunInfo(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
        Handles myViewMgr.RemovedSolverRunInfo

        ' If we get from 1 to 0 runs, need to rebind to the solution data (i.e. clear it)
        If sender.SolverRunInfos.Count = 0 Then OnViewManagerChanged(sender)
    End Sub

    Private Sub cbDroplines_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles cbDropLines.CheckedChanged
        ShowDropLines = cbDropLines.Checked
    End Sub

    Private Sub cbPointLabels_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles cbPointLabels.CheckedChanged
        ShowPointLabels = cbPointLabels.Checked
    End Sub

    Private Sub cbShowGrids_CheckedChanged(sender As Object, e As EventArgs) _
            Handles cbShowGrids.CheckedChanged
        ShowGrids = cbShowGrids.Checked
    End Sub

    ''' <summary>
    ''' The view buttons only forward to the matching preset-view setters.
    ''' </summary>
    Private Sub btnNwIso_Click(sender As Object, e As EventArgs) _
            Handles btnNWIso.Click
        SetNorthWestView()
    End Sub

    Private Sub btnSwIso_Click(sender As Object, e As EventArgs) _
            Handles btnSWIso.Click
        SetSouthWestView()
    End Sub

    Private Sub btnNeIso_Click(sender As Object, e As EventArgs) _
            Handles btnNEIso.Click
        SetNorthEastView()
    End Sub

    Private Sub btnSeIso_Click(sender As Object, e As EventArgs) _
            Handles btnSEIso.Click
        SetSouthEastView()
    End Sub

    Private Sub btnFrontOrtho_Click(sender As Object, e As EventArgs) _
            Handles btnFrontOrtho.Click
        SetFrontView()
    End Sub

    Private Sub btnBackOrtho_Click(sender As Object, e As EventArgs) _
            Handles btnBackOrtho.Click
        SetBackView()
    End Sub

    Private Sub btnRightOrtho_Click(sender As Object, e As EventArgs) _
            Handles btnRightOrtho.Click
        SetRightView()
    End Sub

    Private Sub btnLeftOrtho_Click(sender As Object, e As EventArgs) _
            Handles btnLeftOrtho.Click
        SetLeftView()
    End Sub

    Private Sub btnTopOrtho_Click(sender As Object, e As EventArgs) _
            Handles btnTopOrtho.Click
        SetTopView()
    End Sub

    Private Sub btnBottomOrtho_Click(sender As Object, e As EventArgs) _
            Handles btnBottomOrtho.Click
        SetBottomView()
    End Sub

    ''' <summary>
    ''' Only rbShowFeas carries a handler here. It stays detached while both radios are set, so
    ''' syncing them to ShowOnlyFeasible does not write the property back.
    ''' </summary>
    Private Sub ResetRadios()
        RemoveHandler rbShowFeas.CheckedChanged, AddressOf Me.rbShowFeas_CheckedChanged

        Dim showFeasable As Boolean = ShowOnlyFeasible

        rbShowFeas.Checked = showFeasable
        rbShowAll.Checked = Not showFeasable

        AddHandler rbShowFeas.CheckedChanged, AddressOf Me.rbShowFeas_CheckedChanged
    End Sub

    Private Sub rbShowFeas_CheckedChanged(sender As Object, e As EventArgs) _
            Handles rbShowFeas.CheckedChanged
        ShowOnlyFeasible = rbShowFeas.Checked
    End Sub

    Private Sub chrtPareto_AfterRotate(ByVal sender As Object, ByVal e As C1.Win.C1Chart3D.RotateEventArgs)
        ' Any rotation leaves the preset orientations, so the view is marked Custom.
        _view = ViewEnum.Custom
    End Sub

    ''' <summary>
    ''' Refreshes the status label on every key press, because pressing a modifier changes the
    ''' pending mouse action.
    ''' </summary>
    Private Sub chrtPareto_KeyDown(sender As Object, e As KeyEventArgs) _
            Handles chrtPareto.KeyDown
        ManageActionLabel()

        ' ModifierKeys is the live keyboard state, not the event's key; the And result becomes
        ' True when that flag bit is set.
        Dim alt As Boolean = Control.ModifierKeys And Keys.Alt
        Dim ctrl As Boolean = Control.ModifierKeys And Keys.Control
        Dim shift As Boolean = Control.ModifierKeys And Keys.Shift

        If ctrl AndAlso shift AndAlso Not alt Then
            ' CTRL + SHIFT + ???
            If e.KeyCode = Keys.A Then
                ' CTRL + SHIFT + A
                ShowAxisValues = Not ShowAxisValues
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the new label text as a convenience; KeyDown ignores the returned value.
    ''' </summary>
    Private Function ManageActionLabel() As String
        tsslAction.Text = GetAction()
        Return tsslAction.Text
    End Function

    ''' <summary>
    ''' Maps the held modifiers to an action name, with Shift checked first. Shift+Alt gives Zoom
    ''' Area (also with Ctrl), Shift+Ctrl gives Scale, and Shift alone gives Rotate. Without Shift:
    ''' Ctrl+Alt gives Select for Visibility, Alt gives Translate, Ctrl gives Inclusive Select and
    ''' no modifier gives Exclusive Select.
    ''' </summary>
    Private Function GetAction() As String
        Dim alt As Boolean = Control.ModifierKeys And Keys.Alt
        Dim ctrl As Boolean = Control.ModifierKeys And Keys.Control
        Dim shift As Boolean = Control.ModifierKeys And Keys.Shift

        If shift Then
            If alt Then
                Return "Zoom Area"
            ElseIf ctrl Then
                Return "Scale"
            Else
                Return If(_numDims < 3, "Rotate (Disabled)", "Rotate")
            End If
        Else
            If alt Then
                If ctrl Then ' aka ctrl + alt
                    Return "Select for Visibility"
                Else
                    Return "Translate"
                End If
            Else
                If ctrl Then
                    Return "Inclusive Select"
                Else
                    Return "Exclusive Select"
                End If
            End If
        End If
    End Function

    Private Sub chrtPareto_KeyUp(sender As Object, e As KeyEventArgs) _
            Handles chrtPareto.KeyUp

        Dim alt As Boolean = Control.ModifierKeys And Keys.Alt
        Dim ctrl As Boolean = Control.ModifierKeys And Keys.Control
        Dim shift As Boolean = Control.ModifierKeys And Keys.Shift

        ' Ctrl+C with no other modifier copies the chart, and marks the key handled so it goes no
        ' further.
        If ctrl AndAlso Not alt AndAlso Not shift Then
            ' CTRL + C
            If e.KeyCode = Keys.C Then
                CopyChartToClipboard()
                e.Handled = True
            End If
        End If

        ' Recomputed after release so that letting go of a modifier updates the label.
        tsslAction.Text = GetAction()
    End Sub

    ''' <summary>
    ''' Both focus changes refresh the label, because modifiers may have been pressed or released
    ''' while focus was elsewhere.
    ''' </summary>
    Private Sub me_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus, Me.GotFocus
        tsslAction.Text = GetAction()
    End Sub

    Private Sub chrtPareto_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles chrtPareto.LostFocus
        tsslAction.Text = GetAction()
    End Sub

    Private Sub chrtPareto_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles chrtPareto.GotFocus
        tsslAction.Text = GetAction()
    End Sub

    Private Sub chrtPareto_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chrtPareto.MouseDown
        ' only interested in left mouse, ignore right (context menu) mouse
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub


        ' Looks for a plotted point within 4 pixels of the cursor; the pair is (series index,
        ' point index).
        Dim chosenPt As Pair(Of Integer, Integer) = Me.GetChosenPoint(Me.PointToClient(Control.MousePosition), 4)
        Dim alt As Boolean = Control.ModifierKeys And Keys.Alt
        Dim shift As Boolean = Control.ModifierKeys And Keys.Shift
        Dim ctrl As Boolean = Control.ModifierKeys And Keys.Control

        ' Despite its name this is true whenever Shift or Alt is held; a press with no modifier
        ' or with Ctrl alone leaves it false.
        Dim isSelectAction As Boolean = Not (Not shift AndAlso Not alt)

        ' ctrl & alt is select for visibility
        Dim startDragSelect As Boolean = (ctrl AndAlso alt) OrElse Not isSelectAction

        ' chosen pt of -1 means nothing was found close
        If chosenPt.First = -1 AndAlso startDragSelect AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
            ' A drag box starts only when no point lies within the 4-pixel pick distance and
            ' no modifier, Ctrl alone or Ctrl+Alt is held. A press on a point is left to MouseUp for
            ' single-point picking.
            _dragSelecting = True
            ' Start and current corners are set equal, giving a zero-size box; Invalidate forces a
            ' repaint with the new drag state.
            _dragSelInitPt = e.Location
            _dragSelCurrPt = _dragSelInitPt
            chrtPareto.Invalidate()
        End If
    End Sub


    ''' <summary>
    ''' The early exit means the box update, the tooltip and the interaction toggle below run only
    ''' while the left button is held.
    ''' </summary>
    Private Sub chrtPareto_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chrtPareto.MouseMove
        ' only interested in left mouse, ignore right (context menu) mouse
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

        ' While a box is being dragged, only its moving corner is tracked; point hit-testing is
        ' skipped.
        If _dragSelecting Then
            _dragSelCurrPt = e.Location
            chrtPareto.Invalidate()
        Else
            ' There's a rather large screen pixel allowance for ``mouse proximity''.
            Dim chosenPt As Pair(Of Integer, Integer) = Me.GetChosenPoint(Me.PointToClient(Control.MousePosition), 4)

            ' The chart's own mouse interaction stays enabled only when no point is near. Over a
            ' point it is switched off so the chart does not start its own mouse handling there.
            ' The property is written only when its value changes.
            Dim interactionEnabled As Boolean = chosenPt.First < 0 OrElse chosenPt.Second < 0
            If interactionEnabled <> chrtPareto.Interaction.Enabled Then _
                chrtPareto.Interaction.Enabled = interactionEnabled

            If interactionEnabled Then
                ' No point under the mouse, so set tooltip to blank
                toolTip.SetToolTip(chrtPareto, Nothing)
            Else
                ' Both indices are non-negative here, and they index the configurations in the
                ' same order as the chart's series and points.
                Dim resp As SOSUpgradeConfiguration = _visSeriesInfo(chosenPt.First).Second(chosenPt.Second)
                Dim tipText As String = BuildResponseFitnessTable(resp)
                toolTip.SetToolTip(chrtPareto, tipText)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides from the drag state and the modifiers held at release time whether this release does
    ''' a box select, a visibility filter or a single-point pick.
    ''' </summary>
    Private Sub chrtPareto_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chrtPareto.MouseUp
        ' only interested in left mouse, ignore right (context menu) mouse
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

        ' A drag counts only when a box was started and its corner moved; a click without moving
        ' falls through to single-point picking.
        Dim dragging As Boolean = _dragSelecting AndAlso _dragSelCurrPt <> _dragSelInitPt AndAlso e.Button = Windows.Forms.MouseButtons.Left
        _dragSelecting = False
        chrtPareto.Invalidate()

        Dim ctrl As Boolean = Control.ModifierKeys And Keys.Control
        Dim alt As Boolean = Control.ModifierKeys And Keys.Alt
        Dim shift As Boolean = Control.ModifierKeys And Keys.Shift

        ' True for the non-select actions (Rotate, Zoom Area, Scale, Translate), so the
        ' single-pick branch below runs only in the three modes whose names contain "Select".
        Dim isSelectAction As Boolean = Not GetAction().Contains("Select")

        ' ctrl & alt together is select for visibility, any other drag selects
        Dim isBoxSelectAction As Boolean = dragging AndAlso (Not alt OrElse Not ctrl)

        ' The box's final corner is taken from the release position, not the last move.
        If dragging Then _dragSelCurrPt = e.Location

        If isBoxSelectAction Then
            If _dragSelCurrPt <> _dragSelInitPt Then

                ' No Ctrl gives exclusive selection, which replaces the current one; Ctrl adds to
                ' it.
                SelectAllInBox(GetNormalizedRectangle(_dragSelCurrPt, _dragSelInitPt), Not ctrl)
            End If
        ElseIf dragging Then
            If _dragSelCurrPt <> _dragSelInitPt Then

                ' Reached only for a Ctrl+Alt drag; it replaces the visibility filter with the
                ' points inside the box.
                VisFilterAllInBox(GetNormalizedRectangle(_dragSelCurrPt, _dragSelInitPt))
            End If
        ElseIf Not isSelectAction Then
            ' This pick uses the release location in chart coordinates with the same 4-pixel
            ' distance.
            Dim chosenPt As Pair(Of Integer, Integer) = Me.GetChosenPoint(e.Location, 4)

            Dim respSet As SOSUpgradeConfiguration = Nothing

            mySelFilter.BeginUpdate()
            ' Tracks whether selection listeners need notifying. Example: with nothing selected, a
            ' click on empty space leaves changed False, so EndUpdate reports no change.
            Dim changed As Boolean = False

            Try
                ' Without Ctrl a click replaces the selection, so the old entries are cleared
                ' first; with Ctrl the picked point is added to them.
                If Not ctrl Then
                    changed = mySelFilter.Configurations.Count > 0
                    mySelFilter.Clear()
                End If

                If chosenPt.First >= 0 AndAlso chosenPt.Second >= 0 Then
                    respSet = _visSeriesInfo(chosenPt.First).Second(chosenPt.Second)
                    mySelFilter.Add(respSet)
                    changed = True
                End If
            Finally
                ' In Finally so the filter's update batch is always closed, even if adding the
                ' point throws.
                mySelFilter.EndUpdate(changed)
            End Try

            If respSet IsNot Nothing Then
                ' _ser2SRIMap gives the solver run that owns the picked point's series.
                Dim runinfo As SolverRunInfo = _ser2SRIMap(chosenPt.First)

                ' The filter is registered once; after that, changes to its contents reach the
                ' view manager through the same instance.
                If Not myViewMgr.SelectionFilters.Contains(mySelFilter) Then
                    myViewMgr.SelectionFilters.Add(mySelFilter)
                End If

                myViewMgr.CurrentSolution(runinfo, -1) = respSet

            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the same rectangle whatever the drag direction. Example: (120,40) and (80,90) give x
    ''' 80, y 40, width 40, height 50.
    ''' </summary>
    Private Function GetNormalizedRectangle(ByVal pt1 As Point, ByVal pt2 As Point) As Rectangle
        Dim rect As New Rectangle( _
            Math.Min(pt1.X, pt2.X), _
            Math.Min(pt1.Y, pt2.Y), _
            Math.Abs(pt2.X - pt1.X), _
            Math.Abs(pt2.Y - pt1.Y))
        Return rect
    End Function

    ''' <summary>
    ''' Builds the point tooltip as an HTML-like table: a header row with the evaluation number,
    ''' then one row per response-function group with its transformed fitness value.
    ''' </summary>
    Private Function BuildResponseFitnessTable(ByVal forRespSet As ResponseSet) As String
        ' Add lines to the tooltip about the response function fitnesses for this
        ' configuration.

        Dim respFuncGrps As Common.Collections.IReadOnlyList(Of ResponseFunctionGroup) = myViewMgr.AllResponseFunctionGroups
        Dim numGrps As Integer = respFuncGrps.Count

        ' With no groups the tooltip text is empty.
        If numGrps = 0 Then Return String.Empty

        ' Each group's value is looked up by its GetTypeAndIDString key, so the set must hold an
        ' entry for every group.
        Dim respValues As Common.Collections.IReadOnlyDictionary(Of String, Double) = forRespSet.TransformedResponses


        ' 1000 characters is only the starting capacity; the builder grows as rows are added.
        Dim buf As New Text.StringBuilder("<table border=""", 1000)

        buf.Append(0) ' Border size
        buf.AppendLine(""" cellpadding=""3"">")

        ' Add the configuration ID
        buf.Append("<tr><td colspan=""3"">").Append("Configuration ").Append(forRespSet.EvaluationNumber).Append(":")
        buf.AppendLine("</td></tr>")

        For Each grp As ResponseFunctionGroup In respFuncGrps
            Dim grpName As String = grp.StringID

            ' Angle brackets in group names are escaped so a name cannot break the table markup.
            grpName = grpName.Replace("<", "&lt;")
            grpName = grpName.Replace(">", "&gt;")

            ' Each group row has three cells: an empty first cell, the group label and the value.
            buf.Append("<tr><td>").Append(String.Empty).Append("</td><td>")
            buf.Append("Group """).Append(grpName).Append(""" Fitness").AppendLine("</td><td>")
            buf.Append(respValues(grp.GetTypeAndIDString()))
            buf.AppendLine("</td></tr>")

        Next

        buf.Append("</table>")

        Return buf.ToString()
    End Function

    ''' <summary>
    ''' Makes the visibility filter exactly the configurations whose projected screen position lies
    ''' inside the box; earlier contents are always cleared first.
    ''' </summary>
    Private Sub VisFilterAllInBox(ByVal box As Rectangle)
        Dim cdata As Chart3DData = chrtPareto.ChartGroups(0).ChartData

        mySelVisFilter.BeginUpdate()
        mySelVisFilter.Clear()

        Dim currPt As Point

        ' Series iSer in _visSeriesInfo and in the chart's SeriesCollection must describe the same
        ' points in the same order, because point iPt of one is matched to configuration iPt of
        ' the other.
        For iSer As Int32 = 0 To _visSeriesInfo.Count - 1
            Dim infoPair As Pair(Of SolutionDisplayProperties, List(Of SOSUpgradeConfiguration)) = _visSeriesInfo(iSer)
            Dim pts As Chart3DPointSeries = cdata.SetPoint.SeriesCollection(iSer)

            For iPt As Int32 = 0 To infoPair.Second.Count - 1
                Dim gdPt As Chart3DPoint = pts(iPt)

                ' Reset before each projection so no coordinates carry over from the previous
                ' point.
                currPt = New Point(-1, -1)
                ' Projects the 3-D data point to 2-D chart pixel coordinates, which is the space
                ' the mouse box is in.
                cdata.DataCoordToCoord(gdPt.X, gdPt.Y, gdPt.Z, currPt.X, currPt.Y)

                If box.Contains(currPt) Then mySelVisFilter.Add(infoPair.Second(iPt))
            Next
        Next

        ' Listeners are always told of a change here, because the filter was cleared and refilled.
        mySelVisFilter.EndUpdate(True)

        ' A non-empty result is registered once; an empty result unregisters the filter instead of
        ' leaving an empty one in place.
        If mySelVisFilter.Configurations.Count > 0 Then
            If Not myViewMgr.VisibilityFilters.Contains(mySelVisFilter) Then
                myViewMgr.VisibilityFilters.Add(mySelVisFilter)
            End If
        Else
            myViewMgr.VisibilityFilters.Remove(mySelVisFilter)
        End If
    End Sub

    ''' <summary>
    ''' Selects every point whose projected position falls inside the box. Exclusive mode clears the
    ''' old selection first; otherwise hits are added to it. It does nothing before any series info
    ''' exists.
    ''' </summary>
    Private Sub SelectAllInBox(ByVal box As Rectangle, ByVal exclusive As Boolean)
        If _visSeriesInfo Is Nothing Then Exit Sub

        ' Points are projected the same way as in VisFilterAllInBox, so the same series and point
        ' order rules apply.
        Dim cdata As Chart3DData = chrtPareto.ChartGroups(0).ChartData

        mySelFilter.BeginUpdate()

        If exclusive Then mySelFilter.Clear()

        Dim currPt As Point

        For iSer As Int32 = 0 To _visSeriesInfo.Count - 1
            Dim infoPair As Pair(Of SolutionDisplayProperties, List(Of SOSUpgradeConfiguration)) = _visSeriesInfo(iSer)
            Dim pts As Chart3DPointSeries = cdata.SetPoint.SeriesCollection(iSer)

            For iPt As Int32 = 0 To infoPair.Second.Count - 1
                Dim gdPt As Chart3DPoint = pts(iPt)

                currPt = New Point(-1, -1)
                cdata.DataCoordToCoord(gdPt.X, gdPt.Y, gdPt.Z, currPt.X, currPt.Y)

                If box.Contains(currPt) Then mySelFilter.Add(infoPair.Second(iPt))
            Next
        Next

        ' Always reports a change, even if the box caught nothing new.
        mySelFilter.EndUpdate(True)

        ' An empty selection removes the filter from the view manager; a non-empty one makes sure
        ' it is registered once.
        If mySelFilter.Configurations.Count > 0 Then
            If Not myViewMgr.SelectionFilters.Contains(mySelFilter) Then
                myViewMgr.SelectionFilters.Add(mySelFilter)
            End If
        Else
            myViewMgr.SelectionFilters.Remove(mySelFilter)
        End If
    End Sub

End Class
