Imports System.ComponentModel
Imports System.Threading
Imports Common
Imports C1.Win.C1FlexGrid
Imports Common.Application.GUI
Imports Common.Application.GUI.FileFormatManagement
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.TMOWizard
Imports Common.Util

Partial Public Class frmTMOBase
    Inherits Common.Application.GUI.frmNavSubforms

#Region "MESSAGE MANAGERS"

    ''' <summary>
    ''' The message manager for dealing with file saving errors.
    ''' </summary>
    Protected Shared ReadOnly MMSaveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "File Save Messages")

    ''' <summary>
    ''' The message manager for dealing with file opening errors.
    ''' </summary>
    Protected Shared ReadOnly MMOpenFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "File Open Messages")

    ''' <summary>
    ''' The message manager for displaying the warnings encountered when trying to run the solvers.
    ''' </summary>
    Protected Shared ReadOnly MMRunMessages As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", 250, True, False, "Solver Run Messages")

    ''' <summary>
    ''' The message manager for displaying something wrong with the SOS.
    ''' </summary>
    Protected Shared ReadOnly MMInputCheckFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing,
                                                                   "The following information was reported when validating the System of Systems and Solver:", String.Empty, 250, True, False, "System of Systems Validation Failed")

    ''' <summary>
    ''' Manager the informing the user about how changes are not propagated from the results to the project input.
    ''' </summary>
    Protected Shared ReadOnly MMChangesIgnored As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 100), New Log(LogCategories.Information, "This capability is strictly for viewing the input of the chosen results.  Any changes made will not be stored/propagated back to the results."),
                                                                        "", "", 250, True, False, "Changes Do Not Propagate")

    ''' <summary>
    ''' The message manager for informing the user that an undo/redo operation failed.
    ''' </summary>
    Protected Shared ReadOnly MMUndoRedoFailed As New LogMessageManager(GraphicalMessageManager.Style.YES_NO, New Size(500, 125), Nothing,
                                                                        String.Empty, "Would you like to remove this operation from the stack?", 250, True, False, "Undo/Redo Failed")

    ''' <summary>
    ''' The message manager for informing the user that doing a requested operation will cause an error and thus is canceled.
    ''' </summary>
    ''' <remarks>Currently the only usage of this message manager is to inform the user about attempting to update the weights with SSM models.</remarks>
    Protected Shared ReadOnly MMSolverErrors As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 500), Nothing, "", "", 250, True, False, "Solver Errors Encountered")

    ''' <summary>
    ''' The message manager when the user tries to run with unsaved changes.
    ''' </summary>
    Protected Shared ReadOnly MMSaveBeforeRun As New GraphicalTextMessageManager(GraphicalMessageManager.Style.YES_NO, "There are unsaved changes. Would you like to save them before running?", New Size(400, 50), True, "Unsaved Changes")

    ''' <summary>
    ''' The message manager for providing detailed information for the three summary sections of a space.
    ''' </summary>
    Protected Shared ReadOnly MMSpaceDetails As New GraphicalTextMessageManager(GraphicalMessageManager.Style.OK, String.Empty, New Size(600, 800), False, "Design Space Details")

    ''' <summary>
    ''' The message manager for when the user tries to run with an SSM solver thready busy.
    ''' </summary>
    Protected Shared ReadOnly MMSolverBusy As New GraphicalTextMessageManager(GraphicalMessageManager.Style.OK, "The solver thread is busy. Please wait for the currently running solver to complete before starting another.", New Size(400, 50), True, "Solver is Busy")

    ''' <summary>
    ''' The message manager for when trying to add to results fails.
    ''' </summary>
    Protected Shared ReadOnly MMAddSRIFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(400, 100), Nothing, "", "", -1, True, False, "Add Results Failed")

    ''' <summary>
    ''' The message manger with all of the logs reported in the system.
    ''' </summary>
    Protected Shared ReadOnly MMShowAllMessages As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 400), Nothing, "The following are all reported messages", "", -1, False, False, "All Messages")

#End Region

#Region "ICONS"

    Shared Sub New()
        ' SET UP THE ICON OF THE SPACE DETAILS MANAGER
        MMSpaceDetails.Icon = LogEntry.Icon(LogCategories.Information)

        ' SET UP THE ICONS FOR THE SOLVER MENU
        Dim tempDic As New Dictionary(Of LogCategories, Image)(15)
        ' Every category gets the default image first, so looking up any LogCategories value in
        ' SOLVER_ICONS never misses.
        For Each cat As LogCategories In [Enum].GetValues(GetType(LogCategories))
            tempDic.Add(cat, My.Resources.SolverEditWOErrors)
        Next

        ' The overrides must come after the fill loop. Indexer assignment replaces the default
        ' image, whereas calling Add again for these keys would throw on the duplicate.
        tempDic(LogCategories.ERROR) = My.Resources.SolverEditWErrors
        tempDic(LogCategories.WARNING) = My.Resources.SolverEditWWarnings

        ' Filled once in the shared constructor and exposed only through the read-only interface.
        SOLVER_ICONS = tempDic
    End Sub

#End Region

#Region "DATA MEMBERS"

    ''' <summary>
    ''' The file that this MDI form is linking to for its input.
    ''' </summary>
    Private _currFile As String = String.Empty

    ''' <summary>
    ''' The condition which controls pausing and resuming the solve.
    ''' </summary>
    Private ReadOnly _resumeSolveCond As New AutoResetEvent(False)

    ''' <summary>
    ''' Keeps track of all solvers currently running. May have more than one solver running if cross-system allocation is
    ''' taking place.
    ''' </summary>
    Private ReadOnly _inProgRunRecords As New List(Of InProgressRunRecord)(1)

    ''' <summary>
    ''' Keeps track of all solvers that have completed running.
    ''' </summary>
    Private ReadOnly _completeRunRecords As New List(Of CompletedRunRecord)(5)

    ''' <summary>
    ''' All the records that are currenlty check (being displayed)
    ''' </summary>
    Private ReadOnly _checkedRunRecords As New HashSet(Of RunRecord)()

    ''' <summary>
    ''' Whether or not this form has been closed.
    ''' </summary>
    Private _isClosed As Boolean = True

    ''' <summary>
    ''' Whether or not the controls with text share one most recently used file text box.
    ''' </summary>
    Private _usingMRU As Boolean = False

#End Region

#Region "CONSTRUCTION/DESTRUCTION"

#Region "INITIALIZE"

    Protected Sub New()
        MyBase.New()
        InitializeComponent()

        myApp = TMODriver.INSTANCE
        mySOS = myApp.SystemOfSystems

        ' The change detector and saver are paired so the MDI form can both detect and save this
        ' form's changes.
        myChngManager.First = New TMOForm.SerializedSOSChangeDetector(myApp)
        myChngManager.Second = New ChangeSaver(Me)
        Me.FileFormatManager = TMODriver.FileFormatManager
        AddHandler My.Settings.PropertyChanged, AddressOf settings_PropertyChanged
    End Sub
#End Region

#End Region

#Region "RESULTS MANAGEMENT"

#Region "DATA MEMBERS"

#End Region

#End Region

#Region "VIEWS"

    ' Abundant display objects

    ''' <summary>
    ''' Menu option to show the Message Reporting Registry
    ''' </summary>
    Protected Friend WithEvents itemViewLogMsgReg As New ToolStripMenuItem("Log Message Registry")

#End Region

#Region "MENUS SAVES/LOADS/EXPORTS"

#Region "MEMBERS"

#Region "TM ENTITIES"

    '' SOS VARIABLES
    Private WithEvents myEvalWatcher As New EvaluatorFileWatcher(Nothing)

#End Region

#Region "RESULTS"

    ''' <summary>
    ''' The menu item to save the selected run configuration.
    ''' </summary>
    Protected Friend WithEvents itemResultsSaveSelected As New ToolStripMenuItem("Save Selected")

    ''' <summary>
    ''' The menu item to load the previous solve results configuration.
    ''' </summary>
    Protected Friend WithEvents itemResultsLoadPrev As New ToolStripMenuItem("Load Previous")

    ''' <summary>
    ''' The menu item to remove any selected solver configurations with their associated result views.
    ''' </summary>
    Protected Friend WithEvents itemResultsRemoveSelected As New ToolStripMenuItem("Remove Selected")

    ''' <summary>
    ''' The menu item to close all open solver configurations' views in this form.
    ''' </summary>
    Protected Friend WithEvents itemResultsClear As New ToolStripMenuItem("Clear")
#End Region

#Region "SOLVER"
    ''' <summary>
    ''' Menu option representing the solver.
    ''' </summary>
    Protected Friend WithEvents itemEditSolver As New ToolStripMenuItem("Solver")

    ''' <summary>
    ''' The "Results" menu.
    ''' </summary>
    Protected Friend WithEvents tsMenuResults As New ToolStripMenuItem("Results")

#End Region

#End Region

#Region "IO"

    ''' <summary>
    ''' The "Export" menu item.
    ''' </summary>
    Protected Friend WithEvents itemFileExport As New ToolStripMenuItem("Export")

    ''' <summary>
    ''' The "Import" menu item.
    ''' </summary>
    Protected Friend WithEvents itemFileImport As New ToolStripMenuItem("Import")

#End Region

#Region "VIEW"

    Protected Friend WithEvents itemViewErrors As New ToolStripMenuItem("Errors && Messages")
    Protected Friend WithEvents itemViewTasks As New ToolStripMenuItem("Tasks")

#End Region

#Region "TOOLBARS"
    ''' Menu option (and Toolbarbutton) to edit solver settings
    Protected Friend WithEvents tsbEditSolver As New ToolStripSplitButton
#End Region

#End Region

#Region "LOGGING"

    Private WithEvents myTaskLog As New Log

#End Region

#Region "TASK VIEW MANAGEMENT"

    Private _needTaskCheck As Boolean = False

#End Region

#Region "SAVES/LOADS/NEW"

#Region "SAVE"

    ''' <summary>
    ''' Class for the saving events on this form.
    ''' </summary>
    Public Class ChangeSaver
        Implements TMOForm.IChangeSaver

        ''' <summary>
        ''' The event for before a save has been executed.
        ''' </summary>
        Public Event BeforeSave As EventHandler(Of EventArgs) Implements TMOForm.IChangeSaver.BeforeSave

        ''' <summary>
        ''' The event that is raised when the changes are completed being saved. 
        ''' </summary>
        Public Event ChangesSaved As EventHandler(Of SingleValueEventArgs(Of Log)) Implements TMOForm.IChangeSaver.ChangesSaved



        ''' <summary>
        ''' WithEvents is required so the Handles clause on myForm_FileSaveCompleted subscribes to
        ''' this form's FileSaveCompleted.
        ''' </summary>
        Private WithEvents myForm As frmTMOBase

        Public Sub SaveChanges() Implements TMOForm.IChangeSaver.SaveChanges
            ' ChangesSaved is raised here with an empty log whatever the save outcome. The save's
            ' own error log arrives through the separate ChangesSaved raised in
            ' myForm_FileSaveCompleted.
            RaiseEvent BeforeSave(Me, EventArgs.Empty)
            myForm.SaveFile("SAVE INPUT")
            RaiseEvent ChangesSaved(Me, New SingleValueEventArgs(Of Log)(New Log))
        End Sub


        Private Sub myForm_FileSaveCompleted(sender As frmTMOBase, args As FileOperationEventArgs) Handles myForm.FileSaveCompleted
            RaiseEvent ChangesSaved(Me, New SingleValueEventArgs(Of Log)(args.ErrorLog))
        End Sub

        Public Sub New(frm As frmTMOBase)
            myForm = frm
        End Sub
    End Class
#End Region

#End Region

#Region "NESTED CLASS"

    ''' <summary>
    ''' Represents a data transfer object to represent dragging SolverRunInfo drag/drops
    ''' </summary>
    Private Class SRIDragDropData

        ''' <summary>
        ''' Wrapping the list in a private type lets GetDataPresent tell these drags apart from data
        ''' of any other type.
        ''' </summary>
        Private _DragItems As IReadOnlyList(Of Pair(Of CompletedRunRecord, SolverRunInfo))

        Public ReadOnly Property DragItems As IReadOnlyList(Of Pair(Of CompletedRunRecord, SolverRunInfo))
            Get
                Return _DragItems
            End Get
        End Property

        Public Sub New(dragItems As IReadOnlyList(Of Pair(Of CompletedRunRecord, SolverRunInfo)))
            Me._DragItems = dragItems
        End Sub

    End Class

    Private Sub gridResultView_MouseDown(sender As Object, e As MouseEventArgs) Handles gridResultView.MouseDown

        If e.Button <> MouseButtons.Left Then Return

        ' DRAG WHAT IS SELECTED
        Dim rowRange As CellRange = gridResultView.Selection

        ' The selection indices are negative when nothing is selected, so no drag starts.
        If rowRange.r1 < 0 OrElse rowRange.r2 < 0 Then Return

        Dim lst As New List(Of Pair(Of CompletedRunRecord, SolverRunInfo))(5)

        ' DETERMINE THE SOLVER RECORD AND RESULT SET TO DRAG
        For i As Integer = rowRange.r1 To rowRange.r2
            ' Rows whose column 1 is not a SolverRunInfo, or that belong to no completed record,
            ' are skipped rather than dragged.
            Dim sri As SolverRunInfo = TryCast(gridResultView(i, 1), SolverRunInfo)
            Dim record As CompletedRunRecord = Me.GetCompletedRunRecord(i)
            If sri IsNot Nothing AndAlso record IsNot Nothing Then
                lst.Add(MakePair(record, sri))
            End If
        Next

        ' No drag starts when the selection held nothing draggable.
        If lst.Count = 0 Then Return

        ' Both effects are offered; DragOver chooses between them from the Ctrl key.
        gridResultView.DoDragDrop(New SRIDragDropData(lst), DragDropEffects.Move Or DragDropEffects.Copy)

    End Sub

    Private Sub gridResultView_DragDrop(sender As Object, e As DragEventArgs) Handles gridResultView.DragDrop

        Dim t As Type = GetType(SRIDragDropData)
        Dim t2 As Type = GetType(SolverRunInfo)
        ' The multi-item wrapper is tested before a bare SolverRunInfo, so each drop takes exactly
        ' one path.
        If e.Data.GetDataPresent(t) Then

            ' DRAG MULTIPLE SRIS FROM DIFFERENT SCENARIOS INTO A "RESULT SETS" ROW FOR COMPARISON
            DropDragDropData(e)

        ElseIf e.Data.GetDataPresent(t2) Then

            ' ADD A SOLVERRUNINFO
            DropSolverRunInfo(e)

        End If

    End Sub

    Private Sub DropDragDropData(e As DragEventArgs)

        Dim dragData As SRIDragDropData = TryCast(e.Data.GetData(GetType(SRIDragDropData)), SRIDragDropData)

        ' MouseRow is negative when the drop lands outside any grid row. That case builds a new
        ' manager and record instead of using an existing one.
        Dim row As Integer = gridResultView.MouseRow

        ' CHOOSE THE VIEW MANAGER TO DROP ONTO
        Dim destMgr As ResultViewManager = Nothing
        Dim destRec As CompletedRunRecord = Nothing

        If row < 0 Then
            destMgr = New ResultViewManager()
            AddCompleteViewMgrListeners(destMgr)

        Else
            destRec = Me.GetCompletedRunRecord(row)
            ' No check for a missing record is made here. A drop only reaches this point after
            ' DragOver accepted it, and DragOver returns None for rows without a completed record.
            destMgr = destRec.ViewManager

        End If

        Dim subLog As New Log()
        For Each item In dragData.DragItems

            ' Items already in the destination are skipped and noted, never added twice.
            If Not destMgr.SolverRunInfos.Contains(item.Second) Then
                Dim countBefore As Integer = destMgr.SolverRunInfos.Count
                destMgr.SolverRunInfos.Add(item.Second)

                ' Removing from the source record happens only for a Move, and only when the Add
                ' actually grew the destination collection; if it did not, the item stays in its
                ' source record so it is not lost.
                If e.Effect = DragDropEffects.Move AndAlso countBefore <> destMgr.SolverRunInfos.Count Then
                    item.First.SolverRunInfos.Remove(item.Second)
                End If

            Else
                subLog.AddEntry(LogCategories.Information, "Did not add result set """ & item.Second.StringID & """ to """ & destMgr.StringID & """ because it is already present.", Nothing)
            End If

        Next

        ' A new record is created only after the loop has filled its manager. It is then appended
        ' to the grid and registered with the application's ResultViewManagers.
        If row < 0 Then

            destRec = Me.CreateCompletedRunRecord(destMgr)
            _completeRunRecords.Add(destRec)
            destRec.InsertFormProxies(gridResultView, -1)
            myApp.ResultViewManagers.Add(destMgr)
            Me.ManageResultViewerButton()

        End If

        ' The message dialog is shown once, after all items are processed, and only when something
        ' was skipped.
        If Not subLog.IsEmpty Then
            MMAddSRIFailed.Show(subLog)
        End If

    End Sub

    Private Sub DropSolverRunInfo(e As DragEventArgs)

        Dim sri As SolverRunInfo = TryCast(e.Data.GetData(GetType(SolverRunInfo)), SolverRunInfo)

        Dim row As Integer = gridResultView.MouseRow

        Dim destMgr As ResultViewManager = Me.GetCompletedRunRecord(row).ViewManager

        ' A result set already present is silently ignored, and nothing is removed from any
        ' source.
        If Not destMgr.SolverRunInfos.Contains(sri) Then
            destMgr.SolverRunInfos.Add(sri)
        End If

    End Sub

    Private Sub gridResultView_DragOver(sender As Object, e As DragEventArgs) Handles gridResultView.DragOver

        Dim rowIndex As Integer = gridResultView.MouseRow
        Dim colIndex As Integer = gridResultView.MouseCol
        ' Holding Ctrl turns the drop into a Copy; otherwise it is a Move.
        Dim ctrlPressed As Boolean = (ModifierKeys And Keys.Control) <> Keys.None

        ' WE WANT TO COPY SOLVER RUN INFOS TO A RESULT SET OR DRAG THEM TO OTHER RESULT SETS
        ' FIRST DETERMINE THE ROW WE ARE DROPPING ON
        If rowIndex < 0 Then
            e.Effect = If(Not e.Data.GetDataPresent(GetType(SRIDragDropData)), DragDropEffects.None, If(ctrlPressed, DragDropEffects.Copy, DragDropEffects.Move))
            Return
        ElseIf rowIndex < gridResultView.Rows.Fixed Then
            e.Effect = DragDropEffects.None
            Return
        ElseIf rowIndex < gridResultView.Rows.Count AndAlso colIndex <> 1 Then
            e.Effect = DragDropEffects.None
            Return
        End If

        Dim rowData As Object = gridResultView(rowIndex, 1)

        ' Only the "Result Sets" label row or a row holding a SolverRunInfo is a valid target.
        If TypeOf rowData Is String Then
            Dim str As String = DirectCast(rowData, String)
            If str <> "Result Sets" Then
                e.Effect = DragDropEffects.None
                Return
            End If
        ElseIf Not TypeOf rowData Is SolverRunInfo Then
            e.Effect = DragDropEffects.None
            Return
        End If

        ' WE NEED TO MAKE SURE THAT WE ARE DRAGGING ITEMS FROM OUT OF THIS SCENARIO
        Dim t As Type = GetType(SRIDragDropData)
        ' Only multi-item drags built by gridResultView_MouseDown are accepted here.
        If Not e.Data.GetDataPresent(t) Then
            e.Effect = DragDropEffects.None
            Return
        End If

        ' ALREADY ESTABLISHED THAT WE ARE VIABLY OVER A RESULT-SET OR SRI-CONTAINER
        '' WE NEED TO CONDITIONALLY CONTROL OUR DRAG EVENT

        Dim recordDrop As CompletedRunRecord = Me.GetCompletedRunRecord(rowIndex)
        If recordDrop Is Nothing Then
            e.Effect = DragDropEffects.None
            Return
        End If

        Dim dragData As SRIDragDropData = DirectCast(e.Data.GetData(t), SRIDragDropData)
        Dim canDrop As Boolean = False
        ' Dropping is allowed when at least one dragged item comes from a record other than the
        ' one under the mouse. For example, two items both taken from record A and held over A
        ' give None, while one from A and one from B held over A give Move or Copy.
        For Each item In dragData.DragItems
            If recordDrop IsNot item.First Then
                canDrop = True
                Exit For
            End If
        Next

        If Not canDrop Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = If(ctrlPressed, DragDropEffects.Copy, DragDropEffects.Move)
        End If

    End Sub

    Private Sub cmsTasks_Opening(sender As Object, e As CancelEventArgs) Handles cmsTasks.Opening
        Dim count As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(legTasks, False)
        cmsItemRemoveTask.Text = PluralizeIf("Remove Task", count, False, True)
        ' Cancelling here suppresses the menu when no task is selected. The item text is
        ' pluralised to match the count.
        e.Cancel = (count = 0)
    End Sub

    Private Sub cmsItemRemoveTask_Click(sender As Object, args As EventArgs) Handles cmsItemRemoveTask.Click
        RemoveSelectedTasks()
    End Sub

#End Region

#Region "Data Structures"

    ''' <summary>
    ''' Carries a proxy together with the grid and row it occupies, so handlers can find its
    ''' position on the grid.
    ''' </summary>
    Protected Class ProxyFormDisplayEventArgs
        Inherits EventArgs

        Private _Proxy As IProgressChartProxy

        ''' <summary>
        ''' The proxy object itself.
        ''' </summary>
        Public ReadOnly Property Proxy As IProgressChartProxy
            Get
                Return Me._Proxy
            End Get
        End Property

        Private _Grid As C1FlexGrid

        ''' <summary>
        ''' The grid that the proxy is on.
        ''' </summary>
        Public ReadOnly Property Grid As C1FlexGrid
            Get
                Return Me._Grid
            End Get
        End Property

        Private _GridRow As Integer

        ''' <summary>
        ''' The row of the proxy object on the grid.
        ''' </summary>
        Public ReadOnly Property GridRow As Integer
            Get
                Return Me._GridRow
            End Get
        End Property

        Public Sub New(proxy As IProgressChartProxy, grid As C1FlexGrid, gridRow As Integer)
            Me._Proxy = proxy
            Me._Grid = grid
            Me._GridRow = gridRow
        End Sub
    End Class

    ''' <summary>
    ''' All mini-mode toolstrips are reset first so that, after the second pass, at most one is
    ''' highlighted.
    ''' </summary>
    Private Sub frmTMOBase_MdiChildActivate(sender As Object, e As EventArgs) Handles Me.MdiChildActivate

        ' CLEAR OUT ALL THE CAPTION COLORS
        For Each row As Row In Me.gridResultView.Rows
            Dim proxy As IProgressChartProxy = TryCast(row.Item(1), IProgressChartProxy)
            If proxy IsNot Nothing Then
                Dim viewMgr As frmViewManager = TryCast(proxy.ChartForm, frmViewManager)
                If viewMgr IsNot Nothing Then
                    viewMgr.MiniModeToolStrip.BackColor = SystemColors.Control
                End If
            End If
        Next

        ' NOW SET THE CAPTION OF THE ACTIVE CHILD
        Dim record As CompletedRunRecord = Nothing
        For Each row As Row In Me.gridResultView.Rows
            Dim proxy As IProgressChartProxy = TryCast(row(1), IProgressChartProxy)
            ' The record to highlight is the one whose proxy's chart form is the active MDI child.
            If proxy IsNot Nothing AndAlso proxy.ChartForm Is Me.ActiveMdiChild Then
                record = Me.GetCompletedRunRecord(row.Index)
                Exit For
            End If
        Next

        If record IsNot Nothing Then

            ' PlotRowRange gives the first plot row and the number of rows. For example, a start
            ' row of 7 and a count of 3 covers rows 7, 8 and 9.
            Dim range As Pair(Of Row, Integer) = record.PlotRowRange
            Dim grid As C1FlexGrid = record.Grid
            For i = 0 To range.Second - 1
                Dim proxy As IProgressChartProxy = TryCast(grid.Rows(range.First.Index + i)(1), IProgressChartProxy)
                If proxy IsNot Nothing Then
                    Dim viewMgr As frmViewManager = TryCast(proxy.ChartForm, frmViewManager)
                    If viewMgr IsNot Nothing Then
                        ' Only the first view manager found in the record's plot rows gets the
                        ' active caption colour.
                        viewMgr.MiniModeToolStrip.BackColor = SystemColors.ActiveCaption
                        Exit For
                    End If
                End If
            Next

        End If

    End Sub

#End Region

End Class
