Imports MDT.GUI.UtilFuncs
Imports MDT
Imports System.Linq
Imports System.ComponentModel
Imports Common.Entities.GUI
Imports Common.DatabindingExtensions
Imports Common.Undoing
Imports C1Common.FlexGrid
Imports Common.Events
Imports Common.Collections
Imports Common.Logging
Imports MDT.WNTRSettings
''' <summary>
''' GUI to define a WNTR Control rule
''' </summary>
''' <remarks></remarks>
Public Class ucDefineWNTRControlRule
    Inherits MDTUserControl

    ''' <summary>
    ''' Raised only by the delete button. The control never removes itself or its rule; the handler
    ''' does that.
    ''' </summary>
    Public Event DeleteRuleRequested As Common.Events.UtilFuncs.EventHandler(Of ucDefineWNTRControlRule, SingleValueEventArgs(Of WaterRule))

    Private WithEvents myRule As WaterRule

    ''' <summary>
    ''' Whether the Input portions have been collapsed
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Collapsed As Boolean
        Get
            ' The collapsed state is read from the input splitter's visibility.
            Return Not cscRuleInput.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Returns when nothing changes, so Collapse never overwrites the saved height and the
            ' width is never shrunk twice.
            If value = Collapsed Then
                Return
            ElseIf value Then
                Collapse()
            Else
                Expand()
            End If
        End Set
    End Property

    Public ReadOnly Property Rule As WaterRule
        Get
            Return myRule
        End Get
    End Property

    ''' <summary>
    ''' Updates the Error Providers associated with controls on this control -  sets them to reflect
    ''' errors found by calling UpdateErrors()
    ''' </summary>
    ''' <param name="errLog">An Log object to return errors and warnings in</param>
    ''' <returns>The Log merged with the errors found on this control and its components</returns>
    ''' <remarks></remarks>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Dim errRule As New Log
        ' Read once so both SetError calls use the same state.
        Dim prevCollState = Collapsed

        errRule.Merge(UpdateRowErrors(Of WaterRule)(gridRuleProps, Function(r) TestRuleProps(r), True, False))
        errRule.Merge(UpdateRowErrors(Of WaterCondition)(gridConditions, Function(r) TestCondition(r), True, False))
        errRule.Merge(UpdateRowErrors(Of WaterAction)(gridTrueActions, Function(r) TestCondition(r), True, False))
        errRule.Merge(UpdateRowErrors(Of WaterAction)(gridFalseActions, Function(r) TestCondition(r), True, False))
        Dim childErr = myRule.CheckHasConditions(Nothing)
        myRule.CheckHasTrueActions(childErr)
        errRule.Merge(childErr)

        ' When collapsed, the condition and action grids are hidden, so gridRuleProps carries
        ' every error of the rule. Otherwise it carries only the missing-conditions and
        ' missing-true-actions checks.
        If prevCollState Then
            childErr = errRule
        End If
        Common.Application.GUI.UtilFuncs.SetError(gridRuleProps, childErr, epMain, False, True, ErrorIconAlignment.MiddleLeft, 12, True)
        Common.Application.GUI.UtilFuncs.SetError(panMain, errRule, epMain, False, True, ErrorIconAlignment.MiddleLeft, 12, True)
        Return errLog.Merge(errRule)
    End Function

    Public Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        epMain.Clear()
    End Sub
    Public Sub ResetToolTip(newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        ' epMain took toolTip in OnLoad. Calling this after load leaves epMain on the old tooltip.
        toolTip = newTip
    End Sub

#Region " Control Event Handlers "
    ''' <summary>
    ''' Initialize this control
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridRuleProps, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridConditions, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTrueActions, True, True)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFalseActions, True, True)
        ' Replaces the designer's binding sources with the rule's own lists, so grid edits go
        ' straight to the rule.
        gridConditions.DataSource = myRule.Conditions
        gridTrueActions.DataSource = myRule.TrueActions
        gridFalseActions.DataSource = myRule.FalseActions

        _nodeEditor.SelectionMode = ucChooseWaterElement.SelectionModeEnum.Single
        cddcWaterElements.DropDownForm = _nodeEditor
        gridConditions.Cols.Item("TargetCol").Editor = cddcWaterElements
        gridTrueActions.Cols.Item("TargetCol").Editor = cddcWaterElements
        gridFalseActions.Cols.Item("TargetCol").Editor = cddcWaterElements
		' One chooser serves all three grids and lists elements of the rule's network.
		_nodeEditor.WaterNetwork = myRule.WaterNetwork

        gridConditions.Cols.Item("Operator").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ConditionOperators)("Name")
        gridConditions.Cols.Item("Relation").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ConditionRelationEnum)("Name")

        gridConditions.Styles.Item("AndOrStyle").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ConditionOperators)("Name", AddressOf TestIsNA)
        gridConditions.Styles.Item("NAOnlyStyle").DataMap = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(Of ConditionOperators)("Name", AddressOf TestIsNotNA)

        WaterRuleBindingSource.DataSource = myRule
        ' A one-element array gives the properties grid exactly one data row.
        gridRuleProps.DataSource = New WaterRule() {myRule}

        ' Needs the grids already bound, because operator styles are set per bound row.
        SetAllOperatorDataMaps()
        AddRuleHandlers()
        epMain.Tooltip = toolTip

		' Created after gridRuleProps is bound; Dispose closes it.
		_notesBinder = New FlexGridNoteEditorTie(gridRuleProps, "Notes")
		ResetRuleStringTextBoxColor()

    End Sub

    ''' <summary>
    ''' Paints Background of the control
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        ' A 90 degree angle runs from LightGray at the top to Black at the bottom. This shows only
        ' in the margin around panMain.
        Using br = New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, Color.LightGray, Color.Black, 90.0F)
            e.Graphics.FillRectangle(br, Me.ClientRectangle)
        End Using
    End Sub
#End Region

#Region " Adding Handlers "

    ''' <summary>
    ''' Add handlers to the rule and its statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub AddRuleHandlers()
        AddAllConditionHandlers()
        AddAllTrueActionHandlers()
        AddAllFalseActionHandlers()
        ' Hooks the rule itself after all its conditions and actions. RemoveRuleHandlers undoes
        ' each step.
        UtilFuncs.AddAllAffiliatedValueEvents(myRule, Me)
    End Sub

    ''' <summary>
    ''' Remove handlers from the rule and its statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RemoveRuleHandlers()
        RemoveAllConditionHandlers()
        RemoveAllTrueActionHandlers()
        RemoveAllFalseActionHandlers()
        UtilFuncs.RemoveAllAffiliatedValueEvents(myRule, Me)
    End Sub

    ''' <summary>
    ''' Add handlers to Rule Condition statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub AddAllConditionHandlers()
        If myRule IsNot Nothing Then
            For Each cond In myRule.Conditions
                AddConditionHandlers(cond)
            Next cond
        End If
    End Sub

    ''' <summary>
    ''' Add the handlers to a rule Condition statement
    ''' </summary>
    ''' <param name="wc">The Condition to add handlers to</param>
    ''' <remarks></remarks>
    Protected Sub AddConditionHandlers(ByVal wc As WaterCondition)
        UtilFuncs.AddAllAffiliatedValueEvents(wc, Me)
    End Sub

    ''' <summary>
    ''' Remove the handlers from the rule Condition Statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RemoveAllConditionHandlers()
        If myRule IsNot Nothing Then
            For Each cond In myRule.Conditions
                RemoveConditionHandlers(cond)
            Next cond
        End If
    End Sub

    ''' <summary>
    ''' Remove the handlers from a rule Condition statement
    ''' </summary>
    ''' <param name="wc">The Condition statement to remove handlers from</param>
    ''' <remarks></remarks>
    Protected Sub RemoveConditionHandlers(ByVal wc As WaterCondition)
        UtilFuncs.RemoveAllAffiliatedValueEvents(wc, Me)
    End Sub

    ''' <summary>
    ''' Add handlers to Rule True Action Statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub AddAllTrueActionHandlers()
        If myRule IsNot Nothing Then
            For Each tAct In myRule.TrueActions
                AddTrueActionHandlers(tAct)
            Next tAct
        End If
    End Sub

    ''' <summary>
    ''' Add the handlers to a rule True Action statement
    ''' </summary>
    ''' <param name="ta">The True Action to add handlers to</param>
    ''' <remarks></remarks>
    Protected Sub AddTrueActionHandlers(ByVal ta As WaterAction)
        UtilFuncs.AddAllAffiliatedValueEvents(ta, Me)
    End Sub

    ''' <summary>
    ''' Add handlers to Rule False Action Statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub AddAllFalseActionHandlers()
        If myRule IsNot Nothing Then
            For Each fAct In myRule.FalseActions
                AddFalseActionHandlers(fAct)
            Next fAct
        End If
    End Sub

    ''' <summary>
    ''' Add the handlers to a rule False Action statement
    ''' </summary>
    ''' <param name="ta">The False Action to add handlers to</param>
    ''' <remarks></remarks>
    Protected Sub AddFalseActionHandlers(ByVal ta As WaterAction)
        UtilFuncs.AddAllAffiliatedValueEvents(ta, Me)
    End Sub

    ''' <summary>
    ''' Remove the handlers from the rule True Action Statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RemoveAllTrueActionHandlers()
        If myRule IsNot Nothing Then
            For Each ta In myRule.TrueActions
                RemoveTrueActionHandlers(ta)
            Next ta
        End If
    End Sub

    ''' <summary>
    ''' Remove the handlers from a rule True Action statement
    ''' </summary>
    ''' <param name="ta">The True Action statement to remove handlers from</param>
    ''' <remarks></remarks>
    Protected Sub RemoveTrueActionHandlers(ByVal ta As WaterAction)
        UtilFuncs.RemoveAllAffiliatedValueEvents(ta, Me)
    End Sub

    ''' <summary>
    ''' Remove the handlers from the rule False Action Statements
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RemoveAllFalseActionHandlers()
        If myRule IsNot Nothing Then
            For Each fa In myRule.FalseActions
                RemoveFalseActionHandlers(fa)
            Next fa
        End If
    End Sub

    ''' <summary>
    ''' Remove the handlers from a rule False Action statement
    ''' </summary>
    ''' <param name="ta">The False Action statement to remove handlers from</param>
    ''' <remarks></remarks>
    Protected Sub RemoveFalseActionHandlers(ByVal ta As WaterAction)
        UtilFuncs.RemoveAllAffiliatedValueEvents(ta, Me)
    End Sub

#End Region

#Region " Methods "

    Private Sub myRule_ChangedSelected(sender As WaterRule, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myRule.ChangedSelected
		ResetRuleStringTextBoxColor()
    End Sub

	Private Sub ResetRuleStringTextBoxColor()
		' Info when the rule is selected, LightGray otherwise. It is set on load and on every
		' ChangedSelected.
		txtRuleString.BackColor = If(myRule.Selected, SystemColors.Info, Color.LightGray)
	End Sub

	''' <summary>
	''' Set the "Operator" cell editable only when it is not a Fixed row
	''' </summary>
	Private Sub gridConditions_BeforeEdit(sender As Object, args As C1.Win.C1FlexGrid.RowColEventArgs) _
		Handles gridConditions.BeforeEdit
		If args.Col = gridConditions.Cols("Operator").Index Then
			' Rows.Fixed is the count of fixed rows, so this row is the first data row. The first
			' condition's operator cannot be edited.
			args.Cancel = (args.Row = gridConditions.Rows.Fixed)
		End If
	End Sub

    ''' <summary>
    ''' Updates Error Log for this filed interpreted as a value
    ''' </summary>
    ''' <param name="r"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TestRuleProps(r As WaterRule) As Log
		' Starts from the priority check log and adds the string ID and notes checks to it.
		Dim result = r.CheckPriority(Nothing)
		result.AddEntry(r.CheckStringID)
		result.AddEntry(r.CheckNotes)
		Return result
	End Function

    ''' <summary>
    ''' Updates Error Log for this filed interpreted as a value
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TestCondition(ByVal a As WaterCondition) As Log
		Return a.VerifyUsability(Nothing)
	End Function

    ''' <summary>
    ''' Handles binding of datagrid column to list of WaterControlAttributes and the combo editor associated with the cell columns
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridConditions_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles gridConditions.GetUnboundValue
        If e.Col = gridConditions.Cols("Operator").Index Then
            Dim grid = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
            Dim opCol = grid.Cols.Item("Operator").Index
            If e.Col = opCol Then
                Dim cond = GetBoundRowItem(Of WaterCondition)(grid, e.Row)
                If cond IsNot Nothing Then
                    ' The operator is not shown from a condition field. It is read from the rule
                    ' for this condition.
                    e.Value = myRule.ConditionOperator(cond)
                End If
            End If
        Else
            ' Every other unbound column, such as TargetCol, uses the same lookup as the action
            ' grids.
            gridActions_GetUnboundValue(sender, e)
        End If
    End Sub

    Private Sub cddcWaterElements_DropDownOpened(sender As Object, e As EventArgs) Handles cddcWaterElements.DropDownOpened
        ' Gives the chooser keyboard focus as soon as it opens.
        _nodeEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Handles updating of CombEditor from TreeEditor
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cddcWaterElements_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcWaterElements.DropDownClosed
        ' The drop-down editor is hosted by whichever grid is editing, so its parent identifies
        ' the grid.
        Dim grid = TryCast(TryCast(sender, Control)?.Parent, C1.Win.C1FlexGrid.C1FlexGrid)
        If grid IsNot Nothing Then
            Dim targetCol = grid.Cols.Item("TargetCol").Index
            Dim row = grid.Row
            Dim col = grid.Col
            If col = targetCol Then
                Dim cond = GetBoundRowItem(Of WaterCondition)(grid, row)
                If cond IsNot Nothing Then
                    ' Target becomes Nothing when no element is selected.
                    cond.Target = _nodeEditor.Selections.FirstOrDefault()
                    ' Re-reads the target through the unbound-value lookup so the editor holds the
                    ' new target before FinishEditing commits the edit.
                    Dim args = New C1.Win.C1FlexGrid.UnboundValueEventArgs(row, col, Nothing)
                    gridActions_GetUnboundValue(grid, args)
                    cddcWaterElements.Value = args.Value
                    grid.Rows(row).Invalidate()
                    grid.FinishEditing()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' If Collapse button is clicked, either collapse or expand the control
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnCollapse_Click(sender As Object, e As EventArgs) Handles btnCollapse.Click

        If _collapsed > 0 Then
            Expand()
        Else
            Collapse()
        End If
    End Sub

    ''' <summary>
    ''' If Delete button is clicked, request the tree to delete the Control Rule
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnDeleteRule_Click(sender As Object, e As EventArgs) Handles btnDeleteRule.Click
        RaiseEvent DeleteRuleRequested(Me, New SingleValueEventArgs(Of WaterRule)(myRule))
    End Sub

    ''' <summary>
    ''' ExpandThis control
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Expand()
        Height = _collapsed
        cscRuleInput.Visible = True
        gridRuleProps.Visible = True
        txtRuleString.Top = gridRuleProps.Bottom + 9
        ' Btn Tag is always set here, because Expand is reached only after Collapse: the Collapsed
        ' setter and btnCollapse_Click both check the state first.
        Dim moveVec = CType(btnDeleteRule.Tag, Size)
        btnDeleteRule.Location = btnCollapse.Location + moveVec
        txtRuleString.Width += 64
        btnCollapse.ImageIndex = 1
        ' -1 marks the expanded state. btnCollapse_Click tests _collapsed > 0.
        _collapsed = -1
        ' A Splitter kept in this control's Tag is disabled while collapsed and enabled again on
        ' expand.
        Dim split = TryCast(Tag, Splitter)
        If split IsNot Nothing Then
            split.Enabled = True
        End If
        ' Visible controls change with collapse state, so errors must be placed again.
        NeedsErrorCheck = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' Collapse this control, displaying minimal info
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Collapse()
        ' A positive _collapsed means collapsed. Expand restores Height from it, so this must run
        ' before Height shrinks, and Collapse must not run twice in a row.
        _collapsed = Height
        txtRuleString.Top = gridRuleProps.Top
        ' Makes room for the delete button beside the text box. Expand adds the same 64 back, so
        ' the two must stay paired.
        txtRuleString.Width -= 64
        cscRuleInput.Visible = False
        gridRuleProps.Visible = False
        Dim locDelBtn = btnDeleteRule.Location
        Dim locCollBtn = btnCollapse.Location
        Dim moveVecX = (locDelBtn.X - locCollBtn.X)
        Dim moveVecY = (locDelBtn.Y - locCollBtn.Y)
        ' Saves the delete button's offset from the collapse button before moving it, so Expand
        ' can put it back. With the designer layout this is (760,24) - (760,2) = (0,22).
        btnDeleteRule.Tag = New Size(moveVecX, moveVecY)
        btnDeleteRule.Location = New Point(txtRuleString.Right + 6, btnCollapse.Top + 2)
        ' Keeps panMain's top offset and its bottom margin and leaves only the rule text box plus
        ' 6 pixels. With the designer sizes, 16 + 48 + 6 + (436 - 415) = 91.
        Height = panMain.Top + txtRuleString.Height + 6 + (Height - panMain.Bottom)
        btnCollapse.ImageIndex = 0
        Dim split = TryCast(Tag, Splitter)
        If split IsNot Nothing Then
            split.Enabled = False
        End If
        NeedsErrorCheck = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' Go from grid data entry point here
    ''' Handles binding of datagrid column to TargetCol values and the combo editor associated with the cell columns
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridActions_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
            Handles gridTrueActions.GetUnboundValue, gridFalseActions.GetUnboundValue

        Dim grid = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        Dim targetCol = grid.Cols.Item("TargetCol").Index
        If e.Col = targetCol Then
            ' Rows of the action grids are read as WaterCondition here. Rows with no such item
            ' leave the value unset.
            Dim val = GetBoundRowItem(Of WaterCondition)(grid, e.Row)
            If val IsNot Nothing Then
                e.Value = val.Target
            End If
        End If
    End Sub

    Private Sub gridConditions_AfterAddRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridConditions.AfterAddRow
        ' Fixed rows have no bound condition and get no operator style.
        If gridConditions.Rows(e.Row).Index >= gridConditions.Rows.Fixed Then
            SetOperatorDataMap(e.Row)
        End If
    End Sub
    Private Sub SetAllOperatorDataMaps()
        With gridConditions.Rows
            For i As Integer = .Fixed To .Count - 1
                SetOperatorDataMap(i)
            Next
        End With
    End Sub
    Private Sub SetOperatorDataMap(ri As Integer)
        Dim cond = GetBoundRowItem(Of WaterCondition)(gridConditions, ri)
        If cond IsNot Nothing Then
            Dim andOrStyle = gridConditions.Styles.Item("AndOrStyle")
            Dim naStyle = gridConditions.Styles.Item("NAOnlyStyle")
            Dim cCol = gridConditions.Cols.Item("Operator").Index
            Dim isFirst = (myRule.Conditions.FirstOrDefault Is cond)
            ' The first condition gets NAOnlyStyle and every later one gets AndOrStyle. The two
            ' styles filter the operator map with opposite tests on NotApplicable.
            gridConditions.SetCellStyle(ri, cCol, If(isFirst, naStyle, andOrStyle))
        End If

    End Sub
    Private Shared Function TestIsNA(ByVal cVal As ConditionOperators) As Boolean
        Return (cVal = ConditionOperators.NA)
    End Function
    Private Shared Function TestIsNotNA(ByVal cVal As ConditionOperators) As Boolean
        Return (cVal <> ConditionOperators.NA)
    End Function

    ''' <summary>
    ''' Loads drop-down selections for attribute column based upon the value of the target and sets up width for selected attribute
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridActions_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) _
        Handles gridTrueActions.BeforeEdit, gridFalseActions.BeforeEdit, gridConditions.BeforeEdit

        Dim grid = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        If grid IsNot Nothing Then
            Dim targetCol = grid.Cols.Item("TargetCol").Index
            Dim attCol = grid.Cols.Item("Attribute").Index
            Dim valCol = grid.Cols.Item("Value").Index
            If e.Col = attCol OrElse e.Col = valCol OrElse e.Col = targetCol Then
                Dim cond = GetBoundRowItem(Of WaterCondition)(grid, e.Row)
                If cond IsNot Nothing AndAlso cond.Target IsNot Nothing Then
                    If e.Col = attCol Then
                        Dim newMap = New Dictionary(Of WaterControlAttribute, String)
                        For Each att In cond.Target.ControlAttributes
                            newMap.Add(att, att.StringID)
                        Next
                        ' The column DataMap is shared by all rows, so it is rebuilt from this
                        ' row's target every time editing starts. Dictionary.Add throws if the
                        ' target lists the same attribute twice.
                        grid.Cols.Item(e.Col).DataMap = newMap
                    End If
                    If cond.Attribute IsNot Nothing AndAlso e.Col = valCol Then
                        ' With no enumeration values the map is cleared, so the value is typed
                        ' freely; otherwise the cell offers the enum names of the attribute's
                        ' value type.
                        If cond.Attribute.EnumerationValues.IsNullOrEmpty Then
                            grid.Cols.Item(e.Col).DataMap = Nothing
                        Else
                            Dim Map = C1Common.FlexGrid.UtilFuncs.GetEnumDataMap(cond.Attribute.ValueType, "Name")
                            grid.Cols.Item(e.Col).DataMap = Map
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles setting of the condition's operand value
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub gridConditions_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridConditions.SetUnboundValue
        If e.Col = gridConditions.Cols.Item("Operator").Index Then
            Dim cond = GetBoundRowItem(Of WaterCondition)(gridConditions, e.Row)
            ' The operator is stored on the rule, keyed by the condition.
            myRule.ConditionOperator(cond) = CType(e.Value, WNTRSettings.ConditionOperators)
        End If
    End Sub

    Private Sub gridConditions_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridConditions.BeforeDragRow
        ' The grid never reorders rows itself. The move goes through the rule's list, which raises
        ' MovedCondition and the undo record.
        e.Cancel = True
		Dim fix = gridConditions.Rows.Fixed
        ' Grid row numbers include fixed rows; list positions do not. With one fixed row, dragging
        ' row 3 to row 1 calls Move(2, 0).
        myRule.Conditions.Move(e.Row - fix, e.Position - fix)
    End Sub

    Private Sub myRule_MovedCondition(sender As WaterRule, args As Common.Databinding.MovedListItemWithUndoEventArgs(Of WaterCondition)) Handles myRule.MovedCondition
        ' A move can change which condition is first, so every row's operator style is reassigned.
        SetAllOperatorDataMaps()
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myRule_AddedCondition(sender As WaterRule, args As ModifiedListWithUndoEventArgs(Of WaterCondition)) Handles myRule.AddedCondition
        ' New items get the same value handlers as loaded ones. Removed items lose them, so
        ' nothing keeps reporting to this control.
        AddConditionHandlers(args.Item)
        NeedsErrorCheck = True
        ' Each list change is pushed as one undo step.
        UndoStack.Push(args.UndoPack)
    End Sub

    Protected Overrides Sub OnUndoStackChanged()
        MyBase.OnUndoStackChanged()
        ' True also repaints child controls, so the grids show the undone state.
        Invalidate(True)
    End Sub

    Private Sub myRule_AddedFalseAction(sender As WaterRule, args As ModifiedListWithUndoEventArgs(Of WaterAction)) Handles myRule.AddedFalseAction
        AddFalseActionHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myRule_AddedTrueAction(sender As WaterRule, args As ModifiedListWithUndoEventArgs(Of WaterAction)) Handles myRule.AddedTrueAction
        AddTrueActionHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myRule_RemovedCondition(sender As WaterRule, args As ModifiedListWithUndoEventArgs(Of WaterCondition)) Handles myRule.RemovedCondition
        RemoveConditionHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myRule_RemovedFalseAction(sender As WaterRule, args As ModifiedListWithUndoEventArgs(Of WaterAction)) Handles myRule.RemovedFalseAction
        RemoveFalseActionHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myRule_RemovedTrueAction(sender As WaterRule, args As ModifiedListWithUndoEventArgs(Of WaterAction)) Handles myRule.RemovedTrueAction
        RemoveTrueActionHandlers(args.Item)
        NeedsErrorCheck = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) Handles gridConditions.MouseMove _
                , gridFalseActions.MouseMove, gridTrueActions.MouseMove

        Dim grid = TryCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        If grid IsNot Nothing Then
            C1Common.UtilFuncs.HandleAllToolTip(grid, Nothing, toolTip, 13, e, True, False, True, 8, True)
        End If
    End Sub

    Private Sub cddcWaterElements_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcWaterElements.BeforeDropDownOpen
        Dim grid = TryCast(TryCast(sender, Control)?.Parent, C1.Win.C1FlexGrid.C1FlexGrid)
        If grid IsNot Nothing Then
            Dim targetCol = grid.Cols.Item("TargetCol").Index
            If grid.Col = targetCol Then
                Dim cond = GetBoundRowItem(Of WaterCondition)(grid, grid.Row)
                Dim defNode = New List(Of IWaterEntity)(1)
                If cond IsNot Nothing AndAlso cond.Target IsNot Nothing Then
                    defNode.Add(cond.Target)
                End If
                Dim isCond = grid Is gridConditions
                ' Conditions and actions get different chooser filters; four of the seven flags
                ' follow isCond.
                _nodeEditor.SetIncludeValues(True, True, isCond, True, isCond, isCond, isCond)
                ' Preselects the row's current target, or nothing when it has none.
                _nodeEditor.Selections = defNode
            End If
        End If
    End Sub

#End Region

#Region " Private Fields "
    Private ReadOnly _nodeEditor As New ucChooseWaterElement
    ''' <summary>
    ''' -1 while expanded; otherwise the height before collapsing.
    ''' </summary>
    Private _collapsed As Integer = -1
	Private _notesBinder As FlexGridNoteEditorTie

#End Region

    Public Sub New(forRule As WaterRule)
        InitializeComponent()
        ' Assigning the WithEvents field hooks the Handles myRule handlers. forRule must not be
        ' Nothing, because OnLoad and those handlers dereference it.
        myRule = forRule
    End Sub
End Class
