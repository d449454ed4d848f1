' Drives a wizard that creates bridge buy variants for the suboption held by a
' BridgeSuboptionManager. LoadInputGridItems adds a header and three step entries, each tied to a
' sub-form and a data tester built from that manager, and selecting an entry shows its sub-form.
' While the form is open it listens to the shared log entry registry's taboo events so that it can
' ask for a fresh error check. It also closes itself when an undo change leaves the suboption no
' longer effected by the manager's cost constraint. The log grid's context menu is rebuilt on
' every opening, offering to hide the selected messages everywhere, for one shared entity, or for
' each shared type.
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Wizard.GUI

Imports DRANONO


Partial Public Class frmBridgeBuyWizard
	Inherits frmWizardBase


	''' <summary>
	''' BridgeSuboptionManager that is generating the additional variant subsection.
	''' </summary>
	Protected WithEvents myGenerator As BridgeSuboptionManager

#Region "Initialization"

	''' <summary>
	''' OnLoad reads the generator's suboption without a Nothing check, so a generator must be
	''' supplied before the form loads.
	''' </summary>
	Public Sub New(ByVal generator As BridgeSuboptionManager, ByVal utils As TMOForm.Utilities)
		MyBase.New(utils)
		InitializeComponent()

		' Store the generator
		Me.myGenerator = generator
	End Sub

	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		MyBase.OnLoad(e)

		' Only enable the finish button on the last entry
		Me.FinishOnlyOnLastEntry = True

		' Set the form text
		Me.Text = "Create """ + Me.myGenerator.Suboption.StringID + """ Bridge Buy Variants"

		' Add listener for taboo changes
		AddHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
		' The registry outlives this form, so these subscriptions are removed in OnFormClosed;
		' otherwise the registry's events would keep holding this form.
		AddHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged

		' Autohide errors, warnings, and messages window 'cdtBottom'
		Me.cdtBottom.AutoHiding = True
	End Sub

	Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
		MyBase.OnFormClosed(e)

		' Release
		RemoveHandler TMODriver.LogEntryRegistry.AddedTaboo, AddressOf registry_TabooChanged
		RemoveHandler TMODriver.LogEntryRegistry.RemovedTaboo, AddressOf registry_TabooChanged
		' Once this is cleared, the Nothing checks in FindAllToDos and LoadInputGridItems take
		' their fallback paths.
		Me.myGenerator = Nothing
	End Sub

#End Region


#Region "Methods"

	''' <summary>
	''' With a generator, the search is handed to its CheckNotesForToDos with the caller's log;
	''' without one, the given log goes through ValidateLog and nothing is searched.
	''' </summary>
	Protected Overrides Function FindAllToDos(Optional ByVal toDoLog As Log = Nothing) As Log
		' +	I must be able to find ToDos in my own notes!

		' Search for ToDos in the notes in the form first
		If Me.myGenerator IsNot Nothing Then
			' Pass in the to-do log and the return value should be the same object.
			Return Me.myGenerator.CheckNotesForToDos(toDoLog, True)
		Else
			Return Common.Logging.UtilFuncs.ValidateLog(toDoLog)
		End If
	End Function

	Protected Overrides Sub OnChangedInputWizardEntry(ByVal wizGrid As WizardGrid, ByVal e As ModifiedValueEventArgs(Of WizardTreeEntry))
		MyBase.OnChangedInputWizardEntry(wizGrid, e)

		' Show the form corresponding to the selected wizard grid entry
		If e.NewValue IsNot Nothing Then
			' The sub-form receives the generator, this wizard and the shared utilities, so each
			' step edits the same generator.
			ShowForm(wizGrid, e.NewValue, Me.myGenerator, Me, Utilities)
		End If
	End Sub

	Protected Overrides Sub LoadInputGridItems()
		MyBase.LoadInputGridItems()

		' Add entries to the wizardgrid.
		If Me.myGenerator IsNot Nothing Then
			' The level 0 header has no form. Each level 1 child names its form as "type;assembly"
			' and carries a tester bound to the current generator.
			Me.wgInput.AddEntry("Create Bridge Buy Variants", String.Empty, 0)
			Me.wgInput.AddEntry("Unsupportability Date", "DRANONO.GUI.frmGetUnsupportabilityDate;DRANONO.GUI", 1, , frmGetUnsupportabilityDate.CreateBridgeBuyDataTester(Me.myGenerator))
			Me.wgInput.AddEntry("Desired Bridges", "DRANONO.GUI.frmGetDesiredBridges;DRANONO.GUI", 1, , frmGetDesiredBridges.CreateBridgeBuyDataTester(Me.myGenerator))
			Me.wgInput.AddEntry("Cost Effects", "DRANONO.GUI.frmGetBridgeCostEffects;DRANONO.GUI", 1, , frmGetBridgeCostEffects.CreateBridgeBuyDataTester(Me.myGenerator))
		End If
	End Sub

	''' <summary>
	''' This runs on every undo stack change. If the suboption no longer effects the generator's
	''' cost constraint, the wizard is cancelled and closed.
	''' </summary>
	Private Sub myUndoStack_Changed(ByVal who As UndoStack, ByVal args As EventArgs) Handles myUndoStack.Changed
		' Get the cost constraint that is about to be overriden.
		Dim cc As Constraint = Me.myGenerator.CostConstraint

		' See if the cost constraint is set.
		If Me.myGenerator.Suboption.EffectsConstraint(cc) = False Then
			Me.DialogResult = Windows.Forms.DialogResult.Cancel
			Me.Close()
		End If
	End Sub

	Private Sub registry_TabooChanged(ByVal who As LogEntryRegistry(Of Integer, String), ByVal args As TabooEventArgs(Of String))
		' Adding or removing a taboo changes which log entries are hidden, so the form only flags
		' that errors need rechecking.
		NeedsErrorCheck = True
	End Sub

#End Region


#Region "Context Menu Event Handlers"

	Private Sub cmsItemShowTags_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemShowTags.Click
		' Toggle the tag column in the log
		legMain.ShowTagColumn = Not legMain.ShowTagColumn
	End Sub

	Private Sub cmsItemHideMsg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemHideMsg.Click
		Dim selEntries As Common.Collections.IReadOnlyCollection(Of LogEntry) = Me.legMain.GetSelectedEntries()

		' Add a taboo for each entry's tag
		For Each logEntry As LogEntry In selEntries
			' This handler acts on the raw selection, not on GetIgnorableEntries. Only tagged
			' entries with a category from 0 up to LogCategories.Error are made taboo.
			If logEntry.Tag IsNot Nothing AndAlso logEntry.Category >= 0 AndAlso logEntry.Category <= LogCategories.Error Then
				TMODriver.LogEntryRegistry.AddTabooTag(logEntry.Tag.ToString())
			End If
		Next
	End Sub

	Private Sub cmsItemHideMsgEntity_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemHideMsgEntity.Click
		Dim tsi As ToolStripItem = TryCast(sender, ToolStripItem)
		If tsi IsNot Nothing Then
			' The opening handler sets this Tag to the entity shared by the ignorable entries, or
			' to Nothing when they share none.
			Dim en As Object = tsi.Tag

			If en IsNot Nothing Then
				Dim selEntries As Common.Collections.IReadOnlyList(Of LogEntry) = Me.GetIgnorableEntries()

				For Each entry As LogEntry In selEntries
					Dim t As Object = entry.Tag
					If t IsNot Nothing Then
						TMODriver.LogEntryRegistry.AddTabooReference(en, t.ToString())
					End If
				Next
			End If
		End If
	End Sub

	Private Sub typeItem_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim tsi As ToolStripItem = TryCast(sender, ToolStripItem)
		If tsi IsNot Nothing Then
			' Items built in cmsLogGrid_Opening carry the common Type in their Tag.
			Dim t As Type = TryCast(tsi.Tag, Type)

			If t IsNot Nothing Then
				Dim selEntries As Common.Collections.IReadOnlyList(Of LogEntry) = Me.GetIgnorableEntries()

				For Each entry As LogEntry In selEntries
					Dim tag As Object = entry.Tag
					If tag IsNot Nothing Then
						TMODriver.LogEntryRegistry.AddTabooType(t, tag.ToString())
					End If
				Next
			End If
		End If
	End Sub

	Private Sub cmsLogGrid_Opening(ByVal sender As Object, ByVal args As System.ComponentModel.CancelEventArgs) Handles cmsLogGrid.Opening
		' Type items are re-created on each opening, so their handlers are detached before Clear.
		' The fixed items never had this handler, and removing it from them does nothing.
		For Each tsiObj As Object In cmsLogGrid.Items
			RemoveHandler DirectCast(tsiObj, ToolStripItem).Click, AddressOf typeItem_Click
		Next

		' Remove all items in the context menu
		cmsLogGrid.Items.Clear()

		' Change show/hide text
		cmsItemShowTags.Text = If(legMain.ShowTagColumn, "Hide Tags", "Show Tags")

		Dim selEntries As Common.Collections.IReadOnlyCollection(Of LogEntry) = legMain.GetSelectedEntries()
		Dim ignorableEntries As Common.Collections.IReadOnlyList(Of LogEntry) = TMODriver.LogEntryRegistry.GetIgnorableEntries(selEntries, LogCategories.Error)
		' The label is pluralized by the selection count, and each menu item appends its own scope
		' to it, such as " For All".
		Dim hideMsg As String = Common.Util.UtilFuncs.PluralizeIf("Hide Message", selEntries.Count)

		' Add menu option(s) for generic taboo reference
		cmsItemHideMsg.Text = hideMsg + " For All"
		' The item is enabled only when at least one selected entry is ignorable at the Error
		' level.
		cmsItemHideMsg.Enabled = (ignorableEntries.Count > 0)
		cmsLogGrid.Items.Add(cmsItemHideMsg)

		' This is reset every time because a previous opening may have disabled and hidden it.
		cmsItemHideMsgEntity.Enabled = True
		cmsItemHideMsgEntity.Visible = True
		cmsItemHideMsgEntity.Tag = Nothing

		' Add menu option(s) for any shared entities among the selected messages.
		Dim reference As Object = TMODriver.LogEntryRegistry.GetCommonEntity(ignorableEntries)
		If reference IsNot Nothing Then
			Dim entityName As String = reference.ToString()
			Dim refEnt As Entity = TryCast(reference, Entity)
			If refEnt IsNot Nothing Then
				' For an Entity, the label uses TypeNameUpper instead of its ToString text.
				entityName = Common.Entities.UtilFuncs.TypeNameUpper(refEnt)
			End If

			cmsItemHideMsgEntity.Text = hideMsg + " For " + entityName + " Only"
			cmsItemHideMsgEntity.Tag = reference
			cmsLogGrid.Items.Add(cmsItemHideMsgEntity)
		Else
			cmsItemHideMsgEntity.Enabled = False
			cmsItemHideMsgEntity.Visible = False
		End If


		' One item is added per type shared by the ignorable entries, and each item is wired to
		' typeItem_Click.
		For Each t As Type In TMODriver.LogEntryRegistry.GetCommonTypes(ignorableEntries)
			Dim tsi As New ToolStripMenuItem(hideMsg + " For All Entities of Type " + t.Name)
			tsi.Tag = t
			AddHandler tsi.Click, AddressOf typeItem_Click
			cmsLogGrid.Items.Add(tsi)
		Next

		' Add base menu options
		cmsLogGrid.Items.Add(tssMsgTags)
		cmsLogGrid.Items.Add(cmsItemShowTags)

		' On a drop-down menu, the text "-" is added as a separator.
		cmsLogGrid.Items.Add("-")
		cmsLogGrid.Items.Add(cmsItemShowEntryDetails)
		' The details dialog shows a single prototype, so exactly one entry must be selected.
		cmsItemShowEntryDetails.Enabled = (selEntries.Count = 1)
	End Sub

	Private Sub cmsItemShowEntryDetails_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemShowEntryDetails.Click
		Dim regist As StringLogEntryRegistry(Of Integer) = TMODriver.LogEntryRegistry
		' Only the first selected entry is used, and both the prototype and the issuer type are
		' looked up by its tag string.
		Dim entry As LogEntry = Enumerable.FirstOrDefault(Me.legMain.GetSelectedEntries())

		If entry IsNot Nothing AndAlso entry.Tag IsNot Nothing Then
			Dim tag_string As String = entry.Tag.ToString()
			Dim proto As LogEntryPrototype = regist.Prototype(tag_string)
			Dim viewer As New Common.Logging.GUI.ucLogEntryPrototypeViewer(proto, regist.FindIssuerType(tag_string), True)

			' The Using block disposes the dialog once the modal call returns.
			Using dialog As New Common.GUI.Util.BasicDialog(Of Common.Logging.GUI.ucLogEntryPrototypeViewer)("Log Entry Prototype", viewer, True, True)
				dialog.ShowDialog()
			End Using
		End If
	End Sub

	''' <summary>
	''' The entity and type handlers share this filter, so they act on the same ignorable subset
	''' that the menu was built from, provided the selection has not changed.
	''' </summary>
	Private Function GetIgnorableEntries() As Common.Collections.IReadOnlyList(Of LogEntry)
		Return TMODriver.LogEntryRegistry.GetIgnorableEntries(Me.legMain.GetSelectedEntries(), LogCategories.Error)
	End Function


#End Region


End Class
