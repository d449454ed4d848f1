Imports C1.Win.C1Input
Imports C1Common.FlexGrid

Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI

''' <summary>
''' Grid editor for a microgrid's transformers. Specifications, failure modes and fragility curves
''' are edited in drop-downs bound to the grid columns.
''' </summary>
Public Class frmTransformers
    Inherits MDTMicrogridForm


#Region " Data Tester class "

    ''' <summary>
    ''' Tests to make sure transformers in grid are ok.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' The microgrid containing the transformers.
        ''' </summary>
        Private ReadOnly _mg As Microgrid

        ''' <summary>
        ''' Tests the given entry.
        ''' </summary>
        ''' <param name="entry"></param>
        ''' <param name="mgr"></param>
        ''' <returns></returns>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' The overload with a manager runs error tests, and the overload without it runs to-do
            ' tests.
            Return ErrorTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Runs a series of error tests on the given entry.
        ''' </summary>
        ''' <param name="entry"></param>
        ''' <returns></returns>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            ' "gridTransformers" and "FailModes" must match the grid and column names in the form.
            ' The fail-mode test is passed separately from the rest.
            Return ErrorTestUnreliables(entry, mg.Transformers, "gridTransformers", AddressOf TestTransNoFailModes,
                                        Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Tests all aspects of the transformer except for fail modes.
        ''' </summary>
        ''' <param name="t"></param>
        ''' <returns></returns>
        Protected Shared Function TestTransNoFailModes(t As Transformer) As Log
            ' Checks everything but failure modes, which ErrorTest handles through the "FailModes"
            ' column.
            Dim result = New Log

            result.AddEntry(t.CheckNotes())

            result.AddEntry(t.CheckStringID())

            ' These two checks add their entries straight into result, rather than returning a
            ' log.
            t.CheckHasFailureModes(result)
            t.CheckHasSpecifications(result)

            Return result
        End Function

        ''' <summary>
        ''' Tests given transformer.
        ''' </summary>
        ''' <param name="t"> what to test </param>
        ''' <returns></returns>
        Public Shared Function Test(t As Transformer) As Log
            ' Used as the per-row test when row error icons are refreshed.
            Return t.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' Responds to a tasklist entry being selected.
        ''' </summary>
        ''' <param name="entry">The entry that was selected.</param>
        ''' <returns></returns>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Tests to be sure that the correct tasks show up for each line.
        ''' </summary>
        ''' <param name="entry"></param>
        ''' <returns></returns>
        Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            ' Marks rows and the "FailModes" column that have open to-do items.
            Return TaskTestUnreliables(entry, mg.Transformers, "gridTransformers", Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Checks whether this transformer has a to do item associated with it.
        ''' </summary>
        ''' <param name="t"> The given transformer.</param>
        ''' <returns>A log of possible error.</returns>
        Public Shared Function TaskTest(t As Transformer) As Log
            ' Reports to-do items found in the transformer's notes.
            Return t.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' Creates a new data tester
        ''' </summary>
        ''' <param name="mg"></param>
        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub

    End Class

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a new transformer editor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new transformer editor for the given microgrid.
    ''' </summary>
    ''' <param name="mg"></param>
    Public Sub New(mg As Microgrid)
        MyBase.New(mg)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new transformer editor with the given parent.
    ''' </summary>
    ''' <param name="parent"></param>
    Public Sub New(parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new transformer editor for the given microgrid with the given parent.
    ''' </summary>
    ''' <param name="mg"></param>
    ''' <param name="parent"></param>
    Public Sub New(mg As Microgrid, parent As Form)
        MyBase.New(mg, parent)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new transformer editor with the given parent and utilities.
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="utils"></param>
    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new transformer editor for the given microgrid with the given parent and utilities.
    ''' </summary>
    ''' <param name="mg"></param>
    ''' <param name="parent"></param>
    ''' <param name="utils"></param>
    Public Sub New(mg As Microgrid, parent As Form, utils As SubformUtilities)
        MyBase.New(mg, parent, utils)
        InitializeComponent()
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Allows only for dragging of the rows.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gridTransformers_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridTransformers.BeforeDragRow
        ' The grid's own drag is cancelled, and the move is made on the microgrid's list instead.
        ' The grid then reflects the change through the MovedTransformer handler rather than by
        ' moving its own rows.
        e.Cancel = True

        Dim start = gridTransformers.Rows.Fixed
        ' Grid rows count the fixed header rows but the transformer list does not, so both ends
        ' are shifted by Rows.Fixed. With one fixed row, dragging grid row 3 to row 1 moves list
        ' item 2 to index 0.
        myMicrogrid.Transformers.Move(e.Row - start, e.Position - start)

    End Sub

    ''' <summary>
    ''' Set in BeforeSort and consumed in AfterSort. It holds the sort undo across the grid's sort.
    ''' </summary>
    Private _transformerSortUndo As UndoableSort(Of Transformer)

    Private Sub gridTransformers_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTransformers.BeforeSort

        ' The column caption names the sort in its undo entry.
        BeforeGridSort(Of Transformer)(gridTransformers, _transformerSortUndo, "transformer",
            gridTransformers.Cols(e.Col).Caption)

    End Sub

    Private Sub gridTransformers_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTransformers.AfterSort
        AfterGridSort(Of Transformer)(gridTransformers, _transformerSortUndo)
    End Sub


    '''<summary>
    ''' Updates error icons in line editor grid to indicate
    ''' whether line spec or fail mode editors are needed.
    ''' </summary>
    ''' <param name="errLog"></param> A log of potential errors.
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' errLog is optional and may be Nothing, so it goes through ValidateLog before Merge is
        ' called on it.
        Return errLog.Merge(UpdateRowErrors(Of Transformer)(gridTransformers, AddressOf MyDataTester.Test))
    End Function

    ''' <summary>
    ''' Responds to a new transformer being added.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    Private Sub myMicrogrid_AddedTransformer(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Transformer)) Handles myMicrogrid.AddedTransformer
        ' Handlers are attached before the undo pack is pushed, so the new row follows later
        ' changes, including ones made by undo and redo.
        AddTransformerHandlers(args.Item)

        Me(False, True, True, True) = True
        ' An undo entry is pushed only for a completed add. The cancelled handlers push nothing.
        UndoStack.Push(args.UndoPack)

    End Sub

    ''' <summary>
    ''' Responds to a failed new transformer attempt.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    Private Sub myMicrogrid_AddTransformerCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of Transformer)) Handles myMicrogrid.AddTransformerCanceled
        ' A failed add shows its reasons in a modal "Addition Failed" message.
        DisplayCancellationReasons(args, MMAddFailed, True)

        Me(False, True, False, True) = True

    End Sub

    ''' <summary>
    ''' Responds to a failed transformer removal attempt.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    Private Sub myMicrogrid_RemoveTransformerCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of Transformer)) Handles myMicrogrid.RemoveTransformerCanceled
        ' A failed removal shows its reasons in a modal "Deletion Failed" message.
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Responds to a transformer being removed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    Private Sub myMicrogrid_RemovedTransformer(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Transformer)) Handles myMicrogrid.RemovedTransformer
        ' Handlers on the removed transformer are dropped, so the form no longer reacts to it.
        RemoveTransformerHandlers(args.Item)

        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub


    Private Sub gridTransformers_KeyDown(sender As Object, e As KeyEventArgs) Handles gridTransformers.KeyDown

        Dim ctrlPressed = e.Control

        If ctrlPressed AndAlso (e.KeyCode = Keys.C) Then
            ' copy
            CopySelectedItemsToClipboard(e)

        ElseIf ctrlPressed AndAlso (e.KeyCode = Keys.V) Then
            ' paste
            PasteSelectedItemsFromClipboard(e)

        ElseIf (e.KeyCode = Keys.Delete) Then
            DeleteSelectedItems(e)

        End If

    End Sub

    Private Sub DeleteSelectedItems(e As KeyEventArgs)

        ' Handled is set only when at least one row was deleted. Otherwise the Delete key is left
        ' to the grid.
        e.Handled = (OnDeleteFromSpecifiedUnreliableGrid(Of TransformerSpec, Transformer)(gridTransformers,
            myMicrogrid.Transformers,
            EachWordUpper(GetTypeName(Of Transformer)("Name")),
            myMicrogrid.GetTypeAndIDString(), Nothing,
            "SpecificationsCol",
            "FailModes",
            "FragCurves") _
            > 0)

    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)

        PasteItemsFromClipboard(myMicrogrid.Transformers,
                                gridTransformers, True,
                                EachWordUpper(GetTypeName(Of Transformer)("Name")),
                                myMicrogrid.GetTypeAndIDString(),
                                MMPasteErrors, myMicrogrid)

        ' Paste is always marked handled, even when nothing was pasted.
        e.Handled = True

    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)

        ' get selected line range
        Dim selectedItems = gridTransformers.GetSelectedBoundRowItems(Of Transformer)(True)

        ' With no selected bound rows, Handled stays False and Ctrl+C is left to the grid, which
        ' has AutoClipboard on.
        If selectedItems.Count > 0 Then
            CopyItemsToClipboard(selectedItems,
                                 "Archive", Nothing, Nothing)
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Copies the values in the specified column for the selected rows down. This is used to handle
    ''' non-specification and specification properties, which are handled a little differently.
    ''' </summary>
    ''' <typeparam name="ValT"></typeparam>
    ''' <param name="forCol"></param>
    ''' <param name="li"></param>
    ''' <param name="valGet"></param>
    ''' <param name="specSet"></param>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of Transformer, ValT),
                              specSet As Action(Of Transformer, ValT))

        ' The source is the transformer on the grid's current row. valGet reads a value from it,
        ' and specSet writes that value to the rows below in the selection.
        UtilFuncs.DoCopyDown(Of Transformer, ValT)(gridTransformers.GetBoundRowItem(Of Transformer)(gridTransformers.Row),
                                         myMicrogrid.Transformers,
                                         gridTransformers.Selection, forCol, li, valGet, specSet)

    End Sub

    ''' <summary>
    ''' Copies all desired content down to each item below original.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        ' get the row of the source
        Dim s = gridTransformers.GetBoundRowItem(Of Transformer)(gridTransformers.Row)

        ' Nothing is copied when the current row has no bound transformer, such as the new-row
        ' placeholder.
        If s IsNot Nothing Then

            ' get the selection and the first column
            Dim sel = gridTransformers.Selection
            ' These names must match columns defined in the grid's ColumnInfo resource.
            Dim specIndex = gridTransformers.Cols("SpecificationsCol").Index
            Dim baseSpecIndex = gridTransformers.Cols("BaselineSpecCol").Index
            Dim failIndex = gridTransformers.Cols("FailModes").Index
            Dim fragIndex = gridTransformers.Cols("FragCurves").Index
            Dim costIndex = gridTransformers.Cols("RetrofitCost").Index
            Dim notesIndex = gridTransformers.Cols("Notes").Index

            ' get the row of the source
            Dim rowIndex = myMicrogrid.Transformers.IndexOf(s)
            ' This pack is passed to every copy step and to the cost and notes setters below, so
            ' all changes from one Copy Down are collected into it.
            Dim up = New UndoPack("Copy all selected items from " & s.GetTypeAndIDString() & " down to all transformers below.",
                                  ICompoundUndoable.BehaviorType.Sequential)

            ' copy specs down first
            If (sel.c1 <= specIndex) AndAlso (sel.c2 >= specIndex) Then
                CopySpecsDown(Of TransformerSpec, Transformer)(myMicrogrid.Transformers, rowIndex, True, up)
            End If

            ' copy baseline spec down first
            If (sel.c1 <= baseSpecIndex) AndAlso (sel.c2 >= baseSpecIndex) Then
                CopyBaselineSpecDown(Of TransformerSpec, Transformer)(myMicrogrid.Transformers, rowIndex, up)
            End If

            ' copy fail modes down next
            If (sel.c1 <= failIndex) AndAlso (sel.c2 >= failIndex) Then
                CopyFailureModesDown(Of Transformer)(myMicrogrid.Transformers, rowIndex, True, up)
            End If

            ' copy frag curves down next
            If (sel.c1 <= fragIndex) AndAlso (sel.c2 >= fragIndex) Then
                CopyFragilityCurvesDown(Of Transformer)(myMicrogrid.Transformers, rowIndex, True, up)
            End If

            ' copy root spec props down next
            DoCopyDown(costIndex, rowIndex, Function(spec) spec.RetrofitCost,
                       Sub(spec, val) spec.RetrofitCost(up) = val)
            DoCopyDown(notesIndex, rowIndex, Function(spec) spec.Notes,
                       Sub(spec, val) spec.Notes(up) = val)
            UndoStack.Push(up)

        End If

    End Sub

    Private Sub cmsTransformers_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsTransformers.Opening
        ' The shared check decides first. The StringID rule below can only cancel further.
        e.Cancel = Not CheckShouldCopyDown(Me, gridTransformers)

        If Not e.Cancel Then
            ' Copy Down is only offered when the selection reaches past the StringID column. A
            ' selection ending at or left of StringID cancels the menu.
            If gridTransformers.Selection.c2 <= gridTransformers.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub gridTransformers_MouseMove(sender As Object, e As MouseEventArgs) Handles gridTransformers.MouseMove

        ' Tooltips are drawn from TRANS_PROP_DESC, which the shared constructor fills.
        C1Common.UtilFuncs.HandleAllToolTip(gridTransformers, TRANS_PROP_DESC, toolTip, 13,
                            e,
                            True, False, True, 8, True)

    End Sub

    ''' <summary>
    ''' Gets unbound value for specification column, showing a summary.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gridTransformers_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridTransformers.GetUnboundValue

        ' lookup column indices
        Dim specIndex = gridTransformers.Cols("SpecificationsCol").Index
        Dim failIndex = gridTransformers.Cols("FailModes").Index
        Dim baseIndex = gridTransformers.Cols("BaselineSpecCol").Index
        Dim fragIndex = gridTransformers.Cols("FragCurves").Index

        ' get the item bound to the row
        Dim ln = gridTransformers.GetBoundRowItem(Of Transformer)(e.Row)

        ' Rows without a bound transformer, such as the new-row placeholder, get no unbound value.
        If ln IsNot Nothing Then

            If (e.Col = specIndex) Then
                Dim specs = ln.Specifications
                ' With no specifications, e.Value is left unchanged. With one, the cell shows that
                ' specification's StringID. With three, it shows "3 Specification Options".
                If specs.Count = 1 Then
                    e.Value = specs(0).StringID
                ElseIf specs.Count > 1 Then
                    e.Value = specs.Count & " Specification Options"
                End If
            ElseIf (e.Col = failIndex) Then
                ' The failure-mode count is shown as a phrase, such as "2 Failure Modes".
                e.Value = MakePluralPhrase("Failure Mode", ln.FailureModes.Count, False, True)
            ElseIf (e.Col = baseIndex) Then
                e.Value = ln.BaselineSpecification
            ElseIf (e.Col = fragIndex) Then
                e.Value = MakePluralPhrase("Fragility", ln.FragilityCurves.Count, False, True)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Configures the editors before edit.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gridTransformers_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTransformers.BeforeEdit
        ' get index of columns
        Dim specCol = gridTransformers.Cols("SpecificationsCol").Index
        Dim baseSpecCol = gridTransformers.Cols("BaselineSpecCol").Index
        Dim failCol = gridTransformers.Cols("FailModes").Index
        Dim fragCol = gridTransformers.Cols("FragCurves").Index

        ' get the row clicked on - check if mouse over row
        Dim bdItem = gridTransformers.GetBoundRowItem(Of Transformer)(e.Row)

        ' Without a bound item, editing is cancelled for the columns whose editors need one.
        If bdItem Is Nothing Then
            ' no
            e.Cancel = (specCol = e.Col) OrElse (baseSpecCol = e.Col) OrElse (failCol = e.Col) OrElse (fragCol = e.Col)
        Else
            ' yes

            ' load into editors accordingly
            If (specCol = e.Col) Then
                ' open spec editor
                _specEditor.Transformer = bdItem
                ' The same selector edits both specification columns, and this flag picks which
                ' one. It must be set on every open, because the editor keeps the last value.
                _specEditor.SelectBaselineSpec = False

            ElseIf (baseSpecCol = e.Col) Then
                ' open baseline spec editor
                _specEditor.Transformer = bdItem
                _specEditor.SelectBaselineSpec = True

            ElseIf (failCol = e.Col) Then

                ' open fail mode editor
                _fmEditor.Unreliable = bdItem

            ElseIf (fragCol = e.Col) Then

                ' open fragcurve editor
                _fcEditor.Fragile = bdItem

            End If

        End If
    End Sub

    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        ' transfer focus to new spec selector
        _specEditor.GrabFocus()

    End Sub

    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim thisRow = gridTransformers.Row
        Dim thisCol = gridTransformers.Col
        Dim specCol = gridTransformers.Cols("SpecificationsCol").Index
        Dim baseSpecCol = gridTransformers.Cols("BaselineSpecCol").Index

        ' One drop-down serves both the specification and baseline columns, so closing it from
        ' either column refreshes the value.
        If (thisCol = specCol) OrElse (thisCol = baseSpecCol) Then

            ' The cell summary is recomputed for the current cell and pushed into the drop-down,
            ' so it shows the edited result. If no branch sets a value, it stays Nothing.
            Dim val = New C1.Win.C1FlexGrid.UnboundValueEventArgs(thisRow, thisCol, Nothing)
            gridTransformers_GetUnboundValue(gridTransformers, val)

            cddcSpecs.Value = val.Value
        End If
    End Sub

    ''' <summary>
    ''' Keep focus current when opened.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        ' transfer focus to new failure mode selector
        _fmEditor.GrabFocus()

    End Sub

    ''' <summary>
    ''' Keep focus current when opened.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        ' transfer focus to new fragility curve selector
        _fcEditor.GrabFocus()

    End Sub

    ''' <summary>
    ''' Update underlying value in grid cell once selection has been completed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        ' get the row/col of the dropdown 
        Dim thisRow = gridTransformers.Row
        Dim thisCol = gridTransformers.Col

        ' get bottom row of cell and set text
        ' show the selected modes !!! does not handle drag selection
        If thisCol = gridTransformers.Cols("FailModes").Index Then

            Dim val = New C1.Win.C1FlexGrid.UnboundValueEventArgs(thisRow, thisCol, Nothing)
            gridTransformers_GetUnboundValue(gridTransformers, val)

            cddcFailModes.Value = val.Value
        End If
    End Sub

    ''' <summary>
    ''' Update underlying value in grid cell once selection has been completed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        ' get the row/col of the dropdown 
        Dim thisRow = gridTransformers.Row
        Dim thisCol = gridTransformers.Col

        ' get bottom row of cell and set text
        ' show the selected curves !!! does not handle drag selection
        If thisCol = gridTransformers.Cols("FragCurves").Index Then

            Dim val = New C1.Win.C1FlexGrid.UnboundValueEventArgs(thisRow, thisCol, Nothing)
            gridTransformers_GetUnboundValue(gridTransformers, val)

            cddcFragCurves.Value = val.Value
        End If
    End Sub

#End Region

#Region " Shared Variables "

    ''' <summary>
    ''' Manages messages when remove fails.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                      GraphicalMessageManager.Style.OK,
                                                                      New Size(500, 125), Nothing, "", "", -1, True, False,
                                                                      "Deletion Failed")


    ''' <summary>
    ''' Manages messages when add fails.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                   GraphicalMessageManager.Style.OK,
                                                                   New Size(500, 125), Nothing, "", "", -1, True, False,
                                                                   "Addition Failed")

#End Region

#Region " Shared Functions "

    ''' <summary>
    ''' Creates a data tester for the given microgrid.
    ''' </summary>
    ''' <param name="mg"></param>
    ''' <returns></returns>
    Public Shared Function CreateDataTester(mg As Microgrid) As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

    ''' <summary>
    ''' Shared empty list used as a placeholder data source whenever the grid must not show any
    ''' microgrid's transformers. All instances share it.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TRANS_SRC As New UIDObservableKeyedBindingList(Of Transformer)

    ''' <summary>
    ''' Stores the descriptions for the properties in the
    ''' Transformer specification.
    ''' </summary>
    Private Shared ReadOnly TRANS_PROP_DESC As Common.Collections.IDictionary(Of String, String) _
        = New Common.Collections.Dictionary(Of String, String)

    ''' <summary>
    ''' Runs once per type, so the descriptions exist before any form shows a tooltip.
    ''' </summary>
    Shared Sub New()
        ' add the properties of the Transformer specification
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(TRANS_PROP_DESC, "transformer")

    End Sub

#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Stores the specification editor control that will
    ''' be displayed in a dropdown.
    ''' </summary>
    Private ReadOnly _specEditor As New ucTransformerSpecSelector(False)

    ''' <summary>
    ''' Stores the failure mode editor control that will
    ''' be displayed in a dropdown.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes

    ''' <summary>
    ''' Stores the fragility curve editor control that will
    ''' be displayed in a dropdown.
    ''' </summary>
    Private ReadOnly _fcEditor As New ucEditFragilityCurves

    Private _initSel As Transformer = Nothing

    ''' <summary>
    ''' Creates an binder variable to bind notes to the grid and editor.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region " Public Properties "

    Public Overrides Property Microgrid As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(value As Microgrid)

            ' Rebind grid
            RebindGrid(gridTransformers, EMPTY_TRANS_SRC, EMPTY_TRANS_SRC, AddressOf list_SortApplied(Of Transformer))

            MyBase.Microgrid = value

            RebindTransformerGrid()

        End Set
    End Property

    ''' <summary>
    ''' Must be set before the form loads. It is read only in OnLoad.
    ''' </summary>
    Public WriteOnly Property InitialSelection As Transformer
        Set(value As Transformer)
            _initSel = value
        End Set
    End Property

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' Updates all error indicators.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Base indicators are refreshed first, and the row errors are merged into the same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

#End Region

#Region " Protected Functions "

    ''' <summary>
    ''' Initializes the form and binds the grids.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The grid is initialized before it is bound and before column editors are assigned.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTransformers, True, True)

        RebindTransformerGrid()

        ' The initial selection is applied after binding, so the row for it exists. _initSel is
        ' read only here, which means it has effect only if set before the form loads.
        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(gridTransformers, _initSel)
        End If

        ' bind the editors in the dropdowns
        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor

        ' set the editor in each column
        gridTransformers.Cols("FragCurves").Editor = cddcFragCurves
        gridTransformers.Cols("FailModes").Editor = cddcFailModes
        gridTransformers.Cols("SpecificationsCol").Editor = cddcSpecs
        ' Both specification columns share the cddcSpecs drop-down and the single _specEditor.
        gridTransformers.Cols("BaselineSpecCol").Editor = cddcSpecs

        ' The notes binder ties the Notes column to a note editor and is closed in OnFormClosed.
        _notesBinder = New FlexGridNoteEditorTie(gridTransformers, NameOf(Transformer.Notes))

    End Sub

    ''' <summary>
    ''' Remove binding handlers.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' remove handlers
        RebindGrid(gridTransformers, EMPTY_TRANS_SRC, EMPTY_TRANS_SRC, AddressOf list_SortApplied(Of Transformer))

        ' close the forms
        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _notesBinder.Close()

    End Sub

    ''' <summary>
    ''' Clears the error indicators associated with this grid.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridTransformers, True, False)

    End Sub

    ''' <summary>
    ''' Adds handlers from microgrid to this form (so the form can respond to changes in the
    ''' microgrid - e.g., changes made by the undo and redo managers).
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub AddMicrogridHandlers()
        MyBase.AddMicrogridHandlers()

        ' Without a microgrid there are no transformers to attach to.
        If myMicrogrid Is Nothing Then Return

        ' Handlers for the individual items
        ExecuteForEach(myMicrogrid.Transformers,
                   Sub(b As Transformer)
                       AddTransformerHandlers(b)
                   End Sub, 500)
    End Sub

    ''' <summary>
    ''' Removes handlers from the microgrid.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub RemoveMicrogridHandlers()
        MyBase.RemoveMicrogridHandlers()

        ' Without a microgrid there are no transformers to detach from.
        If myMicrogrid Is Nothing Then Return

        ' Handlers for the individual items
        ExecuteForEach(myMicrogrid.Transformers,
                   Sub(b As Transformer)
                       RemoveTransformerHandlers(b)
                   End Sub, 500)

    End Sub

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Makes the grid refresh any changed contents made by the undo and redo managers.
    ''' </summary>
    Protected Overridable Sub AddTransformerHandlers(t As Transformer)
        ' A null transformer is ignored.
        If t Is Nothing Then Return

        ' add handlers for unreliability and fragility
        AddUnreliableHandlers(t)
        AddFragileHandlers(t)

        ' add handlers for spec
        UtilFuncs.AddAllListChangeEvents(t, Me, {"Specification"})
        UtilFuncs.AddAllAffiliatedValueEvents(t, Me)

    End Sub

    ''' <summary>
    ''' Makes the grid refresh any changed contents made by the undo and redo managers.
    ''' </summary>
    Protected Overridable Sub RemoveTransformerHandlers(t As Transformer)
        ' A null transformer is ignored.
        If t Is Nothing Then Return

        ' remove handlers for unreliability and fragility
        RemoveUnreliableHandlers(t)
        RemoveFragileHandlers(t)

        ' remove handlers for spec
        UtilFuncs.RemoveAllListChangeEvents(t, Me, {"Specification"})
        UtilFuncs.RemoveAllAffiliatedValueEvents(t, Me)

    End Sub

    ''' <summary>
    ''' Refreshes after an action is redone.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        ' if these are done, they can confuse the data bound grid
        ' if in editing mode, so  finish editing
        ' the data bound grid when a redo is done and set
        ' manually updated flag
        gridTransformers.FinishEditing()

    End Sub

    ''' <summary>
    ''' Refreshes after an action is undone.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        ' if these are done, they can confuse the data bound grid
        ' if in editing mode, so  finish editing
        ' the data bound grid when a redo is done and set
        ' manually updated flag
        gridTransformers.FinishEditing()

    End Sub


    ''' <summary>
    '''  Responds to a moved transformer.
    ''' </summary>
    ''' <param name="sender">Sender.</param>
    ''' <param name="args">Arguments for the moved event.</param>
    Private Sub myMicrogrid_MovedTransformer(sender As Microgrid, args As MovedListItemWithUndoEventArgs(Of Transformer)) Handles myMicrogrid.MovedTransformer
        ' A move is treated as a change to every row, because the positions of all rows after the
        ' moved one shift.
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    ''' <summary>
    ''' Responds to a failed item move.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    Private Sub myMicrogrid_MoveTransformerCanceled(sender As Microgrid, args As MoveListItemCanceledEventArgs(Of Transformer)) Handles myMicrogrid.MoveTransformerCanceled
        ' A cancelled move is reported like any cancelled property change.
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' Rebinds the transformer grid.
    ''' </summary>
    Private Sub RebindTransformerGrid()
        ' set the datasource to the line and spec datasource
        RebindGrid(gridTransformers, myMicrogrid.Transformers, EMPTY_TRANS_SRC, AddressOf list_SortApplied(Of Transformer))
    End Sub

#End Region

End Class
