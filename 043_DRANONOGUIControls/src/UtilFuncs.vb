Imports System.Drawing.Drawing2D

Imports DRANONO
Imports Common.Extensions
Imports Common.Time
Imports Common.Collections
Imports Common.Util
Imports Common.Tuples

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports C1Common

''' <summary>
''' Holds only shared helpers; as a module it cannot be instanced, and DefaultInitializeGrid also serves as an extension of a grid.
''' </summary>
Public Module UtilFuncs

    ''' <summary>
    ''' Each call attaches the handlers again, so calling it twice on one grid runs each handler
    ''' twice per event.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Sub DefaultInitializeGrid(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal manageRightClick As Boolean = True, Optional ByVal manageRowIndices As Boolean = True)

        'manage right click selection (likely the most useful behavior)
        If (manageRightClick = True) Then
            AddHandler grid.MouseDown, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRightClickSelection
        End If

        'Auto-update bound row indices
        If (manageRowIndices = True) Then
            AddHandler grid.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        End If

    End Sub

    ''' <summary>
    ''' Labels the chart's AxisY, which the flip shows horizontally, with timeframe dates inside
    ''' the axis's current Min/Max. The axis range must be set before calling, because labels
    ''' are built from it.
    ''' </summary>
    Public Sub DefaultArrangeTimeAxis(ByVal gantt As C1.Win.C1Chart.C1Chart, ByVal tfp As ITimeframeProvider)
        'set horizontal axis appearance

        '' Set appearance of x-axis (will appear on left due to fancy flip)
        Dim xa As C1.Win.C1Chart.Axis = gantt.ChartArea.AxisY
        xa.AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
        xa.GridMajor.Visible = False
        xa.GridMajor.Thickness = 1
        xa.NoAnnoOverlap = False
        xa.AnnotationRotation = -75
        xa.TickMajor = C1.Win.C1Chart.TickMarksEnum.Outside
        xa.TickMinor = C1.Win.C1Chart.TickMarksEnum.None

        '' Clear out the value label axis
        xa.ValueLabels.Clear()

        '' Enumerate everything in the timeframe for us to reference
        Dim tfpVals As IReadOnlySortedIndexSet(Of DateTime) = tfp.EnumerateTimeframe()

        '' Get to populating the axes
        Dim vl As C1.Win.C1Chart.ValueLabelsCollection = xa.ValueLabels
        ' Axis Min/Max hold OLE Automation dates, so FromOADate turns them back into DateTime
        ' values.
        Dim overall_start As DateTime = DateTime.FromOADate(xa.Min)
        Dim overall_end As DateTime = DateTime.FromOADate(xa.Max)
        Dim TimeInterval As New TimeAccumulation(overall_end - overall_start, tfp.TimeUnits)
        Dim iDeltaUnits As Integer = CInt(TimeInterval.TotalPrimaryUnits)

        Dim ivl As C1.Win.C1Chart.ValueLabel

        Dim maxLabelsOnAxes As Integer = 13

        Dim dsProvided As New SortedIndexSet(Of DateTime)(maxLabelsOnAxes + 2)

        ' Number of unlabelled dates between labelled ones. For example, 60 units gives
        ' floor(60 / 15) - 1 = 3, so every 4th date gets text. With 15 units or fewer it is 0
        ' and every date gets text.
        Dim labDelta As Integer = Math.Max(CInt(Math.Floor(iDeltaUnits / (maxLabelsOnAxes + 2D))) - 1, 0)


        Dim iTopOutOfRange As Integer

        Dim backgroundLabel As C1.Win.C1Chart.ValueLabel

        '' Add the date labels (y-axis)
        With vl
            ' Starting the counter at labDelta makes the first in-range date always labelled.
            Dim vl_lastDateGap As Integer = labDelta
            For Each myD As DateTime In tfpVals
                If (myD < overall_start) Then
                    Continue For
                ElseIf (myD > overall_end) Then
                    Continue For
                Else
                    ivl = .AddNewLabel
                    ivl.GridLine = True
                    ivl.DateTimeValue = myD
                    If (vl_lastDateGap >= labDelta) Then
                        ivl.Text = myD.ToShortDateString
                        vl_lastDateGap = 0
                        dsProvided.Add(myD)
                    Else
                        ' Dates without text still get a gridline. Only labelled dates go into
                        ' dsProvided, which drives the tick spacing below.
                        ivl.Text = " "
                        vl_lastDateGap += 1
                    End If
                End If
            Next
        End With


        ' Both comparisons hold only when EndDate equals overall_end exactly. Then the end
        ' date gets its own labelled gridline.
        If (tfp.EndDate >= overall_end AndAlso tfp.EndDate <= overall_end) Then
            backgroundLabel = vl.AddNewLabel()
            backgroundLabel.GridLine = True
            backgroundLabel.DateTimeValue = tfp.EndDate
            backgroundLabel.Text = tfp.EndDate.ToShortDateString
            dsProvided.Add(tfp.EndDate)
        End If

        ' Label slots still free under the cap of 15. For example, 4 labelled dates leave 11
        ' for intermediate ticks.
        iTopOutOfRange = Math.Max(maxLabelsOnAxes + 2 - dsProvided.Count, 0)

        '' Only continue if we are ACTUALLY going to need to modify the ticksets due to the range
        '' Otherwise, there's no need to do any additional modifications, it will just use the labels directly from the ValueLabelsCollection
        If (iTopOutOfRange = 0 OrElse overall_start = overall_end) Then Return

        'first, figure out the values separating the used range of the axis, if there are any
        Dim ulLeft As Pair(Of Integer, Boolean) = Common.Collections.UtilFuncs.BinarySearch(tfpVals, overall_start, 0, Integer.MaxValue)
        Dim tfLeft As DateTime
        If ulLeft.Second = True Then
            tfLeft = tfpVals(ulLeft.First)
        Else
            ' If overall_start is not itself a timeframe date, the entry before the returned
            ' index brackets it on the left, clamped to index 0.
            tfLeft = tfpVals(Math.Max(ulLeft.First - 1, 0))
        End If
        Dim ulRight As Pair(Of Integer, Boolean) = Common.Collections.UtilFuncs.BinarySearch(tfpVals, overall_end, 0, Integer.MaxValue)
        Dim tfRight As DateTime
        If ulRight.Second = True Then
            tfRight = tfpVals(ulRight.First)
        ElseIf ulRight.First >= tfpVals.Count Then
            tfRight = tfp.EndDate
        Else
            tfRight = tfpVals(ulRight.First)
        End If

        Dim limitTinyRightBound, limitTinyLeftBound As Boolean

        Dim leftBound As DateTime
        Dim rightBound As DateTime

        ' If the axis reaches past either bracketing date, no intermediate ticks are added and
        ' only the labels above remain.
        If (overall_start < tfLeft) Then
            Return
        Else
            leftBound = overall_start
        End If
        If overall_end > tfRight Then
            Return
        Else
            rightBound = overall_end
        End If

        ' These flags mark a partial period between an axis edge and the first or last
        ' labelled date.
        limitTinyLeftBound = (dsProvided.Count > 0 AndAlso tfLeft <> leftBound)
        limitTinyRightBound = (dsProvided.Count > 0 AndAlso tfRight <> rightBound)

        ' Visible fraction of the left partial period. For example, tfLeft Jan 1, first label
        ' Feb 1 and leftBound Jan 16 give 15/31 ≈ 0.48.
        Dim ts_lb As Double = If(limitTinyLeftBound, (dsProvided(0) - leftBound).Ticks / (dsProvided(0) - tfLeft).Ticks, 0D)
        Dim ts_rb As Double = If(limitTinyRightBound, (rightBound - dsProvided.Last).Ticks / (tfRight - dsProvided.Last).Ticks, 0D)

        'in the case of no dsProvided, make the whole thing proportional to the window
        Dim ts_fm As Double = If(dsProvided.Count = 0, (rightBound - leftBound).Ticks / (tfRight - tfLeft).Ticks, 0D)

        ' Visible span counted in label gaps: whole gaps between labelled dates plus the
        ' visible fractions at each end.
        Dim ts_gv As Double = Math.Max(Math.Max(dsProvided.Count - 1, 0) + ts_lb + ts_rb + ts_fm, 0)

        ' Ticks per gap, at least 1. For example, 11 free slots over 3.5 gaps gives CInt(3.14)
        ' = 3.
        Dim nts_per As Integer = Math.Max(CInt(iTopOutOfRange / ts_gv), 1)


        Dim ts As TimeSpan
        Dim iStartIdx, cAdded As Integer
        Dim iAddStart As DateTime
        Dim iVs As DateTime

        ' With no labelled date in view, the whole bracketing period is split into nts_per
        ' steps. Stepping starts at the last step at or before leftBound.
        If dsProvided.Count = 0 Then
            ts = New TimeSpan(CLng((tfRight - tfLeft).Ticks / nts_per))
            iStartIdx = CInt(Math.Floor((leftBound - tfLeft).Ticks / ts.Ticks))
            iAddStart = tfLeft.AddTicks(iStartIdx * ts.Ticks)
            iVs = iAddStart
            Do While iVs <= rightBound
                ' IsTickDate skips dates that already carry a timeframe or end-date label, so
                ' no date is labelled twice.
                If (Not IsTickDate(iVs, tfp)) Then vl.Add(iVs, FormatDate(iVs, ts))
                iVs += ts
            Loop
        Else
            If (limitTinyLeftBound) Then
                ' The step comes from the full period tfLeft..dsProvided(0), so spacing
                ' matches the inner gaps. The iStartIdx steps before leftBound are skipped.
                ts = New TimeSpan(CLng((dsProvided(0) - tfLeft).Ticks / nts_per))
                iStartIdx = CInt(Math.Floor((leftBound - tfLeft).Ticks / ts.Ticks))
                iAddStart = tfLeft.AddTicks(iStartIdx * ts.Ticks)
                ' Adds steps iStartIdx through nts_per - 1, stopping one step short of
                ' dsProvided(0).
                cAdded = nts_per - iStartIdx
                For i As Integer = 1 To cAdded
                    If (Not IsTickDate(iAddStart, tfp)) Then vl.Add(iAddStart, FormatDate(iAddStart, ts))
                    iAddStart += ts
                Next
            End If
            For i As Integer = 0 To dsProvided.Count - 2
                Dim x1, x2 As DateTime
                x1 = dsProvided(i)
                x2 = dsProvided(i + 1)
                ' Each gap gets nts_per - 1 inner ticks, because its endpoints are already
                ' labels. For example, nts_per 3 puts ticks at 1/3 and 2/3.
                Dim tsDelta As New TimeSpan(CLng((x2 - x1).Ticks / nts_per))
                For j As Integer = 1 To nts_per - 1
                    x1 += tsDelta
                    If (Not IsTickDate(x1, tfp)) Then vl.Add(x1, FormatDate(x1, tsDelta))
                Next
            Next
            If (limitTinyRightBound) Then
                Dim tsDelta As New TimeSpan(CLng((tfRight - dsProvided.Last).Ticks / nts_per))
                Dim xStartDate As DateTime = dsProvided.Last
                ' Steps counted back from tfRight that lie past rightBound are dropped. The
                ' rest are added after the last labelled date.
                Dim cSkip As Integer = CInt(Math.Floor((tfRight - rightBound).Ticks / tsDelta.Ticks))
                xStartDate += tsDelta
                Dim cAdd As Integer = nts_per - cSkip - 1
                For j As Integer = 1 To cAdd
                    If (Not IsTickDate(xStartDate, tfp)) Then vl.Add(xStartDate, FormatDate(xStartDate, tsDelta))
                    xStartDate += tsDelta
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies date range formatting to the input DateRange dependent upon the current TimeUnits setting of the ITimeframeProvider.
    ''' Useful for YQ should ever need to arise. Not implemented everywhere possible that a date range is used to label something
    ''' </summary>
    Public Function FormatDateRange(ByVal tfp As ITimeframeProvider, ByVal dr As DateRange, ByVal ldFormat As String, ByVal udFormat As String, ByVal layout As String) As String
        ' Only Quarter and Half rewrite placeholders: YQ/YH become the number, then every
        ' capital S becomes its suffix. For example, May gives "2" and "nd". Format strings
        ' passed here must not use S for anything else. Other units pass the formats through
        ' unchanged.
        Select Case tfp.TimeUnits

            Case TimeAccumulation.Units.QuarterYears
                Dim lowerQuarter As Integer = GUI.Controls.UtilFuncs.Quarter(dr.Lower)
                Dim upperQuarter As Integer = GUI.Controls.UtilFuncs.Quarter(dr.Upper)
                ldFormat = ldFormat.Replace("YQ", lowerQuarter.ToString).Replace("S", GUI.Controls.UtilFuncs.NumSuffix(lowerQuarter))
                udFormat = udFormat.Replace("YQ", upperQuarter.ToString).Replace("S", GUI.Controls.UtilFuncs.NumSuffix(upperQuarter))

            Case TimeAccumulation.Units.HalfYears
                Dim lowerHalf As Integer = GUI.Controls.UtilFuncs.Half(dr.Lower)
                Dim upperHalf As Integer = GUI.Controls.UtilFuncs.Half(dr.Upper)
                ldFormat = ldFormat.Replace("YH", lowerHalf.ToString).Replace("S", GUI.Controls.UtilFuncs.NumSuffix(lowerHalf))
                udFormat = udFormat.Replace("YH", upperHalf.ToString).Replace("S", GUI.Controls.UtilFuncs.NumSuffix(upperHalf))

        End Select

        Return dr.ToString(ldFormat, udFormat, layout)
    End Function

    ''' <summary>
    ''' Since DateTime does not yet support a property to return a quarter and half interval
    ''' </summary>
    Public ReadOnly Property Quarter(ByVal ofDate As DateTime) As Integer
        Get
            Dim mo As Integer = ofDate.Month
            ' Months 1–3 give 1, 4–6 give 2, 7–9 give 3, and 10–12 give 4.
            Return If(mo < 4, 1, If(mo < 7, 2, If(mo < 10, 3, 4)))
        End Get
    End Property

    Public ReadOnly Property Half(ByVal ofDate As DateTime) As Integer
        Get
            Return If(ofDate.Month < 7, 1, 2)
        End Get
    End Property

    ''' <summary>
    ''' Only 1–3 get their own suffix; every other value gets "th", which covers quarters and
    ''' halves.
    ''' </summary>
    Public ReadOnly Property NumSuffix(ByVal ofQty As Integer) As String
        Get
            Select Case ofQty
                Case 1
                    Return "st"
                Case 2
                    Return "nd"
                Case 3
                    Return "rd"
                Case Else
                    Return "th"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' True when startDate lies on a boundary of the unit: January 1 for Year/Decade, month 1
    ''' or 7 for Half, and months 1, 4, 7 or 10 for Quarter. Week is never treated as aligned,
    ''' and unlisted units give False.
    ''' </summary>
    Public ReadOnly Property IsBlockStartTime(ByVal startDate As Date, ByVal units As TimeAccumulation.Units) As Boolean
        Get
            Select Case units
                Case TimeAccumulation.Units.FiveYears, TimeAccumulation.Units.Years
                    Return startDate.Day = 1 AndAlso startDate.Month = 1
                Case TimeAccumulation.Units.HalfYears
                    Return startDate.Day = 1 AndAlso (startDate.Month - 1) Mod 6 = 0
                Case TimeAccumulation.Units.QuarterYears
                    Return startDate.Day = 1 AndAlso (startDate.Month - 1) Mod 3 = 0
                Case TimeAccumulation.Units.Months
                    Return startDate.Day = 1
                Case TimeAccumulation.Units.Weeks
                    Return False
                Case TimeAccumulation.Units.Days
                    Return startDate.Hour = 0
                Case TimeAccumulation.Units.Minutes
                    Return startDate.Second = 0
                Case TimeAccumulation.Units.Seconds
                    Return startDate.Millisecond = 0
                Case TimeAccumulation.Units.Milliseconds
                    Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the tuple containing the three formats (in order) needed to apply with FormatDateRange to the tuple in
    ''' order to create the desired dual formatted label for date ranges that occur within tfp.
    ''' </summary>
    ''' <param name="tfp">An ITimeframeProvider object for which to get date format for the appropriate resolution</param>
    ''' <returns>A triple tuple containing first the lower date format string, then the upper date format string, then the string
    ''' holding the appropriate values for a Layout string.</returns>
    Public Function GetColumnDateFormat(ByVal tfp As ITimeframeProvider) As Common.Tuples.Tuple(Of String, String, String)


        ' Without a timeframe, a plain short-date interval format is used.
        If tfp Is Nothing Then
            Return MakeTuple("d", "d", "[{0}, {1}]")
        End If

        Dim tu As TimeAccumulation.Units = tfp.TimeUnits
        Dim startDate As DateTime = tfp.StartDate
        Dim isStartOfBlock As Boolean = GUI.Controls.UtilFuncs.IsBlockStartTime(startDate, tu)

        If isStartOfBlock = True Then
            Select Case tu
                Case TimeAccumulation.Units.FiveYears
                    Return MakeTuple("yyyy", "yyyy", "{0} - {1}")
                Case TimeAccumulation.Units.Years
                    Return MakeTuple("yyyy", "yyyy", "{0}")
                Case TimeAccumulation.Units.HalfYears
                    ' The quoted parts are literal text for DateTime formatting. YH and S are
                    ' replaced by FormatDateRange beforehand.
                    Return MakeTuple("YH""S"" ""Half"" ""'""yy", "YH""S"" ""Half"" ""'""yy", "{0}")
                Case TimeAccumulation.Units.QuarterYears
                    Return MakeTuple("YQ""S"" ""Qtr"" ""'""yy", "YQ""S"" ""Qtr"" ""'""yy", "{0}")
                Case TimeAccumulation.Units.Months
                    Return MakeTuple("MMM ""'""yy", "MMM ""'""yy", "{0}")
                Case TimeAccumulation.Units.Weeks
                    Return MakeTuple("M/d", "M/d/yy", "{0} - {1}")
                Case TimeAccumulation.Units.Minutes
                    Return MakeTuple("M/d/yy H/m", "M/d/yy H/m", "{0}")
                Case TimeAccumulation.Units.Seconds
                    Return MakeTuple("M/d/yy H/m/s", "M/d/yy H/m/s", "{0}")
                Case TimeAccumulation.Units.Milliseconds
                    Return MakeTuple("M/d/yy H/m/s.fff", "M/d/yy H/m/s.fff", "{0}")
                Case Else : Return MakeTuple("d", "d", "[{0}, {1}]")
            End Select
        Else
            Select Case tu
                ' These range cases depend on the numeric order of TimeAccumulation.Units.
                Case TimeAccumulation.Units.Milliseconds To TimeAccumulation.Units.Minutes
                    Return MakeTuple("g", "g", "{0} - {1}")
                Case TimeAccumulation.Units.Weeks To TimeAccumulation.Units.FiveYears
                    Return MakeTuple("d", "d", "{0} - {1}")
                Case Else
                    Return MakeTuple("d", "d", "[{0}, {1}]")
            End Select
        End If

    End Function

    ''' <summary>
    ''' Wrapper for default format string overload. Creates the string for the formatting for the date range within dr and the current ITimeframeProvider
    ''' </summary>
    ''' <param name="tfp">The ITimeframeProvider from which to get the rest of the information</param>
    ''' <param name="dr">The DateRange for which to consider and within which currently the provided ITimeframeProvider lies</param>
    ''' <param name="formatTup">The format information tuple that contains the three required format options for the FormatDateRange function</param>
    ''' <returns>The formatted string</returns>
    Public Function FormatDateRange(ByVal tfp As ITimeframeProvider, ByVal dr As DateRange, ByVal formatTup As Common.Tuples.Tuple(Of String, String, String)) As String
        Return FormatDateRange(tfp, dr, formatTup.First, formatTup.Second, formatTup.Third)
    End Function

    <Flags()> _
    Public Enum RectangleCorners
        None = 0
        TopLeft = 1
        TopRight = 2
        BottomRight = 4
        BottomLeft = 8
        All = TopLeft Or TopRight Or BottomRight Or BottomLeft
        Left = TopLeft Or BottomLeft
        Right = TopRight Or BottomRight
    End Enum

    ''' <summary>
    ''' The path runs clockwise, starting up the left edge. Corners not selected stay square
    ''' because the edges run to the rectangle's corners. The figure is not closed explicitly,
    ''' and the caller owns the returned GraphicsPath. A radius of exactly half the width or
    ''' height is allowed: a 20×10 rectangle takes a radius up to 5.
    ''' </summary>
    Public Function DrawRoundedRectangle( _
     rect As Rectangle, radius As Single, Optional ByVal corners As RectangleCorners = RectangleCorners.All) As GraphicsPath
        Dim path As New GraphicsPath

        If radius > (rect.Width / 2) OrElse radius > (rect.Height / 2) Then
            Throw New Exception("Attempt to draw rounded rectangle with a corner radius that is greater than 1/2 the width or height of the rectangle.")
        End If

        Dim diameter As Single = 2 * radius
        Dim corTL As Boolean = ((corners And RectangleCorners.TopLeft) <> 0)
        Dim corTR As Boolean = ((corners And RectangleCorners.TopRight) <> 0)
        Dim corBL As Boolean = ((corners And RectangleCorners.BottomLeft) <> 0)
        Dim corBR As Boolean = ((corners And RectangleCorners.BottomRight) <> 0)

        Dim bottomEdgeEnd As Single = If(corBL, rect.Bottom - radius, rect.Bottom)
        Dim topEdgeStart As Single = If(corTL, rect.Top + radius, rect.Top)

        ' Left edge
        path.AddLine(rect.Left, bottomEdgeEnd, rect.Left, topEdgeStart)
        ' Top left arc
        If corTL Then path.AddArc(rect.Left, rect.Top, diameter, diameter, 180, 90)

        Dim leftEdgeEnd As Single = If(corTL, rect.Left + radius, rect.Left)
        Dim rightEdgeStart As Single = If(corTR, rect.Right - radius, rect.Right)
        path.AddLine(leftEdgeEnd, rect.Top, rightEdgeStart, rect.Top)
        ' Top right arc
        If corTR Then path.AddArc(rect.Right - diameter, rect.Top, diameter, diameter, 270, 90)

        Dim topEdgeEnd As Single = If(corTR, rect.Top + radius, rect.Top)
        Dim bottomEdgeStart As Single = If(corBR, rect.Bottom - radius, rect.Bottom)
        ' Right edge
        path.AddLine(rect.Right, topEdgeEnd, rect.Right, bottomEdgeStart)
        ' Bottom right arc
        If corBR Then path.AddArc(rect.Right - diameter, rect.Bottom - diameter, diameter, diameter, 0, 90)

        Dim rightEdgeEnd As Single = If(corBR, rect.Right - radius, rect.Right)
        Dim leftEdgeStart As Single = If(corBL, rect.Left + radius, rect.Left)
        ' Bottom edge
        path.AddLine(leftEdgeStart, rect.Bottom, rightEdgeEnd, rect.Bottom)

        If corBL Then _
            path.AddArc(rect.Left, rect.Bottom - diameter, diameter, diameter, 90, 90)

        Return path

    End Function

    ''' <summary>
    ''' The colour seen where <paramref name="over"/> is painted on top of
    ''' <paramref name="under"/> (source-over alpha compositing). For example, a half transparent
    ''' red over opaque blue gives an opaque purple.
    ''' </summary>
    Public Function ComputeAlphaBlend(ByVal under As Color, ByVal over As Color) As Color
        Dim aOver As Double = over.A / 255.0
        Dim aUnder As Double = under.A / 255.0
        Dim aOut As Double = aOver + aUnder * (1.0 - aOver)
        If aOut <= 0 Then Return Color.Transparent
        Dim mix = Function(cOver As Byte, cUnder As Byte) CInt(Math.Round((cOver * aOver + cUnder * aUnder * (1.0 - aOver)) / aOut))
        Return Color.FromArgb(CInt(Math.Round(aOut * 255.0)), mix(over.R, under.R), mix(over.G, under.G), mix(over.B, under.B))
    End Function

    ''' <summary>
    ''' Gets the re-rangedString using the input font if the given width is not large enough to contain the whole thing.
    ''' If the input string fits within the width, returns the input string. Else, trims the string by one character etc
    ''' until there is enough room to add the ellipse at the end. 
    ''' Useful for axis labels, tooltips, or word bubbles that need
    ''' to fit into a narrow box.
    ''' </summary>
    Public Function TrimWithEllipsis(ByVal origString As String, ByVal maxWidth As Integer, ByVal stringFont As Font) As String
        If String.IsNullOrEmpty(origString) Then Return origString
        Dim toMeasure As String = origString
        Dim mSize As New Size(maxWidth, 0)
        Dim totalWidth As Integer = TextRenderer.MeasureText(origString, stringFont, mSize).Width
        If totalWidth <= maxWidth Then
            Return toMeasure
        ElseIf maxWidth <= TextRenderer.MeasureText("...", stringFont, mSize).Width Then
            Return ""
        Else
            'get avg size of single character
            Dim letterWidth As Double = totalWidth / origString.Length
            'initialize our loop to reduce the string until shorter than maxWidth to get the correct one
            Dim trimToLength As Integer = Math.Max(0, origString.Length _
                    - Math.Floor((totalWidth - maxWidth) / letterWidth) - 3)
            'set the string
            toMeasure = origString.Substring(0, trimToLength)
            'Do until the string measured has the width acceptable...
            Do While TextRenderer.MeasureText(toMeasure & "...", stringFont, mSize).Width > maxWidth
                'if we reach a length of <1 then maxWidth is smaller than the width of 3 dots, so it's trouble
                If toMeasure.Length < 1 Then Exit Do
                ' Trims one character at a time. In the worst case the loop ends at "" and the
                ' result is just "...".
                toMeasure = toMeasure.Substring(0, toMeasure.Length - 1)
            Loop
            'return the string
            Return toMeasure & "..."
        End If
    End Function

    ''' <summary>
    ''' EnumerateTimeframe is called again for every candidate tick.
    ''' </summary>
    Private Function IsTickDate(d As DateTime, tfp As ITimeframeProvider) As Boolean
        If d = tfp.EndDate OrElse tfp.EnumerateTimeframe.Contains(d) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Finer steps get finer formats. Months are counted as 30 days and years as 365. For
    ''' example, a 45-day step gives "M/d" and a 2-hour step gives "H:m".
    ''' </summary>
    Private Function FormatDate(ByVal d As DateTime, ByVal delta As TimeSpan) As String
        Dim seconds As Double = delta.TotalSeconds
        Dim minutes As Double = delta.TotalMinutes
        Dim hours As Double = delta.TotalHours
        Dim days As Double = delta.TotalDays
        Dim months As Double = delta.TotalDays / 30
        Dim years As Double = delta.TotalDays / 365
        Dim datestring As String

        If years > 1 Then
            datestring = d.ToString("M/d/yyyy")
        ElseIf months > 1 Then
            datestring = d.ToString("M/d")
        ElseIf days > 1 Then
            datestring = d.ToString("ddd M/d H:m")
        ElseIf hours > 1 Then
            datestring = d.ToString("H:m")
        ElseIf minutes > 1 Then
            datestring = d.ToString("H:m:ss")
        ElseIf seconds > 1 Then
            datestring = d.ToString("m:ss.FFF")
        Else
            datestring = d.ToString("m:ss.FFFFFF")
        End If
        Return datestring
    End Function

    Sub New()
    End Sub

End Module
