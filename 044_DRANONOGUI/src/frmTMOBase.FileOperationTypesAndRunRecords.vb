' Defines the form's file-operation event types and the run-record classes that lay out result
' rows in a C1FlexGrid tree. FileOperationData holds a file action's name, format, data kind and
' operation. FileOperationEventArgs pairs that data with an error log for the load and save
' completion delegates. Each run record's InsertFormProxies first leaves any grid it already
' occupies and collapses the tree. It then inserts a block of rows at firstRow or at the end,
' fills them with node rows for itself, headings, solver runs and chart proxies, registers each
' proxy with AddProxyToRow by its offset from firstRow, and stores row ranges on the base class.
' The two completed records, for a model and for a system of systems, share one layout, while the
' in-progress system-of-systems record builds per-response progress rows instead.
Imports DRANONO.UI
Imports DRANONO.UI.TrianglePlots
Imports DRANONO.RDO
Imports DRANONO.OptModel
Imports DRANONO.UI.Controls
Imports DRANONO.FilesystemManager

Partial Public Class frmTMOBase
    Inherits Common.Application.GUI.frmNavSubforms

    ''' <summary>
    ''' Signature for a routine that shows a log through a log-message manager, given a header and
    ''' separate error, warning and message texts, and returns a Boolean.
    ''' </summary>
    Protected Delegate Function DisplayLog(ByVal errs As Common.Logging.Log, ByVal dlg As Common.Logging.GUI.LogMessageManager, ByVal headerText As String, ByVal errTxt As String, ByVal warnTxt As String, ByVal msgTxt As String) As Boolean

    ''' <summary>
    ''' Both completion handlers receive the form itself as sender, typed as frmTMOBase rather than
    ''' Object, plus the operation data and its error log.
    ''' </summary>
    Public Delegate Sub FileLoadCompletedEventHandler(ByVal sender As frmTMOBase, ByVal args As FileOperationEventArgs)
    Public Delegate Sub FileSaveCompletedEventHandler(ByVal sender As frmTMOBase, ByVal args As FileOperationEventArgs)

    ''' <summary>
    ''' Holds the facts of one file action; all four fields are set only by the constructor and
    ''' exposed read-only, so an instance cannot change after creation.
    ''' </summary>
    Public Class FileOperationData
        Private _FileName As String
        Private _FileFormat As Common.Serialization.FileFormat
        ''' <summary>
        ''' Typed as Object, so it holds whatever the caller passed as kind, with no checking here.
        ''' </summary>
        Private _DataType As Object
        Private _Operation As Common.Serialization.FileOperation

        Public ReadOnly Property FileName() As String
            Get
                Return _FileName
            End Get
        End Property

        Public ReadOnly Property FileFormat() As Common.Serialization.FileFormat
            Get
                Return _FileFormat
            End Get
        End Property

        Public ReadOnly Property DataType() As Object
            Get
                Return _DataType
            End Get
        End Property

        Public ReadOnly Property Operation() As Common.Serialization.FileOperation
            Get
                Return _Operation
            End Get
        End Property

        ''' <summary>
        ''' The parameter order (name, kind, format, operation) differs from the property order, so
        ''' callers must pass the data kind second and the format third.
        ''' </summary>
        Sub New(ByVal name As String, ByVal kind As Object, ByVal format As Common.Serialization.FileFormat, ByVal operation As Common.Serialization.FileOperation)
            _FileName = name
            _FileFormat = format
            _DataType = kind
            _Operation = operation
        End Sub
    End Class

    ''' <summary>
    ''' Event payload for the load and save completion delegates.
    ''' </summary>
    Public Class FileOperationEventArgs
        Inherits System.EventArgs

        Private _ErrorLog As Common.Logging.Log
        Private _OperationData As FileOperationData

        Public ReadOnly Property ErrorLog() As Common.Logging.Log
            Get
                Return _ErrorLog
            End Get
        End Property

        ''' <summary>
        ''' Unlike ErrorLog, this property is writable, so a handler can replace the operation data
        ''' after the event args are built.
        ''' </summary>
        Public Property OperationData() As FileOperationData
            Get
                Return _OperationData
            End Get
            Set(ByVal value As FileOperationData)
                _OperationData = value
            End Set
        End Property

        Sub New(ByVal opData As FileOperationData, ByVal errLog As Common.Logging.Log)
            _ErrorLog = errLog
            ' Assigned through the property setter rather than the field; the result is the same
            ' because the setter only stores the value.
            OperationData = opData
        End Sub
    End Class

    Partial Protected Class CompletedModelRunRecord
        Inherits CompletedRunRecord

        ''' <summary>
        ''' Keeps the model that the multi-run response-set extractor is built from in
        ''' InsertFormProxies.
        ''' </summary>
        Sub New(ByVal viewMgr As ResultViewManager, ByVal m As Model)
            MyBase.New(viewMgr)
            _Model = m
        End Sub
        ''' <summary>
        ''' Builds this record's block of rows and returns the index of the last proxy row it
        ''' filled. Example: with two solver runs and firstRow 10, rows 10 to 28 are inserted and 28
        ''' is returned.
        ''' </summary>
        Public Overrides Function InsertFormProxies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal firstRow As Int32 = -1) As Integer
            ' A record shows in only one place at a time, so any rows it already placed are
            ' removed before new ones are inserted.
            If Not Me.Grid Is Nothing Then
                Remove()
            End If
            Dim rowIdx As Integer
            ' Collapses the existing tree first, so the new block appears beside collapsed nodes
            ' rather than inside expanded ones.
            C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(grid, True)
            Me.Grid = grid
            ' One extractor instance is shared by every proxy that takes a response-set provider,
            ' so they all read the same runs.
            Dim RespSetProv As New MultiSameModelResponseSetExtractor(Model)
            Dim UpgradeMapExtractor As New MultiSameModelUpgradeMapProviderExtractor(Model)
            Dim proxies As New Common.Collections.List(Of IProgressChartProxy)(15)
            ' The editor gets no row of its own; it is handed only to the view-manager proxy.
            Dim editor As New ManualEditingPlotProxy("Manual Editor", ViewManager, False)
            proxies.Add(New ViewManagerPlotProxy("View Manager Controls", ViewManager, editor, RespSetProv, True))
            proxies.Add(New ParetoPlotProxy("Pareto", ViewManager, RespSetProv, False))
            proxies.Add(New UsageHistogramPlotProxy("Usage Frequency", ViewManager, False))
            proxies.Add(New UsageTimingPlotProxy("Usage Timing", ViewManager, False))
            proxies.Add(New ResponseViewerPlotProxy("Response Viewer", ViewManager, False))
            proxies.Add(New SuboptionFilterChecksPlotProxy("Suboption Filters", ViewManager, False))
            proxies.Add(New RespFuncPCCPlotProxy("Response Function Filters", ViewManager, RespSetProv, False))
            proxies.Add(New RespFuncGroupPCCPlotProxy("Response Function Group Filters", ViewManager, False))
            proxies.Add(New ScheduleWithOverlayChartProxy("Roadmap", ViewManager, False))
            proxies.Add(New AreaScheduleChartProxy("Roadmap by Areas", ViewManager, False))
            proxies.Add(New DataExtractorPlotProxy("Data Extraction", ViewManager, False))
            proxies.Add(New SolutionTextProxy("Solution Text", ViewManager, False))
            proxies.Add(New DependencyGanttProxy("Dependencies", ViewManager, False))
            proxies.Add(New FeasibilityIndicationChartProxy("Feasibility", ViewManager, False))

            ' -1 means append: the block starts at the current row count, after every existing
            ' row.
            If firstRow = -1 Then
                firstRow = grid.Rows.Count
            End If
            ' The range inserted next is title, Result Sets heading, one row per solver run, Plots
            ' heading, then one row per proxy, which gives 3 + 14 + runs rows for the fourteen
            ' proxies listed.
            rowIdx = firstRow

            'The three rows in this section are: "Result Sets", all the solver runs that went into making it and the first plot row 'results
            grid.Rows.InsertRange(rowIdx, 3 + proxies.Count + SolverRunInfos.Count)

            '- INSERT ROWS -------------------------------------------------------------------------
            Dim range As New Common.Util.Pair(Of C1.Win.C1FlexGrid.Row, Integer)(grid.Rows(rowIdx), 0)
            ' Both pairs anchor on the title row. infoActualRange ends as the row count from the
            ' title through the last solver-run row, for example 4 with two runs. range ends as
            ' the last proxy row's offset from the title, for example 18.
            Dim infoActualRange As New Common.Util.Pair(Of C1.Win.C1FlexGrid.Row, Integer)(grid.Rows(rowIdx), 0)

            'Insert the title row
            With grid.Rows(rowIdx)
                .IsNode = True
                .Node.Level = 1
                ' Column 1 holds the record itself, so the header row can be traced back to this
                ' object.
                .Item(1) = Me
                .Style = grid.Styles("ResultViewHeader")

            End With
            ' Gives the header row a checkbox in column 1, starting unchecked.
            grid.SetCellCheck(rowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
            rowIdx += 1
            range.Second += 1

            infoActualRange.Second += 1
            'Insert a Heading row for Result Sets
            With grid.Rows(rowIdx)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Result Sets"
            End With
            rowIdx += 1
            range.Second += 1
            infoActualRange.Second += 1

            'Insert a row for each Solver Run
            For Each sri As SolverRunInfo In SolverRunInfos
                With grid.Rows(rowIdx)
                    .IsNode = True
                    .Node.Level = 3
                    ' Each solver-run row stores its SolverRunInfo object in column 1 and nests
                    ' one level below the Result Sets heading.
                    .Item(1) = sri
                End With
                rowIdx += 1
                range.Second += 1
                infoActualRange.Second += 1
            Next
            ' Published once every run row is counted; with two runs and firstRow 10 it anchors at
            ' row 10 with 4.
            InfoRowRange = infoActualRange

            ' This pair anchors on the Plots heading row, and Second grows by one per proxy,
            ' ending at 14 for fourteen proxies.
            Dim actualRange As New Common.Util.Pair(Of C1.Win.C1FlexGrid.Row, Integer)(grid.Rows(rowIdx), 0)
            'Insert a Heading row for Plots
            With grid.Rows(rowIdx)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Plots"
            End With

            For Each proxy As IProgressChartProxy In proxies
                rowIdx += 1
                actualRange.Second += 1
                range.Second += 1
                ' Reassigned on every pass, so after the last proxy both ranges hold their final
                ' counts.
                PlotRowRange = actualRange
                RowRange = range
                With grid.Rows(rowIdx)
                    .IsNode = True
                    .Node.Level = 3
                    .Item(1) = proxy
                End With

                ' Proxies are registered by offset from the block's first row, not by absolute
                ' grid row. With firstRow 10 and two runs, the first proxy row 15 becomes offset
                ' 5.
                AddProxyToRow(proxy, rowIdx - firstRow)

                ' Visible proxies are first set unchecked and then passed through StartEditing and
                ' FinishEditing, so the grid's own edit handling runs for that cell instead of a
                ' direct value assignment; hidden ones stay unchecked.
                If proxy.InitiallyVisible Then
                    grid.SetCellCheck(rowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                    grid.StartEditing(rowIdx, 1)
                    grid.FinishEditing()
                Else
                    grid.SetCellCheck(rowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                End If
            Next
            ' rowIdx was raised before each proxy row was filled, so it now points at the last
            ' proxy row and not one past it.
            Return rowIdx
        End Function
    End Class

    ''' <summary>
    ''' Run record for a system-of-systems solve still in progress; its rows show live progress
    ''' charts rather than the completed-result layout.
    ''' </summary>
    Protected Class InProgressSOSRunRecord
        Inherits InProgressRunRecord

        Public ReadOnly Property SystemOfSystems() As SystemOfSystems
            Get
                Return _SystemOfSystems
            End Get
        End Property
        Private _SystemOfSystems As SystemOfSystems
        ''' <summary>
        ''' Keeps the system of systems whose constraints, subechelons and selected models become
        ''' extra rows in InsertFormProxies.
        ''' </summary>
        Sub New(ByVal vs As ResultViewManager, ByVal sos As SystemOfSystems)
            MyBase.New(vs)
            _SystemOfSystems = sos
        End Sub
        ''' <summary>
        ''' Builds the in-progress block and returns the index of the convergence row, the last row
        ''' filled here.
        ''' </summary>
        Public Overrides Function InsertFormProxies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal firstRow As Int32 = -1) As Integer
            If Not Me.Grid Is Nothing Then
                Remove()
            End If
            C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(grid, True)

            Me.Grid = grid

            Dim RowIdx As Int32
            ' -1 means append after every existing row.
            If firstRow = -1 Then
                firstRow = grid.Rows.Count
            End If
            RowIdx = firstRow

            Dim viewMgr As ResultViewManager = ViewManager
            ' A single SOS response-set extractor, built without arguments, is shared by the key
            ' display, each response chart, feasibility, Pareto and the constraint rows.
            Dim RespSetProv As New SOSResponseSetExtractor()
            Dim UpgradeMapProvider As New SOSUpgradeMapProviderExtractor()
            ' The installed responses of this run's solver decide how many per-response rows are
            ' inserted and filled below.
            Dim solver As SolverInterface = SolverRunInfo.Solver
            With grid

                'The rows in this section are: (See below)
                '   - Title of run set
                '   - The Key Response Display
                '   - Each response monitored by the solver in this run will have 1 row (See "Key Response Numbers")
                '          (replot, progress bar and table entry for key response numbers)
                '   - Feasibility and convergence rows for this run
                '   - Each Run
                .Rows.InsertRange(RowIdx, 7 + solver.ResponsesInstalled.Count)

                '-INSERT ROWS----------------------------------------------------------------------------------
                Dim actualRange As New Common.Util.Pair(Of C1.Win.C1FlexGrid.Row, Integer)(grid.Rows(RowIdx), 0)
                'Insert the title row
                With .Rows(RowIdx)
                    ' This title row is a top-level node drawn with the grid's fixed style, unlike
                    ' the completed records' level-1 ResultViewHeader title.
                    .IsNode = True
                    .Node.Level = 0
                    .Style = grid.Styles.Fixed
                End With
                ' Column 1 holds the record itself.
                .Item(RowIdx, 1) = Me
                RowIdx += 1
                actualRange.Second += 1

                'Insert the key response display row

                With .Rows(RowIdx)
                    .IsNode = True
                    .Node.Level = 1

                End With
                ' The view-manager proxy here gets Nothing where the completed records pass a
                ' manual editor.
                Dim keyResponseDisplay As New ViewManagerPlotProxy("View Manager Controls", ViewManager, Nothing, RespSetProv, True)
                .Item(RowIdx, 1) = keyResponseDisplay
                AddProxyToRow(keyResponseDisplay, RowIdx - firstRow)
                ' Every proxy row in this layout starts unchecked; no row is toggled through
                ' editing as in the completed records.
                .SetCellCheck(RowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                RowIdx += 1
                actualRange.Second += 1

                'Insert the Key Response
                For Each kvp As KeyValuePair(Of String, String) In solver.ResponsesInstalled
                    With .Rows(RowIdx)
                        .IsNode = True
                        .Node.Level = 1

                    End With
                    ' The pair's Value goes in the first argument, the position other proxies use
                    ' for their display text, and the Key goes in the third.
                    Dim chart As New TransformedResponseProgressChartProxy(kvp.Value, viewMgr, kvp.Key, RespSetProv, False)
                    .Item(RowIdx, 1) = chart
                    AddProxyToRow(chart, RowIdx - firstRow)
                    .SetCellCheck(RowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                    RowIdx += 1
                    actualRange.Second += 1
                Next

                'Insert the Feasibility Indication Chart
                With .Rows(RowIdx)
                    .IsNode = True
                    .Node.Level = 1

                End With
                ' Uses a progress-style feasibility proxy here, not the indication chart used by
                ' completed records.
                Dim fic As New FeasibilityProgressPlotProxy("Feasibility", viewMgr, RespSetProv, False)

                .Item(RowIdx, 1) = fic
                AddProxyToRow(fic, RowIdx - firstRow)
                .SetCellCheck(RowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                RowIdx += 1
                actualRange.Second += 1

                'Insert the Schedule
                With .Rows(RowIdx)
                    .IsNode = True
                    .Node.Level = 1

                End With
                Dim schedChart As New ScheduleChartProxy("Schedule", viewMgr, False)
                .Item(RowIdx, 1) = schedChart
                AddProxyToRow(schedChart, RowIdx - firstRow)
                .SetCellCheck(RowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                RowIdx += 1
                actualRange.Second += 1

                'Insert the Pareto
                With .Rows(RowIdx)
                    .IsNode = True
                    .Node.Level = 1

                End With
                Dim paretoChart As New ParetoPlotProxy("Pareto", viewMgr, RespSetProv, False)
                .Item(RowIdx, 1) = paretoChart
                AddProxyToRow(paretoChart, RowIdx - firstRow)
                .SetCellCheck(RowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                RowIdx += 1
                actualRange.Second += 1


                'insert the solution text
                With .Rows(RowIdx)
                    .IsNode = True
                    .Node.Level = 1

                End With
                Dim txtProxy As New SolutionTextProxy("Solution Text", viewMgr, False)
                .Item(RowIdx, 1) = txtProxy
                AddProxyToRow(txtProxy, RowIdx - firstRow)
                .SetCellCheck(RowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                RowIdx += 1
                ' Next come the constraint, echelon and model rows; each helper's return value is
                ' added to actualRange.Second, and those rows are not part of the 7 + responses
                ' count inserted above.
                actualRange.Second += 1

                'Insert Constraints
                actualRange.Second += InsertConstraintRows(Of SOSConstraint)(Me.SystemOfSystems.Constraints, RespSetProv, firstRow, RowIdx, 1)

                'Insert Echelon rows
                actualRange.Second += InsertEchelonRows(Me.SystemOfSystems.Subechelons, firstRow, RowIdx, 1)

                'Insert Model Rows
                actualRange.Second += InsertModelRows(Me.SystemOfSystems.SelectedModels, firstRow, RowIdx, 1)

                'Insert Convergence
                With .Rows(RowIdx)
                    ' The convergence row is written at whatever RowIdx holds once the constraint,
                    ' echelon and model helpers have run.
                    .IsNode = True
                    .Node.Level = 1

                End With
                ' Convergence is the last row of the block.
                Dim convProg As New ConvergenceProgressChartProxy("Convergence", viewMgr, False)
                .Item(RowIdx, 1) = convProg
                AddProxyToRow(convProg, RowIdx - firstRow)
                ' RowIdx and actualRange are not advanced after this row, so both end on the
                ' convergence row.
                .SetCellCheck(RowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)

                .EndUpdate()
                ' With firstRow 0, three responses and helpers returning 0, the range anchors at
                ' row 0 and Second is 9, the offset of the convergence row.
                RowRange = actualRange
            End With

            ' Returns the convergence row's index, 9 in the example above.
            Return RowIdx
        End Function

    End Class

    ''' <summary>
    ''' Completed-run record for a system of systems; it lays out the same rows as the completed
    ''' model record, with extractors built from the system of systems.
    ''' </summary>
    Protected Class CompletedSOSRunRecord
        Inherits CompletedRunRecord

        Public ReadOnly Property SystemOfSystems() As SystemOfSystems
            Get
                Return _SystemOfSystems
            End Get
        End Property
        Private _SystemOfSystems As SystemOfSystems
        ''' <summary>
        ''' Keeps the system of systems that the multi-run extractors are built from.
        ''' </summary>
        Sub New(ByVal viewMgr As ResultViewManager, ByVal sos As SystemOfSystems)
            MyBase.New(viewMgr)
            _SystemOfSystems = sos
        End Sub
        ''' <summary>
        ''' Builds title, Result Sets heading, solver-run rows, Plots heading and fourteen proxy
        ''' rows, and returns the last proxy row's index.
        ''' </summary>
        Public Overrides Function InsertFormProxies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal firstRow As Int32 = -1) As Integer
            If Not Me.Grid Is Nothing Then
                Remove()
            End If
            Dim rowIdx As Integer
            C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(grid, True)
            Me.Grid = grid
            ' The only difference from the model record: the response-set and upgrade-map
            ' extractors read the system of systems.
            Dim RespSetProv As New MultiSameSOSResponseSetExtractor(SystemOfSystems)
            Dim UpgradeMapExtractor As New MultiSameSOSUpgradeMapProviderExtractor(SystemOfSystems)
            Dim proxies As New Common.Collections.List(Of IProgressChartProxy)(15)
            Dim editor As New ManualEditingPlotProxy("Manual Editor", ViewManager, False)
            proxies.Add(New ViewManagerPlotProxy("View Manager Controls", ViewManager, editor, RespSetProv, True))
            proxies.Add(New ParetoPlotProxy("Pareto", ViewManager, RespSetProv, False))
            proxies.Add(New UsageHistogramPlotProxy("Usage Frequency", ViewManager, False))
            proxies.Add(New UsageTimingPlotProxy("Usage Timing", ViewManager, False))
            proxies.Add(New ResponseViewerPlotProxy("Response Viewer", ViewManager, False))
            proxies.Add(New SuboptionFilterChecksPlotProxy("Suboption Filters", ViewManager, False))
            proxies.Add(New RespFuncPCCPlotProxy("Response Function Filters", ViewManager, RespSetProv, False))
            proxies.Add(New RespFuncGroupPCCPlotProxy("Response Function Group Filters", ViewManager, False))
            proxies.Add(New ScheduleWithOverlayChartProxy("Roadmap", ViewManager, False))
            proxies.Add(New AreaScheduleChartProxy("Roadmap by Areas", ViewManager, False))
            proxies.Add(New DataExtractorPlotProxy("Data Extraction", ViewManager, False))
            proxies.Add(New SolutionTextProxy("Solution Text", ViewManager, False))
            proxies.Add(New DependencyGanttProxy("Dependencies", ViewManager, False))
            proxies.Add(New FeasibilityIndicationChartProxy("Feasibility", ViewManager, False))

            ' -1 means append after every existing row.
            If firstRow = -1 Then
                firstRow = grid.Rows.Count
            End If
            rowIdx = firstRow

            'The three rows in this section are: "Result Sets", all the solver runs that went into making it and the first plot row 'results
            grid.Rows.InsertRange(rowIdx, 3 + proxies.Count + SolverRunInfos.Count)

            '- INSERT ROWS -------------------------------------------------------------------------
            Dim range As New Common.Util.Pair(Of C1.Win.C1FlexGrid.Row, Integer)(grid.Rows(rowIdx), 0)
            Dim infoActualRange As New Common.Util.Pair(Of C1.Win.C1FlexGrid.Row, Integer)(grid.Rows(rowIdx), 0)

            'Insert the title row
            With grid.Rows(rowIdx)
                .IsNode = True
                .Node.Level = 1
                .Item(1) = Me
                .Style = grid.Styles("ResultViewHeader")

            End With
            ' Header row checkbox starts unchecked.
            grid.SetCellCheck(rowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
            rowIdx += 1
            range.Second += 1

            infoActualRange.Second += 1
            'Insert a Heading row for Result Sets
            With grid.Rows(rowIdx)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Result Sets"
            End With
            rowIdx += 1
            range.Second += 1
            infoActualRange.Second += 1

            'Insert a row for each Solver Run
            For Each sri As SolverRunInfo In SolverRunInfos
                With grid.Rows(rowIdx)
                    .IsNode = True
                    .Node.Level = 3
                    .Item(1) = sri
                End With
                rowIdx += 1
                range.Second += 1
                infoActualRange.Second += 1
            Next
            ' Row count from the title through the last solver run, for example 4 with two runs.
            InfoRowRange = infoActualRange

            Dim actualRange As New Common.Util.Pair(Of C1.Win.C1FlexGrid.Row, Integer)(grid.Rows(rowIdx), 0)
            'Insert a Heading row for Plots
            With grid.Rows(rowIdx)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Plots"
            End With

            For Each proxy As IProgressChartProxy In proxies
                rowIdx += 1
                actualRange.Second += 1
                range.Second += 1
                ' Reassigned each pass, so the final pass leaves both ranges ending on the last
                ' proxy row.
                PlotRowRange = actualRange
                RowRange = range
                With grid.Rows(rowIdx)
                    .IsNode = True
                    .Node.Level = 3
                    .Item(1) = proxy
                End With

                AddProxyToRow(proxy, rowIdx - firstRow)

                ' Visible proxies pass through StartEditing and FinishEditing so the grid's edit
                ' handling runs on their check cell.
                If proxy.InitiallyVisible Then
                    grid.SetCellCheck(rowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                    grid.StartEditing(rowIdx, 1)
                    grid.FinishEditing()
                Else
                    grid.SetCellCheck(rowIdx, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                End If
            Next
            ' Index of the last proxy row, for example 28 with firstRow 10 and two runs.
            Return rowIdx
        End Function
    End Class

End Class
