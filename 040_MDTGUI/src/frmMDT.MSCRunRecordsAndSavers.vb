' Defines the run records that lay out a results tree in a C1FlexGrid for system-of-systems and
' MSC solver runs, plus small helper types the form hands to other components: file drag-drop
' payloads, change savers and a solver-run hook. Each record's InsertFormProxies first detaches
' the record from any grid it already occupies and collapses the grid's tree. It then inserts its
' block of rows at a given or trailing position and fills them with node rows whose column 1 holds
' the record, solver run infos or plot proxies. Each proxy is registered with its offset from the
' block's first row, and the row ranges kept on the record mark where its header, info and plot
' rows sit. The savers and runner wrap an frmMDT instance and forward saving, run-button clicks
' and running-state queries to it.
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports System.Windows.Forms

Imports DRANONO
Imports DRANONO.GUI


Partial Public Class frmMDT
    Inherits frmNavBaseWithTasks

    Partial Protected Class CompletedSOSRunRecord
        Inherits CompletedRunRecord

        ''' <summary>
        ''' Keeps the system of systems so InsertFormProxies can build its extractors from it.
        ''' </summary>
        Public Sub New(ByVal viewMgr As ResultViewManager,
                       ByVal sos As DRANONO.SystemOfSystems)
            MyBase.New(viewMgr)
            _SystemOfSystems = sos
        End Sub

        ''' <summary>
        ''' Lays out a header, a Result Sets row, one row per solver run info, a Plots row and one
        ''' row per plot proxy, then returns the index of the last proxy row. Example: firstRow 10,
        ''' two solver run infos and the five proxies below give 10 inserted rows. The header is at
        ''' 10, Result Sets at 11, solver rows at 12-13, Plots at 14, proxies at 15-19, and the
        ''' return value is 19.
        ''' </summary>
        Public Overrides Function InsertFormProxies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal firstRow As Integer = -1) As Integer
            ' A record already placed on a grid has its previous rows taken out before the new
            ' block goes in.
            If Me.Grid IsNot Nothing Then
                Me.Remove()
            End If
            C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(grid, True)
            Me.Grid = grid
            ' One response-set extractor instance is passed to both the View Manager and Results
            ' proxies, so they share it.
            Dim resp As New MultiSameSOSResponseSetExtractor(Me.SystemOfSystems)
            Dim upgrade As New MultiSameSOSUpgradeMapProviderExtractor(Me.SystemOfSystems)
            Dim plts As List(Of IProgressChartProxy) = New List(Of IProgressChartProxy)(15)

            ' The manual editor gets no row of its own; it reaches the grid only through the View
            ' Manager proxy that receives it.
            Dim manualEditor As New ManualEditingPlotProxy("Manual Editor", Me.ViewManager, False)
            plts.Add(New ViewManagerPlotProxy("View Manager Controls", Me.ViewManager, manualEditor, resp, True))
            plts.Add(New DataExtractorPlotProxy("Data Extraction", Me.ViewManager, False))
            plts.Add(New SolutionTextProxy("Solution Text", Me.ViewManager, False))
            plts.Add(New SolutionComparePlotProxy("Solution Compare", Me.ViewManager, False))
            plts.Add(New MainFormPlotProxy("Results", Me.ViewManager, resp, True))

            ' -1 means append after the last existing row.
            If firstRow = -1 Then
                firstRow = grid.Rows.Count
            End If
            Dim r As Integer = firstRow
            ' The count must match the layout below: header, Result Sets and Plots (3), plus one
            ' per proxy and one per solver run info. Inserting fewer would make grid.Rows(r) run
            ' past the block.
            grid.Rows.InsertRange(r, 3 + plts.Count + Me.SolverRunInfos.Count)


            'add parent tree node to hold all of our very important answer information
            'answer sets, solver list, it is these nodes that allow users to select what results to plot
            Dim infoRowRange As New Pair(Of Row, Integer)(grid.Rows(r), 0)
            ' Both ranges start at the header row; their Second field is a row count bumped in
            ' step with r.
            Dim rowRange As New Pair(Of Row, Integer)(grid.Rows(r), 0)
            With grid.Rows(r)
                .IsNode = True
                .Node.Level = 1
                ' Column 1 holds the record object itself and starts with an unchecked checkbox.
                .Item(1) = Me
                .Style = grid.Styles("ResultViewHeader")
            End With
            grid.SetCellCheck(r, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
            r += 1
            infoRowRange.Second += 1
            rowRange.Second += 1

            With grid.Rows(r)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Result Sets"
            End With
            r += 1
            infoRowRange.Second += 1
            rowRange.Second += 1

            For Each solverRunInfo As SolverRunInfo In Me.SolverRunInfos
                With grid.Rows(r)
                    .IsNode = True
                    .Node.Level = 3
                    .Item(1) = solverRunInfo
                End With
                r += 1
                infoRowRange.Second += 1
                rowRange.Second += 1
            Next
            ' The info range covers header, Result Sets and solver rows: 2 plus the number of
            ' solver run infos, e.g. 4 for two solvers.
            Me.InfoRowRange = infoRowRange

            ' The Plots heading row is counted in neither rowRange nor plotRowRange. plotRowRange
            ' ends equal to the number of proxies, and rowRange ends at 2 + solvers + proxies,
            ' e.g. 9 for two solvers and five proxies.
            Dim plotRowRange As New Pair(Of Row, Integer)(grid.Rows(r), 0)
            With grid.Rows(r)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Plots"
            End With
            For Each plt As IProgressChartProxy In plts
                ' r is advanced before filling because it still points at the Plots row when the
                ' loop starts.
                r += 1
                plotRowRange.Second += 1
                rowRange.Second += 1
                Me.PlotRowRange = plotRowRange
                Me.RowRange = rowRange

                With grid.Rows(r)
                    .IsNode = True
                    .Node.Level = 3
                    .Item(1) = plt

                End With
                ' Registers the proxy with its offset inside the block, not its absolute grid row;
                ' e.g. row 15 with firstRow 10 is offset 5.
                Me.AddProxyToRow(plt, r - firstRow)
                ' Visible proxies are unchecked and then run through a start/finish edit on the
                ' check cell, so the check change goes through the grid's edit cycle instead of
                ' being set directly. Hidden proxies just stay unchecked.
                If plt.InitiallyVisible Then
                    grid.SetCellCheck(r, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                    grid.StartEditing(r, 1)
                    grid.FinishEditing()
                Else
                    grid.SetCellCheck(r, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                End If
            Next

            Return r
        End Function

    End Class

    Protected Class InProgressMSCRunRecord
        Inherits InProgressRunRecord
        Public Sub New(ByVal vs As ResultViewManager,
                        ByVal sos As DRANONO.SystemOfSystems)
            MyBase.New(vs)
            Me.SystemOfSystems = sos
        End Sub
        Public ReadOnly Property SystemOfSystems() As SystemOfSystems

        ''' <summary>
        ''' Inserts two rows and returns the row just after them. The first is a fixed-style level 0
        ''' header holding the record, and the second holds one Evaluation Progress proxy at level
        ''' 1. Example: firstRow 10 puts the header at 10 and the proxy at 11, and returns 12.
        ''' </summary>
        Public Overrides Function InsertFormProxies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid,
                                                    Optional ByVal firstRow As Integer = -1) As Integer
            If Me.Grid IsNot Nothing Then
                Me.Remove()
            End If
            C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(grid, True)
            Me.Grid = grid
            If firstRow = -1 Then
                firstRow = grid.Rows.Count
            End If
            Dim r As Integer = firstRow

            Dim viewMgr As ResultViewManager = Me.ViewManager
            Dim SOSResponseSetExt As SOSResponseSetExtractor = New SOSResponseSetExtractor()
            Dim SOSUpgradeMapComponentMapsExtractor As SOSUpgradeMapProviderExtractor = New SOSUpgradeMapProviderExtractor()

            Dim sRIFO As SolverRunInfo = Me.SolverRunInfo
            Dim s As MicrogridSizingSolver = sRIFO.Solver

            ' Exactly two rows are inserted, matching the header and the single InsertProxy call;
            ' each further proxy would need another row here.
            grid.Rows.InsertRange(r, 2)
            Dim rowRange As New Pair(Of Row, Integer)(grid.Rows(r), 0)
            With grid.Rows(r)
                .IsNode = True
                .Node.Level = 0
                .Style = grid.Styles.Fixed
            End With
            grid(r, 1) = Me
            r += 1
            rowRange.Second += 1

            ' The factory lambda lets InsertProxy create the proxy after marking the row;
            ' InsertProxy advances r and rowRange through its ByRef parameters.
            Me.InsertProxy(r, firstRow, rowRange,
                                   Function() New MSCEvaluationProgressPlotProxy("Evaluation Progress", viewMgr, SOSResponseSetExt, True))

            ' Second goes from 0 to 1 at the header and to 2 inside InsertProxy; this brings it
            ' back to 1.
            rowRange.Second -= 1

            ' Resumes grid painting now that the rows are filled.
            grid.EndUpdate()
            Me.RowRange = rowRange
            Return r
        End Function
        ''' <summary>
        ''' currRow and rowRng are ByRef, so the caller's row index and range count move past the
        ''' inserted proxy; firstRow is only read to compute the offset. The row must already exist,
        ''' since this method fills a row and does not insert one.
        ''' </summary>
        Private Sub InsertProxy(ByRef currRow As Integer,
                                ByRef firstRow As Integer,
                                ByRef rowRng As Pair(Of Row, Integer),
                                ByVal makeFunc As Func(Of BasicProgressChartProxyImpl),
                                Optional nodeLevel As Integer = 1)
            With Me.Grid.Rows(currRow)
                .IsNode = True
                .Node.Level = nodeLevel
            End With
            ' The proxy is built only here, after its row has been marked as a node.
            Dim plt As BasicProgressChartProxyImpl = makeFunc()

            Me.Grid.Item(currRow, 1) = plt
            Me.AddProxyToRow(plt, currRow - firstRow)
            Me.Grid.SetCellCheck(currRow, 1, CheckEnum.Unchecked)
            currRow += 1
            rowRng.Second += 1
        End Sub
    End Class

    Protected Class CompletedMSCRunRecord
        Inherits CompletedRunRecord
        Public Sub New(ByVal viewMgr As ResultViewManager,
                         ByVal sos As DRANONO.SystemOfSystems)
            MyBase.New(viewMgr)
            Me.SystemOfSystems = sos
        End Sub

        Public ReadOnly Property SystemOfSystems() As SystemOfSystems


        ''' <summary>
        ''' Uses the same layout as the system-of-systems record (header, Result Sets, solver rows,
        ''' Plots, proxies) but with three output proxies. It therefore inserts 6 rows plus one per
        ''' solver run info and returns the last proxy row.
        ''' </summary>
        Public Overrides Function InsertFormProxies(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal firstRow As Integer = -1) As Integer
            If Me.Grid IsNot Nothing Then
                Me.Remove()
            End If
            C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(grid, True)
            Me.Grid = grid

            Dim plts As List(Of IProgressChartProxy) = New List(Of IProgressChartProxy)
            plts.Add(New MSCOutputProxy("Execution Output", Me.ViewManager, False))
            plts.Add(New MSCBaselineOutputProxy("Costs", Me.ViewManager, False))
            plts.Add(New MSCInvestmentOutputProxy("Investments", Me.ViewManager, False))

            If firstRow = -1 Then
                firstRow = grid.Rows.Count
            End If
            Dim r As Integer = firstRow
            ' 3 fixed rows + 3 proxies + one per solver run info; this must stay in step with plts
            ' if proxies are added.
            grid.Rows.InsertRange(r, 3 + plts.Count + Me.SolverRunInfos.Count)


            'add parent tree node to hold all of our very important answer information
            'answer sets, solver list, it is these nodes that allow users to select what results to plot
            Dim infoRowRange As New Pair(Of Row, Integer)(grid.Rows(r), 0)
            Dim rowRange As New Pair(Of Row, Integer)(grid.Rows(r), 0)
            With grid.Rows(r)
                .IsNode = True
                .Node.Level = 1
                .Item(1) = Me
                .Style = grid.Styles("ResultViewHeader")
            End With
            grid.SetCellCheck(r, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
            r += 1
            infoRowRange.Second += 1
            rowRange.Second += 1

            With grid.Rows(r)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Result Sets"
            End With
            r += 1
            infoRowRange.Second += 1
            rowRange.Second += 1

            For Each solverRunInfo As SolverRunInfo In Me.SolverRunInfos
                With grid.Rows(r)
                    .IsNode = True
                    .Node.Level = 3
                    .Item(1) = solverRunInfo
                End With
                r += 1
                infoRowRange.Second += 1
                rowRange.Second += 1
            Next
            Me.InfoRowRange = infoRowRange

            Dim plotRowRange As New Pair(Of Row, Integer)(grid.Rows(r), 0)
            With grid.Rows(r)
                .IsNode = True
                .Node.Level = 2
                .Item(1) = "Plots"
            End With
            For Each plt As IProgressChartProxy In plts
                r += 1
                plotRowRange.Second += 1
                rowRange.Second += 1
                Me.PlotRowRange = plotRowRange
                Me.RowRange = rowRange

                With grid.Rows(r)
                    .IsNode = True
                    .Node.Level = 3
                    .Item(1) = plt

                End With
                ' The offset is relative to firstRow, as in the system-of-systems record.
                Me.AddProxyToRow(plt, r - firstRow)
                If plt.InitiallyVisible Then
                    grid.SetCellCheck(r, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                    grid.StartEditing(r, 1)
                    grid.FinishEditing()
                Else
                    grid.SetCellCheck(r, 1, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
                End If
            Next

            Return r
        End Function

    End Class

#Region " Drag Drop File Operation "

    ''' <summary> Holds data for a file drag-drop operation.</summary>
    Public Class FileOperationData

        Public ReadOnly Property FileName() As String

        Public ReadOnly Property FileFormat() As FileFormat

        Public ReadOnly Property DataType() As Object

        Public ReadOnly Property Operation() As FileOperation

        ''' <summary>
        ''' All four values are fixed at construction. DataType is typed as Object, so receivers
        ''' must know what kind was passed.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal kind As Object, ByVal format As FileFormat, ByVal operation As FileOperation)
            Me.FileName = name
            Me.FileFormat = format
            Me.DataType = kind
            Me.Operation = operation
        End Sub

    End Class

    ''' <summary>
    ''' Pairs a drag-drop request with a Log for reporting errors.
    ''' </summary>
    Public Class FileOperationEventArgs
        Inherits EventArgs

        Public ReadOnly Property ErrorLog() As Log

        Public ReadOnly Property OperationData() As FileOperationData

        Public Sub New(ByVal opData As FileOperationData, ByVal errLog As Log)
            Me.ErrorLog = errLog
            Me.OperationData = opData
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' Satisfies IChangeSaver where nothing should be saved: SaveChanges returns at once and
    ''' neither event is raised.
    ''' </summary>
    Public Class NullChangeSaver
        Implements TMOForm.IChangeSaver

        Public Event BeforeSave(ByVal sender As Object, ByVal e As EventArgs) Implements TMOForm.IChangeSaver.BeforeSave

        Public Event ChangesSaved(sender As Object, e As SingleValueEventArgs(Of Log)) Implements TMOForm.IChangeSaver.ChangesSaved

        Public Sub SaveChanges() Implements TMOForm.IChangeSaver.SaveChanges
            'Do nothing!  This is just a dummy!
        End Sub
    End Class 'NullChangeSaver
    ''' <summary>
    ''' Saves through the owning form and raises BeforeSave and ChangesSaved around that call.
    ''' </summary>
    Public Class ChangeSaver
        Implements TMOForm.IChangeSaver

        Public Event BeforeSave(ByVal sender As Object, ByVal e As EventArgs) Implements TMOForm.IChangeSaver.BeforeSave

        Public Event ChangesSaved(sender As Object, e As SingleValueEventArgs(Of Log)) Implements TMOForm.IChangeSaver.ChangesSaved

        Private WithEvents myForm As frmMDT

        ''' <summary>
        ''' BeforeSave handlers run before the form writes the file. ChangesSaved fires only after
        ''' SaveFile returns, so an exception there skips it. The Log sent with ChangesSaved is
        ''' newly created and empty, not one produced by the save.
        ''' </summary>
        Public Sub SaveChanges() Implements TMOForm.IChangeSaver.SaveChanges
            RaiseEvent BeforeSave(Me, EventArgs.Empty)
            myForm.SaveFile("SAVE INPUT")
            RaiseEvent ChangesSaved(Me, New SingleValueEventArgs(Of Log)(New Log))
        End Sub

        Public Sub New(ByVal frm As frmMDT)
            myForm = frm
        End Sub
    End Class 'ChangeSaver

    ''' <summary>
    ''' Lets another component attach the form's Run handler to its own toolbar button and ask
    ''' whether the form's solver is running.
    ''' </summary>
    Public Class SolverRunner
        Implements ISolverRunner

        Private WithEvents myForm As frmMDT

        ''' <summary>
        ''' Hooks the given button to the form's tsbRun_Click and flags the form as running a
        ''' parameter study; RemoveRunHandler reverses both. Calling this twice attaches the handler
        ''' twice.
        ''' </summary>
        Public Sub AddRunHandler(ByVal clickEventHandler As System.Windows.Forms.ToolStripButton) Implements ISolverRunner.AddRunHandler
            AddHandler clickEventHandler.Click, AddressOf myForm.tsbRun_Click
            myForm.IsParamStudyAnalysis = True
        End Sub
        Public Sub RemoveRunHandler(ByVal clickEventHandler As System.Windows.Forms.ToolStripButton) Implements ISolverRunner.RemoveRunHandler
            RemoveHandler clickEventHandler.Click, AddressOf myForm.tsbRun_Click
            myForm.IsParamStudyAnalysis = False
        End Sub
        ''' <summary>
        ''' AndAlso stops before IsRunning when no solver is set, so a missing solver reads as not
        ''' running.
        ''' </summary>
        Public Function IsSolverRunning() As Boolean Implements ISolverRunner.IsSolverRunning
            Return Me.myForm.CurrentSolver IsNot Nothing AndAlso Me.myForm.CurrentSolver.IsRunning
        End Function

        Public Sub New(ByVal frm As frmMDT)
            Me.myForm = frm
        End Sub
    End Class

    Partial Public Class SpecDBOnlySaver
        Implements TMOForm.IChangeSaver

        ''' <summary>
        ''' Declared with the EventHandler(Of EventArgs) form, which gives it the same sender and
        ''' EventArgs signature as BeforeSave on the other savers.
        ''' </summary>
        Public Event BeforeSave As EventHandler(Of EventArgs) Implements TMOForm.IChangeSaver.BeforeSave
    End Class

End Class
