' Keeps the echelon-function editor's two subordinate grids, sub-echelon functions and model
' functions, in step with the selected cutset, and raises undo entries and error icons as cutsets
' and lists change. Cutset add and remove events attach or detach per-cutset listeners and then
' run a shared refresh. That refresh re-marks check boxes only when the changed cutset is the one
' on screen, restyles the model-function rows, sets NeedsChecks and pushes the event's undo pack.
' Check-box edits in the "StringID" column are forwarded to _csModBehav. Each grid's BeforeSort
' and AfterSort handlers form a pair that shares an UndoableSort field.
Imports DRANONO.Scripting
Imports Common
Imports Common.Extensions
Imports C1Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports C1.Win.C1FlexGrid
Imports Common.Controls
Imports Common.Controls.ExtensionMethods
Imports C1Common.FlexGrid
Imports Common.Util

Partial Public Class frmEditEchelonFunctionEquations
    Inherits TMOEchelonForm

#Region "Undo/Redo Processing"

    ''' <summary>
    ''' Restyles every data row of gridModFuncs against the given cutset; the rows below Rows.Fixed
    ''' are headers and are skipped.
    ''' </summary>
    Private Sub UpdateAllModFuncGridCellStyles(ByVal forCS As Cutset)

        With gridModFuncs.Rows
            For i As Integer = .Fixed To .Count - 1
                UpdateModFuncGridCellStyle(i, forCS)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Convenience overload that styles the rows against whichever cutset is currently selected,
    ''' whatever its concrete type.
    ''' </summary>
    Private Sub UpdateAllModFuncGridCellStyles()
        UpdateAllModFuncGridCellStyles(GetSelectedCutset(Of Cutset)())
    End Sub


    ''' <summary>
    ''' Shared tail for simple-cutset add and remove. Screen refresh waits until _opProg reports
    ''' IsDone, so a multi-row delete started from gridEchFuncs_KeyDown does not redraw per item.
    ''' The NeedsChecks flag and the undo push still happen for every event.
    ''' </summary>
    Private Sub func_ChangedSimpleCutsets(ByVal who As [Function], ByVal cs As SimpleCutset, ByVal undos As IUndoPack)
        Dim ef As EchelonFunction = CType(who, EchelonFunction)

        If _opProg.IsDone Then
            ' Check marks are rebuilt only when both the owning echelon function and the changed
            ' cutset are the ones currently selected. Otherwise the visible checks belong to a
            ' different cutset and must not be touched.
            If GetSelectedEchFunc() Is ef AndAlso GetSelectedCutset(Of Cutset)() Is cs Then
                UpdateSubEchFuncChecks(cs)
                UpdateModFuncChecks(cs)
            End If
            ' A simple cutset without a term cannot affect the model-function styles or the
            ' Quantity column, so that redraw is skipped for it.
            If Not cs.Term Is Nothing Then
                UpdateAllModFuncGridCellStyles()

                gridModFuncs.Cols("Quantity").Invalidate()
            End If
            ManageSimpleTermTabLabels()
        End If

        ' Runs outside the IsDone test, so validation is requested and undo history is kept even
        ' while a batch operation suppresses the redraw.
        Me.NeedsChecks = True
        UndoStack.Push(undos)
    End Sub

    ''' <summary>
    ''' Listeners go onto the new cutset before the shared refresh, so later edits to it are heard.
    ''' </summary>
    Private Sub func_AddedSimpleCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SimpleCutset))
        AddSimpleCutsetListeners(args.Item)
        func_ChangedSimpleCutsets(who, args.Item, args.UndoPack)
    End Sub
    ''' <summary>
    ''' The removed cutset's listeners are detached first, so it raises no further events into this
    ''' form after it leaves the list.
    ''' </summary>
    Private Sub func_RemovedSimpleCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SimpleCutset))
        RemoveSimpleCutsetListeners(args.Item)
        func_ChangedSimpleCutsets(who, args.Item, args.UndoPack)
    End Sub

    ''' <summary>
    ''' Same pattern as the simple-cutset handler, but here the refresh is not gated on _opProg. The
    ''' overload of UpdateSubEchFuncChecks and UpdateModFuncChecks is chosen by the static type
    ''' MofNCutset.
    ''' </summary>
    Private Sub func_ChangedMofNCutsets(ByVal who As [Function], ByVal cs As MofNCutset, ByVal undos As IUndoPack)
        Dim ef As EchelonFunction = CType(who, EchelonFunction)

        If GetSelectedEchFunc() Is ef AndAlso GetSelectedCutset(Of Cutset)() Is cs Then
            UpdateSubEchFuncChecks(cs)
            UpdateModFuncChecks(cs)
        End If
        UpdateAllModFuncGridCellStyles()

        gridModFuncs.Cols("Quantity").Invalidate()
        ManageMofNTermTabLabels()

        Me.NeedsChecks = True
        UndoStack.Push(undos)
    End Sub

    Private Sub func_AddedMofNCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of MofNCutset))
        AddMofNCutsetListeners(args.Item)
        func_ChangedMofNCutsets(who, args.Item, args.UndoPack)
    End Sub
    Private Sub func_RemovedMofNCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of MofNCutset))
        RemoveMofNCutsetListeners(args.Item)
        func_ChangedMofNCutsets(who, args.Item, args.UndoPack)
    End Sub

    ''' <summary>
    ''' Parallel-cutset counterpart of the M-of-N handler. It takes the same steps in the same order
    ''' and always restyles the model-function rows and redraws the Quantity column.
    ''' </summary>
    Private Sub func_ChangedParCutsets(ByVal who As [Function], ByVal cs As ParallelCutset, ByVal undos As IUndoPack)
        Dim ef As EchelonFunction = CType(who, EchelonFunction)
        If GetSelectedEchFunc() Is ef AndAlso GetSelectedCutset(Of Cutset)() Is cs Then
            UpdateSubEchFuncChecks(cs)
            UpdateModFuncChecks(cs)
        End If
        UpdateAllModFuncGridCellStyles()

        gridModFuncs.Cols("Quantity").Invalidate()
        ManageParallelTermTabLabels()

        Me.NeedsChecks = True
        UndoStack.Push(undos)
    End Sub

    Private Sub func_AddedParCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ParallelCutset))
        AddParallelCutsetListeners(args.Item)
        func_ChangedParCutsets(who, args.Item, args.UndoPack)
    End Sub
    Private Sub func_RemovedParCutset(ByVal who As [Function], ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ParallelCutset))
        RemoveParallelCutsetListeners(args.Item)
        func_ChangedParCutsets(who, args.Item, args.UndoPack)
    End Sub

#End Region

#Region "Term Tab Management"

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

#Region "Error Management"

    ''' <summary>
    ''' Tests every echelon-function row with MyEchelonDataTester, merges those results into errLog,
    ''' then adds the six cutset grids' row checks and returns the log.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge(UpdateRowErrors(Of EchelonFunction)(gridEchFuncs, Function(e) MyEchelonDataTester.Test(e), True, False))
        Return UpdateAllCutsetGridRowErrors(errLog)
    End Function

#End Region

#Region "GridChecks"

    ''' <summary>
    ''' Delegates to _csModBehav. qty is the multiplicity recorded for the term, 1 unless the caller
    ''' supplies a model quantity.
    ''' </summary>
    Private Sub CreateAllAssociations(ByVal term As IEquationTerm, Optional ByVal qty As Integer = 1)
        _csModBehav.OnChecked(term, qty)
    End Sub

    Private Sub BreakAllAssociations(ByVal term As IEquationTerm)
        _csModBehav.OnUnchecked(term)
    End Sub

    ''' <summary>
    ''' Common after-edit logic for both subordinate grids. Only an edit to the "StringID" check
    ''' column matters, and the cell's check state after the edit decides whether the term is linked
    ''' to or unlinked from the selected cutset.
    ''' </summary>
    Private Sub OnAfterEdit(ByVal grid As C1FlexGrid, ByVal e As RowColEventArgs, ByVal term As IEquationTerm, Optional ByVal qty As Integer = 1)
        Dim col As Integer = grid.Cols("StringID").Index

        If e.Col = col Then
            ' Any state other than Checked, such as Unchecked, counts as removal and breaks the
            ' association.
            If grid.GetCellCheck(e.Row, col) = CheckEnum.Checked Then
                CreateAllAssociations(term, qty)
            Else
                BreakAllAssociations(term)
            End If

            Me.NeedsChecks = True
        End If
    End Sub

    Private Sub gridSubEchFuncs_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSubEchFuncs.AfterEdit
        ' Sub-echelon functions always associate with a quantity of 1.
        OnAfterEdit(CType(sender, C1.Win.C1FlexGrid.C1FlexGrid), e, GetSubechFunc(e.Row), 1)
    End Sub

    Private Sub gridModFuncs_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridModFuncs.AfterEdit
        ' GetModFunc can yield Nothing for a row without a bound item. Such edits are ignored
        ' rather than linking a null term.
        Dim mf As ModelFunction = GetModFunc(e.Row)

        If Not mf Is Nothing Then
            ' Model functions associate with the echelon's owned quantity of the function's model.
            ' For example, if the echelon owns 3 of that model, the association is created with
            ' qty 3.
            OnAfterEdit(CType(sender, C1.Win.C1FlexGrid.C1FlexGrid), e, mf, myEchelon.OwnedModelQuantity(mf.Model))
        End If
    End Sub


    ''' <summary>
    ''' Shared because it touches only the passed grid. It resets the check column on every data row
    ''' so the update methods can then set just the matching rows.
    ''' </summary>
    Private Shared Sub ClearFuncGridChecks(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        With grid
            Dim col As Integer = .Cols("StringID").Index

            For i As Integer = .Rows.Fixed To .Rows.Count - 1
                .SetCellCheck(i, col, CheckEnum.Unchecked)
            Next
        End With
    End Sub

    Private Sub CleaSubEchFuncChecks()
        ClearFuncGridChecks(gridSubEchFuncs)
    End Sub
    Private Sub CleaModFuncChecks()
        ClearFuncGridChecks(gridModFuncs)
    End Sub

    ''' <summary>
    ''' Rebuilds the sub-echelon check marks for a compound cutset. It clears all checks first, then
    ''' checks each row whose function GUID is a key in forCS.Terms. A null or term-less cutset
    ''' therefore leaves every row cleared.
    ''' </summary>
    Private Sub UpdateSubEchFuncChecks(ByVal forCS As CompoundCutset)
        CleaSubEchFuncChecks()

        If Not forCS Is Nothing AndAlso forCS.Terms.Count <> 0 Then
            Dim ef As EchelonFunction = GetSelectedEchFunc()

            If Not ef Is Nothing Then
                With gridSubEchFuncs
                    Dim col As Integer = .Cols("StringID").Index

                    For i As Integer = .Rows.Fixed To .Rows.Count - 1
                        Dim sef As EchelonFunction = GetSubechFunc(i)
                        ' Membership is decided by GUID key, not by object identity.
                        If forCS.Terms.ContainsKey(sef.GUID) Then
                            .SetCellCheck(i, col, CheckEnum.Checked)
                        End If
                    Next
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Simple cutset overload: at most one row can hold the single term, so it is looked up
    ''' directly in the data source instead of scanning the grid.
    ''' </summary>
    Private Sub UpdateSubEchFuncChecks(ByVal forCS As SimpleCutset)
        CleaSubEchFuncChecks()

        If Not forCS Is Nothing AndAlso Not forCS.Term Is Nothing Then
            Dim ef As EchelonFunction = GetSelectedEchFunc()

            If Not ef Is Nothing Then
                Dim sef As EchelonFunction = Nothing

                ' If the term is not in the sub-echelon list, for example because it is a model
                ' function, nothing is checked after the clear.
                If GetSubechFuncGridDataSource().TryGetItem(forCS.Term.GUID, sef) Then
                    With gridSubEchFuncs
                        ' Data-source index plus the fixed header rows gives the grid row. Item 0
                        ' with one fixed row lands on grid row 1. This depends on the grid showing
                        ' the source in its current order.
                        Dim i As Integer = GetSubechFuncGridDataSource().IndexOf(sef) + .Rows.Fixed
                        Dim col As Integer = .Cols("StringID").Index

                        .SetCellCheck(i, col, CheckEnum.Checked)
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same scan as the compound sub-echelon version, applied to the model-function grid and its
    ''' bound ModelFunction rows.
    ''' </summary>
    Private Sub UpdateModFuncChecks(ByVal forCS As CompoundCutset)
        CleaModFuncChecks()

        If Not forCS Is Nothing AndAlso forCS.Terms.Count <> 0 Then
            Dim ef As EchelonFunction = GetSelectedEchFunc()

            If Not ef Is Nothing Then
                With gridModFuncs
                    Dim col As Integer = .Cols("StringID").Index

                    For i As Integer = .Rows.Fixed To .Rows.Count - 1
                        Dim sef As ModelFunction = GetModFunc(i)

                        If forCS.Terms.ContainsKey(sef.GUID) Then
                            .SetCellCheck(i, col, CheckEnum.Checked)
                        End If
                    Next
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Single-term model-function version; a term that is not a model function leaves the grid
    ''' fully unchecked.
    ''' </summary>
    Private Sub UpdateModFuncChecks(ByVal forCS As SimpleCutset)
        CleaModFuncChecks()

        If Not forCS Is Nothing AndAlso Not forCS.Term Is Nothing Then
            Dim ef As EchelonFunction = GetSelectedEchFunc()

            If Not ef Is Nothing Then
                Dim mf As ModelFunction = Nothing

                If GetModFuncGridDataSource.TryGetItem(forCS.Term.GUID, mf) Then
                    With gridModFuncs
                        ' Same index-to-row mapping as the sub-echelon version: source index plus
                        ' Rows.Fixed.
                        Dim i As Integer = GetModFuncGridDataSource.IndexOf(mf) + .Rows.Fixed
                        Dim col As Integer = .Cols("StringID").Index

                        .SetCellCheck(i, col, CheckEnum.Checked)
                    End With
                End If
            End If
        End If
    End Sub

#End Region

#Region "Grid Rebinding"

    Private Sub RebindCurrSimpleCutsetGrid(Optional ByVal toSource As IKeyedCollection(Of Guid, SimpleCutset) = Nothing)

    End Sub

    Private Sub RebindPotSimpleCutsetGrid(Optional ByVal toSource As IKeyedCollection(Of Guid, SimpleCutset) = Nothing)

    End Sub

    Private Sub RebindCurrParallelCutsetGrid(Optional ByVal toSource As IKeyedCollection(Of Guid, ParallelCutset) = Nothing)

    End Sub

    Private Sub RebindPotParallelCutsetGrid(Optional ByVal toSource As IKeyedCollection(Of Guid, ParallelCutset) = Nothing)

    End Sub

    Private Sub RebindCurrMofNCutsetGrid(Optional ByVal toSource As IKeyedCollection(Of Guid, MofNCutset) = Nothing)

    End Sub

    Private Sub RebindPotMofNCutsetGrid(Optional ByVal toSource As IKeyedCollection(Of Guid, MofNCutset) = Nothing)

    End Sub

    ''' <summary>
    ''' Passes the shared EMPTY_* sources to each current and potential rebind routine, matching
    ''' each grid's cutset type.
    ''' </summary>
    Private Sub ClearAllCutsetGrids()
        RebindCurrSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
        RebindPotSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
        RebindCurrParallelCutsetGrid(EMPTY_PARALLEL_SRC)
        RebindPotParallelCutsetGrid(EMPTY_PARALLEL_SRC)
        RebindCurrMofNCutsetGrid(EMPTY_MOFN_SRC)
        RebindPotMofNCutsetGrid(EMPTY_MOFN_SRC)
    End Sub

    ''' <summary>
    ''' With no echelon function selected, the empty sources are used. Otherwise each rebind is
    ''' called without a source argument.
    ''' </summary>
    Private Sub RebindAllCutsetGrids()
        If GetSelectedEchFunc Is Nothing Then
            ClearAllCutsetGrids()
        Else
            RebindCurrSimpleCutsetGrid()
            RebindPotSimpleCutsetGrid()
            RebindCurrParallelCutsetGrid()
            RebindPotParallelCutsetGrid()
            RebindCurrMofNCutsetGrid()
            RebindPotMofNCutsetGrid()
        End If
    End Sub

#End Region

#Region "Grid Row Selection Management"

    ''' <summary>
    ''' Ordering matters here. Listeners on the previous selection's cutsets are removed before
    ''' rebinding, and listeners for the new selection are added afterwards. Only once the grids
    ''' show the new function are errors, styles, grid enabling and buttons refreshed.
    ''' </summary>
    Private Sub gridEchFuncs_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEchFuncs.SelChange
        RemoveAllCutsetListeners()
        RebindAllCutsetGrids()
        AddAllCutsetListeners(GetSelectedEchFunc)
        UpdateAllCutsetGridRowErrors()
        UpdateAllModFuncGridCellStyles()
        ManageModFuncGrid()
        ManageSubEchFuncGrid()
        ManageAllTermTabLabels()
        ManageAllAddNewButtons()
        ManageAllCreateFromSelButtons()
        ' Points the cutset group box at the new selection, which is Nothing when no row is
        ' selected.
        gbCutsets.StringIdentified = GetSelectedEchFunc()
    End Sub

    ''' <summary>
    ''' Enables all six add buttons together. The return value tells the caller whether an echelon
    ''' function is selected.
    ''' </summary>
    Private Function ManageAllAddNewButtons() As Boolean
        Dim ef As EchelonFunction = GetSelectedEchFunc()

        btnAddCurrSimple.Enabled = Not ef Is Nothing
        btnAddPotSimple.Enabled = Not ef Is Nothing
        btnAddCurrParallel.Enabled = Not ef Is Nothing
        btnAddPotParallel.Enabled = Not ef Is Nothing
        btnAddCurrMofN.Enabled = Not ef Is Nothing
        btnAddPotMofN.Enabled = Not ef Is Nothing

        Return Not ef Is Nothing
    End Function

    ''' <summary>
    ''' The create-from-selection buttons need an echelon function and at least one selected row in
    ''' either subordinate grid. With functions selected but no echelon function, all six stay
    ''' disabled.
    ''' </summary>
    Private Sub ManageAllCreateFromSelButtons()
        Dim ef As EchelonFunction = GetSelectedEchFunc()
        Dim eq As Boolean = (SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse SelectedRowCount(gridModFuncs, False) > 0) AndAlso
                            Not ef Is Nothing

        btnCreatePotSimpleFromSel.Enabled = eq
        btnCreateCurrSimpleFromSel.Enabled = eq
        btnCreatePotParFromSel.Enabled = eq
        btnCreateCurrParFromSel.Enabled = eq
        btnCreatePotMofNFromSel.Enabled = eq
        btnCreateCurrMofNFromSel.Enabled = eq
    End Sub

#End Region

#Region "Grid Row Error Indicators"

    ''' <summary>
    ''' Runs the current and potential checks for simple, parallel and M-of-N grids in turn. Each
    ''' call also refreshes its tab icon and parent tab icon.
    ''' </summary>
    Private Function UpdateAllCutsetGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        UpdateCurrentSimpleGridRowErrors(errLog)
        UpdatePotentialSimpleGridRowErrors(errLog)
        UpdateCurrentParallelGridRowErrors(errLog)
        UpdatePotentialParallelGridRowErrors(errLog)
        UpdateCurrentMofNGridRowErrors(errLog)
        UpdatePotentialMofNGridRowErrors(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Tests each row of one cutset grid, shows the worst result on its tab, then lets updateFunc
    ''' roll that up to the parent tab. The grid's log is merged into the log ValidateLog yields for
    ''' errLog, and that log is returned.
    ''' </summary>
    Private Function UpdateCutsetGridRowErrors(Of CutsetT As Cutset)(ByVal grid As C1FlexGrid, ByVal tester As Func(Of CutsetT, Log), ByVal tp As TabPage,
                                              ByVal updateFunc As Common.Util.UtilFuncs.NullarySub, Optional ByVal errLog As Log = Nothing) As Log

        Dim wasLog As Log = UpdateRowErrors(Of CutsetT)(grid, tester, True, False)

        ' An empty log gives -1, which removes the tab image. Otherwise the most serious entry's
        ' category, cast to an integer, becomes the image index.
        tp.ImageIndex = If(wasLog.IsEmpty, -1, CInt(wasLog.MostSeriousEntryCategory))
        ' Runs after tp.ImageIndex is set, so the parent-tab rollup reads this grid's new value.
        updateFunc()

        Return Common.Logging.UtilFuncs.ValidateLog(errLog).Merge(wasLog)
    End Function

    ''' <summary>
    ''' Tests the current simple cutset grid; the sibling wrappers below differ only in grid, tab
    ''' page and parent-tab update routine.
    ''' </summary>
    Private Function UpdateCurrentSimpleGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Return UpdateCutsetGridRowErrors(Of SimpleCutset)(gridCurrSimpleTerms, AddressOf MyEchelonDataTester.Test, tpCurrSimple, AddressOf UpdateSimpleTermsTabImage, errLog)
    End Function

    Private Function UpdatePotentialSimpleGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Return UpdateCutsetGridRowErrors(Of SimpleCutset)(gridPotSimpleTerms, AddressOf MyEchelonDataTester.Test, tpPotSimple, AddressOf UpdateSimpleTermsTabImage, errLog)
    End Function

    Private Function UpdateCurrentParallelGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Return UpdateCutsetGridRowErrors(Of ParallelCutset)(gridCurrParTerms, AddressOf MyEchelonDataTester.Test, tpCurrParallel, AddressOf UpdateParallelTermsTabImage, errLog)
    End Function

    Private Function UpdatePotentialParallelGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Return UpdateCutsetGridRowErrors(Of ParallelCutset)(gridPotParTerms, AddressOf MyEchelonDataTester.Test, tpPotParallel, AddressOf UpdateParallelTermsTabImage, errLog)
    End Function

    Private Function UpdateCurrentMofNGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Return UpdateCutsetGridRowErrors(Of MofNCutset)(gridCurrMofNTerms, AddressOf MyEchelonDataTester.Test, tpCurrMofN, AddressOf UpdateMofNTermsTabImage, errLog)
    End Function

    Private Function UpdatePotentialMofNGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Return UpdateCutsetGridRowErrors(Of MofNCutset)(gridPotMofNTerms, AddressOf MyEchelonDataTester.Test, tpPotMofN, AddressOf UpdateMofNTermsTabImage, errLog)
    End Function

    ''' <summary>
    ''' Each parent tab shows the larger image index of its current and potential children. For
    ''' example, current -1 and potential 2 give the parent 2, and both at -1 leave it without an
    ''' image.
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


    ''' <summary>
    ''' Captures the sub-echelon list's state in _seSortUndo before the grid sorts. The description
    ''' quotes the column caption and the sort order's enum name.
    ''' </summary>
    Private Sub gridSubEchFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSubEchFuncs.BeforeSort
        Dim gds As UIDObservableKeyedBindingList(Of EchelonFunction) = GetSubechFuncGridDataSource()

        _seSortUndo = New UndoableSort(Of EchelonFunction)(gds, "Sort contributing sub-echelon function list by """ & gridSubEchFuncs.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
    End Sub

    ''' <summary>
    ''' Completes the undo entry begun in gridSubEchFuncs_BeforeSort, so it relies on that handler
    ''' having run first. Row order has changed, so check marks, model-function styles and grid
    ''' enabling are recomputed.
    ''' </summary>
    Private Sub gridSubechFuncs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSubEchFuncs.AfterSort
        Dim sorter As ISortable(Of EchelonFunction) = GetSubechFuncGridDataSource()

        _seSortUndo.NewComparer = sorter.Comparer
        UndoStack.Push(_seSortUndo)
        _csModBehav.UpdateSubEchFuncChecks()
        UpdateAllModFuncGridCellStyles()
        ManageSubEchFuncGrid()
    End Sub

    ''' <summary>
    ''' The indexed NeedsChecks flag is set whenever an underlying list reports a sort. The
    ''' echelon-function list also re-points the cutset group box at the current selection.
    ''' </summary>
    Private Sub echFuncList_SortApplied(ByVal who As ISortable(Of EchelonFunction), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
        gbCutsets.StringIdentified = Me.GetSelectedEchFunc()
    End Sub

    Private Sub currSimpleList_SortApplied(ByVal who As ISortable(Of SimpleCutset), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub potSimpleList_SortApplied(ByVal who As ISortable(Of SimpleCutset), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub currParallelList_SortApplied(ByVal who As ISortable(Of ParallelCutset), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub potParallelList_SortApplied(ByVal who As ISortable(Of ParallelCutset), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub currMofNList_SortApplied(ByVal who As ISortable(Of MofNCutset), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub potMofNList_SortApplied(ByVal who As ISortable(Of MofNCutset), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Records an undo entry only when the data source supports ISortable. Without one, _mfSortUndo
    ''' is left as it was.
    ''' </summary>
    Private Sub gridModFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridModFuncs.BeforeSort
        Dim gmfs As ISortable(Of ModelFunction) = TryCast(gridModFuncs.DataSource, ISortable(Of ModelFunction))

        If Not gmfs Is Nothing Then
            _mfSortUndo = New UndoableSort(Of ModelFunction)(gmfs, "Sort model function list by """ & gridModFuncs.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")

            Dim qtyCol As Integer = gridModFuncs.Cols("Quantity").Index

            ' The Quantity column is not sorted by the grid. The list is sorted with a
            ' QuantityComparer built from the selected cutset and the requested order.
            If e.Col = qtyCol Then
                gmfs.Sort(New QuantityComparer(GetSelectedCutset(Of Cutset)(), e.Order), SortType.Default)
                ' Marking the event handled suppresses the grid's own sort. The after-sort handler
                ' is then called directly so the undo entry is still completed and pushed.
                e.Handled = True
                gridModFuncs_AfterSort(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the comparer now in effect into the pending undo entry and pushes it. It expects
    ''' gridModFuncs_BeforeSort to have created _mfSortUndo.
    ''' </summary>
    Private Sub gridModFuncs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridModFuncs.AfterSort
        Dim gmfs As ISortable(Of ModelFunction) = TryCast(gridModFuncs.DataSource, ISortable(Of ModelFunction))

        If Not gmfs Is Nothing Then
            _mfSortUndo.NewComparer = gmfs.Comparer
            UndoStack.Push(_mfSortUndo)
        End If
    End Sub

    Private Sub gridSubechFuncs_GridChanged(ByVal sender As Object, ByVal e As GridChangedEventArgs)
        Select Case e.GridChangedType

        End Select
    End Sub

#Region "Adding New (ReCreating) Terms"

    Private Sub btnAddCurrSimple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddCurrSimple.Click

    End Sub

    Private Sub btnAddPotSimple_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPotSimple.Click

    End Sub

    Private Shared Sub AddNewSimpleCutset(ByVal echFunc As EchelonFunction, ByVal into As ICollection(Of SimpleCutset))

    End Sub

    Private Sub btnAddCurrParallel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddCurrParallel.Click

    End Sub

    Private Sub btnAddPotParallel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPotParallel.Click

    End Sub

    Private Sub AddNewParallelCutset(ByVal echFunc As EchelonFunction, ByVal into As ICollection(Of ParallelCutset))

    End Sub

    Private Sub btnAddCurrMofN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddCurrMofN.Click

    End Sub

    Private Sub btnAddPotMofN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddPotMofN.Click

    End Sub

    Private Sub AddNewMofNCutset(ByVal echFunc As EchelonFunction, ByVal into As ICollection(Of MofNCutset))

    End Sub

#End Region

#Region "Grid Row Disabling"

    ''' <summary>
    ''' Without a selected cutset, the check column is locked, the grid cursor is cleared with Row =
    ''' -1 and the text is greyed, so no association can be edited. Selecting a cutset re-enables
    ''' editing but does not restore a cursor row.
    ''' </summary>
    Private Sub ManageSubordinateFuncGrid(ByVal grid As C1FlexGrid)
        With grid
            If GetSelectedCutset(Of Cutset)() Is Nothing Then
                .Cols("StringID").AllowEditing = False
                .Row = -1
                .ForeColor = Color.Gray
            Else
                .Cols("StringID").AllowEditing = True
                .ForeColor = Color.Black
            End If
        End With
    End Sub
    Private Sub ManageSubEchFuncGrid()
        ManageSubordinateFuncGrid(gridSubEchFuncs)
    End Sub
    Private Sub ManageModFuncGrid()
        ManageSubordinateFuncGrid(gridModFuncs)
    End Sub

#End Region

#Region "Drag Drop"

    Private Sub DropEchelonFunction(ByVal dropped As EchelonFunction, ByVal effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Extracts the single EchelonFunction carried by the drag data and forwards it with the
    ''' effects the source allows.
    ''' </summary>
    Private Sub DropSingleEchFunc(ByVal e As DragEventArgs)
        Dim singleType As Type = GetType(EchelonFunction)
        Dim scn As EchelonFunction = CType(e.Data.GetData(singleType), EchelonFunction)

        DropEchelonFunction(scn, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' A multi-row drag carries a LinkedList of echelon functions. Each one is forwarded in list
    ''' order with the same allowed effects.
    ''' </summary>
    Private Sub DropMultipleEchFuncs(ByVal e As DragEventArgs)
        Dim cllType As Type = GetType(LinkedList(Of EchelonFunction))
        Dim lstenum As LinkedList(Of EchelonFunction) = CType(e.Data.GetData(cllType), LinkedList(Of EchelonFunction))

        For Each scen As EchelonFunction In lstenum
            DropEchelonFunction(scen, e.AllowedEffect)
        Next
    End Sub


    ''' <summary>
    ''' When the data offers both formats, the single-item format is taken first.
    ''' </summary>
    Private Sub gridEchFuncs_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridEchFuncs.DragDrop
        Dim listType As Type = GetType(LinkedList(Of EchelonFunction))
        Dim singleType As Type = GetType(EchelonFunction)

        If e.Data.GetDataPresent(singleType) Then
            DropSingleEchFunc(e)
        ElseIf e.Data.GetDataPresent(listType) Then
            DropMultipleEchFuncs(e)
        End If
    End Sub

    ''' <summary>
    ''' Accepts either payload format as a copy, and refuses anything else so the cursor shows no
    ''' drop.
    ''' </summary>
    Private Sub gridEchFuncs_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridEchFuncs.DragOver
        Dim listType As Type = GetType(LinkedList(Of EchelonFunction))
        Dim singleType As Type = GetType(EchelonFunction)

        If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(singleType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Holding Control arms drag mode until gridEchFuncs_KeyUp releases it. During that time a
    ''' mouse press starts a drag instead of a normal selection.
    ''' </summary>
    Private Sub gridEchFuncs_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridEchFuncs.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        End If

        ' Sizes the delete progress to the selected row count, resetting both the form's progress
        ' bar and _opProg. _opProg is the counter that func_ChangedSimpleCutsets checks through
        ' IsDone.
        If e.KeyCode = Keys.Delete Then
            Dim slctCnt As Integer = SelectedRowCount(gridEchFuncs, True)

            _opProg.Reset(slctCnt, 0)
            ResetGeneralProgressBar(slctCnt, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridEchFuncs_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridEchFuncs.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode()
        End If
    End Sub

    ''' <summary>
    ''' Only while Control is held: drags the selected bound echelon functions as a copy, the effect
    ''' gridEchFuncs_DragOver accepts.
    ''' </summary>
    Private Sub gridEchFuncs_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridEchFuncs.MouseDown
        If _inDragMode Then
            gridEchFuncs.DoDragDrop(GetSelectedBoundRowItems(Of EchelonFunction)(gridEchFuncs, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region


    Private Sub CreateSimpleFromSelected(ByVal echFunc As EchelonFunction, ByVal into As IKeyedCollection(Of Guid, SimpleCutset))

    End Sub

    Private Sub btnCreateCurrSimpleFromSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateCurrSimpleFromSel.Click

    End Sub

    Private Sub btnCreatePotSimpleFromSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreatePotSimpleFromSel.Click

    End Sub
End Class
