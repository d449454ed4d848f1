' Drives the component grids (pipes, reservoirs, tanks, junctions, valves, pumps) of the
' design-option editor. It computes display text for unbound columns, binds the row being edited
' to a shared drop-down editor, and turns sorts and row drags into changes on the collections of
' the design option selected in gridDesOpts. Unbound values are resolved in a fixed order: first
' the specification columns, then failure modes and fragility curves, then any grid-specific
' columns, and the first helper returning True ends the search. Each DropDownClosed handler
' re-runs that same unbound-value logic to refresh the drop-down's displayed text. A sort is
' bracketed by a BeforeSort and an AfterSort call that share one UndoableSort field per grid.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Common.Databinding
Imports Common.Undoing
Imports C1.Win.C1Input

Partial Public Class ucEditWNDesignOptions 
    Inherits MDTUserControl

#Region "Fields"

    ''' <summary>
    ''' One sort-undo holder per component grid. Each field is passed to both the BeforeSort and the
    ''' AfterSort handler of its own grid, so the two calls made for a single sort work on the same
    ''' holder.
    ''' </summary>
    Private _pipeSortUndo As UndoableSort(Of WaterPipe)
    Private _reservoirSortUndo As UndoableSort(Of WaterReservoir)
    Private _tankSortUndo As UndoableSort(Of WaterStorageTank)
    Private _junctionSortUndo As UndoableSort(Of WaterJunction)
    Private _valveSortUndo As UndoableSort(Of WaterValve)
    Private _pumpSortUndo As UndoableSort(Of WaterPump)

#End Region 'Fields

    ' myWaterNet (WithEvents) is declared in ucEditWNDesignOptions.vb.

#Region "Event Handlers"

    ''' <summary>
    ''' Hands the key press to KeyDownOptionGrid with gridDesOpts, the pump grid and a lambda that
    ''' picks the Pumps collection out of a design option. The last argument is the type tag string
    ''' for this grid.
    ''' </summary>
    Private Sub gridPumps_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _
        gridPumps.KeyDown
        KeyDownOptionGrid(gridDesOpts, gridPumps, Function(wdo As WaterNetworkDesignOption) wdo.Pumps, e, "WaterPump")
    End Sub

    ''' <summary>
    ''' Same pattern as the pump grid, with the lambda selecting the option's Reservoirs collection.
    ''' </summary>
    Private Sub gridReservoirs_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _
        gridReservoirs.KeyDown
        KeyDownOptionGrid(gridDesOpts, gridReservoirs, Function(wdo As WaterNetworkDesignOption) wdo.Reservoirs, e, "WaterReservoir")
    End Sub

    ''' <summary>
    ''' Same pattern, with the lambda selecting the option's Tanks collection and the tag
    ''' "WaterTank".
    ''' </summary>
    Private Sub gridTanks_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _
        gridTanks.KeyDown
        KeyDownOptionGrid(gridDesOpts, gridTanks, Function(wdo As WaterNetworkDesignOption) wdo.Tanks, e, "WaterTank")
    End Sub

    ''' <summary>
    ''' OrElse stops at the first helper that fills the cell, so the fragility lookup runs only when
    ''' the failure-mode helper returns False. A True result tells the caller the cell is done.
    ''' </summary>
    Private Function GetGridUnrelUnboundValue(ByVal grid As C1FlexGrid, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) As Boolean

        Return GetGridFailModeUnboundValue(grid, e) OrElse GetGridFragCurveUnboundValue(grid, e)
        
    End Function

    ''' <summary>
    ''' Fills the "FailModes" column with a count phrase when the row's bound item is an
    ''' IUnreliable(Of FailureMode). It returns False when no such item is found for the row or the
    ''' column is a different one, so the caller can try other columns.
    ''' </summary>
    Private Function GetGridFailModeUnboundValue(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) As Boolean
        Dim failModeColIndex As Integer = grid.Cols("FailModes").Index
        Dim entity As IUnreliable(Of FailureMode) = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IUnreliable(Of FailureMode))(grid, e.Row)

        If (entity Is Nothing) Then
            Return False
        ElseIf e.Col = failModeColIndex Then 
            e.Value = GetFailModeCellText(entity.FailureModes)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Mirror of the failure-mode helper for the "FragCurves" column. It counts the entries in the
    ''' entity's FragilityCurves dictionary, which is keyed by hazard.
    ''' </summary>
    Private Function GetGridFragCurveUnboundValue(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) As Boolean
        Dim fragColIndex As Integer = grid.Cols("FragCurves").Index
        Dim entity As IFragile = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IFragile)(grid, e.Row)

        If (entity Is Nothing) Then
            Return False
        ElseIf e.Col = fragColIndex Then 
            e.Value = GetFragCurveCellText(entity.FragilityCurves)
            Return True
        Else
            Return False
        End If


    End Function 

    ''' <summary>
    ''' Shared by every grid whose rows hold specified entities. Specification and baseline columns
    ''' are found by name, so each such grid must define both "SpecificationsCol" and
    ''' "BaselineSpecCol". Being Shared, it touches no instance state and works only from the grid
    ''' and the event args.
    ''' </summary>
    Private Shared Function GetGridSpecColUnboundValue(Of SpecT As Specification, EntityT As ISpecified(Of SpecT))( _
        ByVal grid As C1FlexGrid, _
        ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        As Boolean

        Dim specColIndex As Integer = grid.Cols("SpecificationsCol").Index
        Dim baseLineSpecColIndex As Integer = grid.Cols("BaselineSpecCol").Index
        Dim entity As EntityT = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of EntityT)(grid, e.Row)
        '   Test for null entity
        If (entity Is Nothing) Then
            Return False
        ElseIf (e.Col = specColIndex) Then
            Dim specs As IKeyedCollectionWithUndo(Of System.Guid, SpecT) = entity.Specifications()
            ' Example: one specification shows its StringID. Three show "3 Specification Options".
            ' With zero, neither branch runs and e.Value keeps whatever value it arrived with.
            If (specs.Count = 1) Then
                e.Value = specs(0).StringID()
            ElseIf (specs.Count > 1) Then
                e.Value = specs.Count & " Specification Options"
            End If
            ' Returns True even when no specifications exist, so later helpers never overwrite the
            ' specification column.
            Return True

        ElseIf (e.Col = baseLineSpecColIndex) Then
            ' The baseline column receives the BaselineSpecification object itself rather than a
            ' string. How it is displayed is left to the grid.
            e.Value = entity.BaselineSpecification()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Resolution order for pipe cells: specification columns, then failure-mode or fragility
    ''' columns, then the two node columns. Each step returns as soon as it has claimed the cell.
    ''' </summary>
    Private Sub gridPipes_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles _
        gridPipes.GetUnboundValue

        If GetGridSpecColUnboundValue(Of WaterPipeSpec, WaterPipe)(gridPipes, e) Then Return
        If GetGridUnrelUnboundValue(gridPipes, e) Then Return

        Dim firstNodeColIndex As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeColIndex As Integer = gridPipes.Cols("SecondNodeCol").Index
        Dim netPipe As WaterPipe = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPipe)(gridPipes, e.Row)

        ' Rows with no bound pipe, such as fixed header rows, leave e.Value untouched.
        If (netPipe Is Nothing) Then Return

        If (e.Col = firstNodeColIndex) Then
            e.Value = netPipe.FirstNode()
        ElseIf (e.Col = secondNodeColIndex) Then
            e.Value = netPipe.SecondNode()
        End If

    End Sub

    Private Sub gridValves_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles _
        gridValves.GetUnboundValue

        If GetGridSpecColUnboundValue(Of WaterValveSpec, WaterValve)(gridValves, e) Then Return
        ' The result is not checked because nothing follows. A False return just leaves the cell
        ' value as it arrived.
        GetGridUnrelUnboundValue(gridValves, e)

    End Sub

    Private Sub gridPumps_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles _
        gridPumps.GetUnboundValue

        If GetGridSpecColUnboundValue(Of WaterPumpSpec, WaterPump)(gridPumps, e) Then Return
        GetGridUnrelUnboundValue(gridPumps, e)

    End Sub

    Private Sub gridTanks_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles _
        gridTanks.GetUnboundValue

        If GetGridSpecColUnboundValue(Of WaterStorageTankSpec, WaterStorageTank)(gridTanks, e) Then Return

        GetGridUnrelUnboundValue(gridTanks, e)

    End Sub

    ''' <summary>
    ''' The grid's own row move is always cancelled. When a design option is selected, the move is
    ''' applied to that option's Tanks collection instead. With no option selected, the drag simply
    ''' does nothing.
    ''' </summary>
    Private Sub gridTanks_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles _
        gridTanks.BeforeDragRow

        Dim selOption As WaterNetworkDesignOption = Global.C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)

        If (selOption Is Nothing) Then
            e.Cancel = True
            Return
        Else
            e.Cancel = True
            ' Fixed rows are subtracted to turn grid row numbers into collection indexes. Example:
            ' with one fixed row, dragging grid row 3 to position 1 calls Tanks.Move(2, 0).
            Dim fixedRows As Integer = gridTanks.Rows.Fixed
            selOption.Tanks.Move(e.Row - fixedRows, e.Position - fixedRows)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Passes the grid, its undo holder, a noun for the component kind and the caption of the
    ''' column being sorted to UtilFuncs.BeforeGridSort. The matching AfterSort handler must receive
    ''' the same holder.
    ''' </summary>
    Private Sub gridPumps_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridPumps.BeforeSort

        UtilFuncs.BeforeGridSort(Of WaterPump)(gridPumps, _pumpSortUndo, "pump", gridPumps.Cols(e.Col).Caption)

    End Sub

    Private Sub gridTanks_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridTanks.BeforeSort

        UtilFuncs.BeforeGridSort(Of WaterStorageTank)(gridTanks, _tankSortUndo, "tank", gridTanks.Cols(e.Col).Caption)

    End Sub

    Private Sub gridValves_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridValves.BeforeSort

        UtilFuncs.BeforeGridSort(Of WaterValve)(gridValves, _valveSortUndo, "valve", gridValves.Cols(e.Col).Caption)

    End Sub

    Private Sub gridReservoirs_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridReservoirs.BeforeSort

        UtilFuncs.BeforeGridSort(Of WaterReservoir)(gridReservoirs, _reservoirSortUndo, "reservoir", gridReservoirs.Cols(e.Col).Caption)

    End Sub

    Private Sub gridJunctions_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridJunctions.BeforeSort

        UtilFuncs.BeforeGridSort(Of WaterJunction)(gridJunctions, _junctionSortUndo, "junction", gridJunctions.Cols(e.Col).Caption)

    End Sub

    Private Sub gridPipes_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridPipes.BeforeSort

        UtilFuncs.BeforeGridSort(Of WaterPipe)(gridPipes, _pipeSortUndo, "pipes", gridPipes.Cols(e.Col).Caption)

    End Sub

    ''' <summary>
    ''' Completes the sort through AfterGridSort with the same undo holder that gridPumps_BeforeSort
    ''' passed to BeforeGridSort.
    ''' </summary>
    Private Sub gridPumps_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridPumps.AfterSort

        AfterGridSort(Of WaterPump)(gridPumps, _pumpSortUndo)

    End Sub

    ''' <summary>
    ''' Pairs with gridTanks_BeforeSort through the shared _tankSortUndo holder.
    ''' </summary>
    Private Sub gridTanks_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridTanks.AfterSort

        AfterGridSort(Of WaterStorageTank)(gridTanks, _tankSortUndo)


    End Sub

    Private Sub gridValves_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridValves.AfterSort

        AfterGridSort(Of WaterValve)(gridValves, _valveSortUndo)


    End Sub

    Private Sub gridReservoirs_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridReservoirs.AfterSort

        AfterGridSort(Of WaterReservoir)(gridReservoirs, _reservoirSortUndo)


    End Sub

    Private Sub gridJunctions_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridJunctions.AfterSort

        AfterGridSort(Of WaterJunction)(gridJunctions, _junctionSortUndo)

    End Sub

    ''' <summary>
    ''' Pairs with gridPipes_BeforeSort through the shared _pipeSortUndo holder.
    ''' </summary>
    Private Sub gridPipes_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles _
        gridPipes.AfterSort

        AfterGridSort(Of WaterPipe)(gridPipes, _pipeSortUndo)


    End Sub

    ''' <summary>
    ''' Same reordering scheme as the tank grid: the grid move is cancelled and the selected
    ''' option's Pipes collection is reordered by index.
    ''' </summary>
    Private Sub gridPipes_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles _
        gridPipes.BeforeDragRow

        Dim selOption As WaterNetworkDesignOption = Global.C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)

        If (selOption Is Nothing) Then
            e.Cancel = True
            Return
        Else
            e.Cancel = True
            Dim fixedRows As Integer = gridTanks.Rows.Fixed
            selOption.Pipes.Move(e.Row - fixedRows, e.Position - fixedRows)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Reorders the selected option's Reservoirs collection in place of the grid's own row move.
    ''' </summary>
    Private Sub gridReservoirs_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles _
        gridReservoirs.BeforeDragRow

        Dim selOption As WaterNetworkDesignOption = Global.C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)

        If (selOption Is Nothing) Then
            e.Cancel = True
            Return
        Else
            e.Cancel = True
            Dim fixedRows As Integer = gridTanks.Rows.Fixed
            selOption.Reservoirs.Move(e.Row - fixedRows, e.Position - fixedRows)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Reorders the option's Junctions collection. Example: with one fixed row, dragging row 5 to
    ''' row 2 calls Junctions.Move(4, 1).
    ''' </summary>
    Private Sub gridJunctions_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles _
        gridJunctions.BeforeDragRow

        Dim selOption As WaterNetworkDesignOption = Global.C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)

        If (selOption Is Nothing) Then
            e.Cancel = True
            Return
        Else
            e.Cancel = True
            Dim fixedRows As Integer = gridJunctions.Rows.Fixed
            selOption.Junctions.Move(e.Row - fixedRows, e.Position - fixedRows)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Reorders the option's Valves collection, using gridValves' fixed-row count to map grid rows
    ''' to indexes.
    ''' </summary>
    Private Sub gridValves_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles _
        gridValves.BeforeDragRow

        Dim selOption As WaterNetworkDesignOption = Global.C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of WaterNetworkDesignOption)(gridDesOpts)

        If (selOption Is Nothing) Then
            e.Cancel = True
            Return
        Else
            e.Cancel = True
            Dim fixedRows As Integer = gridValves.Rows.Fixed
            selOption.Valves.Move(e.Row - fixedRows, e.Position - fixedRows)
            Return
        End If

    End Sub

    ''' <summary>
    ''' Looks up the row's bound IUnreliable item and delegates to the collection overload. The row
    ''' must hold such an item, because the result is dereferenced without a null check.
    ''' </summary>
    Private Function GetFailModeCellText(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal forRow As Integer) As String
        Dim unreliable As IUnreliable(Of FailureMode) = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IUnreliable(Of FailureMode))(forGrid, forRow)
        Return GetFailModeCellText(unreliable.FailureModes)
    End Function

    ''' <summary>
    ''' Turns the number of failure modes into a singular or plural phrase built on "Failure Mode"
    ''' by calling MakePluralPhrase.
    ''' </summary>
    Private Function GetFailModeCellText(ByVal failModes As Common.Collections.IReadOnlyCollection(Of FailureMode)) As String
        Return Common.Util.UtilFuncs.MakePluralPhrase("Failure Mode", failModes.Count, False, True)
    End Function

    ''' <summary>
    ''' Looks up the row's IFragile item and delegates to the dictionary overload. As with failure
    ''' modes, the row must hold such an item.
    ''' </summary>
    Private Function GetFragCurveCellText(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal forRow As Integer) As String
        Dim f As IFragile = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IFragile)(forGrid, forRow)
        Return GetFragCurveCellText(f.FragilityCurves)
    End Function

    ''' <summary>
    ''' The count passed here is the number of hazards that have a fragility curve.
    ''' </summary>
    Private Function GetFragCurveCellText(ByVal fragCurves As Common.Collections.IReadOnlyDictionary(Of Hazard, FragilityCurve)) As String
        Return Common.Util.UtilFuncs.MakePluralPhrase("Fragility Curve", fragCurves.Count, False, True)
    End Function 


    ''' <summary>
    ''' The shared failure-mode and fragility helpers get the first chance to claim the cell. After
    ''' that, the two specification columns both bind the pump to _pmpSpecEditor. SelectBaselineSpec
    ''' decides whether that editor works on the specification list or on the baseline choice.
    ''' </summary>
    Private Sub gridPumps_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles _
        gridPumps.BeforeEdit

        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Return
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Return

        Dim specColIndex As Integer = gridPumps.Cols("SpecificationsCol").Index
        Dim baselineSpecColIndex As Integer = gridPumps.Cols("BaselineSpecCol").Index
        Dim failModesColIndex As Integer = gridPumps.Cols("FailModes").Index
        Dim fragCurvesColIndex As Integer = gridPumps.Cols("FragCurves").Index
        Dim selectedPump As WaterPump = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterPump)(gridPumps, e.Row)
        
        If (selectedPump Is Nothing) Then
            ' A row without a bound pump cannot open the specification, baseline, failure-mode or
            ' fragility-curve editors. This assignment is the last word on e.Cancel for such rows,
            ' since the helpers above may also have set it.
            e.Cancel = (e.Col = specColIndex) OrElse (e.Col = baselineSpecColIndex) OrElse (e.Col = failModesColIndex) OrElse (e.Col = fragCurvesColIndex)
            Return
        ElseIf (specColIndex = e.Col) Then
            _pmpSpecEditor.WaterPump = selectedPump
            _pmpSpecEditor.SelectBaselineSpec = False
            
        ElseIf (baselineSpecColIndex = e.Col) Then
            _pmpSpecEditor.WaterPump = selectedPump
            _pmpSpecEditor.SelectBaselineSpec = True

        ElseIf (failModesColIndex = e.Col) Then
            ' Reached only when the failure-mode helper above did not claim the cell.
            _fmEditor.Unreliable = selectedPump 
            
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the pump grid, using the valve specification editor _vSpecEditor.
    ''' </summary>
    Private Sub gridValves_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles _
        gridValves.BeforeEdit

        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Return
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Return

        Dim specColIndex As Integer = gridValves.Cols("SpecificationsCol").Index
        Dim baselineSpecColIndex As Integer = gridValves.Cols("BaselineSpecCol").Index
        Dim failModesColIndex As Integer = gridValves.Cols("FailModes").Index
        Dim fragCurvesColIndex As Integer = gridValves.Cols("FragCurves").Index
        Dim selectedValve As WaterValve = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterValve)(gridValves, e.Row)

        ' The assignment here decides e.Cancel for unbound rows, overriding anything the helpers
        ' set. Editing is blocked on all four editor-backed columns.
        If (selectedValve Is Nothing) Then
            e.Cancel = (e.Col = specColIndex) OrElse (e.Col = baselineSpecColIndex) OrElse (e.Col = failModesColIndex) OrElse (e.Col = fragCurvesColIndex)
            Return
        ElseIf (specColIndex = e.Col) Then
            _vSpecEditor.WaterValve = selectedValve
            _vSpecEditor.SelectBaselineSpec = False

        ElseIf (baselineSpecColIndex = e.Col) Then
            _vSpecEditor.WaterValve = selectedValve
            _vSpecEditor.SelectBaselineSpec = True

        ElseIf (failModesColIndex = e.Col) Then
            _fmEditor.Unreliable = selectedValve
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the pump grid, using the tank specification editor _tSpecEditor.
    ''' </summary>
    Private Sub gridTanks_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles _
        gridTanks.BeforeEdit

        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Return
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Return

        Dim specColIndex As Integer = gridTanks.Cols("SpecificationsCol").Index

        Dim failModesColIndex As Integer = gridTanks.Cols("FailModes").Index
        Dim baselineSpecColIndex As Integer = gridTanks.Cols("BaselineSpecCol").Index
        Dim fragCurvesColIndex As Integer = gridTanks.Cols("FragCurves").Index
        Dim selectedTank As WaterStorageTank = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterStorageTank)(gridTanks, e.Row)

        If (selectedTank Is Nothing) Then
            e.Cancel = (e.Col = specColIndex) OrElse (e.Col = baselineSpecColIndex) OrElse (e.Col = failModesColIndex) OrElse (e.Col = fragCurvesColIndex)
            Return
        ElseIf (specColIndex = e.Col) Then
            _tSpecEditor.WaterStorageTank = selectedTank
            _tSpecEditor.SelectBaselineSpec = False
        ElseIf (baselineSpecColIndex = e.Col) Then
            _tSpecEditor.WaterStorageTank = selectedTank
            _tSpecEditor.SelectBaselineSpec = True
        ElseIf failModesColIndex = e.Col Then
            _fmEditor.Unreliable = selectedTank 
        End If

    End Sub

    ''' <summary>
    ''' Returns True only after binding the row's entity to _fmEditor. If the row has no IUnreliable
    ''' item, it cancels editing of the FailModes column but still returns False, so the caller
    ''' continues and sets e.Cancel again. A sender that is not a C1FlexGrid leaves e untouched.
    ''' </summary>
    Private Function fmGrid_BeforeEdit_For_FailModes(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) As Boolean
        
        Dim forGrid = TryCast(sender, C1FlexGrid)
        If forGrid Is Nothing Then Return False

        Dim failModesColIndex As Integer = forGrid.Cols("FailModes").Index
        Dim entity As IUnreliable(Of FailureMode) = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IUnreliable(Of FailureMode))(forGrid, e.Row)
        
        If (entity Is Nothing) Then
            e.Cancel = (e.Col = failModesColIndex)
            Return False
        ElseIf failModesColIndex = e.Col Then
            _fmEditor.Unreliable = entity
            Return True
        End If

        Return False 

    End Function

    ''' <summary>
    ''' Fragility-curve counterpart of the failure-mode helper. It binds an IFragile row to
    ''' _fcEditor and otherwise follows the same True/False and e.Cancel rules.
    ''' </summary>
    Private Function fmGrid_BeforeEdit_For_FragCurves(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) As Boolean

        Dim forGrid As C1FlexGrid = TryCast(sender, C1FlexGrid)
        If forGrid Is Nothing Then Return False 

        Dim fragCurvesColIndex As Integer = forGrid.Cols("FragCurves").Index
        Dim entity As IFragile = Global.C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of IFragile)(forGrid, e.Row)

        If (entity Is Nothing) Then
            e.Cancel = (e.Col = fragCurvesColIndex)
            Return False
        ElseIf fragCurvesColIndex = e.Col Then
            _fcEditor.Fragile = entity
            Return True
        End If

        Return False 

    End Function

    ''' <summary>
    ''' After the pump specification drop-down closes, its text is rebuilt by running
    ''' gridPumps_GetUnboundValue on a new args object for the grid's current cell. Example: after a
    ''' second specification is added, the drop-down shows "2 Specification Options". Other columns
    ''' are ignored.
    ''' </summary>
    Private Sub cddcPumpSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcPumpSpecs.DropDownClosed

        Dim row = gridPumps.Row
        Dim col = gridPumps.Col

        Dim specColIdx = gridPumps.Cols("SpecificationsCol").Index
        Dim baseSpecColIdx = gridPumps.Cols("BaselineSpecCol").Index

        If col = specColIdx OrElse col = baseSpecColIdx Then
            ' Value starts as Nothing, so when a pump has no specifications the drop-down value
            ' becomes Nothing.
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridPumps_GetUnboundValue(gridPumps, args)
            cddcPumpSpecs.Value = args.Value
        End If

    End Sub

    ''' <summary>
    ''' Valve counterpart: refreshes cddcValveSpecs from gridValves_GetUnboundValue for the current
    ''' specification or baseline cell.
    ''' </summary>
    Private Sub cddcValveSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcValveSpecs.DropDownClosed

        Dim row = gridValves.Row
        Dim col = gridValves.Col


        Dim specColIdx = gridValves.Cols("SpecificationsCol").Index
        Dim baseSpecColIdx = gridValves.Cols("BaselineSpecCol").Index

        If col = specColIdx OrElse col = baseSpecColIdx Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridValves_GetUnboundValue(gridValves, args)
            cddcValveSpecs.Value = args.Value
        End If
    End Sub


    ''' <summary>
    ''' Moves keyboard focus into the hosted editor as soon as its drop-down opens.
    ''' </summary>
    Private Sub cddcValveSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcValveSpecs.DropDownOpened
        _vSpecEditor.GrabFocus()
    End Sub

    Private Sub cddcPumpSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcPumpSpecs.DropDownOpened
        _pmpSpecEditor.GrabFocus()
    End Sub

    Private Sub cddcTankSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTankSpecs.DropDownOpened
        _tSpecEditor.GrabFocus()
    End Sub

    Private Sub cddcPipeSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcPipeSpecs.DropDownOpened
        _pSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Tank counterpart: the current cell's unbound value is recomputed and copied into
    ''' cddcTankSpecs.
    ''' </summary>
    Private Sub cddcTankSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcTankSpecs.DropDownClosed

        Dim row = gridTanks.Row
        Dim col = gridTanks.Col
        Dim specColIdx = gridTanks.Cols("SpecificationsCol").Index
        Dim baseSpecColIdx = gridTanks.Cols("BaselineSpecCol").Index

        If col = specColIdx OrElse col = baseSpecColIdx Then

            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
            gridTanks_GetUnboundValue(gridTanks, args)
            cddcTankSpecs.Value = args.Value

        End If

    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed

        ' The drop-down's parent is whichever grid is hosting it, so a single failure-mode
        ' drop-down serves several grids. The text is refreshed only when that grid's current
        ' column is FailModes.
        Dim grid = TryCast(cddcFailModes.Parent, C1FlexGrid)
        If grid Is Nothing Then Return
        If grid.Col <> grid.Cols("FailModes").Index Then Return

        cddcFailModes.Text = GetFailModeCellText(grid, grid.Row)

    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Fragility-curve drop-down close handler. It resolves the host grid from the drop-down's
    ''' parent the same way as the failure-mode handler.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed

        Dim grid = TryCast(cddcFragCurves.Parent, C1FlexGrid)
        If grid Is Nothing Then Return
        Dim col = grid.Col
        Dim fragCol = grid.Cols("FragCurves").Index


    End Sub

    ''' <summary>
    ''' The handler detaches itself while setting Dock, so the assignment does not raise DockChanged
    ''' into this handler again. It then reattaches.
    ''' </summary>
    Private Sub ccdDef_DockChanged(sender As Object, e As EventArgs) Handles ccdDef.DockChanged
        'set dock to fill, otherwise split view appears to not work correctly
        RemoveHandler ccdDef.DockChanged, AddressOf ccdDef_DockChanged
        ccdDef.Dock = DockStyle.Fill
        AddHandler ccdDef.DockChanged, AddressOf ccdDef_DockChanged
    End Sub

    ''' <summary>
    ''' Ctrl+C copies the selected bound items of forGrid under the "Archive" label. Ctrl+V pastes
    ''' clipboard items into forList, passing the tag, the network's type-and-ID string, the shared
    ''' paste-error setting and the network. Handled is set only for these two shortcuts, so other
    ''' keys pass through unchanged.
    ''' </summary>
    Private Sub HandleCopyPaste(Of EntityT As Common.Entities.Entity)(ByVal forGrid As C1FlexGrid, ByVal forList As IKeyedCollectionWithUndo(Of Guid, EntityT), ByVal tag As String, ByVal evtArgs As KeyEventArgs)

        Dim isCtrlPushed As Boolean = evtArgs.Control 

        If isCtrlPushed AndAlso evtArgs.KeyCode = Keys.C Then

            UtilFuncs.CopyItemsToClipboard(Of EntityT)(Global.C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of EntityT)(forGrid, False), "Archive", Nothing, Nothing)
            evtArgs.Handled = True

        ElseIf isCtrlPushed AndAlso evtArgs.KeyCode = Keys.V Then

            UtilFuncs.PasteItemsFromClipboard(Of Guid, EntityT)(forList, forGrid, True, tag, Me.myWaterNet.GetTypeAndIDString(), MDTUserControl.MMPasteErrors, Me.myWaterNet)
            evtArgs.Handled = True

        End If


    End Sub

    ''' <summary>
    ''' Clears the node editor's IncludedDesignOptions once either node column has been edited.
    ''' Edits to other pipe columns leave it as it was.
    ''' </summary>
    Private Sub gridPipes_AfterEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPipes.AfterEdit

        Dim firstNodeColIdx = gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeColIdx = gridPipes.Cols("SecondNodeCol").Index

        If e.Col = firstNodeColIdx OrElse e.Col = secondNodeColIdx Then
            _pipeNodeEditor.IncludedDesignOptions = Nothing
        End If


    End Sub


#End Region 'Event Handlers


End Class
