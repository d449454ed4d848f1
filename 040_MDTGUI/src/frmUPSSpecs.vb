' Edits the driver's list of UPS specifications in a FlexGrid bound to that list, with drop-down
' editors for the failure-mode and efficiency columns. The driver's add, remove and cancel events
' keep per-spec handlers, error marks and the undo stack in step with the list. The nested tester
' checks entries for errors and to-dos, and its Test is reused for per-row error marks. OnLoad
' must bind the grid before attaching handlers, and OnFormClosed must remove handlers before
' clearing myDriver. The _needGenBtn flag carries a request from activation to the next idle pass,
' which shows the generator toolbar.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.UtilFuncs
Imports Common.Wizard.GUI
Imports System.ComponentModel
Imports Common.Undoing
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls

Imports MDT.GUI.My.Resources

Partial Public Class frmUPSSpecs
    Inherits MDTForm


    ''' <summary>
    ''' Shared across all instances; used to show the driver's reasons when a removal (this one) or
    ''' an addition (next line) is cancelled.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' An always-empty list that is passed as the grid's second source and used to unbind the grid
    ''' on close, so the closed form stops tracking the driver's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As UIDObservableKeyedBindingList(Of UPSSpec) = New UIDObservableKeyedBindingList(Of UPSSpec)

    ''' <summary>
    ''' Maps a column or property name to its tooltip text; it is filled once by the shared
    ''' constructor and read by gridSpecs_MouseMove.
    ''' </summary>
    Private Shared ReadOnly UPSSPEC_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Returns the private nested tester so wizard code can validate this page without seeing the
    ''' class.
    ''' </summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester
    End Function

    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, so the seven names added here must be distinct;
    ''' the two helper calls then extend the same dictionary object with generic specification and
    ''' voltage descriptions.
    ''' </summary>
    Shared Sub New()
        Dim props As IDictionary(Of String, String) = New Dictionary(Of String, String)
        With props
            .Add("MaxChargeRate", "The maximum power that can be absorbed by the UPS (kW).")
            .Add("MaxDischargeRate", "The maximum power that can be supplied by the UPS (kW).")
            .Add("EnergyCapacity", "The total amount of energy the UPS can hold (kWh).")
            .Add("EfficienciesCol", "The charging and discharging efficiency values of this UPS (%) (i.e. for every kWh sent to the UPS, what percentage is stored and returned vs. lost to heat)")
            .Add("MinStateOfCharge", "The minimum state of charge that this UPS can be drained to (%).")
            .Add("MaxStateOfCharge", "The maximum state of charge that this UPS can be charged to (%).")
            .Add("DesiredStateOfCharge", "The desired state of charge of this UPS (%).")
        End With
        UPSSPEC_PROP_DESC = props
        AddSpecificationColumnDescriptions(UPSSPEC_PROP_DESC, "UPS")

        AddVoltageColumnDescriptions(UPSSPEC_PROP_DESC, "UPS", Nothing)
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

#Region "Data Testers"
    ''' <summary>
    ''' The overload that takes a manager runs the error checks, and the one without it runs the
    ''' to-do checks; both walk the driver's UPS list and refer to the grid and failure-mode column
    ''' by name.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log

            Return ErrorTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            ' TestSpecNoFailModes is supplied as the per-spec check, and "FailModes" names the
            ' column the helper treats specially.
            Dim myErrLog As Log = ErrorTestUnreliables(entry, drv.UninterruptiblePowerSupplySpecifications, "gridSpecs", AddressOf TestSpecNoFailModes, Nothing, "FailModes")
            Return myErrLog
        End Function

        ''' <summary>
        ''' Starts from the generic specification checks and appends each UPS check to the same log,
        ''' so the messages come out in the order of these calls.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(ByVal spec As UPSSpec) As Log
            Dim myErrLog As Log = ErrorTestSpecification(spec, Nothing)
            spec.CheckEnergyCapacity(myErrLog)
            spec.CheckMaxChargeRate(myErrLog)
            spec.CheckMaxDischargeRate(myErrLog)
            spec.CheckHasFailureModes(myErrLog)
            spec.CheckChargeEfficiencies(myErrLog)
            spec.CheckDischargeEfficiencies(myErrLog)
            spec.CheckMinStateOfCharge(myErrLog)
            spec.CheckMaxStateOfCharge(myErrLog)
            spec.CheckDesiredStateOfCharge(myErrLog)
            Return myErrLog
        End Function

        ''' <summary>
        ''' Used per row by UpdateRowErrorIndicators; it asks the spec to verify its own usability
        ''' rather than running the individual checks above.
        ''' </summary>
        Public Shared Function Test(ByVal l As UPSSpec) As Log
            Return l.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function

        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal drv As Driver) As Log
            Dim myErrLog As Log = TaskTestUnreliables(entry, drv.UninterruptiblePowerSupplySpecifications, "gridSpecs", Nothing, "FailModes")
            Return myErrLog
        End Function

        ''' <summary>
        ''' Checks a single spec's notes for to-do markers.
        ''' </summary>
        Public Shared Function TaskTest(ByVal l As UPSSpec) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function

    End Class
#End Region


    ''' <summary>
    ''' Declared WithEvents so the "Handles myDriver" clauses attach; setting it to Nothing on close
    ''' detaches those handlers.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE
    ''' <summary>
    ''' Sort-undo state filled in BeforeSort and completed in AfterSort.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of UPSSpec)
    ''' <summary>
    ''' Created once per form and attached as the failure-mode column's drop-down in OnLoad; it is
    ''' also passed to SpecGridBeforeEdit.
    ''' </summary>
    Private ReadOnly _fmEditor As ucEditFailureModes = New ucEditFailureModes()
    ''' <summary>
    ''' Drop-down for the efficiency column; BeforeEdit sets which spec it shows.
    ''' </summary>
    Private ReadOnly _bEffEditor As ucEditBatEffVals = New ucEditBatEffVals()
    Private _notesBinder As FlexGridNoteEditorTie

    'gui related
    Private _needGenBtn As Boolean = False

    ''' <summary>
    ''' Runs the base form's checks first, then merges the per-row results into the same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' The grid is bound before the handlers are added, so every spec already in the list gets its
    ''' handlers; specs added later get theirs through the driver's add event.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        'Grid
        DefaultInitializeGrid(gridSpecs, True, True)

        ' Populate Grid
        gridSpecs.RebindGrid(myDriver.UninterruptiblePowerSupplySpecifications, EMPTY_SPEC_SRC, AddressOf Me.list_SortApplied(Of UPSSpec))

        'Other Grid Settings
        cddcFailModes.DropDownForm = _fmEditor
        ' The column keys must match the grid's column names; looking up an unknown key here would
        ' fail at load.
        gridSpecs.Cols.Item("FailModes").Editor = cddcFailModes

        cddcEffVals.DropDownForm = _bEffEditor
        gridSpecs.Cols.Item("EfficienciesCol").Editor = cddcEffVals

        ' Attaches handlers to each spec currently in the driver's list.
        AddAllUPSSpecHandlers()


        'Typed Note Handling;  
        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        ' The two voltage columns are merged into one header and shown together.
        UtilFuncs.MergeDownAllHeaderCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
        UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")

    End Sub


    ''' <summary>
    ''' Unbinds the grid, then removes the handlers while myDriver is still set, since
    ''' RemoveAllUPSSpecHandlers does nothing once it is Nothing; clearing myDriver afterwards
    ''' detaches the driver events.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Me.tsGenerator.Parent = Me.TopToolStripPanel
        gridSpecs.RebindGrid(EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, AddressOf Me.list_SortApplied(Of UPSSpec))
        RemoveAllUPSSpecHandlers()
        myDriver = Nothing
        Me._fmEditor.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        gridSpecs.ClearRowErrors(True, False)
    End Sub


    ''' <summary>
    ''' Does nothing when myDriver is Nothing, as it is after the form has closed.
    ''' </summary>
    Protected Overloads Sub AddAllUPSSpecHandlers()
        If myDriver IsNot Nothing Then
            For Each N As UPSSpec In myDriver.UninterruptiblePowerSupplySpecifications
                AddUPSSpecHandlers(N)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Null items are ignored; this attaches the failure-mode handlers and the affiliated-value
    ''' events for the spec.
    ''' </summary>
    Protected Overridable Overloads Sub AddUPSSpecHandlers(ByVal spec As UPSSpec)
        If spec IsNot Nothing Then
            AddUnreliableHandlers(spec)
            AddAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub

    Protected Overloads Sub RemoveAllUPSSpecHandlers()
        If myDriver IsNot Nothing Then
            For Each N As UPSSpec In myDriver.UninterruptiblePowerSupplySpecifications
                RemoveUPSSpecHandlers(N)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddUPSSpecHandlers for a spec leaving the list or for form close.
    ''' </summary>
    Protected Overridable Overloads Sub RemoveUPSSpecHandlers(ByVal spec As UPSSpec)
        If spec IsNot Nothing Then
            RemoveUnreliableHandlers(spec)
            RemoveAllAffiliatedValueEvents(spec, Me)
        End If
    End Sub


    ''' <summary>
    ''' Ends any open cell edit after an undo so the grid reads the restored values from its source.
    ''' </summary>
    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridSpecs.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridSpecs.FinishEditing() ' help bind the grid back into the source

    End Sub

    ''' <summary>
    ''' Runs the toolbar placement only once per activation: the flag set in me_Activated is cleared
    ''' here after the toolbar is placed at the far right of the parent form.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle(ByVal e As System.EventArgs)
        MyBase.OnApplicationIdle(e)

        If _needGenBtn Then
            Me.tsGenerator.Visible = True
            PlaceToolStripRightMost(Me.tsGenerator, ParentAppForm)
            _needGenBtn = False
        End If
    End Sub

    Private Sub HighlightAllUsedSpecRows()
        Dim used As IReadOnlyCollection(Of UPSSpec) = _
            FindAllUsedBusItemSpecifications(Of UPSSpec, UninterruptiblePowerSupply)(
            Function(b As Bus) b.UninterruptiblePowerSupplies,
            Function(bo As BusDesignOption) bo.UninterruptiblePowerSupplies)

        HighlightAllItemRows(gridSpecs, used, "Highlight")

    End Sub

    ''' <summary>
    ''' Ctrl+C copies only when bound rows are selected, otherwise the key goes on to the grid;
    ''' Ctrl+V and Delete are always marked handled after the clipboard or delete helper runs
    ''' against the driver's list.
    ''' </summary>
    Private Sub gridSpecs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridSpecs.KeyDown
        Dim ctrl As Boolean = e.Control
        Dim specs As IKeyedCollectionWithUndo(Of Guid, UPSSpec) = myDriver.UninterruptiblePowerSupplySpecifications
        Dim selectItems As IReadOnlyCollection(Of UPSSpec)
        If ctrl AndAlso e.KeyCode = Keys.C Then
            selectItems = gridSpecs.GetSelectedBoundRowItems(Of UPSSpec)(True)
            If selectItems.Count > 0 Then
                UtilFuncs.CopyItemsToClipboard(selectItems, "Archive", Nothing, Nothing)
                e.Handled = True
            End If
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            UtilFuncs.PasteItemsFromClipboard(specs, gridSpecs, True, "UPS Specifications", String.Empty, MMPasteErrors)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete Then
            UtilFuncs.OnDeleteFromUnreliableGrid(gridSpecs, specs, "UPS Specification", String.Empty, Nothing, "FailModes")
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Records the sort as an undoable step, naming the clicked column's caption; AfterSort
    ''' completes it.
    ''' </summary>
    Private Sub gridSpecs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort
        BeforeGridSort(gridSpecs, _specSortUndo, "uninterruptible power supply specification", gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort
        AfterGridSort(gridSpecs, _specSortUndo)
    End Sub

    ''' <summary>
    ''' Marks each row using MyDataTester.Test and merges those results into the incoming log.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog.Merge(New Log() {gridSpecs.UpdateRowErrors(Of UPSSpec)(AddressOf MyDataTester.Test, True, False)})
    End Function


    ''' <summary>
    ''' A new spec gets its handlers, error marks are cleared, and the add's undo pack is pushed so
    ''' the addition can be undone.
    ''' </summary>
    Private Sub myDriver_AddedUninterruptiblePowerSupplySpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of UPSSpec)) Handles myDriver.AddedUninterruptiblePowerSupplySpecification
        AddUPSSpecHandlers(args.Item)

        ClearErrorIndicators()
        ' The add and remove handlers pass True as the third index, while the cancel handlers pass
        ' False.
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' The list is unchanged, so no undo pack is pushed; the reasons are shown with the "Addition
    ''' Failed" box.
    ''' </summary>
    Private Sub myDriver_AddUninterruptiblePowerSupplySpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of UPSSpec)) Handles myDriver.AddUninterruptiblePowerSupplySpecificationCanceled
        DisplayCancellationReasons(args, MMAddFailed, True)

        ClearErrorIndicators()
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' Mirrors the add handler: the removed spec loses its handlers and the removal's undo pack is
    ''' pushed.
    ''' </summary>
    Private Sub myDriver_RemovedUninterruptiblePowerSupplySpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of UPSSpec)) Handles myDriver.RemovedUninterruptiblePowerSupplySpecification
        RemoveUPSSpecHandlers(args.Item)

        ClearErrorIndicators()
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Like the add cancel, but shows the "Deletion Failed" box.
    ''' </summary>
    Private Sub myDriver_RemoveUninterruptiblePowerSupplySpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of UPSSpec)) Handles myDriver.RemoveUninterruptiblePowerSupplySpecificationCanceled
        DisplayCancellationReasons(args, MMRemoveFailed, True)

        ClearErrorIndicators()
        Me(False, True, False, True) = True
    End Sub

    ''' <summary>
    ''' The failure-mode helper returns True when it filled the cell; otherwise only the efficiency
    ''' column of a row with a bound spec gets placeholder text, and any other unbound cell is left
    ''' as it is.
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        If GetUnboundFailureModeCellValue(Of UPSSpec)(gridSpecs, e) Then
            'failure mode column is custom stuff
        Else
            ' deal with charge and discharge rate sets as columns
            Dim iEff As Integer = gridSpecs.Cols.Item("EfficienciesCol").Index
            If Me.gridSpecs.GetBoundRowItem(Of UPSSpec)(e.Row) IsNot Nothing Then
                If iEff = e.Col Then
                    e.Value = "Edit to See Values"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' SpecGridBeforeEdit returns True when it handled the edit; otherwise, on the efficiency
    ''' column, the row's spec is handed to the efficiency editor before its drop-down opens.
    ''' </summary>
    Private Sub gridSpecs_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit
        If Not SpecGridBeforeEdit(Of UPSSpec)(gridSpecs, e, _fmEditor) Then
            Dim iEff As Integer = gridSpecs.Cols.Item("EfficienciesCol").Index
            Dim sel As UPSSpec = gridSpecs.GetBoundRowItem(Of UPSSpec)(e.Row)
            If sel Is Nothing Then
                e.Cancel = False
            ElseIf iEff = e.Col Then
                Me._bEffEditor.BatterySpecification = sel
            End If
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles cddcFailModes.DropDownOpened
        ' Gives the failure-mode editor focus as soon as its drop-down opens.
        Me._fmEditor.GrabFocus()
    End Sub
    ''' <summary>
    ''' Builds its own unbound-value args and calls the grid handler directly to get the cell's new
    ''' display text, then puts that text into the drop-down control.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        'update unbound col when failmodes get edited in pop up    
        Dim row As Integer = gridSpecs.Row
        Dim col As Integer = gridSpecs.Col
        If col = gridSpecs.Cols("FailModes").Index Then
            Dim ue As C1.Win.C1FlexGrid.UnboundValueEventArgs = New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, ue)
            cddcFailModes.Value = ue.Value
        End If
    End Sub
    ''' <summary>
    ''' Same refresh as the failure-mode drop-down; for a bound row the text is always the
    ''' placeholder.
    ''' </summary>
    Private Sub cddcEffVals_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcEffVals.DropDownClosed
        'update unbound col when efficiencies get edited in pop up
        Dim row As Integer = gridSpecs.Row
        Dim col As Integer = gridSpecs.Col
        If col = gridSpecs.Cols.Item("EfficienciesCol").Index Then
            Dim ue As C1.Win.C1FlexGrid.UnboundValueEventArgs = New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, ue)
            cddcEffVals.Value = ue.Value
        End If
    End Sub


    ''' <summary>
    ''' With no button pressed, tooltips come from the description map; a left-button drag over
    ''' column 0 starts a copy/link drag of the grid's current row (gridSpecs.Row, not the row under
    ''' the mouse) in "DropNode" format.
    ''' </summary>
    Private Sub gridSpecs_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridSpecs.MouseMove

        If e.Button = MouseButtons.None Then
            gridSpecs.HandleAllToolTip(UPSSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf e.Button = MouseButtons.Left Then
            Dim hti As C1.Win.C1FlexGrid.HitTestInfo = gridSpecs.HitTest(e.X, e.Y)
            If hti.Column = 0 Then 'there is a column to the left of col 0
                Dim bi As UPSSpec = gridSpecs.GetBoundRowItem(Of UPSSpec)(gridSpecs.Row)
                If bi IsNot Nothing Then
                    Dim drop As UPSDropRep = New UPSDropRep(bi.StringID, bi)
                    Dim data As DataObject = New DataObject("DropNode", drop)
                    gridSpecs.DoDragDrop(data, DragDropEffects.Copy Or DragDropEffects.Link)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Passes the current row's spec, the driver's list and the grid selection to the shared
    ''' helper, which writes through specSet for the column forCol starting from list index li.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of UPSSpec, ValT), ByVal specSet As Action(Of UPSSpec, ValT))
        UtilFuncs.DoCopyDown(Of UPSSpec, ValT)(
                                         gridSpecs.GetBoundRowItem(Of UPSSpec)(gridSpecs.Row),
                                         Driver.INSTANCE.UninterruptiblePowerSupplySpecifications,
                                         gridSpecs.Selection,
                                         forCol,
                                         li,
                                         valGet,
                                         specSet)
    End Sub

    ''' <summary>
    ''' All writes go into one sequential undo pack that is pushed once at the end, so a single undo
    ''' reverts the whole copy-down.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemCopyDown.Click
        Dim curSpec As UPSSpec = gridSpecs.GetBoundRowItem(Of UPSSpec)(gridSpecs.Row)
        If curSpec Is Nothing Then Exit Sub
        Dim sel As C1.Win.C1FlexGrid.CellRange = gridSpecs.Selection
        Dim iMaxC As Integer = gridSpecs.Cols("MaxChargeRate").Index
        Dim iMaxD As Integer = gridSpecs.Cols("MaxDischargeRate").Index
        Dim iCap As Integer = gridSpecs.Cols("EnergyCapacity").Index
        Dim iEff As Integer = gridSpecs.Cols("EfficienciesCol").Index
        Dim iMinSOC As Integer = gridSpecs.Cols("MinStateOfCharge").Index
        Dim iMaxSOC As Integer = gridSpecs.Cols("MaxStateOfCharge").Index
        Dim iDesSOC As Integer = gridSpecs.Cols("DesiredStateOfCharge").Index
        Dim iOpc As Integer = gridSpecs.Cols("OperationalCost").Index
        Dim iSC As Integer = gridSpecs.Cols("Cost").Index
        Dim iW As Integer = gridSpecs.Cols("Weight").Index
        Dim iV As Integer = gridSpecs.Cols("Volume").Index
        Dim iFM As Integer = gridSpecs.Cols("FailModes").Index
        Dim [iN] As Integer = gridSpecs.Cols("Notes").Index
        Dim iRealV As Integer = gridSpecs.Cols("RealVoltage").Index
        Dim iReactV As Integer = gridSpecs.Cols("ReactiveVoltage").Index

        Dim specs As IKeyedCollectionWithUndo(Of Guid, UPSSpec) = Driver.INSTANCE.UninterruptiblePowerSupplySpecifications
        ' The start is the spec's index in the driver's list, not its grid row; with five specs
        ' and curSpec at index 2, specs 3 and 4 receive the values.
        Dim deci As Integer = specs.IndexOf(curSpec)
        Dim copyPack As UndoPack = New UndoPack("Copy all selected items from " & curSpec.GetTypeAndIDString() & " down to all UPS specifications below.", ICompoundUndoable.BehaviorType.Sequential)

        ' go through each copy down option and handle them
        DoCopyDown(iMaxC, deci, Function(item) item.MaxChargeRate, Sub(spec, val) spec.MaxChargeRate(copyPack) = val)
        DoCopyDown(iMaxD, deci, Function(item) item.MaxDischargeRate, Sub(spec, val) spec.MaxDischargeRate(copyPack) = val)
        DoCopyDown(iCap, deci, Function(item) item.EnergyCapacity, Sub(spec, val) spec.EnergyCapacity(copyPack) = val)

        ' Efficiencies are copied only when the selection spans that column; for example, c1=3,
        ' c2=5 and iEff=4 passes.
        If sel.c1 <= iEff AndAlso sel.c2 >= iEff Then
            For I As Integer = deci + 1 To specs.Count - 1
                specs.Item(I).TakeAllEfficiencies(curSpec, copyPack)
            Next
        End If

        DoCopyDown(iMinSOC, deci, Function(item) item.MinStateOfCharge, Sub(spec, val) spec.MinStateOfCharge(copyPack) = val)
        DoCopyDown(iMaxSOC, deci, Function(item) item.MaxStateOfCharge, Sub(spec, val) spec.MaxStateOfCharge(copyPack) = val)
        DoCopyDown(iDesSOC, deci, Function(item) item.DesiredStateOfCharge, Sub(spec, val) spec.DesiredStateOfCharge(copyPack) = val)

        DoCopyDown(iOpc, deci, Function(item) item.OperationalCost, Sub(spec, val) spec.OperationalCost(copyPack) = val)
        DoCopyDown(iSC, deci, Function(item) item.Cost, Sub(spec, val) spec.Cost(copyPack) = val)
        DoCopyDown(iW, deci, Function(item) item.Weight, Sub(spec, val) spec.Weight(copyPack) = val)
        DoCopyDown(iV, deci, Function(item) item.Volume, Sub(spec, val) spec.Volume(copyPack) = val)
        DoCopyDown([iN], deci, Function(item) item.Notes, Sub(spec, val) spec.Notes(copyPack) = val)

        DoCopyDown(iRealV, deci, Function(item) item.RealVoltage, Sub(spec, val) spec.RealVoltage(copyPack) = val)
        DoCopyDown(iReactV, deci, Function(item) item.ReactiveVoltage, Sub(spec, val) spec.ReactiveVoltage(copyPack) = val)

        ' Failure modes use the same span test and a dedicated helper.
        If sel.c1 <= iFM AndAlso sel.c2 >= iFM Then
            CopyFailureModesDown(specs, deci, True, copyPack)
        End If

        UndoStack.Push(copyPack)
    End Sub

    ''' <summary>
    ''' Generate runs only when the dialog returns OK; the dialog is disposed once ShowDialog
    ''' returns, whatever the result.
    ''' </summary>
    Private Sub tsbGenerateSpecs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbGenerateSpecs.Click
        Dim genDlg As frmGenerateSpecs(Of UPSSpecGenerator, ucBatterySpecGenerator) = New frmGenerateSpecs(Of UPSSpecGenerator, ucBatterySpecGenerator)() With {.Width = 1200, .Height = 775}
        With genDlg
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                .SpecificationGenerator.Generate()
            End If
            .Dispose()
        End With
    End Sub

    Private Sub me_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        _needGenBtn = True
    End Sub

    ''' <summary>
    ''' Hides the generator toolbar and moves it back into this form's top panel until the next
    ''' activation.
    ''' </summary>
    Private Sub me_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.tsGenerator.Visible = False
        Me.tsGenerator.Parent = Me.tspTop
    End Sub

    ''' <summary>
    ''' The menu is cancelled when CheckShouldCopyDown refuses it, or when the selection ends at or
    ''' left of StringID; with StringID at index 1, a selection whose c2 is 1 cancels.
    ''' </summary>
    Private Sub cmsSpecs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)
        If Not e.Cancel Then
            Dim rng As C1.Win.C1FlexGrid.CellRange = Me.gridSpecs.Selection
            Dim [iN] As Integer = gridSpecs.Cols("StringID").Index
            If rng.c2 <= [iN] Then e.Cancel = True
        End If
    End Sub
End Class
