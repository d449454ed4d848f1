Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports Common.GUI
Imports Common.GUI.Collections
Imports Common.GUI.Util
Imports Common.Application
Imports Common.Serialization
Imports Common.Wizard.GUI
Imports MDT.UtilFuncs
Imports Common.Logging
Imports Common.Application.GUI
Imports Common.Application.GUI.Util
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports DRANONO
Imports DRANONO.GUI
Imports DRANONO.GUI.Collections
Imports DRANONO.GUI.Util
Imports DRANONO.UtilFuncs

Partial Public Class frmMDT
    Inherits frmNavBaseWithTasks

#Region "Message Managers"

#End Region

#Region "Class Data"

#Region " Designer-Bound "

#End Region

#Region " Wizard Tree Entries "

#End Region

#Region " Progress/Results View Items "

    ' This variable is used to control whether the state of the run record items is checked.

#End Region

#Region " File Data "

    ' Holds the full path to the file currently being worked with.

    ' Holds the format of the file currently being worked with.  This doesn't necessarily imply that the format was
    ' determined from the file extension.

#End Region

#Region " General "

    ' This variable helps with closing of appropriate things when the save within them is completed.

    ' Holds a reference to the tabbed control used for defining whether the microgrid capability is islanding or not,
    ' and islanding with support power grid, etc.

    ' The tabs on the sizing mode changer.

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Sets which checks are needed, including the checks of the run records and the tasks.
    ''' </summary>
    Protected Overloads WriteOnly Property NeedsChecks(Optional ByVal undo As Boolean = False,
                                                       Optional ByVal [error] As Boolean = True,
                                                       Optional ByVal save As Boolean = True,
                                                       Optional ByVal records As Boolean = False,
                                                       Optional ByVal tasks As Boolean = False) As Boolean
        Set(ByVal value As Boolean)
            ' The base call always gets False for its task flag. Tasks and records are requested
            ' here only when their own arguments are True. By default the error and save checks
            ' are requested, while undo, records and tasks are not.
            MyBase.NeedsChecks(undo, [error], save, False) = value
            If records Then
                NeedsRecordsCheck = value
            End If
            If tasks Then
                NeedsTaskCheck = value
            End If
        End Set
    End Property

#End Region

#Region "Methods"

#Region " File Operations "

    ''' <summary>
    ''' Backs up the provided file in the expectation that it will be the file type specified in the background worker
    ''' event arguments.
    ''' </summary>
    ''' <param name="fileName">The location of the file on the harddrive to back up.</param>
    ''' <param name="format">The format that the file is expected to be.</param>
    ''' <param name="checkForChanges">Whether to back up only when there are unsaved changes.</param>
    Protected Overridable Sub BackupFile(ByVal fileName As String, ByVal format As FileFormat,
                                         Optional ByVal checkForChanges As Boolean = True)
        'Enforce parameters
        If Not bgwFileOperation.IsBusy Then
            ' The argument checks run only when the worker is idle. A call made during another
            ' file operation returns without a backup and without an exception.
            If String.IsNullOrEmpty(fileName) Then
                Throw New ApplicationError("An attempt was made to backup the current file at a time when no " &
                                           "file name is known.")
            End If
            If format Is Nothing Then
                Throw New ApplicationError("An attempt was made to backup the current file at a time when no file " &
                                           "format is known.")
            End If

            ' Passing checkForChanges as False forces a backup even when nothing is unsaved.
            If (Not checkForChanges) OrElse NeedsFileSave Then
                Try
                    'Create the backup file
                    Dim backupFileName As String = Driver.MakeFullBackupFileName(fileName)
                    Dim opData As New FileOperationData(backupFileName, "SAVE INPUT", format, FileOperation.Backup)
                    ' The toolbars, menus, navigation bar and progress grid are disabled before
                    ' the worker starts, so no edit or second file operation can begin during
                    ' serialization. This method does not re-enable them.
                    tsMain.Enabled = False
                    msMain.Enabled = False
                    tsSolver.Enabled = False
                    nbMain.Enabled = False
                    gridProgressView.Enabled = False

                    ' RunWorkerAsync throws if the worker is busy. The IsBusy check above keeps a
                    ' second operation from starting.
                    bgwFileOperation.RunWorkerAsync(opData)

                    sspbProgress.Style = ProgressBarStyle.Blocks
                    sslStatusDat.Text = "Backing up File"
                Catch ex As Exception
                    If MMSaveFailed.WillShow Then
                        MMSaveFailed.HeaderText = "Backing up to file """ & fileName & """ resulted in the following messages:"
                        MMSaveFailed.Show(MakeErrorLog("An exception of type " & ex.GetType().FullName &
                                                      " occurred when attempting to backup file """ & fileName &
                                                      """ reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) &
                                                      """.  No backup file was created."))
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the current data to the currently loaded file.
    ''' </summary>
    ''' <remarks>The current file information is saved to the MRU list if successful.</remarks>
    Protected Overridable Sub SaveFile(Optional ByVal whatKind As Object = "SAVE INPUT")
        'Enforce parameters
        If Not bgwFileOperation.IsBusy Then
            ' With no current file, saving falls back to the Save As dialog.
            If String.IsNullOrEmpty(_currFile) Then
                SaveFileAs(_currFile, whatKind)
            Else
                SaveFile(_currFile, _currFmt, whatKind)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Method to save the current open file with the provided file name. If this is a specs file, then save the file
    ''' name. If file name is Nothing, do nothing.
    ''' </summary>
    ''' <remarks>If the file could not be saved the current file format information remains unchanged.</remarks>
    Protected Overridable Sub SaveFile(ByVal fileName As String, ByVal format As FileFormat,
                                       Optional ByVal whatKind As Object = "SAVE INPUT")
        ' When the worker is busy, this overload does nothing, including skipping the argument
        ' checks and the flag updates in Finally.
        If Not bgwFileOperation.IsBusy Then
            'Enforce parameters
            If String.IsNullOrEmpty(fileName) Then
                Throw New ApplicationError("An attempt was made to save the current file at a time when no file name is known.")
            End If
            If format Is Nothing Then
                Throw New ApplicationError("An attempt was made to save the current file at a time when no file format is known.")
            End If

            Try
                Dim opData As New FileOperationData(fileName, whatKind, format, FileOperation.Save)

                tsMain.Enabled = False
                msMain.Enabled = False
                tsSolver.Enabled = False
                nbMain.Enabled = False
                gridProgressView.Enabled = False

                bgwFileOperation.RunWorkerAsync(opData)

                sspbProgress.Style = ProgressBarStyle.Blocks
                sslStatusDat.Text = "Saving File"
            Catch ex As Exception
                If MMSaveFailed.WillShow Then
                    MMSaveFailed.HeaderText = "Saving to file """ & fileName & """ resulted in the following messages:"
                    MMSaveFailed.Show(MakeErrorLog("An exception of type " & ex.GetType().FullName &
                                                  " occurred when attempting to save file """ & fileName &
                                                  """ reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) &
                                                  """.  No file was saved."))
                End If
            Finally
                ' The save and error checks are requested whether the worker started or failed to
                ' start.
                NeedsSaveCheck = True
                NeedsErrorCheck = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the current data to a file providing it a name.
    ''' </summary>
    ''' <param name="initName">
    ''' The file name to provide to the initialize the save as dialog with.  See Remarks.
    ''' </param>
    ''' <remarks>
    ''' After provided initName is used, the currFile information isn't updated. Only when the file successfully
    ''' saved through the save file event does the current file information get updated.</remarks>
    Protected Overridable Sub SaveFileAs(Optional ByVal initName As String = "", Optional ByVal whatKind As Object = "SAVE INPUT")
        If Not bgwFileOperation.IsBusy Then
            Using sfd As New SaveFileDialog

                If String.IsNullOrEmpty(initName) Then
                    sfd.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                End If
                sfd.FileName = initName
                Dim fmtList As FileFilterGroupMap = FileFormatManager.CreateFilterMap(whatKind)
                sfd.Filter = fmtList.Filter
                ' GetExtension returns an empty string for a name without an extension. The
                ' lower-casing matches the case used when the chosen file is looked up below.
                Dim fInfoGroup As FileFormatGroup = FileFormatManager.GetGroup(whatKind, IO.Path.GetExtension(initName).ToLower())
                ' Groups.IndexOf is zero-based and FilterIndex is one-based; for example, a group
                ' at index 2 selects filter 3.
                sfd.FilterIndex = fmtList.Groups.IndexOf(fInfoGroup) + 1
                sfd.AddExtension = True

                If sfd.ShowDialog(Me) = DialogResult.OK Then

                    Dim fIndex As Integer = sfd.FilterIndex
                    ' Converts the one-based FilterIndex back to a zero-based group index.
                    Dim fGroup As FileFormatGroup = fmtList.Groups(fIndex - 1)

                    Dim selFile As String = sfd.FileName
                    Dim selFileExt As String = IO.Path.GetExtension(selFile).ToLower()
                    ' A typed extension outside the chosen filter group is replaced with the
                    ' group's first extension; for example, with ".x" listed first, "site.txt"
                    ' becomes "site.x". Groups with no extensions keep the name as typed.
                    If fGroup.Extensions.Count > 0 AndAlso Not (fGroup.Extensions.Contains(selFileExt)) Then
                        selFileExt = fGroup.Extensions(0)
                        selFile = IO.Path.ChangeExtension(selFile, selFileExt)
                    End If

                    ' Get the file format...
                    Dim selFmt As FileFormat = fGroup.GetFileFormat(IO.Path.GetExtension(selFile).ToLower())

                    'Set the data directory of the solver as it will fail to save if it hasn't been set.
                    If Driver.INSTANCE.Solver IsNot Nothing Then
                        ' The solver's data directory is pointed at the target folder before the
                        ' save. OnFileSaved resets it from the current file if the save reports
                        ' errors.
                        Driver.INSTANCE.Solver.DataDirectory = IO.Path.GetDirectoryName(selFile)
                    End If

                    ' Save the file as requested...
                    SaveFile(selFile, selFmt, whatKind)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Overridden OnFormClosing.
    ''' </summary>
    ''' <param name="e">The <see cref="System.Windows.Forms.FormClosingEventArgs" />.</param>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        If Not (e.Cancel) Then

            ' Cannot close if we are working with a file already.
            If bgwFileOperation.IsBusy Then
                ' A running file operation blocks closing outright, with no option to override.
                MsgBox("There is a file save, load, or backup operation in progress.  " &
                       "The application cannot be shut down until that operation completes.",
                       , "Save/Load in Progress")
                e.Cancel = True
                Return
            End If

            ' CurrentSolver prefers the last run started through this form over the driver's
            ' solver.
            Dim runRunning As Boolean = CurrentSolver IsNot Nothing AndAlso CurrentSolver.IsRunning
            Dim unsavedChanges As Boolean = False
            ' The default of No means that with no unsaved changes the No branch runs without any
            ' prompt.
            Dim msgResult As MsgBoxResult = MsgBoxResult.No

            ' If we are working with a file...
            unsavedChanges = myDriver.HasUnserializedSiteChanges() OrElse myDriver.HasUnserializedSolverChanges() OrElse
                             myDriver.HasUnserializedParamStudyChanges() OrElse myDriver.HasUnserializedPRMChanges()

            ' Answering Yes to either solver prompt does not discard anything: when changes are
            ' unsaved, the save prompt below is still shown and can still save or cancel.
            If runRunning AndAlso unsavedChanges Then
                e.Cancel = MsgBox("There is a running solver and unsaved changes.  Do you wish to close and abort the solver and lose these changes?",
                                  MsgBoxStyle.YesNo, "MDT - Running Solver") = MsgBoxResult.No
            ElseIf runRunning Then
                e.Cancel = MsgBox("There is a running solver.  Do you wish to close and abort the solver?",
                                  MsgBoxStyle.YesNo, "MDT - Running Solver") = MsgBoxResult.No
            End If

            If Not e.Cancel Then

                If unsavedChanges Then
                    msgResult = MsgBox("There are unsaved changes. Do you wish to save these changes before closing?",
                                       MsgBoxStyle.YesNoCancel, "MDT - Unsaved Changes")
                End If

                Select Case msgResult

                    Case MsgBoxResult.Yes

                        ' The close is cancelled and the save runs asynchronously. OnFileSaved
                        ' calls Close again only after an input save with no errors, which passes
                        ' through this method a second time. If no file name is known, SaveFile
                        ' opens the Save As dialog first.
                        _shutDownAfterSave = True
                        e.Cancel = True
                        SaveFile()
                        If Not bgwFileOperation.IsBusy Then
                            _shutDownAfterSave = False
                        End If
                    Case MsgBoxResult.No

                        _changesNotWanted = True
                        PerformFileCloseOperations(True, False)
                    Case MsgBoxResult.Cancel

                        e.Cancel = True
                End Select

                ' Clear the Message Board.
                If Not (e.Cancel) Then
                    ' The message board is cleared only when the close actually goes ahead.
                    SOLLENIX.FrontEnd.Managed.MMessageBoard.Clear()
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' A quick way to handle what needs to happen when a file is successfully saved.
    ''' </summary>
    ''' <param name="opData">The data for saving operation.</param>
    ''' <param name="errLog">The error log from the operation.</param>
    Protected Overridable Sub OnFileSaved(ByVal opData As FileOperationData, ByVal errLog As Log)

        ' If we actually saved an input file and there were no NON-FATAL errors, go ahead and update the current file
        ' info and start tracking the file as needing a save.
        If opData.DataType.ToString().Contains("INPUT") AndAlso Not errLog.HasErrors Then

            ' Set the tracking variables to the correct information.
            Driver.ClearBackupFiles(_currFile)
            ' Backups are cleared for the previous file name before it is replaced, so this must
            ' stay ahead of the assignment below. After a Save As, the backups of the old name are
            ' removed.
            _currFile = opData.FileName
            _currFmt = opData.FileFormat

            ' Manage the form title.
            ManageFormTitle()
        End If

        ' If there were errors, restore the data directory of the solver.
        If errLog.HasErrors Then

            ' Set the data directory of the solver to that of the current directive's file.
            Dim dataDir As String = (If(String.IsNullOrEmpty(_currFile), ".\", IO.Path.GetDirectoryName(_currFile)))
            ' Resets the directory changed by SaveFileAs to the folder of the file still in use,
            ' or ".\" when no file is loaded.
            If Driver.INSTANCE.Solver IsNot Nothing Then
                Driver.INSTANCE.Solver.DataDirectory = dataDir
            End If
        End If

        ' Display messages for the operation...
        If Not errLog.IsEmpty AndAlso MMSaveFailed.WillShow Then
            ' Messages are shown for warnings too, not only for errors.
            MMSaveFailed.HeaderText = "Saving to file """ & opData.FileName & """ resulted in the following messages:"
            MMSaveFailed.Show(errLog)
        End If

        ' If the file was saved with no errors at all...
        If opData.DataType.ToString().Contains("INPUT") AndAlso Not errLog.HasErrors Then

            ' .. add the file to the MRU list.
            AddMRUItem(opData.FileName)

            ' If we wanted to close the file after the save, close it up.
            If _closeAfterSave Then
                ' The flag is cleared only after a successful input save, so a failed save leaves
                ' the pending close in place.
                CloseFile()
                _closeAfterSave = False
            End If

            If _shutDownAfterSave Then
                Me.Close()
            End If
        End If
        _shutDownAfterSave = False
    End Sub

    ''' <summary>
    ''' Happens when a file is successfully loaded.
    ''' </summary>
    ''' <param name="opData">The data for the loading operation.</param>
    ''' <param name="errLog">The error log from the operation.</param>
    Protected Overridable Sub OnFileLoaded(ByVal opData As FileOperationData, ByVal errLog As Log)

        ' If we successfully opened the input file...
        If opData.DataType.ToString().Contains("INPUT") AndAlso Not errLog.HasErrors Then

            ' Store the current file info.
            _currFile = opData.FileName
            _currFmt = opData.FileFormat

            ' Update the file load location.
            AddMRUItem(_currFile)

            ' Change the form title.
            ManageFormTitle()

            ' Update the empty MRU list item if necessary
            ManageMRUListSeparator()
            NeedsErrorCheck = True

            ' Set the data directory of the solver to that of the current directive's file.
            If Driver.INSTANCE.Solver IsNot Nothing Then
                ' Solver file paths are resolved relative to the folder of the loaded input file.
                Driver.INSTANCE.Solver.DataDirectory = IO.Path.GetDirectoryName(_currFile)
            End If

            ' Show the input tree.
            nbMain.SelectedButton = nbpInput.Button

            ' Select the proper current item.
            If _fileLoadEnt IsNot Nothing Then
                ' A stored load-profile entry takes priority over the microgrid list.
                wgInput.CurrentEntry = _fileLoadEnt
            ElseIf tcMode.SelectedTab Is tpIslanded Then

                Dim islMG As Microgrid = Driver.INSTANCE.Site.Microgrids.FirstOrDefault()
                ' The microgrid list is selected only in islanded mode and only when the first
                ' microgrid has content.
                If (islMG IsNot Nothing) AndAlso (Not islMG.IsEmpty) Then
                    wgInput.CurrentEntry = _mgListEnt
                End If

                NeedsSpaceSizeLabelUpdate = True
            End If
            ' The file just read (warnings and all), its data directory and what showing it sets
            ' are the saved state, so the model counts as unchanged until the user edits it.
            With Driver.INSTANCE
                .MarkSiteSerialized() : .MarkSolverSerialized() : .MarkMSCSerialized()
                .MarkParamStudySerialized() : .MarkPRMSerialized() : .MarkWNTRSerialized()
            End With

        ElseIf opData.DataType.ToString().Contains("OUTPUT") Then

            ' Show the output file viewer button on the navigation bar.
            ManageResultViewerButton()

            ' Request the error and run record checks.
            NeedsChecks(save:=False, records:=True) = True

            ' Show the loaded results.
            nbMain.SelectedButton = nbpResults.Button
        End If

        ' Update whether the user wants us to show load errors and warnings.
        MMOpenFailed.WillShow = My.Settings.ShowFileLoadErrors

        ' If we were supposed to show errors and the log is not empty, then show errors...
        If Not errLog.IsEmpty AndAlso MMOpenFailed.WillShow Then

            ' Inform the user as to any errors.
            CompressInputLog(errLog)
            ' Only file loads compress the log before showing it; imports show it unchanged.
            MMOpenFailed.HeaderText = "Opening file """ & opData.FileName & """ resulted in the following messages:"
            ' WillShow is reloaded from the user setting before every load, and the user's
            ' check-box answer is written back afterwards.
            MMOpenFailed.Show(errLog)

            ' Update the user settings with their response to whether or not to show errors again.
            My.Settings.ShowFileLoadErrors = MMOpenFailed.WillShow
        End If

        ' Conditionally resave the user setting ShowFileLoadErrors.
        My.Settings.ShowFileLoadErrors = MMOpenFailed.WillShow

        ' If the file is loading was from the MRU list, make certain to remove entry from recently used files
        ' list if the file no longer exists or is unable to be opened unless the user elects to keep the entry.
        If _usingMRU Then

            Dim removeMRU As Boolean = False

            ' If a file no longer exists or couldn't be opened properly, ask the user if they want to remove
            ' the item from the MRU list and delete it if they select 'yes'.
            If errLog.HasErrors Then
                ' The removal prompt appears only when the load reported errors. A load that
                ' succeeded, or failed with only warnings, keeps the entry.
                removeMRU = MsgBox("Would you like to remove """ & opData.FileName & """ from the recent files list?",
                                          MsgBoxStyle.YesNo, "Open Failed") = MsgBoxResult.Yes
            End If

            If removeMRU Then
                MRUList.MRURemoveItem(opData.FileName)
            End If

            ' The flag is reset so that later opens from the dialog are not treated as recent-list
            ' opens.
            _usingMRU = False
        End If

        NeedsTaskCheck = True
    End Sub

    ''' <summary>
    ''' Happens when a file is successfully imported.
    ''' </summary>
    ''' <param name="opData">The data for the import operation.</param>
    ''' <param name="errLog">The error log from the operation.</param>
    Protected Overridable Sub OnFileImported(ByVal opData As FileOperationData, ByVal errLog As Log)

        ' If we successfully imported files of the given types without fatal errors...
        If opData.DataType.ToString().Contains("INPUT") AndAlso Not errLog.HasErrors Then

            NeedsErrorCheck = True

            ' Show the input tree.
            nbMain.SelectedButton = nbpInput.Button

            ' Select the proper current item.
            If _fileLoadEnt IsNot Nothing Then
                wgInput.CurrentEntry = _fileLoadEnt
            ElseIf tcMode.SelectedTab Is tpIslanded Then

                ' Update the wizard entry to be the archive microgrids since we imported something that updated
                ' the site basically (microgrids or profiles).
                Dim islMG As Microgrid = Driver.INSTANCE.Site.Microgrids.FirstOrDefault()
                ' AndAlso binds tighter than OrElse, so a water-format import selects the
                ' microgrid list even when there is no first microgrid or it is empty.
                If (islMG IsNot Nothing) AndAlso (Not islMG.IsEmpty) OrElse Driver.IsWaterFormat(opData.FileFormat) Then
                    wgInput.CurrentEntry = _mgListEnt
                End If

                NeedsSpaceSizeLabelUpdate = True
            End If

        End If

        ' Update whether the user wants us to show load errors and warnings.
        MMOpenFailed.WillShow = My.Settings.ShowFileLoadErrors

        ' If we were supposed to show errors and the log is not empty, then show errors...
        If Not errLog.IsEmpty AndAlso MMOpenFailed.WillShow Then

            ' Inform the user as to any errors.
            MMOpenFailed.HeaderText = "Importing file """ & opData.FileName & """ resulted in the following messages:"
            MMOpenFailed.Show(errLog)

            ' Update the user settings with their response to whether or not to show errors again.
            My.Settings.ShowFileLoadErrors = MMOpenFailed.WillShow
        End If

        ' Conditionally resave the user setting ShowFileLoadErrors.
        My.Settings.ShowFileLoadErrors = MMOpenFailed.WillShow

        NeedsTaskCheck = True
    End Sub

#End Region

#Region " Form Support "

    ''' <summary>
    ''' Manages the form title for the main MDT application to include the name of the loaded file.
    ''' </summary>
    Protected Overloads Function ManageFormTitle() As String
        Return MyBase.ManageFormTitle(_currFile, 150, True, True, False)
    End Function

#End Region

#Region " Input Validation "

    ''' <summary>
    ''' Validates that the input resolves are all consistent with the current set of inputs.
    ''' </summary>
    ''' <param name="rr">The run record to validate.</param>
    ''' <param name="errLog">An existing log to which to add the messages.</param>
    ''' <returns>The error log, created if not given.</returns>
    Protected Function CheckRunRecordInputs(ByVal rr As InProgressRunRecord, Optional ByVal errLog As Log = Nothing) As Log

        ' Use a validated log.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' For each results set...
        For Each res As SolverRunInfo In rr.SolverRunInfos

            ' Check for sizing mode.
            If (AnalysisMode = Driver.AnalysisTypeEnum.SIZING) AndAlso (Not (res.Site.NonGUIDEquals(myDriver.Site))) Then
                ' Input mismatches are reported only in sizing-only and microgrid-sizing modes;
                ' other modes add nothing. Each mismatching run adds its own entry.
                errLog.AddEntry(LogCategories.Information, "The input associated with the results of """ &
                                res.StringID & """ does Not exactly match the current input.  The " &
                                "results can still be viewed but you should be aware that they may " &
                                "Or may Not agree with results obtained using the current input " &
                                "depending on the nature of the differences.", Nothing)
            End If

            ' Check for microgrid sizing mode.
            If (AnalysisMode = Driver.AnalysisTypeEnum.SIZING) AndAlso
                (Not (res.MicrogridSizingCapability.NonGUIDEquals(myDriver.MicrogridSizingCapability))) Then
                errLog.AddEntry(LogCategories.Information, "The input associated with the results of """ &
                                res.StringID & """ does Not exactly match the current input.  The " &
                                "results can still be viewed but you should be aware that they may " &
                                "Or may Not agree with results obtained using the current input " &
                                "depending on the nature of the differences.", Nothing)
            End If
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Validates that the input resolves are all consistent with the current set of inputs.
    ''' </summary>
    ''' <param name="errLog">An existing log to which to add the messages.</param>
    ''' <returns>The error log, created if not given.</returns>
    Protected Function CheckAllRunRecordInputs(Optional ByVal errLog As Log = Nothing) As Log

        ' Use a validated log.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' For each results set...
        For Each rr As InProgressRunRecord In _inProgRunRecords
            ' All records write into the same log, so one report covers every in-progress run.
            CheckRunRecordInputs(rr, errLog)
        Next

        ' Return the log.
        Return errLog
    End Function

#End Region

#Region " Menu Strip "

    ''' <summary>
    ''' Handles when a MRU item is clicked.  Opens the MRU file clicked on.
    ''' </summary>
    Protected Overrides Sub OnMRUMenuItemClick(fPath As String)
        ' The flag must be set before OpenFile so that OnFileLoaded can offer to remove a failing
        ' entry.
        _usingMRU = True
        OpenFile(New String() {fPath}, Nothing, "OPEN INPUT")
    End Sub

    ''' <summary>
    ''' Handles when the user wants to edit the specifications.
    ''' </summary>
    ''' <param name="e">An empty event argument.</param>
    Protected Overridable Sub OnEditSpecs(e As EventArgs)

        ' Initialize variables of the procedure
        Dim uStack As New UndoStack()
        Dim dbOnlySaver As New SpecDBOnlySaver()

        ' Show the resource manger form.
        Dim dgOut As DialogResult
        Using sw As New frmSpecWizardMain(New SubformUtilities(uStack, dbOnlySaver, Nothing, Nothing, _uiConfig))
            Dim undoWasEnabled As Boolean = myUndoStack.Enabled
            ' The main undo stack is disabled while the wizard runs, and its changes are recorded
            ' in the wizard's own stack. Finally restores the stack even if the dialog throws.
            myUndoStack.Enabled = False
            Try
                dgOut = sw.ShowDialog()
            Finally
                myUndoStack.Enabled = undoWasEnabled
            End Try
        End Using

        ' If the user selects OK, merge the undo. Else if, user selects ignore
        ' changes, then ignore the changes made. Else if user selects cancel, then 
        ' discard any changes made (default case).
        If (dgOut <> DialogResult.Ignore) Then

            'Merge the undos of the form.
            uStack.ClearRedos()

            ' Every result except Ignore, including Cancel, merges the wizard's history. Redos are
            ' cleared first so they never reach the main stack.
            Me.UndoStack.Merge(uStack)
        End If

        ' Start the process of checking data review items.
        NeedsChecks(records:=False, [error]:=True, save:=True) = True
    End Sub

    ''' <summary>
    ''' Verify whether the error log has errors contained within it or warnings.
    ''' </summary>
    ''' <param name="errs">The error log being checked.</param>
    ''' <param name="lmm">The <see cref="LogMessageManager" /> to use with this run result.</param>
    ''' <param name="headerText">The header of the error dialog.</param>
    ''' <param name="errTxt">Extra error text to display if the error log has errors.</param>
    ''' <param name="warnTxt">Extra text to display if the error log only has warnings.</param>
    ''' <param name="msgTxt">Extra test at the end of the error message.</param>
    ''' <returns>True if the process can proceed. False if there is a need to cancel from the process.</returns>
    Protected Function ShowErrorReport(ByVal errs As Log, ByVal lmm As LogMessageManager, ByVal headerText As String,
                                       ByVal errTxt As String, ByVal warnTxt As String, ByVal msgTxt As String) As Boolean

        ' If the error log is empty, do nothing.
        If (errs.IsEmpty) Then
            ' An empty log lets the operation proceed without showing any dialog.
            Return True
        End If

        ' Show the box under the right situation.
        Dim savedWS As Boolean = lmm.WillShow
        Dim savedCB As Boolean = errs.HasErrors
        ' A log with errors is always shown, even when the user has turned the manager off. A
        ' warning-only log is shown only if the manager would show it anyway.
        Dim showMsg As Boolean = If(savedWS, True, savedCB)

        ' If the user wants to redefine the header text, do so.
        If (headerText.Length <> 0) Then
            lmm.HeaderText = headerText
        End If

        ' If the user wants to redefine the text displayed at the bottom of the
        ' dialog, then do so.
        If (savedCB) Then

            ' Errors get a Yes/No/Cancel dialog with the caller's footer. Warnings alone get a
            ' Yes/No dialog asking whether to ignore them.
            lmm.DialogStyle = LogMessageManager.Style.YES_NO_CANCEL

            If (errTxt.Length <> 0) Then
                lmm.FooterText = errTxt
            End If
        Else
            lmm.DialogStyle = LogMessageManager.Style.YES_NO
            lmm.FooterText = "Do you wish to ignore these messages?" & (ControlChars.NewLine) & warnTxt
        End If

        ' Display the log.
        If (showMsg) Then
            lmm.Log = errs
        End If
        lmm.WillShow = showMsg

        ' The "show again" check box is offered only for warning-only logs, so errors cannot be
        ' silenced from here.
        lmm.ShowCheckBox = Not errs.HasErrors
        lmm.Show()

        ' Puts the opt-out back after an error log forced the dialog on, so one forced display
        ' does not re-enable warnings the user switched off.
        If Not savedWS Then
            lmm.WillShow = False
        End If

        ' Interpret the user's response.
        Select Case lmm.UserResponse
            Case GraphicalMessageManager.OperationResult.CANCEL
                Return False
            Case GraphicalMessageManager.OperationResult.Yes 'We got a green light to proceed.
                Return True
            Case GraphicalMessageManager.OperationResult.No 'We need to stop the current operation.
                Return False
            Case GraphicalMessageManager.OperationResult.OK 'This meant fine. Let the user proceed with the operation.
                Return True
            ' Only Yes and OK let the operation go on; any other or unset response stops it.
            Case Else
                Return False
        End Select
    End Function

#End Region

#Region " Solver/Simulation "

    ''' <summary>
    ''' Enables/Disables the <see cref="tsbRun"/>, <see cref="tsbStop"/>, and <see cref="tsbPause"/> buttons as needed.
    ''' </summary>
    Protected Sub ManageSimButtons()
        ManagePauseSimButton()
        ManageRunSimButton()
        ManageStopSimButton()
    End Sub

    ''' <summary>
    ''' Enables/Disables the solver editing items.
    ''' </summary>
    Protected Function ManageEditSolverItems() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Enables/Disables the <see cref="tsbRun"/> Button
    ''' </summary>
    Protected Function ManageRunSimButton() As Boolean
        ' Run is enabled only when there is a solver and it is not running.
        Dim enabled As Boolean = (CurrentSolver IsNot Nothing AndAlso Not CurrentSolver.IsRunning)
        tsbRun.Enabled = enabled
        Return enabled
    End Function

    ''' <summary>
    ''' Enables/Disables the <see cref="tsbPause"/> Button
    ''' </summary>
    Protected Function ManagePauseSimButton() As Boolean
        Dim solver As SolverInterface = CurrentSolver
        ' Pause needs a running solver that has not been cancelled.
        Dim enabled As Boolean = solver IsNot Nothing AndAlso solver.IsRunning AndAlso Not solver.IsCanceled
        tsbPause.Enabled = enabled
        ' The checked state shows whether the solver is paused, even while the button is disabled,
        ' and the tooltip follows that state.
        tsbPause.Checked = solver IsNot Nothing AndAlso solver.IsPaused
        tsbPause.ToolTipText = If(tsbPause.Checked, "Resume Running Solver", "Pause Running Solver")
        Return enabled
    End Function

    ''' <summary>
    ''' Enables/Disables the <see cref="tsbStop"/> Button
    ''' </summary>
    Protected Function ManageStopSimButton() As Boolean
        Dim enabled As Boolean = (CurrentSolver IsNot Nothing AndAlso CurrentSolver.IsRunning)
        tsbStop.Enabled = enabled
        Return enabled
    End Function

    ''' <summary>
    ''' Gets the <see cref="SolverInterface"/> for the operation currently being performed.
    ''' </summary>
    Protected ReadOnly Property CurrentSolver() As SolverInterface
        Get
            ' Once a run has been started through this form, that run's solver is used and the
            ' driver's solver is not consulted.
            If _currentRunInfo IsNot Nothing Then
                Return _currentRunInfo.Solver
            Else
                Return Driver.INSTANCE.Solver
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets whether or not the label that displays the size of the current input space for the simulation should be
    ''' updated.
    ''' </summary>
    ''' <value>True if the value needs updating; False otherwise.</value>
    Protected Property NeedsSpaceSizeLabelUpdate() As Boolean
        Get
            Return _needSpaceSizeLabelUpdate
        End Get
        Set(ByVal value As Boolean)
            _needSpaceSizeLabelUpdate = value
        End Set
    End Property

    ''' <summary>
    ''' Updates the number of in-progress runs appearing on the navbar button corresponding to the progress monitor
    ''' with the proper value based on the number of in-progress runs that haven't yet finished.
    ''' </summary>
    Protected Sub ManageProgressMonitorButton()

        ' Get the number of in progress run records.
        Dim inProgCount As Integer = _inProgRunRecords.Count

        ' Update the button.
        nbpProgMon.Button.Text = "Progress Monitor" & (If(inProgCount > 0, " (" & inProgCount & ")", String.Empty))

        ' With three records the text reads "Progress Monitor (3)", and with none it is the bare
        ' name. Invalidate repaints the changed button text.
        nbpProgMon.Invalidate()
    End Sub

    ''' <summary>
    ''' Gets a read-only list of all <see cref="InProgressRunRecord"/>s that are presently associated with the results
    ''' in progress and available for viewing in the progress viewer.
    ''' </summary>
    Protected ReadOnly Property InProgressRunRecords() As IList(Of InProgressRunRecord)
        Get
            Return _inProgRunRecords
        End Get
    End Property

    ''' <summary>
    ''' Gets a read-only list of all <see cref="CompletedRunRecord"/>s that are presently associated with the results
    ''' done and available for viewing in the results viewer.
    ''' </summary>
    Protected ReadOnly Property CompletedRunRecords() As IList(Of CompletedRunRecord)
        Get
            Return _completeRunRecords
        End Get
    End Property

    ''' <summary>
    ''' Creates a default <see cref="InProgressRunRecord"/> for the given view manager.
    ''' </summary>
    Protected Overridable Function CreateInProgressRunRecord(ByVal viewMgr As ResultViewManager) As InProgressRunRecord

        ' Determine which type to create and create it.
        If viewMgr.SystemOfSystems.GetType() Is GetType(Site) Then
            ' The exact-type comparison sends subclasses of Site to the MSC record branch.
            Return New InProgressSOSRunRecord(viewMgr, viewMgr.SystemOfSystems)
        Else
            Return New InProgressMSCRunRecord(viewMgr, viewMgr.SystemOfSystems)
        End If
    End Function

    ''' <summary>
    ''' Creates a default <see cref="CompletedRunRecord"/> for the given view manager.
    ''' </summary>
    Protected Overridable Function CreateCompletedRunRecord(ByVal viewMgr As ResultViewManager) As CompletedRunRecord

        ' Determine which type to create and create it.
        If viewMgr.SystemOfSystems.GetType() Is GetType(Site) Then
            ' The exact-type comparison sends subclasses of Site to the MSC record branch.
            Return New CompletedSOSRunRecord(viewMgr, viewMgr.SystemOfSystems)
        Else
            Return New CompletedMSCRunRecord(viewMgr, viewMgr.SystemOfSystems)
        End If
    End Function

    ''' <summary>
    ''' Updates the consistency of the presently tracked solver run informations using the given source data.
    ''' </summary>
    ''' <param name="ori">The source <see cref="SolverRunInfo"/> for the update operation.</param>
    Protected Overridable Sub OnRunInfoAdded(ByVal ori As SolverRunInfo)

        ' If no result view manager tracks the run yet, create one for it.
        Dim viewMgr As ResultViewManager = FindViewManager(ori)
        ' A view manager is created only when none already tracks the run, so the same run info is
        ' never added twice.
        If viewMgr Is Nothing Then
            viewMgr = New ResultViewManager()
            viewMgr.SolverRunInfos.Add(ori)
            myDriver.ResultViewManagers.Add(viewMgr)
        End If
    End Sub

    ''' <summary>
    ''' Updates the tracked in-progress run records.
    ''' </summary>
    ''' <param name="rvm">The <see cref="ResultViewManager"/> who needs a result viewer.</param>
    Protected Overridable Sub OnResultViewerAdded(ByVal rvm As ResultViewManager)

        ' A run counts as in progress only with exactly one run info whose solver has started. It
        ' counts as completed when the first run info's solver has finished.
        Dim inProgress As Boolean = (rvm.SolverRunInfos.Count = 1 AndAlso rvm.SolverRunInfos(0).Solver.IsStarted)
        Dim completed As Boolean = (rvm.SolverRunInfos.Count > 0 AndAlso rvm.SolverRunInfos(0).Solver.IsFinished)
        ' If an in-progress record already exists, the ElseIf is tried, so a finished single run
        ' also gets a completed record here. Because AndAlso binds tighter than OrElse, a manager
        ' with no run infos always gets a new completed record, even if one is already tracked.
        If inProgress AndAlso FindInProgressRunRecord(rvm) Is Nothing Then

            ' Create a new run record in the view mode...
            Dim rr As InProgressRunRecord = CreateInProgressRunRecord(rvm)
            _inProgRunRecords.Add(rr)

            ' Add the form proxies.
            rr.InsertFormProxies(gridProgressView, -1)

            ' Mark results check as being needed.
            NeedsRecordsCheck = True

            ' Show the progress monitor button.
            ManageProgressMonitorButton()

        ElseIf rvm.SolverRunInfos.Count = 0 OrElse completed AndAlso FindCompletedRunRecord(rvm) Is Nothing Then

            ' Create a new completed run record.
            Dim rr As CompletedRunRecord = CreateCompletedRunRecord(rvm)
            _completeRunRecords.Add(rr)

            ' Add the form proxies.
            rr.InsertFormProxies(gridResultView, -1)

            ' Add the appropriate handlers.
            AddCompleteViewMgrHandlers(rvm)

            ' Mark results check as being needed.
            NeedsRecordsCheck = True

            ' Show the results viewer button.
            ManageResultViewerButton()
        End If
    End Sub

#End Region

#Region " Re-Enablers for Group Changes "

    ''' <summary>
    ''' Updates all buttons and hooks that are managed on this main form.
    ''' </summary>
    Protected Overridable Sub ManageAllButtons()
        ' The deferred checks are requested first, then each group of menu and button items is
        ' updated right away.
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

    ''' <summary>
    ''' To be overridden to enable/disable MDT menu items under the edit main menu depending on the condition of the
    ''' data loaded.
    ''' </summary>
    Protected Overridable Sub ManageEditMenuItems()
        ManageEditSolverItems()
    End Sub

    ''' <summary>
    ''' To be overridden to enable/disable MDT menu items under the file main menu depending on the condition of the
    ''' data loaded.
    ''' </summary>
    Protected Overridable Sub ManageFileMenuItems()
        ManageFileCloseItems()
        ManageFileNewItems()
        ManageFileOpenItems()
        ManageSaveAsItems()
        OnManageSaveItems()
        ManageMRUListSeparator()
        ManageExitAppItem()
    End Sub

    ''' <summary>
    ''' To be overridden to enable/disable the Exit button on the file menu.
    ''' </summary>
    Protected Function ManageExitAppItem() As Boolean
        itemFileExit.Enabled = True
        Return True
    End Function

    ''' <summary>
    ''' To be overridden to enable/disable the Save File As buttons in the file menu and toolbar.
    ''' </summary>
    Protected Function ManageSaveAsItems() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' To be overridden to enable/disable the Save buttons in the file menu and toolbar.
    ''' </summary>
    Protected Overrides Sub OnManageSaveItems()
        ' The save items are enabled only while there are unsaved changes.
        Dim enabled As Boolean = NeedsFileSave
        tsbFileSave.Enabled = enabled
        itemFileSave.Enabled = enabled
    End Sub

    ''' <summary>
    ''' To be overridden to enable/disable the Open File items in the file toolbar and menu.
    ''' </summary>
    Protected Function ManageFileOpenItems() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' To be overridden to enable/disable the Close Current menu and toolbar item.
    ''' </summary>
    Protected Function ManageFileCloseItems() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' To be overridden to enable/disable the New File toolbar and menu items.
    ''' </summary>
    Protected Function ManageFileNewItems() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' To be overridden to enable/disable the Help menu items.
    ''' </summary>
    Protected Overridable Sub ManageHelpMenuItems()
    End Sub

    ''' <summary>
    ''' To be overridden to enable/disable the Tool menu items.
    ''' </summary>
    Protected Overridable Sub ManageToolsMenuItems()
    End Sub

    ''' <summary>
    ''' To be overridden to enable/disable the View menu items.
    ''' </summary>
    Protected Overridable Sub ManageViewMenuItems()
        ' Override in Implementation
    End Sub

    ''' <summary>
    ''' To be overridden to enable/disable the Windows menu items.
    ''' </summary>
    Protected Overridable Sub ManageWindowsMenuItems()
        ' Override in Implementation
    End Sub

    ''' <summary>
    ''' To be overridden to enable/disable the Results menu items.
    ''' </summary>
    Protected Overridable Sub ManageResultsMenuItems()
        ' If any selected record is still in progress, the save and remove items for the selection
        ' are disabled.
        Dim ipChecked As Boolean = False
        For Each rr As RunRecord In _checkedRunRecords
            If TypeOf rr Is InProgressRunRecord Then
                ipChecked = True
                Exit For
            End If
        Next

        itemResultsSaveSelected.Enabled = _checkedRunRecords.Count > 0 AndAlso Not ipChecked
        itemResultsLoadPrev.Enabled = True
        itemResultsRemoveSelected.Enabled = _checkedRunRecords.Count > 0 AndAlso Not ipChecked
        ' Clear and Select All depend only on the number of completed records; Load Previous is
        ' always enabled.
        itemResultsClear.Enabled = _completeRunRecords.Count > 0
        itemResultsSelectAll.Enabled = _completeRunRecords.Count > 0
    End Sub

    ''' <summary>
    ''' Manages the updating of the results viewer button on the navigation bar to show the number of results in need
    ''' of viewing.
    ''' </summary>
    Protected Sub ManageResultViewerButton()

        ' Get the number of run records for completed results.
        Dim unviewedCount As Integer = _completeRunRecords.Count

        ' Update the button.
        nbpResults.Button.Text = "Results Viewer" & (If(unviewedCount > 0, " (" & unviewedCount & ")", String.Empty))

        ' With two records the text reads "Results Viewer (2)", and with none it is the bare name.
        ' Invalidate repaints the changed button text.
        nbpResults.Invalidate()
    End Sub

#End Region

#Region " Handlers for Sim "

    ''' <summary>
    ''' When clicking run.
    ''' </summary>
    Protected Overridable Sub OnRun()

        ' Set run time counters.
        sspbProgress.Style = ProgressBarStyle.Marquee
        ' A marquee bar is used during solver runs, while file operations use a block style.
        ' Starting the timer here begins the run-time count, which nothing in this method stops.
        sslStatusDat.Text = "Running"
        timerRunTime.Start()

    End Sub

#End Region

#Region " Check Manager for Records "

    ''' <summary>
    ''' Gets/Sets whether the state of the <see cref="InProgressRunRecord"/>s and the corresponding display in the
    ''' progress monitor needs to be updated.
    ''' </summary>
    Protected Property NeedsRecordsCheck() As Boolean
        Get
            Return _needRecordsCheck
        End Get
        Set(value As Boolean)
            _needRecordsCheck = value
        End Set
    End Property

#End Region

#End Region

End Class
