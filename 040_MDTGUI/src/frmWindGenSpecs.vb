' Shows the driver's wind generator specifications in a FlexGrid form where they can be edited,
' copied, pasted, deleted, copied down, dragged out by their first column and bulk-created through
' a generator dialog. On load the grid is bound to the driver's collection and per-spec handlers
' are attached to every spec. On close the grid is rebound to an empty shared list and the
' handlers are removed. Driver add and remove events keep those handlers current and push the
' driver's undo packs onto this form's undo stack. The nested tester class supplies the wizard's
' error and task checks and the per-row error test that drives the grid's error indicators.
Imports Common
Imports Common.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Wizard.GUI
imports C1Common
imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports DRANONO.GUI.Controls
Imports Util

Public Class frmWindGenSpecs
    Inherits MDTForm

    ''' <summary>
    ''' Used by DisplayCancellationReasons when the driver cancels a removal; it shows an OK-style
    ''' box of 500 by 125 titled "Deletion Failed".
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager =
                         New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                               New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary>
    ''' Counterpart of MMRemoveFailed, used when the driver cancels an addition.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager =
                         New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                               New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Empty list created once in the shared constructor. OnLoad passes it as the grid's second
    ''' source, and OnFormClosed binds it as both sources so the grid stops showing the driver's
    ''' collection.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As UIDObservableKeyedBindingList(Of WindGeneratorSpec)

    ''' <summary>
    ''' Maps a property name to its tooltip text. It is filled once in the shared constructor and
    ''' read by the MouseMove tooltip handler.
    ''' </summary>
    Private Shared ReadOnly WGSPEC_PROP_DESC As Common.Collections.Dictionary(Of String, String)

    ''' <summary>
    ''' Gives the wizard a tester for this grid's entries, returning a new MyDataTester on each
    ''' call.
    ''' </summary>
    Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester
    End Function
    Private Sub HighlightAllUsedSpecRows()
        Dim allUsedSpecs As Common.Collections.IReadOnlyCollection(Of WindGeneratorSpec) _
        = MDT.UtilFuncs.FindAllUsedBusItemSpecifications(Of WindGeneratorSpec, WindGenerator) _
          (Function(b As Bus) b.WindGenerators, Function(bo As BusDesignOption) bo.WindGenerators)

        HighlightAllItemRows(gridSpecs, allUsedSpecs, "Highlight")
    End Sub
    ''' <summary>
    ''' The base form updates its own indicators first, and the per-row errors are then merged into
    ''' that same log, so the returned log holds both.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' The steps run in order: the grid is initialized, then bound, then gets its FailModes editor,
    ''' then spec handlers and the notes tie, and finally its header cells are merged once the
    ''' columns exist.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DefaultInitializeGrid(gridSpecs, True, True)

        ' Binds the grid to the driver's live collection, and list_SortApplied is passed for sorts
        ' applied to the list.
        RebindGrid(gridSpecs, myDriver.WindGeneratorSpecifications, EMPTY_SPEC_SRC,
                   AddressOf Me.list_SortApplied(Of WindGeneratorSpec))
        ' The FailModes column is edited through a drop-down that hosts the failure mode editor.
        ' The DropDownOpened and DropDownClosed handlers below keep focus and the shown value in
        ' step.
        cddcFailModes.DropDownForm = _fmEditor
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        ' Covers only the specs present now, while specs added later get their handlers in
        ' myDriver_AddedWindGeneratorSpecification.
        AddAllWindGeneratorSpecHandlers()
        ' Ties the Notes column to a note editor, which is closed again in OnFormClosed.
        _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridSpecs, "Notes")

        'This merges all but the real/reactive voltage into the column header and formats cells into one cell.
        MergeDownAllHeaderCells(gridSpecs, New String() {"RealVoltage", "ReactiveVoltage"})
        MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
    End Sub
    Sub New(parent As Form)
        MyBase.New(parent)

        InitializeComponent()
    End Sub
    Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Teardown mirrors OnLoad. The handlers must be removed before myDriver is set to Nothing,
    ''' because RemoveAllWindGeneratorSpecHandlers does nothing once myDriver is Nothing, and the
    ''' specs would keep their handlers to this form.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        tsGenerator.Parent = TopToolStripPanel
        RebindGrid(gridSpecs, EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, AddressOf Me.list_SortApplied(Of WindGeneratorSpec))
        RemoveAllWindGeneratorSpecHandlers()
        ' Assigning Nothing to a WithEvents field also unhooks every Handles myDriver.* handler,
        ' so driver events stop reaching the closed form.
        myDriver = Nothing
        _fmEditor.Close()
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Clears the base indicators first and then the grid's row errors.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        gridSpecs.ClearRowErrors(True, False)
    End Sub

    ''' <summary>
    ''' Tests each bound row's spec with MyDataTester.Test, which calls VerifyUsability, and merges
    ''' the results into errLog after ValidateLog has been applied to it.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog.Merge _
        (gridSpecs.UpdateRowErrors(Function(e As WindGeneratorSpec) MyDataTester.Test(e)))
    End Function

    ''' <summary>
    ''' Set to the singleton at construction, so the Handles myDriver.* handlers receive driver
    ''' events from the start until close clears it.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    ''' <summary>The Undo sort object.</summary>
    Private _specSortUndo As UndoableSort(Of WindGeneratorSpec)
    ''' <summary>
    ''' One editor per form. It is hosted by cddcFailModes, handed to SpecGridBeforeEdit and closed
    ''' on form close.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes

    Private _notesBinder As FlexGridNoteEditorTie

#Region " Add Spec Handlers "

    ''' <summary>
    ''' Attaches handlers to every spec in the driver's collection, and does nothing when myDriver
    ''' is Nothing.
    ''' </summary>
    Protected Sub AddAllWindGeneratorSpecHandlers()
        If myDriver IsNot Nothing Then ExecuteForEach(myDriver.WindGeneratorSpecifications,
                                                      Sub(b As WindGeneratorSpec) AddWindGeneratorSpecHandlers(b),
                                                      500)
    End Sub

    ''' <summary>
    ''' Null specs are ignored. Otherwise the unreliable-item handlers are attached first, then the
    ''' affiliated-value events with this form as the listener.
    ''' </summary>
    Protected Overridable Sub AddWindGeneratorSpecHandlers(spec As WindGeneratorSpec)
        If spec IsNot Nothing Then
            AddUnreliableHandlers(spec)
            AddAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of AddAllWindGeneratorSpecHandlers, run on close.
    ''' </summary>
    Protected Sub RemoveAllWindGeneratorSpecHandlers()
        If myDriver IsNot Nothing Then ExecuteForEach(myDriver.WindGeneratorSpecifications,
                                                      Sub(b As WindGeneratorSpec) RemoveWindGeneratorSpecHandlers(b),
                                                      500)
    End Sub

    ''' <summary>
    ''' Removes the same two groups that AddWindGeneratorSpecHandlers attaches, so overriding one of
    ''' them without the other leaves handlers behind.
    ''' </summary>
    Protected Overridable Sub RemoveWindGeneratorSpecHandlers(spec As WindGeneratorSpec)
        If spec IsNot Nothing Then
            RemoveUnreliableHandlers(spec)
            RemoveAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub

#End Region ' Add Spec Handlers

#Region " Undo and Redo "

    ''' <summary>
    ''' Ends any grid cell edit still in progress once the undo has been applied.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridSpecs.FinishEditing()
    End Sub

#End Region ' Undo and Redo

    ''' <summary>
    ''' Set when the form is activated and cleared on the next application idle, so the generator
    ''' toolstrip is placed at most once per activation.
    ''' </summary>
    Private _needGenBtn As Boolean = False

    ''' <summary>
    ''' Placement waits for idle, and the flag is cleared at once so later idle events do not move
    ''' the toolstrip again.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)

        If _needGenBtn Then
            tsGenerator.Visible = True
            PlaceToolStripRightMost _
            (tsGenerator, ParentAppForm())
            _needGenBtn = False
        End If
    End Sub

    ''' <summary>Handle the KeyDown event in the gridSpecs. Handles copy, paste, and delete</summary>
    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) _
    Handles gridSpecs.KeyDown
        Dim c As Boolean = e.Control
        Dim specs As IKeyedCollectionWithUndo(Of Guid, WindGeneratorSpec) = myDriver.WindGeneratorSpecifications

        ' Ctrl+C copies only the selected bound specs. With nothing selected the key is left
        ' unhandled for the grid.
        If c AndAlso e.KeyCode = Keys.C Then
            Dim selection = gridSpecs.GetSelectedBoundRowItems(Of WindGeneratorSpec)(True)
            If selection.Count > 0 Then
                CopyItemsToClipboard(selection, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf c AndAlso e.KeyCode = Keys.V Then
            PasteItemsFromClipboard(specs, gridSpecs, True, "Wind Generator Specifications", String.Empty,
                                    MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then
            OnDeleteFromUnreliableGrid(gridSpecs, specs, "Wind Generator Specification", String.Empty, Nothing, "FailModes")
            e.Handled = True
        End If

    End Sub

    ''' <summary>Determine what to do before sorting the gridSpecs.</summary>
    ''' <param name="sender">The gridSpecs.</param>
    ''' <param name="e">Specifies which column is being clicked.</param>
    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) _
    Handles gridSpecs.BeforeSort
        ' The sort undo field is shared with gridSpecs_AfterSort. The clicked column's caption is
        ' passed for the undo description.
        BeforeGridSort(Of WindGeneratorSpec) _
        (gridSpecs, _specSortUndo, "wind generator specification", gridSpecs.Cols(e.Col).Caption)
    End Sub

    ''' <summary>Determine what to do after sorting the gridSpecs.</summary>
    ''' <param name="sender">The gridSpecs.</param>
    ''' <param name="e">Specifies which column is being clicked.</param>
    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) _
    Handles gridSpecs.AfterSort
        ' Completes the sort undo started in gridSpecs_BeforeSort through the same field.
        AfterGridSort(Of WindGeneratorSpec) _
        (gridSpecs, _specSortUndo)
    End Sub

    ''' <summary>
    ''' A spec added through the driver gets its handlers at once, and its undo pack goes on this
    ''' form's stack so the addition can be undone here.
    ''' </summary>
    Private Sub myDriver_AddedWindGeneratorSpecification _
    (sender As Driver, args As ModifiedListWithUndoEventArgs(Of WindGeneratorSpec)) _
        Handles myDriver.AddedWindGeneratorSpecification
        AddWindGeneratorSpecHandlers(args.Item)

        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' A cancelled addition shows its reasons in the "Addition Failed" box and pushes no undo pack.
    ''' </summary>
    Private Sub myDriver_AddWindGeneratorSpecificationCanceled _
    (sender As Driver, args As ModifyListCanceledEventArgs(Of WindGeneratorSpec)) _
    Handles myDriver.AddWindGeneratorSpecificationCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True) = True
    End Sub

    ''' <summary>
    ''' The removed spec's handlers are detached before its undo pack is pushed.
    ''' </summary>
    Private Sub myDriver_RemovedWindGeneratorSpecification _
    (sender As Driver, args As ModifiedListWithUndoEventArgs(Of WindGeneratorSpec)) _
        Handles myDriver.RemovedWindGeneratorSpecification
        RemoveWindGeneratorSpecHandlers(args.Item)

        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' A cancelled removal shows its reasons in the "Deletion Failed" box and pushes nothing.
    ''' </summary>
    Private Sub myDriver_RemoveWindGeneratorSpecificationCanceled _
    (sender As Driver, args As ModifyListCanceledEventArgs(Of WindGeneratorSpec)) _
    Handles myDriver.RemoveWindGeneratorSpecificationCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True) = True
    End Sub

    ''' <summary>
    ''' The FailModes column is unbound, so its cell text comes from this shared helper.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
    Handles gridSpecs.GetUnboundValue
        GetUnboundFailureModeCellValue(Of WindGeneratorSpec)(gridSpecs, e)
    End Sub

    Private Sub gridSpecs_BeforeEdit(sender As Object, e As RowColEventArgs) _
    Handles gridSpecs.BeforeEdit
        SpecGridBeforeEdit(Of WindGeneratorSpec)(gridSpecs, e, _fmEditor)
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) _
    Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Only when the current cell is in FailModes is the cell's text recomputed through the
    ''' unbound-value handler and written into the drop-down control, so the control shows the
    ''' edited modes. Any other column is left alone.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) _
    Handles cddcFailModes.DropDownClosed
        Dim r As Integer = gridSpecs.Row
        Dim c As Integer = gridSpecs.Col
        If c = gridSpecs.Cols("FailModes").Index Then
            Dim args As New UnboundValueEventArgs(r, c, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, args)
            cddcFailModes.Value = args.Value
        End If

    End Sub

    ''' <summary>
    ''' With no button held, a tooltip is shown from WGSPEC_PROP_DESC. With the left button held
    ''' over column 0, a drag starts for a spec.
    ''' </summary>
    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) _
    Handles gridSpecs.MouseMove
        If e.Button = MouseButtons.None Then
            HandleAllToolTip(gridSpecs, WGSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = MouseButtons.Left Then
            Dim hit As HitTestInfo = gridSpecs.HitTest(e.X, e.Y)
            If hit.Column = 0 Then
                ' The dragged spec is the one on the grid's current row, not the row under the
                ' mouse.
                Dim spec As WindGeneratorSpec = gridSpecs.GetBoundRowItem(Of WindGeneratorSpec)(gridSpecs.Row)
                If spec IsNot Nothing Then
                    Dim spRep As New WindGeneratorDropRep(spec.StringID, spec)
                    ' The payload is a WindGeneratorDropRep stored under the "DropNode" format,
                    ' offering copy or link.
                    gridSpecs.DoDragDrop(New DataObject("DropNode", spRep),
                                         DragDropEffects.Copy Or DragDropEffects.Link)
                End If
            End If
        End If
    End Sub

#Region " Copy Down "

    ''' <summary>
    ''' Binds UtilFuncs.DoCopyDown to the current row's spec, the driver's collection and the
    ''' current selection. valGet reads one property and specSet writes it.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, [li] As Integer,
                                    valGet As Func(Of WindGeneratorSpec, ValT),
                                    specSet As Action(Of WindGeneratorSpec, ValT))
        UtilFuncs.DoCopyDown _
        (gridSpecs.GetBoundRowItem(Of WindGeneratorSpec)(gridSpecs.Row), Driver.INSTANCE.WindGeneratorSpecifications,
         gridSpecs.Selection, forCol, [li], valGet, specSet)
    End Sub

    ''' <summary>Do copy down for all selected specs regardless of which column the mouse was right clicked on.</summary>
    ''' <param name="sender">The context menu strip.</param>
    ''' <param name="e">Provides data about the event.</param>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) _
    Handles cmsItemCopyDown.Click
        Dim pack As UndoPack
        ' The whole copy-down happens only when the current row is bound to a spec.
        Dim spec As WindGeneratorSpec = gridSpecs.GetBoundRowItem(Of WindGeneratorSpec)(gridSpecs.Row)
        If spec IsNot Nothing Then
            Dim sel As CellRange = gridSpecs.Selection 'Get the selection before opening dialog, because it could change.
            ' Capacity is the column copied first, and its index is kept as invokeCol.
            Dim invokeCol As Integer = gridSpecs.Cols("Capacity").Index
            Dim opCostCol As Integer = gridSpecs.Cols("OperationalCost").Index
            Dim costCol As Integer = gridSpecs.Cols("Cost").Index
            Dim weightCol As Integer = gridSpecs.Cols("Weight").Index
            Dim volumeCol As Integer = gridSpecs.Cols("Volume").Index
            Dim failModesCol As Integer = gridSpecs.Cols("FailModes").Index
            Dim notesCol As Integer = gridSpecs.Cols("Notes").Index
            Dim rvCol As Integer = gridSpecs.Cols("RealVoltage").Index
            Dim gvCol As Integer = gridSpecs.Cols("ReactiveVoltage").Index


            Dim specs As IKeyedCollectionWithUndo(Of Guid, WindGeneratorSpec) = Driver.INSTANCE.WindGeneratorSpecifications
            ' The invoking spec's position in the driver's collection, from which values are
            ' copied downward.
            Dim invokeIndex As Integer = specs.IndexOf(spec)

            ' Every setter below writes into this one sequential pack, so a single undo reverts
            ' the whole copy-down across all columns.
            pack = New UndoPack("Copy all selected items from " & spec.GetTypeAndIDString _
                                    & " down to all wind generator specifications below.", ICompoundUndoable.BehaviorType.Sequential)
            DoCopyDown(Of Double)(invokeCol, invokeIndex, Function(s) s.Capacity, Sub(s, v) s.Capacity(pack) = v)
            DoCopyDown(Of Decimal)(opCostCol, invokeIndex, Function(s) s.OperationalCost, Sub(s, v) s.OperationalCost(pack) = v)
            DoCopyDown(Of Decimal)(costCol, invokeIndex, Function(s) s.Cost, Sub(s, v) s.Cost(pack) = v)
            DoCopyDown(Of Double)(weightCol, invokeIndex, Function(s) s.Weight, Sub(s, v) s.Weight(pack) = v)
            DoCopyDown(Of Double)(volumeCol, invokeIndex, Function(s) s.Volume, Sub(s, v) s.Volume(pack) = v)
            DoCopyDown(Of String)(notesCol, invokeIndex, Function(s) s.Notes, Sub(s, v) s.Notes(pack) = v)
            DoCopyDown(Of Double)(rvCol, invokeIndex, Function(s) s.RealVoltage, Sub(s, v) s.RealVoltage(pack) = v)
            DoCopyDown(Of Double)(gvCol, invokeIndex, Function(s) s.ReactiveVoltage, Sub(s, v) s.ReactiveVoltage(pack) = v)

            ' Failure modes are copied only when the selection's column range covers FailModes.
            ' For example, with FailModes at index 5, a selection from column 3 to 7 copies them
            ' and one from 3 to 4 does not.
            If sel.c1 <= failModesCol AndAlso sel.c2 >= failModesCol Then _
            CopyFailureModesDown(Of WindGeneratorSpec)(specs, invokeIndex, True, pack)
            UndoStack.Push(pack)
        End If
    End Sub

#End Region ' Copy down

    ''' <summary>
    ''' Generate runs only when the dialog returns OK, and the dialog is disposed on both paths.
    ''' </summary>
    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) _
    Handles tsbGenerateSpecs.Click
        Dim genFrm = New frmGenerateSpecs(Of WindGeneratorSpecGenerator, ucGeneratorSpecGenerator)
        If genFrm.ShowDialog = DialogResult.OK Then genFrm.SpecificationGenerator.Generate()
        genFrm.Dispose()
    End Sub

    Private Sub me_Activated(sender As Object, e As EventArgs) _
    Handles Me.Activated
        _needGenBtn = True
    End Sub

    ''' <summary>
    ''' Unlike activation, deactivation hides the toolstrip at once and moves it back to tspTop.
    ''' </summary>
    Private Sub me_Deactivate(sender As Object, e As EventArgs) _
    Handles Me.Deactivate
        tsGenerator.Visible = False
        tsGenerator.Parent = tspTop
    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown allows it and the selection reaches past
    ''' StringID. For example, with StringID at index 1, a selection ending at column 1 cancels the
    ''' menu and one ending at column 2 shows it.
    ''' </summary>
    Private Sub cmsSpecs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)

        If Not e.Cancel Then
            If gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <remarks>ERROR HANDLING - this class assumes that all entries have a name as required data.
    ''' TASK HANDLING - this class only considers the spec table to be a single entry and the data is complete when there is at least one spec populated.</remarks>
    Private Class MyDataTester
        Inherits DataTester
        ''' <summary>
        ''' Wizard error test, run against the singleton driver.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function
        ''' <summary>
        ''' Tests the whole collection and checks each spec with TestSpecNoFailModes. The grid and
        ''' the FailModes column are passed by name.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return ErrorTestUnreliables(entry, drv.WindGeneratorSpecifications, NameOf(gridSpecs),
                                        AddressOf TestSpecNoFailModes, Nothing,
                                        "FailModes")
        End Function

        ''' <summary>
        ''' Generic specification checks run first, then capacity, then whether any failure modes
        ''' exist, all collected into one log.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(spec As WindGeneratorSpec) As Logging.Log
            Dim log As Log = ErrorTestSpecification(spec, Nothing)
            spec.CheckCapacity(log)
            spec.CheckHasFailureModes(log)
            Return log
        End Function

        ''' <summary>
        ''' Per-row test behind UpdateRowErrorIndicators.
        ''' </summary>
        Public Shared Function Test(l As WindGeneratorSpec) As Common.Logging.Log
            Return l.VerifyUsability(Nothing)
        End Function
        ''' <summary>
        ''' Wizard task test, run against the singleton driver.
        ''' </summary>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry) As Common.Logging.Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function
        Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return TaskTestUnreliables(entry, drv.WindGeneratorSpecifications, NameOf(gridSpecs),
                                                              Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Per-spec task check, which looks at the spec's notes for to-dos.
        ''' </summary>
        Public Shared Function TaskTest(l As WindGeneratorSpec) As Common.Logging.Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function
    End Class
    ''' <summary>
    ''' Runs once, before any shared member is used. The Capacity text is added first, and the
    ''' shared helpers then add the generic, voltage and failure-mode column descriptions to the
    ''' same map.
    ''' </summary>
    Shared Sub New()
        'Making the supplied collection empty at first.
        EMPTY_SPEC_SRC = New UIDObservableKeyedBindingList(Of WindGeneratorSpec)

        Dim propDesc As New Common.Collections.Dictionary(Of String, String)
        propDesc.Add(NameOf(WindGeneratorSpec.Capacity),
                     "The maximum amount of power the wind generator can supply (kW).")
        WGSPEC_PROP_DESC = propDesc
        AddSpecificationColumnDescriptions(WGSPEC_PROP_DESC, "wind generator")
        AddVoltageColumnDescriptions(WGSPEC_PROP_DESC, "wind generator", Nothing)
        AddSpecificationFailureModeColumnDescription(WGSPEC_PROP_DESC, "wind generator", "FailModes")
    End Sub
End Class
