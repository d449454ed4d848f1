' Lets the user pick which model constraints and echelon constraints contribute to each
' system-of-systems constraint, using three grids. The SOS constraint grid is bound directly to
' mySOS.Constraints, while the model and echelon grids show form-built lists gathered from
' selected owned models and from subechelons. When exactly one SOS constraint row is selected, the
' check boxes in the StringID column of the other two grids mirror its contributing collections,
' and toggling a check adds or removes that constraint for the selected SOS constraints. Handlers
' on the SOS, its models, echelons and constraints keep the lists in step, push undo packs and set
' NeedsChecks. _opProg counts the rows in a multi-row check toggle so that check marks are rebuilt
' only once that batch ends.
Imports Common
Imports System.ComponentModel
Imports Common.Entities
Imports Common.Undoing
Imports Common.Collections
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports Common.Application.GUI
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Wizard.GUI

Public Class frmEditSOSConstraintContributions
	Inherits TMOSOSForm

	''' <summary>
	''' Validation used both for the wizard entry and for per-row error marks; only the SOS
	''' constraint overload reports anything, and the others return empty logs.
	''' </summary>
	Private Class MySOSDataTester : Inherits SOSDataTester

		''' <summary>
		''' The wizard-level test goes through the SystemOfSystems overload, which returns an empty
		''' log, so this page adds no entry-level errors.
		''' </summary>
		Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
			Return Test(Me.SystemOfSystems)
		End Function
		Public Shared Function Test(sos As SystemOfSystems) As Log
			Return New Log
		End Function

		''' <summary>
		''' Chosen by overload when UpdateRowErrorIndicators binds the SOSConstraint grid; it wraps
		''' the result of CheckContributingConstraints for that constraint.
		''' </summary>
		Public Shared Function Test(c As SOSConstraint) As Log
			Return New Log(c.CheckContributingConstraints(Nothing))
		End Function
		Public Shared Function Test(c As ModelConstraint) As Log
			Return New Log
		End Function
		Public Shared Function Test(c As EchelonConstraint) As Log
			Return New Log
		End Function
		Public Sub New(sos As SystemOfSystems)
			MyBase.New(sos)
		End Sub
	End Class

	''' <summary>
	''' Shared factory, so a tester can be built without a form instance; GetSOSDataTester delegates
	''' to it.
	''' </summary>
	Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
		Return New MySOSDataTester(sos)
	End Function

	Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
		Return CreateSOSDataTester(sos)
	End Function

	''' <summary>
	''' Shared empty lists that a grid can be rebound to so it lets go of the SOS's own lists.
	''' </summary>
	Private Shared ReadOnly EMPTY_SOS_CON_SRC As New UIDObservableKeyedBindingList(Of SOSConstraint)
	Private Shared ReadOnly EMPTY_MOD_CON_SRC As New UIDObservableKeyedBindingList(Of ModelConstraint)
	Private Shared ReadOnly EMPTY_ECH_CON_SRC As New UIDObservableKeyedBindingList(Of EchelonConstraint)

	''' <summary>
	''' Each dictionary maps a grid column name to the tooltip text shown for it; _propDescs picks
	''' one per grid.
	''' </summary>
	Private Shared ReadOnly SOS_PROP_DESC As Common.Collections.IReadOnlyDictionary(Of String, String)
	Private Shared ReadOnly ECH_PROP_DESC As Common.Collections.IReadOnlyDictionary(Of String, String)
	Private Shared ReadOnly MOD_PROP_DESC As Common.Collections.IReadOnlyDictionary(Of String, String)

	''' <summary>
	''' Property descriptors used as keys when registering the string-ID comparers for the Model and
	''' Echelon columns.
	''' </summary>
	Private Shared ReadOnly MODEL_PROP As PropertyDescriptor =
		TypeDescriptor.GetProperties(GetType(ModelConstraint))("Model")
	Private Shared ReadOnly ECHELON_PROP As PropertyDescriptor =
		TypeDescriptor.GetProperties(GetType(EchelonConstraint))("Echelon")

	Private ReadOnly _scSortUndo As UndoableSort(Of SOSConstraint)
	''' <summary>
	''' Filled in BeforeSort with the list's prior order and completed in AfterSort with the new
	''' comparer, so the two events must come in pairs for the same sort.
	''' </summary>
	Private _mcSortUndo As UndoableSort(Of ModelConstraint)
	Private _ecSortUndo As UndoableSort(Of EchelonConstraint)

	''' <summary>
	''' Its total is set to the selected-row count when a check toggle starts (Space key or a
	''' mouse-down at the matching hit-test type), and each AfterEdit in the check column advances
	''' it.
	''' </summary>
	Private ReadOnly _opProg As New CountProgressStore(0, 0) ' Operation progress store
	Private _disabledStyle As CellStyle

	''' <summary>
	''' Looked up by grid_MouseMove through the grid that raised the event.
	''' </summary>
	Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(4)

	Shared Sub New()
		ECH_PROP_DESC = New Common.Collections.Dictionary(Of String, String)(7) From {
			{"StringID", "The name of the echelon constraint."},
			{"Echelon", "The name of the echelon that owns this constraint"}}
		SOS_PROP_DESC = New Common.Collections.Dictionary(Of String, String)(2) From {
			{"StringID", "The name of the system of systems constraint."},
			{"Notes", "Any user supplied notes associated with the constraint."}}
		MOD_PROP_DESC = New Common.Collections.Dictionary(Of String, String)(3) From {
			{"StringID", "The name of the model constraint."},
			{"Model", "The model to which the constraint belongs."},
			{"ModelQuantity", "The quantity of the model assigned to the system of systems."}}
	End Sub

#Region "Control Overrides"
	Protected Sub New()
		InitializeComponent()
	End Sub
	Public Sub New(sos As SystemOfSystems, parent As Form, utils As Utilities)
		MyBase.New(sos, parent, utils)

		InitializeComponent()

	End Sub

	Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
		errLog = MyBase.UpdateAllErrorIndicators(errLog)
		C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridSOSCons)
		C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridModCons)
		C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridEchCons)
		Return UpdateRowErrorIndicators(errLog)
	End Function
	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridSOSCons, True, False)
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridModCons, True, False)
		C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridEchCons, True, False)
	End Sub

	''' <summary>
	''' Steps run in order: styles, then the SOS grid binding, then the two form-built lists, then
	''' the check marks. UpdateModConChecks and UpdateEchConChecks read the SOS grid's selection, so
	''' that grid has to be bound first.
	''' </summary>
	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
		MyBase.OnLoad(e)

		AddHandler gridSOSCons.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
		AddHandler gridSOSCons.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
		AddHandler gridModCons.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
		AddHandler gridEchCons.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices

		_disabledStyle = gridModCons.Styles.Add("Disabled")
		_disabledStyle.BackColor = Color.LightGray
		' Model and quantity come from the owning model and the SOS, so their columns get the gray
		' style.
		gridModCons.Cols("Model").Style = _disabledStyle
		gridModCons.Cols("ModelQuantity").Style = _disabledStyle

		gridEchCons.Cols("Echelon").Style = _disabledStyle

		gridSOSCons.Cols("Notes").Style = gridSOSCons.Styles("NotesStyle")

		RebindSOSConGrid()

		' Create the model constraint DataTable and load the rows:
		Dim modConSrc As New UIDObservableKeyedBindingList(Of ModelConstraint)(threshold:=8,
		sortType:=SortType.Default)
		' Makes sorting by the Model column order rows with the models' string-ID comparer.
		modConSrc.RegisterComparer(MODEL_PROP, StringIdentifiedComparer(Of Model).INSTANCE)

		' Only constraints of models whose IsSelected is set are listed.
		For Each mod_ As Model In mySOS.OwnedModels
			If mod_.IsSelected Then
				For Each modCon As ModelConstraint In mod_.Constraints
					modConSrc.Add(modCon)
				Next
			End If
		Next

		gridModCons.DataSource = modConSrc
		' A sort moves rows, and check marks are cell values, so the handler rebuilds them.
		AddHandler modConSrc.SortApplied, AddressOf modConsList_SortApplied

		Dim echConSrc As New UIDObservableKeyedBindingList(Of EchelonConstraint)(threshold:=8,
		sortType:=SortType.Default)
		echConSrc.RegisterComparer(ECHELON_PROP, StringIdentifiedComparer(Of Echelon).INSTANCE)

		For Each ech As Echelon In mySOS.Subechelons
			For Each echCon As EchelonConstraint In ech.Constraints
				echConSrc.Add(echCon)
			Next
		Next

		gridEchCons.DataSource = echConSrc
		AddHandler echConSrc.SortApplied, AddressOf echConsList_SortApplied

		' Registers grids to trim pasted entries in StringID columns:
		C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridSOSCons, {"StringID"})

		_propDescs(gridModCons) = MOD_PROP_DESC
		_propDescs(gridEchCons) = ECH_PROP_DESC
		_propDescs(gridSOSCons) = SOS_PROP_DESC

		' Sets the initial check marks and editability for whatever SOS row is selected at load.
		UpdateModConChecks()
		ManageModConGrid()
		UpdateEchConChecks()
		ManageEchConGrid()
		gridModCons.AutoSizeCols()
		gridEchCons.AutoSizeCols()
		gridSOSCons.AutoSizeCols()
	End Sub
	''' <summary>
	''' Only the SOS grid needs rebinding: it is bound to mySOS.Constraints itself, while the other
	''' two grids hold lists this form created.
	''' </summary>
	Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
		' Clear external references for GC:
		C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSConstraint)(gridSOSCons, EMPTY_SOS_CON_SRC, EMPTY_SOS_CON_SRC,
				   AddressOf sosConsList_SortApplied)

		MyBase.OnFormClosed(e)
	End Sub

#Region "SOS Change"
	''' <summary>
	''' Wires per-item handlers for every SOS constraint, subechelon and owned model;
	''' RemoveSOSListeners must detach the same set so that no handler is left attached or added
	''' twice.
	''' </summary>
	Protected Overrides Sub AddSOSListeners()
		MyBase.AddSOSListeners()

		If Not mySOS Is Nothing Then

			For Each con As SOSConstraint In mySOS.Constraints
				AddSOSConstraintListeners(con)
			Next

			For Each ech As Echelon In mySOS.Subechelons
				AddEchelonListeners(ech)
			Next

			For Each mod_ As Model In mySOS.OwnedModels
				AddModelListeners(mod_)
			Next
		End If
	End Sub
	Protected Overrides Sub RemoveSOSListeners()
		MyBase.RemoveSOSListeners()

		If Not mySOS Is Nothing Then

			For Each con As SOSConstraint In mySOS.Constraints
				RemoveSOSConstraintListeners(con)
			Next

			For Each ech As Echelon In mySOS.Subechelons
				RemoveEchelonListeners(ech)
			Next

			For Each mod_ As Model In mySOS.OwnedModels
				RemoveModelListeners(mod_)
			Next
		End If
	End Sub

	''' <summary>
	''' Each UpdateRowErrors call uses the MySOSDataTester.Test overload that matches the generic
	''' type, and all three results are merged into one log.
	''' </summary>
	Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSConstraint)(gridSOSCons, AddressOf MySOSDataTester.Test, True, False))
		errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of ModelConstraint)(gridModCons, AddressOf MySOSDataTester.Test, True, False))
		errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of EchelonConstraint)(gridEchCons, AddressOf MySOSDataTester.Test, True, False))
		Return errLog
	End Function

	''' <summary>
	''' These casts work because OnLoad binds each grid to a list of the matching constraint type;
	''' anything added to or removed from the returned list shows up in the grid.
	''' </summary>
	Private Function GetSOSConGridDataSource() As Common.Collections.IList(Of SOSConstraint)
		Return CType(gridSOSCons.DataSource, Common.Collections.IList(Of SOSConstraint))
	End Function
	Private Function GetModConGridDataSource() As Common.Collections.IList(Of ModelConstraint)
		Return CType(gridModCons.DataSource, Common.Collections.IList(Of ModelConstraint))
	End Function
	Private Function GetEchConGridDataSource() As Common.Collections.IList(Of EchelonConstraint)
		Return CType(gridEchCons.DataSource, Common.Collections.IList(Of EchelonConstraint))
	End Function

	''' <summary>
	''' The new model's handlers are attached before its constraints are appended, and the checks
	''' are then refreshed so the new rows show the selected SOS constraint's associations.
	''' </summary>
	Private Sub mySOS_AddedOwnedModel(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedOwnedModel
		AddModelListeners(args.Item)
		Dim gridSrc = GetModConGridDataSource()
		' Add the new model constraints to the grid's data source list:
		For Each modCon In args.Item.Constraints
			gridSrc.Add(modCon)
		Next

		UpdateModConChecks()
	End Sub
	''' <summary>
	''' Detaches the model's handlers and takes each of its constraints out of the grid list.
	''' </summary>
	Private Sub mySOS_RemovedOwnedModel(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedOwnedModel
		RemoveModelListeners(args.Item)
		Dim gridSrc As Common.Collections.IList(Of ModelConstraint) = GetModConGridDataSource()
		' Remove the new model constraints to the grid's data source list:
		For Each modCon In args.Item.Constraints
			gridSrc.Remove(modCon)
		Next
	End Sub
	''' <summary>
	''' Same sequence as for an added model: attach handlers, append its constraints, refresh
	''' checks.
	''' </summary>
	Private Sub mySOS_AddedSubechelon(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.AddedSubechelon
		AddEchelonListeners(args.Item)
		Dim gridSrc = GetEchConGridDataSource()
		' Add the new echelon constraints to the grid's data source list:
		For Each echCon In args.Item.Constraints
			gridSrc.Add(echCon)
		Next

		UpdateEchConChecks()
	End Sub
	Private Sub mySOS_RemovedSubechelon(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.RemovedSubechelon
		RemoveEchelonListeners(args.Item)
		Dim gridSrc As Common.Collections.IList(Of EchelonConstraint) = GetEchConGridDataSource()
		' Remove the new echelon constraints to the grid's data source list:
		For Each echCon In args.Item.Constraints
			gridSrc.Remove(echCon)
		Next
	End Sub
#End Region

	''' <summary>
	''' Binds the grid to the SOS's own constraint list and hooks sosConsList_SortApplied to it.
	''' </summary>
	Private Sub RebindSOSConGrid()
		C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSConstraint)(gridSOSCons, mySOS.Constraints, EMPTY_SOS_CON_SRC,
				   AddressOf sosConsList_SortApplied)
	End Sub

	''' <summary>
	''' One handler serves all three grids; the description dictionary is chosen by the sending
	''' grid.
	''' </summary>
	Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSOSCons.MouseMove,
	gridModCons.MouseMove, gridEchCons.MouseMove
		Dim fromGrid = CType(sender, C1FlexGrid)
		C1Common.UtilFuncs.HandleAllToolTip(fromGrid, _propDescs(fromGrid), toolTip, 13, e, True, False, True, 8, True)
	End Sub

	''' <summary>
	''' Space toggles the checks of every selected row, so the counter is reset to that row count
	''' before the toggles arrive.
	''' </summary>
	Private Sub gridModCons_KeyDown(sender As Object, e As KeyEventArgs) Handles gridModCons.KeyDown, gridEchCons.KeyDown
		If e.KeyCode = Keys.Space Then
			Dim g = CType(sender, C1FlexGrid)
			_opProg.Reset(C1Common.FlexGrid.UtilFuncs.SelectedRowCount(g, False), 0)
			e.Handled = True
		End If
	End Sub

#Region "SOS"
	''' <summary>
	''' Sorting SOS constraints changes no associations, so it only flags that checks are needed.
	''' </summary>
	Private Sub sosConsList_SortApplied(ByVal who As ISortable(Of SOSConstraint), ByVal args As EventArgs)
		Me.NeedsChecks() = True
	End Sub
#End Region

#Region "SOS Constraints"

	''' <summary>
	''' Cancelled StringID or Notes edits go to one generic handler, and any change to either
	''' contributing collection pushes an undo pack and may refresh checks.
	''' </summary>
	Private Sub AddSOSConstraintListeners(ByVal con As SOSConstraint)
		If Not con Is Nothing Then
			AddHandler con.ChangeStringIDCanceled, AddressOf con_ChangePropCanceled
			AddHandler con.ChangeNotesCanceled, AddressOf con_ChangePropCanceled
			AddHandler con.ChangedStringID, AddressOf entity_ChangedProp_ForAll
			AddHandler con.ChangedNotes, AddressOf entity_ChangedProp_ForAll

			AddHandler con.AddedContributingModelConstraint, AddressOf con_ChangedContributingModelConstraints
			AddHandler con.RemovedContributingModelConstraint, AddressOf con_ChangedContributingModelConstraints
			AddHandler con.AddedContributingEchelonConstraint, AddressOf con_ChangedContributingEchelonConstraints
			AddHandler con.RemovedContributingEchelonConstraint, AddressOf con_ChangedContributingEchelonConstraints
		End If
	End Sub
	Private Sub RemoveSOSConstraintListeners(ByVal con As SOSConstraint)
		If Not con Is Nothing Then

			RemoveHandler con.ChangeStringIDCanceled, AddressOf con_ChangePropCanceled
			RemoveHandler con.ChangeNotesCanceled, AddressOf con_ChangePropCanceled
			RemoveHandler con.ChangedStringID, AddressOf entity_ChangedProp_ForAll
			RemoveHandler con.ChangedNotes, AddressOf entity_ChangedProp_ForAll

			RemoveHandler con.AddedContributingModelConstraint, AddressOf con_ChangedContributingModelConstraints
			RemoveHandler con.RemovedContributingModelConstraint, AddressOf con_ChangedContributingModelConstraints
			RemoveHandler con.AddedContributingEchelonConstraint, AddressOf con_ChangedContributingEchelonConstraints
			RemoveHandler con.RemovedContributingEchelonConstraint, AddressOf con_ChangedContributingEchelonConstraints
		End If
	End Sub

	Private Sub AddModelListeners(ByVal m As Model)
		If Not m Is Nothing Then
			AddHandler m.AddedConstraint, AddressOf model_AddedConstraint
			AddHandler m.RemovedConstraint, AddressOf model_RemovedConstraint
		End If
	End Sub
	Private Sub RemoveModelListeners(ByVal m As Model)
		If Not m Is Nothing Then
			RemoveHandler m.AddedConstraint, AddressOf model_AddedConstraint
			RemoveHandler m.RemovedConstraint, AddressOf model_RemovedConstraint
		End If
	End Sub
	Private Sub AddEchelonListeners(ByVal m As Echelon)
		If Not m Is Nothing Then
			AddHandler m.AddedConstraint, AddressOf echelon_AddedConstraint
			AddHandler m.RemovedConstraint, AddressOf echelon_RemovedConstraint
		End If
	End Sub
	Private Sub RemoveEchelonListeners(ByVal m As Echelon)
		If Not m Is Nothing Then
			RemoveHandler m.AddedConstraint, AddressOf echelon_AddedConstraint
			RemoveHandler m.RemovedConstraint, AddressOf echelon_RemovedConstraint
		End If
	End Sub


	''' <summary>
	''' Generic, so it can serve the cancel events of properties of any value type.
	''' </summary>
	Private Sub con_ChangePropCanceled(Of T, VT)(ByVal who As T, ByVal args As ModifyValueCanceledEventArgs(Of VT))
		' Display problem to user:
		DisplayCancellationReasons(args, True)
	End Sub

	''' <summary>
	''' Maps a grid row index to the constraint bound to that row.
	''' </summary>
	Private Function GetModCon(ByVal ofRow As Int32) As ModelConstraint
		Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelConstraint)(gridModCons, ofRow)
	End Function
	Private Function GetEchCon(ByVal ofRow As Int32) As EchelonConstraint
		Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of EchelonConstraint)(gridEchCons, ofRow)
	End Function
	Private Function GetSOSCon(ByVal ofRow As Int32) As SOSConstraint
		Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSConstraint)(gridSOSCons, ofRow)
	End Function


	''' <summary>
	''' Applies to every selected SOS row; the ContainsKey test leaves rows that already hold the
	''' constraint unchanged, so its GUID key is never added twice.
	''' </summary>
	Private Sub CreateAllAssociations(ByVal modCon As ModelConstraint)
		' Create associations in all selected cons:
		For Each selRow In C1Common.FlexGrid.UtilFuncs.SelectedRows(gridSOSCons, False)
			Dim sc As IKeyedCollectionWithUndo(Of Guid, ModelConstraint) =
			GetSOSCon(selRow.Index).ContributingModelConstraints

			If Not sc.ContainsKey(modCon.GUID) Then sc.Add(modCon)
		Next
	End Sub
	''' <summary>
	''' Mirrors CreateAllAssociations: only rows that hold the constraint's GUID have it removed.
	''' </summary>
	Private Sub BreakAllAssociations(ByVal modCon As ModelConstraint)
		' Break associations in all selected cons:
		For Each selRow In C1Common.FlexGrid.UtilFuncs.SelectedRows(gridSOSCons, False)
			Dim sc As IKeyedCollectionWithUndo(Of Guid, ModelConstraint) =
			GetSOSCon(selRow.Index).ContributingModelConstraints

			If sc.ContainsKey(modCon.GUID) Then sc.Remove(modCon)
		Next
	End Sub
	Private Sub CreateAllAssociations(ByVal echCon As EchelonConstraint)
		' Create associations in all selected cons:
		For Each selRow In C1Common.FlexGrid.UtilFuncs.SelectedRows(gridSOSCons, False)
			Dim sc As IKeyedCollectionWithUndo(Of Guid, EchelonConstraint) =
			GetSOSCon(selRow.Index).ContributingEchelonConstraints

			If Not sc.ContainsKey(echCon.GUID) Then sc.Add(echCon)
		Next
	End Sub
	Private Sub BreakAllAssociations(ByVal echCon As EchelonConstraint)
		' Break associations in all selected cons:
		For Each selRow In C1Common.FlexGrid.UtilFuncs.SelectedRows(gridSOSCons, False)
			Dim sc As IKeyedCollectionWithUndo(Of Guid, EchelonConstraint) =
			GetSOSCon(selRow.Index).ContributingEchelonConstraints

			If sc.ContainsKey(echCon.GUID) Then sc.Remove(echCon)
		Next
	End Sub

	''' <summary>
	''' Each add or remove is pushed as its own undo pack. Check marks are rebuilt only when the
	''' counter reports done, so rows still waiting in a multi-row toggle are not overwritten
	''' partway through.
	''' </summary>
	Private Sub con_ChangedContributingModelConstraints(ByVal who As SOSConstraint,
			ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
		If _opProg.IsDone Then UpdateModConChecks()
		Me.NeedsChecks() = True
		undoStack.Push(args.UndoPack)

	End Sub
	Private Sub con_ChangedContributingEchelonConstraints(ByVal who As SOSConstraint,
			ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
		If _opProg.IsDone Then UpdateEchConChecks()
		Me.NeedsChecks() = True
		undoStack.Push(args.UndoPack)
	End Sub
	''' <summary>
	''' The constraint is appended to the grid list and then the checks are refreshed, so the new
	''' row shows whether the selected SOS constraint already uses it.
	''' </summary>
	Private Sub model_AddedConstraint(ByVal who As Model,
						ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
		GetModConGridDataSource().Add(args.Item)

		UpdateModConChecks()

		Me.NeedsChecks() = True
	End Sub
	''' <summary>
	''' Only the row is removed; the remaining rows' checks are left as they are.
	''' </summary>
	Private Sub model_RemovedConstraint(ByVal who As Model,
						ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
		GetModConGridDataSource().Remove(args.Item)
		Me.NeedsChecks() = True
	End Sub

	Private Sub echelon_AddedConstraint(ByVal who As Echelon,
						ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
		GetEchConGridDataSource().Add(args.Item)

		UpdateEchConChecks()

		Me.NeedsChecks() = True
	End Sub
	Private Sub echelon_RemovedConstraint(ByVal who As Echelon,
						ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
		GetEchConGridDataSource().Remove(args.Item)
		Me.NeedsChecks() = True
	End Sub

	''' <summary>
	''' Returns Nothing unless exactly one SOS row is selected; the cursor row then names that
	''' constraint.
	''' </summary>
	Private Function GetSelectedSOSCon() As SOSConstraint
		If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSOSCons, False) <> 1 Then Return Nothing
		Return GetSOSCon(gridSOSCons.Row)
	End Function
	Private Function GetSelectedModCon() As ModelConstraint
		If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridModCons, False) <> 1 Then Return Nothing
		Return GetModCon(gridModCons.Row)
	End Function
	Private Function GetSelectedEchCon() As EchelonConstraint
		If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridEchCons, False) <> 1 Then Return Nothing
		Return GetEchCon(gridEchCons.Row)
	End Function

	''' <summary>
	''' Starts at Rows.Fixed so the header rows keep their content.
	''' </summary>
	Private Sub ClearConChecks(ByVal fromGrid As C1FlexGrid)
		With fromGrid
			Dim checkCol As Int32 = .Cols("StringID").Index
			For row As Int32 = .Rows.Fixed To .Rows.Count - 1
				.SetCellCheck(row, checkCol, CheckEnum.Unchecked)
			Next
		End With
	End Sub
#End Region

#Region "Model Constraints"
	''' <summary>
	''' Records the list's order before the sort, with the column caption in the undo description.
	''' </summary>
	Private Sub gridModCons_BeforeSort(ByVal sender As System.Object, ByVal e As SortColEventArgs) Handles gridModCons.BeforeSort
		Dim srcList = TryCast(gridModCons.DataSource, ISortable(Of ModelConstraint))
		If Not srcList Is Nothing Then _
			_mcSortUndo = New UndoableSort(Of ModelConstraint)(srcList, "Sort contributing model constraints list by """ _
			& gridModCons.Cols(e.Col).Caption & """")
	End Sub
	''' <summary>
	''' Stores the comparer the sort produced and pushes the completed undo step.
	''' </summary>
	Private Sub gridModCons_AfterSort(ByVal sender As System.Object, ByVal e As SortColEventArgs) Handles gridModCons.AfterSort
		Dim srcList = TryCast(gridModCons.DataSource, ISortable(Of ModelConstraint))
		If Not srcList Is Nothing Then
			_mcSortUndo.NewComparer = srcList.Comparer
			undoStack.Push(_mcSortUndo)
		End If
	End Sub
	Private Sub modConsList_SortApplied(ByVal who As ISortable(Of ModelConstraint), ByVal args As EventArgs)
		UpdateModConChecks()
		Me.NeedsChecks() = True
	End Sub
	Private Sub gridEchCons_BeforeSort(ByVal sender As System.Object, ByVal e As SortColEventArgs) Handles gridEchCons.BeforeSort
		Dim srcList = TryCast(gridEchCons.DataSource, ISortable(Of EchelonConstraint))
		If Not srcList Is Nothing Then _
			_ecSortUndo = New UndoableSort(Of EchelonConstraint)(srcList, "Sort contributing echelon constraints list by """ _
			& gridEchCons.Cols(e.Col).Caption & """")
	End Sub
	Private Sub gridEchCons_AfterSort(ByVal sender As System.Object, ByVal e As SortColEventArgs) Handles gridEchCons.AfterSort
		Dim srcList = TryCast(gridEchCons.DataSource, ISortable(Of EchelonConstraint))
		If Not srcList Is Nothing Then
			_ecSortUndo.NewComparer = srcList.Comparer
			undoStack.Push(_ecSortUndo)
		End If
	End Sub

	Private Sub echConsList_SortApplied(ByVal who As ISortable(Of EchelonConstraint), ByVal args As EventArgs)
		UpdateEchConChecks()
		Me.NeedsChecks() = True
	End Sub

	''' <summary>
	''' Clears first, so with no single SOS selection every box ends up unchecked. Otherwise each
	''' row is checked by GUID lookup: if the selected SOS constraint holds A and C and the rows are
	''' A, B, C, then A and C are checked and B is not.
	''' </summary>
	Private Sub UpdateModConChecks()
		ClearConChecks(gridModCons)
		Dim selCon As SOSConstraint = GetSelectedSOSCon()
		If selCon Is Nothing Then Exit Sub
		With gridModCons
			Dim checkCol As Int32 = .Cols("StringID").Index
			Dim checkConCol = selCon.ContributingModelConstraints
			For i As Int32 = .Rows.Fixed To .Rows.Count - 1
				Dim checkModCon As ModelConstraint = GetModCon(i)
				Dim v As CheckEnum = If(checkConCol.ContainsKey(checkModCon.GUID), CheckEnum.Checked, CheckEnum.Unchecked)
				.SetCellCheck(i, checkCol, v)
			Next
		End With
	End Sub
	''' <summary>
	''' Same procedure as UpdateModConChecks, using the echelon grid and
	''' ContributingEchelonConstraints.
	''' </summary>
	Private Sub UpdateEchConChecks()
		ClearConChecks(gridEchCons)
		Dim selCon As SOSConstraint = GetSelectedSOSCon()
		If selCon Is Nothing Then Exit Sub

		With gridEchCons
			Dim checkCol As Int32 = .Cols("StringID").Index
			Dim checkConCol = selCon.ContributingEchelonConstraints
			For i As Int32 = .Rows.Fixed To .Rows.Count - 1
				Dim checkEchCon As EchelonConstraint = GetEchCon(i)
				Dim v As CheckEnum = If(checkConCol.ContainsKey(checkEchCon.GUID), CheckEnum.Checked, CheckEnum.Unchecked)
				.SetCellCheck(i, checkCol, v)
			Next
		End With
	End Sub

	''' <summary>
	''' Editability depends on the SOS grid's selection count, not on the grid passed in. Check
	''' boxes can be edited only when exactly one SOS constraint is selected; otherwise the grid is
	''' grayed out and loses its cursor row.
	''' </summary>
	Private Sub ManageConGrid(ByVal grid As C1FlexGrid)
		Dim selCount As Int32 = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSOSCons, False)
		With grid
			If selCount <> 1 Then
				.Cols("StringID").AllowEditing = False
				.Row = -1 ' Remove focus
				.ForeColor = Drawing.Color.Gray
			Else
				.Cols("StringID").AllowEditing = True
				.ForeColor = Drawing.Color.Black
			End If
		End With
	End Sub

	Private Sub ManageModConGrid()
		ManageConGrid(gridModCons)
	End Sub
	Private Sub ManageEchConGrid()
		ManageConGrid(gridEchCons)

	End Sub
#End Region

#Region "Handlers - Check"


	''' <summary>
	''' At the hit-test type tested here, the counter is reset to the number of selected rows in the
	''' clicked grid, just as for the Space key.
	''' </summary>
	Private Sub gridCons_BeforeMouseDown(ByVal sender As Object, ByVal e As BeforeMouseDownEventArgs) Handles gridModCons.BeforeMouseDown,
	gridEchCons.BeforeMouseDown
		Dim fromGrid = CType(sender, C1FlexGrid)
		If fromGrid.HitTest(e.X, e.Y).Type = CType(8, HitTestTypeEnum) Then
			Dim opCount = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False)
			_opProg.Reset(opCount, 0)
		End If
	End Sub

	''' <summary>
	''' A new SOS selection changes which associations the check boxes show and whether they can be
	''' edited.
	''' </summary>
	Private Sub gridSOSCons_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridSOSCons.SelChange
		UpdateModConChecks()
		UpdateEchConChecks()
		ManageModConGrid()
		ManageEchConGrid()
	End Sub

	''' <summary>
	''' The counter is advanced and, on the last row of a batch, reset before the association
	''' changes, so the change handlers see the finished state and rebuild the checks once. For
	''' example, three selected rows set the total to 3, and the third edit completes the count.
	''' </summary>
	Private Sub gridModCons_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridModCons.AfterEdit
		Dim checkCol As Int32 = gridModCons.Cols("StringID").Index
		If Not e.Col = checkCol Then Exit Sub ' We deal only with the check box column

		_opProg.Current += 1

		If _opProg.IsDone Then
			_opProg.Reset(0, 0)
		End If

		' The new check state decides whether the row's constraint is linked to or unlinked from
		' the selected SOS constraints.
		If gridModCons.GetCellCheck(e.Row, checkCol) = CheckEnum.Checked Then
			CreateAllAssociations(GetModCon(e.Row))
		Else
			BreakAllAssociations(GetModCon(e.Row))
		End If

	End Sub

	''' <summary>
	''' ModelQuantity is not stored on the constraint; the SOS works it out for the row's model each
	''' time the cell is drawn.
	''' </summary>
	Private Sub gridModCons_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModCons.GetUnboundValue
		If e.Col = gridModCons.Cols("ModelQuantity").Index Then
			e.Value = mySOS.OwnedModelQuantity(GetModCon(e.Row).Model)
		End If

	End Sub
	''' <summary>
	''' The echelon path is read from the row's echelon rather than stored in the list.
	''' </summary>
	Private Sub gridEchCons_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridEchCons.GetUnboundValue
		If e.Col = gridEchCons.Cols("EchelonFullPath").Index Then
			e.Value = GetEchCon(e.Row).Echelon.FullPath
		End If

	End Sub
	''' <summary>
	''' Same counting and link or unlink logic as gridModCons_AfterEdit, applied to echelon
	''' constraints.
	''' </summary>
	Private Sub gridEchCons_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridEchCons.AfterEdit
		Dim checkCol As Int32 = gridEchCons.Cols("StringID").Index
		If Not e.Col = checkCol Then Exit Sub ' We deal only with the check box column

		_opProg.Current += 1

		If _opProg.IsDone Then
			_opProg.Reset(0, 0)
		End If

		If gridEchCons.GetCellCheck(e.Row, checkCol) = CheckEnum.Checked Then
			CreateAllAssociations(GetEchCon(e.Row))
		Else
			BreakAllAssociations(GetEchCon(e.Row))
		End If

	End Sub
#End Region

#End Region
End Class
