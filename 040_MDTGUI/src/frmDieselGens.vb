' Shows and edits one bus's diesel generators in a flex grid whose rows are bound to the bus's
' DieselGenerators list. Columns that are not stored in cells, such as specifications, failure
' modes, tanks, baseline specification and fragility curves, get their text from
' gridGens_GetUnboundValue. They are edited through drop-down controls: BeforeEdit or
' DropDownOpened loads the drop-down's editor with the row's generator, and DropDownClosed writes
' back or refreshes the cell. Bus events for add, remove and move attach or detach per-generator
' handlers and push the bus's undo packs onto the form's undo stack. Removal happens in two steps,
' sharing _dangleList between the Removing and Removed handlers. Keyboard copy, paste and delete
' and a copy-down context menu act on the grid selection, and the nested MyDataTester supplies the
' per-row and wizard validation.
Imports DRANONO
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Databinding
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Binding.GUI
Imports Common.GUI.Util
Imports Common.Util
Imports Common.Undoing
Imports Common.Undoing.GUI
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports Common.Application.GUI
Imports Common.Events
Imports Common.Threading
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
Imports DRANONO.Terrain.GUI
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Public Class frmDieselGens
    Inherits MDTBusForm


#Region "Message Management"

    ''' <summary>
    ''' The three message managers are shared by all instances: the add and remove ones are shown by
    ''' DisplayCancellationReasons when the bus cancels a change, and the taller dangling-assets one
    ''' is passed to PromptForAssetRemoval.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")

#End Region


#Region "Static Fields"

    ''' <summary>
    ''' The grid is bound to this shared empty list whenever there is no bus or the form is closing,
    ''' and it is passed as the second list argument in every RebindGrid call here.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DGEN_SRC As New UIDObservableKeyedBindingList(Of DieselGenerator)
    ''' <summary>
    ''' Maps a column name to its tooltip text; it is filled once in the shared constructor and read
    ''' in gridGens_MouseMove.
    ''' </summary>
    Private Shared ReadOnly DGEN_PROP_DESC As IDictionary(Of String, String)

#End Region


#Region "Fields"

    ''' <summary>
    ''' Carries the sort record from gridGens_BeforeSort to gridGens_AfterSort for one user-started
    ''' sort.
    ''' </summary>
    Private _genSortUndo As UndoableSort(Of DieselGenerator)
    ''' <summary>
    ''' The editor controls are created once per form, hooked to their drop-down controls in OnLoad,
    ''' and closed in OnFormClosed.
    ''' </summary>
    Private ReadOnly _specEditor As New ucDieselGenSpecSelector(False)
    Private ReadOnly _tankEditor As New ucDieselTankSelector
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _fcEditor As New ucEditFragilityCurves
    Private ReadOnly _thermalLoadSelector As New ucThermalLoadSelector
    ''' <summary>
    ''' Assets that a generator removal may leave dangling; set by myBus_RemovingDieselGenerator
    ''' only outside an undo transaction, then used and reset to Nothing by
    ''' myBus_RemovedDieselGenerator.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)
    ''' <summary>
    ''' Read only in OnLoad, so a selection set after the form has loaded is never applied.
    ''' </summary>
    Private _initSel As DieselGenerator = Nothing
    Private _notesBinder As FlexGridNoteEditorTie

#End Region


#Region "Properties"

    Public Overrides Property Bus() As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(value As Bus)
            ' The grid is moved to the empty list before the base bus changes, so it is never left
            ' bound to the old bus's list; RebindGeneratorGrid then binds the new bus's
            ' generators, or the empty list again if value is Nothing.
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, EMPTY_DGEN_SRC, EMPTY_DGEN_SRC, AddressOf list_SortApplied)

            MyBase.Bus = value
            RebindGeneratorGrid()
        End Set
    End Property


    ''' <summary>
    ''' Lets outside callers run this form's private validation against bus b without opening the
    ''' form.
    ''' </summary>
    Public Shared Function CreateDataTester(b As Bus) As IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Base indicators are refreshed first, and the per-row generator errors are then merged
        ' into the same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Clears the grid's row error marks after the base indicators, mirroring the order in
        ' UpdateAllErrorIndicators.
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridGens, True, False)
    End Sub

    Public WriteOnly Property InitialSelection() As DieselGenerator
        Set(value As DieselGenerator)
            _initSel = value
        End Set
    End Property

#End Region


#Region "Methods"

    '   Form Events
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        ' The grid must be initialized and bound before the initial selection is applied, because
        ' SelectAndScrollToRow looks for the generator among the bound rows.
        DefaultInitializeGrid(gridGens, True, True)
        RebindGeneratorGrid()
        If _initSel IsNot Nothing Then SelectAndScrollToRow(gridGens, _initSel)

        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor
        cddcThermalLoad.DropDownForm = _thermalLoadSelector
        ' The tank editor is given the microgrid before it is attached to its drop-down control.
        _tankEditor.Microgrid = myMicrogrid
        cddcTanks.DropDownForm = _tankEditor

        ' Editors are attached by column name; both specification columns share cddcSpecs, and
        ' gridGens_BeforeEdit sets SelectBaselineSpec to tell them apart.
        gridGens.Cols.Item("FailModes").Editor = cddcFailModes
        gridGens.Cols.Item("FragCurves").Editor = cddcFragCurves
        gridGens.Cols.Item("SpecificationsCol").Editor = cddcSpecs
        gridGens.Cols.Item("ThermalLoad").Editor = cddcThermalLoad
        gridGens.Cols.Item("BaselineSpecCol").Editor = cddcSpecs
        gridGens.Cols.Item("TanksCol").Editor = cddcTanks

        ' Ties the Notes column to a note editor; the tie is closed in OnFormClosed.
        _notesBinder = New FlexGridNoteEditorTie(gridGens, "Notes")
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        'only the last of whatever you bind to the grid will actually get disposed
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, EMPTY_DGEN_SRC, EMPTY_DGEN_SRC, AddressOf list_SortApplied)
        ' Every editor created in the field initializers, and the notes tie, is closed here once
        ' the grid no longer points at a bus list.
        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _tankEditor.Close()
        _thermalLoadSelector.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()
        ' Besides the base handlers, each generator already on the bus gets its own handlers; new
        ' generators get them in myBus_AddedDieselGenerator.
        If myBus IsNot Nothing Then
            ExecuteForEach(myBus.DieselGenerators, Sub(b As DieselGenerator) AddDieselGeneratorHandlers(b), 500)
        End If
    End Sub

    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()
        If myBus IsNot Nothing Then
            ' Detaches the per-generator handlers from every generator still on the bus, the
            ' mirror of AddBusHandlers.
            ExecuteForEach(myBus.DieselGenerators, Sub(b As DieselGenerator) RemoveDieselGeneratorHandlers(b), 500)
        End If
    End Sub

    Protected Overridable Sub AddDieselGeneratorHandlers(gen As DieselGenerator)
        ' A Nothing generator is ignored; otherwise failure-mode, fragility, affiliated-value and
        ' list-change handlers are attached for the Specification and Tank lists.
        If gen IsNot Nothing Then
            AddUnreliableHandlers(gen)
            AddFragileHandlers(gen)
            AddAllAffiliatedValueEvents(gen, Me)
            AddAllListChangeEvents(gen, Me, "Specification", "Tank")
        End If
    End Sub

    Protected Overridable Sub RemoveDieselGeneratorHandlers(gen As DieselGenerator)
        ' Must name the same lists as AddDieselGeneratorHandlers, so that every handler attached
        ' there is detached here.
        If gen IsNot Nothing Then
            RemoveUnreliableHandlers(gen)
            RemoveFragileHandlers(gen)
            RemoveAllAffiliatedValueEvents(gen, Me)
            RemoveAllListChangeEvents(gen, Me, "Specification", "Tank")
        End If
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' After the base redo handling, any cell edit still open in the grid is ended.
        gridGens.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Same as after redo: an open cell edit is ended once the undo has been applied.
        gridGens.FinishEditing()
    End Sub

    '   Generator Events
    Private Sub gen_AddedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode))
        'prevent failure mode list changes in the buses from showing an un-ACKd change
        entity_ChangedProp_ForAll(sender, args)

        ' The added failure mode gets its own handlers so its later changes are tracked;
        ' gen_RemovedFailureMode detaches them.
        AddFailureModeHandlers(args.Item)
    End Sub

    Private Sub gen_RemovedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode))
        'prevent failure mode list changes in the buses from showing an un-ACKd change
        entity_ChangedProp_ForAll(sender, args)

        ' Detaches the handlers that gen_AddedFailureMode attached to this failure mode.
        RemoveFailureModeHandlers(args.Item)
    End Sub

    '   Bus Events
    Private Sub myBus_MovedDieselGenerator(sender As Bus, args As MovedListItemWithUndoEventArgs(Of DieselGenerator)) Handles myBus.MovedDieselGenerator
        'prevent the list modifications from showing an un-ACKd change
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    ''' <summary>
    ''' A cancelled move goes through the same cancellation handling as any other property change.
    ''' </summary>
    Private Sub myBus_MoveDieselGeneratorCanceled(sender As Bus, args As MoveListItemCanceledEventArgs(Of DieselGenerator)) Handles myBus.MoveDieselGeneratorCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    '   Grid events
    Private Sub RebindGeneratorGrid()
        ' With no bus, the grid shows the empty list. list_SortApplied is registered in both
        ' branches, so a grid sort is reported back either way.
        If myBus Is Nothing Then
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, EMPTY_DGEN_SRC, EMPTY_DGEN_SRC, AddressOf list_SortApplied)
        Else
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridGens, myBus.DieselGenerators, EMPTY_DGEN_SRC, AddressOf list_SortApplied)
        End If
    End Sub

    Private Sub gridGens_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridGens.BeforeDragRow
        ' The grid's own row drag is cancelled, and the move is done on the bus list instead, so
        ' it goes through the list's Move and raises MovedDieselGenerator.
        e.Cancel = True

        'do the move here
        Dim rInd0 As Integer = gridGens.Rows.Fixed
        myBus.DieselGenerators.Move(e.Row - rInd0, e.Position - rInd0)
    End Sub

    Private Sub gridGens_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridGens.BeforeSort
        ' The sorted column's caption is passed to BeforeGridSort together with the "diesel
        ' generator" label.
        BeforeGridSort(gridGens, _genSortUndo, "diesel generator", gridGens.Cols(e.Col).Caption)
    End Sub

    Private Sub gridGens_AfterSort(sender As Object, e As SortColEventArgs) Handles gridGens.AfterSort
        AfterGridSort(gridGens, _genSortUndo)
    End Sub

    '   Misc.
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each bound row is checked with MyDataTester.Test, which calls VerifyUsability on its
        ' generator, and the row results are merged into errLog.
        Return errLog.Merge(UpdateRowErrors(Of DieselGenerator)(gridGens, AddressOf MyDataTester.Test, True, False))
    End Function

    '   Bus Events
    Private Sub myBus_AddedDieselGenerator(sender As Bus, args As ModifiedListWithUndoEventArgs(Of DieselGenerator)) Handles myBus.AddedDieselGenerator
        '  set update flags for Entity Grid. Grid entries will get updated when form becomes active  
        AddDieselGeneratorHandlers(args.Item)
        Me(False, True, True, True) = True
        ' The bus's undo pack for the addition is pushed here, so the added generator can be
        ' undone from this form's stack.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myBus_AddDieselGeneratorCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of DieselGenerator)) Handles myBus.AddDieselGeneratorCanceled
        ' After the reasons are shown, the grid is repainted so it shows the unchanged list again.
        DisplayCancellationReasons(args, MMAddFailed)
        gridGens.Invalidate()
    End Sub

    Private Sub myBus_RemovingDieselGenerator(sender As Bus, args As ModifyingListEventArgs(Of DieselGenerator)) Handles myBus.RemovingDieselGenerator
        'only find dangling assets if it is the start of an undo pack                
        If myUndoStack.InTransaction = False Then
            'Build the list BEFORE the thing is actually removed from the bus
            Dim pathsAtStart = myMicrogrid.BuildAllPaths(False)
            'so we don't bother collecting lines not attached to this node itself
            _dangleList = GetUniqueAssets(pathsAtStart, args.Item)
        End If
    End Sub

    Private Sub myBus_RemovedDieselGenerator(sender As Bus, args As ModifiedListWithUndoEventArgs(Of DieselGenerator)) Handles myBus.RemovedDieselGenerator
        '  set update flags for Entity Grid. Grid entries will get updated when form becomes active
        RemoveDieselGeneratorHandlers(args.Item)
        ' The per-generator handlers are detached before the update flags are set and before the
        ' dangling-asset prompt runs.
        Me(False, True, True, True) = True

        ' The prompt gets the assets collected before removal and the same undo pack as the
        ' removal, before that pack is pushed.
        PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        ' When the push reports False, the form is flagged for a later error check instead.
        If UndoStack.Push(args.UndoPack) = False Then Me.NeedsErrorCheck = True
        ' Cleared so that the next removal outside a transaction rebuilds the list.
        _dangleList = Nothing
    End Sub

    Private Sub myBus_RemoveDieselGeneratorCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of DieselGenerator)) Handles myBus.RemoveDieselGeneratorCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        gridGens.Invalidate()
    End Sub

    '   Grid events
    Private Sub gridGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridGens.KeyDown
        ' Ctrl+C copies rows and Ctrl+V pastes them; Delete first tries whole-row deletion and,
        ' only if no rows were deleted, clears the selected cells.
        Dim ctrlKey As Boolean = e.Control
        If (ctrlKey AndAlso e.KeyCode = Keys.C) Then
            CopySelectedItemsToClipboard(e)
        ElseIf (ctrlKey AndAlso e.KeyCode = Keys.V) Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            ' If whole rows were removed, the key is consumed and no cell clearing happens.
            If DeleteSelectedItems(gridGens, myBus.DieselGenerators, EachWordUpper(GetTypeName(Of DieselGenerator)("Name")), myBus.GetTypeAndIDString, Nothing, True) > 0 Then
                e.Handled = True
                Exit Sub
            End If

            ' Tanks are handled here because the delete helper below covers only the
            ' specification, failure-mode and fragility columns.
            Dim colTanks As Integer = gridGens.Cols("TanksCol").Index
            Dim selRange As CellRange = gridGens.Selection
            Dim hasTanksCol As Boolean = selRange.ContainsCol(colTanks)
            ' detlCol is True only when the selection spans the tank column alone; for example, c1
            ' = c2 = tank index.
            Dim detlCol As Boolean = selRange.c1 = colTanks AndAlso selRange.c2 = colTanks
            Dim selItms = GetSelectedBoundRowItems(Of DieselGenerator)(gridGens, False)
            Dim tankClrPk As UndoPack = Nothing
            If hasTanksCol Then
                'create an undo pack to clear tanks from all generators in the selection
                If detlCol Then
                    ' All selected generators' tanks are cleared into one pack; its label is empty
                    ' when a single generator is selected and names the kind of clear when several
                    ' are selected.
                    tankClrPk = New UndoPack(If(selItms.Count > 1, "Clear tanks from multiple diesel generators.", String.Empty))
                Else
                    tankClrPk = New UndoPack(If(selItms.Count > 1, "Clear multiple properties from multiple diesel generators.", String.Empty))
                End If

                For Each gen In selItms
                    gen.Tanks.Clear(tankClrPk)
                Next

                'the deleteselctedspeccells will still do everything else
                e.Handled = True
            End If

            ' tankClrPk is passed on so the tank clears can join the other cell clears. Because
            ' the call is the left operand of OrElse, it always runs, and Handled stays True when
            ' only tanks were cleared.
            e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of DieselGeneratorSpec, DieselGenerator)(gridGens, myBus.DieselGenerators, "Diesel Generator", myBus.GetTypeAndIDString, tankClrPk, "SpecificationsCol", "FailModes", "FragCurves") > 0 OrElse e.Handled
        End If
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        ' Pasted generators are added to the bus list, and the key is always marked handled.
        PasteItemsFromClipboard(myBus.DieselGenerators, gridGens, True, EachWordUpper(GetTypeName(Of DieselGenerator)("Name")), myBus.GetTypeAndIDString, MMPasteErrors, myBus)
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selItms As IReadOnlyCollection(Of DieselGenerator) = GetSelectedBoundRowItems(Of DieselGenerator)(gridGens, True)
        ' The key is marked handled only when at least one bound row is selected; otherwise it
        ' passes on.
        If selItms.Count > 0 Then
            'create new objects and place them in the clipboard
            CopyItemsToClipboard(selItms, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridGens_MouseMove(sender As Object, e As MouseEventArgs) Handles gridGens.MouseMove
        ' Shows column tooltips from DGEN_PROP_DESC while the mouse moves over the grid.
        C1Common.UtilFuncs.HandleAllToolTip(gridGens, DGEN_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Also called directly by the DropDownClosed handlers with a fresh argument object to
    ''' recompute the cell text. Rows with no bound generator are left without a value.
    ''' </summary>
    Private Sub gridGens_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridGens.GetUnboundValue
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim failCol As Integer = gridGens.Cols("FailModes").Index
        Dim tankCol As Column = gridGens.Cols("TanksCol")
        Dim bspCol As Integer = gridGens.Cols("BaselineSpecCol").Index
        Dim fcCol As Integer = gridGens.Cols("FragCurves").Index

        Dim gen As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridGens, e.Row)
        If gen IsNot Nothing Then
            If e.Col = specCol Then
                Dim specs As IKeyedCollectionWithUndo(Of Guid, DieselGeneratorSpec) = gen.Specifications
                ' One specification shows its StringID, and several show a count such as "3
                ' Specification Options"; with none, e.Value is left unset and the cell is blank.
                If specs.Count = 1 Then
                    e.Value = specs(0).StringID
                ElseIf specs.Count > 1 Then
                    e.Value = specs.Count & " Specification Options"
                End If

            ElseIf e.Col = failCol Then
                ' Failure modes and fragility curves always show a plural phrase, including for a
                ' count of zero.
                e.Value = MakePluralPhrase("Failure Mode", gen.FailureModes.Count, False, True)
            ElseIf e.Col = tankCol.Index Then
                ' Tanks follow the specification pattern: one tank shows its StringID, several
                ' show a plural phrase, and none leaves the cell empty.
                If gen.Tanks.Count = 1 Then
                    e.Value = gen.Tanks(0).StringID
                ElseIf gen.Tanks.Count > 1 Then
                    e.Value = MakePluralPhrase("Fuel Tank", gen.Tanks.Count, False, True)
                End If
            ElseIf e.Col = bspCol Then
                ' The baseline column receives the specification object itself rather than a text
                ' string.
                e.Value = gen.BaselineSpecification
            ElseIf e.Col = fcCol Then
                e.Value = MakePluralPhrase("Fragility", gen.FragilityCurves.Count, False, True)
            End If
        End If
    End Sub

    Private Sub gridGens_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridGens.BeforeEdit
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim bspcol As Integer = gridGens.Cols("BaselineSpecCol").Index
        Dim failCol As Integer = gridGens.Cols("FailModes").Index
        Dim tankCol As Integer = gridGens.Cols("TanksCol").Index
        Dim fcCol As Integer = gridGens.Cols("FragCurves").Index

        Dim gen As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridGens, e.Row)
        If gen Is Nothing Then
            ' With no bound generator, as on the new-row line, the specification, baseline
            ' specification, failure mode, tank and fragility editors are blocked because they
            ' need a generator to edit.
            e.Cancel = e.Col = specCol OrElse e.Col = bspcol OrElse e.Col = failCol OrElse e.Col = tankCol OrElse e.Col = fcCol
        ElseIf specCol = e.Col Then
            ' One shared specification editor serves both specification columns, and
            ' SelectBaselineSpec tells it which of the two is being edited.
            _specEditor.DieselGenerator = gen
            _specEditor.SelectBaselineSpec = False
        ElseIf bspcol = e.Col Then
            _specEditor.DieselGenerator = gen
            _specEditor.SelectBaselineSpec = True
        ElseIf failCol = e.Col Then
            _fmEditor.Unreliable = gen
        ElseIf tankCol = e.Col Then
            ' The tank editor receives the generator's Tanks collection as its selections, plus
            ' the microgrid's design options to choose from.
            _tankEditor.Selections = gen.Tanks
            _tankEditor.IncludedDesignOptions = myMicrogrid.DesignOptions
        ElseIf fcCol = e.Col Then
            _fcEditor.Fragile = gen
        End If
    End Sub
    Private Sub cddcThermalLoad_DropDownOpened(sender As Object, e As EventArgs) Handles cddcThermalLoad.DropDownOpened
        ' Unlike the other editors, the thermal-load selector is set up when its drop-down opens,
        ' from the grid's current row, and its microgrid is reassigned on every open.
        Dim row As Integer = gridGens.Row

        Dim gen As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridGens, row)
        _thermalLoadSelector.Microgrid = myMicrogrid
        _thermalLoadSelector.GrabFocus()
        ' For a row with no bound generator, the selector keeps whatever it last showed.
        If gen IsNot Nothing Then _thermalLoadSelector.SelectedThermalLoad = gen.ThermalLoad
    End Sub
    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col

        ' No value is written to the generator here; only the fragility cell's text is recomputed,
        ' and only when the current column is the fragility column.
        If col = gridGens.Cols("FragCurves").Index Then
            Dim fce As New UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, fce)
            cddcFragCurves.Value = fce.Value
        End If
    End Sub

    Private Sub cddcThermalLoad_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcThermalLoad.DropDownClosed
        Dim thrmLdCol As Integer = gridGens.Cols("ThermalLoad").Index
        Dim col As Integer = gridGens.Col
        If col = thrmLdCol Then
            Dim row As Integer = gridGens.Row
            ' The new load is read from the selector before the edit is finished, and then
            ' assigned through the property rather than taken from the cell text.
            Dim num As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridGens, row)
            If num IsNot Nothing Then
                Dim thermalLoad As ThermalLoad = _thermalLoadSelector.SelectedThermalLoad
                'make the changes in value after the undo. This keeps the old associated and new disassociated value in the undopack
                gridGens.FinishEditing(True)
                'set using the value from the object property (vice the cell text)
                If col = thrmLdCol Then num.ThermalLoad = thermalLoad

                ' Repaints the row so the newly assigned thermal load appears.
                gridGens.Rows(row).Invalidate()
            End If
        End If
    End Sub
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As System.EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim baselineSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index

        ' The shared specification drop-down serves two columns, so either column refreshes its
        ' own text.
        If col = specCol OrElse col = baselineSpecCol Then
            Dim sce As New UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, sce)
            cddcSpecs.Value = sce.Value
        End If
    End Sub
    Private Sub cddcTanks_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTanks.DropDownOpened
        _tankEditor.GrabFocus()
    End Sub
    Private Sub cddcTanks_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcTanks.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col

        If col = gridGens.Cols("TanksCol").Index Then
            Dim gen As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridGens, row)
            If gen IsNot Nothing Then
                ' The tank list is replaced by the editor's selections within one sequential pack:
                ' first a clear, then one add per selected tank.
                Dim clrPak As New UndoPack("Change the diesel tanks of " & gen.GetTypeAndIDString, ICompoundUndoable.BehaviorType.Sequential)
                gen.Tanks.Clear(clrPak)
                For Each tank In _tankEditor.Selections
                    gen.Tanks.Add(tank, clrPak)
                Next

                ' The cell text is then recomputed from the new tank count, for example a single
                ' tank's StringID or a plural phrase for two or more.
                Dim uve As New UnboundValueEventArgs(row, col, Nothing)
                gridGens_GetUnboundValue(gridGens, uve)
                cddcTanks.Value = uve.Value
            End If
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col

        ' As with fragility curves, only the displayed text is refreshed here.
        If col = gridGens.Cols("FailModes").Index Then
            Dim ufme As New UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ufme)
            cddcFailModes.Value = ufme.Value
        End If
    End Sub

    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of DieselGenerator, ValT), specSet As Action(Of DieselGenerator, ValT))
        ' Passes the current row's generator, the whole bus list, the selection, the target
        ' column, the source index and the getter and setter to the shared DoCopyDown, which
        ' decides whether forCol is selected.
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of DieselGenerator)(gridGens, gridGens.Row), myBus.DieselGenerators, gridGens.Selection, forCol, li, valGet, specSet)
    End Sub

    '   Context Menu
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        ' Copy-down takes its values from the current row's generator; li is that generator's
        ' position in the bus list, used as the starting point.
        Dim gen As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridGens, gridGens.Row)
        If gen IsNot Nothing Then
            Dim ur As UndoPack
            Dim selRange As CellRange = gridGens.Selection

            Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
            Dim baselineSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index
            Dim fmCol As Integer = gridGens.Cols("FailModes").Index
            Dim fcCol As Integer = gridGens.Cols("FragCurves").Index
            Dim rcCol As Integer = gridGens.Cols("RetrofitCost").Index
            Dim tankCol As Integer = gridGens.Cols("TanksCol").Index
            Dim netwkCol As Integer = gridGens.Cols("Networked").Index
            Dim notesCol As Integer = gridGens.Cols("Notes").Index

            Dim li As Integer = myBus.DieselGenerators.IndexOf(gen)

            ' Every copy below writes into this single sequential pack, which is pushed once at
            ' the end so that one undo reverts the whole copy-down.
            ur = New UndoPack("Copy all selected items from " & gen.GetTypeAndIDString & " down to all generators below.", ICompoundUndoable.BehaviorType.Sequential)

            'copy the specs down
            If selRange.c1 <= specCol AndAlso selRange.c2 >= specCol Then _
                CopySpecsDown(Of DieselGeneratorSpec, DieselGenerator)(myBus.DieselGenerators, li, True, ur)

            If selRange.c1 <= baselineSpecCol AndAlso selRange.c2 >= baselineSpecCol Then _
                CopyBaselineSpecDown(Of DieselGeneratorSpec, DieselGenerator)(myBus.DieselGenerators, li, ur)

            'copy the failure modes down
            If selRange.c1 <= fmCol AndAlso selRange.c2 >= fmCol Then _
                CopyFailureModesDown(myBus.DieselGenerators, li, True, ur)

            'copy the tanks down
            If selRange.c1 <= tankCol AndAlso selRange.c2 >= tankCol Then _
                CopyDieselTanksDown(myBus.DieselGenerators, li, True, ur)

            'copy the retrofit costs down
            DoCopyDown(Of Decimal)(rcCol, li, Function(spec) spec.RetrofitCost, Sub(spec, val) spec.RetrofitCost(ur) = val)

            'copy the fragility curves down
            If selRange.c1 <= fcCol AndAlso selRange.c2 >= fcCol Then _
                CopyFragilityCurvesDown(myBus.DieselGenerators, li, True, ur)

            'copy the networked status down
            DoCopyDown(Of Boolean)(netwkCol, li, Function(spec) spec.Networked, Sub(spec, val) spec.Networked(ur) = val)

            ' copy notes down
            DoCopyDown(Of String)(notesCol, li, (Function(spec) spec.Notes), (Sub(spec, val) spec.Notes(ur) = val))
            UndoStack.Push(ur)
        End If
    End Sub

    Private Sub cmsGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsGens.Opening
        ' The menu opens only when CheckShouldCopyDown allows it and the selection reaches past
        ' the StringID column; for example, with StringID at index 2, a selection ending at column
        ' 2 cancels it.
        e.Cancel = Not CheckShouldCopyDown(Me, gridGens)
        If Not e.Cancel Then
            If gridGens.Selection.c2 <= gridGens.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

    '   initializer
    Shared Sub New()
        ' Runs once before the first use; the dictionary is assigned to DGEN_PROP_DESC first, so
        ' the shared column descriptions added afterwards go into the same dictionary object.
        Dim dict As New Dictionary(Of String, String)
        dict.Add("TanksCol", DieselGenerator.TanksDescription)
        dict.Add("Networked", Generator(Of DieselGeneratorSpec).NetworkedDescription)

        DGEN_PROP_DESC = dict
        AddSpecifiedUnreliableColumnDescriptions(DGEN_PROP_DESC, "diesel generator")
    End Sub

    '   Constructors
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each constructor passes its arguments to the matching base constructor and then builds the
    ''' designer controls.
    ''' </summary>
    Public Sub New(ByVal b As Bus)
        MyBase.New(b)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus, ByVal parent As System.Windows.Forms.Form)
        MyBase.New(b, parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus, ByVal parent As System.Windows.Forms.Form, utils As SubformUtilities)
        MyBase.New(b, parent, utils)
        InitializeComponent()
    End Sub

#End Region


#Region "Nested Types"

    ''' <summary>
    ''' Validation bound to one bus: the instance TestEntry overloads pass _b to the shared
    ''' ErrorTest and TaskTest, while the shared Test is used for the row error indicators.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _b As Bus

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' The overload that takes a manager runs the error tests, and the one that takes only
            ' the entry runs the task tests.
            Return ErrorTest(entry, _b)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, b As Bus) As Log
            ' Runs the shared unreliable-entity checks over the bus's generators, naming the grid
            ' and the FailModes column, with TestGenNoFailModes as the per-generator check.
            Return ErrorTestUnreliables(entry, b.DieselGenerators, "gridGens", AddressOf TestGenNoFailModes, Nothing, "FailModes")
        End Function

        Protected Shared Function TestGenNoFailModes(gen As DieselGenerator) As Log
            ' Gathers the notes and StringID results and the specification, failure-mode, tank and
            ' fragility-curve checks into one log.
            Dim errLog As New Log

            errLog.AddEntry(gen.CheckNotes)
            errLog.AddEntry(gen.CheckStringID)
            gen.CheckHasSpecifications(errLog)
            gen.CheckHasFailureModes(errLog)
            gen.CheckHasTanks(errLog)
            gen.CheckHasFragilityCurves(errLog)

            Return errLog
        End Function

        Public Shared Function [Test](ByVal gen As DieselGenerator) As Log
            ' Used by UpdateRowErrorIndicators for each bound row.
            Return gen.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _b)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, b As Bus) As Log
            ' Task checks over the bus's generators, again naming the grid and the FailModes
            ' column.
            Return TaskTestUnreliables(entry, b.DieselGenerators, "gridGens", Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(ByVal gen As DieselGenerator) As Log
            ' The per-generator task check looks at the notes for to-do items.
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(ByVal b As Bus)
            _b = b
        End Sub
    End Class

#End Region

End Class
