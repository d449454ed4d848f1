' Shows the failure modes of one IUnreliable(Of FailureMode) in gridModes and lets the user edit,
' sort, drag, copy, paste and delete them with undo support. The grid is bound to
' myUnreliable.FailureModes, but the MTTR and MTBF columns are unbound: GetUnboundValue supplies
' their values, BeforeEdit loads the cell's distribution into ucDistEdit, and the DropDownClosed
' handler writes the edited distribution back to the entity. Adds, removes and moves are made on
' the list itself, and the list's events rebind the grid and push undo packs. OnLoad attaches the
' list and per-item handlers, and OnFormClosed detaches them in reverse order. The nested
' MyDataTester checks each failure mode and tags every message with its grid row, both for the
' wizard and for this form's row error markers.
Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Wizard.GUI
Imports Common.GUI.Util
Imports C1.Win.C1FlexGrid
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI.Validation
Imports Common.Undoing
Imports Common.Util
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls

Partial Public Class frmFailureModes

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub

  ''' <summary>
  ''' Lets wizard code get a tester for an unreliable without opening the form; the tester keeps
  ''' only the reference it is given.
  ''' </summary>
  Public Shared Function CreateDataTester(unrel As IUnreliable(Of FailureMode)) As IWizardGridEntryTester
    Return New MyDataTester(unrel)
  End Function

  ''' <summary>
  ''' These message managers are shared by every instance of the form and are used only by the
  ''' canceled-add and canceled-remove handlers to show why a change was refused.
  ''' </summary>
  Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
                                                                    New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

  Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
                                                                    New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

  ''' <summary>
  ''' EMPTY_FM_SRC is a list shared by all instances that is never filled here; OnFormClosed binds
  ''' the grid to it so the grid drops its reference to the real list.
  ''' </summary>
  Private Shared ReadOnly EMPTY_FM_SRC As New UIDObservableKeyedBindingList(Of FailureMode)

  Private Shared ReadOnly FM_PROP_DESC As IDictionary(Of String, String)

  ''' <summary>
  ''' Adds the descriptions for the two distribution columns, then passes the dictionary to
  ''' UtilFuncs.AddEntityColumnDescriptions with the label "failure mode"; the MouseMove tooltip
  ''' handler reads the result.
  ''' </summary>
  Shared Sub New()
    Dim dict = New Dictionary(Of String, String)()

    dict.Add("MTBFCol", "A distribution describing the <b>mean time between failures</b> of the failure mode.")
    dict.Add("MTTRCol", "A distribution describing the <b>mean time to repair</b> of the failure mode.")

    FM_PROP_DESC = dict
    UtilFuncs.AddEntityColumnDescriptions(FM_PROP_DESC, "failure mode")
  End Sub

  ''' <summary>
  ''' The base checks run first and their log is passed on, so the row errors are merged into the
  ''' same log rather than replacing it.
  ''' </summary>
  Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.UpdateAllErrorIndicators(errLog)
    Return UpdateRowErrorIndicators(errLog)
  End Function

  ''' <summary>
  ''' Declared WithEvents so the Handles clauses below react to changes in the list; OnFormClosed
  ''' sets it to Nothing.
  ''' </summary>
  Protected WithEvents myUnreliable As IUnreliable(Of FailureMode)

  ''' <summary>
  ''' Passed to both BeforeGridSort and AfterGridSort, so it carries the sort from one event to the
  ''' other and lets the sort be undone.
  ''' </summary>
  Private _fmSortUndo As UndoableSort(Of FailureMode)

  ''' <summary>
  ''' One editor serves both distribution columns; BeforeEdit loads it with the value of whichever
  ''' column is about to be edited.
  ''' </summary>
  Private WithEvents ucDistEdit As New ucEditDistribution

  ''' <summary>
  ''' Created in OnLoad for the "Notes" column and closed in OnFormClosed.
  ''' </summary>
  Private _notesBinder As FlexGridNoteEditorTie

  'Constructor to use when creating this form as part of a wizard subform
  Public Sub New(forUnrel As IUnreliable(Of FailureMode), utils As SubformUtilities)
    MyBase.New(utils)
    InitializeComponent()
    myUnreliable = forUnrel
  End Sub

  'Constructor to use when creating this form by the main form
  Public Sub New(forUnrel As IUnreliable(Of FailureMode), parent As System.Windows.Forms.Form, utils As SubformUtilities)
    MyBase.New(parent, utils)
    InitializeComponent()
    myUnreliable = forUnrel
  End Sub

  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    DefaultInitializeGrid(gridModes, True, True)
    RebindFailureModeGrid()

    Dim ut = Common.Entities.UtilFuncs.GetTypeAndIDString(myUnreliable)
    ' FirstCharUpper capitalizes only the first character of the description used in the title.
    Text = "Edit Failure Modes of " & FirstCharUpper(ut)

    ' The copy, cut and paste buttons are hidden, but Ctrl+C and Ctrl+V still work through the
    ' grid's KeyDown handler.
    tsMain.Visible = True
    tsbEditCopy.Visible = False
    tsbEditCut.Visible = False
    tsbEditPaste.Visible = False
    tsbFilePrint.Visible = False
    tsbFileOpen.Visible = False
    tsbFileNew.Visible = False
    tssEditItems.Visible = False

    ' Paired with RemoveAllFailureModeHandlers in OnFormClosed; the add and remove handlers keep
    ' this in step for single items in between.
    AddAllFailureModeHandlers(Of FailureMode)(myUnreliable)

    ucDistEdit.ParamUnits = "hrs"
    ' Both columns share this drop-down editor, and DropDownClosed decides by the current column
    ' whether MTTR or MTBF gets the result.
    cddcDistEdit.DropDownForm = ucDistEdit
    gridModes.Cols("MTTRCol").Editor = cddcDistEdit
    gridModes.Cols("MTBFCol").Editor = cddcDistEdit

    _notesBinder = New FlexGridNoteEditorTie(gridModes, "Notes")
  End Sub

  Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
    MyBase.OnFormClosed(e)

    'Stop listening for changes to the list.
    RebindGrid(gridModes, EMPTY_FM_SRC, EMPTY_FM_SRC, AddressOf list_SortApplied)

    ' The handlers are removed before the reference is set to Nothing, because removing them needs
    ' the same instance they were added to.
    RemoveAllFailureModeHandlers(Of FailureMode)(myUnreliable)
    myUnreliable = Nothing
    _notesBinder.Close()
  End Sub

  Protected Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()

    'Remove all error indicators
    ClearRowErrors(gridModes, True, False)
  End Sub

  ''' <summary>
  ''' Called on load and after every add or remove, so the grid always shows the live list and sort
  ''' notifications still reach list_SortApplied.
  ''' </summary>
  Protected Sub RebindFailureModeGrid()
    RebindGrid(gridModes, myUnreliable.FailureModes, EMPTY_FM_SRC, AddressOf list_SortApplied)
  End Sub

  Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
    MyBase.OnAfterRedo(e)

    'Triggers the edited cell to lose navigation 
    'or data focus and updates the underlying datasource.
    gridModes.FinishEditing()
  End Sub

  Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
    MyBase.OnAfterUndo(e)

    'Triggers the edited cell to lose navigation 
    'or data focus and updates the underlying datasource.
    gridModes.FinishEditing()
  End Sub

  ''' <summary>
  ''' Loads ucDistEdit with the row's current distribution so the drop-down opens on that value;
  ''' edits in other columns are left alone.
  ''' </summary>
  Private Sub gridModes_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridModes.BeforeEdit
    Dim colMTTR As Integer = gridModes.Cols("MTTRCol").Index
    Dim colMTBF As Integer = gridModes.Cols("MTBFCol").Index

    Dim dr = GetBoundRowItem(Of FailureMode)(gridModes, e.Row)

    'New rows can not be edited in this way
    If dr Is Nothing Then
      ' A row with no bound item blocks only the two distribution columns, since there is no
      ' entity to read a distribution from; its other columns stay editable.
      e.Cancel = (e.Col = colMTTR OrElse e.Col = colMTBF)
      Exit Sub
    End If

    If e.Col = colMTTR Then
      ucDistEdit.Distribution = dr.MTTR
    ElseIf e.Col = colMTBF Then
      ucDistEdit.Distribution = dr.MTBF
    End If
  End Sub

  Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) _
    Handles cddcDistEdit.DropDownClosed
    ' Row and column come from the grid's current cell, which is the cell whose drop-down has just
    ' closed.
    Dim r As Integer = gridModes.Row
    Dim cl As Integer = gridModes.Col

    Dim dr = GetBoundRowItem(Of FailureMode)(gridModes, r)

    ' StoreInput is called before Distribution is read, so input still pending in the editor is
    ' included in the value written back.
    ucDistEdit.StoreInput()
    If cl = gridModes.Cols("MTTRCol").Index Then
      dr.MTTR = ucDistEdit.Distribution
    ElseIf cl = gridModes.Cols("MTBFCol").Index Then
      dr.MTBF = ucDistEdit.Distribution
    End If

    'Modification may have occured in the underlying list
    'for edit values so refresh editor control
    verifyPropertyModified(sender, e)

    'Ensure changes to edit are reflected in cell display
    Dim ea As UnboundValueEventArgs = New UnboundValueEventArgs(r, cl, Nothing)
    ' The property is read back from the entity rather than reused from ucDistEdit, so the cell
    ' shows what the failure mode actually holds after the assignment.
    gridModes_GetUnboundValue(gridModes, ea)
    cddcDistEdit.Value = ea.Value
  End Sub

  Private Sub gridModes_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridModes.BeforeSort
    'Keyword for undo entry
    UtilFuncs.BeforeGridSort(Of FailureMode)(gridModes, _fmSortUndo, "failure mode", gridModes.Cols(e.Col).Caption)
  End Sub
  ''' <summary>
  ''' Ends the sort record that BeforeSort started, using the same _fmSortUndo.
  ''' </summary>
  Private Sub gridModes_AfterSort(sender As Object, e As SortColEventArgs) Handles gridModes.AfterSort
    AfterGridSort(Of FailureMode)(gridModes, _fmSortUndo)
  End Sub

  Private Sub gridModes_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridModes.BeforeDragRow
    ' The grid's own row move is canceled and the move is made on the list instead, so
    ' MovedFailureMode fires and the grid follows the list. For example, with one fixed header
    ' row, dragging grid row 3 to row 1 moves list item 2 to index 0.
    e.Cancel = True
    Dim nFixed As Integer = gridModes.Rows.Fixed
    myUnreliable.FailureModes.Move(e.Row - nFixed, e.Position - nFixed)
  End Sub

  Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    'Update the error indicators and get any error messages.
    Return errLog.Merge(UpdateRowErrors(Of FailureMode)(gridModes, AddressOf MyDataTester.Test, True, False))
  End Function

#Region " Add / Remove FailureModes "
  Private Sub myUnreliable_AddedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode)) _
    Handles myUnreliable.AddedFailureMode
    'The list of notes editors will automatically be 
    'updated as the collection is bound to the grid.
    AddFailureModeHandlers(args.Item)

    'The list may not automatically refresh if a sort was done
    'on the table before the add so rebinding the list ensures
    'the list fires a ListChanged event.
    RebindFailureModeGrid()

    ' The undo pack is pushed only after the handlers and binding are updated, so the undo entry
    ' is recorded for a grid that already shows the new item.
    UndoStack.Push(args.UndoPack)
  End Sub

  Private Sub myUnreliable_AddFailureModeCanceled(ByVal sender As IUnreliable(Of FailureMode), ByVal args As ModifyListCanceledEventArgs(Of FailureMode)) _
    Handles myUnreliable.AddFailureModeCanceled
    DisplayCancellationReasons(args, MMAddFailed, True)
  End Sub

  ''' <summary>
  ''' Moves go through the base form's generic property-change handlers instead of rebinding the
  ''' grid.
  ''' </summary>
  Private Sub myUnreliable_MovedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As MovedListItemWithUndoEventArgs(Of FailureMode)) _
    Handles myUnreliable.MovedFailureMode
    entity_ChangedProp_ForAll(sender, args)
  End Sub

  Private Sub myUnreliable_MoveFailureModeCanceled(ByVal sender As IUnreliable(Of FailureMode), ByVal args As MoveListItemCanceledEventArgs(Of FailureMode)) _
    Handles myUnreliable.MoveFailureModeCanceled
    entity_ChangePropCanceled(sender, args)
  End Sub

  Private Sub myUnreliable_RemovedFailureMode(ByVal sender As IUnreliable(Of FailureMode), ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode)) _
    Handles myUnreliable.RemovedFailureMode
    'The list of notes editors will automatically be 
    'updated as the collection is bound to the grid.
    'Remove the handlers now so that when the replacement form 
    '  launched by UndoStack.Push becomes active, this form's 
    '  copy of the list is unbound.
    RemoveFailureModeHandlers(args.Item)

    'The list may not automatically refresh if a sort was done
    'on the table before the add so rebinding the list ensures
    'the list fires a ListChanged event.
    RebindFailureModeGrid()

    UndoStack.Push(args.UndoPack)
  End Sub

  Private Sub myUnreliable_RemoveFailureModeCanceled(ByVal sender As IUnreliable(Of FailureMode), ByVal args As ModifyListCanceledEventArgs(Of FailureMode)) _
    Handles myUnreliable.RemoveFailureModeCanceled
    DisplayCancellationReasons(args, MMRemoveFailed, True)
  End Sub
#End Region

  ''' <summary>
  ''' Supplies display values only for MTTR and MTBF; for every other column e.Value is left as the
  ''' grid set it. DropDownClosed also calls this handler directly.
  ''' </summary>
  Private Sub gridModes_GetUnboundValue(sender As Object, e As Global.C1.Win.C1FlexGrid.UnboundValueEventArgs) _
   Handles gridModes.GetUnboundValue
    'Find out which column and row.
    Dim r As Integer = e.Row
    Dim cl As Integer = e.Col

    Dim dr = GetBoundRowItem(Of FailureMode)(gridModes, r)

    If cl = gridModes.Cols("MTTRCol").Index Then
      e.Value = dr.MTTR
    ElseIf cl = gridModes.Cols("MTBFCol").Index Then
      e.Value = dr.MTBF
    End If
  End Sub

  Private Sub gridModes_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridModes.MouseMove
    ' The tooltip text comes from FM_PROP_DESC, which the shared constructor fills.
    HandleAllToolTip(gridModes, FM_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
  End Sub

#Region " Keyboard Handling "
  Private Sub gridModes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridModes.KeyDown
    ' Only Ctrl+C, Ctrl+V and Delete are handled here; every other key keeps the grid's default
    ' behavior.
    If e.Control AndAlso e.KeyCode = Keys.C Then
      CopySelectedItemsToClipboard(e)
    ElseIf e.Control AndAlso e.KeyCode = Keys.V Then
      PasteSelectedItemsFromClipboard(e)
    ElseIf e.KeyCode = Keys.Delete Then
      DeleteSelectedItems(e)
    End If
  End Sub

  Private Sub DeleteSelectedItems(e As System.Windows.Forms.KeyEventArgs)
    Dim ut As String = Common.Entities.UtilFuncs.GetTypeAndIDString(myUnreliable)
    ' The key is marked handled only if at least one item was deleted; otherwise Delete goes on to
    ' the grid.
    e.Handled = (UtilFuncs.DeleteSelectedItems(Of Guid, FailureMode)(
                  gridModes, myUnreliable.FailureModes,
                  EachWordUpper(GetTypeName(Of FailureMode)("Name")), ut, Nothing, False) > 0)
  End Sub

  Private Sub PasteSelectedItemsFromClipboard(e As System.Windows.Forms.KeyEventArgs)
    Dim ut As String = Common.Entities.UtilFuncs.GetTypeAndIDString(myUnreliable)
    UtilFuncs.PasteItemsFromClipboard(Of Guid, FailureMode)(myUnreliable.FailureModes,
                  gridModes, True, EachWordUpper(GetTypeName(Of FailureMode)("Name")), ut, MMPasteErrors)
    ' Paste always marks the key handled, even when items fail to paste; those failures are
    ' reported through MMPasteErrors.
    e.Handled = True
  End Sub

  Private Sub CopySelectedItemsToClipboard(e As System.Windows.Forms.KeyEventArgs)
    Dim selItemsBnd = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of FailureMode)(gridModes, True)

    ' With no bound rows selected, Ctrl+C is not marked handled and the grid processes it itself.
    If selItemsBnd.Count > 0 Then
      UtilFuncs.CopyItemsToClipboard(Of FailureMode)(
        selItemsBnd, "Archive", Nothing, Nothing)
      e.Handled = True
    End If
  End Sub

  Private Sub gridModes_SetUnboundValue(ByVal sender As Object, ByVal e As Global.C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridModes.SetUnboundValue

  End Sub

#End Region

  ''' <summary>
  ''' The overload that takes a manager runs ErrorTest, which checks whether each failure mode is
  ''' usable. The one without a manager runs TaskTest, which checks the notes for to-dos. Both tag
  ''' each message with the row of its item.
  ''' </summary>
  Private Class MyDataTester
    Inherits DataTester

    Private ReadOnly _unrel As IUnreliable(Of FailureMode)

    Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
      Return ErrorTest(entry, _unrel)
    End Function

    Public Shared Function ErrorTest(entry As WizardTreeEntry, unrel As IUnreliable(Of FailureMode)) As Log
      Dim entryLog As New Log
      Dim myLog As Log

      ' Each item's messages are tagged with its list index and column 0 of gridModes; for
      ' example, the third failure mode gets i = 2.
      For i As Integer = 0 To unrel.FailureModes.Count - 1
        myLog = Test(unrel.FailureModes(i))

        Dim src As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
        UpdateUserData(myLog, entry,
                       New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)(NameOf(frmFailureModes.gridModes), src))

        entryLog.Merge(myLog)
      Next

      Return entryLog
    End Function
    Public Shared Function Test(fm As FailureMode) As Log
      ' Casting Nothing to Log selects the Log-typed overload of VerifyUsability.
      Return fm.VerifyUsability(CType(Nothing, Log))
    End Function


    Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
      Return TaskTest(entry, _unrel)
    End Function

    Public Shared Function TaskTest(entry As WizardTreeEntry, unrel As IUnreliable(Of FailureMode)) As Log
      Dim entryLog As New Log
      Dim myLog As Log

      For i As Integer = 0 To unrel.FailureModes.Count - 1
        myLog = TaskTest(unrel.FailureModes(i))

        Dim src As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
        UpdateUserData(myLog, entry,
                       New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)(NameOf(frmFailureModes.gridModes), src))

        entryLog.Merge(myLog)
      Next

      Return entryLog

    End Function

    Public Shared Function TaskTest(fm As FailureMode) As Log
      Return fm.CheckFailureModeNotesForToDos(Nothing, True)
    End Function

    ''' <summary>
    ''' Only the reference is stored, and each test reads FailureModes when it runs, so items added
    ''' later are still checked.
    ''' </summary>
    Public Sub New(unrel As IUnreliable(Of FailureMode))
      _unrel = unrel
    End Sub
  End Class
End Class
