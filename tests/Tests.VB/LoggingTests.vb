Imports Common.Logging

Public Class LoggingTests
    <Fact>
    Public Sub MergedLogHoldsBothLogsEntriesAndReportsItsWorstCategory()
        Dim a As New Log()
        a.AddInformation("started")
        a.AddWarning("low fuel")
        Dim b As New Log()
        b.AddError("generator failed")
        ' Before the merge the worst category is Warning. After b's error is merged in, a holds 3
        ' entries and reports Error, and an empty log reports Information.
        Assert.Equal(LogCategories.Warning, a.MostSeriousEntryCategory)
        a.Merge(b)
        Assert.Equal(3, a.Count)
        Assert.Equal(1, a.Count(LogCategories.Error))
        Assert.Equal(LogCategories.Error, a.MostSeriousEntryCategory)
        Assert.Equal(LogCategories.Information, New Log().MostSeriousEntryCategory)
    End Sub
End Class
