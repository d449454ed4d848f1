Imports System.ComponentModel
Imports Common.Collections.FilterExtensionMethods
Imports Common.Databinding.FilterableExtensionMethods
Imports Common.FilterableExtensionMethods
Imports Common.Wizard.GUI
Imports DRANONO.GUI.Controls

''' <summary>
''' A form for editing the specifications of water pumps in the network.
''' </summary>
Public Class frmWaterPumpSpecs : Inherits MDTForm

#Region " Fields "

    ''' <summary>
    ''' Controls whether the user is prompted to convert units or not.  In some instances, such
    ''' as setting a default value, converting set values and then overwriting them isn't a problem
    ''' so this would be false.  When Undo or Redo is involved however, the values cannot be overwritten
    ''' because that would nullify the undo/redo stacks.
    ''' </summary>
    Private _doPromptConvert As Boolean = True

    ''' <summary>
    ''' These message managers are shared by every instance of the form, so their show settings and
    ''' last responses are shared too.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    Protected Shared ReadOnly MMAddFailed As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    Protected Shared ReadOnly MMCantEditPowSet As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 100), Nothing, "Cannot edit power setting of non-power pump", "", -1, True, False, "Edit Messages")

    Protected Shared ReadOnly MMCantEditHeadFlowVals As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 100), Nothing, "Cannot edit head vs. flow rate values of power pump", "", -1, True, False, "Edit Messages")

    Protected Shared ReadOnly MMConvertValues As LogMessageManager = New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(450, 100), Nothing, "The following messages were reported while changing the unit system:", "", -1, True, False, "Unit System Change")

    ''' <summary>
    ''' The backing for a null bound data source
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As New UIDObservableKeyedBindingList(Of WaterPumpSpec)

    ''' <summary>
    ''' Contains the descriptions of the specification data attached to this form
    ''' </summary>
    Private Shared ReadOnly SPEC_PROP_DESC As Common.Collections.IDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)

    ''' <summary>
    ''' The maximum number of lines to use when creating a ToolTip for water pump specification data.
    ''' </summary>
    Private Const MAX_SPEC_TOOLTIP_LINES As Integer = 13

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets or sets the data structure operated on by this form.
    ''' </summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

    ''' <summary>
    ''' Holds the latest of the instances of a <see cref="UndoableSort(Of TEntity)"/> object for the 
    ''' pump specifications grid.
    ''' </summary>
    Private _specSortUndo As UndoableSort(Of WaterPumpSpec)

    ''' <summary>
    ''' Holds the editor used to change the contents of the "Failure Modes" cell on this form.
    ''' </summary>
    Private ReadOnly _fmEditor As ucEditFailureModes = New ucEditFailureModes

    ''' <summary>
    ''' Holds the editor used to change the contents of the 
    ''' <see cref="WaterPumpSpec.FlowrateVsHeadValues"/> property.
    ''' </summary>
    Private ReadOnly _hfEditor As Global.MELVARIA.GUI.ucFlowrateVsHeadEditor = New Global.MELVARIA.GUI.ucFlowrateVsHeadEditor

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Runs once for all instances and fills the column descriptions that the tooltips read.
    ''' </summary>
    Shared Sub New()

        UtilFuncs.AddSpecificationColumnDescriptions(SPEC_PROP_DESC, "pump")
        UtilFuncs.AddSpecificationFailureModeColumnDescription(SPEC_PROP_DESC, "pump", "FailModes")
        UtilFuncs.AddVoltageColumnDescriptions(SPEC_PROP_DESC, "pump", Nothing)

    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Methods "

#Region " Support Methods "

    ''' <summary>
    ''' Obtains a <see cref="IWizardGridEntryTester"/> to perform data entry error testing for 
    ''' this form when run from the task list.
    ''' </summary>
    ''' <returns>A <see cref="IWizardGridEntryTester"/></returns>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester

        Return New MyDataTester

    End Function

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log

        ' Base indicators are built first, and the row errors are merged into the same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)

    End Function

#End Region

#Region " Event Handling Methods "

#Region " Form Event Handlers "

    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSpecs, True, True)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridSpecs, myDriver.WaterPumpSpecifications, EMPTY_SPEC_SRC, AddressOf list_SortApplied(Of WaterPumpSpec))

        ' Each drop-down host gets its editor before being assigned to its column, so the column
        ' opens a ready editor.
        Me.cddcFailModes.DropDownForm = _fmEditor
        Me.gridSpecs.Cols("FailModes").Editor = cddcFailModes
        Me.cddcHeadVsFlow.DropDownForm = _hfEditor
        Me.gridSpecs.Cols("HeadVsFlowCol").Editor = cddcHeadVsFlow

        Me.AddAllWaterPumpSpecHandlers()
        Me._notesBinder = New FlexGridNoteEditorTie(Me.gridSpecs, "Notes")

        'Add enum to display values
        Me.gridSpecs.Cols("PumpType").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of WaterPumpSpec.Types)("Name")

        'Merge header cells for the voltages
        UtilFuncs.MergeDownAllHeaderCells(Me.gridSpecs, {"RealVoltage", "ReactiveVoltage"})
        'Merge down the common voltage cells and conditionally format voltage cells      
        UtilFuncs.MergeAndFormatVoltageCells(Me.gridSpecs, "RealVoltage", "ReactiveVoltage")

        ManagePowerColumns()

        ' Built from Normal so enabled head/flow cells look like ordinary cells but can hold their
        ' own editor.
        Me._enabledHVStyle = Me.gridSpecs.Styles.Add("EnabledHFV", Me.gridSpecs.Styles.Normal)

        Me._enabledHVStyle.Editor = cddcHeadVsFlow

        'Add enum to display values
        Me.gridSpecs.Cols("UnitSystem").DataMap = WaterNetwork.UnitSystemDataMap

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' The grid is pointed at the shared empty list before the handlers are removed. This stops
        ' it from reading or editing driver specs while the form tears down.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridSpecs, EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, AddressOf list_SortApplied(Of WaterPumpSpec))

        'Remove all water pump specification handlers.
        Me.RemoveAllWaterPumpSpecHandlers()

        ' Assigning Nothing to a WithEvents field detaches every Handles myDriver handler. It must
        ' come after RemoveAllWaterPumpSpecHandlers, which skips its work when myDriver is
        ' Nothing.
        Me.myDriver = Nothing

        ' The drop-down editors are owned by this form and are closed along with it.
        Me._fmEditor.Close()
        Me._hfEditor.Close()

        Me._notesBinder.Close()

    End Sub

#End Region

#Region " Grid Specification Event Handlers "

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridSpecs, True, False)

    End Sub

#Region " Datasource Event Handlers "

    Protected Sub AddAllWaterPumpSpecHandlers()

        ' Only specs present when the form loads are hooked here. Specs added later are hooked in
        ' myDriver_AddedWaterPumpSpecification.
        If myDriver IsNot Nothing Then Common.Threading.UtilFuncs.ExecuteForEach(Me.myDriver.WaterPumpSpecifications, AddressOf AddWaterPumpSpecHandlers, 500)

    End Sub

    Protected Overridable Sub AddWaterPumpSpecHandlers(spec As WaterPumpSpec)

        If spec IsNot Nothing Then
            AddUnreliableHandlers(spec)
            UtilFuncs.AddAllAffiliatedValueEvents(Of frmWaterPumpSpecs, WaterPumpSpec)(spec, Me)
            ' The argument list must match the RemoveListChangeEvents call exactly, or the detach
            ' will not mirror this attach.
            UtilFuncs.AddListChangeEvents(Of frmWaterPumpSpecs, WaterPumpSpec)(spec, Me, "FlowrateVsHeadValue", True, True, True, False, False, False, True, True, True)
            AddHandler spec.ChangedPumpType, AddressOf pumpSpec_ChangedPumpType
            AddHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem
        End If

    End Sub

    Protected Sub RemoveAllWaterPumpSpecHandlers()
        If myDriver IsNot Nothing Then Common.Threading.UtilFuncs.ExecuteForEach(Me.myDriver.WaterPumpSpecifications, AddressOf RemoveWaterPumpSpecHandlers, 500)
    End Sub

    Protected Overridable Sub RemoveWaterPumpSpecHandlers(spec As WaterPumpSpec)

        If spec IsNot Nothing Then
            RemoveUnreliableHandlers(spec)
            UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmWaterPumpSpecs, WaterPumpSpec)(spec, Me)
            ' Mirrors the AddListChangeEvents call argument for argument. Change both together.
            UtilFuncs.RemoveListChangeEvents(Of frmWaterPumpSpecs, WaterPumpSpec)(spec, Me, "FlowrateVsHeadValue", True, True, True, False, False, False, True, True, True)
            RemoveHandler spec.ChangedPumpType, AddressOf pumpSpec_ChangedPumpType
            RemoveHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem
        End If

    End Sub

#Region " Undoable Event Handlers "

    Protected Overrides Sub OnBeforeUndo(e As Undoing.UndoableEventArgs)
        ' Cleared before an undo or redo so spec_ChangedUnitSystem neither prompts nor converts
        ' values while a stored unit change is being replayed. Converting then would write new
        ' values over the ones the undo stack is restoring.
        Me._doPromptConvert = False
    End Sub

    Protected Overrides Sub OnBeforeRedo(e As Undoing.UndoableEventArgs)
        ' Cleared for the same reason as before an undo. A redo replays the recorded unit change,
        ' and any converted values come back from their own undo entries.
        Me._doPromptConvert = False
    End Sub

    Protected Overrides Sub OnAfterUndo(e As Undoing.UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        Me.gridSpecs.FinishEditing()
        ' The flag is set back only after the base replay and FinishEditing. Any unit-system event
        ' raised during the replay still sees it cleared.
        Me._doPromptConvert = True
    End Sub

    Protected Overrides Sub OnAfterRedo(e As Undoing.UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        Me.gridSpecs.FinishEditing()
        ' Restored in the same order as after an undo, so events raised during the redo do not
        ' prompt.
        Me._doPromptConvert = True
    End Sub

#Region " Spec Event Handlers "

    ''' <summary>
    ''' Conversion is recorded into args.UndoPack, so the unit change and the converted values form
    ''' one undo step.
    ''' </summary>
    Private Sub spec_ChangedUnitSystem(sender As Specification, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System))

        If Me._doPromptConvert Then

            'Show unit conversion prompt
            If MMConvertValues.WillShow Then MMConvertValues.Show(New Log(Logging.LogCategories.Warning, "You can convert all values to the new units system or you can keep the existing values and just assign new units.  Would you like to convert all values to the new units system?"))

            ' The last stored response is read even when the prompt was not shown this time. If
            ' showing is turned off, the earlier YES or NO keeps deciding whether values are
            ' converted.
            If MMConvertValues.LastResponse = GraphicalMessageManager.OperationResult.YES Then

                'If directed convert all values.
                sender.ConvertAllUnits(args.OldValue, args.NewValue, args.UndoPack)

            End If

        End If

    End Sub

#End Region

#End Region

#End Region

#End Region

#Region " Grid Interaction Event Handlers "

    ''' <summary>
    ''' Highlights all the rows with spec data attached to pumps the networks
    ''' </summary>
    Private Sub HighlightAllUsedSpecRows()

    End Sub

    Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown

        Dim ctrl As Boolean = e.Control
        Dim pset As IKeyedCollectionWithUndo(Of Guid, WaterPumpSpec) = Me.myDriver.WaterPumpSpecifications

        'Handle copy-paste actions
        If ctrl AndAlso e.KeyCode = Keys.C Then
            'User pressed CTRL+C
            Dim toCopy As Common.Collections.IReadOnlyCollection(Of WaterPumpSpec) = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of WaterPumpSpec)(Me.gridSpecs, True)

            'Ensure there's something to copy and then perform the copy.
            If toCopy.Count > 0 Then UtilFuncs.CopyItemsToClipboard(Of WaterPumpSpec)(toCopy, "Archive", Nothing, Nothing) : e.Handled = True : Exit Sub
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then

            'Handle pasting of part specification data
            UtilFuncs.PasteItemsFromClipboard(pset, Me.gridSpecs, True, "Water Pump Specifications", String.Empty, MMPasteErrors) : e.Handled = True : Exit Sub

        ElseIf e.KeyCode = Keys.Delete Then

            'Handle the deletion of specifications
            UtilFuncs.OnDeleteFromUnreliableGrid(Of WaterPumpSpec)(Me.gridSpecs, pset, "Water Pump Specification", String.Empty, Nothing, "FailModes") : e.Handled = True

        End If

    End Sub

    Private Sub gridSpecs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort
        ' Records the pre-sort order in _specSortUndo so a column sort can be undone.
        UtilFuncs.BeforeGridSort(Me.gridSpecs, _specSortUndo, "water pump specification", Me.gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort
        Me.AfterGridSort(Of WaterPumpSpec)(Me.gridSpecs, _specSortUndo)
    End Sub

    Private _notesBinder As FlexGridNoteEditorTie

    Private _enabledHVStyle As C1.Win.C1FlexGrid.CellStyle

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' Each row's spec is checked with MyDataTester.Test, and the results are merged into
        ' errLog.
        Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of WaterPumpSpec)(Me.gridSpecs, AddressOf MyDataTester.Test, True, False))

    End Function

#Region " Core Event Handlers "

    ''' <summary>
    ''' Handles the driver changing its composition by adding a water pump specification.
    ''' </summary>
    ''' <param name="sender">The <see cref="Driver"/> that added a <see cref="WaterPumpSpec"/>
    ''' .</param>
    ''' <param name="args">An object having information about what <see cref="WaterPumpSpec"/> was
    ''' added and the undo the action that prompted the add.</param>
    Private Sub myDriver_AddedWaterPumpSpecification(sender As Driver, args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterPumpSpec)) Handles myDriver.AddedWaterPumpSpecification

        AddWaterPumpSpecHandlers(args.Item)
        Me(False, True, True, True) = True
        ' Pushed here so an add made in the driver can be undone from this form.
        Me.UndoStack.Push(args.UndoPack)

        ' The new spec's row needs its power and head/flow cells styled for its type like existing
        ' rows.
        SetPowerCellStyles(args.Item)

    End Sub

    ''' <summary>
    ''' Handles the case where a user's request to add a particular water pump specification was denied.
    ''' </summary>
    ''' <param name="sender">The <see cref="Driver"/> that detected the problem</param>
    ''' <param name="args">A data object holding the item that was to be added as well as the reason(s) why
    ''' the addition failed.</param>
    Private Sub myDriver_AddWaterPumpSpecificationCanceled(sender As Driver, args As Common.Events.ModifyListCanceledEventArgs(Of WaterPumpSpec)) Handles myDriver.AddWaterPumpSpecificationCanceled

        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True

    End Sub

    ''' <summary>
    ''' Handles the driver changing its composition by removing a water pump specification.
    ''' </summary>
    ''' <param name="sender">The <see cref="Driver"/> that removed a <see cref="WaterPumpSpec"/>
    ''' .</param>
    ''' <param name="args">An object having information about what <see cref="WaterPumpSpec"/> was
    ''' removed and the undo the action that prompted the removal.</param>
    Private Sub myDriver_RemovedWaterPumpSpecification(sender As Driver, args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterPumpSpec)) Handles myDriver.RemovedWaterPumpSpecification

        RemoveWaterPumpSpecHandlers(args.Item)
        Me(False, True, True, True) = True
        ' Handlers are detached before the undo pack is pushed, so the removed spec no longer
        ' raises events into this form.
        Me.UndoStack.Push(args.UndoPack)

    End Sub

    ''' <summary>
    ''' Handles the case where a user's request to remove a particular water pump specification was denied..
    ''' </summary>
    ''' <param name="sender">The <see cref="Driver"/> that detected the problem</param>
    ''' <param name="args">A data object holding the item that was to be removed as well as the reason(s) why
    ''' the removal failed.</param>
    Private Sub myDriver_RemoveWaterPumpSpecificationCanceled(sender As Driver, args As Common.Events.ModifyListCanceledEventArgs(Of WaterPumpSpec)) Handles myDriver.RemoveWaterPumpSpecificationCanceled

        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True

    End Sub

#End Region

    ''' <summary>
    ''' Provide a value for a cell with no value assigned to it in the bound row.
    ''' </summary>
    ''' <param name="sender">The grid that sent the event</param>
    ''' <param name="e">The event arguments.</param>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue

        ' The failure-mode cell is filled by the shared helper, which returns True when it
        ' supplied the value.
        If UtilFuncs.GetUnboundFailureModeCellValue(Of WaterPumpSpec)(Me.gridSpecs, e) Then Exit Sub

        Dim headVsFlowColIndex As Integer = Me.gridSpecs.Cols("HeadVsFlowCol").Index

        If e.Col = headVsFlowColIndex Then

            Dim spec As WaterPumpSpec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPumpSpec)(Me.gridSpecs, e.Row)

            ' The cell shows only a count phrase for the spec's head values, not the values
            ' themselves. A row with no bound spec is left empty.
            If spec IsNot Nothing Then e.Value = Common.Util.UtilFuncs.MakePluralPhrase("Head Value", spec.FlowrateVsHeadValues.Count, False, True)

        End If

    End Sub

    ''' <summary>
    ''' Handles the fail modes edit box opening its drop-down field.
    ''' </summary>
    ''' <param name="sender">The drop down control that opened</param>
    ''' <param name="e">The event arguments</param>
    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened

        'Point the focus of the fail mode editor to the appropriate combobox so we
        'can use the up and down arrows to select which failure to edit w/o moving the mouse.
        Me._fmEditor.GrabFocus()

    End Sub

    ''' <summary>
    ''' Handles the fail modes edit box closing
    ''' </summary>
    ''' <param name="sender">The control that closed</param>
    ''' <param name="e">The event arguments</param>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed

        Dim r As Integer = Me.gridSpecs.Row
        Dim c As Integer = Me.gridSpecs.Col

        'Ensure the correct cell reflects the change made by the editor.
        If c = Me.gridSpecs.Cols("FailModes").Index Then
            Dim uva As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
            ' The drop-down edits the spec's list, not the cell. Running GetUnboundValue directly
            ' rebuilds the text the cell should now show.
            Me.gridSpecs_GetUnboundValue(Me.gridSpecs, uva) : cddcFailModes.Value = uva.Value
        End If

    End Sub

    ''' <summary>
    ''' Handles the head vs flow rate combo box opening its drop-down field.
    ''' </summary>
    ''' <param name="sender">The drop down control that opened</param>
    ''' <param name="e">The event arguments</param>
    Private Sub cddcHeadVsFlow_DropDownOpened(sender As Object, e As EventArgs) Handles cddcHeadVsFlow.DropDownOpened

        'Point the focus of the flow grid editor to the appropriate combobox so we
        'can use the up and down arrows to select which failure to edit w/o moving the mouse.
        Me._hfEditor.GrabFocus()

    End Sub

    ''' <summary>
    ''' Handles the drop down closing on the head vs flow value column
    ''' </summary>
    ''' <param name="sender">The control that closed</param>
    ''' <param name="e">The event arguments</param>
    Private Sub cddcHeadVsFlow_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcHeadVsFlow.DropDownClosed

        Dim r As Integer = Me.gridSpecs.Row
        Dim c As Integer = Me.gridSpecs.Col

        'Ensure the correct cell reflects the change made by the editor.
        If c = Me.gridSpecs.Cols("HeadVsFlowCol").Index Then

            'Update the value of the combo box
            Dim uva As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
            Me.gridSpecs_GetUnboundValue(Me.gridSpecs, uva) : cddcHeadVsFlow.Value = uva.Value

            'Now sort the flow vs. head values
            SortHeadVsFlowValues(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPumpSpec)(Me.gridSpecs, r))

        End If

    End Sub

    ''' <summary>
    ''' Sorts the flow vs. head values in the pump specification
    ''' </summary>
    ''' <param name="forSpec">The spec to sort.</param>
    Private Sub SortHeadVsFlowValues(forSpec As WaterPumpSpec)
        ' The current row may have no bound spec, such as the new-row line. In that case nothing
        ' is sorted.
        If forSpec IsNot Nothing Then forSpec.SortFlowrateVsHeadValues()
    End Sub

    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of WaterPumpSpec, ValT), specSet As Action(Of WaterPumpSpec, ValT))
        UtilFuncs.DoCopyDown(C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPumpSpec)(Me.gridSpecs, Me.gridSpecs.Row), Driver.INSTANCE.WaterPumpSpecifications, Me.gridSpecs.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click

        Dim op As Integer
        Dim cc As Integer
        Dim wc As Integer
        Dim vc As Integer
        Dim nc As Integer
        Dim fmc As Integer
        Dim rvc As Integer
        Dim irvc As Integer
        Dim hvfc As Integer
        Dim usc As Integer
        Dim sel As C1.Win.C1FlexGrid.CellRange
        Dim sb As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, WaterPumpSpec) = Driver.INSTANCE.WaterPumpSpecifications
        Dim fromIndex As Integer
        Dim fromItem As WaterPumpSpec
        Dim cam As UndoPack

        ' The current row is the copy source. Without a bound spec, for example on the new-row
        ' line, there is nothing to copy.
        fromItem = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPumpSpec)(Me.gridSpecs, Me.gridSpecs.Row)

        'Ensure there's something to copy down
        If fromItem Is Nothing Then Exit Sub

        sel = Me.gridSpecs.Selection
        op = Me.gridSpecs.Cols("OperationalCost").Index
        cc = Me.gridSpecs.Cols("Cost").Index
        wc = Me.gridSpecs.Cols("Weight").Index
        vc = Me.gridSpecs.Cols("Volume").Index
        nc = Me.gridSpecs.Cols("Notes").Index
        fmc = Me.gridSpecs.Cols("FailModes").Index
        rvc = Me.gridSpecs.Cols("RealVoltage").Index
        irvc = Me.gridSpecs.Cols("ReactiveVoltage").Index
        hvfc = Me.gridSpecs.Cols("HeadVsFlowCol").Index
        usc = Me.gridSpecs.Cols("UnitSystem").Index
        fromIndex = sb.IndexOf(fromItem)

        'Create the undo pack
        cam = New UndoPack("Copy all selected items from " & fromItem.GetTypeAndIDString & " down to all water pump specifications below.", ICompoundUndoable.BehaviorType.Sequential)

        'Copy down all applicable values.
        DoCopyDown(op, fromIndex, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(cam) = val)
        DoCopyDown(cc, fromIndex, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(cam) = val)
        DoCopyDown(wc, fromIndex, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(cam) = val)
        DoCopyDown(vc, fromIndex, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(cam) = val)
        DoCopyDown(nc, fromIndex, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(cam) = val)
        DoCopyDown(rvc, fromIndex, Function(spec) spec.RealVoltage, Sub(spec, val) spec.RealVoltage(cam) = val)
        DoCopyDown(irvc, fromIndex, Function(spec) spec.ReactiveVoltage, Sub(spec, val) spec.ReactiveVoltage(cam) = val)
        DoCopyDown(usc, fromIndex, Function(spec) spec.UnitSystem, Sub(spec, val) spec.UnitSystem(cam) = val)

        'Do any handled actions
        If sel.c1 <= fmc AndAlso sel.c2 >= fmc Then UtilFuncs.CopyFailureModesDown(sb, fromIndex, True, cam)
        If sel.c1 <= hvfc AndAlso sel.c2 >= hvfc Then CopyHeadVsFlowValuesDown(sb, fromIndex, True, cam)
        UndoStack.Push(cam)

    End Sub

    Private Shared Sub CopyHeadVsFlowValuesDown(inList As Common.Collections.IReadOnlyList(Of WaterPumpSpec), fromItem As Integer, Optional clearFirst As Boolean = True, Optional undos As IUndoPack = Nothing)

        Dim fromSpec As WaterPumpSpec     'The spec being copied from
        Dim fhvList As Common.Databinding.IListWithUndo(Of Common.Util.Pair(Of Double, Double))    'Holds a reference to the flow vs. head value list

        ' Nothing is copied, and no undo pack is created, when the source is the last spec or past
        ' it. With 5 specs and fromItem 3, only the spec at index 4 receives the values.
        If fromItem < inList.Count - 1 Then

            fromSpec = inList.Item(fromItem)
            fhvList = fromSpec.FlowrateVsHeadValues

            'Create a new undo pack if necessary.
            If undos Is Nothing Then undos = New UndoPack("Copy all head vs. flow rate values from " & fromSpec.GetTypeAndIDString & " down.")

            'Loop through the list from the item after the item being copied to the last item in the list.
            For ind As Integer = fromItem + 1 To inList.Count - 1

                Dim forSpec As WaterPumpSpec = inList.Item(ind)

                ' With clearFirst, each target ends up with exactly the source's pairs. Without
                ' it, the source's pairs are appended after the target's existing ones.
                If clearFirst Then forSpec.FlowrateVsHeadValues.Clear(undos)

                For Each fhv As Common.Util.Pair(Of Double, Double) In fhvList
                    forSpec.FlowrateVsHeadValues.Add(fhv, undos)
                Next

            Next

        End If

    End Sub

    Private Sub gridSpecs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit

        'Handle the base collection of editing behaviors.
        If UtilFuncs.SpecGridBeforeEdit(Of WaterPumpSpec)(Me.gridSpecs, e, _fmEditor) Then Exit Sub

        'If left as the same behavior, the active cell is set for the head/flow values prior to the edit
        'event allowing the deletion of the values if the cell is set down from the cell editor
        Dim hvfCol As Integer = Me.gridSpecs.Cols("HeadVsFlowCol").Index

        ' TestForEditableCell runs only when a spec is bound, and it may cancel the edit. The
        ' head/flow editor is given the spec only when the edit is allowed.
        Dim spec As WaterPumpSpec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPumpSpec)(Me.gridSpecs, e.Row)

        'Ensure there is something bound to the row

        'If the proper cell was edited load its value into the flow vs. head value across all types of flow.
        If spec IsNot Nothing AndAlso TestForEditableCell(e, spec) AndAlso e.Col = hvfCol Then _hfEditor.PumpSpec = spec

    End Sub

    ''' <summary>
    ''' Test whether or not a given cell is editable.
    ''' </summary>
    ''' <param name="e">The event arguments passed in to the BeforeEdit event handler</param>
    ''' <param name="spec">The spec corresponding to the row of the cell we are trying to edit</param>
    Private Function TestForEditableCell(e As C1.Win.C1FlexGrid.RowColEventArgs, spec As WaterPumpSpec) As Boolean

        'Don't allow edit of certain cells depending on spec type, or certain rows depending on type of cell clicked
        Dim typeColIndex As Integer = Me.gridSpecs.Cols("PumpType").Index
        Dim powerColIndex As Integer = Me.gridSpecs.Cols("PowerSetting").Index
        Dim hvfColIndex As Integer = Me.gridSpecs.Cols("HeadVsFlowCol").Index

        ' A power setting is editable only on Power pumps. Head/flow values are editable only on
        ' HeadVsFlowrate pumps.
        If spec.PumpType <> WaterPumpSpec.Types.Power AndAlso e.Col = powerColIndex Then

            'If the message manager is already visible because you've clicked a different cell, then close it
            'then show it again (so it doesn't look wierd)
            If MMCantEditPowSet.IsVisible = False AndAlso MMCantEditPowSet.WillShow Then

                'Create the log for the message manager to display
                MMCantEditPowSet.Log = New Log(LogCategories.Information, "To change the power setting of a pump specification, you must first change its type to " & Common.Util.UtilFuncs.GetEnumDisplayValue(Of WaterPumpSpec.Types)(WaterPumpSpec.Types.Power, "Name"))

                'Do not show if caller refuse to show the message
                MMCantEditPowSet.Show()

            End If

            e.Cancel = True       'Disable editing
            ' Selection moves to the PumpType cell because changing the type is what unlocks the
            ' blocked cell.
            Me.gridSpecs.Select(e.Row, typeColIndex)
            Return False

        ElseIf spec.PumpType <> WaterPumpSpec.Types.Head AndAlso e.Col = hvfColIndex Then

            'If the message manager is already visible because you've clicked a different cell, then close it
            'then show it again (so it doesn't look wierd)
            If MMCantEditHeadFlowVals.IsVisible = False AndAlso MMCantEditHeadFlowVals.WillShow Then

                'Create and display the message manager
                MMCantEditHeadFlowVals.Log = New Log(LogCategories.Information, "To change the head vs. flow rate values of a pump specification, you must first change its type to " & Common.Util.UtilFuncs.GetEnumDisplayValue(Of WaterPumpSpec.Types)(WaterPumpSpec.Types.Head, "Name"))

                'Do not show if caller refuse to show the message
                MMCantEditHeadFlowVals.Show()

            End If

            e.Cancel = True       'Disable editing
            Me.gridSpecs.Select(e.Row, typeColIndex)
            Return False

        Else

            Return True

        End If

    End Function

    Private Sub ManagePowerColumns()

        For Each spec As WaterPumpSpec In Driver.INSTANCE.WaterPumpSpecifications

            SetPowerCellStyles(spec)

        Next

    End Sub

    ''' <summary>
    ''' Handles the enabling/disabling of cells for existing WaterPumpSpecs based on the spec's Type.
    ''' </summary>
    ''' <param name="forSpec">For which spec should we set the style.</param>
    Private Sub SetPowerCellStyles(forSpec As WaterPumpSpec)

        ' The grid row is the collection index offset by the fixed header rows. With the two fixed
        ' rows set in the designer, the spec at index 3 is drawn in row 5.
        Dim specRow As Integer = Me.gridSpecs.Rows.Fixed + Driver.INSTANCE.WaterPumpSpecifications.IndexOf(forSpec)
        Dim disabledStyle As C1.Win.C1FlexGrid.CellStyle = Me.gridSpecs.Styles("Disabled")
        Dim normalStyle As C1.Win.C1FlexGrid.CellStyle = Me.gridSpecs.Styles.Normal
        Dim powerCol As Integer = Me.gridSpecs.Cols("PowerSetting").Index
        Dim hvfColIndex As Integer = Me.gridSpecs.Cols("HeadVsFlowCol").Index

        ' Power pumps edit the power setting and have the head/flow cell disabled. Every other
        ' type is the reverse.
        If forSpec.PumpType = WaterPumpSpec.Types.Power Then

            Me.gridSpecs.SetCellStyle(specRow, powerCol, normalStyle)
            Me.gridSpecs.SetCellStyle(specRow, hvfColIndex, disabledStyle)

        Else

            Me.gridSpecs.SetCellStyle(specRow, powerCol, disabledStyle)
            ' This style carries the head/flow drop-down editor, so only cells given it open
            ' cddcHeadVsFlow.
            Me.gridSpecs.SetCellStyle(specRow, hvfColIndex, Me._enabledHVStyle)

        End If

    End Sub

    ''' <summary>
    ''' Handles pump specifications changing from one type to another.
    ''' </summary>
    ''' <param name="sender">The <see cref="WaterPumpSpec"/> that changed its type.</param>
    ''' <param name="args">An object holding the old and new pump type and the undo pack associated 
    ''' with the undoable action performed on sender.</param>
    Private Sub pumpSpec_ChangedPumpType(sender As WaterPumpSpec, args As Common.Events.ModifiedValueWithUndoEventArgs(Of WaterPumpSpec.Types))

        SetPowerCellStyles(sender)

    End Sub

    Private Sub cmsSpecs_Opening(sender As Object, e As CancelEventArgs) Handles cmsSpecs.Opening

        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridSpecs)

        ' The menu is also cancelled when the selection ends at or before the StringID column,
        ' since no copy-down column lies there.
        If Not e.Cancel AndAlso Me.gridSpecs.Selection.c2 <= Me.gridSpecs.Cols("StringID").Index Then e.Cancel = True

    End Sub

#End Region

#Region " Data Checking Classes "

    ''' <summary>
    ''' Supplies the row checks used by the grid and the checks run from the task list.
    ''' </summary>
    Private Class MyDataTester : Inherits DataTester

#Region " Methods "

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log

            Return ErrorTest(entry, Driver.INSTANCE)

        End Function

        ''' <summary>
        ''' Used per row by UpdateRowErrorIndicators to mark grid errors.
        ''' </summary>
        Public Shared Function Test(l As WaterPumpSpec) As Log

            Return l.VerifyUsability(Nothing)

        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log

            'No more checks pass on to the base function
            Return ErrorTestUnreliables(entry, drv.WaterPumpSpecifications, "gridSpecs", AddressOf TestSpecNoFailModes, Nothing, "FailModes")

        End Function

        ''' <summary>
        ''' All checks append to the same log, so one spec can report several problems at once.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(spec As WaterPumpSpec) As Log

            'Pass this error test down to the base
            Dim errLog As Log = ErrorTestSpecification(spec, Nothing)

            spec.CheckHasFailureModes(errLog)
            spec.CheckVoltage(errLog)
            spec.CheckPowerSetting(errLog)
            spec.CheckHasFlowrateVsHeadValues(errLog)
            spec.CheckHeadAndFlowrateValues(errLog)

            Return errLog

        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log

            Return TaskTest(entry, Driver.INSTANCE)

        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log

            'Simply pass this data check to the base class function
            Return TaskTestUnreliables(entry, drv.WaterPumpSpecifications, "gridSpecs", Nothing, "FailModes")

        End Function

        ''' <summary>
        ''' Task checks look only for to-do items in the spec's notes.
        ''' </summary>
        Public Shared Function TaskTest(l As WaterPumpSpec) As Log

            Return l.CheckNotesForToDos(Nothing, True)

        End Function

#End Region

    End Class

#End Region

#End Region

#Region " Column and Style Handlers "

    ''' <summary>
    ''' Handles the mouse moving over the grid
    ''' </summary>
    ''' <param name="sender">The control the mouse moved over</param>
    ''' <param name="e">The mouse event arguments.</param>
    Private Sub gridSpecs_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridSpecs.MouseMove

        'If not left-clicking, show tooltips for all cells except where there's already a WaterPumpSpecs editor
        If e.Button = MouseButtons.None Then

            ' Tooltips are shown only while no mouse button is pressed, so they do not compete
            ' with dragging. Each tooltip is capped at MAX_SPEC_TOOLTIP_LINES lines.
            C1Common.UtilFuncs.HandleAllToolTip(Me.gridSpecs, SPEC_PROP_DESC, Me.toolTip, MAX_SPEC_TOOLTIP_LINES, e, True, False, True, 8, True)

            'Handle the drag and drop event from a user's mouse click.
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

            ' Dragging starts only from column 0. The dragged spec is the current row's, not the
            ' row under the pointer.
            If Me.gridSpecs.HitTest(e.X, e.Y).Column = 0 Then

                Dim foundPtr As WaterPumpSpec = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPumpSpec)(Me.gridSpecs, Me.gridSpecs.Row)

                If foundPtr IsNot Nothing Then

                    Dim drp As New WaterPumpDropRep(foundPtr.StringID, foundPtr)

                    ' Drop targets look for the "DropNode" format and may take the spec as a copy
                    ' or a link.
                    Me.gridSpecs.DoDragDrop(New DataObject("DropNode", drp), DragDropEffects.Copy Or DragDropEffects.Link)

                End If

            End If

        End If

    End Sub

#End Region


#End Region

End Class
