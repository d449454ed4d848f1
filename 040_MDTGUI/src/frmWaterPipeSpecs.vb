' Hosts a grid editor for the driver's water pipe specifications. On load the grid is bound to the
' driver's live list and per-spec event handlers are attached; on close the grid is rebound to an
' empty list and the handlers are removed. Adds and removes go through driver events, and this
' form pushes the undo pack each event carries onto its own undo stack. When a spec's unit system
' changes, the user is asked whether to convert the existing values, except while an undo or redo
' is running. Copy-down and grid sorting record their changes as undoable steps too.
Imports System.ComponentModel

Imports Common
Imports Common.Collections
Imports Common.Entities.GUI
Imports Common.GUI.Util
Imports Common.Databinding
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports C1Common.FlexGrid
Imports Common.Events
Imports Common.Threading
Imports System.Data.OleDb
Imports Common.Entities
Imports Common.Units

Partial Public Class frmWaterPipeSpecs
    Inherits MDTForm

#Region " Class Data "

    ''' <summary>
    ''' Message managers are shared by every instance of the form; the two failure managers report
    ''' why a driver add or remove was canceled.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    ''' <summary>
    ''' YES_NO style, so its LastResponse can decide whether spec_ChangedUnitSystem converts values.
    ''' </summary>
    Protected Shared ReadOnly MMConvertValues As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(450, 100), Nothing, "The following messages were reported while changing the unit system:", "", -1, True, False, "Unit System Change")

    ''' <summary>
    ''' Placeholder binding source; on close the grid is rebound to it so it stops referencing the
    ''' driver's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PIPESPEC_SRC As New UIDObservableKeyedBindingList(Of WaterPipeSpec)

    ''' <summary>
    ''' Tooltip text keyed by column name, read by gridSpecs_MouseMove; the shared constructor adds
    ''' more entries.
    ''' </summary>
    Private Shared ReadOnly PIPESPEC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
        {"Diameter", "The diameter of this kind of pipe."},
        {"MinorLossCoefficient", "Measures the minor loss to the change in velocity due to friction."},
        {"RoughnessCoefficient", "The internal roughness that determines the friction losses of a fluid moving through the pipe."}
    }

    ''' <summary>
    ''' Runs once, before any instance exists, so every form sees the full description set when
    ''' building tooltips.
    ''' </summary>
    Shared Sub New()
        UtilFuncs.AddSpecificationColumnDescriptions(PIPESPEC_PROP_DESC, "pipe")
        UtilFuncs.AddUnreliableColumnDescriptions(PIPESPEC_PROP_DESC, "pipe")
    End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Lets validation code outside this form test water pipe spec entries without opening the
    ''' form.
    ''' </summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester
    End Function
    ''' <summary>
    ''' The two TestEntry overloads split the work: the one taking a manager runs error checks, and
    ''' the one without runs task (to-do) checks, both against the singleton driver.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.Instance)
        End Function
        ''' <summary>
        ''' Checks every spec in the driver's list for the gridSpecs entry, testing each with
        ''' TestSpecNoFailModes; "FailModes" names the failure-mode column.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return ErrorTestUnreliables(entry, drv.WaterPipeSpecifications, "gridSpecs",
                                        AddressOf TestSpecNoFailModes, Nothing, "FailModes")
        End Function
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.Instance)
        End Function
        ''' <summary>
        ''' The function's own return variable serves as the log: the generic specification check
        ''' creates it, and each Check call then adds to that same log. The checks run in order:
        ''' diameter, roughness, minor loss, then failure modes.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(spec As WaterPipeSpec) As Log
            TestSpecNoFailModes = ErrorTestSpecification(spec, Nothing)
            spec.CheckDiameter(TestSpecNoFailModes)
            spec.CheckRoughnessCoefficient(TestSpecNoFailModes)
            spec.CheckMinorLossCoefficient(TestSpecNoFailModes)
            spec.CheckHasFailureModes(TestSpecNoFailModes)
        End Function
        ''' <summary>
        ''' Per-row usability test that UpdateRowErrorIndicators hands to the grid; the typed
        ''' Nothing picks the overload that takes a Log.
        ''' </summary>
        Public Shared Function Test(l As WaterPipeSpec) As Log
            Return l.VerifyUsability(CType(Nothing, Log))
        End Function
        Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return TaskTestUnreliables(entry, drv.WaterPipeSpecifications, "gridSpecs", Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Per-spec task check that looks for to-dos in the notes.
        ''' </summary>
        Public Shared Function TaskTest(l As WaterPipeSpec) As Log
            Return l.CheckNotesForToDos(CType(Nothing, Log), True)
        End Function
    End Class
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' Runs the base form's checks first, then merges the grid row errors into the same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

#End Region

#Region " Instance Data "

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to the driver; setting it to Nothing
    ''' on close detaches those handlers.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.Instance
    ''' <summary>
    ''' Shared by BeforeGridSort and AfterGridSort so that one sort becomes one undoable step.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of WaterPipeSpec)

    ''' <summary>
    ''' One failure-mode editor, reused as the drop-down of cddcFailModes for every row and closed
    ''' with the form.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes

    Private _notesBinder As FlexGridNoteEditorTie

    ' Events may be raised in a order that requires you to react to one of them by disposing of the
    ' undo packs for all subsequent events before doing an undo of the event that triggered the
    ' reaction.  To avoid this, we disable any such value changed events in this scenario.
    Private _doPromptConvert As Boolean = True

#End Region

#Region " Init "

    ''' <summary>
    ''' Order matters: the grid is initialized and bound before the FailModes editor, the per-spec
    ''' handlers, the notes tie and the unit-system data map are attached to its columns.
    ''' </summary>
    Overloads Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)

        RebindGrid(gridSpecs, myDriver.WaterPipeSpecifications, EMPTY_PIPESPEC_SRC, AddressOf list_SortApplied(Of WaterPipeSpec))

        cddcFailModes.DropDownForm = _fmEditor
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        AddAllPipeSpecHandlers()

        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        gridSpecs.Cols("UnitSystem").DataMap = WaterNetwork.UnitSystemDataMap

    End Sub
    ''' <summary>
    ''' The grid is rebound to the empty list first, and the handlers are removed while myDriver is
    ''' still set, because RemoveAllPipeSpecHandlers does nothing once myDriver is Nothing.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RebindGrid(gridSpecs, EMPTY_PIPESPEC_SRC, EMPTY_PIPESPEC_SRC, AddressOf list_SortApplied(Of WaterPipeSpec))

        RemoveAllPipeSpecHandlers()
        myDriver = Nothing

        _fmEditor.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        gridSpecs.ClearRowErrors(True, False)
    End Sub
#End Region

#Region " Add and Remove All Event Handlers "

    ''' <summary>
    ''' Does nothing when there is no driver; otherwise runs AddPipeSpecHandlers for every spec in
    ''' the driver's list.
    ''' </summary>
    Protected Sub AddAllPipeSpecHandlers()
        If myDriver Is Nothing Then Exit Sub
        ExecuteForEach(myDriver.WaterPipeSpecifications, Sub(b) AddPipeSpecHandlers(b), 500)
    End Sub
    ''' <summary>
    ''' Subscribes to reliability, affiliated-value and unit-system events. RemovePipeSpecHandlers
    ''' must undo exactly these subscriptions, so an override must change both.
    ''' </summary>
    Protected Overridable Sub AddPipeSpecHandlers(spec As WaterPipeSpec)
        If spec Is Nothing Then Exit Sub

        AddUnreliableHandlers(spec)

        UtilFuncs.AddAllAffiliatedValueEvents(spec, Me)

        AddHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem

    End Sub

    ''' <summary>
    ''' Mirror of AddAllPipeSpecHandlers, called on close before myDriver is cleared.
    ''' </summary>
    Protected Sub RemoveAllPipeSpecHandlers()
        If myDriver Is Nothing Then Exit Sub
        ExecuteForEach(myDriver.WaterPipeSpecifications, Sub(b) RemovePipeSpecHandlers(b), 500)
    End Sub
    Protected Overridable Sub RemovePipeSpecHandlers(spec As WaterPipeSpec)
        If spec Is Nothing Then Exit Sub

        RemoveUnreliableHandlers(spec)

        UtilFuncs.RemoveAllAffiliatedValueEvents(spec, Me)

        RemoveHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem
    End Sub

#End Region

#Region " Undo Stuff "

    ''' <summary>
    ''' Turns off the conversion prompt while an undo replays a unit-system change; OnAfterUndo
    ''' turns it back on.
    ''' </summary>
    Protected Overrides Sub OnBeforeUndo(e As UndoableEventArgs)
        _doPromptConvert = False
    End Sub

    Protected Overrides Sub OnBeforeRedo(e As UndoableEventArgs)
        _doPromptConvert = False
    End Sub

    ''' <summary>
    ''' The prompt is switched back on only after FinishEditing, so any value change that commits
    ''' the pending edit still runs with prompting off.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        ' Sometimes undoing this action may leave the focus in a textbox
        ' so the textbox refreshes its value, which fails validation 
        ' (for changing unit system, each item is mostly fine for the old unit 
        ' system, but may fail range after conversion).
        gridSpecs.FinishEditing()

        _doPromptConvert = True
    End Sub

    ''' <summary>
    ''' Same steps as OnAfterUndo, applied after a redo.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        ' Sometimes undoing this action may leave the focus in a textbox
        ' so the textbox refreshes its value, which fails validation 
        ' (for changing unit system, each item is mostly fine for the old unit 
        ' system, but may fail range after conversion).
        gridSpecs.FinishEditing()

        _doPromptConvert = True
    End Sub

    ''' <summary>
    ''' Runs only while prompting is on. The dialog appears only when WillShow is true, but
    ''' LastResponse is read either way, so an earlier answer can still lead to conversion. The
    ''' event's undo pack goes to ConvertAllUnits so the conversion is recorded with the change.
    ''' </summary>
    Private Sub spec_ChangedUnitSystem(sender As Specification, args As ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System))
        If _doPromptConvert Then
            If MMConvertValues.WillShow Then
                MMConvertValues.Show(New Log(LogCategories.Information, "You can convert all values to the new units system or you can keep the existing values and just assign new units.  Would you like to convert all values to the new units system?"))
            End If
            If MMConvertValues.LastResponse = GraphicalMessageManager.OperationResult.Yes Then
                sender.ConvertAllUnits(args.OldValue, args.NewValue, args.UndoPack)
            End If
        End If
    End Sub
#End Region

#Region " Highlighting used rows "

    Private Sub HighlightAllUsedSpecRows()

    End Sub

#End Region

#Region " Editing Grid "

#Region " Key Down - Copy, Paste, Delete "

    ''' <summary>
    ''' Ctrl+C copies the selected bound specs, and is left unhandled when nothing is selected.
    ''' Ctrl+V pastes into the driver's list, and Delete removes specs through the unreliable-grid
    ''' helper. Setting Handled keeps the grid from running its own handling for these keys.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        Dim ctrlHeld As Boolean = e.Control
        Dim pipespecs = myDriver.WaterPipeSpecifications

        If ctrlHeld AndAlso e.KeyCode = Keys.C Then
            Dim gotSpecs = gridSpecs.GetSelectedBoundRowItems(Of WaterPipeSpec)(True)
            If gotSpecs.Count > 0 Then
                CopyItemsToClipboard(gotSpecs, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf ctrlHeld AndAlso e.KeyCode = Keys.V Then
            PasteItemsFromClipboard(pipespecs, gridSpecs, True, "Water Pipe Specifications", String.Empty, MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then
            OnDeleteFromUnreliableGrid(gridSpecs, pipespecs, "Water Pipe Specification", String.Empty, Nothing, "FailModes")
            e.Handled = True
        End If
    End Sub

#End Region

#Region " Sort "

    ''' <summary>
    ''' Uses the sorted column's caption to describe the sort in its undo entry.
    ''' </summary>
    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
        BeforeGridSort(gridSpecs, _specSortUndo, "water pipe specification", gridSpecs.Cols(e.Col).Caption)
    End Sub
    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

#End Region

#End Region

#Region " Validating "

    ''' <summary>
    ''' Row errors come from MyDataTester.Test run on each bound WaterPipeSpec, and are merged into
    ''' the caller's log.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(
            gridSpecs.UpdateRowErrors(Of WaterPipeSpec)(AddressOf MyDataTester.Test, True, False)
            )
    End Function

#End Region

#Region " Global Change Events "

    ''' <summary>
    ''' Hooks the new spec's events, sets the form's default indexed property and pushes the
    ''' driver's undo pack, so the add can be undone from this form.
    ''' </summary>
    Private Sub myDriver_AddeddWaterPipeSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of WaterPipeSpec)) Handles myDriver.AddedWaterPipeSpecification
        AddPipeSpecHandlers(args.Item)

        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Shows the cancellation reasons. Nothing is pushed, and the third flag is False, unlike the
    ''' successful path.
    ''' </summary>
    Private Sub myDriver_AddWaterPipeSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of WaterPipeSpec)) Handles myDriver.AddWaterPipeSpecificationCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)

        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Unhooks the removed spec before pushing the undo pack for the removal.
    ''' </summary>
    Private Sub myDriver_RemovedWaterPipeSpecification(sender As Driver, args As ModifiedListWithUndoEventArgs(Of WaterPipeSpec)) Handles myDriver.RemovedWaterPipeSpecification
        RemovePipeSpecHandlers(args.Item)

        Me(False, True, True, True) = True

        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Same steps as the add-canceled handler, using the removal message manager.
    ''' </summary>
    Private Sub myDriver_RemoveWaterPipeSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of WaterPipeSpec)) Handles myDriver.RemoveWaterPipeSpecificationCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        Me(False, True, False, True) = True
    End Sub

#End Region

#Region " Fail Modes Editing "

    ''' <summary>
    ''' FailModes is an unbound column; its cell value is built from the row's spec by the shared
    ''' helper.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        GetUnboundFailureModeCellValue(Of WaterPipeSpec)(gridSpecs, e)
    End Sub

    ''' <summary>
    ''' Passes the failure-mode editor to the shared helper, which prepares editing for the current
    ''' cell.
    ''' </summary>
    Private Sub gridSpecs_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridSpecs.BeforeEdit
        ' Handle not selecting a cell
        SpecGridBeforeEdit(Of WaterPipeSpec)(gridSpecs, e, _fmEditor)
    End Sub
    ''' <summary>
    ''' Gives focus to the editor when it opens, so typing goes to the editor and not to the grid.
    ''' </summary>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' When the current column is FailModes, the cell value is rebuilt through the same
    ''' unbound-value path and shown in the drop-down control after editing.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim r = gridSpecs.Row, c = gridSpecs.Col

        If c = gridSpecs.Cols("FailModes").Index Then
            Dim args As New UnboundValueEventArgs(r, c, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, args)
            cddcFailModes.Value = args.Value
        End If

    End Sub

#End Region

#Region " Mouse Movement "

    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove
        ' Looks up hover tooltips in PIPESPEC_PROP_DESC, including the entries added by the shared
        ' constructor.
        C1Common.UtilFuncs.HandleAllToolTip(gridSpecs, PIPESPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region

#Region " Copy Down Methods "

    ''' <summary>
    ''' Passes the grid's current row spec, the driver's list and the current selection to the
    ''' shared copy-down helper, along with the column, the list index and the getter and setter.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of WaterPipeSpec, ValT), specSet As Action(Of WaterPipeSpec, ValT))
        UtilFuncs.DoCopyDown(Of WaterPipeSpec, ValT)(gridSpecs.GetBoundRowItem(Of WaterPipeSpec)(gridSpecs.Row), Driver.Instance.WaterPipeSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        ' The given record (li) will not be changed.  Everything below it (including rows
        ' not visible due to filtering or scrolling) will be set to the value of the selected cell(s) 
        ' in the given record.  Changing properties of the WaterPipeSpecification records
        ' below li will automatically update the selection lists for li.

        Dim refSpec = gridSpecs.GetBoundRowItem(Of WaterPipeSpec)(gridSpecs.Row)
        If refSpec Is Nothing Then Exit Sub

        Dim sel As CellRange = gridSpecs.Selection

        Dim costCol = gridSpecs.Cols("OperationalCost").Index,
                capitalCostCol = gridSpecs.Cols("Cost").Index,
                weightCol = gridSpecs.Cols("Weight").Index,
                volumeCol = gridSpecs.Cols("Volume").Index,
                diaCol = gridSpecs.Cols("Diameter").Index,
                roughCol = gridSpecs.Cols("RoughnessCoefficient").Index,
                lossCol = gridSpecs.Cols("MinorLossCoefficient").Index,
                fmCol = gridSpecs.Cols("FailModes").Index,
                notesCol = gridSpecs.Cols("Notes").Index,
                unitsCol = gridSpecs.Cols("UnitSystem").Index

        Dim pipeSpecifications = Driver.Instance.WaterPipeSpecifications
        ' li is the spec's position in the driver's list, not the grid row, so "below" follows
        ' list order, whatever sort or filter the grid shows.
        Dim li = pipeSpecifications.IndexOf(refSpec)

        Dim up As UndoPack

        ' Every setter below writes into this one Sequential pack, and it is pushed once at the
        ' end, so a single undo reverses the whole copy-down.
        up = New UndoPack("Copy all selected items from " & refSpec.GetTypeAndIDString & " down to all pipe specifications below.", ICompoundUndoable.BehaviorType.Sequential)

        ' Do operational cost
        DoCopyDown(costCol, li, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(up) = val)

        ' Do cost
        DoCopyDown(capitalCostCol, li, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(up) = val)

        ' Do weight
        DoCopyDown(weightCol, li, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(up) = val)

        ' Do diameter
        DoCopyDown(diaCol, li, Function(spec) spec.Diameter, Sub(spec, val) spec.Diameter(up) = val)

        ' Do roughness
        DoCopyDown(roughCol, li, Function(spec) spec.RoughnessCoefficient, Sub(spec, val) spec.RoughnessCoefficient(up) = val)

        ' Do loss
        DoCopyDown(lossCol, li, Function(spec) spec.MinorLossCoefficient, Sub(spec, val) spec.MinorLossCoefficient(up) = val)

        ' Do volume
        DoCopyDown(volumeCol, li, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(up) = val)

        ' Do notes
        DoCopyDown(notesCol, li, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(up) = val)

        ' Do unit system
        DoCopyDown(unitsCol, li, Function(spec) spec.UnitSystem, Sub(spec, val) spec.UnitSystem(up) = val)

        ' Do fail modes
        If sel.c1 <= fmCol AndAlso sel.c2 >= fmCol Then

            ' Failure modes are copied only when the selection spans their column: with fmCol = 5,
            ' a selection from column 3 to column 7 passes, while one from 6 to 7 skips them.
            CopyFailureModesDown(pipeSpecifications, li, True, up)

        End If

        ' Pushed even when no selected column matched any of the cases above.
        UndoStack.Push(up)

    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown allows it and the selection ends right of
    ''' StringID. For example, with StringID at index 1, a selection ending at column 1 cancels the
    ''' menu and one ending at column 2 opens it.
    ''' </summary>
    Private Sub cmsSpecs_Opening(sender As Object, e As CancelEventArgs) Handles cmsSpecs.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)
        If e.Cancel Then Return
        If gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index Then
            e.Cancel = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Both constructors pass their arguments to MDTForm and then build the designer controls.
    ''' </summary>
    Sub New(parent As Form)
        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
