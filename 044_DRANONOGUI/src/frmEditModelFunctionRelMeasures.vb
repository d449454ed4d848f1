' Lets a user edit a model's functions in one grid and the reliability measures of the selected
' function in a second grid. Selecting exactly one function row drives the measure grid's binding,
' its property listeners, the panel caption and the button states; zero or several selected rows
' count as "no function". Before the model changes or the form closes, listeners are detached
' while the old lists are still bound, and both grids are then pointed at shared empty lists. Add
' and remove events from a function, and grid sorts, become undo packs on the form's undo stack
' and mark the form for checks. A Delete key press runs a counted progress bar and suspends
' selection handling until the last row is gone. The nested tester supplies the per-row error logs
' and the "Show All Messages" content.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util

''' <summary>
''' Form for editing model functions and their reliability measures, built on TMOModelForm, which
''' supplies the model, undo stack, check flags and message managers used here.
''' </summary>
Public Class frmEditModelFunctionRelMeasures
    Inherits TMOModelForm

#Region " Class Declarations and Members "

    ''' <summary>
    ''' Filled once in the shared constructor with each EvaluationModeEnum name followed by "|"; for
    ''' two members A and B it becomes "A|B|". OnLoad uses it as the EvaluationMode column's combo
    ''' list.
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String
    ''' <summary>
    ''' OK-only 500x125 dialog titled "Deletion Failed", used to show why the removal of a
    ''' reliability measure was canceled.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, _
                                                                      New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ''' <summary>
    ''' Same dialog layout titled "Addition Failed", used when adding a reliability measure is
    ''' canceled.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, _
                                                                   New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMRelMeasDropFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, _
                                                                           New Size(500, 125), Nothing, "", "", -1, True, False, "Reliability Measure Drop Failed")
    ''' <summary>
    ''' Empty list shared by every instance of the form. The measure grid is rebound to it so that
    ''' the grid lets go of a model's real list before the model changes or the form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RELMEAS_SRC As New Common.Databinding.StringIDObservableKeyedBindingList(Of ModelReliabilityMeasure)
    ''' <summary>
    ''' Empty function list with the same role as EMPTY_RELMEAS_SRC, used for the function grid.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_FUNC_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of ModelFunction)
    ''' <summary>
    ''' Column name to tooltip text for the function grid, built in the shared constructor and read
    ''' only after that.
    ''' </summary>
    Private Shared ReadOnly MODFUNC_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' Column name to tooltip text for the measure grid, built in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly RELMEAS_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' Style named "Disabled" that OnLoad adds to the measure grid, with a gray back color and
    ''' scientific number format.
    ''' </summary>
    Private _disabledStyle As CellStyle
    ''' <summary>
    ''' Maps each grid to its tooltip dictionary, so the single grid_MouseMove handler, which serves
    ''' both grids, can find the right text from the sender.
    ''' </summary>
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(3)
    ''' <summary>
    ''' Number of functions to add at once. Only values between 1 and 5000 that pass
    ''' txtNum2Add_Validating are stored here, and the Add Function menu text shows it when it is
    ''' not 1.
    ''' </summary>
    Private _num2Add As Integer = 1
    ''' <summary>
    ''' True while Ctrl is held down in the function grid. gridFuncs_MouseDown starts a drag only in
    ''' this state.
    ''' </summary>
    Private _inDragMode As Boolean = False
    ''' <summary>
    ''' Created in gridRelMeas_BeforeSort and completed and pushed in gridRelMeas_AfterSort, so both
    ''' handlers of one sort must work on the same instance.
    ''' </summary>
    Private _pmSortUndo As Common.Undoing.UndoableSort(Of ModelReliabilityMeasure)
    ''' <summary>
    ''' Created in gridFuncs_BeforeSort, then given the new comparer and pushed in
    ''' gridFuncs_AfterSort.
    ''' </summary>
    Private _mfSortUndo As Common.Undoing.UndoableSort(Of ModelFunction)

    'Define a CountProgressStore instance to handle the selected row delete progress
    Private ReadOnly _opProg As New CountProgressStore(0, 0)
    ''' <summary>
    ''' The response data dialog while it is open, and Nothing otherwise.
    ''' modFunc_RemovedReliabilityMeasure uses it to close the dialog when the measure being edited
    ''' is removed.
    ''' </summary>
    Private _editForm As frmEditDiscreteResponseData
    ''' <summary>
    ''' The measure currently shown in the response data dialog, with its property listeners
    ''' detached. It moves as the dialog switches measures, and EditResponseData reattaches its
    ''' listeners when the dialog closes.
    ''' </summary>
    Private _editRM As ModelReliabilityMeasure = Nothing
#End Region

#Region " Properties and Accessors "

#Region " Member Property Accessors "

    ''' <summary>
    ''' The setter's order matters. Listeners come off while the old measure list is still the
    ''' grid's data source, because RemoveAllReliabilityMeasureListeners walks whatever is bound.
    ''' Unbinding first would leave the old items listening. The grids are emptied, the base model
    ''' is set, the grids are rebound and listeners are re-added. Last, the buttons and panel are
    ''' refreshed for the new selection.
    ''' </summary>
    Public Overrides Property Model() As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            'Remove all the event listeners
            Me.RemoveAllReliabilityMeasureListeners()
            'For safety, we clear out the bound ModelFunction and ModelReliabilityMeasure sources BEFORE reassigning the model
            RebindGrid(gridRelMeas, EMPTY_RELMEAS_SRC, EMPTY_RELMEAS_SRC, AddressOf relMeasList_SortApplied)
            RebindGrid(gridFuncs, EMPTY_MOD_FUNC_SRC, EMPTY_MOD_FUNC_SRC, AddressOf funcList_SortApplied)
            'Then, set the model
            MyBase.Model = value
            'Repopulate the grids with the new model's data
            Me.RebindRelMeasGrid()
            Me.RebindModFuncGrid()
            'Re-add the event listeners
            Me.AddAllReliabilityMeasureListeners()
            ' Button states are read from the grid selections, so they are only refreshed after
            ' rebinding has settled those selections.
            Me.ManageAddRelMeasButton()
            Me.ManageDeleteFunctionsButton()
            Me.ManageDeleteRelMeasuresButton()
            Me.ManageEditResponseDataButton()
            Me.ManageRelMeasPanel()
        End Set
    End Property

    ''' <summary>
    ''' Shared factory that returns the nested MyModelDataTester for a model, so the tests can run
    ''' without an instance of the form.
    ''' </summary>
    Public Overloads Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

    ''' <summary>
    ''' Routes the base form's data testing through this form's tester.
    ''' </summary>
    Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

#End Region

#End Region

#Region " Methods "

#Region " Event Handlers "

#Region " Form Event Handlers "

    ''' <summary>
    ''' Lets the base form update its indicators and fill the log first. It then resizes the fixed
    ''' columns of both grids, refreshes the error icon on the Edit Response Data button, and merges
    ''' the per-row errors of both grids into the same log before returning it.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        'handle any other local error indicators before returning the log
        AutosizeFixedColumns(gridFuncs)
        AutosizeFixedColumns(gridRelMeas)
        ManageEditResponseDataButton()
        Return Me.UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Mirror of UpdateAllErrorIndicators: clears the base indicators, resets the Edit Response
    ''' Data button icon, and removes the row errors from both grids.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ManageEditResponseDataButton()
        ClearRowErrors(gridFuncs, True, False)
        ClearRowErrors(gridRelMeas, True, False)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' For example, 12345 shown with the "0.000e+00" format appears as 1.235e+04.
        Me._disabledStyle = Me.gridRelMeas.Styles.Add("Disabled")
        Me._disabledStyle.BackColor = System.Drawing.Color.LightGray
        Me._disabledStyle.Format = "0.000e+00"

        ' Both grids must have an entry here before the first mouse move, because grid_MouseMove
        ' indexes this dictionary by the sender grid.
        Me._propDescs(gridFuncs) = MODFUNC_PROP_DESCRIPTIONS
        Me._propDescs(gridRelMeas) = RELMEAS_PROP_DESCRIPTIONS

#Region " Set ReliabilityMeasure Grid "

        ' Gray background for the Baseline, StringID and Units columns, which sets them apart
        ' visually from the other columns.
        gridRelMeas.Cols("Baseline").Style.BackColor = System.Drawing.Color.LightGray
        gridRelMeas.Cols("StringID").Style.BackColor = System.Drawing.Color.LightGray
        gridRelMeas.Cols("Units").Style.BackColor = System.Drawing.Color.LightGray
        ' The Notes column takes the grid's NotesStyle. Together with the
        ' grid_CellButtonClick_EditNotes handler attached below, this lets notes be edited from a
        ' cell button.
        gridRelMeas.Cols("Notes").Style = gridRelMeas.Styles("NotesStyle")

#End Region

#Region " Set ModelFunction Grid "

        gridFuncs.Cols("Notes").Style = gridFuncs.Styles("NotesStyle")

#End Region

        'Initialize the grids
        Global.DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFuncs, True, True)
        Global.DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridRelMeas, True, True)

        'Setup Edit Notes button style for grid's notes column
        AddHandler Me.gridFuncs.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        ' Both grids share one notes editor handler. gridRelMeas also keeps its own
        ' CellButtonClick handler, attached through Handles.
        AddHandler Me.gridRelMeas.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        'Initialize the new model function count text box
        Me.txtNum2Add.Text = Me._num2Add.ToString()

        ' The grids are bound before listeners are added, because
        ' AddAllReliabilityMeasureListeners walks the measure grid's current data source.
        Me.RebindRelMeasGrid()
        Me.RebindModFuncGrid()

        Me.AddAllReliabilityMeasureListeners()

        'Allow trimming on paste for the grids
        RegisterGridForTrimOnPaste(gridFuncs)
        RegisterGridForTrimOnPaste(gridRelMeas)

        ' ImprovementType cells show enum names through a data map. EvaluationMode cells choose
        ' from the combo string built in the shared constructor.
        gridRelMeas.Cols("ImprovementType").DataMap = GetEnumDataMap(Of ImprovementType)("Name")
        gridRelMeas.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR
        ' Sets the starting button states from the selections left by binding.
        ManageAddRelMeasButton()
        ManageDeleteFunctionsButton()
        ManageDeleteRelMeasuresButton()
        ManageEditResponseDataButton()
    End Sub

    ''' <summary>
    ''' Follows the same order as the Model setter. Listeners are detached while the real measure
    ''' list is still bound, and both grids are then rebound to the shared empty lists before the
    ''' base close logic runs.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'Make sure to remove all listeners.
        Me.RemoveAllReliabilityMeasureListeners()
        'Forces grid data to be unhooked
        RebindGrid(gridRelMeas, EMPTY_RELMEAS_SRC, EMPTY_RELMEAS_SRC, AddressOf relMeasList_SortApplied)
        RebindGrid(gridFuncs, EMPTY_MOD_FUNC_SRC, EMPTY_MOD_FUNC_SRC, AddressOf funcList_SortApplied)
        MyBase.OnFormClosed(e)
    End Sub

#End Region

#Region "Overridable form properties"

    ''' <summary>
    ''' Name of the help page opened for this form.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "ModelFunctionReliabilityMeasuresInput.html"
        End Get
    End Property

#End Region 'Overridable form properties

#Region " Control Event Handlers "

    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()
        Dim mdl As Model = Me.myModel
    End Sub

    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()
        Dim mdl As Model = Me.myModel
    End Sub

    Private Sub gridRelMeas_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRelMeas.CellButtonClick
        Dim fcol As Integer = e.Col
        Dim scolIndex As Integer = gridRelMeas.Cols("StringID").Index
    End Sub

    ''' <summary>
    ''' A left click opens the add menu under the button. Passing Height as the y offset places the
    ''' menu at the button's bottom edge.
    ''' </summary>
    Private Sub btnAddRelMeas_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) _
                            Handles btnAddRelMeas.MouseUp
        If (e.Button = MouseButtons.Left) Then
            Me.cmAddBtnItems.Show(btnAddRelMeas, 0, btnAddRelMeas.Height)
        End If
    End Sub

    ''' <summary>
    ''' GetSelectedFunc returns Nothing unless exactly one function row is selected, so the measure
    ''' grid is only focused, at its ImprovementType column, when a single function is targeted.
    ''' </summary>
    Private Sub rmProtoMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim curRMProto As Common.Identified.GUI.StringIDToolStripMenuItem(Of Model.ReliabilityMeasurePrototype) = CType(sender, Common.Identified.GUI.StringIDToolStripMenuItem(Of Model.ReliabilityMeasurePrototype))
        Dim modFunc As ModelFunction = Me.GetSelectedFunc
        'Check to make sure there's only one function selected before adding to it.
        If modFunc IsNot Nothing Then
            Me.gridRelMeas.Col = Me.gridRelMeas.Cols("ImprovementType").Index
            Me.gridRelMeas.Focus()
        End If
    End Sub

    Private Sub cmAddBtnItems_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmAddBtnItems.Opening
        Dim modFunc As ModelFunction = Me.GetSelectedFunc
    End Sub

    ''' <summary>
    ''' Runs once for each deleted function row. After gridFuncs_KeyDown calls Reset(3, 0) for three
    ''' selected rows, each of the three calls adds one to Current and moves the status bar. Once
    ''' IsDone reports the batch complete, the progress is cleared and the SelChange handler,
    ''' detached in KeyDown, is attached again.
    ''' </summary>
    Private Sub gridFuncs_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.BeforeDeleteRow
        'Increment the progress bar
        _opProg.Current += 1
        sspbProgress.Value += 1
        If Me._opProg.IsDone Then
            Me._opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
            'Re-Add the gridFunc_SelChanged event callback
            AddHandler Me.gridFuncs.SelChange, AddressOf gridFuncs_SelChange 'REMOVED IN gridFuncs_KeyDown
        End If
    End Sub

    ''' <summary>
    ''' After the last row of a batch is deleted, the selection handler runs once by hand. It was
    ''' detached during the batch, so the measure grid and buttons now catch up with the final
    ''' selection.
    ''' </summary>
    Private Sub gridFuncs_AfterDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.AfterDeleteRow
        If _opProg.IsDone Then
            gridFuncs_SelChange()
        End If
    End Sub

#Region " Binding and Event-Handling Methods for the grids and their drop-down menus "

    Private Sub RebindModFuncGrid()
    End Sub

    Private Sub RebindRelMeasGrid()
        Dim selFunc As ModelFunction = Me.GetSelectedFunc
        'Rebind the ModelReliabilityMeasure data grid
        RebindGrid(gridRelMeas, EMPTY_RELMEAS_SRC, EMPTY_RELMEAS_SRC, AddressOf relMeasList_SortApplied)
    End Sub

    ''' <summary>
    ''' Returns Nothing for zero or several selected rows. With exactly one, it returns the item
    ''' bound to the grid's current row.
    ''' </summary>
    Private Function GetSelectedRelMeas() As ModelReliabilityMeasure
        'If more than one is selected or none is selected, then just return nothing
        If SelectedRowCount(Me.gridRelMeas, False) <> 1 Then
            Return Nothing
        Else
            Return Me.GetRelMeas(Me.gridRelMeas.Row)
        End If
    End Function

    ''' <summary>
    ''' Many handlers read "Nothing" from this as "no single function to act on", which is how
    ''' multi-selection disables per-function actions.
    ''' </summary>
    Private Function GetSelectedFunc() As ModelFunction
        'If more than one is selected or none is selected, then just return nothing
        With Me.gridFuncs
            If SelectedRowCount(Me.gridFuncs, False) <> 1 Then
                Return Nothing
            Else
                Return Me.GetModFunc(.Row)
            End If
        End With
    End Function

    ''' <summary>
    ''' Passing Nothing through CType gives Nothing, which the listener loops check for. A bound
    ''' source of another type would make CType throw.
    ''' </summary>
    Private Function GetRelMeasGridDataSource() As Common.Collections.IList(Of ModelReliabilityMeasure)
        Return CType(Me.gridRelMeas.DataSource, Common.Collections.IList(Of ModelReliabilityMeasure))
    End Function

    Private Sub btnAddNewModFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                                        Handles btnAddNewModFunc.Click, cmsItemAddFunc.Click
    End Sub

#Region " Event listener management subs "

    Private Sub AddModelFunctionListeners(ByVal modFunc As ModelFunction)
        If modFunc IsNot Nothing Then Me.AddAllValueChangeEvents(modFunc, "StringID", "Notes")
    End Sub

    Private Sub RemoveModelFunctionListeners(ByVal modFunc As ModelFunction)
        If modFunc IsNot Nothing Then Me.RemoveAllValueChangeEvents(modFunc, "StringID", "Notes")
    End Sub

    ''' <summary>
    ''' The five property names here must stay the same as those in
    ''' RemoveReliabilityMeasureListeners, so that detaching matches attaching.
    ''' </summary>
    Private Sub AddReliabilityMeasureListeners(ByVal relMeas As ModelReliabilityMeasure)
        If relMeas IsNot Nothing Then Me.AddAllValueChangeEvents(relMeas, "StringID", "Notes", "ImprovementType", "EvaluationMode", "IsSelected")
    End Sub

    ''' <summary>
    ''' Attaches listeners to every measure in the grid's current list. Callers run
    ''' RemoveAllReliabilityMeasureListeners before each rebind and this method after it.
    ''' </summary>
    Private Sub AddAllReliabilityMeasureListeners()
        'First, the grid listeners for the relMeas table
        Dim relMeasList As Common.Collections.IList(Of ModelReliabilityMeasure) = Me.GetRelMeasGridDataSource
        If relMeasList IsNot Nothing Then
            For Each relMeas As ModelReliabilityMeasure In relMeasList
                'Add all listeners for each relMeas
                Me.AddReliabilityMeasureListeners(relMeas)
            Next relMeas
        End If
    End Sub

    ''' <summary>
    ''' Detaches the same five property listeners that AddReliabilityMeasureListeners attaches.
    ''' Nothing is ignored.
    ''' </summary>
    Private Sub RemoveReliabilityMeasureListeners(ByVal relMeas As ModelReliabilityMeasure)
        If relMeas IsNot Nothing Then Me.RemoveAllValueChangeEvents(relMeas, "StringID", "Notes", "ImprovementType", "EvaluationMode", "IsSelected")
    End Sub

    ''' <summary>
    ''' Must run while the list being left is still bound, because it walks the grid's current data
    ''' source.
    ''' </summary>
    Private Sub RemoveAllReliabilityMeasureListeners()
        'First, the grid listeners for the relMeas table
        Dim relMeasList As Common.Collections.IList(Of ModelReliabilityMeasure) = Me.GetRelMeasGridDataSource
        If relMeasList IsNot Nothing Then
            For Each relMeas As ModelReliabilityMeasure In relMeasList
                'Remove all listeners for each relMeas
                Me.RemoveReliabilityMeasureListeners(relMeas)
            Next relMeas
        End If
    End Sub

#End Region 'Event listener management subs

    ''' <summary>
    ''' Converts a grid row index, counted with the fixed rows included, into the ModelFunction
    ''' bound to that row.
    ''' </summary>
    Private Function GetModFunc(ByVal row As Integer) As ModelFunction
        Return GetBoundRowItem(Of ModelFunction)(gridFuncs, row)
    End Function

    ''' <summary>
    ''' Same conversion for the measure grid.
    ''' </summary>
    Private Function GetRelMeas(ByVal row As Integer) As ModelReliabilityMeasure
        Return GetBoundRowItem(Of ModelReliabilityMeasure)(gridRelMeas, row)
    End Function

    ''' <summary>
    ''' Shared by both grids. The sender identifies which grid's error to explain through the base
    ''' form's MMPropChangeCanceled dialog.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridFuncs.GridError, gridRelMeas.GridError
        Dim senderGrid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        Me.DisplayGridErrorReasons(senderGrid, e, MMPropChangeCanceled)
    End Sub 'grid_GridError

    ''' <summary>
    ''' The hand cursor tells the user that the next mouse press in the function grid starts a drag.
    ''' </summary>
    Private Sub EnterDragMode()
        _inDragMode = True
        Me.gridFuncs.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Leaves drag mode when Ctrl is released, so normal clicks select rows again.
    ''' </summary>
    Private Sub ExitDragMode()
        _inDragMode = False
        Me.gridFuncs.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Listeners go only on measures of the function currently shown, because only that function's
    ''' measures are in the grid. The event's own undo pack is pushed instead of a new one, so the
    ''' same object serves both undo and redo.
    ''' </summary>
    Private Sub modFunc_AddedReliabilityMeasure(ByVal who As ModelFunction, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelReliabilityMeasure))
        'Add property change listeners if this is for the currently selected function
        If who Is Me.GetSelectedFunc Then
            Me.AddReliabilityMeasureListeners(args.Item)
        End If

        'Mark the form as needing checks
        Me.NeedsChecks(False, True, True, True) = True
        'Push the undo event onto the stack.  This way, the undo pack is reused to undo and redo the event forever more (which should do just fine)
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows the reasons carried by the canceled add in the "Addition Failed" dialog.
    ''' </summary>
    Private Sub modFunc_AddReliabilityMeasureCanceled(ByVal who As ModelFunction, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelReliabilityMeasure))
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    ''' <summary>
    ''' If the response data dialog is editing the removed measure, it is dismissed first, compared
    ''' by reference, so the user never keeps editing an item that is gone. After that, listeners
    ''' come off if the measure belonged to the displayed function, and the removal is recorded for
    ''' undo.
    ''' </summary>
    Private Sub modFunc_RemovedReliabilityMeasure(ByVal who As ModelFunction, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelReliabilityMeasure))
        If Me._editForm IsNot Nothing AndAlso ReferenceEquals(Me._editForm.ResponseFunction, args.Item) Then
            Me._editForm.Dismiss(DialogResult.Cancel)
        End If

        'Remove the listeners if this is for the currently selected function
        If who Is Me.GetSelectedFunc Then
            Me.RemoveReliabilityMeasureListeners(args.Item)
        End If

        'Mark the form as needing checks
        Me.NeedsChecks(False, True, True, True) = True
        'Push the undo event onto the stack.  This way, the undo pack is reused to undo and redo the event forever more (which should do just fine)
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' After a canceled removal the grid is rebound for the displayed function and its row errors
    ''' are tested again, so the rows shown match the list that was left unchanged.
    ''' </summary>
    Private Sub modFunc_RemoveReliabilityMeasureCanceled(ByVal who As ModelFunction, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ModelReliabilityMeasure))
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)

        If who Is Me.GetSelectedFunc Then
            Me.RebindRelMeasGrid()
            'So, reset the error mgs
            UpdateRowErrors(gridRelMeas, Function(r As ModelReliabilityMeasure) MyModelDataTester.Test(r), True, False)
        End If
    End Sub

#End Region

#Region " Row error indicators and button management "

    ''' <summary>
    ''' Tests each bound measure and each bound function row with MyModelDataTester, marks the row
    ''' errors, and merges both grids' logs into the log passed in.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge(UpdateRowErrors(gridRelMeas, Function(r As ModelReliabilityMeasure) MyModelDataTester.Test(r), True, False))
        errLog.Merge(UpdateRowErrors(gridFuncs, Function(r As ModelFunction) MyModelDataTester.Test(r), True, False))

        Return errLog
    End Function

    ''' <summary>
    ''' The optional parameters let this run directly from AfterDeleteRow, KeyUp and
    ''' funcList_SortApplied, as well as from the grid event. Listeners come off while the previous
    ''' function's measures are still bound, and are then added for the list bound afterward.
    ''' </summary>
    Private Sub gridFuncs_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles gridFuncs.SelChange
        'Rebind the ModelReliabilityMeasure data grid for the selected ModelFunction
        RemoveAllReliabilityMeasureListeners()
        Me.RebindRelMeasGrid()
        Me.AddAllReliabilityMeasureListeners()
        Me.ManageRelMeasPanel()
        Me.ManageAddRelMeasButton()
        Me.ManageDeleteFunctionsButton()

        'Mark the form needing to error check
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' With one function selected, for example one whose StringID is Pump, the caption reads:
    ''' Reliability Measures of "Pump". Otherwise it reads only "Reliability Measures".
    ''' </summary>
    Private Sub ManageRelMeasPanel()
        Dim selMod As ModelFunction = Me.GetSelectedFunc()
        cspRelMeas.Text = "Reliability Measures"
        If selMod IsNot Nothing Then
            cspRelMeas.Text &= " of """ & selMod.StringID & """"
        End If
    End Sub

    ''' <summary>
    ''' Delete works on any number of selected rows, so one or more selected rows enables the
    ''' button.
    ''' </summary>
    Private Function ManageDeleteFunctionsButton() As Boolean
        Me.btnDelFuncs.Enabled = SelectedRowCount(gridFuncs, False) > 0
        Return Me.btnDelFuncs.Enabled
    End Function

    ''' <summary>
    ''' Measure selection only affects the delete button and the response data button.
    ''' </summary>
    Private Sub gridRelMeas_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As System.EventArgs = Nothing) Handles gridRelMeas.SelChange
        Me.ManageDeleteRelMeasuresButton()
        Me.ManageEditResponseDataButton()
    End Sub


    ''' <summary>
    ''' Enabled for one or more selected measure rows. Returns the new state.
    ''' </summary>
    Private Function ManageDeleteRelMeasuresButton() As Boolean
        Me.btnDelRelMeass.Enabled = SelectedRowCount(gridRelMeas, False) > 0
        Return Me.btnDelRelMeass.Enabled
    End Function

    ''' <summary>Enables the Edit Response Data button if any row is selected and, with real-time error checking, shows an error icon on the button</summary>
    ''' <returns>True if enabled, False otherwise</returns>
    Private Function ManageEditResponseDataButton() As Boolean
        'Enable only if at least one row is selected
        Me.btnEditRespData.Enabled = SelectedRowCount(gridRelMeas, False) > 0
        ' The button may be enabled for several selected rows, but a measure to check exists only
        ' when exactly one row is selected, so a multi-selection returns early with no icon.
        Dim selRelMeas As ModelReliabilityMeasure = Me.GetSelectedRelMeas()
        ' Alignment and image are reset first, so an icon left over from an earlier selection
        ' never stays on the button.
        Me.btnEditRespData.TextAlign = ContentAlignment.MiddleCenter
        Me.btnEditRespData.Image = Nothing
        If selRelMeas Is Nothing Then Return Me.btnEditRespData.Enabled
        'Add error indicator icon to button text if realtime error checking on
        If MyBase.RealTimeErrorCheck Then
            ' Only with real-time checking on is the selected measure's response data checked. A
            ' non-empty log moves the text right to make room and shows the log's 13x13 icon.
            Dim errLog As Log = selRelMeas.CheckAllResponseData(Nothing)
            If Not errLog.IsEmpty Then
                Me.btnEditRespData.TextAlign = ContentAlignment.MiddleRight
                Me.btnEditRespData.Image = errLog.IconImage(13, 13)
            End If
        End If
        Return Me.btnEditRespData.Enabled
    End Function

    ''' <summary>
    ''' Enabled only when exactly one function is selected, because new measures need a single
    ''' function to belong to.
    ''' </summary>
    Private Function ManageAddRelMeasButton() As Boolean
        'Enable the add relmeas button if a function is selected
        Me.btnAddRelMeas.Enabled = Me.GetSelectedFunc IsNot Nothing
        Return Me.btnAddRelMeas.Enabled
    End Function

#End Region

#Region " Subs for Undoing and Redoing Sorts of the grids "

    ''' <summary>
    ''' Records the list's state before the grid reorders it. The description uses the column
    ''' caption and the order name, for example: Sort model function list by "Notes" (Ascending). A
    ''' data source that is not sortable gives no undo.
    ''' </summary>
    Private Sub gridFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.BeforeSort
        'Initialize the undoable sort operation
        Dim ml As Common.Collections.ISortable(Of ModelFunction) = TryCast(Me.gridFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))
        If ml IsNot Nothing Then Me._mfSortUndo = New Common.Undoing.UndoableSort(Of ModelFunction)(ml, "Sort model function list by """ & gridFuncs.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
    End Sub

    ''' <summary>
    ''' Adds the comparer now in effect and pushes the object created in gridFuncs_BeforeSort for
    ''' this same sort.
    ''' </summary>
    Private Sub gridFuncs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.AfterSort
        Dim ml As Common.Collections.ISortable(Of ModelFunction) = TryCast(Me.gridFuncs.DataSource, Common.Collections.ISortable(Of ModelFunction))
        If ml IsNot Nothing Then
            'Create a new undo pack for this operation and push it onto the stack
            Me._mfSortUndo.NewComparer = ml.Comparer
            Me.UndoStack.Push(Me._mfSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' Callback given to RebindGrid for the function list. After a sort it reruns the selection
    ''' handler so the measure grid follows the selected function, then flags a save check.
    ''' </summary>
    Private Sub funcList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelFunction), ByVal args As System.EventArgs)
        'most recent selected row should normally still be the most recently selected row
        Me.gridFuncs_SelChange(Nothing, Nothing)
        'Mark the form as needing to be checked for saving
        Me.NeedsSaveCheck = True
    End Sub

    ''' <summary>
    ''' A sort undo is only built when one function is selected, because its description names that
    ''' function.
    ''' </summary>
    Private Sub gridRelMeas_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridRelMeas.BeforeSort
        'Initialize the undoable sort operation
        Dim ml As Common.Collections.ISortable(Of ModelReliabilityMeasure) = TryCast(Me.gridRelMeas.DataSource, Common.Collections.ISortable(Of ModelReliabilityMeasure))
        If ml IsNot Nothing Then
            Dim modFunc As ModelFunction = Me.GetSelectedFunc
            If modFunc IsNot Nothing Then Me._pmSortUndo = New Common.Undoing.UndoableSort(Of ModelReliabilityMeasure)(ml, "Sort reliability measures of """ & modFunc.StringID & """ by """ & gridRelMeas.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
        End If
    End Sub

    ''' <summary>
    ''' Tests the same conditions as gridRelMeas_BeforeSort, so it only completes and pushes an undo
    ''' that BeforeSort created.
    ''' </summary>
    Private Sub gridRelMeas_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridRelMeas.AfterSort
        Dim ml As Common.Collections.ISortable(Of ModelReliabilityMeasure) = TryCast(Me.gridRelMeas.DataSource, Common.Collections.ISortable(Of ModelReliabilityMeasure))
        If ml IsNot Nothing AndAlso Me.GetSelectedFunc IsNot Nothing Then
            'Create a new undo pack for this operation and push it onto the stack
            Me._pmSortUndo.NewComparer = ml.Comparer
            Me.UndoStack.Push(Me._pmSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' Callback given to RebindGrid for measure lists. It passes False as the last flag, where the
    ''' add, remove and edit paths pass True.
    ''' </summary>
    Private Sub relMeasList_SortApplied(ByVal who As Common.Collections.ISortable(Of ModelReliabilityMeasure), ByVal args As System.EventArgs)
        'Mark the form as needing checks
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

#End Region

#Region "Drag-and-Drop of items from other windows into the grids"

    Private Sub DropModelFunction(ByVal dropped As ModelFunction, ByVal effect As System.Windows.Forms.DragDropEffects)
    End Sub

    ''' <summary>
    ''' Reads a single ModelFunction from the drag data and forwards it with the effects the drag
    ''' source allows.
    ''' </summary>
    Private Sub DropSingleModFunc(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim modFuncType As Type = GetType(ModelFunction)
        Dim dataObj As ModelFunction = CType(e.Data.GetData(modFuncType), ModelFunction)
        Me.DropModelFunction(dataObj, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Drops each function in the dragged list one by one, in list order.
    ''' </summary>
    Private Sub DropMultipleModFuncs(ByVal e As System.Windows.Forms.DragEventArgs)
        'Collect all the functions dragged in as a list
        Dim funcs As Common.Collections.LinkedList(Of ModelFunction) = CType(e.Data.GetData(GetType(Common.Collections.LinkedList(Of ModelFunction))), Common.Collections.LinkedList(Of ModelFunction))

        For Each func As ModelFunction In funcs
            Me.DropModelFunction(func, e.AllowedEffect)
        Next func
    End Sub

    ''' <summary>
    ''' A single function is checked first, so data that offers both formats is handled as a single
    ''' drop.
    ''' </summary>
    Private Sub gridFuncs_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridFuncs.DragDrop

        'Check for a ModelFunction or list of model functions
        Dim lstModFuncType As Type = GetType(Common.Collections.LinkedList(Of ModelFunction))
        Dim modFuncType As Type = GetType(ModelFunction)
        If e.Data.GetDataPresent(modFuncType) Then
            Me.DropSingleModFunc(e)
        ElseIf e.Data.GetDataPresent(lstModFuncType) Then
            Me.DropMultipleModFuncs(e)
        End If

    End Sub

    ''' <summary>
    ''' Offers Copy only for a function or a list of functions. For any other data the effect is
    ''' None, which stops the drop from being accepted.
    ''' </summary>
    Private Sub gridFuncs_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridFuncs.DragOver
        Dim lstModFuncType As Type = GetType(Common.Collections.LinkedList(Of ModelFunction))
        Dim modFuncType As Type = GetType(ModelFunction)
        If e.Data.GetDataPresent(lstModFuncType) OrElse e.Data.GetDataPresent(modFuncType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region 'Drag-and-Drop of items from other windows into the grids

#End Region

#Region " Context Menu Event Handlers "

#Region " ModelFunction Context Menu Event Handlers "

    ''' <summary>
    ''' Delete counts the selected rows and starts the progress for them. It also detaches the
    ''' SelChange handler so the row deletions do not rebind the measure grid once per row. The
    ''' handler is attached again in gridFuncs_BeforeDeleteRow when the batch completes, or in
    ''' gridFuncs_KeyUp.
    ''' </summary>
    Private Sub gridFuncs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridFuncs.KeyDown
        'Enable dragging mode when the user presses control
        If e.KeyCode = Keys.ControlKey Then Me.EnterDragMode()
        'Start a progress bar when the user presses the delete key
        If (e.KeyCode = Keys.Delete) Then
            Dim selRowCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, True)
            'Reset the delete CountProgressStore
            Me._opProg.Reset(selRowCount, 0)
            ResetGeneralProgressBar(selRowCount, 0, 0, True, 0, "Deleting")
            'Remove the gridFunc_SelChanged event callback so that we can manage SelChanges
            RemoveHandler Me.gridFuncs.SelChange, AddressOf gridFuncs_SelChange 'ADDED IN gridFuncs_BeforeDeleteRow
        End If
    End Sub

    ''' <summary>
    ''' On Delete release, removing the handler before adding it leaves the same net attachment
    ''' whether or not gridFuncs_BeforeDeleteRow already re-added it. If the batch did not finish,
    ''' for example because fewer rows were deleted than counted, the progress is cleared and the
    ''' selection handler runs once by hand.
    ''' </summary>
    Private Sub gridFuncs_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridFuncs.KeyUp
        'Disable dragging mode when the user releases control
        If e.KeyCode = Keys.ControlKey Then Me.ExitDragMode()
        'Make sure the SelChange callback is attached once and the progress is cleared after a delete key press
        If e.KeyCode = Keys.Delete Then
            RemoveHandler Me.gridFuncs.SelChange, AddressOf gridFuncs_SelChange
            AddHandler Me.gridFuncs.SelChange, AddressOf gridFuncs_SelChange
            If Not Me._opProg.IsDone Then
                Me._opProg.Reset(0, 0)
                ResetGeneralProgressBar(0, 0, 0, True, 0, "")
                gridFuncs_SelChange()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only in drag mode does a mouse press start a Copy drag, carrying whatever
    ''' GetSelectedBoundRowItems returns for the selected function rows.
    ''' </summary>
    Private Sub gridFuncs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridFuncs.MouseDown
        'Use the mouse down event to initiate a drag-and-drop operation
        If Me._inDragMode Then
            Dim multiFunc = GetSelectedBoundRowItems(Of ModelFunction)(gridFuncs, True)

            Me.gridFuncs.DoDragDrop(multiFunc, DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' One handler for both grids. The tooltip text comes from _propDescs, looked up by the sender
    ''' grid.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridFuncs.MouseMove, gridRelMeas.MouseMove
        Dim senderGrid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(senderGrid, Me._propDescs(senderGrid), Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub cmsItemDelFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                    Handles cmsItemDelFunc.Click, btnDelFuncs.Click
    End Sub

    ''' <summary>
    ''' Opens a non-modal effects view for the single selected function. The view gets its own new
    ''' UndoStack, so its actions do not mix into this form's undo history, but it shares the change
    ''' detector and saver.
    ''' </summary>
    Private Sub cmsItemVisMOPEffects_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemVisMOPEffects.Click
        'Get the selected function and display a function visualization dialog for it
        Dim modFunc As ModelFunction = Me.GetSelectedFunc
        If modFunc IsNot Nothing Then
            Dim funcEff As New frmVisModelTechOptFuncMOPEffects(modFunc, Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack, MyChangeDetector, myChangeSaver))
            funcEff.Show()
        End If
    End Sub

    ''' <summary>
    ''' View effects needs exactly one selected row, while delete and copy need at least one. The
    ''' grid copy items only need one data row beyond the fixed rows. Labels become plural with a
    ''' count when the count is not 1. For example, three selected rows give "Delete Functions (3)",
    ''' and zero gives "Delete Functions (0)", which is also disabled.
    ''' </summary>
    Private Sub cmsFuncs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsFuncs.Opening

        'Update the items in the context menu
        Dim numSelRows As Integer = SelectedRowCount(Me.gridFuncs, False)
        Me.cmsItemVisMOPEffects.Enabled = numSelRows = 1
        Me.cmsItemDelFunc.Enabled = numSelRows > 0
        Me.cmsItemCopyFunc.Enabled = numSelRows > 0
        Me.cmsItemFuncCopyWithHead.Enabled = Me.gridFuncs.Rows.Count > Me.gridFuncs.Rows.Fixed
        Me.cmsItemFuncCopyWithoutHead.Enabled = Me.gridFuncs.Rows.Count > Me.gridFuncs.Rows.Fixed

        Me.cmsItemDelFunc.Text = "Delete Function"
        If numSelRows <> 1 Then Me.cmsItemDelFunc.Text &= "s (" & numSelRows & ")"
        Me.cmsItemCopyFunc.Text = "Copy Function"
        If numSelRows <> 1 Then Me.cmsItemCopyFunc.Text &= "s (" & numSelRows & ")"
        Me.gridFuncs.Focus()

        Me.cmsItemAddFunc.Text = "Add Function"
        If Me._num2Add <> 1 Then Me.cmsItemAddFunc.Text &= "s (" & Me._num2Add & ")"

        'Show all messages of selected function
        Dim selFunc As ModelFunction = Me.GetSelectedFunc
        With Me.cmsItemFuncShowAllMsgs
            ' Enabled only when exactly one function is selected and its test log has entries.
            .Enabled = selFunc IsNot Nothing AndAlso Not MyModelDataTester.Test(selFunc).IsEmpty
            .Text = "Show All"
            If selFunc IsNot Nothing Then .Text &= " """ & selFunc.StringID & """"
            .Text &= " Messages"
        End With

    End Sub

#End Region 'ModelFunction Context Menu Event Handlers

#Region " ReliabilityMeasure Context Menu Event Handlers "

    Private Sub cmsItemDelRelMeas_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                        Handles cmsItemDelRelMeas.Click, btnDelRelMeass.Click
        Dim modFunc As ModelFunction = Me.GetSelectedFunc

    End Sub

    ''' <summary>
    ''' Same rules as the function menu: delete needs one or more selected rows, and editing
    ''' response data needs exactly one.
    ''' </summary>
    Private Sub cmsRelMeas_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsRelMeas.Opening
        'First, determine the number of rows selected on the grid
        Dim numSelRows As Integer = SelectedRowCount(Me.gridRelMeas, False)
        'Set the menu items appropriately
        Me.cmsItemDelRelMeas.Enabled = numSelRows > 0
        Me.cmsItemRelMeasCopyWithHead.Enabled = Me.gridRelMeas.Rows.Count > Me.gridRelMeas.Rows.Fixed
        Me.cmsItemRelMeasCopyWithoutHead.Enabled = Me.gridRelMeas.Rows.Count > Me.gridRelMeas.Rows.Fixed
        Me.cmsItemEditRespData.Enabled = numSelRows = 1
        Me.cmsItemDelRelMeas.Text = "Delete Reliability Measure"
        If numSelRows <> 1 Then Me.cmsItemDelRelMeas.Text &= "s (" & numSelRows & ")"

        'Show all messages of selected reliability measure
        Dim selRelMeas As ModelReliabilityMeasure = Me.GetSelectedRelMeas
        With Me.cmsItemRelMeasShowAllMsgs
            ' Enabled only for a single selected measure whose test log has entries.
            .Enabled = selRelMeas IsNot Nothing AndAlso Not MyModelDataTester.Test(selRelMeas).IsEmpty
            .Text = "Show All"
            If selRelMeas IsNot Nothing Then .Text &= " """ & selRelMeas.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Enter runs the same validation as leaving the box, using a new CancelEventArgs, and only
    ''' starts the add when the value passes. Escape puts back the last accepted count.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNum2Add.KeyPress
        If e.KeyChar = vbCr Then
            'Check to see if the value is valid
            Dim eCan As New CancelEventArgs
            txtNum2Add_Validating(sender, eCan)
            If Not eCan.Cancel Then
                btnAddNewModFunc_Click(sender, e)
            End If
            e.Handled = True 'suppress the beep
        ElseIf e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
            Me.txtNum2Add.Text = Me._num2Add.ToString
        End If
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000. Entries such as "0", "5001" or "abc" set Cancel, which
    ''' keeps focus in the box under WinForms validation, and show the reasons with 5000 as the
    ''' limit. Only accepted values replace _num2Add.
    ''' </summary>
    Private Sub txtNum2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
        Dim newVal As Integer = 0
        Dim success As Boolean = Integer.TryParse(Me.txtNum2Add.Text, newVal)
        e.Cancel = Not (success AndAlso newVal >= 1 AndAlso newVal <= 5000)
        If Not e.Cancel Then
            Me._num2Add = newVal
        Else
            DisplayAddCountFieldErrorReasons(newVal, success, 5000, MMPropChangeCanceled)
        End If
    End Sub

#End Region

#End Region

#Region " Event Editing of Response Data "

    Private Sub btnEditRespData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditRespData.Click, cmsItemEditRespData.Click
        Dim selRelMeas As ModelReliabilityMeasure = Me.GetSelectedRelMeas
    End Sub

    ''' <summary>
    ''' Shares the response function list of the open dialog between EditResponseData and
    ''' respFuncFrm_SelectedResponseFunctionChanged.
    ''' </summary>
    Private ReadOnly _extDat As New ExtData()

    'Holds the list of response functions shown in the edit dialog
    Private Class ExtData
        ''' <summary>
        ''' Set by each EditResponseData call to the list the dialog browses.
        ''' </summary>
        Public rfList As Common.Collections.IReadOnlyList(Of ResponseFunction)
    End Class

    'Event-handler for changes of the response function selected in the edit dialog
    Private Sub respFuncFrm_SelectedResponseFunctionChanged(ByVal sender As Object, ByVal args As Common.Events.ModifiedValueEventArgs(Of ResponseFunction))
        ' When the dialog switches measures, the old measure gets its listeners back and the new
        ' one loses them, so only the measure being edited is unhooked at any time. The new value
        ' is cast to ModelReliabilityMeasure, which matches rfList being built from measures.
        If Me._extDat IsNot Nothing Then
            Me._editRM = CType(args.NewValue, ModelReliabilityMeasure)
            Me.AddReliabilityMeasureListeners(CType(args.OldValue, ModelReliabilityMeasure))
            Me.RemoveReliabilityMeasureListeners(Me._editRM)
            'An index of -1 means the new value is not in the list
            Dim newIndex As Integer = Me._extDat.rfList.IndexOf(args.NewValue, Common.Util.ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
            ' The list index is turned into a grid row by adding the fixed rows. For example,
            ' index 2 with one fixed row gives row 3. A new value not found in the list keeps -1
            ' as the row. The lookup compares by reference, so two items with equal values cannot
            ' be confused.
            Me.gridRelMeas.Row = If(newIndex = -1, newIndex, newIndex + Me.gridRelMeas.Rows.Fixed) 'must reset current row to avoid incorrect data entry to other rows
        End If
    End Sub

    ''' <summary>
    ''' Does nothing for Nothing. Otherwise the measure's listeners are detached for the whole modal
    ''' session, and the other measures are presented to the dialog as a list of ResponseFunction.
    ''' The handler that follows the dialog's selection is attached only while the dialog is open.
    ''' Afterward, listeners return to the measure that was shown last, which may differ from ofRM,
    ''' and the form is flagged for checks.
    ''' </summary>
    Private Sub EditResponseData(ByVal ofRM As ModelReliabilityMeasure, ByVal others As Common.Collections.IReadOnlyList(Of ModelReliabilityMeasure))
        If ofRM IsNot Nothing Then
            'First, remove the listeners of the ResponseFunction while it is being edited
            Me.RemoveReliabilityMeasureListeners(ofRM)
            Me._editRM = ofRM
            Dim rfList As Common.Collections.ListBaseView(Of ModelReliabilityMeasure, ResponseFunction) = New Common.Collections.ListBaseView(Of ModelReliabilityMeasure, ResponseFunction)(others)
            Me._extDat.rfList = rfList
            'Now, display the response data editing form
            Using rdfEditForm As New frmEditDiscreteResponseData(ofRM, Me.MyUtilities, rfList)
                AddHandler rdfEditForm.SelectedResponseFunctionChanged, New frmEditDiscreteResponseData.SelectedResponseFunctionChangedEventHandler(AddressOf respFuncFrm_SelectedResponseFunctionChanged)
                Me._editForm = rdfEditForm
                ' Blocks until the dialog closes. modFunc_RemovedReliabilityMeasure may dismiss it
                ' during this time through _editForm.
                rdfEditForm.ShowDialog()
                ' Cleared as soon as the dialog closes, so later removals no longer target a
                ' closed dialog.
                Me._editForm = Nothing
                RemoveHandler rdfEditForm.SelectedResponseFunctionChanged, New frmEditDiscreteResponseData.SelectedResponseFunctionChangedEventHandler(AddressOf respFuncFrm_SelectedResponseFunctionChanged)
            End Using
            'Finally, add the listeners of this ResponseFunction back
            Me.AddReliabilityMeasureListeners(Me._editRM)
            ' Cleared only after its listeners have been restored on the line above.
            Me._editRM = Nothing
            'Mark the form as needing checks
            Me.NeedsChecks(False, True, True, True) = True
        End If
    End Sub

    ''' <summary>
    ''' Duplicates the selected function rows, passing DropModelFunction as the callback that
    ''' receives each item.
    ''' </summary>
    Private Sub cmsItemCopyFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemCopyFunc.Click
        DuplicateItems(Of ModelFunction)(gridFuncs, AddressOf DropModelFunction)
    End Sub

    Private Sub cmsItemFuncCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemFuncCopyWithHead.Click
        'Copies only the selected content in the grid - with headers
        CopyGridData(Me.gridFuncs, CType(3, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemFuncCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemFuncCopyWithoutHead.Click
        'Copies only the selected content in the grid - with out the headers
        CopyGridData(Me.gridFuncs, ClipboardCopyModeEnum.None)
    End Sub

    Private Sub cmsItemRelMeasCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemRelMeasCopyWithHead.Click
        'Copies only the selected content in the grid - with headers
        CopyGridData(Me.gridRelMeas, CType(3, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemRelMeasCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemRelMeasCopyWithoutHead.Click
        'Copies only the selected content in the grid - with out the headers
        CopyGridData(Me.gridRelMeas, ClipboardCopyModeEnum.None)
    End Sub

    ''' <summary>
    ''' Shows the selected measure's full test log, with a header naming its type and ID. The menu
    ''' enables this only when that log has entries.
    ''' </summary>
    Private Sub cmsItemRelMeasShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemRelMeasShowAllMsgs.Click
        'Show all messages of selected reliability measure
        Dim selRelMeas As ModelReliabilityMeasure = Me.GetSelectedRelMeas
        If selRelMeas IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & selRelMeas.GetTypeAndIDString
            MMShowAllMessages.Show(MyModelDataTester.Test(selRelMeas))
        End If
    End Sub

    ''' <summary>
    ''' Same as the measure version, for the single selected function.
    ''' </summary>
    Private Sub cmsItemFuncShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemFuncShowAllMsgs.Click
        'Show all messages of selected function
        Dim selFunc As ModelFunction = Me.GetSelectedFunc
        If selFunc IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & selFunc.GetTypeAndIDString
            MMShowAllMessages.Show(MyModelDataTester.Test(selFunc))
        End If
    End Sub

#Region " Rejects drags of rows inside either grid "

    Private Sub gridFuncs_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridFuncs.BeforeDragRow
    End Sub

    Private Sub gridRelMeas_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridRelMeas.BeforeDragRow
        ' Cancel is set first and nothing resets it, so dragging never reorders measure rows.
        e.Cancel = True
        Dim selFunc As ModelFunction = Me.GetSelectedFunc
        'Prevent moving rows of the reliability measures around
        If selFunc IsNot Nothing Then
            Dim fRow As Integer = Me.gridRelMeas.Rows.Fixed
            Dim rowNum As Integer = e.Row - fRow
            Dim newRowNum As Integer = e.Position - fRow
        End If
    End Sub

#End Region

#Region " MyModelDataTester "

    ''' <summary>
    ''' Validation used by this form: function and measure tests feed the row error icons, the
    ''' context menu state and "Show All Messages".
    ''' </summary>
    Private Class MyModelDataTester
        Inherits ModelDataTester

        ''' <summary>
        ''' Tests the tester's own model through the Test(Model) overload.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            Return Test(Me.Model)
        End Function

        ''' <summary>
        ''' Convenience overload that runs the function test into a new log.
        ''' </summary>
        Public Overloads Shared Function Test(ByVal modFunc As ModelFunction) As Log
            Return Test(modFunc, New Log)
        End Function

        ''' <summary>
        ''' Adds the function's StringID check as one entry, then lets the function add its own
        ''' measure checks to the same log before returning it.
        ''' </summary>
        Public Overloads Shared Function Test(ByVal modFunc As ModelFunction, ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(modFunc.CheckStringID)

            'Basic test the function measures...
            modFunc.CheckHasFunctionMeasures(errLog)

            Return errLog
        End Function

        ''' <summary>
        ''' A measure's errors come from VerifyUsability, called with Nothing as the log.
        ''' </summary>
        Public Overloads Shared Function Test(ByVal relMeas As ModelReliabilityMeasure) As Log
            Return relMeas.VerifyUsability(Nothing)
        End Function

        'A simple test not to be included in validity checking.
        Public Overloads Shared Function SimpleTest(ByVal modFunc As ModelFunction, ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(modFunc.CheckStringID)

            'Basic test the function measures...
            modFunc.CheckHasFunctionMeasures(errLog)

            Return errLog
        End Function

        Public Overloads Shared Function Test(ByVal m As Model) As Log
            Dim errLog As New Log
            Return errLog
        End Function

        ''' <summary>
        ''' Hands the model to the base tester, which the Model property in TestEntry reads.
        ''' </summary>
        Public Sub New(ByVal m As Model)
            MyBase.New(m)
        End Sub
    End Class

#End Region

#End Region

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Runs once, before the form type is first used. It fills both tooltip dictionaries and builds
    ''' the evaluation mode combo string, so OnLoad can rely on all three.
    ''' </summary>
    Shared Sub New()
        Dim modFuncProps As New Common.Collections.Dictionary(Of String, String)(5)
        modFuncProps.Add("StringID", "The name of the model function.")
        modFuncProps.Add("Notes", "Any user supplied notes associated with the model function.")
        MODFUNC_PROP_DESCRIPTIONS = modFuncProps

        Dim relMeasProps As New Common.Collections.Dictionary(Of String, String)(8)
        relMeasProps.Add("StringID", "The name of this reliability measure.")
        relMeasProps.Add("IsSelected", "Whether or not this reliability measure is selected for inclusion in the model.")
        relMeasProps.Add("Baseline", "The unaltered initial value of the reliability measure.")
        relMeasProps.Add("Units", "The units in which this reliability measure are calculated.")
        relMeasProps.Add("ImprovementType", "The direction of improvement for the reliability measure.")
        relMeasProps.Add("EvaluationMode", "The method by which this reliability measure will be evaluated.")
        relMeasProps.Add("Notes", "Any user supplied notes associated with the reliability measure.")
        RELMEAS_PROP_DESCRIPTIONS = relMeasProps

        ' Appends each enum name followed by "|", which leaves a "|" at the end of the string.
        For Each member As Object In System.Enum.GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= member.ToString & "|"
        Next member
    End Sub

    ''' <summary>
    ''' Runs only the component setup. No model is given, so the grids stay empty until the Model
    ''' property is set.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Passes the model, parent form and shared utilities to the base form before the controls are
    ''' created by InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal model As Model, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        'Initialize the form
        MyBase.New(model, parent, utils)
        InitializeComponent()
    End Sub

#End Region

#End Region

End Class 'frmEditModelFunctionRelMeasures
