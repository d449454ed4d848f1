Imports System.Drawing
Imports System.Windows.Forms
Imports Common.Logging
Imports Common.Logging.GUI

Public Class LogViewerTests
    <Fact>
    Public Sub LogEntryViewerShowsTheLogsEntriesAndFollowsIt()
        Dim log As New Log()
        log.AddInformation("started") : log.AddWarning("low fuel") : log.AddError("generator failed")
        Using f As New Form With {.Size = New Size(700, 450)}
            Dim v As New ucLogEntryViewer(log, "Run log", "3 entries") With {.Dock = DockStyle.Fill}
            f.Controls.Add(v) : f.Show() : Application.DoEvents()
            Assert.Same(log, v.Log)
            ' The three entries give four rows, one more than the entries. The indexer lists the
            ' newest entry first: index 0 is the error and index 2 is "started".
            Assert.Equal(4, v.Grid.Rows.Count)
            Assert.Equal("generator failed", v(0).Message)
            Assert.Equal(LogCategories.Warning, v(1).Category)
            Assert.Equal("started", v(2).Message)
            ' An entry added after the viewer is shown must appear after one DoEvents, growing the
            ' grid from 4 to 5 rows.
            log.AddWarning("pump stalled") : Application.DoEvents()
            Assert.Equal(5, v.Grid.Rows.Count)
            ' Grid rows sit one above the indexer, so selecting row 2 must give exactly v(1) as
            ' the single selected entry.
            v.Grid.Rows(2).Selected = True
            Assert.Same(v(1), Assert.Single(v.GetSelectedEntries()))
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub LiftingTheCapShowsTheHiddenEntries()
        Dim log As New Log()
        For i As Integer = 1 To 5 : log.AddInformation("step " & i) : Next
        Using f As New Form()
            ' A cap of 2 on five entries shows two rows, the summary row and one more. Setting
            ' MaxEntries to -1 lifts the cap, so all 5 entries appear with no summary: 6 rows.
            Dim g As New LogEntryGrid(log, 2) With {.Dock = DockStyle.Fill}
            f.Controls.Add(g) : f.Show() : Application.DoEvents()
            Assert.Equal(4, g.Rows.Count) ' two entries and the summary row
            g.MaxEntries = -1 : Application.DoEvents()
            Assert.Equal(6, g.Rows.Count)
            f.Close()
        End Using
    End Sub
End Class
