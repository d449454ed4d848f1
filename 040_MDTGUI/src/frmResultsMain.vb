Imports Common
Imports Common.Events
Imports Common.Identified
Imports DRANONO
Imports DRANONO.GUI
Imports DRANONO.GUI.TMOForm

Public Class frmResultsMain
    Inherits TMOForm

    ''' <summary>
    ''' Gets or sets the view of the study/solution being used.
    ''' </summary>
    Protected WithEvents myViewMgr As ResultViewManager
    Private ReadOnly _respSetExtract As IResponseSetExtractor

    Protected configTSItems As SolConfigToolStripItems

    Public Sub New(viewMgr As ResultViewManager, respSetExtract As IResponseSetExtractor)
        Me.New(Nothing, viewMgr, respSetExtract)
    End Sub

    Public Sub New(parent As Form, viewMgr As ResultViewManager, respSetExtract As IResponseSetExtractor)
        ' Each results window gets its own undo stack.
        MyBase.New(parent, New Utilities(New Undoing.UndoStack(), New NullChangeDetector(), New NullChangeSaver()))

        'Initialize the components of the form
        InitializeComponent()

        _respSetExtract = respSetExtract
        myViewMgr = viewMgr
        ' This needs myViewMgr already assigned. OnLoad hands it to the solution diagram.
        configTSItems = New SolConfigToolStripItems(Me, myViewMgr)

    End Sub

#Region "Form Overrides"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        panFormBtns.Visible = False

        'Set the view manager
        ucPareto.ViewManager = myViewMgr
        ' The designer leaves every ViewManager as Nothing, so the controls only get the manager
        ' here.
        ucSuboptFreqs.ViewManager = myViewMgr
        ucRespFuncPCC.ResponseSetExtractor = _respSetExtract
        ucRespFuncPCC.ViewManager = myViewMgr
        ucRespFuncGpPCC.ViewManager = myViewMgr
        ucSolDiagram.ViewManager = myViewMgr
        ucSolDiagram.SolConfigToolStripItems = configTSItems
        ucSolDiagram.ResetToolTip(toolTip)
        ucFilterChecks.ViewManager = myViewMgr
        ' This shows whatever solution the manager already holds, before the best solution is
        ' chosen below.
        ResetPropertiesControl()

        ucMissDiagram.ViewManager = myViewMgr
        ucMissDiagram.ResetToolTip(toolTip)

        cdtpReponseValues.TabVisible = False
        ' Without run info the properties grid gets no view manager, no best solution is chosen,
        ' and the title stays "Results".
        If myViewMgr.MainSolverRunInfo IsNot Nothing Then
            If TypeOf (TryCast(myViewMgr.MainSolverRunInfo, SolverRunInfo)).Solver Is ParameterStudySolver Then
                ucResponseValues.ViewManager = myViewMgr
                cdtpPareto.TabVisible = False
                cdtpSuboptFreq.TabVisible = False
                cdtpSuboptFilters.TabVisible = False
                cdtpReponseValues.TabVisible = True
                ' Index 1 is the Response Values page because of the order in which the designer
                ' adds the pages to cdtMain.
                cdtMain.SelectedIndex = 1
            End If
            ucProperties.ViewManager = myViewMgr

            'Set the current solution as a highest performing solution with complete site mission
            'set the current solution being viewed
            Dim crit As New TransformedResponseValueExtractor("Overall Fitness")
            Dim sosSelector As IResponseSetExtractor = New SOSResponseSetExtractor
            ' The best solution is ranked by "Overall Fitness" within the SOS response set.
            myViewMgr.CurrentSolutionInfo = myViewMgr.FindHighestValueSolution(sosSelector, crit)

            'Update the form title
            Me.Text = "Results of " & myViewMgr.StringID

            'Update the tab selection (Pareto vs design diagram) depending on the number of solutions
            'The default will be the Pareto plot when there are multiple feasible solutions and the
            'diagram when there is only a single feasible solution
            If myViewMgr.NumCurrentSolutions = 1 Then
                cdtMain.SelectedTab = cdtpDiagram
            Else
                cdtMain.SelectedTab = cdtpPareto
            End If
        End If

    End Sub

    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Setting the WithEvents field to Nothing detaches its Handles handlers, so later view
        ' manager events no longer reach the closed form.
        myViewMgr = Nothing
    End Sub

#End Region

#Region "myViewMgr"

    Private Sub myViewMgr_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        Me.Text = "Results of " & myViewMgr.StringID
    End Sub

    Private Sub myViewMgr_CurrentSolutionChanged(sender As ResultViewManager, args As ModifiedValueEventArgs(Of ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged
        'Clear the selection from the properties grid in case the current solution is about to become nothing
        ucProperties.StoreCurrentExpansionStates() 'Need to store the current expansion state because we are about to set the selected object to nothing below, which will clear the current expansion state
        ucProperties.SelectedObject = Nothing
        ' The caption stays generic when the new solution is Nothing or not a
        ' SiteUpgradeConfiguration.
        cdtpProperties.Text = "Properties"

        If args.NewValue IsNot Nothing Then
            Dim solUpgradeConfig = TryCast(args.NewValue.Solution, SiteUpgradeConfiguration)
            If solUpgradeConfig IsNot Nothing Then
                ucProperties.Reset(solUpgradeConfig.RealizedSite)
                ucProperties.SelectedObject = solUpgradeConfig
                cdtpProperties.Text = "Properties of Solution " & solUpgradeConfig.EvaluationNumber & " to " & solUpgradeConfig.MainSite.StringID
                ucProperties.ViewManager = myViewMgr

                ' This is reached only for a SiteUpgradeConfiguration, so other solution types
                ' leave the mission tab unchanged.
                ManageMissionTab()
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Selectively show the mission tab if the current solution has a mission
    ''' </summary>
    Private Sub ManageMissionTab()
        ' The null-conditional covers calls made after the form has closed and myViewMgr has been
        ' cleared.
        Dim solUpgradeConfig = TryCast(myViewMgr?.CurrentSolution, SiteUpgradeConfiguration)
        ' This is true when the mission tab is currently in the strip, so it is only added or
        ' removed when its state must change.
        Dim bShowMissionTab = cdtMain.TabPages.Contains(cdtpMissionDiagram)
        If solUpgradeConfig IsNot Nothing Then
            ' The tab is left as it is when the current solution is not a
            ' SiteUpgradeConfiguration.
            If solUpgradeConfig.MainSite.Missions.Count = 0 Then
                ' remove Mission tab
                If bShowMissionTab Then
                    cdtMain.TabPages.Remove(cdtpMissionDiagram)
                End If
            Else
                ' show Mission tab
                If Not bShowMissionTab Then
                    ' Add appends, so a re-added mission tab ends up last rather than in its
                    ' designer position.
                    cdtMain.TabPages.Add(cdtpMissionDiagram)
                End If
            End If
        End If
    End Sub

    Private Sub ResetPropertiesControl()
        'Clear the selection from the properties grid in case the current solution is about to become nothing
        ucProperties.SelectedObject = Nothing
        cdtpProperties.Text = "Properties"

        If myViewMgr IsNot Nothing AndAlso TypeOf myViewMgr.CurrentSolution Is SiteUpgradeConfiguration Then
            Dim solUpgradeConfig = TryCast(myViewMgr.CurrentSolution, SiteUpgradeConfiguration)
            Dim realizedSite = solUpgradeConfig.RealizedSite

            ucProperties.SelectedObject = solUpgradeConfig
            cdtpProperties.Text = "Properties of Solution " & solUpgradeConfig.EvaluationNumber & " to " & solUpgradeConfig.MainSite.StringID
            ucProperties.ViewManager = myViewMgr

        End If
    End Sub

    ''' <summary>
    ''' Keeps the main Dock Manager filling the remaining space of the form.
    ''' </summary>
    Private Sub ccdMain_DockChanged(sender As Object, e As EventArgs) Handles ccdMain.DockChanged

        'Restore the fill docking without re-entering this handler
        RemoveHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged
        ccdMain.Dock = DockStyle.Fill
        AddHandler ccdMain.DockChanged, AddressOf ccdMain_DockChanged

    End Sub

End Class
