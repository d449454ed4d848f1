Imports Common
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.DateAndTime
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Windows.Forms
Imports Common.Wizard.GUI
Imports MDT.Wizard.Manager

Partial Public Class frmSwitchSpecs
    Inherits MDTForm

#Region "Constants"
    ''' <summary>
    ''' The manager for showing when switch specification removal is canceled.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125),
                                                                       Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' The manager for showing when switch specification addition is canceled.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125),
                                                                 Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Shared empty list that the grid is rebound to on close, so a closed form stops tracking the
    ''' driver's collection. Every instance shares this one list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As New UIDObservableKeyedBindingList(Of SwitchSpec)

    '''<summary> The dictionary which links properties from switch specifications to their descriptions. </summary>
    Private Shared ReadOnly SPEC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)
#End Region

#Region "Fields"
    ''' <summary> The Driver for the program. </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    ''' <summary>
    ''' Passed to BeforeGridSort and AfterGridSort so that the undo for one sort spans both events.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of SwitchSpec)


    ''' <summary> Local variable for the failure mode editor.</summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes

    ''' <summary> Link between the Notes column in the grid and the Note Editor. </summary>
    Private _notesBinder As FlexGridNoteEditorTie
#End Region

    ''' <summary>
    ''' Runs once, before any instance exists, so SPEC_PROP_DESC is filled before MouseMove reads it
    ''' for tooltips.
    ''' </summary>
    Shared Sub New()
        UtilFuncs.AddSpecificationColumnDescriptions(SPEC_PROP_DESC, "switch")
        UtilFuncs.AddImpedanceColumnDescriptions(SPEC_PROP_DESC, "switch", Nothing)
        UtilFuncs.AddSpecificationFailureModeColumnDescription(SPEC_PROP_DESC, "switch", "FailModes")
    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)

        InitializeComponent()
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        InitializeComponent()
    End Sub

    ''' <summary> Creates the wizard interface for loading and populating this sub-form from an Excel spreadsheet. </summary>
    ''' <returns> The wizard interface. </returns>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester
    End Function

    ''' <summary> Updates the row error indicators & tooltips for the grid. </summary>
    ''' <param name="errLog"> (Optional) The error log for errors, warnings, & messages. </param>
    ''' <returns> Updated Log. </returns>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Base indicators are updated first, and the row results are then merged into the same
        ' log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)


        ' Binds the grid to the driver's live collection, with list_SortApplied notified when a
        ' sort is applied to that list.
        RebindGrid(Of SwitchSpec)(gridSpecs, myDriver.SwitchSpecifications, EMPTY_SPEC_SRC, New ISortable(Of SwitchSpec).EventHandler(Of ISortable(Of SwitchSpec), EventArgs)(AddressOf list_SortApplied))
        cddcFailModes.DropDownForm = _fmEditor
        ' The "FailModes" key must match the column name in ColumnInfo. The same key is used by
        ' the key handler, the drop-down handler, the tooltip descriptions and MyDataTester.
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        ' This covers only specs that exist at load. Specs added later get their handlers in
        ' myDriver_AddedSwitchSpecification.
        AddAllSwitchSpecHandlers()

        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, {"Resistance", "Reactance"})

        UtilFuncs.MergeAndFormatImpedanceCells(gridSpecs, "Resistance", "Reactance")
    End Sub

    ''' <summary>
    ''' The order here matters: the grid is unbound first, then handlers are removed, and only then
    ''' is myDriver cleared. RemoveAllSwitchSpecHandlers returns early once myDriver is Nothing, so
    ''' moving the clear earlier would leave handlers on every spec.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RebindGrid(Of SwitchSpec)(gridSpecs, EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, New ISortable(Of SwitchSpec).EventHandler(Of ISortable(Of SwitchSpec), EventArgs)(AddressOf list_SortApplied))

        RemoveAllSwitchSpecHandlers()

        ' myDriver is a WithEvents field, so assigning Nothing also detaches every "Handles
        ' myDriver" handler in this form.
        myDriver = Nothing

        ' The failure mode editor and the notes binder are created by this form, so it closes them
        ' here.
        _fmEditor.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        'Clear the row errors
        ClearRowErrors(gridSpecs, True, False)
    End Sub

    Protected Sub AddAllSwitchSpecHandlers()
        ' myDriver is Nothing after the form has closed.
        If myDriver Is Nothing Then Return

        'Add handlers to all items
        ExecuteForEach(myDriver.SwitchSpecifications, AddressOf AddSwitchSpecHandlers, 500)
    End Sub

    Protected Overridable Sub AddSwitchSpecHandlers(spec As SwitchSpec)
        If spec Is Nothing Then Return

        ' Whatever is attached here must be mirrored in RemoveSwitchSpecHandlers, or removed specs
        ' keep raising events into this form.
        AddUnreliableHandlers(spec)
        AddAllAffiliatedValueEvents(spec, Me)
    End Sub

    Protected Sub RemoveAllSwitchSpecHandlers()
        If myDriver Is Nothing Then Return

        'Remove handlers from all items
        ExecuteForEach(myDriver.SwitchSpecifications, AddressOf RemoveSwitchSpecHandlers, 500)
    End Sub

    Protected Overridable Sub RemoveSwitchSpecHandlers(spec As SwitchSpec)
        If spec Is Nothing Then Return

        RemoveUnreliableHandlers(spec)
        RemoveAllAffiliatedValueEvents(spec, Me)
    End Sub

    ''' <summary>
    ''' Finishes any open cell edit after the undone change is applied.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridSpecs.FinishEditing()
    End Sub

    ''' <summary>
    ''' Finishes any open cell edit after the redone change is applied.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        gridSpecs.FinishEditing()
    End Sub

    ''' <summary> Changes the cell colors for any index defining a microgrid mode. </summary>
    Private Sub HighlightAllUsedSpecRows()
        HighlightAllItemRows(gridSpecs, FindAllUsedMicrogridItemSpecifications(Of SwitchSpec, Switch)(Function(mg) mg.Switches,
                                                                                                    Function(mdo) mdo.Switches), "Highlight")
    End Sub

    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        Dim ctrlMod As Boolean = e.Control
        Dim switchSpecs As IKeyedCollectionWithUndo(Of Guid, SwitchSpec) = myDriver.SwitchSpecifications

        '  If the user is trying to copy...
        If ctrlMod AndAlso e.KeyCode = Keys.C Then
            ' If no bound rows are selected, e.Handled stays False, so the grid's own
            ' AutoClipboard copy still runs.
            Dim selSpecs As IReadOnlyCollection(Of SwitchSpec) = GetSelectedBoundRowItems(Of SwitchSpec)(gridSpecs, True)
            If selSpecs.Count > 0 Then
                CopyItemsToClipboard(selSpecs, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
            '  Else if the user is trying to paste...
        ElseIf ctrlMod AndAlso e.KeyCode = Keys.V Then
            'Don't copy the Guids over; we want the ones in the newly added items, not the ones saved on the clipboard.
            UtilFuncs.PasteItemsFromClipboard(switchSpecs, gridSpecs, True, "Switch Specifications", String.Empty, MMPasteErrors)

            ' Paste is always marked handled, so the grid's AutoClipboard paste never runs and
            ' items enter only through the driver collection.
            e.Handled = True
            '  Else if the user is trying to delete...
        ElseIf e.KeyCode = Keys.Delete Then
            ' Deletion goes through the driver collection. Marking the key handled keeps the grid
            ' from also removing rows on its own.
            OnDeleteFromUnreliableGrid(gridSpecs, switchSpecs, "Switch Specification", String.Empty, Nothing, "FailModes")

            e.Handled = True
        End If
    End Sub

    Private Sub gridSpecs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort
        ' The column caption is passed so the sort undo can be described by the column that was
        ' sorted.
        BeforeGridSort(Of SwitchSpec)(gridSpecs, _specSortUndo, "switch specification", gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort
        Me.AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

    ''' <summary> Updates the row error indicators & tooltips for the grid. </summary>
    ''' <param name="errLog"> (Optional) The error log for errors, warnings, & messages. </param>
    ''' <returns> Updated Log. </returns>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'Highlight errors
        Return errLog.Merge(UpdateRowErrors(Of SwitchSpec)(gridSpecs, AddressOf MyDataTester.Test, True, False))
    End Function


    '******************************************************************************* Drivers *********************************************************************
    ''' <summary> Event handler. Called by myDriver for its AddedSwitchSpecification events. Updates the local grid & change notifier. </summary>
    ''' <param name="sender">           Source of the event. </param>
    ''' <param name="args">             <see cref="EventArgs"/> object storing event parameters. </param>
    Private Sub myDriver_AddedSwitchSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of SwitchSpec)) Handles myDriver.AddedSwitchSpecification
        AddSwitchSpecHandlers(args.Item)

        Me(False, True, True, True) = True
        ' The add is recorded on this form's undo stack so it can be undone from here.
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary> Event handler. Called by myDriver for its AddSwitchSpecificationCanceled events. Displays the reason the addition event
    ''' was canceled and updates the change notifier. </summary>
    ''' <param name="sender">           Source of the event. </param>
    ''' <param name="args">             <see cref="EventArgs"/> object storing event parameters. </param>
    Private Sub myDriver_AddSwitchSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of SwitchSpec)) Handles myDriver.AddSwitchSpecificationCanceled
        Me.DisplayCancellationReasons(args, MMAddFailed, True)

        ' Unlike the success path, nothing is pushed to the undo stack because the list did not
        ' change.
        Me(False, True, False, True) = True
    End Sub

    ''' <summary> Event handler. Called by myDriver for its RemovedSwitchSpecification events. Updates the local grid & change notifier. </summary>
    ''' <param name="sender">           Source of the event. </param>
    ''' <param name="args">             <see cref="EventArgs"/> object storing event parameters. </param>
    Private Sub myDriver_RemovedSwitchSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of SwitchSpec)) Handles myDriver.RemovedSwitchSpecification
        ' Detaches the removed spec so this form stops listening to it.
        RemoveSwitchSpecHandlers(args.Item)

        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary> Event handler. Called by myDriver for its RemoveSwitchSpecificationCanceled events. Displays the reason the
    ''' removal event was canceled and updates the change notifier. </summary>
    ''' <param name="sender">           Source of the event. </param>
    ''' <param name="args">             <see cref="EventArgs"/> object storing event parameters. </param>
    Private Sub myDriver_RemoveSwitchSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of SwitchSpec)) Handles myDriver.RemoveSwitchSpecificationCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)

        Me(False, True, False, True) = True
    End Sub

    '******************************************************************************* Grid Customization *******************************************************************

    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        GetUnboundFailureModeCellValue(Of SwitchSpec)(gridSpecs, e)
    End Sub

    Private Sub gridSpecs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit
        UtilFuncs.SpecGridBeforeEdit(Of SwitchSpec)(gridSpecs, e, _fmEditor)
    End Sub

    ''' <summary> Event handler. Called by cddcFailModes for its DropDownOpened events. Put the focus in the correct control on the
    ''' drop down user control. </summary>
    ''' <param name="sender">           Source of the event. </param>
    ''' <param name="e">                <see cref="EventArgs"/> object storing event parameters. </param>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary> Event handler. Called by cddcFailModes for its DropDownClosed events. Update the grid when the drop-down is closed </summary>
    ''' <param name="sender">           Source of the event. </param>
    ''' <param name="e">                <see cref="C1.Win.C1Input.DropDownClosedEventArgs"/> object storing event parameters. </param>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim r As Integer = gridSpecs.Row
        Dim c As Integer = gridSpecs.Col

        ' The drop-down is the FailModes column's editor, so a refresh is needed only when that
        ' cell is current.
        If c <> gridSpecs.Cols("FailModes").Index Then Return

        ' Reads the value through the same unbound-value path the grid uses, so the editor shows
        ' the same text as the cell.
        Dim e2 As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
        Call gridSpecs_GetUnboundValue(gridSpecs, e2)

        cddcFailModes.Value = e2.Value
    End Sub

    ''' <summary> Event handler. Called by gridSpecs for its MouseMove events. Shows the
    ''' tool tips for the cells that have specifications if the mouse is hovered over them
    ''' or begins a drag event if the mouse is down over a row header cell. </summary>
    ''' <param name="sender"> Source of the event. </param>
    ''' <param name="e">      Mouse event information. </param>
    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove
        ' Nothing converts to MouseButtons.None (0), so this branch runs only while no button is
        ' pressed.
        If e.Button = Nothing Then
            HandleAllToolTip(gridSpecs, SPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = MouseButtons.Left Then
            Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridSpecs.HitTest(e.X, e.Y)

            'Get the switch specification. If it doesn't exist we are done.
            If ht.Column = 0 Then
                Dim bSpec As SwitchSpec = GetBoundRowItem(Of SwitchSpec)(gridSpecs, gridSpecs.Row)
                If bSpec Is Nothing Then Return

                Dim sweepDrop As New SwitchDropRep(bSpec.StringID, bSpec)

                ' The "DropNode" format name must match the one the drop target reads.
                gridSpecs.DoDragDrop(New DataObject("DropNode", sweepDrop), DragDropEffects.Copy Or DragDropEffects.Link)
            End If
        End If
    End Sub

    '**************************************************************************** Context Menu - Copy Down *******************************************************************
    ''' <summary> Copy down helper. Wrapper to simplify the process of copying down. </summary>
    ''' <typeparam name="ValT"> Type of the value copied. </typeparam>
    ''' <param name="forCol">   The column to copy down. </param>
    ''' <param name="li">       Index of the item to copy item from all bound row items selected and below. </param>
    ''' <param name="valGet">   Function that gets the value. </param>
    ''' <param name="specSet">  Sets the value in the specification. </param>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of SwitchSpec, ValT), specSet As Action(Of SwitchSpec, ValT))
        ' Passes the grid selection together with forCol, so each column is copied only if the
        ' selection includes it.
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of SwitchSpec)(gridSpecs, gridSpecs.Row), Driver.INSTANCE.SwitchSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary> Copies the vals and prototype down to all switches selected and below the copy from item. </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim bSpec As SwitchSpec = GetBoundRowItem(Of SwitchSpec)(gridSpecs, gridSpecs.Row)
        If bSpec Is Nothing Then Return

        Dim cr As C1.Win.C1FlexGrid.CellRange = gridSpecs.Selection
        Dim OpCostCol As Integer = gridSpecs.Cols("OperationalCost").Index
        Dim costCol As Integer = gridSpecs.Cols("Cost").Index
        Dim weightCol As Integer = gridSpecs.Cols("Weight").Index
        Dim volCol As Integer = gridSpecs.Cols("Volume").Index
        Dim failCol As Integer = gridSpecs.Cols("FailModes").Index
        Dim noteCol As Integer = gridSpecs.Cols("Notes").Index
        Dim resCol As Integer = gridSpecs.Cols("Resistance").Index
        Dim reactCol As Integer = gridSpecs.Cols("Reactance").Index
        Dim switchSpecs As IKeyedCollectionWithUndo(Of Guid, SwitchSpec) = Driver.INSTANCE.SwitchSpecifications
        ' li is the index in the driver collection, not the grid row. The two differ once the grid
        ' is sorted or filtered.
        Dim li As Integer = switchSpecs.IndexOf(bSpec)
        ' One compound pack collects every setter below, so a single undo reverts the whole copy
        ' down.
        Dim pack As New UndoPack("Copy all selected items from " & bSpec.GetTypeAndIDString() & " down to all switch specifications below.", ICompoundUndoable.BehaviorType.Sequential)

        DoCopyDown(OpCostCol, li, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(pack) = val)
        DoCopyDown(costCol, li, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(pack) = val)
        DoCopyDown(weightCol, li, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(pack) = val)
        DoCopyDown(volCol, li, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(pack) = val)
        DoCopyDown(noteCol, li, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(pack) = val)
        DoCopyDown(resCol, li, Function(spec) spec.Resistance, Sub(spec, val) spec.Resistance(pack) = val)
        DoCopyDown(reactCol, li, Function(spec) spec.Reactance, Sub(spec, val) spec.Reactance(pack) = val)
        ' Failure modes are copied separately, and only when the selection's column range c1..c2
        ' (inclusive) covers FailModes. For example, columns 3..7 with FailModes at 5 are copied.
        If cr.c1 <= failCol AndAlso cr.c2 >= failCol Then CopyFailureModesDown(switchSpecs, li, True, pack)

        UndoStack.Push(pack)
    End Sub

    ''' <summary> Checks if entries within the selected cells can be copied down without data loss and no row deletion occurring. </summary>
    ''' <param name="sender">  Source of the event. </param>
    ''' <param name="e">       Cancel event information. </param>
    Private Sub cmsSpecs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        ' The menu is offered only when CheckShouldCopyDown allows a copy down for the current
        ' selection.
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)

        'Don't show the menu if the row selection doesn't contain
        'any valid property (or if everything selected would be deleted)
        If (Not e.Cancel) AndAlso (gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index) Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Tests used by the spreadsheet wizard and by the grid's row indicators.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' The overload that takes a manager runs the error test. The one without a manager runs
        ''' the task test.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return ErrorTestUnreliables(Of SwitchSpec)(entry, drv.SwitchSpecifications, "gridSpecs", AddressOf TestSpecNoFailModes, Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Appends the general specification, impedance and failure-mode-presence checks to one
        ''' log, in that order.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(spec As SwitchSpec) As Log
            Dim errLog As Log = ErrorTestSpecification(spec, Nothing)
            spec.CheckImpedance(errLog)
            spec.CheckHasFailureModes(errLog)
            Return errLog
        End Function

        Public Shared Function Test(spec As SwitchSpec) As Log
            Return spec.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return TaskTestUnreliables(Of SwitchSpec)(entry, drv.SwitchSpecifications, "gridSpecs", Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(spec As SwitchSpec) As Log
            ' The task test only looks at the notes for to-dos.
            Return spec.CheckNotesForToDos(Nothing, True)
        End Function
    End Class

End Class
