Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.Common
Imports System.IO
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Common.Application.GUI
Imports Common.Application.GUI.GridEditing
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Extensions
Imports Common.Logging.GUI
Imports Common.Serialization
Imports Common.Util
Imports Common.Util.Conversion
Imports Common.VectorAlgebra
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1Chart
Imports C1.Win.C1SuperTooltip
Imports C1.C1Excel
Imports System.ComponentModel
Imports CustomControls
Imports Common
Imports Common.Logging


Partial Public Class frmTMOBase
  Inherits frmNavSubforms


  ''' <summary>
  ''' Enables the import and export items when no solver is running and file formats are registered.
  ''' </summary>
  Protected Overridable Sub ManageImportExportItems()
    ' With no current solver, import and export depend only on whether any INPUT formats are
    ' registered. While a solver runs, both are always disabled.
    If CurrentSolver Is Nothing OrElse Not CurrentSolver.IsRunning Then
      itemFileExport.Enabled = ExporterUtils.RegisteredFileFormats("INPUT").Count > 0
      itemFileImport.Enabled = ImporterUtils.RegisteredFileFormats("INPUT").Count > 0
    Else
      itemFileImport.Enabled = False
      itemFileExport.Enabled = False
    End If
  End Sub


  ''' <summary>
  ''' Manages the state of all buttons and menu items of the form.
  ''' </summary>
  Protected Overridable Sub ManageAllButtons()
    ' These flags defer the save, error and task checks to the next idle pass instead of running
    ' them here.
    NeedsUndoCheck = True
    NeedsSaveCheck = True
    NeedsErrorCheck = True
    NeedsTaskCheck = True
    ManageSimButtons()
    ManageEditSolverItems()
    ManageFileMenuItems()
    ManageEditMenuItems()
    ManageResultsMenuItems()
    ManageViewMenuItems()
    ManageHelpMenuItems()
    ManageWindowsMenuItems()
    ManageUndoButtons()
  End Sub


  Protected Sub ClearProgressIndicators()
    ' Blocks style with value 0 shows an empty bar. Marquee style ignores the value.
    sspbProgress.Style = ProgressBarStyle.Blocks
    sspbProgress.Value = 0
    sslStatusDat.Text = String.Empty
  End Sub


  ''' <summary>
  ''' Gets a list of run records which have not yet completed.
  ''' </summary>
  Protected ReadOnly Property InProgressRunRecords As IList(Of InProgressRunRecord)
    Get
      Return _inProgRunRecords
    End Get
  End Property


  ''' <summary>
  ''' Gets a list of run records for runs which have completed successfully.
  ''' </summary>
  Protected ReadOnly Property CompletedRunRecords As IList(Of CompletedRunRecord)
    Get
      Return _completeRunRecords
    End Get
  End Property


  ''' <summary>
  ''' Produces a new instance of an iprogress in progress run record which may be used to display the progress of the given run to the user.
  ''' </summary>
  ''' <param name="viewMgr">The result view manager managing the solver run infos whose simulation run is to be represented by the new instance.</param>
  Protected Overridable Function CreateInProgressRunRecord(viewMgr As ResultViewManager) As InProgressRunRecord
    ' This base version always throws. Any subclass that does not override it fails the first
    ' time a run starts.
    Throw New ApplicationError("The current form of type """ & Me.GetType().Name & """ did not re-implement the CreateInProgressRunRecord method which is a requirement of the frmTMOBase base class.")
  End Function


  ''' <summary>
  ''' Produces a new instance of a completed run record which may be used to display the results of a completed run.
  ''' </summary>
  ''' <param name="viewMgr">The result view manager containing the results of the run to be displayed in the created record.</param>
  Protected Overridable Function CreateCompletedRunRecord(viewMgr As ResultViewManager) As CompletedRunRecord
    ' This base version always throws. Any subclass that does not override it fails the first
    ' time a run finishes or an empty or finished manager is added.
    Throw New ApplicationError("The current form of type """ & Me.GetType().Name & """ did not re-implement the CreateCompletedRunRecord method which is a requirement of the frmTMOBase base class.")
  End Function


  ''' <summary>
  ''' Manages a new run info being added to the App. It adds a new view manager to the App if no view manager referencing the run info exists.
  ''' </summary>
  Protected Overridable Sub OnRunInfoAdded(ori As SolverRunInfo)
    ' A new manager is created only when no existing manager holds this run info, so repeated
    ' notifications for the same run info add no extra managers.
    Dim curViewMgr As ResultViewManager = FindViewManager(ori)
    If curViewMgr Is Nothing Then
      curViewMgr = New ResultViewManager()
      curViewMgr.SolverRunInfos.Add(ori)
      myApp.ResultViewManagers.Add(curViewMgr)
    End If
  End Sub


  ''' <summary>
  ''' Handles when a view manager is added to the App.
  ''' </summary>
  Protected Overridable Sub OnResultViewerAdded(rvm As ResultViewManager)
    ' Only a manager with exactly one run info whose solver has started counts as active. A
    ' started manager with two or more run infos goes to neither branch unless its first solver
    ' is finished.
    Dim isActive As Boolean = rvm.SolverRunInfos.Count = 1 AndAlso rvm.SolverRunInfos(0).Solver.IsStarted
    Dim isFinished As Boolean = rvm.SolverRunInfos.Count > 0 AndAlso rvm.SolverRunInfos(0).Solver.IsFinished
    If isActive AndAlso FindInProgressRunRecord(rvm) Is Nothing Then
      'Add a new run record form for the new view manager
      Dim newRecord As InProgressRunRecord = Me.CreateInProgressRunRecord(rvm)
      ' The record is added to the list before its rows go into the grid, so row lookups by list
      ' can find it once the grid is updated.
      _inProgRunRecords.Add(newRecord)
      newRecord.InsertFormProxies(gridProgressView, -1)
      Me.NeedsRecordsCheck = True
      Me.ManageProgressMonitorButton()
    ElseIf rvm.SolverRunInfos.Count = 0 OrElse (isFinished AndAlso FindCompletedRunRecord(rvm) Is Nothing) Then
      'Add a new run record form for the new view manager
      Dim newRecord As CompletedRunRecord = Me.CreateCompletedRunRecord(rvm)
      _completeRunRecords.Add(newRecord)
      newRecord.InsertFormProxies(gridResultView, -1)
      ' Cancellation listeners are attached only to managers shown as completed. In-progress
      ' records never get them.
      AddCompleteViewMgrListeners(rvm)
      NeedsRecordsCheck = True
      ManageResultViewerButton()
    End If
  End Sub


  ''' <summary>
  ''' Adds the running solver listeners.
  ''' </summary>
  ''' <param name="solver">The solver.</param>
  Protected Sub AddRunningSolverListeners(solver As SolverInterface)
    ' Every Add here must be matched by RemoveRunningSolverListeners. Adding twice for the same
    ' solver subscribes twice, so each handler would run twice per event.
    If solver IsNot Nothing Then
      AddHandler solver.AfterSetup, AddressOf runningSolver_AfterSetupInvoke
      AddHandler solver.AfterStepped, AddressOf runningSolver_AfterSteppedInvoke
      AddHandler solver.AfterTakenDown, AddressOf runningSolver_AfterTakenDownInvoke
      AddHandler solver.BeforeSetup, AddressOf runningSolver_BeforeSetupInvoke
      AddHandler solver.BeforeStepped, AddressOf runningSolver_BeforeSteppedInvoke
      AddHandler solver.BeforeTakenDown, AddressOf runningSolver_BeforeTakenDownInvoke
      AddHandler solver.Finished, AddressOf runningSolver_FinishedInvoke
      AddHandler solver.FinishedStepping, AddressOf runningSolver_FinishedSteppingInvoke
      AddHandler solver.Paused, AddressOf runningSolver_PausedInvoke
      AddHandler solver.Started, AddressOf runningSolver_StartedInvoke
      AddHandler solver.StartedStepping, AddressOf runningSolver_StartedSteppingInvoke
      AddHandler solver.Unpaused, AddressOf runningSolver_UnpausedInvoke
    End If
  End Sub


  ''' <summary>
  ''' Removes the running solver listeners.
  ''' </summary>
  ''' <param name="solver">The solver.</param>
  Protected Sub RemoveRunningSolverListeners(solver As SolverInterface)
    If solver IsNot Nothing Then
      ' Removal matches by target and method, so these AddressOf delegates detach the ones added
      ' above even though they are new instances.
      RemoveHandler solver.AfterSetup, AddressOf runningSolver_AfterSetupInvoke
      RemoveHandler solver.AfterStepped, AddressOf runningSolver_AfterSteppedInvoke
      RemoveHandler solver.AfterTakenDown, AddressOf runningSolver_AfterTakenDownInvoke
      RemoveHandler solver.BeforeSetup, AddressOf runningSolver_BeforeSetupInvoke
      RemoveHandler solver.BeforeStepped, AddressOf runningSolver_BeforeSteppedInvoke
      RemoveHandler solver.BeforeTakenDown, AddressOf runningSolver_BeforeTakenDownInvoke
      RemoveHandler solver.Finished, AddressOf runningSolver_FinishedInvoke
      RemoveHandler solver.FinishedStepping, AddressOf runningSolver_FinishedSteppingInvoke
      RemoveHandler solver.Paused, AddressOf runningSolver_PausedInvoke
      RemoveHandler solver.Started, AddressOf runningSolver_StartedInvoke
      RemoveHandler solver.StartedStepping, AddressOf runningSolver_StartedSteppingInvoke
      RemoveHandler solver.Unpaused, AddressOf runningSolver_UnpausedInvoke
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver after setup invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_AfterSetupInvoke(sender As SolverInterface, args As EventArgs)
    ' Solver events can be raised off the UI thread, so Invoke runs the handler on the form's
    ' thread and blocks the raising thread until it returns. Invoking on a disposed form throws
    ' ObjectDisposedException, so events that arrive after disposal are dropped. The same
    ' pattern applies to every Invoke wrapper below.
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverAfterSetup(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver after stepped invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_AfterSteppedInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverAfterStepped(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver after taken down invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_AfterTakenDownInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverAfterTakenDown(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver before setup invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_BeforeSetupInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverBeforeSetup(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver before stepped invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_BeforeSteppedInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverBeforeStepped(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver before taken down invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_BeforeTakenDownInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverBeforeTakenDown(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver finished invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_FinishedInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverFinished(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver finished stepping invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_FinishedSteppingInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverFinishedStepping(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver paused invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_PausedInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverPaused(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver started invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_StartedInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverStarted(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver started stepping invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_StartedSteppingInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverStartedStepping(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Runnings the solver unpaused invoke.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="args">The arguments.</param>
  Private Sub runningSolver_UnpausedInvoke(sender As SolverInterface, args As EventArgs)
    If Not IsDisposed Then
      Invoke(Sub(s As SolverInterface) OnSolverUnpaused(s), sender)
    End If
  End Sub


  ''' <summary>
  ''' Handles when the undo stack is changed.
  ''' </summary>
  Protected Overrides Sub OnUndoStackChanged(e As EventArgs)
    MyBase.OnUndoStackChanged(e)
    Me.NeedsChecks(True, True, True, True, True) = True
    NeedsSpaceSizeLabelUpdate = True
  End Sub


  ''' <summary>
  ''' Handles when the application is idle.
  ''' </summary>
  Protected Overrides Sub OnApplicationIdle(e As EventArgs)
    ' Both flags are read before the base handler runs, so the work below acts on the flags as
    ' they stood on entry, whatever the base call does to them.
    Dim needsSave As Boolean = NeedsSaveCheck
    Dim needsError As Boolean = NeedsErrorCheck
    MyBase.OnApplicationIdle(e)
    If needsSave Then
      ManageSaveItems()
    End If
    If needsError Then
      ManageEditSolverButtonImage()
    End If
    ' The flag is cleared only after the update, so a record change during the update is not
    ' lost until the next idle pass.
    If NeedsRecordsCheck Then
      Me.UpdateRunRecordRowErrors()
      Me.NeedsRecordsCheck = False
    End If
    If NeedsSpaceSizeLabelUpdate Then
      ManageSpaceSizeLabel()
      NeedsSpaceSizeLabelUpdate = False
    End If
    ' The private field is read here, not the NeedsTaskCheck property.
    If _needTaskCheck Then
      ManageTaskLog()
      _needTaskCheck = False
    End If
  End Sub


  ''' <summary>
  ''' Handles when a file is opened.
  ''' </summary>
  Protected Overrides Sub OnFileOpen(e As EventArgs)
    Me.OpenFile(whatKind:="OPEN INPUT")
  End Sub

  ''' <summary>
  ''' Handles when a file is closed.
  ''' </summary>
  Protected Overrides Sub OnFileClose(e As EventArgs)
    Me.CloseFile()
  End Sub

  ''' <summary>
  ''' Handles File > New: as a close, it asks about unsaved changes and then leaves the empty
  ''' system of systems and no solver, as at the start.
  ''' </summary>
  Protected Overrides Sub OnFileNew(e As EventArgs)
    Me.CloseFile()
  End Sub


  ''' <summary>
  ''' Handles when the window is closed.
  ''' </summary>
  Protected Overrides Sub OnClosed(e As EventArgs)
    MyBase.OnClosed(e)
    ' The flag is set after the base call, so Closed event handlers raised there still see it as
    ' False.
    _isClosed = True
  End Sub

  ''' <summary>
  ''' Handles when form is closed.
  ''' </summary>
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' Setting a WithEvents field to Nothing detaches the handlers this form declared on the old
    ' object.
    myApp = Nothing
    mySOS = Nothing
    myEvalWatcher = Nothing
    ' The registry is reached through the type, so it outlives this form. Without these removals
    ' it would keep a reference to the closed form and keep calling into it.
    RemoveHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
    RemoveHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged
  End Sub


  ''' <summary>
  ''' Loads the input grid edit logic for the given form.
  ''' </summary>
  Protected Overridable Sub LoadInputGridItems()
    ' This base version always throws, so every concrete subclass must override it.
    Throw New ApplicationError("The form type " & Me.GetType().Name & " has not overridden the LoadInputGridItems subroutine as is required by the frmTMOBase base class.")
  End Sub


  ''' <summary>
  ''' Manages the listing of system of system and solver in this form.
  ''' </summary>
  Protected Overridable Sub OnAppChangedSOS(args As ModifiedValueEventArgs(Of SystemOfSystems))
    ' Redos and undos are both cleared before any flags are set, so no step from the previous
    ' system remains.
    Me.UndoStack.ClearRedos()
    Me.UndoStack.ClearUndos()
    Me.NeedsChecks(False, True, True, True, False) = True
    ' Assigning the WithEvents field moves this form's mySOS handlers from the old system to the
    ' new one. It must follow the undo clearing above so no undo step outlives the system it was
    ' made for.
    mySOS = myApp.SystemOfSystems
  End Sub


  ''' <summary>
  ''' Manages buttons when the application's active solver changes.
  ''' </summary>
  Protected Overridable Sub OnAppChangedSolver(args As ModifiedValueWithUndoEventArgs(Of SolverInterface))
    ManageAllButtons()
    NeedsSpaceSizeLabelUpdate = True
  End Sub


  ''' <summary>
  ''' Finds the run record which spans the given grid row.
  ''' </summary>
  ''' <param name="forGridRow">The grid row for which to find a record. If the grid row is spanned by multiple records the first such record in the grid is returned.</param>
  ''' <returns>The first record encountered which has either its first or second record form on the given grid row or spans the given grid row. The subsequent record form can be on the same row or a subsequent row. When no such record exists, nothing is returned.</returns>
  Protected Function FindInProgressRunRecord(forGridRow As Integer) As InProgressRunRecord
    For Each irrRecord As InProgressRunRecord In _inProgRunRecords
      Dim gridRowSpan As Pair(Of Row, Integer) = irrRecord.RowRange
      Dim startRowInd As Integer = gridRowSpan.First.Index
      ' The end row is inclusive. For a record starting at row 4 with a span value of 2, rows 4,
      ' 5 and 6 match. Where ranges overlap, the first record in list order wins.
      Dim endRowInd As Integer = startRowInd + gridRowSpan.Second
      If forGridRow >= startRowInd AndAlso forGridRow <= endRowInd Then
        Return irrRecord
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Finds the run record whose run info references the given solver.
  ''' </summary>
  ''' <param name="forSolver">The solver referenced by the desired run record.</param>
  ''' <returns>The first run record which references the given solver. When no such record exists, nothing is returned.</returns>
  Protected Function FindInProgressRunRecord(forSolver As SolverInterface) As InProgressRunRecord
    If forSolver Is Nothing Then Return Nothing
    For Each rrfRecord As InProgressRunRecord In _inProgRunRecords
      For Each ori As SolverRunInfo In rrfRecord.SolverRunInfos
        ' Solvers are matched by reference, so an equal but distinct solver object is not found.
        If ori.Solver Is forSolver Then Return rrfRecord
      Next
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Finds the run record whose run info is the run info given.
  ''' </summary>
  ''' <param name="forSRI">The solver run info referenced by the desired run record.</param>
  ''' <returns>The first run record which references the given solver run info. When no such record exists, nothing is returned.</returns>
  Protected Function FindInProgressRunRecord(forSRI As SolverRunInfo) As InProgressRunRecord
    If forSRI Is Nothing Then Return Nothing
    For Each rrfRecord As InProgressRunRecord In _inProgRunRecords
      ' This searches the view manager's run infos, while the solver overload searches the
      ' record's own run infos.
      If rrfRecord.ViewManager.SolverRunInfos.Contains(forSRI) Then Return rrfRecord
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Finds the run record whose run referenced by the given result view manager.
  ''' </summary>
  ''' <param name="forRVM">The result view manager referenced by the desired run record.</param>
  ''' <returns>The first run record which references the given result view manager. When no such record exists, nothing is returned.</returns>
  Protected Function FindInProgressRunRecord(forRVM As ResultViewManager) As InProgressRunRecord
    If forRVM Is Nothing Then Return Nothing
    For Each rrfRecord As InProgressRunRecord In _inProgRunRecords
      ' Managers are matched by GUID rather than by reference, so a different instance with the
      ' same GUID is found.
      If rrfRecord.ViewManager.GUIDEquals(forRVM) Then Return rrfRecord
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Finds the run record which spans the given grid row.
  ''' </summary>
  ''' <param name="forGridRow">The grid row for which to find a record. If the grid row is spanned by multiple records the first such record in the grid is returned.</param>
  ''' <returns>The first record encountered which has either its first or second record form on the given grid row or spans the given grid row. The subsequent record form can be on the same row or a subsequent row. When no such record exists, nothing is returned.</returns>
  Protected Function FindCompletedRunRecord(forGridRow As Integer) As CompletedRunRecord
    ' The same inclusive range applies as for in-progress records. For a start row of 10 and a
    ' span value of 0, only row 10 matches.
    For Each rrfRecord As CompletedRunRecord In _completeRunRecords
      Dim gridRowSpan As Pair(Of Row, Integer) = rrfRecord.RowRange
      Dim startRowInd As Integer = gridRowSpan.First.Index
      Dim endRowInd As Integer = startRowInd + gridRowSpan.Second
      If forGridRow >= startRowInd AndAlso forGridRow <= endRowInd Then
        Return rrfRecord
      End If
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Finds the run record whose run info references the given solver.
  ''' </summary>
  ''' <param name="forSolver">The solver referenced by the desired run record.</param>
  ''' <returns>The first run record which references the given solver. When no such record exists, nothing is returned.</returns>
  Protected Function FindCompletedRunRecord(forSolver As SolverInterface) As CompletedRunRecord
    If forSolver Is Nothing Then Return Nothing
    For Each rrfRecord As CompletedRunRecord In _completeRunRecords
      For Each ori As SolverRunInfo In rrfRecord.SolverRunInfos
        If ori.Solver Is forSolver Then Return rrfRecord
      Next
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Finds the run record whose run info is the run info given.
  ''' </summary>
  ''' <param name="forSRI">The solver run info referenced by the desired run record.</param>
  ''' <returns>The first run record which references the given solver run info. When no such record exists, nothing is returned.</returns>
  Protected Function FindCompletedRunRecord(forSRI As SolverRunInfo) As CompletedRunRecord
    If forSRI Is Nothing Then Return Nothing
    For Each rrfRecord As CompletedRunRecord In _completeRunRecords
      If rrfRecord.ViewManager.SolverRunInfos.Contains(forSRI) Then Return rrfRecord
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Finds the run record whose run referenced by the given result view manager.
  ''' </summary>
  ''' <param name="forRVM">The result view manager referenced by the desired run record.</param>
  ''' <returns>The first run record which references the given result view manager. When no such record exists, nothing is returned.</returns>
  Protected Function FindCompletedRunRecord(forRVM As ResultViewManager) As CompletedRunRecord
    If forRVM Is Nothing Then Return Nothing
    For Each rrfRecord As CompletedRunRecord In _completeRunRecords
      If rrfRecord.ViewManager.GUIDEquals(forRVM) Then Return rrfRecord
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Finds the view manager of the solver associated with the given run info.
  ''' </summary>
  ''' <param name="forSRI">The solver run info for which to find a manager.</param>
  ''' <returns>The first result view manager encountered which manages the given run info (not nothing). When no such view manager exists, nothing is returned.</returns>
  Protected Function FindViewManager(forSRI As SolverRunInfo) As ResultViewManager
    If forSRI Is Nothing Then Return Nothing
    For Each rvm As ResultViewManager In myApp.ResultViewManagers
      If rvm.SolverRunInfos.Contains(forSRI) Then Return rvm
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Finds the view manager of the given solver.
  ''' </summary>
  ''' <param name="forSolver">The solver for which to find a manager.</param>
  ''' <returns>The first result view manager encountered which manages the given solver (not nothing). When no such view manager exists, nothing is returned.</returns>
  Protected Function FindViewManager(forSolver As SolverInterface) As ResultViewManager
    ' A solver that is not in the application's run infos yields Nothing here, because the run
    ' info overload returns Nothing for a Nothing argument.
    Return FindViewManager(FindRunInfo(forSolver))
  End Function


  ''' <summary>
  ''' Finds the run info containing the given solver.
  ''' </summary>
  ''' <param name="ofSolver">The solver for which to find a run info.</param>
  ''' <returns>The first run info encountered which manages the given solver (not nothing). When no such run info exists, nothing is returned.</returns>
  Protected Function FindRunInfo(ofSolver As SolverInterface) As SolverRunInfo
    If ofSolver Is Nothing Then Return Nothing
    For Each sri As SolverRunInfo In myApp.SolverRunInfos
      If sri.Solver Is ofSolver Then Return sri
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Handles when the about window is needed.
  ''' </summary>
  Protected Overrides Sub OnHelpAbout(ByVal e As EventArgs)
    MyBase.OnHelpAbout(e)
    ' A form shown with ShowDialog is not disposed when it closes, so Using releases it.
    Using frmAbout As New frmSplashScreen()
      frmAbout.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      frmAbout.ControlBox = True
      frmAbout.ShowDialog()
    End Using
  End Sub


  ''' <summary>
  ''' Handles when the tools options are selected.
  ''' </summary>
  Protected Overrides Sub OnToolsOptions(e As EventArgs)
    MyBase.OnToolsOptions(e)
    ' A form shown with ShowDialog is not disposed when it closes, so Using releases it.
    Using frmEditSettings As New frmEditSettings
      frmEditSettings.ShowDialog()
    End Using
  End Sub


  ''' <summary>
  ''' Handles when the help index is requested.
  ''' </summary>
  Protected Overrides Sub OnHelpIndex(ByVal e As EventArgs)
    MyBase.OnHelpIndex(e)
    Help.ShowHelp(Me, GetHelpFilePath(), HelpNavigator.Index)
  End Sub


  ''' <summary>
  ''' Handles when help contents are requested.
  ''' </summary>
  Protected Overrides Sub OnHelpContents(ByVal e As EventArgs)
    MyBase.OnHelpContents(e)
    Help.ShowHelp(Me, GetHelpFilePath(), HelpNavigator.TableOfContents)
  End Sub


  ''' <summary>
  ''' Handles when help search is requested.
  ''' </summary>
  Protected Overrides Sub OnHelpSearch(e As EventArgs)
    MyBase.OnHelpSearch(e)
    Help.ShowHelp(Me, GetHelpFilePath(), HelpNavigator.Find, String.Empty)
  End Sub


  ''' <summary>
  ''' Handles when ocne of the grid views is double clicked.
  ''' </summary>
  ''' <param name="entry"></param>
  Protected Overrides Sub OnLogEntryDoubleClicked(entry As LogEntry)
    MyBase.OnLogEntryDoubleClicked(entry)

    ShowEntryDetails(entry)
  End Sub


  ''' <summary>
  ''' Adds the view manager listers.
  ''' </summary>
  ''' <param name="viewMgr">The view mgr.</param>
  Private Sub AddCompleteViewMgrListeners(viewMgr As ResultViewManager)
    ' Both cancellations are reported the same way, through DisplayCancellationReasons.
    AddHandler viewMgr.AddSolverRunInfoCanceled, AddressOf viewMgr_AddSolverRunInfoCanceled
    AddHandler viewMgr.RemoveSolverRunInfoCanceled, AddressOf viewMgr_RemoveSolverRunInfoCanceled
  End Sub


  ''' <summary>
  ''' Removes the view manager listers.
  ''' </summary>
  ''' <param name="viewMgr">The view mgr.</param>
  Private Sub RemoveCompleteViewMgrListeners(viewMgr As ResultViewManager)
    RemoveHandler viewMgr.AddSolverRunInfoCanceled, AddressOf viewMgr_AddSolverRunInfoCanceled
    RemoveHandler viewMgr.RemoveSolverRunInfoCanceled, AddressOf viewMgr_RemoveSolverRunInfoCanceled
  End Sub

  Private Sub viewMgr_RemoveSolverRunInfoCanceled(sender As ResultViewManager, args As ModifyListCanceledEventArgs(Of SolverRunInfo))
    DisplayCancellationReasons(args, True)
  End Sub

  Private Sub viewMgr_AddSolverRunInfoCanceled(sender As ResultViewManager, args As ModifyListCanceledEventArgs(Of SolverRunInfo))
    DisplayCancellationReasons(args, True)
  End Sub


  ''' <summary>
  ''' Handles when the given solver is setup.
  ''' </summary>
  ''' <param name="solver">The solver which was set up.</param>
  Private Sub OnSolverAfterSetup(solver As SolverInterface)
    ClearProgressIndicators()
    timerRunTime.Stop()
  End Sub


  ''' <summary>
  ''' Handles when the given solver completes a single step.
  ''' </summary>
  ''' <param name="solver">The solver which completed a step.</param>
  Private Sub OnSolverAfterStepped(solver As SolverInterface)
  End Sub


  ''' <summary>
  ''' Handles when the given solver is taken down.
  ''' </summary>
  ''' <param name="solver">The solver which was taken down.</param>
  Private Sub OnSolverAfterTakenDown(solver As SolverInterface)
    ' The timer stops before the final elapsed time update, so no later tick overwrites the
    ' final value.
    timerRunTime.Stop()
    UpdateElapsedTime()
    UpdateEvaluations()
    ' The bar leaves marquee mode so it no longer animates once the run is down.
    sspbProgress.Style = ProgressBarStyle.Continuous
    sslStatusDat.Text = String.Empty

    ' This recomputes every button, including pause and stop, which were disabled while
    ' finalizing.
    ManageAllButtons()
  End Sub


  ''' <summary>
  ''' Handles when the given solver is to be set up.
  ''' </summary>
  ''' <param name="solver">The solver which is to be set up.</param>
  Private Sub OnSolverBeforeSetup(solver As SolverInterface)
    sspbProgress.Style = ProgressBarStyle.Marquee
    sslStatusDat.Text = "Initializing"
    ' The start time is recorded before the timer starts, so the first tick measures from this
    ' run.
    _lastStartTime = DateTime.Now
    timerRunTime.Start()

    ManageAllButtons()
  End Sub


  ''' <summary>
  ''' Handles when the given solver is about to run a step.
  ''' </summary>
  ''' <param name="solver">The solver which is about to run a step.</param>
  Private Sub OnSolverBeforeStepped(solver As SolverInterface)

  End Sub


  ''' <summary>
  ''' Handles when the given solver is about to be taken down.
  ''' </summary>
  ''' <param name="solver">The solver which is about to be taken down.</param>
  Private Sub OnSolverBeforeTakenDown(solver As SolverInterface)
    sspbProgress.Style = ProgressBarStyle.Marquee
    sslStatusDat.Text = "Finalizing"
    ' Pause and stop stay disabled until the teardown completes and the buttons are recomputed.
    tsbPause.Enabled = False
    tsbStop.Enabled = False
  End Sub


  ''' <summary>
  ''' Handles when the given solver is finished.
  ''' </summary>
  ''' <param name="solver">The finished solver.</param>
  Private Sub OnSolverFinished(solver As SolverInterface)
    ' A solver with no in-progress record still switches the view to results and refreshes the
    ' buttons.
    Dim complete As InProgressRunRecord = FindInProgressRunRecord(solver)
    If complete IsNot Nothing Then
      ' The record's grid rows are removed before it leaves the list. The same view manager is
      ' then reused for the completed record, so no result data is rebuilt.
      complete.Remove()
      _inProgRunRecords.Remove(complete)
      Dim viewMgr As ResultViewManager = complete.ViewManager
      Dim newRecord As CompletedRunRecord = CreateCompletedRunRecord(viewMgr)
      _completeRunRecords.Add(newRecord)
      newRecord.InsertFormProxies(gridResultView, -1)
      AddCompleteViewMgrListeners(viewMgr)
    End If
    nbMain.SelectedButton = nbpResults.Button
    cdtBottom.AutoHiding = True

    ManageResultViewerButton()
    ManageProgressMonitorButton()
    ManageSimButtons()
  End Sub


  ''' <summary>
  ''' Handles when the given solver finishes a step.
  ''' </summary>
  ''' <param name="solver">The solver.</param>
  Private Sub OnSolverFinishedStepping(solver As SolverInterface)

  End Sub


  ''' <summary>
  ''' Handles when the given solver is paused.
  ''' </summary>
  ''' <param name="solver">The solver which was paused.</param>
  Private Sub OnSolverPaused(solver As SolverInterface)
    sspbProgress.Style = ProgressBarStyle.Marquee
    ' The status text and marquee stay in place until another solver event changes them.
    sslStatusDat.Text = "Pausing"
    ManageSimButtons()
  End Sub

End Class
