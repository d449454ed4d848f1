' Builds the editing form for an LSC model evaluator. It binds text boxes, a checkbox and two
' file-list grids to the evaluator, and it updates those controls whenever the evaluator raises a
' change event. It also turns the evaluator's Check and Test results into error icons on the LSC
' tab. The parameterized constructor stores the evaluator before OnLoad binds it, and OnFormClosed
' drops that reference and rebinds the grids to a shared empty list. Connection changes set the
' base form's NeedsErrorCheck flag, and UpdateAllErrorIndicators then adds the LSC-tab results to
' the base results.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.GUI.Util.UtilFuncs
Imports Common.Events
Imports Common.Logging
Imports Common.Util
Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls
Imports UF = Common.GUI.Util.UtilFuncs
Imports FmUF = C1Common.FlexGrid.UtilFuncs
Imports CtlUF = DRANONO.GUI.Controls.UtilFuncs

''' <summary>
''' Provides the main form for configuring an <see cref="LSCModelEvaluator">LSCModelEvaluator</see>.
''' </summary>
Partial Public Class frmConfigureLSCModelEvaluator

    ''' <summary>
    ''' Image index of the online status for the server connection label.
    ''' </summary>
    Private Const ONLINE_INDEX As Integer = 0

    ''' <summary>
    ''' Image index of the offline status for the server connection label.
    ''' </summary>
    Private Const OFFLINE_INDEX As Integer = 1

    ''' <summary>
    ''' Shared by every instance of the form: it is passed as the second list on load, and on close
    ''' the grids are rebound to it instead of the evaluator's lists.
    ''' </summary>
    Private Shared ReadOnly EMPTY_FILES As New Common.Databinding.ObservableBindingList(Of String)

#Region "Form Controls"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the myLSCEvaler_ handlers attach to whichever
    ''' evaluator is assigned; setting it to Nothing on close detaches them.
    ''' </summary>
    Protected WithEvents myLSCEvaler As LSCModelEvaluator
    ''' <summary>
    ''' Base checks run first, then the LSC-tab results are appended to the same log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateLSCTabErrors(errLog)
    End Function
    ''' <summary>
    ''' Clears the base indicators plus the row errors in both file grids; an ImageIndex of -1
    ''' removes the LSC tab's status icon.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        FmUF.ClearRowErrors(gridCopyFiles, True, False)
        FmUF.ClearRowErrors(gridCopyBackFiles, True, False)
        tpLSC.ImageIndex = -1
    End Sub

    ''' <summary>
    ''' The binding steps depend on myLSCEvaler, which the constructor set, and the DesignMode
    ''' return keeps the designer from reaching them. The four text boxes get escape-to-revert and
    ''' revert-on-validate handlers. The closing Manage calls bring the checkbox, the connection
    ''' label and the job folder label in line with the evaluator's current state.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If DesignMode Then Return
        CtlUF.DefaultInitializeGrid(gridAssemblies, True, True)
        LSCModelEvaluatorBindingSource.DataSource = myLSCEvaler
        FmUF.RebindGrid(gridCopyFiles, myLSCEvaler.FilesToCopy, EMPTY_FILES, Nothing)
        FmUF.RebindGrid(gridCopyBackFiles, myLSCEvaler.FilesToCopyBack, EMPTY_FILES, Nothing)
        CtlUF.DefaultInitializeGrid(gridCopyFiles, True, True)
        AddHandler txtConnStr.KeyUp, AddressOf UF.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtDesFName.KeyUp, AddressOf UF.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtAltFName.KeyUp, AddressOf UF.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtLSCJobFolder.KeyUp, AddressOf UF.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtConnStr.Validated, AddressOf UF.boundTextBox_Validated_Revert
        AddHandler txtDesFName.Validated, AddressOf UF.boundTextBox_Validated_Revert
        AddHandler txtAltFName.Validated, AddressOf UF.boundTextBox_Validated_Revert
        AddHandler txtLSCJobFolder.Validated, AddressOf UF.boundTextBox_Validated_Revert
        ManageAutoDetectCheck()
        ManageConnectionControls()
        ManageJobFolderLabel()
    End Sub

    ''' <summary>
    ''' After the base close, the evaluator reference is dropped and the grids are rebound to the
    ''' empty list. The binding source gets the type instead of an instance, so bound controls keep
    ''' their schema without holding the evaluator.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        myLSCEvaler = Nothing
        FmUF.RebindGrid(gridCopyFiles, EMPTY_FILES, Nothing, Nothing)
        FmUF.RebindGrid(gridCopyBackFiles, EMPTY_FILES, Nothing, Nothing)
        LSCModelEvaluatorBindingSource.DataSource = GetType(LSCModelEvaluator)
    End Sub

    ''' <summary>
    ''' Registers for the value-change events of the seven named properties. RemoveEvaluatorHandlers
    ''' passes the same names, so a property added here needs the matching entry there.
    ''' </summary>
    Protected Overrides Sub AddEvaluatorHandlers()
        MyBase.AddEvaluatorHandlers()
        AddAllValueChangeEvents(myLSCEvaler,
                                "LSCConnectionString",
                                "DesignFileName",
                                "AlternateFileName",
                                "JobFolder",
                                "CopyBackFolder",
                                "AutoDetectDependencies",
                                "CopyFile")
    End Sub
    Protected Overrides Sub RemoveEvaluatorHandlers()
        MyBase.RemoveEvaluatorHandlers()
        RemoveAllValueChangeEvents(myLSCEvaler,
                                   "LSCConnectionString",
                                   "DesignFileName",
                                   "AlternateFileName",
                                   "JobFolder",
                                   "CopyBackFolder",
                                   "AutoDetectDependencies",
                                   "CopyFile")
    End Sub

    ''' <summary>
    ''' Collects every LSC control check into a local log, so the tab icon reflects only LSC
    ''' results, then merges that log into errLog. Each Check call gets Nothing, and each grid row
    ''' is tested through MyDataTester lambdas over the file name shown in that row.
    ''' </summary>
    Protected Overridable Function UpdateLSCTabErrors(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Dim lctLog As New Log
        Dim tester As New MyDataTester(myLSCEvaler)
        lctLog.AddEntry(SetError(txtDesFName, myLSCEvaler.CheckDesignFileName(Nothing), ErrorIconAlignment.MiddleRight, 12))
        lctLog.AddEntry(SetError(txtAltFName, myLSCEvaler.CheckAlternateFileName(Nothing), ErrorIconAlignment.MiddleRight, 12))
        lctLog.AddEntry(SetError(btnBrowseJobFolder, myLSCEvaler.CheckJobFolder(Nothing), ErrorIconAlignment.MiddleRight, 12))
        lctLog.AddEntry(SetError(ckbAutoDetDeps, myLSCEvaler.CheckAutoDetectDependencies(Nothing), ErrorIconAlignment.MiddleRight, 12))
        lctLog.AddEntry(SetError(btnConnServer, myLSCEvaler.CheckIsOnlineWithServer(Nothing), ErrorIconAlignment.MiddleRight, 12))
        lctLog.AddEntry(SetError(btnBrowseCopyBackDir, myLSCEvaler.CheckCopyBackFolder(Nothing), ErrorIconAlignment.MiddleRight, 12))
        lctLog.Merge(FmUF.UpdateRowErrors(gridCopyFiles, Function(f As String) tester.TestFileToCopy(f), True, False))
        lctLog.Merge(FmUF.UpdateRowErrors(gridCopyBackFiles, Function(f As String) tester.TestFileToCopyBack(f), True, False))
        lctLog.AddEntry(SetError(txtConnStr, myLSCEvaler.CheckLSCConnectionString(Nothing), ErrorIconAlignment.MiddleRight, 12))
        ' An empty log clears the tab icon. Otherwise the most serious category, cast to Integer,
        ' is used as the image index, so the tab's image list order follows the category values.
        tpLSC.ImageIndex = If(lctLog.IsEmpty, -1, CInt(lctLog.MostSeriousEntryCategory))
        Return errLog.Merge(lctLog)
    End Function

    ''' <summary>
    ''' When disconnected the label shows image 1 with "Offline" and the button reads "Connect";
    ''' when connected it shows image 0 with "Online" and the button reads "Verify".
    ''' </summary>
    Private Sub ManageConnectionControls()
        Dim isConn = myLSCEvaler.IsConnectedToServer
        labServerConn.ImageIndex = If(Not isConn, OFFLINE_INDEX, ONLINE_INDEX)
        labServerConn.Text = If(isConn, "Online", "Offline")
        btnConnServer.Text = If(isConn, "Verify", "Connect")
    End Sub

    ''' <summary>
    ''' One handler serves both file grids, so the grid comes from sender rather than from a field.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        gridCopyFiles.MouseMove, gridCopyBackFiles.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(DirectCast(sender, C1FlexGrid), Nothing, toolTip, 13,
                                            e, True, False, True, 8, True)
    End Sub

#End Region
#Region "Copy Files"

    ''' <summary>
    ''' The grid is unbound, so the list index is the grid row minus the fixed header rows; with one
    ''' fixed row, grid row 1 reads FilesToCopy(0).
    ''' </summary>
    Private Sub gridCopyFiles_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridCopyFiles.GetUnboundValue
        Dim idx = e.Row - gridCopyFiles.Rows.Fixed
        e.Value = myLSCEvaler.FilesToCopy(idx)
    End Sub
    Private Sub gridCopyBackFiles_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridCopyBackFiles.GetUnboundValue
        Dim idx = e.Row - gridCopyBackFiles.Rows.Fixed
        e.Value = myLSCEvaler.FilesToCopyBack(idx)
    End Sub

#End Region
#Region "Setting Job Folder and Copy Back Folder"

    ''' <summary>
    ''' A cleared cell arrives as Nothing and is stored as an empty string, so the list never
    ''' receives a null entry from editing.
    ''' </summary>
    Private Sub gridCopyFiles_SetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles _
        gridCopyFiles.SetUnboundValue
        Dim idx = e.Row - gridCopyFiles.Rows.Fixed
        Dim fName As String = String.Empty
        If e.Value IsNot Nothing Then fName = e.Value.ToString()
        myLSCEvaler.FilesToCopy(idx) = fName
    End Sub

    ''' <summary>
    ''' The dialog starts at the combined job folder path and falls back to the default cluster
    ''' share when that comes out empty. Cancelling leaves JobFolder unchanged; otherwise the full
    ''' selected path is assigned.
    ''' </summary>
    Private Sub btnBrowseJobFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseJobFolder.Click
        Using folderDialog As New FolderBrowserDialog
            folderDialog.Description = "Choose a folder in which to store all the job data, " &
                "configuration, and input files."
            Dim folder = IO.Path.Combine(myLSCEvaler.JobFolderPath, myLSCEvaler.JobFolder)
            If String.IsNullOrEmpty(folder) Then folder = "\\LSC\_CLUSTER\"
            folderDialog.SelectedPath = folder
            Dim result = folderDialog.ShowDialog()
            If result <> DialogResult.OK Then Return
            myLSCEvaler.JobFolder = folderDialog.SelectedPath
        End Using
    End Sub

    ''' <summary>
    ''' The dialog starts at the solver's data directory with environment variables expanded,
    ''' because the dialog needs a literal path.
    ''' </summary>
    Private Sub btnBrowseCopyBackDir_Click(sender As Object, e As EventArgs) Handles btnBrowseCopyBackDir.Click
        Using folderDialog As New FolderBrowserDialog
            folderDialog.Description = "Choose a folder in which to copy all the indicated files back " &
                "to after each job."
            Dim folder = TMODriver.INSTANCE.Solver.DataDirectory
            folderDialog.SelectedPath = Common.Util.UtilFuncs.ResolveEnvironmentVariables(folder)
            Dim result = folderDialog.ShowDialog()
            If result <> DialogResult.OK Then Return
            myLSCEvaler.CopyBackFolder = folderDialog.SelectedPath
        End Using
    End Sub

#End Region
#Region "Auto Detect Dependencies"
    ''' <summary>
    ''' Pushes the user's checkbox change into the evaluator.
    ''' </summary>
    Private Sub ckbAutoDetDeps_CheckedChanged(sender As Object, e As EventArgs) Handles ckbAutoDetDeps.CheckedChanged
        myLSCEvaler.AutoDetectDependencies = ckbAutoDetDeps.Checked
    End Sub
    ''' <summary>
    ''' The handler is detached while Checked is set from the evaluator, so syncing does not write
    ''' the same value back and trigger ChangedAutoDetectDependencies again.
    ''' </summary>
    Private Sub ManageAutoDetectCheck()
        RemoveHandler ckbAutoDetDeps.CheckedChanged, AddressOf ckbAutoDetDeps_CheckedChanged
        ckbAutoDetDeps.Checked = myLSCEvaler.AutoDetectDependencies
        AddHandler ckbAutoDetDeps.CheckedChanged, AddressOf ckbAutoDetDeps_CheckedChanged
    End Sub
    ''' <summary>
    ''' The label shows the base path plus a separator, so the text box holds only the part below
    ''' it. The label's width changes with the text, so the text box is refitted right after.
    ''' </summary>
    Private Sub ManageJobFolderLabel()
        labLSCJobFolder.Text = "LSC Job Folder: " & myLSCEvaler.JobFolderPath & IO.Path.DirectorySeparatorChar
        ManageJobFolderField()
    End Sub
    ''' <summary>
    ''' Keeps the text box's right edge fixed and starts it at the label's right edge. If the label
    ''' reaches past it, the box keeps a 10-pixel width; for example, with right 400 and label right
    ''' 420, left becomes 390 and width 10.
    ''' </summary>
    Private Sub ManageJobFolderField()
        Dim right As Integer = txtLSCJobFolder.Right
        Dim left As Integer = labLSCJobFolder.Right
        If left > right Then left = right - 10
        txtLSCJobFolder.Left = left
        txtLSCJobFolder.Width = right - left
    End Sub
    ''' <summary>
    ''' Runs on any change to the evaluator's value, including undo, and re-syncs the checkbox
    ''' without re-raising the change.
    ''' </summary>
    Private Sub myLSCEvaler_ChangedAutoDetectDependencies(sender As LSCModelEvaluator,
                                 args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
        Handles myLSCEvaler.ChangedAutoDetectDependencies
        ManageAutoDetectCheck()
    End Sub
#End Region
#Region "Copy Files"
    ''' <summary>
    ''' Per form instance, the folder the next Add dialog opens in; it starts at My Documents.
    ''' </summary>
    Private _lastPath As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
    ''' <summary>
    ''' Each selected file is appended in dialog order, and _lastPath ends at the directory of the
    ''' last one, so the next dialog opens there.
    ''' </summary>
    Private Sub btnAddCopyFile_Click(sender As Object, e As EventArgs) Handles btnAddCopyFile.Click
        Using opnDlg = New OpenFileDialog() With {.Multiselect = True}
            opnDlg.InitialDirectory = _lastPath
            opnDlg.Filter = "All Files (*.*)|*.*"
            If opnDlg.ShowDialog() <> DialogResult.OK Then Return
            For Each f In opnDlg.FileNames
                myLSCEvaler.FilesToCopy.Add(f)
                _lastPath = IO.Path.GetDirectoryName(f)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Keeps the job folder field fitted beside its label after resizing.
    ''' </summary>
    Private Sub me_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ManageJobFolderField()
    End Sub

    ''' <summary>
    ''' A connection change refreshes the status label, the button text and the job folder label,
    ''' and asks for a new error check.
    ''' </summary>
    Private Sub myLSCEvaler_ChangedServerConnection(sender As LSCModelEvaluator,
                                                    args As ModifiedValueEventArgs(Of Boolean)) _
        Handles myLSCEvaler.ChangedServerConnection
        ManageConnectionControls()
        ManageJobFolderLabel()
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Runs while the connection string is changing, refreshing the same controls as a connection
    ''' change and flagging an error check.
    ''' </summary>
    Private Sub myLSCEvaler_ChangingLSCConnectionString(sender As LSCModelEvaluator,
                                                        args As ModifyingValueEventArgs(Of String)) _
        Handles myLSCEvaler.ChangingLSCConnectionString
        ManageConnectionControls()
        ManageJobFolderLabel()
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Reuses the revert-on-validate helper to refresh the text box from the bound value when
    ''' JobFolder changes outside the box, such as from the browse button.
    ''' </summary>
    Private Sub myLSCEvaler_ChangedJobFolder(sender As LSCModelEvaluator,
                                             args As ModifiedValueWithUndoEventArgs(Of String)) _
        Handles myLSCEvaler.ChangedJobFolder
        UF.boundTextBox_Validated_Revert(txtLSCJobFolder, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Rereads the bound value after validation, so the box shows what the evaluator actually
    ''' stored rather than what was typed.
    ''' </summary>
    Private Sub txtLSCJobFolder_Validated(sender As Object, e As EventArgs) Handles txtLSCJobFolder.Validated
        txtLSCJobFolder.DataBindings("Text").ReadValue()
    End Sub

#End Region
#Region "Property Grid Helper Functions"
    ''' <summary>
    ''' Returns the bound string of the grid's current row.
    ''' </summary>
    Private Function GetSelectedFileToCopy() As String
        Return FmUF.GetBoundRowItem(Of String)(gridCopyFiles, gridCopyFiles.Row)
    End Function
    ''' <summary>
    ''' The collection is taken before any removal, so deleting does not change the set being
    ''' iterated.
    ''' </summary>
    Private Function GetSelectedFilesToCopy() As Common.Collections.IReadOnlyCollection(Of String)
        Return FmUF.GetSelectedBoundRowItems(Of String)(gridCopyFiles, True)
    End Function

#End Region
#Region "Context Menu Handles"

    ''' <summary>
    ''' Delete is enabled only when at least one row is selected.
    ''' </summary>
    Private Sub cmsCopyFiles_Opening(sender As Object, e As CancelEventArgs) Handles cmsCopyFiles.Opening
        cmsItemDeleteCopyFile.Enabled = FmUF.SelectedRowCount(gridCopyFiles, False) > 0
    End Sub
    ''' <summary>
    ''' Files are removed by value from the evaluator's list; the grid follows through its binding.
    ''' </summary>
    Private Sub cmsItemDeleteCopyFile_Click(sender As Object, e As EventArgs) Handles cmsItemDeleteCopyFile.Click
        Dim files = GetSelectedFilesToCopy()
        For Each f In files
            myLSCEvaler.FilesToCopy.Remove(f)
        Next
    End Sub

#End Region
#Region "Connection Controls"
    ''' <summary>
    ''' Verifying reuses ConnectToServer; the status controls change only through the evaluator's
    ''' ChangedServerConnection event.
    ''' </summary>
    Private Sub btnConnServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnConnServer.Click
        myLSCEvaler.ConnectToServer()
        NeedsErrorCheck = True
    End Sub

#End Region
#Region "Copy Back Files"
    ''' <summary>
    ''' The TextBox is hosted in the dialog and read after it closes. Any result other than Cancel
    ''' is accepted, an empty entry is ignored, and the text may be a name or a pattern.
    ''' </summary>
    Private Sub btnAddCopyBackFile_Click(sender As Object, e As EventArgs) Handles btnAddCopyBackFile.Click
        Dim tb As New TextBox
        Using dlg As New Common.GUI.Util.BasicDialog(Of TextBox)("Enter the File Name or Pattern", tb, True, True)
            If dlg.ShowDialog() = DialogResult.Cancel Then Return
            If Not String.IsNullOrEmpty(tb.Text) Then myLSCEvaler.FilesToCopyBack.Add(tb.Text)
        End Using
    End Sub
#End Region

#Region "Force Use of Parameterized Constructor"

    ''' <summary>
    ''' Keeps the parameterless constructor out of public use.
    ''' </summary>
    Protected Sub New()
        ' Used by the designer; it leaves myLSCEvaler unset.
        Call InitializeComponent()
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Returns a <see cref="frmConfigureLSCModelEvaluator">frmConfigureLSCModelEvaluator</see> without showing it.
    ''' </summary>
    ''' <param name="evaler">The evaler to be displayed and/or modified
    ''' by this <see cref="frmConfigureLSCModelEvaluator">frmConfigureLSCModelEvaluator</see>,
    ''' used by both the base class and this form.</param>
    ''' <param name="parent">The parent form for this form to use.</param>
    Public Sub New(ByVal evaler As LSCModelEvaluator, ByVal parent As System.Windows.Forms.Form,
                   ByVal utils As Utilities)
        ' The base form receives the same evaluator. myLSCEvaler is set after InitializeComponent,
        ' before OnLoad needs it.
        MyBase.New(evaler, parent, utils)
        InitializeComponent()
        myLSCEvaler = evaler
    End Sub

#End Region


    ''' <summary>
    ''' Wraps the evaluator so grid rows can be tested through simple lambdas. With no evaluator,
    ''' the per-file tests return an empty log, so rows show no error.
    ''' </summary>
    Private Class MyDataTester
        Private _evaluator As LSCModelEvaluator
        Public Function TestEvaluator(ByVal toTest As LSCModelEvaluator) As Log
            Return Test(toTest)
        End Function
        ''' <summary>
        ''' Shared, so it ignores _evaluator and checks only the evaluator passed in.
        ''' </summary>
        Public Shared Function Test(ByVal toTest As LSCModelEvaluator) As Log
            Return toTest.VerifyUsability(Nothing)
        End Function
        Public Function TestFileToCopy(fName As String) As Log
            If _evaluator Is Nothing Then Return New Log
            Return _evaluator.TestFileToCopy(fName, Nothing)
        End Function
        Public Function TestFileToCopyBack(fName As String) As Log
            If _evaluator Is Nothing Then Return New Log
            Return _evaluator.TestFileToCopyBack(fName, Nothing)
        End Function
        Public Sub New(Optional evaler As LSCModelEvaluator = Nothing)
            _evaluator = evaler
        End Sub
    End Class
End Class
