' Shows the driver's natural gas generator specifications in a grid and routes every edit back to
' those specification objects. OnLoad binds the grid to the driver's list, then gives four columns
' a drop-down editor: failure modes, performance values, start failure MTTR and start
' probabilities. Unbound cell text comes from gridSpecs_GetUnboundValue, and each drop-down close
' handler calls it again to refresh the cell. Driver add and remove events attach or detach
' per-spec handlers and push the driver's undo pack, while keyboard delete, copy-down and
' performance reset group their changes in UndoPack objects. OnFormClosed undoes the OnLoad wiring
' in a fixed order, and the nested tester validates specs for row error marks and wizard entries.
Imports Common
Imports Common.Databinding
Imports Common.Events
Imports Common.Undoing
Imports C1Common.FlexGrid

Public Class frmNatGasGenSpecs
    Inherits MDTForm

    ''' <summary>
    ''' Shared factory, so a caller can get this form's tester without creating the form itself.
    ''' </summary>
    Public Shared Function CreateDataTester() As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester()
    End Function

    ''' <summary>
    ''' The base indicators are updated first, and the log they return is passed on so that row
    ''' errors merge into the same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return Me.UpdateRowErrorIndicators(errLog)
    End Function

    '''<summary>
    ''' OnLoad override to set up additional event handlers and settings outside of the designer because we don't trust it.
    '''</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)

        MyBase.OnLoad(e)

        ' Default grid setup runs before RebindGrid so that the binding and the column editors
        ' below apply to a grid that is already initialized.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSpecs, True, True)

        'Connect the grid the to Specification information from the Driver:
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of NaturalGasGeneratorSpec)(Me.gridSpecs, myDriver.NaturalGasGeneratorSpecifications, EMPTY_NGGSPEC_SRC, AddressOf list_SortApplied)

        'Initialize editor forms:
        Me.cddcFailModes.DropDownForm = _fmEditor
        ' Each drop-down control receives its editor form before it becomes a column editor, and
        ' columns are looked up by key, so these names must match the designer's column keys.
        Me.gridSpecs.Cols("FailModes").Editor = cddcFailModes
        ' Unit labels shown in the performance editor; the zero-rate tooltip is set later in
        ' OnLoad.
        _pvEditor.FuelUtilizationUnits = "MMBTUs/kW/Hour"
        Me.cddcPerfVals.DropDownForm = _pvEditor
        Me.gridSpecs.Cols("PerfVals").Editor = Me.cddcPerfVals
        ' The distribution edited here is the start failure MTTR, so its parameters are labelled
        ' in hours.
        ucDistEdit.ParamUnits = "hrs"
        Me.cddcDistEdit.DropDownForm = ucDistEdit
        Me.gridSpecs.Cols("StartFailureMTTRCol").Editor = cddcDistEdit
        Me.cddcStartProbs.DropDownForm = ucStartProbsEdit
        Me.gridSpecs.Cols("StartProbabilitiesCol").Editor = cddcStartProbs

        'Add in event handlers:
        Me.AddAllNaturalGasGeneratorSpecHandlers()

        ' Only affects the performance editor's display text; the spec handlers above are already
        ' attached.
        _pvEditor.ZeroRateFuelUseTooltip = ("Idle units MMBTUs/Hour")

        'Attach a notes editor to the grid:
        _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(Me.gridSpecs, "Notes")
        'Establish row merging for voltage:
        MergeDownAllHeaderCells(Me.gridSpecs, New String() {"RealVoltage", "ReactiveVoltage"})
        ' Header cells of the two voltage columns are merged down first, and then the voltage
        ' cells are merged and formatted as a pair.
        MergeAndFormatVoltageCells(Me.gridSpecs, "RealVoltage", "ReactiveVoltage")


    End Sub

    ''' <summary>
    ''' Teardown mirrors OnLoad: the grid is rebound to the shared empty list so it stops showing
    ''' the driver's list, then per-spec handlers are removed, the driver reference is dropped, and
    ''' the editors are closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Deactivate parks the generator tool strip in tspTop; closing returns it to the top tool
        ' strip panel instead.
        Me.tsGenerator.Parent = Me.TopToolStripPanel
        'Remove the connection to the Driver objects
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of NaturalGasGeneratorSpec)(Me.gridSpecs, EMPTY_NGGSPEC_SRC, EMPTY_NGGSPEC_SRC, AddressOf list_SortApplied)
        ' Must run before myDriver is cleared, because RemoveAllNaturalGasGeneratorSpecHandlers
        ' does nothing when myDriver is Nothing, and the spec handlers would then stay attached.
        RemoveAllNaturalGasGeneratorSpecHandlers()
        ' Assigning Nothing to a WithEvents field detaches every Handles myDriver.* handler below,
        ' so driver add and remove events stop reaching this closed form.
        Me.myDriver = Nothing
        Me._fmEditor.Close()
        Me._pvEditor.Close()
        Me.ucDistEdit.Close()
        Me.ucStartProbsEdit.Close()
        'Stop the note editor from working behind the scenes
        Me._notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Row error marks are cleared on the grid in addition to the base indicators;
        ' UpdateRowErrorIndicators sets them again.
        Me.gridSpecs.ClearRowErrors(True, False)
    End Sub

    ''' <summary>
    ''' Attaches per-spec handlers to every spec that exists when the form loads; specs added later
    ''' get theirs in myDriver_AddedNaturalGasGeneratorSpecification.
    ''' </summary>
    Protected Sub AddAllNaturalGasGeneratorSpecHandlers()
        If Not myDriver Is Nothing Then
            ' Each spec in the driver's list is passed to AddNaturalGasGeneratorSpecHandlers
            ' through ExecuteForEach.
            Common.Threading.UtilFuncs.ExecuteForEach(Of NaturalGasGeneratorSpec)(Me.myDriver.NaturalGasGeneratorSpecifications, _
              Sub(b As NaturalGasGeneratorSpec)
                  Me.AddNaturalGasGeneratorSpecHandlers(b)
              End Sub, 500)
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of AddAllNaturalGasGeneratorSpecHandlers, called from OnFormClosed while
    ''' myDriver is still set.
    ''' </summary>
    Protected Sub RemoveAllNaturalGasGeneratorSpecHandlers()
        If Not myDriver Is Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of NaturalGasGeneratorSpec)(Me.myDriver.NaturalGasGeneratorSpecifications, _
               Sub(b As NaturalGasGeneratorSpec)
                   Me.RemoveNaturalGasGeneratorSpecHandlers(b)
               End Sub, 500)
        End If
    End Sub

    '''<summary>
    ''' Ensures cell editing is stopped when an undo occurs.
    '''</summary>
    Protected Overrides Sub OnAfterUndo(ByVal e As Common.Undoing.UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Runs after the base undo so that an open cell editor is closed once the data has already
        ' changed.
        Me.gridSpecs.FinishEditing()
    End Sub

    '''<summary>
    ''' Ensures cell editing is stopped when a redo occurs.
    '''</summary>
    Protected Overrides Sub OnAfterRedo(ByVal e As Common.Undoing.UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Same as the undo case: editing ends after the base redo has run.
        Me.gridSpecs.FinishEditing()
    End Sub

#Region " Event Handlers "

#Region " Form and Grid Overrides "

    ''' <summary>
    ''' Set on every activation and cleared by the next idle pass, so the tool strip is placed once
    ''' per activation rather than on every idle event.
    ''' </summary>
    Private _needGenBtn As Boolean = False ' Flag for moving tool strip into position

    ''' <summary>Handles OnIdle to place content on the screen and determine state.</summary>
    Protected Overrides Sub OnApplicationIdle(ByVal e As EventArgs)
        MyBase.OnApplicationIdle(e)
        ' Placement waits for an idle pass instead of running in Activated, and the flag is reset
        ' so later idle events skip it.
        If Me._needGenBtn Then
            Me.tsGenerator.Visible = True
            PlaceToolStripRightMost(Me.tsGenerator, Me.ParentAppForm())
            Me._needGenBtn = False
        End If
    End Sub

    ''' <summary>
    ''' Resets the performance values of every spec, including specialized ones, after a yes/no
    ''' confirmation.
    ''' </summary>
    Private Sub tsbResetPerf_Click(sender As System.Object, e As System.EventArgs) Handles tsbResetPerf.Click
        ' The confirmation only appears when the message manager says it will show; otherwise the
        ' earlier answer it keeps is used.
        If Me.MMResetAllPerfProps.WillShow Then
            Dim confLog As New Common.Logging.Log(Common.Logging.LogCategories.Information, "This action will change the performance values of " +
                                                  "all specifications, including any that have been specialized to default values.  " +
                                                  "Are you sure you want to continue?")
            Me.MMResetAllPerfProps.Show(confLog)
        End If
        ' LastResponse is checked even when no dialog was shown this time, so a remembered Yes
        ' goes straight to the reset.
        If Me.MMResetAllPerfProps.LastResponse = Common.GUI.Util.GraphicalMessageManager.OperationResult.Yes Then
            ' All the resets share one UndoPack, so they are grouped as a single step.
            Dim up As New Common.Undoing.UndoPack("Reset all natural gas generator performance (fuel use and efficiency) values to defaults for the generator capacity.")
            For Each ngg As NaturalGasGeneratorSpec In Me.myDriver.NaturalGasGeneratorSpecifications
                ngg.ResetPerformanceValuesToDefault(up)
            Next
            ' The specification database is synchronized once, after every spec has been reset.
            Me.myDriver.SynchronizeSpecificationsDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Finds the specs referenced by natural gas generators on buses or on bus design options, and
    ''' marks those rows through the grid's "Highlight" column.
    ''' </summary>
    Private Sub HighlightAllUsedSpecRows()
        Dim usedSpecs As Common.Collections.IReadOnlyCollection(Of NaturalGasGeneratorSpec)
        usedSpecs = MDT.UtilFuncs.FindAllUsedBusItemSpecifications(Of NaturalGasGeneratorSpec, NaturalGasGenerator)( _
            Function(b As Bus) b.NaturalGasGenerators, _
            Function(bo As BusDesignOption) bo.NaturalGasGenerators)
        HighlightAllItemRows(Me.gridSpecs, usedSpecs, "Highlight")
    End Sub

    '''<summary>Handles Keydown on the grid to implement Delete, Copy and Paste.</summary>
    Private Sub gridSpecs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridSpecs.KeyDown
        ' Ctrl+C copies whole selected rows, Ctrl+V pastes into the driver's list, and Delete
        ' either removes whole rows or clears the selected cells.
        Dim pressedCtrl As Boolean = e.Control
        Dim specList As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, NaturalGasGeneratorSpec) = Me.myDriver.NaturalGasGeneratorSpecifications
        If pressedCtrl AndAlso e.KeyCode = Keys.C Then
            ' Only rows selected as whole rows are copied; when there are none, e.Handled stays
            ' False and the grid handles the key itself.
            Dim selectedSpecs As Common.Collections.IReadOnlyCollection(Of NaturalGasGeneratorSpec) = Me.gridSpecs.GetSelectedBoundRowItems(Of NaturalGasGeneratorSpec)(True)
            If selectedSpecs.Count > 0 Then
                CopyItemsToClipboard(selectedSpecs, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf pressedCtrl AndAlso e.KeyCode = Keys.V Then
            ' Paste is always marked handled, whether or not the clipboard held usable items.
            PasteItemsFromClipboard(Of Guid, NaturalGasGeneratorSpec)(specList, Me.gridSpecs, True, "Natural Gas Generator Specifications", String.Empty, MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then
            ' Captured before DeleteSelectedItems runs, so the check below sees the selection as
            ' it was before any row was removed.
            Dim selectedRows As Common.Collections.IReadOnlyCollection(Of NaturalGasGeneratorSpec) = Me.gridSpecs.GetSelectedBoundRowItems(Of NaturalGasGeneratorSpec)(True)
            DeleteSelectedItems(Of Guid, NaturalGasGeneratorSpec)(Me.gridSpecs, specList, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of NaturalGasGeneratorSpec)("Name")), String.Empty, Nothing, True)
            If selectedRows.Count > 0 Then
                e.Handled = True
            Else
                ' When no whole rows were selected, Delete clears cell contents instead; these
                ' column indexes decide which properties to clear.
                Dim siStartProbs As Integer = Me.gridSpecs.Cols("StartProbabilitiesCol").Index
                Dim siFailModes As Integer = Me.gridSpecs.Cols("FailModes").Index
                Dim siStartFailureMTTR As Integer = Me.gridSpecs.Cols("StartFailureMTTRCol").Index
                Dim cr As C1.Win.C1FlexGrid.CellRange = Me.gridSpecs.Selection
                Dim hasStartProbs As Boolean = cr.ContainsCol(siStartProbs)
                Dim hasFailModes As Boolean = cr.ContainsCol(siFailModes)
                Dim hasStartFailureMTTR As Boolean = cr.ContainsCol(siStartFailureMTTR)
                ' True only when the selection is that one column alone; for example, a selection
                ' spanning MTTR and the next column makes both flags False.
                Dim singleStartFailureMTTR As Boolean = cr.c1 = siStartFailureMTTR AndAlso cr.c2 = siStartFailureMTTR
                Dim singleStartProbs As Boolean = cr.c1 = siStartProbs AndAlso cr.c2 = siStartProbs
                ' Uses the False form of GetSelectedBoundRowItems, so specs whose rows are only
                ' partly selected are also cleared.
                Dim selectedSpecs As Common.Collections.IReadOnlyCollection(Of NaturalGasGeneratorSpec) = Me.gridSpecs.GetSelectedBoundRowItems(Of NaturalGasGeneratorSpec)(False)
                Dim undoPack As Common.Undoing.UndoPack = Nothing

                ' An undo pack exists only when MTTR or start probabilities are in the selection;
                ' otherwise it stays Nothing for OnDeleteFromUnreliableGrid. Its description is
                ' empty when one spec or none is selected. If both columns are selected, the
                ' "multiple properties" text is used.
                If (hasStartFailureMTTR OrElse hasStartProbs) Then
                    If singleStartFailureMTTR Then
                        undoPack = New Common.Undoing.UndoPack(If(selectedSpecs.Count > 1, "Clear start failure MTTRs from multiple natural gas generator specifications.", String.Empty))
                    ElseIf singleStartProbs Then
                        undoPack = New Common.Undoing.UndoPack(If(selectedSpecs.Count > 1, "Clear start probabilities from multiple natural gas generator specifications.", String.Empty))
                    Else
                        undoPack = New Common.Undoing.UndoPack(If(selectedSpecs.Count > 1, "Clear multiple properties from multiple natural gas generator specifications.", String.Empty))
                    End If
                End If

                If hasStartFailureMTTR Then
                    For Each s As NaturalGasGeneratorSpec In selectedSpecs
                        ' Clearing start failure MTTR means setting the distribution to Nothing,
                        ' recorded in the shared undo pack.
                        s.StartFailureMTTR(undoPack) = Nothing
                    Next
                End If
                If hasStartProbs Then
                    For Each s As NaturalGasGeneratorSpec In selectedSpecs
                        ' Start probabilities are cleared in place through the collection, under
                        ' the same undo pack.
                        s.StartProbabilities.Clear(undoPack)
                    Next
                End If

                ' Remaining cell clearing, including the FailModes column, goes through
                ' OnDeleteFromUnreliableGrid with the same undo pack, so the whole Delete undoes
                ' as one step.
                OnDeleteFromUnreliableGrid(Me.gridSpecs, specList,
                    "Natural Gas Generator Specification", String.Empty, undoPack, "FailModes")
                e.Handled = True
            End If
        End If
    End Sub

    'Handles when a natural gas generator spec's capacity is changed.
    Private Sub spec_ChangedCapacity(ByVal sender As GeneratorSpec, ByVal args As ModifiedValueWithUndoEventArgs(Of Double))
        ' Generic change handling for the capacity edit runs first; the offer to reset performance
        ' values comes after it.
        Me.entity_ChangedProp_ForAll(Of GeneratorSpec)(sender, args)
        If Not Me.myUndoStack.InTransaction Then
            Dim l As NaturalGasGeneratorSpec = CType(sender, NaturalGasGeneratorSpec)
            ' Ensures that the performance values change should only happen if capacity is changed outside a transaction.
            ' for example, if it is on a load flow bus that already exists and someone wants to change a load flow
            ' spec's default capacity.
            If MMChangePerfPropsOnCapChng.WillShow Then
                Dim confLog As New Common.Logging.Log(Common.Logging.LogCategories.Information, "Would you like to update to the default " +
                                               "performance values for " + sender.GetTypeAndIDString() + " as part of this capacity change?")
                MMChangePerfPropsOnCapChng.Show(confLog)
            End If
            ' As with the reset button, LastResponse decides even when the dialog was suppressed.
            ' The reset goes into the capacity change's own undo pack, so one undo reverts both.
            If MMChangePerfPropsOnCapChng.LastResponse = Common.GUI.Util.GraphicalMessageManager.OperationResult.Yes Then
                l.ResetPerformanceValuesToDefault(args.UndoPack)
            End If
        End If
    End Sub

    '''<summary>
    ''' Handles setup before a sort in the grid.
    '''</summary>
    Private Sub gridSpecs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort
        ' BeforeGridSort and AfterGridSort share _specSortUndo, so a sort is bracketed by these
        ' two calls; the column caption names the sort.
        BeforeGridSort(Of NaturalGasGeneratorSpec)(Me.gridSpecs, Me._specSortUndo, "natural gas generator specification", Me.gridSpecs.Cols(e.Col).Caption)
    End Sub

    'Handles an after sort event.
    Private Sub gridSpecs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort
        Me.AfterGridSort(Of NaturalGasGeneratorSpec)(Me.gridSpecs, Me._specSortUndo)
    End Sub

    '''<summary>Update error indicators on the Rows of the grid.</summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Normalizes errLog before Merge is called on it.
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each bound row is tested with MyDataTester.Test, which is VerifyUsability, and the row
        ' results are merged into the caller's log.
        Return errLog.Merge( _
            Me.gridSpecs.UpdateRowErrors(Function(e As NaturalGasGeneratorSpec) MyDataTester.Test(e), True, False))
    End Function

#Region " Add Generator Spec Handlers "

    '''<summary>Handles the adding of a NaturalGasGeneratorSpec to the driver.</summary>
    '''<remarks>Have to hook into underlying driver because the addition may take place from a different 
    ''' interface.  So if we hook into the add button in this form we would have to add logic to prevent data corruption.</remarks>
    Private Sub myDriver_AddedNaturalGasGeneratorSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec)) Handles myDriver.AddedNaturalGasGeneratorSpecification
        ' The new spec gets the same handlers the specs got at load. The driver's undo pack is
        ' pushed onto this form's stack, so the addition can be undone from here.
        Me.AddNaturalGasGeneratorSpecHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    '''<summary>Handles a cancellation of an addComponent of a natural gas generator spec.</summary>
    Private Sub myDriver_AddNaturalGasGeneratorSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec)) Handles myDriver.AddNaturalGasGeneratorSpecificationCanceled
        ' A cancelled add shows its reasons in MMAddFailed and pushes no undo pack; the indexer is
        ' set with False in its third argument, where a completed change passes True.
        Me.DisplayCancellationReasons(args, Me.MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub

    '''<summary>Handles the Removing of a natural gas Generator Spec from the Driver.</summary>
    ''' <remarks>Have to hook into underlying driver because the remove may take place from a different 
    ''' interface.  So if we hook into the add button in this form we would have to add logic to prevent data corruption.</remarks>
    Private Sub myDriver_RemovedNaturalGasGeneratorSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec)) Handles myDriver.RemovedNaturalGasGeneratorSpecification
        ' Handlers are detached from the removed spec, and the driver's undo pack is pushed so the
        ' removal can be undone.
        Me.RemoveNaturalGasGeneratorSpecHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    '''<summary>Handles the cancellation of a removing of a natural gas Generator Spec from the Driver.</summary>
    Private Sub myDriver_RemoveNaturalGasGeneratorSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of NaturalGasGeneratorSpec)) Handles myDriver.RemoveNaturalGasGeneratorSpecificationCanceled
        ' A cancelled removal shows its reasons in MMRemoveFailed, with no undo push.
        Me.DisplayCancellationReasons(args, Me.MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

#End Region

#End Region

#Region " Handle Populate Grid "

    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' The failure mode column is filled by the shared helper, which returns True when it
        ' supplied the value; all other unbound columns are computed here.
        If Not GetUnboundFailureModeCellValue(Of NaturalGasGeneratorSpec)(gridSpecs, e) Then
            'Fill in the unbound custom cells
            Dim siPervVals As Integer = gridSpecs.Cols("PerfVals").Index
            Dim siStartFailureMTTR As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index
            Dim siStartProbs As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index
            Dim siStartupTime As Integer = gridSpecs.Cols("StartupTimeCol").Index
            Dim gb As NaturalGasGeneratorSpec = gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(e.Row)
            ' Rows without a bound item, such as the new-row line, are left without a value.
            If Not gb Is Nothing Then
                If siPervVals = e.Col Then
                    ' Performance values are not summarized in the cell; they are only visible
                    ' through the drop-down editor.
                    e.Value = "Edit to See Values"
                ElseIf siStartFailureMTTR = e.Col Then
                    e.Value = gb.StartFailureMTTR
                ElseIf siStartProbs = e.Col Then
                    ' Start probabilities are shown as their string forms joined by ";", for
                    ' example two entries 0.9 and 0.95 display as "0.9;0.95".
                    e.Value = String.Join(";", gb.StartProbabilities)
                ElseIf siStartupTime = e.Col Then
                    ' StartupTime is kept in hours but shown in seconds: 0.01 hours displays as
                    ' 36.
                    e.Value = gb.StartupTime * 3600.0
                End If
            End If
        End If
    End Sub

    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Startup time is the only unbound column written back here; the other unbound columns are
        ' changed through their drop-down editors.
        If Me.gridSpecs.Cols("StartupTimeCol").Index = e.Col Then
            ' Inverse of the display conversion: entering 36 seconds stores 36 / 3600 = 0.01
            ' hours.
            Me.gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(e.Row).StartupTime = CType(e.Value, Double) / 3600.0
        End If
    End Sub

#End Region

#Region " Handle Drop Down Editing "

    Private Sub gridSpecs_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit
        ' SpecGridBeforeEdit handles the failure mode column with _fmEditor and returns True when
        ' it did; otherwise the matching editor is loaded with the row's spec before its drop-down
        ' opens.
        If Not SpecGridBeforeEdit(Of NaturalGasGeneratorSpec)(Me.gridSpecs, e, Me._fmEditor) Then
            Dim siPervVal As Integer = Me.gridSpecs.Cols("PerfVals").Index
            Dim siStartFailureMTTR As Integer = Me.gridSpecs.Cols("StartFailureMTTRCol").Index
            Dim siStartProbs As Integer = Me.gridSpecs.Cols("StartProbabilitiesCol").Index

            Dim gb As NaturalGasGeneratorSpec = Me.gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(e.Row)
            ' A row with no bound item is not blocked from editing, except in the start-MTTR
            ' column, so the new-row line can still start an entry.
            If gb Is Nothing Then
                e.Cancel = (siStartFailureMTTR = e.Col)
            ElseIf siPervVal = e.Col Then
                ' The performance editor works on the spec itself, so there is no write-back step
                ' in cddcPerfVals_DropDownClosed.
                Me._pvEditor.FossilGeneratorSpecification = gb
            ElseIf siStartFailureMTTR = e.Col Then
                ucDistEdit.Distribution = gb.StartFailureMTTR
            ElseIf siStartProbs = e.Col Then
                ucStartProbsEdit.FossilGeneratorSpec = gb
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other close handlers, this one does not check the current column. It recomputes
    ''' the cell through gridSpecs_GetUnboundValue and pushes that text into the control, so the
    ''' cell shows the edited start probabilities.
    ''' </summary>
    Private Sub cddcStartProbs_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcStartProbs.DropDownClosed
        Dim specRow As Integer = Me.gridSpecs.Row
        Dim specCol As Integer = Me.gridSpecs.Col
        Dim spec As NaturalGasGeneratorSpec = Me.gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(specRow)
        Dim gvea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(specRow, specCol, Nothing)
        Me.gridSpecs_GetUnboundValue(Me.gridSpecs, gvea)
        cddcStartProbs.Value = gvea.Value
    End Sub

    Private Sub cddcDistEdit_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed
        Dim specRow As Integer = Me.gridSpecs.Row
        Dim specCol As Integer = Me.gridSpecs.Col
        Dim spec As NaturalGasGeneratorSpec = Me.gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(specRow)
        ' The editor's pending input is committed first, so Distribution holds the user's latest
        ' edit before it is copied to the spec.
        Me.ucDistEdit.StoreInput()
        ' The distribution is written only when the current cell is the MTTR column.
        If specCol = Me.gridSpecs.Cols("StartFailureMTTRCol").Index Then spec.StartFailureMTTR = ucDistEdit.Distribution
        ' Set the same way the driver add and remove handlers set it after a change.
        Me(False, True, True, True) = True
        ' The cell text is then recomputed from the updated spec in the same way as for start
        ' probabilities.
        Dim gvea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(specRow, specCol, Nothing)
        Me.gridSpecs_GetUnboundValue(Me.gridSpecs, gvea)
        cddcDistEdit.Value = gvea.Value
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As System.Object, e As System.EventArgs) Handles cddcFailModes.DropDownOpened
        ' Focus moves into the failure mode editor as soon as its drop-down opens.
        Me._fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim specRow As Integer = Me.gridSpecs.Row
        Dim specCol As Integer = Me.gridSpecs.Col
        ' Only refreshes when the current cell is still the failure mode column, and the text
        ' comes from the shared failure mode helper through gridSpecs_GetUnboundValue.
        If specCol = Me.gridSpecs.Cols("FailModes").Index Then
            Dim gvea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(specRow, specCol, Nothing)
            Me.gridSpecs_GetUnboundValue(Me.gridSpecs, gvea)
            cddcFailModes.Value = gvea.Value
        End If
    End Sub

    ''' <summary>Puts value from performance edit form into the grid.</summary>
    Private Sub cddcPerfVals_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcPerfVals.DropDownClosed
        Dim specRow As Integer = Me.gridSpecs.Row
        Dim specCol As Integer = Me.gridSpecs.Col
        ' Refresh only; the placeholder text from gridSpecs_GetUnboundValue is put back into the
        ' cell.
        If specCol = Me.gridSpecs.Cols("PerfVals").Index Then
            Dim gvea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(specRow, specCol, Nothing)
            Me.gridSpecs_GetUnboundValue(Me.gridSpecs, gvea)
            cddcPerfVals.Value = gvea.Value
        End If
    End Sub

#End Region

#Region " Copy Down Support "

    Private Sub gridSpecs_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles gridSpecs.MouseMove

        ' With no button pressed, column tooltips come from NGGSPEC_PROP_DESC; a left-button drag
        ' starting in column 0 begins drag-and-drop of the current row's spec.
        If e.Button = MouseButtons.None Then
            C1Common.UtilFuncs.HandleAllToolTip(gridSpecs, NGGSPEC_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = MouseButtons.Left Then
            Dim snIndx As Integer = gridSpecs.HitTest(e.X, e.Y).Column
            If snIndx = 0 Then
                Dim s As NaturalGasGeneratorSpec = gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(gridSpecs.Row)
                If Not s Is Nothing Then
                    ' The drag payload wraps the spec with its StringID under the "DropNode"
                    ' format and allows copy or link.
                    Dim r As NaturalGasGeneratorDropRep = New NaturalGasGeneratorDropRep(s.StringID, s)
                    gridSpecs.DoDragDrop(New DataObject("DropNode", r), DragDropEffects.Copy Or DragDropEffects.Link)
                End If
            End If
        End If
    End Sub

    ''' <summary>Helper function to perform copy down in the grid.</summary>
    ''' <typeparam name="ValT">The value type to copy.</typeparam>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of NaturalGasGeneratorSpec, ValT), ByVal specSet As Action(Of NaturalGasGeneratorSpec, ValT))
        ' Passes the current row's spec as the source, the driver's shared list, the grid
        ' selection and the target column to the shared copy-down helper, with valGet reading the
        ' source value and specSet writing it.
        UtilFuncs.DoCopyDown(Of NaturalGasGeneratorSpec, ValT)( _
            Me.gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(Me.gridSpecs.Row), _
            Driver.INSTANCE.NaturalGasGeneratorSpecifications, _
            Me.gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As System.EventArgs) Handles cmsItemCopyDown.Click
        ' Copies the selected columns from the current row's spec to every spec after it in the
        ' driver's list.
        Dim rbi As NaturalGasGeneratorSpec = Me.gridSpecs.GetBoundRowItem(Of NaturalGasGeneratorSpec)(Me.gridSpecs.Row)
        If Not rbi Is Nothing Then
            Dim cr As C1.Win.C1FlexGrid.CellRange = Me.gridSpecs.Selection
            Dim cSi As Integer = Me.gridSpecs.Cols("Capacity").Index
            Dim stupTiSi As Integer = Me.gridSpecs.Cols("StartupTimeCol").Index
            Dim stMTTRSi As Integer = Me.gridSpecs.Cols("StartFailureMTTRCol").Index
            Dim rhrSi As Integer = Me.gridSpecs.Cols("RecoverableHeatRate").Index
            Dim OMSi As Integer = Me.gridSpecs.Cols("OperationalCost").Index
            Dim prSi As Integer = Me.gridSpecs.Cols("Cost").Index
            Dim mSi As Integer = Me.gridSpecs.Cols("Weight").Index
            Dim vSi As Integer = Me.gridSpecs.Cols("Volume").Index
            Dim nSi As Integer = Me.gridSpecs.Cols("Notes").Index
            Dim pvci As Integer = Me.gridSpecs.Cols("PerfVals").Index
            Dim fmci As Integer = Me.gridSpecs.Cols("FailModes").Index
            Dim spSi As Integer = Me.gridSpecs.Cols("StartProbabilitiesCol").Index
            Dim rViSi As Integer = Me.gridSpecs.Cols("RealVoltage").Index
            Dim rVArViSi As Integer = Me.gridSpecs.Cols("ReactiveVoltage").Index
            Dim lst As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, NaturalGasGeneratorSpec) = Driver.INSTANCE.NaturalGasGeneratorSpecifications
            ' Specs are targeted by list position, not by grid row: with the source at index 2 in
            ' a list of 5, indexes 3 and 4 receive the values.
            Dim si As Integer = lst.IndexOf(rbi)
            ' One Sequential undo pack gathers every property change and is pushed once at the
            ' end, so the whole copy-down undoes in a single step.
            Dim undoP As New Common.Undoing.UndoPack("Copy all selected items from " + rbi.GetTypeAndIDString() + " down to all natural gas generator specifications below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)
            DoCopyDown(cSi, si, Function(spec As NaturalGasGeneratorSpec) spec.Capacity, Sub(spec As NaturalGasGeneratorSpec, val As Double) spec.Capacity(undoP) = val)
            DoCopyDown(stupTiSi, si, Function(spec As NaturalGasGeneratorSpec) spec.StartupTime, Sub(spec As NaturalGasGeneratorSpec, val As Double) spec.StartupTime(undoP) = val)
            DoCopyDown(rhrSi, si, Function(spec As NaturalGasGeneratorSpec) spec.RecoverableHeatRate, Sub(spec As NaturalGasGeneratorSpec, val As Double) spec.RecoverableHeatRate(undoP) = val)
            DoCopyDown(stMTTRSi, si, Function(spec As NaturalGasGeneratorSpec) spec.StartFailureMTTR, Sub(spec As NaturalGasGeneratorSpec, val As Common.Distributions.IDistribution) spec.StartFailureMTTR(undoP) = val)
            ' Equivalent to c1 <= spSi <= c2, so the start probabilities column must lie within
            ' the selection; for example, c1 = 3, c2 = 6 and spSi = 5 copies them.
            If Not (cr.c1 > spSi OrElse cr.c2 < spSi) Then
                For i As Integer = si + 1 To lst.Count - 1
                    ' Start probabilities and, below, performance values are copied with the
                    ' FossilGeneratorSpec Take methods, not through DoCopyDown.
                    CType(lst(i), FossilGeneratorSpec).TakeStartProbabilities(rbi, undoP)
                Next
            End If
            ' Same column-range test as for start probabilities, applied to the performance values
            ' column.
            If Not (cr.c1 > pvci OrElse cr.c2 < pvci) Then
                For i As Integer = si + 1 To lst.Count - 1
                    CType(lst(i), FossilGeneratorSpec).TakeAllPerformanceValues(rbi, undoP)
                Next
            End If
            DoCopyDown(OMSi, si, Function(spec As NaturalGasGeneratorSpec) spec.OperationalCost, Sub(spec As NaturalGasGeneratorSpec, val As Decimal) spec.OperationalCost(undoP) = val)
            DoCopyDown(prSi, si, Function(spec As NaturalGasGeneratorSpec) spec.Cost, Sub(spec As NaturalGasGeneratorSpec, val As Decimal) spec.Cost(undoP) = val)
            DoCopyDown(mSi, si, Function(spec As NaturalGasGeneratorSpec) spec.Weight, Sub(spec As NaturalGasGeneratorSpec, val As Double) spec.Weight(undoP) = val)
            DoCopyDown(vSi, si, Function(spec As NaturalGasGeneratorSpec) spec.Volume, Sub(spec As NaturalGasGeneratorSpec, val As Double) spec.Volume(undoP) = val)
            DoCopyDown(nSi, si, Function(spec As NaturalGasGeneratorSpec) spec.Notes, Sub(spec As NaturalGasGeneratorSpec, val As String) spec.Notes(undoP) = val)
            DoCopyDown(rViSi, si, Function(spec As NaturalGasGeneratorSpec) spec.RealVoltage, Sub(spec As NaturalGasGeneratorSpec, val As Double) spec.RealVoltage(undoP) = val)
            DoCopyDown(rVArViSi, si, Function(spec As NaturalGasGeneratorSpec) spec.ReactiveVoltage, Sub(spec As NaturalGasGeneratorSpec, val As Double) spec.ReactiveVoltage(undoP) = val)
            ' Failure modes are copied through CopyFailureModesDown, using the same column-range
            ' test.
            If Not (cr.c1 > fmci OrElse cr.c2 < fmci) Then
                CopyFailureModesDown(lst, si, True, undoP)
            End If
            UndoStack.Push(undoP)
        End If
    End Sub

    Private Sub tsbGenerateSpecs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbGenerateSpecs.Click
        ' The generator runs only when the dialog returns OK, and the dialog is disposed in either
        ' case.
        Dim newMF As New frmGenerateSpecs(Of NaturalGasGeneratorSpecGenerator, ucGeneratorSpecGenerator)
        If newMF.ShowDialog() = DialogResult.OK Then newMF.SpecificationGenerator.Generate()
        newMF.Dispose()
    End Sub

    Private Sub me_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Only sets a flag; OnApplicationIdle makes the tool strip visible and places it.
        _needGenBtn = True
    End Sub

    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        ' Hides the tool strip and moves it back into tspTop at once, the reverse of the idle-time
        ' placement.
        Me.tsGenerator.Visible = False
        Me.tsGenerator.Parent = Me.tspTop
    End Sub

#End Region

#Region " CMS Opening "

    Private Sub cmsSpecs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        ' Copy-down also requires the selection to reach past the StringID column, so a selection
        ' ending at or before that column cannot copy down.
        Dim doCopyDown As Boolean = CheckShouldCopyDown(Me, Me.gridSpecs)
        If doCopyDown Then
            doCopyDown = Me.gridSpecs.Selection.c2 > Me.gridSpecs.Cols("StringID").Index
        End If
        ' The reset item needs at least one selected row.
        Dim showResetPerf As Boolean = Me.gridSpecs.SelectedRows(False).Count > 0
        ' The menu opens only when at least one of its two actions applies.
        e.Cancel = Not doCopyDown AndAlso Not showResetPerf
        If Not e.Cancel Then
            ' All three items are shown first and then hidden as needed, so the separator appears
            ' only when both copy-down and reset are offered.
            Me.cmsItemCopyDown.Visible = True
            Me.tsMenuSepCopyReset.Visible = True
            Me.tsMenuItemResetPerf.Visible = True
            If Not doCopyDown Then
                Me.cmsItemCopyDown.Visible = False
                Me.tsMenuSepCopyReset.Visible = False
            End If
            If Not showResetPerf Then
                Me.tsMenuSepCopyReset.Visible = False
                Me.tsMenuItemResetPerf.Visible = False
            End If
        End If
    End Sub

#End Region

#End Region

#Region " Static "

#Region " Shared Fields "

    ''' <summary>
    ''' These message managers are shared fields, so every open instance of this form uses the same
    ''' objects and whatever they keep between showings, such as LastResponse.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As Common.Logging.GUI.LogMessageManager = New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 125),
                                                                                          Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As Common.Logging.GUI.LogMessageManager = New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 125),
                                                                                           Nothing, "", "", -1, True, False, "Addition Failed")
    ''' <summary>
    ''' The YES_NO managers back the confirmations whose LastResponse the handlers above check; the
    ''' OK ones only report failures.
    ''' </summary>
    Protected Shared ReadOnly MMChangePerfPropsOnCapChng As Common.Logging.GUI.LogMessageManager = New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.YES_NO, New System.Drawing.Size(500, 125),
                                                                                           Nothing, "", "", -1, True, False, "Capacity Changed")
    Protected Shared ReadOnly MMResetAllPerfProps As Common.Logging.GUI.LogMessageManager = New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.YES_NO, New System.Drawing.Size(500, 125),
                                                                                           Nothing, "", "", -1, True, False, "Performance Property Reset")

    ''' <summary>
    ''' A shared, never-filled list that RebindGrid receives as its empty source on load and as the
    ''' bound list on close, which detaches the grid from the driver's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_NGGSPEC_SRC As UIDObservableKeyedBindingList(Of NaturalGasGeneratorSpec) = New UIDObservableKeyedBindingList(Of NaturalGasGeneratorSpec)

    ''' <summary>
    ''' Tooltip text keyed by grid column name; the shared constructor adds the common
    ''' specification, voltage and failure mode descriptions to this dictionary.
    ''' </summary>
    Private Shared ReadOnly NGGSPEC_PROP_DESC As Common.Collections.IDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String) From {
        {"Capacity", "The maximum amount of power the natural gas generator can supply (kW)."},
        {"PerfVals", "The fuel use and efficiency characteristics of this generator."},
        {"StartupTimeCol", FossilGeneratorSpec.StartupTimeDescription + " (sec)"},
        {"RecoverableHeatRate", FossilGeneratorSpec.RecoverableHeatRateDescription},
        {"StartProbabilitiesCol", "The probability of successful startup for this generator on the first and subsequent attempts."},
        {"StartFailureMTTRCol", "The mean time to repair for a generator that fails to start."}}

    ''' <summary>
    ''' Runs once before the type is first used, so the dictionary is complete before any tooltip
    ''' lookup.
    ''' </summary>
    Shared Sub New()
        AddSpecificationColumnDescriptions(NGGSPEC_PROP_DESC, "natural gas generator")
        AddVoltageColumnDescriptions(NGGSPEC_PROP_DESC, "natural gas generator", Nothing)
        AddSpecificationFailureModeColumnDescription(NGGSPEC_PROP_DESC, "natural gas generator", "FailModes")
    End Sub

#End Region

#End Region

#Region " Instance "

#Region " Constructors "

    Public Sub New(ByVal parent As Form)

        MyBase.New(parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)

        MyBase.New(parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Nested Classes "

    ''' <summary>
    ''' Checks for both the grid's row error marks and wizard entries: error tests go through
    ''' TestSpecNoFailModes, task tests check notes for to-dos, and Test is used per row by
    ''' UpdateRowErrorIndicators.
    ''' </summary>
    Private Class MyDataTester

        Inherits DataTester

        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            ' Error test against the driver singleton; the wizard manager argument is not used.
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal drv As Driver) As Common.Logging.Log

            ' Checks the driver's spec list against the "gridSpecs" grid, running
            ' TestSpecNoFailModes on each spec and passing the "FailModes" column name.
            Return DataTester.ErrorTestUnreliables(entry, drv.NaturalGasGeneratorSpecifications, "gridSpecs", _
                                                   AddressOf TestSpecNoFailModes, Nothing, "FailModes")

        End Function

        Protected Shared Function TestSpecNoFailModes(ByVal spec As NaturalGasGeneratorSpec) As Common.Logging.Log

            ' Each check adds its findings to the same log, so one call reports every problem
            ' found in the spec.
            Dim res As Common.Logging.Log = DataTester.ErrorTestSpecification(spec, Nothing)
            spec.CheckCapacity(res)
            spec.CheckHasFailureModes(res)
            spec.CheckEfficiencyValues(res)
            spec.CheckFuelUseValues(res)
            spec.CheckStartFailureMTTR(res)
            spec.CheckStartProbabilities(res)
            spec.CheckHasStartProbabilities(res)

            Return res
        End Function

        Public Shared Function Test(ByVal l As NaturalGasGeneratorSpec) As Common.Logging.Log

            ' Row error test used by UpdateRowErrorIndicators.
            Return l.VerifyUsability(Nothing)

        End Function

        Public Overloads Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry) As Common.Logging.Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal drv As Driver) As Common.Logging.Log
            ' Task counterpart of ErrorTest, with the same grid and "FailModes" column names but
            ' no per-spec test.
            Return DataTester.TaskTestUnreliables(entry, drv.NaturalGasGeneratorSpecifications, "gridSpecs", _
                                                  Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(ByVal l As NaturalGasGeneratorSpec) As Common.Logging.Log
            ' Task check for a single spec: looks for to-do markers in its notes.
            Return l.CheckNotesForToDos(Nothing, True)
        End Function

    End Class

#End Region

#Region " Instance Fields "

    ''' <summary>
    ''' Starts as the driver singleton so the Handles myDriver.* clauses are wired from
    ''' construction; OnFormClosed sets it to Nothing.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE
    ''' <summary>
    ''' Carries the undoable sort from gridSpecs_BeforeSort to gridSpecs_AfterSort.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of NaturalGasGeneratorSpec)
    ''' <summary>
    ''' These editor forms are created once per form instance, reused for every row through
    ''' BeforeEdit, and closed in OnFormClosed.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _pvEditor As New ucEditGenPerfVals
    Private WithEvents ucDistEdit As New ucEditDistribution
    Private WithEvents ucStartProbsEdit As New ucEditStartProbs
    ''' <summary>
    ''' Created in OnLoad and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As Common.Entities.GUI.FlexGridNoteEditorTie

#End Region

#End Region

End Class
