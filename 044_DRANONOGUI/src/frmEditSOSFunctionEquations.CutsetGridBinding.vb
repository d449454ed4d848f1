' Keeps the function grid, the six cutset grids (current and potential, each in simple, parallel
' and M-of-N form) and the model-function and sub-echelon-function grids in step with each other.
' The main path starts with a selection change in gridFuncs. Cutset listeners are detached, the
' cutset grids are rebound or given empty sources, and listeners are reattached for the new
' function. Row errors are then revalidated into the tab icons, and the subordinate grids and
' buttons are re-enabled to match. Sorting either subordinate grid is made undoable by building an
' UndoableSort in BeforeSort and completing and pushing it in AfterSort. Showing a cutset tab
' replaces the shared _csModBehav manager, which later sort handlers use to refresh checks and
' styles.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Logging
Imports Common.Logging.UtilFuncs
Imports Common.Undoing
Imports System.ComponentModel

Partial Public Class frmEditSOSFunctionEquations

#Region " Rebinding operations... "

  ''' <summary>
  ''' Clears the check states in the model function grid, then checks the model function
  ''' that the given cutset's term refers to.
  ''' </summary>
  ''' <param name="forCS">The cutset whose term function reference will dictate which check boxes
  ''' are checked in the model function grid.</param>
  Private Sub UpdateModFuncChecks(forCS As SimpleCutset)
    ' Clearing comes first, so a missing cutset, missing term, missing selected function or an
    ' unknown term GUID all leave the grid with no check at all rather than a stale one.
    CleaModFuncChecks()

    If forCS IsNot Nothing AndAlso forCS.Term IsNot Nothing AndAlso GetSelectedFunc() IsNot Nothing Then
      Dim mf As ModelFunction = Nothing

      ' The model function source is keyed by Guid, so the term's GUID finds its model function
      ' directly without scanning rows.
      If GetModFuncGridDataSource.TryGetItem(forCS.Term.GUID, mf) Then
        With gridModFuncs
          ' Data source indices exclude the grid's fixed header rows, so they are added back; for
          ' example, item index 0 with one fixed row lands in grid row 1.
          Dim row As Integer = GetModFuncGridDataSource.IndexOf(mf) + .Rows.Fixed
          ' The check box that marks the referenced function lives in the StringID column.
          Dim col As Integer = .Cols("StringID").Index

          .SetCellCheck(row, col, CheckEnum.Checked)
        End With
      End If

    End If
  End Sub

#Region " Simple text/cutsets "

  Private Sub RebindCurrSimpleCutsetGrid(Optional toSource As Common.Collections.IKeyedCollection(Of Guid, SimpleCutset) = Nothing)
  End Sub

  Private Sub RebindPotSimpleCutsetGrid(Optional toSource As Common.Collections.IKeyedCollection(Of Guid, SimpleCutset) = Nothing)
  End Sub

#End Region

#Region " Parallel cutsets "

  Private Sub RebindCurrParallelCutsetGrid(Optional toSource As Common.Collections.IKeyedCollection(Of Guid, ParallelCutset) = Nothing)
  End Sub

  Private Sub RebindPotParallelCutsetGrid(Optional toSource As Common.Collections.IKeyedCollection(Of Guid, ParallelCutset) = Nothing)
  End Sub

#End Region

#Region " M of N cutsets "

  Private Sub RebindCurrMofNCutsetGrid(Optional toSource As Common.Collections.IKeyedCollection(Of Guid, MofNCutset) = Nothing)
  End Sub

  Private Sub RebindPotMofNCutsetGrid(Optional toSource As Common.Collections.IKeyedCollection(Of Guid, MofNCutset) = Nothing)
  End Sub

#End Region

  ''' <summary>
  ''' Each grid is rebound to a shared empty keyed collection of its own cutset type, and the
  ''' current and potential grids of a kind share the same empty source.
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
  ''' Without a selected function the grids get the empty sources; otherwise each rebind is called
  ''' with toSource left as Nothing.
  ''' </summary>
  Private Sub RebindAllCutsetGrids()
    If GetSelectedFunc() Is Nothing Then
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

#Region " Binding event handlers... "

  Private Sub gridFuncs_SelChange(sender As Object, e As EventArgs) Handles gridFuncs.SelChange
    ' Listeners are removed before the rebind and re-added afterwards for the newly selected
    ' function, so the listener set always follows the current selection.
    RemoveAllCutsetListeners()
    RebindAllCutsetGrids()
    AddAllCutsetListeners(GetSelectedFunc())

    'manage cutset grid data errors here...
    'no need to pass an error log, as we just completely rebound these grids above, so their error statuses should be reset
    UpdateAllCutsetGridRowErrors()

    ' Styles and grid states are refreshed only after the error pass, once the tab icons reflect
    ' the new function.
    UpdateAllModFuncGridCellStyles()

    ' With no cutset selected, these lock StringID editing and grey out both subordinate grids.
    ManageModFuncGrid()
    ManageSubEchFuncGrid()

    'manage "ADD NEW", and "CREATE FROM SELECTED" buttons...
    ManageAllTermTabLabels()
    ManageAllAddNewButtons()
    ManageAllCreateFromSelButtons()

    'manage the string ID of the cutset section
    gbCutsets.StringIdentified = GetSelectedFunc()
  End Sub

#End Region

#Region " Term tab management... "

  ''' <summary>
  ''' The returned value equals the shared enabled state, which is True exactly when a function is
  ''' selected.
  ''' </summary>
  Private Function ManageAllAddNewButtons() As Boolean
    Dim enabled As Boolean = (GetSelectedFunc() IsNot Nothing)

    btnAddCurrSimple.Enabled = enabled
    btnAddPotSimple.Enabled = enabled
    btnAddCurrParallel.Enabled = enabled
    btnAddPotParallel.Enabled = enabled
    btnAddCurrMofN.Enabled = enabled
    btnAddPotMofN.Enabled = enabled

    Return enabled
  End Function

  Private Sub ManageAllCreateFromSelButtons()
    ' Creating from a selection needs at least one selected row in either subordinate grid plus a
    ' selected function; for example, two model functions selected with no function chosen leaves
    ' every create button disabled.
    Dim newObjectButtonEnabled As Boolean = (SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse
                                       SelectedRowCount(gridModFuncs, False) > 0) AndAlso
                                       GetSelectedFunc() IsNot Nothing

    btnCreatePotSimpleFromSel.Enabled = newObjectButtonEnabled
    btnCreateCurrSimpleFromSel.Enabled = newObjectButtonEnabled
    btnCreatePotParFromSel.Enabled = newObjectButtonEnabled
    btnCreateCurrParFromSel.Enabled = newObjectButtonEnabled
    btnCreatePotMofNFromSel.Enabled = newObjectButtonEnabled
    btnCreateCurrMofNFromSel.Enabled = newObjectButtonEnabled
  End Sub

  ''' <summary>
  ''' Each per-grid updater receives the same errLog, and their return values are dropped here, so
  ''' the errLog passed in is what is returned.
  ''' </summary>
  Private Function UpdateAllCutsetGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    UpdateCurrentSimpleGridRowErrors(errLog)
    UpdatePotentialSimpleGridRowErrors(errLog)
    UpdateCurrentParallelGridRowErrors(errLog)
    UpdatePotentialParallelGridRowErrors(errLog)
    UpdateCurrentMofNGridRowErrors(errLog)
    UpdatePotentialMofNGridRowErrors(errLog)

    Return errLog
  End Function

  Private Function UpdateCurrentSimpleGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' UpdateRowErrors runs MySOSDataTester.Test on each bound cutset of this grid and returns a
    ' log for this grid alone, kept apart from errLog so it can drive the tab icon.
    Dim log4myDomain As Log = UpdateRowErrors(Of SimpleCutset)(gridCurrSimpleTerms, Function(cs As SimpleCutset) MySOSDataTester.Test(cs), True, False)
    ' An index of -1 shows no icon when the grid has no messages; otherwise the numeric value of
    ' the most serious category is used directly as the image index.
    tpCurrSimple.ImageIndex = If(log4myDomain.IsEmpty, -1, CInt(log4myDomain.MostSeriousEntryCategory))
    ' The parent tab's icon depends on this child's index, so it is recomputed after the change.
    UpdateSimpleTermsTabImage()

    Return errLog.Merge(log4myDomain)
  End Function

  Private Function UpdatePotentialSimpleGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Same pattern for potential simple cutsets; both simple children feed the same parent tab
    ' icon.
    Dim log4myDomain As Log = UpdateRowErrors(Of SimpleCutset)(gridPotSimpleTerms, Function(cs As SimpleCutset) MySOSDataTester.Test(cs), True, False)
    tpPotSimple.ImageIndex = If(log4myDomain.IsEmpty, -1, CInt(log4myDomain.MostSeriousEntryCategory))
    UpdateSimpleTermsTabImage()

    Return errLog.Merge(log4myDomain)
  End Function

  Private Function UpdateCurrentParallelGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Same pattern for current parallel cutsets, feeding the parallel parent tab.
    Dim log4myDomain As Log = UpdateRowErrors(Of ParallelCutset)(gridCurrParTerms, Function(cs As ParallelCutset) MySOSDataTester.Test(cs), True, False)
    tpCurrParallel.ImageIndex = If(log4myDomain.IsEmpty, -1, CInt(log4myDomain.MostSeriousEntryCategory))
    UpdateParallelTermsTabImage()

    Return errLog.Merge(log4myDomain)
  End Function

  Private Function UpdatePotentialParallelGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Same pattern for potential parallel cutsets.
    Dim log4myDomain As Log = UpdateRowErrors(Of ParallelCutset)(gridPotParTerms, Function(cs As ParallelCutset) MySOSDataTester.Test(cs), True, False)
    tpPotParallel.ImageIndex = If(log4myDomain.IsEmpty, -1, CInt(log4myDomain.MostSeriousEntryCategory))
    UpdateParallelTermsTabImage()

    Return errLog.Merge(log4myDomain)
  End Function

  Private Function UpdateCurrentMofNGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Same pattern for current M-of-N cutsets, feeding the M-of-N parent tab.
    Dim log4myDomain As Log = UpdateRowErrors(Of MofNCutset)(gridCurrMofNTerms, Function(cs As MofNCutset) MySOSDataTester.Test(cs), True, False)
    tpCurrMofN.ImageIndex = If(log4myDomain.IsEmpty, -1, CInt(log4myDomain.MostSeriousEntryCategory))
    UpdateMofNTermsTabImage()

    Return errLog.Merge(log4myDomain)
  End Function

  Private Function UpdatePotentialMofNGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Same pattern for potential M-of-N cutsets.
    Dim log4myDomain As Log = UpdateRowErrors(Of MofNCutset)(gridPotMofNTerms, Function(cs As MofNCutset) MySOSDataTester.Test(cs), True, False)
    tpPotMofN.ImageIndex = If(log4myDomain.IsEmpty, -1, CInt(log4myDomain.MostSeriousEntryCategory))
    UpdateMofNTermsTabImage()

    Return errLog.Merge(log4myDomain)
  End Function

  Private Sub UpdateSimpleTermsTabImage()
    ' The parent shows the higher of its two children's indices; for example, -1 and 2 give 2, so
    ' a clean child never hides its sibling's icon.
    tpSimpleTerms.ImageIndex = Math.Max(tpCurrSimple.ImageIndex, tpPotSimple.ImageIndex)
  End Sub

  Private Sub UpdateMofNTermsTabImage()
    tpMofNTerms.ImageIndex = Math.Max(tpCurrMofN.ImageIndex, tpPotMofN.ImageIndex)
  End Sub

  Private Sub UpdateParallelTermsTabImage()
    tpParallelTerms.ImageIndex = Math.Max(tpCurrParallel.ImageIndex, tpPotParallel.ImageIndex)
  End Sub

#End Region

#Region " Comparer undo classes..."

  ''' <summary>
  ''' The undo object is built before the grid sorts, and its NewComparer is only set in the
  ''' AfterSort handler, so the two handlers work as a pair around every sort.
  ''' </summary>
  Private Sub gridSubEchFuncs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSubEchFuncs.BeforeSort

    Dim toSort As Common.Collections.ISortable(Of EchelonFunction) = GetSubechFuncGridDataSource()

    _seSortUndo = New UndoableSort(Of EchelonFunction)(toSort, "Sort contributing sub-echelon function" &
                                                               " list by """ & gridSubEchFuncs.Cols(e.Col).Caption &
                                                               """ (" & e.Order.ToString() & ")")
  End Sub

  Private Sub gridSubechFuncs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSubEchFuncs.AfterSort
    Dim toSort As Common.Collections.ISortable(Of EchelonFunction) = GetSubechFuncGridDataSource()
    ' After sorting, the source's Comparer is the one just applied; it completes the undo, which
    ' is then pushed.
    _seSortUndo.NewComparer = toSort.Comparer
    UndoStack.Push(_seSortUndo)

    'update visible grid contents...
    _csModBehav.UpdateSubEchFuncChecks()
    ' Checks are refreshed through the current tab's _csModBehav before styles and grid state are
    ' reapplied to the reordered rows.
    UpdateAllModFuncGridCellStyles()
    ManageSubEchFuncGrid()
  End Sub

  ''' <summary>
  ''' When the system function list is sorted, we need to handle visible stuff.
  ''' </summary>
  Private Sub sosFuncList_SortApplied(who As Common.Collections.ISortable(Of SOSFunction), args As EventArgs)
    ' Each SortApplied handler sets the same NeedsChecks flag combination; the function list sort
    ' also refreshes the cutset group's string ID, since the selected function may now sit
    ' elsewhere.
    Me.NeedsChecks(False, True, True, True) = True

    gbCutsets.StringIdentified = GetSelectedFunc()
  End Sub

  ''' <summary>
  '''When the current simple list is sorted, we need to handle visible stuff.
  ''' </summary>
  Private Sub currSimpleList_SortApplied(who As Common.Collections.ISortable(Of SimpleCutset), args As EventArgs)
    ' Sorting a cutset list only flags checks as needed; no grid is rebound here.
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  ''' When the potential simple list is sorted, we need to handle visible stuff.
  ''' </summary>
  Private Sub potSimpleList_SortApplied(who As Common.Collections.ISortable(Of SimpleCutset), args As EventArgs)
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  '''When the current parallel list is sorted, we need to handle visible stuff.
  ''' </summary>
  Private Sub currParallelList_SortApplied(who As Common.Collections.ISortable(Of ParallelCutset), args As EventArgs)
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  ''' When the potential parallel list is sorted, we need to handle visible stuff.
  ''' </summary>
  Private Sub potParallelList_SortApplied(who As Common.Collections.ISortable(Of ParallelCutset), args As EventArgs)
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  '''When the current mofn list is sorted, we need to handle visible stuff.
  ''' </summary>
  Private Sub currMofNList_SortApplied(who As Common.Collections.ISortable(Of MofNCutset), args As EventArgs)
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  ''' When the potential mofn list is sorted, we need to handle visible stuff.
  ''' </summary>
  Private Sub potMofNList_SortApplied(who As Common.Collections.ISortable(Of MofNCutset), args As EventArgs)
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  Private Sub gridModFuncs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridModFuncs.BeforeSort
    'we're going to perform a comparer undo, so prepare to do that...
    Dim sortable As Common.Collections.ISortable(Of ModelFunction) = TryCast(gridModFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))

    ' If the data source is not a sortable ModelFunction collection, no undo is prepared, and
    ' AfterSort makes the same test before pushing one.
    If sortable IsNot Nothing Then

      'here, before performing the sort, we're prepping the undo...
      '... we'll find out the sort direction in the after sort event.
      _mfSortUndo = New UndoableSort(Of ModelFunction)(sortable,
                                                       "Sort model function list by """ &
                                                       gridModFuncs.Cols(e.Col).Caption &
                                                       """ (" & e.Order.ToString() & ")")


      'check to see if we're sorting on quantity...
      '... this sort needs context- see the quantity comparer...
      Dim qtyColIndex As Integer = gridModFuncs.Cols("Quantity").Index

      ' A quantity sort is done on the source with a stable QuantityComparer built from the
      ' selected cutset and the order. Handled is then set so the grid's own sort is bypassed, and
      ' AfterSort is called directly so the undo still gets its NewComparer and is pushed.
      If e.Col = qtyColIndex Then
        '... we are sorting on quantity, so create a special comparer and sort with that...
        sortable.Sort(New QuantityComparer(GetSelectedCutset(Of Cutset)(), e.Order), Common.Collections.SortType.Stable)
        e.Handled = True
        gridModFuncs_AfterSort(sender, e) 'mimic the after sort handler
      End If

    End If

  End Sub

  Private Sub gridModFuncs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridModFuncs.AfterSort
    Dim sortable As Common.Collections.ISortable(Of ModelFunction) = TryCast(gridModFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))

    If sortable IsNot Nothing Then
      ' This completes the undo prepared in BeforeSort, so BeforeSort must have run for the same
      ' data source first.
      _mfSortUndo.NewComparer = sortable.Comparer
      UndoStack.Push(_mfSortUndo)
    End If
  End Sub

#End Region

  Private Sub gridSubechFuncs_GridChanged(sender As Object, e As GridChangedEventArgs)

    Select Case e.GridChangedType
    End Select

  End Sub

  Private Sub AddNewSimpleCutset(sosFunc As SOSFunction, into As Common.Collections.ICollection(Of SimpleCutset))

  End Sub

  Private Sub AddNewParallelCutset(sosFunc As SOSFunction, into As Common.Collections.ICollection(Of ParallelCutset))

  End Sub

  Private Sub AddNewMofNCutset(sosFunc As SOSFunction, into As Common.Collections.ICollection(Of MofNCutset))

  End Sub

#Region " Subordinate function grids... "

  Private Sub ManageSubordinateFuncGrid(grid As C1.Win.C1FlexGrid.C1FlexGrid)
    ' Without a selected cutset, Row = -1 clears the grid's current row and grey text marks the
    ' grid as inactive; the other branch restores editing and colour but not a row.
    If GetSelectedCutset(Of Cutset)() Is Nothing Then
      grid.Cols("StringID").AllowEditing = False
      grid.Row = -1
      grid.ForeColor = Color.Gray
    Else
      grid.Cols("StringID").AllowEditing = True
      grid.ForeColor = Color.Black
    End If
  End Sub

  Private Sub ManageSubEchFuncGrid()
    ManageSubordinateFuncGrid(gridSubEchFuncs)
  End Sub

  Private Sub ManageModFuncGrid()
    ManageSubordinateFuncGrid(gridModFuncs)
  End Sub

#End Region

#Region " Drag & drop of functions... "

  Private Sub DropSOSFunction(dropped As SOSFunction, effect As DragDropEffects)

  End Sub

  Private Sub DropSingleEchFunc(e As DragEventArgs)
    Dim echFuncType As Type = GetType(SOSFunction)
    ' The data is fetched as a single SOSFunction, and the drag's AllowedEffect rather than the
    ' effect chosen in DragOver is passed on.
    DropSOSFunction(CType(e.Data.GetData(echFuncType), SOSFunction), e.AllowedEffect)
  End Sub

  Private Sub DropMultipleEchFuncs(e As DragEventArgs)
    ' The multi-function payload is a LinkedList of SOSFunction, dropped one function at a time in
    ' list order.
    Dim echFuncs As Common.Collections.LinkedList(Of SOSFunction) = CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of SOSFunction))), Common.Collections.LinkedList(Of SOSFunction))

    For Each func As SOSFunction In echFuncs
      DropSOSFunction(func, e.AllowedEffect)
    Next
  End Sub

  Private Sub gridFuncs_DragDrop(sender As Object, e As DragEventArgs) Handles gridFuncs.DragDrop

    Dim multiType As Type = GetType(Common.Collections.LinkedList(Of SOSFunction))
    Dim singType As Type = GetType(SOSFunction)

    ' The single-function format is tested first, so a data object carrying both formats drops
    ' only the single function.
    If e.Data.GetDataPresent(singType) Then
      DropSingleEchFunc(e)
    ElseIf e.Data.GetDataPresent(multiType) Then
      DropMultipleEchFuncs(e)
    End If

  End Sub

  Private Sub gridFuncs_DragOver(sender As Object, e As DragEventArgs) Handles gridFuncs.DragOver
    Dim multiType As Type = GetType(Common.Collections.LinkedList(Of SOSFunction))
    Dim singType As Type = GetType(SOSFunction)

    ' Copy is the only effect offered, matching the Copy effect that MouseDown passes to
    ' DoDragDrop.
    If e.Data.GetDataPresent(multiType) OrElse e.Data.GetDataPresent(singType) Then
      e.Effect = DragDropEffects.Copy
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  Private Sub gridFuncs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridFuncs.KeyDown
    'check to see if CTRL was pressed...
    If e.KeyCode = Keys.ControlKey Then
      'enter drag mode...
      EnterDragMode(gridFuncs)
    End If

    If e.KeyCode = Keys.Delete Then
      ' The count of selected rows becomes the total for both _opProg and the general progress
      ' bar; for example, three selected rows give a total of 3.
      Dim delCtr As Integer = SelectedRowCount(gridFuncs, True)
      _opProg.Reset(delCtr, 0)
      ResetGeneralProgressBar(delCtr, 0, 0, True, 0, "Deleting")
    End If
  End Sub

  Private Sub gridFuncs_KeyUp(sender As Object, e As KeyEventArgs) Handles gridFuncs.KeyUp
    'check to see if CTRL was released...
    If e.KeyCode = Keys.ControlKey Then
      'exit drag mode...
      ExitDragMode(gridFuncs)
    End If
  End Sub

  Private Sub gridFuncs_MouseDown(sender As Object, e As MouseEventArgs) Handles gridFuncs.MouseDown
    ' A mouse press starts a drag only while _inDragMode is set, carrying the selected bound
    ' SOSFunction rows as a Copy.
    If _inDragMode Then
      gridFuncs.DoDragDrop(GetSelectedBoundRowItems(Of SOSFunction)(gridFuncs, True), DragDropEffects.Copy)
    End If
  End Sub

#End Region

#Region " Creating Simple, Parallel, MofN from selected ... "

  Private Sub CreateSimpleFromSelected(sosFunc As SOSFunction, into As Common.Collections.IKeyedCollection(Of Guid, SimpleCutset))
  End Sub

  Private Sub btnCreateCurrSimpleFromSel_Click(sender As Object, e As EventArgs) Handles btnCreateCurrSimpleFromSel.Click, cmsItemCreateCurrSimpleFromSel.Click
  End Sub

  Private Sub btnCreatePotSimpleFromSel_Click(sender As Object, e As EventArgs) Handles btnCreatePotSimpleFromSel.Click, cmsItemCreatePotSimpleFromSel.Click
  End Sub

  ''' <summary>
  ''' Sub-echelon terms are added first, then model function terms. Each model term's TermCount is
  ''' set to the quantity of its model that mySOS owns; for example, owning 4 of a model gives that
  ''' term a count of 4. The same cutset passed in is returned.
  ''' </summary>
  Private Function LoadSelectedTerms(Of CutsetT As CompoundCutset)(into As CutsetT) As CutsetT

    Dim subEchRows As Common.Collections.IReadOnlyCollection(Of Row) = SelectedRows(gridSubEchFuncs, False)
    Dim modFuncRows As Common.Collections.IReadOnlyCollection(Of Row) = SelectedRows(gridModFuncs, False)

    For Each r As Row In subEchRows
      into.Terms.Add(GetSubechFunc(r.Index))
    Next

    For Each r As Row In modFuncRows
      Dim mf As ModelFunction = GetModFunc(r.Index)
      into.Terms.Add(mf)
      into.TermCount(mf) = mySOS.OwnedModelQuantity(mf.Model)
    Next

    Return into

  End Function

  Private Sub CreateParFromSelected(sosFunc As SOSFunction, into As Common.Collections.IKeyedCollection(Of Guid, ParallelCutset))
  End Sub

  Private Sub CreateMofNFromSelected(sosFunc As SOSFunction, into As Common.Collections.IKeyedCollection(Of Guid, MofNCutset))
  End Sub

#End Region

#Region " Add new SOS function processing... "

  Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
    'if key pressed is enter, attempt to add number...
    If e.KeyChar = ChrW(Keys.Enter) Then
      Dim canc As New CancelEventArgs

      txtNum2Add_Validating(sender, canc)
      If Not canc.Cancel Then
        btnAddNewSOSFunc_Click(sender, e)
      End If

      e.Handled = True
    ElseIf e.KeyChar = ChrW(Keys.Escape) Then
      ' Escape restores the text to the last accepted count.
      txtNum2Add.Text = _num2Add.ToString()
    End If
  End Sub

  Private Sub txtNum2Add_Validating(sender As Object, e As CancelEventArgs) Handles txtNum2Add.Validating
    Dim num2Add As Integer = 0
    ' TryParse leaves num2Add at 0 on failure, which is the value passed to the error display for
    ' unparsable text.
    Dim isParsed As Boolean = Integer.TryParse(txtNum2Add.Text, num2Add)

    ' Only whole numbers from 1 to 5000 inclusive pass; "0", "5001" and "abc" all cancel and leave
    ' _num2Add unchanged.
    e.Cancel = Not isParsed OrElse (num2Add < 1 OrElse num2Add > 5000)

    If Not e.Cancel Then
      _num2Add = num2Add
    Else
      DisplayAddCountFieldErrorReasons(num2Add, isParsed, 5000, Common.Application.GUI.frmBase.MMPropChangeCanceled)
    End If
  End Sub

#End Region

#Region " Cutset tab page manipulation... "

  Private Sub tpPotSimple_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotSimple.VisibleChanged
    ' VisibleChanged also fires when the tab hides, so only showing it swaps in a new manager for
    ' this grid. Sub-echelon checks, model function checks and cell styles are then refreshed in
    ' that order.
    If tpPotSimple.Visible Then
      _csModBehav = New SimpleCutsetManager(Me, gridPotSimpleTerms)
      _csModBehav.UpdateSubEchFuncChecks()
      _csModBehav.UpdateModFuncChecks()
      _csModBehav.UpdateModFuncCellStyles()
    End If
  End Sub

  Private Sub tpPotParallel_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotParallel.VisibleChanged
    If tpPotParallel.Visible Then
      ' Parallel and M-of-N tabs both use CompoundCutsetManager; only the two simple tabs use
      ' SimpleCutsetManager.
      _csModBehav = New CompoundCutsetManager(Me, gridPotParTerms)
      _csModBehav.UpdateSubEchFuncChecks()
      _csModBehav.UpdateModFuncChecks()
      _csModBehav.UpdateModFuncCellStyles()
    End If
  End Sub

  Private Sub tpPotMofN_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotMofN.VisibleChanged
    If tpPotMofN.Visible Then
      _csModBehav = New CompoundCutsetManager(Me, gridPotMofNTerms)
      _csModBehav.UpdateSubEchFuncChecks()
      _csModBehav.UpdateModFuncChecks()
      _csModBehav.UpdateModFuncCellStyles()
    End If
  End Sub

  Private Sub tpCurrSimple_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrSimple.VisibleChanged
    If tpCurrSimple.Visible Then
      _csModBehav = New SimpleCutsetManager(Me, gridCurrSimpleTerms)
      _csModBehav.UpdateSubEchFuncChecks()
      _csModBehav.UpdateModFuncChecks()
      _csModBehav.UpdateModFuncCellStyles()
    End If
  End Sub

  Private Sub tpCurrParallel_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrParallel.VisibleChanged
    If tpCurrParallel.Visible Then
      _csModBehav = New CompoundCutsetManager(Me, gridCurrParTerms)
      _csModBehav.UpdateSubEchFuncChecks()
      _csModBehav.UpdateModFuncChecks()
      _csModBehav.UpdateModFuncCellStyles()
    End If
  End Sub

  Private Sub tpCurrMofN_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrMofN.VisibleChanged
    If tpCurrMofN.Visible Then
      _csModBehav = New CompoundCutsetManager(Me, gridCurrMofNTerms)
      _csModBehav.UpdateSubEchFuncChecks()
      _csModBehav.UpdateModFuncChecks()
      _csModBehav.UpdateModFuncCellStyles()
    End If
  End Sub

#End Region

#Region " Tools menu events... "

  Private Sub cmsItemVisMOPEffects_Click(sender As Object, e As EventArgs) Handles cmsItemVisMOPEffects.Click
    Dim sel As SOSFunction = GetSelectedFunc()
  End Sub

#End Region

#Region " Context menu items... "

  Private Sub cmsItemDelFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelFuncs.Click, cmsItemDelFunc.Click
  End Sub

#End Region

  Private Sub cmsPotMofN_Opening(sender As Object, e As CancelEventArgs) Handles cmsPotMofN.Opening
    Dim selCtr As Integer = SelectedRowCount(gridPotMofNTerms, False)

    ' Delete and copy need at least one selected cutset, while copying the whole grid needs at
    ' least one non-fixed row.
    cmsItemDelPotMofN.Enabled = selCtr > 0
    cmsItemCopyPotMofN.Enabled = selCtr > 0

    cmsItemPotMofNCopyWithHead.Enabled = (gridPotMofNTerms.Rows.Count > gridPotMofNTerms.Rows.Fixed)
    cmsItemPotMofNCopyWithoutHead.Enabled = (gridPotMofNTerms.Rows.Count > gridPotMofNTerms.Rows.Fixed)

    'update "Delete Selected Cutset(s) (N)" context menu item text
    cmsItemDelPotMofN.Text = "Delete Cutset"
    ' The text is singular only for exactly one selection; 0 gives "Delete Cutsets (0)" and 3
    ' gives "Delete Cutsets (3)".
    If selCtr <> 1 Then
      cmsItemDelPotMofN.Text &= "s (" & selCtr & ")"
    End If

    'update "Copy Selected Cutset(s) (N)" context menu item text
    cmsItemCopyPotMofN.Text = "Copy Cutset"
    If selCtr <> 1 Then
      cmsItemCopyPotMofN.Text &= "s (" & selCtr & ")"
    End If

    ' Same rule as the create-from-selection buttons: a selected subordinate row in either grid
    ' plus a selected function.
    cmsItemCreatePotMofNFromSel.Enabled =
      (SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse SelectedRowCount(gridModFuncs, False) > 0) AndAlso
      GetSelectedFunc() IsNot Nothing

    Dim cs As MofNCutset = GetSelectedCutset(Of MofNCutset)(gridPotMofNTerms)
    With cmsItemPotMofNShowAllMsgs
      ' The selected cutset is tested again on each menu opening, and the item is enabled only if
      ' it has messages; the text reads Show All, the quoted string ID and Messages.
      .Enabled = cs IsNot Nothing AndAlso Not MySOSDataTester.Test(cs).IsEmpty
      .Text = "Show All"
      If cs IsNot Nothing Then
        .Text &= " """ & cs.StringID & """"
      End If
      .Text &= " Messages"
    End With

  End Sub

End Class
