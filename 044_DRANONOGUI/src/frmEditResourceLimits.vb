' Lets the user view and edit a resource's period response data, a map from date ranges to
' response data with a limit, as bars on a Gantt chart whose time axis is the chart's Y axis.
' RebuildGantt redraws everything from the resource as one series: its Y and Y1 arrays hold each
' range's start and end, and each bar is colored from its limit. The mouse handlers share _currBar
' and the mode flags. MouseDown picks create, move or resize, MouseMove edits the series arrays
' directly as a live preview, and MouseUp commits the final range to the resource. Commits go
' through OnRangeChanged or OnRangeDataChanged, which turn off _rebuild and _pushUndo while
' writing so the resource's change events neither rebuild mid-write nor push their own undo
' entries; the caller then pushes one UndoPack.
Imports Common.Undoing
Imports Common.Entities
Imports Common.Collections
Imports Common.Util
Imports Common.Numeric
Imports DRANONO.Controls
Imports Common.Application
Imports Common.Application.GUI
Imports C1Common.Chart
Imports Common.Logging
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging.GUI

Public Class frmEditResourceLimits
    Inherits TMOForm

    Protected Shared ReadOnly MMInvalidInput As LogMessageManager = New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
        "", "", -1, True, False, "Invalid Input")
    ''' <summary>
    ''' Shown from both date picker Validating handlers, which check WillShow before building the
    ''' log text and calling Show.
    ''' </summary>
    Protected Shared ReadOnly MMInvertedRange As LogMessageManager = New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
        "", "", -1, True, False, "Inverted Range Input")
    Protected Shared ReadOnly MMRangeOutOfBounds As LogMessageManager = New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
        "", "", -1, True, False, "Range Out Of Bounds")

    ''' <summary>
    ''' Pairs the bar picked under the mouse with the part of it that was grabbed. SetCurrentTask
    ''' creates a fresh instance on each selection, and Nothing in _currBar means no bar is
    ''' selected.
    ''' </summary>
    Private Class BarInfo
        Public Data As ExtendedGanttChart.BarData
        Public Location As BarLocation
    End Class

    ''' <summary>
    ''' Signature shared by Less and Greater, so the sizing branch of MouseMove can test the dragged
    ''' edge against the opposite edge with one call, whichever edge is held.
    ''' </summary>
    Private Delegate Function CompareFunc(ByVal d1 As DateTime, ByVal d2 As DateTime) As Boolean
    ''' <summary>
    ''' Part of a bar under the mouse when the button goes down. LeftEdge and RightEdge start a
    ''' resize of that end, and Other starts a move of the whole bar.
    ''' </summary>
    Private Enum BarLocation As Byte
        LeftEdge
        RightEdge
        TopEdge
        BottomEdge
        Other
    End Enum

    '''<summary>
    ''' The pen used to draw the dashed outline
    '''</summary>
    Private Shared ReadOnly DASH_PEN As Pen

    '''<summary>
    ''' Indicates by what pct smaller than the actual bar the bar outline should be
    '''</summary>
    Private Const OUTLINE_INSET As Single = 0.04F

    '''<summary>
    ''' Used to format the labels on the gantt chart bars.
    '''</summary>
    Private Shared ReadOnly LABEL_FMT As StringFormat

    ''' <summary>
    ''' Builds the dashed outline pen and the centered, word-ellipsis label format once for all
    ''' instances of the form.
    ''' </summary>
    Shared Sub New()
        DASH_PEN = New Pen(Color.Black)
        DASH_PEN.DashStyle = Drawing2D.DashStyle.Dash

        LABEL_FMT = New StringFormat()
        LABEL_FMT.Alignment = StringAlignment.Center
        LABEL_FMT.LineAlignment = StringAlignment.Center
        LABEL_FMT.Trimming = StringTrimming.EllipsisWord
    End Sub

    ''' <summary>
    ''' Initializes only the designer components; unlike the constructor below, it sets neither
    ''' myResource nor the axis bounds that OnLoad and the handlers read.
    ''' </summary>
    Protected Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal res As Resource, ByVal utils As Utilities)
        MyBase.New(Nothing, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        myResource = res
        ' The timeframe's start and end become both the Y axis range, which is the chart's time
        ' axis, and the reference bounds that AxisBoundsChanged compares against later. Being
        ' ReadOnly, these bounds can only be set here.
        _lastAxMin = res.TimeframeProvider.StartDate
        _lastAxMax = res.TimeframeProvider.EndDate
        gntLimits.ChartArea.AxisY.SetMinMax(_lastAxMin, _lastAxMax)
        DRANONO.GUI.Controls.UtilFuncs.DefaultArrangeTimeAxis(gntLimits, res.TimeframeProvider)
    End Sub

    '''<summary>
    ''' The resource that is being edited by this form.
    '''</summary>
    Protected WithEvents myResource As Resource

#Region " OVERRIDES "

    ''' <summary>
    ''' Unsubscribes the same property names added in OnLoad and detaches from Application.Idle.
    ''' Idle is a static event, so its handler would otherwise keep this closed form reachable and
    ''' keep running application_Idle.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'Remove all event listeners to removed resources.
        RemoveAllResourceListeners()
        myResource = Nothing
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Me.application_Idle
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ModelResourcesInput.html"
        End Get
    End Property

#End Region

    ''' <summary>
    ''' While False, RebuildGantt returns at once. OnRangeChanged and OnRangeDataChanged clear it
    ''' around their writes so the change events those writes raise don't rebuild a half-updated
    ''' chart; they rebuild once afterwards if asked.
    ''' </summary>
    Private _rebuild As Boolean = True
    ''' <summary>
    ''' While False, the resource change handlers skip pushing the undo pack carried by the event.
    ''' It is False only while this form writes under its own UndoPack, which the caller pushes as a
    ''' single entry.
    ''' </summary>
    Private _pushUndo As Boolean = True
    ''' <summary>
    ''' Set after a double-click edit that was told not to rebuild; application_Idle then rebuilds
    ''' and clears the flag.
    ''' </summary>
    Private _needRebuild As Boolean = False
    ''' <summary>
    ''' The selected bar, or Nothing. Its BarData keeps the dates from selection time while drags
    ''' change the series arrays, so MouseUp can compare the old range with the new one.
    ''' </summary>
    Private _currBar As BarInfo
    ''' <summary>
    ''' Where the button went down. Any later mouse position different from it counts as a drag for
    ''' the _moved, _sized and _created flags.
    ''' </summary>
    Private _mouseDownPos As Point
    ''' <summary>
    ''' The previous mouse position, updated on every move, so each MouseMove applies only the time
    ''' offset since the last event rather than since the press.
    ''' </summary>
    Private _lastMousePos As Point
    ''' <summary>
    ''' MouseDown sets the mode flags _moving, _sizing and _creating; MouseMove sets the matching
    ''' flags _moved, _sized and _created once the mouse has left the press point. MouseUp commits
    ''' only when both flags of a pair are set, then resets all six.
    ''' </summary>
    Private _sizing As Boolean = False
    Private _sized As Boolean = False
    Private _moving As Boolean = False
    Private _moved As Boolean = False
    Private _creating As Boolean = False
    Private _created As Boolean = False
    Private ReadOnly _lastAxMin As DateTime
    Private ReadOnly _lastAxMax As DateTime

    ''' <summary>
    ''' Subscribes to Application.Idle (undone in OnFormClosed), binds the resource, and leaves the
    ''' date pickers disabled until SetCurrentTask selects a bar. The pickers show dates in the
    ''' resource's display format, and the final RebuildGantt fills the chart from the current data.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        AddHandler System.Windows.Forms.Application.Idle, AddressOf Me.application_Idle

        Me.ResourceBindingSource.DataSource = Me.myResource

        AddAllResourceListeners()

        Me.dtpCurrRngBegin.Format = DateTimePickerFormat.Custom
        Me.dtpCurrRngEnd.Format = DateTimePickerFormat.Custom

        Me.dtpCurrRngBegin.CustomFormat = myResource.DateDisplayFormat
        Me.dtpCurrRngEnd.CustomFormat = myResource.DateDisplayFormat

        Me.dtpCurrRngBegin.Enabled = False
        Me.dtpCurrRngEnd.Enabled = False

        ' Bars under the mouse get a yellow-to-white gradient highlight, separate from the dashed
        ' outline that series_PostDraw draws around the selected bar.
        gntLimits.ChartGroups(0).Use3D = False
        With gntLimits.ChartGroups(0).ChartData.HighLight
            .Activation = C1.Win.C1Chart.HighlightActivationEnum.OnMouseOver
            .FillStyle.Color1 = Color.Yellow
            .FillStyle.Color2 = Color.White
            .FillStyle.FillType = C1.Win.C1Chart.FillTypeEnum.Gradient
            .FillStyle.GradientStyle = C1.Win.C1Chart.GradientStyleEnum.ForwardDiagonal
            .Appearance = C1.Win.C1Chart.DataAppearanceEnum.ColorAndTransparency
        End With

        AddHandler txtResName.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtUnits.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

        RebuildGantt()
    End Sub

    ''' <summary>
    ''' True when the time axis no longer spans exactly the timeframe recorded at construction,
    ''' found by converting the axis Min and Max from OLE Automation dates. False when no resource
    ''' is attached, as after the form closes.
    ''' </summary>
    Private ReadOnly Property AxisBoundsChanged() As Boolean
        Get
            If myResource Is Nothing Then
                Return False
            End If
            With gntLimits.ChartArea.AxisY
                Dim tfpStart As Date = DateTime.FromOADate(.Min)
                If tfpStart <> _lastAxMin Then Return True
                Dim tfpEnd As Date = DateTime.FromOADate(.Max)
                If tfpEnd <> _lastAxMax Then Return True
                Return False
            End With
        End Get
    End Property

    ''' <summary>
    ''' Rearranges the time axis for the timeframe only when the bounds have moved, so ordinary
    ''' chart changes leave the axis alone.
    ''' </summary>
    Private Sub gntLimits_ChartChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gntLimits.ChartChanged
        If Me.AxisBoundsChanged Then
            DRANONO.GUI.Controls.UtilFuncs.DefaultArrangeTimeAxis(gntLimits, myResource.TimeframeProvider)
        End If
    End Sub

    ''' <summary>
    ''' Performs a rebuild deferred by the double-click handler, once for each time the flag is set.
    ''' </summary>
    Private Sub application_Idle(ByVal sender As Object, ByVal e As EventArgs)
        If _needRebuild Then
            RebuildGantt()
            _needRebuild = False
        End If
    End Sub

    ''' <summary>
    ''' Subscribes to value-change events for the resource's StringID and Units.
    ''' RemoveAllResourceListeners passes the same names, so the two lists must change together.
    ''' </summary>
    Private Sub AddAllResourceListeners()
        AddAllValueChangeEvents(myResource, "StringID", "Units")
    End Sub

    Private Sub RemoveAllResourceListeners()
        RemoveAllValueChangeEvents(myResource, "StringID", "Units")
    End Sub

    Private Sub btnNotes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNotes.Click
        UtilFuncs.EditNotes(myResource, False)
    End Sub

    ''' <summary>
    ''' Shared by the button and the context menu item. The dialog starts with the whole timeframe;
    ''' on OK its range and data are written in one undoable step, and Cancel leaves the resource
    ''' untouched.
    ''' </summary>
    Private Sub btnAddDateRange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDateRange.Click, cmsItemAddRange.Click
        Using defDRF As New frmDefineDateRangeWithResponseData(TFP.StartDate, TFP.EndDate, MyUtilities)
            If defDRF.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim neDR As DateRange = defDRF.Range
            Dim undos As New UndoPack("Addition of response data range " & neDR.ToString(myResource.DateDisplayFormat) & " for " & myResource.GetTypeAndIDString, ICompoundUndoable.BehaviorType.Sequential)
            OnRangeDataChanged(neDR, defDRF.ResponseData, undos)
            UndoStack.Push(undos)
        End Using
    End Sub

    ''' <summary>
    ''' Removes the selected bar's range by writing Nothing for it through ClearRange, recorded as
    ''' one undo entry. Does nothing when no bar is selected.
    ''' </summary>
    Private Sub DeleteCurrentTask()
        If _currBar Is Nothing Then Exit Sub
        Dim drToClr As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
        Dim clearUndos As New UndoPack("Deletion of response data range " & drToClr.ToString(myResource.DateDisplayFormat) & " for " & myResource.GetTypeAndIDString, ICompoundUndoable.BehaviorType.Sequential)
        ClearRange(drToClr, clearUndos)
        UndoStack.Push(clearUndos)
    End Sub

    Private Sub btnRemRange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemRange.Click, cmsItemDeleteRange.Click
        DeleteCurrentTask()
    End Sub

    ''' <summary>
    ''' Clears all period data in one call. No UndoPack is built here, so rebuilding and undo
    ''' recording depend on the resource's change events handled below.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click, cmsItemClear.Click
        myResource.ClearPeriodResponseData()
    End Sub

    ''' <summary>
    ''' Recreates the single series from myResource.PeriodResponseData. Point i gets the i-th range
    ''' in map enumeration order, with Y holding its start, Y1 its end, plus a text label and a fill
    ''' color. The selection is cleared first because point indices from the old series no longer
    ''' apply. The whole rebuild is skipped while _rebuild is False.
    ''' </summary>
    Private Sub RebuildGantt()
        If Not _rebuild Then Exit Sub
        gntLimits.BeginUpdate()
        Try
            With gntLimits.ChartGroups(0)
                .ChartData.PointStylesList.Clear()
                With .ChartData
                    SetCurrentTask(Nothing, BarLocation.Other)
                    gntLimits.ChartLabels.LabelsCollection.Clear()
                    For Each ser As C1.Win.C1Chart.ChartDataSeries In .SeriesList
                        ' PostDraw handlers are detached before the series are cleared and
                        ' attached to the new series below, so each draw runs series_PostDraw
                        ' once.
                        RemoveHandler ser.PostDraw, AddressOf Me.series_PostDraw
                    Next
                    .SeriesList.Clear() 'NOTE: This gets rid of all the labels too
                    ' Seeded with the extremes so the first limit replaces both. For an empty map
                    ' they stay as seeded, and the coloring loop below never runs.
                    Dim maxlimit As Double = Double.MinValue
                    Dim minlimit As Double = Double.MaxValue
                    Dim drpmp As IReadOnlyDateRangeMap(Of ResponseData) = myResource.PeriodResponseData

                    For Each rd In drpmp.Values
                        maxlimit = Math.Max(maxlimit, rd.Limit)
                        minlimit = Math.Min(minlimit, rd.Limit)
                    Next

                    ' The arrays are sized from Count with upper bound Count - 1. An empty map
                    ' gives zero-length arrays and a series with no points.
                    Dim st((drpmp.Count - 1)) As Date
                    Dim en((drpmp.Count - 1)) As Date
                    Dim cos((drpmp.Count - 1)) As Color
                    Dim ind As Integer = 0
                    For Each kvp As KeyValuePair(Of DateRange, ResponseData) In drpmp
                        ' The color is computed from this bar's limit together with the smallest
                        ' and largest limits found above.
                        cos(ind) = UtilFuncs.ComputeRainbowColor(kvp.Value.Limit, minlimit, maxlimit, 255, True)
                        st(ind) = kvp.Key.Lower
                        en(ind) = kvp.Key.Upper
                        ' After the clear, SeriesList.Count is 0, which is the index the series
                        ' added next receives, so the labels attach to its points by the same
                        ' index ind.
                        gntLimits.AddPointLabel(.SeriesList.Count, ind, kvp.Value.ToString("R"), 0)
                        ind += 1
                    Next
                    ' Only one series exists after a rebuild, and MouseDown relies on series 0
                    ' existing when it inserts a new bar.
                    Dim s = .SeriesList.AddNewSeries
                    AddHandler s.PostDraw, AddressOf Me.series_PostDraw
                    s.Y.CopyDataIn(st)
                    s.Y1.CopyDataIn(en)
                    ' With one series, the X scrollbar spans -0.5 to 0.5, centering the single row
                    ' of bars.
                    With gntLimits.ChartArea.AxisX.ScrollBar
                        .Min = -0.5
                        .Max = gntLimits.ChartGroups(0).ChartData.SeriesList.Count - 0.5
                    End With
                    ' Point styles were cleared at the top of this method, so each call adds
                    ' exactly one style per point.
                    ColorAllBars(0, cos)
                End With
            End With
        Finally
            gntLimits.EndUpdate()
        End Try
    End Sub


    ''' <summary>
    ''' Shrinks the bar's pixel rectangle by Floor(Height * OUTLINE_INSET) on every side. A bar 50
    ''' pixels high gives 2, so the outline is 4 pixels narrower and shorter, and the 2-pixel strips
    ''' left and right of it count as edges in MouseDown and MouseMove. Below 25 pixels high the
    ''' inset is 0, and no edge strip exists.
    ''' </summary>
    Private Function GetOutlineRectangle(ByVal forSeries As Integer, ByVal forPoint As Integer) As Rectangle
        Dim ret As Rectangle = gntLimits.ChartGroups(0).DataIndexToRect(forSeries, forPoint)
        Dim s As Integer = CInt(Math.Floor(ret.Height * OUTLINE_INSET))
        ret.Inflate(0 - s, 0 - s)
        Return ret
    End Function

    ''' <summary>
    ''' Runs after the series paints, so the dashed outline of the selected bar is drawn on top of
    ''' it. Draws nothing when no bar is selected.
    ''' </summary>
    Private Sub series_PostDraw(ByVal sender As Object, ByVal e As C1.Win.C1Chart.PostDrawSeriesEventArgs)
        If _currBar IsNot Nothing Then
            With _currBar.Data
                e.Graphics.DrawRectangle(DASH_PEN, GetOutlineRectangle(.Series, .Point))
            End With
        End If
    End Sub

    ''' <summary>
    ''' Passing Nothing clears the selection. The pickers are loaded with the bar's dates before
    ''' being enabled, and the edit and remove buttons follow the same enabled state.
    ''' </summary>
    Private Sub SetCurrentTask(ByVal tsk As ExtendedGanttChart.BarData, ByVal loc As BarLocation)
        If tsk IsNot Nothing Then
            _currBar = New BarInfo
            _currBar.Data = tsk
            _currBar.Location = loc
            Me.dtpCurrRngBegin.Value = tsk.StartDate
            Me.dtpCurrRngEnd.Value = tsk.EndDate
        Else
            _currBar = Nothing
        End If
        Me.dtpCurrRngBegin.Enabled = _currBar IsNot Nothing
        Me.dtpCurrRngEnd.Enabled = _currBar IsNot Nothing
        btnEditRng.Enabled = _currBar IsNot Nothing
        btnRemRange.Enabled = _currBar IsNot Nothing
    End Sub

    ''' <summary>
    ''' Rejects a start on or after the bar's end. Cancelling keeps focus in the picker, so the
    ''' Validated handler that commits does not run for the rejected value.
    ''' </summary>
    Private Sub dtpCurrRngBegin_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dtpCurrRngBegin.Validating
        If _currBar Is Nothing Then Exit Sub
        If Me.dtpCurrRngBegin.Value >= _currBar.Data.EndDate Then
            If MMInvertedRange.WillShow Then
                MMInvertedRange.Show(New Log(LogCategories.Error, "Attempt to set an inverted range with start date of " & Me.dtpCurrRngBegin.Value.ToShortDateString _
                    & " which is after the end date of " & CStr(_currBar.Data.EndDate)))
            End If
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Commits a changed start. The new range keeps the old end and takes the resource's data for
    ''' the old range, and OnRangeChanged moves that data over inside one undo pack.
    ''' </summary>
    Private Sub dtpCurrRngBegin_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles dtpCurrRngBegin.Validated
        If _currBar Is Nothing Then Exit Sub

        If Me.dtpCurrRngBegin.Value <> _currBar.Data.StartDate Then
            Dim oidr As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
            Dim prevData As ResponseData = myResource.PeriodResponseData(oidr)
            Dim undos As New UndoPack("Change of start date for limit range for " & myResource.GetTypeAndIDString & " " & oidr.ToString(myResource.DateDisplayFormat) _
                    & " to " & Me.dtpCurrRngBegin.Value.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
            Dim ndr As New DateRange(Me.dtpCurrRngBegin.Value, oidr.Upper)
            OnRangeChanged(oidr, ndr, prevData, undos)
            UndoStack.Push(undos)
        End If
    End Sub

    ''' <summary>
    ''' Escape restores the picker to the selected bar's end without committing anything.
    ''' </summary>
    Private Sub dtpCurrRngEnd_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles dtpCurrRngEnd.KeyUp
        If e.KeyCode = Keys.Escape AndAlso _currBar IsNot Nothing Then
            Me.dtpCurrRngEnd.Value = _currBar.Data.EndDate
        End If
    End Sub

    ''' <summary>
    ''' Escape restores the picker to the selected bar's start without committing anything.
    ''' </summary>
    Private Sub dtpCurrRngBegin_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles dtpCurrRngBegin.KeyUp
        If e.KeyCode = Keys.Escape AndAlso _currBar IsNot Nothing Then
            Me.dtpCurrRngBegin.Value = _currBar.Data.StartDate
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the start check: an end on or before the bar's start is rejected, and Validated is
    ''' not reached.
    ''' </summary>
    Private Sub dtpCurrRngEnd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dtpCurrRngEnd.Validating
        If _currBar Is Nothing Then Exit Sub
        If Me.dtpCurrRngEnd.Value <= _currBar.Data.StartDate Then
            If MMInvertedRange.WillShow Then
                MMInvertedRange.Show(New Log(LogCategories.Error, "Attempt to set an inverted range with end date of " & Me.dtpCurrRngEnd.Value.ToShortDateString _
                    & " which is before the start date of " & CStr(_currBar.Data.StartDate)))
            End If
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Commits a changed end, keeping the old start, in the same way the start handler commits a
    ''' changed start.
    ''' </summary>
    Private Sub dtpCurrRngEnd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles dtpCurrRngEnd.Validated
        If _currBar Is Nothing Then Exit Sub

        If Me.dtpCurrRngEnd.Value <> _currBar.Data.EndDate Then
            Dim oidr As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
            Dim prevData As ResponseData = myResource.PeriodResponseData(oidr)
            Dim undos As New UndoPack("Change of end date for limit range for " & myResource.GetTypeAndIDString & " " & oidr.ToString(myResource.DateDisplayFormat) _
                & " to " & Me.dtpCurrRngEnd.Value.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
            Dim ndr As New DateRange(oidr.Lower, Me.dtpCurrRngEnd.Value)
            OnRangeChanged(oidr, ndr, prevData, undos)
            UndoStack.Push(undos)
        End If
    End Sub

    ''' <summary>
    ''' Moves data from oldRng to newRng inside the caller's undo pack. newRng is clamped to the
    ''' timeframe first: with a timeframe of day 0 to day 30, a range of day 10 to day 40 becomes
    ''' day 10 to day 30. The old entry is cleared before the new one is written, so the last write
    ''' is the new data even where the ranges overlap.
    ''' </summary>
    Private Sub OnRangeChanged(ByVal oldRng As DateRange, ByVal newRng As DateRange, ByVal newData As ResponseData, ByVal undos As IUndoPack, Optional ByVal rebuild As Boolean = True)
        newRng.Lower = MathExt.Max(newRng.Lower, TFP.StartDate)
        newRng.Upper = MathExt.Min(newRng.Upper, TFP.EndDate)

        ' Suppresses separate undo pushes and rebuilds from the change events these two writes
        ' raise. Both flags are restored before the single rebuild.
        _pushUndo = False
        _rebuild = False
        myResource.PeriodResponseData(oldRng, undos) = Nothing
        myResource.PeriodResponseData(newRng, undos) = newData
        _pushUndo = True
        _rebuild = True
        If rebuild Then RebuildGantt()
    End Sub

    ''' <summary>
    ''' Writing Nothing for a range removes its data.
    ''' </summary>
    Private Sub ClearRange(ByVal dr As DateRange, ByVal undos As IUndoPack, Optional ByVal rebuild As Boolean = True)
        OnRangeDataChanged(dr, Nothing, undos, rebuild)
    End Sub

    ''' <summary>
    ''' Applies the same suppression as OnRangeChanged to a single write; a Nothing newData clears
    ''' the range.
    ''' </summary>
    Private Sub OnRangeDataChanged(ByVal dr As DateRange, ByVal newData As ResponseData, ByVal undos As IUndoPack, Optional ByVal rebuild As Boolean = True)
        _pushUndo = False
        _rebuild = False
        myResource.PeriodResponseData(dr, undos) = newData
        _pushUndo = True
        _rebuild = rebuild
        If rebuild Then RebuildGantt()
    End Sub

    ''' <summary>
    ''' Shorthand for the resource's timeframe, which sets the clamping bounds and the drag limits.
    ''' </summary>
    Private ReadOnly Property TFP() As ITimeframeProvider
        Get
            Return myResource.TimeframeProvider
        End Get
    End Property

    ''' <summary>
    ''' Edits the double-clicked bar without an immediate rebuild; _needRebuild makes
    ''' application_Idle rebuild after this event has finished.
    ''' </summary>
    Private Sub gntLimits_BarMouseDoubleClick(ByVal sender As Object, ByVal args As C1Common.Chart.BarMouseEventArgs) Handles gntLimits.BarMouseDoubleClick
        EditTask(args.BarData, False)
        _needRebuild = True
    End Sub

    Private Sub cmsItemEditRange_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemEditRange.Click, btnEditRng.Click
        If _currBar IsNot Nothing Then
            EditTask(_currBar.Data)
        End If
    End Sub

    ''' <summary>
    ''' Opens the range dialog prefilled with the bar's dates and existing data. On OK, the old
    ''' range is replaced by the dialog's range and data in one undo entry; on cancel nothing
    ''' changes.
    ''' </summary>
    Private Sub EditTask(ByVal toEdit As ExtendedGanttChart.BarData, Optional ByVal rebuild As Boolean = True)
        Dim oidr As New DateRange(toEdit.StartDate, toEdit.EndDate)
        Dim exData As ResponseData = myResource.PeriodResponseData(oidr)
        Using eetlf As New frmDefineDateRangeWithResponseData(toEdit.StartDate, toEdit.EndDate, exData, MyUtilities)
            If eetlf.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            Dim nuData As ResponseData = eetlf.ResponseData
            Dim nuDR As DateRange = eetlf.Range
            Dim undos As New UndoPack("Edit of response data for " & myResource.GetTypeAndIDString & " changing " & oidr.ToString(myResource.DateDisplayFormat) _
                & " = " & exData.ToString(myResource.DateDisplayFormat) & " to " & nuDR.ToString(myResource.DateDisplayFormat) & " = " & nuData.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
            OnRangeChanged(oidr, nuDR, nuData, undos, rebuild)
            UndoStack.Push(undos)
        End Using
    End Sub

    ''' <summary>
    ''' Range commands need a selected bar, and Clear needs at least one stored range.
    ''' </summary>
    Private Sub cmsGanttOps_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsGanttOps.Opening
        cmsItemResFillLeft.Enabled = _currBar IsNot Nothing
        cmsItemResFillRight.Enabled = _currBar IsNot Nothing
        cmsItemResFillBoth.Enabled = _currBar IsNot Nothing
        cmsItemDeleteRange.Enabled = _currBar IsNot Nothing
        cmsItemEditRange.Enabled = _currBar IsNot Nothing
        cmsItemClear.Enabled = myResource.PeriodResponseData.Count > 0
    End Sub

    ''' <summary>
    ''' Extends the selected range's end up to the next range. The key that follows the selected one
    ''' in enumeration is taken as its right neighbour, and the new end is MARGIN before that
    ''' neighbour's start. With no neighbour, the end goes to MARGIN before the timeframe end. A
    ''' range from day 10 to day 20 followed by one starting on day 30 ends at day 30 minus MARGIN.
    ''' </summary>
    Private Sub cmsItemResFillRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemResFillRight.Click
        If (_currBar Is Nothing) OrElse (myResource.PeriodResponseData.Count = 0) Then Exit Sub
        Dim nuEnd As Date = TFP.EndDate - DateRange.MARGIN
        Dim oldDurMark As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
        Dim drpm As IReadOnlyDateRangeMap(Of ResponseData) = myResource.PeriodResponseData
        Dim found As Boolean = False
        For Each dr As DateRange In drpm.Keys
            If found Then
                nuEnd = dr.Lower - DateRange.MARGIN
                Exit For
            Else
                If dr = oldDurMark Then
                    found = True
                End If
            End If
        Next
        Dim newMark As New DateRange(_currBar.Data.StartDate, nuEnd)
        'NOTE: Checking Markable.DateDurationEquals would probably be ideal, but it would also be good to avoid having to create scenario:
        If oldDurMark = newMark Then Exit Sub
        Dim resToFillUndos As New UndoPack("Fill right of limit range for " & myResource.GetTypeAndIDString & " changing " & oldDurMark.ToString(myResource.DateDisplayFormat) _
            & " to " & newMark.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
        ' The stored data for the old range is carried over to the widened range.
        OnRangeChanged(oldDurMark, newMark, myResource.PeriodResponseData(oldDurMark), resToFillUndos)
        UndoStack.Push(resToFillUndos)
    End Sub

    ''' <summary>
    ''' Delete removes the selected bar, and Handled stops further processing of the key.
    ''' </summary>
    Private Sub gntLimits_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gntLimits.KeyUp
        If _currBar IsNot Nothing AndAlso e.KeyCode = Keys.Delete Then
            DeleteCurrentTask()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Mirrors fill right. The key enumerated just before the selected one is the left neighbour,
    ''' and the new start is MARGIN after its end. When the selected range comes first, the start
    ''' becomes the timeframe start itself, with no margin. A neighbour ending on day 5 and a
    ''' selected range from day 10 to day 20 give a start of day 5 plus MARGIN.
    ''' </summary>
    Private Sub cmsItemResFillLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemResFillLeft.Click
        If (_currBar Is Nothing) OrElse (myResource.PeriodResponseData.Count = 0) Then Exit Sub
        Dim nuStart As Date = TFP.StartDate
        Dim oldDurMark As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
        Dim drpm As IReadOnlyDateRangeMap(Of ResponseData) = myResource.PeriodResponseData
        For Each dr As DateRange In drpm.Keys
            If dr = oldDurMark Then
                Exit For
            Else
                nuStart = dr.Upper + DateRange.MARGIN
            End If
        Next
        Dim newMark As New DateRange(nuStart, _currBar.Data.EndDate)
        'NOTE: Checking Markable.DateDurationEquals would probably be ideal, but it would also be good to avoid having to create scenario:
        If oldDurMark = newMark Then Exit Sub
        Dim resToFillUndos As New UndoPack("Fill left of limit range for " & myResource.GetTypeAndIDString & " changing " & oldDurMark.ToString(myResource.DateDisplayFormat) _
            & " to " & newMark.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
        OnRangeChanged(oldDurMark, newMark, myResource.PeriodResponseData(oldDurMark), resToFillUndos)
        UndoStack.Push(resToFillUndos)
    End Sub

    ''' <summary>
    ''' Runs the scans of both fill right and fill left on the same range, so both ends move in one
    ''' undo entry.
    ''' </summary>
    Private Sub cmsItemResFillBoth_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemResFillBoth.Click
        If (_currBar Is Nothing) OrElse (myResource.PeriodResponseData.Count = 0) Then Exit Sub
        Dim nuEnd As Date = TFP.EndDate - DateRange.MARGIN
        Dim oldDurMark As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
        Dim drpm As IReadOnlyDateRangeMap(Of ResponseData) = myResource.PeriodResponseData
        Dim found As Boolean = False
        For Each dr As DateRange In drpm.Keys
            If found Then
                nuEnd = dr.Lower - DateRange.MARGIN
                Exit For
            Else
                If dr = oldDurMark Then
                    found = True
                End If
            End If
        Next
        Dim nuStart As Date = TFP.StartDate
        For Each dr As DateRange In drpm.Keys
            If dr = oldDurMark Then
                Exit For
            Else
                nuStart = dr.Upper + DateRange.MARGIN
            End If
        Next
        Dim newMark As New DateRange(nuStart, nuEnd)
        'NOTE: Checking Markable.DateDurationEquals would probably be ideal, but it would also be good to avoid having to create scenario:
        If oldDurMark = newMark Then Exit Sub
        Dim resToFillUndos As New UndoPack("Fill both of limit range for " & myResource.GetTypeAndIDString & " changing " & oldDurMark.ToString(myResource.DateDisplayFormat) _
            & " to " & newMark.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
        Me.OnRangeChanged(oldDurMark, newMark, myResource.PeriodResponseData(oldDurMark), resToFillUndos)
        UndoStack.Push(resToFillUndos)
    End Sub

    ''' <summary>
    ''' Rebuilds, pushes the event's undo pack unless this form is writing under its own pack, and
    ''' sets NeedsChecks.
    ''' </summary>
    Private Sub myResource_BulkPeriodResponseDataChange(ByVal sender As ResponseFunction, ByVal args As ModifiedValueWithUndoEventArgs(Of IReadOnlyDateRangeMap(Of ResponseData))) Handles myResource.BulkPeriodResponseDataChange
        RebuildGantt()
        If _pushUndo Then UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' A change to a single range gets the same handling. While _rebuild is False, the RebuildGantt
    ''' call here returns immediately.
    ''' </summary>
    Private Sub myResource_ChangedPeriodResponseData(ByVal sender As ResponseFunction, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData)) Handles myResource.ChangedPeriodResponseData
        RebuildGantt()
        If _pushUndo Then UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Shows the reasons carried by a cancelled property change.
    ''' </summary>
    Private Sub myResource_ChangePropCanceled(Of T, EArgT As ReasonedCancelEventArgs)(ByVal sender As T, ByVal args As EArgT)
        DisplayCancellationReasons(args, True)
    End Sub


    ''' <summary>
    ''' The tooltip shows the hovered bar's range read from the series arrays, so during a drag it
    ''' shows the dragged dates rather than the stored ones.
    ''' </summary>
    Private Sub gntLimits_ShowTooltip(ByVal sender As Object, ByVal e As C1.Win.C1Chart.ShowTooltipEventArgs) Handles gntLimits.ShowTooltip
        Dim ser As C1.Win.C1Chart.ChartDataSeries
        ser = gntLimits.ChartGroups(e.GroupIndex).ChartData.Item(e.SeriesIndex)
        Dim limDR As New DateRange(CDate(ser.Y(e.PointIndex)), CDate(ser.Y1(e.PointIndex)))
        e.TooltipText = limDR.ToString(myResource.DateDisplayFormat)
    End Sub

    ''' <summary>
    ''' Decides what the press does. On a bar, a point right of the outline is the right edge, a
    ''' point left of it is the left edge, and anything else is the body. On empty plot area with
    ''' the left button, a provisional bar one MARGIN long is inserted at the clicked time and
    ''' treated as grabbed by its right edge, so dragging sizes it. A left press on any bar then
    ''' starts moving (body) or sizing (edge).
    ''' </summary>
    Private Sub gntLimits_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gntLimits.MouseDown
        Dim underMouse As ExtendedGanttChart.BarData = gntLimits.BarHitTest(e.X, e.Y, 0)
        Dim locOnBar As BarLocation = BarLocation.Other
        _moving = False
        _sizing = False
        _creating = False
        _lastMousePos = e.Location
        _mouseDownPos = e.Location
        If underMouse IsNot Nothing Then
            Dim outlineRect As Rectangle = GetOutlineRectangle(underMouse.Series, underMouse.Point)
            If e.X > (outlineRect.X + outlineRect.Width) Then
                locOnBar = BarLocation.RightEdge
            ElseIf e.X < outlineRect.X Then
                locOnBar = BarLocation.LeftEdge
            Else
                locOnBar = BarLocation.Other
            End If
        Else
            If e.Button = Windows.Forms.MouseButtons.Left Then
                gntLimits.ChartArea.ResetSizeDefault()
                Dim chartRect As New Rectangle(gntLimits.ChartArea.PlotArea.Location, gntLimits.ChartArea.PlotArea.Size)
                If Not chartRect.Contains(e.Location) Then
                    _creating = False
                Else
                    _creating = True
                    Dim grp As C1.Win.C1Chart.ChartGroup = gntLimits.ChartGroups(0)
                    Dim ser As C1.Win.C1Chart.ChartDataSeries = grp.ChartData(0)
                    Dim xval As Single, yval As Single, newpos As Integer
                    ' The Y data coordinate is the time value, as an OLE Automation date.
                    grp.CoordToDataCoord(e.X, e.Y, xval, yval)
                    Dim nsd As Date = Date.FromOADate(yval)
                    Dim ed As Date = nsd + DateRange.MARGIN
                    If ser.Length > 0 Then
                        Dim CurrentPoint As Integer = -1
                        Dim CurrentSeries As Integer = 0
                        Dim lastToggle As Integer = -1
                        grp.CoordToDataIndex(e.X, e.Y, C1.Win.C1Chart.CoordinateFocusEnum.YCoord, CurrentPoint, lastToggle, CurrentSeries)
                        newpos = 0
                        ' Finds the first bar that starts later than the click, so the series
                        ' stays in start order. If none does, the completed loop leaves newpos at
                        ' ser.Length and the insert appends. With an empty series, newpos stays 0.
                        For newpos = 0 To ser.Length - 1
                            Dim sd As Date = CDate(ser.Y(newpos))
                            If nsd < sd Then
                                Exit For
                            End If
                        Next
                    End If
                    ser.Y.Insert(newpos, nsd)
                    ser.Y1.Insert(newpos, ed)
                    ' BarData for the inserted point, at index newpos in series 0. The resource is
                    ' not touched until MouseUp.
                    underMouse = New ExtendedGanttChart.BarData(0, newpos, nsd, ed)
                    locOnBar = BarLocation.RightEdge
                End If
            End If
        End If

        SetCurrentTask(underMouse, locOnBar)
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _currBar IsNot Nothing Then
            _moving = (_currBar.Location = BarLocation.Other)
            _sizing = Not _moving
            gntLimits.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Commits a left-button gesture. startDR comes from the selection's saved dates and newDR from
    ''' the series arrays as MouseMove left them. A creation that was dragged goes to OnBarCreated;
    ''' one that was not dragged triggers a rebuild that drops the provisional bar. Moves and
    ''' resizes commit only if the mouse left the press point. All mode flags reset afterwards, but
    ''' only when a bar is selected.
    ''' </summary>
    Private Sub gntLimits_MouseUp(ByVal sender As Object, ByVal args As System.Windows.Forms.MouseEventArgs) Handles gntLimits.MouseUp
        If _currBar IsNot Nothing Then
            Dim startDR As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
            Dim currSer As C1.Win.C1Chart.ChartDataSeries = gntLimits.ChartGroups(0).ChartData.Item(_currBar.Data.Series)
            Dim ndx As Integer = _currBar.Data.Point
            Dim newDR As New DateRange(CDate(currSer.Y.Item(ndx)), CDate(currSer.Y1.Item(ndx)))
            If args.Button = Windows.Forms.MouseButtons.Left Then
                If _creating Then
                    If _created Then
                        OnBarCreated(newDR)
                    Else
                        RebuildGantt()
                    End If
                ElseIf _moving Then
                    If _moved Then OnBarMoved(startDR, newDR)
                ElseIf _sizing Then
                    If _sized Then OnBarSized(startDR, newDR)
                Else
                    'Click without drag
                    SetCurrentTask(Nothing, BarLocation.Other)
                End If
            End If
            _moving = False
            _sizing = False
            _creating = False
            _moved = False
            _sized = False
            _created = False
            _lastMousePos = args.Location
        End If
    End Sub

    ''' <summary>
    ''' A drawn range shorter than one day is discarded by rebuilding. Otherwise the dialog opens
    ''' with the drawn dates. On OK, the write goes through the resource with _pushUndo True, so the
    ''' change event handler rebuilds and pushes the event's undo pack; on cancel, the rebuild
    ''' removes the provisional bar.
    ''' </summary>
    Private Sub OnBarCreated(ByVal newRng As DateRange)
        If newRng.Duration.TotalDays < 1 Then
            RebuildGantt()
            Exit Sub
        End If
        Using defDRF As New frmDefineDateRangeWithResponseData(newRng.Lower, newRng.Upper, MyUtilities)
            If defDRF.ShowDialog = DialogResult.OK Then
                newRng = defDRF.Range
                Dim rd As ResponseData = defDRF.ResponseData
                myResource.PeriodResponseData(newRng) = rd
            Else
                RebuildGantt()
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Moves the stored data to the dragged range in one undo entry.
    ''' </summary>
    Private Sub OnBarMoved(ByVal oldRng As DateRange, ByVal newRng As DateRange)
        Dim undos As New UndoPack("Move of response data range for " & myResource.GetTypeAndIDString & " from " & oldRng.ToString(myResource.DateDisplayFormat) _
            & " to " & newRng.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
        OnRangeChanged(oldRng, newRng, myResource.PeriodResponseData(oldRng), undos)
        UndoStack.Push(undos)
    End Sub

    ''' <summary>
    ''' Commits like a move; a resize differs only in the undo text.
    ''' </summary>
    Private Sub OnBarSized(ByVal oldRng As DateRange, ByVal newRng As DateRange)
        Dim undos As New UndoPack("Change of response data range size for " & myResource.GetTypeAndIDString & " from " & oldRng.ToString(myResource.DateDisplayFormat) _
           & " to " & newRng.ToString(myResource.DateDisplayFormat) & ".", ICompoundUndoable.BehaviorType.Sequential)
        OnRangeChanged(oldRng, newRng, myResource.PeriodResponseData(oldRng), undos)
        UndoStack.Push(undos)
    End Sub

    ''' <summary>
    ''' Gives a live preview of a drag by changing only the series arrays; nothing reaches the
    ''' resource here. Moving shifts both ends by the time between the previous and current mouse
    ''' positions. If those map to day 5 and day 7, a bar from day 10 to day 20 becomes day 12 to
    ''' day 22, but only if the result stays inside the timeframe; otherwise this step is dropped.
    ''' With no drag active, hovering over an edge strip shows the resize cursor.
    ''' </summary>
    Private Sub gntLimits_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gntLimits.MouseMove

        Dim minx As Date = TFP.StartDate
        Dim maxx As Date = TFP.EndDate

        Me.Cursor = Cursors.Default
        ' Compared with the press point, not the last point, so moving back exactly to the press
        ' point clears the moved, sized or created flag.
        Dim isDragging As Boolean = _mouseDownPos <> e.Location
        If _moving Then
            _moved = isDragging
            Dim grp As C1.Win.C1Chart.ChartGroup = gntLimits.ChartGroups(0)
            Dim nm As Point = e.Location
            If nm <> _lastMousePos Then
                Dim wasY As Single, nowY As Single, wasX As Single
                grp.CoordToDataCoord(nm.X, nm.Y, wasX, nowY)
                grp.CoordToDataCoord(_lastMousePos.X, _lastMousePos.Y, wasX, wasY)
                Dim timeDiff As TimeSpan = Date.FromOADate(nowY) - Date.FromOADate(wasY)
                Dim ser As C1.Win.C1Chart.ChartDataSeries = grp.ChartData.SeriesList.Item(_currBar.Data.Series)
                Dim ndx As Integer = _currBar.Data.Point
                Dim nuStartY As Date = CDate(ser.Y.Item(ndx)) + timeDiff
                Dim nuEndY As Date = CDate(ser.Y1.Item(ndx)) + timeDiff
                If (nuStartY >= minx) AndAlso (nuEndY <= maxx) Then
                    ser.Y(ndx) = nuStartY
                    ser.Y1(ndx) = nuEndY
                End If
            End If
        ElseIf _sizing Then
            _sized = isDragging
            ' Creation is a sizing drag of the provisional bar's right edge, so the created flag
            ' is set here too.
            _created = isDragging
            Dim grp As C1.Win.C1Chart.ChartGroup = gntLimits.ChartGroups(0)
            Dim nm As Point = e.Location
            Dim ser As C1.Win.C1Chart.ChartDataSeries = grp.ChartData.SeriesList.Item(_currBar.Data.Series)
            Dim ndx As Integer = _currBar.Data.Point
            Dim otherY As Date = Nothing
            Dim compare As CompareFunc = Nothing
            Dim srs As C1.Win.C1Chart.ChartDataArray = Nothing
            ' The left edge changes starts (Y) and must stay Less than the end; the right edge
            ' changes ends (Y1) and must stay Greater than the start. The new value must also stay
            ' inside the timeframe.
            If _currBar.Location = BarLocation.LeftEdge Then
                srs = ser.Y
                otherY = CDate(ser.Y1(ndx))
                compare = AddressOf Less
            ElseIf _currBar.Location = BarLocation.RightEdge Then
                srs = ser.Y1
                otherY = CDate(ser.Y(ndx))
                compare = AddressOf Greater
            End If
            Dim wasX As Single, wasY As Single, nowY As Single
            grp.CoordToDataCoord(nm.X, nm.Y, wasX, nowY)
            grp.CoordToDataCoord(_lastMousePos.X, _lastMousePos.Y, wasX, wasY)
            Dim timeDiff As TimeSpan = Date.FromOADate(nowY) - Date.FromOADate(wasY)
            Dim nuY As Date = CDate(srs(ndx)) + timeDiff
            If (nuY >= minx) AndAlso (nuY <= maxx) AndAlso (compare(nuY, otherY)) Then
                srs(ndx) = nuY
            End If
        Else
            Dim underMouse As ExtendedGanttChart.BarData = gntLimits.BarHitTest(e.X, e.Y, 0)
            If underMouse IsNot Nothing Then
                Dim outlineRect As Rectangle = GetOutlineRectangle(underMouse.Series, underMouse.Point)
                If e.X > (outlineRect.X + outlineRect.Width) Then
                    Me.Cursor = Cursors.SizeWE
                ElseIf e.X < outlineRect.X Then
                    Me.Cursor = Cursors.SizeWE
                End If
            End If
        End If
        ' Stored after each event so the next offset is incremental; the refresh shows the preview
        ' and the outline.
        _lastMousePos = e.Location
        gntLimits.Refresh()
    End Sub

    Private Shared Function Less(ByVal d1 As Date, ByVal d2 As Date) As Boolean
        Return d1 < d2
    End Function

    Private Shared Function Greater(ByVal d1 As Date, ByVal d2 As Date) As Boolean
        Return d1 > d2
    End Function

    ''' <summary>
    ''' Applies colors(i) to point i of the series. colors must have at least as many entries as the
    ''' series has points, which RebuildGantt ensures by sizing both from the same map.
    ''' </summary>
    Private Sub ColorAllBars(ByVal seriesIndex As Integer, ByVal colors As Color())
        For i As Integer = 0 To gntLimits.ChartGroups(0).ChartData.SeriesList.Item(seriesIndex).Length - 1
            ColorPoint(seriesIndex, i, colors(i))
        Next
    End Sub

    ''' <summary>
    ''' Adds a point style that fills one point with c. RebuildGantt clears the style list before
    ''' recoloring, so styles don't accumulate.
    ''' </summary>
    Private Sub ColorPoint(ByVal seriesIndex As Integer, ByVal point As Integer, ByVal c As Color)
        Dim pt As C1.Win.C1Chart.PointStyle = gntLimits.ChartGroups(0).ChartData.PointStylesList.AddNewPointStyle
        pt.SeriesIndex = seriesIndex
        pt.PointIndex = point
        pt.FillStyle.Color1 = c

    End Sub

End Class
