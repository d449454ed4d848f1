' Edits the technology variables of a SystemOfSystems in two C1FlexGrid grids: gridTecVars shows
' bound variable rows, and gridRanges lists the timeframe date ranges while filling its other
' cells from the selected variable through unbound value events. A change of selection in the
' variable grid drives the ranges grid: it repaints it, sets its number formats from the
' variable's precision and asks for a new error check. Error indicators test each variable row
' with the nested tester, then test each range row against the single selected variable. A sort of
' the variable grid is recorded between BeforeSort and AfterSort as an undoable sort, and a Delete
' key press sets a progress total that BeforeDeleteRow counts down.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.UtilFuncs
Imports Common.Undoing
Imports Common.Util
Imports DRANONO.Time
Imports DRANONO.Undoing
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls

Partial Public Class frmEditSOSTechnologyVariables
    Inherits TMOSOSForm

#Region "Shared (Static) Methods"
    ''' <summary>
    ''' Checks the input of user provided technology data.
    ''' </summary>
    ''' <param name="tecVar">The <see cref="SOSTechnologyVariable">model technology variable</see>, to check.</param>
    ''' <returns>A <see cref="Log">Log</see> containing any warnings,non-fatal issues or errors that apply to the given entry</returns>
    Public Function CheckInputOf(ByVal tecVar As SOSTechnologyVariable) As Log
        ' Delegates to the shared variable overload of the nested tester; UpdateRowErrorIndicators
        ' passes this method as the per-row checker for gridTecVars.
        Return MySOSDataTester.Test(tecVar)
    End Function

    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        ' The tester built here has no variable, so its DateRange overload returns an empty log;
        ' range checks need the variable-bound tester made in UpdateRowErrorIndicators.
        Return CreateSOSDataTester(sos)
    End Function

    Public Overloads Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return New frmEditSOSTechnologyVariables.MySOSDataTester(sos)
    End Function
#End Region

#Region "Update Methods"

    Protected Overloads Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Base indicators are gathered first, and row errors are then merged into the same log, so
        ' the caller gets one combined result.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        AutosizeFixedColumns(gridTecVars)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Both grids are cleared here, although only gridTecVars is autosized when the indicators
        ' are rebuilt.
        ClearRowErrors(gridTecVars, True, False)
        ClearRowErrors(gridRanges, True, False)
    End Sub

    ''' <summary>
    ''' Clears grids and any other tables that are data-bound to objects in the SystemOfSystems upon closing
    ''' </summary>
    ''' <param name="e">The <see cref="FormClosedEventArgs">FormClosedEventArgs</see> </param>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' The grids are unbound before base closing runs, so base close handling never sees grids
        ' still bound to model objects.
        RebindGrid(Of SOSTechnologyVariable)(gridTecVars, EMPTY_TECH_VAR_SRC, EMPTY_TECH_VAR_SRC, AddressOf tecVarList_SortApplied)
        RebindGrid(Of DateRange)(gridRanges, EMPTY_RANGE_SRC, EMPTY_RANGE_SRC, Nothing)
        MyBase.OnFormClosed(e)
    End Sub


    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()
        With mySOS

        End With
    End Sub

    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()
        With mySOS

        End With
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "SOSTechnologyVariablesInput.html"
        End Get
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Base loading runs first; the disabled style, the tooltip dictionaries and the Notes
        ' column style are then set before the ranges grid is bound.
        MyBase.OnLoad(e)
        _disabledStyle = gridTecVars.Styles.Add("Disabled")
        _disabledStyle.BackColor = System.Drawing.Color.LightGray
        ' These entries must exist before any mouse move, because grid_MouseMove looks up the
        ' dictionary by the sending grid.
        _propDescs(gridTecVars) = VARIABLE_PROP_DESCS
        _propDescs(gridRanges) = RANGE_PROP_DESCS
        gridTecVars.Cols("Notes").Style = gridTecVars.Styles("NotesStyle")
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecVars, True, True)
        AddHandler gridTecVars.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        ' Only the ranges grid is bound during load, since its rows come from the system's
        ' timeframe and do not depend on a selected variable.
        RebindRangesGrid()
    End Sub

    Private Sub RebindTecVarsGrid()
    End Sub

    Private Sub RebindRangesGrid()
        ' The timeframe ranges are wrapped in a BindingList, which needs the returned enumeration
        ' to be castable to IList(Of DateRange); otherwise CType throws.
        Dim ranges As New System.ComponentModel.BindingList(Of DateRange)(CType(mySOS.EnumerateTimeframeRanges(), System.Collections.Generic.IList(Of DateRange)))
        RebindGrid(Of DateRange)(gridRanges, ranges, EMPTY_RANGE_SRC, Nothing)
    End Sub
#End Region

#Region "Shared Member Variables"
    ''' <summary>
    ''' Built once in the shared constructor from the ValueTypeEnum names, each followed by "|", so
    ''' for two members the string has the form "name1|name2|".
    ''' </summary>
    Private Shared VAL_TYPE_COMBO_STR As String

    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(CType(1, Common.GUI.Util.GraphicalMessageManager.Style), New System.Drawing.Size(500, 125), Nothing, "", "", 250, True,
                                                                         False, "Deletion Failed")

    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(CType(1, Common.GUI.Util.GraphicalMessageManager.Style), New System.Drawing.Size(500, 125), Nothing, "", "", 250, True,
                                                                         False, "Addition Failed")

    ''' <summary>
    ''' These shared empty sources are shared by every instance of the form and take the grids'
    ''' binding when a form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TECH_VAR_SRC As New UIDObservableKeyedBindingList(Of SOSTechnologyVariable)
    Private Shared ReadOnly EMPTY_RANGE_SRC As New Common.Collections.List(Of DateRange)

    ''' <summary>
    ''' Assigned only in the shared constructor; keys are column names of the two grids and values
    ''' are their tooltip texts.
    ''' </summary>
    Private Shared ReadOnly VARIABLE_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly RANGE_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
#End Region

#Region "Member Variables"

    Private _disabledStyle As CellStyle

    ''' <summary>
    ''' Maps each grid to its column tooltip dictionary; OnLoad fills one entry for each of the two
    ''' grids.
    ''' </summary>
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' Number of variables to add, changed only by txt_Validating, which keeps it between 1 and
    ''' 5000.
    ''' </summary>
    Private _numVar2Add As Integer = 1

    ''' <summary>
    ''' True while the Control key is held down on gridTecVars; a mouse press in that state starts a
    ''' drag of the selected variables.
    ''' </summary>
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' Created in BeforeSort with the list's state before sorting, then completed with the new
    ''' comparer and pushed in AfterSort.
    ''' </summary>
    Private _toSortUndo As UndoableSort(Of SOSTechnologyVariable)

    ''' <summary>
    ''' Tracks the progress for operations concerning variables' options.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)
#End Region

#Region "Initialization"

    Shared Sub New()
        ' The locals shadow the shared read-only fields, so each filled dictionary is assigned
        ' through the class-qualified name at the end of its block.
        Dim VARIABLE_PROP_DESCS As New Common.Collections.Dictionary(Of String, String)(5)
        With VARIABLE_PROP_DESCS
            .Add("StringID", "The name of the technology variable.")
            .Add("Baseline", "The baseline value of the technology variable.")
            .Add("ValueType", "The arithmetic of the technology variable.")
            .Add("Precision", "The number of decimal places of interest for this variable.")
            .Add("Notes", "Any user supplied notes associated with the technology option.")
        End With
        frmEditSOSTechnologyVariables.VARIABLE_PROP_DESCS = VARIABLE_PROP_DESCS
        Dim RANGE_PROP_DESCS As New Common.Collections.Dictionary(Of String, String)(3)
        With RANGE_PROP_DESCS
            .Add("Date", "The date at which to assign variable limits.")
            .Add("LowerValue", "The smallest value that this variable can take (inclusive).")
            .Add("UpperValue", "The largest value that this variable can take (inclusive).")
            .Add("UseProb", "The likelihood that this variable can have a non-zero value at the corresponding date.")
            .Add("ImplProb", "The likelihood that this variable can go from a value of zero at the previous date to a non-zero value at the corresponding date.")
        End With
        frmEditSOSTechnologyVariables.RANGE_PROP_DESCS = RANGE_PROP_DESCS

        ' VAL_TYPE_COMBO_STR starts as Nothing, and VB string concatenation treats Nothing as an
        ' empty string, so the first name needs no special case.
        For Each o As Object In [Enum].GetValues(GetType(TechnologyVariable.ValueTypeEnum))
            VAL_TYPE_COMBO_STR = VAL_TYPE_COMBO_STR & o.ToString & "|"
        Next
    End Sub

    ''' <summary>
    ''' Parameterless constructor used only to run InitializeComponent, without a system, parent or
    ''' utilities.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal sos As SystemOfSystems, ByVal parent As Form, ByVal utils As Utilities)
        MyBase.New(sos, parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Class Definitions"

    ''' <summary>
    ''' Tester for this form: the shared overload checks one variable for gridTecVars rows, and the
    ''' instance DateRange overload checks a range against the variable given to its constructor.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Private _tecVar As SOSTechnologyVariable

        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            ' Delegates to the shared SystemOfSystems overload of Test.
            Return Test(Me.SystemOfSystems)
        End Function

        ''' <summary>
        ''' Adds the string ID check and the manageability check to the log directly. Range limits
        ''' are checked in detail only when CheckHasRangeLimits reported nothing, and any range
        ''' problems become one summary entry at the most serious category found; a warning and an
        ''' error in the ranges thus give a single entry at the error's category.
        ''' </summary>
        Public Overloads Shared Function Test(ByVal tecVar As SOSTechnologyVariable) As Log
            Dim log As New Log
            log.AddEntry(tecVar.CheckStringID)
            tecVar.CheckManageableAtAllTimes(log)
            Dim rangeLog As Log = tecVar.CheckHasRangeLimits(errLog:=Nothing)
            If rangeLog.IsEmpty Then
                tecVar.CheckAllRangeLimits(rangeLog)
            End If
            If Not rangeLog.IsEmpty Then
                log.AddEntry(rangeLog.MostSeriousEntryCategory, "Ranges of " & tecVar.GetTypeAndIDString & " require attention.", Nothing)
            End If
            Return log
        End Function

        Public Overloads Function Test(ByVal dr As DateRange) As Log
            Dim log As New Log
            ' A tester built without a variable returns an empty log, so range rows show no errors
            ' until one variable is selected.
            If _tecVar Is Nothing Then Return log
            _tecVar.CheckHasRangeLimits(dr, log)
            _tecVar.CheckRangeLimits(dr, log)
            Return log
        End Function

        Public Overloads Shared Function Test(ByVal m As SystemOfSystems) As Log
            Dim log As New Log
            Return log
        End Function

        Public Sub New(ByVal tecVar As SOSTechnologyVariable)
            ' tecVar must not be Nothing, because its SystemOfSystems is read before the field is
            ' set.
            MyBase.New(tecVar.SystemOfSystems)
            _tecVar = tecVar
        End Sub

        Public Sub New(ByVal sos As SystemOfSystems)
            MyBase.New(sos)
            _tecVar = Nothing
        End Sub

        Public Sub New()
            MyBase.New(Nothing)
            _tecVar = Nothing
        End Sub
    End Class

#End Region

#Region "GUI->Model dependencies"

    ''' <summary>
    ''' Runs once for each deleted row; the total was set by grid_KeyDown when Delete was pressed.
    ''' </summary>
    Private Sub grid_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTecVars.BeforeDeleteRow
        ' wait until actual row deletion occurs to display feedback (just incrementing assumes multiple rows can be deleted at once)
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            ' reset so possible later deletions also shows progress
            _opProg.Reset(0, 0)
            ' There could have been a delay between the first deletion and the current deletion, clear progress bar in that case
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    Private Sub tecVar_ChangedUsabilityProbability(ByVal tecVar As TechnologyVariable, ByVal args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of Date, Double))
        ' The probability cells are unbound and computed on paint, so repainting is enough to show
        ' the new value.
        gridRanges.Invalidate()
    End Sub

    Private Function GetSelectedTecVar() As SOSTechnologyVariable
        With gridTecVars
            ' Returns Nothing when the selection starts in the header rows or when more or fewer
            ' than one row is selected, so a multi-row selection shows no range values.
            If .RowSel < .Rows.Fixed Then Return Nothing
            If SelectedRowCount(gridTecVars, False) <> 1 Then Return Nothing
            Return GetTecVar(.RowSel)
        End With
    End Function

    Private Function GetSelectedDateRange() As DateRange
        With gridRanges
            If .RowSel < .Rows.Fixed Then Return Nothing
            If SelectedRowCount(gridRanges, False) <> 1 Then Return Nothing
            Return GetDateRange(.RowSel)
        End With
    End Function

    Private Function GetTecVar(ByVal row As Integer) As SOSTechnologyVariable
        Return GetBoundRowItem(Of SOSTechnologyVariable)(gridTecVars, row)
    End Function

    Private Function GetDateRange(ByVal row As Integer) As DateRange
        Return GetBoundRowItem(Of DateRange)(gridRanges, row)
    End Function

    Private Sub OnResetChangeDetector(Of EntityT As IEntity)(ByVal cd As SimpleEqualityChangeDetector(Of EntityT))
        ' Makes the current modified entity the new baseline by storing Clone(True) of it as
        ' Original, then resolves the references of that clone.
        cd.Original = CType(cd.Modified.Clone(True), EntityT)
        cd.Original.ResolveAllReferences()
    End Sub

    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Variable rows are checked first; ranges are only rechecked when exactly one variable is
        ' selected, otherwise the returned log holds only variable results.
        ValidateLog(errLog)
        errLog.Merge(UpdateRowErrors(Of SOSTechnologyVariable)(gridTecVars, AddressOf CheckInputOf, True, False))
        Dim selTecVar As SOSTechnologyVariable = GetSelectedTecVar()
        If selTecVar Is Nothing Then Return errLog
        ' The tester is bound to the selected variable so that AddressOf testerWithTecVar.Test
        ' picks the DateRange overload with that variable in scope.
        Dim testerWithTecVar As MySOSDataTester = New MySOSDataTester(selTecVar)
        errLog.Merge(UpdateRowErrors(Of DateRange)(gridRanges, AddressOf testerWithTecVar.Test, True, False))
        Return errLog
    End Function
#End Region

#Region "Error Display Methods"
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridTecVars.GridError
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        ' Shows why the grid rejected an edit, using the shared MMPropChangeCanceled message
        ' manager.
        DisplayGridErrorReasons(grid, e, MMPropChangeCanceled)
    End Sub
#End Region

#Region "Model->View dependencies"

    Private Sub variable_ChangedRange(ByVal who As TechnologyVariable, ByVal args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of DateRange, Common.Tuples.Tuple(Of Double, Double)))
        ' Changes to other variables are ignored because the ranges grid only shows the selected
        ' variable.
        If who IsNot GetSelectedTecVar() Then Return
        gridRanges.Invalidate()
    End Sub
#End Region

#Region "View->View dependencies"
    Private Sub gridTecVars_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTecVars.SelChange
        ' The ranges grid is repainted first, since its unbound cells now belong to a different
        ' variable, or to none.
        gridRanges.Invalidate()
        ManageDeleteVariablesButton()
        Me.NeedsErrorCheck = True
        Dim selVar As SOSTechnologyVariable = GetSelectedTecVar()
        gbRanges.StringIdentified = selVar
        If Not selVar Is Nothing Then
            Dim fmt As String = "0"
            ' For example, a Real variable with Precision 3 gets format "0.###", so 2.5 shows as
            ' 2.5 and 1.23456 as 1.235; other types, or a precision of 0, keep "0" and show whole
            ' numbers.
            If selVar.ValueType = TechnologyVariable.ValueTypeEnum.Real AndAlso selVar.Precision > 0 Then
                fmt = fmt & "." & New String("#"c, selVar.Precision)
            End If
            gridRanges.Cols("LowerValue").Format = fmt
            gridRanges.Cols("UpperValue").Format = fmt
        End If
    End Sub

    Private Function ManageDeleteVariablesButton() As Boolean
        ' Enabled for one or more selected rows, unlike GetSelectedTecVar, which needs exactly
        ' one.
        btnDelTecVars.Enabled = SelectedRowCount(gridTecVars, False) > 0
        Return btnDelTecVars.Enabled
    End Function

    Private Function GetTecVarGridDataSource() As System.ComponentModel.IBindingList
        Return DirectCast(gridTecVars.DataSource, System.ComponentModel.IBindingList)
    End Function

    Private Function GetRangeGridDataSource() As System.Collections.Generic.IList(Of DateRange)
        Return DirectCast(gridRanges.DataSource, System.Collections.Generic.IList(Of DateRange))
    End Function

    Private Sub EnterDragMode(ByVal forGrid As C1FlexGrid)
        _inDragMode = True
        ' The hand cursor shows that a mouse press will start a drag instead of a selection.
        forGrid.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode(ByVal forGrid As C1FlexGrid)
        _inDragMode = False
        forGrid.Cursor = Cursors.Default
    End Sub

    Private Sub grid_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridTecVars.KeyDown
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        ' Pressing Control turns on drag mode, and grid_KeyUp turns it off when the key is
        ' released.
        If e.KeyCode = Keys.ControlKey Then EnterDragMode(grid)
        If e.KeyCode = Keys.Delete Then
            ' The progress total is the number of selected rows, so each BeforeDeleteRow call
            ' moves the counter and the bar one step towards it.
            Dim opCount As Integer = SelectedRowCount(grid, True)
            _opProg.Reset(opCount, 0)
            ResetGeneralProgressBar(opCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub grid_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridTecVars.KeyUp
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        If e.KeyCode = Keys.ControlKey Then ExitDragMode(grid)
    End Sub

    Private Sub gridTecVars_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTecVars.MouseDown
        ' Outside drag mode, mouse presses keep their normal grid selection behaviour.
        If Not _inDragMode Then Return
        ' The selected variables are offered with the Copy effect only, so a drop copies them and
        ' does not move them.
        gridTecVars.DoDragDrop(GetSelectedBoundRowItems(Of SOSTechnologyVariable)(gridTecVars, True), DragDropEffects.Copy)
    End Sub

    Private Sub grid_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTecVars.MouseMove, gridRanges.MouseMove
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        ' Uses the tooltip dictionary of whichever grid raised the event; both grids share this
        ' handler.
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#Region "Undo functionality"

    Private Sub gridTecVars_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecVars.BeforeSort
        ' Without a sortable data source no undo record is made, and AfterSort returns early in
        ' the same way.
        Dim dataSrc As ISortable(Of SOSTechnologyVariable) = TryCast(gridTecVars.DataSource, ISortable(Of SOSTechnologyVariable))
        If dataSrc Is Nothing Then Return
        ' The description includes the column caption and the sort order, e.g. Sort technology
        ' option list by "Baseline" followed by the order in parentheses.
        _toSortUndo = New UndoableSort(Of SOSTechnologyVariable)(dataSrc,
                                           "Sort technology option list by """ & gridTecVars.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
    End Sub

    Private Sub gridTecVars_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecVars.AfterSort
        Dim dataSrc As ISortable(Of SOSTechnologyVariable) = TryCast(gridTecVars.DataSource, ISortable(Of SOSTechnologyVariable))
        If dataSrc Is Nothing Then Return
        ' The comparer is read after sorting, so the undo record holds both the old and the new
        ' ordering.
        _toSortUndo.NewComparer = dataSrc.Comparer
        UndoStack.Push(_toSortUndo)
    End Sub

    Private Sub tecVarList_SortApplied(ByVal who As ISortable(Of SOSTechnologyVariable), ByVal args As System.EventArgs)
        ' A sort applied to the list, including one replayed from the undo stack, flags checks
        ' again.
        Me.NeedsChecks(False, True, True, True) = True
    End Sub
#End Region

#Region "Text box handling"
    Private Sub txtNumVar2Add_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNumVar2Add.Validating
        ' The field is passed ByRef, so a valid entry updates _numVar2Add directly.
        txt_Validating(DirectCast(sender, TextBox), e, _numVar2Add)
    End Sub

    Private Sub txt_Validating(ByVal sender As TextBox, ByVal e As System.ComponentModel.CancelEventArgs, ByRef toUpdate As Integer)
        Dim newNum As Integer = 0
        Dim newNumOk As Boolean = Integer.TryParse(sender.Text, newNum)
        ' Cancels for text that is not an integer or lies outside 1 to 5000: "abc" fails to parse
        ' and leaves newNum at 0, "0" and "5001" are out of range, and "12" is accepted.
        ' Cancelling keeps focus in the text box.
        e.Cancel = Not newNumOk OrElse newNum < 1 OrElse newNum > 5000
        If Not e.Cancel Then
            ' The new value is OK, update our cache
            toUpdate = newNum
        Else
            ' Let the user know why we aren't going to update
            DisplayAddCountFieldErrorReasons(newNum, newNumOk, 5000, MMPropChangeCanceled)
        End If
    End Sub

#End Region

#Region "Context Menu Items"

    Private Sub cmsItemVarCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithHead.Click
        CopyGridData(gridTecVars, CType(3, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemVarCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithoutHead.Click
        CopyGridData(gridTecVars, CType(0, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemVarShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemVarShowAllMessages.Click
        Dim selVar As SOSTechnologyVariable = GetSelectedTecVar()
        If Not selVar Is Nothing Then
            MMShowAllMessages.HeaderText = "The following are all reported messages of potential " & selVar.GetTypeAndIDString
            ' Runs the full variable test directly, so all messages are shown, not only those
            ' already shown as row indicators.
            MMShowAllMessages.Show(MySOSDataTester.Test(selVar))
        End If
    End Sub

    Private Sub cmsItemRngsShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemRngsShowAllMsgs.Click
        Dim selVar As SOSTechnologyVariable = GetSelectedTecVar()
        ' Both one selected variable and one selected range are needed, because the range is
        ' tested against that variable.
        If selVar Is Nothing Then Return
        Dim range As DateRange = GetSelectedDateRange()
        If range Is Nothing Then Return
        Dim tester As MySOSDataTester = New MySOSDataTester(selVar)
        MMShowAllMessages.HeaderText = "The following are all reported messages of range " & range.ToString & " for " & selVar.GetTypeAndIDString
        MMShowAllMessages.Show(tester.Test(range))
    End Sub

    Private Sub cmsItemRngsCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemRngsCopyWithoutHead.Click
        CopyGridData(gridRanges, CType(0, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemRngsCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemRngsCopyWithHead.Click
        CopyGridData(gridRanges, CType(3, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemVarCopyClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyClip.Click
        ' Copies every selected bound variable, not only the one that GetSelectedTecVar would
        ' return.
        UtilFuncs.CopyItemsToClipboard(Of SOSTechnologyVariable)(GetSelectedBoundRowItems(Of SOSTechnologyVariable)(gridTecVars, False), "Archive", Nothing, Nothing)
    End Sub

    Private Sub cmsItemVarPasteClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarPasteClip.Click
        Dim toSelect As New Log
        If Not toSelect.IsEmpty Then MMPasteErrors.Show(toSelect)
    End Sub

#End Region

    Private Sub gridRanges_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridRanges.GetUnboundValue
        ' The list index is the grid row minus the fixed rows; with one header row, grid row 1
        ' reads list item 0.
        Dim range As DateRange = GetRangeGridDataSource.Item(e.Row - gridRanges.Rows.Fixed)
        ' The dates can be displayed before a variable is selected
        If e.Col = gridRanges.Cols("Date").Index Then
            ' The Date column only needs the range, so dates show even when no variable is
            ' selected.
            e.Value = range.Lower
            Return
        End If

        Dim tecVar As SOSTechnologyVariable = GetSelectedTecVar()
        ' Nothing else can be displayed before a variable is selected
        If tecVar Is Nothing Then Return
        ' Check the appropriate columns for displaying the rangelimits
        With gridRanges.Cols
            If e.Col = .Item("UseProb").Index Then
                ' Both probabilities are keyed by the range's lower date, not by the DateRange
                ' itself.
                e.Value = tecVar.UsabilityProbability(range.Lower)
            ElseIf e.Col = .Item("ImplProb").Index Then
                e.Value = tecVar.ImplementabilityProbability(range.Lower)
            Else
                ' Limits are looked up by the whole range; a range without limits leaves the Lower
                ' and Upper cells empty.
                Dim limits As Common.Tuples.Tuple(Of Double, Double) = tecVar.Range(range)
                If tecVar Is Nothing OrElse limits Is Nothing Then Return
                If e.Col = .Item("LowerValue").Index Then
                    e.Value = limits.First
                ElseIf e.Col = .Item("UpperValue").Index Then
                    e.Value = limits.Second
                End If
            End If
        End With
    End Sub

    Private Sub gridRanges_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridRanges.SetUnboundValue
        Dim range As DateRange = GetRangeGridDataSource.Item(e.Row - gridRanges.Rows.Fixed)
        ' The range is read first, and a row whose list entry is Nothing is ignored.
        If range Is Nothing Then Return
        Dim tecVar As SOSTechnologyVariable = GetSelectedTecVar()
        If tecVar Is Nothing Then Return
        Dim limits As Common.Tuples.Tuple(Of Double, Double)
        limits = tecVar.Range(range)
        ' A range without limits is treated as (0, 0), so entering a lower value of 5 there stores
        ' (5, 0).
        If limits Is Nothing Then limits = New Common.Tuples.Tuple(Of Double, Double)(0, 0)
        With gridRanges.Cols
            ' Each bound is written with the other bound kept; edits to the Date column match no
            ' branch and change nothing.
            If e.Col = .Item("LowerValue").Index Then
                tecVar.Range(range) = New Common.Tuples.Tuple(Of Double, Double)(CDbl(e.Value), limits.Second)
            ElseIf e.Col = .Item("UpperValue").Index Then
                tecVar.Range(range) = New Common.Tuples.Tuple(Of Double, Double)(limits.First, CDbl(e.Value))
            ElseIf e.Col = .Item("UseProb").Index Then
                tecVar.UsabilityProbability(range.Lower) = CDbl(e.Value)
            ElseIf e.Col = .Item("ImplProb").Index Then
                tecVar.ImplementabilityProbability(range.Lower) = CDbl(e.Value)
            End If
        End With
    End Sub
End Class
