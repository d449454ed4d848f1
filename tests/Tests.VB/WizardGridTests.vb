Imports System.Drawing
Imports System.Windows.Forms
Imports Common.Logging
Imports Common.Wizard.GUI

Public Class WizardGridTests
    Private Class WarnTester : Implements IWizardGridEntryTester
        Public Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log Implements IWizardGridEntryTester.TestEntry
            Return New Log(LogCategories.Warning, entry.Caption & " is incomplete")
        End Function
    End Class

    <Fact>
    Public Sub WizardGridShowsEntriesAsTreeNavigatesAndTests()
        ' Five lines of caption, content and a 0 or 1 flag; "# a comment" after frmNet must be
        ' dropped, since Content is expected to be just "frmNet".
        Dim setup As String = "Setup,,0" & vbLf & "Network,frmNet,1  # a comment" & vbLf &
                              "Loads,frmLoads,1" & vbLf & "Results,,0" & vbLf & "Summary,frmSum,1" & vbLf
        Using f As New Form()
            Dim grid As New WizardGrid(New IO.StringReader(setup)) With {.Dock = DockStyle.Fill}
            f.Controls.Add(grid) : f.Show() : Application.DoEvents()
            Assert.Equal(5, grid.Entries.Count) : Assert.Equal(5, grid.Rows.Count)
            ' Network sits at index 1, so the path check expects it to hang under Setup.
            Dim net As WizardTreeEntry = grid.Entries(1)
            Assert.Same(net, grid.Item(1, 1)) : Assert.Equal("frmNet", net.Content)
            Assert.Equal("Setup/Network", grid.GetFullPath(net))
            ' Setup has no content and flag 0, and the test expects selecting it to land on
            ' Network instead.
            grid.CurrentEntry = grid.Entries(0)
            Assert.Same(net, grid.CurrentEntry)
            grid.MoveToNextWizardEntry()
            Assert.Equal("Loads", grid.CurrentEntry.Caption)
            Assert.Equal(0, grid.TestAllEntries().Count)
            grid(net) = New WarnTester()
            Assert.Equal(1, grid.TestAllEntries().Count)
            ' Setup has no tester yet is expected to report one log, the warning raised under its
            ' child Network.
            Assert.Equal(1, grid.LastTestLog(grid.Entries(0)).Count)
            f.Close()
        End Using
    End Sub

    Private Class BorderRecorder : Inherits Common.CustomControls.ImageGroupBox
        Public Border As Rectangle
        ''' <summary>
        ''' Records the rectangle handed to PaintBorder on each paint, then paints as the base class
        ''' does.
        ''' </summary>
        Protected Overrides Sub PaintBorder(g As Graphics, rect As Rectangle)
            Border = rect : MyBase.PaintBorder(g, rect)
        End Sub
    End Class

    <Fact>
    Public Sub ImageGroupBoxKeepsItsBorderInside()
        Using f As New Form()
            Dim box As New BorderRecorder With {.BoxText = "Options", .Size = New Size(200, 100)}
            f.Controls.Add(box) : f.Show() : box.Refresh()
            ' Border bottom equal to ClientSize.Height means the border ends exactly at the client
            ' edge.
            Assert.Equal(box.ClientSize.Height, box.Border.Bottom)
            ' Adding a 24 by 24 image must leave the border's bottom edge at the same place.
            box.Image = New Bitmap(24, 24) : box.Refresh()
            Assert.Equal(box.ClientSize.Height, box.Border.Bottom)
            f.Close()
        End Using
    End Sub
End Class
