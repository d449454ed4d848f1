' Edits a model's functions and the performance measures of one selected function, using two
' grids. Selecting a single row in gridFuncs rebinds gridPerfMeas, and the value-change listeners
' on the measures are detached before each rebind and reattached after it. List-change events from
' a function record undo packs and request an error check. Grid sorts become undoable: a sort
' object is created in BeforeSort and completed in AfterSort. A Delete-key deletion is counted row
' by row so that the selection refresh runs only once. Response data is edited in a modal dialog,
' and listeners on the measure being edited stay off until the dialog closes.
Option Strict On

Imports Util
Imports Util.UtilFuncs
Imports frmb = Common.Application.GUI.frmBase
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Collections.Extensions
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Common.Logging
Imports Common.Logging.GUI
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.GUI.Util
Imports Common.GUI.Util.UtilFuncs
Imports Common.Util
Imports Common.Wizard.GUI

''' <summary>
''' Shows model functions and their performance measures, keeping buttons, menus, listeners and
''' error markers in step with what each grid shows.
''' </summary>
Public Class frmEditModelFunctionPerfMeasures
	Inherits TMOModelForm

	''' <summary>
	''' Built once by the shared constructor: each EvaluationModeEnum name followed by "|". Two
	''' values named X and Y give "X|Y|". OnLoad uses it as the combo list of the EvaluationMode
	''' column.
	''' </summary>
	Private Shared EVAL_MODE_COMBO_STR As String
    ''' <summary>
    ''' Shown by DisplayCancellationReasons when removing a performance measure from a function is
    ''' canceled; all three managers use the OK style at 500 by 125.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
	Protected Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
	Protected Shared ReadOnly MMPerfMeasDropFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Performance Measure Drop Failed")
    ''' <summary>
    ''' Empty list that gridPerfMeas is bound to while the model is swapped or the form closes, so
    ''' the grid never points at measures from an old model.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PERFMEAS_SRC As New StringIDObservableKeyedBindingList(Of ModelPerformanceMeasure)
    ''' <summary>
    ''' Empty list that gridFuncs is bound to at the same points as the measure placeholder.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_FUNC_SRC As New UIDObservableKeyedBindingList(Of ModelFunction)
	''' <summary>
	''' Tooltip text for gridFuncs, keyed by property name; grid_MouseMove finds it through
	''' _propDescs.
	''' </summary>
	Private Shared ReadOnly MODFUNC_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String) = _
		New Dictionary(Of String, String)(5) From
			{
				{NameOf(ModelFunction.StringID), "The name of the model function."},
                {NameOf(ModelFunction.BaselineMOP), "The unaltered initial measure of performance value for the model function."},
                {NameOf(ModelFunction.MOPUnits), "The units of the measure of performance of the model function."},
				{NameOf(ModelFunction.Notes), "Any user supplied notes associated with the model function."}
			}
	''' <summary>
	''' Tooltip text for gridPerfMeas columns, keyed by the ModelPerformanceMeasure property each
	''' column shows.
	''' </summary>
	Private Shared ReadOnly PERFMEAS_PROP_DESCRIPTIONS As IReadOnlyDictionary(Of String, String) = _
		New Dictionary(Of String, String)(8) From
			{
				{NameOf(ModelPerformanceMeasure.StringID), "The name of this performance measure."},
				{NameOf(ModelPerformanceMeasure.IsSelected), "Whether or not this performance measure is selected for inclusion in the model."},
				{NameOf(ModelPerformanceMeasure.Baseline), "The unaltered initial value of the performance measure."},
				{NameOf(ModelPerformanceMeasure.Units), "The units in which this performance measure are calculated."},
				{NameOf(ModelPerformanceMeasure.ImprovementType), "The direction of improvement for the performance measure."},
				{NameOf(ModelPerformanceMeasure.EvaluationMode), "The method by which this performance measure will be evaluated."},
				{NameOf(ModelPerformanceMeasure.Notes), "Any user supplied notes associated with the performance measure."}
			}

	''' <summary>
	''' Gray style created in OnLoad with scientific number format "0.000e+00".
	''' </summary>
	Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle
    ''' <summary>
    ''' Maps each grid to its tooltip dictionary. OnLoad fills it and grid_MouseMove reads it with
    ''' the grid that raised the event.
    ''' </summary>
    Private ReadOnly _propDescs As New Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, IReadOnlyDictionary(Of String, String))(3)
	''' <summary>
	''' Number of functions to add at once. Only txtNum2Add_Validating changes it, and only to a
	''' value from 1 to 5000; the add-function menu text shows it when it is not 1.
	''' </summary>
	Private _num2Add As Integer = 1
	''' <summary>
	''' True while the Control key is held in gridFuncs; gridFuncs_MouseDown starts a drag only in
	''' this state.
	''' </summary>
	Private _inDragMode As Boolean = False
	''' <summary>
	''' Created in gridPerfMeas_BeforeSort with the list's state before sorting;
	''' gridPerfMeas_AfterSort sets its new comparer and pushes it.
	''' </summary>
	Private _pmSortUndo As UndoableSort(Of ModelPerformanceMeasure)
	''' <summary>
	''' Same pairing as _pmSortUndo, for the gridFuncs sort handlers.
	''' </summary>
	Private _mfSortUndo As UndoableSort(Of ModelFunction)
    ''' <summary>
    ''' Progress of a Delete-key deletion in gridFuncs. KeyDown sets the total to the number of
    ''' selected rows and each BeforeDeleteRow adds one.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

	''' <summary>
	''' Runs once per process, before any instance, so EVAL_MODE_COMBO_STR is ready when OnLoad
	''' assigns it.
	''' </summary>
	Shared Sub New()
		For Each v In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= v.ToString & "|"
        Next v
	End Sub

	''' <summary>
	''' Builds only the controls, with no model, parent or utilities passed to the base.
	''' </summary>
	Protected Sub New()
		'Must be called first in case controls initialized in here are used by methods such as GetComboLists() that are called by the Base constructor
		InitializeComponent()
	End Sub
	''' <summary>
	''' The base constructor receives the model, parent and utilities before the controls exist.
	''' </summary>
	Public Sub New(ByVal model As Model, ByVal parent As Form, ByVal utils As Utilities)
		MyBase.New(model, parent, utils)

		'	Must be called first in case controls initialized in here are used by methods such as GetComboLists() that are called by the Base constructor
		InitializeComponent()
	End Sub

	''' <summary>
	''' Set only while the response-data dialog is open, so a removed measure that the dialog is
	''' showing can close the dialog.
	''' </summary>
	Private _editForm As frmEditDiscreteResponseData
    ''' <summary>
    ''' Measure whose listeners are detached while the dialog edits it; it follows the dialog's
    ''' selection so the right measure gets its listeners back.
    ''' </summary>
    Private _editPM As ModelPerformanceMeasure = Nothing
    ''' <summary>
    ''' Holds the response-function list handed to the dialog, so a selection made in the dialog can
    ''' be mapped back to a gridPerfMeas row.
    ''' </summary>
    Private ReadOnly _extDat As New ExtData

    ''' <summary>
    ''' The setter order matters. Listeners are removed while the grid is still bound to the old
    ''' list, because RemoveAllPerformanceMeasureListeners reads the grid's current data source.
    ''' Both grids then go to empty lists, the base model is set, the grids are rebound, listeners
    ''' are reattached to the new rows, and the button states are refreshed.
    ''' </summary>
    Public Overrides Property Model() As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            'Removes all performance measure listeners because the grids are similar and if they point to performance measures not in the model then you will have a problem
            RemoveAllPerformanceMeasureListeners()
            'Updates both grids to point to an empty datasource in order to improve performance when setting the model
            RebindGrid(gridPerfMeas, EMPTY_PERFMEAS_SRC, EMPTY_PERFMEAS_SRC, AddressOf perfMeasList_SortApplied)
            RebindGrid(gridFuncs, EMPTY_MOD_FUNC_SRC, EMPTY_MOD_FUNC_SRC, AddressOf funcList_SortApplied)

            MyBase.Model = value
            RebindPerfMeasGrid()
            RebindModFuncGrid()
            AddAllPerformanceMeasureListeners()
            ManageAddPerfMeasButton()
            ManageDeleteFunctionsButton()
            ManageDeletePerfMeasuresButton()
            ManageEditResponseDataButton()
            ManagePerfMeasPanel()
        End Set
    End Property

	''' <summary>
	''' Shared factory so callers can get this form's tester without an instance; GetModelDataTester
	''' forwards to it.
	''' </summary>
	Public Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
		Return New MyModelDataTester(m)
	End Function

	Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
		Return CreateModelDataTester(m)
	End Function

	''' <summary>
	''' Runs the base indicators first, resizes the fixed columns of both grids, refreshes the error
	''' image on the edit-response button, then merges the per-row results for both grids into the
	''' log.
	''' </summary>
	Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.UpdateAllErrorIndicators(errLog)
        AutosizeFixedColumns(gridFuncs)
		AutosizeFixedColumns(gridPerfMeas)
		ManageEditResponseDataButton()
		Return UpdateRowErrorIndicators(errLog)
	End Function

	''' <summary>
	''' Clears row errors of both grids after the base, and calls ManageEditResponseDataButton again
	''' so the button's error image is refreshed.
	''' </summary>
	Protected Overrides Sub ClearErrorIndicators()
		MyBase.ClearErrorIndicators()
		ManageEditResponseDataButton()
		ClearRowErrors(gridPerfMeas, True, False)
        ClearRowErrors(gridFuncs, True, False)
	End Sub

	''' <summary>
	''' Styles and tooltip maps are set up before binding, and the binding comes before the column
	''' data map and combo list are assigned. The button-state calls come last so they see the bound
	''' rows.
	''' </summary>
	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		MyBase.OnLoad(e)

		_disabledStyle = gridPerfMeas.Styles.Add("Disabled")
		_disabledStyle.BackColor = Color.LightGray
		_disabledStyle.Format = "0.000e+00"

		_propDescs(gridFuncs) = MODFUNC_PROP_DESCRIPTIONS

		_propDescs(gridPerfMeas) = PERFMEAS_PROP_DESCRIPTIONS

		' StringID, Baseline and Units are shaded gray, like the disabled style.
		gridPerfMeas.Cols("Baseline").Style.BackColor = Color.LightGray
		gridPerfMeas.Cols("StringID").Style.BackColor = Color.LightGray
		gridPerfMeas.Cols("Units").Style.BackColor = Color.LightGray

		' Both Notes columns use the NotesStyle style, and the CellButtonClick handler added below
		' opens the notes editor for them.
		gridPerfMeas.Cols("Notes").Style = gridPerfMeas.Styles("NotesStyle")
        gridFuncs.Cols("Notes").Style = gridFuncs.Styles("NotesStyle")

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFuncs, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridPerfMeas, True, True)
        AddHandler gridFuncs.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPerfMeas.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

		' Shows the starting count of 1 before the user edits the field.
		txtNum2Add.Text = _num2Add.ToString

		RebindPerfMeasGrid()
		RebindModFuncGrid()
		AddAllPerformanceMeasureListeners()

		RegisterGridForTrimOnPaste(gridFuncs)
        RegisterGridForTrimOnPaste(gridPerfMeas)


		'Workaround for C1 bug in extended combo box in Flex Grid
		gridPerfMeas.Cols("ImprovementType").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ImprovementType)("Name")
		' Uses the pipe-separated enum names built by the shared constructor.
		gridPerfMeas.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR

		ManageAddPerfMeasButton()
		ManageDeleteFunctionsButton()
		ManageDeletePerfMeasuresButton()
		ManageEditResponseDataButton()
		ManagePerfMeasPanel()
	End Sub

	''' <summary>
	''' Listeners are removed before the grids are rebound to the empty lists, because the removal
	''' walks whatever list gridPerfMeas is still bound to.
	''' </summary>
	Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
		RemoveAllPerformanceMeasureListeners()
        RebindGrid(gridPerfMeas, EMPTY_PERFMEAS_SRC, EMPTY_PERFMEAS_SRC, AddressOf perfMeasList_SortApplied)
        RebindGrid(gridFuncs, EMPTY_MOD_FUNC_SRC, EMPTY_MOD_FUNC_SRC, AddressOf funcList_SortApplied)
        MyBase.OnFormClosed(e)
	End Sub

	Protected Overrides ReadOnly Property HelpTopic() As String
		Get
            Return "ModelFunctionPerformanceMeasuresInput.html"
        End Get
	End Property

	Protected Overrides Sub AddModelListeners()
		MyBase.AddModelListeners()

        If myModel IsNot Nothing Then
        End If
    End Sub

	Protected Overrides Sub RemoveModelListeners()
		MyBase.RemoveModelListeners()

        If myModel IsNot Nothing Then
        End If
    End Sub

    Private Sub gridPerfMeas_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPerfMeas.CellButtonClick
        Dim myCol = e.Col
        Dim mySt = gridPerfMeas.Cols("StringID").Index

    End Sub

    ''' <summary>
    ''' Opens the add menu on a left-button release, placed at the button's bottom-left corner (x 0,
    ''' y = button height).
    ''' </summary>
    Private Sub btnAddNewPreDef_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAddPerfMeas.MouseUp
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        cmAddBtnItems.Show(btnAddPerfMeas, 0, btnAddPerfMeas.Height)
    End Sub

    ''' <summary>
    ''' Moves the current cell of gridPerfMeas to the ImprovementType column and gives the grid
    ''' focus.
    ''' </summary>
    Private Sub pmProtoMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        gridPerfMeas.Col = gridPerfMeas.Cols("ImprovementType").Index
        gridPerfMeas.Focus()
    End Sub

    Private Sub cmAddBtnItems_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmAddBtnItems.Opening
        Dim selectedFunc = GetSelectedFunc()
    End Sub
    ''' <summary>
    ''' Called once per deleted row. With three rows selected, KeyDown sets the total to three and
    ''' each call adds one to Current and to the status bar value. Once the store reports done, the
    ''' progress is cleared and the SelChange handler that KeyDown removed is subscribed again.
    ''' </summary>
    Private Sub gridFuncs_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1

        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
            AddHandler gridFuncs.SelChange, AddressOf gridFuncs_SelChange
        End If
    End Sub

	''' <summary>
	''' Runs the selection refresh once, after the last row of the deletion, instead of once per
	''' row.
	''' </summary>
	Private Sub gridFuncs_AfterDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.AfterDeleteRow
		If _opProg.IsDone Then gridFuncs_SelChange()
	End Sub

	Private Sub RebindModFuncGrid()
	End Sub

	Private Sub RebindPerfMeasGrid()
		Dim modFunc = GetSelectedFunc()
        RebindGrid(gridPerfMeas, EMPTY_PERFMEAS_SRC, EMPTY_PERFMEAS_SRC, AddressOf perfMeasList_SortApplied)
    End Sub

	''' <summary>
	''' Returns Nothing unless exactly one row is selected; otherwise returns the item bound to the
	''' grid's current row.
	''' </summary>
	Private Function GetSelectedPerfMeas() As ModelPerformanceMeasure
		If SelectedRowCount(gridPerfMeas, False) <> 1 Then Return Nothing
		Return GetPerfMeas(gridPerfMeas.Row)
	End Function

	''' <summary>
	''' Like GetSelectedPerfMeas, for gridFuncs; many enable states and labels depend on this being
	''' Nothing for zero or several selected rows.
	''' </summary>
	Private Function GetSelectedFunc() As ModelFunction
        If SelectedRowCount(gridFuncs, False) <> 1 Then Return Nothing

        Return GetModFunc(gridFuncs.Row)
    End Function

    ''' <summary>
    ''' DirectCast of an unset data source gives Nothing, which the listener loops check for before
    ''' iterating.
    ''' </summary>
    Private Function GetPerfMeasGridDataSource() As IList(Of ModelPerformanceMeasure)
        Return DirectCast(gridPerfMeas.DataSource, IList(Of ModelPerformanceMeasure))
    End Function

    Private Sub btnAddNewModFunc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewModFunc.Click, cmsItemAddFunc.Click
    End Sub

	''' <summary>
	''' Watches only StringID and Notes on a function; Nothing is ignored.
	''' </summary>
	Private Sub AddModelFunctionListeners(ByVal modFunc As ModelFunction)
		If modFunc Is Nothing Then Return

		AddAllValueChangeEvents(modFunc, NameOf(modFunc.StringID), NameOf(modFunc.Notes))
    End Sub

    Private Sub RemoveModelFunctionListeners(ByVal modFunc As ModelFunction)
        If modFunc Is Nothing Then Return

        RemoveAllValueChangeEvents(modFunc, NameOf(modFunc.StringID), NameOf(modFunc.Notes))
    End Sub
    ''' <summary>
    ''' Watches the five editable measure properties. RemovePerformanceMeasureListeners must name
    ''' the same five so that each add can be undone.
    ''' </summary>
    Private Sub AddPerformanceMeasureListeners(ByVal perfMeas As ModelPerformanceMeasure)
        If perfMeas Is Nothing Then Return

		AddAllValueChangeEvents(perfMeas, NameOf(perfMeas.ImprovementType), NameOf(perfMeas.EvaluationMode), NameOf(perfMeas.Notes), NameOf(perfMeas.IsSelected), NameOf(perfMeas.StringID))
	End Sub

    ''' <summary>
    ''' Attaches listeners to every measure in the list gridPerfMeas is bound to at the time of the
    ''' call.
    ''' </summary>
    Private Sub AddAllPerformanceMeasureListeners()
        Dim perfMeasList = GetPerfMeasGridDataSource()
        If perfMeasList IsNot Nothing Then
            For Each func In perfMeasList
                AddPerformanceMeasureListeners(func)
            Next
        End If
    End Sub

    Private Sub RemovePerformanceMeasureListeners(ByVal perfMeas As ModelPerformanceMeasure)
        If perfMeas Is Nothing Then Return

		RemoveAllValueChangeEvents(perfMeas, NameOf(perfMeas.ImprovementType), NameOf(perfMeas.EvaluationMode), NameOf(perfMeas.Notes), NameOf(perfMeas.IsSelected), NameOf(perfMeas.StringID))
	End Sub

    ''' <summary>
    ''' Must run while the grid is still bound to the list whose listeners were added; after a
    ''' rebind the old measures can no longer be reached here.
    ''' </summary>
    Private Sub RemoveAllPerformanceMeasureListeners()
        Dim perfMeasList = GetPerfMeasGridDataSource()
        If perfMeasList IsNot Nothing Then
            For Each func In perfMeasList
                RemovePerformanceMeasureListeners(func)
            Next
        End If
    End Sub

	Private Function GetModFunc(ByVal row As Integer) As ModelFunction
        Return GetBoundRowItem(Of ModelFunction)(gridFuncs, row)
    End Function
	Private Function GetPerfMeas(ByVal row As Integer) As ModelPerformanceMeasure
        Return GetBoundRowItem(Of ModelPerformanceMeasure)(gridPerfMeas, row)
    End Function
    ''' <summary>
    ''' Shared by both grids; the sender selects which grid's error reasons are shown with the
    ''' property-change-canceled message.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridFuncs.GridError, gridPerfMeas.GridError
        Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        DisplayGridErrorReasons(grid, e, frmb.MMPropChangeCanceled)
    End Sub
	''' <summary>
	''' Shows a hand cursor on gridFuncs while a drag can be started.
	''' </summary>
	Private Sub EnterDragMode()
		_inDragMode = True
        gridFuncs.Cursor = Cursors.Hand
    End Sub
	Private Sub ExitDragMode()
		_inDragMode = False
        gridFuncs.Cursor = Cursors.Default
    End Sub
	''' <summary>
	''' Listeners are added only when the owning function is the one shown, because only its
	''' measures are bound to gridPerfMeas. The undo pack from the event is pushed so the add can be
	''' undone.
	''' </summary>
	Private Sub modFunc_AddedPerformanceMeasure(ByVal who As ModelFunction, ByVal args As ModifiedListWithUndoEventArgs(Of ModelPerformanceMeasure))
		If who Is GetSelectedFunc() Then AddPerformanceMeasureListeners(args.Item)

		MyBase.NeedsErrorCheck = True

		UndoStack.Push(args.UndoPack)
	End Sub

	Private Sub modFunc_AddPerformanceMeasureCanceled(ByVal who As ModelFunction, ByVal args As ModifyListCanceledEventArgs(Of ModelPerformanceMeasure))
		DisplayCancellationReasons(args, MMAddFailed)
    End Sub

	''' <summary>
	''' If the open dialog is editing the removed measure, the dialog is canceled first, then the
	''' measure's listeners are detached and the undo pack is pushed.
	''' </summary>
	Private Sub modFunc_RemovedPerformanceMeasure(ByVal who As ModelFunction, ByVal args As ModifiedListWithUndoEventArgs(Of ModelPerformanceMeasure))
		If (_editForm IsNot Nothing) AndAlso (_editForm.ResponseFunction Is args.Item) Then _editForm.Dismiss(DialogResult.Cancel)

		If who Is GetSelectedFunc() Then RemovePerformanceMeasureListeners(args.Item)

		MyBase.NeedsErrorCheck = True

		UndoStack.Push(args.UndoPack)
	End Sub

	''' <summary>
	''' After a refused removal, the measure grid is rebound and its row errors refreshed, but only
	''' when the affected function is the one shown.
	''' </summary>
	Private Sub modFunc_RemovePerformanceMeasureCanceled(ByVal who As ModelFunction, ByVal args As ModifyListCanceledEventArgs(Of ModelPerformanceMeasure))
		DisplayCancellationReasons(args, MMRemoveFailed)

        If who Is GetSelectedFunc() Then
            RebindPerfMeasGrid()
            UpdateRowErrors(Of ModelPerformanceMeasure)(gridPerfMeas, AddressOf MyModelDataTester.Test, True, False)
        End If
	End Sub

	''' <summary>
	''' Merges the row-error logs of both grids into one log, measures first and then functions.
	''' </summary>
	Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        errLog.Merge(UpdateRowErrors(Of ModelPerformanceMeasure)(gridPerfMeas, AddressOf MyModelDataTester.Test, True, False))
        errLog.Merge(UpdateRowErrors(Of ModelFunction)(gridFuncs, AddressOf MyModelDataTester.Test, True, False))
		Return errLog
	End Function

	''' <summary>
	''' The optional parameters let other code call this directly. Listeners come off the old
	''' measures before the rebind and go on the new ones after it, then the panel caption and
	''' buttons follow the new selection.
	''' </summary>
	Private Sub gridFuncs_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing) Handles gridFuncs.SelChange
        RemoveAllPerformanceMeasureListeners()
		RebindPerfMeasGrid()
        AddAllPerformanceMeasureListeners()
		ManagePerfMeasPanel()
        ManageAddPerfMeasButton()
        ManageDeleteFunctionsButton()
        NeedsErrorCheck = True
	End Sub

	''' <summary>
	''' With a selected function named Pump, the caption reads: Performance Measures of "Pump".
	''' </summary>
	Private Sub ManagePerfMeasPanel()
		Dim selFunc = GetSelectedFunc()

		cspPerfMeas.Text = "Performance Measures"
		If selFunc IsNot Nothing Then cspPerfMeas.Text &= " of """ & selFunc.StringID & """"
    End Sub

	''' <summary>
	''' Enabled for one or more selected function rows; the new state is also returned.
	''' </summary>
	Private Function ManageDeleteFunctionsButton() As Boolean
		btnDelFuncs.Enabled = SelectedRowCount(gridFuncs, False) > 0
		Return btnDelFuncs.Enabled
	End Function

	Private Sub gridPerfMeas_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing) Handles gridPerfMeas.SelChange
		ManageDeletePerfMeasuresButton()
        ManageEditResponseDataButton()
    End Sub

	Private Function ManageDeletePerfMeasuresButton() As Boolean
		btnDelPerfMeass.Enabled = SelectedRowCount(gridPerfMeas, False) > 0
		Return btnDelPerfMeass.Enabled
	End Function

	''' <summary>
	''' Enabled for any selection, but the error check runs only when exactly one measure is
	''' selected and real-time checking is on. A non-empty log puts a 13 by 13 icon on the button
	''' and moves its text right to make room; the alignment and image are reset first so an old
	''' icon never stays.
	''' </summary>
	Private Function ManageEditResponseDataButton() As Boolean
		btnEditRespData.Enabled = SelectedRowCount(gridPerfMeas, False) > 0

		Dim perfMeas = GetSelectedPerfMeas()
		btnEditRespData.TextAlign = ContentAlignment.MiddleCenter
		btnEditRespData.Image = Nothing

		If perfMeas Is Nothing Then Return btnEditRespData.Enabled

        If RealTimeErrorCheck Then
            Dim errLog = perfMeas.CheckAllResponseData(Nothing)
            If Not errLog.IsEmpty Then
                btnEditRespData.TextAlign = ContentAlignment.MiddleRight
                btnEditRespData.Image = errLog.IconImage(13, 13)
            End If
        End If

		Return btnEditRespData.Enabled
	End Function

	''' <summary>
	''' Adding measures needs exactly one selected function.
	''' </summary>
	Private Function ManageAddPerfMeasButton() As Boolean
		btnAddPerfMeas.Enabled = (GetSelectedFunc() IsNot Nothing)
        Return btnAddPerfMeas.Enabled
    End Function

	''' <summary>
	''' Captures the list before the grid sorts it, with a label such as: Sort model function list
	''' by "Name" (Ascending). Nothing is recorded when the data source cannot be sorted.
	''' </summary>
	Private Sub gridFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.BeforeSort
		Dim funcList = TryCast(gridFuncs.DataSource, ISortable(Of ModelFunction))
		If funcList Is Nothing Then Return

        _mfSortUndo = New UndoableSort(Of ModelFunction)(funcList, "Sort model function list by " & ControlChars.Quote & gridFuncs.Cols(e.Col).Caption & ControlChars.Quote & " (" & e.Order.ToString & ")")
    End Sub

	''' <summary>
	''' Needs the object created by BeforeSort for the same sort. It stores the comparer now in
	''' effect and pushes the sort onto the undo stack.
	''' </summary>
	Private Sub gridFuncs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.AfterSort
		Dim funcList = TryCast(gridFuncs.DataSource, ISortable(Of ModelFunction))
		If funcList Is Nothing Then Return
        _mfSortUndo.NewComparer = funcList.Comparer

		UndoStack.Push(_mfSortUndo)
	End Sub

	''' <summary>
	''' Called when the bound list reports an applied sort; refreshing the selection rebinds the
	''' measures of the function at the current row.
	''' </summary>
	Private Sub funcList_SortApplied(ByVal who As ISortable(Of ModelFunction), ByVal args As EventArgs)
		gridFuncs_SelChange()

        'This also signifies a change that needs to be saved.
        'The way above makes changes to what view is shown but doesn't mark the model as having been edited.
        'The following then is intentionally left like this.
		NeedsSaveCheck = True
	End Sub

    ''' <summary>
    ''' Measure sorts are recorded only when a single function is selected, and the function's name
    ''' goes into the undo label.
    ''' </summary>
    Private Sub gridPerfMeas_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPerfMeas.BeforeSort
        Dim perfMeasList = TryCast(gridPerfMeas.DataSource, ISortable(Of ModelPerformanceMeasure))
        If perfMeasList Is Nothing Then Return

		Dim modFunc = GetSelectedFunc()
		If modFunc Is Nothing Then Return

        _pmSortUndo = New UndoableSort(Of ModelPerformanceMeasure)(perfMeasList, "Sort performance measures of """ & modFunc.StringID & """ by " & ControlChars.Quote & gridPerfMeas.Cols(e.Col).Caption & ControlChars.Quote & " (" & e.Order.ToString & ")")
    End Sub

    ''' <summary>
    ''' Uses the same two guards as BeforeSort, so nothing is pushed when BeforeSort skipped
    ''' creating the sort object.
    ''' </summary>
    Private Sub gridPerfMeas_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPerfMeas.AfterSort
        Dim perfMeasList = TryCast(gridPerfMeas.DataSource, ISortable(Of ModelPerformanceMeasure))
        If perfMeasList Is Nothing Then Return
        If GetSelectedFunc() Is Nothing Then Return

        _pmSortUndo.NewComparer = perfMeasList.Comparer

        UndoStack.Push(_pmSortUndo)
    End Sub

    ''' <summary>
    ''' Reordering measures only needs the save flag; the function grid is unchanged.
    ''' </summary>
    Private Sub perfMeasList_SortApplied(ByVal who As ISortable(Of ModelPerformanceMeasure), ByVal args As EventArgs)
		NeedsSaveCheck = True
	End Sub

	Private Sub DropModelFunction(ByVal dropped As ModelFunction, ByVal effect As DragDropEffects)
	End Sub
	''' <summary>
	''' A single function is stored in the drag data under its own type as the format.
	''' </summary>
	Private Sub DropSingleModFunc(ByVal e As DragEventArgs)
		Dim modFuncFormat = GetType(ModelFunction)

		DropModelFunction(DirectCast(e.Data.GetData(modFuncFormat), ModelFunction), e.AllowedEffect)
	End Sub

	''' <summary>
	''' Several functions travel as a LinkedList, and each one is dropped separately with the same
	''' allowed effect.
	''' </summary>
	Private Sub DropMultipleModFuncs(ByVal e As DragEventArgs)
		Dim myFmt = GetType(LinkedList(Of ModelFunction))
		Dim modFuncs = DirectCast(e.Data.GetData(myFmt), LinkedList(Of ModelFunction))

		For Each modFunc In modFuncs
			DropModelFunction(modFunc, e.AllowedEffect)
		Next modFunc
	End Sub

	''' <summary>
	''' The single-item format is checked first; when it is present the list format is ignored.
	''' </summary>
	Private Sub gridFuncs_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridFuncs.DragDrop
		Dim multiFmt = GetType(LinkedList(Of ModelFunction))
        Dim singleFmt = GetType(ModelFunction)

        If e.Data.GetDataPresent(singleFmt) Then
            DropSingleModFunc(e)
            Return
        End If
        If e.Data.GetDataPresent(multiFmt) Then DropMultipleModFuncs(e)
    End Sub

	''' <summary>
	''' Accepts either format, always as a copy; any other data is refused.
	''' </summary>
	Private Sub gridFuncs_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridFuncs.DragOver
		Dim multiFmt = GetType(LinkedList(Of ModelFunction))
		Dim singleFmt = GetType(ModelFunction)
		If e.Data.GetDataPresent(multiFmt) OrElse e.Data.GetDataPresent(singleFmt) Then
			e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

	''' <summary>
	''' Control switches on drag mode. Delete records the number of selected rows as the progress
	''' total and unsubscribes the selection handler, so gridPerfMeas is not rebound once for each
	''' deleted row.
	''' </summary>
	Private Sub gridFuncs_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridFuncs.KeyDown
		If e.KeyCode = Keys.ControlKey Then EnterDragMode()
        If e.KeyCode = Keys.Delete Then
            Dim rowsPerItem As Integer = SelectedRowCount(gridFuncs, True)
            _opProg.Reset(rowsPerItem, 0)
            ResetGeneralProgressBar(rowsPerItem, 0, 0, True, 0, "Deleting")
            RemoveHandler gridFuncs.SelChange, AddressOf gridFuncs_SelChange
        End If
    End Sub

	''' <summary>
	''' On Delete release the SelChange handler is removed and added again. If the deletion did not
	''' finish, the progress is cleared and the refresh is run directly.
	''' </summary>
	Private Sub gridFuncs_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridFuncs.KeyUp
		If e.KeyCode = Keys.ControlKey Then ExitDragMode()
		If e.KeyCode = Keys.Delete Then
			RemoveHandler gridFuncs.SelChange, AddressOf gridFuncs_SelChange
			AddHandler gridFuncs.SelChange, AddressOf gridFuncs_SelChange
			If Not _opProg.IsDone Then
				_opProg.Reset(0, 0)
				ResetGeneralProgressBar(0, 0, 0, True, 0, "")
				gridFuncs_SelChange()
			End If
		End If
    End Sub

	''' <summary>
	''' Drags the selected bound functions as a copy; gridFuncs_DragOver and gridFuncs_DragDrop
	''' accept that data.
	''' </summary>
	Private Sub gridFuncs_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridFuncs.MouseDown
		If _inDragMode Then gridFuncs.DoDragDrop(GetSelectedBoundRowItems(Of ModelFunction)(gridFuncs, True), DragDropEffects.Copy)
    End Sub

	''' <summary>
	''' Shows the column description for whichever grid the mouse is over.
	''' </summary>
	Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridFuncs.MouseMove, gridPerfMeas.MouseMove
        Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
    End Sub


    Private Sub cmsItemDelFunc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemDelFunc.Click, btnDelFuncs.Click
    End Sub

    ''' <summary>
    ''' Opens a MOP-effects view for the single selected function. It gets a new UndoStack, so its
    ''' edits are kept apart from this form's undo history, while the change detector and saver are
    ''' shared.
    ''' </summary>
    Private Sub cmsItemVisMOPEffects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVisMOPEffects.Click
        Dim modFunc = GetSelectedFunc()
        If modFunc IsNot Nothing Then
            Dim frmEff As New frmVisModelTechOptFuncMOPEffects(modFunc, Nothing, New Utilities(New UndoStack, MyChangeDetector, myChangeSaver))
            frmEff.Show()
        End If
    End Sub

	''' <summary>
	''' Enables items by selection count: view needs exactly one, delete and copy need at least one,
	''' and copy-all needs a data row below the fixed rows. Labels are made plural except for one;
	''' three selected gives "Delete Functions (3)" and none gives "Delete Functions (0)".
	''' </summary>
	Private Sub cmsFuncs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsFuncs.Opening
		Dim numFuncs = SelectedRowCount(gridFuncs, False)

		cmsItemVisMOPEffects.Enabled = (numFuncs = 1)
		cmsItemDelFunc.Enabled = (numFuncs > 0)
		cmsItemCopyFunc.Enabled = (numFuncs > 0)
		cmsItemFuncCopyWithHead.Enabled = gridFuncs.Rows.Count > gridFuncs.Rows.Fixed
		cmsItemFuncCopyWithoutHead.Enabled = gridFuncs.Rows.Count > gridFuncs.Rows.Fixed

		cmsItemDelFunc.Text = "Delete Function"
		If numFuncs <> 1 Then cmsItemDelFunc.Text &= "s (" & numFuncs & ")"
		cmsItemCopyFunc.Text = "Copy Function"
		If numFuncs <> 1 Then cmsItemCopyFunc.Text &= "s (" & numFuncs & ")"
		gridFuncs.Focus()


        cmsItemAddFunc.Text = "Add Function"
        If _num2Add <> 1 Then cmsItemAddFunc.Text &= "s (" & _num2Add & ")"

        With cmsItemFuncShowAllMsgs
            Dim modFunc = GetSelectedFunc()
			' Enabled only when the selected function's test log has entries.
			.Enabled = (modFunc IsNot Nothing) AndAlso (Not MyModelDataTester.Test(modFunc).IsEmpty)
			.Text = "Show All"
			If modFunc IsNot Nothing Then .Text &= (" """ & modFunc.StringID & """")
			.Text &= " Messages"
		End With
    End Sub

    Private Sub cmsItemDelPerfMeas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemDelPerfMeas.Click, btnDelPerfMeass.Click
        GetSelectedFunc()
    End Sub

	''' <summary>
	''' Same rules as cmsFuncs_Opening, for measures; editing response data needs exactly one
	''' selected measure.
	''' </summary>
	Private Sub cmsPerfMeas_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsPerfMeas.Opening
		Dim numPerfMeass = SelectedRowCount(gridPerfMeas, False)

		cmsItemDelPerfMeas.Enabled = (numPerfMeass > 0)
		cmsItemPerfMeasCopyWithHead.Enabled = gridPerfMeas.Rows.Count > gridPerfMeas.Rows.Fixed
		cmsItemPerfMeasCopyWithoutHead.Enabled = gridPerfMeas.Rows.Count > gridPerfMeas.Rows.Fixed
		cmsItemEditRespData.Enabled = (numPerfMeass = 1)

        cmsItemDelPerfMeas.Text = "Delete Performance Measure"
        If numPerfMeass <> 1 Then cmsItemDelPerfMeas.Text &= "s (" & numPerfMeass & ")"

		With cmsItemPerfMeasShowAllMsgs
			Dim perfMeas = GetSelectedPerfMeas()
			.Enabled = (perfMeas IsNot Nothing) AndAlso (Not MyModelDataTester.Test(perfMeas).IsEmpty)
			.Text = "Show All"
			If perfMeas IsNot Nothing Then .Text &= (" """ & perfMeas.StringID & """")
			.Text &= " Messages"
		End With
	End Sub

	''' <summary>
	''' Enter runs the same validation as leaving the field and adds functions only if the value was
	''' accepted. Escape puts back the last accepted count.
	''' </summary>
	Private Sub txtNum2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNum2Add.KeyPress
		If e.KeyChar = ControlChars.Cr Then
			Dim evt As New System.ComponentModel.CancelEventArgs
			txtNum2Add_Validating(sender, evt)
			If Not evt.Cancel Then btnAddNewModFunc_Click(sender, e)
			e.Handled = True
			Return
		End If
		If e.KeyChar = ChrW(Keys.Escape) Then
			txtNum2Add.Text = _num2Add.ToString
        End If
    End Sub

	''' <summary>
	''' Accepts whole numbers from 1 to 5000. "12" sets _num2Add to 12, while "0", "5001" or "abc"
	''' cancel. On a failed parse val stays 0, and the success flag lets the error message tell the
	''' two cases apart.
	''' </summary>
	Private Sub txtNum2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
		Dim val As Integer
		Dim success = Integer.TryParse(txtNum2Add.Text, val)
        e.Cancel = Not success OrElse val < 1 OrElse val > 5000
        If Not e.Cancel Then
            _num2Add = val
        Else
            DisplayAddCountFieldErrorReasons(val, success, 5000, frmb.MMPropChangeCanceled)
        End If

    End Sub

    ''' <summary>
    ''' Shared test methods used for grid row markers and for the show-all-messages dialogs, plus a
    ''' wizard entry test on the model.
    ''' </summary>
    Private Class MyModelDataTester
        Inherits ModelDataTester
        ''' <summary>
        ''' Tests the tester's Model whichever wizard entry is passed in.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return Test(Model)
        End Function


        Public Shared Function Test(ByVal modFunc As ModelFunction) As Log
            Return Test(modFunc, New Log)
        End Function
		''' <summary>
		''' Appends the name check result, then lets the function add its own measure checks, to the
		''' given log.
		''' </summary>
		Public Shared Function Test(ByVal modFunc As ModelFunction, ByVal errLog As Log) As Log
	        ValidateLog(errLog)

	        errLog.AddEntry(modFunc.CheckStringID())
	        modFunc.CheckHasFunctionMeasures(errLog)

			Return errLog
        End Function

        Public Shared Function SimpleTest(ByVal modFunc As ModelFunction, ByVal errLog As Log) As Log
            ValidateLog(errLog)

            errLog.AddEntry(modFunc.CheckStringID())
            modFunc.CheckHasFunctionMeasures(errLog)

            Return errLog
        End Function

		''' <summary>
		''' A measure's log comes straight from its VerifyUsability result.
		''' </summary>
		Public Shared Function Test(ByVal perfMeas As ModelPerformanceMeasure) As Log
			Return perfMeas.VerifyUsability()
		End Function

        ''' <summary>
        ''' Returns a new empty log for any model.
        ''' </summary>
        Public Shared Function Test(ByVal m As Model) As Log
            Return New Log
        End Function

        Public Sub New(ByVal m As Model)
            MyBase.New(m)
        End Sub
    End Class

	Private Sub btnEditRespData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditRespData.Click, cmsItemEditRespData.Click
		Dim perfMeas = GetSelectedPerfMeas()

	End Sub
	''' <summary>
	''' Holder so the dialog's selection handler can reach the list given to the open dialog.
	''' </summary>
	Private Class ExtData
		Public rfList As IReadOnlyList(Of ResponseFunction)
	End Class

	''' <summary>
	''' Follows the dialog as it moves to another measure: the old one gets its listeners back and
	''' the new one loses them. The new measure's index by reference plus the fixed row count gives
	''' the grid row; index 2 with one fixed row is row 3, and a measure not in the list gives -1.
	''' </summary>
	Private Sub respFuncFrm_SelectedResponseFunctionChanged(ByVal sender As Object, ByVal args As ModifiedValueEventArgs(Of ResponseFunction))
		If _extDat Is Nothing Then Return

		_editPM = DirectCast(args.NewValue, ModelPerformanceMeasure)

		AddPerformanceMeasureListeners(DirectCast(args.OldValue, ModelPerformanceMeasure))
		RemovePerformanceMeasureListeners(_editPM)

        Dim rowForValue = _extDat.rfList.IndexOf(args.NewValue, ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
		gridPerfMeas.Row = If(rowForValue = -1, -1, rowForValue + gridPerfMeas.Rows.Fixed)
	End Sub
	''' <summary>
	''' Listeners come off the measure while the modal dialog edits it. Afterwards they go back on
	''' _editPM, which the dialog may have moved to another measure, so exactly the detached one is
	''' restored. The handler and _editForm are cleared before the dialog is disposed.
	''' </summary>
	Private Sub EditResponseData(ByVal ofPM As ModelPerformanceMeasure, ByVal others As IReadOnlyList(Of ModelPerformanceMeasure))
		If ofPM Is Nothing Then Return

		RemovePerformanceMeasureListeners(ofPM)
		_editPM = ofPM

		Dim rfList As New ListBaseView(Of ModelPerformanceMeasure, ResponseFunction)(others)
		_extDat.rfList = rfList

		Using respFuncFrm As New frmEditDiscreteResponseData(ofPM, MyUtilities, rfList)
			AddHandler respFuncFrm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
			_editForm = respFuncFrm
			respFuncFrm.ShowDialog()
			_editForm = Nothing
			RemoveHandler respFuncFrm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
		End Using

		AddPerformanceMeasureListeners(_editPM)
		_editPM = Nothing

		NeedsErrorCheck = True
	End Sub
	''' <summary>
	''' Copies the selected functions by sending each through the same routine that handles dropped
	''' functions.
	''' </summary>
	Private Sub cmsItemCopyFunc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyFunc.Click
        DuplicateItems(Of ModelFunction)(gridFuncs, AddressOf DropModelFunction)
    End Sub

	''' <summary>
	''' Copies the grid's data with all headers to the clipboard.
	''' </summary>
	Private Sub cmsItemFuncCopyWithHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemFuncCopyWithHead.Click
		CopyGridData(gridFuncs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
	End Sub

	Private Sub cmsItemFuncCopyWithoutHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemFuncCopyWithoutHead.Click
		CopyGridData(gridFuncs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
	End Sub

    Private Sub cmsItemPerfMeasCopyWithHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemPerfMeasCopyWithHead.Click
        CopyGridData(gridPerfMeas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemPerfMeasCopyWithoutHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemPerfMeasCopyWithoutHead.Click
        CopyGridData(gridPerfMeas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Shows every message from the selected measure's test, headed by its type and ID.
    ''' </summary>
    Private Sub cmsItemPerfMeasShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemPerfMeasShowAllMsgs.Click
        Dim perfMeas = GetSelectedPerfMeas()
        If perfMeas Is Nothing Then Return

        MMShowAllMessages.HeaderText = "The following are all reported messages of " & perfMeas.GetTypeAndIDString()
		MMShowAllMessages.Show(MyModelDataTester.Test(perfMeas))
	End Sub

    Private Sub cmsItemFuncShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemFuncShowAllMsgs.Click
        Dim modFunc = GetSelectedFunc()
        If modFunc Is Nothing Then Return

        MMShowAllMessages.HeaderText = "The following are all reported messages of " & modFunc.GetTypeAndIDString()
		MMShowAllMessages.Show(MyModelDataTester.Test(modFunc))
	End Sub

	Private Sub gridFuncs_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridFuncs.BeforeDragRow
	End Sub

	''' <summary>
	''' Always cancels the grid's own row move. Grid rows become list indices by subtracting the
	''' fixed rows, so moving row 3 to position 5 with one fixed row gives indices 2 and 4.
	''' </summary>
	Private Sub gridPerfMeas_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridPerfMeas.BeforeDragRow
		e.Cancel = True

        Dim modFunc = GetSelectedFunc()
        If modFunc Is Nothing Then Return
        Dim firstRow = gridPerfMeas.Rows.Fixed
        Dim fromIdx = e.Row - firstRow
        Dim toIdx = e.Position - firstRow
    End Sub
End Class
