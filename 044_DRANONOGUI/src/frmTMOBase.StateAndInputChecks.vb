Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports System.Threading

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command

Imports DRANONO.Progress.GUI

Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Reflection.UtilFuncs
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Util.UtilFuncs
Imports Common.Util


Partial Public Class frmTMOBase
    Inherits frmNavSubforms

#Region " Controls "

    Protected Friend WithEvents cmsTasks As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemRemoveTask As System.Windows.Forms.ToolStripMenuItem

#End Region ' Controls

#Region " Class Data "

    '''<summary>
    '''Holds the TMOApp on which this Form operates.
    '''</summary>
    Protected WithEvents myApp As TMODriver

    '''<summary>
    '''Holds the System of Systems from which the solver in myApp gets its input.
    '''</summary>
    Protected WithEvents mySOS As SystemOfSystems

#Region " Results Context Menu "

#End Region ' Results Context Menu

#Region " Task Context Menu "

#End Region ' Task Context Menu

#Region " Menu File/View  "

    ' data members for the menus.

#End Region ' Menu File/View 

#Region " ToolStrip "

#End Region ' ToolStrip

#End Region ' Class Data

#Region " Task Class data "

#End Region    ' Task Class Data

#Region " Class data "

    Protected WithEvents myResultViewPane As frmResultViewer

#End Region

#Region " Logging Managers "

#End Region 'Logging Managers

#Region " Class Property Methods "

    '''<summary>
    '''Gets or sets whether the form should check the Run Records for certain items. If set to
    '''<c>True</c>, it forces the form to read the conditions of the Run Records, generating
    '''errors if any are found.
    '''</summary>
    '''<value></value>
    Protected Property NeedsRecordsCheck() As Boolean
        Get
            Return Me._NeedsRecordsCheck
        End Get
        Set(ByVal value As Boolean)
            Me._NeedsRecordsCheck = value
        End Set
    End Property

    '''<summary>
    '''Gets or sets whether the form should update the Size Label. If set to
    '''<c>True</c>, it forces the form to retrieve the Serialization Chunker information,
    '''update the Size Label, and give an error if the file size is too large.
    '''</summary>
    '''<value></value>
    Protected Property NeedsSpaceSizeLabelUpdate() As Boolean
        Get
            Return Me._NeedsSpaceSizeLabelUpdate
        End Get
        Set(ByVal value As Boolean)
            Me._NeedsSpaceSizeLabelUpdate = value
        End Set
    End Property

    '''<summary>
    '''Gets the flag for the isClosed readonly property that tells whether a close
    ''' request has been accepted on this form.
    '''</summary>
    Public ReadOnly Property IsClosed() As Boolean
        Get
            Return Me._isClosed
        End Get
    End Property

    '''<summary>
    '''Gets the run information of the results currently being shown.
    '''</summary>
    Protected ReadOnly Property CurrentRunInfo() As SolverRunInfo
        Get
            Return Me._currentRunInfo
        End Get
    End Property

    '''<summary>
    '''Gets the solver of the results currently being shown, or the application's
    '''solver if no results are shown.
    '''</summary>
    Protected ReadOnly Property CurrentSolver() As SolverInterface
        Get
            ' This falls back to myApp.Solver, so it cannot tell whether results are shown. Use
            ' RunningSolver for that, which returns Nothing when no results are shown.
            If Me._currentRunInfo IsNot Nothing Then
                Return Me._currentRunInfo.Solver
            Else
                Return Me.myApp.Solver
            End If
        End Get
    End Property

    '''<summary>
    '''Gets the System of Systems of the results currently being shown, or the
    '''application's System of Systems if no results are shown.
    '''</summary>
    Protected ReadOnly Property CurrentSOS() As SystemOfSystems
        Get
            ' Like CurrentSolver, this falls back to the application's SystemOfSystems. RunningSOS
            ' returns Nothing instead.
            If Me._currentRunInfo IsNot Nothing Then
                Return Me._currentRunInfo.SystemOfSystems
            Else
                Return Me.myApp.SystemOfSystems
            End If
        End Get
    End Property

    '''<summary>
    '''Gets the solver of the results currently being shown, if any.
    '''</summary>
    Protected ReadOnly Property RunningSolver() As SolverInterface
        Get
            If Me._currentRunInfo Is Nothing Then
                Return Nothing
            Else
                Return Me._currentRunInfo.Solver
            End If
        End Get
    End Property

    '''<summary>
    '''Gets the System of Systems of the results currently being shown, if any.
    '''</summary>
    Protected ReadOnly Property RunningSOS() As SystemOfSystems
        Get
            If Me._currentRunInfo Is Nothing Then
                Return Nothing
            Else
                Return Me._currentRunInfo.SystemOfSystems
            End If
        End Get
    End Property

#End Region '  Class Property Methods

#Region " Class Methods "

#Region " Utility Methods "

    '''<summary>
    '''This handles updating the text above the column of the Run Views and tooltips
    '''for the associated I/O.
    '''</summary>
    Public Sub UpdateRunRecordRowErrors()
        ' Each record is checked into a fresh log, which replaces that row's UserData and icon.
        ' Rows of records that now match lose their old warnings. RowRange must hold at least one
        ' row.
        For Each rr As InProgressRunRecord In Me._inProgRunRecords
            Dim errLog As Log = Me.CheckRunRecordInputs(rr)

            ' We actually need to set the log on the Row element so that
            ' the shared row property logic can handle the automatic settings
            ' of the related cell properties.
            Dim row As Row = rr.RowRange.First
            row.UserData = errLog
            ' The icon goes in column 0 of the record's first row, at 13 by 13 pixels.
            Me.gridProgressView.SetCellImage(row.Index, 0, errLog.IconImage(13, 13))
        Next rr
    End Sub

#End Region ' Utility Methods

#Region " Methods for CheckAllInput() "

    '''<summary>
    '''Function that warns the user if some property is out of the bounds set. If a warning was given then
    ''' the function returns <c>True</c>, else returns <c>False</c>.
    '''</summary>
    '''<param name="errLog">The log to which to add any entries resulting from checking the
    ''' input.</param>
    Public Overrides Function CheckAllInput(Optional ByVal errLog As Log = Nothing) As Log

        ' If I am here then indicate status, and disable the menu.
        Dim oldStyle As ProgressBarStyle = Me.sspbProgress.Style
        Me.sslStatusDat.Text = "Checking Input"
        Me.sspbProgress.Style = ProgressBarStyle.Marquee
        ' Pumps messages so the status text and marquee are painted before the checks below run on
        ' the UI thread.
        Application.DoEvents()
        ' All checks below write into this errLog, so a log passed in by the caller collects every
        ' entry.
        ValidateLog(errLog)

        ' Check to make sure that there is a problem size in the EnvSpecSystemOD so that
        ' we can use it for optimization.
        Me.CrossCheckSOSAndSolver(errLog)
        Me.myApp.ValidateSolver(errLog)
        MyBase.CheckAllInput(errLog)

        ' Reset the progress bar
        Me.sspbProgress.Style = oldStyle

        ' If I am here then indicate no status, and enable the menu.
        Me.sslStatusDat.Text = String.Empty

        Return errLog

    End Function

#End Region ' Methods for CheckAllInput()

#Region " Task Methods "

    '''<summary>
    '''This boolean flag is set to indicate we need to perform the check for
    '''number of tasks allowed.  Set when a new task is added to the application.
    '''</summary>
    <Browsable(False)>
    Public Overridable Property NeedsTaskCheck() As Boolean
        Get
            Return Me._needTaskCheck
        End Get
        Set(ByVal value As Boolean)
            Me._needTaskCheck = value
        End Set
    End Property

    '''<summary>
    '''Method that checks whether the System of Systems and Solver instance variables
    ''' should be cross checked, and sets the variable. If true, <c>True</c> if this is a form
    ''' that inputs the solver and requires and SoS.  This causes the check to the SoS.
    '''</summary>
    '''<param name="errLog">The log to which to add any entries resulting from checking the
    ''' input.</param>
    '''<returns><c>True</c> if this is a form that inputs the solver and requires a SoS
    '''causing the check to the SoS to again verify that what is shown on screen is in
    '''the SoS data structure, or check records in the Task, otherwise, <c>False</c>.</returns>
    Public Overridable Function CrossCheckSOSAndSolver(Optional ByVal errLog As Log = Nothing) As Log
        ' The base version adds no entries. Derived forms override it to add their cross checks,
        ' and CheckAllInput calls it before myApp.ValidateSolver.
        Return ValidateLog(errLog)
    End Function

#End Region ' Task Methods

#End Region ' Class Methods

#Region " Thread "

#End Region ' Thread

#Region " Form Event Handlers "

    '''<summary>
    '''Handles the form loading.
    '''</summary>
    '''<param name="e">The event arguments associated with the Load event.</param>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

#If DESIGNER_SAFE <> "OFF" Then
        If Not Me.DesignMode Then
            MsgBox("The application cannot be run when the DESIGNER_SAFE flag is set to something other than OFF.  Please change the flag value to OFF in the project settings before attempting to execute the application.")
            Application.Exit()
        End If
#End If
    End Sub

    '''<summary>
    '''Clean up any resources being used.
    '''</summary>
    '''<param name="disposing"><c>True</c> for releasing both managed and unmanaged resources,
    ''' otherwise, <c>False</c>.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing AndAlso (Me.components IsNot Nothing) Then

            ' The wait handle is closed only on the disposing path, never from a finalizer. The
            ' base Dispose runs after this form's own resources are released.
            Me.components.Dispose()

            ' Close the condition so we don't lose a kernel object handle.
            Me._resumeSolveCond.Close()
        End If

        MyBase.Dispose(disposing)

    End Sub

    Protected Sub DisplayInputOf(ByVal sri As SolverRunInfo)

        ' No run info means nothing is shown and no message is given.
        If sri Is Nothing Then
            Return
        End If

        ' get the input used for these results.
        Dim [mod] As Model = Nothing
        Dim sos As SystemOfSystems = Nothing
        ' When the solver is an IModelSolver, only its Model is shown, even if sri also carries a
        ' SystemOfSystems. Otherwise the run's SystemOfSystems is used.
        Dim modSolvr As IModelSolver = TryCast(sri.Solver, IModelSolver)
        If (modSolvr Is Nothing) Then
            sos = sri.SystemOfSystems
        Else
            [mod] = modSolvr.Model
        End If

        ' if no input then leave
        If ([mod] Is Nothing) AndAlso (sos Is Nothing) Then
            Return
        End If

        ' show that we're going to ignore changes
        MMChangesIgnored.Show()

        ' A new UndoStack with the null detector and saver keeps this window off the main form's
        ' undo history and change tracking. That is why MMChangesIgnored is shown first.
        Dim utils As New TMOForm.Utilities(New UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver)

        ' inputForm is always assigned below, because the check above returned when both mod and
        ' sos are Nothing. It is shown modeless and is not disposed here.
        Dim inputForm As frmBase = Nothing
        If ([mod] IsNot Nothing) Then
            ' The form receives the result of Clone(True) rather than the run's own Model.
            ' References are resolved on that copy before any form sees it.
            Dim data As Model = DirectCast([mod].Clone(True), Model)
            data.ResolveAllReferences()
            inputForm = New frmModelWizardMain(data, utils)
        ElseIf (sos IsNot Nothing) Then
            Dim data As SystemOfSystems = DirectCast(sos.Clone(True), SystemOfSystems)
            data.ResolveAllReferences()
            inputForm = New frmSOSWizardMain(data, utils)
        End If

        ' Make sure we show no toolbar
        inputForm.ShowToolBar = False

        ' Show the input
        inputForm.Show()

    End Sub

    Protected Sub DisplaySolverOf(ByVal sri As SolverRunInfo)

        ' No run info means nothing is shown and no message is given.
        If sri Is Nothing Then
            Return
        End If

        ' get the solver used for these results.
        If sri.Solver Is Nothing OrElse sri.Solver Is Nothing Then
            Return
        End If

        ' Only the clone is resolved and handed to the form; sri.Solver itself is not passed on.
        Dim sObj As SolverInterface = DirectCast(sri.Solver.Clone(True), SolverInterface)
        sObj.ResolveAllReferences()

        ' Determine what kind of form should be displayed for this result.
        Dim formType As Type = Nothing
        ' Because TypeOf also matches derived types, the first matching branch wins, so a solver
        ' type that derives from one listed here must be tested above its base. A solver type not
        ' listed leaves formType as Nothing, and no window or message appears.
        If (TypeOf sObj Is JEGAMOModelOnlyOptimizer) Then
            formType = GetType(frmConfigureJEGAMOModelOptimizer)
        ElseIf (TypeOf sObj Is JEGASOModelOnlyOptimizer) Then
            formType = GetType(frmConfigureSOLLENIXModelOptimizer)
        ElseIf (TypeOf sObj Is StackelbergEnumerativeModelSolver) Then
            formType = GetType(frmConfigureStackelEnumModelSolver)
        ElseIf (TypeOf sObj Is SteepestDescentModelOptimizer) Then
            formType = GetType(frmConfigureSteepestDescent)
        ElseIf (TypeOf sObj Is ManualModelSolver) Then
            formType = GetType(frmConfigureManualModelSolver)
        ElseIf (TypeOf sObj Is JEGAMOSOSOptimizer) Then
            formType = GetType(frmConfigureJEGAMOSOSOptimizer)
        ElseIf (TypeOf sObj Is JEGASOSOSOptimizer) Then
            formType = GetType(frmConfigureJEGASOSOptimizer)
        ElseIf (TypeOf sObj Is StackelbergEnumerativeSOSSolver) Then
            formType = GetType(frmConfigureStackelEnumSOSSolver)
        ElseIf (TypeOf sObj Is ManualSOSSolver) Then
            formType = GetType(frmConfigureManualSOSSolver)
        End If

        ' Check to see if we have some kind of form we can show
        If (formType IsNot Nothing) Then

            ' show that we're going to ignore changes
            MMChangesIgnored.Show()

            ' The input is read from sObj, the cloned solver, so the form is given that clone's
            ' Model or SystemOfSystems, not the one held by sri.
            Dim modSolvr As IModelSolver = TryCast(sObj, IModelSolver)
            Dim input As Object
            If (Not modSolvr Is Nothing) Then
                input = (modSolvr.Model)
            Else
                input = (sObj.SystemOfSystems)
            End If
            Dim copymod As Object = input

            Dim undoers As New UndoStack

            ' Unlike DisplayInputOf, this window gets a real change detector and the main form's
            ' saver, myChngManager.Second, so its edits are not isolated from the application.
            Dim chngDet As New TMOForm.SerializedSolverChangeDetector(Me.myApp)

            ' Get a SerializedSolverChangeDetector to use for change detection so if I 
            ' click the OK button the results will be marked stale.
            Dim utils As New TMOForm.Utilities(undoers, chngDet, Me.myChngManager.Second)

            ' The arguments go to the constructor of formType in this order: input, solver,
            ' Nothing, utilities. Every form type chosen above must accept that signature. Using
            ' disposes the form once the modal dialog returns.
            Using formObj As TMOForm = CreateObjectInstance(Of TMOForm)(formType, _
                                                                            copymod, _
                                                                            sObj, _
                                                                            Nothing, _
                                                                            utils)

                ' Modal, with this form as owner. The method does not return until the dialog
                ' closes.
                formObj.ShowDialog(Me)

            End Using   ' formObj

        End If

    End Sub

    '''<summary>
    '''Locates all textual entries with the tag &quot;TODO&quot; in any of the
    '''&quot;Design Notes&quot; fields of any Taskable instance in the
    '''TMO.Tasks() collection and the interfaces. It returns
    ''' these notes in the given or new <b>Log</b> as entries with a <see cref="Logging.LogCategories">log category</see>
    ''' of <c>Warning</c>.
    '''</summary>
    '''<param name="toDoLog">The log to which to add any entries resulting from checking
    ''' input.</param>
    Protected Function FindAllToDos(Optional ByVal toDoLog As Log = Nothing) As Log
        ' Reads from TMODriver.INSTANCE rather than myApp.
        Return TMODriver.INSTANCE.CheckNotesForToDos(toDoLog, True)
    End Function

    '''<summary>
    '''Handles when the Toolbar is shown or hidden.
    '''</summary>
    '''<param name="e">The event arguments associated with ToolBarShownChangedEvent.</param>
    Protected Overrides Sub OnViewToolBar(ByVal e As EventArgs)
        MyBase.OnViewToolBar(e)
        ' The run strip follows ShowToolBar after the base form has handled the change.
        Me.tsRun.Visible = Me.ShowToolBar
    End Sub

#End Region ' Form Event Handlers

#Region " Solver Event Handlers "

    Protected Function CheckRunRecordInputs(ByVal rr As InProgressRunRecord, Optional ByVal errLog As Log = Nothing) As Log

        ' Make sure we have a log
        ValidateLog(errLog)

        ' Check each input, assuming that we should always specify the input.
        For Each sri As SolverRunInfo In rr.SolverRunInfos
            ' One warning is added per run info whose SystemOfSystems differs from
            ' myApp.SystemOfSystems by NonGUIDEquals. It is only a warning, so the results stay
            ' viewable. Every run info must have a SystemOfSystems here. A record with no run
            ' infos adds nothing.
            If (Not sri.SystemOfSystems.NonGUIDEquals(myApp.SystemOfSystems)) Then
                errLog.AddEntry(LogCategories.Warning, _
                                "The input associated with the results of """ + sri.StringID + _
                                """ does not exactly match the current input.  The results can " + _
                                "still be viewed but you should be aware that they may or may not " + _
                                "agree with results obtained using the current input depending on " + _
                                "the nature of the differences.", _
                                Nothing)
            End If
        Next sri

        ' Return any log created
        Return errLog

    End Function

    Protected Function CheckAllRunRecordInputs(Optional ByVal errLog As Log = Nothing) As Log

        ' Make sure we have a log
        ValidateLog(errLog)

        ' Check each runrecord
        For Each rr As InProgressRunRecord In Me._inProgRunRecords
            ' All records write into one shared log, in the order of _inProgRunRecords.
            Me.CheckRunRecordInputs(rr, errLog)
        Next rr

        ' Return any log created
        Return errLog

    End Function

    '''<summary>
    '''Called when recent file item is clicked.
    '''</summary>
    '''<param name="fPath">The path of the file to be opened.</param>
    Protected Overrides Sub OnMRUMenuItemClick(ByVal fPath As String)
        ' The flag is set before OpenFile, so it is already True while the open runs.
        Me._usingMRU = True
        Me.OpenFile(fPath, Nothing, "OPEN INPUT")
    End Sub

#End Region ' Solver Event Handlers

#Region " Abstract Stubs "

    Protected Function RetrieveLicense() As Boolean
        Return True
    End Function

#End Region ' Abstract Stubs

#Region " Form Scope "

#End Region ' Form Scope

#Region " Class Scope "

#Region " Static Icons "

    Protected Shared ReadOnly Property PerformanceIcon() As Image
        Get
            Return My.Resources.Performance
        End Get
    End Property

    Protected Shared ReadOnly Property NormalizerIcon() As Image
        Get
            Return My.Resources.Normalizer
        End Get
    End Property

#End Region ' Static Icons

#End Region ' Class Scope

#Region " Frm File Methods and Members "

#Region " File Methods "

    '''<summary>
    '''Method that saves the input file of the TMOApp.
    '''</summary>
    Protected Overridable Sub SaveFile(Optional ByVal whatKind As Object = "SAVE INPUT")

        ' Make sure we're not already using the background worker.
        If Me.bgwFileOperation.IsBusy Then Return

        ' If we have not established a file name for this, either because it is
        ' the first save attempt OR because this run of the app just started and
        ' the user did not use a mru item to launch the app with an input file
        ' path or use the command line to do so, we need to go through the save as
        ' process to obtain that file name.
        If String.IsNullOrEmpty(Me._currFile) Then
            ' With no file name yet, the save goes through SaveFileAs, passing on whatKind.
            Me.SaveFileAs(Me._currFile, whatKind)
            Return
        End If

        ' We already know the file name so use it to save.
        Me.SaveFile(Me._currFile, Me._currFmt, whatKind)

    End Sub

    '''<summary>
    '''Method that launches the background worker to save the file.
    '''</summary>
    '''<param name="fileName">The new path for the file to save.</param>
    '''<param name="format">The format of the file.</param>
    '''<exception cref="ApplicationError">Thrown if either the fileName or format is not known.</exception>
    Protected Overridable Sub SaveFile(ByVal fileName As String, _
                                       ByVal format As FileFormat, _
                                       Optional ByVal whatKind As Object = "SAVE INPUT")

        ' Make sure we're not already using the background worker.
        If Me.bgwFileOperation.IsBusy Then Return

        ' These throws happen before the Try, so the Finally below does not set NeedsSaveCheck or
        ' NeedsErrorCheck for them, and the caller receives the ApplicationError.
        If String.IsNullOrEmpty(fileName) Then
            Throw New ApplicationError("An attempt was made to save the " + _
                                       "current file at a time when no file name " + _
                                       "is known.")
        ElseIf format Is Nothing Then
            Throw New ApplicationError("An attempt was made to save the " + _
                                       "current file at a time when no file format " + _
                                       "is known.")
        End If

        ' An exception from preparing the data or starting the worker is caught here. It is
        ' reported only when MMSaveFailed.WillShow is True; otherwise it is dropped.
        Try

            ' Prepare the data to send to the background worker thread.
            Dim sd As New FileOperationData(fileName, _
                                            whatKind, _
                                            format, _
                                            FileOperation.Save)

            ' disable the strips
            Me.tsMain.Enabled = False
            ' The strips and the progress grid are disabled before the worker starts, so nothing
            ' on them can start a second operation while the save runs.
            Me.msMain.Enabled = False

            ' disable the task and msg queues
            Me.gridProgressView.Enabled = False

            ' Save the file in another thread.
            Me.bgwFileOperation.RunWorkerAsync(sd)

            ' Set the status strip text fields
            Me.sspbProgress.Style = ProgressBarStyle.Blocks
            ' Block style replaces any marquee style left from a previous status.
            Me.sslStatusDat.Text = "Saving File"

        Catch ex As Exception
            ' The message states that no file was saved, because the worker never started.
            If MMSaveFailed.WillShow Then
                MMSaveFailed.HeaderText = "Saving to file """ + fileName + _
                                          """ resulted in the following messages:"
                MMSaveFailed.Show(New Log(LogCategories.Critical, _
                                          "An exception of type " + _
                                          ex.GetType().FullName + _
                                          " occurred when attempting to save file """ + _
                                          fileName + _
                                          """ reading """ + _
                                          ExtractFullMessage(ex, True, False) + _
                                          """.  No file was saved."))
            End If
        Finally

            ' One way or another, saving causes us to need to do a save check.
            Me.NeedsSaveCheck = True

            ' One way or another, saving causes us to need to do an error check.
            Me.NeedsErrorCheck = True

        End Try

    End Sub

#End Region ' File Methods

#End Region ' Frm File Methods and Members

End Class
