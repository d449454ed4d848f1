Imports DRANONO
Imports DRANONO.GUI.Controls
Imports C1.Win.C1FlexGrid
Imports Common.Entities.GUI
Imports Common.Logging
Imports Common.GUI.Util
Imports Common.Identified
Imports C1Common.FlexGrid
Imports C1Common
Imports Common.CustomControls
Imports Common.Wizard.GUI
Imports Common.Util
Imports Common.Collections
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Application.GUI
Imports Common.Events
Imports Common.Entities
Imports DRANONO.GUI
Imports Common.Graphing

Public Class frmSolver
    Inherits MDTSolverForm

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Creates a data tester to test the given <paramref name="s"/>.
    ''' </summary>
    ''' <param name="s">
    ''' The solver to be tested.
    ''' </param>
    ''' <returns>
    ''' A new data tester to test the given <paramref name="s"/>.
    ''' </returns>
    Public Shared Function CreateDataTester(ByVal s As SolverInterface) As IWizardGridEntryTester
        ' Lets the wizard tree test a solver without opening this form.
        Return New frmSolver.MyDataTester(s)
    End Function

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="frmSolver"/>.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The parameterless constructor leaves mySite unset. AddSiteHandlers and
        ' ReloadUnusedRFGrid read mySite without a check, so a site must be assigned before those
        ' run.
        Me.mySite = Nothing

        ' Lets the Owner column of the unused grid sort by the owning entity's string ID. Every
        ' constructor repeats this after InitializeComponent, because any of them may create the
        ' form.
        Me._unusedSource.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="frmSolver"/> at the given site <paramref name="s"/>.
    ''' </summary>
    ''' <param name="s">
    ''' The site to assign to <see cref="mySite"/> (does not add the form to the site).
    ''' </param>
    Public Sub New(ByVal s As Site)
        MyBase.New(s)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Same Owner comparer registration as the parameterless constructor.
        Me._unusedSource.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="frmSolver"/> that belongs to the
    ''' given form <paramref name="parent"/> and is added to the form hierarchy connected
    ''' to the <see cref="frmStart"/> at the given site <paramref name="s"/>.
    ''' </summary>
    ''' <param name="s">
    ''' The site to assign to <see cref="mySite"/> (does not add the form to the site).
    ''' </param>
    ''' <param name="parent">
    ''' The parent of this form.
    ''' </param>
    Public Sub New(ByVal s As Site, ByVal parent As System.Windows.Forms.Form)
        MyBase.New(s, parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._unusedSource.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="frmSolver"/> that belongs to the
    ''' given form <paramref name="parent"/> and is added to the form hierarchy connected
    ''' to the <see cref="frmStart"/>
    ''' </summary>
    ''' <param name="parent">
    ''' The parent of this form.
    ''' </param>
    Public Sub New(ByVal parent As System.Windows.Forms.Form)
        MyBase.New(parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._unusedSource.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="frmSolver"/> that belongs to the
    ''' given form <paramref name="parent"/> and is added to the form hierarchy connected
    ''' to the <see cref="frmStart"/> at the given site <paramref name="s"/>.
    ''' </summary>
    ''' <param name="s">
    ''' The site to assign to <see cref="mySite"/> (does not add the form to the site).
    ''' </param>
    ''' <param name="parent">
    ''' The parent of this form.
    ''' </param>
    ''' <param name="utils">
    ''' The preliminary set of utilities that this form will carry.
    ''' </param>
    Public Sub New(ByVal s As Site, ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._unusedSource.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="frmSolver"/> that belongs to the
    ''' given form <paramref name="parent"/> and is added to the form hierarchy connected
    ''' to the <see cref="frmStart"/>
    ''' </summary>
    ''' <param name="parent">
    ''' The parent of this form.
    ''' </param>
    ''' <param name="utils">
    ''' The preliminary set of utilities that this form will carry.
    ''' </param>
    Public Sub New(ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._unusedSource.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
    End Sub

    ''' <summary>
    ''' Creates and returns a new instance of <see cref="frmSolver"/> that belongs to the
    ''' given form <paramref name="parent"/> and is added to the form hierarchy connected
    ''' to the <see cref="frmStart"/> at the given site <paramref name="s"/>.
    ''' </summary>
    ''' <param name="s">
    ''' The site to assign to <see cref="mySite"/> (does not add the form to the site).
    ''' </param>
    ''' <param name="solver">
    ''' The solver to be edited by this form.
    ''' </param>
    ''' <param name="parent">
    ''' The parent of this form.
    ''' </param>
    ''' <param name="utils">
    ''' The preliminary set of utilities that this form will carry.
    ''' </param>
    Public Sub New(ByVal s As Site, ByVal solver As Solver, _
                   ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        MyBase.New(s, solver, parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._unusedSource.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
    End Sub

#End Region

#Region " Inherited Method Overrides "

    ''' <summary>
    ''' Updates the indicators for errors in ALL entries in this form without
    ''' updating the tree node's image.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which errors should be logged.  If this value is
    ''' <c>Nothing</c>, a new one will be created and returned and the global
    ''' <see cref="Common.Logging.Log.PrimaryLog"/> will receive the entries.
    ''' </param>
    ''' <returns>
    ''' The log to which all errors were logged (which may be newly created if
    ''' <paramref name="errLog"/> was initially <c>Nothing</c>).
    ''' </returns>
    Public Overrides Function UpdateAllErrorIndicators( _
        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' The base checks run first, and their log is passed on so all entries gather in one log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Me.UpdateFieldErrorIndicators(errLog)
        ' The row check merges into errLog and returns it, so this is the combined log.
        Return Me.UpdateRowErrorIndicators(errLog)

    End Function

    ''' <summary>
    ''' Called when this form loads to allow any setup to be done for the form.
    ''' </summary>
    ''' <param name="e">
    ''' Not used by this implementation so any value is perfectly acceptable.
    ''' </param>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The solver and site exist only at run time, so the designer skips all of this setup.
        If Not Me.DesignMode Then

            DefaultInitializeGrid(Me.gridGroupFuncs, True, True)
            DefaultInitializeGrid(Me.gridRFGps, True, True)
            DefaultInitializeGrid(Me.gridUnusedRespFuncs, True, True)

            ' comboLogLevel is set up for binding to the Solver because of the changes to LoggingLevel.
            Me.comboLogLevel.DataSource = SOLLENIXInterface.AllowedLoggingLevels

            ' Grid data sources are assigned only after DefaultInitializeGrid has set up each
            ' grid.
            Me.gridRFGps.DataSource = Me.mySolver.ResponseFunctionGroups
            Me.gridUnusedRespFuncs.DataSource = Me._unusedSource

            ' The combo box already has its item list here, so the SelectedItem binding can match
            ' LoggingLevel against it.
            Me.SolverBindingSource.DataSource = Me.mySolver

            ' Column descriptions used for the grid tool tips
            Me._propDescs.Add(Me.gridRFGps, RFGP_PROP_DESC)
            ' rfGrid_MouseMove looks up its sender in _propDescs. Each of the three grids it
            ' handles therefore needs an entry here.
            Me._propDescs.Add(Me.gridGroupFuncs, USED_RF_PROP_DESC)
            Me._propDescs.Add(Me.gridUnusedRespFuncs, UNUSED_RF_PROP_DESC)

            ' _unusedSource is already bound at this point, so the reload shows in the grid. The
            ' buttons are then set from the loaded counts.
            Me.RefreshUnusedRFGrid()
            Me.ManageMoveButtons()

            'Added handlers to keep track of EscapeRevert and Validate Revert
            AddHandler Me.txtRandSeed.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtEvalConcur.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtHistLen.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
            AddHandler Me.txtPopSize.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert

            AddHandler Me.txtRandSeed.Validated, AddressOf boundTextBox_Validated_Revert
            AddHandler Me.txtEvalConcur.Validated, AddressOf boundTextBox_Validated_Revert
            AddHandler Me.txtHistLen.Validated, AddressOf boundTextBox_Validated_Revert
            AddHandler Me.txtPopSize.Validated, AddressOf boundTextBox_Validated_Revert

            AddHandler Me.comboLogLevel.KeyUp, AddressOf boundComboBox_KeyUp_EscapeRevert
            AddHandler Me.comboLogLevel.Validated, AddressOf boundComboBox_Validated_Revert

            'MyBase.OnLoad(e) will assign the solver so these handlers are not in that code.
            AddHandler Me.txtRandSeed.DataBindings.Item("Text").Parse, AddressOf Me.rSeedBinding_Parse
            AddHandler Me.txtEvalConcur.DataBindings.Item("Text").Parse, AddressOf Me.evalConcurrBinding_Parse
            AddHandler Me.txtPopSize.DataBindings.Item("Text").Parse, AddressOf Me.popSizeBinding_Parse
            AddHandler Me.txtHistLen.DataBindings.Item("Text").Parse, AddressOf Me.histLenBinding_Parse

            ' The icons must be installed before any group box ImageIndex is set from a log
            ' category.
            C1Common.UtilFuncs.InstallErrorIcons(Me.ilErrors)

            Me._notesBinder = New FlexGridNoteEditorTie(Me.gridRFGps, "Notes")

        End If
    End Sub

    ''' <summary>
    ''' Called when this form closes to allow cleanup.
    ''' </summary>
    ''' <param name="e">
    ''' Not used by this implementation so any value is perfectly acceptable.
    ''' </param>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)

        MyBase.OnFormClosed(e)
        ' Rebinding to the type releases the solver from every bound control after close.
        Me.SolverBindingSource.DataSource = GetType(Solver)
        ' The Owner comparer was registered on the selected group's own list, which belongs to the
        ' solver and outlives this form. It must be unregistered here or the registration stays on
        ' that list.
        Dim clb As ObservableKeyedBindingList(Of Guid, ResponseFunction) = TryCast(Me.gridGroupFuncs.DataSource, ObservableKeyedBindingList(Of Guid, ResponseFunction))

        If clb IsNot Nothing Then
            clb.UnregisterComparer(frmSolver.OWNER_PROP)
        End If

        Me._notesBinder.Close()

    End Sub

    ''' <summary>
    ''' Clears the indicators for all errors in this form without updating the tree
    ''' node's image.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(Me.gridRFGps, True, False)
        Me.gbRespGps.ImageIndex = -1
        Me.gbUnusedRespFuncs.ImageIndex = -1
    End Sub

    ''' <summary>
    ''' Updates the indicators for errors in the field entries of this form
    ''' without updating the tree node's image.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which errors should be logged.  If this value is
    ''' <c>Nothing</c>, a new one will be created and returned and the global
    ''' <see cref="Common.Logging.Log.PrimaryLog"/> will receive the entries.
    ''' </param>
    ''' <returns>
    ''' The log to which all errors were logged (which may be newly created if
    ''' <paramref name="errLog"/> was initially <c>Nothing</c>).
    ''' </returns>
    Protected Overridable Function UpdateFieldErrorIndicators( _
        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' errLog is used directly below, so it must not be Nothing after this call.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Controls directly on the Page
        errLog.AddEntry(Me.SetError(Me.txtRandSeed, Me.mySolver.CheckRandomSeed(), ErrorIconAlignment.MiddleRight))
        ' The concurrency error is placed on the reset button rather than the text box. ErrorTest
        ' navigates to "btnResetEvalConcur" by name, so keep the two in step.
        errLog.AddEntry(Me.SetError(Me.btnResetEvalConcur, Me.mySolver.CheckEvaluationConcurrency(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(Me.SetError(Me.txtHistLen, Me.mySolver.CheckHistoryLength(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(Me.SetError(Me.ckbPrintPop, Me.mySolver.CheckPrintEachPop(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(Me.SetError(Me.ckbStoreDiscards, Me.mySolver.CheckStoreDiscards(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(Me.SetError(Me.txtPopSize, Me.mySolver.CheckPopulationSize(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(Me.SetError(Me.btnViewLogFile, Me.mySolver.CheckLogFilename(), ErrorIconAlignment.MiddleRight))
        errLog.AddEntry(Me.SetError(Me.comboLogLevel, Me.mySolver.CheckLoggingLevel(), ErrorIconAlignment.MiddleRight))

        Return errLog

    End Function

    ''' <summary>
    ''' Adds handlers that would not apply to the optimizer form but do apply to the solver
    ''' form or others.
    ''' </summary>
    Protected Overrides Sub AddSiteHandlers()
        MyBase.AddSiteHandlers()

        ' Only microgrids present now are hooked here. Microgrids added later are hooked in
        ' mySite_AddedMicrogrid.
        For Each mg As Microgrid In Me.mySite.Microgrids
            Me.AddMicrogridHandlers(mg)
        Next

    End Sub

    ''' <summary>
    ''' Removes handlers that would not apply to the optimizer form but do apply to the solver
    ''' form and others. This is the converse operation of <see cref="AddSiteHandlers"/>.
    ''' </summary>
    Protected Overrides Sub RemoveSiteHandlers()
        MyBase.RemoveSiteHandlers()

        ' Must walk the same microgrids as AddSiteHandlers, or handlers stay attached to some of
        ' them.
        For Each mg As Microgrid In Me.mySite.Microgrids
            Me.RemoveMicrogridHandlers(mg)
        Next

    End Sub

    ''' <summary>
    ''' Hooks every group of forSolver. RemoveAllRespFuncGroupHandlers must be called before this
    ''' runs again, because a second AddHandler makes each event fire twice.
    ''' </summary>
    Protected Overridable Sub AddAllRespFuncGroupHandlers(ByVal forSolver As Solver)

        For Each rfGp As ResponseFunctionGroup In forSolver.ResponseFunctionGroups
            Me.AddRespFuncGroupHandlers(rfGp)
        Next

    End Sub

    ''' <summary>
    ''' Each group added later gets these handlers from mySolver_AddedResponseFunctionGroup.
    ''' RemoveRespFuncGroupHandlers undoes exactly this set.
    ''' </summary>
    Protected Overridable Sub AddRespFuncGroupHandlers(ByVal rfGp As ResponseFunctionGroup)

        UtilFuncs.AddAllAffiliatedValueEvents(Of frmSolver, ResponseFunctionGroup)(rfGp, Me)
        AddHandler rfGp.AddedResponseFunction, AddressOf Me.rfGroup_AddedResponseFunction
        AddHandler rfGp.RemovedResponseFunction, AddressOf Me.rfGroup_RemovedResponseFunction

    End Sub

    Protected Overridable Sub RemoveAllRespFuncGroupHandlers(ByVal forSolver As Solver)

        For Each rfGp As ResponseFunctionGroup In forSolver.ResponseFunctionGroups
            Me.RemoveRespFuncGroupHandlers(rfGp)
        Next

    End Sub

    Protected Overridable Sub RemoveRespFuncGroupHandlers(ByVal rfGp As ResponseFunctionGroup)

        UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmSolver, ResponseFunctionGroup)(rfGp, Me)
        RemoveHandler rfGp.AddedResponseFunction, AddressOf Me.rfGroup_AddedResponseFunction
        RemoveHandler rfGp.RemovedResponseFunction, AddressOf Me.rfGroup_RemovedResponseFunction

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Clears and reloads the list of response functions that are not yet in a group.
    ''' </summary>
    Protected Sub RefreshUnusedRFGrid()
        ' This is a full rebuild. Every group or constraint change clears the unused list and
        ' refills it from all sources.
        Me._unusedSource.Clear()
        Me.ReloadUnusedRFGrid()
    End Sub

    Protected Overridable Sub ReloadUnusedRFGrid()

        ' Site-level SOS constraints load first. Only the selected models' constraints follow.
        Me.LoadUnusedRespFuncs(Of SOSConstraint)(Me.mySite.Constraints)

        For Each forMod As Model In Me.mySite.SelectedModels
            Me.ReloadUnusedRFGrid(forMod)
        Next

    End Sub

    Protected Overridable Sub ReloadUnusedRFGrid(ByVal forMod As Model)
        Me.LoadUnusedRespFuncs(Of ModelConstraint)(forMod.Constraints)
    End Sub

    ''' <summary>
    ''' Generic over the response function type, so both constraint lists feed the same loader.
    ''' </summary>
    Protected Sub LoadUnusedRespFuncs(Of RespFuncT As ResponseFunction)(ByVal rfList As IEnumerable(Of RespFuncT))

        For Each rf As RespFuncT In rfList
            Me.LoadUnusedRespFunc(Of RespFuncT)(rf)
        Next

    End Sub

    ''' <summary>
    ''' Enables the move buttons according to the selected group and the selections in
    ''' the used and unused response function grids.
    ''' </summary>
    Protected Sub ManageMoveButtons()

        Dim selRFGp As ResponseFunctionGroup = Me.GetSelectedRFGroup()
        Dim unusedSelCount As Integer = SelectedRowCount(Me.gridUnusedRespFuncs, False)
        Dim usedSelCount As Integer = SelectedRowCount(Me.gridGroupFuncs, False)

        ' Every move button needs a selected group. The two "All" buttons depend on list counts,
        ' not on the grid selection.
        Me.btnMoveIntoGroup.Enabled = selRFGp IsNot Nothing AndAlso unusedSelCount > 0
        Me.btnMoveAllIntoRFGroup.Enabled = selRFGp IsNot Nothing AndAlso Me._unusedSource.Count > 0
        Me.btnMoveOutOfGroup.Enabled = selRFGp IsNot Nothing AndAlso usedSelCount > 0
        Me.btnMoveAllOutOfRFGroup.Enabled = selRFGp IsNot Nothing AndAlso selRFGp.ResponseFunctions.Count > 0

    End Sub

    Private Sub AddMicrogridHandlers(ByVal mg As Microgrid)
        AddHandler mg.AddedConstraint, AddressOf Me.mg_AddedConstraint
        AddHandler mg.RemovedConstraint, AddressOf Me.mg_RemovedConstraint
    End Sub

    Private Sub RemoveMicrogridHandlers(ByVal mg As Microgrid)
        RemoveHandler mg.AddedConstraint, AddressOf Me.mg_AddedConstraint
        RemoveHandler mg.RemovedConstraint, AddressOf Me.mg_RemovedConstraint
    End Sub

    ''' <summary>
    ''' Updates the indicators for errors in all rows in the response function groups
    ''' grid without updating tree node images.
    ''' </summary>
    ''' <param name="errLog">
    ''' The <see cref="Log"/> to which errors should be logged.  If this value is
    ''' <c>Nothing</c>, a new one will be created and returned and the global
    ''' <see cref="Common.Logging.Log.PrimaryLog"/> will receive the entries.
    ''' </param>
    ''' <returns>
    ''' The log to which all errors were logged (which may be newly created if
    ''' <paramref name="errLog"/> was initially <c>Nothing</c>).
    ''' </returns>
    ''' <remarks>
    ''' This method also handles updating the error indicators on the group's and
    ''' function's group boxes.
    ''' </remarks>
    Private Function UpdateRowErrorIndicators( _
        Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' With a solution space of at most one point, no group checks run. ErrorTest applies the
        ' same threshold so the form and the wizard tree report the same problems.
        If Me.mySolver.ComputeSolutionSpaceSize() <= 1 Then
            Return errLog
        End If

        Dim ret As Common.Logging.Log = _
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of ResponseFunctionGroup)(Me.gridRFGps, Function(rfGp As ResponseFunctionGroup) MyDataTester.Test(rfGp), True, False)

        ' Since there are Check functions that apply to all rows, do that test now.
        Me.mySolver.CheckHasResponseFunctionGroups(ret)
        ' The Tag keeps this log with the group box.
        Me.gbRespGps.Tag = ret
        ' The icon index is the most serious category cast to an integer, so InstallErrorIcons
        ' must fill ilErrors in category order. An empty log gives -1, which shows no icon.
        Me.gbRespGps.ImageIndex = If(ret.IsEmpty, -1, CInt(ret.MostSeriousEntryCategory))

        Dim unusedRFLog As Log = Nothing
        unusedRFLog = Me.mySolver.CheckAllResponseFunctionsInGroups()
        Me.gbUnusedRespFuncs.Tag = unusedRFLog
        Me.gbUnusedRespFuncs.ImageIndex = If(unusedRFLog.IsEmpty, -1, CInt(unusedRFLog.MostSeriousEntryCategory))

        ' Both group logs are merged into errLog, so the caller gets one log.
        Return errLog.Merge(ret).Merge(unusedRFLog)

    End Function

    Private Sub gridUnusedRespFuncs_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridUnusedRespFuncs.MouseDoubleClick
        ' The e supplied only has X and Y relative to the grid
        ' Need to use hittest over the grid and only execute when a row is actually clicked

        Dim ht As C1.Win.C1FlexGrid.HitTestInfo = Me.gridUnusedRespFuncs.HitTest(e.Location)

        Dim rows As C1.Win.C1FlexGrid.RowCollection = Me.gridUnusedRespFuncs.Rows

        ' A double-click below the last row hits a row index at or past the count. That click,
        ' like one on a header row, does nothing.
        If ht.Row >= rows.Count Then Exit Sub
        If ht.Row < rows.Fixed Then Exit Sub

        rows = Nothing

        ' This is an Actual Row Being Double Clicked
        ' Move the selected functions as the move button does.
        Me.btnMoveIntoGroup_Click(btnMoveIntoGroup, EventArgs.Empty)

    End Sub

    Private Sub gridBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gbUnusedRespFuncs.MouseMove, gbRespGps.MouseMove
        Dim gb As ImageGroupBox = TryCast(sender, ImageGroupBox)

        If gb IsNot Nothing Then
            DRANONO.GUI.UtilFuncs.HandleAllToolTip(gb, Me.toolTip, e, True, 8)
        End If
    End Sub

    ''' <summary>
    ''' Clears and rebinds the response functions grid to the used response functions of the selected response
    ''' function group
    ''' </summary>
    Private Sub RebindRespFuncsGrid()

        ' Unregister the group comparer (given below)
        ' This must be done outside the block below so that when all groups have been removed, we can unregister the group comparer.
        Dim oldRFList As ObservableKeyedBindingList(Of Guid, ResponseFunction) = TryCast(Me.gridGroupFuncs.DataSource, ObservableKeyedBindingList(Of Guid, ResponseFunction))

        If oldRFList IsNot Nothing Then
            oldRFList.UnregisterComparer(frmSolver.OWNER_PROP)
        End If

        Dim selGp As ResponseFunctionGroup = Me.GetSelectedRFGroup
        ' Stays the shared empty list when no group is selected.
        Dim rfs As IList(Of ResponseFunction) = frmSolver.EMPTY_RESP_FUNC_SRC

        If selGp IsNot Nothing Then

            rfs = selGp.ResponseFunctions

            Dim kbl As ObservableKeyedBindingList(Of Guid, ResponseFunction) = TryCast(rfs, ObservableKeyedBindingList(Of Guid, ResponseFunction))

            ' The comparer is registered on either list type. A list of any other type keeps its
            ' default Owner sorting.
            If kbl IsNot Nothing Then
                kbl.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
            Else
                Dim nkbl As ObservableBindingList(Of ResponseFunction) = TryCast(rfs, ObservableBindingList(Of ResponseFunction))

                If nkbl IsNot Nothing Then
                    nkbl.RegisterComparer(frmSolver.OWNER_PROP, StringIdentifiedComparer(Of Common.Entities.Entity).INSTANCE)
                End If
            End If

        End If

        ' With no group selected, the grid is bound to the shared empty list, so it keeps its
        ' columns.
        RebindGrid(Of ResponseFunction)(Me.gridGroupFuncs, rfs, frmSolver.EMPTY_RESP_FUNC_SRC, AddressOf Me.list_SortApplied(Of ResponseFunction))

    End Sub

#End Region

#Region " Class Data Tester "

    ''' <summary>
    ''' Provides a dedicated means of testing the data of rows and entries of a 
    ''' <see cref="Wizard_GUI.WizardTree">Wizard</see> page in the context in which the test
    ''' function resides.
    ''' </summary>
    Private Class MyDataTester
        Inherits MDT.GUI.DataTester

#Region " Fields "

        ''' <summary>
        ''' Stores the solver for which the test function is being run.
        ''' </summary>
        Private ReadOnly _solver As SolverInterface

#End Region

#Region " Test Methods "

#Region " Entry Test "

        ''' <summary>
        ''' Tests the given <paramref name="entry"/> and returns a <see cref="Log"/>
        ''' containing the result.  The given <paramref name="entry"/> may be 
        ''' assumed to belong to a <see cref="WizardTree">Wizard</see> of the type
        ''' for which the test function has been written.  If this assumption is
        ''' incorrect, <b>Nothing</b> bad should happen, but it's not guaranteed.
        ''' </summary>
        ''' <param name="entry">The entry to test.</param>
        ''' <param name="mgr">The manager holding the wizard page in question.</param>
        ''' <returns>
        ''' A <see cref="Log"/> object containing each of the errors the test found in it.
        ''' </returns>
        Public Overrides Function TestEntry( _
            ByVal entry As Common.Wizard.GUI.WizardTreeEntry, _
            ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log

            ' Tests against the solver given at construction, not against any open form.
            Return MyDataTester.ErrorTest(entry, Me._solver)

        End Function

        ''' <summary>
        ''' Performs the test to find errors.
        ''' </summary>
        ''' <param name="entry">
        ''' The entry that will hold the errors that are found.
        ''' </param>
        ''' <param name="s">
        ''' The solver that represents the solver to test.
        ''' </param>
        ''' <returns>
        ''' The <see cref="Log"/> in which the errors are stored.
        ''' </returns>
        Public Shared Function ErrorTest( _
            ByVal entry As WizardTreeEntry, ByVal s As SolverInterface) As Log

            ' The size is a BigInteger. Only its comparison with 1 is used here.
            Dim solSpaceSize As System.Numerics.BigInteger = s.ComputeSolutionSpaceSize

            ' Test the page itself.
            Dim ret As Log = If(solSpaceSize <= 1, New Log, s.CheckHasResponseFunctionGroups(Nothing))
            ' One text box navigation is shared by all field entries of the page.
            Dim nav As New UtilFuncs.TextBoxNavigation(0)

            UpdateUserData(ret, _
                           s.CheckStringID, _
                           entry, _
                           New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("txtSolverName", nav))

            UpdateUserData(ret, _
                           s.CheckNotes, _
                           entry, _
                           New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("txtNotes", nav))

            ' Only a concrete Solver carries the settings checks. Any other SolverInterface gets
            ' the name, notes and group checks only.
            Dim mySolver As Solver = TryCast(s, Solver)

            If mySolver IsNot Nothing Then

                ret.Merge(UpdateUserData(mySolver.CheckEvaluationConcurrency(Nothing), _
                                         entry, _
                                         New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("btnResetEvalConcur", nav)))

                ret.Merge(UpdateUserData(mySolver.CheckHistoryLength(Nothing), _
                                         entry, _
                                         New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("txtHistLen", nav)))

                ret.Merge(UpdateUserData(mySolver.CheckPopulationSize(Nothing), _
                                         entry, _
                                         New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("txtPopSize", nav)))

                ret.Merge(UpdateUserData(mySolver.CheckLogFilename(Nothing), _
                                         entry, _
                                         New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("txtLogFile", nav)))

                ret.Merge(UpdateUserData(mySolver.CheckLoggingLevel(Nothing), _
                                         entry, _
                                         New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("comboLogLevel", nav)))

                ret.Merge(UpdateUserData(mySolver.CheckStoreDiscards(Nothing), _
                                         entry, _
                                         New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("ckbStoreDiscards", nav)))
            End If

            ' Test the grid.
            If solSpaceSize > 1 Then

                Dim unusedLog As Log = s.CheckAllResponseFunctionsInGroups(Nothing)
                UpdateUserData(unusedLog, _
                               entry, _
                               New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("gridUnusedRespFuncs", New UtilFuncs.C1FlexGridRowColNavigation(0, Nothing, 0)))

                ret.Merge(unusedLog)

                For i As Integer = 0 To s.ResponseFunctionGroups.Count - 1
                    Dim problem As Log = frmSolver.MyDataTester.Test(s.ResponseFunctionGroups(i))
                    ' The group's list index i is used as the grid row to navigate to.
                    Dim nav2 As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                    UpdateUserData(problem, _
                                   entry, _
                                   New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("gridRFGps", nav2))

                    ret.Merge(problem)
                Next
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Shared by UpdateRowErrorIndicators and ErrorTest, so the form and the tree flag the same
        ''' group rows.
        ''' </summary>
        Public Shared Function Test(ByVal rfGp As ResponseFunctionGroup) As Log

            Return rfGp.VerifyUsability(Nothing)

        End Function

#End Region

#Region " Task Test "

        ''' <summary>
        ''' Tests the given <paramref name="entry"/> to see if it has any things
        ''' that should be classified as ToDo.  An entry is only passed to this
        ''' method if it has been set as holding things that might be classified
        ''' as ToDo.
        ''' </summary>
        ''' <param name="entry">
        ''' The entry to test to see if there are things that qualify as ToDo.
        ''' </param>
        ''' <returns>
        ''' A <see cref="Log"/> containing any entries that qualify as ToDo items.
        ''' </returns>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return MyDataTester.TaskTest(entry, Me._solver)
        End Function

        ''' <summary>
        ''' To-do checks cover every group's notes and the solver notes. Unlike ErrorTest, they do
        ''' not depend on the solution space size.
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal s As SolverInterface) As Log

            Dim ret As New Log
            For i As Integer = 0 To s.ResponseFunctionGroups.Count - 1
                Dim problem As Log = MyDataTester.TaskTest(s.ResponseFunctionGroups(i))
                Dim nav2 As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                UpdateUserData(problem, _
                               entry, _
                               New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("gridRFGps", nav2))

                ret.Merge(problem)
            Next

            Dim nav As New UtilFuncs.TextBoxNavigation(0)

            Return ret.Merge(UpdateUserData(s.CheckSolverNotesForToDos(Nothing, True), _
                                            entry, _
                                            New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("txtNotes", nav)))

        End Function

        Public Shared Function TaskTest(ByVal rfGp As ResponseFunctionGroup) As Log

            Return rfGp.CheckNotesForToDos(Nothing, True)

        End Function

#End Region

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Creates a new tester for the given solver.
        ''' </summary>
        ''' <param name="s">
        ''' The solver that will be tested by the newly created object.
        ''' </param>
        Public Sub New(ByVal s As SolverInterface)
            ' The tester keeps this solver for its whole life.
            Me._solver = s
        End Sub

#End Region

    End Class

#End Region

#Region "Sorting class"

    ''' <summary>
    ''' Sorts response functions by the same type-and-ID text the grids display, so the order
    ''' matches what the user sees.
    ''' </summary>
    Private Class RFTypeAndIDStringComp
        Implements IDirectionAwareComparer(Of ResponseFunction)

        Protected _sortDir As SortFlags

#Region "IComparer<ResponseFunction> Members"

        Public Function Compare(ByVal x As ResponseFunction, ByVal y As ResponseFunction) As Integer _
            Implements System.Collections.Generic.IComparer(Of ResponseFunction).Compare

            ' Flips the sign for descending, so "A" against "B" gives -1 ascending and 1
            ' descending. Any direction other than Descending sorts ascending. String.CompareTo is
            ' culture-sensitive.
            Return If((Me._sortDir = SortFlags.Descending), -1, 1) * (x.GetTypeAndIDString.CompareTo(y.GetTypeAndIDString))
        End Function

#End Region

        Public ReadOnly Property Direction() As ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of ResponseFunction).Direction
            Get
                Return If(Me._sortDir = SortFlags.Descending, ComponentModel.ListSortDirection.Descending, ComponentModel.ListSortDirection.Ascending)
            End Get
        End Property

        Public Sub New(ByVal sortDir As SortFlags)
            Me._sortDir = sortDir
        End Sub
    End Class

#End Region

#Region " Local Fields "

    ''' <summary>
    ''' Starts with room for 8 entries and basic sorting. BeforeSort re-sorts it on request.
    ''' </summary>
    Private ReadOnly _unusedSource As New UIDObservableKeyedBindingList(Of ResponseFunction)(8, SortType.Default)
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(4)
    Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region " Local Constants "

    Private Shared ReadOnly RFGP_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly USED_RF_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly UNUSED_RF_PROP_DESC As IDictionary(Of String, String)
    ''' <summary>
    ''' This list is Shared by every open solver form and serves only as the empty placeholder
    ''' source. Anything added to it would appear in all of them.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RESP_FUNC_SRC As New UIDObservableKeyedBindingList(Of ResponseFunction)
    ''' <summary>
    ''' Looked up once by name. If ResponseFunction has no "Owner" property, the collection indexer
    ''' yields Nothing and every comparer registration uses that.
    ''' </summary>
    Private Shared ReadOnly OWNER_PROP As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(GetType(ResponseFunction))("Owner")
    ''' <summary>
    ''' Marks the undo packs made by this form. Only its identity matters.
    ''' </summary>
    Private Shared ReadOnly UNDO_TAG As New Object

#End Region

#Region "Shared Constructor"

    Shared Sub New()

        ' Keys in these tables must match the grid column names from ColumnInfo, or no tooltip
        ' text is found.
        frmSolver.RFGP_PROP_DESC = New Common.Collections.Dictionary(Of String, String)

        UtilFuncs.AddEntityColumnDescriptions(frmSolver.RFGP_PROP_DESC, "response function group")


        Dim colDescs1 As New Common.Collections.Dictionary(Of String, String)
        ' "ResponseFunction" and "Owner" are the column names used in the unbound-value and sort
        ' handlers.
        colDescs1.Add("ResponseFunction", "The name of the response function that is part of the current group.")
        colDescs1.Add("Owner", "The entity that owns the response function.")
        frmSolver.USED_RF_PROP_DESC = colDescs1

        Dim colDescs2 As New Common.Collections.Dictionary(Of String, String)()
        colDescs2.Add("ResponseFunction", "The name of the response function that is not yet part of a response function group.")
        colDescs2.Add("Owner", "The entity that owns the response function.")
        frmSolver.UNUSED_RF_PROP_DESC = colDescs2

    End Sub

#End Region

#Region "Handlers"

#Region "Unused response function grid Handlers"

    ''' <summary>
    ''' Only the ResponseFunction column gets this sort. Other columns fall back to the grid's own
    ''' sorting.
    ''' </summary>
    Private Sub gridUnusedRespFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridUnusedRespFuncs.BeforeSort
        ' Allow sorting of the unused response functions by response function
        Dim rfCol As Integer = Me.gridUnusedRespFuncs.Cols.Item("ResponseFunction").Index

        If e.Col = rfCol Then
            Dim comp As New RFTypeAndIDStringComp(e.Order)

            Me._unusedSource.Sort(comp, SortType.Default)

            ' The bound list itself has been reordered, so the grid must not sort again.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Fills the unbound ResponseFunction column. The row index skips the fixed rows: with one
    ''' fixed row, grid row 3 shows item 2. Rows outside the list, such as stale rows during a
    ''' reload, are left blank.
    ''' </summary>
    Private Sub gridUnusedRespFuncs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridUnusedRespFuncs.GetUnboundValue
        With Me.gridUnusedRespFuncs

            If e.Col = .Cols.Item("ResponseFunction").Index Then

                ' Rows.Fixed is the header count. Subtracting it maps a grid row to a list index.
                Dim rowDex As Integer = e.Row - .Rows.Fixed

                If rowDex >= 0 AndAlso rowDex < Me._unusedSource.Count Then

                    Dim ent As ResponseFunction = Me._unusedSource.Item(rowDex)

                    If ent IsNot Nothing Then
                        e.Value = ent.GetTypeAndIDString
                    End If

                End If

            End If
        End With
    End Sub

#End Region

#Region "Selected Response function group's response functions grid Handler"

    Private Sub gridGroupFuncs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridGroupFuncs.GetUnboundValue
        With Me.gridUnusedRespFuncs

            If e.Col = .Cols.Item("ResponseFunction").Index Then

                ' Values come from the selected group's list, the same list RebindRespFuncsGrid
                ' binds.
                Dim selRFGp As ResponseFunctionGroup = Me.GetSelectedRFGroup

                If selRFGp IsNot Nothing Then

                    Dim rfs As IKeyedCollectionWithUndo(Of Guid, ResponseFunction) = selRFGp.ResponseFunctions

                    Dim rowDex As Integer = e.Row - .Rows.Fixed

                    If rowDex >= 0 AndAlso rowDex < rfs.Count Then

                        Dim ent As ResponseFunction = rfs.Item(rowDex)

                        If ent IsNot Nothing Then
                            e.Value = ent.GetTypeAndIDString
                        End If

                    End If

                End If

            End If
        End With
    End Sub

    Private Sub gridGroupFuncs_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridGroupFuncs.SelChange
        Me.ManageMoveButtons()
    End Sub

#End Region

#Region "Unused response functions grid Handler"

    Private Sub gridUnusedRespFuncs_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridUnusedRespFuncs.SelChange
        Me.ManageMoveButtons()
    End Sub

    Private Function GetSelectedRFGroup() As ResponseFunctionGroup

        ' Returns Nothing when no group row is selected. Every caller checks for that.
        Return GetSelectedBoundRowItem(Of ResponseFunctionGroup)(Me.gridRFGps)

    End Function

#End Region

#Region " Tooltip in rfGrid Handler "

    Private Sub rfGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridRFGps.MouseMove, gridUnusedRespFuncs.MouseMove, gridGroupFuncs.MouseMove
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(grid, Me._propDescs(grid), Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#Region "Button Handlers"

    ''' <summary>
    ''' All adds share one UndoPack, so a single undo reverts the whole move. The UndoPack is
    ''' created only when something is selected.
    ''' </summary>
    Private Sub btnMoveIntoGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveIntoGroup.Click

        Dim selRFGp As ResponseFunctionGroup = Me.GetSelectedRFGroup()

        If selRFGp IsNot Nothing Then
            Dim selRF As IReadOnlyCollection(Of ResponseFunction) = GetSelectedBoundRowItems(Of ResponseFunction)(Me.gridUnusedRespFuncs, False)

            If selRF.Count <> 0 Then
                ' The description carries the count, for example "Move selected (3) unused
                ' response functions into ...".
                Dim mup As New UndoPack("Move selected (" & selRF.Count & ") unused response functions into " & selRFGp.GetTypeAndIDString & ".") With {.Tag = frmSolver.UNDO_TAG}

                ' Each Add triggers a full reload of the unused list through the group's event.
                ' Suspending both grids avoids a repaint per item, and the Finally resumes them
                ' even if an Add throws.
                Me.gridGroupFuncs.BeginUpdate()
                Me.gridUnusedRespFuncs.BeginUpdate()
                Try

                    For Each rf As ResponseFunction In selRF
                        selRFGp.ResponseFunctions.Add(rf, mup)
                    Next

                Finally
                    Me.gridGroupFuncs.EndUpdate()
                    Me.gridUnusedRespFuncs.EndUpdate()
                End Try
            End If

        End If
    End Sub

    Private Sub btnMoveAllIntoRFGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveAllIntoRFGroup.Click

        Dim selRFGp As ResponseFunctionGroup = Me.GetSelectedRFGroup()

        If selRFGp IsNot Nothing Then
            ' Copies the unused list first. Each Add raises AddedResponseFunction, and its handler
            ' clears and reloads _unusedSource, so looping over _unusedSource itself would change
            ' it mid-enumeration.
            Dim selRFs As List(Of ResponseFunction) = New List(Of ResponseFunction)(Me._unusedSource)
            Dim mup As New UndoPack("Move all (" & selRFs.Count & ") unused response functions into " & selRFGp.GetTypeAndIDString & ".") With {.Tag = frmSolver.UNDO_TAG}

            Me.gridGroupFuncs.BeginUpdate()
            Me.gridUnusedRespFuncs.BeginUpdate()
            Try

                For Each rf As ResponseFunction In selRFs
                    selRFGp.ResponseFunctions.Add(rf, mup)
                Next

            Finally
                Me.gridGroupFuncs.EndUpdate()
                Me.gridUnusedRespFuncs.EndUpdate()
            End Try
        End If

    End Sub

    Private Sub btnMoveOutOfGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveOutOfGroup.Click
        Dim selRFGp As ResponseFunctionGroup = Me.GetSelectedRFGroup()

        If selRFGp IsNot Nothing Then
            Dim selRF As IReadOnlyCollection(Of ResponseFunction) = GetSelectedBoundRowItems(Of ResponseFunction)(Me.gridGroupFuncs, False)

            ' One UndoPack covers every removal in this click.
            Dim mup As New UndoPack("Remove selected (" & selRF.Count & ") used response functions from " & selRFGp.GetTypeAndIDString & ".") With {.Tag = frmSolver.UNDO_TAG}

            Me.gridGroupFuncs.BeginUpdate()
            Me.gridUnusedRespFuncs.BeginUpdate()
            Try

                For Each rf As ResponseFunction In selRF
                    selRFGp.ResponseFunctions.Remove(rf, mup)
                Next

            Finally
                Me.gridGroupFuncs.EndUpdate()
                Me.gridUnusedRespFuncs.EndUpdate()
            End Try

        End If
    End Sub

    Private Sub btnMoveAllOutOfRFGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveAllOutOfRFGroup.Click

        Dim selRFGp As ResponseFunctionGroup = Me.GetSelectedRFGroup()

        If selRFGp IsNot Nothing Then
            ' Copies the group's list first because each Remove shrinks selRFGp.ResponseFunctions
            ' while the loop runs.
            Dim selRFs As List(Of ResponseFunction) = New List(Of ResponseFunction)(selRFGp.ResponseFunctions)

            Dim mup As New UndoPack("Remove all (" & selRFs.Count & ") used response functions from " & selRFGp.GetTypeAndIDString & ".") With {.Tag = frmSolver.UNDO_TAG}

            Me.gridGroupFuncs.BeginUpdate()
            Me.gridUnusedRespFuncs.BeginUpdate()
            Try

                For Each rf As ResponseFunction In selRFs
                    selRFGp.ResponseFunctions.Remove(rf, mup)
                Next

            Finally
                Me.gridGroupFuncs.EndUpdate()
                Me.gridUnusedRespFuncs.EndUpdate()
            End Try
        End If

    End Sub

    Private Sub btnSetEvalConcurTo1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetEvalConcurTo1.Click
        ' Sets the solver property directly instead of editing the text box.
        Me.mySolver.EvaluationConcurrency = 1
    End Sub

#End Region

#Region " Solver Handlers "

#Region " Top Level Handlers "

    Private Sub mg_AddedConstraint( _
        ByVal sender As Model, _
        ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint))

        Me.RefreshUnusedRFGrid()
    End Sub

    Private Sub mg_RemovedConstraint( _
        ByVal sender As Model, _
        ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint))

        Me.RefreshUnusedRFGrid()

    End Sub

    Private Sub mySite_AddedMicrogrid(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.AddedModel

        ' Only Microgrid models are tracked. Other model types are ignored.
        Dim mg As Microgrid = TryCast(args.Item, Microgrid)

        If mg IsNot Nothing Then

            Me.RefreshUnusedRFGrid()
            ' New microgrids are hooked here so their constraint changes refresh the unused list.
            Me.AddMicrogridHandlers(mg)

        End If

    End Sub

    Private Sub mySite_RemovedMicrogrid(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.RemovedModel

        Dim mg As Microgrid = TryCast(args.Item, Microgrid)

        If mg IsNot Nothing Then

            Me.RefreshUnusedRFGrid()
            ' Unhooked so a removed microgrid no longer refreshes this form.
            Me.RemoveMicrogridHandlers(mg)

        End If

    End Sub

    Private Sub rfGroup_AddedResponseFunction(ByVal sender As ResponseFunctionGroup, ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunction))
        Me.RefreshUnusedRFGrid()
        Me(False, True, True, False) = True
        ' The group's undo pack goes on this form's undo stack so the move can be undone here.
        Me.myUndoStack.Push(args.UndoPack)
        Me.ManageMoveButtons()
    End Sub

    Private Sub rfGroup_RemovedResponseFunction(ByVal sender As ResponseFunctionGroup, ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunction))
        Me.RefreshUnusedRFGrid()
        Me(False, True, True, False) = True
        Me.myUndoStack.Push(args.UndoPack)
        Me.ManageMoveButtons()
    End Sub

#End Region

#Region " Settings Handlers "

    Private Sub comboLogLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboLogLevel.SelectedIndexChanged
        ' This is part of the fix to a problem with updating the undo stack.
        ' When the ComboBox is not enabled (the empty group FO Solver) the undo stack
        ' gets updated when first bound as the SelectedItem call resets the LoggingLevel.
        ' So this is to ensure that the binding happens only on the ComboBox's SelectedIndexChanged event
        ' (which happens only on a user action).  Thus, the binding happens too late and
        ' the update is not processed.
        Dim box As ComboBox = TryCast(sender, ComboBox)

        If box IsNot Nothing Then
            ' The designer binds SelectedItem with DataSourceUpdateMode.Never, so this explicit
            ' write is the only path from the combo box to LoggingLevel. Binding the list or the
            ' solver never writes a value back on its own.
            box.DataBindings("SelectedItem").WriteValue()
        End If


    End Sub

#Region "RFGP grid handlers"

    ''' <summary>
    ''' The rebind must come first. ManageMoveButtons reads the selection count of gridGroupFuncs,
    ''' which must already show the new group's functions.
    ''' </summary>
    Private Sub gridRFGps_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRFGps.SelChange
        ' Changed to handle display and grid update when group SelChange
        Me.RebindRespFuncsGrid()
        ' The group selection affects error display, so a recheck is requested.
        Me.NeedsErrorCheck = True
        Me.ManageMoveButtons()

        Me.ManageRFGroupLabel()

    End Sub

    Private Sub ManageRFGroupLabel()
        Dim selRFGp As ResponseFunctionGroup = Me.GetSelectedRFGroup()

        Dim txt As String = "Response Functions"
        If selRFGp IsNot Nothing Then
            ' For a group whose StringID is Loads, the box reads "Response Functions of Loads".
            txt = txt & " of " & selRFGp.StringID
        End If
        Me.gbRespFuncs.Text = txt
    End Sub


#End Region

    Private Sub mySolver_AddedResponseFunctionGroup( _
        ByVal sender As SolverInterface, _
        ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)) Handles mySolver.AddedResponseFunctionGroup

        Me.RefreshUnusedRFGrid()
        Me.UndoStack.Push(args.UndoPack)
        Me.AddRespFuncGroupHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.ManageRFGroupLabel()
    End Sub

    Private Sub mySolver_RemovedResponseFunctionGroup( _
        ByVal sender As SolverInterface, _
        ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)) Handles mySolver.RemovedResponseFunctionGroup

        Me.RefreshUnusedRFGrid()
        Me.UndoStack.Push(args.UndoPack)
        ' Unhooked so a removed group's list changes no longer reach this form.
        Me.RemoveRespFuncGroupHandlers(args.Item)
        Me(False, True, True, True) = True
    End Sub

#End Region

#End Region

#Region "Binding Handlers"

    Private Sub rSeedBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        uIntegerBinding_Parse("random seed", e, DirectCast(Me.mySolver, DRANONO.SOLLENIXInterface).RandomSeed)

    End Sub

    Private Sub evalConcurrBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)

        uIntegerBinding_Parse("evaluation concurrency", e, DirectCast(Me.mySolver, DRANONO.SOLLENIXInterface).EvaluationConcurrency)

    End Sub

    Private Sub popSizeBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        uIntegerBinding_Parse("initial population size", e, DirectCast(Me.mySolver, DRANONO.SOLLENIXInterface).PopulationSize)
    End Sub

    Private Sub histLenBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        ' History length goes through the signed parser. The other three fields use the unsigned
        ' one.
        integerBinding_Parse("history length", e, DirectCast(Me.mySolver, DRANONO.SOLLENIXInterface).HistoryLength)
    End Sub

    Private Sub btnResetEvalConcur_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetEvalConcur.Click
        ' Matches the tooltip: concurrency resets to the processor count reported for this
        ' machine.
        DirectCast(Me.mySolver, DRANONO.SOLLENIXInterface).EvaluationConcurrency = Common.Util.UtilFuncs.GetNumberOfProcessors()
    End Sub

    Private Sub btnViewLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewLogFile.Click
        ' Opens the log path as a file URL through the shell's default handler.
        System.Diagnostics.Process.Start("file://" & Me.txtLogFile.Text)
    End Sub

#End Region

#End Region

End Class
