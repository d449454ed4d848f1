' Edits the wind generators of one Bus in the gridGens FlexGrid. The grid is bound to the bus's
' WindGenerators list, or to a shared empty list when there is no bus or the form is closing.
' Specification, failure-mode, fragility and wind-resource cells are unbound: GetUnboundValue
' supplies their text, and drop-down controls hosting reusable editors change them after
' BeforeEdit or DropDownOpened points those editors at the row's generator. Bus add, remove and
' move events hook or unhook per-generator handlers and push undo packs. A removal captures
' dangling assets in RemovingWindGenerator and prompts about them in RemovedWindGenerator. The
' nested MyDataTester supplies error and to-do checks for row indicators and the wizard.
Imports DRANONO
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common.Collections
Imports Common.Databinding
Imports Common.Undoing

Public Class frmWindGens
    Inherits MDTBusForm
#Region "Static"
    ''' <summary>
    ''' Shared by all instances: the two "Failed" managers show cancellation reasons in the add and
    ''' remove canceled handlers, and MMDanglingAssets is passed to PromptForAssetRemoval after a
    ''' removal.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")

    ''' <summary>
    ''' Placeholder list that every RebindGrid call uses as its second argument, and as the data
    ''' source when there is no bus, so the grid is never left bound to a stale generator list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_GEN_SRC As UIDObservableKeyedBindingList(Of WindGenerator)
    ''' <summary>
    ''' Maps column names to tooltip text, read by gridGens_MouseMove.
    ''' </summary>
    Private Shared ReadOnly GEN_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Runs once before the type is first used, so every form shares the same placeholder list and
    ''' descriptions; AddSpecifiedUnreliableColumnDescriptions adds the entries for the columns
    ''' inherited from unreliable entities, using "wind generator" as the noun.
    ''' </summary>
    Shared Sub New()
        EMPTY_GEN_SRC = New UIDObservableKeyedBindingList(Of WindGenerator)
        Dim spg As New Dictionary(Of String, String)
        spg.Add("Networked", Generator(Of WindGeneratorSpec).NetworkedDescription)
        spg.Add("WindResource", WindGenerator.WindResourceDescription)
        GEN_PROP_DESC = spg
        AddSpecifiedUnreliableColumnDescriptions(GEN_PROP_DESC, "wind generator")
    End Sub


#End Region

    ''' <summary>
    ''' Each constructor forwards to the base and then builds the controls; none binds the grid,
    ''' which happens in OnLoad and in the Bus setter.
    ''' </summary>
    Public Sub New()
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

#Region "Properties, Fields, & Events"

    ''' <summary>
    ''' Holds the undoable sort between gridGens_BeforeSort and gridGens_AfterSort.
    ''' </summary>
    Private _genSortUndo As UndoableSort(Of WindGenerator)
    ''' <summary>
    ''' The editors are created once per form and reused for every row; OnLoad puts them inside the
    ''' drop-down controls and OnFormClosed closes them.
    ''' </summary>
    Private ReadOnly _specEditor As New ucWindGenSpecSelector(False)
    Private ReadOnly _fmEditor As New ucEditFailureModes()
    Private ReadOnly _fcEditor As New ucEditFragilityCurves()
    Private ReadOnly _windResourceSelector As New ucWindResourceSelector()
    ''' <summary>
    ''' Filled by myBus_RemovingWindGenerator, then used and reset to Nothing by
    ''' myBus_RemovedWindGenerator. It stays Nothing when the removal happens inside an undo-stack
    ''' transaction.
    ''' </summary>
    Private _dangleList As HashSet(Of Common.Entities.IEntity)
    ''' <summary>
    ''' Set through InitialSelection before the form loads; OnLoad scrolls to it once the grid is
    ''' bound.
    ''' </summary>
    Private _initSel As WindGenerator = Nothing
    Private _notesBinder As Common.Entities.GUI.FlexGridNoteEditorTie

    Public Overrides Property Bus As Bus
        Set
            ' The grid is unbound first so it never shows the old bus's list while the base class
            ' swaps buses and handlers. It is then rebound to the new bus, or to the empty list if
            ' the new bus is Nothing.
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)
            MyBase.Bus = value
            RebindGeneratorGrid()
        End Set
        Get
            Return MyBase.Bus
        End Get
    End Property

    ''' <summary>
    ''' Gives wizard code a tester for a given bus without opening this form.
    ''' </summary>
    Public Shared Function CreateDataTester(b As Bus) As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

    ''' <summary>
    ''' Check the Wind Generators for usability.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Base-form indicators are collected first, and the per-row results are merged into the
        ' same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridGens, True, False)
    End Sub

    Public WriteOnly Property InitialSelection As WindGenerator
        Set(value As WindGenerator)
            _initSel = value
        End Set
    End Property
#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' The grid is rebound to the empty list so it no longer references the bus's generators. Each
    ''' reusable editor and the notes binder is then closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _windResourceSelector.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        'Initialize the grid
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridGens, True, True)
        ' Binding must come before SelectAndScrollToRow, which looks up the bound row for
        ' _initSel.
        RebindGeneratorGrid()
        If _initSel IsNot Nothing Then SelectAndScrollToRow(gridGens, _initSel)

        ' Each drop-down control hosts one editor form, and the grid columns then use those
        ' controls as cell editors. SpecificationsCol and BaselineSpecCol share cddcSpecs, and
        ' BeforeEdit sets SelectBaselineSpec to tell them apart.
        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor
        cddcWindResources.DropDownForm = _windResourceSelector
        gridGens.Cols("FailModes").Editor = cddcFailModes
        gridGens.Cols("FragCurves").Editor = cddcFragCurves
        gridGens.Cols("SpecificationsCol").Editor = cddcSpecs
        gridGens.Cols("WindResource").Editor = cddcWindResources
        gridGens.Cols("BaselineSpecCol").Editor = cddcSpecs
        'Initialize notes editing
        _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridGens, "Notes")
    End Sub

    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()
        ' Hooks every generator already on the bus. Generators added later are hooked in
        ' myBus_AddedWindGenerator and unhooked in myBus_RemovedWindGenerator.
        If myBus IsNot Nothing Then Common.Threading.UtilFuncs.ExecuteForEach(myBus.WindGenerators, AddressOf AddWindGeneratorHandlers, 500)
    End Sub
    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()
        If myBus IsNot Nothing Then Common.Threading.UtilFuncs.ExecuteForEach(myBus.WindGenerators, AddressOf RemoveWindGeneratorHandlers, 500)
    End Sub

    ''' <summary>
    ''' Null generators are skipped. This method and RemoveWindGeneratorHandlers must stay mirror
    ''' images, each touching the same four kinds of event including list changes of
    ''' "Specification", or handlers would leak or be missed.
    ''' </summary>
    Protected Overridable Sub AddWindGeneratorHandlers(gen As WindGenerator)
        If gen IsNot Nothing Then
            AddUnreliableHandlers(gen)
            AddFragileHandlers(gen)
            AddAllAffiliatedValueEvents(gen, Me)
            AddAllListChangeEvents(gen, Me, "Specification")
        End If
    End Sub
    Protected Overridable Sub RemoveWindGeneratorHandlers(gen As WindGenerator)
        If gen IsNot Nothing Then
            RemoveUnreliableHandlers(gen)
            RemoveFragileHandlers(gen)
            RemoveAllAffiliatedValueEvents(gen, Me)
            RemoveAllListChangeEvents(gen, Me, "Specification")
        End If
    End Sub

    ''' <summary>
    ''' Ends any active cell edit once a redo or undo has changed the data, so an open editor does
    ''' not linger over old values.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridGens.FinishEditing()
    End Sub
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridGens.FinishEditing()
    End Sub

    ''' <summary>
    ''' A failure-mode change is reported like any other property change, and the added mode is
    ''' hooked so its own edits are tracked. The removal handler below unhooks the mode in the same
    ''' way.
    ''' </summary>
    Private Sub gen_AddedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of FailureMode))
        Me.entity_ChangedProp_ForAll(sender, args)
        AddFailureModeHandlers(args.Item)
    End Sub
    Private Sub gen_RemovedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of FailureMode))
        Me.entity_ChangedProp_ForAll(sender, args)
        RemoveFailureModeHandlers(args.Item)
    End Sub


    ''' <summary>
    ''' Moves and canceled moves go through the form's generic change and cancel handlers.
    ''' </summary>
    Private Sub myBus_MovedWindGenerator(sender As Bus, args As Common.Databinding.MovedListItemWithUndoEventArgs(Of WindGenerator)) Handles myBus.MovedWindGenerator
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub
    Private Sub myBus_MoveWindGeneratorCanceled(sender As Bus, args As Common.Databinding.MoveListItemCanceledEventArgs(Of WindGenerator)) Handles myBus.MoveWindGeneratorCanceled
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

    Private Sub RebindGeneratorGrid()
        If myBus Is Nothing Then
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        Else
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, myBus.WindGenerators, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        End If
    End Sub

    ''' <summary>
    ''' The grid's own row move is canceled, and the item is moved in the bus list instead so the
    ''' binding redraws it. Grid rows include fixed header rows, so subtracting Rows.Fixed converts
    ''' them to list indices. With one fixed row, dragging grid row 3 to row 1 moves list item 2 to
    ''' index 0.
    ''' </summary>
    Private Sub gridGens_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridGens.BeforeDragRow
        e.Cancel = True
        Dim hdrs As Integer = gridGens.Rows.Fixed
        myBus.WindGenerators.Move(e.Row - hdrs, e.Position - hdrs)
    End Sub

    ''' <summary>
    ''' BeforeGridSort and AfterGridSort share _genSortUndo to make a column sort undoable, and the
    ''' column caption describes the sort.
    ''' </summary>
    Private Sub gridGens_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridGens.BeforeSort
        BeforeGridSort(gridGens, _genSortUndo, "wind generator", gridGens.Cols(e.Col).Caption)
    End Sub
    Private Sub gridGens_AfterSort(sender As Object, e As SortColEventArgs) Handles gridGens.AfterSort
        Me.AfterGridSort(gridGens, _genSortUndo)
    End Sub

    ''' <summary>
    ''' Each bound generator is checked with MyDataTester.Test, which calls VerifyUsability. The
    ''' per-row results are merged into the given log after ValidateLog has run on it.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridGens, Function(gen As WindGenerator) MyDataTester.Test(gen)))
    End Function

    ''' <summary>
    ''' Hooks the new generator, sets the form's indexed flags, and pushes the add's undo pack so
    ''' the addition can be undone.
    ''' </summary>
    Private Sub myBus_AddedWindGenerator(sender As Bus, args As Common.Events.ModifiedListWithUndoEventArgs(Of WindGenerator)) Handles myBus.AddedWindGenerator
        AddWindGeneratorHandlers(args.Item)
        Me(False, True, True, True) = True
        MyBase.UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Shows why the add was refused; the indexed flags differ from the added case only in the
    ''' third argument.
    ''' </summary>
    Private Sub myBus_AddWindGeneratorCanceled(sender As Bus, args As Common.Events.ModifyListCanceledEventArgs(Of WindGenerator)) Handles myBus.AddWindGeneratorCanceled
        DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Runs before the generator leaves the bus, so the microgrid paths still pass through it.
    ''' Assets unique to those paths are kept for the prompt after removal. Inside an undo-stack
    ''' transaction this step is skipped.
    ''' </summary>
    Private Sub myBus_RemovingWindGenerator(sender As Bus, args As Common.Events.ModifyingListEventArgs(Of WindGenerator)) Handles myBus.RemovingWindGenerator
        If Not Me.undoStack.InTransaction Then
            'Get the network paths through the object
            Dim pl As IList(Of Path) = myMicrogrid.BuildAllPaths()
            Me._dangleList = GetUniqueAssets(pl, args.Item)
        End If
    End Sub
    ''' <summary>
    ''' Unhooks the generator and prompts about the assets captured in myBus_RemovingWindGenerator,
    ''' passing the removal's undo pack. If the stack refuses the pack, an error check is requested.
    ''' The list is then cleared so a later removal cannot reuse it.
    ''' </summary>
    Private Sub myBus_RemovedWindGenerator(sender As Bus, args As Common.Events.ModifiedListWithUndoEventArgs(Of WindGenerator)) Handles myBus.RemovedWindGenerator
        RemoveWindGeneratorHandlers(args.Item)
        Me(False, True, True, True) = True
        'Take care of dangling assets
        PromptForAssetRemoval(args.Item, args.UndoPack, Me._dangleList, MMDanglingAssets)
        If Not MyBase.UndoStack.Push(args.UndoPack) Then Me.NeedsErrorCheck = True
        Me._dangleList = Nothing
    End Sub
    Private Sub myBus_RemoveWindGeneratorCanceled(sender As Bus, args As Common.Events.ModifyListCanceledEventArgs(Of WindGenerator)) Handles myBus.RemoveWindGeneratorCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False, True) = True
    End Sub

#End Region

#Region "UI Element Events"
#Region "Grid Events"

    ''' <summary>
    ''' Ctrl+C copies, Ctrl+V pastes and Delete deletes. Delete first tries to delete whole selected
    ''' rows; only when nothing was deleted does it fall back to clearing the selected cells.
    ''' </summary>
    Private Sub gridGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridGens.KeyDown
        Dim ctrl As Boolean = e.Control
        If ctrl AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            If DeleteSelectedItems(gridGens, myBus.WindGenerators, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WindGenerator)("Name")),
                        myBus.GetTypeAndIDString(), Nothing, True) > 0 Then
                e.Handled = True
            Else
                ' containsWR is true when the selection spans the WindResource column; areWRCells
                ' is true when it covers only that column. The undo description is set only for
                ' more than one generator, and a single generator gets String.Empty. For example,
                ' three generators selected across WindResource and Notes give the "multiple
                ' properties" text.
                Dim wrIndex As Integer = gridGens.Cols("WindResource").Index
                Dim cr As CellRange = gridGens.Selection
                Dim containsWR As Boolean = cr.ContainsCol(wrIndex)
                Dim areWRCells As Boolean = cr.c1 = wrIndex AndAlso cr.c2 = wrIndex
                Dim selGens = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of WindGenerator)(gridGens, False)
                Dim ut As UndoPack = Nothing
                If containsWR Then
                    'Clear all selected Wind Generators' type variables
                    If areWRCells Then
                        ut = New UndoPack(If(selGens.Count > 1, "Clear wind resource from multiple wind generators.", String.Empty))
                    Else
                        ut = New UndoPack(If(selGens.Count > 1, "Clear multiple properties from multiple wind generators.", String.Empty))
                    End If
                    For Each g In selGens : g.WindResource(ut) = Nothing : Next
                    e.Handled = True
                End If

                ' The specification, failure-mode and fragility cells are cleared by the shared
                ' helper, using the same pack ut, which is Nothing when WindResource was not
                ' selected. The key counts as handled if that helper cleared anything or a wind
                ' resource was cleared above.
                e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of WindGeneratorSpec, WindGenerator)(
                        gridGens, myBus.WindGenerators, "Wind Generator", myBus.GetTypeAndIDString(),
                        ut, "SpecificationsCol", "FailModes", "FragCurves") > 0 OrElse e.Handled
            End If
        End If
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        'Note that right now, this just imports to the bus's WindGenerators list..just passing the grid for sorting purposes 
        PasteItemsFromClipboard(myBus.WindGenerators, gridGens, True,
                                Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WindGenerator)("Name")),
                                myBus.GetTypeAndIDString(), MMPasteErrors, myBus)
        ' The key is marked handled even when the paste reports errors, so the grid does not run
        ' its own paste.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The key is handled only when bound items are selected; otherwise Ctrl+C falls through to the
    ''' grid.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim sb = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of WindGenerator)(gridGens, True)
        If sb.Count > 0 Then
            CopyItemsToClipboard(sb, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridGens_MouseMove(sender As Object, e As MouseEventArgs) Handles gridGens.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridGens, GEN_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Supplies display text for the unbound columns. Column indices are looked up by name on every
    ''' call, so reordering columns does not break it. Rows without a bound generator get no value.
    ''' One specification shows its StringID, three show "3 Specification Options", and zero leaves
    ''' the cell empty.
    ''' </summary>
    Private Sub gridGens_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridGens.GetUnboundValue
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim failCol As Integer = gridGens.Cols("FailModes").Index
        Dim windResourceCol As Integer = gridGens.Cols("WindResource").Index
        Dim baseSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index
        Dim fragCurveCol As Integer = gridGens.Cols("FragCurves").Index
        Dim gen As WindGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindGenerator)(gridGens, e.Row)
        If gen IsNot Nothing Then
            If e.Col = specCol Then
                Dim specs As IKeyedCollectionWithUndo(Of Guid, WindGeneratorSpec) = gen.Specifications
                If specs.Count = 1 Then
                    e.Value = specs(0).StringID
                ElseIf specs.Count > 1 Then
                    e.Value = specs.Count & " Specification Options"
                End If
            ElseIf e.Col = failCol Then
                e.Value = Common.Util.UtilFuncs.MakePluralPhrase("Failure Mode", gen.FailureModes.Count, False, True)
            ElseIf e.Col = windResourceCol Then
                If gen.WindResource IsNot Nothing Then
                    e.Value = gen.WindResource.StringID
                End If
            ElseIf e.Col = baseSpecCol Then
                e.Value = gen.BaselineSpecification
            ElseIf e.Col = fragCurveCol Then
                e.Value = Common.Util.UtilFuncs.MakePluralPhrase("Fragility", gen.FragilityCurves.Count, False, True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' On a row with no generator, editing is canceled for the four editor-backed columns.
    ''' Otherwise the matching editor is pointed at the row's generator, and for specifications it
    ''' is told whether the cell is the baseline. The wind-resource selector is set up in
    ''' cddcWindResources_DropDownOpened instead.
    ''' </summary>
    Private Sub gridGens_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridGens.BeforeEdit
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index
        Dim failCol As Integer = gridGens.Cols("FailModes").Index
        Dim fragCurveCol As Integer = gridGens.Cols("FragCurves").Index
        Dim gen As WindGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindGenerator)(gridGens, e.Row)
        If gen Is Nothing Then
            e.Cancel = e.Col = specCol OrElse e.Col = baseSpecCol OrElse e.Col = failCol OrElse e.Col = fragCurveCol
        Else
            If specCol = e.Col Then
                _specEditor.WindGenerator = gen
                _specEditor.SelectBaselineSpec = False
            ElseIf baseSpecCol = e.Col Then
                _specEditor.WindGenerator = gen
                _specEditor.SelectBaselineSpec = True
            ElseIf failCol = e.Col Then
                _fmEditor.Unreliable = gen
            ElseIf fragCurveCol = e.Col Then
                _fcEditor.Fragile = gen
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each drop-down passes focus to its hosted editor when it opens.
    ''' </summary>
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub
    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' The editors change the generator directly, so on close the cell's summary text is rebuilt by
    ''' calling gridGens_GetUnboundValue with made-up arguments. That text becomes the drop-down's
    ''' value, which keeps the cell showing the summary.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index
        If col = specCol OrElse col = baseSpecCol Then
            Dim ea As New UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ea)
            cddcSpecs.Value = ea.Value
        End If
    End Sub
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col
        If col = gridGens.Cols("FragCurves").Index Then
            Dim ea As New UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ea)
            cddcFragCurves.Value = ea.Value
        End If
    End Sub
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col
        If col = gridGens.Cols("FailModes").Index Then
            Dim ea As New UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ea)
            cddcFailModes.Value = ea.Value
        End If
    End Sub

    ''' <summary>
    ''' Preselects the row's current resource, or Nothing on a blank row.
    ''' </summary>
    Private Sub cddcWindResources_DropDownOpened(sender As Object, e As EventArgs) Handles cddcWindResources.DropDownOpened
        Dim row = gridGens.Row
        Dim gen As WindGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindGenerator)(gridGens, row)
        _windResourceSelector.GrabFocus()
        _windResourceSelector.SelectedWindResource = If(gen Is Nothing, Nothing, gen.WindResource)
    End Sub
    ''' <summary>
    ''' The chosen resource is read first, then the cell edit is ended and the choice is assigned to
    ''' the generator directly. The row is invalidated so its unbound text is redrawn.
    ''' </summary>
    Private Sub cddcWindResources_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcWindResources.DropDownClosed
        Dim wrCol As Integer = gridGens.Cols("WindResource").Index
        Dim row = gridGens.Row
        Dim col = gridGens.Col
        If col = wrCol Then
            Dim gen As WindGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindGenerator)(gridGens, row)
            If gen IsNot Nothing Then
                Dim wr As WindResource = _windResourceSelector.SelectedWindResource
                gridGens.FinishEditing(True)
                If col = wrCol Then gen.WindResource = wr
                gridGens.Rows(row).Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the current row's generator, the bus list and the grid selection to the shared
    ''' UtilFuncs.DoCopyDown. li is the source's list index, and the getter and setter say which
    ''' property is copied.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of WindGenerator, ValT), specSet As Action(Of WindGenerator, ValT))
        UtilFuncs.DoCopyDown(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindGenerator)(gridGens, gridGens.Row), Me.myBus.WindGenerators, Me.gridGens.Selection, forCol, li, valGet, specSet)
    End Sub
    ''' <summary>
    ''' Every copy goes into one sequential UndoPack that is pushed once, so a single undo reverts
    ''' the whole copy-down. row is the generator's index in the bus list, not the grid row. Each
    ''' complex column is copied only when the selection's c1..c2 spans it; for example, a selection
    ''' over columns 2 to 5 includes a specCol of 3.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim gen As WindGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WindGenerator)(gridGens, gridGens.Row)
        If gen IsNot Nothing Then
            Dim cr As CellRange = gridGens.Selection
            Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
            Dim baseSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index
            Dim failCol As Integer = gridGens.Cols("FailModes").Index
            Dim fragCurveCol As Integer = gridGens.Cols("FragCurves").Index
            Dim networkedCol As Integer = gridGens.Cols("Networked").Index
            Dim windResourceCol As Integer = gridGens.Cols("WindResource").Index
            Dim costCol As Integer = gridGens.Cols("RetrofitCost").Index
            Dim notesCol As Integer = gridGens.Cols("Notes").Index
            Dim row As Integer = Me.myBus.WindGenerators.IndexOf(gen)
            Dim up As New UndoPack("Copy all selected items from " & gen.GetTypeAndIDString & " down to all generators below.", ICompoundUndoable.BehaviorType.Sequential)
            If cr.c1 <= specCol AndAlso cr.c2 >= specCol Then
                CopySpecsDown(Of WindGeneratorSpec, WindGenerator)(Me.myBus.WindGenerators, row, True, up)
            End If
            If cr.c1 <= baseSpecCol AndAlso cr.c2 >= baseSpecCol Then
                CopyBaselineSpecDown(Of WindGeneratorSpec, WindGenerator)(Me.myBus.WindGenerators, row, up)
            End If
            If cr.c1 <= failCol AndAlso cr.c2 >= failCol Then
                CopyFailureModesDown(Me.myBus.WindGenerators, row, True, up)
            End If
            If cr.c1 <= fragCurveCol AndAlso cr.c2 >= fragCurveCol Then
                CopyFragilityCurvesDown(Me.myBus.WindGenerators, row, True, up)
            End If

            ' Simple properties go through DoCopyDown, and each setter writes through up so it
            ' joins the same undo pack.
            DoCopyDown(costCol, row, Function(spec) spec.RetrofitCost, Sub(spec As WindGenerator, val As Decimal) spec.RetrofitCost(up) = val)
            DoCopyDown(networkedCol, row, Function(spec) spec.Networked, Sub(spec As WindGenerator, val As Boolean) spec.Networked(up) = val)
            DoCopyDown(windResourceCol, row, Function(spec) spec.WindResource, Sub(spec As WindGenerator, val As WindResource) spec.WindResource(up) = val)
            DoCopyDown(notesCol, row, Function(spec) spec.Notes, Sub(spec As WindGenerator, val As String) spec.Notes(up) = val)
            UndoStack.Push(up)
        End If
    End Sub

    ''' <summary>
    ''' The menu opens only if CheckShouldCopyDown allows it and the selection extends to the right
    ''' of StringID. A selection ending at or left of that column has nothing to copy down.
    ''' </summary>
    Private Sub cmsGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsGens.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridGens)
        If Not e.Cancel Then
            If gridGens.Selection.c2 <= gridGens.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub
#End Region
#End Region

#Region "Classes"

    ''' <summary>
    ''' Provides two kinds of check for the wizard: TestEntry with a manager runs error tests, and
    ''' TestEntry without one runs to-do tasks. The shared overloads let the form and other code run
    ''' the checks without an instance.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester
        Private ReadOnly _b As Bus
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return ErrorTest(entry, _b)
        End Function
        ''' <summary>
        ''' Runs TestGenNoFailModes over the bus's generators, naming the grid and the "FailModes"
        ''' column for the results.
        ''' </summary>
        Public Shared Function ErrorTest(entry As Common.Wizard.GUI.WizardTreeEntry, b As Bus) As Common.Logging.Log
            Return ErrorTestUnreliables(entry, b.WindGenerators, "gridGens", AddressOf TestGenNoFailModes, Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Gathers the notes, ID, failure-mode, specification, wind-resource and fragility checks
        ''' into one log.
        ''' </summary>
        Protected Shared Function TestGenNoFailModes(gen As WindGenerator) As Common.Logging.Log
            Dim rv As New Common.Logging.Log
            rv.AddEntry(gen.CheckNotes)
            rv.AddEntry(gen.CheckStringID)
            gen.CheckHasFailureModes(rv)
            gen.CheckHasSpecifications(rv)
            gen.CheckHasWindResource(rv)
            gen.CheckHasFragilityCurves(rv)
            Return rv
        End Function
        ''' <summary>
        ''' The full usability check behind the grid's row error indicators.
        ''' </summary>
        Public Shared Function Test(gen As WindGenerator) As Common.Logging.Log
            Return gen.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry) As Common.Logging.Log
            Return TaskTest(entry, _b)
        End Function
        ''' <summary>
        ''' Task checks over all generators; the overload below checks one generator's notes for
        ''' to-dos.
        ''' </summary>
        Public Shared Function TaskTest(entry As Common.Wizard.GUI.WizardTreeEntry, b As Bus) As Common.Logging.Log
            Return TaskTestUnreliables(entry, b.WindGenerators, "gridGens", Nothing, "FailModes")
        End Function
        Public Shared Function TaskTest(gen As WindGenerator) As Common.Logging.Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function
        ''' <summary>
        ''' The bus is fixed when the tester is created, and both TestEntry overrides use it.
        ''' </summary>
        Public Sub New(b As Bus)
            _b = b
        End Sub
    End Class
#End Region
End Class
