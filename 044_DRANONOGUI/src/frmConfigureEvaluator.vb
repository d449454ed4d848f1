' Lets a user edit an Evaluator's settings on two tabs. The indirect tab covers an external
' driver, a file directory, and parameter and result file patterns, and previews them as an
' example command line. The direct tab holds a list of .NET assemblies and, for each direct
' response function, an assembly and evaluator-class mapping, shown in two C1FlexGrid grids.
' Controls are bound to the evaluator, and edits are written back through it. Its change events
' then reload the grid combo lists, rebuild the preview, push undo packs onto the form's undo
' stack and raise NeedsChecks, while its cancel events revert the bound controls. Error icons come
' from the evaluator's Check methods and from the nested tester, which tests each grid row. The
' public constructor must set myEvaluator before OnLoad runs, and OnFormClosed removes the
' handlers before clearing it.
Imports System.ComponentModel
Imports System.IO
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Logging
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.Controls
Imports DRANONO.GUI.Controls

Partial Public Class frmConfigureEvaluator
    Inherits TMOForm

#Region "EvaluatorDataTester Class"
    ''' <summary>
    ''' Factory for the tester that validates an evaluator from the wizard tree; the subclass it
    ''' returns is private, so callers only see EvaluatorDataTester.
    ''' </summary>
    Public Shared Function CreateModelDataTester(evaler As Evaluator) As EvaluatorDataTester
        Return New MyDataTester(evaler)
    End Function
    ''' <summary>
    ''' Overridable hook so derived forms can supply a different tester; by default it delegates to
    ''' the shared factory.
    ''' </summary>
    Public Overridable Function GetDataTester(evaler As Evaluator) As EvaluatorDataTester
        Return CreateModelDataTester(evaler)
    End Function
    ''' <summary>
    ''' Tester used both by the wizard (through TestEntry) and by this form's direct tab, which
    ''' calls its row-level tests once per grid row.
    ''' </summary>
    Private Class MyDataTester
        Inherits EvaluatorDataTester


#Region "WizardTreeEntryDataTester Implementation"
        ''' <summary>
        ''' The entry and manager are ignored; the result depends only on the evaluator the tester
        ''' was built with.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return TestEvaluator(Me.Evaluator)
        End Function
#End Region

        Public Function TestEvaluator(toTest As Evaluator) As Log
            Return Test(toTest, Nothing)
        End Function
        ''' <summary>
        ''' Delegates the whole usability check to the evaluator; an errLog passed in is handed on
        ''' to VerifyUsability.
        ''' </summary>
        Public Shared Function Test(toTest As Evaluator, Optional errLog As Log = Nothing) As Log
            Return toTest.VerifyUsability(errLog)
        End Function

        Public Function TestAssembly(assm As String) As Log
            ' With no evaluator there is nothing to test, so an empty log means "no errors" for
            ' that row.
            If Evaluator Is Nothing Then Return New Log()
            Return Evaluator.TestAssembly(assm, Nothing)
        End Function
        ''' <summary>
        ''' Checks one response function in two steps: first its direct input, then the evaluator
        ''' class currently mapped to it. Both steps add to the same log, so one row can show
        ''' several entries.
        ''' </summary>
        Public Function TestResponseFunction(respFunc As ResponseFunction) As Log
            Dim toRet As Log = New Log()
            If Evaluator Is Nothing Then Return toRet
            Evaluator.TestResponseFunctionDirectInput(respFunc, toRet)

            ' The mapped class may be Nothing when none is assigned; TestEvaluatorClassType
            ' receives it as it is.
            Dim evalerClass As Type = Evaluator.DirectEvaluator(respFunc)
            Evaluator.TestEvaluatorClassType(evalerClass, toRet)

            Return toRet
        End Function
        Sub New(evaler As Evaluator)
            MyBase.New(evaler)
        End Sub
    End Class
#End Region

#Region "Protected Properties"

    ''' <summary>
    ''' Tooltip text for the assemblies grid, keyed by column name; filled once in the shared
    ''' constructor.
    ''' </summary>
    Private Shared ReadOnly ASSM_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Tooltip text for the response-function grid, keyed by column name; keys must match the
    ''' grid's column names for a tooltip to be found.
    ''' </summary>
    Private Shared ReadOnly RESP_FUNC_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Shared empty list used as the fallback source when rebinding the assemblies grid, and as the
    ''' source on close so the grid drops the evaluator's assembly names.
    ''' </summary>
    Private Shared ReadOnly EMPTY_ASSMS As ObservableBindingList(Of String) = New ObservableBindingList(Of String)

    ''' <summary>
    ''' The evaluator being configured; WithEvents wires the Handles clauses below to its change and
    ''' cancel events.
    ''' </summary>
    Protected WithEvents myEvaluator As Evaluator

    ''' <summary>
    ''' Local copy of the evaluator's direct response functions, filled in OnLoad and bound to the
    ''' response-function grid; its row order is what copy-down uses.
    ''' </summary>
    Private WithEvents myRespFuncs As New UIDObservableKeyedBindingListWithUndo(Of ResponseFunction)(8, SortType.Default)

    ''' <summary>
    ''' Maps each grid to its column descriptions so one MouseMove handler can serve both grids.
    ''' </summary>
    Private ReadOnly _propDescs As _
        New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' Starts with no evaluator; OnLoad attaches it and OnFormClosed detaches it, so file-existence
    ''' events only arrive while the form is open.
    ''' </summary>
    Private WithEvents myEvalWatcher As New EvaluatorFileWatcher(Nothing)

#End Region


#Region "Protected Methods"

    ''' <summary>
    '''   Loads form for configuring the evaluator.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)

        ' The base load runs first, so its setup is in place before the grids and bindings are
        ' configured here.
        MyBase.OnLoad(e)

        If DesignMode Then Exit Sub 'Otherwise VS crashes

        ' The grids are initialized before any binding or column lookup below uses them.
        DefaultInitializeGrid(gridAssemblies, True, True)
        DefaultInitializeGrid(gridRespFuncs, True, True)

        ' Add evaluators:

        'Excludes response kinds that the evaluators cannot handle
        Dim respFuncs As IReadOnlyKeyedCollection(Of Guid, ResponseFunction) =
            myEvaluator.GetAllDirectResponseFunctions()

        ' Only response functions that the evaluator reports as direct-capable are copied into the
        ' grid list.
        For Each respFunc As ResponseFunction In respFuncs
            myRespFuncs.Add(respFunc)
        Next

        ' Set enumerated types for combo boxes:

        comboWndStyle.DataSource = [Enum].GetValues(GetType(Diagnostics.ProcessWindowStyle))


        ' Database bind textbox values:

        EvaluatorBindingSource.DataSource = myEvaluator
        ' The grid binds to the local list rather than to the evaluator, while the text boxes bind
        ' to the evaluator itself.
        ResponseFunctionBindingSource.DataSource = myRespFuncs

        ' Bind the assemblies grid.
        RebindGrid(Of String)(gridAssemblies, myEvaluator.DirectAssemblies, EMPTY_ASSMS, Nothing)

        ' Initialize hooks for error reporting user interface:
        AddEvaluatorHandlers()

        ' Builds the Assembly column's drop-down from the assembly list, which must already be
        ' bound.
        ReloadAssemblyCombo()

        ' These must be set before the first MouseMove, which indexes _propDescs by the grid
        ' without a check.
        _propDescs(gridAssemblies) = ASSM_DESCS
        _propDescs(gridRespFuncs) = RESP_FUNC_DESCS

        ' Create image list in preparation for error reporting user interface:
        Dim curErrCats = LogEntry.Categories
        ' Adds one icon per LogEntry category, keyed by the category's text, walking from the last
        ' category to the first.
        With ilErrors.Images
            For i As Int32 = curErrCats.Count - 1 To 0 Step -1
                .Add(curErrCats(i).ToString(), LogEntry.Icon(curErrCats(i)))
            Next
        End With

        ' Prevent manual modification of response function owner property in the grid:

        gridRespFuncs.Cols("OwnerCol").Style = gridRespFuncs.Styles("ReadOnly")

        ' Fills the command-line preview once; after that, the indirect change handlers keep it
        ' current.
        RebuildCommandLine()

        ' If the user isn't using the indirect method, and direct is allowed, * switch tabs *
        ' to Direct.
        If myEvaluator.GetAllIndirectResponseFunctions().Count = 0 AndAlso respFuncs.Count > 0 Then
            ' Opens on the direct tab only when no response function uses the indirect method and
            ' at least one direct one exists; otherwise the designer's default tab stays selected.
            tcEvalConfig.SelectedTab = tpDirect
        End If

        ' Each bound text box gets Escape-to-revert and revert-after-validation handlers, so a
        ' rejected edit shows the evaluator's value again.
        AddHandler txtName.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtName.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtDriver.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtDriver.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtFileDir.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtFileDir.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtParamPat.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtParamPat.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtResultPat.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtResultPat.Validated, AddressOf boundTextBox_Validated_Revert

        ' The window-style combo gets the same pair of handlers, in their combo-box form.
        AddHandler comboWndStyle.KeyUp, AddressOf boundComboBox_KeyUp_EscapeRevert
        AddHandler comboWndStyle.Validated, AddressOf boundComboBox_Validated_Revert

        ' The watcher is attached only now, after handlers and bindings exist, so its events find
        ' a ready form.
        myEvalWatcher.Evaluator = myEvaluator

        ' Shows the shared toolbar but hides the file and clipboard buttons.
        ShowToolBar = True
        tsbFileOpen.Visible = False
        tsbFileNew.Visible = False
        tsbFilePrint.Visible = False
        tsbEditCut.Visible = False
        tsbEditCopy.Visible = False
        tsbEditPaste.Visible = False
        tssEditItems.Visible = False
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Must run before myEvaluator is cleared, because RemoveEvaluatorHandlers returns at once
        ' when the evaluator is Nothing and the handlers would stay attached.
        RemoveEvaluatorHandlers()

        ' Binding to the type instead of the instance detaches the controls from the evaluator
        ' while keeping the binding schema.
        EvaluatorBindingSource.DataSource = GetType(Evaluator)
        myEvaluator = Nothing

        ' Release assembly names
        RebindGrid(Of String)(gridAssemblies, EMPTY_ASSMS, Nothing, Nothing)

        ' The watcher is detached after the base close; from then on it watches no evaluator.
        MyBase.OnFormClosed(e)
        myEvalWatcher.Evaluator = Nothing
    End Sub

    ''' <summary>
    ''' Collects errors in a fixed order: base-form checks, then the indirect tab, then the direct
    ''' tab, then the name field. Each step adds to the same log, and that log is returned.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        UpdateIndirectTabErrors(errLog)
        UpdateDirectTabErrors(errLog)

        errLog.AddEntry(SetError(txtName, myEvaluator.CheckStringID(), ErrorIconAlignment.MiddleRight))
        Return errLog
    End Function

    ''' <summary>
    ''' An ImageIndex of -1 removes the error icon from both tab headers.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        tpIndirect.ImageIndex = -1
        tpDirect.ImageIndex = -1
    End Sub

    ''' <summary>
    ''' Fixed help page for this form.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "Error.html"
        End Get
    End Property

    ''' <summary>
    ''' Checks each indirect setting and puts an error icon beside its control. The worst category
    ''' found becomes the tab's icon. When no log was passed in, the log as ValidateLog leaves it
    ''' collects the entries and is returned. Otherwise a fresh log collects them and is merged into
    ''' the caller's, so the tab icon reflects only this tab's errors.
    ''' </summary>
    Protected Overridable Function UpdateIndirectTabErrors(Optional errLog As Log = Nothing) As Log
        Dim newLog As Boolean = (errLog Is Nothing)
        ValidateLog(errLog)

        With myEvaluator
            Dim myErrLog As Log = If(newLog, errLog, New Log())

            myErrLog.AddEntry(SetError(btnDriverBrowse, .CheckIndirectEvaluationDriver(Nothing), ErrorIconAlignment.MiddleRight, 12))
            myErrLog.AddEntry(SetError(btnFileDirBrowse, .CheckIndirectFileDirectory(Nothing), ErrorIconAlignment.MiddleRight, 12))
            myErrLog.AddEntry(SetError(txtParamPat, .CheckIndirectParameterFilePattern(Nothing), ErrorIconAlignment.MiddleRight, 12))
            myErrLog.AddEntry(SetError(txtResultPat, .CheckIndirectResultFilePattern(Nothing), ErrorIconAlignment.MiddleRight, 12))
            myErrLog.AddEntry(SetError(ckbPurgeFiles, .CheckPurgeIndirectFiles(Nothing), ErrorIconAlignment.MiddleRight, 12))

            ' An empty log clears the tab icon; otherwise the most serious category, as an
            ' integer, is used as the image index.
            tpIndirect.ImageIndex = If(myErrLog.IsEmpty, -1, CInt(myErrLog.MostSeriousEntryCategory))

            Return If(newLog, myErrLog, errLog.Merge(myErrLog))
        End With
    End Function

    ''' <summary>
    ''' Runs the tester over every row of both direct-tab grids and puts per-row error marks on
    ''' them. The two grids' results are combined to set the direct tab's icon, with the same
    ''' new-log and merge handling as the indirect tab.
    ''' </summary>
    Protected Overridable Function UpdateDirectTabErrors(Optional errLog As Log = Nothing) As Log
        Dim newLog As Boolean = (errLog Is Nothing)
        ValidateLog(errLog)
        Dim myTester As New MyDataTester(myEvaluator)
        Dim myErrLog As Log = If(newLog, errLog, New Log())

        ' Each assembly row is tested on its own; the lambda receives the row's bound string.
        myErrLog.Merge(UpdateRowErrors(Of String)(gridAssemblies, Function(assm) myTester.TestAssembly(assm), True, False))
        myErrLog.Merge(UpdateRowErrors(Of ResponseFunction) _
            (gridRespFuncs,
             Function(respFunc) myTester.TestResponseFunction(respFunc), True, False))

        tpDirect.ImageIndex = If(myErrLog.IsEmpty, -1, CInt(myErrLog.MostSeriousEntryCategory))

        Return If(newLog, myErrLog, errLog.Merge(myErrLog))
    End Function

    ''' <summary>
    ''' Does not preseve existing handlers. Not idempotent
    ''' </summary>
    Protected Overridable Sub AddEvaluatorHandlers()
        If myEvaluator Is Nothing Then Return
        ' Subscribes to change events for these evaluator properties; the list must stay identical
        ' to the one in RemoveEvaluatorHandlers, or handlers are left behind on close.
        AddAllValueChangeEvents(myEvaluator,
                                "IndirectFileDirectory",
                                "IndirectEvaluationDriver",
                                "StringID",
                                "IndirectParameterFilePattern",
                                "IndirectResultFilePattern",
                                "PurgeIndirectFiles",
                                "DirectAssemblyMapping",
                                "DirectEvaluationClassMapping",
                                "IsBatchEvaluator",
                                "TrackVisitationStatistics",
                                "IndirectWindowStyle")
    End Sub

    Protected Overridable Sub RemoveEvaluatorHandlers()
        ' The guard means this does nothing once the evaluator is cleared, which is why
        ' OnFormClosed calls it first.
        If myEvaluator Is Nothing Then Return
        RemoveAllValueChangeEvents(myEvaluator,
                                   "IndirectFileDirectory",
                                   "IndirectEvaluationDriver",
                                   "StringID",
                                   "IndirectParameterFilePattern",
                                   "IndirectResultFilePattern",
                                   "PurgeIndirectFiles",
                                   "DirectAssemblyMapping",
                                   "DirectEvaluationClassMapping",
                                   "IsBatchEvaluator",
                                   "TrackVisitationStatistics",
                                   "IndirectWindowStyle")
    End Sub

#End Region
#Region "Private Methods"

    ''' <summary>
    ''' Rebuilds the drop-down of the response-function grid's Assembly column as a pipe-separated
    ''' C1FlexGrid combo list, always ending with "&lt;None&gt;". For example, assemblies "a.dll"
    ''' and "b.dll" give "a.dll|b.dll|&lt;None&gt;", and an empty list gives just "&lt;None&gt;".
    ''' </summary>
    Private Sub ReloadAssemblyCombo()
        ' Reload assembly names in DataGrid
        Dim newAssemblyNames As New Text.StringBuilder(255)
        With Assemblies()
            For i As Int32 = 0 To .Count - 1
                newAssemblyNames.Append(.Item(i))
                newAssemblyNames.Append("|"c)
            Next
        End With
        ' "<None>" is the value that gridRespFuncs_SetUnboundValue maps back to Nothing.
        gridRespFuncs.Cols("Assembly").ComboList = newAssemblyNames.ToString() & "<None>"

    End Sub

    ''' <summary>
    ''' The Class column's combo list is shared by the whole column, so it is rebuilt on each
    ''' selection change to hold the classes of the selected row's assembly only.
    ''' </summary>
    Private Sub ReloadEvaluatorClassCombo()
        ' Reload evaluator class names in DataGrid
        Dim selRespFunc As ResponseFunction = GetSelectedBoundRowItem(Of ResponseFunction)(gridRespFuncs)

        Dim EvalerClasses As New Text.StringBuilder
        ' With no selected row, no assembly, or no class list, only "<None>" is offered.
        If selRespFunc IsNot Nothing Then
            Dim myAssm = myEvaluator.DirectAssembly(selRespFunc)
            If myAssm IsNot Nothing Then
                Dim classes As IReadOnlyKeyedCollection(Of String, Type) =
                    myEvaluator.DirectEvaluatorClasses(myAssm)
                If classes IsNot Nothing Then
                    For i As Int32 = 0 To classes.Count - 1
                        ' Only the class's short Name is listed; SetUnboundValue and copy-down
                        ' look classes up again by this name.
                        EvalerClasses.Append(classes.Item(i).Name)
                        EvalerClasses.Append("|"c)
                    Next
                End If
            End If
        End If
        gridRespFuncs.Cols("Class").ComboList = EvalerClasses.ToString() & "<None>"
    End Sub

#End Region

#Region "Indirect Telemetry Driver Configuration TextBox Event Handlers"

    ''' <summary>
    ''' Shows an example call with the driver and the first parameter and result files, or the first
    ''' missing setting in the order driver, directory, parameter pattern, result pattern. Each "#"
    ''' in a pattern becomes "1". For example, driver "C:\t\run.exe", directory "C:\w", "in#.txt"
    ''' and "out#.txt" give &gt;&gt; "C:\t\run.exe" "C:\w\in1.txt" "C:\w\out1.txt".
    ''' </summary>
    Private Sub RebuildCommandLine()
        ' Build the command line example and output it
        With myEvaluator
            ' The driver and directory have environment variables resolved before the empty
            ' checks, so a path made only of an unresolved variable is checked after expansion.
            Dim driver As String = ResolveEnvironmentVariables(.IndirectEvaluationDriver)
            Dim parPattern As String = .IndirectParameterFilePattern
            Dim resPattern As String = .IndirectResultFilePattern
            Dim dir As String = ResolveEnvironmentVariables(.IndirectFileDirectory)

            If String.IsNullOrEmpty(driver) Then
                txtCmdLine.Text = ">> !Missing evaluation driver."
                Exit Sub
            End If

            If String.IsNullOrEmpty(dir) Then
                txtCmdLine.Text = ">> !Missing file directory."
                Exit Sub
            End If

            If String.IsNullOrEmpty(parPattern) Then
                txtCmdLine.Text = ">> !Missing parameter file pattern."
                Exit Sub
            End If

            If String.IsNullOrEmpty(resPattern) Then
                txtCmdLine.Text = ">> !Missing results file pattern."
                Exit Sub
            End If

            txtCmdLine.Text = ">> """ & driver & """ """ & Path.Combine(dir, parPattern.Replace("#"c, "1"c)) _
                & """ """ & Path.Combine(dir, resPattern.Replace("#"c, "1"c)) & """"c
        End With
    End Sub

    ''' <summary>
    ''' Opens the shared notes editor on the evaluator.
    ''' </summary>
    Private Sub btnNotes_Click(sender As Object, e As EventArgs) Handles btnNotes.Click
        EditNotes(myEvaluator, False)
    End Sub


    ''' <summary>
    ''' Starts the file dialog in the folder of the current driver, or in My Documents when there is
    ''' no driver or no folder part can be taken from it.
    ''' </summary>
    Private Sub btnDriverBrowse_Click(sender As Object, e As EventArgs) Handles btnDriverBrowse.Click
        ' Sets default folder for it.
        Using dlgOpen As New OpenFileDialog()
            Dim defaultDirectory As String = myEvaluator.IndirectEvaluationDriver
            If Not String.IsNullOrEmpty(defaultDirectory) Then defaultDirectory = Path.GetDirectoryName(defaultDirectory)

            If String.IsNullOrEmpty(defaultDirectory) Then
                defaultDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If
            dlgOpen.InitialDirectory = defaultDirectory

            ' Filter for executable or batch file.
            dlgOpen.Filter = "Executables (*.exe; *.bat)|*.exe;*.bat|All Files (*.*)|*.*"

            ' returns DialogResult.OK (i.e., 1)    if successful; 
            ' returns DialogResult.Cancel (i.e., 2)  if not.
            If dlgOpen.ShowDialog() = DialogResult.OK Then
                ' Setting the property raises the evaluator's change event, which rebuilds the
                ' command-line preview.
                myEvaluator.IndirectEvaluationDriver = dlgOpen.FileName
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Starts the folder browser at the current file directory, or at My Documents when none is
    ''' set.
    ''' </summary>
    Private Sub btnFileDirBrowse_Click(sender As Object, e As EventArgs) Handles btnFileDirBrowse.Click
        ' Select file directory for parameter and result files:
        Using BrowseDirFolder As New FolderBrowserDialog()
            Dim defaultDirectory As String = myEvaluator.IndirectFileDirectory

            If String.IsNullOrEmpty(defaultDirectory) Then
                defaultDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            End If
            BrowseDirFolder.RootFolder = Environment.SpecialFolder.MyComputer
            BrowseDirFolder.SelectedPath = defaultDirectory

            ' Show the button for making a new folder.
            BrowseDirFolder.ShowNewFolderButton = True

            ' Sets descriptive text in folder window.
            BrowseDirFolder.Description =
                "Choose the folder in which to write external evaluation parameter files and from which to read the result files."

            If BrowseDirFolder.ShowDialog() = DialogResult.OK Then
                ' Writing the property raises the change event, which refreshes the command-line
                ' preview.
                myEvaluator.IndirectFileDirectory = BrowseDirFolder.SelectedPath
            End If
        End Using
    End Sub

#End Region

#Region "Configure Evaluator Events"

    ''' <summary>
    ''' Adding an assembly changes the choices in the Assembly column, records the evaluator's undo
    ''' pack on the form, and flags the form for checks.
    ''' </summary>
    Private Sub myEvaluator_AddedDirectAssembly(sender As Evaluator,
                                                args As ModifiedListWithUndoEventArgs(Of String)) _
        Handles myEvaluator.AddedDirectAssembly
        ReloadAssemblyCombo()

        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' The class choices depend on a row's assembly, so remapping an assembly rebuilds the Class
    ''' combo list.
    ''' </summary>
    Private Sub myEvaluator_ChangedDirectAssemblyMapping(sender As Evaluator,
                                                         args As ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, String)) _
        Handles myEvaluator.ChangedDirectAssemblyMapping
        ReloadEvaluatorClassCombo()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub myEvaluator_ChangedDirectEvaluationClassMapping(sender As Evaluator,
                                                                args As ModifiedDependentValueWithUndoEventArgs(Of ResponseFunction, Type)) _
        Handles myEvaluator.ChangedDirectEvaluationClassMapping
        ' The Class cells are unbound, so the grid is repainted to fetch the new class names.
        UndoStack.Push(args.UndoPack)

        gridRespFuncs.Invalidate()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub myEvaluator_ChangedIndirectEvaluationDriver(sender As Evaluator,
                                                            args As ModifiedValueWithUndoEventArgs(Of String)) _
        Handles myEvaluator.ChangedIndirectEvaluationDriver
        ' The four indirect settings each rebuild the preview when they change; each of them is an
        ' input to RebuildCommandLine.
        RebuildCommandLine()
    End Sub

    Private Sub myEvaluator_ChangedIndirectFileDirectory(sender As Evaluator,
                                                         args As ModifiedValueWithUndoEventArgs(Of String)) _
        Handles myEvaluator.ChangedIndirectFileDirectory
        RebuildCommandLine()
    End Sub

    Private Sub myEvaluator_ChangedIndirectParameterFilePattern(sender As Evaluator,
                                                                args As ModifiedValueWithUndoEventArgs(Of String)) _
        Handles myEvaluator.ChangedIndirectParameterFilePattern
        RebuildCommandLine()
    End Sub

    Private Sub myEvaluator_ChangedIndirectResultFilePattern(sender As Evaluator,
                                                             args As ModifiedValueWithUndoEventArgs(Of String)) _
        Handles myEvaluator.ChangedIndirectResultFilePattern
        RebuildCommandLine()
    End Sub

#End Region

#Region "Configure Evaluator Cancel Events"

    ''' <summary>
    ''' When the evaluator rejects a change, the bound control is reset to the property's current
    ''' value.
    ''' </summary>
    Private Sub myEvaluator_ChangeIndirectEvaluationDriverCanceled(sender As Evaluator, args As ModifyValueCanceledEventArgs(Of String)) Handles myEvaluator.ChangeIndirectEvaluationDriverCanceled
        RevertBoundTextField(txtDriver, "Text")
    End Sub

    Private Sub myEvaluator_ChangeIndirectFileDirectoryCanceled(sender As Evaluator, args As ModifyValueCanceledEventArgs(Of String)) Handles myEvaluator.ChangeIndirectFileDirectoryCanceled
        RevertBoundTextField(txtFileDir, "Text")
    End Sub

    Private Sub myEvaluator_ChangeIsBatchEvaluatorCanceled(sender As Evaluator, args As ModifyValueCanceledEventArgs(Of Boolean)) Handles myEvaluator.ChangeIsBatchEvaluatorCanceled
        ' Check boxes revert through their Checked binding rather than Text.
        RevertBoundControl(ckbBatchEval, "Checked")
    End Sub

    Private Sub myEvaluator_ChangeTrackVisitationStatisticsCanceled(sender As Evaluator, args As ModifyValueCanceledEventArgs(Of Boolean)) Handles myEvaluator.ChangeTrackVisitationStatisticsCanceled
        RevertBoundControl(ckbTrackVisStats, "Checked")
    End Sub

    Private Sub myEvaluator_ChangeParameterFilePatternCanceled(sender As Evaluator, args As ModifyValueCanceledEventArgs(Of String)) Handles myEvaluator.ChangeIndirectParameterFilePatternCanceled
        RevertBoundTextField(txtParamPat, "Text")
    End Sub

    Private Sub myEvaluator_ChangePurgeIndirectFilesCanceled(sender As Evaluator, args As ModifyValueCanceledEventArgs(Of Boolean)) Handles myEvaluator.ChangePurgeIndirectFilesCanceled
        RevertBoundControl(ckbPurgeFiles, "Checked")
    End Sub

    Private Sub myEvaluator_ChangeIndirectResultFilePatternCanceled(sender As Evaluator, args As ModifyValueCanceledEventArgs(Of String)) Handles myEvaluator.ChangeIndirectResultFilePatternCanceled
        RevertBoundTextField(txtResultPat, "Text")
    End Sub

    ''' <summary>
    ''' The name change is raised through the evaluator's string-identified interface, hence the
    ''' sender type.
    ''' </summary>
    Private Sub myEvaluator_ChangeStringIDCanceled(sender As IStringIdentified, args As ModifyValueCanceledEventArgs(Of String)) Handles myEvaluator.ChangeStringIDCanceled
        RevertBoundTextField(txtName, "Text")
    End Sub

#End Region

#Region "gridAssemblies Event Handlers"

    ''' <summary>
    ''' Replaces one assembly through the cell button. The data row is the grid row minus the fixed
    ''' rows, so with one fixed row, grid row 3 is list index 2. The file dialog starts in the
    ''' current assembly's folder and allows only one file.
    ''' </summary>
    Private Sub gridAssemblies_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridAssemblies.CellButtonClick
        ' list row of the combo box pressed
        Dim iList As Int32 = e.Row - gridAssemblies.Rows.Fixed
        Dim currentAssembly As String = ""

        If iList < Assemblies().Count Then
            currentAssembly = Assemblies().Item(iList)
        End If

        ' handle user input on file selection
        Dim newAssemblies As String() = ChooseAssemblies(If(String.IsNullOrEmpty(currentAssembly), "", Path.GetDirectoryName(currentAssembly)), False)

        ' The replacement happens only when a file was chosen, the index is still in the list, and
        ' the file differs from the current one, so choosing the same file records no undo step.
        If newAssemblies IsNot Nothing _
            AndAlso newAssemblies.Length <> 0 _
            AndAlso iList < Assemblies().Count _
            AndAlso Assemblies().Item(iList) <> newAssemblies(0) Then
            Dim undoPack As New UndoPack(
                "Replace Direct Assembly """ & Assemblies().Item(iList) & """ with """ & newAssemblies(0) & """.",
                ICompoundUndoable.BehaviorType.Sequential
                )
            Assemblies().Item(iList, undoPack) = newAssemblies(0)
        End If

    End Sub

    ''' <summary>
    ''' The evaluator's own assembly list, so every edit goes through its undo-aware methods and
    ''' events.
    ''' </summary>
    Private Function Assemblies() As IListWithUndo(Of String)
        Return myEvaluator.DirectAssemblies
    End Function

    Private Sub gridAssemblies_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridAssemblies.GetUnboundValue

        ' Maps the grid row to a list index by subtracting the fixed header rows.
        Dim ix As Int32 = e.Row - gridAssemblies.Rows.Fixed

        e.Value = Assemblies().Item(ix)
    End Sub

    Private Sub gridAssemblies_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridAssemblies.SetUnboundValue

        Dim ix As Int32 = e.Row - gridAssemblies.Rows.Fixed
        ' A cleared cell is stored as an empty string, not as Nothing.
        Dim newMatItemID As String = String.Empty

        If Not e.Value Is Nothing Then
            newMatItemID = e.Value.ToString()
        End If

        Assemblies().Item(ix) = newMatItemID

    End Sub

    Private Sub btnRemAssembly_Click(sender As Object, e As EventArgs) Handles btnRemAssembly.Click

        ' Returns Nothing when more than one row is selected.
        Dim [rem] As String = GetSelectedAssembly()
        Assemblies.Remove([rem])
        'Will trigger removed event, which will update underlying object, control, notify listeners
    End Sub

    Private Sub btnAddAssembly_Click(sender As Object, e As EventArgs) Handles btnAddAssembly.Click

        ' Multi-select is allowed; each file is added separately, so each one raises
        ' AddedDirectAssembly and pushes its own undo pack.
        Dim newAssms As String() = ChooseAssemblies("", True)
        If newAssms Is Nothing OrElse newAssms.Length = 0 Then Exit Sub
        For Each newAsm As String In newAssms
            Assemblies.Add(newAsm)
            'Will trigger add event, which will update underlying object, control, notify listeners
        Next
    End Sub

    ''' <summary>
    ''' Returns the assembly of the single selected row, or Nothing when more than one row is
    ''' selected.
    ''' </summary>
    Private Function GetSelectedAssembly() As String
        If (SelectedRowCount(gridAssemblies, False) > 1) Then _
            Return Nothing
        Return GetSelectedBoundRowItem(Of String)(gridAssemblies)
    End Function

    ''' <summary>
    ''' Same single-selection rule as GetSelectedAssembly, applied to the response-function grid.
    ''' </summary>
    Private Function GetSelectedRespFunc() As ResponseFunction
        If (SelectedRowCount(gridRespFuncs, False) > 1) Then _
            Return Nothing

        Return GetSelectedBoundRowItem(Of ResponseFunction)(gridRespFuncs)
    End Function


    ''' <summary>
    ''' Mirrors the added-assembly handler: reload the combo list, keep the undo pack, and flag
    ''' checks.
    ''' </summary>
    Private Sub myEvaluator_RemovedDirectAssembly(sender As Evaluator,
                                                  args As ModifiedListWithUndoEventArgs(Of String)) _
        Handles myEvaluator.RemovedDirectAssembly
        ReloadAssemblyCombo()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled. When multiSel is False, the array holds the
    ''' one chosen file.
    ''' </summary>
    Private Function ChooseAssemblies(Optional initDir As String = "", Optional multiSel As Boolean = False) As String()
        Using dlgOpen As New OpenFileDialog
            dlgOpen.Multiselect = multiSel
            If Not String.IsNullOrEmpty(initDir) Then
                dlgOpen.InitialDirectory = initDir
            End If
            dlgOpen.Filter = ".NET Assemblies (*.dll; *.exe)|*.dll;*.exe"
            If dlgOpen.ShowDialog() <> DialogResult.OK Then
                Return Nothing
            End If

            Return dlgOpen.FileNames()
        End Using
    End Function

#End Region


#Region "gridRespFuncs Event Handlers"

    ''' <summary>
    ''' Fills the unbound columns from the evaluator: the Assembly column shows the row's mapped
    ''' assembly, the Owner column shows the owner's StringID, and the Class column shows the
    ''' class's short name, or an empty string when none is mapped.
    ''' </summary>
    Private Sub gridRespFuncs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridRespFuncs.GetUnboundValue
        ' Calls that arrive after close, when myEvaluator is Nothing, leave the cell value unset.
        If myEvaluator Is Nothing Then Exit Sub
        If e.Col = gridRespFuncs.Cols("Assembly").Index Then
            e.Value = myEvaluator.DirectAssembly(GetBoundRowItem(Of ResponseFunction)(gridRespFuncs, e.Row))
        ElseIf (e.Col = gridRespFuncs.Cols("OwnerCol").Index) Then
            e.Value = GetBoundRowItem(Of ResponseFunction)(gridRespFuncs, e.Row).Owner.StringID
        ElseIf e.Col = gridRespFuncs.Cols("Class").Index Then
            Dim Evaler = myEvaluator.DirectEvaluator(GetBoundRowItem(Of ResponseFunction)(gridRespFuncs, e.Row))
            If Evaler IsNot Nothing Then
                e.Value = Evaler.Name
            Else
                e.Value = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the Class column's choices in step with the selected row's assembly.
    ''' </summary>
    Private Sub gridRespFuncs_SelChange(sender As Object, e As EventArgs) _
        Handles gridRespFuncs.SelChange
        ReloadEvaluatorClassCombo()
    End Sub

    Private Sub gridRespFuncs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridRespFuncs.SetUnboundValue

        ' Choosing "<None>" in the Assembly column clears the mapping by storing Nothing.
        If e.Col = gridRespFuncs.Cols("Assembly").Index Then
            Dim newAssm As String = String.Empty
            If Not e.Value Is Nothing Then newAssm = e.Value.ToString()
            If (newAssm = "<None>") Then newAssm = Nothing
            myEvaluator.DirectAssembly(GetBoundRowItem(Of ResponseFunction)(gridRespFuncs, e.Row)) = newAssm
        ElseIf e.Col = gridRespFuncs.Cols("Class").Index Then
            Dim myRespFunc = GetBoundRowItem(Of ResponseFunction)(gridRespFuncs, e.Row)
            If myRespFunc Is Nothing OrElse e.Value Is Nothing Then
                myEvaluator.DirectEvaluator(myRespFunc) = Nothing
                Exit Sub
            End If

            Dim assm As String = myEvaluator.DirectAssembly(myRespFunc)
            If String.IsNullOrEmpty(assm) Then
                myEvaluator.DirectEvaluator(myRespFunc) = Nothing
                Exit Sub
            End If

            Dim evaCs = myEvaluator.DirectEvaluatorClasses(assm)
            If evaCs Is Nothing OrElse evaCs.Count = 0 Then
                myEvaluator.DirectEvaluator(myRespFunc) = Nothing
                Exit Sub
            End If

            Dim cl As Type = Nothing

            ' When the name is not found, cl stays Nothing and the mapping is cleared.
            evaCs.TryGetItem(e.Value.ToString(), cl)

            myEvaluator.DirectEvaluator(myRespFunc) = cl

        End If
    End Sub

#End Region

#Region "CommentRecieved"

    ''' <summary>
    ''' Shows column descriptions as tooltips for whichever grid the mouse is over, using that
    ''' grid's entry in _propDescs.
    ''' </summary>
    Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridAssemblies.MouseMove, gridRespFuncs.MouseMove

        Dim V As C1FlexGrid = CType(sender, C1FlexGrid)

        HandleAllToolTip(CType(sender, C1FlexGrid), _propDescs(V), toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region

#Region "Right Click Copy Down"

    ''' <summary>
    ''' Row and column under the mouse when the context menu opened; the copy-down click reads the
    ''' column and then clears it.
    ''' </summary>
    Private _strikeCell As Common.Tuples.Tuple(Of Int32, Int32)

    ''' <summary>
    ''' The menu opens only for a single selected response function and a column to the right of the
    ''' Owner column. Copy-down is disabled on the grid's last row, since there are no rows below
    ''' it.
    ''' </summary>
    Private Sub cmsDirectEvalerGrid_Opening(sender As Object, e As CancelEventArgs) _
        Handles cmsDirectEvalerGrid.Opening
        If GetSelectedRespFunc() Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If

        Dim sRow As Int32 = gridRespFuncs.MouseRow
        Dim sCol As Int32 = gridRespFuncs.MouseCol

        If sCol <= gridRespFuncs.Cols("OwnerCol").Index Then
            e.Cancel = True
            Exit Sub
        End If

        cmsItemEvalerCopyDown.Enabled = (sRow <> gridRespFuncs.Rows.Count - 1)

        _strikeCell = MakeTuple(sRow, sCol)
    End Sub

    ''' <summary>
    ''' Copies the selected row's mapping to every row below it in myRespFuncs order, based on the
    ''' column that was clicked. The start row is found by identity in the list rather than by grid
    ''' row.
    ''' </summary>
    Private Sub cmsItemEvalerCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemEvalerCopyDown.Click

        'List(sRow).B ---> List(i).B

        Dim bound As ResponseFunction = GetSelectedRespFunc()

        If bound Is Nothing Then Exit Sub
        If _strikeCell Is Nothing Then Exit Sub

        Dim sCol As Int32 = _strikeCell.Second
        Dim sRow As Int32 = myRespFuncs.IndexOf(bound, UniquelyIdentifiedComparer(Of ResponseFunction).INSTANCE)

        If sRow < 0 Then Exit Sub

        Dim assm As String = myEvaluator.DirectAssembly(bound)
        Dim evaCs As Type = myEvaluator.DirectEvaluator(bound)

        ' A clicked column at or before the fixed columns copies both the assembly and the class
        ' unchanged.
        If sCol <= gridRespFuncs.Cols.Fixed Then
            For i As Int32 = sRow + 1 To myRespFuncs.Count - 1
                myEvaluator.DirectAssembly(myRespFuncs(i)) = assm
                myEvaluator.DirectEvaluator(myRespFuncs(i)) = evaCs
            Next

        ElseIf sCol = gridRespFuncs.Cols("Assembly").Index Then
            For i As Int32 = sRow + 1 To myRespFuncs.Count - 1
                Dim toBeFilled As ResponseFunction = myRespFuncs(i)
                myEvaluator.DirectAssembly(myRespFuncs(i)) = assm

                If String.IsNullOrEmpty(assm) OrElse evaCs Is Nothing Then
                    myEvaluator.DirectEvaluator(toBeFilled) = Nothing
                    Continue For
                End If

                Dim classes As IReadOnlyKeyedCollection(Of String, Type) =
                        myEvaluator.DirectEvaluatorClasses(assm)
                If classes Is Nothing OrElse classes.Count = 0 Then
                    myEvaluator.DirectEvaluator(toBeFilled) = Nothing
                    Continue For
                End If
                Dim myRealValue As Type = Nothing

                If classes.TryGetItem(evaCs.Name, myRealValue) Then _
                    myEvaluator.DirectEvaluator(toBeFilled) = myRealValue
            Next
        ElseIf sCol = gridRespFuncs.Cols("Class").Index Then
            For i As Int32 = sRow + 1 To myRespFuncs.Count - 1
                Dim toBeFilled As ResponseFunction = myRespFuncs(i)

                Dim myAssm As String = myEvaluator.DirectAssembly(toBeFilled)
                If String.IsNullOrEmpty(myAssm) Then _
                    Continue For
                Dim currentValue As Type = myEvaluator.DirectEvaluator(toBeFilled)

                If String.IsNullOrEmpty(assm) OrElse evaCs Is Nothing Then
                    myEvaluator.DirectEvaluator(toBeFilled) = Nothing
                    Continue For
                End If

                Dim classes As IReadOnlyKeyedCollection(Of String, Type) =
                        myEvaluator.DirectEvaluatorClasses(myAssm)
                If classes Is Nothing OrElse classes.Count = 0 Then
                    myEvaluator.DirectEvaluator(toBeFilled) = Nothing
                    Continue For
                End If

                Dim myRealValue As Type = Nothing

                If classes.TryGetItem(evaCs.Name, myRealValue) Then _
                    myEvaluator.DirectEvaluator(toBeFilled) = myRealValue
            Next
        End If
        ' Cleared so a later click cannot reuse a stale cell.
        _strikeCell = Nothing

    End Sub

#End Region

#Region "Direct Configuration"

    ''' <summary>
    ''' The parameter dialog gets its own undo stack, which is merged into the form's stack only
    ''' when the dialog returns OK, so a cancelled dialog leaves no undo steps.
    ''' </summary>
    Private Sub btnEditEvalParams_Click(sender As Object, e As EventArgs) Handles btnEditEvalParams.Click
        Dim utils As New Utilities(New Common.Undoing.UndoStack(), MyChangeDetector, myChangeSaver)

        ' The selected assembly is Nothing when more than one assembly row is selected.
        Using custForm As New frmEditDirectEvaluatorParams(myEvaluator, GetSelectedAssembly(), Nothing, utils)
            If (custForm.ShowDialog = DialogResult.OK) Then
                UndoStack.Merge(utils.UndoStack)
                Me.NeedsChecks(False, True, True, True) = True
            End If
        End Using
    End Sub

#End Region

#Region "Event Watching"

    ''' <summary>
    ''' A watched file appearing or disappearing is passed to the same handler as a property change,
    ''' for error reporting.
    ''' </summary>
    Private Sub myEvalWatcher_ExistenceChanged(ByVal who As EvaluatorFileWatcher, ByVal args As FileSystemEventArgs) Handles myEvalWatcher.ExistenceChanged
        entity_ChangedProp_ForErrors(who, args)
    End Sub

#End Region


#Region "Constructors"
    ''' <summary>
    ''' Builds the shared tooltip tables once. Keys must match the grids' column names, including
    ''' "OwnerCol", "Assembly" and "Class".
    ''' </summary>
    Shared Sub New()
        Dim T As New Common.Collections.Dictionary(Of String, String)(1)
        T.Add("Assembly", "The full path and file name of the assembly.")
        ASSM_DESCS = T

        Dim T2 As New Common.Collections.Dictionary(Of String, String)(3)
        T2.Add("StringID", "The name of the response function.")
        T2.Add("OwnerCol", "The owner of the response function.")
        T2.Add("Assembly", "The assembly assigned for evaluation of the response function.")
        T2.Add("Class", "The evaluator class assigned for evaluation of the response function.")
        RESP_FUNC_DESCS = T2
    End Sub

    ''' <summary>
    ''' Builds the controls without an evaluator; OnLoad reads myEvaluator outside design mode, so a
    ''' usable form comes from the public constructor.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Public Sub New(evaler As Evaluator, parent As Form, utils As Utilities)
        MyBase.New(parent, utils)
        InitializeComponent()
        ' Set after InitializeComponent and before OnLoad, which binds the controls to this
        ' evaluator.
        myEvaluator = evaler
    End Sub

#End Region

End Class
