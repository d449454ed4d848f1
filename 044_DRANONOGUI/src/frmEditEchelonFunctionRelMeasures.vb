' Provides a form for editing an echelon's functions and, for the one selected function, its
' reliability measures, each shown in a C1FlexGrid. Setting the Echelon property or closing the
' form first detaches value-change listeners and binds both grids to shared empty lists, then
' rebinds and reattaches; the order matters because listener removal walks whichever list the grid
' is showing at that moment. A selection change in the function grid rebinds the measure grid and
' refreshes the panel caption and button states. Column sorts are pushed onto the undo stack, and
' Ctrl plus a mouse press starts a copy drag of selected functions. Response data is edited in a
' modal dialog while the edited measure's listeners are detached.
Imports System.Windows.Forms
Imports System.ComponentModel

Imports DRANONO
Imports DRANONO.GUI.Controls
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.Util
Imports Common.GUI
Imports Common.Application.GUI
Imports Common.Databinding
Imports Common.Entities
Imports Common.Util.ObjX
Imports Common.Events
Imports Common.Undoing
Imports Common.Logging
Imports Common.Wizard
Public Class frmEditEchelonFunctionRelMeasures
    Inherits DRANONO.GUI.TMOEchelonForm

#Region " MEMBER VARIABLES "
    ''' <summary>
    ''' Message boxes for failed deletes, adds and measure drops; all three are built in the shared
    ''' constructor with the OK style and a 500x125 size, and differ only in their title.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager
    Protected Shared ReadOnly MMAddFailed As LogMessageManager
    Protected Shared ReadOnly MMRelMeasDropFailed As LogMessageManager
    ''' <summary>
    ''' Shared empty lists that a grid is bound to whenever it must show nothing. This lets listener
    ''' removal and rebinding run on a non-null source, and it detaches the grid from the previous
    ''' echelon's data.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RELMEAS_SRC As New StringIDObservableKeyedBindingList(Of EchelonReliabilityMeasure)
    Private Shared ReadOnly EMPTY_ECH_FUNC_SRC As New UIDObservableKeyedBindingList(Of EchelonFunction)
    ''' <summary>
    ''' Tooltip text keyed by grid column name, one dictionary for each grid; filled once in the
    ''' shared constructor and handed to each grid through _propDescs in OnLoad.
    ''' </summary>
    Private Shared ReadOnly ECHFUNC_PROP_DESCS As IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly RELMEAS_PROP_DESCS As IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' Grey, scientific-format style registered on the measure grid in OnLoad. With "0.000e+00", a
    ''' value of 12345 displays as 1.235e+04.
    ''' </summary>
    Private _disabledStyle As CellStyle
    ''' <summary>
    ''' Maps each grid to its tooltip dictionary. grid_MouseMove reads it with the indexer, which
    ''' throws for a grid that has no entry, so both grids must be registered (done in OnLoad).
    ''' </summary>
    Private ReadOnly _propDescs As New Dictionary(Of C1FlexGrid, IReadOnlyDictionary(Of String, String))(3)
    ''' <summary>
    ''' Pipe-separated list of evaluation-mode names for the EvaluationMode column's combo. It is
    ''' built with a trailing pipe, so members A and B give "A|B|".
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String
    ''' <summary>
    ''' How many functions one add action creates. It stays between 1 and 5000 because only
    ''' txtNum2Add_Validating assigns it, and it feeds the text box and the context menu caption.
    ''' </summary>
    Private _num2Add As Integer = 1
    ''' <summary>
    ''' Validation rules this form applies to its echelon, its functions and its measures. The
    ''' overloads let UpdateRowErrorIndicators check each grid row by item type.
    ''' </summary>
    Private Class MyEchelonDataTester
        Inherits EchelonDataTester
        ''' <summary>
        ''' Me.Echelon has the Echelon type, so this resolves to the Echelon overload below, which
        ''' only returns the validated log.
        ''' </summary>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return Test(Me.Echelon)
        End Function
        Public Shared Function Test(echFunc As EchelonFunction) As Common.Logging.Log
            Return Test(echFunc, New Common.Logging.Log)
        End Function
        ''' <summary>
        ''' Adds the function's StringID check result to the log, then lets the function append any
        ''' complaint about its measures; the same log instance is returned so callers can merge it.
        ''' </summary>
        Public Shared Function Test(echFunc As EchelonFunction, errLog As Common.Logging.Log) As Common.Logging.Log
            ValidateLog(errLog)
            errLog.AddEntry(echFunc.CheckStringID())
            echFunc.CheckHasFunctionMeasures(errLog)
            Return errLog
        End Function
        ''' <summary>
        ''' Lighter check than Test: it relies only on the function's own usability verification,
        ''' writing into the supplied or validated log.
        ''' </summary>
        Public Shared Function SimpleTest(echFunc As EchelonFunction, ByVal errLog As Common.Logging.Log) _
                        As Common.Logging.Log
            Return echFunc.VerifyUsability(ValidateLog(errLog))
        End Function
        ''' <summary>
        ''' Per-row check used for the reliability measure grid; the result comes entirely from the
        ''' measure's own usability verification.
        ''' </summary>
        Public Shared Function Test(relMeas As EchelonReliabilityMeasure) As Common.Logging.Log
            Return relMeas.VerifyUsability()
        End Function
        ''' <summary>
        ''' Performs no echelon-level checks here; it only returns the log ValidateLog yields for
        ''' the given, possibly Nothing, argument.
        ''' </summary>
        Public Shared Function Test(ech As Echelon, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            Return ValidateLog(errLog)
        End Function
        Public Sub New(ByVal ech As Echelon)
            MyBase.New(ech)
        End Sub
    End Class
    ''' <summary>
    ''' Shared holder for the list of response functions that the open response-data dialog
    ''' navigates. respFuncFrm_SelectedResponseFunctionChanged uses it to map the dialog's choice
    ''' back to a grid row.
    ''' </summary>
    Private Class ExtData
        Public rfList As IReadOnlyList(Of ResponseFunction)
    End Class
#End Region 'MEMBER VARIABLES

#Region " PROPERTIES "
#Region " OVERRIDES "
    ''' <summary>
    ''' Switching echelons runs in a fixed order: detach listeners, blank the grids, set the base
    ''' value, rebind, reattach, then refresh the controls.
    ''' </summary>
    Public Overrides Property Echelon As Echelon
        Set(value As Echelon)
            ' Must run before the rebinding below, because the measure listener removal iterates
            ' the grid's current DataSource; once the grid is rebound, the old items would keep
            ' their handlers.
            RemoveAllEchelonFunctionListeners()
            RemoveAllReliabilityMeasureListeners()
            ' Binding the empty lists first makes sure no grid still shows items of the old
            ' echelon while the base property changes.
            RebindGrid(gridRelMeas, EMPTY_RELMEAS_SRC, EMPTY_RELMEAS_SRC,
                       Sub(s, evt) relMeasList_SortApplied(s, evt))

            RebindGrid(gridEchFuncs, EMPTY_ECH_FUNC_SRC, EMPTY_ECH_FUNC_SRC,
                       Sub(s, evt) funcList_SortApplied(s, evt))
            ' The measure grid is rebound after the function grid, since RebindRelMeasGrid reads
            ' the function grid's selection.
            MyBase.Echelon = value
            RebindEchFuncGrid()
            AddAllEchelonFunctionListeners()
            RebindRelMeasGrid()
            AddAllReliabilityMeasureListeners()
            ' Button and caption states depend on the new selections, so they are refreshed last.
            ManageAddRelMeasButton()
            ManageDeleteFunctionsButton()
            ManageDeleteRelMeasuresButton()
            ManageEditResponseDataButton()
            ManageRelMeasPanel()
        End Set
        Get
            Return MyBase.Echelon
        End Get
    End Property
    ''' <summary>
    ''' Shared factory, so callers can get this form's validation rules without creating the form;
    ''' the instance override below delegates to it.
    ''' </summary>
    Public Shared Function CreateEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return New MyEchelonDataTester(ech)
    End Function
    Public Overrides Function GetEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return CreateEchelonDataTester(ech)
    End Function
#End Region ' OVERRIDES
#End Region ' PROPERTIES

#Region " EVENTS "
    ''' <summary>
    ''' The reliability measure whose listeners are detached while the response-data dialog is open.
    ''' The dialog's selection-change handler can replace it, and EditResponseData reattaches
    ''' listeners to whichever value it holds when the dialog closes.
    ''' </summary>
    Private _editRM As EchelonReliabilityMeasure = Nothing
    Private ReadOnly _extDat As New ExtData
#End Region ' EVENTS

#Region " CONSTRUCTION/INIT "
    ''' <summary>
    ''' Builds the shared message managers, tooltip dictionaries and combo string once per type,
    ''' before any instance is created.
    ''' </summary>
    Shared Sub New()
        MMRemoveFailed = New LogMessageManager(LogMessageManager.Style.OK, New Size(500, 125),,,,,, False, "Deletion Failed")
        MMAddFailed = New LogMessageManager(LogMessageManager.Style.OK, New System.Drawing.Size(500, 125),,,,,, False, "Addition Failed")
        MMRelMeasDropFailed = New LogMessageManager(LogMessageManager.Style.OK, New System.Drawing.Size(500, 125),,,,,, False, "Reliability Measure Drop Failed")
        '####
        Dim descs As New Dictionary(Of String, String)(5)
        descs.Add("StringID", "The name of the echelon function.")
        descs.Add("Notes", "Any user supplied notes associated with the echelon function.")
        ECHFUNC_PROP_DESCS = descs
        '####
        descs = New Dictionary(Of String, String)(8)
        descs.Add("StringID", "The name of this reliability measure.")
        descs.Add("Baseline", "The unaltered initial value of the reliability measure.")
        descs.Add("Units", "The units in which this reliability measure are calculated.")
        descs.Add("ImprovementType", "The direction of improvement for the reliability measure.")
        descs.Add("EvaluationMode", "The method by which this reliability measure will be evaluated.")
        descs.Add("Notes", "Any user supplied notes associated with the reliability measure.")
        RELMEAS_PROP_DESCS = descs
        '####
        For Each vt As Object In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= vt.ToString & "|"
        Next
    End Sub
    Protected Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal ech As Echelon, ByVal parent As System.Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(ech, parent, utils)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveAllEchelonFunctionListeners()
        RemoveAllReliabilityMeasureListeners()
        RebindGrid(gridRelMeas, EMPTY_RELMEAS_SRC, EMPTY_RELMEAS_SRC,
                       Sub(s, evt) relMeasList_SortApplied(s, evt))
        RebindGrid(gridEchFuncs, EMPTY_ECH_FUNC_SRC, EMPTY_ECH_FUNC_SRC,
                       Sub(s, evt) funcList_SortApplied(s, evt))
        MyBase.OnFormClosed(e)
    End Sub
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The style is created here rather than in the constructor because the grid's Styles
        ' collection belongs to the designer-built grid.
        _disabledStyle = gridRelMeas.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray
        _disabledStyle.Format = "0.000e+00"

        ' Registers both grids for tooltip lookup; grid_MouseMove depends on these entries.
        _propDescs(gridEchFuncs) = ECHFUNC_PROP_DESCS
        _propDescs(gridRelMeas) = RELMEAS_PROP_DESCS

        ' Greys these measure columns; the Notes columns get the shared NotesStyle instead, whose
        ' cell button opens the notes editor wired below.
        gridRelMeas.Cols("Baseline").Style.BackColor = Color.LightGray
        gridRelMeas.Cols("StringID").Style.BackColor = Color.LightGray
        gridRelMeas.Cols("Units").Style.BackColor = Color.LightGray
        gridRelMeas.Cols("Notes").Style = gridRelMeas.Styles("NotesStyle")
        gridEchFuncs.Cols("Notes").Style = gridEchFuncs.Styles("NotesStyle")
        ' Default grid setup and the notes-button handlers are applied before binding, so the
        ' bound data appears with the final configuration.
        DefaultInitializeGrid(gridEchFuncs, True, True)
        DefaultInitializeGrid(gridRelMeas, True, True)
        AddHandler gridEchFuncs.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridRelMeas.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        ' Shows the current add count, 1 on a fresh form, so that Escape in the box has a value to
        ' restore.
        txtNum2Add.Text = Me._num2Add.ToString
        RebindRelMeasGrid()
        RebindEchFuncGrid()
        AddAllEchelonFunctionListeners()
        RegisterGridForTrimOnPaste(gridEchFuncs)
        RegisterGridForTrimOnPaste(gridRelMeas)
        ' Shows ImprovementType values through a map built from the enum's names; EvaluationMode
        ' uses the plain combo list from the shared constructor instead.
        With gridRelMeas.Cols("ImprovementType")
            .DataMap = GetEnumDataMap(Of ImprovementType)("Name")
        End With
        gridRelMeas.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR
        ManageAddRelMeasButton()
        ManageDeleteFunctionsButton()
        ManageDeleteRelMeasuresButton()
        ManageEditResponseDataButton()
        ManageRelMeasPanel()
    End Sub
#End Region ' CONSTRUCTION

#Region " RELIABILITY MEASURE LIST "
    Private Sub gridRelMeas_CellButtonClick(sender As Object, e As RowColEventArgs) _
        Handles gridRelMeas.CellButtonClick
        Dim c As Integer = e.Col
        Dim strID As Integer = gridRelMeas.Cols("StringID").Index
    End Sub
    ''' <summary>
    ''' Opens the add menu on a left-button release, placed just under the button's left edge.
    ''' </summary>
    Private Sub btnAddNewPreDef_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnAddRelMeas.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then Me.cmAddBtnItems.Show(Me.btnAddRelMeas, 0, Me.btnAddRelMeas.Height)
    End Sub
    Private Sub rmProtoMenuItem_Click(sender As Object, e As EventArgs)
    End Sub
    Private Sub cmAddBtnItems_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles cmAddBtnItems.Opening
        Dim selFunc2 As EchelonFunction = GetSelectedEchFunc()
    End Sub
    ''' <summary>
    ''' Called once for each row being deleted. It advances the progress store and the status bar
    ''' set up by the Delete key handler, and resets both once the store reports done. If three rows
    ''' are selected, Reset(3) happens on keydown and the third call here completes the job.
    ''' </summary>
    Private Sub gridEchFuncs_BeforeDeleteRow(sender As Object, e As RowColEventArgs) Handles gridEchFuncs.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            _opProg.Reset(0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub
    Private Sub RebindEchFuncGrid()
    End Sub
    ''' <summary>
    ''' Binds the measure grid through RebindGrid with relMeasList_SortApplied as the sort callback;
    ''' the empty list is also passed as the fallback source.
    ''' </summary>
    Private Sub RebindRelMeasGrid()
        Dim selFunc As EchelonFunction = GetSelectedEchFunc()
        Dim src As IList(Of EchelonReliabilityMeasure) = EMPTY_RELMEAS_SRC
        RebindGrid(gridRelMeas, src, EMPTY_RELMEAS_SRC,
                       Sub(s, evt) relMeasList_SortApplied(s, evt))
    End Sub
    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected, so actions that need a single measure
    ''' are off during multi-selection.
    ''' </summary>
    Private Function GetSelectedRelMeas() As EchelonReliabilityMeasure
        If SelectedRowCount(gridRelMeas) <> 1 Then Return Nothing
        Return GetRelMeas(gridRelMeas.Row)
    End Function
    ''' <summary>
    ''' Same rule as GetSelectedRelMeas: zero or several selected functions give Nothing. The
    ''' measure grid, the panel caption and the add button all rely on this single-selection rule.
    ''' </summary>
    Private Function GetSelectedEchFunc() As EchelonFunction
        With Me.gridEchFuncs
            If SelectedRowCount(gridEchFuncs) <> 1 Then Return Nothing
            Return GetEchFunc(.Row)
        End With
    End Function
    ''' <summary>
    ''' Returns the items bound to every selected row; the drag source in gridEchFuncs_MouseDown
    ''' uses the same call.
    ''' </summary>
    Private Function GetSelectedEchFuncs() As IReadOnlyCollection(Of EchelonFunction)
        Return GetSelectedBoundRowItems(Of EchelonFunction)(gridEchFuncs, True)
    End Function
    Private Function GetRelMeasGridDataSource() As IList(Of EchelonReliabilityMeasure)
        Return Me.gridRelMeas.DataSource
    End Function
    Private Function GetSelectedRelMeasures() As IReadOnlyCollection(Of EchelonReliabilityMeasure)
        Return GetSelectedBoundRowItems(Of EchelonReliabilityMeasure)(gridRelMeas, True)
    End Function
    Private Sub btnAddNewEchFunc_Click(sender As System.Object, e As System.EventArgs) Handles btnAddNewEchFunc.Click
    End Sub
    ''' <summary>
    ''' Subscribes to value changes of Notes and StringID only; RemoveEchelonFunctionListeners must
    ''' name the same properties so that each add is undone.
    ''' </summary>
    Private Sub AddEchelonFunctionListeners(echFunc As EchelonFunction)
        If echFunc Is Nothing Then Return
        AddAllValueChangeEvents(Of EchelonFunction)(echFunc, "Notes", "StringID")
    End Sub
    Private Sub AddAllEchelonFunctionListeners()
    End Sub
    Private Sub RemoveEchelonFunctionListeners(echFunc As EchelonFunction)
        If echFunc Is Nothing Then Return
        RemoveAllValueChangeEvents(Of EchelonFunction)(echFunc, "Notes", "StringID")
    End Sub
    Private Sub RemoveAllEchelonFunctionListeners()
    End Sub
    ''' <summary>
    ''' Watches ImprovementType, Notes and StringID; the removal counterpart lists the same three
    ''' properties.
    ''' </summary>
    Private Sub AddReliabilityMeasureListeners(relMeas As EchelonReliabilityMeasure)
        If relMeas Is Nothing Then Return
        AddAllValueChangeEvents(Of EchelonReliabilityMeasure)(relMeas, "ImprovementType",
                                         "Notes", "StringID")
    End Sub
    ''' <summary>
    ''' Iterates whatever the measure grid is bound to at call time, so it must run after
    ''' RebindRelMeasGrid to reach the new items. Does nothing if the grid has no source.
    ''' </summary>
    Private Sub AddAllReliabilityMeasureListeners()
        Dim relMeasSrc As IList(Of EchelonReliabilityMeasure) = GetRelMeasGridDataSource()
        If relMeasSrc IsNot Nothing Then
            For Each relMeas As EchelonReliabilityMeasure In relMeasSrc
                AddReliabilityMeasureListeners(relMeas)
            Next
        End If
    End Sub
    Private Sub RemoveReliabilityMeasureListeners(relMeas As EchelonReliabilityMeasure)
        If relMeas Is Nothing Then Return
        RemoveAllValueChangeEvents(Of EchelonReliabilityMeasure)(relMeas, "ImprovementType",
                                         "Notes", "StringID")
    End Sub
    ''' <summary>
    ''' Iterates the grid's current source, so it must run before the grid is rebound; otherwise the
    ''' old items keep their handlers.
    ''' </summary>
    Private Sub RemoveAllReliabilityMeasureListeners()
        Dim relMeasSrc As IList(Of EchelonReliabilityMeasure) = GetRelMeasGridDataSource()
        If relMeasSrc IsNot Nothing Then
            For Each relMeas As EchelonReliabilityMeasure In relMeasSrc
                RemoveReliabilityMeasureListeners(relMeas)
            Next
        End If
    End Sub
    Private Function GetEchFunc(row As Integer) As EchelonFunction
        Return GetBoundRowItem(Of EchelonFunction)(gridEchFuncs, row)
    End Function
    Private Function GetRelMeas(row As Integer) As EchelonReliabilityMeasure
        Return GetBoundRowItem(Of EchelonReliabilityMeasure)(gridRelMeas, row)
    End Function
    ''' <summary>
    ''' Shared by both grids; it shows the reasons a cell edit was rejected, using the
    ''' property-change-canceled message manager.
    ''' </summary>
    Private Sub grid_GridError(sender As Object, e As C1.Win.C1FlexGrid.GridErrorEventArgs) _
    Handles gridEchFuncs.GridError, gridRelMeas.GridError
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub
    ''' <summary>
    ''' True while Ctrl is held over the function grid; in that state a mouse press starts a drag
    ''' instead of a normal selection.
    ''' </summary>
    Private _inDragMode As Boolean = False
    Private Sub EnterDragMode()
        _inDragMode = True
        gridEchFuncs.Cursor = Cursors.Hand
    End Sub
    Private Sub ExitDragMode()
        _inDragMode = False
        gridEchFuncs.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Runs the per-type tester on each row of both grids and merges their logs into one result.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        errLog.Merge(UpdateRowErrors(gridRelMeas, Function(e As EchelonReliabilityMeasure) MyEchelonDataTester.Test(e)))
        errLog.Merge(UpdateRowErrors(gridEchFuncs, Function(e As EchelonFunction) MyEchelonDataTester.Test(e)))
        Return errLog
    End Function
    ''' <summary>
    ''' Both parameters are optional so that code such as funcList_SortApplied can call this
    ''' directly. Listeners move off the old measures before the grid shows another function's list
    ''' and back onto the new items afterwards.
    ''' </summary>
    Private Sub gridEchFuncs_SelChange(Optional ByVal sender As Object = Nothing,
                                       Optional ByVal e As EventArgs = Nothing) Handles gridEchFuncs.SelChange
        RemoveAllReliabilityMeasureListeners()
        RebindRelMeasGrid()
        AddAllReliabilityMeasureListeners()
        ManageRelMeasPanel()
        ManageAddRelMeasButton()
        ManageDeleteFunctionsButton()
        NeedsErrorCheck = True
    End Sub
    ''' <summary>
    ''' Captions the measure panel with the selected function's name, e.g. Reliability Measures of
    ''' "F1"; with no single selection it shows only the base text.
    ''' </summary>
    Private Sub ManageRelMeasPanel()
        Dim selFunc As EchelonFunction = GetSelectedEchFunc()
        cspRelMeas.Text = "Reliability Measures"
        If selFunc IsNot Nothing Then
            cspRelMeas.Text &= " of """ & selFunc.StringID & """"
        End If
    End Sub
#Region " DELETE FUNCTIONS BUTTON "
    ''' <summary>
    ''' Unlike the add button, this needs only one or more selected rows, so it also works on
    ''' several functions.
    ''' </summary>
    Private Function ManageDeleteFunctionsButton() As Boolean
        btnDelFuncs.Enabled = SelectedRowCount(gridEchFuncs) > 0
        Return btnDelFuncs.Enabled
    End Function
#End Region
    Private Sub gridRelMeas_SelChange(Optional ByVal sender As Object = Nothing,
                                      Optional ByVal e As EventArgs = Nothing) Handles gridRelMeas.SelChange
        ManageDeleteRelMeasuresButton()
        ManageEditResponseDataButton()
    End Sub
#Region " DELETE RELIABILITY MEASURES BUTTON "
    Private Function ManageDeleteRelMeasuresButton() As Boolean
        btnDelRelMeass.Enabled = SelectedRowCount(gridRelMeas) > 0
        Return btnDelRelMeass.Enabled
    End Function
#End Region
#Region " EDIT RESPONSE "
    ''' <summary>
    ''' Enabled for any selection, but the warning icon is evaluated only for a single selected
    ''' measure. Text and image are reset on every call so that an icon from a previous selection
    ''' does not linger.
    ''' </summary>
    Private Function ManageEditResponseDataButton() As Boolean
        btnEditRespData.Enabled = SelectedRowCount(gridRelMeas) > 0
        Dim sel As EchelonReliabilityMeasure = GetSelectedRelMeas()
        btnEditRespData.TextAlign = ContentAlignment.MiddleCenter
        btnEditRespData.Image = Nothing
        ' If the measure's response-data check reports anything, the text shifts right to make
        ' room for a 13x13 icon of that log's severity.
        If sel IsNot Nothing Then
            Dim errLog As Log = sel.CheckAllResponseData(Nothing)
            If Not errLog.IsEmpty Then
                btnEditRespData.TextAlign = ContentAlignment.MiddleRight
                btnEditRespData.Image = errLog.IconImage(13, 13)
            End If
            Return btnEditRespData.Enabled
        Else
            Return btnEditRespData.Enabled
        End If
    End Function
#End Region
#End Region 'RELIABILITY MEASURE LIST
#Region " ADD RELIABILITY MEASURES BUTTON "
    ''' <summary>
    ''' Measures can only be added when exactly one function is selected, since they belong to that
    ''' function.
    ''' </summary>
    Private Function ManageAddRelMeasButton() As Boolean
        btnAddRelMeas.Enabled = GetSelectedEchFunc() IsNot Nothing
        Return btnAddRelMeas.Enabled
    End Function
#End Region
#Region " ECH FUNCS LIST "
    ''' <summary>
    ''' Created in BeforeSort and completed in AfterSort, so the two handlers must run as a pair for
    ''' each sort.
    ''' </summary>
    Private _efSortUndo As UndoableSort(Of EchelonFunction)
    ''' <summary>
    ''' Records the list before sorting, with a description such as: Sort echelon function list by
    ''' "Notes" (Ascending). Skipped when the data source cannot be sorted.
    ''' </summary>
    Private Sub gridEchFuncs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridEchFuncs.BeforeSort
        Dim efList As ISortable(Of EchelonFunction) = TryCast(gridEchFuncs.DataSource, ISortable(Of EchelonFunction))
        If efList IsNot Nothing Then
            _efSortUndo = New UndoableSort(Of EchelonFunction)(efList,
                                                   String.Concat("Sort echelon function list by """, gridEchFuncs.Cols(e.Col).Caption,
                                                                       """ (", e.Order.ToString, ")"))
        End If
    End Sub
    ''' <summary>
    ''' Stores the comparer the grid applied, so redo can reapply it, then pushes the step onto the
    ''' undo stack. It relies on the same sortable-source check as BeforeSort to find _efSortUndo
    ''' set.
    ''' </summary>
    Private Sub gridEchFuncs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridEchFuncs.AfterSort
        Dim efList As ISortable(Of EchelonFunction) = TryCast(gridEchFuncs.DataSource, ISortable(Of EchelonFunction))
        If efList IsNot Nothing Then
            _efSortUndo.NewComparer = efList.Comparer
            UndoStack.Push(_efSortUndo)
        End If
    End Sub
    ''' <summary>
    ''' After a sort the selected row may hold a different function, so the measure grid and the
    ''' buttons are refreshed as if the selection had changed.
    ''' </summary>
    Private Sub funcList_SortApplied(who As ISortable(Of EchelonFunction), args As EventArgs)
        gridEchFuncs_SelChange()
        NeedsSaveCheck = True
    End Sub
#End Region
#Region " PERF REQ LIST "
    Private _pmSortUndo As UndoableSort(Of EchelonReliabilityMeasure)
    ''' <summary>
    ''' Sorting measures is recorded only while exactly one function is selected, because the undo
    ''' description names that function.
    ''' </summary>
    Private Sub gridRelMeas_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridRelMeas.BeforeSort
        Dim pmList As ISortable(Of EchelonReliabilityMeasure) = TryCast(gridRelMeas.DataSource, ISortable(Of EchelonReliabilityMeasure))
        If pmList IsNot Nothing Then
            Dim selEF As EchelonFunction = GetSelectedEchFunc()
            If selEF IsNot Nothing Then
                _pmSortUndo = New UndoableSort(Of EchelonReliabilityMeasure)(pmList, String.Concat(
                    "Sort reliability measures of """, selEF.StringID, """ by """, gridRelMeas.Cols(e.Col).Caption,
                    """ (", e.Order.ToString, ")"))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Repeats both conditions of BeforeSort, so _pmSortUndo is pushed only in the case where
    ''' BeforeSort created it.
    ''' </summary>
    Private Sub gridRelMeas_AfterSort(sender As Object, e As SortColEventArgs) Handles gridRelMeas.AfterSort
        Dim pmList As ISortable(Of EchelonReliabilityMeasure) = TryCast(gridRelMeas.DataSource, ISortable(Of EchelonReliabilityMeasure))
        If pmList IsNot Nothing AndAlso GetSelectedEchFunc() IsNot Nothing Then
            _pmSortUndo.NewComparer = pmList.Comparer
            UndoStack.Push(_pmSortUndo)
        End If
    End Sub
    ''' <summary>
    ''' A sort changes the stored order of the measures, so the data is marked as needing a save
    ''' check.
    ''' </summary>
    Private Sub relMeasList_SortApplied(who As ISortable(Of EchelonReliabilityMeasure), args As EventArgs)
        Me.NeedsSaveCheck = True
    End Sub
#End Region
#Region " ECH FUNC LIST DRAG N DROP (ADD) "
    Private Sub DropEchelonFunction(dropped As EchelonFunction, effect As DragDropEffects)
    End Sub
    ''' <summary>
    ''' Hands the dragged function and the drag's allowed effects to DropEchelonFunction.
    ''' </summary>
    Private Sub DropSingleEchFunc(e As System.Windows.Forms.DragEventArgs)
        Dim t As Type = GetType(EchelonFunction)
        DropEchelonFunction(e.Data.GetData(t), e.AllowedEffect)
    End Sub
    ''' <summary>
    ''' The multi-item payload is a LinkedList of functions; each one is dropped in turn, in list
    ''' order.
    ''' </summary>
    Private Sub DropMultipleEchFuncs(e As System.Windows.Forms.DragEventArgs)
        Dim l As LinkedList(Of EchelonFunction) = e.Data.GetData(GetType(LinkedList(Of EchelonFunction)))
        For Each ef In l
            DropEchelonFunction(ef, e.AllowedEffect)
        Next
    End Sub
    ''' <summary>
    ''' A single-function payload is checked first, so data that offers both formats is treated as
    ''' one function.
    ''' </summary>
    Private Sub gridEchFuncs_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles gridEchFuncs.DragDrop
        Dim lt As Type = GetType(LinkedList(Of EchelonFunction))
        Dim t As Type = GetType(EchelonFunction)
        If e.Data.GetDataPresent(t) Then
            DropSingleEchFunc(e)
        ElseIf e.Data.GetDataPresent(lt) Then
            DropMultipleEchFuncs(e)
        End If
    End Sub
    ''' <summary>
    ''' Offers Copy for either payload format and refuses everything else, which matches the formats
    ''' DragDrop understands.
    ''' </summary>
    Private Sub gridEchFuncs_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles gridEchFuncs.DragOver
        Dim lt As Type = GetType(LinkedList(Of EchelonFunction))
        Dim t As Type = GetType(EchelonFunction)
        If e.Data.GetDataPresent(lt) OrElse e.Data.GetDataPresent(t) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' <summary>
    ''' Ctrl enters drag mode. Delete prepares the progress store and status bar with the number of
    ''' selected rows before the grid starts removing them, and BeforeDeleteRow then advances both.
    ''' </summary>
    Private Sub gridEchFuncs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles gridEchFuncs.KeyDown
        If e.KeyCode = Windows.Forms.Keys.ControlKey Then Me.EnterDragMode()
        If e.KeyCode = Windows.Forms.Keys.Delete Then
            Dim cnt As Integer = SelectedRowCount(gridEchFuncs, True)
            _opProg.Reset(cnt)
            ResetGeneralProgressBar(cnt,,, True,, "Deleting")
        End If
    End Sub
    Private Sub gridEchFuncs_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles gridEchFuncs.KeyUp
        If e.KeyCode = Windows.Forms.Keys.ControlKey Then Me.ExitDragMode()
    End Sub
    ''' <summary>
    ''' In drag mode, a press starts a Copy drag whose data is the collection of selected functions,
    ''' not a single item.
    ''' </summary>
    Private Sub gridEchFuncs_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
    Handles gridEchFuncs.MouseDown
        If _inDragMode Then
            Me.gridEchFuncs.DoDragDrop(GetSelectedBoundRowItems(Of EchelonFunction)(gridEchFuncs, True),
                                       DragDropEffects.Copy)
        End If
    End Sub
#End Region 'ECH FUNC LIST
#Region " TOOLTIPS "
    ''' <summary>
    ''' Shows the column description for the cell under the pointer, looked up through the grid's
    ''' entry in _propDescs.
    ''' </summary>
    Private Sub grid_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
    Handles gridEchFuncs.MouseMove, gridRelMeas.MouseMove
        Dim grid As C1FlexGrid = sender
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region 'TOOLTIPS
#Region " OVERLOAD INPUT ERROR DETECTION "
    ''' <summary>
    ''' Adds to the base checks: the fixed columns are resized so their row-error icons fit, then
    ''' the per-row results are merged into the log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log =
                                                          Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        AutosizeFixedColumns(gridEchFuncs)
        AutosizeFixedColumns(gridRelMeas)
        Return UpdateRowErrorIndicators(errLog)
    End Function
    ''' <summary>
    ''' Also clears the row error markers of both grids, which the base class does not know about.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridEchFuncs, True)
        ClearRowErrors(gridRelMeas, True)
    End Sub
#End Region 'OVERLOAD INPUT ERROR DETECTION
#Region " FLOW CONTROL "
    Private Sub cmsItemDelFunc_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmsItemDelFunc.Click, btnDelFuncs.Click
    End Sub
    Private Sub cmsItemVisMOPEffects_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmsItemVisMOPEffects.Click
        Dim echFunc As EchelonFunction = GetSelectedEchFunc()
    End Sub
    Private Sub cmsFuncs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles cmsFuncs.Opening
        ' Delete works on any selection, while the effects view needs exactly one function.
        Dim selCnt As Integer = SelectedRowCount(gridEchFuncs)
        cmsItemVisMOPEffects.Enabled = selCnt = 1
        cmsItemDelFunc.Enabled = selCnt > 0
        cmsItemDelFunc.Text = "Delete Function"
        ' Pluralizes with the count whenever the count is not 1: 3 selected gives "Delete
        ' Functions (3)" and 0 gives "Delete Functions (0)". The add caption follows the same rule
        ' using _num2Add.
        If selCnt <> 1 Then cmsItemDelFunc.Text &= "s (" & selCnt & ")"
        Me.gridEchFuncs.Focus()
        cmsItemAddFunc.Text = "Add Function"
        If Me._num2Add <> 1 Then cmsItemAddFunc.Text &= "s (" & Me._num2Add & ")"
    End Sub
    Private Sub cmsItemDelRelMeas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmsItemDelRelMeas.Click, btnDelRelMeass.Click
        Dim selFunc As EchelonFunction = GetSelectedEchFunc()
    End Sub
    Private Sub cmsRelMeas_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles cmsRelMeas.Opening
        Dim selCnt As Integer = SelectedRowCount(gridRelMeas)
        cmsItemDelRelMeas.Enabled = selCnt > 0
        cmsItemDelRelMeas.Text = "Delete Reliability Measure"
        If selCnt <> 1 Then cmsItemDelRelMeas.Text &= "s (" & selCnt & ")"
    End Sub
    ''' <summary>
    ''' Enter validates the count and, only if it is accepted, runs the add action; e.Handled stops
    ''' the key from reaching the text box. Escape restores the last accepted count.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
        Handles txtNum2Add.KeyPress
        If e.KeyChar = ChrW(13) Then
            Dim data As New CancelEventArgs()
            txtNum2Add_Validating(sender, data)
            If Not data.Cancel Then btnAddNewEchFunc_Click(sender, e)
            e.Handled = True
        ElseIf e.KeyChar = ChrW(27) Then
            Me.txtNum2Add.Text = Me._num2Add.ToString
        End If
    End Sub
    ''' <summary>
    ''' TryParse leaves val at 0 on failure, so "abc" and "0" are both rejected; isInt lets the
    ''' error display tell the two apart.
    ''' </summary>
    Private Sub txtNum2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles txtNum2Add.Validating
        Dim val As Integer = 0, isInt As Boolean = Int32.TryParse(Me.txtNum2Add.Text, val)
        ' The accepted range is 1 to 5000 inclusive, so "5000" is stored and "5001" is rejected.
        e.Cancel = (Not isInt) OrElse (val < 1) OrElse (val > 5000)
        If Not e.Cancel Then
            Me._num2Add = val
        Else
            DisplayAddCountFieldErrorReasons(val, isInt, 5000, MMPropChangeCanceled)
        End If
    End Sub
    Private Sub btnEditRespData_Click(sender As Object, e As EventArgs) Handles btnEditRespData.Click
        Dim selRelMeas As EchelonReliabilityMeasure = GetSelectedRelMeas()
    End Sub
    ''' <summary>
    ''' Fires when the dialog moves to another response function. Listeners go back onto the
    ''' previous one and off the new one, so only the item being edited has them detached.
    ''' </summary>
    Private Sub respFuncFrm_SelectedResponseFunctionChanged(ByVal sender As Object,
                                                            ByVal args As ModifiedValueEventArgs(Of ResponseFunction))
        If Me._extDat Is Nothing Then Return
        Me._editRM = args.NewValue
        AddReliabilityMeasureListeners(args.OldValue)
        RemoveReliabilityMeasureListeners(Me._editRM)
        ' The match uses reference identity, not value equality. The grid row is the list index
        ' plus the fixed header rows: index 2 with one fixed row selects row 3, and an item that
        ' is not found gives -1.
        Dim index As Integer = Me._extDat.rfList.IndexOf(args.NewValue, ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
        Me.gridRelMeas.Row = If(index = -1, -1, index + gridRelMeas.Rows.Fixed)
    End Sub
    ''' <summary>
    ''' Opens the modal response-data editor for one measure; the others list is what the dialog
    ''' lets the user navigate.
    ''' </summary>
    Private Sub EditResponseData(ofRM As EchelonReliabilityMeasure,
                                 others As IReadOnlyList(Of EchelonReliabilityMeasure))
        If ofRM Is Nothing Then Return
        Dim lb As ListBaseView(Of EchelonReliabilityMeasure, ResponseFunction)
        ' Detaches the measure's listeners before the dialog can change it; they are reattached
        ' after the dialog closes.
        RemoveReliabilityMeasureListeners(ofRM)
        Me._editRM = ofRM
        ' Wraps the others in a list view and stores it in _extDat, so the selection handler can
        ' look up grid rows while the dialog is open.
        lb = New ListBaseView(Of EchelonReliabilityMeasure, ResponseFunction)(others)
        Me._extDat.rfList = lb
        ' The handler is attached before ShowDialog and removed after it returns, and _editForm
        ' refers to the dialog only while it is open.
        Using respFrm As New frmEditDiscreteResponseData(ofRM, MyUtilities, lb)
            AddHandler respFrm.SelectedResponseFunctionChanged, AddressOf Me.respFuncFrm_SelectedResponseFunctionChanged
            Me._editForm = respFrm
            respFrm.ShowDialog()
            Me._editForm = Nothing
            RemoveHandler respFrm.SelectedResponseFunctionChanged, AddressOf Me.respFuncFrm_SelectedResponseFunctionChanged
        End Using
        ' Reattaches to _editRM rather than ofRM, because the selection handler may have moved it
        ' to another measure during the dialog.
        AddReliabilityMeasureListeners(Me._editRM)
        Me._editRM = Nothing
        ' The dialog may have changed response data, so the form's checks are flagged to run
        ' again.
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region ' FLOW CONTROL
#Region " OP PROGRESS STUFF "
    '   alright, so.. er.. here's the thing..  we want to use the status bar progress bar, and the way i'm gonna do it
    '   is by iterating a number of operations until a job is done.. each operation will add a few "total" (count) to
    '   keep track of, so that we can know when the task is complete and can reset the bar.
    Private ReadOnly _opProg As New CountProgressStore(0)

#End Region 'OP PROGRESS STUFF
    ''' <summary>
    ''' The response-data dialog currently open from EditResponseData, or Nothing when no dialog is
    ''' open.
    ''' </summary>
    Private _editForm As frmEditDiscreteResponseData
End Class
