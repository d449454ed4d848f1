Imports DRANONO.CostComponentModel
Imports DRANONO.SOSCostComponentModel
Imports DRANONO.CostComponentModelWin

Partial Public Class ucAllScheduleEditor
    Inherits ucViewManaged
    Implements IScheduleEditorManager

#Region "Constructors"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows form designer
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal viewMgr As ResultViewManager, ByVal origSol As ResultViewManager.SolutionInfo, ByVal dSpace As DesignSpace)
        MyBase.New(viewMgr)

        'This call is required by the Windows form designer
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

        _dSpace = dSpace
        ' Set after _dSpace on purpose, because the OriginalSolution setter builds the upgrade
        ' lists from _dSpace.
        Me.OriginalSolution = origSol
    End Sub

#End Region

#Region "Interface Properties and Methods"

    Public Event CurrentSolutionChanged As Common.Events.UtilFuncs.EventHandler(Of IScheduleEditorManager, EventArgs) Implements IScheduleEditorManager.CurrentSolutionChanged
    Public Event DesignSpaceChanged As Common.Events.UtilFuncs.EventHandler(Of IScheduleEditorManager, Common.Events.ModifiedValueEventArgs(Of DesignSpace)) Implements IScheduleEditorManager.DesignSpaceChanged

    ''' <summary>
    ''' Indicates whether the editor panel can be shut down.  This should be always be checked before attempting to call 
    ''' <see cref="ShutDownCurrentSession"/>. 
    ''' </summary>
    Public ReadOnly Property CanShutDown() As Boolean
        Get
            ' _numEvalsInProg is changed with Interlocked on worker threads, so this is only a
            ' snapshot.
            Return _numEvalsInProg = 0
        End Get
    End Property

    ''' <summary>
    ''' Shuts down the current session (if there is an open session), recording any changes made to the current solution if applicable.  The method
    ''' returns false if evaluations are still in progress and the session cannot be shut down.
    ''' </summary>
    ''' <remarks>This method *MUST* be called, if necessary, before a call to resetting <see cref="OriginalSolution"/> and also before it is known that the editor 
    ''' needs to be closed.  This gives the opportunity to save any changes to the current solution *before* it can possibly be lost.</remarks>
    Public Function ShutDownCurrentSession() As Boolean
        'If a solution has never been loaded or the current solution has never been altered, there is no session to shut down.
        If Not HasData() Then Return True

        ' Returns before touching the solver, so a running evaluation can still record into it.
        If Not Me.CanShutDown Then Return False

        'Release current resource from use by the current solver.
        _manualSolver.TakeDown(Nothing)

        'if at least one evaluation and and iteration has been applied, record the current solution in the results history.
        Dim nameBox As System.Windows.Forms.TextBox = New System.Windows.Forms.TextBox()
        nameBox.Text = "Manually Modified Solutions"

        Using ib As Common.GUI.Util.BasicDialog(Of TextBox) = New Common.GUI.Util.BasicDialog(Of TextBox)("Enter New Result Set Name", nameBox, True, True)
            ib.Width = 300
            ib.StartPosition = FormStartPosition.CenterParent
            ' On cancel the solver has already been taken down and nothing is added to
            ' SolverRunInfos, yet True is returned as if shut down.
            If ib.ShowDialog() = DialogResult.Cancel Then Return True
        End Using

        Dim runInfo As SolverRunInfo = _currSol.RunInfo
        ' An empty name becomes "Unnamed". The solver gets the same ID so both names match in the
        ' history.
        runInfo.StringID = If(String.IsNullOrEmpty(nameBox.Text), "Unnamed", nameBox.Text)
        runInfo.Solver.StringID = runInfo.StringID

        Me.myViewMgr.SolverRunInfos.Add(runInfo)

        Return True
    End Function

    Private _currSol As ResultViewManager.SolutionInfo
    Public ReadOnly Property CurrentSolutionInfo() As ResultViewManager.SolutionInfo
        Get
            Return _currSol
        End Get
    End Property

    Public ReadOnly Property CurrentSolution() As SOSUpgradeConfiguration Implements IScheduleEditorManager.CurrentSolution
        Get
            Return _currSol.Solution
        End Get
    End Property

    Private _origSol As ResultViewManager.SolutionInfo
    ''' <remarks>Before this value can be set, a check on whether the editor can be closed should be made.  If <see cref="CanShutDown"/> returns false,
    ''' an attempt to close the editor should not be made.</remarks>
    Public Property OriginalSolution() As ResultViewManager.SolutionInfo
        Get
            Return _origSol
        End Get
        Set(ByVal solution As ResultViewManager.SolutionInfo)
            ' Compared by reference, so assigning the same instance does nothing. Assigning
            ' Nothing only clears the reference and leaves the session, solver and lists as they
            ' are.
            If Not (_origSol Is solution) Then
                'Change to second point...must shut down current open solution (if any) before applying change.
                _origSol = solution
                If _origSol Is Nothing Then Return

                'Copy current solution so that the same UID is perserved.
                Dim sosCopy As SOSUpgradeConfiguration = If(_origSol.Solution Is Nothing, Nothing, DirectCast(_origSol.Solution.Clone(False), SOSUpgradeConfiguration))

                ' Runs after _origSol is replaced but before the solver is recreated, so the old
                ' session is recorded from the old solver and _currSol. Its result is ignored;
                ' callers are expected to check CanShutDown first.
                ShutDownCurrentSession()

                'recreate the manual solver.
                RecreateManualSolver()

                'Make a save instance of copy of the run info.
                Dim rInf As SolverRunInfo = _origSol.RunInfo.Clone(_manualSolver, False)
                ' The clone is bound to the new manual solver, so evaluations made here are
                ' recorded against it.
                rInf.StringID = "Manual Solutions"

                ' The iteration number comes from the new solver, not from the original solution.
                Dim numIters As Integer = _manualSolver.CurrentStep

                ' This raises CurrentSolutionChanged before _currUpgList and _origUpgList are
                ' rebuilt, so handlers still see the previous lists at that moment.
                ResetCurrentSolution(New ResultViewManager.SolutionInfo(sosCopy, rInf, numIters))

                'set up schedule editors here.
                _currUpgList = SOSConfigurationFormulator.GetUpgradeList(_currSol.Solution, _dSpace, Nothing)

                'Make an independent copy of the upgrade list.
                _origUpgList = New Common.Collections.List(Of Double)(_currUpgList)

                ' Tabs are rebuilt on the next idle refresh, not here.
                Me.NeedIdleRefresh = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept as a separate copy so edits to _currUpgList leave the baseline used by Reset intact.
    ''' </summary>
    Private _origUpgList As Common.Collections.IReadOnlyList(Of Double)
    Public ReadOnly Property OriginalUpgradeList() As Common.Collections.IReadOnlyList(Of Double) Implements IScheduleEditorManager.OriginalUpgradeList
        Get
            Return _origUpgList
        End Get
    End Property


    Private _currUpgList As Common.Collections.IList(Of Double)
    Public ReadOnly Property CurrentUpgradeList() As Common.Collections.IList(Of Double) Implements IScheduleEditorManager.CurrentUpgradeList
        Get
            Return _currUpgList
        End Get
    End Property

    Private _dSpace As DesignSpace
    Public Property DesignSpace() As DesignSpace
        Get
            Return _dSpace
        End Get
        Set(ByVal value As DesignSpace)
            ' Compared by reference; no event is raised for the same instance.
            If (_dSpace Is value) Then Return

            Dim oldVal As DesignSpace = _dSpace

            _dSpace = value

            RaiseEvent DesignSpaceChanged(Me, New Common.Events.ModifiedValueEventArgs(Of DesignSpace)(oldVal, _dSpace))
        End Set
    End Property

    ''' <summary>
    ''' Empty hook that derived classes may override.
    ''' </summary>
    Public Overridable Sub BeginUpgradeListEdit() Implements IScheduleEditorManager.BeginUpgradeListEdit

    End Sub

    Public Overridable Sub EndUpgradeListEdit() Implements IScheduleEditorManager.EndUpgradeListEdit
        ' Rebuilds the whole configuration from the edited list but keeps the current run info and
        ' iteration number.
        ResetCurrentSolution(New ResultViewManager.SolutionInfo(SOSConfigurationFormulator.GetUpgradeConfiguration(DirectCast(_currUpgList, Common.Collections.IReadOnlyList(Of Double)), Me.myViewMgr.SystemOfSystems, _dSpace, Nothing), _currSol.RunInfo, _currSol.IterationNumber))
    End Sub

    ''' <summary>
    ''' Rebuilds the lists and all related contained schedule editors based on current data in the system.
    ''' </summary>
    Public Overloads Sub RebuildSchedules()
        ' With no configuration every page and mapping is dropped.
        If Not Me.IsConfigured Then
            ClearContents()
            Return
        End If

        ' A fresh map is filled on each rebuild. Pages found in the old map are reused, and any
        ' left out are torn down below.
        Dim newStructMap As Common.Databinding.UIDDictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage) = New Common.Databinding.UIDDictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage)(_structPageMap.Count)

        Dim sos As SystemOfSystems = Me.myViewMgr.SystemOfSystems

        Dim lastNumTechsFound As Integer = 0

        If (Me.myViewMgr.IsSelected(sos) AndAlso (sos.SelectedTechnologyOptions.Count > 0 OrElse lastNumTechsFound > 0)) Then
            LoadSchedule(sos, SOS_UM_EXTRACT, newStructMap)
        End If

        For Each mdl As Model In sos.SelectedModels
            Dim wasLoaded As Boolean = False
            If (Me.myViewMgr.IsSelected(mdl) AndAlso ((mdl.SelectedLocalTechnologyOptions.Count > 0 OrElse mdl.SelectedSharedTechnologyOptions.Count > 0) OrElse wasLoaded)) Then
                LoadSchedule(mdl, New ModelUpgradeMapProviderExtractor(mdl), newStructMap)
            End If
        Next

        'Get rid of any schedules for structures that longer exist.
        Dim tab As C1.Win.C1Command.C1DockingTab

        ' Only pages of structures not loaded this time are removed. An emptied secondary docking
        ' tab is detached, but cdtSchedules is always kept.
        For Each entry As KeyValuePair(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage) In _structPageMap
            If Not newStructMap.ContainsKey(entry.Key) Then

                'Should no longer be a tab for this structure.
                _allPages.Remove(entry.Value)
                tab = TryCast(entry.Value.Parent, C1.Win.C1Command.C1DockingTab)
                If (Not tab Is Nothing) Then
                    tab.TabPages.Remove(entry.Value)
                    If (Not (tab Is cdtSchedules)) Then
                        If (tab.TabPages.Count = 0 AndAlso Not tab.Parent Is Nothing) Then
                            'Remove the tab.
                            tab.Parent.Controls.Remove(tab)
                        End If
                    End If
                End If
                entry.Value.Dispose()
            End If
        Next

        ' Swapped only after the loop, so the old map is not changed while it is enumerated.
        _structPageMap = newStructMap

        ManageNoStructLabel()
    End Sub

    ''' <summary>
    ''' Copies element by element so _currUpgList stays the same list instance. Requires
    ''' OriginalSolution to have been set, and both lists of equal length.
    ''' </summary>
    Public Sub Reset()
        BeginUpgradeListEdit()
        For i As Integer = 0 To _origUpgList.Count - 1
            _currUpgList(i) = _origUpgList(i)
        Next
        EndUpgradeListEdit()

        Me.NeedIdleRefresh = True
    End Sub

#End Region

#Region "Method Overrides"
    Public Overrides Sub RefreshContents()
        Me.RebuildSchedules()
    End Sub
#End Region

#Region "Overriding Methods"

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Replaces the designer's "..." placeholder with the actual count.
        UpdateNumEvalsLabel()
    End Sub

#End Region

#Region "Helper Methods"

    Protected Sub ResetCurrentSolution(ByVal sol As ResultViewManager.SolutionInfo)
        _currSol = sol

        RaiseEvent CurrentSolutionChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub ManageNoStructLabel()
        ' The label and the dock both fill the control, so the label is brought to the front to be
        ' seen.
        Me.labNoStructs.Visible = _structPageMap.Count = 0
        If Me.labNoStructs.Visible Then Me.labNoStructs.BringToFront()
    End Sub

    ''' <summary>
    ''' Recreates <see cref="_manualSolver"/> based on the information contained in <see cref="_origSol"/>.
    ''' </summary>
    ''' <exception cref="Common.Exceptions.ApplicationError">Thrown when for some reason a manual mode solver cannot be created
    ''' because no run information can be found in <see cref="_origSol"/> or because the solver encountered is
    ''' neither a model nor SOS solver.</exception>
    Private Sub RecreateManualSolver()
        ' Cleared first, so if any check below throws, _manualSolver is left Nothing.
        _manualSolver = Nothing

        If _origSol Is Nothing Then Return

        'Create a new manual solver based on the solver encountered in the original solution.
        Dim oSrc As SolverInterface = _origSol.RunInfo.Solver

        If oSrc Is Nothing Then Throw New Common.Exceptions.ApplicationError("Original solution to manual solver does not have a solver associated with it.  A manual solver thus cannot be created.")

        Dim e As Evaluator = oSrc.Evaluator
        Dim fa As FitnessAssessor = oSrc.FitnessAssessor

        ' Model solvers are tried first; anything else must be an SOS solver with a matching
        ' evaluator and fitness assessor.
        Dim mSolver As IModelSolver = TryCast(oSrc, IModelSolver)
        If (Not mSolver Is Nothing) Then
            'Create a manual model solver.
            Dim mEval As ModelEvaluator = TryCast(e, ModelEvaluator)
            If (mEval Is Nothing) Then Throw New Common.Exceptions.ApplicationError("Evaluator of type " & e.GetType().Name & " encountered which is not a model evaluator in a block where a model evaluator is required.")

            Dim mFitAssessor As ModelFitnessAssessor = TryCast(fa, ModelFitnessAssessor)
            If (mFitAssessor Is Nothing) Then Throw New Common.Exceptions.ApplicationError("FitnessAssessor of type " & fa.GetType().Name & " encountered which is not a model fitness assessor in a block where a model fitness assessor is required.")

            _manualSolver = New ManualModelSolver("Manual Solution Generator", mSolver.Model, mEval, mFitAssessor)
        Else

            Dim sosSolver As ISOSSolver = TryCast(oSrc, ISOSSolver)

            If (sosSolver Is Nothing) Then Throw New Common.Exceptions.ApplicationError("Solver of type " & oSrc.GetType().Name & " encountered which is neither a model or SOS solver.")

            Dim sosEval As SOSEvaluator = TryCast(e, SOSEvaluator)
            If (sosEval Is Nothing) Then Throw New Common.Exceptions.ApplicationError("Evaluator of type " & e.GetType().Name & " encountered which is not a SOS evaluator in a block where a SOS evaluator is required.")

            Dim sosFitAssessor As SOSFitnessAssessor = TryCast(fa, SOSFitnessAssessor)
            If (sosFitAssessor Is Nothing) Then Throw New Common.Exceptions.ApplicationError("FitnessAssessor of type " & fa.GetType().Name & " encountered which is not a SOS fitness assessor in a block where a SOS fitness assessor is required.")

            _manualSolver = New ManualSOSSolver("Manual Solution Generator", sosSolver.SystemOfSystems, sosEval, sosFitAssessor)
        End If

        'Must copy response function group over as well.
        Common.Collections.UtilFuncs.CopyTo(oSrc.ResponseFunctionGroups, _manualSolver.ResponseFunctionGroups)
    End Sub

    Private Function HasData() As Boolean
        If _manualSolver Is Nothing Then Return False

        Dim iterDS As IterationDataSet = _manualSolver.AllData

        For iterNO As Integer = 0 To iterDS.Iterations.Count - 1
            Dim allIterPts As Common.Collections.List(Of IterationData) = iterDS.AllData(iterDS.Iterations(iterNO))
            For Each iterPt As IterationData In allIterPts
                ' True on the first iteration point holding any configuration. With no data the
                ' name dialog is skipped and nothing is recorded.
                If (iterPt.Configurations.Count > 0) Then Return True
            Next
        Next

        Return False
    End Function

#Region "IScheduleEditorManager Implementation"
    Private ReadOnly Property IScheduleEditorManager_OriginalSolution() As SOSUpgradeConfiguration Implements IScheduleEditorManager.OriginalSolution
        Get
            ' Throws if no original solution has been set.
            Return _origSol.Solution
        End Get
    End Property

    Private ReadOnly Property IScheduleEditorManager_DesignSpace() As DesignSpace Implements IScheduleEditorManager.DesignSpace
        Get
            Return _dSpace
        End Get
    End Property

#End Region

#Region "Editor Data"

    Private ReadOnly _allPages As Common.Collections.HashSet(Of C1.Win.C1Command.C1DockingTabPage) = New Common.Collections.HashSet(Of C1.Win.C1Command.C1DockingTabPage)(20)
    Private _structPageMap As Common.Databinding.UIDDictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage) = New Common.Databinding.UIDDictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage)(20)

    Private _manualSolver As ManualSolver

    ''' <summary>
    ''' Shared by all instances, since it is given no structure.
    ''' </summary>
    Private Shared ReadOnly SOS_UM_EXTRACT As New SOSUpgradeMapProviderExtractor


    Private _numEvalsInProg As Integer = 0
#End Region

    Private Sub LoadSchedule(ByVal forStruct As Common.Entities.IEntity, ByVal umpExtract As IUpgradeMapProviderExtractor, ByVal newStructMap As Common.Collections.Dictionary(Of Common.Entities.IEntity, C1.Win.C1Command.C1DockingTabPage))

        Dim tabPage As C1.Win.C1Command.C1DockingTabPage = Nothing

        Dim oldSched As ucScheduleEditor = Nothing

        ' An existing page keeps its editor. Only new structures get a new page and
        ' ucScheduleEditor.
        If Not _structPageMap.TryGetValue(forStruct, tabPage) Then
            'No tab page found...create it and add the schedule editor.
            tabPage = New C1.Win.C1Command.C1DockingTabPage()
            _allPages.Add(tabPage)
            AddHandler tabPage.Disposed, AddressOf tabPage_Disposed
            cdtSchedules.TabPages.Add(tabPage)

            cdtSchedules.Visible = True

            oldSched = New ucScheduleEditor(Me.myViewMgr, Me, forStruct, umpExtract)
            oldSched.Dock = DockStyle.Fill

            tabPage.Controls.Add(oldSched)
        Else
            oldSched = TryCast(tabPage.Controls(0), ucScheduleEditor)
        End If

        tabPage.Text = Common.Util.UtilFuncs.FirstCharUpper(forStruct.GetTypeAndIDString())
        ' FindTab finds pages through this Tag, not through _structPageMap.
        tabPage.Tag = forStruct

        'Update registration and track
        newStructMap(forStruct) = tabPage
    End Sub


    Private Sub ClearContents()
        For Each page As C1.Win.C1Command.C1DockingTabPage In _allPages
            Dim tab As C1.Win.C1Command.C1DockingTab = TryCast(page.Parent, C1.Win.C1Command.C1DockingTab)
            If tab IsNot Nothing AndAlso tab IsNot cdtSchedules Then
                tab.TabPages.Remove(page)
                If tab.TabPages.Count = 0 AndAlso tab.Parent IsNot Nothing Then tab.Parent.Controls.Remove(tab)
            End If
        Next
        cdtSchedules.TabPages.Clear()
        _allPages.Clear()
        _structPageMap.Clear()
    End Sub

    Private Sub ccdSchedules_DockChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ccdSchedules.DockChanged
        ' The handler is removed while Dock is reset, so the assignment does not re-enter this
        ' handler. The dock always fills the control.
        RemoveHandler Me.ccdSchedules.DockChanged, AddressOf Me.ccdSchedules_DockChanged
        Me.ccdSchedules.Dock = DockStyle.Fill
        AddHandler Me.ccdSchedules.DockChanged, AddressOf Me.ccdSchedules_DockChanged
    End Sub

    Private Sub tabPage_Disposed(ByVal sender As Object, ByVal args As EventArgs)
        _allPages.Remove(DirectCast(sender, C1.Win.C1Command.C1DockingTabPage))
    End Sub

    Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.AddedSelectedStructure
        Me.NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_RemovedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.RemovedSelectedStructure
        Dim delTab As C1.Win.C1Command.C1DockingTabPage = FindTab(args.Item)

        If delTab Is Nothing Then Return

        'Remove the tab page from its parent.
        Dim cfrm As System.Windows.Forms.Form = TryCast(delTab.TopLevelControl, System.Windows.Forms.Form)
        Dim parent As C1.Win.C1Command.C1DockingTab = TryCast(delTab.Parent, C1.Win.C1Command.C1DockingTab)

        Dim imFloating As Boolean = False
        If Not parent Is Nothing Then
            ' Read before the page is removed, because the parent may be detached just below.
            imFloating = parent.Floating
            parent.TabPages.Remove(delTab)

            'If the there are no pages left in the tab, we don't need this tab any longer.
            If (parent.TabPages.Count = 0 AndAlso Not parent.Parent Is Nothing AndAlso Not (parent Is cdtSchedules)) Then parent.Parent.Controls.Remove(parent)
        End If

        _structPageMap.Remove(args.Item)
        _allPages.Remove(delTab)
        delTab.Dispose()


        ' Pages docked in this control need no form handling.
        If (cfrm Is Nothing OrElse Not imFloating) Then  'Form is not floating...no extra processing required.
            Return
        End If

        'If we reach here the form is floating, and the top level form should be closed if there are no pages left.
        If (cfrm.Controls.Count = 1 AndAlso cfrm.Controls(0) Is cdtSchedules) Then
            'There will always be at least the cdtSchedules DockingTab, so add it back.
            ccdSchedules.Controls.Add(cdtSchedules)
        End If

        ' A floating form left with no controls is closed.
        If (Not cfrm Is Nothing AndAlso cfrm.Controls.Count = 0) Then
            cfrm.Close()
        End If
    End Sub

    Private Function FindTab(ByVal ofStruct As Common.Entities.IEntity) As C1.Win.C1Command.C1DockingTabPage
        'Find which tab page to remove.
        For Each pg As C1.Win.C1Command.C1DockingTabPage In _allPages
            If (pg.Tag Is Nothing) Then Continue For

            Dim pgStruct As Common.Entities.IEntity = TryCast(pg.Tag, Common.Entities.IEntity)
            ' A Tag of any other type ends the search with Nothing instead of checking the
            ' remaining pages.
            If (pgStruct Is Nothing) Then Return Nothing 'should never reach here.

            ' Matches with NonGUIDEquals, so a structure can be found even when it is not the same
            ' instance as the map key.
            If (ofStruct.NonGUIDEquals(pgStruct)) Then Return pg
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Runs on a worker thread. It takes Object so it can serve as a ParameterizedThreadStart.
    ''' </summary>
    Private Sub EvaluateSol(ByVal sol As Object)
        Dim sSol As SOSUpgradeConfiguration = TryCast(sol, SOSUpgradeConfiguration)

        ' Anything other than a configuration is ignored and the counter is not touched.
        If (sSol Is Nothing) Then Return

        OnEvaluationBegin()

        'Force evaluation.
        sSol.EvaluationNumber = -1

        'Evaluate and record the solution.
        _manualSolver.Step(sSol, False)

        OnEvaluationEnd()
    End Sub

    Private Sub OnEvaluationBegin()
        Threading.Interlocked.Increment(_numEvalsInProg)

        ' The label update is marshalled to the UI thread, because this runs on the worker thread.
        Me.BeginInvoke(New System.Action(Sub() UpdateNumEvalsLabel()))
    End Sub

    Private Sub OnEvaluationEnd()
        Threading.Interlocked.Decrement(_numEvalsInProg)

        Me.BeginInvoke(New System.Action(Sub() UpdateNumEvalsLabel()))
    End Sub

    Private Sub UpdateNumEvalsLabel()
        Me.labNumEvalsInProg.Text = _numEvalsInProg.ToString() & " Evaluations in Progress..."
    End Sub

    Private Sub btnEvaluate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEvaluate.Click
        'Make a clone of the current solution.
        Dim eSol As SOSUpgradeConfiguration = DirectCast(_currSol.Solution.Clone(False), SOSUpgradeConfiguration)
        'Evaluate the clone in the background, record the result in the RunInfo.

        Dim tmp As New Threading.Thread(AddressOf EvaluateSol)

        ' Each click starts a new thread, so several evaluations can run at once. The counter
        ' tracks them.
        tmp.Start(eSol)
    End Sub

    Private Sub btnCreateRS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreateRS.Click
        ' Shuts down the current session (name dialog and recording), then starts a new one whose
        ' baseline is the edited solution.
        If Not Me.CanShutDown Then Return
        Me.OriginalSolution = Me.CurrentSolutionInfo
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        Me.Reset()
    End Sub
#End Region

End Class
