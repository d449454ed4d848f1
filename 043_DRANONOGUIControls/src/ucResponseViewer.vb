' Lists each constraint of the current solution's response set as a node row in a FlexGrid, with
' the item in column 0 and a per-row extractor in the row's UserData, and keeps the column-0
' checkboxes in step with a hosted plot's response-function collection. Checking a row adds its
' function to the plot, and unchecking removes it. The plot's added and removed events re-sync the
' checks and are raised again as this control's own events. Filling, colouring and syncing the
' grid each exit early when the view manager, its current solution or the plot they need is
' missing. Rows whose response is not fully feasible get the grid's "Infeas" style, captured on
' load.
Imports C1.Win.C1FlexGrid
Imports Common.Databinding
Imports Common.Collections
Imports Common.Events

Partial Public Class ucResponseViewer
    Inherits ucViewManaged

    ''' <summary>
    ''' Remembers the entity under the mouse so the tick can show its Notes; Start records it before
    ''' starting the timer, and Stop clears it so no stale entity is kept.
    ''' </summary>
    Protected Friend Class ToolTipTimer
        Inherits Timer
        Public ent As Common.Entities.IEntity
        Public Overloads Sub Start(ByVal ent As Common.Entities.IEntity)
            Me.ent = ent
            MyBase.Start()
        End Sub
        Public Overloads Sub [Stop]()
            Me.ent = Nothing
            MyBase.Stop()
        End Sub
        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            MyBase.New(container)
        End Sub
    End Class

    ''' <summary>
    ''' Raised from the plot's added handler, after the grid checks have been re-synced.
    ''' </summary>
    Public Delegate Sub SelectedResponseFunctionAddedEventHandler(ByVal who As ucResponseViewer, ByVal respFunc As ResponseFunction)
    Public Event SelectedResponseFunctionAdded As SelectedResponseFunctionAddedEventHandler

    Public Delegate Sub SelectedResponseFunctionRemovedEventHandler(ByVal who As ucResponseViewer, ByVal respFunc As ResponseFunction)
    Public Event SelectedResponseFunctionRemoved As SelectedResponseFunctionRemovedEventHandler

    Private _rsExtractor As IResponseSetExtractor
    Private _infeasStyle As CellStyle
    Private WithEvents myPlot As ucResponseViewPlot
    Private _allowMultiple As Boolean = True

    Public Property AllowMultipleResponses() As Boolean
        Get
            Return _allowMultiple
        End Get
        Set(ByVal value As Boolean)
            ' Assigning the current value touches no rows.
            If _allowMultiple = value Then
                ' no change
                Exit Property
            Else
                ' change
                _allowMultiple = value
                ' Turning the option off unchecks every row except the grid's current row, so at
                ' most the focused row stays checked.
                If Not _allowMultiple Then
                    ' disable limits resp, set to none
                    Dim curRow As Integer = gridRFSResps.Row
                    For Each row As C1.Win.C1FlexGrid.Row In gridRFSResps.Rows
                        If row.Index = curRow Then Continue For
                        ' ignore the sele row
                        If gridRFSResps.GetCellCheck(row.Index, 0) <> C1.Win.C1FlexGrid.CheckEnum.Unchecked Then
                            gridRFSResps.SetCellCheck(row.Index, 0, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                        End If
                    Next
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Capacity assumes one fixed row and is clamped at zero, e.g. 5 rows gives 4. Rows are scanned
    ''' top-down from the first non-fixed row, so the list follows grid order.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Function GetSelectedResponseFunctions() As IReadOnlyList(Of ResponseFunction)
        ' build one list based on which ones are checked
        Dim result As New List(Of ResponseFunction)(Math.Max(gridRFSResps.Rows.Count - 1, 0))
        With gridRFSResps.Rows
            For ir As Integer = .Fixed To .Count - 1
                If gridRFSResps.GetCellCheck(ir, 0) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                    result.Add(GetResponseFunction(ir))
                End If
            Next
        End With

        Return result
    End Function


    ''' <summary>
    ''' Assigning the same instance does nothing; otherwise the grid is rebuilt from the new
    ''' extractor. The focus row is read before the reload, and the plot's response set is replaced
    ''' only if a non-fixed row had focus then.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property ResponseSetExtractor() As IResponseSetExtractor
        Set(ByVal value As IResponseSetExtractor)
            If value Is _rsExtractor Then Exit Property

            _rsExtractor = value
            Dim gridFocusRow As Integer = gridRFSResps.Row
            LoadResponseLevelGrid()
            Dim soln As SOSUpgradeConfiguration = If(myViewMgr Is Nothing, Nothing, myViewMgr.CurrentSolution)
            If _rsExtractor Is Nothing OrElse soln Is Nothing Then Exit Property
            If gridFocusRow >= gridRFSResps.Rows.Fixed AndAlso myPlot IsNot Nothing Then
                Dim rs As ResponseSet = _rsExtractor.ResponseSet(soln, Nothing) ' all responses
                myPlot.ResponseSet = rs
            End If

            ColorAllRFRespsGridRows()
            ManageRFRowChecks()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property ViewerPlot() As ucResponseViewPlot
        Get
            Return myPlot
        End Get
        Set(ByVal value As ucResponseViewPlot)
            If value Is myPlot Then Exit Property
            ' The old plot is taken out of Controls before it is disposed, so the form no longer
            ' holds it.
            If myPlot IsNot Nothing Then
                Me.Controls.Remove(myPlot)
                myPlot.Dispose()
            End If
            myPlot = Nothing
            ' A Nothing plot counts as supporting multiple functions, so clearing the plot never
            ' unchecks rows.
            Dim supportsMultipleRFs As Boolean = value Is Nothing OrElse value.SupportsMultipleResponseFunctions
            Dim rflist As IReadOnlyList(Of ResponseFunction) = GetSelectedResponseFunctions()
            If Not supportsMultipleRFs AndAlso rflist.Count > 1 Then
                ' only allow the first one that is checked
                With gridRFSResps.Rows
                    Dim foundOne As Boolean = False
                    ' Keeps the topmost checked row and unchecks every later one.
                    For ir As Integer = .Fixed To .Count - 1
                        If gridRFSResps.GetCellCheck(ir, 0) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                            If foundOne = False Then
                                foundOne = True
                            Else
                                gridRFSResps.SetCellCheck(ir, 0, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                            End If
                        End If
                    Next ir
                End With
                rflist = GetSelectedResponseFunctions()
            End If
            ' At this point myPlot is Nothing, so adding to the new plot's collection reaches none
            ' of this control's WithEvents handlers; they attach only when the plot is assigned
            ' below.
            If value IsNot Nothing Then
                ' copy over the checked RFs
                For Each rf As ResponseFunction In GetSelectedResponseFunctions()
                    value.ResponseFunctions.Add(rf)
                Next
                myPlot = value
                Me.Controls.Add(myPlot)
                myPlot.Dock = DockStyle.Fill
                myPlot.BringToFront()
            Else
                myPlot = value
            End If
            ' Gives the newly attached plot the current solution's full response set.
            RebuildChart()
        End Set
    End Property

    ''' <summary>
    ''' Does nothing without a plot, view manager or current solution. A Nothing response set leaves
    ''' the plot's previous set in place.
    ''' </summary>
    Public Sub RebuildChart()
        If myPlot Is Nothing Then Exit Sub
        If myViewMgr Is Nothing Then Exit Sub
        Dim soln As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
        If soln Is Nothing Then Exit Sub

        Dim rs As ResponseSet = _rsExtractor.ResponseSet(soln, Nothing)

        If rs IsNot Nothing Then
            myPlot.ResponseSet = rs

        End If
    End Sub

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ResponseFunctions() As IKeyedCollectionWithUndo(Of Guid, ResponseFunction)
        Get
            ' Returns Nothing when no plot is attached, so callers must check before use.
            If myPlot IsNot Nothing Then
                Return myPlot.ResponseFunctions
            End If
            Return Nothing
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property RFGrid() As C1FlexGrid
        Get
            Return gridRFSResps
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Default Public ReadOnly Property ResponseFunction(ByVal gridRow As Integer) As ResponseFunction
        Get
            ' Unlike GetResponseFunction, this range check admits fixed rows; TryCast returns
            ' Nothing for any cell that is not a ResponseFunction.
            If gridRow >= 0 AndAlso gridRow < gridRFSResps.Rows.Count Then
                Return TryCast(gridRFSResps.Item(gridRow, 0), ResponseFunction)
            End If
            Return Nothing
        End Get
    End Property

    Public Overrides Sub RefreshContents()
        ' The chart goes first; colours and check states are then recomputed from the same
        ' solution.
        RebuildChart()
        ColorAllRFRespsGridRows()
        ManageRFRowChecks()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' Until this runs, _infeasStyle is Nothing, and any colouring done earlier gives
        ' infeasible rows no style.
        Me._infeasStyle = Me.gridRFSResps.Styles("Infeas")

        ' A plot passed to the constructor is parented and docked here, not in the constructor.
        If myPlot IsNot Nothing Then
            myPlot.Parent = Me
            myPlot.Dock = DockStyle.Fill
            myPlot.BringToFront()
        End If

        LoadResponseLevelGrid()
        ColorAllRFRespsGridRows()
        ManageRFRowChecks()

        Me.NeedIdleRefresh = True
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnDisposed(ByVal e As System.EventArgs)
        ' The base disposal runs first. Clearing the WithEvents field then also detaches the plot
        ' handlers.
        MyBase.OnDisposed(e)
        myPlot = Nothing
    End Sub

    Private Sub LoadResponseLevelGrid()
        ' Truncating to the fixed rows first leaves the grid empty even when an early exit
        ' follows.
        gridRFSResps.Rows.Count = gridRFSResps.Rows.Fixed
        If Me.myViewMgr Is Nothing Then Exit Sub
        Dim soln As SOSUpgradeConfiguration = Me.myViewMgr.CurrentSolution
        If soln Is Nothing OrElse Me._rsExtractor Is Nothing Then Exit Sub

        ' get a response extractor for responses
        Dim rsExtractor As ResponseSet = Me._rsExtractor.ResponseSet(soln, Nothing) ' passing Nothing will allow it to include all responses (not constrained to one)
        If rsExtractor Is Nothing Then
            Exit Sub ' just bail
        End If

        gridRFSResps.BeginUpdate()
        ' populate the lists of constraints (don't rename them here)
        For Each cnstrnt As Constraint In rsExtractor.Constraints
            ' Each constraint becomes a top-level node with its own extractor.
            ' ColorAllRFRespsGridRows later reads that extractor from UserData.
            LoadResponseLevelItem(cnstrnt, 0, New MultiSameConstraintResponseExtractor(cnstrnt))
        Next
        gridRFSResps.EndUpdate()
        ' Setting -1 first makes the next assignment a real move even if the index is unchanged.
        ' With Fixed=1, a filled grid of 4 rows lands on row 1, and an empty one on row 0.
        gridRFSResps.Row = -1
        gridRFSResps.Row = Math.Min(gridRFSResps.Rows.Count - 1, gridRFSResps.Rows.Fixed)
    End Sub
    ''' <summary>
    ''' Appends one node row: the item goes in column 0, the level sets its outline depth, and the
    ''' extractor is stored in UserData.
    ''' </summary>
    Private Sub LoadResponseLevelItem(ByVal item As Object, ByVal level As Integer, ByVal extractor As IResponseExtractor)
        Dim gridRows As RowCollection = gridRFSResps.Rows
        Dim ir As Integer = gridRows.Count
        gridRows.Count += 1 'add one row
        gridRFSResps(ir, 0) = item
        gridRows(ir).IsNode = True
        gridRows(ir).Node.Level = level
        gridRows(ir).UserData = extractor
    End Sub

    ''' <summary> Given a response function, finds the grid row containing it </summary>
    ''' <param name="ofRF">response function to find</param>
    ''' <returns>row number</returns>
    ''' <remarks>Returns -1 if grid (backbone) doesn't contain the thing</remarks>
    Private Function FindRow(ByVal ofRF As ResponseFunction) As Integer
        With gridRFSResps.Rows
            For ir As Integer = .Fixed To .Count - 1
                ' Compares by reference with Is and returns the first matching row.
                If GetResponseFunction(ir) Is ofRF Then
                    Return ir
                End If
            Next ir
        End With
        Return -1
    End Function

    Private Sub gridRFSResps_MouseEnterCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRFSResps.MouseEnterCell
        ' Only cells holding an Entity start the timer, so the tooltip appears after a delay
        ' rather than at once.
        Dim ent As Common.Entities.Entity = TryCast(gridRFSResps.Item(e.Row, e.Col), Common.Entities.Entity)
        If ent IsNot Nothing Then
            tmrTooltip.Start(ent)
        End If
    End Sub
    Private Sub gridRFSResps_MouseLeaveCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRFSResps.MouseLeaveCell
        ' Clears any shown tooltip and stops the timer so a pending tick cannot show the notes of
        ' a cell already left.
        toolTip.SetToolTip(gridRFSResps, Nothing)
        tmrTooltip.Stop()
    End Sub
    Private Sub tmrTooltip_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrTooltip.Tick
        Dim prevNote As String = If(tmrTooltip.ent Is Nothing, String.Empty, tmrTooltip.ent.Notes)
        ' Shows the notes once, then stops the timer so each hover produces a single tick.
        toolTip.SetToolTip(gridRFSResps, tmrTooltip.ent.Notes)
        tmrTooltip.Stop()
    End Sub

    Private Sub gridRFSResps_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRFSResps.CellChecked
        If myPlot Is Nothing Then Exit Sub
        If myViewMgr Is Nothing Then Exit Sub
        Dim soln As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
        Dim extractedRS As ResponseSet = _rsExtractor.ResponseSet(soln, Nothing)

        ' The check state is read after the toggle, so Checked means the user just ticked the row.
        Dim adding As Boolean = (gridRFSResps.GetCellCheck(e.Row, e.Col) = C1.Win.C1FlexGrid.CheckEnum.Checked)
        With gridRFSResps
            Dim rf As ResponseFunction = GetResponseFunction(e.Row)
            If rf IsNot Nothing Then
                If adding Then
                    ' Changing the plot's collection raises its added or removed event, whose
                    ' handlers re-sync every check through ManageRFRowChecks.
                    myPlot.ResponseFunctions.Add(rf)
                Else
                    myPlot.ResponseFunctions.Remove(rf)
                End If
                Me.NeedIdleRefresh = True
            End If
        End With

    End Sub

    Private Function GetCurrentResponseFunction() As ResponseFunction
        Return GetResponseFunction(gridRFSResps.Row)
    End Function
    Private Function GetResponseFunction(ByVal inRow As Integer) As ResponseFunction
        With gridRFSResps.Rows
            ' Fixed rows and out-of-range indices, such as -1 when no row is selected, yield
            ' Nothing.
            If inRow < .Fixed OrElse inRow >= .Count Then Return Nothing
            Return TryCast(gridRFSResps(inRow, 0), ResponseFunction)
        End With
    End Function

    ''' <summary> Sets the forecolors of the Response Function grid rows that are or should be infeasible. </summary>
    Private Sub ColorAllRFRespsGridRows()
        If myViewMgr Is Nothing Then Exit Sub
        Dim soln As SOSUpgradeConfiguration = myViewMgr.CurrentSolution
        If soln Is Nothing Then Exit Sub
        Dim extractedRS As ResponseSet = _rsExtractor.ResponseSet(soln, Nothing) ' no constraints -> all responses

        With gridRFSResps
            ' go through each row, and color it by calc'ing it
            For Each row As C1.Win.C1FlexGrid.Row In .Rows
                ' Reads the cell in the grid's current column (.Col), not a fixed column.
                Dim obj As Object = .Item(row.Index, .Col)
                If TypeOf obj Is ResponseFunction Then
                    Dim rf As ResponseFunction = DirectCast(obj, ResponseFunction)
                    ' The extractor stored in UserData by LoadResponseLevelItem computes this
                    ' row's response from the full set.
                    Dim extractor As IResponseExtractor = DirectCast(row.UserData, IResponseExtractor)
                    Dim resp As Response = extractor.Response(extractedRS)
                    Dim crow As C1.Win.C1FlexGrid.Node = row.Node.GetNode(NodeTypeEnum.Parent)
                    ' A feasible row gets Nothing, which clears an earlier infeasible style.
                    Dim style As CellStyle = If(rf.IsFullyFeasible(resp, True), Nothing, Me._infeasStyle)
                    row.Style = style
                    ' The parent node receives the same style, so with several children the last
                    ' one processed decides the parent's colour.
                    If crow IsNot Nothing Then
                        crow.Row.Style = style
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' The plot's collection is the source of truth, and each function row is checked exactly when
    ''' the collection contains its function.
    ''' </summary>
    Private Sub ManageRFRowChecks()
        If myViewMgr Is Nothing Then Exit Sub
        If myPlot Is Nothing Then Exit Sub
        With gridRFSResps
            ' The handler is detached while checks are rewritten so that programmatic changes are
            ' not fed back as adds or removes; it is reattached after the loop.
            RemoveHandler gridRFSResps.CellChecked, AddressOf gridRFSResps_CellChecked

            For Each row As C1.Win.C1FlexGrid.Row In .Rows
                Dim obj As Object = .Item(row.Index, .Col)
                Dim rf As ResponseFunction = TryCast(obj, ResponseFunction)
                If rf Is Nothing Then Continue For
                gridRFSResps.SetCellCheck(row.Index, .Col, If(myPlot.ResponseFunctions.Contains(rf), C1.Win.C1FlexGrid.CheckEnum.Checked, C1.Win.C1FlexGrid.CheckEnum.Unchecked))
            Next
            AddHandler gridRFSResps.CellChecked, AddressOf gridRFSResps_CellChecked
        End With
    End Sub

    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As System.EventArgs) _
        Handles myViewMgr.CurrentSolutionChanged
        ' the solution changed; re-calc everything
        Me.NeedIdleRefresh = True
    End Sub
    Private Sub myPlot_AddedResponseFunction(ByVal sender As ucResponseViewPlot, ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunction)) Handles myPlot.AddedResponseFunction
        ' The checks are synced before the event is raised, so subscribers see a grid that matches
        ' the plot.
        ManageRFRowChecks()
        RaiseEvent SelectedResponseFunctionAdded(Me, args.Item)
    End Sub
    Private Sub myPlot_RemovedResponseFunction(ByVal sender As ucResponseViewPlot, ByVal args As ModifiedListWithUndoEventArgs(Of ResponseFunction)) Handles myPlot.RemovedResponseFunction
        ManageRFRowChecks()
        RaiseEvent SelectedResponseFunctionRemoved(Me, args.Item)
    End Sub


    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Stores the extractor and plot without touching the grid. Assigning the WithEvents field
    ''' wires the plot handlers, and OnLoad later docks the plot and fills the grid.
    ''' </summary>
    Public Sub New(ByVal viewMgr As ResultViewManager, ByVal rsExtractor As IResponseSetExtractor, ByVal plot As ucResponseViewPlot)
        MyBase.New(viewMgr)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._rsExtractor = rsExtractor
        myPlot = plot
    End Sub

End Class
