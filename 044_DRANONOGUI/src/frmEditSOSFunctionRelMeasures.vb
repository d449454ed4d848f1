' Edits the functions of a system of systems in one grid (gridFuncs) and the reliability measures
' of the selected function in a second grid (gridRelMeas). A change of function selection detaches
' listeners from the measures shown, rebinds the measure grid and reattaches listeners, then
' refreshes the panel title and buttons. Sorting either grid records an undoable sort that is
' built before the sort and pushed after it. Row error icons come from the MySOSDataTester
' overloads, picked by item type. Editing response data opens a modal dialog whose navigation can
' change which measure is being edited.
Imports DRANONO.GUI.Controls
Imports DRANONO.SystemOfSystems
Imports C1.Win.C1FlexGrid

''' <summary>
''' This form is used to edit the SOSFunctions of a system of systems and their list of ReliabilityMeasures
''' </summary>
Public Class frmEditSOSFunctionRelMeasures

#Region " Fields (including Designer variables) "

    ''' <summary>
    ''' Validation helper whose shared Test overloads are chosen by the static type of the argument,
    ''' so the grid error code gets function checks, measure checks or system checks from the same
    ''' name.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

        ''' <summary>
        ''' Entry testing delegates to the SystemOfSystems overload, which returns a new empty log,
        ''' so this tester adds no messages at the wizard-entry level.
        ''' </summary>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return Test(Me.SystemOfSystems)
        End Function

        ''' <summary>
        ''' Collects two checks into one log: the function's string ID check and whether the
        ''' function has any function measures.
        ''' </summary>
        Public Shared Function Test(sosFunc As SOSFunction) As Common.Logging.Log
            Dim ret As New Common.Logging.Log()
            ret.AddEntry(sosFunc.CheckStringID())
            sosFunc.CheckHasFunctionMeasures(ret)
            Return ret
        End Function

        ''' <summary>
        ''' ValidateLog is given the caller's log so VerifyUsability always receives a log to append
        ''' to, even when errLog is Nothing.
        ''' </summary>
        Public Shared Function SimpleTest(sosFunc As SOSFunction, errLog As Common.Logging.Log) As Common.Logging.Log
            Return sosFunc.VerifyUsability(Common.Logging.UtilFuncs.ValidateLog(errLog))
        End Function

        Public Shared Function Test(relMeas As SOSReliabilityMeasure) As Common.Logging.Log
            Return relMeas.VerifyUsability(Nothing)
        End Function

        Public Shared Function Test(sos As SystemOfSystems) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

    End Class

    ''' <summary>
    ''' Shared factory, so callers can get this form's tester without an instance; the instance
    ''' override below only forwards to it.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Shared message boxes reused by every instance; each has an OK button, a 500 by 125 size and
    ''' its own title, and is passed to the cancellation display helpers.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMRelMeasDropFailed As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Reliability Measure Drop Failed")
    ''' <summary>
    ''' Pipe-separated list of evaluation mode names built once in the shared constructor and used
    ''' as the combo list of the EvaluationMode column.
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String
    ''' <summary>
    ''' Empty lists bound to the grids when the real data has to be released, such as on close, so
    ''' the grids keep no reference to model lists.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RELMEAS_SRC As New Common.Databinding.StringIDObservableKeyedBindingList(Of SOSReliabilityMeasure)
    Private Shared ReadOnly EMPTY_SOS_FUNC_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of SOSFunction)
    ''' <summary>
    ''' Tooltip text per bound column name for the function grid; looked up through _propDescs by
    ''' grid in grid_MouseMove.
    ''' </summary>
    Private Shared ReadOnly SOSFUNC_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(2) From _
    {
        {"StringID", "The name of the system of systems function."},
        {"Notes", "Any user supplied notes associated with the system of systems function."}
    }
    ''' <summary>
    ''' Tooltip text per bound column name for the measure grid; the capacity given is 8 while seven
    ''' entries are listed.
    ''' </summary>
    Private Shared ReadOnly RELMEAS_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)(8) From _
    {
        {"StringID", "The name of this reliability measure."},
        {"IsSelected", "Whether or not this reliability measure is selected for inclusion in the system of systems."},
        {"Baseline", "The unaltered initial value of the reliability measure."},
        {"Units", "The units in which this reliability measure are calculated."},
        {"ImprovementType", "The direction of improvement for the reliability measure."},
        {"EvaluationMode", "The method by which this reliability measure will be evaluated."},
        {"Notes", "Any user supplied notes associated with the reliability measure."}
    }
    ''' <summary>
    ''' Grid style created in OnLoad with a light gray background and scientific format, for example
    ''' 12345 shown as 1.235e+04.
    ''' </summary>
    Private _disabledStyle As CellStyle
    ''' <summary>
    ''' Maps each grid to its column description table so one MouseMove handler can serve both
    ''' grids.
    ''' </summary>
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(3)
    ''' <summary>
    ''' Count used by the add-function command; changed only through txtNum2Add_Validating, which
    ''' keeps it between 1 and 5000.
    ''' </summary>
    Private _num2Add As Integer = 1 'default to adding one object on button click
    ''' <summary>
    ''' True while the Control key is held over the function grid; a mouse down in that state starts
    ''' a copy drag.
    ''' </summary>
    Private _inDragMode As Boolean = False
    ''' <summary>
    ''' Undo records built in BeforeSort and completed and pushed in AfterSort; they are only valid
    ''' between those two events.
    ''' </summary>
    Private _pmSortUndo As Common.Undoing.UndoableSort(Of SOSReliabilityMeasure)
    Private _sfSortUndo As Common.Undoing.UndoableSort(Of SOSFunction)
    ''' <summary>
    ''' Tracks how many function rows a Delete key press will remove so BeforeDeleteRow can advance
    ''' the progress bar and reset it at the end.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)
    ''' <summary>
    ''' Non-null only while the response data dialog is open, so the removal handler can close it if
    ''' its measure is deleted.
    ''' </summary>
    Private _editForm As frmEditDiscreteResponseData
    ''' <summary>
    ''' The measure whose listeners are detached for the dialog; it follows the dialog's selection
    ''' and gets its listeners back when the dialog closes.
    ''' </summary>
    Private _editRM As SOSReliabilityMeasure = Nothing
    ''' <summary>
    ''' Holds the response function view passed to the dialog, so selection changes in the dialog
    ''' can be mapped back to a grid row.
    ''' </summary>
    Private ReadOnly _extDat As New ExtData
#End Region

#Region " Constructors "
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Container for data shared between EditResponseData and the dialog selection handler.
    ''' </summary>
    Private Class ExtData
        Public rfList As Common.Collections.IReadOnlyList(Of ResponseFunction)
        Public Sub New()

        End Sub
    End Class

    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(sos, parent, utils)

        InitializeComponent()
    End Sub
#End Region

#Region " Overrides "
    ''' <summary>
    ''' Runs the base checks first, autosizes the fixed columns of both grids, then adds per-row
    ''' results to the same log and returns it.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridFuncs)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridRelMeas)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears both grids' row errors in addition to whatever the base class clears.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridFuncs, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridRelMeas, True, False)
    End Sub

    ''' <summary>
    ''' Listeners are removed before rebinding to the empty lists, because
    ''' RemoveAllReliabilityMeasureListeners reads the grid's current data source; rebinding
    ''' afterwards would leave the old measures still subscribed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveAllReliabilityMeasureListeners()
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridRelMeas, EMPTY_RELMEAS_SRC, EMPTY_RELMEAS_SRC, AddressOf relMeasList_SortApplied)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridFuncs, EMPTY_SOS_FUNC_SRC, EMPTY_SOS_FUNC_SRC, AddressOf funcList_SortApplied)
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Styles, descriptions and grid defaults are set before binding; binding comes before
    ''' AddAllReliabilityMeasureListeners because that call walks the bound list, and the Manage
    ''' calls at the end set buttons for the initial selection.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        _disabledStyle = gridRelMeas.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray
        _disabledStyle.Format = "0.000e+00"
        _propDescs.Item(gridFuncs) = SOSFUNC_PROP_DESCRIPTIONS
        _propDescs.Item(gridRelMeas) = RELMEAS_PROP_DESCRIPTIONS

        'make the non-editable fields a color to indicate they
        gridRelMeas.Cols("Baseline").Style.BackColor = Color.LightGray
        gridRelMeas.Cols("StringID").Style.BackColor = Color.LightGray
        gridRelMeas.Cols("Units").Style.BackColor = Color.LightGray

        'allow users to put long text in notes
        gridRelMeas.Cols("Notes").Style = gridRelMeas.Styles("NotesStyle")
        gridFuncs.Cols("Notes").Style = gridFuncs.Styles("NotesStyle")

        ' Both grids share the same default setup and the same notes-editing cell button handler.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFuncs, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridRelMeas, True, True)
        AddHandler gridFuncs.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridRelMeas.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        'update UI to reflect the member values
        txtNum2Add.Text = _num2Add.ToString()

        ' Order matters: rebind first, then attach listeners to the newly bound measures.
        RebindRelMeasGrid()
        RebindSOSFuncGrid()
        AddAllReliabilityMeasureListeners()

        ' Pasted text is trimmed; in the function grid this is limited to the StringID column.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridFuncs, "StringID")
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridRelMeas)
        ' ImprovementType cells show enum names through a data map; EvaluationMode cells offer the
        ' names built in the shared constructor.
        gridRelMeas.Cols("ImprovementType").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ImprovementType)("Name")
        gridRelMeas.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR
        ManageAddRelMeasButton()
        ManageDeleteFunctionsButton()
        ManageDeleteRelMeasuresButton()
        ManageEditResponseDataButton()
    End Sub

    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()

        Dim mySOS = Me.mySOS
    End Sub

    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()

        Dim mySOS = Me.mySOS
    End Sub
#End Region

#Region " grids and related binding code "

#Region " Code that applies to both grids "
    Private Sub gridRelMeas_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRelMeas.CellButtonClick
        Dim col As Integer = e.Col
        Dim stringIDCol As Integer = gridRelMeas.Cols("StringID").Index
    End Sub


    ''' <summary>
    ''' Left-click opens the add menu just below the button; the y offset of Height puts its top
    ''' edge at the button's bottom.
    ''' </summary>
    Private Sub btnAddNewPreDef_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAddRelMeas.MouseUp
        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
            cmAddBtnItems.Show(btnAddRelMeas, 0, btnAddRelMeas.Height)
        End If
    End Sub

    ''' <summary>
    ''' Runs only with a single function selected; moves the measure grid's current column to
    ''' ImprovementType and gives the grid focus so editing starts there.
    ''' </summary>
    Private Sub rmProtoMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rmItem As Common.Identified.GUI.StringIDToolStripMenuItem(Of ReliabilityMeasurePrototype) = sender
        Dim sosFunc = GetSelectedFunc()
        If sosFunc IsNot Nothing Then
            gridRelMeas.Col = gridRelMeas.Cols("ImprovementType").Index
            gridRelMeas.Focus()
        End If
    End Sub

    Private Sub cmAddBtnItems_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmAddBtnItems.Opening
        Dim sosFunc = GetSelectedFunc()
    End Sub


    ''' <summary>
    ''' Called once for each row the grid deletes; after the Delete key set the total in
    ''' gridSOSFuncs_KeyDown, each call advances the count and the bar, and once the store reports
    ''' done both are reset. For example, three selected rows give Reset(3, 0) and three increments.
    ''' </summary>
    Private Sub gridSOSFuncs_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.BeforeDeleteRow
        _opProg.Current += 1
        Me.sspbProgress.Value += 1
        If (_opProg.IsDone) Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

#End Region

#Region "Binding to partial class elements "

    Private Sub RebindSOSFuncGrid()

    End Sub

    ''' <summary>
    ''' Rebinds the measure grid through the shared helper, which also hooks
    ''' relMeasList_SortApplied; EMPTY_RELMEAS_SRC is passed as the fallback list.
    ''' </summary>
    Private Sub RebindRelMeasGrid()

        Dim sosFunc = Me.GetSelectedFunc()
        Dim relMeasSrc As Common.Collections.IList(Of SOSReliabilityMeasure) = EMPTY_RELMEAS_SRC
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridRelMeas, relMeasSrc, EMPTY_RELMEAS_SRC, AddressOf relMeasList_SortApplied)
    End Sub

    ''' <summary>
    ''' Returns a measure only when exactly one row is selected; zero or several selected rows give
    ''' Nothing.
    ''' </summary>
    Private Function GetSelectedRelMeas() As SOSReliabilityMeasure

        If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridRelMeas, False) <> 1) Then
            Return Nothing
        End If
        Return GetRelMeas(gridRelMeas.Row)
    End Function

    ''' <summary>
    ''' Same rule as GetSelectedRelMeas: only a single selected row yields a function, so menus and
    ''' buttons that need one function turn off for multi-selection.
    ''' </summary>
    Private Function GetSelectedFunc() As SOSFunction

        With gridFuncs
            If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False) <> 1) Then
                Return Nothing
            End If
            Return GetSOSFunc(.Row)
        End With
    End Function

    ''' <summary>
    ''' The bound list itself; listener setup and teardown iterate it, so it must be read before a
    ''' rebind to reach the old measures.
    ''' </summary>
    Private Function GetRelMeasGridDataSource() As Common.Collections.IList(Of SOSReliabilityMeasure)
        Return gridRelMeas.DataSource
    End Function

#End Region

#End Region

#Region " Public Interface for SOSFunctions "


    Private Sub btnAddNewSOSFunc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewSOSFunc.Click, cmsItemAddFunc.Click

    End Sub

#End Region

#Region " Public Interface for Reliability Measures "

    ''' <summary>
    ''' Does nothing when the grid has no data source; otherwise subscribes to each bound measure.
    ''' </summary>
    Private Sub AddAllReliabilityMeasureListeners()
        Dim relMeasSrc = GetRelMeasGridDataSource()
        If (relMeasSrc Is Nothing) Then Return
        For Each relMeas In relMeasSrc
            AddReliabilityMeasureListeners(relMeas)
        Next
    End Sub

    ''' <summary>
    ''' Mirror of AddAllReliabilityMeasureListeners; it must run against the same bound list so that
    ''' every subscription is matched.
    ''' </summary>
    Private Sub RemoveAllReliabilityMeasureListeners()
        Dim relMeasSrc = GetRelMeasGridDataSource()
        If (relMeasSrc Is Nothing) Then Return
        For Each relMeas In relMeasSrc
            RemoveReliabilityMeasureListeners(relMeas)
        Next
    End Sub

    ''' <summary>
    ''' Converts a grid row, fixed rows included in the numbering, to the item bound there.
    ''' </summary>
    Private Function GetSOSFunc(row As Integer) As SOSFunction
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSFunction)(gridFuncs, row)
    End Function

    Private Function GetRelMeas(row As Integer) As SOSReliabilityMeasure
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSReliabilityMeasure)(gridRelMeas, row)
    End Function


    ''' <summary>
    ''' One handler for both grids; the grid is taken from sender and its error reasons are shown
    ''' with the property-change message box.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridFuncs.GridError, gridRelMeas.GridError
        Dim grid = CType(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Drag mode only changes the flag and the cursor; the drag itself starts in
    ''' gridSOSFuncs_MouseDown.
    ''' </summary>
    Private Sub EnterDragMode()
        _inDragMode = True
        gridFuncs.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode()
        _inDragMode = False
        gridFuncs.Cursor = Cursors.Default
    End Sub
#End Region

#Region " Reliability Measure Event Handlers "

    ''' <summary>
    ''' Listeners are added only when the changed function is the one shown, since only its measures
    ''' are in the grid; the undo pack is pushed so the addition can be undone.
    ''' </summary>
    Private Sub sosFunc_AddedReliabilityMeasure(ByVal who As SOSFunction, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SOSReliabilityMeasure))
        If who Is GetSelectedFunc() Then
            AddReliabilityMeasureListeners(args.Item)
        End If
        ' Save and error checks are flagged by hand here.
        Me.NeedsSaveCheck = True 'this needs to be done since I'm no longer using entity type controls and doing it automatically
        Me.NeedsErrorCheck = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub sosFunc_AddReliabilityMeasureCanceled(ByVal who As SOSFunction, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SOSReliabilityMeasure))
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    ''' <summary>
    ''' Closes the response data dialog with Cancel if it is showing the removed item, before the
    ''' item's listeners are dropped.
    ''' </summary>
    Private Sub sosFunc_RemovedReliabilityMeasure(ByVal who As SOSFunction, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SOSReliabilityMeasure))
        If (_editForm IsNot Nothing AndAlso _editForm.ResponseFunction Is args.Item) Then
            _editForm.Dismiss(Windows.Forms.DialogResult.Cancel)
        End If
        If who Is GetSelectedFunc() Then
            RemoveReliabilityMeasureListeners(args.Item)
        End If
        Me.NeedsSaveCheck = True 'this needs to be done since I'm no longer using entity type controls and doing it automatically
        Me.NeedsErrorCheck = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' After a refused removal, the grid is rebound and its row errors are recomputed so it shows
    ''' the list as it still is.
    ''' </summary>
    Private Sub sosFunc_RemoveReliabilityMeasureCanceled(ByVal who As SOSFunction, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of SOSReliabilityMeasure))
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        If (who Is GetSelectedFunc()) Then
            Me.RebindRelMeasGrid()
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSReliabilityMeasure)(gridRelMeas, Function(e) MySOSDataTester.Test(e), True, False)
        End If

    End Sub

#End Region

#Region " Error Reporting Code "

    ''' <summary>
    ''' Tests every bound row of each grid with the matching tester overload and merges both results
    ''' into errLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSReliabilityMeasure)(gridRelMeas, Function(e) MySOSDataTester.Test(e), True, False))
        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SOSFunction)(gridFuncs, Function(e) MySOSDataTester.Test(e), True, False))
        Return errLog
    End Function

#End Region

#Region " grdSOSFuncs-related code "

    ''' <summary>
    ''' Optional parameters let sort handlers call this directly. Listeners are removed from the old
    ''' measures before the rebind and added to the new ones after it; reversing this would leave
    ''' the old measures subscribed. Error checks are flagged because the displayed rows changed.
    ''' </summary>
    Private Sub gridSOSFuncs_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing) Handles gridFuncs.SelChange
        Me.RemoveAllReliabilityMeasureListeners()

        Me.RebindRelMeasGrid()

        Me.AddAllReliabilityMeasureListeners()

        ManageRelMeasPanel()
        ManageAddRelMeasButton()
        ManageDeleteFunctionsButton()
        Me.NeedsErrorCheck = True

    End Sub

    ''' <summary>
    ''' Title becomes, for example, Reliability Measures of "Pump" with one function selected, and
    ''' the plain title otherwise.
    ''' </summary>
    Private Sub ManageRelMeasPanel()
        Dim sosFunc = GetSelectedFunc()
        cspRelMeas.Text = "Reliability Measures"
        If (sosFunc IsNot Nothing) Then
            cspRelMeas.Text &= " of """ & sosFunc.StringID & """"
        End If
    End Sub

    ''' <summary>
    ''' Enabled for one or more selected rows; the new state is also returned.
    ''' </summary>
    Private Function ManageDeleteFunctionsButton() As Boolean
        btnDelFuncs.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False) > 0
        Return btnDelFuncs.Enabled
    End Function

    Private Sub gridRelMeas_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing) Handles gridRelMeas.SelChange
        ManageDeleteRelMeasuresButton()
        ManageEditResponseDataButton()
    End Sub

    Private Function ManageDeleteRelMeasuresButton() As Boolean
        btnDelRelMeass.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridRelMeas, False) > 0
        Return btnDelRelMeass.Enabled
    End Function

    ''' <summary>
    ''' Enabled for any selection, but the warning icon is shown only for a single selected measure
    ''' whose response data check returns messages. The icon size is CInt(13 / 96 * 72) = CInt(9.75)
    ''' = 10 on each side, and the text moves right to leave room for it.
    ''' </summary>
    Private Function ManageEditResponseDataButton() As Boolean
        btnEditRespData.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridRelMeas, False) > 0
        Dim selRM = GetSelectedRelMeas()
        btnEditRespData.TextAlign = ContentAlignment.MiddleCenter
        btnEditRespData.Image = Nothing
        ' Alignment and image are reset above so that an icon from an earlier selection does not
        ' remain.
        If selRM Is Nothing Then Return btnEditRespData.Enabled
        Dim errLog = selRM.CheckAllResponseData(Nothing)
        If Not errLog.IsEmpty Then
            btnEditRespData.TextAlign = ContentAlignment.MiddleRight
            btnEditRespData.Image = errLog.IconImage(CInt(13 / 96 * 72), CInt(13 / 96 * 72))
        End If
        Return btnEditRespData.Enabled
    End Function

    ''' <summary>
    ''' Measures can only be added to a single selected function.
    ''' </summary>
    Private Function ManageAddRelMeasButton() As Boolean
        btnAddRelMeas.Enabled = GetSelectedFunc() IsNot Nothing
        Return btnAddRelMeas.Enabled
    End Function

    ''' <summary>
    ''' Captures the undo record before the grid reorders the list, with a description such as Sort
    ''' system of systems function list by "Notes"; only sortable data sources are handled.
    ''' </summary>
    Private Sub gridSOSFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.BeforeSort
        Dim sortableSrcList = TryCast(gridFuncs.DataSource, Common.Collections.ISortable(Of SOSFunction))
        If (sortableSrcList IsNot Nothing) Then
            _sfSortUndo = New Common.Undoing.UndoableSort(Of SOSFunction)(sortableSrcList, "Sort system of systems function list by """ & gridFuncs.Cols(e.Col).Caption & """")
        End If
    End Sub

    ''' <summary>
    ''' Completes the record from BeforeSort with the comparer now in effect and pushes it; it
    ''' depends on BeforeSort having run for the same sort.
    ''' </summary>
    Private Sub gridSOSFuncs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.AfterSort
        Dim sortableSrcList = TryCast(gridFuncs.DataSource, Common.Collections.ISortable(Of SOSFunction))
        If (sortableSrcList IsNot Nothing) Then
            _sfSortUndo.NewComparer = sortableSrcList.Comparer
            Me.UndoStack.Push(_sfSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' Reapplies the selection logic, since a reorder can put a different function under the
    ''' selected row, and marks the form as needing a save.
    ''' </summary>
    Private Sub funcList_SortApplied(ByVal who As Common.Collections.ISortable(Of SOSFunction), ByVal args As EventArgs)
        gridSOSFuncs_SelChange()
        Me.NeedsSaveCheck = True
    End Sub

#End Region

#Region " grdSOSFuncRelMeas-related code "

    ''' <summary>
    ''' The description includes the function and sort order, for example Sort reliability measures
    ''' of "Pump" by "Units" (Ascending); with no single selected function no record is made.
    ''' </summary>
    Private Sub gridRelMeas_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridRelMeas.BeforeSort
        Dim sortableSrcList = TryCast(gridRelMeas.DataSource, Common.Collections.ISortable(Of SOSReliabilityMeasure))
        If (sortableSrcList IsNot Nothing) Then
            Dim selSOS = GetSelectedFunc()
            If (selSOS IsNot Nothing) Then
                _pmSortUndo = New Common.Undoing.UndoableSort(Of SOSReliabilityMeasure)(sortableSrcList, "Sort reliability measures of """ & selSOS.StringID & """ by """ & gridRelMeas.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same checks as gridRelMeas_BeforeSort so a record is pushed only when one was
    ''' created for this sort.
    ''' </summary>
    Private Sub gridRelMeas_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridRelMeas.AfterSort
        Dim sortableSrcList = TryCast(gridRelMeas.DataSource, Common.Collections.ISortable(Of SOSReliabilityMeasure))
        If (sortableSrcList IsNot Nothing) Then
            Dim selSOS = GetSelectedFunc()
            If (selSOS IsNot Nothing) Then
                _pmSortUndo.NewComparer = sortableSrcList.Comparer
                Me.UndoStack.Push(_pmSortUndo)
            End If
        End If
    End Sub

    Private Sub relMeasList_SortApplied(ByVal who As Common.Collections.ISortable(Of SOSReliabilityMeasure), ByVal args As EventArgs)
        Me.NeedsChecks() = True
    End Sub


#End Region

#Region " C1FlexGrid-specific drag-drop code "

    Private Sub DropSOSFunction(ByVal dropped As SOSFunction, ByVal effect As DragDropEffects)

    End Sub
    ''' <summary>
    ''' Reads one function from the drag data and drops it with the effects the source allowed.
    ''' </summary>
    Private Sub DropSingleSOSFunc(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim srcType = GetType(SOSFunction)
        Dim copiedSOSFunc As SOSFunction = e.Data.GetData(srcType)
        DropSOSFunction(copiedSOSFunc, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Drops each function of a multi-item drag in list order.
    ''' </summary>
    Private Sub DropMultipleSOSFuncs(ByVal e As System.Windows.Forms.DragEventArgs)
        Dim srcType = GetType(Common.Collections.LinkedList(Of SOSFunction))
        Dim copiedSOSFuncs As Common.Collections.LinkedList(Of SOSFunction) = e.Data.GetData(srcType)
        For Each copiedSOSFunc In copiedSOSFuncs
            DropSOSFunction(copiedSOSFunc, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' A single function is checked first; a linked list of functions is handled only when no
    ''' single function is present.
    ''' </summary>
    Private Sub gridSOSFuncs_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridFuncs.DragDrop
        Dim multiSrcType = GetType(Common.Collections.LinkedList(Of SOSFunction))
        Dim singleSrcType = GetType(SOSFunction)
        If e.Data.GetDataPresent(singleSrcType) Then
            DropSingleSOSFunc(e)
        ElseIf e.Data.GetDataPresent(multiSrcType) Then
            DropMultipleSOSFuncs(e)
        End If
    End Sub

    ''' <summary>
    ''' Shows the copy cursor only for the two data types DragDrop can handle, so other drags are
    ''' refused.
    ''' </summary>
    Private Sub gridSOSFuncs_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridFuncs.DragOver
        Dim multiSrcType = GetType(Common.Collections.LinkedList(Of SOSFunction))
        Dim singleSrcType = GetType(SOSFunction)
        If e.Data.GetDataPresent(multiSrcType) OrElse _
           e.Data.GetDataPresent(singleSrcType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Control enters drag mode; Delete sets the progress total to the selected row count before
    ''' the grid deletes, so BeforeDeleteRow can count the rows.
    ''' </summary>
    Private Sub gridSOSFuncs_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridFuncs.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        ElseIf e.KeyCode = Keys.Delete Then
            Dim rowCount = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridFuncs, True)
            _opProg.Reset(rowCount, 0)
            ResetGeneralProgressBar(rowCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridSOSFuncs_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles gridFuncs.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode()
        End If
    End Sub

    ''' <summary>
    ''' In drag mode a mouse down starts a copy drag of the items bound to the selected rows.
    ''' </summary>
    Private Sub gridSOSFuncs_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridFuncs.MouseDown
        If _inDragMode Then
            gridFuncs.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SOSFunction)(gridFuncs, True), DragDropEffects.Copy)
        End If
    End Sub

    ''' <summary>
    ''' Tooltips for both grids; the description table is chosen by the grid that raised the event.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridFuncs.MouseMove, gridRelMeas.MouseMove
        Dim grid = CType(sender, C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region

#Region " cmsFuncs- and related menu items-specific code "

    Private Sub cmsItemDelFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemDelFunc.Click, btnDelFuncs.Click

    End Sub

    Private Sub cmsItemVisMOPEffects_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemVisMOPEffects.Click
        Dim selSOSFunc = Me.GetSelectedFunc()
    End Sub

    ''' <summary>
    ''' Item texts follow the selection count, for example 3 selected gives "Delete Functions (3)"
    ''' and 0 gives "Delete Functions (0)"; the copy-with-header items need at least one non-fixed
    ''' row.
    ''' </summary>
    Private Sub cmsFuncs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsFuncs.Opening
        Dim selCount = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False)
        cmsItemVisMOPEffects.Enabled = selCount = 1
        cmsItemDelFunc.Enabled = selCount > 0
        cmsItemCopyFunc.Enabled = selCount > 0
        cmsItemFuncCopyWithHead.Enabled = gridFuncs.Rows.Count > gridFuncs.Rows.Fixed
        cmsItemFuncCopyWithoutHead.Enabled = gridFuncs.Rows.Count > gridFuncs.Rows.Fixed

        'update texts
        cmsItemDelFunc.Text = "Delete Function"
        If selCount <> 1 Then
            cmsItemDelFunc.Text &= "s (" & selCount & ")"
        End If
        cmsItemCopyFunc.Text = "Copy Function"
        If selCount <> 1 Then
            cmsItemCopyFunc.Text &= "s (" & selCount & ")"
        End If

        ' Focus returns to the function grid when its menu opens.
        gridFuncs.Focus()

        cmsItemAddFunc.Text = "Add Function"
        If _num2Add <> 1 Then
            cmsItemAddFunc.Text &= "s (" & _num2Add & ")"
        End If

        ' Show All is enabled only when one function is selected and its test log has entries; its
        ' text names that function.
        With cmsItemFuncShowAllMsgs
            Dim selSOSFunc = GetSelectedFunc()
            .Enabled = (selSOSFunc IsNot Nothing AndAlso Not MySOSDataTester.Test(selSOSFunc).IsEmpty)
            .Text = "Show All"
            If selSOSFunc IsNot Nothing Then .Text &= " """ & selSOSFunc.StringID & """"
            .Text &= " Messages"
        End With

    End Sub

#End Region

#Region " cmsRelMeas- and related menu items-specific code (this menu is neither shared by dgSOSFuncRelMeas nor shared by something else) "

    Private Sub cmsItemDelRelMeas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemDelRelMeas.Click, btnDelRelMeass.Click
        Dim selSOSFunc = Me.GetSelectedFunc()
    End Sub

    ''' <summary>
    ''' Same pattern as cmsFuncs_Opening for measures; response data editing needs exactly one
    ''' selected row.
    ''' </summary>
    Private Sub cmsRelMeas_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsRelMeas.Opening
        Dim selCount = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridRelMeas, False)
        cmsItemDelRelMeas.Enabled = selCount > 0
        cmsItemRelMeasCopyWithHead.Enabled = gridRelMeas.Rows.Count > gridRelMeas.Rows.Fixed
        cmsItemRelMeasCopyWithoutHead.Enabled = gridRelMeas.Rows.Count > gridRelMeas.Rows.Fixed
        cmsItemEditRespData.Enabled = selCount = 1
        cmsItemDelRelMeas.Text = "Delete Reliability Measure"
        If selCount <> 1 Then
            cmsItemDelRelMeas.Text &= "s (" & selCount & ")"
        End If

        With cmsItemRelMeasShowAllMsgs
            Dim selRelMeas = GetSelectedRelMeas()
            .Enabled = (selRelMeas IsNot Nothing AndAlso Not MySOSDataTester.Test(selRelMeas).IsEmpty)
            .Text = "Show All"
            If selRelMeas IsNot Nothing Then .Text &= " """ & selRelMeas.StringID & """"
            .Text &= " Messages"
        End With

    End Sub

#End Region

#Region " cspFuncs-specific code "

    ''' <summary>
    ''' Enter validates the count first and starts the add only if validation passed; Handled stops
    ''' further processing of the key. Escape puts the last accepted count back in the box.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNum2Add.KeyPress
        Select Case e.KeyChar
            Case ChrW(System.Windows.Forms.Keys.Enter)
                Dim args = New System.ComponentModel.CancelEventArgs
                txtNum2Add_Validating(sender, args)
                If Not args.Cancel Then
                    Me.btnAddNewSOSFunc_Click(sender, e)
                End If
                e.Handled = True
            Case ChrW(System.Windows.Forms.Keys.Escape)
                txtNum2Add.Text = _num2Add.ToString
        End Select

    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000. For example, "0" parses but is below 1, and "abc"
    ''' fails to parse, so both cancel and _num2Add keeps its old value while the error is shown.
    ''' </summary>
    Private Sub txtNum2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
        Dim newNum2Add As Integer = 0
        Dim result = Integer.TryParse(txtNum2Add.Text, newNum2Add)
        e.Cancel = (Not result) OrElse newNum2Add < 1 OrElse newNum2Add > 5000
        If Not e.Cancel Then
            _num2Add = newNum2Add
        Else
            DisplayAddCountFieldErrorReasons(newNum2Add, result, 5000, MMPropChangeCanceled)
        End If
    End Sub

#End Region

#Region " cspRelMeas-specific code through dgResponseMeasuresValueChanged() "

    Private Sub btnEditRespData_Click(sender As Object, e As EventArgs) Handles btnEditRespData.Click, cmsItemEditRespData.Click
        Dim relMeas = GetSelectedRelMeas()
    End Sub

    ''' <summary>
    ''' Moves the detached listeners to follow the dialog: the previous item is subscribed again and
    ''' the new one unsubscribed. The grid row is the list index plus the fixed row count, for
    ''' example index 2 with one fixed row gives row 3; an item not found leaves index -1, which is
    ''' assigned unchanged.
    ''' </summary>
    Private Sub respFuncFrm_SelectedResponseFunctionChanged(sender As Object, args As Common.Events.ModifiedValueEventArgs(Of ResponseFunction))
        If (_extDat Is Nothing) Then Return
        _editRM = args.NewValue

        AddReliabilityMeasureListeners(args.OldValue)
        RemoveReliabilityMeasureListeners(_editRM)
        Dim rmIdx = _extDat.rfList.IndexOf(args.NewValue, Common.Util.ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
        gridRelMeas.Row = If(rmIdx = -1, rmIdx, rmIdx + gridRelMeas.Rows.Fixed)
    End Sub

    ''' <summary>
    ''' Does nothing for Nothing. The edited measure loses its listeners while the modal dialog
    ''' runs; afterwards whichever measure is current in _editRM gets them back and checks are
    ''' flagged. _editForm is set only while the dialog is shown so a removal can close it.
    ''' </summary>
    Private Sub EditResponseData(ofRF As SOSReliabilityMeasure, others As Common.Collections.IReadOnlyList(Of SOSReliabilityMeasure))
        If (ofRF Is Nothing) Then Return
        RemoveReliabilityMeasureListeners(ofRF)
        _editRM = ofRF
        'load extra data to use for passing along
        Dim rfList As New Common.Collections.ListBaseView(Of SOSReliabilityMeasure, ResponseFunction)(others)
        _extDat.rfList = rfList
        Using editFrm = New frmEditDiscreteResponseData(ofRF, MyUtilities, rfList)
            AddHandler editFrm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
            _editForm = editFrm
            editFrm.ShowDialog()

            _editForm = Nothing
            RemoveHandler editFrm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
        End Using
        AddReliabilityMeasureListeners(_editRM)
        _editRM = Nothing
        Me.NeedsChecks() = True
    End Sub

#End Region

#Region " More code for the popup menus "


    ''' <summary>
    ''' Duplicates the selected functions through the same drop routine that handles drags.
    ''' </summary>
    Private Sub cmsItemCopyFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemCopyFunc.Click
        DuplicateItems(Of SOSFunction)(gridFuncs, AddressOf DropSOSFunction)
    End Sub

    ''' <summary>
    ''' The two copy commands differ only in whether all headers are copied along with the data.
    ''' </summary>
    Private Sub cmsItemFuncCopyWithHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemFuncCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridFuncs, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemFuncCopyWithoutHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemFuncCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridFuncs, ClipboardCopyModeEnum.DataOnly)
    End Sub


    Private Sub cmsItemRelMeasCopyWithHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemRelMeasCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridRelMeas, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemRelMeasCopyWithoutHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemRelMeasCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridRelMeas, ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Shows the full message log of the single selected measure under a header naming its type and
    ''' ID.
    ''' </summary>
    Private Sub cmsItemRelMeasShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemRelMeasShowAllMsgs.Click
        Dim selRelMeas = GetSelectedRelMeas()
        If (selRelMeas Is Nothing) Then Return

        MMShowAllMessages.HeaderText = "The following are all reported messages of " & selRelMeas.GetTypeAndIDString()
        MMShowAllMessages.Show(MySOSDataTester.Test(selRelMeas))
    End Sub

    ''' <summary>
    ''' Same as the measure version, for the single selected function.
    ''' </summary>
    Private Sub cmsItemFuncShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemFuncShowAllMsgs.Click
        Dim selSOSFunc = GetSelectedFunc()
        If (selSOSFunc Is Nothing) Then Return

        MMShowAllMessages.HeaderText = "The following are all reported messages of " & selSOSFunc.GetTypeAndIDString()
        MMShowAllMessages.Show(MySOSDataTester.Test(selSOSFunc))
    End Sub

#End Region

    ''' <summary>
    ''' Builds EVAL_MODE_COMBO_STR from the enum names in enum order, each followed by a pipe, so
    ''' members A and B give "A|B|".
    ''' </summary>
    Shared Sub New()
        For Each eval In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= eval.ToString() & "|"
        Next
    End Sub

End Class
