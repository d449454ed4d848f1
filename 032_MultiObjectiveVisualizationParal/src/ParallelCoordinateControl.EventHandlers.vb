' Handles the control's own interface events: the colour and layout menus, the context menu, the
' two edit grids above and below the axes, parent form resizing, painting, the colour-axis
' drop-down, the filter buttons and the scroll position when children gain focus. Most handlers
' only set or flip a property of the control, and that property's setter does the work. The flags
' the handlers share sit in one BitArray indexed by the Bools enum. Loaded, Redraw, FormResizing
' and LoadingData decide when the cached line image is rebuilt or painted. Two nested panel
' classes pass mouse events on to the control and show the cached line image as their background.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Globalization


Partial Public Class ParallelCoordinateControl
  Inherits System.Windows.Forms.UserControl

#Region "Scale Colors"

#Region "Color Schemes"
  ''' <summary>
  ''' These are the two ends of the gradient scheme. The Primary and Secondary menu items open their
  ''' colour dialogs on these values and write the choice back through GradientSchemeColor1 and
  ''' GradientSchemeColor2.
  ''' </summary>
  Private _gradColor1 As Color = Color.SlateGray
  Private _gradColor2 As Color = Color.White
  Private _secondaryColor As Color = Color.White
#End Region

#End Region

#Region "Model Change Impact"

  ''' <summary>
  ''' This handler serves both background menu items. The dialog opens on the current BackColor, and
  ''' only an OK result changes it.
  ''' </summary>
  Private Sub tsItemBackground_Click(sender As Object, e As EventArgs) Handles tsItemBackground.Click, tsItemPrimaryBkgnd.Click
    Dim cdChg As New ColorDialog() With {.Color = Me.BackColor}
    If cdChg.ShowDialog() = DialogResult.OK Then
      Me.BackColor = cdChg.Color
    End If
  End Sub
  Private Sub tsItemPrimary_Click(sender As Object, e As EventArgs) Handles tsItemPrimary.Click
    Dim cdChg As New ColorDialog() With {.Color = _gradColor1}
    If cdChg.ShowDialog() = DialogResult.OK Then
      Me.GradientSchemeColor1 = cdChg.Color
    End If
  End Sub
  Private Sub tsItemSecondary_Click(sender As Object, e As EventArgs) Handles tsItemSecondary.Click
    Dim cdChg As New ColorDialog() With {.Color = _gradColor2}
    If cdChg.ShowDialog() = DialogResult.OK Then
      Me.GradientSchemeColor2 = cdChg.Color
    End If
  End Sub
  Private Sub tsItemSecondaryBkgnd_Click(sender As Object, e As EventArgs) Handles tsItemSecondaryBkgnd.Click
    Dim cdChg As New ColorDialog() With {.Color = Me.SecondaryBackgroundColor}
    If cdChg.ShowDialog() = DialogResult.OK Then
      Me.SecondaryBackgroundColor = cdChg.Color
    End If
  End Sub
  ''' <summary>
  ''' This only flips the property. The check mark is refreshed from the property each time the
  ''' drop-down opens (see the handler below), so it is never set here.
  ''' </summary>
  Private Sub tsItemBkgdGradient_Click(sender As Object, e As EventArgs) Handles tsItemBkgdGradient.Click
    Me.GradientBackgroundColor = Not Me.GradientBackgroundColor
  End Sub
  Private Sub tsdColor_DropDownOpening(sender As Object, e As EventArgs) Handles tsdColor.DropDownOpening
    tsItemBkgdGradient.Checked = Me.GradientBackgroundColor
  End Sub
  ''' <summary>
  ''' This syncs the check marks from the properties just before the menu shows, so the click
  ''' handlers only need to toggle the property.
  ''' </summary>
  Private Sub tsdLayout_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsdLayout.DropDownOpening
    tsItemShowStatus.Checked = Me.ShowStatusStrip
    tsItemShowMenu.Checked = Me.ShowMenu
    tsItemShowGrids.Checked = Me.ShowGrids
    tsItemShowStems.Checked = Me.ShowStems
  End Sub

#Region "Control Visibility"

  Private Function GetAxis(ByVal x As Integer, ByVal y As Integer) As AxisControl
    Return GetAxis(New Point(x, y))
  End Function
  ''' <summary>
  ''' The point must be in screen coordinates. Each axis control converts it to its own client space
  ''' and tests it against its client rectangle. The first match in _axisConts order is returned,
  ''' and Nothing means the point is over no axis.
  ''' </summary>
  Private Function GetAxis(ByVal pt As Point) As AxisControl
    For Each ac As AxisControl In _axisConts
      If ac.ClientRectangle.Contains(ac.PointToClient(pt)) Then
        Return ac
      End If
    Next
    Return Nothing
  End Function
  Private Sub cmsMain_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsMain.Opening
    ' MousePosition is in screen coordinates, which is what GetAxis expects.
    Dim ptLoc As Point = MousePosition
    Dim ac As AxisControl = GetAxis(ptLoc)
    If Not ac Is Nothing Then
      Dim hti As Common.CustomControls.TwoSidedSlider.HitTestInfo = ac.HitTest(ptLoc)
      ' A right click on the top or bottom handle of an axis slider cancels the menu, so it does
      ' not open there.
      If Not hti Is Nothing AndAlso (hti.Part = Common.CustomControls.TwoSidedSlider.Parts.Top OrElse hti.Part = Common.CustomControls.TwoSidedSlider.Parts.Bottom) Then
        e.Cancel = True
        Exit Sub
      End If
    End If
    ' The context menu items share the toolbar items' click handlers, so their check marks are
    ' synced here in the same way.
    cmItemShowStatus.Checked = Me.ShowStatusStrip
    cmItemShowMenu.Checked = Me.ShowMenu
    cmItemShowGrids.Checked = Me.ShowGrids
    cmItemShowStems.Checked = Me.ShowStems
  End Sub

#End Region


  ''' <summary>
  ''' This holds one bit per Bools member. The enum runs from 0 to 17, which is why the array has 18
  ''' entries.
  ''' </summary>
  Private _bools As New BitArray(18)

  Private Sub tsItemShowGrids_Click(sender As Object, e As EventArgs) Handles tsItemShowGrids.Click, cmItemShowGrids.Click
    Me.ShowGrids = Not Me.ShowGrids
  End Sub

  Private Sub tsItemShowMenu_Click(sender As Object, e As EventArgs) Handles tsItemShowMenu.Click, cmItemShowMenu.Click
    Me.ShowMenu = Not Me.ShowMenu
  End Sub

  Private Sub tsItemShowStatus_Click(sender As Object, e As EventArgs) Handles tsItemShowStatus.Click, cmItemShowStatus.Click
    Me.ShowStatusStrip = Not Me.ShowStatusStrip
  End Sub

  Private Sub tsItemShowStems_Click(sender As Object, e As EventArgs) Handles tsItemShowStems.Click, cmItemShowStems.Click
    Me.ShowStems = Not Me.ShowStems
  End Sub

#End Region

#Region "Grid Interaction (Mouse)"

  ''' <summary>
  ''' The column index is the axis index. Row 0 edits the axis' UpperBound and row 1 edits its Top.
  ''' After one row is set, the other row of the same column is refreshed. If a setter throws, its
  ''' message is shown and both rows are reset from the axis.
  ''' </summary>
  Private Sub gridUpper_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
    Dim val As Double = 0.0
    If ResolveCellValue(Me.gridUpper, e, val) Then
      Dim ac As Axis = Me.Axes(e.ColumnIndex)
      Try
        If e.RowIndex = 0 Then
          ac.UpperBound = val
          Me.ResetUpperGridValue(1, ac.Index)
        ElseIf e.RowIndex = 1 Then
          ac.Top = val
          Me.ResetUpperGridValue(0, ac.Index)
        End If
      Catch ex As Exception
        MsgBox(ex.Message)
        Me.ResetUpperGridValue(0, ac.Index)
        Me.ResetUpperGridValue(1, ac.Index)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' This mirrors the upper grid: row 0 edits Bottom and row 1 edits LowerBound. If a setter
  ''' throws, both rows of the column are reset.
  ''' </summary>
  Private Sub gridLower_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
    Dim val As Double = 0.0
    If ResolveCellValue(Me.gridLower, e, val) Then
      Dim ac As Axis = Me.Axes(e.ColumnIndex)
      Try
        If e.RowIndex = 0 Then
          ac.Bottom = val
          Me.ResetLowerGridValue(1, ac.Index)
        ElseIf e.RowIndex = 1 Then
          ac.LowerBound = val
          Me.ResetLowerGridValue(0, ac.Index)
        End If
      Catch ex As Exception
        MsgBox(ex.Message)
        Me.ResetLowerGridValue(0, ac.Index)
        Me.ResetLowerGridValue(1, ac.Index)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Returns False for a cell outside the grid. Otherwise it turns the cell text into a number. If
  ''' the axis' DataMap has an entry whose value prints as that text, the entry's key is parsed
  ''' instead. For example, with a map of 2 to "High", a cell reading "High" yields 2.
  ''' </summary>
  Private Function ResolveCellValue(grid As DataGridView, e As DataGridViewCellEventArgs, ByRef val As Double) As Boolean
    If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then
      'complete failure
      Return False
    ElseIf e.RowIndex >= grid.RowCount Then
      'complete failure
      Return False
    ElseIf e.ColumnIndex >= grid.Columns.Count Then
      'complete failure
      Return False
    Else
      Dim cellVal As String = grid.Item(e.ColumnIndex, e.RowIndex).Value.ToString()
      Dim map As System.Collections.IDictionary = Me.Axes(e.ColumnIndex).DataMap
      Dim targetKey As Object = Nothing
      If Not map Is Nothing Then
        ' The first matching entry wins, so when two values print alike, the dictionary's
        ' enumeration order decides.
        Dim denum As IDictionaryEnumerator = map.GetEnumerator()
        Do While denum.MoveNext()
          Dim de As DictionaryEntry = DirectCast(denum.Current, DictionaryEntry)
          Dim ob As Object = de.Value
          If Not ob Is Nothing AndAlso ob.ToString() = cellVal Then
            targetKey = de.Key
            Exit Do
          End If
        Loop
      End If

      If targetKey Is Nothing Then
        ' NumberStyles.Any with the current culture also takes signs, separators, currency symbols
        ' and exponents. Double.Parse throws FormatException on text that matches neither a map
        ' entry nor a number.
        val = Double.Parse(cellVal, NumberStyles.Any)
      Else
        val = Double.Parse(targetKey.ToString())
      End If

      Return True
    End If

  End Function
  ''' <summary>
  ''' Both grids send their validation to the shared routine below.
  ''' </summary>
  Private Sub gridLower_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles gridLower.CellValidating
    Grid_CellValidating(gridLower, e)
  End Sub
  Private Sub gridUpper_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles gridUpper.CellValidating
    Grid_CellValidating(gridUpper, e)
  End Sub
  ''' <summary>
  ''' Works only while the ValidateGrids bit is set. Text is accepted if TryParse reads it as a
  ''' number in the current culture, or if it equals the printed form of a value in the column axis'
  ''' DataMap. Any other text cancels the edit, which keeps the cell in edit mode, and shows a
  ''' message.
  ''' </summary>
  Private Sub Grid_CellValidating(grid As DataGridView, e As DataGridViewCellValidatingEventArgs)
    If _bools(Bools.ValidateGrids) Then
      Dim sVal As String = e.FormattedValue.ToString()
      Dim dVal As Double = 0.0
      If Not Double.TryParse(sVal, NumberStyles.Any, Nothing, dVal) Then
        Dim map As System.Collections.IDictionary = Me.Axes(e.ColumnIndex).DataMap
        If Not map Is Nothing Then
          Dim frFound As Boolean = False
          For Each fr As Object In map.Values
            If Not fr Is Nothing Then
              If sVal = fr.ToString() Then
                frFound = True
                Exit For
              End If
            End If
          Next
          If frFound Then
            Exit Sub
          End If
        End If
        e.Cancel = True
        MsgBox("Input to the parallel coordinate control grids must be numeric or a value contained in the corresponding axis' data map.")
      End If
    End If
  End Sub
#End Region


#Region "Scale Colors"

#Region "Color Schemes"
  ''' <summary>
  ''' Red is the starting constant colour. The constructor also builds the line pen and point brush
  ''' from it, and the scheme starts as Constant.
  ''' </summary>
  Private _constColor As Color = Color.Red, _currScheme As ColorSchemes = ColorSchemes.Constant
  Private Sub tsItemConstant_Click(sender As Object, e As EventArgs) Handles tsItemConstant.Click
    Dim cdChg As New ColorDialog() With {.Color = _constColor}
    ' Any result other than Cancel is taken as acceptance.
    If cdChg.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
      Dim prevConst As Color = _constColor
      Me.ConstantSchemeColor = cdChg.Color
      ' This compares the colour held before the setter with _constColor after it. The early exit
      ' happens only when the scheme is already Constant and the stored colour did not change.
      ' Otherwise the scheme is set to Constant.
      If Me.ColorScheme = ColorSchemes.Constant AndAlso prevConst = _constColor Then
        Exit Sub
      End If
      Me.ColorScheme = ColorSchemes.Constant
    End If
  End Sub

  Private Sub tsItemGradient_Click(sender As Object, e As EventArgs) Handles tsItemGradient.Click
    Me.ColorScheme = ColorSchemes.Gradient
  End Sub
  Private Function CreateSolidIcon(ByVal solidColor As System.Drawing.Color) As Bitmap
    Using solidBrush As New SolidBrush(solidColor)
      Return CreateIcon(solidBrush)
    End Using
  End Function
  ''' <summary>
  ''' A 90-degree gradient over the 16-pixel square runs from color1 at the top to color2 at the
  ''' bottom.
  ''' </summary>
  Private Function CreateGradientIcon(color1 As Color, color2 As Color) As Bitmap
    Using gradBrush As New LinearGradientBrush(New Rectangle(0, 0, 16, 16), color1, color2, 90.0F)
      Return CreateIcon(gradBrush)
    End Using
  End Function
  ''' <summary>
  ''' Fills a new 16 by 16 bitmap with the brush. The brush can be disposed by the callers' Using
  ''' blocks once this returns, because the pixels are already painted. The caller owns the returned
  ''' bitmap.
  ''' </summary>
  Private Function CreateIcon(usingBrush As Brush) As Bitmap
    Dim bmp As New Bitmap(16, 16)
    Using iconGfx As Graphics = Graphics.FromImage(bmp)
      iconGfx.FillRectangle(usingBrush, New Rectangle(0, 0, 16, 16))
    End Using
    Return bmp
  End Function
#End Region

#End Region


#Region "Form Resizing"

  ''' <summary>
  ''' While the parent form is dragged, Redraw is saved into PreviousRedraw and then turned off, so
  ''' painting and RebuildLines skip their work. FormResizing stops the panAxes resize handler from
  ''' rebuilding on every step. The starting client size of panMain is kept for the comparison at
  ''' ResizeEnd.
  ''' </summary>
  Private Sub parentForm_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles myPrntForm.ResizeBegin, myMDIPrntForm.ResizeBegin
    _bools(Bools.FormResizing) = True
    _bools(Bools.PreviousRedraw) = Me.Redraw
    _beginSize = Me.panMain.ClientSize
    Me.Redraw = False
  End Sub
  Private Sub parentForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles myPrntForm.ResizeEnd, myMDIPrntForm.ResizeEnd
    ' Only a change in height amends the point cache, so a resize that changes only the width
    ' skips it.
    Dim ammendCache As Boolean = (Me.panMain.ClientSize.Height <> _beginSize.Height)
    If ammendCache Then
      Me.AmmendPointCache()
    End If
    Me.Redraw = _bools(Bools.PreviousRedraw)
    ' Size is a structure, so Nothing here gives the empty size 0 by 0.
    _beginSize = Nothing
    _bools(Bools.FormResizing) = False
    Me.Invalidate()
  End Sub

#End Region


#Region "Line Drawing"

  Private Sub panAxes_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles panAxes.Paint
    ' Selected lines are drawn only once the control is loaded and Redraw is on. The
    ' PaintAxisPanel event is raised in every case.
    If _bools(Bools.Loaded) AndAlso Me.Redraw Then
      Me.DrawSelectedLines(e.Graphics)
    End If
    RaiseEvent PaintAxisPanel(Me, e)
  End Sub

  Private Sub panMain_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles panMain.Paint
    RaiseEvent PaintMainPanel(Me, e)
  End Sub

#End Region

  Private Sub panAxes_Resize(sender As Object, e As EventArgs) Handles panAxes.Resize
    ' During a form drag this does nothing. The ResizeEnd handler amends the cache and invalidates
    ' once the drag ends.
    If _bools(Bools.Loaded) AndAlso Not _bools(Bools.FormResizing) Then
      Me.AmmendPointCache()
      Me.RebuildLines()
    End If
  End Sub

  Private Sub panMain_Resize(sender As Object, e As EventArgs) Handles panMain.Resize
    ' Mono's scrolling panel counts its children's extent in the area its anchors follow, so a
    ' shrinking panel left the axes and the lower grid at their old height: they're laid out here.
    If _bools(Bools.Loaded) Then RepositionAll()
  End Sub

#Region "Min/Max Axes & Axis Ranges"

  Private Sub tsbMaxRanges_Click(sender As Object, e As EventArgs) Handles tsbMaxRanges.Click
    Me.MaximizeAxisRanges()
  End Sub

  Private Sub tsbMinRanges_Click(sender As Object, e As EventArgs) Handles tsbMinRanges.Click
    Me.MinimizeAxisRanges()
  End Sub

#End Region


#Region "Color Axis"

  ''' <summary>
  ''' -1 stands for no recorded selection, so the first real selection always counts as a change.
  ''' </summary>
  Private _prevColorAxSel As Integer = -1
  Private Sub tscbColorAxis_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles tscbColorAxis.SelectedIndexChanged
    If tscbColorAxis.SelectedIndex <> _prevColorAxSel Then
      Dim selObj As Object = tscbColorAxis.SelectedItem
      ' The Rainbow and Gradient items are enabled only while an axis is selected.
      Me.tsItemRainbow.Enabled = Not selObj Is Nothing
      Me.tsItemGradient.Enabled = Not selObj Is Nothing
      ' Nothing is rescaled under the Constant scheme, and the recorded index is updated only
      ' while a non-constant scheme is active. If the selection is cleared under such a scheme,
      ' the control falls back to Constant.
      If Me.ColorScheme <> ColorSchemes.Constant Then
        If selObj Is Nothing Then
          Me.ColorScheme = ColorSchemes.Constant
        Else
          Me.RescaleColors(DirectCast(selObj, Axis), False)
        End If
        _prevColorAxSel = tscbColorAxis.SelectedIndex
      End If
    End If
  End Sub

  ''' <summary>
  ''' Runs only when both ResetColorableDropWidth and Loaded are set. It measures each item's text
  ''' in the combo's font, rounds the widest up, and clamps it to the range 50 to 1000 pixels. For
  ''' example, a widest label of 37.2 becomes 38 and then 50, and 1240 becomes 1000.
  ''' </summary>
  Private Sub AdjustColorAxisDropDownWidth()
    If Me._bools(Bools.ResetColorableDropWidth) AndAlso Me._bools(Bools.Loaded) Then
      Dim newWidth As Integer = 0
      Dim font As Font = tscbColorAxis.Font
      Using g As Graphics = Graphics.FromHwnd(Handle)
        For Each objItem As Object In tscbColorAxis.Items
          If Not objItem Is Nothing Then
            Dim sLabel As String = objItem.ToString()
            Dim lItemLen As Integer = CInt(System.Math.Ceiling(g.MeasureString(sLabel, font).Width))
            newWidth = System.Math.Max(newWidth, lItemLen)
          End If
        Next
      End Using
      tscbColorAxis.DropDownWidth = System.Math.Max(System.Math.Min(newWidth, 1000), 50)
    End If
  End Sub


  Private Sub tsItemRainbow_Click(sender As Object, e As EventArgs) Handles tsItemRainbow.Click
    Me.ColorScheme = ColorSchemes.Rainbow
  End Sub


  ''' <summary>
  ''' The main part of the split button reapplies the current scheme's colours from the current
  ''' colour axis.
  ''' </summary>
  Private Sub tsbLineColorScheme_ButtonClick(sender As System.Object, e As System.EventArgs) Handles tsbLineColorScheme.ButtonClick
    Me.RescaleColors(Me.ColorAxis, False)
  End Sub

#End Region


#Region "'View/Filter' Buttons"


  Private Sub tsbShowSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbShowSelected.Click
    ShowSelectedLines()
  End Sub

  Private Sub tsbShowAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbShowAll.Click
    ' The filter is ended with no axis and an Unspecified operation before OnViewAllInRange is
    ' raised.
    Me.OnEndFilter(Nothing, ParallelCoordinateControl.FilterOperation.Unspecified)
    RaiseEvent OnViewAllInRange(Me, EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Rebuilds the cached line bitmap only when Redraw is on, the control is loaded and no data is
  ''' loading. A zero-sized panel is skipped, since a Bitmap cannot have zero width or height. The
  ''' old bitmap is disposed before it is replaced. With zero or one axis only points are drawn,
  ''' because lines need two axes.
  ''' </summary>
  Private Sub RebuildLines()
    If Me.Redraw AndAlso Me._bools(Bools.Loaded) AndAlso Not Me._bools(Bools.LoadingData) Then
      Dim imgWidth As Integer = Me.panAxes.Width
      Dim imgHeight As Integer = Me.panAxes.Height
      If imgWidth > 0 AndAlso imgHeight > 0 Then
        If _lImage IsNot Nothing Then _lImage.Dispose()
        _lImage = New Bitmap(imgWidth, imgHeight)
        Using lGfx As Graphics = Graphics.FromImage(_lImage)
          If Me.Axes.Count > 1 Then
            Me.DrawVisibleLines(lGfx)
          Else
            Me.DrawPoints(lGfx)
          End If
        End Using
        Me.Invalidate()
      End If
    End If
  End Sub

#Region "Filter Button"
  Private Sub tsbRTFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbRTFilter.Click
    Me.RealTimeFilter = Not Me.RealTimeFilter
  End Sub

  ''' <summary>
  ''' The text names the state a click will switch to, so it reads Off while the filter is on. The
  ''' text is set on the button and also returned.
  ''' </summary>
  Private Function ManageRealTimeFilterBtnToolTipText() As String
    Dim rtfTT As String = "Toggle Real-Time Filter "
    If Me.RealTimeFilter Then
      rtfTT &= "Off"
    Else
      rtfTT &= "On"
    End If
    Me.tsbRTFilter.ToolTipText = rtfTT
    Return rtfTT
  End Function
#End Region

#End Region

  ' Delegate required for the BeginInvoke call:
  Private Delegate Sub ResetAutoScrollPositionDelegate(ByVal scrollable As System.Windows.Forms.ScrollableControl, ByVal toPoint As Point)
#Region "Control Focus/Auto-Scroll Management"
  ''' <summary>
  ''' AutoScrollPosition reads back as negative offsets but must be set with positive ones, so the
  ''' value is negated. For example, a panel scrolled 120 pixels down reads (0, -120), and (0, 120)
  ''' is queued. BeginInvoke runs the restore after the Enter handling finishes, which undoes any
  ''' scroll the panel makes to bring the entered child into view.
  ''' </summary>
  Private Sub anyChild_Enter(sender As Object, e As EventArgs) Handles tsMain.Enter, gridLower.Enter, gridUpper.Enter, panAxes.Enter
    Dim asp As Point = Me.panMain.AutoScrollPosition
    asp.X = -asp.X
    asp.Y = -asp.Y

    BeginInvoke(_posDel, Me.panMain, asp)
  End Sub
  ''' <summary>
  ''' The position is assigned only when it differs, which avoids a needless scroll.
  ''' </summary>
  Private Sub ResetAutoScrollPosition(ByVal scrollable As ScrollableControl, ByVal asp As Point)
    If scrollable.AutoScrollPosition <> asp Then
      scrollable.AutoScrollPosition = asp
    End If
  End Sub
  ''' <summary>
  ''' Holds the positive scroll position saved when a child lost focus. The next GotFocus restores
  ''' it once and clears it, and Nothing means there is nothing to restore.
  ''' </summary>
  Private _lostFocPt As Point? = Nothing
  Private Sub anyChild_GotFocus(sender As Object, e As System.EventArgs) Handles tsMain.GotFocus, gridLower.GotFocus, gridUpper.GotFocus, panAxes.GotFocus
    If _lostFocPt IsNot Nothing Then
      Me.panMain.AutoScrollPosition = CType(_lostFocPt, Point)
    End If
    _lostFocPt = Nothing
  End Sub
  Private Sub anyChild_LostFocus(sender As Object, e As System.EventArgs) Handles tsMain.LostFocus, gridLower.LostFocus, gridUpper.LostFocus, panAxes.LostFocus
    _lostFocPt = Nothing
    Dim asp As Point = Me.panMain.AutoScrollPosition
    asp.X = -asp.X
    asp.Y = -asp.Y
    _lostFocPt = asp
  End Sub
#End Region


  Private Sub tsbMinAxes_Click(sender As System.Object, e As System.EventArgs) Handles tsbMinAxes.Click
    Me.ResetAxisBoundsToFilterLocations()
  End Sub

  Private Sub tsbMaxAxes_Click(sender As System.Object, e As System.EventArgs) Handles tsbMaxAxes.Click
    Me.MaximizeAxisBoundsToData()
  End Sub

  ''' <summary>
  ''' Every flag is set explicitly except ResetColorableDropWidth, which stays at the BitArray
  ''' default of False. AdjustColorAxisDropDownWidth does nothing while that bit is False. Loaded
  ''' starts False, so rebuilding and painting lines stay off until it is set.
  ''' </summary>
  Public Sub New()
    _bools(Bools.GradBackColor) = True
    _bools(Bools.AxisSliding) = False
    _bools(Bools.RealTimeFilter) = False
    _bools(Bools.Redraw) = True
    _bools(Bools.PreviousRedraw) = True
    _bools(Bools.FormResizing) = False
    _bools(Bools.Loaded) = False
    _bools(Bools.Filter) = True
    _bools(Bools.SlidersEnabled) = True
    _bools(Bools.ValidateGrids) = True
    _bools(Bools.LoadingData) = False
    _bools(Bools.LoadingAxes) = False
    _bools(Bools.ShowStems) = True
    _bools(Bools.ShowGrids) = True
    _bools(Bools.ShowStatusStrip) = True
    _bools(Bools.ShowToolbar) = True
    _bools(Bools.FireSelectionEvents) = True
    ' The collections, caches and drawing tools exist before InitializeComponent, whose property
    ' sets (BackColor and the like) already reach code that reads them.
    _Axes = New AxisCollection(Me)
    _Lines = New LineCollection(Me)
    _VisibleLines = New VisibleLineCollection(Me)
    _SelectedLines = New SelectedLineCollection(Me)
    _axisConts = New List(Of AxisControl)
    _axisXLocCache = New Dictionary(Of Axis, Integer)
    _pointCache = New Dictionary(Of Line, Point())
    _lPen = New Pen(_constColor, DEFAULT_LINE_WIDTH)
    _pBrush = New SolidBrush(_constColor)
    ' The delegate is built once here and reused by every BeginInvoke in anyChild_Enter.
    _posDel = New ResetAutoScrollPositionDelegate(AddressOf ResetAutoScrollPosition)
    _axisBtnForeColor = Color.Black
    _axisLabForeColor = Color.Black
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Passes mouse up, move and down events to the owning control after the panel's own handling.
  ''' Owner must be set before any mouse event arrives, because it is used without a check.
  ''' </summary>
  Protected Friend Class MainPanel
    Inherits Panel

    Private _pcc As ParallelCoordinateControl = Nothing
    Public Property Owner As ParallelCoordinateControl
      Get
        Return _pcc
      End Get
      Set(value As ParallelCoordinateControl)
        _pcc = value
      End Set
    End Property

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
      MyBase.OnMouseUp(e)
      _pcc.ExecuteMouseUp(MakeGlobalMouseArgs(e))
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      _pcc.ExecuteMouseMove(MakeGlobalMouseArgs(e))
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      _pcc.ExecuteMouseDown(MakeGlobalMouseArgs(e))
    End Sub

    Private Function MakeGlobalMouseArgs(fromArgs As MouseEventArgs) As MouseEventArgs
      ' Adds the panel's Left and Top to move the point into its parent's client space. For
      ' example, a click at (10, 5) in a panel at Left 3, Top 40 becomes (13, 45). Button, click
      ' count and wheel delta are copied unchanged.
      Return New MouseEventArgs(fromArgs.Button, fromArgs.Clicks, fromArgs.X + Me.Left, fromArgs.Y + Me.Top, fromArgs.Delta)
    End Function
  End Class

  Protected Friend Class AxisPanel
    Inherits Panel

    Private _pcc As ParallelCoordinateControl = Nothing
    Public Property Owner As ParallelCoordinateControl
      Get
        Return _pcc
      End Get
      Set(value As ParallelCoordinateControl)
        _pcc = value
      End Set
    End Property

    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
      ' The background is touched only when it is not already the current line bitmap. With Redraw
      ' off or before Loaded it is cleared, so no old lines show. Otherwise the bitmap rebuilt by
      ' RebuildLines is shown, and since the test compares references, a rebuilt bitmap is picked
      ' up on the next paint.
      If _pcc IsNot Nothing AndAlso Me.BackgroundImage IsNot _pcc._lImage Then
        If Not _pcc.Redraw OrElse Not _pcc._bools(Bools.Loaded) Then
          Me.BackgroundImage = Nothing
        Else
          Me.BackgroundImage = _pcc._lImage
        End If
      End If
      MyBase.OnPaintBackground(e)
    End Sub

    Public Sub New()
      ' Double buffering keeps the bitmap background and the lines drawn on top from flickering as
      ' they repaint.
      Me.DoubleBuffered = True
    End Sub
  End Class

  ''' <summary>
  ''' Each value is a bit position in _bools. Adding a member beyond 17 needs a larger BitArray.
  ''' </summary>
  Private Enum Bools As Byte
    GradBackColor = 0
    AxisSliding = 1
    RealTimeFilter = 2
    Redraw = 3
    PreviousRedraw = 4
    FormResizing = 5
    Loaded = 6
    Filter = 7
    SlidersEnabled = 8
    ValidateGrids = 9
    LoadingData = 10
    LoadingAxes = 11
    ShowStems = 12
    ShowGrids = 13
    ShowStatusStrip = 14
    ShowToolbar = 15
    FireSelectionEvents = 16
    ResetColorableDropWidth = 17
  End Enum

  Public Enum ColorSchemes As Integer
    None = 0
    Rainbow = 1
    Constant = 2
    Gradient = 3
    ''' <summary>The lines coloured by their value on the colour axis: the Rainbow scheme.</summary>
    ColorAxis = Rainbow
    ''' <summary>The colour axis values mapped to discrete colours: the Rainbow scheme.</summary>
    DiscreteMap = Rainbow
    ''' <summary>The Constant scheme.</summary>
    ConstantColor = Constant
  End Enum

  ''' <summary>
  ''' How a filter moved. The names below the first six tell the same moves by what they do to the
  ''' visible range: raising the top or lowering the bottom extends it, the other two narrow it.
  ''' </summary>
  Public Enum FilterOperation As Integer
    ''' <summary>
    ''' Unspecified is 0, the operation the Show All button passes when it ends a filter.
    ''' </summary>
    Unspecified = 0
    TopButtonUp = 1
    TopButtonDown = 2
    BottomButtonUp = 3
    BottomButtonDown = 4
    NoChange = 5
    None = NoChange
    TopRaised = TopButtonUp
    TopLowered = TopButtonDown
    BottomRaised = BottomButtonUp
    BottomLowered = BottomButtonDown
    ExtendsTop = TopButtonUp
    DisjunctTop = TopButtonDown
    DisjunctBottom = BottomButtonUp
    ExtendsBottom = BottomButtonDown
  End Enum

End Class
