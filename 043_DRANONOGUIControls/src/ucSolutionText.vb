Option Explicit On
Option Infer Off
Option Strict On
Imports Common.Events
Imports Common.Logging
Imports System.Text
Imports DRANONO.GUI.Controls.ucResultViewManager

Public Class ucSolutionText
    Inherits ucViewManaged

    Public Overrides Sub RefreshContents()
        ReloadTextField()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.NeedIdleRefresh = True
        AddHandler Resize, AddressOf me_Resize
    End Sub

    Protected Sub ReloadTextField()
        ' The caret line is read before Text is replaced, because replacing the text resets the
        ' selection. A line index is kept rather than a character offset, since the new width
        ' changes where lines fall.
        Dim currSelectionStartPos As Integer = rtbMain.SelectionStart
        Dim currSelStartLine As Integer = rtbMain.GetLineFromCharIndex(currSelectionStartPos)

        rtbMain.Text = String.Empty
        If myViewMgr Is Nothing Then Exit Sub
        Dim sosTarget As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
        If sosTarget Is Nothing Then Exit Sub

        Dim cwidth As Integer = CalculateTextWdth()
        Dim displayText As StringBuilder = sosTarget.WriteText(0, cwidth, Nothing)
        rtbMain.Text = displayText.ToString

        If currSelStartLine >= 0 Then
            Dim currTextNumLines As Integer = rtbMain.Lines.Count
            ' If the new text has fewer lines, the caret moves to the last line.
            If currSelStartLine >= currTextNumLines Then
                currSelStartLine = currTextNumLines - 1
            End If

            Dim newSelStartLineStartPos As Integer = rtbMain.GetFirstCharIndexFromLine(currSelStartLine)
            If newSelStartLineStartPos >= 0 Then
                rtbMain.SelectionStart = newSelStartLineStartPos
                rtbMain.ScrollToCaret()
            End If
        End If

    End Sub

    Protected Overridable Function CalculateTextWdth() As Integer
        Dim availableSize As Size = New Size(Int32.MaxValue, Int32.MaxValue)
        ' The text box's inside, less its vertical scrollbar (Mono draws it inside the client
        ' area), so a value padded out to the last column is not hidden under it.
        Dim usableWidthPixels As Integer = rtbMain.ClientSize.Width - SystemInformation.VerticalScrollBarWidth
        ' Ten characters of the fixed-width font are measured and divided by ten to get one
        ' column's width (Mono's MeasureText drops trailing spaces, so spaces would measure near
        ' nothing). For example, 70 px gives 7 px per column, so an 876 px text area gets 125
        ' columns. The width stays fractional, so a column is never taken narrower than drawn.
        Dim colWidthPixels As Double = TextRenderer.MeasureText("0000000000", rtbMain.Font, availableSize, TextFormatFlags.NoPadding).Width / 10
        Dim cwidth As Integer = CInt(Int(usableWidthPixels / colWidthPixels))
        ' Narrow panels still get at least 100 columns. Word wrap is off, so longer lines scroll
        ' sideways.
        cwidth = Math.Max(cwidth, 100)
        Return cwidth
    End Function

    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub me_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Me.NeedImmediateRefresh = True
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
