Imports C1.Win.C1FlexGrid

Imports DRANONO.GUI.Commands

Imports DRANONO.GUI.Features.Options

Imports X = TMO.Extensions

Imports Common.Identified
Imports Common.Entities
Imports Common.Application.GUI

Imports Obj = DRANONO.GUI.TMOGUIObjects

Partial Public Class frmEditModelTechnologySuboption
    Inherits TMOModelForm

#Region "Update methods"

    Private Sub UpdateComponentChecks()
        With gridComps
            For r As Integer = .Rows.Fixed To .Rows.Count - 1

                ' Fixed header rows are skipped; only data rows get a check.
                UpdateComponentCheck(r)
            Next
        End With
    End Sub

    Private Sub UpdateComponentCheck(ByVal ofRow As Integer)
        ' sets check of the grid row for the given component

        Dim comp As ModelComponent = GetComp(ofRow)
    End Sub

    Private Sub UpdateConstraintChecks()
        With gridCons
            For r As Integer = .Rows.Fixed To .Rows.Count - 1
                UpdateConstraintCheck(r)
            Next
        End With
    End Sub

    Private Sub UpdateConstraintCheck(ByVal ofRow As Integer)
        ' sets check of the grid row for the given constraint

        Dim con As ModelConstraint = GetCon(ofRow)
        ' Rows with no constraint keep whatever check they already had.
        If con Is Nothing Then Exit Sub

        ' The check shows whether this suboption affects the constraint, and it is placed in the
        ' StringID column.
        Dim checkState As CheckEnum = If(CType(mySuboption, TechnologySuboption).EffectsConstraint(CType(con, Constraint)), CheckEnum.Checked, CheckEnum.Unchecked)
        gridCons.SetCellCheck(ofRow, gridCons.Cols.Item("StringID").Index, checkState)

    End Sub

    Private Sub UpdateResourceChecks()
        With gridRess
            For r As Integer = .Rows.Fixed To .Rows.Count - 1

                UpdateResourceCheck(r)
            Next
        End With
    End Sub

    Private Sub UpdateResourceCheck(ByVal ofRow As Integer)
        ' sets check of the grid row for the given resource
        Dim res As ModelResource = GetRes(ofRow)
    End Sub

    Private Sub SetEqModCellStyles(ByVal ofRow As Integer)
        ' styles of given row in EquationModifications grid

        Dim eqMod As EquationModification = GetEqMod(ofRow)
        If eqMod Is Nothing Then Exit Sub

        Dim cutsetCol As Integer = gridFuncEqMods.Cols("Cutset").Index
        Dim term1Col As Integer = gridFuncEqMods.Cols("EquationTermNoBind").Index
        Dim term2Col As Integer = gridFuncEqMods.Cols("Quantity").Index

        Dim nullStyle As CellStyle = Nothing
        Dim roStyle As CellStyle = _readOnlyStyle

        ' Passing Nothing clears the read-only style, so the cell reverts to the column's normal
        ' style.
        Dim funcCellStyle As CellStyle = If(eqMod.Function Is Nothing, roStyle, nullStyle)
        Dim cutsetCellStyle As CellStyle = If(eqMod.Cutset Is Nothing, roStyle, nullStyle)
        Dim termCellStyle As CellStyle = If(eqMod.EquationTerm Is Nothing, roStyle, nullStyle)

        gridFuncEqMods.SetCellStyle(ofRow, cutsetCol, funcCellStyle)
        ' Each column stays read-only until the value it depends on is set. The Cutset column
        ' waits for Function, the term column waits for Cutset, and Quantity waits for
        ' EquationTerm.
        gridFuncEqMods.SetCellStyle(ofRow, term1Col, cutsetCellStyle)
        gridFuncEqMods.SetCellStyle(ofRow, term2Col, termCellStyle)

    End Sub

    Private Sub SetAllEqModCellStyles()
        With gridFuncEqMods.Rows
            For r As Integer = .Fixed To .Count - 1
                SetEqModCellStyles(r)
            Next
        End With
    End Sub


#End Region

#Region "Implementation Effects"

    ''' <summary>Gets the date from the given implementation effects grid row.</summary>
    ''' <param name="grid">The grid to get the date from.</param>
    ''' <param name="row">The row in the grid to get the date from.</param>
    ''' <returns>The date from the given implementation effects grid row.</returns>
    Private Shared Function GetImplDate(ByVal grid As C1FlexGrid, ByVal row As Integer) As Date
        ' The date is the item bound to the row, not a cell value.
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Date)(grid, row)
    End Function

    ''' <summary>Gets the date from the given implementation effects grid column.</summary>
    ''' <param name="grid">The grid to get the date from.</param>
    ''' <param name="col">The column in the grid to get the date from.</param>
    ''' <returns>The date from the given implementation effects grid column.</returns>
    Private Shared Function GetUseDate(ByVal grid As C1FlexGrid, ByVal col As Integer) As Date
        ' Column 0 holds the row dates and has no use date, so it also returns Nothing. Column
        ' header dates sit in the last fixed row.
        If col < 1 OrElse col >= grid.Cols.Count Then Return Nothing
        Return DirectCast(grid.Item(grid.Rows.Fixed - 1, col), Date)
    End Function

#End Region

#Region "Constraints grid"

    Private Sub gridCons_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridCons.BeforeSort
        Dim conList As Common.Collections.ISortable(Of ModelConstraint) = TryCast(Me.GetConsGridDataSource(), Common.Collections.ISortable(Of ModelConstraint))
        If conList IsNot Nothing Then
            ' The undo entry is created before the sort runs, while the list is still in its old
            ' order. AfterSort completes and pushes it, relying on this field being set for the
            ' same sort.
            Me._conSortUndo = New Common.Undoing.UndoableSort(Of ModelConstraint)(conList, "Sort constraints list by """ & Me.gridCons.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub
    Private Sub gridCons_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridCons.AfterSort
        Dim conList As Common.Collections.ISortable(Of ModelConstraint) = TryCast(Me.GetConsGridDataSource(), Common.Collections.ISortable(Of ModelConstraint))
        If conList IsNot Nothing Then
            Me._conSortUndo.NewComparer = conList.Comparer
            Me.UndoStack.Push(Me._conSortUndo)
        End If
    End Sub
    Private Sub gridRess_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridRess.BeforeSort
        Dim resList As Common.Collections.ISortable(Of ModelResource) = TryCast(Me.GetResGridDataSource(), Common.Collections.ISortable(Of ModelResource))
        If resList IsNot Nothing Then
            Me._resSortUndo = New Common.Undoing.UndoableSort(Of ModelResource)(resList, "Sort resources list by """ & Me.gridRess.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub
    Private Sub gridRess_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridRess.AfterSort
        Dim resList As Common.Collections.ISortable(Of ModelResource) = TryCast(Me.GetResGridDataSource(), Common.Collections.ISortable(Of ModelResource))
        If resList IsNot Nothing Then
            Me._resSortUndo.NewComparer = resList.Comparer
            Me.UndoStack.Push(Me._resSortUndo)
        End If
    End Sub

    Private Sub conList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelConstraint), ByVal args As EventArgs)
        Me.RefreshConstraintGrid()
    End Sub
    Private Sub resList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelResource), ByVal args As EventArgs)
        Me.RefreshResourceGrid()
    End Sub

    Private Sub RefreshConstraintGrid()
        ' Checks are set by row position rather than bound to data. After a sort reorders the
        ' list, they are recomputed for every row.
        Me.UpdateConstraintChecks()
    End Sub

    Private Sub RefreshResourceGrid()
        Me.UpdateResourceChecks()
    End Sub
#End Region

#Region "Component grid"

    Private Sub gridComps_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridComps.BeforeSort
        ' This grid's list is taken straight from DataSource, not from a helper.
        Dim compList As Common.Collections.ISortable(Of ModelComponent) = TryCast(Me.gridComps.DataSource, Common.Collections.ISortable(Of ModelComponent))
        If compList IsNot Nothing Then
            Me._compSortUndo = New Common.Undoing.UndoableSort(Of ModelComponent)(compList, "Sort components list by """ & Me.gridComps.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")

            Dim dtMultColIndex As Integer = Me.gridComps.Cols("DowntimeMult").Index
            Dim frMultColIndex As Integer = Me.gridComps.Cols("FailRateMult").Index

            ' These columns show effective values, so they are sorted with an EffectComparer built
            ' from the matching effective and static properties. Any other column falls through to
            ' the grid's own sort.
            If (e.Col = dtMultColIndex OrElse e.Col = frMultColIndex) Then
                ' Sort on the Effective Failure Downtime or Failure Rate column

                Dim effPropInfo As Reflection.PropertyInfo = If(e.Col = dtMultColIndex, EFF_COMPDT_PROP, EFF_COMPFR_PROP)
                Dim statPropInfo As Reflection.PropertyInfo = If(e.Col = dtMultColIndex, STAT_COMPDT_PROP, STAT_COMPFR_PROP)

                compList.Sort(New EffectComparer(Of ModelComponent, Double)(Me.mySuboption, e.Order, effPropInfo, statPropInfo), Common.Collections.SortType.Default)

                e.Handled = True
                ' With e.Handled set, the grid skips its own sort. AfterSort is called here so
                ' that the custom sort also stores its new comparer and pushes the undo entry.
                Me.gridComps_AfterSort(sender, e)
            ElseIf (e.Col = Me.gridComps.Cols("ResDowntime").Index) Then
                ' Sort on the Total Resulting Failure Downtime column

                compList.Sort(New ResultDTComparer(Me.mySuboption, e.Order), Common.Collections.SortType.Default)

                e.Handled = True
                Me.gridComps_AfterSort(sender, e)
            ElseIf (e.Col = Me.gridComps.Cols("ResFailRate").Index) Then
                ' Sort on the Total Resulting Failure Rate column

                compList.Sort(New ResultFRComparer(Me.mySuboption, e.Order), Common.Collections.SortType.Default)

                e.Handled = True
                Me.gridComps_AfterSort(sender, e)
            End If
        End If
    End Sub
    Private Sub gridComps_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridComps.AfterSort
        Dim compList As Common.Collections.ISortable(Of ModelComponent) = TryCast(Me.gridComps.DataSource, Common.Collections.ISortable(Of ModelComponent))
        If compList IsNot Nothing Then
            ' The undo entry must have been created by BeforeSort for this same sort.
            Me._compSortUndo.NewComparer = compList.Comparer
            Me.UndoStack.Push(Me._compSortUndo)
        End If
    End Sub

    Private Sub compList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelComponent), ByVal args As EventArgs)
        Me.RefreshComponentGrid()
    End Sub

    Private Sub RefreshComponentGrid()
        Me.UpdateComponentChecks()
        Me.UpdateComponentGrid()
    End Sub

#End Region


    ' New effects grids - constraint effects
    ' Constraint left alone, effects grids built from constraint through mode time intervals
#Region "ConstraintEffectsGrids"


    Private Sub RebuildConImplEffectsRows()

        ' Without a data source, the grid is left as it is.
        Dim keysList As Common.Databinding.KeyIsValueObservableKeyedBindingList(Of Date) = Me.GetConImplEffectGridDataSource()
        If keysList Is Nothing Then
            Exit Sub
        End If


        With Me.gridConImplEffs
            .BeginUpdate()

            ' First, reset the number of rows and columns in the grid:
            .Cols.Count = 1 + keysList.Count

            ' Now loop through the keys in the list and populate the
            ' grids headers
            Dim rowIndex As Integer = .Rows.Fixed
            Dim colIndex As Integer = 1
            For Each key As Date In keysList
                .Item(rowIndex - 1, colIndex) = key
                ' The same label is written to every date column in row 0.
                .Item(0, colIndex) = "Implementation Effects"           'Label this collectively 1st column
                .Cols(colIndex).DataType = GetType(Double)

                ' Column k gets the Diagonal style in the k-th data row. For example, with two
                ' fixed rows, column 3 is styled at row 4.
                Dim r As Integer = rowIndex + colIndex - 1   ' This should show visually the diagonal, centre(ish) row (when formatted appropriately)
                .SetCellStyle(r, colIndex, gridConImplEffs.Styles("Diagonal"))

                colIndex += 1
            Next

            .EndUpdate()
        End With

    End Sub


    Private Sub RebuildConSustEffectsRows()
        'Rebuild columns for constraint sustainment effects, set header values and data type
        'Once again, different to the original, as not actually rebuilding rows just columns (dates - always the same and not editable by the user)
        Dim keysList As Common.Databinding.KeyIsValueObservableKeyedBindingList(Of Date) = Me.GetConSustEffectGridDataSource()
        If keysList Is Nothing Then
            Exit Sub
        End If

        With Me.gridConSustEffs
            .BeginUpdate()

            ' First, reset the number of rows and columns in the grid:
            .Cols.Count = 1 + keysList.Count

            ' Now loop through the keys in the list and populate the
            ' grids headers
            Dim rowIndex As Integer = .Rows.Fixed
            Dim colIndex As Integer = 1
            For Each key As Date In keysList
                .Item(rowIndex - 1, colIndex) = key
                .Item(0, colIndex) = "Sustainment Effects"           'Labels this collectively 1st column
                .Cols(colIndex).DataType = GetType(Double)
                colIndex += 1
            Next

            ' Now that we know how many rows and columns there are, set up the appropriate cell styles for the cells 
            ' that can't contain datavalues
            Me.ResetConSustEffectCellStyles()

            .EndUpdate()
        End With
    End Sub

    Private Sub ResetConSustEffectCellStyles()
        'Set some values as disabled as they are set statically and we cannot add values in these cells

        With Me.gridConSustEffs
            For col As Integer = .Cols.Fixed To .Cols.Count - 1
                For row As Integer = .Rows.Fixed To .Rows.Count - 1

                    ' A usable cell gets Nothing, which clears any earlier disabled style.
                    ' Re-running after the dates change therefore leaves no stale disabled cells.
                    .SetCellStyle(row, col, If(Me.IsUsableConSustEffectCell(row, col), Nothing, _disabledStyle))
                Next
            Next
        End With
    End Sub


    Private Sub RebuildConSalvEffectsRows()
        'Rebuild columns for constraint salvage effects, set header values and data type
        'Once again different to the original, as just rebuilding columns (dates - always the same and not editable by the user)
        Dim keysList As Common.Databinding.KeyIsValueObservableKeyedBindingList(Of Date) = Me.GetSalvageValueGridDataSource()
        If keysList Is Nothing Then
            Exit Sub
        End If

        With Me.gridConSalvEffs
            .BeginUpdate()

            ' First, reset the number of rows and columns in the grid:
            .Cols.Count = 1 + keysList.Count

            ' Now loop through the keys in the list and populate the
            ' grids headers

            ' Get the proper style for this row
            Dim style As CellStyle = .Styles("ImportantText")
            Dim rowIndex As Integer = .Rows.Fixed
            Dim colIndex As Integer = 1
            For Each key As Date In keysList
                .Item(rowIndex - 1, colIndex) = key
                .Item(0, colIndex) = "Salvage Value (+) / Disposal Cost (-)"   'Labels this collectively 1st column
                .Cols(colIndex).DataType = GetType(Double)

                ' Row 0 is the top fixed row holding the shared label, so each label cell gets
                ' ImportantText.
                Dim r As Integer = 0   ' This should show visually row 1 (when formatted appropriately)
                Me.gridConSalvEffs.SetCellStyle(r, colIndex, style)

                colIndex += 1
            Next


            ' Now that we know how many rows and columns there are, set up the appropriate cell styles for the cells 
            ' that can't contain datavalues
            Me.ResetConSalvEffectCellStyles()

            .EndUpdate()
        End With
    End Sub

    Private Sub ResetConSalvEffectCellStyles()
        'Set some values as disabled as they are set statically and we cannot add values in these cells

        With Me.gridConSalvEffs

            .BeginUpdate()

            ' Loop thru changing cells that exist in both grids

            For x As Integer = .Cols.Fixed To .Cols.Count - 1
                For y As Integer = .Rows.Fixed To .Rows.Count - 1

                    ' Usable cells are cleared to no style, and every other data cell is disabled.
                    .SetCellStyle(y, x, If(Me.IsUsableConSalvEffectCell(y, x), Nothing, _disabledStyle))
                Next
            Next

            .EndUpdate()
        End With
    End Sub

#End Region


#Region "Model Function - Equation Modification Grid"

    Private Sub gridFuncs_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridFuncs.BeforeSort
        Dim funcList As Common.Collections.ISortable(Of ModelFunction) = TryCast(Me.gridFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))
        If funcList IsNot Nothing Then
            Me._mfSortUndo = New Common.Undoing.UndoableSort(Of ModelFunction)(funcList, "Sort model function list by """ & Me.gridFuncs.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
            ' The MOP columns sort on computed values, so the list is sorted here. Other columns
            ' use the grid's own sort.
            If (e.Col = Me.gridFuncs.Cols("MOPMult").Index) Then
                ' Sort on the Effective Systemic Consequences of Failure column
                funcList.Sort(New EffectComparer(Of ModelFunction, Double)(Me.mySuboption, e.Order, EFF_SFMOP_PROP, STAT_SFMOP_PROP), Common.Collections.SortType.Default)

                e.Handled = True
                Me.gridFuncs_AfterSort(sender, e)
            ElseIf e.Col = Me.gridFuncs.Cols("ResMOP").Index Then
                ' Sort on the Total Resulting Systemic Consequences of Failure column
                funcList.Sort(New ResultMOPComparer(Me.mySuboption, e.Order), Common.Collections.SortType.Default)

                e.Handled = True
                Me.gridFuncs_AfterSort(sender, e)
            End If
        End If
    End Sub
    Private Sub gridFuncs_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridFuncs.AfterSort
        Dim funcList As Common.Collections.ISortable(Of ModelFunction) = TryCast(Me.gridFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))
        If funcList IsNot Nothing Then
            Me._mfSortUndo.NewComparer = funcList.Comparer
            Me.UndoStack.Push(Me._mfSortUndo)
        End If
    End Sub

    Private Sub funcList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelFunction), ByVal args As EventArgs)
        Me.RefreshModelFunctionGrid()
    End Sub

    Private Sub RefreshModelFunctionGrid()
        Me.UpdateFunctionChecks()
        Me.UpdateFunctionGrid()
    End Sub

    Private Sub gridFuncEqMods_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridFuncEqMods.BeforeDragRow
        ' Rows here cannot be dragged, so their order changes only through sorting, which goes on
        ' the undo stack.
        e.Cancel = True
    End Sub

    Private Sub gridFuncEqMods_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridFuncEqMods.BeforeSort
        Dim eqModList As Common.Collections.ISortable(Of EquationModification) = TryCast(Me.gridFuncEqMods.DataSource, Common.Collections.ISortable(Of EquationModification))
        If eqModList IsNot Nothing Then

            Me._eqModSortUndo = New Common.Undoing.UndoableSort(Of EquationModification)(eqModList, "Sort equation modification list by """ & Me.gridFuncEqMods.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
            Dim termCol As Integer = gridFuncEqMods.Cols("EquationTermNoBind").Index
            If e.Col = termCol Then
                ' Any order other than Descending, including none, sorts ascending.
                Dim sortDir As System.ComponentModel.ListSortDirection = If(e.Order = SortFlags.Descending, System.ComponentModel.ListSortDirection.Descending, System.ComponentModel.ListSortDirection.Ascending)
                ' Terms are compared by their string identifiers, not by the property's own
                ' ordering.
                eqModList.Sort(New Common.Collections.PropertyComparer(Of EquationModification)(EQ_TERM_PROP, sortDir, StringIdentifiedComparer(Of IEquationTerm).INSTANCE, False), Common.Collections.SortType.Default)

                e.Handled = True
                Me.gridFuncEqMods_AfterSort(sender, e)
            End If
        End If
    End Sub
    Private Sub gridFuncEqMods_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridFuncEqMods.AfterSort
        Dim eqModList As Common.Collections.ISortable(Of EquationModification) = TryCast(Me.gridFuncEqMods.DataSource, Common.Collections.ISortable(Of EquationModification))
        If eqModList IsNot Nothing Then
            Me._eqModSortUndo.NewComparer = eqModList.Comparer
            Me.UndoStack.Push(Me._eqModSortUndo)
        End If
    End Sub

    Private Sub eqModList_SortApplied(ByVal who As Common.Collections.ISortable(Of EquationModification), ByVal args As EventArgs)
        ' Checks and values are reapplied so that the per-row styles follow the new row order.
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

#End Region

#Region "Effect Grid Checks"

    ''' <summary>Returns true if the given grid cell
    ''' contains a dates.</summary>
    ''' <param name="rowIndex">The index of the row to check.</param>
    ''' <param name="colIndex">The index of the column to check.</param>
    ''' <returns><c>True</c> if the given cell contains a date, <c>false</c> if not.</returns>
    Private Function IsImplEffectDateCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
        ' Fixed rows and column 0 are excluded. Any other cell counts, whatever it holds.
        Return rowIndex >= gridConImplEffs.Rows.Fixed AndAlso _
            rowIndex < gridConImplEffs.Rows.Count AndAlso _
            colIndex >= 1 AndAlso colIndex < gridConImplEffs.Cols.Count
    End Function

    ''' <summary>Returns true if the given grid cell
    ''' contains a dates.</summary>
    ''' <param name="rowIndex">The index of the row to check.</param>
    ''' <param name="colIndex">The index of the column to check.</param>
    ''' <returns><c>True</c> if the given cell contains a date, <c>false</c> if not.</returns>
    Private Function IsSustEffectDateCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
        ' Fixed rows and column 0 are excluded. Any other cell counts, whatever it holds.
        Return rowIndex >= gridConSustEffs.Rows.Fixed AndAlso _
            rowIndex < gridConSustEffs.Rows.Count AndAlso _
            colIndex >= 1 AndAlso colIndex < gridConSustEffs.Cols.Count
    End Function
    Private Function IsSalvEffectDateCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
        ' Fixed rows and column 0 are excluded. Any other cell counts, whatever it holds.
        Return rowIndex >= gridConSalvEffs.Rows.Fixed AndAlso _
            rowIndex < gridConSalvEffs.Rows.Count AndAlso _
            colIndex >= 1 AndAlso colIndex < gridConSalvEffs.Cols.Count
    End Function

    ''' <summary>Gets the dates from the given grid cell.</summary>
    ''' <param name="rowIndex">The index of the row to get.</param>
    ''' <param name="colIndex">The index of the column to get.</param>
    ''' <returns>
    ''' <para>If the given cell contains dates, this function
    ''' returns a <see cref="Pair(Of DateTime, DateTime)" /> containing the 
    ''' dates in the given cell.</para>
    ''' <para>If the given cell does not contain dates,
    ''' this function returns a <see cref="Pair(Of DateTime, DateTime)" /> 
    ''' whose <see cref="Pair(Of DateTime, DateTime).First" /> and
    ''' <see cref="Pair(Of DateTime, DateTime).Second" /> parts are <c>Nothing</c>.</para>
    ''' </returns>
    Private Function GetConSustEffectDates _
    (ByVal rowIndex As Integer, ByVal colIndex As Integer) _
    As Common.Util.Pair(Of Date, Date)
        If Not Me.IsSustEffectDateCell(rowIndex, colIndex) Then
            ' Cells outside the data area give both dates as Nothing (Date.MinValue) instead of
            ' throwing. Callers test First against CDate(Nothing).
            Return Common.Util.UtilFuncs.MakePair(Of Date, Date)(Nothing, Nothing)
        End If

        Dim implDate As Date = Me.GetConSustEffectRowDate(rowIndex)
        Dim useDate As Date = Me.GetConSustEffectColDate(colIndex)

        Return Common.Util.UtilFuncs.MakePair(Of Date, Date)(implDate, useDate)
    End Function
    Private Function GetConSalvEffectDates _
    (ByVal rowIndex As Integer, ByVal colIndex As Integer) _
    As Common.Util.Pair(Of Date, Date)
        If Not Me.IsSalvEffectDateCell(rowIndex, colIndex) Then
            Return Common.Util.UtilFuncs.MakePair(Of Date, Date)(Nothing, Nothing)
        End If

        Dim implDate As Date = Me.GetConSalvEffectRowDate(rowIndex)
        Dim useDate As Date = Me.GetConSalvEffectColDate(colIndex)

        Return Common.Util.UtilFuncs.MakePair(Of Date, Date)(implDate, useDate)
    End Function

    Private Function GetConImplEffectDates _
    (ByVal rowIndex As Integer, ByVal colIndex As Integer) _
    As Common.Util.Pair(Of Date, Date)
        If Not Me.IsImplEffectDateCell(rowIndex, colIndex) Then
            Return Common.Util.UtilFuncs.MakePair(Of Date, Date)(Nothing, Nothing)
        End If

        Dim implDate As Date = Me.GetConImplEffectRowDate(rowIndex)
        Dim useDate As Date = Me.GetConImplEffectColDate(colIndex)

        Return Common.Util.UtilFuncs.MakePair(Of Date, Date)(implDate, useDate)
    End Function

    Private Function IsUsableConImplEffectCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
        'was different to orignal, as no automatic adjusting of entry cells and still values to be entered in the other cells
        Return Me.GetConImplEffectDates(rowIndex, colIndex).First <> CDate(Nothing)
    End Function

    Private Function IsUsableConSustEffectCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
        Dim dates As Common.Util.Pair(Of Date, Date) = Me.GetConSustEffectDates(rowIndex, colIndex)

        ' If we are not on a date cell, then we cannot add a constraint value ...
        If dates.First = CDate(Nothing) Then
            Return False
        End If

        ' Use before implementation is not usable, but equal dates are. A row dated at the third
        ' column's date can edit columns three onward; columns one and two are disabled.
        Return (dates.First <= dates.Second) ' Note: start equals end is valid.
    End Function
    Private Function IsUsableConSalvEffectCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Boolean
        'was different to original.  No automatic adjusting of cells to today so changed to just disabling the two main still values 
        ' in the effects grid (salvage value and disposal cost)
        If mysuboption Is Nothing OrElse myoption Is Nothing Then Return False
        ' Is compares references, so only the very object held as MaintainBaselineSuboption
        ' counts.
        Dim maintainBaseline As Boolean = (mysuboption Is myoption.MaintainBaselineSuboption)

        Dim dates As Common.Util.Pair(Of Date, Date) = Me.GetConSalvEffectDates(rowIndex, colIndex)

        ' If we are not on a date cell, then we cannot add a constraint value ...
        If dates.First = CDate(Nothing) Then
            Return False
        ElseIf maintainBaseline AndAlso dates.First = CType(mysuboption, TechnologySuboption).InnerTimeProvider.StartDate Then
            'And the first column is ok for adjustment ONLY on the maintain baseline...
            Return True
        Else
            'But, cant adjust constraint value cells in a timestep prior to implementation...
            Return (dates.First < dates.Second) 'Note, cant enter non impl value for say revert tech at TS gaps.
        End If
    End Function

    Private Function GetConImplEffectRowDate(ByVal ofRow As Integer) As Date
        ' The row's date is its bound item, which is the key the grid was built from.
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Date)(gridConImplEffs, ofRow)
    End Function

    Private Function GetConImplEffectColDate(ByVal col As Integer) As Date
        If col < 1 OrElse col >= gridConImplEffs.Cols.Count Then Return Nothing
        ' The header dates are read from row 1. RebuildConImplEffectsRows writes them to row
        ' Rows.Fixed - 1, so the two agree only while the grid has exactly two fixed rows.
        Return DirectCast(gridConImplEffs.Item(1, col), Date)
    End Function

    Private Function GetConSustEffectRowDate(ByVal ofRow As Integer) As Date
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Date)(gridConSustEffs, ofRow)
    End Function

    Private Function GetConSustEffectColDate(ByVal col As Integer) As Date
        If col < 1 OrElse col >= gridConSustEffs.Cols.Count Then Return Nothing
        ' Row 1 is assumed to be the last fixed row, where RebuildConSustEffectsRows writes the
        ' dates; this holds only with two fixed rows.
        Return DirectCast(gridConSustEffs.Item(1, col), Date)
    End Function

    Private Function GetConSalvEffectRowDate(ByVal ofRow As Integer) As Date
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Date)(gridConSalvEffs, ofRow)
    End Function

    Private Function GetConSalvEffectColDate(ByVal col As Integer) As Date
        If col < 1 OrElse col >= gridConSalvEffs.Cols.Count Then Return Nothing
        ' Row 1 is assumed to be the last fixed row, where RebuildConSalvEffectsRows writes the
        ' dates; this holds only with two fixed rows.
        Return DirectCast(gridConSalvEffs.Item(1, col), Date)
    End Function

#End Region

#Region "Effect grid events"

    Private Sub gridConSustEffs_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridConSustEffs.BeforeEdit
        ' Cells outside the data area and use-before-implementation cells cannot be edited.
        e.Cancel = Not Me.IsUsableConSustEffectCell(e.Row, e.Col)
    End Sub

    Private Sub gridConSalvValue_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridConSalvEffs.BeforeEdit
        ' Column 0 is not checked, so this handler never cancels edits there.
        If e.Col > 0 AndAlso Not Me.IsUsableConSalvEffectCell(e.Row, e.Col) Then
            e.Cancel = True
        End If
    End Sub

    Private Sub grid_GridError(ByVal sender As Object, ByVal e As GridErrorEventArgs) Handles gridCons.GridError, gridComps.GridError, gridFuncs.GridError, gridFuncEqMods.GridError, gridConSalvEffs.GridError, gridConSustEffs.GridError, gridConImplEffs.GridError
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        ' One handler covers all seven grids, and errors are shown as a canceled property change.
        Me.DisplayGridErrorReasons(grid, e, frmBase.MMPropChangeCanceled)
    End Sub

    Private Sub gridConSustEffs_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridConSustEffs.GetUnboundValue
        Dim con As ModelConstraint = Me.GetSelectedConstraint()
        ' A value is supplied only when the selected constraint is affected by this suboption and
        ' the cell is usable. Otherwise e.Value is left untouched.
        If con IsNot Nothing AndAlso CType(mySuboption, TechnologySuboption).EffectsConstraint(CType(con, Constraint)) Then
            Dim implDate As Date = Me.GetConSustEffectRowDate(e.Row)
            If e.Col >= Me.gridConSustEffs.Cols.Fixed AndAlso Me.IsUsableConSustEffectCell(e.Row, e.Col) Then
                Dim useDate As Date = Me.GetConSustEffectColDate(e.Col)
                ' The value depends on the constraint, the row's implementation date and the
                ' column's use date.
                e.Value = CType(mySuboption, TechnologySuboption).ConstraintSustainmentValueModifier(CType(con, Constraint), implDate, useDate)
            End If
        End If
    End Sub

#End Region

End Class
