Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports Common.Logging
Imports Common.Wizard.GUI

''' <summary>Main page of the Edit System of Systems wizard.</summary>
Partial Public Class frmSOSWizardMain
    Inherits frmWizardBase

#Region "Internal Class Fields"

    ''' <summary>The System of Systems Editor</summary>
    Protected WithEvents mySOS As SystemOfSystems

    ''' <summary>Basic system of systems wizard entry page.</summary>
    Private _sosSetEnt As WizardTreeEntry

    ''' <summary>Basic system of systems wizard entry page.</summary>
    Private _sosAllEnt As WizardTreeEntry

    ''' <summary>Model editor wizard entry page.</summary>
    Private _modEnt As WizardTreeEntry

    ''' <summary>Model editor wizard entry page.</summary>
    Private _modAllEnt As WizardTreeEntry

    ''' <summary>Model bulk editor wizard entry page.</summary>
    Private _modBulkEnt As WizardTreeEntry

    ''' <summary>Model constraints wizard entry page.</summary>
    Private _modTechOptEnt As WizardTreeEntry

    ''' <summary>Model constraints wizard entry page.</summary>
    Private _modConEnt As WizardTreeEntry

    ''' <summary>Model constraints wizard entry page.</summary>
    Private _modSODEnt As WizardTreeEntry

    ''' <summary>Echelon editor wizard entry page.</summary>
    Private _echEnt As WizardTreeEntry

    ''' <summary>Echelon editor wizard entry page.</summary>
    Private _echAllEnt As WizardTreeEntry

    ''' <summary>Echelon model assignment wizard entry page.</summary>
    Private _echModAssnEnt As WizardTreeEntry

    ''' <summary>Function editor wizard entry page.</summary>
    Private _funcEnt As WizardTreeEntry

    ''' <summary>Function editor wizard entry page.</summary>
    Private _funcEqEnt As WizardTreeEntry

    ''' <summary>Function editor wizard entry page.</summary>
    Private _funcVCEnt As WizardTreeEntry

    ''' <summary>Function editor wizard entry page.</summary>
    Private _funcRMEnt As WizardTreeEntry

    ''' <summary>Function editor wizard entry page.</summary>
    Private _funcPMEnt As WizardTreeEntry

    ''' <summary>Constraints wizard entry page.</summary>
    Private _conEnt As WizardTreeEntry

    ''' <summary>Constraints wizard entry page.</summary>
    Private _conAllEnt As WizardTreeEntry

    ''' <summary>Constraint contribution wizard entry page.</summary>
    Private _conContribEnt As WizardTreeEntry

    ''' <summary>Resource Editor wizard entry page.</summary>
    Private _recEnt As WizardTreeEntry

    ''' <summary>Resource Editor wizard entry page.</summary>
    Private _recAllEnt As WizardTreeEntry

    ''' <summary>Technology wizard entry page.</summary>
    Private _tecEnt As WizardTreeEntry

    ''' <summary>Technology wizard entry page.</summary>
    Private _tecOptEnt As WizardTreeEntry

    ''' <summary>Technology wizard entry page.</summary>
    Private _tecAreaEnt As WizardTreeEntry

    ''' <summary>Technology wizard entry page.</summary>
    Private _tecVarEnt As WizardTreeEntry

    ''' <summary>Technology wizard entry page.</summary>
    Private _tecModAssnEnt As WizardTreeEntry

    ''' <summary>Equipment editing wizard entry page.</summary>
    Private _eqModEnt As WizardTreeEntry

    ''' <summary>Suboption Dependencies wizard entry page.</summary>
    Private _sodEnt As WizardTreeEntry

    ''' <summary>Suboption Dependencies wizard entry page.</summary>
    Private _sodAllEnt As WizardTreeEntry

    ''' <summary>Defines a custom cell style that is used to mark bulk edit pages</summary>
    Private ReadOnly _bulkStyle As CellStyle

#End Region

#Region "Constructor"

    ''' <summary>Creates a new system of systems wizard form for the given system of systems.</summary>
    ''' <param name="sos">The system of systems to edit.</param>
    ''' <param name="utils">A collection of TMOForm.Utilities to manage the form</param>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal utils As TMOForm.Utilities)
        MyBase.New(utils)

        'Call InitializeComponent
        InitializeComponent()

        'Set system of systems
        mySOS = sos

        ' Define a custom cell style for bulk edit pages

        _bulkStyle = wgInput.Styles.Add("Bulk", wgInput.GetRowStyle(1))
        ' The bulk style starts as a copy of a normal row style and changes only the font and
        ' colour. Bulk rows therefore keep the same size and alignment as other rows.
        _bulkStyle.Font = New Font(_bulkStyle.Font, FontStyle.Italic)
        _bulkStyle.ForeColor = Color.DarkBlue

    End Sub

#End Region

#Region "'Events"

    ''' <summary>Runs on form load</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' mySOS must be set before load because ManageFormTitle dereferences it without a null
        ' check.
        MyBase.OnLoad(e)

        'Add Taboo to title
        ManageFormTitle()

        ' adjust taboos to synchronize to has/hasn't been resolved with ignore
        AddHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
        AddHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged

    End Sub

    ''' <summary>Runs on form closed</summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        'Removes Reference to SOS
        mySOS = Nothing 'Removes Possible Memory Leak

        RemoveHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
        RemoveHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged

        'Base Method Call
        MyBase.OnFormClosed(e)
    End Sub

#End Region

#Region "Log Grid Functions"

    ''' <summary>Finds All ToDos</summary>
    Protected Overrides Function FindAllToDos(Optional ByVal toDoLog As Log = Nothing) As Log

        'Checks Notes for all objects
        If mySOS IsNot Nothing Then Return mySOS.CheckNotesForToDos(toDoLog, True)

        ' With no system of systems there are no notes to scan, so only the passed log is
        ' validated.
        Return ValidateLog(toDoLog)

    End Function

    ''' <summary> Changes the title to specific SOS </summary>
    ''' <param name="fileName">The complete path and filename of the Wizard File.  May also be a non-file string
    ''' to display to the user instead.</param>
    ''' <param name="maxWdth">(Optional) The maximum width of the windows title in characters.  If null then
    ''' the preferences for the wizard will be used.  If no preferences are found the entire string will be
    ''' used regardless of the length.</param>
    ''' <param name="includeAppTitle">(Optional) If set to true, includes the Application Title</param>
    ''' <param name="includeVersion">(Optional) If set to true, includes the version of the dataset (if
    ''' possible)</param>
    ''' <param name="allowFullpath">(Optional) Defaults to true, if false uses the filename without full path
    ''' if possible</param>
    Protected Overloads Overrides Function ManageFormTitle(ByVal fileName As String, _
                                       Optional ByVal maxWdth As Integer = 150, _
                                       Optional ByVal includeAppTitle As Boolean = True, _
                                       Optional ByVal includeVersion As Boolean = True, _
                                       Optional ByVal allowFullpath As Boolean = True) As String
        ' This overload ignores every argument and always builds the title from the system of
        ' systems type and ID.
        ManageFormTitle()
        Return Me.Text
    End Function

    ''' <summary> Manages the form's title </summary>
    Protected Overloads Sub ManageFormTitle()

        'Changes title to reflect file and application
        Me.Text = "Edit " & mySOS.GetTypeAndIDString() 'Sets the Text

    End Sub

#End Region

#Region "Log and Wizard Grid Functions"

    ''' <summary>Handles the user clicking on one of the wizard pages</summary>
    ''' <param name="wizGrid">The wizard grid that raised the event.</param>
    Protected Overrides Sub OnChangedInputWizardEntry(ByVal wizGrid As WizardGrid, ByVal e As Common.Events.ModifiedValueEventArgs(Of WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e)
        ' A null selection runs only the base handling and opens no page.
        If e.NewValue IsNot Nothing Then ShowForm(wizGrid, e.NewValue, mySOS, Me, Me.Utilities)
    End Sub

    ''' <summary>Loads data in the input grid if there's an SOS</summary>
    Protected Overrides Sub LoadInputGridItems()

        ' Make sure there is an SOS

        If mySOS Is Nothing Then Return

        ' Initize local variables

        Dim idx As Integer = 0
        ' The feature flags are read once for each rebuild. A change to a flag only shows in the
        ' tree after this method runs again.
        Dim useSODs As Boolean = mySOS.UseSuboptionDependencies
        Dim useTO As Boolean = mySOS.UseTechnologyOptions
        Dim useTVs As Boolean = False
        Dim useTA As Boolean = mySOS.UseTechnologyAreas

        ' Build input portion of wizard grid tree

        idx = wgInput.AddRemoveEntryIf(True, _sosSetEnt, "System of System Settings", 0, idx) ' 0
        ' Entries must be added in tree order. The level argument places an entry under the
        ' nearest preceding entry of the level above, and idx carries the insert position from one
        ' call to the next.
        idx = wgInput.AddRemoveEntryIf(True, _sosAllEnt, "All", 1, idx, "DRANONO.GUI.frmEditSOS;DRANONO.GUI", frmEditSOS.CreateSOSDataTester(mySOS)) ' 0,0

        idx = wgInput.AddRemoveEntryIf(True, _modEnt, "Models", 0, idx) ' 1
        idx = wgInput.AddRemoveEntryIf(True, _modAllEnt, "All", 1, idx, "DRANONO.GUI.frmEditSOSModels;DRANONO.GUI", frmEditSOSModels.CreateSOSDataTester(mySOS)) ' 1,0
        idx = wgInput.AddRemoveEntryIf(True, _modBulkEnt, "Bulk Editing", 1, idx) ' 1,1

        ' This entry doesn't have it's own GridEditor

        Dim bulkRowNum As Integer = wgInput.Rows.Fixed + idx - 1
        ' The row index relies on idx pointing just past the Bulk Editing entry. For example, with
        ' Rows.Fixed at 0 (as set in the designer) and five entries added so far, idx is 5, so row
        ' 4 gets the bulk style. Moving this line after the next call would style the wrong row.
        wgInput.Rows(bulkRowNum).Style = _bulkStyle
        idx = wgInput.AddRemoveEntryIf(True, _modTechOptEnt, "Technology Options", 2, idx, "DRANONO.GUI.frmEditSOSModelTechnologyOptions;DRANONO.GUI", frmEditSOSModelTechnologyOptions.CreateSOSDataTester(mySOS)) ' 1,1,0
        idx = wgInput.AddRemoveEntryIf(True, _modConEnt, "Constraints", 2, idx, "DRANONO.GUI.frmEditSOSModelConstraints;DRANONO.GUI", frmEditSOSModelConstraints.CreateSOSDataTester(mySOS)) ' 1,1,1
        idx = wgInput.AddRemoveEntryIf(True, _modSODEnt, "Suboption Dependencies", 2, idx, "DRANONO.GUI.frmEditSOSModelSuboptionDependencies;DRANONO.GUI", frmEditSOSModelSuboptionDependencies.CreateSOSDataTester(mySOS)) ' 1,1,2

        idx = wgInput.AddRemoveEntryIf(True, _echEnt, "Echelons", 0, idx) ' 2
        idx = wgInput.AddRemoveEntryIf(True, _echAllEnt, "All", 1, idx, "DRANONO.GUI.frmEditSOSEchelons;DRANONO.GUI", frmEditSOSEchelons.CreateSOSDataTester(mySOS)) ' 2,0
        idx = wgInput.AddRemoveEntryIf(True, _echModAssnEnt, "Model Assignments", 1, idx, "DRANONO.GUI.frmEditSOSEchelonsAssignModels;DRANONO.GUI", frmEditSOSEchelonsAssignModels.CreateSOSDataTester(mySOS)) ' 2,1

        idx = wgInput.AddRemoveEntryIf(True, _conEnt, "Constraints", 0, idx) ' 3
        idx = wgInput.AddRemoveEntryIf(True, _conAllEnt, "All", 1, idx, "DRANONO.GUI.frmEditSOSConstraints;DRANONO.GUI", frmEditSOSConstraints.CreateSOSDataTester(mySOS)) ' 3,0
        idx = wgInput.AddRemoveEntryIf(True, _conContribEnt, "Contributors", 1, idx, "DRANONO.GUI.frmEditSOSConstraintContributions;DRANONO.GUI", frmEditSOSConstraintContributions.CreateSOSDataTester(mySOS)) ' 3,1

        ' The Technologies heading uses the union of its children's conditions (useTO, useTVs Or
        ' useTO, useTA), so it appears only when at least one child page can appear. If a child's
        ' condition changes, this condition must change with it.
        idx = wgInput.AddRemoveEntryIf(useTO Or useTVs Or useTA, _tecEnt, "Technologies", 0, idx) ' 4

        idx = wgInput.AddRemoveEntryIf(useTO, _tecOptEnt, "Options", 1, idx, "DRANONO.GUI.frmEditSOSTechnologyOptions;DRANONO.GUI", frmEditSOSTechnologyOptions.CreateSOSDataTester(mySOS)) ' 4,0
        idx = wgInput.AddRemoveEntryIf(useTVs Or useTO, _tecModAssnEnt, "Model Assignments", 1, idx, "DRANONO.GUI.frmEditSOSTechnologyOptionAssignments;DRANONO.GUI", frmEditSOSTechnologyOptionAssignments.CreateSOSDataTester(mySOS)) ' 4,1
        idx = wgInput.AddRemoveEntryIf(useTA, _tecAreaEnt, "Areas", 1, idx, "DRANONO.GUI.frmEditSOSTechnologyAreas;DRANONO.GUI", frmEditSOSTechnologyAreas.CreateSOSDataTester(mySOS)) ' 4,2

        ' Displays the Suboption Dependency Page
        idx = wgInput.AddRemoveEntryIf(useSODs, _sodEnt, "Suboption Dependencies", 0, idx) ' 5
        idx = wgInput.AddRemoveEntryIf(useSODs, _sodAllEnt, "All", 1, idx, "DRANONO.GUI.frmEditSOSSuboptionDependencies;DRANONO.GUI", frmEditSOSSuboptionDependencies.CreateSOSDataTester(mySOS)) ' 5,0

    End Sub

    ''' <summary>Handles the user clicking the Use Suboptions checkbox so the SOD Section is added/deleted</summary>
    Private Sub mySOS_ChangedUseSuboptionDependencies(sender As SystemOfSystems, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) Handles mySOS.ChangedUseSuboptionDependencies
        ' Rebuilding the whole tree adds or removes the Suboption Dependencies section to match
        ' the new flag value.
        LoadInputGridItems()
    End Sub

    ''' <summary>Handles when the user changes feature usage and refreshes the input grid.</summary>
    Private Sub mySOS_ChangedFeatureUse(sender As SystemOfSystems, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) Handles mySOS.ChangedUseTechnologyOptions, mySOS.ChangedUseTechnologyAreas
        ' Both technology flags feed the Technologies section conditions, so either change needs a
        ' full rebuild.
        LoadInputGridItems()
    End Sub

    ''' <summary>
    ''' Adding or removing a taboo can change which log entries count as ignored, so the form only
    ''' flags that errors must be checked again.
    ''' </summary>
    Private Sub registry_TabooChanged(who As LogEntryRegistry(Of Integer, String), args As TabooEventArgs(Of String))
        Me.NeedsErrorCheck = True
    End Sub

#End Region


#Region " 'Context Menu "

    ''' <summary>Adds all the severities, entities, or objects 'of this type to the Log Entry Registry</summary>
    Private Sub typeItem_Click(sender As Object, e As EventArgs)
        '- When the user wants to hide a whole class of things, hide them all at once

        Dim item As ToolStripItem = TryCast(sender, ToolStripItem)
        ' Only menu items whose Tag holds a Type can hide a whole class of messages. Any other
        ' sender does nothing.
        If item Is Nothing Then Return
        Dim type As Type = TryCast(item.Tag, Type)
        If type Is Nothing Then Return

        ' Each selected ignorable entry adds its own tag under the same type, so selecting several
        ' entries hides several values at once.
        For Each lenty In GetIgnorableEntries()
            Dim tag = lenty.Tag
            ' An entry without a tag has no value to hide under this type.
            If tag Is Nothing Then Continue For ' In case there are no Tags

            ' Add the taboo of the same type as the entry
            TMODriver.LogEntryRegistry.AddTabooType(type, tag.ToString())
        Next

    End Sub

    ''' <summary>Selected Log Entries</summary>
    Private Function GetIgnorableEntries() As Common.Collections.IReadOnlyList(Of LogEntry)
        ' The registry decides which of the selected log grid entries can be ignored. Callers get
        ' only that subset, which may be empty.
        Return TMODriver.LogEntryRegistry.GetIgnorableEntries(legMain.GetSelectedEntries())
    End Function

#End Region

End Class
