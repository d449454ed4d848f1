' Shows a text log for a MicrogridSizingSolver run in the rtbMain box. Live status strings from
' the solver are appended as they arrive, and a refresh replaces the text with the annotations of
' the first current solution. The ViewManager setter moves the status subscription from the old
' solver to the new one, and OnDisposed removes it. Load and solution changes only set
' NeedIdleRefresh instead of reloading at once.
Imports DRANONO

Public Class ucMSCOutput
  Inherits DRANONO.GUI.Controls.ucViewManaged

#Region "Constructors"
  Public Sub New()
    InitializeComponent()
  End Sub
#End Region

#Region "MSCCommunicateEvents"
  Private Sub solver_EvaluationStatusUpdated(ByVal sender As MicrogridSizingSolver, ByVal args As String)
    ' BeginInvoke posts the update to the control's own thread, so the solver can raise this event
    ' from any thread without touching rtbMain directly.
    BeginInvoke(Sub() ProcessStatusUpdate(args))
  End Sub
#End Region

#Region "Methods"
  Private Sub ProcessStatusUpdate(ByVal newDat As String)
    With rtbMain
      ' Redraw is suspended so the append and scroll paint once, and the Finally block resumes it
      ' even if the append throws.
      Common.Windows.API.SuspendRedraw(rtbMain)
      Try
        .Text &= newDat

        ' Moving the caret to the end and scrolling keeps the newest status text in view.
        .SelectionStart = .Text.Length
        .ScrollToCaret()

      Finally
        Common.Windows.API.ResumeRedraw(rtbMain, True)
      End Try
    End With
  End Sub

  Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged
    NeedIdleRefresh = True
  End Sub
#End Region

#Region "Overrides"
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)

    NeedIdleRefresh = True
  End Sub

  Protected Overrides Sub OnDisposed(ByVal e As EventArgs)
    MyBase.OnDisposed(e)

    ' Detaching here stops the solver from calling BeginInvoke on a disposed control.
    If (TypeOf myViewMgr?.MainSolverRunInfo?.Solver Is MicrogridSizingSolver) Then
      With CType(myViewMgr?.MainSolverRunInfo?.Solver, MicrogridSizingSolver)
        RemoveHandler .EvaluationStatusUpdated, AddressOf solver_EvaluationStatusUpdated
      End With
    End If
  End Sub

  Public Overrides Sub RefreshContents()
    ReloadTextField()
  End Sub

  Protected Sub ReloadTextField()
    ' The top visible line is read before the text is cleared, so the scroll position can be
    ' restored after the reload.
    Dim firstCharIndex As Integer = rtbMain.GetCharIndexFromPosition(New Point(0, 0))
    Dim topLine As Integer = rtbMain.GetLineFromCharIndex(firstCharIndex)

    rtbMain.Text = String.Empty

    If (myViewMgr Is Nothing) = False Then
      ' Only the first solution of the first run is shown, and FirstOrDefault leaves the box empty
      ' when there is none.
      Dim sosSoln As SOSUpgradeConfiguration = myViewMgr.AllCurrentViewSolutions(myViewMgr.SolverRunInfos(0)).FirstOrDefault
      If sosSoln IsNot Nothing Then
        Dim annotations As String = sosSoln.Annotations.Replace(vbCrLf, vbLf)
        rtbMain.Text = annotations

        If topLine >= 0 AndAlso rtbMain.Lines.Count > 0 Then
          Dim totLines As Integer = rtbMain.Lines.Count
          ' Clamps to the new text, so an old top line of 40 in a 25-line text becomes 24.
          If topLine >= totLines Then
            topLine = totLines - 1
          End If
          Dim charIdx As Integer = rtbMain.GetFirstCharIndexFromLine(topLine)
          If charIdx >= 0 Then
            rtbMain.SelectionStart = charIdx
            rtbMain.ScrollToCaret()
          End If
        End If
      End If
    End If
  End Sub
#End Region

#Region "Standard wrapped textbox enhancements"
  Protected Overridable Function CalculateTextWdth() As Integer
    Dim maxBounds As New Size(Int32.MaxValue, Int32.MaxValue)
    Dim availWdth As Integer = rtbMain.Width
    ' The width of ten spaces divided by ten gives the average character width, so 70 pixels gives
    ' 7.
    Dim averageCharWdth As Integer = CInt(TextRenderer.MeasureText("          ", rtbMain.Font, maxBounds, TextFormatFlags.NoPadding).Width / 10) '10 spaces
    Dim maxCharsWide As Integer = CInt(Int(availWdth / averageCharWdth))

    ' At least 100 columns are returned, so a 350-pixel box with 7-pixel characters gives 100, not
    ' 50.
    Return Math.Max(maxCharsWide, 100)
  End Function

#End Region

#Region "Properties"
  Public Overrides Property ViewManager() As DRANONO.ResultViewManager
    Get
      Return MyBase.ViewManager
    End Get
    Set(ByVal value As DRANONO.ResultViewManager)
      ' The handler leaves the old solver before the base swaps managers and joins the new one
      ' after, so only one solver feeds this control.
      If (TypeOf myViewMgr?.MainSolverRunInfo?.Solver Is MicrogridSizingSolver) Then
        With CType(myViewMgr?.MainSolverRunInfo?.Solver, MicrogridSizingSolver)
          RemoveHandler .EvaluationStatusUpdated, AddressOf solver_EvaluationStatusUpdated
        End With
      End If

      MyBase.ViewManager = value

      If (TypeOf myViewMgr?.MainSolverRunInfo?.Solver Is MicrogridSizingSolver) Then
        With CType(myViewMgr?.MainSolverRunInfo?.Solver, MicrogridSizingSolver)
          AddHandler .EvaluationStatusUpdated, AddressOf solver_EvaluationStatusUpdated
        End With
      End If
    End Set
  End Property
#End Region
End Class
