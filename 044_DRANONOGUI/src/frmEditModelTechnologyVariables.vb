' Edits a model's technology variables in two linked grids. gridTecVars is bound to the variables,
' and gridRanges lists the model's timeframe date ranges. The range grid's value columns are
' unbound: they read and write the variable selected in the first grid through GetUnboundValue and
' SetUnboundValue. A selection change in the variable grid redraws the range grid, resets its
' number formats and caption, and flags an error check. The nested MyModelDataTester validates
' each variable with a shared Test, and each date range with an instance bound to one variable.
' Sorting is made undoable by a UndoableSort that BeforeSort starts and AfterSort pushes, and
' Delete-key removals are counted through a progress store that KeyDown primes and BeforeDeleteRow
' advances.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1Common.FlexGrid
Imports System.ComponentModel

Public Class frmEditModelTechnologyVariables
    Inherits TMOModelForm

#Region "Constructors/Initializers"

    ''' <summary>
    ''' Builds the form with no model or parent; the designer components are still created so the
    ''' layout can be opened.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new form to allow editing of the given model's technology options
    ''' </summary>
    ''' <param name="model">The model whose data is to be edited</param>
    ''' <param name="parent">The class that instantiated this form instance</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal model As Model, ByVal parent As Form, ByVal utils As Utilities)
        ' The model, parent and utilities go to the base form before the designer components are
        ' created.
        MyBase.New(model, parent, utils)
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#End Region

#Region "Public Model Properties"

    Public Overrides Property Model() As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            ' Both grids are detached onto the shared empty sources before the base switches
            ' models, so neither grid still shows the old model's items during the switch. Only
            ' the ranges grid is rebound from the new model here.
            RebindGrid(Of ModelTechnologyVariable)(gridTecVars, EMPTY_TECH_VAR_SRC, EMPTY_TECH_VAR_SRC, AddressOf tecVarList_SortApplied)
            RebindGrid(Of DateRange)(gridRanges, EMPTY_RANGE_SRC, EMPTY_RANGE_SRC, Nothing)
            MyBase.Model() = value

            '// Update with the new model
            RebindRangesGrid()
            ManageDeleteVariablesButton()
        End Set
    End Property

#End Region

#Region "Public Methods"
#Region "Input Checking"

    ''' <summary>
    ''' Returns the shared per-variable test log; UpdateRowErrorIndicators uses this as the row
    ''' checker for every variable row.
    ''' </summary>
    Public Function CheckInputOf(ByVal tecVar As ModelTechnologyVariable) As Log
        Return MyModelDataTester.Test(tecVar)
    End Function

#End Region

    ''' <summary>
    ''' Creates a data tester for runtime checks
    ''' </summary>
    ''' <param name="m">The model providing the data to test</param>
    ''' <returns>The data tester</returns>
    Public Overloads Shared Function CreateModelDataTester(ByVal m As Model) _
        As ModelDataTester
        ' The tester is built from the model alone, so it has no variable and its date-range test
        ' always returns an empty log.
        Return New MyModelDataTester(m)
    End Function

    ''' <summary>
    ''' Creates a data tester for runtime checks
    ''' </summary>
    ''' <param name="m">The model providing the data to test</param>
    ''' <returns>The data tester</returns>
    Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        ' Forwards to the shared factory so instance and shared callers get the same tester type.
        Return CreateModelDataTester(m)
    End Function

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' The base indicators are updated first, then the fixed columns of the variable grid are
    ''' resized before the row errors of both grids are merged into the same log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        AutosizeFixedColumns(gridTecVars)

        '// Update the row errors for the log
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Uses the same flag pair as the UpdateRowErrors calls, so clearing and setting act on the
        ' same indicators.
        ClearRowErrors(gridTecVars, True, False)
        ClearRowErrors(gridRanges, True, False)
    End Sub

    ''' <summary>
    ''' _disabledStyle is created in OnLoad. _propDescs maps each grid to the tooltip texts of its
    ''' columns, and grid_MouseMove looks it up by sender, so both grids must be entered before the
    ''' mouse moves over them.
    ''' </summary>
    Private _disabledStyle As C1.Win.C1FlexGrid.CellStyle
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(2)

    ''' <summary>
    ''' Load and store form settings
    ''' </summary>
    ''' <param name="e">Provided by event dispatch: not used explicitly</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        '// Configure the grid
        _disabledStyle = gridTecVars.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray

        '// Note property descriptions
        _propDescs(gridTecVars) = VARIABLE_PROP_DESCS
        ' The tooltip dictionaries come from the shared constructor, so they are already filled
        ' when the form loads.
        _propDescs(gridRanges) = RANGE_PROP_DESCS

        '// Reconfigure the "Notes" column
        gridTecVars.Cols("Notes").Style = gridTecVars.Styles("NotesStyle")

        ' Default grid setup runs after the Notes column style has been assigned; the cell-button
        ' handler then opens the notes editor.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTecVars, True, True)
        AddHandler gridTecVars.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        ' The ranges grid is bound to the model's timeframe ranges at load, and the add-count box
        ' shows the current count (1 unless changed).
        RebindRangesGrid()
        txtNumVar2Add.Text = _numVar2Add.ToString()

        '// Configure the grids to help with copying/pasting
        RegisterGridForTrimOnPaste(gridTecVars)

        '// Ok, we have to do this because C1 will not let me use a function to return the combo list with the
        '// identifying string
        gridTecVars.Cols("ValueType").ComboList = VAL_TYPE_COMBO_STR
        ' Sets the delete button for whatever selection exists after binding.
        ManageDeleteVariablesButton()
    End Sub
    
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        '// Release memory
        RebindGrid(Of ModelTechnologyVariable)(gridTecVars, EMPTY_TECH_VAR_SRC, EMPTY_TECH_VAR_SRC, AddressOf tecVarList_SortApplied)
        RebindGrid(Of DateRange)(gridRanges, EMPTY_RANGE_SRC, EMPTY_RANGE_SRC, Nothing)
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            ' Name of the help page shown for this form.
            Return "ModelTechnologyVariablesInput.html"
        End Get
    End Property
    
#Region "Removing Event Listeners"

    ''' <summary>
    ''' Removes all event handlers from selected components of the model (but
    ''' leaves all handlers intact in non-selected components)
    ''' </summary>
    ''' <remarks>Overrides base, adding model event subscriptions</remarks>
    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()

        Dim m = myModel
    End Sub

#End Region

#Region "Adding Event Listeners"

    ''' <summary>
    ''' Adds all event triggers not currently active
    ''' </summary>
    ''' <remarks>Overrides base, adding model event subscriptions</remarks>
    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()

        Dim m = myModel
    End Sub

#End Region

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The caption names the variable only when exactly one is selected, for example Ranges of
    ''' "X1"; with no selection or several selected rows it reads just Ranges.
    ''' </summary>
    Private Sub ManageRangePanelText()
        Dim tecVar As ModelTechnologyVariable = GetSelectedTecVar()

        If tecVar Is Nothing Then
            cspVarRanges.Text = "Ranges"
        Else
            cspVarRanges.Text = "Ranges of """ & tecVar.StringID & """"
        End If
    End Sub

    ''' <summary>
    ''' The rows depend only on the model's timeframe ranges, not on the selected variable. The
    ''' CType requires the returned object to already implement IList(Of DateRange). BindingList
    ''' wraps that list rather than copying it, and the cell values come from the unbound handlers.
    ''' </summary>
    Private Sub RebindRangesGrid()
        Dim ranges = New BindingList(Of DateRange)(
            CType(myModel.EnumerateTimeframeRanges(), System.Collections.Generic.IList(Of DateRange)))
        RebindGrid(Of DateRange)(gridRanges, ranges, EMPTY_RANGE_SRC, Nothing)
    End Sub

#Region "Variable Grid"


    ''' <summary>
    ''' Each deleted row advances the count that grid_KeyDown set from the selection when Delete was
    ''' pressed. For example, with 3 rows selected the store is reset to 3; after the third row it
    ''' reports done, and both the store and the status bar are reset to zero.
    ''' </summary>
    Private Sub grid_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTecVars.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' The selection-dependent refresh runs only while the progress store reports done, so a
    ''' multi-row delete does not refresh the range grid after each intermediate row.
    ''' </summary>
    Private Sub gridTecVars_AfterDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTecVars.AfterDeleteRow
        If _opProg.IsDone Then
            gridTecVars_SelChange(gridTecVars, System.EventArgs.Empty)
        End If
    End Sub

#End Region

#Region "Technology Options"

#Region "Event Listeners"

    ''' <summary>
    ''' Sets up event listeners for the given technology variable
    ''' </summary>
    ''' <param name="tecVar">The variable whose events are to be monitored</param>
    Private Sub AddTecVarListeners(tecVar As ModelTechnologyVariable)
        ' A Nothing variable is ignored. The property list must match the one in
        ' RemoveTecVarListeners, or handlers would be left attached.
        If tecVar Is Nothing Then Return
        AddAllValueChangeEvents(tecVar, "StringID", "Notes", "Baseline", "Precision", "ValueType", "Range", _
                                "ImplementabilityProbability", "UsabilityProbability", "IsSelected")
    End Sub

    ''' <summary>
    ''' Removes the event listeners of the given technology variable
    ''' </summary>
    ''' <param name="tecVar">The variable whose events are no longer to be monitored</param>
    Private Sub RemoveTecVarListeners(tecVar As ModelTechnologyVariable)
        If tecVar Is Nothing Then Return
        RemoveAllValueChangeEvents(tecVar, "StringID", "Notes", "Baseline", "Precision", "ValueType", "Range",
                                   "ImplementabilityProbability", "UsabilityProbability", "IsSelected")
    End Sub

#End Region

    ''' <summary>
    ''' The UseProb column is read live from the variable, so a redraw is enough to show the new
    ''' value.
    ''' </summary>
    Private Sub tecVar_ChangedUsabilityProbability(sender As TechnologyVariable, args As ModifiedDependentValueWithUndoEventArgs(Of Date, Double))
        gridRanges.Invalidate()
    End Sub

    ''' <summary>
    ''' Only a precision change on the shown variable changes the value column formats; changes on
    ''' any other variable just trigger a redraw.
    ''' </summary>
    Private Sub tecVar_ChangedPrecision(ByVal sender As TechnologyVariable, ByVal args As ModifiedValueWithUndoEventArgs(Of Integer))
        If (sender Is GetSelectedTecVar()) Then ResetRangeColumnFormats()
        gridRanges.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns Nothing when the cursor is on a header row or when the selection spans other than
    ''' exactly one row; otherwise returns the bound variable at RowSel.
    ''' </summary>
    Private Function GetSelectedTecVar() As ModelTechnologyVariable
        With gridTecVars
            If .RowSel < .Rows.Fixed Then
                Return Nothing
            ElseIf SelectedRowCount(gridTecVars, False) <> 1 Then
                Return Nothing
            End If
            Return GetTecVar(.RowSel)
        End With
    End Function

    ''' <summary>
    ''' Same rule as GetSelectedTecVar, applied to the ranges grid.
    ''' </summary>
    Private Function GetSelectedDateRange() As DateRange
        With gridRanges
            If .RowSel < .Rows.Fixed Then
                Return Nothing
            ElseIf SelectedRowCount(gridRanges, False) <> 1 Then
                Return Nothing
            End If
            Return GetDateRange(.RowSel)
        End With
    End Function

    Private Function GetTecVar(row As Integer) As ModelTechnologyVariable
        Return GetBoundRowItem(Of ModelTechnologyVariable)(gridTecVars, row)
    End Function

    Private Function GetDateRange(row As Integer) As DateRange
        Return GetBoundRowItem(Of DateRange)(gridRanges, row)
    End Function

    ''' <summary>
    ''' Re-bases the change detector on a deep clone of the modified entity, then resolves the
    ''' clone's references so later equality checks compare against a complete copy.
    ''' </summary>
    Private Sub OnResetChangeDetector(Of EntityT As IEntity)(ByVal cd As SimpleEqualityChangeDetector(Of EntityT))
        cd.Original = CType(cd.Modified.Clone(True), EntityT)
        cd.Original.ResolveAllReferences()
    End Sub

#End Region

    ''' <summary>
    ''' Every variable row is checked through CheckInputOf. Range rows are checked against a
    ''' variable only when exactly one is selected.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        '// Indicate the errors for the different components
        errLog.Merge(UpdateRowErrors(Of ModelTechnologyVariable)(gridTecVars,
            Function(ByVal v As ModelTechnologyVariable) CheckInputOf(v), True, False))

        Dim tecVar As ModelTechnologyVariable = GetSelectedTecVar()
        If Not tecVar Is Nothing Then
            ' The tester is bound to the selected variable so that its instance Test checks each
            ' range row against that variable's limits and probabilities.
            Dim tester As New MyModelDataTester(tecVar)
            errLog.Merge(UpdateRowErrors(Of DateRange)(gridRanges,
                Function(dr As DateRange) tester.Test(dr), True, False))
        Else
            ' Without a single selected variable, every range row gets an empty log, which clears
            ' its indicators.
            errLog.Merge(UpdateRowErrors(Of DateRange)(gridRanges,
                Function(dr As DateRange) NoTestDateRange(dr), True, False))
        End If

        Return errLog
    End Function

    Private Function NoTestDateRange(ByVal dr As DateRange) As Log
        Return New Log
    End Function

    ''' <summary>
    ''' Shows why the grid rejected an edit, using the shared property-change-canceled message
    ''' manager.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridTecVars.GridError
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        DisplayGridErrorReasons(grid, e, Common.Application.GUI.frmBase.MMPropChangeCanceled)
    End Sub

#Region "Technology Variable Ranges"

#Region "Event Wrappers"

    Private Sub variable_ChangedRange(ByVal who As TechnologyVariable, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of DateRange, Common.Tuples.Tuple(Of Double, Double)))
        ' Range changes on variables other than the one shown do not affect visible cells, so they
        ' cause no redraw.
        If (who Is GetSelectedTecVar()) Then gridRanges.Invalidate()
    End Sub

#End Region

#End Region

#Region "Subform/Control/Toolbar"

    ''' <summary>
    ''' The invalidate makes the unbound range cells fetch values for the new selection. The caption
    ''' and formats are then reset from the same GetSelectedTecVar result.
    ''' </summary>
    Private Sub gridTecVars_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTecVars.SelChange
        Me.gridRanges.Invalidate()
        ManageDeleteVariablesButton()
        Me.NeedsErrorCheck = True
        ManageRangePanelText()
        ResetRangeColumnFormats()
    End Sub

    ''' <summary>
    ''' Builds the range value format from the variable's precision, padded with optional digits up
    ''' to six decimals. For example, precision 2 gives "0.00####", precision 0 gives "0.######",
    ''' and precision 7 gives "0.0000000". With no single selection the formats stay unchanged.
    ''' </summary>
    Private Sub ResetRangeColumnFormats()
        Dim tecVar As ModelTechnologyVariable = GetSelectedTecVar()
        If Not tecVar Is Nothing Then
            '// Update the column precision for the range grid
            Dim baseFormat As String = "0."
            Select Case tecVar.Precision
                Case Is > 0
                    baseFormat &= New String("0"c, tecVar.Precision)
            End Select
            If (tecVar.Precision < 6) Then baseFormat &= New String("#"c, 6 - tecVar.Precision)
            gridRanges.Cols("LowerValue").Format = baseFormat
            gridRanges.Cols("UpperValue").Format = baseFormat
        End If
    End Sub

    ''' <summary>
    ''' Returns the new enabled state so callers can act on it.
    ''' </summary>
    Private Function ManageDeleteVariablesButton() As Boolean
        '// Enable deletion only if there is a selection
        btnDelTecVars.Enabled = SelectedRowCount(gridTecVars, False) > 0
        Return btnDelTecVars.Enabled
    End Function

    Private Function GetTecVarGridDataSource() As IBindingList
        ' The variable grid is always bound to an IBindingList (the shared empty source or the
        ' model's list), so this cast holds in both states.
        Return CType(gridTecVars.DataSource, IBindingList)
    End Function

    Private Function GetRangeGridDataSource() As System.Collections.Generic.IList(Of DateRange)
        ' Indexed by GetUnboundValue and SetUnboundValue to map grid rows to date ranges.
        Return CType(gridRanges.DataSource, System.Collections.Generic.IList(Of DateRange))
    End Function

#Region "Drag and Drop"

    ''' <summary>
    ''' Drag mode is held while Ctrl is down; the hand cursor signals that a mouse press will start
    ''' a drag instead of a selection.
    ''' </summary>
    Private Sub EnterDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        _inDragMode = True
        forGrid.Cursor = System.Windows.Forms.Cursors.Hand
    End Sub

    Private Sub ExitDragMode(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        _inDragMode = False
        forGrid.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Accepts a dragged list of variables or a single variable as a copy; any other data is
    ''' refused.
    ''' </summary>
    Private Sub gridTecVars_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridTecVars.DragOver
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of ModelTechnologyVariable))
        Dim itemType As Type = GetType(ModelTechnologyVariable)

        If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(itemType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Delete primes the progress store and status bar with the number of rows about to go, and
    ''' BeforeDeleteRow counts each removed row against it.
    ''' </summary>
    Private Sub grid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridTecVars.KeyDown
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(grid)
        End If
        If e.KeyCode = Keys.Delete Then
            Dim rowsToBeDeleted As Integer = SelectedRowCount(grid, True)
            _opProg.Reset(rowsToBeDeleted, 0)
            ResetGeneralProgressBar(rowsToBeDeleted, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub grid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridTecVars.KeyUp
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        ' Releasing Ctrl leaves drag mode and restores the default cursor.
        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(grid)
        End If
    End Sub

    ''' <summary>
    ''' Outside drag mode the press is left to normal selection. Inside it, the selected bound
    ''' variables are offered as a copy drag.
    ''' </summary>
    Private Sub gridTecVars_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTecVars.MouseDown
        If Not _inDragMode Then Return
        gridTecVars.DoDragDrop(
            GetSelectedBoundRowItems(Of ModelTechnologyVariable)(gridTecVars, True), DragDropEffects.Copy)
    End Sub

#End Region

    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTecVars.MouseMove, gridRanges.MouseMove
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        ' Shared by both grids; the sender selects its tooltip dictionary from _propDescs.
        C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Caches information (name of attribute(s) by which the grid is to be sorted) to conduct resort
    ''' </summary>
    Private _toSortUndo As UndoableSort(Of ModelTechnologyVariable)

    ''' <summary>
    '''  Keep track of what sort value the user is attempting to perform
    ''' </summary>
    Private Sub gridTecVars_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecVars.BeforeSort
        ' Starts the undo record before the grid sorts, capturing the current order and a
        ' description such as Sort technology option list by "Baseline" (Ascending).
        Dim data As ISortable(Of ModelTechnologyVariable) = TryCast(gridTecVars.DataSource, ISortable(Of ModelTechnologyVariable))
        If data IsNot Nothing Then
            '// Cache info to a sort undoable
            _toSortUndo = New UndoableSort(Of ModelTechnologyVariable)(data,
                "Sort technology option list by """ & gridTecVars.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")
        End If
    End Sub

    ''' <summary>
    '''  Add the UndoSort Object thats been stored to the undo stack
    ''' </summary>
    Private Sub gridTecVars_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTecVars.AfterSort
        ' Completes the record started in BeforeSort with the comparer now in effect, then pushes
        ' it. When the source is not sortable, neither handler creates or pushes anything.
        Dim data As ISortable(Of ModelTechnologyVariable) = TryCast(gridTecVars.DataSource, ISortable(Of ModelTechnologyVariable))
        If data IsNot Nothing Then
            '// Finish information caching and add to current stack
            _toSortUndo.NewComparer = data.Comparer
            UndoStack.Push(_toSortUndo)
        End If
    End Sub


    ''' <summary>
    ''' When the list of outcomes is resorted, the ranges list by default should
    ''' be resorted by key order
    ''' </summary>
    ''' <param name="who">The underlying sortable list</param>
    ''' <param name="args">Any sort-related arguments</param>
    Private Sub tecVarList_SortApplied(ByVal who As ISortable(Of ModelTechnologyVariable), ByVal args As System.EventArgs)
        ' Called after the variable list is re-sorted. The range grid is rebound and the caption
        ' refreshed, because the selected row may now hold a different variable, and a full check
        ' is flagged.
        RebindRangesGrid()
        ManageRangePanelText()
        NeedsChecks = True
    End Sub

#Region "Context Menus"

    Private Sub cmsVars_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsVars.Opening
        ' Menu texts follow the selected count: 1 gives "Delete Variable", 3 gives "Delete
        ' Variables (3)", and 0 gives "Delete Variables (0)" with the item disabled.
        Dim len As Integer = SelectedRowCount(gridTecVars, False)

        '// Enable menu items as appropriate
        cmsItemDelVar.Enabled = (len > 0)
        cmsItemCopyVar.Enabled = (len > 0)
        cmsItemVarCopyClip.Enabled = (len > 0)
        cmsItemVarCopyWithHead.Enabled = (gridTecVars.Rows.Count > gridTecVars.Rows.Fixed)
        cmsItemVarCopyWithoutHead.Enabled = (gridTecVars.Rows.Count > gridTecVars.Rows.Fixed)
        ' Counts clipboard items stored under the "Archive" format, the same format
        ' cmsItemVarCopyClip_Click writes.
        Dim clipLen As Integer = ClipboardCount(Of ModelTechnologyVariable)("Archive", True)
        cmsItemVarPasteClip.Enabled = (clipLen > 0)

        '// Update the copy/delete item texts for the grid view
        cmsItemDelVar.Text = "Delete Variable"
        If (len <> 1) Then cmsItemDelVar.Text &= "s (" & len & ")"
        cmsItemCopyVar.Text = "Copy Variable"
        If (len <> 1) Then cmsItemCopyVar.Text &= "s (" & len & ")"
        cmsItemVarCopyClip.Text = "Copy Variable"
        If (len <> 1) Then cmsItemVarCopyClip.Text &= "s (" & len & ")"
        cmsItemVarCopyClip.Text &= " to Clipboard"
        cmsItemVarPasteClip.Text = "Paste Variable"
        If (clipLen <> 1) Then cmsItemVarPasteClip.Text &= "s (" & clipLen & ")"
        cmsItemVarPasteClip.Text &= " from Clipboard"

        ' Returns focus to the variable grid when its menu opens.
        gridTecVars.Focus()

        '// Update the add item text
        cmsItemAddVar.Text = "Add Variable"
        If (_numVar2Add <> 1) Then cmsItemAddVar.Text &= "s (" & _numVar2Add & ")"

        '// Update the show all message
        Dim selTecVar As ModelTechnologyVariable = GetSelectedTecVar()
        With cmsItemVarShowAllMessages
            ' Enabled only when one variable is selected and its test log has at least one
            ' message.
            .Enabled = selTecVar IsNot Nothing AndAlso Not MyModelDataTester.Test(selTecVar).IsEmpty
            .Text = "Show All"
            If (selTecVar IsNot Nothing) Then .Text &= " """ & selTecVar.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' The tester is created only when a variable is selected. AndAlso stops before tester.Test
    ''' when either selection is missing, so the Nothing tester is never used. The text reads, for
    ''' example, Show All "X1 @ &lt;short date&gt;" Messages.
    ''' </summary>
    Private Sub cmsVarRngs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsVarRngs.Opening
        Dim selTecVar As ModelTechnologyVariable = GetSelectedTecVar()
        Dim selDateRange As DateRange = GetSelectedDateRange()
        Dim tester As MyModelDataTester = Nothing
        If selTecVar IsNot Nothing Then tester = New MyModelDataTester(selTecVar)

        '// Update the show all message
        With cmsItemRngsShowAllMsgs
            .Enabled = (selTecVar IsNot Nothing AndAlso _
                selDateRange IsNot Nothing AndAlso Not tester.Test(selDateRange).IsEmpty())
            .Text = "Show All"
            If (selTecVar IsNot Nothing AndAlso selDateRange IsNot Nothing) Then _
                .Text &= " """ & selTecVar.StringID & " @ " & selDateRange.Lower.ToShortDateString() & """"
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000 and writes them to the ByRef target. "0", "5001" and
    ''' "abc" all cancel validation and leave the target unchanged, with the error reasons shown
    ''' instead.
    ''' </summary>
    Private Sub txt_Validating(ByVal sender As System.Windows.Forms.TextBox, ByVal e As System.ComponentModel.CancelEventArgs, ByRef toUpdate As Integer)
        Dim val As Integer = 0
        Dim success As Boolean = Integer.TryParse(sender.Text, val)
        e.Cancel = (Not success OrElse val < 1 OrElse val > 5000)

        If Not e.Cancel Then
            toUpdate = val
        Else
            DisplayAddCountFieldErrorReasons(val, success, 5000, Common.Application.GUI.frmBase.MMPropChangeCanceled)
        End If
    End Sub

    Private Sub cmsItemVarCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithHead.Click
        ' Copies the whole variable grid with all headers; the next handler copies the data only.
        CopyGridData(gridTecVars, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemVarCopyWithoutHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyWithoutHead.Click
        CopyGridData(gridTecVars, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Requires a single selected variable and lists every message from its shared test.
    ''' </summary>
    Private Sub cmsItemVarShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemVarShowAllMessages.Click
        Dim var As ModelTechnologyVariable = GetSelectedTecVar()
        If (var Is Nothing) Then Return
        MMShowAllMessages.HeaderText = _
            "The following are all reported messages of potential " & var.GetTypeAndIDString()
        MMShowAllMessages.Show(MyModelDataTester.Test(var))
    End Sub

    ''' <summary>
    ''' Requires a single selected variable and a single selected range; the range is tested with a
    ''' tester bound to that variable.
    ''' </summary>
    Private Sub cmsItemRngsShowAllMsgs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemRngsShowAllMsgs.Click
        Dim var As ModelTechnologyVariable = GetSelectedTecVar()
        If (var Is Nothing) Then Return
        Dim rng As DateRange = GetSelectedDateRange()
        If (rng Is Nothing) Then Return
        Dim tester As New MyModelDataTester(var)
        MMShowAllMessages.HeaderText = _
            "The following are all reported messages of range " & rng.ToString() & " for " & var.GetTypeAndIDString()
        MMShowAllMessages.Show(tester.Test(rng))
    End Sub

    Private Sub cmsItemRngsCopyWithoutHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemRngsCopyWithoutHead.Click
        ' The ranges grid offers the same data-only and with-headers copies as the variable grid.
        CopyGridData(gridRanges, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemRngsCopyWithHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemRngsCopyWithHead.Click
        CopyGridData(gridRanges, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemVarCopyClip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemVarCopyClip.Click
        ' Copies the selected bound variables to the clipboard under "Archive", the format
        ' cmsVars_Opening counts to enable pasting.
        CopyItemsToClipboard(Of ModelTechnologyVariable)(
            C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ModelTechnologyVariable)(gridTecVars, False), "Archive", Nothing, Nothing)
    End Sub
#End Region

#End Region

#End Region

#Region "Variable Data Properties"
    ''' <summary>
    ''' Filled once by the shared constructor and read in OnLoad as the ValueType combo list.
    ''' </summary>
    Private Shared VAL_TYPE_COMBO_STR As String
    ''' <summary>
    ''' Message managers are shared by every form instance.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
        Nothing, "", "", 250, True, False, "Deletion Failed")

    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
        Nothing, "", "", 250, True, False, "Addition Failed")

    ''' <summary>
    ''' Shared empty sources that the grids are rebound to when the model changes or the form
    ''' closes, so neither grid keeps model data.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TECH_VAR_SRC As New UIDObservableKeyedBindingList(Of ModelTechnologyVariable)
    Private Shared ReadOnly EMPTY_RANGE_SRC As New Common.Collections.List(Of DateRange)

    ''' <summary>
    ''' Tooltip texts keyed by column name, filled once in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly VARIABLE_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    Private Shared ReadOnly RANGE_PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)

    Protected Shared ReadOnly MMRemoveBadIdea As New Common.Logging.GUI.LogMessageManager(
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
        Nothing, "Confirm variable removal", "Are you sure you want to do this?",
        250, True, False, "Confirm Removal")

    ''' <summary>
    ''' Runs once before the class is first used. Each enum name is followed by "|"; an enum with
    ''' members A and B would give "A|B|".
    ''' </summary>
    Shared Sub New()
        Dim d As New Common.Collections.Dictionary(Of String, String)(5)
        d.Add("StringID", "The name of the technology variable.")
        d.Add("IsSelected", "Whether or not this technology variable is selected for inclusion in any solutions generated.")
        d.Add("Baseline", "The baseline value of the technology variable.")
        d.Add("ValueType", "The arithmetic of the technology variable.")
        d.Add("Precision", "The number of decimal places of interest for this variable.")
        d.Add("Notes", "Any user supplied notes associated with the technology option.")
        VARIABLE_PROP_DESCS = d

        Dim e As New Common.Collections.Dictionary(Of String, String)(3)
        e.Add("Date", "The date at which to assign variable limits.")
        e.Add("LowerValue", "The smallest value that this variable can take (inclusive).")
        e.Add("UpperValue", "The largest value that this variable can take (inclusive).")
        e.Add("UseProb", "The likelihood that this variable can have a non-zero value at the corresponding date.")
        e.Add("ImplProb", "The likelihood that this variable can go from a value of zero to a non-zero value at the corresponding date.")
        RANGE_PROP_DESCS = e

        For Each valType As Object In [Enum].GetValues(GetType(TechnologyVariable.ValueTypeEnum))
            VAL_TYPE_COMBO_STR &= valType.ToString() & "|"
        Next
    End Sub

#End Region

#Region "Data Entry/Display Properties/Methods"

    ''' <summary>
    ''' Shown in txtNumVar2Add and in the add menu text; starts at 1.
    ''' </summary>
    Private _numVar2Add As Integer = 1

    ''' <summary>
    ''' Set and cleared by the Ctrl key handlers and read by gridTecVars_MouseDown.
    ''' </summary>
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' Counts rows removed during a Delete-key batch; it is reset to zero when the batch is done.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

#End Region
    ''' <summary>
    ''' Three constructors fix what can be tested. A variable enables date-range tests against that
    ''' variable, a model alone leaves range tests empty, and the parameterless one passes Nothing
    ''' to the base.
    ''' </summary>
    Private Class MyModelDataTester
        Inherits ModelDataTester

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' The wizard check ignores the entry and manager and only checks that the model has
            ' technology options.
            Return Test(Me.Model)
        End Function

        ''' <summary>
        ''' The ID check is always recorded. The range checks form a chain that stops at the first
        ''' message for the structural checks and at the first error for the probability checks. For
        ''' example, if CheckHasRangeLimits adds only a warning, the manageability and all-limits
        ''' checks are skipped, but the three probability checks still run. Any range messages are
        ''' summarized into one entry at the most serious category.
        ''' </summary>
        Public Overloads Shared Function Test(tecVar As ModelTechnologyVariable) As Log
            Dim errLog As New Log

            errLog.AddEntry(tecVar.CheckStringID())
            ' Called with no log, so the log it returns starts the range chain.
            Dim rngLog As Log = tecVar.CheckHasRangeLimits(errLog:=Nothing)
            If rngLog.IsEmpty() Then tecVar.CheckManageableAtAllTimes(rngLog)
            If rngLog.IsEmpty() Then tecVar.CheckAllRangeLimits(rngLog)
            If Not rngLog.HasErrors() Then tecVar.CheckImplementabilityProbabilities(rngLog)
            If Not rngLog.HasErrors() Then tecVar.CheckUsabilityProbabilities(rngLog)
            If Not rngLog.HasErrors() Then tecVar.CheckProbabilityRelationships(rngLog)
            If (Not rngLog.IsEmpty()) Then _
                errLog.AddEntry(rngLog.MostSeriousEntryCategory,
                                "Ranges of " & tecVar.GetTypeAndIDString() & " require attention.", Nothing)

            Return errLog
        End Function

        ''' <summary>
        ''' Returns an empty log when no variable is bound. Otherwise the range's limits and the
        ''' probability relationship at its lower date are checked.
        ''' </summary>
        Public Overloads Function Test(ByVal dr As DateRange) As Log
            Dim errLog As New Log
            If _tecVar Is Nothing Then Return errLog
            _tecVar.CheckHasRangeLimits(dr, errLog)
            _tecVar.CheckRangeLimits(dr, errLog)
            _tecVar.CheckProbabilityRelationship(dr.Lower, errLog)
            Return errLog
        End Function

        Public Overloads Shared Function Test(m As Model) As Log
            ' Reports only whether the model has technology options.
            Return m.CheckHasTechnologyOptions(Nothing)
        End Function

        Private _tecVar As ModelTechnologyVariable
        Public Sub New(ByVal tecVar As ModelTechnologyVariable)
            ' The model is taken from the variable, so tecVar must not be Nothing.
            MyBase.New(tecVar.Model)
            _tecVar = tecVar
        End Sub

        Public Sub New(m As Model)
            MyBase.New(m)
            _tecVar = Nothing
        End Sub

        ''' <summary>
        ''' _tecVar stays at its default Nothing, so range tests return empty logs.
        ''' </summary>
        Public Sub New()
            MyBase.New(Nothing)
        End Sub

    End Class

#Region "Grid Flex"

    Private Sub gridRanges_GetUnboundValue(sender As Object, args As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridRanges.GetUnboundValue
        ' Grid rows include the fixed header rows. With one fixed row, grid row 3 maps to item 2
        ' of the range list.
        Dim dr As DateRange = GetRangeGridDataSource()(args.Row - gridRanges.Rows.Fixed)
        ' The Date column always shows the range's lower date. The other columns are filled only
        ' when exactly one variable is selected and otherwise stay blank.
        If args.Col = gridRanges.Cols("Date").Index Then
            args.Value = dr.Lower
        Else
            Dim tecVar As ModelTechnologyVariable = GetSelectedTecVar()

            If tecVar IsNot Nothing Then
                With gridRanges.Cols
                    If args.Col = .Item("UseProb").Index Then
                        args.Value = tecVar.UsabilityProbability(dr.Lower)
                    ElseIf args.Col = .Item("ImplProb").Index Then
                        args.Value = tecVar.ImplementabilityProbability(dr.Lower)
                    Else
                        ' A range with no limits set returns Nothing, which leaves both value
                        ' cells blank.
                        Dim rng As Common.Tuples.Tuple(Of Double, Double) = tecVar.Range(dr)
                        If rng IsNot Nothing Then
                            If args.Col = .Item("LowerValue").Index Then
                                args.Value = rng.First
                            ElseIf args.Col = .Item("UpperValue").Index Then
                                args.Value = rng.Second
                            End If
                        End If
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits are written straight to the selected variable. Probabilities are keyed by the range's
    ''' lower date and limits by the range itself, and edits to the Date column are not stored.
    ''' </summary>
    Private Sub gridRanges_SetUnboundValue(sender As Object, args As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridRanges.SetUnboundValue
        Dim dr As DateRange = GetRangeGridDataSource()(args.Row - gridRanges.Rows.Fixed)
        If dr IsNot Nothing Then
            Dim tecVar As ModelTechnologyVariable = GetSelectedTecVar()
            If tecVar IsNot Nothing Then
                Dim rng As Common.Tuples.Tuple(Of Double, Double) = tecVar.Range(dr)

                ' A range without limits starts from (0, 0), so each edit keeps the other bound.
                ' For example, typing 5 into LowerValue on an empty range stores (5, 0).
                If rng Is Nothing Then rng = New Common.Tuples.Tuple(Of Double, Double)(0, 0)
                With gridRanges.Cols
                    If args.Col = .Item("LowerValue").Index Then
                        tecVar.Range(dr) = New Common.Tuples.Tuple(Of Double, Double)(CDbl(args.Value), rng.Second)
                    ElseIf args.Col = .Item("UpperValue").Index Then
                        tecVar.Range(dr) = New Common.Tuples.Tuple(Of Double, Double)(rng.First, CDbl(args.Value))
                    ElseIf args.Col = .Item("UseProb").Index Then
                        tecVar.UsabilityProbability(dr.Lower) = CDbl(args.Value)
                    ElseIf args.Col = .Item("ImplProb").Index Then
                        tecVar.ImplementabilityProbability(dr.Lower) = CDbl(args.Value)
                    End If
                End With
            End If
        End If
    End Sub

#End Region

End Class
