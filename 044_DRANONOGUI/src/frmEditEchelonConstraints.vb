' Drives the editor for one echelon's constraints, with four grids: predefined and user-defined
' constraints of the echelon, plus the constraints of its selected owned models and of its
' subechelons. Whichever main grid last had focus or a selection change is held in _currGrid. When
' exactly one constraint is selected there, the check column of each subordinate grid shows which
' model or subechelon constraints contribute to it, and toggling a check adds or removes that link
' on every selected row. Event handlers on the echelon, its models, subechelons and constraints
' keep the bound lists, checks and undo stack in step with the model. _opProg counts bulk adds,
' deletes and check edits so per-item selection and check refreshes can be held back until the
' batch is done.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Identified.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI

Public Class frmEditEchelonConstraints
	Inherits TMOEchelonForm

	''' <summary>
	''' Pipe-separated list of every EvaluationModeEnum name, built once by the shared constructor
	''' and used as the grids' combo list; with two modes A and B it reads "A|B|".
	''' </summary>
	Private Shared ReadOnly EVAL_MODE_COMBO_STR As String

	''' <summary>
	''' Shared message managers used by DisplayCancellationReasons when the echelon cancels a
	''' removal or an addition; they differ only in their title text.
	''' </summary>
	Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(LogMessageManager.Style.OK, _
																	 New Size(500, 125), _
																	 Nothing, "", "", -1, True, False, _
																	 "Deletion Failed")
	Protected Shared ReadOnly MMAddFailed As New LogMessageManager(LogMessageManager.Style.OK, _
																   New Size(500, 125), _
																   Nothing, "", "", -1, True, False, _
																   "Addition Failed")

	''' <summary>
	''' Column tooltip texts keyed by bound property name; the same table serves both main grids,
	''' and conGrid_MouseMove picks the table for a grid through _propDescs.
	''' </summary>
	Private Shared ReadOnly ECH_PROP_DESC As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(8) From
																					{
																						{"StringID", "The name of the constraint."},
																						{"Units", "The units that describe the value of this constraint."},
																						{"ImprovementType", "The direction of improvement for the constraint."},
																						{"UseSingleValueResponse", "Whether or not to use the single value response in optimization."},
																						{"UsePeriodResponses", "Whether or not to use per-period responses in optimization."},
																						{"UseCumulativeResponses", "Whether or not to use cumulative responses in optimization."},
																						{"EvaluationMode", "The method by which this constraint will be evaluated."},
																						{"Notes", "Any user supplied notes associated with the constraint."}
																					}
	Private Shared ReadOnly SUBECH_PROP_DESC As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(2) From
																					{
																						{"StringID", "The name of the sub-echelon constraint."},
																						{"Echelon", "The sub-echelon to which the constraint belongs."}
																					}
	Private Shared ReadOnly MOD_PROP_DESC As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(3) From
																					{
																						{"StringID", "The name of the model constraint."},
																						{"Model", "The model to which the constraint belongs."},
																						{"ModelQuantity", "The quantity of the model assigned to the system of systems."}
																					}
	''' <summary>
	''' Property descriptors that OnLoad passes to RegisterComparer, so sorting the model or
	''' subechelon column compares the referenced objects with StringIdentifiedComparer.
	''' </summary>
	Private Shared ReadOnly MODEL_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(ModelConstraint))("Model")
	Private Shared ReadOnly ECHELON_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(EchelonConstraint))("Echelon")

	''' <summary>
	''' Shared empty list used to unbind the main grids before their echelon changes or the form
	''' closes, forcing a full reload when they are bound again.
	''' </summary>
	Private Shared ReadOnly EMPTY_ECH_CON_SRC As New UIDObservableKeyedBindingList(Of EchelonConstraint)()

	''' <summary>
	''' Number of user-defined constraints created per add click; txtNum2Add_Validating keeps it
	''' between 1 and 5000.
	''' </summary>
	Private _num2Add As Integer = 1
	''' <summary>
	''' True while Ctrl is held down in the user-defined grid; a mouse press in that state starts a
	''' drag of the selected rows.
	''' </summary>
	Private _inDragMode As Boolean = False
	''' <summary>
	''' Pending sort undo entries: each BeforeSort handler creates one and the matching AfterSort
	''' handler completes it and pushes it. Reloading a grid disables and drops the entry because
	''' the list it refers to has been refilled.
	''' </summary>
	Private _mcSortUndo As UndoableSort(Of ModelConstraint)
	Private _ecSortUndo As UndoableSort(Of EchelonConstraint)
	Private _scSortUndo As UndoableSort(Of EchelonConstraint)
	''' <summary>
	''' Progress counter for batch operations. It is reset to (n, 0) before n items are processed
	''' and incremented per item, and handlers check IsDone to skip per-item grid selection and
	''' check refreshes until the batch finishes.
	''' </summary>
	Private ReadOnly _opProg As New CountProgressStore(0, 0)

	Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle
	''' <summary>
	''' Maps each of the four grids to its tooltip table; filled in OnLoad, and every grid that
	''' raises MouseMove must have an entry.
	''' </summary>
	Private ReadOnly _propDescs As New Dictionary(Of C1FlexGrid, IReadOnlyDictionary(Of String, String))(4)
	''' <summary>
	''' Non-null only while the response data dialog is open, so a removal of its constraint can
	''' dismiss it.
	''' </summary>
	Private _editForm As frmEditDiscreteResponseData
	''' <summary>
	''' The constraint whose listeners are detached while the response data dialog shows it; it
	''' follows the dialog as it moves between constraints.
	''' </summary>
	Private _editCon As EchelonConstraint
	''' <summary>
	''' Main grid (predefined or user-defined) that last gained focus or changed selection; Nothing
	''' until then, which leaves all subordinate checks cleared.
	''' </summary>
	Private _currGrid As C1FlexGrid = Nothing

	Shared Sub New()
		' Appends each enum name plus a separator, so the string always ends with "|".
		For Each mode As Object In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
			EVAL_MODE_COMBO_STR &= mode.ToString() & "|"
		Next
	End Sub

	Protected Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Public Sub New(ech As Echelon, parent As System.Windows.Forms.Form, utils As TMOForm.Utilities)
		MyBase.New(ech, parent, utils)
		InitializeComponent()
	End Sub

	''' <summary>
	''' Swapping the echelon must rebuild all four grids, since the bound lists belong to the old
	''' echelon.
	''' </summary>
	Public Overrides Property Echelon As Echelon
		Get
			Return MyBase.Echelon
		End Get
		Set(value As Echelon)

			' Have to unbind before changing the echelon object that's
			' bound to in order to force a reload since the objects don't
			' change when the source changes
			gridUserDefCons.RebindGrid(EMPTY_ECH_CON_SRC, EMPTY_ECH_CON_SRC, AddressOf echConsList_SortApplied)
			gridPreDefCons.RebindGrid(EMPTY_ECH_CON_SRC, EMPTY_ECH_CON_SRC, AddressOf echConsList_SortApplied)

			' The base setter is expected to move the echelon listeners to the new echelon before
			' the grids are rebuilt below.
			MyBase.Echelon = value

			RebindPreDefConGrid()
			RebindUserDefConGrid()

			' These reloads read the new echelon's subechelons and owned models, so they must run
			' after the base setter.
			ReloadSubEchConGrid()
			ReloadSubModConGrid()

			gridModCons.AutoSizeCols()
			gridSubechCons.AutoSizeCols()

			ManageDeleteUserDefConsButton()
			ManageDeletePreDefConsButton()
			ManageEditUserDefRespDataButton()
			ManageEditPreDefRespDataButton()
			' Checks depend on both the refilled subordinate lists and the current selection, so
			' they are recomputed last.
			UpdateModConChecks()
			UpdateSubechConChecks()
		End Set
	End Property

	''' <summary>
	''' Returns the tester for this page; its TestEntry delegates to the echelon's CheckConstraints.
	''' </summary>
	Public Shared Function CreateEchelonDataTester(ech As Echelon) As EchelonDataTester
		Return New MyEchelonDataTester(ech)
	End Function

	Public Overrides Function GetEchelonDataTester(ech As Echelon) As EchelonDataTester
		Return CreateEchelonDataTester(ech)
	End Function

	Private Class MyEchelonDataTester
		Inherits EchelonDataTester

		Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
			' Checks every constraint of the tester's echelon at once; the wizard entry and
			' manager are not used.
			Return Test(Echelon, Nothing)
		End Function

		Public Overloads Shared Function Test(ech As Echelon, Optional errLog As Log = Nothing) As Log
			Return ech.CheckConstraints(errLog)
		End Function

		''' <summary>
		''' Per-row test used for grid error markers and the "Show All Messages" menu item; reports
		''' the constraint's own usability problems.
		''' </summary>
		Public Overloads Shared Function Test(c As EchelonConstraint) As Log
			Return c.VerifyUsability(Nothing)
		End Function

        ''' <summary>
        ''' Model constraint rows get a new, empty log from this overload.
        ''' </summary>
        Public Overloads Shared Function Test(c As ModelConstraint) As Log
            Return New Log()
        End Function

        Public Sub New(ech As Echelon)
            MyBase.New(ech)
        End Sub
	End Class


	''' <summary>
	''' Setup order matters: grids must be bound to their lists before the Reload methods run,
	''' because those methods cast DataSource and refill it in place.
	''' </summary>
	Protected Overrides Sub OnLoad(e As System.EventArgs)
		MyBase.OnLoad(e)

		' Shared gray style marks the model, multiplicity and subechelon columns as read-only
		' display.
		_disabledStyle = gridModCons.Styles.Add("Disabled")
		_disabledStyle.BackColor = Color.LightGray
		gridModCons.Cols("Model").Style = _disabledStyle
		gridModCons.Cols("Multiplicity").Style = _disabledStyle
		gridSubechCons.Cols("Echelon").Style = _disabledStyle

		' Notes cell buttons open the notes editor; StringID cell buttons are handled separately
		' and open the response data editor.
		AddHandler gridPreDefCons.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridPreDefCons, True, True)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridUserDefCons, True, True)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridModCons, True, True)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSubechCons, True, True)

		AddHandler gridUserDefCons.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
		gridPreDefCons.Cols("Notes").Style = gridPreDefCons.Styles("NotesStyle")
		gridUserDefCons.Cols("Notes").Style = gridUserDefCons.Styles("NotesStyle")

		' One menu item per constraint prototype; cmAddBtnItems_Opening later disables items whose
		' name is already used.
		For Each proto As Echelon.ConstraintPrototype In DRANONO.Echelon.ConstraintPrototypes
			Dim m As New StringIDToolStripMenuItem(Of Echelon.ConstraintPrototype)(proto)
			cmAddBtnItems.Items.Add(m)
			AddHandler m.Click, AddressOf conProtoMenuItem_Click
		Next

		' Improvement type is shown through a data map of enum names, while evaluation mode uses
		' the pipe-separated combo list.
		gridPreDefCons.Cols("ImprovementType").DataMap = GetEnumDataMap(Of ImprovementType)("Name")
		gridUserDefCons.Cols("ImprovementType").DataMap = GetEnumDataMap(Of ImprovementType)("Name")

		gridUserDefCons.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR
		gridPreDefCons.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR

        ' Subordinate grids own their lists, created here with stable sorting so equal keys keep
        ' their order; the Reload methods only clear and refill them.
        Dim mobl As New UIDObservableKeyedBindingList(Of ModelConstraint)(8, SortType.Stable)
        mobl.RegisterComparer(MODEL_PROP, StringIdentifiedComparer(Of Model).INSTANCE)
        gridModCons.RebindGrid(mobl, Nothing, AddressOf modConsList_SortApplied)

	    ' Fills the list just bound; the column widths are then fitted to the loaded content.
	    ReloadSubModConGrid()
	    gridModCons.AutoSizeCols()

	    Dim subechobl As New UIDObservableKeyedBindingList(Of EchelonConstraint)(8, SortType.Stable)
	    subechobl.RegisterComparer(ECHELON_PROP, StringIdentifiedComparer(Of Echelon).INSTANCE)
	    gridSubechCons.RebindGrid(subechobl, Nothing, AddressOf subEchConsList_SortApplied)
	    ReloadSubEchConGrid()
	    gridSubechCons.AutoSizeCols()

	    RebindPreDefConGrid()
	    RebindUserDefConGrid()

	    ' Trims text pasted into the two editable constraint grids.
	    RegisterGridForTrimOnPaste(gridPreDefCons)
	    RegisterGridForTrimOnPaste(gridUserDefCons)

		txtNum2Add.Text = _num2Add.ToString()

		_propDescs(gridUserDefCons) = ECH_PROP_DESC
		_propDescs(gridPreDefCons) = ECH_PROP_DESC
		_propDescs(gridSubechCons) = SUBECH_PROP_DESC
		_propDescs(gridModCons) = MOD_PROP_DESC

		' Focus starts on user-defined constraints when that grid has data rows beyond the header,
		' otherwise on predefined ones; focusing also sets _currGrid through gridCons_GotFocus.
		If gridUserDefCons.Rows.Count > gridUserDefCons.Rows.Fixed Then
			gridUserDefCons.Focus()
		Else
			gridPreDefCons.Focus()
		End If

		UpdateModConChecks()
		UpdateSubechConChecks()

		ManageModConGrid()
		ManageSubechConGrid()
		ManageDeleteUserDefConsButton()
		ManageDeletePreDefConsButton()
		ManageEditUserDefRespDataButton()
		ManageEditPreDefRespDataButton()
	End Sub

	''' <summary>
	''' Listeners are removed first so that unbinding the grids raises no handler work against the
	''' echelon.
	''' </summary>
	Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
		RemoveAllEchelonConstraintListeners()
		RemoveAllModelListeners()
	    RemoveAllSubechelonListeners()
		gridUserDefCons.RebindGrid(EMPTY_ECH_CON_SRC, EMPTY_ECH_CON_SRC, AddressOf echConsList_SortApplied)
		gridModCons.RebindGrid(Of ModelConstraint)(Nothing, Nothing, AddressOf modConsList_SortApplied)
		gridSubechCons.RebindGrid(Of EchelonConstraint)(Nothing, Nothing, AddressOf subEchConsList_SortApplied)
		' Disabling pending sort undo entries keeps them from acting on grids that are no longer
		' bound.
		If _mcSortUndo IsNot Nothing Then _mcSortUndo.Disabled = True
		If _ecSortUndo IsNot Nothing Then _ecSortUndo.Disabled = True
		MyBase.OnFormClosed(e)
	End Sub

	''' <summary>
	''' Besides the base checks, refreshes the response data button icons and the row error markers
	''' of both main grids.
	''' </summary>
	Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
		errLog = MyBase.UpdateAllErrorIndicators(errLog)
		gridModCons.AutosizeFixedColumns()
		ManageEditUserDefRespDataButton()
		ManageEditPreDefRespDataButton()
		UpdateRowErrorIndicators(gridUserDefCons, Nothing)
		UpdateRowErrorIndicators(gridPreDefCons, Nothing)
		Return errLog
	End Function

	''' <summary>
	''' Mirrors UpdateAllErrorIndicators: buttons lose their icons and row errors are cleared in
	''' both main grids.
	''' </summary>
	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()
		ManageEditUserDefRespDataButton()
		ManageEditPreDefRespDataButton()
		gridUserDefCons.ClearRowErrors(True, False)
		gridPreDefCons.ClearRowErrors(True, False)
	End Sub

	''' <summary>
	''' Registers handlers on subechelons, on each echelon constraint and on each owned model, in
	''' addition to the base echelon handlers.
	''' </summary>
	Protected Overrides Sub AddEchelonListeners()
		MyBase.AddEchelonListeners()
		AddAllSubechelonListeners()
		AddAllEchelonConstraintListeners()
		AddAllModelListeners()
	End Sub

	Protected Overrides Sub RemoveEchelonListeners()
		MyBase.RemoveEchelonListeners()
		RemoveAllSubechelonListeners()
		RemoveAllEchelonConstraintListeners()
		RemoveAllModelListeners()
	End Sub

	''' <summary>
	''' Refills the model constraint list with the constraints of every owned model whose IsSelected
	''' is true; unselected models contribute no rows.
	''' </summary>
	Private Sub ReloadSubModConGrid()
		gridModCons.BeginUpdate()
		Try
			' Requires gridModCons to be bound to the list OnLoad created; the list is reused, not
			' replaced.
			Dim mcl As UIDObservableKeyedBindingList(Of ModelConstraint) = GetModConGridDataSource()
			mcl.Clear()
			For Each mod_i As Model In myEchelon.OwnedModels
				If mod_i.IsSelected Then
					For Each mc As ModelConstraint In mod_i.Constraints
						mcl.Add(mc)
						' Subordinate constraints only get Units change handling.
						AddModelConstraintListeners(mc)
					Next
				End If
			Next
			' The refilled list no longer matches the state the pending sort undo captured, so
			' that entry is disabled and dropped.
			If _mcSortUndo IsNot Nothing Then
				_mcSortUndo.Disabled = True
				_mcSortUndo = Nothing
			End If
		Finally
			gridModCons.EndUpdate()
		End Try
	End Sub

	''' <summary>
	''' Same as ReloadSubModConGrid but over every subechelon's constraints, with no selection
	''' filter.
	''' </summary>
	Private Sub ReloadSubEchConGrid()
		gridSubechCons.BeginUpdate()
		Try
			Dim ecl As UIDObservableKeyedBindingList(Of EchelonConstraint) = GetSubechConGridDataSource()
			ecl.Clear()
			For Each ech_i As Echelon In myEchelon.Subechelons
				For Each echCon As EchelonConstraint In ech_i.Constraints
					ecl.Add(echCon)
					AddSubechConstraintListeners(echCon)
				Next
			Next
			If _ecSortUndo IsNot Nothing Then
				_ecSortUndo.Disabled = True
				_ecSortUndo = Nothing
			End If
		Finally
			gridSubechCons.EndUpdate()
		End Try
	End Sub

	Private Sub AddModelConstraintListeners(modCon As ModelConstraint)
		AddSubConstraintListeners(modCon)
	End Sub

	Private Sub AddSubechConstraintListeners(echCon As EchelonConstraint)
		AddSubConstraintListeners(echCon)
	End Sub

	''' <summary>
	''' Registers value change handling for the Units property only; RemoveSubConstraintListeners
	''' must name the same property to detach it.
	''' </summary>
	Private Sub AddSubConstraintListeners(con As Constraint)
		AddAllValueChangeEvents(con, "Units")
	End Sub

	Private Sub RemoveModelConstraintListeners(modCon As ModelConstraint)
		RemoveSubConstraintListeners(modCon)
	End Sub

	Private Sub RemoveSubechConstraintListeners(echCon As EchelonConstraint)
		RemoveSubConstraintListeners(echCon)
	End Sub

	Private Sub RemoveSubConstraintListeners(con As Constraint)
		RemoveAllValueChangeEvents(con, "Units")
	End Sub

	Private Sub AddAllSubechelonListeners()
		For Each ech As Echelon In myEchelon.Subechelons
			AddSubechelonListeners(ech)
		Next
	End Sub

	Private Sub RemoveAllSubechelonListeners()
		For Each ech As Echelon In myEchelon.Subechelons
			RemoveSubechelonListeners(ech)
		Next
	End Sub

	''' <summary>
	''' Only the StringID cell button opens the response data editor, which can step through the
	''' other user-defined constraints.
	''' </summary>
	Private Sub gridUserDefCons_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridUserDefCons.CellButtonClick
		If e.Col = gridUserDefCons.Cols("StringID").Index Then
			EditResponseData(GetUserDefCon(e.Row), myEchelon.UserDefinedConstraints, gridUserDefCons)
		End If
	End Sub

	Private Sub gridPreDefCons_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridPreDefCons.CellButtonClick
		If e.Col = gridPreDefCons.Cols("StringID").Index Then
			EditResponseData(GetPreDefCon(e.Row), myEchelon.PreDefinedConstraints, gridPreDefCons)
		End If
	End Sub

	''' <summary>
	''' The new prototype constraint is added to the predefined list; the resulting
	''' AddedPreDefinedConstraint event selects its row, and this handler then moves the cursor to
	''' the Units column.
	''' </summary>
	Private Sub conProtoMenuItem_Click(sender As Object, e As EventArgs)
		Dim proto As StringIDToolStripMenuItem(Of Echelon.ConstraintPrototype) = DirectCast(sender, StringIDToolStripMenuItem(Of Echelon.ConstraintPrototype))
		myEchelon.PreDefinedConstraints.Add(proto.Item.CreateImpl(myEchelon))
		gridPreDefCons.Col = gridPreDefCons.Cols("Units").Index
		gridPreDefCons.Focus()
	End Sub

	''' <summary>
	''' Prefers the predefined grid and switches to the user-defined grid only when it is empty but
	''' user-defined constraints exist.
	''' </summary>
	Private Sub ManageGridFocus()
		If myEchelon.PreDefinedConstraints.Count = 0 Then
			If myEchelon.UserDefinedConstraints.Count > 0 Then
				gridUserDefCons.Focus()
			Else
				gridPreDefCons.Focus()
			End If
		Else
			gridPreDefCons.Focus()
		End If
	End Sub

	Private Sub ManageModConGrid()
		ManageSubordinateConGrid(gridModCons)
	End Sub

	Private Sub ManageSubechConGrid()
		ManageSubordinateConGrid(gridSubechCons)
	End Sub

	''' <summary>
	''' Check column edits are allowed only when exactly one constraint is selected in the current
	''' main grid. For zero or several (for example two selected rows) the column is locked, its
	''' cursor row cleared and its text grayed.
	''' </summary>
	Private Sub ManageSubordinateConGrid(grid As C1FlexGrid)
		Select Case If(_currGrid Is Nothing, 0, SelectedRowCount(_currGrid, False))
			Case 1
				With grid
					.Cols("StringID").AllowEditing = True
					.ForeColor = Color.Black
				End With
			Case Else
				With grid
					.Cols("StringID").AllowEditing = False
					.Row = -1
					.ForeColor = Color.Gray
				End With
		End Select

	End Sub

	''' <summary>
	''' Marks each row with the result of MyEchelonDataTester.Test for its constraint and merges
	''' those results into errLog.
	''' </summary>
	Private Function UpdateRowErrorIndicators(forGrid As C1FlexGrid, Optional errLog As Log = Nothing) As Log
		ValidateLog(errLog)
		errLog.Merge(New Log() {forGrid.UpdateRowErrors(Function(e As EchelonConstraint) MyEchelonDataTester.Test(e), True, False)})
		Return errLog
	End Function

	''' <summary>
	''' With a Copy effect the dropped constraint is cloned into this echelon, its references
	''' resolved and its name made unique among the echelon's constraints before it is added; any
	''' other effect adds the dropped object itself.
	''' </summary>
	Private Sub DropConstraint(dropped As EchelonConstraint, effect As DragDropEffects)
		If effect = DragDropEffects.Copy Then
			dropped = dropped.Clone(Echelon, False)
			dropped.ResolveAllReferences()
			dropped.StringID = GenerateTempName(dropped.StringID, 1, Echelon.Constraints, True, False)
		End If
		Echelon.Constraints.Add(dropped)
	End Sub

	Private Sub DropSingleCon(e As DragEventArgs)
		Dim t As Type = GetType(EchelonConstraint)
		' The allowed effect is passed rather than the chosen one; drags started in this form
		' allow only Copy.
		DropConstraint(DirectCast(e.Data.GetData(t), EchelonConstraint), e.AllowedEffect)
	End Sub

	Private Sub DropMultipleCons(e As DragEventArgs)
		' Multi-row drags carry a linked list of constraints; each is dropped in list order.
		Dim ecl As LinkedList(Of EchelonConstraint) = DirectCast(e.Data.GetData(GetType(LinkedList(Of EchelonConstraint))), LinkedList(Of EchelonConstraint))
		For Each dc As EchelonConstraint In ecl
			DropConstraint(dc, e.AllowedEffect)
		Next
	End Sub

	Private Sub EnterDragMode()
		_inDragMode = True
		gridUserDefCons.Cursor = Cursors.Hand
	End Sub

	Private Sub ExitDragMode()
		_inDragMode = False
		gridUserDefCons.Cursor = Cursors.Default
	End Sub

	''' <summary>
	''' The single-constraint format is tried before the list format, and drag mode always ends
	''' after a drop.
	''' </summary>
	Private Sub gridUserDefCons_DragDrop(sender As Object, e As DragEventArgs) Handles gridUserDefCons.DragDrop
		Dim multiType As Type = GetType(LinkedList(Of EchelonConstraint))
		Dim singleType As Type = GetType(EchelonConstraint)
		If e.Data.GetDataPresent(singleType) Then
			DropSingleCon(e)
		ElseIf e.Data.GetDataPresent(multiType) Then
			DropMultipleCons(e)
		End If
		ExitDragMode()
	End Sub

	Private Sub gridUserDefCons_DragOver(sender As Object, e As DragEventArgs) Handles gridUserDefCons.DragOver
		Dim multiType As Type = GetType(LinkedList(Of EchelonConstraint))
		Dim singleType As Type = GetType(EchelonConstraint)
		' Either data format is accepted as a copy; anything else shows the no-drop cursor.
		If e.Data.GetDataPresent(multiType) OrElse e.Data.GetDataPresent(singleType) Then
			e.Effect = DragDropEffects.Copy
		Else
			e.Effect = DragDropEffects.None
		End If
	End Sub

	Private Function GetModConGridDataSource() As UIDObservableKeyedBindingList(Of ModelConstraint)
		Return DirectCast(gridModCons.DataSource, UIDObservableKeyedBindingList(Of ModelConstraint))
    End Function

    Private Function GetSubechConGridDataSource() As UIDObservableKeyedBindingList(Of EchelonConstraint)
        Return DirectCast(gridSubechCons.DataSource, UIDObservableKeyedBindingList(Of EchelonConstraint))
    End Function

	Private Sub RebindPreDefConGrid()
		gridPreDefCons.RebindGrid(myEchelon.PreDefinedConstraints, EMPTY_ECH_CON_SRC, AddressOf echConsList_SortApplied)
	End Sub

	Private Sub RebindUserDefConGrid()
		gridUserDefCons.RebindGrid(myEchelon.UserDefinedConstraints, EMPTY_ECH_CON_SRC, AddressOf echConsList_SortApplied)
	End Sub

	''' <summary>
	''' Captures the list before sorting; AfterSort adds the new comparer and pushes the entry, so
	''' the pair must run in this order.
	''' </summary>
	Private Sub gridModCons_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridModCons.BeforeSort
		Dim sortable As ISortable(Of ModelConstraint) = TryCast(gridModCons.DataSource, ISortable(Of ModelConstraint))
		If sortable Is Nothing Then Return

		_mcSortUndo = New UndoableSort(Of ModelConstraint)(sortable, "Sort contributing model constraints list by """ & gridModCons.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
	End Sub

	Private Sub gridModCons_AfterSort(sender As Object, e As SortColEventArgs) Handles gridModCons.AfterSort
		Dim sortable As ISortable(Of ModelConstraint) = TryCast(gridModCons.DataSource, ISortable(Of ModelConstraint))
		If sortable Is Nothing Then Return

		' Relies on BeforeSort having created _mcSortUndo for this sort.
		_mcSortUndo.NewComparer = sortable.Comparer
		UndoStack.Push(_mcSortUndo)
	End Sub

	''' <summary>
	''' Checks are set per grid row, so after rows are reordered they must be recomputed to stay on
	''' the right constraints.
	''' </summary>
	Private Sub modConsList_SortApplied(who As ISortable(Of ModelConstraint), args As EventArgs)
		UpdateModConChecks()
	End Sub

	''' <summary>
	''' Shared by both main grids; the user-defined grid also fires gridUserDefCons_SelChange, and
	''' each predefined grid change also fires gridPreDefCons_SelChange.
	''' </summary>
	Private Sub gridEchCons_SelChange(sender As Object, e As EventArgs) Handles gridUserDefCons.SelChange, gridPreDefCons.SelChange
		_currGrid = TryCast(sender, C1FlexGrid)

		UpdateModConChecks()
		ManageModConGrid()
		UpdateSubechConChecks()
		ManageSubechConGrid()
	End Sub

	Private Sub gridUserDefCons_SelChange(sender As Object, e As EventArgs) Handles gridUserDefCons.SelChange
		ManageDeleteUserDefConsButton()
		ManageEditUserDefRespDataButton()
	End Sub

	Private Sub gridPreDefCons_SelChange(sender As Object, e As EventArgs) Handles gridPreDefCons.SelChange
		ManageDeletePreDefConsButton()
		ManageEditPreDefRespDataButton()
	End Sub

	''' <summary>
	''' Enabled whenever at least one row is selected; the return value is the new enabled state.
	''' </summary>
	Private Function ManageDeleteUserDefConsButton() As Boolean
		Me.btnDelUserDefCons.Enabled = SelectedRowCount(gridUserDefCons, False) > 0
		Return Me.btnDelUserDefCons.Enabled
	End Function

	Private Function ManageDeletePreDefConsButton() As Boolean
		Me.btnDelPreDefCons.Enabled = SelectedRowCount(gridPreDefCons, False) > 0
		Return Me.btnDelPreDefCons.Enabled
	End Function

	''' <summary>
	''' Enabled only for exactly one selected row; the icon and alignment are reset each time so
	''' stale error icons disappear.
	''' </summary>
	Private Function ManageEditUserDefRespDataButton() As Boolean
		Me.btnEditUserDefRespData.Enabled = SelectedRowCount(gridUserDefCons, False) = 1
		' Non-null only when exactly one row is selected, so the icon below appears only on an
		' enabled button.
		Dim selCon As EchelonConstraint = GetSelectedUserDefCon()
		Me.btnEditUserDefRespData.TextAlign = ContentAlignment.MiddleCenter
		Me.btnEditUserDefRespData.Image = Nothing

		If selCon Is Nothing Then
			Return Me.btnEditUserDefRespData.Enabled
		Else
			' With real-time checking on, any response data problem shows a 13 by 13 log icon, and
			' the text moves right to make room for it.
			If RealTimeErrorCheck Then
				Dim err As Log = selCon.CheckAllResponseData(Nothing)
				If Not err.IsEmpty Then
					Me.btnEditUserDefRespData.TextAlign = ContentAlignment.MiddleRight
					Me.btnEditUserDefRespData.Image = err.IconImage(13, 13)
				End If
			End If
			Return Me.btnEditUserDefRespData.Enabled
		End If
	End Function

	Private Function ManageEditPreDefRespDataButton() As Boolean
		Me.btnEditPreDefRespData.Enabled = SelectedRowCount(gridPreDefCons, False) = 1
		Dim selCon As EchelonConstraint = GetSelectedPreDefCon()
		Me.btnEditPreDefRespData.TextAlign = ContentAlignment.MiddleCenter
		Me.btnEditPreDefRespData.Image = Nothing

		If selCon Is Nothing Then
			Return Me.btnEditPreDefRespData.Enabled
		Else
			If RealTimeErrorCheck Then
				Dim err As Log = selCon.CheckAllResponseData(Nothing)
				If Not err.IsEmpty Then
					Me.btnEditPreDefRespData.TextAlign = ContentAlignment.MiddleRight
					Me.btnEditPreDefRespData.Image = err.IconImage(13, 13)
				End If
			End If
			Return Me.btnEditPreDefRespData.Enabled
		End If
	End Function

	''' <summary>
	''' Pairs with gridSubechCons_AfterSort as in the model grid; the entry is kept in _scSortUndo.
	''' </summary>
	Private Sub gridSubechCons_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSubechCons.BeforeSort
		Dim sortable As ISortable(Of EchelonConstraint) = TryCast(gridSubechCons.DataSource, ISortable(Of EchelonConstraint))
		If sortable Is Nothing Then Return

		_scSortUndo = New UndoableSort(Of EchelonConstraint)(sortable, "Sort contributing sub-echelon constraints list by """ & gridSubechCons.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
	End Sub

	Private Sub gridSubechCons_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSubechCons.AfterSort
		Dim sortable As ISortable(Of EchelonConstraint) = TryCast(gridSubechCons.DataSource, ISortable(Of EchelonConstraint))
		If sortable Is Nothing Then Return

		_scSortUndo.NewComparer = sortable.Comparer
		UndoStack.Push(_scSortUndo)
	End Sub

	Private Sub subEchConsList_SortApplied(who As ISortable(Of EchelonConstraint), args As EventArgs)
		UpdateSubechConChecks()
	End Sub

	''' <summary>
	''' Sort undo for the user-defined grid, stored in _ecSortUndo, which ReloadSubEchConGrid also
	''' disables and clears.
	''' </summary>
	Private Sub gridUserDefCons_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridUserDefCons.BeforeSort
		Dim sortable As ISortable(Of EchelonConstraint) = TryCast(gridUserDefCons.DataSource, ISortable(Of EchelonConstraint))
		If sortable Is Nothing Then Return

		_ecSortUndo = New UndoableSort(Of EchelonConstraint)(sortable, "Sort echelon constraints list by """ & gridUserDefCons.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
	End Sub

	Private Sub gridUserDefCons_AfterSort(sender As Object, e As SortColEventArgs) Handles gridUserDefCons.AfterSort
		Dim sortable As ISortable(Of EchelonConstraint) = TryCast(gridUserDefCons.DataSource, ISortable(Of EchelonConstraint))
		If sortable Is Nothing Then Return

		_ecSortUndo.NewComparer = sortable.Comparer
		UndoStack.Push(_ecSortUndo)
	End Sub

	''' <summary>
	''' Reordering the main grids only flags that checks must run again.
	''' </summary>
	Private Sub echConsList_SortApplied(who As ISortable(Of EchelonConstraint), args As EventArgs)
		NeedsChecks = True
	End Sub

	''' <summary>
	''' Clears all checks first, so with no current grid or no single selection every row ends
	''' unchecked. Otherwise each row is checked when its constraint's GUID is a key of the selected
	''' constraint's contributing model constraints; for contributors A and C and rows A, B, C the
	''' result is checked, unchecked, checked.
	''' </summary>
	Private Sub UpdateModConChecks()
		ClearModConChecks()
		If _currGrid Is Nothing Then
			Return
		End If

		Dim echCon As EchelonConstraint = GetSelectedCon(_currGrid)
		If echCon Is Nothing Then
			Return
		End If

		With gridModCons
			' The StringID column doubles as the check column.
			Dim ch As Integer = .Cols("StringID").Index
			Dim left As Integer = .Rows.Fixed
			Dim right As Integer = .Rows.Count - 1

			For r As Integer = left To right
				Dim modCon As ModelConstraint = GetModCon(r)
				Dim chk As CheckEnum = If(echCon.ContributingModelConstraints.ContainsKey(modCon.GUID), CheckEnum.Checked, CheckEnum.Unchecked)
				.SetCellCheck(r, ch, chk)
			Next
		End With
	End Sub

	''' <summary>
	''' Same as UpdateModConChecks but against the selected constraint's contributing echelon
	''' constraints.
	''' </summary>
	Private Sub UpdateSubechConChecks()
		ClearSubechConChecks()
		If _currGrid Is Nothing Then
			Return
		End If

		Dim echCon As EchelonConstraint = GetSelectedCon(_currGrid)
		If echCon Is Nothing Then
			Return
		End If

		With gridSubechCons
			Dim ch As Integer = .Cols("StringID").Index
			Dim left As Integer = .Rows.Fixed
			Dim right As Integer = .Rows.Count - 1

			For r As Integer = left To right
				Dim subechCon As EchelonConstraint = GetSubechCon(r)
				Dim chk As CheckEnum = If(echCon.ContributingEchelonConstraints.ContainsKey(subechCon.GUID), CheckEnum.Checked, CheckEnum.Unchecked)
				.SetCellCheck(r, ch, chk)
			Next
		End With
	End Sub

	''' <summary>
	''' Reads the bound object behind a grid row; fixed header rows are not valid here.
	''' </summary>
	Private Function GetModCon(ofRow As Integer) As ModelConstraint
        Return DirectCast(gridModCons.Rows(ofRow).DataSource, ModelConstraint)
	End Function

	Private Function GetSubechCon(ofRow As Integer) As EchelonConstraint
        Return DirectCast(gridSubechCons.Rows(ofRow).DataSource, EchelonConstraint)
	End Function

	''' <summary>
	''' Walks only data rows, from the first non-fixed row to the last row.
	''' </summary>
	Private Sub ClearGridChecks(grid As C1FlexGrid, col As Integer)
		With grid.Rows
			For r As Integer = .Fixed To .Count - 1
				grid.SetCellCheck(r, col, CheckEnum.Unchecked)
			Next
		End With
	End Sub

	Private Sub ClearModConChecks()
		ClearGridChecks(gridModCons, gridModCons.Cols("StringID").Index)
	End Sub

	Private Sub ClearSubechConChecks()
		ClearGridChecks(gridSubechCons, gridSubechCons.Cols("StringID").Index)
	End Sub

	''' <summary>
	''' Returns Nothing unless exactly one row is selected; the constraint comes from the grid's
	''' cursor row.
	''' </summary>
	Private Function GetSelectedCon(fromGrid As C1.Win.C1FlexGrid.C1FlexGrid) As EchelonConstraint
		If SelectedRowCount(fromGrid, False) <> 1 Then
			Return Nothing
		Else
			Return GetCon(fromGrid, fromGrid.Row)
		End If
	End Function

	Private Function GetSelectedUserDefCon() As EchelonConstraint
		Return GetSelectedCon(gridUserDefCons)
	End Function

	Private Function GetSelectedPreDefCon() As EchelonConstraint
		Return GetSelectedCon(gridPreDefCons)
	End Function

    Private Function GetCon(fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, row As Integer) As EchelonConstraint
        Return GetBoundRowItem(Of EchelonConstraint)(fromGrid, row)
    End Function

	Private Function GetUserDefCon(row As Integer) As EchelonConstraint
		Return GetCon(gridUserDefCons, row)
	End Function

	Private Function GetPreDefCon(row As Integer) As EchelonConstraint
		Return GetCon(gridPreDefCons, row)
	End Function

	''' <summary>
	''' Keeps the model constraint list in step with constraints added to or removed from the model.
	''' </summary>
	Private Sub AddModelListeners(m As Model)
		If m Is Nothing Then Return

		AddHandler m.AddedConstraint, AddressOf model_AddedConstraint
		AddHandler m.RemovedConstraint, AddressOf model_RemovedConstraint
	End Sub

	Private Sub RemoveModelListeners(m As Model)
		If m Is Nothing Then Return

		RemoveHandler m.AddedConstraint, AddressOf model_AddedConstraint
		RemoveHandler m.RemovedConstraint, AddressOf model_RemovedConstraint
	End Sub

	Private Sub AddAllModelListeners()
		For Each m As Model In myEchelon.OwnedModels
			AddModelListeners(m)
		Next
	End Sub

	Private Sub RemoveAllModelListeners()
		For Each m As Model In myEchelon.OwnedModels
			RemoveModelListeners(m)
		Next
	End Sub

    ''' <summary>
    ''' Keeps the subechelon constraint list in step with constraints added to or removed from each
    ''' subechelon.
    ''' </summary>
    Private Sub AddSubechelonListeners(subEch As Echelon)
        If subEch Is Nothing Then Return
        AddHandler subEch.AddedConstraint, AddressOf echelon_AddedConstraint
        AddHandler subEch.RemovedConstraint, AddressOf echelon_RemovedConstraint
    End Sub

    Private Sub RemoveSubechelonListeners(subEch As Echelon)
        If subEch Is Nothing Then Return
        RemoveHandler subEch.AddedConstraint, AddressOf echelon_AddedConstraint
        RemoveHandler subEch.RemovedConstraint, AddressOf echelon_RemovedConstraint
    End Sub

    ''' <summary>
    ''' Appends the new constraint as a row, attaches its Units listener and flags that checks must
    ''' run again.
    ''' </summary>
    Private Sub model_AddedConstraint(who As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
        GetModConGridDataSource().Add(args.Item)
        AddModelConstraintListeners(args.Item)
        NeedsChecks = True
    End Sub

    ''' <summary>
    ''' Drops the row and its listener; the model is not re-evaluated here beyond flagging the
    ''' checks.
    ''' </summary>
    Private Sub model_RemovedConstraint(who As Model, args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
        GetModConGridDataSource().Remove(args.Item)
        RemoveModelConstraintListeners(args.Item)
        NeedsChecks = True
    End Sub

    Private Sub echelon_AddedConstraint(who As Echelon, args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
        GetSubechConGridDataSource().Add(args.Item)
        AddSubechConstraintListeners(args.Item)
        NeedsChecks = True
    End Sub

    Private Sub echelon_RemovedConstraint(who As Echelon, args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
        GetSubechConGridDataSource().Remove(args.Item)
        RemoveSubechConstraintListeners(args.Item)
        NeedsChecks = True
    End Sub

    ''' <summary>
    ''' Tracks edits to the listed properties and to both contributing lists of a main constraint;
    ''' RemoveConstraintListeners must name the same properties and handlers to detach fully.
    ''' </summary>
    Private Sub AddConstraintListeners(con As EchelonConstraint)
        If con Is Nothing Then Return

        AddAllValueChangeEvents(con, {"StringID", "Notes", "Units", "ImprovementType",
                                      "EvaluationMode", "IsSelected", "UseSingleValueResponse",
                                      "UsePeriodResponses", "UseCumulativeResponses"})
        ' Both add and remove events share one handler, which refreshes the checks and pushes the
        ' change's undo pack.
        AddHandler con.AddedContributingModelConstraint, AddressOf echCon_ChangedContributingModelConstraints
        AddHandler con.RemovedContributingModelConstraint, AddressOf echCon_ChangedContributingModelConstraints
        AddHandler con.AddedContributingEchelonConstraint, AddressOf echCon_ChangedContributingEchelonConstraints
        AddHandler con.RemovedContributingEchelonConstraint, AddressOf echCon_ChangedContributingEchelonConstraints
    End Sub

    Private Sub AddAllEchelonConstraintListeners()
        For Each con As EchelonConstraint In myEchelon.Constraints
            AddConstraintListeners(con)
        Next
    End Sub

	''' <summary>
	''' Ignores Nothing, since EditResponseData and the dialog callback can pass a missing
	''' constraint.
	''' </summary>
	Private Sub RemoveConstraintListeners(con As EchelonConstraint)
		If con Is Nothing Then Return
		RemoveAllValueChangeEvents(con, {"StringID", "Notes", "Units", "ImprovementType",
									  "EvaluationMode", "IsSelected", "UseSingleValueResponse",
									  "UsePeriodResponses", "UseCumulativeResponses"})
		RemoveHandler con.AddedContributingModelConstraint, AddressOf echCon_ChangedContributingModelConstraints
		RemoveHandler con.RemovedContributingModelConstraint, AddressOf echCon_ChangedContributingModelConstraints
		RemoveHandler con.AddedContributingEchelonConstraint, AddressOf echCon_ChangedContributingEchelonConstraints
		RemoveHandler con.RemovedContributingEchelonConstraint, AddressOf echCon_ChangedContributingEchelonConstraints
	End Sub

	Private Sub RemoveAllEchelonConstraintListeners()
		For Each con As EchelonConstraint In myEchelon.Constraints
			RemoveConstraintListeners(con)
		Next
	End Sub

    ''' <summary>
    ''' The list index plus the fixed row count gives the grid row; index 0 with one header row
    ''' selects grid row 1. This is skipped while a batch add is still counting.
    ''' </summary>
    Private Sub myEchelon_AddedUserDefinedConstraint(who As Echelon, args As ModifiedListEventArgs(Of EchelonConstraint)) Handles myEchelon.AddedUserDefinedConstraint
        AddConstraintListeners(args.Item)
        If _opProg.IsDone Then
            gridUserDefCons.Row = args.Index + gridUserDefCons.Rows.Fixed
            gridUserDefCons.Col = gridUserDefCons.Cols("StringID").Index
        End If
        NeedsChecks = True
    End Sub

    ''' <summary>
    ''' Same selection move as for user-defined constraints, applied to the predefined grid.
    ''' </summary>
    Private Sub myEchelon_AddedPreDefinedConstraint(who As Echelon, args As ModifiedListEventArgs(Of EchelonConstraint)) Handles myEchelon.AddedPreDefinedConstraint
        AddConstraintListeners(args.Item)
        If _opProg.IsDone Then
            gridPreDefCons.Row = args.Index + gridPreDefCons.Rows.Fixed
            gridPreDefCons.Col = gridPreDefCons.Cols("StringID").Index
        End If
        NeedsChecks = True
    End Sub

    ''' <summary>
    ''' Shows why the echelon refused the addition.
    ''' </summary>
    Private Sub myEchelon_AddConstraintCanceled(who As Echelon, args As ModifyListCanceledEventArgs(Of EchelonConstraint)) Handles myEchelon.AddConstraintCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    ''' <summary>
    ''' A removed constraint that is open in the response data dialog closes that dialog as canceled
    ''' before its listeners are detached.
    ''' </summary>
    Private Sub myEchelon_RemovedConstraint(who As Echelon, args As ModifiedListWithUndoEventArgs(Of EchelonConstraint)) Handles myEchelon.RemovedConstraint

        If _editForm IsNot Nothing AndAlso _editForm.ResponseFunction Is args.Item Then
            _editForm.Dismiss(DialogResult.Cancel)
        End If

        RemoveConstraintListeners(args.Item)
        ' Subordinate checks are refreshed only when the removed item is the single selected
        ' user-defined constraint and no batch delete is in progress.
        If _opProg.IsDone AndAlso GetSelectedUserDefCon() Is args.Item Then
            UpdateModConChecks()
            ManageModConGrid()
        End If
        NeedsChecks = True
        ' The echelon supplies the undo pack for the removal, and it is pushed here.
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' After a refused removal the user-defined grid is rebound to the echelon's list and its row
    ''' errors are recomputed.
    ''' </summary>
    Private Sub myEchelon_RemoveConstraintCanceled(who As Echelon, args As ModifyListCanceledEventArgs(Of EchelonConstraint)) Handles myEchelon.RemoveConstraintCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        RebindUserDefConGrid()
        gridUserDefCons.UpdateRowErrors(Function(e As EchelonConstraint) MyEchelonDataTester.Test(e), True, False)
    End Sub

    ''' <summary>
    ''' Every constraint of the new model becomes a row with a Units listener, then the checks are
    ''' refreshed for the current selection.
    ''' </summary>
    Private Sub myEchelon_AddedOwnedModel(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Model)) Handles myEchelon.AddedOwnedModel
        Dim bl As UIDObservableKeyedBindingList(Of ModelConstraint) = GetModConGridDataSource()

        For Each mc In args.Item.Constraints
            bl.Add(mc)
            AddModelConstraintListeners(mc)
        Next

        UpdateModConChecks()
    End Sub

    ''' <summary>
    ''' Removes the model's constraint rows and their listeners.
    ''' </summary>
    Private Sub myEchelon_RemovedOwnedModel(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Model)) Handles myEchelon.RemovedOwnedModel
        Dim bl As UIDObservableKeyedBindingList(Of ModelConstraint) = GetModConGridDataSource()
        For Each mc In args.Item.Constraints
            bl.Remove(mc)
            RemoveModelConstraintListeners(mc)
        Next
    End Sub

    ''' <summary>
    ''' Every constraint of the new subechelon becomes a row with a Units listener, then the checks
    ''' are refreshed.
    ''' </summary>
    Private Sub myEchelon_AddedSubechelon(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles myEchelon.AddedSubechelon
        Dim bl As UIDObservableKeyedBindingList(Of EchelonConstraint) = GetSubechConGridDataSource()
        For Each con In args.Item.Constraints
            bl.Add(con)
            AddSubechConstraintListeners(con)
        Next

        UpdateSubechConChecks()
    End Sub

    Private Sub myEchelon_RemovedSubechelon(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles myEchelon.RemovedSubechelon
        Dim bl As UIDObservableKeyedBindingList(Of EchelonConstraint) = GetSubechConGridDataSource()
        For Each con In args.Item.Constraints
            bl.Remove(con)
            RemoveSubechConstraintListeners(con)
        Next
    End Sub

    ''' <summary>
    ''' The Multiplicity column is unbound: its value is the echelon's owned quantity of the row's
    ''' model.
    ''' </summary>
    Private Sub gridModCons_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModCons.GetUnboundValue

        If e.Col = gridModCons.Cols("Multiplicity").Index Then
            Dim modCon As ModelConstraint = GetModCon(e.Row)
            e.Value = myEchelon.OwnedModelQuantity(modCon.Model)
        End If

    End Sub

    ''' <summary>
    ''' The parameters are optional so the Enter key handler can call this directly. The form is
    ''' disabled and the progress bar and _opProg are primed for _num2Add items before the loop.
    ''' </summary>
    Private Sub btnAddNewUserDef_Click(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing) Handles btnAddNewUserDef.Click
        Dim cons As IKeyedCollectionWithUndo(Of Guid, EchelonConstraint) = myEchelon.Constraints
        ' Seed for the first generated name; each later name is generated from the one before it,
        ' so names differ within one batch.
        Dim prevGUID As String = "Constraint"

        SetEnabled(False)
        _opProg.Reset(_num2Add, 0)
        ResetGeneralProgressBar(_num2Add, 0, 0, True, 0, "Adding")

        gridUserDefCons.BeginUpdate()

        For i As Integer = 1 To _num2Add
            ' Counted before the add so the echelon's add event sees the updated progress.
            _opProg.Current += 1

            Dim newName As String = GenerateTempName(prevGUID, 1, cons, False, False)
            cons.Add(New EchelonConstraint(myEchelon, newName, "",
                                           ImprovementType.MAXIMIZE, True, True, False,
                                           ResponseFunction.EvaluationModeEnum.Internal))
            prevGUID = newName
            sspbProgress.Value = i
        Next

        ' The grid repaints once after the whole batch rather than per row.
        gridUserDefCons.EndUpdate()

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        SetEnabled(True)

        ' Returns the counter to its idle (0, 0) state so later single adds select their row
        ' again.
        _opProg.Reset(0, 0)
        gridUserDefCons.Focus()
    End Sub

    ''' <summary>
    ''' Links the subechelon constraint into every selected main constraint that lacks it. Each add
    ''' raises AddedContributingEchelonConstraint, which refreshes checks and pushes an undo pack.
    ''' </summary>
    Private Sub CreateSubechConAssociations(subEchCon As EchelonConstraint)
        If _currGrid IsNot Nothing Then
            ' Add as contributing echelon constraint to all selected constraints
            For Each r As Row In SelectedRows(_currGrid, False)
                Dim parent As EchelonConstraint = GetCon(_currGrid, r.Index)
                If Not parent.ContributingEchelonConstraints.Contains(subEchCon) Then
                    parent.ContributingEchelonConstraints.Add(subEchCon)
                End If
            Next
        End If
	End Sub

	''' <summary>
	''' Reverse of CreateSubechConAssociations: unlinks the constraint from every selected main
	''' constraint that has it.
	''' </summary>
	Private Sub BreakSubechConAssociations(subEchCon As EchelonConstraint)
		If _currGrid IsNot Nothing Then
			' Remove as contributing echelon constraint to all selected constraints
			For Each r As Row In SelectedRows(_currGrid, False)
				Dim parent As EchelonConstraint = GetCon(_currGrid, r.Index)
				If parent.ContributingEchelonConstraints.Contains(subEchCon) Then
					parent.ContributingEchelonConstraints.Remove(subEchCon)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Per-item check refreshes wait for the batch to finish; the undo pack is pushed for every
	''' change.
	''' </summary>
	Private Sub echCon_ChangedContributingModelConstraints(who As EchelonConstraint, args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
		If _opProg.IsDone Then
			UpdateModConChecks()
		End If
		NeedsChecks = True
		UndoStack.Push(args.UndoPack)
	End Sub

	Private Sub echCon_ChangedContributingEchelonConstraints(who As EchelonConstraint, args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
		If _opProg.IsDone Then
			UpdateSubechConChecks()
		End If
		NeedsChecks = True
		UndoStack.Push(args.UndoPack)
	End Sub

	''' <summary>
	''' Only edits to the check column create or break links. Each edit counts toward the batch
	''' primed by gridSubCons_KeyDown, and the counter goes back to idle once that count is reached.
	''' </summary>
	Private Sub gridSubechCons_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridSubechCons.AfterEdit
		Dim chk As Integer = gridSubechCons.Cols("StringID").Index
		If e.Col <> chk Then
			Return
		End If

		_opProg.Current += 1
		If _opProg.IsDone Then
			_opProg.Reset(0, 0)
		End If

		' The check state after the edit decides the direction: checked links the constraint,
		' unchecked unlinks it.
		If gridSubechCons.GetCellCheck(e.Row, chk) = CheckEnum.Checked Then
			CreateSubechConAssociations(GetSubechCon(e.Row))
		Else
			BreakSubechConAssociations(GetSubechCon(e.Row))
		End If
	End Sub

	''' <summary>
	''' Links the model constraint into every selected main constraint that lacks it; each add fires
	''' the handler that refreshes checks and pushes undo.
	''' </summary>
	Private Sub CreateModConAssociations(modCon As ModelConstraint)
        If _currGrid IsNot Nothing Then
            ' Add as contributing model constraint to all selected constraints
            For Each r As Row In SelectedRows(_currGrid, False)
                Dim parent As EchelonConstraint = GetCon(_currGrid, r.Index)
                If Not parent.ContributingModelConstraints.Contains(modCon) Then
                    parent.ContributingModelConstraints.Add(modCon)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reverse of CreateModConAssociations for the selected main constraints.
    ''' </summary>
    Private Sub BreakModConAssociations(modCon As ModelConstraint)
		If _currGrid IsNot Nothing Then
			' Remove as contributing model constraint to all selected constraints
			For Each r As Row In SelectedRows(_currGrid, False)
				Dim parent As EchelonConstraint = GetCon(_currGrid, r.Index)
				If parent.ContributingModelConstraints.Contains(modCon) Then
					parent.ContributingModelConstraints.Remove(modCon)
				End If
			Next
        End If
	End Sub

    ''' <summary>
    ''' Same flow as gridSubechCons_AfterEdit for model constraints.
    ''' </summary>
    Private Sub gridModCons_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridModCons.AfterEdit
        Dim chk As Integer = gridModCons.Cols("StringID").Index
        If e.Col <> chk Then
            Return
        End If

        _opProg.Current += 1
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
        End If

        If gridModCons.GetCellCheck(e.Row, chk) = CheckEnum.Checked Then
            CreateModConAssociations(GetModCon(e.Row))
        Else
            BreakModConAssociations(GetModCon(e.Row))
        End If

    End Sub

	''' <summary>
	''' Deletes through the echelon's combined constraint collection, so removal events and undo
	''' packs come from the echelon.
	''' </summary>
	Private Sub cmsItemPreDefDelete_Click(sender As Object, e As EventArgs) Handles cmsItemPreDefDelete.Click, btnDelPreDefCons.Click
		DeleteSelectedItems(gridPreDefCons, myEchelon.Constraints, False)
	End Sub

	Private Sub cmsItemUserDefDelete_Click(sender As Object, e As EventArgs) Handles btnDelUserDefCons.Click, cmsItemUserDefDelete.Click
		DeleteSelectedItems(gridUserDefCons, myEchelon.Constraints, False)
	End Sub

	''' <summary>
	''' Opens the editor only for a single selection, letting it step through the other user-defined
	''' constraints.
	''' </summary>
	Private Sub cmsItemEditUserDefRespData_Click(sender As Object, e As EventArgs) Handles cmsItemEditUserDefRespData.Click, btnEditUserDefRespData.Click
        Dim currCon As EchelonConstraint = GetSelectedUserDefCon()
        If currCon Is Nothing Then Return
        EditResponseData(currCon, myEchelon.UserDefinedConstraints, gridUserDefCons)
	End Sub

	Private Sub cmsItemEditPreDefRespData_Click(sender As Object, e As EventArgs) Handles cmsItemEditPreDefRespData.Click, btnEditPreDefRespData.Click
        Dim currCon As EchelonConstraint = GetSelectedPreDefCon()
        If currCon Is Nothing Then Return
        EditResponseData(currCon, myEchelon.PreDefinedConstraints, gridPreDefCons)
	End Sub

	''' <summary>
	''' Updates enabled states and labels from the current selection each time the menu opens.
	''' </summary>
	Private Sub cmsUserDefCons_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsUserDefCons.Opening
		Dim numSel As Integer = SelectedRowCount(gridUserDefCons, False)

		' This is in the context menu strip opening b/c it's easier to manage and
		' streamlined since setting the enabled setting usually also changes the text
		cmsItemEditUserDefRespData.Enabled = (numSel = 1)
		cmsItemUserDefDelete.Enabled = (numSel > 0)
		cmsItemUserDefCopy.Enabled = (numSel > 0)
		cmsItemUserDefCopyClip.Enabled = (numSel > 0)
		cmsItemUserConCopyWithHead.Enabled = (gridUserDefCons.Rows.Count > gridUserDefCons.Rows.Fixed)
		cmsItemUserConCopyWithoutHead.Enabled = (gridUserDefCons.Rows.Count > gridUserDefCons.Rows.Fixed)

        ' Counts the constraints held on the clipboard in the "Archive" format; the count only
        ' labels the paste item here.
        Dim newCount As Integer = UtilFuncs.ClipboardCount(Of EchelonConstraint)("Archive", True)
        cmsItemUserDefPasteClip.Enabled = False

		' Plural labels carry a count: three selected rows read "Delete Constraints (3)", one
		' reads "Delete Constraint".
		cmsItemUserDefDelete.Text = "Delete Constraint"
		If numSel <> 1 Then cmsItemUserDefDelete.Text &= "s (" & numSel & ")"

		cmsItemUserDefCopy.Text = "Copy Constraint"
		If numSel <> 1 Then cmsItemUserDefCopy.Text &= "s (" & numSel & ")"

		cmsItemUserDefPasteClip.Text = "Paste Constraint"
		If newCount <> 1 Then cmsItemUserDefPasteClip.Text &= "s (" & newCount & ")"
		cmsItemUserDefPasteClip.Text &= " from Clipboard"

		gridUserDefCons.Focus()
		cmsItemAddUserDefCons.Text = "Add Constraint"
		If _num2Add <> 1 Then cmsItemAddUserDefCons.Text &= "s (" & _num2Add & ")"

		Dim selResp As EchelonConstraint = GetSelectedUserDefCon()
		' Enabled only when the single selected constraint has messages; the label names that
		' constraint.
		With cmsItemUserDefShowAllMsgs
			.Enabled = selResp IsNot Nothing AndAlso Not MyEchelonDataTester.Test(selResp).IsEmpty
			.Text = "Show All"
			If selResp IsNot Nothing Then .Text &= " """ & selResp.StringID & """"
			.Text &= " Messages"
		End With

	End Sub

	''' <summary>
	''' Enter validates the count and, if it is valid, adds that many constraints; Escape restores
	''' the last valid count.
	''' </summary>
	Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
		If e.KeyChar = ControlChars.Cr Then
			Dim args As New CancelEventArgs()
			txtNum2Add_Validating(sender, args)
			If Not args.Cancel Then
				btnAddNewUserDef_Click(sender, e)
			End If
			e.Handled = True
		ElseIf e.KeyChar = ChrW(27) Then
			txtNum2Add.Text = _num2Add.ToString()
		End If
	End Sub

	''' <summary>
	''' Accepts whole numbers from 1 to 5000; "12" sets _num2Add to 12, while "0", "6000" or "abc"
	''' cancel validation and show why.
	''' </summary>
	Private Sub txtNum2Add_Validating(sender As Object, e As CancelEventArgs) Handles txtNum2Add.Validating
		Dim tmp As Integer = 0
		Dim parseSuccess As Boolean = Int32.TryParse(txtNum2Add.Text, tmp)
		e.Cancel = Not parseSuccess OrElse tmp < 1 OrElse tmp > 5000
		If Not e.Cancel Then
			_num2Add = tmp
		Else
			DisplayAddCountFieldErrorReasons(tmp, parseSuccess, 5000, frmBase.MMPropChangeCanceled)
		End If
	End Sub

	''' <summary>
	''' Counts rows as they are deleted, against the total primed by the Delete key, and clears the
	''' progress bar once all are done.
	''' </summary>
	Private Sub gridUserDefCons_BeforeDeleteRow(sender As Object, e As RowColEventArgs) Handles gridUserDefCons.BeforeDeleteRow
		_opProg.Current += 1
		sspbProgress.Value += 1
		If _opProg.IsDone Then
			_opProg.Reset(0, 0)
			ResetGeneralProgressBar(0, 0, 0, True, 0, "")
		End If
	End Sub

	Private Sub conGrid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridModCons.MouseMove, _
																				 gridPreDefCons.MouseMove, _
																				 gridSubechCons.MouseMove, _
																				 gridUserDefCons.MouseMove
		Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

		' Uses the grid's tooltip table from _propDescs, so each handled grid must be registered
		' in OnLoad.
		HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
	End Sub

    ''' <summary>
    ''' In drag mode a press starts a copy-only drag carrying the selected constraints.
    ''' </summary>
    Private Sub gridUserDefCons_MouseDown(sender As Object, e As MouseEventArgs) Handles gridUserDefCons.MouseDown
        If _inDragMode Then
			gridUserDefCons.DoDragDrop(GetSelectedBoundRowItems(Of EchelonConstraint)(gridUserDefCons, True), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode; Delete primes _opProg and the progress bar with the number of
    ''' selected rows before rows are removed.
    ''' </summary>
    Private Sub gridUserDefCons_KeyDown(sender As Object, e As KeyEventArgs) Handles gridUserDefCons.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        ElseIf e.KeyCode = Keys.Delete Then
            Dim num As Integer = SelectedRowCount(gridUserDefCons, False)
            _opProg.Reset(num, 0)
            ResetGeneralProgressBar(num, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridUserDefCons_KeyUp(sender As Object, e As KeyEventArgs) Handles gridUserDefCons.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode()
        End If
	End Sub

	''' <summary>
	''' Left clicks drop the prototype menu just below the button.
	''' </summary>
	Private Sub btnAddNewPreDef_MouseUp(sender As Object, e As MouseEventArgs) Handles btnAddNewPreDef.MouseUp
		If e.Button = MouseButtons.Left Then
			cmAddBtnItems.Show(btnAddNewPreDef, 0, btnAddNewPreDef.Height)
		End If
	End Sub

	''' <summary>
	''' A prototype item is disabled when a predefined constraint already has its text as StringID,
	''' so each prototype name can be added only once.
	''' </summary>
	Private Sub cmAddBtnItems_Opening(sender As Object, e As CancelEventArgs) Handles cmAddBtnItems.Opening
		For Each c As ToolStripMenuItem In cmAddBtnItems.Items
			c.Enabled = True
			Dim cname As String = c.Text
			For Each test As EchelonConstraint In myEchelon.PreDefinedConstraints
				If test.StringID = cname Then
					c.Enabled = False
					Exit For
				End If
			Next
		Next
    End Sub

	Private Sub gridSubCons_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSubechCons.KeyDown, _
																				 gridModCons.KeyDown
		' Generic event handler for checking keyboard presses
		' that will trigger the gridModCons or gridSubechCons
		' after edit event. Used to update progress bar seen prior to multiple
		' repsonse data edits. Need to check for space press because space
		' bar check will trigger after edit event. Don't need to worry about
		' delete key being pressed b/c will trigger before delete row event
		If e.KeyCode = Keys.Space Then
			' The batch size is the number of selected rows in the grid that got the key.
			_opProg.Reset(SelectedRowCount(DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid), False), 0)
            e.Handled = True
		End If
    End Sub

	''' <summary>
	''' As the dialog moves to another constraint, listeners go back onto the one it left and come
	''' off the new one. The grid cursor then follows the new constraint by reference, or is cleared
	''' when it is not in the list.
	''' </summary>
	Private Sub respFuncFrm_SelectedResponseFunctionChanged(sender As Object, args As ModifiedValueEventArgs(Of ResponseFunction))
		If _extDat IsNot Nothing Then
			_editCon = DirectCast(args.NewValue, EchelonConstraint)
			AddConstraintListeners(DirectCast(args.OldValue, EchelonConstraint))
			RemoveConstraintListeners(_editCon)
			Dim newRow As Integer = _extDat.rfList.IndexOf(args.NewValue, ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
			' A list index converts to a grid row by adding the fixed rows; -1 stays -1, leaving
			' no row selected.
			_extDat.grid.Row = If(newRow = -1, -1, newRow + _extDat.grid.Rows.Fixed)
		End If
	End Sub

	''' <summary>
	''' Holds the list and grid of the current response data session so the dialog callback can keep
	''' the grid cursor in step.
	''' </summary>
	Private Class ExtData
		Public rfList As IReadOnlyList(Of ResponseFunction)
		Public grid As C1FlexGrid
	End Class

	Private ReadOnly _extDat As New ExtData()

	''' <summary>
	''' While the modal dialog is open the edited constraint's listeners are detached, so edits made
	''' there do not reach this form until it closes. Afterwards listeners are restored on whichever
	''' constraint the dialog ended on, and checks are flagged to run again.
	''' </summary>
	Private Sub EditResponseData(ofCon As EchelonConstraint, others As IReadOnlyList(Of EchelonConstraint), otherGrid As C1FlexGrid)
        If ofCon Is Nothing Then Return
		RemoveConstraintListeners(ofCon)
		_editCon = ofCon
		' The dialog walks this view over the same list the grid shows, which lets it navigate
		' between those constraints.
		Dim rfView As New ListBaseView(Of EchelonConstraint, ResponseFunction)(others)

		_extDat.rfList = rfView
		_extDat.grid = otherGrid

		Using frm As New frmEditDiscreteResponseData(ofCon, MyUtilities, rfView)
			AddHandler frm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
			_editForm = frm
			frm.ShowDialog()
			_editForm = Nothing
			RemoveHandler frm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
		End Using
		AddConstraintListeners(_editCon)
		_editCon = Nothing
		NeedsChecks = True
	End Sub

	''' <summary>
	''' Focus on a main grid makes it the current grid and refreshes both subordinate grids for its
	''' selection.
	''' </summary>
	Private Sub gridCons_GotFocus(sender As Object, e As EventArgs) Handles gridPreDefCons.GotFocus, gridUserDefCons.GotFocus
		_currGrid = TryCast(sender, C1FlexGrid)
		UpdateModConChecks()
		UpdateSubechConChecks()
		ManageSubechConGrid()
		ManageModConGrid()
	End Sub

	Private Sub cmsItemUserDefCopy_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefCopy.Click
		' Duplicates the selected rows through DropConstraint, which clones each one when the
		' effect is Copy.
		DuplicateItems(Of EchelonConstraint)(gridUserDefCons, AddressOf DropConstraint)
	End Sub

	''' <summary>
	''' Shows every message the tester reports for the single selected constraint.
	''' </summary>
	Private Sub cmsItemUserDefShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefShowAllMsgs.Click
		Dim selResp As EchelonConstraint = GetSelectedUserDefCon()
		If selResp IsNot Nothing Then
			MMShowAllMessages.HeaderText = "The following are all reported messages of " & selResp.GetTypeAndIDString()
			MMShowAllMessages.Show(MyEchelonDataTester.Test(selResp))
		End If
    End Sub

    Private Sub cmsItemUserConCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemUserConCopyWithHead.Click
		CopyGridData(gridUserDefCons, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemUserConCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemUserConCopyWithoutHead.Click
		CopyGridData(gridUserDefCons, ClipboardCopyModeEnum.DataOnly)
	End Sub

    Private Sub cmsItemUserDefCopyClip_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefCopyClip.Click
        ' Puts the selected constraints on the clipboard in the "Archive" format read by the paste
        ' item.
        UtilFuncs.CopyItemsToClipboard(gridUserDefCons.GetSelectedBoundRowItems(Of EchelonConstraint)(False), "Archive", Nothing, Nothing)
    End Sub

    Private Sub cmsItemUserDefPasteClip_Click(sender As Object, e As EventArgs) Handles cmsItemUserDefPasteClip.Click
		Dim errLog As New Log()
        ' Pasted constraints are added to the echelon's constraints, and any problems are
        ' collected in errLog and shown together.
        UtilFuncs.PasteItemsFromClipboard(Of EchelonConstraint)(myEchelon.Constraints, errLog, True, myEchelon)
        If Not errLog.IsEmpty Then MMPasteErrors.Show(errLog)
    End Sub


End Class
