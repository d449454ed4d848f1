' Drives the right-click menus and the copy and drag-drop behaviour for the function grid and the
' cutset term grids on this form. Each menu's Opening handler sets its items from the live grid
' state just before it shows: the selection count, the row count beyond the fixed header rows, the
' selection in the two source function grids, and the result of MySOSDataTester.Test on the
' selected item. Each Copy item hands its grid and a per-item drop callback to DuplicateItems, and
' the drag-drop handlers feed dropped cutsets to those same callbacks. A drag takes a set order of
' calls: Ctrl KeyDown calls EnterDragMode, a MouseDown while _inDragMode is set starts a Copy
' drag, DragOver accepts one cutset or a LinkedList of cutsets, DragDrop sends the data to the
' single or multiple path, and Ctrl KeyUp calls ExitDragMode. The Delete key resets the shared
' _opProg tracker and the general progress bar to the number of selected rows.
#Region " Imports "

Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid

Imports System.ComponentModel

#End Region

Partial Public Class frmEditSOSFunctionEquations
    Inherits TMOSOSForm

    ''' <summary>
    ''' Responds to an opening of the popup menu to be active for the potential parallel component terms
    ''' </summary>
    Private Sub cmsPotPar_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPotPar.Opening

        ' Every Opening handler counts selected rows with False as the second argument, while the
        ' Delete-key handlers below pass True; this count gates the selection items and sets their
        ' plural labels.
        Dim numSel As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotParTerms, False)

        ' Delete and copy act on the selected rows, so they stay disabled until at least one row
        ' is selected.
        cmsItemDelPotPar.Enabled = numSel > 0
        cmsItemCopyPotPar.Enabled = numSel > 0
        ' The two clipboard items depend on the row count, not the selection: with Rows.Fixed 1, a
        ' grid with Rows.Count 3 enables them and a grid with Rows.Count 1 (header only) does not.
        cmsItemPotParCopyWithHead.Enabled = gridPotParTerms.Rows.Count > gridPotParTerms.Rows.Fixed
        cmsItemPotParCopyWithoutHead.Enabled = gridPotParTerms.Rows.Count > gridPotParTerms.Rows.Fixed

        ' The label is reset to its singular form on each opening before the suffix is appended;
        ' without the reset, += would pile suffixes up across openings. numSel 1 gives "Delete
        ' Cutset", numSel 4 gives "Delete Cutsets (4)", and 0 gives "Delete Cutsets (0)" on a
        ' disabled item.
        cmsItemDelPotPar.Text = "Delete Cutset"
        If numSel <> 1 Then cmsItemDelPotPar.Text += "s (" & numSel & ")"

        ' Copy uses the same plural rule as Delete, so both labels always show the same count.
        cmsItemCopyPotPar.Text = "Copy Cutset"
        If numSel <> 1 Then cmsItemCopyPotPar.Text += "s (" & numSel & ")"

        ' Building a term from a selection needs a row selected in gridSubEchFuncs or
        ' gridModFuncs, and GetSelectedFunc must also return a function; if either condition
        ' fails, the item is disabled.
        cmsItemCreatePotParFromSel.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridModFuncs, False) > 0) AndAlso GetSelectedFunc() IsNot Nothing

        ' GetSelectedCutset is typed to the class this grid holds. When it returns Nothing, the
        ' Show All item is disabled and its label carries no ID.
        Dim cutsetToStats As ParallelCutset = GetSelectedCutset(Of ParallelCutset)(gridPotParTerms)
        With cmsItemPotParShowAllMsgs
            ' The test runs again on each opening. The item is enabled only when the result is not
            ' empty, so a selected cutset with an empty test result cannot show its messages.
            .Enabled = cutsetToStats IsNot Nothing AndAlso Not (MySOSDataTester.Test(cutsetToStats)).IsEmpty
            .Text = "Show All"
            ' The label is built in three steps: a selection with StringID abc reads Show All
            ' "abc" Messages, and no selection reads Show All Messages.
            If cutsetToStats IsNot Nothing Then _
                .Text += " """ & cutsetToStats.StringID & """"
            .Text += " Messages"
        End With

    End Sub

    ''' <summary>
    ''' Responds to an opening of the popup menu to be active for the potential simple component terms
    ''' </summary>
    Private Sub cmsPotSimple_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPotSimple.Opening
        ' Follows the same rules as the potential parallel menu, applied to gridPotSimpleTerms and
        ' typed as SimpleCutset.
        Dim numSel As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotSimpleTerms, False)

        cmsItemDelPotSimple.Enabled = numSel > 0
        cmsItemCopyPotSimple.Enabled = numSel > 0
        ' Clipboard items again need at least one row below the fixed rows of gridPotSimpleTerms,
        ' whatever is selected.
        cmsItemPotSimpCopyWithHead.Enabled = gridPotSimpleTerms.Rows.Count > gridPotSimpleTerms.Rows.Fixed
        cmsItemPotSimpCopyWithoutHead.Enabled = gridPotSimpleTerms.Rows.Count > gridPotSimpleTerms.Rows.Fixed

        cmsItemDelPotSimple.Text = "Delete Cutset"
        If numSel <> 1 Then cmsItemDelPotSimple.Text += "s (" & numSel & ")"

        cmsItemCopyPotSimple.Text = "Copy Cutset"
        If numSel <> 1 Then cmsItemCopyPotSimple.Text += "s (" & numSel & ")"

        ' The five term menus use the same condition, so their create-from-selection items are
        ' always enabled or disabled together for a given state of the two source grids and the
        ' selected function.
        cmsItemCreatePotSimpleFromSel.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridModFuncs, False) > 0) AndAlso GetSelectedFunc() IsNot Nothing

        Dim cutsetToStats As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(gridPotSimpleTerms)
        With cmsItemPotSimpleShowAllMsgs
            ' Enablement depends only on the test result being non-empty, so the label can show an
            ' ID while the item is still disabled.
            .Enabled = cutsetToStats IsNot Nothing AndAlso Not (MySOSDataTester.Test(cutsetToStats)).IsEmpty
            .Text = "Show All"
            If cutsetToStats IsNot Nothing Then _
                .Text += " """ & cutsetToStats.StringID & """"
            .Text += " Messages"
        End With

    End Sub

    ''' <summary>
    ''' Responds to an opening of the popup menu to be active for the current M of N component terms
    ''' </summary>
    Private Sub cmsCurrMofN_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCurrMofN.Opening

        ' The M of N menu has the same layout, with its items tied to gridCurrMofNTerms and its
        ' Show All item typed as MofNCutset.
        Dim numSel As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrMofNTerms, False)

        cmsItemDelCurrMofN.Enabled = numSel > 0
        cmsItemCopyCurrMofN.Enabled = numSel > 0
        cmsItemCurrMofNCopyWithHead.Enabled = gridCurrMofNTerms.Rows.Count > gridCurrMofNTerms.Rows.Fixed
        cmsItemCurrMofNCopyWithoutHead.Enabled = gridCurrMofNTerms.Rows.Count > gridCurrMofNTerms.Rows.Fixed

        cmsItemDelCurrMofN.Text = "Delete Cutset"
        If numSel <> 1 Then cmsItemDelCurrMofN.Text += "s (" & numSel & ")"

        cmsItemCopyCurrMofN.Text = "Copy Cutset"
        If numSel <> 1 Then cmsItemCopyCurrMofN.Text += "s (" & numSel & ")"

        cmsItemCreateCurrMofNFromSel.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridModFuncs, False) > 0) AndAlso GetSelectedFunc() IsNot Nothing

        ' A selection that is not an MofNCutset is expected to come back as Nothing from the typed
        ' lookup, which then disables Show All.
        Dim cutsetToStats As MofNCutset = GetSelectedCutset(Of MofNCutset)(gridCurrMofNTerms)
        With cmsItemCurrMofNShowAllMsgs
            .Enabled = cutsetToStats IsNot Nothing AndAlso Not (MySOSDataTester.Test(cutsetToStats)).IsEmpty
            .Text = "Show All"
            If cutsetToStats IsNot Nothing Then _
                .Text += " """ & cutsetToStats.StringID & """"
            .Text += " Messages"
        End With

    End Sub

    ''' <summary>
    ''' Responds to an opening of the popup menu to be active for the current parallel component terms
    ''' </summary>
    Private Sub cmsCurrPar_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCurrPar.Opening

        ' The current parallel menu reuses the potential parallel logic on gridCurrParTerms; both
        ' use ParallelCutset for the Show All lookup.
        Dim numSel As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrParTerms, False)

        cmsItemDelCurrPar.Enabled = numSel > 0
        cmsItemCopyCurrPar.Enabled = numSel > 0
        cmsItemCurrParCopyWithHead.Enabled = gridCurrParTerms.Rows.Count > gridCurrParTerms.Rows.Fixed
        cmsItemCurrParCopyWithoutHead.Enabled = gridCurrParTerms.Rows.Count > gridCurrParTerms.Rows.Fixed

        cmsItemDelCurrPar.Text = "Delete Cutset"
        If numSel <> 1 Then cmsItemDelCurrPar.Text += "s (" & numSel & ")"

        cmsItemCopyCurrPar.Text = "Copy Cutset"
        If numSel <> 1 Then cmsItemCopyCurrPar.Text += "s (" & numSel & ")"

        cmsItemCreateCurrParFromSel.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridModFuncs, False) > 0) AndAlso GetSelectedFunc() IsNot Nothing

        Dim cutsetToStats As ParallelCutset = GetSelectedCutset(Of ParallelCutset)(gridCurrParTerms)
        With cmsItemCurrParShowAllMsgs
            .Enabled = cutsetToStats IsNot Nothing AndAlso Not (MySOSDataTester.Test(cutsetToStats)).IsEmpty
            .Text = "Show All"
            If cutsetToStats IsNot Nothing Then _
                .Text += " """ & cutsetToStats.StringID & """"
            .Text += " Messages"
        End With

    End Sub

    ''' <summary>
    ''' Responds to an opening of the popup menu to be active for the current simple component terms
    ''' </summary>
    Private Sub cmsCurrSimple_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCurrSimple.Opening

        ' The current simple menu mirrors the potential simple one, reading gridCurrSimpleTerms
        ' instead.
        Dim numSel As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrSimpleTerms, False)

        cmsItemDelCurrSimple.Enabled = numSel > 0
        cmsItemCopyCurrSimple.Enabled = numSel > 0
        cmsItemCurrSimpCopyWithHead.Enabled = gridCurrSimpleTerms.Rows.Count > gridCurrSimpleTerms.Rows.Fixed
        cmsItemCurrSimpCopyWithoutHead.Enabled = gridCurrSimpleTerms.Rows.Count > gridCurrSimpleTerms.Rows.Fixed

        cmsItemDelCurrSimple.Text = "Delete Cutset"
        If numSel <> 1 Then cmsItemDelCurrSimple.Text += "s (" & numSel & ")"

        cmsItemCopyCurrSimple.Text = "Copy Cutset"
        If numSel <> 1 Then cmsItemCopyCurrSimple.Text += "s (" & numSel & ")"

        cmsItemCreateCurrSimpleFromSel.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridSubEchFuncs, False) > 0 OrElse C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridModFuncs, False) > 0) AndAlso GetSelectedFunc() IsNot Nothing

        Dim cutsetToStats As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(gridCurrSimpleTerms)
        With cmsItemCurrSimpleShowAllMsgs
            .Enabled = cutsetToStats IsNot Nothing AndAlso Not (MySOSDataTester.Test(cutsetToStats)).IsEmpty
            .Text = "Show All"
            If cutsetToStats IsNot Nothing Then _
                .Text += " """ & cutsetToStats.StringID & """"
            .Text += " Messages"
        End With

    End Sub

    ''' <summary>
    ''' Responds to an opening of the popup menu to be active for the function terms
    ''' </summary>
    Private Sub cmsFuncs_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsFuncs.Opening

        ' The function menu counts selected rows in gridFuncs; besides delete and copy, this count
        ' also gates the MOP effects item.
        Dim numSel As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False)

        ' The MOP effects item needs exactly one selected function; zero or several disable it.
        cmsItemVisMOPEffects.Enabled = (numSel = 1)
        cmsItemDelFunc.Enabled = (numSel > 0)
        cmsItemCopyFunc.Enabled = numSel > 0
        ' As in the term menus, exporting with or without headers needs at least one non-fixed row
        ' in gridFuncs.
        cmsItemFuncCopyWithHead.Enabled = gridFuncs.Rows.Count > gridFuncs.Rows.Fixed
        cmsItemFuncCopyWithoutHead.Enabled = gridFuncs.Rows.Count > gridFuncs.Rows.Fixed

        cmsItemDelFunc.Text = "Delete Function"
        If numSel <> 1 Then cmsItemDelFunc.Text += "s (" & numSel & ")"

        cmsItemCopyFunc.Text = "Copy Function"
        If numSel <> 1 Then cmsItemCopyFunc.Text += "s (" & numSel & ")"

        gridFuncs.Focus()
        cmsItemAddFunc.Text = "Add Function"
        ' The Add count comes from the _num2Add field, not from the selection: _num2Add 5 gives
        ' "Add Functions (5)" and 1 gives "Add Function".
        If _num2Add <> 1 Then cmsItemAddFunc.Text += "s (" & _num2Add & ")"

        ' The same GetSelectedFunc call also gates create-from-selection in every term menu, so
        ' one selected function affects both this label and those items.
        Dim funcToStats As SOSFunction = GetSelectedFunc()
        With cmsItemFuncShowAllMsgs
            ' Show All is enabled only when a function is selected and its test result is
            ' non-empty; the label then quotes its StringID.
            .Enabled = funcToStats IsNot Nothing AndAlso Not (MySOSDataTester.Test(funcToStats)).IsEmpty
            .Text = "Show All"
            If funcToStats IsNot Nothing Then _
                .Text += " """ & funcToStats.StringID & """"
            .Text += " Messages"
        End With

    End Sub

#Region " Copy Methods "

    ''' <summary>
    ''' Copies all of the selected functions and adding them to the current list of functions
    ''' </summary>
    Private Sub cmsItemCopyFunc_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyFunc.Click

        ' Functions are duplicated through DuplicateItems, with DropSOSFunction as the per-item
        ' callback that adds each copy to the list.
        DuplicateItems(Of SOSFunction)(gridFuncs, AddressOf DropSOSFunction)

    End Sub

    ''' <summary>
    ''' Copies all of the selected cutset terms for the current simple and adds them to the list of current simple terms
    ''' </summary>
    Private Sub cmsItemCopyCurrSimple_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyCurrSimple.Click

        ' The callback passed here is the same DropCurrSimpleTerm that both drag-drop paths call,
        ' so copying and dropping add terms by one route; changing that method changes both.
        DuplicateItems(Of SimpleCutset)(gridCurrSimpleTerms, AddressOf DropCurrSimpleTerm)

    End Sub

    ''' <summary>
    ''' Copies all of the selected cutset terms for the potential simple and adds them to the list of potential simple terms
    ''' </summary>
    Private Sub cmsItemCopyPotSimple_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyPotSimple.Click

        ' Potential simple copies go through DropPotSimpleTerm, the same target the potential
        ' simple drop handlers use.
        DuplicateItems(Of SimpleCutset)(gridPotSimpleTerms, AddressOf DropPotSimpleTerm)

    End Sub

    ''' <summary>
    ''' Copies all of the selected cutset terms for the current parallel and adds them to the list of current parallel terms
    ''' </summary>
    Private Sub cmsItemCopyCurrPar_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyCurrPar.Click

        ' Current parallel copies share DropCurrParTerm with the current parallel drop handlers.
        DuplicateItems(Of ParallelCutset)(gridCurrParTerms, AddressOf DropCurrParTerm)

    End Sub

    ''' <summary>
    ''' Copies all of the selected cutset terms for the potential parallel and adds them to the list of potential parallel terms
    ''' </summary>
    Private Sub cmsItemCopyPotPar_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyPotPar.Click

        ' Potential parallel copies share DropPotParTerm with the potential parallel drop
        ' handlers.
        DuplicateItems(Of ParallelCutset)(gridPotParTerms, AddressOf DropPotParTerm)

    End Sub

    ''' <summary>
    ''' Copies all of the selected cutset terms for the current M of N and adds them to the list of current M of N terms
    ''' </summary>
    Private Sub cmsItemCopyCurrMofN_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyCurrMofN.Click

        ' Current M of N copies share DropCurrMofNTerm with DropSingleCurrMofN.
        DuplicateItems(Of MofNCutset)(gridCurrMofNTerms, AddressOf DropCurrMofNTerm)

    End Sub

    ''' <summary>
    ''' Copies all of the selected cutset terms for the potential M of N and adds them to the list of potential M of N terms
    ''' </summary>
    Private Sub cmsItemCopyPotMofN_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyPotMofN.Click
        ' Potential M of N copying works on gridPotMofNTerms with DropPotMofNTerm as its callback.
        DuplicateItems(Of MofNCutset)(gridPotMofNTerms, AddressOf DropPotMofNTerm)
    End Sub

#End Region

#Region " Drag-Drop Methods "

    ''' <summary>
    ''' Per-item target for current simple terms, called by the Copy menu through DuplicateItems and
    ''' by both drop paths below; on a drop, effect receives the drag's AllowedEffect, not the
    ''' Effect set in DragOver.
    ''' </summary>
    Private Sub DropCurrSimpleTerm(dropped As SimpleCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Handles data holding one SimpleCutset, read back under the same type key that
    ''' gridCurrSimpleTerms_DragDrop tested for.
    ''' </summary>
    Private Sub DropSingleCurrSimple(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim simpleType As Type = GetType(SimpleCutset)
        DropCurrSimpleTerm(CType(e.Data.GetData(simpleType), SimpleCutset), e.AllowedEffect)

    End Sub

    ''' <summary>
    ''' Handles data stored as a LinkedList of SimpleCutset and passes each element to
    ''' DropCurrSimpleTerm in list order with the same AllowedEffect; an empty list passes nothing.
    ''' </summary>
    Private Sub DropMultipleCurrSimple(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim cutsetsToDrop As Common.Collections.LinkedList(Of SimpleCutset) = CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of SimpleCutset))), Common.Collections.LinkedList(Of SimpleCutset))
        For Each cutset As SimpleCutset In cutsetsToDrop
            DropCurrSimpleTerm(cutset, e.AllowedEffect)
        Next

    End Sub

    ''' <summary>
    ''' The single-cutset format is tested first, so data offering both a SimpleCutset and a list
    ''' drops only the single one; data in neither format is ignored.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridCurrSimpleTerms.DragDrop

        Dim linkedListSimpleType As Type = GetType(Common.Collections.LinkedList(Of SimpleCutset))
        Dim simpleType As Type = GetType(SimpleCutset)

        If e.Data.GetDataPresent(simpleType) Then
            DropSingleCurrSimple(e)
        ElseIf e.Data.GetDataPresent(linkedListSimpleType) Then
            DropMultipleCurrSimple(e)
        End If

    End Sub

    ''' <summary>
    ''' DragOver accepts either format and offers only Copy, matching the Copy effect that MouseDown
    ''' starts drags with; any other data gets None, so it cannot be dropped here.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridCurrSimpleTerms.DragOver

        Dim linkedListSimpleType As Type = GetType(Common.Collections.LinkedList(Of SimpleCutset))
        Dim simpleType As Type = GetType(SimpleCutset)

        If (e.Data.GetDataPresent(linkedListSimpleType) OrElse e.Data.GetDataPresent(simpleType)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Pressing Ctrl puts this grid into drag mode; the drag itself starts only on the next
    ''' MouseDown while _inDragMode is set.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridCurrSimpleTerms.KeyDown

        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(gridCurrSimpleTerms)
        End If

        ' On Delete, the selected rows are counted, passing True unlike the menu handlers, and
        ' both _opProg and the general progress bar are reset to that count under the caption
        ' Deleting.
        If e.KeyCode = Keys.Delete Then
            Dim numSelected As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrSimpleTerms, True)
            _opProg.Reset(numSelected, 0)
            ResetGeneralProgressBar(numSelected, 0, 0, True, 0, "Deleting")
        End If

    End Sub

    ''' <summary>
    ''' Releasing Ctrl leaves drag mode, so a click after the key is up no longer starts a drag.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridCurrSimpleTerms.KeyUp

        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(gridCurrSimpleTerms)
        End If

    End Sub

    ''' <summary>
    ''' A mouse press while _inDragMode is set starts a Copy drag that carries the grid's selected
    ''' bound SimpleCutset items; without drag mode this handler does nothing.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridCurrSimpleTerms.MouseDown

        If _inDragMode Then
            gridCurrSimpleTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SimpleCutset)(gridCurrSimpleTerms, True), DragDropEffects.Copy)
        End If

    End Sub

    ''' <summary>
    ''' Per-item target for potential simple terms, shared by the Copy menu and the two drop paths
    ''' below.
    ''' </summary>
    Private Sub DropPotSimpleTerm(dropped As SimpleCutset, effect As DragDropEffects)

    End Sub


    ''' <summary>
    ''' Reads one SimpleCutset from the drag data and passes it on with the drag's AllowedEffect.
    ''' </summary>
    Private Sub DropSinglePotSimple(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim simpleType As Type = GetType(SimpleCutset)
        DropPotSimpleTerm(CType(e.Data.GetData(simpleType), SimpleCutset), e.AllowedEffect)

    End Sub

    ''' <summary>
    ''' Passes each SimpleCutset in the dropped list to DropPotSimpleTerm in order.
    ''' </summary>
    Private Sub DropMultiplePotSimple(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim cutsetsToDrop As Common.Collections.LinkedList(Of SimpleCutset) = CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of SimpleCutset))), Common.Collections.LinkedList(Of SimpleCutset))
        For Each cutset As SimpleCutset In cutsetsToDrop
            DropPotSimpleTerm(cutset, e.AllowedEffect)
        Next

    End Sub

    ''' <summary>
    ''' As for current simple terms, a single SimpleCutset takes priority over a list when both are
    ''' present.
    ''' </summary>
    Private Sub gridPotSimpleTerms_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridPotSimpleTerms.DragDrop

        Dim linkedListSimpleType As Type = GetType(Common.Collections.LinkedList(Of SimpleCutset))
        Dim simpleType As Type = GetType(SimpleCutset)

        If e.Data.GetDataPresent(simpleType) Then
            DropSinglePotSimple(e)
        ElseIf e.Data.GetDataPresent(linkedListSimpleType) Then
            DropMultiplePotSimple(e)
        End If

    End Sub

    ''' <summary>
    ''' Accepts a single SimpleCutset or a list of them as Copy; everything else is refused with
    ''' None.
    ''' </summary>
    Private Sub gridPotSimpleTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridPotSimpleTerms.DragOver

        Dim linkedListSimpleType As Type = GetType(Common.Collections.LinkedList(Of SimpleCutset))
        Dim simpleType As Type = GetType(SimpleCutset)

        If (e.Data.GetDataPresent(linkedListSimpleType) OrElse e.Data.GetDataPresent(simpleType)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Ctrl starts drag mode on gridPotSimpleTerms; Delete resets both progress trackers to the
    ''' number of selected rows before deleting.
    ''' </summary>
    Private Sub gridPotSimpleTerms_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridPotSimpleTerms.KeyDown

        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(gridPotSimpleTerms)
        End If

        If e.KeyCode = Keys.Delete Then
            Dim numSelected As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotSimpleTerms, True)
            _opProg.Reset(numSelected, 0)
            ResetGeneralProgressBar(numSelected, 0, 0, True, 0, "Deleting")
        End If

    End Sub

    ''' <summary>
    ''' Ctrl release ends drag mode for this grid.
    ''' </summary>
    Private Sub gridPotSimpleTerms_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridPotSimpleTerms.KeyUp

        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(gridPotSimpleTerms)
        End If

    End Sub

    ''' <summary>
    ''' Drags the selected bound SimpleCutset rows of this grid as a Copy, but only while drag mode
    ''' is on.
    ''' </summary>
    Private Sub gridPotSimpleTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridPotSimpleTerms.MouseDown

        If _inDragMode Then
            gridPotSimpleTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SimpleCutset)(gridPotSimpleTerms, True), DragDropEffects.Copy)
        End If

    End Sub

    ''' <summary>
    ''' Per-item target for current parallel terms, reached from the Copy menu and from both
    ''' parallel drop paths.
    ''' </summary>
    Private Sub DropCurrParTerm(dropped As ParallelCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Reads one ParallelCutset from the drag data under the type key that the DragDrop handler
    ''' checked.
    ''' </summary>
    Private Sub DropSingleCurrParallel(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim parallelType As Type = GetType(ParallelCutset)
        DropCurrParTerm(CType(e.Data.GetData(parallelType), ParallelCutset), e.AllowedEffect)

    End Sub

    ''' <summary>
    ''' Passes each ParallelCutset in the dropped list to DropCurrParTerm with the drag's
    ''' AllowedEffect.
    ''' </summary>
    Private Sub DropMultipleCurrParallel(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim cutsetsToDrop As Common.Collections.LinkedList(Of ParallelCutset) = CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of ParallelCutset))), Common.Collections.LinkedList(Of ParallelCutset))
        For Each cutset As ParallelCutset In cutsetsToDrop
            DropCurrParTerm(cutset, e.AllowedEffect)
        Next

    End Sub

    ''' <summary>
    ''' Checks for a single ParallelCutset before a list, so the single item wins when the data
    ''' offers both.
    ''' </summary>
    Private Sub gridCurrParTerms_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridCurrParTerms.DragDrop

        Dim linkedListParallelType As Type = GetType(Common.Collections.LinkedList(Of ParallelCutset))
        Dim parallelType As Type = GetType(ParallelCutset)

        If e.Data.GetDataPresent(parallelType) Then
            DropSingleCurrParallel(e)
        ElseIf e.Data.GetDataPresent(linkedListParallelType) Then
            DropMultipleCurrParallel(e)
        End If

    End Sub

    ''' <summary>
    ''' Only ParallelCutset data, single or in a list, gets the Copy effect over this grid.
    ''' </summary>
    Private Sub gridCurrParTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridCurrParTerms.DragOver

        Dim linkedListParallelType As Type = GetType(Common.Collections.LinkedList(Of ParallelCutset))
        Dim parallelType As Type = GetType(ParallelCutset)

        If (e.Data.GetDataPresent(linkedListParallelType) OrElse e.Data.GetDataPresent(parallelType)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode; Delete sizes _opProg and the general progress bar to the selected row
    ''' count.
    ''' </summary>
    Private Sub gridCurrParTerms_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridCurrParTerms.KeyDown

        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(gridCurrParTerms)
        End If

        If e.KeyCode = Keys.Delete Then
            Dim numSelected As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrParTerms, True)
            _opProg.Reset(numSelected, 0)
            ResetGeneralProgressBar(numSelected, 0, 0, True, 0, "Deleting")
        End If

    End Sub

    ''' <summary>
    ''' Drag mode for gridCurrParTerms lasts only while Ctrl is held.
    ''' </summary>
    Private Sub gridCurrParTerms_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridCurrParTerms.KeyUp

        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(gridCurrParTerms)
        End If

    End Sub

    ''' <summary>
    ''' While in drag mode, a mouse press starts a Copy drag of the selected ParallelCutset rows.
    ''' </summary>
    Private Sub gridCurrParTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridCurrParTerms.MouseDown

        If _inDragMode Then
            gridCurrParTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ParallelCutset)(gridCurrParTerms, True), DragDropEffects.Copy)
        End If

    End Sub

    ''' <summary>
    ''' Per-item target for potential parallel terms, used by the Copy menu and by the drop paths
    ''' that follow.
    ''' </summary>
    Private Sub DropPotParTerm(dropped As ParallelCutset, effect As DragDropEffects)

    End Sub


    ''' <summary>
    ''' Unpacks one ParallelCutset and passes it on with the drag's AllowedEffect.
    ''' </summary>
    Private Sub DropSinglePotParallel(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim parallelType As Type = GetType(ParallelCutset)
        DropPotParTerm(CType(e.Data.GetData(parallelType), ParallelCutset), e.AllowedEffect)

    End Sub

    ''' <summary>
    ''' Passes each ParallelCutset in the dropped list to DropPotParTerm in list order.
    ''' </summary>
    Private Sub DropMultiplePotParallel(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim cutsetsToDrop As Common.Collections.LinkedList(Of ParallelCutset) = CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of ParallelCutset))), Common.Collections.LinkedList(Of ParallelCutset))
        For Each cutset As ParallelCutset In cutsetsToDrop
            DropPotParTerm(cutset, e.AllowedEffect)
        Next

    End Sub

    ''' <summary>
    ''' A single ParallelCutset is handled in preference to a list; data in neither format is
    ''' ignored.
    ''' </summary>
    Private Sub gridPotParTerms_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridPotParTerms.DragDrop

        Dim linkedListParallelType As Type = GetType(Common.Collections.LinkedList(Of ParallelCutset))
        Dim parallelType As Type = GetType(ParallelCutset)

        If e.Data.GetDataPresent(parallelType) Then
            DropSinglePotParallel(e)
        ElseIf e.Data.GetDataPresent(linkedListParallelType) Then
            DropMultiplePotParallel(e)
        End If

    End Sub

    ''' <summary>
    ''' Accepts ParallelCutset data, single or in a list, as Copy; anything else gets None.
    ''' </summary>
    Private Sub gridPotParTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridPotParTerms.DragOver

        Dim linkedListParallelType As Type = GetType(Common.Collections.LinkedList(Of ParallelCutset))
        Dim parallelType As Type = GetType(ParallelCutset)

        If (e.Data.GetDataPresent(linkedListParallelType) OrElse e.Data.GetDataPresent(parallelType)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode for gridPotParTerms; Delete resets both progress trackers to the
    ''' selected row count.
    ''' </summary>
    Private Sub gridPotParTerms_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridPotParTerms.KeyDown

        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(gridPotParTerms)
        End If

        If e.KeyCode = Keys.Delete Then
            Dim numSelected As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotParTerms, True)
            _opProg.Reset(numSelected, 0)
            ResetGeneralProgressBar(numSelected, 0, 0, True, 0, "Deleting")
        End If

    End Sub

    ''' <summary>
    ''' Releasing Ctrl ends drag mode for this grid.
    ''' </summary>
    Private Sub gridPotParTerms_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridPotParTerms.KeyUp

        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(gridPotParTerms)
        End If

    End Sub

    ''' <summary>
    ''' Starts a Copy drag of the selected bound ParallelCutset rows only while _inDragMode is set.
    ''' </summary>
    Private Sub gridPotParTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridPotParTerms.MouseDown

        If _inDragMode Then
            gridPotParTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ParallelCutset)(gridPotParTerms, True), DragDropEffects.Copy)
        End If

    End Sub

    ''' <summary>
    ''' Per-item target for current M of N terms; the Copy menu reaches it through DuplicateItems
    ''' and DropSingleCurrMofN calls it directly.
    ''' </summary>
    Private Sub DropCurrMofNTerm(dropped As MofNCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Reads one MofNCutset from the drag data and passes it to DropCurrMofNTerm with the drag's
    ''' AllowedEffect.
    ''' </summary>
    Private Sub DropSingleCurrMofN(ByVal e As System.Windows.Forms.DragEventArgs)

        Dim mof_n_Type As Type = GetType(MofNCutset)
        DropCurrMofNTerm(CType(e.Data.GetData(mof_n_Type), MofNCutset), e.AllowedEffect)

    End Sub

#End Region

End Class
