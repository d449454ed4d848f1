' Charts how far the current solution misses its constraint and suboption-dependency limits, in
' three groups: hard limits, non-hard limits, and all limits. RebuildCharts calls ComputeValues
' once per group. ComputeValues gets a ResponseSet from the extractor and sums the tallies that
' TallyRFValues gives for each response function. TallyRFValues passes each enabled response kind
' to a helper. Each helper returns a pair: the negated degree of satisfaction weighted by days,
' and the number of violated limits. Until an extractor is set, IsConfigured is false and the
' charts are not rebuilt.
Imports System.ComponentModel
Imports DRANONO.GUI.Interfaces
Imports C1.Win.C1Command
Imports C1.Win.C1SplitContainer
Imports DRANONO.UI.Controls
Imports C1.Win.C1FlexGrid
Imports DRANONO.OptModelingGUI.Implementations
Imports DRANONO.UI.Forms
Imports DRANONO.GUI.Modeling
Imports DRANONO.DBHelp
Imports DRANONO.UI.Util
Imports DRANONO.GUI.Util
Imports Common.Util
Imports Common.Numeric

''' <summary>
''' Shows the level of infeasibilities in a  solution.
''' </summary>
Partial Public Class ucFeasibilityIndicator
  Inherits ucViewManaged


  Public Overrides Sub RefreshContents()
    RebuildCharts()
  End Sub
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)
    If DesignMode Then
      Exit Sub
    End If

    Me.Text = "Solution Infeasibility"
    If ViewManager IsNot Nothing Then
      Me.Text = Me.Text & " from " & ViewManager.StringID
    End If

    NeedImmediateRefresh = True

    ' Each chart gets the same two axis titles, one for each value RebuildCharts writes: series 0
    ' holds the weighted violation sum and series 1 the violation count.
    chrtHard.Panes(0).AxisY.Title.Text = "Accumulated Violation"
    chrtHard.Panes(1).AxisY.Title.Text = "# of Violations"

    chrtNonHard.Panes(0).AxisY.Title.Text = "Accumulated Violation"
    chrtNonHard.Panes(1).AxisY.Title.Text = "# of Violations"

    chrtAll.Panes(0).AxisY.Title.Text = "Accumulated Violation"
    chrtAll.Panes(1).AxisY.Title.Text = "# of Violations"
  End Sub

  Protected Overridable Sub RebuildCharts()
    If Not IsConfigured Then
      Exit Sub
    End If


    ' The points are cleared before the solution check, so a missing solution leaves all three
    ' charts empty rather than showing stale values.
    chrtHard.Data.Points = 0
    chrtNonHard.Data.Points = 0
    chrtAll.Data.Points = 0

    Dim upgConfig As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
    If upgConfig Is Nothing Then
      Exit Sub
    End If


    chrtHard.Data.Points = 1
    ' Passing True, False and then Nothing to ComputeValues selects hard limits, non-hard limits,
    ' and all limits regardless of hardness.
    Dim cumViolAndLimitViols = ComputeValues(upgConfig, True)
    With chrtHard.Data.Y
      .Item(0, 0) = cumViolAndLimitViols.First
      .Item(1, 0) = cumViolAndLimitViols.Second
    End With

    chrtNonHard.Data.Points = 1
    cumViolAndLimitViols = ComputeValues(upgConfig, False)
    With chrtNonHard.Data.Y
      .Item(0, 0) = cumViolAndLimitViols.First
      .Item(1, 0) = cumViolAndLimitViols.Second
    End With

    chrtAll.Data.Points = 1
    cumViolAndLimitViols = ComputeValues(upgConfig, Nothing)
    With chrtAll.Data.Y
      .Item(0, 0) = cumViolAndLimitViols.First
      .Item(1, 0) = cumViolAndLimitViols.Second
    End With


    ' The two legend rows take the colour and name of chrtNonHard's series 0 and 1: column 0 is
    ' the colour swatch and column 1 the series text. This only happens when a solution exists.
    Dim ctr As Integer
    For ctr = 0 To 1
      Dim styleName As String = "Series" & (ctr + 1)
      Dim gridStyle As CellStyle = Me.gridLegend.Styles(styleName)
      gridStyle.BackColor = chrtNonHard.Series(ctr).Color
      gridLegend.SetCellStyle(ctr, 0, gridStyle)
      gridLegend(ctr, 1) = chrtNonHard.Series(ctr).Text

    Next ctr


  End Sub


  ''' <summary>
  ''' Returns (0, 0) when the extractor yields no ResponseSet. Otherwise it adds the pairs for every
  ''' constraint and every suboption dependency.
  ''' </summary>
  Protected Function ComputeValues(ByVal upgConfig As SOSUpgradeConfiguration, ByVal hard As Boolean?) As Pair(Of Double, Integer)

    Dim cumViol As Double = 0
    Dim limViolCt As Integer = 0

    Dim rs As ResponseSet = _respSetExtract.ResponseSet(upgConfig, Nothing)
    If rs Is Nothing Then
      Return MakePair(Of Double, Integer)(cumViol, limViolCt)
    End If

    For Each ct As Constraint In rs.Constraints
      Dim r As Response = rs.Response(ct)
      Dim rfValues As Pair(Of Double, Integer) = TallyRFValues(ct, r, hard)
      cumViol += rfValues.First
      limViolCt += rfValues.Second
    Next ct
    For Each sd As SuboptionDependency In rs.SuboptionDependencies
      Dim r As Response = rs.Response(sd)
      Dim rfValues As Pair(Of Double, Integer) = TallyRFValues(sd, r, hard)
      cumViol += rfValues.First
      limViolCt += rfValues.Second
    Next sd
    Return MakePair(Of Double, Integer)(cumViol, limViolCt)
  End Function

  ''' <summary>
  ''' A response function can enable cumulative, period and single-value responses together, and
  ''' each enabled kind adds its own pair. ComputeValues relies on the default useTimePeriods, so it
  ''' always takes the time-period path.
  ''' </summary>
  Protected Function TallyRFValues(ByVal rf As ResponseFunction, ByVal rs As Response, ByVal hard As Boolean?, Optional ByVal useTimePeriods As Boolean = True) As Pair(Of Double, Integer)

    Dim cumViol As Double = 0
    Dim limViolCt As Integer = 0

    If rf.UseCumulativeResponses Then
      Dim rfValues1 As Pair(Of Double, Integer) = ComputeCumViolAndLimViolCt(rf, rf.CumulativeResponseData, rs.CumulativeValues, hard, useTimePeriods)
      cumViol += rfValues1.First
      limViolCt += rfValues1.Second
    End If

    If rf.UsePeriodResponses Then
      Dim rfValues2 As Pair(Of Double, Integer) = ComputeCumViolAndLimViolCt(rf, rf.PeriodResponseData, rs.PeriodValues, hard, useTimePeriods)
      cumViol += rfValues2.First
      limViolCt += rfValues2.Second
    End If

    If rf.UseSingleValueResponse Then
      Dim rfValues3 As Pair(Of Double, Integer) = ComputeCumViolAndLimViolCt(rf, rs.SingularValue, hard)
      cumViol += rfValues3.First
      limViolCt += rfValues3.Second
    End If

    Return MakePair(Of Double, Integer)(cumViol, limViolCt)

  End Function
  Protected Overrides ReadOnly Property IsConfigured() As Boolean
    Get
      Return MyBase.IsConfigured AndAlso _respSetExtract IsNot Nothing
    End Get
  End Property


  ''' <summary>
  ''' Chooses between weighting by the provider's time periods and weighting by the overlap of data
  ''' ranges with response ranges.
  ''' </summary>
  Private Shared Function ComputeCumViolAndLimViolCt(ByVal respFunc As ResponseFunction, ByVal rds As IReadOnlyDateRangeMap(Of ResponseData), ByVal resps As IReadOnlyDateRangeMap(Of Double), ByVal hard As Boolean?, ByVal useTimePeriods As Boolean) As Pair(Of Double, Integer)
    If useTimePeriods Then
      Return ComputeTPCumViolAndLimViolCt(respFunc, rds, resps, hard)
    Else
      Return ComputeRDCumViolAndLimViolCt(respFunc, rds, resps, hard)
    End If
  End Function

  ''' <summary>
  ''' Walks the timeframe provider's ranges and looks up both the limit data and the response for
  ''' each range. Ranges whose hardness does not match a non-null filter are skipped, as are ranges
  ''' with zero relative importance. For example, a degree of satisfaction of -0.5 over a 7-day
  ''' period adds 3.5 to the sum and 1 to the count.
  ''' </summary>
  Private Shared Function ComputeTPCumViolAndLimViolCt(ByVal respFunc As ResponseFunction, ByVal rds As IReadOnlyDateRangeMap(Of ResponseData), ByVal resps As IReadOnlyDateRangeMap(Of Double), ByVal hard As Boolean?) As Pair(Of Double, Integer)

    Dim cumViol As Double = 0
    Dim limViolCt As Integer = 0

    'loop through all the time periods
    Dim tpp As ITimeframeProvider = respFunc.TimeframeProvider
    For Each dr As DateRange In tpp.EnumerateTimeframeRanges
      Dim rd As ResponseData = rds.Item(dr)

      If hard.HasValue Then
        If rd.IsHard <> hard Then
          Continue For
        End If
      End If
      If rd.RelativeImportance = 0 Then
        Continue For
      End If

      Dim resp As Double = resps.Item(dr)
      Dim degSat As Double = respFunc.DegreeOfSatisfaction(resp, rd, False)
      ' Only negative satisfaction counts as a violation. Zero or positive values add nothing.
      If degSat < 0 Then
        cumViol += (-degSat) * dr.Duration.TotalDays
        limViolCt += 1
      End If

    Next dr

    Return MakePair(Of Double, Integer)(cumViol, limViolCt)

  End Function

  ''' <summary>
  ''' Compares each limit range against every response range it overlaps and weights each violation
  ''' by the length of the overlap. For example, a limit over days 0–10 and a response over days
  ''' 5–20 with satisfaction -0.2 overlap for 5 days, adding 1.0 and one count.
  ''' </summary>
  Private Shared Function ComputeRDCumViolAndLimViolCt(ByVal respFunc As ResponseFunction, ByVal rds As IReadOnlyDateRangeMap(Of ResponseData), ByVal resps As IReadOnlyDateRangeMap(Of Double), ByVal hard As Boolean?) As Pair(Of Double, Integer)

    Dim cumViol As Double = 0
    Dim limViolCt As Integer = 0

    'loop through each response function
    For Each de1 As KeyValuePair(Of DateRange, ResponseData) In rds
      Dim rd As ResponseData = de1.Value

      If hard.HasValue Then
        If rd.IsHard <> hard Then
          Continue For
        End If
      End If
      If rd.RelativeImportance = 0 Then
        Continue For
      End If

      For Each de2 As KeyValuePair(Of DateRange, Double) In resps
        Dim dr As DateRange = de2.Key
        If de1.Key.Overlaps(dr) Then
          Dim degSat As Double = respFunc.DegreeOfSatisfaction(de2.Value, rd, False)
          If degSat < 0 Then
            Dim interval As DateRange = New DateRange(MathExt.Max(de1.Key.Lower, dr.Lower), MathExt.Min(de1.Key.Upper, dr.Upper), True)
            cumViol += (-degSat) * interval.Duration.TotalDays
            limViolCt += 1
          End If
        End If
        ' The early exit assumes the response ranges are enumerated in ascending order, so no
        ' later range can overlap this limit range.
        If dr.Lower > de1.Key.Upper Then
          Exit For
        End If
      Next de2
    Next de1

    Return MakePair(Of Double, Integer)(cumViol, limViolCt)

  End Function
  ''' <summary>
  ''' A single value has no periods of its own, so a violation is weighted by the whole timeframe.
  ''' For example, satisfaction -0.1 over a 30-day timeframe gives (3.0, 1).
  ''' </summary>
  Private Shared Function ComputeCumViolAndLimViolCt(ByVal respFunc As ResponseFunction, ByVal svr As Double, ByVal hard As Boolean?) As Pair(Of Double, Integer)

    Dim rd As ResponseData = respFunc.SingleValueResponseData

    If hard.HasValue Then
      If rd.IsHard <> hard Then
        Return MakePair(Of Double, Integer)(0, 0)
      End If
    End If
    If rd.RelativeImportance = 0 Then
      Return MakePair(Of Double, Integer)(0, 0)
    End If

    Dim degSat As Double = respFunc.DegreeOfSatisfaction(svr, rd, False)
    If degSat >= 0 Then
      Return MakePair(Of Double, Integer)(0, 0)
    Else
      Return MakePair(Of Double, Integer)(respFunc.TimeframeProvider.Duration.InDays * -degSat, 1)
    End If

  End Function


  ''' <summary>
  ''' A change of solution sets the periodic-refresh flag rather than the immediate one.
  ''' </summary>
  Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
    NeedPeriodicRefresh = True
  End Sub


  Public Sub New()
    InitializeComponent()
    _respSetExtract = Nothing
  End Sub


  Public Sub New(ByVal viewMgr As ResultViewManager, ByVal extractor As IResponseSetExtractor)
    MyBase.New(viewMgr)


    InitializeComponent()

    _respSetExtract = extractor
  End Sub


  ''' <summary>
  ''' Hidden from the designer's property grid. Assigning the same extractor again does nothing;
  ''' assigning a different one flags an immediate refresh.
  ''' </summary>
  <Browsable(False)> _
  Public Property ResponseSetExtractor() As IResponseSetExtractor
    Get
      Return _respSetExtract
    End Get
    Set(ByVal value As IResponseSetExtractor)
      If value Is _respSetExtract Then
        Exit Property
      End If
      _respSetExtract = value
      NeedImmediateRefresh = True
    End Set
  End Property
  Private _respSetExtract As IResponseSetExtractor

End Class
