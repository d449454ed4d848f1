' Edits the storage tanks of one water network in a grid bound to the network's live Tanks list.
' Network events for tank adds, removes, moves and unit changes keep per-tank handlers attached,
' push each change's undo pack and reformat unit tooltips. The specification, baseline,
' failure-mode and fragility columns are edited through drop-down editors; BeforeEdit points an
' editor at the row's tank, and DropDownClosed refreshes the cell text through GetUnboundValue.
' The nested tester walks every tank to build to-do and error logs, each tagged with a navigation
' target in gridTanks. On close the grid is rebound to a shared empty list before the editors are
' closed.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports DRANONO
Imports DRANONO.GUI.Controls

Public Class frmWaterTanks
    Inherits MDTWaterNetForm

    ''' <summary>
    ''' Factory that hands out the protected nested tester through the wizard grid-entry interface,
    ''' already bound to the given network.
    ''' </summary>
    Public Shared Function CreateDataTester(wn As WaterNetwork) As IWizardGridEntryTester
        Return New MyDataTester(wn)
    End Function

    ''' <summary>
    ''' Builds per-tank logs for the wizard tree: a to-do pass over notes and an error pass over
    ''' usability, each tank's log tagged so it can navigate to that tank in "gridTanks".
    ''' </summary>
    Protected Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' Walks tanks by list index, and each index becomes the row of a navigation with column 0,
        ''' so a log for the third tank (index 2) carries navigation index 2. Per-tank logs are
        ''' merged into one; an empty Tanks list gives an empty log.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            Dim errLog As New Log
            For index = 0 To wn.Tanks.Count - 1
                Dim itemLog = TaskTest(wn.Tanks(index))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(index, Nothing, 0)
                UpdateUserData(itemLog, entry,
                               New Pair(Of String, UtilFuncs.BasicNavigation)("gridTanks", nav))
                errLog.Merge(itemLog)
            Next
            Return errLog
        End Function

        ''' <summary>
        ''' The to-do pass looks only at the tank's notes, through CheckNotesForToDos.
        ''' </summary>
        Public Shared Function TaskTest(ls As WaterStorageTank) As Log
            Return ls.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' This single-argument TestEntry runs the to-do pass; the overload that also takes a tree
        ''' manager runs the error pass. Both use the network given at construction.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, WaterNetwork)
        End Function

        ''' <summary>
        ''' Same walk as TaskTest, but each tank's log comes from Test, so usability errors rather
        ''' than note to-dos become navigable.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            Dim errLog As New Log
            For index = 0 To wn.Tanks.Count - 1
                Dim itemLog = Test(wn.Tanks(index))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(index, Nothing, 0)
                UpdateUserData(itemLog, entry,
                               New Pair(Of String, UtilFuncs.BasicNavigation)("gridTanks", nav))
                errLog.Merge(itemLog)
            Next
            Return errLog
        End Function

        ''' <summary>
        ''' Shared so UpdateRowErrorIndicators can pass it as the per-row test; the grid's row error
        ''' marks and the wizard error pass therefore apply the same check.
        ''' </summary>
        Public Shared Function Test(ls As WaterStorageTank) As Log
            Return ls.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, WaterNetwork)
        End Function

        Public Sub New(wn As WaterNetwork)
            WaterNetwork = wn
        End Sub

        Public Property WaterNetwork As WaterNetwork
    End Class

    ''' <summary>
    ''' Message managers for the user-facing dialogs: failed removal, failed addition and, below,
    ''' dangling assets after a removal, which is taller (350 against 125) to fit a longer list.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                      Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                      New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False,
                                                                      "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER,
                                                                   Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                   New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False,
                                                                   "Addition Failed")

    Protected Shared ReadOnly MMDanglingAssets As New LogMessageManager(PROTO_PROVIDER,
                                                                        Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                        New System.Drawing.Size(500, 350), Nothing, "", "", -1, True, False,
                                                                        "Dangling Assets")

    ''' <summary>
    ''' Shared empty list used as the second list in every RebindGrid call and as the bound source
    ''' when the form closes, so a closed form no longer binds the network's tanks.
    ''' </summary>
    Private Shared ReadOnly EMPTY_WP_SRC As New UIDObservableKeyedBindingList(Of WaterStorageTank)
    ''' <summary>
    ''' Column-name to tooltip-text map read by the MouseMove tooltip handler. It is shared by all
    ''' instances, so ResetColumnDesriptions on one form changes the text every tank form shows.
    ''' </summary>
    Private Shared ReadOnly WP_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Seeds Elevation with the unformatted description, then adds the reliability column
    ''' descriptions worded for "tank".
    ''' </summary>
    Shared Sub New()
        WP_PROP_DESC = New Dictionary(Of String, String) From {
            {"Elevation", WaterStorageTank.ElevationDescription}
        }
        AddSpecifiedUnreliableColumnDescriptions(WP_PROP_DESC, "tank")
    End Sub

    ''' <summary>
    ''' Sort undo record shared between BeforeGridSort and AfterGridSort, which bracket each column
    ''' sort.
    ''' </summary>
    Private _wpSortUndo As UndoableSort(Of WaterStorageTank)

    ''' <summary>
    ''' Drop-down editors created once per form and reused for every row; BeforeEdit points them at
    ''' the row's tank and OnFormClosed closes them. The spec selector serves both the
    ''' specifications and baseline columns.
    ''' </summary>
    Private ReadOnly _specEditor As New ucTankSpecSelector(False)
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _fcEditor As New ucEditFragilityCurves
    ''' <summary>
    ''' Tank to select and scroll to on load; only read in OnLoad, so it must be set through
    ''' InitialSelection before the form loads.
    ''' </summary>
    Private _initSel As WaterStorageTank = Nothing
    Private _notesBinder As FlexGridNoteEditorTie

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub


    Public Sub New(wn As WaterNetwork)
        MyBase.New(wn)
        Me.InitializeComponent()
    End Sub


    Public Sub New(parent As Form)
        MyBase.New(parent)
        Me.InitializeComponent()
    End Sub


    Public Sub New(wn As WaterNetwork, parent As Form)
        MyBase.New(wn, parent)
        Me.InitializeComponent()
    End Sub


    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        Me.InitializeComponent()
    End Sub


    Public Sub New(wn As WaterNetwork, parent As Form, utils As SubformUtilities)
        MyBase.New(wn, parent, utils)
        Me.InitializeComponent()
    End Sub


    ''' <summary>
    ''' Base indicators first, then the per-row marks in gridTanks, all merged into the same log.
    ''' </summary>
    Public Overloads Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return Me.UpdateRowErrorIndicators(errLog)
    End Function


    ''' <summary>
    ''' Row error marks in gridTanks are cleared along with the base indicators, mirroring
    ''' UpdateAllErrorIndicators.
    ''' </summary>
    Protected Overloads Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(Me.gridTanks, True, False)
    End Sub


    Public WriteOnly Property InitialSelection As WaterStorageTank
        Set(value As WaterStorageTank)
            Me._initSel = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the grid is initialized and bound before the initial tank is selected, and
    ''' each drop-down form is attached to its host control before that control becomes a column
    ''' editor. Nothing beyond the base load runs in the designer.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If DesignMode Then Return
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridTanks, True, True)

        RebindWaterStorageTankGrid()

        If Me._initSel IsNot Nothing Then UtilFuncs.SelectAndScrollToRow(Me.gridTanks, Me._initSel)

        Me.cddcSpecs.DropDownForm = Me._specEditor
        Me.cddcFailModes.DropDownForm = Me._fmEditor
        Me.cddcFragCurves.DropDownForm = Me._fcEditor

        ' Both specification columns share cddcSpecs; BeforeEdit sets SelectBaselineSpec so the
        ' shared editor knows which of the two is being edited.
        Me.gridTanks.Cols("FragCurves").Editor = Me.cddcFragCurves
        Me.gridTanks.Cols("FailModes").Editor = Me.cddcFailModes
        Me.gridTanks.Cols("SpecificationsCol").Editor = Me.cddcSpecs
        Me.gridTanks.Cols("BaselineSpecCol").Editor = Me.cddcSpecs

        ' Ties the Notes column to a note editor; the tie is closed in OnFormClosed.
        Me._notesBinder = New FlexGridNoteEditorTie(Me.gridTanks, "Notes")

        ' Formats the unit-specific tooltips for the network's current unit system.
        Me.ResetColumnDesriptions()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)


        ' The grid is detached from the network's Tanks by rebinding to the empty list before the
        ' editors and the note tie are closed.
        RebindGrid(Of WaterStorageTank)(Me.gridTanks, EMPTY_WP_SRC, EMPTY_WP_SRC,
                                        Sub(s, evt) Me.list_SortApplied(s, evt))

        Me._specEditor.Close()
        Me._fmEditor.Close()
        Me._fcEditor.Close()
        Me._notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Attaches per-tank handlers to every tank already in the network, after the base handlers;
    ''' tanks added later get theirs in myWaterNet_AddedWaterStorageTank.
    ''' </summary>
    Protected Overrides Sub AddWaterNetHandlers()
        MyBase.AddWaterNetHandlers()
        If myWaterNet IsNot Nothing Then
            For Each tank As WaterStorageTank In myWaterNet.Tanks
                AddWaterStorageTankHandlers(tank)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddWaterNetHandlers, detaching per-tank handlers from the current tanks.
    ''' </summary>
    Protected Overrides Sub RemoveWaterNetHandlers()
        MyBase.RemoveWaterNetHandlers()
        If myWaterNet IsNot Nothing Then
            For Each tank As WaterStorageTank In myWaterNet.Tanks
                RemoveWaterStorageTankHandlers(tank)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Subscribes the form to one tank's reliability, fragility, list-change and affiliated-value
    ''' events, with "Specification" passed to the list helper. Must stay in step with
    ''' RemoveWaterStorageTankHandlers so detaching removes exactly what was attached. A Nothing
    ''' tank is ignored.
    ''' </summary>
    Protected Overridable Sub AddWaterStorageTankHandlers(wt As WaterStorageTank)
        If wt Is Nothing Then Exit Sub

        Me.AddUnreliableHandlers(wt)
        Me.AddFragileHandlers(wt)

        AddAllListChangeEvents(wt, Me, {"Specification"})
        AddAllAffiliatedValueEvents(wt, Me)
    End Sub

    Protected Overridable Sub RemoveWaterStorageTankHandlers(wt As WaterStorageTank)
        If wt Is Nothing Then Exit Sub

        Me.RemoveUnreliableHandlers(wt)
        Me.RemoveFragileHandlers(wt)

        RemoveAllListChangeEvents(wt, Me, {"Specification"})
        RemoveAllAffiliatedValueEvents(wt, Me)
    End Sub


    ''' <summary>
    ''' Ends any cell edit still open once a redo has been applied.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        Me.gridTanks.FinishEditing()
    End Sub


    ''' <summary>
    ''' Same as after a redo: any open cell edit is ended once the undo has been applied.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        Me.gridTanks.FinishEditing()
    End Sub

#Region " Grid Event Handlers "

    '# ResetColumnDesriptions - updates the grid column descriptions to show the current units
    Private Sub ResetColumnDesriptions()
        ' The elevation unit is the one the unit system gives for Driver.Units.TankDiameter, the
        ' initial-level unit is the system length unit; each is inserted as {0} into its
        ' description template, so a template "Level ({0})" with unit "ft" gives "Level (ft)".
        Dim elevU = Me.myWaterNet.UnitSystem.UnitOf(Driver.Units.TankDiameter).ToUnitString(True)
        Dim lenU = Me.myWaterNet.UnitSystem.Length.ToUnitString(True)

        ' Overwrites the shared entries; InitialLevel is first added to the map here rather than
        ' in the shared constructor.
        WP_PROP_DESC("Elevation") = String.Format(WaterStorageTank.ElevationDescription, elevU)
        WP_PROP_DESC("InitialLevel") = String.Format(WaterStorageTank.InitialLevelDescription, lenU)

    End Sub

    ''' <summary>
    ''' Reformats the tooltips whenever the network changes unit system, so shown units track the
    ''' network.
    ''' </summary>
    Private Sub myWaterNet_ChangedUnitSystem(sender As WaterNetwork, args As ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System)) Handles myWaterNet.ChangedUnitSystem
        ResetColumnDesriptions()
    End Sub

    '# Start grid relevant code

    Private Sub myWaterNet_MovedWaterStorageTank(sender As WaterNetwork, args As MovedListItemWithUndoEventArgs(Of WaterStorageTank)) Handles myWaterNet.MovedWaterStorageTank
        ' Moves are routed through the same handler used for property changes on all entities.
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myWaterNet_MoveWaterStorageTankCanceled(sender As WaterNetwork, args As MoveListItemCanceledEventArgs(Of WaterStorageTank)) Handles myWaterNet.MoveWaterStorageTankCanceled
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

    '# RebindWaterStorageTankGrid - rebinds the water tanks grid
    Private Sub RebindWaterStorageTankGrid()
        ' Binds gridTanks to the network's live Tanks list, with list_SortApplied receiving sort
        ' notifications.
        RebindGrid(Of WaterStorageTank)(Me.gridTanks, Me.myWaterNet.Tanks, EMPTY_WP_SRC,
                                        Sub(s, evt) Me.list_SortApplied(s, evt))
    End Sub


    ''' <summary>
    ''' The grid's own row move is cancelled and the move is applied to the Tanks list instead,
    ''' which the bound grid then shows. Grid rows include fixed header rows, so both ends are
    ''' offset: with one fixed row, dragging grid row 3 to position 1 moves list item 2 to index 0.
    ''' </summary>
    Private Sub gridTanks_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridTanks.BeforeDragRow
        e.Cancel = True
        Dim fr = Me.gridTanks.Rows.Fixed
        Me.myWaterNet.Tanks.Move(e.Row - fr, e.Position - fr)
    End Sub

    Private Sub gridTanks_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridTanks.BeforeSort
        ' The column caption is passed along to name the sort in its undo record.
        UtilFuncs.BeforeGridSort(Me.gridTanks, _wpSortUndo, "water tank", Me.gridTanks.Cols(e.Col).Caption)
    End Sub


    Private Sub gridTanks_AfterSort(sender As Object, e As SortColEventArgs) Handles gridTanks.AfterSort
        Me.AfterGridSort(Me.gridTanks, _wpSortUndo)
    End Sub


    ''' <summary>
    ''' ValidateLog runs first because errLog is optional and Merge is called on it. Each bound tank
    ''' row is checked with MyDataTester.Test and marked.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog.Merge(New Log() {
                                UpdateRowErrors(Of WaterStorageTank)(Me.gridTanks, AddressOf MyDataTester.Test, True, False)
                            })
    End Function


    ''' <summary>
    ''' A newly added tank gets the per-tank handlers, and the addition's undo pack goes on the
    ''' stack so it can be undone.
    ''' </summary>
    Private Sub myWaterNet_AddedWaterStorageTank(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles myWaterNet.AddedWaterStorageTank
        Me.AddWaterStorageTankHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub


    Private Sub myWaterNet_AddWaterStorageTankCanceled(sender As WaterNetwork, args As ModifyListCanceledEventArgs(Of WaterStorageTank)) Handles myWaterNet.AddWaterStorageTankCanceled
        ' Shows why the addition was cancelled, using the addition-failed dialog.
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub


    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) Handles myUndoStack.Changed
        ' Repaints the grid on any undo stack change.
        Me.gridTanks.Invalidate()
    End Sub


    Private Sub myWaterNet_RemovingWaterStorageTank(sender As WaterNetwork, args As ModifyingListEventArgs(Of WaterStorageTank)) Handles myWaterNet.RemovingWaterStorageTank

    End Sub

    ''' <summary>
    ''' Passed to PromptForAssetRemoval for each removal and cleared right after, so no set carries
    ''' into the next removal.
    ''' </summary>
    Private _dangleList As HashSet(Of IEntity)

    ''' <summary>
    ''' Handlers are detached from the removed tank, the user is prompted about dangling assets with
    ''' the removal's undo pack, and only then is the pack pushed. If Push returns False,
    ''' NeedsErrorCheck is set.
    ''' </summary>
    Private Sub myWaterNet_RemovedWaterStorageTank(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterStorageTank)) Handles myWaterNet.RemovedWaterStorageTank
        Me.RemoveWaterStorageTankHandlers(args.Item)
        Me(False, True, True, True) = True

        PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)

        If Not UndoStack.Push(args.UndoPack) Then Me.NeedsErrorCheck = True
        _dangleList = Nothing
    End Sub


    Private Sub myWaterNet_RemoveWaterStorageTankCanceled(sender As WaterNetwork, args As ModifyListCanceledEventArgs(Of WaterStorageTank)) Handles myWaterNet.RemoveWaterStorageTankCanceled
        ' Shows why the removal was cancelled, using the removal-failed dialog.
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub


    ''' <summary>
    ''' Ctrl+C copies and Ctrl+V pastes selected tanks; Delete removes them and needs no modifier.
    ''' </summary>
    Private Sub gridTanks_KeyDown(sender As Object, e As KeyEventArgs) Handles gridTanks.KeyDown
        Dim c = e.Control
        If c AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf c AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    ''' <summary>
    ''' The key is marked handled only when the helper reports more than zero deletions; otherwise
    ''' Delete is left to the grid.
    ''' </summary>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        e.Handled = 0 < UtilFuncs.DeleteSelectedItems(Of Guid, WaterStorageTank)(Me.gridTanks, Me.myWaterNet.Tanks,
                                                                                  EachWordUpper(GetTypeName(Of WaterStorageTank)("Name")),
                                                                                  Me.myWaterNet.GetTypeAndIDString, Nothing, False)
    End Sub

    ''' <summary>
    ''' The key is marked handled whatever the paste outcome; paste errors go through MMPasteErrors.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(Of Guid, WaterStorageTank)(Me.myWaterNet.Tanks, Me.gridTanks, True,
                                                           EachWordUpper(GetTypeName(Of WaterStorageTank)("Name")),
                                                           Me.myWaterNet.GetTypeAndIDString, MMPasteErrors, Me.myWaterNet)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Copies only when bound tank rows are selected; otherwise Ctrl+C is left unhandled for the
    ''' grid.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim wts = GetSelectedBoundRowItems(Of WaterStorageTank)(Me.gridTanks, True)
        If wts.Count > 0 Then
            CopyItemsToClipboard(wts, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridTanks_MouseMove(sender As Object, e As MouseEventArgs) Handles gridTanks.MouseMove
        ' Tooltip text comes from WP_PROP_DESC, so it follows the unit system after
        ' ResetColumnDesriptions.
        C1Common.UtilFuncs.HandleAllToolTip(Me.gridTanks, WP_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

#Region " CopyDown Functionality "

    ''' <summary>
    ''' Wraps the shared copy-down helper with the current row's tank, the tank list and the grid
    ''' selection; li is that tank's list index and forCol the column to test against the selection.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of WaterStorageTank, ValT),
                                    specSet As Action(Of WaterStorageTank, ValT))

        UtilFuncs.DoCopyDown(Of WaterStorageTank, ValT)(GetBoundRowItem(Of WaterStorageTank)(Me.gridTanks, Me.gridTanks.Row),
                                                       Me.myWaterNet.Tanks,
                                                       Me.gridTanks.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies values from the current row's tank down to the tanks below it, for each copyable
    ''' column the selection spans. Every change goes into one sequential undo pack pushed at the
    ''' end, so a single undo reverts the whole copy-down. Does nothing when the current row has no
    ''' tank.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click

        Dim pack As UndoPack
        Dim selWT = GetBoundRowItem(Of WaterStorageTank)(Me.gridTanks, Me.gridTanks.Row)
        If selWT IsNot Nothing Then
            Dim sel = Me.gridTanks.Selection
            Dim eCol = Me.gridTanks.Cols("Elevation").Index
            Dim lCol = Me.gridTanks.Cols("InitialLevel").Index
            Dim sCol = Me.gridTanks.Cols("SpecificationsCol").Index
            Dim sBaseCol = Me.gridTanks.Cols("BaselineSpecCol").Index
            Dim fmCol = Me.gridTanks.Cols("FailModes").Index
            Dim fcCol = Me.gridTanks.Cols("FragCurves").Index
            Dim rcCol = Me.gridTanks.Cols("RetrofitCost").Index
            Dim nCol = Me.gridTanks.Cols("Notes").Index

            Dim li = myWaterNet.Tanks.IndexOf(selWT)

            pack = New UndoPack("Copy all selected items from " & selWT.GetTypeAndIDString &
                                    " down to all water tanks below.", ICompoundUndoable.BehaviorType.Sequential)
            ' A column takes part when the selection spans it: selecting columns 4 to 7 includes a
            ' column at index 5 but not one at 8.
            If (sel.c1 <= sCol AndAlso sel.c2 >= sCol) Then _
                CopySpecsDown(Of WaterStorageTankSpec, WaterStorageTank)(Me.myWaterNet.Tanks, li, True, pack)

            If (sel.c1 <= sBaseCol AndAlso sel.c2 >= sBaseCol) Then _
                CopyBaselineSpecDown(Of WaterStorageTankSpec, WaterStorageTank)(Me.myWaterNet.Tanks, li, pack)

            If (sel.c1 <= fmCol AndAlso sel.c2 >= fmCol) Then _
                CopyFailureModesDown(Of WaterStorageTank)(Me.myWaterNet.Tanks, li, True, pack)

            If (sel.c1 <= fcCol AndAlso sel.c2 >= fcCol) Then _
                CopyFragilityCurvesDown(Of WaterStorageTank)(Me.myWaterNet.Tanks, li, True, pack)

            ' Each setter passes pack into the property, so every scalar change is recorded in the
            ' same compound undo.
            Me.DoCopyDown(rcCol, li, Function(spec) spec.RetrofitCost, Sub(spec, val) spec.RetrofitCost(pack) = val)
            Me.DoCopyDown(eCol, li, Function(spec) spec.Elevation, Sub(spec, val) spec.Elevation(pack) = val)
            Me.DoCopyDown(lCol, li, Function(spec) spec.InitialLevel, Sub(spec, val) spec.InitialLevel(pack) = val)
            Me.DoCopyDown(nCol, li, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(pack) = val)
            UndoStack.Push(pack)
        End If
    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown agrees and the selection reaches past StringID;
    ''' a selection ending at or before the StringID column cancels it.
    ''' </summary>
    Private Sub cmsTanks_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsTanks.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, Me.gridTanks)
        If Not e.Cancel Then
            If Me.gridTanks.Selection.c2 <= Me.gridTanks.Cols("StringID").Index Then _
                e.Cancel = True
        End If
    End Sub

#End Region

    ' Special grid methods to display current spec option count in the Specs and Failure modes columns 
    Private Sub gridTanks_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridTanks.GetUnboundValue
        ' StringID and Notes return raw values. The specifications cell shows the spec's ID for
        ' one spec, "3 Specification Options" for three, and no value for zero; failure modes and
        ' fragility show a phrase built by MakePluralPhrase from their counts.
        Dim specCol = Me.gridTanks.Cols("SpecificationsCol").Index
        Dim failModesCol = Me.gridTanks.Cols("FailModes").Index
        Dim baseSpecCol = Me.gridTanks.Cols("BaselineSpecCol").Index
        Dim fragCurvesCol = Me.gridTanks.Cols("FragCurves").Index

        Dim wt = GetBoundRowItem(Of WaterStorageTank)(Me.gridTanks, e.Row)
        ' Rows with no bound tank get no value.
        If wt Is Nothing Then Exit Sub

        Dim stringCol = Me.gridTanks.Cols("StringID").Index

        If e.Col = stringCol Then
            e.Value = wt.StringID
            Exit Sub
        End If

        Dim unitCol = Me.gridTanks.Cols("Notes").Index

        If e.Col = unitCol Then
            e.Value = wt.Notes
            Exit Sub
        End If


        If e.Col = specCol Then
            Dim specs = wt.Specifications
            If specs.Count = 1 Then
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                e.Value = specs.Count & " Specification Options"
            End If
        ElseIf e.Col = failModesCol Then
            e.Value = MakePluralPhrase("Failure Mode", wt.FailureModes.Count, False, True)
        ElseIf e.Col = baseSpecCol Then
            e.Value = wt.BaselineSpecification
        ElseIf e.Col = fragCurvesCol Then
            e.Value = MakePluralPhrase("Fragility", wt.FragilityCurves.Count, False, True)
        End If
    End Sub


    ''' <summary>
    ''' Before an editor opens it is pointed at this row's tank; for the spec selector,
    ''' SelectBaselineSpec tells the shared editor which column is being edited.
    ''' </summary>
    Private Sub gridTanks_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridTanks.BeforeEdit
        Dim specCol = Me.gridTanks.Cols("SpecificationsCol").Index
        Dim baseSpecCol = Me.gridTanks.Cols("BaselineSpecCol").Index
        Dim failModesCol = Me.gridTanks.Cols("FailModes").Index
        Dim fragCurvesCol = Me.gridTanks.Cols("FragCurves").Index

        Dim wt = GetBoundRowItem(Of WaterStorageTank)(Me.gridTanks, e.Row)
        If wt Is Nothing Then
            ' A row with no bound tank, such as the new-row placeholder, cannot open the
            ' specification, baseline, failure-mode or fragility editors.
            e.Cancel = (e.Col = specCol OrElse e.Col = baseSpecCol OrElse e.Col = failModesCol OrElse e.Col = fragCurvesCol)
        Else
            If specCol = e.Col Then
                Me._specEditor.WaterStorageTank = wt
                Me._specEditor.SelectBaselineSpec = False
            ElseIf baseSpecCol = e.Col Then
                Me._specEditor.WaterStorageTank = wt
                Me._specEditor.SelectBaselineSpec = True
            ElseIf failModesCol = e.Col Then
                Me._fmEditor.Unreliable = wt
            ElseIf fragCurvesCol = e.Col Then
                Me._fcEditor.Fragile = wt
            End If
        End If
    End Sub

    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        ' Gives the spec editor focus as soon as its drop-down shows.
        Me._specEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' After the drop-down closes, the host's value is recomputed through GetUnboundValue for the
    ''' current cell, so it shows the new summary, such as "2 Specification Options" once a second
    ''' spec exists. Only the two spec columns are refreshed.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row = Me.gridTanks.Row
        Dim col = Me.gridTanks.Col
        Dim specCol = Me.gridTanks.Cols("SpecificationsCol").Index
        Dim baseSpecCol = Me.gridTanks.Cols("BaselineSpecCol").Index
        If col = specCol OrElse col = baseSpecCol Then
            Dim ugv As New UnboundValueEventArgs(row, col, Nothing)
            Me.gridTanks_GetUnboundValue(Me.gridTanks, ugv)
            Me.cddcSpecs.Value = ugv.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        ' Gives the failure-mode editor focus as soon as its drop-down shows.
        Me._fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        ' Gives the fragility editor focus as soon as its drop-down shows.
        Me._fcEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) _
        Handles cddcFailModes.DropDownClosed

        ' Same refresh as the spec drop-down, done only when the current column is FailModes.
        Dim row = Me.gridTanks.Row
        Dim col = Me.gridTanks.Col
        If col = Me.gridTanks.Cols("FailModes").Index Then
            Dim ugv As New UnboundValueEventArgs(row, col, Nothing)
            Me.gridTanks_GetUnboundValue(Me.gridTanks, ugv)
            Me.cddcFailModes.Value = ugv.Value
        End If
    End Sub

    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) _
        Handles cddcFragCurves.DropDownClosed

        ' Same refresh, done only when the current column is FragCurves.
        Dim row = Me.gridTanks.Row
        Dim col = Me.gridTanks.Col
        If col = Me.gridTanks.Cols("FragCurves").Index Then
            Dim ugv As New UnboundValueEventArgs(row, col, Nothing)
            Me.gridTanks_GetUnboundValue(Me.gridTanks, ugv)
            Me.cddcFragCurves.Value = ugv.Value
        End If
    End Sub

    '# End grid relevant code

    Private Sub gridTanks_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridTanks.SetUnboundValue
        ' Only StringID and Notes are written back here; the other unbound columns change through
        ' their drop-down editors. Rows with no bound tank are ignored.
        Dim wt = GetBoundRowItem(Of WaterStorageTank)(Me.gridTanks, e.Row)
        If wt Is Nothing Then Exit Sub
        Dim stringCol = Me.gridTanks.Cols("StringID").Index

        If e.Col = stringCol Then
            wt.StringID = Convert.ToString(e.Value)
            Exit Sub
        End If

        Dim unitCol = Me.gridTanks.Cols("Notes").Index

        If e.Col = unitCol Then
            wt.Notes = Convert.ToString(e.Value)
        End If
    End Sub

#End Region

End Class
