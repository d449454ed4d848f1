' Edits the driver's water storage tank specifications in a FlexGrid bound to
' Driver.INSTANCE.WaterTankSpecifications, with dropdown editors for failure modes and
' volume-vs-level pairs and a notes editor tie. OnLoad binds the grid, attaches per-spec handlers
' and applies shape-dependent cell styles, and OnFormClosed undoes each of those steps. Driver add
' and remove events attach or detach spec handlers and push the driver's undo packs onto this
' form's UndoStack, while clipboard, delete, sort and copy-down actions go through shared helpers
' that record undo steps. A spec's Shape decides which of Diameter and VolVsLevCol can be edited;
' cell styles show this, and BeforeEdit enforces it by canceling edits. MyDataTester supplies the
' error and to-do checks used by wizard entries and by the row error indicators.
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports DRANONO.GUI.Controls

Partial Public Class frmWaterTankSpecs
  Inherits MDTForm

#Region " Class Fields "

  '''<summary>Shows a remove failed message when necessary.</summary>
  Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125),
                                                                    Nothing, "", "", -1, True, False, "Deletion Failed")

  '''<summary>Shows an add failed message when necessary.</summary>
  Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125),
                                                                    Nothing, "", "", -1, True, False, "Addition Failed")

  '''<summary>Shows a message when trying to edit the diameter of a non-cyl tank.</summary>
  Protected Shared ReadOnly MMCantEditDiam As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 100),
                                                                    Nothing, "Cannot edit the diameter of non-cylindrical tank",
                                                                    "", -1, True, False, "Edit Messages")

  '''<summary>Shows a message when trying to edit the volume vs level values of a cylindrical tank spec.</summary>
  Protected Shared ReadOnly MMCantEditVolLevVals As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 100),
                                                                    Nothing, "Cannot edit volume vs. level values of cylindrical tank",
                                                                    "", -1, True, False, "Edit Messages")

  '''<summary>Shows a message when changing the unit system of all related specs, recipes and/or data to
  ''' reflect the new units system.</summary>
  Protected Shared ReadOnly MMConvertValues As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(450, 100),
                                                                     Nothing, "The following messages were reported while changing the unit system:",
                                                                     "", -1, True, False, "Unit System Change")


  '''<summary>A list used as a data source when the grid is taken out of edit mode.</summary>
  Private Shared ReadOnly EMPTY_SPEC_SRC As New UIDObservableKeyedBindingList(Of WaterStorageTankSpec)

  '''<summary>Property descriptions for changing and displaying tool tip information.</summary>
  Private Shared ReadOnly SPEC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)

#Region " Static Class Initializer "

  ''' <summary>
  ''' Fills SPEC_PROP_DESC once for the type, before any instance exists. The keys are the same
  ''' strings the code uses as grid column names. Dictionary.Add throws on a repeated key, so none
  ''' of these keys may also be added by the two helper calls that run first.
  ''' </summary>
  Shared Sub New()
    AddSpecificationColumnDescriptions(SPEC_PROP_DESC, "tank")
    AddSpecificationFailureModeColumnDescription(SPEC_PROP_DESC, "tank", "FailModes")

    SPEC_PROP_DESC.Add("Shape", "The shape of this type of tank (cylindrical or not).")
    SPEC_PROP_DESC.Add("MinimumWaterLevel", "The minimum allowable water level for this type of tank.")
    SPEC_PROP_DESC.Add("MaximumWaterLevel", "The maximum allowable water level for this type of tank.")
    SPEC_PROP_DESC.Add("Diameter", "The diameter of this tank if the shape is Cylindrical.")
    SPEC_PROP_DESC.Add("Overflow", "Overflow indicator.")
    SPEC_PROP_DESC.Add("MinimumVolume", "The minimum allowable volume of water for this tank type.")
    SPEC_PROP_DESC.Add("VolVsLevCol", "Points on a curve that relate tank volume to tank level for non-cylindrical tank types.")

  End Sub
#End Region

#End Region

  ''' <summary>
  ''' Declared WithEvents so the Handles myDriver methods receive add and remove events; setting it
  ''' to Nothing in OnFormClosed unhooks them.
  ''' </summary>
  Protected WithEvents myDriver As Driver = Driver.INSTANCE

  ''' <summary>
  ''' Shared between BeforeGridSort and AfterGridSort so a header sort can be recorded as an
  ''' undoable step.
  ''' </summary>
  Private _specSortUndo As UndoableSort(Of WaterStorageTankSpec)

  ''' <summary>
  ''' Both dropdown editors live as long as the form. OnLoad hands them to the cddcFailModes and
  ''' cddcVolvsLev controls, and OnFormClosed closes them.
  ''' </summary>
  Private ReadOnly _fmEditor As New ucEditFailureModes
  Private ReadOnly _vlEditor As New ucLevelVsVolumeEditor
  ''' <summary>
  ''' Created in OnLoad after the grid is bound, so it is Nothing before then; it is closed in
  ''' OnFormClosed.
  ''' </summary>
  Private _notesBinder As Entities.GUI.FlexGridNoteEditorTie

  ''' <summary>
  ''' Per-cell style for VolVsLevCol on non-cylindrical rows, built in OnLoad from Normal plus the
  ''' cddcVolvsLev editor; it must exist before SetShapeCellStyles runs.
  ''' </summary>
  Private _enabledVLStyle As C1.Win.C1FlexGrid.CellStyle

#Region " Constructors "

  Public Sub New(parent As Form)
    MyBase.New(parent)
    Me.InitializeComponent()
  End Sub

  Public Sub New(parent As Form, utils As SubformUtilities)
    MyBase.New(parent, utils)
    Me.InitializeComponent()
  End Sub

#End Region

  ''' <summary>
  ''' Gives wizard grid entries a tester that runs this form's spec checks without the form being
  ''' open.
  ''' </summary>
  Public Shared Function CreateDataTester() As Wizard.GUI.IWizardGridEntryTester
    Return New MyDataTester
  End Function

  ''' <summary>
  ''' The TestEntry overload that takes a WizardTreeManager reports errors, and the one without it
  ''' reports tasks from notes. Both work on the driver's WaterTankSpecifications and name the
  ''' gridSpecs grid and the FailModes column for the shared helpers.
  ''' </summary>
  Private Class MyDataTester : Inherits DataTester

    Public Overrides Function TestEntry(entry As Wizard.GUI.WizardTreeEntry, mgr As Wizard.GUI.WizardTreeManager) As Log
      Return ErrorTest(entry, Driver.INSTANCE)
    End Function

    Public Shared Function ErrorTest(entry As Wizard.GUI.WizardTreeEntry, drv As Driver) As Log
      Return ErrorTestUnreliables(entry, drv.WaterTankSpecifications, "gridSpecs", Function(spec) TestSpecNoFailModes(spec), Nothing, "FailModes")
    End Function

    ''' <summary>
    ''' Starts from the generic specification checks, then runs the tank checks in a fixed order.
    ''' They all append to one log, so their findings collect together.
    ''' </summary>
    Protected Shared Function TestSpecNoFailModes(spec As WaterStorageTankSpec) As Log
      Dim errLog As Log = ErrorTestSpecification(spec, Nothing)
      With spec
        .CheckDiameter(errLog)
        .CheckOverflow(errLog)
        .CheckMinimumVolume(errLog)
        .CheckMinimumWaterLevel(errLog)
        .CheckMaximumWaterLevel(errLog)
        .CheckMinMaxRelationship(errLog)
        .CheckHasFailureModes(errLog)
        .CheckHasLevelVsVolumeValues(errLog)
        .CheckLevelAndVolumeValues(errLog)
      End With
      Return errLog
    End Function

    ''' <summary>
    ''' Row-level usability check used by UpdateRowErrorIndicators; ErrorTest, by contrast, works on
    ''' a wizard entry.
    ''' </summary>
    Public Shared Function Test(l As WaterStorageTankSpec) As Log
      Return l.VerifyUsability(Nothing)
    End Function

    Public Overrides Function TestEntry(entry As Wizard.GUI.WizardTreeEntry) As Log
      Return TaskTest(entry, Driver.INSTANCE)
    End Function

    Public Shared Function TaskTest(entry As Wizard.GUI.WizardTreeEntry, drv As Driver) As Log
      Return TaskTestUnreliables(entry, drv.WaterTankSpecifications, "gridSpecs", Nothing, "FailModes")
    End Function
    Public Shared Function TaskTest(l As WaterStorageTankSpec) As Log
      Return l.CheckNotesForToDos(Nothing, True)
    End Function
  End Class

  ''' <summary>
  ''' Runs the base form checks first, then merges in the per-row results so both sets show
  ''' together.
  ''' </summary>
  Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.UpdateAllErrorIndicators(errLog)
    Return UpdateRowErrorIndicators(errLog)
  End Function


  ''' <summary>
  ''' Order matters here. The grid must be bound before the column editors, notes tie and data maps
  ''' are set. _enabledVLStyle must exist before ManageShapeColumns, or non-cylindrical rows would
  ''' get a Nothing style for VolVsLevCol.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)
    DefaultInitializeGrid(gridSpecs, True, True)

    'Populate the control and grid with all of the specifications
    C1Common.FlexGrid.UtilFuncs.RebindGrid(gridSpecs, myDriver.WaterTankSpecifications, EMPTY_SPEC_SRC,
               AddressOf list_SortApplied)

    ' The FailModes and VolVsLevCol columns are unbound: they edit through dropdown controls whose
    ' forms are the editors created with the form, and their text comes from
    ' gridSpecs_GetUnboundValue.
    cddcFailModes.DropDownForm = _fmEditor
    gridSpecs.Cols("FailModes").Editor = cddcFailModes

    cddcVolvsLev.DropDownForm = _vlEditor
    gridSpecs.Cols("VolVsLevCol").Editor = cddcVolvsLev

    'Make sure that all of the current specs have event handlers attached
    AddAllWaterStorageTankSpecHandlers()

    _notesBinder = New Entities.GUI.FlexGridNoteEditorTie(gridSpecs, "Notes")

    ' Displays each Shapes value by the "Name" text the helper reads, the same key
    ' TestForEditableCell passes to GetEnumDisplayValue.
    gridSpecs.Cols("Shape").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of WaterStorageTankSpec.Shapes)("Name")

    ' A named style copied from Normal, so the cell looks ordinary but carries the cddcVolvsLev
    ' editor; disabled cells get the "Disabled" style instead.
    _enabledVLStyle = gridSpecs.Styles.Add("EnabledVLV", gridSpecs.Styles.Normal)
    With _enabledVLStyle
      .Editor = cddcVolvsLev
    End With

    ManageShapeColumns()

    gridSpecs.Cols("UnitSystem").DataMap = WaterNetwork.UnitSystemDataMap

  End Sub

  ''' <summary>
  ''' Reverses OnLoad. Rebinding to EMPTY_SPEC_SRC stops the grid from following the driver's list,
  ''' and handlers come off every spec so the specs hold no references to this form. Only then is
  ''' myDriver cleared, because RemoveAllWaterStorageTankSpecHandlers does nothing once myDriver is
  ''' Nothing. Clearing the WithEvents field also unhooks the Handles myDriver methods.
  ''' </summary>
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    With gridSpecs
      C1Common.FlexGrid.UtilFuncs.RebindGrid(gridSpecs, EMPTY_SPEC_SRC, EMPTY_SPEC_SRC,
                 AddressOf list_SortApplied)
    End With
    RemoveAllWaterStorageTankSpecHandlers()
    Me.myDriver = Nothing

    _fmEditor.Close()
    _vlEditor.Close()

    _notesBinder.Close()
  End Sub

  ''' <summary>
  ''' Clears the per-row markers set by UpdateRowErrorIndicators as well as the base form's markers.
  ''' </summary>
  Protected Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()
    C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridSpecs, True, False)
  End Sub

#Region " Class Specific Controls "
  ''' <summary>
  ''' Skipped when myDriver is Nothing, which is the case after OnFormClosed.
  ''' </summary>
  Protected Sub AddAllWaterStorageTankSpecHandlers()
    If myDriver IsNot Nothing Then
      Common.Threading.UtilFuncs.ExecuteForEach(myDriver.WaterTankSpecifications,
                     AddressOf AddWaterStorageTankSpecHandlers, 500)
    End If
  End Sub
  ''' <summary>
  ''' Hooks one spec: reliability and affiliated-value events, list-change events for its
  ''' LevelVsVolumeValue list, and the shape and unit-system changes this form reacts to. Every call
  ''' here has a matching call with the same arguments in RemoveWaterStorageTankSpecHandlers. Keep
  ''' the two in step, or handlers will be left attached or added twice.
  ''' </summary>
  Protected Overridable Sub AddWaterStorageTankSpecHandlers(spec As WaterStorageTankSpec)
    If spec IsNot Nothing Then
      AddUnreliableHandlers(spec)
      AddAllAffiliatedValueEvents(Of frmWaterTankSpecs, WaterStorageTankSpec)(spec, Me)
      AddListChangeEvents(Of frmWaterTankSpecs, WaterStorageTankSpec)(spec, Me, "LevelVsVolumeValue", True, True, True, False, False, False, True, True, True)
      AddHandler spec.ChangedShape, AddressOf tankSpec_ChangedShape
      AddHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem
    End If
  End Sub
  Protected Sub RemoveAllWaterStorageTankSpecHandlers()
    If myDriver IsNot Nothing Then
      Common.Threading.UtilFuncs.ExecuteForEach(myDriver.WaterTankSpecifications,
                     AddressOf RemoveWaterStorageTankSpecHandlers, 500)
    End If
  End Sub

  Protected Overridable Sub RemoveWaterStorageTankSpecHandlers(spec As WaterStorageTankSpec)
    If spec IsNot Nothing Then
      RemoveUnreliableHandlers(spec)
      RemoveAllAffiliatedValueEvents(Of frmWaterTankSpecs, WaterStorageTankSpec)(spec, Me)
      RemoveListChangeEvents(Of frmWaterTankSpecs, WaterStorageTankSpec)(spec, Me, "LevelVsVolumeValue", True, True, True, False, False, False, True, True, True)
      RemoveHandler spec.ChangedShape, AddressOf tankSpec_ChangedShape
      RemoveHandler spec.ChangedUnitSystem, AddressOf spec_ChangedUnitSystem
    End If
  End Sub
#End Region

  ''' <summary>
  ''' False while an undo or redo is replaying, so spec_ChangedUnitSystem neither prompts nor
  ''' converts again; any conversion made the first time was recorded into the same undo pack that
  ''' is being replayed.
  ''' </summary>
  Private _doPromptConvert As Boolean = True

  Protected Overrides Sub OnBeforeUndo(e As UndoableEventArgs)
    _doPromptConvert = False
  End Sub
  Protected Overrides Sub OnBeforeRedo(e As UndoableEventArgs)
    _doPromptConvert = False
  End Sub

  ''' <summary>
  ''' Commits any open cell edit so the grid shows the restored values, then turns the unit-system
  ''' prompt back on.
  ''' </summary>
  Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
    MyBase.OnAfterUndo(e)
    gridSpecs.FinishEditing()
    _doPromptConvert = True
  End Sub
  Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
    MyBase.OnAfterRedo(e)
    gridSpecs.FinishEditing()
    _doPromptConvert = True
  End Sub


  ''' <summary>
  ''' Offers to convert existing values to the new unit system. ConvertAllUnits records into the
  ''' unit change's own UndoPack, so one undo reverts both. When WillShow is False no prompt
  ''' appears, and the LastResponse left from an earlier answer decides.
  ''' </summary>
  Private Sub spec_ChangedUnitSystem(sender As Specification, args As Events.ModifiedValueWithUndoEventArgs(Of Common.Units.Managed.System))
    If _doPromptConvert Then
      If MMConvertValues.WillShow Then
        MMConvertValues.Show(New Log(LogCategories.Information, "You can convert all values to the new units system or you can keep the existing values and just assign new units.  Would you like to convert all values to the new units system?"))
      End If
      If MMConvertValues.LastResponse = GraphicalMessageManager.OperationResult.Yes Then
        sender.ConvertAllUnits(args.OldValue, args.NewValue, args.UndoPack)
      End If
    End If
  End Sub

  Private Sub HighlightAllUsedSpecRows()
    'No used row color
  End Sub


  ''' <summary>
  ''' Ctrl+C copies the selected bound specs and marks the key handled only when at least one spec
  ''' was selected. Ctrl+V pastes into the driver's collection, and Delete removes rows through the
  ''' shared unreliable-item helper. Both always mark the key handled, so the grid does not also act
  ''' on it.
  ''' </summary>
  Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
    With gridSpecs
      Dim bIsCTRL As Boolean = e.Control
      Dim db = myDriver.WaterTankSpecifications
      If bIsCTRL AndAlso e.KeyCode = Keys.C Then
        'copy
        Dim items As IReadOnlyCollection(Of WaterStorageTankSpec) = .GetSelectedBoundRowItems(Of WaterStorageTankSpec)(True)
        If items.Count > 0 Then
          CopyItemsToClipboard(items, "Archive", Nothing, Nothing)
          e.Handled = True
        End If
      ElseIf bIsCTRL AndAlso e.KeyCode = Keys.V Then
        'paste
        PasteItemsFromClipboard(db, gridSpecs, True, "Water Tank Specifications", String.Empty, MMPasteErrors)
        e.Handled = True
      ElseIf e.KeyCode = Keys.Delete Then
        OnDeleteFromUnreliableGrid(gridSpecs, db, "Water Tank Specification", String.Empty, Nothing, "FailModes")
        e.Handled = True
      End If
    End With
  End Sub

  ''' <summary>
  ''' Records the sort for undo, using the clicked column's caption in the description; AfterSort
  ''' completes the record with the same field.
  ''' </summary>
  Private Sub gridSpecs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.BeforeSort
    BeforeGridSort(gridSpecs, _specSortUndo, "water tank specification", gridSpecs.Cols(e.Col).Caption)
  End Sub

  Private Sub gridSpecs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridSpecs.AfterSort
    Me.AfterGridSort(gridSpecs, _specSortUndo)
  End Sub


  ''' <summary>
  ''' Runs MyDataTester.Test, which is VerifyUsability, on each bound row and merges the results
  ''' into errLog; ValidateLog is given errLog first because Merge is then called on it.
  ''' </summary>
  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    Return errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of WaterStorageTankSpec)(gridSpecs, AddressOf MyDataTester.Test))
  End Function


  ''' <summary>
  ''' A spec added to the driver gets this form's handlers, and its undo pack is pushed on this
  ''' form's UndoStack. Its row also gets shape styles, because a new row has none yet.
  ''' </summary>
  Private Sub myDriver_AddedWaterStorageTankSpecification(sender As Driver, args As Events.ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec)) Handles myDriver.AddedWaterStorageTankSpecification
    AddWaterStorageTankSpecHandlers(args.Item)
    Me(False, True, True, True) = True
    UndoStack.Push(args.UndoPack)
    SetShapeCellStyles(args.Item)
  End Sub
  ''' <summary>
  ''' Shows why the driver refused the add; no undo pack is pushed here.
  ''' </summary>
  Private Sub myDriver_AddWaterStorageTankSpecificationCanceled(sender As Driver, args As Events.ModifyListCanceledEventArgs(Of WaterStorageTankSpec)) Handles myDriver.AddWaterStorageTankSpecificationCanceled
    DisplayCancellationReasons(args, MMAddFailed)
    Me(False, True, False, True) = True
  End Sub
  ''' <summary>
  ''' Detaches handlers so the removed spec no longer raises events into this form.
  ''' </summary>
  Private Sub myDriver_RemovedWaterStorageTankSpecification(sender As Driver, args As Events.ModifiedListWithUndoEventArgs(Of WaterStorageTankSpec)) Handles myDriver.RemovedWaterStorageTankSpecification
    RemoveWaterStorageTankSpecHandlers(args.Item)
    Me(False, True, True, True) = True
    UndoStack.Push(args.UndoPack)
  End Sub
  Private Sub myDriver_RemoveWaterStorageTankSpecificationCanceled(sender As Driver, args As Events.ModifyListCanceledEventArgs(Of WaterStorageTankSpec)) Handles myDriver.RemoveWaterStorageTankSpecificationCanceled
    DisplayCancellationReasons(args, MMRemoveFailed)
    Me(False, True, False, True) = True
  End Sub

  ''' <summary>
  ''' Fills the display text of unbound cells. The failure-mode helper is tried first, and only when
  ''' it does not handle the cell is VolVsLevCol checked. That column shows a phrase built from the
  ''' count of level/volume pairs. Other columns, and rows without a bound spec, are left unset.
  ''' </summary>
  Private Sub gridSpecs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
    If Not UtilFuncs.GetUnboundFailureModeCellValue(Of WaterStorageTankSpec)(gridSpecs, e) Then
      Dim VolVsLevColIndex = gridSpecs.Cols("VolVsLevCol").Index
      If e.Col = VolVsLevColIndex Then
        Dim spec As WaterStorageTankSpec = gridSpecs.GetBoundRowItem(Of WaterStorageTankSpec)(e.Row)
        If spec IsNot Nothing Then
          e.Value = MakePluralPhrase("Volume vs. Level Value", spec.LevelVsVolumeValues.Count, False, True)
        End If
      End If
    End If
  End Sub

#Region " Copy Down "

  Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
    _fmEditor.GrabFocus()
  End Sub

  ''' <summary>
  ''' The editor changes the spec's failure modes directly, so the dropdown's shown value is
  ''' refreshed by running gridSpecs_GetUnboundValue with a fresh args object for the current cell.
  ''' This is done only when the current column is FailModes.
  ''' </summary>
  Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
    Dim r = gridSpecs.Row, c = gridSpecs.Col
    If c = gridSpecs.Cols("FailModes").Index Then
      Dim uvea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
      gridSpecs_GetUnboundValue(gridSpecs, uvea)
      cddcFailModes.Value = uvea.Value
    End If
  End Sub

#End Region

  ''' <summary>
  ''' With no button pressed, shows the SPEC_PROP_DESC tooltip for the hovered column. A left-button
  ''' drag from column 0, the row header, starts a drag of the spec wrapped in a WaterTankDropRep
  ''' under the "DropNode" format. That spec comes from the grid's current row, not the row under
  ''' the mouse.
  ''' </summary>
  Private Sub gridSpecs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSpecs.MouseMove
    If e.Button = Windows.Forms.MouseButtons.None Then
      C1Common.UtilFuncs.HandleAllToolTip(gridSpecs, SPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
      If gridSpecs.HitTest(e.X, e.Y).Column = 0 Then
        Dim currDBTank As WaterStorageTankSpec = gridSpecs.GetBoundRowItem(Of WaterStorageTankSpec)(gridSpecs.Row)
        If currDBTank IsNot Nothing Then
          Dim wtdr As New WaterTankDropRep(currDBTank.StringID, currDBTank)
          gridSpecs.DoDragDrop(New DataObject("DropNode", wtdr), DragDropEffects.Copy Or DragDropEffects.Link)
        End If
      End If
    End If
  End Sub

#Region "Drag-Drop"

#End Region


#Region " VolvsLev editor "

  Private Sub cddcVolvsLev_DropDownOpened(sender As Object, e As EventArgs) Handles cddcVolvsLev.DropDownOpened
    _vlEditor.GrabFocus()
  End Sub

  ''' <summary>
  ''' Refreshes the dropdown text the same way the failure-mode editor does, then has the spec sort
  ''' its level/volume pairs after editing.
  ''' </summary>
  Private Sub cddcVolvsLev_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcVolvsLev.DropDownClosed
    Dim r = gridSpecs.Row, c = gridSpecs.Col
    If c = gridSpecs.Cols("VolVsLevCol").Index Then
      Dim uvea As New C1.Win.C1FlexGrid.UnboundValueEventArgs(r, c, Nothing)
      gridSpecs_GetUnboundValue(gridSpecs, uvea)
      cddcVolvsLev.Value = uvea.Value
      Dim spec As WaterStorageTankSpec = gridSpecs.GetBoundRowItem(Of WaterStorageTankSpec)(r)
      SortVolVsLevelValues(spec)
    End If
  End Sub

  ''' <summary>
  ''' A Nothing spec is ignored, which covers a dropdown closing on a row with no bound spec.
  ''' </summary>
  Private Sub SortVolVsLevelValues(forSpec As WaterStorageTankSpec)
    If forSpec IsNot Nothing Then
      forSpec.SortLevelVsVolumeValues
    End If
  End Sub

#End Region

#Region " CopyDown "

  ''' <summary>
  ''' Fixes the source to the current row's spec, the list to the driver's specs and the range to
  ''' the grid selection, so each caller only names a column, the source index and how to get and
  ''' set that property.
  ''' </summary>
  Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, valGet As Func(Of WaterStorageTankSpec, ValT), specSet As Action(Of WaterStorageTankSpec, ValT))
    UtilFuncs.DoCopyDown(gridSpecs.GetBoundRowItem(Of WaterStorageTankSpec)(gridSpecs.Row), Driver.INSTANCE.WaterTankSpecifications, gridSpecs.Selection,
               forCol, li, valGet, specSet)
  End Sub

  ''' <summary>
  ''' Copies the current row's values in the selected columns to the specs below it. Every setter
  ''' writes into one Sequential UndoPack that is pushed once at the end, so a single undo reverts
  ''' the whole copy-down. Failure modes and volume-vs-level pairs are lists, so their columns are
  ''' tested here against the selection bounds c1..c2 and copied by their own helpers. Setting
  ''' UnitSystem raises ChangedUnitSystem on each target, which may prompt for conversion.
  ''' </summary>
  Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
    Dim src As WaterStorageTankSpec = gridSpecs.GetBoundRowItem(Of WaterStorageTankSpec)(gridSpecs.Row)
    If src IsNot Nothing Then
      With gridSpecs.Selection
        Dim operationalCostColIndex = gridSpecs.Cols("OperationalCost").Index
        Dim costColIndex = gridSpecs.Cols("Cost").Index
        Dim weightColIndex = gridSpecs.Cols("Weight").Index
        Dim volumeColIndex = gridSpecs.Cols("Volume").Index
        Dim DiameterColIndex = gridSpecs.Cols("Diameter").Index
        Dim notesColIndex = gridSpecs.Cols("Notes").Index
        Dim failModesColIndex = gridSpecs.Cols("FailModes").Index
        Dim VolVsLevColIndex = gridSpecs.Cols("VolVsLevCol").Index
        Dim MinimumWaterLevelColIndex = gridSpecs.Cols("MinimumWaterLevel").Index
        Dim MaximumWaterLevelColIndex = gridSpecs.Cols("MaximumWaterLevel").Index
        Dim MinimumVolumeColIndex = gridSpecs.Cols("MinimumVolume").Index
        Dim OverflowColIndex = gridSpecs.Cols("Overflow").Index
        Dim ShapeColIndex = gridSpecs.Cols("Shape").Index
        Dim unitSystemColIndex = gridSpecs.Cols("UnitSystem").Index
        Dim specs As IKeyedCollectionWithUndo(Of Guid, WaterStorageTankSpec) = Driver.INSTANCE.WaterTankSpecifications

        ' Position of the source in the driver's list; copied values go to the specs after this
        ' index.
        Dim myStartIndex As Integer = specs.IndexOf(src)

        Dim undoPack As New UndoPack($"Copy all selected items from {src.GetTypeAndIDString} down to all water tank specifications below.", ICompoundUndoable.BehaviorType.Sequential)

        DoCopyDown(operationalCostColIndex, myStartIndex, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(undoPack) = val)
        DoCopyDown(costColIndex, myStartIndex, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(undoPack) = val)
        DoCopyDown(weightColIndex, myStartIndex, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(undoPack) = val)
        DoCopyDown(volumeColIndex, myStartIndex, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(undoPack) = val)
        DoCopyDown(notesColIndex, myStartIndex, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(undoPack) = val)
        DoCopyDown(DiameterColIndex, myStartIndex, Function(spec) spec.Diameter, Sub(spec, val) spec.Diameter(undoPack) = val)
        DoCopyDown(MinimumWaterLevelColIndex, myStartIndex, Function(spec) spec.MinimumWaterLevel, Sub(spec, val) spec.MinimumWaterLevel(undoPack) = val)
        DoCopyDown(MaximumWaterLevelColIndex, myStartIndex, Function(spec) spec.MaximumWaterLevel, Sub(spec, val) spec.MaximumWaterLevel(undoPack) = val)
        DoCopyDown(MinimumVolumeColIndex, myStartIndex, Function(spec) spec.MinimumVolume, Sub(spec, val) spec.MinimumVolume(undoPack) = val)
        DoCopyDown(OverflowColIndex, myStartIndex, Function(spec) spec.Overflow, Sub(spec, val) spec.Overflow(undoPack) = val)
        DoCopyDown(ShapeColIndex, myStartIndex, Function(spec) spec.Shape, Sub(spec, val) spec.Shape(undoPack) = val)
        DoCopyDown(unitSystemColIndex, myStartIndex, Function(spec) spec.UnitSystem, Sub(spec, val) spec.UnitSystem(undoPack) = val)

        ' Example: a selection of columns 3 to 7 with FailModes at 5 passes the test; with
        ' FailModes at 8 it does not.
        If .c1 <= failModesColIndex AndAlso .c2 >= failModesColIndex Then
          'copy all fail modes
          CopyFailureModesDown(specs, myStartIndex, True, undoPack)
        End If

        If .c1 <= VolVsLevColIndex AndAlso .c2 >= VolVsLevColIndex Then
          'copy all volume vs. level values
          CopyVolVsLevValuesDown(specs, myStartIndex, True, undoPack)
        End If

        UndoStack.Push(undoPack)

      End With
    End If
  End Sub

  ''' <summary>
  ''' Replaces every later spec's pairs with the source's pairs, or with clearFirst False appends
  ''' them, recording each change in undos. Nothing happens when fromItem is the last index or
  ''' beyond. With 4 specs, fromItem 3 copies nothing and fromItem 1 updates items 2 and 3. All
  ''' later specs change, not only the selected rows.
  ''' </summary>
  Private Shared Sub CopyVolVsLevValuesDown(inList As IReadOnlyList(Of WaterStorageTankSpec), fromItem As Integer,
                                        Optional clearFirst As Boolean = True, Optional undos As IUndoPack = Nothing)

    If Not fromItem >= (inList.Count - 1) Then
      Dim src = inList(fromItem)
      Dim toCopy As IListWithUndo(Of Pair(Of Double, Double)) = src.LevelVsVolumeValues
      If undos Is Nothing Then undos = New UndoPack($"Copy all volume vs. level values from {src.GetTypeAndIDString()} down.")
      For i = fromItem + 1 To inList.Count - 1
        Dim current = inList(i)
        If clearFirst Then current.LevelVsVolumeValues.Clear(undos)
        For Each item As Pair(Of Double, Double) In toCopy
          current.LevelVsVolumeValues.Add(item, undos)
        Next
      Next
    End If


  End Sub

#End Region

  ''' <summary>
  ''' When the shared spec helper does not take the edit, TestForEditableCell may cancel it by
  ''' shape. An allowed VolVsLevCol edit first gives _vlEditor the row's spec, so the dropdown edits
  ''' the right one.
  ''' </summary>
  Private Sub gridSpecs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSpecs.BeforeEdit
    If Not UtilFuncs.SpecGridBeforeEdit(Of WaterStorageTankSpec)(gridSpecs, e, _fmEditor) Then
      Dim VolVsLevColIndex = gridSpecs.Cols("VolVsLevCol").Index
      Dim spec As WaterStorageTankSpec = gridSpecs.GetBoundRowItem(Of WaterStorageTankSpec)(e.Row)
      If spec IsNot Nothing Then
        If TestForEditableCell(e, spec) Then
          If e.Col = VolVsLevColIndex Then
            _vlEditor.TankSpec = spec
          End If
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Cancels the edit and returns False for Diameter on a non-cylindrical tank, or for VolVsLevCol
  ''' on a cylindrical one. The selection then moves to Shape, because that value must change first.
  ''' The IsVisible check keeps a second message from opening while one is on screen. Any other cell
  ''' returns True.
  ''' </summary>
  Private Function TestForEditableCell(e As C1.Win.C1FlexGrid.RowColEventArgs, spec As WaterStorageTankSpec) As Boolean
    Dim shapeColIndex = gridSpecs.Cols("Shape").Index
    Dim DiameterColIndex = gridSpecs.Cols("Diameter").Index
    Dim VolVsLevColIndex = gridSpecs.Cols("VolVsLevCol").Index
    If spec.Shape = WaterStorageTankSpec.Shapes.NonCylindrical AndAlso e.Col = DiameterColIndex Then
      If Not MMCantEditDiam.IsVisible Then
        If MMCantEditDiam.WillShow Then
          MMCantEditDiam.Log = New Log(LogCategories.Information,
                                  $"To change the diameter of a tank specification, you must first change its type to {GetEnumDisplayValue(WaterStorageTankSpec.Shapes.Cylindrical, "Name")}")
          MMCantEditDiam.Show()
        End If
      End If
      e.Cancel = True
      gridSpecs.Select(e.Row, shapeColIndex)
      Return False
    ElseIf spec.Shape = WaterStorageTankSpec.Shapes.Cylindrical AndAlso e.Col = VolVsLevColIndex Then
      If Not MMCantEditVolLevVals.IsVisible Then
        If MMCantEditVolLevVals.WillShow Then
          MMCantEditVolLevVals.Log = New Log(LogCategories.Information,
                                  "To change the volume vs. level values of a tank specification, you must first change its shape setting to Non-Cylindrical.")
          MMCantEditVolLevVals.Show()
        End If
      End If
      e.Cancel = True
      gridSpecs.Select(e.Row, shapeColIndex)
      Return False
    End If
    Return True
  End Function

#Region " Manage Shape Columns "
  ''' <summary>
  ''' Applies shape styles to every row; OnLoad calls it after _enabledVLStyle exists.
  ''' </summary>
  Private Sub ManageShapeColumns()
    Dim drv As Driver = Driver.INSTANCE
    For Each spec In drv.WaterTankSpecifications
      SetShapeCellStyles(spec)
    Next
  End Sub

  ''' <summary>
  ''' Maps the spec to its grid row as the fixed rows plus its index in the driver's list; for
  ''' example, one fixed row and index 3 give row 4. This relies on grid rows being in the same
  ''' order as that list. Cylindrical tanks get Diameter normal and VolVsLevCol disabled, and other
  ''' shapes get the reverse, with _enabledVLStyle keeping the dropdown editor.
  ''' </summary>
  Private Sub SetShapeCellStyles(forSpec As WaterStorageTankSpec)
    Dim gridRowIndex As Integer = gridSpecs.Rows.Fixed + Driver.INSTANCE.WaterTankSpecifications.IndexOf(forSpec)

    Dim disabled = gridSpecs.Styles("Disabled")
    Dim normal = gridSpecs.Styles.Normal

    Dim DiameterColIndex = gridSpecs.Cols("Diameter").Index
    Dim VolVsLevColIndex = gridSpecs.Cols("VolVsLevCol").Index

    If forSpec.Shape = WaterStorageTankSpec.Shapes.Cylindrical Then
      gridSpecs.SetCellStyle(gridRowIndex, DiameterColIndex, normal)
      gridSpecs.SetCellStyle(gridRowIndex, VolVsLevColIndex, disabled)
    Else
      gridSpecs.SetCellStyle(gridRowIndex, DiameterColIndex, disabled)
      'this one is not disabled
      gridSpecs.SetCellStyle(gridRowIndex, VolVsLevColIndex, _enabledVLStyle)
    End If
  End Sub

  ''' <summary>
  ''' Re-styles the spec's row whenever ChangedShape is raised, so editability follows the new
  ''' shape.
  ''' </summary>
  Private Sub tankSpec_ChangedShape(sender As WaterStorageTankSpec, args As Events.ModifiedValueWithUndoEventArgs(Of WaterStorageTankSpec.Shapes))
    SetShapeCellStyles(sender)
  End Sub

#End Region

  ''' <summary>
  ''' Cancels the context menu when CheckShouldCopyDown refuses, or when the selection ends at or
  ''' before the StringID column. For example, with StringID at index 1, a selection ending in
  ''' column 1 cancels the menu.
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
