' A wizard window for editing one microgrid. It shows the selected microgrid in a property grid,
' builds a tree of input categories whose entries open child forms, and lets the user step or jump
' to other microgrids of the same site. Setting the Microgrid property is the central path: it
' retargets each open MDI child that is a microgrid form, refreshes the title, navigation buttons
' and input tree, flags error and task checks, reloads the property grid and raises
' SelectedMicrogridChanged. The constructor only stores the microgrid and its site, and OnLoad
' fills the title, buttons and grid.
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Util
Imports Common.Wizard.GUI
Imports DRANONO

''' <summary>
''' Wizard form bound to a single microgrid at a time. The whole form switches to another microgrid
''' of the site by assigning the Microgrid property.
''' </summary>
Public Class frmMicrogridWizardMain
    Inherits frmWizardBase

#Region "Member Variables"

    ''' <summary>
    ''' Tree entries that LoadInputGridItems hands to wgInput.AddRemoveEntryIf, one per category
    ''' header or per subform of the input tree.
    ''' </summary>
    Private _sdElemEnt As WizardTreeEntry
    Private _linesEnt As WizardTreeEntry
    Private _switchesEnt As WizardTreeEntry
    Private _transEnt As WizardTreeEntry
    Private _dTanksEnt As WizardTreeEntry
    Private _pTanksEnt As WizardTreeEntry
    Private _tLoadsEnt As WizardTreeEntry
    Private _nodesEnt As WizardTreeEntry
    Private _bussesEnt As WizardTreeEntry
    Private _diagramEnt As WizardTreeEntry
    Private _mgOFEnt As WizardTreeEntry
    Private _mgConEnt As WizardTreeEntry
    Private _cmpElemEnt As WizardTreeEntry
    Private _desOptEnt As WizardTreeEntry
    Private _diagramCatEnt As WizardTreeEntry

#End Region 'Member variables

#Region "Events"

    ''' <summary>
    ''' The event raised when the selected Microgrid changes
    ''' </summary>
    ''' <param name="arg">The event arguments containing the old and new values and the
    ''' name of the changed property</param>
    Public Event SelectedMicrogridChanged(sender As Object, arg As ModifiedValueEventArgs(Of Microgrid))

#End Region 'Events

#Region "Properties"

    ''' <summary>
    ''' The Microgrid for this form
    ''' </summary>
    Protected WithEvents myMicrogrid As Microgrid

    ''' <summary>
    ''' The Site which owns the Microgrid
    ''' </summary>
    Protected WithEvents mySite As Site

    ''' <summary>
    ''' Starts True so the first application idle after the form is created rebuilds the property
    ''' grid once. OnApplicationIdle then clears it.
    ''' </summary>
    <Browsable(False)>
    Public Property NeedsPropertyListReset As Boolean = True

    ''' <summary>
    ''' Every microgrid switch, whether from the buttons or the context menu, goes through this
    ''' setter so that child forms, labels, the input tree and the property grid stay consistent.
    ''' </summary>
    Overridable Property Microgrid As Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(value As Microgrid)
            ' Captured before the assignment so the event below can report both the old and the
            ' new microgrid.
            Dim oldVal = myMicrogrid 'Store old value for event
            'Set member
            myMicrogrid = value
            ' The site always follows the microgrid, and becomes Nothing when the microgrid is
            ' Nothing. The navigation buttons below read their list from this site.
            mySite = myMicrogrid?.Site

            'Set all values to the member
            For Each frm In Me.MdiChildren
                ' ReSharper disable once SuspiciousTypeConversion.Global
                Dim dFrm = TryCast(frm, MDTMicrogridForm)
                ' TryCast skips MDI children that are not microgrid forms, so only those are
                ' retargeted.
                If dFrm IsNot Nothing Then
                    dFrm.Microgrid = value
                End If
            Next

            ' These refreshes read myMicrogrid and mySite, so they must run after both are
            ' assigned above.
            ManageFormTitle()
            ManageNextMicrogridButton()
            ManagePrevMicrogridButton()
            LoadInputGridItems()
            ' Marks the new microgrid for fresh error and task checks instead of running them
            ' here.
            NeedsErrorCheck = True
            NeedsTaskCheck = True
            'Reset UCPropertives grid to clear everything
            ucPropGrid.Reset()
            ucPropGrid.SelectedObject = myMicrogrid

            ' Raised last, so listeners see a form already fully switched to the new microgrid.
            RaiseEvent SelectedMicrogridChanged(Me, New ModifiedValueEventArgs(Of Microgrid)(oldVal, myMicrogrid))
        End Set
    End Property
#End Region 'Properties

#Region "Public Methods"

    ''' <summary>
    ''' Constructor that sets the session. Note: The default constructor should not be used
    ''' </summary>
    ''' <param name="mg">mg sets the model from which data for the form will be taken</param>
    ''' <param name="utils">utils is the arguments needed for spawned forms in this form.</param>
    Public Sub New(mg As Microgrid, utils As SubformUtilities)
        ' The base form receives the utilities before the designer controls are created.
        MyBase.New(utils)
        InitializeComponent()
        'Setup model
        myMicrogrid = mg
        ' Only stores state. Title, buttons and grid are filled in OnLoad, once the controls
        ' exist.
        mySite = myMicrogrid?.Site
    End Sub

#End Region 'Public Methods

#Region "Public Overrides"

    ''' <summary>
    ''' Completes the setup that the constructor deferred, after the base load logic has run.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        'Setup Form title
        ManageFormTitle()
        ManagePrevMicrogridButton()
        ManageNextMicrogridButton()

        ' Sets tree's selected microgrid (Which populates property grid)
        ucPropGrid.SelectedObject = myMicrogrid
        ' Opens every node so all microgrid properties are visible on first display.
        ucPropGrid.ExpandAllGridItems()
    End Sub

    Protected Overrides Sub OnChangedInputWizardEntry(wizGrid As WizardGrid, e As ModifiedValueEventArgs(Of WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e)
        ' A cleared selection (NewValue is Nothing) opens no form. Otherwise a new utilities
        ' object shares this form's undo stack and the shared change saver, detector and UI
        ' configuration with the spawned form.
        If e.NewValue IsNot Nothing Then
            Dim utils = New SubformUtilities(myUndoStack, Utilities.ChangeSaver, Utilities.ChangeDetector, Nothing, Utilities.UIConfiguration)
            ShowForm(wizGrid, e.NewValue, myMicrogrid, Me, utils)
        End If
    End Sub

    Protected Overrides Sub OnUndoStackChanged(e As EventArgs)
        MyBase.OnUndoStackChanged(e)
        ' Undo or redo may have changed the microgrid, so the grid is rebuilt to show current
        ' values.
        ResetPropertiesGrid()
    End Sub

    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)

        ' The flag makes the rebuild happen once per request, not on every idle tick.
        If NeedsPropertyListReset Then
            ResetPropertiesGrid()
            NeedsPropertyListReset = False
        End If
    End Sub

    ''' <summary>
    ''' Ignores all of its parameters: the caption is always built from the microgrid by the
    ''' overload below, and the resulting text is returned.
    ''' </summary>
    Protected Overrides Function ManageFormTitle(fileName As String, Optional maxWdth As Integer = 150, Optional includeAppTitle As Boolean = True,
                                                 Optional includeVersion As Boolean = True,
                                                 Optional allowFullpath As Boolean = True) As String
        ManageFormTitle()
        Return Me.Text
    End Function

    Protected Overloads Sub ManageFormTitle()
        If myMicrogrid Is Nothing Then
            Me.Text = $"Edit Microgrid Properties"
        Else
            ' For example, the caption becomes "Edit " followed by the type-and-ID string with its
            ' first letter upper-cased.
            Me.Text = $"Edit {Common.Util.UtilFuncs.FirstCharUpper(myMicrogrid.GetTypeAndIDString())}"
        End If
    End Sub

    ''' <summary>
    ''' Example: with 3 models and the current one at index 1, the button is enabled, its tooltip
    ''' names the model at index 2, and the text reads "Next Microgrid (3 of 3)". The number shown
    ''' is the 1-based position of the target (ind + 2).
    ''' </summary>
    Protected Sub ManageNextMicrogridButton()
        'Sets the name and enabled state of the "next Microgrid" button, depending on selected Microgrid
        Dim mgs = mySite.Models
        btnNextMG.Text = "Next Microgrid"
        If mgs.Count = 0 Then
            btnNextMG.Enabled = False
            toolTip.SetToolTip(btnNextMG, Nothing)
            Exit Sub
        End If
        ' Matches by unique identifier through the comparer, not by reference.
        Dim ind = mgs.IndexOf(myMicrogrid, UniquelyIdentifiedComparer(Of Model).INSTANCE)
        If ind < mgs.Count - 1 Then
            btnNextMG.Enabled = True
            toolTip.SetToolTip(btnNextMG, "Move To: " & mgs(ind + 1).StringID)
            btnNextMG.Text &= " (" & ind + 2 & " of " & mgs.Count & ")"
        Else
            btnNextMG.Enabled = False
            toolTip.SetToolTip(btnNextMG, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Example: with 3 models and the current one at index 1, the text reads "Previous Microgrid (1
    ''' of 3)", the 1-based position of the target (ind). At index 0 the button is disabled.
    ''' </summary>
    Protected Sub ManagePrevMicrogridButton()
        'Sets the name and enabled state of the "previous Microgrid" button, depending on selected Microgrid
        Dim mgs = mySite.Models
        btnPrevMG.Text = "Previous Microgrid"
        If mgs.Count = 0 Then
            btnPrevMG.Enabled = False
            toolTip.SetToolTip(btnPrevMG, Nothing)
            Exit Sub
        End If
        Dim ind = mgs.IndexOf(myMicrogrid, UniquelyIdentifiedComparer(Of Model).INSTANCE)
        If ind > 0 Then
            btnPrevMG.Enabled = True
            toolTip.SetToolTip(btnPrevMG, "Move To: " & mgs(ind - 1).StringID)
            btnPrevMG.Text &= " (" & ind & " of " & mgs.Count & ")"
        Else
            btnPrevMG.Enabled = False
            toolTip.SetToolTip(btnPrevMG, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' cnt carries the running position from call to call, so the order of these calls is the order
    ''' of the tree. Level 0 entries are headers with no form or data tester. Level 1 entries name
    ''' their form as "type;assembly" and get a data tester built from the current microgrid. Every
    ''' call passes True.
    ''' </summary>
    Protected Overrides Sub LoadInputGridItems()
        MyBase.LoadInputGridItems()
        Dim cnt As Integer = 0
        '       SimpleDesignElements
        cnt = wgInput.AddRemoveEntryIf(True, _sdElemEnt, "Simple Design Elements", 0, cnt, "", Nothing)
        '           Busses
        cnt = wgInput.AddRemoveEntryIf(True, _bussesEnt, "Busses", 1, cnt, "MDT.GUI.frmBusses;MDT-GUI",
                                       frmBusses.CreateDataTester(myMicrogrid))
        '           Nodes
        cnt = wgInput.AddRemoveEntryIf(True, _nodesEnt, "Nodes", 1, cnt, "MDT.GUI.frmNodes;MDT-GUI",
                                       frmNodes.CreateDataTester(myMicrogrid))
        '           Switches
        cnt = wgInput.AddRemoveEntryIf(True, _switchesEnt, "Switches", 1, cnt, "MDT.GUI.frmSwitches;MDT-GUI",
                                       frmSwitches.CreateDataTester(myMicrogrid))
        '           Transformers
        cnt = wgInput.AddRemoveEntryIf(True, _transEnt, "Transformers", 1, cnt, "MDT.GUI.frmTransformers;MDT-GUI",
                                       frmTransformers.CreateDataTester(myMicrogrid))
        '           Lines
        cnt = wgInput.AddRemoveEntryIf(True, _linesEnt, "Lines", 1, cnt, "MDT.GUI.frmLines;MDT-GUI",
                                       frmLines.CreateDataTester(myMicrogrid))

        '           Diesel Tanks
        cnt = wgInput.AddRemoveEntryIf(True, _dTanksEnt, "Diesel Tanks", 1, cnt, "MDT.GUI.frmDieselTanks;MDT-GUI",
                                       frmDieselTanks.CreateDataTester(myMicrogrid))
        '           Propane Tanks
        cnt = wgInput.AddRemoveEntryIf(True, _pTanksEnt, "Propane Tanks", 1, cnt, "MDT.GUI.frmPropaneTanks;MDT-GUI",
                                       frmPropaneTanks.CreateDataTester(myMicrogrid))
        '           Thermal Loads
        cnt = wgInput.AddRemoveEntryIf(True, _tLoadsEnt, "Thermal Loads", 1, cnt, "MDT.GUI.frmThermalLoads;MDT-GUI",
                                       frmThermalLoads.CreateDataTester(myMicrogrid))
        '       ComplexDesignElements
        cnt = wgInput.AddRemoveEntryIf(True, _cmpElemEnt, "Complex Design Elements", 0, cnt, "", Nothing)
        '           DesignOptions
        cnt = wgInput.AddRemoveEntryIf(True, _desOptEnt, "Design Options", 1, cnt, "MDT.GUI.frmDesignOptions;MDT-GUI",
                                       frmDesignOptions.CreateDataTester(myMicrogrid))
        '       Diagramming
        cnt = wgInput.AddRemoveEntryIf(True, _diagramCatEnt, "Diagramming", 0, cnt, "", Nothing)
        '           Diagram
        cnt = wgInput.AddRemoveEntryIf(True, _diagramEnt, "Diagram", 1, cnt, "MDT.GUI.frmDrawMicrogrid;MDT-GUI",
                                       frmDrawMicrogrid.CreateDataTester(myMicrogrid))
        '       ObjectiveFunctions
        cnt = wgInput.AddRemoveEntryIf(True, _mgOFEnt, "Optimization Objectives", 0, cnt, "", Nothing)
        '           MicrogridConstraints
        cnt = wgInput.AddRemoveEntryIf(True, _mgConEnt, "Microgrid Metrics", 1, cnt, "MDT.GUI.frmConstraints;MDT-GUI",
                                       frmConstraints.CreateDataTester(myMicrogrid))
    End Sub

#End Region 'Public Overrides

#Region "Event Handlers"

    ''' <summary>
    ''' Rebuilt on every opening so the menu matches the site's current microgrid list.
    ''' </summary>
    Private Sub cmsMoveMG_Opening(sender As Object, e As CancelEventArgs) Handles cmsMoveMG.Opening
        cmsMoveMG.Items.Clear()
        e.Cancel = False

        For Each mg As Microgrid In mySite.Microgrids
            ' Compared by reference, so only the exact current instance is left out.
            If mg Is myMicrogrid Then Continue For 'Don't add the one we're on to the list
            Dim ts As New System.Windows.Forms.ToolStripMenuItem(mg.StringID)
            ' The Tag carries the target microgrid to busItem_Click.
            ts.Tag = mg
            AddHandler ts.Click, AddressOf busItem_Click
            cmsMoveMG.Items.Add(ts)
        Next
    End Sub

    ''' <summary>
    ''' Switches through the Microgrid property, so the full refresh and event happen just as with
    ''' the navigation buttons.
    ''' </summary>
    Private Sub busItem_Click(sender As Object, args As EventArgs)
        Dim item As System.Windows.Forms.ToolStripMenuItem = TryCast(sender, System.Windows.Forms.ToolStripMenuItem)
        If item IsNot Nothing Then
            Dim ent As Microgrid = TryCast(item.Tag, Microgrid)
            If ent IsNot Nothing Then
                Microgrid = ent
            End If
        End If
    End Sub

    Private Sub ResetPropertiesGrid()
        ' Expansion states are stored before clearing so the rebuilt grid can reopen the same
        ' nodes.
        Dim expandedDict As Common.Collections.Dictionary(Of String, Boolean) = ucPropGrid.GetNodeExpansionStates(False, True)
        ucPropGrid.StoredExpansionStates = expandedDict
        'Banish and then re-add selected object so we have the newest version
        Dim selObj = ucPropGrid.SelectedObject
        ' Setting Nothing and then the same object forces the grid to re-read it rather than keep
        ' stale rows.
        ucPropGrid.SelectedObject = Nothing
        ucPropGrid.SelectedObject = selObj
    End Sub

    ''' <summary>
    ''' Unlike the labels, these handlers use mySite.Microgrids with the default IndexOf.
    ''' </summary>
    Private Sub btnPrevMG_Click(sender As Object, e As EventArgs) Handles btnPrevMG.Click
        Dim mgs = mySite.Microgrids
        If mgs.Count = 0 Then Exit Sub
        Dim ind As Integer = mgs.IndexOf(myMicrogrid)
        If ind = 0 Then Exit Sub
        ' If the current microgrid is not found, ind becomes Count, so with 4 microgrids it moves
        ' to mgs(3), the last one.
        If ind < 0 Then ind = mgs.Count
        Dim sl As Microgrid = mgs(ind - 1)
        Me.Microgrid = sl
    End Sub

    ''' <summary>
    ''' At the last index nothing happens.
    ''' </summary>
    Private Sub btnNextMG_Click(sender As Object, e As EventArgs) Handles btnNextMG.Click
        Dim mgs = mySite.Microgrids
        If mgs.Count = 0 Then Exit Sub
        Dim ind As Integer = mgs.IndexOf(myMicrogrid)
        If ind = mgs.Count - 1 Then Exit Sub
        ' If the current microgrid is not found, ind becomes -1, so it moves to the first
        ' microgrid, mgs(0).
        If ind < 0 Then ind = -1
        Dim sl As Microgrid = mgs(ind + 1)
        Me.Microgrid = sl
    End Sub

#End Region 'Event Handlers

End Class
