' Handles the main window's file drops, the result and progress grids with their context menus,
' and a few toolbar, mode-tab, timer and status-bar events. Dropped files are sorted by extension
' and routed to LoadFile or ImportFile, and extra ".mof" files are parked in _deferredFileLoads.
' Column 1 of each grid holds the row's object: a run record, a SolverRunInfo, a chart proxy or a
' header string. Most grid handlers cast that cell to decide what to do. Checking a chart cell
' shows or hides its form, and the proxy-form events write the form's state back into the check
' box, which keeps the two in step. Dragging selected result sets copies or moves them between
' ResultViewManagers, or into a new one when they are dropped below the rows.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip

Imports Common
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util
Imports System.ComponentModel

Imports DRANONO
Imports DRANONO.GUI

Partial Public Class frmMDT
    Inherits frmNavBaseWithTasks

#Region " Data "

#End Region ' Data

#Region " Loading from DragDrop "

    Private Sub frmMDT_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' Only one input file (".mbf") or one project archive (".mpf") can be opened per drop.
        ' Any ".mof" files are queued to load after it; if neither was dropped, the last
        ' ".mof" file is loaded and the others are queued.

        Dim droppedData As Object = e.Data.GetData(DataFormats.FileDrop)

        ' GetData returns Nothing when no file list is present, so there is nothing to load.
        If droppedData Is Nothing Then
            Return
        End If

        ' TryCast keeps a payload that is not a string array from throwing; such a drop is
        ' ignored.
        Dim droppedFiles As String() = TryCast(droppedData, String())

        If droppedFiles Is Nothing Then
            Return
        End If

        Dim inputFile As String = Nothing
        Dim importFile As String = Nothing
        ' The argument is only an initial capacity; the list grows as ".mof" files are added.
        Dim pluginFiles As New Common.Collections.List(Of String)(droppedFiles.Length - 1)

        For Each file As String In droppedFiles
            Dim extension As String = System.IO.Path.GetExtension(file)
            ' The third argument makes the comparison ignore case, so "DATA.MBF" counts as an
            ' input file.
            Dim isInput As Boolean = (String.Compare(extension, ".mbf", True) = 0)
            Dim isPlugin As Boolean = (String.Compare(extension, ".mof", True) = 0)
            Dim isImport As Boolean = (String.Compare(extension, ".mpf", True) = 0)

            ' Only the first input file and the first archive are kept; later ones in the same
            ' drop are silently ignored.
            If isInput AndAlso (inputFile Is Nothing) Then
                inputFile = file
            End If
            If isImport AndAlso (importFile Is Nothing) Then
                importFile = file
            End If
            If isPlugin Then
                pluginFiles.Add(file)
            End If
        Next file

        ' A drop holding both kinds is refused outright, so nothing loads, including any ".mof"
        ' files in the same drop.
        If inputFile IsNot Nothing AndAlso importFile IsNot Nothing Then
            MMOpenFailed.Show(New Log(LogCategories.Information, "Cannot load both an input file and a project archive in the same action.  Input file is """ & inputFile & """.  Import file is """ & importFile & """."))
            Return
        End If

        If Not String.IsNullOrEmpty(inputFile) Then
            If pluginFiles.Count > 0 Then
                ' The queue is assigned before LoadFile runs, so it is already in place during
                ' that load; with no ".mof" files, _deferredFileLoads keeps whatever it held
                ' before.
                _deferredFileLoads = pluginFiles
            End If
            Me.LoadFile(inputFile)
        ElseIf Not String.IsNullOrEmpty(importFile) Then
            If pluginFiles.Count > 0 Then
                _deferredFileLoads = pluginFiles
            End If
            ' The archive's format is looked up by the "INPUT" category and the ".mpf" extension
            ' before it is handed to ImportFile.
            Dim fileFormat As Common.Serialization.FileFormat = Common.Serialization.ImporterUtils.FindFileFormat("INPUT", ".mpf")
            Me.ImportFile(importFile, fileFormat)
        Else
            ' Example: dropping a.mof, b.mof and c.mof loads c.mof now and queues a.mof and b.mof;
            ' a single ".mof" leaves the queue untouched.
            If pluginFiles.Count > 0 Then
                Dim pluginFile As String = pluginFiles.Last()
                pluginFiles.RemoveAt(pluginFiles.Count - 1)
                If pluginFiles.Count > 0 Then
                    _deferredFileLoads = pluginFiles
                End If
                Me.LoadFile(pluginFile)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the presence of a file list is checked here; extensions are filtered later in the
    ''' DragDrop handler, so any files show the drop cursor.
    ''' </summary>
    Private Sub frmMDT_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragOver
        ' If the data being dragged is a file that can be drop, we can simply set the
        ' effect to all and it works.  If it is not a droppable file, then don't do anything.
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.None
            Return
        End If

        e.Effect = DragDropEffects.All
    End Sub

#End Region ' Loading from DragDrop

#Region " Overrides "

    Private Sub me_MdiChildActivate(sender As Object, e As EventArgs) Handles Me.MdiChildActivate
        ' First pass resets every result view manager's mini toolstrip to the normal colour, so an
        ' earlier highlight does not linger after activation moves.
        For Each r As Row In gridResultView.Rows
            Dim plot = TryCast(r(1), IProgressChartProxy)
            If plot IsNot Nothing Then
                Dim viewMgr As frmViewManager = TryCast(plot.ChartForm, frmViewManager)
                If viewMgr IsNot Nothing Then
                    viewMgr.MiniModeToolStrip.BackColor = SystemColors.Control
                End If
            End If
        Next
        For Each r As Row In gridResultView.Rows
            Dim plot As IProgressChartProxy = TryCast(r(1), IProgressChartProxy)
            ' The match is by reference, which finds the result row whose chart form is the MDI
            ' child that just became active.
            If plot IsNot Nothing AndAlso plot.ChartForm Is Me.ActiveMdiChild Then

                ' Get this result's completed run record...
                ' Also, this should be the one active in the frmMDT as determined by the
                ' frmViewManager being the active MDI child.

                Dim crr As CompletedRunRecord = Me.GetCompletedRunRecord(r.Index)

                If crr IsNot Nothing Then
                    ' PlotRowRange gives a starting row and a count. Example: a start at row 4
                    ' with count 3 scans rows 4, 5 and 6 of the record's grid.
                    Dim plotRows As Pair(Of Row, Int32) = crr.PlotRowRange
                    Dim grid As C1FlexGrid = crr.Grid
                    For index As Int32 = 0 To plotRows.Second - 1
                        Dim row As Row = grid.Rows(plotRows.First.Index + index)
                        Dim planned As IProgressChartProxy = TryCast(row(1), IProgressChartProxy)

                        If planned IsNot Nothing Then
                            Dim viewMgr As frmViewManager = TryCast(planned.ChartForm, frmViewManager)
                            If viewMgr IsNot Nothing Then
                                viewMgr.MiniModeToolStrip.BackColor = SystemColors.ActiveCaption
                                ' The first proxy in the range whose form is a frmViewManager gets
                                ' the active caption colour, and the handler ends there.
                                Return
                            End If
                        End If
                    Next index
                End If

                ' The handler stops after the first matching row, even when that record has no
                ' view manager to highlight.
                Return
            End If
        Next
    End Sub


    ''' <summary>
    ''' Determines whether the Results View context menu should show at all.
    ''' </summary>
    '''
    Private Sub cmsResultPlots_Opening(sender As Object, args As CancelEventArgs) Handles cmsResultPlots.Opening
        ' If the mouse is over a cell, the determine what to show.
        args.Cancel = False

        ' Row is the grid's current cursor row, not the row under the mouse. It is rejected when
        ' it falls in the fixed header rows or past the end, for example -1 when nothing is
        ' selected.
        Dim gridRow As Integer = gridResultView.Row
        With gridResultView.Rows
            If gridRow < .Fixed OrElse gridRow >= .Count Then
                args.Cancel = True
                Return
            End If
        End With

        Dim targetObject As Object = gridResultView(gridRow, 1)

        Dim icc As CompletedRunRecord = TryCast(targetObject, CompletedRunRecord)
        Dim sri As SolverRunInfo = TryCast(targetObject, SolverRunInfo)

        ' The menu appears only for completed run records and SolverRunInfo rows; headers and
        ' other rows cancel it.
        If icc Is Nothing AndAlso sri Is Nothing Then
            args.Cancel = True
            Return
        End If

        With cmsResultPlots.Items
            ' Items are rebuilt on every opening so entries from an earlier row do not carry over.
            ' "View Input" and its separator appear only for SolverRunInfo rows, and rename is
            ' always added last.
            .Clear()

            If sri IsNot Nothing Then
                Dim allData As DRANONO.IterationDataSet = sri.Solver.AllData
                cmsResultItemViewInput.Text = "View Input"

                .Add(cmsResultItemViewInput)
                .Add("-")
            End If

            .Add(cmsItemRenameResultSet)
        End With

    End Sub

    ''' <summary>
    ''' Determines whether the Progress Plots context menu should show at all.
    ''' </summary>
    '''
    Private Sub cmsProgPlots_Opening(sender As Object, args As CancelEventArgs) Handles cmsProgPlots.Opening
        ' If the mouse is over a cell, the determine what to show.
        args.Cancel = False

        Dim gridRow As Integer = gridProgressView.Row
        With gridProgressView.Rows
            If gridRow < .Fixed OrElse gridRow >= .Count Then
                args.Cancel = True
                Return
            End If
        End With

        Dim targetObject As Object = gridProgressView(gridRow, 1)

        Dim irr As InProgressRunRecord = TryCast(targetObject, InProgressRunRecord)

        ' Only in-progress run record rows get this menu, and its only item is "View Input".
        If irr Is Nothing Then
            args.Cancel = True
            Return
        End If

        With cmsProgPlots.Items
            .Clear()
            .Add(cmsProgressItemViewInput)
        End With

    End Sub

    Private Sub cmsItemRenameResultSet_Click(sender As Object, e As EventArgs) Handles cmsItemRenameResultSet.Click
        Dim gridRow As Integer = gridResultView.Row

        With gridResultView.Rows
            If gridRow < .Fixed OrElse gridRow >= .Count Then
                ' The opening handler already filters out invalid rows, so reaching this point
                ' with one is treated as a program error rather than shown to the user.
                Throw New ApplicationError("Entered the Rename item click event with an invalid cell selection.  This should not be possible.")
            End If
        End With

        Dim targetObject As Object = gridResultView(gridRow, 1)

        Dim icc As CompletedRunRecord = TryCast(targetObject, CompletedRunRecord)
        Dim sri As SolverRunInfo = TryCast(targetObject, SolverRunInfo)

        If icc Is Nothing AndAlso sri Is Nothing Then
            Throw New ApplicationError("Entered the Rename item click event with a cell selection that is not of a solver run info or a completed model run record.  This should not be possible.")
        End If

        ' A SolverRunInfo row renames that result set itself; a completed record row renames the
        ' record's view manager.
        Dim entity As Common.Entities.IEntity = sri
        If entity Is Nothing Then
            entity = icc.ViewManager
        End If

        ' The same TextBox is reused on each pass, but its text is reset to the current name every
        ' time the dialog is shown, so rejected input is not kept.
        Dim name As New TextBox
        Dim reasons As LogEntry = LogEntry.NULL_ENTRY

        ' Re-prompts until TestStringID returns the null entry; Cancel leaves the method with the
        ' name unchanged.
        Do
            Using dlg As New Common.GUI.Util.BasicDialog(Of TextBox)("Enter the New Name:", name, True, True)
                dlg.Width = 400
                name.Text = entity.StringID
                name.SelectAll()
                name.TabIndex = 0
                name.Focus()

                If dlg.ShowDialog() <> DialogResult.OK Then
                    Return
                End If

                reasons = entity.TestStringID(name.Text)

                ' The message is shown only if WillShow allows it, but the dialog still reopens
                ' while the name stays invalid.
                If Not reasons.IsNull AndAlso MMInvalidRename.WillShow Then
                    MMInvalidRename.Show(New Log(New LogEntry() {reasons}))
                End If
            End Using
        Loop While Not reasons.IsNull

        ' The name is assigned only after validation passes, and the cell is then invalidated so
        ' the grid redraws it.
        entity.StringID = name.Text
        With gridResultView
            .Invalidate(.Row, .Col)
        End With

    End Sub

    Private Sub cmsResultItemViewInput_Click(sender As Object, e As EventArgs) Handles cmsResultItemViewInput.Click
        If gridResultView.Row >= gridResultView.Rows.Fixed Then
            Dim row As Integer = gridResultView.Row
            ' Only SolverRunInfo rows have input to display; other row types do nothing.
            Dim sri As SolverRunInfo = TryCast(gridResultView(row, 1), SolverRunInfo)

            If sri IsNot Nothing Then
                DisplayInputOf(sri)
            End If
        End If
    End Sub

    Private Sub cmsProgressItemViewInput_Click(sender As Object, e As EventArgs) Handles cmsProgressItemViewInput.Click
        If gridProgressView.Row >= 0 Then
            ' A progress row reaches its input through the record's SolverRunInfo.
            Dim irr As InProgressSOSRunRecord = TryCast(gridProgressView(gridProgressView.Row, 1), InProgressSOSRunRecord)
            If irr IsNot Nothing Then
                Dim sri As SolverRunInfo = irr.SolverRunInfo
                DisplayInputOf(sri)
            End If
        End If
    End Sub

    Private Sub tsbPause_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbPause.Click
        ' Each click flips the current solver between paused and running.
        Dim pause As Boolean = Not CurrentSolver.IsPaused
        CurrentSolver.IsPaused = pause
    End Sub

    Private Sub tsbStop_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles tsbStop.Click
        ' The solver is marked canceled before the stop request is raised.
        CurrentSolver.SetCanceled()
        Me.OnStopRequested()
    End Sub

    Private Sub solver_ChangedRandomSeed(ByVal sender As SOLLENIXInterface, ByVal args As ModifiedValueWithUndoEventArgs(Of UInt32))
        ' When the seed changes during a run, the native PRM is rebuilt from the run's PRM
        ' settings and the new seed; with no current run the change is ignored here.
        If (_currentRunInfo IsNot Nothing) Then
            myPRMEvaler.ResetNativePRM(_currentRunInfo.PRMSettings, args.NewValue)
        End If
    End Sub

#End Region ' Overrides

#Region " Grid Views "

    ''' <summary>
    ''' A checked cell can hold a chart proxy (show or hide its chart), a SolverRunInfo (add to or
    ''' remove from its view manager's selection) or a run record (tracked in _checkedRunRecords).
    ''' </summary>
    Private Sub gridResultView_CellChecked(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridResultView.CellChecked
        With gridResultView
            Dim selected As Boolean = (.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked)

            Dim rval As IProgressChartProxy = TryCast(.Item(e.Row, e.Col), IProgressChartProxy)
            If rval IsNot Nothing Then
                If selected Then
                    ' ShowChart returns the form it shows, which gets the application icon.
                    rval.ShowChart(Me).Icon = My.Resources.Icon
                Else
                    rval.HideChart()
                End If
                Return
            End If

            Dim sri As SolverRunInfo = TryCast(.Item(e.Row, e.Col), SolverRunInfo)
            If sri IsNot Nothing Then
                ' Completed records are searched first and in-progress records only as a fallback.
                Dim irr As RunRecord = FindCompletedRunRecord(sri)
                If irr Is Nothing Then
                    irr = FindInProgressRunRecord(sri)
                End If
                If irr IsNot Nothing Then
                    If selected Then
                        irr.ViewManager.SelectedRunInfos.Add(sri)
                        Return
                    End If
                End If
                ' Reached only when the cell was unchecked, or when checked with no record found,
                ' since a successful add returns early.
                If irr IsNot Nothing Then
                    irr.ViewManager.SelectedRunInfos.Remove(sri)
                End If
            Else
                Dim crr As RunRecord = TryCast(.Item(e.Row, e.Col), RunRecord)
                If crr IsNot Nothing Then
                    If selected Then
                        ' The Contains check keeps a record from being listed twice when it is
                        ' checked again.
                        If Not _checkedRunRecords.Contains(crr) Then
                            _checkedRunRecords.Add(crr)
                        End If
                    Else
                        _checkedRunRecords.Remove(crr)
                    End If
                End If
            End If
        End With

    End Sub

    Private Sub gridProgressView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridProgressView.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            Dim hti As HitTestInfo = gridProgressView.HitTest(e.X, e.Y)

            If hti.Row >= 0 AndAlso hti.Row < gridProgressView.Rows.Count _
                AndAlso hti.Column >= 0 AndAlso hti.Column < gridProgressView.Cols.Count _
            Then
                ' Only chart proxy cells react. An open chart is restored if minimized and brought
                ' forward; otherwise column 1 is checked and the check handler is called directly
                ' to open it.
                Dim p As IProgressChartProxy = TryCast(gridProgressView(hti.Row, hti.Column), IProgressChartProxy)

                If p IsNot Nothing Then
                    If p.ChartForm IsNot Nothing Then
                        With p.ChartForm
                            If .WindowState = FormWindowState.Minimized Then
                                .WindowState = FormWindowState.Normal
                            End If
                            .Activate()
                        End With
                    Else
                        gridProgressView.SetCellCheck(hti.Row, 1, CheckEnum.Checked)
                        gridProgressView_CellChecked(sender, New C1.Win.C1FlexGrid.RowColEventArgs(hti.Row, 1))
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub gridResultView_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridResultView.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            Dim hti As HitTestInfo = gridResultView.HitTest(e.X, e.Y)

            If hti.Row >= 0 AndAlso hti.Row < gridResultView.Rows.Count _
                AndAlso hti.Column >= 0 AndAlso hti.Column < gridResultView.Cols.Count _
            Then
                ' Same behaviour as the progress grid: restore and activate an open chart, or tick
                ' column 1 and run the check handler to open one.
                Dim p As IProgressChartProxy = TryCast(gridResultView(hti.Row, hti.Column), IProgressChartProxy)

                If p IsNot Nothing Then
                    If p.ChartForm IsNot Nothing Then
                        With p.ChartForm
                            If .WindowState = FormWindowState.Minimized Then
                                .WindowState = FormWindowState.Normal
                            End If
                            .Activate()
                        End With
                    Else
                        gridResultView.SetCellCheck(hti.Row, 1, CheckEnum.Checked)
                        gridResultView_CellChecked(sender, New C1.Win.C1FlexGrid.RowColEventArgs(hti.Row, 1))
                    End If
                End If
            End If
        End If
    End Sub

    Protected Sub runRecord_ProxyFormClosed(who As RunRecord, args As ProxyFormDisplayEventArgs)
        ' The grid comes from the run record, so this works for either grid. The state is compared
        ' first so the cell is set only when the closed form left it checked.
        If who.Grid.GetCellCheck(args.GridRow, 1) <> CheckEnum.Unchecked Then
            who.Grid.SetCellCheck(args.GridRow, 1, CheckEnum.Unchecked)
        End If
    End Sub

    Protected Sub runRecord_ProxyFormShown(who As RunRecord, args As ProxyFormDisplayEventArgs)
        ' Mirrors the close handler: a form shown by other means gets its row's check box ticked.
        If who.Grid.GetCellCheck(args.GridRow, 1) <> CheckEnum.Checked Then
            who.Grid.SetCellCheck(args.GridRow, 1, CheckEnum.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Starts dragging the selected result sets when the mouse is pressed inside the selection.
    ''' </summary>
    '''
    Private Sub gridResultView_MouseDown(sender As Object, e As MouseEventArgs) Handles gridResultView.MouseDown
        ' Dragging starts only when the press lands inside the current selection, so a press
        ' elsewhere just moves the selection.
        If e.Button = MouseButtons.Left Then
            Dim selection As CellRange = gridResultView.Selection
            If selection.r1 >= 0 AndAlso selection.r2 >= 0 Then
                Dim hti As HitTestInfo = gridResultView.HitTest(e.Location)
                If selection.Contains(hti.Row, hti.Column) Then
                    Dim dragItems As New Common.Collections.List(Of Pair(Of CompletedRunRecord, SolverRunInfo))(5)

                    ' Each selected row contributes a pair only if it holds a SolverRunInfo and
                    ' belongs to a completed record; header rows are skipped.
                    For rowIndex As Integer = selection.r1 To selection.r2
                        Dim sri As SolverRunInfo = TryCast(gridResultView(rowIndex, 1), SolverRunInfo)
                        Dim crr As CompletedRunRecord = GetCompletedRunRecord(rowIndex)
                        If sri IsNot Nothing AndAlso crr IsNot Nothing Then
                            dragItems.Add(Common.Util.UtilFuncs.MakePair(crr, sri))
                        End If
                    Next rowIndex

                    If dragItems.Count <> 0 Then
                        ' The pairs travel as one SRIDragDropData object and may be copied or
                        ' moved; the drag-over handler decides which applies.
                        gridResultView.DoDragDrop(New SRIDragDropData(dragItems), DragDropEffects.Copy Or DragDropEffects.Move)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub gridResultView_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridResultView.DragDrop
        Dim dragDataType As Type = GetType(SRIDragDropData)
        Dim sriType As Type = GetType(SolverRunInfo)

        ' Two payloads are handled: selections dragged from this grid, and a single SolverRunInfo.
        If e.Data.GetDataPresent(dragDataType) Then
            DropDragDropData(e)
        ElseIf e.Data.GetDataPresent(sriType) Then
            DropSolverRunInfo(e)
        End If
    End Sub

    ''' <summary>
    ''' Adds the dragged result sets to the result set under the mouse, or to a new
    ''' result set if they were dropped below the rows.
    ''' </summary>
    '''
    Private Sub DropDragDropData(e As System.Windows.Forms.DragEventArgs)
        Dim dragData As SRIDragDropData = TryCast(e.Data.GetData(GetType(SRIDragDropData)), SRIDragDropData)
        Dim mouseRow As Integer = gridResultView.MouseRow
        Dim viewManager As ResultViewManager = Nothing
        Dim crr As CompletedRunRecord = Nothing

        ' MouseRow is negative when the drop lands below the rows, which creates a new view
        ' manager. Row 0 is ignored, and any other row adds to that row's record.
        If mouseRow < 0 Then
            viewManager = New ResultViewManager()
            AddCompleteViewMgrHandlers(viewManager)
        ElseIf mouseRow > 0 Then
            crr = GetCompletedRunRecord(mouseRow)
            viewManager = crr.ViewManager
        Else
            Return
        End If

        Dim failures As New Log()

        For Each item As Pair(Of CompletedRunRecord, SolverRunInfo) In dragData.DragItems
            ' Duplicates are logged as warnings and skipped instead of aborting the whole drop.
            If Not viewManager.SolverRunInfos.Contains(item.Second) Then
                Dim countBefore As Integer = viewManager.SolverRunInfos.Count
                viewManager.SolverRunInfos.Add(item.Second)
                ' Moves remove the set from its source only if the add actually grew the target.
                ' Example: a count going from 2 to 3 removes the source copy; a count left at 2
                ' keeps it.
                If e.Effect = DragDropEffects.Move AndAlso countBefore <> viewManager.SolverRunInfos.Count Then
                    item.First.SolverRunInfos.Remove(item.Second)
                End If
            Else
                failures.AddEntry(LogCategories.Warning, "Did not add result set """ & item.Second.StringID & """ to """ & viewManager.StringID & """ because it is already present.", Nothing)
            End If
        Next item

        ' A view manager created for a drop below the rows gets its own completed record, grid
        ' rows and driver registration only after all items are added.
        If mouseRow < 0 Then
            crr = CreateCompletedRunRecord(viewManager)
            _completeRunRecords.Add(crr)
            crr.InsertFormProxies(gridResultView, -1)
            Driver.INSTANCE.ResultViewManagers.Add(viewManager)
            ManageResultViewerButton()
        End If

        ' Warnings are collected and shown once, after every dragged item has been tried.
        If Not failures.IsEmpty Then
            MMAddSRIFailed.Show(failures)
        End If
    End Sub

    Private Sub DropSolverRunInfo(e As System.Windows.Forms.DragEventArgs)
        Dim sri As SolverRunInfo = TryCast(e.Data.GetData(GetType(SolverRunInfo)), SolverRunInfo)
        Dim mouseRow As Integer = gridResultView.MouseRow
        Dim viewManager As ResultViewManager = GetCompletedRunRecord(mouseRow).ViewManager

        ' A single SolverRunInfo is only added, never removed from where it came from, and
        ' duplicates are skipped.
        If Not viewManager.SolverRunInfos.Contains(sri) Then
            viewManager.SolverRunInfos.Add(sri)
        End If
    End Sub

    ''' <summary>
    ''' Allows dropping result sets below the rows or onto another result set.
    ''' </summary>
    '''
    Private Sub gridResultView_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridResultView.DragOver
        Dim mouseRow As Integer = gridResultView.MouseRow
        Dim mouseCol As Integer = gridResultView.MouseCol
        ' Holding Ctrl selects Copy; otherwise the drop is a Move.
        Dim isCopy As Boolean = (Control.ModifierKeys And Keys.Control) <> 0

        ' Below the rows a drop is always accepted, since it creates a new result set.
        If mouseRow < 0 Then
            e.Effect = If(isCopy, DragDropEffects.Copy, DragDropEffects.Move)
            Return
        End If

        ' Fixed header rows never accept a drop.
        If mouseRow < gridResultView.Rows.Fixed Then
            e.Effect = DragDropEffects.None
            Return
        End If

        ' Within the rows only column 1, which holds the row objects, is a target.
        If mouseRow < gridResultView.Rows.Count AndAlso mouseCol <> 1 Then
            e.Effect = DragDropEffects.None
            Return
        End If

        Dim targetObject As Object = gridResultView(mouseRow, 1)
        Dim header As String = TryCast(targetObject, String)

        If header IsNot Nothing Then
            ' Among header rows only the "Result Sets" header accepts a drop; other targets must
            ' be SolverRunInfo rows.
            If header <> "Result Sets" Then
                e.Effect = DragDropEffects.None
                Return
            End If
        ElseIf Not TypeOf targetObject Is SolverRunInfo Then
            e.Effect = DragDropEffects.None
            Return
        End If

        Dim dragDataType As Type = GetType(SRIDragDropData)
        ' Only dragged selections are accepted here.
        If Not e.Data.GetDataPresent(dragDataType) Then
            e.Effect = DragDropEffects.None
            Return
        End If

        Dim crr As CompletedRunRecord = GetCompletedRunRecord(mouseRow)
        If crr Is Nothing Then
            e.Effect = DragDropEffects.None
            Return
        End If

        Dim dragData As SRIDragDropData = DirectCast(e.Data.GetData(dragDataType), SRIDragDropData)
        Dim fromOtherRecord As Boolean = False

        For Each item As Pair(Of CompletedRunRecord, SolverRunInfo) In dragData.DragItems
            ' A drop is allowed only if at least one item comes from a different record. Example:
            ' two sets from record A dropped on a row of A give None; one from record B enables
            ' it.
            If crr IsNot item.First Then
                fromOtherRecord = True
                Exit For
            End If
        Next item

        If Not fromOtherRecord Then
            e.Effect = DragDropEffects.None
            Return
        End If

        e.Effect = If(isCopy, DragDropEffects.Copy, DragDropEffects.Move)
    End Sub

#End Region ' Grid Views

#Region " Expand/Collapse Trees "

    Private Sub tsbCollapseProgPlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCollapseProgPlots.Click
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridProgressView, True)
    End Sub

    Private Sub tsbExpandProgPlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbExpandProgPlots.Click
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridProgressView, True)
    End Sub

    Private Sub tsbExpandResultPlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbExpandResultPlots.Click
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridResultView, True)
    End Sub


    Private Sub tsbCollapseResultPlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbCollapseResultPlots.Click
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridResultView, True)
    End Sub

#End Region ' Expand/Collapse Trees

#Region " Sizing Optimization Runs  "

    Private Sub timerRunTime_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerRunTime.Tick
        ' Each tick refreshes the elapsed-time and evaluation displays.
        UpdateElapsedTime()
        UpdateEvaluations()
    End Sub

#End Region ' Sizing Optimization Runs

#Region " Configuration Mode "

    Private Sub tcMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tcMode.SelectedIndexChanged
        ' Changing mode updates the run button and wizard testing, closes all child windows and
        ' marks the input for a new error check.
        ManageRunButtonTip()
        ManageWizardTesting()
        Me.CloseAllChildWindows(True)
        NeedsErrorCheck = True
    End Sub

    ' Enables testing of the wizard grid that matches the analysis type.
    Private Sub ManageWizardTesting()
        ' Exactly one wizard grid has testing enabled: wgInput for islanded analysis,
        ' wgSizingInput for every other type.
        Dim islandedAnalysis As Boolean = AnalysisType() = Driver.AnalysisTypeEnum.ISLANDED
        wgInput.EnableTesting(True) = islandedAnalysis
        wgSizingInput.EnableTesting(True) = Not islandedAnalysis
    End Sub

    Private Sub ManageRunButtonTip()
        If (AnalysisType() = Driver.AnalysisTypeEnum.ISLANDED) Then
            tsbRun.Text = "Execute Islanded Analysis/Optimization"
            tsbRun.ToolTipText = "Execute Islanded Analysis/Optimization"
        Else
            tsbRun.Text = "Execute Sizing Optimization"
            tsbRun.ToolTipText = "Execute Sizing Optimization"
        End If
    End Sub

    Private ReadOnly Property AnalysisType() As Driver.AnalysisTypeEnum
        Get
            ' A parameter study overrides the tab choice; otherwise the selected tab's Tag holds
            ' the analysis type.
            If Me.IsParamStudyAnalysis Then
                Return Driver.AnalysisTypeEnum.PARAMETER_STUDY
            End If

            Return CType(tcMode.SelectedTab.Tag, Driver.AnalysisTypeEnum)
        End Get
    End Property

#End Region

#Region " Show Apps "

    ''' <summary>
    ''' Shows the reasons in an OK-style log message box and then calls Application.Exit.
    ''' </summary>
    Private Shared Sub KillFromStartup(title As String, reasons As Log)
        Dim mm As New Common.Logging.GUI.LogMessageManager(
                            Common.GUI.Util.GraphicalMessageManager.Style.OK,
                            New Size(500, 250),
                            Nothing,
                            "",
                            "",
                            -1,
                            False,
                            False,
                            title)

        mm.Log = reasons
        mm.Show()

        System.Windows.Forms.Application.Exit()
    End Sub

#End Region ' Show Apps

#Region " Space Sizes "

    Private Sub ClearStoreSpecificationCaches()
        Driver.INSTANCE.ClearStoreSpecificationCaches()
    End Sub

#End Region ' Space Sizes

#Region " Microgrid Menu Item Handles "

    Private Sub cmsItemAddMicrogrid_Click(sender As Object, e As EventArgs) Handles cmsItemAddMicrogrid.Click
        Dim sites As Site = Driver.INSTANCE.Site
        ' The new microgrid's name is generated from the base "Microgrid", starting at 1 and
        ' checked against the site's existing microgrids.
        sites.Microgrids.Add(New Microgrid(sites, Common.Identified.UtilFuncs.GenerateTempName(Of Microgrid)("Microgrid", 1, sites.Microgrids, False, False)))
    End Sub

    Private Sub cmsItemRemoveMicrogrid_Click(sender As Object, e As EventArgs) Handles cmsItemRemoveMicrogrid.Click

    End Sub

    Private Sub cmsItemCopyMicrogrid_Click(sender As Object, e As EventArgs) Handles cmsItemCopyMicrogrid.Click

    End Sub

    Private Sub cmsItemPasteMicrogrid_Click(sender As Object, e As EventArgs) Handles cmsItemPasteMicrogrid.Click

    End Sub

    Private Sub cmsItemDuplicateMicrogrid_Click(sender As Object, e As EventArgs) Handles cmsItemDuplicateMicrogrid.Click

    End Sub

#End Region ' Microgrid Menu Item Handles

#Region " Status Bar Click Handlers"

    Private Sub sslSpaceSize_DoubleClick(sender As Object, e As EventArgs) Handles sslSpaceSize.DoubleClick, sslSpaceSizeDat.DoubleClick
        ' Double-clicking either space-size label only sets a flag; the label update itself
        ' happens where that flag is read.
        NeedsSpaceSizeLabelUpdate = True
    End Sub

#End Region

End Class
