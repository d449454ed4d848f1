Imports C1.Win.C1FlexGrid , _
       C1.Win.C1SuperTooltip , _
       Common.Collections , _
       Common.Databinding , _
       Common.Entities.GUI , _
       Common.Events , _
       Common.GUI.Util , _
       Common.Logging , _
       Common.Logging.GUI , _
       Common.Undoing , _
       Common.Wizard.GUI , _
       System.ComponentModel , _
       System.Drawing , _
       System.Globalization , _
       System.Runtime.CompilerServices , _
       System.Text , _
       System.Windows.Forms , _
       DRANONO

''' <summary>The edit form for the wind generators of a <see cref="MicrogridSizingCapability"/>.</summary>
Partial Public Class frmMSCWindGenerators

#Region "Shared"

  ''' <summary>A <see cref="GUI.LogMessageManager"/> for reporting when a Remove didn't work.</summary>
  Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, _
                                                                    GraphicalMessageManager.Style.OK, _
                                                                    New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
  ''' <summary>A <see cref="GUI.LogMessageManager"/> for reporting when an Add didn't work.</summary>
  Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, _
                                                                 GraphicalMessageManager.Style.OK, _
                                                                 New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

  ''' <summary>Creates a <see cref="MSCEntryTester"/> specifically for <see cref="frmMSCWindGenerators"/> and <see cref="msc"/></summary>
  Public Shared Function CreateDataTester(msc As MicrogridSizingCapability) As IWizardGridEntryTester
    ' The tester keeps the capability given here and tests only that capability.
    Return New MyDataTester(msc)
  End Function

  ''' <summary>
  ''' Shared empty list that the grid is bound to when it must show nothing, so it stops referring
  ''' to the capability's generator list after the form closes.
  ''' </summary>
  Private Shared ReadOnly EMPTY_WINDGENERATOR_SRC As New UIDObservableKeyedBindingList(Of MSCWindGenerator)
  ''' <summary>
  ''' Keys are property names of MSCWindGenerator; the values are shown as column tooltips.
  ''' </summary>
  Private Shared ReadOnly WINDGENERATOR_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
    {"UsedSwitch", "This wind technology is allowed to be purchased for use in the microgrid."}
  }

  Shared Sub New()
    ' Runs once per type, before any instance shows tooltips, so the generic entity descriptions
    ' are added to the same dictionary a single time.
    UtilFuncs.AddEntityColumnDescriptions(WINDGENERATOR_PROP_DESC, "wind technology")
  End Sub

#End Region

#Region "Construction and Destruction"

  ''' <summary>Constructs a new instance of <see cref="frmMSCWindGenerators"/></summary>
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub New(ByVal mg As MicrogridSizingCapability)
    MyBase.New(mg)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub New(ByVal parentForm As Form)
    MyBase.New(parentForm)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal parentForm As Form)
    MyBase.New(mg, parentForm)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub New(ByVal parentForm As Form, ByVal utils As SubformUtilities)
    MyBase.New(parentForm, utils)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal parentForm As Form, ByVal utils As SubformUtilities)
    MyBase.New(mg, parentForm, utils)

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

#End Region

  ''' <inheritdoc/>
  ''' 
  Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
    ' The log returned by the base is passed on, so form, detail panel and row errors all collect
    ' in one log.
    errLog = MyBase.UpdateAllErrorIndicators(errLog)
    UcWindGenerator.UpdateAllErrorIndicators(errLog)
    Return UpdateRowErrorIndicators(errLog)
  End Function

  ''' <summary>
  ''' Clears the same three layers that UpdateAllErrorIndicators fills: form, detail panel and grid
  ''' rows.
  ''' </summary>
  Protected Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()

    UcWindGenerator.ClearErrorIndicators()

    C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridWindGenerators, True, False)
  End Sub

#Region "Event Handlers"

  ''' <inheritdoc/>
  ''' 
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    MyBase.OnLoad(e)

    ' Skipped in the designer, where there is no capability to bind to.
    If Not DesignMode Then

      'Initialize the flex grid
      DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridWindGenerators, True, True)

      ' The grid is bound before the note editor is tied to it and before the item handlers are
      ' added.
      RebindWindGeneratorGrid()

      'Init the note editor
      _notesBinder = New FlexGridNoteEditorTie(gridWindGenerators, NameOf(MSCWindGenerator.Notes))

      'Set up all the handlers
      AddAllWindGeneratorHandlers()
    End If
  End Sub


  ''' <inheritdoc/>
  Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
    ' Handlers are removed before the grid is unbound, while the list is still the one they were
    ' added to.
    MyBase.OnFormClosed(e)

    ' Remove handlers from generators
    RemoveAllWindGeneratorHandlers()

    ' Clear out flex grids by setting them to an empty binding source
    C1Common.FlexGrid.UtilFuncs.RebindGrid(Of MSCWindGenerator)(Me.gridWindGenerators, EMPTY_WINDGENERATOR_SRC, EMPTY_WINDGENERATOR_SRC, AddressOf list_SortApplied)

    'Close the note editor
    _notesBinder.Close()
  End Sub

  ''' <summary>Adds all the generator handlers so the form is kept up to date when generators are modified.</summary>
  Protected Overridable Sub AddAllWindGeneratorHandlers()
    ' myMSC is Nothing when the form was built without a capability; then no handlers are added.
    If myMSC IsNot Nothing Then
      For Each wr As MSCWindGenerator In myMSC.WindGenerators
        AddWindGeneratorHandlers(wr)
      Next
    End If
  End Sub

  ''' <summary>Removes all the generator handlers.</summary>
  Protected Overridable Sub RemoveAllWindGeneratorHandlers()
    If myMSC IsNot Nothing Then
      For Each gr As MSCWindGenerator In myMSC.WindGenerators
        RemoveWindGeneratorHandlers(gr)
      Next
    End If
  End Sub

  ''' <summary>Adds event handlers for the generator</summary>
  Protected Overridable Sub AddWindGeneratorHandlers(ByVal wg As MSCWindGenerator)
    If wg IsNot Nothing Then
      UtilFuncs.AddAllAffiliatedValueEvents(wg, Me)
    End If
  End Sub


  ''' <summary>Removes event handlers for this wind generator</summary>
  Protected Overridable Sub RemoveWindGeneratorHandlers(ByVal wg As MSCWindGenerator)
    If wg IsNot Nothing Then
      UtilFuncs.RemoveAllAffiliatedValueEvents(wg, Me)
    End If
  End Sub

  ''' <inheritdoc/>
  Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
    MyBase.OnAfterRedo(e)
    'Commit the edit on the flex grid. This is to update the row's error color since based on the original value
    gridWindGenerators.FinishEditing()
  End Sub
  ''' <inheritdoc/>
  Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
    MyBase.OnAfterUndo(e)
    'Commit the edit on the flex grid. This is to update the row's error color since based on the original value
    gridWindGenerators.FinishEditing()
  End Sub

  ''' <summary>
  ''' A move is handled like a property change that affects every item.
  ''' </summary>
  Private Sub myMSC_MovedWindGenerator(sender As MicrogridSizingCapability, args As MovedListItemWithUndoEventArgs(Of MSCWindGenerator)) Handles myMSC.MovedWindGenerator
    entity_ChangedProp_ForAll(sender, args)
  End Sub

  Private Sub myMSC_MoveWindGeneratorCanceled(sender As MicrogridSizingCapability, args As MoveListItemCanceledEventArgs(Of MSCWindGenerator)) Handles myMSC.MoveWindGeneratorCanceled
    entity_ChangePropCanceled(sender, args)
  End Sub

  Private Sub RebindWindGeneratorGrid()
    If myMSC IsNot Nothing Then
      C1Common.FlexGrid.UtilFuncs.RebindGrid(Of MSCWindGenerator)(gridWindGenerators, myMSC.WindGenerators, EMPTY_WINDGENERATOR_SRC, AddressOf list_SortApplied)
    Else
      C1Common.FlexGrid.UtilFuncs.RebindGrid(Of MSCWindGenerator)(gridWindGenerators, EMPTY_WINDGENERATOR_SRC, EMPTY_WINDGENERATOR_SRC, AddressOf list_SortApplied)
    End If
  End Sub

  Private Sub gridWindGenerators_AfterAddRow(sender As Object, e As RowColEventArgs) Handles gridWindGenerators.AfterAddRow
    ' Reuses the selection handler so the detail panel shows the row that was just added.
    gridWindGenerators_SelChange(sender, e)
  End Sub
  Private Sub gridWindGenerators_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridWindGenerators.AfterScroll
    ' Scrolling can change the selected row without a SelChange, so the detail panel is refreshed
    ' here too.
    gridWindGenerators_SelChange(sender, e)
  End Sub

  ''' <summary>
  ''' The grid's own row move is cancelled so the data list is reordered instead, which keeps the
  ''' move undoable and lets the grid follow the list.
  ''' </summary>
  Private Sub gridWindGenerators_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridWindGenerators.BeforeDragRow
    e.Cancel = True
    ' Grid row numbers count the fixed header rows and list indices do not. For example, with 1
    ' fixed row, dragging grid row 3 to position 1 moves list item 2 to index 0.
    Dim origFixed As Integer = gridWindGenerators.Rows.Fixed
    myMSC.WindGenerators.Move(e.Row - origFixed, e.Position - origFixed)
  End Sub

  ''' <summary>
  ''' Set by BeforeGridSort and read by AfterGridSort, so each sort's undo record spans both
  ''' handlers and must be captured before the grid reorders.
  ''' </summary>
  Dim _wgSortUndo As UndoableSort(Of MSCWindGenerator)
  Private Sub gridWindGenerators_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridWindGenerators.BeforeSort
    UtilFuncs.BeforeGridSort(gridWindGenerators, _wgSortUndo, "wg", gridWindGenerators.Cols(e.Col).Caption)
  End Sub

  Private Sub gridWindGenerators_AfterSort(sender As Object, e As SortColEventArgs) Handles gridWindGenerators.AfterSort
    AfterGridSort(gridWindGenerators, _wgSortUndo)
  End Sub


  Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' Rows are coloured with the same per-generator test the wizard uses, so the grid and the
    ' wizard report the same errors.
    Return errLog _
      .Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of MSCWindGenerator)(gridWindGenerators, Function(e) MyDataTester.Test(e), True, False))
  End Function

  Private Sub myWindGenerators_AddedWindGenerator(sender As MicrogridSizingCapability, args As ModifiedListWithUndoEventArgs(Of MSCWindGenerator)) Handles myMSC.AddedWindGenerator
    ' Handlers are attached to each added generator so its later value changes update the form.
    AddWindGeneratorHandlers(args.Item)
    'Add to grid, if it is not already bound
    Me(False, True, True, True) = True
    'Add undo
    UndoStack.Push(args.UndoPack)
  End Sub

  Private Sub myWindGenerators_AddWindGeneratorCanceled(sender As MicrogridSizingCapability, args As ModifyListCanceledEventArgs(Of MSCWindGenerator)) Handles myMSC.AddWindGeneratorCanceled
    'Display the reason the add failed.
    DisplayCancellationReasons(args, MMAddFailed, True)
    Me(False, True, False, True) = True
  End Sub

  Private Sub myWindGenerators_RemovedWindGenerator(sender As MicrogridSizingCapability, args As ModifiedListWithUndoEventArgs(Of MSCWindGenerator)) Handles myMSC.RemovedWindGenerator
    ' Handlers are detached from the removed generator so it no longer updates this form.
    RemoveWindGeneratorHandlers(args.Item)
    'Remove from grid, if it is bound
    Me(False, True, True, True) = True
    'Add undo
    UndoStack.Push(args.UndoPack)
  End Sub

  Private Sub myWindGenerators_RemoveWindGeneratorCanceled(sender As MicrogridSizingCapability, args As ModifyListCanceledEventArgs(Of MSCWindGenerator)) Handles myMSC.RemoveWindGeneratorCanceled
    'Display the reason the remove failed.
    DisplayCancellationReasons(args, MMRemoveFailed, True)
    Me(False, True, False, True) = True
  End Sub

  Private Sub gridWindGenerators_KeyDown(sender As Object, e As KeyEventArgs) Handles gridWindGenerators.KeyDown
    ' Delete is matched without checking Ctrl, so Ctrl+Delete also deletes.
    Dim ctrl As Boolean = e.Control

    If ctrl AndAlso e.KeyCode = Keys.C Then
      'Handle copy
      CopySelectedItemsToClipboard(e)

    ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
      'Handle paste
      PasteSelectedItemsFromClipboard(e)

    ElseIf e.KeyCode = Keys.Delete Then
      'Handle delete
      DeleteSelectedItems(e)

    End If
  End Sub

  Private Sub DeleteSelectedItems(e As KeyEventArgs)
    ' Marked handled only when at least one item was removed; otherwise the grid's own Delete
    ' handling still runs.
    e.Handled = (UtilFuncs.DeleteSelectedItems(gridWindGenerators, myMSC.WindGenerators,
                                              Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WindGenerator)("Name")),
                                              mySite.GetTypeAndIDString, Nothing, False) > 0)
  End Sub

  Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
    UtilFuncs.PasteItemsFromClipboard(myMSC.WindGenerators, gridWindGenerators, True,
                                      Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of WindGenerator)("Name")),
                                      mySite.GetTypeAndIDString,
                                      MMPasteErrors,
                                      New Object() {mySite})
    ' Paste is always marked handled, even when nothing was pasted, so the grid never applies its
    ' own paste.
    e.Handled = True
  End Sub

  Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
    Dim selGens = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of MSCWindGenerator)(gridWindGenerators, True)
    ' With nothing selected the key is left unhandled and falls through to the grid.
    If selGens.Count > 0 Then
      UtilFuncs.CopyItemsToClipboard(selGens, "Archive", Nothing, Nothing)

      e.Handled = True
    End If
  End Sub

  Private Sub gridWindGenerators_MouseMove(sender As Object, e As MouseEventArgs) Handles gridWindGenerators.MouseMove
    C1Common.UtilFuncs.HandleAllToolTip(gridWindGenerators, WINDGENERATOR_PROP_DESC,
                     toolTip, 13, e, True, False, True, 8, True)
  End Sub

  Private _notesBinder As FlexGridNoteEditorTie

  Private Sub gridWindGenerators_SelChange(sender As Object, e As EventArgs) Handles gridWindGenerators.SelChange
    UcWindGenerator.WindGenerator = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItem(Of MSCWindGenerator)(gridWindGenerators)
  End Sub

#End Region

  ' Holds a data tester for microgrid windgenerators.
  Private Class MyDataTester
    Inherits DataTester

#Region "DataTester Overrides"
    ''' <inheritdoc/>
    ''' <remarks>Performs <see cref="ErrorTest(WizardTreeEntry, MicrogridSizingCapability)"/> on <paramref name="entry"/> and returns it</remarks>
    ''' 
    Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
      ' This overload, which takes the manager, runs the error test; the overload without it runs
      ' the to-do test.
      Return ErrorTest(entry, _msc)
    End Function
    ''' <summary>
    ''' Tests <paramref name="s"/> for validity and completeness and requests information associated with the generators for Errors.
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="entry">The entry to update with the response.</param>
    ''' <returns>What is wrong with <paramref name="s"/></returns>
    Public Shared Function ErrorTest(entry As WizardTreeEntry, s As MicrogridSizingCapability) As Log
      Dim ret As New Log
      ' An empty generator list yields an empty log.
      For index As Integer = 0 To s.WindGenerators.Count - 1
        Dim currTRes As Log = Test(s.WindGenerators(index))
        ' The row is the zero-based list index and the column is 0, so a click in the wizard lands
        ' on this generator's row.
        Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(index, Nothing, 0)
        'Let this entry navigate to the appropriate row of the wind generator grid when clicked.
        '  Generic Navigation for most other grids does not require this step because it is handled in the form load.
        DataTester.UpdateUserData(currTRes, entry, New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("gridWindGenerators", nav))
        ret.Merge(currTRes)
      Next
      Return ret
    End Function
    ''' <summary>
    ''' Performs tests for all errors and returns what is wrong.
    ''' </summary>
    ''' <param name="wr">The <see cref="MSCWindGenerator"/> to perform the error check.</param>
    ''' <returns>The Error Data</returns>
    Public Shared Function Test(wr As MSCWindGenerator) As Log
      Return wr.VerifyUsability(Nothing)
    End Function

    ''' <inheritdoc/>
    ''' <remarks>Performs <see cref="TaskTest(WizardTreeEntry, MicrogridSizingCapability)"/> on <paramref name="entry"/> and returns it</remarks>
    ''' 
    Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
      ' The overload without a manager runs the to-do test on the notes rather than the error
      ' test.
      Return TaskTest(entry, _msc)
    End Function
    ''' <summary>
    ''' Tests <paramref name="s"/> tasks.
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="entry">The entry to update with the response.</param>
    ''' <returns>What is wrong with <paramref name="s"/></returns>
    Public Shared Function TaskTest(entry As WizardTreeEntry, s As MicrogridSizingCapability) As Log
      Dim ret As New Log
      For index As Integer = 0 To s.WindGenerators.Count - 1
        Dim currTRes As Log = TaskTest(s.WindGenerators(index))
        Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(index, Nothing, 0)
        'Let this entry navigate to the appropriate row of the wind generator grid when clicked.
        '  Generic Navigation for most other grids does not require this step because it is handled in the form load.
        DataTester.UpdateUserData(currTRes, entry, New Common.Util.Pair(Of String, UtilFuncs.BasicNavigation)("gridWindGenerators", nav))
        ret.Merge(currTRes)
      Next
      Return ret
    End Function
    ''' <summary>
    ''' Performs tests for all task and returns what needs done.
    ''' </summary>
    ''' <param name="sr">The <see cref="MSCWindGenerator"/> to perform the task check.</param>
    ''' <returns>The Task Data</returns>
    Public Shared Function TaskTest(sr As MSCWindGenerator) As Log
      Return sr.CheckNotesForToDos(Nothing, True)
    End Function
#End Region

#Region "Construction"

    Public Sub New(s As MicrogridSizingCapability)
      _msc = s
    End Sub

#End Region

    Private ReadOnly _msc As MicrogridSizingCapability

  End Class

End Class
