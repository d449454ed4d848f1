' A form for editing system-of-systems functions and their performance measures, laid out as two
' C1FlexGrid grids with context menus, tooltips, drag and drop, undoable sorting and per-row error
' indicators. Selecting a function row runs gridFuncs_SelChange, which detaches listeners from the
' measures currently bound, rebinds the measure grid, reattaches listeners, and then refreshes the
' panel title and button states. The nested MySOSDataTester supplies the Test overloads used for
' row error icons, menu enabling and the "Show All Messages" items. While the modal response-data
' editor is open, _editForm, _editPM and _extDat hold the editing state, and the measure being
' edited has its listeners detached. _opProg and the progress bar count function rows as the grid
' deletes them, and _inDragMode follows the Ctrl key so a mouse press can start a drag.
Imports DRANONO.GUI.Controls.UtilFuncs
Imports Common.Wizard.GUI
Imports Common.Logging.GUI
Imports Common.Identified.GUI
Imports Common.Collections
Imports Common.Util
Imports Common.Undoing
Imports Common.Logging
Imports Common.GUI.Util.GraphicalMessageManager
Imports Common.Databinding
Imports Common.Events

Partial Public Class frmEditSOSFunctionPerfMeasures
    Inherits TMOSOSForm

#Region "   Variables, Properties, Members"

    ''' <summary>
    ''' Pipe-delimited list of evaluation mode names for the EvaluationMode column's ComboList,
    ''' built once by the shared constructor. For an enum with names A and B it becomes "A|B|", with
    ''' a trailing pipe.
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String
    ''' <summary>
    ''' Message managers shared by every instance of the form, each an OK-style box of 500 by 125
    ''' with its own title. The cancellation handlers pass them to DisplayCancellationReasons.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = _
        New LogMessageManager(Style.OK, New Size(500, 125), Nothing, , , , True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As LogMessageManager = _
        New LogMessageManager(Style.OK, New Size(500, 125), Nothing, , , , True, False, "Addition Failed")
    Protected Shared ReadOnly MMPerfMeasDropFailed As LogMessageManager = _
        New LogMessageManager(Style.OK, New Size(500, 125), Nothing, , , , True, False, "Performance Measure Drop Failed")

    ''' <summary>
    ''' Empty lists shared by all instances. Binding a grid to these releases the model lists it was
    ''' bound to, and they also serve as the fallback source passed to RebindGrid.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PERFMEAS_SRC As StringIDObservableKeyedBindingList(Of SOSPerformanceMeasure) = _
         New StringIDObservableKeyedBindingList(Of SOSPerformanceMeasure)
    Private Shared ReadOnly EMPTY_SOS_FUNC_SRC As UIDObservableKeyedBindingList(Of SOSFunction) = _
         New UIDObservableKeyedBindingList(Of SOSFunction)

    ''' <summary>
    ''' Column-name-to-description tooltips for the function grid, reached through _propDescs by
    ''' grid_MouseMove. The constructor argument is only an initial capacity.
    ''' </summary>
    Private Shared ReadOnly SOSFUNC_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = _
        New Common.Collections.Dictionary(Of String, String)(5) From _
        {
          {"StringID", "The name of the system of systems function."},
          {"Notes", "Any user supplied notes associated with the system of systems function."}
        }

    ''' <summary>
    ''' Tooltip descriptions for the performance-measure grid, keyed by bound column name. Columns
    ''' with no entry here get no description.
    ''' </summary>
    Private Shared ReadOnly PERFMEAS_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = _
        New Common.Collections.Dictionary(Of String, String)(8) From _
        {
          {"StringID", "The name of this performance measure."},
          {"IsSelected", "Whether or not this performance measure is selected for inclusion in the system of systems."},
          {"Baseline", "The unaltered initial value of the performance measure."},
          {"Units", "The units in which this performance measure are calculated."},
          {"ImprovementType", "The direction of improvement for the performance measure."},
          {"EvaluationMode", "The method by which this performance measure will be evaluated."},
          {"Notes", "Any user supplied notes associated with the performance measure."}
        }

    ''' <summary>
    ''' Named "Disabled" style created in OnLoad on gridPerfMeas: light gray background and
    ''' scientific format, so 1500 displays as 1.500e+03.
    ''' </summary>
    Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle
    ''' <summary>
    ''' Maps each grid to its tooltip dictionary. It is filled in OnLoad for both grids, and
    ''' grid_MouseMove indexes it by the sender grid.
    ''' </summary>
    Private ReadOnly _propDescs As Common.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String)) = _
        New Common.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(3)
    ''' <summary>
    ''' Number of functions to add in one operation. txtNum2Add_Validating keeps it between 1 and
    ''' 5000, and it appears in the add menu text.
    ''' </summary>
    Private _num2Add As Integer = 1
    ''' <summary>
    ''' True only between a Ctrl key-down and key-up on gridFuncs. gridFuncs_MouseDown starts a drag
    ''' only while it is set.
    ''' </summary>
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' Sort undo records are created in BeforeSort and completed with the new comparer in AfterSort
    ''' before being pushed, so AfterSort relies on BeforeSort having run for the same sort.
    ''' </summary>
    Private _pmSortUndo As UndoableSort(Of SOSPerformanceMeasure)
    Private _mfSortUndo As UndoableSort(Of SOSFunction)
    ''' <summary>
    ''' Counts function rows deleted in one Delete-key operation. It is reset to the selection count
    ''' in gridFuncs_KeyDown, advanced per row in gridFuncs_BeforeDeleteRow, and reset to zero when
    ''' done.
    ''' </summary>
    Private ReadOnly _opProg As CountProgressStore = New CountProgressStore(0, 0)

    ' the form to edit the functional data (shape parameters, etc.)
    Private _editForm As frmEditDiscreteResponseData
    ' the performance measure currently being edited
    Private _editPM As SOSPerformanceMeasure = Nothing
    ''' <summary>
    ''' Holds the response-function list shown in the editor so
    ''' respFuncFrm_SelectedResponseFunctionChanged can map the editor's selection back to a grid
    ''' row.
    ''' </summary>
    Private ReadOnly _extDat As ExtData = New ExtData

#End Region ' Variables, Properties, Members
#Region "   Constructors, Destructors"

    ''' <summary>
    ''' Runs once, before the type is first used, appending each evaluation mode name followed by
    ''' "|".
    ''' </summary>
    Shared Sub New()
        For Each mode As Object In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= mode.ToString & "|"
        Next
    End Sub

    ''' <summary>
    ''' Parameterless constructor for the Windows Forms designer; it builds the controls without a
    ''' system of systems.
    ''' </summary>
    Protected Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Hands the system of systems, parent form and utilities to TMOSOSForm, then builds the
    ''' designer controls. Grids are bound later, in OnLoad.
    ''' </summary>
    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(sos, parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

#End Region ' Constructors, Destructors
#Region "   SOS Data Testing"

    ''' <summary>
    ''' Validation used by this form. The shared Test overloads give the per-row logs for functions
    ''' and measures, and TestEntry passes the SystemOfSystems member to the overload matching its
    ''' type.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return Test(SystemOfSystems)
        End Function

        ''' <summary>
        ''' A function's row log comes only from its string ID check. It drives the error icons on
        ''' gridFuncs and enables the function's "Show All Messages" item when not empty.
        ''' </summary>
        Public Shared Function Test(ByVal sosFunc As SOSFunction) As Log
            Dim log As Log = New Log
            log.AddEntry(sosFunc.CheckStringID())
            Return log
        End Function

        ''' <summary>
        ''' ValidateLog replaces a missing log before the call; because errLog is ByVal, the
        ''' replacement is not seen by the caller, only the returned log.
        ''' </summary>
        Public Shared Function SimpleTest(ByVal sosFunc As SOSFunction, ByVal errLog As Log) As Log
            errLog = Common.Logging.UtilFuncs.ValidateLog(errLog)
            Return sosFunc.VerifyUsability(errLog)
        End Function

        ''' <summary>
        ''' Passes no log, so the result is whatever Log VerifyUsability returns for the measure.
        ''' </summary>
        Public Shared Function Test(ByVal perfMeas As SOSPerformanceMeasure) As Log
            Return perfMeas.VerifyUsability(Nothing) 'no data testing here
        End Function

        ''' <summary>
        ''' Returns a new empty Log each call, so the system of systems itself reports no messages
        ''' through this tester.
        ''' </summary>
        Public Shared Function Test(ByVal sos As SystemOfSystems) As Log
            Return New Log
        End Function

        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

    End Class

    ''' <summary>
    ''' Shared factory, so a tester can be made without a form instance; GetSOSDataTester below
    ''' delegates to it.
    ''' </summary>
    Public Overloads Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

#End Region ' SOS Data Testing
#Region "   General GUI Code"

    ''' <summary>
    ''' Runs the base update first, then resizes the fixed columns that hold row error icons, then
    ''' merges the row checks of both grids into the log the base returned.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ' Auto size any empty pad columns in grids
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridFuncs)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPerfMeas)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the row error markers in both grids, using the same flag pair that UpdateRowErrors is
    ''' called with.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridFuncs, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPerfMeas, True, False)
    End Sub

    ''' <summary>
    ''' Listeners must be removed while the grid is still bound to the real measures, because
    ''' RemoveAllPerformanceMeasureListeners enumerates the grid's DataSource. After rebinding it
    ''' would see only the empty list and leave the handlers attached.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        RemoveAllPerformanceMeasureListeners()

        ' rebind to empty sources to clear out the memory
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridPerfMeas, EMPTY_PERFMEAS_SRC, EMPTY_PERFMEAS_SRC, AddressOf perfMeasList_SortApplied)

        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridFuncs, EMPTY_SOS_FUNC_SRC, EMPTY_SOS_FUNC_SRC, AddressOf funcList_SortApplied)

        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Order matters here: styles and tooltip maps first, then binding, then listeners, which read
    ''' the bound source. Column editors and button states come last, once a selection exists.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Set up the disabled cell style, to be used on grid cells that cannot be edited.
        _disabledStyle = gridPerfMeas.Styles.Add("Disabled")
        ' Gray background plus a three-decimal exponent format for cells shown with this style.
        _disabledStyle.BackColor = Color.LightGray
        _disabledStyle.Format = "0.000e+00"

        _propDescs(gridFuncs) = SOSFUNC_PROP_DESCRIPTIONS
        _propDescs(gridPerfMeas) = PERFMEAS_PROP_DESCRIPTIONS


        ' Set up the disabled cell style
        With gridPerfMeas
            ' Baseline, StringID and Units are tinted gray to match the disabled style.
            .Cols("Baseline").Style.BackColor = Color.LightGray
            .Cols("StringID").Style.BackColor = Color.LightGray
            .Cols("Units").Style.BackColor = Color.LightGray
            ' set the style for the notes column
            .Cols("Notes").Style = .Styles("NotesStyle")
        End With
        gridFuncs.Cols("Notes").Style = gridFuncs.Styles("NotesStyle")

        ' Both grids receive the same default setup with both flags on.
        DefaultInitializeGrid(gridFuncs, True, True)
        DefaultInitializeGrid(gridPerfMeas, True, True)

        ' One shared handler serves the cell buttons of both grids and is attached in code, not
        ' through Handles.
        AddHandler gridFuncs.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPerfMeas.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        ' Initialize Number of functions data GUI
        txtNum2Add.Text = _num2Add.ToString

        ' Binding must come before AddAllPerformanceMeasureListeners, since the listeners are
        ' attached to whatever the measure grid is bound to at that moment.
        RebindPerfMeasGrid()
        RebindSOSFuncGrid()
        AddAllPerformanceMeasureListeners()
        ' Both grids are registered so pasted text is trimmed before it reaches the cells.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridFuncs)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPerfMeas)

        ' ImprovementType shows enum values through a data map keyed by "Name"; EvaluationMode
        ' uses the pipe-delimited list built in the shared constructor.
        gridPerfMeas.Cols("ImprovementType").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ImprovementType)("Name")
        gridPerfMeas.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR

        ' Sets the initial enabled state of the add, delete and edit buttons from the selection
        ' that exists after binding.
        ManageAddPerfMeasButton()
        ManageDeleteFunctionsButton()
        ManageDeletePerfMeasuresButton()
        ManageEditResponseDataButton()
    End Sub

    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()

        With mySOS
        End With

    End Sub

    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()

        With mySOS
        End With

    End Sub

#End Region ' General GUI Code
#Region "   Performance Measure Grid Handling"

    Private Sub gridPerfMeas_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPerfMeas.CellButtonClick
    End Sub ' gridPerfMeas_CellButtonClick

    ''' <summary>
    ''' A left-button release on the add button drops its menu directly below it: x offset 0 and y
    ''' offset equal to the button height put the menu's top-left at the button's bottom-left
    ''' corner.
    ''' </summary>
    Private Sub btnAddNewPreDef_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAddPerfMeas.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            cmAddBtnItems.Show(btnAddPerfMeas, 0, btnAddPerfMeas.Height)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless exactly one function is selected. It then moves the grid's current
    ''' column to ImprovementType and focuses the grid.
    ''' </summary>
    Private Sub pmProtoMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        With CType(sender, StringIDToolStripMenuItem(Of SystemOfSystems.PerformanceMeasurePrototype))
        End With

        Dim sosFunc As SOSFunction = GetSelectedFunc()
        If sosFunc Is Nothing Then Return

        gridPerfMeas.Col = gridPerfMeas.Cols("ImprovementType").Index
        gridPerfMeas.Focus()
    End Sub

    Private Sub cmAddBtnItems_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmAddBtnItems.Opening
        GetSelectedFunc()

    End Sub ' cmAddBtnItems_Opening

#End Region ' Performance Measure Grid Handling
#Region "   SOS Function Grid Handling"

    ''' <summary>
    ''' Raised once per deleted row. With three rows selected, KeyDown sets the total to 3, and the
    ''' three calls advance the store and bar to 1, 2 and 3. Once the store reports done, both are
    ''' reset to zero with empty text.
    ''' </summary>
    Private Sub gridFuncs_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridFuncs.BeforeDeleteRow

        _opProg.Current += 1
        sspbProgress.Value += 1

        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

#End Region ' SOS Function Grid Handling
#Region "   Data Binding Helper Functions"

    Private Sub RebindSOSFuncGrid()
    End Sub

    ''' <summary>
    ''' Rebinds the measure grid, passing the empty list as the fallback and
    ''' perfMeasList_SortApplied as the sort callback. Callers that keep listeners must detach them
    ''' before and reattach after, as gridFuncs_SelChange does.
    ''' </summary>
    Private Sub RebindPerfMeasGrid()
        Dim singleSelSOS As SOSFunction = GetSelectedFunc()
        ' perf meas data grid rebinding.
        Dim antiSortMeasList As Common.Collections.IList(Of SOSPerformanceMeasure) = EMPTY_PERFMEAS_SRC
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridPerfMeas, antiSortMeasList, EMPTY_PERFMEAS_SRC, AddressOf perfMeasList_SortApplied)
    End Sub

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected, so none or several selected rows both
    ''' give Nothing. Otherwise it returns the item bound to the grid's current row.
    ''' </summary>
    Private Function GetSelectedPerfMeas() As SOSPerformanceMeasure
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerfMeas, False) <> 1 Then Return Nothing
        Return GetPerfMeas(gridPerfMeas.Row)
    End Function

    ''' <summary>
    ''' Same rule as GetSelectedPerfMeas: Nothing unless exactly one function row is selected,
    ''' otherwise the item at the current row.
    ''' </summary>
    Private Function GetSelectedFunc() As SOSFunction
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False) <> 1 Then Return Nothing
        Return GetSOSFunc(gridFuncs.Row)
    End Function

    ''' <summary>
    ''' Returns the bound source as the measure list. The listener helpers rely on this to reach the
    ''' same items the grid shows.
    ''' </summary>
    Private Function GetPerfMeasGridDataSource() As Common.Collections.IList(Of SOSPerformanceMeasure)
        Return gridPerfMeas.DataSource
    End Function

#End Region ' Data Binding Helper Functions
#Region "   Display Helper Functions"

    Private Sub btnAddNewSOSFunc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemAddFunc.Click, btnAddNewSOSFunc.Click
    End Sub

    ''' <summary>
    ''' Adds performance measure listeners for each performance measure bound
    ''' to the performance measure grid
    ''' </summary>
    Private Sub AddAllPerformanceMeasureListeners()
        ' Does nothing if the grid has no data source.
        Dim pmList As Common.Collections.IList(Of SOSPerformanceMeasure) = GetPerfMeasGridDataSource()
        If pmList IsNot Nothing Then
            For Each perfMeas As SOSPerformanceMeasure In pmList
                AddPerformanceMeasureListeners(perfMeas)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Must run before the measure grid is rebound, so handlers are removed from the same items
    ''' they were added to.
    ''' </summary>
    Private Sub RemoveAllPerformanceMeasureListeners()
        Dim pmList As Common.Collections.IList(Of SOSPerformanceMeasure) = GetPerfMeasGridDataSource()
        If pmList IsNot Nothing Then
            For Each perfMeas As SOSPerformanceMeasure In pmList
                RemovePerformanceMeasureListeners(perfMeas)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Row indexes are grid rows; the helper resolves them to the bound item.
    ''' </summary>
    Private Function GetSOSFunc(ByVal row As Integer) As SOSFunction
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSFunction)(gridFuncs, row)
    End Function ' getSOSFunc

    Private Function GetPerfMeas(ByVal row As Integer) As SOSPerformanceMeasure
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSPerformanceMeasure)(gridPerfMeas, row)
    End Function ' getPerfMeas

    ''' <summary>
    ''' Grid-level errors on the measure grid are reported through the base form's
    ''' property-change-canceled message manager.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridPerfMeas.GridError
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = sender
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' The hand cursor shows that pressing the mouse on gridFuncs will now start a drag.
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
    ''' Listeners are attached only when the owning function is the selected one, since only its
    ''' measures are bound. The undo pack is pushed so the addition can be undone from the form's
    ''' stack.
    ''' </summary>
    Private Sub sosFunc_AddedPerformanceMeasure(ByVal who As SOSFunction, ByVal args As ModifiedListWithUndoEventArgs(Of SOSPerformanceMeasure))
        ' Perform grid updates
        If who Is GetSelectedFunc() Then
            AddPerformanceMeasureListeners(args.Item)
        End If

        Me.NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Reports why adding a measure was refused, using the "Addition Failed" box.
    ''' </summary>
    Private Sub sosFunc_AddPerformanceMeasureCanceled(ByVal who As SOSFunction, ByVal args As ModifyListCanceledEventArgs(Of SOSPerformanceMeasure))
        DisplayCancellationReasons(args, MMAddFailed, True)

    End Sub

    ''' <summary>
    ''' If the open editor is showing the removed measure, it is dismissed with Cancel before the
    ''' listeners and undo stack are updated.
    ''' </summary>
    Private Sub sosFunc_RemovedPerformanceMeasure(ByVal who As SOSFunction, ByVal args As ModifiedListWithUndoEventArgs(Of SOSPerformanceMeasure))
        If _editForm IsNot Nothing AndAlso _editForm.ResponseFunction Is args.Item Then _
            _editForm.Dismiss(DialogResult.Cancel)

        If who Is GetSelectedFunc() Then
            RemovePerformanceMeasureListeners(args.Item)
        End If

        Me.NeedsChecks(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub
    ''' <summary>
    ''' Reports the refusal. If the owner is the selected function, the grid is rebound and its row
    ''' errors recomputed so the rows match the list again.
    ''' </summary>
    Private Sub sosFunc_RemovePerformanceMeasureCanceled(ByVal who As SOSFunction, ByVal args As ModifyListCanceledEventArgs(Of SOSPerformanceMeasure))
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        If who Is GetSelectedFunc() Then
            RebindPerfMeasGrid()
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridPerfMeas, Function(e As SOSPerformanceMeasure) MySOSDataTester.Test(e), True, False)
        End If
    End Sub

#End Region ' Display Helper Functions
#Region "   Error Testing Functions"

    ''' <summary>
    ''' Each measure row is checked with Test(SOSPerformanceMeasure) and each function row with
    ''' Test(SOSFunction); both results are merged into errLog, which is returned.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridPerfMeas, Function(e As SOSPerformanceMeasure) MySOSDataTester.Test(e), True, False))
        errLog.Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridFuncs, Function(e As SOSFunction) MySOSDataTester.Test(e), True, False))
        Return errLog
    End Function

#End Region ' Error Testing Functions
#Region "   Performance Measure List Event Handlers"

    ''' <summary>
    ''' The optional parameters let funcList_SortApplied call this directly. Listeners are detached,
    ''' the grid is rebound, then listeners are reattached, always in that order.
    ''' </summary>
    Private Sub gridFuncs_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing) _
        Handles gridFuncs.SelChange
        RemoveAllPerformanceMeasureListeners()
        RebindPerfMeasGrid()
        AddAllPerformanceMeasureListeners()

        ManagePerfMeasPanel()
        ManageAddPerfMeasButton()
        ManageDeleteFunctionsButton()

        NeedsErrorCheck = True
    End Sub


    ''' <summary>
    ''' With function "F1" as the single selection the title reads Performance Measures of "F1";
    ''' otherwise it is the plain caption.
    ''' </summary>
    Private Sub ManagePerfMeasPanel()
        Dim singleSelSOS As SOSFunction = GetSelectedFunc()
        cspPerfMeas.Text = "Performance Measures"
        If singleSelSOS IsNot Nothing Then cspPerfMeas.Text &= " of """ & singleSelSOS.StringID & """"
    End Sub

    ''' <summary>
    ''' Enabled when at least one function row is selected; the return value is the new state.
    ''' </summary>
    Private Function ManageDeleteFunctionsButton() As Boolean
        btnDelFuncs.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False) > 0
        Return btnDelFuncs.Enabled
    End Function


    Private Sub gridPerfMeas_SelChange(Optional ByVal sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing) _
        Handles gridPerfMeas.SelChange
        ManageDeletePerfMeasuresButton()
        ManageEditResponseDataButton()
    End Sub

    ''' <summary>
    ''' Enabled when at least one measure row is selected; the return value is the new state.
    ''' </summary>
    Private Function ManageDeletePerfMeasuresButton() As Boolean
        btnDelPerfMeass.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerfMeas, False) > 0
        Return btnDelPerfMeass.Enabled
    End Function

    ''' <summary>
    ''' Enabled for any selection, but the warning icon needs exactly one measure. Alignment and
    ''' image are reset on every call so a stale icon is cleared. When CheckAllResponseData reports
    ''' anything, a 13 by 13 icon is shown and the text moves right to make room.
    ''' </summary>
    Private Function ManageEditResponseDataButton() As Boolean
        btnEditRespData.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerfMeas, False) > 0

        Dim selectedPerfMeas As SOSPerformanceMeasure = GetSelectedPerfMeas()
        Dim log As Log
        btnEditRespData.TextAlign = ContentAlignment.MiddleCenter
        btnEditRespData.Image = Nothing
        If selectedPerfMeas Is Nothing Then Return btnEditRespData.Enabled

        log = selectedPerfMeas.CheckAllResponseData(Nothing)
        If Not log.IsEmpty() Then
            btnEditRespData.TextAlign = ContentAlignment.MiddleRight
            btnEditRespData.Image = log.IconImage(13, 13)
        End If

        Return btnEditRespData.Enabled
    End Function

    ''' <summary>
    ''' Adding measures needs exactly one selected function, because GetSelectedFunc returns Nothing
    ''' otherwise.
    ''' </summary>
    Private Function ManageAddPerfMeasButton() As Boolean
        btnAddPerfMeas.Enabled = (GetSelectedFunc() IsNot Nothing)
        Return btnAddPerfMeas.Enabled
    End Function

    ''' <summary>
    ''' Captures an undo record for the coming sort, labelled like: Sort system of systems function
    ''' list by "Name" (Ascending). It is only created when the grid's source is sortable.
    ''' </summary>
    Private Sub gridFuncs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.BeforeSort
        Dim listBinding As ISortable(Of SOSFunction) = TryCast(gridFuncs.DataSource, ISortable(Of SOSFunction))
        If listBinding IsNot Nothing Then
            _mfSortUndo = New UndoableSort(Of SOSFunction)(listBinding, "Sort system of systems function list by """ & _
                                           gridFuncs.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
        End If
    End Sub

    ''' <summary>
    ''' Completes the record begun in BeforeSort with the comparer now in use and pushes it onto the
    ''' undo stack.
    ''' </summary>
    Private Sub gridFuncs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridFuncs.AfterSort
        Dim listBinding As ISortable(Of SOSFunction) = TryCast(gridFuncs.DataSource, ISortable(Of SOSFunction))
        If listBinding IsNot Nothing Then
            _mfSortUndo.NewComparer = listBinding.Comparer
            UndoStack.Push(_mfSortUndo)
        End If
    End Sub

    ''' <summary>
    ''' A sort reorders rows, so the selection logic runs again to rebind the measure grid for
    ''' whatever function is now selected.
    ''' </summary>
    Private Sub funcList_SortApplied(ByVal who As ISortable(Of SOSFunction), ByVal args As EventArgs)
        gridFuncs_SelChange()
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' A record is made only when a single function is selected, and its text names that function
    ''' and the sorted column.
    ''' </summary>
    Private Sub gridPerfMeas_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPerfMeas.BeforeSort
        Dim listBinding As ISortable(Of SOSPerformanceMeasure) = TryCast(gridPerfMeas.DataSource, ISortable(Of SOSPerformanceMeasure))
        Dim mf As SOSFunction = GetSelectedFunc()

        If listBinding IsNot Nothing And mf IsNot Nothing Then
            _pmSortUndo = New UndoableSort(Of SOSPerformanceMeasure)(listBinding, "Sort performance measures of """ & _
                                           mf.StringID & """ by """ & gridPerfMeas.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
        End If
    End Sub

    ''' <summary>
    ''' Uses the same two conditions as BeforeSort, so it only pushes a record that BeforeSort
    ''' created.
    ''' </summary>
    Private Sub gridPerfMeas_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPerfMeas.AfterSort
        Dim listBinding As ISortable(Of SOSPerformanceMeasure) = TryCast(gridPerfMeas.DataSource, ISortable(Of SOSPerformanceMeasure))

        If listBinding IsNot Nothing AndAlso GetSelectedFunc() IsNot Nothing Then
            _pmSortUndo.NewComparer = listBinding.Comparer
            UndoStack.Push(_pmSortUndo)
        End If
    End Sub

    Private Sub perfMeasList_SortApplied(ByVal who As ISortable(Of SOSPerformanceMeasure), ByVal args As EventArgs)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region ' Performance Measures List Event Handlers

#Region "   Drag and Drop Handlers"

    Private Sub DropSOSFunction(ByVal dropped As SOSFunction, ByVal effect As DragDropEffects)
    End Sub

    ''' <summary>
    ''' Extracts the single dragged function and forwards it with the drag's allowed effect.
    ''' </summary>
    Private Sub DropSingleSOSFunc(ByVal e As DragEventArgs)
        Dim type As Type = GetType(SOSFunction)
        DropSOSFunction(CType(e.Data.GetData(type), SOSFunction), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Each function in the dragged list is handed to DropSOSFunction in list order.
    ''' </summary>
    Private Sub DropMultipleSOSFuncs(ByVal e As DragEventArgs)

        Dim LinkedList As Common.Collections.LinkedList(Of SOSFunction) = e.Data.GetData(GetType(Common.Collections.LinkedList(Of SOSFunction)))
        For Each node As SOSFunction In LinkedList
            DropSOSFunction(node, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' The single-function format is checked before the list format, so when both are present only
    ''' the single item is dropped.
    ''' </summary>
    Private Sub gridFuncs_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridFuncs.DragDrop
        Dim msfListType As Type = GetType(Common.Collections.LinkedList(Of SOSFunction))
        Dim msfType As Type = GetType(SOSFunction)
        If e.Data.GetDataPresent(msfType) Then
            DropSingleSOSFunc(e)
        ElseIf e.Data.GetDataPresent(msfListType) Then
            DropMultipleSOSFuncs(e)
        End If
    End Sub ' gridFuncs_DragDrop

    ''' <summary>
    ''' Copy is offered when either supported format is being dragged, and nothing otherwise.
    ''' </summary>
    Private Sub gridFuncs_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridFuncs.DragOver
        Dim msfListType As Type = GetType(Common.Collections.LinkedList(Of SOSFunction))
        Dim msfType As Type = GetType(SOSFunction)
        If e.Data.GetDataPresent(msfListType) OrElse e.Data.GetDataPresent(msfType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub ' gridFuncs_DragOver

    ''' <summary>
    ''' Ctrl starts drag mode. Delete sizes the progress store and bar to the selected row count
    ''' before the grid deletes rows and raises BeforeDeleteRow for each.
    ''' </summary>
    Private Sub gridFuncs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridFuncs.KeyDown
        If e.KeyCode = Keys.ControlKey Then EnterDragMode()

        If e.KeyCode = Keys.Delete Then
            Dim iSelCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, True)
            _opProg.Reset(iSelCount, 0)
            ResetGeneralProgressBar(iSelCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Releasing Ctrl leaves drag mode and restores the default cursor.
    ''' </summary>
    Private Sub gridFuncs_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridFuncs.KeyUp
        If e.KeyCode = Keys.ControlKey Then ExitDragMode()
    End Sub

    ''' <summary>
    ''' Starts a copy drag of the selected bound functions only while Ctrl is held. DoDragDrop
    ''' blocks until the drop finishes.
    ''' </summary>
    Private Sub gridFuncs_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridFuncs.MouseDown
        If Not _inDragMode Then Return
        gridFuncs.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SOSFunction)(gridFuncs, True), DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Shows the column tooltip from the description map belonging to whichever grid raised the
    ''' event.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridPerfMeas.MouseMove, gridFuncs.MouseMove
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = sender
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region ' Drag and Drop Handlers
#Region "   Copy/Paste Properties Functionality"

    Private Sub cmsItemDelFunc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelFuncs.Click, cmsItemDelFunc.Click
    End Sub

    Private Sub cmsItemVisMOPEffects_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemVisMOPEffects.Click
        GetSelectedFunc()
    End Sub

#Region "       Copied Item Context Menu"

    ''' <summary>
    ''' With three rows selected the items read "Delete Functions (3)" and "Copy Functions (3)";
    ''' with one they drop the count. Copy-grid items need at least one data row beyond the fixed
    ''' rows. Show All is enabled only for a single selected function whose test log is not empty.
    ''' </summary>
    Private Sub cmsFuncs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsFuncs.Opening
        Dim iSelRowCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncs, False)

        cmsItemVisMOPEffects.Enabled = (iSelRowCount = 1)
        cmsItemDelFunc.Enabled = (iSelRowCount > 0)
        cmsItemCopyFunc.Enabled = (iSelRowCount > 0)
        cmsItemFuncCopyWithHead.Enabled = (gridFuncs.Rows.Count > gridFuncs.Rows.Fixed)
        cmsItemFuncCopyWithoutHead.Enabled = (gridFuncs.Rows.Count > gridFuncs.Rows.Fixed)

        cmsItemDelFunc.Text = "Delete Function"
        If iSelRowCount <> 1 Then cmsItemDelFunc.Text &= "s (" & iSelRowCount & ")"
        cmsItemCopyFunc.Text = "Copy Function"
        If iSelRowCount <> 1 Then cmsItemCopyFunc.Text &= "s (" & iSelRowCount & ")"

        gridFuncs.Focus()

        cmsItemAddFunc.Text = "Add Function"
        If _num2Add <> 1 Then cmsItemAddFunc.Text &= "s (" & _num2Add & ")"

        With cmsItemFuncShowAllMsgs
            Dim sosFunc As SOSFunction = GetSelectedFunc()
            .Enabled = (sosFunc IsNot Nothing) AndAlso Not MySOSDataTester.Test(sosFunc).IsEmpty()
            .Text = "Show All"
            If sosFunc IsNot Nothing Then .Text &= " """ & sosFunc.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

    Private Sub cmsItemDelPerfMeas_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelPerfMeass.Click, cmsItemDelPerfMeas.Click
        GetSelectedFunc()
    End Sub

    ''' <summary>
    ''' Same pattern as the function menu: a counted delete label, copy items that need data rows,
    ''' and editing enabled only for exactly one selected measure.
    ''' </summary>
    Private Sub cmsPerfMeas_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsPerfMeas.Opening
        Dim iSelRowCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerfMeas, False)

        cmsItemDelPerfMeas.Enabled = (iSelRowCount > 0)
        cmsItemPerfMeasCopyWithHead.Enabled = (gridPerfMeas.Rows.Count > gridPerfMeas.Rows.Fixed)
        cmsItemPerfMeasCopyWithoutHead.Enabled = (gridPerfMeas.Rows.Count > gridPerfMeas.Rows.Fixed)
        cmsItemEditRespData.Enabled = (iSelRowCount = 1)

        cmsItemDelPerfMeas.Text = "Delete Performance Measure"
        If iSelRowCount <> 1 Then cmsItemDelPerfMeas.Text &= "s (" & iSelRowCount & ")"


        With cmsItemPerfMeasShowAllMsgs
            Dim perfMeas As SOSPerformanceMeasure = GetSelectedPerfMeas()
            .Enabled = (perfMeas IsNot Nothing) AndAlso Not MySOSDataTester.Test(perfMeas).IsEmpty()
            .Text = "Show All"
            If perfMeas IsNot Nothing Then .Text &= " """ & perfMeas.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

#End Region ' Copied Item Context Menu

#Region "       Duplicating Functions"

    ''' <summary>
    ''' Enter runs validation first and adds only if the value was accepted; Handled stops the key
    ''' from reaching the text box. Escape restores the last accepted count.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNum2Add.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Dim x As New System.ComponentModel.CancelEventArgs
            txtNum2Add_Validating(sender, x)
            If Not x.Cancel Then btnAddNewSOSFunc_Click(sender, e)
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            txtNum2Add.Text = _num2Add.ToString
        End If
    End Sub ' txtNum2Add_KeyPress

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000. "0", "5001" or "abc" cancel validation, which keeps
    ''' focus in the box, and show the reasons. An accepted value is stored in _num2Add.
    ''' </summary>
    Private Sub txtNum2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
        Dim v As Integer = 0
        Dim canConvert As Boolean = Integer.TryParse(txtNum2Add.Text, v)
        e.Cancel = (Not canConvert OrElse v < 1 OrElse v > 5000)
        If Not e.Cancel Then
            _num2Add = v
        Else
            DisplayAddCountFieldErrorReasons(v, canConvert, 5000, MMPropChangeCanceled)
        End If
    End Sub ' txtNum2Add_Validating

#End Region ' Duplicating Functions
#Region "       Copying Entire Grid Items"


    Private Sub btnEditRespData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEditRespData.Click, cmsItemEditRespData.Click
        GetSelectedPerfMeas()
    End Sub


    ''' <summary>
    ''' When the editor moves to another response function, the one it left gets its listeners back
    ''' and the new one loses them. The grid follows by reference position: index 2 with one fixed
    ''' row selects grid row 3, and a missing item gives -1.
    ''' </summary>
    Private Sub respFuncFrm_SelectedResponseFunctionChanged(ByVal sender As Object, ByVal args As ModifiedValueEventArgs(Of ResponseFunction))
        If _extDat IsNot Nothing Then
            _editPM = args.NewValue
            AddPerformanceMeasureListeners(args.OldValue)
            RemovePerformanceMeasureListeners(_editPM)
            Dim index As Integer = _extDat.rfList.IndexOf(args.NewValue, ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
            gridPerfMeas.Row = If(index = -1, index, index + gridPerfMeas.Rows.Fixed)
        End If
    End Sub

    ''' <summary>
    ''' The measure's listeners stay detached while the modal dialog has it. Because the dialog can
    ''' switch measures, _editPM, and not ofPM, is the one reattached afterwards. The others list is
    ''' exposed as response functions for the dialog to move between.
    ''' </summary>
    Private Sub EditResponseData(ByVal ofPM As SOSPerformanceMeasure, ByVal others As Common.Collections.IReadOnlyList(Of SOSPerformanceMeasure))
        If ofPM Is Nothing Then Return
        RemovePerformanceMeasureListeners(ofPM)
        _editPM = ofPM
        Dim rfList As Common.Collections.IReadOnlyList(Of ResponseFunction) = New ListBaseView(Of SOSPerformanceMeasure, ResponseFunction)(others)
        _extDat.rfList = rfList
        Using form As New frmEditDiscreteResponseData(CType(ofPM, ResponseFunction), MyUtilities, rfList)
            AddHandler form.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
            _editForm = form
            form.ShowDialog()
            _editForm = Nothing
            RemoveHandler form.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
        End Using
        AddPerformanceMeasureListeners(_editPM)
        _editPM = Nothing
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Holder for the list shown in the editor, read by the selection-change callback.
    ''' </summary>
    Private Class ExtData
        Public rfList As Common.Collections.IReadOnlyList(Of ResponseFunction)
    End Class

    ''' <summary>
    ''' Duplicates the selected functions by passing each through DropSOSFunction, the same path a
    ''' drag-and-drop copy takes.
    ''' </summary>
    Private Sub cmsItemCopyFunc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemCopyFunc.Click
        DuplicateItems(Of SOSFunction)(gridFuncs, AddressOf DropSOSFunction)
    End Sub

    ''' <summary>
    ''' Copies the whole function grid with all headers; the variant below copies data only.
    ''' </summary>
    Private Sub cmsItemFuncCopyWithHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemFuncCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridFuncs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemFuncCopyWithoutHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemFuncCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridFuncs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Copies the whole measure grid with all headers; the variant below copies data only.
    ''' </summary>
    Private Sub cmsItemPerfMeasCopyWithHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemPerfMeasCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPerfMeas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemPerfMeasCopyWithoutHead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemPerfMeasCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPerfMeas, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

#End Region ' Copying Entire Grid Items

#Region "       Showing All Messages"

    ''' <summary>
    ''' Shows the full test log of the single selected measure under a header naming its type and
    ''' ID; nothing happens for none or several.
    ''' </summary>
    Private Sub cmsItemPerfMeasShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemPerfMeasShowAllMsgs.Click
        Dim perfMeas As SOSPerformanceMeasure = GetSelectedPerfMeas()
        If perfMeas IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & perfMeas.GetTypeAndIDString
            MMShowAllMessages.Show(MySOSDataTester.Test(perfMeas))
        End If
    End Sub

    ''' <summary>
    ''' Same as above for the single selected function, using the function's test log.
    ''' </summary>
    Private Sub cmsItemFuncShowAllMsgs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemFuncShowAllMsgs.Click
        Dim sosFunc As SOSFunction = GetSelectedFunc()
        If sosFunc IsNot Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & sosFunc.GetTypeAndIDString
            MMShowAllMessages.Show(MySOSDataTester.Test(sosFunc))
        End If
    End Sub

#End Region ' Showing All Messages

#End Region ' Copy/Paste Properties Functionality

End Class ' frmEditSOSFunctionPerfMeasures
