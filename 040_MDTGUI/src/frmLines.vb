' Presents a microgrid's lines in an editable FlexGrid bound to myMicrogrid.Lines, with drop-down
' editors for specifications, failure modes, fragility curves and the two end nodes. OnLoad binds
' the grid and assigns the editors, and the Microgrid setter rebinds whenever the microgrid
' changes. BeforeEdit points the shared editor at the current row's line. Each DropDownClosed
' handler rebuilds the cell's text through gridLines_GetUnboundValue. Adds, removes, deletes, node
' clears and copy-downs are recorded as UndoPacks on UndoStack. The nested MyDataTester supplies
' the per-row and wizard validation used for the error indicators.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common.FlexGrid
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI

Public Class frmLines

#Region "Constants/Read-only Values"

    ''' <summary>
    ''' Message managers used by the add- and remove-canceled handlers to show the cancellation
    ''' reasons in an OK dialog with a fixed size and title.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 125), , , , , , , "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 125), , , , , , , "Addition Failed")

#End Region

#Region "Constant/Read-Only Values"
    ''' <summary>
    ''' Shared empty list the grid is bound to whenever it must let go of the real line list: before
    ''' a microgrid swap and on close. It is shared by every instance, and nothing in this class
    ''' adds to it.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LINE_SRC As New UIDObservableKeyedBindingList(Of Line)

    ''' <summary>
    ''' Tooltip texts keyed by grid column name, read by gridLines_MouseMove; the shared constructor
    ''' extends it once.
    ''' </summary>
    Private Shared ReadOnly LINE_PROP_DESC As New Common.Collections.Dictionary(Of String, String) From {
        {"FirstNodeCol", Line.FirstNodeDescription},
        {"SecondNodeCol", Line.SecondNodeDescription},
        {"Length", Line.LengthDescription}}

    ''' <summary>
    ''' Runs once per type before first use, so the description dictionary is complete before any
    ''' form shows tooltips.
    ''' </summary>
    Shared Sub New()
        UtilFuncs.AddSpecifiedColumnDescriptions(LINE_PROP_DESC, "line")
    End Sub
#End Region

#Region "Fields"

    ''' <summary>
    ''' Sort state handed to BeforeGridSort and then AfterGridSort, so a sort started in BeforeSort
    ''' is finished in AfterSort.
    ''' </summary>
    Private _lineSortUndo As UndoableSort(Of Line)

    ''' <summary>
    ''' One instance of each drop-down editor per form, reused for every row; BeforeEdit retargets
    ''' it to the edited line, and OnFormClosed closes it.
    ''' </summary>
    Private ReadOnly _specEditor As New ucLineSpecSelector(False)
    Private ReadOnly _fmEditor As New ucEditFailureModes
    Private ReadOnly _fcEditor As New ucEditFragilityCurves
    Private ReadOnly _nodeEditor As New ucNodeSelector

    ''' <summary>
    ''' Read only in OnLoad, so InitialSelection must be set before the form loads to have any
    ''' effect.
    ''' </summary>
    Private _initSel As Line = Nothing

    ''' <summary>
    ''' Created at the end of OnLoad and closed in OnFormClosed; it ties the "Notes" column to a
    ''' note editor.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie
#End Region

#Region "Methods"

    ''' <summary>
    ''' Lets callers validate a microgrid's lines without creating the form.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal mg As Microgrid) As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

    ''' <summary>
    ''' Runs the base checks first, then merges the per-row results into the log the base returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Dim locErrLog As Log = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(locErrLog)
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Row to select and scroll to when the form loads.
    ''' </summary>
    Public WriteOnly Property InitialSelection As Line
        Set(ByVal value As Line)
            _initSel = value
        End Set
    End Property

#End Region

#Region "Overridders"

    ''' <summary>
    ''' Row-level error marks live on gridLines, so they are cleared here in addition to the base
    ''' indicators.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridLines)
    End Sub

    ''' <summary>
    ''' Order matters: the grid is initialized and bound before the initial selection is applied,
    ''' because rows only exist once bound.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridLines, True, True)

        'Init data sources for all controls
        RebindLineGrid()

        If _initSel IsNot Nothing Then UtilFuncs.SelectAndScrollToRow(gridLines, _initSel)

        Dim firstNodeCol As Integer = gridLines.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridLines.Cols("SecondNodeCol").Index

        ' Node columns are sized to their content after binding, when the node values are present.
        gridLines.AutoSizeCol(firstNodeCol)
        gridLines.AutoSizeCol(secondNodeCol)

        'Assign the drop-down forms (do this in OnLoad rather than InitializeComponent if any of these forms depend on being
        'set within a Microgrid (since setting Microgrid happens after InitializeComponent)
        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor

        ' Single selection, because each end of a line holds one node; cddcNodes_DropDownClosed
        ' takes only the first selection anyway.
        _nodeEditor.SelectionMode = ucNodeSelector.SelectionModeEnum.Single
        cddcNodes.DropDownForm = _nodeEditor 'Since cddcNodes is shared between both node cols, it 
        'avoids having to add a controAdd_EventHandlerslChanged event handler twice.  Since the handler is individualized anyway (ie: both node cols have 
        'different handlers, no concerns about whether these need to be equal for removal purposes)

        _nodeEditor.Microgrid = myMicrogrid

        'Set column editors (do this in OnLoad rather than InitializeComponent if any of these editors depend on being
        'set within a Microgrid (since setting Microgrid happens after InitializeComponent)
        gridLines.Cols("FragCurves").Editor = cddcFragCurves
        ' Both node columns share cddcNodes, and the specification and baseline columns share
        ' cddcSpecs; the handlers below tell the cases apart by the grid's current column.
        gridLines.Cols("FailModes").Editor = cddcFailModes
        gridLines.Cols("SpecificationsCol").Editor = cddcSpecs
        gridLines.Cols("FirstNodeCol").Editor = cddcNodes
        gridLines.Cols("SecondNodeCol").Editor = cddcNodes
        gridLines.Cols("BaselineSpecCol").Editor = cddcSpecs

        _notesBinder = New FlexGridNoteEditorTie(gridLines, "Notes")
    End Sub

    ''' <summary>
    ''' Rebinding to the empty list drops the grid's hold on the microgrid's line list before the
    ''' editors and the notes tie are closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        'We don't need to remove these entity handlers explicitly.
        'They were added as UIEntityHandlers and thus are connected to the UI which is going down anyway.

        'Remove binding sources completely so as to clear any event handlers from them
        RebindGrid(Of Line)(gridLines, EMPTY_LINE_SRC, EMPTY_LINE_SRC, AddressOf list_SortApplied)

        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _nodeEditor.Close()

        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Subscribes this form to every existing line; lines added later are subscribed in
    ''' myMicrogrid_AddedLine.
    ''' </summary>
    Protected Overrides Sub AddMicrogridHandlers()
        MyBase.AddMicrogridHandlers()

        If myMicrogrid IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Lines, AddressOf AddLineHandlers, 500)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddMicrogridHandlers, unsubscribing from every line currently in the list.
    ''' </summary>
    Protected Overrides Sub RemoveMicrogridHandlers()
        MyBase.RemoveMicrogridHandlers()

        If myMicrogrid IsNot Nothing Then
            Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Lines, AddressOf RemoveLineHandlers, 500)
        End If
    End Sub

    ''' <summary>
    ''' Null lines are ignored. Subscribes to the unreliable and fragile events, to list changes on
    ''' the "Specification" list and to the affiliated value events.
    ''' </summary>
    Protected Overridable Sub AddLineHandlers(ByVal l As Line)
        If l Is Nothing Then Return
        MyBase.AddUnreliableHandlers(l)
        MyBase.AddFragileHandlers(l)
        AddAllListChangeEvents(l, Me, "Specification")
        AddAllAffiliatedValueEvents(l, Me)
    End Sub

    ''' <summary>
    ''' Must stay the exact inverse of AddLineHandlers, or a line would keep notifying this form
    ''' after removal.
    ''' </summary>
    Protected Overridable Sub RemoveLineHandlers(ByVal l As Line)
        If l Is Nothing Then Return
        RemoveUnreliableHandlers(l)
        RemoveFragileHandlers(l)
        RemoveAllListChangeEvents(l, Me, "Specification")
        RemoveAllAffiliatedValueEvents(l, Me)
    End Sub

    ''' <summary>
    ''' After undo or redo changes the data, any open cell editor is finished so it does not hold a
    ''' value from before the change.
    ''' </summary>
    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        gridLines.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridLines.FinishEditing()
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' A line moved in the list is handled like a property change on all rows; a canceled move goes
    ''' through the shared cancel handler.
    ''' </summary>
    Private Sub myMicrogrid_MovedLine(ByVal sender As Microgrid, ByVal args As MovedListItemWithUndoEventArgs(Of Line)) Handles myMicrogrid.MovedLine
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myMicrogrid_MoveLineCanceled(ByVal sender As Microgrid, ByVal args As MoveListItemCanceledEventArgs(Of Line)) Handles myMicrogrid.MoveLineCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' Binds the grid to the current microgrid's lines; it dereferences myMicrogrid, so a microgrid
    ''' must be set first.
    ''' </summary>
    Private Sub RebindLineGrid()
        RebindGrid(Of Line)(gridLines, myMicrogrid.Lines, EMPTY_LINE_SRC, AddressOf list_SortApplied)
    End Sub

#Region "Drag & Drop"

    ''' <summary>
    ''' The grid's own row move is canceled and the move is made in the data list instead,
    ''' converting grid rows to list indices. With one fixed row, dragging grid row 3 to position 1
    ''' moves list item 2 to index 0.
    ''' </summary>
    Private Sub gridLines_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridLines.BeforeDragRow
        e.Cancel = True
        Dim [oF] As Integer = gridLines.Rows.Fixed
        myMicrogrid.Lines.Move(e.Row - [oF], e.Position - [oF])
    End Sub

#End Region

#Region "Sort"
    ''' <summary>
    ''' The clicked column's caption is passed on as the name of the sort.
    ''' </summary>
    Private Sub gridLines_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridLines.BeforeSort
        UtilFuncs.BeforeGridSort(Of Line)(gridLines, _lineSortUndo, "line", gridLines.Cols(e.Col).Caption)
    End Sub

    Private Sub gridLines_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridLines.AfterSort
        AfterGridSort(Of Line)(gridLines, _lineSortUndo)
    End Sub
#End Region

#Region "Error Indication"

    ''' <summary>
    ''' Each bound row is checked with MyDataTester.Test, which is Line.VerifyUsability, and the
    ''' results are merged into errLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(Of Line)(gridLines, AddressOf MyDataTester.Test))
    End Function

#End Region

#Region "Adding and Removing Lines"
    ''' <summary>
    ''' Newly added lines are subscribed, and the add's UndoPack is pushed so it can be undone from
    ''' this form.
    ''' </summary>
    Private Sub myMicrogrid_AddedLine(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Line)) Handles myMicrogrid.AddedLine
        AddLineHandlers(args.Item)
        Me(True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' A canceled add shows its reasons in the "Addition Failed" dialog.
    ''' </summary>
    Private Sub myMicrogrid_AddLineCanceled(ByVal sender As Microgrid, ByVal args As ModifyListCanceledEventArgs(Of Line)) Handles myMicrogrid.AddLineCanceled
        DisplayCancellationReasons(args, MMAddFailed)
        Me(False, , , True) = True
    End Sub

    ''' <summary>
    ''' Unsubscribes the removed line before pushing the removal's UndoPack.
    ''' </summary>
    Private Sub myMicrogrid_RemovedLine(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Line)) Handles myMicrogrid.RemovedLine
        RemoveLineHandlers(args.Item)
        Me(True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' A canceled removal shows its reasons in the "Deletion Failed" dialog.
    ''' </summary>
    Private Sub myMicrogrid_RemoveLineCanceled(ByVal sender As Microgrid, ByVal args As ModifyListCanceledEventArgs(Of Line)) Handles myMicrogrid.RemoveLineCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, , , True) = True
    End Sub
#End Region

#Region "Key Handlers"

    ''' <summary>
    ''' Ctrl+C copies, Ctrl+V pastes, and Delete first tries whole-row deletion and then clears the
    ''' selected cells.
    ''' </summary>
    Private Sub gridLines_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridLines.KeyDown
        Dim showCut As Boolean = e.Control

        If showCut AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf showCut AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            ' If any whole lines were deleted, nothing else is cleared for this key press.
            If DeleteSelectedItems(gridLines, myMicrogrid.Lines, EachWordUpper(GetTypeName(Of Line)("Name")), myMicrogrid.GetTypeAndIDString(), Nothing, True) > 0 Then
                e.Handled = True
                Return
            End If

            Dim firstNodeCol As Integer = gridLines.Cols("FirstNodeCol").Index
            Dim secondNodeCol As Integer = gridLines.Cols("SecondNodeCol").Index

            Dim sel As CellRange = gridLines.Selection
            Dim firstNodeColSelected As Boolean = sel.ContainsCol(firstNodeCol)
            Dim secondNodeColSelected As Boolean = sel.ContainsCol(secondNodeCol)
            Dim anyNodeColSelected As Boolean = firstNodeColSelected OrElse secondNodeColSelected
            ' True only when the selection starts exactly on the first node column and ends
            ' exactly on the second. With node columns 3 and 4, a selection of 3 to 4 is true, and
            ' 2 to 4 is false even though it contains both.
            Dim bothNodesColSelected As Boolean = ((sel.c1 = firstNodeCol AndAlso sel.c2 = secondNodeCol))

            Dim items As IReadOnlyCollection(Of Line) = GetSelectedBoundRowItems(Of Line)(gridLines, False)
            Dim oldPack As UndoPack = Nothing

            If anyNodeColSelected Then
                'Add Manual Undo Pack
                If Not bothNodesColSelected Then
                    ' One UndoPack gathers all the node clears so a single undo restores them;
                    ' with one line its description is empty.
                    oldPack = New UndoPack(If(items.Count > 1, "Clear multiple properties from multiple lines.", String.Empty))
                Else
                    Dim colWord As String = If(firstNodeColSelected AndAlso secondNodeColSelected, "both nodes", If(firstNodeColSelected, "first node", "second node"))
                    oldPack = New UndoPack(If(items.Count > 1, "Clear " & colWord & " from multiple lines.", String.Empty))
                End If

                ' Each selected line loses the node in every selected node column, recorded in
                ' oldPack.
                For Each ln As Line In items
                    If firstNodeColSelected Then ln.FirstNode(oldPack) = Nothing
                    If secondNodeColSelected Then ln.SecondNode(oldPack) = Nothing
                Next

                e.Handled = True
            End If

            ' The specification, failure mode and fragility columns are cleared with the same
            ' oldPack, which stays Nothing when no node column was selected. Or keeps Handled true
            ' if the node clear already set it.
            e.Handled = e.Handled Or OnDeleteFromSpecifiedUnreliableGrid(Of LineSpec, Line)(gridLines, myMicrogrid.Lines, EachWordUpper(GetTypeName(Of Line)("Name")),
                                                                               myMicrogrid.GetTypeAndIDString(), oldPack, "SpecificationsCol", "FailModes",
                                                                               "FragCurves") > 0
        End If
    End Sub

    ''' <summary>
    ''' Pasted items go into myMicrogrid.Lines, with errors reported through MMPasteErrors; the key
    ''' is always marked handled.
    ''' </summary>
    Private Sub PasteSelectedItemsFromClipboard(ByVal e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, Line)(myMicrogrid.Lines, gridLines, True, EachWordUpper(GetTypeName(Of Line)("Name")), myMicrogrid.GetTypeAndIDString(), MMPasteErrors, myMicrogrid)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' With nothing selected the key is left unhandled, so the grid's default Ctrl+C behavior still
    ''' runs.
    ''' </summary>
    Private Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)
        Dim selLines As IReadOnlyCollection(Of Line) = GetSelectedBoundRowItems(Of Line)(gridLines, True)

        If selLines.Count > 0 Then
            CopyItemsToClipboard(selLines, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the column tooltips from LINE_PROP_DESC as the mouse moves over the grid.
    ''' </summary>
    Private Sub gridLines_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridLines.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridLines, LINE_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region

#Region "Grid Population"

    ''' <summary>
    ''' Supplies the computed text or objects for the unbound columns. Column indices are looked up
    ''' by name on each call, so column order does not matter.
    ''' </summary>
    Private Sub gridLines_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridLines.GetUnboundValue
        Dim firstNodeCol As Integer = gridLines.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridLines.Cols("SecondNodeCol").Index
        Dim specCol As Integer = gridLines.Cols("SpecificationsCol").Index
        Dim failModesCol As Integer = gridLines.Cols("FailModes").Index
        Dim baselineSpecCol As Integer = gridLines.Cols("BaselineSpecCol").Index
        Dim fragCurvesCol As Integer = gridLines.Cols("FragCurves").Index

        Dim ln As Line = GetBoundRowItem(Of Line)(gridLines, e.Row)

        ' Rows with no bound line leave e.Value untouched.
        If ln Is Nothing Then Return

        If e.Col = firstNodeCol Then
            e.Value = ln.FirstNode
        ElseIf e.Col = secondNodeCol Then
            e.Value = ln.SecondNode
        ElseIf e.Col = specCol Then
            Dim specs As IKeyedCollectionWithUndo(Of Guid, LineSpec) = ln.Specifications

            ' No specifications leaves the cell blank, one shows its StringID, and three show "3
            ' Specification Options".
            If specs.Count = 1 Then
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                e.Value = specs.Count & " Specification Options"
            End If
        ElseIf e.Col = failModesCol Then
            e.Value = MakePluralPhrase("Failure Mode", ln.FailureModes.Count, False, True)
        ElseIf e.Col = baselineSpecCol Then
            e.Value = ln.BaselineSpecification
        ElseIf e.Col = fragCurvesCol Then
            e.Value = MakePluralPhrase("Fragility", ln.FragilityCurves.Count, False, True)
        End If
    End Sub

    ''' <summary>
    ''' On rows without a line, editing is canceled for the drop-down columns only; other columns
    ''' still edit normally.
    ''' </summary>
    Private Sub gridLines_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridLines.BeforeEdit
        Dim specCol As Integer = gridLines.Cols("SpecificationsCol").Index
        Dim baselineSpecCol As Integer = gridLines.Cols("BaselineSpecCol").Index
        Dim failModesCol As Integer = gridLines.Cols("FailModes").Index
        Dim firstNodeCol As Integer = gridLines.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridLines.Cols("SecondNodeCol").Index
        Dim fragCurvesCol As Integer = gridLines.Cols("FragCurves").Index

        Dim ln As Line = GetBoundRowItem(Of Line)(gridLines, e.Row)

        If ln Is Nothing Then
            e.Cancel = e.Col = specCol OrElse e.Col = failModesCol OrElse e.Col = firstNodeCol OrElse e.Col = secondNodeCol OrElse
                       e.Col = baselineSpecCol OrElse e.Col = fragCurvesCol
            Return
        End If

        ' The specification editor serves both specification columns; SelectBaselineSpec tells it
        ' which one is being edited.
        If specCol = e.Col Then
            _specEditor.Line = ln
            _specEditor.SelectBaselineSpec = False
        ElseIf baselineSpecCol = e.Col Then
            _specEditor.Line = ln
            _specEditor.SelectBaselineSpec = True
        ElseIf failModesCol = e.Col Then
            _fmEditor.Unreliable = ln
        ElseIf firstNodeCol = e.Col Then

            ' The current node, if any, is preselected so the drop-down opens showing it.
            Dim selections As New List(Of IMicrogridNode)(1)

            If ln IsNot Nothing AndAlso ln.HasFirstNode Then selections.Add(ln.FirstNode)

            ' The node editor is shared by both node columns, so its include flags are reset the
            ' same way for each before opening.
            _nodeEditor.SetIncludeValues(True, True, True, True, True, True, True, True, True, True, True, True, True, True, True)
            _nodeEditor.Selections = selections
        ElseIf secondNodeCol = e.Col Then

            Dim selections As New List(Of IMicrogridNode)(1)

            If ln IsNot Nothing AndAlso ln.HasSecondNode Then selections.Add(ln.SecondNode)

            _nodeEditor.SetIncludeValues(True, True, True, True, True, True, True, True, True, True, True, True, True, True, True)
            _nodeEditor.Selections = selections
        ElseIf fragCurvesCol = e.Col Then
            _fcEditor.Fragile = ln
        End If
    End Sub

    ''' <summary>
    ''' Each DropDownOpened handler hands focus to its editor so it takes keyboard input at once.
    ''' </summary>
    Private Sub cddcSpecs_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' The editors change the line directly, so on close the control's value is rebuilt by calling
    ''' gridLines_GetUnboundValue for the current cell, matching the grid's text.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim oRow As Integer = gridLines.Row
        Dim oCol As Integer = gridLines.Col

        Dim specCol As Integer = gridLines.Cols("SpecificationsCol").Index
        Dim baselineSpecCol As Integer = gridLines.Cols("BaselineSpecCol").Index

        If oCol = specCol OrElse oCol = baselineSpecCol Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(oRow, oCol, Nothing)
            gridLines_GetUnboundValue(gridLines, args)
            cddcSpecs.Value = args.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim oRow As Integer = gridLines.Row
        Dim oCol As Integer = gridLines.Col

        Dim failModesCol As Integer = gridLines.Cols("FailModes").Index

        If oCol = failModesCol Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(oRow, oCol, Nothing)
            gridLines_GetUnboundValue(gridLines, args)
            cddcFailModes.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Design options are copied from the microgrid each time the list opens, so it shows the
    ''' microgrid's current ones.
    ''' </summary>
    Private Sub cddcNodes_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles cddcNodes.DropDownOpened
        _nodeEditor.IncludedDesignOptions = myMicrogrid.DesignOptions
        _nodeEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Runs only once both ends are set. It finds the first bus connected to the line, then moves
    ''' each bus-type terminal asset onto it and reattaches its lines, all recorded in pk.
    ''' </summary>
    Private Sub CheckForNewBusAssignment(ByVal l As Line)
        If l.HasFirstNode AndAlso l.HasSecondNode Then
            Dim pk As New UndoPack("Re-assigning any busses needed for node change to " & l.GetTypeAndIDString)

            'Get most likely bus, if any.  This is the same logic as found in Line.Connect, except have no
            'sc/meta nodeBusBase to reference.
            '(If this gets updated in Line then it should get updated here as well)
            Dim bus As Bus = FindAllConnectedBusses(l, False, False).FirstOrDefault()

            ' Attached lines are captured before Install so the same lines can be reattached
            ' afterwards.
            For Each n As IMicrogridNode In FindConnectedOrRelatedTerminalAssets(l, False)
                Dim b As IBusEntity = TryCast(n, IBusEntity)

                ' With no connected bus found, no asset is changed.
                If b IsNot Nothing AndAlso bus IsNot Nothing Then
                    Dim lines As List(Of Common.Util.Pair(Of Line, Boolean)) = FindAttachedLines(n)
                    b.Install(bus, pk)
                    ReAttachLines(n, lines, pk)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes the chosen node into the edited end of the line. An empty selection gives Nothing
    ''' from FirstOrDefault and so clears that end.
    ''' </summary>
    Private Sub cddcNodes_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcNodes.DropDownClosed
        Dim firstNodeCol As Integer = gridLines.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridLines.Cols("SecondNodeCol").Index

        Dim oRow As Integer = gridLines.Row
        Dim oCol As Integer = gridLines.Col

        If oCol = firstNodeCol OrElse oCol = secondNodeCol Then
            Dim br As Line = GetBoundRowItem(Of Line)(gridLines, oRow)

            If br IsNot Nothing Then
                If oCol = firstNodeCol Then
                    br.FirstNode = _nodeEditor.Selections.FirstOrDefault
                ElseIf oCol = secondNodeCol Then
                    br.SecondNode = _nodeEditor.Selections.FirstOrDefault
                End If

                ' Checks for a bus assignment after the node is written, so the check sees the new
                ' connection.
                CheckForNewBusAssignment(br)

                Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(oRow, oCol, Nothing)
                gridLines_GetUnboundValue(gridLines, args)
                cddcNodes.Value = args.Value

                ' Invalidates the row so cells depending on the new node repaint.
                gridLines.Rows(oRow).Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the fragility control from the grid's computed text, like the other close
    ''' handlers.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim oRow As Integer = gridLines.Row
        Dim oCol As Integer = gridLines.Col

        If oCol = gridLines.Cols("FragCurves").Index Then
            Dim args As New C1.Win.C1FlexGrid.UnboundValueEventArgs(oRow, oCol, Nothing)
            gridLines_GetUnboundValue(gridLines, args)
            cddcFragCurves.Value = args.Value
        End If
    End Sub

#End Region

#Region "ContextMenuStrip"

#Region "Copy Down"

    ''' <summary>
    ''' The source is the line on the grid's current row; the selection and target column go to the
    ''' shared copy-down routine.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer, ByVal li As Integer, ByVal valGet As Func(Of Line, ValT), ByVal specSet As Action(Of Line, ValT))
        UtilFuncs.DoCopyDown(Of Line, ValT)(GetBoundRowItem(Of Line)(gridLines, gridLines.Row), myMicrogrid.Lines, gridLines.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the current row's values into the lines below, limited to the selected columns.
    ''' Everything goes into one Sequential UndoPack pushed as a single undo step.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemCopyDown.Click
        Dim cdPack As UndoPack = Nothing

        Dim lSrc As Line = GetBoundRowItem(Of Line)(gridLines, gridLines.Row)

        If lSrc IsNot Nothing Then
            Dim rng As CellRange = gridLines.Selection

            Dim specCol As Integer = gridLines.Cols("SpecificationsCol").Index
            Dim baselineSpecCol As Integer = gridLines.Cols("BaselineSpecCol").Index
            Dim failModesCol As Integer = gridLines.Cols("FailModes").Index
            Dim fragCurvesCol As Integer = gridLines.Cols("FragCurves").Index
            Dim nodeACol As Integer = gridLines.Cols("FirstNodeCol").Index
            Dim nodeBCol As Integer = gridLines.Cols("SecondNodeCol").Index
            Dim rCostCol As Integer = gridLines.Cols("RetrofitCost").Index
            Dim lengthCol As Integer = gridLines.Cols("Length").Index
            Dim notesCol As Integer = gridLines.Cols("Notes").Index

            ' The source line's list index, where the copy-downs start.
            Dim afterSrc As Integer = myMicrogrid.Lines.IndexOf(lSrc)

            cdPack = New UndoPack("Copy all selected items from " & lSrc.GetTypeAndIDString & " down to all lines below.", ICompoundUndoable.BehaviorType.Sequential)

            ' A column is copied only if it lies within the selection. With columns 2 to 5
            ' selected and the specification column at 4, the specifications are copied down.
            If rng.c1 <= specCol AndAlso rng.c2 >= specCol Then CopySpecsDown(Of LineSpec, Line)(myMicrogrid.Lines, afterSrc, True, cdPack)
            If rng.c1 <= baselineSpecCol AndAlso rng.c2 >= baselineSpecCol Then CopyBaselineSpecDown(Of LineSpec, Line)(myMicrogrid.Lines, afterSrc, cdPack)
            If rng.c1 <= failModesCol AndAlso rng.c2 >= failModesCol Then CopyFailureModesDown(Of Line)(myMicrogrid.Lines, afterSrc, True, cdPack)
            If rng.c1 <= fragCurvesCol AndAlso rng.c2 >= fragCurvesCol Then CopyFragilityCurvesDown(Of Line)(myMicrogrid.Lines, afterSrc, True, cdPack)

            ' For these five the selection is passed along with each column index; every setter
            ' records its change in cdPack.
            DoCopyDown(rCostCol, afterSrc, Function(spec) spec.RetrofitCost, Sub(spec, val) spec.RetrofitCost(cdPack) = val)
            DoCopyDown(lengthCol, afterSrc, Function(spec) spec.Length, Sub(spec, val) spec.Length(cdPack) = val)
            DoCopyDown(nodeACol, afterSrc, Function(spec) spec.FirstNode, Sub(spec, val) spec.FirstNode(cdPack) = val)
            DoCopyDown(nodeBCol, afterSrc, Function(spec) spec.SecondNode, Sub(spec, val) spec.SecondNode(cdPack) = val)
            DoCopyDown(notesCol, afterSrc, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(cdPack) = val)
            UndoStack.Push(cdPack)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The menu opens only when copy-down applies to this grid and the selection reaches past the
    ''' StringID column.
    ''' </summary>
    Private Sub cmsLines_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsLines.Opening
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridLines)

        If Not e.Cancel Then
            'Make sure user is not clicking the blank field or stringID header row
            If gridLines.Selection.c2 <= gridLines.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

#End Region

#Region "Designer/ Form Variables"

    ''' <summary>
    ''' Every constructor calls InitializeComponent after the base constructor, so designer controls
    ''' exist before OnLoad runs.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal mg As Microgrid)
        MyBase.New(mg)

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal parent As Form)
        MyBase.New(mg, parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(mg, parent, utils)
        InitializeComponent()
    End Sub

#Region "Microgrid Control Code"

    ''' <summary>
    ''' Releases the old list by binding to the empty one before the base changes myMicrogrid, then
    ''' binds the new lines and retargets the node editor.
    ''' </summary>
    Public Overrides Property Microgrid As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(ByVal value As Microgrid)
            RebindGrid(Of Line)(gridLines, EMPTY_LINE_SRC, EMPTY_LINE_SRC, AddressOf list_SortApplied)

            MyBase.Microgrid = value
            RebindLineGrid()
            _nodeEditor.Microgrid = myMicrogrid
        End Set
    End Property

#End Region

#End Region

#Region "Nested Classes"

    ''' <summary>
    ''' Validates lines for the error indicators and for wizard tree entries, holding the microgrid
    ''' the instance tests.
    ''' </summary>
    Private Class MyDataTester : Inherits DataTester

        Private ReadOnly _mg As Microgrid

#Region "Methods"

        ''' <summary>
        ''' This overload, which receives the tree manager, runs the error test; the single-argument
        ''' overload runs the task test.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Log
            Return ErrorTest(entry, _mg)
        End Function

        Public Overloads Shared Function ErrorTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mg As Microgrid) As Log
            ' Errors are tested with TestLineNoFailModes and reported against the "FailModes"
            ' column of "gridLines".
            Return DataTester.ErrorTestUnreliables(Of Line)(entry, mg.Lines, "gridLines", AddressOf TestLineNoFailModes, Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Builds a fresh log per line covering notes, string ID, failure modes, specifications,
        ''' both nodes, distinct nodes and length.
        ''' </summary>
        Protected Overloads Shared Function TestLineNoFailModes(ByVal l As Line) As Log
            Dim locLog As New Log

            locLog.AddEntry(l.CheckNotes)
            locLog.AddEntry(l.CheckStringID)

            l.CheckHasFailureModes(locLog)
            l.CheckHasSpecifications(locLog)
            l.CheckHasFirstNode(locLog)
            l.CheckHasSecondNode(locLog)
            l.CheckNodesNotSame(locLog)
            l.CheckLength(locLog)

            Return locLog
        End Function

        ''' <summary>
        ''' Per-row test used by UpdateRowErrorIndicators.
        ''' </summary>
        Public Overloads Shared Function Test(ByVal l As Line) As Log
            Return l.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Task checks report against the same grid and "FailModes" column as the error test.
        ''' </summary>
        Public Overloads Shared Function TaskTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mg As Microgrid) As Log
            Return DataTester.TaskTestUnreliables(Of Line)(entry, mg.Lines, "gridLines", Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' Per-line task test, looking for to-do items in the line's notes.
        ''' </summary>
        Public Overloads Shared Function TaskTest(ByVal l As Line) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(ByVal mg As Microgrid)
            _mg = mg
        End Sub

#End Region 'Methods

    End Class

#End Region

End Class
