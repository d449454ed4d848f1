' Presents a drop-down tree of result metrics for the user to pick from, built in a FlexGrid from
' a site upgrade configuration. Setting SiteUpgradeConfig fills the grid row by row. Label rows
' group the metrics, and node rows hold ResponseValue objects whose check box mirrors membership
' in the shared _selections set. Checking a box goes through gridRespVals_CellChecked, which
' updates the set and then resyncs every check through ResetSelectionChecks. OnLoad must run
' before the grid is filled, because label rows take the styles it creates; the nested enum and
' classes supply each metric's name, description and units.
#Region "Imports statements"

Option Explicit On
Option Strict On

Imports System.ComponentModel.DataAnnotations
Imports C1.Win.C1Input
Imports DRANONO.GUI.Controls
Imports Common.Util
Imports C1.Win.C1FlexGrid
Imports DRANONO
Imports Common
Imports Common.Collections
Imports Common.GUI
Imports Common.Units.Managed
Imports Operation
Imports Common.Units
Imports Common.Entities
Imports Common.GUI.Drawing.Paint

#End Region

Public Class ucResponseValueSelector
    Inherits DropDownForm

#Region "Private Members"

    Const OUT_DESC As String = "utility outage"

    ''' <summary>
    ''' Label-row styles keyed by tree depth. OnLoad fills depths 0 and 1, and GetRowStyle falls
    ''' back to the "Italic" style for any other depth.
    ''' </summary>
    Private ReadOnly _rowStyles As New Dictionary(Of Integer, CellStyle)
    ''' <summary>
    ''' ResponseValue overrides neither Equals nor GetHashCode, so membership is by reference. A
    ''' selection only shows as checked when it is the very instance stored in a grid row.
    ''' </summary>
    Private ReadOnly _selections As New HashSet( Of ResponseValue)
    ''' <summary>
    ''' Fixed at Single and never reassigned. Each new check therefore replaces the whole set, and
    ''' selected rows are scrolled into view.
    ''' </summary>
    Private ReadOnly _selMode As ucNodeSelector.SelectionModeEnum = ucNodeSelector.SelectionModeEnum.Single
    Private _siteUpgradeConfig As SiteUpgradeConfiguration

#End Region

#Region "Properties"


    ''' <summary>
    ''' The getter hands out the live set, not a copy, so callers see later changes made by clicks.
    ''' </summary>
    Public Property Selections As IReadOnlyCollection(Of ResponseValue)
        Get
            Return _selections
        End Get
        Set ( ByVal value As IReadOnlyCollection(Of ResponseValue) )
            ' The set is replaced wholesale, and a duplicate in value is kept once because the
            ' HashSet ignores it. The tree is then expanded and every check box is resynced, with
            ' selected rows made visible.
            _selections.Clear()
            For Each sel In value
                _selections.Add( sel )
            Next
            C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel( gridRespVals, 2, True )
            ResetSelectionChecks( True )
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the whole metric tree whenever a different configuration instance is assigned. The
    ''' grid styles must already exist, so this should be set after OnLoad.
    ''' </summary>
    Public WriteOnly Property SiteUpgradeConfig As SiteUpgradeConfiguration
        Set ( ByVal upgradeConfig As SiteUpgradeConfiguration ) 
            ' Reassigning the same instance is a no-op, so the grid is not rebuilt. Assigning
            ' Nothing only clears the field and leaves the existing rows in place.
            If _siteUpgradeConfig Is upgradeConfig Then Return
            _siteUpgradeConfig = upgradeConfig

            If Not _siteUpgradeConfig Is Nothing Then
                ' Only the studied microgrid's model upgrade configuration (the one whose model
                ' holds technology options) supplies the constraint list. Any others do not add rows.
                Dim modelUpgradeConfig = _siteUpgradeConfig.ModelUpgradeConfigs.Values.FirstOrDefault(Function(c) c.Model.LocalTechnologyOptions.Count > 0)
                ' With no model config that has technology options, the grid keeps whatever rows
                ' it already had.
                If Not modelUpgradeConfig Is Nothing Then
                    ' Truncating to the fixed header rows makes currRow equal Rows.Count at every
                    ' step. AddRowIfNeeded then appends exactly one row per label or node.
                    gridRespVals.Rows.Count = gridRespVals.Rows.Fixed
                    Dim currRow As Int32 = gridRespVals.Rows.Fixed
                    AddLabelRow( currRow, 0, "Metric Values" )
                    currRow += 1
                    ' A single list is reused for every group. It is cleared before each group is
                    ' filled, and AddNodeRows returns how many rows it wrote so currRow advances
                    ' past them.
                    Dim respVals As New List (Of ResponseValue)( modelUpgradeConfig.Constraints.Count )
                    Dim ndx2 = 0
                    For Each constr In modelUpgradeConfig.Constraints
                        ' Index is the constraint's position, starting at 0, and the constraint's
                        ' ID becomes the display name. The units are passed explicitly with a
                        ' leading space because the table entry for CONSTRAINT is Nothing.
                        respVals.Add( New IndexResponseValue( ResponseValueEnum.CONSTRAINT, ndx2, constr.StringID, Nothing, " " & constr.Units ) )
                        ndx2 = 1 + ndx2
                        ' Only the first constraint becomes the default selection. After that
                        ' first Add the count is 1, so with three constraints and no prior
                        ' selection only constraint 0 is checked. When the caller has already set
                        ' Selections, nothing is added.
                        If _selections.Count = 0 Then
                            _selections.Add( respVals.Last )
                        End If
                    Next
                    currRow += AddNodeRows( currRow, 1, respVals )

                    AddLabelRow( currRow, 0, "Cost" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add( New ResponseValue( ResponseValueEnum.FIXED_COST ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.VARIABLE_COST ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_COST ) )
                    currRow += AddNodeRows( currRow, 1, respVals )

                    AddLabelRow( currRow, 0, "Diesel Fuel Use" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add( New ResponseValue( ResponseValueEnum.DIESEL_FUEL_USE_MIN,  "Diesel Fuel Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.DIESEL_FUEL_USE_MAX,  "Diesel Fuel Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.DIESEL_FUEL_USE_AVERAGE,  "Diesel Fuel Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.DIESEL_FUEL_USE_RATE, "Diesel Fuel Use" ) )
                    currRow += AddNodeRows( currRow, 1, respVals )

                    AddLabelRow( currRow, 0, "Propane Fuel Use" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add( New ResponseValue( ResponseValueEnum.PROPANE_FUEL_USE_MIN, "Propane Fuel Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.PROPANE_FUEL_USE_MAX, "Propane Fuel Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.PROPANE_FUEL_USE_AVERAGE, "Propane Fuel Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.PROPANE_FUEL_USE_RATE, "Propane Fuel Use" ) )
                    currRow += AddNodeRows( currRow, 1, respVals )

                    AddLabelRow( currRow, 0, "Natural Gas Use" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add( New ResponseValue( ResponseValueEnum.NATURAL_GAS_USE_MIN, "Natural Gas Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.NATURAL_GAS_USE_MAX, "Natural Gas Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.NATURAL_GAS_USE_AVERAGE, "Natural Gas Use" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.NATURAL_GAS_USE_RATE, "Natural Gas Use" ) )
                    currRow += AddNodeRows( currRow, 1, respVals )

                    ' Each flag records whether any realization has that kind of fixed generation,
                    ' fuel use during grid statistics, or controller statistics. The Generation
                    ' group below is built from the flags.
                    Dim hasDsl = False, hasPrp = False, hasNG = False, hasSol = False, hasWnd = False, 
                        hasDslOuts = False, hasPrpOuts = False, hasNGOuts = False, hasMCs = False
                    For Each mgReal As MicrogridRealization In _siteUpgradeConfig.RealizedSite.MicrogridRealizations
                        If mgReal.FixedDieselGeneration > 0 Then hasDsl = True
                        If mgReal.FixedPropaneGeneration > 0 Then hasPrp = True
                        If mgReal.FixedNaturalGasGeneration > 0 Then hasNG = True
                        If mgReal.FixedSolarGeneration > 0 Then hasSol = True
                        If mgReal.FixedWindGeneration > 0 Then hasWnd = True
                        If Not mgReal.MicrogridControllerStatistics Is Nothing Then hasMCs = True
                        With mgReal.GridStatistics
                            If .DieselUse.Sum > 0 Then hasDslOuts = True
                            If .PropaneUse.Sum > 0 Then hasPrpOuts = True
                            If .NaturalGasUse.Sum > 0 Then hasNGOuts = True
                        End With
                        ' The scan stops early once all nine flags are true, since no later
                        ' realization can change the outcome.
                        If hasDsl AndAlso hasPrp AndAlso hasNG AndAlso hasSol AndAlso hasWnd AndAlso
                           hasDslOuts AndAlso hasPrpOuts AndAlso hasNGOuts AndAlso hasMCs Then Exit For
                    Next

                    ' The Generation group appears only when at least one generation or fuel-use
                    ' flag is set. Each metric inside it appears only for the fuels actually
                    ' present.
                    If hasDsl OrElse hasPrp OrElse hasNG OrElse hasSol OrElse hasWnd OrElse
                       hasDslOuts OrElse hasPrpOuts OrElse hasNGOuts Then
                        AddLabelRow( currRow, 0, "Generation" )
                        currRow += 1
                        respVals.Clear
                        If hasDsl Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_DIESEL_GENERATION ) )
                        End If
                        ' Efficiency and utilization rows depend on fuel having been used in the
                        ' grid statistics, not on fixed generation. A grid with fixed diesel but
                        ' zero diesel use therefore gets Total Diesel Generation only.
                        If hasDslOuts Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.OVERALL_DIESEL_EFFICIENCY ) )
                            respVals.Add( New ResponseValue( ResponseValueEnum.OVERALL_DIESEL_UTILIZATION ) )
                        End If
                        If hasPrp Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_PROPANE_GENERATION ) )
                        End If
                        If hasPrpOuts Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.OVERALL_PROPANE_EFFICIENCY ) )
                            respVals.Add( New ResponseValue( ResponseValueEnum.OVERALL_PROPANE_UTILIZATION ) )
                        End If
                        If hasNG Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_NATURAL_GAS_GENERATION ) )
                        End If
                        If hasNGOuts Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.OVERALL_NATURAL_GAS_EFFICIENCY ) )
                            respVals.Add( New ResponseValue( ResponseValueEnum.OVERALL_NATURAL_GAS_UTILIZATION ) )
                        End If
                        If hasSol Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_SOLAR_GENERATION ) )
                        End If
                        If hasWnd Then
                            respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_WIND_GENERATION ) )
                        End If
                        currRow += AddNodeRows( currRow, 1, respVals )
                    End If

                    ' Weight and volume are top-level nodes with no group label above them.
                    respVals.Clear
                    respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_WEIGHT ) )
                    currRow += AddNodeRows( currRow, 0, respVals )

                    respVals.Clear
                    respVals.Add( New ResponseValue( ResponseValueEnum.TOTAL_VOLUME ) )
                    currRow += AddNodeRows( currRow, 0, respVals )

                    AddLabelRow( currRow, 0, "Aggregated Load" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add( New ResponseValue( ResponseValueEnum.LOAD_AGGREGATED_MIN, "Aggregated Load" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.LOAD_AGGREGATED_MAX, "Aggregated Load" ) )
                    respVals.Add( New ResponseValue( ResponseValueEnum.LOAD_AGGREGATED_AVERAGE, "Aggregated Load" ) )
                    currRow += AddNodeRows( currRow, 1, respVals )

                    ' Maps each load tier to the first priority at which it was found, across all
                    ' realizations. Later priorities that resolve to an already-seen tier are
                    ' ignored.
                    Dim tiers As New Collections.Dictionary(Of LoadTier, Integer)()
                    For Each mgReal As MicrogridRealization In _siteUpgradeConfig.RealizedSite.MicrogridRealizations
                        Dim rStats As ILoadedStatistics = mgReal.GridStatistics
                        ' A realization without grid statistics ends the setter here. The tier,
                        ' spinning reserve, solar and wind rows and the final ManageRowIndices
                        ' call are then not reached.
                        If rStats Is Nothing Then Exit Property
                        Dim minPriority As Integer = rStats.MinNonZeroTier
                        ' A negative minimum tier marks a realization with no non-zero load tiers,
                        ' so it contributes no tiers.
                        If minPriority < 0 Then Continue For
                        ' Every priority from the lowest non-zero tier through the highest is
                        ' looked up. For example, a minimum of 1 and a maximum of 3 queries
                        ' priorities 1, 2 and 3.
                        For p = minPriority To rStats.MaxLoadTier
                            Dim t = Driver.INSTANCE.FindTier( p )
                            If Not tiers.ContainsKey( t ) Then tiers.Add( t,p )
                        Next
                    Next
                    If tiers.Count > 0 Then
                        AddLabelRow( currRow, 0, "Load Service" )
                        currRow += 1
                    End If
                    For Each tier In tiers
                        ' When the tier lookup gave Nothing, the label falls back to the priority
                        ' number, for example "Tier with Priority = 2".
                        Dim tierLabel = If( tier.Key Is Nothing, "Tier with Priority = " & tier.Value.ToString, tier.Key.StringID )
                        AddLabelRow( currRow, 1, tierLabel )
                        currRow += 1
                        AddLabelRow( currRow, 2, "Overall" )
                        currRow += 1
                        respVals.Clear
                        ' Each tier's three metrics carry the tier priority as Index and the tier
                        ' label as Category. CompleteName therefore reads, for example, "<tier
                        ' label>: Total Load Served".
                        respVals.Add (New IndexResponseValue(ResponseValueEnum.OVERALL_ENERGY_AVAILABILITY, tier.Value, Nothing, tierLabel, Nothing))
                        respVals.Add (New IndexResponseValue(ResponseValueEnum.TOTAL_LOAD_SERVED, tier.Value, Nothing, tierLabel, Nothing))
                        respVals.Add (New IndexResponseValue(ResponseValueEnum.LOAD_NOT_SERVED, tier.Value, Nothing, tierLabel, Nothing))
                        ' Tier metric nodes sit at depth 3, under the tier label (depth 1) and its
                        ' "Overall" label (depth 2). The "Overall" label gets the Italic fallback
                        ' style.
                        currRow += AddNodeRows( currRow, 3, respVals )
                    Next

                    AddLabelRow( currRow, 0, "Spinning Reserve" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add (New ResponseValue(ResponseValueEnum.SPINNING_RESERVE_MIN, "Spinning Reserve"))
                    respVals.Add (New ResponseValue(ResponseValueEnum.SPINNING_RESERVE_MAX, "Spinning Reserve"))
                    respVals.Add (New ResponseValue(ResponseValueEnum.SPINNING_RESERVE_AVERAGE, "Spinning Reserve"))
                    currRow += AddNodeRows( currRow, 1, respVals )

                    AddLabelRow( currRow, 0, "Solar Applied to Load" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add (New ResponseValue(ResponseValueEnum.SOLAR_APPLIED_AVERAGE, "Solar Applied to Load"))
                    currRow += AddNodeRows( currRow, 1, respVals )

                    AddLabelRow( currRow, 0, "Wind Applied to Load" )
                    currRow += 1
                    respVals.Clear
                    respVals.Add (New ResponseValue(ResponseValueEnum.WIND_APPLIED_AVERAGE, "Wind Applied to Load"))
                    currRow += AddNodeRows( currRow, 1, respVals )

                    C1Common.FlexGrid.UtilFuncs.ManageRowIndices(gridRespVals, -1, -1, Integer.MinValue)
                End If
            End If
        End Set
    End Property

#End Region

#Region "Base Class Member Overrides"

    Public Sub GrabFocus()
        gridRespVals.Focus()
    End Sub

    ''' <summary>
    ''' The base load runs first and the grid is initialized next. Only then are the depth styles
    ''' and the "Italic" style created, which AddLabelRow and GetRowStyle later look up.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DefaultInitializeGrid (gridRespVals, True, True)
        ' Creates one named style per label depth, "TreeNode0" and "TreeNode1", each starting as a
        ' copy of Normal.
        For ndx = 0 To 1
            _rowStyles.Add( ndx, gridRespVals.Styles.Add( "TreeNode" & ndx, "Normal" ))
        Next
        Dim style00 As CellStyle = GetRowStyle( 0 )
        ' Top-level group labels are bold 10-point in the active caption color. The second-level
        ' labels below are regular 10-point dark green.
        style00.ForeColor = SystemColors.ActiveCaption
        style00.Font = New System.Drawing.Font(style00.Font.FontFamily, 10, System.Drawing.FontStyle.Bold)

        Dim style = GetRowStyle( 1 )
        style.ForeColor = System.Drawing.Color.DarkGreen
        style.Font = New System.Drawing.Font(style.Font.FontFamily, 10, System.Drawing.FontStyle.Regular)

        Dim itStyle = gridRespVals.Styles.Add( "Italic", "Normal")
        itStyle.Font = New System.Drawing.Font(itStyle.Font.FontFamily, itStyle.Font.Size, System.Drawing.FontStyle.Italic)
    End Sub

    ''' <summary>
    ''' Returns the label style for a tree depth. Any depth other than 0 or 1 gets the "Italic"
    ''' style created in OnLoad.
    ''' </summary>
    Protected Function GetRowStyle( depth As Int32 ) As CellStyle
        Dim rowStyle As CellStyle = Nothing
        If _rowStyles.TryGetValue( depth, rowStyle ) Then
            Return rowStyle
        Else
            Return gridRespVals.Styles("Italic")
        End If
    End Function

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed (e)
        ' Detaches any data source from the grid once the form has closed.
        gridRespVals.DataSource = Nothing
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Writes a non-selectable group heading. The cell holds a plain string, which is what
    ''' BeforeEdit and the selection routines use to tell labels apart from metrics.
    ''' </summary>
    Private Sub AddLabelRow (
            ByVal currRow As Int32, 
            ByVal level As Int32, 
            ByVal label As String
    )

        Dim iCol As Int32 = gridRespVals.Cols( "ResponseValue" ).Index
        Dim row As Row = AddRowIfNeeded( currRow )

        row.IsNode = True
        row.Node.Level = level
        row(iCol) = label
        row.Style = GetRowStyle( level )
    End Sub

    ''' <summary>
    ''' Adds one node row per metric starting at currRow and returns the number of rows added. An
    ''' empty sequence adds nothing and returns 0.
    ''' </summary>
    Private Function AddNodeRows(
        ByVal currRow As Int32,
        ByVal level As Int32,
        ByVal nodes As IEnumerable(Of ResponseValue)
    ) As Int32
        Dim firstRow = currRow
        For Each n In nodes
            AddNodeRow( currRow, level, n )
            currRow += 1
        Next
        Return currRow - firstRow
    End Function

    Private Sub AddNodeRow(
        ByVal currRow As Int32,
        ByVal level As Int32,
        ByVal forNode As ResponseValue
    )
        Dim iCol As Int32 = gridRespVals.Cols( "ResponseValue" ).Index
        Dim row As Row = AddRowIfNeeded( currRow )

        row.IsNode = True
        row.Node.Level = level
        ' The cell stores the ResponseValue object itself. The grid shows its ToString text, and
        ' the other routines recover the object from the cell by TryCast.
        row(iCol) = forNode
        ' The check box is set from the current selection set as the row is created, so default
        ' and prior selections appear checked immediately.
        UpdateCellCheck( currRow, forNode )

        row.Style = gridRespVals.Styles.Normal
    End Sub

    ''' <summary>
    ''' Makes sure row currRow exists before returning it. When currRow equals Rows.Count, Count -
    ''' currRow + 1 is 1, so exactly one row is appended; for example, Count 7 and currRow 7 adds
    ''' row 7.
    ''' </summary>
    Private Function AddRowIfNeeded( ByVal currRow As Int32) As Row
        If currRow >= gridRespVals.Rows.Count Then gridRespVals.Rows.Add (gridRespVals.Rows.Count - currRow + 1)
        Return gridRespVals.Rows(currRow)
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Sets the Selected check for row r from set membership and returns whether n is selected.
    ''' ResetSelectionChecks uses that result to decide which rows to reveal.
    ''' </summary>
    Private Function UpdateCellCheck( ByVal r As Int32, ByVal n As ResponseValue) As Boolean
        Dim selected = _selections.Contains(n)
        gridRespVals.SetCellCheck( r, gridRespVals.Cols("Selected").Index, If(selected, CheckEnum.Checked, CheckEnum.Unchecked))
        Return selected
    End Function

    ''' <summary>
    ''' Label rows hold strings rather than ResponseValue objects. Editing their Selected cell is
    ''' cancelled so headings never get a usable check box.
    ''' </summary>
    Private Sub gridNodes_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridRespVals.BeforeEdit
        Dim iCol As Int32 = gridRespVals.Cols( "Selected" ).Index
        If e.Col <> iCol Then Return
        Dim iColRsp As Int32 = gridRespVals.Cols( "ResponseValue" ).Index
        If Not TypeOf gridRespVals.Rows( e.Row )( iColRsp ) Is ResponseValue Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' A newly checked metric replaces the selection in Single mode. Unchecking never removes
    ''' anything from the set. Because every check is then resynced from the set, unchecking the
    ''' selected metric simply leaves it checked again.
    ''' </summary>
    Private Sub gridRespVals_CellChecked (sender As Object, e As RowColEventArgs) Handles gridRespVals.CellChecked
        Dim selected = gridRespVals.GetCellCheck (e.Row, e.Col) = CheckEnum.Checked

        Dim iColRsp As Int32 = gridRespVals.Cols( "ResponseValue" ).Index
        Dim n = TryCast( gridRespVals(e.Row, iColRsp), ResponseValue )
        If Not n Is Nothing Then
            If selected Then
                If _selMode = ucNodeSelector.SelectionModeEnum.Single Then _selections.Clear

                Dim changed = Not _selections.Contains(n)
                If changed Then
                    _selections.Add (n)
                End If
            End If
            ' Resyncs all rows so that, in Single mode, the previously checked metric shows
            ' unchecked after being cleared from the set.
            ResetSelectionChecks
        End If
    End Sub


    ''' <summary>
    ''' Writes every metric row's check from _selections. With makeSelsVisible it also expands and
    ''' scrolls to each selected row.
    ''' </summary>
    Private Sub ResetSelectionChecks( Optional makeSelsVisible As Boolean = False )
        ' The handler is detached while checks are set in code, so the update cannot re-enter
        ' gridRespVals_CellChecked. It is re-attached at the end, leaving the Handles wiring with
        ' one subscription.
        RemoveHandler gridRespVals.CellChecked, New RowColEventHandler( AddressOf gridRespVals_CellChecked )
        Dim iColSel As Int32 = gridRespVals.Cols( "Selected" ).Index
        Dim iColRsp As Int32 = gridRespVals.Cols( "ResponseValue" ).Index
        Try
            ' BeginUpdate suppresses repainting during the loop, and Finally ensures EndUpdate
            ' runs even if a row throws.
            gridRespVals.BeginUpdate
            With gridRespVals.Rows
            For i = .Fixed To .Count - 1
                Dim n = TryCast( .Item(i).Item( iColRsp ), ResponseValue)
                If Not n Is Nothing Then
                    If UpdateCellCheck( i, n ) Then
                        ' In Single mode the grid scrolls to the selected row, so the selection is
                        ' in view when the drop-down opens.
                        If makeSelsVisible Then MakeVisible( i, Me._selMode = ucNodeSelector.SelectionModeEnum.Single )
                    End If
                End If
            Next
            End With
        Finally
            gridRespVals.EndUpdate
        End Try
        AddHandler gridRespVals.CellChecked, New RowColEventHandler( AddressOf gridRespVals_CellChecked )
    End Sub

    ''' <summary>
    ''' Expands row r's node and, recursively, every ancestor, so the row is not hidden inside a
    ''' collapsed group. Only the outermost call scrolls, because the recursive calls use the
    ''' default scroll = False.
    ''' </summary>
    Private Sub MakeVisible(r As Integer, Optional scroll As Boolean = False)
        Dim row = gridRespVals.Rows(r)
        If row.Node IsNot Nothing Then
            row.Node.Expanded = True
            If row.Node.Parent IsNot Nothing Then
                MakeVisible(row.Node.Parent.Row.Index)
            End If
        End If
        ' Puts the target about five rows below the top where possible. For example, r = 20 gives
        ' TopRow 15, and r = 3 gives 0.
        If scroll Then gridRespVals.TopRow = Math.Max(r-5, 0)
    End Sub

    Private Sub gridRespVals_MouseEnterCell (sender As Object, e As RowColEventArgs) Handles gridRespVals.MouseEnterCell
        Dim iColVal As Integer = gridRespVals.Cols("ResponseValue").Index
        ' Only the metric column gets tooltips, and row 0 is skipped.
        If iColVal <> e.Col OrElse e.Row = 0 Then Exit Sub
        Dim fv = TryCast( gridRespVals(e.Row, iColVal), ResponseValue )
        If fv Is Nothing Then
            Dim lv = TryCast( gridRespVals(e.Row, iColVal), String )
            ' Among label rows only "Aggregated Load" has its own tooltip. Other labels leave the
            ' tooltip as it was, and MouseLeaveCell hides it.
            If Not lv Is Nothing AndAlso lv.Equals( "Aggregated Load" ) Then 
                c1ToolTip.SetToolTip (gridRespVals, "Statistics for loads of all tiers aggregated into a single profile.")
            End If
            Return 
        End If
        ' Metric rows show the Display description of their enum value, which is empty for the
        ' load and tier metrics.
        c1ToolTip.SetToolTip(gridRespVals, fv.Description)
    End Sub

    Private Sub gridRespVals_MouseLeaveCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRespVals.MouseLeaveCell
        c1ToolTip.Hide()
    End Sub

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Each member's Display attribute supplies the short row name and the tooltip description.
    ''' CONSTRAINT has neither, so constraint rows rely on the name passed to IndexResponseValue.
    ''' </summary>
    Public Enum ResponseValueEnum
        <Display(Name:=Nothing, Description:=Nothing)> CONSTRAINT
        <Display(Name:="Fixed Cost", Description:="The total cost of all non-variable assets and components of this microgrid solution")> FIXED_COST
        <Display(Name:="Variable Cost", Description:="The portion of the total cost of this solution that is due to variable selections.")> VARIABLE_COST
        <Display(Name:="Total Cost", Description:="The total cost of all assets and components of this microgrid solution")> TOTAL_COST
        <Display(Name:="Total Diesel Generation", Description:="The total amount of diesel generation on this grid that is not subject to modification by the model.")> TOTAL_DIESEL_GENERATION
        <Display(Name:="Total Propane Generation", Description:="The total amount of propane generation on this grid that is not subject to modification by the model.")> TOTAL_PROPANE_GENERATION
        <Display(Name:="Total Natural Gas Generation", Description:="The total amount of natural gas generation on this grid that is not subject to modification by the model.")> TOTAL_NATURAL_GAS_GENERATION
        <Display(Name:="Total Solar Generation", Description:="The total amount of solar generation on this grid that is not subject to modification by the model.")> TOTAL_SOLAR_GENERATION
        <Display(Name:="Total Wind Generation", Description:="The total amount of wind generation on this grid that is not subject to modification by the model.")> TOTAL_WIND_GENERATION
        <Display(Name:="Min", Description:="The minimum amount of diesel used during any utility outage.")> DIESEL_FUEL_USE_MIN
        <Display(Name:="Max", Description:="The maximum amount of diesel used during any utility outage.")> DIESEL_FUEL_USE_MAX
        <Display(Name:="Average", Description:="The average amount of diesel used during any utility outage.")> DIESEL_FUEL_USE_AVERAGE
        <Display(Name:="Energy Rate", Description:="The rate of energy produced per gallon burned averaged over utility outages.")> DIESEL_FUEL_USE_RATE
        <Display(Name:="Overall Diesel Generator Efficiency", Description:="The time-averaged efficiency of all diesel generators on the grid")> OVERALL_DIESEL_EFFICIENCY
        <Display(Name:="Overall Diesel Generator Utilization", Description:="The time-averaged utilization of all diesel generators on the grid")> OVERALL_DIESEL_UTILIZATION
        <Display(Name:="Min", Description:="The minimum amount of propane used during any utility outage.")> PROPANE_FUEL_USE_MIN
        <Display(Name:="Max", Description:="The maximum amount of propane used during any utility outage.")> PROPANE_FUEL_USE_MAX
        <Display(Name:="Average", Description:="The average amount of propane used during any utility outage.")> PROPANE_FUEL_USE_AVERAGE
        <Display(Name:="Energy Rate", Description:="The rate of energy produced per gallon burned averaged over utility outages.")> PROPANE_FUEL_USE_RATE
        <Display(Name:="Overall Propane Generator Efficiency", Description:="The time-averaged efficiency of all propane generators on the grid")> OVERALL_PROPANE_EFFICIENCY
        <Display(Name:="Overall Propane Generator Utilization", Description:="The time-averaged utilization of all propane generators on the grid")> OVERALL_PROPANE_UTILIZATION
        <Display(Name:="Min", Description:="The minimum amount of natural gas used during any utility outage.")> NATURAL_GAS_USE_MIN
        <Display(Name:="Max", Description:="The maximum amount of natural gas used during any utility outage.")> NATURAL_GAS_USE_MAX
        <Display(Name:="Average", Description:="The average amount of natural gas used during any utility outage.")> NATURAL_GAS_USE_AVERAGE
        <Display(Name:="Energy Rate", Description:="The rate of energy produced per MMBTU burned averaged over utility outages.")> NATURAL_GAS_USE_RATE
        <Display(Name:="Overall Natural Gas Generator Efficiency", Description:="The time-averaged efficiency of all natural gas generators on the grid")> OVERALL_NATURAL_GAS_EFFICIENCY
        <Display(Name:="Overall Natural Gas Generator Utilization", Description:="The time-averaged utilization of all natural gas generators on the grid")> OVERALL_NATURAL_GAS_UTILIZATION
        <Display(Name:="Total Weight", Description:="The total weight of all assets and components of this microgrid solution")> TOTAL_WEIGHT
        <Display(Name:="Total Volume", Description:="The total volume of all assets and components of this microgrid solution")> TOTAL_VOLUME
        <Display(Name:="Min", Description:="")> LOAD_AGGREGATED_MIN
        <Display(Name:="Max", Description:="")> LOAD_AGGREGATED_MAX
        <Display(Name:="Average", Description:="")> LOAD_AGGREGATED_AVERAGE
        <Display(Name:="Overall Energy Availability", Description:="")> OVERALL_ENERGY_AVAILABILITY
        <Display(Name:="Total Load Served", Description:="")> TOTAL_LOAD_SERVED
        <Display(Name:="Total Load Not Served", Description:="")> LOAD_NOT_SERVED
        <Display(Name:="Min", Description:="The minimum spinning reserve rate that occurred during any utility outage.")> SPINNING_RESERVE_MIN
        <Display(Name:="Max", Description:="The maximum spinning reserve rate that occurred during any utility outage.")> SPINNING_RESERVE_MAX
        <Display(Name:="Average", Description:="The average spinning reserve rate over all utility outages.")> SPINNING_RESERVE_AVERAGE
        <Display(Name:="Min", Description:="The minimum amount of silent watch recorded for any deployment.")> SILENT_WATCH_MIN
        <Display(Name:="Max", Description:="The maximum amount of silent watch recorded for any deployment.")> SILENT_WATCH_MAX
        <Display(Name:="Average", Description:="The average amount of silent watch recorded for all deployments.")> SILENT_WATCH_AVERAGE
        <Display(Name:="Average", Description:="The average amount of solar power applied to load or to charging storage elements.")> SOLAR_APPLIED_AVERAGE
        <Display(Name:="Average", Description:="The average amount of wind power applied to load or to charging storage elements.")> WIND_APPLIED_AVERAGE
    End Enum

    ''' <summary>
    ''' One selectable metric. Its text, full name and units come from explicit values when given,
    ''' otherwise from the enum's attributes and the shared units table.
    ''' </summary>
    Public Class ResponseValue

        ''' <summary>
        ''' Maps every enum member to its units suffix, with leading spaces already included. Units
        ''' can therefore be appended directly to a number.
        ''' </summary>
        Protected Friend Shared ReadOnly RESPONSE_VALUE_UNITS As IReadOnlyDictionary( Of ResponseValueEnum, String )

        Shared Sub New()
            Dim kw = " " & UnitManager.Kilowatt.ToUnitString
            Dim kwh = " " & Driver.Units.KilowattHour.ToUnitString
            ' Capacity is the number of enum members. Every member is added once, so a lookup by
            ' Type always finds a key.
            Dim dict =  New Dictionary(Of ResponseValueEnum, String) (System.Enum.GetValues(GetType(ResponseValueEnum)).Length )
            dict.Add( ResponseValueEnum.CONSTRAINT, Nothing)
            dict.Add( ResponseValueEnum.FIXED_COST, " Dollars" )
            dict.Add( ResponseValueEnum.VARIABLE_COST, " Dollars" )
            dict.Add( ResponseValueEnum.TOTAL_COST, " Dollars" )
            dict.Add( ResponseValueEnum.TOTAL_DIESEL_GENERATION, kw )
            dict.Add( ResponseValueEnum.TOTAL_PROPANE_GENERATION, kw )
            dict.Add( ResponseValueEnum.TOTAL_NATURAL_GAS_GENERATION, kw )
            dict.Add( ResponseValueEnum.TOTAL_SOLAR_GENERATION, kw )
            dict.Add( ResponseValueEnum.TOTAL_WIND_GENERATION, kw )
            dict.Add( ResponseValueEnum.DIESEL_FUEL_USE_MIN, " gal per outage")
            dict.Add( ResponseValueEnum.DIESEL_FUEL_USE_MAX, " gal per outage" )
            dict.Add( ResponseValueEnum.DIESEL_FUEL_USE_AVERAGE, " gal per outage" )
            dict.Add( ResponseValueEnum.DIESEL_FUEL_USE_RATE, kwh & " / gal" )
            dict.Add( ResponseValueEnum.OVERALL_DIESEL_EFFICIENCY, "%" )
            dict.Add( ResponseValueEnum.OVERALL_DIESEL_UTILIZATION, "%" )
            dict.Add( ResponseValueEnum.PROPANE_FUEL_USE_MIN, " gal per outage" )
            dict.Add( ResponseValueEnum.PROPANE_FUEL_USE_MAX, " gal per outage" )
            dict.Add( ResponseValueEnum.PROPANE_FUEL_USE_AVERAGE, " gal per outage" )
            dict.Add( ResponseValueEnum.PROPANE_FUEL_USE_RATE, kwh & " / gal" )
            dict.Add( ResponseValueEnum.OVERALL_PROPANE_EFFICIENCY, "%" )
            dict.Add( ResponseValueEnum.OVERALL_PROPANE_UTILIZATION, "%" )
            dict.Add( ResponseValueEnum.NATURAL_GAS_USE_MIN, " MMBTU per outage" )
            dict.Add( ResponseValueEnum.NATURAL_GAS_USE_MAX, " MMBTU per outage" )
            dict.Add( ResponseValueEnum.NATURAL_GAS_USE_AVERAGE, " MMBTU per outage" )
            dict.Add( ResponseValueEnum.NATURAL_GAS_USE_RATE, " kWh / MMBTU" )
            dict.Add( ResponseValueEnum.OVERALL_NATURAL_GAS_EFFICIENCY, "%" )
            dict.Add( ResponseValueEnum.OVERALL_NATURAL_GAS_UTILIZATION, "%" )
            dict.Add( ResponseValueEnum.TOTAL_WEIGHT, " lbs" )
            dict.Add( ResponseValueEnum.TOTAL_VOLUME, " " & Driver.Units.CubicFoot.ToUnitString )
            dict.Add( ResponseValueEnum.LOAD_AGGREGATED_MIN, kw)
            dict.Add( ResponseValueEnum.LOAD_AGGREGATED_MAX, kw )
            dict.Add( ResponseValueEnum.LOAD_AGGREGATED_AVERAGE, kw )
            dict.Add( ResponseValueEnum.OVERALL_ENERGY_AVAILABILITY, "%" )
            dict.Add( ResponseValueEnum.TOTAL_LOAD_SERVED, kwh )
            dict.Add( ResponseValueEnum.LOAD_NOT_SERVED, kwh )
            dict.Add( ResponseValueEnum.SPINNING_RESERVE_MIN, "%" )
            dict.Add( ResponseValueEnum.SPINNING_RESERVE_MAX, "%" )
            dict.Add( ResponseValueEnum.SPINNING_RESERVE_AVERAGE, "%" )
            dict.Add( ResponseValueEnum.SILENT_WATCH_MIN, " hrs" )
            dict.Add( ResponseValueEnum.SILENT_WATCH_MAX, " hrs" )
            dict.Add( ResponseValueEnum.SILENT_WATCH_AVERAGE, " hrs" )
            dict.Add( ResponseValueEnum.SOLAR_APPLIED_AVERAGE, kwh )
            dict.Add( ResponseValueEnum.WIND_APPLIED_AVERAGE, kwh )
            RESPONSE_VALUE_UNITS = dict
        End Sub

        ''' <summary>
        ''' Category is the group heading used by CompleteName. Units, when given, override the
        ''' shared table.
        ''' </summary>
        Public Sub New(type As ResponseValueEnum, Optional category As String = Nothing, Optional units As String = Nothing)
            _Type = type
            Me.Category = category
            _units = units
        End Sub

        Public Sub New(type As ResponseValueEnum)
            Me.New(type, Nothing, Nothing)
        End Sub

        Protected Property Name As String = Nothing
        Protected Property Category As String = Nothing
        Public ReadOnly Property Type As ResponseValueEnum

        ''' <summary>
        ''' Falls back from the explicit Name to the enum's Display Name, and finally to an empty
        ''' string. A CONSTRAINT with no name therefore displays as "".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = Me.Name
            If s Is Nothing Then s = GetEnumDisplayValue(Of ResponseValueEnum)( _Type, "Name" )
            If s Is Nothing Then s = String.Empty
            Return s
        End Function

        ''' <summary>
        ''' Prefixes the category when there is one. For example, category "Diesel Fuel Use" and
        ''' name "Min" give "Diesel Fuel Use: Min", while Fixed Cost gives just "Fixed Cost".
        ''' </summary>
        Public Overridable Function CompleteName() As String
            Return If(Me.Category Is Nothing, String.Empty, Me.Category & ": ") & Me.ToString
        End Function

        Public ReadOnly Property Description() As String
            Get
                Return GetEnumDisplayValue(Of ResponseValueEnum)(Me.Type, "Description")
            End Get
        End Property

        Protected _units As String = Nothing
        Public ReadOnly Property Units() As String
            Get
                Dim s = _units
                ' Explicit units take precedence over the table. A Nothing entry such as
                ' CONSTRAINT's becomes an empty string.
                If s Is Nothing Then s = ResponseValue.RESPONSE_VALUE_UNITS( Me.Type ) 
                If s Is Nothing Then s = String.Empty
                Return s
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A metric tied to a position. Index is the constraint's position for CONSTRAINT rows and the
    ''' tier priority for the load-service rows.
    ''' </summary>
    Public Class IndexResponseValue
        Inherits ResponseValue

        Public Sub New(type As ResponseValueEnum, index As Int32, name As String, category As String, units As String)
            MyBase.New (type, category, units)
            _Index = index
            ' Name is set after the base constructor, which leaves it Nothing. A Nothing name
            ' falls back to the enum's Display Name in ToString.
            Me.Name = name
        End Sub
        Public ReadOnly Property Index() As Int32
            Get
                Return _Index
            End Get
        End Property
        Private _Index As Int32

    End Class


End Class
