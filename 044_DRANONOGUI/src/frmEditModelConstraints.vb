' Drives a form that edits a model's constraints in two bound grids, one for predefined
' constraints and one for user-defined ones, and keeps grid rows, model lists, undo history and
' error indicators in step. Grid actions such as row drag, delete, sort, add, copy and paste
' become changes on the model's constraint lists. The model's added, removing, removed and
' canceled events then refresh selection, listeners, checks and the undo stack. Both grids are
' bound to a shared empty list whenever the model is swapped or the form closes, and are rebound
' to the new model's lists afterwards. Batch deletes and adds share one count progress store, and
' the modal response-data editor reaches the edited constraint and its grid through instance
' fields.
Imports Common.Application.GUI.frmBase, Common.Collections, Common.Entities,
  Common.Events, Common.Logging, Common.Logging.GUI, Common.Util,
  Common.Wizard, Common.Wizard.GUI

Imports C1Common.FlexGrid, C1Common.FlexGrid.UtilFuncs, C1.Win.C1FlexGrid

Imports Common.Entities.DataManagement, Common.Identified.GUI, Common.Identified,
  Common.Math.GUI, Common.Util.UtilFuncs.QuotableDefaultForSorting

Imports Common.GUI.Util, Common.Databinding, Common.Undoing

Partial Public Class frmEditModelConstraints

#Region " Class Data "

  ''' <summary>
  ''' Pipe-separated list of every EvaluationModeEnum name, built once in the shared constructor and
  ''' used as the combo list of both EvaluationMode columns.
  ''' </summary>
  Private Shared ReadOnly EVAL_MODE_COMBO_STR As String

#Region " Message Managers "

    'Used to display errors resulting from removing an object from a model
  Protected Shared ReadOnly MMRemoveFailed As LogMessageManager =
    New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125),
        Nothing, "", "", 250, True, False, "Deletion Failed")

    'Used to display errors resulting from adding an object to a model
  Protected Shared ReadOnly MMAddFailed As LogMessageManager =
    New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125),
        Nothing, "", "", 250, True, False, "Addition Failed")

  ''' <summary>
  ''' Yes/No prompt raised from the removing handler before the cost constraint or the probability
  ''' constraint is removed; its Log is replaced each time to fit the constraint in question.
  ''' </summary>
  Protected Shared ReadOnly MMRemoveBadIdea As LogMessageManager =
     New LogMessageManager(GraphicalMessageManager.Style.YES_NO, New Size(500, 125),
        Nothing, "Confirm pre-defined constraint removal",
        "Are you sure you want to do this?", 250, True, False, "Confirm Removal")

#End Region

  ''' <summary>
  ''' Tooltip text keyed by grid column name, passed to the tooltip helper on mouse move, so a key
  ''' must match a column name exactly to show its text.
  ''' </summary>
  Private Shared ReadOnly PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

  ''' <summary>
  ''' Shared empty list that both grids are bound to while no model list should be shown: during a
  ''' model swap, at form close, and as the fallback source for every rebind.
  ''' </summary>
  Private Shared ReadOnly EMPTY_CON_SRC As UIDObservableKeyedBindingList(Of ModelConstraint) =
    New UIDObservableKeyedBindingList(Of ModelConstraint)()

  ''' <summary>
  ''' Number of user-defined constraints one add command creates; only the validating handler
  ''' changes it, and it keeps the value within 1 to 5000.
  ''' </summary>
  Private _num2Add As Integer = 1
  ''' <summary>
  ''' True only while Ctrl is held down over the user-defined grid; a mouse down in this state
  ''' starts a copy drag instead of a normal selection.
  ''' </summary>
  Private _inDragMode As Boolean = False
  ''' <summary>
  ''' Sort undo record created in BeforeSort with the comparer in force before sorting; AfterSort
  ''' fills in the new comparer and pushes it.
  ''' </summary>
  Private _mcSortUndo As UndoableSort(Of ModelConstraint)
  ''' <summary>
  ''' Shared progress counter for batch operations: delete key handlers set its total, row delete
  ''' and add loops advance it, and the added handlers read IsDone so they move the grid cursor only
  ''' once a batch is over.
  ''' </summary>
  Private ReadOnly _opProg As CountProgressStore = New CountProgressStore(0, 0)
  ''' <summary>
  ''' Set when the user answers No to the removal prompt, so the canceled handler can suppress the
  ''' message that would only repeat that choice.
  ''' </summary>
  Private _iUserCanceled As Boolean = False
  ''' <summary>
  ''' Holds the response-data dialog only while it is shown, so a removed constraint can close it if
  ''' the dialog is editing that constraint.
  ''' </summary>
  Private _editForm As frmEditDiscreteResponseData
  ''' <summary>
  ''' Constraint currently open in the response-data dialog; value-change listeners stay detached
  ''' from it while it is edited and are attached again when the dialog closes.
  ''' </summary>
  Private _editCon As ModelConstraint
  Private ReadOnly _extDat As ExtData = New ExtData()

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Builds the static tooltip table and the evaluation-mode combo string once for every instance
  ''' of the form.
  ''' </summary>
  Shared Sub New()
    PROP_DESCS = New Common.Collections.Dictionary(Of String, String)(8) From {
      {"StringID", "The name of the constraint."},
      {"IsSelected", "Whether or not this constraint is selected for inclusion in the model."},
      {"Units", "The units that describe the value of this constraint."},
      {"ImprovementType", "The direction of improvement for the constraint."},
      {"UseSingleValueResponse", "Whether or not to use the single value response in optimization."},
      {"UsePeriodResponses", "Whether or not to use per-period responses in optimization."},
      {"UseCumulativeResponses", "Whether or not to use cumulative responses in optimization."},
      {"EvaluationMode", "The method by which evaluation is to be performed for this constraint."},
      {"Notes", "Any user supplied notes associated with the constraint."}
    }

    ' VB treats the still-Nothing string as empty when it is concatenated, so with two modes A and
    ' B the result is "A|B|", including the trailing pipe.
    For Each mode As Object In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
      EVAL_MODE_COMBO_STR = EVAL_MODE_COMBO_STR & mode.ToString() & "|"
    Next
  End Sub

  ''' <summary>
  ''' Parameterless constructor that only builds the controls, with no model, parent or utilities
  ''' passed to the base.
  ''' </summary>
  Protected Sub New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Main constructor; the base receives the model, parent form and utilities before the controls
  ''' are created.
  ''' </summary>
  Public Sub New(ByVal theModel As Model, ByVal parentForm As Form, ByVal utils As TMOForm.Utilities)
    MyBase.New(theModel, parentForm, utils)
    InitializeComponent()
  End Sub

#End Region

#Region " Class Methods "

  ''' <summary>
  ''' Validation used by the wizard and by row error indicators: model-level checks first, then each
  ''' constraint's own usability check.
  ''' </summary>
  Private Class MyModelDataTester : Inherits ModelDataTester


    ''' <summary>
    ''' Ignores the tree entry and manager and always tests the whole model held by the tester.
    ''' </summary>
    Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry,
                                        ByVal mgr As WizardTreeManager) As Log

      Return Test(Model)

    End Function

    ''' <summary>
    ''' Appends into a single log: the three model-level checks, then each constraint in
    ''' m.Constraints through the two-argument overload, so all messages arrive together.
    ''' </summary>
    Public Shared Function Test(ByVal m As Model) As Log
      Test = New Log() 'output log

      m.CheckHasResponseFunctions(Test)
      m.CheckHasCostConstraint(Test)
      m.CheckHasProbabilityConstraint(Test)

      For Each mc As ModelConstraint In m.Constraints
        Test(mc, Test)
      Next

      Return Test
    End Function

    ''' <summary>
    ''' Checks a single constraint and passes no existing log, so the result reflects only that
    ''' constraint; the row indicators and the Show All menu items use this.
    ''' </summary>
    Public Shared Function Test(ByVal con As ModelConstraint) As Log
      Return con.VerifyUsability(Nothing)
    End Function

    Public Shared Function Test(ByVal con As ModelConstraint,
                                ByVal errLog As Log) As Log
      Return con.VerifyUsability(errLog)
    End Function

    Public Sub New(ByVal m As Model)
      MyBase.New(m)
    End Sub

  End Class

  ''' <summary>
  ''' Data shared by the response-data editor and its selection-change handler: the list the dialog
  ''' browses and the grid whose current row should follow the dialog.
  ''' </summary>
  Private Class ExtData
    Public rfList As Common.Collections.IReadOnlyList(Of ResponseFunction)
    Public grid As C1FlexGrid
  End Class

#End Region

#Region " Class Properties "

#Region " Form Properties "

  ''' <summary>
  ''' Both grids are bound to the empty list before the base swaps the model, so neither grid stays
  ''' bound to the old model's lists while the swap runs.
  ''' </summary>
  Public Overrides Property Model As Model
    Get
      Return MyBase.Model
    End Get
    Set(value As Model)
      RebindGrid(gridUserDefCons, EMPTY_CON_SRC, EMPTY_CON_SRC, AddressOf modConsList_SortApplied)
      RebindGrid(gridPreDefCons, EMPTY_CON_SRC, EMPTY_CON_SRC, AddressOf modConsList_SortApplied)

      MyBase.Model = value

      ' Only after the base has stored the new model do the rebinds find the new model's
      ' predefined and user-defined lists, and the buttons must then be refreshed against the new
      ' rows.
      RebindPreDefConGrid()
      RebindUserDefConGrid()

      ManageDeleteUserDefConsButton()
      ManageDeletePreDefConsButton()
      ManageEditUserDefRespDataButton()
      ManageEditPreDefRespDataButton()
    End Set
  End Property

  ''' <summary>
  ''' Shared factory so callers without a form instance can still run this form's validation on a
  ''' model.
  ''' </summary>
  Public Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
    Return New MyModelDataTester(m)
  End Function

  Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
    Return CreateModelDataTester(m)
  End Function

  ''' <summary>
  ''' Runs the base checks, resizes the fixed columns for any new indicator content, refreshes the
  ''' warning icons on the edit buttons, and finally merges the per-row results into the same log.
  ''' </summary>
  Protected Overrides Function UpdateAllErrorIndicators(
      Optional errLog As Log = Nothing) As Log

    errLog = MyBase.UpdateAllErrorIndicators(errLog)

    AutosizeFixedColumns(gridPreDefCons)
    AutosizeFixedColumns(gridUserDefCons)

    ManageEditPreDefRespDataButton()
    ManageEditUserDefRespDataButton()

    Return UpdateRowErrorIndicators(errLog)

  End Function

  ''' <summary>
  ''' Mirrors UpdateAllErrorIndicators: base indicators first, then the edit buttons and the row
  ''' errors of both grids.
  ''' </summary>
  Protected Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()

    ManageEditPreDefRespDataButton()
    ManageEditUserDefRespDataButton()
    ClearRowErrors(gridPreDefCons, True, False)
    ClearRowErrors(gridUserDefCons, True, False)

  End Sub

#End Region

#End Region

#Region " Overridden Methods "

  ''' <summary>
  ''' Grid setup must happen before the rebind below, because the columns, styles, data maps and
  ''' combo lists configured here apply to the data the rebind brings in.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    Global.DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridPreDefCons, True, True)
    Global.DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridUserDefCons, True, True)
    AddHandler gridPreDefCons.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
    AddHandler gridUserDefCons.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
    gridPreDefCons.Cols("Notes").Style = gridPreDefCons.Styles("NotesStyle")
    gridUserDefCons.Cols("Notes").Style = gridUserDefCons.Styles("NotesStyle")

    ' One context-menu entry per constraint prototype in the model; a click adds that prototype's
    ' implementation to the predefined list.
    For Each prototype As Model.ConstraintPrototype In Model.ConstraintPrototypes
      Dim tsmi As StringIDToolStripMenuItem(Of Model.ConstraintPrototype) =
        New StringIDToolStripMenuItem(Of Model.ConstraintPrototype)(prototype)

      cmAddBtnItems.Items.Add(tsmi)
      AddHandler tsmi.Click, AddressOf conProtoMenuItem_Click
    Next

    gridPreDefCons.Cols("ImprovementType").DataMap = GetEnumDataMap(Of ImprovementType)("Name")
    ' Both grids share one ImprovementType data map instance, so both show the same names.
    gridUserDefCons.Cols("ImprovementType").DataMap = gridPreDefCons.Cols("ImprovementType").DataMap
    gridUserDefCons.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR
    gridPreDefCons.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR

    'Rebind the grids (necessary since we use the hack with local copies
    'of their data source lists).
    RebindPreDefConGrid()
    RebindUserDefConGrid()

    ' Both grids are registered for trimming when text is pasted into their cells.
    RegisterGridForTrimOnPaste(gridPreDefCons)
    RegisterGridForTrimOnPaste(gridUserDefCons)

    ' Shows the current add count; Escape in the text box later restores this value.
    txtNum2Add.Text = _num2Add.ToString

    ManageDeleteUserDefConsButton()
    ManageDeletePreDefConsButton()
    ManageEditUserDefRespDataButton()
    ManageEditPreDefRespDataButton()
  End Sub

  ''' <summary>
  ''' Binds both grids to the empty list before the base closes the form, so they release the
  ''' model's constraint lists.
  ''' </summary>
  Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
    RebindGrid(gridUserDefCons, EMPTY_CON_SRC, EMPTY_CON_SRC, AddressOf modConsList_SortApplied)
    RebindGrid(gridPreDefCons, EMPTY_CON_SRC, EMPTY_CON_SRC, AddressOf modConsList_SortApplied)

    MyBase.OnFormClosed(e)
  End Sub

  ''' <summary>
  ''' Help page opened for this form.
  ''' </summary>
  Protected Overrides ReadOnly Property HelpTopic As String
    Get
      Return "ModelConstraintsInput.html"
    End Get
  End Property

  ''' <summary>
  ''' Adds value-change listeners on every existing constraint, then list-change listeners on the
  ''' user-defined and predefined lists; RemoveModelListeners must stay in step with this, property
  ''' names and flags included.
  ''' </summary>
  Protected Overrides Sub AddModelListeners()
    MyBase.AddModelListeners()

    If myModel IsNot Nothing Then
      For Each con As ModelConstraint In myModel.Constraints
        AddConstraintListeners(con)
      Next

      AddAllListChangeEvents(myModel, {"UserDefinedConstraint", "PreDefinedConstraint"},
                             False, False, False, True, True, True, False, False, False)
    End If
  End Sub

  ''' <summary>
  ''' Exact counterpart of AddModelListeners with the same names and flags, so every listener added
  ''' there is detached here.
  ''' </summary>
  Protected Overrides Sub RemoveModelListeners()
    MyBase.RemoveModelListeners()

    If myModel IsNot Nothing Then
      For Each con As ModelConstraint In myModel.Constraints
        RemoveConstraintListeners(con)
      Next

      RemoveAllListChangeEvents(myModel, {"UserDefinedConstraint", "PreDefinedConstraint"},
                                False, False, False, True, True, True, False, False, False)
    End If
  End Sub
#End Region

#Region " Event Handlers "

  ''' <summary>
  ''' A button click in the StringID column opens the response-data editor for that row, which can
  ''' browse the other user-defined constraints.
  ''' </summary>
  Private Sub gridUserDefCons_CellButtonClick(
      ByVal sender As Object, ByVal e As RowColEventArgs) _
      Handles gridUserDefCons.CellButtonClick

    If e.Col = gridUserDefCons.Cols("StringID").Index Then
      EditResponseData(GetUserDefCon(e.Row), myModel.UserDefinedConstraints,
                       gridUserDefCons)
    End If

  End Sub

  ''' <summary>
  ''' The grid's own row move is canceled and the move is made on the model list instead, so the
  ''' bound list drives the new order; with one fixed row, dragging grid row 3 to row 5 moves list
  ''' item 2 to index 4.
  ''' </summary>
  Private Sub gridPreDefCons_BeforeDragRow(ByVal sender As Object,
                                           ByVal e As DragRowColEventArgs) _
                                           Handles gridPreDefCons.BeforeDragRow

    'Cancel the default action.
    e.Cancel = True

    Dim firstRow As Integer = gridPreDefCons.Rows.Fixed
    Dim modelRow As Integer = e.Row - firstRow
    Dim modelPos As Integer = e.Position - firstRow

    'Move the selected list item to it's new location.
    myModel.PreDefinedConstraints.Move(modelRow, modelPos)

  End Sub

  ''' <summary>
  ''' Same as the predefined grid: grid rows are turned into list indices by subtracting the fixed
  ''' rows, and the move runs on the user-defined list.
  ''' </summary>
  Private Sub gridUserDefCons_BeforeDragRow(ByVal sender As Object,
                                            ByVal e As DragRowColEventArgs) _
                                            Handles gridUserDefCons.BeforeDragRow

    'Cancel the default action.
    e.Cancel = True

    Dim firstRow As Integer = gridUserDefCons.Rows.Fixed
    Dim modelRow As Integer = e.Row - firstRow
    Dim modelPos As Integer = e.Position - firstRow

    'Move the selected list item to it's new location.
    myModel.UserDefinedConstraints.Move(modelRow, modelPos)

  End Sub

  Private Sub gridPreDefCons_CellButtonClick(
    ByVal sender As Object, ByVal e As RowColEventArgs) _
      Handles gridPreDefCons.CellButtonClick

    If e.Col = gridPreDefCons.Cols("StringID").Index Then
      EditResponseData(GetPreDefCon(e.Row), myModel.PreDefinedConstraints,
                       gridPreDefCons)
    End If

  End Sub

  ''' <summary>
  ''' Runs once per deleted row during a Delete-key batch; the KeyDown handler must run first, since
  ''' it sets the total, starts the grid update and detaches ManageRowIndices.
  ''' </summary>
  Private Sub grid_BeforeDeleteRow(ByVal sender As Object,
                                   ByVal e As RowColEventArgs) _
      Handles gridUserDefCons.BeforeDeleteRow, gridPreDefCons.BeforeDeleteRow

    Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)

    'Increment the count progress
    _opProg.Current += 1
    ' The progress bar is advanced together with the count; with three rows selected both reach 3
    ' by the third call.
    sspbProgress.Value += 1

    'If the current operation is about to end, hook the row index
    'manager back up.
    If _opProg.IsDone Then
      ' Attaches ManageRowIndices again just before the last row goes, so row indices are managed
      ' once the grid changes after the batch.
      AddHandler grid.GridChanged, AddressOf ManageRowIndices
    End If
  End Sub

  ''' <summary>
  ''' Closes a delete batch after its last row: clears the progress bar and counter and ends the
  ''' update started in KeyDown, so the grid repaints once for the whole batch.
  ''' </summary>
  Private Sub grid_AfterDeleteRow(ByVal sender As Object,
                                  ByVal e As RowColEventArgs) _
      Handles gridUserDefCons.AfterDeleteRow, gridPreDefCons.AfterDeleteRow

    Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)

    'If the current operation is ending make sure to reset the
    'progress stuffs
    If _opProg.IsDone Then
      ResetGeneralProgressBar(0, 0, 0, True, 0, "")
      _opProg.Reset(0, 0)
      grid.EndUpdate()
    End If

  End Sub

  ''' <summary>
  ''' Ctrl down arms drag mode; Delete prepares a batch delete by sizing the progress to the
  ''' selected row count and pausing repaint and row index handling until the row delete handlers
  ''' finish.
  ''' </summary>
  Private Sub gridUserDefCons_KeyDown(
      ByVal sender As Object, ByVal e As KeyEventArgs) _
      Handles gridUserDefCons.KeyDown

    If e.KeyCode = Keys.ControlKey Then
      EnterDragMode()
    ElseIf e.KeyCode = Keys.Delete Then
      Dim rc As Integer = SelectedRowCount(gridUserDefCons, True)
      _opProg.Reset(rc, 0)
      ResetGeneralProgressBar(rc, 0, 0, True, 0, "Deleting")
      gridUserDefCons.BeginUpdate()
      RemoveHandler gridUserDefCons.GridChanged, AddressOf ManageRowIndices
    End If

  End Sub

  ''' <summary>
  ''' Same delete preparation as the user-defined grid; this grid has no Ctrl drag mode.
  ''' </summary>
  Private Sub gridPreDefCons_KeyDown(
      ByVal sender As Object, ByVal e As KeyEventArgs) _
      Handles gridPreDefCons.KeyDown

    If e.KeyCode = Keys.Delete Then
      Dim rc As Integer = SelectedRowCount(gridPreDefCons, True)
      _opProg.Reset(rc, 0)
      ResetGeneralProgressBar(rc, 0, 0, True, 0, "Deleting")
      gridPreDefCons.BeginUpdate()
      RemoveHandler gridPreDefCons.GridChanged, AddressOf ManageRowIndices
    End If

  End Sub

  ''' <summary>
  ''' Releasing Ctrl ends drag mode and restores the default cursor.
  ''' </summary>
  Private Sub gridUserDefCons_KeyUp(
      ByVal sender As Object, ByVal e As KeyEventArgs) _
      Handles gridUserDefCons.KeyUp

    If e.KeyCode = Keys.ControlKey Then
      ExitDragMode()
    End If

  End Sub

  ''' <summary>
  ''' Shows the PROP_DESCS text for the column under the mouse as a tooltip.
  ''' </summary>
  Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
    Handles gridUserDefCons.MouseMove, gridPreDefCons.MouseMove

    C1Common.UtilFuncs.HandleAllToolTip(CType(sender, C1.Win.C1FlexGrid.C1FlexGrid),
                                        PROP_DESCS, toolTip, 13, e, True, False,
                                        True, 8, True)

  End Sub

  ''' <summary>
  ''' Selection changes may change whether delete and edit are possible, so both buttons are
  ''' recomputed.
  ''' </summary>
  Private Sub gridUserDefCons_SelChange(ByVal sender As Object, ByVal e As EventArgs) _
      Handles gridUserDefCons.SelChange

    ManageDeleteUserDefConsButton()
    ManageEditUserDefRespDataButton()

  End Sub

  Private Sub gridPreDefCons_SelChange(ByVal sender As Object, ByVal e As EventArgs) _
      Handles gridPreDefCons.SelChange

    ManageDeletePreDefConsButton()
    ManageEditPreDefRespDataButton()

  End Sub

  ''' <summary>
  ''' Enables delete when at least one row is selected and returns the new state.
  ''' </summary>
  Private Function ManageDeleteUserDefConsButton() As Boolean
    btnDelUserDefCons.Enabled = (SelectedRowCount(gridUserDefCons, False) > 0)
    Return btnDelUserDefCons.Enabled
  End Function

  Private Function ManageDeletePreDefConsButton() As Boolean
    btnDelPreDefCons.Enabled = (SelectedRowCount(gridPreDefCons, False) > 0)
    Return btnDelPreDefCons.Enabled
  End Function

  ''' <summary>
  ''' Enabled only when exactly one row is selected, since the editor works on one constraint. When
  ''' real-time checking is on and that constraint's response data check reports messages, a 13x13
  ''' icon is shown beside text moved to the right; otherwise the button text is centered with no
  ''' image.
  ''' </summary>
  Private Function _
    ManageEditUserDefRespDataButton() As Boolean

    btnEditUserDefRespData.Enabled =
      (SelectedRowCount(gridUserDefCons, False) = 1)

    Dim sc As ModelConstraint = GetSelectedUserDefCon()
    btnEditUserDefRespData.TextAlign = ContentAlignment.MiddleCenter
    ' The image and alignment are cleared first so a warning icon from an earlier selection never
    ' stays behind.
    btnEditUserDefRespData.Image = Nothing

    If sc Is Nothing Then
      Return btnEditUserDefRespData.Enabled

    Else
      If Me.RealTimeErrorCheck Then
        Dim cats As Log = sc.CheckAllResponseData(Nothing)

        If Not cats.IsEmpty Then
          btnEditUserDefRespData.TextAlign = ContentAlignment.MiddleRight
          btnEditUserDefRespData.Image = cats.IconImage(13, 13)
        End If
      End If
      Return btnEditUserDefRespData.Enabled
    End If

  End Function

  ''' <summary>
  ''' Predefined-grid twin of ManageEditUserDefRespDataButton, with the same one-row rule and
  ''' warning icon.
  ''' </summary>
  Private Function _
    ManageEditPreDefRespDataButton() As Boolean

    btnEditPreDefRespData.Enabled =
      (SelectedRowCount(gridPreDefCons, False) = 1)

    Dim sc As ModelConstraint = GetSelectedPreDefCon()
    btnEditPreDefRespData.TextAlign = ContentAlignment.MiddleCenter
    btnEditPreDefRespData.Image = Nothing

    If sc Is Nothing Then
      Return btnEditPreDefRespData.Enabled

    Else
      If Me.RealTimeErrorCheck Then
        Dim cats As Log = sc.CheckAllResponseData(Nothing)

        If Not cats.IsEmpty Then
          btnEditPreDefRespData.TextAlign = ContentAlignment.MiddleRight
          btnEditPreDefRespData.Image = cats.IconImage(13, 13)
        End If
      End If
      Return btnEditPreDefRespData.Enabled
    End If

  End Function

#Region " Drag Drop "

  ''' <summary>
  ''' Drag mode only changes this flag and the cursor; the MouseDown handler reads the flag to
  ''' decide whether to start a drag.
  ''' </summary>
  Private Sub EnterDragMode()
    _inDragMode = True
    gridUserDefCons.Cursor = Cursors.Hand
  End Sub

  Private Sub ExitDragMode()
    _inDragMode = False
    gridUserDefCons.Cursor = Cursors.Default
  End Sub

  ''' <summary>
  ''' A copy drop adds a clone in the current model with its references resolved and a name made
  ''' unique against the model's constraints; any other effect adds the dropped object itself.
  ''' </summary>
  Private Sub DropConstraint(dropped As ModelConstraint,
                             effect As DragDropEffects)

    If effect = DragDropEffects.Copy Then
      dropped = CType(dropped.Clone(myModel, False), ModelConstraint)
      dropped.ResolveAllReferences()
      dropped.StringID =
        GenerateTempName(dropped.StringID, 1, myModel.Constraints, True, False)
    End If

    myModel.Constraints.Add(dropped)
  End Sub

  ''' <summary>
  ''' Drop data holding one constraint, as stored under the ModelConstraint type.
  ''' </summary>
  Private Sub DropSingleCon(e As DragEventArgs)
    Dim dropped As ModelConstraint =
      CType(e.Data.GetData(GetType(ModelConstraint)), ModelConstraint)
    ' The effect comes from AllowedEffect, so it is the effect the drag source offered; the drag
    ' started in MouseDown offers Copy.
    DropConstraint(dropped, e.AllowedEffect)
  End Sub

  ''' <summary>
  ''' Drop data holding several constraints in a linked list; each one goes through DropConstraint
  ''' with the same effect, in list order.
  ''' </summary>
  Private Sub DropMultipleCons(e As DragEventArgs)

    Dim dropped As Common.Collections.LinkedList(Of ModelConstraint) =
      CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of ModelConstraint))),
            Common.Collections.LinkedList(Of ModelConstraint))

    For Each mc As ModelConstraint In dropped
      DropConstraint(mc, e.AllowedEffect)
    Next

  End Sub

  Private Sub gridUserDefCons_DragDrop(
      ByVal sender As Object, ByVal e As DragEventArgs) _
      Handles gridUserDefCons.DragDrop

    ' A single constraint is checked before a list, so data that offers both formats is dropped as
    ' one constraint.
    Dim listType As Type = GetType(Common.Collections.LinkedList(Of ModelConstraint))
    Dim oneType As Type = GetType(ModelConstraint)

    'If the data is other than what we allow, then leave.
    If e.Data.GetDataPresent(oneType) Then
      DropSingleCon(e)
    ElseIf e.Data.GetDataPresent(listType) Then
      DropMultipleCons(e)
    End If

    ' Drag mode ends after every drop, whatever the data, so the cursor does not stay a hand.
    ExitDragMode()

  End Sub

  ''' <summary>
  ''' Accepts only a constraint or a list of constraints and always as a copy; other data shows the
  ''' no-drop effect.
  ''' </summary>
  Private Sub gridUserDefCons_DragOver(
      ByVal sender As Object, ByVal e As DragEventArgs) _
      Handles gridUserDefCons.DragOver

    Dim listType As Type = GetType(Common.Collections.LinkedList(Of ModelConstraint))
    Dim oneType As Type = GetType(ModelConstraint)

    'If the data is other than what we allow, then leave.
    If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(oneType) Then
      e.Effect = DragDropEffects.Copy
    Else
      e.Effect = DragDropEffects.None
    End If

  End Sub

  Private Sub gridUserDefCons_MouseDown(
      ByVal sender As Object,
      ByVal e As MouseEventArgs) _
      Handles gridUserDefCons.MouseDown

    ' Starts a copy drag of the selected rows' bound constraints; outside drag mode a mouse down
    ' acts normally on the grid.
    If _inDragMode Then
      'Initiate Copy Drag/Drop
      gridUserDefCons.DoDragDrop(
        GetSelectedBoundRowItems(Of ModelConstraint)(gridUserDefCons, True),
        DragDropEffects.Copy)
    End If

  End Sub

#End Region

#End Region

#Region " Methods "

  ''' <summary>
  ''' Records the list's state before the grid sorts it, labelled with the sorted column's caption,
  ''' so the sort can later be undone.
  ''' </summary>
  Private Sub grid_BeforeSort(sender As Object, e As SortColEventArgs) _
      Handles gridPreDefCons.BeforeSort, gridUserDefCons.BeforeSort

    Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)

    ' Nothing is recorded when the grid's data source is not sortable, so AfterSort pushes nothing
    ' either.
    Dim iso As ISortable(Of ModelConstraint) =
      TryCast(grid.DataSource, ISortable(Of ModelConstraint))

    If iso IsNot Nothing Then
      _mcSortUndo = New UndoableSort(Of ModelConstraint)(
          iso, "Sort model constraint list by """ &
               grid.Cols(e.Col).Caption & """")
    End If
  End Sub

  ''' <summary>
  ''' Completes the record from BeforeSort: the comparer after sorting is the state a redo restores,
  ''' and the record then goes onto the undo stack.
  ''' </summary>
  Private Sub grid_AfterSort(sender As Object, e As SortColEventArgs) _
      Handles gridPreDefCons.AfterSort, gridUserDefCons.AfterSort

    Dim iso As ISortable(Of ModelConstraint) =
      TryCast(CType(sender, C1FlexGrid).DataSource, ISortable(Of ModelConstraint))

    If iso IsNot Nothing Then
      'Record the comparer that was applied by the sort.
      _mcSortUndo.NewComparer = iso.Comparer

      'Push the sort onto the undo stack.
      UndoStack.Push(_mcSortUndo)
    End If
  End Sub

  ''' <summary>
  ''' Raised by the bound lists when a sort is applied; marks the form for rechecking.
  ''' </summary>
  Private Sub modConsList_SortApplied(ByVal who As ISortable(Of ModelConstraint),
                                      ByVal args As EventArgs)
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  ''' <summary>
  ''' Runs the single-constraint test on every bound row of both grids, sets each row's error marks,
  ''' and merges both result sets into the one log it returns.
  ''' </summary>
  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log

    'Ensure that the log object exists.
    ValidateLog(errLog)

    'Update the error indicators for rows in the grids.
    errLog.Merge({UpdateRowErrors(gridPreDefCons, Function(r As ModelConstraint) _
                                                    MyModelDataTester.Test(r), True, False)})
    errLog.Merge({UpdateRowErrors(gridUserDefCons, Function(r As ModelConstraint) _
                                                    MyModelDataTester.Test(r), True, False)})

    Return errLog
  End Function

  ''' <summary>
  ''' Subscribes to value changes of the constraint's columns shown in the grids; Nothing is
  ''' ignored, which lets callers pass an absent old or new value.
  ''' </summary>
  Private Sub AddConstraintListeners(con As ModelConstraint)
    If con Is Nothing Then Return

    AddAllValueChangeEvents(con, "StringID", "Notes", "Units", "ImprovementType",
                            "EvaluationMode", "IsSelected", "UseSingleValueResponse",
                            "UsePeriodResponses", "UseCumulativeResponses")
  End Sub

  ''' <summary>
  ''' Unsubscribes the same property names that AddConstraintListeners subscribes, so the two must
  ''' be changed together.
  ''' </summary>
  Private Sub RemoveConstraintListeners(con As ModelConstraint)
    If con Is Nothing Then Return

    RemoveAllValueChangeEvents(con, "StringID", "Notes", "Units", "ImprovementType",
                            "EvaluationMode", "IsSelected", "UseSingleValueResponse",
                            "UsePeriodResponses", "UseCumulativeResponses")
  End Sub

  ''' <summary>
  ''' Casts the grid's data source back to a constraint list; the cast fails if the grid is bound to
  ''' anything else.
  ''' </summary>
  Private Function GetPreDefConGridDataSource() As Common.Collections.IList(Of ModelConstraint)
    Return CType(gridPreDefCons.DataSource, Common.Collections.IList(Of ModelConstraint))
  End Function

  Private Function GetUserDefConGridDataSource() As Common.Collections.IList(Of ModelConstraint)
    Return CType(gridUserDefCons.DataSource, Common.Collections.IList(Of ModelConstraint))
  End Function

  ''' <summary>
  ''' Returns the constraint at the cursor row only when exactly one row is selected, otherwise
  ''' Nothing.
  ''' </summary>
  Private Function GetSelectedPreDefCon() As ModelConstraint
    Return If(SelectedRowCount(gridPreDefCons, False) = 1,
              GetPreDefCon(gridPreDefCons.Row), Nothing)
  End Function

  ''' <summary>
  ''' Reads the bound constraint of a grid row; the row must be a data row, not a fixed row.
  ''' </summary>
  Private Function GetPreDefCon(ByVal row As Integer) As ModelConstraint
    Return CType(gridPreDefCons.Rows(row).DataSource, ModelConstraint)
  End Function

  Private Function GetSelectedUserDefCon() As ModelConstraint
    Return If(SelectedRowCount(gridUserDefCons, False) = 1,
              GetUserDefCon(gridUserDefCons.Row), Nothing)
  End Function

  Private Function GetUserDefCon(ByVal row As Integer) As ModelConstraint
    Return CType(gridUserDefCons.Rows(row).DataSource, ModelConstraint)
  End Function

  ''' <summary>
  ''' Optional arguments let this be called directly, as the add-count text box does on Enter. Adds
  ''' _num2Add new user-defined constraints with generated names while the grid update is paused,
  ''' then restores the progress bar and controls and focuses the grid.
  ''' </summary>
  Private Sub btnAddNewUserDef_Click(
      Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing) _
      Handles btnAddNewUserDef.Click, cmsItemAddUserDefCons.Click

    Dim newUserCons As IKeyedCollectionWithUndo(Of Guid, ModelConstraint) =
      myModel.Constraints
    Dim baseName As String = "Constraint"
    ' Disables the form's controls for the whole batch.
    SetEnabled(False)

    'Start the count progress store.
    _opProg.Reset(_num2Add, 0)

    'Reset the general progress bar with the first call.
    ResetGeneralProgressBar(_num2Add, 0, 0, True, 0, "Adding")

    gridUserDefCons.BeginUpdate()

    ' Current is advanced before each Add, so the added handlers see the count already moved when
    ' they test IsDone.
    For i As Integer = 1 To _num2Add

      'Increment the count progress.
      _opProg.Current += 1

      Dim tempName As String =
          GenerateTempName(baseName, 1, newUserCons, False, False)

      ' Each new constraint starts maximizing, with internal evaluation and empty units.
      newUserCons.Add(New ModelConstraint(myModel, tempName, "", ImprovementType.Maximize,
                              True, True, False, ResponseFunction.EvaluationModeEnum.Internal))
      ' Each new name is generated from the previous one rather than from "Constraint", so the
      ' search for a free name starts from the last name used.
      baseName = tempName
      sspbProgress.Value = i
    Next i

    gridUserDefCons.EndUpdate()
    ResetGeneralProgressBar(0, 0, 0, True, 0, "")
    _opProg.Reset(0, 0)
    SetEnabled(True)

    'When we are done, give the grid the focus.
    gridUserDefCons.Focus()
  End Sub

  ''' <summary>
  ''' A left click opens the prototype menu just below the button.
  ''' </summary>
  Private Sub btnAddNewPreDef_MouseUp(ByVal sender As Object,
                                      ByVal e As MouseEventArgs) _
      Handles btnAddNewPreDef.MouseUp

    If e.Button = MouseButtons.Left Then
      cmAddBtnItems.Show(btnAddNewPreDef, 0, btnAddNewPreDef.Height)
    End If

  End Sub

  ''' <summary>
  ''' Fires for every constraint added to the model: attaches listeners to it, flags rechecking, and
  ''' pushes the add's undo data.
  ''' </summary>
  Private Sub myModel_AddedConstraint(
      ByVal who As Model,
      ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) _
      Handles myModel.AddedConstraint

    AddConstraintListeners(args.Item)
    Me.NeedsChecks(False, True, True, True) = True
    UndoStack.Push(args.UndoPack)
  End Sub

  ''' <summary>
  ''' During a batch the cursor is left alone; after a single add it moves to the new row's Units
  ''' column.
  ''' </summary>
  Private Sub myModel_AddedPredefinedConstraint(
      ByVal who As Model,
      ByVal args As ModifiedListEventArgs(
        Of ModelConstraint)) _
      Handles myModel.AddedPreDefinedConstraint

    'Show the newly added item in the predefined constraints grid.
    If _opProg.IsDone Then
      ' The list index is shifted by the fixed rows; with one fixed row, index 4 lands on grid row
      ' 5.
      gridPreDefCons.Row = args.Index + gridPreDefCons.Rows.Fixed
      gridPreDefCons.Col = gridPreDefCons.Cols("Units").Index
    End If

    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  ''' Same as the predefined case, but the cursor goes to the StringID column so the new name can be
  ''' edited at once.
  ''' </summary>
  Private Sub myModel_AddedUserDefinedConstraint(
      ByVal who As Model,
      ByVal args As ModifiedListEventArgs(
        Of ModelConstraint)) _
      Handles myModel.AddedUserDefinedConstraint

    'Show the newly added item in the user defined constraints grid.
    If _opProg.IsDone Then
      gridUserDefCons.Row = args.Index + gridUserDefCons.Rows.Fixed
      gridUserDefCons.Col = gridUserDefCons.Cols("StringID").Index
    End If

    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  ''' Shows why an add was refused in the addition-failed box.
  ''' </summary>
  Private Sub myModel_AddConstraintCanceled(
      ByVal who As Model,
      ByVal args As ModifyListCanceledEventArgs(
        Of ModelConstraint)) _
      Handles myModel.AddConstraintCanceled

    DisplayCancellationReasons(args, MMAddFailed, True)

  End Sub

  ''' <summary>
  ''' Binds the predefined grid to the model's list, with the empty list as fallback, and wires the
  ''' sort-applied handler.
  ''' </summary>
  Private Sub RebindPreDefConGrid()

    'Update the grid
    RebindGrid(gridPreDefCons, myModel.PreDefinedConstraints, EMPTY_CON_SRC, AddressOf modConsList_SortApplied)
  End Sub

  ''' <summary>
  ''' Same binding as the predefined grid, for the user-defined list.
  ''' </summary>
  Private Sub RebindUserDefConGrid()

    'Update the grid
    RebindGrid(gridUserDefCons, myModel.UserDefinedConstraints, EMPTY_CON_SRC, AddressOf modConsList_SortApplied)
  End Sub

  ''' <summary>
  ''' Lets the user confirm before the cost constraint, or the probability constraint when some
  ''' suboption probabilities are imperfect, is removed; any other removal goes ahead with no
  ''' prompt.
  ''' </summary>
  Private Sub myModel_RemovingConstraint(
      ByVal who As Model,
      ByVal args As ModifyingListEventArgs(
        Of ModelConstraint)) _
      Handles myModel.RemovingConstraint

    'Ask about removal of predefined constraints.
    If MMRemoveBadIdea.WillShow AndAlso Not args.Cancel Then

      Dim costCon As ModelCostConstraint = myModel.CostConstraint
      Dim probCon As ModelProbabilityConstraint = myModel.ProbabilityConstraint
      Dim reminder As Boolean = False

      If (costCon IsNot Nothing AndAlso args.Item.GUIDEquals(costCon)) Then
        MMRemoveBadIdea.Log = New Log(LogCategories.Error,
          "Removing the cost constraint of the model is generally a bad idea.  " &
          "Doing so will result in no consideration of the models cost in " &
          "an optimization run.")

      ElseIf (probCon IsNot Nothing AndAlso args.Item.GUIDEquals(probCon) AndAlso
              (myModel.HasImperfectSuboptionProbabilities(True) OrElse reminder)) Then

        MMRemoveBadIdea.Log = New Log(LogCategories.Error,
          "Removing the total probability constraint of this model is a bad " &
          "idea because there are imperfect probabilities associated with " &
          "some of the suboptions.  Doing so will result in no consideration " &
          "of these probabilities in an optimization run.")
      Else
        ' Not a guarded constraint, so no prompt.
        Return
      End If

      MMRemoveBadIdea.Show()
      If MMRemoveBadIdea.LastResponse = GraphicalMessageManager.OperationResult.No Then
        ' This reason text is what the canceled handler compares against to know the cancellation
        ' came from this prompt.
        args.CancelWithReason("User canceled", LogCategories.Information)
        _iUserCanceled = True
      End If

    End If
  End Sub

  ''' <summary>
  ''' Fires after a constraint has left the model: the open response-data dialog is dismissed if it
  ''' is editing that constraint, listeners are detached, checks are flagged and the undo data is
  ''' pushed.
  ''' </summary>
  Private Sub myModel_RemovedConstraint(
      ByVal who As Model,
      ByVal args As ModifiedListWithUndoEventArgs(
        Of ModelConstraint)) _
      Handles myModel.RemovedConstraint

    If (_editForm IsNot Nothing AndAlso
        _editForm.ResponseFunction Is args.Item) Then

      _editForm.Dismiss(DialogResult.Cancel)
    End If

    RemoveConstraintListeners(args.Item)
    Me.NeedsChecks(False, True, True, True) = True
    UndoStack.Push(args.UndoPack)
  End Sub

  ''' <summary>
  ''' Reports a refused removal, then rebinds both grids and refreshes their row errors so the grids
  ''' show the model lists as they stand after the refusal.
  ''' </summary>
  Private Sub myModel_RemoveConstraintCanceled(
      ByVal who As Model,
      ByVal args As ModifyListCanceledEventArgs(Of ModelConstraint)) _
      Handles myModel.RemoveConstraintCanceled

    Dim showCancelReasons As Boolean = True
    ' When the only logged reason is the user's own "User canceled", no message is shown, since
    ' the user chose it; the flag is cleared either way.
    If _iUserCanceled Then
      Dim cancelLog As Log = args.Log
      If cancelLog.Count = 1 Then
        showCancelReasons = (cancelLog.First.Message <> "User canceled")
      End If
      _iUserCanceled = False
    End If

    If showCancelReasons Then
      DisplayCancellationReasons(args, MMRemoveFailed, True)
    End If
    ' The rebind reloads the rows from the model lists, so a row the grid has dropped is shown
    ' again while its constraint stays in the model.
    RebindPreDefConGrid()
    RebindUserDefConGrid()

    'Update the error indicators for rows in the grids.
    UpdateRowErrors(gridPreDefCons, Function(r As ModelConstraint) _
                                       MyModelDataTester.Test(r), True, False)
    UpdateRowErrors(gridUserDefCons, Function(r As ModelConstraint) _
                                        MyModelDataTester.Test(r), True, False)

  End Sub

  ''' <summary>
  ''' Shows the reasons for a rejected cell edit with the form's property-change message manager.
  ''' </summary>
  Private Sub grid_GridError(sender As Object, e As GridErrorEventArgs) _
      Handles gridPreDefCons.GridError, gridUserDefCons.GridError

    DisplayGridErrorReasons(CType(sender, C1FlexGrid), e, MMPropChangeCanceled)

  End Sub

  ''' <summary>
  ''' Adds the clicked prototype's implementation to the predefined list and puts the cursor in the
  ''' Units column of the focused grid.
  ''' </summary>
  Private Sub conProtoMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim item As StringIDToolStripMenuItem(Of Model.ConstraintPrototype) =
      CType(sender, StringIDToolStripMenuItem(Of Model.ConstraintPrototype))

    myModel.PreDefinedConstraints.Add(item.Item.CreateImpl(myModel))

    gridPreDefCons.Col = gridPreDefCons.Cols("Units").Index
    gridPreDefCons.Focus()

  End Sub

  ''' <summary>
  ''' Disables each prototype entry whose text matches the StringID of a predefined constraint
  ''' already present, so a prototype can be added at most once from this menu.
  ''' </summary>
  Private Sub cmAddBtnItems_Opening(ByVal sender As Object,
                                    ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles cmAddBtnItems.Opening

    For Each tsmi As ToolStripMenuItem In cmAddBtnItems.Items
      tsmi.Enabled = True
      Dim itemName As String = tsmi.Text
      For Each con As ModelConstraint In myModel.PreDefinedConstraints
        If con.StringID = itemName Then
          tsmi.Enabled = False
          Exit For
        End If
      Next
    Next

  End Sub

  ''' <summary>
  ''' Opens the editor for the single selected predefined constraint; nothing happens without
  ''' exactly one selected row.
  ''' </summary>
  Private Sub cmsItemEditPreDefRespData_Click(
      ByVal sender As Object, ByVal e As EventArgs) _
      Handles btnEditPreDefRespData.Click, cmsItemEditPreDefRespData.Click

    Dim selRow As ModelConstraint = GetSelectedPreDefCon()

    If selRow IsNot Nothing Then
      EditResponseData(selRow, myModel.PreDefinedConstraints, gridPreDefCons)
    End If

  End Sub

  Private Sub cmsItemEditUserDefRespData_Click(
      ByVal sender As Object, ByVal e As EventArgs) _
      Handles btnEditUserDefRespData.Click, cmsItemEditUserDefRespData.Click

    Dim selRow As ModelConstraint = GetSelectedUserDefCon()

    If selRow IsNot Nothing Then
      EditResponseData(selRow, myModel.UserDefinedConstraints, gridUserDefCons)
    End If

  End Sub

  ''' <summary>
  ''' Deletes the selected rows' constraints from the model's combined constraint collection, so the
  ''' removing prompt and canceled handlers apply as for any removal.
  ''' </summary>
  Private Sub cmsItemPreDefDelete_Click(
      ByVal sender As Object, ByVal e As EventArgs) _
      Handles btnDelPreDefCons.Click, cmsItemPreDefDelete.Click

    DeleteSelectedItems(gridPreDefCons, myModel.Constraints, False)

  End Sub

  Private Sub cmsItemUserDefDelete_Click(
      ByVal sender As Object, ByVal e As EventArgs) _
      Handles btnDelUserDefCons.Click, cmsItemUserDefDelete.Click

    DeleteSelectedItems(gridUserDefCons, myModel.Constraints, False)

  End Sub

  ''' <summary>
  ''' Updates the context menu for the current selection: delete needs at least one row, editing
  ''' exactly one, and the copy items need at least one data row in the grid.
  ''' </summary>
  Private Sub cmsPreDefCons_Opening(
      ByVal sender As Object,
      ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles cmsPreDefCons.Opening

    Dim rowCount As Integer = SelectedRowCount(gridPreDefCons, False)
    cmsItemPreDefDelete.Enabled = (rowCount > 0)
    cmsItemEditPreDefRespData.Enabled = (rowCount = 1)
    cmsItemPreConCopyWithHead.Enabled = (gridPreDefCons.Rows.Count > gridPreDefCons.Rows.Fixed)
    cmsItemPreConCopyWithoutHead.Enabled = (gridPreDefCons.Rows.Count > gridPreDefCons.Rows.Fixed)

    'Do the singular/plural thing
    cmsItemPreDefDelete.Text = "Delete Constraint"
    ' Plural text carries the count: 3 rows gives "Delete Constraints (3)", 0 rows gives "Delete
    ' Constraints (0)", 1 row gives "Delete Constraint".
    If rowCount <> 1 Then cmsItemPreDefDelete.Text &= "s (" & rowCount & ")"

    'Get the currently selected item and enable the item if
    'there are messages for it.
    Dim con As ModelConstraint = GetSelectedPreDefCon()
    ' Enabled only for one selected constraint whose own test reports messages; the text names it,
    ' e.g. Show All "X" Messages.
    With cmsItemPreDefShowAllMsgs
      .Enabled = (con IsNot Nothing AndAlso Not MyModelDataTester.Test(con).IsEmpty)
      .Text = "Show All"

      'Set the display message
      If con IsNot Nothing Then
        .Text &= " """ & con.StringID & """"
      End If

      .Text &= " Messages"
    End With
  End Sub

  ''' <summary>
  ''' Same enabling and wording as the predefined menu, plus copy, paste and add items; the paste
  ''' count comes from constraints held on the clipboard under the "Archive" format.
  ''' </summary>
  Private Sub cmsUserDefCons_Opening(
      ByVal sender As Object,
      ByVal e As System.ComponentModel.CancelEventArgs) _
      Handles cmsUserDefCons.Opening

    Dim rowCount As Integer = SelectedRowCount(gridUserDefCons, False)
    cmsItemEditUserDefRespData.Enabled = (rowCount = 1)
    cmsItemUserDefDelete.Enabled = (rowCount > 0)
    cmsItemUserDefCopy.Enabled = (rowCount > 0)
    cmsItemUserDefCopyClip.Enabled = (rowCount > 0)
    cmsItemUserConCopyWithHead.Enabled = (gridUserDefCons.Rows.Count > gridUserDefCons.Rows.Fixed)
    cmsItemUserConCopyWithoutHead.Enabled = (gridUserDefCons.Rows.Count > gridUserDefCons.Rows.Fixed)

    Dim iAvailableToPaste As Integer = UtilFuncs.ClipboardCount(Of ModelConstraint)("Archive", True)
    cmsItemUserDefPasteClip.Enabled = (iAvailableToPaste > 0)

    'Do the singular/plural thing
    cmsItemUserDefDelete.Text = "Delete Constraint"
    If rowCount <> 1 Then cmsItemUserDefDelete.Text &= "s (" & rowCount & ")"
    cmsItemUserDefCopy.Text = "Copy Constraint"
    If rowCount <> 1 Then cmsItemUserDefCopy.Text &= "s (" & rowCount & ")"
    cmsItemUserDefCopyClip.Text = "Copy Constraint"
    If rowCount <> 1 Then cmsItemUserDefCopyClip.Text &= "s (" & rowCount & ")"
    cmsItemUserDefCopyClip.Text &= " to Clipboard"
    cmsItemUserDefPasteClip.Text = "Paste Constraint"
    If iAvailableToPaste <> 1 Then cmsItemUserDefPasteClip.Text &= "s (" & iAvailableToPaste & ")"
    cmsItemUserDefPasteClip.Text &= " from Clipboard"

    'Add Constraint item
    gridUserDefCons.Focus()
    cmsItemAddUserDefCons.Text = "Add Constraint"
    ' Shows the batch size when it is not 1, e.g. "Add Constraints (5)".
    If _num2Add <> 1 Then cmsItemAddUserDefCons.Text &= "s (" & _num2Add & ")"

    'Get the currently selected item and enable the item if
    'there are messages for it.
    Dim con As ModelConstraint = GetSelectedUserDefCon()
    With cmsItemUserDefShowAllMsgs
      .Enabled = (con IsNot Nothing AndAlso Not MyModelDataTester.Test(con).IsEmpty)
      .Text = "Show All"

      'Set the display message
      If con IsNot Nothing Then
        .Text &= " """ & con.StringID & """"
      End If

      .Text &= " Messages"
    End With
  End Sub

  ''' <summary>
  ''' Enter validates the text directly and adds only if validation passes, and it is marked handled
  ''' so the key goes no further; Escape puts back the last accepted count.
  ''' </summary>
  Private Sub txtNum2Add_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtNum2Add.KeyPress

    If e.KeyChar = ChrW(Keys.Enter) Then
      Dim evt As System.ComponentModel.CancelEventArgs = New System.ComponentModel.CancelEventArgs
      txtNum2Add_Validating(sender, evt)
      If Not evt.Cancel Then
        btnAddNewUserDef_Click(sender, e)
      End If
      e.Handled = True

      'If the user want to revert back to the old value with the escape key...
    ElseIf e.KeyChar = ChrW(Keys.Escape) Then
      txtNum2Add.Text = _num2Add.ToString()

    End If
  End Sub

  ''' <summary>
  ''' Accepts only an integer from 1 to 5000: "0" parses but is too small, and "abc" fails to parse
  ''' and leaves 0; either way the stored count stays unchanged and an error is shown.
  ''' </summary>
  Private Sub txtNum2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating

    'Validate the user entered data.
    Dim tempNum2Add As Integer = 0
    Dim res As Boolean = Integer.TryParse(txtNum2Add.Text, tempNum2Add)

    'Cancel only if nothing could be parsed or the integer is not in [1, 5000]
    e.Cancel = (Not res OrElse tempNum2Add < 1 OrElse tempNum2Add > 5000)

    'If there is good data, save it and leave...
    If Not e.Cancel Then
      _num2Add = tempNum2Add

      'otherwise alert the user to a non-integer value in the Number to add text
      'box.
    Else
      DisplayAddCountFieldErrorReasons(tempNum2Add, res, 5000, MMPropChangeCanceled)
    End If

  End Sub

  ''' <summary>
  ''' Duplicates the selected user-defined constraints through DropConstraint, the same path a copy
  ''' drop takes.
  ''' </summary>
  Private Sub cmsItemUserDefCopy_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemUserDefCopy.Click

    TMOForm.DuplicateItems(Of ModelConstraint)(gridUserDefCons, AddressOf DropConstraint)

  End Sub

  Private Sub cmsItemUserConCopyWithHead_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemUserConCopyWithHead.Click

    CopyGridData(gridUserDefCons, CType(3, ClipboardCopyModeEnum))

  End Sub

  Private Sub cmsItemUserConCopyWithoutHead_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemUserConCopyWithoutHead.Click

    CopyGridData(gridUserDefCons, CType(0, ClipboardCopyModeEnum))

  End Sub

  Private Sub cmsItemPreConCopyWithHead_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemPreConCopyWithHead.Click

    CopyGridData(gridPreDefCons, CType(3, ClipboardCopyModeEnum))

  End Sub

  Private Sub cmsItemPreConCopyWithoutHead_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemPreConCopyWithoutHead.Click

    CopyGridData(gridPreDefCons, CType(0, ClipboardCopyModeEnum))

  End Sub

  ''' <summary>
  ''' Shows every message from the single-constraint test for the selected user-defined constraint,
  ''' headed with its type and ID.
  ''' </summary>
  Private Sub cmsItemUserDefShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemUserDefShowAllMsgs.Click

    Dim con As ModelConstraint = GetSelectedUserDefCon()
    If con IsNot Nothing Then
      TMOForm.MMShowAllMessages.HeaderText =
        "The following are all reported messages of " & con.GetTypeAndIDString()
      TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(con))
    End If

  End Sub

  Private Sub cmsItemPreDefShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemPreDefShowAllMsgs.Click

    Dim con As ModelConstraint = GetSelectedPreDefCon()
    If con IsNot Nothing Then
      TMOForm.MMShowAllMessages.HeaderText =
        "The following are all reported messages of " & con.GetTypeAndIDString()
      TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(con))
    End If

  End Sub

  ''' <summary>
  ''' Places the selected user-defined constraints on the clipboard under the "Archive" format, the
  ''' one the paste count and paste item read.
  ''' </summary>
  Private Sub cmsItemUserDefCopyClip_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemUserDefCopyClip.Click

    UtilFuncs.CopyItemsToClipboard(Of ModelConstraint)(
      GetSelectedBoundRowItems(Of ModelConstraint)(gridUserDefCons, False),
      "Archive", Nothing, Nothing)

  End Sub

  ''' <summary>
  ''' Pastes clipboard constraints into the model's constraints and shows whatever problems were
  ''' logged; an empty log means no dialog.
  ''' </summary>
  Private Sub cmsItemUserDefPasteClip_Click(ByVal sender As Object, ByVal e As EventArgs) _
      Handles cmsItemUserDefPasteClip.Click

    Dim pasteLog As Log = New Log()
    UtilFuncs.PasteItemsFromClipboard(Of ModelConstraint)(myModel.Constraints, pasteLog, True, myModel)
    If Not pasteLog.IsEmpty Then
      TMOForm.MMPasteErrors.Show(pasteLog)
    End If

  End Sub

#Region " Discrete Editing Form Methods "

#Region " Response Function Editing Form "

  ''' <summary>
  ''' Called when the dialog switches to another response function: the previously edited constraint
  ''' gets its listeners back, the new one loses them, and the grid cursor follows the new one.
  ''' </summary>
  Private Sub respFuncFrm_SelectedResponseFunctionChanged(
      ByVal sender As Object,
      ByVal args As ModifiedValueEventArgs(Of ResponseFunction))

    If _extDat IsNot Nothing Then
      _editCon = CType(args.NewValue, ModelConstraint)

      'Stop sync'ing with the constraint being overwritten/removed
      'and start sync'ing with the newly added one.
      AddConstraintListeners(CType(args.OldValue, ModelConstraint))
      RemoveConstraintListeners(_editCon)

      ' Searches by reference rather than equality, so the exact object is found; with one fixed
      ' row, index 2 gives grid row 3, and a missing object gives row -1.
      Dim reindex As Integer = _extDat.rfList.IndexOf(args.NewValue, ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
      _extDat.grid.Row = If(reindex = -1, -1, reindex + _extDat.grid.Rows.Fixed)
    End If
  End Sub

  ''' <summary>
  ''' Opens the modal response-data editor on one constraint, letting it browse the others in the
  ''' given list; listeners stay detached from the edited constraint while the dialog is open.
  ''' </summary>
  Private Sub EditResponseData(ByVal ofCon As ModelConstraint,
                               ByVal others As Common.Collections.IReadOnlyList(Of ModelConstraint),
                               ByVal otherGrid As C1FlexGrid)

    If ofCon IsNot Nothing Then
      RemoveConstraintListeners(ofCon)
      _editCon = ofCon

      ' A response-function view over the list, shared with the dialog and the selection handler
      ' so the grid row can be found from the dialog's choice.
      Dim rfView As ListBaseView(Of ModelConstraint, ResponseFunction) =
        New ListBaseView(Of ModelConstraint, ResponseFunction)(others)
      _extDat.rfList = rfView
      _extDat.grid = otherGrid

      Using frm As frmEditDiscreteResponseData =
          New frmEditDiscreteResponseData(ofCon, MyUtilities, rfView)

        AddHandler frm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
        ' Stored only while the dialog is shown, so the removed handler can close it; the handler
        ' is detached after it returns.
        _editForm = frm
        frm.ShowDialog()
        _editForm = Nothing
        RemoveHandler frm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
      End Using

      ' Uses _editCon rather than ofCon because the dialog may have switched constraints; the one
      ' open at the end gets its listeners back and the form is flagged for rechecking.
      AddConstraintListeners(_editCon)
      _editCon = Nothing
      Me.NeedsChecks(False, True, True, True) = True
    End If
  End Sub

#End Region

#End Region

#End Region

End Class
