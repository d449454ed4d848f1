Option Explicit On
Option Infer Off
Option Strict On

Imports MDT.PRM
Imports MDT.PRM.GUI

Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Progress
Imports Common.Serialization
Imports Common.Values.ValueUtils
Imports Common.Util
Imports Common.GUI
Imports Common.GUI.Util

Imports Driver


Partial Public Class frmMDT
    Inherits frmNavBaseWithTasks


#Region "Member Declarations"

#Region "Messages"

#End Region



#End Region

#Region "Event Handlers"

#Region "File Menu"


    ''' <summary>
    ''' BackgroundWorker for conducting the Open, Save, Import and Export operations.
    ''' </summary>
    Private Sub bgwFileOperation_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwFileOperation.DoWork

        ' e.Argument must be a FileOperationData, or CType throws. An operation with no Case below
        ' does nothing.
        Dim data As FileOperationData = CType(e.Argument, FileOperationData)

        Select Case data.Operation

            Case FileOperation.Save
                ExecuteSave(data, e)

            Case FileOperation.Load
                ExecuteLoad(data, e)

            Case FileOperation.Import
                ExecuteImport(data, e)

            Case FileOperation.Export
                ExecuteExport(data, e)

            Case FileOperation.Backup
                ExecuteBackup(data, e)

        End Select

    End Sub


    ''' <summary>
    ''' Handles the RunWorkerCompleted event of the bgwFileOperation control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.ComponentModel.RunWorkerCompletedEventArgs" /> instance containing the event data.</param>
    Private Sub bgwFileOperation_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwFileOperation.RunWorkerCompleted

        ' protect against errant calls on disposed forms.
        If Not Me.IsDisposed Then

            ' unpack the results.
            Dim results As Pair(Of FileOperationData, Log) = CType(e.Result, Pair(Of FileOperationData, Log))

            ClearProgressIndicators()

            ' Export and BackupSave have no completion step of their own. They only get the common
            ' re-enabling below.
            If results.First.Operation = FileOperation.Load Then
                OnFileLoaded(results.First, results.Second)
            ElseIf results.First.Operation = FileOperation.Save Then
                OnFileSaved(results.First, results.Second)
            ElseIf results.First.Operation = FileOperation.Import Then
                OnFileImported(results.First, results.Second)
            End If

            ' again, protect against errant calls on disposed forms.
            If Not Me.IsDisposed Then
                Me.tsMain.Enabled = True
                Me.msMain.Enabled = True
                Me.tsSolver.Enabled = True
                Me.nbMain.Enabled = True
                Me.gridProgressView.Enabled = True
                Me.GeneralStatusText = String.Empty

                ' no matter what the results, the save should be rechecked.
                Me.NeedsSaveCheck = True

                ' An emptied deferred list is dropped, so this completion and later ones start no
                ' further loads.
                If _deferredFileLoads IsNot Nothing AndAlso
                   _deferredFileLoads.Count = 0 Then
                    _deferredFileLoads = Nothing
                End If

                ' The list is used as a stack: the last entry loads first. That load's own
                ' completion comes back here and pops the next one, so files load one at a time in
                ' reverse list order.
                If _deferredFileLoads IsNot Nothing Then
                    Dim file As String = _deferredFileLoads.Last()
                    _deferredFileLoads.RemoveAt(_deferredFileLoads.Count - 1)
                    LoadFile(file)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the current text on the general info text label.
    ''' </summary>
    Protected Property GeneralStatusText() As String
        Get
            ' Invoke runs the accessor on the UI thread, so this property can be used from the
            ' file worker. The caller blocks until it finishes.
            Return CStr(Me.Invoke(Function() GetGeneralStatusLabelText()))
        End Get
        Set(ByVal value As String)
            Me.Invoke(Sub() SetGeneralStatusLabelText(value))
        End Set
    End Property


    ''' <summary>
    ''' Clears away the progress indicators to back to the defaults for non-
    ''' progress display.
    ''' </summary>
    Protected Sub ClearProgressIndicators()
        ' protect against errant calls on disposed forms.
        If Not Me.IsDisposed Then
            Me.sspbProgress.Style = ProgressBarStyle.Blocks
            Me.sspbProgress.Value = 0
            Me.sslStatusDat.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Handles offering the user a file editor for macros.
    ''' </summary>
    Protected Overrides Sub OnToolsOptions(ByVal e As EventArgs)
        MyBase.OnToolsOptions(e)

        Using editor As New frmEditSettings()
            ' Abort from the settings editor closes all child windows and restarts the
            ' application.
            If editor.ShowDialog() = System.Windows.Forms.DialogResult.Abort Then
                Me.CloseAllChildWindows(True)
                System.Windows.Forms.Application.Restart()
            End If
        End Using
    End Sub

#End Region

#Region "Project Export Event Handlers"

    ''' <summary>
    ''' Handles the event that the binary file from a project package was
    ''' extracted to the disk.
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="args">The arguments for this event.</param>
    Private Sub projExp_BinaryFileExtracted(ByVal sender As MDTProjectImporterExporter, ByVal args As SingleValueEventArgs(Of String))

        ' we will just change the file name meber.
        _currFile = args.Value
        ' The extracted file is treated as a binary project file, so later saves use the ".mbf"
        ' format. Only the title update is marshaled to the UI thread.
        Dim loadFmt As Object = "OPEN INPUT"
        _currFmt = SerializerUtils.FindFileFormat(loadFmt, ".mbf", True)
        Me.BeginInvoke(Sub() ManageFormTitle())
    End Sub

    ''' <summary>
    ''' Adds the given fiel to the MRU list.
    ''' </summary>
    ''' <param name="item">The file to add to the MRU list.</param>
    Private Sub AddMRUItem(ByVal item As String)
        MyBase.MRUList.MRUAddItem(item)
    End Sub

    ''' <summary>
    ''' Handles the event that the binary file from a project package was
    ''' read in by the parent project package.
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="args">The arguments for this event.</param>
    Private Sub projExp_BinaryFileRead(ByVal sender As MDTProjectImporterExporter, ByVal args As SingleValueEventArgs(Of String))
        ' BeginInvoke queues the MRU update on the UI thread without blocking the thread that
        ' raised the event.
        Me.BeginInvoke(Sub() AddMRUItem(args.Value))
    End Sub
#End Region

#Region "Project Serializer Event Handlers"

    ''' <summary>
    ''' Handles changes in progress that the serializer may issue.
    ''' </summary>
    ''' <paramName="sender">The source of the event.</paramName>
    ''' <paramName="e">The <see cref="Global.Common.Progress.ProgressChangedEventArgs"/> instance containing the event data.</paramName>
    Private Sub serializer_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs)
        ' Invoke holds the serializer until the status strip has been updated.
        Me.Invoke(Sub() OnSerializerProgressChanged(e))
    End Sub

    ''' <summary>
    ''' Handles changes in progress that the serializer may issue.
    ''' </summary>
    ''' <paramName="evt">The <see cref="Common.Progress.ProgressChangedEventArgs"/> instance containing the event data.</paramName>
    Private Sub OnSerializerProgressChanged(ByVal evt As ProgressChangedEventArgs)

        ' Progress reports without a user state are ignored, so the label never shows an empty
        ' message.
        If evt.UserState Is Nothing Then
            Return
        End If

        Me.sslStatusDat.Text = evt.UserState.ToString()
        Me.sspbProgress.Style = ProgressBarStyle.Blocks
        ' CInt rounds the progress, for example 42.6 becomes 43. The result must lie within the
        ' bar's Minimum and Maximum, or setting Value throws.
        Me.sspbProgress.Value = CInt(evt.CurrentProgress)
        ' Lets the status strip repaint while a long operation holds this thread. Other queued UI
        ' events can also run at this point.
        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region

#Region "Input Menu"

    Private Sub itemEditSpecs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsItemEditSpecs.Click, itemEditSpecs.Click
        OnEditSpecs(e)
    End Sub

#End Region

#Region "Run Menu"

    Private Sub tsbRun_Click(ByVal sender As Object,
                             ByVal e As EventArgs) Handles tsbRun.Click

        ' First we check to see if the solver Is Busy.  If it Is, then we do nothing except
        ' display a message.
        If bgwSolver.IsBusy Then

            MMSolverBusy.Show()

        Else

            ' next we make sure that that the file has been saved by virtue
            ' of checking to see if it's up to date.

            If Me.NeedsFileSave Then

                MMSaveBeforeRun.Show()

                ' The run goes ahead whether or not the user chose to save.
                If MMSaveBeforeRun.LastResponse = GraphicalMessageManager.OperationResult.YES Then Me.SaveFile("SAVE INPUT")

            End If

            ' finally, we do the solver checks to see if a solver run should proceed.

            Dim analysis As Driver.AnalysisTypeEnum = Me.AnalysisType

            ' Here we do a special check of making sure that the parameter study solver is
            ' properly initialized.  Should probably do this before these error checks below
            ' So that the parameter study solver can be included in the tests.
            If analysis = Driver.AnalysisTypeEnum.PARAMETER_STUDY Then
                ' A fresh parameter study solver is built for every study run. It takes the main
                ' solver's response groups and clones of its evaluator and fitness assessor rather
                ' than the same instances.
                Driver.INSTANCE.ParameterStudySolver =
                    New ParameterStudySolver(Driver.INSTANCE.Site, Driver.INSTANCE.ParameterStudyConfiguration)
                Driver.INSTANCE.ParameterStudySolver.CopyResponseGroups(Driver.INSTANCE.Solver)
                Driver.INSTANCE.ParameterStudySolver.Evaluator = DirectCast(Driver.INSTANCE.Solver.Evaluator.Clone(False), DRANONO.Evaluator)
                Driver.INSTANCE.ParameterStudySolver.FitnessAssessor = DirectCast(Driver.INSTANCE.Solver.FitnessAssessor.Clone(False), DRANONO.FitnessAssessor)
            End If

            ' NOTE:  At least for now, we ignore the analysis component of the given pair when
            ' deciding if the solver is runnable.
            Dim size As System.Numerics.BigInteger = Driver.INSTANCE.Site.ComputeSizeOfSearchSpace()

            ' The search space size is a BigInteger because it can exceed any fixed-width integer.
            ' Only whether it has more than one point is passed on.
            Dim errLog As Log = Driver.INSTANCE.VerifyUsability(analysis, (size > 1), Nothing)
            CompressErrorLog(errLog)

            ' a special settings-defined condition for the MMInputCheckFailed is to not
            ' show the prompt if the settings state that they will not be shown or will
            ' not be issued (which is fewer than either).
            MMInputCheckFailed.WillShow = My.Settings.ShowPreRunInputWarnings

            If ShowErrorReport(errLog, MMInputCheckFailed, String.Empty,
                               "The solver cannot be run in the current state.",
                               "The solver may not run in the current state.",
                               "The solver should run correctly in the current state.") Then

                ' next, we must recommend that  outstanding discards be stored in arenas
                ' so that their memory consumption goes down.
                RecommendStoreDiscards()

                ' also, if all inputs are verified as ok, then we close any child windows
                ' to give us access to a lot more memory for running. We take the risk
                ' that there may be uncommited edits, but the solver risks even more.
                ' create and run the worker.  The RunWorker gives funky
                ' single object arguments.  This will require the Sequence to be deconstructed 
                ' and passed back in a single object. To understand all of this,
                ' see the bgwSolver_DoWork method.
                Me.CloseAllChildWindows(True)
                ' The analysis type is boxed into the single worker argument and cast back in
                ' bgwSolver_DoWork.
                bgwSolver.RunWorkerAsync(analysis)
            End If

            My.Settings.ShowPreRunInputWarnings = MMInputCheckFailed.WillShow
        End If
    End Sub

    Private Sub bgwSolver_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwSolver.DoWork

        ' NOTE: This entire method contains a lot of weird logic in it.  The reason for this is that 
        '       the solver could be referenced elsewhere so we are pulling it as the first step.
        '       Don't modify it to use Driver.Current...it's made to work this way.
        Dim solver As DRANONO.SolverInterface = Nothing

        Dim result As Log = Nothing
        ' Upper bound 5, so six slots, one per ShowErrorReport argument.
        Dim parts(5) As Object

        ' The bgw argument contains the analysys type that this work was initiated for.
        Dim anType As Driver.AnalysisTypeEnum = DirectCast(e.Argument, Driver.AnalysisTypeEnum)

        Try
            ' Set on the worker thread and cleared in bgwSolver_RunWorkerCompleted.
            _currentRunInfo = Driver.INSTANCE.GetCurrentRunInfo(anType)

            solver = _currentRunInfo.Solver

            ' NOTE:  gets whatever the current solver is at the time of
            ' the menu click and performs all operations on it.  Even if the
            ' current solver is swapped out, the local solver reference stays.
            Dim sollenixSolver As DRANONO.SOLLENIXInterface = TryCast(solver, DRANONO.SOLLENIXInterface)
            Dim trackSeed As Boolean = False
            If sollenixSolver Is Nothing Then

                ' In this case, the seed is only needed on setup.  Differences
                ' would have to be induced by the evaluation function, and not the
                ' algorithm.
                Dim s As SingularSearchSpaceSolver =
                        TryCast(solver, SingularSearchSpaceSolver)
                ' Solvers that are not a SingularSearchSpaceSolver reset the native evaluator with
                ' seed 0.
                Dim seed As UInteger = If(s Is Nothing, 0UI, s.RandomSeed)
                myPRMEvaler.ResetNativePRM(_currentRunInfo.PRMSettings, seed)
            Else

                ' In this case, the algorithm in SOLLENIX may not get as much
                ' gain from runs, because it uses the random seed on the solver
                ' to reset the random number generator for each analysis.  Thus, 
                ' without differences being induced by the evaluation, it gets the same
                ' generation 0 and therefore the same evals order everytime. So,
                ' if it's already set or it's unchangeable, we can just set the native
                ' seed according to the value of the sollenix's seed now.
                If sollenixSolver.RandomSeed <> 0 Then
                    myPRMEvaler.ResetNativePRM(_currentRunInfo.PRMSettings, sollenixSolver.RandomSeed)
                Else
                    ' in this case, we add a handler to the solvers change seed event
                    ' and and handle it the same way, but this time we can't be sure
                    ' if that handler will ever be called before the first solve.
                    AddHandler sollenixSolver.ChangedRandomSeed, AddressOf solver_ChangedRandomSeed
                    trackSeed = True
                End If
            End If

            ' Add some event handlers to the solver.
            AddRunningSolverHandlers(solver)

            ' now let's manage the evaluator.
            ManageSolverEvaluator(solver)


            ' finally, create the run info and add it.
            _currentRunInfo.StringID = _currentRunInfo.StringID & " Started " & Date.Now.ToString()

            ' Registered before Setup, so a run that fails during setup still appears in
            ' SolverRunInfos.
            Driver.INSTANCE.SolverRunInfos.Add(_currentRunInfo)

            ' Built once, so every phase's report names the solver of this run.
            Dim errPrefix As String = "The following information was reported by solver """ &
                                      _currentRunInfo.Solver.StringID & """ While "

            ' next we execute setup.
            Try
                result = solver.Setup(Nothing)
                _currentRunInfo.Log.Merge(result)
            Catch ex As Exception
                Common.Logging.UtilFuncs.ValidateLog(result).AddEntry(LogCategories.Error, "An exception of type " &
                                                       ex.GetType().FullName & " reading """ &
                                                       Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) &
                                                       """ was caught while setting up the solver.", Nothing)
            End Try

            If trackSeed Then
                ' Detached right after Setup, so only seed changes made during setup reach the
                ' native evaluator.
                RemoveHandler sollenixSolver.ChangedRandomSeed, AddressOf solver_ChangedRandomSeed
            End If

            ' Take care of a few conditions that can occur as a result of this step
            ' being executed.
            If Not result.IsEmpty Then

                ' For Setup errors we care mostly about errors.
                parts(0) = result
                parts(1) = MMSolverErrors
                parts(2) = errPrefix & "setting up:  "
                parts(3) = "The solver cannot continue because of these errors."
                parts(4) = "The solver may not run properly in it's current state."
                parts(5) = "The solver should run correctly in it's current state."
                ' The six parts are passed in the order of ShowErrorReport's parameters: log,
                ' message manager, prefix, then the blocking, warning and clean texts. Invoke
                ' blocks this worker until the user answers. True means the run may go on.
                If DirectCast(Me.Invoke(New DisplayLog(AddressOf ShowErrorReport), parts), Boolean) Then
                    ' in this case, the run should continue.
                Else

                    ' in this case, the run should not continue.
                    Me.Invoke(Sub() OnSolverAfterTakenDown(solver))
                    ' Setup failed, so TakeDown is skipped. Returning still leaves through
                    ' RunWorkerCompleted, which detaches the solver handlers.
                    Return
                End If
            End If

            ' We hold onto this because it can change when stepping.
            Dim wasPausedWhenStartedSteppingInvoke As Boolean

            ' finally, we do the stepping cycle
            While Not solver.IsFinishedStepping

                Me.Invoke(Sub() Me.OnRun())
                Try
                    result = solver.Run(Nothing)
                    _currentRunInfo.Log.Merge(result)
                Catch ex As Exception
                    Common.Logging.UtilFuncs.ValidateLog(result).AddEntry(LogCategories.Error, "An exception of type " &
                                                           ex.GetType().FullName & " reading """ &
                                                           Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) &
                                                           """ was caught while running the solver.", Nothing)
                End Try
                ' Captured straight after the step, before any error dialog or pause notice, and
                ' used below to decide whether to wait. The pause state could otherwise change
                ' while those calls run.
                wasPausedWhenStartedSteppingInvoke = solver.IsPaused

                ' Take care of a few conditions that can occur as a result of this step
                ' being executed.
                If Not result.IsEmpty Then

                    ' For running errors we care mostly about errors.
                    parts(0) = result
                    parts(1) = MMSolverErrors
                    parts(2) = errPrefix & "running:"
                    parts(3) = "The solver cannot continue to run because of these errors."
                    parts(4) = "The solver may not continue to run properly in it's current state."
                    parts(5) = "The solver should continue to run correctly in it's current state."
                    If DirectCast(Me.Invoke(New DisplayLog(AddressOf ShowErrorReport), parts), Boolean) Then
                        ' in this case, the run should continue.
                    Else

                        ' in this case, the run should not continue.

                        Me.Invoke(Sub() AbortSolver(solver))

                        ' After an error we want to get out immediately.
                        ' not exit sub follows hereafter so no need for else.
                        Return
                    End If
                End If

                ' check to see if pause was effected.
                If solver.IsPaused Then
                    ' inform the GUI of the change.
                    Me.Invoke(Sub() OnPauseEffected())
                End If

                ' at this point we know that the solver did one of the following; 
                ' success, error, abort, or pause. If it aborted/errored, 
                ' we already returned so we know it either finished running (all is
                ' well) or it was paused.  If it finished, then the while condition fails
                If Not solver.IsFinishedStepping Then

                    ' if the solver paused, wait for the resume.
                    If wasPausedWhenStartedSteppingInvoke Then _resumeSolveCond.WaitOne()

                End If

            End While

            ' finally, we do the take down.
            Try
                result = solver.TakeDown(Nothing)
                _currentRunInfo.Log.Merge(result)
            Catch ex As Exception
                Common.Logging.UtilFuncs.ValidateLog(result).AddEntry(LogCategories.Error, "An exception of type " &
                                                       ex.GetType().FullName & " reading """ &
                                                       Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) &
                                                       """ was caught while taking down the solver.", Nothing)
            End Try

            ' Take care of a few conditions that can occur as a result of this step
            ' being executed.
            If Not result.IsEmpty Then

                ' For Setup errors we care mostly about errors.
                parts(0) = result
                parts(1) = MMSolverErrors
                parts(2) = errPrefix & "finalizing:"
                parts(3) = "The solver cannot continue because of these errors."
                parts(4) = "The solver may not continue to run properly in it's current state."
                parts(5) = "The solver should continue to run correctly in it's current state."

                ' NOTE:  we are a little more resilient to failure here
                ' because the data will not be damaaged.
                Me.Invoke(New DisplayLog(AddressOf ShowErrorReport), parts)

                ' Only reached when take-down reported entries. The report above is shown, but its
                ' answer does not stop this call. The run's finish already moved its record to the
                ' results, so it is finished here only if it is still in progress.
                If solver.IsFinishedStepping Then Me.Invoke(Sub() If FindInProgressRunRecord(solver) IsNot Nothing Then OnSolverFinished(solver))

            End If

        Catch ex As Exception

            ' There is no solver name here because the failure may have happened before the run
            ' info was read.
            parts(0) = MDT.UtilFuncs.MakeErrorLog("An exception of type " &
                                              ex.GetType().FullName & " reading """ &
                                              Common.Exceptions.UtilFuncs.
                                                  ExtractFullMessage(ex, True, False) & """ was caught while " &
                                              "running solver.  The run " &
                                              "has been aborted.")
            parts(1) = MMSolverErrors
            parts(2) = "Solver running:"
            parts(3) = "The solver cannot continue because of these errors."
            parts(4) = "The solver may not continue to run properly in it's current state."
            parts(5) = "The solver should continue to run correctly in it's current state."
            Me.Invoke(New DisplayLog(AddressOf ShowErrorReport), parts)

            ' cancel the run.
            Me.Invoke(Sub() OnSolverAfterTakenDown(solver))

        End Try

    End Sub

    Private Sub AbortSolver(ByVal solver As DRANONO.SolverInterface)
        If solver IsNot Nothing Then

            ' Order matters: abort first, then move the run record to the results list, then stop
            ' the timer and reset the status bar.
            solver.Abort()

            OnSolverFinished(solver)
            OnSolverAfterTakenDown(solver)
        End If
    End Sub

    Private Sub bgwSolver_RunWorkerCompleted(ByVal sender As Object,
                                             ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwSolver.RunWorkerCompleted
        ' Handlers are removed here on the UI thread rather than in DoWork, so they stay attached
        ' on every exit path, including the early Returns.
        If _currentRunInfo IsNot Nothing Then RemoveRunningSolverHandlers(_currentRunInfo.Solver)
        _currentRunInfo = Nothing
    End Sub

    Private Sub bgwSolver_ProgressChanged(ByVal sender As Object,
                                          ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwSolver.ProgressChanged
    End Sub


    ''' <summary>
    ''' Keep this list in step with RemoveRunningSolverHandlers. A handler left out there stays
    ''' attached to the solver after the run.
    ''' </summary>
    Protected Sub AddRunningSolverHandlers(ByVal solver As DRANONO.SolverInterface)
        If solver IsNot Nothing Then
            AddHandler solver.AfterSetup,
                AddressOf runningSolver_AfterSetupInvoke

            AddHandler solver.AfterStepped,
                AddressOf runningSolver_AfterSteppedInvoke

            AddHandler solver.AfterTakenDown,
                AddressOf runningSolver_AfterTakenDownInvoke

            AddHandler solver.BeforeSetup,
                AddressOf runningSolver_BeforeSetupInvoke

            AddHandler solver.BeforeStepped,
                AddressOf runningSolver_BeforeSteppedInvoke

            AddHandler solver.BeforeTakenDown,
                AddressOf runningSolver_BeforeTakenDownInvoke

            AddHandler solver.Finished,
                AddressOf runningSolver_FinishedInvoke

            AddHandler solver.FinishedStepping,
                AddressOf runningSolver_FinishedSteppingInvoke

            AddHandler solver.Paused,
                AddressOf runningSolver_PausedInvoke

            AddHandler solver.Started,
                AddressOf runningSolver_StartedInvoke

            AddHandler solver.StartedStepping,
                AddressOf runningSolver_StartedSteppingInvoke

            AddHandler solver.Unpaused,
                AddressOf runningSolver_UnpausedInvoke
        End If
    End Sub

    Protected Sub RemoveRunningSolverHandlers(ByVal solver As DRANONO.SolverInterface)
        If solver IsNot Nothing Then
            RemoveHandler solver.AfterSetup,
                AddressOf runningSolver_AfterSetupInvoke

            RemoveHandler solver.AfterStepped,
                AddressOf runningSolver_AfterSteppedInvoke

            RemoveHandler solver.AfterTakenDown,
                AddressOf runningSolver_AfterTakenDownInvoke

            RemoveHandler solver.BeforeSetup,
                AddressOf runningSolver_BeforeSetupInvoke

            RemoveHandler solver.BeforeStepped,
                AddressOf runningSolver_BeforeSteppedInvoke

            RemoveHandler solver.BeforeTakenDown,
                AddressOf runningSolver_BeforeTakenDownInvoke

            RemoveHandler solver.Finished,
                AddressOf runningSolver_FinishedInvoke

            RemoveHandler solver.FinishedStepping,
                AddressOf runningSolver_FinishedSteppingInvoke

            RemoveHandler solver.Paused,
                AddressOf runningSolver_PausedInvoke

            RemoveHandler solver.Started,
                AddressOf runningSolver_StartedInvoke

            RemoveHandler solver.StartedStepping,
                AddressOf runningSolver_StartedSteppingInvoke

            RemoveHandler solver.Unpaused,
                AddressOf runningSolver_UnpausedInvoke
        End If
    End Sub

    Private Sub OnSolverAfterTakenDown(ByVal solver As DRANONO.SolverInterface)

        ' this gets invoked by code on the UI thread.
        ' stop the run timer.
        timerRunTime.Stop()

        ' update the elapsed time and evals to their final values
        ' and account for seconds that have gone by since the timer last went off.
        UpdateElapsedTime()
        UpdateEvaluations()

        ' do the final cleanup of the status/progress bar.
        sspbProgress.Style = ProgressBarStyle.Continuous
        sslStatusDat.Text = String.Empty
        ManageAllButtons()

    End Sub

    Private Sub OnSolverBeforeSetup(ByVal solver As DRANONO.SolverInterface)

        ' this gets invoked by code on the UI thread.
        ' start the run timer by first capturing the start time
        ' and then starting the timer.
        sspbProgress.Style = ProgressBarStyle.Marquee
        sslStatusDat.Text = "Initializing"

        ' Set before the timer starts, so the first tick measures from this run's start.
        _lastStartTime = DateTime.Now
        Me.timerRunTime.Start()
        ManageAllButtons()

    End Sub

    Private Sub OnSolverBeforeStepped(ByVal solver As DRANONO.SolverInterface)

    End Sub

    Private Sub OnSolverBeforeTakenDown(ByVal solver As DRANONO.SolverInterface)

        ' this gets invoked by code on the UI thread.
        sspbProgress.Style = ProgressBarStyle.Marquee
        sslStatusDat.Text = "Finalizing"
        tsbPause.Enabled = False
        tsbStop.Enabled = False

    End Sub

    Protected Overridable Sub OnPauseEffected()
        ' this gets invoked by code on the UI thread.
        sspbProgress.Style = ProgressBarStyle.Blocks
        sspbProgress.Value = 0
        sslStatusDat.Text = "Paused"
        ManageSimButtons()
    End Sub

    Protected Sub UpdateElapsedTime()

        ' Before any run the start time is MinValue and zero is shown. Started at 10:00:00 and
        ' read at 10:00:12.3456, this gives "12.346 seconds".
        Dim timeVal As TimeSpan = If(_lastStartTime = DateTime.MinValue,
                                     TimeSpan.Zero,
                                     (DateTime.Now - _lastStartTime))
        ' This reads CurrentSolver, not the solver captured by the running worker.
        Dim currSolver As DRANONO.SolverInterface = Me.CurrentSolver
        Dim currEval As DRANONO.Evaluator = currSolver.Evaluator
        Dim currIter As Integer = currSolver.CurrentStep

        sslElapsedDat.Text =
            timeVal.TotalSeconds.ToString("0.000") & " seconds, " & currIter.ToString() & " iterations"
    End Sub

    Protected Sub UpdateEvaluations()
        Dim currEval As DRANONO.Evaluator = Me.CurrentSolver.Evaluator
        ' "#,0" groups thousands using the current culture, for example 12345 is shown as
        ' "12,345".
        sslEvalsDat.Text =
            currEval.EvaluationsInProgress.ToString("#,0") & " in progress, " &
            currEval.EvaluationsComplete.ToString("#,0") & " complete"

    End Sub

    Protected Overridable Sub OnStopRequested()
        ' this gets invoked by code on the UI thread.
        sspbProgress.Style = ProgressBarStyle.Marquee
        sslStatusDat.Text = "Stopping"
        ManageSimButtons()
    End Sub

    Private Sub OnSolverFinished(ByVal solver As DRANONO.SolverInterface)
        ' We get here only on completion.
        Dim runRec As InProgressRunRecord = Me.FindInProgressRunRecord(solver)
        ' This runs on the UI thread through Invoke from the solver worker. Control.Invoke
        ' rethrows the exception on the worker, where the outer Catch reports it.
        If runRec Is Nothing Then Throw New ApplicationError("Unable to find an in " &
                                                             "progress solver run info " &
                                                             "on completion of a solver.")
        ' The run is removed from the progress grid and its list before its completed record is
        ' created and added to the results list.
        runRec.Remove()
        _inProgRunRecords.Remove(runRec)
        Dim vm As ResultViewManager = runRec.ViewManager

        Dim compRun As CompletedRunRecord = CreateCompletedRunRecord(vm)
        _completeRunRecords.Add(compRun)
        compRun.InsertFormProxies(gridResultView, -1)
        ' Lets the results view report why an add or remove of run info was cancelled.
        AddCompleteViewMgrHandlers(vm)

        nbMain.SelectedButton = nbpResults.Button
        ManageResultViewerButton()
        ManageProgressMonitorButton()
        ManageSimButtons()
    End Sub

    Private Sub AddCompleteViewMgrHandlers(ByVal viewMgr As ResultViewManager)
        AddHandler viewMgr.AddSolverRunInfoCanceled, AddressOf viewMgr_AddSolverRunInfoCanceled
        AddHandler viewMgr.RemoveSolverRunInfoCanceled, AddressOf viewMgr_RemoveSolverRunInfoCanceled
    End Sub

    Private Sub RemoveCompleteViewMgrHandlers(ByVal viewMgr As ResultViewManager)
        RemoveHandler viewMgr.AddSolverRunInfoCanceled, AddressOf viewMgr_AddSolverRunInfoCanceled
        RemoveHandler viewMgr.RemoveSolverRunInfoCanceled, AddressOf viewMgr_RemoveSolverRunInfoCanceled
    End Sub

    Private Sub viewMgr_RemoveSolverRunInfoCanceled(ByVal sender As DRANONO.ResultViewManager,
                                                    ByVal args As ModifyListCanceledEventArgs(Of DRANONO.SolverRunInfo))
        Me.DisplayCancellationReasons(args, True)
    End Sub

    Private Sub viewMgr_AddSolverRunInfoCanceled(ByVal sender As DRANONO.ResultViewManager,
                                                 ByVal args As ModifyListCanceledEventArgs(Of DRANONO.SolverRunInfo))
        Me.DisplayCancellationReasons(args, True)
    End Sub

    Private Sub OnSolverAfterSetup(ByVal solver As DRANONO.SolverInterface)
        ' this gets invoked by code on the UI thread.
        ClearProgressIndicators()
        ' The run timer is stopped once setup is done. OnSolverAfterTakenDown stops it again, and
        ' stopping a stopped timer has no effect.
        timerRunTime.Stop()

    End Sub

    Private Sub OnSolverAfterStepped(ByVal solver As DRANONO.SolverInterface)
        ' this gets invoked only by code in the bgSolver thread.
    End Sub

    Private Sub gridProgressView_MouseMove(ByVal sender As Object,
                                           ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridProgressView.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridProgressView, Nothing, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridProgressView_BeforeEdit(ByVal sender As Object,
                                            ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridProgressView.BeforeEdit

        ' Both this handler and viewGrid_BeforeEdit handle this grid's BeforeEdit, and either one
        ' can cancel the edit.
        Dim clickObj As Object = gridProgressView(e.Row, e.Col)
        If Not TypeOf clickObj Is DRANONO.GUI.IProgressChartProxy AndAlso
                Not TypeOf clickObj Is InProgressRunRecord Then e.Cancel = True

    End Sub

    Private Sub gridProgressView_CellChecked(ByVal sender As Object,
                                             ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridProgressView.CellChecked
        ' someone clicks the check cell...we need to show/hide a progress chart
        ' or hide a the progress chart..in this case, both are the same.
        With gridProgressView

            Dim show As Boolean = .GetCellCheck(e.Row, e.Col) = C1.Win.C1FlexGrid.CheckEnum.Checked
            Dim proxy As DRANONO.GUI.IProgressChartProxy = TryCast(.Item(e.Row, e.Col),
                                                               DRANONO.GUI.IProgressChartProxy)

            If proxy Is Nothing Then Return

            If show Then
                ' The returned chart form is assumed to be non-null.
                Dim cForm As Form = proxy.ShowChart(Me)
                cForm.Icon = My.Resources.Icon

                If TypeOf cForm Is Global.MELVARIA.GUI.frmSimulationProgress Then
                    ' Simulation progress is forwarded only while a simulation progress chart is
                    ' shown. Hiding it removes the same handler.
                    AddHandler myPRMEvaler.OnSimulationAdvanced, AddressOf myPRMEvaler_OnSimulationAdvanced
                End If
            Else
                If TypeOf proxy.ChartForm Is Global.MELVARIA.GUI.frmSimulationProgress Then
                    RemoveHandler myPRMEvaler.OnSimulationAdvanced, AddressOf myPRMEvaler_OnSimulationAdvanced
                End If

                proxy.HideChart()
            End If

        End With
    End Sub


    ''' <summary>
    ''' Tries to find the <see cref="InProgressRunRecord"/> that contains the
    ''' given row.
    ''' </summary>
    ''' <param name="ofRow">The 0 based index of the row sought.</param>
    ''' <returns>
    ''' The <see cref="InProgressRunRecord"/> that contains the given row or <c>Nothing
    ''' </c> if no such run is found.
    ''' </returns>
    Private Function GetInProgressRunRecord(ByVal ofRow As Integer) _
        As InProgressRunRecord

        ' NOTE: We are using explicit looping here to avoid inline casting overhead.
        ' The operation may occur phrequently enough to cause a problem otherwise.
        For Each runRec As InProgressRunRecord In _inProgRunRecords

            ' The range is inclusive and Second is an offset. With a start of 4 and Second of 2,
            ' rows 4 to 6 match.
            Dim rowStart As Integer = runRec.RowRange.First.Index
            If ofRow >= rowStart AndAlso ofRow <= (rowStart + runRec.RowRange.Second) Then Return runRec
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Tries to find the <see cref="CompletedRunRecord"/> that contains the
    ''' given row.
    ''' </summary>
    ''' <param name="ofRow">The 0 based index of the row sought.</param>
    ''' <returns>
    ''' The <see cref="CompletedRunRecord"/> that contains the given row or <c>Nothing</c>
    ''' if no such run is found.
    ''' </returns>
    Private Function GetCompletedRunRecord(ByVal ofRow As Integer) _
        As CompletedRunRecord

        ' NOTE: We are using explicit looping here to avoid inline casting overhead.
        ' The operation may occur phrequently enough to cause a problem otherwise.
        For Each runRec As CompletedRunRecord In _completeRunRecords

            ' Completed records may have no first row. Those are skipped rather than matched.
            If runRec.RowRange.First IsNot Nothing Then
                Dim rowStart As Integer = runRec.RowRange.First.Index
                If ofRow >= rowStart AndAlso ofRow <= (rowStart + runRec.RowRange.Second) Then Return runRec
            End If

        Next

        Return Nothing
    End Function

    Private Sub viewGrid_BeforeEdit(ByVal sender As Object,
                                    ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridProgressView.BeforeEdit, gridResultView.BeforeEdit

        Dim clickObj As C1.Win.C1FlexGrid.C1FlexGrid = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        ' Only cells holding a checkbox can be edited, so a click can only toggle a check.
        If clickObj IsNot Nothing AndAlso
                clickObj.GetCellCheck(e.Row, e.Col) = C1.Win.C1FlexGrid.CheckEnum.None Then e.Cancel = True

    End Sub


#End Region

#End Region

#Region "Properties"

#End Region

End Class
