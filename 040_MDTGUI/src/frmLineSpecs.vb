' Shows the driver's line specifications in an editable flex grid and keeps the grid, the undo
' stack and the validation markers in step with that collection. OnLoad binds the grid to
' Driver.INSTANCE.LineSpecifications, wires the failure-mode drop-down and notes editors, and
' attaches value handlers to every existing spec. Driver add and remove events attach or detach
' those handlers and push the driver's undo packs, while OnFormClosed rebinds to an empty list and
' detaches everything before it drops the driver. The nested MyDataTester supplies the error and
' task checks used by the wizard and by the row error markers. Keyboard, context-menu and toolbar
' handlers add copy, paste, delete, sorting, copy-down and spec generation.
Imports MDT.LineSpec
Imports DRANONO
Imports DRANONO.GUI.Controls
Imports Common.Databinding
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common
Imports C1Common.FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Threading
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI.Util.GraphicalMessageManager
Imports Common.Events


Public Class frmLineSpecs

    ''' <summary>
    ''' Used by the RemoveLineSpecificationCanceled handler to show why the driver refused a
    ''' removal.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, Style.OK,
                                                                      New Size(500, 125), Nothing, "", "",
                                                                      -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' Used by the AddLineSpecificationCanceled handler to show why the driver refused an addition.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, Style.OK,
                                                                   New Size(500, 125), Nothing, "", "",
                                                                   -1, True, False, "Addition Failed")


#Region "Data Binding"

    ''' <summary>
    ''' OnLoad passes this empty list as the grid's second source, and OnFormClosed binds it as both
    ''' sources so the grid lets go of the driver's collection.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LINESPEC_SRC As New UIDObservableKeyedBindingList(Of LineSpec)


#End Region

    'In the interest of speed, these descriptions are *only* included for columns in the grid
    Private Shared ReadOnly LINESPEC_PROP_DESC As IDictionary(Of String, String)

#Region "Driver Setup"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive driver events. OnFormClosed sets it
    ''' to Nothing, which stops those handlers, and AddAllLineSpecHandlers and
    ''' RemoveAllLineSpecHandlers then do nothing.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

#End Region

#Region "Grid Sorting functionality"

    ''' <summary>
    ''' BeforeGridSort and AfterGridSort both receive this same field, so the two halves of one
    ''' column sort share it.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of LineSpec)
#End Region

#Region "Editor Variables"
    ''' <summary>
    ''' Set as the drop-down form of cddcFailModes in OnLoad, passed to SpecGridBeforeEdit, and
    ''' closed when the form closes.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes()

    ''' <summary>
    ''' Created in OnLoad to tie the "Notes" column to a note editor. It is closed in OnFormClosed,
    ''' so OnLoad must have run before the form closes.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie
#End Region

    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester()
    End Function

    ''' <summary>
    ''' Supplies two kinds of checks: ErrorTest and Test look for specification errors, and the
    ''' TaskTest overloads look for open to-dos in notes.
    ''' </summary>
    Private Class MyDataTester

        Inherits DataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        ''' <summary>
        ''' Runs TestSpecNoFailModes over every spec in the driver's collection and reports against
        ''' the "gridSpecs" grid, naming "FailModes" as the failure-mode column.
        ''' </summary>
        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            Return ErrorTestUnreliables(Of LineSpec)(entry, drv.LineSpecifications, "gridSpecs",
                                                 AddressOf TestSpecNoFailModes, Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Uses the function name as its result variable: the log from ErrorTestSpecification is
        ''' handed to each Check call in turn, so impedance, capacity and failure-mode findings pile
        ''' into one log, and that log is returned.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(ByVal spec As LineSpec) As Log
            TestSpecNoFailModes = ErrorTestSpecification(spec, Nothing)

            spec.CheckImpedance(TestSpecNoFailModes)
            spec.CheckCapacity(TestSpecNoFailModes)
            spec.CheckHasFailureModes(TestSpecNoFailModes)
        End Function

        ''' <summary>
        ''' Checks one row's usability. UpdateRowErrorIndicators calls it for each grid row.
        ''' </summary>
        Public Shared Function Test(ByVal l As LineSpec) As Log
            Return l.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            Return TaskTestUnreliables(Of LineSpec)(entry, drv.LineSpecifications, "gridSpecs", Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Checks a single spec's notes for to-dos, while the overload above checks a whole wizard
        ''' entry.
        ''' </summary>
        Public Shared Function TaskTest(ByVal l As LineSpec) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function

    End Class


    ''' <summary>
    ''' Lets the base class fill the log first, then merges the per-row grid errors into that same
    ''' log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

#Region "Form Setup and Takedown"
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the tooltip table once for the type. Keys are grid column names, and most
    ''' descriptions carry a per-length unit, for example the Ohm unit string followed by "/unit
    ''' length" for the impedance columns.
    ''' </summary>
    Shared Sub New()

        LINESPEC_PROP_DESC = New Dictionary(Of String, String) From {{"Capacity", LineSpec.CapacityDescription}}

        AddSpecificationFailureModeColumnDescription(LINESPEC_PROP_DESC, "line", "FailModes")
        AddImpedanceColumnDescriptions(LINESPEC_PROP_DESC, "line", Driver.Units.Ohm.ToUnitString(True) & "/unit length")
        AddEntityColumnDescriptions(LINESPEC_PROP_DESC, "line specification")
        AddCostColumnDescription(LINESPEC_PROP_DESC, "line", Driver.Units.Dollar.ToUnitString(True) & "/unit length", "Cost")
        AddOperationalCostColumnDescription(LINESPEC_PROP_DESC, "line", Driver.Units.Dollar.ToUnitString(True) & "/unit length/hr of usage", "OperationalCost")
        AddVolumeColumnDescription(LINESPEC_PROP_DESC, "line", Driver.Units.CubicFoot.ToUnitString(True) & "/unit length", "Volume")
        AddWeightColumnDescription(LINESPEC_PROP_DESC, "line", Driver.Units.PoundForce.ToUnitString(True) & "/unit length", "Weight")
    End Sub

    ''' <summary>
    ''' The grid is initialized before it is bound. The handlers added here cover only specs that
    ''' already exist; specs added later get theirs in myDriver_AddedLineSpecification.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)

        gridSpecs.RebindGrid(myDriver.LineSpecifications, EMPTY_LINESPEC_SRC, AddressOf list_SortApplied(Of LineSpec))

        cddcFailModes.DropDownForm = _fmEditor
        gridSpecs.Cols("FailModes").Editor = cddcFailModes

        'Load up all the events as the data is bound, and init. the impedance cells
        'to show the proper units
        AddAllLineSpecHandlers()
        Me._notesBinder = New FlexGridNoteEditorTie(Me.gridSpecs, "Notes")
        ' The two impedance columns get merged headers first and then combined formatting, so
        ' their cells show the proper units.
        MergeDownAllHeaderCells(gridSpecs, {"Resistance", "Reactance"})
        MergeAndFormatImpedanceCells(gridSpecs, "Resistance", "Reactance")
    End Sub

    ''' <summary>
    ''' The generator toolstrip is moved back to TopToolStripPanel because OnApplicationIdle may
    ''' have placed it on the parent application form. Handlers are removed before myDriver is set
    ''' to Nothing, because RemoveAllLineSpecHandlers skips all work once the driver is Nothing.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        tsGenerator.Parent = TopToolStripPanel
        With gridSpecs
            .RebindGrid(EMPTY_LINESPEC_SRC, EMPTY_LINESPEC_SRC, AddressOf list_SortApplied(Of LineSpec))
        End With
        RemoveAllLineSpecHandlers()
        myDriver = Nothing
        _fmEditor.Close()
        Me._notesBinder.Close()

    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        gridSpecs.ClearRowErrors(True, False)
    End Sub

    ''' <summary>
    ''' Applies AddLineSpecHandlers to each spec in the driver's collection through ExecuteForEach.
    ''' </summary>
    Protected Sub AddAllLineSpecHandlers()
        If myDriver IsNot Nothing Then
            'Add all the line specification events to ensure to track their 
            'various values
            Common.Threading.UtilFuncs.ExecuteForEach(Of LineSpec)(myDriver.LineSpecifications, AddressOf AddLineSpecHandlers, 500)
        End If
    End Sub

    ''' <summary>
    ''' Overridable and ignores Nothing. It hooks the spec's unreliability events and affiliated
    ''' value events to this form; RemoveLineSpecHandlers undoes the same two steps.
    ''' </summary>
    Protected Overridable Sub AddLineSpecHandlers(ByVal spec As LineSpec)
        If spec IsNot Nothing Then
            'Add the handlers for the specification
            AddUnreliableHandlers(spec)

            AddAllAffiliatedValueEvents(Of frmLineSpecs, LineSpec)(spec, Me)
        End If
    End Sub

    Protected Sub RemoveAllLineSpecHandlers()
        If myDriver IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(Of LineSpec)(myDriver.LineSpecifications, AddressOf RemoveLineSpecHandlers, 500)
        End If
    End Sub

    Protected Overridable Sub RemoveLineSpecHandlers(ByVal spec As LineSpec)
        If spec IsNot Nothing Then
            RemoveUnreliableHandlers(spec)

            RemoveAllAffiliatedValueEvents(Of frmLineSpecs, LineSpec)(spec, Me)
        End If
    End Sub

    ''' <summary>
    ''' After an undo, the grid's pending edit is finished so the cell editor does not keep a value
    ''' the undo replaced.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridSpecs.FinishEditing()
    End Sub

    ''' <summary>
    ''' Set on Activated and read on the next idle pass: the generator toolstrip is made visible and
    ''' moved rightmost on the parent application form, then the flag is cleared so this happens
    ''' once per activation.
    ''' </summary>
    Private _needGenBtn As Boolean = False
    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)

        If _needGenBtn Then
            tsGenerator.Visible = True
            UtilFuncs.PlaceToolStripRightMost(tsGenerator, ParentAppForm())
            _needGenBtn = False
        End If

    End Sub

    ''' <summary>
    ''' Collects the line specifications used by lines in the microgrid, found through both the
    ''' microgrid's and the other object's Lines, and marks their rows through the "Highlight"
    ''' column.
    ''' </summary>
    Private Sub HighlightAllUsedSpecRows()
        Dim inMicrogrid = MDT.UtilFuncs.FindAllUsedMicrogridItemSpecifications(Of LineSpec, Line)(Function(mg) mg.Lines,
                                                                                    Function(mdo) mdo.Lines)

        HighlightAllItemRows(Me.gridSpecs, inMicrogrid, "Highlight")

    End Sub

#End Region

#Region "Spec Grid Event Handlers"


    ''' <summary>
    ''' Ctrl+C copies only the selected bound rows, and leaves the key unhandled when none are
    ''' selected. Ctrl+V pastes into the driver's collection. Delete, with or without modifiers,
    ''' goes through the unreliable-grid delete routine, which names the FailModes column.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
        Dim cntrl As Boolean = e.Control
        Dim specs As IKeyedCollectionWithUndo(Of Guid, LineSpec) = myDriver.LineSpecifications

        If cntrl AndAlso e.KeyCode = Keys.C Then
            Dim specsToCopy As IReadOnlyCollection(Of LineSpec)

            'Try to get the selected rows from the unformatted spec grid
            specsToCopy = gridSpecs.GetSelectedBoundRowItems(Of LineSpec)(True)


            If specsToCopy.Count > 0 Then
                'If specs were selected, then run the copy method on them
                CopyItemsToClipboard(specsToCopy, "Archive", Nothing, Nothing)
                e.Handled = True
            End If


        ElseIf cntrl AndAlso e.KeyCode = Keys.V Then
            PasteItemsFromClipboard(specs, gridSpecs, True, "Line Specifications", String.Empty, MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then

            'Handle any deletion (which will occur if an individual item is selected and then someone presses deletion key)
            OnDeleteFromUnreliableGrid(gridSpecs, specs, "Line Specification", String.Empty, Nothing, "FailModes")

            e.Handled = True
        End If

    End Sub

#Region "Sorting"
    Private Sub gridSpecs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort
        BeforeGridSort(Of LineSpec)(gridSpecs, _specSortUndo, "line specification", gridSpecs.Cols(e.Col).Caption())
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort
        Me.AfterGridSort(Of LineSpec)(gridSpecs, _specSortUndo)
    End Sub
#End Region

    ''' <summary>
    ''' errLog is passed through ValidateLog before Merge is called on it. Each bound row is then
    ''' rechecked with MyDataTester.Test.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(Of LineSpec)(gridSpecs, AddressOf MyDataTester.Test))
    End Function

    ''' <summary>
    ''' The new spec gets the same value handlers as the loaded ones, and the driver's undo pack
    ''' goes onto this form's stack so the addition can be undone here. The success handlers pass
    ''' True as the third index flag, where the cancellation handlers pass False.
    ''' </summary>
    Private Sub myDriver_AddedLineSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of LineSpec)) Handles myDriver.AddedLineSpecification
        AddLineSpecHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub


    ''' <summary>
    ''' Shows the cancellation reasons and pushes no undo pack, since nothing changed.
    ''' </summary>
    Private Sub myDriver_AddLineSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of LineSpec)) Handles myDriver.AddLineSpecificationCanceled
        DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False, True) = True
    End Sub


    ''' <summary>
    ''' Detaches the removed spec's handlers so it no longer updates this form, and records the
    ''' removal for undo.
    ''' </summary>
    Private Sub myDriver_RemovedLineSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of LineSpec)) Handles myDriver.RemovedLineSpecification
        RemoveLineSpecHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myDriver_RemoveLineSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of LineSpec)) Handles myDriver.RemoveLineSpecificationCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False, True) = True
    End Sub


    ''' <summary>
    ''' FailModes is an unbound column, so its display value is computed from the row's spec on
    ''' demand.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        GetUnboundFailureModeCellValue(Of LineSpec)(gridSpecs, e)
    End Sub


    Private Sub gridSpecs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit
        SpecGridBeforeEdit(Of LineSpec)(gridSpecs, e, _fmEditor)
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' The variable "line" holds a column index. When the drop-down closes on the FailModes column,
    ''' the unbound-value handler is called directly with a new args object, and its result is
    ''' copied into the drop-down so it shows the edited failure modes.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim i As Integer = gridSpecs.Row
        Dim line As Integer = gridSpecs.Col

        If line = gridSpecs.Cols("FailModes").Index Then

            'Force the call to gridSpecs_GetUnboundValue():
            Dim ubv As New UnboundValueEventArgs(i, line,
                                                 Nothing)

            gridSpecs_GetUnboundValue(gridSpecs, ubv)
            cddcFailModes.Value = ubv.Value
        End If


    End Sub

    ''' <summary>
    ''' Shows the column description from LINESPEC_PROP_DESC for the cell under the mouse.
    ''' </summary>
    Private Sub gridSpecs_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSpecs.MouseMove
        gridSpecs.HandleAllToolTip(LINESPEC_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#Region "CopyDown Functionality"
    ''' <summary>
    ''' Passes the current row's spec as the source, along with the driver's collection and the
    ''' current grid selection, so the shared routine can copy one column's value to later specs.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of LineSpec, ValT), ByVal specSet As Action(Of LineSpec, ValT))
        UtilFuncs.DoCopyDown(Of LineSpec, ValT)(gridSpecs.GetBoundRowItem(Of LineSpec)(gridSpecs.Row), Driver.INSTANCE.LineSpecifications, gridSpecs.Selection,
                                  forCol, li, valGet, specSet)

    End Sub

    ''' <summary>
    ''' Every setter writes into one Sequential UndoPack, which is pushed once at the end, so a
    ''' single undo reverts the whole copy-down. Nothing happens when the current row has no bound
    ''' spec.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click

        Dim cd As LineSpec = gridSpecs.GetBoundRowItem(Of LineSpec)(gridSpecs.Row)

        If cd IsNot Nothing Then
            Dim selected As CellRange = gridSpecs.Selection
            Dim iCost As Integer = gridSpecs.Cols("OperationalCost").Index
            Dim iCapCost As Integer = gridSpecs.Cols("Cost").Index
            Dim iWeight As Integer = gridSpecs.Cols("Weight").Index
            Dim iVolume As Integer = gridSpecs.Cols("Volume").Index
            Dim iCapacity As Integer = gridSpecs.Cols("Capacity").Index
            Dim iFailModes As Integer = gridSpecs.Cols("FailModes").Index
            Dim iNotes As Integer = gridSpecs.Cols("Notes").Index

            Dim iRes As Integer = gridSpecs.Cols("Resistance").Index
            Dim iInd As Integer = gridSpecs.Cols("Reactance").Index

            Dim specs As IKeyedCollectionWithUndo(Of Guid, LineSpec) = Driver.INSTANCE.LineSpecifications
            ' The source spec's position in the collection; copying starts below it.
            Dim index As Integer = specs.IndexOf(cd)
            Dim undo As New UndoPack("Copy all selected items from " & cd.GetTypeAndIDString() & " down to all line specifications below.",
                                     ICompoundUndoable.BehaviorType.Sequential)

            DoCopyDown(iCost, index, Function(spec As LineSpec) spec.OperationalCost, Sub(spec As LineSpec, val As Decimal) spec.OperationalCost(undo) = val)
            DoCopyDown(iCapCost, index, Function(spec As LineSpec) spec.Cost, Sub(spec As LineSpec, val As Decimal) spec.Cost(undo) = val)
            DoCopyDown(iWeight, index, Function(spec As LineSpec) spec.Weight, Sub(spec As LineSpec, val As Double) spec.Weight(undo) = val)
            DoCopyDown(iCapacity, index, Function(spec As LineSpec) spec.Capacity, Sub(spec As LineSpec, val As Double) spec.Capacity(undo) = val)
            DoCopyDown(iVolume, index, Function(spec As LineSpec) spec.Volume, Sub(spec As LineSpec, val As Double) spec.Volume(undo) = val)
            DoCopyDown(iNotes, index, Function(spec As LineSpec) spec.Notes, Sub(spec As LineSpec, val As String) spec.Notes(undo) = val)
            DoCopyDown(iRes, index, Function(spec As LineSpec) spec.Resistance, Sub(spec As LineSpec, val As Double) spec.Resistance(undo) = val)
            DoCopyDown(iInd, index, Function(spec As LineSpec) spec.Reactance, Sub(spec As LineSpec, val As Double) spec.Reactance(undo) = val)
            ' Failure modes are copied only when the selection's column span includes FailModes.
            ' For example, a selection of columns 3 to 7 with FailModes at 5 copies them, while 3
            ' to 4 does not.
            If selected.c1 <= iFailModes AndAlso selected.c2 >= iFailModes Then
                CopyFailureModesDown(specs, index, True, undo)
            End If
            UndoStack.Push(undo)
        End If
    End Sub
#End Region

#Region "Generator Tools"
    ''' <summary>
    ''' Generate runs only when the dialog returns OK. The dialog is disposed either way.
    ''' </summary>
    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click
        Dim f As New frmGenerateSpecs(Of LineSpecGenerator, ucCapacitatedImpedingSpecGenerator)()
        If f.ShowDialog() = DialogResult.OK Then
            f.SpecificationGenerator.Generate()
        End If
        f.Dispose()
    End Sub

#End Region

    Private Sub me_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        Me._needGenBtn = True
    End Sub

    ''' <summary>
    ''' Reverses the idle-time placement: the toolstrip is hidden and returned to tspTop.
    ''' </summary>
    Private Sub me_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate
        tsGenerator.Visible = False
        tsGenerator.Parent = tspTop
    End Sub

    ''' <summary>
    ''' The menu opens only when CheckShouldCopyDown allows it and the selection ends to the right
    ''' of the StringID column. A selection whose last column is StringID or further left is
    ''' cancelled.
    ''' </summary>
    Private Sub cmsSpecs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)
        If Not e.Cancel Then
            If gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

End Class
