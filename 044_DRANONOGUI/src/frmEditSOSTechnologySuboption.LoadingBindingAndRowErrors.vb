' This partial class sets up the technology-suboption editor's grids when the form loads, tears
' their bindings down when it closes, and turns per-row validity logs into error icons on the
' tabs. OnLoad styles and formats the constraint-effect, equation-modification and probability
' grids, binds them, and only then calls SetSuboption. OnFormClosed undoes that work in a set
' order before it clears mySuboption and myOption. The row accessors map a grid row to its bound
' item through GetBoundRowItem, and the check and style refreshers walk every non-fixed row of
' their grid. The shared state is mySuboption, mySOS, the two custom cell styles, _propDescs and
' _numEqMod2Add.
Imports DC = DRANONO.GUI.Controls
Imports System.Linq
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart

Imports Common
Imports Common.Collections
Imports Common.Data
Imports Common.Databinding
Imports Common.Entities
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.Util
Imports Common.Math
Imports Common.Serialization

Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Application
Imports Common.Application.GUI
Imports Common.Math.GUI
Imports Common.Units

Imports DRANONO.GUI.Controls

Partial Public Class frmEditSOSTechnologySuboption
    Inherits TMOSOSForm

    ''' <summary>
    ''' The base load runs first, and every grid is styled and bound before SetSuboption at the end,
    ''' so the suboption is applied to fully built grids.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' HACK: Need to change these to new style...
        DefaultInitializeGrid(gridFuncEqMods, True, True)
        ' The three constraint-effect grids share one initialization and differ from
        ' gridFuncEqMods only in the last flag.
        DefaultInitializeGrid(gridConImplEffs, True, False)
        DefaultInitializeGrid(gridConSustEffs, True, False)
        DefaultInitializeGrid(gridConSalvEffs, True, False)

        ' A cell-button click in the equation-modification grid goes to the shared notes-editing
        ' handler.
        AddHandler gridFuncEqMods.CellButtonClick, New RowColEventHandler(AddressOf UtilFuncs.grid_CellButtonClick_EditNotes)


        ' The Disabled style is created in gridConSustEffs' style collection. Its format always
        ' shows three decimals and at most nine, so 1.5 shows as 1.500 and 0.1234567891 as
        ' 0.123456789.
        _disabledStyle = gridConSustEffs.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray
        _disabledStyle.Format = "0.000######"
        ' The ReadOnly style is registered on gridFuncEqMods, so it belongs to that grid's style
        ' collection.
        _readOnlyStyle = gridFuncEqMods.Styles.Add("ReadOnly")
        _readOnlyStyle.BackColor = Color.LightGray


        ' Merging on header row 0 lets adjacent header cells with the same text show as one cell.
        gridConImplEffs.Rows(0).AllowMerging = True
        gridConSustEffs.Rows(0).AllowMerging = True
        gridConSalvEffs.Rows(0).AllowMerging = True

        Dim colImpl As Column
        ' Each effects grid's DateNoBind column takes the fixed-cell look and a
        ' month/day/four-digit-year format.
        colImpl = gridConImplEffs.Cols("DateNoBind")
        colImpl.Style = gridConImplEffs.Styles.Fixed
        colImpl.Format = "MM/dd/yyyy"

        Dim colSust As Column
        colSust = gridConSustEffs.Cols("DateNoBind")
        colSust.Style = gridConSustEffs.Styles.Fixed
        colSust.Format = "MM/dd/yyyy"

        Dim colSalv As Column
        colSalv = gridConSalvEffs.Cols("DateNoBind")
        colSalv.Style = gridConSalvEffs.Styles.Fixed
        colSalv.Format = "MM/dd/yyyy"

        gridFuncEqMods.Cols("Notes").Style = gridFuncEqMods.Styles("NotesStyle")

        ' _propDescs keys each grid to the property-description table for the items it shows.
        _propDescs(gridCons) = CON_PROP_DESCRIPTIONS
        _propDescs(gridRess) = RES_PROP_DESCRIPTIONS
        _propDescs(gridFuncs) = FUNC_PROP_DESCRIPTIONS
        _propDescs(gridFuncEqMods) = EQ_MOD_PROP_DESCRIPTIONS

        ' grids (for LHS cell's that are selectable)
        RebindGrid(gridCons, SystemOfSystems.EffectedConstraints, Nothing, AddressOf conList_SortApplied)

        ' create probability grid
        Dim probabilities As New UIDObservableKeyedBindingList(Of BasicUniquelyIdentified)
        ' The two placeholder items give gridProbs its two data rows under the fixed header row.
        probabilities.Add(New BasicUniquelyIdentified())
        probabilities.Add(New BasicUniquelyIdentified())
        gridProbs.DataSource = probabilities

        Dim pg As C1.Win.C1FlexGrid.C1FlexGrid = gridProbs
        ' Row 0 holds dates in short-date form. Rows 1 and 2, Use and Implementation, hold doubles
        ' shown as 0.0##, so 0.5 shows as 0.5, 2 as 2.0 and 0.12345 as 0.123.
        pg.Rows(0).DataType = GetType(Date)
        pg.Rows(0).Format = "d"
        pg.Rows(0).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        pg.Rows(1).DataType = GetType(Double)
        pg.Rows(1).Format = "0.0##"
        pg.Rows(1).Caption = "Use"
        pg.Rows(1).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
        pg.Rows(2).DataType = GetType(Double)
        pg.Rows(2).Format = "0.0##"
        pg.Rows(2).Caption = "Implementation"
        pg.Rows(2).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter


        ' The box starts from the current add count, and Escape restores the same value.
        txtNumEqMod2Add.Text = _numEqMod2Add.ToString()

        ' Set term list
        Dim termList As String = String.Empty
        ' Every OperationType name is joined with a pipe after each one, so names A and B give
        ' "A|B|", the combo-list format for the Operation column.
        For Each opVal As Object In [Enum].GetValues(GetType(EquationModification.OperationType))
            termList = termList & opVal.ToString() & "|"
        Next
        gridFuncEqMods.Cols("Operation").ComboList = termList

        Me.RefreshFunctionDataMap()

        InstallErrorIcons(Me.ilErrors)

        gridCons.Cols("Units").Style.BackColor = Color.LightGray

        RegisterGridForTrimOnPaste(gridProbs)
        RegisterGridForTrimOnPaste(gridConImplEffs)
        RegisterGridForTrimOnPaste(gridConSustEffs)
        RegisterGridForTrimOnPaste(gridConSalvEffs)
        RegisterGridForTrimOnPaste(gridFuncs, "MOPMult")
        RegisterGridForTrimOnPaste(gridFuncEqMods, "Quantity")

        ' Probability columns are rebuilt before the effects grids are bound.
        Me.RebuildProbColumns()

        ' Each effects grid is bound to its timeframe dates first, then its rows are rebuilt, and
        ' only then is cell (1,0) labeled "Implementation Date".
        RebindConImplEffectsGrid()
        RebindConSalvEffectsGrid()
        RebindConSustEffectsGrid()

        RebuildConImplEffectsRows()
        RebuildConSalvEffectsRows()
        RebuildConSustEffectsRows()

        Me.gridConSalvEffs(1, 0) = "Implementation Date"
        Me.gridConSustEffs(1, 0) = "Implementation Date"
        Me.gridConImplEffs(1, 0) = "Implementation Date"


        ' The suboption is applied only after all grid binding and styling is done.
        SetSuboption(mySuboption)

        ' Register for validation on text boxes
        AddHandler txtName.KeyUp, New KeyEventHandler(AddressOf boundTextBox_KeyUp_EscapeRevert)
        ' The name box gets an Escape-revert handler on key-up and a revert handler after
        ' validation.
        AddHandler txtName.Validated, New EventHandler(AddressOf boundTextBox_Validated_Revert)
    End Sub

    ''' <summary>
    ''' Listeners are removed first, then each grid is unbound, then the binding sources are reset,
    ''' and the fields are cleared last, before the base close.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        RemoveSuboptionListeners(mySuboption)

        RemoveAllEqModListeners()

        'release contents of each grid to avoid dispose problems from C1
        RebindGrid(Of SOSFunction)(gridFuncs, Nothing, Nothing, AddressOf funcList_SortApplied)
        RebindGrid(Of SOSConstraint)(gridCons, Nothing, Nothing, AddressOf conList_SortApplied)
        RebindGrid(Of SOSResource)(gridRess, Nothing, Nothing, AddressOf resList_SortApplied)
        UnbindEqModsGrid()

        'gridProbs must be cleared before SOSTechnologyOptionBindingSource as it contains a binding source that is a child of the Option
        gridProbs.DataSource = Nothing
        ' Setting a BindingSource's DataSource to a Type keeps its schema but drops the bound
        ' instance.
        SOSTechnologyOptionBindingSource.DataSource = GetType(SOSTechnologyOption)
        SOSTechnologySuboptionBindingSource.DataSource = GetType(SOSTechnologySuboption) 'removes subopt

        ' Once these are Nothing, AxisBoundsChanged returns False, while StartDate, EndDate and
        ' GetTimeframeProvider would throw.
        myOption = Nothing
        mySuboption = Nothing

        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Infrastructure method used by most forms to compute the correct 
    ''' .chm help file for the form
    ''' </summary>
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "SOSTechnologySuboptionsInput.html"
        End Get
    End Property

    ''' <summary>
    ''' The start date comes from the outer time provider, but EndDate reads the inner provider.
    ''' </summary>
    Protected ReadOnly Property StartDate As Date
        Get
            Return Me.mySuboption.OuterTimeProvider.StartDate
        End Get
    End Property

    Protected ReadOnly Property EndDate As Date
        Get
            Return Me.mySuboption.InnerTimeProvider.EndDate
        End Get
    End Property

    ''' <summary>
    ''' The time axis is rearranged only when the chart's Y-axis bounds differ from the last
    ''' recorded ones.
    ''' </summary>
    Private Sub gntResMods_ChartChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gntResMods.ChartChanged
        If Me.AxisBoundsChanged Then
            DefaultArrangeTimeAxis(gntResMods, mySOS)
        End If
    End Sub

    ''' <summary>
    ''' The axis Min and Max are OLE Automation day numbers, so they are converted with FromOADate
    ''' before being compared with _lastAxMin and _lastAxMax. It returns False while no suboption is
    ''' loaded.
    ''' </summary>
    Private ReadOnly Property AxisBoundsChanged As Boolean
        Get
            If mySuboption Is Nothing Then
                Return False
            End If

            Dim yAx As Axis = gntResMods.ChartArea.AxisY
            Dim minDiff As Boolean = Not DateTime.FromOADate(yAx.Min).Equals(_lastAxMin)

            If minDiff Then
                Return True
            Else
                ' The maximum is compared only when the minimum matched.
                Dim maxDiff As Boolean = Not DateTime.FromOADate(yAx.Max).Equals(_lastAxMax)
                Return (minDiff OrElse maxDiff)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The Cutset column's data map is set for the row's equation modification. An empty dictionary
    ''' is replaced by Nothing, and a row with no modification leaves the map unchanged.
    ''' </summary>
    Private Sub RefreshCutsetDataMap(ByVal ofRow As Integer)
        Dim eqMod As EquationModification = GetEqMod(ofRow)
        If eqMod Is Nothing Then
            'Presented a null mod, case 3824 doesn't like returning nothing
            Return
        End If

        ' The keys are ordered by StringIdentifiedComparer, so the dropdown follows string-ID
        ' order.
        Dim cutsets As New SortedDictionary(Of Cutset, String)(StringIdentifiedComparer(Of Cutset).INSTANCE)

        If cutsets.Count > 0 Then
            gridFuncEqMods.Cols("Cutset").DataMap = cutsets
        Else
            gridFuncEqMods.Cols("Cutset").DataMap = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The EquationTermNoBind combo list is rebuilt for one row. ComboList belongs to the whole
    ''' column, so it reflects only the row last passed in.
    ''' </summary>
    Private Sub RefreshEquationTermComboList(ByVal ofRow As Integer)
        Dim eqMod As EquationModification = GetEqMod(ofRow)
        If eqMod Is Nothing Then
            'Presented a null mod, case 3824 doesn't like returning nothing
            Return
        End If

        Dim column As Column = gridFuncEqMods.Cols("EquationTermNoBind")

        Dim f As [Function] = eqMod.Function
        Dim c As Cutset = eqMod.Cutset

        ' With no function or no cutset, the list is emptied, so nothing can be picked.
        If f Is Nothing OrElse c Is Nothing Then
            column.ComboList = String.Empty
            Return
        End If

        If TypeOf c Is SimpleCutset Then
            'All possible terms present
            Dim simpleC As SimpleCutset = DirectCast(c, SimpleCutset)
            If simpleC.Term Is Nothing Then
                column.ComboList = String.Empty
                Return
            End If
            ' A simple cutset offers only its own term plus "<None>". A simple cutset with no term
            ' gets an empty list.
            column.ComboList = simpleC.Term.StringID & "|" & "<None>"
        Else
            'Complex, don't bother.
            Dim cbSelectOutput As New System.Text.StringBuilder()

            ' The list is sized up front for the echelons and the models together.
            Dim termList As New List(Of String)(mySOS.Subechelons.Count + mySOS.OwnedModels.Count)
            For Each ech As Echelon In mySOS.Subechelons
                termList.Add(ech.StringID)
            Next
            termList.Sort()

            Dim modelList As New List(Of String)(mySOS.OwnedModels.Count)
            For Each mdl As Model In mySOS.OwnedModels
                modelList.Add(mdl.StringID)
            Next
            modelList.Sort()

            ' Inserting at Count appends the sorted models after the sorted echelons. Echelons B
            ' and A with model Z give "A|B|Z|<None>".
            termList.InsertRange(termList.Count, modelList)

            For Each s As String In termList
                cbSelectOutput.Append(s).Append("|"c)
            Next

            cbSelectOutput.Append("<None>")
            column.ComboList = cbSelectOutput.ToString()

        End If
    End Sub

    ''' <summary>
    ''' The Function column's data map is a dictionary of SOSFunction keys in string-ID order.
    ''' </summary>
    Private Sub RefreshFunctionDataMap()
        'NOTE: This should probably be moved elsewhere if possible...
        Dim funcs As New SortedDictionary(Of SOSFunction, String)(StringIdentifiedComparer(Of SOSFunction).INSTANCE)
        Dim c As Column = gridFuncEqMods.Cols("Function")
        c.DataMap = funcs
    End Sub

    Private Function GetProbabilityColumn(ByVal ofDate As Date) As Integer
        ' The column is the number of time intervals from the SOS start to ofDate, offset by the
        ' fixed columns. For example, 3 intervals with 1 fixed column gives column 4.
        Return mySOS.NumTimeIntervals(mySOS.StartDate, ofDate, True) + gridProbs.Cols.Fixed
    End Function


    ''' <summary>
    ''' This method handles the Notes button press for the suboption
    ''' </summary>
    Private Sub btnNotes_Click(sender As System.Object, e As EventArgs) Handles btnNotes.Click
        ' The suboption is edited as an IEntity through the shared notes editor.
        EditNotes(DirectCast(mySuboption, IEntity), False)
    End Sub

    Private Sub txtNumEqMod2Add_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtNumEqMod2Add.KeyPress
        ' Enter runs the same validation directly, because Validating would not fire without a
        ' focus change, and it adds only if that passes. Marking the key handled stops the text
        ' box from beeping.
        If e.KeyChar = ControlChars.Cr Then
            Dim cancelArgs As New System.ComponentModel.CancelEventArgs()
            txtNumEqMod2Add_Validating(sender, cancelArgs)
            If Not cancelArgs.Cancel Then
                btnAddEqMod_Click(sender, e)
            End If
            e.Handled = True
        ElseIf e.KeyChar = ChrW(27) Then
            txtNumEqMod2Add.Text = _numEqMod2Add.ToString()
        End If
    End Sub

    Private Sub txtNumEqMod2Add_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNumEqMod2Add.Validating
        Dim count As Integer = 0
        Dim success As Boolean = Integer.TryParse(txtNumEqMod2Add.Text, count)
        ' Only whole numbers from 1 to 5000 inclusive pass. "abc" fails to parse and leaves count
        ' at 0, and "0" and "5001" are out of range.
        e.Cancel = (Not success) OrElse (count < 1) OrElse (count > 5000)

        If Not e.Cancel Then
            _numEqMod2Add = count
        Else
            ' On rejection _numEqMod2Add keeps its previous value, and the reasons are reported
            ' from the parsed count, the parse result and the 5000 limit.
            DisplayAddCountFieldErrorReasons(count, success, 5000, MMPropChangeCanceled)
        End If
    End Sub

    Private Sub AddAllEqModListeners()
        Dim subopt As SOSTechnologySuboption = mySuboption
        If subopt Is Nothing Then
            Exit Sub
        End If
    End Sub

    Private Sub RemoveAllEqModListeners()
        Dim subopt As SOSTechnologySuboption = mySuboption
        If subopt Is Nothing Then
            Exit Sub
        End If
    End Sub

    Private Sub eqMod_ChangedProp_ForCellStyles(Of VT)(who As EquationModification, args As Common.Events.ModifiedValueWithUndoEventArgs(Of VT))
    End Sub


#Region "Constraint Grids"

    ''' <summary>
    ''' The grid is bound to the suboption's timeframe dates, and the rows from Rows.Fixed onward
    ''' are captioned with one date each in order. With one fixed row, the third date labels row 3,
    ''' so binding must yield a row per date.
    ''' </summary>
    Private Sub RebindConImplEffectsGrid()
        Dim timeframe As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe()
        RebindGrid(gridConImplEffs, New KeyIsValueObservableKeyedBindingList(Of Date)(timeframe, 0, SortType.Default), Nothing, Nothing)
        Dim colIndex As Integer = gridConImplEffs.Rows.Fixed
        For Each dt As Date In timeframe
            gridConImplEffs.Rows(colIndex).Caption = dt.ToShortDateString()
            colIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' This follows the same date binding and row captioning as the implementation-effects grid,
    ''' applied to the sustainment grid.
    ''' </summary>
    Private Sub RebindConSustEffectsGrid()
        Dim timeframe As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe()
        RebindGrid(gridConSustEffs, New KeyIsValueObservableKeyedBindingList(Of Date)(timeframe, 0, SortType.Default), Nothing, Nothing)
        Dim colIndex As Integer = gridConSustEffs.Rows.Fixed
        For Each dt As Date In timeframe
            gridConSustEffs.Rows(colIndex).Caption = dt.ToShortDateString()
            colIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' This follows the same date binding and row captioning, applied to the salvage grid.
    ''' </summary>
    Private Sub RebindConSalvEffectsGrid()
        Dim timeframe As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe()
        RebindGrid(gridConSalvEffs, New KeyIsValueObservableKeyedBindingList(Of Date)(timeframe, 0, SortType.Default), Nothing, Nothing)
        Dim colIndex As Integer = gridConSalvEffs.Rows.Fixed
        For Each dt As Date In timeframe
            gridConSalvEffs.Rows(colIndex).Caption = dt.ToShortDateString()
            colIndex += 1
        Next
    End Sub

    Private Sub UnbindEqModsGrid()
    End Sub

    Private Sub RebindEqModsGrid()
    End Sub


#End Region

#Region "Error Indicators"
    ''' <summary>tests the catalog entry then updates the indicators and tooltips</summary>
    Private Function UpdateConGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        ' A fresh tester bound to the current suboption checks each constraint row. The tab icon
        ' is -1, meaning no image, for an empty log, or otherwise the most serious category found.
        ' The returned log is errLog merged with these row results.
        Dim dataTester As Func(Of Constraint, Log) = AddressOf New MySOSDataTester(mySuboption).Test
        Dim validityLog As Log = UpdateRowErrors(Of Constraint)(gridCons, dataTester, True, False)
        cdtpConEffs.ImageIndex = If(validityLog.IsEmpty, -1, validityLog.MostSeriousEntryCategory)
        Return ValidateLog(errLog).Merge(validityLog)
    End Function

    ''' <summary>tests the catalog entry then updates the indicators and tooltips</summary>
    Private Function UpdateResourceGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        ' Resource rows are tested the same way, and the result drives the resource-effects tab
        ' icon.
        Dim dataTester As Func(Of Resource, Log) = AddressOf New MySOSDataTester(mySuboption).Test
        Dim validityLog As Log = UpdateRowErrors(Of Resource)(gridRess, dataTester, True, False)
        cdtpResEffs.ImageIndex = If(validityLog.IsEmpty, -1, validityLog.MostSeriousEntryCategory)
        Return ValidateLog(errLog).Merge(validityLog)
    End Function

    ''' <summary>tests the catalog entry then updates the indicators and tooltips</summary>
    Private Function UpdateEqModGridRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Dim dataTester As Func(Of EquationModification, Log) = AddressOf New MySOSDataTester(mySuboption).Test
        Dim validityLog As Log = UpdateRowErrors(Of EquationModification)(gridFuncEqMods, dataTester, True, False)
        tpEqMods.ImageIndex = If(validityLog.IsEmpty, -1, validityLog.MostSeriousEntryCategory)
        ' Equation-modification errors are shown on both the modifications tab and the
        ' function-effects tab.
        cdtpFuncEffs.ImageIndex = tpEqMods.ImageIndex

        Return ValidateLog(errLog).Merge(validityLog)
    End Function

    Private Function GetTimeframeProvider() As ITimeframeProvider
        ' This is the same outer provider that supplies StartDate.
        Return Me.mySuboption.OuterTimeProvider
    End Function

#End Region ' EBN


#Region " Grid Data Infrastructure "
#Region "Constraint Grid"

    ''' <summary>
    ''' Retrieves the SOSConstraint bound to the specified row of the constraints grid
    ''' </summary>
    ''' <param name="ofRow">The row of the constraint grid from which to
    ''' retrieve the bound constraint</param>
    ''' <returns>The SOSConstraint bound to the specified row of the constraints grid, or Nothing if the specified row is invalid</returns>
    Private Function GetCon(ByVal ofRow As Integer) As SOSConstraint
        ' The doc comment says an invalid row yields Nothing instead of throwing, so callers check
        ' for Nothing.
        Return GetBoundRowItem(Of SOSConstraint)(gridCons, ofRow)
    End Function

    ''' <summary>
    ''' Retrieves the Current SOSConstraint in the gridCons grid
    ''' </summary>
    Private Function GetSelectedConstraint() As SOSConstraint
        ' RowSel is the grid's selection row, so the result follows the current selection.
        Return GetCon(gridCons.RowSel)
    End Function

#End Region ' Constraint Grid

#Region "Resource Grid"

    ''' <summary>
    ''' Retrieves the SOSResource bound to the specified row of the resources grid
    ''' </summary>
    ''' <param name="ofRow">The row of the resources grid from which to
    ''' retrieve the bound resource</param>
    ''' <returns>The SOSResource bound to the specified row of the resources grid, or Nothing if the specified row is invalid</returns>
    Private Function GetRes(ByVal ofRow As Integer) As SOSResource
        Return GetBoundRowItem(Of SOSResource)(gridRess, ofRow)
    End Function

    ''' <summary>
    ''' Retrieves the Current SOSResource in the gridRess grid
    ''' </summary>
    Private Function GetSelectedResource() As SOSResource
        Return GetRes(gridRess.RowSel)
    End Function

#End Region ' Resource Grid 


#Region "Modification Function Grid"

    ''' <summary>
    ''' Retrieves the SOSFunction bound to the specified row of the modification functions grid
    ''' </summary>
    ''' <param name="ofRow">The row of the modification functions grid from which to
    ''' retrieve the bound mod function</param>
    ''' <returns>The SOSFunction bound to the specified row of the modification functions grid, or Nothing if the specified row is invalid</returns>
    Private Function GetFunc(ByVal ofRow As Integer) As SOSFunction
        Return GetBoundRowItem(Of SOSFunction)(gridFuncs, ofRow)
    End Function

    Private Function GetSelectedSOSFunction() As SOSFunction
        Return GetFunc(gridFuncs.RowSel)
    End Function

    Private Sub UpdateModFuncEffectCellStyle(ByVal ofRow As Integer)
        'Not sure what effects want displayed to the user as the effect name may change based on other factors....
    End Sub

    Private Sub UpdateAllModFuncEffectCellStyles()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = gridFuncs
        ' The loop covers only data rows, from the first non-fixed row to the last, and does
        ' nothing when the grid has no data rows.
        For rowIndex As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            UpdateModFuncEffectCellStyle(rowIndex)
        Next rowIndex
    End Sub


    Private Function UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The suboption's string-ID check is shown as an icon right of the name box and also added
        ' to the returned log.
        errLog.AddEntry(SetError(txtName, mySuboption.CheckStringID(), ErrorIconAlignment.MiddleRight))
        Return errLog
    End Function

#End Region ' MOD grid related/Effects grid related

#End Region ' EBN

#Region "Check Methods"


    Private Sub UpdateFunctionChecks()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = gridFuncs
        ' Every non-fixed function row is refreshed in turn.
        For rowIndex As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            UpdateFunctionCheck(rowIndex)
        Next rowIndex
    End Sub

    Private Sub UpdateFunctionCheck(ByVal ofRow As Integer)


    End Sub


    Private Sub UpdateConstraintChecks()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = gridCons
        ' Every non-fixed constraint row gets its check state refreshed.
        For rowIndex As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            UpdateConstraintCheck(rowIndex)
        Next rowIndex
    End Sub

    Private Sub UpdateConstraintCheck(ByVal ofRow As Integer)
        Dim con As SOSConstraint = GetCon(ofRow)
        If con IsNot Nothing Then
            ' The StringID cell is checked when the suboption affects that constraint and
            ' unchecked otherwise. Rows with no bound constraint keep their current state.
            Dim iValue As CheckEnum = If(mySuboption.EffectsConstraint(con), CheckEnum.Checked, CheckEnum.Unchecked)
            gridCons.SetCellCheck(ofRow, gridCons.Cols("StringID").Index, iValue)
        End If
    End Sub

    Private Sub UpdateResourceChecks()
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = gridRess
        ' Every non-fixed resource row is visited for its check refresh.
        For rowIndex As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            UpdateResourceCheck(rowIndex)
        Next rowIndex
    End Sub

    Private Sub UpdateResourceCheck(ByVal ofRow As Integer)

    End Sub
#End Region ' Check methods

End Class
