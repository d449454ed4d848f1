' Handles the model-function editor's drag-and-drop, the keyboard-driven drag and delete modes,
' the add-count box and the context menus of its nine grids. A dragged ModelFunction or
' LinkedList(Of ModelFunction) enters at gridFuncs_DragDrop and goes through DropSingleModFunc or
' DropMultipleModFuncs to one DropModelFunction call per function. The Copy menu items feed
' DuplicateItems the same drop routines, so duplicating follows the dropping path. The handlers
' share _inDragMode, _opProg, the general progress bar, _num2Add and _csModBehav. Order matters
' for Delete: KeyDown primes progress and detaches SelChange before rows go away, and KeyUp
' reattaches it.
Imports Common.Entities
Imports Common.Entities.Validation
Imports Common.Collections
Imports C1.Win.C1FlexGrid
Imports Common.Application.GUI
Imports Common.Data.Extensions
Imports Common.Entities.Data.Extensions
Imports Common.Undoing
Imports DRANONO.DataValidation
Imports C1Common

Partial Public Class frmEditModelFunctionEquations
    Inherits TMOModelForm

    ''' <summary>
    ''' Takes one ModelFunction out of the drag data and passes it on with the source's
    ''' AllowedEffect, not the target's chosen Effect. The caller must already have checked
    ''' GetDataPresent for ModelFunction, or the DirectCast gets Nothing.
    ''' </summary>
    Private Sub DropSingleModFunc(e As DragEventArgs)

        Dim modFuncT As Type = GetType(ModelFunction)
        DropModelFunction(DirectCast(e.Data.GetData(modFuncT), ModelFunction), e.AllowedEffect)

    End Sub

    ''' <summary>
    ''' Handles the list payload. Each function is dropped in list order with its own
    ''' DropModelFunction call, so three dragged rows give three separate drops.
    ''' </summary>
    Private Sub DropMultipleModFuncs(e As DragEventArgs)

        Dim modFuncs As LinkedList(Of ModelFunction) = DirectCast(e.Data.GetData(GetType(LinkedList(Of ModelFunction))), LinkedList(Of ModelFunction))
        For Each mfunc As ModelFunction In modFuncs
            DropModelFunction(mfunc, e.AllowedEffect)
        Next

    End Sub

    ''' <summary>
    ''' A null function returns before any UI change. Otherwise the form is disabled and the
    ''' progress is sized to the selected component rows, then both are reset and the form is
    ''' re-enabled. Keep the reset pair after the disable pair so the form is never left disabled.
    ''' </summary>
    Private Sub CreateSimpleFromSelected(modFunc As ModelFunction, into As IKeyedCollection(Of Guid, SimpleCutset))

        If modFunc Is Nothing Then Return

        ' The number of selected rows sets the progress range. For example, four selected
        ' components give a bar of 0 of 4 labelled "Adding".
        Dim selRows = FlexGrid.UtilFuncs.SelectedRows(Me.gridComps, False)

        SetEnabled(False)

        Me._opProg.Reset(selRows.Count, 0)
        Me.ResetGeneralProgressBar(selRows.Count, 0, 0, True, 0, "Adding")

        Me.ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        Me.SetEnabled(True)
        Me._opProg.Reset(0, 0)

    End Sub

    Private Sub btnCreateCurrSimpleFromSel_Click(sender As Object, e As EventArgs) Handles btnCreateCurrSimpleFromSel.Click, cmsItemCreateCurrSimpleFromSel.Click

    End Sub

    Private Sub btnCreatePotSimpleFromSel_Click(sender As Object, e As EventArgs) Handles btnCreatePotSimpleFromSel.Click, cmsItemCreatePotSimpleFromSel.Click

    End Sub

    ''' <summary>
    ''' Returns the given cutset as received, typed as the caller's CompoundCutset subtype, so a
    ''' call can be chained without a cast.
    ''' </summary>
    Private Function LoadSelectedTerms(Of CutsetT As CompoundCutset)(into As CutsetT) As CutsetT

        Return into

    End Function

    Private Sub CreateParFromSelected(modFunc As ModelFunction, into As IKeyedCollection(Of Guid, ParallelCutset))

    End Sub

    Private Sub btnCreateCurrParFromSel_Click(sender As Object, e As EventArgs) Handles btnCreateCurrParFromSel.Click, cmsItemCreateCurrParFromSel.Click

    End Sub

    Private Sub btnCreatePotParFromSel_Click(sender As Object, e As EventArgs) Handles btnCreatePotParFromSel.Click, cmsItemCreatePotParFromSel.Click

    End Sub

    Private Sub CreateMofNFromSelected(modFunc As ModelFunction, into As IKeyedCollection(Of Guid, MofNCutset))

    End Sub

    Private Sub btnCreateCurrMofNFromSel_Click(sender As Object, e As EventArgs) Handles btnCreateCurrMofNFromSel.Click, cmsItemCreateCurrMofNFromSel.Click

    End Sub

    Private Sub btnCreatePotMofNFromSel_Click(sender As Object, e As EventArgs) Handles btnCreatePotMofNFromSel.Click, cmsItemCreatePotMofNFromSel.Click

    End Sub

    ''' <summary>
    ''' The single-item format is tested first, so if a payload offers both formats only the single
    ''' ModelFunction is dropped. A payload with neither format is ignored.
    ''' </summary>
    Private Sub gridFuncs_DragDrop(sender As Object, e As DragEventArgs) Handles gridFuncs.DragDrop

        Dim multiT As Type = GetType(LinkedList(Of ModelFunction))
        Dim singleT As Type = GetType(ModelFunction)

        If e.Data.GetDataPresent(singleT) Then

            DropSingleModFunc(e)

        ElseIf e.Data.GetDataPresent(multiT) Then

            DropMultipleModFuncs(e)

        End If

    End Sub

    ''' <summary>
    ''' Accepts exactly the two formats that DragDrop handles and always reports Copy whatever keys
    ''' are held. Any other payload gets None, so no drop is raised for it.
    ''' </summary>
    Private Sub gridFuncs_DragOver(sender As Object, e As DragEventArgs) Handles gridFuncs.DragOver

        Dim multiT As Type = GetType(LinkedList(Of ModelFunction))
        Dim singleT As Type = GetType(ModelFunction)

        If (e.Data.GetDataPresent(multiT) OrElse e.Data.GetDataPresent(singleT)) Then

            e.Effect = DragDropEffects.Copy

        Else : e.Effect = DragDropEffects.None

        End If

    End Sub

    ''' <summary>
    ''' Holding Ctrl enters drag mode, which makes MouseDown start a drag instead of a normal
    ''' selection. Releasing Ctrl in KeyUp leaves drag mode again.
    ''' </summary>
    Private Sub gridFuncs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridFuncs.KeyDown

        If e.KeyCode = Keys.ControlKey Then

            Me.EnterDragMode(Me.gridFuncs)

        End If

        If e.KeyCode = Keys.Delete Then

            'disable handler for when the grid changes the row selection
            'BEFORE DISPOSING OF THE ROWS! Otherwise, the following error occurs:
            'C1.Win.C1FlexGrid.C1FlexGridBase.set_Redraw(Boolean redraw);
            'C1.Win.C1FlexGrid.C1FlexGridBase.Refresh();
            'C1.Win.C1FlexGrid.C1FlexGridBase.OnSelChange(EventArgs e);

            Dim num2Del = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridFuncs, True)
            ' The progress range equals the rows about to be deleted. For example, three selected
            ' rows give 0 of 3 labelled "Deleting", and the bar is primed before the grid removes
            ' anything.
            _opProg.Reset(num2Del, 0)
            ResetGeneralProgressBar(num2Del, 0, 0, True, 0, "Deleting")

            RemoveHandler Me.gridFuncs.SelChange, AddressOf gridFuncs_SelChange

        End If

    End Sub

    ''' <summary>
    ''' Mirrors KeyDown: releasing Ctrl ends drag mode, and releasing Delete undoes the SelChange
    ''' detach and any unfinished progress.
    ''' </summary>
    Private Sub gridFuncs_KeyUp(sender As Object, e As KeyEventArgs) Handles gridFuncs.KeyUp

        If e.KeyCode = Keys.ControlKey Then

            Me.ExitDragMode(Me.gridFuncs)

        End If

        ' A Delete that removed no row never reached BeforeDeleteRow, so SelChange is attached
        ' again here, once.
        If e.KeyCode = Keys.Delete Then

            ' Removing before adding keeps exactly one subscription. RemoveHandler on a delegate
            ' that is not attached does nothing, so a handler that was already reattached is not
            ' doubled and does not fire twice per selection change.
            RemoveHandler Me.gridFuncs.SelChange, AddressOf gridFuncs_SelChange
            AddHandler Me.gridFuncs.SelChange, AddressOf gridFuncs_SelChange
            ' If the delete progress never completed, it is cleared and SelChange is raised by
            ' hand. UI that depends on the selection then catches up with changes made while the
            ' handler was detached.
            If Not _opProg.IsDone Then
                _opProg.Reset(0, 0)
                ResetGeneralProgressBar(0, 0, 0, True, 0, "")
                gridFuncs_SelChange(Me.gridFuncs, EventArgs.Empty)
            End If

        End If

    End Sub

    ''' <summary>
    ''' In drag mode a mouse press starts a Copy drag of the ModelFunctions bound to the selected
    ''' rows. The drop side recognises only a single ModelFunction or a LinkedList(Of
    ''' ModelFunction), so the payload must be one of those.
    ''' </summary>
    Private Sub gridFuncs_MouseDown(sender As Object, e As MouseEventArgs) Handles gridFuncs.MouseDown

        If Me._inDragMode Then Me.gridFuncs.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ModelFunction)(Me.gridFuncs, True), DragDropEffects.Copy)

    End Sub

    ''' <summary>
    ''' One MouseMove handler serves all eight grids. The sender is cast to C1FlexGrid and used as
    ''' the key into _propDescs, so every grid listed here needs an entry there or the lookup fails.
    ''' </summary>
    Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridFuncs.MouseMove, gridComps.MouseMove, gridPotSimpleTerms.MouseMove, gridCurrSimpleTerms.MouseMove, gridPotParTerms.MouseMove, gridCurrParTerms.MouseMove, gridPotMofNTerms.MouseMove, gridCurrMofNTerms.MouseMove

        Dim grid = DirectCast(sender, C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(grid, Me._propDescs(grid), Me.toolTip, 13, e, True, False, True, 8, True)

    End Sub

    ''' <summary>
    ''' Enter runs the Validating logic by hand and adds functions only if it passes. Escape puts
    ''' the text back to the last accepted count, so an abandoned edit leaves _num2Add unchanged.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress

        If e.KeyChar = ControlChars.Cr Then

            Dim canceller As New System.ComponentModel.CancelEventArgs()
            Me.txtNum2Add_Validating(sender, canceller)
            ' The add button's click routine receives the text box as sender and the
            ' KeyPressEventArgs as its EventArgs.
            If Not canceller.Cancel Then Me.btnAddNewModFunc_Click(sender, e)
            ' Marking the key handled stops the text box from processing the Enter character
            ' itself.
            e.Handled = True
            Return

        ElseIf e.KeyChar = Chr(27) Then

            Me.txtNum2Add.Text = Me._num2Add.ToString()

        End If

    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000 inclusive and stores them in _num2Add only when they
    ''' pass. "12" sets 12; "0" and "5001" parse but fail the range; "abc" fails to parse and leaves
    ''' num2Add at 0. A failure cancels, which keeps focus in the box, and shows the reasons.
    ''' </summary>
    Private Sub txtNum2Add_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
        Dim num2Add As Integer = 0
        Dim successfulParse = Int32.TryParse(Me.txtNum2Add.Text, num2Add)
        e.Cancel = Not successfulParse OrElse num2Add < 1 OrElse num2Add > 5000
        If Not e.Cancel Then _num2Add = num2Add : Return

        DisplayAddCountFieldErrorReasons(num2Add, successfulParse, 5000, frmBase.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Each tab's VisibleChanged replaces _csModBehav with a manager bound to that tab's grid and
    ''' refreshes the component checks and cell styles. Simple tabs get a SimpleCutsetManager;
    ''' parallel and M-of-N tabs share CompoundCutsetManager. Only becoming visible acts, so hiding
    ''' a tab leaves the last manager in place.
    ''' </summary>
    Private Sub tpPotSimple_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotSimple.VisibleChanged

        'INSTRUCTIONS ON ENABLING OPEN/PARALLEL/MOFN TABS:
        'in VisibleChanged event handler, change ModBehav AND attempt checking/changing cell styles--------
        If tpPotSimple.Visible Then Me._csModBehav = New SimpleCutsetManager(Me, Me.gridPotSimpleTerms) : Me._csModBehav.UpdateComponentChecks() : Me._csModBehav.UpdateComponentCellStyles()

    End Sub

    ''' <summary>
    ''' The potential parallel grid gets the compound manager, the same type used by both M-of-N
    ''' tabs.
    ''' </summary>
    Private Sub tpPotParallel_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotParallel.VisibleChanged

        If tpPotParallel.Visible Then Me._csModBehav = New CompoundCutsetManager(Me, Me.gridPotParTerms) : Me._csModBehav.UpdateComponentChecks() : Me._csModBehav.UpdateComponentCellStyles()

    End Sub

    Private Sub tpPotMofN_VisibleChanged(sender As Object, e As EventArgs) Handles tpPotMofN.VisibleChanged

        If tpPotMofN.Visible Then Me._csModBehav = New CompoundCutsetManager(Me, Me.gridPotMofNTerms) : Me._csModBehav.UpdateComponentChecks() : Me._csModBehav.UpdateComponentCellStyles()

    End Sub

    ''' <summary>
    ''' Same swap as the potential simple tab, but bound to the current simple grid.
    ''' </summary>
    Private Sub tpCurrSimple_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrSimple.VisibleChanged

        If tpCurrSimple.Visible Then Me._csModBehav = New SimpleCutsetManager(Me, Me.gridCurrSimpleTerms) : Me._csModBehav.UpdateComponentChecks() : Me._csModBehav.UpdateComponentCellStyles()

    End Sub

    Private Sub tpCurrParallel_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrParallel.VisibleChanged

        If tpCurrParallel.Visible Then Me._csModBehav = New CompoundCutsetManager(Me, Me.gridCurrParTerms) : Me._csModBehav.UpdateComponentChecks() : Me._csModBehav.UpdateComponentCellStyles()

    End Sub

    Private Sub tpCurrMofN_VisibleChanged(sender As Object, e As EventArgs) Handles tpCurrMofN.VisibleChanged

        If tpCurrMofN.Visible Then Me._csModBehav = New CompoundCutsetManager(Me, Me.gridCurrMofNTerms) : Me._csModBehav.UpdateComponentChecks() : Me._csModBehav.UpdateComponentCellStyles()

    End Sub

    ''' <summary>
    ''' Opens a non-modal window for the one selected function, or does nothing if none is selected.
    ''' The window gets a fresh UndoStack, so its undo history is separate, but it shares this
    ''' form's change detector and saver.
    ''' </summary>
    Private Sub cmsItemVisMOPEffects_Click(sender As Object, e As EventArgs) Handles cmsItemVisMOPEffects.Click

        Dim selFunc As ModelFunction = GetSelectedModFunc()
        If selFunc Is Nothing Then Return
        Dim frm As New frmVisModelTechOptFuncMOPEffects(selFunc, Nothing, New TMOForm.Utilities(New UndoStack(), Me.MyChangeDetector, Me.myChangeSaver))
        frm.Show()

    End Sub

    Private Sub cmsItemDelPotMofN_Click(sender As Object, e As EventArgs) Handles cmsItemDelPotMofN.Click, btnDelPotMofNs.Click

    End Sub

    Private Sub cmsItemDelCurrMofN_Click(sender As Object, e As EventArgs) Handles cmsItemDelCurrMofN.Click, btnDelCurrMofNs.Click

    End Sub

    Private Sub cmsItemDelPotPar_Click(sender As Object, e As EventArgs) Handles cmsItemDelPotPar.Click, btnDelPotPars.Click

    End Sub

    Private Sub cmsItemDelCurrPar_Click(sender As Object, e As EventArgs) Handles cmsItemDelCurrPar.Click, btnDelCurrPars.Click

    End Sub

    Private Sub cmsItemDelPotSimple_Click(sender As Object, e As EventArgs) Handles cmsItemDelPotSimple.Click, btnDelPotSimples.Click

    End Sub

    Private Sub cmsItemDelCurrSimple_Click(sender As Object, e As EventArgs) Handles cmsItemDelCurrSimple.Click, btnDelCurrSimples.Click

    End Sub

    Private Sub cmsItemDelFunc_Click(sender As Object, e As EventArgs) Handles cmsItemDelFunc.Click, btnDelFuncs.Click

    End Sub

    ''' <summary>
    ''' Every terms-grid menu follows one pattern. Delete and Copy need at least one selected row,
    ''' and the header-copy items need at least one non-fixed row. Labels are pluralised with a
    ''' count: 1 gives "Delete Cutset", 3 gives "Delete Cutsets (3)" and 0 gives "Delete Cutsets
    ''' (0)".
    ''' </summary>
    Private Sub cmsPotMofN_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPotMofN.Opening
        Dim numSel = FlexGrid.UtilFuncs.SelectedRowCount(Me.gridPotMofNTerms, False)
        Me.cmsItemDelPotMofN.Enabled = numSel > 0
        Me.cmsItemCopyPotMofN.Enabled = numSel > 0
        Me.cmsItemPotMofNCopyWithHead.Enabled = Me.gridPotMofNTerms.Rows.Count > Me.gridPotMofNTerms.Rows.Fixed
        Me.cmsItemPotMofNCopyWithoutHead.Enabled = Me.gridPotMofNTerms.Rows.Count > Me.gridPotMofNTerms.Rows.Fixed
        Me.cmsItemDelPotMofN.Text = "Delete Cutset"
        If numSel <> 1 Then Me.cmsItemDelPotMofN.Text &= "s (" & numSel & ")"
        Me.cmsItemCopyPotMofN.Text = "Copy Cutset"
        If numSel <> 1 Then Me.cmsItemCopyPotMofN.Text &= "s (" & numSel & ")"
        ' Create-from-selection depends on the component grid's selection, not on this grid's
        ' selection.
        Me.cmsItemCreatePotMofNFromSel.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridComps, False) > 0
        Dim selCutset = GetSelectedCutset(Of MofNCutset)(Me.gridPotMofNTerms)
        With Me.cmsItemPotMofNShowAllMsgs
            ' Show All Messages is enabled only when a cutset is selected and its model test
            ' result is not empty. The label embeds the cutset's StringID in double quotes.
            .Enabled = Not selCutset Is Nothing AndAlso Not MyModelDataTester.Test(selCutset).IsEmpty
            .Text = "Show All"
            If Not selCutset Is Nothing Then .Text &= " " & Chr(34) & selCutset.StringID & Chr(34)
            .Text &= " Messages"
        End With
    End Sub
    ''' <summary>
    ''' Same rules as the potential M-of-N menu, applied to the potential parallel grid and
    ''' ParallelCutset.
    ''' </summary>
    Private Sub cmsPotPar_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPotPar.Opening
        Dim numSel = FlexGrid.UtilFuncs.SelectedRowCount(Me.gridPotParTerms, False)
        Me.cmsItemDelPotPar.Enabled = numSel > 0
        Me.cmsItemCopyPotPar.Enabled = numSel > 0
        Me.cmsItemPotParCopyWithHead.Enabled = Me.gridPotParTerms.Rows.Count > Me.gridPotParTerms.Rows.Fixed
        Me.cmsItemPotParCopyWithoutHead.Enabled = Me.gridPotParTerms.Rows.Count > Me.gridPotParTerms.Rows.Fixed
        Me.cmsItemDelPotPar.Text = "Delete Cutset"
        If numSel <> 1 Then Me.cmsItemDelPotPar.Text &= "s (" & numSel & ")"
        Me.cmsItemCopyPotPar.Text = "Copy Cutset"
        If numSel <> 1 Then Me.cmsItemCopyPotPar.Text &= "s (" & numSel & ")"
        Me.cmsItemCreatePotParFromSel.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridComps, False) > 0
        Dim selCutset = GetSelectedCutset(Of ParallelCutset)(Me.gridPotParTerms)
        With Me.cmsItemPotParShowAllMsgs
            .Enabled = Not selCutset Is Nothing AndAlso Not MyModelDataTester.Test(selCutset).IsEmpty
            .Text = "Show All"
            If Not selCutset Is Nothing Then .Text &= " " & Chr(34) & selCutset.StringID & Chr(34)
            .Text &= " Messages"
        End With
    End Sub
    ''' <summary>
    ''' Same rules applied to the potential simple grid and SimpleCutset.
    ''' </summary>
    Private Sub cmsPotSimple_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPotSimple.Opening
        Dim numSel = FlexGrid.UtilFuncs.SelectedRowCount(Me.gridPotSimpleTerms, False)
        Me.cmsItemDelPotSimple.Enabled = numSel > 0
        Me.cmsItemCopyPotSimple.Enabled = numSel > 0
        Me.cmsItemPotSimpCopyWithHead.Enabled = Me.gridPotSimpleTerms.Rows.Count > Me.gridPotSimpleTerms.Rows.Fixed
        Me.cmsItemPotSimpCopyWithoutHead.Enabled = Me.gridPotSimpleTerms.Rows.Count > Me.gridPotSimpleTerms.Rows.Fixed
        Me.cmsItemDelPotSimple.Text = "Delete Cutset"
        If numSel <> 1 Then Me.cmsItemDelPotSimple.Text &= "s (" & numSel & ")"
        Me.cmsItemCopyPotSimple.Text = "Copy Cutset"
        If numSel <> 1 Then Me.cmsItemCopyPotSimple.Text &= "s (" & numSel & ")"
        Me.cmsItemCreatePotSimpleFromSel.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridComps, False) > 0
        Dim selCutset = GetSelectedCutset(Of SimpleCutset)(Me.gridPotSimpleTerms)
        With Me.cmsItemPotSimpleShowAllMsgs
            .Enabled = Not selCutset Is Nothing AndAlso Not MyModelDataTester.Test(selCutset).IsEmpty
            .Text = "Show All"
            If Not selCutset Is Nothing Then .Text &= " " & Chr(34) & selCutset.StringID & Chr(34)
            .Text &= " Messages"
        End With
    End Sub
    ''' <summary>
    ''' Same rules applied to the current M-of-N grid.
    ''' </summary>
    Private Sub cmsCurrMofN_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCurrMofN.Opening
        Dim numSel = FlexGrid.UtilFuncs.SelectedRowCount(Me.gridCurrMofNTerms, False)
        Me.cmsItemDelCurrMofN.Enabled = numSel > 0
        Me.cmsItemCopyCurrMofN.Enabled = numSel > 0
        Me.cmsItemCurrMofNCopyWithHead.Enabled = Me.gridCurrMofNTerms.Rows.Count > Me.gridCurrMofNTerms.Rows.Fixed
        Me.cmsItemCurrMofNCopyWithoutHead.Enabled = Me.gridCurrMofNTerms.Rows.Count > Me.gridCurrMofNTerms.Rows.Fixed
        Me.cmsItemDelCurrMofN.Text = "Delete Cutset"
        If numSel <> 1 Then Me.cmsItemDelCurrMofN.Text &= "s (" & numSel & ")"
        Me.cmsItemCopyCurrMofN.Text = "Copy Cutset"
        If numSel <> 1 Then Me.cmsItemCopyCurrMofN.Text &= "s (" & numSel & ")"
        Me.cmsItemCreateCurrMofNFromSel.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridComps, False) > 0
        Dim selCutset = GetSelectedCutset(Of MofNCutset)(Me.gridCurrMofNTerms)
        With Me.cmsItemCurrMofNShowAllMsgs
            .Enabled = Not selCutset Is Nothing AndAlso Not MyModelDataTester.Test(selCutset).IsEmpty
            .Text = "Show All"
            If Not selCutset Is Nothing Then .Text &= " " & Chr(34) & selCutset.StringID & Chr(34)
            .Text &= " Messages"
        End With
    End Sub
    ''' <summary>
    ''' Same rules applied to the current parallel grid.
    ''' </summary>
    Private Sub cmsCurrPar_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCurrPar.Opening
        Dim numSel = FlexGrid.UtilFuncs.SelectedRowCount(Me.gridCurrParTerms, False)
        Me.cmsItemDelCurrPar.Enabled = numSel > 0
        Me.cmsItemCopyCurrPar.Enabled = numSel > 0
        Me.cmsItemCurrParCopyWithHead.Enabled = Me.gridCurrParTerms.Rows.Count > Me.gridCurrParTerms.Rows.Fixed
        Me.cmsItemCurrParCopyWithoutHead.Enabled = Me.gridCurrParTerms.Rows.Count > Me.gridCurrParTerms.Rows.Fixed
        Me.cmsItemDelCurrPar.Text = "Delete Cutset"
        If numSel <> 1 Then Me.cmsItemDelCurrPar.Text &= "s (" & numSel & ")"
        Me.cmsItemCopyCurrPar.Text = "Copy Cutset"
        If numSel <> 1 Then Me.cmsItemCopyCurrPar.Text &= "s (" & numSel & ")"
        Me.cmsItemCreateCurrParFromSel.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridComps, False) > 0
        Dim selCutset = GetSelectedCutset(Of ParallelCutset)(Me.gridCurrParTerms)
        With Me.cmsItemCurrParShowAllMsgs
            .Enabled = Not selCutset Is Nothing AndAlso Not MyModelDataTester.Test(selCutset).IsEmpty
            .Text = "Show All"
            If Not selCutset Is Nothing Then .Text &= " " & Chr(34) & selCutset.StringID & Chr(34)
            .Text &= " Messages"
        End With
    End Sub
    ''' <summary>
    ''' Same rules applied to the current simple grid.
    ''' </summary>
    Private Sub cmsCurrSimple_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCurrSimple.Opening
        Dim numSel = FlexGrid.UtilFuncs.SelectedRowCount(Me.gridCurrSimpleTerms, False)
        Me.cmsItemDelCurrSimple.Enabled = numSel > 0
        Me.cmsItemCopyCurrSimple.Enabled = numSel > 0
        Me.cmsItemCurrSimpCopyWithHead.Enabled = Me.gridCurrSimpleTerms.Rows.Count > Me.gridCurrSimpleTerms.Rows.Fixed
        Me.cmsItemCurrSimpCopyWithoutHead.Enabled = Me.gridCurrSimpleTerms.Rows.Count > Me.gridCurrSimpleTerms.Rows.Fixed
        Me.cmsItemDelCurrSimple.Text = "Delete Cutset"
        If numSel <> 1 Then Me.cmsItemDelCurrSimple.Text &= "s (" & numSel & ")"
        Me.cmsItemCopyCurrSimple.Text = "Copy Cutset"
        If numSel <> 1 Then Me.cmsItemCopyCurrSimple.Text &= "s (" & numSel & ")"
        Me.cmsItemCreateCurrSimpleFromSel.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridComps, False) > 0
        Dim selCutset = GetSelectedCutset(Of SimpleCutset)(Me.gridCurrSimpleTerms)
        With Me.cmsItemCurrSimpleShowAllMsgs
            .Enabled = Not selCutset Is Nothing AndAlso Not MyModelDataTester.Test(selCutset).IsEmpty
            .Text = "Show All"
            If Not selCutset Is Nothing Then .Text &= " " & Chr(34) & selCutset.StringID & Chr(34)
            .Text &= " Messages"
        End With

    End Sub
    ''' <summary>
    ''' The functions menu adds two rules of its own. Visualising MOP effects needs exactly one
    ''' selected row, since it acts on a single function. The Add label shows _num2Add, so a stored
    ''' count of 5 reads "Add Functions (5)".
    ''' </summary>
    Private Sub cmsFuncs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsFuncs.Opening
        Dim numSel = FlexGrid.UtilFuncs.SelectedRowCount(Me.gridFuncs, False)
        Me.cmsItemVisMOPEffects.Enabled = numSel = 1
        Me.cmsItemDelFunc.Enabled = numSel > 0
        Me.cmsItemCopyFunc.Enabled = numSel > 0
        Me.cmsItemFuncCopyWithHead.Enabled = Me.gridFuncs.Rows.Count > Me.gridFuncs.Rows.Fixed
        Me.cmsItemFuncCopyWithoutHead.Enabled = Me.gridFuncs.Rows.Count > Me.gridFuncs.Rows.Fixed
        Me.cmsItemDelFunc.Text = "Delete Function"
        If numSel <> 1 Then Me.cmsItemDelFunc.Text &= "s (" & numSel & ")"
        Me.cmsItemCopyFunc.Text = "Copy Function"
        If numSel <> 1 Then Me.cmsItemCopyFunc.Text &= "s (" & numSel & ")"
        Me.gridFuncs.Focus()
        Me.cmsItemAddFunc.Text = "Add Function"
        If _num2Add <> 1 Then Me.cmsItemAddFunc.Text &= "s (" & _num2Add & ")"
        Dim selFunc = GetSelectedModFunc()
        With Me.cmsItemFuncShowAllMsgs
            .Enabled = Not selFunc Is Nothing AndAlso Not MyModelDataTester.Test(selFunc).IsEmpty
            .Text = "Show All"
            If Not selFunc Is Nothing Then .Text &= " " & Chr(34) & selFunc.StringID & Chr(34)
            .Text &= " Messages"
        End With
    End Sub
    ''' <summary>
    ''' Supplies only the Term_NoBind column, reading Term from the SimpleCutset bound to the
    ''' requested row. Other columns and rows with no cutset are left untouched, so the grid shows
    ''' its default for them.
    ''' </summary>
    Private Sub gridSimpleTerms_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridPotSimpleTerms.GetUnboundValue, gridCurrSimpleTerms.GetUnboundValue
        Dim gridSimpleTerms = DirectCast(sender, C1FlexGrid)
        If gridSimpleTerms.Cols("Term_NoBind").Index <> e.Col Then Return
        Dim comp = GetCutset(Of SimpleCutset)(gridSimpleTerms, e.Row)
        If comp Is Nothing Then Return
        e.Value = comp.Term
    End Sub

    ''' <summary>
    ''' Copying reuses the drop routine as the per-item action, so a duplicated function goes
    ''' through the same path as one dragged onto the grid.
    ''' </summary>
    Private Sub cmsItemCopyFunc_Click(sender As Object, e As EventArgs) Handles cmsItemCopyFunc.Click

        DuplicateItems(Of ModelFunction)(Me.gridFuncs, Sub(f, evt) Me.DropModelFunction(f, evt))

    End Sub

    Private Sub cmsItemCopyCurrSimple_Click(sender As Object, e As EventArgs) Handles cmsItemCopyCurrSimple.Click

        ' Each cutset grid pairs with the drop routine of its own kind and tab. Passing another
        ' tab's routine would copy the items into that other list.
        DuplicateItems(Of SimpleCutset)(Me.gridCurrSimpleTerms, Sub(d, evt) Me.DropCurrSimpleTerm(d, evt))

    End Sub

    Private Sub cmsItemCopyPotSimple_Click(sender As Object, e As EventArgs) Handles cmsItemCopyPotSimple.Click

        DuplicateItems(Of SimpleCutset)(Me.gridPotSimpleTerms, Sub(d, evt) Me.DropPotSimpleTerm(d, evt))

    End Sub

    Private Sub cmsItemCopyCurrPar_Click(sender As Object, e As EventArgs) Handles cmsItemCopyCurrPar.Click

        DuplicateItems(Of ParallelCutset)(Me.gridCurrParTerms, Sub(d, evt) Me.DropCurrParTerm(d, evt))

    End Sub

    Private Sub cmsItemCopyPotPar_Click(sender As Object, e As EventArgs) Handles cmsItemCopyPotPar.Click

        DuplicateItems(Of ParallelCutset)(Me.gridPotParTerms, Sub(d, evt) Me.DropPotParTerm(d, evt))

    End Sub

    Private Sub cmsItemCopyCurrMofN_Click(sender As Object, e As EventArgs) Handles cmsItemCopyCurrMofN.Click

        DuplicateItems(Of MofNCutset)(Me.gridCurrMofNTerms, Sub(d, evt) Me.DropCurrMofNTerm(d, evt))

    End Sub

    Private Sub cmsItemCopyPotMofN_Click(sender As Object, e As EventArgs) Handles cmsItemCopyPotMofN.Click

        DuplicateItems(Of MofNCutset)(Me.gridPotMofNTerms, Sub(d, evt) Me.DropPotMofNTerm(d, evt))

    End Sub
    Private Sub DropCurrSimpleTerm(ByVal dropped As SimpleCutset, ByVal effect As DragDropEffects)

    End Sub
    ''' <summary>
    ''' Takes one SimpleCutset out of the drag data and passes it with the source's AllowedEffect to
    ''' the current simple drop routine. As with DropSingleModFunc, the caller must have checked
    ''' that the format is present.
    ''' </summary>
    Private Sub DropSingleCurrSimple(ByVal e As DragEventArgs)
        Dim currSimpT As Type = GetType(SimpleCutset)
        DropCurrSimpleTerm(DirectCast(e.Data.GetData(currSimpT), SimpleCutset), e.AllowedEffect)
    End Sub
End Class
