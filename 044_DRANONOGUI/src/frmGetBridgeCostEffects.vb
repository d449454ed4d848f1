' Shows an editable matrix of sustainment cost modifiers for the bridge-buy suboptions and
' supplies the data tester for this step. The left grid lists the suboptions generated by the
' bridge suboption manager. The right grid has one row per implementation date and one column per
' sustainment date, and its cell values are read from and written to the selected suboption's
' cost-constraint effects through the unbound-value events. Cell colours and edit permission
' depend on the unsupportability date and the selected suboption's bridge length. Manager and
' suboption events rebuild the grids, push undo packs and set the NeedsChecks flags.
Imports DRANONO.Controls
Imports C1.Win.C1FlexGrid

Imports Common
Imports Common.Logging
Imports Common.Application.Data
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Events
Imports Common.Undoing
Imports Common.Util
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Databinding
Imports DRANONO.EffectEstimation
Imports Common.Application.GUI.frmBase

Partial Public Class frmGetBridgeCostEffects
    Inherits TMOBridgeBuyForm

#Region " Static Classes, Properties and Methods "

    ''' <summary>
    ''' Tester handed to the base form. Every entry test goes to the shared Test, which passes only
    ''' the optional log to ValidateLog and does not consult the manager.
    ''' </summary>
    Private Class MyBridgeBuyDataTester : Inherits BridgeBuyDataTester
        Public Sub New(ByVal mgr As BridgeSuboptionManager)
            MyBase.New(mgr)
        End Sub
        Public Overrides Function TestEntry(ByVal entry As Wizard.GUI.WizardTreeEntry, ByVal mgr As Wizard.GUI.WizardTreeManager) As Log
            Return Test(Me.BridgeSuboptionManager)
        End Function
        Public Shared Function Test(ByVal mgr As BridgeSuboptionManager, Optional ByVal errLog As Log = Nothing) As Log
            Return ValidateLog(errLog)
        End Function
        Public Function Test(ByVal subOpt As TechnologySuboption) As Log
            Return New Log()
        End Function
    End Class

    ''' <summary>
    ''' Shared factory, so a tester can be built without creating a form. GetBridgeBuyDataTester
    ''' routes the base class here.
    ''' </summary>
    Public Shared Function CreateBridgeBuyDataTester(ByVal manager As BridgeSuboptionManager) As BridgeBuyDataTester
        Return New MyBridgeBuyDataTester(manager)
    End Function

#End Region

#Region " Construction and Destruction "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Hands the manager, parent form and utilities to the base form before the designer builds the
    ''' controls.
    ''' </summary>
    Public Sub New(ByVal generator As BridgeSuboptionManager, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(generator, parent, utils)
        InitializeComponent()
    End Sub

#End Region

#Region " Overrides "

    Public Overrides Function GetBridgeBuyDataTester(ByVal manager As BridgeSuboptionManager) As BridgeBuyDataTester
        Return CreateBridgeBuyDataTester(manager)
    End Function

    ''' <summary>
    ''' The row date list must be bound before the columns are rebuilt, because
    ''' RebuildConSustEffectsRows reads the grid's data source and does nothing while it is empty.
    ''' The suboption list is bound last, and the matrix is enabled only if exactly one suboption
    ''' row ends up selected.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        AddHandler gridSubopts.GridChanged, AddressOf ManageRowIndices

        labInstructions.Text = _
            "The additional cost for bridge-buying should be added to the sustainment cost " & _
            "in the time between implementation and unsupportability.  The white cells in " & _
            "the grid below indicate those periods.  An exception might be if you will " & _
            "amortize the cost over the years beyond unsupportability in which case you can " & _
            "alter the values in the subsequent cells." & _
            "<BR><BR>" & _
            "The yellow cells indicate the years of use beyond the date of unsupportability " & _
            "made possible by the bridge buy.  The purple cells indicate the years beyond " & _
            "the end of use.  Finally, the red cells indicate the years beyond which " & _
            "implementation is not possible." & _
            "<BR><BR>" & _
            "Visit each technology suboption in the grid on the left and modify the " & _
            "sustainment cost as you see fit for the years provided."

        ' The styles are created once per form on the matrix grid. ColorAllCells picks one of them
        ' per cell, and Nothing falls back to the default white style.
        _disabledStyle = gridConSustEffs.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray
        _unsupportableStyle = gridConSustEffs.Styles.Add("Unsupportable")
        _unsupportableStyle.BackColor = Color.LightYellow
        _noImplStyle = gridConSustEffs.Styles.Add("NoImpl")
        ' An alpha of 30 blends the red and purple faintly over the cell background rather than
        ' filling it.
        _noImplStyle.BackColor = Color.FromArgb(30, 255, 0, 0)
        _pastUseStyle = gridConSustEffs.Styles.Add("PastUse")
        _pastUseStyle.BackColor = Color.FromArgb(30, Color.Purple)

        gridConSustEffs.Cols("Date").Style.BackColor = Color.LightGray
        ' Row 0 holds the same "Sustainment Effects" text in every date column, so merging turns
        ' it into one spanning header.
        gridConSustEffs.Rows(0).AllowMerging = True

        Dim tgtData As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = myGenerator.GenerateBridgeSuboptions()

        RebindConSustEffectsGrid()
        RebuildConSustEffectsRows()
        gridSubopts.DataSource = tgtData

        gridConSustEffs.Enabled = (GetSelectedSubopt() IsNot Nothing)

        RegisterGridForTrimOnPaste(gridConSustEffs)
    End Sub

    ''' <summary>
    ''' Detaches from every bridge suboption and swaps in the shared empty list, so the suboption
    ''' grid no longer holds the generated collection after closing.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        RemoveAllSuboptionListeners()
        gridSubopts.DataSource = EMPTY_SUBOPT_SRC
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' One empty list is shared by all instances. It is only ever assigned as a placeholder data
    ''' source.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SUBOPT_SRC As New UIDObservableKeyedBindingList(Of TechnologySuboption)

    Private Sub AddAllSuboptionListeners()
        For Each subOpt As TechnologySuboption In myGenerator.AllBridgeSuboptions
            AddSuboptionListeners(subOpt)
        Next
    End Sub

    Private Sub RemoveAllSuboptionListeners()
        For Each subOpt As TechnologySuboption In myGenerator.AllBridgeSuboptions
            RemoveSuboptionListeners(subOpt)
        Next
    End Sub

    ''' <summary>
    ''' Any change to a suboption's constraint effects repaints the matrix, so the unbound values
    ''' are re-read. It then records the change for undo, using the same NeedsChecks flag
    ''' combination as the variant add/remove handlers.
    ''' </summary>
    Private Sub subOpt_ChangedConstraintEffects(ByVal who As TechnologySuboption, ByVal args As UndoPackEventArgs)
        gridConSustEffs.Invalidate()
        Me.NeedsChecks(False, True, True, False) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

#End Region

#Region " Form Methods "

    ''' <summary>
    ''' Rows come from the timeframe of mySuboption, not of the selected suboption. Rebinding
    ''' replaces the row date list wholesale.
    ''' </summary>
    Private Sub RebindConSustEffectsGrid()
        RebindGrid(gridConSustEffs, _
                   New KeyIsValueObservableKeyedBindingList(Of Date)(mySuboption.EnumerateTimeframe(), 0, SortType.Default), _
                   Nothing, _
                   Nothing)
    End Sub

    ''' <summary>
    ''' Yields no dates when the row's implementation probability is zero or no single suboption is
    ''' selected. Otherwise it yields the full timeframe.
    ''' </summary>
    Private Function EnumerateSustainmentDates(ByVal implDate As Date) As IReadOnlySortedIndexSet(Of Date)
        If mySuboption.ImplementabilityProbability(implDate) = 0.0 Then
            Return New SortedIndexSet(Of Date)()
        ElseIf GetSelectedSubopt() Is Nothing Then
            Return New SortedIndexSet(Of Date)()
        End If
        Return mySuboption.EnumerateTimeframe()
    End Function

    ''' <summary>
    ''' Returns Nothing unless the cursor is on a data row and exactly one row is selected. Callers
    ''' use this to suppress values, colours and editing.
    ''' </summary>
    Private Function GetSelectedSubopt() As TechnologySuboption
        With gridSubopts
            If .RowSel < .Rows.Fixed Then Return Nothing
            If SelectedRowCount(gridSubopts, False) <> 1 Then Return Nothing
            Return GetSubopt(.RowSel)
        End With
    End Function

    Private Function GetSubopt(ByVal row As Integer) As TechnologySuboption
        Return GetBoundRowItem(Of TechnologySuboption)(gridSubopts, row)
    End Function

    ''' <summary>
    ''' Lays out one column per timeframe date after the row-header column, so three dates give four
    ''' columns. Each date is written into the last fixed row as the column header.
    ''' </summary>
    Private Sub RebuildConSustEffectsRows()
        Dim items As KeyIsValueObservableKeyedBindingList(Of Date) = GetConSustEffectGridDataSource()

        If items Is Nothing Then Return

        With gridConSustEffs
            .BeginUpdate()

            .Cols.Count = 1 + items.Count

            Dim row As Integer = .Rows.Fixed
            Dim col As Integer = 1
            For Each d As Date In items
                .Item(row - 1, col) = d
                .Item(0, col) = "Sustainment Effects"
                .Cols(col).DataType = GetType(Double)

                col += 1
            Next

            .EndUpdate()
        End With

        ' Colours are recomputed after every rebuild, because the column count and dates may have
        ' changed.
        ColorAllCells()
    End Sub

    ''' <summary>
    ''' The first matching rule wins. A zero implementation probability turns the row red, unusable
    ''' cells are gray, cells past the unsupportability date are yellow, cells past the bridged end
    ''' of use are purple, and the rest stay white.
    ''' </summary>
    Private Sub ColorAllCells()
        With gridConSustEffs
            For col As Integer = .Cols.Fixed To .Cols.Count - 1
                For row As Integer = .Rows.Fixed To .Rows.Count - 1
                    Dim style As CellStyle = Nothing
                    Dim implDate As Date = GetConSustEffectRowDate(row)
                    If mySuboption.ImplementabilityProbability(implDate) = 0.0 Then
                        style = _noImplStyle
                    ElseIf Not IsUsableSustEffectCell(row, col) Then
                        style = _disabledStyle
                    ElseIf IsUnsupportableDateSustEffectCell(row, col) Then
                        style = _unsupportableStyle
                    ElseIf IsPastUseSustEffectCell(row, col) Then
                        style = _pastUseStyle
                    End If
                    .SetCellStyle(row, col, style)
                Next
            Next
        End With
    End Sub
    Private Function GetConSustEffectGridDataSource() As KeyIsValueObservableKeyedBindingList(Of Date)
        Return CType(gridConSustEffs.DataSource, KeyIsValueObservableKeyedBindingList(Of Date))
    End Function
    ''' <summary>
    ''' A cell is usable when its implementation date is before the unsupportability date and not
    ''' after its sustainment date. For example, with unsupportability at 2015 and implementation in
    ''' 2010, columns from 2010 onward are usable and earlier ones are not. Rows implemented in 2015
    ''' or later are never usable.
    ''' </summary>
    Private Function IsUsableSustEffectCell(ByVal rowIndex As Integer, _
            ByVal colIndex As Integer) As Boolean

        If myGenerator Is Nothing Then Return False

        Dim dates As Pair(Of Date, Date) = GetConSustEffectDates(rowIndex, colIndex)
        If dates.First = Nothing Then Return False
        If dates.First >= myGenerator.UnsupportabilityDate Then Return False
        Return dates.First <= dates.Second
    End Function
    ''' <summary>
    ''' Marks usable-range cells whose sustainment date has reached the unsupportability date but
    ''' not the end of the bridge. The past-use test is excluded so the purple cells are not counted
    ''' here.
    ''' </summary>
    Private Function IsUnsupportableDateSustEffectCell(ByVal rowIndex As Integer, _
            ByVal colIndex As Integer) As Boolean

        If myGenerator Is Nothing Then Return False

        Dim dates As Pair(Of Date, Date) = GetConSustEffectDates(rowIndex, colIndex)
        If dates.First = Nothing Then Return False
        Return dates.Second >= myGenerator.UnsupportabilityDate AndAlso Not IsPastUseSustEffectCell(rowIndex, colIndex)
    End Function

    ''' <summary>
    ''' The end of use is the unsupportability date advanced by the selected suboption's bridge
    ''' length. With unsupportability in 2015 and a length of 3, where IncrementDate steps by years,
    ''' columns from 2018 on qualify. A negative length, or no selection, never qualifies.
    ''' </summary>
    Private Function IsPastUseSustEffectCell(ByVal rowIndex As Integer, _
            ByVal colIndex As Integer) As Boolean

        If myGenerator Is Nothing Then Return False

        Dim dates As Pair(Of Date, Date) = GetConSustEffectDates(rowIndex, colIndex)
        If dates.First = Nothing Then Return False

        Dim subOpt As TechnologySuboption = GetSelectedSubopt()
        If subOpt Is Nothing Then Return False

        Dim bridgeLength As Integer = myGenerator.BridgeLength(subOpt)
        If bridgeLength < 0 Then Return False

        Return dates.Second >= TimeframeProvider.IncrementDate(myGenerator.UnsupportabilityDate, bridgeLength)
    End Function

    ''' <summary>
    ''' Outside the data area both dates are the default Date. The callers treat that default row
    ''' date as "no cell".
    ''' </summary>
    Private Function GetConSustEffectDates(ByVal rowIndex As Integer, _
            ByVal colIndex As Integer) As Pair(Of Date, Date)
        If Not IsSustEffectDateCell(rowIndex, colIndex) Then Return MakePair(Of Date, Date)(Nothing, Nothing)

        Dim rowDate As Date = GetConSustEffectRowDate(rowIndex)
        Dim colDate As Date = GetConSustEffectColDate(colIndex)

        Return MakePair(rowDate, colDate)
    End Function
    Private Function IsSustEffectDateCell(ByVal rowIndex As Integer, _
            ByVal colIndex As Integer) As Boolean
        If rowIndex < gridConSustEffs.Rows.Fixed Then Return False
        If rowIndex >= gridConSustEffs.Rows.Count Then Return False
        If colIndex < 1 Then Return False
        If colIndex >= gridConSustEffs.Cols.Count Then Return False
        Return True
    End Function

    Private Function GetConSustEffectRowDate(ByVal ofRow As Integer) As Date
        Return GetBoundRowItem(Of Date)(gridConSustEffs, ofRow)
    End Function

    ''' <summary>
    ''' The date is read back from row 1, the fixed row that RebuildConSustEffectsRows fills when
    ''' the grid has two fixed rows.
    ''' </summary>
    Private Function GetConSustEffectColDate(ByVal col As Integer) As Date
        If col < 1 Then Return Nothing
        If col >= gridConSustEffs.Cols.Count Then Return Nothing
        Return CType(gridConSustEffs.Item(1, col), Date)
    End Function

    ''' <summary>
    ''' Only cells accepted by IsUsableSustEffectCell can enter edit mode, so gray cells are never
    ''' typed into.
    ''' </summary>
    Private Sub gridConSustEffs_BeforeEdit(ByVal sender As Object, _
            ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
            Handles gridConSustEffs.BeforeEdit
        e.Cancel = Not IsUsableSustEffectCell(e.Row, e.Col)
    End Sub
    ''' <summary>
    ''' Values come straight from the selected suboption's cost-constraint sustainment modifier for
    ''' the row and column dates. Any failed guard leaves e.Value unset, so the cell shows nothing.
    ''' This covers no cost constraint, a suboption that does not affect it, and unusable cells.
    ''' </summary>
    Private Sub gridConSustEffs_GetUnboundValue(ByVal sender As Object, _
        ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridConSustEffs.GetUnboundValue

        If myGenerator Is Nothing Then Return
        Dim constr As Constraint = myGenerator.CostConstraint
        If constr Is Nothing Then Return
        Dim subOpt As TechnologySuboption = GetSelectedSubopt()
        If subOpt Is Nothing Then Return
        If Not subOpt.EffectsConstraint(constr) Then Return

        Dim implDate As Date = GetConSustEffectRowDate(e.Row)
        If e.Col < gridConSustEffs.Cols.Fixed Then Return
        If Not IsUsableSustEffectCell(e.Row, e.Col) Then Return
        Dim sustDate As Date = GetConSustEffectColDate(e.Col)
        Dim oVal As Double = subOpt.ConstraintSustainmentValueModifier(constr, implDate, sustDate)
        e.Value = oVal
    End Sub
    ''' <summary>
    ''' Writes the edited value back to the selected suboption's cost-constraint modifier for the
    ''' row and column dates.
    ''' </summary>
    Private Sub gridConSustEffs_SetUnboundValue(ByVal sender As Object, _
        ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridConSustEffs.SetUnboundValue

        If e.Col < 1 OrElse e.Col >= gridConSustEffs.Cols.Count Then Return
        If e.Row < gridConSustEffs.Rows.Fixed OrElse e.Row >= gridConSustEffs.Rows.Count Then Return
        Dim constr As Constraint = myGenerator.CostConstraint
        If constr Is Nothing Then Return
        Dim subOpt As TechnologySuboption = GetSelectedSubopt()
        If subOpt Is Nothing Then Return
        If Not subOpt.EffectsConstraint(constr) Then Return

        Dim implDate As Date = GetConSustEffectRowDate(e.Row)
        Dim sustEff As Double = 0

        ' Clearing a cell resets it to the effect matrix's default sustainment effect instead of
        ' storing an empty value.
        If e.Value Is Nothing Then
            Dim effMatrix As TechnologySuboption.EffectMatrix(Of Constraint, Double) = _
                subOpt.ConstraintEffects(constr)
            e.Value = effMatrix.DefaultSustainmentEffect
        End If

        ' Text that does not parse as a Double, such as "abc", raises a warning dialog and leaves
        ' the stored value unchanged.
        If Not Double.TryParse(e.Value.ToString(), sustEff) Then
            frmBase.MMPropChangeCanceled.HeaderText = "Constraint sustainment effect change was canceled for the following reason:"
            frmBase.MMPropChangeCanceled.Show(New Log(LogCategories.Warning, _
                """" & e.Value.ToString() & """ is not a numeric value."))
            Return
        End If

        Dim sustDate As Date = GetConSustEffectColDate(e.Col)
        subOpt.ConstraintSustainmentValueModifier(constr, implDate, sustDate) = sustEff
    End Sub
    ''' <summary>
    ''' The past-use colouring depends on the selected suboption's bridge length, so the colours are
    ''' recomputed on every selection change.
    ''' </summary>
    Private Sub gridSubopts_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridSubopts.SelChange

        RebindConSustEffectsGrid()
        ColorAllCells()
        gridConSustEffs.Enabled = (GetSelectedSubopt() IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Regenerates the suboption list and rebuilds the matrix in the same order as OnLoad, since
    ''' the colour and usability rules all depend on the unsupportability date.
    ''' </summary>
    Private Sub myGenerator_ChangedUnsupportabilityDate(ByVal who As BridgeSuboptionManager, ByVal args As ModifiedValueWithUndoEventArgs(Of Date)) Handles myGenerator.ChangedUnsupportabilityDate
        Dim tgtData As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = myGenerator.GenerateBridgeSuboptions()

        RebindConSustEffectsGrid()
        RebuildConSustEffectsRows()
        gridSubopts.DataSource = tgtData
    End Sub

    ''' <summary>
    ''' A new variant gets listeners so its effect edits are undoable. The matrix is rebuilt, and
    ''' the manager's undo pack is pushed before the checks are flagged.
    ''' </summary>
    Private Sub myGenerator_AddedSuboptionVariant(ByVal sender As BridgeSuboptionManager, ByVal args As ModifiedListWithUndoEventArgs(Of TechnologySuboption)) Handles myGenerator.AddedSuboptionVariant
        AddSuboptionListeners(args.Item)
        RebindConSustEffectsGrid()
        RebuildConSustEffectsRows()

        myUndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub
    ''' <summary>
    ''' Mirrors the add handler, detaching listeners first so the removed variant no longer reaches
    ''' this form.
    ''' </summary>
    Private Sub myGenerator_RemovedSuboptionVariant(ByVal sender As BridgeSuboptionManager, ByVal args As ModifiedListWithUndoEventArgs(Of TechnologySuboption)) Handles myGenerator.RemovedSuboptionVariant
        RemoveSuboptionListeners(args.Item)
        RebindConSustEffectsGrid()
        RebuildConSustEffectsRows()

        myUndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub


#End Region

#Region " Events "

    ''' <summary>
    ''' Cell styles created in OnLoad on the matrix grid and assigned per cell by ColorAllCells.
    ''' </summary>
    Private _disabledStyle As CellStyle
    Private _unsupportableStyle As CellStyle
    Private _noImplStyle As CellStyle
    Private _pastUseStyle As CellStyle

#End Region

End Class
