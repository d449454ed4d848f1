' Builds and paints a tree-structured FlexGrid that shows, for each technology option, which
' suboption is scheduled in every time interval of the current solution's upgrade map. When a
' constraint is picked, its per-interval effects are broken out beneath each option. The two
' extractor services and the view manager's current solution feed RebuildGrid, which
' RefreshContents runs after settings, checkboxes, the constraint combo or the solution flag
' NeedIdleRefresh. RebuildGrid writes option rows, Option Total rows, per-suboption subtotal and
' component rows and a final constraint grand-total block, and RowStates carries tree expand
' states across rebuilds. Option rows are owner-drawn as rounded gradient bars, hatched where the
' solver's design space keeps the option fixed, while mouse handlers add Ctrl-drag panning, Ctrl
' or Shift wheel zoom and scroll, tooltips and a header arrow that shows or hides the second fixed
' column.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports TMO.Common
Imports TMO.Workspace
Imports TMO.UI
Imports TMO.UI.ResultView
Imports C1.Win.C1FlexGrid


''' <summary>
''' Displays a grid of upgrade schedule information with optional overlaid constraint
''' </summary>
Public Class ucScheduleGanttWithConstraintOverlay
    Inherits ucViewManaged

#Region " Private members "

    ''' <summary>
    ''' Source of the upgrade map provider for a solution; RebuildGrid, GetDateRange and the
    ''' UpgradeMapProvider property all resolve timeframes through it.
    ''' </summary>
    Private _upgMapExt As IUpgradeMapProviderExtractor
    ''' <summary>
    ''' Source of the response set whose usable constraints fill the combo; both extractors must be
    ''' set for IsConfigured to be true.
    ''' </summary>
    Private _respSetExt As IResponseSetExtractor

    ''' <summary>
    ''' Shared by every instance and not disposed here; DrawSuboptionCell strokes each option bar's
    ''' outline path with it.
    ''' </summary>
    Private Shared BORDER_PEN As New Pen(Color.Black, 1)

    Private ReadOnly _redraw As Boolean = True

    ''' <summary>
    ''' Constraint whose effects are broken out under each option; while Nothing the grid shows only
    ''' schedule rows and ManageControls hides the overlay toolbar items.
    ''' </summary>
    Private _overlaidCon As Constraint

    ' Fields for panning support
    Private _panning As Boolean = False
    ''' <summary>
    ''' One-shot flag: armed when a plain press lands on a suboption cell so the grid's next
    ''' BeforeScroll is cancelled, then cleared by that handler.
    ''' </summary>
    Private _cancelScroll As Boolean = False
    ''' <summary>
    ''' Last mouse position seen while Ctrl-panning; each MouseMove scrolls by the difference from
    ''' it and then replaces it.
    ''' </summary>
    Private _lastMousePt As Point = New Point(-1, -1)
    ''' <summary>
    ''' True once the user zooms with Ctrl+wheel; while set, grid and column resizes no longer
    ''' redistribute widths, until DistributeGridColumns runs from Fit to Width and clears it.
    ''' </summary>
    Private _customWidth As Boolean = False

    ''' <summary>
    ''' Selection captured when the mouse goes down on the header expand arrow and reselected on
    ''' mouse up, so toggling the fixed columns does not move the selection.
    ''' </summary>
    Private _prevSel As Object = Nothing

#End Region ' Private members

#Region " Public properties "

    ''' <summary>
    ''' Accessor to give access to the grid contained within the tabular view
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Grid() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return gridBreakdown
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the service that returns response sets from a system configuration.
    ''' </summary>
    <Browsable(False)> _
    Public Property ResponseSetExtractor As IResponseSetExtractor
        Get
            Return _respSetExt
        End Get
        Set(value As IResponseSetExtractor)
            ' Reassigning the same instance does nothing, avoiding a combo reload and a rebuild.
            If value Is _respSetExt Then Return

            _respSetExt = value
            ' The current overlay is remembered and cleared so ReloadConstraintCombo can reselect
            ' a constraint with the same StringID from the new source, or fall back to Cost.
            Dim overlaidCon = _overlaidCon
            _overlaidCon = Nothing
            ReloadConstraintCombo(overlaidCon)

            ' Only marks the view stale; the grid is rebuilt later through RefreshContents.
            NeedIdleRefresh = True
            ManageControls()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the service that returns upgrade maps from a system configuration.
    ''' </summary>
    <Browsable(False)> _
    Public Property UpgradeMapProviderExtractor As IUpgradeMapProviderExtractor
        Get
            Return _upgMapExt
        End Get
        Set(value As IUpgradeMapProviderExtractor)
            ' Same sequence as the ResponseSetExtractor setter: skip on the same instance,
            ' re-resolve the overlay by name, then flag a refresh and update toolbar visibility.
            If value Is _upgMapExt Then Return

            _upgMapExt = value
            Dim overlaidCon = _overlaidCon
            _overlaidCon = Nothing
            ReloadConstraintCombo(overlaidCon)

            NeedIdleRefresh = True
            ManageControls()
        End Set
    End Property

#End Region ' Public properties

#Region " Constructor "

    ''' <summary>
    ''' Creates a new instance of the upgrade schedule grid control
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new instance of the upgrade schedule grid control connected to the specified view manager.
    ''' </summary>
    ''' <param name="viewMgr">View manager with which to associate</param>
    ''' <param name="respSetExtractor">Service that returns response sets from a system configuration</param>
    ''' <param name="upgMapExt">Service that returns upgrade maps from a system configuration</param>
    Public Sub New(viewMgr As ResultViewManager, respSetExtractor As IResponseSetExtractor, upgMapExt As IUpgradeMapProviderExtractor)

        ' The base class receives the view manager; the extractors are stored directly without
        ' reloading the constraint combo, which OnLoad does once the control loads.
        MyBase.New(viewMgr)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _respSetExt = respSetExtractor
        _upgMapExt = upgMapExt

        ' Defers the first grid build to the idle refresh.
        NeedIdleRefresh = True
    End Sub

#End Region ' Constructor

#Region " Public methods "

    ''' <summary>
    ''' Refreshes the whole grid after rebuilding its contents
    ''' </summary>
    Public Sub RebuildGrid()
        If Not _redraw Then Return

        ' Remembers whether column 1 is shown (treated as shown when the grid has fewer than two
        ' columns) so the rebuilt grid keeps the same expanded or collapsed fixed columns.
        Dim expandFixed = gridBreakdown.Cols.Count < 2 OrElse gridBreakdown.Cols(1).Visible

        ' BeginUpdate suspends repainting while rows and columns are rewritten; the Finally block
        ' ends it even when the early return below is taken.
        gridBreakdown.BeginUpdate()
        Try
            Dim cfgSln = myViewMgr.CurrentSolution
            ' Without both extractors or a current solution only the fixed header rows are kept.
            If Not IsConfigured OrElse cfgSln Is Nothing Then
                gridBreakdown.Rows.Count = gridBreakdown.Rows.Fixed
                Return
            End If

            Dim respSet = _respSetExt.ResponseSet(cfgSln, Nothing)
            Dim upgMapProv = _upgMapExt.UpgradeMapProvider(cfgSln)

            ' Option rows default to twice the grid's default height; once data rows exist, the
            ' first data row's current height is reused so a Ctrl+wheel zoom survives the rebuild.
            Dim rowHeight = 2 * gridBreakdown.Rows.DefaultSize
            ' keepRowStates is true only when the grid has no data rows; then no states are
            ' captured and the tree is opened to level 2 at the end, otherwise the states read
            ' through RowStates are reapplied after rebuilding.
            Dim keepRowStates = True
            With gridBreakdown.Rows
                If .Count > .Fixed Then
                    rowHeight = .Item(.Fixed).Height
                    keepRowStates = False
                End If
            End With

            Dim prevRowStates = If(keepRowStates, Nothing, RowStates)

            Dim fixedColCount = gridBreakdown.Cols.Fixed
            Dim fixedRowCount = gridBreakdown.Rows.Fixed
            ' All data rows are dropped here and appended again option by option below.
            gridBreakdown.Rows.Count = fixedRowCount

            ' Component rows only appear with an overlay constraint, each also gated by its
            ' checkbox.
            Dim includeOverlay = Not _overlaidCon Is Nothing
            Dim includeImplementation = includeOverlay AndAlso ckbIncImpl.Checked
            Dim includeSustainment = includeOverlay AndAlso ckbIncSust.Checked
            Dim includeSalvage = includeOverlay AndAlso ckbIncSalv.Checked

            ' The interval list drives both the columns and every row's values; it is indexed by
            ' column offset and enumerated in the same order throughout.
            Dim tfProv = upgMapProv.TimeframeProvider
            Dim tis = tfProv.EnumerateTimeframeRanges()
            ' Grand-total accumulators across all options, one per component, each seeded with a
            ' zero value over the provider's whole date range so adding to any interval starts
            ' from 0.
            Dim implTotals As DateRangeMap(Of Double) = Nothing
            If includeImplementation Then
                implTotals = New DateRangeMap(Of Double)(tis.Count, True)
                implTotals.AddLastNoConflict(tfProv.DateRange, 0, False)
            End If
            Dim sustTotals As DateRangeMap(Of Double) = Nothing
            If includeSustainment Then
                sustTotals = New DateRangeMap(Of Double)(tis.Count, True)
                sustTotals.AddLastNoConflict(tfProv.DateRange, 0, False)
            End If
            Dim salvTotals As DateRangeMap(Of Double) = Nothing
            If includeSalvage Then
                salvTotals = New DateRangeMap(Of Double)(tis.Count, True)
                salvTotals.AddLastNoConflict(tfProv.DateRange, 0, False)
            End If

            ' Rows per suboption block: one subtotal row plus one per included component. Example:
            ' overlay with Implementation and Sustainment checked gives 1+1+1+0 = 3; with no
            ' overlay it is 0.
            Dim numOverlayRows = (If(includeOverlay, 1, 0) + If(includeImplementation, 1, 0) + If(includeSustainment, 1, 0) +
                                  If(includeSalvage, 1, 0))

            ' Build the columns
            Dim numTi = tfProv.NumTimeIntervals
            ' One column per time interval after the fixed columns; each header shows the
            ' formatted range and UserData keeps the DateRange for tooltips.
            Dim colCount = fixedColCount + numTi
            gridBreakdown.Cols.Count = colCount
            gridBreakdown.Rows(0).Format = ""   ' Ensure doesn't interfere with merging, etc...

            ' Tuple holding the date format plus descriptors for open-ended ranges, as taken by
            ' the two-argument FormatDateRange.
            Dim dateFmt = UtilFuncs.GetColumnDateFormat(tfProv)

            For col = fixedColCount To colCount - 1
                With gridBreakdown.Cols(col)
                    .AllowResizing = False
                    .Item(0) = FormatDateRange(tis(col - fixedColCount), dateFmt)
                    .UserData = tis(col - fixedColCount)
                End With
            Next

            ' Now populate the rows
            Dim irow = fixedRowCount
            ' Column 0 merges so an option's name can span rows; options come from the provider's
            ' base upgrade maps, each mapping time intervals to a suboption.
            gridBreakdown.Cols(0).AllowMerging = True
            For Each kvp In upgMapProv.GetBaseUpgradeMaps()
                ' Per-interval sum of all this option's suboption totals, written to its Option
                ' Total row after the suboption loop.
                Dim optTotals As DateRangeMap(Of Double) = Nothing
                If includeOverlay Then
                    optTotals = New DateRangeMap(Of Double)(tis.Count, True)
                    optTotals.AddLastNoConflict(tfProv.DateRange, 0, False)
                End If

                ' Track the set of choices within this option scenario, sum of option rows, and sum of overlay rows
                Dim subOpts As Common.Collections.HashSet(Of TechnologySuboption) = Nothing
                ' Counts that drive extending saved expand states: numTrue counts suboptions
                ' recorded as expanded, numFalse those with no recorded state; suboptions recorded
                ' as collapsed add to neither.
                Dim numTrue = 0, numFalse = 0
                Dim exp As Common.Collections.Dictionary(Of Object, Boolean) = Nothing
                ' exp is this option's expand states from the previous build, or Nothing on a
                ' first build or for an option not shown before.
                If (prevRowStates IsNot Nothing) Then prevRowStates.TryGetValue(kvp.Key, exp)
                If includeOverlay Then
                    ' A suboption appears once for each interval it covers, so a set keyed on its
                    ' unique identifier collects each distinct suboption only once.
                    subOpts = New Common.Databinding.UIDHashSet(Of TechnologySuboption)(kvp.Value.Count)
                    For Each subOpt In kvp.Value.Values
                        ' Avoid duplicates (may get mapped to multiple time intervals -- use the suboption's unique identifier in the set)
                        If Not subOpts.Contains(subOpt) Then
                            subOpts.Add(subOpt)

                            If exp IsNot Nothing Then
                                Dim isExp = False
                                If Not exp.TryGetValue(subOpt, isExp) Then
                                    numFalse += 1
                                Else
                                    numTrue += If(isExp, 1, 0)
                                End If
                            End If
                        End If
                    Next
                End If

                Dim tag As String = kvp.Key.StringID
                ' Adds the option row and, with an overlay, its Option Total row; suboption block
                ' rows are added later inside the loop.
                gridBreakdown.Rows.Count += If(includeOverlay, 2, 1)
                ' The option goes in both fixed columns so merging joins them into one cell while
                ' column 1 is visible.
                gridBreakdown(irow, 0) = kvp.Key
                gridBreakdown(irow, 1) = kvp.Key

                If includeOverlay Then gridBreakdown(irow + 1, 0) = "Option Total"

                ' Index of this option's Option Total row, kept because irow moves past the
                ' suboption blocks before the totals are written.
                Dim totalRow = irow + 1

                With gridBreakdown.Rows(irow)
                    .AllowMerging = True
                    ' With an overlay the option row is a level-0 tree node and the Option Total
                    ' row a level-1 node; without one, rows are plain and cannot collapse.
                    .IsNode = includeOverlay
                    If includeOverlay Then .Node.Level = 0
                    .Height = rowHeight
                    .TextAlign = TextAlignEnum.CenterCenter
                End With

                If includeOverlay Then
                    With gridBreakdown.Rows(irow + 1)
                        .IsNode = True
                        .Node.Level = 1
                        .Style = gridBreakdown.Styles("GrandTotal")
                        .TextAlign = TextAlignEnum.CenterCenter
                    End With
                End If

                ' Suboption of each time interval
                Dim icol = fixedColCount
                ' Each interval cell holds the suboption object itself; the row allows merging so
                ' runs of the same suboption can join, and OwnerDrawCell paints them as bars.
                For Each ti In tis
                    Dim subOpt = kvp.Value.Item(ti)
                    gridBreakdown(irow, icol) = subOpt
                    icol += 1
                Next

                ' Add subrows for suboption breakdown and totals
                If includeOverlay Then
                    Dim hasExp = Not (exp Is Nothing)
                    ' allTrue holds when at least one suboption was recorded expanded and none was
                    ' recorded collapsed. Example: 3 suboptions, 2 recorded True and 1 unrecorded
                    ' give numTrue 2, numFalse 1, sum 3, so the new suboption is added as
                    ' expanded.
                    Dim allTrue = (numTrue > 0 AndAlso (numFalse + numTrue = subOpts.Count))

                    For Each subOpt In subOpts
                        ' Optionally record the expanded state of this option
                        If hasExp AndAlso allTrue AndAlso Not exp.ContainsKey(subOpt) Then exp.Add(subOpt, True)

                        Dim effMatrix = subOpt.ConstraintEffects(_overlaidCon)

                        ' Add the subrows of this suboption (subtotal and effect breakdown)
                        gridBreakdown.Rows.Count += numOverlayRows
                        ' Each suboption block starts at irow+2, just below the Option Total row,
                        ' because irow moves down by numOverlayRows after every suboption; its
                        ' first row is the level-2 subtotal node keyed by the suboption.
                        With gridBreakdown.Rows(irow + 2)
                            .Item(0) = subOpt
                            .IsNode = True
                            .Node.Level = 2
                            .Style = gridBreakdown.Styles("Subtotal0")
                            .TextAlign = TextAlignEnum.CenterCenter
                        End With

                        ' Centres the component rows irow+3 through irow+numOverlayRows+1; with
                        ' numOverlayRows 3, r runs from 3 to 4.
                        For r = 3 To 3 + numOverlayRows - 2
                            With gridBreakdown.Rows(irow + r)
                                .TextAlign = TextAlignEnum.CenterCenter
                            End With
                        Next
                        gridBreakdown(irow + 2, 1) = "Subtotal"
                        ' Component labels go in column 1 in the fixed order Implementation,
                        ' Sustainment, Salvage, the same order the value loop below writes in.
                        Dim ir = irow + 3
                        If includeImplementation Then
                            gridBreakdown(ir, 1) = "Implementation"
                            ir += 1
                        End If
                        If includeSustainment Then
                            gridBreakdown(ir, 1) = "Sustainment"
                            ir += 1
                        End If
                        If includeSalvage Then
                            gridBreakdown(ir, 1) = "Salvage"
                            ir += 1
                        End If

                        ' This suboption's effects on the overlaid constraint, one lookup per
                        ' component indexed by interval below; components not included stay
                        ' Nothing and are never indexed.
                        Dim implEff = If(includeImplementation, _overlaidCon.GetRelevantEffects(Of TechnologySuboption)(kvp.Value, subOpt, Constraint.CALCULATION_COMPONENTS.Implementation), Nothing)
                        Dim sustEff = If(includeSustainment, _overlaidCon.GetRelevantEffects(Of TechnologySuboption)(kvp.Value, subOpt, Constraint.CALCULATION_COMPONENTS.Sustainment), Nothing)
                        Dim salvEff = If(includeSalvage, _overlaidCon.GetRelevantEffects(Of TechnologySuboption)(kvp.Value, subOpt, Constraint.CALCULATION_COMPONENTS.Salvage), Nothing)
                        Dim icolSo = fixedColCount
                        For Each ti In tis
                            ' Excluded components count as 0. Example: implementation 3,
                            ' sustainment 1 and salvage unchecked give a subtotal of 4 here, added
                            ' to the option total and to the implementation and sustainment grand
                            ' totals.
                            Dim implVal = If(includeImplementation, implEff(ti), 0.0)
                            Dim sustVal = If(includeSustainment, sustEff(ti), 0.0)
                            Dim salvVal = If(includeSalvage, salvEff(ti), 0.0)
                            Dim totalVal = implVal + sustVal + salvVal

                            gridBreakdown(irow + 2, icolSo) = totalVal

                            ' ir restarts at the first component row for every interval so each
                            ' column writes its values to the rows carrying the matching labels.
                            ir = irow + 3    ' Start below the totals
                            If includeImplementation Then
                                gridBreakdown(ir, icolSo) = implVal
                                implTotals(ti) += implVal
                                ir += 1
                            End If
                            If includeSustainment Then
                                gridBreakdown(ir, icolSo) = sustVal
                                sustTotals(ti) += sustVal
                                ir += 1
                            End If
                            If includeSalvage Then
                                gridBreakdown(ir, icolSo) = salvVal
                                salvTotals(ti) += salvVal
                                ir += 1
                            End If

                            optTotals(ti) += totalVal

                            icolSo += 1
                        Next

                        ' Moves down to where the next suboption's block will start.
                        irow += numOverlayRows
                    Next ' Suboption in optionSuboptions

                    ' Now record totals for this option
                    icol = fixedColCount
                    ' Writes the option's per-interval sums into the Option Total row saved
                    ' earlier.
                    For Each ti In tis
                        gridBreakdown(totalRow, icol) = optTotals(ti)
                        icol += 1
                    Next
                End If

                ' Skips the option row and its Option Total row; with the per-suboption advances,
                ' an option with 2 distinct suboptions and numOverlayRows 3 takes 2 + 2*3 = 8
                ' rows.
                irow += If(includeOverlay, 2, 1)
            Next ' Option/Suboption context in upgrade maps

            ' Add grand totals
            gridBreakdown.Rows.Count += numOverlayRows
            ' The grand-total block reuses numOverlayRows rows: a level-0 row named after the
            ' constraint with the overall total, then one labelled row per included component.
            ' Without an overlay numOverlayRows is 0, so no rows were added just above.
            If includeOverlay Then
                ' Record grand total row
                Dim totRow = irow
                gridBreakdown(totRow, 0) = _overlaidCon.StringID
                With gridBreakdown.Rows(totRow)
                    .TextAlign = TextAlignEnum.CenterCenter
                    ' StyleNew gives the row its own style, so the cyan background is not applied
                    ' to a shared named style.
                    .StyleNew.BackColor = Color.Cyan
                    .IsNode = True
                    .Node.Level = 0
                End With
                totRow += 1 ' Skip down for totals

                If includeImplementation Then
                    gridBreakdown(totRow, 1) = "Implementation Total"
                    With gridBreakdown.Rows(totRow)
                        .TextAlign = TextAlignEnum.CenterCenter
                        .StyleNew.BackColor = Color.LightCyan
                    End With
                    totRow += 1
                End If

                If includeSustainment Then
                    gridBreakdown(totRow, 1) = "Sustainment Total"
                    With gridBreakdown.Rows(totRow)
                        .TextAlign = TextAlignEnum.CenterCenter
                        .StyleNew.BackColor = Color.LightCyan
                    End With
                    totRow += 1
                End If

                If includeSalvage Then
                    gridBreakdown(totRow, 1) = "Salvage Total"
                    With gridBreakdown.Rows(totRow)
                        .TextAlign = TextAlignEnum.CenterCenter
                        .StyleNew.BackColor = Color.LightCyan
                    End With
                    totRow += 1
                End If

                ' Export the grand totals
                Dim icol = 2
                ' Values are written from column 2 onward, one column per interval, going down
                ' from the constraint row: overall total first, then each included component in
                ' the usual order.
                For Each ti In tis
                    totRow = irow
                    Dim implVal = If(includeImplementation, implTotals(ti), 0.0)
                    Dim sustVal = If(includeSustainment, sustTotals(ti), 0.0)
                    Dim salvVal = If(includeSalvage, salvTotals(ti), 0.0)
                    Dim totalVal = implVal + sustVal + salvVal

                    gridBreakdown(totRow, icol) = totalVal
                    totRow += 1

                    If includeImplementation Then
                        gridBreakdown(totRow, icol) = implVal
                        totRow += 1
                    End If

                    If includeSustainment Then
                        gridBreakdown(totRow, icol) = sustVal
                        totRow += 1
                    End If

                    If includeSalvage Then
                        gridBreakdown(totRow, icol) = salvVal
                        totRow += 1
                    End If

                    icol += 1
                Next

            End If

            ' Autosize the "Subopt" idx column
            gridBreakdown.AutoSizeCols(0, 1, 0)

            ' Be sure to expand/collapse column 1 to match "Combined" column in SubSchedulingView
            If expandFixed Then
                ' Reapplies the remembered fixed-column state; both helpers also redistribute
                ' widths unless the user has zoomed.
                ExpandFixedCols()
            Else
                CollapseFixedCols()
            End If

            ' Clears the cursor row so no data row is left current after the rebuild.
            gridBreakdown.Row = -1

            If keepRowStates Then
                ' On a first build the tree is opened to level 2; otherwise the states captured
                ' before the rows were cleared are reapplied by matching option and row key.
                C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel(gridBreakdown, 2, False) ' If least initialized, expand totals
            Else
                RowStates = prevRowStates
            End If
        Finally
            gridBreakdown.EndUpdate()
        End Try

        ' Pull in the first design space (needed to extract suboption validity)
        Dim solvrInfos = myViewMgr.SolverRunInfos
        ' The design space feeds the hatching in DrawSuboptionCell: with exactly one solver run it
        ' comes from that run, otherwise from the current solution's run when there is one; in any
        ' other case the previous _dSpace stays.
        If solvrInfos.Count = 1 Then
            _dSpace = solvrInfos(0).Solver.GetDesignSpace()
        Else
            Dim solnInfo = myViewMgr.CurrentSolutionInfo
            Dim solvr = solnInfo?.RunInfo
            If Not solvr Is Nothing Then _dSpace = solvr.Solver.GetDesignSpace()
        End If
    End Sub

    ''' <summary>
    ''' Every refresh is a full rebuild through RebuildGrid.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        RebuildGrid()
    End Sub

#End Region ' Public methods

#Region " Overrides "

    ''' <inheritdoc />
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Nothing below runs in the Windows Forms designer.
        If DesignMode Then Return

        ' Fills the combo and picks the initial overlay, Cost when usable; setting the combo's
        ' index here can already raise SelectedIndexChanged.
        ReloadConstraintCombo(Nothing)

        ' Header cells in the two fixed columns get identical single-space text so the grid merges
        ' them into one cell per header row.
        For r = 0 To gridBreakdown.Rows.Fixed - 1
            gridBreakdown(r, 0) = " "
            gridBreakdown(r, 1) = " "
            gridBreakdown.Rows(r).AllowMerging = True
            gridBreakdown.Rows(r).TextAlign = TextAlignEnum.CenterCenter
        Next

        NeedIdleRefresh = True

        ManageControls()
    End Sub

    ''' <inheritdoc />
    Protected Overrides ReadOnly Property IsConfigured As Boolean
        Get
            ' Both extractors are required on top of the base conditions; RebuildGrid,
            ' GetDateRange and ReloadConstraintCombo dereference them after checking this.
            Return (MyBase.IsConfigured AndAlso (Not _respSetExt Is Nothing) AndAlso (Not _upgMapExt Is Nothing))
        End Get
    End Property

#End Region ' Overrides

#Region " Private types and methods "

    ''' <summary>
    ''' Design space of the relevant solver run, set at the end of RebuildGrid; while Nothing,
    ''' DrawSuboptionCell paints bars without any hatching.
    ''' </summary>
    Private _dSpace As DesignSpace

    ''' <summary>
    ''' Gets or sets the expand states of the tree rows, grouped by option
    ''' </summary>
    Private Property RowStates() As Common.Collections.Dictionary(Of TechnologyOption, Common.Collections.Dictionary(Of Object, Boolean))
        Get
            ' Walks data rows top to bottom tracking the latest option in column 0; each tree-node
            ' row from there on is recorded under that option, keyed by its column-0 object (the
            ' option, the Option Total text or the suboption), with its Expanded flag.
            Dim optStates As New Common.Databinding.UIDDictionary(Of TechnologyOption, Common.Collections.Dictionary(Of Object, Boolean))(20)

            Dim fixedColCount = gridBreakdown.Cols.Fixed

            ' With no interval columns there is nothing to record, so an empty map is returned.
            If gridBreakdown.Cols.Count <= fixedColCount Then Return optStates

            With gridBreakdown.Rows
                Dim curOpt As TechnologyOption = Nothing
                For r = .Fixed To .Count - 1
                    With .Item(r)
                        Dim keyObj = .Item(0)
                        Dim opt = TryCast(keyObj, TechnologyOption)
                        If Not opt Is Nothing Then
                            curOpt = opt
                        End If

                        ' Rows before the first option have no owning option and are skipped.
                        If curOpt Is Nothing Then Continue For

                        Dim optionSuboptionRowStates As Common.Collections.Dictionary(Of Object, Boolean) = Nothing
                        If Not optStates.TryGetValue(curOpt, optionSuboptionRowStates) Then
                            optionSuboptionRowStates = New Common.Collections.Dictionary(Of Object, Boolean)(opt.Suboptions.Count * 4 + 2)
                            optStates.Add(curOpt, optionSuboptionRowStates)
                        End If

                        ' Component rows are not tree nodes and carry no state.
                        If Not .IsNode Then Continue For

                        optionSuboptionRowStates.Add(keyObj, .Node.Expanded)
                    End With
                Next
            End With

            Return optStates
        End Get
        Set(value As Common.Collections.Dictionary(Of TechnologyOption, Common.Collections.Dictionary(Of Object, Boolean)))
            ' Reapplies states with the same row walk as the getter; a node whose option or key
            ' has no recorded state ends up collapsed.
            Dim fixedColCount = gridBreakdown.Cols.Fixed

            If gridBreakdown.Cols.Count <= fixedColCount Then Return

            With gridBreakdown.Rows
                Dim curOpt As TechnologyOption = Nothing
                For r = .Fixed To .Count - 1
                    With .Item(r)
                        Dim keyObj = .Item(0)
                        Dim opt = TryCast(keyObj, TechnologyOption)
                        If Not opt Is Nothing Then
                            ' Record new option
                            curOpt = opt
                        End If

                        If curOpt Is Nothing Then Continue For

                        Dim optionSuboptionRowStates As Common.Collections.Dictionary(Of Object, Boolean) = Nothing
                        value.TryGetValue(curOpt, optionSuboptionRowStates)

                        If Not .IsNode Then Continue For

                        Dim isExp = False
                        If Not optionSuboptionRowStates Is Nothing AndAlso
                            Not optionSuboptionRowStates.TryGetValue(keyObj, isExp) Then isExp = False

                        .Node.Expanded = isExp
                    End With
                Next
            End With
        End Set
    End Property

    ''' <summary>
    ''' Returns a human readable string for the DateRange
    ''' </summary>
    ''' <param name="dr">DateRange to format for human interpretation</param>
    ''' <returns>
    ''' String representation of the date range for intended use when displaying
    ''' </returns>
    Private Function FormatDateRange(dr As DateRange) As String
        ' Uses the current provider's column date format; TimeframeProvider is Nothing when no
        ' solution or extractor is available.
        Dim tfProv = TimeframeProvider
        Return UtilFuncs.FormatDateRange(tfProv, dr, UtilFuncs.GetColumnDateFormat(tfProv))
    End Function

    ''' <summary>
    ''' Returns a human readable string for the DateRange
    ''' </summary>
    ''' <param name="dr">DateRange to format for human interpretation</param>
    ''' <param name="formatTup">Tuple specifying the date format expected in the first element of formatTup; this function assumes the second and third elements of the Tuple specify the Before and After descriptor for incomplete ranges</param>
    ''' <returns>
    ''' String representation of the date range for intended use when displaying
    ''' </returns>
    Private Function FormatDateRange(dr As DateRange, formatTup As Common.Tuples.Tuple(Of String, String, String)) As String
        Return UtilFuncs.FormatDateRange(TimeframeProvider, dr, formatTup.First, formatTup.Second, formatTup.Third)
    End Function

    Private ReadOnly Property UpgradeMapProvider() As IUpgradeMapProvider
        Get
            ' Resolves the provider afresh on every access and returns Nothing when the view
            ' manager, current solution or extractor is missing.
            If myViewMgr Is Nothing Then Return Nothing

            Dim cfgSln = myViewMgr.CurrentSolution
            If cfgSln Is Nothing Then Return Nothing

            If _upgMapExt Is Nothing Then Return Nothing

            Return _upgMapExt.UpgradeMapProvider(cfgSln)
        End Get
    End Property

    Private ReadOnly Property TimeframeProvider As ITimeframeProvider
        Get
            Dim upgMapProv = UpgradeMapProvider
            Return If(upgMapProv Is Nothing, Nothing, upgMapProv.TimeframeProvider)
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="DateRange"/> of a column of 
    ''' the current <see cref="UpgradeMap"/>/<see cref="TimeframeProvider"/>.
    ''' </summary>
    ''' <param name="ofCol">Column to get date range
    ''' </param>
    ''' <returns>
    ''' <see cref="DateRange"/> of the column in the <see cref="TimeframeProvider"/>.
    ''' If there is no current system configuration, then <c>Nothing</c> is returned.
    ''' </returns>
    Private Function GetDateRange(ofCol As Integer) As DateRange
        ' Inverse of GetColOf: the column index minus the fixed-column count indexes the
        ' provider's timeframe ranges. Example: with 2 fixed columns, column 5 maps to range index
        ' 3.
        If Not IsConfigured OrElse myViewMgr.CurrentSolution Is Nothing Then Return Nothing

        Dim cfgSln = myViewMgr.CurrentSolution
        Dim upgMapProv = _upgMapExt.UpgradeMapProvider(cfgSln)
        Dim tfProv = upgMapProv.TimeframeProvider
        Dim ranges = tfProv.EnumerateTimeframeRanges()
        Dim numFixedCol = gridBreakdown.Cols.Fixed

        Return ranges(ofCol - numFixedCol)
    End Function

    Private Function GetColOf(d As Date) As Integer
        Dim tfProv = TimeframeProvider
        If tfProv Is Nothing Then Return -1

        ' Counts the time intervals from the provider's start date to d and offsets by the fixed
        ' columns. Example: with 2 fixed columns, a difference of 3 intervals maps to column 5; -1
        ' means no provider.
        Dim tiDiff = tfProv.NumTimeIntervals(tfProv.StartDate, d, True)
        Return gridBreakdown.Cols.Fixed + tiDiff
    End Function

    Private Sub gridBreakdown_BeforeMouseDown(sender As Object, e As BeforeMouseDownEventArgs) Handles gridBreakdown.BeforeMouseDown
        ' A press on the header expand arrow keeps the current selection for MouseUp to restore
        ' and skips the panning setup.
        Dim inExpand = HitExpandImage(e.X, e.Y)

        _prevSel = If(inExpand, CObj(gridBreakdown.Selection), Nothing)

        If inExpand Then Return

        ' Setup for panning (CTRL + mouse) at this cell (if allowed)
        With gridBreakdown
            ' Ctrl+press starts panning; BeforeSelChange then blocks selection changes until
            ' MouseUp clears _panning.
            Dim mkCombo = (Control.ModifierKeys And Keys.Control) <> 0
            If mkCombo Then
                _lastMousePt = New Point(e.X, e.Y)
                _panning = True
            Else
                ' A plain press on a suboption cell arms _cancelScroll so the next scroll the grid
                ' raises is cancelled once; presses outside the cells or on other content leave it
                ' unarmed.
                Dim hitTst = .HitTest(e.X, e.Y)
                If hitTst.Row < 0 OrElse hitTst.Row >= .Rows.Count OrElse
                    hitTst.Column >= .Cols.Count OrElse hitTst.Column < 0 Then Return

                Dim subOpt = TryCast(.Item(hitTst.Row, hitTst.Column), TechnologySuboption)
                If subOpt Is Nothing Then Return
                _cancelScroll = True
            End If
        End With
    End Sub

    Private Sub gridBreakdown_BeforeSelChange(sender As Object, e As RangeEventArgs) Handles gridBreakdown.BeforeSelChange
        ' Keeps the selection still while Ctrl-dragging so the drag only scrolls.
        If _panning Then
            e.Cancel = True
        End If
    End Sub

    Private Sub gridBreakdown_MouseMove(sender As Object, e As Windows.Forms.MouseEventArgs) Handles gridBreakdown.MouseMove
        If _panning Then
            ' Scroll by difference
            Dim newPt = e.Location
            ' The scroll offset moves by the mouse delta, so content follows the pointer; zero
            ' movement returns before the reference point is updated.
            Dim deltaX As Integer = newPt.X - _lastMousePt.X
            Dim deltaY As Integer = newPt.Y - _lastMousePt.Y
            If deltaX = 0 AndAlso deltaY = 0 Then Return

            Dim sp = gridBreakdown.ScrollPosition
            gridBreakdown.ScrollPosition = New Point(sp.X + deltaX, sp.Y + deltaY)

            _lastMousePt = e.Location
        Else
            With gridBreakdown
                Dim hitTst = .HitTest(e.Location)
                ' Tooltips: data cells show the suboption with its interval, fixed columns show
                ' the option's notes, and anything else, header rows included, clears the tooltip.
                If hitTst.Row >= .Rows.Fixed AndAlso hitTst.Row < .Rows.Count Then
                    If hitTst.Column < .Cols.Count Then
                        If hitTst.Column >= .Cols.Fixed Then
                            ' In a grid cell -- display tooltips
                            Dim dr As DateRange = TryCast(.Cols(hitTst.Column).UserData, DateRange)
                            Dim subOpt = TryCast(.Item(hitTst.Row, hitTst.Column), TechnologySuboption)
                            SetToolTip(subOpt, dr)
                        ElseIf hitTst.Column >= 0 Then
                            Dim opt = TryCast(.Item(hitTst.Row, hitTst.Column), TechnologyOption)
                            SetToolTip(opt)
                        Else
                            toolTip.SetToolTip(gridBreakdown, Nothing)
                        End If
                    Else
                        toolTip.SetToolTip(gridBreakdown, Nothing)
                    End If
                Else
                    toolTip.SetToolTip(gridBreakdown, Nothing)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Shows the notes of an option as the grid's tooltip
    ''' </summary>
    ''' <param name="tecOpt">TechnologyOption in the grid</param>
    ''' <param name="setNothing">Whether to clear the tooltip when there is nothing to show</param>
    ''' <returns>
    ''' The option's notes, or an empty string if there are none
    ''' </returns>
    Private Function SetToolTip(tecOpt As TechnologyOption, Optional setNothing As Boolean = True) As String
        ' Missing or empty notes count as nothing to show; the tooltip is cleared only when
        ' setNothing is true.
        If tecOpt Is Nothing OrElse String.IsNullOrEmpty(tecOpt.Notes) Then
            If setNothing Then toolTip.SetToolTip(gridBreakdown, Nothing)
            Return String.Empty
        End If

        ' Notes are HTMLified for display, while the plain notes are returned.
        toolTip.SetToolTip(gridBreakdown, Common.Util.UtilFuncs.HTMLify(tecOpt.Notes, True))
        Return tecOpt.Notes
    End Function

    ''' <summary>
    ''' Shows a suboption, its option, full date range and notes as the grid's tooltip
    ''' </summary>
    ''' <param name="subOpt">TechnologySuboption in the grid</param>
    ''' <param name="dr">DateRange associated with grid column</param>
    ''' <param name="setNothing">Whether to clear the tooltip when there is nothing to show</param>
    ''' <returns>
    ''' The tooltip text, or an empty string if there is none
    ''' </returns>
    Private Function SetToolTip(subOpt As TechnologySuboption, dr As DateRange, Optional setNothing As Boolean = True) As String
        If Not subOpt Is Nothing AndAlso Not dr Is Nothing Then
            Dim upgMapProv = UpgradeMapProvider
            Dim tecOpt = subOpt.Option
            ' Text is the suboption's name, "of", the option's name, then the full date range the
            ' upgrade map gives this suboption for the hovered interval, and the notes after a
            ' blank line built from br tags.
            Dim tipText = subOpt.StringID & " of " & tecOpt.StringID

            tipText &= " "
            tipText &= upgMapProv.GetFullDateRange(subOpt, dr).ToString()

            If Not String.IsNullOrEmpty(subOpt.Notes) Then
                tipText &= $"<br><br>{Common.Util.UtilFuncs.HTMLify(subOpt.Notes, True)}"
            End If

            toolTip.SetToolTip(gridBreakdown, tipText)
            Return tipText
        End If

        If setNothing Then toolTip.SetToolTip(gridBreakdown, Nothing)
        Return String.Empty
    End Function

    Private Sub gridBreakdown_MouseUp(sender As Object, e As Windows.Forms.MouseEventArgs) Handles gridBreakdown.MouseUp
        ' Ends any pan and restores the selection saved when the press landed on the expand arrow.
        _panning = False

        ' Preserve any selection, if any
        If Not _prevSel Is Nothing Then gridBreakdown.Select(CType(_prevSel, CellRange))
        _prevSel = Nothing
    End Sub

    Private Sub gridBreakdown_BeforeScroll(sender As Object, e As RangeEventArgs) Handles gridBreakdown.BeforeScroll
        ' Consumes the one-shot flag: cancels this scroll when BeforeMouseDown armed it, then
        ' disarms it so later scrolls proceed.
        e.Cancel = _cancelScroll
        _cancelScroll = False
    End Sub

    Private Sub gridBreakdown_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridBreakdown.AfterScroll
        ' Mirrors the flag, which BeforeScroll has normally cleared already.
        e.Cancel = _cancelScroll
    End Sub

    Private Sub PerformScale(e As Windows.Forms.MouseEventArgs, horizontal As Boolean, vertical As Boolean)
        ' Both flags false means there is nothing to scale.
        If Not horizontal AndAlso Not vertical Then Return

        ' Each wheel notch shrinks sizes to 5/6 or grows them by 6/5, with at least a 1-pixel step
        ' and a 1-pixel floor; entries sized -1 use the grid default and are skipped.
        Const s As Single = 5 / 6  ' 5/6th

        With gridBreakdown
            .BeginUpdate()
            Try

                If (e.Delta < 0) Then

                    If vertical Then
                        With .Rows
                            For r = .Fixed To .Count - 1
                                Dim row = .Item(r)
                                If (row.Height = -1) Then Continue For

                                ' Example: height 30 becomes min(25, 29) = 25; height 3 becomes
                                ' min(2.5, 2) = 2, so small sizes still shrink a pixel at a time
                                ' until they reach 1.
                                row.Height = CInt(Math.Max(Math.Min(row.Height * s, row.Height - 1), 1))
                            Next
                        End With
                    End If

                    If horizontal Then
                        With .Cols
                            For c = .Fixed To .Count - 1
                                Dim col = .Item(c)
                                If (col.Width = -1) Then Continue For

                                col.Width = CInt(Math.Max(Math.Min(col.Width * s, col.Width - 1), 1))
                            Next
                        End With
                    End If

                    ' Marks sizes as user-chosen so resize events stop redistributing widths.
                    _customWidth = True

                Else
                    If vertical Then
                        With .Rows
                            For r = .Fixed To .Count - 1
                                Dim row = .Item(r)
                                If (row.Height = -1) Then Continue For

                                ' Example: height 30 becomes max(36, 31) = 36; height 2 becomes
                                ' max(2.4, 3) = 3, so tiny sizes still grow.
                                row.Height = CInt(Math.Max(Math.Max(row.Height * (1 / s), row.Height + 1), 1))
                            Next
                        End With
                    End If

                    If horizontal Then
                        With .Cols
                            For c = .Fixed To .Count - 1
                                Dim col = .Item(c)
                                If (col.Width = -1) Then Continue For

                                col.Width = CInt(Math.Max(Math.Max(col.Width * (1 / s), col.Width + 1), 1))
                            Next
                        End With
                    End If

                    _customWidth = True
                End If
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    Private Sub PerformHorizontalScroll(e As Windows.Forms.MouseEventArgs)
        If e.Delta = 0 Then Return

        ' One notch scrolls by the width of the first interval column; a positive delta, the wheel
        ' turned away from the user, uses the negated width.
        Dim d As Integer = gridBreakdown.Cols.Item(gridBreakdown.Cols.Fixed).Width
        If e.Delta > 0 Then d = -d

        Dim sp = gridBreakdown.ScrollPosition
        gridBreakdown.ScrollPosition = New Point(sp.X + d, sp.Y)
    End Sub

    Private Sub gridBreakdown_MouseWheel(sender As Object, e As Windows.Forms.MouseEventArgs) Handles gridBreakdown.MouseWheel
        Dim mkCtrl = (Control.ModifierKeys And Keys.Control) <> 0
        Dim mkShift = (Control.ModifierKeys And Keys.Shift) <> 0
        ' Only wheel moves with Ctrl or Shift are handled here.
        If e.Delta = 0 OrElse (Not mkCtrl AndAlso Not mkShift) Then Return

        ' Ctrl zooms columns, plus rows unless Shift is also held; Shift alone scrolls
        ' horizontally.
        If mkCtrl Then
            PerformScale(e, True, Not mkShift)
        ElseIf mkShift Then
            PerformHorizontalScroll(e)
        End If
    End Sub

    Private Sub gridBreakdown_OwnerDrawCell(sender As Object, e As OwnerDrawCellEventArgs) Handles gridBreakdown.OwnerDrawCell
        ' Fixed row or column -- use defaults
        If e.Col < gridBreakdown.Cols.Fixed OrElse e.Row < gridBreakdown.Rows.Fixed Then
            e.Handled = False ' Use defaults
            Return
        End If

        ' See if we know about this row
        Dim tecOpt As TechnologyOption = TryCast(gridBreakdown(e.Row, 0), TechnologyOption)
        Dim tecVar As TechnologyVariable = TryCast(gridBreakdown(e.Row, 0), TechnologyVariable)
        ' Only rows whose column 0 holds an option, the schedule rows, are custom drawn; subtotal,
        ' component and total rows fall back to default drawing.
        If Not tecOpt Is Nothing Then
            DrawSuboptionCell(e, tecOpt)
            Return
        End If

        e.Handled = False
    End Sub

    ' Subrows will be dates
    Private Sub DrawSuboptionCell(e As OwnerDrawCellEventArgs, tecOpt As TechnologyOption)
        ' Cells that do not hold a suboption keep default drawing.
        Dim subOpt = TryCast(gridBreakdown(e.Row, e.Col), TechnologySuboption)

        If subOpt Is Nothing Then
            e.Handled = False
            Return
        End If

        ' Highlight the baseline suboption
        Dim isBaselineSubOpt = subOpt.IsBaselineSuboption
        Dim curTimeProvider = subOpt.InnerTimeProvider
        ' isFirstDate is true when this cell's interval starts on the suboption's own start date;
        ' a baseline suboption starting here gets every corner rounded.
        Dim isFirstDate = (curTimeProvider.StartDate = GetDateRange(e.Col).Lower)
        Dim roundCorners = If(isBaselineSubOpt AndAlso isFirstDate, UtilFuncs.RectangleCorners.All,
                              UtilFuncs.RectangleCorners.Right Or UtilFuncs.RectangleCorners.BottomRight)
        ' Merged range of this cell: when it reaches the last column every corner is rounded,
        ' otherwise the left corners are added; the two corner sets are combined with Or.
        Dim rng = gridBreakdown.GetMergedRange(e.Row, e.Col)
        Dim roundCorners2 = If(rng.c2 = gridBreakdown.Cols.Count - 1, UtilFuncs.RectangleCorners.All,
                               UtilFuncs.RectangleCorners.Left Or UtilFuncs.RectangleCorners.BottomLeft)
        ' Baseline suboptions fill white to light yellow, others white to light steel blue; the
        ' returned rectangle bounds the hatching, and the outline path is stroked and disposed
        ' below.
        Dim pr = DrawGradientCell(e, Color.White, If(isBaselineSubOpt, Color.LightYellow, Color.LightSteelBlue), roundCorners Or roundCorners2)
        Dim r = pr.First, gph = pr.Second
        ' Hatching marks where the design space keeps this option from changing; it needs _dSpace.
        If Not _dSpace Is Nothing Then
            ' Use the parent option of a shared model option for the validity check
            Dim curOpt = tecOpt
            Dim smap = _dSpace.SubMap(tecOpt.Owner)
            ' For a shared model option the parent option and its owner's sub-map are used
            ' instead.
            If TypeOf tecOpt Is SharedModelTechnologyOption Then
                curOpt = CType(tecOpt, SharedModelTechnologyOption).Parent
                smap = _dSpace.SubMap(curOpt.Owner)
            End If

            ' Single-update options are checked once for the whole option, multi-choice options
            ' interval by interval.
            If curOpt.IsSingleUpdate Then
                Dim scsmap = smap.SingleChoiceOptionDesignSpaceMap
                ' A constant option is hatched across the whole bar.
                Dim isFixed = scsmap.IsConstant(curOpt)
                If isFixed Then
                    ' Hatch full area
                    HatchArea(e.Graphics, Color.MistyRose, Color.Transparent, r)
                ElseIf isFirstDate Then
                    ' Search for rule-based constraint
                    Dim numScs = scsmap.TotalOptionChoiceIndices(scsmap.OptionVariable(curOpt))
                    ' Finds the earliest date among the option's non-baseline choices, starting
                    ' from the suboption's end date and stopping early once the start date is
                    ' reached.
                    Dim dttm As DateTime = curTimeProvider.EndDate
                    For i = 0 To numScs - 1
                        Dim choice = scsmap.GetOptionChoice(curOpt, i)
                        If choice.First Is curOpt.BaselineSuboption Then Continue For

                        dttm = Common.Numeric.MathExt.Min(dttm, choice.Second)

                        If dttm = curTimeProvider.StartDate Then Exit For
                    Next

                    ' When that earliest date lies after the start, the area from column 0 through
                    ' the column of the interval just before it is hatched as one rectangle.
                    If dttm > curTimeProvider.StartDate Then
                        ' Merges leave holes, so draw abutting and then rectangle 
                        Dim icol = GetColOf(curTimeProvider.IncrementDate(dttm, -1))
                        Dim rect = GetCellOnlyBounds(r.Top, r.Height, 0)
                        rect = Rectangle.Union(rect, GetCellOnlyBounds(r.Top, r.Height, icol))

                        HatchArea(e.Graphics, Color.MistyRose, Color.Transparent, rect)
                    End If
                End If
            Else
                ' Walks the merged columns, joining consecutive intervals where IsConstant holds
                ' into one rectangle, hatched when a run ends and once more after the loop for a
                ' run reaching the last column.
                Dim hadNfbd = False
                Dim rect As New Rectangle
                Dim numCols = rng.c2 - rng.c1 + 1
                Dim startRect = gridBreakdown.GetCellRect(e.Row, e.Col)
                ' Offset between the column's Left and the painted cell's left edge; it is
                ' subtracted from every column rectangle so runs are placed relative to the cell
                ' being drawn.
                Dim startRectOffset = gridBreakdown.Cols.Item(e.Col).Left - startRect.Left
                For ti = rng.c1 To rng.c2
                    Dim dr = GetDateRange(ti)
                    Dim col = gridBreakdown.Cols(ti)

                    Dim isNotFixedByDates = smap.MultiChoiceOptionDesignSpaceMap.IsConstant(curOpt, dr.Lower)

                    If isNotFixedByDates AndAlso Not hadNfbd Then
                        ' New section found, grab new cell rect
                        rect = GetCellOnlyBounds(r.Top, r.Height, ti)
                        rect.Location = New Point(rect.X - startRectOffset, rect.Top)
                    ElseIf isNotFixedByDates AndAlso hadNfbd Then
                        Dim srect = GetCellOnlyBounds(r.Top, r.Height, ti)
                        srect.Location = New Point(srect.X - startRectOffset, srect.Top)
                        rect = Rectangle.Union(srect, rect)
                        rect = Rectangle.Intersect(rect, r) ' Clip to border
                    ElseIf Not isNotFixedByDates AndAlso hadNfbd Then
                        ' Completed a no-chge succession, so hatch the section
                        HatchArea(e.Graphics, Color.MistyRose, Color.Transparent, rect)
                        rect = New Rectangle
                    End If
                    hadNfbd = isNotFixedByDates
                Next

                ' Flush out straggler
                If hadNfbd Then HatchArea(e.Graphics, Color.MistyRose, Color.Transparent, rect)
            End If
        End If

        ' Content is drawn last, over the gradient, hatching and outline, and Handled stops the
        ' grid painting the cell again.
        e.Style.TextAlign = TextAlignEnum.CenterCenter
        e.Graphics.DrawPath(BORDER_PEN, gph)
        gph.Dispose()

        e.DrawCell(DrawCellFlags.Content)
        e.Handled = True
    End Sub

    Private Function GetCellOnlyBounds(top As Integer, height As Integer, colIndex As Integer) As Rectangle
        ' Bounds of a single column at the given vertical position, from the column's Left and
        ' Width rather than the merged cell rectangle.
        Dim col As C1.Win.C1FlexGrid.Column = gridBreakdown.Cols(colIndex)
        Return New Rectangle(col.Left, top, col.Width, height)
    End Function

    Private Sub ManageControls()
        ' These toolbar items appear only when a constraint is overlaid and the view is
        ' configured; without an overlay the rows are not tree nodes, so expand and collapse have
        ' nothing to act on.
        Dim isVis = Not _overlaidCon Is Nothing AndAlso IsConfigured
        cspControls.Visible = isVis
        tssExpandCollapse.Visible = isVis
        tssExpColFromFitWidth.Visible = isVis

        tsbExpandAll.Visible = isVis
        tsbCollapseAll.Visible = isVis
        tsbExpandTo1.Visible = isVis
        tsbExpandTo2.Visible = isVis
    End Sub

    ''' <summary>
    ''' Draws a cell with a vertical gradient fill between c1 and c2
    ''' </summary>
    ''' <param name="e">The grid OwnerDrawCellEventArgs instance</param>
    ''' <param name="c1">Color1</param>
    ''' <param name="c2">Color2</param>
    ''' <param name="roundCorners">Corners to round</param>
    Private Function DrawGradientCell(ByVal e As OwnerDrawCellEventArgs, ByVal c1 As Color, ByVal c2 As Color, Optional roundCorners As UtilFuncs.RectangleCorners = UtilFuncs.RectangleCorners.All) As Common.Util.Pair(Of Rectangle, GraphicsPath)
        ' Bump up top and bottom within the cell bounds
        Dim adjust As Integer = CInt(0.1 * e.Bounds.Height)
        ' Inset is 10% of the height at top and bottom, applied only when some height remains.
        ' Example: height 20 gives adjust 2, so r is 16 high and starts 2 pixels lower.
        Dim r As Rectangle = e.Bounds
        If 2 * adjust < r.Height Then
            r.Height -= (2 * adjust)
            r.Y += adjust
        End If

        ' Setup the linear gradient brush
        Dim lgb As New LinearGradientBrush(r, c1, c2, LinearGradientMode.Vertical)

        ' Draw the cell image
        Dim roundFactor As Single = 0.25F * Math.Min(r.Width, r.Height)
        ' Corner radius is a quarter of the smaller side; the caller owns and disposes the
        ' returned path.
        Dim path = UtilFuncs.DrawRoundedRectangle(r, roundFactor, roundCorners)
        e.Graphics.FillPath(lgb, path)
        lgb.Dispose()

        Return Common.Util.UtilFuncs.MakePair(r, path)
    End Function

    Private Sub HatchArea(g As Graphics, c1 As Color, c2 As Color, bnds As Rectangle)
        ' Adjust for scroll loc
        Dim xscroll = gridBreakdown.ScrollPosition.X
        ' Bounds are shifted by the horizontal scroll position, and nothing is drawn when the
        ' result lies wholly left of the origin.
        bnds.Offset(xscroll, 0)
        If bnds.Right < 0 Then Return

        ' Horizontal-brick hatch of c1 over c2; callers pass MistyRose over Transparent so the
        ' gradient shows through.
        Dim hbr As New HatchBrush(HatchStyle.HorizontalBrick, c1, c2)
        g.FillRectangle(hbr, bnds)
        hbr.Dispose()
    End Sub

    ''' <summary>
    ''' Expands all tree nodes in constraint overlay visual
    ''' </summary>
    ''' <param name="sender">The event source</param>
    ''' <param name="e">The event arguments</param>
    Private Sub tsbExpandAll_Click(sender As Object, e As EventArgs) Handles tsbExpandAll.Click
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridBreakdown, True)
    End Sub

    ''' <summary>
    ''' Collapses all tree nodes in constraint overlay visual
    ''' </summary>
    ''' <param name="sender">The event source</param>
    ''' <param name="e">The event arguments</param>
    Private Sub tsbCollapseAll_Click(sender As Object, e As EventArgs) Handles tsbCollapseAll.Click
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridBreakdown, True)
    End Sub

    Private Sub gridBreakdown_Resize(sender As Object, e As EventArgs) Handles gridBreakdown.Resize
        ' If resized, then perform auto-sizing (as column(s) formerly set)
        If _customWidth Then Exit Sub
        ' Runs on every resize until the user zooms.
        DistributeGridColumns()
    End Sub

    Private Sub DistributeGridColumns()
        ' Spread the available width evenly over the non-fixed columns
        Dim gridRight = gridBreakdown.ClientRectangle.Right
        ' Space used by the fixed columns is taken as the right edge of the row-0 cell in column
        ' 1.
        Dim fRight = gridBreakdown.GetCellRect(0, 1, False).Right
        gridBreakdown.BeginUpdate()
        Try
            With gridBreakdown.Cols
                If .Count > .Fixed Then
                    ' Available width is split evenly and the last column made 1 pixel narrower.
                    ' Example: 600 pixels over 12 columns gives 50 each and 49 for the last.
                    Dim w As Integer = CInt(Math.Max(gridRight - fRight, 0) / (.Count - .Fixed))
                    For c = .Fixed To .Count - 2
                        .Item(c).Width = w
                    Next
                    .Item(.Count - 1).Width = w - 1 ' Okay to be 1 px. short
                End If
            End With
        Finally
            gridBreakdown.EndUpdate()
        End Try

        ' Distributing restores automatic sizing, so later resizes redistribute again.
        _customWidth = False
    End Sub

    Private Sub tsbExpandTo1_Click(sender As Object, e As EventArgs) Handles tsbExpandTo1.Click
        C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel(gridBreakdown, 1, True)
    End Sub

    Private Sub tsbExpandTo2_Click(sender As Object, e As EventArgs) Handles tsbExpandTo2.Click
        C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel(gridBreakdown, 2, True)
    End Sub

    Private Sub ReloadConstraintCombo(Optional prevCon As Constraint = Nothing)
        ' Without a view manager the combo is left untouched.
        If myViewMgr Is Nothing Then Return

        Dim cfgSln = myViewMgr.CurrentSolution

        comboConstraint.BeginUpdate()
        Try
            ' Matching is by StringID because the new response set can hold different constraint
            ' objects.
            Dim prevResp = If(prevCon Is Nothing, String.Empty, prevCon.StringID)
            Dim selIdx = 0
            comboConstraint.Items.Clear()

            ' Early returns leave the combo empty; Finally still ends the update.
            If Not IsConfigured OrElse cfgSln Is Nothing Then Return

            Dim respSet = _respSetExt.ResponseSet(cfgSln, Nothing)
            If respSet Is Nothing Then Return

            Dim costCon As Constraint = Nothing
            ' The previous constraint is restored by name if still usable; the loop also notes the
            ' constraint named Cost, but stops at the first match.
            For Each con In respSet.Constraints
                If con.StringID = prevResp AndAlso IsUsable(con) Then
                    _overlaidCon = con
                    Exit For
                End If
                If con.StringID = "Cost" Then costCon = con
            Next

            ' Cost is the fallback overlay when nothing was restored.
            If _overlaidCon Is Nothing AndAlso IsUsable(costCon) Then _overlaidCon = costCon

            ' Add Cost first
            If Not costCon Is Nothing AndAlso IsUsable(costCon) Then comboConstraint.Items.Add(costCon)

            ' Repopulate the combo
            For Each con In respSet.Constraints
                ' Cost is listed first and the rest in response-set order; selIdx records the
                ' overlaid constraint's position and otherwise stays 0.
                If Not IsUsable(con) OrElse con Is costCon Then Continue For
                If con Is _overlaidCon Then selIdx = comboConstraint.Items.Count
                comboConstraint.Items.Add(con)
            Next

            ' Setting SelectedIndex raises SelectedIndexChanged, which assigns _overlaidCon from
            ' the selected item and flags a refresh.
            If comboConstraint.Items.Count > 0 Then comboConstraint.SelectedIndex = selIdx
        Finally
            comboConstraint.EndUpdate()
        End Try

    End Sub

    Private Shared ReadOnly Property IsUsable(con As Constraint) As Boolean
        Get
            ' Usable means selected, evaluated internally and not the constraint named Total
            ' Probability; Nothing is never usable.
            Return Not con Is Nothing AndAlso con.IsSelected AndAlso
                   con.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal AndAlso
                   con.StringID <> "Total Probability"
        End Get
    End Property

    Private Sub ckbInc_CheckedChanged(sender As Object, e As EventArgs) Handles ckbIncSust.CheckedChanged, ckbIncImpl.CheckedChanged, ckbIncSalv.CheckedChanged
        ' A checkbox change only flags a rebuild; component rows change on the next refresh.
        NeedIdleRefresh = True
    End Sub

    Private Sub comboConstraint_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboConstraint.SelectedIndexChanged
        ' Once loaded, the combo's selection decides the overlay; Nothing when no item is
        ' selected.
        _overlaidCon = CType(comboConstraint.SelectedItem, Constraint)

        NeedIdleRefresh = True
        ManageControls()
    End Sub

    Private Sub tsbFit2Width_Click(sender As Object, e As EventArgs) Handles tsbFit2Width.Click
        DistributeGridColumns()
    End Sub

    Private Sub gridBreakdown_AfterResizeColumn(sender As Object, e As RowColEventArgs) Handles gridBreakdown.AfterResizeColumn
        ' If resized, then perform auto-sizing (as column(s) formerly set)
        If _customWidth Then Exit Sub
        DistributeGridColumns()
    End Sub

    Private Sub tsbCopySched_Click(sender As Object, e As EventArgs) Handles tsbCopySched.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridToClipboard(gridBreakdown)
    End Sub

    Private Sub tsbPrintSched_Click(sender As Object, e As EventArgs) Handles tsbPrintSched.Click
        C1Common.FlexGrid.UtilFuncs.PrintGrid(gridBreakdown, PrintGridFlags.FitToPage Or PrintGridFlags.ShowPageSetupDialog Or PrintGridFlags.ShowPreviewDialog Or PrintGridFlags.ShowPrintDialog, "Grid", "", "")
    End Sub

    Private Sub myViewMgr_CurrentSolutionChanged(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
        ' A solution change only flags a rebuild.
        NeedIdleRefresh = True
    End Sub

    Private Function FindDesiredSolution() As KeyValuePair(Of SolverRunInfo, SOSUpgradeConfiguration)
        ' Currently this isn't strictly what is displayed in case all of a sudden others are added etc...
        Dim currentOverallFitness = Double.MinValue

        Dim sri As SolverRunInfo = Nothing
        Dim sln As SOSUpgradeConfiguration = Nothing
        For Each kvp In myViewMgr.AllCurrentViewSolutions
            For Each soln In kvp.Value
                Dim fit = 0.0
                If soln.TransformedResponses.TryGetValue("Overall Fitness", fit) Then
                    If fit > currentOverallFitness Then
                        currentOverallFitness = fit
                        sri = kvp.Key
                        sln = soln
                    End If
                End If
            Next
        Next

        Return New KeyValuePair(Of SolverRunInfo, SOSUpgradeConfiguration)(sri, sln)
    End Function

    Private Sub gridBreakdown_MouseClick(sender As Object, e As MouseEventArgs) Handles gridBreakdown.MouseClick
        ' Hit triangle
        Dim inExpand = HitExpandImage(e.X, e.Y)
        ' Only a click on the header arrow toggles the second fixed column.
        If Not inExpand Then Return

        ' Toggle expand/collapse
        Dim expandFixed = gridBreakdown.Cols(1).Visible
        If expandFixed Then
            CollapseFixedCols()
        Else
            ExpandFixedCols()
        End If
    End Sub

    Private Sub ExpandFixedCols()

        gridBreakdown.Cols(1).Visible = True
        gridBreakdown.AutoSizeCol(0)
        ' The header shows the MovePrevious image while column 1 is visible and the MoveNext image
        ' while it is hidden.
        gridBreakdown.SetCellImage(0, 0, My.Resources.DataContainer_MovePreviousHS)

        If Not _customWidth Then DistributeGridColumns()
    End Sub

    Private Sub CollapseFixedCols()

        Dim arrowWidth = My.Resources.DataContainer_MovePreviousHS.Width

        gridBreakdown.Cols(1).Visible = False
        ' Column 0 shrinks to the arrow's width plus 2 pixels so only the toggle image stays
        ' visible.
        gridBreakdown.Cols(0).Width = arrowWidth + 2
        gridBreakdown.SetCellImage(0, 0, My.Resources.DataContainer_MoveNextHS)

        If Not _customWidth Then DistributeGridColumns()
    End Sub

    Private Function HitExpandImage(x As Integer, y As Integer) As Boolean
        ' Only hittable in most outer option name column
        With gridBreakdown
            If .Cols.Count < 2 OrElse .Rows.Count < 1 Then Return False

            Dim hitTst = .HitTest(x, y)
            ' Only header row 0 within the two fixed columns can hit.
            If hitTst.Row <> 0 OrElse hitTst.Column > 1 Then Return False

            Dim arrowWidth = My.Resources.DataContainer_MovePreviousHS.Width
            Dim fixedRight = If(.Cols(1).Visible, .Cols(1).Right, .Cols(0).Right)

            ' A hit needs x within the last arrowWidth pixels before the right edge of the visible
            ' fixed area. Example: right edge 120 and arrow width 16 accept x from 104 to 119.
            Return x < fixedRight AndAlso Not x < fixedRight - arrowWidth
        End With
    End Function

#End Region ' Private types and methods
End Class
