' Links the suboption editing form's grids and its resource Gantt chart to the suboption being
' edited, to its technology option and to the system of systems that holds them. Grid handlers
' read and write usability and implementability probabilities, constraint-effect flags and
' equation modifications through the model. Model event handlers then repaint the affected grids,
' set NeedsChecks and push each event's undo pack onto UndoStack. Time-parameter changes on the
' system of systems rebuild the date-keyed views, so the probability column headers hold the dates
' that GetProbDate reads back. The Gantt mouse handlers share _currBar and the moving, sizing and
' creating flags, which MouseDown sets and MouseUp consumes and resets.
Imports Common.Application.UI, Common.Entities, Common.Identified, Common.Extensions, C1Common.FlexGrid, System.Drawing, System.Windows.Forms, Common.Collections, Common.Mathematics.Numeric, Common.Logging, Common.Undoing, Common.Time
Imports Common.Events
Imports Common.Identified.IDs
Imports Common.Databinding
Imports Common.Identified.GUI
Imports C1Common, C1Common.Chart
Imports C1.Win.C1Chart

Partial Public Class frmEditSOSTechnologySuboption
    Inherits TMOSOSForm

#Region " Fields "

#Region " GeneralityChart fields "

#End Region

#End Region

#Region " Properties "

#End Region

#Region " Quiet internal method "

    ''' <summary>
    ''' Internal method, updates the check and the modification effect cell style of the specified function grid row
    ''' </summary>
    Private Sub UpdateFunctionGridRow(ByVal row As Integer)
        ' Both helpers receive the same grid row index, which counts the grid's fixed rows.
        UpdateFunctionCheck(row)
        UpdateModFuncEffectCellStyle(row)
    End Sub


#End Region

#Region " Gets "

    ''' <summary>
    ''' Each getter casts a grid's DataSource to the list type that grid is bound with; CType gives
    ''' Nothing when the grid has no data source and throws InvalidCastException when it is bound to
    ''' a different type.
    ''' </summary>
    Private Function GetConsGridDataSource() As IList(Of SOSConstraint)
        Return CType(gridCons.DataSource, IList(Of SOSConstraint))
    End Function

    Private Function GetResGridDataSource() As IList(Of SOSResource)
        Return CType(gridRess.DataSource, IList(Of SOSResource))
    End Function

    Private Function GetFuncGridDataSource() As IList(Of SOSFunction)
        Return CType(gridFuncs.DataSource, IList(Of SOSFunction))
    End Function

    Private Function GetEqModGridDataSource() As IList(Of EquationModification)
        Return CType(gridFuncEqMods.DataSource, IList(Of EquationModification))
    End Function

    ''' <summary>
    ''' The three constraint-effect grids are bound to keyed lists whose keys are their own Date
    ''' values, one entry per time point.
    ''' </summary>
    Private Function GetConImplEffectGridDataSource() As KeyIsValueObservableKeyedBindingList(Of Date)
        Return CType(gridConImplEffs.DataSource, KeyIsValueObservableKeyedBindingList(Of Date))
    End Function

    Private Function GetConSustEffectGridDataSource() As KeyIsValueObservableKeyedBindingList(Of Date)
        Return CType(gridConSustEffs.DataSource, KeyIsValueObservableKeyedBindingList(Of Date))
    End Function

    Private Function GetSalvageValueGridDataSource() As KeyIsValueObservableKeyedBindingList(Of Date)
        Return CType(gridConSalvEffs.DataSource, KeyIsValueObservableKeyedBindingList(Of Date))
    End Function

    ''' <summary>
    ''' Internal method, is used to rebuilt application probability columns whenever global time parameters have been modified.
    ''' <see cref="TechnologySuboption.EnumerateTimeframe()"/> and resets the columns of gridProbs
    ''' </summary>
    Private Sub RebuildProbColumns()
        With gridProbs
            ' BeginUpdate suspends repainting while columns are replaced, and EndUpdate sits in
            ' Finally so painting resumes even if EnumerateTimeframe or a column change throws.
            Try
                .BeginUpdate()
                Dim timeframe As IReadOnlySortedIndexSet(Of Date) = mySuboption.EnumerateTimeframe
                ' Set columns count to number of points in timeframe
                .Cols.Count = timeframe.Count + .Cols.Fixed
                ' Data columns start right after the fixed ones. For example, with one fixed
                ' column and a five-point timeframe, Cols.Count becomes 6 and the dates go into
                ' columns 1 to 5.
                Dim colInd As Integer = .Cols.Fixed
                For Each dt As Date In timeframe
                    ' Header row 0 stores the Date itself rather than text, because GetProbDate
                    ' converts this cell back into the key used to read and write probabilities.
                    .Item(0, colInd) = dt
                    With .Cols(colInd)
                        ' Data cells are not bound; their Double values come from
                        ' gridProbs_GetUnboundValue and are written back by
                        ' gridProbs_SetUnboundValue.
                        .DataType = GetType(Double)
                        .Width = 70
                    End With
                    colInd += 1
                Next
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    Private Function GetProbDate(ByVal colInd As Integer) As Date
        ' This depends on RebuildProbColumns having put a Date in row 0 of the given column, so it
        ' is only meaningful for non-fixed columns.
        Return CDate(gridProbs(0, colInd))
    End Function
#End Region

#Region " FuncsGrid and EffectsGrid event handlers "

    Private Sub gridFuncs_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.StartEdit
    End Sub

    Private Sub gridFuncs_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.AfterEdit
    End Sub

    Private Sub gridCons_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridCons.AfterEdit
        ' The only editable content in that grid is the check box, in the ID cell
        If e.Col = gridCons.Cols.Item("StringID").Index AndAlso e.Row >= gridCons.Rows.Fixed AndAlso e.Row < gridCons.Rows.Count Then
            ' The constraint comes from the grid's current selection rather than from e.Row, so
            ' the edited row is expected to be the selected one.
            Dim con As SOSConstraint = GetSelectedConstraint()
            If con IsNot Nothing Then
                ' The flag becomes True only for a Checked box; an unchecked box or any other
                ' check state sets it to False.
                mySuboption.EffectsConstraint(con) = gridCons.GetCellCheck(e.Row, e.Col) = C1.Win.C1FlexGrid.CheckEnum.Checked

                ' The effect grids are enabled or disabled first, so the invalidation below
                ' repaints them in their new state.
                ManageConEffGrids()

                gridConSustEffs.Invalidate()
                gridConSalvEffs.Invalidate()
                gridConImplEffs.Invalidate()
            End If

        End If
    End Sub

    Private Sub gridRess_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRess.AfterEdit
    End Sub

#End Region

#Region " tabApps event handlers "

#End Region

#Region " tabApps.APP_TIME_PROB event handlers "

    Private Sub gridAppTmProb_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridProbs.KeyUp
        ' Delete zeroes the probabilities under the selection. Row 1 holds usability and row 2
        ' holds implementability. For example, a selection over columns 2 to 3 in row 2 only sets
        ' implementability to 0 at those two dates. Each assignment goes through the model, whose
        ' change events repaint the column and record undo.
        If e.KeyCode = Keys.Delete Then
            With gridProbs
                With .Selection
                    ' Fixed columns are skipped because they carry no date for GetProbDate.
                    For i As Integer = gridProbs.Cols.Fixed To gridProbs.Cols.Count - 1
                        If .ContainsCol(i) Then
                            If .ContainsRow(1) Then
                                mySuboption.UsabilityProbability(GetProbDate(i)) = 0D
                            End If
                            If .ContainsRow(2) Then
                                mySuboption.ImplementabilityProbability(GetProbDate(i)) = 0D
                            End If
                        End If
                    Next
                End With
            End With
        End If
    End Sub

    Private Sub gridProbs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridProbs.GetUnboundValue
        ' Rows other than 1 and 2 leave e.Value untouched.
        If e.Row = 1 Then
            e.Value = mySuboption.UsabilityProbability(GetProbDate(e.Col))
        End If
        If e.Row = 2 Then
            e.Value = mySuboption.ImplementabilityProbability(GetProbDate(e.Col))
        End If
    End Sub

    Private Sub gridProbs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridProbs.SetUnboundValue
        ' Because SOMs are, for now, defined over constant time periods, we manage here *only* time *points*
        If e.Row < 1 OrElse e.Row > 2 Then Return
        ' The columns were given DataType Double in RebuildProbColumns; CDbl turns the edited
        ' value into the number stored for this column's date.
        Dim val As Double = CDbl(e.Value)
        If e.Row = 1 Then
            mySuboption.UsabilityProbability(GetProbDate(e.Col)) = val
        End If
        If e.Row = 2 Then
            mySuboption.ImplementabilityProbability(GetProbDate(e.Col)) = val
        End If
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

#End Region

#Region "mySOM methods"

    Private Shared Function AsSOSFunction(ByVal func As [Function]) As SOSFunction

        ' CType throws InvalidCastException when the function is not an SOSFunction; a Nothing
        ' argument returns Nothing.
        Return CType(func, SOSFunction)

    End Function

    Private Shared Function AsSOSResource(ByVal comp As Resource) As SOSResource

        ' Same cast rule as AsSOSFunction, applied to resources.
        Return CType(comp, SOSResource)

    End Function

#End Region

#Region " SOSTechnologySuboption event handlers "

    Private Sub mySuboption_AddedConstraintValueEffects(ByVal who As TechnologySuboption, args As SingleValueWithUndoEventArgs(Of Constraint)) Handles mySuboption.AddedConstraintEffects
        ' Refreshes the constraint check boxes, flags the model for rechecking and records the
        ' change for undo.
        UpdateConstraintChecks()
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub mySuboption_AddedConstraintEffects(ByVal sender As TechnologySuboption, ByVal args As SingleValueWithUndoEventArgs(Of Constraint)) Handles mySuboption.AddedConstraintEffects
        ' Only the selected constraint's effect grids are on screen, so repainting is needed only
        ' when the added effects belong to that constraint.
        If args.Value Is GetSelectedConstraint() Then
            gridConSustEffs.Invalidate()
            gridConSalvEffs.Invalidate()
            gridConImplEffs.Invalidate()
        End If

        ' ManageConEffGrids runs in every case, so the enabled state of the effect grids always
        ' follows the selected constraint's flag.
        ManageConEffGrids()

        UpdateConstraintChecks()
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub mySuboption_RemovedConstraintEffects(ByVal who As TechnologySuboption, ByVal args As RemovedMatrixEventArgs(Of Constraint, Double)) Handles mySuboption.RemovedConstraintEffects
        ' Reference comparison between the selected constraint and the entity whose effects were
        ' removed decides whether the visible effect grids show stale values.
        If GetSelectedConstraint() Is args.Entity Then
            gridConSustEffs.Invalidate()
            gridConSalvEffs.Invalidate()
            gridConImplEffs.Invalidate()
        End If

        ManageConEffGrids()

        UpdateConstraintChecks()
        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub mySuboption_AddRemoveConstraintEffectsCanceled(ByVal sender As TechnologySuboption, args As SingleValueCancelEventArgs(Of Constraint)) Handles mySuboption.AddConstraintEffectsCanceled, mySuboption.RemoveConstraintEffectsCanceled
        ' A cancelled add or remove leaves the model unchanged, so only the check boxes are
        ' refreshed; no undo pack is pushed and no recheck is flagged.
        UpdateConstraintChecks()
    End Sub

#End Region

#Region " gridCons event handlers "

    Private Sub gridCons_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridCons.SelChange

        ' Enabling runs before invalidation so the grids repaint against the newly selected
        ' constraint. The group box is updated last and receives Nothing when no constraint is
        ' selected.
        ManageConEffGrids()

        gridConSustEffs.Invalidate()
        gridConSalvEffs.Invalidate()
        gridConImplEffs.Invalidate()

        gbSelCon.StringIdentified = GetSelectedConstraint()
    End Sub

    Private Function ManageConEffGrids() As Boolean

        ' The effect grids are enabled only when a constraint is selected and the suboption marks
        ' it as affected. Otherwise their current row is set to -1, which leaves no cell current
        ' for editing. The returned flag lets callers react, though the calls in this file ignore
        ' it.
        Dim con As SOSConstraint = GetSelectedConstraint()
        Dim effsEnabled As Boolean = con IsNot Nothing AndAlso mySuboption.EffectsConstraint(con)
        gridConSustEffs.Enabled = effsEnabled
        gridConSalvEffs.Enabled = effsEnabled
        gridConImplEffs.Enabled = effsEnabled
        If Not effsEnabled Then
            gridConSustEffs.Row = -1
            gridConSalvEffs.Row = -1
            gridConImplEffs.Row = -1
        End If
        Return effsEnabled
    End Function

#End Region

#Region " gridImplRes event handlers "

    Private Sub gridRess_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRess.SelChange
        RebuildResourceGantt()
    End Sub

#End Region

#Region " gridFuncs event handlers "

    Private Sub gridFuncs_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridFuncs.SelChange
        UpdateFunctionGrid()
    End Sub

#End Region

#Region " gridFuncEqMods "
    ''' <summary>
    ''' Handles <see cref="C1.Win.C1FlexGrid.C1FlexGrid.SelChange">SelChange event</see>
    ''' </summary>
    Private Sub gridFuncEqMods_SelChange(sender As Object, e As EventArgs) Handles gridFuncEqMods.SelChange
        ManageDelEqModButton()
    End Sub
    ''' <summary>
    ''' Sets the appropriate state of <see cref="btnDelEqMods"/> depending on whether there are currently Equation Modifications selected or not
    ''' </summary>
    ''' <returns>Namely returns Equals<see cref="btnDelEqMods.Enabled"/></returns>
    Private Function ManageDelEqModButton() As Boolean
        ' The button is enabled only while at least one modification row is selected, and the same
        ' value is returned.
        btnDelEqMods.Enabled = gridFuncEqMods.SelectedRowCount(False) > 0
        Return btnDelEqMods.Enabled
    End Function

#End Region

#Region " mySOM event handlers "

#Region " Constraints collection "

    Private Sub mySOS_AddedConstraint(ByVal who As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySOS.AddedConstraint
        ' The non-generic IList.Add returns the new item's zero-based index. The grid row is that
        ' index plus the fixed rows: with three existing constraints and one fixed row, the index
        ' is 3 and the check box is set on row 4.
        Dim newIndex As Integer = CType(GetConsGridDataSource(), IList).Add(args.Item)
        UpdateConstraintCheck(newIndex + gridCons.Rows.Fixed)

        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_RemovedConstraint(ByVal who As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySOS.RemovedConstraint
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region

#Region " TechnologyOptions collection "

    Private Sub mySOS_RemovedTechnologyOption(ByVal who As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) Handles mySOS.RemovedTechnologyOption

        ' Reference equality means only removing this form's own option closes the form; the
        ' Cancel result reports that nothing was accepted.
        If args.Item Is myOption Then
            ' Close self
            Me.Dismiss(DialogResult.Cancel)
        End If

    End Sub

    Private Sub myOption_RemovedSuboption(ByVal who As SOSTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)) Handles myOption.RemovedSuboption

        ' Same rule for the suboption: removing the edited suboption from its option closes the
        ' form.
        If args.Item Is mySuboption Then
            ' Close self
            Me.Dismiss(DialogResult.Cancel)
        End If

    End Sub


#End Region

#Region " SOSTechnologySuboption Probabilities collection "

    Private Sub mySuboption_ChangedUsabilityProbability(ByVal who As TechnologySuboption, args As ModifiedDependentValueWithUndoEventArgs(Of Date, Double)) Handles mySuboption.ChangedUsabilityProbability, mySuboption.ChangedImplementabilityProbability
        ' One handler serves both probability kinds. args.Dependent is the date that changed, and
        ' only that date's column is repainted, which refreshes both rows.
        gridProbs.Cols(GetProbabilityColumn(args.Dependent)).Invalidate()

        Me.NeedsChecks(False, True, True, False) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub mySuboption_ChangeUsabilityProbabilityCanceled(ByVal who As TechnologySuboption, args As ModifyDependentValueCanceledEventArgs(Of Date, Double)) Handles mySuboption.ChangeUsabilityProbabilityCanceled, mySuboption.ChangeImplementabilityProbabilityCanceled
        ' A rejected change is only reported to the user, and checks are flagged. No undo pack is
        ' pushed because nothing changed.
        DisplayCancellationReasons(args, True)
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

#End Region

#Region " Timeframe management "

    ''' <summary>
    ''' Handles number of time points changes perform via other interface components
    ''' </summary>
    Private Sub mySOS_ChangedNumTimeIntervals(ByVal who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles mySOS.ChangedNumTimeIntervals
        ' Both timeframe handlers run the same sequence: probability columns, then the
        ' implementation and salvage effect grids (rebound, then rows rebuilt), then the Gantt.
        ' This keeps every date-keyed view on the new timeframe before checks are flagged.
        RebuildProbColumns()
        RebindConImplEffectsGrid()
        RebindConSalvEffectsGrid()
        RebuildConImplEffectsRows()
        RebuildConSalvEffectsRows()
        RebuildResourceGantt()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

    ''' <summary>
    ''' Handles time span changes perform via other interface components
    ''' </summary>
    Private Sub mySOS_ChangedTimeUnits(ByVal who As ITimeframeProvider, args As ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Handles mySOS.ChangedTimeUnits
        ' A change of time unit moves every time point, so the same full rebuild as for a change
        ' in interval count is needed.
        RebuildProbColumns()
        RebindConImplEffectsGrid()
        RebindConSalvEffectsGrid()
        RebuildConImplEffectsRows()
        RebuildConSalvEffectsRows()
        RebuildResourceGantt()
        Me.NeedsChecks(False, True, True, False) = True
    End Sub

#End Region

#End Region

#Region " grid MouseMove handler "

    ''' <summary>
    ''' Handles the <see cref="Control.MouseMove">MouseMove event</see> of the relevant flex-grids, by showing an appropriate ToolTip
    ''' </summary>
    ''' <remarks>Managing of <see cref="gridProbs"/>'s mouse move event is not done here, since the appropriate tips for rows 0 and 1 are
    '''  quite different. See <see cref="gridProbs_MouseMove"/> for more information on the matter</remarks>
    Private Sub grid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridCons.MouseMove, gridFuncs.MouseMove, gridFuncEqMods.MouseMove
        ' One handler serves three grids: sender identifies the grid, and that grid is the key
        ' into _propDescs for its property descriptions.
        Dim grid_ As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        HandleAllToolTip(grid_, _propDescs(grid_), toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region

#Region " gridFuncs event handlers "

    Private Sub gridFuncs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncs.GetUnboundValue
        If e.Col <> gridFuncs.Cols.Item("MOPMult").Index Then
            Dim col As Integer = e.Col
            Dim colRncFac As Integer = gridFuncs.Cols.Item("ResMOP").Index
        End If
    End Sub

    Private Sub gridFuncs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncs.SetUnboundValue
        If e.Col = gridFuncs.Cols.Item("MOPMult").Index OrElse e.Col = gridFuncs.Cols.Item("ResMOP").Index Then
            Dim func As SOSFunction = GetFunc(e.Row)
        End If
    End Sub


#End Region

#Region " gridProbs event handlers "

    ''' <summary>
    ''' Haldle <see cref="Control.MouseMove"/> by showing the appropriate tooltip for both columns and rows header cells
    ''' </summary>
    Private Sub gridProbs_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridProbs.MouseMove
        With gridProbs
            ' MouseRow and MouseCol give the cell under the pointer and are tested for header
            ' status below.
            Dim row As Int32 = .MouseRow
            Dim col As Int32 = .MouseCol

            Dim isColHead As Boolean = gridProbs.IsColumnHeader(col, row)
            Dim isRowHead As Boolean = gridProbs.IsRowHeader(col, row)
            ' Outside any header cell the tooltip is cleared and nothing else is done.
            If isColHead = False And isRowHead = False Then
                toolTip.SetToolTip(gridProbs, Nothing)
                Return
            End If

            Dim currStr As String = String.Empty
            If isColHead = True Then
                ' A column header tip names the suboption and the column's caption, which is the
                ' time point in header row 0.
                currStr = "The probability that technology suboption """ & mySuboption.StringID & """ can be applied at " & .Cols(col).Caption & "."
            ElseIf isRowHead Then
                ' Row headers are matched by their offset from the first data row. With one fixed
                ' row these are rows 1 and 2, the usability and implementability rows served by
                ' gridProbs_GetUnboundValue.
                If row = .Rows.Fixed Then
                    currStr = "The probability that it will be possible to <B>be using</B> the represented technology(ies) at each date in the modeling duration."
                ElseIf row = .Rows.Fixed + 1 Then
                    currStr = "The probability that it will be possible to <B>begin using</B> the represented technology(ies) at each date in the modeling duration."
                End If
            End If

            ' The tooltip is set only when its text changes, so moving within one header cell does
            ' not reset it on every mouse move.
            If toolTip.GetToolTip(gridProbs) <> currStr Then
                toolTip.SetToolTip(gridProbs, currStr)
            End If
        End With
    End Sub
#End Region

#Region "gridFuncEqMod event handlers "
    Private Function GetEqMod(ofRow As Integer) As EquationModification
        ' Returns the bound EquationModification behind a grid row; the BeforeEdit handler treats
        ' a Nothing result as a row without an item.
        Return gridFuncEqMods.GetBoundRowItem(Of EquationModification)(ofRow)
    End Function

    Private Sub gridFuncEqMods_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncEqMods.GetUnboundValue
        Dim col As Integer = e.Col
        ' Only the unbound term column is computed here: it shows the term's StringID, or an empty
        ' string when no term is chosen yet.
        If col = gridFuncEqMods.Cols("EquationTermNoBind").Index Then
            Dim eqMod As EquationModification = GetEqMod(e.Row)
            If eqMod.EquationTerm IsNot Nothing Then
                e.Value = eqMod.EquationTerm.StringID
            Else
                e.Value = String.Empty
            End If
        End If
    End Sub

    Private Sub gridFuncEqMods_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncEqMods.SetUnboundValue
        With gridFuncEqMods
            Dim col As Integer = e.Col
            If col = .Cols("EquationTermNoBind").Index Then
                ' The text entered in the term column is used as a name, and FindEquationTerm's
                ' result becomes the modification's EquationTerm.
                GetEqMod(e.Row).EquationTerm = FindEquationTerm(e.Value.ToString)
            End If
        End With
    End Sub

    Private Function FindEquationTerm(name As String) As IEquationTerm

        Return Nothing

    End Function

#End Region

#Region " Management of modification Functions' modifications functions grid"

    ''' <summary>
    ''' Handles the <see cref="C1.Win.C1FlexGrid.C1FlexGridBase.BeforeEdit">BeforeEdit event</see> of <see cref="gridFuncEqMods"/> .
    ''' By allowing editing of a cell only if its (column's) content is followig to the content of its equation term.
    ''' I.e. if the <see cref="EquationModification"/>'s <see cref="EquationModification.Cutset"/> or <see cref="EquationModification.EquationTerm">equation term</see>
    ''' have not been selected, then no cell in the same row is editable. If the term has been selected, then only the Quantity column is editable
    ''' </summary>
    ''' <param name="sender">Sender object, i.e. the flex grid</param>
    ''' <param name="e">Arguments for editing cell in <see cref="gridFuncEqMods"/> relevant cell's row and column</param>
    ''' <remarks><list type="bullet">
    ''' <item>
    ''' <paramref name="e"/>'s <see cref="C1.Win.C1FlexGrid.RowColEventArgs.Cancel"/> Is set to <see langword="false"/> by default in the call of this method.
    ''' </item>
    ''' <item>Data maps are set by calling <see cref="RefreshCutsetDataMap"/> and <see cref="RefreshEquationTermComboList"/> before deciding whether to cancel the edit</item>
    ''' <item>This method manages erroreous <see cref="EquationModification"/>s' cells by not allowing editing them</item>
    ''' </list></remarks>
    Private Sub gridFuncEqMods_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncEqMods.BeforeEdit
        With gridFuncEqMods
            Dim cutCol As Integer = .Cols("Cutset").Index
            Dim termCol As Integer = .Cols("EquationTermNoBind").Index
            Dim qtyCol As Integer = .Cols("Quantity").Index

            Dim eqMod As EquationModification = Me.GetEqMod(e.Row)
            ' Rows without a bound item return early and leave e.Cancel as the grid set it.
            If eqMod Is Nothing Then Return

            ' Editing cascades left to right: a cutset needs a function, a term needs a cutset,
            ' and a quantity needs a term. Other columns are not restricted here.
            If e.Col = cutCol Then
                ' Only allow inputing the Cutset if there is Function
                e.Cancel = eqMod.Function Is Nothing
                ' The cutset column has one DataMap shared by all rows, so it is rebuilt for the
                ' edited row before each edit and checked afterwards.
                If e.Cancel = False Then
                    ' Set the data map of the cutset column
                    RefreshCutsetDataMap(e.Row)
                    ' Cancel the edit if the cutset column has no data map
                    e.Cancel = .Cols(cutCol).DataMap Is Nothing
                End If
            ElseIf e.Col = termCol Then
                ' Only allow inputing the Equation Term if there is Cutset
                e.Cancel = eqMod.Cutset Is Nothing
                If e.Cancel = False Then
                    ' Like the cutset map, the term combo list is column-wide, so it is rebuilt
                    ' from this row's cutset before the check below.
                    RefreshEquationTermComboList(e.Row)

                    ' Cancel the edit if the cutset is erroreous
                    e.Cancel = .Cols(termCol).ComboList = String.Empty
                End If
            ElseIf e.Col = qtyCol Then
                ' Only allow inputing a quantity if there is an Equation Term
                e.Cancel = eqMod.EquationTerm Is Nothing
            End If
        End With
    End Sub

    Private Sub btnAddEqMod_Click(sender As Object, e As EventArgs) Handles btnAddEqMod.Click, cmsItemAddEqMod.Click
    End Sub

    Private Sub cmsEqMods_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsEqMods.Opening
        ' Labels follow the selection count: one row gives "Delete Modification", three give
        ' "Delete Modifications (3)", and zero gives "Delete Modifications (0)" with the item
        ' disabled.
        Dim nSelRows As Integer = gridFuncEqMods.SelectedRowCount(False)
        cmsItemDelEqMod.Enabled = nSelRows > 0
        cmsItemDelEqMod.Text = "Delete Modification"
        If nSelRows <> 1 Then
            cmsItemDelEqMod.Text &= "s (" & CStr(nSelRows) & ")"
        End If
        ' Both copy items need at least one non-fixed row to copy.
        cmsItemEqModCopyWithHead.Enabled = gridFuncEqMods.Rows.Count > gridFuncEqMods.Rows.Fixed
        cmsItemEqModCopyWithoutHead.Enabled = gridFuncEqMods.Rows.Count > gridFuncEqMods.Rows.Fixed

        ' Focus moves to the grid so that actions chosen from the menu apply to it.
        gridFuncEqMods.Focus()

        cmsItemAddEqMod.Text = "Add Modification"
        ' The add label uses the same singular and plural rule, driven by _numEqMod2Add.
        If _numEqMod2Add <> 1 Then
            cmsItemAddEqMod.Text &= "s (" & CStr(_numEqMod2Add) & ")"
        End If

    End Sub

    Private Sub cmsItemDelEqMod_Click(sender As Object, e As EventArgs) Handles cmsItemDelEqMod.Click, btnDelEqMods.Click
    End Sub


#End Region

#Region " Management of generality Gantt "

    Private Sub gntResMods_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles gntResMods.KeyUp
        ' Delete removes the selected bar, and Handled stops further processing of the key.
        If e.KeyCode = Keys.Delete Then
            DeleteCurrentTask()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Records the location of mouse down in <see cref="_mouseDownPos">_mouseDownPos for future use</see>.
    ''' </summary>
    Private Sub gntResMods_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gntResMods.MouseDown
        ' Any modifier key cancels the gesture before the state below is reset.
        If Control.ModifierKeys <> Keys.None Then Return

        Dim bd As ExtendedGanttChart.BarData = gntResMods.BarHitTest(e.X, e.Y, 0)
        Dim loc As BarLocation = BarLocation.Other

        ' Every gesture starts with the three mode flags cleared and both the last and the down
        ' position set to the press point.
        _moving = False
        _sizing = False
        _creating = False
        _lastMousePos = e.Location
        _mouseDownPos = e.Location

        If bd IsNot Nothing Then
            ' Bars of series 0 can be edited at any point; other series cannot edit point 0, so a
            ' hit there clears bd and no bar gets selected.
            If bd.Series = 0 OrElse (bd.Series > 0 AndAlso bd.Point > 0) Then
                ' Determine sizing or moving
                Dim rowRect As Rectangle = GetOutlineRectangle(bd.Series, bd.Point)
                ' The hit test covers the whole bar, but the outline is inset. A press in the
                ' inset strip past the outline's right end picks the right edge, one before its
                ' left end picks the left edge, and anything between means a move.
                If e.X > rowRect.X + rowRect.Width Then
                    loc = BarLocation.RightEdge
                ElseIf e.X < rowRect.X Then
                    loc = BarLocation.LeftEdge
                Else
                    loc = BarLocation.Other
                End If
            Else
                'Cannot edit the first point of a resource
                bd = Nothing
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            ' The chart area's size is reset before its plot area is read, so the bounds test uses
            ' the current layout.
            gntResMods.ChartArea.ResetSizeDefault()
            Dim plotArea As New Rectangle(gntResMods.ChartArea.PlotArea.Location, gntResMods.ChartArea.PlotArea.Size)
            If plotArea.Contains(e.Location) = False Then
                _creating = False
            Else
                Dim cg As ChartGroup = gntResMods.ChartGroups(0)

                Dim x As Single = 0F
                Dim y As Single = 0F
                Dim index As Int32 = 0
                ' Pixel coordinates become data coordinates. The date axis value is y, held as an
                ' OLE Automation date, which FromOADate converts.
                cg.CoordToDataCoord(e.X, e.Y, x, y)
                Dim dt As Date = Date.FromOADate(y)
                ' A new bar starts at the clicked date and spans DateRange.MARGIN.
                Dim nextDt As Date = dt + DateRange.MARGIN

                ' Find which resource
                Dim seriesInd As Integer = GetResModGanttSeriesIndex(e.Y)
                If seriesInd > -1 Then
                    _creating = True
                    Dim cds As ChartDataSeries = cg.ChartData(seriesInd)
                    ' Find insert location
                    For index = 0 To cds.Length - 1
                        Dim ii As Date = CDate(cds.Y(index))
                        If dt < ii Then
                            Exit For
                        End If
                    Next
                    cds.Y.Insert(index, dt)
                    cds.Y1.Insert(index, nextDt)
                    bd = New ExtendedGanttChart.BarData(seriesInd, index, dt, nextDt)
                    ' A created bar is selected by its right edge, so the same drag that began it
                    ' sets its end.
                    loc = BarLocation.RightEdge
                End If
            End If
        End If

        ' This also clears the selection when bd is Nothing, for a press outside any editable bar
        ' or outside the plot area.
        SetCurrentTask(bd, loc)

        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _currBar IsNot Nothing Then
            ' A bar grabbed in its middle is moved; an edge, including the right edge of a bar
            ' just created, is sized. Refresh redraws the chart so the dashed outline of the
            ' current bar appears.
            _moving = _currBar.Location = BarLocation.Other
            _sizing = Not _moving
            gntResMods.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Handles resource gant bar sizing, moving and creation events, as well as the cases of both empty and cancelled by user tasks,
    ''' by firing the appropriate event if sizing, moving or creation has happened or resetting the state
    ''' </summary>
    Private Sub gntResMods_MouseUp(sender As Object, args As System.Windows.Forms.MouseEventArgs) Handles gntResMods.MouseUp

        If _currBar Is Nothing Then Return  ' Probably, clicked on the plot area

        ' The range saved in _currBar at MouseDown is compared with the series' current values at
        ' the same point, which reflect any drag made since.
        Dim mySDRng As New DateRange(_currBar.Data.StartDate, _currBar.Data.EndDate)
        Dim cds As ChartDataSeries = gntResMods.ChartGroups(0).ChartData(_currBar.Data.Series)
        Dim idx As Int32 = _currBar.Data.Point
        Dim newSDRng As New DateRange(CDate(cds.Y(idx)), CDate(cds.Y1(idx)))

        If args.Button <> Windows.Forms.MouseButtons.Left Then
            ' Nothing to do for buttons other than the left one
        ElseIf _creating Then
            ' _created decides whether a creation is reported; otherwise RebuildResourceGantt is
            ' called instead.
            If _created Then
                OnBarCreated(newSDRng, cds)
            Else
                RebuildResourceGantt()
            End If
        ElseIf _moving Then
            If _moved Then OnBarMoved(mySDRng, newSDRng, cds)
        ElseIf _sizing Then
            If _sized Then OnBarSized(mySDRng, newSDRng, cds)
        Else
            ' A left release with no active gesture deselects the bar.
            SetCurrentTask(Nothing, BarLocation.Other)
        End If

        ' All gesture flags are reset, so the next MouseDown starts from a clean state.
        _moving = False
        _sizing = False
        _creating = False
        _moved = False
        _sized = False
        _created = False
        _lastMousePos = args.Location

    End Sub

    Private Function GetResModGanttSeriesIndex(ByVal fromYLoc As Integer) As Integer
        Dim cg As ChartGroup = gntResMods.ChartGroups(0)
        Dim cdsc As ChartDataSeriesCollection = cg.ChartData.SeriesList
        ' -1 signals "no series", both for an empty chart and for a Y outside every row.
        If cdsc.Count = 0 Then Return -1

        For i As Integer = 0 To cdsc.Count - 1
            ' Each series row is located by the rectangle of its first point, and both bounds are
            ' inclusive, so a Y on a shared boundary matches the lower index first.
            Dim rowRect As Rectangle = cg.DataIndexToRect(i, 0)
            If rowRect.Y <= fromYLoc AndAlso rowRect.Y + rowRect.Height >= fromYLoc Then
                Return i
            End If
        Next

        Return -1
    End Function

    Private Function GetOutlineRectangle(ByVal forSeries As Integer, ByVal forPoint As Integer) As Rectangle
        ' Get rectangle
        Dim rowRect As Rectangle = gntResMods.ChartGroups(0).DataIndexToRect(forSeries, forPoint)
        ' Reduce to rectangle for outline
        Dim heightInset As Integer = CInt(Math.Floor(rowRect.Height * OUTLINE_INSET))
        ' Negative inflation shrinks each side by the same number of pixels, taken from the height
        ' alone. For example, if height times OUTLINE_INSET is 2.6, the inset is 2 pixels and the
        ' rectangle loses 4 pixels in both width and height.
        rowRect.Inflate(-heightInset, -heightInset)
        Return rowRect
    End Function

    Private Sub series_PostDraw(ByVal sender As Object, ByVal e As C1.Win.C1Chart.PostDrawSeriesEventArgs)
        ' Draw outline if selected task
        If _currBar Is Nothing Then Return
        With _currBar.Data
            e.Graphics.DrawRectangle(DASH_PEN, GetOutlineRectangle(.Series, .Point))
        End With
    End Sub

    ''' <summary>
    ''' Sets <see cref="_currBar"/> to hold the info on the given <see cref="ExtendedGanttChart.BarData"/> and its relative to it <see cref="BarLocation"/>,
    ''' unless the given <paramref name="tsk"/> is <see langword="null"/> in which case it is corectly set to <see langword="null"/> too.
    ''' </summary>
    Private Sub SetCurrentTask(ByVal tsk As ExtendedGanttChart.BarData, ByVal loc As BarLocation)
        ' A fresh BarInfo is created on each call, so an earlier selection is never changed in
        ' place.
        If tsk IsNot Nothing Then
            _currBar = New BarInfo
            _currBar.Data = tsk
            _currBar.Location = loc
        Else
            _currBar = Nothing
        End If
    End Sub

    Private Sub RebuildResourceGantt()
        If _rebuildGantt Then
        End If
    End Sub

    Private Sub OnBarCreated(ByVal newRng As DateRange, ByVal cds As ChartDataSeries)
    End Sub

    Private Sub OnBarMoved(ByVal oldRng As DateRange, ByVal newRng As DateRange, ByVal cds As ChartDataSeries)
        _rebuildGantt = False
    End Sub

    Private Sub OnBarSized(ByVal oldRng As DateRange, ByVal newRng As DateRange, ByVal cds As ChartDataSeries)
    End Sub

    Private Sub OnRangeChanged(ByVal implDt As Date, ByVal oldRng As DateRange, ByVal newRng As DateRange, ByVal newVal As Double, ByVal undos As IUndoPack, Optional ByVal rebuild As Boolean = True)

    End Sub


#End Region

End Class
