' Plots how constraint violations change across solver iterations in three charts: one for hard
' response data, one for non-hard, and one for both. RefreshContents leads into ReloadCharts, and
' setting a new extractor or loading the control flags an immediate refresh. ReloadCharts reads
' the main solver run's iteration data under a read lock and asks ComputeValues for each
' configuration's accumulated violation and violation count at each shown iteration. ComputeValues
' gathers response sets, either through the ResponseSetExtractor or from the configuration itself.
' TallyRFValues splits each response function into cumulative, period and single-value parts, and
' the two ComputeCumViolAndLimViolCt overloads weigh each negative degree of satisfaction by days.
' The per-iteration max, mean and min feed six series per chart, then AutoZoom fits the Y axes and
' the legend grid is refreshed.
#Region " Imports "

Imports System.ComponentModel

Imports Common
Imports Common.BasicEnums
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Numeric.MathExt
Imports Common.ChartFX.Notification
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports TMO.Data


#End Region

Partial Public Class ucFeasibilityProgressPlot
       Inherits ucProgress

#Region " Fields "

	''' <summary>
	''' Optional source of the response set for each configuration; when Nothing, ComputeValues
	''' walks the configuration's own response sets instead.
	''' </summary>
	Private _respSetExtract As IResponseSetExtractor

#End Region

#Region " Constructor "

       '''<summary>
       '''Creates a new ucFeasibilityProgressPlot
       '''</summary>
       Public Sub New()

           Me.InitializeComponent()

           ' Set static labels:
           Me.chrtHard.Panes(0).AxisY.Title.Text = "Accumulated Violation"
           Me.chrtHard.Panes(1).AxisY.Title.Text = "# of Violations"
           ' The non-hard chart uses the same two-pane layout: pane 0 for accumulated violation
           ' and pane 1 for violation counts, matching index 0 and 1 of the range arrays passed to
           ' AutoZoom.
           Me.chrtNonHard.Panes(0).AxisY.Title.Text = "Accumulated Violation"
           Me.chrtNonHard.Panes(1).AxisY.Title.Text = "# of Violations"
       End Sub

#End Region ' Constructors

#Region " Properties "

       ''' <summary>
       ''' Gets or sets the <see cref="IResponseSetExtractor"/> implementation that is used to bind the
       ''' values and their associated <see cref="ResponseFunction"/>s.
       ''' </summary>
       ''' <value>The <see cref="IResponseSetExtractor"/> implementation.</value>
       <Browsable(False)> _
       Public Property ResponseSetExtractor() As IResponseSetExtractor
           Get
               Return Me._respSetExtract
           End Get
           Set(ByVal value As IResponseSetExtractor)
               ' Reassigning the same extractor is ignored so it triggers no redraw; a new one
               ' changes which response sets ComputeValues reads, so the charts are flagged for
               ' immediate refresh.
               If Object.ReferenceEquals(value, Me._respSetExtract) Then Return
               Me._respSetExtract = value
               Me.NeedImmediateRefresh = True
           End Set
       End Property

#End Region ' Properties

#Region " Methods "

       ''' <summary>
       ''' Refreshes the displayed data.
       ''' </summary>
       Public Overrides Sub RefreshContents()
           Me.ReloadCharts()
       End Sub

       ''' <summary>
       ''' Handles the <see cref="UserControl.Load"/> event.
       ''' </summary>
       ''' <param name="e">An <see cref="EventArgs"/> instance containing the data for this event.</param>
       Protected Overrides Sub OnLoad(ByVal e As EventArgs)
           MyBase.OnLoad(e)
           ' In the designer there is no solver data to plot, so only a running control requests
           ' its first refresh.
           If Me.DesignMode Then Return
           Me.NeedImmediateRefresh = True
       End Sub

       ''' <summary>
       ''' Rebuilds all three charts from scratch for iterations FirstShownIteration to
       ''' LastShownIteration, where -1 at either end means the first or last iteration present in
       ''' the data.
       ''' </summary>
       Protected Overridable Sub ReloadCharts(Optional ByVal lastItD As IterationData = Nothing)
           If Not Me.IsConfigured Then Return

           Dim firstShown As Integer = Me.FirstShownIteration
           Dim lastShown As Integer = Me.LastShownIteration

           ' An explicit but inverted range leaves the charts untouched; a -1 end is resolved
           ' later from the data.
           If lastShown > -1 AndAlso lastShown < firstShown Then Return

           ' Per-chart Y ranges gathered across every configuration of every plotted iteration:
           ' index 0 tracks accumulated violation and 1 violation count. The Low arrays start at
           ' Double.MinValue and keep the largest value seen, the High arrays start at
           ' Double.MaxValue and keep the smallest, and AutoZoom receives the High arrays as lows
           ' and the Low arrays as highs. MaxMax pairs collect hard tallies, MinMax non-hard and
           ' MeanMax the combined ones.
           Dim minLowMinMaxRanges As Double() = {Double.MinValue, Double.MinValue}
           Dim minHighMinMaxRanges As Double() = {Double.MaxValue, Double.MaxValue}
           Dim minLowMaxMaxRanges As Double() = {Double.MinValue, Double.MinValue}
           Dim minHighMaxMaxRanges As Double() = {Double.MaxValue, Double.MaxValue}
           Dim minLowMeanMaxRanges As Double() = {Double.MinValue, Double.MinValue}
           Dim minHighMeanMaxRanges As Double() = {Double.MaxValue, Double.MaxValue}

           Dim srinfo As SolverRunInfo = Me.myViewMgr.MainSolverRunInfo
           If srinfo Is Nothing Then Return

           Me.chrtHard.Data.Points = 0
           Me.chrtNonHard.Data.Points = 0
           Me.chrtAll.Data.Points = 0
           Dim ds As IterationDataSet = srinfo.AllData
           ' Holds the data set's read lock for the whole rebuild; the Finally below releases it
           ' even if a tally throws.
           ds.LockForReading(-1)
           Try
               ' Unresolved start: take the iteration of the first non-empty list; with no data at
               ' all it falls back to 0.
               If (firstShown = -1) Then
                   For Each l As List(Of IterationData) In ds.AllData
                       If l Is Nothing OrElse l.Count = 0 Then Continue For
                       firstShown = l(0).Iteration
                       Exit For
                   Next
               End If
               If (firstShown = -1) Then
                   firstShown = 0
               End If
               ' Unresolved end: scan backwards for the last non-empty list. If there is none,
               ' lastShown stays -1, so the point count below is 0, the loop does not run and the
               ' axes are left as they were.
               If (lastShown = -1) Then
                   For i As Integer = ds.AllData.Count - 1 To 0 Step -1
                       Dim l As List(Of IterationData) = ds.AllData(i)
                       If l Is Nothing OrElse l.Count = 0 Then Continue For
                       lastShown = l(0).Iteration
                       Exit For
                   Next
               End If

               ' One slot per iteration in range, e.g. first 3 and last 12 give 10 points.
               ' Iterations skipped for lacking data do not advance ptIndex, so the written points
               ' are packed at the front of the slots.
               Me.chrtHard.Data.Points = Math.Max((lastShown - firstShown + 1), 0)
               Me.chrtNonHard.Data.Points = Math.Max((lastShown - firstShown + 1), 0)
               Me.chrtAll.Data.Points = Math.Max((lastShown - firstShown + 1), 0)

               Dim firstPlottedIter As Integer = -1
               Dim lastPlottedIter As Integer = -1
               Dim ptIndex As Integer = 0
               ' ds.DataItems is indexed by iteration number, and only the first IterationData of
               ' each list is plotted.
               For iter As Integer = firstShown To lastShown
                   Dim l As IReadOnlyList(Of IterationData) = ds.DataItems(iter)
                   If l Is Nothing OrElse l.Count = 0 Then Continue For
                   Dim itD As IterationData = l(0)
                   ' An iteration without configurations is skipped because the means below divide
                   ' by the configuration count.
                   If (itD.Configurations.Count = 0) Then Continue For

                   ' First and last iterations that actually produced a point, used to set the X
                   ' axis limits.
                   If firstPlottedIter = -1 Then firstPlottedIter = iter
                   lastPlottedIter = Math.Max(lastPlottedIter, iter)

                   ' Per-iteration extremes and sums over configurations for the hard, non-hard
                   ' and combined tallies; the sums become means once divided by the configuration
                   ' count.
                   Dim maxMaxViolationHard As Double = Double.MinValue
                   Dim minMaxViolationHard As Double = Double.MaxValue
                   Dim avgMaxViolationHard As Double = 0
                   Dim maxCountHard As Integer = Integer.MinValue
                   Dim minCountHard As Integer = Integer.MaxValue
                   Dim avgCountHard As Double = 0

                   Dim maxMaxViolationNonHard As Double = Double.MinValue
                   Dim minMaxViolationNonHard As Double = Double.MaxValue
                   Dim avgMaxViolationNonHard As Double = 0
                   Dim maxCountNonHard As Integer = Integer.MinValue
                   Dim minCountNonHard As Integer = Integer.MaxValue
                   Dim avgCountNonHard As Double = 0

                   Dim maxMaxViolationAll As Double = Double.MinValue
                   Dim minMaxViolationAll As Double = Double.MaxValue
                   Dim avgMaxViolationAll As Double = 0
                   Dim maxCountAll As Integer = Integer.MinValue
                   Dim minCountAll As Integer = Integer.MaxValue
                   Dim avgCountAll As Double = 0

                   ' Each configuration is tallied three times: hard only (True), non-hard only
                   ' (False) and everything (Nothing); a tally pairs the accumulated violation
                   ' with the violation count.
                   For Each upgConfig As SOSUpgradeConfiguration In itD.Configurations

                       Dim tally As Pair(Of Double, Integer)
                       tally = Me.ComputeValues(upgConfig, True)
                       maxMaxViolationHard = Math.Max(tally.First, maxMaxViolationHard)
                       minMaxViolationHard = Math.Min(tally.First, minMaxViolationHard)
                       avgMaxViolationHard += tally.First
                       maxCountHard = Math.Max(tally.Second, maxCountHard)
                       minCountHard = Math.Min(tally.Second, minCountHard)
                       avgCountHard += tally.Second

                       ' Widens the hard chart's Y range over all plotted iterations, not just
                       ' this one.
                       minLowMaxMaxRanges(0) = Math.Max(tally.First, minLowMaxMaxRanges(0))
                       minLowMaxMaxRanges(1) = Math.Max(CDbl(tally.Second), minLowMaxMaxRanges(1))
                       minHighMaxMaxRanges(0) = Math.Min(tally.First, minHighMaxMaxRanges(0))
                       minHighMaxMaxRanges(1) = Math.Min(CDbl(tally.Second), minHighMaxMaxRanges(1))

                       tally = Me.ComputeValues(upgConfig, False)
                       maxMaxViolationNonHard = Math.Max(tally.First, maxMaxViolationNonHard)
                       minMaxViolationNonHard = Math.Min(tally.First, minMaxViolationNonHard)
                       avgMaxViolationNonHard += tally.First
                       maxCountNonHard = Math.Max(tally.Second, maxCountNonHard)
                       minCountNonHard = Math.Min(tally.Second, minCountNonHard)
                       avgCountNonHard += tally.Second

                       minLowMinMaxRanges(0) = Math.Max(tally.First, minLowMinMaxRanges(0))
                       minLowMinMaxRanges(1) = Math.Max(CDbl(tally.Second), minLowMinMaxRanges(1))
                       minHighMinMaxRanges(0) = Math.Min(tally.First, minHighMinMaxRanges(0))
                       minHighMinMaxRanges(1) = Math.Min(CDbl(tally.Second), minHighMinMaxRanges(1))

                       tally = Me.ComputeValues(upgConfig, Nothing)
                       maxMaxViolationAll = Math.Max(tally.First, maxMaxViolationAll)
                       minMaxViolationAll = Math.Min(tally.First, minMaxViolationAll)
                       avgMaxViolationAll += tally.First
                       maxCountAll = Math.Max(tally.Second, maxCountAll)
                       minCountAll = Math.Min(tally.Second, minCountAll)
                       avgCountAll += tally.Second

                       minLowMeanMaxRanges(0) = Math.Max(tally.First, minLowMeanMaxRanges(0))
                       minLowMeanMaxRanges(1) = Math.Max(CDbl(tally.Second), minLowMeanMaxRanges(1))
                       minHighMeanMaxRanges(0) = Math.Min(tally.First, minHighMeanMaxRanges(0))
                       minHighMeanMaxRanges(1) = Math.Min(CDbl(tally.Second), minHighMeanMaxRanges(1))
                   Next
                   ' X values are the iteration number itself, so gaps in the data show as gaps
                   ' along the axis while points stay contiguous in the slot array.
                   Dim index As Integer = itD.Iteration
                   Dim s As ChartFX.WinForms.IDataArray

                   ' Series 0-2 are max, mean and min accumulated violation and series 3-5 max,
                   ' mean and min counts; for example, tallies 2, 4 and 9 plot as 9, 5 and 2.
                   s = Me.chrtHard.Data.Y
                   Dim x As ChartFX.WinForms.IDataArray = Me.chrtHard.Data.X
                   x(0, ptIndex) = index : s(0, ptIndex) = maxMaxViolationHard
                   x(1, ptIndex) = index : s(1, ptIndex) = avgMaxViolationHard / itD.Configurations.Count
                   x(2, ptIndex) = index : s(2, ptIndex) = minMaxViolationHard
                   x(3, ptIndex) = index : s(3, ptIndex) = maxCountHard
                   x(4, ptIndex) = index : s(4, ptIndex) = avgCountHard / itD.Configurations.Count
                   x(5, ptIndex) = index : s(5, ptIndex) = minCountHard

                   s = Me.chrtNonHard.Data.Y
                   x = Me.chrtNonHard.Data.X
                   x(0, ptIndex) = index : s(0, ptIndex) = maxMaxViolationNonHard
                   x(1, ptIndex) = index : s(1, ptIndex) = avgMaxViolationNonHard / itD.Configurations.Count
                   x(2, ptIndex) = index : s(2, ptIndex) = minMaxViolationNonHard
                   x(3, ptIndex) = index : s(3, ptIndex) = maxCountNonHard
                   x(4, ptIndex) = index : s(4, ptIndex) = avgCountNonHard / itD.Configurations.Count
                   x(5, ptIndex) = index : s(5, ptIndex) = minCountNonHard

                   s = Me.chrtAll.Data.Y
                   x = Me.chrtAll.Data.X
                   x(0, ptIndex) = index : s(0, ptIndex) = maxMaxViolationAll
                   x(1, ptIndex) = index : s(1, ptIndex) = avgMaxViolationAll / itD.Configurations.Count
                   x(2, ptIndex) = index : s(2, ptIndex) = minMaxViolationAll
                   x(3, ptIndex) = index : s(3, ptIndex) = maxCountAll
                   x(4, ptIndex) = index : s(4, ptIndex) = avgCountAll / itD.Configurations.Count
                   x(5, ptIndex) = index : s(5, ptIndex) = minCountAll

                   ptIndex += 1
               Next

               ' Skipped when no iteration could be resolved, that is, when lastShown stayed -1.
               If firstShown <= lastShown Then
                   ' If no point was plotted, the ranges are still at their Double.MaxValue and
                   ' Double.MinValue seeds when passed here.
                   Me.AutoZoom(minHighMaxMaxRanges, minLowMaxMaxRanges, minHighMinMaxRanges, minLowMinMaxRanges, minHighMeanMaxRanges, minLowMeanMaxRanges)

                   With Me.chrtHard.AxisX
                       ' firstPlottedIter is -1 when nothing was plotted, so Math.Max then yields
                       ' firstShown. The hard chart also ends at the last plotted iteration, while
                       ' the other two end at lastShown. The step is a tenth of the span, e.g. 20
                       ' to 70 gives ticks every 5.
                       .Min = Math.Max(firstPlottedIter, firstShown)
                       .Max = If(lastPlottedIter = -1, lastShown, Math.Min(lastShown, lastPlottedIter))
                       .Step = (.Max - .Min) * 0.1
                   End With
                   With Me.chrtNonHard.AxisX
                       .Min = Math.Max(firstPlottedIter, firstShown)
                       .Max = lastShown
                       .Step = (.Max - .Min) * 0.1
                   End With
                   With Me.chrtAll.AxisX
                       .Min = Math.Max(firstPlottedIter, firstShown)
                       .Max = lastShown
                       .Step = (.Max - .Min) * 0.1
                   End With
               End If
           Finally
               ds.ReleaseReadingLock()
           End Try

           ' The legend grid is shared by the three charts: rows 0-5 take the color and text of
           ' the non-hard chart's series, using styles named Series1 to Series6. It runs outside
           ' the lock and reads only chart and grid state.
           For i As Integer = 0 To 5
               Dim seriesName As String = "Series" + (i + 1).ToString
               Dim stl As C1.Win.C1FlexGrid.CellStyle = Me.gridLegend.Styles(seriesName)
               stl.BackColor = Me.chrtNonHard.Series(i).Color
               Me.gridLegend.SetCellStyle(i, 0, stl)
               Me.gridLegend.Item(i, 1) = Me.chrtNonHard.Series(i).Text
           Next
       End Sub

       ''' <summary>
       ''' Sums accumulated violation and count for one configuration. Without an extractor it adds
       ''' up the configuration itself viewed as a ResponseSet, each of its model upgrade
       ''' configurations and each echelon response set; with one, only the extractor's response set
       ''' for the configuration is tallied.
       ''' </summary>
       Protected Function ComputeValues(ByVal upgConfig As SOSUpgradeConfiguration, ByVal hard As Boolean?) As Pair(Of Double, Integer)

           If Me._respSetExtract Is Nothing Then
               Dim tally As Pair(Of Double, Integer) = Me.ComputeValues(CType(upgConfig, ResponseSet), hard)
               For Each mupg As ModelUpgradeConfiguration In upgConfig.ModelUpgradeConfigs.Values
                   Dim tally2 As Pair(Of Double, Integer) = Me.ComputeValues(CType(mupg, ResponseSet), hard)
                   tally.First += tally2.First
                   tally.Second += tally2.Second
               Next
               For Each echResp As EchelonResponseSet In upgConfig.EchelonResponses.Values
                   Dim tally2 As Pair(Of Double, Integer) = Me.ComputeValues(CType(echResp, ResponseSet), hard)
                   tally.First += tally2.First
                   tally.Second += tally2.Second
               Next
               Return tally
           End If

           Dim rs As ResponseSet = Me._respSetExtract.ResponseSet(upgConfig, Nothing)
           Return Me.ComputeValues(rs, hard)
       End Function

       ''' <summary>
       ''' Adds up the tallies of every constraint and suboption dependency in the set, each paired
       ''' with its own Response; maxViolation is a sum, and a set with neither gives (0, 0).
       ''' </summary>
       Protected Function ComputeValues(ByVal rs As ResponseSet, ByVal hard As Boolean?) As Pair(Of Double, Integer)
           Dim maxViolation As Double = 0
           Dim violCount As Integer = 0
           For Each c As Constraint In rs.Constraints
               Dim r As Response = rs.Response(c)
               Dim tally As Pair(Of Double, Integer) = Me.TallyRFValues(c, r, hard)
               maxViolation += tally.First
               violCount += tally.Second
           Next

           For Each sd As SuboptionDependency In rs.SuboptionDependencies
               Dim r As Response = rs.Response(sd)
               Dim tally As Pair(Of Double, Integer) = Me.TallyRFValues(sd, r, hard)
               maxViolation += tally.First
               violCount += tally.Second
           Next

           Return MakePair(maxViolation, violCount)
       End Function

       ''' <summary>
       ''' Each enabled response mode adds independently, so a function using both cumulative and
       ''' period responses contributes both violations and both counts.
       ''' </summary>
       Protected Function TallyRFValues(ByVal rf As ResponseFunction, _
           ByVal rs As Response,
           ByVal hard As Boolean?) As Pair(Of Double, Integer)
           Dim tallyMaxViolation As Double = 0
           Dim tallyViolCount As Integer = 0

           If rf.UseCumulativeResponses Then
               Dim tally As Pair(Of Double, Integer) = ComputeCumViolAndLimViolCt(rf, rf.CumulativeResponseData, rs.CumulativeValues, hard)
               tallyMaxViolation += tally.First
               tallyViolCount += tally.Second
           End If
           If rf.UsePeriodResponses Then
               Dim tally As Pair(Of Double, Integer) = ComputeCumViolAndLimViolCt(rf, rf.PeriodResponseData, rs.PeriodValues, hard)
               tallyMaxViolation += tally.First
               tallyViolCount += tally.Second
           End If
           If rf.UseSingleValueResponse Then
               Dim tally As Pair(Of Double, Integer) = ComputeCumViolAndLimViolCt(rf, rs.SingularValue, hard)
               tallyMaxViolation += tally.First
               tallyViolCount += tally.Second
           End If

           Return MakePair(tallyMaxViolation, tallyViolCount)
       End Function

       ''' <summary>
       ''' Violation of a date-ranged response function. For each response-data range that passes
       ''' the hard filter and has nonzero relative importance, every overlapping value range with a
       ''' negative degree of satisfaction adds its shortfall times the overlap in days and counts
       ''' once. For example, a degree of -0.5 over a 10-day overlap adds 5.0 and 1.
       ''' </summary>
       Private Shared Function ComputeCumViolAndLimViolCt(ByVal respFunc As ResponseFunction,
                                                          ByVal rds As IReadOnlyDateRangeMap(Of ResponseData),
                                                          ByVal resps As IReadOnlyDateRangeMap(Of Double),
                                                          ByVal hard As Boolean?) As Pair(Of Double, Integer)
           Dim maxViolation As Double = 0
           Dim violCount As Integer = 0

           ' One instance is reset for each overlap, and only its duration is read.
           Dim tempRange As New DateRange
           For Each kvp As KeyValuePair(Of DateRange, ResponseData) In rds
               ' With hard set, only data of that kind counts; Nothing counts both kinds.
               If hard.HasValue AndAlso Not (kvp.Value.IsHard = hard) Then Continue For
               ' Data with zero relative importance never contributes.
               If kvp.Value.RelativeImportance = 0 Then Continue For

               For Each ret As KeyValuePair(Of DateRange, Double) In resps
                   If kvp.Key.Overlaps(ret.Key) Then
                       Dim value As Double = respFunc.DegreeOfSatisfaction(ret.Value, kvp.Value, False)
                       If value < 0 Then
                           ' The overlap runs from the later lower bound to the earlier upper
                           ' bound.
                           tempRange.SetLowerAndUpper(Max(kvp.Key.Lower, ret.Key.Lower), Min(kvp.Key.Upper, ret.Key.Upper), False)
                           maxViolation += (-value * tempRange.Duration.TotalDays)
                           violCount += 1
                       End If
                   End If
                   ' Stops scanning values once they start after this data range; this relies on
                   ' resps being enumerated in ascending order of lower bound.
                   If ret.Key.Lower > kvp.Key.Upper Then Exit For
               Next
           Next

           Return MakePair(maxViolation, violCount)
       End Function
       ''' <summary>
       ''' Single-value form: one response data applies, and a violation is weighted by the whole
       ''' timeframe in days, e.g. a degree of -0.2 over a 30-day timeframe gives (6.0, 1).
       ''' </summary>
       Private Shared Function ComputeCumViolAndLimViolCt(ByVal respFunc As ResponseFunction, _
           ByVal svr As Double,
           ByVal hard As Boolean?) As Pair(Of Double, Integer)

           Dim rd As ResponseData = respFunc.SingleValueResponseData
           If (hard.HasValue AndAlso Not (rd.IsHard = hard)) OrElse (rd.RelativeImportance = 0) Then
               Return MakePair(0.0, 0)
           End If

           Dim doS As Double = respFunc.DegreeOfSatisfaction(svr, rd, False)
           ' A zero or positive degree of satisfaction is not a violation.
           If doS >= 0 Then
               Return MakePair(0.0, 0)
           End If
           Return MakePair(respFunc.TimeframeProvider.Duration.InDays() * -doS, 1)
       End Function

       '''<summary>
       '''Auto-zooms the axis scale of all of the plots based on the highest range multiplier
       '''</summary>
       Private Sub AutoZoom(ByVal hardLows As Double(), _
           ByVal hardHis As Double(), _
           ByVal nonHardLows As Double(), _
           ByVal nonHardHis As Double(), _
           ByVal allLows As Double(), _
           ByVal allHis As Double())
           ' Pane 0 of each chart gets the accumulated-violation range and pane 1 the count range;
           ' the count panes pass True as the fourth argument where the accumulated panes pass
           ' False, and the remaining arguments are identical.
           Common.ChartFX.UtilFuncs.AutoZoom(hardLows(0), hardHis(0), Me.chrtHard.Panes(0).AxisY, False, 0, True, 1000.0)
           Common.ChartFX.UtilFuncs.AutoZoom(hardLows(1), hardHis(1), Me.chrtHard.Panes(1).AxisY, True, 0, True, 1000.0)
           Common.ChartFX.UtilFuncs.AutoZoom(nonHardLows(0), nonHardHis(0), Me.chrtNonHard.Panes(0).AxisY, False, 0, True, 1000.0)
           Common.ChartFX.UtilFuncs.AutoZoom(nonHardLows(1), nonHardHis(1), Me.chrtNonHard.Panes(1).AxisY, True, 0, True, 1000.0)
           Common.ChartFX.UtilFuncs.AutoZoom(allLows(0), allHis(0), Me.chrtAll.Panes(0).AxisY, False, 0, True, 1000.0)
           Common.ChartFX.UtilFuncs.AutoZoom(allLows(1), allHis(1), Me.chrtAll.Panes(1).AxisY, True, 0, True, 1000.0)
       End Sub

#End Region ' Methods

   End Class
