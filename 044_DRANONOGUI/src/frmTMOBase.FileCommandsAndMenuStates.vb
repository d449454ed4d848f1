Option Strict On
Option Explicit On
Option Infer Off

Imports PerformanceComponent
Imports PerformanceComponent.GBV
Imports PerformanceComponent.MOPSO
Imports PerformanceComponent.PCE
Imports PerformanceComponent.Updating

Imports SOLLENIX.Framework
Imports SOLLENIX.FrontEnd.Managed

Imports System
Imports System.Collections.Generic
Imports System.Numerics
Imports System.Windows.Forms

Imports DRANONO
Imports DRANONO.Testing.TestFuncs

Imports Common.Collections
Imports Common.Collections.GUI
Imports Common.Common_Functions
Imports Common.CustomControls.GUI
Imports Common.Events
Imports Common.Events.GUI
Imports Common.Exceptions
Imports Common.Exceptions.GUI
Imports Common.GUI.Util
Imports Common.Identifiers
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Serialization
Imports Common.Util
Imports Common.Util.UtilFuncs


Partial Public Class frmTMOBase
    Inherits Common.Application.GUI.frmNavSubforms

    ''' <summary>
    ''' Saves a new file with a given name and type.  If the file already exists,
    ''' the user is be prompted if he would like to save over it.  This is the only
    ''' safe means of allowing the user to save the file with a new name or type
    ''' since the user can be prompted to save over an older file.  This is also
    ''' the only means of creating a new file from an old one, since SaveFile does
    ''' not change the current file path, but rather only updates it.
    ''' </summary>
    ''' <param name="initName"> This parameter gives the initial full path name to use for the save file. If this value
    ''' is an empty string, the control will default to the current file path or (if the current file is blank) it will give a blank name
    ''' in the current directory (i.e. no path). </param>
    ''' <param name="whatKind"> This value is the type of file to be saved.  In acceptable formats for this parameter
    ''' include: "INPUT", "SAVE INPUT", "OUTPUT" or "SAVE OUTPUT".  The filtering option selected will default to
    ''' the value provided here.</param>
    Protected Overridable Sub SaveFileAs(Optional ByVal initName As String = "", Optional ByVal whatKind As Object = "SAVE INPUT")
        ' While a file operation is running, the request is ignored without any message.
        If Not (Me.bgwFileOperation.IsBusy) Then
            Using sfd As New SaveFileDialog
                ' My Documents is the default. The solver's data directory is only tried for
                ' "SAVE OUTPUT" when no initName is given.
                Dim initDir As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments

                If String.IsNullOrEmpty(initName) Then
                    If whatKind Is "SAVE OUTPUT" AndAlso myApp.Solver IsNot Nothing Then
                        initDir = ResolveEnvironmentVariables(myApp.Solver.DataDirectory)
                        ' If the data directory resolves to an empty string, the dialog falls
                        ' back to My Documents.
                        If String.IsNullOrEmpty(initDir) Then initDir = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                    End If
                    ' When initName is given, only FileName is set and InitialDirectory is
                    ' left alone.
                    sfd.InitialDirectory = initDir
                End If
                sfd.FileName = initName

                Dim filterMap As FileFilterGroupMap = Me.FileFormatManager.CreateFilterMap(whatKind)
                sfd.Filter = filterMap.Filter
                Dim origGroup As FileFormatGroup = Me.FileFormatManager.GetGroup(whatKind, System.IO.Path.GetExtension(initName))
                ' FileDialog.FilterIndex is 1-based, so the 0-based group position gets one
                ' added. If origGroup is not in the map, IndexOf gives -1 and the index
                ' becomes 0.
                sfd.FilterIndex = filterMap.Groups.IndexOf(origGroup) + 1
                sfd.AddExtension = True

                If sfd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim filterIndx As Integer = sfd.FilterIndex
                    ' This converts the 1-based FilterIndex back to a 0-based group. For
                    ' example, the third filter in the list maps to Groups(2).
                    Dim extGroup As FileFormatGroup = filterMap.Groups(filterIndx - 1)
                    Dim extension As String

                    ' Attempt to fix any issues with the file name not being consistent
                    ' with the selected file type and make sure it is OK to write the file.
                    Dim fileName As String = sfd.FileName
                    extension = System.IO.Path.GetExtension(fileName)
                    ' A typed extension that is not in the chosen group is replaced by the
                    ' group's first extension. For example, "run.txt" saved under a group
                    ' listing ".jif" first becomes "run.jif". A group with no extensions
                    ' leaves the name untouched.
                    If extGroup.Extensions.Count > 0 AndAlso Not extGroup.Extensions.Contains(extension) Then
                        extension = extGroup.Extensions(0)
                        fileName = System.IO.Path.ChangeExtension(fileName, extension)
                    End If

                    ' The format is looked up from the possibly corrected name, so it matches
                    ' the extension that will actually be written.
                    Dim fmt As FileFormat = extGroup.GetFileFormat(System.IO.Path.GetExtension(fileName))
                    SaveFile(fileName, fmt, whatKind)
                End If
            End Using
        End If
    End Sub
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' The base handler runs first and may already cancel. The prompts below are shown only
        ' if it did not.
        MyBase.OnFormClosing(e)
        If Not (e.Cancel) Then
            Dim solverRunning As Boolean = (myApp.Solver IsNot Nothing AndAlso myApp.Solver.IsRunning)
            Dim unsavedChanges As Boolean = (myApp.HasUnserializedSOSChanges() OrElse myApp.HasUnserializedSolverChanges())

            ' Both conditions get one combined prompt so the user is asked only once.
            ' Answering No keeps the form open.
            If solverRunning AndAlso unsavedChanges Then
                e.Cancel = (MsgBox("There is a running solver and unsaved changes.  Do you wish to close and abort the solver and lose these changes?", MsgBoxStyle.YesNo) = MsgBoxResult.No)
            ElseIf solverRunning Then
                e.Cancel = (MsgBox("There is a running solver.  Do you wish to close and abort the solver?", MsgBoxStyle.YesNo) = MsgBoxResult.No)
            ElseIf unsavedChanges Then
                e.Cancel = (MsgBox("There are unsaved changes. Do you wish to close and lose these changes?", MsgBoxStyle.YesNo, "Unsaved Changes") = MsgBoxResult.No)
            End If

            If Not e.Cancel Then
                ' CancelAsync only requests cancellation. The solve worker has to notice the
                ' request itself.
                bgwExecuteSolve.CancelAsync()
                timerRunTime.Stop()
                ' This discards the solver and SOS. It runs only after the user has agreed to
                ' lose unsaved changes.
                Me.PerformFileCloseOperations()
                ' Settings are saved here so flags changed during the session persist, such as
                ' ShowFileLoadErrors from the load-error dialog.
                My.Settings.Save()
            End If

            If Not e.Cancel Then
                MMessageBoard.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Should be called once a file has been saved to the disk.  It updates the current file, the form title
    ''' and the recent files list and displays the MMSaveFailed graphical message manager if the log is not empty.
    ''' </summary>
    ''' <remarks>This is a cleanup operation meant to be hooked into
    ''' by derived classes that take additional action upon determining that a file has successfully
    ''' been saved.  Since this method is called from the execution thread of a BGW, you should ensure
    ''' that your operations here are thread-safe.</remarks>
    Protected Overridable Sub OnFileSaved(ByVal opData As FileOperationData, ByVal errLog As Log)
        ' DataType is matched by substring, so both "INPUT" and "SAVE INPUT" count. Output
        ' saves leave the current file and serialized flags unchanged. A log holding only
        ' warnings still counts as a successful save.
        If opData.DataType.ToString().Contains("INPUT") AndAlso Not errLog.HasErrors() Then
            _currFile = opData.FileName
            _currFmt = opData.FileFormat
            If myApp.Solver IsNot Nothing Then
                ' The solver's data directory follows the last saved input file. SaveFileAs
                ' uses it as the starting folder for "SAVE OUTPUT".
                myApp.Solver.DataDirectory = System.IO.Path.GetDirectoryName(_currFile)
            End If
            Me.ManageFormTitle()
            ' Marking both serialized clears the unsaved-change state checked by
            ' NeedsFileSave, CloseFile and OnFormClosing.
            myApp.MarkSOSSerialized()
            myApp.MarkSolverSerialized()
        End If

        ' Warnings and messages are shown even after a successful save, unless the user has
        ' turned the dialog off.
        If Not errLog.IsEmpty AndAlso MMSaveFailed.WillShow Then
            MMSaveFailed.HeaderText = "Saving to file """ & opData.FileName & """ resulted in the following messages:"
            MMSaveFailed.Show(errLog)
        End If

        ' No matter what, if the file was an input file and it succeed then we
        ' want updated the file in the MRU list.
        If opData.DataType.ToString().Contains("INPUT") AndAlso Not errLog.HasErrors() Then
            MyBase.MRUList.MRUAddItem(opData.FileName)
        End If

        ' This is raised for every save, failed ones included. Handlers get the log to tell
        ' the outcomes apart.
        RaiseEvent FileSaveCompleted(Me, New FileOperationEventArgs(opData, errLog))
    End Sub
    ''' <summary>
    ''' Should be called once the file has been loaded from the disk. It takes care of many of the
    ''' GUI related stuff having to do with a loaded file.  If an error log is returned from the call
    ''' to the SerializerController, this method checks its content and displays
    ''' the MMOpenFailed graphical message manager if the log is not empty.
    ''' </summary>
    Protected Overridable Sub OnFileLoaded(ByVal opData As FileOperationData, ByVal errLog As Log)
        ' Only an input load with no errors replaces the current file. Output loads never
        ' change _currFile, whatever the log holds.
        If opData.DataType.ToString.Contains("INPUT") AndAlso Not errLog.HasErrors Then
            _currFile = opData.FileName
            _currFmt = opData.FileFormat
            MyBase.MRUList.MRUAddItem(_currFile)
            Me.ManageFormTitle()
            Me.ManageMRUListSeparator()
            ' New input data needs a fresh validation pass.
            Me.NeedsErrorCheck = True
            If myApp.Solver IsNot Nothing Then
                myApp.Solver.DataDirectory = System.IO.Path.GetDirectoryName(_currFile)
            End If
            Me.nbMain.SelectedButton = nbpInput.Button
            ' The bottom panel is pinned while editing input and auto-hides when results are
            ' shown.
            Me.cdtBottom.AutoHiding = False

            myApp.MarkSolverSerialized()
            myApp.MarkSOSSerialized()
        ElseIf opData.DataType.ToString.Contains("OUTPUT") Then
            Me.NeedsRecordsCheck = True
            Me.nbMain.SelectedButton = nbpResults.Button
            Me.cdtBottom.AutoHiding = True
            Me.ManageResultViewerButton()
        End If

        ' WillShow is read from the setting before showing and written back afterwards. A
        ' "don't show again" choice made in the dialog therefore persists across sessions.
        MMOpenFailed.WillShow = My.Settings.ShowFileLoadErrors
        If Not errLog.IsEmpty AndAlso MMOpenFailed.WillShow Then
            MMOpenFailed.HeaderText = "Opening file """ & opData.FileName() & """ resulted in the following messages:"
            MMOpenFailed.Show(errLog)
        End If
        My.Settings.ShowFileLoadErrors = MMOpenFailed.WillShow

        ' If the file was opened via Using the MRU and there was an error opening it
        ' then prompt for removal of the file from the MRU list.
        If _usingMRU Then
            Dim remove As Boolean = False
            If errLog.HasErrors Then
                remove = (MsgBox("Would you like to remove """ & opData.FileName & """ from the recent files list?", MsgBoxStyle.YesNo, "Open Failed") = MsgBoxResult.Yes)
            End If
            If remove Then
                MyBase.MRUList.MRURemoveItem(opData.FileName)
            End If
            _usingMRU = False
        End If

        ' Loaded data changes the to-do list, so the task log is rebuilt.
        ManageTaskLog()

        ' This is raised for every load, failed ones included.
        RaiseEvent FileLoadCompleted(Me, New FileOperationEventArgs(opData, errLog))
    End Sub

    ''' <summary>
    ''' Manages the graph progress viewer button depending on the number of records.
    ''' </summary>
    Protected Sub ManageResultViewerButton()
        Dim count As Integer = _completeRunRecords.Count
        ' With 3 complete records the text is "Results Viewer (3)". With none, the bare title
        ' is shown.
        nbpResults.Button.Text = "Results Viewer" & If(count > 0, " (" & CStr(count) & ")", String.Empty)
        nbpResults.Invalidate()
    End Sub
    ''' <summary>
    ''' Manages the progress monitor button depending on the number of in progress runs.
    ''' </summary>
    Protected Sub ManageProgressMonitorButton()
        Dim count As Integer = _inProgRunRecords.Count
        nbpProgMon.Button.Text = "Progress Monitor" & If(count > 0, " (" & CStr(count) & ")", String.Empty)
        nbpProgMon.Invalidate()
    End Sub
    ''' <summary>
    ''' Sets all the flags for checks to be performed by the auto-checking thread.
    ''' </summary>
    Protected WriteOnly Property NeedsChecks(Optional ByVal undo As Boolean = False, Optional ByVal [error] As Boolean = True, Optional ByVal save As Boolean = True, Optional ByVal records As Boolean = False, Optional ByVal tasks As Boolean = False) As Boolean
        Set(ByVal value As Boolean)
            ' Undo, error and save flags are handled by the base class. Records and tasks
            ' default to False, so a default call leaves those two flags untouched.
            MyBase.NeedsChecks(undo, [error], save) = value
            If records Then
                Me.NeedsRecordsCheck = value
            End If
            If tasks Then
                Me.NeedsTaskCheck = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets/sets the text displayed in the first status panel of the status strip.
    ''' </summary>
    Protected Property GeneralStatusText() As String
        Get
            ' Invoke runs the read on the UI thread, so this property can be used from
            ' background workers. Invoke requires the form's handle to exist.
            Return CStr(Me.Invoke(Function() GetGeneralStatusLabelText()))
        End Get
        Set(ByVal value As String)
            Me.Invoke(Sub(s As String) SetGeneralStatusLabelText(s), value)
        End Set
    End Property

    ''' <summary>
    ''' This calls a SerializeController operations to open a file specified by type and then
    ''' performs any acutions that must be taken upon successful opening.
    ''' </summary>
    ''' <param name="whatKind">Indicates the kind of file being opened (eg. Session, SOS, input, etc)</param>
    ''' <remarks>The actual file name is determined by the filter selected by the user within the
    ''' open file dialog (eg. the user will select filter "SOLLENIX Input Files", then select file name "test.jif" 
    ''' and the file "test.jif" should be returned by this call</remarks>
    Protected Sub OpenFile(Optional ByVal whatKind As Object = "OPEN INPUT")
        If Not (Me.bgwFileOperation.IsBusy) Then
            Using ofd As New OpenFileDialog
                ofd.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                Dim filterMap As FileFilterGroupMap = Me.FileFormatManager.CreateFilterMap(whatKind)
                ofd.Filter = filterMap.Filter
                ' When a file is open, the filter matching its extension is preselected.
                ' Otherwise the dialog's default filter applies.
                If Not String.IsNullOrEmpty(_currFile) Then
                    Dim origGroup As FileFormatGroup = Me.FileFormatManager.GetGroup(whatKind, System.IO.Path.GetExtension(_currFile))
                    ofd.FilterIndex = filterMap.Groups.IndexOf(origGroup) + 1
                End If

                If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim fileName As String = ofd.FileName
                    Dim filterIndx As Integer = ofd.FilterIndex
                    ' FilterIndex is 1-based while Groups is 0-based.
                    Dim fmtGroup As FileFormatGroup = filterMap.Groups(filterIndx - 1)
                    ' The format depends on both the selected filter group and the chosen
                    ' file's extension.
                    Dim fmt As FileFormat = fmtGroup.GetFileFormat(System.IO.Path.GetExtension(ofd.FileName))
                    OpenFile(fileName, fmt, whatKind)
                End If
            End Using
        End If
    End Sub
    ''' <summary>
    ''' This calls a SerializeController operations to open a file specified by type and then
    ''' performs any acutions that must be taken upon successful opening.  Since the type of the file
    ''' specified by the other equivalent overload is ambiguous, this one allows you to specify both the
    ''' type and file name.
    ''' </summary>
    ''' <param name="fileName">Gives the name of the file to be loaded.  This name can be a full path name or a
    ''' relative path name, but  NOT an environment variable.  If it is a relative path name, then it is assumed
    ''' to be relative to the directory whose name appears in the "InputFileDirectory" setting of the current solver.
    ''' In the case that a derived class is capable of handling multiple file types and fmt is not given, you should
    ''' make sure that fileName has a file extension that aligns with one of the formats associated with whatKind or
    ''' the call will fail.</param>
    ''' <param name="fmt">Gives the FileFormat implementer that should be used to read the data from
    '''  fileName.  If this value is not given, the default FileFormat implementer for so-called "input" files is used.</param>
    ''' <param name="whatKind">Gives a descriptor for the type of data.</param>
    ''' <remarks>In cases where fmt is not given (null in Visual Basic or C#) and the type of file is "INPUT" or one
    ''' of the variants of this string such as "SAVE INPUT", then the file will be loaded via the file format with
    ''' the specified name "SOLLENIX Input Files (*.jif, *.jof)".  That is to say that the SOLLENIX Input or Output File
    ''' File Format will be used to load this file.</remarks>
    Protected Sub OpenFile(ByVal fileName As String, Optional ByVal fmt As FileFormat = Nothing, Optional ByVal whatKind As Object = "OPEN INPUT")
        ' CloseFile is evaluated only after the busy check, so a running operation never
        ' triggers the unsaved-changes prompt. A False result from CloseFile cancels the open.
        If Not (Me.bgwFileOperation.IsBusy) AndAlso (whatKind IsNot "OPEN INPUT" OrElse CloseFile()) Then
            Try
                If fmt Is Nothing Then
                    fmt = SerializerUtils.FindFileFormat(whatKind, System.IO.Path.GetExtension(fileName), True)
                End If

                ' Failing to find a format throws here. The Catch below reports it as a failed
                ' open, and no worker is started.
                If fmt Is Nothing Then Throw New Exception("Cannot find information necessary to handle files of the specified type (No Type Supplied).")

                Dim opData As New FileOperationData(fileName, whatKind, fmt, FileOperation.Load)

                ' Menus, toolbar and progress grid are disabled so no other command acts on
                ' the data while it loads.
                Me.tsMain.Enabled = False
                Me.msMain.Enabled = False
                gridProgressView.Enabled = False

                ' Initiate the data write by giving the name of the file to write to
                ' and also the serialization lock that has read/write access to the data.
                bgwFileOperation.RunWorkerAsync(opData)

                sspbProgress.Style = ProgressBarStyle.Blocks
                sslStatusDat.Text = "Loading File"
            Catch ex As Exception
                ' Display the list of exception messages as errors if necessary.
                If MMOpenFailed.WillShow Then
                    MMOpenFailed.HeaderText = "Opening file """ & fileName & """ resulted in the following messages:"
                    MMOpenFailed.Show(New Log(LogCategories.Error, _
                                              "An exception of type " & ex.GetType.FullName() & _
                                              " occurred when attempting to read file """ & fileName & _
                                              """ reading """ & ExtractFullMessage(ex, True, False) & _
                                              """.  No file was loaded."))
                End If
            Finally
                ' Finally runs whether the load started or failed. CloseFile may already have
                ' discarded data, so both checks are requested either way.
                Me.NeedsSaveCheck = True
                Me.NeedsErrorCheck = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Calls the routine for importing input data in an alternate format.
    ''' </summary>
    ''' <remarks>Returns True when an import has been started and False when the user canceled
    ''' the dialog or the import could not be started.  In this way, the caller knows whether an
    ''' import is actually being performed.</remarks>
    Protected Function ImportFile() As Boolean
        ' When busy, the call returns False instead of queuing the import.
        If Me.bgwFileOperation.IsBusy Then Return False

        Using ofd As New OpenFileDialog
            ' The starting folder is found relative to the executable's folder.
            ofd.InitialDirectory = Application.StartupPath() & "\..\..\..\InputFiles"
            Dim filterMap As FileFilterGroupMap = Me.FileFormatManager.CreateFilterMap("INPUT")
            ofd.Filter = filterMap.Filter
            Dim origGroup As FileFormatGroup = Me.FileFormatManager.GetGroup(System.IO.Path.GetExtension(_currFile))
            ofd.FilterIndex = filterMap.Groups.IndexOf(origGroup) + 1
            ofd.Title = "Import Data"

            If ofd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' CloseFile is called only after the dialog returns OK, so cancelling the
                ' dialog never discards current data. Declining the prompt returns False.
                If Not Me.CloseFile() Then Return False
                Try
                    Dim fileName As String = ofd.FileName
                    Dim filterIndx As Integer = ofd.FilterIndex
                    Dim fmtGroup As FileFormatGroup = filterMap.Groups(filterIndx - 1)
                    Dim fmt As FileFormat = fmtGroup.GetFileFormat(System.IO.Path.GetExtension(fileName))

                    If fmt Is Nothing Then Throw New Exception("Cannot find information necessary to handle files of the specified type (No Type Supplied).")

                    ' The import is tagged "INPUT" whichever format was chosen.
                    Dim opData As New FileOperationData(fileName, "INPUT", fmt, FileOperation.Import)

                    Me.tsMain.Enabled = False
                    Me.msMain.Enabled = False
                    gridProgressView.Enabled = False

                    ' Initiate the data write by giving the name of the file to write to
                    ' and also the serialization lock that has read/write access to the data.
                    bgwFileOperation.RunWorkerAsync(opData)

                    sspbProgress.Style = ProgressBarStyle.Blocks
                    sslStatusDat.Text = "Importing File"

                    ' Returning from inside Try still runs the Finally block below.
                    Return True
                Catch ex As Exception
                    ' Display the list of exception messages as errors if necessary.
                    If MMOpenFailed.WillShow Then
                        MMOpenFailed.HeaderText = "Importing file """ & ofd.FileName & """ resulted in the following messages:"
                        MMOpenFailed.Show(New Log(LogCategories.Error, _
                                                  "An exception of type " & ex.GetType.FullName() & _
                                                  " occurred when attempting to read file """ & ofd.FileName & _
                                                  """ reading """ & ExtractFullMessage(ex, True, False) & _
                                                  """.  No file was loaded."))
                    End If
                    Return False
                Finally
                    Me.NeedsSaveCheck = True
                    Me.NeedsErrorCheck = True
                End Try
            End If
        End Using

        ' This is reached when the user cancels the dialog.
        Return False
    End Function
    ''' <summary>
    ''' Calls the routine for exporting output data in an alternate format.
    ''' </summary>
    ''' <remarks>Returns True when an export has been started and False when the user canceled
    ''' the dialog or the export could not be started.  In this way, the caller knows whether an
    ''' export is actually being performed.</remarks>
    Protected Function ExportFile() As Boolean
        ' When busy, the call returns False without showing a dialog.
        If Me.bgwFileOperation.IsBusy Then Return False

        Using sfd As New SaveFileDialog
            sfd.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            Dim filterMap As FileFilterGroupMap = Me.FileFormatManager.CreateFilterMap("SAVE OUTPUT")
            sfd.Filter = filterMap.Filter
            sfd.AddExtension = True
            sfd.Title = "Export Data"
            If sfd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim filterIndx As Integer = sfd.FilterIndex
                Dim fmtGroup As FileFormatGroup = filterMap.Groups(filterIndx - 1)
                Dim fmt As FileFormat = fmtGroup.GetFileFormat(System.IO.Path.GetExtension(sfd.FileName))
                Dim fileName As String = sfd.FileName

                If String.IsNullOrEmpty(fileName) Then Throw New ApplicationError("An attempt was made to export the current data set at a time when no file name is known.")
                If fmtGroup Is Nothing Then Throw New ApplicationError("An attempt was made to export the current data set at a time when no file format group is known.")

                Try
                    Dim opData As New FileOperationData(fileName, "OUTPUT", fmt, FileOperation.Export)

                    Me.tsMain.Enabled = False
                    Me.msMain.Enabled = False
                    gridProgressView.Enabled = False

                    ' Initiate the data write by giving the name of the file to write to
                    ' and also the serialization lock that has read/write access to the data.
                    bgwFileOperation.RunWorkerAsync(opData)

                    sspbProgress.Style = ProgressBarStyle.Blocks
                    sslStatusDat.Text = "Exporting File"

                    ' True only means the export worker started. Success or failure is
                    ' reported later.
                    Return True
                Catch ex As Exception
                    ' Display the list of exception messages as errors if necessary.
                    If MMSaveFailed.WillShow Then
                        MMSaveFailed.HeaderText = "Exporting to file """ & fileName & """ resulted in the following messages:"
                        MMSaveFailed.Show(New Log(LogCategories.Error, _
                                                  "An exception of type " & ex.GetType.FullName() & _
                                                  " occurred when attempting to export to file """ & fileName & _
                                                  """ reading """ & ExtractFullMessage(ex, True, False) & _
                                                  """.  No file was saved."))
                    End If
                    Return False
                End Try
            End If
        End Using

        Return False
    End Function
    Protected Overridable Function GetHelpFilePath() As String
        Return String.Empty
    End Function
    ''' <summary>
    ''' This is a helper function that should be called instead of MyBase.ManageFormTitle() whenever this
    ''' form is a TMOBase form and that form has a code related to a file.
    ''' </summary>
    Protected Function ManageFormTitle() As String
        ' The title is always built from _currFile, which is empty after a close.
        Return MyBase.ManageFormTitle(_currFile, 150, True, True, True)
    End Function
    ''' <summary>
    ''' Helper function to update the task log whenever necessary.
    ''' </summary>
    Protected Sub ManageTaskLog()
        ' EndUpdate sits in Finally so the legend is never left suspended if FindAllToDos
        ' throws.
        Me.legTasks.BeginUpdate()
        Try
            myTaskLog.Clear()
            FindAllToDos(myTaskLog)
            Dim txt As String = "Tasks (" & CStr(myTaskLog.Count) & ")"
            ' The caption is assigned only when it changed, which avoids redundant updates.
            If txt <> cdtpTasks.Text Then
                cdtpTasks.Text = txt
            End If
        Finally
            Me.legTasks.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Manages the space size status label.  Returns its new text.
    ''' </summary>
    Protected Function ManageSpaceSizeLabel() As String
        ' The label is cleared first, so with no solver it stays blank.
        Me.sslSpaceSizeDat.Text = String.Empty

        If myApp.Solver Is Nothing Then Return String.Empty

        Me.sspbProgress.Style = ProgressBarStyle.Marquee
        Me.sslStatusDat.Text = "Computing Solution Space Size"

        ' BigInteger is used because the count can exceed any fixed-width integer. The call
        ' runs on the current thread.
        Dim sss As BigInteger = myApp.Solver.ComputeSolutionSpaceSize()

        Me.ClearProgressIndicators()

        ' "E6" gives scientific notation with six decimals, e.g. 12345678901 shows as
        ' "1.234568E+010". The exact value goes into the tooltip.
        Me.sslSpaceSizeDat.Text = sss.ToString("E6")
        Me.toolTip.SetToolTip(Me.sslSpaceSizeDat, sss.ToString)

        Return Me.sslSpaceSizeDat.Text
    End Function
    Protected Function CloseFile() As Boolean
        ' When busy, this returns False and nothing is closed.
        If Me.bgwFileOperation.IsBusy Then Return False

        Dim retval As Boolean = True

        If myApp.HasUnserializedSOSChanges() OrElse myApp.HasUnserializedSolverChanges() Then
            ' Yes means discard the changes. No leaves everything as it is.
            retval = (MsgBox("There are unsaved changes. Do you wish to close and lose these changes?", MsgBoxStyle.YesNo, "Unsaved Changes") = MsgBoxResult.Yes)
        End If

        If retval Then PerformFileCloseOperations()

        Return retval
    End Function
    Protected Sub PerformFileCloseOperations()
        ' Child windows and run records are cleared first, while the solver and SOS still
        ' exist.
        Me.CloseAllChildWindows(True)
        PurgeAllRunRecords()
        myApp.ResultViewManagers.Clear()
        ' Undo and redo history is cleared so nothing can be undone across a file close.
        MyBase.UndoStack.ClearUndos()
        MyBase.UndoStack.ClearRedos()
        myApp.DiscardSolver()
        myApp.DiscardSOS()
        Me.sslElapsedDat.Text = String.Empty
        ' With no current file, NeedsFileSave reports True until the data is saved under a
        ' name.
        _currFile = String.Empty
        _currFmt = Nothing
        MyBase.MRUList.ClearCurrentFile()
        Me.ManageFormTitle()
        ' The checks are requested rather than run here, so the auto-checking thread updates
        ' the UI.
        Me.NeedsSaveCheck = True
        Me.NeedsErrorCheck = True
        Me.NeedsSpaceSizeLabelUpdate = True
        Me.ManageTaskLog()
    End Sub
    Protected Function ManagePrintResultsItems() As Boolean
        Me.itemFilePrint.Enabled = False
        Me.itemFilePrintPreview.Enabled = False
        Me.itemFilePrintSetup.Enabled = False
        Return False
    End Function
    Protected Function ManageExitAppItem() As Boolean
        Me.itemFileExit.Enabled = True
        Return True
    End Function
    Protected Overridable Sub ManageEditMenuItems()
        ManageEditSolverItems()
    End Sub
    Protected Overridable Sub ManageFileMenuItems()
        ManageFileCloseItems()
        ManageFileNewItems()
        ManageFileOpenItems()
        ManageSaveAsItems()
        ManageSaveItems()
        ManageImportExportItems()
        Me.ManageMRUListSeparator()
        ManagePrintResultsItems()
        ManageExitAppItem()
    End Sub
    Protected Overridable Sub ManageHelpMenuItems()
        ' Do Nothing
    End Sub
    Protected Overridable Sub ManageToolsMenuItems()
        ' Do Nothing
    End Sub
    Protected Overridable Sub ManageViewMenuItems()
        ' Do Nothing
    End Sub
    Protected Overridable Sub ManageWindowsMenuItems()
        ' Do Nothing
    End Sub
    Protected Overridable Sub ManageResultsMenuItems()
        Dim anyActive As Boolean = False
        ' Any checked run that is still in progress blocks saving or removing the selection.
        For Each _item As RunRecord In _checkedRunRecords
            If TypeOf _item Is InProgressRunRecord Then
                anyActive = True
                Exit For
            End If
        Next
        Me.itemResultsSaveSelected.Enabled = _checkedRunRecords.Count > 0 AndAlso Not anyActive
        Me.itemResultsLoadPrev.Enabled = True
        Me.itemResultsRemoveSelected.Enabled = _checkedRunRecords.Count > 0 AndAlso Not anyActive
        ' Clear depends on the complete records, not on the selection.
        Me.itemResultsClear.Enabled = _completeRunRecords.Count > 0
    End Sub
    Protected Function ManageSaveItems() As Boolean
        Dim sav As Boolean = Me.NeedsFileSave()

        Me.tsbFileSave.Enabled = sav
        Me.itemFileSave.Enabled = sav

        Return sav
    End Function
    ''' <summary>
    ''' Helper function to change the toolstrip button image to one that shows errors if
    ''' errors have been found in a checked.
    ''' </summary>
    Protected Sub ManageEditSolverButtonImage()
        ' Only check for errors if error checking is real-time.
        If Not My.Settings.RealTimeErrorCheck Then
            Me.tsbEditSolver.Image = My.Resources.SolverEditWOErrors
            Me.toolTip.SetToolTip(Me.tsbEditSolver, "Edit Current Solver")
            Return
        End If

        ' The cross-check creates the log, and ValidateSolver adds to that same log.
        Dim errs As Log = CrossCheckSOSAndSolver(Nothing)

        ' this should show us the solver errors in a bit more detail if they exist
        myApp.ValidateSolver(errs)

        ' show the button with the solver edit image that corresponds to the type
        ' of problems found, if any.
        Me.tsbEditSolver.Image = SOLVER_ICONS(errs.MostSeriousEntryCategory)

        If Not errs.IsEmpty Then ' Use a tool tip to display the errors
            ' The tooltip shows the log as an HTML table.
            Me.toolTip.SetToolTip(Me.tsbEditSolver, HTMLTabularLogData(errs, False, True, 12, True))
        Else
            Me.toolTip.SetToolTip(Me.tsbEditSolver, "Edit Current Solver")
        End If
    End Sub
    Protected Function ManageSaveAsItems() As Boolean
        Return True
    End Function
    Protected Sub ManageSimButtons()
        ManagePauseSimButton()
        ManageRunSimButton()
        ManageStopSimButton()
    End Sub
    Protected Function ManageEditSolverItems() As Boolean
        Return True
    End Function
    Protected Overrides Sub ManageUndoButtons()
        MyBase.ManageUndoButtons()
    End Sub
    Protected Function ManageRunSimButton() As Boolean
        ' Run is enabled only when a solver exists and is idle.
        Dim canDo As Boolean = (CurrentSolver IsNot Nothing) AndAlso Not CurrentSolver.IsRunning()
        tsbRun.Enabled = canDo

        Return canDo
    End Function
    Protected Function ManageFileOpenItems() As Boolean
        Return True
    End Function
    Protected Function ManageFileCloseItems() As Boolean
        Return True
    End Function
    Protected Function ManageFileNewItems() As Boolean
        Return True
    End Function
    Protected Function ManagePauseSimButton() As Boolean

        Dim simulator As SolverInterface = CurrentSolver
        ' Pause is enabled only while the solver runs and no stop is pending. Checked reflects
        ' the paused state, so the same button resumes.
        Dim canDo As Boolean = (simulator IsNot Nothing) AndAlso simulator.IsRunning AndAlso Not simulator.IsCanceled
        tsbPause.Enabled = canDo
        tsbPause.Checked = (simulator IsNot Nothing) AndAlso simulator.IsPaused
        toolTip.SetToolTip(tsbPause, If(tsbPause.Checked, "Resume Running Solver", "Pause Running Solver"))
        Return canDo

    End Function
    Protected Function ManageStopSimButton() As Boolean

        Dim canDo As Boolean = (CurrentSolver IsNot Nothing) AndAlso CurrentSolver.IsRunning()
        tsbStop.Enabled = canDo
        Return canDo

    End Function
    Protected Sub PurgeAllRunRecords()
    End Sub
    ''' <summary>
    ''' Shows the error report according to the supplied logging parameters and returns indication of
    ''' a failure that would cause the current task it is being called from to abort.  If True is returned
    ''' then no serious reason is preventing the parent method from continuing, if False is returned then
    ''' a good reason to abort the method exists.
    ''' </summary>
    Protected Function ShowErrorReport(ByVal errs As Log, ByVal lmm As LogMessageManager, _
                                       ByVal headerText As String, ByVal errTxt As String, _
                                       ByVal warnTxt As String, ByVal msgTxt As String) As Boolean

        ' An empty log returns True without showing anything.
        If errs.IsEmpty Then Return True

        Dim currWill As Boolean = lmm.WillShow
        Dim mustReportError As Boolean = errs.HasErrors
        ' Errors force the dialog even if the user has suppressed it. Warnings and messages
        ' respect WillShow.
        Dim doReport As Boolean = (currWill OrElse mustReportError)

        If headerText.Length <> 0 Then
            lmm.HeaderText = headerText
        End If

        If mustReportError Then
            ' Errors get Proceed/Cancel. Warnings and plain messages get Yes/No to ignore
            ' them.
            lmm.DialogStyle = GraphicalMessageManager.Style.OK_CANCEL
            If errTxt.Length <> 0 Then
                lmm.FooterText = errTxt
            End If
        ElseIf errs.HasWarnings Then
            lmm.DialogStyle = GraphicalMessageManager.Style.YES_NO
            lmm.FooterText = "Do you wish to ignore these messages?" & vbCrLf & warnTxt
        Else
            lmm.DialogStyle = GraphicalMessageManager.Style.YES_NO
            lmm.FooterText = "Do you wish to ignore these messages?" & vbCrLf & msgTxt
        End If

        ' Only set the log if necessary so, if not will not
        ' cause the msgMan reuse notification thing.
        If doReport Then
            lmm.Log = errs
        End If
        lmm.WillShow = doReport
        ' The suppression checkbox is offered only when there are no errors, so errors cannot
        ' be hidden.
        lmm.ShowCheckBox = Not mustReportError
        lmm.Show()
        ' A display forced by errors does not switch a suppressed dialog back on.
        If Not currWill Then lmm.WillShow = False
        Dim toCont As GraphicalMessageManager.OperationResult = lmm.UserResponse

        ' Cancel, No and any other response abort. Only Continue and Yes let the caller
        ' proceed.
        If toCont = GraphicalMessageManager.OperationResult.Cancel OrElse _
            toCont = GraphicalMessageManager.OperationResult.No Then
            Return False
        ElseIf toCont = GraphicalMessageManager.OperationResult.OK OrElse _
             toCont = GraphicalMessageManager.OperationResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Given either the solvers serialization controller or the sos serialization controller, this function
    ''' returns true if these files need to be saved before being closed or the Users changes lost.
    ''' </summary>
    Protected Function NeedsFileSave() As Boolean
        ' A data set with no file name or format also counts as needing a save, even without
        ' changes.
        If String.IsNullOrEmpty(_currFile) OrElse _currFmt Is Nothing OrElse myApp.HasUnserializedSOSChanges() OrElse myApp.HasUnserializedSolverChanges() Then Return True

        Return False
    End Function
    Protected Overridable Sub OnRun()
        Me.sspbProgress.Style = ProgressBarStyle.Marquee
        Me.sslStatusDat.Text = "Running"
        ' The timer drives the elapsed-time display while running.
        Me.timerRunTime.Start()
    End Sub
    Protected Overridable Sub OnPauseEffected()
        Me.sspbProgress.Style = ProgressBarStyle.Blocks
        ' The value is reset so the bar does not show stale progress while paused.
        Me.sspbProgress.Value = 0
        Me.sslStatusDat.Text = "Paused"
        ManageSimButtons()
    End Sub
    Protected Overridable Sub OnStopRequested()
        Me.sspbProgress.Style = ProgressBarStyle.Marquee
        Me.sslStatusDat.Text = "Stopping"
        ManageSimButtons()
    End Sub
    Protected Overridable ReadOnly Property AppName() As String
        Get
            ' Derived forms must override this. Only the designer may use the base version.
            If Not Me.DesignMode Then Throw New ApplicationError("The current form of type """ & Me.GetType.Name & _
                                                                 """ has not re-implemented the ""AppName"" method " & _
                                                                 "which is required by the frmTMOBase base class.")
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Causes and charts that require an InProgressRunRecord record (i.e. a record of an 
    ''' in-progress run) at the start of the run to be updated after the run is completed.
    ''' </summary>
    Protected Overridable Sub CreateAfterRunCharts(ByVal rr As InProgressRunRecord)
        ' Derived forms must override this. In design mode it does nothing.
        If Not Me.DesignMode Then Throw New ApplicationError("The current form of type """ & Me.GetType.Name & _
                                                                 """ has not re-implemented the ""CreateAfterRunCharts"" method " & _
                                                                 "which is required by the frmTMOBase base class.")
    End Sub
    Protected Sub UpdateElapsedTime()
        ' This requires a current solver. For example, 12.3456 seconds after start with 40
        ' steps it shows "12.346 seconds, 40 iterations".
        Dim elapsed As TimeSpan = DateTime.Now - _lastStartTime
        Dim simulator As SolverInterface = CurrentSolver
        Dim eval As Evaluator = simulator.Evaluator
        Me.sslElapsedDat.Text = elapsed.TotalSeconds.ToString("0.000") & " seconds, " & _
                                simulator.CurrentStep.ToString() & " iterations"
    End Sub
    Protected Sub UpdateEvaluations()
        Dim eval As Evaluator = CurrentSolver.Evaluator
        ' This requires a current solver.
        Me.sslEvalsDat.Text = eval.EvaluationsInProgress & " in progress, " & eval.EvaluationsComplete & " complete"
    End Sub
End Class
