' Presents the driver's water valve specifications in a bound grid where the user lists, adds,
' pastes, deletes, copies down and edits them. It also supplies a data tester that the wizard uses
' to check the same list for errors and to-dos. On load, the grid is bound to
' Driver.INSTANCE.WaterValveSpecifications, drop-down editors are attached to the FailModes and
' HeadLossCol columns, and per-spec event handlers are hooked. On close, the grid is rebound to an
' empty list and those handlers are removed, so the two paths must stay symmetric. Driver add and
' remove events push their undo packs onto the form's UndoStack, and a valve type change restyles
' that spec's row so only the cells its type uses stay editable. The _doPromptConvert flag
' silences the unit-conversion prompt while an undo or redo replays changes.
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Units
Imports MDT.Messages.GUI
Imports Common.Databinding
Imports Common.Logging.GUI
Imports Common.Logging.GUI.ucLogEntryViewer
Imports Common.GUI.Util.GraphicalMessageManager
Imports Common.Util
Imports Common.Events
Imports Common.Undoing
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Wizard.GUI
Imports Common.Threading
Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
Imports System.ComponentModel

''' <summary>
''' Form for listing, adding and removing WaterValveSpecs.
''' </summary>
Partial Public Class frmWaterValveSpecs
    Inherits MDTForm

    ''' <summary>
    ''' Factory for the wizard's grid tester; each call returns a new MyDataTester.
    ''' </summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester()
    End Function
    ''' <summary>
    ''' Wizard tester for the valve specification grid. One TestEntry overload routes to the error
    ''' check and the other to the task check, both against the singleton driver.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' The overload that takes a manager ignores it and runs the error check on
        ''' Driver.INSTANCE.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        ''' <summary>
        ''' Runs the shared unreliable-item error test over the driver's valve specifications,
        ''' naming the grid "gridSpecs" and the "FailModes" column. Each spec is checked by
        ''' TestSpecNoFailModes.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return DataTester.ErrorTestUnreliables(entry, drv.WaterValveSpecifications, "gridSpecs",
                                                   Function(spec) TestSpecNoFailModes(spec), Nothing, "FailModes")
        End Function
        ''' <summary>
        ''' Builds one spec's error log by running the generic specification checks first and then
        ''' the failure-mode check into the same log instance, which is returned.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(ByVal spec As WaterValveSpec) As Log
            Dim lg As Log = DataTester.ErrorTestSpecification(spec, Nothing)
            spec.CheckHasFailureModes(lg)
            Return lg
        End Function

        ''' <summary>
        ''' Per-row check that UpdateRowErrorIndicators uses to mark grid rows; it returns the
        ''' spec's own usability log.
        ''' </summary>
        Public Shared Function Test(ByVal l As WaterValveSpec) As Log
            Return l.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        ''' <summary>
        ''' Task-check counterpart of ErrorTest, using the same list, grid name and failure-mode
        ''' column but no per-spec callback.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
            Return DataTester.TaskTestUnreliables(entry, drv.WaterValveSpecifications, "gridSpecs",
                                                  Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Per-spec task check that reports to-do notes; the True argument is passed to
        ''' CheckNotesForToDos unchanged.
        ''' </summary>
        Public Shared Function TaskTest(ByVal l As WaterValveSpec) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function
    End Class

    ''' <summary>
    ''' Message dialogs are Shared, so every open instance of this form uses the same managers,
    ''' including their LastResponse.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = _
            New LogMessageManager(PROTO_PROVIDER, Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = _
           New LogMessageManager(PROTO_PROVIDER, Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMCantEditCell As LogMessageManager = _
        New LogMessageManager(PROTO_PROVIDER, Style.OK, New Size(500, 100), Nothing, "Cannot edit disabled cell", "", -1, True, False, "Edit Messages")
    ''' <summary>
    ''' Yes/No dialog whose LastResponse decides, in spec_ChangedUnitSystem, whether existing values
    ''' are converted.
    ''' </summary>
    Protected Shared ReadOnly MMConvertValues As LogMessageManager = _
       New LogMessageManager(PROTO_PROVIDER, Style.YES_NO, New Size(450, 100), Nothing, _
                             "The following messages were reported while changing the unit system:", "", -1, True, False, "Unit System Change")

    ''' <summary>
    ''' Empty list passed as the second source when binding, and used as both sources on close so
    ''' the grid is detached from the driver's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As New UIDObservableKeyedBindingList(Of WaterValveSpec)
    ''' <summary>
    ''' Maps a column name to its tooltip text for gridSpecs_MouseMove; the Shared constructor fills
    ''' it once.
    ''' </summary>
    Private Shared ReadOnly SPEC_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' static constructor for this class
    ''' </summary>
    Shared Sub New()
        ' The valve-specific descriptions go in first. The shared helpers then append the common
        ' specification columns and the FailModes column, using the noun "valve".
        Dim l As New Common.Collections.Dictionary(Of String, String)
        l.Add("Diameter", "The diameter of this kind of pipe.")
        l.Add("MinorLossCoefficient", "Measures the minor loss to the change in velocity due to friction.")
        l.Add("ValveType", "The type of valve (see documentation).")
        l.Add("Pressure", "The pressure setting for a pressure type valve.")
        l.Add("Flow", "The flow rate if type = FCV.")
        l.Add("HeadLossCol", "The head loss curve data points for a GPV.")
        SPEC_PROP_DESC = l
        ' The helpers receive the same dictionary object and add to it, so the field is assigned
        ' before they run.
        AddSpecificationColumnDescriptions(SPEC_PROP_DESC, "valve")
        AddSpecificationFailureModeColumnDescription(SPEC_PROP_DESC, "valve", "FailModes")
    End Sub

#Region " WINDOWS FORM DESIGNER GENERATED CODE " 'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    ''' <summary>
    ''' Creates a new form.
    ''' </summary>
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Creates a new form.
    ''' </summary>
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        ' Same as the parent-only constructor, but also passes the subform utilities to the base
        ' form.
        MyBase.New(parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Data Model"

    ''' <summary>
    ''' Because this field is WithEvents, the Handles myDriver.* methods are wired to the singleton
    ''' driver; setting it to Nothing on close detaches them.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

#End Region

#End Region

    ''' <summary>
    ''' Handles new data being added due to an undo action
    ''' </summary>
    Private Sub myDriver_AddedWaterValveSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValveSpec)) _
        Handles myDriver.AddedWaterValveSpecification
        ' The added spec gets the same handlers as the specs hooked on load. Its undo pack goes
        ' onto this form's stack so the add can be reversed from here.
        AddWaterValveSpecHandlers(args.Item)
        ' This is the base form's three-argument indexer. Successful add and remove paths pass
        ' True as the third argument; the cancelled paths pass False.
        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
        ' SetCellStyles finds the row from the spec's index in the driver's list, so this relies
        ' on the spec already being in that list.
        SetCellStyles(args.Item)
    End Sub
    ''' <summary>
    ''' Handles when a data add is canceled.
    ''' </summary>
    Private Sub myDriver_AddWaterValveSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of WaterValveSpec)) _
            Handles myDriver.AddWaterValveSpecificationCanceled
        ' Shows why the add was refused in the shared "Addition Failed" dialog. No undo pack is
        ' pushed because nothing was added.
        DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False) = True
    End Sub

    Private Sub myDriver_RemovedWaterValveSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of WaterValveSpec)) _
            Handles myDriver.RemovedWaterValveSpecification
        ' Unhooks the removed spec so its later events no longer reach this form.
        RemoveWaterValveSpecHandlers(args.Item)
        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myDriver_RemoveWaterValveSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of WaterValveSpec)) _
           Handles myDriver.RemoveWaterValveSpecificationCanceled
        ' Same as the add-cancel path, but uses the "Deletion Failed" dialog.
        DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False) = True
    End Sub

    ''' <summary>
    ''' Hooks every spec currently in the driver's list, passing 500 as ExecuteForEach's last
    ''' argument. It does nothing once myDriver has been cleared.
    ''' </summary>
    Protected Sub AddAllWaterValveSpecHandlers()
        If myDriver IsNot Nothing Then
            ExecuteForEach(myDriver.WaterValveSpecifications, _
                                             Sub(ByVal b As WaterValveSpec)
                                                 AddWaterValveSpecHandlers(b)
                                             End Sub, 500)
        End If
    End Sub

    ''' <summary>
    ''' Hooks one spec: unreliable-item events, affiliated value events, list change events on
    ''' "HeadLossValue", and the type and unit-system changes handled here.
    ''' RemoveWaterValveSpecHandlers must mirror each call with identical arguments, or handlers
    ''' stay attached to the spec; an override should change both methods.
    ''' </summary>
    Protected Overridable Sub AddWaterValveSpecHandlers(ByVal spec As WaterValveSpec)
        If spec IsNot Nothing Then
            AddUnreliableHandlers(spec)
            AddAllAffiliatedValueEvents(spec, Me)
            AddListChangeEvents(spec, Me, "HeadLossValue", True, True, True, False, False, False, True, True, True)
            AddHandler spec.ChangedValveType, AddressOf valveSpec_ChangedValveType
            AddHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of AddAllWaterValveSpecHandlers. It also depends on myDriver, so it must run
    ''' before myDriver is cleared.
    ''' </summary>
    Protected Sub RemoveAllWaterValveSpecHandlers()
        If myDriver IsNot Nothing Then
            ExecuteForEach(myDriver.WaterValveSpecifications, _
                                     Sub(ByVal b As WaterValveSpec)
                                         RemoveWaterValveSpecHandlers(b)
                                     End Sub, 500)
        End If
    End Sub

    Protected Overridable Sub RemoveWaterValveSpecHandlers(ByVal spec As WaterValveSpec)
        If spec IsNot Nothing Then
            RemoveUnreliableHandlers(spec)
            RemoveAllAffiliatedValueEvents(spec, Me)
            RemoveListChangeEvents(spec, Me, "HeadLossValue", True, True, True, False, False, False, True, True, True)
            RemoveHandler spec.ChangedValveType, AddressOf valveSpec_ChangedValveType
            RemoveHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem
        End If
    End Sub

    ''' <summary>
    ''' Undo and redo replay recorded changes, including unit-system changes, so the convert prompt
    ''' is turned off until OnAfterUndo or OnAfterRedo turns it back on.
    ''' </summary>
    Protected Overrides Sub OnBeforeUndo(ByVal e As UndoableEventArgs)
        _doPromptConvert = False
    End Sub

    Protected Overrides Sub OnBeforeRedo(ByVal e As UndoableEventArgs)
        _doPromptConvert = False
    End Sub

    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Commits any open cell edit so the grid reflects the restored values before prompting is
        ' re-enabled.
        gridSpecs.FinishEditing()
        _doPromptConvert = True
    End Sub

    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridSpecs.FinishEditing()
        _doPromptConvert = True
    End Sub


    ''' <summary>
    ''' When a spec's unit system changes, offers to convert its values. The conversion is added to
    ''' the change's own undo pack, so one undo reverses both. While _doPromptConvert is False, the
    ''' new units are kept and nothing is converted.
    ''' </summary>
    Private Sub spec_ChangedUnitSystem(ByVal sender As Specification, ByVal args As ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System))
        If _doPromptConvert Then
            If MMConvertValues.WillShow Then MMConvertValues.Show(New Log(LogCategories.Error, "You can convert all values to the new units system or you can keep the existing values and just assign new units.  Would you like to convert all values to the new units system?"))
            ' LastResponse is read even when the dialog did not show this time, so an answer given
            ' earlier still decides whether values are converted.
            If MMConvertValues.LastResponse = OperationResult.Yes Then
                sender.ConvertAllUnits(args.OldValue, args.NewValue, args.UndoPack)
            End If
        End If
    End Sub

    ''' <summary>
    ''' These editors are created with the form and reused for every row; BeforeEdit points them at
    ''' the current spec, and OnFormClosed closes them.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes()
    Private ReadOnly _hlEditor As New ucFlowVsLossEditor()
    ''' <summary>
    ''' Created in OnLoad; ties the grid's Notes column to a note editor and is closed in
    ''' OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    Private Sub cddcHeadVsFlow_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) _
        Handles cddcHeadLoss.DropDownOpened
        ' Gives the head loss editor keyboard focus as soon as its drop-down opens.
        _hlEditor.GrabFocus()
    End Sub

    Private Sub cddcHeadVsFlow_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) _
        Handles cddcHeadLoss.DropDownClosed
        ' After the head loss drop-down closes, refreshes the editor's display value by running
        ' the grid's own unbound-value handler for the current cell, then sorts that spec's
        ' points. It acts only when the current column is HeadLossCol.
        Dim row As Integer = gridSpecs.Row
        Dim col As Integer = gridSpecs.Col
        If col = gridSpecs.Cols("HeadLossCol").Index Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            ' For example, a spec with 3 points gets the phrase MakePluralPhrase builds for "Head
            ' Loss Value" with a count of 3.
            gridSpecs_GetUnboundValue(gridSpecs, args)
            cddcHeadLoss.Value = args.Value
            Dim forSpec As WaterValveSpec = gridSpecs.GetBoundRowItem(Of WaterValveSpec)(row)
            SortHeadVsFlowValues(forSpec)
        End If
    End Sub

    ''' <summary>
    ''' Wrapper that tolerates Nothing, matching the checks on GetBoundRowItem results elsewhere in
    ''' this form.
    ''' </summary>
    Private Sub SortHeadVsFlowValues(ByVal forSpec As WaterValveSpec)
        If forSpec IsNot Nothing Then
            forSpec.SortHeadLossValues()
        End If
    End Sub

    Private Sub HighlightAllUsedSpecRows()

    End Sub

    ''' <summary>
    ''' Ctrl+C copies the selected specs, Ctrl+V pastes into the driver's list through the grid, and
    ''' Delete removes the selected rows through the shared unreliable-grid delete. Each handled key
    ''' sets e.Handled so the grid does not also apply its default action.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridSpecs.KeyDown
        Dim ctrl As Boolean = e.Control
        Dim specs As IKeyedCollectionWithUndo(Of Guid, WaterValveSpec) = myDriver.WaterValveSpecifications
        If ctrl AndAlso e.KeyCode = Keys.C Then
            Dim selectedSpecs As IReadOnlyCollection(Of WaterValveSpec) = gridSpecs.GetSelectedBoundRowItems(Of WaterValveSpec)(True)
            ' With nothing selected, Ctrl+C stays unhandled and reaches the grid.
            If selectedSpecs.Count > 0 Then
                CopyItemsToClipboard(selectedSpecs, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            PasteItemsFromClipboard(Of Guid, WaterValveSpec)(specs, gridSpecs, True, "Water Valve Specifications",
                                                             String.Empty, MMPasteErrors)
            e.Handled = True

        ElseIf e.KeyCode = Keys.Delete Then
            OnDeleteFromUnreliableGrid(gridSpecs, specs, "Water Valve Specification", String.Empty, Nothing, "FailModes")
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Carries the sort state from BeforeSort to AfterSort so the grid sort can be treated as one
    ''' undoable step.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of WaterValveSpec)

    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
        BeforeGridSort(gridSpecs, _specSortUndo, "battery specification", gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

    ''' <summary>
    ''' Updates all error indicators, including those of the grid rows.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Base indicators are updated first; the row indicators are then merged into the same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Updates the error indicators of the grid rows.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each bound row is tested with MyDataTester.Test and marked, and the returned log is
        ' merged into errLog.
        Return errLog.Merge(
            gridSpecs.UpdateRowErrors(Of WaterValveSpec)(AddressOf MyDataTester.Test, True, False))
    End Function

#Region "Form-level methods"

    ''' <summary>
    ''' Sets up the grid and its editors when the form loads.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Grid defaults are applied before binding, and the lookups of columns by name below all
        ' come after binding the driver's list.
        DefaultInitializeGrid(gridSpecs, True, True)

        ' add the binding list for the specs to the UI
        gridSpecs.RebindGrid(myDriver.WaterValveSpecifications, EMPTY_SPEC_SRC,
                             Sub(s, evt) list_SortApplied(s, evt))
        ' Initialize cool combobox thing
        cddcFailModes.DropDownForm = _fmEditor
        ' connect its editor to the grid
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        ' Handlers are hooked after binding and before the rows are styled.
        AddAllWaterValveSpecHandlers()

        cddcHeadLoss.DropDownForm = _hlEditor
        gridSpecs.Cols("HeadLossCol").Editor = cddcHeadLoss

        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        Dim col As C1.Win.C1FlexGrid.Column = gridSpecs.Cols("ValveType")
        col.DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of WaterValveSpec.Types)("Name")

        ' Copy of the Normal style carrying the head loss editor. SetCellStyles gives it only to
        ' HeadLossCol cells of GPV specs, so only those cells open the curve editor.
        _enabledFLStyle = gridSpecs.Styles.Add("EnabledHFV", gridSpecs.Styles.Normal)
        _enabledFLStyle.Editor = cddcHeadLoss
        ' Styles every existing row once; after this, rows are restyled per spec on add and
        ' valve-type events.
        ManageAllCellStyles()

        gridSpecs.Cols("UnitSystem").DataMap = WaterNetwork.UnitSystemDataMap
    End Sub
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Teardown mirrors OnLoad: the grid is rebound to the empty list, handlers are removed,
        ' myDriver is cleared, and then the editors and the notes tie are closed.
        MyBase.OnFormClosed(e)
        gridSpecs.RebindGrid(EMPTY_SPEC_SRC, EMPTY_SPEC_SRC,
                             Sub(s, evt) list_SortApplied(s, evt))
        RemoveAllWaterValveSpecHandlers()
        ' Must come after RemoveAllWaterValveSpecHandlers, which does nothing when myDriver is
        ' Nothing; clearing the field also detaches the WithEvents handlers.
        myDriver = Nothing
        _fmEditor.Close()
        _hlEditor.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Clears the per-row error marks that UpdateRowErrorIndicators set.
        gridSpecs.ClearRowErrors(True, False)
    End Sub

#End Region

    ''' <summary>
    ''' Supplies text for unbound cells. The failure-mode helper handles its own column first and
    ''' returns True when it did. Otherwise, a HeadLossCol cell shows a count phrase for the row
    ''' spec's head loss values, and other cells keep e.Value unchanged.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        If Not GetUnboundFailureModeCellValue(Of WaterValveSpec)(gridSpecs, e) Then
            Dim hlCol As Integer = gridSpecs.Cols("HeadLossCol").Index
            If e.Col = hlCol Then
                Dim spec As WaterValveSpec = gridSpecs.GetBoundRowItem(Of WaterValveSpec)(e.Row)
                If spec IsNot Nothing Then
                    e.Value = MakePluralPhrase("Head Loss Value", spec.HeadLossValues.Count, False, True)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gives the failure-mode editor keyboard focus as soon as its drop-down opens.
    ''' </summary>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the FailModes display value after editing by reusing gridSpecs_GetUnboundValue.
    ''' Unlike the head loss drop-down, there is no sorting step.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridSpecs.Row
        Dim col As Integer = gridSpecs.Col
        If col = gridSpecs.Cols("FailModes").Index Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, args)
            cddcFailModes.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' With no button pressed, shows column tooltips from SPEC_PROP_DESC. Dragging with the left
    ''' button starts a "DropNode" drag of the current row's spec, allowing link or copy.
    ''' </summary>
    Private Sub gridSpecs_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSpecs.MouseMove
        If e.Button = 0 Then
            gridSpecs.HandleAllToolTip(SPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = MouseButtons.Left Then
            ' Only column 0 starts a drag, so left-dragging across data columns keeps the normal
            ' grid selection.
            If gridSpecs.HitTest(e.X, e.Y).Column = 0 Then
                Dim spec As WaterValveSpec = gridSpecs.GetBoundRowItem(Of WaterValveSpec)(gridSpecs.Row)
                If spec IsNot Nothing Then
                    Dim drop As New WaterValveDropRep(spec.StringID, spec)
                    gridSpecs.DoDragDrop(New DataObject("DropNode", drop), DragDropEffects.Link Or DragDropEffects.Copy)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the shared copy-down helper to this grid: the current row's spec is the source, and
    ''' the driver's list and the grid selection supply the targets. forCol and li are passed
    ''' through as given.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer,
                           ByVal valGet As System.Func(Of WaterValveSpec, ValT), ByVal specSet As System.Action(Of WaterValveSpec, ValT))
        UtilFuncs.DoCopyDown(gridSpecs.GetBoundRowItem(Of WaterValveSpec)(gridSpecs.Row), _
                   Driver.INSTANCE.WaterValveSpecifications, gridSpecs.Selection, forCol, li,
                   valGet, specSet)
    End Sub
    ''' <summary>
    ''' Copies the current row's values down for each selected column, collecting every change in
    ''' one sequential undo pack. That pack is pushed once at the end, so a single undo reverts the
    ''' whole copy. It does nothing if the current row has no spec.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim sourceSpec As WaterValveSpec = gridSpecs.GetBoundRowItem(Of WaterValveSpec)(gridSpecs.Row)
        If sourceSpec IsNot Nothing Then

            Dim sel As CellRange = gridSpecs.Selection
            Dim operationalCostCol As Integer = gridSpecs.Cols("OperationalCost").Index
            Dim costCol As Integer = gridSpecs.Cols("Cost").Index
            Dim weightCol As Integer = gridSpecs.Cols("Weight").Index
            Dim volumeCol As Integer = gridSpecs.Cols("Volume").Index
            Dim notesCol As Integer = gridSpecs.Cols("Notes").Index
            Dim failModesCol As Integer = gridSpecs.Cols("FailModes").Index
            Dim unitSystemCol As Integer = gridSpecs.Cols("UnitSystem").Index
            Dim diameterCol As Integer = gridSpecs.Cols("Diameter").Index
            Dim valveTypeCol As Integer = gridSpecs.Cols("ValveType").Index
            Dim presCol As Integer = gridSpecs.Cols("Pressure").Index
            Dim flowCol As Integer = gridSpecs.Cols("Flow").Index
            Dim lossLoffCol As Integer = gridSpecs.Cols("TCVLossCoefficient").Index
            Dim headLossCol As Integer = gridSpecs.Cols("HeadLossCol").Index

            Dim specList As IKeyedCollectionWithUndo(Of Guid, WaterValveSpec) = Driver.INSTANCE.WaterValveSpecifications
            ' Index of the source in the driver's list; the copy routines target the items after
            ' it.
            Dim fromItem As Integer = specList.IndexOf(sourceSpec)

            Dim undos As New UndoPack("Copy all selected items from " & sourceSpec.GetTypeAndIDString & " down to all water valve specifications below.", ICompoundUndoable.BehaviorType.Sequential)
            'Operational Cost
            DoCopyDown(operationalCostCol, fromItem, Function(spec) spec.OperationalCost,
                       Sub(spec, val) spec.OperationalCost(undos) = val)
            'Cost
            DoCopyDown(costCol, fromItem, Function(spec) spec.Cost,
                       Sub(spec, val) spec.Cost(undos) = val)
            'Weight
            DoCopyDown(weightCol, fromItem, Function(spec) spec.Weight,
                       Sub(spec, val) spec.Weight(undos) = val)
            'Volume
            DoCopyDown(volumeCol, fromItem, Function(spec) spec.Volume,
                       Sub(spec, val) spec.Volume(undos) = val)
            'Notes
            DoCopyDown(notesCol, fromItem, Function(spec) spec.Notes,
                       Sub(spec, val) spec.Notes(undos) = val)
            'Diameter
            DoCopyDown(diameterCol, fromItem, Function(spec) spec.Diameter,
                       Sub(spec, val) spec.Diameter(undos) = val)
            'Valve Type
            DoCopyDown(valveTypeCol, fromItem, Function(spec) spec.ValveType,
                       Sub(spec, val) spec.ValveType(undos) = val)
            'Pressure
            DoCopyDown(presCol, fromItem, Function(spec) spec.Pressure,
                       Sub(spec, val) spec.Pressure(undos) = val)
            'Flow
            DoCopyDown(flowCol, fromItem, Function(spec) spec.Flow,
                       Sub(spec, val) spec.Flow(undos) = val)
            'TCV Loss Coefficient
            DoCopyDown(lossLoffCol, fromItem, Function(spec) spec.TCVLossCoefficient,
                       Sub(spec, val) spec.TCVLossCoefficient(undos) = val)
            'Unit System
            DoCopyDown(unitSystemCol, fromItem, Function(spec) spec.UnitSystem,
                       Sub(spec, val) spec.UnitSystem(undos) = val)


            ' Failure modes and head loss points are lists, so they have their own copy routines.
            ' Each runs only when the selection's column span c1..c2 covers its column; for
            ' example, span 3..7 with failModesCol 5 copies failure modes.
            If sel.c1 <= failModesCol AndAlso sel.c2 >= failModesCol Then
                CopyFailureModesDown(specList, fromItem, True, undos)
            End If

            If sel.c1 <= headLossCol AndAlso sel.c2 >= headLossCol Then
                CopyHeadVsLossValuesDown(specList, fromItem, True, undos)
            End If
            UndoStack.Push(undos)
        End If
    End Sub

    ''' <summary>
    ''' Replaces each later spec's head loss points with the source's, in source order; existing
    ''' points are kept only if clearFirst is False. For example, fromItem 2 in a list of 5 fills
    ''' items 3 and 4, while fromItem 4 is last and changes nothing. A new undo pack is made only
    ''' when none is passed, and this method does not push it.
    ''' </summary>
    Private Shared Sub CopyHeadVsLossValuesDown(ByVal inList As IReadOnlyList(Of WaterValveSpec), ByVal fromItem As Integer,
                                                Optional ByVal clearFirst As Boolean = True, Optional ByVal undos As IUndoPack = Nothing)
        If fromItem < inList.Count - 1 Then
            Dim fromSpec As WaterValveSpec = inList(fromItem)
            ' The source's list is read directly while targets change; since every target index is
            ' above fromItem, the source itself is never cleared.
            Dim fromList As IListWithUndo(Of Common.Util.Pair(Of Double, Double)) = fromSpec.HeadLossValues
            If undos Is Nothing Then undos = New UndoPack("Copy all head vs. loss values from " & fromSpec.GetTypeAndIDString & " down.")
            For i As Integer = fromItem + 1 To inList.Count - 1
                Dim toSpec As WaterValveSpec = inList(i)
                If clearFirst Then
                    toSpec.HeadLossValues.Clear(undos)
                End If
                Dim toList As IListWithUndo(Of Pair(Of Double, Double)) = toSpec.HeadLossValues
                For Each pair As Common.Util.Pair(Of Double, Double) In fromList
                    toList.Add(pair, undos)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the type-dependent cell styles to every spec's row; called once from OnLoad.
    ''' </summary>
    Private Sub ManageAllCellStyles()
        For Each spec As WaterValveSpec In Driver.INSTANCE.WaterValveSpecifications
            SetCellStyles(spec)
        Next
    End Sub
    ''' <summary>
    ''' Style with the head loss editor, created in OnLoad before ManageAllCellStyles first calls
    ''' SetCellStyles.
    ''' </summary>
    Private _enabledFLStyle As C1.Win.C1FlexGrid.CellStyle
    Private Sub SetCellStyles(ByVal forSpec As WaterValveSpec)
        ' Grid row is the number of fixed rows plus the list index; for example, 1 fixed row and a
        ' spec at index 2 give row 3. The mapping holds while the grid rows follow the list order.
        Dim row As Integer = gridSpecs.Rows.Fixed + Driver.INSTANCE.WaterValveSpecifications.IndexOf(forSpec)
        Dim disabledStyle As C1.Win.C1FlexGrid.CellStyle = gridSpecs.Styles("Disabled")
        Dim normalStyle As C1.Win.C1FlexGrid.CellStyle = gridSpecs.Styles.Normal
        Dim flowCol As Integer = gridSpecs.Cols("Flow").Index
        Dim presCol As Integer = gridSpecs.Cols("Pressure").Index
        Dim lossLoffCol As Integer = gridSpecs.Cols("TCVLossCoefficient").Index
        Dim headLossCol As Integer = gridSpecs.Cols("HeadLossCol").Index
        ' Each type-dependent column gets Normal when the spec's type uses it and Disabled
        ' otherwise; TestForEditableCell applies the same four tests to block edits.
        If forSpec.IsPressureValve Then
            gridSpecs.SetCellStyle(row, presCol, normalStyle)
        Else
            gridSpecs.SetCellStyle(row, presCol, disabledStyle)
        End If
        If forSpec.IsFlowValve Then
            gridSpecs.SetCellStyle(row, flowCol, normalStyle)
        Else
            gridSpecs.SetCellStyle(row, flowCol, disabledStyle)
        End If

        If forSpec.IsTCV Then
            gridSpecs.SetCellStyle(row, lossLoffCol, normalStyle)
        Else
            gridSpecs.SetCellStyle(row, lossLoffCol, disabledStyle)
        End If

        ' HeadLossCol uses _enabledFLStyle rather than Normal because that style carries the
        ' drop-down editor.
        If forSpec.IsGPV Then
            gridSpecs.SetCellStyle(row, headLossCol, _enabledFLStyle)
        Else
            gridSpecs.SetCellStyle(row, headLossCol, disabledStyle)
        End If
    End Sub

    Private Sub valveSpec_ChangedValveType(ByVal sender As WaterValveSpec, ByVal args As ModifiedValueWithUndoEventArgs(Of WaterValveSpec.Types))
        ' Restyles the row so the cells for the new type become editable and the others become
        ' disabled.
        SetCellStyles(sender)
    End Sub

    Private Sub gridSpecs_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridSpecs.BeforeEdit
        ' The shared helper returns True when it handled the edit, such as the FailModes editor.
        ' Otherwise, cells disabled for the spec's type are refused, and an allowed HeadLossCol
        ' edit points the curve editor at the row's spec.
        If Not SpecGridBeforeEdit(Of WaterValveSpec)(gridSpecs, e, _fmEditor) Then
            Dim hlCol As Integer = gridSpecs.Cols("HeadLossCol").Index
            Dim spec As WaterValveSpec = gridSpecs.GetBoundRowItem(Of WaterValveSpec)(e.Row)
            If spec IsNot Nothing AndAlso TestForEditableCell(e, spec) Then
                If e.Col = hlCol Then
                    _hlEditor.ValveSpec = spec
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' True except while an undo or redo is replaying; gates the unit-conversion prompt.
    ''' </summary>
    Private _doPromptConvert As Boolean = True


    ''' <summary>
    ''' Cancels the edit and returns False when the column holds a setting the spec's type does not
    ''' use, moving the selection to that row's ValveType cell. Otherwise it returns True. For
    ''' example, editing Flow on a spec whose IsFlowValve is False is cancelled, and ValveType is
    ''' selected.
    ''' </summary>
    Private Function TestForEditableCell(ByVal e As C1.Win.C1FlexGrid.RowColEventArgs, ByVal spec As WaterValveSpec) As Boolean
        Dim typeCol As Integer = gridSpecs.Cols("ValveType").Index
        Dim flowCol As Integer = gridSpecs.Cols("Flow").Index
        Dim presCol As Integer = gridSpecs.Cols("Pressure").Index
        Dim lossLoffCol As Integer = gridSpecs.Cols("TCVLossCoefficient").Index
        Dim headLossCol As Integer = gridSpecs.Cols("HeadLossCol").Index

        If e.Col = presCol AndAlso Not spec.IsPressureValve Then
            ' The message shows only when it is not already visible and WillShow allows it, so
            ' repeated attempts do not stack dialogs; the cancel applies either way.
            If Not MMCantEditCell.IsVisible AndAlso MMCantEditCell.WillShow Then
                MMCantEditCell.Log = New Log(LogCategories.Error, "To change the pressure setting of a valve specification, you must first change its type to one of the pressure valve types (PRV, PSV, or PBV).")
                MMCantEditCell.Show()
            End If
            e.Cancel = True
            gridSpecs.Select(e.Row, typeCol)
            Return False
        ElseIf e.Col = flowCol AndAlso Not spec.IsFlowValve Then
            If Not MMCantEditCell.IsVisible AndAlso MMCantEditCell.WillShow Then
                MMCantEditCell.Log = New Log(LogCategories.Error, "To change the flow setting of a valve specification, you must first change its type to the flow valve type (FCV).")
                MMCantEditCell.Show()
            End If
            e.Cancel = True
            gridSpecs.Select(e.Row, typeCol)
            Return False
        ElseIf e.Col = lossLoffCol AndAlso Not spec.IsTCV Then
            If Not MMCantEditCell.IsVisible AndAlso MMCantEditCell.WillShow Then
                MMCantEditCell.Log = New Log(LogCategories.Error, "To change the TCV setting of a valve specification, you must first change its type to the throttle control valve type (TCV).")
                MMCantEditCell.Show()
            End If
            e.Cancel = True
            gridSpecs.Select(e.Row, typeCol)
            Return False
        ElseIf e.Col = headLossCol AndAlso Not spec.IsGPV Then
            If Not MMCantEditCell.IsVisible AndAlso MMCantEditCell.WillShow Then
                MMCantEditCell.Log = New Log(LogCategories.Error, "To change the head loss curve values of a valve specification, you must first change its type to the general purpose valve type (GPV).")
                MMCantEditCell.Show()
            End If
            e.Cancel = True
            gridSpecs.Select(e.Row, typeCol)
            Return False
        End If
        Return True
    End Function

    Private Sub cmsSpecs_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cmsSpecs.Opening
        ' The context menu opens only when CheckShouldCopyDown approves and the selection reaches
        ' past the StringID column, which is not among the copied columns.
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)
        If Not e.Cancel Then
            Dim sel As CellRange = gridSpecs.Selection
            ' For example, with StringID at index 1, a selection spanning columns 1..1 cancels the
            ' menu, while one spanning 1..4 lets it open.
            If sel.c2 <= gridSpecs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

End Class
