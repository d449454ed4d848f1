' Keeps the grids of the echelon function equation editor in step with the domain objects: the
' model-function, subechelon-function and echelon-function grids, plus six cutset grids (current
' and potential, each simple, parallel or M-of-N). The cutset grid that is visible and has exactly
' one selected row drives the Quantity column of the model-function grid. That column shows the
' cutset's term count against the echelon's owned model quantity, accepts edits that are written
' back into the cutset, and is greyed where the function is not a term. Cutset, model and
' subechelon events either flag NeedsChecks or repaint cells, mostly only when they concern the
' selected cutset. Each Add...Listeners method has a Remove counterpart with the same
' subscriptions, and closing the form detaches listeners before rebinding every grid to an empty
' source.
Imports DRANONO
Imports Common.UI.DataControl
Imports DRANONO.UI.Windows.Forms
Imports DRANONO.UI.Windows.Forms.EquationControl.Common

Partial Public Class frmEditEchelonFunctionEquations
    Inherits TMOEchelonForm

#Region "ECHELON FORM METHODS"

    ''' <summary>
    ''' Runs in a fixed order: detach listeners, rebind every grid to a shared empty source so no
    ''' grid keeps its domain rows bound, then let the base class finish closing.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        'Clean up the form when closing it so minimal memory is used by the form
        RemoveAllCutsetListeners()
        RemoveAllModelListeners()
        RemoveAllSubEchListeners()
        RemoveAllEchelonFunctionListeners()

        'Empty the function grids (reducing the memory when the form closes)
        RebindEchFuncGrid(EMPTY_ECH_FUNC_SRC)
        ' The model-function and subechelon-function grids are rebound through the shared helper,
        ' with the same empty source passed for both collection arguments.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of ModelFunction)(gridModFuncs, EMPTY_MOD_FUNC_SRC, EMPTY_MOD_FUNC_SRC, Nothing)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of EchelonFunction)(gridSubEchFuncs, EMPTY_ECH_FUNC_SRC, EMPTY_ECH_FUNC_SRC, Nothing)

        ' Each cutset grid gets an empty source of its own cutset kind, so the bound item type of
        ' the grid stays the same.
        RebindCurrSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
        RebindPotSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
        RebindCurrParallelCutsetGrid(EMPTY_PARALLEL_SRC)
        RebindPotParallelCutsetGrid(EMPTY_PARALLEL_SRC)
        RebindCurrMofNCutsetGrid(EMPTY_MOFN_SRC)
        RebindPotMofNCutsetGrid(EMPTY_MOFN_SRC)


        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' The base call runs first and its returned log, which may differ from the Nothing passed in,
    ''' is the one handed to UpdateRowErrorIndicators and returned. Only the echelon-function grid
    ''' and the six cutset grids have their fixed columns resized here.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        'Horizontal size and fit all tabbed grids.
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridEchFuncs)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCurrSimpleTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCurrParTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCurrMofNTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPotSimpleTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPotParTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPotMofNTerms)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears row errors on the echelon-function grid and the six cutset grids only, then removes
    ''' every error image from the cutset tabs.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridEchFuncs, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCurrSimpleTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPotSimpleTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCurrParTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPotParTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCurrMofNTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPotMofNTerms, True, False)


        ' An ImageIndex of -1 makes a WinForms tab page show no image, covering the six inner
        ' cutset tabs here and the three term-kind tabs below.
        tpCurrSimple.ImageIndex = -1
        tpPotSimple.ImageIndex = -1
        tpCurrParallel.ImageIndex = -1
        tpPotParallel.ImageIndex = -1
        tpCurrMofN.ImageIndex = -1
        tpPotMofN.ImageIndex = -1

        tpSimpleTerms.ImageIndex = -1
        tpParallelTerms.ImageIndex = -1
        tpMofNTerms.ImageIndex = -1
    End Sub
#End Region

#Region "MODEL FUNCTION METHODS"


    ''' <summary>
    ''' Clears the bound model-function list inside BeginUpdate/EndUpdate so the grid repaints once,
    ''' and the Finally block ends the update even if Clear throws. The sort undoer is disabled and
    ''' dropped because its saved order refers to rows that are gone.
    ''' </summary>
    Private Sub ReloadSubModFuncGrid()
        gridModFuncs.BeginUpdate()
        Try
            'clear the mods sub-mod grid
            GetModFuncGridDataSource.Clear()

            'invalidate select module mod funcs sort undoer (because the data has semantically changed)
            If _mfSortUndo IsNot Nothing Then
                _mfSortUndo.Disabled = True
                _mfSortUndo = Nothing
            End If
        Finally
            gridModFuncs.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Clears the list bound to the subechelon-function grid and drops its sort undoer, while
    ''' painting of gridEchFuncs is suspended by the update block.
    ''' </summary>
    Private Sub ReloadSubechFuncGrid()
        gridEchFuncs.BeginUpdate()
        Try
            'table in subechelon funcs tab.
            GetSubechFuncGridDataSource.Clear()

            'invalidate sub-ech equation sort undoer (b/c already we know that data has semantically changed)
            If _seSortUndo IsNot Nothing Then
                _seSortUndo.Disabled = True
                _seSortUndo = Nothing
            End If
        Finally
            gridEchFuncs.EndUpdate()
        End Try
    End Sub

    'shows the property description tooltip for the grid under the mouse
    Private Sub grid_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridModFuncs.MouseMove, gridCurrMofNTerms.MouseMove, gridCurrSimpleTerms.MouseMove, gridPotMofNTerms.MouseMove, gridPotParTerms.MouseMove, gridPotSimpleTerms.MouseMove, gridCurrParTerms.MouseMove, gridSubEchFuncs.MouseMove, gridEchFuncs.MouseMove
        ' One handler serves all nine grids; the sender is cast back to its grid so the matching
        ' entry of _propDescs supplies the tooltip text.
        Dim fromGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(fromGrid, _propDescs(fromGrid), toolTip, 13, e, True, False, True, 8, True)
    End Sub


    ''' <summary>
    ''' Checks the grids in a fixed order and returns the first visible one, so if several were
    ''' visible the earlier one in this order wins. Returns Nothing when none is visible, which
    ''' every caller of the parameterless GetSelectedCutset depends on.
    ''' </summary>
    Private Function GetVisibleCutsetGrid() As C1.Win.C1FlexGrid.C1FlexGrid
        If gridCurrSimpleTerms.Visible Then
            Return gridCurrSimpleTerms
        ElseIf gridPotSimpleTerms.Visible Then
            Return gridPotSimpleTerms
        ElseIf gridCurrParTerms.Visible Then
            Return gridCurrParTerms
        ElseIf gridPotParTerms.Visible Then
            Return gridPotParTerms
        ElseIf gridCurrMofNTerms.Visible Then
            Return gridCurrMofNTerms
        ElseIf gridPotMofNTerms.Visible Then
            Return gridPotMofNTerms
        Else
            Return Nothing
        End If
    End Function

    Private Shared Function GetCutset(Of CutsetT As Cutset)(fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, ofRow As Integer) As CutsetT
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of CutsetT)(fromGrid, ofRow)
    End Function

    ''' <summary>
    ''' Zero selected rows and a multi-row selection both give Nothing; only a single selection
    ''' returns the item bound to the grid's current row.
    ''' </summary>
    Private Shared Function GetSelectedCutset(Of CutsetT As Cutset)(fromGrid As C1.Win.C1FlexGrid.C1FlexGrid) As CutsetT
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False) <> 1 Then
            Return Nothing
        Else
            Return GetCutset(Of CutsetT)(fromGrid, fromGrid.Row)
        End If
    End Function

    ''' <summary>
    ''' Every "selected cutset" test on this form goes through here: the single selected row of
    ''' whichever cutset grid GetVisibleCutsetGrid picks.
    ''' </summary>
    Private Function GetSelectedCutset(Of CutsetT As Cutset)() As CutsetT
        Return GetSelectedCutset(Of CutsetT)(GetVisibleCutsetGrid())
    End Function

    ''' <summary>
    ''' The check marks are recomputed first, then the Quantity column is invalidated so
    ''' GetUnboundValue runs again for the new cutset, then cell styles and grid states are
    ''' refreshed to match.
    ''' </summary>
    Private Sub cutsetGrid_SelChange(sender As Object, e As System.EventArgs) Handles gridCurrMofNTerms.SelChange, gridCurrSimpleTerms.SelChange, gridPotMofNTerms.SelChange, gridPotParTerms.SelChange, gridPotSimpleTerms.SelChange, gridCurrParTerms.SelChange
        _csModBehav.UpdateSubEchFuncChecks()
        _csModBehav.UpdateModFuncChecks()

        'will update all the quantity cell styles
        gridModFuncs.Cols("Quantity").Invalidate()
        UpdateAllModFuncGridCellStyles()
        ManageSubEchFuncGrid()
        ManageModFuncGrid()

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
    ''' Each delete button is enabled when one or more rows are selected in its grid, a looser rule
    ''' than the single-row rule used for the selected cutset; the new state is also returned.
    ''' </summary>
    Private Function ManageDeleteCurrSimpleButton() As Boolean
        btnDelCurrSimples.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrSimpleTerms, False) > 0)
        Return btnDelCurrSimples.Enabled
    End Function

    Private Function ManageDeletePotSimpleButton() As Boolean
        btnDelPotSimples.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotSimpleTerms, False) > 0)
        Return btnDelPotSimples.Enabled
    End Function

    Private Function ManageDeleteCurrParButton() As Boolean
        btnDelCurrPars.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrParTerms, False) > 0)
        Return btnDelCurrPars.Enabled
    End Function

    Private Function ManageDeletePotParButton() As Boolean
        btnDelPotPars.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotParTerms, False) > 0)
        Return btnDelPotPars.Enabled
    End Function

    Private Function ManageDeleteCurrMofNButton() As Boolean
        btnDelCurrMofNs.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrMofNTerms, False) > 0)
        Return btnDelCurrMofNs.Enabled
    End Function

    Private Function ManageDeletePotMofNButton() As Boolean
        btnDelPotMofNs.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotMofNTerms, False) > 0)
        Return btnDelPotMofNs.Enabled
    End Function

    ''' <summary>
    ''' Each deleted row moves both the progress counter and the status bar on by one. When _opProg
    ''' reports done, both are reset to 0/0; for a three-row delete sized as 0 of 3, the third row
    ''' triggers the reset.
    ''' </summary>
    Private Sub gridEchFuncs_BeforeDeleteRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridEchFuncs.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            'reset progress bars back to 0/0
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' A selection change in either subordinate-function grid refreshes the create-from-selection
    ''' buttons.
    ''' </summary>
    Private Sub gridSubordFuncs_SelChange(sender As Object, e As System.EventArgs) Handles gridModFuncs.SelChange, gridSubEchFuncs.SelChange
        ManageAllCreateFromSelButtons()
    End Sub

    ''' <summary>
    ''' A Quantity cell is editable only when one cutset is selected, the row is bound to a model
    ''' function, and that function is already a term of the cutset. This is the same condition
    ''' UpdateModFuncGridCellStyle uses to grey cells. Other columns are left to the grid's
    ''' defaults.
    ''' </summary>
    Private Sub gridModFuncs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridModFuncs.BeforeEdit
        If e.Col = gridModFuncs.Cols("Quantity").Index Then
            Dim currCutset = GetSelectedCutset(Of Cutset)()
            If currCutset Is Nothing Then
                e.Cancel = True
            Else
                Dim modFunc = GetModFunc(e.Row)
                If modFunc Is Nothing Then
                    e.Cancel = True
                Else
                    e.Cancel = Not currCutset.ContainsTerm(modFunc)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the Quantity text as "term count / owned quantity". For example, a function used
    ''' twice in the selected cutset, whose model the echelon owns 5 of, shows "2 / 5". With no
    ''' selected cutset the count stays 0, giving "0 / 5", and a row without a model function shows
    ''' "0 / ??".
    ''' </summary>
    Private Sub gridModFuncs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridModFuncs.GetUnboundValue
        If e.Col = gridModFuncs.Cols("Quantity").Index Then
            Dim termCount = 0
            Dim modFuncOwnerQty = -1
            Dim currCutset = GetSelectedCutset(Of Cutset)()
            Dim modFunc = GetModFunc(e.Row)
            If modFunc IsNot Nothing Then
                ' The owned quantity is taken from the echelon for the function's model, so rows
                ' whose functions share a model share this number.
                modFuncOwnerQty = myEchelon.OwnedModelQuantity(modFunc.Model)
            End If
            If currCutset IsNot Nothing AndAlso modFunc IsNot Nothing Then
                termCount = currCutset.TermCount(modFunc)
            End If
            Dim strModFuncOwnerQty = If(modFuncOwnerQty = -1, "??", modFuncOwnerQty.ToString())
            ' A term count of -1 from the cutset is shown as "??", as the owned quantity is.
            Dim strTermCount = If(termCount = -1, "??", termCount.ToString())
            e.Value = strTermCount & " / " & strModFuncOwnerQty
        End If
    End Sub

    ''' <summary>
    ''' Writes an edited Quantity back to the cutset, using only the text before the first "/",
    ''' trimmed and converted with CInt; "3 / 5" sets the term count to 3. The owned part is
    ''' ignored, and text that CInt cannot convert raises an exception. Setting TermCount fires
    ''' ChangedTermCount, which repaints the column.
    ''' </summary>
    Private Sub gridModFuncs_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridModFuncs.SetUnboundValue
        If e.Col = gridModFuncs.Cols("Quantity").Index Then
            Dim cs = GetSelectedCutset(Of Cutset)()
            If cs IsNot Nothing Then
                Dim modFunc = GetModFunc(e.Row)
                If modFunc IsNot Nothing Then
                    Dim pattern = "/"c
                    Dim selectedText = e.Value.ToString.Split(pattern)
                    Dim validatedTermCount = CInt(selectedText(0).Trim())
                    cs.TermCount(modFunc) = validatedTermCount
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For the TermOwner column, shows the owner of the simple cutset's single term: the model of a
    ''' ModelFunction, otherwise the echelon of the term cast as an EchelonFunction. A term of
    ''' Nothing leaves the cell value unset.
    ''' </summary>
    Private Sub gridSimpleTerms_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridCurrSimpleTerms.GetUnboundValue, gridPotSimpleTerms.GetUnboundValue
        Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        If e.Col = grid.Cols("TermOwner").Index Then
            Dim simpleCutset = GetCutset(Of SimpleCutset)(grid, e.Row)
            Dim equationTerm = simpleCutset.Term
            If equationTerm IsNot Nothing Then
                If TypeOf equationTerm Is ModelFunction Then
                    e.Value = DirectCast(equationTerm, ModelFunction).Model
                Else
                    e.Value = DirectCast(equationTerm, EchelonFunction).Echelon
                End If
            End If
        End If
    End Sub

    Private Sub RebindEchFuncGrid(Optional ByVal toSource As Common.Collections.IKeyedCollection(Of Guid, EchelonFunction) = Nothing)
    End Sub

    'gets the currently selected equation in the echelon functions grid.
    Private Function GetSelectedEchFunc() As EchelonFunction
        ' Uses the same exactly-one-selected-row rule as GetSelectedCutset, so a multi-row
        ' selection returns Nothing.
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridEchFuncs, False) <> 1 Then
            Return Nothing
        Else
            Return GetEchFunc(gridEchFuncs.Row)
        End If
    End Function

    Private Sub btnAddNewEchFunc_Click(sender As Object, e As System.EventArgs) Handles btnAddNewEchFunc.Click
    End Sub
#End Region

#Region "EVENT LISTENER METHODS"

    ''' <summary>
    ''' Subscribes to value changes of the StringID and Notes properties; RemoveEntityListeners must
    ''' name the same properties to undo it. Nothing is ignored.
    ''' </summary>
    Private Sub AddEntityListeners(ent As Common.Entities.IEntity)
        If ent IsNot Nothing Then
            'add value change properties for entity
            Me.AddAllValueChangeEvents(ent, "StringID", "Notes")
        End If
    End Sub

    Private Sub RemoveEntityListeners(ent As Common.Entities.IEntity)
        If ent IsNot Nothing Then
            'remove value change properties for entity
            Me.RemoveAllValueChangeEvents(ent, "StringID", "Notes")
        End If
    End Sub


    ''' <summary>
    ''' Function and echelon-function listeners layer onto the entity listeners, and each layer
    ''' checks for Nothing itself.
    ''' </summary>
    Private Sub AddFunctionListeners(func As [Function])
        If func IsNot Nothing Then
            AddEntityListeners(func)
        End If
    End Sub

    Private Sub AddEchelonFunctionListeners(echFunc As EchelonFunction)
        If echFunc IsNot Nothing Then
            AddFunctionListeners(echFunc)
        End If
    End Sub

    Private Sub AddAllEchelonFunctionListeners()
    End Sub

    Private Sub RemoveFunctionListeners(func As [Function])
        If func IsNot Nothing Then
            RemoveEntityListeners(func)
        End If
    End Sub

    Private Sub RemoveEchelonFunctionListeners(echFunc As EchelonFunction)
        If echFunc IsNot Nothing Then
            RemoveFunctionListeners(echFunc)
        End If
    End Sub

    Private Sub RemoveAllEchelonFunctionListeners()
    End Sub

    Private Sub AddModelListeners(m As Model)
    End Sub

    Private Sub AddAllModelListeners()
        ' Walks every model of mySOS, not only those the echelon owns; RemoveAllModelListeners
        ' walks the same set so each add is matched by a remove.
        For Each m In mySOS.Models
            AddModelListeners(m)
        Next
    End Sub

    Private Sub RemoveModelListeners(m As Model)

    End Sub

    Private Sub RemoveAllModelListeners()
        For Each m In mySOS.Models
            RemoveModelListeners(m)
        Next
    End Sub


    Private Sub AddSubEchListeners(subEch As Echelon)

    End Sub

    Private Sub AddAllSubEchListeners()
        ' Walks the direct subechelons of myEchelon, the same set RemoveAllSubEchListeners walks.
        For Each subEch In myEchelon.Subechelons
            AddSubEchListeners(subEch)
        Next
    End Sub

    Private Sub RemoveSubEchListeners(subEch As Echelon)

    End Sub

    Private Sub RemoveAllSubEchListeners()
        For Each subEch In myEchelon.Subechelons
            RemoveSubEchListeners(subEch)
        Next
    End Sub
#Region "model change code"

    ''' <summary>
    ''' Adds entity listeners, TermCount value-change events and the ChangedTermCount handler.
    ''' AddHandler does not check for an earlier subscription, so each add must be balanced by
    ''' exactly one RemoveCutsetListeners or the handler runs more than once.
    ''' </summary>
    Private Sub AddCutsetListeners(cs As Cutset)
        If cs IsNot Nothing Then
            AddEntityListeners(cs)
            Me.AddAllValueChangeEvents(cs, "TermCount")
            AddHandler cs.ChangedTermCount, AddressOf cutset_ChangedTermCount
        End If
    End Sub

    ''' <summary>
    ''' Covers all three cutset kinds of one echelon function; RemoveAllCutsetListeners(forFunc)
    ''' mirrors it.
    ''' </summary>
    Private Sub AddAllCutsetListeners(forFunc As EchelonFunction)
        AddAllSimpleCutsetListeners(forFunc)
        AddAllMofNCutsetListeners(forFunc)
        AddAllParallelCutsetListeners(forFunc)
    End Sub

    Private Sub RemoveCutsetListeners(sc As Cutset)
        If sc IsNot Nothing Then
            RemoveEntityListeners(sc)
            Me.RemoveAllValueChangeEvents(sc, "TermCount")
            RemoveHandler sc.ChangedTermCount, AddressOf cutset_ChangedTermCount
        End If
    End Sub

    Private Sub RemoveAllCutsetListeners(forFunc As EchelonFunction)
        RemoveAllSimpleCutsetListeners(forFunc)
        RemoveAllMofNCutsetListeners(forFunc)
        RemoveAllParallelCutsetListeners(forFunc)
    End Sub

    Private Sub RemoveAllCutsetListeners()

    End Sub

    ''' <summary>
    ''' Adds the base cutset listeners, list-change events on Term, and the term handlers. Both
    ''' successful changes share one handler and both cancelled changes share another, so they react
    ''' the same way to adds and removes.
    ''' </summary>
    Private Sub AddCompoundCutsetListeners(cs As CompoundCutset)
        If cs IsNot Nothing Then
            AddCutsetListeners(cs)
            Me.AddAllListChangeEvents(cs, "Term")
            AddHandler cs.AddedTerm, AddressOf compoundCutset_ChangedTerms
            AddHandler cs.RemovedTerm, AddressOf compoundCutset_ChangedTerms
            AddHandler cs.AddTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
            AddHandler cs.RemoveTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
        End If
    End Sub

    Private Sub RemoveCompoundCutsetListeners(cs As CompoundCutset)
        If cs IsNot Nothing Then
            RemoveCutsetListeners(cs)
            Me.RemoveAllListChangeEvents(cs, "Term")
            RemoveHandler cs.AddedTerm, AddressOf compoundCutset_ChangedTerms
            RemoveHandler cs.RemovedTerm, AddressOf compoundCutset_ChangedTerms
            RemoveHandler cs.AddTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
            RemoveHandler cs.RemoveTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
        End If
    End Sub

    ''' <summary>
    ''' A simple cutset holds a single term, so it listens to Term as a value change rather than as
    ''' a list change.
    ''' </summary>
    Private Sub AddSimpleCutsetListeners(sc As SimpleCutset)
        If sc IsNot Nothing Then
            AddCutsetListeners(sc)
            Me.AddAllValueChangeEvents(sc, "Term")
            AddHandler sc.ChangedTerm, AddressOf simpleCutset_ChangedTerm
        End If
    End Sub

    Private Sub AddAllSimpleCutsetListeners(forFunc As [Function])

    End Sub

    Private Sub RemoveSimpleCutsetListeners(sc As SimpleCutset)
        If sc IsNot Nothing Then
            RemoveCutsetListeners(sc)
            Me.RemoveAllValueChangeEvents(sc, "Term")
            RemoveHandler sc.ChangedTerm, AddressOf simpleCutset_ChangedTerm
        End If
    End Sub

    Private Sub RemoveAllSimpleCutsetListeners()

    End Sub

    Private Sub RemoveAllSimpleCutsetListeners(forFunc As [Function])

    End Sub


    ''' <summary>
    ''' An M-of-N cutset is a compound cutset whose M value is also watched.
    ''' </summary>
    Private Sub AddMofNCutsetListeners(sc As MofNCutset)
        If sc IsNot Nothing Then
            AddCompoundCutsetListeners(sc)
            Me.AddAllValueChangeEvents(sc, "M")
        End If
    End Sub
    Private Sub AddAllMofNCutsetListeners(forFunc As [Function])

    End Sub
    Private Sub RemoveMofNCutsetListeners(sc As MofNCutset)
        If sc IsNot Nothing Then

            RemoveCompoundCutsetListeners(sc)
            Me.RemoveAllValueChangeEvents(sc, "M")
        End If
    End Sub

    Private Sub RemoveAllMofNCutsetListeners()

    End Sub

    Private Sub RemoveAllMofNCutsetListeners(forFunc As [Function])

    End Sub

    ''' <summary>
    ''' A parallel cutset adds nothing beyond the compound cutset listeners.
    ''' </summary>
    Private Sub AddParallelCutsetListeners(sc As ParallelCutset)
        If sc IsNot Nothing Then
            AddCompoundCutsetListeners(sc)
        End If
    End Sub
    Private Sub AddAllParallelCutsetListeners(forFunc As [Function])

    End Sub
    Private Sub RemoveParallelCutsetListeners(sc As ParallelCutset)
        If sc IsNot Nothing Then
            RemoveCompoundCutsetListeners(sc)
        End If
    End Sub
    Private Sub RemoveAllParallelCutsetListeners()

    End Sub
    Private Sub RemoveAllParallelCutsetListeners(forFunc As [Function])

    End Sub

    ''' <summary>
    ''' Reacts only when the changed cutset is the selected one. Check marks are rebuilt from its
    ''' new terms, both function grids repaint, and Quantity cell styles follow the new term
    ''' membership.
    ''' </summary>
    Private Sub compoundCutset_ChangedTerms(who As CompoundCutset, args As Common.Events.ModifiedListWithUndoEventArgs(Of IEquationTerm))
        If (GetSelectedCutset(Of Cutset)() Is who) Then
            'update the sub-ech func, sub-mod func, & cutset lists for their 
            'current cut-set terms
            UpdateModFuncChecks(who) 'update mod func checks
            UpdateSubEchFuncChecks(who) 'update sub-ech func checks

            gridSubEchFuncs.Invalidate()
            gridModFuncs.Invalidate()
            UpdateAllModFuncGridCellStyles()
        End If
    End Sub

    ''' <summary>
    ''' Like the compound case, but the Quantity column is also invalidated because its term count
    ''' text depends on which term the cutset holds.
    ''' </summary>
    Private Sub simpleCutset_ChangedTerm(who As SimpleCutset, args As Common.Events.ModifiedValueWithUndoEventArgs(Of IEquationTerm))
        If who Is GetSelectedCutset(Of Cutset)() Then
            'update the sub-ech func and sub-mod func lists for their new current cut-set terms
            UpdateModFuncChecks(who) 'update mod func checks
            UpdateSubEchFuncChecks(who) 'update sub-ech func checks
            UpdateAllModFuncGridCellStyles()

            'update the mod func grid quantity cells
            gridModFuncs.Cols("Quantity").Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' A cancelled add or remove leaves the cutset unchanged, so the checks are rebuilt from its
    ''' actual content to put the grids back in step with it.
    ''' </summary>
    Private Sub compoundCutset_ChangeTermsCanceled(who As CompoundCutset, args As Common.Events.ModifyListCanceledEventArgs(Of IEquationTerm))
        If who Is GetSelectedCutset(Of Cutset)() Then
            'update the subFunc & modFunc grid checks based on the current cutset content
            UpdateSubEchFuncChecks(who)
            UpdateModFuncChecks(who)
        End If
    End Sub

    Private Sub simpleCutset_ChangeTermCanceled(who As SimpleCutset, args As Common.Events.ModifyValueCanceledEventArgs(Of IEquationTerm))
        If who Is GetSelectedCutset(Of Cutset)() Then
            'update the subFunc & modFunc grid checks based on the current cutset content
            UpdateSubEchFuncChecks(who)
            UpdateModFuncChecks(who)
        End If
    End Sub

    ''' <summary>
    ''' Repaints only for the selected cutset; other cutsets show their counts when they are next
    ''' selected, through cutsetGrid_SelChange.
    ''' </summary>
    Private Sub cutset_ChangedTermCount(who As Cutset, args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of IEquationTerm, Integer))
        If who Is GetSelectedCutset(Of Cutset)() Then
            'update the cutset function quantity in the mod-funcs grid
            gridModFuncs.Cols("Quantity").Invalidate()

            'update the visible cutset grid:
            GetVisibleCutsetGrid.Invalidate()
        End If
    End Sub

#End Region


#End Region

#Region "ECHELON FUNCTION GRID VALUE FUNCS"
    'get the equation on the row number
    Private Function GetEchFunc(row As Integer) As EchelonFunction
        ' Returns the item bound to the row, cast as an EchelonFunction.
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of EchelonFunction)(gridEchFuncs, row)
    End Function

    Private Function GetModFunc(row As Integer) As ModelFunction
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelFunction)(gridModFuncs, row)
    End Function

#End Region

#Region "SUBECHELON FUNCTION GRID VALUE FUNCS"

    'get the equation on the row number
    Private Function GetSubechFunc(row As Integer) As EchelonFunction
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of EchelonFunction)(gridSubEchFuncs, row)
    End Function

#End Region

#Region "data change methods"

    ''' <summary>
    ''' A new function is listed only if its model is owned by myEchelon, but checks are flagged in
    ''' every case.
    ''' </summary>
    Private Sub model_AddedFunction(who As Model, args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelFunction))
        If myEchelon.OwnedModels.Contains(who) Then
            GetModFuncGridDataSource.Add(args.Item)
        End If

        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Remove reports whether the function was listed, so a function of an unowned model, never
    ''' added above, flags no checks.
    ''' </summary>
    Private Sub model_RemovedFunction(who As Model, args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelFunction))
        If GetModFuncGridDataSource.Remove(args.Item) Then
            Me.NeedsChecks(False, True, True, True) = True
        End If
    End Sub

    ''' <summary>
    ''' Subechelon functions are added and removed without an ownership test, and checks are always
    ''' flagged.
    ''' </summary>
    Private Sub subEch_AddedFunction(who As Echelon, args As Common.Events.ModifiedListWithUndoEventArgs(Of EchelonFunction))
        GetSubechFuncGridDataSource.Add(args.Item)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub subEch_RemovedFunction(who As Echelon, args As Common.Events.ModifiedListWithUndoEventArgs(Of EchelonFunction))
        GetSubechFuncGridDataSource.Remove(args.Item)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region

#Region "grid error handlers"

    ''' <summary>
    ''' All nine grids share this handler, which shows the grid error's reasons together with the
    ''' canceled-property-change message.
    ''' </summary>
    Private Sub grid_GridError(sender As Object, e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridModFuncs.GridError, gridCurrMofNTerms.GridError, gridCurrSimpleTerms.GridError, gridPotMofNTerms.GridError, gridPotParTerms.GridError, gridPotSimpleTerms.GridError, gridCurrParTerms.GridError, gridSubEchFuncs.GridError, gridEchFuncs.GridError
        Dim fromGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        DisplayGridErrorReasons(fromGrid, e, Common.Application.GUI.frmBase.MMPropChangeCanceled)
    End Sub

#End Region

#Region "DynamicGridProperties"

    ''' <summary>
    ''' Drag mode is a flag plus a hand cursor on the echelon-function grid; ExitDragMode clears
    ''' both.
    ''' </summary>
    Private Sub EnterDragMode()
        _inDragMode = True
        gridEchFuncs.Cursor = System.Windows.Forms.Cursors.Hand
    End Sub

    Private Sub ExitDragMode()
        _inDragMode = False
        gridEchFuncs.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

#End Region

#Region "Get Data Source Methods"

    ''' <summary>
    ''' The grid must be bound to exactly this list type, otherwise DirectCast throws
    ''' InvalidCastException; the same holds for the two casts below.
    ''' </summary>
    Private Function GetModFuncGridDataSource() As Common.Databinding.UIDObservableKeyedBindingList(Of ModelFunction)
        Return DirectCast(gridModFuncs.DataSource, Common.Databinding.UIDObservableKeyedBindingList(Of ModelFunction))
    End Function

    Private Function GetSubechFuncGridDataSource() As Common.Databinding.UIDObservableKeyedBindingList(Of EchelonFunction)
        Return DirectCast(gridSubEchFuncs.DataSource, Common.Databinding.UIDObservableKeyedBindingList(Of EchelonFunction))
    End Function

    Private Function GetEchFuncGridDataSource() As Common.Collections.IKeyedCollection(Of Guid, EchelonFunction)
        Return DirectCast(gridEchFuncs.DataSource, Common.Collections.IKeyedCollection(Of Guid, EchelonFunction))
    End Function

#End Region

#Region "CutSet Listeners"

    ''' <summary>
    ''' Shows why adding a cutset was cancelled, under the add-failed message; the remove handler
    ''' below does the same with the remove-failed message.
    ''' </summary>
    Private Sub func_AddCutsetCanceled(Of CutsetT As Cutset)(who As [Function], args As Common.Events.ModifyListCanceledEventArgs(Of CutsetT))
        DisplayCancellationReasons(args,
                                   MMAddFailed,
                                   True)
    End Sub

    Private Sub func_RemoveCutsetCanceled(Of CutsetT As Cutset)(who As [Function], args As Common.Events.ModifyListCanceledEventArgs(Of CutsetT))
        DisplayCancellationReasons(args, MMRemoveFailed, True)
    End Sub

#End Region

#Region "Echelon Event Handlers"


#Region "Subechelon change handlers"

    ''' <summary>
    ''' A subechelon being added or removed only flags checks; its grid rows are not touched here.
    ''' </summary>
    Private Sub myEchelon_AddedSubechelon(who As StructureNode, args As Common.Events.ModifiedListWithUndoEventArgs(Of Echelon)) Handles myEchelon.AddedSubechelon
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub myEchelon_RemovedSubechelon(who As StructureNode, args As Common.Events.ModifiedListWithUndoEventArgs(Of Echelon)) Handles myEchelon.RemovedSubechelon
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region

    'when the quantity of a model owned by the echelon changes
    Private Sub myEchelon_ChangedModelQuantity(who As StructureNode, args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)) Handles myEchelon.ChangedOwnedModelQuantity
        ' Repaints only rows after the fixed rows whose function belongs to the model whose
        ' quantity changed, so their Quantity text recomputes. If the owned count goes from 5 to
        ' 6, such a row changes from "2 / 5" to "2 / 6".
        With gridModFuncs.Rows()
            'update the cutset function quantity in the mod-funcs grid
            For r = .Fixed To .Count - 1
                Dim mf = GetModFunc(r)
                If mf IsNot Nothing AndAlso mf.Model Is args.Dependent Then .Item(r).Invalidate()
            Next
        End With
    End Sub

    ''' <summary>
    ''' Greys a Quantity cell with _disabledStyle when there is no cutset or model function, or the
    ''' function is not a term of the cutset; otherwise the cell gets Nothing, dropping any custom
    ''' style. This mirrors the editability test in gridModFuncs_BeforeEdit.
    ''' </summary>
    Private Sub UpdateModFuncGridCellStyle(forRow As Integer, forCS As Cutset)
        Dim newStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim modFunc = GetModFunc(forRow)
        If forCS Is Nothing OrElse modFunc Is Nothing OrElse Not forCS.ContainsTerm(modFunc) Then
            newStyle = _disabledStyle
        End If
        gridModFuncs.SetCellStyle(forRow, gridModFuncs.Cols("Quantity").Index, newStyle)
    End Sub

#End Region

End Class
