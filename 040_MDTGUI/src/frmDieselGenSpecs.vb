' Implements the editing window for the driver's diesel generator specifications. A grid is bound
' to the driver's specification list, and drop-down editors handle failure modes, performance
' values, the start-failure repair distribution and start probabilities; the remaining unbound
' columns are computed in GetUnboundValue. Driver add and remove events keep per-spec handlers in
' step with the list and push each change's undo pack. Delete, copy-down and performance resets
' collect their edits into undo packs, and a nested tester checks specs for the wizard and for the
' grid's row error marks. OnLoad wires the grid, editors and handlers, and OnFormClosed unwinds
' them.
Imports Common
Imports Common.Collections

''' <summary>The GUI dialog window. Used to manage diesel generator specifications.</summary>
Public Class frmDieselGenSpecs
    Inherits MDT.GUI.MDTForm

    ''' <summary>
    ''' Message managers shared by every instance of the window. The OK-style ones only report add
    ''' or remove cancellations. The YES_NO ones are read back through LastResponse after Show, so a
    ''' decision can still be taken when WillShow returns False and the dialog is skipped.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMChangePerfPropsOnCapChng As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.YES_NO, New Size(500, 125), Nothing, "", "", -1, True, False, "Capacity Changed")
    Protected Shared ReadOnly MMResetAllPerfProps As New Common.Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.YES_NO, New Size(500, 125), Nothing, "", "", -1, True, False, "Performance Property Reset")

    ''' <summary>
    ''' An empty list shared by all instances. It is given to RebindGrid as the fallback source, and
    ''' on close it becomes the grid's only source, so a closed form holds no reference to the
    ''' driver's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DGSPEC_SRC As Databinding.UIDObservableKeyedBindingList(Of DieselGeneratorSpec)
    ''' <summary>
    ''' Tooltip text keyed by grid column name. gridSpecs_MouseMove looks it up, so each key must
    ''' match a column name exactly, for example "StartupTimeCol" or "PerfVals".
    ''' </summary>
    Private Shared ReadOnly DGSPEC_PROP_DESC As Common.Collections.IDictionary(Of String, String)

    ''' <summary>
    ''' Builds the tooltip table once per type. The shared UtilFuncs helpers then add entries for
    ''' the generic specification, voltage and failure-mode columns, all under the label "diesel
    ''' generator".
    ''' </summary>
    Shared Sub New()
        EMPTY_DGSPEC_SRC = New Databinding.UIDObservableKeyedBindingList(Of DieselGeneratorSpec)

        Dim dict = New Common.Collections.Dictionary(Of String, String) From {
                    {NameOf(DieselGeneratorSpec.Capacity), $"The maximum amount of power the diesel generator can supply (kW)."},
                    {"PerfVals", $"The fuel use and efficiency characteristics of this generator."},
                    {"StartupTimeCol", $"{FossilGeneratorSpec.StartupTimeDescription} (sec)"},
                    {"RecoverableHeatRate", $"{FossilGeneratorSpec.RecoverableHeatRateDescription}"},
                    {"StartProbabilitiesCol", $"The probability of successful startup for this generator on the first and subsequent attempts."},
                    {"StartFailureMTTRCol", $"The mean time to repair for a generator that fails to start."}}
        DGSPEC_PROP_DESC = dict

        UtilFuncs.AddSpecificationColumnDescriptions(DGSPEC_PROP_DESC, "diesel generator")
        UtilFuncs.AddVoltageColumnDescriptions(DGSPEC_PROP_DESC, "diesel generator", Nothing)
        UtilFuncs.AddSpecificationFailureModeColumnDescription(DGSPEC_PROP_DESC, "diesel generator", "FailModes")
    End Sub

    ''' <summary>
    ''' Gives the wizard a tester object for this grid's data, so the wizard can check specs without
    ''' opening the form.
    ''' </summary>
    Public Shared Function CreateDataTester() As Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester()
    End Function

    ''' <summary>
    ''' Runs validation for the wizard. The overload that takes a tree manager runs the error test,
    ''' and the one without it runs the task test. Both test the driver's current
    ''' DieselGeneratorSpecifications under the grid name "gridSpecs" and the "FailModes" column.
    ''' </summary>
    Private Class MyDataTester
        Inherits GUI.DataTester

        Public Overrides Function TestEntry(entry As Wizard.GUI.WizardTreeEntry, mgr As Wizard.GUI.WizardTreeManager) As Logging.Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        ''' <summary>
        ''' Hands the spec list to ErrorTestUnreliables together with TestSpecNoFailModes as the
        ''' per-spec check; the failure-mode column is named separately.
        ''' </summary>
        Public Shared Function ErrorTest(entry As Wizard.GUI.WizardTreeEntry, drv As Driver) As Logging.Log
            Return ErrorTestUnreliables(entry, drv.DieselGeneratorSpecifications, "gridSpecs", AddressOf TestSpecNoFailModes,
                                        Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Collects every check into a single log instead of stopping at the first problem. A spec
        ''' with a bad capacity and no start probabilities therefore reports both faults in one log.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(spec As DieselGeneratorSpec) As Logging.Log
            Dim log = ErrorTestSpecification(spec, Nothing)
            spec.CheckCapacity(log)
            spec.CheckHasFailureModes(log)

            spec.CheckEfficiencyValues(log)
            spec.CheckFuelUseValues(log)
            spec.CheckStartFailureMTTR(log)
            spec.CheckStartProbabilities(log)
            spec.CheckHasStartProbabilities(log)

            Return log
        End Function

        ''' <summary>
        ''' Per-row check used by UpdateRowErrorIndicators to mark individual grid rows.
        ''' </summary>
        Public Shared Function Test(l As DieselGeneratorSpec) As Logging.Log
            Return l.VerifyUsability(Nothing)
        End Function

        Public Overloads Overrides Function TestEntry(entry As Wizard.GUI.WizardTreeEntry) As Logging.Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(entry As Wizard.GUI.WizardTreeEntry, drv As Driver) As Logging.Log
            Return TaskTestUnreliables(entry, drv.DieselGeneratorSpecifications, "gridSpecs",
                                       Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Task-level check for one spec: looks for to-do markers in its notes.
        ''' </summary>
        Public Shared Function TaskTest(l As DieselGeneratorSpec) As Logging.Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function
    End Class

    ''' <summary>A pointer to the current instance of the simulation driver.</summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    ''' <summary>
    ''' Drop-down editors owned by this form. OnLoad attaches them to grid columns, BeforeEdit loads
    ''' a spec into them, and OnFormClosed closes each one.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes()
    Private ReadOnly _pvEditor As New ucEditGenPerfVals()
    Private WithEvents ucDistEdit As New ucEditDistribution()
    Private WithEvents ucStartProbsEdit As New ucEditStartProbs()
    ''' <summary>
    ''' Ties the "Notes" column to a note editor. It is created in OnLoad and closed in
    ''' OnFormClosed.
    ''' </summary>
    Private _notesBinder As Entities.GUI.FlexGridNoteEditorTie

#Enable Warning IDE1006 ' Naming Styles

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs the base checks first and then adds the row checks to the same log, so the caller
    ''' receives one merged log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        ' Rows/ specs
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' The grid must be initialised and bound before the column editors are assigned, because the
    ''' Cols lookups by name rely on the bound columns. Each column name used here must also match
    ''' the names tested in the unbound-value, edit and drop-down handlers.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Call DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)

        ' Binds the grid to the driver's live list. EMPTY_DGSPEC_SRC is the fallback source, and
        ' list_SortApplied is called back when a sort is applied.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of DieselGeneratorSpec)(gridSpecs, myDriver.DieselGeneratorSpecifications, EMPTY_DGSPEC_SRC, AddressOf list_SortApplied)

        cddcFailModes.DropDownForm = _fmEditor
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        ' The fuel units string and the idle tooltip are applied to the single shared performance
        ' editor, so every row edited through it shows gallons-based units.
        _pvEditor.FuelUtilizationUnits = "Gallons/kW/Hour"
        cddcPerfVals.DropDownForm = _pvEditor
        gridSpecs.Cols("PerfVals").Editor = cddcPerfVals

        ucDistEdit.ParamUnits = "hrs"
        cddcDistEdit.DropDownForm = ucDistEdit
        gridSpecs.Cols("StartFailureMTTRCol").Editor = cddcDistEdit

        cddcStartProbs.DropDownForm = ucStartProbsEdit
        gridSpecs.Cols("StartProbabilitiesCol").Editor = cddcStartProbs

        ' Subscribes to every spec already in the list. Specs added later are subscribed in
        ' myDriver_AddedDieselGeneratorSpecification.
        AddAllDieselGeneratorSpecHandlers()

        _pvEditor.ZeroRateFuelUseTooltip = "Idle units Gal/Hr"

        _notesBinder = New Entities.GUI.FlexGridNoteEditorTie(gridSpecs, "Notes")

        ' The two voltage columns get merged headers and shared formatting, so they read as one
        ' voltage group.
        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, {"RealVoltage", "ReactiveVoltage"})
        UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
    End Sub
    ''' <summary>Detaches the window from the rest of the components in the program on closing.</summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The teardown order matters. The generator tool strip is returned to its panel, the grid
        ' is rebound to the empty list, and the spec handlers are removed while myDriver is still
        ' set, because RemoveAllDieselGeneratorSpecHandlers skips its work once myDriver is
        ' Nothing. Clearing myDriver also ends the Handles subscriptions to the driver's events.
        MyBase.OnFormClosed(e)

        tsGenerator.Parent = TopToolStripPanel

        ' Remove any links with the disconnected components.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of DieselGeneratorSpec)(gridSpecs, EMPTY_DGSPEC_SRC, EMPTY_DGSPEC_SRC, AddressOf list_SortApplied)
        RemoveAllDieselGeneratorSpecHandlers()
        myDriver = Nothing
        _fmEditor.Close()
        _pvEditor.Close()
        ucDistEdit.Close()
        ucStartProbsEdit.Close()
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Also clears row-level error marks on gridSpecs, which the base class does not handle.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridSpecs, True, False)
    End Sub

    ''' <summary>
    ''' Attaches per-spec handlers to every spec the driver holds. This does nothing when myDriver
    ''' is Nothing, which is the case after the form closes.
    ''' </summary>
    Protected Sub AddAllDieselGeneratorSpecHandlers()
        If myDriver IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of DieselGeneratorSpec)(myDriver.DieselGeneratorSpecifications, Sub(b As DieselGeneratorSpec)
                                                                                                                        AddDieselGeneratorSpecHandlers(b)
                                                                                                                    End Sub, 500)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddAllDieselGeneratorSpecHandlers. It must run over the same list before myDriver
    ''' is cleared so that each subscription is removed.
    ''' </summary>
    Protected Sub RemoveAllDieselGeneratorSpecHandlers()
        If myDriver IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of DieselGeneratorSpec)(myDriver.DieselGeneratorSpecifications, Sub(b As DieselGeneratorSpec)
                                                                                                                        RemoveDieselGeneratorSpecHandlers(b)
                                                                                                                    End Sub, 500)
        End If
    End Sub

    ''' <summary>
    ''' After an undo or redo, the grid's open cell edit is finished so that a stale editor value
    ''' cannot be committed on top of the restored data.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As Undoing.UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(e As Undoing.UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridSpecs.FinishEditing()
    End Sub

    ''' <summary>
    ''' Set when the form is activated and cleared once the generator tool strip has been shown.
    ''' This defers placing the strip until the application is idle.
    ''' </summary>
    Private _needGenBtn As Boolean = False

    ''' <summary>Shows the generator tool strip once the application is idle after the form was activated.</summary>
    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)
        ' The strip is placed only once per activation. Because the flag is reset here, later idle
        ' calls leave the strip's position alone.
        If _needGenBtn Then
            tsGenerator.Visible = True
            UtilFuncs.PlaceToolStripRightMost(tsGenerator, ParentAppForm)
            _needGenBtn = False
        End If
    End Sub

    ''' <summary>
    ''' The warning appears only if the manager allows it. The reset then runs whenever the latest
    ''' recorded response is Yes, including one remembered from an earlier showing.
    ''' </summary>
    Private Sub tsbResetPerf_Click(sender As Object, e As EventArgs) Handles tsbResetPerf.Click
        If MMResetAllPerfProps.WillShow() Then
            Dim warnworth As New Logging.Log(Logging.LogCategories.Warning,
                                     "This action will change the performance values of all specifications, including any that have been specialized to default values.  " +
                                     "Are you sure you want to continue?")
            MMResetAllPerfProps.Show(warnworth)
        End If

        If MMResetAllPerfProps.LastResponse = Common.GUI.Util.GraphicalMessageManager.OperationResult.Yes Then
            ' All specs are reset into one undo pack, and the specifications database is then
            ' synchronised once for the whole batch rather than once per spec.
            Dim down As New Undoing.UndoPack("Reset all diesel generator performance (fuel use and efficiency) values to defaults for the generator capacity.")
            For Each spec In myDriver.DieselGeneratorSpecifications
                spec.ResetPerformanceValuesToDefault(down)
            Next

            myDriver.SynchronizeSpecificationsDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Gathers every spec referenced by a diesel generator, both on buses and on bus design
    ''' options, and marks those rows through the grid's "Highlight" column.
    ''' </summary>
    Private Sub HighlightAllUsedSpecRows()
        Dim usedSpecs As Common.Collections.IReadOnlyCollection(Of DieselGeneratorSpec) =
            MDT.UtilFuncs.FindAllUsedBusItemSpecifications(Of DieselGeneratorSpec, DieselGenerator)(Function(b As Bus) b.DieselGenerators,
                                                                                                    Function(bo As BusDesignOption) bo.DieselGenerators)
        UtilFuncs.HighlightAllItemRows(Of DieselGeneratorSpec)(gridSpecs, usedSpecs, "Highlight")
    End Sub

    ''' <summary>
    ''' Runs the shared property-change handling first. It then offers to reset performance values
    ''' only when the undo stack is not in a transaction. Any reset is written into the capacity
    ''' change's own undo pack, so a single undo reverses both the new capacity and the reset
    ''' values.
    ''' </summary>
    Private Sub spec_ChangedCapacity(sender As GeneratorSpec, args As Events.ModifiedValueWithUndoEventArgs(Of Double))
        entity_ChangedProp_ForAll(sender, args)

        If Not myUndoStack.InTransaction Then
            Dim spec = CType(sender, DieselGeneratorSpec)
            If MMChangePerfPropsOnCapChng.WillShow() Then
                Dim quest As New Logging.Log(Logging.LogCategories.Information,
                                     $"Would you like to update to the default performance values for {sender.GetTypeAndIDString} as part of this capacity change?")
                MMChangePerfPropsOnCapChng.Show(quest)
            End If
            If MMChangePerfPropsOnCapChng.LastResponse = Common.GUI.Util.GraphicalMessageManager.OperationResult.Yes Then
                spec.ResetPerformanceValuesToDefault(args.UndoPack)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles copy paste and delete cell features of the grid.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        ' Ctrl+C copies only whole selected rows, and does nothing if none are selected. Ctrl+V
        ' always pastes into the driver's list. Delete first tries to remove whole selected rows
        ' and otherwise clears the selected cells.
        Dim ctrl As Boolean = e.Control
        Dim specs = myDriver.DieselGeneratorSpecifications

        If ctrl AndAlso e.KeyCode = Keys.C Then
            Dim selSpecs = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of DieselGeneratorSpec)(gridSpecs, True)
            If selSpecs.Count > 0 Then
                UtilFuncs.CopyItemsToClipboard(Of DieselGeneratorSpec)(selSpecs, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            UtilFuncs.PasteItemsFromClipboard(Of Guid, DieselGeneratorSpec)(specs, gridSpecs, True, "Diesel Generator Specifications", String.Empty, MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then
            Dim selSpecs = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of DieselGeneratorSpec)(gridSpecs, True)
            ' Selected whole rows are removed through the shared delete helper. The row list was
            ' taken before this call, so the check below can tell whether row deletion was the
            ' action performed.
            UtilFuncs.DeleteSelectedItems(Of Guid, DieselGeneratorSpec)(gridSpecs, specs, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of DieselGeneratorSpec)("Name")), String.Empty, Nothing, True)

            If selSpecs.Count > 0 Then
                e.Handled = True
                Return
            End If

            ' We didn't delete any specs
            Dim startProbInd As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index
            Dim FailModesInd As Integer = gridSpecs.Cols("FailModes").Index
            Dim startFailInd As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index
            Dim rng As C1.Win.C1FlexGrid.CellRange = gridSpecs.Selection
            Dim containsStartProb = rng.ContainsCol(startProbInd)
            Dim containsFailMode = rng.ContainsCol(FailModesInd)
            Dim containsStartFAil = rng.ContainsCol(startFailInd)
            Dim onlyStartFail As Boolean = rng.c1 = startFailInd AndAlso rng.c2 = startFailInd
            Dim onlyProb As Boolean = rng.c1 = startProbInd AndAlso rng.c2 = startProbInd

            ' Handles if we are deleting a cell instead of a row.
            Dim selSpecsAll = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of DieselGeneratorSpec)(gridSpecs, False)
            Dim delStart As Undoing.UndoPack = Nothing
            ' The undo pack is created only when a start column is covered. Its text depends on
            ' the columns and row count: clearing just the MTTR column over three specs gives
            ' "Clear start failure MTTRs from multiple…", while a single spec gets an empty
            ' description. When neither start column is covered, delStart stays Nothing.
            If containsStartFAil OrElse containsStartProb Then
                If onlyStartFail Then
                    delStart = New Undoing.UndoPack(If(selSpecsAll.Count > 1, "Clear start failure MTTRs from multiple diesel generator specifications.", String.Empty))
                ElseIf onlyProb Then
                    delStart = New Undoing.UndoPack(If(selSpecsAll.Count > 1, "Clear start probabilities from multiple diesel generator specifications.", String.Empty))
                Else
                    delStart = New Undoing.UndoPack(If(selSpecsAll.Count > 1, "Clear multiple properties from multiple diesel generator specifications.", String.Empty))
                End If
            End If

            ' Both clears loop over every spec on any selected row, and each change is recorded in
            ' the same delStart pack.
            If containsStartFAil Then
                For Each spec In selSpecsAll
                    spec.StartFailureMTTR(delStart) = Nothing
                Next
            End If
            If containsStartProb Then
                For Each spec In selSpecsAll
                    spec.StartProbabilities.Clear(delStart)
                Next
            End If

            ' The failure-mode column and the other cells are cleared by the shared helper, which
            ' receives the same pack so all cleared cells undo together.
            UtilFuncs.OnDeleteFromUnreliableGrid(Of DieselGeneratorSpec)(gridSpecs, specs, "Diesel Generator Specification", String.Empty, delStart, "FailModes")

            e.Handled = True
        End If


    End Sub

    ''' <summary>
    ''' BeforeSort records the current order in _specSortUndo, and AfterSort completes that record
    ''' so the sort can be undone. The caption of the sorted column is used in the undo text.
    ''' </summary>
    Private Sub gridSpecs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort
        UtilFuncs.BeforeGridSort(Of DieselGeneratorSpec)(gridSpecs, _specSortUndo, "diesel generator specification", gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort
        AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

    Private _specSortUndo As Undoing.UndoableSort(Of DieselGeneratorSpec)
    ''' <summary>
    ''' Determines the error log for this component and its children and updates any error flags on the indiviudal widgets.
    ''' </summary>
    ''' <returns>The log generated.</returns>
    ''' <param name="errLog">Optional parameter, if specified this function adds to the log and returns the same values.</param>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        ' Rows
        Call Logging.UtilFuncs.ValidateLog(errLog)
        ' Each bound row is checked with MyDataTester.Test, and the row results are merged into
        ' the log handed in by the caller.
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of DieselGeneratorSpec)(gridSpecs, AddressOf MyDataTester.Test, True, False))
    End Function

    ''' <summary>
    ''' A new spec gets its handlers before the display refreshes. The driver's undo pack is then
    ''' pushed, so the addition can be undone from this form.
    ''' </summary>
    Private Sub myDriver_AddedDieselGeneratorSpecification(sender As Driver, args As Events.ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec)) Handles myDriver.AddedDieselGeneratorSpecification
        Call AddDieselGeneratorSpecHandlers(args.Item)
        ' Tell the display to be updated.
        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' On a cancelled add, the reasons are shown through MMAddFailed. The display flag call differs
    ''' from the add and remove handlers only in its third argument.
    ''' </summary>
    Private Sub myDriver_AddDieselGeneratorSpecificationCanceled(sender As Driver, args As Events.ModifyListCanceledEventArgs(Of DieselGeneratorSpec)) Handles myDriver.AddDieselGeneratorSpecificationCanceled
        Call DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' Handlers are removed from the departing spec to match the subscription made when it was
    ''' added or when the form loaded.
    ''' </summary>
    Private Sub myDriver_RemovedDieselGeneratorSpecification(sender As Driver, args As Events.ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec)) Handles myDriver.RemovedDieselGeneratorSpecification
        Call RemoveDieselGeneratorSpecHandlers(args.Item)
        ' Tell the display to be updated.
        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myDriver_RemoveDieselGeneratorSpecificationCanceled(sender As Driver, args As Events.ModifyListCanceledEventArgs(Of DieselGeneratorSpec)) Handles myDriver.RemoveDieselGeneratorSpecificationCanceled
        Call DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Failure-mode cells are served first by the shared helper. The other unbound columns are then
    ''' matched by index, and rows with no bound spec are left empty.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        If UtilFuncs.GetUnboundFailureModeCellValue(Of DieselGeneratorSpec)(gridSpecs, e) Then
            Return
        End If

        Dim perfVal As Integer = gridSpecs.Cols("PerfVals").Index
        Dim startFailInd As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index
        Dim startProbInd As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index
        Dim startupTimeInd As Integer = gridSpecs.Cols("StartupTimeCol").Index

        Dim spec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, e.Row)
        If spec Is Nothing Then
            Return
        ElseIf perfVal = e.Col Then
            ' Performance values have no compact text form, so the cell shows a prompt and the
            ' values appear only in the drop-down editor.
            e.Value = "Edit to See Values"
            Return
        ElseIf startFailInd = e.Col Then
            e.Value = spec.StartFailureMTTR
            Return
        ElseIf startProbInd = e.Col Then
            ' Start probabilities are joined with ";". A spec with two attempt probabilities shows
            ' both values in one cell, separated by a semicolon.
            e.Value = String.Join(";", spec.StartProbabilities)
            Return
        ElseIf startupTimeInd = e.Col Then
            ' The stored startup time is multiplied by 3600 to give the seconds named in the
            ' column description. A stored 0.005 therefore shows as 18.
            e.Value = spec.StartupTime * 3600.0
            Return
        End If

    End Sub
    ''' <summary>
    ''' Only the startup-time column is written back through this handler, and its conversion
    ''' reverses the display one: entering 18 stores 18 / 3600 = 0.005. The other unbound columns
    ''' are written by their drop-down editors.
    ''' </summary>
    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        Dim startupTimeInd As Integer = gridSpecs.Cols("StartupTimeCol").Index

        If startupTimeInd = e.Col Then
            Dim spec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, e.Row)
            spec.StartupTime = CDbl(e.Value) / 3600.0
        End If
    End Sub

    ''' <summary>
    ''' Before a drop-down opens, its editor is loaded with the spec of the row being edited.
    ''' Failure-mode cells are prepared by the shared helper, and rows without a spec are not
    ''' cancelled.
    ''' </summary>
    Private Sub gridSpecs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit
        If UtilFuncs.SpecGridBeforeEdit(Of DieselGeneratorSpec)(gridSpecs, e, _fmEditor) Then
            Return
        End If

        Dim perfVal As Integer = gridSpecs.Cols("PerfVals").Index
        Dim startFailInd As Integer = gridSpecs.Cols("StartFailureMTTRCol").Index
        Dim startProbInd As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index

        Dim spec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, e.Row)
        If spec Is Nothing Then
            e.Cancel = False
            Return
        ElseIf perfVal = e.Col Then
            _pvEditor.FossilGeneratorSpecification = spec
            Return
        ElseIf startFailInd = e.Col Then
            ucDistEdit.Distribution = spec.StartFailureMTTR
            Return
        ElseIf startProbInd = e.Col Then
            ucStartProbsEdit.FossilGeneratorSpec = spec
            Return
        End If

    End Sub

    ''' <summary>
    ''' After the editor closes, the cell's display value is recomputed through GetUnboundValue and
    ''' placed in the drop-down control, so the cell shows the probabilities as they are now.
    ''' </summary>
    Private Sub cddcStartProbs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcStartProbs.DropDownClosed
        Dim r = gridSpecs.Row, c = gridSpecs.Col
        Dim spec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, r)
        Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
        gridSpecs_GetUnboundValue(gridSpecs, args)
        cddcStartProbs.Value = args.Value
    End Sub

    Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed
        Dim r = gridSpecs.Row, c = gridSpecs.Col
        Dim spec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, r)

        ' The editor's input is stored before the distribution is read. The value is assigned only
        ' if the current cell is still the MTTR column on a bound row, and the cell text is
        ' refreshed afterwards.
        ucDistEdit.StoreInput()
        If spec IsNot Nothing AndAlso c = gridSpecs.Cols("StartFailureMTTRCol").Index Then
            spec.StartFailureMTTR = ucDistEdit.Distribution
        End If
        Me(False, True, True, True) = True

        Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
        gridSpecs_GetUnboundValue(gridSpecs, args)
        cddcDistEdit.Value = args.Value
    End Sub

    ''' <summary>
    ''' Moves focus into the failure-mode editor as soon as it opens, so keyboard input goes to it.
    ''' </summary>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' The closed failure-mode editor refreshes the cell text only when the current column is still
    ''' "FailModes".
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim r = gridSpecs.Row, c = gridSpecs.Col
        Dim failMode = gridSpecs.Cols("FailModes").Index
        If c = failMode Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, args)
            cddcFailModes.Value = args.Value
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the performance cell's placeholder text after its editor closes, again only while
    ''' that column is current.
    ''' </summary>
    Private Sub cddcPerfVals_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcPerfVals.DropDownClosed
        Dim r = gridSpecs.Row, c = gridSpecs.Col
        Dim perfVal = gridSpecs.Cols("PerfVals").Index
        If c = perfVal Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, args)
            cddcPerfVals.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' With no button pressed, this shows the tooltip for the column under the pointer. A
    ''' left-button drag that starts in column 0 begins dragging the current row's spec as
    ''' "DropNode" data keyed by its StringID, allowing copy or link.
    ''' </summary>
    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove
        If e.Button = MouseButtons.None Then
            ' Show the tooltip for the column under the mouse.
            C1Common.UtilFuncs.HandleAllToolTip(gridSpecs, DGSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = MouseButtons.Left Then
            ' Beigns a drag operation for the row.
            Dim hti = gridSpecs.HitTest(e.X, e.Y)
            If hti.Column = 0 Then
                Dim spec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, gridSpecs.Row)
                If spec IsNot Nothing Then
                    Dim dragData As New DieselGeneratorDropRep(spec.StringID, spec)
                    gridSpecs.DoDragDrop(New DataObject("DropNode", dragData), DragDropEffects.Copy Or DragDropEffects.Link)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Generic copy-down for one column. The current grid row is the source, and the shared helper
    ''' applies the getter and setter across the driver's list according to the selection, the
    ''' column and the source index.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer,
                          valGet As Func(Of DieselGeneratorSpec, ValT), specSet As Action(Of DieselGeneratorSpec, ValT))
        Dim src = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, gridSpecs.Row)
        UtilFuncs.DoCopyDown(src, myDriver.DieselGeneratorSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Resets only the specs on whole selected rows, into one undo pack, and synchronises the
    ''' database once. Nothing happens when no row is selected.
    ''' </summary>
    Private Sub tsMenuItemResetPerf_Click(sender As Object, e As EventArgs) Handles tsMenuItemResetPerf.Click
        Dim selRows = C1Common.FlexGrid.UtilFuncs.GetBoundRowItems(Of DieselGeneratorSpec)(C1Common.FlexGrid.UtilFuncs.SelectedRows(gridSpecs, False), Nothing)
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(selRows) Then
            Dim down As New Undoing.UndoPack("Reset selected diesel generator performance (fuel use and efficiency) values to defaults for the generator capacity.")
            For Each spec In selRows
                spec.ResetPerformanceValuesToDefault(down)
            Next

            myDriver.SynchronizeSpecificationsDB(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Copies the current row's values down for each column covered by the selection. Every setter
    ''' writes into one sequential undo pack, which is pushed once at the end so a single undo
    ''' reverses the whole copy-down.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim src = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of DieselGeneratorSpec)(gridSpecs, gridSpecs.Row)
        If src Is Nothing Then
            ' We can't copy nothing down
            Return
        End If

        Dim sel = gridSpecs.Selection
        Dim capInd = gridSpecs.Cols("Capacity").Index
        Dim startupInd = gridSpecs.Cols("StartupTimeCol").Index
        Dim startFailInd = gridSpecs.Cols("StartFailureMTTRCol").Index
        Dim maxHeatRateInd = gridSpecs.Cols("RecoverableHeatRate").Index
        Dim operCost = gridSpecs.Cols("OperationalCost").Index
        Dim cost = gridSpecs.Cols("Cost").Index
        Dim weight = gridSpecs.Cols("Weight").Index
        Dim volume = gridSpecs.Cols("Volume").Index
        Dim notesInd As Integer = gridSpecs.Cols("Notes").Index
        Dim perfVal = gridSpecs.Cols("PerfVals").Index
        Dim failMode = gridSpecs.Cols("FailModes").Index
        Dim startProbInd As Integer = gridSpecs.Cols("StartProbabilitiesCol").Index
        Dim realVInd As Integer = gridSpecs.Cols("RealVoltage").Index
        Dim reactiveVInd As Integer = gridSpecs.Cols("ReactiveVoltage").Index


        Dim specs = myDriver.DieselGeneratorSpecifications
        ' srcLi is the source's position in the driver's list. If the source is at index 2 of five
        ' specs, the loops below update indexes 3 and 4.
        Dim srcLi = specs.IndexOf(src)

        Dim down As New Undoing.UndoPack($"Copy all selected items from {src.GetTypeAndIDString} down to all diesel generator specifications below.", Undoing.ICompoundUndoable.BehaviorType.Sequential)
        DoCopyDown(capInd, srcLi, Function(spec) spec.Capacity, Sub(spec, val) spec.Capacity(down) = val)
        DoCopyDown(startupInd, srcLi, Function(spec) spec.StartupTime, Sub(spec, val) spec.StartupTime(down) = val)
        DoCopyDown(maxHeatRateInd, srcLi, Function(spec) spec.RecoverableHeatRate, Sub(spec, val) spec.RecoverableHeatRate(down) = val)
        DoCopyDown(startFailInd, srcLi, Function(spec) spec.StartFailureMTTR, Sub(spec, val) spec.StartFailureMTTR(down) = val)
        ' Start probabilities and performance values are copied by the source-taking methods on
        ' FossilGeneratorSpec. The loop covers every spec after the source in the driver's list.
        If sel.c1 <= startProbInd AndAlso sel.c2 >= startProbInd Then
            For spInd As Integer = srcLi + 1 To specs.Count - 1
                CType(specs(spInd), FossilGeneratorSpec).TakeStartProbabilities(src, down)
            Next
        End If
        If sel.c1 <= perfVal AndAlso sel.c2 >= perfVal Then
            For spInd As Integer = srcLi + 1 To specs.Count - 1
                CType(specs(spInd), FossilGeneratorSpec).TakeAllPerformanceValues(src, down)
            Next
        End If
        DoCopyDown(operCost, srcLi, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(down) = val)
        DoCopyDown(cost, srcLi, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(down) = val)
        DoCopyDown(weight, srcLi, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(down) = val)
        DoCopyDown(volume, srcLi, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(down) = val)
        DoCopyDown(notesInd, srcLi, Function(spec) CType(spec, Entities.Entity).Notes, Sub(spec, val) CType(spec, Entities.Entity).Notes(down) = val)
        DoCopyDown(realVInd, srcLi, Function(spec) spec.RealVoltage, Sub(spec, val) spec.RealVoltage(down) = val)
        DoCopyDown(reactiveVInd, srcLi, Function(spec) spec.ReactiveVoltage, Sub(spec, val) spec.ReactiveVoltage(down) = val)

        ' Failure modes are copied last, by the shared helper, into the same pack.
        If sel.c1 <= failMode AndAlso sel.c2 >= failMode Then
            UtilFuncs.CopyFailureModesDown(specs, srcLi, True, down)
        End If
        UndoStack.Push(down)

    End Sub

    ''' <summary>
    ''' The generator dialog is modal. Specs are generated only when it returns OK, and the Using
    ''' block disposes the form either way.
    ''' </summary>
    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click
        Using specGenForm As New frmGenerateSpecs(Of DieselGeneratorSpecGenerator, ucGeneratorSpecGenerator)

            If specGenForm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                specGenForm.SpecificationGenerator.Generate()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Activation only sets the flag. The tool strip is shown later, in OnApplicationIdle.
    ''' </summary>
    Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        _needGenBtn = True
    End Sub

    ''' <summary>
    ''' On deactivation the generator strip is hidden and moved back to tspTop, so it does not stay
    ''' in the parent window's tool area.
    ''' </summary>
    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        tsGenerator.Visible = False
        tsGenerator.Parent = tspTop
    End Sub

    ''' <summary>
    ''' "la" means copy-down is allowed and the selection reaches past the StringID column. "ls"
    ''' means whole rows are selected. The menu opens if either is true. For example, with la True
    ''' and ls False, only Copy Down appears, and the separator and the reset item are hidden.
    ''' </summary>
    Private Sub cmsSpecs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        Dim la As Boolean = UtilFuncs.CheckShouldCopyDown(Me, gridSpecs)
        If la Then
            la = gridSpecs.Selection.c2 > gridSpecs.Cols("StringID").Index
        End If
        Dim ls As Boolean = C1Common.FlexGrid.UtilFuncs.SelectedRows(gridSpecs, False).Count > 0
        e.Cancel = (Not la) AndAlso (Not ls)
        If Not e.Cancel Then
            cmsItemCopyDown.Visible = True
            tsMenuSepCopyReset.Visible = True
            tsMenuItemResetPerf.Visible = True
            If Not la Then
                cmsItemCopyDown.Visible = False
                tsMenuSepCopyReset.Visible = False
            End If
            If Not ls Then
                tsMenuSepCopyReset.Visible = False
                tsMenuItemResetPerf.Visible = False
            End If
        End If
    End Sub

End Class
