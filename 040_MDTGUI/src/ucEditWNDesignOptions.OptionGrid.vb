' Manages the design-option grid and the six detail grids (pipes, pumps, valves, tanks, junctions,
' reservoirs) that show the contents of the selected option. A selection change in the option grid
' rebinds every detail grid to that option's collection, or to an empty placeholder list, and
' enables the detail grids only while an option is selected. Edits made in modal dialogs record
' into a private undo stack while this control's UndoStack is disabled, and that private stack is
' then merged back. Network list events push their undo packs onto UndoStack and set
' NeedsErrorCheck. UpdateRowErrorIndicators gathers the row errors of all grids into one log.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Identified
Imports Common.Util
Imports Common.Events
Imports C1Common.FlexGrid
Imports Common.Undoing

Partial Public Class ucEditWNDesignOptions
    Inherits MDTUserControl

#Region " Events "

    ''' <summary>
    ''' Runs for a button hosted in an option row. The button's Tag holds a HostedControlManager
    ''' that supplies the row index, which is used to find the bound design option whose
    ''' realizations are edited.
    ''' </summary>
    Private Sub btnViewRealization_Click(sender As Object, args As EventArgs)
        Dim btn As Button = TryCast(sender, Button)
        If btn IsNot Nothing Then
            Dim mgr As HostedControlManager(Of Button) = TryCast(btn.Tag, HostedControlManager(Of Button))
            If mgr IsNot Nothing Then
                Dim [option] As WaterNetworkDesignOption = GetBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts, mgr.RowIndex)
                ' The dialog gets a child SubformUtilities built around a fresh undo stack, while
                ' sharing this control's change saver, change detector and UI configuration, so
                ' its edits can be merged as one unit afterwards.
                Dim myUndos As New Common.Undoing.UndoStack
                Dim myUtils As New SubformUtilities(myUndos, Me.SubformUtilities.ChangeSaver,
                                                 Me.SubformUtilities.ChangeDetector,
                                                 Nothing, SubformUtilities.UIConfiguration)
                ' Realization handlers are detached and error-only handlers attached before the
                ' editor is constructed. Any taboo-realization change raised while the form
                ' initialises then only triggers an error check, and the usual realization
                ' handlers are restored once construction is done.
                RemoveRealizationHandlers([option])

                AddHandler [option].AddedTabooRealization, AddressOf entity_ChangedProp_ForErrors
                AddHandler [option].RemovedTabooRealization, AddressOf entity_ChangedProp_ForErrors

                Using realizationEditor As New frmWaterDesOptRealizations([option], Nothing, myUtils)
                    ' The main stack is disabled for the dialog session so edits are not pushed
                    ' onto it directly. The Finally block restores the previous state even if
                    ' ShowDialog throws.
                    Dim preUndoEn As Boolean = UndoStack.Enabled
                    UndoStack.Enabled = False
                    RemoveHandler [option].AddedTabooRealization, AddressOf entity_ChangedProp_ForErrors
                    RemoveHandler [option].RemovedTabooRealization, AddressOf entity_ChangedProp_ForErrors
                    AddRealizationHandlers([option])
                    Try
                        realizationEditor.ShowDialog()
                    Finally
                        UndoStack.Enabled = preUndoEn
                    End Try
                    ' The error check is requested whatever the dialog result was.
                    NeedsErrorCheck = True
                End Using

                ' Redos are dropped before the merge, and the merge happens whatever the dialog
                ' result was, unlike the junction and reservoir editors further down, which merge
                ' only on OK.
                myUndos.ClearRedos()
                UndoStack.Merge(myUndos)
                ' Only the EnumeratedSize cell of the edited row is repainted, so it redraws with
                ' the option's current value.
                Dim colI As Integer = gridDesOpts.Cols("EnumeratedSize").Index
                gridDesOpts.Invalidate(mgr.RowIndex, colI)
            End If
        End If
    End Sub

    Private Sub RebindPipeGrid()
        RebindGrid(gridPipes, EMPTY_PIPE_SRC, Function(wdo) wdo.Pipes)
    End Sub

    Private Sub RebindValveGrid()
        RebindGrid(gridValves, EMPTY_VALVE_SRC, Function(wdo) wdo.Valves)
    End Sub

    Private Sub RebindPumpGrid()
        RebindGrid(gridPumps, EMPTY_PUMP_SRC, Function(wdo) wdo.Pumps)
    End Sub

    Private Sub RebindTankGrid()
        RebindGrid(gridTanks, EMPTY_TANK_SRC, Function(wdo) wdo.Tanks)
    End Sub

    Private Sub RebindReservoirGrid()
        RebindGrid(gridReservoirs, EMPTY_RESERVOIR_SRC, Function(wdo) wdo.Reservoirs)
    End Sub

    Private Sub RebindJunctionGrid()
        RebindGrid(gridJunctions, EMPTY_JUNCTION_SRC, Function(wdo) wdo.Junctions)
    End Sub

    ''' <summary>
    ''' Chooses the selected option's collection through srcFunc, or the supplied empty list when no
    ''' option row is selected. Binding is then delegated to the shared helper together with the
    ''' empty list and the sort handler.
    ''' </summary>
    Private Sub RebindGrid(Of EntT As IUniquelyIdentified)(ByVal grid As C1FlexGrid, ByVal emptyList As UIDObservableKeyedBindingList(Of EntT), ByVal srcFunc As Func(Of WaterNetworkDesignOption, Common.Collections.IList(Of EntT)))
        Dim selWdo As WaterNetworkDesignOption = GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        Dim dataList As Common.Collections.IList(Of EntT) = emptyList
        If selWdo IsNot Nothing Then
            dataList = srcFunc(selWdo)
        End If
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of EntT)(grid, dataList, emptyList, AddressOf list_SortApplied)
    End Sub

    ''' <summary>
    ''' A newly added option row is treated like a selection change, so the detail grids follow it.
    ''' </summary>
    Private Sub gridDesOpts_AfterAddRow(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridDesOpts.AfterAddRow
        gridDesOpts_SelChange(sender, e)
    End Sub

    Private Sub gridDesOpts_SelChange(ByVal sender As Object, ByVal e As EventArgs) Handles gridDesOpts.SelChange
        RebindPipeGrid()
        RebindPumpGrid()
        RebindValveGrid()
        RebindTankGrid()
        RebindJunctionGrid()
        RebindReservoirGrid()
        ' All six detail grids are enabled only when a bound option is selected, so nothing can be
        ' typed into the empty placeholder lists.
        Dim newEn As Boolean = (GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts) IsNot Nothing)
        gridPipes.Enabled = newEn
        gridPumps.Enabled = newEn
        gridValves.Enabled = newEn
        gridJunctions.Enabled = newEn
        gridTanks.Enabled = newEn
        gridReservoirs.Enabled = newEn
        NeedsErrorCheck = True
    End Sub
    ''' <summary>
    ''' The grid's own drag is cancelled and the move is made on the network's DesignOptions list
    ''' instead, converting grid rows to list indices by subtracting the fixed rows. For example,
    ''' with one fixed row, dragging row 3 to position 1 moves list item 2 to index 0.
    ''' </summary>
    Private Sub gridDesOpts_BeforeDragRow(ByVal sender As Object, ByVal e As DragRowColEventArgs) Handles gridDesOpts.BeforeDragRow
        e.Cancel = True
        Dim fixRow As Integer = gridDesOpts.Rows.Fixed
        myWaterNet.DesignOptions.Move(e.Row - fixRow, e.Position - fixRow)
    End Sub

    ''' <summary>
    ''' Sorting is bracketed by BeforeGridSort and AfterGridSort sharing _optSortUndo, with the
    ''' column caption passed to describe the sort.
    ''' </summary>
    Private Sub gridDesOpts_BeforeSort(ByVal sender As Object, ByVal e As SortColEventArgs) Handles gridDesOpts.BeforeSort
        BeforeGridSort(Of WaterNetworkDesignOption)(gridDesOpts, _optSortUndo, "design option", gridDesOpts.Cols(e.Col).Caption)
    End Sub
    Private Sub gridDesOpts_AfterSort(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridDesOpts.AfterSort
        AfterGridSort(Of WaterNetworkDesignOption)(gridDesOpts, _optSortUndo)
    End Sub

#End Region ' Events

#Region " Helpers "

    ''' <summary>
    ''' errLog defaults to Nothing, so it passes through ValidateLog before anything is merged into
    ''' it. Option rows are tested first, then each detail grid in turn.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        errLog.Merge(UpdateRowErrors(Of WaterNetworkDesignOption)(gridDesOpts, AddressOf MyDataTester.Test, True))
        TestRowErrors(Of WaterPipe)(errLog, Nothing, gridPipes, cdtpPipes, AddressOf MyDataTester.Test)
        TestRowErrors(Of WaterPump)(errLog, Nothing, gridPumps, cdtpPumps, AddressOf MyDataTester.Test)
        TestRowErrors(Of WaterValve)(errLog, Nothing, gridValves, cdtpValves, AddressOf MyDataTester.Test)
        TestRowErrors(Of WaterStorageTank)(errLog, Nothing, gridTanks, cdtpTanks, AddressOf MyDataTester.Test)
        TestRowErrors(Of WaterJunction)(errLog, Nothing, gridJunctions, cdtpJunctions, AddressOf MyDataTester.Test)
        TestRowErrors(Of WaterReservoir)(errLog, Nothing, gridReservoirs, cdtpReservoirs, AddressOf MyDataTester.Test)
        Return errLog
    End Function

    ''' <summary>
    ''' The tab page icon is cleared with -1 when the grid's log is empty, and otherwise set to the
    ''' most serious entry category. The grid log is merged into boLog, when one is given, and
    ''' always into errLog.
    ''' </summary>
    Private Sub TestRowErrors(Of EntT)(ByVal errLog As Log, ByVal boLog As Log, ByVal grid As C1FlexGrid, ByVal tabPage As C1DockingTabPage, ByVal testFunc As Func(Of EntT, Log))
        Dim gridLog As Log = UpdateRowErrors(grid, testFunc, True)
        If tabPage IsNot Nothing Then
            tabPage.ImageIndex = If(gridLog.IsEmpty, -1, gridLog.MostSeriousEntryCategory)
        End If
        If boLog IsNot Nothing Then
            boLog.Merge(gridLog)
        End If
        errLog.Merge(gridLog)
    End Sub

#End Region ' Helpers

    ''' <summary>
    ''' Copy and paste get the first chance at the key. Delete removes options only when that step
    ''' left the key unhandled.
    ''' </summary>
    Private Sub gridDesOpts_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridDesOpts.KeyDown
        Me.HandleCopyPaste( _
           Me.gridDesOpts, Me.myWaterNet.DesignOptions, _
           Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WaterNetworkDesignOption)("Name")), e)

        If Not e.Handled AndAlso e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    Private Sub DeleteSelectedItems(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The key counts as handled only when at least one option was actually deleted.
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, WaterNetworkDesignOption)( _
           Me.gridDesOpts, Me.myWaterNet.DesignOptions, _
           Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WaterNetworkDesignOption)("Name")), Me.myWaterNet.GetTypeAndIDString) > 0
    End Sub

    ''' <summary>
    ''' Only clicks on the StringID button column of a data row open the editor. The row test
    ''' excludes fixed header rows and indices past the last row.
    ''' </summary>
    Private Sub gridJunctions_CellButtonClick(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridJunctions.CellButtonClick
        Dim gridRows As RowCollection = gridJunctions.Rows
        If e.Row >= gridRows.Fixed AndAlso e.Row < gridRows.Count Then
            gridRows = Nothing
            Dim btnColI As Integer = gridJunctions.Cols("StringID").Index
            If e.Col = btnColI Then
                Dim y As WaterJunction = GetBoundRowItem(Of WaterJunction)(gridJunctions, e.Row)
                If y IsNot Nothing Then
                    Dim myUndos As New Common.Undoing.UndoStack
                    Dim myUtils As New SubformUtilities(myUndos, Me.SubformUtilities.ChangeSaver,
                                                     Me.SubformUtilities.ChangeDetector,
                                                     Nothing, SubformUtilities.UIConfiguration)
                    Dim res As DialogResult = DialogResult.None
                    ' UndoStack stays disabled while the dialog is open, and it is restored in
                    ' Finally.
                    Using editForm As New frmEditWaterJunction(y, myUtils)
                        Dim preUndoEn As Boolean = UndoStack.Enabled
                        UndoStack.Enabled = False
                        Try
                            res = editForm.ShowDialog()
                        Finally
                            UndoStack.Enabled = preUndoEn
                        End Try
                    End Using
                    ' Dialog edits are merged into the main stack only on OK, but the error check
                    ' is requested either way.
                    If res = DialogResult.OK Then
                        myUndos.ClearRedos()
                        UndoStack.Merge(myUndos)
                    End If
                    NeedsErrorCheck = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the junction handler for reservoirs: it opens a modal editor on the StringID button
    ''' and merges the private undo stack only when the result is OK.
    ''' </summary>
    Private Sub gridReservoirs_CellButtonClick(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridReservoirs.CellButtonClick
        Dim gridRows As RowCollection = gridReservoirs.Rows
        If e.Row >= gridRows.Fixed AndAlso e.Row < gridRows.Count Then
            gridRows = Nothing
            Dim btnColI As Integer = gridReservoirs.Cols("StringID").Index
            If e.Col = btnColI Then
                Dim y As WaterReservoir = GetBoundRowItem(Of WaterReservoir)(gridReservoirs, e.Row)
                If y IsNot Nothing Then
                    Dim myUndos As New Common.Undoing.UndoStack
                    Dim myUtils As New SubformUtilities(myUndos, Me.SubformUtilities.ChangeSaver,
                                                     Me.SubformUtilities.ChangeDetector,
                                                     Nothing, SubformUtilities.UIConfiguration)
                    Dim res As DialogResult = DialogResult.None
                    Using editForm As New frmEditWaterReservoir(y, myUtils)
                        Dim preUndoEn As Boolean = UndoStack.Enabled
                        UndoStack.Enabled = False
                        Try
                            res = editForm.ShowDialog()
                        Finally
                            UndoStack.Enabled = preUndoEn
                        End Try
                    End Using
                    If res = DialogResult.OK Then
                        myUndos.ClearRedos()
                        UndoStack.Merge(myUndos)
                    End If
                    NeedsErrorCheck = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler shows the descriptive tooltips of all six detail grids, looking up each grid's
    ''' description map by the sending grid.
    ''' </summary>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
       gridPipes.MouseMove, gridPumps.MouseMove, gridValves.MouseMove, _
       gridTanks.MouseMove, gridReservoirs.MouseMove, gridJunctions.MouseMove

        Dim grid As C1FlexGrid = TryCast(sender, C1FlexGrid)
        If grid IsNot Nothing Then

            C1Common.UtilFuncs.HandleAllToolTip(grid, Me._descPropMap(grid), toolTip, 13, e)

        End If

    End Sub

    ''' <summary>
    ''' When the shared tooltip handler returns False, the grid falls back to a tooltip that shows
    ''' the full EnumeratedSize BigInteger using the "R" format.
    ''' </summary>
    Private Sub gridDesOpts_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridDesOpts.MouseMove

        Dim grid As C1FlexGrid = TryCast(sender, C1FlexGrid)
        If grid IsNot Nothing AndAlso
            Not C1Common.UtilFuncs.HandleAllToolTip(grid, Me._descPropMap(grid), toolTip, 13, e) Then

            Dim bigIntColIndex As Integer = grid.Cols("EnumeratedSize").Index
            Dim ht As HitTestInfo = grid.HitTest(e.Location)

            ' Fixed rows and the last row get an empty tooltip, and so does any column other than
            ' EnumeratedSize.
            If ht.Row < grid.Rows.Fixed OrElse ht.Row >= grid.Rows.Count - 1 Then
                toolTip.SetToolTip(grid, String.Empty)
            Else
                Dim toolTipStr As String = String.Empty
                If ht.Column = bigIntColIndex Then
                    toolTipStr = CType(grid(ht.Row, ht.Column), Numerics.BigInteger).ToString("R")
                End If

                toolTip.SetToolTip(grid, toolTipStr)
            End If
        End If


    End Sub

#Region " Updating GUI "

    ''' <summary>
    ''' A new option gets its handlers and its undo pack, and a view-realization button is placed at
    ''' grid row Rows.Fixed plus the list index. For example, index 0 with one fixed row gives row
    ''' 1.
    ''' </summary>
    Private Sub myWaterNet_AddedDesignOption(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.AddedDesignOption

        AddOptionHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        LoadViewRealizationButton(gridDesOpts.Rows.Fixed + args.Index)

    End Sub

    Private Sub myWaterNet_AddDesignOptionCanceled(ByVal sender As WaterNetwork, ByVal args As ModifyListCanceledEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.AddDesignOptionCanceled
        DisplayCancellationReasons(args, MMAddFailed)
        NeedsErrorCheck = True
    End Sub
    ''' <summary>
    ''' After a removal the hosted buttons are revalidated, since the row positions below the
    ''' removed option shift.
    ''' </summary>
    Private Sub myWaterNet_RemovedDesignOption(ByVal sender As WaterNetwork, ByVal args As ModifiedListWithUndoEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.RemovedDesignOption
        RemoveOptionHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
        ValidateViewRealizationButtons()
    End Sub
    Private Sub myWaterNet_RemoveDesignOptionCanceled(ByVal sender As WaterNetwork, ByVal args As ModifyListCanceledEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.RemoveDesignOptionCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Moves and cancelled moves reuse the generic property-change handlers.
    ''' </summary>
    Private Sub myWaterNet_MovedDesignOption(ByVal sender As WaterNetwork, ByVal args As MovedListItemWithUndoEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.MovedDesignOption
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myWaterNet_MoveDesignOptionCanceled(ByVal sender As WaterNetwork, ByVal args As MoveListItemCanceledEventArgs(Of WaterNetworkDesignOption)) Handles myWaterNet.MoveDesignOptionCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' The drag is always cancelled. When an option is selected, the move is applied to that
    ''' option's Pumps list, with fixed rows subtracted just as in the option grid.
    ''' </summary>
    Private Sub gridPumps_BeforeDragRow(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridPumps.BeforeDragRow
        Dim selWdo As WaterNetworkDesignOption = GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        If selWdo Is Nothing Then
            e.Cancel = True
            Return
        End If
        e.Cancel = True
        Dim fixRow = gridPumps.Rows.Fixed
        selWdo.Pumps.Move(e.Row - fixRow, e.Position - fixRow)
    End Sub

#End Region ' Updating GUI

#Region " Option Grid Handlers "

    ''' <summary>
    ''' Shared key handler for the detail grids. It does nothing when no option is selected, and
    ''' otherwise applies copy, paste and Delete to the collection that bindListExt returns for that
    ''' option.
    ''' </summary>
    Private Sub KeyDownOptionGrid(Of OptionT As Entity, EntityT As Entity)(ByVal optGrid As C1FlexGrid, ByVal kdGrid As C1FlexGrid, ByVal bindListExt As Func(Of OptionT, IKeyedCollectionWithUndo(Of Guid, EntityT)), ByVal e As KeyEventArgs, ByVal entTypeName As String)
        Dim selOpt As OptionT = GetSelectedBoundRowItem(Of OptionT)(optGrid)
        If selOpt IsNot Nothing Then
            Dim list As IKeyedCollectionWithUndo(Of Guid, EntityT) = bindListExt(selOpt)
            Me.HandleCopyPaste(Of EntityT)( _
              kdGrid, _
              list, _
              entTypeName, e)

            If Not e.Handled AndAlso e.KeyCode = Keys.Delete Then
                ' The type and ID string of the selected option is passed for the delete, and the
                ' key counts as handled only when at least one item was removed.
                e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, EntityT)( _
                 kdGrid, list, _
                 entTypeName, selOpt.GetTypeAndIDString) > 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pipes need their own handler because Delete within the node columns clears node links
    ''' instead of deleting pipes.
    ''' </summary>
    Private Sub gridPipes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridPipes.KeyDown
        Dim selOption As WaterNetworkDesignOption = GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)
        Me.HandleCopyPaste(Of WaterPipe)( _
           Me.gridPipes, selOption.Pipes, _
           "WaterPipe", e)

        If Not e.Handled AndAlso e.KeyCode = Keys.Delete Then
            Dim firstColI As Integer = gridPipes.Cols("FirstNodeCol").Index
            Dim secondColI As Integer = gridPipes.Cols("SecondNodeCol").Index
            Dim selectedRng As C1.Win.C1FlexGrid.CellRange = gridPipes.Selection
            ' The node-clearing path is taken only when the selection lies entirely within the
            ' columns from FirstNodeCol to SecondNodeCol. Any wider selection deletes the selected
            ' pipes.
            If selectedRng.c1 >= firstColI AndAlso selectedRng.c2 <= secondColI Then
                Dim selectedPipes As Common.Collections.IReadOnlyCollection(Of WaterPipe) = GetSelectedBoundRowItems(Of WaterPipe)(gridPipes, False)
                ' For example, when the FirstNodeCol index is 4 and the SecondNodeCol index is 5,
                ' a selection with c1 = c2 = 5 yields "second node" and clears only SecondNode,
                ' while c1 = 4 and c2 = 5 clears both nodes.
                Dim selNodeStr As String = If(selectedRng.c1 <> selectedRng.c2, "both nodes",
                                              If(selectedRng.c1 = firstColI, "first node", "second node"))
                ' All node clears share one undo pack. It gets a description only when more than
                ' one pipe is affected, and otherwise the empty string is used.
                Dim myNodeClearPack As New Common.Undoing.UndoPack(If(selectedPipes.Count > 1, "Clear " & selNodeStr & " from multiple pipes.", String.Empty))
                For Each selPipe As WaterPipe In selectedPipes
                    For i As Integer = selectedRng.c1 To selectedRng.c2
                        If i = firstColI Then
                            selPipe.FirstNode(myNodeClearPack) = Nothing
                        ElseIf i = secondColI Then
                            selPipe.SecondNode(myNodeClearPack) = Nothing
                        End If
                    Next
                Next
            Else
                e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, WaterPipe)( _
                Me.gridPipes, selOption.Pipes, _
                EachWordUpper(GetTypeName(Of WaterPipe)("Name")), selOption.GetTypeAndIDString) > 0
            End If

        End If
    End Sub

    ''' <summary>
    ''' Valves and junctions take no special columns, so they go straight to the shared option-grid
    ''' key handler.
    ''' </summary>
    Private Sub gridValves_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridValves.KeyDown
        Me.KeyDownOptionGrid(Of WaterNetworkDesignOption, WaterValve)( _
         gridDesOpts, gridValves, Function(wdo) wdo.Valves, e, "WaterValve")

    End Sub

    Private Sub gridJunctions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridJunctions.KeyDown
        Me.KeyDownOptionGrid(Of WaterNetworkDesignOption, WaterJunction)( _
         gridDesOpts, gridJunctions, Function(wdo) wdo.Junctions, e, "WaterJunction")

    End Sub

#End Region ' Option Grid Handlers

End Class
