#Region "Option Statements"

Option Explicit On
Option Strict On

#End Region

#Region "Namespace Imports"

Imports System.ComponentModel
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Undoing
Imports Common.Identified
Imports Common.Util

#End Region


Partial Public Class frmEditSOSTechnologySuboption
	Inherits TMOSOSForm

#Region "Fields"

#End Region

#Region "Methods"

#Region "Eq Mods"
	Private Sub SetEqModCellStyles(ofRow As Integer)
		Dim em As EquationModification = Me.GetEqMod(ofRow)
		If em Is Nothing Then Exit Sub
		Dim cutsetCol As Integer = Me.gridFuncEqMods.Cols("Cutset").Index
		Dim termCol As Integer = Me.gridFuncEqMods.Cols("EquationTermNoBind").Index
		Dim qtyCol As Integer = Me.gridFuncEqMods.Cols("Quantity").Index

		Dim noneStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
		' Each cell stays read-only until the field to its left is set. The cutset cell takes
		' its style from Function, the term cell from Cutset, and the quantity cell from
		' EquationTerm. A Nothing style clears any earlier read-only style.
		Dim funcStyle As C1.Win.C1FlexGrid.CellStyle = If(em.Function Is Nothing, _readOnlyStyle, noneStyle)
		Dim cutsetStyle As C1.Win.C1FlexGrid.CellStyle = If(em.Cutset Is Nothing, _readOnlyStyle, noneStyle)
		Dim termStyle As C1.Win.C1FlexGrid.CellStyle = If(em.EquationTerm Is Nothing, _readOnlyStyle, noneStyle)

		Me.gridFuncEqMods.SetCellStyle(ofRow, cutsetCol, funcStyle)
		Me.gridFuncEqMods.SetCellStyle(ofRow, termCol, cutsetStyle)
		Me.gridFuncEqMods.SetCellStyle(ofRow, qtyCol, termStyle)
	End Sub

	''' <summary>
	''' Fixed rows are skipped because they have no equation modification.
	''' </summary>
	Private Sub SetAllEqModCellStyles()
		With Me.gridFuncEqMods.Rows
			For r As Integer = .Fixed To .Count - 1
				SetEqModCellStyles(r)
			Next
		End With
	End Sub

#End Region

#Region "Constraint Efects"

	''' <summary>
	''' Finds the period end ImplDate defined for the given row within a constraint effect C1FlexGrid
	''' </summary>
	''' <param name="grid">Assumed to be either gridConImplEffs or gridConSustEffs</param>
	''' <param name="row"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetImplDate(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, row As Integer) As Date
		' The row must be a data row bound to a Date item.
		Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DateTime)(grid, row)
	End Function

	''' <summary>
	''' Finds the UseDate defined for the given column within a constraint effect C1FlexGrid. The returned
	''' date will either be the UseDate that represents the start of a period, or Date.MinValue
	''' if no such UseDate can be identified
	''' </summary>
	''' <param name="grid">Assumed to be either gridConImplEffs or gridConSustEffs</param>
	''' <param name="col"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetUseDate(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, col As Integer) As Date
		' find the last (highest row index) fixed row so we can find the IDate header
		If col < 1 Then Return Date.MinValue
		If col >= grid.Cols.Count Then Return Date.MinValue

		' The last fixed row holds the date headers written by the rebuild methods. The cell
		' must contain a boxed Date for the DirectCast to succeed.
		Return DirectCast(grid.Item(grid.Rows.Fixed - 1, col), Date)
	End Function

#End Region

#Region "Constraints"

	Private Sub gridCons_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCons.BeforeSort
		Dim list As ISortable(Of SOSConstraint) = TryCast(Me.GetConsGridDataSource(), ISortable(Of SOSConstraint))
		If list Is Nothing Then Exit Sub
		' The undo entry is created before the grid sorts so it holds the old comparer.
		' AfterSort records the new comparer and pushes it. Both handlers cast the same data
		' source, so when this exits early, AfterSort exits too.
		_conSortUndo = New UndoableSort(Of SOSConstraint)(list, "Sort constraints list by """ & Me.gridCons.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
	End Sub

	Private Sub gridCons_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCons.AfterSort
		Dim list As ISortable(Of SOSConstraint) = TryCast(Me.GetConsGridDataSource(), ISortable(Of SOSConstraint))
		If list Is Nothing Then Exit Sub
		_conSortUndo.NewComparer = list.Comparer
		Me.UndoStack.Push(_conSortUndo)
	End Sub

	Private Sub gridRess_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridRess.BeforeSort
		Dim list As ISortable(Of SOSResource) = TryCast(Me.GetResGridDataSource(), ISortable(Of SOSResource))
		If list Is Nothing Then Exit Sub
		_resSortUndo = New UndoableSort(Of SOSResource)(list, "Sort resources list by """ & Me.gridRess.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
	End Sub

	Private Sub gridRess_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridRess.AfterSort
		Dim list As ISortable(Of SOSResource) = TryCast(Me.GetResGridDataSource(), ISortable(Of SOSResource))
		If list Is Nothing Then Exit Sub
		_resSortUndo.NewComparer = list.Comparer
		Me.UndoStack.Push(_resSortUndo)
	End Sub

	''' <summary>
	''' Runs whenever the list reports a sort, so per-row state is rebuilt for the new row
	''' order.
	''' </summary>
	Private Sub conList_SortApplied(ByVal who As ISortable(Of SOSConstraint), ByVal args As EventArgs)
		Me.RefreshConstraintGrid()
	End Sub

	Private Sub resList_SortApplied(ByVal who As ISortable(Of SOSResource), ByVal args As EventArgs)
		Me.RefreshResourceGrid()
	End Sub

	Private Sub RefreshConstraintGrid()
		Me.UpdateConstraintChecks()
	End Sub

	Private Sub RefreshResourceGrid()
		Me.UpdateResourceChecks()
	End Sub

	Private Sub RefreshSOSFunctionGrid()
		Me.UpdateFunctionChecks()
		Me.UpdateFunctionGrid()
	End Sub


	Private Sub RebuildConImplEffectsRows()
		Dim keys As KeyIsValueObservableKeyedBindingList(Of Date) = Me.GetConImplEffectGridDataSource()
		If keys Is Nothing Then Exit Sub

		With Me.gridConImplEffs
			.BeginUpdate()
			' Column 0 is the row header, followed by one column per date. For example, 3
			' dates give 4 columns with dates in columns 1 to 3.
			.Cols.Count = 1 + keys.Count
			Dim r0 As Integer = .Rows.Fixed
			Dim c As Integer = 1
			For Each dt As Date In keys
				.Item(r0 - 1, c) = dt
				.Item(0, c) = "Implementation Effects"
				.Cols(c).DataType = GetType(Double)
				' Marks the cell where the k-th data row meets the k-th date column. With 2
				' fixed rows, column 1 maps to row 2 and column 3 to row 4.
				Dim r As Integer = r0 + c - 1
				.SetCellStyle(r, c, gridConImplEffs.Styles("Diagonal"))
				c += 1
			Next
			.EndUpdate()
		End With
	End Sub

	Private Sub RebuildConSustEffectsRows()
		Dim keys As KeyIsValueObservableKeyedBindingList(Of Date) = Me.GetConSustEffectGridDataSource()
		If keys Is Nothing Then Exit Sub

		With Me.gridConSustEffs
			.BeginUpdate()
			.Cols.Count = 1 + keys.Count
			Dim r0 As Integer = .Rows.Fixed
			Dim c As Integer = 1
			For Each dt As Date In keys
				.Item(r0 - 1, c) = dt
				.Item(0, c) = "Sustainment Effects"
				.Cols(c).DataType = GetType(Double)
				c += 1
			Next

			' Finally, update cell styles
			ResetConSustEffectCellStyles()

			.EndUpdate()
		End With
	End Sub

	''' <summary>
	''' Goes through sustainment effect cells and ensures each has the proper disabled style.
	''' </summary>
	Private Sub ResetConSustEffectCellStyles()
		With Me.gridConSustEffs
			For c As Integer = .Cols.Fixed To .Cols.Count - 1
				For r As Integer = .Rows.Fixed To .Rows.Count - 1
					' Nothing clears the disabled style from cells that have become usable
					' again.
					.SetCellStyle(r, c, If(IsUsableConSustEffectCell(r, c), Nothing, _disabledStyle))
				Next
			Next
		End With
	End Sub

	Private Sub RebuildConSalvEffectsRows()
		Dim keys As KeyIsValueObservableKeyedBindingList(Of Date) = Me.GetSalvageValueGridDataSource()
		If keys Is Nothing Then Exit Sub

		With Me.gridConSalvEffs
			.BeginUpdate()
			.Cols.Count = 1 + keys.Count

			Dim impStyle As C1.Win.C1FlexGrid.CellStyle = .Styles("ImportantText")

			Dim c As Integer = 1
			For Each dt As Date In keys
				.Item(.Rows.Fixed - 1, c) = dt
				.Item(0, c) = "Salvage Value (+) / Disposal Cost (-)"
				.Cols(c).DataType = GetType(Double)
				' Only the caption row is styled as important text.
				gridConSalvEffs.SetCellStyle(0, c, impStyle)
				c += 1
			Next

			' Update cell styles for all cells
			ResetConSalvEffectCellStyles()

			.EndUpdate()
		End With
	End Sub

	''' <summary>
	''' Sets the proper disabled style for all salvage effect cells.
	''' </summary>
	Private Sub ResetConSalvEffectCellStyles()
		With Me.gridConSalvEffs
			.BeginUpdate()
			For c As Integer = .Cols.Fixed To .Cols.Count - 1
				For r As Integer = .Rows.Fixed To .Rows.Count - 1
					' Nothing clears the disabled style from cells that have become usable
					' again.
					.SetCellStyle(r, c, If(IsUsableConSalvEffectCell(r, c), Nothing, _disabledStyle))
				Next
			Next
			.EndUpdate()
		End With
	End Sub

#End Region

#Region "Functions"

	Private Sub gridFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.BeforeSort
	End Sub

	Private Sub gridFuncs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.AfterSort
		Dim list As ISortable(Of SOSFunction) = TryCast(gridFuncs.DataSource, ISortable(Of SOSFunction))
		If list Is Nothing Then Exit Sub
		_mfSortUndo.NewComparer = list.Comparer
		Me.UndoStack.Push(_mfSortUndo)
	End Sub

	''' <summary>
	''' Runs whenever the function list reports a sort, so per-row state and grid rows are
	''' rebuilt for the new order.
	''' </summary>
	Private Sub funcList_SortApplied(ByVal who As ISortable(Of SOSFunction), ByVal args As EventArgs)
		Me.RefreshSOSFunctionGrid()
	End Sub

#End Region

#Region "Function Modifications"

	Private Sub gridFuncEqMods_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridFuncEqMods.BeforeDragRow
	End Sub

	Private Sub gridFuncEqMods_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncEqMods.BeforeSort
		Dim list As ISortable(Of EquationModification) = TryCast(Me.gridFuncEqMods.DataSource, ISortable(Of EquationModification))
		If list Is Nothing Then Exit Sub
		' The undo entry must be built before list.Sort runs so that it captures the comparer
		' in force before this sort.
		_eqModSortUndo = New UndoableSort(Of EquationModification)(list, "Sort equation modification list by """ & Me.gridFuncEqMods.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
		Dim termCol As Integer = Me.gridFuncEqMods.Cols("EquationTermNoBind").Index
		If e.Col = termCol Then
			' Any order other than Descending, including no order, sorts ascending.
			Dim ascending As ListSortDirection = If(e.Order = C1.Win.C1FlexGrid.SortFlags.Descending, ListSortDirection.Descending, ListSortDirection.Ascending)
			' The term column is sorted here instead of by the grid: modifications are
			' compared by EQ_TERM_PROP using StringIdentifiedComparer.
			list.Sort(New PropertyComparer(Of EquationModification)(EQ_TERM_PROP, ascending, StringIdentifiedComparer(Of IEquationTerm).INSTANCE, False), SortType.Default)
			' Raise the after sort event manually
			e.Handled = True
			' With Handled set, the grid does not sort this column itself. Calling AfterSort
			' directly still pushes the undo entry created above.
			gridFuncEqMods_AfterSort(sender, e)
		End If
	End Sub

	Private Sub gridFuncEqMods_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncEqMods.AfterSort
		Dim list As ISortable(Of EquationModification) = TryCast(Me.gridFuncEqMods.DataSource, ISortable(Of EquationModification))
		If list Is Nothing Then Exit Sub
		_eqModSortUndo.NewComparer = list.Comparer
		Me.UndoStack.Push(_eqModSortUndo)
	End Sub

	Private Sub eqModList_SortApplied(who As ISortable(Of EquationModification), args As EventArgs)
		Me.NeedsChecks(False, True, True, False) = True
	End Sub

#End Region

#Region "Constraint Effects"

	''' <summary>
	''' Determines whether the cell in the given row and column of gridConImplEffs is in the 
	''' range with dates and has an associated use date associated with its column.
	''' </summary>
	''' <param name="rowIndex"></param>
	''' <param name="colIndex"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function IsImplEffectDateCell(rowIndex As Integer, colIndex As Integer) As Boolean
		' Excludes fixed rows and column 0. Every other cell has both a row date and a column
		' date.
		Return rowIndex >= Me.gridConImplEffs.Rows.Fixed AndAlso rowIndex < Me.gridConImplEffs.Rows.Count AndAlso colIndex >= 1 AndAlso colIndex < Me.gridConImplEffs.Cols.Count
	End Function

	''' <summary>
	''' Determines whether the cell in the given row and column of gridConSustEffs is in the 
	''' range with dates and has an associated use date associated with its column.
	''' </summary>
	''' <param name="rowIndex"></param>
	''' <param name="colIndex"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function IsSustEffectDateCell(rowIndex As Integer, colIndex As Integer) As Boolean
		Return rowIndex >= Me.gridConSustEffs.Rows.Fixed AndAlso rowIndex < Me.gridConSustEffs.Rows.Count AndAlso colIndex >= 1 AndAlso colIndex < Me.gridConSustEffs.Cols.Count
	End Function

	''' <summary>
	''' Determines whether the cell in the given row and column of gridConSalvEffs is in the 
	''' range with dates and has an associated use date associated with its column.
	''' </summary>
	''' <param name="rowIndex"></param>
	''' <param name="colIndex"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function IsSalvEffectDateCell(rowIndex As Integer, colIndex As Integer) As Boolean
		Return rowIndex >= Me.gridConSalvEffs.Rows.Fixed AndAlso rowIndex < Me.gridConSalvEffs.Rows.Count AndAlso colIndex >= 1 AndAlso colIndex < Me.gridConSalvEffs.Cols.Count
	End Function

#Region "Date Retrieval"

	''' <summary>
	''' Gets the dates associated with the requested constraint, sustainment effect cell.
	''' </summary>
	''' <param name="rowIndex"></param>
	''' <param name="colIndex"></param>
	''' <returns>First will be implementation date, second will be use date</returns>
	''' <remarks></remarks>
	Private Function GetConSustEffectDates(rowIndex As Integer, colIndex As Integer) As Pair(Of Date, Date)
		' Out-of-range cells return a Date.MinValue pair. Callers test only First.
		Return If(Not IsSustEffectDateCell(rowIndex, colIndex), Common.Util.UtilFuncs.MakePair(Of Date, Date)(Date.MinValue, Date.MinValue), Common.Util.UtilFuncs.MakePair(Of Date, Date)(GetConSustEffectRowDate(rowIndex), GetConSustEffectColDate(colIndex)))
	End Function


	''' <summary>
	''' Gets the dates associated with the requested constraint, salvage value cell.
	''' </summary>
	''' <param name="rowIndex"></param>
	''' <param name="colIndex"></param>
	''' <returns>First will be implementation date, second will be use date</returns>
	''' <remarks></remarks>
	Private Function GetConSalvEffectDates(rowIndex As Integer, colIndex As Integer) As Pair(Of Date, Date)
		Return If(Not IsSalvEffectDateCell(rowIndex, colIndex), Common.Util.UtilFuncs.MakePair(Of Date, Date)(Date.MinValue, Date.MinValue), Common.Util.UtilFuncs.MakePair(Of Date, Date)(GetConSalvEffectRowDate(rowIndex), GetConSalvEffectColDate(colIndex)))
	End Function

	''' <summary>
	''' Gets the dates associated with the requested constraint, implementation effect cell.
	''' </summary>
	''' <param name="rowIndex"></param>
	''' <param name="colIndex"></param>
	''' <returns>First will be implementation date, second will be use date</returns>
	''' <remarks></remarks>
	Private Function GetConImplEffectDates(rowIndex As Integer, colIndex As Integer) As Pair(Of Date, Date)
		Return If(Not IsImplEffectDateCell(rowIndex, colIndex), Common.Util.UtilFuncs.MakePair(Of Date, Date)(Date.MinValue, Date.MinValue), Common.Util.UtilFuncs.MakePair(Of Date, Date)(GetConImplEffectRowDate(rowIndex), GetConImplEffectColDate(colIndex)))
	End Function

#End Region

#Region "Usability Checks"

	Private Function IsUsableConImplEffectCell(rowIndex As Integer, colIndex As Integer) As Boolean
		Dim dates As Pair(Of Date, Date) = GetConImplEffectDates(rowIndex, colIndex)
		If dates.First = Date.MinValue Then
			' Not actually usable
			Return False
		End If
		' We don't need to see where the date checks whether impl <= use.
		' When a use falls off of the back of our screen, it does not become
		' unused FROM THE CONSTRAINT (as opposed to from the function).
		' By saying that cells in the constraint grid with an I greater than their U are not usable,
		' then there is no way to appropriately edit and use the value of the I.
		Return True
	End Function

	Private Function IsUsableConSustEffectCell(rowIndex As Integer, colIndex As Integer) As Boolean
		Dim dates As Pair(Of Date, Date) = GetConSustEffectDates(rowIndex, colIndex)
		' Date.MinValue marks a cell outside the data area, with fixed rows or the header
		' column excluded.
		If dates.First = Date.MinValue Then
			Return False
		End If
		' A sustainment effect needs implementation on or before use. For example, a row
		' implemented in the second period is disabled in the first period's column.
		Return dates.First <= dates.Second
	End Function

	Private Function IsUsableConSalvEffectCell(rowIndex As Integer, colIndex As Integer) As Boolean
		' Returns False until both suboption and option are set, so styles can be reset before
		' the form is bound without failing.
		If Me.mySuboption Is Nothing OrElse Me.myOption Is Nothing Then Return False
		Dim isMaintainBaseline As Boolean = Me.mySuboption Is Me.myOption.MaintainBaselineSuboption
		Dim dates As Pair(Of Date, Date) = GetConSalvEffectDates(rowIndex, colIndex)
		If dates.First = Date.MinValue Then
			Return False
		End If
		' SV/DC cell must have End date after Start date (for a given Impl), up until the implementation year of the last option period.
		If isMaintainBaseline AndAlso dates.First = Me.mySuboption.InnerTimeProvider.StartDate Then
			Return True
		End If
		' Any other row needs its use date strictly after its implementation date. A same-date
		' cell is disabled here, although it is allowed for sustainment.
		Return dates.First < dates.Second
	End Function

#End Region

#Region "Dates"

	''' <summary>
	''' Finds the defined implementation date on the given row within the implementation effect grid.
	''' </summary>
	''' <param name="ofRow"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetConImplEffectRowDate(ofRow As Integer) As Date
		Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DateTime)(Me.gridConImplEffs, ofRow)
	End Function

	''' <summary>
	''' Finds the use date on the given column within the implementation effect grid. The returned date is
	''' either defined in the grid, or Date.MinValue if no such use date can be identified.
	''' </summary>
	''' <param name="col"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetConImplEffectColDate(col As Integer) As Date
		' find the last (highest row index) fixed row so we can find the IDate header
		If col < 1 Then Return Date.MinValue
		If col >= gridConImplEffs.Cols.Count Then Return Date.MinValue
		' Row 1 is read as the date header row. RebuildConImplEffectsRows writes dates to
		' Rows.Fixed - 1, so the two agree when the grid has two fixed rows, with row 0
		' holding the caption.
		Return DirectCast(Me.gridConImplEffs.Item(1, col), Date)
	End Function

	Private Function GetConSustEffectRowDate(ofRow As Integer) As Date
		Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Date)(Me.gridConSustEffs, ofRow)
	End Function

	Private Function GetConSustEffectColDate(col As Integer) As Date
		' find the last (highest row index) fixed row so we can find the IDate header
		If col < 1 Then Return Date.MinValue
		If col >= gridConSustEffs.Cols.Count Then Return Date.MinValue
		' Same row 1 header rule as the implementation grid. The DirectCast requires the
		' header cell to hold a Date.
		Return DirectCast(Me.gridConSustEffs.Item(1, col), Date)
	End Function

	Private Function GetConSalvEffectRowDate(ofRow As Integer) As Date
		Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Date)(Me.gridConSalvEffs, ofRow)
	End Function

	Private Function GetConSalvEffectColDate(col As Integer) As Date
		' find the last (highest row index) fixed row so we can find the IDate header
		If col < 1 Then Return Date.MinValue
		If col >= gridConSalvEffs.Cols.Count Then Return Date.MinValue
		' Same row 1 header rule as the implementation grid.
		Return DirectCast(Me.gridConSalvEffs.Item(1, col), Date)
	End Function

#End Region

#Region "Cell Events"

	Private Sub gridConSustEffs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridConSustEffs.BeforeEdit
		e.Cancel = Not Me.IsUsableConSustEffectCell(e.Row, e.Col)
	End Sub

	Private Sub gridConSalvValue_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridConSalvEffs.BeforeEdit
		' Column 0 is the row header and is left to the grid's own editing rules.
		If e.Col <= 0 Then Return
		If Not Me.IsUsableConSalvEffectCell(e.Row, e.Col) Then
			e.Cancel = True
		End If
	End Sub

	''' <summary>
	''' One handler reports errors for six grids through the same cancel message. gridRess is
	''' not included.
	''' </summary>
	Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridCons.GridError, gridFuncs.GridError, gridFuncEqMods.GridError, gridConSalvEffs.GridError, gridConSustEffs.GridError, gridConImplEffs.GridError
		Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
		Me.DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
	End Sub

	Private Sub gridConSustEffs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConSustEffs.GetUnboundValue
		Dim selConstraint As SOSConstraint = Me.GetSelectedConstraint()
		' With no constraint selected, or one this suboption does not affect, the cell keeps
		' the grid's own content.
		If selConstraint Is Nothing OrElse Not Me.mySuboption.EffectsConstraint(selConstraint) Then Return
		Dim iDate As Date = GetConSustEffectRowDate(e.Row)
		' If column is fixed, or if grid cell is not bound to a specific cell in the underlying matrix, then let FlexGrid determine what to do in the cell.
		If e.Col < gridConSustEffs.Cols.Fixed OrElse Not IsUsableConSustEffectCell(e.Row, e.Col) Then Return
		Dim uDate As Date = GetConSustEffectColDate(e.Col)
		e.Value = Me.mySuboption.ConstraintSustainmentValueModifier(selConstraint, iDate, uDate)
	End Sub

	Private Sub gridConSustEffs_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConSustEffs.SetUnboundValue
		' Bounds are checked here. Disabled cells are kept from editing by
		' gridConSustEffs_BeforeEdit.
		If e.Col < 1 OrElse e.Col >= Me.gridConSustEffs.Cols.Count Then Return
		If e.Row < gridConSustEffs.Rows.Fixed OrElse e.Row >= gridConSustEffs.Rows.Count Then Return

		Dim selConstraint As SOSConstraint = Me.GetSelectedConstraint()
		If selConstraint Is Nothing OrElse Not Me.mySuboption.EffectsConstraint(selConstraint) Then
			Return
		End If

		Dim iDate As Date = GetConSustEffectRowDate(e.Row)
		Dim val As Double = 0D
		' A cleared cell arrives as Nothing and is stored as the constraint's default
		' sustainment effect, so clearing resets the value.
		If e.Value Is Nothing Then
			With Me.mySuboption.ConstraintEffects(selConstraint)
				e.Value = .DefaultSustainmentEffect
			End With
		End If
		' Text is parsed with the current culture. On failure a message is shown and the
		' stored value is left unchanged.
		If Not Double.TryParse(e.Value.ToString, val) Then
			MMPropChangeCanceled.HeaderText = "Constraint sustainment effect change was canceled for the following reason:"
			MMPropChangeCanceled.Show(New Log(LogCategories.Error, """" + e.Value.ToString + """ is not a numeric value."))
			Return
		End If
		Dim uDate As Date = GetConSustEffectColDate(e.Col)
		Me.mySuboption.ConstraintSustainmentValueModifier(selConstraint, iDate, uDate) = val
	End Sub

	Private Sub gridConImplEffs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConImplEffs.GetUnboundValue
		' Get current constraint.
		Dim selConstraint As SOSConstraint = Me.GetSelectedConstraint()
		If selConstraint Is Nothing OrElse Not Me.mySuboption.EffectsConstraint(selConstraint) Then Return
		Dim iDate As Date = GetConImplEffectRowDate(e.Row)
		' If column is fixed, or if grid cell is not bound to a specific cell in the underlying matrix, then let FlexGrid determine what to do in the cell.
		If e.Col < gridConImplEffs.Cols.Fixed Then Return
		Dim uDate As Date = GetConImplEffectColDate(e.Col)
		e.Value = Me.mySuboption.ConstraintImplementationValueModifier(selConstraint, iDate, uDate)
	End Sub

	Private Sub gridConImplEffs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConImplEffs.SetUnboundValue
		' Bounds are checked here. Every in-range implementation cell is usable, so no
		' BeforeEdit check exists for this grid.
		If e.Col < 1 OrElse e.Col >= Me.gridConImplEffs.Cols.Count Then Return
		If e.Row < gridConImplEffs.Rows.Fixed OrElse e.Row >= gridConImplEffs.Rows.Count Then Return

		Dim selConstraint As SOSConstraint = Me.GetSelectedConstraint()
		If selConstraint Is Nothing OrElse Not Me.mySuboption.EffectsConstraint(selConstraint) Then
			Return
		End If

		Dim iDate As Date = GetConImplEffectRowDate(e.Row)
		Dim val As Double = 0D
		' A cleared cell is stored as the default implementation effect.
		If e.Value Is Nothing Then
			With Me.mySuboption.ConstraintEffects(selConstraint)
				e.Value = .DefaultImplementationEffect
			End With
		End If
		If Not Double.TryParse(e.Value.ToString, val) Then
			MMPropChangeCanceled.HeaderText = "Constraint implementation effect change was canceled for the following reason:"
			MMPropChangeCanceled.Show(New Log(LogCategories.Error, """" + e.Value.ToString + """ is not a numeric value."))
			Return
		End If
		Dim uDate As Date = GetConImplEffectColDate(e.Col)
		Me.mySuboption.ConstraintImplementationValueModifier(selConstraint, iDate, uDate) = val
	End Sub

	Private Sub gridConSalvValue_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConSalvEffs.GetUnboundValue
		' Get current constraint.
		Dim selConstraint As SOSConstraint = Me.GetSelectedConstraint()
		If selConstraint Is Nothing OrElse Not Me.mySuboption.EffectsConstraint(selConstraint) Then Return
		Dim iDate As Date = GetConSalvEffectRowDate(e.Row)
		' If column is fixed, or if grid cell is not bound to a specific cell in the underlying matrix, then let FlexGrid determine what to do in the cell.
		If Not IsUsableConSalvEffectCell(e.Row, e.Col) Then Return
		Dim uDate As Date = GetConSalvEffectColDate(e.Col)
		e.Value = Me.mySuboption.ConstraintSalvageValueModifier(selConstraint, iDate, uDate)
	End Sub

	Private Sub gridConSalvValue_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConSalvEffs.SetUnboundValue
		' Bounds are checked here. Disabled cells are kept from editing by
		' gridConSalvValue_BeforeEdit.
		If e.Col < 1 OrElse e.Col >= Me.gridConSalvEffs.Cols.Count Then Return
		If e.Row < gridConSalvEffs.Rows.Fixed OrElse e.Row >= gridConSalvEffs.Rows.Count Then Return

		Dim iDate As Date = GetConSalvEffectRowDate(e.Row)

		Dim selConstraint As SOSConstraint = Me.GetSelectedConstraint()
		If selConstraint Is Nothing OrElse Not Me.mySuboption.EffectsConstraint(selConstraint) Then
			Return
		End If

		Dim val As Double = 0D
		' A cleared cell is stored as the default salvage effect.
		If e.Value Is Nothing Then
			e.Value = Me.mySuboption.ConstraintEffects(selConstraint).DefaultSalvageEffect
		End If
		If Not Double.TryParse(e.Value.ToString, val) Then
			MMPropChangeCanceled.HeaderText = "Cost effect change was canceled for the following reason:"
			MMPropChangeCanceled.Show(New Log(LogCategories.Error, """" + e.Value.ToString + """ is not a numeric value."))
			Return
		End If
		Dim uDate As Date = GetConSalvEffectColDate(e.Col)
		Me.mySuboption.ConstraintSalvageValueModifier(selConstraint, iDate, uDate) = val
	End Sub

	''' <summary>
	''' Determines if the implementation effect cell is one that is to convey
	''' the fixed implementation effect of an L/R constraint. 
	''' </summary>
	Private Function IsFixedImplEffCell(r As Integer, c As Integer) As Boolean
		' This applies only to the maintain-baseline suboption, only in the "ImplEff" column,
		' and only on the row whose implementation date is the SOS start date.
		If Me.mySuboption IsNot Me.myOption.MaintainBaselineSuboption Then Return False
		If c <> Me.gridConSustEffs.Cols("ImplEff").Index Then Return False
		Return GetConSustEffectRowDate(r) = Me.mySOS.StartDate
	End Function

	''' <summary>
	''' Updates the entire function grid, ensuring each of the function modifications
	''' relevent for the selected SOS (all functions in the SOS) are displayed on the grid.
	''' </summary>
	Private Sub UpdateFunctionGrid()
		With Me.gridFuncs.Rows
			' Fixed rows are skipped because they hold headers.
			For r As Integer = .Fixed To .Count - 1
				Me.UpdateFunctionGridRow(r)
			Next
		End With
	End Sub

#End Region

#End Region

#End Region

End Class
