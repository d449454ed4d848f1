' Provides a form for editing an echelon's functions and their performance measures in two linked
' grids. The row selected in the function grid decides the performance-measure grid's binding, its
' value-change listeners, the panel title and which buttons are enabled. Listeners are always
' removed while the old data source is still bound, and added again after the new one is bound.
' Sorts and list add or remove events push undo entries onto the shared undo stack. Editing
' response data opens a modal dialog, and _editPM, _editForm and _extDat share state with that
' dialog while it is open.
Imports System.ComponentModel
Imports C1.Win.C1Command
Imports Common.GUI.Util
Imports C1.Win.C1FlexGrid
Imports DRANONO
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Application.GUI
Imports Common.Logging
Imports Common.Undoing
Imports Common.Events
Imports System.Windows.Forms.MouseButtons

Public Class frmEditEchelonFunctionPerfMeasures
    Inherits TMOEchelonForm

#Region "Private Classes"
    ''' <summary>
    ''' Supplies the validation used for the wizard entry and for the per-row error icons; the
    ''' shared Test overloads double as the row-test functions passed to UpdateRowErrors.
    ''' </summary>
    Private Class MyEchelonDataTester
        Inherits EchelonDataTester
        ''' <summary>
        ''' Tests the <see cref="Echelon"/> being tested for all
        ''' reasons outside of the <see cref="Wizard.IWizardEntry">Wizard entry</see> why
        ''' it might be unusable.
        ''' </summary>
        ''' <param name="entry">The <see cref="Wizard.IWizardEntry"/> to test.</param>
        ''' <param name="mgr">The <see cref="WizardTreeManager"/> containing the 
        ''' <paramref name="entry"/>.</param>
        ''' <returns>A <see cref="Log"/> of the reasons why <see cref="Echelon"/> would be 
        ''' unusable, outside of reasons covered by the <paramref name="entry"/>.</returns>
        ''' <remarks>&nbsp;</remarks>
        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            ' Delegates to the Echelon overload; entry and mgr are not consulted.
            Return Test(Echelon, Nothing)
        End Function

        ''' <summary>
        ''' Starts a fresh log so that callers testing a single function get only its own reasons.
        ''' </summary>
        Public Shared Function Test(ByVal echFunc As EchelonFunction) As Log
            Return Test(echFunc, New Log)
        End Function

        ''' <summary>
        ''' Passes errLog through ValidateLog, then appends the name check and the has-measures
        ''' check to that same log, so one log can collect results across several functions.
        ''' </summary>
        Public Shared Function Test(ByVal echFunc As EchelonFunction,
                                    ByVal errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(echFunc.CheckStringID())
            echFunc.CheckHasFunctionMeasures(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Uses the function's own VerifyUsability instead of the two explicit checks that Test
        ''' makes.
        ''' </summary>
        Public Shared Function SimpleTest(ByVal echFunc As EchelonFunction, ByVal errLog As Log) As Log
            Return echFunc.VerifyUsability(Common.Logging.UtilFuncs.ValidateLog(errLog))
        End Function

        ''' <summary>
        ''' Tests a single measure with no log supplied; this is the row test for gridPerfMeas.
        ''' </summary>
        Public Shared Function Test(ByVal perfMeas As EchelonPerformanceMeasure) As Log
            Return perfMeas.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' The echelon-level overload adds no entries of its own and returns errLog exactly as
        ''' passed.
        ''' </summary>
        Public Shared Function Test(ByVal ech As Echelon,
                                     Optional ByVal errLog As Log = Nothing) As Log
            Return errLog
        End Function

        Public Sub New(ByVal ech As Echelon)
            MyBase.New(ech)
        End Sub

    End Class

    ''' <summary>
    ''' Holds the response-function view handed to the response-data dialog, so the
    ''' selection-changed handler can turn a response function back into a grid row.
    ''' </summary>
    Private Class ExtData

        ''' <summary>
        ''' Set in EditResponseData before the dialog opens, and searched by reference in
        ''' respFuncFrm_SelectedResponseFunctionChanged.
        ''' </summary>
        Public rfList As Common.Collections.IReadOnlyList(Of ResponseFunction)

    End Class

#End Region 'Private Classes

#Region "Fields"
    ''' <summary>
    ''' Built once in the shared constructor as every EvaluationModeEnum name followed by "|",
    ''' including a trailing one, and used as the ComboList of the EvaluationMode column.
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMPerfMeasDropFailed As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Performance Measure Drop Failed")
    ''' <summary>
    ''' Empty sources that the grids are bound to when detaching from real data, on an echelon
    ''' change or on close.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PERFMEAS_SRC As New StringIDObservableKeyedBindingList(Of EchelonPerformanceMeasure)
    Private Shared ReadOnly EMPTY_ECH_FUNC_SRC As New UIDObservableKeyedBindingList(Of EchelonFunction)
    ''' <summary>
    ''' Tooltip texts keyed by grid column name; each is filled in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly ECHFUNC_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly PERFMEAS_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Created in OnLoad, so it is Nothing until the form has loaded.
    ''' </summary>
    Private _disabledStyle As CellStyle
    ''' <summary>
    ''' Maps each grid to its tooltip descriptions; grid_MouseMove looks up this dictionary by
    ''' sender, so any grid wired to that handler needs an entry here.
    ''' </summary>
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(3)
    ''' <summary>
    ''' Last accepted add count, kept between 1 and 5000 by txtNum2Add_Validating and restored by
    ''' Escape.
    ''' </summary>
    Private _num2Add As Int32 = 1
    ''' <summary>
    ''' Set while Ctrl is held over gridEchFuncs; in that state MouseDown starts a drag instead of a
    ''' plain click.
    ''' </summary>
    Private _inDragMode As Boolean = False 'Used to toggle drag mode.
    ''' <summary>
    ''' Created in BeforeSort and completed and pushed in AfterSort, so each pair must belong to the
    ''' same sort.
    ''' </summary>
    Private _pmSortUndo As UndoableSort(Of EchelonPerformanceMeasure)
    Private _efSortUndo As UndoableSort(Of EchelonFunction)
    ''' <summary>
    ''' Tracks how many rows of a Delete-key deletion have been processed; the total comes from
    ''' KeyDown and the count advances in BeforeDeleteRow.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)
    ''' <summary>
    ''' Non-Nothing only while the response-data dialog is shown, so removal of the measure it edits
    ''' can dismiss it.
    ''' </summary>
    Private _editForm As frmEditDiscreteResponseData 'Remembers the instance of frmEditDiscreteResponseData currently open.
    ''' <summary>
    ''' The measure being edited in the dialog; its listeners stay removed until the dialog closes.
    ''' </summary>
    Private _editPM As EchelonPerformanceMeasure = Nothing
    Private ReadOnly _extDat As New ExtData

#End Region 'Fields

#Region "Constructors"

    ''' <summary>
    ''' Fills the shared description dictionaries and the combo string once per type; the
    ''' constructor arguments 5 and 8 are initial capacities only.
    ''' </summary>
    Shared Sub New()
        Dim echFuncDescs As New Common.Collections.Dictionary(Of String, String)(5)
        echFuncDescs.Add("StringID", "The name of the echelon function.")
        echFuncDescs.Add("Baseline", "The unaltered initial measure of performance value for the echelon function.")
        echFuncDescs.Add("MOPUnits", "The units of the measure of performance of the echelon function.")
        echFuncDescs.Add("Notes", "Any user supplied notes associated with the echelon function.")
        ECHFUNC_PROP_DESCS = echFuncDescs
        Dim perfMeasDescs As New Common.Collections.Dictionary(Of String, String)(8)
        perfMeasDescs.Add("StringID", "The name of this performance measure.")
        perfMeasDescs.Add("Baseline", "The unaltered initial value of the performance measure.")
        perfMeasDescs.Add("Units", "The units in which this performance measure are calculated.")
        perfMeasDescs.Add("ImprovementType", "The direction of improvement for the performance measure.")
        perfMeasDescs.Add("EvaluationMode", "The method by which this performance measure will be evaluated.")
        perfMeasDescs.Add("Notes", "Any user supplied notes associated with the performance measure.")
        PERFMEAS_PROP_DESCS = perfMeasDescs
        ' With enum members A and B, the loop yields "A|B|".
        For Each mode In [Enum].GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= mode.ToString & "|"
        Next
    End Sub

    Protected Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal ech As Echelon, ByVal parent As Form,
                    ByVal utils As TMOForm.Utilities)
        MyBase.New(ech, parent, utils)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region 'Constructors

#Region "UI Control Event-Handling"

    ''' <summary>
    ''' Switching echelons must detach everything from the old one before the base property changes.
    ''' </summary>
    Public Overrides Property Echelon As Echelon
        Get
            Return MyBase.Echelon
        End Get
        Set(value As Echelon)
            ' Runs first, while the old data sources are still bound, because the remove helpers
            ' walk whatever list the grid currently shows.
            RemoveAllEchelonFunctionListeners()
            RemoveAllPerformanceMeasureListeners()
            ' Binding to the empty lists stops the grids from showing or sorting the old echelon's
            ' objects during the switch.
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridPerfMeas, EMPTY_PERFMEAS_SRC, EMPTY_PERFMEAS_SRC,
                                 Sub(s, evt) Call perfMeasList_SortApplied(s, evt))
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridEchFuncs, EMPTY_ECH_FUNC_SRC, EMPTY_ECH_FUNC_SRC,
                                 Sub(s, evt) Call funcList_SortApplied(s, evt))
            ' Only after the base echelon is set can the rebinds and listener additions see the
            ' new echelon's data.
            MyBase.Echelon = value
            RebindEchFuncGrid()
            AddAllEchelonFunctionListeners()
            RebindPerfMeasGrid()
            AddAllPerformanceMeasureListeners()
            ' Button and panel states depend on the new selection, so they are refreshed last.
            ManageAddPerfMeasButton()
            ManageDeleteFunctionsButton()
            ManageDeletePerfMeasuresButton()
            ManageEditResponseDataButton()
            ManagePerfMeasPanel()
        End Set
    End Property

    ''' <summary>
    ''' Shared so that a tester can be obtained without a form instance; the override below returns
    ''' the same kind of tester.
    ''' </summary>
    Public Shared Function CreateEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return New MyEchelonDataTester(ech)
    End Function

    Public Overrides Function GetEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return CreateEchelonDataTester(ech)
    End Function

    ''' <summary>
    ''' Merges the base indicators with per-row errors from both grids, then resizes the fixed
    ''' columns so the row error icons fit.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        UpdateRowErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPerfMeas)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridEchFuncs)
        Return errLog
    End Function

    ''' <summary>
    ''' Clears the row error marks of both grids in addition to whatever the base class clears.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridEchFuncs, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPerfMeas, True, False)
    End Sub


    ''' <summary>
    ''' Same detach order as the Echelon setter: listeners first while the sources are bound, then
    ''' the empty rebinds, then the base close.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveAllEchelonFunctionListeners()
        RemoveAllPerformanceMeasureListeners()
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridPerfMeas, EMPTY_PERFMEAS_SRC, EMPTY_PERFMEAS_SRC,
                             Sub(s, evt) Call perfMeasList_SortApplied(s, evt)) ''Avoids a Stack Overflow Error When closing
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridEchFuncs, EMPTY_ECH_FUNC_SRC, EMPTY_ECH_FUNC_SRC,
                             Sub(s, evt) Call funcList_SortApplied(s, evt))
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Styles and column settings need the designer-created grids, so this work runs after the base
    ''' OnLoad.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' The disabled style greys the cell and shows numbers in scientific form, for example
        ' 12345 as "1.235e+04".
        _disabledStyle = gridPerfMeas.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray
        _disabledStyle.Format = "0.000e+00"
        _propDescs(gridEchFuncs) = ECHFUNC_PROP_DESCS
        _propDescs(gridPerfMeas) = PERFMEAS_PROP_DESCS
        With gridPerfMeas
            ' Baseline is only greyed and keeps the column's own format, while StringID and Units
            ' take the full disabled style.
            .Cols("Baseline").Style.BackColor = Color.LightGray
            .Cols("StringID").Style = _disabledStyle
            .Cols("Units").Style = _disabledStyle
            .Cols("Notes").Style = .Styles("NotesStyle")
            ' Both grids share the row-index and notes-button helpers, wired here rather than in
            ' the designer.
            AddHandler .GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
            AddHandler .CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        End With
        With gridEchFuncs
            .Cols("Notes").Style = .Styles("NotesStyle")
            AddHandler .GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
            AddHandler .CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        End With

        txtNum2Add.Text = _num2Add.ToString()
        ' The grids are bound only here, after the styles are set.
        RebindPerfMeasGrid()
        RebindEchFuncGrid()
        AddAllEchelonFunctionListeners()
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridEchFuncs)
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPerfMeas)
        With gridPerfMeas
            ' ImprovementType shows enum names through a data map, while EvaluationMode uses the
            ' free combo string built in the shared constructor.
            .Cols("ImprovementType").DataMap = _
                C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ImprovementType)("Name")

            .Cols("EvaluationMode").ComboList = _
                EVAL_MODE_COMBO_STR
        End With
        Dim stiffnessCombo As String = String.Empty
        For Each ea In [Enum].GetValues(GetType(ResponseFunction.StiffnessLevel))
            stiffnessCombo &= ea.ToString & "|"
        Next


        ' Initial button and panel states depend on the selection that exists after binding.
        ManageAddPerfMeasButton()
        ManageDeleteFunctionsButton()
        ManageDeletePerfMeasuresButton()
        ManageEditResponseDataButton()
        ManagePerfMeasPanel()

    End Sub

    Private Sub gridPerfMeas_CellButtonClick(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPerfMeas.CellButtonClick
        Dim c1 As Int32 = e.Col
        Dim c2 As Int32 = gridPerfMeas.Cols("StringID").Index

    End Sub

    ''' <summary>
    ''' Only a left-button release opens the menu, anchored at the button's bottom-left corner (x 0,
    ''' y Height).
    ''' </summary>
    Private Sub btnAddNewPreDef_MouseUp(sender As Object, e As MouseEventArgs) _
        Handles btnAddPerfMeas.MouseUp
        If e.Button = MouseButtons.Left Then
            cmAddBtnItems.Show(btnAddPerfMeas, 0, btnAddPerfMeas.Height)
        End If
    End Sub

    ''' <summary>
    ''' Moves the grid's current column to ImprovementType and gives the grid focus so typing goes
    ''' there.
    ''' </summary>
    Private Sub pmProtoMenuItem_Click(sender As Object, e As EventArgs)
        gridPerfMeas.Col = gridPerfMeas.Cols("ImprovementType").Index
        gridPerfMeas.Focus()
    End Sub

    Private Sub cmAddBtnItems_Opening(sender As Object, e As CancelEventArgs) _
        Handles cmAddBtnItems.Opening
        GetSelectedEchFunc()
    End Sub


#End Region 'UI Control Event-Handling

    ''' <summary>
    ''' Each row removed by a Delete-key deletion advances the counter and the bar; once _opProg
    ''' reports done, both are reset to zero and the bar's text is cleared.
    ''' </summary>
    Private Sub gridEchFuncs_BeforeDeleteRow(sender As Object, e As RowColEventArgs) Handles gridEchFuncs.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

#Region "EchFunc Grid UI Control Event Handling"

    Private Sub RebindEchFuncGrid()
    End Sub

    ''' <summary>
    ''' Rebinds gridPerfMeas with EMPTY_PERFMEAS_SRC as the fallback and the sort-applied callback;
    ''' callers remove listeners before this and add them after it, as gridEchFuncs_SelChange does.
    ''' </summary>
    Private Sub RebindPerfMeasGrid()
        Dim ecf As EchelonFunction = GetSelectedEchFunc()
        Dim perfMeasSrc As Common.Collections.IList(Of EchelonPerformanceMeasure) = EMPTY_PERFMEAS_SRC
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridPerfMeas, perfMeasSrc, EMPTY_PERFMEAS_SRC,
                             Sub(s, evt) Call perfMeasList_SortApplied(s, evt))
    End Sub

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected, so zero or several selected rows both
    ''' count as no selection.
    ''' </summary>
    Private Function GetSelectedPerfMeas() As EchelonPerformanceMeasure
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerfMeas, False) <> 1 Then Return Nothing
        Return GetPerfMeas(gridPerfMeas.Row)
    End Function

    ''' <summary>
    ''' Same rule as GetSelectedPerfMeas: exactly one selected function row, or Nothing; the Add
    ''' button and the panel title depend on it.
    ''' </summary>
    Private Function GetSelectedEchFunc() As EchelonFunction
        With gridEchFuncs
            If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridEchFuncs, False) <> 1 Then Return Nothing
            Return GetEchFunc(.Row)
        End With
    End Function

    ''' <summary>
    ''' Returns Nothing when the grid has no data source; a source of another list type makes
    ''' DirectCast throw.
    ''' </summary>
    Private Function GetPerfMeasGridDataSource() As Common.Collections.IList(Of EchelonPerformanceMeasure)
        Return DirectCast(gridPerfMeas.DataSource, Common.Collections.IList(Of EchelonPerformanceMeasure))
    End Function

    Private Sub btnAddNewEchFunc_Click(sender As Object, e As EventArgs) _
        Handles btnAddNewEchFunc.Click


    End Sub


    ''' <summary>
    ''' Watches only StringID and Notes on a function; RemoveEchelonFunctionListeners must use the
    ''' same names to undo this.
    ''' </summary>
    Private Sub AddEchelonFunctionListeners(echFunc As EchelonFunction)
        If Not echFunc Is Nothing Then
            AddAllValueChangeEvents(echFunc, {"StringID", "Notes"})
        End If
    End Sub

    Private Sub AddAllEchelonFunctionListeners()
    End Sub

    Private Sub RemoveEchelonFunctionListeners(echFunc As EchelonFunction)
        If Not echFunc Is Nothing Then
            RemoveAllValueChangeEvents(echFunc, {"StringID", "Notes"})
        End If
    End Sub

    Private Sub RemoveAllEchelonFunctionListeners()
    End Sub

    ''' <summary>
    ''' The property names here must match those in RemovePerformanceMeasureListeners, or handlers
    ''' would be left attached.
    ''' </summary>
    Private Sub AddPerformanceMeasureListeners(perfMeas As EchelonPerformanceMeasure)
        If Not perfMeas Is Nothing Then
            AddAllValueChangeEvents(perfMeas, {"ImprovementType", "Notes", "StringID"})
        End If
    End Sub

    ''' <summary>
    ''' Attaches to every measure in the currently bound list; an unbound grid adds nothing.
    ''' </summary>
    Private Sub AddAllPerformanceMeasureListeners()
        Dim perfMeasSrc As Common.Collections.IList(Of EchelonPerformanceMeasure) = GetPerfMeasGridDataSource()
        If Not perfMeasSrc Is Nothing Then
            For Each perfMeas In perfMeasSrc
                AddPerformanceMeasureListeners(perfMeas)
            Next
        End If
    End Sub

    Private Sub RemovePerformanceMeasureListeners(perfMeas As EchelonPerformanceMeasure)
        If Not perfMeas Is Nothing Then
            RemoveAllValueChangeEvents(perfMeas, {"ImprovementType", "Notes", "StringID"})
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AddAllPerformanceMeasureListeners and must run before the grid is rebound, because
    ''' it reads the bound list.
    ''' </summary>
    Private Sub RemoveAllPerformanceMeasureListeners()
        Dim perfMeasSrc As Common.Collections.IList(Of EchelonPerformanceMeasure) = GetPerfMeasGridDataSource()
        If Not perfMeasSrc Is Nothing Then
            For Each perfMeas In perfMeasSrc
                RemovePerformanceMeasureListeners(perfMeas)
            Next
        End If
    End Sub
#End Region 'EchFunc Grid Methods

#Region "'Grid' Helper Methods & PerfMeas Grid UI Control Event Handling"
    ''' <summary>
    ''' row is a grid row index, fixed rows included; the result is that row's bound item cast to
    ''' EchelonFunction.
    ''' </summary>
    Private Function GetEchFunc(ByVal row As Int32) As EchelonFunction
        Return DirectCast(gridEchFuncs.Rows(row).DataSource, EchelonFunction)
    End Function


    Private Function GetPerfMeas(ByVal row As Int32) As EchelonPerformanceMeasure
        Return DirectCast(gridPerfMeas.Rows(row).DataSource, EchelonPerformanceMeasure)
    End Function


    ''' <summary>
    ''' Shared by both grids; shows the reasons for a rejected cell edit using the property-change
    ''' message style.
    ''' </summary>
    Private Sub grid_GridError(sender As Object, e As GridErrorEventArgs) Handles _
        gridEchFuncs.GridError, gridPerfMeas.GridError
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Drag mode only changes the cursor and the flag; the drag itself starts in
    ''' gridEchFuncs_MouseDown.
    ''' </summary>
    Private Sub EnterDragMode()
        _inDragMode = True
        gridEchFuncs.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode()
        _inDragMode = False
        gridEchFuncs.Cursor = Cursors.Default
    End Sub

#End Region

#Region "Measure of Performance Function Methods"

    ''' <summary>
    ''' Listeners are attached only when the owner is the selected function, because only its
    ''' measures are bound in gridPerfMeas; the undo pack is pushed so the addition can be undone.
    ''' </summary>
    Private Sub echFunc_AddedPerformanceMeasure(who As EchelonFunction,
                                                args As ModifiedListWithUndoEventArgs(Of EchelonPerformanceMeasure))
        If who Is GetSelectedEchFunc() Then
            AddPerformanceMeasureListeners(args.Item)
        End If
        Me.NeedsChecks = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Shows why an addition was refused, using the addition-failed message style.
    ''' </summary>
    Private Sub echFunc_AddPerformanceMeasureCanceled(who As EchelonFunction,
                                  args As ModifyListCanceledEventArgs(Of EchelonPerformanceMeasure))
        Me.DisplayCancellationReasons(args, MMAddFailed)
    End Sub

    ''' <summary>
    ''' Closes the response-data dialog with Cancel if it is editing the removed measure (a
    ''' reference comparison), before the measure's listeners are detached.
    ''' </summary>
    Private Sub echFunc_RemovedPerformanceMeasure(who As EchelonFunction,
                                                args As ModifiedListWithUndoEventArgs(Of EchelonPerformanceMeasure))
        If Not _editForm Is Nothing AndAlso _editForm.ResponseFunction Is args.Item Then
            _editForm.Dismiss(DialogResult.Cancel)
        End If
        If who Is GetSelectedEchFunc() Then
            RemovePerformanceMeasureListeners(args.Item)
        End If
        Me.NeedsChecks = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' After a refused removal, the selected function's grid is rebound and its row errors are
    ''' checked again.
    ''' </summary>
    Private Sub echFunc_RemovePerformanceMeasureCanceled(who As EchelonFunction,
                                  args As ModifyListCanceledEventArgs(Of EchelonPerformanceMeasure))
        Me.DisplayCancellationReasons(args, MMRemoveFailed)
        If who Is GetSelectedEchFunc() Then
            RebindPerfMeasGrid()
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridPerfMeas, Function(e) MyEchelonDataTester.Test(e), True)
        End If
    End Sub

#End Region 'Measure of Performance Function Methods

#Region "Error Checking"
    ''' <summary>
    ''' Merges the per-row results of both grids into one log, performance measures first; each
    ''' grid's row icons are set by UpdateRowErrors.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        errLog.Merge( _
            C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridPerfMeas, Function(e As EchelonPerformanceMeasure) MyEchelonDataTester.Test(e), True))
        errLog.Merge(
           C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(gridEchFuncs, Function(e As EchelonFunction) MyEchelonDataTester.Test(e), True))
        Return errLog
    End Function
#End Region 'Error Checking

#Region "Echelon Function Button and Panel Control Event Handling"
    ''' <summary>
    ''' Updates form status based on what rows are selected in the 
    ''' grid.
    ''' </summary>
    ''' <param name="sender">Not used.</param>
    ''' <param name="e">Not used</param>
    ''' <remarks>&nbsp;</remarks>
    Private Sub gridEchFuncs_SelChange(Optional sender As Object = Nothing,
     Optional e As EventArgs = Nothing) _
     Handles gridEchFuncs.SelChange
        ' Remove, rebind, add: this order keeps listeners only on the measures actually shown.
        RemoveAllPerformanceMeasureListeners()
        RebindPerfMeasGrid()
        AddAllPerformanceMeasureListeners()
        ManagePerfMeasPanel()
        ManageAddPerfMeasButton()
        Me.NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Example: with "Alpha" selected, the title reads Performance Measures of "Alpha"; with no
    ''' single selection it reads just Performance Measures.
    ''' </summary>
    Private Sub ManagePerfMeasPanel()
        Dim efc As EchelonFunction = GetSelectedEchFunc()
        cspPerfMeas.Text = "Performance Measures"
        If Not efc Is Nothing Then
            cspPerfMeas.Text &= " of """ & efc.StringID & """"
        End If
    End Sub

    ''' <summary>
    ''' Enabled for one or more selected rows, unlike Add, which needs exactly one selected
    ''' function.
    ''' </summary>
    Private Function ManageDeleteFunctionsButton() As Boolean
        btnDelFuncs.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridEchFuncs, False) > 0
        Return btnDelFuncs.Enabled
    End Function

    Private Sub gridPerfMeas_SelChange(Optional sender As Object = Nothing,
     Optional e As EventArgs = Nothing) Handles gridPerfMeas.SelChange
        ManageDeletePerfMeasuresButton()
        ManageEditResponseDataButton()
    End Sub

    Private Function ManageDeletePerfMeasuresButton() As Boolean
        btnDelPerfMeass.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerfMeas, False) > 0
        Return btnDelPerfMeass.Enabled
    End Function

    ''' <summary>
    ''' Enabled for any selection, but the warning icon needs exactly one selected measure, since
    ''' GetSelectedPerfMeas returns Nothing otherwise.
    ''' </summary>
    Private Function ManageEditResponseDataButton() As Boolean
        btnEditRespData.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPerfMeas, False) > 0
        Dim prevPerfMeas As EchelonPerformanceMeasure = GetSelectedPerfMeas()
        ' The alignment and image are reset first so that an icon from a previous selection does
        ' not persist.
        btnEditRespData.TextAlign = ContentAlignment.MiddleCenter
        btnEditRespData.Image = Nothing

        If prevPerfMeas Is Nothing Then Return btnEditRespData.Enabled
        Dim reasons As Log = prevPerfMeas.CheckAllResponseData()
        ' When response-data problems exist, a 13x13 icon is shown and the text moves right to
        ' leave room for it.
        If Not reasons.IsEmpty Then
            btnEditRespData.TextAlign = ContentAlignment.MiddleRight
            btnEditRespData.Image = reasons.IconImage(13, 13)
        End If
        Return btnEditRespData.Enabled
    End Function

    ''' <summary>
    ''' Adding measures needs exactly one selected function to add them to.
    ''' </summary>
    Private Function ManageAddPerfMeasButton() As Boolean
        btnAddPerfMeas.Enabled = GetSelectedEchFunc() IsNot Nothing
        Return btnAddPerfMeas.Enabled
    End Function
#End Region 'Measure of Performance Function Button and Panel Control Event Handling

#Region "Sorting Event Handlers"

    ''' <summary>
    ''' The undo object is created before the sort so it holds the list's prior state; for example,
    ''' sorting by Baseline ascending gives the description Sort echelon function list by "Baseline"
    ''' (Ascending).
    ''' </summary>
    Private Sub gridEchFuncs_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridEchFuncs.BeforeSort
        Dim lst As ISortable(Of EchelonFunction) = TryCast(gridEchFuncs.DataSource, ISortable(Of EchelonFunction))
        If lst Is Nothing Then Return
        _efSortUndo = _
            New UndoableSort(Of EchelonFunction)(lst, "Sort echelon function list by """ & gridEchFuncs.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
    End Sub

    ''' <summary>
    ''' Completes the undo object from BeforeSort with the comparer now in effect, then pushes it.
    ''' </summary>
    Private Sub gridEchFuncs_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridEchFuncs.AfterSort
        Dim lst As ISortable(Of EchelonFunction) = TryCast(gridEchFuncs.DataSource, ISortable(Of EchelonFunction))
        If lst Is Nothing Then Return
        _efSortUndo.NewComparer = lst.Comparer
        UndoStack.Push(_efSortUndo)
    End Sub


    ''' <summary>
    ''' A sort changes which function sits under the current row, so the selection logic runs again
    ''' to rebind the measures grid.
    ''' </summary>
    Private Sub funcList_SortApplied(who As ISortable(Of EchelonFunction), args As EventArgs)
        gridEchFuncs_SelChange()
        Me.NeedsSaveCheck = True
    End Sub

    ''' <summary>
    ''' Needs a selected function for the undo description; AfterSort applies the same check, so
    ''' both handlers skip together.
    ''' </summary>
    Private Sub gridPerfMeas_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPerfMeas.BeforeSort
        Dim lst As ISortable(Of EchelonPerformanceMeasure) = TryCast(gridPerfMeas.DataSource, ISortable(Of EchelonPerformanceMeasure))
        Dim ecf As EchelonFunction = GetSelectedEchFunc()
        If lst Is Nothing OrElse ecf Is Nothing Then Return
        _pmSortUndo = _
            New UndoableSort(Of EchelonPerformanceMeasure) _
            (lst, "Sort performance measures of """ & ecf.StringID & """ by """ & gridPerfMeas.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
    End Sub

    ''' <summary>
    ''' Pushes only when BeforeSort had the same list and selection, so a half-built undo object is
    ''' never pushed.
    ''' </summary>
    Private Sub gridPerfMeas_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPerfMeas.AfterSort
        Dim lst As ISortable(Of EchelonPerformanceMeasure) = TryCast(gridPerfMeas.DataSource, ISortable(Of EchelonPerformanceMeasure))
        If lst Is Nothing OrElse GetSelectedEchFunc() Is Nothing Then Return
        _pmSortUndo.NewComparer = lst.Comparer
        UndoStack.Push(_pmSortUndo)
    End Sub

    Private Sub perfMeasList_SortApplied(who As ISortable(Of EchelonPerformanceMeasure), args As EventArgs)
        Me.NeedsChecks = True
    End Sub

#End Region 'Sorting Event Handlers

#Region "Drag-n-Drop Methods and Event Handlers"
    Private Sub DropEchelonFunction(ByVal dropped As EchelonFunction, ByVal effect As DragDropEffects)
    End Sub

    ''' <summary>
    ''' Drops the one function carried in the data with the drag's allowed effect.
    ''' </summary>
    Private Sub DropSingleEchFunc(ByVal e As DragEventArgs)
        Dim echFuncType As Type = GetType(EchelonFunction)
        DropEchelonFunction(DirectCast(e.Data.GetData(echFuncType), EchelonFunction), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Drops each function of the carried list in list order.
    ''' </summary>
    Private Sub DropMultipleEchFuncs(ByVal e As DragEventArgs)
        Dim echFuncListType As Type = GetType(Common.Collections.LinkedList(Of EchelonFunction))
        Dim echFuncs As Common.Collections.LinkedList(Of EchelonFunction) = DirectCast(e.Data.GetData(echFuncListType), Common.Collections.LinkedList(Of EchelonFunction))
        For Each echFunc As EchelonFunction In echFuncs
            DropEchelonFunction(echFunc, e.AllowedEffect)
        Next
    End Sub
    ''' <summary>
    ''' Handles the processing of a drop into the <see cref="gridEchFuncs">
    ''' echelon functions grid</see>.
    ''' </summary>
    ''' <param name="sender">The control that is the target of the drop.</param>
    ''' <param name="e">The event arguments, containing the dropped data.</param>
    ''' <remarks>&nbsp;</remarks>
    Private Sub gridEchFuncs_DragDrop(sender As Object, e As DragEventArgs) Handles gridEchFuncs.DragDrop
        ' A single function is checked before a list; data in neither format is ignored.
        Dim echFuncListType As Type = GetType(Common.Collections.LinkedList(Of EchelonFunction))
        Dim echFuncType As Type = GetType(EchelonFunction)

        If e.Data.GetDataPresent(echFuncType) Then
            DropSingleEchFunc(e)
        ElseIf e.Data.GetDataPresent(echFuncListType) Then
            DropMultipleEchFuncs(e)
        End If
        Return

    End Sub


    ''' <summary>
    ''' Only the two function formats are accepted, and always as a copy.
    ''' </summary>
    Private Sub gridEchFuncs_DragOver(sender As Object, e As DragEventArgs) Handles gridEchFuncs.DragOver
        Dim echFuncListType As Type = GetType(Common.Collections.LinkedList(Of EchelonFunction))
        Dim echFuncType As Type = GetType(EchelonFunction)
        If e.Data.GetDataPresent(echFuncListType) OrElse e.Data.GetDataPresent(echFuncType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode; Delete records the number of selected rows as the progress total
    ''' before the grid starts deleting them.
    ''' </summary>
    Private Sub gridEchFuncs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridEchFuncs.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        End If
        If e.KeyCode = Keys.Delete Then
            Dim numToDelete As Int32 = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridEchFuncs, True)
            _opProg.Reset(numToDelete, 0)
            ResetGeneralProgressBar(numToDelete, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Releasing Ctrl leaves drag mode and restores the cursor.
    ''' </summary>
    Private Sub gridEchFuncs_KeyUp(sender As Object, e As KeyEventArgs) Handles gridEchFuncs.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode()
        End If
    End Sub

    ''' <summary>
    ''' In drag mode a press starts a copy drag of the selected rows' bound functions.
    ''' </summary>
    Private Sub gridEchFuncs_MouseDown(sender As Object, e As MouseEventArgs) Handles gridEchFuncs.MouseDown
        If _inDragMode Then
            gridEchFuncs.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of EchelonFunction)(gridEchFuncs, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region 'Drag-n-Drop Methods and Event Handlers

#Region "FramePanel Event Handling"
    ''' <summary>
    ''' Both grids share this handler; the sender selects the description dictionary used for the
    ''' tooltip.
    ''' </summary>
    Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) Handles _
    gridEchFuncs.MouseMove, gridPerfMeas.MouseMove
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region
#Region "Take Multiple Action In Single Step"
    ''' <summary>
    ''' Enter runs the same validation as leaving the box and adds only if it passes; Escape
    ''' restores the last accepted count.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) _
    Handles txtNum2Add.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim args As New CancelEventArgs
            txtNum2Add_Validating(sender, args)
            If args.Cancel = False Then btnAddNewEchFunc_Click(sender, e)
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            txtNum2Add.Text = _num2Add.ToString
        End If
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000: "12" sets _num2Add to 12, while "0", "5001" and "abc"
    ''' are rejected (for "abc" TryParse fails and num2Add stays 0).
    ''' </summary>
    Private Sub txtNum2Add_Validating(sender As Object, e As CancelEventArgs) _
    Handles txtNum2Add.Validating
        Dim num2Add As Int32 = 0
        Dim goodInput As Boolean = Int32.TryParse(txtNum2Add.Text, num2Add)

        e.Cancel = (goodInput = False OrElse num2Add < 1 OrElse num2Add > 5000)
        If e.Cancel = False Then
            _num2Add = num2Add
        Else
            DisplayAddCountFieldErrorReasons(num2Add, goodInput, 5000, MMPropChangeCanceled)
        End If
        Return
    End Sub

#End Region 'Take Multiple Action In Single Step


#Region "Response Data Button"

    Private Sub btnEditRespData_Click(sender As Object, e As EventArgs) Handles btnEditRespData.Click
        Dim perfMeas As EchelonPerformanceMeasure = _
            GetSelectedPerfMeas()
    End Sub

    ''' <summary>
    ''' While the dialog is open, the measure being edited has no listeners; when the user moves to
    ''' another one, the previous measure gets its listeners back and the new one loses them.
    ''' </summary>
    Private Sub respFuncFrm_SelectedResponseFunctionChanged(sender As Object,
                                                            args As ModifiedValueEventArgs(Of ResponseFunction))
        If _extDat Is Nothing Then Return
        _editPM = DirectCast(args.NewValue, EchelonPerformanceMeasure)
        AddPerformanceMeasureListeners(DirectCast(args.OldValue, EchelonPerformanceMeasure))
        RemovePerformanceMeasureListeners(_editPM)

        ' Uses reference equality so that two distinct but equal functions are not confused; the
        ' list index is shifted past the fixed rows, so index 2 with one fixed row selects row 3,
        ' and -1 is kept as -1.
        Dim index As Int32 = _extDat.rfList.IndexOf(args.NewValue, _
                                                Common.Util.ReferenceEqualityComparer(Of ResponseFunction).INSTANCE)
        gridPerfMeas.Row = If(index = -1, index, index + gridPerfMeas.Rows.Fixed)
    End Sub

    ''' <summary>
    ''' Opens the modal response-data editor for ofPM over the list of others; a Nothing ofPM does
    ''' nothing.
    ''' </summary>
    Private Sub EditResponseData(ofPM As EchelonPerformanceMeasure,
                                 others As Common.Collections.IReadOnlyList(Of EchelonPerformanceMeasure))
        If ofPM Is Nothing Then Return
        RemovePerformanceMeasureListeners(ofPM)
        _editPM = ofPM
        ' others is exposed as a list of ResponseFunction and kept in _extDat so the selection
        ' handler can find row indices.
        Dim b As New ListBaseView(Of EchelonPerformanceMeasure,
                                    ResponseFunction)(others)
        _extDat.rfList = b
        Using fm As New frmEditDiscreteResponseData _
                   (ofPM, MyUtilities, b)
            AddHandler fm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged
            ' _editForm is set only while ShowDialog runs, so echFunc_RemovedPerformanceMeasure
            ' can close the dialog.
            _editForm = fm
            fm.ShowDialog()
            _editForm = Nothing
            RemoveHandler fm.SelectedResponseFunctionChanged, AddressOf respFuncFrm_SelectedResponseFunctionChanged

        End Using
        ' _editPM may have changed through the selection handler, so listeners go back on the last
        ' measure edited, not necessarily ofPM.
        AddPerformanceMeasureListeners(_editPM)
        _editPM = Nothing
        Me.NeedsSaveCheck = True
    End Sub


#End Region

End Class
