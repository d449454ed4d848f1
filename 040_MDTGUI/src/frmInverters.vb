Imports System.Runtime.CompilerServices
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports DRANONO.GUI.Controls

''' <summary>
''' GUI form for viewing/editing a list of <see cref="Inverter">Inverters</see> belonging to a <see cref="Bus"/>.
''' </summary>
Public Class frmInverters
    Inherits MDTBusForm

    ''' <summary>
    ''' Message manager to be used when a request to remove a special entity fails for <b>any</b> reason.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    '''<summary>Message manager used by this form to display an error that occurs as the result of an add failing.</summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Data source given to the <see cref="gridInverters">flex grid</see> when NO inveteres are being displayed.
    ''' </summary>
    ''' <remarks>
    ''' Keeps the associated enum columns from exploding when a new inverter is added.
    ''' </remarks>
    Private Shared ReadOnly EMPTY_INV_SRC As New UIDObservableKeyedBindingList(Of Inverter)

    ''' <summary>
    ''' Stores onscreen descriptions of specification properties based on their variable names.
    ''' </summary>
    Private Shared ReadOnly INV_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>Stores the state of the sort applied to the inverter grid prior to sorting. Used for undo/redo purposes.</summary>
    Private _invSortUndo As UndoableSort(Of Inverter)

    ''' <summary>
    ''' The spec selector is built with False. It is the only selector shared by two columns.
    ''' </summary>
    Private ReadOnly _specEditor As New ucInverterSpecSelector(False)
    Private ReadOnly _fmEditor As New ucEditFailureModes()
    Private ReadOnly _fcEditor As New ucEditFragilityCurves()

    ''' <summary>Initial inverter that should be selected when the form is opened.</summary>
    Private _initSel As Inverter = Nothing

    ''' <summary>
    ''' Allows extra note editing for inverters via the grid.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    Shared Sub New()
        ' This fills the header descriptions once for the type. The tooltip handler uses them for
        ' every form instance.
        AddSpecifiedUnreliableColumnDescriptions(INV_PROP_DESC, "inverter")
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(b As Bus)
        MyBase.New(b)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(b As Bus, parent As Form)
        MyBase.New(b, parent)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(b As Bus, parent As Form, utils As SubformUtilities)
        MyBase.New(b, parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gets/sets the <see cref="Bus"/> whose <see cref="Inverter">inverters</see> are being edited.
    ''' </summary>
    Public Overrides Property Bus() As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(value As Bus)
            'Clear the latest rows for the old bus if there is one.
            RebindGrid(gridInverters, EMPTY_INV_SRC, EMPTY_INV_SRC, AddressOf list_SortApplied)

            'Set the new bus reference.
            MyBase.Bus = value

            'Rebind the grid to the new bus's inverters.
            RebindGeneratorGrid()
        End Set
    End Property

    ''' <summary>
    ''' This lets a wizard test a bus's inverters without opening this form.
    ''' </summary>
    Public Shared Function CreateDataTester(b As Bus) As IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

#Region "Logging/Error Checking"

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' The base indicators run first, and row errors are merged into the same log that is
        ' returned.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridInverters, True, False)
    End Sub

#End Region

#Region "Load/Close"

    Public WriteOnly Property InitialSelection() As Inverter
        Set(value As Inverter)
            ' This must be set before the form loads. OnLoad reads it only once.
            _initSel = value
        End Set
    End Property

    'Loads datasources and default formatting configuration for specs flex grid. Also hides unused columns.
    '/!\ Calling base method is critical
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        'Set initial grid configuration
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridInverters, True, True)

        'Load inverter data into grid.
        RebindGeneratorGrid()


        'Set initial selection, if specified.
        If _initSel IsNot Nothing Then SelectAndScrollToRow(gridInverters, _initSel)


        'Set up dropdowns.
        cddcSpecs.DropDownForm = _specEditor
        ' The dropdown forms are created once per form and reused for every row. BeforeEdit points
        ' them at the row being edited.
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor

        'Redirect grid editing to dropdowns.
        gridInverters.Cols("FailModes").Editor = cddcFailModes
        gridInverters.Cols("FragCurves").Editor = cddcFragCurves
        gridInverters.Cols("SpecificationsCol").Editor = cddcSpecs
        ' This shares cddcSpecs with the specifications column. BeforeEdit and
        ' cddcSpecs_DropDownClosed both check both columns because of that.
        gridInverters.Cols("BaselineSpecCol").Editor = cddcSpecs
        _notesBinder = New FlexGridNoteEditorTie(gridInverters, "Notes")
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The base close runs first, then the grid is pointed at the shared empty list.
        MyBase.OnFormClosed(e)

        'Clear the latest rows so the BS does not carry over to the next time this form is opened.
        RebindGrid(gridInverters, EMPTY_INV_SRC, EMPTY_INV_SRC, AddressOf list_SortApplied)

        'Release dropdown form.
        _specEditor.Close()
        ' The editor forms are closed here because they are owned by this form and were never
        ' shown on their own.
        _fmEditor.Close()

        _fcEditor.Close()

        _notesBinder.Close()
    End Sub

    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()

        ' With no bus set there is nothing to attach, and myBus.Inverters would fail.
        If myBus Is Nothing Then Exit Sub
        ' This attaches handlers only to inverters already on the bus. Inverters added later get
        ' theirs in myBus_AddedInverter, and removed ones lose them in myBus_RemovedInverter.
        ExecuteForEach(myBus.Inverters, AddressOf AddInverterHandlers, 500)
    End Sub

    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()

        If myBus Is Nothing Then Exit Sub
        ' This must detach exactly what AddBusHandlers attached, or an old bus keeps raising
        ' events into this form.
        ExecuteForEach(myBus.Inverters, AddressOf RemoveInverterHandlers, 500)
    End Sub

    Protected Overridable Sub AddInverterHandlers(inv As Inverter)
        If inv Is Nothing Then Exit Sub

        AddUnreliableHandlers(inv)
        AddFragileHandlers(inv)

        'Handlers to automatically update the grids when an inverter's properties change.
        AddAllListChangeEvents(inv, Me, "Specification")
        ' These calls must be kept in step with RemoveInverterHandlers, with the same arguments,
        ' so removal undoes every subscription.
        AddAllAffiliatedValueEvents(inv, Me)
    End Sub

    Protected Overridable Sub RemoveInverterHandlers(inv As Inverter)
        If inv Is Nothing Then Exit Sub

        RemoveUnreliableHandlers(inv)
        RemoveFragileHandlers(inv)

        'Handlers to automatically update the grids when an inverter's properties change.
        RemoveAllListChangeEvents(inv, Me, "Specification")
        RemoveAllAffiliatedValueEvents(inv, Me)
    End Sub

#End Region

#Region "Undo/Redo"

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        'Stop editing so that added data items can be seen on screen and so dropdowns can be updated, again, when used
        'on an item that existed before the redo.
        gridInverters.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        'Stop editing so that added data items can be seen on screen and so dropdowns can be updated, again, when used
        'on an item that existed before undoing an action.
        gridInverters.FinishEditing()
    End Sub

#End Region

#Region "Inverter Movement"

    Private Sub myBus_MovedInverter(sender As Bus, args As MovedListItemWithUndoEventArgs(Of Inverter)) Handles myBus.MovedInverter
        ' A move is handled by the same path as a property change on all rows, so every row is
        ' refreshed.
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myBus_MoveInverterCanceled(sender As Bus, args As MoveListItemCanceledEventArgs(Of Inverter)) Handles myBus.MoveInverterCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

#End Region

#Region "Refresh"

    Private Sub RebindGeneratorGrid()
        ' With no bus the grid is bound to the empty list, which is also the fallback source.
        If myBus Is Nothing Then
            RebindGrid(gridInverters, EMPTY_INV_SRC, EMPTY_INV_SRC, AddressOf list_SortApplied)
        Else
            RebindGrid(gridInverters, myBus.Inverters, EMPTY_INV_SRC, AddressOf list_SortApplied)
        End If
    End Sub

#End Region

#Region "Sorting"

    'Redirects row drag-and-drop to the bus's inverter list.
    Private Sub gridInverters_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridInverters.BeforeDragRow
        ' The grid's own row move is cancelled and the move is applied to the bus's inverter list
        ' instead, so the list order stays the source of truth. Grid rows are offset by the fixed
        ' header rows. For example, with one fixed row, dragging grid row 3 to position 1 moves
        ' list item 2 to index 0.
        e.Cancel = True

        'Get the fixed rows.
        Dim fr As Integer = gridInverters.Rows.Fixed

        'Move the inverter in the bus instead of in the grid.
        myBus.Inverters.Move(e.Row - fr, e.Position - fr)
    End Sub

    'Keeps track of current sort for undo purposes.
    Private Sub gridInverters_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridInverters.BeforeSort
        ' This records the sort in effect before the change into _invSortUndo. AfterSort reads it,
        ' so the two must stay paired.
        BeforeGridSort(gridInverters, _invSortUndo, "inverter", gridInverters.Cols(e.Col).Caption)
    End Sub

    'Adds new sort to undo manager.
    Private Sub gridInverters_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridInverters.AfterSort
        AfterGridSort(gridInverters, _invSortUndo)
    End Sub

#End Region

#Region "Add/Remove Inverters"

    'Fixes (or adds) row error indicators based on current data.
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' errLog is optional, so it goes through ValidateLog before Merge is called on it.
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each row is checked with Inverter.VerifyUsability through MyDataTester.Test.
        Return errLog.Merge(UpdateRowErrors(gridInverters, Function(e) MyDataTester.Test(e)))
    End Function

    Private Sub myBus_AddedInverter(sender As Bus, args As ModifiedListWithUndoEventArgs(Of Inverter)) Handles myBus.AddedInverter
        AddInverterHandlers(args.Item)

        Me(False, True, True, True) = True 'Redo is no longer available after adding data.
        ' The bus's undo pack goes on this form's stack, so undoing here reverses the add.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myBus_AddInverterCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of Inverter)) Handles myBus.AddInverterCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True 'No data was added so Undo/Redo values should not change
    End Sub

    Private Sub myBus_RemovedInverter(sender As Bus, args As ModifiedListWithUndoEventArgs(Of Inverter)) Handles myBus.RemovedInverter
        RemoveInverterHandlers(args.Item)

        Me(False, True, True, True) = True  'Redo is no longer available after removing data
        ' The bus's undo pack goes on this form's stack, so undoing here reverses the removal.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myBus_RemoveInverterCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of Inverter)) Handles myBus.RemoveInverterCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True 'No data was removed so Undo/Redo values should not change

    End Sub

#End Region

#Region "Copy/Paste"

    'Copies or Pastes selected inverters to/from the clipboard if Ctrl+C or Ctrl+V are pressed.
    Private Sub gridInverters_KeyDown(sender As Object, e As KeyEventArgs) Handles gridInverters.KeyDown
        Dim ctrlDown = e.Control

        If ctrlDown AndAlso e.KeyCode = Keys.C Then
            'Copy selected data.
            CopySelectedItemsToClipboard(e)

        ElseIf ctrlDown AndAlso e.KeyCode = Keys.V Then
            'Paste data in the clipboard.
            PasteSelectedItemsFromClipboard(e)

        ElseIf e.KeyCode = Keys.Delete Then
            'Remove data from the grid.
            DeleteSelectedItems(e)
        End If
    End Sub

    'Deletes selected inverters when de Delete key is pressed
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        ' Handled is set only when the returned count is greater than zero, so a Delete press that
        ' removes nothing stays unhandled. Delete is checked without a Ctrl test, so Ctrl+Delete
        ' also lands here.
        e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of InverterSpec, Inverter)(gridInverters, myBus.Inverters, EachWordUpper(GetTypeName(Of Inverter)("Name")),
                                                                                   myBus.GetTypeAndIDString(), Nothing, "SpecificationsCol", "FailModes", "FragCurves") > 0
    End Sub

    'Pastes copied data when the Ctrl+V are pressed.
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(Of Guid, Inverter)(myBus.Inverters, gridInverters, True, EachWordUpper(GetTypeName(Of Inverter)("Name")), myBus.GetTypeAndIDString(),
                                                   MMPasteErrors, myBus)
        ' Paste always marks the key handled, even if the clipboard held nothing usable.
        e.Handled = True
    End Sub

    'Copies data to the clipboard when the Ctrl+C is pressed.
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim iSelected = GetSelectedBoundRowItems(Of Inverter)(gridInverters, True)
        ' With nothing bound selected, for example only the new-row line, the key is left
        ' unhandled.
        If iSelected.Count > 0 Then
            CopyItemsToClipboard(iSelected, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Formatting/Display"

    'Displays inverter property descriptions in a tooltip when the mouse moves over a cell. Does not show a
    'description if a cell header is not hovered over.
    Private Sub gridInverters_MouseMove(sender As Object, e As MouseEventArgs) Handles gridInverters.MouseMove
        HandleAllToolTip(gridInverters, INV_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    'Gets values associated with unbound grid columns.
    Private Sub gridInverters_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridInverters.GetUnboundValue

        'Get column indeces.
        Dim specCol As Integer = gridInverters.Cols("SpecificationsCol").Index
        ' Column indices are looked up by name on every call, so they stay right if columns are
        ' moved or hidden.
        Dim fModeCol As Integer = gridInverters.Cols("FailModes").Index
        Dim blSpecCol As Integer = gridInverters.Cols("BaselineSpecCol").Index
        Dim curveCol As Integer = gridInverters.Cols("FragCurves").Index

        'Get the inverter, if possible.
        Dim inv = GetBoundRowItem(Of Inverter)(gridInverters, e.Row)

        'Exit if there is no inverter.
        If inv Is Nothing Then Exit Sub

        'Handle each unbound column via code for retrieving their values.
        If e.Col = specCol Then
            'Specification
            With inv.Specifications
                ' With no specifications, e.Value is left unset and the cell shows blank. With
                ' one, the cell shows its StringID. With three, it shows "3 Specification
                ' Options".
                If .Count = 1 Then
                    e.Value = .Item(0).StringID
                ElseIf .Count > 1 Then
                    e.Value = .Count & " Specification Options"
                End If
            End With

        ElseIf e.Col = fModeCol Then
            'Failure Modes
            e.Value = MakePluralPhrase("Failure Mode", inv.FailureModes.Count, False, True)

        ElseIf e.Col = blSpecCol Then
            'Baseline specification
            e.Value = inv.BaselineSpecification

        ElseIf e.Col = curveCol Then
            'Fragility curves
            e.Value = MakePluralPhrase("Fragility", inv.FragilityCurves.Count, False, True)

        End If
    End Sub

#End Region

#Region "Editors"

    'Determines which dropdown to focus when the user clicks on the yellow editing indicator BEFORE the
    'cell value is changed.
    Private Sub gridInverters_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridInverters.BeforeEdit

        'Get the column indices.
        Dim specCol As Integer = gridInverters.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = gridInverters.Cols("BaselineSpecCol").Index
        Dim fModesCol As Integer = gridInverters.Cols("FailModes").Index
        Dim fragCol As Integer = gridInverters.Cols("FragCurves").Index

        'Get the inverter.
        Dim i = GetBoundRowItem(Of Inverter)(gridInverters, e.Row)

        'Cancel the edit of any dropdown cell if an inverter is not present.
        If i Is Nothing Then
            ' With no bound inverter, such as on the new-row line, every dropdown cell is
            ' blocked. Those dropdown editors have no inverter to work on.
            e.Cancel = (e.Col = specCol) OrElse (e.Col = fModesCol) OrElse (e.Col = baseSpecCol) OrElse (e.Col = fragCol)
            Exit Sub
        End If

        'Give the matching dropdown editor the inverter of the current row.
        'If the given column is a spec column, tell the editor whether or not baseline.
        If specCol = e.Col Then
            'standard specification
            _specEditor.Inverter = i
            ' Both specification columns share one dropdown, so this flag decides whether a
            ' selection becomes the baseline specification or a specification option. It must be
            ' set on every edit, or the previous row's mode carries over.
            _specEditor.SelectBaselineSpec = False

        ElseIf baseSpecCol = e.Col Then
            'baseline specification
            _specEditor.Inverter = i
            _specEditor.SelectBaselineSpec = True

        ElseIf fModesCol = e.Col Then
            'Failure Modes.
            _fmEditor.Unreliable = i

        ElseIf fragCol = e.Col Then
            _fcEditor.Fragile = i

        End If
    End Sub

    'Focuses on the lower frags/failure modes/specs panel when their dropdowns are opened.
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub
    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    'Fix the value of the dropdown if it is closed.
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        'Get the active cell.
        Dim currRow As Integer = gridInverters.Row
        Dim currCol As Integer = gridInverters.Col

        'If it's a fragility cell, reset the dropdown.
        If currCol = gridInverters.Cols("FragCurves").Index Then
            ' The fragility cell is recomputed the same way, so the dropdown shows the current
            ' curve count summary.
            Dim args As New UnboundValueEventArgs(currRow, currCol, Nothing)
            Me.gridInverters_GetUnboundValue(gridInverters, args)
            cddcFragCurves.Value = args.Value
        End If
    End Sub

    'Fix the value of the dropdown if it is closed.
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        'Get the active cell.
        Dim currRow As Integer = gridInverters.Row
        Dim currCol As Integer = gridInverters.Col

        'If it's a specification cell, reset the dropdown.
        Dim specCol As Integer = gridInverters.Cols("SpecificationsCol").Index
        Dim blSpecCol As Integer = gridInverters.Cols("BaselineSpecCol").Index
        If currCol = specCol OrElse currCol = blSpecCol Then
            ' After the dropdown closes, its value is recomputed through the unbound-value
            ' handler. The editor then shows the same summary text as the cell, not whatever the
            ' dropdown form left behind.
            Dim args As New UnboundValueEventArgs(currRow, currCol, Nothing)
            Me.gridInverters_GetUnboundValue(gridInverters, args)
            cddcSpecs.Value = args.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
      Handles cddcFailModes.DropDownClosed
        'Get the active cell.
        Dim currRow As Integer = gridInverters.Row
        Dim currCol As Integer = gridInverters.Col

        'If it's a failure mode cell, reset the dropdown.
        If currCol = gridInverters.Cols("FailModes").Index Then
            ' The failure-mode cell is recomputed the same way, so the dropdown shows the current
            ' failure mode count summary.
            Dim args As New UnboundValueEventArgs(currRow, currCol, Nothing)
            Me.gridInverters_GetUnboundValue(gridInverters, args)
            cddcFailModes.Value = args.Value
        End If
    End Sub

#End Region

#Region "Copy Down"

    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of Inverter, ValT),
                                    specSet As Action(Of Inverter, ValT))
        ' The source value is read from the inverter on the grid's current row. The copy applies
        ' only when forCol is inside the current selection.
        UtilFuncs.DoCopyDown(Of Inverter, ValT)(GetBoundRowItem(Of Inverter)(gridInverters, gridInverters.Row), myBus.Inverters,
                                      gridInverters.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        'Get the inverter
        Dim insp = GetBoundRowItem(Of Inverter)(gridInverters, gridInverters.Row)

        'Exit if an inverter isn't selected
        If insp Is Nothing Then Exit Sub

        'Declare variables.
        Dim sel As CellRange = gridInverters.Selection
        Dim sCol As Integer = gridInverters.Cols("SpecificationsCol").Index
        Dim bsCol As Integer = gridInverters.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridInverters.Cols("FailModes").Index
        Dim frCol As Integer = gridInverters.Cols("FragCurves").Index
        Dim rcCol As Integer = gridInverters.Cols("RetrofitCost").Index
        Dim noteCol As Integer = gridInverters.Cols("Notes").Index
        ' nSpec is the source inverter's index in the bus list, not its grid row. It stays correct
        ' after a grid sort, because the copies work on list positions.
        Dim nSpec As Integer = myBus.Inverters.IndexOf(insp)

        'Create an undo pack.
        Dim up As New UndoPack("Copy all selected items from " & insp.GetTypeAndIDString() & " down to all inverters below.",
                               ICompoundUndoable.BehaviorType.Sequential)


        'Copy columns.
        If sel.c1 <= sCol AndAlso sel.c2 >= sCol Then CopySpecsDown(Of InverterSpec, Inverter)(myBus.Inverters, nSpec, True, up)
        ' Every column copy here, and the cell copies below, write into the same compound pack
        ' "up". A column is copied only when it lies inside the selection's column range, so a
        ' selection spanning columns c1 to c2 copies only the columns between them.
        If sel.c1 <= bsCol AndAlso sel.c2 >= bsCol Then CopyBaselineSpecDown(Of InverterSpec, Inverter)(myBus.Inverters, nSpec, up)
        If sel.c1 <= fmCol AndAlso sel.c2 >= fmCol Then CopyFailureModesDown(myBus.Inverters, nSpec, True, up)
        If sel.c1 <= frCol AndAlso sel.c2 >= frCol Then CopyFragilityCurvesDown(myBus.Inverters, nSpec, True, up)

        'Copy Cells
        DoCopyDown(rcCol, nSpec, Function(spec) spec.RetrofitCost, Sub(spec, val) spec.RetrofitCost(up) = val)
        ' Retrofit cost and notes use the same pack "up", so one undo reverses the whole
        ' copy-down.
        DoCopyDown(noteCol, nSpec, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(up) = val)
        UndoStack.Push(up)
    End Sub

    Private Sub cmsInverters_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsInverters.Opening
        ' The shared check runs first. The form then also blocks the menu when the selection ends
        ' at or left of the StringID column, since nothing copyable lies there.
        e.Cancel = Not CheckShouldCopyDown(Me, gridInverters)

        'If the function wants to proceed, do some form-specific checks.
        If Not e.Cancel Then
            'Nothing to copy.
            e.Cancel = (gridInverters.Selection.c2 <= gridInverters.Cols("StringID").Index)
        End If
    End Sub

#End Region

#Region "Inner Classes"

    ''' <summary>
    ''' TestEntry with a manager runs the error checks, and TestEntry without one runs the to-do
    ''' checks, both against the bus given at construction.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _b As Bus

        Public Sub New(b As Bus)
            _b = b
        End Sub

        Public Shared Function TaskTest(entry As WizardTreeEntry, b As Bus) As Log
            Return TaskTestUnreliables(entry, b.Inverters, "gridInverters", Nothing, "FailModes")
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, b As Bus) As Log
            ' The failure-mode column is named so errors can be pointed at that grid cell.
            Return ErrorTestUnreliables(entry, b.Inverters, "gridInverters", AddressOf TestInverterNoFailModes, Nothing, "FailModes")
        End Function

        Protected Shared Function TestInverterNoFailModes(inv As Inverter) As Log
            'Create a log.
            Dim log As New Log

            'Add logs from various checks.
            log.AddEntry(inv.CheckNotes())
            log.AddEntry(inv.CheckStringID())
            ' These checks add into the log passed in, while the two above return entries to add.
            inv.CheckHasFailureModes(log)
            inv.CheckHasSpecifications(log)
            inv.CheckHasFragilityCurves(log)

            Return log
        End Function


        Public Shared Function Test(inv As Inverter) As Log
            Return inv.VerifyUsability(Nothing)
        End Function

        Public Shared Function TaskTest(inv As Inverter) As Log
            Return inv.CheckNotesForToDos(Nothing, True)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _b)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _b)
        End Function
    End Class

#End Region

End Class
