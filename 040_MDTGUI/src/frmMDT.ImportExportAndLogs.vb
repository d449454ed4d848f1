' Imports, file dialogs and the background file worker, showing a stored run's input, spec-check
' and auto-backup status, tidying warning logs, and moving solver and driver events onto the UI
' thread. Import and export share one worker, bgwFileOperation. Callers check IsBusy first,
' because RunWorkerAsync throws while the worker is running. Before starting the worker, both
' paths disable the main controls. Events raised off the UI thread pass through Me.Invoke, which
' blocks the raising thread until the UI-thread handler returns. Those handlers share
' _inProgRunRecords and _uiConfig with the rest of the form.
Imports System.IO

Imports Common
Imports Common.BaseExtensions.ArrayExtensions
Imports Common.Array1DExtensions
Imports Common.Array2DExtensions
Imports Common.Exceptions
Imports Common.Events
Imports Common.Exporters
Imports Common.Extensions
Imports Common.Extensions.DataAnnotations
Imports Common.Logging
Imports Common.MathExtensions
Imports Common.Serialization
Imports Common.UI
Imports Common.Wizard.GUI
Imports Common.Undoing.GUI
Imports Common.Examples
Imports Common.ValueTypes.GUI
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid

Imports MDT.UtilFuncs

Imports DRANONO
Imports DRANONO.GUI
Imports DRANONO.GUI.UtilFuncs

Partial Public Class frmMDT
    Inherits frmNavBaseWithTasks

#Region "Methods"

#Region "Managing the Appearance of The Program"

#Region "Display of Input Data"

    ''' <summary>
    ''' Opens the input wizard for a finished or pending run, built only from clones of the run's
    ''' site, solver and PRM settings, never from sri's own objects. A missing run, site, solver or
    ''' settings object makes it return with no message. A system of systems that is not a Site is
    ''' reported through ShowErrorReport, invoked on the UI thread.
    ''' </summary>
    Protected Sub DisplayInputOf(ByVal sri As SolverRunInfo)
        If sri Is Nothing Then Return
        Dim invSite = TryCast(sri.SystemOfSystems, Site)
        If invSite Is Nothing Then
            Me.Invoke(New DisplayLog(AddressOf ShowErrorReport),
                      MakeErrorLog("The input for the selected result cannot be viewed. This capability Is Not yet supported."),
                      MMMSCUnsupported,
                      "", "", "", Nothing)
            Return
        End If

        'Here The original references are expected And desired.
        Dim s As Site = sri.Site
        If s Is Nothing Then Return
        Dim sln As SolverInterface = sri.Solver
        ' A solver that is not an MDT.Solver is replaced by a new Solver on the same site. It
        ' carries over the evaluator, fitness assessor and response groups, so the cloning below
        ' always starts from a Solver.
        If sln IsNot Nothing AndAlso TryCast(sln, MDT.Solver) Is Nothing Then
            Dim ns As New Solver(s) With {
                    .Evaluator = sln.Evaluator,
                    .FitnessAssessor = sln.FitnessAssessor
                }
            ns.CopyResponseGroups(sln)
            sln = ns
        End If

        If sln Is Nothing Then Return
        Dim p As PRMSettings = sri.PRMSettings
        If p Is Nothing Then Return

        MMChangesIgnored.Show()

        Dim subformUtilities As New SubformUtilities(New UndoStack, myChangeSaver, myChangeDetector, Nothing, _uiConfig)

        'Make copies that are independent of anything currently in use.
        Dim newSite As Site = s.Clone(True)
        ' The site is cloned and resolved first, because the solver and settings clones are then
        ' built against newSite. Resolving each clone after creation makes their references point
        ' into the new site rather than the original.
        newSite.ResolveAllReferences()
        Dim newSln As Solver = sln.Clone(newSite, True)
        newSln.ResolveAllReferences()
        Dim newAlt As PRMSettings = p.Clone(newSite, True)
        newAlt.ResolveAllReferences()

        ' The wizard opens without a toolbar and without blocking, so this method returns while it
        ' is still open.
        Dim frm As New frmInputWizardMain(newSite, newSln, newAlt) With {
                            .ShowToolBar = False
                        }

        frm.Show()
    End Sub

#End Region '    Display of Input Data

    ''' <summary>
    ''' Runs every specification check, then adds the load-tier checks to the same log, and picks
    ''' the button icon by the most severe category present. Errors win over warnings, warnings over
    ''' information, and an empty log gives the clear icon. For example, one warning plus two
    ''' information entries shows SpecEditWWarnings.
    ''' </summary>
    Protected Sub ManageEditSpecButtonImage()
        Dim errLog As Log = myDriver.CheckAllSpecifications(Nothing)
        myDriver.CheckLoadTiers(errLog)

        If errLog.HasErrors Then
            tsItemEditSpecs.Image = My.Resources.SpecEditWErrors
        ElseIf errLog.HasWarnings Then
            tsItemEditSpecs.Image = My.Resources.SpecEditWWarnings
        ElseIf errLog.HasEntriesOfType(LogCategories.Information) Then
            tsItemEditSpecs.Image = My.Resources.SpecEditWInfo
        Else
            tsItemEditSpecs.Image = My.Resources.SpecEditClear
        End If
    End Sub

#Region "Managing When/how Actions Are Available"

    ''' <summary>
    ''' Import and export are enabled only while no solver is running and at least one file format
    ''' is registered under the INPUT or OUTPUT tag respectively. An empty registry keeps the item
    ''' disabled even when idle.
    ''' </summary>
    Protected Overridable Sub ManageImportExportItems()
        If CurrentSolver Is Nothing OrElse Not CurrentSolver.IsRunning Then
            itemFileImport.Enabled = (ImporterUtils.RegisteredFileFormats("INPUT").Count > 0)
            itemFileExport.Enabled = (ExporterUtils.RegisteredFileFormats("OUTPUT").Count > 0)
        Else
            itemFileImport.Enabled = False
            itemFileExport.Enabled = False
        End If
    End Sub

#End Region 'Managing When/how Actions Are Available

#Region "Import/Export Methods"

    ''' <summary>
    ''' Returns False when the worker is busy, the dialog is cancelled or preparing the import
    ''' throws. True means the background import was started, not that it finished. The wizard entry
    ''' current at call time is kept in _fileLoadEnt before the dialog opens.
    ''' </summary>
    Protected Function ImportFile() As Boolean
        If bgwFileOperation.IsBusy Then Return False

        _fileLoadEnt = wgInput.CurrentEntry
        Using dg As New OpenFileDialog
            ' The starting folder is three levels above the executable's folder.
            dg.InitialDirectory = System.Windows.Forms.Application.StartupPath & "\..\..\..\InputFiles"

            Dim fg = FileFormatManager.CreateFilterMap("INPUT")
            dg.Filter = fg.Filter
            ' Preselects the filter group matching the current file's extension. FilterIndex is
            ' one-based, hence the +1. A group not in the map gives IndexOf -1, so the index
            ' becomes 0.
            Dim fgi = FileFormatManager.GetGroup(System.IO.Path.GetExtension(_currFile).ToLower)
            dg.FilterIndex = fg.Groups.IndexOf(fgi) + 1

            dg.Title = "Import Data"

            If Not dg.ShowDialog(Me) = DialogResult.OK Then Return False

            Try

                Dim fn As String = dg.FileName
                Dim idx As Integer = dg.FilterIndex

                ' The format is looked up only inside the group whose filter was left selected. A
                ' file whose extension that group does not know yields Nothing, and the exception
                ' below reports it.
                fgi = fg.Groups(idx - 1)
                Dim fl = fgi.GetFileFormat(System.IO.Path.GetExtension(fn).ToLower)
                If fl Is Nothing Then _
                    Throw New Exception("Cannot find information necessary to handle files of the specified type (No Type Supplied).")

                ImportFile(fn, fl)
                Return True
            Catch ex As Exception
                ' The error text is only built when MMOpenFailed is going to be displayed.
                If MMOpenFailed.WillShow Then
                    MMOpenFailed.HeaderText =
                        "Importing file """ & dg.FileName & """ resulted in the following messages:"
                    MMOpenFailed.Show(
                        New Log(LogCategories.Error,
                                "An exception of type " & ex.GetType.FullName & " occurred when attempting to read file """ &
                                dg.FileName & """ reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) & """.  No file was loaded."))
                End If
                Return False
            Finally
                ' These flags are raised on every path after the dialog is accepted, including
                ' failures. A cancelled dialog returns earlier and leaves them unchanged.
                NeedsSaveCheck = True
                NeedsErrorCheck = True
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Starts an asynchronous import. The toolbar, menu and progress grid are disabled and child
    ''' windows are closed first, so nothing is edited while the worker runs. Callers must have
    ''' checked bgwFileOperation.IsBusy. The marquee style shows activity without a percentage.
    ''' </summary>
    Private Sub ImportFile(ByVal fileName As String, ByVal fmt As FileFormat)
        Dim fileOperationData As New FileOperationData(fileName, "INPUT", fmt, FileOperation.Import)
        tsMain.Enabled = False
        msMain.Enabled = False
        gridProgressView.Enabled = False
        CloseAllChildWindows(True)
        bgwFileOperation.RunWorkerAsync(fileOperationData)
        sspbProgress.Style = ProgressBarStyle.Marquee
        sslStatusDat.Text = "Importing File"
    End Sub

    ''' <summary>
    ''' Returns False when the worker is busy, the dialog is cancelled or starting the worker
    ''' throws. True means the export was started. The suggested name is the current file with the
    ''' mpf extension, and the mpf group of the OUTPUT map is preselected.
    ''' </summary>
    Protected Function ExportFile() As Boolean
        If bgwFileOperation.IsBusy Then Return False

        Using dg As New SaveFileDialog
            dg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            dg.FileName = System.IO.Path.ChangeExtension(_currFile, ".mpf")

            Dim g = FileFormatManager.CreateFilterMap("OUTPUT")
            dg.Filter = g.Filter
            Dim gi = FileFormatManager.GetGroup("OUTPUT", "mpf")
            dg.FilterIndex = g.Groups.IndexOf(gi) + 1

            dg.AddExtension = True
            If Not dg.ShowDialog(Me) = DialogResult.OK Then Return False

            Dim idx As Integer = dg.FilterIndex
            gi = g.Groups(idx - 1)
            Dim fn As String = dg.FileName
            Dim ex As String = System.IO.Path.GetExtension(fn).ToLower
            ' A name whose extension is not in the selected group takes that group's first
            ' extension. For example, plan.txt saved with a group that lists only the mpf
            ' extension becomes plan.mpf. A group with no extensions keeps the name as typed.
            If gi.Extensions.Count > 0 AndAlso Not gi.Extensions.Contains(ex) Then
                ex = gi.Extensions(0)
                fn = System.IO.Path.ChangeExtension(fn, ex)
            End If
            Dim fmt = gi.GetFileFormat(System.IO.Path.GetExtension(fn).ToLower)

            ' Only starting the worker is guarded. Export also disables tsSolver and nbMain, which
            ' import leaves enabled. On failure, the same five controls are enabled again before
            ' the message is shown.
            Try

                Dim fileOperationData As New FileOperationData(fn, "OUTPUT", fmt, FileOperation.Export)
                tsMain.Enabled = False
                msMain.Enabled = False
                tsSolver.Enabled = False
                nbMain.Enabled = False
                gridProgressView.Enabled = False
                bgwFileOperation.RunWorkerAsync(fileOperationData)
                sspbProgress.Style = ProgressBarStyle.Blocks
                sslStatusDat.Text = "Exporting File"

            Catch ex2 As Exception
                tsMain.Enabled = True
                msMain.Enabled = True
                tsSolver.Enabled = True
                nbMain.Enabled = True
                gridProgressView.Enabled = True
                If MMExportFailed.WillShow Then
                    MMExportFailed.HeaderText = "Exporting to file """ & fn & """ resulted in the following messages:"
                    MMExportFailed.Show(
                        MakeErrorLog(
                            "An exception of type " & ex2.GetType.FullName & " occurred when attempting to export file """ & fn &
                            """ reading """ & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex2, True, False) & """.  No file was saved."))
                End If
                Return False
            End Try

            Return True
        End Using
    End Function

#End Region 'Import/Export Methods

#Region "Control Settings Manipulation"

    ''' <summary>
    ''' The base class handles the change first. Turning auto-backup on starts the timer and makes
    ''' one backup immediately, but only if the timer was stopped. Turning it off stops the timer
    ''' and clears the backup files of _currFile. The frequency setting goes straight into the timer
    ''' interval, which a Windows Forms timer reads as milliseconds.
    ''' </summary>
    Protected Overrides Sub OnSettingsChanged(ByVal propName As String)
        MyBase.OnSettingsChanged(propName)
        If propName = "AutoBackupFrequency" OrElse propName = "AutoBackup" Then
            timerBackup.Interval = My.Settings.AutoBackupFrequency
            If My.Settings.AutoBackup Then
                If Not timerBackup.Enabled Then
                    timerBackup.Start()
                    BackupFile(True)
                End If
            Else
                timerBackup.Stop()
                Driver.ClearBackupFiles(_currFile)
            End If
        ElseIf propName = "AutoBackupInterval" Then
            timerBackup.Interval = My.Settings.AutoBackupFrequency
        End If
    End Sub

#End Region '   Control Settings Manipulation

#End Region 'Managing the Appearance of The Program

#Region "Load Tier Manipulation"

    ''' <summary>
    ''' Each tick makes the same backup call that is made when auto-backup is switched on.
    ''' </summary>
    Private Sub tmrBackup_Tick(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs) Handles timerBackup.Tick
        BackupFile(True)
    End Sub

#End Region 'Load Tier Manipulation

#Region "Initialization"

    ''' <summary>
    ''' Looks for a public static, parameterless CreateDataTester method on FormT through
    ''' reflection. When there is no such method, or its result is not an IWizardGridEntryTester,
    ''' the tester is Nothing and the entry is added without one.
    ''' </summary>
    Private Function AddEntryForm(Of FormT)(ByVal iIndex As Integer, ByRef wizEnt As WizardTreeEntry, ByVal caption As String,
                                         Optional ByVal wizard As WizardGrid = Nothing, Optional ByVal depth As Integer = 1) As Integer

        Dim mi = GetType(FormT).GetMethod("CreateDataTester")
        Dim tester As IWizardGridEntryTester = TryCast(mi?.Invoke(Nothing, Nothing), IWizardGridEntryTester)
        Return AddEntryForm(Of FormT)(iIndex, wizEnt, caption, tester, wizard, depth)
    End Function

    ''' <summary>
    ''' Adds the entry to wgInput unless another wizard grid is given. The form is named by its
    ''' simple type name, so a form class frmFoo becomes the string MDT.GUI.frmFoo;MDT-GUI. wizEnt
    ''' is passed through ByRef, and the index returned by AddRemoveEntryIf is handed back to the
    ''' caller.
    ''' </summary>
    Private Function AddEntryForm(Of FormT)(ByVal iIndex As Integer, ByRef wizEnt As WizardTreeEntry, ByVal caption As String,
                                         ByVal tester As IWizardGridEntryTester,
                                         Optional ByVal wizard As WizardGrid = Nothing, Optional ByVal depth As Integer = 1) As Integer
        If wizard Is Nothing Then wizard = wgInput
        Dim tFrm = GetType(FormT)
        iIndex = wizard.AddRemoveEntryIf(True, wizEnt, caption, depth, iIndex, "MDT.GUI." & tFrm.Name & ";MDT-GUI", tester)

        Return iIndex
    End Function

#End Region 'Initialization

#Region "Error Log Manipulation"

    ''' <summary>
    ''' Each element type compresses its own log entries under its own label, all with the same
    ''' limit of 10.
    ''' </summary>
    Private Shared Sub CompressErrorLog(ByVal errLog As Log)
        Line.CompressLogEntries(errLog, "lines", 10)
        MDT.Switch.CompressLogEntries(errLog, "switches", 10)
        MDT.Transformer.CompressLogEntries(errLog, "transformers", 10)
        MDT.Path.CompressLogEntries(errLog, "paths", 10)
    End Sub

    ''' <summary>
    ''' Each pass targets one missing-input pattern and can only remove and summarise the warnings
    ''' that match it.
    ''' </summary>
    Private Shared Sub CompressInputLog(ByVal errLog As Log)
        CompressInputFailureMessages(errLog)
        CompressInputFragilityMessages(errLog)
        CompressInputVoltageMessages(errLog)
        CompressInputUnitSystemMessages(errLog)
    End Sub

    Private Shared Sub CompressInputFailureMessages(ByVal errLog As Log)
        CompressMissingDataEntries(errLog, "Object", "FailureModes", "Failure mode")
    End Sub

    Private Shared Sub CompressInputFragilityMessages(ByVal errLog As Log)
        CompressMissingDataEntries(errLog, "Object", "FragilityCurves", "Fragility curve")
    End Sub

    Private Shared Sub CompressInputUnitSystemMessages(ByVal errLog As Log)
        CompressMissingDataEntries(errLog, "String", "UnitSystem", "Unit system")
    End Sub

    Private Shared Sub CompressInputVoltageMessages(ByVal errLog As Log)
        CompressMissingDataEntries(errLog, "Complex", "Voltage")
    End Sub

    ''' <summary>
    ''' Replaces a run of identical missing-value warnings with one summary warning.
    ''' MISSING_VALUE_PAT is filled with typeName and tag and matched against each warning's
    ''' message. Regex group 2 holds the default value that was used. Compression happens only when
    ''' at least two warnings match and all of them share that value. For example, three
    ''' failure-mode warnings that all defaulted to the same value become one warning counting three
    ''' entries. The returned list holds the removed entries and is empty when the log was left
    ''' unchanged.
    ''' </summary>
    Private Shared Function CompressMissingDataEntries(ByVal errLog As Log, ByVal typeName As String, ByVal tag As String,
                                                       Optional ByVal prettyTag As String = Nothing) As Common.Collections.List(Of LogEntry)
        Dim lookFor = String.Format(MISSING_VALUE_PAT, typeName, tag)

        Dim missingDataEntries = errLog.Entries(LogCategories.Warning)
        Dim similarMissingDataEntries As New Common.Collections.List(Of LogEntry)(missingDataEntries.Count)

        prettyTag = If(prettyTag, tag)
        Dim doCompress As String = Nothing

        For Each ent In missingDataEntries
            Dim m = System.Text.RegularExpressions.Regex.Match(ent.Message, lookFor)
            If Not m.Success Then Continue For

            'Cstr to show messages if there is a likely issue with the inputs, but group them if they are the same for all
            'Applications.
            similarMissingDataEntries.Add(ent)
            ' The first match fixes the expected default and equal matches keep scanning. The
            ' first differing default clears doCompress and stops the loop, which makes the branch
            ' below clear the list and leave the log untouched.
            Dim currentMissingDataReplacement = m.Groups(2).ToString
            If doCompress Is Nothing Then
                doCompress = currentMissingDataReplacement
                Continue For
            End If
            If doCompress = currentMissingDataReplacement Then Continue For
            doCompress = Nothing
            Exit For
        Next

        If doCompress Is Nothing OrElse similarMissingDataEntries.Count <= 1 Then
            similarMissingDataEntries.Clear()
        Else
            For Each ent In similarMissingDataEntries
                errLog.RemoveEntry(ent)
            Next
            If similarMissingDataEntries.Count > 0 Then
                errLog.AddEntry(LogCategories.Warning,
                                prettyTag & " inputs were missing for " & Common.Util.UtilFuncs.MakePluralPhrase("entry", similarMissingDataEntries.Count, False, True) &
                                ".  Defaulting to """ & doCompress & """ for each.",
                                Nothing)
            End If
        End If

        Return similarMissingDataEntries
    End Function

#End Region    'Error Log Manipulation

#End Region 'Methods

#Region "Event Handlers"

#Region "Control Event Handlers"

    Private Sub itemFileImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemFileImport.Click
        ImportFile()
    End Sub

    Private Sub itemFileExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles itemFileExport.Click
        ExportFile()
    End Sub

#End Region 'Control Event Handlers

#Region "myEvaler Event Handlers"

#Region "Manage Solver"

    ''' <summary>
    ''' Sends the simulation-advanced notification to the in-progress record whose run info contains
    ''' this configuration. With no match it falls back to the first record, and with no records it
    ''' does nothing.
    ''' </summary>
    Private Sub myPRMEvaler_OnSimulationAdvanced(ByVal config As SOSUpgradeConfiguration, ByVal simTime As Double)
        Dim prRow As InProgressRunRecord = Nothing
        For Each runRec As InProgressRunRecord In _inProgRunRecords
            If runRec.SolverRunInfo.Contains(config) Then
                prRow = runRec
                Exit For
            End If
        Next
        If prRow Is Nothing Then prRow = _inProgRunRecords.FirstOrDefault
        If prRow Is Nothing Then Return
        prRow.ViewManager.OnSimulationAdvanced(config, simTime)
    End Sub

#End Region 'Update Current Info

#End Region 'myEvaler Event Handlers

#Region "Solver Handling"

#Region "Link to Solver"

    ''' <summary>
    ''' Microgrid sizing solvers are left alone. Any other solver whose evaluator is not already a
    ''' PRM evaluator gets a new PRM evaluator that wraps the current one. The wrapped value is
    ''' Nothing when the current evaluator is not an SOSEvaluator.
    ''' </summary>
    Private Sub ManageSolverEvaluator(ByVal forSolver As SolverInterface)
        If TryCast(forSolver, MicrogridSizingSolver) IsNot Nothing Then Return
        Dim evaler As DRANONO.Evaluator = forSolver.Evaluator
        Dim prmEvaler = TryCast(evaler, MDT.PRM.Evaluator)
        Dim sosEvaler = TryCast(evaler, SOSEvaluator)

        If prmEvaler Is Nothing Then
            forSolver.Evaluator = New MDT.PRM.Evaluator(sosEvaler, False)
        End If
    End Sub

#End Region 'Link to Solver

#End Region 'Solver Handling

#End Region 'Event Handlers

#Region "UI-Related"

    ''' <summary>
    ''' A right click on row 0 only moves the grid's current row there. Clicks on any other row use
    ''' the shared right-click selection behaviour.
    ''' </summary>
    Private Sub ManageRightClickSelection(ByVal sender As Object, ByVal args As MouseEventArgs)
        Dim g = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        Dim pt = g.HitTest(args.Location)
        If pt.Row = 0 Then
            g.Row = pt.Row
        Else
            C1Common.FlexGrid.UtilFuncs.ManageRightClickSelection(sender, args)
        End If
    End Sub

    ''' <summary>
    ''' Reverse lookup over _mgEnts that compares entries by reference. It returns the first
    ''' microgrid whose entry is ent, or Nothing.
    ''' </summary>
    Private ReadOnly Property GetMicrogridOf(ByVal ent As WizardTreeEntry) As Microgrid
        Get
            For Each kvp In _mgEnts
                If kvp.Value Is ent Then Return kvp.Key
            Next
            Return Nothing
        End Get
    End Property

#End Region  'UI-Related

#Region "Serialization"

    ''' <summary>
    ''' Restores _uiConfig only for INPUT archives that contain exactly one CustomSavedData child.
    ''' Zero or several children leave the current configuration as it is. The matching Serializing
    ''' handler below writes that child for INPUT archives.
    ''' </summary>
    Private Sub myDriver_Deserializing(sender As ISerializable, args As Common.Serialization.DeserializeEventArgs) Handles myDriver.Deserializing
        If Not args.TypeTag.Equals("INPUT") Then Return
        Dim uic = args.ArchiveNode.ChildrenOfType(GetType(CustomSavedData), False)
        If uic.Count <> 1 Then Return

        _uiConfig = uic.First.Deserialize(Of CustomSavedData)("OPEN INPUT", args.Log).First
    End Sub

    Private Sub myDriver_Serializing(sender As ISerializable, args As Common.Serialization.SerializeEventArgs) Handles myDriver.Serializing
        If Not args.TypeTag.Equals("INPUT") Then Return
        args.ArchiveNode.AddChild(_uiConfig, args.TypeTag, "UI Configuration", args.Log)
    End Sub

#End Region 'Serialization

#Region "Background Thread Manipulation"

#Region "Dispatching Calls to Primary Thread"

    ''' <summary>
    ''' Solver events arrive on the solver's thread. Each of these handlers skips a disposed form
    ''' and otherwise runs the matching OnSolver method on the UI thread, blocking the solver until
    ''' it returns.
    ''' </summary>
    Private Sub runningSolver_AfterSetupInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverAfterSetup(sender)))
    End Sub

    Private Sub runningSolver_AfterSteppedInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverAfterStepped(sender)))
    End Sub

    Private Sub runningSolver_AfterTakenDownInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverAfterTakenDown(sender)))
    End Sub

    Private Sub runningSolver_BeforeSetupInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverBeforeSetup(sender)))
    End Sub

    Private Sub runningSolver_BeforeSteppedInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverBeforeStepped(sender)))
    End Sub

    Private Sub runningSolver_BeforeTakenDownInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverBeforeTakenDown(sender)))
    End Sub

    Private Sub runningSolver_FinishedInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverFinished(sender)))
    End Sub

    Private Sub runningSolver_FinishedSteppingInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverFinishedStepping(sender)))
    End Sub

    Private Sub runningSolver_PausedInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverPaused(sender)))
    End Sub

    Private Sub runningSolver_StartedInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverStarted(sender)))
    End Sub

    Private Sub runningSolver_StartedSteppingInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverStartedStepping(sender)))
    End Sub

    Private Sub runningSolver_UnpausedInvoke(ByVal sender As SolverInterface, ByVal args As EventArgs)
        If Me.IsDisposed Then Return 'Error thread
        Me.Invoke(New Action(Sub() OnSolverUnpaused(sender)))
    End Sub

#End Region 'Dispatching Calls to Primary Thread

#Region "Main Thread Calls - by Solver"

    Private Sub OnSolverStartedStepping(ByVal solver As SolverInterface)
    End Sub

    Private Sub OnSolverUnpaused(ByVal solver As SolverInterface)
        ' _resumeSolveCond is set before the buttons are refreshed for the running state.
        _resumeSolveCond.Set()
        ManageAllButtons()
    End Sub

    Private Sub OnSolverFinishedStepping(ByVal solver As SolverInterface)
    End Sub

    ''' <summary>
    ''' The marquee style shows activity while the pause is reported.
    ''' </summary>
    Private Sub OnSolverPaused(ByVal solver As SolverInterface)
        sspbProgress.Style = ProgressBarStyle.Marquee
        sslStatusDat.Text = "Pausing"
        ManageSimButtons()
    End Sub

    ''' <summary>
    ''' Finds the run info that holds this exact solver instance and throws ApplicationError if
    ''' there is none. It reuses that run's view manager, or creates and registers one that holds
    ''' only this run. An in-progress record then goes into _inProgRunRecords and the progress grid,
    ''' with -1 passed as the position. Finally the navigation bar switches to the progress monitor.
    ''' </summary>
    Private Sub OnSolverStarted(ByVal solver As SolverInterface)
        Dim theSRI As SolverRunInfo = Nothing
        For Each sri In myDriver.SolverRunInfos
            If sri.Solver Is solver Then
                theSRI = sri
                Exit For
            End If
        Next
        If theSRI Is Nothing Then Throw New ApplicationError(
                "Unable To find a pending solver run info on start of a solver.")
        Dim resultManager As ResultViewManager = FindViewManager(theSRI)
        If resultManager Is Nothing Then
            resultManager = New ResultViewManager
            resultManager.SolverRunInfos.Add(theSRI)
            myDriver.ResultViewManagers.Add(resultManager)
        End If
        Dim newIrr As InProgressRunRecord = CreateInProgressRunRecord(resultManager)
        _inProgRunRecords.Add(newIrr)
        newIrr.InsertFormProxies(gridProgressView, -1)
        ManageProgressMonitorButton()
        nbMain.SelectedButton = nbpProgMon.Button
    End Sub

#End Region 'Main Thread Calls

#End Region 'Background Thread Manipulation

    Private Sub SetGeneralStatusLabelText(ByVal toVal As String)
        sslStatusDat.Text = toVal
    End Sub

    Private Function GetGeneralStatusLabelText() As String
        Return sslStatusDat.Text
    End Function

    ''' <summary>
    ''' Chooses the load path by extension. mof files open as output, using the format the
    ''' serializer finds for the OPEN OUTPUT tag. mbf files open as input with no explicit format.
    ''' mpf files go through the background import and are ignored if the worker is busy. Any other
    ''' extension does nothing.
    ''' </summary>
    Private Sub LoadFile(ByVal filePth As String)
        Dim ext As String = System.IO.Path.GetExtension(filePth).ToLower
        If String.Compare(ext, ".mof", True) = 0 Then
            Dim tagStr As Object = "OPEN OUTPUT"
            Dim fmt = SerializerUtils.FindFileFormat(tagStr, ext, True)
            OpenFile({System.IO.Path.GetFullPath(filePth)}, fmt, tagStr)
        ElseIf String.Compare(ext, ".mbf", True) = 0 Then
            OpenFile({System.IO.Path.GetFullPath(filePth)}, Nothing, "OPEN INPUT")
        ElseIf String.Compare(ext, ".mpf", True) = 0 Then
            Dim fmt = ImporterUtils.FindFileFormat("INPUT", ext)
            If bgwFileOperation.IsBusy Then Return
            ImportFile(System.IO.Path.GetFullPath(filePth), fmt)
        End If
    End Sub

#Region "Driver Event Continuation Overrides"

    ''' <summary>
    ''' Driver change events are handled on the UI thread through Invoke. Because Invoke waits,
    ''' NeedsRecordsCheck is set only after OnDriverChangedSolver has finished.
    ''' </summary>
    Private Sub myDriver_ChangedSolver(ByVal who As Driver, ByVal args As ModifiedValueEventArgs(Of SolverInterface)) Handles myDriver.ChangedSolver
        Me.Invoke(
            New Action(Sub() OnDriverChangedSolver(args)))
        NeedsRecordsCheck = True
    End Sub

    ''' <summary>
    ''' Same pattern as for the main solver: the UI-thread handler finishes before NeedsRecordsCheck
    ''' is set.
    ''' </summary>
    Private Sub myDriver_ChangedParameterStudyConfigSolver(ByVal who As Driver, ByVal args As ModifiedValueEventArgs(Of SolverInterface)) _
        Handles myDriver.ChangedParameterStudySolver
        Me.Invoke(
            New Action(Sub() OnDriverChangedParameterStudyConfigSolver(args)))
        NeedsRecordsCheck = True
    End Sub

    Private Sub myDriver_ChangedSite(ByVal sender As Driver, ByVal args As ModifiedValueEventArgs(Of Site)) Handles myDriver.ChangedSite
        Me.Invoke(
            New Action(Sub() OnDriverChangedSite(args)))
    End Sub

    Private Sub myDriver_ChangedPRMSettings(ByVal sender As Driver, ByVal args As ModifiedValueEventArgs(Of PRMSettings)) _
    Handles myDriver.ChangedPRMSettings
        Me.Invoke(
            New Action(Sub() OnDriverChangedPRMSettings(args)))
    End Sub

    Private Sub myDriver_ChangedMSC(ByVal sender As Driver, ByVal args As ModifiedValueEventArgs(Of MicrogridSizingCapability)) _
        Handles myDriver.ChangedMSC
        Me.Invoke(
            New Action(Sub() OnDriverChangedMSC(args)))
    End Sub

    Private Sub myDriver_ChangedParameterStudyConfig(ByVal sender As Driver, ByVal args As ModifiedValueEventArgs(Of ParameterStudyConfig)) _
        Handles myDriver.ChangedParameterStudyConfig
        Me.Invoke(
            New Action(Sub() OnDriverChangedParameterStudyConfig(args)))
    End Sub

    ''' <summary>
    ''' Only the added item is passed on, so the undo information in args is not used here.
    ''' </summary>
    Private Sub myDriver_AddedRunInfo(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
        Handles myDriver.AddedRunInfo
        Me.Invoke(
            New Action(Sub() OnRunInfoAdded(args.Item)))
    End Sub

    Private Sub myDriver_AddedResultViewer(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of ResultViewManager)) _
        Handles myDriver.AddedResultViewer
        Me.Invoke(
            New Action(Sub() OnResultViewerAdded(args.Item)))
    End Sub

#End Region 'Driver Event Continuation Overrides

End Class
