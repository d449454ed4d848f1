' Backs an editable grid of the solar generators that belong to one bus, binding the grid to the
' bus's generator list and showing summary text for specification, baseline, failure mode,
' fragility and solar resource columns through drop-down editors. Bus events keep per-generator
' handlers attached, push each add or remove onto the undo stack, and show reasons when a change
' is canceled. Removals compute the assets that would be left dangling before the generator goes,
' then prompt about them afterwards. Keyboard and context-menu handlers copy, paste, delete and
' copy values down, grouping the edits into undo packs. A nested tester checks generators for
' errors and unfinished notes.
Imports MDT.UtilFuncs
Imports Common.Databinding
Imports Nwk = MDT.Network
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common.Logging
Imports Common.GUI.Util
Imports Common.Logging.GUI
Imports Common
Imports Common.DevJudgment
Imports Common.Events
Imports Common.Collections
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports Common.Util
Imports Common.Entities.GUI
Imports Common.Entities
Imports Common.Threading
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls

Public Class frmSolarGens : Inherits MDTBusForm
#Region "Local Classes"
    ''' <summary>
    ''' Validates the generators of the bus it was built with. The overload that takes a tree
    ''' manager runs the error checks, and the overload without it runs the to-do checks.
    ''' </summary>
    Private Class MyDataTester : Inherits DataTester

        Private ReadOnly _b As Bus

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _b)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, b As Bus) As Log
            ' Runs TestGenNoFailModes on each generator and reports against the "gridGens" grid,
            ' naming "FailModes" as its failure mode column.
            Return ErrorTestUnreliables(entry, b.SolarGenerators, "gridGens", Function(gen) TestGenNoFailModes(gen), Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Collects the notes and string ID results, then lets the specification, failure mode,
        ''' solar resource and fragility curve checks append their findings to the same log.
        ''' </summary>
        Protected Shared Function TestGenNoFailModes(gen As SolarGenerator) As Log
            Dim ret As New Log
            ret.AddEntry(gen.CheckNotes)
            ret.AddEntry(gen.CheckStringID)
            gen.CheckHasFailureModes(ret)
            gen.CheckHasSpecifications(ret)
            gen.CheckHasSolarResource(ret)
            gen.CheckHasFragilityCurves(ret)
            Return ret
        End Function

        Public Shared Function Test(gen As SolarGenerator) As Log
            ' Used for the per-row error indicators in UpdateRowErrorIndicators, which run the
            ' generator's own usability check rather than the wizard checks.
            Return gen.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _b)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, b As Bus) As Log
            Return TaskTestUnreliables(entry, b.SolarGenerators, "gridGens", Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(gen As SolarGenerator) As Log
            ' Scans one generator's notes for to-do items.
            Return gen.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(b As Bus)
            _b = b
        End Sub
    End Class
#End Region

#Region "Private Types"
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 350), Nothing, "", "", -1, True, False, "Dangling Assets")

    ''' <summary>
    ''' Shared empty list bound to the grid whenever it must be detached from real data: before a
    ''' bus swap, on close, and when there is no bus. It is also always passed as the second source
    ''' to RebindGrid.
    ''' </summary>
    Private Shared ReadOnly EMPTY_GEN_SRC As UIDObservableKeyedBindingList(Of SolarGenerator) = New UIDObservableKeyedBindingList(Of SolarGenerator)
#End Region

#Region "Private Constants"
    ''' <summary>
    ''' Maps column names to the tooltip text shown by gridGens_MouseMove; filled once in the shared
    ''' constructor.
    ''' </summary>
    Private Shared ReadOnly GEN_PROP_DESC As IDictionary(Of String, String)
#End Region

#Region "Private Data"
    ''' <summary>
    ''' Handed to BeforeGridSort before a sort and to AfterGridSort after it, so both calls work on
    ''' the same undoable sort.
    ''' </summary>
    Private _genSortUndo As UndoableSort(Of SolarGenerator)

    Private ReadOnly _specEditor As ucSolarGenSpecSelector = New ucSolarGenSpecSelector(False)
    Private ReadOnly _fmEditor As ucEditFailureModes = New ucEditFailureModes
    Private ReadOnly _fcEditor As ucEditFragilityCurves = New ucEditFragilityCurves
    Private ReadOnly _solarResourceSelector As ucSolarResourceSelector = New ucSolarResourceSelector

    ''' <summary>
    ''' Assets found to be unique to a generator that is about to be removed; set in
    ''' myBus_RemovingSolarGenerator and consumed and cleared in myBus_RemovedSolarGenerator.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)

    ''' <summary>
    ''' Only read in OnLoad, so setting InitialSelection after the form has loaded has no effect on
    ''' the selection.
    ''' </summary>
    Private _initSel As SolarGenerator = Nothing

    Private _notesBinder As FlexGridNoteEditorTie
#End Region

#Region "Properties"
    Public Overrides Property Bus As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(ByVal value As Bus)
            'Clear out the generator grid to avoid redundantly checking its rows, prompting user for deletion of same generator, etc.
            RebindGrid(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)
            MyBase.Bus = value
            ' Binds to the new bus's generator list, or to the empty list when the new bus is
            ' Nothing.
            RebindGeneratorGrid()
        End Set
    End Property

    Public WriteOnly Property InitialSelection As SolarGenerator
        Set(value As SolarGenerator)
            _initSel = value
        End Set
    End Property
#End Region

#Region "Constructor"
    Shared Sub New()
        Dim propDesc As Dictionary(Of String, String) = New Dictionary(Of String, String)
        propDesc.Add("Networked", Generator(Of SolarGeneratorSpec).NetworkedDescription)
        propDesc.Add("SolarResource", SolarGenerator.SolarResourceDescription)
        GEN_PROP_DESC = propDesc

        'Add failure mode and fragility column descriptions.
        AddSpecifiedUnreliableColumnDescriptions(GEN_PROP_DESC, "solar generator")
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

    Public Shared Function CreateDataTester(b As Bus) As IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function
#End Region

#Region "Form Loading and Closing"
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The grid must be initialized and bound before SelectAndScrollToRow can find the initial
        ' generator's row.
        DefaultInitializeGrid(gridGens, True, True)
        RebindGeneratorGrid()

        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(gridGens, _initSel)
        End If

        'Initialize the grid editors.
        cddcSpecs.DropDownForm = _specEditor
        ' The specification and baseline columns share cddcSpecs and one _specEditor;
        ' gridGens_BeforeEdit tells them apart through SelectBaselineSpec.
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor
        cddcSolarResources.DropDownForm = _solarResourceSelector

        gridGens.Cols("FailModes").Editor = cddcFailModes
        gridGens.Cols("FragCurves").Editor = cddcFragCurves
        gridGens.Cols("SpecificationsCol").Editor = cddcSpecs
        gridGens.Cols("SolarResource").Editor = cddcSolarResources
        gridGens.Cols("BaselineSpecCol").Editor = cddcSpecs

        ' Created here and closed in OnFormClosed, so it exists only between load and close.
        _notesBinder = New FlexGridNoteEditorTie(gridGens, NameOf(SolarGenerator.Notes))
    End Sub

    ''' <summary>
    ''' Clean up whenever the form is being shut down.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Unbinds the grid before the editors are closed, so the grid no longer reads from the
        ' bus's list.
        RebindGrid(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _solarResourceSelector.Close()
        _notesBinder.Close()
    End Sub
#End Region

#Region "Bus Event Handler Manipulation"
    Protected Overrides Sub AddBusHandlers()
        MyBase.AddBusHandlers()
        If myBus IsNot Nothing Then
            ' Attaches handlers to generators already on the bus; generators added later get
            ' theirs in myBus_AddedSolarGenerator.
            ExecuteForEach(myBus.SolarGenerators, Sub(ByVal b As SolarGenerator) AddSolarGeneratorHandlers(b), 500)
        End If
    End Sub

    Protected Overrides Sub RemoveBusHandlers()
        MyBase.RemoveBusHandlers()
        If myBus IsNot Nothing Then
            ExecuteForEach(myBus.SolarGenerators, Sub(ByVal b As SolarGenerator) RemoveSolarGeneratorHandlers(b), 500)
        End If
    End Sub
#End Region

#Region "Generator Event Handler Manipulation"
    Protected Overridable Sub AddSolarGeneratorHandlers(gen As SolarGenerator)
        If gen IsNot Nothing Then
            ' Mirrors RemoveSolarGeneratorHandlers; both must cover the same events, so that
            ' detaching removes everything attaching added.
            AddUnreliableHandlers(gen)
            AddFragileHandlers(gen)
            AddAllListChangeEvents(gen, Me,
                                  "Specification")
            AddAllAffiliatedValueEvents(gen, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveSolarGeneratorHandlers(gen As SolarGenerator)
        If gen IsNot Nothing Then
            RemoveUnreliableHandlers(gen)
            RemoveFragileHandlers(gen)
            RemoveAllListChangeEvents(gen, Me,
                                     "Specification")
            RemoveAllAffiliatedValueEvents(gen, Me)
        End If
    End Sub
#End Region

#Region "Undo/Redo Handling"
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Ends any cell edit still open, since an undo or redo may have changed the value that the
        ' open editor shows.
        gridGens.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridGens.FinishEditing()
    End Sub
#End Region

#Region "Generator Event Handlers"
    Private Sub gen_AddedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode))
        ' Refreshes the grid for the change, then hooks the new failure mode so later edits to it
        ' are also seen.
        entity_ChangedProp_ForAll(sender, args)
        AddFailureModeHandlers(args.Item)
    End Sub

    Private Sub gen_RemovedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode))
        entity_ChangedProp_ForAll(sender, args)
        ' Detaches from the removed failure mode so its later changes no longer reach this form.
        RemoveFailureModeHandlers(args.Item)
    End Sub
#End Region

#Region "Bus Event Handlers"
    Private Sub myBus_MovedSolarGenerator(sender As Bus, args As MovedListItemWithUndoEventArgs(Of SolarGenerator)) Handles myBus.MovedSolarGenerator
        ' Raised by the list move that gridGens_BeforeDragRow requests, among other sources.
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myBus_MoveSolarGeneratorCanceled(sender As Bus, args As MoveListItemCanceledEventArgs(Of SolarGenerator)) Handles myBus.MoveSolarGeneratorCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    Private Sub RebindGeneratorGrid()
        If myBus Is Nothing Then
            RebindGrid(gridGens, EMPTY_GEN_SRC, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        Else
            ' Passes a null-safe source: with no bus the grid shows the empty list rather than
            ' failing on myBus.
            RebindGrid(gridGens, myBus.SolarGenerators, EMPTY_GEN_SRC, AddressOf list_SortApplied)
        End If
    End Sub

    Private Sub gridGens_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridGens.BeforeDragRow
        ' Cancels the grid's own row move and moves the item in the bus list instead, so the bus
        ' order stays authoritative. Grid rows include the fixed header rows: with one fixed row,
        ' dragging row 3 to position 1 moves list item 2 to index 0.
        e.Cancel = True
        Dim fixedRows As Integer = gridGens.Rows.Fixed
        myBus.SolarGenerators.Move(e.Row - fixedRows, e.Position - fixedRows)
    End Sub

    Private Sub gridGens_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridGens.BeforeSort
        ' The clicked column's caption is passed for the undo description.
        BeforeGridSort(gridGens, _genSortUndo, "solar generator", gridGens.Cols(e.Col).Caption)
    End Sub

    Private Overloads Sub gridGens_AfterSort(sender As Object, e As SortColEventArgs) Handles gridGens.AfterSort
        AfterGridSort(gridGens, _genSortUndo)
    End Sub

    Private Overloads Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Re-tests every bound row with MyDataTester.Test, marks row errors on the grid and merges
        ' them into the log passed in.
        Return errLog.Merge(gridGens.UpdateRowErrors(Of SolarGenerator)(Function(gen) MyDataTester.Test(gen), True, False))
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        gridGens.ClearRowErrors(True, False)
    End Sub

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ' The base indicators are updated first, and their log is then extended with the per-row
        ' results.
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Private Sub myBus_AddedSolarGenerator(sender As Bus, args As ModifiedListWithUndoEventArgs(Of SolarGenerator)) Handles myBus.AddedSolarGenerator
        AddSolarGeneratorHandlers(args.Item)
        ' The same indexed flag is set in the added, removed and canceled handlers; the canceled
        ' handlers pass False in the third position where these pass True.
        Me(False, True, True, True) = True
        ' Records the addition so it can be undone.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myBus_AddSolarGeneratorCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of SolarGenerator)) Handles myBus.AddSolarGeneratorCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    Private Sub myBus_RemovingSolarGenerator(sender As Bus, args As ModifyingListEventArgs(Of SolarGenerator)) Handles myBus.RemovingSolarGenerator
        ' Dangling assets are computed only outside an undo transaction; inside one, _dangleList
        ' stays Nothing as left by the last removal, so the prompt gets no list.
        If Not myUndoStack.InTransaction Then
            Dim paths As IList(Of Path) = myMicrogrid.BuildAllPaths(False)
            ' Paths must be built before the generator is removed, because afterwards the
            ' generator is no longer part of them.
            _dangleList = GetUniqueAssets(paths, args.Item)
        End If
    End Sub

    Private Sub myBus_RemovedSolarGenerator(sender As Bus, args As ModifiedListWithUndoEventArgs(Of SolarGenerator)) Handles myBus.RemovedSolarGenerator
        RemoveSolarGeneratorHandlers(args.Item)
        Me(False, True, True, True) = True
        ' Asks about assets that only this generator used, and can add their removal to the same
        ' undo pack.
        PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)
        ' When the push does not succeed, the form is flagged for an error check instead.
        If Not UndoStack.Push(args.UndoPack) Then Me.NeedsErrorCheck(True) = True
        ' Cleared so a later removal inside a transaction does not reuse this list.
        _dangleList = Nothing
    End Sub

    Private Sub myBus_RemoveSolarGeneratorCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of SolarGenerator)) Handles myBus.RemoveSolarGeneratorCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub
#End Region

#Region "Copy/Paste/Delete Handlers"
    Private Sub gridGens_KeyDown(sender As Object, e As KeyEventArgs) Handles gridGens.KeyDown
        Dim ctrlPressed As Boolean = e.Control
        ' Ctrl+C and Ctrl+V copy and paste whole generators; Delete removes rows first and clears
        ' cells only when no row was deleted.
        If ctrlPressed AndAlso e.KeyCode = Keys.C Then
            'Copy handler.
            CopySelectedItemsToClipboard(e)
        ElseIf ctrlPressed AndAlso e.KeyCode = Keys.V Then
            'Paste handler.
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            ' Row deletion is tried first; a positive count means whole generators were removed
            ' and nothing else is cleared.
            Dim deleted As Integer = DeleteSelectedItems(Of Guid, SolarGenerator)(gridGens, myBus.SolarGenerators, EachWordUpper(GetTypeName(Of SolarGenerator)("Name")), myBus.GetTypeAndIDString, Nothing, True)
            If deleted > 0 Then
                e.Handled = True
            Else
                'If pressing delete while the cursor is in the solar resource column, we wish only to clear that one property,
                'otherwise we'll do the custom delete. If the user has a multicell block selected, we expect them to want to delete everything,
                'including the solar resource.
                Dim resCol As Integer = gridGens.Cols("SolarResource").Index
                With gridGens.Selection
                    Dim multiPropDelete As Boolean = .ContainsCol(resCol)
                    ' True only when the selection's columns start and end at the solar resource
                    ' column; this chooses between the two undo descriptions.
                    Dim multiCellFullSelect As Boolean = .c1 = resCol AndAlso .c2 = resCol

                    'We don't want to wrap the onDelete calls in a transaction as we did where there are straight affiliated changes in 
                    'UnreliableFragileGridFuncs because there is nothing else we're clearing out
                    Dim specGrids As IReadOnlyCollection(Of SolarGenerator) = gridGens.GetSelectedBoundRowItems(Of SolarGenerator)(False)
                    ' Stays Nothing when the resource column is not selected; then the call below
                    ' gets no pack from this handler.
                    Dim deletePack As UndoPack = Nothing
                    If multiPropDelete Then
                        'We need to clear the solar resource.
                        If multiCellFullSelect Then
                            ' The description is empty when only one generator is selected. For
                            ' example, three selected generators with only the resource column
                            ' selected give "Clear solar resource from multiple solar generators."
                            deletePack = New UndoPack(If(specGrids.Count > 1, "Clear solar resource from multiple solar generators.", String.Empty))
                        Else
                            deletePack = New UndoPack(If(specGrids.Count > 1, "Clear multiple properties from multiple solar generators.", String.Empty))
                        End If
                        For Each gen As SolarGenerator In specGrids
                            ' Each generator's resource is cleared through the shared pack, so all
                            ' the clears undo together.
                            gen.SolarResource(deletePack) = Nothing
                        Next
                        e.Handled = True
                    End If

                    ' Clears the specification, failure mode and fragility columns in the
                    ' selection using the same pack; the key counts as handled if either this or
                    ' the resource clearing did something.
                    e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of SolarGeneratorSpec, SolarGenerator)(gridGens, myBus.SolarGenerators, EachWordUpper(GetTypeName(Of SolarGenerator)("Name")), myBus.GetTypeAndIDString, deletePack, "SpecificationsCol", "FailModes", "FragCurves") > 0 OrElse e.Handled
                End With

            End If
        End If
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        ' Pastes into the bus's generator list, checks against the bus, and reports problems
        ' through MMPasteErrors.
        PasteItemsFromClipboard(myBus.SolarGenerators, gridGens, True, EachWordUpper(GetTypeName(Of SolarGenerator)("Name")), myBus.GetTypeAndIDString, MMPasteErrors, myBus)
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim genGridRows As IReadOnlyCollection(Of SolarGenerator) = gridGens.GetSelectedBoundRowItems(Of SolarGenerator)(True)
        ' Leaves the key unhandled when no bound rows are selected, such as on the new-row line.
        If genGridRows.Count > 0 Then
            CopyItemsToClipboard(genGridRows, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub
#End Region

#Region "Grid Tooltips"
    Private Sub gridGens_MouseMove(sender As Object, e As MouseEventArgs) Handles gridGens.MouseMove
        ' Looks up the hovered column's description in GEN_PROP_DESC for the tooltip.
        gridGens.HandleAllToolTip(GEN_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#Region "Grid Cell Text/Display"
    ''' <summary>
    ''' Supplies display text for the unbound columns from the row's generator; cells are left
    ''' without a value when the row has no generator or a list is empty.
    ''' </summary>
    Private Sub gridGens_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridGens.GetUnboundValue
        With gridGens.Cols
            Dim specCol As Integer = .Item("SpecificationsCol").Index
            Dim failModesCol As Integer = .Item("FailModes").Index
            Dim resCol As Integer = .Item("SolarResource").Index
            Dim baseCol As Integer = .Item("BaselineSpecCol").Index
            Dim fragCol As Integer = .Item("FragCurves").Index

            'Get "grid object" -> solar generator.
            Dim gen As SolarGenerator = gridGens.GetBoundRowItem(Of SolarGenerator)(e.Row)
            'Signify that the cell is empty if there is no associated generator.
            If gen IsNot Nothing Then
                If e.Col = specCol Then
                    Dim specs As IKeyedCollectionWithUndo(Of Guid, SolarGeneratorSpec) = gen.Specifications
                    ' One specification shows its string ID and several show a count; for example
                    ' three give "3 Specification Options", and none leaves the cell blank.
                    If specs.Count = 1 Then
                        e.Value = specs(0).StringID
                    ElseIf specs.Count > 1 Then
                        e.Value = specs.Count & " Specification Options"
                    End If
                ElseIf e.Col = failModesCol Then
                    ' MakePluralPhrase builds the count text, for example from two failure modes.
                    e.Value = MakePluralPhrase("Failure Mode", gen.FailureModes.Count, False, True)
                ElseIf e.Col = resCol Then
                    If gen.SolarResource IsNot Nothing Then
                        e.Value = gen.SolarResource.StringID
                    End If
                ElseIf e.Col = baseCol Then
                    ' The baseline is shown as the value itself, not as text built from it.
                    e.Value = gen.BaselineSpecification
                ElseIf e.Col = fragCol Then
                    e.Value = MakePluralPhrase("Fragility", gen.FragilityCurves.Count, False, True)
                End If
            End If
        End With
    End Sub

    Private Sub gridGens_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridGens.BeforeEdit
        With gridGens.Cols
            Dim specCol As Integer = .Item("SpecificationsCol").Index
            Dim baseCol As Integer = .Item("BaselineSpecCol").Index
            Dim failModesCol As Integer = .Item("FailModes").Index
            Dim fragCol As Integer = .Item("FragCurves").Index

            'Get "grid object" -> solar generator.
            Dim gen As SolarGenerator = gridGens.GetBoundRowItem(Of SolarGenerator)(e.Row)
            ' On the new-row line there is no generator, so only the spec, baseline, failure mode
            ' and fragility editors are blocked. The other columns can still open.
            If gen Is Nothing Then
                ' The cancel result is True for those four columns only.
                e.Cancel = e.Col = specCol OrElse e.Col = failModesCol OrElse e.Col = baseCol OrElse e.Col = fragCol
            Else
                If specCol = e.Col Then
                    'This is a spec column and the data is a gen. Initialize the editor with the appropriate specs.
                    _specEditor.SolarGenerator = gen
                    ' The same editor serves the baseline column with this flag set to True.
                    _specEditor.SelectBaselineSpec = False
                ElseIf baseCol = e.Col Then
                    _specEditor.SolarGenerator = gen
                    _specEditor.SelectBaselineSpec = True
                ElseIf failModesCol = e.Col Then
                    'This is a failure modes column and the data is a gen. Initialize the editor to have all the failure modes associated with that gen.
                    _fmEditor.Unreliable = gen
                ElseIf fragCol = e.Col Then
                    'This is a fragility curve column and the data is a gen. Initialize the editor to have all the fragility curves associated with that gen.
                    _fcEditor.Fragile = gen
                End If
            End If
        End With
    End Sub
#End Region

#Region "Click-Off"
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As System.EventArgs) Handles cddcSpecs.DropDownOpened
        ' Moves focus into the drop-down editor when it opens.
        _specEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' After the specification editor closes, the cell text is rebuilt by calling
    ''' gridGens_GetUnboundValue with fresh arguments for the current cell and is written back to
    ''' the drop-down. This covers both the specification and baseline columns, since they share
    ''' cddcSpecs.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim selectedRow As Integer = gridGens.Row
        Dim selectedCol As Integer = gridGens.Col
        With gridGens.Cols
            Dim c As Integer = .Item("SpecificationsCol").Index
            Dim b As Integer = .Item("BaselineSpecCol").Index
            If selectedCol = c OrElse selectedCol = b Then
                Dim d As UnboundValueEventArgs = New UnboundValueEventArgs(selectedRow, selectedCol, Nothing)
                gridGens_GetUnboundValue(gridGens, d)
                cddcSpecs.Value = d.Value
            End If
        End With
    End Sub

    Private Sub cddcFragCurves_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim selectedRow As Integer = gridGens.Row
        Dim selectedCol As Integer = gridGens.Col
        ' Refreshes the fragility summary only when the current cell is the fragility column.
        If selectedCol = gridGens.Cols("FragCurves").Index Then
            Dim d As UnboundValueEventArgs = New UnboundValueEventArgs(selectedRow, selectedCol, Nothing)
            gridGens_GetUnboundValue(gridGens, d)
            cddcFragCurves.Value = d.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As System.EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim selectedRow As Integer = gridGens.Row
        Dim selectedCol As Integer = gridGens.Col
        ' Refreshes the failure mode summary only when the current cell is the failure mode
        ' column.
        If selectedCol = gridGens.Cols("FailModes").Index Then
            Dim d As UnboundValueEventArgs = New UnboundValueEventArgs(selectedRow, selectedCol, Nothing)
            gridGens_GetUnboundValue(gridGens, d)
            cddcFailModes.Value = d.Value
        End If
    End Sub

    Private Sub cddcSolarResources_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSolarResources.DropDownOpened
        Dim selectedRow As Integer = gridGens.Row
        ' No generator is bound on the new-row line, so the selector then opens with no resource
        ' preselected.
        Dim g As SolarGenerator = gridGens.GetBoundRowItem(Of SolarGenerator)(selectedRow)

        _solarResourceSelector.GrabFocus()
        ' Preselects the generator's current resource so that closing without a change keeps it.
        _solarResourceSelector.SelectedSolarResource = If(g IsNot Nothing, g.SolarResource, Nothing)
    End Sub

    Private Sub cddcSolarResources_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSolarResources.DropDownClosed
        With gridGens.Cols
            Dim res As Integer = .Item("SolarResource").Index
            Dim selectedCol As Integer = gridGens.Col
            If selectedCol = res Then
                Dim selectedLi As Integer = gridGens.Row
                Dim g As SolarGenerator = gridGens.GetBoundRowItem(Of SolarGenerator)(selectedLi)
                If g IsNot Nothing Then
                    Dim newSolar As SolarResource = _solarResourceSelector.SelectedSolarResource
                    ' The open cell edit is finished before the new resource is assigned, so the
                    ' finished edit does not follow the assignment.
                    gridGens.FinishEditing(True)
                    ' Assigned without an undo pack, unlike the delete and copy-down paths.
                    If selectedCol = res Then g.SolarResource = newSolar
                    ' Redraws the row so the resource column shows the new string ID.
                    gridGens.Rows(selectedLi).Invalidate()
                End If
            End If
        End With
    End Sub
#End Region

#Region "Copy Down"
    ''' <summary>
    ''' Copies one simple value from the current row's generator to the generators below it. It
    ''' passes the whole list and the grid selection so the shared helper can decide from forCol
    ''' whether the column is selected.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of SolarGenerator, ValT), specSet As Action(Of SolarGenerator, ValT))
        Dim sel As SolarGenerator = gridGens.GetBoundRowItem(Of SolarGenerator)(gridGens.Row)
        UtilFuncs.DoCopyDown(sel, myBus.SolarGenerators, gridGens.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim sptg = gridGens.GetBoundRowItem(Of SolarGenerator)(gridGens.Row)
        If sptg IsNot Nothing Then
            Dim selection As CellRange = gridGens.Selection
            With gridGens.Cols
                Dim specCol As Integer = .Item("SpecificationsCol").Index
                Dim baseCol As Integer = .Item("BaselineSpecCol").Index
                Dim failModesCol As Integer = .Item("FailModes").Index
                Dim fragCol As Integer = .Item("FragCurves").Index
                Dim networkedCol As Integer = .Item("Networked").Index
                Dim solResourceCol As Integer = .Item("SolarResource").Index
                Dim retrofitCol As Integer = .Item("RetrofitCost").Index
                Dim notesCol As Integer = .Item("Notes").Index
                ' The index is taken from the bus list, not the grid row, so copying uses list
                ' order.
                Dim li As Integer = myBus.SolarGenerators.IndexOf(sptg)
                ' All copies go into one sequential pack that is pushed once at the end, so a
                ' single undo reverts the whole copy-down.
                Dim pack As New UndoPack("Copy all selected items from " & sptg.GetTypeAndIDString & " down to all generators below.", ICompoundUndoable.BehaviorType.Sequential)

                ' Composite columns are copied only when the selected column range spans them; for
                ' example a selection from column 2 to 4 copies specifications when specCol is 3.
                If selection.c1 <= specCol AndAlso selection.c2 >= specCol Then CopySpecsDown(Of SolarGeneratorSpec, SolarGenerator)(myBus.SolarGenerators, li, True, pack)
                If selection.c1 <= baseCol AndAlso selection.c2 >= baseCol Then CopyBaselineSpecDown(Of SolarGeneratorSpec, SolarGenerator)(myBus.SolarGenerators, li, pack)
                If selection.c1 <= failModesCol AndAlso selection.c2 >= failModesCol Then CopyFailureModesDown(Of SolarGenerator)(myBus.SolarGenerators, li, True, pack)
                If selection.c1 <= fragCol AndAlso selection.c2 >= fragCol Then CopyFragilityCurvesDown(Of SolarGenerator)(myBus.SolarGenerators, li, True, pack)
                ' Simple columns are always passed to DoCopyDown, which receives the column index
                ' and the selection.
                DoCopyDown(retrofitCol, li, Function(s) s.RetrofitCost, Sub(s, val) s.RetrofitCost(pack) = val)
                DoCopyDown(networkedCol, li, Function(g) g.Networked, Sub(g, val) g.Networked(pack) = val)
                DoCopyDown(solResourceCol, li, Function(g) g.SolarResource, Sub(g, val) g.SolarResource(pack) = val)
                DoCopyDown(notesCol, li, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(pack) = val)
                UndoStack.Push(pack)
            End With
        End If
    End Sub

    Private Sub cmsGens_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsGens.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridGens)
        If Not e.Cancel Then 'If it is still accessible
            ' Blocks the menu when the selection ends at or before the StringID column.
            If gridGens.Selection.c2 <= gridGens.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub
#End Region
End Class
