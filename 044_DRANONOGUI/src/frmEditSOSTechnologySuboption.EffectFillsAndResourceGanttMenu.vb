' Fills constraint effect grids by copying one cell's value along a row or down later
' implementation rows, drags and resizes bars on the resource Gantt chart, and reacts when the
' suboption reports changed effect modifiers. Every fill routine takes a grid, a label for its
' undo text, a usableFunc predicate on grid (row, column) coordinates and an effSub setter, and it
' writes all of its cells into one undo pack. Each modifier write raises a change event on
' mySuboption, which the handlers below turn into a grid repaint, a NeedsChecks flag and an
' UndoStack push. When _strikeCell is set, it replaces the grid cursor as the source cell. The
' mouse-move and context-menu handlers share _currBar, _lastMousePos and the _moving/_sizing
' flags.
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1Common.Chart
Imports C1.Win.C1SplitContainer
Imports C1.Win.C1SuperTooltip
Imports C1.Win.C1Command
Imports Common.Undoing
Imports Common.Collections
Imports Common.Util.UtilFuncs

Partial Public Class frmEditSOSTechnologySuboption
       Inherits TMOSOSForm

#Region "(Grid) Selection support"

#Region "SOS Properties"

#End Region

#End Region

#Region "Constraint Tab"

#Region "Effects"

#Region "Filling Grids"

#End Region

#Region "Event Handlers"

       ''' <summary>
       ''' The sustainment, implementation and salvage setters share the NArySub(Of Constraint,
       ''' Date, Date, IUndoPack, Double) shape, so a fill routine can be pointed at any of the
       ''' three modifier properties; each write is recorded in the supplied undo pack.
       ''' </summary>
       Private Sub SetConSustEffect(con As Constraint, implDt As Date, atDt As Date, undos As IUndoPack, value As Double)
           mySuboption.ConstraintSustainmentValueModifier(con, implDt, atDt, undos) = value
       End Sub

       Private Sub SetConImplEffect(con As Constraint, implDt As Date, atDt As Date, undos As IUndoPack, value As Double)
           mySuboption.ConstraintImplementationValueModifier(con, implDt, atDt, undos) = value
       End Sub

       Private Sub SetConSalvEffect(con As Constraint, implDt As Date, atDt As Date, undos As IUndoPack, value As Double)
           mySuboption.ConstraintSalvageValueModifier(con, implDt, atDt, undos) = value
       End Sub

       ''' <summary>
       ''' Copies the source cell into every later use date of the same implementation row. For
       ''' example, with five timeframe dates and the source at use index 1, indexes 2 to 4 are
       ''' visited, and each is checked at grid column index + Cols.Fixed before being written.
       ''' </summary>
       Private Sub FillConEffRight(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim currRow As Integer = fromGrid.Row, currCol As Integer = fromGrid.Col
           ' _strikeCell holds the row in First and the column in Second, and it takes precedence
           ' over the grid's current cell.
           If _strikeCell IsNot Nothing Then
               currRow = _strikeCell.First
               currCol = _strikeCell.Second
           End If
           ' Fixed header rows and columns hold dates, not effect values, so they cannot be a
           ' source.
           If currRow < fromGrid.Rows.Fixed OrElse currCol < fromGrid.Cols.Fixed Then Exit Sub
           Dim sel As CellRange = fromGrid.Selection
           ' Only a single-cell selection is filled; selecting a range of cells aborts the fill.
           If sel.r2 <> sel.r1 OrElse sel.c2 <> sel.c1 Then Exit Sub

           Dim con As SOSConstraint = GetSelectedConstraint()
           ' Nothing is written when no constraint is selected or the suboption has no effect
           ' matrix for it.
           If con Is Nothing OrElse mySuboption.ConstraintEffects(con) Is Nothing Then Exit Sub

           Dim implDt As Date = GetImplDate(fromGrid, currRow)
           Dim useDt As Date = GetUseDate(fromGrid, currCol)

           ' The cell must hold a boxed Double for DirectCast to succeed.
           Dim val As Double = DirectCast(fromGrid(currRow, currCol), Double)

           Dim dates As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe()

           ' A new undo pack is created only when the caller passes none, so FillConEffBoth gets
           ' one entry for both directions.
           If undos Is Nothing Then undos = New UndoPack("Fill " & effType & " effect value " & val & " from " & implDt.ToShortDateString & ", " & useDt.ToShortDateString & " of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & " to the right.")

           ' A timeframe index maps to a grid column by adding Cols.Fixed, so the grid columns
           ' must follow timeframe order.
           For i As Integer = dates.IndexOf(useDt) + 1 To dates.Count - 1
               If usableFunc(currRow, i + fromGrid.Cols.Fixed) Then
                   effSub(con, implDt, dates(i), undos, val)
               End If

               currCol += 1
           Next
       End Sub

       ''' <summary>
       ''' Mirrors FillConEffRight, walking backward from the use date just before the source down
       ''' to the first timeframe date.
       ''' </summary>
       Private Sub FillConEffLeft(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim currRow As Integer = fromGrid.Row, currCol As Integer = fromGrid.Col
           If _strikeCell IsNot Nothing Then
               currRow = _strikeCell.First
               currCol = _strikeCell.Second
           End If
           If currRow < fromGrid.Rows.Fixed OrElse currCol < fromGrid.Cols.Fixed Then Exit Sub
           Dim sel As CellRange = fromGrid.Selection
           If sel.r2 <> sel.r1 OrElse sel.c2 <> sel.c1 Then Exit Sub

           Dim con As SOSConstraint = GetSelectedConstraint()
           If con Is Nothing OrElse mySuboption.ConstraintEffects(con) Is Nothing Then Exit Sub

           Dim implDt As Date = GetImplDate(fromGrid, currRow)
           Dim useDt As Date = GetUseDate(fromGrid, currCol)

           Dim val As Double = DirectCast(fromGrid(currRow, currCol), Double)

           Dim dates As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe()

           If undos Is Nothing Then undos = New UndoPack("Fill " & effType & " effect value " & val & " from " & implDt.ToShortDateString & ", " & useDt.ToShortDateString & " of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & " to the left.")

           For i As Integer = dates.IndexOf(useDt) - 1 To 0 Step -1
               If usableFunc(currRow, i + fromGrid.Cols.Fixed) Then effSub(con, implDt, dates(i), undos, val)
           Next
       End Sub

       ''' <summary>
       ''' The undo label uses the grid's own Row and Col rather than _strikeCell; each direction
       ''' then repeats its own source-cell and selection checks.
       ''' </summary>
       Private Sub FillConEffBoth(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim con As SOSConstraint = GetSelectedConstraint()
           If con Is Nothing OrElse mySuboption.ConstraintEffects(con) Is Nothing Then Exit Sub

           Dim implDt As Date = GetImplDate(fromGrid, fromGrid.Row)
           Dim useDt As Date = GetUseDate(fromGrid, fromGrid.Col)

           Dim val As Double = DirectCast(fromGrid(fromGrid.Row, fromGrid.Col), Double)

           If undos Is Nothing Then undos = New UndoPack("Fill " & effType & " effect value " & val & " from " & implDt.ToShortDateString & ", " & useDt.ToShortDateString & " of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & " in both directions.")

           ' Both directions receive the same undo pack, so one undo reverts the whole two-way
           ' fill.
           FillConEffLeft(fromGrid, effType, usableFunc, effSub, undos)
           FillConEffRight(fromGrid, effType, usableFunc, effSub, undos)
       End Sub

       ''' <summary>
       ''' A Date.MinValue use date for the chosen column sends the fill to the whole source row;
       ''' any real date sends it to the selected cells instead.
       ''' </summary>
       Private Sub FillConEffDownOffset(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim currCol As Integer = fromGrid.Col
           If _strikeCell IsNot Nothing Then
               currCol = _strikeCell.Second
           End If
           If GetUseDate(fromGrid, currCol) = Date.MinValue Then
               FillConEffRowDownOffset(fromGrid, effType, usableFunc, effSub, undos)
           Else
               FillConEffSelectionDownOffset(fromGrid, effType, usableFunc, effSub, undos)
           End If
       End Sub

       ''' <summary>
       ''' For every usable cell in the source implementation row, copies its value diagonally: both
       ''' the implementation index and the use index step up by one until either passes the end.
       ''' For example, with tf = 1 and a value at use index 2, the writes go to (2,3), (3,4) and so
       ''' on.
       ''' </summary>
       Private Sub FillConEffRowDownOffset(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim con As SOSConstraint = GetSelectedConstraint()
           If con Is Nothing OrElse mySuboption.ConstraintEffects(con) Is Nothing Then Exit Sub

           Dim dates As IReadOnlySortedIndexSet(Of Date) = Me.mySOS.EnumerateTimeframe()

           Dim currRow As Integer = fromGrid.Row
           If _strikeCell IsNot Nothing Then
               currRow = _strikeCell.First
           End If
           Dim implDt As Date = GetImplDate(fromGrid, currRow)

           If undos Is Nothing Then undos = New UndoPack("Fill all " & effType & " effects from " & implDt.ToShortDateString & " of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & " down diagonally.")

           ' tf is the source row's timeframe index, and its grid row is tf + Rows.Fixed.
           Dim tc As Integer = dates.Count(), tf As Integer = dates.IndexOf(implDt)
           Dim rf As Integer = fromGrid.Rows.Fixed, cf As Integer = fromGrid.Cols.Fixed
           ' Despite its name, row counts use-date indexes, which are grid columns after adding
           ' cf.
           For row As Integer = 0 To tc - 1
               If usableFunc(tf + rf, row + cf) Then
                   Dim val As Double = DirectCast(fromGrid(tf + rf, row + cf), Double)

                   Dim idx As Integer = tf + 1
                   Dim col As Integer = row + 1
                   ' The diagonal ends when either the implementation index or the use index runs
                   ' off the timeframe.
                   While col < tc AndAlso idx < tc
                       If usableFunc(idx + rf, col + cf) Then
                           effSub(con, dates(idx), dates(col), undos, val)
                       End If

                       col += 1
                       idx += 1
                   End While
               End If
           Next
       End Sub

       ''' <summary>
       ''' Copies each selected cell of a one-row selection diagonally down and to the right. rowIdx
       ''' starts at the source's own index, so the first write stores the source value back into
       ''' its own cell. For example, selecting use columns for indexes 3 and 4 on implementation
       ''' index 1 writes (1,3), (2,4), (3,5) and so on for the first, and (1,4), (2,5) and so on
       ''' for the second.
       ''' </summary>
       Private Sub FillConEffSelectionDownOffset(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim con As SOSConstraint = GetSelectedConstraint()
           If con Is Nothing OrElse mySuboption.ConstraintEffects(con) Is Nothing Then Exit Sub

           Dim dates As IReadOnlySortedIndexSet(Of Date) = Me.mySOS.EnumerateTimeframe()

           Dim sel As CellRange = fromGrid.Selection
           ' The selection may span several columns but only one row.
           If sel.r1 <> sel.r2 Then Exit Sub

           Dim rf As Integer = fromGrid.Rows.Fixed, cf As Integer = fromGrid.Cols.Fixed
           Dim currRow As Integer = sel.r1
           ' A selection that starts in a fixed header row has no implementation date to copy
           ' from.
           If currRow < rf Then Exit Sub

           If undos Is Nothing Then undos = New UndoPack("Fill selected " & effType & " effect values of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & " down diagonally.")

           For col As Integer = sel.c1 To sel.c2
               Dim toDate As Date = GetUseDate(fromGrid, col)
               Dim fromDate As Date = GetImplDate(fromGrid, currRow)

               Dim value As Double = DirectCast(fromGrid(currRow, col), Double)
               Dim tc As Integer = dates.Count, rowIdx As Integer = dates.IndexOf(fromDate), colIdx As Integer = dates.IndexOf(toDate)
               While rowIdx < tc AndAlso colIdx < tc
                   If usableFunc(rowIdx + rf, colIdx + cf) Then
                       effSub(con, dates(rowIdx), dates(colIdx), undos, value)
                   End If

                   rowIdx += 1
                   colIdx += 1
               End While
           Next
       End Sub

       ''' <summary>
       ''' For every usable cell in the source row, copies its value straight down the same use
       ''' column through all later implementation dates. In this routine the loop variable row is a
       ''' use index and col is an implementation index.
       ''' </summary>
       Private Sub FillConEffRowDownStraight(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim con As SOSConstraint = GetSelectedConstraint()
           If con Is Nothing OrElse mySuboption.ConstraintEffects(con) Is Nothing Then Exit Sub

           Dim dates As IReadOnlySortedIndexSet(Of Date) = Me.mySOS.EnumerateTimeframe()

           Dim currRow As Integer = fromGrid.Row
           If _strikeCell IsNot Nothing Then
               currRow = _strikeCell.First
           End If
           Dim implDt As Date = GetImplDate(fromGrid, currRow)

           If undos Is Nothing Then undos = New UndoPack("Fill all " & effType & " effects from " & implDt.ToShortDateString & " of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & " down straight.")

           Dim tc As Integer = dates.Count, rf As Integer = fromGrid.Rows.Fixed, cf As Integer = fromGrid.Cols.Fixed
           Dim tf As Integer = dates.IndexOf(implDt)
           For row As Integer = 0 To tc - 1
               If usableFunc(tf + rf, row + cf) Then
                   Dim value As Double = DirectCast(fromGrid(tf + rf, row + cf), Double)
                   ' The loop starts at tf, so the source cell is rewritten with its own value
                   ' before the rows below it.
                   For col As Integer = tf To tc - 1
                       If usableFunc(col + rf, row + cf) Then effSub(con, dates(col), dates(row), undos, value)
                   Next
               End If
           Next
       End Sub

       ''' <summary>
       ''' Same straight-down copy as FillConEffRowDownStraight, but only for the columns of a
       ''' one-row selection.
       ''' </summary>
       Private Sub FillConEffSelectionDownStraight(fromGrid As C1FlexGrid, effType As String, usableFunc As BinaryFunction(Of Boolean, Integer, Integer), effSub As NArySub(Of Constraint, Date, Date, IUndoPack, Double), Optional undos As IUndoPack = Nothing)
           Dim con As SOSConstraint = GetSelectedConstraint()
           If con Is Nothing OrElse mySuboption.ConstraintEffects(con) Is Nothing Then Exit Sub

           Dim dates As IReadOnlySortedIndexSet(Of Date) = Me.mySOS.EnumerateTimeframe()

           Dim sel As CellRange = fromGrid.Selection
           If sel.r1 <> sel.r2 Then Exit Sub

           Dim rf As Integer = fromGrid.Rows.Fixed, cf As Integer = fromGrid.Cols.Fixed
           Dim currRow As Integer = sel.r1
           If currRow < rf Then Exit Sub

           If undos Is Nothing Then undos = New UndoPack("Fill " & effType & " effect values of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & " down straight.")

           Dim tc As Integer = dates.Count
           For col As Integer = sel.c1 To sel.c2
               Dim toDate As Date = GetUseDate(fromGrid, col)
               Dim fromDate As Date = GetImplDate(fromGrid, currRow)

               Dim value As Double = DirectCast(fromGrid(currRow, col), Double)
               Dim rowIdx As Integer = dates.IndexOf(toDate)
               ' The loop starts one past the source's implementation index, so the source cell
               ' itself is not rewritten.
               For i As Integer = dates.IndexOf(fromDate) + 1 To tc - 1
                   If usableFunc(i + rf, rowIdx + cf) Then
                       effSub(con, dates(i), dates(rowIdx), undos, value)
                   End If
               Next
           Next
       End Sub

#End Region

#End Region

#End Region

#Region "Resource Tab"

#Region "Gantt Mouse"

       ''' <summary>
       ''' Runs only while no modifier key is held. While moving, both ends of _currBar shift by the
       ''' date difference between this pointer position and the last one. While sizing, only the
       ''' grabbed edge shifts. Otherwise the bar under the pointer is hit-tested so the cursor can
       ''' signal a resizable edge.
       ''' </summary>
       Private Sub gntResMods_MouseMove(sender As Object, e As MouseEventArgs) Handles gntResMods.MouseMove
           If ModifierKeys = Keys.None Then
               Dim startDt As Date = StartDate
               Dim endDt As Date = EndDate
               Me.Cursor = Cursors.Default
               ' changed compares against the press position, so _moved, _sized and _created tell
               ' whether the pointer has left the point where the button went down.
               Dim changed As Boolean = _mouseDownPos <> e.Location
               If _moving Then
                   _moved = changed
                   Dim group As ChartGroup = gntResMods.ChartGroups(0)
                   Dim pos As Point = e.Location
                   If pos <> _lastMousePos Then
                       Dim xVal As Single = 0
                       Dim yVal As Single = 0
                       Dim lastYVal As Single = 0
                       ' Dates lie on the chart's Y data axis as OLE Automation values, so only
                       ' the converted Y is used; xVal is simply overwritten.
                       group.CoordToDataCoord(pos.X, pos.Y, xVal, yVal)
                       group.CoordToDataCoord(_lastMousePos.X, _lastMousePos.Y, xVal, lastYVal)
                       Dim delta As TimeSpan = Date.FromOADate(yVal) - Date.FromOADate(lastYVal)
                       Dim series As ChartDataSeries = group.ChartData.SeriesList(_currBar.Data.Series)
                       Dim pt As Integer = _currBar.Data.Point
                       Dim newStart As Date = CDate(series.Y(pt)) + delta
                       Dim newEnd As Date = CDate(series.Y1(pt)) + delta
                       ' A move that would push either end outside StartDate..EndDate is dropped
                       ' whole, which keeps the bar's length unchanged. For example, a +2 day
                       ' delta on a bar ending one day before EndDate leaves the bar where it was.
                       If newStart >= startDt AndAlso newEnd <= endDt Then
                           series.Y(pt) = newStart
                           series.Y1(pt) = newEnd
                       End If
                   End If
               ElseIf _sizing Then
                   _sized = changed
                   _created = changed
                   Dim group As ChartGroup = gntResMods.ChartGroups(0)
                   Dim pos As Point = e.Location
                   Dim series As ChartDataSeries = group.ChartData.SeriesList(_currBar.Data.Series)
                   Dim pt As Integer = _currBar.Data.Point
                   Dim otherEdge As Date = Date.MinValue
                   Dim cmp As CompareFunc = Nothing
                   Dim edgeData As ChartDataArray = Nothing
                   ' Grabbing the left edge edits the start (Y), which must stay before the end;
                   ' grabbing the right edge edits the end (Y1), which must stay after the start.
                   If _currBar.Location = BarLocation.LeftEdge Then
                       edgeData = series.Y
                       otherEdge = CDate(series.Y1(pt))
                       cmp = Function(d1 As Date, d2 As Date) Less(d1, d2)
                   ElseIf _currBar.Location = BarLocation.RightEdge Then
                       edgeData = series.Y1
                       otherEdge = CDate(series.Y(pt))
                       cmp = Function(d1 As Date, d2 As Date) Greater(d1, d2)
                   End If
                   Dim xVal As Single = 0
                   Dim yVal As Single = 0
                   Dim lastYVal As Single = 0
                   group.CoordToDataCoord(pos.X, pos.Y, xVal, yVal)
                   group.CoordToDataCoord(_lastMousePos.X, _lastMousePos.Y, xVal, lastYVal)
                   Dim delta As TimeSpan = Date.FromOADate(yVal) - Date.FromOADate(lastYVal)
                   Dim newEdge As Date = CDate(edgeData(pt)) + delta
                   ' The strict comparison keeps the bar longer than zero, and the edge must also
                   ' stay within StartDate..EndDate.
                   If newEdge >= startDt AndAlso newEdge <= endDt AndAlso cmp(newEdge, otherEdge) Then
                       edgeData(pt) = newEdge
                   End If
               Else
                   ' The SizeWE cursor appears when the pointer is over a bar but lies left or
                   ' right of the rectangle returned by GetOutlineRectangle.
                   Dim bar As ExtendedGanttChart.BarData = gntResMods.BarHitTest(e.X, e.Y, 0)
                   If bar IsNot Nothing Then
                       Dim outline As Rectangle = GetOutlineRectangle(bar.Series, bar.Point)
                       If e.X > outline.X + outline.Width Then
                           Me.Cursor = Cursors.SizeWE
                       ElseIf e.X < outline.X Then
                           Me.Cursor = Cursors.SizeWE
                       End If
                   End If
               End If
               ' Storing the position on every move makes each delta incremental; a move that is
               ' rejected still advances this reference point.
               _lastMousePos = e.Location
               gntResMods.Refresh()
           End If
       End Sub

       ''' <summary>
       ''' Less and Greater are wrapped by the lambdas in the sizing branch to build the CompareFunc
       ''' for each edge.
       ''' </summary>
       Private Shared Function Less(d1 As Date, d2 As Date) As Boolean
           Return d1 < d2
       End Function

       Private Shared Function Greater(d1 As Date, d2 As Date) As Boolean
           Return d1 > d2
       End Function

#End Region

#Region "ToolStrip"

#Region "Context Menu"

#Region "Context Menu Opening"

       ''' <summary>
       ''' Items that act on a bar need _currBar. Adding a range needs the pointer inside the plot
       ''' area, over a series, and not on a bar. The copy-down items need either the pointer over a
       ''' series label or a current bar.
       ''' </summary>
       Private Sub cmsResGantt_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsResGantt.Opening
           cmsItemResFillLeft.Enabled = (_currBar IsNot Nothing)
           cmsItemResFillRight.Enabled = (_currBar IsNot Nothing)
           cmsItemResFillBoth.Enabled = (_currBar IsNot Nothing)
           cmsItemResDeleteRange.Enabled = (_currBar IsNot Nothing)
           cmsItemResEditRng.Enabled = (_currBar IsNot Nothing)

           Dim seriesIdx As Integer = GetResModGanttSeriesIndex(_lastMousePos.Y)
           Dim plotArea As PlotArea = gntResMods.ChartArea.PlotArea
           ' The area left of the plot area holds the series labels.
           Dim isLbl As Boolean = _lastMousePos.X < plotArea.Location.X
           Dim isArea As Boolean = New Rectangle(plotArea.Location, plotArea.Size).Contains(_lastMousePos)

           cmsItemResAddRng.Enabled = isArea AndAlso seriesIdx >= 0 AndAlso _currBar Is Nothing
           ' AndAlso binds tighter than OrElse, so this evaluates as (isLbl AndAlso seriesIdx >=
           ' 0) OrElse a bar is current.
           cmsItemResCopyDownOffset.Enabled = isLbl AndAlso seriesIdx >= 0 OrElse _currBar IsNot Nothing
           cmsItemResCopyDownStraight.Enabled = isLbl AndAlso seriesIdx >= 0 OrElse _currBar IsNot Nothing
       End Sub

#End Region

       Private Sub cmsItemResFillRight_Click(sender As Object, e As EventArgs) Handles cmsItemResFillRight.Click
           Dim bar As BarInfo = _currBar
           If bar Is Nothing Then Exit Sub
       End Sub

       Private Sub cmsItemResFillLeft_Click(sender As Object, e As EventArgs) Handles cmsItemResFillLeft.Click
           Dim bar As BarInfo = _currBar
           If bar Is Nothing Then Exit Sub
       End Sub

       Private Sub cmsItemResFillBoth_Click(sender As Object, e As EventArgs) Handles cmsItemResFillBoth.Click
           Dim bar As BarInfo = _currBar
           If bar Is Nothing Then Exit Sub
       End Sub

       Private Sub cmsItemResCopyDownOffset_Click(sender As Object, e As EventArgs) Handles cmsItemResCopyDownOffset.Click
       End Sub

       Private Sub cmsItemResCopyDownStraight_Click(sender As Object, e As EventArgs) Handles cmsItemResCopyDownStraight.Click
           Dim series As Integer = GetResModGanttSeriesIndex(_lastMousePos.Y)

       End Sub

       Private Sub DeleteCurrentTask()
           Dim bar As BarInfo = _currBar
           If bar Is Nothing Then Exit Sub
       End Sub

       Private Sub cmsItemResDeleteRange_Click(sender As Object, e As EventArgs) Handles cmsItemResDeleteRange.Click
           DeleteCurrentTask()
       End Sub

       Private Sub cmsItemResEditRng_Click(sender As Object, e As EventArgs) Handles cmsItemResEditRng.Click
           Dim bar As BarInfo = _currBar
           If bar Is Nothing Then Exit Sub

           EditTask(bar.Data)
       End Sub

       Private Sub cmsItemResRngClear_Click(sender As Object, e As EventArgs) Handles cmsItemResRngClear.Click
       End Sub

       ''' <summary>
       ''' Double-clicking a bar and the edit menu item both pass the bar's data to EditTask.
       ''' </summary>
       Private Sub gntResMods_BarMouseDoubleClick(sender As Object, args As BarMouseEventArgs) Handles gntResMods.BarMouseDoubleClick
           EditTask(args.BarData)
       End Sub

       Private Sub EditTask(toEdit As ExtendedGanttChart.BarData)
       End Sub

#End Region

#Region "ToolStripButtons"

#Region "Mode Changing"

#End Region

#End Region

#End Region

#End Region

#Region "Constraint Effects Tab"

#Region "Event Handlers"

       ''' <summary>
       ''' The grid is repainted only when the change concerns the currently selected constraint,
       ''' but every change sets NeedsChecks and pushes the event's undo pack.
       ''' </summary>
       Private Sub mySuboption_ChangedConstraintSalvageValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) Handles mySuboption.ChangedConstraintSalvageValueModifier
           If GetSelectedConstraint() Is args.Entity Then
               gridConSalvEffs.Invalidate()
           End If

           Me.NeedsChecks = True
           UndoStack.Push(args.UndoPack)
       End Sub

       Private Sub mySuboption_ChangedConstraintImplementationValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) Handles mySuboption.ChangedConstraintImplementationValueModifier
           If GetSelectedConstraint() Is args.Entity Then
               gridConImplEffs.Invalidate()
           End If

           Me.NeedsChecks = True
           UndoStack.Push(args.UndoPack)
       End Sub

       Private Sub mySuboption_ChangedConstraintSustainmentValueModifier(sender As TechnologySuboption, args As ChangedEffectMatrixEventArgs(Of Constraint, Double)) Handles mySuboption.ChangedConstraintSustainmentValueModifier
           If GetSelectedConstraint() Is args.Entity Then
               gridConSustEffs.Invalidate()
           End If

           Me.NeedsChecks = True
           UndoStack.Push(args.UndoPack)
       End Sub

#End Region

#End Region

#Region "Constraint Effects Tab"

#Region "Event Handlers"

       ''' <summary>
       ''' The three recover buttons call RecoverPercentage with a fraction: 1 for all, 0 for none,
       ''' or the dialog's percentage divided by 100, so 25 becomes 0.25.
       ''' </summary>
       Private Sub btnRecoverAll_Click(sender As Object, e As EventArgs) Handles btnRecoverAll.Click
           RecoverPercentage(1)
       End Sub

       Private Sub btnRecoverPct_Click(sender As Object, e As EventArgs) Handles btnRecoverPct.Click
           Using pcDlg As New frmGetPercentage
               pcDlg.BindDismissButtons()
               pcDlg.ShowDialog()
               ' When the dialog is closed without OK, no modifier is changed.
               If pcDlg.DialogResult = DialogResult.OK Then
                   RecoverPercentage(pcDlg.Percentage / 100)
               End If
           End Using
       End Sub

       Private Sub btnRecoverNone_Click(sender As Object, e As EventArgs) Handles btnRecoverNone.Click
           RecoverPercentage(0)
       End Sub

       ''' <summary>
       ''' For each implementation date index i, sums ImplementationEffect(dates(i), dates(j)) for j
       ''' from 0 to i and writes that total times pct as the salvage modifier for implementation
       ''' date i at use dates from idx to the end. The baseline suboption starts at i itself; any
       ''' other suboption starts at i + 1. For example, with i = 1, effects of 0.2 and 0.3 and pct
       ''' = 0.5, the value 0.25 is written at (d1,d2) onward, and at (d1,d1) too for the baseline.
       ''' </summary>
       Private Sub RecoverPercentage(pct As Double)
           Dim con As SOSConstraint = GetSelectedConstraint()
           ' EffectsConstraint decides whether the selected constraint takes part at all.
           If con Is Nothing OrElse Not mySuboption.EffectsConstraint(con) Then Exit Sub

           Dim effs As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(con)

           Dim isBase As Boolean = mySuboption Is myOption.MaintainBaselineSuboption

           Dim dates As IReadOnlySortedIndexSet(Of Date) = Me.mySOS.EnumerateTimeframe()

           ' All salvage writes share this one undo pack, so one undo reverts the whole recovery.
           Dim undos As New UndoPack("Recover " & pct * 100 & "% of all implementation effects on " & con.GetTypeAndIDString() & " by " & mySuboption.GetTypeAndIDString(True) & " accrued at each time period.")

           For i As Integer = 0 To dates.Count - 1
               Dim baseTotal As Double = 0
               For j As Integer = 0 To i
                   baseTotal += effs.ImplementationEffect(dates(i), dates(j))
               Next

               Dim idx As Integer = If(isBase, i, i + 1)
               For j As Integer = idx To dates.Count - 1
                   mySuboption.ConstraintSalvageValueModifier(con, dates(i), dates(j), undos) = baseTotal * pct
               Next
           Next
       End Sub

#End Region

#End Region

   End Class
