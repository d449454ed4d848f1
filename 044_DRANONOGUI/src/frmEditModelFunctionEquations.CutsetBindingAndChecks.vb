' Keeps the function-equation editor's grids in step with the selected model function. Selecting a
' function row removes the cutset listeners, rebinds the six cutset grids (current and potential,
' for simple, parallel and M-of-N terms) and adds listeners for the new function. It then
' refreshes row errors, component cell styles, tab labels and button states. Ticking a component's
' StringID check box passes that component to _csModBehav and marks the form as needing checks.
' Row-error routines test each grid's rows with MyModelDataTester, merge the results into one
' shared log and show the most serious category on the tab icons. Each grid sort is wrapped in an
' UndoableSort that BeforeSort creates and AfterSort completes and pushes, so the two handlers
' work as a pair.
Option Strict On
Option Explicit On
Option Infer Off

Imports DRANONO
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel

Partial Public Class frmEditModelFunctionEquations
    Inherits TMOModelForm

#Region " Project "

#Region " Function Events "
    ''' <summary>
    ''' Adding and removing a parallel cutset differ only in whether the cutset's listeners are
    ''' attached or detached. Both then go through modFunc_ChangedParCutsets with the event's undo
    ''' pack, so follow-up work for either direction is in one handler.
    ''' </summary>
    Private Sub func_AddedParCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ParallelCutset))
        AddParallelCutsetListeners(args.Item)
        modFunc_ChangedParCutsets(who, args.Item, args.UndoPack)
    End Sub

    ''' <summary>
    ''' Listeners are detached before the shared change handler runs, so the removed cutset is
    ''' unhooked from this form by the time the change is processed.
    ''' </summary>
    Private Sub func_RemovedParCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ParallelCutset))
        RemoveParallelCutsetListeners(args.Item)
        modFunc_ChangedParCutsets(who, args.Item, args.UndoPack)
    End Sub
#End Region

#Region " Term Grid Tab Labels "
    ''' <summary>
    ''' gridFuncs_SelChange calls this after rebinding, so all three term tab groups are refreshed
    ''' for the newly selected function.
    ''' </summary>
    Private Sub ManageAllTermTabLabels()
        ManageSimpleTermTabLabels()
        ManageParallelTermTabLabels()
        ManageMofNTermTabLabels()
    End Sub

    Private Sub ManageSimpleTermTabLabels()
    End Sub

    Private Sub ManageParallelTermTabLabels()
    End Sub

    Private Sub ManageMofNTermTabLabels()
    End Sub
#End Region

#Region " Update Row Errors "

    ''' <summary>
    ''' Builds one log across every grid: the function grid first, then the component grid, then all
    ''' six cutset grids. The same log instance is handed to each later pass, so their entries
    ''' accumulate in it rather than replacing earlier ones.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each ModelFunction row is tested by MyModelDataTester.Test, and the grid's row-error
        ' result is merged into the shared log.
        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of ModelFunction)(gridFuncs, Function(r As ModelFunction) MyModelDataTester.Test(r), True, False))
        UpdateComponentRowErrorIndicators(errLog)
        UpdateAllCutsetGridRowErrors(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' The component rows are visited only while a model function is selected; with none selected
    ''' the log comes back unchanged.
    ''' </summary>
    Private Function UpdateComponentRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Dim compRows As C1.Win.C1FlexGrid.RowCollection = gridComps.Rows
        If GetSelectedModFunc() Is Nothing Then Return errLog

        ' The loop starts at Rows.Fixed to skip the header rows. When Count equals Fixed (a grid
        ' with no data rows) the body never runs.
        For currRow As Integer = compRows.Fixed To compRows.Count - 1
            errLog.Merge(UpdateComponentRowErrorIndicator(currRow))
        Next
        Return errLog
    End Function

    ''' <summary>
    ''' Rejects row indices outside the data rows and returns a fresh empty log when no function is
    ''' selected or the index is out of range.
    ''' </summary>
    Private Function UpdateComponentRowErrorIndicator(ByVal rowInd As Integer) As Common.Logging.Log
        Dim selMF As ModelFunction = GetSelectedModFunc()
        Dim errLog As New Common.Logging.Log
        If selMF Is Nothing Then Return errLog
        Dim compRows As C1.Win.C1FlexGrid.RowCollection = gridComps.Rows
        ' With one fixed header row and 5 rows in total, only indices 1 through 4 get past this
        ' check.
        If rowInd >= compRows.Count OrElse rowInd < compRows.Fixed Then Return errLog

        compRows = Nothing
        GetComp(rowInd)

        Return errLog
    End Function

#End Region

#Region " Checking Components "

    ''' <summary>
    ''' CreateAllAssociations and BreakAllAssociations forward a component to _csModBehav as checked
    ''' or unchecked. gridComps_AfterEdit picks one of them from the cell's check state.
    ''' </summary>
    Private Sub CreateAllAssociations(ByVal comp As ModelComponent)
        _csModBehav.OnChecked(comp)
    End Sub

    Private Sub BreakAllAssociations(ByVal comp As ModelComponent)
        _csModBehav.OnUnchecked(comp)
    End Sub

    ''' <summary>
    ''' Only edits to the StringID column are handled here, because that column holds the component
    ''' check boxes.
    ''' </summary>
    Private Sub gridComps_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridComps.AfterEdit
        Dim compChecksCol As Integer = gridComps.Cols("StringID").Index
        If e.Col = compChecksCol Then
            ' The check state is read after the edit has been applied. A box that was just ticked
            ' calls CreateAllAssociations for that row's component, and a box that was just
            ' cleared calls BreakAllAssociations.
            If gridComps.GetCellCheck(e.Row, compChecksCol) = CheckEnum.Checked Then CreateAllAssociations(GetComp(e.Row)) Else BreakAllAssociations(GetComp(e.Row))
            Me.NeedsChecks(False, True, True, False) = True 'means something is dirty.
            ' Repaints the function grid after the association change so its display is redrawn
            ' against the updated data.
            gridFuncs.Invalidate()
        End If
    End Sub
#End Region

#Region "Component Grid Checks"

    ''' <summary>
    ''' Unchecks StringID in every data row. Both UpdateComponentChecks overloads start with this
    ''' call, so only the components of the cutset being shown are left checked.
    ''' </summary>
    Private Sub ClearComponentChecks()
        With gridComps
            Dim stringIDCol As Integer = .Cols("StringID").Index
            For i As Integer = .Rows.Fixed To .Rows.Count - 1
                .SetCellCheck(i, stringIDCol, CheckEnum.Unchecked)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Assumes every data row is bound to a ModelComponent. CType throws if a row's DataSource is
    ''' some other type, and a row with no DataSource gives Nothing.
    ''' </summary>
    Private Function GetComp(ByVal ofRow As Integer) As ModelComponent
        Return CType(gridComps.Rows(ofRow).DataSource, ModelComponent)
    End Function

    ''' <summary>
    ''' For a compound cutset, a component is checked when its GUID is a key in the cutset's Terms,
    ''' so several rows can end up checked. For a null cutset, an empty Terms collection or no
    ''' selected function, only the clearing step takes effect.
    ''' </summary>
    Private Sub UpdateComponentChecks(ByVal forCS As CompoundCutset)
        ClearComponentChecks()
        If forCS Is Nothing OrElse forCS.Terms.Count = 0 OrElse GetSelectedModFunc() Is Nothing Then Exit Sub

        Dim stringIDCol As Integer = gridComps.Cols("StringID").Index
        With gridComps
            For i As Integer = .Rows.Fixed To .Rows.Count - 1
                Dim comp As ModelComponent = GetComp(i)
                If forCS.Terms.ContainsKey(comp.GUID) Then .SetCellCheck(i, stringIDCol, CheckEnum.Checked)
            Next
        End With
    End Sub

    ''' <summary>
    ''' A simple cutset has a single Term, so at most one row is checked. If the cutset, its Term or
    ''' the selected function is missing, the grid is just left cleared.
    ''' </summary>
    Private Sub UpdateComponentChecks(ByVal forCS As SimpleCutset)
        ClearComponentChecks()
        If forCS Is Nothing OrElse forCS.Term Is Nothing OrElse GetSelectedModFunc() Is Nothing Then Exit Sub
        ' The term's GUID finds the component in the grid's data source, and its position in that
        ' list is converted to a grid row by adding Rows.Fixed. For example, list index 2 with one
        ' fixed row checks grid row 3.
        Dim comp As ModelComponent = GetCompGridDataSource()(forCS.Term.GUID)
        Dim compInd As Integer = GetCompGridDataSource.IndexOf(comp)

        With gridComps
            Dim stringIDCol As Integer = .Cols("StringID").Index
            .SetCellCheck(compInd + .Rows.Fixed, stringIDCol, CheckEnum.Checked)
        End With
    End Sub

#End Region

#Region " Binding Cutsets to Grids "

    Private Sub RebindCurrSimpleCutsetGrid(Optional ByVal toSource As Common.Collections.IKeyedCollection(Of Guid, SimpleCutset) = Nothing)
    End Sub

    Private Sub RebindPotSimpleCutsetGrid(Optional ByVal toSource As Common.Collections.IKeyedCollection(Of Guid, SimpleCutset) = Nothing)
    End Sub

    Private Sub RebindCurrParallelCutsetGrid(Optional ByVal toSource As Common.Collections.IKeyedCollection(Of Guid, ParallelCutset) = Nothing)
    End Sub

    Private Sub RebindPotParallelCutsetGrid(Optional ByVal toSource As Common.Collections.IKeyedCollection(Of Guid, ParallelCutset) = Nothing)
    End Sub

    Private Sub RebindCurrMofNCutsetGrid(Optional ByVal toSource As Common.Collections.IKeyedCollection(Of Guid, MofNCutset) = Nothing)
    End Sub

    Private Sub RebindPotMofNCutsetGrid(Optional ByVal toSource As Common.Collections.IKeyedCollection(Of Guid, MofNCutset) = Nothing)
    End Sub

    ''' <summary>
    ''' Passes the EMPTY_*_CUTSET_SOURCE collections to all six rebind routines.
    ''' RebindAllCutsetGrids takes this path when no function is selected.
    ''' </summary>
    Private Sub ClearAllCutsetGrids()
        RebindCurrSimpleCutsetGrid(EMPTY_SIMPLE_CUTSET_SOURCE)
        RebindPotSimpleCutsetGrid(EMPTY_SIMPLE_CUTSET_SOURCE)
        RebindCurrParallelCutsetGrid(EMPTY_PARALLEL_CUTSET_SOURCE)
        RebindPotParallelCutsetGrid(EMPTY_PARALLEL_CUTSET_SOURCE)
        RebindCurrMofNCutsetGrid(EMPTY_MOFN_CUTSET_SOURCE)
        RebindPotMofNCutsetGrid(EMPTY_MOFN_CUTSET_SOURCE)
    End Sub

    ''' <summary>
    ''' When a function is selected, each rebind routine is called with no source argument, unlike
    ''' the clearing path, which passes the empty sources.
    ''' </summary>
    Private Sub RebindAllCutsetGrids()
        If GetSelectedModFunc() Is Nothing Then
            ClearAllCutsetGrids()
            Exit Sub
        End If
        RebindCurrSimpleCutsetGrid()
        RebindPotSimpleCutsetGrid()
        RebindCurrParallelCutsetGrid()
        RebindPotParallelCutsetGrid()
        RebindCurrMofNCutsetGrid()
        RebindPotMofNCutsetGrid()
    End Sub

#End Region

#Region " Changing Functions "

    ''' <summary>
    ''' The order of these calls matters. Listeners are removed before the grids are rebound and
    ''' added for the new selection afterwards, so only the newly selected function's cutsets stay
    ''' wired to the form. Row errors, styles, labels and buttons are refreshed only after the grids
    ''' reflect the new selection.
    ''' </summary>
    Private Sub gridFuncs_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridFuncs.SelChange
        RemoveAllCutsetListeners()
        RebindAllCutsetGrids()
        AddAllCutsetListeners(GetSelectedModFunc)

        UpdateAllCutsetGridRowErrors()
        UpdateAllCompGridCellStyles()
        ManageComponentsGrid()
        ManageAllTermTabLabels()
        ManageAllAddNewButtons()
        ManageAllCreateFromSelButtons()
        ManageDeleteFunctionsButton()
        ' The cutsets group box receives the selected function, or Nothing when no row is
        ' selected.
        gbCutsets.StringIdentified = GetSelectedModFunc()
    End Sub

#End Region

#Region " Managing Buttons "

    ''' <summary>
    ''' Enables deletion while at least one function row is selected and returns that state to the
    ''' caller.
    ''' </summary>
    Private Function ManageDeleteFunctionsButton() As Boolean
        btnDelFuncs.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False) > 0
        Return btnDelFuncs.Enabled
    End Function

    ''' <summary>
    ''' All six create-from-selection buttons share one condition: at least one component row is
    ''' selected and a model function is selected.
    ''' </summary>
    Private Sub ManageAllCreateFromSelButtons()
        Dim selMF As ModelFunction = GetSelectedModFunc()
        Dim canCreate As Boolean = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridComps, False) > 0 AndAlso selMF IsNot Nothing
        btnCreatePotSimpleFromSel.Enabled = canCreate
        btnCreateCurrSimpleFromSel.Enabled = canCreate
        btnCreatePotParFromSel.Enabled = canCreate
        btnCreateCurrParFromSel.Enabled = canCreate
        btnCreatePotMofNFromSel.Enabled = canCreate
        btnCreateCurrMofNFromSel.Enabled = canCreate
    End Sub

    ''' <summary>
    ''' The six add buttons are enabled together only while a model function is selected, and the
    ''' same condition is returned.
    ''' </summary>
    Private Function ManageAllAddNewButtons() As Boolean
        Dim selMF As ModelFunction = GetSelectedModFunc()
        btnAddCurrSimple.Enabled = selMF IsNot Nothing
        btnAddPotSimple.Enabled = selMF IsNot Nothing
        btnAddCurrParallel.Enabled = selMF IsNot Nothing
        btnAddPotParallel.Enabled = selMF IsNot Nothing
        btnAddCurrMofN.Enabled = selMF IsNot Nothing
        btnAddPotMofN.Enabled = selMF IsNot Nothing
        Return selMF IsNot Nothing
    End Function

#End Region

#Region " Cutset Grid Row Errors "

    ''' <summary>
    ''' Runs the six per-grid updates in a fixed order into one log. Each update also refreshes its
    ''' own tab icon and its group tab's icon, so one call refreshes every cutset tab icon.
    ''' </summary>
    Private Function UpdateAllCutsetGridRowErrors(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        UpdateCurrentSimpleGridRowErrors(errLog)
        UpdatePotentialSimpleGridRowErrors(errLog)
        UpdateCurrentParallelGridRowErrors(errLog)
        UpdatePotentialParallelGridRowErrors(errLog)
        UpdateCurrentMofNGridRowErrors(errLog)
        UpdatePotentialMofNGridRowErrors(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' The grid is tested into a log of its own first, so the tab icon reflects this grid only. An
    ''' empty log clears the icon with -1; otherwise the most serious entry category, converted to
    ''' an integer, becomes the image index. That grid log is then merged into the log ValidateLog
    ''' returns for the caller's argument.
    ''' </summary>
    Private Function UpdateCurrentSimpleGridRowErrors(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim gridLog As Common.Logging.Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SimpleCutset)(gridCurrSimpleTerms, Function(r As SimpleCutset) MyModelDataTester.Test(r), True, False)
        tpCurrSimple.ImageIndex = If(gridLog.IsEmpty, -1, CInt(gridLog.MostSeriousEntryCategory))
        UpdateSimpleTermsTabImage()
        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(gridLog)
    End Function

    ''' <summary>
    ''' Same pattern as the current simple grid, applied to the potential simple grid and its tab.
    ''' </summary>
    Private Function UpdatePotentialSimpleGridRowErrors(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim gridLog As Common.Logging.Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SimpleCutset)(gridPotSimpleTerms, Function(r As SimpleCutset) MyModelDataTester.Test(r), True, False)
        tpPotSimple.ImageIndex = If(gridLog.IsEmpty, -1, CInt(gridLog.MostSeriousEntryCategory))
        UpdateSimpleTermsTabImage()
        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(gridLog)
    End Function

    ''' <summary>
    ''' Same pattern for the current parallel grid. The group icon update that follows combines it
    ''' with the potential parallel tab.
    ''' </summary>
    Private Function UpdateCurrentParallelGridRowErrors(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim gridLog As Common.Logging.Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of ParallelCutset)(gridCurrParTerms, Function(r As ParallelCutset) MyModelDataTester.Test(r), True, False)
        tpCurrParallel.ImageIndex = If(gridLog.IsEmpty, -1, CInt(gridLog.MostSeriousEntryCategory))
        UpdateParallelTermsTabImage()
        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(gridLog)
    End Function

    Private Function UpdatePotentialParallelGridRowErrors(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim gridLog As Common.Logging.Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of ParallelCutset)(gridPotParTerms, Function(r As ParallelCutset) MyModelDataTester.Test(r), True, False)
        tpPotParallel.ImageIndex = If(gridLog.IsEmpty, -1, CInt(gridLog.MostSeriousEntryCategory))
        UpdateParallelTermsTabImage()
        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(gridLog)
    End Function

    ''' <summary>
    ''' Same pattern for the current M-of-N grid and its tab.
    ''' </summary>
    Private Function UpdateCurrentMofNGridRowErrors(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim gridLog As Common.Logging.Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of MofNCutset)(gridCurrMofNTerms, Function(r As MofNCutset) MyModelDataTester.Test(r), True, False)
        tpCurrMofN.ImageIndex = If(gridLog.IsEmpty, -1, CInt(gridLog.MostSeriousEntryCategory))
        UpdateMofNTermsTabImage()
        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(gridLog)
    End Function

    Private Function UpdatePotentialMofNGridRowErrors(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Dim gridLog As Common.Logging.Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of MofNCutset)(gridPotMofNTerms, Function(r As MofNCutset) MyModelDataTester.Test(r), True, False)
        tpPotMofN.ImageIndex = If(gridLog.IsEmpty, -1, CInt(gridLog.MostSeriousEntryCategory))
        UpdateMofNTermsTabImage()
        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(gridLog)
    End Function

    ''' <summary>
    ''' The group tab shows the larger of its two sub-tab image indexes, so a sub-tab with any
    ''' entries outranks one showing -1. For example, current -1 and potential 2 give the group tab
    ''' 2.
    ''' </summary>
    Private Sub UpdateSimpleTermsTabImage()
        tpSimpleTerms.ImageIndex = Math.Max(tpCurrSimple.ImageIndex, tpPotSimple.ImageIndex)
    End Sub

    Private Sub UpdateMofNTermsTabImage()
        tpMofNTerms.ImageIndex = Math.Max(tpCurrMofN.ImageIndex, tpPotMofN.ImageIndex)
    End Sub

    Private Sub UpdateParallelTermsTabImage()
        tpParallelTerms.ImageIndex = Math.Max(tpCurrParallel.ImageIndex, tpPotParallel.ImageIndex)
    End Sub

#End Region

#Region " Sorting "

    ''' <summary>
    ''' The undo record is built from the list before it is reordered. Its caption names the sorted
    ''' column and the sort order.
    ''' </summary>
    Private Sub gridComps_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridComps.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of ModelComponent) = TryCast(GetCompGridDataSource(), Common.Collections.ISortable(Of ModelComponent))
        If sortable IsNot Nothing Then
            _ccSortUndo = New Common.Undoing.UndoableSort(Of ModelComponent)(sortable, "Sort contributing components list by """ & gridComps.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
            Dim quantityCol As Integer = gridComps.Cols("Quantity").Index
            ' The Quantity column is sorted here with QuantityComparer, built from the selected
            ' cutset and the requested order. A stable sort keeps components with equal quantities
            ' in their existing relative order. The event is marked handled, and AfterSort is then
            ' called directly to complete the undo entry and refresh the grid, the same path an
            ' ordinary column sort takes.
            If e.Col = quantityCol Then
                sortable.Sort(New QuantityComparer(Me.GetSelectedCutset(Of Cutset)(), e.Order), Common.Collections.SortType.Stable)
                e.Handled = True
                gridComps_AfterSort(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes the pending _ccSortUndo with the comparer now in effect and pushes it onto
    ''' UndoStack, so BeforeSort must already have created it for the same sort. Component checks,
    ''' cell styles and grid state are refreshed afterwards because the rows have been reordered.
    ''' </summary>
    Private Sub gridComps_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridComps.AfterSort
        Dim sortable As Common.Collections.ISortable(Of ModelComponent) = TryCast(GetCompGridDataSource(), Common.Collections.ISortable(Of ModelComponent))
        If sortable IsNot Nothing Then
            _ccSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_ccSortUndo)
            _csModBehav.UpdateComponentChecks()
            UpdateAllCompGridCellStyles()
            ManageComponentsGrid()
        End If
    End Sub

    ''' <summary>
    ''' Row error indicators are recomputed whenever the component list reports an applied sort.
    ''' </summary>
    Private Sub compList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelComponent), ByVal args As System.EventArgs)
        UpdateComponentRowErrorIndicators()
    End Sub

    ''' <summary>
    ''' After the function list is sorted, the group box is set again from the selected function,
    ''' and the form is marked as needing checks with the same flags that other edits use.
    ''' </summary>
    Private Sub funcList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelFunction), ByVal args As System.EventArgs)
        gbCutsets.StringIdentified = GetSelectedModFunc()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Every cutset grid and the function grid use the same pair of handlers. BeforeSort stores a
    ''' new UndoableSort in a field that belongs to that grid, and AfterSort sets its NewComparer
    ''' and pushes it. Keeping a separate field per grid means a pending sort on one grid is never
    ''' overwritten by another grid's sort.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCurrSimpleTerms.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of SimpleCutset) = TryCast(gridCurrSimpleTerms.DataSource, Common.Collections.ISortable(Of SimpleCutset))
        If sortable IsNot Nothing Then
            _csSortUndo = New Common.Undoing.UndoableSort(Of SimpleCutset)(sortable, "Sort current simple equation terms list by """ & gridCurrSimpleTerms.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    ''' <summary>
    ''' Pushes the record created in the matching BeforeSort, now carrying the comparer the list was
    ''' actually sorted with.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCurrSimpleTerms.AfterSort
        Dim sortable As Common.Collections.ISortable(Of SimpleCutset) = TryCast(gridCurrSimpleTerms.DataSource, Common.Collections.ISortable(Of SimpleCutset))
        If sortable IsNot Nothing Then
            _csSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_csSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' A sort applied to a term list marks the form as needing checks with the same flags that
    ''' other edits use.
    ''' </summary>
    Private Sub currSimpleList_SortApplied(ByVal who As Common.Collections.ISortable(Of SimpleCutset), ByVal args As System.EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Potential simple terms keep their pending sort in _psSortUndo, separate from the current
    ''' simple grid's record.
    ''' </summary>
    Private Sub gridPotSimpleTerms_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPotSimpleTerms.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of SimpleCutset) = TryCast(gridPotSimpleTerms.DataSource, Common.Collections.ISortable(Of SimpleCutset))
        If sortable IsNot Nothing Then
            _psSortUndo = New Common.Undoing.UndoableSort(Of SimpleCutset)(sortable, "Sort potential simple equation terms list by """ & gridPotSimpleTerms.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridPotSimpleTerms_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPotSimpleTerms.AfterSort
        Dim sortable As Common.Collections.ISortable(Of SimpleCutset) = TryCast(gridPotSimpleTerms.DataSource, Common.Collections.ISortable(Of SimpleCutset))
        If sortable IsNot Nothing Then
            _psSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_psSortUndo)
        End If
    End Sub

    Private Sub potSimpleList_SortApplied(ByVal who As Common.Collections.ISortable(Of SimpleCutset), ByVal args As System.EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Current parallel terms follow the same before/after pairing, using _cpSortUndo.
    ''' </summary>
    Private Sub gridCurrParTerms_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCurrParTerms.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of ParallelCutset) = TryCast(gridCurrParTerms.DataSource, Common.Collections.ISortable(Of ParallelCutset))
        If sortable IsNot Nothing Then
            _cpSortUndo = New Common.Undoing.UndoableSort(Of ParallelCutset)(sortable, "Sort current parallel equation terms list by """ & gridCurrParTerms.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridCurrParTerms_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCurrParTerms.AfterSort
        Dim sortable As Common.Collections.ISortable(Of ParallelCutset) = TryCast(gridCurrParTerms.DataSource, Common.Collections.ISortable(Of ParallelCutset))
        If sortable IsNot Nothing Then
            _cpSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_cpSortUndo)
        End If
    End Sub

    Private Sub currParallelList_SortApplied(ByVal who As Common.Collections.ISortable(Of ParallelCutset), ByVal args As System.EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Potential parallel terms use _ppSortUndo for their pending sort.
    ''' </summary>
    Private Sub gridPotParTerms_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPotParTerms.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of ParallelCutset) = TryCast(gridPotParTerms.DataSource, Common.Collections.ISortable(Of ParallelCutset))
        If sortable IsNot Nothing Then
            _ppSortUndo = New Common.Undoing.UndoableSort(Of ParallelCutset)(sortable, "Sort potential parallel equation terms list by """ & gridPotParTerms.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridPotParTerms_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPotParTerms.AfterSort
        Dim sortable As Common.Collections.ISortable(Of ParallelCutset) = TryCast(gridPotParTerms.DataSource, Common.Collections.ISortable(Of ParallelCutset))
        If sortable IsNot Nothing Then
            _ppSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_ppSortUndo)
        End If
    End Sub

    Private Sub potParallelList_SortApplied(ByVal who As Common.Collections.ISortable(Of ParallelCutset), ByVal args As System.EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Current M-of-N terms use _cmSortUndo, completed and pushed in the matching AfterSort.
    ''' </summary>
    Private Sub gridCurrMofNTerms_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCurrMofNTerms.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of MofNCutset) = TryCast(gridCurrMofNTerms.DataSource, Common.Collections.ISortable(Of MofNCutset))
        If sortable IsNot Nothing Then
            _cmSortUndo = New Common.Undoing.UndoableSort(Of MofNCutset)(sortable, "Sort current M of N equation terms list by """ & gridCurrMofNTerms.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridCurrMofNTerms_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridCurrMofNTerms.AfterSort
        Dim sortable As Common.Collections.ISortable(Of MofNCutset) = TryCast(gridCurrMofNTerms.DataSource, Common.Collections.ISortable(Of MofNCutset))
        If sortable IsNot Nothing Then
            _cmSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_cmSortUndo)
        End If
    End Sub

    Private Sub currMofNList_SortApplied(ByVal who As Common.Collections.ISortable(Of MofNCutset), ByVal args As System.EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Potential M-of-N terms use _pmSortUndo in the same way.
    ''' </summary>
    Private Sub gridPotMofNTerms_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPotMofNTerms.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of MofNCutset) = TryCast(gridPotMofNTerms.DataSource, Common.Collections.ISortable(Of MofNCutset))
        If sortable IsNot Nothing Then
            _pmSortUndo = New Common.Undoing.UndoableSort(Of MofNCutset)(sortable, "Sort potential M of N equation terms list by """ & gridPotMofNTerms.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridPotMofNTerms_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPotMofNTerms.AfterSort
        Dim sortable As Common.Collections.ISortable(Of MofNCutset) = TryCast(gridPotMofNTerms.DataSource, Common.Collections.ISortable(Of MofNCutset))
        If sortable IsNot Nothing Then
            _pmSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_pmSortUndo)
        End If
    End Sub

    Private Sub potMofNList_SortApplied(ByVal who As Common.Collections.ISortable(Of MofNCutset), ByVal args As System.EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' The function grid uses the same before/after pairing, with its pending record kept in
    ''' _mfSortUndo.
    ''' </summary>
    Private Sub gridFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.BeforeSort
        Dim sortable As Common.Collections.ISortable(Of ModelFunction) = TryCast(gridFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))
        If sortable IsNot Nothing Then
            _mfSortUndo = New Common.Undoing.UndoableSort(Of ModelFunction)(sortable, "Sort model function list by """ & gridFuncs.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridFuncs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.AfterSort
        Dim sortable As Common.Collections.ISortable(Of ModelFunction) = TryCast(gridFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))
        If sortable IsNot Nothing Then
            _mfSortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_mfSortUndo)
        End If
    End Sub

#End Region

#Region " Component Grid "

    Private Sub gridComps_GridChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridChangedEventArgs) Handles gridComps.GridChanged
        Select Case e.GridChangedType
        End Select
    End Sub

    ''' <summary>
    ''' With no cutset selected, the StringID column is locked, Row = -1 removes the grid's current
    ''' row, the text turns gray and all checks are cleared. Selecting a cutset unlocks the column
    ''' and restores black text, leaving the existing checks for UpdateComponentChecks to set.
    ''' </summary>
    Private Sub ManageComponentsGrid()
        If Me.GetSelectedCutset(Of Cutset)() Is Nothing Then
            gridComps.Cols("StringID").AllowEditing = False
            gridComps.Row = -1
            gridComps.ForeColor = Color.Gray
            ClearComponentChecks()
            Exit Sub
        End If
        gridComps.Cols("StringID").AllowEditing = True
        gridComps.ForeColor = Color.Black
    End Sub

#End Region

#Region " Adding Cutsets "

    Private Sub AddNewSimpleCutset(ByVal modFunc As ModelFunction, ByVal into As Common.Collections.ICollection(Of SimpleCutset))
    End Sub

    Private Sub AddNewParallelCutset(ByVal modFunc As ModelFunction, ByVal into As Common.Collections.ICollection(Of ParallelCutset))
    End Sub

    Private Sub AddNewMofNCutset(ByVal modFunc As ModelFunction, ByVal into As Common.Collections.ICollection(Of MofNCutset))
    End Sub

#End Region

#Region " Dragging Functions "

    Private Sub DropModelFunction(ByVal dropped As ModelFunction, ByVal effect As DragDropEffects)
    End Sub

#End Region

#End Region

End Class
