' Handles the form's menu, toolbar, status bar, context menu and background worker events. File
' operations run on bgwFileOperation: DoWork dispatches on the operation kind, ExecuteExport puts
' a pair of the operation data and a Log into e.Result, and RunWorkerCompleted reads that pair on
' the UI thread, routes it to the loaded or saved handler and re-enables the toolstrip, menu and
' progress grid. Events from myApp about the solver, the system, run info and result viewers are
' passed to the UI thread with Invoke. Removing a result viewer prunes the matching run records
' and any run info no viewer still uses. The log grid menu is rebuilt on each opening from the
' selected entries, and registry changes set NeedsErrorCheck.
#Region " Imports "

Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Serialization
Imports Common.Util

#End Region

Partial Public Class frmTMOBase
    Inherits Common.Application.GUI.frmNavSubforms

#Region " Shared Readonly Fields "

#End Region

#Region " Private Fields "

#End Region

#Region " Controls "

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Runs on the worker thread and picks an exporter by data kind and file format. The Log that
    ''' Export returns becomes the second half of the result pair, which RunWorkerCompleted later
    ''' casts back.
    ''' </summary>
    Private Sub ExecuteExport(ByVal fOpData As FileOperationData, e As System.ComponentModel.DoWorkEventArgs)
        Dim dataType As Object = fOpData.DataType
        Try
            ' Folds the menu-style operation tags into the data kind the exporter factory expects;
            ' for example "SAVE OUTPUT" becomes "OUTPUT". Any other value passes through
            ' unchanged.
            Select Case dataType.ToString
                Case "SAVE INPUT", "OPEN INPUT"
                    dataType = "INPUT"
                Case "SAVE OUTPUT", "OPEN OUTPUT"
                    dataType = "OUTPUT"
            End Select
            Dim exp As IExporter = ExporterUtils.GetExporter(dataType, fOpData.FileFormat)
            ' Export runs before MakePair, so if Export throws, e.Result is still Nothing when the
            ' catch block runs.
            e.Result = Common.Util.UtilFuncs.MakePair(fOpData, exp.Export(fOpData.FileName))
        Catch ex As Exception
            ' The message names the exception type, its extracted message and the target file, and
            ' warns that the output may be partial.
            Dim msg As String = "An exception of type " & ex.GetType.FullName & " reading " & """" & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """" & " was caught while exporting file " & """" & fOpData.FileName & """" & ".  The exported data may be incomplete or no data may have been exported at all. "
            ' Without a result yet, a new error Log is paired with the operation data. Otherwise
            ' the existing Result is assumed to be a Pair(Of FileOperationData, Log), and the
            ' error is appended to its Log.
            If e.Result Is Nothing Then
                e.Result = Common.Util.UtilFuncs.MakePair(fOpData, New Log(LogCategories.Error, msg))
            Else
                DirectCast(e.Result, Pair(Of FileOperationData, Log)).Second.AddEntry(LogCategories.Error, msg, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Background thread entry point. The argument is the FileOperationData passed when the worker
    ''' was started, and each branch hands it to the matching routine together with e so that
    ''' routine can set e.Result.
    ''' </summary>
    Private Sub bgwFileOperation_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwFileOperation.DoWork
        Dim opData As FileOperationData = DirectCast(e.Argument, FileOperationData)

        Select Case opData.Operation
            Case FileOperation.Load
                ExecuteLoad(DirectCast(e.Argument, FileOperationData), e)
            Case FileOperation.Save
                ExecuteSave(DirectCast(e.Argument, FileOperationData), e)
            Case FileOperation.Import
                ExecuteImport(DirectCast(e.Argument, FileOperationData), e)
            Case FileOperation.Export
                ExecuteExport(DirectCast(e.Argument, FileOperationData), e)
        End Select

    End Sub

    ''' <summary>
    ''' Runs on the UI thread once DoWork returns. e.Result is cast to the pair built in DoWork, so
    ''' the operation data and its Log are both available here.
    ''' </summary>
    Private Sub bgwFileOperation_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwFileOperation.RunWorkerCompleted
        Dim result As Pair(Of FileOperationData, Log) = CType(e.Result, Pair(Of FileOperationData, Log))

        ' Progress indicators are cleared before the loaded or saved handlers run, so those
        ' handlers see an idle status area.
        ClearProgressIndicators()

        ' Load and Import both end in OnFileLoaded; Save and Export both end in OnFileSaved, each
        ' receiving the Log gathered during the operation.
        Select Case result.First.Operation
            Case FileOperation.Load, FileOperation.Import
                OnFileLoaded(result.First, result.Second)
            Case FileOperation.Save, FileOperation.Export
                OnFileSaved(result.First, result.Second)
        End Select

        ' Re-enables the main toolstrip, main menu and progress grid once the operation has
        ' finished.
        tsMain.Enabled = True
        msMain.Enabled = True
        gridProgressView.Enabled = True

        GeneralStatusText = String.Empty

        ' Set after every finished file operation, whatever its kind.
        NeedsSaveCheck = True
    End Sub

    ''' <summary>
    ''' Updates the status strip label.
    ''' </summary>
    Private Sub serializer_ProgressChanged(ByVal sender As Object, ByVal e As Common.Progress.ProgressChangedEventArgs)
        ' Only the UserState text is shown; progress events without it leave the status text as it
        ' was.
        If e.UserState IsNot Nothing Then
            GeneralStatusText = e.UserState.ToString()
        End If
    End Sub

    Private Sub timerRunTime_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRunTime.Tick
        ' Elapsed time is refreshed before the evaluation display on each tick.
        UpdateElapsedTime()
        UpdateEvaluations()
    End Sub

    Protected Overrides Sub OnFileSaveAs(ByVal e As System.EventArgs)
        ' Starts from the current file name and tags the save as "SAVE INPUT", which ExecuteExport
        ' maps to the INPUT exporter.
        SaveFileAs(_currFile, "SAVE INPUT")
    End Sub

    Protected Overrides Sub OnFileSave(ByVal e As System.EventArgs)
        SaveFile("SAVE INPUT")
    End Sub

    Private Sub itemFileImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemFileImport.Click
        ImportFile()
    End Sub

    Private Sub itemFileExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemFileExport.Click
        ExportFile()
    End Sub

    Private Sub tsbPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbPause.Click
        ' Toggles, so the same button both pauses and resumes the current solver.
        CurrentSolver.IsPaused = Not CurrentSolver.IsPaused
    End Sub

    Private Sub tsbStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbStop.Click
        ' The solver is marked canceled before the stop handlers run, so they see it already
        ' canceled.
        CurrentSolver.SetCanceled()

        ' Invoke handlers to note user's request to stop evaluating.
        OnStopRequested()
    End Sub

    ''' <summary>
    ''' Subscribes to changes in the value of the current solver.
    ''' </summary>
    ''' <param name="sender">The object that raised this event.</param>
    ''' <param name="args">Arguments describing the event.</param>
    Private Sub myApp_ChangedSolver(ByVal sender As TMODriver, ByVal args As ModifiedValueWithUndoEventArgs(Of SolverInterface)) Handles myApp.ChangedSolver
        '' Invoke()'ed since it updates the GUI .
        Invoke(
            Sub(a As ModifiedValueWithUndoEventArgs(Of SolverInterface))
                ' Runs on the UI thread. Invoke blocks until it finishes, so the watcher updates
                ' below happen after the GUI has reacted.
                OnAppChangedSolver(a)
            End Sub, New Object() {args})
        ' A cleared solver detaches the evaluator watcher. A new solver gets the folder of the
        ' current file as its data directory, or an empty string when no file is open; for example
        ' _currFile "runs\a.in" gives "runs". The watcher then follows the new solver's evaluator.
        If args.NewValue Is Nothing Then

            myEvalWatcher.Evaluator = Nothing
        Else
            Dim dir As String = String.Empty
            If Not String.IsNullOrEmpty(_currFile) Then dir = IO.Path.GetDirectoryName(_currFile)
            args.NewValue.DataDirectory = dir
            myEvalWatcher.Evaluator = args.NewValue.Evaluator
        End If
    End Sub

    Private Sub myApp_ChangedSOS(ByVal sender As TMODriver, ByVal args As ModifiedValueEventArgs(Of SystemOfSystems)) Handles myApp.ChangedSOS
        '' Invoke()'ed since it updates the GUI .
        Invoke(
            Sub(a As ModifiedValueEventArgs(Of SystemOfSystems))
                ' Passes the system change to the UI thread, as with the solver change above.
                OnAppChangedSOS(a)
            End Sub, New Object() {args})
    End Sub

    ''' <summary>
    ''' Loads .out files into the results tree.
    ''' </summary>
    ''' <param name="sender">The object which raised this event.</param>
    ''' <param name="e">A <see cref="System.EventArgs"/> describing the event arguments.</param>
    ''' <remarks>Handles the click event for the load previous result menu item.</remarks>
    Private Sub itemResultsLoadPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemResultsLoadPrev.Click
        ' Tags the open as "OPEN OUTPUT", which the export path maps to the OUTPUT kind.
        OpenFile(whatKind:="OPEN OUTPUT")
    End Sub

    ''' <summary>
    ''' Removes the selected records from the list of runs.
    ''' </summary>
    ''' <param name="sender">The object which raised this event.</param>
    ''' <param name="e">A <see cref="System.EventArgs"/> describing the event arguments.</param>
    ''' <remarks>Handles the click event for the remove completed result menu item.</remarks>
    Private Sub itemResultsRemoveSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemResultsRemoveSelected.Click

        ' Works on a snapshot of the checked records, because myApp_RemovedResultViewer removes
        ' entries from _checkedRunRecords. Iterating the live list while removal events fire would
        ' change it during enumeration.
        Dim items As New List(Of RunRecord)(_checkedRunRecords)

        For Each runRecord As RunRecord In items
            ' Removing the view manager from the app is what triggers record cleanup, through the
            ' RemovedResultViewer handler.
            myApp.ResultViewManagers.Remove(runRecord.ViewManager)
        Next
    End Sub

    ''' <summary>
    ''' Removes all records from the list of runs.
    ''' </summary>
    ''' <param name="sender">The object which raised this event.</param>
    ''' <param name="e">A <see cref="System.EventArgs"/> describing the event arguments.</param>
    ''' <remarks>Handles the click event for the clear result menu item.</remarks>
    Private Sub itemResultsClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemResultsClear.Click

        ' Snapshot of the completed records, for the same reason as in the remove-selected
        ' handler; the RemovedResultViewer handler removes entries from _completeRunRecords.
        Dim items As New List(Of RunRecord)(_completeRunRecords)

        For Each runRecord As RunRecord In items
            myApp.ResultViewManagers.Remove(runRecord.ViewManager)
        Next

    End Sub

    ''' <summary>
    ''' Gets the list of view managers to save.
    ''' </summary>
    ''' <param name="sender">The object which raised this event.</param>
    ''' <param name="e">A <see cref="System.EventArgs"/> describing the event arguments.</param>
    ''' <remarks>Handles the click event for the save as result menu item.</remarks>
    Private Sub itemResultsSaveSelected_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles itemResultsSaveSelected.Click

        ' The app's output list is replaced by the view managers of the checked runs only. Any
        ' earlier selection is cleared first.
        With myApp.OutputDataToSave
            .Clear()
            For Each runRecord As RunRecord In _checkedRunRecords
                .Add(runRecord.ViewManager)
            Next
        End With

        ' An empty start name makes the user pick a target. "SAVE OUTPUT" selects the OUTPUT
        ' exporter.
        SaveFileAs(String.Empty, "SAVE OUTPUT")
    End Sub

#Region " Application Change Handlers "

    Private Sub myApp_AddedRunInfo(ByVal sender As TMODriver, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles myApp.AddedRunInfo
        '' Invoke()'ed since it updates the GUI .
        Invoke(
            Sub(a As SolverRunInfo)
                ' Only the added item is passed to the UI thread, not the whole event args.
                OnRunInfoAdded(a)
            End Sub, New Object() {args.Item})
    End Sub

    Private Sub myApp_AddedResultViewer(ByVal sender As TMODriver, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager)) Handles myApp.AddedResultViewer
        '' Invoke()'ed since it updates the GUI .
        Invoke(
            Sub(a As ResultViewManager)
                ' Marshals the new result viewer to the UI thread, like the run info handler.
                OnResultViewerAdded(a)
            End Sub, New Object() {args.Item})
    End Sub

    ''' <summary>
    ''' Not marshalled with Invoke, so it runs on the thread that raised the removal. For each
    ''' record list it first collects the matches and then removes them, because removing inside the
    ''' For Each over the same list would invalidate the enumerator. Records match by reference to
    ''' the removed view manager.
    ''' </summary>
    Private Sub myApp_RemovedResultViewer(ByVal sender As TMODriver, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager)) Handles myApp.RemovedResultViewer

        ' Handle in-progress runs.

        ' First, find records to remove.
        Dim numInProgRunRecords As Integer = _inProgRunRecords.Count
        ' Capacity is preset to the current count, the most records that can match.
        Dim runRecords As New List(Of InProgressRunRecord)(numInProgRunRecords)
        Dim inProgrunRecord As InProgressRunRecord
        For Each inProgrunRecord In _inProgRunRecords
            If inProgrunRecord.ViewManager Is args.Item Then
                ' A matching record is removed from the display, dropped from the checked list and
                ' detached from its proxy form events before it is queued for removal.
                inProgrunRecord.Remove()

                ' Delete from list of checked runs.
                _checkedRunRecords.Remove(inProgrunRecord)

                ' Unsubscribe from events.
                RemoveHandler inProgrunRecord.ProxyFormClosed, AddressOf runRecord_ProxyFormClosed
                RemoveHandler inProgrunRecord.ProxyFormShown, AddressOf runRecord_ProxyFormShown

                runRecords.Add(inProgrunRecord)
            End If
        Next

        ' Next, remove runs.
        For Each run As InProgressRunRecord In runRecords
            ' Removal happens only after enumeration of _inProgRunRecords is complete.
            _inProgRunRecords.Remove(run)
        Next

        ' Update the button if any runs removed.
        If runRecords.Count > 0 Then ManageProgressMonitorButton()

        ' Handle completed runs.

        ' First, find records to remove.
        Dim numCompleteRunRecords As Integer = _completeRunRecords.Count
        ' The second pass does the same for completed runs.
        Dim emptyCompleteRunsRecords As New List(Of CompletedRunRecord)(numCompleteRunRecords)
        For Each completeRunRecord As CompletedRunRecord In _completeRunRecords
            If completeRunRecord.ViewManager Is args.Item Then
                ' Same cleanup as for in-progress records.
                completeRunRecord.Remove()

                ' Delete from list of checked runs.
                _checkedRunRecords.Remove(completeRunRecord)

                ' Unsubscribe from events.
                RemoveHandler completeRunRecord.ProxyFormClosed, AddressOf runRecord_ProxyFormClosed
                RemoveHandler completeRunRecord.ProxyFormShown, AddressOf runRecord_ProxyFormShown

                ' Completed records also drop the listeners attached to their view manager, which
                ' in-progress records do not.
                emptyCompleteRunsRecords.Add(completeRunRecord)

                ' Unsubscribe from events.
                RemoveCompleteViewMgrListeners(completeRunRecord.ViewManager)
            End If
        Next

        ' Next, remove runs.
        For Each run As CompletedRunRecord In emptyCompleteRunsRecords
            ' As above, removal waits until enumeration of _completeRunRecords has ended.
            _completeRunRecords.Remove(run)
        Next

        ' Update the button if any runs removed.
        If emptyCompleteRunsRecords.Count > 0 Then ManageResultViewerButton()

        ' Remove any result files that were removed from the list of run information.
        For Each sri As SolverRunInfo In args.Item.SolverRunInfos
            ' Run info is dropped from the app only when FindViewManager finds no other view
            ' manager using it; for example, run info shared by two viewers survives removing one
            ' of them. Passing UndoPack makes this removal part of the same undo step as the
            ' viewer removal.
            If FindViewManager(sri) Is Nothing Then
                myApp.SolverRunInfos.Remove(sri, args.UndoPack)
            End If
        Next

    End Sub

#End Region

#Region " Main Menu Handlers "

    Private Sub tsMenuEdit_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMenuEdit.DropDownOpening
        ' Each menu's item states are recomputed just before its dropdown opens, so they reflect
        ' the current state rather than a cached one.
        ManageEditMenuItems()
    End Sub

    Private Sub tsMenuFileDropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsMenuFile.DropDownOpening
        ManageFileMenuItems()
    End Sub

    Private Sub tsMenuHelp_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMenuHelp.DropDownOpening
        ManageHelpMenuItems()
    End Sub

    Private Sub tsMenuResults_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMenuResults.DropDownOpening
        ManageResultsMenuItems()
    End Sub

    Private Sub tsMenuTools_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMenuTools.DropDownOpening
        ManageToolsMenuItems()
    End Sub

    Private Sub tsMenuView_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMenuView.DropDownOpening
        ManageViewMenuItems()
    End Sub

    Private Sub tsMenuWindows_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsMenuWindows.DropDownOpening
        ManageWindowsMenuItems()
    End Sub

#End Region

#Region " Progress Plots Grid Handlers "

    Private Sub cmsProgressPlots_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsProgPlots.Opening
        ' The progress plots menu is never suppressed.
        e.Cancel = False
    End Sub

#End Region

#Region " Status Bar Handlers "

    ''' <summary>
    ''' Shared by both space size status labels. It quietly does nothing when there is no solver or
    ''' the solver has no design space.
    ''' </summary>
    Private Sub sslSpaceSizeDat_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles sslSpaceSize.DoubleClick, sslSpaceSizeDat.DoubleClick
        Dim solvr As SolverInterface = myApp.Solver

        If solvr Is Nothing Then Return

        Dim space As DesignSpace = solvr.GetDesignSpace()
        If space Is Nothing Then Return

        ' The title names the solver and the system of systems by their type and ID strings.
        MMSpaceDetails.Title = "Design Space Details of " &
                solvr.GetTypeAndIDString() & " on " &
                myApp.SystemOfSystems.GetTypeAndIDString() & "."

        MMSpaceDetails.Show(space.Summarize())
    End Sub

#End Region

#Region " Toolstrip Handlers "

    Private Sub cmsToolStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsToolStrip.Opening
        ' The mouse position is stored, because by the time a menu item is clicked the pointer is
        ' over the menu. The click handler uses this point to find the same toolbar button.
        _mousePt = Control.MousePosition
        Dim barLoc As Point = tsMain.PointToClient(_mousePt)
        Dim clickItem As ToolStripItem = tsMain.GetItemAt(barLoc.X, barLoc.Y)

        ' The menu opens only over the edit-solver button; anywhere else the opening is canceled.
        ' Its single item is enabled only when solver validation reports at least one message.
        If Object.ReferenceEquals(clickItem, tsbEditSolver) Then
            Dim appLog As Common.Logging.Log = myApp.ValidateSolver(Nothing)
            cmsItemToolBarShowAllMsgs.Enabled = Not appLog.IsEmpty

            cmsItemToolBarShowAllMsgs.Text = "Show All Solver Messages"
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Finds the button again from the stored point and validates the solver again, so the dialog
    ''' shows a fresh log rather than the one computed when the menu opened.
    ''' </summary>
    Private Sub cmsItemToolBarShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemToolBarShowAllMsgs.Click
        Dim appLog As Common.Logging.Log = Nothing
        Dim entText As String = String.Empty
        Dim barLoc As Point = tsMain.PointToClient(_mousePt)
        Dim clickItem As ToolStripItem = tsMain.GetItemAt(barLoc.X, barLoc.Y)

        If Object.ReferenceEquals(clickItem, tsbEditSolver) Then
            appLog = myApp.ValidateSolver(Nothing)
            entText = "the solver"
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & entText
            MMShowAllMessages.Show(appLog)
        End If

    End Sub

#End Region

#Region " Progress Tab Handlers "

    Private Sub tsbCollapseProgPlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCollapseProgPlots.Click
        ' Collapses every tree node in the progress grid.
        Call C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridProgressView, True)
    End Sub

    Private Sub tsbExpandProgPlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbExpandProgPlots.Click
        ' Expands every tree node in the progress grid.
        Call C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridProgressView, True)
    End Sub

#End Region

#Region " Main Errors Registry Editing Control Handlers "

    Private Sub myEvalWatcher_ExistenceChanged(ByVal who As EvaluatorFileWatcher, ByVal args As System.IO.FileSystemEventArgs) Handles myEvalWatcher.ExistenceChanged
        ' Any evaluator file appearing or disappearing asks for a new error check.
        NeedsErrorCheck = True
    End Sub

#End Region

#Region " Main Errors Grid Context Menu "

    Private Function GetIgnorableEntries() As IReadOnlyList(Of LogEntry)
        ' Filters the log grid's current selection through the registry, passing
        ' LogCategories.Information as the category argument.
        Return TMODriver.LogEntryRegistry.GetIgnorableEntries(Me.legMain.GetSelectedEntries(), LogCategories.Information)
    End Function

#Region " Visibility of Types of Tags "

    Private Sub cmsItemShowTags_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemShowTags.Click
        ' Toggles the tag column of the main log grid; the menu text is updated on the next
        ' opening.
        Me.legMain.ShowTagColumn = Not Me.legMain.ShowTagColumn
    End Sub

#End Region

#Region " Taboo Tags "

    ''' <summary>
    ''' Hides messages by tag for every issuer.
    ''' </summary>
    Private Sub cmsItemHideMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemHideMsg.Click

        Dim log As IReadOnlyCollection(Of LogEntry) = Me.legMain.GetSelectedEntries()
        For Each le As LogEntry In log
            ' Only entries that have a tag and whose category is numerically below Verbose are
            ' registered as taboo.
            If le.Tag IsNot Nothing AndAlso le.Category < LogCategories.Verbose Then
                TMODriver.LogEntryRegistry.AddTabooTag(le.Tag.ToString())
            End If
        Next

    End Sub

    ''' <summary>
    ''' The clicked item's Tag holds the common entity stored by cmsLogGrid_Opening. Each ignorable
    ''' entry's tag is made taboo for that entity only.
    ''' </summary>
    Private Sub cmsItemHideMsgEntity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemHideMsgEntity.Click
        Dim item As ToolStripItem = TryCast(sender, ToolStripItem)
        If item IsNot Nothing Then
            Dim tag As Object = item.Tag
            If tag IsNot Nothing Then
                For Each ignore As LogEntry In GetIgnorableEntries()
                    Dim ie As Object = ignore.Tag
                    If ie IsNot Nothing Then
                        TMODriver.LogEntryRegistry.AddTabooReference(tag, ie.ToString())
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handler for the per-type items created in cmsLogGrid_Opening. Each item's Tag holds a Type,
    ''' and the ignorable entries' tags are made taboo for that type.
    ''' </summary>
    Private Sub typeItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As ToolStripItem = TryCast(sender, ToolStripItem)
        If item IsNot Nothing Then
            Dim tag As Type = TryCast(item.Tag, Type)
            If tag IsNot Nothing Then
                For Each ignore As LogEntry In GetIgnorableEntries()
                    Dim ie As Object = ignore.Tag
                    If ie IsNot Nothing Then
                        TMODriver.LogEntryRegistry.AddTabooType(tag, ie.ToString())
                    End If
                Next

            End If
        End If
    End Sub

    Private Sub registry_TabooChanged(ByVal who As LogEntryRegistry(Of Integer, String), ByVal args As Common.Logging.TabooEventArgs(Of String))
        ' Any change to the taboo lists asks for a new error check.
        NeedsErrorCheck = True
    End Sub

    Private Sub itemViewTabooList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles itemViewLogMsgReg.Click
        ' Shown modeless with accept and reject hidden, so the viewer is read-only and is closed
        ' through its window.
        Dim ctrl As New ucLogRegistyContentViewer(Of Integer, String)(TMODriver.LogEntryRegistry)
        Dim dlg As New BasicDialog(Of ucLogRegistyContentViewer(Of Integer, String))("Contents of Log Message Registry", ctrl, True, True)
        dlg.RejectButton.Visible = False
        dlg.AcceptButton.Visible = False
        dlg.Show()
    End Sub

#End Region

#Region " Entries Grid Shortcut Menu "

    ''' <summary>
    ''' The menu is rebuilt on every opening. typeItem_Click is detached from each old item first so
    ''' the per-type items made in earlier openings release the handler, then the collection is
    ''' cleared and the fixed items are added back in a set order.
    ''' </summary>
    Private Sub cmsLogGrid_Opening(ByVal sender As Object, ByVal args As System.ComponentModel.CancelEventArgs) Handles cmsLogGrid.Opening
        For Each item As Object In cmsLogGrid.Items
            RemoveHandler DirectCast(item, ToolStripItem).Click, AddressOf typeItem_Click
        Next
        cmsLogGrid.Items.Clear()

        cmsItemShowTags.Text = If(Me.legMain.ShowTagColumn, "Hide Tags", "Show Tags")

        Dim log As IReadOnlyCollection(Of LogEntry) = Me.legMain.GetSelectedEntries()

        ' The ignorable subset decides which hide options are enabled or offered.
        Dim ignorable As IReadOnlyList(Of LogEntry) = TMODriver.LogEntryRegistry.GetIgnorableEntries(log, LogCategories.Information)

        ' The hide label depends on how many entries are selected.
        Dim hide As String = Common.Util.UtilFuncs.PluralizeIf("Hide Message", log.Count, False, True)
        cmsItemHideMsg.Text = hide & " For All"
        ' Hide-for-all is enabled only if at least one selected entry is ignorable.
        cmsItemHideMsg.Enabled = ignorable.Count > 0
        cmsLogGrid.Items.Add(cmsItemHideMsg)

        cmsItemHideMsgEntity.Enabled = True
        cmsItemHideMsgEntity.Visible = True

        cmsItemHideMsgEntity.Tag = Nothing
        ' When the ignorable entries share a common entity, the entity item is labelled with it
        ' and its Tag set for the click handler. An Entity is shown as its upper-case type name
        ' and quoted ID; other objects use ToString.
        Dim ign As Object = TMODriver.LogEntryRegistry.GetCommonEntity(ignorable)
        If ign IsNot Nothing Then
            Dim entityRef As String = ign.ToString()
            Dim ent As Entity = TryCast(ign, Entity)
            If ent IsNot Nothing Then
                entityRef = Common.Entities.UtilFuncs.TypeNameUpper(ent, "{0} ""{1}""")
            End If
            cmsItemHideMsgEntity.Text = hide & " For " & entityRef & " Only"

            cmsItemHideMsgEntity.Tag = ign

            cmsLogGrid.Items.Add(cmsItemHideMsgEntity)
        Else
            ' With no common entity, the item is hidden and disabled and is not added to the menu.
            cmsItemHideMsgEntity.Enabled = False
            cmsItemHideMsgEntity.Visible = False
        End If

        ' One new item per common type, each carrying its Type in Tag and wired to typeItem_Click.
        ' These are the items detached at the start of the next opening.
        Dim commonTypes As IReadOnlyList(Of Type) = TMODriver.LogEntryRegistry.GetCommonTypes(ignorable)
        For Each ty As Type In commonTypes
            Dim m As New ToolStripMenuItem(hide & " For All Entities of Type " & ty.Name)
            m.Tag = ty
            AddHandler m.Click, AddressOf typeItem_Click
            cmsLogGrid.Items.Add(m)
        Next

        cmsLogGrid.Items.Add(tssMsgTags)
        cmsLogGrid.Items.Add(cmsItemShowTags)
        cmsLogGrid.Items.Add("-")
        cmsLogGrid.Items.Add(cmsItemShowEntryDetails)
        ' Details are enabled only when exactly one entry is selected.
        cmsItemShowEntryDetails.Enabled = (log.Count = 1)
    End Sub

    Private Sub cmsItemShowEntryDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemShowEntryDetails.Click
        ' Uses the first selected entry, if there is one.
        Dim ent As LogEntry = Me.legMain.GetSelectedEntries().FirstOrDefault()
        If ent IsNot Nothing Then ShowEntryDetails(ent)
    End Sub

    Private Sub ShowEntryDetails(ByVal ent As LogEntry)
        ' Entries without a tag are ignored. The tag string is the key for both the prototype and
        ' its issuer type, and the modal dialog is disposed when it closes.
        If ent.Tag IsNot Nothing Then
            With TMODriver.LogEntryRegistry
                Dim key As String = ent.Tag.ToString()
                Dim prot As LogEntryPrototype = .Prototype(key)
                Dim ctrl As New ucLogEntryPrototypeViewer(prot, .FindIssuerType(key))
                Using dlg As New BasicDialog(Of ucLogEntryPrototypeViewer)("Log Entry Prototype", ctrl, True, True, AddressOf ctrl.HelpRequestedHandler)
                    dlg.ShowDialog()
                End Using
            End With
        End If
    End Sub

#End Region

#Region " Others "

    Private Sub btnResultExpandAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResultExpandAll.Click
        Call C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridResultView, True)
    End Sub

    Private Sub tsbResultCollapseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbResultCollapseAll.Click
        Call C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridResultView, True)
    End Sub

#End Region

#End Region

#Region " Tasks Tab Handlers "

    Private Sub legTasks_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles legTasks.KeyUp
        If e.KeyCode = Keys.Delete Then
            ' The Delete key removes the selected tasks.
            RemoveSelectedTasks()
        End If
    End Sub

    Private Sub legTasks_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles legTasks.MouseMove
        ' Check if mouse is over a log entry.
        Dim ent As LogEntry = legTasks.EntryAt(e.Location)

        ' If so, show associated entity.
        Dim s As String = Nothing
        ' The tooltip shows the type and ID of the entity tagged on the entry under the cursor.
        ' Nothing is shown when the cursor is off an entry or the tag is not an Entity.
        If ent IsNot Nothing Then
            Dim associatedEntity As Entity = TryCast(ent.Tag, Entity)
            If associatedEntity IsNot Nothing Then s = associatedEntity.GetTypeAndIDString()
        End If

        ' The tooltip is set only when its text changes, rather than on every mouse move.
        If Me.toolTip.GetToolTip(legTasks) <> s Then Me.toolTip.SetToolTip(legTasks, s)
    End Sub

    Private Sub itemViewErrors_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles itemViewErrors.CheckStateChanged
        If itemViewErrors.Checked Then
            ' The Errors tab is inserted at index 0 so it stays first; the Contains check prevents
            ' adding it twice.
            If Not cdtBottom.TabPages.Contains(cdtpErrors) Then
                cdtBottom.TabPages.Insert(0, cdtpErrors)
            End If
        Else
            cdtBottom.TabPages.Remove(cdtpErrors)
        End If
        ' The bottom tab control is hidden when both tabs are turned off.
        cdtBottom.Visible = cdtBottom.TabPages.Count > 0
    End Sub

    Private Sub itemViewTasks_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles itemViewTasks.CheckStateChanged
        If itemViewTasks.Checked Then
            If Not cdtBottom.TabPages.Contains(cdtpTasks) Then
                ' The Tasks tab is appended at the end, after Errors if that tab is shown.
                cdtBottom.TabPages.Add(cdtpTasks)
            End If
        Else
            cdtBottom.TabPages.Remove(cdtpTasks)
        End If
        ' Same visibility rule as in the Errors handler.
        cdtBottom.Visible = cdtBottom.TabPages.Count > 0
    End Sub

#End Region

#End Region
End Class
