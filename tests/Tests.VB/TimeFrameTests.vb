Imports System.Threading.Tasks

Public Class TimeFrameTests
    <Fact>
    Public Sub ABackwardRangeUnderOneUnitIsCounted() ' toDate five days before fromDate, in months
        Dim fromDate As New Date(2020, 1, 10), toDate As New Date(2020, 1, 5)
        Dim counts = Task.Run(Function() {
            RENDAVAN.TimeframeInformation.NumIncrements(fromDate, toDate, RENDAVAN.TimeframeInformation.Units.Months, False),
            DRANONO.TimeframeProviderHelper.NumTimeIntervals(fromDate, toDate, Common.Time.TimeAccumulation.Units.Months, False)})
        Assert.True(counts.Wait(10000), "the count does not end")
        Assert.Equal({0, 0}, counts.Result)
    End Sub

    <Fact>
    Public Sub AMonthlyFrameFromThe31stKeepsItsDay() ' dates and ranges agree with the end date, 30 Apr
        Dim start As New Date(2021, 1, 31), months = Common.Time.TimeAccumulation.Units.Months
        Assert.Equal({start, New Date(2021, 2, 28), New Date(2021, 3, 31)}, DRANONO.TimeframeProviderHelper.EnumerateTimeframe(start, New Date(2021, 4, 30), months, 3))
        Assert.Equal(New Date(2021, 3, 31), DRANONO.TimeframeProviderHelper.EnumerateTimeframeRanges(start, New Date(2021, 4, 30), months, 3)(2).Lower)
    End Sub

    <Fact>
    Public Sub AMonthlyBoundaryAfterFebruaryIsItsOwnLastValidDate()
        Dim start As New Date(2021, 1, 31), d As New Date(2021, 3, 31)
        Assert.Equal(d, DRANONO.TimeframeProviderHelper.LastValidDate(d, start, Common.Time.TimeAccumulation.Units.Months))
    End Sub

    <Fact>
    Public Sub TheSingleObjectiveOptimizerClonesForTheGivenSystem() ' as a run clones it against the system's copy
        Dim sos As New DRANONO.SystemOfSystems(), other As New DRANONO.SystemOfSystems()
        Dim copy = DirectCast(New DRANONO.SOLLENIXFlatSOSOSOptimizer(sos).Clone(other, False), DRANONO.SOLLENIXFlatSOSOSOptimizer)
        Assert.Same(other, copy.SystemOfSystems)
        Assert.Same(other, copy.AllData.SystemOfSystems)
    End Sub
End Class
