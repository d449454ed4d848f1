' Shows and edits a water network's valves in a grid bound to the network's Valves list. Before a
' new network is set, and when the form closes, the grid is first rebound to a shared empty list
' so the old list's handlers are dropped; OnLoad then binds the real list and puts drop-down
' editors on the specification, failure mode and fragility columns. Network add, remove and move
' events attach or detach per-valve handlers and push undo packs onto the form's undo stack.
' Keyboard copy, paste and delete, row dragging, sorting and copy-down all go through shared grid
' helpers. The nested MyDataTester holds the validation used by the wizard and by the grid's row
' error marks.
Imports DRANONO
Imports System.ComponentModel
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports DRANONO.GUI.Controls
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Wizard.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Util
Imports Common.Undoing.Undoables
Imports Common.Undoing

Public Class frmWaterValves
    Inherits MDTWaterNetForm


#Region "Fields"

    ''' <summary>
    ''' Shared by all instances; DisplayCancellationReasons uses these to show why a removal or an
    ''' addition was refused.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Shared empty list that is never filled here; rebinding the grid to it detaches the grid from
    ''' a network's list, and RebindValveGrid also passes it as the fallback source.
    ''' </summary>
    Private Shared ReadOnly EMPTY_VALVE_SRC As New UIDObservableKeyedBindingList(Of WaterValve)
    ''' <summary>
    ''' Column tooltip texts, filled once by the shared constructor and read on every mouse move
    ''' over the grid.
    ''' </summary>
    Private Shared ReadOnly VALVE_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Each editor is created once per form and reused for every row; BeforeEdit points it at the
    ''' valve being edited, and OnFormClosed closes it.
    ''' </summary>
    Private ReadOnly _specEditor As New ucValveSpecSelector(False)
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _fcEditor As New ucEditFragilityCurves
    ''' <summary>
    ''' Only read in OnLoad, so setting InitialSelection after the form has loaded has no effect.
    ''' </summary>
    Private _initSel As WaterValve = Nothing
    ''' <summary>
    ''' Created in OnLoad and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Runs once, before any instance exists, so the tooltip table is ready for every form.
    ''' </summary>
    Shared Sub New()
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(VALVE_PROP_DESC, "valve")
    End Sub

    ''' <summary>
    ''' Each constructor runs the matching base constructor and then InitializeComponent, so the
    ''' designer controls exist before any handler can fire.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

    End Sub

    Public Sub New(wn As WaterNetwork)
        MyBase.New(wn)
        InitializeComponent()

    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(wn As WaterNetwork, parent As Form)
        MyBase.New(wn, parent)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(wn As WaterNetwork, parent As Form, utils As SubformUtilities)
        MyBase.New(wn, parent, utils)
        InitializeComponent()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The order in the setter matters: the grid is unbound first, so no row refreshes against the
    ''' old list while the base swaps networks, and is then bound to the new network's valves.
    ''' </summary>
    Public Overrides Property WaterNetwork As WaterNetwork
        Get
            Return MyBase.WaterNetwork
        End Get
        Set(value As WaterNetwork)
            ' Clear binding records before each set. This is required to make sure
            ' that data belonging to the previous system is not mixed with the
            ' newly set system.
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridValves, EMPTY_VALVE_SRC, EMPTY_VALVE_SRC, AddressOf list_SortApplied)

            MyBase.WaterNetwork = value
            RebindValveGrid()
        End Set
    End Property

    ''' <summary>
    ''' Write-only; the valve is selected and scrolled into view when the form loads.
    ''' </summary>
    Public WriteOnly Property InitialSelection As WaterValve
        Set(value As WaterValve)
            _initSel = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Factory that hands the private nested tester to callers such as the wizard.
    ''' </summary>
    Public Shared Function CreateDataTester(wn As WaterNetwork) As IWizardGridEntryTester
        Return New MyDataTester(wn)
    End Function

    ''' <summary>
    ''' Per-row valve errors are merged into the log returned by the base class, so both kinds of
    ''' error arrive in one log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The grid gets its default setup before binding, and the initial selection comes after
    ''' binding so the row exists. The spec drop-down serves two columns; BeforeEdit tells them
    ''' apart through SelectBaselineSpec.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridValves, True, True)
        RebindValveGrid()

        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(gridValves, _initSel)
        End If

        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor
        gridValves.Cols("FragCurves").Editor = cddcFragCurves
        gridValves.Cols("FailModes").Editor = cddcFailModes
        gridValves.Cols("SpecificationsCol").Editor = cddcSpecs
        gridValves.Cols("BaselineSpecCol").Editor = cddcSpecs

        _notesBinder = New FlexGridNoteEditorTie(gridValves, "Notes")
    End Sub

    ''' <summary>
    ''' Rebinding to the empty list must happen here, or the network's valve list would keep
    ''' handlers that point at this closed grid.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Make sure to disconnect all handlers linking the water network's 
        ' valve list to the grid.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridValves, EMPTY_VALVE_SRC, EMPTY_VALVE_SRC, AddressOf list_SortApplied)

        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Clears the per-row error marks on top of the base indicators.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        gridValves.ClearRowErrors(True, False)
    End Sub

    ''' <summary>
    ''' Hooks every valve already in the network; valves added later are hooked in
    ''' myWaterNet_AddedWaterValve.
    ''' </summary>
    Protected Overrides Sub AddWaterNetHandlers()
        MyBase.AddWaterNetHandlers()

        If myWaterNet IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of WaterValve)(myWaterNet.Valves, Sub(b As WaterValve) AddValveHandlers(b), 500)
        End If
    End Sub

    Protected Overrides Sub RemoveWaterNetHandlers()
        MyBase.RemoveWaterNetHandlers()

        If myWaterNet IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of WaterValve)(myWaterNet.Valves, Sub(b As WaterValve) RemoveValveHandlers(b), 500)
        End If
    End Sub

    ''' <summary>
    ''' Ignores Nothing. Hooks unreliability, fragility, changes to the Specification list and
    ''' affiliated values; RemoveValveHandlers undoes the same four, so the two must stay in step.
    ''' </summary>
    Protected Overridable Sub AddValveHandlers(t As WaterValve)
        If t Is Nothing Then Return

        AddUnreliableHandlers(t)
        AddFragileHandlers(t)
        AddAllListChangeEvents(t, Me, "Specification")
        AddAllAffiliatedValueEvents(t, Me)
    End Sub

    Protected Overridable Sub RemoveValveHandlers(t As WaterValve)
        If t Is Nothing Then Return

        RemoveUnreliableHandlers(t)
        RemoveFragileHandlers(t)
        RemoveAllListChangeEvents(t, Me, "Specification")
        RemoveAllAffiliatedValueEvents(t, Me)
    End Sub

    ''' <summary>
    ''' Ends any open cell edit so the cell shows the value restored by the redo rather than text
    ''' the editor still holds.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        gridValves.FinishEditing()
    End Sub

    ''' <summary>
    ''' Same as after a redo: closes the open cell editor so the grid reflects the undone state.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridValves.FinishEditing()
    End Sub

    ''' <summary>
    ''' A reordered valve is treated like a property change on all valves, so the form refreshes as
    ''' it does for any other edit.
    ''' </summary>
    Private Sub myWaterNet_MovedWaterValve(sender As WaterNetwork, args As MovedListItemWithUndoEventArgs(Of WaterValve)) Handles myWaterNet.MovedWaterValve
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myWaterNet_MoveWaterValveCanceled(sender As WaterNetwork, args As MoveListItemCanceledEventArgs(Of WaterValve)) Handles myWaterNet.MoveWaterValveCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' Binds the grid to the current network's valve list; the sort callback stays the same as in
    ''' the unbinding calls.
    ''' </summary>
    Private Sub RebindValveGrid()
        RebindGrid(gridValves, myWaterNet.Valves, EMPTY_VALVE_SRC, AddressOf list_SortApplied)
    End Sub

    ''' <summary>
    ''' The grid's own row move is cancelled and the underlying list is moved instead, so the change
    ''' goes through the network and comes back as MovedWaterValve. Fixed rows are subtracted to
    ''' turn grid rows into list indices: with one fixed row, dragging row 3 to position 1 calls
    ''' Move(2, 0).
    ''' </summary>
    Private Sub gridValves_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridValves.BeforeDragRow
        e.Cancel = True
        Dim fr As Integer = gridValves.Rows.Fixed
        myWaterNet.Valves.Move(e.Row - fr, e.Position - fr)
    End Sub

    ''' <summary>
    ''' Carries the sort's undo state from BeforeSort to AfterSort.
    ''' </summary>
    Private _valveSortUndo As UndoableSort(Of WaterValve)

    ''' <summary>
    ''' The column caption is passed to the sort helper to describe the sort being recorded.
    ''' </summary>
    Private Sub gridValves_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridValves.BeforeSort
        UtilFuncs.BeforeGridSort(Of WaterValve)(gridValves, _valveSortUndo, "valve", gridValves.Cols(e.Col).Caption)
    End Sub

    Private Sub gridValves_AfterSort(sender As Object, e As SortColEventArgs) Handles gridValves.AfterSort
        AfterGridSort(Of WaterValve)(gridValves, _valveSortUndo)
    End Sub

    ''' <summary>
    ''' Tests each bound row with MyDataTester.Test and merges the resulting errors into the given
    ''' log after ValidateLog has been applied to it.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(gridValves.UpdateRowErrors(Function(e As WaterValve) MyDataTester.Test(e), True, False))
    End Function

    ''' <summary>
    ''' The new valve is hooked at once, and its undo pack is pushed so the addition can be undone
    ''' from this form.
    ''' </summary>
    Private Sub myWaterNet_AddedWaterValve(sender As WaterNetwork, args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterValve)) Handles myWaterNet.AddedWaterValve
        AddValveHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Unlike a completed addition, this passes False in the third flag and pushes no undo pack,
    ''' since nothing changed; the reasons are shown with the Addition Failed message.
    ''' </summary>
    Private Sub myWaterNet_AddWaterValveCanceled(sender As WaterNetwork, args As Common.Events.ModifyListCanceledEventArgs(Of WaterValve)) Handles myWaterNet.AddWaterValveCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Unhooks the removed valve and pushes its undo pack, mirroring myWaterNet_AddedWaterValve.
    ''' </summary>
    Private Sub myWaterNet_RemovedWaterValve(sender As WaterNetwork, args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterValve)) Handles myWaterNet.RemovedWaterValve
        RemoveValveHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows the refusal with the Deletion Failed message; no undo pack is pushed.
    ''' </summary>
    Private Sub myWaterNet_RemoveWaterValveCanceled(sender As WaterNetwork, args As Common.Events.ModifyListCanceledEventArgs(Of WaterValve)) Handles myWaterNet.RemoveWaterValveCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Ctrl+C and Ctrl+V are checked first; Delete is handled with or without Ctrl, since its
    ''' branch does not test the modifier.
    ''' </summary>
    Private Sub gridValves_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridValves.KeyDown
        Dim ctrlDown As Boolean = e.Control
        If ctrlDown AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrlDown AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    ''' <summary>
    ''' The key counts as handled only when the helper reports more than zero deletions, so
    ''' otherwise the grid's default Delete handling still runs.
    ''' </summary>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        e.Handled = (UtilFuncs.OnDeleteFromSpecifiedUnreliableGrid(Of WaterValveSpec, WaterValve)(gridValves,
                                                                                                 myWaterNet.Valves,
                                                                                                 EachWordUpper(GetTypeName(Of WaterValve)("Name")),
                                                                                                 myWaterNet.GetTypeAndIDString,
                                                                                                 Nothing,
                                                                                                 "SpecificationsCol",
                                                                                                 "FailModes",
                                                                                                 "FragCurves") > 0)
    End Sub

    ''' <summary>
    ''' Always marks the key handled, so the grid never runs its own paste.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(myWaterNet.Valves,
                                gridValves,
                                True,
                                EachWordUpper(GetTypeName(Of WaterValve)("Name")),
                                myWaterNet.GetTypeAndIDString,
                                MMPasteErrors,
                                New Object() {myWaterNet})
        e.Handled = True
    End Sub

    ''' <summary>
    ''' With an empty selection the key is left unhandled and passes on to the grid.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selItems As IReadOnlyCollection(Of WaterValve) = gridValves.GetSelectedBoundRowItems(Of WaterValve)(True)
        If selItems.Count > 0 Then
            CopyItemsToClipboard(selItems, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The valve in the grid's current row is the source; the helper gets the selection, the target
    ''' column and the source's list index l, and uses valGet to read the value and specSet to write
    ''' it.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of WaterValve, ValT), specSet As Action(Of WaterValve, ValT))
        UtilFuncs.DoCopyDown(Of WaterValve, ValT)(gridValves.GetBoundRowItem(Of WaterValve)(gridValves.Row), myWaterNet.Valves, gridValves.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' All copies share one sequential UndoPack, so a single undo reverts the whole copy-down. A
    ''' column is copied only when the selection's c1..c2 range includes it: with a selection over
    ''' columns 5 to 7 and specifications at column 6, specifications are copied. The pack is pushed
    ''' whenever a current valve exists, even if no column matched.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim u As UndoPack = Nothing
        Dim prev As WaterValve = gridValves.GetBoundRowItem(Of WaterValve)(gridValves.Row)

        If prev IsNot Nothing Then
            Dim sel As CellRange = gridValves.Selection
            Dim iSpecs As Integer = gridValves.Cols("SpecificationsCol").Index
            Dim iBaseSpec As Integer = gridValves.Cols("BaselineSpecCol").Index
            Dim iFailModes As Integer = gridValves.Cols("FailModes").Index
            Dim iFrag As Integer = gridValves.Cols("FragCurves").Index
            Dim iCost As Integer = gridValves.Cols("RetrofitCost").Index
            Dim iElev As Integer = gridValves.Cols("Elevation").Index
            Dim iNotes As Integer = gridValves.Cols("Notes").Index
            ' The source's position in the list; copy-down affects the valves that follow it in
            ' list order.
            Dim l As Integer = myWaterNet.Valves.IndexOf(prev)

            u = New UndoPack($"Copy all selected items from {prev.GetTypeAndIDString} down to all valves below.",
                               ICompoundUndoable.BehaviorType.Sequential)

            If sel.c1 <= iSpecs AndAlso sel.c2 >= iSpecs Then CopySpecsDown(Of WaterValveSpec, WaterValve)(myWaterNet.Valves, l, True, u)
            If sel.c1 <= iBaseSpec AndAlso sel.c2 >= iBaseSpec Then CopyBaselineSpecDown(Of WaterValveSpec, WaterValve)(myWaterNet.Valves, l, u)
            If sel.c1 <= iFailModes AndAlso sel.c2 >= iFailModes Then CopyFailureModesDown(Of WaterValve)(myWaterNet.Valves, l, True, u)
            If sel.c1 <= iFrag AndAlso sel.c2 >= iFrag Then CopyFragilityCurvesDown(Of WaterValve)(myWaterNet.Valves, l, True, u)
            DoCopyDown(iCost, l, Function(v As WaterValve) v.RetrofitCost, Sub(v As WaterValve, val As Decimal) v.RetrofitCost(u) = val)
            DoCopyDown(iElev, l, Function(v As WaterValve) v.Elevation, Sub(v As WaterValve, val As Double) v.Elevation(u) = val)
            DoCopyDown(iNotes, l, Function(v As WaterValve) v.Notes, Sub(v As WaterValve, val As String) v.Notes(u) = val)
            UndoStack.Push(u)
        End If
    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown allows it and the selection reaches past the
    ''' StringID column. For example, with StringID at index 2, a selection ending at column 2
    ''' cancels the menu.
    ''' </summary>
    Private Sub cmsValves_Opening(sender As Object, e As CancelEventArgs) Handles cmsValves.Opening
        e.Cancel = (Not UtilFuncs.CheckShouldCopyDown(Me, gridValves))
        If Not e.Cancel Then
            If gridValves.Selection.c2 <= gridValves.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the hovered column's text in VALVE_PROP_DESC and shows it in the tooltip.
    ''' </summary>
    Private Sub gridValves_MouseMove(sender As Object, e As MouseEventArgs) Handles gridValves.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridValves, VALVE_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Supplies the display text for the computed columns. Specifications show the single spec's
    ''' StringID, or a count for several (three specs give "3 Specification Options"); with none the
    ''' handler exits and the cell stays unset. Rows with no bound valve get nothing.
    ''' </summary>
    Private Sub gridValves_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridValves.GetUnboundValue
        Const specBaseName As String = "SpecificationsCol"
        Const failModesName As String = "FailModes"
        Const baseSpecName As String = "BaselineSpecCol"
        Const fragCurvesName As String = "FragCurves"
        Dim iSpecCol As Integer = gridValves.Cols(specBaseName).Index
        Dim iFMCol As Integer = gridValves.Cols(failModesName).Index
        Dim iBSCol As Integer = gridValves.Cols(baseSpecName).Index
        Dim iFCCol As Integer = gridValves.Cols(fragCurvesName).Index
        Dim v As WaterValve = gridValves.GetBoundRowItem(Of WaterValve)(e.Row)

        If v IsNot Nothing Then
            If e.Col = iSpecCol Then
                Dim str As String
                Dim specs As IKeyedCollectionWithUndo(Of Guid, WaterValveSpec) = v.Specifications

                If specs.Count = 1 Then
                    str = specs(0).StringID
                ElseIf specs.Count > 1 Then
                    str = specs.Count & " Specification Options"
                Else
                    Exit Sub
                End If

                e.Value = str
            ElseIf e.Col = iFMCol Then
                e.Value = MakePluralPhrase("Failure Mode", v.FailureModes.Count, False, True)
            ElseIf e.Col = iBSCol Then
                e.Value = v.BaselineSpecification
            ElseIf e.Col = iFCCol Then
                e.Value = MakePluralPhrase("Fragility", v.FragilityCurves.Count, False, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Points the shared drop-down editors at this row's valve before the edit starts. On a row
    ''' with no bound valve, edits to the four editor-backed columns are cancelled; other columns
    ''' stay editable.
    ''' </summary>
    Private Sub gridValves_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridValves.BeforeEdit
        Const specBaseName As String = "SpecificationsCol"
        Const baseSpecName As String = "BaselineSpecCol"
        Const failModesName As String = "FailModes"
        Const fragCurvesName As String = "FragCurves"
        Dim iSpecCol As Integer = gridValves.Cols(specBaseName).Index
        Dim iBSCol As Integer = gridValves.Cols(baseSpecName).Index
        Dim iFMCol As Integer = gridValves.Cols(failModesName).Index
        Dim iFCCol As Integer = gridValves.Cols(fragCurvesName).Index
        Dim v As WaterValve = gridValves.GetBoundRowItem(Of WaterValve)(e.Row)

        If v Is Nothing Then
            ' If no valve, don't allow edit of spec, baseline, failure mode or fragility column.
            e.Cancel = (e.Col = iSpecCol OrElse e.Col = iBSCol OrElse e.Col = iFMCol OrElse e.Col = iFCCol)
        ElseIf iSpecCol = e.Col Then
            _specEditor.WaterValve = v
            _specEditor.SelectBaselineSpec = False
        ElseIf iBSCol = e.Col Then
            _specEditor.WaterValve = v
            _specEditor.SelectBaselineSpec = True
        ElseIf iFMCol = e.Col Then
            _fmEditor.Unreliable = v
        ElseIf iFCCol = e.Col Then
            _fcEditor.Fragile = v
        End If
    End Sub

    ''' <summary>
    ''' Gives keyboard focus to the editor as soon as the drop-down shows.
    ''' </summary>
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' After the editor closes, the summary text is rebuilt by calling gridValves_GetUnboundValue
    ''' directly for the current cell and written into the drop-down's Value, so the cell shows the
    ''' updated summary rather than the editor's leftover value.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridValves.Row
        Dim col As Integer = gridValves.Col
        Dim iSpecCol As Integer = gridValves.Cols("SpecificationsCol").Index
        Dim iBSCol As Integer = gridValves.Cols("BaselineSpecCol").Index

        If col = iSpecCol OrElse col = iBSCol Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridValves_GetUnboundValue(gridValves, args)
            cddcSpecs.Value = args.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Same refresh as for the spec drop-down, limited to the failure mode column.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridValves.Row
        Dim col As Integer = gridValves.Col

        If col = gridValves.Cols("FailModes").Index Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridValves_GetUnboundValue(gridValves, args)
            cddcFailModes.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Same refresh for the fragility column.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = gridValves.Row
        Dim col As Integer = gridValves.Col

        If col = gridValves.Cols("FragCurves").Index Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridValves_GetUnboundValue(gridValves, args)
            cddcFragCurves.Value = args.Value
        End If
    End Sub

#End Region

#Region "Subclasses"

    ''' <summary>
    ''' Validation for valves. TestEntry with a manager runs error checks, and TestEntry without one
    ''' runs task checks on notes; the shared overloads let callers test a network without an
    ''' instance.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _wn As WaterNetwork

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _wn)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            ' Uses TestTransNoFailModes as the per-valve check and names this form's grid and its
            ' FailModes column for the shared helper.
            Return ErrorTestUnreliables(entry, wn.Valves, "gridValves", AddressOf TestTransNoFailModes, Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Gathers the notes, string ID, failure mode and specification checks into one log.
        ''' </summary>
        Protected Shared Function TestTransNoFailModes(t As WaterValve) As Log
            Dim errLog As New Log

            errLog.AddEntry(t.CheckNotes)
            errLog.AddEntry(t.CheckStringID)
            t.CheckHasFailureModes(errLog)
            t.CheckHasSpecifications(errLog)

            Return errLog
        End Function

        ''' <summary>
        ''' Full usability check, used by UpdateRowErrorIndicators for each row.
        ''' </summary>
        Public Shared Function Test(t As WaterValve) As Log
            Return t.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _wn)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            Return TaskTestUnreliables(entry, wn.Valves, "gridValves", Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Task check for one valve: looks for to-do items in its notes.
        ''' </summary>
        Public Shared Function TaskTest(t As WaterValve) As Log
            Return t.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' Keeps the network for the instance TestEntry overloads.
        ''' </summary>
        Public Sub New(wn As WaterNetwork)
            _wn = wn
        End Sub

    End Class

#End Region

End Class
