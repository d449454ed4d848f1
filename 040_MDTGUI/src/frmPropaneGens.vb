' Shows the propane generators of one bus in a bound grid and lets the user edit them in place,
' with drop-down editors for specifications, baseline specification, failure modes, fragility
' curves, thermal load and fuel tanks. The Bus setter and OnLoad bind the grid to the bus's
' generator list, or to a shared empty list when there is no bus, and OnFormClosed unbinds the
' grid and closes every editor. Bus list events attach or detach per-generator handlers, push undo
' packs and flag the form for checks. Removal is split across two events: the Removing handler
' gathers dangling assets and the Removed handler consumes them. The nested tester class supplies
' the validation used both by the wizard and by the grid's row error indicators.
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Databinding.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Util
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common.GUI.Util
Imports Common.GUI.Accessories
Imports Common.GUI.Accessories.ucToggle
Imports Common.GUI.Accessories.ucsDGReadonly
Imports System.ComponentModel

Public Class frmPropaneGens
    Inherits MDTBusForm

#Region " Constants "

    ''' <summary>
    ''' Dialog managers shown when the bus cancels a removal or an addition; the dangling-assets one
    ''' offers OK and Cancel in a taller window and is handed to the asset-removal prompt after a
    ''' generator is removed.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = _
                          New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, _
                                                New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    Protected Shared ReadOnly MMAddFailed As LogMessageManager = _
                              New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, _
                                                    New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As LogMessageManager = _
                              New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK_CANCEL, _
                                                    New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")

    ''' <summary>
    ''' Shared by every instance of the form as the binding source whenever the grid has no bus to
    ''' show, and as the second source in every rebind; nothing in this class adds to it.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DGEN_SRC As New UIDObservableKeyedBindingList(Of PropaneGenerator)

    ''' <summary>
    ''' Column tooltips keyed by grid column name, read by the MouseMove handler; the shared
    ''' constructor below runs once before the class is first used, so whatever the helper puts into
    ''' this dictionary is present before any tooltip lookup.
    ''' </summary>
    Private Shared ReadOnly DGEN_PROP_DESC As IDictionary(Of String, String) = _
        New Dictionary(Of String, String) From _
        { _
            {"TanksCol", PropaneGenerator.TanksDescription}, _
            {"Networked", Generator(Of PropaneGeneratorSpec).NetworkedDescription} _
        }

    Shared Sub New()
        UtilFuncs.AddSpecifiedUnreliableColumnDescriptions(DGEN_PROP_DESC, "propane generator")
    End Sub
#End Region 'Constants

#Region " Fields "

    ''' <summary>
    ''' Sort undo state handed to BeforeGridSort when a column sort starts and to AfterGridSort when
    ''' it ends, so a sort of the generator list can be undone.
    ''' </summary>
    Private _genSortUndo As UndoableSort(Of PropaneGenerator) 'Fix for TFS ID# 2703

#End Region 'Fields

#Region " DataGridView "

    ''' <summary>
    ''' Rebinding happens on both sides of the base setter: the grid is first pointed at the empty
    ''' list so it lets go of the old bus's generators, then the bus is swapped, then the grid is
    ''' bound to the new bus (or to the empty list again if the new value is Nothing).
    ''' </summary>
    Public Overrides Property Bus() As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(ByVal value As Bus)
            RebindGrid(gridGens, EMPTY_DGEN_SRC, EMPTY_DGEN_SRC, AddressOf list_SortApplied(Of PropaneGenerator))

            MyBase.Bus = value

            RebindGeneratorGrid()
        End Set
    End Property

#End Region 'DataGridView

#Region " Validation "

    ''' <summary>
    ''' Factory the wizard uses to test this form's entries against a particular bus.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal b As Bus) As IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

    ''' <summary>
    ''' Validation for propane generators. The overload that takes a tree manager runs error tests;
    ''' the overload without one runs to-do task tests. The shared members can be called without an
    ''' instance, which is how the form builds its row error indicators.
    ''' </summary>
    Private Class MyDataTester : Inherits DataTester

        Private ReadOnly _b As Bus

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _b)
        End Function
        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal b As Bus) As Log
            ' Runs the common unreliable-entity error test over the bus's generators, naming the
            ' grid and its failure-mode column, and checks each generator with TestGenNoFailModes.
            Return ErrorTestUnreliables(Of PropaneGenerator)(entry, b.PropaneGenerators, "gridGens", _
                                                             Function(gen) TestGenNoFailModes(gen), Nothing,
                                                             "FailModes")
        End Function
        ''' <summary>
        ''' Builds one log per generator. The notes and ID checks return entries that are added
        ''' here; the specification, failure-mode, tank and fragility checks append straight into
        ''' the same log.
        ''' </summary>
        Protected Shared Function TestGenNoFailModes(ByVal gen As PropaneGenerator) As Log
            Dim log As New Log

            log.AddEntry(gen.CheckNotes())
            log.AddEntry(gen.CheckStringID())

            gen.CheckHasSpecifications(log)
            gen.CheckHasFailureModes(log)
            gen.CheckHasTanks(log)
            gen.CheckHasFragilityCurves(log)

            Return log
        End Function
        ''' <summary>
        ''' Per-row test used by UpdateRowErrorIndicators to mark grid rows.
        ''' </summary>
        Public Shared Function Test(ByVal gen As PropaneGenerator) As Log
            Return gen.VerifyUsability(Nothing)
        End Function
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _b)
        End Function
        ''' <summary>
        ''' Task test over all generators: the common unreliable helper looks for outstanding to-do
        ''' work in the grid's failure-mode column.
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal b As Bus) As Log
            Return TaskTestUnreliables(Of PropaneGenerator)(entry, b.PropaneGenerators, "gridGens", Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Per-generator task test: scans the generator's notes for to-do markers.
        ''' </summary>
        Public Shared Function TaskTest(ByVal gen As PropaneGenerator) As Log
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(ByVal b As Bus)
            _b = b
        End Sub
    End Class


    ''' <summary>
    ''' The base form fills the log first; row indicators for the grid are then merged into the same
    ''' log, which is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function
    ''' <summary>
    ''' After the base indicators are cleared, the error marks on the generator grid's rows are
    ''' removed as well.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ClearRowErrors(gridGens, True, False)
    End Sub

#End Region 'Validation

#Region " Form Specific "

    ''' <summary>
    ''' Each drop-down editor is created once per form and reused for every row; BeforeEdit and the
    ''' DropDownOpened handlers point it at the current generator before it is shown. The
    ''' specification selector serves both the specification and baseline specification columns.
    ''' </summary>
    Private ReadOnly _specEditor As New ucPropaneGenSpecSelector(False)
    Private ReadOnly _tankEditor As New ucPropaneTankSelector
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _fcEditor As New ucEditFragilityCurves
    Private ReadOnly _thermalLoadSelector As New ucThermalLoadSelector

    ''' <summary>
    ''' Assets found by the Removing handler for the generator being removed; the Removed handler
    ''' reads it and then resets it to Nothing.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)

    ''' <summary>
    ''' Generator to scroll to when the form loads; it is only read in OnLoad, so it must be set
    ''' before the form is shown.
    ''' </summary>
    Private _initSel As PropaneGenerator = Nothing

    Private _notesBinder As FlexGridNoteEditorTie 'TFS 596 Reports

    Public WriteOnly Property InitialSelection() As PropaneGenerator
        Set(ByVal value As PropaneGenerator)
            _initSel = value
        End Set
    End Property

    ''' <summary>
    ''' The grid is initialized and bound before the initial selection is applied, because selecting
    ''' a row needs the bound rows to exist. The drop-down editors are then attached to their
    ''' columns, and the tank editor receives the microgrid before it becomes a drop-down form.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridGens, True, True)

        RebindGeneratorGrid()

        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(gridGens, _initSel)
        End If

        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor

        cddcThermalLoad.DropDownForm = _thermalLoadSelector

        _tankEditor.Microgrid = Me.myMicrogrid

        cddcTanks.DropDownForm = _tankEditor

        gridGens.Cols("FailModes").Editor = cddcFailModes
        gridGens.Cols("FragCurves").Editor = cddcFragCurves
        gridGens.Cols("SpecificationsCol").Editor = cddcSpecs
        gridGens.Cols("ThermalLoad").Editor = cddcThermalLoad
        gridGens.Cols("BaselineSpecCol").Editor = cddcSpecs
        gridGens.Cols("TanksCol").Editor = cddcTanks

        ' Ties the Notes column to a note editor; the tie is closed in OnFormClosed.
        _notesBinder = New FlexGridNoteEditorTie(gridGens, "Notes")
    End Sub
    ''' <summary>
    ''' The grid is unbound from the bus's list before the editors and the notes tie are closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RebindGrid(gridGens, EMPTY_DGEN_SRC, EMPTY_DGEN_SRC, AddressOf list_SortApplied(Of PropaneGenerator))

        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _tankEditor.Close()
        _thermalLoadSelector.Close()
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' After the base handlers are attached, handlers are also attached to every generator the bus
    ''' already holds; generators added later get theirs in the AddedPropaneGenerator handler.
    ''' </summary>
    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()
        If myBus Is Nothing Then Return

        ExecuteForEach(myBus.PropaneGenerators, Sub(b) AddPropaneGeneratorHandlers(b), 500)
    End Sub
    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()
        If myBus Is Nothing Then Return

        ExecuteForEach(myBus.PropaneGenerators, Sub(b) RemovePropaneGeneratorHandlers(b), 500)
    End Sub

    ''' <summary>
    ''' Attaches failure-mode and fragility handlers, affiliated-value events and list-change events
    ''' for the Specification and Tank lists. RemovePropaneGeneratorHandlers undoes exactly this
    ''' set, so the two must be kept in step.
    ''' </summary>
    Protected Overridable Sub AddPropaneGeneratorHandlers(ByVal gen As PropaneGenerator)
        If gen Is Nothing Then Return

        AddUnreliableHandlers(gen)
        AddFragileHandlers(gen)

        AddAllAffiliatedValueEvents(Of frmPropaneGens, PropaneGenerator)(gen, Me)
        AddAllListChangeEvents(Of frmPropaneGens, PropaneGenerator)(gen, Me, "Specification", "Tank")
    End Sub
    ''' <summary>
    ''' Mirror of AddPropaneGeneratorHandlers; a Nothing generator is ignored.
    ''' </summary>
    Protected Overridable Sub RemovePropaneGeneratorHandlers(ByVal gen As PropaneGenerator)
        If gen Is Nothing Then Return

        RemoveUnreliableHandlers(gen)
        RemoveFragileHandlers(gen)

        RemoveAllAffiliatedValueEvents(Of frmPropaneGens, PropaneGenerator)(gen, Me)
        RemoveAllListChangeEvents(Of frmPropaneGens, PropaneGenerator)(gen, Me, "Specification", "Tank")
    End Sub

    ''' <summary>
    ''' Any cell edit in progress is ended after a redo or an undo changes the data under the grid.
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
    ''' Reports the change for the whole form, then attaches handlers to the new failure mode; the
    ''' Removed counterpart below detaches them.
    ''' </summary>
    Private Sub gen_AddedFailureMode(ByVal sender As IUnreliable(Of FailureMode),
                                     ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))
        entity_ChangedProp_ForAll(sender, args)

        AddFailureModeHandlers(args.Item)
    End Sub
    Private Sub gen_RemovedFailureMode(ByVal sender As IUnreliable(Of FailureMode),
                                       ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))
        entity_ChangedProp_ForAll(sender, args)

        RemoveFailureModeHandlers(args.Item)
    End Sub
    ''' <summary>
    ''' A move reorders the bus list, so the change is reported for every bound item rather than for
    ''' a single row.
    ''' </summary>
    Private Sub myBus_MovedPropaneGenerator(ByVal sender As Bus, ByVal args As MovedListItemWithUndoEventArgs(Of PropaneGenerator)) Handles myBus.MovedPropaneGenerator
        entity_ChangedProp_ForAll(sender, args)
    End Sub
    Private Sub myBus_MovePropaneGeneratorCanceled(ByVal sender As Bus, ByVal args As MoveListItemCanceledEventArgs(Of PropaneGenerator)) Handles myBus.MovePropaneGeneratorCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub
    ''' <summary>
    ''' Binds the grid to the bus's generators, or to the shared empty list when there is no bus.
    ''' </summary>
    Private Sub RebindGeneratorGrid()
        If myBus Is Nothing Then
            RebindGrid(gridGens, EMPTY_DGEN_SRC, EMPTY_DGEN_SRC, AddressOf list_SortApplied(Of PropaneGenerator))
        Else
            RebindGrid(gridGens, myBus.PropaneGenerators, EMPTY_DGEN_SRC, AddressOf list_SortApplied(Of PropaneGenerator))
        End If
    End Sub
    ''' <summary>
    ''' Grid row numbers include the fixed header rows, so the fixed count is subtracted to get list
    ''' indices. For example, with one fixed row, dragging grid row 3 to position 1 moves list item
    ''' 2 to index 0. Since the bus list is bound to the grid, the grid then reflects the move.
    ''' </summary>
    Private Sub gridGens_BeforeDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) Handles gridGens.BeforeDragRow
        '# We don't want C1FlexGrid's doing this.  Deal with it ourselves.  #
        e.Cancel = True
        myBus.PropaneGenerators.Move(e.Row - gridGens.Rows.Fixed, e.Position - gridGens.Rows.Fixed)
    End Sub
    ''' <summary>
    ''' Records the list order before the grid sorts, using the column caption to describe the undo
    ''' step.
    ''' </summary>
    Private Sub gridGens_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridGens.BeforeSort 'Fix for TFS ID# 2703
        UtilFuncs.BeforeGridSort(Of PropaneGenerator)(gridGens, _genSortUndo, "propane generator", gridGens.Cols(e.Col).Caption)
    End Sub
    ''' <summary>
    ''' Completes the sort undo step that BeforeSort began.
    ''' </summary>
    Private Sub gridGens_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridGens.AfterSort 'Fix for TFS ID# 2703
        AfterGridSort(gridGens, _genSortUndo)
    End Sub
    ''' <summary>
    ''' Every bound row is tested with MyDataTester.Test, and the resulting row errors are merged
    ''' into the log that is returned.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(gridGens, Function(e) MyDataTester.Test(e), True, False))
    End Function
    ''' <summary>
    ''' A new generator gets the same handlers as the ones attached at bind time, the form is
    ''' flagged for checks, and the bus's undo pack is pushed so the addition can be undone.
    ''' </summary>
    Private Sub myBus_AddedPropaneGenerator(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneGenerator)) Handles myBus.AddedPropaneGenerator
        AddPropaneGeneratorHandlers(args.Item)

        'Either the form or the unit will be invalid now which will set the object's bindings as dirty.
        NeedsChecks(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)

    End Sub
    ''' <summary>
    ''' The cancellation reasons are shown in the Addition Failed dialog, and the form is flagged
    ''' for checks with a smaller set of flags than a real addition uses.
    ''' </summary>
    Private Sub myBus_AddPropaneGeneratorCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of PropaneGenerator)) Handles myBus.AddPropaneGeneratorCanceled
        'Display a message stating the object could not be added
        DisplayCancellationReasons(args, MMAddFailed, True)

        NeedsChecks(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' Runs before the generator leaves the list, while its paths still exist. Outside an undo
    ''' transaction, it builds every microgrid path and keeps the assets GetUniqueAssets finds for
    ''' this generator. Inside a transaction the list stays Nothing.
    ''' </summary>
    Private Sub myBus_RemovingPropaneGenerator(sender As Bus, args As ModifyingListEventArgs(Of PropaneGenerator)) Handles myBus.RemovingPropaneGenerator
        If Not myUndoStack.InTransaction Then
            Dim paths As IList(Of Path) = myMicrogrid.BuildAllPaths(False)
            _dangleList = MDT.UtilFuncs.GetUniqueAssets(paths, args.Item)
        End If
    End Sub
    ''' <summary>
    ''' Detaches handlers and flags checks, then offers to remove the dangling assets, passing the
    ''' removal's undo pack so any asset removal is recorded with it. If the pack cannot be pushed,
    ''' an error check is requested. The list is cleared afterwards so a later removal cannot reuse
    ''' it.
    ''' </summary>
    Private Sub myBus_RemovedPropaneGenerator(ByVal sender As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of PropaneGenerator)) Handles myBus.RemovedPropaneGenerator
        RemovePropaneGeneratorHandlers(args.Item)

        'Either the form or the unit will be invalid now which will set the object's bindings as dirty.
        NeedsChecks(False, True, True, True) = True

        UtilFuncs.PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        If Not UndoStack.Push(args.UndoPack) Then
            NeedsErrorCheck(True) = True
        End If

        _dangleList = Nothing
    End Sub
    Private Sub myBus_RemovePropaneGeneratorCanceled(ByVal sender As Bus, ByVal args As ModifyListCanceledEventArgs(Of PropaneGenerator)) Handles myBus.RemovePropaneGeneratorCanceled
        'Display a message stating the object could not be removed
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        NeedsChecks(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Ctrl+C copies and Ctrl+V pastes selected generators. Delete first tries to delete whole
    ''' selected rows and stops if any were deleted. Otherwise it clears the contents of the
    ''' selected cells: tanks here, then specifications, failure modes and fragility curves through
    ''' the common helper, which receives the same undo pack.
    ''' </summary>
    Private Sub gridGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridGens.KeyDown
        Dim ctrl As Boolean = e.Control

        If ctrl AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            If UtilFuncs.DeleteSelectedItems(Of Guid, PropaneGenerator)(gridGens, myBus.PropaneGenerators,
                                                             EachWordUpper(GetTypeName(Of PropaneGenerator)("Name")),
                                                             myBus.GetTypeAndIDString(), Nothing, True) > 0 Then e.Handled = True : Exit Sub

            Dim tankCol As Integer = gridGens.Cols("TanksCol").Index
            Dim r As CellRange = gridGens.Selection
            Dim tankColSelected As Boolean = r.ContainsCol(tankCol)
            ' Selection columns c1 to c2 decide the undo text. For example, if the tank column is
            ' 4, a selection of 4..4 gives the tank-only text and a selection of 3..6 gives the
            ' multiple-properties text. With one selected generator the description is left empty.
            Dim singleCellSelected As Boolean = r.c1 = tankCol AndAlso r.c2 = tankCol
            Dim selList As IReadOnlyCollection(Of PropaneGenerator) = GetSelectedBoundRowItems(Of PropaneGenerator)(gridGens, False)
            Dim up As UndoPack = Nothing

            If tankColSelected Then
                If singleCellSelected Then
                    up = New UndoPack(If(selList.Count > 1, "Clear tanks from multiple propane generators.", String.Empty))
                Else
                    up = New UndoPack(If(selList.Count > 1, "Clear multiple properties from multiple propane generators.", String.Empty))
                End If

                For Each gen As PropaneGenerator In selList
                    gen.Tanks.Clear(up)
                Next gen

                e.Handled = True
            End If

            e.Handled = UtilFuncs.OnDeleteFromSpecifiedUnreliableGrid(Of PropaneGeneratorSpec, PropaneGenerator)(
                gridGens, myBus.PropaneGenerators, "Propane Generator", myBus.GetTypeAndIDString(), up,
                "SpecificationsCol", "FailModes", "FragCurves") > 0
        End If

    End Sub
    ''' <summary>
    ''' Pastes clipboard generators into the bus list at the grid position; failures are reported
    ''' through MMPasteErrors. The key is always marked handled.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(ByVal e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, PropaneGenerator)(myBus.PropaneGenerators, gridGens, True,
                                                           EachWordUpper(GetTypeName(Of PropaneGenerator)("Name")),
                                                           myBus.GetTypeAndIDString(),
                                                           MMPasteErrors, myBus)

        e.Handled = True
    End Sub
    ''' <summary>
    ''' The key is marked handled only when at least one row was selected and copied, so an empty
    ''' selection leaves Ctrl+C to other handlers.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)
        Dim tosave As IReadOnlyCollection(Of PropaneGenerator) = GetSelectedBoundRowItems(Of PropaneGenerator)(gridGens, True)
        'Order irrelevant when copying to clipboard
        If tosave.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(tosave, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Shows the tooltip for the column under the mouse from DGEN_PROP_DESC.
    ''' </summary>
    Private Sub gridGens_MouseMove(sender As Object, e As MouseEventArgs) Handles gridGens.MouseMove
        HandleAllToolTip(gridGens, DGEN_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub
    ''' <summary>
    ''' Supplies display text for the unbound columns. The specification and tank columns show the
    ''' single item's ID, or a count phrase when there are several. For zero items, e.Value is left
    ''' as passed in, so a call made with Nothing gets Nothing back. The DropDownClosed handlers
    ''' also call this directly to refresh their editor's value.
    ''' </summary>
    Private Sub gridGens_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridGens.GetUnboundValue
        Dim specColInd As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim fmColIndex As Integer = gridGens.Cols("FailModes").Index
        Dim tankColInd As Column = gridGens.Cols("TanksCol")
        Dim baselineSpecColInd As Integer = gridGens.Cols("BaselineSpecCol").Index
        Dim fcColIndex As Integer = gridGens.Cols("FragCurves").Index
        Dim gen As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridGens, e.Row)

        If gen Is Nothing Then Exit Sub

        If e.Col = specColInd Then
            With gen.Specifications
                If .Count = 1 Then
                    e.Value = .Item(0).StringID
                ElseIf .Count > 1 Then
                    e.Value = .Count & " Specification Options"
                End If
            End With
        ElseIf e.Col = fmColIndex Then
            e.Value = MakePluralPhrase("Failure Mode", gen.FailureModes.Count, False, True)
        ElseIf e.Col = tankColInd.Index Then
            If gen.Tanks.Count = 1 Then
                e.Value = gen.Tanks(0).StringID
            ElseIf gen.Tanks.Count > 1 Then
                e.Value = MakePluralPhrase("Fuel Tank", gen.Tanks.Count, False, True)
            End If
        ElseIf e.Col = baselineSpecColInd Then
            e.Value = gen.BaselineSpecification
        ElseIf e.Col = fcColIndex Then
            e.Value = MakePluralPhrase("Fragility", gen.FragilityCurves.Count, False, True)
        End If
    End Sub
    Private Sub gridGens_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridGens.BeforeEdit
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridGens.Cols("FailModes").Index
        Dim tankCol As Integer = gridGens.Cols("TanksCol").Index
        Dim fcCol As Integer = gridGens.Cols("FragCurves").Index
        Dim gen As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridGens, e.Row)

        ' The new-row line has no generator. Editing is cancelled in the specification, baseline
        ' specification, failure mode, tank and fragility columns, whose editors need a generator.
        If gen Is Nothing Then
            e.Cancel = (e.Col = specCol OrElse e.Col = baseSpecCol OrElse e.Col = fmCol OrElse e.Col = tankCol OrElse e.Col = fcCol)
            Exit Sub
        End If

        ' The specification selector is shared, so each column sets both the generator and whether
        ' the baseline is being chosen.
        If specCol = e.Col Then
            _specEditor.PropaneGenerator = gen
            _specEditor.SelectBaselineSpec = False
        ElseIf baseSpecCol = e.Col Then
            _specEditor.PropaneGenerator = gen
            _specEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = gen
        ElseIf tankCol = e.Col Then
            ' The tank editor starts from the generator's current tanks and is limited to the
            ' microgrid's design options.
            _tankEditor.Selections = gen.Tanks
            _tankEditor.IncludedDesignOptions = myMicrogrid.DesignOptions
        ElseIf fcCol = e.Col Then
            _fcEditor.Fragile = gen
        End If
    End Sub
    ''' <summary>
    ''' The microgrid is reassigned on every opening, and the generator's current load is
    ''' preselected only when the grid row is bound to a generator.
    ''' </summary>
    Private Sub cddcThermalLoad_DropDownOpened(sender As Object, e As EventArgs) Handles cddcThermalLoad.DropDownOpened
        Dim row As Integer = gridGens.Row
        Dim gen As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridGens, row)

        _thermalLoadSelector.Microgrid = myMicrogrid
        _thermalLoadSelector.GrabFocus()
        If gen IsNot Nothing Then
            _thermalLoadSelector.SelectedThermalLoad = gen.ThermalLoad
        End If
    End Sub
    ''' <summary>
    ''' Gives the fragility editor keyboard focus when its drop-down opens.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' When the grid's current column is the fragility column, its display text is recomputed with
    ''' fresh arguments and written into the drop-down, so the cell shows the new count after the
    ''' editor changes the curves.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(ByVal sender As Object, ByVal e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col
        Dim fcCol As Integer = gridGens.Cols("FragCurves").Index

        If col = fcCol Then
            Dim ea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ea)
            cddcFragCurves.Value = ea.Value
        End If
    End Sub
    ''' <summary>
    ''' The selected load is read from the selector before the cell edit is finished. The load is
    ''' then set on the generator and the row is repainted to show it.
    ''' </summary>
    Private Sub cddcThermalLoad_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcThermalLoad.DropDownClosed
        Dim thermalCol As Integer = gridGens.Cols("ThermalLoad").Index
        Dim col As Integer = gridGens.Col

        If col = thermalCol Then
            Dim row As Integer = gridGens.Row
            Dim gen As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridGens, row)

            If gen Is Nothing Then Exit Sub

            Dim tls As ThermalLoad = _thermalLoadSelector.SelectedThermalLoad
            gridGens.FinishEditing(True)

            If col = thermalCol Then
                gen.ThermalLoad = tls
            End If

            gridGens.Rows(row).Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' Gives the specification editor keyboard focus when its drop-down opens.
    ''' </summary>
    Private Sub cddcSpecs_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' Used for both specification columns. The refreshed text is either the single specification's
    ''' ID or the option count, or the baseline specification value.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(ByVal sender As Object, ByVal e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col
        Dim specCol As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim baselineSpecCol As Integer = gridGens.Cols("BaselineSpecCol").Index

        If col = specCol OrElse col = baselineSpecCol Then
            Dim ea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ea)
            cddcSpecs.Value = ea.Value
        End If
    End Sub
    ''' <summary>
    ''' Gives the tank editor keyboard focus when its drop-down opens.
    ''' </summary>
    Private Sub cddcTanks_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTanks.DropDownOpened
        _tankEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' Replaces the generator's tank list with the editor's selections. The clear and every add are
    ''' recorded in one sequential undo pack, so the change is undone as a single step.
    ''' </summary>
    Private Sub cddcTanks_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcTanks.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col

        If col = gridGens.Cols("TanksCol").Index Then
            Dim gen As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridGens, row)

            If gen Is Nothing Then Exit Sub

            Dim up As New UndoPack("Change the propane tanks of " & gen.GetTypeAndIDString, ICompoundUndoable.BehaviorType.Sequential)
            gen.Tanks.Clear(up)
            For Each t As PropaneTank In _tankEditor.Selections
                gen.Tanks.Add(t, up)
            Next t

            'In this case all that needs to be done is to reevaluate the tank's value.
            ' The rest will track out of the tank's EntityInvalidated event.
            ' (in frmPropaneGenerator)
            Dim ea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ea)
            cddcTanks.Value = ea.Value
        End If

    End Sub
    ''' <summary>
    ''' Gives the failure-mode editor keyboard focus when its drop-down opens.
    ''' </summary>
    Private Sub cddcFailModes_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' Refreshes the failure-mode count shown in the drop-down after the editor closes on that
    ''' column.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(ByVal sender As Object, ByVal e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridGens.Row
        Dim col As Integer = gridGens.Col
        Dim fmCol As Integer = gridGens.Cols("FailModes").Index

        If col = fmCol Then
            Dim ea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridGens_GetUnboundValue(gridGens, ea)
            cddcFailModes.Value = ea.Value
        End If
    End Sub

    ''' <summary>
    ''' Uses the generator in the grid's current row as the source, and lets the common helper copy
    ''' valGet's value through specSet to the generators the selection covers in column forCol. li
    ''' is the source's index in the bus list.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer,
                                   ByVal valGet As Func(Of PropaneGenerator, ValT), ByVal specSet As Action(Of PropaneGenerator, ValT))
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of PropaneGenerator)(gridGens, gridGens.Row), myBus.PropaneGenerators,
                   gridGens.Selection, forCol, li, valGet, specSet)
    End Sub
    ''' <summary>
    ''' Each list-valued column whose index falls within the selection's c1..c2 range is copied down
    ''' from the current row's generator. For example, a selection from the specification column
    ''' through the failure-mode column also covers the baseline column if it lies between them. The
    ''' retrofit cost, networked flag and notes are handled by DoCopyDown. Every change goes into
    ''' one sequential undo pack, which is pushed at the end.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim sourceGen As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridGens, gridGens.Row)

        If sourceGen Is Nothing Then Exit Sub

        Dim s As CellRange = gridGens.Selection
        Dim specTab As Integer = gridGens.Cols("SpecificationsCol").Index
        Dim baselineSpecTab As Integer = gridGens.Cols("BaselineSpecCol").Index
        Dim failModeTab As Integer = gridGens.Cols("FailModes").Index
        Dim fragTab As Integer = gridGens.Cols("FragCurves").Index
        Dim tankTab As Integer = gridGens.Cols("TanksCol").Index
        Dim networkedTab As Integer = gridGens.Cols("Networked").Index
        Dim startupCostsTab As Integer = gridGens.Cols("RetrofitCost").Index
        Dim notesTab As Integer = gridGens.Cols("Notes").Index

        'Determine which generator is being edited.
        Dim genIndex As Integer = myBus.PropaneGenerators.IndexOf(sourceGen)
        Dim up As New UndoPack("Copy all selected items from " & sourceGen.GetTypeAndIDString() & " down to all generators below.", ICompoundUndoable.BehaviorType.Sequential)

        If s.c1 <= specTab AndAlso s.c2 >= specTab Then UtilFuncs.CopySpecsDown(Of PropaneGeneratorSpec, PropaneGenerator)(myBus.PropaneGenerators, genIndex, True, up)
        If s.c1 <= baselineSpecTab AndAlso s.c2 >= baselineSpecTab Then UtilFuncs.CopyBaselineSpecDown(Of PropaneGeneratorSpec, PropaneGenerator)(myBus.PropaneGenerators, genIndex, up)
        If s.c1 <= failModeTab AndAlso s.c2 >= failModeTab Then UtilFuncs.CopyFailureModesDown(Of PropaneGenerator)(myBus.PropaneGenerators, genIndex, True, up)
        If s.c1 <= tankTab AndAlso s.c2 >= tankTab Then UtilFuncs.CopyPropaneTanksDown(myBus.PropaneGenerators, genIndex, True, up)
        If s.c1 <= fragTab AndAlso s.c2 >= fragTab Then UtilFuncs.CopyFragilityCurvesDown(Of PropaneGenerator)(myBus.PropaneGenerators, genIndex, True, up)
        DoCopyDown(startupCostsTab, genIndex, Function(spec) spec.RetrofitCost,
                   Sub(spec, val) spec.RetrofitCost(up) = val)
        DoCopyDown(networkedTab, genIndex, Function(spec) spec.Networked,
                   Sub(spec, val) spec.Networked(up) = val)
        DoCopyDown(notesTab, genIndex, Function(spec) spec.Notes,
                   Sub(spec, val) spec.Notes(up) = val)
        UndoStack.Push(up)
    End Sub

    ''' <summary>
    ''' The menu opens only if the copy-down check passes and the selection reaches past the
    ''' StringID column; a selection ending at or before StringID has nothing to copy.
    ''' </summary>
    Private Sub cmsGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsGens.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridGens)

        If Not e.Cancel AndAlso gridGens.Selection.c2 <= gridGens.Cols("StringID").Index Then
            e.Cancel = True
        End If
    End Sub

#End Region 'Form Specific

#Region " Subforms "

    ''' <summary>
    ''' Each constructor passes its arguments to the matching base constructor before the designer
    ''' builds the controls. The bus, if given, therefore reaches the base class before any control
    ''' exists.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal b As Bus)
        MyBase.New(b)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal b As Bus, ByVal parent As Form)
        MyBase.New(b, parent)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal b As Bus, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(b, parent, utils)

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub

#End Region 'Subforms

End Class
