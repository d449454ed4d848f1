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
End Class
