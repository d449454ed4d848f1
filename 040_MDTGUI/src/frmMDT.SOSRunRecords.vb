' Builds and maintains the block of rows that a solver run occupies in a C1FlexGrid tree, where
' column 1 of each row holds a record, a label or a chart proxy object. A RunRecord tracks its
' block as a starting Row plus an offset, hooks each proxy's shown and closed events to re-raise
' them with the proxy's grid row, and on Remove unhooks and hides every proxy before deleting the
' block. The in-progress SOS record pre-inserts a fixed set of rows, fills them through a factory
' helper, and splices constraint and model rows in before the final convergence row. Completed
' records combine an info range and a plot range into the overall range, and resync their run-info
' child rows whenever the view manager adds or removes a run info.
Imports C1.Win.C1FlexGrid

Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Util

Imports DRANONO
Imports DRANONO.Eliciting
Imports DRANONO.GUI
Imports DRANONO.MultiAttrSeq.A2PS

Imports C1Common, C1Common.FlexGrid.UtilFuncs



Partial Public Class frmMDT
    Inherits frmNavBaseWithTasks

#Region "RunRecords"

    Partial Protected MustInherit Class RunRecord

        Public ReadOnly Property SolverRunInfos As IKeyedCollectionWithUndo(Of Guid, DRANONO.SolverRunInfo)
            Get
                Return myViewMgr.SolverRunInfos
            End Get
        End Property

        ''' <summary>
        ''' Subscribes this record to the proxy's show and close notifications so they can be
        ''' re-raised with the proxy's current grid row; Remove detaches the same handlers.
        ''' </summary>
        Protected Sub AddProxyToRow(proxy As IProgressChartProxy, row As Integer)
            AddHandler proxy.FormClosed, AddressOf proxy_FormClosed
            AddHandler proxy.FormShown, AddressOf proxy_FormShown
        End Sub

        Public ReadOnly Property ViewManager As ResultViewManager
            Get
                Return myViewMgr
            End Get
        End Property

        ''' <summary>
        ''' The record itself is stored in its header cell, so this string is what the grid shows
        ''' for that row.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return myViewMgr.StringID
        End Function

        ''' <summary>
        ''' The event is raised before the check box is cleared, so subscribers still see the row's
        ''' old check state.
        ''' </summary>
        Private Sub proxy_FormClosed(who As IProgressChartProxy, args As FormClosedEventArgs)
            Dim r As Integer = FindRow(who)
            RaiseEvent ProxyFormClosed(Me, New ProxyFormDisplayEventArgs(who, _Grid, r))
            _Grid.SetCellCheck(r, 1, CheckEnum.Unchecked)
        End Sub

        Private Sub proxy_FormShown(who As IProgressChartProxy, args As EventArgs)
            Dim r As Integer = FindRow(who)
            RaiseEvent ProxyFormShown(Me, New ProxyFormDisplayEventArgs(who, _Grid, r))
        End Sub

        ''' <summary>
        ''' Scans the record's rows from the first through first + offset inclusive, comparing by
        ''' reference against column 1, and returns -1 when no row holds the proxy.
        ''' </summary>
        Private Function FindRow(forProx As IProgressChartProxy) As Integer
            Dim rowStart As Integer = _RowRange.First.Index
            For r As Integer = rowStart To rowStart + _RowRange.Second
                If _Grid(r, 1) Is forProx Then
                    Return r
                End If
            Next
            Return -1
        End Function


        ''' <summary>
        ''' Returns 0 without touching the grid when no range has been set; otherwise returns the
        ''' index where the block started, which a caller can use to reinsert at the same place.
        ''' </summary>
        Public Function Remove() As Integer
            If _RowRange.First Is Nothing Then
                Return 0
            End If
            Dim rowStart As Integer = _RowRange.First.Index
            Dim rowEnd As Integer = rowStart + _RowRange.Second
            ' Handlers are detached and charts hidden before the rows go, because afterwards the
            ' proxies can no longer be reached through the grid.
            For r As Integer = rowStart To rowEnd
                Dim proxy As IProgressChartProxy = TryCast(_Grid(r, 1), IProgressChartProxy)
                If proxy IsNot Nothing Then
                    RemoveHandler proxy.FormClosed, AddressOf proxy_FormClosed
                    RemoveHandler proxy.FormShown, AddressOf proxy_FormShown
                    proxy.HideChart()
                End If
            Next
            ' RowRange.Second is the offset of the last row, not a count, hence the + 1; e.g. a
            ' start of 10 and an offset of 9 deletes rows 10 through 19.
            _Grid.Rows.RemoveRange(rowStart, _RowRange.Second + 1)
            _Grid = Nothing
            _RowRange = Nothing
            Return rowStart
        End Function

        Public Property RowRange As Pair(Of Row, Integer)

        Public Property Grid As C1FlexGrid

        ''' <param name="extractor">The <see cref="IResponseSetExtractor"/> that corresponds to the given constraints.</param>
        Protected Function InsertConstraintRows(Of ConT As DRANONO.Constraint)(cons As IReadOnlyList(Of ConT), extractor As IResponseSetExtractor, firstRow As Integer, ByRef currRow As Integer, nodeLevel As Integer) As Integer
            If cons.Count = 0 Then
                Return 0
            End If
            Dim sin As Integer = 0
            For Each r In cons
                If r.IsSelected Then
                    sin += 1
                End If
            Next
            _Grid.Rows.InsertRange(currRow, sin)
            For Each r In cons
                If r.IsSelected Then
                    Dim thisRow As Row = _Grid.Rows(currRow)
                    thisRow.IsNode = True
                    thisRow.Node.Level = nodeLevel

                    Dim proxy As New ResponseProgressChartProxy(r.StringID, myViewMgr, r, extractor)
                    _Grid(currRow, 1) = proxy
                    ' The row passed here is relative to firstRow.
                    AddProxyToRow(proxy, currRow - firstRow)

                    _Grid.SetCellCheck(currRow, 1, CheckEnum.Unchecked)

                    currRow += 1
                End If
            Next
            Return sin
        End Function


        ''' <summary>
        ''' All model rows are inserted in one block first, and each model's constraint rows are
        ''' then spliced in directly below it. E.g. with two models at currRow 10, model A takes row
        ''' 10; three selected constraints are inserted at 11 to 13, pushing B's row to 14. That
        ''' gives 5 rows in total.
        ''' </summary>
        Protected Function InsertModelRows(models As IReadOnlyList(Of DRANONO.Model), firstRow As Integer, ByRef currRow As Integer, nodeLevel As Integer) As Integer
            If models.Count = 0 Then
                Return 0
            End If

            _Grid.Rows.InsertRange(currRow, models.Count)
            Dim ret As Integer = 0
            For Each m As DRANONO.Model In models
                Dim thisRow As Row = _Grid.Rows(currRow)
                thisRow(1) = m.StringID
                thisRow.IsNode = True
                thisRow.Node.Level = nodeLevel
                currRow += 1
                ret += 1

                ' Inserting at currRow shifts the remaining pre-inserted model rows down, so the
                ' next model still lands on currRow.
                ret += InsertConstraintRows(m.Constraints, New ModelResponseSetExtractor(m), firstRow, currRow, nodeLevel + 1)
            Next
            Return ret
        End Function


        Protected Sub New(viewMgr As ResultViewManager)
            myViewMgr = viewMgr
        End Sub
    End Class

    Protected MustInherit Class InProgressRunRecord
        Inherits RunRecord
        ''' <summary>
        ''' Generally fired when the simulation finishes and lines have been reconfigured for the next step.
        ''' </summary>
        ''' <remarks>Subscribers: control the advancement of the simulation with this event.</remarks>
        Public Event SimulationAdvanced(sol As DRANONO.SOSUpgradeConfiguration, simTime As Double)

        Public ReadOnly Property SolverRunInfo As SolverRunInfo
            Get
                ' Uses whichever entry comes first in the view manager's run-info collection.
                Return SolverRunInfos.First
            End Get
        End Property
        Public Sub OnSimulationAdvanced(config As DRANONO.SOSUpgradeConfiguration, simTime As Double)
            RaiseEvent SimulationAdvanced(config, simTime)
        End Sub

        Protected Sub New(viewMgr As ResultViewManager)
            MyBase.New(viewMgr)
        End Sub
    End Class

    Protected MustInherit Class CompletedRunRecord
        Inherits RunRecord

        Private _infoRng As Pair(Of Row, Integer)
        ''' <summary>
        ''' The overall range starts at the info block's first row and spans the sum of the info and
        ''' plot lengths. Both setters below call this, so RowRange is never set directly in this
        ''' class.
        ''' </summary>
        Protected Sub ResetOverallRowRange()
            Dim first As Row = _infoRng.First
            Dim len = _infoRng.Second + _plotRng.Second
            MyBase.RowRange = MakePair(first, len)
        End Sub

        Public Property InfoRowRange As Pair(Of Row, Integer)
            Get
                Return _infoRng
            End Get
            Protected Set

                _infoRng = Value
                ResetOverallRowRange()
            End Set
        End Property

        Private _plotRng As Pair(Of Row, Integer)
        Public Property PlotRowRange As Pair(Of Row, Integer)
            Get
                Return _plotRng
            End Get
            Protected Set

                _plotRng = Value
                ResetOverallRowRange()
            End Set
        End Property

        ''' <summary>
        ''' Finds the "Result Sets" label inside the info block and makes the rows after it match
        ''' the view manager's run infos in order, one level deeper. Existing SolverRunInfo rows are
        ''' reused, new nodes are inserted only where needed, and surplus rows are deleted. Nothing
        ''' changes if the label is absent.
        ''' </summary>
        Protected Sub RefreshSolverRunInfoRows()
            Dim info = InfoRowRange
            Dim infoLoc As Integer = -1
            For ir As Integer = 0 To info.Second - 1
                Dim r As Integer = info.First.Index + ir
                Dim objStr As String = TryCast(Grid(r, 1), String)
                If objStr IsNot Nothing AndAlso objStr = "Result Sets" Then
                    infoLoc = r
                    Exit For
                End If
            Next
            If infoLoc <> -1 Then
                Dim startLoc As Integer = infoLoc + 1
                Dim lvl As Integer = Grid.Rows(infoLoc).Node.Level + 1
                Grid.BeginUpdate()
                ' BeginUpdate and EndUpdate suspend grid repainting while rows are inserted and
                ' removed.
                For Each ri As SolverRunInfo In myViewMgr.SolverRunInfos
                    If TypeOf Grid(startLoc, 1) IsNot SolverRunInfo Then
                        Grid.Rows.InsertNode(startLoc, lvl)
                    End If
                    Grid(startLoc, 1) = ri
                    startLoc += 1
                Next
                ' The length now runs from the block start up to the last run-info row. E.g. a
                ' start of 20, the label at 22 and three infos put startLoc at 26, giving 6.
                info.Second = startLoc - info.First.Index
                ' Removes leftover run-info rows from a longer previous list; the loop stops at
                ' the first row that holds something else.
                While TypeOf Grid(startLoc, 1) Is SolverRunInfo
                    Grid.Rows.Remove(startLoc)
                End While
                ' Assigning through the property is what recomputes the overall RowRange.
                InfoRowRange = info
                Grid.EndUpdate()
            End If
        End Sub

        ''' <summary>
        ''' Handles both the add and the remove event, so the rows follow every change to the view
        ''' manager's list.
        ''' </summary>
        Private Sub myViewMgr_ChangedSolverRunInfo(sender As Object, args As EventArgs) Handles myViewMgr.AddedSolverRunInfo, myViewMgr.RemovedSolverRunInfo
            RefreshSolverRunInfoRows()
        End Sub

        Protected Sub New(viewMgr As ResultViewManager)
            MyBase.New(viewMgr)
        End Sub
    End Class ' CompletedRunRecord

    Protected Class InProgressSOSRunRecord
        Inherits InProgressRunRecord

        Public ReadOnly Property SystemOfSystems As DRANONO.SystemOfSystems

        ''' <summary>
        ''' Rebuilds this record's rows in the given grid after removing any earlier ones and
        ''' collapsing the grid's tree. It appends when firstRow is -1, and returns the index just
        ''' past the block so the next record can follow it.
        ''' </summary>
        Public Overrides Function InsertFormProxies(flexGrid As C1.Win.C1FlexGrid.C1FlexGrid, Optional firstRow As Integer = -1) As Integer
            If Grid IsNot Nothing Then
                Remove()
            End If
            CollapseAllTreeNodes(flexGrid, True)
            Grid = flexGrid

            If firstRow = -1 Then
                firstRow = flexGrid.Rows.Count
            End If
            Dim currRow As Integer = firstRow

            Dim myVsm = ViewManager
            Dim extractor As New DRANONO.SOSResponseSetExtractor
            Dim sumMapProvExtractor As New DRANONO.SOSUpgradeMapProviderExtractor

            Dim sri As DRANONO.SolverInterface = Me.SolverRunInfo.Solver

            ' keep track of the # of proxies created as well as the index of the first row 
            ' created by this run
            Dim rowRng As Pair(Of Row, Integer)
            ' The 8 fixed rows are the header, view-manager controls, five solution plots and
            ' convergence, plus one row per installed response. Constraint and model rows are
            ' inserted separately later.
            flexGrid.Rows.InsertRange(currRow, 8 + sri.ResponsesInstalled.Count)
            rowRng = New Pair(Of Row, Integer)(flexGrid.Rows(currRow), 0)

            Dim myRow As Row = flexGrid.Rows(currRow)
            myRow.IsNode = True
            myRow.Node.Level = 0
            myRow.Style = flexGrid.Styles.Fixed
            ' The header row holds the record itself at level 0 in the fixed style; everything
            ' below hangs from it.
            flexGrid(currRow, 1) = Me
            currRow += 1
            rowRng.Second += 1
            '-----------------------------------------------------------------------------------------------------------
            InsertProxy(currRow, firstRow, rowRng, (Function() New ViewManagerPlotProxy("View Manager Controls", ViewManager, Nothing, extractor, True)))
            For Each respPair In sri.ResponsesInstalled
                InsertProxy(currRow, firstRow, rowRng, (Function() New TransformedResponseProgressChartProxy(respPair.Value, myVsm, respPair.Key, extractor, False)))
            Next  'all responses (transformed)
            InsertProxy(currRow, firstRow, rowRng, (Function() New SolutionProgressPlotProxy("Evaluation Progress", myVsm, False)))
            InsertProxy(currRow, firstRow, rowRng, (Function() New SolutionComparePlotProxy("Solution Compare", myVsm, False)))
            InsertProxy(currRow, firstRow, rowRng, (Function() New ParetoPlotProxy("Pareto", myVsm, extractor, False)))
            InsertProxy(currRow, firstRow, rowRng, (Function() New SolutionTextProxy("Solution Text", myVsm, False)))
            InsertProxy(currRow, firstRow, rowRng, (Function() New SolutionDiagramProxy("Diagram", myVsm, False)))
            '-----------------------------------------------------------------------------------------------------------
            rowRng.Second += InsertConstraintRows(SystemOfSystems.Constraints, extractor, firstRow, currRow, 1)
            rowRng.Second += InsertModelRows(SystemOfSystems.SelectedModels, firstRow, currRow, 1)
            InsertProxy(currRow, firstRow, rowRng, (Function() New ConvergenceProgressChartProxy("Convergence", myVsm, False)))
            ' Turns the row count into the offset of the last row, as Remove and FindRow expect.
            ' E.g. two responses and no constraints or models give 10 rows and an offset of 9.
            rowRng.Second -= 1
            flexGrid.EndUpdate()

            RowRange = rowRng
            Return currRow
        End Function

        ''' <summary>
        ''' Fills a row that must already exist at currRow; it inserts nothing itself. The factory
        ''' defers creating the proxy until the row is prepared. Each call advances currRow and
        ''' counts one more row in rowRng.
        ''' </summary>
        Private Sub InsertProxy(ByRef currRow As Integer, ByRef firstRow As Integer, ByRef rowRng As Pair(Of Row, Integer), makeFunc As Func(Of BasicProgressChartProxyImpl), Optional nodeLevel As Integer = 1)
            Dim thisRow As Row = Grid.Rows(currRow)
            thisRow.IsNode = True
            thisRow.Node.Level = nodeLevel

            Dim proxy As BasicProgressChartProxyImpl = makeFunc.Invoke()
            Grid(currRow, 1) = proxy
            AddProxyToRow(proxy, currRow - firstRow)

            Grid.SetCellCheck(currRow, 1, CheckEnum.Unchecked)

            currRow += 1
            rowRng.Second += 1
        End Sub

        Public Sub New(vs As ResultViewManager, sos As DRANONO.SystemOfSystems)
            MyBase.New(vs)
            _SystemOfSystems = sos
        End Sub
    End Class

    Partial Protected Class CompletedSOSRunRecord
        Inherits CompletedRunRecord

        ''' <summary>
        ''' Read-only auto-property; within the class it can only be set through its backing field
        ''' _SystemOfSystems.
        ''' </summary>
        Public ReadOnly Property SystemOfSystems As DRANONO.SystemOfSystems

    End Class
#End Region


End Class
