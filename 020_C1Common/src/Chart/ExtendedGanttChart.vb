' Extends a C1Chart set up as an inverted Gantt chart, where each series is a row and each point
' is a bar whose start and end dates are stored in the series' Y and Y1 lists. The mouse overrides
' first run the base handler. They then call BarHitTest on group 0 and raise a bar event, carrying
' the bar's indices and dates, only when a bar lies under the pointer. AddSeries and RemoveSeries
' keep the X scrollbar range in step with the series count, and AddBar keeps each series ordered
' by start date. Labels are attached by group, series and point index and are placed over their
' bars each time the chart raises LayoutLabels.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports Common.Util


Namespace Chart

  Public Class ExtendedGanttChart
    Inherits C1.Win.C1Chart.C1Chart


#Region " Nested types and classes "

    ''' <summary>
    ''' Identifies one bar by its series and point index and holds the start and end dates read from
    ''' that point's Y and Y1 values.
    ''' </summary>
    Public Class BarData

      Public ReadOnly Property Series As Integer

      Public ReadOnly Property Point As Integer

      Public ReadOnly Property StartDate As Date

      Public ReadOnly Property EndDate As Date

      Public Sub New(
          series As Integer,
          point As Integer,
          startDate As Date,
          endDate As Date)

        _Series = series
        _Point = point
        _StartDate = startDate
        _EndDate = endDate

      End Sub

    End Class

    ''' <summary>
    ''' Adds the date under the pointer to a bar's identity; the date comes from the data Y value of
    ''' the clicked pixel.
    ''' </summary>
    Public Class HitTestInfo
      Inherits BarData

      Public ReadOnly Property StrikeDate As Date

      Public Sub New(
          strikeDate As Date,
          series As Integer,
          point As Integer,
          startDate As Date,
          endDate As Date)

        MyBase.New(series, point, startDate, endDate)
        _StrikeDate = strikeDate

      End Sub

      ''' <summary>
      ''' Copies the four values out of an existing BarData so HitTest can reuse the BarHitTest
      ''' result.
      ''' </summary>
      Friend Sub New(
          strikeDate As Date,
          bd As BarData)

        MyBase.New(bd.Series, bd.Point, bd.StartDate, bd.EndDate)
        _StrikeDate = strikeDate

      End Sub

    End Class

#End Region

#Region " Events "

    Public Event BarMouseUp(sender As Object, args As BarMouseEventArgs)

    Public Event BarMouseDown(sender As Object, args As BarMouseEventArgs)

    Public Event BarMouseDoubleClick(sender As Object, args As BarMouseEventArgs)

    Public Event BarMouseClick(sender As Object, args As BarMouseEventArgs)

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Returns Nothing unless the pixel lies inside a drawn bar whose data date falls within the Y
    ''' axis range now shown. The dates returned are the bar's stored start and end, not the date
    ''' under the pointer.
    ''' </summary>
    Public Function BarHitTest(
        x As Integer,
        y As Integer,
        Optional groupIndex As Integer = 0) As BarData

      Dim series As Integer = -1, pt As Integer = 0, ptpartner As Integer = -1
      Dim dataX As Double = -1, dataY As Double = -1

      With ChartArea.AxisY
        Dim yMin As Date = Date.FromOADate(.Min)
        Dim yMax As Date = Date.FromOADate(.Max)

        With ChartGroups(groupIndex)
          ' Finds the point nearest to the pixel, focusing on the Y coordinate, and gets back its
          ' series and point index (ptpartner).
          If Not .CoordToDataIndex(x, y, CoordinateFocusEnum.YCoord, series, ptpartner, pt) Then
            Return Nothing
          End If

          ' TFS #7336 - Clicking at white space at the fringes shouldn't count as a hit.
          If Not .DataIndexToRect(series, ptpartner).Contains(x, y) Then
            Return Nothing
          End If

          If Not .CoordToDataCoord(x, y, dataX, dataY) Then
            Return Nothing
          End If

          ' A date outside the axis Min..Max belongs to a part of the chart that is scrolled out
          ' of view, so it does not count as a hit.
          Dim dy As Date = Date.FromOADate(dataY)
          If dy < yMin OrElse dy > yMax Then
            Return Nothing
          End If

          With .ChartData(series)
            Dim start As Date = CDate(.Y(ptpartner))
            Dim [end] As Date = CDate(.Y1(ptpartner))
            Return New BarData(series, ptpartner, start, [end])
          End With
        End With
      End With
    End Function

    ''' <summary>
    ''' Runs the same hit test, then converts the pixel a second time to get the date under the
    ''' pointer. The result is Nothing if either step fails.
    ''' </summary>
    Public Function HitTest(
        x As Integer,
        y As Integer,
        Optional groupIndex As Integer = 0) As HitTestInfo

      Dim bd As BarData = Me.BarHitTest(x, y, groupIndex)
      If bd Is Nothing Then Return Nothing
      Dim dataX As Double = -1, dataY As Double = -1
      If Not ChartGroups(groupIndex).CoordToDataCoord(x, y, dataX, dataY) Then Return Nothing
      Return New HitTestInfo(Date.FromOADate(dataY), bd)

    End Function

    ''' <summary>
    ''' Reads the start (Y) and end (Y1) dates of a point directly, with no range checks; invalid
    ''' indices fail inside the chart's collections.
    ''' </summary>
    Public Function GetBarDates(
        series As Integer,
        point As Integer,
        Optional groupIndex As Integer = 0) As Pair(Of Date, Date)

      With ChartGroups(groupIndex).ChartData(series)
        Return New Pair(Of Date, Date)(
            CDate(.Y(point)),
            CDate(.Y1(point)))
      End With

    End Function

    ''' <summary>
    ''' Because the chart area is inverted, the date axis runs horizontally, so the pixel returned
    ''' is the X coordinate. It returns -1 for dates outside the visible axis range or when
    ''' conversion fails; the data X passed is 0, the first series' row.
    ''' </summary>
    Public Function GetPixelYLoc(
        ofDate As Date,
        Optional groupIndex As Integer = 0) As Integer

      With ChartArea.AxisY
        Dim yMin As Date = Date.FromOADate(.Min)
        Dim yMax As Date = Date.FromOADate(.Max)

        Dim x As Integer, y As Integer
        If ofDate < yMin OrElse ofDate > yMax Then
          Return -1
        End If

        If Not ChartGroups(groupIndex).DataCoordToCoord(0, ofDate.ToOADate, x, y) Then
          Return -1
        End If

        Return x
      End With

    End Function

    ''' <summary>
    ''' Resolves the series object from its index in the given group and delegates to the overload
    ''' below.
    ''' </summary>
    Public Overloads Function AddBar(
        series As Integer,
        startDate As Date,
        endDate As Date,
        Optional favorLater As Boolean = True,
        Optional groupIndex As Integer = 0) As Integer

      Return AddBar(ChartGroups(groupIndex).ChartData(series), startDate, endDate, favorLater)

    End Function

    ''' <summary>
    ''' Inserts a bar at the first position whose start date is later than the new one, so a series
    ''' that is already ordered by start date stays ordered. With starts 1,3,3,5 and a new start of
    ''' 3, favorLater True stops at index 3 and places it after the equal dates, while False stops
    ''' at index 1. Inserting shifts the indices of later points, so labels attached by point index
    ''' afterwards refer to different bars.
    ''' </summary>
    Public Overloads Function AddBar(
        series As C1.Win.C1Chart.ChartDataSeries,
        startDate As Date,
        endDate As Date,
        Optional favorLater As Boolean = True) As Integer

      Dim ix As Integer = 0
      For ix = 0 To series.Length - 1
        Dim dx As Date = CDate(series.Y(ix))
        If startDate < dx OrElse (startDate = dx AndAlso Not favorLater) Then
          Exit For
        End If
      Next
      ' Y and Y1 are inserted at the same index so each start stays paired with its end.
      series.Y.Insert(ix, startDate)
      series.Y1.Insert(ix, endDate)
      Return ix

    End Function

    ''' <summary>
    ''' Appends a series as a new row. The X scrollbar then spans -0.5 to count-0.5, so each row is
    ''' centred on its integer index; with 3 series the range is -0.5 to 2.5.
    ''' </summary>
    Public Function AddSeries(
        label As String,
        Optional styleInfo As FillStyle = Nothing,
        Optional groupIndex As Integer = 0) As C1.Win.C1Chart.ChartDataSeries

      With ChartGroups(groupIndex).ChartData.SeriesList
        Dim chartDataSeries As C1.Win.C1Chart.ChartDataSeries = .AddNewSeries
        chartDataSeries.Label = label
        If styleInfo IsNot Nothing Then
          chartDataSeries.FillStyle = styleInfo
        End If
        Dim seriesCount As Integer = .Count
        With ChartArea.AxisX.ScrollBar
          .Min = -0.5
          .Max = seriesCount - 0.5
        End With
        Return chartDataSeries
      End With

    End Function

    ''' <summary>
    ''' Returns False without changing anything when index is not below the series count. Otherwise
    ''' it removes the series and shrinks the X scrollbar range the same way AddSeries grows it.
    ''' </summary>
    Public Function RemoveSeries(index As Integer,
                                 Optional groupIndex As Integer = 0) As Boolean

      With ChartGroups(groupIndex).ChartData.SeriesList
        If index >= .Count Then
          Return False
        End If

        .RemoveAt(index)

        Dim seriesCount As Integer = .Count
        With ChartArea.AxisX.ScrollBar
          .Min = -0.5
          .Max = seriesCount - 0.5
        End With

        Return True
      End With

    End Function

    ''' <summary>
    ''' Adds a visible label attached to one data point. It is only placed over its bar when
    ''' PositionLabel runs, which happens on each LayoutLabels event.
    ''' </summary>
    Public Overridable Overloads Sub AddPointLabel(
        seriesIndex As Integer,
        point As Integer,
        label As String,
        Optional groupIndex As Integer = 0)

      With ChartLabels.LabelsCollection.AddNewLabel
        .Text = label
        .Compass = LabelCompassEnum.East
        .Visible = True
        With .AttachMethodData
          .GroupIndex = groupIndex
          .SeriesIndex = seriesIndex
          .PointIndex = point
        End With
      End With

    End Sub

    Public Overridable Overloads Sub ClearPointLabels()
      ChartLabels.LabelsCollection.Clear()
    End Sub

    ''' <summary>
    ''' A groupIndex of -1 or less matches labels in every group. BeginUpdate/EndUpdate in
    ''' Try/Finally groups all repositioning into one redraw, even if one placement throws.
    ''' </summary>
    Public Overridable Overloads Sub PositionAllLabels(Optional groupIndex As Integer = -1)

      BeginUpdate()
      Try
        For Each lab As C1.Win.C1Chart.Label In ChartLabels.LabelsCollection
          If groupIndex <= -1 OrElse lab.AttachMethodData.GroupIndex = groupIndex Then
            PositionLabel(lab)
          End If
        Next
      Finally
        EndUpdate()
      End Try

    End Sub

    Public Overridable Overloads Sub PositionLabels(
        seriesIndex As Integer,
        Optional groupIndex As Integer = -1)

      BeginUpdate()
      Try
        For Each lab As C1.Win.C1Chart.Label In ChartLabels.LabelsCollection
          With lab.AttachMethodData
            If .SeriesIndex = seriesIndex Then
              If groupIndex <= -1 OrElse .GroupIndex = groupIndex Then
                PositionLabel(lab)
              End If
            End If
          End With
        Next
      Finally
        EndUpdate()
      End Try

    End Sub

    ''' <summary>
    ''' Repositions only the first label that matches the series, point and group, then returns; the
    ''' Finally block still calls EndUpdate.
    ''' </summary>
    Public Overridable Overloads Sub PositionLabel(
        seriesIndex As Integer,
        pointIndex As Integer,
        Optional groupIndex As Integer = -1)

      BeginUpdate()
      Try
        For Each lab As C1.Win.C1Chart.Label In ChartLabels.LabelsCollection
          With lab.AttachMethodData
            If .SeriesIndex = seriesIndex AndAlso _
                .PointIndex = pointIndex Then
              If groupIndex <= -1 OrElse .GroupIndex = groupIndex Then
                PositionLabel(lab)
                Return
              End If
            End If
          End With
        Next
      Finally
        EndUpdate()
      End Try

    End Sub

#End Region

#Region " Event overrides, triggerers "

    ''' <summary>
    ''' Each mouse override calls the base handler first so normal chart handling and subscribers
    ''' still run. In design mode no bar events are raised, and hit testing always uses group 0.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(e As System.Windows.Forms.MouseEventArgs)

      MyBase.OnMouseDoubleClick(e)
      If MyBase.DesignMode Then Return

      Dim bd As BarData = BarHitTest(e.X, e.Y)
      If bd Is Nothing Then Return

      OnBarMouseDoubleClick(New BarMouseEventArgs(e, bd))

    End Sub

    Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.MouseEventArgs)

      MyBase.OnMouseClick(e)
      If MyBase.DesignMode Then Return

      Dim bd As BarData = BarHitTest(e.X, e.Y)
      If bd Is Nothing Then Return

      OnBarMouseClick(New BarMouseEventArgs(e, bd))

    End Sub

    Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)

      MyBase.OnMouseDown(e)
      If MyBase.DesignMode Then Return

      ' A shift-press shows the move cursor; OnMouseUp resets it to the default.
      If (Control.ModifierKeys And Keys.Shift) <> 0 Then
        Cursor = Cursors.NoMove2D
      End If

      Dim bd As BarData = BarHitTest(e.X, e.Y)
      If bd Is Nothing Then Return

      OnBarMouseDown(New BarMouseEventArgs(e, bd))

    End Sub

    Protected Overrides Sub OnMouseUp(e As System.Windows.Forms.MouseEventArgs)

      MyBase.OnMouseUp(e)
      If MyBase.DesignMode Then Return

      Me.Cursor = Cursors.Default
      Dim bd As BarData = BarHitTest(e.X, e.Y)

      If bd Is Nothing Then Return
      OnBarMouseUp(New BarMouseEventArgs(e, bd))

    End Sub

    Protected Overrides Sub OnMouseWheel(e As System.Windows.Forms.MouseEventArgs)

      MyBase.OnMouseWheel(e)
      If MyBase.DesignMode Then Return

      Dim axisX As Axis = MyBase.ChartArea.AxisX
      Dim axisY As Axis = MyBase.ChartArea.AxisY
      Dim doCtrl As Boolean = (ModifierKeys And Keys.Control) <> 0
      Dim doShift As Boolean = (ModifierKeys And Keys.Shift) <> 0
      Dim doAlt As Boolean = (ModifierKeys And Keys.Alt) <> 0
      ' Wheel deltas are converted to notches of 120, rounded by CInt. A high-resolution delta of
      ' 60 gives 0.5, which rounds to 0 and has no effect.
      Dim delta As Integer = CInt(e.Delta / 120)

      Const FACTOR As Double = 100
      ' One notch forward (delta 120) gives dd = -0.01, so zooming shrinks the scrollbar Scale by
      ' one hundredth per notch.
      Dim dd As Double = -(delta / FACTOR)
      If doCtrl AndAlso Not doShift AndAlso Not doAlt Then
        axisX.ScrollBar.Scale += dd
      ElseIf doCtrl AndAlso doShift AndAlso Not doAlt Then
        axisY.ScrollBar.Scale += dd
      ElseIf doShift AndAlso Not doCtrl AndAlso Not doAlt Then
        axisY.ScrollBar.Value += delta / 25
      ElseIf doShift And doCtrl AndAlso Not doAlt Then
        axisY.ScrollBar.Scale += dd
      ElseIf doAlt And doCtrl Then
        axisX.ScrollBar.Scale += dd
        axisY.ScrollBar.Scale += dd
      Else

        ' With no modifiers the rows scroll by notches divided by the series count, e.g. one notch
        ' across 4 series moves the X value by 0.25. A count of 0 is replaced by 2 to avoid
        ' dividing by zero.
        Dim ser_cnt As Integer = ChartGroups(0).ChartData.SeriesList.Count
        If ser_cnt = 0 Then ser_cnt = 2
        axisX.ScrollBar.Value -= CDbl(delta) / CDbl(ser_cnt)
      End If

    End Sub

    Protected Overridable Sub OnBarMouseUp(args As BarMouseEventArgs)

      RaiseEvent BarMouseUp(Me, args)

    End Sub

    Protected Overridable Sub OnBarMouseDown(args As BarMouseEventArgs)

      RaiseEvent BarMouseDown(Me, args)

    End Sub

    Protected Overridable Sub OnBarMouseDoubleClick(args As BarMouseEventArgs)

      RaiseEvent BarMouseDoubleClick(Me, args)

    End Sub

    Protected Overridable Sub OnBarMouseClick(args As BarMouseEventArgs)

      RaiseEvent BarMouseClick(Me, args)

    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)

      MyBase.OnResize(e)
      ResizeChartArea()

    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
      ' Ctrl+C copies an image of the whole control. The key is marked handled before the base
      ' handler runs, so handlers there can see that.
      If e.Control AndAlso e.KeyCode = Keys.C Then
        UtilFuncs.CopyChartToClipboard(Me)
        e.Handled = True
      End If
      MyBase.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' Fits the chart area inside the control with fixed pixel margins and places it just below the
    ''' header. It runs on every resize and once during construction.
    ''' </summary>
    Protected Overridable Sub ResizeChartArea()

      With MyBase.ChartArea
        Dim hdsz As Size = MyBase.Header.Size
        Dim sz As Size = MyBase.Size
        sz.Height -= (hdsz.Height - MyBase.Footer.Size.Height)
        sz.Width -= 15
        .Size = sz
        .Location = New Point(9, 3 + hdsz.Height)
      End With

    End Sub

#End Region

#Region " Layout "

    Private Sub InitializeComponent()

      Dim group0 As ChartGroup = MyBase.ChartGroups.Group0
      Dim chrtArea As Area = MyBase.ChartArea
      Dim axisX As Axis = chrtArea.AxisX
      Dim axisY As Axis = chrtArea.AxisY

      group0.ChartType = Chart2DTypeEnum.Gantt
      chrtArea.Inverted = True
      With chrtArea.Style
        .BackColor = Color.Transparent
        .Border.BorderStyle = BorderStyleEnum.Solid
      End With
      axisY.AnnoFormat = FormatEnum.FullDateTime
      With MyBase.Style
        .BackColor = Color.LightBlue
        .BackColor2 = Color.White
        .GradientStyle = GradientStyleEnum.BackwardDiagonal
      End With
      With axisY.ScrollBar
        .Visible = True
        .Appearance = ScrollBarAppearanceEnum.AlwaysVisible
      End With
      axisY.Compass = CompassEnum.West
      With axisX.ScrollBar
        .Visible = True
        .Appearance = ScrollBarAppearanceEnum.AlwaysVisible
      End With
      axisX.Reversed = True
      MyBase.ToolTip.Enabled = True
      ResizeChartArea()
      With MyBase.ChartLabels.DefaultLabelStyle
        .BackColor = Color.Transparent
        .GradientStyle = GradientStyleEnum.None
        .ForeColor = Color.Black
        .HorizontalAlignment = AlignHorzEnum.Center
        .VerticalAlignment = AlignVertEnum.Top
        .Autowrap = True
      End With

    End Sub

#End Region

#Region " Internals "

    ''' <summary>
    ''' The chart raises LayoutLabels when it lays out labels; every label in every group is
    ''' re-placed over its bar at that point.
    ''' </summary>
    Private Sub me_LayoutLabels(
        sender As Object,
        e As EventArgs) Handles Me.LayoutLabels

      Me.PositionAllLabels()

    End Sub

    ''' <summary>
    ''' Labels that are hidden or have no text are left where they are.
    ''' </summary>
    Private Overloads Sub PositionLabel(lab As C1.Win.C1Chart.Label)

      If Not lab.Visible OrElse String.IsNullOrEmpty(lab.Text) Then Return

      With lab.AttachMethodData
        Dim gidx As Integer = .GroupIndex
        Dim sidx As Integer = .SeriesIndex
        Dim pidx As Integer = .PointIndex

        ' A bar with no drawn area, for example one scrolled out of view, gives an empty
        ' rectangle. The label is then moved just past the control's right and bottom edges so it
        ' is not seen.
        Dim rc As Rectangle = ChartGroups(gidx).DataIndexToRect(sidx, pidx)
        If rc.Height <= 0 OrElse rc.Width <= 0 Then
          .X = Me.Size.Width + Me.Location.X + 2
          .Y = Me.Size.Height + Me.Location.Y + 2
        Else
          ' The label takes the bar's size and is anchored at the bar's left edge and vertical
          ' middle; AddPointLabel sets the compass to East.
          lab.Size = rc.Size
          .X = rc.X
          .Y = rc.Y + rc.Height / 2
        End If
      End With

    End Sub

#End Region

#Region " New "

    Public Sub New()

      Me.InitializeComponent()

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Mouse arguments that also carry the bar under the pointer; the button, clicks, position and
  ''' delta are copied from the original event.
  ''' </summary>
  Public Class BarMouseEventArgs
    Inherits MouseEventArgs

    Public ReadOnly Property BarData As ExtendedGanttChart.BarData

    Public Sub New(
        mouseArgs As MouseEventArgs,
        series As Integer,
        point As Integer,
        startDate As Date,
        endDate As Date)

      MyBase.New(
        mouseArgs.Button,
        mouseArgs.Clicks,
        mouseArgs.X,
        mouseArgs.Y,
        mouseArgs.Delta)
      ' Builds a new BarData from the separate values, unlike the overload below, which keeps the
      ' instance it is given.
      _BarData = New ExtendedGanttChart.BarData(series, point, startDate, endDate)

    End Sub

    Public Sub New(
        mouseArgs As MouseEventArgs,
        barData As ExtendedGanttChart.BarData)

      MyBase.New(
        mouseArgs.Button,
        mouseArgs.Clicks,
        mouseArgs.X,
        mouseArgs.Y,
        mouseArgs.Delta)
      _BarData = barData

    End Sub

  End Class

End Namespace
