' Shows the progress of one simulation run for a single upgrade configuration, as a years label
' and a progress bar counted in hours. The view manager's SimulationAdvanced event only records
' the latest time for the matching configuration. The periodic refresh, every 3000 ms, redraws
' when that time has changed. Hovering the group box lists the configuration's upgrades, and the
' delete button is passed on through OnDeletePressed.
Imports DRANONO
Imports DRANONO.Common
Imports DRANONO.Common.Util
Imports DRANONO.Common.Entities


Public Class ucSimulationProgress
    Inherits DRANONO.GUI.Controls.ucViewManaged

    Public Event OnDeletePressed(sender As ucSimulationProgress, args As EventArgs)

    Private Const LAB_PAT As String = "{0} of {1} Years"

    Protected WithEvents myMDTViewMgr As ResultViewManager

    Private _sol As SOSUpgradeConfiguration = Nothing

    ''' <summary>
    ''' Simulated time in hours, written by the event handler and read by UpdateDisplay.
    ''' </summary>
    Private _currTime As Double = 0.0

    ''' <summary>
    ''' Starts at -1 so the first refresh draws even when the time is still 0.
    ''' </summary>
    Private _lastUpdateTime As Double = -1.0

    Private _runInfo As SolverRunInfo = Nothing

    Public Property Tooltip As C1.Win.C1SuperTooltip.C1SuperTooltip

    Public ReadOnly Property Solution As SOSUpgradeConfiguration
        Get
            Return _sol
        End Get
    End Property

    Public Sub UpdateDisplay()
        Dim totTime = TotalSimYears
        ' Hours to years: 13140 hours gives 1.5, shown as "1.5 of 2 Years" when two years are
        ' simulated.
        Dim tS As Double = _currTime / 8760.0
        labTimeProgress.Text = String.Format(LAB_PAT, tS.ToString("0.###"), totTime.ToString("0.###"))
        ' Clamped so a time past the end cannot exceed the bar's Maximum.
        pbSimProgress.Value = Math.Min(CInt(_currTime), pbSimProgress.Maximum)
        _lastUpdateTime = _currTime
    End Sub

    Public Overrides Sub RefreshContents()
        If _lastUpdateTime <> _currTime Then
            UpdateDisplay()
        End If
        MyBase.NeedPeriodicRefresh = True
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The bar counts hours, so two simulated years give a Maximum of 17520.
        pbSimProgress.Maximum = CInt(Math.Ceiling(TotalSimYears * 8760.0))
        ' The designer text is a format pattern filled once with the evaluation number, which
        ' needs _sol, so the control must be built with the two-argument constructor.
        gbEvalStatus.Text = String.Format(gbEvalStatus.Text, _sol.EvaluationNumber)
        MyBase.RefreshRate = 3000
        MyBase.NeedPeriodicRefresh = True

        Dim totTime = TotalSimYears
        labTimeProgress.Text = String.Format(LAB_PAT, "0", totTime.ToString("0.###"))
    End Sub

    Protected Overrides Sub OnDisposed(e As EventArgs)
        MyBase.OnDisposed(e)
        myMDTViewMgr = Nothing
    End Sub

    Private ReadOnly Property TotalSimYears As Double
        Get
            Return Driver.INSTANCE.PRMSettings.SimulationYears
        End Get
    End Property

    Private Sub myViewMgr_OnSimulationAdvanced(sol As SOSUpgradeConfiguration, simTime As Double) Handles myMDTViewMgr.SimulationAdvanced
        ' Reference comparison, so advances for other configurations are ignored.
        If sol Is _sol Then
            _currTime = simTime
        End If
    End Sub

    Private Sub gbEvalStatus_MouseHover(sender As Object, e As EventArgs) Handles gbEvalStatus.MouseHover
        ' Cleared first, so a hover with no configuration shows no text.
        Tooltip.SetToolTip(Me, "")
        If (_sol IsNot Nothing) Then
            Tooltip.SetToolTip(Me, GetTooltipText())
        End If
    End Sub

    Private Function GetTooltipText() As String
        Dim sb As New Text.StringBuilder
        For Each modIC In _sol.ModelUpgradeConfigs.Values
            For Each kv In modIC.Upgrades
                ' One line per upgrade key, naming only the first entry of its value.
                sb.Append(kv.Key.StringID).Append(": ").Append(kv.Value.First.Value.StringID).AppendLine()
            Next
        Next
        Return Common.Util.UtilFuncs.HTMLify(sb.ToString, True)
    End Function

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        RaiseEvent OnDeletePressed(Me, EventArgs.Empty)
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(sosConfig As SOSUpgradeConfiguration, viewMgr As ResultViewManager)
        MyBase.New(CType(viewMgr, DRANONO.ResultViewManager))

        ' This call is required by the designer.
        InitializeComponent()

        ' Typed reference that wires the SimulationAdvanced handler to this manager.
        myMDTViewMgr = viewMgr
        ' Add any initialization after the InitializeComponent() call.
        _sol = sosConfig
    End Sub
End Class
