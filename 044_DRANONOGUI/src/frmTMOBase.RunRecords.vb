#Region "Imports directives"
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid
Imports Common.Progress.GUI
Imports Common.CurveManagement.GUI
#End Region

Partial Public Class frmTMOBase
	Inherits frmNavSubforms

	''' <summary>
	''' Base class for records of runs that are displayed in a grid
	''' along with their plot proxies.
	''' </summary>
	Protected MustInherit Partial Class RunRecord

		Public Const DATA_COL As Integer = 1

		Protected WithEvents myViewMgr As ResultViewManager

		''' <summary>
		''' First holds the Row object rather than its index, so Index is read on each use and
		''' follows rows inserted or removed above the record. Second is the offset of the last
		''' row from First, so a record spans Second + 1 rows.
		''' </summary>
		Private _rowRange As Pair(Of Row, Integer)

		Public Event ProxyFormClosed As Global.Common.Events.UtilFuncs.EventHandler(Of RunRecord, ProxyFormDisplayEventArgs)
		Public Event ProxyFormShown As Global.Common.Events.UtilFuncs.EventHandler(Of RunRecord, ProxyFormDisplayEventArgs)

		Public MustOverride Function InsertFormProxies(ByVal grid As C1FlexGrid, Optional ByVal firstRow As Integer = -1) As Integer

		Public Property Grid() As C1FlexGrid

		Public ReadOnly Property SolverRunInfos() As IKeyedCollectionWithUndo(Of Guid, SolverRunInfo)
			Get
				Return myViewMgr.SolverRunInfos
			End Get
		End Property

		Protected Sub AddProxyToRow(ByVal proxy As IProgressChartProxy, ByVal row As Integer)
			AddHandler proxy.FormClosed, AddressOf proxy_FormClosed
			AddHandler proxy.FormShown, AddressOf proxy_FormShown
		End Sub

		Public ReadOnly Property ViewManager() As ResultViewManager
			Get
				Return myViewMgr
			End Get
		End Property

		Public Overrides Function ToString() As String
			Return myViewMgr.StringID
		End Function

		''' <summary>
		''' The tick is cleared so it matches the closed chart. The event is raised first, with
		''' the row found for the proxy.
		''' </summary>
		Private Sub proxy_FormClosed(ByVal who As IProgressChartProxy, ByVal args As FormClosedEventArgs)
			Dim row As Integer = FindRow(who)
			RaiseEvent ProxyFormClosed(Me, New ProxyFormDisplayEventArgs(who, Grid, row))
			Grid.SetCellCheck(row, DATA_COL, CheckEnum.Unchecked)
		End Sub

		Private Sub proxy_FormShown(ByVal who As IProgressChartProxy, ByVal args As EventArgs)
			Dim row As Integer = FindRow(who)
			RaiseEvent ProxyFormShown(Me, New ProxyFormDisplayEventArgs(who, Grid, row))
		End Sub

		''' <summary>
		''' Matches by reference over the inclusive range First.Index to First.Index + Second.
		''' Returns -1 when the proxy sits in none of those rows.
		''' </summary>
		Private Function FindRow(ByVal forProx As IProgressChartProxy) As Integer
			Dim firstIdx As Integer = _rowRange.First.Index
			Dim lastIdx As Integer = firstIdx + _rowRange.Second
			For rowIdx As Integer = firstIdx To lastIdx
				If Grid(rowIdx, DATA_COL) Is forProx Then
					Return rowIdx
				End If
			Next rowIdx
			Return -1
		End Function

		Public Property RowRange() As Pair(Of Row, Integer)
			Get
				Return _rowRange
			End Get
			Protected Set(ByVal value As Pair(Of Row, Integer))
				_rowRange = value
			End Set
		End Property

		''' <summary>
		''' Detaches and hides every proxy, then deletes the record's rows. Returns the index
		''' the first row had, or 0 when the record is not in a grid.
		''' </summary>
		Public Function Remove() As Integer
			If _rowRange.First Is Nothing Then
				Return 0
			End If
			Dim firstIdx As Integer = _rowRange.First.Index
			Dim lastIdx As Integer = firstIdx + _rowRange.Second
			For rowIdx As Integer = firstIdx To lastIdx
				Dim proxy As IProgressChartProxy = TryCast(Grid(rowIdx, DATA_COL), IProgressChartProxy)
				If proxy IsNot Nothing Then
					' Handlers are removed before HideChart, so any FormClosed it raises no
					' longer reaches proxy_FormClosed.
					RemoveHandler proxy.FormClosed, AddressOf proxy_FormClosed
					RemoveHandler proxy.FormShown, AddressOf proxy_FormShown
					proxy.HideChart()
				End If
			Next rowIdx
			' Second + 1 because Second is the last row's offset, not the row count.
			Grid.Rows.RemoveRange(firstIdx, _rowRange.Second + 1)
			' InsertFormProxies tests Grid to decide whether an earlier insert must be removed
			' first.
			Grid = Nothing
			_rowRange = Nothing
			Return firstIdx
		End Function

		''' <summary>
		''' Inserts one row per selected resource at currRow and leaves currRow just past them.
		''' Returns the number of rows added. An empty list returns 0 without touching the grid.
		''' </summary>
		Protected Function InsertResourceRows(Of ResT As Resource)(ByVal ress As Global.Common.Collections.IReadOnlyList(Of ResT), _
								ByVal extractor As IResponseSetExtractor, ByVal firstRow As Integer, _
								ByRef currRow As Integer, ByVal nodeLevel As Integer) As Integer
			If ress.Count = 0 Then
				Return 0
			End If

			' The rows are inserted before they are filled. This count and the fill loop below
			' must apply the same IsSelected test, or rows stay blank or the fill runs past
			' the inserted block.
			Dim count As Integer = 0
			For Each res As ResT In ress
				If DirectCast(CObj(res), ResponseFunction).IsSelected Then
					count += 1
				End If
			Next res

			Grid.Rows.InsertRange(currRow, count)
			For Each res As ResT In ress
				If res.IsSelected Then
					Dim resRow As Row = Grid.Rows(currRow)
					resRow.IsNode = True
					resRow.Node.Level = nodeLevel
					Dim responseProxy As New ResponseProgressChartProxy(res.StringID, myViewMgr, _
														DirectCast(CObj(res), ResponseFunction), extractor, False)
					Grid(currRow, DATA_COL) = responseProxy
					' The row passed to the proxy is an offset from firstRow.
					AddProxyToRow(responseProxy, currRow - firstRow)
					Grid.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
					currRow += 1
				End If
			Next res
			Return count
		End Function

		Protected Function InsertModelRows(ByVal models As Global.Common.Collections.IReadOnlyList(Of Model), ByVal firstRow As Integer, _
								ByRef currRow As Integer, ByVal nodeLevel As Integer) As Integer
			If models.Count = 0 Then
				Return 0
			End If

			' Only the model rows are inserted here. When InsertConstraintRows adds its rows
			' at currRow, the blank rows still waiting for later models shift down. With two
			' models of three constraint rows each, starting at 20, the models land at 20 and
			' 24 and the count is 8.
			Grid.Rows.InsertRange(currRow, models.Count)
			Dim count As Integer = 0
			For Each mdl As Model In models
				Dim mdlRow As Row = Grid.Rows(currRow)
				mdlRow(DATA_COL) = mdl.StringID
				mdlRow.IsNode = True
				mdlRow.Node.Level = nodeLevel
				currRow += 1
				count += 1
				Dim modelExtractor As New ModelResponseSetExtractor(mdl)
				count += Me.InsertConstraintRows(Of ModelConstraint)(mdl.Constraints, modelExtractor, firstRow, currRow, nodeLevel + 1)
			Next mdl
			Return count
		End Function

		''' <summary>
		''' Rows go depth first: each echelon, then its constraints, then its subechelons one
		''' level deeper. The count covers all descendants.
		''' </summary>
		Protected Function InsertEchelonRows(ByVal echelons As Global.Common.Collections.IReadOnlyList(Of Echelon), ByVal firstRow As Integer, _
								ByRef currRow As Integer, ByVal nodeLevel As Integer) As Integer
			If echelons.Count = 0 Then
				Return 0
			End If

			Grid.Rows.InsertRange(currRow, echelons.Count)
			Dim count As Integer = 0
			For Each ech As Echelon In echelons
				Dim echRow As Row = Grid.Rows(currRow)
				echRow(DATA_COL) = ech.StringID
				echRow.IsNode = True
				echRow.Node.Level = nodeLevel
				currRow += 1
				count += 1
				Dim echelonExtractor As New EchelonResponseSetExtractor(ech)
				count += Me.InsertConstraintRows(Of EchelonConstraint)(ech.Constraints, echelonExtractor, firstRow, currRow, nodeLevel + 1)
				count += InsertEchelonRows(ech.Subechelons, firstRow, currRow, nodeLevel + 1)
			Next ech
			Return count
		End Function

		Protected Sub New(ByVal viewMgr As ResultViewManager)
			myViewMgr = viewMgr
		End Sub

	End Class

	''' <summary>
	''' Base class for records of runs that are still executing.
	''' </summary>
	Protected MustInherit Class InProgressRunRecord
		Inherits RunRecord

		''' <summary>Returns the solver run info stored by this record.</summary>
		Public ReadOnly Property SolverRunInfo() As SolverRunInfo
			Get
				' The first run info held by the view manager is taken as this run's.
				Return SolverRunInfos.First
			End Get
		End Property

		Protected Sub New(ByVal viewMgr As ResultViewManager)
			MyBase.New(viewMgr)
		End Sub

	End Class

	''' <summary>
	''' Enhance base class by adding some capabilities specific to
	''' completed runs.
	''' </summary>
	Protected MustInherit Class CompletedRunRecord
		Inherits RunRecord

		Private _infoRng As Pair(Of Row, Integer)
		Private _plotRng As Pair(Of Row, Integer)

		''' <summary>
		''' Returns the range of rows in the control associated with this
		''' record that contain this record's solver run information.
		''' </summary>
		''' <value>
		''' A Pair(Of Row, Integer) value where First identifies the first
		''' row of data for this record and Second gives the number of
		''' rows that the record occupies.  A value of Nothing.First indicates
		''' this record is not currently inserted into the control.
		''' </value>
		''' <remarks>
		''' See RowRange for more information.  InfoRowRange identifies
		''' a contiguous range of control rows that begins with the first
		''' row of this record in the control and ends with the last row
		''' of solver run info.
		''' </remarks>
		Public Property InfoRowRange() As Pair(Of Row, Integer)
			Get
				Return _infoRng
			End Get
			Protected Set(ByVal value As Pair(Of Row, Integer))
				_infoRng = value
				' A change to either part recomputes RowRange.
				ResetOverallRowRange()
			End Set
		End Property

		''' <summary>
		''' Returns the range of rows in the control associated with this
		''' record that contain this record's plot proxies.
		''' </summary>
		''' <value>
		''' A Pair(Of Row, Integer) value where First identifies the first
		''' row of data for this record and Second gives the number of
		''' rows that the record occupies.  A value of Nothing.First indicates
		''' this record is not currently inserted into the control.
		''' </value>
		''' <remarks>
		''' See RowRange for more information.  PlotRowRange identifies
		''' a contiguous range of control rows that begins with the first
		''' plot row of this record in the control and ends with the last
		''' plot row.
		''' </remarks>
		Public Property PlotRowRange() As Pair(Of Row, Integer)
			Get
				Return _plotRng
			End Get
			Protected Set(ByVal value As Pair(Of Row, Integer))
				_plotRng = value
				ResetOverallRowRange()
			End Set
		End Property

		''' <summary>
		''' Resets RowRange based upon InfoRowRange and PlotRowRange.
		''' </summary>
		Protected Sub ResetOverallRowRange()
			' RowRange starts at the info rows, so these must lie before the plot rows in the
			' grid.
			Dim fr As Row = _infoRng.First
			Dim size As Integer = _infoRng.Second + _plotRng.Second
			RowRange = MakePair(fr, size)
		End Sub

		''' <summary>
		''' When this record is inserted into a control, the solver run
		''' info is displayed.  In the process of executing a run, more
		''' solver run info can be created and when that happens, we must
		''' add the new run info as well.  There's no obvious way to glom
		''' onto the change from SOS5 API, hence the below event handler
		''' simply refreshes the run info portion of the control whenever
		''' a new one is generated.
		''' </summary>
		''' <remarks>This is a complete hack.  It is known to work
		''' in this context, but it is likely that exceptions will resulted
		''' in other contexts.</remarks>
		Protected Sub RefreshSolverRunInfoRows()
			' The "Result Sets" node is found by its exact text in the info rows. If it is
			' missing, nothing is refreshed.
			If Me.Grid Is Nothing Then Return
			Dim rng As Pair(Of Row, Integer) = InfoRowRange
			Dim nodeRow As Integer = -1
			For offset As Integer = 0 To rng.Second - 1
				Dim rowIdx As Integer = rng.First.Index + offset
				Dim s As String = TryCast(Me.Grid.Item(rowIdx, 1), String)
				If s IsNot Nothing AndAlso s = "Result Sets" Then
					nodeRow = rowIdx
					Exit For
				End If
			Next offset

			If nodeRow <> -1 Then
				Dim currRow As Integer = nodeRow + 1
				Dim nodeLevel As Integer = Me.Grid.Rows(nodeRow).Node.Level + 1
				Me.Grid.BeginUpdate()
				For Each rsi As SolverRunInfo In Me.myViewMgr.SolverRunInfos
					' Rows after the node are reused while they already hold a SolverRunInfo.
					' A new node row is inserted only where they run out.
					If TypeOf Me.Grid.Item(currRow, 1) IsNot SolverRunInfo Then
						Me.Grid.Rows.InsertNode(currRow, nodeLevel)
					End If
					Me.Grid.Item(currRow, 1) = rsi
					currRow += 1
				Next rsi
				' Second becomes the count from the record's first row through the last info
				' row. With the record at 10, "Result Sets" at 12 and three infos, currRow
				' ends at 16 and Second is 6.
				rng.Second = currRow - rng.First.Index
				' Drops leftover info rows when the list has shrunk.
				While TypeOf Me.Grid.Item(currRow, 1) Is SolverRunInfo
					Me.Grid.Rows.Remove(currRow)
				End While
				InfoRowRange = rng
				Me.Grid.EndUpdate()
			End If
		End Sub 'RefreshSolverRunInfoRows

		''' <summary>
		''' Additions and removals both rebuild the whole info block. The event args are not
		''' used.
		''' </summary>
		Private Sub myViewMgr_ChangedSolverRunInfo(ByVal sender As ResultViewManager, _
								ByVal args As ModifiedListWithUndoEventArgs(Of SolverRunInfo)) _
								Handles myViewMgr.AddedSolverRunInfo, myViewMgr.RemovedSolverRunInfo
			RefreshSolverRunInfoRows()
		End Sub

		Protected Sub New(ByVal viewMgr As ResultViewManager)
			MyBase.New(viewMgr)
		End Sub

	End Class

	Protected Class InProgressModelRunRecord
		Inherits InProgressRunRecord

		Private _Model As Model

		Public ReadOnly Property Model() As Model
			Get
				Return Me._Model
			End Get
		End Property
		''' <summary>
		''' Returns the index of the last row written, the Convergence row, because currRow is
		''' not advanced after it.
		''' </summary>
		Public Overrides Function InsertFormProxies(ByVal grid As C1FlexGrid, Optional ByVal firstRow As Integer = -1) As Integer
			' Clean up first.
			If Me.Grid IsNot Nothing Then Me.Remove()

			C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(grid, True)
			Me.Grid = grid
			' -1 appends the record after the grid's last row.
			If firstRow = -1 Then firstRow = grid.Rows.Count
			Dim currRow As Integer = firstRow

			Dim vm As ResultViewManager = Me.ViewManager
			Dim sosExtractor As New SOSResponseSetExtractor()
			Dim modelExtractor As New ModelResponseSetExtractor(Me.Model)
			Dim mapProviderExtractor As New ModelUpgradeMapProviderExtractor(Me.Model)
			Dim solver As SolverInterface = Me.SolverRunInfo.Solver
			With grid
				' Add model record row first.
				.Rows.InsertRange(currRow, 7 + solver.ResponsesInstalled.Count)
				' The block inserted above holds the record row, View Manager, each installed
				' response, Feasibility, Schedule, Pareto, Solution Text and Convergence,
				' which is 7 + N rows. Constraint rows are not part of it.
				Dim currRowRng As New Pair(Of Row, Integer)(grid.Rows(currRow), 0)
				Dim as1 As Row = .Rows(currRow)
				as1.IsNode = True
				as1.Node.Level = 0
				as1.Style = grid.Styles.Fixed
				' The record itself goes in the cell. Its ToString returns the view manager's
				' StringID.
				.Item(currRow, DATA_COL) = Me
				currRow += 1 : currRowRng.Second += 1

				' Add View Manager proxy.
				Dim as2 As Row = .Rows(currRow)
				as2.IsNode = True
				as2.Node.Level = 1
				Dim vmPlotProxy As New ViewManagerPlotProxy("View Manager Controls", Me.ViewManager, Nothing, modelExtractor, True)
				.Item(currRow, DATA_COL) = vmPlotProxy
				' Handlers are attached per proxy row. Remove walks the same rows to detach
				' them.
				Me.AddProxyToRow(vmPlotProxy, currRow - firstRow)
				.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
				currRow += 1 : currRowRng.Second += 1

				' Add SOS response proxies.
				For Each respStringID As KeyValuePair(Of String, String) In solver.ResponsesInstalled
					Dim as3 As Row = .Rows(currRow)
					as3.IsNode = True
					as3.Node.Level = 1
					Dim responseProxy As New TransformedResponseProgressChartProxy(respStringID.Value, _
														vm, respStringID.Key, sosExtractor, False)
					.Item(currRow, DATA_COL) = responseProxy
					Me.AddProxyToRow(responseProxy, currRow - firstRow)
					.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
					currRow += 1 : currRowRng.Second += 1
				Next respStringID

				' Add feasibility progress.
				Dim as4 As Row = .Rows(currRow)
				as4.IsNode = True
				as4.Node.Level = 1
				Dim feasProxy As New FeasibilityProgressPlotProxy("Feasibility", _
									vm, modelExtractor, False)
				.Item(currRow, DATA_COL) = feasProxy
				Me.AddProxyToRow(feasProxy, currRow - firstRow)
				.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
				currRow += 1 : currRowRng.Second += 1

				' Schedule proxy
				Dim as5 As Row = .Rows(currRow)
				as5.IsNode = True
				as5.Node.Level = 1
				Dim schedProxy As New ScheduleChartProxy("Schedule", vm, False)
				.Item(currRow, DATA_COL) = schedProxy
				Me.AddProxyToRow(schedProxy, currRow - firstRow)
				.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
				currRow += 1 : currRowRng.Second += 1

				' Add pareto progress proxies.
				Dim as6 As Row = .Rows(currRow)
				as6.IsNode = True
				as6.Node.Level = 1
				Dim paretoProxy As New ParetoPlotProxy("Pareto", _
									vm, modelExtractor, False)
				.Item(currRow, DATA_COL) = paretoProxy
				Me.AddProxyToRow(paretoProxy, currRow - firstRow)
				.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
				currRow += 1 : currRowRng.Second += 1

				Dim as7 As Row = .Rows(currRow)
				as7.IsNode = True
				as7.Node.Level = 1
				Dim solTxtProxy As New SolutionTextProxy("Solution Text", _
									vm, False)
				.Item(currRow, DATA_COL) = solTxtProxy
				Me.AddProxyToRow(solTxtProxy, currRow - firstRow)
				.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
				currRow += 1 : currRowRng.Second += 1

				' Add convergence proxies.
				currRowRng.Second += Me.InsertConstraintRows(Of ModelConstraint)(Model.Constraints, modelExtractor, firstRow, currRow, 1)

				Dim as8 As Row = .Rows(currRow)
				as8.IsNode = True
				as8.Node.Level = 1
				Dim convProxy As New ConvergenceProgressChartProxy("Convergence", _
									vm, False)
				.Item(currRow, DATA_COL) = convProxy
				Me.AddProxyToRow(convProxy, currRow - firstRow)
				.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)

				.EndUpdate()

				' Second was not raised for the Convergence row. With N responses and C
				' constraint rows it is 6 + N + C, one less than the 7 + N + C rows written.
				Me.RowRange = currRowRng

			End With 'grid

			Return currRow ' NOT currRow - 1.
		End Function

		Public Sub New(ByVal vs As ResultViewManager, ByVal m As Model)
			MyBase.New(vs)
			_Model = m
		End Sub
	End Class

	Protected Partial Class CompletedModelRunRecord
		Inherits CompletedRunRecord
		Private _Model As Model

		Public ReadOnly Property Model() As Model
			Get
				Return Me._Model
			End Get
		End Property
	End Class

End Class 'frmTMOBase
