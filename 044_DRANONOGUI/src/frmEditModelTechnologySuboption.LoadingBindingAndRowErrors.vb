Imports System.ComponentModel
Imports System.Text
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI
Imports Common.Identified
Imports Common.Logging
Imports Common.Numeric
Imports Common.Numeric.Calculus
Imports Common.Units
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
Imports Common.Entities
Imports Common.Collections.SpecialCollections
Partial Public Class frmEditModelTechnologySuboption
	Inherits TMOModelForm

#Region "Constructors"

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)

		'Set up the grids.
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFuncEqMods, True, True)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridConImplEffs, True, False)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridConSustEffs, True, False)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridConSalvEffs, True, False)

		' The cell button in the equation modifications grid opens the notes editor.
		AddHandler gridFuncEqMods.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

		'Set up the special styles that we use for grids.
		_disabledStyle = gridConSustEffs.Styles.Add("Disabled")
		_disabledStyle.BackColor = Color.LightGray
		' Shows at least three decimals and up to nine. For example 0.5 shows as "0.500" and
		' 0.1234567 as "0.1234567".
		_disabledStyle.Format = "0.000######"
		_readOnlyStyle = gridFuncEqMods.Styles.Add("ReadOnly")
		_readOnlyStyle.BackColor = Color.LightGray

		'Set up the implementation and salvage effects column(s).
		gridConImplEffs.Rows(0).AllowMerging = True
		gridConSustEffs.Rows(0).AllowMerging = True
		gridConSalvEffs.Rows(0).AllowMerging = True
		Dim dateCol As Column = gridConImplEffs.Cols("DateNoBind")
		dateCol.Style = gridConImplEffs.Styles.Fixed
		dateCol.Format = "MM/dd/yyyy"
		dateCol = gridConSustEffs.Cols("DateNoBind")
		dateCol.Style = gridConSustEffs.Styles.Fixed
		dateCol.Format = "MM/dd/yyyy"
		dateCol = gridConSalvEffs.Cols("DateNoBind")
		dateCol.Style = gridConSalvEffs.Styles.Fixed
		dateCol.Format = "MM/dd/yyyy"

		gridFuncEqMods.Cols("Notes").Style = gridFuncEqMods.Styles("NotesStyle")

		' Property descriptions are keyed by grid, so each grid shows its own set.
		_propDescs(gridCons) = CON_PROP_DESCRIPTIONS
		_propDescs(gridRess) = RES_PROP_DESCRIPTIONS
		_propDescs(gridComps) = COMP_PROP_DESCRIPTIONS
		_propDescs(gridFuncs) = MODFUNC_PROP_DESCRIPTIONS
		_propDescs(gridFuncEqMods) = EQ_MOD_PROP_DESCRIPTIONS

		RebindGrid(gridCons, Me.Model.EffectedConstraints, Nothing,
			Sub(s, evt) conList_SortApplied(s, evt))

		' Since we've added gridProbs directly to the controls in the layout editor, we must
		' initialize the grid as we would an unbound grid by providing it with at least two rows.

		Dim tmpList As New UIDObservableKeyedBindingList(Of BasicUniquelyIdentified)
		' Two placeholder items give the grid exactly rows 1 and 2 below the fixed header row 0.
		' The With block below formats those three rows, so both items must stay.
		tmpList.Add(New BasicUniquelyIdentified())
		tmpList.Add(New BasicUniquelyIdentified())
		gridProbs.DataSource = tmpList
		With gridProbs
			.Rows(0).DataType = GetType(Date)        ' row 0 contains dates and is not edit-able at all
			.Rows(0).Format = "d"
			.Rows(0).TextAlign = TextAlignEnum.CenterCenter
			.Rows(1).DataType = GetType(Double)
			' Shows one to three decimals. For example 0.5 shows as "0.5" and 0.12345 as "0.123".
			.Rows(1).Format = "0.0##"
			.Rows(1).Caption = "Use"
			.Rows(1).TextAlign = TextAlignEnum.RightCenter
			.Rows(2).DataType = GetType(Double)
			.Rows(2).Format = "0.0##"
			.Rows(2).Caption = "Implementation"
			.Rows(2).TextAlign = TextAlignEnum.RightCenter
		End With

		' For a shared suboption the name and both probability rows are read-only, and selection
		' is fixed.
		If TypeOf mySuboption Is SharedModelTechnologySuboption Then
			_shared = True
			txtName.ReadOnly = True

			With gridProbs.Rows(1)
				.Style.BackColor = Color.LightGray
				.AllowEditing = False
			End With
			With gridProbs.Rows(2)
				.Style.BackColor = Color.LightGray
				.AllowEditing = False
			End With

			ckbSelected.Enabled = False 'Shared suboptions must always be selected.

		End If

		' Shows the count that will be used until a new value passes validation.
		txtNumEqMod2Add.Text = _numEqMod2Add.ToString()

		'Add each operation type to the equation modification operation type combo list.
		Dim operations As String = String.Empty
		' Each OperationType name becomes one entry of the pipe-separated combo list, so a new
		' enum member appears in the dropdown without changes here.
		For Each o In [Enum].GetValues(GetType(EquationModification.OperationType))
			operations += o.ToString() & "|"
		Next
		gridFuncEqMods.Cols("Operation").ComboList = operations

		RefreshFunctionDataMap() ' need one of these too

		C1Common.UtilFuncs.InstallErrorIcons(ilErrors)

		' gray out read-only fields
		gridCons.Cols("Units").Style.BackColor = Color.LightGray

		' initialize like a multi-select grid
		' (i.e., the user can directly select many cells using the mouse)
		RegisterGridForTrimOnPaste(gridProbs)
		RegisterGridForTrimOnPaste(gridComps)
		RegisterGridForTrimOnPaste(gridConImplEffs)
		RegisterGridForTrimOnPaste(gridConSustEffs)
		RegisterGridForTrimOnPaste(gridConSalvEffs)
		RegisterGridForTrimOnPaste(gridFuncs, "MOPMult")
		RegisterGridForTrimOnPaste(gridFuncEqMods, "Quantity")

		'Only set up the column properties of the probabilities grid.
		' note that the suboption set accessor includes the reaction of adding the first row to the probabilities grid
		' we want to set up the columns *before* the first row so that the columns' properties (e.g. NumericMax) will
		' be respected as the cells are being set up in the grid (e.g. if NumericMax is set after the first row is added
		' then cells in the first row will not be affected by NumericMax)
		' (sequence diagram will be helpful in understanding)
		RebuildProbColumns()

		' initialize effect grids
		RebindConImplEffectsGrid()
		RebindConSalvEffectsGrid()
		RebindConSustEffectsGrid()

		' add the extra rows that the user is allowed to enter
		RebuildConImplEffectsRows()
		RebuildConSalvEffectsRows()
		RebuildConSustEffectsRows()

		' labels on the left should be pre-filled so we can set cell values directly in code
		gridConSalvEffs(1, 0) = "Implementation Date"
		gridConSustEffs(1, 0) = "Implementation Date"
		gridConImplEffs(1, 0) = "Implementation Date"

		' The suboption is set last so its data lands in grids whose columns, rows and styles
		' already exist.
		SetSuboption(mySuboption)

		'Initialize controls on the main tab.
		AddHandler txtName.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
		AddHandler txtName.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

		' initialize properties of the graph (see also corresponding code in designer)
		With gntResMods
			.ChartGroups(0).Use3D = False

			Dim highlight As Highlight = .ChartGroups(0).ChartData.HighLight
			' The point under the mouse is highlighted with a yellow-to-white diagonal gradient.
			highlight.Activation = HighlightActivationEnum.PointUnderCursor
			highlight.FillStyle.Color1 = Color.Yellow
			highlight.FillStyle.Color2 = Color.White
			highlight.FillStyle.FillType = FillTypeEnum.Gradient
			highlight.FillStyle.GradientStyle = GradientStyleEnum.ForwardDiagonal
			highlight.Appearance = DataAppearanceEnum.AllChanges
		End With
	End Sub

	Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
		' Listener removal must come before mySuboption is cleared at the end, because
		' RemoveAllEqModListeners reads mySuboption and exits when it is Nothing.
		RemoveSuboptionListeners(mySuboption)
		RemoveAllEqModListeners()

		RebindGrid(Of ModelFunction)(gridFuncs, Nothing, Nothing,
				   Sub(s, evt) funcList_SortApplied(s, evt))
		RebindGrid(Of ModelConstraint)(gridCons, Nothing, Nothing,
				   Sub(s, evt) conList_SortApplied(s, evt))
		RebindGrid(Of ModelResource)(gridRess, Nothing, Nothing,
				   Sub(s, evt) resList_SortApplied(s, evt))
		RebindGrid(Of ModelComponent)(gridComps, Nothing, Nothing,
				   Sub(s, evt) compList_SortApplied(s, evt))

		UnbindEqModsGrid()
		' also, we know of no way to unbind the grids used for effects

		gridProbs.DataSource = Nothing

		' in case the form is properly disposed (e.g. garbage-collected), not
		' just closed, reset the data sources (otherwise these lists linger)
		ModelTechnologyOptionBindingSource.DataSource = GetType(ModelTechnologyOption)
		ModelTechnologySuboptionBindingSource.DataSource = GetType(ModelTechnologySuboption)

		myOption = Nothing
		mySuboption = Nothing

		' The base close handling runs only after all grids are unbound and references released.
		MyBase.OnFormClosed(e)
	End Sub

#End Region 'Constructors

#Region "Constants"

	Protected Overrides ReadOnly Property HelpTopic As String
		Get
			Return "ModelTechnologySuboptionsInput.html"
		End Get
	End Property

#End Region 'Constants

#Region "Properties"

	''' <summary>
	''' The start comes from the outer time provider but the end from the inner one.
	''' </summary>
	Protected ReadOnly Property StartDate() As Date
		Get
			Return mySuboption.OuterTimeProvider.StartDate
		End Get
	End Property

	Protected ReadOnly Property EndDate() As Date
		Get
			Return mySuboption.InnerTimeProvider.EndDate
		End Get
	End Property

	Private ReadOnly Property AxisBoundsChanged() As Boolean
		Get
			If mySuboption Is Nothing Then Return False ' as a safe-guard, we should never get here

			With gntResMods.ChartArea.AxisY

				' The Y axis holds dates as OLE Automation doubles. The time axis is rearranged
				' only when either bound differs from the last recorded value.
				If Date.Compare(Date.FromOADate(.Min), _lastAxMin) <> 0 Then Return True
				If Date.Compare(Date.FromOADate(.Max), _lastAxMax) <> 0 Then Return True
				Return False

			End With
		End Get
	End Property

#End Region ' End Properties

#Region "gntResMods events and prop changed"

	Private Sub gntResMods_ChartChanged(sender As Object, e As EventArgs) Handles gntResMods.ChartChanged
		' whenever a chart is "defined" or another change occurs, that probably create a different set of gridlines
		' we automatically add gridlines for each week of the simulation (axisX)
		If AxisBoundsChanged Then DRANONO.GUI.Controls.UtilFuncs.DefaultArrangeTimeAxis(gntResMods, myModel)
	End Sub

#End Region

#Region "Refresh DataMaps and ComboLists"
	Private Sub RefreshCutsetDataMap(ByVal ofRow As Integer)
		Dim mod_eff As EquationModification = GetEqMod(ofRow)
		If mod_eff Is Nothing Then Exit Sub

		Dim CutsetDataMap As New Common.Collections.SortedDictionary(Of Cutset, String)(StringIdentifiedComparer(Of Cutset).INSTANCE)
		If mod_eff.Function IsNot Nothing Then
			Dim model_func As ModelFunction = mod_eff.Function
		End If

		' When there are no entries the column gets no DataMap at all, rather than an empty one.
		If CutsetDataMap.Count > 0 Then
			gridFuncEqMods.Cols("Cutset").DataMap = CutsetDataMap
		Else
			gridFuncEqMods.Cols("Cutset").DataMap = Nothing
		End If
	End Sub

	Private Sub RefreshEquationTermComboList(ByVal ofRow As Integer)
		Dim mod_eq As EquationModification = GetEqMod(ofRow)
		If mod_eq Is Nothing Then Exit Sub
		Dim col As Column = gridFuncEqMods.Cols("EquationTermNoBind")
		' No term can be offered until both a function and a cutset are chosen.
		If mod_eq.Function Is Nothing OrElse mod_eq.Cutset Is Nothing Then
			col.ComboList = String.Empty
		Else
			Dim ct As IEquationTerm

			' initialize the combo list with the Func's term name & units (or name/units for a CCT, if apropriate)
			If TypeOf mod_eq.Cutset Is SimpleCutset Then
				Dim cc_cut As SimpleCutset = DirectCast(mod_eq.Cutset, SimpleCutset)
				ct = cc_cut.Term
				If ct Is Nothing Then
					col.ComboList = String.Empty
				Else
					' A simple cutset offers its single term, plus "<None>" to clear the
					' selection.
					col.ComboList = ct.StringID & "|" & "<None>"
				End If
			Else
				Dim sb As New StringBuilder()
				sb.Append("<None>")

				col.ComboList = sb.ToString()

			End If
		End If
	End Sub

	Private Sub RefreshFunctionDataMap()
		Dim funcDataMap As New Common.Collections.SortedDictionary(Of ModelFunction, String)(StringIdentifiedComparer(Of ModelFunction).INSTANCE)

		gridFuncEqMods.Cols("Function").DataMap = funcDataMap
	End Sub

	Private Function GetProbabilityColumn(ByVal ofDate As Date) As Integer
		' The column is the count of time intervals from the model's start date to ofDate, shifted
		' past the fixed columns. For example, a date three intervals after the model start with
		' one fixed column maps to column 4.
		Return myModel.NumTimeIntervals(myModel.StartDate, ofDate, True) + gridProbs.Cols.Fixed
	End Function

#End Region 'Refresh DataMaps and ComboLists

#Region "Menu options"

#Region "File"

	Private Sub btnNotes_Click(sender As Object, e As EventArgs) Handles btnNotes.Click
		UtilFuncs.EditNotes(mySuboption, False)
	End Sub

#End Region 'File

#End Region 'Menu options

#Region "Helper methods"

	Private Sub txtNumEqMod2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNumEqMod2Add.KeyPress
		If e.KeyChar = Chr(Keys.Enter) Then
			Dim cancel As New CancelEventArgs()
			' Enter runs the same validation as leaving the box, and adds modifications only if
			' that validation passes. Handled stops the text box from processing the key itself.
			txtNumEqMod2Add_Validating(sender, cancel)
			If Not cancel.Cancel Then btnAddEqMod_Click(sender, e)
			e.Handled = True
		ElseIf e.KeyChar = Chr(Keys.Escape) Then
			' Escape restores the last accepted count, not the typed text.
			txtNumEqMod2Add.Text = _numEqMod2Add.ToString()
		End If
	End Sub

	Private Sub txtNumEqMod2Add_Validating(sender As Object, e As CancelEventArgs) Handles txtNumEqMod2Add.Validating
		Dim val As Integer = 0
		Dim parsed As Boolean = Integer.TryParse(txtNumEqMod2Add.Text, val)
		' Only whole numbers from 1 to 5000 are accepted. A failed parse leaves val at 0, so it
		' also fails the lower bound. On rejection _numEqMod2Add keeps its previous value.
		e.Cancel = Not parsed OrElse val < 1 OrElse val > 5000
		If Not e.Cancel Then
			_numEqMod2Add = val
		Else
			' The parsed value, the parse result and the upper limit let the message name which
			' check failed.
			DisplayAddCountFieldErrorReasons(val, parsed, 5000, frmBase.MMPropChangeCanceled)
		End If
	End Sub

#End Region ' End Helper methods

#Region "Event handling (Add/RemoveListeners)"

	Private Sub AddEqModListeners(ByVal eqMod As EquationModification)
		If eqMod Is Nothing Then Exit Sub
		AddAllValueChangeEvents(eqMod, "EquationTerm", "Function", "Cutset", "Operation", "Quantity", "StringID", "Notes")
	End Sub

	Private Sub AddAllEqModListeners()
		Dim suboption As ModelTechnologySuboption = mySuboption
		If suboption Is Nothing Then Exit Sub
		' Note we have no equation modifications specific to the suboption
	End Sub

	Private Sub RemoveEqModListeners(ByVal eqMod As EquationModification)
		If eqMod Is Nothing Then Exit Sub
		RemoveAllValueChangeEvents(eqMod, "EquationTerm", "Function", "Cutset", "Operation", "Quantity", "StringID", "Notes")
	End Sub

	Private Sub RemoveAllEqModListeners()
		Dim suboption As ModelTechnologySuboption = mySuboption
		If suboption Is Nothing Then Exit Sub
		' Note we have no equation modifications specific to the suboption
	End Sub

#End Region 'Event handling (Add/RemoveListeners)

#Region "Property changed event handling"


	Private Sub eqMod_ChangedProp_ForCellStyles(Of VT)(ByVal who As EquationModification, ByVal args As ModifiedValueWithUndoEventArgs(Of VT))
		' no special handling necessary based on cell styles (w/o a grid)
	End Sub

#End Region 'Property changed event handling


	Private Sub RebindConImplEffectsGrid()
		Dim tframe As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe() ' includes startDate

		RebindGrid(gridConImplEffs, New KeyIsValueObservableKeyedBindingList(Of Date)(tframe, 0, SortType.Default), Nothing, Nothing)

		' add dates as the row captions (or we can simply provide a caption node like with our grids, or not label them at all)
		Dim row = gridConImplEffs.Rows.Fixed 'was 1 so skips initial values/dates
		' Captions are assigned in tframe's enumeration order starting at the first non-fixed row.
		' They line up with the bound rows only while the binding list sorts in the same order as
		' tframe.
		For Each row_date As Date In tframe
			gridConImplEffs.Rows(row).Caption = row_date.ToShortDateString()
			row += 1
		Next
	End Sub

	Private Sub RebindConSustEffectsGrid()
		Dim tframe As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe() ' includes startDate

		RebindGrid(gridConSustEffs, New KeyIsValueObservableKeyedBindingList(Of Date)(tframe, 0, SortType.Default), Nothing, Nothing)

		' add dates as the row captions (or we can simply provide a caption node like with our grids, or not label them at all)
		Dim row = gridConSustEffs.Rows.Fixed 'was 1 so skips initial values/dates
		' Captions follow tframe order from the first non-fixed row, matching the ascending bound
		' list.
		For Each row_date As Date In tframe
			gridConSustEffs.Rows(row).Caption = row_date.ToShortDateString()
			row += 1
		Next
	End Sub

	Private Sub RebindConSalvEffectsGrid()
		Dim tframe As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe() ' includes startDate

		RebindGrid(gridConSalvEffs, New KeyIsValueObservableKeyedBindingList(Of Date)(tframe, 0, SortType.Default), Nothing, Nothing)

		' add dates as the row captions (or we can simply provide a caption node like with our grids, or not label them at all)
		Dim row = gridConSalvEffs.Rows.Fixed 'was 1 so skips initial values/dates
		' Captions follow tframe order from the first non-fixed row, matching the ascending bound
		' list.
		For Each row_date As Date In tframe
			gridConSalvEffs.Rows(row).Caption = row_date.ToShortDateString()
			row += 1
		Next
	End Sub

	Private Sub UnbindEqModsGrid()
	End Sub

	Private Sub RebindEqModsGrid()
	End Sub

	Private Function UpdateConGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
		Dim tester As New MyModelDataTester(mySuboption)

		' validate
		Dim log As Log = UpdateRowErrors(Of Constraint)(gridCons, AddressOf tester.Test, True, False)

		' update category icon
		cdtpConEffs.ImageIndex = If(log.IsEmpty, -1, log.MostSeriousEntryCategory)

		Return errLog.Merge(log)
	End Function

	Private Function UpdateResourceGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
		Dim tester As New MyModelDataTester(mySuboption)

		' validate
		Dim log As Log = UpdateRowErrors(Of Resource)(gridRess, AddressOf tester.Test, True, False)

		' update category icon
		cdtpResEffs.ImageIndex = If(log.IsEmpty, -1, log.MostSeriousEntryCategory)

		Return errLog.Merge(log)
	End Function

	Private Function UpdateEqModGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
		Dim tester As New MyModelDataTester(mySuboption)

		' validate
		Dim log As Log = UpdateRowErrors(Of EquationModification)(gridFuncEqMods, AddressOf tester.Test, True, False)

		' update category icon
		tpEqMods.ImageIndex = If(log.IsEmpty, -1, log.MostSeriousEntryCategory)
		' The function-effects tab shows the same icon as the equation modifications tab.
		cdtpFuncEffs.ImageIndex = tpEqMods.ImageIndex

		Return errLog.Merge(log)
	End Function

	Private Function GetTimeframeProvider() As ITimeframeProvider
		' This is the same provider that StartDate reads.
		Return mySuboption.OuterTimeProvider
	End Function

#Region "Constraints Grid event handling and prop changed"


	Private Function GetCon(ByVal ofRow As Integer) As ModelConstraint
		Return GetBoundRowItem(Of ModelConstraint)(gridCons, ofRow)
	End Function

	Private Function GetSelectedConstraint() As ModelConstraint
		Return GetCon(gridCons.RowSel)
	End Function

#End Region 'Constraints Grid event handling


#Region "Resource Grid event handling and prop changed"

	Private Function GetRes(ByVal ofRow As Integer) As ModelResource
		Return GetBoundRowItem(Of ModelResource)(gridRess, ofRow)
	End Function

	Private Function GetSelectedResource() As ModelResource
		Return GetRes(gridRess.RowSel)
	End Function

#End Region 'Resource Grid event handling and prop changed


#Region "ModelComponent Effects Grid event handling and prop changed"

	Private Function GetComp(ByVal ofRow As Integer) As ModelComponent
		Return GetBoundRowItem(Of ModelComponent)(gridComps, ofRow)
	End Function

	Private Function GetSelectedComponent() As ModelComponent
		Return GetComp(gridComps.RowSel)
	End Function

#End Region 'Effects on Process Equipment Grid event handling and prop changed

#Region "ModelFunction Effects Modifiers Grid event handling and prop changed"

	Private Function GetFunc(ByVal ofRow As Integer) As ModelFunction
		Return GetBoundRowItem(Of ModelFunction)(gridFuncs, ofRow)
	End Function

	Private Function GetSelectedModelFunction() As ModelFunction
		Return GetFunc(gridFuncs.RowSel)
	End Function

#End Region ' ModelFunction Grid event handling and prop changed


	Private Sub UpdateCompEffectCellStyle(ByVal ofRow As Integer)
		Dim ent As ModelComponent = GetComp(ofRow)
		If ent Is Nothing Then Exit Sub
	End Sub

	Private Sub UpdateAllCompEffectCellStyles()
		With gridComps
			' Only data rows are visited; fixed header rows are skipped.
			For row As Integer = .Rows.Fixed To .Rows.Count - 1
				UpdateCompEffectCellStyle(row)
			Next
		End With
	End Sub

	Private Sub UpdateModFuncEffectCellStyle(ByVal ofRow As Integer)
		Dim ent As ModelFunction = GetFunc(ofRow)
		If ent Is Nothing Then Exit Sub
	End Sub

	Private Sub UpdateAllModFuncEffectCellStyles()
		With gridFuncs
			' Only data rows are visited; fixed header rows are skipped.
			For row As Integer = .Rows.Fixed To .Rows.Count - 1
				UpdateModFuncEffectCellStyle(row)
			Next
		End With
	End Sub


#Region "Error & warning field indicators"

	Private Function UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)

		' The name check's result is both shown beside txtName and added to the log.
		errLog.AddEntry(SetError(txtName, mySuboption.CheckStringID(), ErrorIconAlignment.MiddleRight))

		Return errLog
	End Function

	Private Sub UpdateFunctionChecks()
		With gridFuncs
			' Only data rows are visited; fixed header rows are skipped.
			For row As Integer = .Rows.Fixed To .Rows.Count - 1
				UpdateFunctionCheck(row)
			Next
		End With
	End Sub

	Private Sub UpdateFunctionCheck(ByVal ofRow As Integer)
		Dim myFunc As ModelFunction = GetFunc(ofRow)
		If myFunc Is Nothing Then Exit Sub

	End Sub

#End Region

End Class
