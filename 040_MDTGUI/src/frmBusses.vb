' Shows a microgrid's busses in an editable grid and turns the user's grid actions into list
' changes that can be undone. The Microgrid setter, OnLoad and OnFormClosed all bind the grid to
' the microgrid's bus list through RebindBusGrid, or to a shared empty list. Microgrid add, remove
' and move events attach or detach per-bus value handlers and push the event's undo pack onto the
' form's stack. Bus editing opens a wizard with its own undo stack, which is merged back
' afterward. The nested tester checks every bus for the wizard tree, and row error indicators
' reuse its Test method.
Imports MDT.GUI.UtilFuncs
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Util
Imports Common.Undoing
Imports Common.Collections
Imports Common.Logging.GUI
Imports Common.Events
Imports Common.Util.UtilFuncs
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI.Util
Imports Common.Wizard.GUI

Partial Public Class frmBusses
    Inherits MDTMicrogridForm

    ''' <summary>
    ''' Shared message boxes for add, remove and dangling-asset reports; the dangling-asset box is
    ''' taller so it can list several assets.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                       GraphicalMessageManager.Style.OK,
                                                                       New Size(500, 125),
                                                                       Nothing, "", "", -1, True, False,
                                                                       "Deletion Failed")

    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                 GraphicalMessageManager.Style.OK,
                                                                 New Size(500, 125),
                                                                 Nothing, "", "", -1, True, False,
                                                                 "Addition Failed")

    Protected Shared ReadOnly MMDanglingAssets As New LogMessageManager(PROTO_PROVIDER,
                                                                            GraphicalMessageManager.Style.OK,
                                                                            New Size(500, 350),
                                                                            Nothing, "", "", -1, True, False,
                                                                            "Dangling Assets")

    ''' <summary>
    ''' Shared empty list bound to the grid whenever no real bus list should show, as during a
    ''' microgrid swap or after the form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_BUS_SRC As New UIDObservableKeyedBindingList(Of Bus)
    Private Shared ReadOnly BUS_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Builds the tooltip text table once, keyed by grid column name, and gridBusses_MouseMove
    ''' reads it; AvgFixedLoadCol is an unbound column, so its text is written here rather than
    ''' taken from Bus.
    ''' </summary>
    Shared Sub New()
        Dim props As New Dictionary(Of String, String)
        props.Add("Priority", Bus.PriorityDescription)
        props.Add("AvgFixedLoadCol", "The time weighted average of all fixed loads " &
                                      "on the bus (excluding any loads in complex design options).")

        props.Add("FixedDieselGeneration", Bus.FixedDieselGenerationDescription)
        props.Add("FixedNaturalGasGeneration", Bus.FixedNaturalGasGenerationDescription)
        props.Add("FixedSolarGeneration", Bus.FixedSolarGenerationDescription)
        props.Add("FixedWindGeneration", Bus.FixedWindGenerationDescription)
        props.Add("FixedHydroGeneration", Bus.FixedHydroGenerationDescription)
        props.Add("FixedVolume", Bus.FixedVolumeDescription)
        props.Add("FixedWeight", Bus.FixedWeightDescription)
        props.Add("FixedCost", Bus.FixedCostDescription)
        BUS_PROP_DESC = props

        ' Adds the shared entity and voltage column descriptions to the same dictionary, so keys
        ' added above must not repeat theirs.
        AddEntityColumnDescriptions(BUS_PROP_DESC, "bus")
        AddVoltageColumnDescriptions(BUS_PROP_DESC, "bus", Nothing)
    End Sub

    ''' <summary>
    ''' Holds the bus the wizard is showing, so that bus's handlers can be put back when the dialog
    ''' closes even if the user switched busses inside it.
    ''' </summary>
    Private _editBus As Bus

    ''' <summary>
    ''' Sort undo state shared by BeforeGridSort and AfterGridSort across one grid sort.
    ''' </summary>
    Private _busSortUndo As UndoableSort(Of Bus)
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal mg As Microgrid)
        MyBase.New(mg)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal parent As Form)
        MyBase.New(mg, parent)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(mg, parent, utils)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Overrides Property Microgrid As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(ByVal mg As Microgrid)
            ' Detaches the grid from the old bus list before the base setter swaps microgrids,
            ' then binds to the new list.
            RebindGrid(gridBusses, EMPTY_BUS_SRC, EMPTY_BUS_SRC, AddressOf list_SortApplied)
            MyBase.Microgrid = mg
            RebindBusGrid()
        End Set
    End Property

    Public Shared Function CreateDataTester(ByVal mg As Microgrid) As IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

    ''' <summary>
    ''' Wizard tester with two checks: the overload that takes a manager reports usability errors,
    ''' and the other reports to-do notes. Each finding is tagged with a navigation target into
    ''' gridBusses.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _mg As Microgrid

		Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Common.Logging.Log
			Return ErrorTest(entry, _mg)
		End Function

		Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal mg As Microgrid) As Common.Logging.Log
			Dim result As New Common.Logging.Log
			' Each path cache reset returns a pair, and only the caches whose First is True are
			' cleared in the Finally block, so they are released even if a bus test throws.
			Dim clearPathCache As Boolean = mg.ResetPathCacheWithOptions(True).First
			Dim clearDefaultCache As Boolean = mg.ResetDefaultPathCache(True).First
			Dim clearAssetCache As Boolean = mg.ResetDefaultAssetPathCache(True).First
			Try
				For idx As Integer = 0 To mg.Busses.Count - 1
					Dim log As Common.Logging.Log = Test(mg.Busses(idx))
					' The navigation target uses the list index as the row and column 0, and
					' UpdateUserData attaches it to that bus's log before the logs are merged.
					Dim target As New GUI.UtilFuncs.C1FlexGridRowColNavigation(idx, Nothing, 0)
					UpdateUserData(log, entry, New Pair(Of String, BasicNavigation)("gridBusses", target))
					result.Merge(log)
				Next
			Finally
				If (clearDefaultCache) Then mg.ClearDefaultPathCache()
				If (clearPathCache) Then mg.ClearPathCacheWithOptions()
				If (clearAssetCache) Then mg.ClearDefaultAssetPathCache()
			End Try

			Return result
		End Function

		Public Shared Function Test(ByVal b As Bus) As Common.Logging.Log
			Return b.VerifyUsability(Nothing)
		End Function

		Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Common.Logging.Log
			Return TaskTest(entry, _mg)
		End Function

		''' <summary>
		''' Same walk as ErrorTest but with no cache setup: it checks each bus's notes for to-dos
		''' instead of usability.
		''' </summary>
		Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal mg As Microgrid) As Common.Logging.Log
			Dim result As New Common.Logging.Log
			For idx As Integer = 0 To mg.Busses.Count - 1
				Dim log As Common.Logging.Log = TaskTest(mg.Busses(idx))
				Dim target As New GUI.UtilFuncs.C1FlexGridRowColNavigation(idx, Nothing, 0)
				UpdateUserData(log, entry, New Pair(Of String, BasicNavigation)("gridBusses", target))
				result.Merge(log)
			Next

			Return result
		End Function

		Public Shared Function TaskTest(ByVal b As Bus) As Common.Logging.Log
			Return b.CheckNotesForToDos(Nothing, True)
		End Function

		Public Sub New(ByVal mg As Microgrid)
			_mg = mg
		End Sub
	End Class

    ''' <summary>
    ''' Runs the base checks first, then merges per-row bus errors into the same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridBusses, True, False)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' Grid setup must come before binding, and the notes tie and voltage merging rely on the
        ' bound columns existing.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridBusses, True, True)
        RebindBusGrid()
        _notesBinder = New FlexGridNoteEditorTie(gridBusses, "Notes")
        ' The two voltage columns share header cells and display formatting.
        MergeDownAllHeaderCells(gridBusses, New String() {"RealVoltage", "ReactiveVoltage"})
        MergeAndFormatVoltageCells(gridBusses, "RealVoltage", "ReactiveVoltage")
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Rebinds to the empty list and closes the notes tie so the closed form stops tracking the
        ' microgrid's bus list.
        RebindGrid(gridBusses, EMPTY_BUS_SRC, EMPTY_BUS_SRC, AddressOf list_SortApplied)
        _notesBinder.Close()
    End Sub

    '*************************************************************
    'Business logic to handle additions, miscellaneous events
    '************************************************************

    Protected Overrides Sub AddMicrogridHandlers()
        MyBase.AddMicrogridHandlers()
        If (myMicrogrid IsNot Nothing) Then
            ' Attaches value-event handlers to every existing bus, passing 500 to the helper as
            ' shown; RemoveMicrogridHandlers mirrors this.
            Common.Threading.UtilFuncs.ExecuteForEach(Of Bus)(myMicrogrid.Busses,
                                                              Sub(b) AddBusHandlers(b),
                                                              500)
        End If
    End Sub

    'Removes all the handlers
    Protected Overrides Sub RemoveMicrogridHandlers()
        MyBase.RemoveMicrogridHandlers()
        If (myMicrogrid IsNot Nothing) Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of Bus)(myMicrogrid.Busses,
                                                              Sub(b) RemoveBusHandlers(b),
                                                              500)
        End If
    End Sub

    Protected Overridable Overloads Sub AddBusHandlers(ByVal b As Bus)
        MDT.GUI.UtilFuncs.AddAllAffiliatedValueEvents(b, Me)
    End Sub

    Protected Overridable Overloads Sub RemoveBusHandlers(ByVal b As Bus)
        MDT.GUI.UtilFuncs.RemoveAllAffiliatedValueEvents(b, Me)
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Ends any open cell edit after a redo or undo changes the data underneath it.
        gridBusses.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridBusses.FinishEditing()
    End Sub

    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Fills the unbound average-fixed-load column from the second value of the bus's
    ''' FixedLoadValues; other columns come from binding.
    ''' </summary>
    Private Sub gridBusses_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridBusses.GetUnboundValue
        Dim b As Bus = gridBusses.GetBoundRowItem(Of Bus)(e.Row)
        If (b Is Nothing) Then Return
        Dim avgFixedLoadCol As Integer = gridBusses.Cols("AvgFixedLoadCol").Index
        If (e.Col = avgFixedLoadCol) Then
            e.Value = b.FixedLoadValues.Second
        End If
    End Sub

    '****************************************
    'Microgrid events that are handled locally
    '****************************************

    Private Sub myMicrogrid_MovedBus(ByVal sender As Microgrid, ByVal args As MovedListItemWithUndoEventArgs(Of Bus)) _
            Handles myMicrogrid.MovedBus
        ' A bus move is handled like any property change on the microgrid.
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub
    
    Private Sub myMicrogrid_MoveBusCanceled(ByVal sender As Microgrid, ByVal args As MoveListItemCanceledEventArgs(Of Bus)) _
        Handles myMicrogrid.MoveBusCanceled
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

    Private Sub RebindBusGrid()
        RebindGrid(gridBusses, myMicrogrid.Busses, EMPTY_BUS_SRC, AddressOf list_SortApplied)
    End Sub

    ''' <summary>
    ''' Cancels the grid's own row drag and moves the bus in the microgrid's list instead, which
    ''' sets bus priority order. Grid rows become list indices by subtracting the fixed rows: with
    ''' one fixed row, dragging row 3 to position 1 moves list item 2 to index 0.
    ''' </summary>
    Private Sub gridBusses_BeforeDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) Handles gridBusses.BeforeDragRow
        e.Cancel = True
        'change the bus priority order here
        Dim topRow As Integer = gridBusses.Rows.Fixed
        myMicrogrid.Busses.Move(e.Row - topRow, e.Position - topRow)
    End Sub

    Private Sub gridBusses_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) _
            Handles gridBusses.BeforeSort
        BeforeGridSort(gridBusses, _busSortUndo, "bus", gridBusses.Cols(e.Col).Caption)
    End Sub

    Private Sub gridBusses_AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs) _
            Handles gridBusses.AfterSort
        Me.AfterGridSort(gridBusses, _busSortUndo)
    End Sub

    ''' <summary>
    ''' Marks error rows using MyDataTester.Test, with the asset and path caches held only for this
    ''' pass.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim mg As Microgrid = Me.Microgrid
        ' The asset and path caches are cleared in Finally only when their reset reported True in
        ' First.
        Dim clearAssetCache As Boolean = mg.ResetDefaultAssetPathCache(True).First
        Dim clearPathCache As Boolean = mg.ResetPathCacheWithOptions(True).First
        Try
            Return errLog.Merge(UpdateRowErrors(Of Bus)(gridBusses,
				                                AddressOf MyDataTester.Test,
				                                True,
				                                False))
        Finally
            If (clearAssetCache) Then mg.ClearDefaultAssetPathCache()
            If (clearPathCache) Then mg.ClearPathCacheWithOptions()
        End Try
    End Function

    '*********************************
    'Bus add, remove methods
    '*********************************

    Private Sub myMicrogrid_AddedBus(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Bus)) _
            Handles myMicrogrid.AddedBus
        ' Hooks the new bus's value events, sets the form's four-flag indexer, and records the
        ' addition for undo.
        AddBusHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMicrogrid_AddBusCanceled(ByVal sender As Microgrid, ByVal args As ModifyListCanceledEventArgs(Of Bus)) _
            Handles myMicrogrid.AddBusCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
        ' Uses the same indexer as a successful add, but with False in the third flag.
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Assets found only on the bus being removed, collected before removal and consumed once in
    ''' myMicrogrid_RemovedBus.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)

    Private Sub myMicrogrid_RemovingBus(sender As Microgrid, args As ModifyingListEventArgs(Of Bus)) Handles myMicrogrid.RemovingBus
        ' Paths are built before the bus leaves the list; during an undo transaction this is
        ' skipped, so the later prompt receives whatever _dangleList holds, which is Nothing after
        ' a completed removal.
        If (Not myUndoStack.InTransaction) Then
            Dim paths As IList(Of Path) = myMicrogrid.BuildAllPaths(False)
            _dangleList = MDT.UtilFuncs.GetUniqueAssets(paths, args.Item)
        End If
    End Sub

    Private Sub myMicrogrid_RemovedBus(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Bus)) _
            Handles myMicrogrid.RemovedBus
        RemoveBusHandlers(args.Item)
        Me(False, True, True, True) = True

        ' Offers to remove the dangling assets before the removal's undo pack is pushed.
        PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        ' If the undo pack is not pushed, the form is flagged for an error check instead.
        If (Not UndoStack.Push(args.UndoPack)) Then
            NeedsErrorCheck(True) = True
        End If
        ' Reset so a later removal cannot reuse this bus's asset list.
        _dangleList = Nothing
    End Sub

    Private Sub myMicrogrid_RemoveBusCanceled(ByVal sender As Microgrid, ByVal args As ModifyListCanceledEventArgs(Of Bus)) _
            Handles myMicrogrid.RemoveBusCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    '*********************************
    'event handlers
    '*********************************

    Private Sub gridBusses_CellButtonClick(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridBusses.CellButtonClick
        ' Only the button in the StringID column opens the bus editor.
        If (e.Col = gridBusses.Cols.Item("StringID").Index) Then
            EditBus(gridBusses.GetBoundRowItem(Of Bus)(e.Row))
        End If
    End Sub

    Private Sub EditBus(ByVal b As Bus)
        If (b Is Nothing) Then Return

        ' The bus's handlers stay off while the wizard edits it, so its changes go to the wizard's
        ' own undo stack and not this form.
        RemoveBusHandlers(b)

        _editBus = b

        Dim composite As New UndoStack
        Dim res As DialogResult = DialogResult.None

        ' The wizard records edits on the separate composite stack; the form's stack is disabled
        ' during the modal dialog and restored in Finally even if ShowDialog throws.
        Using busWizFrm As New frmBusWizardMain(b, New SubformUtilities(composite, Utilities.ChangeSaver, Utilities.ChangeDetector, Nothing, Utilities.UIConfiguration))
            busWizFrm.BottomDockVisible = Me.ParentAppForm.BottomDockVisible
            AddHandler busWizFrm.SelectedBusChanged, AddressOf busWizFrm_SelectedBusChanged
            Dim temp As Boolean = myUndoStack.Enabled
            myUndoStack.Enabled = False
            Try
                res = busWizFrm.ShowDialog()
            Finally
                myUndoStack.Enabled = temp
            End Try
        End Using

        ' Re-hooks _editBus rather than b, because SelectedBusChanged may have moved the wizard to
        ' another bus.
        AddBusHandlers(_editBus)

        _editBus = Nothing

        ' Unless the dialog returns Ignore, redos are dropped and the wizard's undo history is
        ' merged into the form's stack.
        If (res <> DialogResult.Ignore) Then
            composite.ClearRedos()
            UndoStack.Merge(composite)
        End If

        Me(False, True, True, True) = True

        gridBusses.Invalidate()
    End Sub

    ''' <summary>
    ''' Keeps the handler rule when the wizard switches busses: the old bus is re-hooked and the new
    ''' one unhooked, and the grid cursor follows the new bus.
    ''' </summary>
    Private Sub busWizFrm_SelectedBusChanged(ByVal sender As Object, ByVal args As ModifiedValueEventArgs(Of Bus))
        AddBusHandlers(args.OldValue)
        RemoveBusHandlers(args.NewValue)

        _editBus = args.NewValue

        ' Finds the bus by reference, not by equality. Index 4 with one fixed row selects grid row
        ' 5; -1 is passed on unchanged.
        Dim idx As Integer = myMicrogrid.Busses.IndexOf(_editBus, ReferenceEqualityComparer(Of Bus).INSTANCE)
        gridBusses.Row = If(idx = -1, idx, idx + gridBusses.Rows.Fixed)
    End Sub

    ''' <summary>
    ''' Routes Ctrl+C, Ctrl+V and Delete to the copy, paste and delete helpers; any other key is
    ''' left alone.
    ''' </summary>
    Private Sub gridBusses_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridBusses.KeyDown
        Dim control As Boolean = e.Control
        If (control AndAlso e.KeyCode = Keys.C) Then
            CopySelectedItemsToClipboard(e)
        ElseIf (control AndAlso e.KeyCode = Keys.V) Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf (e.KeyCode = Keys.Delete) Then
            DeleteSelectedItems(e)
        End If
    End Sub

    Private Sub DeleteSelectedItems(ByVal e As KeyEventArgs)
        ' The key is marked handled only when at least one bus was actually deleted.
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, Bus)(gridBusses, myMicrogrid.Busses, EachWordUpper(GetTypeName(Of Bus)("Name")), myMicrogrid.GetTypeAndIDString(), Nothing, False) > 0
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(ByVal e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, Bus)(myMicrogrid.Busses,
                                                   gridBusses,
                                                   True,
                                                   EachWordUpper(GetTypeName(Of Bus)("Name")),
                                                   myMicrogrid.GetTypeAndIDString(),
                                                   MMPasteErrors,
                                                   myMicrogrid)
        ' Paste always marks the key handled, whatever the paste result.
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)
        Dim buss As IReadOnlyCollection(Of Bus) = gridBusses.GetSelectedBoundRowItems(Of Bus)(True)
        ' With no bound rows selected, the key is not marked handled and passes through.
        If (buss.Count > 0) Then
            UtilFuncs.CopyItemsToClipboard(buss, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridBusses_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridBusses.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridBusses, BUS_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer,
                                    ByVal li As Integer,
                                    ByVal valGet As Func(Of Bus, ValT),
                                    ByVal specSet As Action(Of Bus, ValT))
        ' The source is the bus on the current grid row, and the helper applies it over the
        ' selected cells of the given column starting below list index li.
        UtilFuncs.DoCopyDown(gridBusses.GetBoundRowItem(Of Bus)(gridBusses.Row), myMicrogrid.Busses, gridBusses.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemCopyDown.Click
        Dim b As Bus = gridBusses.GetBoundRowItem(Of Bus)(gridBusses.Row)
        If (b Is Nothing) Then Return
        Dim cr As CellRange = gridBusses.Selection
        Dim priorityCol As Integer = gridBusses.Cols("Priority").Index
        Dim notesCol As Integer = gridBusses.Cols("Notes").Index
        Dim realVoltCol As Integer = gridBusses.Cols("RealVoltage").Index
        Dim reactVoltCol As Integer = gridBusses.Cols("ReactiveVoltage").Index

        ' List index of the source bus, used by each copy-down as the starting point.
        Dim busIyx As Integer = myMicrogrid.Busses.IndexOf(b)

        ' One sequential undo pack collects all four column copies, so a single undo reverts the
        ' whole copy-down.
        Dim up As New UndoPack("Copy all selected items from " & b.GetTypeAndIDString() &
                               " down to all busses below.",
                               ICompoundUndoable.BehaviorType.Sequential)

        ' Each call is given its column, a getter and an undoable setter that records into the
        ' shared pack; columns outside the selection are expected to be left unchanged by the
        ' helper.
        DoCopyDown(priorityCol, busIyx, Function(bus) bus.Priority, Sub(bus, val) bus.Priority(up) = val)
		DoCopyDown(notesCol, busIyx, Function(bus) bus.Notes, Sub(bus, val) bus.Notes(up) = val)
		DoCopyDown(realVoltCol, busIyx, Function(bus) bus.RealVoltage, Sub(bus, val) bus.RealVoltage(up) = val)
		DoCopyDown(reactVoltCol, busIyx, Function(bus) bus.ReactiveVoltage, Sub(bus, val) bus.ReactiveVoltage(up) = val)
        UndoStack.Push(up)
    End Sub

    Private Sub cmsBusses_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsBusses.Opening
        ' The menu opens only if CheckShouldCopyDown allows it and the selection touches at least
        ' one of the four copyable columns.
        e.Cancel = Not CheckShouldCopyDown(Me, gridBusses)
        If (e.Cancel) Then Return

        Dim busses As CellRange = gridBusses.Selection

        Dim priorityCol As Integer = gridBusses.Cols("Priority").Index
        Dim notesCol As Integer = gridBusses.Cols("Notes").Index
        Dim realVolCol As Integer = gridBusses.Cols("RealVoltage").Index
        Dim reactVolCol As Integer = gridBusses.Cols("ReactiveVoltage").Index
        e.Cancel = Not busses.ContainsCol(priorityCol) AndAlso Not busses.ContainsCol(notesCol) AndAlso
                       Not busses.ContainsCol(realVolCol) AndAlso Not busses.ContainsCol(reactVolCol)
    End Sub
End Class
