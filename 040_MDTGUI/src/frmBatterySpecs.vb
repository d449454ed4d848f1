' Shows the driver's battery specifications in an editable grid and highlights the rows whose
' specifications are used by batteries on buses or bus design options. On load the grid is bound
' and custom drop-down editors are attached. Handlers are then added to every specification and
' along a chain from microgrid to bus or design option to battery, so that any specification
' change on a battery recomputes the highlighting; closing removes them in the same shape. Driver
' add and remove events mark unsaved changes and push undo packs. Keyboard copy, paste and delete,
' undoable sorting and a single-undo copy-down act on the grid, and a nested tester supplies row
' and task validation.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common
Imports C1Common.FlexGrid.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Threading
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports System.ComponentModel
Imports Common.Logging.GUI
Imports DRANONO.GUI.Controls

Public Class frmBatterySpecs

#Region "Private Variables"

    ''' <summary>
    ''' Passed to DisplayCancellationReasons when the driver cancels a removal; being Shared, one
    ''' instance serves every open form of this type.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary>
    ''' Same role as MMRemoveFailed, but for cancelled additions.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    '''' <summary>
    '''' An empty starting source for the spec grid.
    '''' </summary>
    Private Shared ReadOnly EMPTY_BSPEC_SRC As New UIDObservableKeyedBindingList(Of BatterySpec)
    ''' <summary>
    ''' The driver containing these specifications
    ''' </summary>
    Protected WithEvents myDriver As Driver
    ''' <summary>
    ''' Sorting undo for the specification grid
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of BatterySpec)
    ''' <summary>
    ''' the drop down for editing failure mode collections
    ''' </summary>
    Private ReadOnly _fmEditor As ucEditFailureModes
    ''' <summary>
    ''' Drop down for editing the regime of efficiency values
    ''' </summary>
    Private ReadOnly _bEffEditor As ucEditBatEffVals

    ''' <summary>
    ''' Created in OnLoad rather than the constructor, so it stays Nothing until the form loads; it
    ''' is closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Whether or not we need to make the generate button appear again
    ''' </summary>
    Private _needGenBtn As Boolean

#End Region 'Private Variables

    ''' <summary>
    ''' The base indicators are updated first and the row errors are merged into the same log, so
    ''' the returned log carries both.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

#Region "Form Initialization/Closing"

    ''' <summary>
    ''' Order matters: the grid is bound before highlighting so the rows exist, and handlers are
    ''' added before highlighting so later battery or specification changes keep it current.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        'Add some information to the grids
        DefaultInitializeGrid(gridSpecs, True, True)
        ' Binds the grid to the driver's live specification collection with list_SortApplied as
        ' the sort callback; OnFormClosed rebinds with the same callback to detach.
        RebindGrid(gridSpecs, myDriver.BatterySpecifications, EMPTY_BSPEC_SRC, AddressOf list_SortApplied)

        'Editor for failure modes!
        cddcFailModes.DropDownForm = _fmEditor
        ' Both editor columns are looked up by name, so "FailModes" and "EfficienciesCol" must
        ' exist in the grid layout, as must every other column name used in this form.
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        'Editor for efficiency
        cddcEffVals.DropDownForm = _bEffEditor
        gridSpecs.Cols("EfficienciesCol").Editor = cddcEffVals

        'Now actually make sure the failures are correctly highlighted
        AddAllBatterySpecHandlers()
        ' Uses Driver.INSTANCE's site rather than myDriver; both are the same object while the
        ' form is open.
        AddAllMicrogridHandlers()

        'Binder for the notes column
        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        'Now highlight all rows shown present on the screen
        HighlightAllUsedSpecRows()

        ' The two voltage columns get merged headers and shared cell formatting.
        MergeDownAllHeaderCells(gridSpecs, {"RealVoltage", "ReactiveVoltage"})
        MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
    End Sub

    ''' <summary>
    ''' Undoes OnLoad in roughly reverse order.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' The tool strip may have been moved onto the parent application form by
        ' OnApplicationIdle, so it is returned to this form before teardown.
        tsGenerator.Parent = TopToolStripPanel

        'Remove all old binding info
        RebindGrid(gridSpecs, EMPTY_BSPEC_SRC, EMPTY_BSPEC_SRC, AddressOf list_SortApplied)
        RemoveAllBatterySpecHandlers()
        RemoveAllMicrogridHandlers()
        ' Must come after RemoveAllBatterySpecHandlers, which does nothing when myDriver is
        ' Nothing; because myDriver is WithEvents, setting it to Nothing also unhooks every
        ' Handles myDriver handler.
        myDriver = Nothing

        'Close the editors
        _fmEditor.Close()
        _bEffEditor.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Adds clearing of the grid's row errors to the base behaviour.
        ClearRowErrors(gridSpecs, True, False)
    End Sub

    ''' <summary>
    ''' Adds the handlers to all battery specifications in the driver
    ''' </summary>
    Protected Sub AddAllBatterySpecHandlers()
        ' Does nothing without a driver; every specification gets the handlers that
        ' RemoveAllBatterySpecHandlers later removes.
        If myDriver IsNot Nothing Then ExecuteForEach(myDriver.BatterySpecifications,
                                                      Sub(b) AddBatterySpecHandlers(b), 500)
    End Sub

    ''' <summary>
    ''' Adds all event listeners for the given battery spec
    ''' </summary>
    ''' <param name="spec">specification to listen to</param>
    Protected Overridable Sub AddBatterySpecHandlers(spec As BatterySpec)
        ' Null specifications are skipped. Each subscription here must be mirrored in
        ' RemoveBatterySpecHandlers, including in overrides, or handlers stay attached after
        ' close.
        If spec Is Nothing Then Return
        AddUnreliableHandlers(spec)
        AddAllAffiliatedValueEvents(spec, Me)
    End Sub


    ''' <summary>
    ''' Removes the handlers to all battery specifications in the driver
    ''' </summary>
    Protected Sub RemoveAllBatterySpecHandlers()
        If myDriver IsNot Nothing Then ExecuteForEach(myDriver.BatterySpecifications,
                                                      Sub(b) RemoveBatterySpecHandlers(b), 500)
    End Sub

    ''' <summary>
    ''' Removes all event listeners for the given battery spec
    ''' </summary>
    ''' <param name="spec">specification to remove listeners from</param>
    Protected Overridable Sub RemoveBatterySpecHandlers(spec As BatterySpec)
        ' Mirrors AddBatterySpecHandlers step for step.
        If spec Is Nothing Then Return
        RemoveUnreliableHandlers(spec)
        RemoveAllAffiliatedValueEvents(spec, Me)
    End Sub

#End Region 'Form Initialization/Closing

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Ends any cell edit in progress once the undo has been applied.
        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Same as after undo: ends any cell edit in progress once the redo is applied.
        gridSpecs.FinishEditing()
    End Sub

    ''' <summary>
    ''' Works with me_Activated, which only sets _needGenBtn; placing the tool strip here waits
    ''' until the activation has finished.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)
        'Place the generator at the form's level if the form was recently activated
        If _needGenBtn Then
            tsGenerator.Visible = True
            PlaceToolStripRightMost(tsGenerator, ParentAppForm)
            ' Cleared so the placement happens once per activation and not on every idle tick.
            _needGenBtn = False
        End If
    End Sub

#Region "Subscriptions"

    ''' <summary>
    ''' Rebuilds the whole set of specifications referenced by batteries on buses and bus design
    ''' options, then marks those rows with the "Highlight" style. It runs at load and again for
    ''' every battery specification event.
    ''' </summary>
    Private Sub HighlightAllUsedSpecRows()
        Dim used = FindAllUsedBusItemSpecifications(Of BatterySpec, Battery)(Function(b) b.Batteries, Function(bo) bo.Batteries)
        HighlightAllItemRows(gridSpecs, used, "Highlight")
    End Sub


    ''' <summary>
    ''' Subscribes every existing bus and design option of each microgrid, and hooks the added and
    ''' removed events so later ones are wired or unwired as they appear.
    ''' </summary>
    Private Sub AddAllMicrogridHandlers()
        For Each m In Driver.INSTANCE.Site.Microgrids
            For Each b In m.Busses
                AddBusHandlers(b)
            Next
            AddHandler m.AddedBus, AddressOf mg_AddedBus
            AddHandler m.RemovedBus, AddressOf mg_RemovedBus


            For Each mdo In m.DesignOptions
                AddDesignOptionHandlers(mdo)
            Next
            AddHandler m.AddedDesignOption, AddressOf mg_AddedDesignOption
            AddHandler m.RemovedDesignOption, AddressOf mg_RemovedDesignOption
        Next
    End Sub

    ''' <summary>
    ''' Exact mirror of AddAllMicrogridHandlers.
    ''' </summary>
    Private Sub RemoveAllMicrogridHandlers()
        For Each m In Driver.INSTANCE.Site.Microgrids
            For Each b In m.Busses
                RemoveBusHandlers(b)
            Next
            RemoveHandler m.AddedBus, AddressOf mg_AddedBus
            RemoveHandler m.RemovedBus, AddressOf mg_RemovedBus

            For Each mdo In m.DesignOptions
                RemoveDesignOptionHandlers(mdo)
            Next
            RemoveHandler m.AddedDesignOption, AddressOf mg_AddedDesignOption
            RemoveHandler m.RemovedDesignOption, AddressOf mg_RemovedDesignOption
        Next
    End Sub

    ''' <summary>
    ''' Existing batteries are hooked now, and the AddedBattery and RemovedBattery events keep later
    ''' batteries in step.
    ''' </summary>
    Private Sub AddBusHandlers(b As Bus)
        For Each battery In b.Batteries
            AddBatteryHandlers(battery)
        Next
        AddHandler b.AddedBattery, AddressOf entity_AddedBattery
        AddHandler b.RemovedBattery, AddressOf entity_RemovedBattery
    End Sub
    Private Sub RemoveBusHandlers(b As Bus)
        For Each battery In b.Batteries
            RemoveBatteryHandlers(battery)
        Next
        RemoveHandler b.AddedBattery, AddressOf entity_AddedBattery
        RemoveHandler b.RemovedBattery, AddressOf entity_RemovedBattery
    End Sub

    ''' <summary>
    ''' Hooks each bus option of the design option in the same way as a bus.
    ''' </summary>
    Private Sub AddDesignOptionHandlers(mdo As MicrogridDesignOption)
        For Each b In mdo.BusOptions
            AddBusDesignOptionHandlers(b)
        Next
    End Sub
    Private Sub RemoveDesignOptionHandlers(mdo As MicrogridDesignOption)
        For Each b In mdo.BusOptions
            RemoveBusDesignOptionHandlers(b)
        Next
    End Sub
    ''' <summary>
    ''' Same as AddBusHandlers, but for a bus design option's batteries.
    ''' </summary>
    Private Sub AddBusDesignOptionHandlers(bo As BusDesignOption)
        For Each battery In bo.Batteries
            AddBatteryHandlers(battery)
        Next
        AddHandler bo.AddedBattery, AddressOf entity_AddedBattery
        AddHandler bo.RemovedBattery, AddressOf entity_RemovedBattery
    End Sub
    Private Sub RemoveBusDesignOptionHandlers(bo As BusDesignOption)
        For Each battery In bo.Batteries
            RemoveBatteryHandlers(battery)
        Next
        RemoveHandler bo.AddedBattery, AddressOf entity_AddedBattery
        RemoveHandler bo.RemovedBattery, AddressOf entity_RemovedBattery
    End Sub

    ''' <summary>
    ''' Adding, removing or changing the baseline specification on a battery all lead to a full
    ''' re-highlight.
    ''' </summary>
    Private Sub AddBatteryHandlers(bat As Battery)
        AddHandler bat.AddedSpecification, AddressOf evt_UpdateAllUsedSpecRows
        AddHandler bat.RemovedSpecification, AddressOf evt_UpdateAllUsedSpecRows
        AddHandler bat.ChangedBaselineSpecification, AddressOf evt_UpdateAllUsedSpecRows
    End Sub
    Private Sub RemoveBatteryHandlers(bat As Battery)
        RemoveHandler bat.AddedSpecification, AddressOf evt_UpdateAllUsedSpecRows
        RemoveHandler bat.RemovedSpecification, AddressOf evt_UpdateAllUsedSpecRows
        RemoveHandler bat.ChangedBaselineSpecification, AddressOf evt_UpdateAllUsedSpecRows

    End Sub


    ''' <summary>
    ''' Each microgrid event forwards its item to the matching add or remove routine, so the
    ''' subscriptions follow the model as it changes.
    ''' </summary>
    Private Sub mg_AddedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus))
        AddBusHandlers(args.Item)
    End Sub
    Private Sub mg_RemovedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus))
        RemoveBusHandlers(args.Item)
    End Sub
    Private Sub mg_AddedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption))
        AddDesignOptionHandlers(args.Item)
    End Sub
    Private Sub mg_RemovedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption))
        RemoveDesignOptionHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' The sender is typed Object because both Bus and BusDesignOption raise this event.
    ''' </summary>
    Private Sub entity_AddedBattery(sender As Object, args As ModifiedListWithUndoEventArgs(Of Battery))
        AddBatteryHandlers(args.Item)
    End Sub
    Private Sub entity_RemovedBattery(sender As Object, args As ModifiedListWithUndoEventArgs(Of Battery))
        RemoveBatteryHandlers(args.Item)
    End Sub

    ''' <summary>
    ''' Signature fits all three battery specification events, which share this handler.
    ''' </summary>
    Private Sub evt_UpdateAllUsedSpecRows(sender As Object, args As EventArgs)
        HighlightAllUsedSpecRows()
    End Sub

#End Region 'Subscriptions

#Region "Specifications Grid Events"

    ''' <summary>
    ''' Ctrl+C copies the selected bound specifications; Ctrl+V pastes into the driver's collection
    ''' and reports problems through MMPasteErrors; Delete removes the selected specifications, and
    ''' the "FailModes" column is also named to the delete helper. Handled stops the grid's own
    ''' processing of the key.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        Dim isCtrl As Boolean = e.Control
        Dim bspecCol As IKeyedCollectionWithUndo(Of Guid, BatterySpec) = myDriver.BatterySpecifications

        If isCtrl AndAlso e.KeyCode = Keys.C Then
            Dim arc = GetSelectedBoundRowItems(Of BatterySpec)(gridSpecs, True)
            ' If no bound rows are selected, Handled stays False, so the grid's own copy still
            ' runs.
            If arc.Count > 0 Then
                CopyItemsToClipboard(arc, "Archive", Nothing, Nothing)
                e.Handled = True
            End If

        ElseIf isCtrl AndAlso e.KeyCode = Keys.V Then
            PasteItemsFromClipboard(bspecCol, gridSpecs, True, "Battery Specifications", "", MMPasteErrors)
            e.Handled = True

        ElseIf e.KeyCode = Keys.Delete Then
            OnDeleteFromUnreliableGrid(gridSpecs, bspecCol, "Battery Specification", "", Nothing, "FailModes")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' BeforeGridSort and AfterGridSort work as a pair around each sort on _specSortUndo, with the
    ''' column caption as the undo description.
    ''' </summary>
    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
        BeforeGridSort(gridSpecs, _specSortUndo, "battery specification", gridSpecs.Cols(e.Col).Caption)
    End Sub
    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Callers may omit errLog, so it goes through ValidateLog before Merge is called on it.
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Row errors come from MyDataTester.Test, that is from each specification's
        ' VerifyUsability.
        Return errLog.Merge(UpdateRowErrors(Of BatterySpec)(gridSpecs, AddressOf MyDataTester.Test, True, False))
    End Function

    ''' <summary>
    ''' Runs after the driver has actually added a specification: the new spec gets handlers, the
    ''' form is flagged as changed, and the driver's undo pack is pushed so the add can be undone.
    ''' </summary>
    Private Sub myDriver_AddedBatterySpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of BatterySpec)) Handles myDriver.AddedBatterySpecification
        'Add event handlers for this spec
        AddBatterySpecHandlers(args.Item)

        'Indicate there are unsaved changes
        Me(False, True, True, True) = True

        'Make sure it can be undone
        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Nothing was added, so no handlers are attached and no undo is pushed; the reasons are shown
    ''' with MMAddFailed.
    ''' </summary>
    Private Sub myDriver_AddBatterySpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of BatterySpec)) Handles myDriver.AddBatterySpecificationCanceled
        'Notify the user the specification couldn't be added (stop edit is already being executed)
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' Mirror of the added case: handlers are removed and the removal's undo pack is pushed.
    ''' </summary>
    Private Sub myDriver_RemovedBatterySpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of BatterySpec)) Handles myDriver.RemovedBatterySpecification
        'Remove the event handlers for this spec
        RemoveBatterySpecHandlers(args.Item)

        'Indicate there are unsaved changes
        Me(False, True, True, True) = True

        'Make sure it can be undone
        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Nothing was removed; the reasons are shown with MMRemoveFailed and no undo is pushed.
    ''' </summary>
    Private Sub myDriver_RemoveBatterySpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of BatterySpec)) Handles myDriver.RemoveBatterySpecificationCanceled
        'Notify the user the specification couldn't be removed (stop edit is already being executed)
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub


    ''' <summary>
    ''' Unbound value for the merged columns
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' The failure-mode helper runs first. If it did not supply the value, only the efficiency
        ' column gets text, a fixed placeholder, and rows with no bound specification are left
        ' blank.
        If Not GetUnboundFailureModeCellValue(Of BatterySpec)(gridSpecs, e) Then
            Dim effCol = gridSpecs.Cols("EfficienciesCol").Index
            Dim item = GetBoundRowItem(Of BatterySpec)(gridSpecs, e.Row)
            If item Is Nothing Then Return

            If effCol = e.Col Then
                e.Value = "Edit to See Values"
            End If
        End If
    End Sub

    Private Sub gridSpecs_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridSpecs.BeforeEdit
        ' The failure-mode editor is prepared by SpecGridBeforeEdit. Otherwise, for the efficiency
        ' column, the row's specification is handed to the efficiency editor before its drop-down
        ' opens.
        If Not SpecGridBeforeEdit(Of BatterySpec)(gridSpecs, e, _fmEditor) Then
            Dim effCol = gridSpecs.Cols("EfficienciesCol").Index
            Dim item = GetBoundRowItem(Of BatterySpec)(gridSpecs, e.Row)
            If item Is Nothing Then
                ' A row with no bound specification leaves the edit allowed, and no editor is
                ' given a specification.
                e.Cancel = False
                Return
            End If

            If effCol = e.Col Then
                _bEffEditor.BatterySpecification = item
                Return
            End If
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        ' Gives the failure-mode editor keyboard focus as soon as its drop-down shows.
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' After the drop-down closes, the cell text is recomputed by running gridSpecs_GetUnboundValue
    ''' on a synthetic event for the current cell, so the shown value matches the edited modes.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        'Need to update the specific cell text to reflect the drop down changes
        Dim r = gridSpecs.Row
        Dim c = gridSpecs.Col
        Dim failModes = gridSpecs.Cols("FailModes").Index
        ' Only applies when the current column is the failure-mode column; other columns are left
        ' as they are.
        If c = failModes Then
            Dim the_args As New UnboundValueEventArgs(r, c, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, the_args)
            cddcFailModes.Value = the_args.Value
        End If
    End Sub

    ''' <summary>
    ''' Same refresh as for failure modes. Here the local failModes holds the efficiency column's
    ''' index, and the resulting value is the placeholder text.
    ''' </summary>
    Private Sub cddcEffVals_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcEffVals.DropDownClosed
        Dim r = gridSpecs.Row
        Dim c = gridSpecs.Col
        Dim failModes = gridSpecs.Cols("EfficienciesCol").Index
        If c = failModes Then
            Dim the_args As New UnboundValueEventArgs(r, c, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, the_args)
            cddcEffVals.Value = the_args.Value
        End If
    End Sub

    ''' <summary>
    ''' Tooltip text keyed by column name. The shared constructor adds further entries before any
    ''' form uses it.
    ''' </summary>
    Private Shared ReadOnly BATSPEC_PROP_DESC As Common.Collections.IDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String) From {
        {"MaxChargeRate", "The maximum power that can be absorbed by the battery (kW)."},
        {"MaxDischargeRate", "The maximum power that can be supplied by the battery (kW)."},
        {"EnergyCapacity", "The total amount of energy the battery can hold (kWh)."},
        {"EfficienciesCol", "The charging and discharging efficiency values of this battery (%) " &
                    "(i.e. for every kWh sent to the battery, what percentage is stored and returned vs. lost to heat)"},
        {"MinStateOfCharge", "The minimum state of charge that this battery can be drained to (%)."},
        {"MaxStateOfCharge", "The maximum state of charge that this battery can be charged to (%)."},
        {"DesiredStateOfCharge", "The desired state of charge of this battery (%)."}
    }

    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove
        ' With no button down, hovering shows the column's description from BATSPEC_PROP_DESC.
        If e.Button = Nothing Then
            HandleAllToolTip(gridSpecs, BATSPEC_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = MouseButtons.Left Then
            ' A left-button drag that starts in column 0 drags the specification of the grid's
            ' current row as a BatteryDropRep under the "DropNode" format, allowing copy or link.
            Dim hit = gridSpecs.HitTest(e.X, e.Y)
            If hit.Column = 0 Then
                Dim item = GetBoundRowItem(Of BatterySpec)(gridSpecs, gridSpecs.Row)
                If item Is Nothing Then
                    Return
                End If
                Dim bDropRep As New BatteryDropRep(item.StringID, item)
                gridSpecs.DoDragDrop(New DataObject("DropNode", bDropRep), DragDropEffects.Copy Or DragDropEffects.Link)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fixes the current row's specification, the driver's specification list and the grid
    ''' selection, so each call in cmsItemCopyDown_Click only names a column, the source index, and
    ''' how to read and write that property.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of BatterySpec, ValT), specSet As Action(Of BatterySpec, ValT))
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of BatterySpec)(gridSpecs, gridSpecs.Row), Driver.INSTANCE.BatterySpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the selected columns of the current row's specification onto every specification
    ''' after it in the driver's collection. Each setter receives the same UndoPack, so the whole
    ''' copy becomes a single undo step.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim srcSpec As BatterySpec = GetBoundRowItem(Of BatterySpec)(gridSpecs, gridSpecs.Row)
        If srcSpec Is Nothing Then Return

        Dim sel = gridSpecs.Selection
        Dim maxCharge = gridSpecs.Cols("MaxChargeRate").Index
        Dim maxDischarge = gridSpecs.Cols("MaxDischargeRate").Index
        Dim eCap = gridSpecs.Cols("EnergyCapacity").Index
        Dim effVals = gridSpecs.Cols("EfficienciesCol").Index
        Dim minSoC = gridSpecs.Cols("MinStateOfCharge").Index
        Dim maxSoC = gridSpecs.Cols("MaxStateOfCharge").Index
        Dim desiredSoC = gridSpecs.Cols("DesiredStateOfCharge").Index
        Dim opCost = gridSpecs.Cols("OperationalCost").Index
        Dim capCost = gridSpecs.Cols("Cost").Index
        Dim weight = gridSpecs.Cols("Weight").Index
        Dim vol = gridSpecs.Cols("Volume").Index
        Dim failModes = gridSpecs.Cols("FailModes").Index
        Dim notes = gridSpecs.Cols("Notes").Index
        Dim realV = gridSpecs.Cols("RealVoltage").Index
        Dim reacV = gridSpecs.Cols("ReactiveVoltage").Index


        Dim specs = Driver.INSTANCE.BatterySpecifications
        ' li is the source's position in the driver's collection, and the targets are the entries
        ' after it in that collection.
        Dim li = specs.IndexOf(srcSpec)

        Dim big As New UndoPack("Copy all selected items from " & srcSpec.GetTypeAndIDString() & " down to all battery specifications below.", ICompoundUndoable.BehaviorType.Sequential)

        'Do the copy down for eaach column
        DoCopyDown(maxCharge, li, Function(spec) spec.MaxChargeRate, Sub(spec, val) spec.MaxChargeRate(big) = val)
        DoCopyDown(maxDischarge, li, Function(spec) spec.MaxDischargeRate, Sub(spec, val) spec.MaxDischargeRate(big) = val)
        DoCopyDown(eCap, li, Function(spec) spec.EnergyCapacity, Sub(spec, val) spec.EnergyCapacity(big) = val)

        ' Efficiencies and failure modes are copied only when the selection spans their column,
        ' for example sel.c1 = 3 and sel.c2 = 6 with effVals = 5. Efficiencies go through
        ' TakeAllEfficiencies rather than a single property setter.
        If sel.c1 <= effVals AndAlso sel.c2 >= effVals Then
            ' With the source at index 2 of 5 specifications, li2 runs over 3 and 4; with the
            ' source last, the loop body never runs.
            For li2 = li + 1 To specs.Count - 1
                specs(li2).TakeAllEfficiencies(srcSpec, big)
            Next
        End If

        DoCopyDown(minSoC, li, Function(spec) spec.MinStateOfCharge, Sub(spec, val) spec.MinStateOfCharge(big) = val)
        DoCopyDown(maxSoC, li, Function(spec) spec.MaxStateOfCharge, Sub(spec, val) spec.MaxStateOfCharge(big) = val)
        DoCopyDown(desiredSoC, li, Function(spec) spec.DesiredStateOfCharge, Sub(spec, val) spec.DesiredStateOfCharge(big) = val)

        DoCopyDown(opCost, li, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(big) = val)
        DoCopyDown(capCost, li, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(big) = val)
        DoCopyDown(weight, li, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(big) = val)
        DoCopyDown(vol, li, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(big) = val)
        DoCopyDown(notes, li, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(big) = val)
        DoCopyDown(realV, li, Function(spec) spec.RealVoltage, Sub(spec, val) spec.RealVoltage(big) = val)
        DoCopyDown(reacV, li, Function(spec) spec.ReactiveVoltage, Sub(spec, val) spec.ReactiveVoltage(big) = val)

        If sel.c1 <= failModes AndAlso sel.c2 >= failModes Then
            CopyFailureModesDown(specs, li, True, big)
        End If
        ' Pushed once, after every column has been written into it.
        UndoStack.Push(big)

    End Sub

    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click
        ' The Using block disposes the dialog whichever way it closes; generation runs only when
        ' the user confirms with OK.
        Using specGenUI As New frmGenerateSpecs(Of BatterySpecGenerator, ucBatterySpecGenerator)()
        specGenUI.Width = 1200
        specGenUI.Height = 775
        Dim genFrm = specGenUI
        If genFrm.ShowDialog() = DialogResult.OK Then
            genFrm.SpecificationGenerator.Generate()
        End If
        End Using
    End Sub
    Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        'We want to add the generate button to the form, but can't just add it now as the form is deactivated and the parent form is activating
        _needGenBtn = True
    End Sub
    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        'Don't set it to not visible until after the form is shown again.
        tsGenerator.Visible = False
        tsGenerator.Parent = Me.tspTop
    End Sub


    Private Sub cmsSpecs_Opening(sender As Object, e As CancelEventArgs) Handles cmsSpecs.Opening
        ' The menu opens only when CheckShouldCopyDown allows it and the selection reaches past
        ' the StringID column. A selection ending at or before StringID leaves nothing to copy.
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)
        If Not e.Cancel Then
            If gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region


#Region "Constructors"

    ''' <summary>
    ''' Completes BATSPEC_PROP_DESC with the shared specification, voltage and failure-mode column
    ''' descriptions before any instance shows tooltips.
    ''' </summary>
    Shared Sub New()
        AddSpecificationColumnDescriptions(BATSPEC_PROP_DESC, "battery")
        AddVoltageColumnDescriptions(BATSPEC_PROP_DESC, "battery", Nothing)
        AddSpecificationFailureModeColumnDescription(BATSPEC_PROP_DESC, "battery", "FailModes")
    End Sub

    ''' <summary>
    ''' The editors are ReadOnly, so they must be created here; they exist before
    ''' InitializeComponent and before OnLoad assigns them to the drop-downs.
    ''' </summary>
    Public Sub New(parent As Form)
        MyBase.New(parent)
        myDriver = Driver.INSTANCE
        _fmEditor = New ucEditFailureModes
        _bEffEditor = New ucEditBatEffVals
        _needGenBtn = False
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Identical to the other constructor except that utils is passed to the base form.
    ''' </summary>
    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        myDriver = Driver.INSTANCE
        _fmEditor = New ucEditFailureModes
        _bEffEditor = New ucEditBatEffVals
        _needGenBtn = False
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Standard data tester that simply calls the static function with Driver.INSTANCE as the driver (which contains the batteries).
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

#Region "Entry Test"

        ''' <summary>
        ''' The manager argument is unused; the test always runs against Driver.INSTANCE.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
            ' Tests every specification in the driver using TestSpecNoFailModes for the spec
            ' itself; "gridSpecs" and "FailModes" name this form's grid and column.
            Return ErrorTestUnreliables(entry, drv.BatterySpecifications, "gridSpecs", AddressOf TestSpecNoFailModes, Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Starts from the general specification tests, then appends each battery check to the same
        ''' log; CheckHasFailureModes is among them.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(spec As BatterySpec) As Log
            Dim errLog As Log = ErrorTestSpecification(spec, Nothing)

            spec.CheckEnergyCapacity(errLog)
            spec.CheckMaxChargeRate(errLog)
            spec.CheckMaxDischargeRate(errLog)
            spec.CheckHasFailureModes(errLog)
            spec.CheckChargeEfficiencies(errLog)
            spec.CheckDischargeEfficiencies(errLog)
            spec.CheckMinStateOfCharge(errLog)
            spec.CheckMaxStateOfCharge(errLog)
            spec.CheckDesiredStateOfCharge(errLog)

            Return errLog
        End Function

        Public Shared Function Test(spec As BatterySpec) As Log
            ' Used as the per-row tester by UpdateRowErrorIndicators.
            Return spec.VerifyUsability(Nothing)
        End Function

#End Region

#Region "Task Test"

        ''' <summary>
        ''' Task counterpart of the error test, also bound to Driver.INSTANCE.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return TaskTestUnreliables(entry, drv.BatterySpecifications, "gridSpecs", Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(spec As BatterySpec) As Log
            ' A specification's task entries come from to-do markers in its notes.
            Return spec.CheckNotesForToDos(Nothing, True)
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Exposes the private tester only through the IWizardGridEntryTester interface.
    ''' </summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester
    End Function
End Class
