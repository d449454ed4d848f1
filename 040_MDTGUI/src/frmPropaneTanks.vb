' Shows a microgrid's propane tanks in a FlexGrid bound to its PropaneTanks list, and supports
' editing, row dragging, sorting, copy, paste, delete and copy-down. Changes go through the list,
' and the microgrid's added, removed and moved events push their undo packs onto the form's
' UndoStack and attach or detach per-tank handlers. The two specification columns are unbound:
' GetUnboundValue builds their text, BeforeEdit points the shared spec selector at the row's tank,
' and closing the drop-down refreshes the shown value. The nested tester checks every tank and
' tags each log with the row to navigate to. The grid is unbound to an empty list before the
' microgrid is swapped and when the form closes.
Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Util
Imports Common.Undoing
Imports Common.Entities.GUI
Imports Common.GUI.Util.UtilFuncs
Imports Common.Logging.GUI
Imports Common.Wizard.GUI
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.Controls.UtilFuncs

Public Class frmPropaneTanks
    Inherits MDTMicrogridForm

    ''' <summary>
    ''' Shared by all instances and passed to DisplayCancellationReasons when the microgrid cancels
    ''' a removal.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125),,,,,,, "Deletion Failed")
    ''' <summary>
    ''' Used the same way as MMRemoveFailed, but for cancelled additions.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125),,,,,,, "Addition Failed")

#Region "Static Glue Logic"

    ''' <summary>
    ''' An empty list that the grid is bound to while it is detached, so no cell edit can reach a
    ''' microgrid the form no longer shows.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TANK_SRC As New BindingList(Of PropaneTank)

    ''' <summary>
    ''' Column tooltip texts keyed by column name; they are read by HandleAllToolTip in
    ''' gridTanks_MouseMove.
    ''' </summary>
    Private Shared ReadOnly TANK_PROP_DESC As IDictionary(Of String, String)

    ''' <summary>
    ''' Builds the tooltip table once per type: InitialQuantity gets its text from PropaneTank, then
    ''' AddSpecifiedColumnDescriptions adds more entries under the "propane tank" label.
    ''' </summary>
    Shared Sub New()
        Dim desc As New Dictionary(Of String, String)
        desc.Add("InitialQuantity", PropaneTank.InitialQuantityDescription)
        TANK_PROP_DESC = desc
        AddSpecifiedColumnDescriptions(TANK_PROP_DESC, "propane tank")
    End Sub

#End Region
#Region "Instance Glue Logic"

    ''' <summary>
    ''' Passed to BeforeGridSort and then to AfterGridSort, so the two sort handlers share this
    ''' field.
    ''' </summary>
    Private _tankSortUndo As UndoableSort(Of PropaneTank)

    ''' <summary>
    ''' One selector serves both specification columns; gridTanks_BeforeEdit sets its tank and
    ''' baseline flag before each edit opens.
    ''' </summary>
    Private ReadOnly _specEditor As New ucPropaneTankSpecSelector(False)

    ''' <summary>
    ''' Read only in OnLoad, so a value set after the form has loaded is not applied.
    ''' </summary>
    Private _initSel As PropaneTank = Nothing

    ''' <summary>
    ''' Created in OnLoad, after the grid is bound, and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(mg As Microgrid)
        MyBase.New(mg)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(mg As Microgrid, parent As Form)
        MyBase.New(mg, parent)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(mg As Microgrid, parent As Form, utils As SubformUtilities)
        MyBase.New(mg, parent, utils)
        InitializeComponent()
    End Sub

#End Region

    Public Overrides Property Microgrid() As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(value As Microgrid)
            ' Completely detach controls so that there's no inadvertent changes made to the old microgrid.
            RebindGrid(gridTanks, EMPTY_TANK_SRC, EMPTY_TANK_SRC, AddressOf list_SortApplied)
            ' The base setter must run before RebindTankGrid, because that method reads
            ' myMicrogrid.PropaneTanks from the new value.
            MyBase.Microgrid = value
            RebindTankGrid()
        End Set
    End Property

#Region "Data Tester"

    ''' <summary>
    ''' Gives the wizard a tester bound to mg, so no instance of the form is needed to check tanks.
    ''' </summary>
    Public Shared Function CreateDataTester(mg As Microgrid) As IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _mg As Microgrid

        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub

        ''' <summary>
        ''' The overload that takes a manager reports usability errors, while the one without it
        ''' (TestEntry(entry)) reports to-do notes.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Each tank's log gets navigation to grid row i, column 0, in gridTanks, where i is its
        ''' list index. For example, the third tank points to row 2. The logs are then merged into a
        ''' single result.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim result As New Log
            For i As Integer = 0 To mg.PropaneTanks.Count - 1
                Dim subLog = Test(mg.PropaneTanks(i))
                Dim nav As New C1FlexGridRowColNavigation(i, Nothing, 0)
                UpdateUserData(subLog, entry, New Pair(Of String, BasicNavigation)("gridTanks", nav))
                result.Merge(subLog)
            Next
            Return result
        End Function

        Public Shared Function Test(dt As PropaneTank) As Log
            Return dt.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        ''' <summary>
        ''' Same loop as ErrorTest, but each tank goes through the to-do check instead of
        ''' VerifyUsability.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim result As New Log
            For i As Integer = 0 To mg.PropaneTanks.Count - 1
                Dim subLog = TaskTest(mg.PropaneTanks(i))
                Dim nav As New C1FlexGridRowColNavigation(i, Nothing, 0)
                UpdateUserData(subLog, entry, New Pair(Of String, BasicNavigation)("gridTanks", nav))
                result.Merge(subLog)
            Next
            Return result
        End Function

        Public Shared Function TaskTest(dt As PropaneTank) As Log
            Return dt.CheckNotesForToDos(Nothing, True)
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Base indicators are updated first, and the row errors are then merged into the same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridTanks, True, False)
    End Sub

    Public WriteOnly Property InitialSelection As PropaneTank
        Set(value As PropaneTank)
            _initSel = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The grid is set up before binding, and the initial selection is applied only after
        ' RebindTankGrid so that the target row exists.
        DefaultInitializeGrid(gridTanks, True, True)
        RebindTankGrid()

        If _initSel IsNot Nothing Then SelectAndScrollToRow(gridTanks, _initSel)

        ' Both specification columns share the cddcSpecs editor, which hosts the single
        ' _specEditor drop-down.
        cddcSpecs.DropDownForm = _specEditor
        CType(gridTanks.Cols("SpecificationsCol"), C1.Win.C1FlexGrid.RowCol).Editor = cddcSpecs
        CType(gridTanks.Cols("BaselineSpecCol"), C1.Win.C1FlexGrid.RowCol).Editor = cddcSpecs

        _notesBinder = New FlexGridNoteEditorTie(gridTanks, NameOf(PropaneTank.Notes))
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Completely detach controls so that there's no inadvertent changes made to the old microgrid.
        RebindGrid(gridTanks, EMPTY_TANK_SRC, EMPTY_TANK_SRC, AddressOf list_SortApplied)
        _specEditor.Close()
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub AddMicrogridHandlers()
        MyBase.AddMicrogridHandlers()
        ' Attaches handlers to each tank already in the list; tanks added later get theirs in
        ' myMicrogrid_AddedPropaneTank.
        If myMicrogrid IsNot Nothing Then Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.PropaneTanks, AddressOf AddTankHandlers, 500)
    End Sub

    Protected Overrides Sub RemoveMicrogridHandlers()
        MyBase.RemoveMicrogridHandlers()
        If myMicrogrid IsNot Nothing Then Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.PropaneTanks, AddressOf RemoveTankHandlers, 500)
    End Sub

    ''' <summary>
    ''' Null tanks are ignored. The list-change events are tied to the "Specification" member, so
    ''' edits to a tank's spec list reach the form.
    ''' </summary>
    Protected Overridable Sub AddTankHandlers(dt As PropaneTank)
        If dt Is Nothing Then Return
        AddAllAffiliatedValueEvents(dt, Me)
        AddAllListChangeEvents(dt, Me, "Specification")
    End Sub

    Protected Overridable Sub RemoveTankHandlers(dt As PropaneTank)
        If dt Is Nothing Then Return
        RemoveAllAffiliatedValueEvents(dt, Me)
        RemoveAllListChangeEvents(dt, Me, "Specification")
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Ends any cell edit still in progress, so the grid does not keep a value from before the
        ' redo.
        gridTanks.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        gridTanks.FinishEditing()
    End Sub

    ''' <summary>
    ''' A reorder is treated like any other property change and goes through the shared changed
    ''' handler.
    ''' </summary>
    Private Sub myMicrogrid_MovedPropaneTank(sender As Microgrid, args As MovedListItemWithUndoEventArgs(Of PropaneTank)) Handles myMicrogrid.MovedPropaneTank
        Me.entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myMicrogrid_MovePropaneTankCanceled(sender As Microgrid, args As MoveListItemCanceledEventArgs(Of PropaneTank)) Handles myMicrogrid.MovePropaneTankCanceled
        Me.entity_ChangePropCanceled(sender, args)
    End Sub

    Private Sub RebindTankGrid()
        RebindGrid(gridTanks, myMicrogrid.PropaneTanks, EMPTY_TANK_SRC, AddressOf list_SortApplied)
    End Sub

    Private Sub gridTanks_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridTanks.BeforeDragRow
        ' The grid's own row move is cancelled; the list itself is moved, and its MovedPropaneTank
        ' event updates the form. Fixed rows are subtracted to get list indices: with one fixed
        ' row, dragging row 3 to position 1 calls Move(2, 0).
        e.Cancel = True
        Dim f As Integer = gridTanks.Rows.Fixed
        myMicrogrid.PropaneTanks.Move(e.Row - f, e.Position - f)
    End Sub

    Private Sub gridTanks_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTanks.BeforeSort
        BeforeGridSort(gridTanks, _tankSortUndo, "propane tank", gridTanks.Cols(e.Col).Caption)
    End Sub

    Private Sub gridTanks_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridTanks.AfterSort
        Me.AfterGridSort(gridTanks, _tankSortUndo)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Every bound row is checked with the same MyDataTester.Test the wizard uses, so row
        ' indicators and wizard errors come from one check.
        Return errLog.Merge(UpdateRowErrors(Of PropaneTank)(gridTanks, Function(e As PropaneTank) MyDataTester.Test(e)))
    End Function

    Private Sub myMicrogrid_AddedPropaneTank(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles myMicrogrid.AddedPropaneTank
        ' The new tank gets handlers before the undo pack is pushed, so its later edits are
        ' tracked too. The third indexer argument is True here and False in the cancel handlers.
        AddTankHandlers(args.Item)
        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMicrogrid_AddPropaneTankCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of PropaneTank)) Handles myMicrogrid.AddPropaneTankCanceled
        ' The cancellation reasons from the event args are shown through MMAddFailed.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False) = True
    End Sub

    Private Sub myMicrogrid_RemovedPropaneTank(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles myMicrogrid.RemovedPropaneTank
        ' Handlers are detached so the removed tank no longer reports changes to this form, and
        ' the event's undo pack is kept so the removal can be undone.
        RemoveTankHandlers(args.Item)
        Me(False, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMicrogrid_RemovePropaneTankCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of PropaneTank)) Handles myMicrogrid.RemovePropaneTankCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False) = True
    End Sub

    Private Sub gridTanks_KeyDown(sender As Object, e As KeyEventArgs) Handles gridTanks.KeyDown
        ' Ctrl+C copies, Ctrl+V pastes and Delete removes rows; any other key is left to the grid.
        Dim ctrl As Boolean = e.Control
        If ctrl AndAlso e.KeyCode = Keys.C Then
            ' Copy
            CopySelectedItemsToClipboard(e)
        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            ' Paste
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        ' The key counts as handled only when at least one row was deleted; the
        ' "SpecificationsCol" column is passed to the delete helper.
        e.Handled = OnDeleteFromSpecifiedObjectGrid(Of PropaneTankSpec, PropaneTank)(gridTanks, myMicrogrid.PropaneTanks, EachWordUpper(GetTypeName(Of PropaneTank)("Name")), myMicrogrid.GetTypeAndIDString, Nothing, "SpecificationsCol") > 0
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(myMicrogrid.PropaneTanks, gridTanks, True,
                                EachWordUpper(GetTypeName(Of PropaneTank)("Name")),
                                myMicrogrid.GetTypeAndIDString, MMPasteErrors, myMicrogrid)
        ' Paste always marks the key as handled, whatever the helper did.
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim sel = GetSelectedBoundRowItems(Of PropaneTank)(gridTanks, True)
        ' With nothing selected, Handled stays False and the grid keeps the key.
        If sel.Count > 0 Then
            CopyItemsToClipboard(sel, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridTanks_MouseMove(sender As Object, e As MouseEventArgs) Handles gridTanks.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridTanks, TANK_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Gives the text for the two unbound columns. One spec shows its StringID; three specs show "3
    ''' Specification Options". With no specs, or no bound tank, e.Value is left unset.
    ''' </summary>
    Private Sub gridTanks_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridTanks.GetUnboundValue
        Dim specCol = gridTanks.Cols("SpecificationsCol").Index
        Dim baseCol = gridTanks.Cols("BaselineSpecCol").Index
        Dim bound = GetBoundRowItem(Of PropaneTank)(gridTanks, e.Row)

        If bound Is Nothing Then Return

        If e.Col = specCol Then
            Dim specsCol = bound.Specifications
            If specsCol.Count = 1 Then
                e.Value = specsCol(0).StringID
            ElseIf specsCol.Count > 1 Then
                e.Value = specsCol.Count & " Specification Options"
            End If
        ElseIf e.Col = baseCol Then
            e.Value = bound.BaselineSpecification
        End If
    End Sub

    ''' <summary>
    ''' Before the shared editor opens, it is aimed at this row's tank and told which column it
    ''' serves.
    ''' </summary>
    Private Sub gridTanks_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTanks.BeforeEdit
        Dim specCol = gridTanks.Cols("SpecificationsCol").Index
        Dim baseCol = gridTanks.Cols("BaselineSpecCol").Index
        Dim bound = GetBoundRowItem(Of PropaneTank)(gridTanks, e.Row)
        If bound Is Nothing Then
            ' Without a bound tank only the two spec columns are blocked; other cells stay
            ' editable so typing can add a row.
            e.Cancel = e.Col = specCol OrElse e.Col = baseCol
        ElseIf specCol = e.Col Then
            _specEditor.PropaneTank = bound
            _specEditor.SelectBaselineSpec = False
        ElseIf baseCol = e.Col Then
            _specEditor.PropaneTank = bound
            _specEditor.SelectBaselineSpec = True
        End If
    End Sub

    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        ' Focus moves into the selector as soon as the drop-down opens.
        _specEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' After a selection, the cell text is computed again through gridTanks_GetUnboundValue and
    ''' placed in the editor. This keeps the editor's value the same as what the grid will show.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim rowIdx As Integer = gridTanks.Row
        Dim colIdx As Integer = gridTanks.Col
        Dim specInd As Integer = gridTanks.Cols("SpecificationsCol").Index
        Dim baseInd As Integer = gridTanks.Cols("BaselineSpecCol").Index
        If colIdx = specInd OrElse colIdx = baseInd Then
            Dim uv As New C1.Win.C1FlexGrid.UnboundValueEventArgs(rowIdx, colIdx, Nothing)
            gridTanks_GetUnboundValue(gridTanks, uv)
            cddcSpecs.Value = uv.Value
        End If
    End Sub

    ''' <summary>
    ''' Uses the current row's tank as the source and lets the shared helper apply valGet and
    ''' specSet to the selection in column forCol.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of PropaneTank, ValT), specSet As Action(Of PropaneTank, ValT))
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of PropaneTank)(gridTanks, gridTanks.Row),
                   myMicrogrid.PropaneTanks, gridTanks.Selection, forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' Copies the current row's values to the rows below it. li is that tank's list index. Every
    ''' change is recorded in one sequential UndoPack, which is pushed once, so a single undo
    ''' reverses the whole copy.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim b = GetBoundRowItem(Of PropaneTank)(gridTanks, gridTanks.Row)
        If b Is Nothing Then Return
        Dim sel = gridTanks.Selection
        Dim specCol = gridTanks.Cols("SpecificationsCol").Index
        Dim baseCol = gridTanks.Cols("BaselineSpecCol").Index
        Dim qCol = gridTanks.Cols("InitialQuantity").Index
        Dim repCol = gridTanks.Cols("RetrofitCost").Index
        Dim notesCol = gridTanks.Cols("Notes").Index
        Dim li As Integer = myMicrogrid.PropaneTanks.IndexOf(b)
        Dim up = New UndoPack("Copy all selected items from " & b.GetTypeAndIDString & " down to all tanks below.", ICompoundUndoable.BehaviorType.Sequential)
        ' The spec columns are copied only when the selection's column range c1 to c2 includes
        ' them.
        If sel.c1 <= specCol AndAlso sel.c2 >= specCol Then
            CopySpecsDown(Of PropaneTankSpec, PropaneTank)(myMicrogrid.PropaneTanks, li, True, up)
        End If
        If sel.c1 <= baseCol AndAlso sel.c2 >= baseCol Then
            CopyBaselineSpecDown(Of PropaneTankSpec, PropaneTank)(myMicrogrid.PropaneTanks, li, up)
        End If
        ' The other columns go through DoCopyDown, each with its own getter and a setter that
        ' records into the same pack.
        DoCopyDown(Of Decimal)(repCol, li, Function(spec) spec.RetrofitCost, Sub(spec, val) spec.RetrofitCost(up) = val)
        DoCopyDown(Of Double)(qCol, li, Function(spec) spec.InitialQuantity, Sub(spec, val) spec.InitialQuantity(up) = val)
        DoCopyDown(Of String)(notesCol, li, Function(spec) spec.Notes, Sub(spec, val) spec.Notes(up) = val)
        UndoStack.Push(up)
    End Sub

    Private Sub cmsTanks_Opening(sender As Object, e As CancelEventArgs) Handles cmsTanks.Opening
        ' The menu opens only when CheckShouldCopyDown passes and the selection reaches past the
        ' StringID column. If StringID is column 2 and the selection ends at c2 = 2, opening is
        ' cancelled.
        e.Cancel = Not CheckShouldCopyDown(Me, gridTanks)
        If Not e.Cancel Then
            Dim rs = gridTanks.Selection
            If rs.c2 <= gridTanks.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

End Class
