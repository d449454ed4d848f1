Imports Common.Util

Public Class UtilTests
    <Fact>
    Public Sub RangeKeepsItsBoundsInOrderAndOverlaps()
        Dim r As New Range(Of Integer)(8, 2)
        Assert.Equal(2, r.Lower)
        Assert.Equal(8, r.Upper)
        Assert.True(r.Overlaps(New Range(Of Integer)(7, 12)))
        Assert.True(New Range(Of Integer)(0, 3).Overlaps(r))
        Assert.False(r.Overlaps(New Range(Of Integer)(9, 12)))
        Assert.True(r = New Range(Of Integer)(2, 8))
    End Sub

    <Fact>
    Public Sub TimeAccumulationTextReadsBackTheSameSpan()
        For Each days In {2.0, 200.0, 366.0}
            Dim t As New Common.Time.TimeAccumulation(days, Common.Time.TimeAccumulation.Units.Days)
            Assert.Equal(t.TotalMilliseconds, Common.Time.TimeAccumulation.Parse(t.ToString()).TotalMilliseconds)
        Next
    End Sub
End Class
