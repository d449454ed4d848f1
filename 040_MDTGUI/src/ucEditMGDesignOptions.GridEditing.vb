' Handles the C1FlexGrid events that let the user edit the equipment of the selected microgrid
' design option. The diesel and propane tank grids get drag reordering, sorting and key handling,
' and each of these actions works on the design option currently selected in gridDesOpts. Most
' equipment grids compute their unbound display columns on demand through shared helpers that are
' tried in a fixed order: specification columns, then reliability columns, then columns specific
' to the equipment type. Each BeforeEdit handler first lets the shared failure-mode and
' fragility-curve helpers claim the cell. It then points the column's shared editor at the row's
' bound item before the editor opens.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Util
Imports Common.Reflection

Partial Public Class ucEditMGDesignOptions
    Inherits MDTUserControl


#Region "Grid Events"

    ''' <summary>
    ''' Reorders diesel tanks by moving them in the selected design option's DieselTanks collection
    ''' rather than in the grid. e.Row and e.Position count the fixed header rows, so Rows.Fixed is
    ''' subtracted to get collection indexes. For example, with one fixed row, dragging grid row 3
    ''' onto row 1 calls Move(2, 0). With no design option selected, the drag is cancelled and
    ''' nothing moves.
    ''' </summary>
    Private Sub gridDTanks_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) _
        Handles gridDTanks.BeforeDragRow
        Dim dOpt As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
        If dOpt Is Nothing Then
            e.Cancel = True : Exit Sub
        End If

        ' The grid's own row move is always cancelled, so the only reordering that happens is the
        ' Move on the collection below.
        e.Cancel = True
        Dim fixedRows As Integer = gridDTanks.Rows.Fixed
        dOpt.DieselTanks.Move(e.Row - fixedRows, e.Position - fixedRows)
    End Sub

    Private Sub gridDTanks_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridDTanks.BeforeSort
        ' The same _dTankSortUndo field is passed here and to AfterGridSort in
        ' gridDTanks_AfterSort, which ties the two calls together. Both handlers must keep using
        ' the same field. The item label and the sorted column's caption are passed as text.
        UtilFuncs.BeforeGridSort(Of DieselTank)(gridDTanks, _dTankSortUndo, "diesel tank", gridDTanks.Cols(e.Col).Caption)
    End Sub

    Private Sub gridDTanks_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridDTanks.AfterSort
        ' Runs after the grid sorts and receives the same undo field that BeforeGridSort was given
        ' for this grid.
        AfterGridSort(Of DieselTank)(gridDTanks, _dTankSortUndo)
    End Sub

    Private Sub gridDTanks_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridDTanks.KeyDown
        ' The lambda picks the DieselTanks collection out of a design option, so key handling acts
        ' on the tanks of whichever option is selected in gridDesOpts.
        KeyDownOptionGrid(gridDesOpts, gridDTanks, Function(bdo As MicrogridDesignOption) bdo.DieselTanks, e, "Diesel Tank")
    End Sub

    Private Sub gridDTanks_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridDTanks.GetUnboundValue
        ' Tank rows have only the specification columns unbound, so the helper's Boolean result is
        ' not needed here.
        GetGridSpecColUnboundValue(Of DieselTankSpec, DieselTank)(gridDTanks, e)
    End Sub


    ''' <summary>
    ''' Propane counterpart of the diesel tank drag. It moves within PropaneTanks, subtracts this
    ''' grid's fixed row count, and always cancels the grid's own move.
    ''' </summary>
    Private Sub gridPTanks_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) _
        Handles gridPTanks.BeforeDragRow
        Dim dOpt As MicrogridDesignOption = GetSelectedBoundRowItem(Of MicrogridDesignOption)(gridDesOpts)
        If dOpt Is Nothing Then
            e.Cancel = True : Exit Sub
        End If

        e.Cancel = True
        Dim fixedRows As Integer = gridPTanks.Rows.Fixed
        dOpt.PropaneTanks.Move(e.Row - fixedRows, e.Position - fixedRows)
    End Sub

    Private Sub gridPTanks_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridPTanks.BeforeSort
        ' Pairs with gridPTanks_AfterSort through the shared _pTankSortUndo field, just as the
        ' diesel grid pairs through _dTankSortUndo.
        UtilFuncs.BeforeGridSort(Of PropaneTank)(gridPTanks, _pTankSortUndo, "propane tank", gridPTanks.Cols(e.Col).Caption)
    End Sub

    Private Sub gridPTanks_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) _
        Handles gridPTanks.AfterSort
        AfterGridSort(Of PropaneTank)(gridPTanks, _pTankSortUndo)
    End Sub

    Private Sub gridPTanks_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gridPTanks.KeyDown
        ' Same key handling as the diesel grid, with a selector that returns the selected option's
        ' PropaneTanks.
        KeyDownOptionGrid(gridDesOpts, gridPTanks, Function(bdo As MicrogridDesignOption) bdo.PropaneTanks, e, "Propane Tank")
    End Sub

    Private Sub gridPTanks_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridPTanks.GetUnboundValue
        GetGridSpecColUnboundValue(Of PropaneTankSpec, PropaneTank)(gridPTanks, e)
    End Sub


    ''' <summary>
    ''' Tries the columns shared by all generators first. A False result means no specification or
    ''' reliability column matched, and the tanks column is then filled.
    ''' </summary>
    Private Sub gridDGens_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridDGens.GetUnboundValue
        If Not GetUnboundGeneratorValue(Of DieselGeneratorSpec, DieselGenerator)(gridDGens, e) Then
            Dim colTanks As Integer = gridDGens.Cols("TanksCol").Index
            Dim dGen As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridDGens, e.Row)

            ' The column check is needed because GetUnboundGeneratorValue also returns False for
            ' cells it did not fill. One tank shows that tank's StringID, several show a plural
            ' "Fuel Tank" phrase built from the count, and zero tanks leaves e.Value unset.
            If dGen IsNot Nothing AndAlso e.Col = colTanks Then
                If dGen.Tanks.Count = 1 Then
                    e.Value = dGen.Tanks(0).StringID
                ElseIf dGen.Tanks.Count > 1 Then
                    e.Value = MakePluralPhrase("Fuel Tank", dGen.Tanks.Count, False, True)
                End If
            End If
        End If
    End Sub

    Private Sub gridPGens_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridPGens.GetUnboundValue
        ' Same fallback as the diesel grid, applied to PropaneGenerator rows and their Tanks list.
        If Not GetUnboundGeneratorValue(Of PropaneGeneratorSpec, PropaneGenerator)(gridPGens, e) Then
            Dim colTanks As Integer = gridPGens.Cols("TanksCol").Index
            Dim pGen As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridPGens, e.Row)

            If pGen IsNot Nothing AndAlso e.Col = colTanks Then
                If pGen.Tanks.Count = 1 Then
                    e.Value = pGen.Tanks(0).StringID
                ElseIf pGen.Tanks.Count > 1 Then
                    e.Value = MakePluralPhrase("Fuel Tank", pGen.Tanks.Count, False, True)
                End If
            End If
        End If
    End Sub

    Private Sub gridNGGens_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridNGGens.GetUnboundValue
        ' Natural gas generators have no extra unbound columns, so only the shared generator
        ' helper runs.
        GetUnboundGeneratorValue(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(gridNGGens, e)
    End Sub


    Private Sub gridWGens_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridWGens.GetUnboundValue
        ' Wind rows reach the WindResource branch of the shared helper.
        GetUnboundGeneratorValue(Of WindGeneratorSpec, WindGenerator)(gridWGens, e)
    End Sub


    Private Sub gridHGens_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridHGens.GetUnboundValue
        GetUnboundGeneratorValue(Of HydroGeneratorSpec, HydroGenerator)(gridHGens, e)
    End Sub


    Private Sub gridSGens_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSGens.GetUnboundValue
        ' Solar rows reach the SolarResource branch of the shared helper.
        GetUnboundGeneratorValue(Of SolarGeneratorSpec, SolarGenerator)(gridSGens, e)
    End Sub

    ''' <summary>
    ''' Returns True only when the specification helper or the reliability helper handled the cell.
    ''' Otherwise it may fill a resource column and still returns False. Callers that add their own
    ''' columns must therefore check e.Col before writing.
    ''' </summary>
    Private Function GetUnboundGeneratorValue(Of SpecT As {Specification, IVoltageNode}, GenT As {Generator(Of SpecT)}) _
        (grid As C1FlexGrid, e As UnboundValueEventArgs) As Boolean

        If GetGridSpecColUnboundValue(Of SpecT, GenT)(grid, e) Then Return True
        If GetGridUnrelUnboundValue(grid, e) Then Return True

        ' These indexes are read from the solar, wind and hydro grids, whatever grid is passed in.
        ' The IsA checks below keep each index in use only when the row's generator is of the
        ' matching type. For a DieselGenerator row, all three checks fail whatever the column
        ' index is.
        Dim colSolarRes As Integer = gridSGens.Cols("SolarResource").Index
        Dim colWindRes As Integer = gridWGens.Cols("WindResource").Index
        Dim colHydroRes As Integer = gridHGens.Cols("HydroResource").Index

        Dim gen As GenT = GetBoundRowItem(Of GenT)(grid, e.Row)
        ' A row with no bound item, such as an empty new row, gets no value.
        If gen Is Nothing Then Return False

        If (e.Col = colSolarRes) AndAlso IsA(Of GenT)(gen, GetType(SolarGenerator), False) Then
            ' The row is fetched again as SolarGenerator because the generic GenT does not expose
            ' SolarResource. A missing resource is shown as an empty string rather than left
            ' unset.
            Dim sGen As SolarGenerator = GetBoundRowItem(Of SolarGenerator)(grid, e.Row)
            If sGen.SolarResource Is Nothing Then
                e.Value = String.Empty
            Else : e.Value = sGen.SolarResource.StringID
            End If
        ElseIf (e.Col = colWindRes) AndAlso IsA(Of GenT)(gen, GetType(WindGenerator), False) Then
            ' Wind case: same pattern, reading WindResource through a WindGenerator-typed fetch.
            Dim wGen As WindGenerator = GetBoundRowItem(Of WindGenerator)(grid, e.Row)
            If wGen.WindResource Is Nothing Then
                e.Value = String.Empty
            Else : e.Value = wGen.WindResource.StringID
            End If
        ElseIf (e.Col = colHydroRes) AndAlso IsA(Of GenT)(gen, GetType(HydroGenerator), False) Then
            ' Hydro case: same pattern, reading HydroResource through a HydroGenerator-typed
            ' fetch.
            Dim hGen As HydroGenerator = GetBoundRowItem(Of HydroGenerator)(grid, e.Row)
            If hGen.HydroResource Is Nothing Then
                e.Value = String.Empty
            Else : e.Value = hGen.HydroResource.StringID
            End If
        End If

        Return False
    End Function


    Private Sub gridBats_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridBats.GetUnboundValue
        ' Batteries have only specification and reliability unbound columns. The reliability
        ' helper is tried only when the specification helper did not handle the cell.
        If Not GetGridSpecColUnboundValue(Of BatterySpec, Battery)(gridBats, e) Then
            GetGridUnrelUnboundValue(gridBats, e)
        End If
    End Sub


    Private Sub gridUPSs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridUPSs.GetUnboundValue
        ' Uses the same order as the generators: specification, then reliability, then the UPS's
        ' own column. Each earlier step returns as soon as it handles the cell.
        If GetGridSpecColUnboundValue(Of UPSSpec, UninterruptiblePowerSupply)(gridUPSs, e) Then Return
        If GetGridUnrelUnboundValue(gridUPSs, e) Then Return

        Dim colLoad As Integer = gridUPSs.Cols("LoadSectionCol").Index
        Dim ups As UninterruptiblePowerSupply = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, e.Row)
        ' LoadSectionCol shows the UPS's LoadSection value. A row with no bound item is left
        ' unset.
        If ups IsNot Nothing AndAlso e.Col = colLoad Then e.Value = ups.LoadSection
    End Sub

    ''' <summary>
    ''' Reads the row's bound item as IUnreliable(Of FailureMode) and passes its FailureModes to the
    ''' overload below, which builds the text.
    ''' </summary>
    Private Function GetFailModeCellText(forGrid As C1FlexGrid, forRow As Integer) As String
        Dim umt As IUnreliable(Of FailureMode) = GetBoundRowItem(Of IUnreliable(Of FailureMode))(forGrid, forRow)
        Return GetFailModeCellText(umt.FailureModes)
    End Function

    Private Function GetFailModeCellText(failModes As Common.Collections.IReadOnlyCollection(Of FailureMode)) As String
        ' The cell shows only a count phrase for "Failure Mode", not the modes themselves.
        Return MakePluralPhrase("Failure Mode", failModes.Count, False, True)
    End Function


    ''' <summary>
    ''' Reads the row's bound item as IFragile and formats its FragilityCurves with the overload
    ''' below.
    ''' </summary>
    Private Function GetFragCurveCellText(forGrid As C1FlexGrid, forRow As Integer) As String
        Dim frt As IFragile = GetBoundRowItem(Of IFragile)(forGrid, forRow)
        Return GetFragCurveCellText(frt.FragilityCurves)
    End Function

    Private Function GetFragCurveCellText(fragCurves As Common.Collections.IReadOnlyDictionary(Of Hazard, FragilityCurve)) As String
        ' The dictionary holds at most one curve per Hazard key, so the count shown is the number
        ' of hazards that have a curve.
        Return MakePluralPhrase("Fragility Curve", fragCurves.Count, False, True)
    End Function


    ''' <summary>
    ''' The failure-mode and fragility-curve helpers run first, and a True result means the cell is
    ''' theirs. Otherwise the specification and baseline columns point _tSpecEditor at the
    ''' transformer, and SelectBaselineSpec tells the editor which of the two specifications is
    ''' being chosen.
    ''' </summary>
    Private Sub gridTransformers_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridTransformers.BeforeEdit

        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub


        Dim specCol As Integer = gridTransformers.Cols("SpecificationsCol").Index
        Dim baselineCol = gridTransformers.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridTransformers.Cols("FailModes").Index
        Dim fcCol As Integer = gridTransformers.Cols("FragCurves").Index

        Dim transf As Transformer = GetBoundRowItem(Of Transformer)(gridTransformers, e.Row)
        ' With no bound transformer, editing is cancelled only in the specification, failure-mode
        ' and fragility-curve columns. The baseline and any other columns stay editable.
        If IsNothing(transf) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _tSpecEditor.Transformer = transf
            _tSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _tSpecEditor.Transformer = transf
            _tSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            ' Reached only when the failure-mode helper did not claim this column. _fmEditor is
            ' shared by every grid here, so it is re-pointed at the current row on each edit. The
            ' fragility-curve column has no branch of its own.
            _fmEditor.Unreliable = transf
        End If
    End Sub


    ''' <summary>
    ''' Tank grids have no failure-mode or fragility-curve columns, so the shared helpers are not
    ''' called. An empty row blocks only the specification column.
    ''' </summary>
    Private Sub gridDTanks_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridDTanks.BeforeEdit
        Dim specCol As Integer = gridDTanks.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridDTanks.Cols("BaselineSpecCol").Index

        Dim dt As DieselTank = GetBoundRowItem(Of DieselTank)(gridDTanks, e.Row)
        If IsNothing(dt) Then e.Cancel = (e.Col = specCol) : Exit Sub
        If specCol = e.Col Then
            ' The same _dtSpecEditor serves both columns. Setting SelectBaselineSpec after the
            ' tank decides whether the baseline or the current specification is edited.
            _dtSpecEditor.DieselTank = dt
            _dtSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _dtSpecEditor.DieselTank = dt
            _dtSpecEditor.SelectBaselineSpec = True
        End If
    End Sub

    ''' <summary>
    ''' Propane tank version of the tank BeforeEdit logic, using _ptSpecEditor.
    ''' </summary>
    Private Sub gridPTanks_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPTanks.BeforeEdit
        Dim specCol As Integer = gridPTanks.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridPTanks.Cols("BaselineSpecCol").Index

        Dim pt As PropaneTank = GetBoundRowItem(Of PropaneTank)(gridPTanks, e.Row)
        If IsNothing(pt) Then e.Cancel = (e.Col = specCol) : Exit Sub
        If specCol = e.Col Then
            _ptSpecEditor.PropaneTank = pt
            _ptSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _ptSpecEditor.PropaneTank = pt
            _ptSpecEditor.SelectBaselineSpec = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the transformer pattern, with _swSpecEditor and the shared _fmEditor.
    ''' </summary>
    Private Sub gridSwitches_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSwitches.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub


        Dim specCol As Integer = gridSwitches.Cols("SpecificationsCol").Index
        Dim baselineCol = gridSwitches.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridSwitches.Cols("FailModes").Index
        Dim fcCol As Integer = gridSwitches.Cols("FragCurves").Index

        Dim sw As Switch = GetBoundRowItem(Of Switch)(gridSwitches, e.Row)
        ' As for transformers, a missing switch cancels only the specification, failure-mode and
        ' fragility-curve columns.
        If IsNothing(sw) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _swSpecEditor.Switch = sw
            _swSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _swSpecEditor.Switch = sw
            _swSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = sw
        End If
    End Sub

    ''' <summary>
    ''' Like the other equipment grids, it adds a tanks column that must also be cancelled when the
    ''' row has no generator.
    ''' </summary>
    Private Sub gridDGens_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridDGens.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub


        Dim specCol As Integer = gridDGens.Cols("SpecificationsCol").Index
        Dim fmCol As Integer = gridDGens.Cols("FailModes").Index
        Dim tanksCol As Integer = gridDGens.Cols("TanksCol").Index
        Dim baselineCol As Integer = gridDGens.Cols("BaselineSpecCol").Index
        Dim fcCol As Integer = gridDGens.Cols("FragCurves").Index

        Dim dg As DieselGenerator = GetBoundRowItem(Of DieselGenerator)(gridDGens, e.Row)
        If IsNothing(dg) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = tanksCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _dgSpecEditor.DieselGenerator = dg
            _dgSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _dgSpecEditor.DieselGenerator = dg
            _dgSpecEditor.SelectBaselineSpec = True
        ElseIf tanksCol = e.Col Then
            _dTankEditor.Selections = dg.Tanks
            _dTankEditor.IncludedDesignOptions = myMicrogrid.DesignOptions
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = dg
        End If
    End Sub

    ''' <summary>
    ''' Propane version of the diesel generator logic, using _pgSpecEditor, _pTankEditor and the
    ''' shared _fmEditor.
    ''' </summary>
    Private Sub gridPGens_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridPGens.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub

        Dim specCol As Integer = gridPGens.Cols("SpecificationsCol").Index
        Dim fmCol As Integer = gridPGens.Cols("FailModes").Index
        Dim tanksCol As Integer = gridPGens.Cols("TanksCol").Index
        Dim baselineCol As Integer = gridPGens.Cols("BaselineSpecCol").Index
        Dim fcCol As Integer = gridPGens.Cols("FragCurves").Index

        Dim pg As PropaneGenerator = GetBoundRowItem(Of PropaneGenerator)(gridPGens, e.Row)
        If IsNothing(pg) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = tanksCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _pgSpecEditor.PropaneGenerator = pg
            _pgSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _pgSpecEditor.PropaneGenerator = pg
            _pgSpecEditor.SelectBaselineSpec = True
        ElseIf tanksCol = e.Col Then
            ' The generator's Tanks and myMicrogrid's design options are handed to _pTankEditor in
            ' the same way as for diesel.
            _pTankEditor.Selections = pg.Tanks
            _pTankEditor.IncludedDesignOptions = myMicrogrid.DesignOptions
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = pg
        End If
    End Sub

    ''' <summary>
    ''' Natural gas generators follow the common pattern, with no tanks column.
    ''' </summary>
    Private Sub gridNGGens_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridNGGens.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub


        Dim specCol As Integer = gridNGGens.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridNGGens.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridNGGens.Cols("FailModes").Index
        Dim fcCol As Integer = gridNGGens.Cols("FragCurves").Index

        Dim ng As NaturalGasGenerator = GetBoundRowItem(Of NaturalGasGenerator)(gridNGGens, e.Row)
        ' With no bound row, only the specification, failure-mode and fragility-curve columns are
        ' blocked.
        If IsNothing(ng) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _ngSpecEditor.NaturalGasGenerator = ng
            _ngSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _ngSpecEditor.NaturalGasGenerator = ng
            _ngSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = ng
        End If
    End Sub

    ''' <summary>
    ''' Solar generators follow the common pattern, with _sgSpecEditor.
    ''' </summary>
    Private Sub gridSGens_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridSGens.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub

        Dim specCol As Integer = gridSGens.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridSGens.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridSGens.Cols("FailModes").Index
        Dim fcCol As Integer = gridSGens.Cols("FragCurves").Index

        Dim s As SolarGenerator = GetBoundRowItem(Of SolarGenerator)(gridSGens, e.Row)
        If IsNothing(s) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _sgSpecEditor.SolarGenerator = s
            _sgSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _sgSpecEditor.SolarGenerator = s
            _sgSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = s
        End If

    End Sub


    ''' <summary>
    ''' Wind generators follow the common pattern, with _wgSpecEditor.
    ''' </summary>
    Private Sub gridWGens_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridWGens.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub

        Dim specCol As Integer = gridWGens.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridWGens.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridWGens.Cols("FailModes").Index
        Dim fcCol As Integer = gridWGens.Cols("FragCurves").Index

        Dim wg As WindGenerator = GetBoundRowItem(Of WindGenerator)(gridWGens, e.Row)
        If IsNothing(wg) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _wgSpecEditor.WindGenerator = wg
            _wgSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _wgSpecEditor.WindGenerator = wg
            _wgSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = wg
        End If
    End Sub

    ''' <summary>
    ''' Hydro generators follow the common pattern, with _hgSpecEditor.
    ''' </summary>
    Private Sub gridHGens_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridHGens.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub

        Dim specCol As Integer = gridHGens.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridHGens.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridHGens.Cols("FailModes").Index
        Dim fcCol As Integer = gridHGens.Cols("FragCurves").Index

        Dim h As HydroGenerator = GetBoundRowItem(Of HydroGenerator)(gridHGens, e.Row)
        If IsNothing(h) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _hgSpecEditor.HydroGenerator = h
            _hgSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _hgSpecEditor.HydroGenerator = h
            _hgSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = h
        End If
    End Sub

    ''' <summary>
    ''' Batteries follow the common pattern, with _batSpecEditor.
    ''' </summary>
    Private Sub gridBats_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridBats.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub

        Dim specCol As Integer = gridBats.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridBats.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridBats.Cols("FailModes").Index
        Dim fcCol As Integer = gridBats.Cols("FragCurves").Index

        Dim b As Battery = GetBoundRowItem(Of Battery)(gridBats, e.Row)
        If IsNothing(b) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _batSpecEditor.Battery = b
            _batSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _batSpecEditor.Battery = b
            _batSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = b
        End If
    End Sub


    ''' <summary>
    ''' The UPS grid follows the common pattern, with _upsSpecEditor. LoadSectionCol has no branch
    ''' here, so its edits need no editor setup.
    ''' </summary>
    Private Sub gridUPSs_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridUPSs.BeforeEdit
        If fmGrid_BeforeEdit_For_FailModes(sender, e) Then Exit Sub
        If fmGrid_BeforeEdit_For_FragCurves(sender, e) Then Exit Sub

        Dim specCol As Integer = gridUPSs.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridUPSs.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridUPSs.Cols("FailModes").Index
        Dim fcCol As Integer = gridUPSs.Cols("FragCurves").Index

        Dim ups As UninterruptiblePowerSupply = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, e.Row)
        ' A missing UPS blocks the specification, failure-mode and fragility-curve columns,
        ' leaving LoadSectionCol and the baseline column editable.
        If IsNothing(ups) Then e.Cancel = (e.Col = specCol) OrElse (e.Col = fmCol) OrElse (e.Col = fcCol) : Exit Sub
        If specCol = e.Col Then
            _upsSpecEditor.UninterruptiblePowerSupply = ups
            _upsSpecEditor.SelectBaselineSpec = False
        ElseIf baselineCol = e.Col Then
            _upsSpecEditor.UninterruptiblePowerSupply = ups
            _upsSpecEditor.SelectBaselineSpec = True
        ElseIf fmCol = e.Col Then
            _fmEditor.Unreliable = ups
        End If
    End Sub

#End Region

End Class
