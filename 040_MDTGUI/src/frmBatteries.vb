' Edits the batteries of one bus in a flex grid that is bound to the bus's battery list.
' Specifications, baseline specification, failure modes and fragility curves are unbound columns:
' their text comes from GetUnboundValue, and they are edited through drop-down editors that
' BeforeEdit points at the row's battery. Add, remove and move events from the bus attach or
' detach per-battery handlers, show cancellation messages and push undo packs. Removal happens in
' two phases: RemovingBattery gathers assets from the microgrid paths before the battery leaves,
' and RemovedBattery prompts about them and then clears that list. Copy, paste, delete and
' copy-down build undoable changes, and a nested tester validates batteries for row error marks
' and wizard entries.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common
Imports Common.Collections
Imports Common.Collections.GUI
Imports Common.Databinding
Imports Common.Databinding.GUI
Imports Common.Entities
Imports Common.Application
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Units
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports DRANONO
Imports DRANONO.GUI.Controls
Imports C1Common.FlexGrid
Imports C1Common.UtilFuncs
Imports Common.Application.GUI
Imports Common.Entities.Graph
Public Class frmBatteries
    Inherits MDTBusForm

#Region "Constants"

    ''' <summary>
    ''' Message managers for failed adds, failed removals and the dangling-asset prompt after a
    ''' removal; the dangling-asset dialog is taller because it lists assets.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As LogMessageManager = New LogMessageManager(MDTForm.PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")

    ''' <summary>
    ''' Shared empty list the grid is bound to whenever it must not show real data: while the bus is
    ''' being swapped and after the form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_BAT_SRC As UIDObservableKeyedBindingList(Of Battery) = New UIDObservableKeyedBindingList(Of Battery)
    ''' <summary>
    ''' Column name to description map used for grid tooltips; filled once by the shared
    ''' constructor.
    ''' </summary>
    Private Shared ReadOnly BAT_PROP_DESC As IDictionary(Of String, String)
#End Region

#Region "Fields"

    ''' <summary>
    ''' Sort undo state shared by the BeforeSort and AfterSort handlers, so a grid sort can be
    ''' recorded as one undoable step.
    ''' </summary>
    Private _batSortUndo As UndoableSort(Of Battery)

    ''' <summary>
    ''' Drop-down editors are created once per form and reused for every row; BeforeEdit retargets
    ''' them at the battery being edited, and OnFormClosed closes them.
    ''' </summary>
    Private ReadOnly _specEditor As ucBatterySpecSelector = New ucBatterySpecSelector(False)
    Private ReadOnly _fmEditor As ucEditFailureModes = New ucEditFailureModes()
    Private ReadOnly _fcEditor As ucEditFragilityCurves = New ucEditFragilityCurves()

    ''' <summary>
    ''' Assets collected by RemovingBattery and consumed by RemovedBattery; stays Nothing when the
    ''' removal happens inside an undo transaction.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)
    ''' <summary>
    ''' Row to select when the form loads; applied only in OnLoad, so it must be set before the form
    ''' is shown.
    ''' </summary>
    Private _initSel As Battery = Nothing

    Private _notesBinder As FlexGridNoteEditorTie

#End Region

    ''' <summary>
    ''' The setter first unbinds the grid to the empty list, then swaps the bus, then rebinds to the
    ''' new bus's batteries, so the grid never shows the old bus's list while the switch is in
    ''' progress.
    ''' </summary>
    Public Overrides Property Bus As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(value As Bus)
            RebindGrid(gridBats, EMPTY_BAT_SRC, EMPTY_BAT_SRC, AddressOf list_SortApplied)

            MyBase.Bus = value
            RebindBatteryGrid()
        End Set
    End Property

    ''' <summary>
    ''' Lets wizard code test a bus's batteries without opening this form.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal b As Bus) As IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

    ''' <summary>
    ''' Base indicators are updated first, and the per-row battery errors are merged into the same
    ''' log that is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the base form's indicators and the per-row error marks on the battery grid.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ClearRowErrors(gridBats, True, False)
    End Sub

    Public WriteOnly Property InitialSelection As Battery
        Set(ByVal value As Battery)
            _initSel = value
        End Set
    End Property

#Region "Construction"

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal b As Bus)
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
    ''' The grid is initialized before it is bound, and the initial selection is applied only after
    ''' binding so its row exists. Editors are then attached to their columns, and the spec
    ''' drop-down serves both specification columns.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        'Initialize the grid
        Call DefaultInitializeGrid(gridBats, True, True)

        '   Bind the battery grid
        Call RebindBatteryGrid()
        If Not _initSel Is Nothing Then
            SelectAndScrollToRow(gridBats, _initSel)
        End If

        '   Set up drop-down controls
        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor

        gridBats.Cols("FailModes").Editor = cddcFailModes
        gridBats.Cols("FragCurves").Editor = cddcFragCurves
        gridBats.Cols("SpecificationsCol").Editor = cddcSpecs
        gridBats.Cols("BaselineSpecCol").Editor = cddcSpecs

        _notesBinder = New FlexGridNoteEditorTie(gridBats, "Notes")
    End Sub
    ''' <summary>
    ''' Unbinds the grid before closing the editors and the notes tie, so no grid cell still refers
    ''' to battery data as they shut down.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        'Empty grid data.
        RebindGrid(gridBats, EMPTY_BAT_SRC, EMPTY_BAT_SRC, AddressOf list_SortApplied)

        'Clean up data bindings
        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()

        _notesBinder.Close()
    End Sub
    ''' <summary>
    ''' Besides the bus handlers, subscribes to each battery already on the bus; with no bus, only
    ''' the base handlers are added.
    ''' </summary>
    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()

        '   Add handlers for each battery
        Dim b As Bus = myBus
        If Not b Is Nothing Then
            ExecuteForEach(b.Batteries, AddressOf AddBatteryHandlers, 500)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of AddBusHandlers; every battery subscription made there is removed here.
    ''' </summary>
    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()

        '   Remove handlers for each battery
        Dim b As Bus = myBus
        If Not b Is Nothing Then
            ExecuteForEach(b.Batteries, AddressOf RemoveBatteryHandlers, 500)
        End If
    End Sub
    ''' <summary>
    ''' Subscribes to a battery's reliability, fragility, specification-list and affiliated-value
    ''' changes so edits refresh the form; a null battery is ignored. Must stay symmetric with
    ''' RemoveBatteryHandlers.
    ''' </summary>
    Protected Overridable Sub AddBatteryHandlers(bat As Battery)
        If bat Is Nothing Then Return

        '   Add handlers for property changes
        AddUnreliableHandlers(bat)
        AddFragileHandlers(bat)

        Call AddAllListChangeEvents(bat, Me, "Specification")
        Call AddAllAffiliatedValueEvents(bat, Me)
    End Sub
    Protected Overridable Sub RemoveBatteryHandlers(bat As Battery)
        If bat Is Nothing Then Return

        '   Remove handlers for property changes
        RemoveUnreliableHandlers(bat)
        RemoveFragileHandlers(bat)

        Call RemoveAllListChangeEvents(bat, Me, "Specification")
        Call RemoveAllAffiliatedValueEvents(bat, Me)
    End Sub

    ''' <summary>
    ''' After undo or redo changes the data, any cell edit in progress is ended so the editor does
    ''' not keep a value the data no longer has.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        gridBats.FinishEditing()
    End Sub
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridBats.FinishEditing()
    End Sub

#End Region

#Region "Object Event Handlers"

#Region "Battery"

    ''' <summary>
    ''' A battery reorder is treated as a change to every row.
    ''' </summary>
    Private Sub myBus_MovedBattery(ByVal sender As Bus, ByVal args As MovedListItemWithUndoEventArgs(Of Battery)) Handles myBus.MovedBattery
        entity_ChangedProp_ForAll(sender, args)
    End Sub
    Private Sub myBus_MoveBatteryCanceled(ByVal sender As Bus, ByVal args As MoveListItemCanceledEventArgs(Of Battery)) Handles myBus.MoveBatteryCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub
    ''' <summary>
    ''' Binds the grid to the current bus's battery list, falling back to the empty list.
    ''' </summary>
    Private Sub RebindBatteryGrid()
        RebindGrid(gridBats, myBus.Batteries, EMPTY_BAT_SRC, AddressOf list_SortApplied)
    End Sub
    ''' <summary>
    ''' Cancels the grid's own row move and moves the battery in the bus list instead, so the move
    ''' raises bus events and can be undone. Grid rows include fixed header rows: with one fixed
    ''' row, dragging grid row 3 to position 1 moves list index 2 to index 0.
    ''' </summary>
    Private Sub gridBats_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridBats.BeforeDragRow
        e.Cancel = True

        Dim l As Integer = gridBats.Rows.Fixed

        myBus.Batteries.Move(e.Row - l, e.Position - l)
    End Sub
    Private Sub gridBats_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridBats.BeforeSort
        Call BeforeGridSort(gridBats, _batSortUndo, "battery", gridBats.Cols(e.Col).Caption)
    End Sub
    Private Sub gridBats_AfterSort(sender As Object, e As SortColEventArgs) Handles gridBats.AfterSort
        Call AfterGridSort(gridBats, _batSortUndo)
    End Sub

    ''' <summary>
    ''' Runs MyDataTester.Test, the battery's usability check, on each bound row and merges the
    ''' resulting row errors into the log.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(Of Battery)(gridBats, AddressOf MyDataTester.Test))
    End Function

    ''' <summary>
    ''' Subscribes to the new battery before reporting the change, so later edits to it are also
    ''' seen.
    ''' </summary>
    Private Sub myBus_AddedBattery(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of Battery)) Handles myBus.AddedBattery
        AddBatteryHandlers(args.Item)
        entity_ChangedProp_ForAll(sender, args)
    End Sub
    ''' <summary>
    ''' Shows why the add was refused using the add-failed message manager.
    ''' </summary>
    Private Sub myBus_AddBatteryCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of Battery)) Handles myBus.AddBatteryCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Runs before the battery is removed, while it is still part of the microgrid paths. Inside an
    ''' undo transaction the scan is skipped and _dangleList stays Nothing.
    ''' </summary>
    Private Sub myBus_RemovingBattery(ByVal sender As Bus, ByVal args As ModifyingListEventArgs(Of Battery)) Handles myBus.RemovingBattery
        If Not myUndoStack.InTransaction Then
            Dim paths As IList(Of Path) = myMicrogrid.BuildAllPaths()

            '   Get rid of all paths not containing this node and get all resulting assets (other than this one)
            _dangleList = GetUniqueAssets(paths, args.Item)
        End If
    End Sub
    ''' <summary>
    ''' Unsubscribes from the removed battery, asks about assets left dangling, and adds that
    ''' cleanup to the removal's undo pack before pushing it. If the push is refused, the form is
    ''' flagged for an error check.
    ''' </summary>
    Private Sub myBus_RemovedBattery(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of Battery)) Handles myBus.RemovedBattery
        RemoveBatteryHandlers(args.Item)

        Me(False, True, True) = True

        '  Code to deal with paths and dangling assets:
        PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        If Not UndoStack.Push(args.UndoPack) Then
            NeedsErrorCheck = True
        End If

        'reset the remove list
        _dangleList = Nothing
    End Sub
    ''' <summary>
    ''' Shows why the removal was refused using the remove-failed message manager.
    ''' </summary>
    Private Sub myBus_RemoveBatteryCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of Battery)) Handles myBus.RemoveBatteryCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

#End Region

    ''' <summary>
    ''' Ctrl+C, Ctrl+V and Delete are routed to the grid helpers; all other keys keep the grid's
    ''' default handling.
    ''' </summary>
    Private Sub gridBats_KeyDown(sender As Object, e As KeyEventArgs) Handles gridBats.KeyDown
        Dim ctrl As Boolean = e.Control

        If ctrl AndAlso e.KeyCode = Keys.C Then 'copy
            CopySelectedItemsToClipboard(e)
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then 'paste
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    ''' <summary>
    ''' Marks the key handled only when at least one battery was deleted; otherwise the grid's own
    ''' Delete behaviour runs. The named unbound columns are passed so the helper can tell them
    ''' apart from plain bound columns.
    ''' </summary>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        e.Handled = (OnDeleteFromSpecifiedUnreliableGrid(Of BatterySpec, Battery)(gridBats, myBus.Batteries, EachWordUpper(GetTypeName(Of Battery)("Name")), myBus.GetTypeAndIDString, Nothing, "SpecificationsCol", "FailModes", "FragCurves") > 0)
    End Sub
    ''' <summary>
    ''' Pastes into the bus's battery list using the bus as context and reports problems through the
    ''' paste-error manager; the key is always marked handled.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(Of Guid, Battery)(myBus.Batteries, gridBats, True, EachWordUpper(GetTypeName(Of Battery)("Name")), myBus.GetTypeAndIDString, MMPasteErrors, myBus)
        e.Handled = True
    End Sub
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selBats As IReadOnlyCollection(Of Battery) = gridBats.GetSelectedBoundRowItems(Of Battery)(True) 'this will make sure we get them in the order they appear in the grid

        ' With no rows selected the key is left unhandled and nothing is copied.
        If selBats.Count > 0 Then
            CopyItemsToClipboard(selBats, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridBats_MouseMove(sender As Object, e As MouseEventArgs) Handles gridBats.MouseMove
        ' Shows the description of the column under the mouse, taken from BAT_PROP_DESC.
        HandleAllToolTip(gridBats, BAT_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Builds the text of the unbound columns from the row's battery. One specification shows its
    ''' StringID, three show "3 Specification Options", and none leaves the value unset. Rows
    ''' without a battery, such as the new-row placeholder, are skipped.
    ''' </summary>
    Private Sub gridBats_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridBats.GetUnboundValue
        Dim iSpec As Integer = gridBats.Cols("SpecificationsCol").Index
        Dim iFM As Integer = gridBats.Cols("FailModes").Index
        Dim iBaselineSpec As Integer = gridBats.Cols("BaselineSpecCol").Index
        Dim iFC As Integer = gridBats.Cols("FragCurves").Index

        Dim bat As Battery = GetBoundRowItem(Of Battery)(gridBats, e.Row)
        If bat Is Nothing Then Exit Sub

        If iSpec = e.Col Then
            Dim specs As IKeyedCollectionWithUndo(Of Guid, BatterySpec) = bat.Specifications
            If specs.Count = 1 Then
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                e.Value = specs.Count & " Specification Options"
            End If
        ElseIf iFM = e.Col Then
            e.Value = MakePluralPhrase("Failure Mode", bat.FailureModes.Count, False, True)
        ElseIf iBaselineSpec = e.Col Then
            e.Value = bat.BaselineSpecification
        ElseIf iFC = e.Col Then
            e.Value = MakePluralPhrase("Fragility", bat.FragilityCurves.Count, False, True)
        End If
    End Sub
    ''' <summary>
    ''' Points the shared editors at the row's battery before a drop-down opens. The spec editor
    ''' serves both specification columns, and the SelectBaselineSpec flag tells it which one is
    ''' being edited.
    ''' </summary>
    Private Sub gridBats_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridBats.BeforeEdit
        Dim iSpec As Integer = gridBats.Cols("SpecificationsCol").Index
        Dim iBaselineSpec As Integer = gridBats.Cols("BaselineSpecCol").Index
        Dim iFM As Integer = gridBats.Cols("FailModes").Index
        Dim iFC As Integer = gridBats.Cols("FragCurves").Index

        Dim bat As Battery = GetBoundRowItem(Of Battery)(gridBats, e.Row)
        If bat Is Nothing Then
            ' The new-row placeholder has no battery. Opening the spec, baseline, failure-mode or
            ' fragility editor is blocked there.
            e.Cancel = (e.Col = iSpec) OrElse (e.Col = iFM) OrElse (e.Col = iBaselineSpec) OrElse (e.Col = iFC)
            Exit Sub
        End If

        If iSpec = e.Col Then
            _specEditor.Battery = bat
            _specEditor.SelectBaselineSpec = False
        ElseIf iBaselineSpec = e.Col Then
            _specEditor.Battery = bat
            _specEditor.SelectBaselineSpec = True
        ElseIf iFM = e.Col Then
            _fmEditor.Unreliable = bat
        ElseIf iFC = e.Col Then
            _fcEditor.Fragile = bat
        End If
    End Sub
    ''' <summary>
    ''' Gives keyboard focus to the editor inside the drop-down as soon as it opens; the same
    ''' pattern follows for fragility curves and failure modes.
    ''' </summary>
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' After the spec drop-down closes, the cell text is recomputed through GetUnboundValue so the
    ''' editor shows the new summary. Because this drop-down serves two columns, both column indexes
    ''' are checked.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridBats.Row
        Dim col As Integer = gridBats.Col
        Dim iSpec As Integer = gridBats.Cols("SpecificationsCol").Index
        Dim iBaselineSpec As Integer = gridBats.Cols("BaselineSpecCol").Index

        If col <> iSpec AndAlso col <> iBaselineSpec Then Exit Sub

        Dim args As New UnboundValueEventArgs(row, col, Nothing)
        Call gridBats_GetUnboundValue(gridBats, args)

        cddcSpecs.Value = args.Value
    End Sub

    ''' <summary>
    ''' Same refresh as for specifications, limited to the fragility column.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = gridBats.Row
        Dim col As Integer = gridBats.Col
        Dim iFC As Integer = gridBats.Cols("FragCurves").Index

        If col <> iFC Then Exit Sub

        Dim args As New UnboundValueEventArgs(row, col, Nothing)
        Call gridBats_GetUnboundValue(gridBats, args)

        cddcFragCurves.Value = args.Value
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Same refresh as for specifications, limited to the failure-mode column.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridBats.Row
        Dim col As Integer = gridBats.Col
        Dim iFM As Integer = gridBats.Cols("FailModes").Index

        If col <> iFM Then Exit Sub

        Dim args As New UnboundValueEventArgs(row, col, Nothing)
        Call gridBats_GetUnboundValue(gridBats, args)

        cddcFailModes.Value = args.Value
    End Sub

    ''' <summary>
    ''' Uses the battery on the grid's current row as the source and lets the shared helper apply
    ''' the value to the selected rows below it in list order.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of Battery, ValT), specSet As Action(Of Battery, ValT))
        Dim selSpec As Battery = GetBoundRowItem(Of Battery)(gridBats, gridBats.Row)
        Call UtilFuncs.DoCopyDown(selSpec, myBus.Batteries, gridBats.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the current row's values down for each column the selection spans. A column is
    ''' included when c1 &lt;= index &lt;= c2; for example, a selection over columns 3 to 6 includes
    ''' a failure-mode column at 5. Every copy goes into one sequential undo pack that is pushed
    ''' once, so a single undo reverts them all.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim selBat As Battery = GetBoundRowItem(Of Battery)(gridBats, gridBats.Row)
        If selBat Is Nothing Then Exit Sub

        Dim cr As CellRange = gridBats.Selection
        Dim iSpec As Integer = gridBats.Cols("SpecificationsCol").Index
        Dim iBaselineSpec As Integer = gridBats.Cols("BaselineSpecCol").Index
        Dim iFM As Integer = gridBats.Cols("FailModes").Index
        Dim iFC As Integer = gridBats.Cols("FragCurves").Index
        Dim iRC As Integer = gridBats.Cols("RetrofitCost").Index
        Dim [iN] As Integer = gridBats.Cols("Notes").Index

        Dim li As Integer = myBus.Batteries.IndexOf(selBat)

        Dim up As New UndoPack("Copy all selected items from " & selBat.GetTypeAndIDString & " down to all batteries below.", ICompoundUndoable.BehaviorType.Sequential)

        If cr.c1 <= iSpec AndAlso cr.c2 >= iSpec Then
            Call CopySpecsDown(Of BatterySpec, Battery)(myBus.Batteries, li, True, up)
        End If

        If cr.c1 <= iBaselineSpec AndAlso cr.c2 >= iBaselineSpec Then
            Call CopyBaselineSpecDown(Of BatterySpec, Battery)(myBus.Batteries, li, up)
        End If

        If cr.c1 <= iFM AndAlso cr.c2 >= iFM Then
            Call CopyFailureModesDown(myBus.Batteries, li, True, up)
        End If

        If cr.c1 <= iFC AndAlso cr.c2 >= iFC Then
            Call CopyFragilityCurvesDown(myBus.Batteries, li, True, up)
        End If

        ' Retrofit cost and notes always go through DoCopyDown with their column index, which
        ' decides from the selection whether to copy them.
        Call DoCopyDown(iRC, li, Function(spec) spec.RetrofitCost, (Sub(spec, val) spec.RetrofitCost(up) = val))
        Call DoCopyDown([iN], li, Function(spec) spec.Notes, (Sub(spec, val) spec.Notes(up) = val))
        UndoStack.Push(up)
    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown allows it and the selection reaches past the
    ''' StringID column. A selection ending at or before StringID cancels it.
    ''' </summary>
    Private Sub cmsBats_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsBats.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridBats)

        If Not e.Cancel Then
            If gridBats.Selection.c2 <= gridBats.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates a bus's batteries in two ways: error tests, which check missing data, and task
    ''' tests, which look for to-dos in notes. The form uses only Test, for its row marks.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _b As Bus

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _b)
        End Function
        Public Shared Function ErrorTest(entry As WizardTreeEntry, b As Bus) As Log
            Return ErrorTestUnreliables(entry, b.Batteries, "gridBats", AddressOf TestBatteryNoFailModes, Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Gathers the notes, StringID, failure-mode, specification and fragility checks for one
        ''' battery into a single log.
        ''' </summary>
        Protected Shared Function TestBatteryNoFailModes(bat As Battery) As Log
            Dim l As New Log

            l.AddEntry(bat.CheckNotes)
            l.AddEntry(bat.CheckStringID)

            bat.CheckHasFailureModes(l)
            bat.CheckHasSpecifications(l)
            bat.CheckHasFragilityCurves(l)

            Return l
        End Function
        ''' <summary>
        ''' Full usability check used for the grid's per-row error marks.
        ''' </summary>
        Public Shared Function Test(bat As Battery) As Log
            Return bat.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _b)
        End Function
        ''' <summary>
        ''' Task test over all the bus's batteries.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, b As Bus) As Log
            Return TaskTestUnreliables(entry, b.Batteries, "gridBats", Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Task test for one battery: looks for to-do items in its notes.
        ''' </summary>
        Public Shared Function TaskTest(bat As Battery) As Log
            Return bat.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(b As Bus)
            _b = b
        End Sub

    End Class

    ''' <summary>
    ''' Runs once before any form instance exists, filling the tooltip descriptions with the battery
    ''' wording.
    ''' </summary>
    Shared Sub New()
        BAT_PROP_DESC = New Dictionary(Of String, String)
        AddSpecifiedUnreliableColumnDescriptions(BAT_PROP_DESC, "battery")
    End Sub

#End Region

End Class
