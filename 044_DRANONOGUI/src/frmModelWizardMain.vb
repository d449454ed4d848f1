' Provides a wizard window for editing one Model that belongs to a SystemOfSystems, with a tree of
' input entries, previous/next navigation through the system's models and a log grid whose context
' menu hides messages. The constructor stores the model and its system, and OnLoad sets the title
' and buttons and subscribes to the shared log registry; OnFormClosed clears the fields and
' unsubscribes. Assigning the Model property retargets every TMOModelForm child, then refreshes
' the title, buttons and entry tree, marks errors and tasks for rechecking and raises
' SelectedModelChanged. Handlers on the model and system rebuild the tree when feature flags or
' shared options change, and close the window when its model is removed.
Imports Common
Imports Common.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Events
Imports Common.Identified
Imports Common.Entities
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports System.ComponentModel

Partial Public Class frmModelWizardMain
    Inherits frmWizardBase


#Region " Events "
    ''' <summary>
    ''' Raised at the end of the Model setter, after children, title, buttons and tree already
    ''' reflect the new model; the args carry the previous and the new model.
    ''' </summary>
    Public Event SelectedModelChanged(sender As Object, arg As ModifiedValueEventArgs(Of Model))
#End Region

#Region " Properties "
    ''' <summary>
    ''' Both fields are WithEvents, so the Handles clauses below follow whatever object is assigned.
    ''' Reassigning myModel moves those handlers to the new model. mySOS is set only in the
    ''' constructor and cleared on close.
    ''' </summary>
    Protected WithEvents myModel As Model
    Protected WithEvents mySOS As SystemOfSystems

    Public Overridable Property Model As Model
        Get
            Return myModel
        End Get
        Set(value As Model)
            ' Captured before the assignment so the event can report both values.
            Dim oldModel As Model = myModel
            myModel = value
            ' Only children that are TMOModelForm get the new model; other MDI children are left
            ' as they were.
            For Each mdiChild As Form In Me.MdiChildren
                Dim f As TMOModelForm = TryCast(mdiChild, TMOModelForm)
                If f IsNot Nothing Then
                    f.Model = value
                End If
            Next
            ManageFormTitle()
            ManageNextModelButton()
            ManagePrevModelButton()
            ' The tree is rebuilt because its optional entries depend on the new model's Use*
            ' flags.
            LoadInputGridItems()

            ' Marks the error and task lists as stale so they are recomputed for the new model.
            NeedsErrorCheck = True
            NeedsTaskCheck = True

            RaiseEvent SelectedModelChanged(Me, New ModifiedValueEventArgs(Of Model)(oldModel, myModel))
        End Set
    End Property

#End Region

#Region " Initialize and Load "

    ''' <summary>
    ''' Defaults loadForSM to True, which makes the "All" model settings entry name the TMO_SM edit
    ''' form.
    ''' </summary>
    Public Sub New(model As Model, utils As TMOForm.Utilities)
        Me.New(model, utils, True)
    End Sub

    ''' <summary>
    ''' The fields are assigned directly rather than through the Model property, so no child
    ''' retargeting, tree load or event happens during construction. The model must not be Nothing,
    ''' because its SystemOfSystems is read immediately.
    ''' </summary>
    Public Sub New(model As Model, utils As TMOForm.Utilities, loadForSM As Boolean)
        MyBase.New(utils)
        Me.InitializeComponent()
        Me.myModel = model
        Me.mySOS = myModel.SystemOfSystems
        _smLoad = loadForSM
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ManageFormTitle()
        ManageNextModelButton()
        ManagePrevModelButton()
        ' The registry is reached through TMODriver rather than through this form, so these
        ' handlers stay attached until OnFormClosed removes them.
        AddHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
        AddHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged
        cdtBottom.AutoHiding = True
    End Sub

    ''' <summary>
    ''' Setting the WithEvents fields to Nothing detaches every Handles-bound model and system
    ''' handler before the base close logic runs.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        Me.myModel = Nothing
        Me.mySOS = Nothing
        RemoveHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
        RemoveHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged
        MyBase.OnFormClosed(e)
    End Sub

#End Region

#Region " Manage Form Title and Buttons "
    ''' <summary>
    ''' With no model, the supplied log (possibly Nothing) is passed to ValidateLog instead of
    ''' collecting to-dos from model notes.
    ''' </summary>
    Protected Overrides Function FindAllToDos(Optional toDoLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If myModel IsNot Nothing Then
            Return myModel.CheckNotesForToDos(toDoLog, True)
        Else
            Return Common.Logging.UtilFuncs.ValidateLog(toDoLog)
        End If
    End Function

    ''' <summary>
    ''' Opens the editor for the newly selected entry against the current model; clearing the
    ''' selection opens nothing.
    ''' </summary>
    Protected Overrides Sub OnChangedInputWizardEntry(wizGrid As WizardGrid, e As ModifiedValueEventArgs(Of WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e)
        If e.NewValue IsNot Nothing Then
            Me.ShowForm(wizGrid, e.NewValue, myModel, Me, utilities)
        End If
    End Sub

    ''' <summary>
    ''' Every parameter is ignored; the title always comes from the model, and the resulting text is
    ''' returned.
    ''' </summary>
    Protected Overrides Function ManageFormTitle(fileName As String, Optional maxWdth As Integer = 150,
                                                Optional includeAppTitle As Boolean = True,
                                                Optional includeVersion As Boolean = True,
                                                Optional allowFullpath As Boolean = True) As String
        Me.ManageFormTitle()
        Return Me.Text
    End Function

    Protected Overloads Sub ManageFormTitle()
        ' Produces "Edit " followed by the model's type and ID string. It needs a model, because a
        ' Nothing model makes the member access fail.
        Me.Text = "Edit " + myModel.GetTypeAndIDString
    End Sub

    ''' <summary>
    ''' Each AddRemoveEntryIf call receives the running row index, and its result becomes the next
    ''' index, so entries appear in the order written. The first argument decides whether the entry
    ''' is present. Rows at level 0 are headers with no form, while level 1 rows name a
    ''' "type;assembly" form plus a data tester built from the model. The whole method does nothing
    ''' when there is no model.
    ''' </summary>
    Protected Overrides Sub LoadInputGridItems()
        If myModel IsNot Nothing Then
            Dim irow As Integer = 0
            Dim hasSuboptions = myModel.UseSuboptionDependencies
            Dim hasTechOptions = myModel.UseTechnologyOptions
            ' Always False here, so the Technologies header depends only on hasTechOptions.
            Dim hasCompOptions As Boolean = False
            Dim hasTechAreas = myModel.UseTechnologyAreas
            ' Shared options belong to the system, not the model, so they show whenever the system
            ' has at least one, whatever the model's flags.
            Dim hasSharedOptions = mySOS.TechnologyOptions.Count > 0

            irow = wgInput.AddRemoveEntryIf(True, _modSetEnt, "Model Settings", 0, irow, "", Nothing)
            ' _smLoad picks between the two form type strings for model settings; every other
            ' entry uses a fixed DRANONO.GUI form.
            irow = wgInput.AddRemoveEntryIf(True, _modAllEnt, "All", 1, irow, If(_smLoad,
                                                                            "TMO_SM.GUI.frmEditModel;TMO-SM-GUI",
                                                                            "DRANONO.GUI.frmEditModel;DRANONO.GUI"),
                                                                            GUI.frmEditModel.CreateModelDataTester(myModel))

            irow = wgInput.AddRemoveEntryIf(True, _conEnt, "Constraints", 0, irow, "", Nothing)
            irow = wgInput.AddRemoveEntryIf(True, _conAllEnt, "All", 1, irow, "DRANONO.GUI.frmEditModelConstraints;DRANONO.GUI",
                                            GUI.frmEditModelConstraints.CreateModelDataTester(myModel))

            irow = wgInput.AddRemoveEntryIf(hasTechOptions Or hasCompOptions, _tecEnt, "Technologies", 0, irow, "", Nothing)
            irow = wgInput.AddRemoveEntryIf(hasTechOptions, _tecOptEnt, "Options", 1, irow, "DRANONO.GUI.frmEditModelTechnologyOptions;DRANONO.GUI",
                                            GUI.frmEditModelTechnologyOptions.CreateModelDataTester(myModel))
            ' Compound Options is gated by the same flag as Options, so the two always appear or
            ' disappear together.
            irow = wgInput.AddRemoveEntryIf(hasTechOptions, _compOptEnt, "Compound Options", 1, irow, "DRANONO.GUI.frmEditModelCompoundOptions;DRANONO.GUI",
                                            GUI.frmEditModelCompoundOptions.CreateModelDataTester(myModel))

            irow = wgInput.AddRemoveEntryIf(hasSharedOptions, _sharedTecOptEnt, "Shared Options", 1, irow, "DRANONO.GUI.frmEditSharedTechnologyOptions;DRANONO.GUI",
                                            GUI.frmEditSharedTechnologyOptions.CreateModelDataTester(myModel))

            irow = wgInput.AddRemoveEntryIf(hasTechAreas, _tecAreaEnt, "Areas", 1, irow, "DRANONO.GUI.frmEditModelTechnologyAreas;DRANONO.GUI",
                                            GUI.frmEditModelTechnologyAreas.CreateModelDataTester(myModel))

            irow = wgInput.AddRemoveEntryIf(hasSuboptions, _sodEnt, "Suboption Dependencies", 0, irow, "", Nothing)
            irow = wgInput.AddRemoveEntryIf(hasSuboptions, _sodAllEnt, "All", 1, irow, "DRANONO.GUI.frmEditModelSuboptionDependencies;DRANONO.GUI",
                                            GUI.frmEditModelSuboptionDependencies.CreateModelDataTester(myModel))

        End If
    End Sub

    ''' <summary>
    ''' Example: 5 models with this one at index 1 gives "Next Model (3 of 5)" and a tooltip naming
    ''' models(2). At index 4 the button is disabled. When the model is not found, the index is -1,
    ''' so the button stays enabled as "(1 of 5)" pointing at models(0), which matches the click
    ''' handler.
    ''' </summary>
    Protected Sub ManageNextModelButton()
        Dim models = mySOS.Models
        btnNextModel.Text = "Next Model"
        If models.Count = 0 Then
            btnNextModel.Enabled = False
            toolTip.SetToolTip(btnNextModel, Nothing)
        Else
            ' Matches by unique identity through the comparer, while the click handlers use the
            ' list's default IndexOf.
            Dim index As Integer = models.IndexOf(myModel, UniquelyIdentifiedComparer(Of Model).INSTANCE)
            If index < models.Count - 1 Then
                btnNextModel.Enabled = True
                toolTip.SetToolTip(btnNextModel, "Move To: " & models(index + 1).StringID)
                btnNextModel.Text &= " (" & (index + 2) & " of " & models.Count & ")"
            Else
                btnNextModel.Enabled = False
                toolTip.SetToolTip(btnNextModel, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The number shown is the target's 1-based position, which equals the current index. Example:
    ''' index 3 of 5 gives "Previous Model (3 of 5)" pointing at models(2). An index of 0 or -1
    ''' disables the button.
    ''' </summary>
    Protected Sub ManagePrevModelButton()
        Dim models = mySOS.Models
        btnPrevModel.Text = "Previous Model"
        If models.Count = 0 Then
            btnPrevModel.Enabled = False
            toolTip.SetToolTip(btnPrevModel, Nothing)
        Else
            Dim index As Integer = models.IndexOf(myModel, UniquelyIdentifiedComparer(Of Model).INSTANCE)
            If index > 0 Then
                btnPrevModel.Enabled = True
                toolTip.SetToolTip(btnPrevModel, "Move To: " & models(index - 1).StringID)
                btnPrevModel.Text &= " (" & index & " of " & models.Count & ")"
            Else
                btnPrevModel.Enabled = False
                toolTip.SetToolTip(btnPrevModel, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' _sharedTecOptEnt is Nothing only while the shared entry is absent, so only the first shared
    ''' option added triggers a rebuild.
    ''' </summary>
    Private Sub mySOS_AddedTechnologyOption(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.AddedTechnologyOption
        If Me._sharedTecOptEnt Is Nothing Then
            LoadInputGridItems()
        End If
    End Sub

    ''' <summary>
    ''' The rebuild happens only when the last shared option is removed, so the entry disappears;
    ''' other removals leave the tree alone.
    ''' </summary>
    Private Sub mySOS_RemovedTechnologyOption(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.RemovedTechnologyOption
        If Me._sharedTecOptEnt IsNot Nothing AndAlso mySOS.TechnologyOptions.Count = 0 Then
            LoadInputGridItems()
        End If
    End Sub

    ''' <summary>
    ''' Compares by reference; removing any other model leaves the window open.
    ''' </summary>
    Private Sub mySOS_RemovedModel(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
        If args.Item Is myModel Then
            Me.Close()
        End If
    End Sub

    Private Sub myModel_ChangedUseSuboptionDependencies(sender As Model, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myModel.ChangedUseSuboptionDependencies
        LoadInputGridItems()
    End Sub
    ''' <summary>
    ''' Either feature toggle can add or remove tree entries, so the tree is rebuilt for both.
    ''' </summary>
    Private Sub myModel_ChangedFeatureUse(sender As Model, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myModel.ChangedUseTechnologyOptions,
                                                                                                                        myModel.ChangedUseTechnologyAreas
        LoadInputGridItems()
    End Sub

#End Region

#Region " Move Between Problems "

    ''' <summary>
    ''' A model not found in the list is treated as one past the end. Example: with 4 models, -1
    ''' becomes 4, so the button moves to models(3), the last model.
    ''' </summary>
    Private Sub btnPrevModel_Click(sender As Object, e As System.EventArgs) Handles btnPrevModel.Click
        Dim models = mySOS.Models
        If models.Count = 0 Then
            Return
        Else
            Dim myIndex As Integer = models.IndexOf(myModel)
            If myIndex = 0 Then
                Return 'it's already the first model
            ElseIf myIndex < 0 Then
                myIndex = models.Count
            End If
            Dim newModel = models(myIndex - 1)
            Me.Model = newModel
        End If
    End Sub

    ''' <summary>
    ''' A model not found in the list becomes -1, so the button moves to models(0). Moving goes
    ''' through the Model property for the full refresh.
    ''' </summary>
    Private Sub btnNextModel_Click(sender As Object, e As System.EventArgs) Handles btnNextModel.Click
        Dim models = mySOS.Models
        If models.Count = 0 Then
            Return
        Else
            Dim myIndex As Integer = models.IndexOf(myModel)
            If myIndex = models.Count - 1 Then
                Return 'it's already the last model
            ElseIf myIndex < 0 Then
                myIndex = -1
            End If
            Dim newModel = models(myIndex + 1)
            Me.Model = newModel
        End If
    End Sub

#End Region

#Region " LogGrid ContextMenu "

    ''' <summary>
    ''' Any taboo added or removed anywhere in the registry may change which messages show, so the
    ''' errors are marked for rechecking.
    ''' </summary>
    Private Sub registry_TabooChanged(who As LogEntryRegistry(Of Integer, String), args As TabooEventArgs(Of String))
        NeedsErrorCheck = True
    End Sub

    Private Sub cmsItemShowTags_Click(sender As Object, e As EventArgs) Handles cmsItemShowTags.Click
        legMain.ShowTagColumn = Not legMain.ShowTagColumn
    End Sub

    Private Sub cmsItemHideMsg_Click(sender As Object, e As EventArgs) Handles cmsItemHideMsg.Click
        Dim selectedEntries = legMain.GetSelectedEntries
        For Each selectedEntry In selectedEntries
            ' Only entries that have a tag and a category whose integer value is 0 through 8
            ' become tag taboos; others are skipped silently.
            If selectedEntry.Tag IsNot Nothing AndAlso CInt(selectedEntry.Category) >= 0 AndAlso CInt(selectedEntry.Category) < 9 Then
                TMODriver.LogEntryRegistry.AddTabooTag(selectedEntry.Tag.ToString)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The common entity was stored in the item's Tag by cmsLogGrid_Opening. The ignorable entries
    ''' are recomputed from the current selection, and each tag is tabooed for that entity only.
    ''' </summary>
    Private Sub cmsItemHideMsgEntity_Click(sender As Object, e As EventArgs) Handles cmsItemHideMsgEntity.Click
        Dim menuItem As ToolStripItem = TryCast(sender, ToolStripItem)
        If menuItem IsNot Nothing Then
            Dim entity = menuItem.Tag
            If entity IsNot Nothing Then
                Dim ignoredErrors = GetIgnorableEntries()
                For Each ignoredError In ignoredErrors
                    Dim ignoredErrorTag = ignoredError.Tag
                    If ignoredErrorTag IsNot Nothing Then
                        TMODriver.LogEntryRegistry.AddTabooReference(entity, ignoredErrorTag.ToString)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for the per-type items created in cmsLogGrid_Opening, each carrying its Type
    ''' in Tag.
    ''' </summary>
    Private Sub typeItem_Click(sender As Object, e As EventArgs)
        Dim menuItem As ToolStripItem = TryCast(sender, ToolStripItem)
        If menuItem IsNot Nothing Then
            Dim type = TryCast(menuItem.Tag, Type)
            If type IsNot Nothing Then
                Dim ignorables = GetIgnorableEntries()
                For Each ignorable In ignorables
                    Dim tag = ignorable.Tag
                    If tag IsNot Nothing Then
                        TMODriver.LogEntryRegistry.AddTabooType(type, tag.ToString)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu is rebuilt on every opening. Handlers are first removed from the previous items so
    ''' discarded per-type items do not keep references to this form. The fixed items are re-added
    ''' in order. The entity item appears only when the ignorable entries share one entity, and one
    ''' item is added per common type.
    ''' </summary>
    Private Sub cmsLogGrid_Opening(sender As Object, args As CancelEventArgs) Handles cmsLogGrid.Opening
        For Each menuItem As ToolStripItem In cmsLogGrid.Items
            RemoveHandler menuItem.Click, AddressOf typeItem_Click
        Next
        cmsLogGrid.Items.Clear()
        cmsItemShowTags.Text = If(legMain.ShowTagColumn, "Hide Tags", "Show Tags")
        Dim selectedEntries = legMain.GetSelectedEntries
        Dim ignorables = TMODriver.LogEntryRegistry.GetIgnorableEntries(selectedEntries, LogCategories.Information)
        Dim hideMessage = Common.Util.UtilFuncs.PluralizeIf("Hide Message", selectedEntries.Count, False, True)
        cmsItemHideMsg.Text = hideMessage & " For All"
        cmsItemHideMsg.Enabled = ignorables.Count > 0
        cmsLogGrid.Items.Add(cmsItemHideMsg)
        cmsItemHideMsgEntity.Enabled = True
        cmsItemHideMsgEntity.Visible = True
        cmsItemHideMsgEntity.Tag = Nothing
        Dim entity = TMODriver.LogEntryRegistry.GetCommonEntity(ignorables)
        If entity IsNot Nothing Then
            Dim entityName As String = entity.ToString()
            Dim entityEnt As Entity = TryCast(entity, Entity)
            If entityEnt IsNot Nothing Then
                ' Entity objects get a formatted type-and-name label in which the second value is
                ' wrapped in double quotes; other objects use ToString.
                entityName = Common.Entities.UtilFuncs.TypeNameUpper(entityEnt, "{0} ""{1}""")
            End If
            cmsItemHideMsgEntity.Text = hideMessage & " For " & entityName & " Only"
            cmsItemHideMsgEntity.Tag = entity
            cmsLogGrid.Items.Add(cmsItemHideMsgEntity)
        Else
            cmsItemHideMsgEntity.Enabled = False
            cmsItemHideMsgEntity.Visible = False
        End If
        Dim types = TMODriver.LogEntryRegistry.GetCommonTypes(ignorables)
        For Each type As Type In types
            Dim typeItem As New ToolStripMenuItem(hideMessage & " For All Entities of Type " & type.Name)
            typeItem.Tag = type
            AddHandler typeItem.Click, AddressOf Me.typeItem_Click
            cmsLogGrid.Items.Add(typeItem)
        Next
        cmsLogGrid.Items.Add(tssMsgTags)
        cmsLogGrid.Items.Add(cmsItemShowTags)
        cmsLogGrid.Items.Add("-")
        cmsLogGrid.Items.Add(cmsItemShowEntryDetails)
        ' Details can show only one prototype, so the item needs exactly one selected entry.
        cmsItemShowEntryDetails.Enabled = selectedEntries.Count = 1
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Private Sub cmsItemShowEntryDetails_Click(sender As Object, e As EventArgs) Handles cmsItemShowEntryDetails.Click
        ' The selected entry's tag is used to look up its prototype and issuer type, which are
        ' shown in a modal dialog disposed by Using; an entry without a tag opens nothing.
        Dim registry As Common.Logging.StringLogEntryRegistry(Of Integer) = TMODriver.LogEntryRegistry
        Dim logetnry = legMain.GetSelectedEntries.FirstOrDefault
        If logetnry IsNot Nothing AndAlso logetnry.Tag IsNot Nothing Then
            Dim tag As String = logetnry.Tag.ToString
            Dim prototype As LogEntryPrototype = registry.Prototype(tag)
            Dim prototypeType As Type = registry.FindIssuerType(tag)
            Dim viewer As New ucLogEntryPrototypeViewer(prototype, prototypeType, True)

            Using f As New Common.GUI.Util.BasicDialog(Of Common.Logging.GUI.ucLogEntryPrototypeViewer)("Log Entry Prototype",
                                                                             viewer, True, True)
                f.ShowDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Uses the same registry filter and Information category as cmsLogGrid_Opening, so the click
    ''' handlers act on the entries the menu was built from.
    ''' </summary>
    Private Function GetIgnorableEntries() As IReadOnlyList(Of LogEntry)
        Return TMODriver.LogEntryRegistry.GetIgnorableEntries(legMain.GetSelectedEntries, LogCategories.Information)
    End Function

#End Region

#Region " SubForms "

    ''' <summary>
    ''' Set once in the constructor and read only by LoadInputGridItems.
    ''' </summary>
    Private ReadOnly _smLoad As Boolean
    ''' <summary>
    ''' Tree entry fields used by LoadInputGridItems. The shared option handlers test
    ''' _sharedTecOptEnt against Nothing to tell whether that entry is currently in the tree.
    ''' </summary>
    Private _modSetEnt, _modAllEnt As WizardTreeEntry
    Private _compEnt, _compAllEnt As WizardTreeEntry
    Private _funcEnt, _funcEqEnt, _funcVCEnt, _funcRMEnt, _funcPMEnt As WizardTreeEntry
    Private _conEnt, _conAllEnt As WizardTreeEntry
    Private _recEnt, _recAllEnt, _tecEnt, _tecOptEnt, _compOptEnt, _sharedTecOptEnt,
              _tecAreaEnt, _tecVarEnt, _eqModEnt As WizardTreeEntry
    Private _sodEnt, _sodAllEnt As WizardTreeEntry


#End Region

End Class
