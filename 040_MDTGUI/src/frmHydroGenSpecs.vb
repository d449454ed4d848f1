' Edits the driver's list of hydro generator specifications in a flex grid, with copy, paste,
' delete, sort, copy-down and undo. OnLoad binds the grid to the driver's list, fits the
' failure-mode drop-down editor and notes editor into their columns, and attaches
' per-specification handlers. Driver add and remove events then attach or detach those handlers
' and push the driver's undo packs. OnFormClosed undoes this setup: it rebinds to an empty list
' and removes the handlers before releasing the driver. Activation sets a flag that the next idle
' pass uses to show the generator toolstrip.
Imports System.ComponentModel, Common.Collections, Common.Databinding, Common.Events, Common.Logging, Common.Logging.UtilFuncs,
    Common.Logging.GUI, Common.Undoing, Common.Wizard.GUI, Common.Threading, C1.Win.C1FlexGrid,
    C1.Win.C1Input, DRANONO.GUI.Controls, Common.Entities, Common.Entities.GUI, C1Common, C1Common.FlexGrid, MDT.GUI.UtilFuncs

Partial Public Class frmHydroGenSpecs

#Region "Log Message Managers"
    ''' <summary>
    ''' Shown through DisplayCancellationReasons when the driver reports that a removal or addition
    ''' was cancelled.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
#End Region

#Region "Class Fields"
    ''' <summary>
    ''' Empty list passed as the second list to every RebindGrid call, and as the bound list on
    ''' close so the grid no longer shows the driver's specifications.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As New UIDObservableKeyedBindingList(Of HydroGeneratorSpec)

    ''' <summary>
    ''' Column name to tooltip text, filled once by the shared constructor and read on every hover
    ''' in gridSpecs_MouseMove.
    ''' </summary>
    Private Shared ReadOnly HGSPEC_PROP_DESC As IDictionary(Of String, String)

#Region "Driver Objects"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive driver events; assigning Nothing in
    ''' OnFormClosed unhooks all of them at once.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE
#End Region
    ''' <summary>
    ''' Handed to both BeforeGridSort and AfterGridSort so the two sort handlers work on the same
    ''' undo record.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of HydroGeneratorSpec)
    ''' <summary>
    ''' For editing failure modes in the flex grid.
    ''' </summary>
    Private ReadOnly _fmEditor As ucEditFailureModes = New ucEditFailureModes
    ''' <summary>
    ''' Created in OnLoad after the grid is bound and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie


    ''' <summary>
    ''' Set on activation and cleared on the next idle pass, so the toolstrip is placed once per
    ''' activation rather than on every idle event.
    ''' </summary>
    Private _needGenBtn As Boolean = False
#End Region

#Region "Constructors and Destructors"
    ''' <summary>
    ''' Runs once per type; the Capacity text is added by hand and the helpers then add the shared
    ''' specification, voltage and failure-mode column texts for the "hydro generator" wording.
    ''' </summary>
    Shared Sub New()
        Dim hgs As New Dictionary(Of String, String)
        hgs.Add("Capacity", "The maximum amount of power the hydro generator can supply (kW).")

        HGSPEC_PROP_DESC = hgs

        AddSpecificationColumnDescriptions(HGSPEC_PROP_DESC, "hydro generator")
        AddVoltageColumnDescriptions(HGSPEC_PROP_DESC, "hydro generator", Nothing)
        AddSpecificationFailureModeColumnDescription(HGSPEC_PROP_DESC, "hydro generator", "FailModes")
    End Sub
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

#Region "DataTester"
    ''' <summary>
    ''' Gives the wizard a tester that validates this form's data through Driver.INSTANCE, without
    ''' needing an open form.
    ''' </summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester()
    End Function

    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' Error pass: each specification gets the shared unreliable-item checks plus
        ''' TestSpecNoFailModes, and failures are tied to the gridSpecs grid and its FailModes
        ''' column.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            Return ErrorTestUnreliables(entry, drv.HydroGeneratorSpecifications, "gridSpecs", Function(spec) TestSpecNoFailModes(spec), Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Runs the generic specification checks first, then appends the capacity and
        ''' has-failure-modes checks to the same log, so one log carries every error for the spec.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(ByVal spec As HydroGeneratorSpec) As Log
            Dim errLog = DataTester.ErrorTestSpecification(spec, Nothing)
            spec.CheckCapacity(errLog)
            spec.CheckHasFailureModes(errLog)
            Return errLog
        End Function
        ''' <summary>
        ''' Per-row check used by UpdateRowErrorIndicators; it starts from Nothing, so the log holds
        ''' only this spec's usability results.
        ''' </summary>
        Public Shared Function Test(ByVal l As HydroGeneratorSpec) As Log
            Dim errLog As Log = Nothing
            errLog = l.VerifyUsability(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Task pass, separate from the error pass above: it gathers to-do style items rather than
        ''' errors for the same list and columns.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            Return TaskTestUnreliables(entry, drv.HydroGeneratorSpecifications, "gridSpecs", Nothing, "FailModes")
        End Function


        ''' <summary>
        ''' Reports to-do markers found in a single specification's notes.
        ''' </summary>
        Public Shared Function TaskTest(l As HydroGeneratorSpec) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function
    End Class
#End Region

#Region "Functions"

    ''' <summary>
    ''' The base indicators are updated first, and the per-row grid errors are merged into the log
    ''' they return.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function
    ''' <summary>
    ''' Setup order: grid defaults, then binding, then the column editor, then handlers on the
    ''' now-bound items, then the notes tie, then header merging once the columns exist.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        DefaultInitializeGrid(gridSpecs, True, True)
        gridSpecs.RebindGrid(myDriver.HydroGeneratorSpecifications, EMPTY_SPEC_SRC, AddressOf list_SortApplied)

        ' The drop-down form has to be assigned before the control becomes the FailModes column
        ' editor, so the first edit opens the failure-mode editor.
        cddcFailModes.DropDownForm = _fmEditor
        'also setup the editor within the grid:
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        AddAllHydroGeneratorSpecHandlers()

        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        'merge and format cells...
        MergeDownAllHeaderCells(gridSpecs, {"RealVoltage", "ReactiveVoltage"})
        ' The two voltage columns are merged and formatted as a pair under one header.
        MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
    End Sub
    ''' <summary>
    ''' The toolstrip goes back to its panel first, then the grid is emptied and handlers are
    ''' removed while myDriver is still set, and only then are the driver and editors released.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        'put the toolstrip back in the tspTop panel or it may not show next time (when it's needed)
        tsGenerator.Parent = TopToolStripPanel

        'remove data

        gridSpecs.RebindGrid(EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, AddressOf list_SortApplied)

        ' Must run before myDriver is set to Nothing: the remove routine skips all work when
        ' myDriver is Nothing, which would leave handlers attached to every specification.
        RemoveAllHydroGeneratorSpecHandlers()

        'Unsubscribe() from events of Driver
        myDriver = Nothing

        'close failure mode editor
        _fmEditor.Close()

        'close the Notes editor...
        _notesBinder.Close()
    End Sub
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Clears the per-row error marks added by UpdateRowErrorIndicators on top of the base
        ' clearing.
        gridSpecs.ClearRowErrors(True, False)
    End Sub

#Region "Subscribe/Unsubscribe"
    Protected Sub AddAllHydroGeneratorSpecHandlers()
        If Not (myDriver Is Nothing) Then
            ' Nothing is attached when the driver has already been released.
            ExecuteForEach(myDriver.HydroGeneratorSpecifications, Sub(b) AddHydroGeneratorSpecHandlers(b), 500)
        End If
    End Sub
    ''' <summary>
    ''' Null specifications are ignored, so callers can pass event items without checking them
    ''' first.
    ''' </summary>
    Protected Overridable Sub AddHydroGeneratorSpecHandlers(ByVal spec As HydroGeneratorSpec)
        If Not (spec Is Nothing) Then
            AddUnreliableHandlers(spec)
            AddAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub
    Protected Sub RemoveAllHydroGeneratorSpecHandlers()
        If Not (myDriver Is Nothing) Then
            ExecuteForEach(myDriver.HydroGeneratorSpecifications, Sub(b) RemoveHydroGeneratorSpecHandlers(b), 500)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of AddHydroGeneratorSpecHandlers and must detach the same two groups of handlers.
    ''' </summary>
    Protected Overridable Sub RemoveHydroGeneratorSpecHandlers(ByVal spec As HydroGeneratorSpec)
        If Not (spec Is Nothing) Then
            RemoveUnreliableHandlers(spec)
            RemoveAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub
#End Region

#Region "Undo/Redo"
    ''' <summary>
    ''' Commits any open cell edit so the grid redisplays the values the undo restored.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        'Make sure the DataGridView doesn't hold on to old information
        gridSpecs.FinishEditing()
    End Sub
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        'Make sure the DataGridView doesn't hold on to old information
        gridSpecs.FinishEditing()
    End Sub
#End Region

    ''' <summary>
    ''' Runs when the flag is set: it shows the toolstrip and docks it right-most on the parent
    ''' application form, then clears the flag.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)

        If _needGenBtn Then
            tsGenerator.Visible = True

            PlaceToolStripRightMost(tsGenerator, ParentAppForm)

            _needGenBtn = False
        End If
    End Sub

    ''' <summary>
    ''' Collects every specification referenced by a hydro generator and marks those rows in the
    ''' grid with the "Highlight" style.
    ''' </summary>
    Private Sub HighlightAllUsedSpecRows()
        Dim allUsedSpecs = FindAllUsedBusItemSpecifications(Of HydroGeneratorSpec, HydroGenerator)(Function(b) b.HydroGenerators, Function(bo) bo.HydroGenerators)
        UtilFuncs.HighlightAllItemRows(gridSpecs, allUsedSpecs, "Highlight")
    End Sub

    ''' <summary>
    ''' Ctrl+C copies the selected rows, Ctrl+V pastes into the driver's list, and Delete removes
    ''' through the unreliable-item helper so failure modes are handled too; setting Handled keeps
    ''' the grid's own key handling from also running.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        Dim ctrl As Boolean = e.Control

        Dim l = myDriver.HydroGeneratorSpecifications
        If (ctrl AndAlso (e.KeyCode = Keys.C)) Then
            Dim selSpecs = gridSpecs.GetSelectedBoundRowItems(Of HydroGeneratorSpec)(True)
            ' With no bound rows selected the key is left unhandled, so the grid's default Ctrl+C
            ' behaviour still applies.
            If selSpecs.Count > 0 Then
                CopyItemsToClipboard(selSpecs, "Archive", Nothing, Nothing)

                e.Handled = True
            End If
        ElseIf ((ctrl AndAlso (e.KeyCode = Keys.V))) Then
            PasteItemsFromClipboard(Of Guid, HydroGeneratorSpec)(l, gridSpecs, True, "Hydro Generator Specifications", String.Empty, MMPasteErrors)

            e.Handled = True
        ElseIf (e.KeyCode = Keys.Delete) Then
            OnDeleteFromUnreliableGrid(gridSpecs, l, "Hydro Generator Specification", String.Empty, Nothing, "FailModes")

            e.Handled = True
        End If
    End Sub

    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
        ' The clicked column's caption becomes part of the undo description for the sort.
        BeforeGridSort(gridSpecs, _specSortUndo, "hydro generator specification", gridSpecs.Cols(e.Col).Caption)
    End Sub
    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

    ''' <summary>
    ''' Re-tests every bound row with MyDataTester.Test and merges the per-row results into the
    ''' caller's log.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog.Merge(Nothing, gridSpecs.UpdateRowErrors(Of HydroGeneratorSpec)(Function(e) MyDataTester.Test(e)))
    End Function

    ''' <summary>
    ''' The new item gets its handlers before the undo pack is pushed, so edits made later through
    ''' undo or redo are tracked.
    ''' </summary>
    Private Sub myDriver_AddedHydroGeneratorSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec)) Handles myDriver.AddedHydroGeneratorSpecification
        AddHydroGeneratorSpecHandlers(args.Item)

        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Cancelled additions show their reasons and push no undo pack, because the list did not
    ''' change.
    ''' </summary>
    Private Sub myDriver_AddHydroGeneratorSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of HydroGeneratorSpec)) Handles myDriver.AddHydroGeneratorSpecificationCanceled
        DisplayCancellationReasons(args, MMAddFailed)

        Me(False, True, False) = True
    End Sub

    ''' <summary>
    ''' Handlers are detached from the removed item, but its undo pack is kept so the removal can be
    ''' reverted.
    ''' </summary>
    Private Sub myDriver_RemovedHydroGeneratorSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of HydroGeneratorSpec)) Handles myDriver.RemovedHydroGeneratorSpecification
        RemoveHydroGeneratorSpecHandlers(args.Item)

        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_RemoveHydroGeneratorSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of HydroGeneratorSpec)) Handles myDriver.RemoveHydroGeneratorSpecificationCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)

        Me(False, True, False) = True
    End Sub

    ''' <summary>
    ''' The FailModes column is unbound, and its display text is computed from the row's
    ''' specification each time the grid asks for it.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        GetUnboundFailureModeCellValue(Of HydroGeneratorSpec)(gridSpecs, e)
    End Sub

    ''' <summary>
    ''' Prepares the failure-mode editor with the row being edited before the grid opens its editor.
    ''' </summary>
    Private Sub gridSpecs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit
        SpecGridBeforeEdit(Of HydroGeneratorSpec)(gridSpecs, e, _fmEditor)
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' After the drop-down closes, the cell text is rebuilt by calling the unbound-value handler
    ''' directly with a made-up argument, and the result is copied into the control so it shows the
    ''' edited failure modes.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row = gridSpecs.Row
        Dim col = gridSpecs.Col

        If col = gridSpecs.Cols("FailModes").Index Then
            'set the controls value to the new failure mode string.
            Dim fmNoSpecCells As New UnboundValueEventArgs(row, col, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, fmNoSpecCells)

            cddcFailModes.Value = fmNoSpecCells.Value
        End If
    End Sub

    ''' <summary>
    ''' With no button held the grid shows column tooltips from HGSPEC_PROP_DESC; holding the left
    ''' button over column 0 starts a drag of the current row's specification.
    ''' </summary>
    Private Sub gridSpecs_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSpecs.MouseMove
        If e.Button = Windows.Forms.MouseButtons.None Then
            gridSpecs.HandleAllToolTip(HGSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf (e.Button = Windows.Forms.MouseButtons.Left) Then
            'Is it the name button being pushed down?
            Dim ht = gridSpecs.HitTest(e.X, e.Y)

            If ht.Column() = 0 Then
                Dim spec = gridSpecs.GetBoundRowItem(Of HydroGeneratorSpec)(gridSpecs.Row)
                If Not (spec Is Nothing) Then
                    Dim node As New HydroGeneratorDropRep(spec.StringID, spec)
                    ' The drop target must accept the "DropNode" format; both copy and link are
                    ' offered.
                    gridSpecs.DoDragDrop(New System.Windows.Forms.DataObject("DropNode", node), DragDropEffects.Copy Or DragDropEffects.Link)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the current row's specification, the driver's list and the grid selection, so each
    ''' call below only supplies a column, a start index and the getter and setter.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of HydroGeneratorSpec, ValT), specSet As Action(Of HydroGeneratorSpec, ValT))
        UtilFuncs.DoCopyDown(gridSpecs.GetBoundRowItem(Of HydroGeneratorSpec)(gridSpecs.Row),
            Driver.INSTANCE.HydroGeneratorSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub
    ''' <summary>
    ''' Every setter writes into one UndoPack, and it is pushed once at the end, so the whole
    ''' copy-down undoes as a single step.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim selSpec = gridSpecs.GetBoundRowItem(Of HydroGeneratorSpec)(gridSpecs.Row)
        If selSpec Is Nothing Then Exit Sub

        Dim sel = gridSpecs.Selection
        Dim capInd = gridSpecs.Cols("Capacity").Index
        Dim opCostInd = gridSpecs.Cols("OperationalCost").Index
        Dim purCostInd = gridSpecs.Cols("Cost").Index
        Dim massInd = gridSpecs.Cols("Weight").Index
        Dim volInd = gridSpecs.Cols("Volume").Index
        Dim fmInd = gridSpecs.Cols("FailModes").Index

        Dim notesInd = gridSpecs.Cols("Notes").Index

        Dim reVoltInd = gridSpecs.Cols("RealVoltage").Index
        Dim imVoltInd = gridSpecs.Cols("ReactiveVoltage").Index

        Dim prov = Driver.INSTANCE.HydroGeneratorSpecifications

        ' Position of the current specification in the driver's list; the specifications below it
        ' receive the copied values.
        Dim le = prov.IndexOf(selSpec)
        Dim undo As New UndoPack("Copy all selected items from " & selSpec.GetTypeAndIDString & " down to all hydro generator specifications below.")

        DoCopyDown(capInd, le, Function(spec) spec.Capacity, Sub(spec, val) spec.Capacity(undo) = val)
        DoCopyDown(opCostInd, le, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(undo) = val)
        DoCopyDown(purCostInd, le, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(undo) = val)
        DoCopyDown(massInd, le, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(undo) = val)
        DoCopyDown(volInd, le, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(undo) = val)
        DoCopyDown(notesInd, le, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(undo) = val)

        DoCopyDown(reVoltInd, le, Function(spec) spec.RealVoltage, Sub(spec, val) spec.RealVoltage(undo) = val)
        DoCopyDown(imVoltInd, le, Function(spec) spec.ReactiveVoltage, Sub(spec, val) spec.ReactiveVoltage(undo) = val)

        'only when the current selection intersects with the fm column should we go through the failure 
        'modes. 
        If sel.c1 <= fmInd AndAlso sel.c2 >= fmInd Then
            CopyFailureModesDown(prov, le, True, undo)
        End If
        UndoStack.Push(undo)
    End Sub

    ''' <summary>
    ''' The generator dialog is modal and is disposed by Using; specifications are generated only if
    ''' the user confirms with OK.
    ''' </summary>
    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click
        Using frm As New frmGenerateSpecs(Of HydroGeneratorSpecGenerator, ucGeneratorSpecGenerator)

        'launch form
        If frm.ShowDialog() = DialogResult.OK Then
            'generate specifications
            frm.SpecificationGenerator.Generate()
        End If
        End Using
    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Only the flag is set here; the toolstrip is shown on the next idle pass in
    ''' OnApplicationIdle.
    ''' </summary>
    Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        _needGenBtn = True
    End Sub
    ''' <summary>
    ''' Hides the toolstrip and returns it to tspTop so it does not stay on the parent form while
    ''' another form is active.
    ''' </summary>
    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        tsGenerator.Visible = False
        tsGenerator.Parent = tspTop
    End Sub

    ''' <summary>
    ''' The menu opens only if CheckShouldCopyDown allows it and the selection reaches past
    ''' StringID; for example, with StringID at 1, a selection ending at column 1 cancels the menu
    ''' and one ending at column 3 opens it.
    ''' </summary>
    Private Sub cmsSpecs_Opening(sender As Object, e As CancelEventArgs) Handles cmsSpecs.Opening

        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)

        If Not e.Cancel Then
            If gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If


    End Sub
#End Region

End Class
