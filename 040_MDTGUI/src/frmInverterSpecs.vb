Imports MDT

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Public Class frmInverterSpecs
  Inherits MDTForm

#Region " MESSAGES "

  Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, _
                                                      New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
  Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, _
                                                      New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

#End Region 'MESSAGES

#Region " WIZARD CODE "

  Public Shared Function CreateDataTester() As IWizardGridEntryTester
    Return New MyDataTester()
  End Function

  Private Class MyDataTester
    Inherits DataTester

    Public Overrides Function TestEntry( _
            ByVal entry As WizardTreeEntry, _
            ByVal mgr As WizardTreeManager) As Log

      Return ErrorTest(entry, Global.MDT.Driver.INSTANCE)
    End Function

    Public Shared Function ErrorTest(entry As WizardTreeEntry, drv As Driver) As Log
      ' "gridSpecs" and "FailModes", here and in TaskTest, must match the grid control name and
      ' the failure-mode column key of this form.
      Return ErrorTestUnreliables(Of InverterSpec)(entry, drv.InverterSpecifications, "gridSpecs",
                                                   Function(spec) TestSpecNoFailModes(spec), Nothing, "FailModes")
    End Function

    ''' <summary>
    ''' General specification errors are collected first, then the failure-mode check appends to the
    ''' same log.
    ''' </summary>
    Protected Shared Function TestSpecNoFailModes(ByVal spec As InverterSpec) As Log
      'validate the spec
      Dim errLog As Log = ErrorTestSpecification(spec, Nothing)
      spec.CheckHasFailureModes(errLog)
      Return errLog
    End Function

    Public Shared Function Test(ByVal l As InverterSpec) As Log
      Return l.VerifyUsability(Nothing)
    End Function

    Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
      Return TaskTest(entry, Global.MDT.Driver.INSTANCE)
    End Function

    Public Shared Function TaskTest(entry As WizardTreeEntry, drv As Driver) As Log
      Return TaskTestUnreliables(Of InverterSpec)(entry, drv.InverterSpecifications, "gridSpecs", Nothing, "FailModes")
    End Function

    Public Shared Function TaskTest(ByVal l As InverterSpec) As Log
      Return l.CheckNotesForToDos(Nothing, True)
    End Function

  End Class

#End Region 'WIZARD CODE

#Region " LOCAL TOOL STRIP UPDATE LOGIC "

  ''' <summary>
  ''' Base indicators are updated first; the row indicator results are then merged into the same
  ''' log.
  ''' </summary>
  Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    'validate and update errProv, returning errProv (if not nothing)
    errLog = MyBase.UpdateAllErrorIndicators(errLog)
    'update gridSpecs error indicators
    Return UpdateRowErrorIndicators(errLog)
  End Function

#End Region 'LOCAL TOOL STRIP UPDATE LOGIC

#Region " CONSTRUCTION FUNCTIONALITY "

  ''' <summary>
  ''' Runs once, before the first form is created. Shared field initializers run first, so
  ''' SPEC_PROP_DESC already exists here. The dictionary is shared by every instance.
  ''' </summary>
  Shared Sub New()
    'describe the specification columns for the tool tips
    AddSpecificationColumnDescriptions(SPEC_PROP_DESC, "inverter")
    AddVoltageColumnDescriptions(SPEC_PROP_DESC, "inverter", Nothing)
    AddSpecificationFailureModeColumnDescription(SPEC_PROP_DESC, "inverter", "FailModes")
  End Sub

  Public Sub New(parent As Form)
    MyBase.New(parent)

    'This call is required by the Windows Form Designer.
    Me.InitializeComponent()
  End Sub

  Public Sub New(parent As Form, utils As SubformUtilities)
    MyBase.New(parent, utils)

    'This call is required by the Windows Form Designer.
    Me.InitializeComponent()
  End Sub

#End Region 'CONSTRUCTION FUNCTIONALITY

#Region " VARIABLES "

  ''' <summary>
  ''' Shared by all instances. OnFormClosed binds the grid to it so the grid no longer refers to the
  ''' driver's list.
  ''' </summary>
  Private Shared ReadOnly EMPTY_SPEC_SRC As New UIDObservableKeyedBindingList(Of InverterSpec)
  Private Shared ReadOnly SPEC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)

  Protected WithEvents myDriver As Driver = Driver.INSTANCE
  Private _specSortUndo As UndoableSort(Of InverterSpec)

  Private ReadOnly _fmEditor As New ucEditFailureModes()
  Private _notesBinder As Common.Entities.GUI.FlexGridNoteEditorTie

#End Region 'VARIABLES

#Region " CONTROL FUNCTIONALITY "

#Region " FORM LOAD "

  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    'initialize the flex grid
    DefaultInitializeGrid(gridSpecs, True, True)

    'set the grid's data source
    RebindGrid(gridSpecs, myDriver.InverterSpecifications, EMPTY_SPEC_SRC, _
               AddressOf list_SortApplied(Of InverterSpec))

    'connect the risk editor
    cddcFailModes.DropDownForm = _fmEditor
    ' "FailModes" must match a column key in the grid's ColumnInfo. The drop-down editor is
    ' attached here in code, not in the designer.
    gridSpecs.Cols("FailModes").Editor = cddcFailModes

    'handle events for inverter specification begin added to the database 
    '  TO SHOW THE NEW SPECIFICATION ROW TO THE USER
    AddAllInverterSpecHandlers()

    'create the notes binders
    _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridSpecs, "Notes")

    'handle merging of voltage cells into one
    MergeDownAllHeaderCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
    MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
  End Sub

  ''' <summary>
  ''' Order matters here. RemoveAllInverterSpecHandlers does nothing once myDriver is Nothing, so it
  ''' must run before myDriver is cleared. Clearing the WithEvents field also detaches every Handles
  ''' myDriver handler below.
  ''' </summary>
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    MyBase.OnFormClosed(e)

    'unbind the grid
    RebindGrid(gridSpecs, EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, AddressOf list_SortApplied(Of InverterSpec))

    'clean up the grid of spec validation messages
    RemoveAllInverterSpecHandlers()

    'remove driver event registration and reference
    myDriver = Nothing

    'close the editors
    _fmEditor.Close()
    _notesBinder.Close()
  End Sub

#End Region 'FORM LOAD

#Region " UI CONTROL FUNCTIONALITY "

  Protected Overrides Sub ClearErrorIndicators()
    'reset the tab header for this form - tabs do not respect base (parent) implementation
    ' have to be careful about UpdateAllErrorIndicators() -> stack overflow
    MyBase.ClearErrorIndicators()

    'clear the row errors
    ClearRowErrors(gridSpecs, True, False)
  End Sub

  Protected Sub AddAllInverterSpecHandlers()
    If (myDriver IsNot Nothing) Then
      ' Covers the specs present when the form loads. Specs added later get handlers in
      ' myDriver_AddedInverterSpecification, and removed ones lose them in
      ' myDriver_RemovedInverterSpecification.
      Common.Threading.UtilFuncs.ExecuteForEach(myDriver.InverterSpecifications, Sub(b) AddInverterSpecHandlers(b), 500)
    End If
  End Sub

  ''' <summary>
  ''' Keep in step with RemoveInverterSpecHandlers, including in overrides: every handler attached
  ''' here must be detached there.
  ''' </summary>
  Protected Overridable Sub AddInverterSpecHandlers(spec As InverterSpec)
    If (spec Is Nothing) Then Return
    AddUnreliableHandlers(spec)
    AddAllAffiliatedValueEvents(spec, Me)
  End Sub

  Protected Sub RemoveAllInverterSpecHandlers()
    If (myDriver IsNot Nothing) Then
      Common.Threading.UtilFuncs.ExecuteForEach(myDriver.InverterSpecifications, Sub(b) RemoveInverterSpecHandlers(b), 500)
    End If
  End Sub

  Protected Overridable Sub RemoveInverterSpecHandlers(spec As InverterSpec)
    If (spec Is Nothing) Then Return
    RemoveUnreliableHandlers(spec)
    RemoveAllAffiliatedValueEvents(spec, Me)
  End Sub

#End Region 'UI CONTROL FUNCTIONALITY

#Region " UNDO / REDO "

  ''' <summary>
  ''' FinishEditing runs after the base call, once the undo has been applied.
  ''' </summary>
  Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
    'set the state of the undo/redo button states on the parent form
    MyBase.OnAfterUndo(e)

    'cancel editing on the grids
    gridSpecs.FinishEditing()
  End Sub

  Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
    'set the state of the undo/redo button states on the parent form
    MyBase.OnAfterRedo(e)

    'cancel editing on the grids
    gridSpecs.FinishEditing()
  End Sub

#End Region 'UNDO / REDO

#Region " SPECIFICATION USE (GOING UNUSED) "

  Private Sub HighlightAllUsedSpecRows()
    Dim usedSpecs = FindAllUsedBusItemSpecifications(Of InverterSpec, Inverter)(Function(b) b.Inverters, Function(bo) bo.Inverters)
    HighlightAllItemRows(gridSpecs, usedSpecs, "Highlight")
  End Sub

#End Region 'SPECIFICATION USE (GOING UNUSED)

#Region " GRID CONTROL "

  ''' <summary>
  ''' Paste and Delete always mark the key handled, so the grid's own clipboard paste and
  ''' AllowDelete never act on those keys.
  ''' </summary>
  Private Sub gridSpecs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSpecs.KeyDown
    Dim ctrl As Boolean = e.Control 'activated press control key?
    Dim specs As IKeyedCollectionWithUndo(Of Guid, InverterSpec) = myDriver.InverterSpecifications

    If ctrl AndAlso (e.KeyCode = Keys.C) Then
      'copy selected specifications
      Dim selSpecs = GetSelectedBoundRowItems(Of InverterSpec)(gridSpecs, True)
      ' In a single-line If, the statement after the colon is conditional too. So e.Handled is set
      ' only when specs were copied; otherwise the grid's own AutoClipboard still handles Ctrl+C.
      If (selSpecs.Count > 0) Then CopyItemsToClipboard(selSpecs, "Archive", Nothing, Nothing) : e.Handled = True

    ElseIf ctrl AndAlso (e.KeyCode = Keys.V) Then
      'paste specifications that were on the clipboard
      PasteItemsFromClipboard(specs, gridSpecs, True, "Inverter Specifications", String.Empty, MMPasteErrors) : e.Handled = True


    ElseIf (e.KeyCode = Keys.Delete) Then
      'delete the row(s) that are currently selected in the code
      OnDeleteFromUnreliableGrid(gridSpecs, specs, "Inverter Specification", String.Empty, Nothing, "FailModes") : e.Handled = True

    End If
  End Sub

  ''' <summary>
  ''' BeforeSort and AfterSort share _specSortUndo, so keep both hooks together.
  ''' </summary>
  Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
    BeforeGridSort(gridSpecs, _specSortUndo, "inverter specification", gridSpecs.Cols(e.Col).Caption)
  End Sub

  Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
    Me.AfterGridSort(gridSpecs, _specSortUndo)
  End Sub

#Region " VALIDATION "

  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' errLog is optional and may be Nothing, so it goes through ValidateLog before Merge is called
    ' on it. Row results come from MyDataTester.Test.
    Return errLog.Merge( _
      UpdateRowErrors(Of InverterSpec)(gridSpecs, AddressOf MyDataTester.Test, True, False))
  End Function

#End Region 'VALIDATION

#End Region 'GRID CONTROL

#Region " INVERTER SPECIFICATION MANIPULATION "

  ''' <summary>
  ''' New specs get the same handlers as those loaded with the form, and the add is pushed as one
  ''' undo step.
  ''' </summary>
  Private Sub myDriver_AddedInverterSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of InverterSpec)) Handles myDriver.AddedInverterSpecification
    'handle inverter specification addition 
    '  TO SHOW THE NEW SPECIFICATION ROW TO THE USER
    AddInverterSpecHandlers(args.Item)

    'set that we have changes that need to be saved
    Me(False, True, True, True) = True 'tspCommonTasks

    'push the undo pack onto the undo stack
    UndoStack.Push(args.UndoPack)
  End Sub

  ''' <summary>
  ''' A canceled add pushes no undo pack; the reasons are shown through MMAddFailed.
  ''' </summary>
  Private Sub myDriver_AddInverterSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of InverterSpec)) Handles myDriver.AddInverterSpecificationCanceled
    'don't add the specification;
    Me.DisplayCancellationReasons(args, MMAddFailed, True)

    'indicate unchanged
    Me(False, True, False, True) = True 'tspCommonTasks
  End Sub

  Private Sub myDriver_RemovedInverterSpecification(ByVal sender As Driver, ByVal args As ModifiedListWithUndoEventArgs(Of InverterSpec)) Handles myDriver.RemovedInverterSpecification
    'handle inverter specification removal
    '  TO DECONFIGURE BUILT-IN EVENT HANDLING AND VALIDATION
    RemoveInverterSpecHandlers(args.Item)

    'set that we have changes that need to be saved
    Me(False, True, True, True) = True 'tspCommonTasks

    'push the undo pack onto the undo stack
    UndoStack.Push(args.UndoPack)
  End Sub

  ''' <summary>
  ''' A canceled removal pushes no undo pack; the reasons are shown through MMRemoveFailed.
  ''' </summary>
  Private Sub myDriver_RemoveInverterSpecificationCanceled(ByVal sender As Driver, ByVal args As ModifyListCanceledEventArgs(Of InverterSpec)) Handles myDriver.RemoveInverterSpecificationCanceled
    'don't remove the specification;
    Me.DisplayCancellationReasons(args, MMRemoveFailed, True)

    'indicate unchanged
    Me(False, True, False, True) = True 'tspCommonTasks
  End Sub

#End Region 'INVERTER SPECIFICATION MANIPULATION

#Region " GRID EDITING "

  Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
    GetUnboundFailureModeCellValue(Of InverterSpec)(gridSpecs, e)
  End Sub

  Private Sub gridSpecs_BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridSpecs.BeforeEdit
    SpecGridBeforeEdit(Of InverterSpec)(gridSpecs, e, _fmEditor)
  End Sub

#Region " COMBO EDITOR SUPPORT "

  'detect when the risk combobox gets focus
  Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
    _fmEditor.GrabFocus()
  End Sub

  'detect when the risk combobox loses focus
  Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
    Dim row As Integer = gridSpecs.Row
    Dim col As Integer = gridSpecs.Col
    ' FailModes is an unbound column whose value comes from GetUnboundValue. After the drop-down
    ' closes, that value is rebuilt from the row's spec and pushed into the editor. Other columns
    ' are left alone.
    If (col = gridSpecs.Cols("FailModes").Index) Then
      Dim args As New UnboundValueEventArgs(row, col, Nothing)
      gridSpecs_GetUnboundValue(gridSpecs, args)
      cddcFailModes.Value = args.Value
    End If
  End Sub

#End Region 'COMBO EDITOR SUPPORT

#End Region 'GRID EDITING

#Region " COPIES AND DRAG/DROP "

#Region " DRAG-DROP SUPPORT "

  Private Sub gridSpecs_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSpecs.MouseMove
    'handle spec property tool tips when the mouse is simply moving
    If (e.Button = MouseButtons.None) Then
      ' Tooltip texts come from SPEC_PROP_DESC, keyed by column name.
      HandleAllToolTip(gridSpecs, SPEC_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
      Return

      'handle dragging of specifications
    ElseIf (e.Button = Global.System.Windows.Forms.MouseButtons.Left) Then
      Dim ht = gridSpecs.HitTest(e.X, e.Y)

      'first column (before property-based columns)
      If (ht.Column = 0) Then
        Dim spec = GetBoundRowItem(Of InverterSpec)(gridSpecs, gridSpecs.Row)
        If (spec IsNot Nothing) Then
          Dim dcct As New InverterDropRep(spec.StringID, spec)
          ' Drop targets read the payload under the "DropNode" format name and may accept it as a
          ' copy or a link.
          gridSpecs.DoDragDrop(New DataObject("DropNode", dcct), DragDropEffects.Copy Or DragDropEffects.Link)
        End If
      End If
    End If
  End Sub ' gridSpecs_MouseMove

#End Region 'DRAG-DROP SUPPORT

#Region " FILL DOWN ROW "

#Region " FILL DOWN FUNCTIONALITY "

  ''' <summary>
  ''' forCol is a grid column index, and li is the source spec's index in the driver's list. The
  ''' source spec is the item on the current grid row.
  ''' </summary>
  Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, _
                      ByVal valGet As Func(Of InverterSpec, ValT), _
                      ByVal specSet As Action(Of InverterSpec, ValT))
    UtilFuncs.DoCopyDown(Of InverterSpec, ValT)( _
               GetBoundRowItem(Of InverterSpec)(gridSpecs, gridSpecs.Row), Driver.INSTANCE.InverterSpecifications, gridSpecs.Selection, forCol, li, valGet, specSet)
  End Sub

  Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemCopyDown.Click
    ' Does nothing when the current row has no bound spec.
    Dim row = GetBoundRowItem(Of InverterSpec)(gridSpecs, gridSpecs.Row)
    If (row IsNot Nothing) Then
      Dim sel As CellRange = gridSpecs.Selection

      'get some columns:
      Dim craOpCostCol As Integer = gridSpecs.Cols("OperationalCost").Index
      Dim craCostCol As Integer = gridSpecs.Cols("Cost").Index
      Dim craWeightCol As Integer = gridSpecs.Cols("Weight").Index
      Dim craVolumeCol As Integer = gridSpecs.Cols("Volume").Index
      Dim craFMCol As Integer = gridSpecs.Cols("FailModes").Index
      Dim craNoteCol As Integer = gridSpecs.Cols("Notes").Index
      Dim craVRCol As Integer = gridSpecs.Cols("RealVoltage").Index
      Dim craVICol As Integer = gridSpecs.Cols("ReactiveVoltage").Index

      'get the index into the list of technologies:
      Dim specs = Driver.INSTANCE.InverterSpecifications
      ' This is the position in the driver's list, not the grid row. The grid has two fixed header
      ' rows and may be sorted or filtered.
      Dim specIdx As Integer = specs.IndexOf(row)

      'start a compound pack for everything (so it can all be undone at once):
      Dim pack As New UndoPack( _
        "Copy all selected items from " & row.GetTypeAndIDString & " down to all inverter specifications below.", _
        ICompoundUndoable.BehaviorType.Sequential)

      'do cell-based copies:
      DoCopyDown(Of Decimal)(craOpCostCol, specIdx, Function(spec) spec.OperationalCost, Sub(spec, val) spec.OperationalCost(pack) = val)
      ' Every setter, here and in the line above, writes through the property overload that takes
      ' pack, so all column copies land in one compound undo entry.
      DoCopyDown(Of Decimal)(craCostCol, specIdx, Function(spec) spec.Cost, Sub(spec, val) spec.Cost(pack) = val)
      DoCopyDown(Of Double)(craWeightCol, specIdx, Function(spec) spec.Weight, Sub(spec, val) spec.Weight(pack) = val)
      DoCopyDown(Of Double)(craVolumeCol, specIdx, Function(spec) spec.Volume, Sub(spec, val) spec.Volume(pack) = val)
      DoCopyDown(Of String)(craNoteCol, specIdx, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(pack) = val)
      DoCopyDown(Of Double)(craVRCol, specIdx, Function(spec) spec.RealVoltage, Sub(spec, val) spec.RealVoltage(pack) = val)
      DoCopyDown(Of Double)(craVICol, specIdx, Function(spec) spec.ReactiveVoltage, Sub(spec, val) spec.ReactiveVoltage(pack) = val)

      'copy down for failure modes only when they are selected!
      If (sel.c1 <= craFMCol) AndAlso (sel.c2 >= craFMCol) Then
        CopyFailureModesDown(specs, specIdx, True, pack)
      End If
      UndoStack.Push(pack)
    End If
  End Sub

#End Region 'FILL DOWN FUNCTIONALITY

  Private Sub cmsSpecs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
    'see if are in position to copy down:
    e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridSpecs)
    If (Not e.Cancel) Then
      'don't include stringid column in range of copies!
      If (gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index) Then e.Cancel = True
    End If
  End Sub

#End Region 'FILL DOWN ROW

#End Region 'COPIES AND DRAG/DROP

#End Region 'CONTROL FUNCTIONALITY

End Class
