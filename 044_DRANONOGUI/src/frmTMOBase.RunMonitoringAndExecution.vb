Imports System.ComponentModel
Imports System.Threading

Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Progress
Imports Common.Progress.GUI
Imports Common.Serialization
Imports Common.Util
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports DRANONO.UtilFuncs

Partial Public Class frmTMOBase
  Inherits Common.Application.GUI.frmNavSubforms

  'PROGRESS TAB

#Region "TMODriver Overrides"

  Private Sub OnSolverStarted(solver As SolverInterface)
    Dim relInfo As SolverRunInfo = Nothing
    ' The match is by reference and the first match wins.
    For Each pending As SolverRunInfo In myApp.SolverRunInfos
      If pending.Solver Is solver Then
        relInfo = pending 'About to start run
        Exit For
      End If
    Next pending
    If relInfo Is Nothing Then
      Throw New ApplicationError("Unable to find a pending solver run info on start of a solver.")
    Else
      ' Runs that share a view manager are grouped. A new manager is created and registered only
      ' when none is found.
      Dim viewMngr As ResultViewManager = FindViewManager(relInfo)

      If viewMngr Is Nothing Then
        viewMngr = New ResultViewManager
        viewMngr.SolverRunInfos.Add(relInfo)
        myApp.ResultViewManagers.Add(viewMngr)
      End If

      Dim runRec As InProgressRunRecord = CreateInProgressRunRecord(viewMngr)
      _inProgRunRecords.Add(runRec)
      runRec.InsertFormProxies(gridProgressView, -1)

      ManageProgressMonitorButton()

      ' This switches the navigation pane to the progress monitor so the new run is visible.
      nbMain.SelectedButton = nbpProgMon.Button

      cdtBottom.AutoHiding = True
    End If
  End Sub

  Private Sub OnSolverStartedStepping(solver As SolverInterface)

  End Sub

  Private Sub OnSolverUnpaused(solver As SolverInterface)
    ' This releases the worker thread waiting in DoWork.
    _resumeSolveCond.Set()
    ManageAllButtons()
  End Sub

  Private Sub myTaskLog_ChangedEntries(arg1 As Log, arg2 As LogEntryEventArgs) Handles myTaskLog.AddedEntry, myTaskLog.RemovedEntry
    ' The text reads "1 Task" but "0 Tasks" or "3 Tasks".
    Dim cnt As Integer = myTaskLog.Count
    labToDo.Text = cnt & " Task"
    If cnt <> 1 Then
      labToDo.Text &= "s"
    End If
  End Sub

#End Region 'TMODriver Overrides

  Private Sub evaluator_IndirectEvaluationDriverChangedExternally(ByVal sender As Evaluator, ByVal args As ModifiedValueEventArgs(Of String))
    NeedsErrorCheck = True
  End Sub

  Private Sub evaluator_IndirectFileDirectoryChangedExternally(ByVal sender As Evaluator, ByVal args As ModifiedValueEventArgs(Of String))
    NeedsErrorCheck = True
  End Sub

  Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    ' Unsubscribe from events to avoid potential memory leaks
    RemoveHandler My.Settings.PropertyChanged, AddressOf settings_PropertyChanged
  End Sub

#Region "Run Monitoring"

  Private Sub SetGeneralStatusLabelText(toVal As String)
    sslStatusDat.Text = toVal
  End Sub
  Private Function GetGeneralStatusLabelText() As String
    Return sslStatusDat.Text
  End Function

  Private Sub gridProgressView_MouseMove(sender As Object, e As MouseEventArgs) Handles gridProgressView.MouseMove
    C1Common.UtilFuncs.HandleAllToolTip(gridProgressView, Nothing, toolTip, 13, e, True, False, True, 8, True)
  End Sub

  ''' <summary>
  ''' gridProgressView also has viewGrid_BeforeEdit. A cell stays editable only if both handlers
  ''' allow it: it holds a chart proxy or an in-progress record, and it has a check box.
  ''' </summary>
  Private Sub gridProgressView_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridProgressView.BeforeEdit
    'Preventing editing problem for grid cell containers with enhanced forms (like toolbar at parent form level)
    If TypeOf gridProgressView(e.Row, e.Col) IsNot IProgressChartProxy AndAlso
       TypeOf gridProgressView(e.Row, e.Col) IsNot InProgressRunRecord Then
      e.Cancel = True
    End If
  End Sub

  Private Sub gridProgressView_CellChecked(sender As Object, e As RowColEventArgs) Handles gridProgressView.CellChecked
    With gridProgressView
      Dim isChecked As Boolean = (.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked)
      Dim proxy As IProgressChartProxy = TryCast(.Item(e.Row, e.Col), IProgressChartProxy)
      If proxy IsNot Nothing Then
        If isChecked Then
          proxy.ShowChart(Me)
        Else
          proxy.HideChart()
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' RowRange.First is the record's top row and Second is the number of rows below it, both ends
  ''' inclusive. For example, top row 4 and Second 2 cover rows 4 to 6. The first match in list
  ''' order wins.
  ''' </summary>
  Private Function GetInProgressRunRecord(ofRow As Integer) As InProgressRunRecord
    For Each runRec As InProgressRunRecord In _inProgRunRecords
      Dim runRow As Integer = runRec.RowRange.First.Index
      If runRow <= ofRow Then
        Dim bottomRow As Integer = runRow + runRec.RowRange.Second
        If bottomRow >= ofRow Then
          Return runRec
        End If
      End If
    Next runRec
    Return Nothing
  End Function

  Private Function GetCompletedRunRecord(ofRow As Integer) As CompletedRunRecord
    For Each runRec As CompletedRunRecord In _completeRunRecords
      ' Completed records whose top row is Nothing are skipped.
      If runRec.RowRange.First IsNot Nothing Then
        Dim runRow As Integer = runRec.RowRange.First.Index
        If runRow <= ofRow Then
          Dim bottomRow As Integer = runRow + runRec.RowRange.Second
          If bottomRow >= ofRow Then
            Return runRec
          End If
        End If
      End If
    Next runRec
    Return Nothing
  End Function

  ''' <summary>
  ''' Prevent editing of any cells without a check box,
  ''' 'cause that messes with the check placement.
  ''' </summary>
  Private Sub viewGrid_BeforeEdit(sender As Object, e As RowColEventArgs) _
                                Handles gridProgressView.BeforeEdit, _
                                        gridResultView.BeforeEdit
    Dim aGrid As C1FlexGrid = TryCast(sender, C1FlexGrid)
    If aGrid IsNot Nothing Then
      If aGrid.GetCellCheck(e.Row, e.Col) = CheckEnum.None Then
        e.Cancel = True
      End If
    End If
  End Sub

  Private Sub gridResultView_CellChecked(sender As Object, e As RowColEventArgs) Handles gridResultView.CellChecked
    With gridResultView
      Dim isChecked As Boolean = (.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked)
      Dim proxy As IProgressChartProxy = TryCast(.Item(e.Row, e.Col), IProgressChartProxy)
      If proxy IsNot Nothing Then
        If isChecked Then
          proxy.ShowChart(Me)
        Else
          proxy.HideChart()
        End If
      Else
        'Check if clicking a run to select it or not.
        Dim selRunInfo As SolverRunInfo = TryCast(.Item(e.Row, e.Col), SolverRunInfo)
        If selRunInfo IsNot Nothing Then
          ' Completed records are searched first, so a run info in both lists resolves to its
          ' completed record.
          Dim runRec As RunRecord = FindCompletedRunRecord(selRunInfo)
          If runRec Is Nothing Then
            runRec = FindInProgressRunRecord(selRunInfo)
          End If
          If runRec IsNot Nothing Then
            If isChecked Then
              runRec.ViewManager.SelectedRunInfos.Add(selRunInfo)
            Else
              runRec.ViewManager.SelectedRunInfos.Remove(selRunInfo)
            End If
          End If
        Else
          Dim selRunRec As RunRecord = TryCast(.Item(e.Row, e.Col), RunRecord)
          If selRunRec IsNot Nothing Then
            If isChecked Then
              ' HashSet.Add would also ignore a duplicate.
              If Not _checkedRunRecords.Contains(selRunRec) Then
                _checkedRunRecords.Add(selRunRec)
              End If
            Else
              _checkedRunRecords.Remove(selRunRec)
            End If
          End If
        End If
      End If
    End With
  End Sub

  Private Sub gridProgressView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridProgressView.MouseDoubleClick
    If e.Button = MouseButtons.Left Then
      Dim ht As HitTestInfo
      With gridProgressView
        ht = .HitTest(e.X, e.Y)
        'If clicking a chart cell; show its chart.
        If ht.Row >= 0 AndAlso ht.Row < .Rows.Count _
          AndAlso ht.Column >= 0 AndAlso ht.Column < .Cols.Count Then
          Dim theChart As IProgressChartProxy = TryCast(.Item(ht.Row, ht.Column), IProgressChartProxy)
          If theChart IsNot Nothing Then
            If theChart.ChartForm IsNot Nothing Then
              With theChart.ChartForm
                If .WindowState = FormWindowState.Minimized Then
                  .WindowState = FormWindowState.Normal
                End If
                .Activate()
              End With
            Else
              ' Column 1 holds the check box. The handler is called directly so the chart opens as
              ' it would after a click.
              .SetCellCheck(ht.Row, 1, CheckEnum.Checked)
              gridProgressView_CellChecked(sender, New RowColEventArgs(ht.Row, 1))
            End If
          End If
        End If
      End With
    End If
  End Sub

  Private Sub gridResultView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridResultView.MouseDoubleClick
    If e.Button = MouseButtons.Left Then
      Dim ht As HitTestInfo
      With gridResultView
        ht = .HitTest(e.X, e.Y)
        'If clicking a chart cell; show its chart.
        If ht.Row >= 0 AndAlso ht.Row < .Rows.Count _
          AndAlso ht.Column >= 0 AndAlso ht.Column < .Cols.Count Then
          Dim theChart As IProgressChartProxy = TryCast(.Item(ht.Row, ht.Column), IProgressChartProxy)
          If theChart IsNot Nothing Then
            If theChart.ChartForm IsNot Nothing Then
              With theChart.ChartForm
                If .WindowState = FormWindowState.Minimized Then
                  .WindowState = FormWindowState.Normal
                End If
                .Activate()
              End With
            Else
              ' Column 1 holds the check box. The handler is called directly so the chart opens as
              ' it would after a click.
              .SetCellCheck(ht.Row, 1, CheckEnum.Checked)
              gridResultView_CellChecked(sender, New RowColEventArgs(ht.Row, 1))
            End If
          End If
        End If
      End With
    End If
  End Sub

  Protected Sub runRecord_ProxyFormClosed(who As RunRecord, args As ProxyFormDisplayEventArgs)
    ' The check in column 1 follows the chart window. Comparing first avoids a needless set.
    If who.Grid.GetCellCheck(args.GridRow, 1) <> CheckEnum.Unchecked Then
      who.Grid.SetCellCheck(args.GridRow, 1, CheckEnum.Unchecked)
    End If
  End Sub

  Protected Sub runRecord_ProxyFormShown(who As RunRecord, args As ProxyFormDisplayEventArgs)
    ' The check in column 1 follows the chart window. Comparing first avoids a needless set.
    If who.Grid.GetCellCheck(args.GridRow, 1) <> CheckEnum.Checked Then
      who.Grid.SetCellCheck(args.GridRow, 1, CheckEnum.Checked)
    End If
  End Sub

#End Region

#Region "Run Command"

  ' This occurs whenever any property in the settings file is modified so the handler has to check if the changed setting should be processed.
  Private Sub settings_PropertyChanged(ByVal who As Object, ByVal args As System.ComponentModel.PropertyChangedEventArgs)
    If args.PropertyName = "RealTimeErrorCheck" Then
      ' Never set the value of a setting in the settings file in response to a change to that setting in the settings file.
      ' You can create an infinite recursion of calls between the setter and this handler by doing this thing.  Do this instead.
      MyBase.RealTimeErrorCheck = My.Settings.RealTimeErrorCheck
    End If
  End Sub

  Private Sub tsbRun_Click(sender As System.Object, e As System.EventArgs) Handles tsbRun.Click

    ' BackgroundWorker throws if RunWorkerAsync is called while busy, so a second run is refused
    ' here.
    If bgwExecuteSolve.IsBusy Then
      MMSolverBusy.Show()
    Else 'not busy
      ' Answering No to the save prompt does not cancel the run.
      If NeedsFileSave() Then
        MMSaveBeforeRun.Show()
        If MMSaveBeforeRun.LastResponse = Common.GUI.Util.GraphicalMessageManager.OperationResult.Yes Then
          SaveFile("SAVE INPUT")
        End If
      End If

      Dim usabilityLog As Log = myApp.VerifyUsability(Nothing)
      ' Outstanding tasks are reported together with the usability problems.
      usabilityLog.Merge(myTaskLog)

      ' Using the settings file to link whether the input check message is shown with the value in the settings file
      MMInputCheckFailed.WillShow = My.Settings.ShowPreRunInputWarnings

      ' True means the run may go ahead. False leaves the worker idle.
      If ShowErrorReport(usabilityLog, MMInputCheckFailed, String.Empty, "The solver cannot be run in the current state.", "The solver may not run in the current state.", "The solver should run correctly in the current state.") Then
        ' Reset the value of all the status bar elements
        Me.CloseAllChildWindows(True)
        sslElapsedDat.Text = String.Empty
        bgwExecuteSolve.RunWorkerAsync()
      End If

      ' Cache the value of the input check message back to the settings file.
      My.Settings.ShowPreRunInputWarnings = MMInputCheckFailed.WillShow
    End If
  End Sub

  'This is the main worker function for the Run Thread.  It handles the interface with the solver's API through
  'setup, run, and takedown.  The worker thread exits once this function returns.
  Private Sub bgwExecuteSolve_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwExecuteSolve.DoWork
    ' VB sizes arrays by upper bound, so this holds six items, 0 to 5. They are passed in
    ' ShowErrorReport's parameter order: log, message manager, header, then the cannot, may-not
    ' and should-run texts.
    Dim errParams(5) As Object
    Dim solverLog As Log = Nothing

    Dim solver As SolverInterface = Nothing

    Try
      _currentRunInfo = myApp.GetCurrentRunInfo
      solver = _currentRunInfo.Solver
      AddRunningSolverListeners(solver)

      'Add the start time to the Id of the Solver run info.

      _currentRunInfo.StringID &= " Started " & DateTime.Now.ToString

      ' OnSolverStarted finds the run in this list by solver identity and throws if it is missing.
      ' The add has to happen before anything can start the solver.
      myApp.SolverRunInfos.Add(_currentRunInfo)

      Dim baseErrMsg As String = "The following information was reported by solver """ & CurrentSolver.StringID & """ while "

      Try
        solverLog = solver.Setup(Nothing)
        ' Ensure that setup log entries maintained.
        _currentRunInfo.Log.Merge(solverLog)
      Catch ex As Exception
        ' When Setup throws, solverLog keeps its earlier value, which here is Nothing. In the loop
        ' below it is the previous step's log.
        ValidateLog(solverLog).AddEntry(LogCategories.Error,
                                  "An exception of type " & ex.GetType.FullName & " reading """ & ExtractFullMessage(ex, True, False) & """ was caught while setting up the solver.", Nothing)
      End Try
      If Not solverLog.IsEmpty Then
        errParams(0) = solverLog
        errParams(1) = MMSolverErrors
        errParams(2) = baseErrMsg & "setting up:"
        errParams(3) = "The solver cannot continue because of these errors."
        errParams(4) = "The solver may not run properly in it's current state."
        errParams(5) = "The solver should run correctly in it's current state."
        ' Invoke is synchronous, so the worker waits for the user's answer. False means stop:
        ' AbortSolver runs on the UI thread and TakeDown is skipped.
        If Not CBool(Invoke(New frmTMOBase.DisplayLog(AddressOf ShowErrorReport), errParams)) Then
          Invoke(New Action(Of SolverInterface)(AddressOf AbortSolver), solver)
          Exit Sub
        End If
      End If

      Do Until solver.IsFinishedStepping

        Invoke(New MethodInvoker(AddressOf OnRun))
        Try
          solverLog = solver.Run(Nothing)
          ' Ensure that run log entries maintained.
          _currentRunInfo.Log.Merge(solverLog)
        Catch ex As Exception
          ValidateLog(solverLog).AddEntry(LogCategories.Error,
                                    "An exception of type " & ex.GetType.FullName & " reading """ & ExtractFullMessage(ex, True, False) & """ was caught while running the solver.", Nothing)
        End Try
        ' The pause state is read right after Run returns, before the error dialog. Only a pause
        ' in effect at that point makes the worker wait below.
        Dim wasPaused As Boolean = solver.IsPaused
        If Not solverLog.IsEmpty Then
          errParams(0) = solverLog
          errParams(1) = MMSolverErrors
          errParams(2) = baseErrMsg & "running:"
          errParams(3) = "The solver cannot continue to run because of these errors."
          errParams(4) = "The solver may not continue to run properly in it's current state."
          errParams(5) = "The solver should continue to run correctly in it's current state."
          If Not CBool(Invoke(New frmTMOBase.DisplayLog(AddressOf ShowErrorReport), errParams)) Then
            Invoke(New Action(Of SolverInterface)(AddressOf AbortSolver), solver)
            Exit Sub
          End If
        End If

        If solver.IsPaused Then
          Invoke(New MethodInvoker(AddressOf OnPauseEffected))
        End If

        If Not solver.IsFinishedStepping Then
          If wasPaused Then
            ' This blocks the worker until OnSolverUnpaused sets the AutoResetEvent. A Set that
            ' arrives before this wait is kept, so an unpause during the error dialog is not lost.
            ' Several Sets before one wait count as one.
            _resumeSolveCond.WaitOne()
          End If
        End If

      Loop

      Try
        solverLog = solver.TakeDown(Nothing)
        _currentRunInfo.Log.Merge(solverLog)
      Catch ex As Exception
        ValidateLog(solverLog).AddEntry(LogCategories.Error,
                                  "An exception of type " & ex.GetType.FullName & " reading """ & ExtractFullMessage(ex, True, False) & """ was caught while taking down the solver.", Nothing)
      End Try
      If Not solverLog.IsEmpty Then
        errParams(0) = solverLog
        errParams(1) = MMSolverErrors
        errParams(2) = baseErrMsg & "finalizing:"
        errParams(3) = "The solver cannot continue because of these errors."
        errParams(4) = "The solver may not continue to run properly in it's current state."
        errParams(5) = "The solver should continue to run correctly in it's current state."
        ' False means stop. TakeDown has already run, so only the solver is aborted here and the
        ' finished and taken-down notifications are not raised again.
        If Not CBool(Invoke(New frmTMOBase.DisplayLog(AddressOf ShowErrorReport), errParams)) Then
          Invoke(New Action(Of SolverInterface)(Sub(s As SolverInterface) s.Abort()), solver)
        End If
      End If

    Catch ex As Exception
      ' This replaces any solver log with a single error entry. The run is then aborted on the UI
      ' thread.
      errParams(0) = New Log(LogCategories.Error, "An exception of type " & ex.GetType.FullName & " reading """ & ExtractFullMessage(ex, True, False) & """ was caught while running solver.  The run has been aborted.")
      errParams(1) = MMSolverErrors
      errParams(2) = "Solver running:"
      errParams(3) = "The solver cannot continue because of these errors."
      errParams(4) = "The solver may not continue to run properly in it's current state."
      errParams(5) = "The solver should continue to run correctly in it's current state."
      Invoke(New frmTMOBase.DisplayLog(AddressOf ShowErrorReport), errParams)
      Invoke(New Action(Of SolverInterface)(AddressOf AbortSolver), solver)
    End Try
  End Sub

  ''' <summary>
  ''' The run has to be abandoned before TakeDown, so this raises the finished and taken-down
  ''' notifications itself. Callers invoke it on the UI thread.
  ''' </summary>
  Private Sub AbortSolver(solver As SolverInterface)
    solver.Abort()
    OnSolverFinished(solver)
    OnSolverAfterTakenDown(solver)
  End Sub

  Private Sub bgwExecuteSolve_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwExecuteSolve.RunWorkerCompleted
    ' This runs on the UI thread after DoWork returns by any path, including Exit Sub. It pairs
    ' with AddRunningSolverListeners in DoWork.
    RemoveRunningSolverListeners(_currentRunInfo.Solver)
    _currentRunInfo = Nothing
  End Sub

#End Region 'Run Command

#Region "File Commands, Util Funcs"

  ' Called by the DoWork.  Handles loading for both.
  Private Sub ExecuteLoad(fOpData As FileOperationData, e As DoWorkEventArgs)
    ' Implementation Notes
    ' If an error occurs after the deserialized object (Population or ProjectData) is accessible, this object is left in the TMODriver and e.Result is set to a Pair whose first is the opData and the second is the log being built by Load.
    ' If an error occurs before the deserialized object (Population or ProjectData) is accessible, the TMODriver is unaltered and e.Result is set to a Pair whose first is the opData and the second is the error (log)

    Dim dataType As Object = fOpData.DataType
    Try
      Dim srlizr As ISerializer = SerializerUtils.GetSerializer(dataType, fOpData.FileFormat, {fOpData.FileName})
      AddHandler srlizr.ProgressChanged, AddressOf serializer_ProgressChanged
      Dim progBind As New ProgressBarBinder(srlizr, sspbProgress.ProgressBar)
      ' Open and save commands both map to "INPUT" or "OUTPUT". Any other value passes through
      ' unchanged. The serializer above is chosen from the unmapped value.
      Select Case dataType.ToString
        Case "SAVE INPUT", "OPEN INPUT"
          dataType = "INPUT"
        Case "SAVE OUTPUT", "OPEN OUTPUT"
          dataType = "OUTPUT"
      End Select
      ' Backups are made only for input data. For example, "OPEN INPUT" gives True and "OPEN
      ' OUTPUT" gives False.
      srlizr.MakeBackups = dataType.Equals("INPUT")
      Dim binder As New CustomSerializationBinder
      ' e.Result is set only after Load returns. The catch relies on that to tell an early failure
      ' from a later one.
      e.Result = MakePair(fOpData, srlizr.Load(dataType, myApp, Nothing))
      progBind.Detach()
      RemoveHandler srlizr.ProgressChanged, AddressOf serializer_ProgressChanged
    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType.FullName & " reading """ & ExtractFullMessage(ex, True, False) & """ was caught while loading file """ & fOpData.FileName & """.  The loaded data may be incomplete or no data may have been loaded at all. "
      Dim resObj As Object = e.Result
      ' The cast below assumes the result pairs the operation data with a Log.
      If resObj Is Nothing Then
        'Error occured before data could be loaded.
        e.Result = MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        'Error occured after data could be loaded.
        Dim res As Pair(Of FileOperationData, Log) = CType(resObj, Pair(Of FileOperationData, Log))
        res.Second.AddEntry(LogCategories.Error, msg, Nothing)
      End If
    End Try
  End Sub

  ' Called by the DoWork.  Handles Saving for both.
  Private Sub ExecuteSave(fOpData As FileOperationData, e As DoWorkEventArgs)
    ' Implementation Notes
    ' If an error occurs after the deserialized object (Population or ProjectData) is accessible, this object is left in the TMODriver and e.Result is set to a Pair whose first is the opData and the second is the log being built by Save.
    ' If an error occurs before the deserialized object (Population or ProjectData) is accessible, the TMODriver is unaltered and e.Result is set to a Pair whose first is the opData and the second is the error log
    Dim dataType As Object = fOpData.DataType
    Try
      Dim srlizr As ISerializer = SerializerUtils.GetSerializer(dataType, fOpData.FileFormat, {fOpData.FileName})
      AddHandler srlizr.ProgressChanged, AddressOf serializer_ProgressChanged
      Select Case dataType.ToString
        Case "SAVE INPUT", "OPEN INPUT"
          dataType = "INPUT"
        Case "SAVE OUTPUT", "OPEN OUTPUT"
          dataType = "OUTPUT"
      End Select
      ' e.Result is set only after Save returns. The catch relies on that to tell an early failure
      ' from a later one.
      e.Result = MakePair(fOpData, srlizr.Save(dataType, myApp, Nothing))
      RemoveHandler srlizr.ProgressChanged, AddressOf serializer_ProgressChanged
    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType.FullName & " reading """ & ExtractFullMessage(ex, True, False) & """ was caught while saving file """ & fOpData.FileName & """.  The saved data may be incomplete or no data may have been saved at all. "
      Dim resObj As Object = e.Result
      If resObj Is Nothing Then
        'Error occured before data could be saved.
        e.Result = MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        'Error occured after data could be saved.
        Dim res As Pair(Of FileOperationData, Log) = CType(resObj, Pair(Of FileOperationData, Log))
        res.Second.AddEntry(LogCategories.Error, msg, Nothing)
      End If
    End Try
  End Sub

  ' Called by the DoWork.  
  Private Sub ExecuteImport(fOpData As FileOperationData, e As DoWorkEventArgs)
    ' Implementation Notes
    ' If an error occurs after the deserialized object (Population or ProjectData) is accessible, this object is left in the TMODriver and e.Result is set to a Pair whose first is the opData and the second is the log being built by Load (import).
    ' If an error occurs before the deserialized object (Population or ProjectData) is accessible, the TMODriver is unaltered and e.Result is set to a Pair whose first is the opData and the second is the error (log)
    Dim dataType As Object = fOpData.DataType

    Try
      Dim irlizr As IImporter = ImporterUtils.GetImporter(dataType, fOpData.FileFormat, New Object() {})
      Select Case dataType.ToString
        Case "SAVE INPUT", "OPEN INPUT"
          dataType = "INPUT"
        Case "SAVE OUTPUT", "OPEN OUTPUT"
          dataType = "OUTPUT"
      End Select
      ' e.Result is set only after Import returns. The catch relies on that to tell an early
      ' failure from a later one.
      e.Result = MakePair(fOpData, irlizr.Import(fOpData.FileName))
    Catch ex As Exception
      Dim msg As String = "An exception of type " & ex.GetType.FullName & " reading """ & ExtractFullMessage(ex, True, False) & """ was caught while loading file """ & fOpData.FileName & """.  The loaded data may be incomplete or no data may have been loaded at all. "
      Dim resObj As Object = e.Result
      If resObj Is Nothing Then
        'Error occured before data could be loaded.
        e.Result = MakePair(fOpData, New Log(LogCategories.Error, msg))
      Else
        'Error occured after data could be loaded.
        Dim res As Pair(Of FileOperationData, Log) = CType(resObj, Pair(Of FileOperationData, Log))
        res.Second.AddEntry(LogCategories.Error, msg, Nothing)
      End If
    End Try

  End Sub

#End Region 'File Commands, Util Funcs

End Class
