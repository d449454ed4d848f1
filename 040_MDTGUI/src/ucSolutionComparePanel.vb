' Hosts one solution (a SiteUpgradeConfiguration) in a properties grid and a diagram, with a combo
' box and a pick-from-results toggle for choosing it, and forwards grid and diagram events so a
' container can keep several panels in step. Whichever input is used (the SelectedObject property,
' the combo, or the view manager's CurrentSolutionChanged while the toggle is checked), it goes
' through the SelectedObject setter. That setter updates the grid, the combo and the diagram, then
' raises ChangedCurrentSolution. Setting ViewManager clears the solution and refills the combo
' from the final iteration of the solver's data, so the view manager must be set before the combo
' offers anything.
Imports System.Runtime.CompilerServices
Imports Common.Collections
Imports Common.Events
Imports Common.Util

Public Class ucSolutionComparePanel
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " Solution Combo Box Handling "

    ''' <summary>
    ''' Combo item holding one solution; the combo shows the solution's EvaluationNumber as its
    ''' text.
    ''' </summary>
    Private Class SolutionComboWrapper
        Private _sol As SiteUpgradeConfiguration

        Public ReadOnly Property Solution As SiteUpgradeConfiguration
            Get
                Return _sol
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _sol.EvaluationNumber.ToString()
        End Function

        ''' <summary>
        ''' Equality is reference identity of the wrapped solution, so a freshly built wrapper for
        ''' the same solution matches the item already in the combo when ResetSelectionCombo assigns
        ''' SelectedItem.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Dim other As SolutionComboWrapper = TryCast(obj, SolutionComboWrapper)
            Return other IsNot Nothing AndAlso Me._sol Is other._sol
        End Function

        Public Sub New(sol As SiteUpgradeConfiguration)
            _sol = sol
        End Sub
    End Class

#End Region

#Region " Events "

    Public Event ChangedCurrentSolution(compPanel As ucSolutionComparePanel, args As ModifiedValueEventArgs(Of SiteUpgradeConfiguration))

    Public Event FilterApplied(compPanel As ucSolutionComparePanel, filter As String)

    ''' <summary>
    ''' Grid events are forwarded with this panel as sender, and only while EventsSuspended is
    ''' False.
    ''' </summary>
    Private Sub pgSolution_FilterApplied(sender As ucPropertiesGrid, filter As String) Handles pgSolution.FilterApplied
        If Not EventsSuspended Then RaiseEvent FilterApplied(Me, filter)
    End Sub

    Public Event GridScrolled(compPanel As ucSolutionComparePanel, args As C1.Win.C1FlexGrid.RangeEventArgs)

    Private Sub pgSolution_GridScrolled(sender As ucPropertiesGrid, args As C1.Win.C1FlexGrid.RangeEventArgs) Handles pgSolution.GridScrolled
        If Not EventsSuspended Then RaiseEvent GridScrolled(Me, args)
    End Sub

    Public Event CollapseStateChanged(compPanel As ucSolutionComparePanel, newState As Dictionary(Of String, Boolean))

    Private Sub pgSolution_CollapseStateChanged(sender As ucPropertiesGrid, newState As Dictionary(Of String, Boolean)) Handles pgSolution.CollapseStateChanged
        If Not EventsSuspended Then RaiseEvent CollapseStateChanged(Me, newState)
    End Sub

    Public Event GridContentsUpdated(sender As ucSolutionComparePanel, args As EventArgs)

    Private Sub pgSolution_GridContentsUpdated(sender As ucPropertiesGrid, args As EventArgs) Handles pgSolution.GridContentsUpdated
        If Not EventsSuspended Then RaiseEvent GridContentsUpdated(Me, args)
    End Sub

    Public Event DiagramPanelResized(sender As ucSolutionComparePanel, args As SingleValueEventArgs(Of Size))

    Public Event GridSelectionChanged(sender As ucSolutionComparePanel, args As C1.Win.C1FlexGrid.RangeEventArgs)

    Public Event DiagramPanelVisibleChanged(sender As ucSolutionComparePanel, args As SingleValueEventArgs(Of Boolean))

    ''' <summary>
    ''' Unlike the grid forwards above, the diagram resize and visibility events and
    ''' GridSelectionChanged are raised whether or not events are suspended.
    ''' </summary>
    Private Sub cscpDiagram_Resize(sender As Object, e As EventArgs) Handles cscpDiagram.Resize
        RaiseEvent DiagramPanelResized(Me, New SingleValueEventArgs(Of Size)(cscpDiagram.Size))
    End Sub

    Private Sub cscpDiagram_VisibleChanged(sender As Object, e As EventArgs) Handles cscpDiagram.VisibleChanged
        RaiseEvent DiagramPanelVisibleChanged(Me, New SingleValueEventArgs(Of Boolean)(cscpDiagram.Visible))
    End Sub

    Private Sub pgSolution_GridSelectionChanged(sender As ucPropertiesGrid, args As C1.Win.C1FlexGrid.RangeEventArgs) Handles pgSolution.GridSelectionChanged
        RaiseEvent GridSelectionChanged(Me, args)
    End Sub

#End Region

    Private Sub tsbZoomFull_Click(sender As Object, e As EventArgs) Handles tsbZoomFull.Click
        ucDg.ScrollMicrogridIntoView()
    End Sub

#Region " Properties "

#Region " Embedded View "

    Protected WithEvents myViewMgr As DRANONO.ResultViewManager

#End Region

    ''' <summary>
    ''' Suspension is held by the grid, so setting this also silences the grid's own events, not
    ''' just the ones this panel raises.
    ''' </summary>
    Public Property EventsSuspended() As Boolean
        Get
            Return pgSolution.EventsSuspended
        End Get
        Set(ByVal value As Boolean)
            pgSolution.EventsSuspended = value
        End Set
    End Property

    ''' <summary>
    ''' The setter does nothing when the same instance is assigned again, so no duplicate
    ''' ChangedCurrentSolution is raised.
    ''' </summary>
    Public Property SelectedObject() As SiteUpgradeConfiguration
        Get
            Return CType(pgSolution.SelectedObject, SiteUpgradeConfiguration)
        End Get
        Set(ByVal value As SiteUpgradeConfiguration)
            If pgSolution.SelectedObject IsNot value Then
                Dim prevSol As SiteUpgradeConfiguration = TryCast(pgSolution.SelectedObject, SiteUpgradeConfiguration)

                pgSolution.SelectedObject = value

                ' The combo is updated with its handler detached; otherwise its
                ' SelectedIndexChanged would re-enter this setter.
                ResetSelectionCombo(value)

                ' When the value is Nothing the diagram is not reinitialized and keeps its
                ' previous content; otherwise it starts on the main site's first microgrid, or on
                ' Nothing if there are none.
                If value IsNot Nothing Then
                    ucDg.Initialize(value, value.MainSite.Microgrids.FirstOrDefault())
                End If

                ' The event carries both the previous and the new solution, e.g. Nothing to a
                ' solution on first selection, or a solution to Nothing when the view manager
                ' changes.
                If Not EventsSuspended Then
                    RaiseEvent ChangedCurrentSolution(Me, New ModifiedValueEventArgs(Of SiteUpgradeConfiguration)(prevSol, value))
                End If
            End If
        End Set
    End Property

    Private Sub ResetSelectionCombo(sel As SiteUpgradeConfiguration)
        RemoveHandler tsComboConfigNum.SelectedIndexChanged, AddressOf tsComboConfigNum_SelectedIndexChanged

        ' Finally reattaches the handler even if the assignment throws, so the combo keeps driving
        ' the selection afterwards.
        Try
            tsComboConfigNum.SelectedItem = If(sel Is Nothing, Nothing, New SolutionComboWrapper(sel))
        Finally
            AddHandler tsComboConfigNum.SelectedIndexChanged, AddressOf tsComboConfigNum_SelectedIndexChanged
        End Try
    End Sub

    Public Property ViewManager() As DRANONO.ResultViewManager
        Get
            Return myViewMgr
        End Get
        Set(ByVal value As DRANONO.ResultViewManager)
            ' Assigning a different manager passes it to the diagram and the grid, clears the
            ' current solution, which raises ChangedCurrentSolution unless suspended, and rebuilds
            ' the combo. The combo is refilled after clearing, so no entry is left selected.
            If value IsNot myViewMgr Then
                myViewMgr = value
                ucDg.CurrentViewManager = myViewMgr
                pgSolution.ViewManager = value

                CurrentSolution = Nothing
                ReloadConfigNumCombo()
            End If
        End Set
    End Property

#Region " Nodes Properties Handling "

    Public Sub SetGridScrollRange(rng As C1.Win.C1FlexGrid.CellRange)
        pgSolution.SetGridScrollRange(rng)
    End Sub

    Public Sub SetGridScrollRange(topRow As Integer)
        pgSolution.SetGridScrollRange(topRow)
    End Sub

#End Region

    ''' <summary>
    ''' Alias of SelectedObject with identical behaviour.
    ''' </summary>
    Public Property CurrentSolution() As SiteUpgradeConfiguration
        Get
            Return SelectedObject
        End Get
        Set(ByVal value As SiteUpgradeConfiguration)
            SelectedObject = value
        End Set
    End Property

    ''' <summary>
    ''' One-shot flag, set by checking the toggle button, so that the next solution change in the
    ''' view manager is adopted by this panel.
    ''' </summary>
    Private _listenForSelChange As Boolean = False

    Private Sub tsBtnChooseConfig_Click(sender As Object, e As EventArgs) Handles tsBtnChooseConfig.Click
        _listenForSelChange = Me.tsBtnChooseConfig.Checked
    End Sub

    ''' <summary>
    ''' When armed, the flag is cleared before adopting the solution, so only one change is
    ''' captured. A new solution that is not a SiteUpgradeConfiguration becomes Nothing and clears
    ''' the panel. The button is then unchecked.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(sender As DRANONO.ResultViewManager, args As ModifiedValueEventArgs(Of DRANONO.ResultViewManager.SolutionInfo)) Handles myViewMgr.CurrentSolutionChanged
        If _listenForSelChange Then
            _listenForSelChange = False
            Me.SelectedObject = TryCast(args.NewValue.Solution, SiteUpgradeConfiguration)
            tsBtnChooseConfig.Checked = False
        End If
    End Sub

    Public Property ShowUnitsColumn() As Boolean
        Get
            Return pgSolution.ShowUnitsColumn
        End Get
        Set(ByVal value As Boolean)
            pgSolution.ShowUnitsColumn = value
        End Set
    End Property

#End Region

    Public Sub ApplyFilter(filter As String)
        pgSolution.ApplyFilter(filter)
    End Sub

    Public Sub AddMissingRows(rowPths As IReadOnlyList(Of Pair(Of String, String)))
        pgSolution.AddMissingRows(rowPths)
    End Sub

    Public Function GetOrderedNodeRowPaths() As List(Of Pair(Of String, String))
        Return pgSolution.GetOrderedNodeRowPaths()
    End Function

    ''' <summary>
    ''' Only the height is used: a requested height of 200 gives a panel height of 207; the width is
    ''' ignored.
    ''' </summary>
    Public Sub SetDiagramPanelSize(sz As Size)
        cscpDiagram.Height = sz.Height + 7
    End Sub

    Public Sub SetDiagramPanelVisible(vis As Boolean)
        cscpDiagram.Visible = vis
    End Sub

    Public Sub ExpandAllNodes()
        pgSolution.ExpandAllGridItems()
    End Sub

    Public Function ExtractCollapseState(Optional defCS As Boolean = False, Optional loadOnlyNonDefCS As Boolean = False) As Dictionary(Of String, Boolean)
        Return pgSolution.GetNodeExpansionStates(defCS, loadOnlyNonDefCS)
    End Function

    Public Sub ApplyCollapseState(newState As Dictionary(Of String, Boolean), Optional defSt As Boolean = False)
        pgSolution.ApplyNodeExpansionStates(newState, defSt)
    End Sub

    Public Sub SetGridSelection(newSel As C1.Win.C1FlexGrid.CellRange)
        pgSolution.SetGridSelection(newSel)
    End Sub

    Public Function GetGridScrollTopRow() As Integer
        Return pgSolution.GetGridScrollTopRow()
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The diagram's tool strips are hidden (ShowMainToolstrip, ShowHighlightToolstrip), so their
        ' panels are too: Mono's ToolStripPanel sizes itself to its rows, hidden strips included, and
        ' the diagram's dock layout back to its visible strips, without end.
        ucDg.tscDiagram.TopToolStripPanelVisible = False
        ucDg.tscDiagram.LeftToolStripPanelVisible = False
    End Sub

    ''' <summary>
    ''' Rebuilds the combo from scratch with its handler detached, so clearing and refilling never
    ''' changes the selected solution.
    ''' </summary>
    Private Sub ReloadConfigNumCombo()
        RemoveHandler tsComboConfigNum.SelectedIndexChanged, AddressOf tsComboConfigNum_SelectedIndexChanged
        tsComboConfigNum.Items.Clear()
        tsComboConfigNum.SelectedIndex = -1

        Dim res As DRANONO.ResultViewManager.SolutionInfo = If(myViewMgr Is Nothing, Nothing, myViewMgr.CurrentSolutionInfo)
        If res IsNot Nothing Then
            With CType(res.RunInfo, SolverRunInfo)
                ' Without a solver there is nothing to list; the handler is reattached before
                ' leaving and the combo stays empty.
                If .Solver Is Nothing Then
                    AddHandler tsComboConfigNum.SelectedIndexChanged, AddressOf tsComboConfigNum_SelectedIndexChanged
                    Return
                End If

                Dim allData As DRANONO.IterationDataSet = .Solver.AllData
                ' The iteration data is read under its reading lock, which is released in Finally
                ' even if filling the combo throws.
                allData.LockForReading(-1)
                Try
                    ' Only the last entry of AllData is listed, and Last requires at least one
                    ' entry. Every configuration of every IterationData in that entry gets one
                    ' combo item, e.g. two iteration records with three configurations each give
                    ' six items.
                    Dim finalRes As List(Of DRANONO.IterationData) = allData.AllData.Last()
                    ' BeginUpdate and EndUpdate batch the additions, so the combo is redrawn once
                    ' rather than once per item.
                    tsComboConfigNum.BeginUpdate()

                    For Each iterData As DRANONO.IterationData In finalRes
                        For Each sol As SiteUpgradeConfiguration In iterData.Configurations
                            Dim wrapper As New SolutionComboWrapper(sol)
                            tsComboConfigNum.Items.Add(wrapper)
                        Next
                    Next

                    tsComboConfigNum.EndUpdate()
                Finally
                    allData.ReleaseReadingLock()
                End Try
                AddHandler tsComboConfigNum.SelectedIndexChanged, AddressOf tsComboConfigNum_SelectedIndexChanged
            End With
        End If
    End Sub

    ''' <summary>
    ''' A user pick in the combo becomes the panel's selection through SelectedObject, with the same
    ''' grid, diagram and event updates as any other route.
    ''' </summary>
    Private Sub tsComboConfigNum_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tsComboConfigNum.SelectedIndexChanged
        Dim selWrapper As SolutionComboWrapper = CType(tsComboConfigNum.SelectedItem, SolutionComboWrapper)
        ConfigNumComboSelectionChanged(selWrapper)
    End Sub

    Private Sub ConfigNumComboSelectionChanged(config As SolutionComboWrapper)
        SelectedObject = config.Solution
    End Sub

End Class
