Option Strict On
Imports System.ComponentModel
Imports C1.Win.C1Chart

''' <summary>
''' Progress plot of one transformed response (e.g. "Overall Fitness"): for each iteration of the
''' main solver run it draws the minimum, maximum and mean value, over the iteration's
''' configurations, of the transformed response stored under ResponseTag.
''' </summary>
Public Class ucTransformedResponseProgressPlot
    Inherits ucResponseProgressPlot

#Region "Properties"
    ''' <summary>
    ''' Stays Nothing until ResponseTag is set. While it is Nothing or empty, IsConfigured is False
    ''' and RefreshChart draws nothing.
    ''' </summary>
    Private _respTag As String
    Private _chartTitle As String

    ''' <summary>
    ''' The key of the transformed response in each configuration's response set.
    ''' </summary>
    <Browsable(False)> _
    Public Property ResponseTag() As String
        Get
            Return _respTag
        End Get
        Set(ByVal value As String)
            ' Assigning the current tag again returns early, so no title reset or refresh is
            ' requested.
            If value = _respTag Then Return
            _respTag = value
            ResetTitle()
            ' Only a tag change asks for a data refresh, because the tag selects which values are
            ' plotted. A ChartTitle change only rebuilds the header.
            Me.NeedImmediateRefresh = True
        End Set
    End Property

    ''' <summary>
    ''' The chart header; without one the response tag is shown.
    ''' </summary>
    Public Property ChartTitle() As String
        Get
            Return _chartTitle
        End Get
        Set(ByVal value As String)
            If value = _chartTitle Then Return
            _chartTitle = value
            ResetTitle()
        End Set
    End Property
#End Region

#Region "Overrides"
    Protected Overrides ReadOnly Property IsConfigured() As Boolean
        Get
            Return MyBase.IsConfigured AndAlso Not String.IsNullOrEmpty(_respTag)
        End Get
    End Property

    Protected Overrides ReadOnly Property Title() As String
        Get
            ' An empty or Nothing ChartTitle falls back to the tag. For example, ChartTitle ""
            ' with tag "Fitness" gives "Fitness", and both Nothing give an empty string.
            Return If(String.IsNullOrEmpty(_chartTitle), If(_respTag, String.Empty), _chartTitle)
        End Get
    End Property

    Protected Overrides ReadOnly Property YLabel() As String
        Get
            Return If(_respTag, String.Empty)
        End Get
    End Property

    ''' <summary>
    ''' The series labelled Min, Max and Mean (declared by the chart's PropBag) are refilled, one
    ''' point per iteration that holds at least one configuration with the response.
    ''' </summary>
    Protected Overrides Sub RefreshChart()
        If Not IsConfigured Then Return
        ResetTitle()
        chrtProgress.ChartArea.AxisY.Text = YLabel

        Dim minSer As ChartDataSeries = Nothing
        Dim maxSer As ChartDataSeries = Nothing
        Dim avgSer As ChartDataSeries = Nothing
        ' Every series in group 0 is cleared, not just the three matched ones.
        For Each ser As ChartDataSeries In chrtProgress.ChartGroups.Group0.ChartData.SeriesList
            ser.X.Clear()
            ser.Y.Clear()
            If ser.Label = "Min" Then minSer = ser
            If ser.Label = "Max" Then maxSer = ser
            If ser.Label = "Mean" Then avgSer = ser
        Next
        ' If any of the three labelled series is missing, the chart is left with all its series
        ' empty.
        If minSer Is Nothing OrElse maxSer Is Nothing OrElse avgSer Is Nothing Then Return

        Dim info As SolverRunInfo = myViewMgr.MainSolverRunInfo
        If info Is Nothing Then Return
        Dim data As IterationDataSet = info.AllData

        Dim xs As New List(Of Double)
        Dim mins As New List(Of Double)
        Dim maxs As New List(Of Double)
        Dim avgs As New List(Of Double)

        ' The read lock is held for the whole walk over the iteration data. Finally releases it
        ' even if reading a response throws.
        data.LockForReading(-1)
        Try
            Dim firstIteration As Integer = Me.FirstShownIteration
            Dim lastIteration As Integer = Me.LastShownIteration
            For Each iters As Common.Collections.List(Of IterationData) In data.AllData
                If iters Is Nothing OrElse iters.Count = 0 Then Continue For
                ' Each entry of AllData is a list, but only its first IterationData is read.
                Dim iter As IterationData = iters(0)
                ' A bound of -1 leaves that side open. With first 3 and last 5, only iterations 3
                ' to 5 are plotted.
                If firstIteration > -1 AndAlso iter.Iteration < firstIteration Then Continue For
                If lastIteration > -1 AndAlso iter.Iteration > lastIteration Then Continue For

                ' Starting at the extreme values means the first response read replaces both.
                Dim minResp As Double = Double.MaxValue
                Dim maxResp As Double = Double.MinValue
                Dim sum As Double = 0
                Dim count As Integer = 0
                For Each config As SOSUpgradeConfiguration In iter.Configurations
                    Dim respSet As ResponseSet = ResponseSetExtractor.ResponseSet(config, Nothing)
                    Dim value As Double
                    ' Configurations with no response set, or without this tag, are skipped and do
                    ' not count toward the mean.
                    If respSet Is Nothing OrElse Not respSet.TryGetTransformedResponse(_respTag, value) Then Continue For
                    minResp = Math.Min(minResp, value)
                    maxResp = Math.Max(maxResp, value)
                    sum += value
                    count += 1
                Next
                ' An iteration with no usable value adds no point, so the x values can have gaps.
                ' Values 2, 4 and 9 give min 2, max 9 and mean 5.
                If count = 0 Then Continue For

                xs.Add(iter.Iteration)
                mins.Add(minResp)
                maxs.Add(maxResp)
                avgs.Add(sum / count)
            Next
        Finally
            data.ReleaseReadingLock()
        End Try

        ' BeginUpdate with EndUpdate in Finally batches the redraw, so the chart is not left
        ' suspended if an assignment throws.
        chrtProgress.BeginUpdate()
        Try
            For Each ser As ChartDataSeries In New ChartDataSeries() {minSer, maxSer, avgSer}
                ' Each series is sized before its points are assigned by index. All three series
                ' share the same x values.
                ser.PointData.Length = xs.Count
            Next
            For i As Integer = 0 To xs.Count - 1
                minSer.X(i) = xs(i)
                minSer.Y(i) = mins(i)
                maxSer.X(i) = xs(i)
                maxSer.Y(i) = maxs(i)
                avgSer.X(i) = xs(i)
                avgSer.Y(i) = avgs(i)
            Next
        Finally
            chrtProgress.EndUpdate()
        End Try
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        Me.Name = "ucTransformedResponseProgressPlot"
    End Sub
End Class
