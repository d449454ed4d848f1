Imports C1.Win.C1FlexGrid
Imports Common
Imports C1Common
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Entities
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports Common.Util
Imports Common.Entities.GUI
Imports Common.Undoing
Imports Common.Collections
Imports MDT
Imports DRANONO
Imports DRANONO.GUI
Imports DRANONO.GUI.Controls.UtilFuncs
''' <summary>The load tiers form.</summary>
Public Class frmLoadTiers
    Inherits MDTForm

#Region " Message Managers "

    'Message managers
    Protected Shared ReadOnly MMRemoveFailed As New Logging.GUI.LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Logging.GUI.LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

#End Region ' Message Managers

#Region " Grid Data "

    'Empty data sources
    Private Shared ReadOnly EMPTY_TIER_SRC As New UIDObservableKeyedBindingList(Of LoadTier)

    'Tooltips
    Private _notesBinder As FlexGridNoteEditorTie
    Private Shared ReadOnly TIER_PROP_DESC As IDictionary(Of String, String)
    ''' <summary>
    ''' The shared constructor runs once, so the tooltip table is built once for all instances of
    ''' the form.
    ''' </summary>
    Shared Sub New()

        Dim tbl As New Collections.Dictionary(Of String, String)
        tbl.Add("Priority", "The priority of the tier.  The lower the priority number, the higher the priority.")

        TIER_PROP_DESC = tbl
        ' Entity column descriptions are added to the same table after the tier-specific entries.
        UtilFuncs.AddEntityColumnDescriptions(TIER_PROP_DESC, "tier")
    End Sub

#End Region ' Grid Data

#Region " Driver "

    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow this field, so setting it to Nothing on
    ''' close detaches them.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

#End Region ' Driver

#Region " Sorting support "

    ' Allows undo/redo for sort operation
    Private _tierSortUndo As UndoableSort(Of LoadTier)

#End Region ' Sorting support

#Region " Construction-Init-Disposal "

    ''' <summary>Creates a tester that checks the load tiers for errors and tasks.</summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester()
    End Function
    Private Class MyDataTester
        Inherits DataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function
        ''' <summary>
        ''' This is shared and takes the driver as a parameter, so it can test any driver; TestEntry
        ''' passes Driver.INSTANCE.
        ''' </summary>
        Public Overloads Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            Dim newLog As New Log()

            ' An empty tier list gives an empty log.
            For li As Integer = 0 To drv.LoadTiers.Count - 1
                Dim specLog As Log = Test(drv.LoadTiers(li))
                ' The row given is the tier's index in the driver list, so jumping from a log
                ' entry lands on the right row only while grid order matches list order.
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(li, Nothing, 0)
                DataTester.UpdateUserData(specLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridTiers", nav))
                newLog.Merge(specLog)
            Next

            Return newLog
        End Function
        Public Overloads Shared Function Test(ByVal tier As LoadTier) As Log
            Return tier.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' This overload, without a manager, runs the to-do note check instead of the error check.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function
        Public Overloads Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            Dim newLog As New Log()

            For li As Integer = 0 To drv.LoadTiers.Count - 1
                Dim specLog As Log = TaskTest(drv.LoadTiers(li))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(li, Nothing, 0)
                DataTester.UpdateUserData(specLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridTiers", nav))
                newLog.Merge(specLog)
            Next

            Return newLog
        End Function
        Public Overloads Shared Function TaskTest(ByVal l As LoadTier) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function
    End Class

    ''' <summary>Updates the error indicators for each tab.</summary>
    ''' <param name="errLog">(Optional)(in)(out) The error <see cref="Log">log</see> that will recieve any entries added from the error indicator update.</param>
    ''' <returns>A <see cref="Log">log</see> containing any problems that occurred while updating the error indicators.</returns>
    ''' <remarks>Leave <paramref name="errLog">errLog</paramref> equal to <see langword="Nothing"/> to have a <see cref="Log">log</see> created, used, and discarded internally.</remarks>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        'Validate the log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        'Update all rows
        errLog = UpdateRowErrorIndicators(errLog)

        Return errLog
    End Function

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Handlers are added after the grid is bound to the driver's tiers, and the notes editor is
    ''' tied to the Notes column last.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        'Initialize the grids
        DefaultInitializeGrid(gridTiers, True, True)

        'Set up bindings
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridTiers, myDriver.LoadTiers, EMPTY_TIER_SRC, AddressOf list_SortApplied)

        'Add all handlers
        AddAllLoadTierHandlers()

        'Update tooltip
        _notesBinder = New FlexGridNoteEditorTie(gridTiers, "Notes")

    End Sub

    ''' <summary>
    ''' Bindings and handlers are torn down before myDriver is set to Nothing, because
    ''' RemoveAllLoadTierHandlers returns early once myDriver is Nothing and the tiers would keep
    ''' their handlers to this form.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        'Remove all data sources
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridTiers, EMPTY_TIER_SRC, EMPTY_TIER_SRC, AddressOf list_SortApplied)

        'Remove all handlers
        RemoveAllLoadTierHandlers()

        'Shutdown the driver
        myDriver = Nothing

        'Close grid tooltip
        _notesBinder.Close()
    End Sub

#End Region ' Construction-Init-Disposal

#Region " Handler management "

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Row error marks on the grid are cleared along with the base indicators.
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridTiers, True, False)
    End Sub

#Region " Load Tiers "

    Protected Sub AddAllLoadTierHandlers()
        ' After the form closes myDriver is Nothing, so there is nothing to walk.
        If myDriver Is Nothing Then Return

        For Each tier In myDriver.LoadTiers
            AddLoadTierHandlers(tier)
        Next
    End Sub

    Protected Overridable Sub AddLoadTierHandlers(ByVal tier As LoadTier)
        If tier Is Nothing Then Return

        'Add handlers
        UtilFuncs.AddAllAffiliatedValueEvents(Of frmLoadTiers, LoadTier)(tier, Me)
    End Sub

    Protected Sub RemoveAllLoadTierHandlers()
        If myDriver Is Nothing Then Return

        For Each tier In myDriver.LoadTiers
            RemoveLoadTierHandlers(tier)
        Next
    End Sub

    Protected Overridable Sub RemoveLoadTierHandlers(ByVal tier As LoadTier)
        If tier Is Nothing Then Return

        'Remove handlers
        UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmLoadTiers, LoadTier)(tier, Me)
    End Sub

#End Region ' Load Tiers

#End Region ' Handler management

#Region " Event Handling "

#Region " Undo/Redo "

    ''' <summary>Finishes any editing after an undo.</summary>
    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        ' An open cell editor is closed so it does not keep a value the undo has just replaced.
        MyBase.OnAfterUndo(e)

        'Finish any editing on the flex grid
        Me.gridTiers.FinishEditing()
    End Sub

    ''' <summary>Finishes any editing after a redo.</summary>
    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        ' An open cell editor is closed so it does not keep a value the redo has just replaced.
        MyBase.OnAfterRedo(e)

        'Finish any editing on the flex grid
        Me.gridTiers.FinishEditing()
    End Sub

#End Region ' Undo/Redo

#Region " Grid Events "

    ''' <summary>Handles formatting tooltips for all grids on the form.</summary>
    ''' <param name="sender">The grid that invoked this event.</param>
    ''' <param name="e">Arguments detailing the event.</param>
    Private Sub gridTiers_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTiers.MouseMove

        C1Common.UtilFuncs.HandleAllToolTip(Me.gridTiers, TIER_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

#Region " Sorting grids "

    ''' <summary>
    ''' The current order is captured before the sort so the following AfterSort can complete an
    ''' undoable step. The two handlers must stay paired.
    ''' </summary>
    Private Sub gridTiers_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTiers.BeforeSort
        UtilFuncs.BeforeGridSort(Me.gridTiers, _tierSortUndo, "load tier", Me.gridTiers.Cols(e.Col).Caption)
    End Sub
    Private Sub gridTiers_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTiers.AfterSort
        AfterGridSort(Me.gridTiers, _tierSortUndo)
    End Sub

#End Region ' Sorting grids

#End Region ' Grid Events

    ''' <summary>Updates the error indicators for each row in the grids.</summary>
    ''' <param name="errLog">(Optional)(in)(out) The error <see cref="Log">log</see> that will recieve any entries added from the error indicator update.</param>
    ''' <returns>A <see cref="Log">log</see> containing any problems that occurred while updating the error indicators.</returns>
    ''' <remarks>Leave <paramref name="errLog">errLog</paramref> equal to <see langword="Nothing"/> to have a <see cref="Log">log</see> created, used, and discarded internally.</remarks>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log

        'Validate the log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Update all rows
        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of LoadTier)(Me.gridTiers, AddressOf MyDataTester.Test, True, False))

        'Return the log
        Return errLog
    End Function

#Region " Driver Event Handlers "

    ''' <summary>
    ''' New tiers get value handlers like the existing ones, and the driver's undo pack is pushed so
    ''' the add can be undone.
    ''' </summary>
    Private Sub myDriver_AddedLoadTier(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of LoadTier)) Handles myDriver.AddedLoadTier
        'Add handlers
        AddLoadTierHandlers(args.Item)

        'Flag the changes
        Me(False, True, True, True) = True

        'Update undo/redo stacks
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myDriver_AddLoadTierCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of LoadTier)) Handles myDriver.AddLoadTierCanceled
        'Display cancellation
        DisplayCancellationReasons(args, MMAddFailed, True)

        'Flag the changes
        Me(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' A removed tier no longer raises events into this form.
    ''' </summary>
    Private Sub myDriver_RemovedLoadTier(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of LoadTier)) Handles myDriver.RemovedLoadTier
        'Remove handlers
        RemoveLoadTierHandlers(args.Item)

        'Flag the changes
        Me(False, True, True, True) = True

        'Update undo/redo stacks
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myDriver_RemoveLoadTierCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of LoadTier)) Handles myDriver.RemoveLoadTierCanceled
        'Display cancellation
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        'Flag the changes
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' A move is handled the same way as a property change on every tier.
    ''' </summary>
    Private Sub myDriver_MovedLoadTier(ByVal sender As Driver, ByVal args As MovedListItemWithUndoEventArgs(Of LoadTier)) Handles myDriver.MovedLoadTier
        entity_ChangedProp_ForAll(sender, args)
    End Sub
    Private Sub myDriver_MoveLoadTierCanceled(ByVal sender As Driver, ByVal args As MoveListItemCanceledEventArgs(Of LoadTier)) Handles myDriver.MoveLoadTierCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

#End Region ' Driver Event Handlers

#End Region ' Event Handling

#Region " Grid Drag support "

    Private Sub gridTiers_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridTiers.BeforeDragRow
        ' The grid's own row move is cancelled and the driver list is moved instead, so the grid
        ' only reflects the list's order and the move goes through the driver's events.
        e.Cancel = True 'Cancel the default action, we'll do it manually
        ' Grid rows count the fixed header rows but list indices do not; with one fixed row,
        ' dragging grid row 3 to row 1 moves list item 2 to index 0.
        Dim fixed As Integer = gridTiers.Rows.Fixed
        Driver.INSTANCE.LoadTiers.Move(e.Row - fixed, e.Position - fixed)
    End Sub

#End Region ' Grid Drag support

#Region " Context Menu "

    ''' <summary>Copies down cell data on the <paramref name="forCol">column</paramref> from the selected rows to every tier below.</summary>
    ''' <param name="forCol">The column to copy down.</param>
    ''' <param name="li">The index of the load tier.</param>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of LoadTier, ValT), ByVal specSet As Action(Of LoadTier, ValT))
        ' The current row's tier is the source, and the selection decides which columns are
        ' copied.
        UtilFuncs.DoCopyDown(Of LoadTier, ValT)(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadTier)(gridTiers, gridTiers.Row), Driver.INSTANCE.LoadTiers, gridTiers.Selection, forCol, li, valGet, specSet)
    End Sub
    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemCopyDown.Click

        'Copy down priority and notes
        Dim t As LoadTier = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadTier)(gridTiers, gridTiers.Row)
        ' Rows with no bound tier, such as the new-row line, make copy down do nothing.
        If t IsNot Nothing Then
            Dim sel As C1.Win.C1FlexGrid.CellRange = gridTiers.Selection

            Dim priorityCol As Integer = gridTiers.Cols("Priority").Index
            Dim notesCol As Integer = gridTiers.Cols("Notes").Index

            ' The start index comes from the driver list, not the grid row, because copy down
            ' walks the list.
            Dim indx As Integer = Driver.INSTANCE.LoadTiers.IndexOf(t)

            ' One pack is shared by both copy-downs, so the priority and notes changes form a
            ' single compound step whose parts are reversed in reverse order.
            Dim pack As New UndoPack("Copy all selected items from " & t.GetTypeAndIDString() & " down to all load tiers below.", ICompoundUndoable.BehaviorType.Sequential)

            ' The setter records each change into the pack rather than as a separate step.
            DoCopyDown(priorityCol, indx, Function(spec As LoadTier) spec.Priority, Sub(spec As LoadTier, val As Integer) spec.Priority(pack) = val)
            DoCopyDown(notesCol, indx, Function(spec As LoadTier) spec.Notes, Sub(spec As LoadTier, val As String) spec.Notes(pack) = val)

            'Update undo/redo stacks
            UndoStack.Push(pack)

        End If

    End Sub

    Private Sub cmsTiers_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsTiers.Opening

        'only enable copy down if 
        '1. current cell is being edited
        '2. current cell is not ID column
        '3. one or more cells (other than current cell) are selected

        'check that currently editing - if not, no copydown
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridTiers)

        'if still valid
        If Not e.Cancel Then
            'check that ID is not in selection
            e.Cancel = (Me.gridTiers.Selection.c2 <= Me.gridTiers.Cols("StringID").Index)
        End If

    End Sub

#End Region ' Context Menu

End Class
