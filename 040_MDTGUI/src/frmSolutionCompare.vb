' Shows two solution comparison panels side by side and keeps them in lockstep. Each scroll,
' selection, filter, collapse-state, diagram size and diagram visibility change in one panel is
' copied to the other by a mirrored handler pair. Around each copy the handler on the receiving
' panel is detached, so the copied change does not bounce back. When either panel gets a new
' solution, the form saves the other panel's collapse state, re-applies that panel's selection and
' marks the rows for matching. The real matching waits for the second GridContentsUpdated event
' that arrives while both panels hold solutions, and runs with panel events suspended.
Imports DRANONO.GUI
Public Class frmSolutionCompare
    Inherits DRANONO.GUI.TMOForm

    ''' <summary>
    ''' Passed to both panels in OnLoad; its CurrentSolution also seeds panel 1's selection there.
    ''' </summary>
    Protected WithEvents myViewMgr As ResultViewManager

    Private ReadOnly _catStyles As New Common.Collections.List(Of C1.Win.C1FlexGrid.CellStyle)(6)

    ''' <summary>
    ''' Set by a ChangedCurrentSolution handler when both panels hold different solutions, and
    ''' cleared once PerformMatchAdditions has run in the grid-update handler.
    ''' </summary>
    Private _needsMatching As Boolean = False
    ''' <summary>
    ''' Collapse state taken from the panel whose solution did not change, to be applied to both
    ''' panels after they rebuild; Nothing means no after-update work is pending.
    ''' </summary>
    Private _expState As Common.Collections.Dictionary(Of String, Boolean) = Nothing
    ''' <summary>
    ''' Toggles on each GridContentsUpdated while both panels have solutions, so only every second
    ''' such event does the matching and after-update work.
    ''' </summary>
    Private _readyForUpdate As Boolean = False
    ''' <summary>
    ''' The panel whose grid top row the other panel is scrolled to in DoAfterUpdateActions; it is
    ''' the panel that did not receive the new solution.
    ''' </summary>
    Private _scrollMatcher As ucSolutionComparePanel = Nothing

#Region " Properties "

    Public Property Solution1() As SiteUpgradeConfiguration
        Get
            Return Me.ucCompPanel1.CurrentSolution
        End Get
        Set(Value As SiteUpgradeConfiguration)
            Me.ucCompPanel1.CurrentSolution = Value
        End Set
    End Property
    Public Property Solution2() As SiteUpgradeConfiguration
        Get
            Return Me.ucCompPanel2.CurrentSolution
        End Get
        Set(Value As SiteUpgradeConfiguration)
            Me.ucCompPanel2.CurrentSolution = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter reads only panel 1, so the setter writes both panels to keep that value true for
    ''' panel 2 as well.
    ''' </summary>
    Public Property ShowUnitsColumn As Boolean
        Get
            Return ucCompPanel1.ShowUnitsColumn
        End Get
        Set(value As Boolean)
            ucCompPanel1.ShowUnitsColumn = value
            ucCompPanel2.ShowUnitsColumn = value
        End Set
    End Property
#End Region
    Public Sub New(ByVal viewMgr As DRANONO.ResultViewManager)
        ' Same as the two-argument form with no parent form.
        Me.New(Nothing, viewMgr)
    End Sub
    Public Sub New(ByVal parent As Form, ByVal viewMgr As DRANONO.ResultViewManager)
        ' The form keeps a fresh undo stack but has a null change detector and a null change
        ' saver, so no edits here are detected or saved.
        MyBase.New(parent, New DRANONO.GUI.TMOForm.Utilities(New Common.Undoing.UndoStack(), New DRANONO.GUI.TMOForm.NullChangeDetector(), New DRANONO.GUI.TMOForm.NullChangeSaver()))

        Me.InitializeComponent()

        ' Stored only here; the panels receive it in OnLoad, after their controls exist.
        Me.myViewMgr = viewMgr
    End Sub
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        ucCompPanel1.ViewManager = Me.myViewMgr
        ucCompPanel2.ViewManager = Me.myViewMgr
        tsFilter.Visible = False

        ' TryCast gives Nothing when the view manager's current solution is not a
        ' SiteUpgradeConfiguration, and panel 1 then starts with no selection.
        ucCompPanel1.SelectedObject = TryCast(DirectCast(Me.myViewMgr, DRANONO.ResultViewManager).CurrentSolution, SiteUpgradeConfiguration)
    End Sub
    ''' <summary>
    ''' Default indexer, so Me(panel) returns the opposite panel; any argument other than
    ''' ucCompPanel1, including Nothing, returns ucCompPanel1.
    ''' </summary>
    Default Friend ReadOnly Property OtherPanel(ByVal otherThan As ucSolutionComparePanel) As ucSolutionComparePanel
        Get
            If otherThan IsNot ucCompPanel1 Then
                Return ucCompPanel1
            Else : Return ucCompPanel2
            End If
        End Get
    End Property

    Private Sub ucCompPanel1_GridScrolled(ByVal compPanel As ucSolutionComparePanel, ByVal args As C1.Win.C1FlexGrid.RangeEventArgs) Handles ucCompPanel1.GridScrolled
        ' Panel 2's handler is detached so that scrolling panel 2 does not raise GridScrolled and
        ' scroll panel 1 back again in a loop; it is reattached afterwards, so the Handles
        ' subscription count stays at one.
        RemoveHandler ucCompPanel2.GridScrolled, AddressOf ucCompPanel2_GridScrolled

        ucCompPanel2.SetGridScrollRange(args.NewRange)

        AddHandler ucCompPanel2.GridScrolled, AddressOf ucCompPanel2_GridScrolled
    End Sub
    Private Sub ucCompPanel2_GridScrolled(ByVal compPanel As ucSolutionComparePanel, ByVal args As C1.Win.C1FlexGrid.RangeEventArgs) Handles ucCompPanel2.GridScrolled
        ' Mirror of the handler above, with the roles of the panels swapped.
        RemoveHandler ucCompPanel1.GridScrolled, AddressOf ucCompPanel1_GridScrolled

        ucCompPanel1.SetGridScrollRange(args.NewRange)

        AddHandler ucCompPanel1.GridScrolled, AddressOf ucCompPanel1_GridScrolled
    End Sub

    ''' <summary>
    ''' Handles filtering for the same set of items in both panels, if one panel is filtered
    ''' </summary>
    ''' <param name="compPanel"></param>
    ''' <param name="filter"></param>
    Private Sub ucCompPanel1_FilterApplied(ByVal compPanel As ucSolutionComparePanel, ByVal filter As String) Handles ucCompPanel1.FilterApplied

        ' Same detach-and-reattach guard as for scrolling, so the filter text is applied once to
        ' each panel and does not repeat.
        RemoveHandler ucCompPanel2.FilterApplied, AddressOf ucCompPanel2_FilterApplied

        ucCompPanel2.ApplyFilter(filter)

        AddHandler ucCompPanel2.FilterApplied, AddressOf ucCompPanel2_FilterApplied
    End Sub
    Private Sub ucCompPanel2_FilterApplied(ByVal compPanel As ucSolutionComparePanel, ByVal filter As String) Handles ucCompPanel2.FilterApplied

        RemoveHandler ucCompPanel1.FilterApplied, AddressOf ucCompPanel1_FilterApplied

        ucCompPanel1.ApplyFilter(filter)

        AddHandler ucCompPanel1.FilterApplied, AddressOf ucCompPanel1_FilterApplied
    End Sub


    Private Sub ucCompPanel1_CollapseStateChanged(ByVal compPanel As ucSolutionComparePanel, ByVal newState As Common.Collections.Dictionary(Of String, Boolean)) Handles ucCompPanel1.CollapseStateChanged

        RemoveHandler ucCompPanel2.CollapseStateChanged, AddressOf ucCompPanel2_CollapseStateChanged

        ' The state dictionary received from panel 1 is passed on unchanged, so both panels
        ' collapse the same rows.
        ucCompPanel2.ApplyCollapseState(newState, False)

        AddHandler ucCompPanel2.CollapseStateChanged, AddressOf ucCompPanel2_CollapseStateChanged
    End Sub
    Private Sub ucCompPanel2_CollapseStateChanged(ByVal compPanel As ucSolutionComparePanel, ByVal newState As Common.Collections.Dictionary(Of String, Boolean)) Handles ucCompPanel2.CollapseStateChanged

        RemoveHandler ucCompPanel1.CollapseStateChanged, AddressOf ucCompPanel1_CollapseStateChanged

        ucCompPanel1.ApplyCollapseState(newState, False)

        AddHandler ucCompPanel1.CollapseStateChanged, AddressOf ucCompPanel1_CollapseStateChanged
    End Sub


    Private Sub ucCompPanel1_DiagramPanelResized(ByVal sender As ucSolutionComparePanel, ByVal args As Common.Events.SingleValueEventArgs(Of Size)) Handles ucCompPanel1.DiagramPanelResized
        RemoveHandler ucCompPanel2.DiagramPanelResized, AddressOf ucCompPanel2_DiagramPanelResized

        ' The new size from the event args is copied so both diagram panels stay the same size.
        ucCompPanel2.SetDiagramPanelSize(args.Value)

        AddHandler ucCompPanel2.DiagramPanelResized, AddressOf ucCompPanel2_DiagramPanelResized
    End Sub
    Private Sub ucCompPanel2_DiagramPanelResized(ByVal sender As ucSolutionComparePanel, ByVal args As Common.Events.SingleValueEventArgs(Of Size)) Handles ucCompPanel2.DiagramPanelResized
        RemoveHandler ucCompPanel1.DiagramPanelResized, AddressOf ucCompPanel1_DiagramPanelResized

        ucCompPanel1.SetDiagramPanelSize(args.Value)

        AddHandler ucCompPanel1.DiagramPanelResized, AddressOf ucCompPanel1_DiagramPanelResized
    End Sub

    Private Sub ucCompPanel2_DiagramPanelVisibleChanged(ByVal sender As ucSolutionComparePanel, ByVal args As Common.Events.SingleValueEventArgs(Of Boolean)) Handles ucCompPanel2.DiagramPanelVisibleChanged
        RemoveHandler ucCompPanel1.DiagramPanelVisibleChanged, AddressOf ucCompPanel1_DiagramPanelVisibleChanged

        ' Visibility is mirrored the same way, here from panel 2 to panel 1.
        ucCompPanel1.SetDiagramPanelVisible(args.Value)

        AddHandler ucCompPanel1.DiagramPanelVisibleChanged, AddressOf ucCompPanel1_DiagramPanelVisibleChanged
    End Sub
    Private Sub ucCompPanel1_DiagramPanelVisibleChanged(ByVal sender As ucSolutionComparePanel, ByVal args As Common.Events.SingleValueEventArgs(Of Boolean)) Handles ucCompPanel1.DiagramPanelVisibleChanged
        RemoveHandler ucCompPanel2.DiagramPanelVisibleChanged, AddressOf ucCompPanel2_DiagramPanelVisibleChanged

        ucCompPanel2.SetDiagramPanelVisible(args.Value)

        AddHandler ucCompPanel2.DiagramPanelVisibleChanged, AddressOf ucCompPanel2_DiagramPanelVisibleChanged
    End Sub
    ''' <summary>
    ''' Adds rows to each of the 2 grids so that both contain the same set of rows
    ''' </summary>
    Private Sub PerformMatchAdditions()
        ' Two passes make the row sets equal in both directions. Example: panel 1 has rows A and B
        ' and panel 2 has B and C; panel 2 first gains A, and then panel 1 gains C from panel 2's
        ' updated list.
        Dim curPanelOrder As Common.Collections.List(Of Common.Util.Pair(Of String, String)) = ucCompPanel1.GetOrderedNodeRowPaths
        ucCompPanel2.AddMissingRows(curPanelOrder)

        Dim otherPanelOrder As Common.Collections.List(Of Common.Util.Pair(Of String, String)) = ucCompPanel2.GetOrderedNodeRowPaths
        ucCompPanel1.AddMissingRows(otherPanelOrder)
    End Sub

    Private Sub ucCompPanel1_ChangedCurrentSolution(ByVal compPanel As ucSolutionComparePanel, ByVal args As Common.Events.ModifiedValueEventArgs(Of SiteUpgradeConfiguration)) Handles ucCompPanel1.ChangedCurrentSolution
        ' Panel 2's collapse state is saved before its selection is re-applied, so after both
        ' grids rebuild each panel can take back the layout the user had.
        If ucCompPanel2.CurrentSolution IsNot Nothing Then
            _expState = ucCompPanel2.ExtractCollapseState(False, True)
        End If

        If ucCompPanel2.CurrentSolution IsNot Nothing Then
            ' Detaching stops the re-selection below from re-entering
            ' ucCompPanel2_ChangedCurrentSolution.
            RemoveHandler ucCompPanel2.ChangedCurrentSolution, AddressOf ucCompPanel2_ChangedCurrentSolution

            Dim selObj As SiteUpgradeConfiguration = ucCompPanel2.SelectedObject
            ' Setting Nothing first makes the next assignment a real change even when selObj is
            ' the same object, so panel 2 goes through its selection path again.
            ucCompPanel2.SelectedObject = Nothing
            ucCompPanel2.SelectedObject = selObj

            AddHandler ucCompPanel2.ChangedCurrentSolution, AddressOf ucCompPanel2_ChangedCurrentSolution
        End If

        ' If both panels show the same solution, no row matching is needed; otherwise panel 1 is
        ' later scrolled to match panel 2's top row.
        If BothPanelsHaveSolutions AndAlso ucCompPanel1.CurrentSolution IsNot ucCompPanel2.CurrentSolution Then
            Me._needsMatching = True
            Me._scrollMatcher = ucCompPanel2
        End If
    End Sub
    Private Sub ucCompPanel2_ChangedCurrentSolution(ByVal compPanel As ucSolutionComparePanel, ByVal args As Common.Events.ModifiedValueEventArgs(Of SiteUpgradeConfiguration)) Handles ucCompPanel2.ChangedCurrentSolution
        If ucCompPanel1.CurrentSolution IsNot Nothing Then
            _expState = ucCompPanel1.ExtractCollapseState(False, True)
        End If

        If ucCompPanel1.CurrentSolution IsNot Nothing Then
            RemoveHandler ucCompPanel1.ChangedCurrentSolution, AddressOf ucCompPanel1_ChangedCurrentSolution

            Dim selObj As SiteUpgradeConfiguration = ucCompPanel1.SelectedObject
            ucCompPanel1.SelectedObject = Nothing
            ucCompPanel1.SelectedObject = selObj

            AddHandler ucCompPanel1.ChangedCurrentSolution, AddressOf ucCompPanel1_ChangedCurrentSolution
        End If

        If BothPanelsHaveSolutions AndAlso ucCompPanel1.CurrentSolution IsNot ucCompPanel2.CurrentSolution Then
            Me._needsMatching = True
            Me._scrollMatcher = ucCompPanel1
        End If
    End Sub
    Private ReadOnly Property BothPanelsHaveSolutions As Boolean
        Get
            Return ucCompPanel2.CurrentSolution IsNot Nothing AndAlso ucCompPanel1.CurrentSolution IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Shared by both panels.
    ''' </summary>
    Private Sub ucCompPanel_GridContentsUpdated(ByVal sender As ucSolutionComparePanel, ByVal args As System.EventArgs) Handles ucCompPanel1.GridContentsUpdated, ucCompPanel2.GridContentsUpdated
        If BothPanelsHaveSolutions Then
            ' Example: after a solution change, both panels rebuild and each raises this event.
            ' The first event only arms the flag, and the second does the work and resets the
            ' flag.
            If Not _readyForUpdate Then
                _readyForUpdate = True
                Return
            End If
            _readyForUpdate = False
            ' The earlier suspension values are saved and restored in Finally rather than set to
            ' False, so a suspension set elsewhere is kept even if matching throws.
            Dim oldEventSuspend1 As Boolean = ucCompPanel1.EventsSuspended
            Dim oldEventSuspend2 As Boolean = ucCompPanel2.EventsSuspended
            ucCompPanel1.EventsSuspended = True
            ucCompPanel2.EventsSuspended = True
            Try

                ' Matching runs before DoAfterUpdateActions, so the collapse state and scroll
                ' position are applied to grids that have the same rows.
                If Me._needsMatching Then
                    PerformMatchAdditions()
                    _needsMatching = False
                End If

                DoAfterUpdateActions()
            Finally
                ucCompPanel1.EventsSuspended = oldEventSuspend1
                ucCompPanel2.EventsSuspended = oldEventSuspend2
            End Try
        End If
    End Sub
    Private Sub DoAfterUpdateActions()
        ' Scroll alignment is done only when a collapse state was captured; otherwise
        ' _scrollMatcher stays set until a later update.
        If _expState IsNot Nothing Then
            ucCompPanel1.ApplyCollapseState(_expState, False)
            ucCompPanel2.ApplyCollapseState(_expState, False)

            If _scrollMatcher IsNot Nothing Then
                ' Example: when _scrollMatcher is panel 2, Me(panel 2) returns panel 1, which is
                ' then scrolled to panel 2's top row.
                Me(_scrollMatcher)?.SetGridScrollRange(_scrollMatcher.GetGridScrollTopRow)
                Me._scrollMatcher = Nothing
            End If

            _expState = Nothing
        End If
    End Sub

    Private Sub ucCompPanel1_GridSelectionChanged(ByVal sender As ucSolutionComparePanel, ByVal args As C1.Win.C1FlexGrid.RangeEventArgs) Handles ucCompPanel1.GridSelectionChanged
        ' The selected range is mirrored with the same detach guard used for scrolling, so both
        ' grids select the same rows.
        RemoveHandler ucCompPanel2.GridSelectionChanged, AddressOf ucCompPanel2_GridSelectionChanged

        ucCompPanel2.SetGridSelection(args.NewRange)

        AddHandler ucCompPanel2.GridSelectionChanged, AddressOf ucCompPanel2_GridSelectionChanged
    End Sub
    Private Sub ucCompPanel2_GridSelectionChanged(ByVal sender As ucSolutionComparePanel, ByVal args As C1.Win.C1FlexGrid.RangeEventArgs) Handles ucCompPanel2.GridSelectionChanged
        RemoveHandler ucCompPanel1.GridSelectionChanged, AddressOf ucCompPanel1_GridSelectionChanged

        ucCompPanel1.SetGridSelection(args.NewRange)

        AddHandler ucCompPanel1.GridSelectionChanged, AddressOf ucCompPanel1_GridSelectionChanged
    End Sub
End Class
