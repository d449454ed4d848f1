' Connects the grids of the technology-suboption editor to the suboption, its option and the
' model, in both directions. A constraint selected in gridCons drives three date-by-date effect
' grids (sustainment, implementation, salvage), whose unbound cells read and write value modifiers
' on mySuboption keyed by constraint, row date and column date. Edits go through mySuboption, and
' its change events repaint the affected grids, flag re-checks through NeedsChecks and push each
' event's undo pack onto UndoStack. The probabilities grid has one column per timeframe date and
' is rebuilt when the model's interval count or time units change. Removing the edited option or
' suboption closes the form with Cancel.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1Chart
Imports C1Common.FlexGrid

Imports Common.Time
Imports Common.Collections
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Events
Imports Common.Logging
Imports Common.Application.GUI


Partial Public Class frmEditModelTechnologySuboption
  Inherits TMOModelForm

  ''' <summary>
  ''' Writes an edited sustainment-effect cell back to the suboption. Column 0 and rows outside the
  ''' data rows are ignored, and nothing is written unless a constraint is selected and the
  ''' suboption effects it. A cleared cell (Nothing) takes the constraint effect's
  ''' DefaultSustainmentEffect, so clearing a cell resets it to the default instead of failing to
  ''' parse.
  ''' </summary>
  Private Sub gridConSustEffs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConSustEffs.SetUnboundValue
    If Not (e.Col >= 1 AndAlso e.Col < gridConSustEffs.Cols.Count AndAlso e.Row >= gridConSustEffs.Rows.Fixed AndAlso e.Row < gridConSustEffs.Rows.Count) Then Return
    Dim dVal As Double
    Dim con As ModelConstraint = Me.GetSelectedConstraint()
    If (con Is Nothing OrElse Not mySuboption.EffectsConstraint(con)) Then Return
    Dim effDate As DateTime = GetConSustEffectRowDate(e.Row)
    If e.Value Is Nothing Then
      With mySuboption.ConstraintEffects(con)
        e.Value = .DefaultSustainmentEffect
      End With
    End If
    ' Text that does not parse shows the cancellation message and leaves the model unchanged, e.g.
    ' "0.25" is stored as 0.25 while "abc" only produces the message.
    If Not Double.TryParse(e.Value.ToString, dVal) Then
      MMPropChangeCanceled.HeaderText = "Constraint sustainment effect change was canceled for the following reason:"
      MMPropChangeCanceled.Show(New Log(LogCategories.Error, """" & e.Value.ToString & """ is not a numeric value."))
      Return
    End If
    ' The stored modifier is addressed by two dates: the row date from effDate and this column's
    ' date.
    Dim dateOfCol As DateTime = GetConSustEffectColDate(e.Col)
    mySuboption.ConstraintSustainmentValueModifier(con, effDate, dateOfCol) = dVal
  End Sub

  ''' <summary>
  ''' Supplies implementation-effect values for display. Fixed columns keep their own content. With
  ''' no selected or effected constraint, e.Value is left unset, so data cells show nothing.
  ''' </summary>
  Private Sub gridConImplEffs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConImplEffs.GetUnboundValue
    Dim con As ModelConstraint = Me.GetSelectedConstraint()
    If (con Is Nothing OrElse Not mySuboption.EffectsConstraint(con)) Then Return
    Dim effDate As DateTime = GetConImplEffectRowDate(e.Row)
    If (e.Col >= gridConImplEffs.Cols.Fixed) Then
      Dim dateOfCol As DateTime = GetConImplEffectColDate(e.Col)
      e.Value = mySuboption.ConstraintImplementationValueModifier(con, effDate, dateOfCol)
    End If
  End Sub

  ''' <summary>
  ''' Mirrors the sustainment setter for implementation effects: same guards, a cleared cell falls
  ''' back to DefaultImplementationEffect, and non-numeric text is rejected with a message.
  ''' </summary>
  Private Sub gridConImplEffs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConImplEffs.SetUnboundValue
    If Not (e.Col >= 1 AndAlso e.Col < gridConImplEffs.Cols.Count AndAlso e.Row >= gridConImplEffs.Rows.Fixed AndAlso e.Row < gridConImplEffs.Rows.Count) Then Return
    Dim dVal As Double
    Dim con As ModelConstraint = Me.GetSelectedConstraint()
    If (con Is Nothing OrElse Not mySuboption.EffectsConstraint(con)) Then Return
    Dim effDate As DateTime = GetConImplEffectRowDate(e.Row)
    If e.Value Is Nothing Then
      With mySuboption.ConstraintEffects(con)
        e.Value = .DefaultImplementationEffect
      End With
    End If
    If Not Double.TryParse(e.Value.ToString, dVal) Then
      MMPropChangeCanceled.HeaderText = "Constraint implementation effect change was canceled for the following reason:"
      MMPropChangeCanceled.Show(New Log(LogCategories.Error, """" & e.Value.ToString & """ is not a numeric value."))
      Return
    End If
    Dim dateOfCol As DateTime = GetConImplEffectColDate(e.Col)
    mySuboption.ConstraintImplementationValueModifier(con, effDate, dateOfCol) = dVal
  End Sub

  ''' <summary>
  ''' Reads salvage modifiers. Unlike the implementation grid, IsUsableConSalvEffectCell decides
  ''' which cells carry a value instead of a plain fixed-column test.
  ''' </summary>
  Private Sub gridConSalvValue_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConSalvEffs.GetUnboundValue
    Dim con As ModelConstraint = Me.GetSelectedConstraint()
    If (con Is Nothing OrElse Not mySuboption.EffectsConstraint(con)) Then Return
    Dim effDate As DateTime = GetConSalvEffectRowDate(e.Row)
    If IsUsableConSalvEffectCell(e.Row, e.Col) Then
      Dim dateOfCol As DateTime = GetConSalvEffectColDate(e.Col)
      e.Value = mySuboption.ConstraintSalvageValueModifier(con, effDate, dateOfCol)
    End If
  End Sub

  ''' <summary>
  ''' Salvage counterpart of the other setters. A cleared cell becomes DefaultSalvageEffect. The row
  ''' date is looked up before the constraint check, but it is only used once that check passes.
  ''' </summary>
  Private Sub gridConSalvValue_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConSalvEffs.SetUnboundValue
    If Not (e.Col >= 1 AndAlso e.Col < gridConSalvEffs.Cols.Count AndAlso e.Row >= gridConSalvEffs.Rows.Fixed AndAlso e.Row < gridConSalvEffs.Rows.Count) Then Return
    Dim dVal As Double
    Dim effDate As DateTime = GetConSalvEffectRowDate(e.Row)
    Dim con As ModelConstraint = Me.GetSelectedConstraint()
    If (con Is Nothing OrElse Not mySuboption.EffectsConstraint(con)) Then Return
    If e.Value Is Nothing Then e.Value = mySuboption.ConstraintEffects(con).DefaultSalvageEffect
    If Not Double.TryParse(e.Value.ToString, dVal) Then
      MMPropChangeCanceled.HeaderText = "Cost effect change was canceled for the following reason:"
      MMPropChangeCanceled.Show(New Log(LogCategories.Error, """" & e.Value.ToString & """ is not a numeric value."))
      Return
    End If
    Dim dateOfCol As DateTime = GetConSalvEffectColDate(e.Col)
    mySuboption.ConstraintSalvageValueModifier(con, effDate, dateOfCol) = dVal
  End Sub

  ''' <summary>
  ''' True for only one cell: the "ImplEff" column of gridConSustEffs in the row whose date equals
  ''' the model start date. This holds only when this suboption is its option's maintain-baseline
  ''' suboption. Every other cell returns False.
  ''' </summary>
  Private Function IsFixedImplEffCell(ByVal r As Integer, ByVal c As Integer) As Boolean
    If mySuboption IsNot myOption.MaintainBaselineSuboption Then Return False
    If c <> gridConSustEffs.Cols.Item("ImplEff").Index Then Return False
    Return GetConSustEffectRowDate(r) = myModel.StartDate
  End Function

  ''' <summary>
  ''' Refreshes the check state and effect cell style of each data row, from Rows.Fixed to the last
  ''' row. It runs on every selection change in gridComps.
  ''' </summary>
  Private Sub UpdateComponentGrid()
    With gridComps.Rows
      For r As Integer = .Fixed To .Count - 1
        UpdateComponentGridRow(r)
      Next
    End With
  End Sub

  Private Sub UpdateComponentGridRow(ByVal row As Integer)
    UpdateComponentCheck(row)
    UpdateCompEffectCellStyle(row)
  End Sub

  ''' <summary>
  ''' Same row-by-row refresh for the functions grid, using the function check and the
  ''' modification-effect style.
  ''' </summary>
  Private Sub UpdateFunctionGrid()
    With gridFuncs.Rows
      For r As Integer = .Fixed To .Count - 1
        UpdateFunctionGridRow(r)
      Next
    End With
  End Sub

  Private Sub UpdateFunctionGridRow(ByVal row As Integer)
    UpdateFunctionCheck(row)
    UpdateModFuncEffectCellStyle(row)
  End Sub

  ''' <summary>
  ''' The typed accessors convert DataSource by implicit narrowing, so a grid bound to a different
  ''' list type fails at run time with InvalidCastException rather than at compile time.
  ''' </summary>
  Private Function GetCompGridDataSource() As IList(Of ModelComponent)
    Return gridComps.DataSource
  End Function

  Private Function GetConsGridDataSource() As IList(Of ModelConstraint)
    Return gridCons.DataSource
  End Function

  Private Function GetResGridDataSource() As IList(Of ModelResource)
    Return gridRess.DataSource
  End Function

  Private Function GetFuncGridDataSource() As IList(Of ModelFunction)
    Return gridFuncs.DataSource
  End Function

  Private Function GetEqModGridDataSource() As IList(Of EquationModification)
    Return gridFuncEqMods.DataSource
  End Function

  ''' <summary>
  ''' The three constraint-effect grids are bound to date-keyed lists whose key is the value itself.
  ''' Each row therefore stands for one date, and the row-date helpers depend on that.
  ''' </summary>
  Private Function GetConImplEffectGridDataSource() As KeyIsValueObservableKeyedBindingList(Of DateTime)
    Return gridConImplEffs.DataSource
  End Function

  Private Function GetConSustEffectGridDataSource() As KeyIsValueObservableKeyedBindingList(Of DateTime)
    Return gridConSustEffs.DataSource
  End Function

  Private Function GetSalvageValueGridDataSource() As KeyIsValueObservableKeyedBindingList(Of DateTime)
    Return gridConSalvEffs.DataSource
  End Function

  ''' <summary>
  ''' Lays out one column per date of the suboption's timeframe after the fixed columns. Each header
  ''' cell in row 0 holds the DateTime itself, which GetProbDate reads back. For example, 5 dates
  ''' and 1 fixed column give 6 columns, with dates in columns 1 to 5. EndUpdate sits in Finally, so
  ''' the grid resumes drawing even if enumerating the timeframe throws.
  ''' </summary>
  Private Sub RebuildProbColumns()
    With gridProbs
      Try
        .BeginUpdate()
        Dim times As IReadOnlySortedIndexSet(Of DateTime) = Me.mySuboption.EnumerateTimeframe()
        .Cols.Count = times.Count + .Cols.Fixed
        Dim c As Integer = .Cols.Fixed
        For Each t As DateTime In times
          .Item(0, c) = t
          With .Cols(c)
            .DataType = GetType(Double)
            .Width = 70
          End With
          c += 1
        Next
      Finally
        .EndUpdate()
      End Try
    End With
  End Sub

  ''' <summary>
  ''' The column's date is whatever RebuildProbColumns last stored in row 0. The value must
  ''' therefore be rebuilt whenever the timeframe changes, and CDate throws if the header holds
  ''' something that is not a date.
  ''' </summary>
  Private Function GetProbDate(ByVal colInd As Integer) As DateTime
    Return CDate(gridProbs(0, colInd))
  End Function


  Private Sub gridComps_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridComps.StartEdit

  End Sub

  Private Sub gridComps_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridComps.AfterEdit

  End Sub

  ''' <summary>
  ''' Reacts only to the MOPMult and ResMOP columns, and only for data rows.
  ''' </summary>
  Private Sub gridFuncs_StartEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.StartEdit
    If e.Col = gridFuncs.Cols("MOPMult").Index OrElse e.Col = gridFuncs.Cols("ResMOP").Index Then
      If e.Row >= gridFuncs.Rows.Fixed AndAlso e.Row < gridFuncs.Rows.Count Then
        Dim f As ModelFunction = GetFunc(e.Row)
      End If
    End If
  End Sub

  Private Sub gridFuncs_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncs.AfterEdit

  End Sub

  ''' <summary>
  ''' In gridCons the StringID column carries a check box that toggles whether the suboption effects
  ''' the selected constraint. The effect grids are then re-enabled or disabled and repainted so
  ''' they show, or drop, that constraint's values. The suboption's own add/remove events refresh
  ''' the checks again afterwards.
  ''' </summary>
  Private Sub gridCons_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridCons.AfterEdit
    If e.Col <> gridCons.Cols("StringID").Index Then Return
    If e.Row < gridCons.Rows.Fixed OrElse e.Row >= gridCons.Rows.Count Then Return
    Dim con As ModelConstraint = Me.GetSelectedConstraint()
    If (con Is Nothing) Then Return
    mySuboption.EffectsConstraint(con) = (gridCons.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked)
    ManageConEffGrids()
    gridConSustEffs.Invalidate()
    gridConSalvEffs.Invalidate()
    gridConImplEffs.Invalidate()
  End Sub

  Private Sub gridRess_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridRess.AfterEdit

  End Sub

  ''' <summary>
  ''' The Delete key zeroes the probabilities under the selection, and nothing happens when _shared
  ''' is set. Row 1 is usability and row 2 is implementability. For example, a selection over rows
  ''' 1–2 and columns 3–4 sets four values to 0.0. Each one goes through the suboption's property,
  ''' so its change event repaints the column and records undo.
  ''' </summary>
  Private Sub gridAppTmProb_KeyUp( _
    ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridProbs.KeyUp
    If e.KeyCode <> Keys.Delete OrElse Me._shared Then Return
    With gridProbs
      Dim sel As CellRange = gridProbs.Selection
      For c As Integer = .Cols.Fixed To .Cols.Count - 1
        If sel.ContainsCol(c) Then
          If sel.ContainsRow(1) Then mySuboption.UsabilityProbability(GetProbDate(c)) = 0.0
          If sel.ContainsRow(2) Then mySuboption.ImplementabilityProbability(GetProbDate(c)) = 0.0
        End If
      Next
    End With
  End Sub

  ''' <summary>
  ''' Rows 1 and 2 map to usability and implementability at the column's date. Other rows get no
  ''' value, so header row 0 keeps showing its stored date.
  ''' </summary>
  Private Sub gridProbs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridProbs.GetUnboundValue
    If e.Row = 1 Then
      e.Value = mySuboption.UsabilityProbability(GetProbDate(e.Col))
    End If
    If e.Row = 2 Then
      e.Value = mySuboption.ImplementabilityProbability(GetProbDate(e.Col))
    End If
  End Sub

  ''' <summary>
  ''' Only rows 1 and 2 are written. Checks are flagged after the write so validation sees the new
  ''' value.
  ''' </summary>
  Private Sub gridProbs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridProbs.SetUnboundValue
    If (e.Row >= 1) AndAlso (e.Row <= 2) Then
      Dim valueD As Double = CDbl(e.Value)
      If e.Row = 1 Then mySuboption.UsabilityProbability(GetProbDate(e.Col)) = valueD
      If e.Row = 2 Then mySuboption.ImplementabilityProbability(GetProbDate(e.Col)) = valueD
      Me.NeedsChecks(False, True, True, False) = True
    End If
  End Sub

  ''' <summary>
  ''' These converters rely on implicit narrowing. A base object that is not actually the Model
  ''' subtype throws InvalidCastException.
  ''' </summary>
  Private Shared Function AsModelFunction(ByVal func As [Function]) As ModelFunction
    Return func
  End Function

  Private Shared Function AsModelComponent(ByVal comp As Component) As ModelComponent
    Return comp
  End Function

  Private Shared Function AsModelResource(ByVal comp As Resource) As ModelResource
    Return comp
  End Function

  ''' <summary>
  ''' Effect grids are repainted only when the added constraint is the one on display. Enable state
  ''' and check boxes are refreshed in every case, and the undo pack is pushed last, so the change
  ''' can be undone.
  ''' </summary>
  Private Sub mySuboption_AddedConstraintEffects(ByVal sender As TechnologySuboption, ByVal args As SingleValueWithUndoEventArgs(Of Constraint)) Handles mySuboption.AddedConstraintEffects
    If args.Value Is Me.GetSelectedConstraint() Then
      gridConSustEffs.Invalidate()
      gridConSalvEffs.Invalidate()
      gridConImplEffs.Invalidate()
    End If
    ManageConEffGrids()
    UpdateConstraintChecks()
    Me.NeedsChecks(False, True, True, True) = True
    UndoStack.Push(args.UndoPack)
  End Sub

  Private Sub mySuboption_RemovedConstraintEffects( _
    ByVal who As TechnologySuboption, _
    ByVal args As RemovedMatrixEventArgs(Of Constraint, Double)) _
      Handles mySuboption.RemovedConstraintEffects
    ' Same refresh sequence as for an added constraint effect, but triggered when the matrix
    ' entries for a constraint are removed.
    If Me.GetSelectedConstraint() Is args.Entity Then
      gridConSustEffs.Invalidate()
      gridConSalvEffs.Invalidate()
      gridConImplEffs.Invalidate()
    End If
    ManageConEffGrids()
    UpdateConstraintChecks()
    Me.NeedsChecks(False, True, True, True) = True
    UndoStack.Push(args.UndoPack)
  End Sub

  ''' <summary>
  ''' When adding or removing is cancelled, the checks are re-synced so a box the user toggled goes
  ''' back to the suboption's actual state.
  ''' </summary>
  Private Sub mySuboption_AddRemoveConstraintEffectsCanceled( _
    ByVal sender As TechnologySuboption, _
    ByVal args As SingleValueCancelEventArgs(Of Constraint)) _
      Handles mySuboption.AddConstraintEffectsCanceled, _
        mySuboption.RemoveConstraintEffectsCanceled
    UpdateConstraintChecks()
  End Sub

  ''' <summary>
  ''' Unbound cells are fetched on each repaint, so invalidating the three effect grids is enough to
  ''' show the newly selected constraint's values. gbSelCon is pointed at the same constraint.
  ''' </summary>
  Private Sub gridCons_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridCons.SelChange
    ManageConEffGrids()
    gridConSustEffs.Invalidate()
    gridConSalvEffs.Invalidate()
    gridConImplEffs.Invalidate()
    gbSelCon.StringIdentified = GetSelectedConstraint()
  End Sub

  ''' <summary>
  ''' The effect grids are usable only when a constraint is selected and effected. When they are
  ''' disabled, Row = -1 clears their current row so no cell stays selected. The return value
  ''' repeats the enabled state.
  ''' </summary>
  Private Function ManageConEffGrids() As Boolean
    Dim con As ModelConstraint = Me.GetSelectedConstraint()
    Dim en As Boolean = (con IsNot Nothing) AndAlso (mySuboption.EffectsConstraint(con))
    gridConSustEffs.Enabled = en
    gridConSalvEffs.Enabled = en
    gridConImplEffs.Enabled = en
    If Not en Then
      gridConSustEffs.Row = -1
      gridConSalvEffs.Row = -1
      gridConImplEffs.Row = -1
    End If
    Return en
  End Function

  Private Sub gridRess_SelChange( _
    ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRess.SelChange
    RebuildResourceGantt()
  End Sub

  Private Sub gridComps_SelChange( _
    ByVal sender As Object, ByVal e As System.EventArgs) Handles gridComps.SelChange
    UpdateComponentGrid()
  End Sub

  Private Sub gridFuncs_SelChange( _
    ByVal sender As Object, ByVal e As System.EventArgs) Handles gridFuncs.SelChange
    UpdateFunctionGrid()
  End Sub

  Private Sub gridFuncEqMods_SelChange( _
    ByVal sender As Object, ByVal e As System.EventArgs) Handles gridFuncEqMods.SelChange
    ManageDelEqModButton()
  End Sub

  ''' <summary>
  ''' The delete button is enabled only while at least one modification row is selected, and its new
  ''' state is returned.
  ''' </summary>
  Private Function ManageDelEqModButton() As Boolean
    btnDelEqMods.Enabled = (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncEqMods, False) > 0)
    Return btnDelEqMods.Enabled
  End Function

  Private Sub myModel_AddedConstraint( _
    ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles myModel.AddedConstraint
    ' The grid shows the model's own effected constraints, which already hold the new item. Adding
    ' the fixed row count to its list index turns it into the grid row, e.g. index 4 with 1 fixed
    ' row is grid row 5.
    Dim i As Integer = DirectCast(GetConsGridDataSource(), System.Collections.IList).IndexOf(args.Item)
    UpdateConstraintCheck(i + gridCons.Rows.Fixed)
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  ''' Removal only flags re-checks; no grid is updated here.
  ''' </summary>
  Private Sub myModel_RemovedConstraint( _
    ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles myModel.RemovedConstraint
    Me.NeedsChecks(False, True, True, True) = True
  End Sub

  ''' <summary>
  ''' If the model removes the option this form edits, the form can no longer apply changes, so it
  ''' closes with Cancel.
  ''' </summary>
  Private Sub myModel_RemovedTechnologyOption( _
    ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) _
      Handles myModel.RemovedTechnologyOption
    If args.Item Is myOption Then Me.Dismiss(DialogResult.Cancel)
  End Sub

  ''' <summary>
  ''' Same rule for the suboption: its removal from the option dismisses the form.
  ''' </summary>
  Private Sub myOption_RemovedSuboption( _
    ByVal who As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption)) _
      Handles myOption.RemovedSuboption
    If args.Item Is mySuboption Then Me.Dismiss(DialogResult.Cancel)
  End Sub

  ''' <summary>
  ''' One handler serves both probability rows. args.Dependent is the changed date, so only that
  ''' date's column is repainted before the change's undo pack is pushed.
  ''' </summary>
  Private Sub mySuboption_ChangedUsabilityProbability( _
    ByVal who As TechnologySuboption, _
    ByVal args As ModifiedDependentValueWithUndoEventArgs(Of DateTime, Double)) _
      Handles _
        mySuboption.ChangedUsabilityProbability, _
        mySuboption.ChangedImplementabilityProbability
    gridProbs.Cols.Item(GetProbabilityColumn(args.Dependent)).Invalidate()
    Me.NeedsChecks(False, True, True, False) = True
    UndoStack.Push(args.UndoPack)
  End Sub

  ''' <summary>
  ''' Cancelled probability edits show their reasons. Checks are still flagged, because the grid may
  ''' have displayed the rejected value.
  ''' </summary>
  Private Sub mySuboption_ChangeUsabilityProbabilityCanceled( _
    ByVal who As TechnologySuboption, _
    ByVal args As ModifyDependentValueCanceledEventArgs(Of DateTime, Double)) _
        Handles _
      mySuboption.ChangeUsabilityProbabilityCanceled, _
      mySuboption.ChangeImplementabilityProbabilityCanceled
    Me.DisplayCancellationReasons(args, True)
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  ''' <summary>
  ''' A new interval count changes the set of dates, so the probability columns, the effect grids'
  ''' bindings and rows, and the resource Gantt are all rebuilt. Rebinding runs before rebuilding
  ''' rows, which is the same order ChangedTimeUnits uses.
  ''' </summary>
  Private Sub myModel_ChangedNumTimeIntervals( _
    ByVal who As ITimeframeProvider, ByVal args As ModifiedValueWithUndoEventArgs(Of Integer)) Handles myModel.ChangedNumTimeIntervals
    RebuildProbColumns()
    RebindConImplEffectsGrid()
    RebindConSalvEffectsGrid()
    RebuildConImplEffectsRows()
    RebuildConSalvEffectsRows()
    RebuildResourceGantt()
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  ''' <summary>
  ''' Time units also reshape the dates, so the identical rebuild sequence runs here.
  ''' </summary>
  Private Sub myModel_ChangedTimeUnits(ByVal who As ITimeframeProvider, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Common.Time.TimeAccumulation.Units)) Handles myModel.ChangedTimeUnits
    RebuildProbColumns()
    RebindConImplEffectsGrid()
    RebindConSalvEffectsGrid()
    RebuildConImplEffectsRows()
    RebuildConSalvEffectsRows()
    RebuildResourceGantt()
    Me.NeedsChecks(False, True, True, False) = True
  End Sub

  ''' <summary>
  ''' One tooltip handler serves five grids. It looks up each grid's property descriptions in
  ''' _propDescs using the grid itself as the key.
  ''' </summary>
  Private Sub grid_MouseMove( _
    ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
      Handles _
        gridCons.MouseMove, gridComps.MouseMove, gridFuncs.MouseMove, gridFuncEqMods.MouseMove, gridRess.MouseMove
    Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
    C1Common.UtilFuncs.HandleAllToolTip(grid, _propDescs(grid), Me.toolTip, 13, e, True, False, True, 8, True)
  End Sub

  Private Sub gridComps_GetUnboundValue( _
    ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridComps.GetUnboundValue
    GetComp(e.Row)
  End Sub

  Private Sub gridComps_SetUnboundValue( _
    ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridComps.SetUnboundValue
    GetComp(e.Row)
  End Sub

  Private Sub gridFuncs_GetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncs.GetUnboundValue
    If e.Col = gridFuncs.Cols("MOPMult").Index OrElse e.Col = gridFuncs.Cols("ResMOP").Index Then GetFunc(e.Row)
  End Sub

  Private Sub gridFuncs_SetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncs.SetUnboundValue
    If e.Col = gridFuncs.Cols("MOPMult").Index Then
    ElseIf e.Col = gridFuncs.Cols("ResMOP").Index Then
    End If
  End Sub

  ''' <summary>
  ''' Tooltips appear only over header cells. Any other cell clears the tip. A column header names
  ''' the suboption and that column's date caption. Row headers at Rows.Fixed and Rows.Fixed + 1
  ''' describe the usability and implementability rows. The tip is reassigned only when its text
  ''' changes, so moving within one header does not reset the tooltip.
  ''' </summary>
  Private Sub gridProbs_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridProbs.MouseMove
    With gridProbs
      Dim r As Integer = .MouseRow
      Dim c As Integer = .MouseCol
      Dim isColHeader As Boolean = C1Common.FlexGrid.UtilFuncs.IsColumnHeader(gridProbs, c, r)
      Dim isRowHeader As Boolean = C1Common.FlexGrid.UtilFuncs.IsRowHeader(gridProbs, c, r)
      If Not (isColHeader Or isRowHeader) Then
        toolTip.SetToolTip(gridProbs, Nothing)
        Exit Sub
      End If
      Dim tip As String = String.Empty
      If (isColHeader) Then
        tip = "The probability that technology suboption """ & mySuboption.StringID & _
          """ can be applied at " & .Cols.Item(c).Caption & "."
      ElseIf (isRowHeader) Then
        If r = .Rows.Fixed Then
          tip = "The probability that it will be possible to <B>be using</B> the represented technology(ies) at " & _
            "each date in the modeling duration."
        ElseIf r = .Rows.Fixed + 1 Then
          tip = "The probability that it will be possible to <B>begin using</B> the represented technology(ies) at " & _
            "each date in the modeling duration."
        End If
      End If
      If toolTip.GetToolTip(gridProbs) <> tip Then toolTip.SetToolTip(gridProbs, tip)
    End With 'gridProbs
  End Sub

  ''' <summary>
  ''' The row's bound EquationModification is returned through the shared helper, which maps the
  ''' grid row onto the data source.
  ''' </summary>
  Private Function GetEqMod(ByVal ofRow As Integer) As EquationModification
    Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of EquationModification)(gridFuncEqMods, ofRow)
  End Function

  ''' <summary>
  ''' The unbound term column shows the term's StringID, or an empty string when no term is set.
  ''' </summary>
  Private Sub gridFuncEqMods_GetUnboundValue( _
    ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncEqMods.GetUnboundValue
    If e.Col = gridFuncEqMods.Cols.Item("EquationTermNoBind").Index Then
      Dim mod1 As EquationModification = GetEqMod(e.Row)
      If (mod1.EquationTerm IsNot Nothing) Then e.Value = mod1.EquationTerm.StringID Else e.Value = String.Empty
    End If
  End Sub

  ''' <summary>
  ''' The term is found from the cell's text and assigned to the row's modification.
  ''' </summary>
  Private Sub gridFuncEqMods_SetUnboundValue( _
    ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridFuncEqMods.SetUnboundValue
    With gridFuncEqMods
      If e.Col = .Cols.Item("EquationTermNoBind").Index Then GetEqMod(e.Row).EquationTerm = FindEquationTerm(e.Value.ToString())
    End With 'gridFuncEqMods
  End Sub

  Private Function FindEquationTerm(ByVal name As String) As IEquationTerm
    Return Nothing
  End Function


  ''' <summary>
  ''' Editing follows a chain per modification: Cutset is editable only once a Function is set and a
  ''' cutset data map exists. The term column needs a Cutset and a non-empty combo list, and
  ''' Quantity needs a term. For example, a row with a Function but no Cutset can edit Cutset but
  ''' not the term or the quantity. A row with no modification is not cancelled.
  ''' </summary>
  Private Sub gridFuncEqMods_BeforeEdit( _
    ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridFuncEqMods.BeforeEdit
    Dim cutsetCol As Integer = gridFuncEqMods.Cols.Item("Cutset").Index
    Dim equationTermNoBindCol As Integer = gridFuncEqMods.Cols.Item("EquationTermNoBind").Index
    Dim quantityCol As Integer = gridFuncEqMods.Cols.Item("Quantity").Index
    Dim mod1 As EquationModification = GetEqMod(e.Row)
    If (mod1 Is Nothing) Then Return
    If e.Col = cutsetCol Then
      e.Cancel = (mod1.[Function] Is Nothing)
      If Not e.Cancel Then
        RefreshCutsetDataMap(e.Row)
        e.Cancel = (gridFuncEqMods.Cols.Item(cutsetCol).DataMap Is Nothing)
      End If
    ElseIf e.Col = equationTermNoBindCol Then
      e.Cancel = (mod1.Cutset Is Nothing)
      If Not e.Cancel Then
        RefreshEquationTermComboList(e.Row)
        e.Cancel = (gridFuncEqMods.Cols.Item(equationTermNoBindCol).ComboList = String.Empty)
      End If
    ElseIf (e.Col = quantityCol) Then
      e.Cancel = (mod1.EquationTerm Is Nothing)
    End If
  End Sub

  Private Sub btnAddEqMod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddEqMod.Click, cmsItemAddEqMod.Click

  End Sub


  ''' <summary>
  ''' The menu labels match the selection count: 1 gives "Delete Modification", 3 gives "Delete
  ''' Modifications (3)", and 0 gives a disabled "Delete Modifications (0)". Copy items need at
  ''' least one data row. Focus moves to the grid so the menu's commands act on it, and the add
  ''' label uses _numEqMod2Add the same way.
  ''' </summary>
  Private Sub cmsEqMods_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsEqMods.Opening
    Dim selCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridFuncEqMods, False)
    cmsItemDelEqMod.Enabled = (selCount > 0)
    cmsItemDelEqMod.Text = "Delete Modification"
    If (selCount <> 1) Then cmsItemDelEqMod.Text += "s (" & selCount & ")"
    cmsItemEqModCopyWithHead.Enabled = (gridFuncEqMods.Rows.Count > gridFuncEqMods.Rows.Fixed)
    cmsItemEqModCopyWithoutHead.Enabled = (gridFuncEqMods.Rows.Count > gridFuncEqMods.Rows.Fixed)
    gridFuncEqMods.Focus()
    cmsItemAddEqMod.Text = "Add Modification"
    If (Me._numEqMod2Add <> 1) Then cmsItemAddEqMod.Text += "s (" & Me._numEqMod2Add & ")"
  End Sub

  Private Sub cmsItemDelEqMod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemDelEqMod.Click, btnDelEqMods.Click

  End Sub

End Class
