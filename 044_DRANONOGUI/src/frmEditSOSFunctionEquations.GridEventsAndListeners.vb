' Wires the grids of the SOS function equation editor to the cutsets, models and echelons they
' show. A selection change in any cutset grid refreshes the check boxes, styles and unbound
' Quantity cells of the model function and subordinate echelon function grids. The Quantity cells
' are read and written through the cutset's TermCount. The Add/Remove listener methods come in
' matching pairs that attach and detach the same handlers, layered from entity to function or
' cutset to compound or simple cutset. Events raised by cutsets, models, echelons and mySOS flow
' back into the same refresh helpers, set NeedsChecks and, for term changes, push undo packs.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Windows
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Command
Imports C1.Win.C1SuperTooltip
Imports Common.Logging
Imports Common.Undoing
Imports Common.Events
Imports DRANONO.C1Common.FlexGrid
Imports System.Math
Imports Common.Application.GUI

Partial Public Class frmEditSOSFunctionEquations
    Inherits TMOSOSForm



#Region "GENERAL Event Handlers"

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected in the given grid. Otherwise it reads the
    ''' cutset of the current row through GetCutset, typed as CutsetT.
    ''' </summary>
    Private Shared Function GetSelectedCutset(Of CutsetT As Cutset)(fromGrid As C1.Win.C1FlexGrid.C1FlexGrid) As CutsetT
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False) <> 1 Then Return Nothing
        Return GetCutset(Of CutsetT)(fromGrid, fromGrid.Row)
    End Function

    ''' <summary>
    ''' Does the same lookup against the grid returned by GetVisibleCutsetGrid, so every handler
    ''' below compares against the cutset the user is looking at.
    ''' </summary>
    Private Function GetSelectedCutset(Of CutsetT As Cutset)() As CutsetT
        Return GetSelectedCutset(Of CutsetT)(GetVisibleCutsetGrid())
    End Function

    ''' <summary>
    ''' All six cutset grids share this handler. The behaviour object's checks are refreshed first,
    ''' then the Quantity column and its styles are repainted for the newly selected cutset, and
    ''' finally the two subordinate grids are managed.
    ''' </summary>
    Private Sub cutsetGrid_SelChange(sender As Object, e As EventArgs) Handles gridCurrSimpleTerms.SelChange, gridCurrParTerms.SelChange, gridCurrMofNTerms.SelChange, gridPotSimpleTerms.SelChange, gridPotParTerms.SelChange, gridPotMofNTerms.SelChange
        _csModBehav.UpdateSubEchFuncChecks()
        _csModBehav.UpdateModFuncChecks()

        ' Invalidating makes the unbound Quantity cells fetch their text again through
        ' gridModFuncs_GetUnboundValue.
        gridModFuncs.Cols("Quantity").Invalidate()
        UpdateAllModFuncGridCellStyles()
        ManageSubEchFuncGrid()
        ManageModFuncGrid()
    End Sub

    ''' <summary>
    ''' Each deleted row advances the operation progress and the status bar by one step. Once the
    ''' progress object reports it is done, both are reset, so a bulk delete of N rows ends with the
    ''' bar cleared after the Nth row.
    ''' </summary>
    Private Sub gridFuncs_BeforeDeleteRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.BeforeDeleteRow
        ' Increment the _opProg
        _opProg.Current = _opProg.Current + 1

        ' Increment the progress bar
        sspbProgress.Value = sspbProgress.Value + 1

        If _opProg.IsDone Then
            ' Reinitialize _opProg
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' A selection in either subordinate function grid only changes the state of the
    ''' create-from-selection buttons.
    ''' </summary>
    Private Sub gridSubordFuncs_SelChange(sender As Object, e As EventArgs) Handles gridSubEchFuncs.SelChange, gridModFuncs.SelChange
        ManageAllCreateFromSelButtons()
    End Sub

    ''' <summary>
    ''' The Quantity cell can be edited only when a single cutset is selected, the row holds a model
    ''' function, and that cutset already contains the function as a term. Other columns are not
    ''' affected by this check.
    ''' </summary>
    Private Sub gridModFuncs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridModFuncs.BeforeEdit
        If e.Col = gridModFuncs.Cols("Quantity").Index Then
            Dim cs = GetSelectedCutset(Of Cutset)()
            If cs Is Nothing Then
                e.Cancel = True
            Else
                Dim modFunc = GetModFunc(e.Row)
                If modFunc Is Nothing Then
                    e.Cancel = True
                Else
                    e.Cancel = Not cs.ContainsTerm(modFunc)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the Quantity text as "count / owned quantity". Because coeff starts at -1 and qty at
    ''' 0, a row without a model function shows "0 / ??". A function whose model is owned 3 times
    ''' shows "0 / 3" when no cutset is selected, and "2 / 3" when the selected cutset's TermCount
    ''' returns 2.
    ''' </summary>
    Private Sub gridModFuncs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridModFuncs.GetUnboundValue
        If e.Col = gridModFuncs.Cols("Quantity").Index Then
            Dim qty As Integer = 0, coeff As Integer = -1

            Dim cs = GetSelectedCutset(Of Cutset)()
            Dim modFunc As ModelFunction = GetModFunc(e.Row)
            If modFunc IsNot Nothing Then
                ' The coefficient depends only on the SOS's owned quantity of the function's
                ' model, not on the selected cutset.
                coeff = mySOS.OwnedModelQuantity(modFunc.Model)
            End If
            If cs IsNot Nothing AndAlso modFunc IsNot Nothing Then
                qty = cs.TermCount(modFunc)
            End If

            Dim coefficientStr = If(coeff = -1, "??", coeff.ToString())
            ' "??" appears for the quantity only if TermCount itself returns -1.
            Dim quantityStr = If(qty = -1, "??", qty.ToString())
            e.Value = $"{quantityStr} / {coefficientStr}"
        End If
    End Sub

    ''' <summary>
    ''' Reverses GetUnboundValue. Only the text before the first "/" or "\" is kept, so typing "2/3"
    ''' or just "2" sets the term count to 2. The owned quantity after the separator is never
    ''' written back. Text that CInt cannot convert raises an exception.
    ''' </summary>
    Private Sub gridModFuncs_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridModFuncs.SetUnboundValue
        If e.Col = gridModFuncs.Cols("Quantity").Index Then
            Dim cs = GetSelectedCutset(Of Cutset)()
            If cs IsNot Nothing Then
                Dim modFunc = GetModFunc(e.Row)
                If modFunc IsNot Nothing Then
                    Dim newValueStr = e.Value.ToString().Split({"\"c, "/"c})(0)
                    cs.TermCount(modFunc) = CInt(newValueStr)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' For the TermOwner column of both simple cutset grids, shows the owner of the cutset's single
    ''' term. A ModelFunction yields its Model, and any other term is cast directly to
    ''' EchelonFunction and yields its Echelon. When the cutset has no term, the value is left
    ''' unset.
    ''' </summary>
    Private Sub gridSimpleTerms_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridCurrSimpleTerms.GetUnboundValue, gridPotSimpleTerms.GetUnboundValue
        Dim grid = DirectCast(sender, C1FlexGrid)
        If e.Col = grid.Cols("TermOwner").Index Then
            Dim term = GetCutset(Of SimpleCutset)(grid, e.Row).Term
            If term IsNot Nothing Then
                If TypeOf term Is ModelFunction Then
                    e.Value = DirectCast(term, ModelFunction).Model
                Else
                    e.Value = DirectCast(term, EchelonFunction).Echelon
                End If
            End If
        End If
    End Sub

#End Region


#Region "SOS grid rebinding"

    Private Overloads Sub RebindSOSFuncGrid(Optional toSource As Common.Collections.IKeyedCollection(Of Guid, SOSFunction) = Nothing)
    End Sub


    ''' <summary>
    ''' Returns Nothing unless exactly one row of the SOS function grid is selected, the same rule
    ''' as GetSelectedCutset.
    ''' </summary>
    Private Function GetSelectedFunc() As SOSFunction
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False) <> 1 Then Return Nothing
        Return GetSOSFunc(gridFuncs.Row)
    End Function


#End Region

#Region "Cutset Guy Control Panel"

    Private Sub btnAddNewSOSFunc_Click(sender As Object, e As EventArgs) Handles btnAddNewSOSFunc.Click, cmsItemAddFunc.Click
    End Sub

#End Region


#Region "Event listeners"

    ''' <summary>
    ''' Listens for value changes of StringID and Notes on any entity and ignores a null entity.
    ''' RemoveEntityListeners detaches the same two properties, so the pair must be called with the
    ''' same entity.
    ''' </summary>
    Private Sub AddEntityListeners(ent As Common.Entities.IEntity)
        If ent Is Nothing Then Return
        AddAllValueChangeEvents(ent, "StringID", "Notes")
    End Sub

    Private Sub RemoveEntityListeners(ent As Common.Entities.IEntity)
        If ent Is Nothing Then Return
        RemoveAllValueChangeEvents(ent, "StringID", "Notes")
    End Sub

    ''' <summary>
    ''' The function and SOS-function layers add nothing of their own; they pass the object down to
    ''' the entity listeners.
    ''' </summary>
    Private Sub AddFunctionListeners(func As [Function])
        If func Is Nothing Then Return
        AddEntityListeners(func)
    End Sub

    Private Sub AddSOSFunctionListeners(sosFunc As SOSFunction)
        If sosFunc Is Nothing Then Return
        AddFunctionListeners(sosFunc)
    End Sub

    Private Sub RemoveFunctionListeners(func As [Function])
        If func Is Nothing Then Return
        RemoveEntityListeners(func)
    End Sub

    Private Sub RemoveSOSFunctionListeners(sosFunc As SOSFunction)
        If sosFunc Is Nothing Then Return
        RemoveFunctionListeners(sosFunc)
    End Sub

    Private Sub AddModelListeners(m As Model)
    End Sub

    Private Sub RemoveModelListeners(m As Model)
    End Sub

    Private Sub AddSubEchListeners(subEch As Echelon)
    End Sub

    Private Sub RemoveSubEchListeners(subEch As Echelon)
    End Sub

    ''' <summary>
    ''' Cutsets add TermCount value-change events and the ChangedTermCount handler on top of the
    ''' entity listeners. RemoveCutsetListeners undoes exactly these three steps.
    ''' </summary>
    Private Sub AddCutsetListeners(cs As Cutset)
        If cs Is Nothing Then Return
        AddEntityListeners(cs)
        AddAllValueChangeEvents(cs, "TermCount")
        AddHandler cs.ChangedTermCount, AddressOf cutset_ChangedTermCount
    End Sub

    ''' <summary>
    ''' Attaches listeners for the simple, M-of-N and parallel cutsets of one SOS function.
    ''' RemoveAllCutsetListeners(forFunc) is the matching teardown.
    ''' </summary>
    Private Sub AddAllCutsetListeners(forFunc As SOSFunction)
        AddAllSimpleCutsetListeners(forFunc)
        AddAllMofNCutsetListeners(forFunc)
        AddAllParallelCutsetListeners(forFunc)
    End Sub

    Private Sub AddAllCutsetListeners()
        With mySOS
        End With
    End Sub

    Private Sub RemoveCutsetListeners(sc As Cutset)
        If sc Is Nothing Then Return
        RemoveEntityListeners(sc)
        RemoveAllValueChangeEvents(sc, "TermCount")
        RemoveHandler sc.ChangedTermCount, AddressOf cutset_ChangedTermCount
    End Sub

    Private Sub RemoveAllCutsetListeners(forFunc As SOSFunction)
        RemoveAllSimpleCutsetListeners(forFunc)
        RemoveAllMofNCutsetListeners(forFunc)
        RemoveAllParallelCutsetListeners(forFunc)
    End Sub

    Private Sub RemoveAllCutsetListeners()
        With mySOS
        End With
    End Sub

    ''' <summary>
    ''' Adding and removing terms both go to compoundCutset_ChangedTerms, and both cancellation
    ''' events go to compoundCutset_ChangeTermsCanceled, in addition to the base cutset listeners.
    ''' </summary>
    Private Sub AddCompoundCutsetListeners(cs As CompoundCutset)
        If cs Is Nothing Then Return
        AddCutsetListeners(cs)
        AddHandler cs.AddedTerm, AddressOf compoundCutset_ChangedTerms
        AddHandler cs.RemovedTerm, AddressOf compoundCutset_ChangedTerms
        AddHandler cs.AddTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
        AddHandler cs.RemoveTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
    End Sub

    Private Sub RemoveCompoundCutsetListeners(cs As CompoundCutset)
        If cs Is Nothing Then Return
        RemoveCutsetListeners(cs)
        RemoveHandler cs.AddedTerm, AddressOf compoundCutset_ChangedTerms
        RemoveHandler cs.RemovedTerm, AddressOf compoundCutset_ChangedTerms
        RemoveHandler cs.AddTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
        RemoveHandler cs.RemoveTermCanceled, AddressOf compoundCutset_ChangeTermsCanceled
    End Sub

    ''' <summary>
    ''' ChangedTerm gets two handlers, so a term change both refreshes the subordinate grids and
    ''' reaches entity_ChangedProp_ForAll. RemoveSimpleCutsetListeners detaches both.
    ''' </summary>
    Private Sub AddSimpleCutsetListeners(sc As SimpleCutset)
        If sc Is Nothing Then Return
        AddCutsetListeners(sc)
        AddHandler sc.ChangedTerm, AddressOf simpleCutset_ChangedTerm
        AddHandler sc.ChangedTerm, AddressOf entity_ChangedProp_ForAll
        AddHandler sc.ChangeTermCanceled, AddressOf simpleCutset_ChangeTermCanceled
    End Sub

    Private Sub AddAllSimpleCutsetListeners(forFunc As [Function])
    End Sub

    Private Sub RemoveSimpleCutsetListeners(sc As SimpleCutset)
        If sc Is Nothing Then Return
        RemoveCutsetListeners(sc)
        RemoveHandler sc.ChangedTerm, AddressOf simpleCutset_ChangedTerm
        RemoveHandler sc.ChangedTerm, AddressOf entity_ChangedProp_ForAll
        RemoveHandler sc.ChangeTermCanceled, AddressOf simpleCutset_ChangeTermCanceled
    End Sub

    Private Sub RemoveAllSimpleCutsetListeners()
    End Sub



    Private Sub RemoveAllSimpleCutsetListeners(forFunc As [Function])
    End Sub

    Private Sub AddAllMofNCutsetListeners(forFunc As [Function])
    End Sub


    Private Sub RemoveAllMofNCutsetListeners()
    End Sub


    Private Sub RemoveAllMofNCutsetListeners(forFunc As [Function])
    End Sub

    ''' <summary>
    ''' Parallel cutsets are compound cutsets and use the compound listeners unchanged.
    ''' </summary>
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

    ''' <summary>
    ''' The check marks of both subordinate grids are rebuilt and repainted only when the changed
    ''' cutset is the selected one. Whatever is selected, the form is flagged for checks and the
    ''' change's undo pack is pushed, so the term change can be undone from this form.
    ''' </summary>
    Private Sub compoundCutset_ChangedTerms(who As CompoundCutset, args As ModifiedListWithUndoEventArgs(Of IEquationTerm))
        ' Update ModFunc and SubEchFunc grids if User is viewing the same CompoundCutset
        If GetSelectedCutset(Of Cutset)() Is who Then
            UpdateModFuncChecks(who)
            UpdateSubEchFuncChecks(who)

            gridSubEchFuncs.Invalidate()
            gridModFuncs.Invalidate()
            UpdateAllModFuncGridCellStyles()
        End If

        NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Refreshes only when the changed simple cutset is the selected one. The Quantity column is
    ''' repainted so its count and enabled style follow the new term.
    ''' </summary>
    Private Sub simpleCutset_ChangedTerm(who As SimpleCutset, args As ModifiedValueWithUndoEventArgs(Of IEquationTerm))
        ' Update ModFunc and SubEchFunc grids if user is viewing the same SimpleCutset
        If who Is GetSelectedCutset(Of Cutset)() Then
            UpdateModFuncChecks(who)
            UpdateSubEchFuncChecks(who)
            UpdateAllModFuncGridCellStyles()

            gridModFuncs.Cols("Quantity").Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' The refusal is reported to the user first. The checks are then rebuilt from the cutset's
    ''' actual terms, so the grids show what the cutset kept rather than the rejected toggle.
    ''' </summary>
    Private Sub compoundCutset_ChangeTermsCanceled(who As CompoundCutset, args As ModifyListCanceledEventArgs(Of IEquationTerm))
        DisplayCancellationReasons(args, True)
        ' Update ModFunc and SubEchFunc grids if User is viewing the same CompoundCutset
        If who Is GetSelectedCutset(Of Cutset)() Then
            UpdateSubEchFuncChecks(who)
            UpdateModFuncChecks(who)
        End If
    End Sub

    Private Sub simpleCutset_ChangeTermCanceled(who As SimpleCutset, args As ModifyValueCanceledEventArgs(Of IEquationTerm))
        DisplayCancellationReasons(args, True)
        ' Update ModFunc and SubEchFunc grids if User is viewing the same SimpleCutset
        If who Is GetSelectedCutset(Of Cutset)() Then
            UpdateSubEchFuncChecks(who)
            UpdateModFuncChecks(who)
        End If
    End Sub

    ''' <summary>
    ''' A term count change repaints the Quantity column and the visible cutset grid, but only for
    ''' the selected cutset.
    ''' </summary>
    Private Sub cutset_ChangedTermCount(who As Cutset, args As ModifiedDependentValueWithUndoEventArgs(Of IEquationTerm, Integer))
        If who Is GetSelectedCutset(Of Cutset)() Then
            gridModFuncs.Cols("Quantity").Invalidate()
            GetVisibleCutsetGrid().Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The row-to-item lookups for the three bound grids all go through GetBoundRowItem with the
    ''' matching item type.
    ''' </summary>
    Private Function GetSOSFunc(row As Integer) As SOSFunction
        Return GetBoundRowItem(Of SOSFunction)(gridFuncs, row)
    End Function

    Private Function GetModFunc(row As Integer) As ModelFunction
        Return GetBoundRowItem(Of ModelFunction)(gridModFuncs, row)
    End Function

    Private Function GetSubechFunc(row As Integer) As EchelonFunction
        Return GetBoundRowItem(Of EchelonFunction)(gridSubEchFuncs, row)
    End Function

    ''' <summary>
    ''' Model and echelon function additions and removals are mirrored into the matching grid data
    ''' source list, and the form is flagged for checks.
    ''' </summary>
    Private Sub model_AddedFunction(who As Model, args As ModifiedListWithUndoEventArgs(Of ModelFunction))
        GetModFuncGridDataSource().Add(args.Item)
        NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub model_RemovedFunction(who As Model, args As ModifiedListWithUndoEventArgs(Of ModelFunction))
        GetModFuncGridDataSource().Remove(args.Item)
        NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub subEch_AddedFunction(who As Echelon, args As ModifiedListWithUndoEventArgs(Of EchelonFunction))
        GetSubechFuncGridDataSource().Add(args.Item)
        NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub subEch_RemovedFunction(who As Echelon, args As ModifiedListWithUndoEventArgs(Of EchelonFunction))
        GetSubechFuncGridDataSource().Remove(args.Item)
        NeedsChecks(False, True, True, True) = True
    End Sub

#End Region


#Region "centralized handler atticj"


    ''' <summary>
    ''' All nine grids share this error handler, which reports the reasons with the
    ''' MMPropChangeCanceled message.
    ''' </summary>
    Private Sub grid_GridError(sender As Object, e As GridErrorEventArgs) Handles gridFuncs.GridError, gridModFuncs.GridError, gridSubEchFuncs.GridError, gridCurrSimpleTerms.GridError, gridCurrMofNTerms.GridError, gridCurrParTerms.GridError, gridPotSimpleTerms.GridError, gridPotMofNTerms.GridError, gridPotParTerms.GridError
        Dim grid = DirectCast(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Drag mode consists of a form-wide flag plus a hand cursor on the grid, and ExitDragMode
    ''' restores both.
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


#Region "grid data source helpers"

    ''' <summary>
    ''' These casts require each grid's DataSource to be bound to the matching list type; any other
    ''' type makes DirectCast throw.
    ''' </summary>
    Private Function GetModFuncGridDataSource() As Common.Databinding.UIDObservableKeyedBindingList(Of ModelFunction)
        Return DirectCast(gridModFuncs.DataSource, Common.Databinding.UIDObservableKeyedBindingList(Of ModelFunction))
    End Function
    Private Function GetSubechFuncGridDataSource() As Common.Databinding.UIDObservableKeyedBindingList(Of EchelonFunction)
        Return DirectCast(gridSubEchFuncs.DataSource, Common.Databinding.UIDObservableKeyedBindingList(Of EchelonFunction))
    End Function
    Private Function GetSOSFuncGridDataSource() As Common.Collections.IKeyedCollection(Of Guid, SOSFunction)
        Return DirectCast(gridFuncs.DataSource, Common.Collections.IKeyedCollection(Of Guid, SOSFunction))
    End Function

#End Region


#Region "Canceled handlers"
    ''' <summary>
    ''' A canceled cutset addition or removal is reported with the add-failure or remove-failure
    ''' message respectively.
    ''' </summary>
    Private Sub func_AddCutsetCanceled(Of CutsetT As Cutset)(who As [Function], args As Common.Events.ModifyListCanceledEventArgs(Of CutsetT))
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    Private Sub func_RemoveCutsetCanceled(Of CutsetT As Cutset)(who As [Function], args As Common.Events.ModifyListCanceledEventArgs(Of CutsetT))
        DisplayCancellationReasons(args, MMRemoveFailed, True)
    End Sub

#End Region


#Region "mySOS events"
    ''' <summary>
    ''' Adding or removing a subechelon only flags the form for checks.
    ''' </summary>
    Private Sub mySOS_AddedSubechelon(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.AddedSubechelon
        NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_RemovedSubechelon(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.RemovedSubechelon
        NeedsChecks(False, True, True, True) = True
    End Sub

    ' Update the Quantity UnboundGridColumn when an Owned Model's Quanity has Changed
    Private Sub mySOS_ChangedModelQuantity(who As StructureNode, args As ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)) Handles mySOS.ChangedOwnedModelQuantity
        ' Only data rows from .Fixed onward are scanned, so header rows are never treated as
        ' functions.
        With gridModFuncs.Rows
            ' Redrawing the rows of that model's functions makes their Quantity cells fetch their
            ' values again, so the coefficient after the slash follows the new model quantity.
            For row = .Fixed To .Count - 1
                Dim modFunc = GetModFunc(row)
                If modFunc IsNot Nothing AndAlso modFunc.Model Is args.Dependent Then .Item(row).Invalidate()
            Next
        End With
    End Sub
#End Region

#Region "script GUI: modifying must be relative"

    ''' <summary>
    ''' The Quantity cell gets the disabled style when no cutset is given, the row has no model
    ''' function, or the cutset lacks that function. Otherwise the style is set to Nothing so the
    ''' column default applies. These are the same conditions under which gridModFuncs_BeforeEdit
    ''' cancels editing.
    ''' </summary>
    Private Sub UpdateModFuncGridCellStyle(forRow As Integer, forCS As Cutset)
        Dim bStyle As CellStyle = Nothing

        Dim modfunc = GetModFunc(forRow)
        If forCS Is Nothing OrElse modfunc Is Nothing OrElse Not forCS.ContainsTerm(modfunc) Then
            bStyle = _disabledStyle
        End If

        gridModFuncs.SetCellStyle(forRow, gridModFuncs.Cols("Quantity").Index, bStyle)
    End Sub

    ''' <summary>
    ''' Restyles every data row, starting at the first non-fixed row.
    ''' </summary>
    Private Sub UpdateAllModFuncGridCellStyles(forCS As Cutset)
        With gridModFuncs.Rows
            For row = .Fixed To .Count - 1
                UpdateModFuncGridCellStyle(row, forCS)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Uses the selected cutset. With no single cutset selected, every Quantity cell becomes
    ''' disabled.
    ''' </summary>
    Private Sub UpdateAllModFuncGridCellStyles()
        UpdateAllModFuncGridCellStyles(GetSelectedCutset(Of Cutset)())
    End Sub

    Private Sub sosFunc_ChangedSimpleCutsets(who As [Function], cs As SimpleCutset, undos As IUndoPack)

    End Sub

    ''' <summary>
    ''' The listeners of the added or removed simple cutset are attached or detached before the
    ''' change hook runs, so a cutset stays subscribed only while it belongs to a function.
    ''' </summary>
    Private Sub func_AddedSimpleCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of SimpleCutset))
        AddSimpleCutsetListeners(args.Item)
        sosFunc_ChangedSimpleCutsets(who, args.Item, args.UndoPack)
    End Sub

    Private Sub func_RemovedSimpleCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of SimpleCutset))
        RemoveSimpleCutsetListeners(args.Item)
        sosFunc_ChangedSimpleCutsets(who, args.Item, args.UndoPack)
    End Sub

    Private Sub sosFunc_ChangedMofNCutsets(who As [Function], cs As MofNCutset, undos As IUndoPack)

    End Sub

    ''' <summary>
    ''' Same pattern as for simple cutsets, applied to M-of-N cutsets.
    ''' </summary>
    Private Sub func_AddedMofNCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of MofNCutset))
        AddMofNCutsetListeners(args.Item)
        sosFunc_ChangedMofNCutsets(who, args.Item, args.UndoPack)
    End Sub

    Private Sub func_RemovedMofNCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of MofNCutset))
        RemoveMofNCutsetListeners(args.Item)
        sosFunc_ChangedMofNCutsets(who, args.Item, args.UndoPack)
    End Sub

    Private Sub sosFunc_ChangedParCutsets(who As [Function], cs As ParallelCutset, undos As IUndoPack)

    End Sub

    ''' <summary>
    ''' Same pattern, applied to parallel cutsets through the compound listeners.
    ''' </summary>
    Private Sub func_AddedParCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of ParallelCutset))
        AddParallelCutsetListeners(args.Item)
        sosFunc_ChangedParCutsets(who, args.Item, args.UndoPack)
    End Sub

    Private Sub func_RemovedParCutset(who As [Function], args As ModifiedListWithUndoEventArgs(Of ParallelCutset))
        RemoveParallelCutsetListeners(args.Item)
        sosFunc_ChangedParCutsets(who, args.Item, args.UndoPack)
    End Sub

    ''' <summary>
    ''' Refreshes the tab labels of all three term kinds.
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


    ''' <summary>
    ''' The log is passed through ValidateLog before use because the caller may omit it. Row errors
    ''' from MySOSDataTester.Test on the SOS function grid are merged in, and the cutset grids'
    ''' errors are added by UpdateAllCutsetGridRowErrors, whose log is returned.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        errLog.Merge(UpdateRowErrors(Of SOSFunction)(gridFuncs, AddressOf MySOSDataTester.Test, True, False))
        Return UpdateAllCutsetGridRowErrors(errLog)
    End Function


    ''' <summary>
    ''' Checking a function associates its term with the selected cutset through the behaviour
    ''' object, with qty as the count. Unchecking breaks the association.
    ''' </summary>
    Private Sub CreateAllAssociations(term As IEquationTerm, Optional qty As Integer = 1)
        _csModBehav.OnChecked(term, qty)
    End Sub

    Private Sub BreakAllAssociations(term As IEquationTerm)
        _csModBehav.OnUnchecked(term)
    End Sub


    ''' <summary>
    ''' Only edits of the StringID column, which holds the check box, change associations. For
    ''' example, checking a model function whose model is owned 4 times creates the association with
    ''' quantity 4, while echelon functions use the default of 1.
    ''' </summary>
    Private Sub OnAfterEdit(grid As C1FlexGrid, e As RowColEventArgs, term As IEquationTerm, Optional qty As Integer = 1)
        Dim stringIdColIndex = grid.Cols("StringID").Index

        If e.Col = stringIdColIndex Then
            If grid.GetCellCheck(e.Row, stringIdColIndex) = CheckEnum.Checked Then
                CreateAllAssociations(term, qty)
            Else
                BreakAllAssociations(term)
            End If

            NeedsChecks(False, True, True, True) = True
        End If

    End Sub


    Private Sub gridSubEchFuncs_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridSubEchFuncs.AfterEdit
        OnAfterEdit(DirectCast(sender, C1FlexGrid), e, GetSubechFunc(e.Row))
    End Sub

    ''' <summary>
    ''' Rows without a model function are ignored.
    ''' </summary>
    Private Sub gridModFuncs_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridModFuncs.AfterEdit
        Dim modFunc = GetModFunc(e.Row)

        If modFunc IsNot Nothing Then
            OnAfterEdit(DirectCast(sender, C1FlexGrid), e, modFunc, mySOS.OwnedModelQuantity(modFunc.Model))
        End If
    End Sub


    ''' <summary>
    ''' Clears the StringID check box on every data row and leaves fixed rows untouched.
    ''' </summary>
    Private Shared Sub ClearFuncGridChecks(grid As C1FlexGrid)
        With grid
            Dim checkboxColIndex = .Cols("StringID").Index
            For r = .Rows.Fixed To .Rows.Count - 1
                .SetCellCheck(r, checkboxColIndex, CheckEnum.Unchecked)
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
    ''' Rebuilds the checks from scratch: everything is cleared first, so an early exit for no
    ''' cutset, an empty term list or no selected SOS function leaves every box unchecked. A row is
    ''' checked when its function's GUID is a key in the cutset's Terms.
    ''' </summary>
    Private Sub UpdateSubEchFuncChecks(forCS As CompoundCutset)
        CleaSubEchFuncChecks()

        If forCS Is Nothing OrElse forCS.Terms.Count = 0 OrElse GetSelectedFunc() Is Nothing Then Exit Sub

        With gridSubEchFuncs
            Dim checkboxColIndex = .Cols("StringID").Index
            For r = .Rows.Fixed To .Rows.Count - 1
                Dim subEchfunc = GetSubechFunc(r)

                If forCS.Terms.ContainsKey(subEchfunc.GUID) Then
                    .SetCellCheck(r, checkboxColIndex, CheckEnum.Checked)
                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' For a simple cutset at most one row is checked. The function is found in the data source by
    ''' its term's GUID, and its row is its list index plus the fixed rows; for example, index 2
    ''' with one fixed row gives row 3. This relies on the grid rows following the data source
    ''' order.
    ''' </summary>
    Private Sub UpdateSubEchFuncChecks(forCS As SimpleCutset)
        CleaSubEchFuncChecks()

        If forCS Is Nothing OrElse forCS.Term Is Nothing OrElse GetSelectedFunc() Is Nothing Then Exit Sub

        Dim modFunc As EchelonFunction = Nothing
        If GetSubechFuncGridDataSource().TryGetItem(forCS.Term.GUID, modFunc) Then
            Dim subEchFuncRow = GetSubechFuncGridDataSource().IndexOf(modFunc) + gridSubEchFuncs.Rows.Fixed
            With gridSubEchFuncs
                Dim subEchFuncChkBoxCol = .Cols("StringID").Index
                .SetCellCheck(subEchFuncRow, subEchFuncChkBoxCol, CheckEnum.Checked)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Same rebuild as the subordinate echelon version, applied to the model function grid.
    ''' </summary>
    Private Sub UpdateModFuncChecks(forCS As CompoundCutset)
        CleaModFuncChecks()

        If forCS Is Nothing OrElse forCS.Terms.Count = 0 OrElse GetSelectedFunc() Is Nothing Then Exit Sub

        With gridModFuncs
            Dim checkboxColIndex = .Cols("StringID").Index
            For r = .Rows.Fixed To .Rows.Count - 1
                Dim modFunc = GetModFunc(r)

                If forCS.Terms.ContainsKey(modFunc.GUID) Then
                    .SetCellCheck(r, checkboxColIndex, CheckEnum.Checked)
                End If
            Next
        End With
    End Sub
#End Region

End Class
