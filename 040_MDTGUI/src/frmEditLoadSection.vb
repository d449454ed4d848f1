' Edits a single load section in a dialog: the section is shown as a one-row grid and also handed
' to the ucLoadData control for its load data sets. Assigning the LoadSection property detaches
' handlers from the previous section, empties the grid, stores and forwards the new section,
' reattaches handlers and rebinds the grid, in that order. The loadSection_ handlers hook or
' unhook the affiliated value events of each added or removed tier item, set the form's indexed
' flag and push undo packs, while cancelled changes show their reasons. Error checks combine the
' base form, ucLoadData and a per-row grid test, and closing the form undoes all bindings.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Time
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Entities.GUI

Public Class frmEditLoadSection : Inherits MDTForm
#Region "Constants"
    ''' <summary>
    ''' Built once and shared by every instance; the MouseMove handler uses it to look up tooltips
    ''' by grid column name.
    ''' </summary>
    Private Shared ReadOnly LS_PROP_DESC As IReadOnlyDictionary(Of String, String) = MakeLoadSectionDescriptions()

    ''' <summary>The column descriptions of a load section, as frmLoadSections shows them.</summary>
    Private Shared Function MakeLoadSectionDescriptions() As Common.Collections.Dictionary(Of String, String)
        ' Keys must match grid column names; AvgLoadCol has no bound property and gets its value
        ' in GetUnboundValue.
        Dim descs As New Common.Collections.Dictionary(Of String, String) From {
            {"Priority", LoadSection.PriorityDescription},
            {"Period", LoadSection.PeriodDescription},
            {"PeriodUnits", LoadSection.PeriodUnitsDescription},
            {"Interval", LoadSection.IntervalDescription},
            {"IntervalUnits", LoadSection.IntervalUnitsDescription},
            {"AvgLoadCol", "The time weighted average of all loads on this section."},
            {"StartDay", LoadSection.StartDayDescription}}
        ' Entity and voltage column descriptions are added to the same dictionary, so one lookup
        ' serves every column.
        AddEntityColumnDescriptions(descs, "load section")
        AddVoltageColumnDescriptions(descs, "load section", Nothing)
        Return descs
    End Function
    ''' <summary>
    ''' A shared empty source bound whenever no section should show, so the grid displays no rows
    ''' instead of a stale item.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LS_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of LoadSection)
#End Region ' Constants
#Region "Member Variables"
    ''' <summary>
    ''' The section being edited; it may be Nothing, and only the LoadSection property should
    ''' replace it so handlers stay matched.
    ''' </summary>
    Private WithEvents myLoadSection As LoadSection
    ''' <summary>Used to attach the Notes to their table cell element</summary>
    Private _notesBinder As FlexGridNoteEditorTie
#End Region ' Member Variables
#Region "Properties"
    Public Property LoadSection As LoadSection
        Get
            Return myLoadSection
        End Get
        Set
#Region "Remove Handlers"
            ' Runs before the field is overwritten, because only here does myLoadSection still
            ' refer to the previous section.
            RemoveLoadSectionHandlers(myLoadSection)
#End Region
            ' The grid is emptied first so it never shows the old section while the new one is
            ' being wired up.
            RebindGrid(gridLoadSection, EMPTY_LS_SRC, EMPTY_LS_SRC, AddressOf list_SortApplied)
#Region "Set Member Variables"
            myLoadSection = Value
            ' ucLoadData edits the same instance, and is given Nothing when the section is
            ' cleared.
            ucLoadData.LoadContainer = myLoadSection
#End Region ' Set Member Variables
#Region "Add Handlers"
            AddLoadSectionHandlers(myLoadSection)
#End Region ' Add Handlers
            ' Rebinding comes last, after handlers are attached to the new section.
            RebindLoadSectionGrid()

        End Set
    End Property
#End Region ' Properties
#Region "Methods"
#Region "Rebind"
    ''' <summary>
    ''' Binds a one-item list holding the current section; for example, section X yields a grid with
    ''' exactly one row for X, and Nothing yields the empty shared source.
    ''' </summary>
    Private Sub RebindLoadSectionGrid()
        Dim loadSectionBeingBound As IList(Of LoadSection)
        Dim selectedLS = myLoadSection

        If selectedLS Is Nothing Then
            loadSectionBeingBound = EMPTY_LS_SRC
        Else
            ' A fresh BindingList is made on each call, so the shared EMPTY_LS_SRC is never filled
            ' with an item.
            loadSectionBeingBound = New BindingList(Of LoadSection) From {selectedLS}
        End If

        RebindGrid(gridLoadSection, loadSectionBeingBound, EMPTY_LS_SRC, AddressOf list_SortApplied)
    End Sub
#End Region ' Rebind
#Region "Grid related"

#Region "Handles"
    Private Sub gridLoadSection_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
        Handles gridLoadSection.GetUnboundValue
        ' Only the AvgLoadCol column is computed here; any other unbound column is left unchanged,
        ' and the value shown is the Second part of the section's LoadValues pair.
        Dim ls As LoadSection = GetBoundRowItem(Of LoadSection)(gridLoadSection, e.Row)
        Dim loadFirstColInd As Integer = gridLoadSection.Cols("AvgLoadCol").Index

        If e.Col = loadFirstColInd Then
            e.Value = ls.LoadValues.Second
        End If
    End Sub
#End Region ' Handles
#Region "Row Error Indicators"
    ''' <summary>
    ''' Tests each bound grid row with TestLoadSection and merges the resulting log into the one
    ''' passed in, returning the merged log.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim lsGridLog = UpdateRowErrors(Of LoadSection)(gridLoadSection, AddressOf TestLoadSection, True, False)

        Return errLog.Merge(lsGridLog)

    End Function
    Private Function TestLoadSection(ByVal ls As ILoadSection) As Log
        ' An empty row item produces an empty log, so it adds no errors.
        If ls Is Nothing Then
            Return New Log()
        Else
            Return ls.VerifyUsability(Nothing)
        End If
    End Function
#End Region ' Row Error Indicators
#End Region ' Grid related

#Region "Register Events (myLoadSection)"
#Region "Handlers"
#Region "Added LoadDataSet"
    ''' <summary>
    ''' Shared message manager for add attempts that were cancelled, shown under the title "Addition
    ''' Failed".
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER,
                                                          GraphicalMessageManager.Style.OK,
                                                          New Size(500, 125),
                                             Nothing, "", "", -1, True, False,
                                             "Addition Failed")

    Private Sub loadSection_AddedLoadDataSet(ByVal sender As ILoadContainer, ByVal args _
                                             As ModifiedListWithUndoEventArgs(Of LoadDataWithTier))
        ' The new tier item gets affiliated value events so its edits reach this form, and its
        ' undo pack is pushed so the addition can be undone.
        AddTierConfigHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub loadSection_AddLoadDataSetCanceled(ByVal sender As ILoadContainer, ByVal args _
                                                   As ModifyListCanceledEventArgs(Of LoadDataWithTier))
        ' A cancelled add shows its reasons; unlike the success path the indexer's third argument
        ' is False and nothing goes on the undo stack.
        DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub
#End Region ' Added LoadDataSet
#Region "Removed LoadDataSet"
    Private Sub loadSection_RemovedLoadDataSet(sender As ILoadContainer, args As ModifiedListWithUndoEventArgs( _
                                                   Of LoadDataWithTier))
        ' Mirrors the add handler: the removed item's events are detached before its undo pack is
        ' pushed.
        RemoveTierConfigHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER,
                                                          GraphicalMessageManager.Style.OK,
                                                          New Size(500, 125),
                                             Nothing, "", "", -1, True, False,
                                             "Deletion Failed")

    Private Sub loadSection_RemoveLoadDataSetCanceled(ByVal sender As ILoadContainer, ByVal args As _
                                                      ModifyListCanceledEventArgs(Of LoadDataWithTier))
        ' Same pattern as a cancelled add, with the "Deletion Failed" message.
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub
#End Region ' Removed LoadDataSet
#End Region ' Handlers
#Region "Handler Management"
    ''' <summary>
    ''' Hooks every load data set the section already holds; a Nothing section does nothing.
    ''' </summary>
    Protected Overridable Sub AddAllTierConfigHandlers(ByVal l As LoadSection)
        If l IsNot Nothing Then
            For Each tlc In l.LoadDataSets
                AddTierConfigHandlers(tlc)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Nothing items are skipped, so callers need not filter them.
    ''' </summary>
    Protected Overridable Sub AddTierConfigHandlers(ByVal tlc As LoadDataWithTier)
        If tlc IsNot Nothing Then
            AddAllAffiliatedValueEvents(Of frmEditLoadSection, LoadDataWithTier)(tlc, Me)
        End If
    End Sub

    Protected Overridable Sub RemoveAllTierConfigHandlers(ByVal l As LoadSection)
        If l IsNot Nothing Then
            For Each tlc In l.LoadDataSets
                RemoveTierConfigHandlers(tlc)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of AddTierConfigHandlers; call it for the same items so the pairs stay balanced.
    ''' </summary>
    Protected Overridable Sub RemoveTierConfigHandlers(ByVal tlc As LoadDataWithTier)
        If tlc IsNot Nothing Then
            RemoveAllAffiliatedValueEvents(Of frmEditLoadSection, LoadDataWithTier)(tlc, Me)
        End If
    End Sub
#End Region ' Handler Management
#End Region ' Register Events (myLoadSection)
#End Region ' Methods
#Region "Overrides"
    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Ends any open cell edit once a redo has changed the data underneath the grid.
        gridLoadSection.FinishEditing()
    End Sub
    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Same as after redo: the grid's pending edit is closed after an undo.
        gridLoadSection.FinishEditing()
    End Sub

#End Region ' Overrides

    ''' <summary>
    ''' Checks run in order base form, ucLoadData, then grid rows, all adding to the same log, which
    ''' is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ucLoadData.UpdateAllErrorIndicators(errLog)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Grid setup is skipped in the designer, so _notesBinder is only created at run time.
        If Not DesignMode Then
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridLoadSection, True, True)
            Me.ShowToolBar = True
            CenterOkAndCancelButtons()

            ' Ties the "Notes" column cells to a note editor; it is closed in OnFormClosed.
            _notesBinder = New FlexGridNoteEditorTie(gridLoadSection, "Notes")

            MergeDownAllHeaderCells(gridLoadSection)
            MergeAndFormatVoltageCells(gridLoadSection, "RealVoltage", "ReactiveVoltage")

            ' Both unit columns get the enum type and a drop-down limited to the unit subsets
            ' LoadSection allows.
            With gridLoadSection.Cols("IntervalUnits")
                .DataType = GetType(TimeAccumulation.Units)
                .DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", LoadSection.ALLOWED_INTERVAL_UNITS)
            End With
            With gridLoadSection.Cols("PeriodUnits")
                .DataType = GetType(TimeAccumulation.Units)
                .DataMap = GetEnumSubsetDataMap(Of TimeAccumulation.Units)("Name", LoadSection.ALLOWED_PERIOD_UNITS)
            End With
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' The grid is emptied and ucLoadData released before clearing LoadSection, whose setter
        ' also detaches the section's handlers.
        RebindGrid(gridLoadSection, EMPTY_LS_SRC, EMPTY_LS_SRC, AddressOf list_SortApplied)
        ucLoadData.LoadContainer = Nothing
        Me.LoadSection = Nothing

        _notesBinder.Close()
    End Sub

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ucLoadData.ClearErrorIndicators()
        ClearRowErrors(gridLoadSection, True, False)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Keeps the buttons centred whenever the panel width changes.
        CenterOkAndCancelButtons()
    End Sub
    ''' <summary>Center btnOK and btnCancel in panDismissBtns</summary>
    Protected Sub CenterOkAndCancelButtons()
        If btnOk IsNot Nothing AndAlso btnCancel IsNot Nothing Then
            ' Left and right are picked by position, so the result does not depend on which button
            ' is which.
            Dim leftButt As Button = If(btnOk.Left < btnCancel.Left, btnOk, btnCancel)
            Dim rightButt As Button = If(btnOk.Right > btnCancel.Right, btnOk, btnCancel)
            ' Despite its name, this is the span from the left button's left edge to the right
            ' button's right edge, which keeps the gap between them intact.
            Dim leftMargin As Integer = rightButt.Right - leftButt.Left


            Dim panelWidth As Integer = panDismissBtns.Width
            ' Example: panel 300, left button at 50 and right button ending at 220 gives a span of
            ' 170, so the left edge becomes 65 and the right edge 235; / produces a Double that is
            ' rounded to Integer.
            Dim newLeftMargin As Integer = panelWidth / 2 - leftMargin / 2
            Dim newRightMargin As Integer = panelWidth / 2 + leftMargin / 2

            leftButt.Left = newLeftMargin
            rightButt.Left = newRightMargin - rightButt.Width
        End If
    End Sub
#Region "Handlers"
#Region "Misc. control handlers"
    ''' <summary>Handles <see cref="C1FlexGrid.KeyDown"/> for the grid</summary>
    '''
    ''' <requirements>
    ''' LP.41.0: [> ] Key Handlers
    ''' </requirements>
    Private Sub gridLoadSection_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles gridLoadSection.KeyDown
        ' Only Ctrl+C is intercepted; other keys keep the grid's default handling.
        If e.Control AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        End If
    End Sub
    ''' <summary>Handles copying the item from the selected row, preparing the cell for selection</summary>
    ''' <param name="e">The <see cref="KeyEventArgs"/> for the command that caused copying (e.g. CTRL-C)</param>
    '''
    ''' <requirements>
    ''' LP.41: Copy/Paste
    ''' </requirements>
    Private Shadows Sub CopySelectedItemsToClipboard(ByVal e As KeyEventArgs)

        Dim selectedItems = gridLoadSection.GetSelectedBoundRowItems(Of LoadSection)(True)

        ' The key is marked handled only when rows were copied, so with no selection the default
        ' behaviour still runs.
        If selectedItems.Count > 0 Then
            CopyItemsToClipboard(selectedItems, "Archive", Nothing, Nothing)
            e.Handled = True
        End If

    End Sub
    ''' <summary>Handles <see cref="C1FlexGrid.MouseMove"/> for the grid</summary>
    ''' <param name="e">The <see cref="MouseEventArgs"/> for the command</param>
    '''
    ''' <requirements>
    '''LP.37: Column Descriptions
    ''' </requirements>
    Private Sub gridLoadSection_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles gridLoadSection.MouseMove
        ' Shows the LS_PROP_DESC description of the column under the mouse as a tooltip.
        C1Common.UtilFuncs.HandleAllToolTip(gridLoadSection, LS_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)

    End Sub

#End Region ' Misc. control handlers

#Region "Button Handlers"
#Region "btnDismiss_Click"

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' DialogResult is set before Close so the caller of ShowDialog sees OK.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region ' btnDismiss_Click

#End Region ' Button Handlers

#End Region ' Handlers
#Region "Constructors"
    Public Sub New()
        ' Each form made this way gets its own new undo stack.
        MyClass.New(New SubformUtilities(New UndoStack))
    End Sub
    Public Sub New(ByVal utils As SubformUtilities)
        MyBase.New(utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal forLS As LoadSection)
        MyClass.New(forLS, New SubformUtilities(New UndoStack))
    End Sub

    Public Sub New(ByVal forLS As LoadSection, ByVal utils As SubformUtilities)
        MyBase.New(utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Assigned after InitializeComponent because the setter uses gridLoadSection and
        ' ucLoadData, which that call creates.
        Me.LoadSection = forLS
        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

End Class
