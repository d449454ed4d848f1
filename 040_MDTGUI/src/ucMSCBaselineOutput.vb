Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Windows.Forms
Imports Common.Events
Imports System.Text

Imports DRANONO

Public Class ucMSCBaselineOutput
    Inherits DRANONO.GUI.Controls.ucViewManaged

    Public Overrides Sub RefreshContents()

        ' Reload the text field.
        Call Me.ReloadTextField()

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)
        Me.NeedIdleRefresh = True

        AddHandler Me.Resize, AddressOf me_Resize

    End Sub

    Protected Sub ReloadTextField()

        Dim firstCharIndex As Integer
        Dim firstLine As Integer

        ' Get the top line so that we can reset to it after the text field gets reloaded.
        firstCharIndex = Me.rtbMain.GetCharIndexFromPosition(New Point(0, 0))
        ' The top visible line is captured before the text is cleared, because clearing resets the
        ' scroll position.
        firstLine = Me.rtbMain.GetLineFromCharIndex(firstCharIndex)

        ' Clear out the text field.
        Me.rtbMain.Text = String.Empty

        If Me.myViewMgr IsNot Nothing Then

            ' Assume that we just want to display the first solution. Hence take the first solver run details.
            Dim baseUC As SOSUpgradeConfiguration = Me.myViewMgr.AllCurrentViewSolutions.Item(Me.myViewMgr.SolverRunInfos(0)).FirstOrDefault

            If baseUC IsNot Nothing Then

                Dim baseSB As New StringBuilder(256)

                ' Only an MSC configuration supplies cost text; any other configuration type
                ' leaves the box empty.
                Dim mscUC As MSCUpgradeConfiguration = TryCast(baseUC, MSCUpgradeConfiguration)
                If mscUC IsNot Nothing Then
                    baseSB.AppendLine(mscUC.BaselineCostStr)
                    baseSB.AppendLine(mscUC.InvestmentCostStr)
                End If

                ' Load text into text field.
                Me.rtbMain.Text = baseSB.ToString

                ' Reset so we are looking at the the first line.
                If firstLine >= 0 Then

                    Dim lineCount As Integer
                    Dim charIndex As Integer

                    lineCount = Me.rtbMain.Lines.Count
                    If firstLine >= lineCount Then
                        firstLine = Math.Max(lineCount - 1, 0)
                    End If

                    charIndex = Me.rtbMain.GetFirstCharIndexFromLine(firstLine)
                    ' A negative index means no such line, so the scroll step is skipped.
                    If charIndex >= 0 Then
                        Me.rtbMain.SelectionStart = charIndex
                        Me.rtbMain.ScrollToCaret()
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Calculate number of characters that will fit on each row.
    ''' </summary>
    ''' <returns>An integer equal to the max width of the imp line.</returns>
    ''' <remarks></remarks>
    Protected Overridable Function CalculateTextWdth() As Integer
        ' Set a temporary container for fitting text. This prevents the text box from bloating into azillion pixels.
        Dim contSize As Size = New Size(Int32.MaxValue, Int32.MaxValue)

        ' Calculate the width of the text window.
        Dim textBoxWidth As Integer = Me.rtbMain.Width

        ' Number of characters that represent one column. ("          ").
        Dim numCharInColumn As Integer = CInt((TextRenderer.MeasureText("          ", Me.rtbMain.Font, contSize, TextFormatFlags.NoPadding).Width) / 10)

        ' Given the pixel width of the text box calculate the number of characters we can fit per line.
        Dim newTextWidth As Integer = CInt(Int(CDbl(textBoxWidth) / CDbl(numCharInColumn)))

        ' Characters per line come from the width of ten spaces; at 7 pixels per character, an
        ' 896-pixel box gives 128. Narrow boxes still report at least 100, so 560 pixels gives 100
        ' rather than 80.
        Return Math.Max(newTextWidth, 100)

    End Function

    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As DRANONO.ResultViewManager, ByVal args As Common.Events.ModifiedValueEventArgs(Of DRANONO.ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged

        Me.NeedIdleRefresh = True

    End Sub

    Private Sub me_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A resize requests an immediate refresh, while solution changes and loading only request
        ' an idle one.
        Me.NeedImmediateRefresh = True
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
