' Lists a microgrid sizing capability's DER technologies in a grid and shows the selected one in a
' detail control. OnLoad prepares the grid, binds it to myMSC.DERs, ties a notes editor to the
' "Notes" column and hooks value events on every DER. OnFormClosed unhooks them and rebinds the
' grid to a shared empty list. Add, remove and move events from the capability push undo packs,
' re-hook handlers and flag a task check. A nested tester checks each DER for usability and for
' to-dos in its notes, and tags each result with its grid row for navigation.
#Region "Imports Statements"

Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports DRANONO
Imports DRANONO.GUI

#End Region ' Imports Statements

Public Class frmDERTechnologies
	Inherits MDTMSCForm

#Region "Shared Declarations"

	''' <summary>
	''' Shown by the cancellation handlers: MMRemoveFailed when a DER removal is canceled,
	''' MMAddFailed when an addition is canceled.
	''' </summary>
	Protected Shared ReadOnly MMRemoveFailed As LogMessageManager
	Protected Shared ReadOnly MMAddFailed As LogMessageManager

	''' <summary>
	''' Shared empty list. OnFormClosed rebinds the grid to it so the grid stops showing myMSC.DERs.
	''' RebindDERGrid also passes it as the second source.
	''' </summary>
	Private Shared ReadOnly EMPTY_DER_SRC As UIDObservableKeyedBindingList(Of DER)
	''' <summary>
	''' Tooltip text keyed by property name, read by gridDERs_MouseMove.
	''' </summary>
	Private Shared ReadOnly DER_PROP_DESC As Common.Collections.IDictionary(Of String, String)


#End Region ' Shared Declarations

#Region "Properties and Fields"

	''' <summary>
	''' Shared by the BeforeSort and AfterSort handlers, so both halves of one grid sort work on the
	''' same undo object.
	''' </summary>
	Private _derSortUndo As UndoableSort(Of DER)

	''' <summary>
	''' Created in OnLoad after the grid is bound and closed in OnFormClosed.
	''' </summary>
	Private _notesBinder As FlexGridNoteEditorTie

#End Region ' Properties and Fields

#Region "Shared Constructor"

	Shared Sub New()
		MMRemoveFailed = New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
		MMAddFailed = New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

		EMPTY_DER_SRC = New UIDObservableKeyedBindingList(Of DER)

		Dim tDESC As New Common.Collections.Dictionary(Of String, String)
		tDESC.Add("GasFired", "This DER technology is fueled with natural gas.")
		tDESC.Add("UsedSwitch", "This DER technology is allowed to be purchased for use in the microgrid.")

		' The field points at the same dictionary as tDESC. Anything the helper below adds lands
		' in the table the tooltips read.
		DER_PROP_DESC = tDESC

		UtilFuncs.AddEntityColumnDescriptions(DER_PROP_DESC, "DER")
	End Sub

#End Region ' Shared Constructor

#Region "Constructors"

	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
	End Sub

	Public Sub New(mg As MicrogridSizingCapability)
		MyBase.New(mg)
		InitializeComponent()
	End Sub

	Public Sub New(parent As Form)
		MyBase.New(parent)
		InitializeComponent()
	End Sub

	Public Sub New(mg As MicrogridSizingCapability, parent As Form)
		MyBase.New(mg, parent)
		InitializeComponent()
	End Sub

	Public Sub New(parent As Form, utils As SubformUtilities)
		MyBase.New(parent, utils)
		InitializeComponent()
	End Sub

	Public Sub New(mg As MicrogridSizingCapability, parent As Form, utils As SubformUtilities)
		MyBase.New(mg, parent, utils)
		InitializeComponent()
	End Sub

#End Region ' Constructors

#Region "Methods"

	''' <summary>
	''' Merges three sources into one log: base form errors first, then the detail control's, then
	''' per-row grid errors.
	''' </summary>
	Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.UpdateAllErrorIndicators(errLog)

		UcDERTechnology.UpdateAllErrorIndicators(errLog)
		Return UpdateRowErrorIndicators(errLog)
	End Function

	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()
		UcDERTechnology.ClearErrorIndicators()
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridDERs, True, False)
	End Sub

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)

		' Skipped in the designer, so no data binding or event hooking happens at design time.
		' Order matters: grid setup comes before binding, the notes tie needs the bound grid, and
		' DER handlers come last.
		If Not DesignMode Then
			DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridDERs, True, True)

			RebindDERGrid()

			_notesBinder = New FlexGridNoteEditorTie(gridDERs, "Notes")

			AddAllDERHandlers()
		End If
	End Sub

	Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
		MyBase.OnFormClosed(e)

		' Handlers are removed before the grid is detached from the list they belong to. The notes
		' tie is closed last.
		RemoveAllDERHandlers()

		C1Common.FlexGrid.UtilFuncs.RebindGrid(Of DER)(gridDERs, EMPTY_DER_SRC, EMPTY_DER_SRC, AddressOf list_SortApplied)

		_notesBinder.Close()
	End Sub

	''' <summary>
	''' Does nothing when no capability is assigned.
	''' </summary>
	Protected Overridable Sub AddAllDERHandlers()
		If Not myMSC Is Nothing Then
			For Each item In myMSC.DERs
				AddDERHandlers(item)
			Next
		End If
	End Sub

	Protected Overridable Sub RemoveAllDERHandlers()

		If Not myMSC Is Nothing Then
			For Each item In myMSC.DERs
				RemoveDERHandlers(item)
			Next
		End If
	End Sub

	Protected Overridable Sub AddDERHandlers(item As DER)
		' The base MSC hooks are run on every call, so they also run for a Nothing item and once
		' per DER when called from AddAllDERHandlers.
		MyBase.AddMSCHandlers()

		If Not item Is Nothing Then
			UtilFuncs.AddAllAffiliatedValueEvents(Of frmDERTechnologies, DER)(item, Me)
		End If
	End Sub

	Protected Overridable Sub RemoveDERHandlers(item As DER)
		MyBase.RemoveMSCHandlers()

		If Not item Is Nothing Then
			UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmDERTechnologies, DER)(item, Me)
		End If
	End Sub

	Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
		MyBase.OnAfterRedo(e)

		' Ends any open cell edit after the restore, so the grid is not left editing a cell whose
		' value the undo or redo replaced.
		gridDERs.FinishEditing()
	End Sub

	Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
		MyBase.OnAfterUndo(e)

		gridDERs.FinishEditing()
	End Sub

	Private Sub myMSC_MovedDER(sender As MicrogridSizingCapability, args As MovedListItemWithUndoEventArgs(Of DER)) Handles myMSC.MovedDER
		' A DER move is treated like a property change affecting all entities.
		entity_ChangedProp_ForAll(sender, args)
	End Sub

	Private Sub myMSC_MoveDERCanceled(sender As MicrogridSizingCapability, args As MoveListItemCanceledEventArgs(Of DER)) Handles myMSC.MoveDERCanceled
		entity_ChangePropCanceled(sender, args)
	End Sub

	Private Sub RebindDERGrid()
		C1Common.FlexGrid.UtilFuncs.RebindGrid(Of DER)(gridDERs, myMSC.DERs, EMPTY_DER_SRC, AddressOf list_SortApplied)
	End Sub

	Private Sub gridDERs_AfterAddRow(sender As Object, e As RowColEventArgs) Handles gridDERs.AfterAddRow
		' Row additions and scrolling reuse the selection logic, so the detail control follows the
		' current row.
		gridDERs_SelChange(sender, e)
	End Sub

	Private Sub gridDERs_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridDERs.AfterScroll
		gridDERs_SelChange(sender, e)
	End Sub

	Private Sub gridDERs_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridDERs.BeforeDragRow
		' The grid's own row drag is canceled and the move is made on the data list instead. Grid
		' rows are turned into list indexes by subtracting the fixed rows. With one fixed row,
		' dragging row 3 to position 1 moves list item 2 to index 0.
		e.Cancel = True

		Dim indexOffset As Integer = gridDERs.Rows.Fixed

		myMSC.DERs.Move(e.Row - indexOffset, e.Position - indexOffset)
	End Sub

	Private Sub gridDERs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridDERs.BeforeSort
		UtilFuncs.BeforeGridSort(Of DER)(gridDERs, _derSortUndo, "DER", gridDERs.Cols(e.Col).Caption)
	End Sub

	Private Sub gridDERs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridDERs.AfterSort
		AfterGridSort(gridDERs, _derSortUndo)
	End Sub

	Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		' The incoming log goes through ValidateLog before Merge is called on it.
		Common.Logging.UtilFuncs.ValidateLog(errLog)

		' Each bound DER row is checked with MyDataTester.Test, which runs VerifyUsability.
		Return errLog.Merge(UpdateRowErrors(Of DER)(gridDERs, AddressOf MyDataTester.Test, True))
	End Function

	Private Function UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)

		Return errLog
	End Function

	Private Sub myDERs_AddedDER(ByVal sender As MicrogridSizingCapability, ByVal args As ModifiedListWithUndoEventArgs(Of DER)) Handles myMSC.AddedDER
		' The new DER gets its value handlers, and its undo pack goes on this form's stack so the
		' addition can be undone.
		AddDERHandlers(args.Item)
		Me.NeedsTaskCheck = True
		Me.UndoStack.Push(args.UndoPack)
	End Sub

	Private Sub myDERs_AddDERCanceled(ByVal sender As MicrogridSizingCapability, ByVal args As ModifyListCanceledEventArgs(Of DER)) Handles myMSC.AddDERCanceled
		' A canceled add shows its reasons in the "Addition Failed" box. No undo pack is pushed
		' because nothing changed.
		DisplayCancellationReasons(args, MMAddFailed, True)
		Me.NeedsTaskCheck = True
	End Sub

	Private Sub myDERs_RemovedDER(ByVal sender As MicrogridSizingCapability, ByVal args As ModifiedListWithUndoEventArgs(Of DER)) Handles myMSC.RemovedDER
		' Mirrors the add handler: unhook the removed DER, then record the removal for undo.
		RemoveDERHandlers(args.Item)
		Me.NeedsTaskCheck = True
		Me.UndoStack.Push(args.UndoPack)
	End Sub

	Private Sub myDERs_RemoveDERCanceled(ByVal sender As MicrogridSizingCapability, ByVal args As ModifyListCanceledEventArgs(Of DER)) Handles myMSC.RemoveDERCanceled
		DisplayCancellationReasons(args, MMRemoveFailed, True)
		Me.NeedsTaskCheck = True
	End Sub

	Private Sub gridDERs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridDERs.KeyDown
		Dim ctrlPressed As Boolean = e.Control
		' Ctrl+C copies and Ctrl+V pastes. Delete is matched regardless of modifier keys.
		If ctrlPressed AndAlso e.KeyCode = Keys.C Then
			CopySelectedItemsToClipboard(e)
		ElseIf ctrlPressed AndAlso e.KeyCode = Keys.V Then
			PasteSelectedItemsFromClipboard(e)
		ElseIf e.KeyCode = Keys.Delete Then
			DeleteSelectedItems(e)
		End If
	End Sub

	Private Sub DeleteSelectedItems(e As KeyEventArgs)
		' Marked handled only when the helper returns a count above zero, so a Delete that removes
		' nothing is left to the grid.
		e.Handled = (UtilFuncs.DeleteSelectedItems(gridDERs, myMSC.DERs, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of DER)("Name")), mySite.GetTypeAndIDString(), Nothing, False) > 0)
	End Sub

	Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
		' Pasted items go into myMSC.DERs with mySite passed as an extra argument, and failures
		' are reported through MMPasteErrors. The key is always marked handled.
		UtilFuncs.PasteItemsFromClipboard(myMSC.DERs, gridDERs, True,
										  Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of DER)("Name")), mySite.GetTypeAndIDString(),
										  MMPasteErrors, New Object() {mySite})
		e.Handled = True
	End Sub

	Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
		Dim srcs = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of DER)(gridDERs, True)

		' With no selected bound rows nothing is copied and the key stays unhandled.
		If srcs.Count > 0 Then
			UtilFuncs.CopyItemsToClipboard(srcs, "Archive", Nothing, Nothing)
			e.Handled = True
		End If
	End Sub

	Private Sub gridDERs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridDERs.MouseMove
		' Shows column tooltips from DER_PROP_DESC as the mouse moves over the grid.
		C1Common.UtilFuncs.HandleAllToolTip(gridDERs, DER_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
	End Sub

	Private Sub gridDERs_SelChange(sender As Object, e As EventArgs) Handles gridDERs.SelChange
		' The fuel type picker and its label are shown only for DERs that are not gas fired. With
		' no row selected, DER becomes Nothing and visibility stays as it was.
		UcDERTechnology.DER = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of DER)(gridDERs)
		If UcDERTechnology.DER IsNot Nothing Then
			If Not UcDERTechnology.DER.GasFired Then
				UcDERTechnology.cddcFuelType.Show()
				UcDERTechnology.lblFuelType.Show()
			Else
				UcDERTechnology.cddcFuelType.Hide()
				UcDERTechnology.lblFuelType.Hide()
			End If
		End If
	End Sub

	Private Sub gridDERs_GasFiredChanged(sender As Object, e As EventArgs) Handles gridDERs.CellChanged
		' Runs on every cell change, not only GasFired edits, so toggling GasFired in the grid
		' updates the fuel type controls at once.
		If UcDERTechnology.DER IsNot Nothing Then
			If Not UcDERTechnology.DER.GasFired Then
				UcDERTechnology.cddcFuelType.Show()
				UcDERTechnology.lblFuelType.Show()
			Else
				UcDERTechnology.cddcFuelType.Hide()
				UcDERTechnology.lblFuelType.Hide()
			End If
		End If
	End Sub

	''' <summary>
	''' Gives wizard code access to the private tester for a given capability.
	''' </summary>
	Public Shared Function CreateDataTester(msc As MicrogridSizingCapability) As IWizardGridEntryTester
		Return New MyDataTester(msc)
	End Function

#End Region ' Methods

#Region "Tester"

	''' <summary>
	''' Wizard tester with two passes over myMSC.DERs: usability errors through ErrorTest and note
	''' to-dos through TaskTest.
	''' </summary>
	Private Class MyDataTester
		Inherits DataTester

		Private ReadOnly _msc As MicrogridSizingCapability

		Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
			Return ErrorTest(entry, _msc)
		End Function

		Public Shared Function ErrorTest(entry As WizardTreeEntry, s As MicrogridSizingCapability) As Log
			Dim wrErrLog As New Log

			For i = 0 To s.DERs.Count - 1
				Dim wrErr As Log = Test(s.DERs(i))

				' The list index becomes the navigation row, with column Nothing and 0. Paired
				' with "gridDERs", this lets an error on the third DER point to row index 2 of
				' that grid.
				Dim navi As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
				UpdateUserData(wrErr, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridDERs", navi))

				wrErrLog.Merge(wrErr)
			Next
			Return wrErrLog
		End Function

		Public Shared Function Test(wr As DER) As Log
			Return wr.VerifyUsability(Nothing)
		End Function

		Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
			Return TaskTest(entry, _msc)
		End Function

		Public Shared Function TaskTest(entry As WizardTreeEntry, s As MicrogridSizingCapability) As Log
			Dim toDoErrLog As New Log

			For i = 0 To s.DERs.Count - 1
				' Same row tagging as ErrorTest, but the per-DER check scans the notes for to-dos
				' instead of verifying usability.
				Dim toDoErr As Log = TaskTest(s.DERs(i))

				Dim navi As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
				UpdateUserData(toDoErr, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridDERs", navi))

				toDoErrLog.Merge(toDoErr)
			Next
			Return toDoErrLog
		End Function

		Public Shared Function TaskTest(sr As DER) As Log
			Return sr.CheckNotesForToDos(Nothing, True)
		End Function

		Public Sub New(s As MicrogridSizingCapability)
			_msc = s
		End Sub
	End Class

#End Region ' Tester

End Class
