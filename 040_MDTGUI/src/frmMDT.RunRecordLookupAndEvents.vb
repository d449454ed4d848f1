Imports Microsoft.VisualBasic.CompilerServices
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Wizard.GUI
Imports Common.Application.GUI
Imports Common.Serialization
Imports Common.Exceptions
Imports Common.Events
Imports Common.Undo
Imports Common.Undo.GUI
Imports Common.Util
Imports Common.Tuples
Imports Common.Time
Imports DRANONO

Partial Public Class frmMDT : Inherits frmNavBaseWithTasks

    ''' <summary>
    ''' Loads the islanded simulator input settings form into the wizard grid.
    ''' </summary>
    ''' <param name="iIndex"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub LoadIslandedSimulatorInputGridItems(ByRef iIndex As Integer)
        ' Each call returns the row after the entry it placed, so the order of the calls sets the
        ' order of the tree.
        iIndex = wgInput.AddRemoveEntryIf(True, _islandSetEnt, "Islanded Simulator", 0, iIndex, "")
        iIndex = AddEntryForm(Of frmPRMSettings)(iIndex, _prmSettingsEnt, "Settings",
                                                 frmPRMSettings.CreateDataTester(Driver.INSTANCE.PRMSettings))
    End Sub

    ''' <summary>
    ''' Loads the microgrid forms into the wizard grid.
    ''' </summary>
    ''' <param name="iIndex"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub LoadMicrogridInputGridItems(ByRef iIndex As Integer)
        iIndex = wgInput.AddRemoveEntryIf(True, _mgsEnt, "Microgrids", 0, iIndex, "")
        iIndex = AddEntryForm(Of frmMGListing)(iIndex, _mgListEnt, "Settings",
                                               frmMGListing.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = AddEntryForm(Of frmMGConstraints)(iIndex, _mgMetricEnt, "Metrics",
                                                   frmMGConstraints.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = AddEntryForm(Of frmMGDesignOptions)(iIndex, _mgDesOptEnt, "Design Options",
                                                     frmMGDesignOptions.CreateDataTester(Driver.INSTANCE.Site))
    End Sub


    ''' <summary>
    ''' Loads the requisite forms for declaring the search space.
    ''' </summary>
    ''' <param name="sIndex">The row index of the wizard grid at which the entry was last inserted;
    ''' this will be incremented based on how many forms are added here.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub LoadMSCInputGridItems(ByRef sIndex As Integer)
        ' The sizing tree nests three levels: this header at level 0, forms and the two resource
        ' groups at level 1, and their children at level 2.
        sIndex = wgSizingInput.AddRemoveEntryIf(True, _mscDefEnt, "Sizing Capability", 0, sIndex, "")
        sIndex = AddEntryForm(Of frmMSCGeneral)(sIndex, _mscGeneralEnt, "General",
                                                frmMSCGeneral.CreateDataTester(Driver.INSTANCE.MicrogridSizingCapability),
                                                wgSizingInput, 1)
        sIndex = AddEntryForm(Of frmMSCLoadSections)(sIndex, _mscLoadsEnt, "Loads",
                                                     frmMSCLoadSections.CreateDataTester(Driver.INSTANCE.MicrogridSizingCapability),
                                                     wgSizingInput, 1)
        sIndex = AddEntryForm(Of frmMarket)(sIndex, _mscMarketEnt, "Market",
                                            frmMarket.CreateDataTester(Driver.INSTANCE.MicrogridSizingCapability),
                                            wgSizingInput, 1)
        sIndex = AddEntryForm(Of frmMSCBatteries)(sIndex, _mscBatteriesEnt, "Batteries",
                                                  frmMSCBatteries.CreateDataTester(Driver.INSTANCE.MicrogridSizingCapability),
                                                  wgSizingInput, 1)
        sIndex = AddEntryForm(Of frmDERTechnologies)(sIndex, _mscDERsEnt, "DER Technologies",
                                                     frmDERTechnologies.CreateDataTester(Driver.INSTANCE.MicrogridSizingCapability),
                                                     wgSizingInput, 1)

        sIndex = wgSizingInput.AddRemoveEntryIf(True, _mscSolarResEnt, "Photovoltaics", 1, sIndex, "")
        ' The resource entries in the sizing tree test the site data, the same object the site
        ' tree's resource forms test.
        sIndex = AddEntryForm(Of frmMSCSolarResources)(sIndex, _mscSolarResourcesEnt, "Solar Resources",
                                                       frmSolarResources.CreateDataTester(Driver.INSTANCE.Site),
                                                       wgSizingInput, 2)
        sIndex = AddEntryForm(Of frmMSCSolarGenerators)(sIndex, _mscSolarGeneratorsEnt, "Solar Technology",
                                                        frmMSCSolarGenerators.CreateDataTester(Driver.INSTANCE.MicrogridSizingCapability),
                                                        wgSizingInput, 2)

        sIndex = wgSizingInput.AddRemoveEntryIf(True, _mscWindResEnt, "Wind", 1, sIndex, "")
        sIndex = AddEntryForm(Of frmMSCWindResources)(sIndex, _mscWindResourcesEnt, "Wind Resources",
                                                      frmWindResources.CreateDataTester(Driver.INSTANCE.Site),
                                                      wgSizingInput, 2)
        sIndex = AddEntryForm(Of frmMSCWindGenerators)(sIndex, _mscWindGeneratorsEnt, "Wind Technologies",
                                                       frmMSCWindGenerators.CreateDataTester(Driver.INSTANCE.MicrogridSizingCapability),
                                                       wgSizingInput, 2)
    End Sub

    ''' <summary>
    ''' Loads the site forms into the wizard grid.
    ''' </summary>
    ''' <param name="iIndex"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub LoadSiteInputGridItems(ByRef iIndex As Integer)
        iIndex = wgInput.AddRemoveEntryIf(True, _siteDefEnt, "Site Definition", 0, iIndex, "")
        iIndex = AddEntryForm(Of frmSiteSettings)(iIndex, _siteSettingsEnt, "Settings",
                                                  frmSiteSettings.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = AddEntryForm(Of frmSolarResources)(iIndex, _siteSolarResourcesEnt, "Solar Resources",
                                                    frmSolarResources.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = AddEntryForm(Of frmWindResources)(iIndex, _siteWindResourcesEnt, "Wind Resources",
                                                   frmWindResources.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = AddEntryForm(Of frmHydroResources)(iIndex, _siteHydroResourcesEnt, "Hydro Resources",
                                                    frmHydroResources.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = AddEntryForm(Of frmMissions)(iIndex, _missionEnt, "Missions",
                                              frmMissions.CreateDataTester(Driver.INSTANCE.Site))
    End Sub

    ''' <summary>
    ''' Finds the run record covering a given grid row.
    ''' </summary>
    ''' <param name="forGridRow">The index of the row.</param>
    ''' <returns>The corresponding record, if one could be found; otherwise,
    ''' Nothing.</returns>
    ''' <remarks></remarks>
    Protected Function FindInProgressRunRecord(ByVal forGridRow As Integer) As InProgressRunRecord
        For Each rcrd In _inProgRunRecords
            Dim i = rcrd.RowRange.First.Index
            ' Row ranges are inclusive: First.Index is the first row and Second counts the extra
            ' rows below it, so Index 5 with Second 3 covers rows 5 through 8. If ranges overlap,
            ' the earliest record in the list wins.
            If forGridRow >= i AndAlso forGridRow <= (i + rcrd.RowRange.Second) Then Return rcrd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the run record for a given solver.
    ''' </summary>
    ''' <param name="forSolver">The solver of interest.</param>
    ''' <returns>The corresponding record, if one is present or Nothing otherwise.</returns>
    ''' <remarks></remarks>
    Protected Function FindInProgressRunRecord(ByVal forSolver As SolverInterface) As InProgressRunRecord
        If forSolver Is Nothing Then Return Nothing
        For Each rcrd In _inProgRunRecords
            For Each sri As SolverRunInfo In rcrd.SolverRunInfos
                ' Solvers are matched by reference, not by equality.
                If sri.Solver Is forSolver Then Return rcrd
            Next
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Finds the run record for a given solver run info.
    ''' </summary>
    ''' <param name="forSRI">The solver of interest.</param>
    ''' <returns>The corresponding record, if one is present or Nothing otherwise.</returns>
    ''' <remarks></remarks>
    Protected Function FindInProgressRunRecord(ByVal forSRI As SolverRunInfo) As InProgressRunRecord
        If forSRI Is Nothing Then Return Nothing
        For Each rcrd In _inProgRunRecords
            ' This matches against the view manager's run infos, not the record's own list that
            ' the solver overload searches.
            If rcrd.ViewManager.SolverRunInfos.Contains(forSRI) Then Return rcrd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the run record for a given view manager.
    ''' </summary>
    ''' <param name="forRVM">The view manager for an interval of interest.</param>
    ''' <returns>The corresponding record, if one is present or Nothing otherwise.</returns>
    ''' <remarks></remarks>
    Protected Function FindInProgressRunRecord(ByVal forRVM As ResultViewManager) As InProgressRunRecord
        If forRVM Is Nothing Then Return Nothing
        For Each rcrd In _inProgRunRecords
            ' Records are matched by GUID, so a different instance carrying the same GUID still
            ' matches.
            If rcrd.ViewManager.GUIDEquals(forRVM) Then Return rcrd
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Finds the run record covering a given grid row.
    ''' </summary>
    ''' <param name="forGridRow">The index of the row.</param>
    ''' <returns>The corresponding record, if one could be found; otherwise,
    ''' Nothing.</returns>
    ''' <remarks></remarks>
    Protected Function FindCompletedRunRecord(ByVal forGridRow As Integer) As CompletedRunRecord
        For Each rcrd In _completeRunRecords
            Dim i = rcrd.RowRange.First.Index
            If forGridRow >= i AndAlso forGridRow <= (i + rcrd.RowRange.Second) Then Return rcrd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the run record for a given solver.
    ''' </summary>
    ''' <param name="forSolver">The solver of interest.</param>
    ''' <returns>The corresponding record, if one is present or Nothing otherwise.</returns>
    ''' <remarks></remarks>
    Protected Function FindCompletedRunRecord(ByVal forSolver As SolverInterface) As CompletedRunRecord
        If forSolver Is Nothing Then Return Nothing
        For Each rcrd In _completeRunRecords
            For Each sri In rcrd.SolverRunInfos
                If sri.Solver Is forSolver Then Return rcrd
            Next
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Finds the run record for a given solver run info.
    ''' </summary>
    ''' <param name="forSRI">The solver of interest.</param>
    ''' <returns>The corresponding record, if one is present or Nothing otherwise.</returns>
    ''' <remarks></remarks>
    Protected Function FindCompletedRunRecord(ByVal forSRI As SolverRunInfo) As CompletedRunRecord
        If forSRI Is Nothing Then Return Nothing
        For Each rcrd In _completeRunRecords
            ' This matches against the view manager's run infos, not the record's own list that
            ' the solver overload searches.
            If rcrd.ViewManager.SolverRunInfos.Contains(forSRI) Then Return rcrd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the run record for a given view manager.
    ''' </summary>
    ''' <param name="forRVM">The view manager for an interval of interest.</param>
    ''' <returns>The corresponding record, if one is present or Nothing otherwise.</returns>
    ''' <remarks></remarks>
    Protected Function FindCompletedRunRecord(ByVal forRVM As ResultViewManager) As CompletedRunRecord
        If forRVM Is Nothing Then Return Nothing
        For Each rcrd In _completeRunRecords
            ' Records are matched by GUID, so a different instance carrying the same GUID still
            ' matches.
            If rcrd.ViewManager.GUIDEquals(forRVM) Then Return rcrd
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the result view manager that manages the view for a given solver run info.
    ''' </summary>
    ''' <param name="forSRI">The solver of interest.</param>
    ''' <returns>The results viewer that indicates that it owns 'forSRI' or Nothing
    ''' if there is no such viewer.</returns>
    ''' <remarks></remarks>
    Protected Function FindViewManager(ByVal forSRI As SolverRunInfo) As ResultViewManager
        If forSRI Is Nothing Then Return Nothing
        For Each rvm In myDriver.ResultViewManagers
            If rvm.SolverRunInfos.Contains(forSRI) Then Return rvm
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the result view manager that manages the view for a given solver.
    ''' </summary>
    ''' <param name="forSolver">The solver of interest.</param>
    ''' <returns>The results viewer that indicates that it owns 'forSolver' or Nothing
    ''' if there is no such viewer.</returns>
    ''' <remarks></remarks>
    Protected Function FindViewManager(ByVal forSolver As SolverInterface) As ResultViewManager
        ' An unknown solver gives Nothing from FindRunInfo, which the overload turns into Nothing.
        Return FindViewManager(FindRunInfo(forSolver))
    End Function

    ''' <summary>
    ''' Finds the run info for a given solver.
    ''' </summary>
    ''' <param name="ofSolver">The solver of interest.</param>
    ''' <returns>The corresponding solver run info or Nothing if such a
    ''' run info cannot be found.</returns>
    ''' <remarks></remarks>
    Protected Function FindRunInfo(ByVal ofSolver As SolverInterface) As SolverRunInfo
        If ofSolver Is Nothing Then Return Nothing
        For Each sri In myDriver.SolverRunInfos
            ' If several run infos share a solver, the first one wins.
            If sri.Solver Is ofSolver Then Return sri
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens help about.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnHelpAbout(ByVal e As EventArgs)
        MyBase.OnHelpAbout(e)
        ' The Using block disposes the splash form once its modal dialog closes.
        Using abtForm As New frmSplash
            abtForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            abtForm.ShowDialog()
        End Using
    End Sub

    Protected Overrides Sub OnChangedInputWizardEntry _
    (ByVal wizGrid As WizardGrid, ByVal e As ModifiedValueEventArgs(Of WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e) 'Otherwise events won't be raised.

        ' A Nothing entry reaches the overload below and is ignored there.
        OnChangedInputWizardEntry(wizGrid, e.NewValue)
    End Sub

    ''' <summary>
    ''' Launches an associated form for a newly chosen (non-Nothing) wizard tree entry.
    ''' </summary>
    ''' <param name="wizGrid"></param>
    ''' <param name="wizEntry"></param>
    ''' <remarks></remarks>
    Protected Overloads Sub OnChangedInputWizardEntry _
    (ByVal wizGrid As WizardGrid, ByVal wizEntry As WizardTreeEntry)
        If wizEntry Is Nothing Then Return
        Dim subFrmUtils As New SubformUtilities(Me.myUndoStack, Me.myChangeSaver, Me.myChangeDetector, Nothing, _uiConfig)
        Dim mg = Me.GetMicrogridOf(wizEntry)
        ' The argument order matches the constructors of the forms being shown. Spec and lt
        ' entries take no data object, microgrid entries take their microgrid, and all others take
        ' a driver object.
        If _specEnts.Contains(wizEntry) OrElse _ltEnts.Contains(wizEntry) Then
            ShowForm(wizGrid, wizEntry, New Object() {Me, subFrmUtils})
        ElseIf mg IsNot Nothing Then
            ShowForm(wizGrid, wizEntry, New Object() {mg, Me, subFrmUtils})
        Else
            Dim obj As Object = Nothing
            ' Entries in the input tree edit the site; entries in any other grid edit the sizing
            ' capability.
            If wizGrid Is wgInput Then
                obj = Driver.INSTANCE.Site
            Else
                obj = Driver.INSTANCE.MicrogridSizingCapability
            End If
            ShowForm(wizGrid, wizEntry, New Object() {obj, Me, subFrmUtils})
        End If
    End Sub

    Protected Overrides Sub OnUndoStackChanged(ByVal e As EventArgs)
        MyBase.OnUndoStackChanged(e)

        'All forms that may change as a result of these changes should be updated.
        NeedsChecks(True, True, True, True, True) = True
        Me.NeedsSpaceSizeLabelUpdate = True
    End Sub

    Protected Overrides Sub OnApplicationIdle(ByVal e As EventArgs)
        ' Skipping the base handler too keeps idle work from running against a file that is half
        ' loaded. The flags stay set, so the work runs on a later idle.
        If bgwFileOperation.IsBusy Then Return

        MyBase.OnApplicationIdle(e)

        ' Each flag is cleared only after its work is done, so several changes between idles cost
        ' one update.
        If Me.NeedsRecordsCheck Then
            UpdateRunRecordRowErrors()
            Me.NeedsRecordsCheck = False
        End If

        If Me.NeedsSpaceSizeLabelUpdate Then
            ManageSpaceSizeLabel()
            Me.NeedsSpaceSizeLabelUpdate = False
        End If
    End Sub

    Protected Overridable Sub OnDriverChangedSite(ByVal args As ModifiedValueEventArgs(Of Site))
        ' The new site is cached before the input grid is reloaded from it.
        mySite = args.NewValue

        ' Undo and redo entries refer to the previous site, so both stacks are emptied before the
        ' grid is rebuilt.
        UndoStack.ClearRedos()
        UndoStack.ClearUndos()

        LoadInputGridItems()
        NeedsChecks(False, True, True, True, False) = True 'Only input screen significantly supports undo / redo.
        Me.NeedsSpaceSizeLabelUpdate = True
    End Sub

    ''' <summary>
    ''' Handles the event of the solver changing in the driver.
    ''' </summary>
    ''' <param name="args">Information about the solver change.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub OnDriverChangedSolver(ByVal args As ModifiedValueEventArgs(Of SolverInterface))
        ManageAllButtons()
        LoadInputGridItems()
        ' Only site and solver changes mark the space size label for an update.
        Me.NeedsSpaceSizeLabelUpdate = True
    End Sub

    Protected Overridable Sub OnDriverChangedParameterStudyConfigSolver(ByVal args As ModifiedValueEventArgs(Of SolverInterface))
        ManageAllButtons()
        LoadInputGridItems()
        Me.NeedsSpaceSizeLabelUpdate = True
    End Sub

    Protected Overridable Sub OnDriverChangedPRMSettings(ByVal args As ModifiedValueEventArgs(Of PRMSettings))
        ManageAllButtons()
        LoadInputGridItems()
    End Sub

    Protected Overridable Sub OnDriverChangedMSC(ByVal args As ModifiedValueEventArgs(Of MicrogridSizingCapability))
        ManageAllButtons()
        LoadInputGridItems()
    End Sub

    Protected Overridable Sub OnDriverChangedParameterStudyConfig(ByVal args As ModifiedValueEventArgs(Of ParameterStudyConfig))
        ManageAllButtons()
        LoadInputGridItems()
    End Sub

    Protected Overrides Sub OnFileSaveAs(ByVal e As EventArgs)
        CycleFocus(wgInput)
        SaveFileAs(_currFile, "SAVE INPUT")
    End Sub

    Protected Overrides Sub OnFileSave(ByVal e As EventArgs)
        CycleFocus(wgInput)
        myChangeSaver.SaveChanges()
    End Sub

    Protected Overrides Sub OnFileOpen(ByVal e As EventArgs)
        OpenFile("OPEN INPUT")
    End Sub

    Protected Overrides Sub OnFileClose(ByVal e As EventArgs)
        CycleFocus(wgInput)
        CloseFile()
    End Sub

    Protected Overrides Sub OnFileNew(ByVal e As EventArgs)
        ' Starting a new file is the same as closing the current one, since the close discards the
        ' driver data.
        OnFileClose(e)
    End Sub

    ''' <summary>
    ''' Launches the file open dialog and loads the file if so directed.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub OpenFile(Optional ByVal whatKind As Object = "OPEN INPUT")
        ' A second open while a file operation runs is ignored.
        If bgwFileOperation.IsBusy Then Return

        Using ofd As New OpenFileDialog
            ofd.InitialDirectory = System.Windows.Forms.Application.StartupPath + "\..\..\..\InputFiles"
            ' Only output files may be opened several at a time.
            ofd.Multiselect = (whatKind.ToString() = "OPEN OUTPUT")
            Dim fgm = FileFormatManager.CreateFilterMap(whatKind)
            ofd.Filter = fgm.Filter
            If Not String.IsNullOrEmpty(_currFile) Then
                Dim grp = FileFormatManager.GetGroup(whatKind, IO.Path.GetExtension(_currFile))
                ' FilterIndex is 1-based while Groups is 0-based, hence the +1 here and the -1
                ' below.
                ofd.FilterIndex = fgm.Groups.IndexOf(grp) + 1
            End If

            If ofd.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then _
                Return
            Dim fNms = ofd.FileNames
            Dim index = ofd.FilterIndex
            ' The format comes from the chosen filter group and the extension of the first
            ' selected file.
            Dim fmt = fgm.Groups(index - 1).GetFileFormat(IO.Path.GetExtension(ofd.FileName).ToLower())
            OpenFile(fNms, fmt, whatKind)
        End Using
    End Sub

    ''' <summary>
    ''' Performs a file open operation.
    ''' </summary>
    ''' <param name="fileNames">The names of the file(s) to open.  The first
    ''' will be opened and the rest will be opened one after another when
    ''' the one prior is closed.</param>
    ''' <param name="fmt">The format with which to open the file(s).</param>
    ''' <param name="whatKind">What kind of file is being opened.</param>
    ''' <remarks></remarks>
    Protected Sub OpenFile(ByVal fileNames As String(), Optional ByVal fmt As FileFormat = Nothing, Optional ByVal whatKind As Object = "OPEN INPUT")
        ' An empty list, or a file operation already in progress, leaves everything unchanged.
        If fileNames.Length = 0 OrElse bgwFileOperation.IsBusy Then Return

        Dim fName As String = fileNames.First()
        _fileLoadEnt = wgInput.CurrentEntry

        ' Only an input open closes the current file first; other kinds load alongside it.
        If whatKind Is "OPEN INPUT" Then 'Only do this if it's not a side-load.
            Dim cr = CloseFile()
            If cr = FileCloseResult.Canceled Then Return
            ' A deferred close means a save is still pending. All of the requested names,
            ' including the first, are kept so they can be loaded after it.
            If cr = FileCloseResult.Deferred Then
                _deferredFileLoads = New List(Of String)(fileNames)
                Return
            End If
        End If

        Try
            If fmt Is Nothing Then
                Dim ext = IO.Path.GetExtension(fName).ToLower()
                ' An unknown extension throws into the handler below, so the user sees why nothing
                ' was loaded.
                fmt = SerializerUtils.FindFileFormat(whatKind, ext, True)
                If fmt Is Nothing Then Throw New Exception(
                    "Cannot find information necessary to handle files with the """ + ext + """ extension.")
            End If

            ' The first file loads now and only the rest are queued; three selected files leave
            ' two in _deferredFileLoads.
            If fileNames.Length > 1 Then
                _deferredFileLoads = New List(Of String)(fileNames.Length - 1)
                For i As Integer = 1 To fileNames.Count - 1 Step 1
                    _deferredFileLoads.Add(fileNames(i))
                Next
            End If

            CheckForBackups(fName)

            Dim data As New FileOperationData(fName, whatKind, fmt, FileOperation.Load)
            ' Menus, toolbars and navigation are disabled before the worker starts so no other
            ' operation can begin during the load.
            Me.tsMain.Enabled = False
            Me.msMain.Enabled = False
            tsSolver.Enabled = False
            Me.nbMain.Enabled = False
            gridProgressView.Enabled = False
            bgwFileOperation.RunWorkerAsync(data)
            sspbProgress.Style = ProgressBarStyle.Blocks

            sslStatusDat.Text = "Loading File"
            ' This lets the status text and progress bar repaint right away.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            ' Returning here still runs the Finally block, so the save and error checks are
            ' flagged even when the message is suppressed.
            If Not MMOpenFailed.WillShow Then Return

            MMOpenFailed.HeaderText = "Opening file """ + fName + """ resulted in the following messages:"
            MMOpenFailed.Show(MDT.UtilFuncs.MakeErrorLog("An exception of type " + ex.GetType().FullName + " occurred " +
                    "when attempting to read file """ + fName + """ reading """ +
                    Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False) + """.  No file was loaded."))
            ' The user's choice about seeing this message again is saved in the settings.
            My.Settings.ShowFileLoadErrors = MMOpenFailed.WillShow
        Finally
            ' This runs after a successful start of the load, after a failure, and after the early
            ' return above.
            Me.NeedsSaveCheck = True
            Me.NeedsErrorCheck = True
        End Try
    End Sub

    ''' <summary>
    ''' Updates the space size label.
    ''' </summary>
    ''' <returns>The updated label text.</returns>
    ''' <remarks></remarks>
    Protected Function ManageSpaceSizeLabel() As String
        sslSpaceSizeDat.Text = String.Empty
        ' With no solver the label stays blank and no size is computed.
        If Driver.INSTANCE.Solver Is Nothing Then
            Return String.Empty
        End If

        ' The size is computed on this thread, so the marquee and status text only signal the
        ' wait. ClearProgressIndicators resets them once the result is in.
        sspbProgress.Style = ProgressBarStyle.Marquee
        sslStatusDat.Text = "Computing Solution Space Size"
        Dim size = Driver.INSTANCE.Site.ComputeSizeOfSearchSpace()
        ClearProgressIndicators()

        ' The "#,#" format turns zero into an empty string, so zero is written out directly.
        If size = 0 Then
            sslSpaceSizeDat.Text = "0"
        ElseIf size < 10000000 Then
            sslSpaceSizeDat.Text = size.ToString("#,#")
        Else
            sslSpaceSizeDat.Text = size.ToString("0.0#####e+0")
        End If
        ' The tooltip keeps the full value that the shortened label text may round away.
        toolTip.SetToolTip(sslSpaceSizeDat, size.ToString("G"))

        Return sslSpaceSizeDat.Text
    End Function

    ''' <summary>
    ''' Launches the file close procedure.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Function CloseFile() As FileCloseResult
        ' A busy background operation reports Canceled, which makes OpenFile give up too.
        If bgwFileOperation.IsBusy Then Return FileCloseResult.Canceled

        ' Starting at No means a file with no unsaved changes closes without a prompt.
        Dim r As MsgBoxResult = MsgBoxResult.No

        If myDriver.HasUnserializedSiteChanges() OrElse
                myDriver.HasUnserializedSolverChanges() OrElse
                myDriver.HasUnserializedParamStudyChanges() OrElse
                myDriver.HasUnserializedPRMChanges() Then
            r = MsgBox("There are unsaved changes. Do you wish to save these changes before closing?",
                       MsgBoxStyle.YesNoCancel, "MDT - Unsaved Changes")
        End If

        If r = MsgBoxResult.Yes Then
            ' Deferred tells OpenFile to queue its files instead of loading them now.
            _closeAfterSave = True 'Can't close first because we don't know the file name stuff yet.
            SaveFile("SAVE INPUT")
            Return FileCloseResult.Deferred
        ElseIf r = MsgBoxResult.No Then
            ' This flag is read by PerformFileCloseOperations to decide whether backups are
            ' cleared.
            _changesNotWanted = True
            PerformFileCloseOperations(False, False)
            Return FileCloseResult.Closed
        End If

        If r = MsgBoxResult.Cancel Then Return FileCloseResult.Canceled
        ' Failed is reached only when the message box returns something other than Yes, No or
        ' Cancel.
        Return FileCloseResult.Failed
    End Function

    ''' <summary>
    ''' Performs all file close operations.
    ''' </summary>
    ''' <param name="appClosing">Whether or not the application is closing.</param>
    ''' <param name="checkChanges">Whether or not to check if there are changes before performing file close operations.</param>
    ''' <remarks></remarks>
    Protected Sub PerformFileCloseOperations(ByVal appClosing As Boolean, Optional ByVal checkChanges As Boolean = True)
        Me.CloseAllChildWindows(True)
        Driver.INSTANCE.ResultViewManagers.Clear()

        ' History from the closed file cannot apply to whatever is loaded next.
        UndoStack.ClearUndos()
        UndoStack.ClearRedos()

        Dim hadChanges As Boolean = False
        If checkChanges Then
            hadChanges = myDriver.HasUnserializedSiteChanges() OrElse
                         myDriver.HasUnserializedSolverChanges() OrElse
                         myDriver.HasUnserializedParamStudyChanges() OrElse
                         myDriver.HasUnserializedPRMChanges()
        End If
        ' Backups are kept only when checkChanges found unsaved changes and the user had declined
        ' to save them. CloseFile passes checkChanges False, so that path always clears the
        ' backups.
        If Not hadChanges OrElse
                Not _changesNotWanted Then
            Driver.ClearBackupFiles(_currFile)
        End If

        ' When the application is closing, the driver data is left in place and the screen refresh
        ' is skipped.
        If Not appClosing Then
            Driver.INSTANCE.DiscardSite()
            Driver.INSTANCE.DiscardMSC()
            Driver.INSTANCE.DiscardSolvers()
            Driver.INSTANCE.DiscardPRMSettings()
            Driver.INSTANCE.ResetLoggingTabooLists()
        End If

        sslElapsedDat.Text = String.Empty
        _currFile = String.Empty
        _currFmt = Nothing
        MRUList.ClearCurrentFile()
        ' While the application closes, these flags stay off so the idle handler does no more
        ' work.
        Me.NeedsSaveCheck = Not appClosing
        Me.NeedsErrorCheck = Not appClosing
        Me.NeedsSpaceSizeLabelUpdate = Not appClosing

        If Not appClosing Then
            ManageFormTitle()
            ManageTaskLog()
            UpdateElapsedTime()
            UpdateEvaluations()
        End If

        ' Date.MinValue marks that no run has started since the close.
        _lastStartTime = Date.MinValue
    End Sub

    ''' <summary>
    ''' Signals the backup manager to create a backup.
    ''' </summary>
    ''' <param name="checkForChanges">Whether or not to
    ''' create one only if there are changes.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub BackupFile(Optional ByVal checkForChanges As Boolean = True)
        ' Without a current file there is nothing to back up, and nothing is backed up while a
        ' file operation runs.
        If bgwFileOperation.IsBusy OrElse
           String.IsNullOrEmpty(_currFile) Then Return

        BackupFile(_currFile, _currFmt, checkForChanges)
    End Sub

End Class
