' Shows the driver's diesel tank specifications in a flex grid and keeps the grid, per-spec event
' handlers and the undo stack in step with the driver's list. OnLoad binds the grid and attaches
' handlers to every spec. Driver add/remove events attach or detach handlers for the affected spec
' and push its undo pack. OnFormClosed reverses this in the reverse order. Activation sets a flag
' that the next idle pass consumes to show the generator tool strip in the parent form;
' deactivation hides it again. The nested MyDataTester supplies the error and task checks used by
' both the wizard and the grid's row error marks.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Threading
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports DRANONO
Imports DRANONO.Extensions
Imports DRANONO.GUI.Controls

Public Partial Class frmDieselTankSpecs
    Inherits MDTForm

#Region "Protected Shared Fields"

    ''' <summary>
    ''' Shown by myDriver_RemoveDieselTankSpecificationCanceled when the driver refuses a removal;
    ''' shared by every instance of the form.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(
                                                  PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
                                                  New Size(500, 125), Nothing, "", "", -1, True, False,
                                                  "Deletion Failed")

    ''' <summary>
    ''' Shown by myDriver_AddDieselTankSpecificationCanceled when the driver refuses an addition.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(
                                                  PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
                                                  New Size(500, 125), Nothing, "", "", -1, True, False,
                                                  "Addition Failed")

#End Region 'Protected Shared Fields

#Region "Private Shared Fields"

    ''' <summary>
    ''' An empty list the grid is rebound to on close, so the closed form no longer binds to the
    ''' driver's collection; it is also passed as the second source on load.
    ''' </summary>
    Private Shared ReadOnly EMPTY_DTSPEC_SRC As New UIDObservableKeyedBindingList(Of DieselTankSpec)

    ''' <summary>
    ''' Tooltip text keyed by column name for gridSpecs_MouseMove; the shared constructor adds the
    ''' general specification columns to it.
    ''' </summary>
    Private Shared ReadOnly DTSPEC_PROP_DESC As _
            IDictionary(Of String, String) =
            New Dictionary(Of String, String) From _
            {
                {"Capacity", "The maximum amount of fuel the diesel tank can hold (gallons)."}
            }

#End Region 'Private Shared Fields

#Region "Private Fields"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the driver events attach; setting it to
    ''' Nothing in OnFormClosed detaches them.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    ''' <summary>
    ''' Sort undo state handed to both BeforeGridSort and AfterGridSort so a column sort can be
    ''' undone.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of DieselTankSpec)

    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Set on each activation and cleared by OnApplicationIdle once the generator strip has been
    ''' placed, so placement happens once per activation.
    ''' </summary>
    Private _needGenBtn As Boolean = False

#End Region 'Private Fields

#Region "Constructors"

    ''' <summary>
    ''' Runs once before the first instance is created, so the shared description dictionary is
    ''' filled before any tooltip lookup.
    ''' </summary>
    Shared Sub New()
        UtilFuncs.AddSpecificationColumnDescriptions(DTSPEC_PROP_DESC, "diesel tank")
    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

#End Region 'Constructors

#Region "Public Shared Methods"

    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester()
    End Function

#End Region 'Public Shared Methods

#Region "Public Methods"

    ''' <summary>
    ''' Base indicators are updated first, and the per-row spec errors are then merged into the same
    ''' log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

#End Region 'Public Methods

#Region "Protected Methods"

    ''' <summary>
    ''' The grid is initialised before binding, and handlers are attached only after binding so
    ''' every spec in the bound list gets them.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        gridSpecs.DefaultInitializeGrid(True, True)

        gridSpecs.RebindGrid(myDriver.DieselTankSpecifications, EMPTY_DTSPEC_SRC, AddressOf list_SortApplied)
        AddAllDieselTankSpecHandlers()

        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, NameOf(DieselTankSpec.Notes))
    End Sub

    ''' <summary>
    ''' Handlers are removed before myDriver is cleared, because RemoveAllDieselTankSpecHandlers
    ''' does nothing once myDriver is Nothing. The tool strip is first returned to
    ''' TopToolStripPanel.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        tsGenerator.Parent = TopToolStripPanel
        gridSpecs.RebindGrid(EMPTY_DTSPEC_SRC, EMPTY_DTSPEC_SRC, AddressOf list_SortApplied)
        RemoveAllDieselTankSpecHandlers()
        myDriver = Nothing
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        gridSpecs.ClearRowErrors(True, False)
    End Sub

    ''' <summary>
    ''' Does nothing when myDriver is Nothing, as happens after the form has closed.
    ''' </summary>
    Protected Sub AddAllDieselTankSpecHandlers()
        If myDriver IsNot Nothing Then
            ExecuteForEach(myDriver.DieselTankSpecifications, Sub(b) AddDieselTankSpecHandlers(b), 500)
        End If
    End Sub

    ''' <summary>
    ''' Pairs with RemoveDieselTankSpecHandlers; both must attach and detach the same set so no
    ''' handler outlives the form.
    ''' </summary>
    Protected Overridable Sub AddDieselTankSpecHandlers(spec As DieselTankSpec)
        If spec IsNot Nothing Then
            AddUnreliableHandlers(spec)
            UtilFuncs.AddAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub

    Protected Sub RemoveAllDieselTankSpecHandlers()
        If myDriver IsNot Nothing Then
            ExecuteForEach(myDriver.DieselTankSpecifications, Sub(b) RemoveDieselTankSpecHandlers(b), 500)
        End If
    End Sub

    Protected Overridable Sub RemoveDieselTankSpecHandlers(spec As DieselTankSpec)
        If spec IsNot Nothing Then
            RemoveUnreliableHandlers(spec)
            UtilFuncs.RemoveAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub

    ''' <summary>
    ''' Ends any open cell edit so the grid shows the values restored by the undo.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)

        ' Placement waits for idle after activation so the parent form's tool strip is ready to
        ' accept it.
        If _needGenBtn Then
            tsGenerator.Visible = True
            UtilFuncs.PlaceToolStripRightMost(tsGenerator, ParentAppForm())
            _needGenBtn = False
        End If
    End Sub

#End Region 'Protected Methods

#Region "Private Methods"

    ''' <summary>
    ''' Finds every spec referenced by a diesel tank in any microgrid or design option and marks
    ''' those rows with the "Highlight" style.
    ''' </summary>
    Private Sub HighlightAllUsedSpecRows()
        Dim usedSpecs As IReadOnlyCollection(Of DieselTankSpec) =
                MDT.UtilFuncs.FindAllUsedMicrogridItemSpecifications(Of DieselTankSpec, DieselTank)(
                    Function(mg As Microgrid) mg.DieselTanks, Function(mdo As MicrogridDesignOption) mdo.DieselTanks)
        UtilFuncs.HighlightAllItemRows(gridSpecs, usedSpecs, "Highlight")
    End Sub

#Region "Event Handlers"

    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        ' shiftP holds the Control modifier, so the shortcuts are Ctrl+C, Ctrl+V and Delete.
        Dim shiftP As Boolean = e.Control

        Dim specCol As IKeyedCollectionWithUndo(Of Guid, DieselTankSpec) = myDriver.DieselTankSpecifications

        Dim selectedSpecs As IReadOnlyCollection(Of DieselTankSpec)

        If shiftP AndAlso e.KeyCode = Keys.C Then
            selectedSpecs = gridSpecs.GetSelectedBoundRowItems(Of DieselTankSpec)(True)
            ' Copy marks the key handled only when rows are selected; otherwise the grid still
            ' gets the key.
            If selectedSpecs.Count > 0 Then
                UtilFuncs.CopyItemsToClipboard(selectedSpecs, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf shiftP AndAlso e.KeyCode = Keys.V Then
            UtilFuncs.PasteItemsFromClipboard(specCol, gridSpecs, True,
                                              "Diesel Tank Specifications",
                                              String.Empty, MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then
            UtilFuncs.DeleteSelectedItems(gridSpecs, specCol,
                                          EachWordUpper(GetTypeName(Of DieselTankSpec)("Name")),
                                          String.Empty, Nothing, True)
            e.Handled = True
        End If
    End Sub

    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
        UtilFuncs.BeforeGridSort(gridSpecs, _specSortUndo, "diesel tank specification",
                                 gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each bound spec is checked with MyDataTester.Test, and the resulting row errors are
        ' merged into errLog.
        Return errLog.Merge(gridSpecs.UpdateRowErrors(Function(e As DieselTankSpec) MyDataTester.Test(e), True, False))
    End Function

#End Region 'Event Handlers

#Region "DieselTankSpec Event Handlers"

    Private Sub myDriver_AddedDieselTankSpecification(sender As Driver,
                                                      args As ModifiedListWithUndoEventArgs(Of DieselTankSpec)) _
            Handles myDriver.AddedDieselTankSpecification

        ' New specs get the same handlers as the ones present at load, and the pushed undo pack
        ' lets the addition be undone from this form.
        AddDieselTankSpecHandlers(args.Item)

        'add to undo list
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_AddDieselTankSpecificationCanceled(sender As Driver,
                                                            args As ModifyListCanceledEventArgs(Of DieselTankSpec)) _
            Handles myDriver.AddDieselTankSpecificationCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub


    Private Sub myDriver_RemovedDieselTankSpecification(sender As Driver,
                                                        args As ModifiedListWithUndoEventArgs(Of DieselTankSpec)) _
            Handles myDriver.RemovedDieselTankSpecification

        ' Detaches handlers from the removed spec before its undo pack is pushed.
        RemoveDieselTankSpecHandlers(args.Item)

        'add to undo list
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_RemoveDieselTankSpecificationCanceled _
            (sender As Driver, args As ModifyListCanceledEventArgs(Of DieselTankSpec)) _
            Handles myDriver.RemoveDieselTankSpecificationCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)
    End Sub

#End Region 'DieselTankSpec Event Handlers

#End Region 'Private Methods

    Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove

        ' With no button held, the mouse only drives the column tooltips.
        If e.Button = 0 Then
            HandleAllToolTip(gridSpecs, DTSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
            Exit Sub
        End If


        If e.Button = MouseButtons.Left Then
            Dim ht = gridSpecs.HitTest(e.X, e.Y)

            ' A left drag starting in column 0 drags the current row's spec as "DropNode" data.
            ' The current row is used, not the row under the cursor.
            If ht.Column = 0 Then
                Dim spec As DieselTankSpec = gridSpecs.GetBoundRowItem(Of DieselTankSpec)(gridSpecs.Row)
                If spec Is Nothing Then Exit Sub

                Dim dieselTank As New DieselTankDropRep(spec.StringID, spec)
                gridSpecs.DoDragDrop(New DataObject("DropNode", dieselTank), DragDropEffects.Copy Or DragDropEffects.Link)
            End If
        End If
    End Sub

#Region "Copy Down Implementation"

    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer,
                                   ByVal valGet As Func(Of DieselTankSpec, ValT),
                                   ByVal specSet As Action(Of DieselTankSpec, ValT))
        ' The source spec is the grid's current row, and values go to specs below index li within
        ' the selected range of column forCol.
        UtilFuncs.DoCopyDown(gridSpecs.GetBoundRowItem(Of DieselTankSpec)(gridSpecs.Row), Driver.INSTANCE.DieselTankSpecifications,
                             gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim spec As DieselTankSpec = gridSpecs.GetBoundRowItem(Of DieselTankSpec)(gridSpecs.Row)

        If spec IsNot Nothing Then
            Dim rng = gridSpecs.Selection

            Dim capCol As Integer = gridSpecs.Cols("Capacity").Index
            Dim costCol As Integer = gridSpecs.Cols("Cost").Index
            Dim wtCol As Integer = gridSpecs.Cols("Weight").Index
            Dim volCol As Integer = gridSpecs.Cols("Volume").Index

            Dim noteCol As Integer = gridSpecs.Cols("Notes").Index

            ' Index of the source spec in the driver list; copying starts below it.
            Dim b0ndx As Integer = Driver.INSTANCE.DieselTankSpecifications.IndexOf(spec)

            ' One sequential UndoPack collects every column's changes, so a single undo reverts
            ' the whole copy-down.
            Dim undo As New UndoPack($"Copy all selected items from {spec.GetTypeAndIDString()} down to all diesel tank specifications below.", ICompoundUndoable.BehaviorType.Sequential)

            ' Each call copies one column. A column outside the selection is expected to be left
            ' alone by the shared helper.
            DoCopyDown(capCol, b0ndx, Function(bs) bs.Capacity, Sub(b, val) b.Capacity(undo) = val)
            DoCopyDown(costCol, b0ndx, Function(b) b.Cost, Sub(b, val) b.Cost(undo) = val)
            DoCopyDown(wtCol, b0ndx, Function(b) b.Weight, Sub(b, val) b.Weight(undo) = val)
            DoCopyDown(volCol, b0ndx, Function(b) b.Volume, Sub(b, val) b.Volume(undo) = val)

            DoCopyDown(noteCol, b0ndx, Function(b) b.Notes, Sub(b, val) b.Notes(undo) = val)
            UndoStack.Push(undo)
        End If
    End Sub

#End Region 'Copy Down Implementation

    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click
        ' The Using block disposes the dialog; specs are generated only if the user confirms with
        ' OK.
        Using genForm As New frmGenerateSpecs(Of DieselTankSpecGenerator, ucFuelTankSpecGenerator)() With {.Height = 400}
            If genForm.ShowDialog() = DialogResult.OK Then
                genForm.SpecificationGenerator.Generate()
            End If
        End Using
    End Sub

    Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        _needGenBtn = True
    End Sub

    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        tsGenerator.Visible = False
        ' Parks the strip back in the form's own top panel so it does not stay in the parent form
        ' while another form is active.
        tsGenerator.Parent = Me.tspTop
    End Sub


    Private Sub cmsSpecs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        ' The menu opens only when copy-down is allowed and the selection reaches a column to the
        ' right of StringID. For example, with StringID at index 1, a selection ending at column 1
        ' cancels the menu, while one ending at column 3 lets it open.
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridSpecs)
        If Not e.Cancel Then
            Dim rng = gridSpecs.Selection
            If rng.c2 <= gridSpecs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

End Class

#Region "MyDataTester"

Partial Public Class frmDieselTankSpecs
    ''' <summary>
    ''' Checks used for wizard entries and for grid row marks, always against Driver.INSTANCE's
    ''' diesel tank list.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
            ' Runs the shared unreliable-item checks over every spec, using TestSpecNoFailModes
            ' for each one and tying results to gridSpecs.
            Return ErrorTestUnreliables(entry, drv.DieselTankSpecifications, NameOf(gridSpecs),
                                        AddressOf TestSpecNoFailModes, Nothing, "FailModes")
        End Function

        Protected Shared Function TestSpecNoFailModes(spec As DieselTankSpec) As Log
            ' Starts with the generic specification checks, then adds capacity and failure-mode
            ' findings to the same log.
            Dim myLog = ErrorTestSpecification(spec, Nothing)
            spec.CheckCapacity(myLog)
            spec.CheckHasFailureModes(myLog)
            Return myLog
        End Function

        ''' <summary>
        ''' Used by UpdateRowErrorIndicators to decide each row's error mark.
        ''' </summary>
        Public Shared Function Test(l As DieselTankSpec) As Log
            Return l.VerifyUsability(Nothing)
        End Function

#Region "Task"

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            ' Task-level counterpart of ErrorTest, run over the same list and grid name.
            Return TaskTestUnreliables(entry, drv.DieselTankSpecifications, NameOf(gridSpecs),
                                       Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(l As DieselTankSpec) As Log
            ' Reports to-do markers left in a spec's notes.
            Return l.CheckNotesForToDos(Nothing, True)
        End Function

#End Region 'Task

    End Class
End Class

#End Region 'MyDataTester
