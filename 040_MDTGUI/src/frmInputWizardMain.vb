#Region "Imports"

Imports DRANONO
Imports Common.Wizard.GUI
Imports Common.Events

#End Region 'Imports

Partial Class frmInputWizardMain

#Region "Fields"

    Private _siteDefEnt As WizardTreeEntry
    Private _siteSettingsEnt As WizardTreeEntry
    Private _siteWindResourcesEnt As WizardTreeEntry
    Private _siteSolarResourcesEnt As WizardTreeEntry
    Private _mgsEnt As WizardTreeEntry
    Private _mgListEnt As WizardTreeEntry
    Private _mgMetricEnt As WizardTreeEntry
    Private _mgDesOptEnt As WizardTreeEntry
    Private _missionEnt As WizardTreeEntry
    Private _solverEnt As WizardTreeEntry
    Private _solverSettingsEnt As WizardTreeEntry
    Private _islandSetEnt As WizardTreeEntry
    Private _prmSettingsEnt As WizardTreeEntry
    Private _waterSetEnt As WizardTreeEntry
    Private _waterNetSetEnt As WizardTreeEntry
    Private _waterMetricsEnt As WizardTreeEntry
    Private _siteHydroResourcesEnt As WizardTreeEntry

#End Region 'Fields

#Region "Properties"

    Protected WithEvents mySite As Site

    Protected WithEvents mySolver As Solver

    Protected WithEvents myPRMInput As PRMSettings


#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Everything below reads Driver.INSTANCE and toolbar state, so it is skipped when the form is
    ''' opened in the designer.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            LoadInputGridItems()

            'Undo
            tsbSplitUndo.UndoRedoList.ShowTooltipOnUndoPacks = True
            tsbSplitRedo.UndoRedoList.ShowTooltipOnUndoPacks = True

            'Disable some toolbar options
            tsbEditCopy.Visible = False
            ' Editing and printing are hidden because this window only views input.
            tsbEditCut.Visible = False
            tsbEditPaste.Visible = False
            tssEditItems.Visible = False
            tsbFilePrint.Visible = False
            tsbFileSave.Enabled = False      'No actual saving can occur in this form
            
        End If
    End Sub

    ''' <summary>
    ''' Resets <see cref="wgInput"/> based on the current site definition
    ''' </summary>
    Protected Overrides Sub LoadInputGridItems()
        ' The same index is passed ByRef through each loader in turn, so the call order below
        ' fixes the order of groups in the tree.
        Dim index As Integer = 0

        'Site
        LoadSiteInputGridItems(index)

        'Microgrids
        LoadMicrogridInputGridItems(index)

        'Simulator
        LoadSimulatorInputGridItems(index)

        'Water simulator
        LoadWaterSimulatorInputGridItems(index)

        'Solver
        LoadSolverInputGridItems(index)
    End Sub

    ''' <summary>
    ''' Adds entries in to <see cref="wgInput"/> for specifying the microgrid(s)
    ''' </summary>
    ''' <param name="iIndex">Index in wgInput to add new entries</param>
    ''' <remarks>iIndex will be incremented by the number of entries added to wgInput</remarks>
    Protected Overridable Sub LoadMicrogridInputGridItems(ByRef iIndex As Integer)

        'MicroGrids:                                             'parentEnt  'Entry       'treeDepth  'iIndex 
        iIndex = wgInput.AddRemoveEntryIf(True,                  _mgsEnt,     "Microgrids",           0,    iIndex, "")

        ' The depth 1 entries nest under the preceding depth 0 entry. The "type;assembly" string
        ' names the subform to open, and its data tester is built from Driver.INSTANCE rather than
        ' mySite.
        iIndex = wgInput.AddRemoveEntryIf(True,                  _mgListEnt,  "Listing",              1,    iIndex, "MDT.GUI.frmMGListing;MDT-GUI", frmMGListing.CreateDataTester(Driver.INSTANCE.Site))

        iIndex = wgInput.AddRemoveEntryIf(True,                  _mgMetricEnt,  "Metrics",            1,    iIndex, "MDT.GUI.frmMGConstraints;MDT-GUI", frmMGConstraints.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = wgInput.AddRemoveEntryIf(True,                  _mgDesOptEnt,  "Design Options",     1,    iIndex, "MDT.GUI.frmMGDesignOptions;MDT-GUI", frmMGDesignOptions.CreateDataTester(Driver.INSTANCE.Site))

    End Sub

    ''' <summary>
    ''' Adds entries in to <see cref="wgInput"/> for showing the simulator settings
    ''' </summary>
    ''' <param name="iIndex">Index in wgInput to add new entries</param>
    ''' <remarks>iIndex will be incremented by the number of entries added to wgInput</remarks>
    Protected Overridable Sub LoadSimulatorInputGridItems(ByRef iIndex As Integer)
        
        'Simulator:                                  'parentEnt          'Entry     'treeDepth  'iIndex 
        iIndex = wgInput.AddRemoveEntryIf(True,      _islandSetEnt,    "Islanded Simulator",     0,    iIndex, "")
        iIndex = wgInput.AddRemoveEntryIf(True,      _prmSettingsEnt,  "Settings",               1,    iIndex, "MDT.GUI.frmPRMSettings;MDT-GUI", frmPRMSettings.CreateDataTester(Driver.INSTANCE.PRMSettings))
    End Sub

    ''' <summary>
    ''' Adds no entries here, so iIndex is unchanged and water entries appear only if an override
    ''' adds them between the simulator and solver groups.
    ''' </summary>
    Protected Overridable Sub LoadWaterSimulatorInputGridItems(ByRef iIndex As Integer)
    End Sub


    ''' <summary>
    ''' Adds entries in to <see cref="wgInput"/> for specifying the site
    ''' </summary>
    ''' <param name="iIndex">Index in wgInput to add new entries</param>
    ''' <remarks>iIndex will be incremented by the number of entries added to wgInput</remarks>
    Protected Overridable Sub LoadSiteInputGridItems(ByRef iIndex As Integer)

        'Site:                                                   'parentEnt            'Entry                     'treeDepth  'iIndex      
        iIndex = wgInput.AddRemoveEntryIf(True,                  _siteDefEnt,            "Site Definition",           0,    iIndex, "")
        iIndex = wgInput.AddRemoveEntryIf(True,                  _siteSettingsEnt,       "Settings",                  1,    iIndex, "MDT.GUI.frmSiteSettings;MDT-GUI", frmSiteSettings.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = wgInput.AddRemoveEntryIf(True,                  _siteSolarResourcesEnt, "Solar Resources",           1,    iIndex, "MDT.GUI.frmSolarResources;MDT-GUI", frmSolarResources.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = wgInput.AddRemoveEntryIf(True,                  _siteWindResourcesEnt,  "Wind Resources",            1,    iIndex, "MDT.GUI.frmWindResources;MDT-GUI", frmWindResources.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = wgInput.AddRemoveEntryIf(True,                  _siteHydroResourcesEnt, "Hydro Resources",           1,    iIndex, "MDT.GUI.frmHydroResources;MDT-GUI", frmHydroResources.CreateDataTester(Driver.INSTANCE.Site))
        iIndex = wgInput.AddRemoveEntryIf(True,                  _missionEnt,            "Missions",                  1,    iIndex, "MDT.GUI.frmMissions;MDT-GUI", frmMissions.CreateDataTester(Driver.INSTANCE.Site))

    End Sub

    ''' <summary>
    ''' Adds entries in to <see cref="wgInput"/> for specifying the solver
    ''' </summary>
    ''' <param name="iIndex">Index in wgInput to add new entries</param>
    ''' <remarks>iIndex will be incremented by the number of entries added to wgInput</remarks>
    Protected Overridable Sub LoadSolverInputGridItems(ByRef iIndex As Integer)
                                                                                  
                                                                                   'parentEnt         'Entry     'treeDepth  'iIndex 
        iIndex = wgInput.AddRemoveEntryIf(  True,            _solverEnt,         "Solver",                0,    iIndex, "")
        iIndex = wgInput.AddRemoveEntryIf(  True,            _solverSettingsEnt, "Settings",              1,    iIndex, "MDT.GUI.frmSolver;MDT-GUI", frmSolver.CreateDataTester(Driver.INSTANCE.Solver))
    End Sub

    ''' <summary>
    ''' Opens the subform for the newly selected entry, passing arguments in the order its
    ''' constructor expects.
    ''' </summary>
    Protected Overrides Sub OnChangedInputWizardEntry(ByVal wizGrid As WizardGrid, ByVal e As ModifiedValueEventArgs(Of WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e)

        'Display entry in propertyBrowser
        Dim utils As SubformUtilities = New SubformUtilities(New Common.Undoing.UndoStack(), Utilities.ChangeSaver, Utilities.ChangeDetector, Nothing, Utilities.UIConfiguration)

        Dim params As Object() = Nothing
        If e.NewValue Is _prmSettingsEnt Then
            ' The PRM settings and solver subforms take their settings object as a second
            ' argument, and all others take only the site, this form and the utilities.
            params = New Object() {mySite, myPRMInput, Me, utils}

        ElseIf e.NewValue Is _solverSettingsEnt Then
            params = New Object() {mySite, mySolver, Me, utils}

        Else
            params = New Object() {mySite, Me, utils}
        End If

        ' A cleared selection (Nothing) opens no subform.
        If e.NewValue IsNot Nothing Then
            ShowForm(wizGrid, e.NewValue, params)
        End If
    End Sub

    ''' <summary>
    ''' Manages the generation/setting of the Form title.
    ''' </summary>
    ''' <returns>The string that contains the form's title.</returns>
    ''' <remarks>Used to update the Form's text property.</remarks>
    Protected Function ManageFormTitle() As String
        Text = "MDT " & My.Application.Info.Version.ToString
        Return Text
    End Function 'ManageFormTitle

#End Region 'Methods

#Region "Constructor"

    Public Sub New()
        ' This constructor watches Driver.INSTANCE for changes and leaves mySite, mySolver and
        ' myPRMInput as Nothing, so the subforms receive Nothing for them.
        MyBase.New(New SubformUtilities(New Common.Undoing.UndoStack(), New frmMDT.NullChangeSaver(), New MDTForm.SerializedApplicationChangeDetector(Driver.INSTANCE), Nothing, New CustomSavedData()))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal s As Site, ByVal solv As Solver, ByVal prmSets As PRMSettings)
        MyBase.New(New SubformUtilities(New Common.Undoing.UndoStack(), New frmMDT.NullChangeSaver(), Nothing, Nothing, New CustomSavedData()))
        'pass nothing for the IChangeDetector, so that nothing can be saved
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mySite = s
        ' These are WithEvents fields, so assigning them also hooks any Handles clauses on them.
        mySolver = solv
        myPRMInput = prmSets
    End Sub

#End Region 'Constructor


End Class
