' Provides an MDI wizard form for editing one Echelon. It keeps the echelon, its parent structure
' node and its system of systems, and fills the input grid with entries that open editor forms for
' that echelon. It also passes the current echelon to every child form that is a TMOEchelonForm.
' The Previous and Next buttons move between sibling echelons by assigning the Echelon property,
' whose setter refreshes the child forms, the title, both buttons and the grid, and then raises
' SelectedEchelonChanged. The log grid's context menu is rebuilt each time it opens, so it can
' offer to hide selected warnings by tag, common entity or common type through the shared log
' entry registry. Registry handlers are attached in OnLoad and detached in OnFormClosed.
Imports Common.Logging
Imports Common.Events
Imports Common.Databinding

''' <summary>
''' Form that contains all the interface components for editing an Echelon
''' </summary>
''' <remarks></remarks>
Public Class frmEchelonWizardMain
    Inherits frmWizardBase

#Region "Properties"
    ''' <summary>
    ''' Raised at the end of the Echelon setter with the previous and new echelon, after the child
    ''' forms, title, buttons and grid have been updated.
    ''' </summary>
    Public Event SelectedEchelonChanged(ByVal sender As Object, ByVal arg As ModifiedValueEventArgs(Of Echelon))

    ''' <summary>
    ''' These are assigned in the constructor and set to Nothing on close. Because they are
    ''' WithEvents, clearing them also detaches their Handles handlers.
    ''' </summary>
    Protected WithEvents myEchelon As Echelon
    Protected WithEvents mySOS As SystemOfSystems
    Protected WithEvents myParentNode As StructureNode

    Public Overridable Property Echelon() As Echelon
        Get
            Return myEchelon
        End Get
        Set(ByVal value As Echelon)
            ' Kept only so SelectedEchelonChanged can report the previous value.
            Dim old As Echelon = myEchelon

            myEchelon = value

            'pass the echelon to all subforms
            Dim allEchelonForms() As Form = MyBase.MdiChildren
            ' MDI children that are not TMOEchelonForm are skipped and keep whatever they were
            ' showing.
            For Each thisForm As Form In allEchelonForms
                Dim thisEchForm As TMOEchelonForm = TryCast(thisForm, TMOEchelonForm)
                If thisEchForm IsNot Nothing Then
                    thisEchForm.Echelon = value
                End If
            Next

            ' ManageFormTitle and the two button managers dereference myEchelon and its
            ' ParentNode, so assigning Nothing to this property throws here.
            ManageFormTitle()

            ManageNextEchelonButton()
            ManagePrevEchelonButton()

            ' Rebuilds the grid entries so each data tester is created for the newly selected
            ' echelon.
            LoadInputGridItems()

            NeedsErrorCheck = True
            RaiseEvent SelectedEchelonChanged(Me, New ModifiedValueEventArgs(Of Echelon)(old, myEchelon))
        End Set
    End Property

#End Region    'Properties

#Region "Event Handlers"
    ''' <summary>
    ''' The constructor sets myEchelon directly rather than through the property, so the title and
    ''' navigation buttons are first set up here.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'set control variables
        ManageFormTitle()

        ManageNextEchelonButton()
        ManagePrevEchelonButton()
        ' The same handler serves both events, because any change to the hidden-message set only
        ' has to flag a new error check. These subscriptions must be matched by the removals in
        ' OnFormClosed.
        AddHandler TMODriver.LogEntryRegistry.AddedTaboo, New LogEntryRegistry(Of Integer, String).AddedTabooEventHandler(AddressOf registry_TabooChanged)
        AddHandler TMODriver.LogEntryRegistry.RemovedTaboo, New LogEntryRegistry(Of Integer, String).RemovedTabooEventHandler(AddressOf registry_TabooChanged)

        cdtBottom.AutoHiding = True
    End Sub

    ''' <summary>
    ''' Clears the echelon references and detaches the registry handlers before the base close logic
    ''' runs. Clearing the WithEvents fields also stops RemovedSubechelon notifications from the old
    ''' parent node.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        myEchelon = Nothing
        mySOS = Nothing
        myParentNode = Nothing

        ' A freshly built delegate still removes the one added in OnLoad, because delegates
        ' compare equal when they share a target and a method.
        RemoveHandler TMODriver.LogEntryRegistry.AddedTaboo, New LogEntryRegistry(Of Integer, String).AddedTabooEventHandler(AddressOf registry_TabooChanged)
        RemoveHandler TMODriver.LogEntryRegistry.RemovedTaboo, New LogEntryRegistry(Of Integer, String).RemovedTabooEventHandler(AddressOf registry_TabooChanged)

        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' All arguments are ignored. The caption always comes from the parameterless overload, and the
    ''' resulting form text is returned.
    ''' </summary>
    Protected Overrides Function ManageFormTitle(fileName As String, Optional maxWdth As Integer = 150, Optional includeAppTitle As Boolean = True, Optional includeVersion As Boolean = True, Optional allowFullpath As Boolean = True) As String
        ManageFormTitle()
        Return MyBase.Text
    End Function

    Protected Overloads Sub ManageFormTitle()
        ' The caption is "Edit " followed by the echelon's type-and-ID string, so it changes
        ' whenever the Echelon property changes.
        MyBase.Text = "Edit " & myEchelon.GetTypeAndIDString
    End Sub


    ''' <summary>
    ''' With an echelon, to-dos are gathered from its notes into the supplied log. Without one, the
    ''' supplied log is only passed through ValidateLog.
    ''' </summary>
    Protected Overrides Function FindAllToDos(Optional toDoLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        If myEchelon IsNot Nothing Then
            Return myEchelon.CheckNotesForToDos(toDoLog, True)
        End If

        Return Common.Logging.UtilFuncs.ValidateLog(toDoLog)
    End Function

    Protected Overrides Sub OnChangedInputWizardEntry(ByVal wizGrid As Common.Wizard.GUI.WizardGrid, ByVal e As Common.Events.ModifiedValueEventArgs(Of Common.Wizard.GUI.WizardTreeEntry))
        MyBase.OnChangedInputWizardEntry(wizGrid, e)

        ' A change to no selection opens nothing. A new selection opens the entry's form for the
        ' current echelon, with this form and its Utilities.
        If e.NewValue IsNot Nothing Then
            ShowForm(wizGrid, e.NewValue, myEchelon, Me, Utilities)
        End If
    End Sub

    ''' <summary>
    ''' Adds three level-0 headers, each with one level-1 "All" child. curRow carries the next row
    ''' position, so the entries appear in call order. Each form string gives a type name and an
    ''' assembly name separated by a semicolon.
    ''' </summary>
    Protected Overrides Sub LoadInputGridItems()
        If myEchelon IsNot Nothing Then
            Dim curRow As Integer = 0
            curRow = wgInput.AddRemoveEntryIf(True, _echSetEnt, "Echelon Settings", 0, curRow, "", Nothing)
                curRow = wgInput.AddRemoveEntryIf(True, _echAllEnt, "All", 1, curRow, "DRANONO.GUI.frmEditEchelon;DRANONO.GUI", frmEditEchelon.CreateEchelonDataTester(myEchelon))

            curRow = wgInput.AddRemoveEntryIf(True, _echModEnt, "Model Assignments", 0, curRow, "", Nothing)
                curRow = wgInput.AddRemoveEntryIf(True, _echModAllEnt, "All", 1, curRow, "DRANONO.GUI.frmEditEchelonModels;DRANONO.GUI", frmEditEchelonModels.CreateEchelonDataTester(myEchelon))

            'constraints
            curRow = wgInput.AddRemoveEntryIf(True, _conEnt, "Constraints", 0, curRow, "", Nothing)
                curRow = wgInput.AddRemoveEntryIf(True, _conAllEnt, "All", 1, curRow, "DRANONO.GUI.frmEditEchelonConstraints;DRANONO.GUI", frmEditEchelonConstraints.CreateEchelonDataTester(myEchelon))
        End If
    End Sub

    Private _echSetEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _echAllEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _funcEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _funcEqEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _funcVCEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _funcRMEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _funcPMEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _conEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _conAllEnt As Common.Wizard.GUI.WizardTreeEntry

    Private _echModEnt As Common.Wizard.GUI.WizardTreeEntry
    Private _echModAllEnt As Common.Wizard.GUI.WizardTreeEntry

    ''' <summary>
    ''' Handles the displaying and state of the btnNextEchelon button
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ManageNextEchelonButton()

        ' The position is found with UniquelyIdentifiedComparer. For example, with 4 subechelons
        ' and the current one at index 1, the button reads "Next Echelon (3 of 4)" and its tooltip
        ' names index 2. If the echelon is not found, the index is -1, so the button is enabled
        ' with "(1 of 4)".
        Dim allEchelons As Common.Collections.IReadOnlyList(Of Echelon) = myEchelon.ParentNode.Subechelons
        btnNextEchelon.Text = "Next Echelon"

        If allEchelons.Count = 0 Then
            btnNextEchelon.Enabled = False
            toolTip.SetToolTip(btnNextEchelon, Nothing)
        Else
            Dim myInd As Integer = allEchelons.IndexOf(myEchelon, Common.Identified.UniquelyIdentifiedComparer(Of Echelon).INSTANCE)
            If myInd < allEchelons.Count - 1 Then
                'can go to the next one

                btnNextEchelon.Enabled = True
                toolTip.SetToolTip(btnNextEchelon, "Move To: " & allEchelons.Item(myInd + 1).StringID)

                'Set the button text
                btnNextEchelon.Text &= " (" & (myInd + 2) & " of " & allEchelons.Count & ")"

            Else
                'at the last one
                btnNextEchelon.Enabled = False
                toolTip.SetToolTip(btnNextEchelon, Nothing)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Handles the displaying and state of the btnPrevEchelon button
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ManagePrevEchelonButton()
        Dim allEchelons As Common.Collections.IReadOnlyList(Of Echelon) = myEchelon.ParentNode.Subechelons
        btnPrevEchelon.Text = "Previous Echelon"

        If allEchelons.Count = 0 Then
            btnPrevEchelon.Enabled = False
            toolTip.SetToolTip(btnPrevEchelon, Nothing)
        Else
            ' Here the count shows the target's one-based position. At index 2 of 4, the text is
            ' "(2 of 4)" and the tooltip names index 1. An index of 0, or -1 when not found,
            ' disables the button.
            Dim myInd As Integer = allEchelons.IndexOf(myEchelon, Common.Identified.UniquelyIdentifiedComparer(Of Echelon).INSTANCE)

            If myInd > 0 Then
                'can go to the previous one

                btnPrevEchelon.Enabled = True
                toolTip.SetToolTip(btnPrevEchelon, "Move To: " & allEchelons.Item(myInd - 1).StringID)

                'Set the button text
                btnPrevEchelon.Text &= " (" & myInd & " of " & allEchelons.Count & ")"
            Else
                'at the first one
                btnPrevEchelon.Enabled = False
                toolTip.SetToolTip(btnPrevEchelon, Nothing)
            End If
        End If

    End Sub

    Private Sub btnPrevEchelon_Click(sender As Object, e As EventArgs) Handles btnPrevEchelon.Click

        ' IndexOf is called without the identity comparer that the button managers use. If the
        ' echelon is not found, its index is treated as Count, so the last item is chosen. For
        ' example, with Count 3, -1 becomes 3 and Item(2) is selected.
        Dim coll As IKeyedCollectionWithUndo(Of Guid, Echelon) = myEchelon.ParentNode.Subechelons

        If coll.Count <> 0 Then

            Dim myInd As Integer = coll.IndexOf(myEchelon)

            If myInd <> 0 Then
                myInd = If(myInd < 0, coll.Count, myInd)
                Dim ech As Echelon = coll.Item(myInd - 1)
                ' Assigning the property rather than the field is what refreshes the child forms,
                ' the buttons and the grid, and raises SelectedEchelonChanged.
                Echelon = ech
            End If
        End If

    End Sub

    Private Sub btnNextEchelon_Click(sender As Object, e As EventArgs) Handles btnNextEchelon.Click

        Dim coll As IKeyedCollectionWithUndo(Of Guid, Echelon) = myEchelon.ParentNode.Subechelons

        If coll.Count <> 0 Then

            Dim myInd As Integer = coll.IndexOf(myEchelon)

            If myInd <> (coll.Count - 1) Then
                ' If the echelon is not found, -1 makes the next index 0, the first sibling. When
                ' the current echelon is already last, nothing happens.
                myInd = If(myInd < 0, -1, myInd)
                Dim ech As Echelon = coll.Item(myInd + 1)
                Echelon = ech
            End If
        End If

    End Sub

    Private Sub myParentEchelon_RemovedEchelon(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles myParentNode.RemovedSubechelon
        ' The removed item is compared by reference. Only removal of the edited echelon closes the
        ' form; removal of any other sibling leaves it open.
        If args.Item Is myEchelon Then
            Me.Close()
        End If
    End Sub

    Private Sub registry_TabooChanged(ByVal who As LogEntryRegistry(Of Integer, String), ByVal args As TabooEventArgs(Of String))
        NeedsErrorCheck = True
    End Sub

    Private Sub cmsItemShowTags_Click(sender As Object, e As EventArgs) Handles cmsItemShowTags.Click
        legMain.ShowTagColumn = Not legMain.ShowTagColumn
    End Sub

    Private Sub cmsItemHideMsg_Click(sender As Object, e As EventArgs) Handles cmsItemHideMsg.Click

        'get the selected entries
        For Each item As LogEntry In legMain.GetSelectedEntries()
            ' A tag is hidden everywhere only for entries that carry a tag and whose category
            ' compares below Information. Other selected entries are skipped.
            If item.Tag IsNot Nothing AndAlso item.Category < LogCategories.Information Then
                'hide for all
                TMODriver.LogEntryRegistry.AddTabooTag(item.Tag.ToString)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The menu item's Tag holds the common entity found when the menu opened. Each ignorable
    ''' selected entry's tag is then registered as taboo for that entity only.
    ''' </summary>
    Private Sub cmsItemHideMsgEntity_Click(sender As Object, e As EventArgs) Handles cmsItemHideMsgEntity.Click
        Dim itm As ToolStripItem = TryCast(sender, ToolStripItem)
        If itm IsNot Nothing Then
            Dim taboo As Object = itm.Tag
            If taboo IsNot Nothing Then
                'get the selected entries
                Dim selEntries As Common.Collections.IReadOnlyList(Of LogEntry) = GetIgnorableEntries()

                'apply the change to all of them
                For Each thisEntry As LogEntry In selEntries
                    Dim tag As Object = thisEntry.Tag
                    If tag IsNot Nothing Then
                        TMODriver.LogEntryRegistry.AddTabooReference(taboo, tag.ToString)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached only to the per-type items created in cmsLogGrid_Opening. Each item's Tag carries
    ''' the Type whose entities should no longer show the selected messages.
    ''' </summary>
    Private Sub typeItem_Click(sender As Object, e As EventArgs)
        Dim itm As ToolStripItem = TryCast(sender, ToolStripItem)
        If itm IsNot Nothing Then
            Dim typ As Type = TryCast(itm.Tag, Type)
            If typ IsNot Nothing Then
                'get the selected entries
                Dim selEntries As Common.Collections.IReadOnlyList(Of LogEntry) = GetIgnorableEntries()

                'apply the change to all of them
                For Each thisEntry As LogEntry In selEntries
                    Dim tag As Object = thisEntry.Tag
                    If tag IsNot Nothing Then
                        TMODriver.LogEntryRegistry.AddTabooType(typ, tag.ToString)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu is rebuilt on every opening. Handlers from earlier dynamic type items are removed
    ''' first, so reused or discarded items do not keep running typeItem_Click.
    ''' </summary>
    Private Sub cmsLogGrid_Opening(sender As Object, args As System.ComponentModel.CancelEventArgs) Handles cmsLogGrid.Opening

        'start from scratch
        For Each itm In cmsLogGrid.Items
            RemoveHandler CType(itm, ToolStripItem).Click, AddressOf typeItem_Click
        Next

        cmsLogGrid.Items.Clear()

        cmsItemShowTags.Text = If(legMain.ShowTagColumn, "Hide Tags", "Show Tags")

        'get the selected entries
        Dim selEntries As Common.Collections.IReadOnlyCollection(Of LogEntry) = legMain.GetSelectedEntries
        ' Only selected entries that the registry reports as ignorable at the Warning level count
        ' toward enabling or building the hide options.
        Dim ignorableEntries As Common.Collections.IReadOnlyList(Of LogEntry) = TMODriver.LogEntryRegistry.GetIgnorableEntries(selEntries, LogCategories.Warning)

        'Change the text for all hide message entries
        Dim hide As String = Common.Util.UtilFuncs.PluralizeIf("Hide Message", selEntries.Count, False, True)
        cmsItemHideMsg.Text = hide & " For All"

        'disable if one cannot be hidden
        cmsItemHideMsg.Enabled = ignorableEntries.Count > 0
        cmsLogGrid.Items.Add(cmsItemHideMsg)

        'Find the common Entity for the selected entries
        cmsItemHideMsgEntity.Enabled = True
        cmsItemHideMsgEntity.Visible = True
        cmsItemHideMsgEntity.Tag = Nothing
        ' The entity option appears only when the registry finds one entity shared by the
        ' ignorable entries. Entities are shown as their upper-cased type name followed by the
        ' quoted name.
        Dim commonTaboo As Object = TMODriver.LogEntryRegistry.GetCommonEntity(ignorableEntries)

        If commonTaboo IsNot Nothing Then
            'get the string
            Dim tbStr As String = commonTaboo.ToString
            Dim ent As Common.Entities.Entity = TryCast(commonTaboo, Common.Entities.Entity)
            If ent IsNot Nothing Then
                tbStr = Common.Entities.UtilFuncs.TypeNameUpper(ent, "{0} ""{1}""")
            End If

            'show the string
            cmsItemHideMsgEntity.Text = hide & " For " & tbStr & " Only"

            'set the entity
            cmsItemHideMsgEntity.Tag = commonTaboo

            'show the option
            cmsLogGrid.Items.Add(cmsItemHideMsgEntity)
        Else
            cmsItemHideMsgEntity.Enabled = False
            cmsItemHideMsgEntity.Visible = False
        End If

        'Add the common entries for all types
        Dim allTypes As Common.Collections.IReadOnlyList(Of Type) = TMODriver.LogEntryRegistry.GetCommonTypes(ignorableEntries)
        ' One item is added for each type common to the ignorable entries, and each carries its
        ' Type in Tag for typeItem_Click.
        For Each typ As Type In allTypes
            Dim itm As New ToolStripMenuItem(hide & " For All Entities of Type " & typ.Name)
            itm.Tag = typ
            AddHandler itm.Click, AddressOf typeItem_Click

            cmsLogGrid.Items.Add(itm)
        Next

        cmsLogGrid.Items.Add(tssMsgTags)
        cmsLogGrid.Items.Add(cmsItemShowTags)
        ' A "-" string is added as a separator by the ToolStrip.
        cmsLogGrid.Items.Add("-")
        cmsLogGrid.Items.Add(cmsItemShowEntryDetails)

        ' Details can be shown only when exactly one entry is selected.
        cmsItemShowEntryDetails.Enabled = selEntries.Count = 1
    End Sub

    Private Sub cmsItemShowEntryDetails_Click(sender As Object, e As EventArgs) Handles cmsItemShowEntryDetails.Click
        Dim reg As Common.Logging.StringLogEntryRegistry(Of Integer) = TMODriver.LogEntryRegistry
        ' Uses the first selected entry. Its tag string is the key for both the prototype lookup
        ' and the issuer-type lookup, and an entry without a tag shows nothing.
        Dim entry As Common.Logging.LogEntry = legMain.GetSelectedEntries.FirstOrDefault
        If entry IsNot Nothing AndAlso entry.Tag IsNot Nothing Then
            Dim key As String = entry.Tag.ToString
            Dim proto As Common.Logging.LogEntryPrototype = reg.Prototype(key)
            Dim tp As Type = reg.FindIssuerType(key)

            Dim ctrl As New Common.Logging.GUI.ucLogEntryPrototypeViewer(proto, tp, True)
            ' The dialog is modal and is disposed by the Using block once it closes.
            Using dlg As New Common.GUI.Util.BasicDialog(Of Common.Logging.GUI.ucLogEntryPrototypeViewer)("Log Entry Prototype", ctrl, True, True)
                dlg.ShowDialog()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Uses the same Warning-level filter as cmsLogGrid_Opening, so the hide handlers act on the
    ''' same entries the menu was built from, as long as the selection has not changed.
    ''' </summary>
    Private Function GetIgnorableEntries() As Common.Collections.IReadOnlyList(Of LogEntry)
        Return TMODriver.LogEntryRegistry.GetIgnorableEntries(legMain.GetSelectedEntries, LogCategories.Warning)
    End Function
#End Region    'Event Handlers

#Region "Public Methods"
    ''' <summary>
    ''' ech must not be Nothing, because its ParentNode and SystemOfSystems are read immediately.
    ''' The fields are set directly, so no event is raised and no child form is updated here.
    ''' </summary>
    Public Sub New(ech As Echelon, utils As TMOForm.Utilities)
        MyBase.New(utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        myEchelon = ech
        myParentNode = ech.ParentNode
        mySOS = myEchelon.SystemOfSystems
    End Sub
#End Region    'Public Methods

End Class
