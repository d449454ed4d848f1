' Shows and edits the state of a ResultViewManager: its visibility, selection, highlight and color
' filter lists, a tree of structures, the selected time periods and solver run infos, and the
' current solution. The grids are filled from the manager's collections, and user checks, edits
' and combo picks are written back to the manager. The manager's events then re-check or reload
' the grids. While the form sets checks or selections itself, the matching handlers are detached
' so the two directions do not feed each other in a loop. The current solution is picked through a
' cascade of combos: run info, then iteration, then configuration, with the configuration combo
' mirrored on a toolstrip. A one-shot timer started in OnLoad switches the form into a mini mode,
' where its panels move into drop-downs of a toolstrip that joins the MDI parent's top panel; the
' full-mode button moves them back.
Imports C1.Win.C1FlexGrid
Imports Common.GUI.Util
Imports DRANONO
Imports Common.Logging.GUI
Imports C1.Win.C1Command
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports C1.Win.C1FlexGrid.CheckEnum

''' <summary>
''' Every Handles clause on myViewMgr is wired to whatever manager the field holds, so the
''' constructors must supply it before the form loads.
''' </summary>
Public Class frmViewManager
    Inherits TMOForm

#Region " Variables & Constructors "
    ''' <summary>
    ''' Declared WithEvents so the many Handles myViewMgr.* clauses below attach automatically;
    ''' setting it to Nothing in OnFormClosed detaches all of them at once.
    ''' </summary>
    Protected WithEvents myViewMgr As ResultViewManager
    ''' <summary>
    ''' False lists the system's selected models at the top level; True lists models owned by each
    ''' structure node under that node. Toggled by btnChangeStructOrg and read by
    ''' ReloadStructureGrid and LoadStructureGrid.
    ''' </summary>
    Private _structByAssign As Boolean = False
    ''' <summary>
    ''' Set whenever the structure grid is rebuilt or the selected structures change, and consumed
    ''' once in OnApplicationIdle, so a burst of changes costs a single re-check pass.
    ''' </summary>
    Private _needsStructCheckReset As Boolean = False
    Private _origSize As Size = Nothing
    ''' <summary>
    ''' Extractor for the "Overall Fitness" response, handed to FindHighestValueSolution by the
    ''' find-highest-fitness buttons.
    ''' </summary>
    Private ReadOnly _ofValExtract As New TransformedResponseValueExtractor("Overall Fitness")
    ''' <summary>
    ''' Shown by gridSRIs_ValidateEdit when a typed weight does not parse or is not above zero.
    ''' </summary>
    Protected Shared ReadOnly MMInvalidWeight As New LogMessageManager(GraphicalMessageManager.Style.OK_CANCEL, _
                                                                       New Size(500, 125), _
                                                                       New Common.Logging.Log(Common.Logging.LogCategories.Information, _
                                                         "The Weight input must be a real number greater than 0"), _
                                                                       "", "", -1, True, False, "Weight Change Canceled")
    ''' <summary>
    ''' Shown by btnEditManual_Click when the manager has no current solution to hand to the manual
    ''' editor.
    ''' </summary>
    Protected Shared ReadOnly MMNoCurrSol As New LogMessageManager(GraphicalMessageManager.Style.OK_CANCEL, New Size(500, 125), New Common.Logging.Log(Common.Logging.LogCategories.Information, "You must choose a current solution in order to perform manual editing."), "", "", -1, True, False, "Please Choose a Solution to Edit")

    'Must use InitializeComponent here
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Same as the three-argument constructor with no parent form.
    ''' </summary>
    Public Sub New(ByVal viewMgr As ResultViewManager, ByVal manProxy As ManualEditingPlotProxy)
        MyClass.New(Nothing, viewMgr, manProxy)
    End Sub
    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager, ByVal manProxy As ManualEditingPlotProxy)
        ' The base form receives its own fresh undo stack, together with change detector and saver
        ' objects of the Null kinds.
        MyBase.New(parent, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
        InitializeComponent()
        Me.myViewMgr = viewMgr
        ' A Nothing proxy keeps both manual-edit buttons disabled (see OnLoad and
        ' ManageManualEditingButton).
        _manualProxy = manProxy

    End Sub
#End Region

#Region " Form Overriden  Properties and Methods "

    Public ReadOnly Property ViewManager() As ResultViewManager
        Get
            Return Me.myViewMgr
        End Get
    End Property
    Public ReadOnly Property MiniModeToolStrip() As ToolStrip
        Get
            Return tsMiniMode
        End Get
    End Property

    ''' <summary>
    ''' Binds every grid and combo to the manager, fills the time-period, run-info and structure
    ''' grids, syncs the current-solution controls, then prepares the mini-mode strip and starts the
    ''' timer that switches into mini mode.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'add the FlexGrid Helper onto the visibility and selection filter grids
        AddHandler gridVisFilters.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        ' Keeps the row index column of the two bound filter grids numbered as rows come and go.
        AddHandler gridSelFilters.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices

        'fix form texts
        Me.ManageFormTitle()

        'fix the tool tip on the little "identifier" button on the tool strip
        Me.ManageToolStripIDToolTip()

        'fix combo
        RemoveHandler comboCurrSolSRI.SelectedValueChanged, AddressOf Me.comboCurrSolSRI_SelectedValueChanged
        ' The SelectedValueChanged handler is detached while the data source is set and the
        ' selection is cleared, so binding does not reload the iteration and configuration combos;
        ' the combo starts with no run info chosen.
        comboCurrSolSRI.DataSource = Me.myViewMgr.SelectedRunInfos
        comboCurrSolSRI.SelectedItem = Nothing
        AddHandler comboCurrSolSRI.SelectedValueChanged, AddressOf Me.comboCurrSolSRI_SelectedValueChanged

        panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable


        'load all grids
        Me.gridVisFilters.DataSource = Me.myViewMgr.VisibilityFilters
        Me.gridSelFilters.DataSource = Me.myViewMgr.SelectionFilters
        Me.gridHilFilters.DataSource = Me.myViewMgr.HighlightFilters
        Me.gridColFilters.DataSource = Me.myViewMgr.ColorFilters
        Me.ReloadTimePeriodGrid()
        Me.ReloadSRIGrid()

        'manage setting the cell style for sri and then set it
        Me.myViewMgr_CurrentSolutionChanged(myViewMgr, System.EventArgs.Empty)
        ' Row Rows.Fixed is the "All" row added by ReloadSRIGrid; its color column gets the
        ' "AllRowStyle" style, and owner drawing skips that row.
        gridSRIs.SetCellStyle(Me.gridSRIs.Rows.Fixed, 2, Me.gridSRIs.Styles("AllRowStyle"))

        Me.ReloadStructureGrid()
        ManageOrgByAssignButton()

        ManageWriteWarmStartFileButton()

        'here is where we set the mini mode stuff up
        Me.tsMiniMode.Visible = False
        ' Each drop-down of the mini-mode strip later hosts a whole panel (see
        ' LoadDropDownButton), so the image and check margins are turned off.
        For Each Item As Object In Me.tsMiniMode.Items
            'set the dropdown buttons with no image margins
            Dim menuButt As ToolStripDropDownButton = TryCast(Item, ToolStripDropDownButton)
            If menuButt IsNot Nothing Then
                Dim drop As ToolStripDropDownMenu = DirectCast(menuButt.DropDown, ToolStripDropDownMenu)
                drop.ShowImageMargin = False
                drop.ShowCheckMargin = False
            End If
        Next

        ' 100 ms after load the first tick stops and discards this timer and calls
        ' btnMiniMode_Click, so the form enters mini mode once, shortly after it loads.
        tmrMiniMode = New Timer
        tmrMiniMode.Interval = 100
        tmrMiniMode.Start()

        'we set these buttons here
        Me.tsBtnEditManually.Enabled = Me._manualProxy IsNot Nothing
        Me.btnEditManual.Enabled = Me._manualProxy IsNot Nothing
    End Sub

    ''' <summary>
    ''' Moves the mini-mode strip back into this form's own top panel, unless it is already there.
    ''' </summary>
    Private Sub ReclaimTSMiniMode()
        If Me.tsMiniMode.Parent IsNot Me.tspTop Then Me.tspTop.Join(Me.tsMiniMode)
    End Sub
    ''' <summary>
    ''' Only acts when the MDI parent is a frmBase. The strip is joined to the last row of the
    ''' parent's top panel, to the right of the rightmost strip already there. For example, strips
    ''' whose Right edges are 200 and 450 put it at x = 450, and y is the Top of the last control
    ''' enumerated.
    ''' </summary>
    Private Sub GiveTSMiniModeToParent()
        Dim parent As Form = Me.MdiParent
        If parent IsNot Nothing Then
            Dim parent2 As Common.Application.GUI.frmBase = TryCast(parent, Common.Application.GUI.frmBase)
            If parent2 IsNot Nothing Then
                'we first get the top-toolstrippanel
                Dim topPanel As ToolStripPanel = parent2.TopToolStripPanel
                Dim topRow As ToolStripPanelRow = topPanel.Rows(topPanel.Rows.Count - 1)
                Dim lastRight As Integer = 0
                Dim topTop As Integer = 0
                For Each toolStrip As Control In topRow.Controls
                    lastRight = Math.Max(toolStrip.Right, lastRight)
                    topTop = toolStrip.Top
                Next

                topPanel.Join(Me.tsMiniMode, lastRight, topTop)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The strip may be sitting in the parent's panel, so it is taken back only when the close is
    ''' actually going ahead; a canceled close leaves it where it is.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If Not e.Cancel Then
            ReclaimTSMiniMode()
        End If
    End Sub

    ''' <summary>
    ''' Unbinds the filter grids and the run-info combo and detaches the combo handlers, so the
    ''' manager's lists no longer reach this form after it closes.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        Me.gridVisFilters.DataSource = Nothing
        Me.gridSelFilters.DataSource = Nothing
        Me.gridHilFilters.DataSource = Nothing
        Me.gridColFilters.DataSource = Nothing
        RemoveHandler comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged
        RemoveHandler tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
        RemoveHandler comboCurrSolItNum.SelectedValueChanged, AddressOf Me.comboCurrSolItNum_SelectedValueChanged
        RemoveHandler comboCurrSolSRI.SelectedValueChanged, AddressOf Me.comboCurrSolSRI_SelectedValueChanged
        Me.comboCurrSolSRI.DataSource = Nothing

        ' Clearing the WithEvents field detaches every Handles myViewMgr.* handler, so later
        ' manager events no longer reach a closed form.
        Me._manualProxy = Nothing
        Me.myViewMgr = Nothing

        ' The timer is still present only if the form closes before its first tick.
        If Me.tmrMiniMode IsNot Nothing Then
            Me.tmrMiniMode.Stop()
            Me.tmrMiniMode = Nothing
        End If
    End Sub

    ''' <summary>
    ''' WithEvents so the Handles clause on tmrMiniMode_Tick follows whatever timer OnLoad assigns.
    ''' </summary>
    Private WithEvents tmrMiniMode As Timer = Nothing
    ''' <summary>
    ''' Runs the structure re-check deferred through _needsStructCheckReset, then clears the flag so
    ''' it runs only once per batch of changes.
    ''' </summary>
    Protected Overrides Sub OnApplicationIdle(e As EventArgs)
        MyBase.OnApplicationIdle(e)
        If Me._needsStructCheckReset Then
            Me.ResetStructureChecks()
            Me._needsStructCheckReset = False
        End If
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "UNKNONW.html"
        End Get
    End Property


    ''' <summary>
    ''' Overridable so a derived form can word the title differently; called at load and again
    ''' whenever the manager's StringID changes.
    ''' </summary>
    Protected Overridable Sub ManageFormTitle()
        Me.Text = "Controls and Settings of """ & Me.myViewMgr.StringID & """"
    End Sub
    Protected Overridable Sub ManageToolStripIDToolTip()
        Me.tslID.ToolTipText = "Controls and Settings of """ & Me.myViewMgr.StringID & """"
    End Sub
#End Region

#Region " Structures Things "

    ''' <summary>
    ''' Column 1 of each structure row holds an Entity; its check box is set to Checked exactly when
    ''' the manager reports the entity as selected. Cells that are not Entities are set Unchecked.
    ''' Nothing happens once the manager reference has been cleared.
    ''' </summary>
    Private Sub ResetStructureChecks()
        'check selected structures
        If Me.myViewMgr IsNot Nothing Then
            Dim structRows As C1.Win.C1FlexGrid.RowCollection
            structRows = Me.gridStructures.Rows
            Const structCol As Integer = 1
            For i As Integer = structRows.Fixed To structRows.Count - 1
                Dim structEntity As Entity = TryCast(structRows(i)(structCol), Entity)
                Dim selected As Boolean = structEntity IsNot Nothing AndAlso Me.myViewMgr.IsSelected(structEntity)
                Me.gridStructures.SetCellCheck(i, structCol, If(selected, C1.Win.C1FlexGrid.CheckEnum.Checked, _
                                                                C1.Win.C1FlexGrid.CheckEnum.Unchecked))
            Next
            structRows = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the structure tree from scratch: the main system at level 0, its top-level models
    ''' at level 1, then each subechelon recursively starting at level 1. BeginUpdate/EndUpdate stop
    ''' repaints while the rows are added.
    ''' </summary>
    Private Sub ReloadStructureGrid()
        Me.gridStructures.BeginUpdate()
        Try
            ' Truncates to the fixed header rows; an early Return below leaves the grid empty.
            Me.gridStructures.Rows.Count = Me.gridStructures.Rows.Fixed
            If Me.myViewMgr Is Nothing Then Return

            'get the top level
            Dim mainSOS As SystemOfSystems = Me.myViewMgr.MainSystemOfSystems
            If mainSOS Is Nothing Then Return

            Dim nextRow As Integer = Me.gridStructures.Rows.Fixed
            Me.gridStructures.Rows.Add()
            Dim r As C1.Win.C1FlexGrid.Row = Me.gridStructures.Rows(nextRow)
            r(1) = mainSOS
            r.IsNode = True
            r.Node.Level = 0
            nextRow = nextRow + 1

            Dim topModels As IEnumerable(Of Model)
            ' Not by assignment lists the system's selected models; by assignment lists the models
            ' the system node owns, with the models of each echelon listed under that echelon by
            ' LoadStructureGrid.
            If Not _structByAssign Then
                topModels = mainSOS.SelectedModels
            Else
                topModels = DirectCast(mainSOS, StructureNode).OwnedModels
            End If

            For Each eMod As Model In topModels
                Me.gridStructures.Rows.Add()
                r = Me.gridStructures.Rows(nextRow)
                r(1) = eMod
                r.IsNode = True
                r.Node.Level = 1
                nextRow += 1
            Next

            'recursive add subechelons and stuff
            For Each e As Echelon In DirectCast(mainSOS, StructureNode).Subechelons
                Me.LoadStructureGrid(e, nextRow, 1)
            Next
        Finally
            Me.gridStructures.EndUpdate()
            Me._needsStructCheckReset = True
        End Try
    End Sub
    ''' <summary>
    ''' Adds the echelon row, then, only in by-assignment mode, its owned models that are selected,
    ''' one level deeper, then recurses into subechelons. currRow is ByRef so the caller's counter
    ''' moves past every row added. For example, an echelon placed at row 5 with two selected models
    ''' and one model-less subechelon fills rows 5 to 8 and returns currRow = 9.
    ''' </summary>
    Private Sub LoadStructureGrid(ByVal ech As Echelon, ByRef currRow As Integer, ByVal nodeLevel As Integer)
        Me.gridStructures.Rows.Add()
        Dim r As C1.Win.C1FlexGrid.Row = Me.gridStructures.Rows(currRow)
        r(1) = ech
        r.IsNode = True
        r.Node.Level = nodeLevel
        currRow = currRow + 1

        'do the models
        If Me._structByAssign Then
            For Each eMod As Model In DirectCast(ech, StructureNode).OwnedModels
                If eMod.IsSelected Then
                    Me.gridStructures.Rows.Add()
                    r = Me.gridStructures.Rows(currRow)
                    r(1) = eMod
                    r.IsNode = True
                    r.Node.Level = nodeLevel + 1
                    currRow = currRow + 1
                End If
            Next
        End If

        'recurse to subechelons
        For Each subEch As Echelon In DirectCast(ech, StructureNode).Subechelons
            LoadStructureGrid(subEch, currRow, nodeLevel + 1)
        Next
    End Sub

    ''' <summary>
    ''' Column 1 of each filter grid shows the filter's StringID, supplied on request by
    ''' grid_GetUnboundValue; the color filter grid uses the IColorFilter list.
    ''' </summary>
    Private Sub gridVisFilters_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridVisFilters.GetUnboundValue
        Me.grid_GetUnboundValue(Of ResultViewManager.ISolutionFilter)(gridVisFilters, e, myViewMgr.VisibilityFilters)
    End Sub
    Private Sub gridSelFilters_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSelFilters.GetUnboundValue
        Me.grid_GetUnboundValue(Of ResultViewManager.ISolutionFilter)(gridSelFilters, e, myViewMgr.SelectionFilters)
    End Sub
    Private Sub gridHilFilters_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridHilFilters.GetUnboundValue
        Me.grid_GetUnboundValue(Of ResultViewManager.ISolutionFilter)(gridHilFilters, e, myViewMgr.HighlightFilters)
    End Sub
    Private Sub gridColFilters_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridColFilters.GetUnboundValue
        Me.grid_GetUnboundValue(Of ResultViewManager.IColorFilter)(gridColFilters, e, myViewMgr.ColorFilters)
    End Sub
    ''' <summary>
    ''' The data row index minus the fixed row count gives the list index: with one fixed row, grid
    ''' row 3 reads filterList(2). Rows past the end of the list and other columns are left
    ''' untouched.
    ''' </summary>
    Private Sub grid_GetUnboundValue(Of T As Common.Identified.IStringIdentified)(grid As C1FlexGrid,
                                                                           e As UnboundValueEventArgs, filterList As Common.Collections.IReadOnlyList(Of T))
        If e.Col = 1 AndAlso e.Row - grid.Rows.Fixed < filterList.Count Then
            e.Value = filterList(e.Row - grid.Rows.Fixed).StringID
        End If
    End Sub

#End Region

#Region " Time Period Things "
    ''' <summary>
    ''' Lays out the fixed rows, then an "All" node at level 0, then one level-1 row per time range.
    ''' With one fixed row and three ranges the grid gets 5 rows: row 1 "All" and rows 2 to 4 the
    ''' ranges. The grid is left with only its fixed rows when there is no system.
    ''' </summary>
    Private Sub ReloadTimePeriodGrid()
        Dim fixedRows As Integer = Me.gridTimePeriods.Rows.Fixed
        Me.gridTimePeriods.Rows.Count = fixedRows
        Dim mainSOS As SystemOfSystems = Me.myViewMgr.SystemOfSystems
        If mainSOS IsNot Nothing Then
            Dim allTPs As IReadOnlySortedIndexSet(Of DateRange) = mainSOS.EnumerateTimeframeRanges()
            ' The +1 is for the "All" row, so the row count is set before any row is written.
            Me.gridTimePeriods.Rows.Count = fixedRows + allTPs.Count + 1
            Dim currRow As Integer = fixedRows
            Dim rBlah As Row
            rBlah = Me.gridTimePeriods.Rows(currRow)
            rBlah.IsNode = True
            rBlah.Node.Level = 0
            rBlah(1) = "All"
            currRow += 1
            For Each tp As DateRange In allTPs
                rBlah = Me.gridTimePeriods.Rows(currRow)
                rBlah.IsNode = True
                rBlah.Node.Level = 1
                rBlah(1) = tp
                currRow += 1
            Next
            Me.ResetTimePeriodGridChecks()
        End If
    End Sub

    ''' <summary>
    ''' Turns a user check into changes to the manager's selected time periods. The grid's own check
    ''' boxes are not changed here; the manager's Added/Removed events call
    ''' ResetTimePeriodGridChecks, which redraws every box, including the tri-state "All" box.
    ''' </summary>
    Private Sub gridTimePeriods_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTimePeriods.CellChecked
        Dim fixedRows As Integer = Me.gridTimePeriods.Rows.Fixed
        ' The first row after the fixed rows is the "All" row.
        Dim wasCheckAll As Boolean = e.Row = fixedRows
        Dim currChk As CheckEnum = Me.gridTimePeriods.GetCellCheck(e.Row, e.Col)

        Dim allTPs As IReadOnlySortedIndexSet(Of DateRange) = Me.myViewMgr.SystemOfSystems.EnumerateTimeframeRanges()
        Dim selTPs As IListWithUndo(Of DateRange) = Me.myViewMgr.SelectedTimePeriods

        If wasCheckAll AndAlso currChk = CheckEnum.Checked Then
            ' The Contains test skips periods that are already selected, so checking "All" adds
            ' only the ones that are missing.
            For Each tp As DateRange In allTPs
                If Not selTPs.Contains(tp) Then selTPs.Add(tp)
            Next
        ElseIf wasCheckAll AndAlso currChk = CheckEnum.Unchecked Then
            selTPs.Clear()
        ElseIf Not wasCheckAll Then
            Dim tp As DateRange = DirectCast(Me.gridTimePeriods(e.Row, 1), DateRange)
            If currChk = CheckEnum.Checked Then
                selTPs.Add(tp)
            ElseIf currChk = CheckEnum.Unchecked Then
                selTPs.Remove(tp)
            End If
        End If

    End Sub
#End Region

#Region " SRI Things "
    ''' <summary>
    ''' Same layout as the time-period grid: "All" at level 0, then one level-1 row per run info,
    ''' with the run info in column 1 and its display weight in column 3. Column 2 is painted with
    ''' the run's color by gridSRIs_OwnerDrawCell.
    ''' </summary>
    Private Sub ReloadSRIGrid()
        Dim fixedRows As Integer = Me.gridSRIs.Rows.Fixed
        Me.gridSRIs.Rows.Count = fixedRows
        Dim allSRIs As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo) = Me.myViewMgr.SolverRunInfos
        Dim selSRIs As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo) = Me.myViewMgr.SelectedRunInfos
        Me.gridSRIs.Rows.Count = fixedRows + allSRIs.Count + 1
        Dim currRow As Integer = fixedRows
        Dim rBlah As Row
        rBlah = Me.gridSRIs.Rows(currRow)
        rBlah.IsNode = True
        rBlah.Node.Level = 0
        rBlah(1) = "All"
        currRow += 1
        For Each sri As SolverRunInfo In allSRIs
            ' The weight and color come from the "Display" meta stored by the edit and color
            ' handlers below.
            Dim props As SolutionDisplayProperties = SolutionDisplayProperties.ExtractDisplayProperties(Me.myViewMgr, sri)
            rBlah = Me.gridSRIs.Rows(currRow)
            rBlah.IsNode = True
            rBlah.Node.Level = 1
            rBlah(1) = sri
            rBlah(3) = props.Weight
            currRow += 1
        Next
        Me.ResetSRIGridChecks()
    End Sub

    ''' <summary>
    ''' The "All" row holds no run info, so no cell in it can be edited.
    ''' </summary>
    Private Sub gridSRIs_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSRIs.BeforeEdit
        If e.Row = Me.gridSRIs.Rows.Fixed Then
            'don't allow weight input for "All" row
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Only the weight column is checked. Text must parse as a Single above zero: "1.5" passes,
    ''' while "0", "-2" and "abc" keep the cell in edit and show MMInvalidWeight.
    ''' </summary>
    Private Sub gridSRIs_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles gridSRIs.ValidateEdit
        If e.Col = 3 Then
            Dim str As String = Me.gridSRIs.Editor.Text

            Dim weight As Single = Nothing
            If (Not Single.TryParse(str, weight)) OrElse weight <= 0 Then
                'this will show the case where weights must be only positive
                e.Cancel = True
                MMInvalidWeight.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the new weight by rebuilding the "Display" meta from the run's current color and the
    ''' edited cell value; rows at or above the "All" row are ignored.
    ''' </summary>
    Private Sub gridSRIs_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSRIs.AfterEdit
        If e.Col = 3 AndAlso e.Row > Me.gridSRIs.Rows.Fixed Then
            Dim sri As SolverRunInfo = TryCast(Me.gridSRIs(e.Row, 1), SolverRunInfo)
            If sri IsNot Nothing Then
                Dim props As SolutionDisplayProperties = SolutionDisplayProperties.ExtractDisplayProperties(Me.myViewMgr, sri)
                Me.myViewMgr.RunInfoMeta(sri) = ResultViewManager.GetRunInfoMeta("Display", _
                                                                                 SolutionDisplayProperties.GetProps(props.Color, CSng(Me.gridSRIs(e.Row, e.Col))))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The color column's cell button opens a color dialog that starts at the run's current color.
    ''' Cancel changes nothing; OK stores the new color with the current weight unchanged.
    ''' </summary>
    Private Sub gridSRIs_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSRIs.CellButtonClick
        If e.Col = 2 AndAlso e.Row > Me.gridSRIs.Rows.Fixed Then
            Dim sri As SolverRunInfo = TryCast(Me.gridSRIs(e.Row, 1), SolverRunInfo)
            If sri IsNot Nothing Then
                Dim props As SolutionDisplayProperties = SolutionDisplayProperties.ExtractDisplayProperties(Me.myViewMgr, sri)
                Using dialog As New ColorDialog()
                    'we choose our original one
                    dialog.Color = props.Color
                    If dialog.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Return
                    Me.myViewMgr.RunInfoMeta(sri) = ResultViewManager.GetRunInfoMeta("Display", _
                                                                                     SolutionDisplayProperties.GetProps(dialog.Color, props.Weight))
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as gridTimePeriods_CellChecked: "All" checked adds every run info not yet
    ''' selected, "All" unchecked clears the selection, and other rows add or remove their own run
    ''' info. ResetSRIGridChecks, driven by the manager's events, redraws the boxes.
    ''' </summary>
    Private Sub gridSRIs_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSRIs.CellChecked
        Dim fixedRows As Integer = Me.gridSRIs.Rows.Fixed
        Dim wasCheckAll As Boolean = e.Row = fixedRows
        Dim currChk As CheckEnum = Me.gridSRIs.GetCellCheck(e.Row, e.Col)
        Dim allSRIs As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo) = Me.myViewMgr.SolverRunInfos
        Dim selSRIs As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo) = Me.myViewMgr.SelectedRunInfos

        If wasCheckAll AndAlso currChk = CheckEnum.Checked Then
            For Each sri As SolverRunInfo In allSRIs
                If Not selSRIs.Contains(sri) Then selSRIs.Add(sri)
            Next
        ElseIf wasCheckAll AndAlso currChk = CheckEnum.Unchecked Then
            selSRIs.Clear()
        ElseIf Not wasCheckAll Then
            Dim sri As SolverRunInfo = DirectCast(Me.gridSRIs(e.Row, 1), SolverRunInfo)
            If currChk = CheckEnum.Checked Then
                selSRIs.Add(sri)
            ElseIf currChk = CheckEnum.Unchecked Then
                selSRIs.Remove(sri)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the manager's selected periods onto the check boxes. CellChecked and GridChanged are
    ''' detached during the pass so setting boxes does not write back to the manager or renumber
    ''' rows.
    ''' </summary>
    Private Sub ResetTimePeriodGridChecks()
        Dim fixedRows As Integer = Me.gridTimePeriods.Rows.Fixed
        Dim mainSOS As SystemOfSystems = Me.myViewMgr.SystemOfSystems
        If mainSOS Is Nothing Then
            Return
        End If

        'temporarily disconnect events...
        RemoveHandler Me.gridTimePeriods.CellChecked, AddressOf Me.gridTimePeriods_CellChecked
        RemoveHandler Me.gridTimePeriods.GridChanged, AddressOf Me.grid_GridChanged

        Dim allTPs As IReadOnlySortedIndexSet(Of DateRange) = mainSOS.EnumerateTimeframeRanges()
        Dim selTPs As IListWithUndo(Of DateRange) = Me.myViewMgr.SelectedTimePeriods

        Dim hasTrue As Boolean = False
        Dim hasFalse As Boolean = False
        Dim rowTP As DateRange
        Dim rowTPChecked As Boolean
        Dim rowTPChk As CheckEnum
        ' Data rows start one past the "All" row.
        For i As Integer = fixedRows + 1 To Me.gridTimePeriods.Rows.Count - 1
            rowTP = DirectCast(Me.gridTimePeriods(i, 1), DateRange)
            rowTPChecked = selTPs.Contains(rowTP)
            hasTrue = hasTrue OrElse rowTPChecked
            hasFalse = hasFalse OrElse Not rowTPChecked
            rowTPChk = If(rowTPChecked, CheckEnum.Checked, CheckEnum.Unchecked)
            Me.gridTimePeriods.SetCellCheck(i, 1, rowTPChk)
        Next
        ' The "All" box is tri-state. Every range selected gives Checked, some gives Grayed, none
        ' gives Unchecked; with 3 ranges and 1 selected it is Grayed. With zero ranges hasTrue
        ' stays False, so the box is Unchecked.
        Dim allChk As CheckEnum = If(hasTrue, If(hasFalse, CheckEnum.Grayed, CheckEnum.Checked), CheckEnum.Unchecked)
        Me.gridTimePeriods.SetCellCheck(fixedRows, 1, allChk)

        'reconnect events
        AddHandler Me.gridTimePeriods.CellChecked, AddressOf Me.gridTimePeriods_CellChecked
        AddHandler Me.gridTimePeriods.GridChanged, AddressOf Me.grid_GridChanged

    End Sub

    ''' <summary>
    ''' Same as ResetTimePeriodGridChecks for run infos, but only CellChecked is detached. The whole
    ''' pass is skipped when the manager has no SystemOfSystems.
    ''' </summary>
    Private Sub ResetSRIGridChecks()
        Dim fixedRows As Integer = Me.gridSRIs.Rows.Fixed
        Dim mainSOS As SystemOfSystems = Me.myViewMgr.SystemOfSystems
        If mainSOS Is Nothing Then
            Return
        End If

        'temporarily disconnect events...
        RemoveHandler Me.gridSRIs.CellChecked, AddressOf Me.gridSRIs_CellChecked

        Dim allSRIs As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo) = Me.myViewMgr.SolverRunInfos
        Dim selSRIs As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo) = Me.myViewMgr.SelectedRunInfos

        Dim hasTrue As Boolean = False
        Dim hasFalse As Boolean = False
        Dim rowSRI As SolverRunInfo
        Dim rowTPChecked As Boolean
        Dim rowTPChk As CheckEnum
        For i As Integer = fixedRows + 1 To Me.gridSRIs.Rows.Count - 1
            rowSRI = DirectCast(Me.gridSRIs(i, 1), SolverRunInfo)
            rowTPChecked = selSRIs.Contains(rowSRI)
            hasTrue = hasTrue OrElse rowTPChecked
            hasFalse = hasFalse OrElse Not rowTPChecked
            rowTPChk = If(rowTPChecked, CheckEnum.Checked, CheckEnum.Unchecked)
            Me.gridSRIs.SetCellCheck(i, 1, rowTPChk)
        Next
        Dim allChk As CheckEnum = If(hasTrue, If(hasFalse, CheckEnum.Grayed, CheckEnum.Checked), CheckEnum.Unchecked)
        Me.gridSRIs.SetCellCheck(fixedRows, 1, allChk)

        'reconnect events
        AddHandler Me.gridSRIs.CellChecked, AddressOf Me.gridSRIs_CellChecked

    End Sub
#End Region

#Region " View Manager Reponse "
    ''' <summary>
    ''' The structure tree depends on the main run's system, so it is rebuilt.
    ''' </summary>
    Private Sub myViewMgr_MainSolverRunInfoChanged(sender As ResultViewManager, args As Common.Events.ModifiedValueEventArgs(Of SolverRunInfo)) Handles myViewMgr.MainSolverRunInfoChanged
        Me.ReloadStructureGrid()
    End Sub
    ''' <summary>
    ''' Selection changes only mark the structure checks for the next idle pass, rather than
    ''' touching the grid on every change.
    ''' </summary>
    Private Sub myViewMgr_ChangeSelectedStructure(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of IEntity)) Handles myViewMgr.AddedSelectedStructure, _
                                                                                                                                             myViewMgr.RemovedSelectedStructure
        Me._needsStructCheckReset = True
    End Sub
    ''' <summary>
    ''' Adding or removing a run info changes both the run-info rows and the structure tree, so both
    ''' grids are rebuilt.
    ''' </summary>
    Private Sub myViewMgr_ChangedSolverRunInfo(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles myViewMgr.AddedSolverRunInfo, _
                                                                                                                                     myViewMgr.RemovedSolverRunInfo
        Me.ReloadSRIGrid()
        Me.ReloadStructureGrid()
    End Sub
    ''' <summary>
    ''' The filter grids get names through GetUnboundValue, so a filter subscribes while it is in
    ''' the list; renaming it repaints its grid. Filters added through the manager get this handler,
    ''' and removed ones lose it.
    ''' </summary>
    Private Sub myViewMgr_AddedVisibilityFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedVisibilityFilter
        'add handler to the newly added guy
        AddHandler args.Item.ChangedStringID, AddressOf Me.visFilter_ChangedStringID
    End Sub
    Private Sub myViewMgr_RemovedVisibilityFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedVisibilityFilter
        'remove the handler for the removed thing
        RemoveHandler args.Item.ChangedStringID, AddressOf Me.visFilter_ChangedStringID
    End Sub
    Private Sub visFilter_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String))
        Me.gridVisFilters.Invalidate()
    End Sub

    Private Sub myViewMgr_AddedSelectionFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedSelectionFilter
        'add handler to the newly added guy
        AddHandler args.Item.ChangedStringID, AddressOf Me.selFilter_ChangedStringID
    End Sub
    Private Sub myViewMgr_RemovedSelectionFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedSelectionFilter
        'remove the handler for the removed thing
        RemoveHandler args.Item.ChangedStringID, AddressOf Me.selFilter_ChangedStringID
    End Sub
    Private Sub selFilter_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String))
        Me.gridSelFilters.Invalidate()
    End Sub

    Private Sub myViewMgr_AddedHighlightFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddedHighlightFilter
        'add handler to the newly added guy
        AddHandler args.Item.ChangedStringID, AddressOf Me.hilFilter_ChangedStringID
    End Sub
    Private Sub myViewMgr_RemovedHighlightFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemovedHighlightFilter
        'remove the handler for the removed thing
        RemoveHandler args.Item.ChangedStringID, AddressOf Me.hilFilter_ChangedStringID
    End Sub
    Private Sub hilFilter_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String))
        Me.gridHilFilters.Invalidate()
    End Sub

    Private Sub myViewMgr_AddedColorFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.IColorFilter)) Handles myViewMgr.AddedColorFilter
        'add handler to the newly added guy
        AddHandler args.Item.ChangedStringID, AddressOf Me.colorFilter_ChangedStringID
    End Sub
    Private Sub myViewMgr_RemovedColorFilter(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of ResultViewManager.IColorFilter)) Handles myViewMgr.RemovedColorFilter
        'remove the handler for the removed thing
        RemoveHandler args.Item.ChangedStringID, AddressOf Me.colorFilter_ChangedStringID
    End Sub
    Private Sub colorFilter_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String))
        Me.gridColFilters.Invalidate()
    End Sub

    ''' <summary>
    ''' Any add or remove of a selected period re-syncs every time-period check box, including
    ''' "All".
    ''' </summary>
    Private Sub myViewMgr_ChangedSelectedTimePeriod(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.AddedSelectedTimePeriod, _
                                                                                                                                                  myViewMgr.RemovedSelectedTimePeriod
        Me.ResetTimePeriodGridChecks()
    End Sub
    Private Sub myViewMgr_ChangedSelectedRunInfo(sender As ResultViewManager, args As Common.Events.ModifiedListWithUndoEventArgs(Of SolverRunInfo)) Handles myViewMgr.AddedSelectedRunInfo, _
                                                                                                                                             myViewMgr.RemovedSelectedRunInfo
        Me.ResetSRIGridChecks()
    End Sub

    ''' <summary>
    ''' Clearing goes through the manager's list; the bound grid follows its data source.
    ''' </summary>
    Private Sub btnClearVisFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearVisFilters.Click
        Me.myViewMgr.VisibilityFilters.Clear()
    End Sub
    Private Sub btnClearSelFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearSelFilters.Click
        Me.myViewMgr.SelectionFilters.Clear()
    End Sub
    Private Sub btnClearHilFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearHilFilters.Click
        Me.myViewMgr.HighlightFilters.Clear()
    End Sub
    Private Sub btnClearColorFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearColorFilters.Click
        Me.myViewMgr.ColorFilters.Clear()
    End Sub

    ''' <summary>
    ''' Title and tool tip both embed the manager's StringID, so both are rebuilt when it changes.
    ''' </summary>
    Private Sub myViewMgr_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        Me.ManageFormTitle()
        Me.ManageToolStripIDToolTip()
    End Sub

    Private Sub myViewMgr_AddVisibilityFilterCanceled(sender As ResultViewManager, args As Common.Events.ModifyListCanceledEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddVisibilityFilterCanceled
    End Sub
    ''' <summary>
    ''' Registers the base form's value-change handling for the manager's "StringID" and "Notes"
    ''' properties; RemoveManagerListeners undoes it with the same names.
    ''' </summary>
    Private Sub AddManagerListeners()
        If Me.myViewMgr IsNot Nothing Then
            Me.AddAllValueChangeEvents(Of ResultViewManager)(Me.myViewMgr, New String() {"StringID", "Notes"})
        End If
    End Sub


    Private Sub RemoveManagerListeners()
        If Me.myViewMgr IsNot Nothing Then
            Me.RemoveAllValueChangeEvents(Of ResultViewManager)(Me.myViewMgr, New String() {"StringID", "Notes"})
        End If
    End Sub

    ''' <summary>
    ''' Canceled adds or removals of selected periods, filters and run infos report their reasons
    ''' through the base form's DisplayCancellationReasons.
    ''' </summary>
    Private Sub myViewMgr_ChangeSelectedTimePeriodsCanceled(who As ResultViewManager, args As Common.Events.ModifyListCanceledEventArgs(Of DateRange)) Handles myViewMgr.AddSelectedTimePeriodCanceled, _
                                                                                                                                                           myViewMgr.RemoveSelectedTimePeriodCanceled
        Me.DisplayCancellationReasons(args, True)
    End Sub
    Private Sub myViewMgr_ChangeFiltersCanceled(who As ResultViewManager, args As Common.Events.ModifyListCanceledEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.AddVisibilityFilterCanceled, _
                                                                                                                                                      myViewMgr.RemoveVisibilityFilterCanceled, _
                                                                                                                                                      myViewMgr.AddSelectionFilterCanceled, _
                                                                                                                                                      myViewMgr.RemoveSelectionFilterCanceled
        Me.DisplayCancellationReasons(args, True)
    End Sub
    ''' <summary>
    ''' Runs in addition to myViewMgr_ChangeFiltersCanceled for the same event; it rebinds the
    ''' visibility grid to the manager's list, passing EMPTY_FILTER_SRC to RebindGrid.
    ''' </summary>
    Private Sub myViewMgr_RemoveVisibilityFilterCanceled(who As ResultViewManager, args As Common.Events.ModifyListCanceledEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemoveVisibilityFilterCanceled
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of ResultViewManager.ISolutionFilter)(Me.gridVisFilters, Me.myViewMgr.VisibilityFilters, EMPTY_FILTER_SRC, Nothing)
    End Sub
    Private Sub myViewMgr_RemoveSelectionFilterCanceled(who As ResultViewManager, args As Common.Events.ModifyListCanceledEventArgs(Of ResultViewManager.ISolutionFilter)) Handles myViewMgr.RemoveSelectionFilterCanceled
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of ResultViewManager.ISolutionFilter)(Me.gridSelFilters, Me.myViewMgr.SelectionFilters, EMPTY_FILTER_SRC, Nothing)
    End Sub
    ''' <summary>
    ''' A single shared empty list, used only as an argument to the two RebindGrid calls above.
    ''' </summary>
    Private Shared ReadOnly EMPTY_FILTER_SRC As New UIDObservableKeyedBindingList(Of ResultViewManager.ISolutionFilter)

    ''' <summary>
    ''' After structural changes to the time-period or run-info grid, the row indices are renumbered
    ''' starting one past the "All" row, so that row gets no index.
    ''' </summary>
    Private Sub grid_GridChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridChangedEventArgs) Handles gridTimePeriods.GridChanged, gridSRIs.GridChanged
        Select Case e.GridChangedType
            Case GridChangedTypeEnum.ReIndex, GridChangedTypeEnum.Cleared, GridChangedTypeEnum.Notify, GridChangedTypeEnum.DeletedItem, GridChangedTypeEnum.AddedItem
                Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
                C1Common.FlexGrid.UtilFuncs.ManageRowIndices(grid, grid.Rows.Fixed + 1, -1, 1)
        End Select
    End Sub

    ''' <summary>
    ''' Shows the current solution's cumulative violation over hard limits only; the box is empty
    ''' when no current solution is set.
    ''' </summary>
    Private Sub UpdateCumulativeLimitViolationField()
        Dim currSolInfo As ResultViewManager.SolutionInfo = myViewMgr.CurrentSolutionInfo
        Me.txtCumViol.Text = If(currSolInfo Is Nothing, String.Empty, currSolInfo.Solution.CumulativeViolation(ResponseFunction.HardnessCalcEnum.HardOnly, True, True).ToString())
    End Sub
    ''' <summary>
    ''' Shows the current solution's "Overall Fitness" transformed response, or empty text when no
    ''' current solution is set.
    ''' </summary>
    Private Sub UpdateOverallFitnessField()
        Dim currSolInfo As ResultViewManager.SolutionInfo = myViewMgr.CurrentSolutionInfo
        Me.txtOverallFit.Text = If(currSolInfo Is Nothing, String.Empty, currSolInfo.Solution.TransformedResponse("Overall Fitness").ToString())
    End Sub

    ''' <summary>
    ''' Brings the controls in line with the manager's current solution, touching only the first
    ''' combo level that differs. A different run info is set on comboCurrSolSRI, whose handler
    ''' reloads the iteration and configuration combos, and those reloads select the current
    ''' iteration and solution. A different iteration is set on comboCurrSolItNum, whose handler
    ''' reloads the configuration combos. Otherwise only the two configuration combos are synced.
    ''' </summary>
    Private Sub OnCurrentSolutionChanged()
        'do some repercussion here. Need to stop event from handling again...
        ManageManualEditingButton()
        ManageClearCurrentSolButton()
        ManageWriteWarmStartFileButton()

        Dim currSolInfo As ResultViewManager.SolutionInfo = Me.myViewMgr.CurrentSolutionInfo
        Dim currSRI As SolverRunInfo = If(currSolInfo Is Nothing, Nothing, Me.myViewMgr.CurrentSolutionInfo.RunInfo)
        If currSRI IsNot Me.comboCurrSolSRI.SelectedItem Then
            Me.comboCurrSolSRI.SelectedItem = currSRI
        Else
            'find the itNum
            Dim currItNum As Integer = If(currSolInfo Is Nothing, -1, currSolInfo.IterationNumber)
            Dim oldItNum As Object = Me.comboCurrSolItNum.SelectedItem
            ' When no iteration is selected yet, this falls through to the configuration branch
            ' rather than setting the iteration.
            If Not oldItNum Is Nothing AndAlso CInt(oldItNum) <> currItNum Then
                Me.comboCurrSolItNum.SelectedItem = currItNum
            Else
                'find the config num
                Dim currConfNum As SOSUpgradeConfiguration = If(currSolInfo Is Nothing, Nothing, currSolInfo.Solution)
                If currConfNum Is Nothing Then
                    Me.comboCurrSolConfigNum.SelectedIndex = -1
                    Me.tsComboConfigNum.SelectedIndex = -1
                Else
                    Dim comboVal As SolutionComboWrapper = TryCast(Me.comboCurrSolConfigNum.SelectedItem, SolutionComboWrapper)
                    'this if will prevent circular mishaps
                    If comboVal Is Nothing OrElse comboVal.Solution IsNot currConfNum Then
                        Dim wrapper As New SolutionComboWrapper(currConfNum)
                        RemoveHandler Me.tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
                        RemoveHandler Me.comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged
                        Me.comboCurrSolConfigNum.SelectedItem = wrapper
                        Me.tsComboConfigNum.SelectedItem = wrapper
                        AddHandler Me.tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
                        AddHandler Me.comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged

                    End If
                End If
            End If
        End If

        Me.UpdateOverallFitnessField()
        Me.UpdateCumulativeLimitViolationField()

    End Sub
    ''' <summary>
    ''' The manager may raise this off the UI thread; Invoke runs the update on the form's thread
    ''' and waits for it.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(sender As ResultViewManager, args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
        Me.Invoke(Sub()
                      Me.OnCurrentSolutionChanged()
                  End Sub)
    End Sub

    ''' <summary>
    ''' Manual editing needs both a current solution and a proxy, and the toolstrip button simply
    ''' copies the panel button's state.
    ''' </summary>
    Private Sub ManageManualEditingButton()
        Me.btnEditManual.Enabled = Me.myViewMgr.CurrentSolution IsNot Nothing AndAlso Me._manualProxy IsNot Nothing
        Me.tsBtnEditManually.Enabled = Me.btnEditManual.Enabled
    End Sub
    Private Sub ManageClearCurrentSolButton()
        Me.btnClearCurrSol.Enabled = Me.myViewMgr.CurrentSolution IsNot Nothing
    End Sub

    ''' <summary>
    ''' Fills the iteration combo for the run info chosen in comboCurrSolSRI, with its own handler
    ''' detached so filling does not trigger a configuration reload. With no run info or no solver
    ''' the combo is left empty.
    ''' </summary>
    Private Sub ReloadItNumCombo()
        RemoveHandler comboCurrSolItNum.SelectedValueChanged, AddressOf Me.comboCurrSolItNum_SelectedValueChanged
        comboCurrSolItNum.SelectedIndex = -1
        comboCurrSolItNum.Items.Clear()
        Dim lastSolInfo As ResultViewManager.SolutionInfo = Me.myViewMgr.CurrentSolutionInfo
        Dim selectedSRI As SolverRunInfo = TryCast(Me.comboCurrSolSRI.SelectedItem, SolverRunInfo)
        'see if there's anything there
        If selectedSRI Is Nothing OrElse selectedSRI.Solver Is Nothing Then
            AddHandler comboCurrSolItNum.SelectedValueChanged, AddressOf Me.comboCurrSolItNum_SelectedValueChanged
            Return
        End If
        Dim allData As IterationDataSet = selectedSRI.Solver.AllData
        Dim currSolInfo As ResultViewManager.SolutionInfo = Me.myViewMgr.CurrentSolutionInfo
        ' The iteration data is read under its read lock, and the Finally always releases it.
        allData.LockForReading(-1)
        Try
            'begin the update
            Me.comboCurrSolItNum.BeginUpdate()
            ' One entry per non-empty iteration list, labelled with the Iteration of its first
            ' item; empty lists are skipped.
            For Each iterDataList As Common.Collections.List(Of IterationData) In allData.AllData
                If iterDataList.Count <> 0 Then
                    Dim iNum As Integer = iterDataList(0).Iteration
                    Me.comboCurrSolItNum.Items.Add(iNum)
                End If
            Next
            Me.comboCurrSolItNum.EndUpdate()
            ' Selects the manager's current iteration when it has one; a negative number leaves
            ' nothing selected.
            If Not currSolInfo Is Nothing AndAlso currSolInfo.IterationNumber >= 0 Then
                Me.comboCurrSolItNum.SelectedItem = currSolInfo.IterationNumber
            End If
        Finally
            allData.ReleaseReadingLock()
        End Try
        AddHandler comboCurrSolItNum.SelectedValueChanged, AddressOf Me.comboCurrSolItNum_SelectedValueChanged
    End Sub

    ''' <summary>
    ''' Fills both configuration combos for the selected run info and iteration. Both handlers stay
    ''' detached for the whole method, and the Finally restores them and the read lock even on the
    ''' early Returns inside the Try. No iteration selected, or one not found, leaves both combos
    ''' empty.
    ''' </summary>
    Private Sub ReloadConfigNumCombo()
        RemoveHandler comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged
        RemoveHandler tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
        Me.comboCurrSolConfigNum.Items.Clear()
        Me.comboCurrSolConfigNum.SelectedIndex = -1
        Me.tsComboConfigNum.Items.Clear()
        Me.tsComboConfigNum.SelectedIndex = -1
        Dim lastSolInfo As ResultViewManager.SolutionInfo = Me.myViewMgr.CurrentSolutionInfo
        Dim selectedSRI As SolverRunInfo = TryCast(Me.comboCurrSolSRI.SelectedItem, SolverRunInfo)
        'see if there's anything there
        If selectedSRI Is Nothing OrElse selectedSRI.Solver Is Nothing Then
            AddHandler comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged
            AddHandler tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
            Return
        End If
        Dim allData As IterationDataSet = selectedSRI.Solver.AllData
        allData.LockForReading(-1)

        Try
            Dim selItNum As Object = Me.comboCurrSolItNum.SelectedItem
            If selItNum Is Nothing Then
                Return
            End If
            Dim selItNum2 As Integer = CInt(selItNum)
            ' The position of the iteration number in Iterations is used as the position of its
            ' list in AllData.
            Dim itDataIndex As Integer = allData.Iterations.IndexOf(selItNum2)
            If itDataIndex < 0 Then
                Return
            End If
            'finally do the selected iteration shebang 
            Dim selIterDataList As Common.Collections.List(Of IterationData) = allData.AllData(itDataIndex)
            Me.comboCurrSolConfigNum.BeginUpdate()
            Me.tsComboConfigNum.BeginUpdate()
            ' Every configuration of every IterationData in that iteration is listed. The same
            ' wrapper object goes into both combos, so their item lists match one for one.
            For Each itData As IterationData In selIterDataList
                For Each confNum As SOSUpgradeConfiguration In itData.Configurations
                    Dim wrapper As New SolutionComboWrapper(confNum)
                    Me.comboCurrSolConfigNum.Items.Add(wrapper)
                    Me.tsComboConfigNum.Items.Add(wrapper)
                Next
            Next
            Me.tsComboConfigNum.EndUpdate()
            Me.comboCurrSolConfigNum.EndUpdate()
            'do the tingaling
            If Not lastSolInfo Is Nothing AndAlso Not lastSolInfo.Solution Is Nothing Then
                Dim wrapper As New SolutionComboWrapper(lastSolInfo.Solution)
                Me.comboCurrSolConfigNum.SelectedItem = wrapper
                Me.tsComboConfigNum.SelectedItem = wrapper
            End If
        Finally
            allData.ReleaseReadingLock()
            AddHandler comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged
            AddHandler tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
        End Try

    End Sub
    ''' <summary>
    ''' A new run info invalidates both lower combo levels, so the iteration combo is reloaded
    ''' first, because the configuration reload reads its selection.
    ''' </summary>
    Private Sub comboCurrSolSRI_SelectedValueChanged(sender As Object, e As EventArgs) Handles _
        comboCurrSolSRI.SelectedValueChanged
        Me.ReloadItNumCombo()
        Me.ReloadConfigNumCombo()
    End Sub

    Private Sub comboCurrSolItNum_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboCurrSolItNum.SelectedValueChanged
        Me.ReloadConfigNumCombo()
    End Sub


    ''' <summary>
    ''' A user pick in the panel combo becomes the current solution. It is then mirrored into the
    ''' toolstrip combo, with that combo's handler detached so it does not set the solution a second
    ''' time.
    ''' </summary>
    Private Sub comboCurrSolConfigNum_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboCurrSolConfigNum.SelectedIndexChanged
        Dim wrapper As SolutionComboWrapper = DirectCast(Me.comboCurrSolConfigNum.SelectedItem, SolutionComboWrapper)
        Me.ConfigNumComboSelectionChanged(wrapper)
        RemoveHandler tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
        Me.tsComboConfigNum.SelectedItem = wrapper
        AddHandler tsComboConfigNum.SelectedIndexChanged, AddressOf Me.tsComboConfigNum_SelectedIndexChanged
    End Sub
    Private Sub tsComboConfigNum_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tsComboConfigNum.SelectedIndexChanged
        Dim wrapper As SolutionComboWrapper = DirectCast(Me.tsComboConfigNum.SelectedItem, SolutionComboWrapper)
        Me.ConfigNumComboSelectionChanged(wrapper)
        RemoveHandler comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged
        Me.comboCurrSolConfigNum.SelectedItem = wrapper
        AddHandler comboCurrSolConfigNum.SelectedIndexChanged, AddressOf Me.comboCurrSolConfigNum_SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Pushes the chosen configuration to the manager. CurrentSolutionChanged is detached during
    ''' the set so OnCurrentSolutionChanged does not reshuffle the combos the user is working in.
    ''' The Finally re-attaches it and refreshes the buttons and fields by hand instead.
    ''' </summary>
    Private Sub ConfigNumComboSelectionChanged(config As SolutionComboWrapper)
        RemoveHandler Me.myViewMgr.CurrentSolutionChanged, AddressOf Me.myViewMgr_CurrentSolutionChanged
        'find out which one it is
        Try
            ' An empty selection, for example after a reload with nothing matching, clears the
            ' manager's current solution.
            If config Is Nothing Then
                'clear it out
                Me.myViewMgr.CurrentSolution = Nothing
                Return
            Else
                Dim selectedSRI As SolverRunInfo = TryCast(Me.comboCurrSolSRI.SelectedItem, SolverRunInfo)
                If selectedSRI Is Nothing Then Return
                Dim itNum As Object = Me.comboCurrSolItNum.SelectedItem
                If itNum Is Nothing Then Return
                Dim itNum2 As Integer = CInt(itNum)
                If itNum2 < 0 Then Return
                ' The solution is set together with its run info and iteration; a missing run info
                ' or iteration, or a negative iteration, leaves the manager unchanged.
                Me.myViewMgr.CurrentSolution(selectedSRI, itNum2) = config.Solution
            End If
        Finally
            AddHandler Me.myViewMgr.CurrentSolutionChanged, AddressOf Me.myViewMgr_CurrentSolutionChanged
            Me.ManageManualEditingButton()
            Me.ManageClearCurrentSolButton()
            Me.ManageWriteWarmStartFileButton()
            Me.UpdateOverallFitnessField()
            Me.UpdateCumulativeLimitViolationField()
        End Try
    End Sub
    ''' <summary>
    ''' Combo item for a solution; it displays the solution's EvaluationNumber. Two wrappers are
    ''' equal when they hold the very same solution object, which lets code select items by building
    ''' a new wrapper.
    ''' </summary>
    Private Class SolutionComboWrapper
        Private _sol As SOSUpgradeConfiguration
        Public ReadOnly Property Solution() As SOSUpgradeConfiguration
            Get
                Return Me._sol
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return Me._sol.EvaluationNumber.ToString()
        End Function
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As SolutionComboWrapper = TryCast(obj, SolutionComboWrapper)
            Return other IsNot Nothing AndAlso Me._sol Is other._sol
        End Function
        Public Sub New(ByVal sol As SOSUpgradeConfiguration)
            Me._sol = sol
        End Sub
    End Class


    ''' <summary>
    ''' Setting the manager's current solution to Nothing raises CurrentSolutionChanged, which
    ''' clears the combos and disables the solution-dependent buttons.
    ''' </summary>
    Private Sub btnClearCurrSol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearCurrSol.Click
        Me.myViewMgr.CurrentSolutionInfo = Nothing
    End Sub
    ''' <summary>
    ''' Hands the current solution and its solver's design space to the manual editing proxy and
    ''' opens its chart; with no current solution it only shows MMNoCurrSol. Both manual-edit
    ''' buttons share this handler.
    ''' </summary>
    Private Sub btnEditManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditManual.Click, _
                                                                                           tsBtnEditManually.Click
        Dim lastSolInfo As ResultViewManager.SolutionInfo = Me.myViewMgr.CurrentSolutionInfo
        If lastSolInfo Is Nothing Then
            MMNoCurrSol.Show()
            Return
        End If
        Me._manualProxy.DesignSpace = lastSolInfo.RunInfo.Solver.GetDesignSpace()
        Me._manualProxy.InitialConfiguration = lastSolInfo
        Me._manualProxy.ShowChart(Nothing)
    End Sub
    Private _manualProxy As ManualEditingPlotProxy

    ''' <summary>
    ''' Fills the color column of each run-info row with that run's display color, then lets the
    ''' grid draw the border and content on top; the "All" row keeps normal drawing.
    ''' </summary>
    Private Sub gridSRIs_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles gridSRIs.OwnerDrawCell
        If e.Col = 2 AndAlso e.Row > Me.gridSRIs.Rows.Fixed Then
            Dim sri As SolverRunInfo = TryCast(Me.gridSRIs(e.Row, 1), SolverRunInfo)
            If sri IsNot Nothing Then
                Dim props As SolutionDisplayProperties = SolutionDisplayProperties.ExtractDisplayProperties(Me.myViewMgr, sri)
                Using brush As New SolidBrush(props.Color)
                    e.Graphics.FillRectangle(brush, e.Bounds)
                End Using
                e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Border Or C1.Win.C1FlexGrid.DrawCellFlags.Content)
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both the panel button and the toolstrip button make the solution with the highest "Overall
    ''' Fitness" value the current one, which raises CurrentSolutionChanged.
    ''' </summary>
    Private Sub btnFindHighFit_Click(sender As Object, e As EventArgs) Handles btnFindHighFit.Click, tsBtnFindHighFit.Click
        Me.myViewMgr.CurrentSolutionInfo = Me.myViewMgr.FindHighestValueSolution(New SOSResponseSetExtractor(), _ofValExtract)
    End Sub
    ''' <summary>
    ''' Uses the same search with a cumulative-violation extractor set like the one behind
    ''' txtCumViol (hard limits only).
    ''' </summary>
    Private Sub btnFindClosest2Feas_Click(sender As Object, e As EventArgs) Handles btnFindClosest2Feas.Click, tsBtnFindClosestFeas.Click
        Me.myViewMgr.CurrentSolutionInfo = Me.myViewMgr.FindHighestValueSolution(New SOSResponseSetExtractor(),
                                                                                 New CumulativeViolationExtractor(ResponseFunction.HardnessCalcEnum.HardOnly, True, True))
    End Sub

    Private Sub myViewMgr_AddSolverRunInfoCanceled(sender As ResultViewManager, args As Common.Events.ModifyListCanceledEventArgs(Of SolverRunInfo)) Handles myViewMgr.AddSolverRunInfoCanceled, myViewMgr.RemoveSolverRunInfoCanceled
        Me.DisplayCancellationReasons(args, True)
    End Sub

    ''' <summary>
    ''' A checked structure is selected in the manager and an unchecked one is deselected;
    ''' non-Entity cells are ignored. The manager's events then schedule a re-check via
    ''' _needsStructCheckReset.
    ''' </summary>
    Private Sub gridStructures_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridStructures.CellChecked
        Dim ent As Entity = TryCast(Me.gridStructures(e.Row, e.Col), Entity)
        If ent IsNot Nothing Then
            If Me.gridStructures.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked Then
                Me.myViewMgr.Select(ent)
            Else
                Me.myViewMgr.Deselect(ent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips the tree layout, rebuilds it, and updates the button text to match.
    ''' </summary>
    Private Sub btnChangeStructOrg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeStructOrg.Click
        Me._structByAssign = Not Me._structByAssign
        Me.ReloadStructureGrid()
        ManageOrgByAssignButton()
    End Sub

    ''' <summary>
    ''' The button is usable only when a main system exists. Its text names the action the next
    ''' click performs, for example "Don't Organize Models by Assignment" while by-assignment mode
    ''' is on.
    ''' </summary>
    Private Sub ManageOrgByAssignButton()
        Me.btnChangeStructOrg.Enabled = Me.myViewMgr IsNot Nothing AndAlso Me.myViewMgr.MainSystemOfSystems IsNot Nothing
        Me.btnChangeStructOrg.Text = If(Me._structByAssign, "Don't ", String.Empty) & "Organize Models by Assignment"
    End Sub

    ''' <summary>
    ''' Enabled only with a current solution; the enabled state is also returned.
    ''' </summary>
    Private Function ManageWriteWarmStartFileButton() As Boolean
        Me.btnWriteWarmStartFile.Enabled = Me.myViewMgr IsNot Nothing AndAlso Me.myViewMgr.CurrentSolutionInfo IsNot Nothing
        Return Me.btnWriteWarmStartFile.Enabled
    End Function

    ''' <summary>
    ''' Writes the current solution's upgrade list as a single line of ASCII text, each value
    ''' followed by a space, so values 1, 0 and 2.5 give "1 0 2.5 ". The save dialog opens in the
    ''' solver's data directory, and Cancel writes nothing.
    ''' </summary>
    Private Sub btnWriteWarmStartFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteWarmStartFile.Click
        If Me.myViewMgr Is Nothing Then Return
        Dim inf As ResultViewManager.SolutionInfo = Me.myViewMgr.CurrentSolutionInfo
        If inf Is Nothing Then
            Return
        End If
        Dim sol As SOSUpgradeConfiguration = inf.Solution

        Using rFileDiag As New SaveFileDialog()
            rFileDiag.InitialDirectory = inf.RunInfo.Solver.DataDirectory
            rFileDiag.FileName = "warm_start_sollenix.dat"
            Dim result As DialogResult = rFileDiag.ShowDialog()
            If result = Windows.Forms.DialogResult.Cancel Then
                Return
            End If
            Dim path As String = rFileDiag.FileName

            ' FileMode.Create replaces any existing file of that name.
            Dim file As New System.IO.FileStream(path, System.IO.FileMode.Create)
            Dim fileWriter As New System.IO.StreamWriter(file, System.Text.Encoding.ASCII)

            Dim allUpgList As Common.Collections.IList(Of Double) = SOSConfigurationFormulator.GetUpgradeList(sol, Nothing, Nothing)
            For Each val As Double In allUpgList
                fileWriter.Write(val)
                fileWriter.Write(Chr(32))
            Next
            fileWriter.Flush()
            fileWriter.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Runs once: the timer is stopped and dropped before switching, and OnFormClosed skips it
    ''' after that since the field is Nothing.
    ''' </summary>
    Private Sub tmrMiniMode_Tick(ByVal sender As System.Object, ByVal args As System.EventArgs) Handles tmrMiniMode.Tick
        If Me.tmrMiniMode IsNot Nothing Then
            Me.tmrMiniMode.Stop()
            Me.tmrMiniMode = Nothing
        End If
        Me.btnMiniMode_Click(Me.btnMiniMode, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Switches to mini mode. The strip is shown and joined to the parent's panel, each panel is
    ''' moved into a 500x300 drop-down host, the full-mode buttons are hidden, and the form itself
    ''' is hidden, leaving the strip as the way back.
    ''' </summary>
    Private Sub btnMiniMode_Click(sender As Object, e As EventArgs) Handles btnMiniMode.Click
        'load the mini mode in the tool strip, do this by reparenting the tspMain
        Me.tsMiniMode.Visible = True
        GiveTSMiniModeToParent()

        LoadDropDownButton(Me.tsBtnFilters, Me.cdtTopLeft, width:=500, height:=300)
        'reset the orientation
        Me.cdtTopLeft.Alignment = TabAlignment.Left

        LoadDropDownButton(Me.tsBtnStructures, Me.panStructures, width:=500, height:=300)
        LoadDropDownButton(Me.tsBtnTimePeriods, Me.gridTimePeriods, width:=500, height:=300)
        LoadDropDownButton(Me.tsBtnResultSets, Me.gridSRIs, width:=500, height:=300)

        ' Moving panCurrSol into a new parent can change the run-info combo's selection, so the
        ' selection from before the move is put back if it differs.
        Dim oldSolItNum As Object = Me.comboCurrSolSRI.SelectedItem
        LoadDropDownButton(Me.tsBtnCurrSol, Me.panCurrSol, width:=500, height:=300)
        'get it back
        If Me.comboCurrSolSRI.SelectedItem IsNot oldSolItNum Then Me.comboCurrSolSRI.SelectedItem = oldSolItNum

        'adjust bottom
        Me.btnMiniMode.Visible = False
        Me.btnFindClosest2Feas.Visible = False
        Me.btnFindHighFit.Visible = False
        Me.btnEditManual.Visible = False
        Me.btnWriteWarmStartFile.Visible = False
        ' With the buttons above it hidden, the clear button moves up to sit just above where
        ' btnFindHighFit was.
        Me.btnClearCurrSol.Top = Me.btnFindHighFit.Top - 2

        Me.Visible = False

    End Sub

    ''' <summary>
    ''' Wraps the control in a UserControl of the given size, hosted in a ToolStripControlHost on
    ''' the button's drop-down. The control is undocked, placed at the origin and anchored on all
    ''' four sides so it fills and resizes with the host. Each call adds another host item, and
    ''' UnLoadDropDownButton removes them.
    ''' </summary>
    Private Sub LoadDropDownButton(btn As ToolStripDropDownButton, withCont As Control,
                                   Optional width As Integer = 500, Optional height As Integer = 300)
        Dim userControl As New UserControl()

        userControl.Size = New Size(width, height)
        Dim userCont As New ToolStripControlHost(userControl)
        withCont.Dock = DockStyle.None
        userControl.Controls.Add(withCont)
        withCont.Location = New Point(0, 0)
        withCont.Size = userControl.Size
        withCont.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom

        btn.DropDown.Items.Add(userCont)

    End Sub

    ''' <summary>
    ''' Reverses btnMiniMode_Click. The strip comes back to the form and is hidden, each panel
    ''' returns to its original tab or container, the run-info combo selection is preserved as
    ''' before, and the hidden buttons are shown again.
    ''' </summary>
    Private Sub tsBtnFullMode_Click(sender As Object, e As EventArgs) Handles tsBtnFullMode.Click
        'reclaim mini mode
        ReclaimTSMiniMode()
        Me.tsMiniMode.Visible = False

        Me.Visible = True

        'reset the orientation
        Me.cdtTopLeft.Alignment = TabAlignment.Bottom

        UnLoadDropDownButton(Me.tsBtnFilters, Me.cdtTopLeft, Me.ccdLeft)
        UnLoadDropDownButton(Me.tsBtnStructures, Me.panStructures, Me.cdtpStructures)
        UnLoadDropDownButton(Me.tsBtnTimePeriods, Me.gridTimePeriods, Me.cdtpTimePeriods)
        UnLoadDropDownButton(Me.tsBtnResultSets, Me.gridSRIs, Me.cdtpSRIs)

        Dim oldSolItNum As Object = Me.comboCurrSolSRI.SelectedItem
        UnLoadDropDownButton(Me.tsBtnCurrSol, Me.panCurrSol, Me.cdtpCurrSol)

        'get it back
        If Me.comboCurrSolSRI.SelectedItem IsNot oldSolItNum Then Me.comboCurrSolSRI.SelectedItem = oldSolItNum

        'adjust bottom
        Me.btnMiniMode.Visible = True
        Me.btnFindClosest2Feas.Visible = True
        Me.btnFindHighFit.Visible = True
        Me.btnEditManual.Visible = True
        Me.btnWriteWarmStartFile.Visible = True
        ' Centers the clear button in the gap between btnFindClosest2Feas and btnEditManual. With
        ' a bottom of 100, a top of 160 and a height of 20, Top = 100 + (160 - 100 - 20) / 2 =
        ' 120.
        Me.btnClearCurrSol.Top = Me.btnFindClosest2Feas.Bottom + CInt((Me.btnEditManual.Top - Me.btnFindClosest2Feas.Bottom - Me.btnClearCurrSol.Height) / 2)

    End Sub

    ''' <summary>
    ''' Clears the drop-down hosts first so the control is no longer inside them, then puts it back
    ''' into its full-mode parent, filling it.
    ''' </summary>
    Private Sub UnLoadDropDownButton(btn As ToolStripDropDownButton, withCont As Control, fullPrnt As Control)
        btn.DropDown.Items.Clear()
        fullPrnt.Controls.Add(withCont)
        withCont.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' The tool tip follows the filter under the mouse, showing its Description, and is blank when
    ''' the pointer is not over a bound row. The other three filter grids do the same below.
    ''' </summary>
    Private Sub gridSelFilters_MouseMove(sender As Object, e As MouseEventArgs) Handles gridSelFilters.MouseMove
        Dim hit As HitTestInfo = Me.gridSelFilters.HitTest(e.X, e.Y)
        Dim userItem As ResultViewManager.ISolutionFilter = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ResultViewManager.ISolutionFilter)(Me.gridSelFilters, hit.Row)
        Dim toolTipText As String = If(userItem Is Nothing, "", userItem.Description)
        Me.toolTip.SetToolTip(Me.gridSelFilters, toolTipText)
    End Sub

    Private Sub gridVisFilters_MouseMove(sender As Object, e As MouseEventArgs) Handles gridVisFilters.MouseMove
        Dim hit As HitTestInfo = Me.gridVisFilters.HitTest(e.X, e.Y)
        Dim userItem As ResultViewManager.ISolutionFilter = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ResultViewManager.ISolutionFilter)(Me.gridVisFilters, hit.Row)
        Dim toolTipText As String = If(userItem Is Nothing, "", userItem.Description)
        Me.toolTip.SetToolTip(Me.gridVisFilters, toolTipText)
    End Sub

    Private Sub gridHilFilters_MouseMove(sender As Object, e As MouseEventArgs) Handles gridHilFilters.MouseMove
        Dim hit As HitTestInfo = Me.gridHilFilters.HitTest(e.X, e.Y)
        Dim userItem As ResultViewManager.ISolutionFilter = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ResultViewManager.ISolutionFilter)(Me.gridHilFilters, hit.Row)
        Dim toolTipText As String = If(userItem Is Nothing, "", userItem.Description)
        Me.toolTip.SetToolTip(Me.gridHilFilters, toolTipText)
    End Sub

    Private Sub gridColFilters_MouseMove(sender As Object, e As MouseEventArgs) Handles gridColFilters.MouseMove
        Dim hit As HitTestInfo = Me.gridColFilters.HitTest(e.X, e.Y)
        Dim userItem As ResultViewManager.IColorFilter = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ResultViewManager.IColorFilter)(Me.gridColFilters, hit.Row)
        Dim toolTipText As String = If(userItem Is Nothing, "", userItem.Description)
        Me.toolTip.SetToolTip(Me.gridColFilters, toolTipText)
    End Sub
#End Region

End Class
