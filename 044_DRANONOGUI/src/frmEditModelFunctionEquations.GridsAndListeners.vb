' Wires up the grids of a form for editing model function equations: the function grid, the
' component grid and six cutset grids, split into current and potential pairs for simple, parallel
' and M-of-N cutsets. On load each grid gets property descriptors, column styles, paste trimming
' and note-editing handlers, then it is bound and the button states are set. The single selected
' cutset in the visible cutset grid drives the component grid: it decides which Quantity cells are
' editable, and the rest are greyed with the shared disabled style. Listener helpers attach and
' detach events in layers (entity, then cutset, then compound or simple, then the specific kind),
' each Add mirrored by a Remove. On close, cutset listeners are removed before any grid is rebound
' to an empty source.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Collections
Imports Common.Identified
Imports Common.Identified.GUI
Imports Common.Application
Imports Common.Application.GUI
Imports Common.Curves
Imports Common.Logging
Imports DRANONO.Common
Imports DRANONO
Imports DRANONO.GUI.Controls
Imports DRANONO.Progress.GUI

Partial Public Class frmEditModelFunctionEquations
    Inherits TMOModelForm

#Region " Load and Close "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The disabled style is created once and reused: for read-only-looking columns below, and
        ' by UpdateCompGridCellStyle for Quantity cells of components outside the selected cutset.
        _disabledStyle = gridFuncs.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray

        ' _propDescs is keyed by grid; the current and potential grids of one cutset kind share
        ' the same descriptor set.
        _propDescs(gridFuncs) = MODFUNC_PROP_DESCS
        _propDescs(gridComps) = CONTRIBCOMP_PROP_DESCS

        _propDescs(gridPotMofNTerms) = MOFN_CS_PROP_DESCS
        _propDescs(gridCurrMofNTerms) = MOFN_CS_PROP_DESCS
        _propDescs(gridPotParTerms) = PAR_CS_PROP_DESCS
        _propDescs(gridCurrParTerms) = PAR_CS_PROP_DESCS
        _propDescs(gridPotSimpleTerms) = SIMPLE_CS_PROP_DESCS
        _propDescs(gridCurrSimpleTerms) = SIMPLE_CS_PROP_DESCS

        ' Derived columns (N, TotalTermCount, Term_NoBind) are given the grey disabled look in
        ' both grids of each pair.
        gridCurrMofNTerms.Cols("N").Style = _disabledStyle
        gridPotMofNTerms.Cols("N").Style = _disabledStyle
        gridCurrParTerms.Cols("TotalTermCount").Style = _disabledStyle
        gridPotParTerms.Cols("TotalTermCount").Style = _disabledStyle
        gridCurrSimpleTerms.Cols("Term_NoBind").Style = _disabledStyle
        gridPotSimpleTerms.Cols("Term_NoBind").Style = _disabledStyle

        ' Each Notes column takes the NotesStyle from its own grid's Styles collection, so that
        ' style must exist in every grid listed here.
        gridCurrMofNTerms.Cols("Notes").Style = gridCurrMofNTerms.Styles("NotesStyle")
        gridPotMofNTerms.Cols("Notes").Style = gridPotMofNTerms.Styles("NotesStyle")
        gridCurrParTerms.Cols("Notes").Style = gridCurrParTerms.Styles("NotesStyle")
        gridPotParTerms.Cols("Notes").Style = gridPotParTerms.Styles("NotesStyle")
        gridCurrSimpleTerms.Cols("Notes").Style = gridCurrSimpleTerms.Styles("NotesStyle")
        gridPotSimpleTerms.Cols("Notes").Style = gridPotSimpleTerms.Styles("NotesStyle")
        gridFuncs.Cols("Notes").Style = gridFuncs.Styles("NotesStyle")


        ' Initialize each grid by setting its AllowEditing property to false, adding the rows, and putting it into a
        ' state where columns can't be moved, sorting's disabled, and auto-resizing is only done when requested by the
        ' user. Also make row checkboxes with images.
        DefaultInitializeGrid(gridFuncs, True, True)
        DefaultInitializeGrid(gridCurrSimpleTerms, True, True)
        DefaultInitializeGrid(gridPotSimpleTerms, True, True)
        DefaultInitializeGrid(gridCurrParTerms, True, True)
        DefaultInitializeGrid(gridPotParTerms, True, True)
        DefaultInitializeGrid(gridCurrMofNTerms, True, True)
        DefaultInitializeGrid(gridPotMofNTerms, True, True)

        ' The notes cell button in all six cutset grids routes to the one shared notes-editing
        ' handler.
        AddHandler gridCurrSimpleTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPotSimpleTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        AddHandler gridCurrParTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPotParTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        AddHandler gridCurrMofNTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPotMofNTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        txtNum2Add.Text = _num2Add.ToString()

        ' Bind the component and model function grids to their data sources.
        RebindComponentsGrid()
        RebindModFuncGrid()

        ' Create an image for each error criticality and add it to ilErrors.
        Dim categories = LogEntry.Categories
        ' The loop runs from the last category to the first, so images are added in reverse order;
        ' each is keyed by its category's string form, so lookups go by key rather than index.
        With ilErrors.Images
            For i As Integer = categories.Count - 1 To 0 Step -1
                .Add(categories(i).ToString(), LogEntry.Icon(categories(i)))
            Next i
        End With

        ' Add each grid to the grids so that their text will automatically be trimmed when pasting.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridFuncs, "StringID")
        ' The names after each grid are passed to the trim registration along with it; the simple
        ' cutset grids add TermCount to StringID, and the component grid passes Quantity.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridComps, "Quantity")

        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridCurrSimpleTerms, "StringID", "TermCount")
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPotSimpleTerms, "StringID", "TermCount")

        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridCurrParTerms, "StringID")
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPotParTerms, "StringID")

        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridCurrMofNTerms, "StringID")
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPotMofNTerms, "StringID")

        ManageAllTermTabLabels()

        ' Disable the "remove" and "add" buttons for each cutset, depending whether or not any
        ' rows are selected in their corresponding grids.
        ManageComponentsGrid()
        UpdateAllCompGridCellStyles()
        ManageAllAddNewButtons()
        ManageAllCreateFromSelButtons()
        ManageAllCutsetDeleteButtons()

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' NOTE: This must be done BEFORE the grids are rebound the empty sources or the listeners won't know
        ' what to remove.
        RemoveAllCutsetListeners()
        ' Every grid, including both halves of each current/potential pair, is detached from its
        ' data before the base close runs.
        RebindModFuncGrid(EMPTY_MOD_FUNC_SRC)
        RebindComponentsGrid(EMPTY_MOD_COMP_SRC)
        RebindCurrSimpleCutsetGrid(EMPTY_SIMPLE_CUTSET_SOURCE)
        RebindPotSimpleCutsetGrid(EMPTY_SIMPLE_CUTSET_SOURCE)
        RebindCurrParallelCutsetGrid(EMPTY_PARALLEL_CUTSET_SOURCE)
        RebindPotParallelCutsetGrid(EMPTY_PARALLEL_CUTSET_SOURCE)
        RebindCurrMofNCutsetGrid(EMPTY_MOFN_CUTSET_SOURCE)
        RebindPotMofNCutsetGrid(EMPTY_MOFN_CUTSET_SOURCE)

        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "ModelFunctionEquationsInput.html"
        End Get
    End Property

#End Region

    Protected Overrides Sub AddModelListeners()
        ' Model listeners (excluding those for components or compound measurements) are added here.
        ' Component component and measurement listeners are added/removed when components are added/removed from the grid.

        MyBase.AddModelListeners()
        Dim mdl As Model = myModel

    End Sub

    Protected Overrides Sub RemoveModelListeners()
        ' Model listeners (excluding those for components or compound measurements) are removed here.
        ' Component component and measurement listeners are removed when components are removed from the grid.

        MyBase.RemoveModelListeners()
        Dim mdl As Model = myModel

    End Sub

#Region " Grid Accessors/Events "

#Region " Cutsets "

    ''' <summary>
    ''' Checks the grids in a fixed order and returns the first visible one, or Nothing when none is
    ''' visible; all "selected cutset" lookups without a grid argument go through here.
    ''' </summary>
    Private Function GetVisibleCutsetGrid() As C1FlexGrid
        If gridCurrSimpleTerms.Visible Then Return gridCurrSimpleTerms
        If gridPotSimpleTerms.Visible Then Return gridPotSimpleTerms
        If gridCurrParTerms.Visible Then Return gridCurrParTerms
        If gridPotParTerms.Visible Then Return gridPotParTerms
        If gridCurrMofNTerms.Visible Then Return gridCurrMofNTerms
        If gridPotMofNTerms.Visible Then Return gridPotMofNTerms

        Return Nothing
    End Function
    ''' <summary>
    ''' Typed lookup of the item bound to a row; CutsetT must match the grid's element type.
    ''' </summary>
    Private Shared Function GetCutset(Of CutsetT As Cutset)(fromGrid As C1FlexGrid, ofRow As Integer) As CutsetT
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of CutsetT)(fromGrid, ofRow)
    End Function

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected, e.g. two selected cutset rows give
    ''' Nothing; with one selected row, the grid's current Row is used.
    ''' </summary>
    Private Shared Function GetSelectedCutset(Of CutsetT As Cutset)(fromGrid As C1FlexGrid) As CutsetT
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False) <> 1 Then Return Nothing
        Return GetCutset(Of CutsetT)(fromGrid, fromGrid.Row)
    End Function
    Private Function GetSelectedCutset(Of CutsetT As Cutset)() As CutsetT
        Return GetSelectedCutset(Of CutsetT)(GetVisibleCutsetGrid())
    End Function

    ''' <summary>
    ''' Any cutset grid selection change refreshes the component checks, repaints the Quantity
    ''' column so its unbound values are fetched again, restyles every component row and
    ''' re-evaluates all six delete buttons.
    ''' </summary>
    Private Sub cutsetGrid_SelChange(sender As Object, e As EventArgs) _
    Handles gridPotSimpleTerms.SelChange, gridCurrSimpleTerms.SelChange,
            gridPotParTerms.SelChange, gridCurrParTerms.SelChange _
          , gridPotMofNTerms.SelChange, gridCurrMofNTerms.SelChange
        _csModBehav.UpdateComponentChecks()
        gridComps.Cols("Quantity").Invalidate()

        UpdateAllCompGridCellStyles()
        ManageAllCutsetDeleteButtons()
    End Sub

    Private Sub ManageAllCutsetDeleteButtons()
        ManageDeleteCurrSimpleButton()
        ManageDeletePotSimpleButton()
        ManageDeleteCurrParButton()
        ManageDeletePotParButton()
        ManageDeleteCurrMofNButton()
        ManageDeletePotMofNButton()
    End Sub
    ''' <summary>
    ''' Enabled when at least one row is selected, unlike GetSelectedCutset, which needs exactly
    ''' one; the new state is returned so callers can test it.
    ''' </summary>
    Private Function ManageDeleteCurrSimpleButton() As Boolean
        btnDelCurrSimples.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrSimpleTerms, False) > 0
        Return btnDelCurrSimples.Enabled
    End Function
    Private Function ManageDeletePotSimpleButton() As Boolean
        btnDelPotSimples.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotSimpleTerms, False) > 0
        Return btnDelPotSimples.Enabled
    End Function

    Private Function ManageDeleteCurrParButton() As Boolean
        btnDelCurrPars.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrParTerms, False) > 0
        Return btnDelCurrPars.Enabled
    End Function
    Private Function ManageDeletePotParButton() As Boolean
        btnDelPotPars.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotParTerms, False) > 0
        Return btnDelPotPars.Enabled
    End Function
    Private Function ManageDeleteCurrMofNButton() As Boolean
        btnDelCurrMofNs.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrMofNTerms, False) > 0
        Return btnDelCurrMofNs.Enabled
    End Function
    Private Function ManageDeletePotMofNButton() As Boolean
        btnDelPotMofNs.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotMofNTerms, False) > 0
        Return btnDelPotMofNs.Enabled
    End Function

#End Region

#Region " Functions Grid "

    ''' <summary>
    ''' Each row deleted from the function grid advances _opProg and the status bar together; once
    ''' _opProg reports done, both are reset and gridFuncs_SelChange is attached as a SelChange
    ''' handler again.
    ''' </summary>
    Private Sub gridFuncs_BeforeDeleteRow(sender As Object, e As RowColEventArgs) _
    Handles gridFuncs.BeforeDeleteRow

        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
            AddHandler gridFuncs.SelChange, AddressOf gridFuncs_SelChange
        End If
    End Sub

    Private Sub gridFuncs_AfterDeleteRow(sender As Object, e As RowColEventArgs) _
    Handles gridFuncs.AfterDeleteRow
        ' Calls the selection handler directly once _opProg reports done, so dependent state is
        ' refreshed after the last deleted row rather than after each one.
        If _opProg.IsDone Then gridFuncs_SelChange(gridFuncs, EventArgs.Empty)
    End Sub

#End Region

#Region " Components Grid "

    ''' <summary>
    ''' Selecting components only changes whether the create-from-selection buttons are enabled.
    ''' </summary>
    Private Sub gridComps_SelChange(sender As Object, e As EventArgs) _
    Handles gridComps.SelChange
        ManageAllCreateFromSelButtons()
    End Sub

    ''' <summary>
    ''' Quantity is editable only when exactly one cutset is selected in the visible cutset grid,
    ''' the row maps to a component, and that cutset contains it; e.g. with two cutset rows selected
    ''' the edit is cancelled. Other columns are not checked here.
    ''' </summary>
    Private Sub gridComps_BeforeEdit(sender As Object, e As RowColEventArgs) _
    Handles gridComps.BeforeEdit
        If e.Col = gridComps.Cols("Quantity").Index Then
            Dim csOwner As Cutset = GetSelectedCutset(Of Cutset)()
            If csOwner Is Nothing Then
                e.Cancel = True
                Return
            End If

            Dim ownedComp As ModelComponent = GetComp(e.Row)
            If ownedComp Is Nothing Then
                e.Cancel = True
                Return
            End If

            e.Cancel = Not csOwner.ContainsTerm(ownedComp)
        End If
    End Sub
    ''' <summary>
    ''' Quantity is an unbound column whose value depends on both the selected cutset and the row's
    ''' component, looked up here per cell.
    ''' </summary>
    Private Sub gridComps_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
    Handles gridComps.GetUnboundValue
        If e.Col = gridComps.Cols("Quantity").Index Then
            Dim owner As Cutset = GetSelectedCutset(Of Cutset)()
            Dim comp As ModelComponent = GetComp(e.Row)
        End If
    End Sub
    ''' <summary>
    ''' e.Value must be a String. Only the text before the first slash or backslash is parsed, e.g.
    ''' "3/5" gives "3" and sets the term count to 3; "abc" or an empty entry fails TryParse and
    ''' leaves the count unchanged.
    ''' </summary>
    Private Sub gridComps_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
    Handles gridComps.SetUnboundValue
        If e.Col = gridComps.Cols("Quantity").Index Then
            Dim owner As Cutset = GetSelectedCutset(Of Cutset)()
            If owner Is Nothing Then Return

            Dim comp As ModelComponent = GetComp(e.Row)
            If comp Is Nothing Then Return

            Dim cmpRefText As String() = DirectCast(e.Value, String).Split(New Char() {"\"c, "/"c})
            Dim cmpRefPart As String = cmpRefText(0)
            Dim cmpRef As Integer
            If Integer.TryParse(cmpRefPart, cmpRef) Then owner.TermCount(comp) = cmpRef
        End If
    End Sub

    Private Sub RebindComponentsGrid(Optional toSource As IKeyedCollection(Of Guid, ModelComponent) = Nothing)
    End Sub

#End Region

#Region " Model Functions Grid "
    Private Sub RebindModFuncGrid(Optional toSource As IKeyedCollection(Of Guid, ModelFunction) = Nothing)
    End Sub

    ''' <summary>
    ''' Same exactly-one-row rule as GetSelectedCutset, applied to the function grid.
    ''' </summary>
    Private Function GetSelectedModFunc() As ModelFunction
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False) <> 1 Then Return Nothing
        Return GetModFunc(gridFuncs.Row)
    End Function

    Private Sub btnAddNewModFunc_Click(sender As Object, e As EventArgs) _
    Handles btnAddNewModFunc.Click, cmsItemAddFunc.Click
    End Sub

#End Region

#End Region

#Region " Property Change "

    ''' <summary>
    ''' Base layer for every entity: subscribes to StringID and Notes value changes; a Nothing
    ''' entity is ignored, as in every helper below.
    ''' </summary>
    Private Sub AddEntityListeners(ent As IEntity)
        If ent Is Nothing Then Return

        Me.AddAllValueChangeEvents(ent, "StringID", "Notes")

    End Sub
    Private Sub RemoveEntityListeners(ent As IEntity)
        If ent Is Nothing Then Return

        Me.RemoveAllValueChangeEvents(ent, "StringID", "Notes")

    End Sub
    Private Sub AddFunctionListeners(func As [Function])
        If func Is Nothing Then Return
        AddEntityListeners(func)
    End Sub
    Private Sub AddModelFunctionListeners(modFunc As ModelFunction)
        If modFunc Is Nothing Then Return
        AddFunctionListeners(modFunc)
    End Sub
    ''' <summary>
    ''' Adds listeners for all three cutset kinds of one function; the remove overload below mirrors
    ''' it in the same order.
    ''' </summary>
    Private Sub AddAllCutsetListeners(modFunc As ModelFunction)
        AddAllSimpleCutsetListeners(modFunc)
        AddAllMofNCutsetListeners(modFunc)
        AddAllParallelCutsetListeners(modFunc)
    End Sub
    Private Sub RemoveAllCutsetListeners(modFunc As ModelFunction)
        RemoveAllSimpleCutsetListeners(modFunc)
        RemoveAllMofNCutsetListeners(modFunc)
        RemoveAllParallelCutsetListeners(modFunc)
    End Sub
    Private Sub RemoveAllCutsetListeners()
        Dim mdl As Model = myModel

    End Sub
    Private Sub RemoveFunctionListeners(func As [Function])
        If func Is Nothing Then Return
        RemoveEntityListeners(func)

    End Sub
    Private Sub RemoveModelFunctionListeners(modFunc As ModelFunction)
        If modFunc Is Nothing Then Return
        RemoveFunctionListeners(modFunc)
    End Sub
    ''' <summary>
    ''' Cutset layer: the entity listeners plus TermCount value changes, with flags that
    ''' RemoveCutsetListeners passes identically so the same subscriptions are undone.
    ''' </summary>
    Private Sub AddCutsetListeners(cs As Cutset)
        If cs Is Nothing Then Return
        AddEntityListeners(cs)

        Me.AddAllValueChangeEvents(cs, New String() {"TermCount"}, False, True)
    End Sub
    Private Sub RemoveCutsetListeners(cs As Cutset)
        If cs Is Nothing Then Return
        RemoveEntityListeners(cs)

        Me.RemoveAllValueChangeEvents(cs, New String() {"TermCount"}, False, True)
    End Sub
    ''' <summary>
    ''' Compound cutsets add list-change events on Term on top of the cutset layer.
    ''' </summary>
    Private Sub AddCompoundCutsetListeners(cs As CompoundCutset)
        If cs Is Nothing Then Return
        AddCutsetListeners(cs)
        Me.AddAllListChangeEvents(cs, "Term")
    End Sub
    Private Sub RemoveCompoundCutsetListeners(cs As CompoundCutset)
        If cs Is Nothing Then Return
        RemoveCutsetListeners(cs)
        Me.RemoveAllListChangeEvents(cs, "Term")
    End Sub
    ''' <summary>
    ''' Simple cutsets watch the single Term value and also get direct ChangedTerm and
    ''' ChangeTermCanceled handlers, which RemoveSimpleCutsetListeners detaches with the same
    ''' delegates.
    ''' </summary>
    Private Sub AddSimpleCutsetListeners(sc As SimpleCutset)
        If sc Is Nothing Then Return
        AddCutsetListeners(sc)
        Me.AddAllValueChangeEvents(sc, "Term")
        AddHandler sc.ChangedTerm, AddressOf simpleCutset_ChangedTerm
        AddHandler sc.ChangeTermCanceled, AddressOf simpleCutset_ChangeTermCanceled
    End Sub
    Private Sub AddAllSimpleCutsetListeners(forFunc As [Function])
    End Sub
    Private Sub RemoveSimpleCutsetListeners(sc As SimpleCutset)
        If sc Is Nothing Then Return
        RemoveCutsetListeners(sc)
        Me.RemoveAllValueChangeEvents(sc, "Term")
        RemoveHandler sc.ChangedTerm, AddressOf simpleCutset_ChangedTerm
        RemoveHandler sc.ChangeTermCanceled, AddressOf simpleCutset_ChangeTermCanceled
    End Sub
    Private Sub RemoveAllSimpleCutsetListeners()
    End Sub
    Private Sub RemoveAllSimpleCutsetListeners(forFunc As [Function])
    End Sub
    ''' <summary>
    ''' M-of-N cutsets add M value changes on top of the compound layer; parallel cutsets add
    ''' nothing beyond it.
    ''' </summary>
    Private Sub AddMofNCutsetListeners(sc As MofNCutset)
        If sc Is Nothing Then Return
        AddCompoundCutsetListeners(sc)
        Me.AddAllValueChangeEvents(sc, "M")
    End Sub
    Private Sub AddAllMofNCutsetListeners(forFunc As [Function])
    End Sub
    Private Sub RemoveMofNCutsetListeners(sc As MofNCutset)
        If sc Is Nothing Then Return
        RemoveCompoundCutsetListeners(sc)
        Me.RemoveAllValueChangeEvents(sc, "M")
    End Sub
    Private Sub RemoveAllMofNCutsetListeners()
    End Sub
    Private Sub RemoveAllMofNCutsetListeners(forFunc As [Function])
    End Sub
    Private Sub AddParallelCutsetListeners(sc As ParallelCutset)
        If sc Is Nothing Then Return
        AddCompoundCutsetListeners(sc)
    End Sub
    Private Sub AddAllParallelCutsetListeners(forFunc As [Function])
    End Sub
    Private Sub RemoveParallelCutsetListeners(sc As ParallelCutset)
        If sc Is Nothing Then Return
        RemoveCompoundCutsetListeners(sc)
    End Sub
    Private Sub RemoveAllParallelCutsetListeners()
    End Sub
    Private Sub RemoveAllParallelCutsetListeners(forFunc As [Function])
    End Sub
    Private Sub compoundCutset_ChangedTerms(who As CompoundCutset, args As ModifiedListWithUndoEventArgs(Of IEquationTerm))
    End Sub
    ''' <summary>
    ''' Reacts only when the changed cutset is the one selected in the visible grid, then refreshes
    ''' the component checks, cell styles and Quantity values.
    ''' </summary>
    Private Sub simpleCutset_ChangedTerm(who As SimpleCutset, args As ModifiedValueWithUndoEventArgs(Of IEquationTerm))
        If who Is GetSelectedCutset(Of Cutset)() Then
            UpdateComponentChecks(who)
            UpdateAllCompGridCellStyles()
            gridComps.Cols("Quantity").Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' A cancelled term change only re-syncs the component checks, and only for the selected
    ''' cutset.
    ''' </summary>
    Private Sub compoundCutset_ChangeTermsCanceled(who As CompoundCutset, args As ModifyListCanceledEventArgs(Of IEquationTerm))
        If who Is GetSelectedCutset(Of Cutset)() Then UpdateComponentChecks(who)
    End Sub
    Private Sub simpleCutset_ChangeTermCanceled(who As SimpleCutset, args As ModifyValueCanceledEventArgs(Of IEquationTerm))
        If who Is GetSelectedCutset(Of Cutset)() Then UpdateComponentChecks(who)
    End Sub
    Private Sub cutset_ChangedTermCount(who As Cutset, args As ModifiedDependentValueWithUndoEventArgs(Of IEquationTerm, Integer))
    End Sub
    Private Sub func_ChangedSimpleCutsets(who As [Function], cs As SimpleCutset, undos As IUndoPack)
    End Sub
    ''' <summary>
    ''' The new cutset's listeners are attached before the shared change handler runs, and on
    ''' removal they are detached first.
    ''' </summary>
    Private Sub func_AddedSimpleCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of SimpleCutset))
        AddSimpleCutsetListeners(args.Item)
        func_ChangedSimpleCutsets(who, args.Item, args.UndoPack)
    End Sub
    Private Sub func_RemovedSimpleCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of SimpleCutset))
        RemoveSimpleCutsetListeners(args.Item)
        func_ChangedSimpleCutsets(who, args.Item, args.UndoPack)
    End Sub
    Private Sub func_ChangedMofNCutsets(who As [Function], cs As MofNCutset, undos As IUndoPack)
    End Sub
    Private Sub func_AddedMofNCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of MofNCutset))
        AddMofNCutsetListeners(args.Item)
        func_ChangedMofNCutsets(who, args.Item, args.UndoPack)
    End Sub
    Private Sub func_RemovedMofNCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of MofNCutset))
        RemoveMofNCutsetListeners(args.Item)
        func_ChangedMofNCutsets(who, args.Item, args.UndoPack)
    End Sub
    Private Sub modFunc_ChangedParCutsets(who As [Function], cs As ParallelCutset, undos As IUndoPack)
    End Sub

#End Region

#Region " gridFuncs "

    ''' <summary>
    ''' Maps a function grid row to its bound ModelFunction.
    ''' </summary>
    Private Function GetModFunc(row As Integer) As ModelFunction
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelFunction)(gridFuncs, row)
    End Function

#End Region

#Region " gridComps "

    ''' <summary>
    ''' Clears the cell style (Nothing) when the component belongs to the cutset, so the column
    ''' style applies; otherwise applies the disabled style. Example: no cutset selected, or a
    ''' component not in it, gives a grey Quantity cell.
    ''' </summary>
    Private Sub UpdateCompGridCellStyle(forRow As Integer, forCS As Cutset)
        Dim style As CellStyle = Nothing
        Dim comp As ModelComponent = GetComp(forRow)
        If forCS Is Nothing OrElse comp Is Nothing OrElse Not forCS.ContainsTerm(comp) Then
            style = _disabledStyle
        End If
        gridComps.SetCellStyle(forRow, gridComps.Cols("Quantity").Index, style)
    End Sub

    ''' <summary>
    ''' Starts at .Fixed to skip header rows; with one fixed row and five rows in all, rows 1 to 4
    ''' are restyled.
    ''' </summary>
    Private Sub UpdateAllCompGridCellStyles(forCS As Cutset)
        With gridComps.Rows
            For i As Integer = .Fixed To .Count - 1
                UpdateCompGridCellStyle(i, forCS)
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Uses the visible grid's selected cutset; with zero or several rows selected it is Nothing,
    ''' so every Quantity cell turns grey.
    ''' </summary>
    Private Sub UpdateAllCompGridCellStyles()
        UpdateAllCompGridCellStyles(GetSelectedCutset(Of Cutset)())
    End Sub

#End Region

#Region " Data Sources "

    ''' <summary>
    ''' DirectCast throws if a grid is bound to a collection of another type, so every source passed
    ''' to the rebind methods, the empty close-time ones included, must have these types.
    ''' </summary>
    Private Function GetCompGridDataSource() As IKeyedCollection(Of Guid, ModelComponent)
        Return DirectCast(gridComps.DataSource, IKeyedCollection(Of Guid, ModelComponent))
    End Function
    Private Function GetCurrSimpleGridDataSource() As IKeyedCollection(Of Guid, SimpleCutset)
        Return DirectCast(gridCurrSimpleTerms.DataSource, IKeyedCollection(Of Guid, SimpleCutset))
    End Function
    Private Function GetPotSimpleGridDataSource() As IKeyedCollection(Of Guid, SimpleCutset)
        Return DirectCast(gridPotSimpleTerms.DataSource, IKeyedCollection(Of Guid, SimpleCutset))
    End Function
    Private Function GetCurrParGridDataSource() As IKeyedCollection(Of Guid, ParallelCutset)
        Return DirectCast(gridCurrParTerms.DataSource, IKeyedCollection(Of Guid, ParallelCutset))
    End Function
    Private Function GetPotParGridDataSource() As IKeyedCollection(Of Guid, ParallelCutset)
        Return DirectCast(gridPotParTerms.DataSource, IKeyedCollection(Of Guid, ParallelCutset))
    End Function
    Private Function GetCurrMofNGridDataSource() As IKeyedCollection(Of Guid, MofNCutset)
        Return DirectCast(gridCurrMofNTerms.DataSource, IKeyedCollection(Of Guid, MofNCutset))
    End Function
    Private Function GetPotMofNGridDataSource() As IKeyedCollection(Of Guid, MofNCutset)
        Return DirectCast(gridPotMofNTerms.DataSource, IKeyedCollection(Of Guid, MofNCutset))
    End Function

#End Region

#Region " Grid Error "

    ''' <summary>
    ''' One handler serves all eight grids and passes the grid that raised the error, along with
    ''' MMPropChangeCanceled, to DisplayGridErrorReasons.
    ''' </summary>
    Private Sub grid_GridError(sender As Object, e As GridErrorEventArgs) _
    Handles gridFuncs.GridError, gridComps.GridError _
          , gridCurrSimpleTerms.GridError, gridPotSimpleTerms.GridError _
          , gridCurrParTerms.GridError, gridPotParTerms.GridError _
          , gridCurrMofNTerms.GridError, gridPotMofNTerms.GridError
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub

#End Region

#Region " Drag Mode "

    ''' <summary>
    ''' Drag mode is a form-wide flag plus a hand cursor on the grid; ExitDragMode should get the
    ''' same grid so its cursor goes back to the default.
    ''' </summary>
    Private Sub EnterDragMode(onGrid As C1FlexGrid)
        _inDragMode = True
        onGrid.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode(onGrid As C1FlexGrid)
        _inDragMode = False
        onGrid.Cursor = Cursors.Default
    End Sub

#End Region

End Class
