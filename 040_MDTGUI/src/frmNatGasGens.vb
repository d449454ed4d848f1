' Shows the natural gas generators of one Bus in an editable grid and keeps the grid, the bus and
' the undo stack in step. Setting Bus rebinds the grid. Bus add, remove and move events re-wire
' each generator's event handlers and push the operation's undo pack. Cells for specifications,
' failure modes and fragility curves use shared drop-down editors: BeforeEdit points them at the
' row's generator, and on close GetUnboundValue rebuilds the cell text. A removal is split across
' two events that share _dangleList, and a nested tester supplies the per-row and wizard checks.
Imports System.ComponentModel

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util

Public Class frmNatGasGens
    Inherits MDTBusForm

#Region " Data Members "

    ''' <summary>
    ''' Shared by every instance of the form. The add and remove managers show why the bus canceled
    ''' an operation. The dangling-assets manager, given a taller dialog, is handed to the prompt
    ''' that follows a removal.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = _
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = _
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As LogMessageManager = _
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")

    ''' <summary>
    ''' Empty list that the grid is bound to when there is no bus, before the bus changes and when
    ''' the form closes, so the grid is never left showing another bus's generators.
    ''' </summary>
    Private Shared ReadOnly EMPTY_GEN_SRC As UIDObservableKeyedBindingList(Of NaturalGasGenerator) = _
        New UIDObservableKeyedBindingList(Of NaturalGasGenerator)()
    ''' <summary>
    ''' Maps column names to tooltip text. The shared constructor fills it once, and the MouseMove
    ''' handler only reads it.
    ''' </summary>
    Private Shared ReadOnly GEN_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Undo record for a column sort, handed to the helpers in both BeforeSort and AfterSort, which
    ''' together record one sort.
    ''' </summary>
    Private _genSortUndo As UndoableSort(Of NaturalGasGenerator)

    ''' <summary>
    ''' Created once per form and reused for every row; BeforeEdit aims them at the edited generator
    ''' and OnFormClosed closes them. The spec selector serves both specification columns, switched
    ''' by SelectBaselineSpec.
    ''' </summary>
    Private ReadOnly _specEditor As ucNatGasGenSpecSelector = New ucNatGasGenSpecSelector(False)
    Private ReadOnly _fmEditor As ucEditFailureModes = New ucEditFailureModes()
    Private ReadOnly _fcEditor As ucEditFragilityCurves = New ucEditFragilityCurves()
    Private ReadOnly _thermalLoadSelector As ucThermalLoadSelector = New ucThermalLoadSelector()

    ''' <summary>
    ''' Assets that only the generator being removed uses, built in RemovingNaturalGasGenerator and
    ''' used then reset to Nothing in RemovedNaturalGasGenerator; it is not built while the undo
    ''' stack is in a transaction.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)

#End Region

#Region " Properties "

    ''' <summary>
    ''' The setter first binds the grid to the empty list, so it is detached before the base class
    ''' changes the bus, and then binds it to the new bus's generators, or to the empty list if the
    ''' new bus is Nothing.
    ''' </summary>
    Public Overrides Property Bus As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(ByVal value As Bus)
            C1Common.FlexGrid.UtilFuncs.RebindGrid(Of NaturalGasGenerator)(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, Sub(s As ISortable(Of NaturalGasGenerator), evt As EventArgs) list_SortApplied(s, evt))
            MyBase.Bus = value
            RebindGeneratorGrid()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Gives callers a tester bound to the bus while exposing only the wizard tester interface,
    ''' because the nested class is private.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal b As Bus) As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

    ''' <summary>
    ''' The base class fills the log first; the per-row results are then merged into that same log,
    ''' so one log holds both.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridGens, True, False)
    End Sub

    ''' <summary>
    ''' Row to select and scroll to when the form loads. OnLoad is the only place it is read, so
    ''' setting it after load has no effect.
    ''' </summary>
    Private _initSel As NaturalGasGenerator = Nothing
    Public WriteOnly Property InitialSelection() As NaturalGasGenerator
        Set(ByVal value As NaturalGasGenerator)
            _initSel = value
        End Set
    End Property

    ''' <summary>
    ''' Links the Notes column to a note editor; created in OnLoad and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As Common.Entities.GUI.FlexGridNoteEditorTie

    ''' <summary>
    ''' The grid is set up and bound before the initial row is selected, because the helper looks
    ''' for the item among the bound rows. Each drop-down is then given its editor and attached as a
    ''' column editor, with both specification columns sharing cddcSpecs.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridGens, True, True)
        RebindGeneratorGrid()
        If _initSel IsNot Nothing Then
            UtilFuncs.SelectAndScrollToRow(gridGens, _initSel)
        End If

        Me.cddcSpecs.DropDownForm = Me._specEditor
        Me.cddcFailModes.DropDownForm = Me._fmEditor
        Me.cddcFragCurves.DropDownForm = Me._fcEditor
        Me.cddcThermalLoad.DropDownForm = Me._thermalLoadSelector

        Me.gridGens.Cols("FailModes").Editor = Me.cddcFailModes
        Me.gridGens.Cols("FragCurves").Editor = Me.cddcFragCurves
        Me.gridGens.Cols("SpecificationsCol").Editor = Me.cddcSpecs
        Me.gridGens.Cols("ThermalLoad").Editor = Me.cddcThermalLoad
        Me.gridGens.Cols("BaselineSpecCol").Editor = Me.cddcSpecs

        _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridGens, "Notes")
    End Sub

    ''' <summary>
    ''' Unbinds the grid from the bus list before the shared drop-down editors and the notes link
    ''' are closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of NaturalGasGenerator)(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, Sub(s As ISortable(Of NaturalGasGenerator), evt As EventArgs) list_SortApplied(s, evt))

        Me._specEditor.Close()
        Me._fmEditor.Close()
        Me._fcEditor.Close()
        Me._thermalLoadSelector.Close()

        _notesBinder.Close()
    End Sub

#Region " Bus Event Handling "

    ''' <summary>
    ''' Attaches handlers to every generator already on the bus; generators added later are wired in
    ''' myBus_AddedNaturalGasGenerator.
    ''' </summary>
    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()

        If myBus IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(myBus.NaturalGasGenerators, Sub(b) AddNaturalGasGeneratorHandlers(b), 500)
        End If
    End Sub

    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()

        If myBus IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(myBus.NaturalGasGenerators, Sub(b) RemoveNaturalGasGeneratorHandlers(b), 500)
        End If
    End Sub

    ''' <summary>
    ''' Wires failure-mode and fragility events, list-change events of the Specification collection
    ''' and affiliated-value events. RemoveNaturalGasGeneratorHandlers undoes exactly these, so the
    ''' two must change together. A Nothing generator is ignored.
    ''' </summary>
    Protected Overridable Sub AddNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)
        If gen IsNot Nothing Then
            Me.AddUnreliableHandlers(gen)
            Me.AddFragileHandlers(gen)

            UtilFuncs.AddAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.AddAllAffiliatedValueEvents(gen, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)
        If gen IsNot Nothing Then
            Me.RemoveUnreliableHandlers(gen)
            Me.RemoveFragileHandlers(gen)

            UtilFuncs.RemoveAllListChangeEvents(gen, Me, "Specification")
            UtilFuncs.RemoveAllAffiliatedValueEvents(gen, Me)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' After a redo or undo has changed the data, ends any cell edit still open in the grid.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        gridGens.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridGens.FinishEditing()
    End Sub

#Region " Unreliable Handling "

    ''' <summary>
    ''' A new failure mode is reported as a property change of its generator and then gets handlers
    ''' of its own, so later edits to it are seen; removal detaches them again.
    ''' </summary>
    Private Sub gen_AddedFailureMode(ByVal sender As IUnreliable(Of FailureMode), _
                                     ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))
        entity_ChangedProp_ForAll(sender, args)

        AddFailureModeHandlers(args.Item)
    End Sub

    Private Sub gen_RemovedFailureMode(ByVal sender As IUnreliable(Of FailureMode), _
                                       ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))
        entity_ChangedProp_ForAll(sender, args)

        RemoveFailureModeHandlers(args.Item)
    End Sub

#End Region

#Region " Bus Natural Gas Generators Event Handling "

    ''' <summary>
    ''' Moves are reported through the shared property-change handler, and canceled moves through
    ''' the shared cancel handler.
    ''' </summary>
    Private Sub myBus_MovedNaturalGasGenerator(ByVal sender As Bus,
                                               ByVal args As MovedListItemWithUndoEventArgs(Of NaturalGasGenerator)) _
        Handles myBus.MovedNaturalGasGenerator
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myBus_MoveNaturalGasGeneratorCanceled(ByVal sender As Bus,
                                                     ByVal args As MoveListItemCanceledEventArgs(Of NaturalGasGenerator)) _
        Handles myBus.MoveNaturalGasGeneratorCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

#End Region

    ''' <summary>
    ''' Binds the grid to the bus's generators, or to the empty list when there is no bus; sorts
    ''' applied to the bound list are passed to list_SortApplied.
    ''' </summary>
    Private Sub RebindGeneratorGrid()
        If myBus Is Nothing Then
            C1Common.FlexGrid.UtilFuncs.RebindGrid(Of NaturalGasGenerator)(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, Sub(s As ISortable(Of NaturalGasGenerator), evt As EventArgs) list_SortApplied(s, evt))
        Else
            C1Common.FlexGrid.UtilFuncs.RebindGrid(Of NaturalGasGenerator)(gridGens, myBus.NaturalGasGenerators, EMPTY_GEN_SRC, Sub(s As ISortable(Of NaturalGasGenerator), evt As EventArgs) list_SortApplied(s, evt))
        End If
    End Sub
    ''' <summary>
    ''' The grid's own row move is canceled, and the item is moved in the bus list instead, so the
    ''' move raises MovedNaturalGasGenerator. Grid rows count the fixed header rows, so these are
    ''' subtracted: with one fixed row, dragging row 3 to row 1 moves list index 2 to index 0.
    ''' </summary>
    Private Sub gridGens_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) _
        Handles gridGens.BeforeDragRow

        e.Cancel = True

        Dim fix As Int32 = gridGens.Rows.Fixed
        myBus.NaturalGasGenerators.Move(e.Row - fix, e.Position - fix)
    End Sub

    ''' <summary>
    ''' The column caption is passed so that the sort's undo description names the sorted column.
    ''' </summary>
    Private Sub gridGens_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridGens.BeforeSort

        UtilFuncs.BeforeGridSort(gridGens, _genSortUndo, "natural gas generator", gridGens.Cols(e.Col).Caption)
    End Sub

    Private Sub gridGens_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridGens.AfterSort

        AfterGridSort(gridGens, _genSortUndo)
    End Sub

    ''' <summary>
    ''' errLog is passed through ValidateLog before Merge is called on it. Each bound row is checked
    ''' with MyDataTester.Test, which calls VerifyUsability, and the row errors are merged into
    ''' errLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog.Merge(
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridGens, Function(e As NaturalGasGenerator) MyDataTester.Test(e), True, False)
        )
    End Function

#Region " Bus Gen Event Handling "

    ''' <summary>
    ''' A new generator gets its handlers and flags the form for an error check, and its undo pack
    ''' is pushed so the addition can be undone.
    ''' </summary>
    Private Sub myBus_AddedNaturalGasGenerator(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator)) _
        Handles myBus.AddedNaturalGasGenerator
        AddNaturalGasGeneratorHandlers(args.Item)
        Me.NeedsErrorCheck() = True

        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Shows the reasons for the canceled add under the "Addition Failed" manager, then sets the
    ''' form's four-argument default property.
    ''' </summary>
    Private Sub myBus_AddNaturalGasGeneratorCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of NaturalGasGenerator)) _
        Handles myBus.AddNaturalGasGeneratorCanceled
        Me.DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Runs before the generator leaves the bus, while the paths through it can still be built.
    ''' Outside a transaction it collects the assets found only on the removed generator's paths.
    ''' </summary>
    Private Sub myBus_RemovingNaturalGasGenerator(ByVal sender As Bus, ByVal args As ModifyingListEventArgs(Of NaturalGasGenerator)) _
        Handles myBus.RemovingNaturalGasGenerator
        If Not myUndoStack.InTransaction Then
            Dim allPaths As IList(Of Path) = myMicrogrid.BuildAllPaths(False)
            _dangleList = MDT.UtilFuncs.GetUniqueAssets(allPaths, args.Item)
        End If
    End Sub
    ''' <summary>
    ''' Detaches handlers, flags an error check and prompts about the collected assets, passing the
    ''' removal's undo pack. If Push returns False, the error check is flagged again. _dangleList is
    ''' cleared so that a later removal never sees this list.
    ''' </summary>
    Private Sub myBus_RemovedNaturalGasGenerator(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator)) _
        Handles myBus.RemovedNaturalGasGenerator
        RemoveNaturalGasGeneratorHandlers(args.Item)
        Me.NeedsErrorCheck() = True

        UtilFuncs.PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        If Not UndoStack.Push(args.UndoPack) Then
            NeedsErrorCheck = True
        End If
        _dangleList = Nothing
    End Sub
    ''' <summary>
    ''' Same handling as a canceled add, but under the "Deletion Failed" manager.
    ''' </summary>
    Private Sub myBus_RemoveNaturalGasGeneratorCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of NaturalGasGenerator)) _
        Handles myBus.RemoveNaturalGasGeneratorCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False, True) = True
    End Sub

#End Region
    ''' <summary>
    ''' Ctrl+C copies and Ctrl+V pastes. Delete removes rows whether or not Ctrl is held, because
    ''' Ctrl is only checked together with C and V.
    ''' </summary>
    Private Sub gridGens_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridGens.KeyDown
        Dim copy As Boolean = e.Control
        If copy AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf copy AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub
    ''' <summary>
    ''' The key is marked handled only when the helper reports more than zero deleted generators;
    ''' otherwise the grid's own Delete handling still runs. The column names tell the helper which
    ''' cells hold specifications, failure modes and fragility curves.
    ''' </summary>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        e.Handled = UtilFuncs.OnDeleteFromSpecifiedUnreliableGrid(Of NaturalGasGeneratorSpec, NaturalGasGenerator) _
                                 (gridGens, myBus.NaturalGasGenerators,
                                  GetTypeName(Of NaturalGasGenerator)("Name").EachWordUpper, myBus.GetTypeAndIDString(),
                                  Nothing, "SpecificationsCol", "FailModes", "FragCurves") > 0
    End Sub
    ''' <summary>
    ''' Pastes into the bus list and the grid, with paste errors shown through MMPasteErrors. The
    ''' key is always marked handled.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, NaturalGasGenerator)(myBus.NaturalGasGenerators, gridGens, True, GetTypeName(Of NaturalGasGenerator)("Name").EachWordUpper, myBus.GetTypeAndIDString(),
                                                                          MMPasteErrors, myBus)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' The key is marked handled only if at least one bound row is selected; with nothing selected
    ''' the grid's own copy runs.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selItems As IReadOnlyCollection(Of NaturalGasGenerator) = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of NaturalGasGenerator)(gridGens, True)
        If selItems.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(selItems, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Shows the GEN_PROP_DESC description of the column under the mouse.
    ''' </summary>
    Private Sub gridGens_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridGens.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridGens, GEN_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Builds the display text of the computed columns from the row's generator. With one
    ''' specification it shows that spec's StringID; with 3 it shows "3 Specification Options"; with
    ''' none, Value is left unset. The drop-down close handlers call this directly to refresh their
    ''' text.
    ''' </summary>
    Private Sub gridGens_GetUnboundValue(ByVal sender As Object, _
                                         ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridGens.GetUnboundValue
        Dim specCol As Int32 = gridGens.Cols("SpecificationsCol").Index
        Dim fmCol As Int32 = gridGens.Cols("FailModes").Index
        Dim baseSpecCol As Int32 = gridGens.Cols("BaselineSpecCol").Index
        Dim fragCol As Int32 = gridGens.Cols("FragCurves").Index
        Dim gen As NaturalGasGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator)(gridGens, e.Row)

        If gen IsNot Nothing Then
            If e.Col = specCol Then
                Dim specs As IKeyedCollectionWithUndo(Of Guid, NaturalGasGeneratorSpec) = gen.Specifications
                If specs.Count = 1 Then
                    e.Value = specs(0).StringID
                ElseIf specs.Count > 1 Then
                    e.Value = specs.Count & " Specification Options"
                End If
            ElseIf e.Col = fmCol Then
                e.Value = MakePluralPhrase("Failure Mode", gen.FailureModes.Count, False, True)
            ElseIf e.Col = baseSpecCol Then
                e.Value = gen.BaselineSpecification
            ElseIf e.Col = fragCol Then
                e.Value = MakePluralPhrase("Fragility", gen.FragilityCurves.Count, False, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rows with a generator point the matching editor at it before the drop-down opens. For the
    ''' specification columns, SelectBaselineSpec chooses between editing the option list and
    ''' picking the baseline.
    ''' </summary>
    Private Sub gridGens_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridGens.BeforeEdit
        Dim specCol As Int32 = gridGens.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Int32 = gridGens.Cols("BaselineSpecCol").Index
        Dim fmCol As Int32 = gridGens.Cols("FailModes").Index
        Dim fragCol As Int32 = gridGens.Cols("FragCurves").Index
        Dim item As NaturalGasGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator)(gridGens, e.Row)
        Dim src As NaturalGasGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator)(gridGens, e.Row)


        ' The new-row placeholder has no bound generator. Editing its specification, baseline
        ' specification, failure mode and fragility cells is refused.
        If item Is Nothing Then
            e.Cancel = (e.Col = specCol OrElse e.Col = fmCol OrElse e.Col = baseSpecCol OrElse e.Col = fragCol)
        ElseIf specCol = e.Col Then
            Me._specEditor.NaturalGasGenerator = item
            Me._specEditor.SelectBaselineSpec = False
        ElseIf baseSpecCol = e.Col Then
            Me._specEditor.NaturalGasGenerator = item
            Me._specEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            Me._fmEditor.Unreliable = item
        ElseIf fragCol = e.Col Then
            Me._fcEditor.Fragile = item
        End If
    End Sub

    ''' <summary>
    ''' The selector is given the microgrid to list loads from, takes focus and, for a bound row,
    ''' preselects that generator's current thermal load.
    ''' </summary>
    Private Sub cddcThermalLoad_DropDownOpened(sender As Object, e As EventArgs) Handles cddcThermalLoad.DropDownOpened
        Dim row As Int32 = gridGens.Row
        Dim gen As NaturalGasGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator)(gridGens, row)
        Me._thermalLoadSelector.Microgrid = Me.myMicrogrid
        Me._thermalLoadSelector.GrabFocus()
        If gen IsNot Nothing Then Me._thermalLoadSelector.SelectedThermalLoad = gen.ThermalLoad
    End Sub
    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        Me._fcEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' Acts only when the current column is ThermalLoad and the row has a generator. The selection
    ''' is read before FinishEditing(True) ends the cell edit and is written straight to the
    ''' generator. The row is then repainted.
    ''' </summary>
    Private Sub cddcThermalLoad_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcThermalLoad.DropDownClosed
        Dim tlCol As Int32 = gridGens.Cols("ThermalLoad").Index
        Dim col As Int32 = gridGens.Col
        If col = tlCol Then
            Dim row As Integer = gridGens.Row
            Dim gen As NaturalGasGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator)(gridGens, row)

            If gen IsNot Nothing Then
                Dim tl As ThermalLoad = Me._thermalLoadSelector.SelectedThermalLoad

                gridGens.FinishEditing(True)
                If col = tlCol Then gen.ThermalLoad = tl
                gridGens.Rows(row).Invalidate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The fragility editor changes the generator itself, so the cell text is recomputed through
    ''' GetUnboundValue and put into the drop-down so it shows the new count.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Int32 = gridGens.Col
        If col = gridGens.Cols("FragCurves").Index Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)

            gridGens_GetUnboundValue(gridGens, args)
            Me.cddcFragCurves.Value = args.Value
        End If
    End Sub
    ''' <summary>
    ''' Moves focus into the spec selector when its drop-down opens.
    ''' </summary>
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As System.EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Same refresh as the fragility drop-down, applied to either specification column, because
    ''' both share this control.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Int32 = gridGens.Col
        Dim specCol As Int32 = gridGens.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Int32 = gridGens.Cols("BaselineSpecCol").Index

        If col = specCol OrElse col = baseSpecCol Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)

            gridGens_GetUnboundValue(gridGens, args)
            Me.cddcSpecs.Value = args.Value
        End If
    End Sub
    ''' <summary>
    ''' Moves focus into the failure-mode editor when its drop-down opens.
    ''' </summary>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        Me._fmEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' Refreshes the failure-mode cell text after the editor closes, like the other drop-downs.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Int32 = gridGens.Col

        If col = gridGens.Cols("FailModes").Index Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)

            gridGens_GetUnboundValue(gridGens, args)
            Me.cddcFailModes.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Passes the current row's generator, the bus list and the grid selection to the shared
    ''' copy-down helper, together with the target column, the source list index and the value
    ''' getter and setter.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, _
                    ByVal valGet As Func(Of NaturalGasGenerator, ValT), ByVal specSet As Action(Of NaturalGasGenerator, ValT))
        UtilFuncs.DoCopyDown(Of NaturalGasGenerator, ValT)(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator) _
            (gridGens, gridGens.Row), myBus.NaturalGasGenerators, gridGens.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the selected columns from the current row's generator to the generators below it.
    ''' Every change goes into one sequential UndoPack pushed at the end, so one undo reverts the
    ''' whole copy. li is the generator's index in the bus list, not its grid row.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyDown.Click
        Dim gen As NaturalGasGenerator = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NaturalGasGenerator)(gridGens, gridGens.Row)
        If gen Is Nothing Then
            'Do Nothing
        Else
            Dim selection As C1.Win.C1FlexGrid.CellRange = gridGens.Selection
            Dim specCol As Int32 = gridGens.Cols("SpecificationsCol").Index
            Dim baseSpecCol As Int32 = gridGens.Cols("BaselineSpecCol").Index
            Dim fmCol As Int32 = gridGens.Cols("FailModes").Index
            Dim fragCol As Int32 = gridGens.Cols("FragCurves").Index

            Dim networkedCol As Int32 = gridGens.Cols("Networked").Index
            Dim retCostCol As Int32 = gridGens.Cols("RetrofitCost").Index
            Dim notesCol As Int32 = gridGens.Cols("Notes").Index

            Dim li As Int32 = myBus.NaturalGasGenerators.IndexOf(gen)

            Dim up As New UndoPack("Copy all selected items from " & gen.GetTypeAndIDString() _
                                   & " down to all generators below.", ICompoundUndoable.BehaviorType.Sequential)

            ' The selection bounds are inclusive: with c1 = 2, c2 = 5 and specCol = 3, the
            ' specifications are copied.
            If selection.c1 <= specCol AndAlso selection.c2 >= specCol Then
                'Foreach selected spec, set it on all lines below if not already set like it
                UtilFuncs.CopySpecsDown(Of NaturalGasGeneratorSpec, NaturalGasGenerator) _
                    (myBus.NaturalGasGenerators, li, True, up)
            End If

            If selection.c1 <= baseSpecCol AndAlso selection.c2 >= baseSpecCol Then
                'Foreach selected spec, set it on all lines below if not already set like it
                UtilFuncs.CopyBaselineSpecDown(Of NaturalGasGeneratorSpec, NaturalGasGenerator) _
                    (myBus.NaturalGasGenerators, li, up)
            End If

            If selection.c1 <= fmCol AndAlso selection.c2 >= fmCol Then
                'Foreach selected thresh, set it on all lines below if not already set like it
                UtilFuncs.CopyFailureModesDown(Of NaturalGasGenerator)(myBus.NaturalGasGenerators, _
                                                                            li, True, up)
            End If

            If selection.c1 <= fragCol AndAlso selection.c2 >= fragCol Then
                'Foreach selected thresh, set it on all lines below if not already set like it
                UtilFuncs.CopyFragilityCurvesDown(Of NaturalGasGenerator)(myBus.NaturalGasGenerators, _
                                                                            li, True, up)
            End If

            ' These three are passed to DoCopyDown unconditionally, together with their column
            ' index; each setter records its change in up.
            DoCopyDown(retCostCol, li, Function(spec As NaturalGasGenerator) spec.RetrofitCost, Sub(spec As NaturalGasGenerator, val As Decimal) spec.RetrofitCost(up) = val)
            DoCopyDown(networkedCol, li, Function(spec As NaturalGasGenerator) spec.Networked, Sub(spec As NaturalGasGenerator, val As Boolean) spec.Networked(up) = val)

            'foreach selected genSpec, set it on all lines below if not already set like it
            DoCopyDown(notesCol, li, Function(spec As NaturalGasGenerator) spec.Notes, Sub(spec As NaturalGasGenerator, val As String) spec.Notes(up) = val)
            UndoStack.Push(up)

        End If
    End Sub

    ''' <summary>
    ''' The menu is canceled unless copy-down applies and the selection reaches past StringID: with
    ''' StringID at index 1, a selection ending at column 1 cancels it.
    ''' </summary>
    Private Sub cmsGens_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsGens.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridGens) OrElse gridGens.Selection.c2 <= gridGens.Cols("StringID").Index
    End Sub

#Region " Constructors "

    ''' <summary>
    ''' Runs once before the class is first used: the Networked description is added, then the
    ''' helper adds the descriptions of the shared unreliable columns.
    ''' </summary>
    Shared Sub New()
        Dim tmpDict As New Dictionary(Of String, String)
        tmpDict.Add("Networked", Generator(Of NaturalGasGeneratorSpec).NetworkedDescription)

        GEN_PROP_DESC = tmpDict
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(GEN_PROP_DESC, "natural gas generator")
    End Sub

    ''' <summary>
    ''' Each constructor passes its arguments to the matching base constructor and then calls
    ''' InitializeComponent.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus)
        MyBase.New(b)
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus, ByVal parent As Form)
        MyBase.New(b, parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        Me.InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus, ByVal parent As Form, utils As SubformUtilities)
        MyBase.New(b, parent, utils)
        Me.InitializeComponent()
    End Sub
#End Region

#Region " Data Tester "

    ''' <summary>
    ''' Bound to one bus. The TestEntry overload that takes a manager runs the error checks, and the
    ''' overload without one runs the task checks. Shared versions let the form test without an
    ''' instance.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _b As Bus

        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            Return ErrorTest(entry, _b)
        End Function

        ''' <summary>
        ''' Runs the shared unreliable checks over the bus's generators against the gridGens grid,
        ''' with TestGenNoFailModes as the per-generator check and "FailModes" as the failure-mode
        ''' column.
        ''' </summary>
        Public Shared Function ErrorTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal b As Bus) As Log
            Return DataTester.ErrorTestUnreliables(Of NaturalGasGenerator)(entry, b.NaturalGasGenerators, "gridGens",
                                                                          Function(gen As NaturalGasGenerator) TestGenNoFailModes(gen),
                                                                          Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Collects entries from the notes and StringID checks, and lets the failure-mode,
        ''' specification and fragility checks write straight into the same log.
        ''' </summary>
        Protected Shared Function TestGenNoFailModes(ByVal gen As NaturalGasGenerator) As Log
            Dim errLog As New Log()
            errLog.AddEntry(gen.CheckNotes())
            errLog.AddEntry(gen.CheckStringID())
            gen.CheckHasFailureModes(errLog)
            gen.CheckHasSpecifications(errLog)
            gen.CheckHasFragilityCurves(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Per-row check used by UpdateRowErrorIndicators.
        ''' </summary>
        Public Shared Function Test(ByVal gen As NaturalGasGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry) As Log
            Return TaskTest(entry, _b)
        End Function

        ''' <summary>
        ''' Runs the shared task checks over the bus's generators against the same grid and
        ''' failure-mode column.
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal b As Bus) As Log
            Return DataTester.TaskTestUnreliables(Of NaturalGasGenerator)(entry, b.NaturalGasGenerators, "gridGens", Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Checks the generator's notes for to-do entries.
        ''' </summary>
        Public Shared Function TaskTest(ByVal gen As NaturalGasGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(ByVal b As Bus)
            _b = b
        End Sub
    End Class

#End Region

End Class
