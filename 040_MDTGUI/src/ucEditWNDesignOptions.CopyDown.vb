' Handles pipe-cell editing and the copy-down context menus for the element grids of the design
' option selected in gridDesOpts. When a pipe cell is about to be edited, gridPipes_BeforeEdit
' loads the bound pipe and the selected design option into the spec and node editors. When a
' drop-down closes, its handler writes the node choice back to the pipe where needed, then
' re-reads the cell's text through gridPipes_GetUnboundValue so the combo shows what the grid
' shows. Each grid's Opening handler decides whether its menu may appear. Each copy-down Click
' handler then copies the cursor row's values, in the selected columns, to every later item in the
' design option's list, passing all writes of one click through one UndoPack.
#Region " Imports "

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

#End Region

Partial Public Class ucEditWNDesignOptions
    Inherits MDTUserControl

#Region " Fields "

#End Region ' Fields

#Region " Private Event Handlers "

#Region " Pipe Programmatic Cell Editing "

    ''' <summary>
    ''' Prepares the custom editors before a pipe cell enters edit mode, or cancels the edit when
    ''' the row has no pipe behind it. The editors are set up here so their values are current
    ''' before the drop-down opens.
    ''' </summary>
    Private Sub gridPipes_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridPipes.BeforeEdit

        ' The fail-mode and fragility-curve helpers are tried first. When either returns True it
        ' has handled the cell, and nothing below runs for it.
        If Me.fmGrid_BeforeEdit_For_FailModes(sender, e) Then Return
        If Me.fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Return

        ' Column indexes are looked up by name on each call, so the comparisons below still match
        ' if the grid's columns are reordered.
        Dim specCol As Integer = gridPipes.Cols("SpecificationsCol").Index
        Dim fmCol As Integer = gridPipes.Cols("FailModes").Index
        Dim firstNodeCol As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridPipes.Cols("SecondNodeCol").Index
        Dim baselinePipeSpecCol As Integer = gridPipes.Cols("BaselineSpecCol").Index

        Dim pipeFragColumn As Integer = gridPipes.Cols("FragCurves").Index

        Dim pipe As WaterPipe = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPipe)(Me.gridPipes, e.Row)
        ' A row with no bound WaterPipe cannot supply the editors with a pipe. Edits in the six
        ' editor-driven columns are cancelled on such a row, while other columns still go into
        ' edit mode.
        If pipe Is Nothing Then

            e.Cancel = (e.Col = specCol OrElse
                        e.Col = baselinePipeSpecCol OrElse
                        e.Col = fmCol OrElse
                        e.Col = firstNodeCol OrElse
                        e.Col = secondNodeCol OrElse
                        e.Col = pipeFragColumn)
            Return
        End If
        ' Read once here and used only by the two node branches below.
        Dim designOption As WaterNetworkDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)

        ' Both spec columns share _pSpecEditor. The two branches differ only in the
        ' SelectBaselineSpec flag they set.
        If specCol = e.Col Then
            Me._pSpecEditor.WaterPipe = pipe
            Me._pSpecEditor.SelectBaselineSpec = False
        ElseIf baselinePipeSpecCol = e.Col Then
            Me._pSpecEditor.WaterPipe = pipe
            Me._pSpecEditor.SelectBaselineSpec = True
        ElseIf firstNodeCol = e.Col Then
            ' The node editor's selection starts with the pipe's current first node, or starts
            ' empty when the pipe has none. The design option from gridDesOpts is passed as the
            ' editor's only included option.
            Dim currentItems As New Common.Collections.List(Of IWaterNode)(1)
            If pipe IsNot Nothing AndAlso pipe.HasFirstNode Then currentItems.Add(pipe.FirstNode)
            Me._pipeNodeEditor.SetIncludeValues(True, True, True, True, True)
            Dim optionList As New Common.Collections.List(Of WaterNetworkDesignOption)(1)
            optionList.Add(designOption)
            Me._pipeNodeEditor.IncludedDesignOptions = optionList
            Me._pipeNodeEditor.Selections = currentItems
        ElseIf secondNodeCol = e.Col Then
            Dim currentItems As New Common.Collections.List(Of IWaterNode)(1)
            If pipe IsNot Nothing AndAlso pipe.HasSecondNode Then currentItems.Add(pipe.SecondNode)
            Me._pipeNodeEditor.SetIncludeValues(True, True, True, True, True)
            Dim optionList As New Common.Collections.List(Of WaterNetworkDesignOption)(1)
            optionList.Add(designOption)
            Me._pipeNodeEditor.IncludedDesignOptions = optionList
            Me._pipeNodeEditor.Selections = currentItems
        End If

    End Sub

    ''' <summary>
    ''' After the spec drop-down closes on either spec column, sets the combo's value from the
    ''' grid's own unbound value for the current cell.
    ''' </summary>
    Private Sub cddcPipeSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcPipeSpecs.DropDownClosed
        Dim currRow As Integer = Me.gridPipes.Row
        Dim currCol As Integer = Me.gridPipes.Col
        Dim pipeSpecCol As Integer = Me.gridPipes.Cols("SpecificationsCol").Index
        Dim baselinePipeSpecCol As Integer = Me.gridPipes.Cols("BaselineSpecCol").Index
        If currCol = pipeSpecCol OrElse currCol = baselinePipeSpecCol Then
            ' A fresh args object for the current row and column is run through
            ' gridPipes_GetUnboundValue, which fills args.Value. The combo therefore gets exactly
            ' the value the grid computes for that cell.
            Dim args As UnboundValueEventArgs = New UnboundValueEventArgs(currRow, currCol, Nothing)
            Me.gridPipes_GetUnboundValue(Me.gridPipes, args)
            Me.cddcPipeSpecs.Value = args.Value

        End If
    End Sub

    ''' <summary>
    ''' After the node drop-down closes on a node column, stores the editor's choice on the bound
    ''' pipe and refreshes the display. Nothing happens on other columns or on rows without a pipe.
    ''' </summary>
    Private Sub cddcPipeNodes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcPipeNodes.DropDownClosed
        Dim firstNodeCol As Integer = Me.gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = Me.gridPipes.Cols("SecondNodeCol").Index
        Dim currRow As Integer = Me.gridPipes.Row
        Dim currCol As Integer = Me.gridPipes.Col

        If currCol = firstNodeCol OrElse currCol = secondNodeCol Then
            Dim p As WaterPipe = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPipe)(Me.gridPipes, currRow)
            If p IsNot Nothing Then
                ' Only the first selection is used. With an empty selection, FirstOrDefault yields
                ' Nothing and that end of the pipe is cleared.
                If currCol = firstNodeCol Then
                    p.FirstNode = Me._pipeNodeEditor.Selections.FirstOrDefault()
                ElseIf currCol = secondNodeCol Then
                    p.SecondNode = Me._pipeNodeEditor.Selections.FirstOrDefault()
                End If
                ' The text is read back after the write so the combo shows the newly assigned
                ' node.
                Dim args As UnboundValueEventArgs = New UnboundValueEventArgs(currRow, currCol, Nothing)
                Me.gridPipes_GetUnboundValue(Me.gridPipes, args)
                ' Text is set only while the combo is still visible. A Nothing value becomes an
                ' empty string.
                If Me.cddcPipeNodes.Visible Then Me.cddcPipeNodes.Text = If(args.Value Is Nothing, String.Empty, args.Value.ToString())
                ' The node is set on the bound object rather than through a grid cell, so the row
                ' is invalidated to repaint its cells.
                Me.gridPipes.Rows(currRow).Invalidate()
            End If
        End If
    End Sub

#End Region ' Pipe Programmatic Cell Editing

#Region " ContextMenu Items "

    ''' <summary>
    ''' Copies the cursor row's BaseHead and Notes, for each column the selection spans, to every
    ''' reservoir after it in designOption.Reservoirs. The source is gridReservoirs.Row alone, not
    ''' every selected row. Example: with five reservoirs and the source at index 1, j runs 2 to 4
    ''' and three reservoirs change. When the source is last, the loops run zero times.
    ''' </summary>
    Private Sub cmsItemCopyDownReservoirs_Click(sender As Object, e As System.EventArgs) Handles cmsItemCopyDownReservoirs.Click
        Dim selectionRange As CellRange = Me.gridReservoirs.Selection
        Dim colBaseHead As Integer = Me.gridReservoirs.Cols("BaseHead").Index
        Dim colNotes As Integer = Me.gridReservoirs.Cols("Notes").Index
        Dim selReservoir As WaterReservoir = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterReservoir)(Me.gridReservoirs, Me.gridReservoirs.Row)
        Dim designOption As WaterNetworkDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        ' "Below" comes from the item's position in the design option's list, not from the grid
        ' row number.
        Dim reservoirIndex As Integer = designOption.Reservoirs.IndexOf(selReservoir)

        ' One UndoPack, labelled with the source's type and ID, is passed to every setter call
        ' made by this click.
        Dim undoPack As Common.Undoing.UndoPack = New Common.Undoing.UndoPack("Copy all selected items from " & selReservoir.GetTypeAndIDString() & " down to all reservoirs below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        ' A column counts as selected when it lies in the inclusive span c1..c2. For example, a
        ' selection over columns 2 to 4 includes a column at index 3 but not one at 5.
        If selectionRange.c1 <= colBaseHead AndAlso selectionRange.c2 >= colBaseHead Then
            For j As Integer = reservoirIndex + 1 To designOption.Reservoirs.Count - 1
                designOption.Reservoirs.Item(j).BaseHead(undoPack) = selReservoir.BaseHead
            Next
        End If

        If selectionRange.c1 <= colNotes AndAlso selectionRange.c2 >= colNotes Then
            For j As Integer = reservoirIndex + 1 To designOption.Reservoirs.Count - 1
                designOption.Reservoirs.Item(j).Notes(undoPack) = selReservoir.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same copy-down as for reservoirs, over EmitterCoefficient, Notes and Elevation of the
    ''' junctions after the source in designOption.Junctions.
    ''' </summary>
    Private Sub cmsItemCopyDownJunctions_Click(sender As Object, e As System.EventArgs) Handles cmsItemCopyDownJunctions.Click
        Dim selectionRange As CellRange = Me.gridJunctions.Selection
        Dim colNotes As Integer = Me.gridJunctions.Cols("Notes").Index
        Dim colElevation As Integer = Me.gridJunctions.Cols("Elevation").Index
        Dim colEmitter As Integer = Me.gridJunctions.Cols("EmitterCoefficient").Index
        Dim selJunction As WaterJunction = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterJunction)(Me.gridJunctions, Me.gridJunctions.Row)
        Dim designOption As WaterNetworkDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        Dim junctionIndex As Integer = designOption.Junctions.IndexOf(selJunction)

        ' All three column blocks below share this pack, so a selection over several columns
        ' gathers every write in the same pack.
        Dim undoPack As Common.Undoing.UndoPack = New Common.Undoing.UndoPack("Copy all selected items from " & selJunction.GetTypeAndIDString() & " down to all junctions below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        ' Emitter
        If selectionRange.c1 <= colEmitter AndAlso selectionRange.c2 >= colEmitter Then
            For j As Integer = junctionIndex + 1 To designOption.Junctions.Count - 1
                designOption.Junctions.Item(j).EmitterCoefficient(undoPack) = selJunction.EmitterCoefficient
            Next
        End If

        ' Notes
        If selectionRange.c1 <= colNotes AndAlso selectionRange.c2 >= colNotes Then
            For j As Integer = junctionIndex + 1 To designOption.Junctions.Count - 1
                designOption.Junctions.Item(j).Notes(undoPack) = selJunction.Notes
            Next
        End If

        ' Elevation
        If selectionRange.c1 <= colElevation AndAlso selectionRange.c2 >= colElevation Then
            For j As Integer = junctionIndex + 1 To designOption.Junctions.Count - 1
                designOption.Junctions.Item(j).Elevation(undoPack) = selJunction.Elevation
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies the cursor tank's values to every later tank in designOption.Tanks. Spec, baseline
    ''' spec, failure modes and fragility curves go through the shared UtilFuncs helpers, which get
    ''' the list, the source index and the undo pack. Elevation, InitialLevel and Notes are assigned
    ''' here, one tank at a time.
    ''' </summary>
    Private Sub cmsItemCopyDownTanks_Click(sender As Object, e As System.EventArgs) Handles cmsItemCopyDownTanks.Click
        Dim selectionRange As CellRange = Me.gridTanks.Selection
        Dim tankSpecCol As Integer = Me.gridTanks.Cols("SpecificationsCol").Index
        Dim baseTankSpecCol As Integer = Me.gridTanks.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = Me.gridTanks.Cols("FailModes").Index
        Dim fmNotesCol As Integer = Me.gridTanks.Cols("Notes").Index
        Dim fmElevationCol As Integer = Me.gridTanks.Cols("Elevation").Index
        Dim fmInitLevelCol As Integer = Me.gridTanks.Cols("InitialLevel").Index
        ' Despite its name, pumpFragColumn holds the FragCurves column index of the tank grid.
        Dim pumpFragColumn As Integer = gridTanks.Cols("FragCurves").Index

        Dim selTank As WaterStorageTank = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterStorageTank)(Me.gridTanks, Me.gridTanks.Row)
        Dim designOption As WaterNetworkDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        Dim tankIndex As Integer = designOption.Tanks.IndexOf(selTank)

        Dim undoPack As Common.Undoing.UndoPack = New Common.Undoing.UndoPack("Copy all selected items from " & selTank.GetTypeAndIDString() & " down to all tanks below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        ' Each column block is tested on its own, so a selection over several columns runs several
        ' blocks against the same list and pack.
        If selectionRange.c1 <= tankSpecCol AndAlso selectionRange.c2 >= tankSpecCol Then
            UtilFuncs.CopySpecsDown(Of WaterStorageTankSpec, WaterStorageTank)(designOption.Tanks, tankIndex, True, undoPack)
        End If

        If selectionRange.c1 <= baseTankSpecCol AndAlso selectionRange.c2 >= baseTankSpecCol Then
            UtilFuncs.CopyBaselineSpecDown(Of WaterStorageTankSpec, WaterStorageTank)(designOption.Tanks, tankIndex, undoPack)
        End If

        If selectionRange.c1 <= fmCol AndAlso selectionRange.c2 >= fmCol Then
            UtilFuncs.CopyFailureModesDown(Of WaterStorageTank)(designOption.Tanks, tankIndex, True, undoPack)
        End If

        If selectionRange.c1 <= pumpFragColumn AndAlso selectionRange.c2 >= pumpFragColumn Then
            UtilFuncs.CopyFragilityCurvesDown(Of WaterStorageTank)(designOption.Tanks, tankIndex, True, undoPack)
        End If

        ' Direct assignments start at tankIndex + 1 so the source tank itself is never written.
        If selectionRange.c1 <= fmElevationCol AndAlso selectionRange.c2 >= fmElevationCol Then
            For j As Integer = tankIndex + 1 To designOption.Tanks.Count - 1
                designOption.Tanks.Item(j).Elevation(undoPack) = selTank.Elevation
            Next
        End If

        If selectionRange.c1 <= fmInitLevelCol AndAlso selectionRange.c2 >= fmInitLevelCol Then
            For j As Integer = tankIndex + 1 To designOption.Tanks.Count - 1
                designOption.Tanks.Item(j).InitialLevel(undoPack) = selTank.InitialLevel
            Next
        End If

        If selectionRange.c1 <= fmNotesCol AndAlso selectionRange.c2 >= fmNotesCol Then
            For j As Integer = tankIndex + 1 To designOption.Tanks.Count - 1
                designOption.Tanks.Item(j).Notes(undoPack) = selTank.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as the tank handler for the cursor valve and later valves in
    ''' designOption.Valves. The helpers handle specs, failure modes and fragility curves, and
    ''' Elevation and Notes are set directly.
    ''' </summary>
    Private Sub cmsItemCopyDownValves_Click(sender As Object, e As System.EventArgs) Handles cmsItemCopyDownValves.Click
        Dim selectionRange As CellRange = Me.gridValves.Selection
        Dim valveSpecCol As Integer = Me.gridValves.Cols("SpecificationsCol").Index
        Dim baseValveSpecCol As Integer = Me.gridValves.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = Me.gridValves.Cols("FailModes").Index
        Dim notesColumn As Integer = Me.gridValves.Cols("Notes").Index
        Dim elevationColumn As Integer = Me.gridValves.Cols("Elevation").Index
        Dim fragColumn As Integer = Me.gridValves.Cols("FragCurves").Index

        Dim selValve As WaterValve = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterValve)(Me.gridValves, Me.gridValves.Row)
        Dim designOption As WaterNetworkDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        ' The valve's index in the list is the start point for both the helpers and the loops
        ' below.
        Dim valveIndex As Integer = designOption.Valves.IndexOf(selValve)

        Dim undoPack As Common.Undoing.UndoPack = New Common.Undoing.UndoPack("Copy all selected items from " & selValve.GetTypeAndIDString() & " down to all valves below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selectionRange.c1 <= valveSpecCol AndAlso selectionRange.c2 >= valveSpecCol Then
            UtilFuncs.CopySpecsDown(Of WaterValveSpec, WaterValve)(designOption.Valves, valveIndex, True, undoPack)
        End If

        If selectionRange.c1 <= baseValveSpecCol AndAlso selectionRange.c2 >= baseValveSpecCol Then
            UtilFuncs.CopyBaselineSpecDown(Of WaterValveSpec, WaterValve)(designOption.Valves, valveIndex, undoPack)
        End If

        If selectionRange.c1 <= fmCol AndAlso selectionRange.c2 >= fmCol Then
            UtilFuncs.CopyFailureModesDown(Of WaterValve)(designOption.Valves, valveIndex, True, undoPack)
        End If

        If selectionRange.c1 <= fragColumn AndAlso selectionRange.c2 >= fragColumn Then
            UtilFuncs.CopyFragilityCurvesDown(Of WaterValve)(designOption.Valves, valveIndex, True, undoPack)
        End If

        If selectionRange.c1 <= elevationColumn AndAlso selectionRange.c2 >= elevationColumn Then
            For j As Integer = valveIndex + 1 To designOption.Valves.Count - 1
                designOption.Valves.Item(j).Elevation(undoPack) = selValve.Elevation
            Next
        End If

        If selectionRange.c1 <= notesColumn AndAlso selectionRange.c2 >= notesColumn Then
            For j As Integer = valveIndex + 1 To designOption.Valves.Count - 1
                designOption.Valves.Item(j).Notes(undoPack) = selValve.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies the cursor pipe's values to every later pipe in designOption.Pipes. The UtilFuncs
    ''' helpers copy specs, failure modes and fragility curves. Length, InitialStatus, both end
    ''' nodes and Notes are set directly through each setter that takes the undo pack.
    ''' </summary>
    Private Sub cmsItemCopyDownPipes_Click(sender As Object, e As System.EventArgs) Handles cmsItemCopyDownPipes.Click
        Dim selectionRange As CellRange = Me.gridPipes.Selection
        Dim pipeSpecCol As Integer = Me.gridPipes.Cols("SpecificationsCol").Index
        Dim basePipeSpecCol As Integer = Me.gridPipes.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = Me.gridPipes.Cols("FailModes").Index
        Dim notesColumn As Integer = Me.gridPipes.Cols("Notes").Index
        Dim lengthColumn As Integer = Me.gridPipes.Cols("Length").Index
        Dim initStatusColumn As Integer = Me.gridPipes.Cols("InitialStatus").Index
        Dim fragColumn As Integer = Me.gridPipes.Cols("FragCurves").Index
        Dim startIdColumn As Integer = Me.gridPipes.Cols("FirstNodeCol").Index
        Dim endIdColumn As Integer = Me.gridPipes.Cols("SecondNodeCol").Index

        Dim selPipe As WaterPipe = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPipe)(Me.gridPipes, Me.gridPipes.Row)
        Dim designOption As WaterNetworkDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        ' Both the helper calls and the loops start below this index.
        Dim pipeIndex As Integer = designOption.Pipes.IndexOf(selPipe)

        Dim undoPack As Common.Undoing.UndoPack = New Common.Undoing.UndoPack("Copy all selected items from " & selPipe.GetTypeAndIDString() & " down to all pipes below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selectionRange.c1 <= pipeSpecCol AndAlso selectionRange.c2 >= pipeSpecCol Then
            UtilFuncs.CopySpecsDown(Of WaterPipeSpec, WaterPipe)(designOption.Pipes, pipeIndex, True, undoPack)
        End If

        If selectionRange.c1 <= basePipeSpecCol AndAlso selectionRange.c2 >= basePipeSpecCol Then
            UtilFuncs.CopyBaselineSpecDown(Of WaterPipeSpec, WaterPipe)(designOption.Pipes, pipeIndex, undoPack)
        End If

        If selectionRange.c1 <= fmCol AndAlso selectionRange.c2 >= fmCol Then
            UtilFuncs.CopyFailureModesDown(Of WaterPipe)(designOption.Pipes, pipeIndex, True, undoPack)
        End If

        If selectionRange.c1 <= fragColumn AndAlso selectionRange.c2 >= fragColumn Then
            UtilFuncs.CopyFragilityCurvesDown(Of WaterPipe)(designOption.Pipes, pipeIndex, True, undoPack)
        End If

        If selectionRange.c1 <= lengthColumn AndAlso selectionRange.c2 >= lengthColumn Then
            For j As Integer = pipeIndex + 1 To designOption.Pipes.Count - 1
                designOption.Pipes.Item(j).Length(undoPack) = selPipe.Length
            Next
        End If

        If selectionRange.c1 <= initStatusColumn AndAlso selectionRange.c2 >= initStatusColumn Then
            For j As Integer = pipeIndex + 1 To designOption.Pipes.Count - 1
                designOption.Pipes.Item(j).InitialStatus(undoPack) = selPipe.InitialStatus
            Next
        End If

        ' Start and end nodes are separate columns, so a selection over only one of them changes
        ' only that end. When a node column is copied, every pipe below gets the source's node at
        ' that end.
        If selectionRange.c1 <= startIdColumn AndAlso selectionRange.c2 >= startIdColumn Then
            For j As Integer = pipeIndex + 1 To designOption.Pipes.Count - 1
                designOption.Pipes.Item(j).FirstNode(undoPack) = selPipe.FirstNode
            Next
        End If

        If selectionRange.c1 <= endIdColumn AndAlso selectionRange.c2 >= endIdColumn Then
            For j As Integer = pipeIndex + 1 To designOption.Pipes.Count - 1
                designOption.Pipes.Item(j).SecondNode(undoPack) = selPipe.SecondNode
            Next
        End If

        If selectionRange.c1 <= notesColumn AndAlso selectionRange.c2 >= notesColumn Then
            For j As Integer = pipeIndex + 1 To designOption.Pipes.Count - 1
                designOption.Pipes.Item(j).Notes(undoPack) = selPipe.Notes
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same pattern for the cursor pump and later pumps in designOption.Pumps. The helpers cover
    ''' specs, failure modes and fragility curves, and Elevation, InitialStatus and Notes are set
    ''' directly.
    ''' </summary>
    Private Sub cmsItemCopyDownPumps_Click(sender As Object, e As System.EventArgs) Handles cmsItemCopyDownPumps.Click
        Dim selectionRange As CellRange = Me.gridPumps.Selection
        Dim pumpSpecCol As Integer = Me.gridPumps.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = Me.gridPumps.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = Me.gridPumps.Cols("FailModes").Index
        Dim notesColumn As Integer = Me.gridPumps.Cols("Notes").Index
        Dim fragColumn As Integer = Me.gridPumps.Cols("FragCurves").Index
        Dim elevationColumn As Integer = gridPumps.Cols("Elevation").Index
        Dim pStatusColumn As Integer = Me.gridPumps.Cols("InitialStatus").Index

        Dim selPump As WaterPump = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPump)(Me.gridPumps, Me.gridPumps.Row)
        Dim designOption As WaterNetworkDesignOption = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        Dim pumpIndex As Integer = designOption.Pumps.IndexOf(selPump)

        ' As in the other handlers, this one pack goes to every helper and setter call in the
        ' click.
        Dim undoPack As Common.Undoing.UndoPack = New Common.Undoing.UndoPack("Copy all selected items from " & selPump.GetTypeAndIDString() & " down to all pumps below.", Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)

        If selectionRange.c1 <= pumpSpecCol AndAlso selectionRange.c2 >= pumpSpecCol Then
            UtilFuncs.CopySpecsDown(Of WaterPumpSpec, WaterPump)(designOption.Pumps, pumpIndex, True, undoPack)
        End If

        If selectionRange.c1 <= baseSpecCol AndAlso selectionRange.c2 >= baseSpecCol Then
            UtilFuncs.CopyBaselineSpecDown(Of WaterPumpSpec, WaterPump)(designOption.Pumps, pumpIndex, undoPack)
        End If

        If selectionRange.c1 <= fmCol AndAlso selectionRange.c2 >= fmCol Then
            UtilFuncs.CopyFailureModesDown(Of WaterPump)(designOption.Pumps, pumpIndex, True, undoPack)
        End If

        If selectionRange.c1 <= fragColumn AndAlso selectionRange.c2 >= fragColumn Then
            UtilFuncs.CopyFragilityCurvesDown(Of WaterPump)(designOption.Pumps, pumpIndex, True, undoPack)
        End If

        If selectionRange.c1 <= elevationColumn AndAlso selectionRange.c2 >= elevationColumn Then
            For j As Integer = pumpIndex + 1 To designOption.Pumps.Count - 1
                designOption.Pumps.Item(j).Elevation(undoPack) = selPump.Elevation
            Next
        End If

        If selectionRange.c1 <= pStatusColumn AndAlso selectionRange.c2 >= pStatusColumn Then
            For j As Integer = pumpIndex + 1 To designOption.Pumps.Count - 1
                designOption.Pumps.Item(j).InitialStatus(undoPack) = selPump.InitialStatus
            Next
        End If

        If selectionRange.c1 <= notesColumn AndAlso selectionRange.c2 >= notesColumn Then
            For j As Integer = pumpIndex + 1 To designOption.Pumps.Count - 1
                designOption.Pumps.Item(j).Notes(undoPack) = selPump.Notes
            Next
        End If

    End Sub

#End Region ' ContextMenu Items

#Region " ContextMenu Opening "

    ''' <summary>
    ''' Opens the menu only when UtilFuncs.CheckShouldCopyDown allows it for this grid and the
    ''' selection ends to the right of the StringID column. The check uses only c2, so a selection
    ''' that starts at or before StringID but extends past it still opens the menu. With StringID at
    ''' 1, c1=1 and c2=3 pass, while c1=0 and c2=1 are cancelled.
    ''' </summary>
    Private Sub cmsPipes_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPipes.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridPipes)

        'Make sure that the selection does not include the ID column
        If Not e.Cancel Then
            If gridPipes.Selection.c2 <= gridPipes.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Same two checks as cmsPipes_Opening, applied to gridPumps.
    ''' </summary>
    Private Sub cmsPumps_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPumps.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridPumps)

        'Make sure that the selection does not include the ID column
        If Not e.Cancel Then
            If gridPumps.Selection.c2 <= gridPumps.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Same two checks as cmsPipes_Opening, applied to gridValves.
    ''' </summary>
    Private Sub cmsValves_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsValves.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridValves)

        'Make sure that the selection does not include the ID column
        If Not e.Cancel Then
            If gridValves.Selection.c2 <= gridValves.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Same two checks as cmsPipes_Opening, applied to gridTanks.
    ''' </summary>
    Private Sub cmsTanks_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsTanks.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridTanks)

        'Make sure that the selection does not include the ID column
        If Not e.Cancel Then
            If gridTanks.Selection.c2 <= gridTanks.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Same two checks as cmsPipes_Opening, applied to gridJunctions.
    ''' </summary>
    Private Sub cmsJunctions_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsJunctions.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridJunctions)

        'Make sure that the selection does not include the ID column
        If Not e.Cancel Then
            If gridJunctions.Selection.c2 <= gridJunctions.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Same two checks as cmsPipes_Opening, applied to gridReservoirs.
    ''' </summary>
    Private Sub cmsReservoirs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsReservoirs.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridReservoirs)

        'Make sure that the selection does not include the ID column
        If Not e.Cancel Then
            If gridReservoirs.Selection.c2 <= gridReservoirs.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

#End Region ' ContextMenu Opening

#End Region ' Private Event Handlers

End Class
