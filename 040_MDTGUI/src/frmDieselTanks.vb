Imports Common
Imports Common.GlobalConstants
Imports Common.Databinding
Imports Common.Util
Imports Common.Undoing
Imports Common.Entities
Imports Common.Collections
Imports C1Common
Imports C1Common.FlexGrid
Imports Common.Threading
Imports System.ComponentModel
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.UtilFuncs
Imports C1.Win.C1FlexGrid
Imports Common.Wizard.GUI
Imports Common.Identified
Imports Common.GUI.Util
Imports Common.Logging.GUI
Imports Common.Entities.GUI

''' <summary>
''' Provides the GUI form for editing the <see cref="DieselTank"/> subentities of a <see cref="Microgrid"/>
''' entity.
''' </summary>
Partial Public Class frmDieselTanks
    Inherits MDTMicrogridForm

#Region " PARAMETERS "

    ''' <summary>
    ''' The result marker used when deleting a selected <see cref="DieselTank"/>.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
                                                                      New System.Drawing.Size(500, 125), Nothing, "", "", -1,
                                                                      True, False, "Deletion Failed")

    ''' <summary>
    ''' The result marker used when adding a selected <see cref="DieselTank"/>.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
                                                                   New System.Drawing.Size(500, 125), Nothing, "", "", -1,
                                                                   True, False, "Addition Failed")

    ''' <summary>
    ''' This empty list is bound whenever the grid must not show any microgrid's tanks. It is shared
    ''' by all instances of the form.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TANK_SRC As New BindingList(Of DieselTank)

    ''' <summary>
    ''' This maps a grid column's property name to its tooltip description.
    ''' </summary>
    Private Shared ReadOnly TANK_PROP_DESC As IDictionary(Of String, String) =
        New Dictionary(Of String, String) From {{"InitialQuantity", DieselTank.InitialQuantityDescription}}

    ''' <summary>
    ''' A shared constructor runs once, before the first instance or shared member is used, so the
    ''' descriptions are added before any tooltip lookup.
    ''' </summary>
    Shared Sub New()
        AddSpecifiedColumnDescriptions(TANK_PROP_DESC, "diesel tank")
    End Sub

#End Region

#Region " FIELDS / AUTO-PROPERTIES "

    ''' <summary>
    ''' The sort undo is started in BeforeSort and finished in AfterSort through this field.
    ''' </summary>
    Private _tankSortUndo As UndoableSort(Of DieselTank)

    ''' <summary>
    ''' The <see cref="ucDieselTankSpecSelector"/> used to control the available and selected
    ''' <see cref="DieselTankSpec"/>s for the cell being edited in the grid.
    ''' </summary>
    Private ReadOnly _specEditor As New ucDieselTankSpecSelector(False)

    ''' <summary>
    ''' The initial <see cref="DieselTank"/> to be selected after the form loads.
    ''' </summary>
    Private _initSel As DieselTank = Nothing

    ''' <summary>
    ''' The <see cref="FlexGridNoteEditorTie"/> used to tie the grid and the note editor pop-up
    ''' to enable right-clicking on a note to edit longer notes.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

#End Region

#Region " CONSTRUCTORS "

    Public Sub New()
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

#Region " PROPERTIES "

    ''' <summary>
    ''' Gets or sets the <see cref="Microgrid"/> instance whose <see cref="Microgrid.DieselTanks"/> are
    ''' to be edited.
    ''' </summary>
    ''' <value>The <see cref="Microgrid"/> instance whose diesel tank collection is to be edited.</value>
    Public Overrides Property Microgrid() As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(ByVal value As Microgrid)
            ' The grid is bound to the empty list before the base setter swaps the microgrid, so
            ' it never stays bound to the previous microgrid's tank list during the swap. It is
            ' then rebound to the new microgrid's tanks.
            RebindGrid(gridTanks, EMPTY_TANK_SRC, EMPTY_TANK_SRC, AddressOf list_SortApplied(Of DieselTank))
            MyBase.Microgrid = value
            RebindTankGrid()
        End Set
    End Property

    ''' <summary>
    ''' Sets the initial <see cref="DieselTank"/> to select when the form loads.
    ''' </summary>
    ''' <value>The initial <see cref="DieselTank"/> to select when the form loads.</value>
    Public WriteOnly Property InitialSelection As DieselTank
        Set(value As DieselTank)
            ' The value is read only in OnLoad, so setting it after the form has loaded has no
            ' effect.
            _initSel = value
        End Set
    End Property

#End Region

#Region " EVENT HANDLERS "

    ''' <summary>
    ''' Handles when the form is loaded.
    ''' </summary>
    ''' <param name="e">The arguments associated with the form's loading.</param>
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The base form is loaded first, and the grid is initialised before any data is bound to
        ' it.
        MyBase.OnLoad(e)

        Call Global.DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridTanks, True, True)

        RebindTankGrid()

        ' This runs after rebinding, because the row to select can only be found once the grid is
        ' bound to the tanks.
        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(gridTanks, _initSel)
        End If

        ' Both specification columns share the one drop-down control. BeforeEdit points it at the
        ' right tank and mode.
        cddcSpecs.DropDownForm = _specEditor
        gridTanks.Cols("SpecificationsCol").Editor = cddcSpecs
        gridTanks.Cols("BaselineSpecCol").Editor = cddcSpecs

        _notesBinder = New FlexGridNoteEditorTie(gridTanks, "Notes")
    End Sub

    ''' <summary>
    ''' Handles any actions after the form is closed.
    ''' </summary>
    ''' <param name="e">The arguments associated with the form's closing.</param>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Binding the empty list on close releases the microgrid's tank list from the grid before
        ' the pop-ups are closed.
        RebindGrid(gridTanks, EMPTY_TANK_SRC, EMPTY_TANK_SRC, AddressOf list_SortApplied(Of DieselTank))
        _specEditor.Close()
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Adds handlers to the initial microgrid.
    ''' </summary>
    Protected Overrides Sub AddMicrogridHandlers()
        MyBase.AddMicrogridHandlers()

        ' With no microgrid there are no tanks to hook.
        If myMicrogrid Is Nothing Then Return
        ExecuteForEach(myMicrogrid.DieselTanks, AddressOf AddTankHandlers, 500)
    End Sub

    ''' <summary>
    ''' Removes handlers from the microgrid.
    ''' </summary>
    Protected Overrides Sub RemoveMicrogridHandlers()
        MyBase.RemoveMicrogridHandlers()

        ' With no microgrid there are no tanks to unhook.
        If myMicrogrid Is Nothing Then Return
        ExecuteForEach(myMicrogrid.DieselTanks, AddressOf RemoveTankHandlers, 500)
    End Sub

    ''' <summary>
    ''' Handles adding event handlers to the provided <paramref name="dt"/> and its subentities.
    ''' </summary>
    ''' <param name="dt">
    ''' The <see cref="DieselTank"/> to which to add event handlers.
    ''' </param>
    Protected Overridable Sub AddTankHandlers(dt As DieselTank)
        If dt Is Nothing Then Return
        Call AddAllAffiliatedValueEvents(dt, Me)
        ' Changes to each tank's Specification lists are watched as well as its values.
        Call AddAllListChangeEvents(dt, Me, "Specification")
    End Sub

    ''' <summary>
    ''' Handles removing event handlers from the provided <paramref name="dt"/> and its subentities.
    ''' </summary>
    ''' <param name="dt">
    ''' The <see cref="DieselTank"/> from which to remove event handlers.
    ''' </param>
    Protected Overridable Sub RemoveTankHandlers(dt As DieselTank)
        If dt Is Nothing Then Return
        Call RemoveAllAffiliatedValueEvents(dt, Me)
        Call RemoveAllListChangeEvents(dt, Me, "Specification")
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Any cell edit still open is ended, so the editor keeps no value from before the undo or
        ' redo.
        gridTanks.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Any cell edit still open is ended, so the editor keeps no value from before the undo or
        ' redo.
        gridTanks.FinishEditing()
    End Sub


    ''' <summary>
    ''' Handles when a <see cref="DieselTank"/> is moved around the <see cref="myMicrogrid"/>'s
    ''' <see cref="Microgrid.DieselTanks"/> list.
    ''' </summary>
    ''' <param name="sender">The <see cref="Microgrid"/> whose list is changing.</param>
    ''' <param name="args">The event arguments.</param>
    Private Sub myMicrogrid_MovedDieselTank(sender As Microgrid,
                                            args As MovedListItemWithUndoEventArgs(Of DieselTank)) _
        Handles myMicrogrid.MovedDieselTank
        ' A move is treated as a property change that touches all rows.
        Call Me.entity_ChangedProp_ForAll(sender, args)
    End Sub

    ''' <summary>
    ''' Handles when a <see cref="DieselTank"/> can't be moved in the <see cref="myMicrogrid"/>'s
    ''' <see cref="Microgrid.DieselTanks"/> list.
    ''' </summary>
    ''' <param name="sender">The <see cref="Microgrid"/> whose list is supposed to be changing.</param>
    ''' <param name="args">The event arguments.</param>
    Private Sub myMicrogrid_MoveDieselTankCanceled(sender As Microgrid,
                                                   args As MoveListItemCanceledEventArgs(Of DieselTank)) _
        Handles myMicrogrid.MoveDieselTankCanceled
        Call Me.entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' Handles adding the given <paramref name="args"/>' <see cref="DieselTank"/> to the
    ''' <see cref="myMicrogrid"/>'s list.
    ''' </summary>
    ''' <param name="sender">The <see cref="Microgrid"/> to which to add the new item.</param>
    ''' <param name="args">The arguments specifying the new item to be added.</param>
    Private Sub myMicrogrid_AddedDieselTank(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of DieselTank)) _
        Handles myMicrogrid.AddedDieselTank

        AddTankHandlers(args.Item)

        ' An added tank asks for the error, save and task checks; a cancelled addition changes
        ' nothing.
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Handles the addition of the provided <paramref name="args"/>' <see cref="DieselTank"/> failing.
    ''' </summary>
    ''' <param name="sender">The <see cref="Microgrid"/> whose list is not being modified.</param>
    ''' <param name="args">The event arguments.</param>
    Private Sub myMicrogrid_AddDieselTankCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of DieselTank)) _
        Handles myMicrogrid.AddDieselTankCanceled

        Call DisplayCancellationReasons(args, MMAddFailed)

    End Sub

    ''' <summary>
    ''' Handles removing the given <paramref name="args"/>' <see cref="DieselTank"/> from the
    ''' <see cref="myMicrogrid"/>'s list.
    ''' </summary>
    ''' <param name="sender">The <see cref="Microgrid"/> from which to remove the item.</param>
    ''' <param name="args">The arguments specifying the item to be removed.</param>
    Private Sub myMicrogrid_RemovedDieselTank(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of DieselTank)) _
        Handles myMicrogrid.RemovedDieselTank

        RemoveTankHandlers(args.Item)

        ' As with additions, the checks are asked for only when the removal went through.
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Handles the removal of the provided <paramref name="args"/>' <see cref="DieselTank"/> failing.
    ''' </summary>
    ''' <param name="sender">The <see cref="Microgrid"/> whose list is not being modified.</param>
    ''' <param name="args">The event arguments.</param>
    Private Sub myMicrogrid_RemoveDieselTankCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of DieselTank)) _
        Handles myMicrogrid.RemoveDieselTankCanceled

        Call DisplayCancellationReasons(args, MMRemoveFailed)

    End Sub


    ''' <summary>
    ''' Handles keyboard shortcuts for Cut, Copy, Paste, Delete (none for Cut)
    ''' 
    ''' NOTE: FlexGrid already handles select all and undo/redo for you.
    ''' </summary>
    ''' <param name="sender">The object that raised this event.</param>
    ''' <param name="e">The key information for this event.</param>
    Private Sub gridTanks_KeyDown(sender As Object, e As KeyEventArgs) Handles gridTanks.KeyDown
        Dim cntrl As Boolean

        ' Get the current keyboard control action
        cntrl = e.Control

        If cntrl AndAlso e.KeyCode = Keys.C Then        ' Copy selected items to clipboard as Archive
            Call CopySelectedItemsToClipboard(e)
        ElseIf cntrl AndAlso e.KeyCode = Keys.V Then    ' Paste from clipboard to selected row
            Call PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then             ' Delete
            Call DeleteSelectedItems(e)
        End If
    End Sub

    ''' <summary>
    ''' Handles deleting items from the list when the delete key combination is pressed.
    ''' </summary>
    ''' <param name="e">The event arguments from the event.</param>
    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        ' The key counts as handled only when at least one row was actually deleted. Otherwise the
        ' grid's own Delete handling still runs.
        e.Handled = OnDeleteFromSpecifiedObjectGrid(Of DieselTankSpec, DieselTank) _
                        (gridTanks, myMicrogrid.DieselTanks, EachWordUpper(GetTypeName(Of DieselTank)("Name")),
                         myMicrogrid.GetTypeAndIDString, Nothing, "SpecificationsCol") _
                    > 0
    End Sub

    ''' <summary>
    ''' Handles pasting copied items into the list when the paste key combination is pressed.
    ''' </summary>
    ''' <param name="e">The event arguments from the event.</param>
    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        PasteItemsFromClipboard(Of Guid, DieselTank)(myMicrogrid.DieselTanks, gridTanks, True,
                                                   EachWordUpper(GetTypeName(Of DieselTank)("Name")),
                                                   myMicrogrid.GetTypeAndIDString, MMPasteErrors, myMicrogrid)
        ' Paste is always marked handled, even when nothing could be pasted.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Handles copying items to the clipboard when the copy key combination is pressed.
    ''' </summary>
    ''' <param name="e">The event arguments from the event.</param>
    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim sel = GetSelectedBoundRowItems(Of DieselTank)(gridTanks, True)
        ' With nothing selected, Handled stays False and the grid's own copy handling runs.
        If sel.Count > 0 Then
            CopyItemsToClipboard(sel, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Handles mouse movement over the grid.
    ''' </summary>
    ''' <param name="sender">The object raising the event.</param>
    ''' <param name="e">The arguments specifying the event.</param>
    Private Sub gridTanks_MouseMove(sender As Object, e As MouseEventArgs) Handles gridTanks.MouseMove
        HandleAllToolTip(gridTanks, TANK_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Handles when the grid requests an unbound value to be displayed from the bound data.
    ''' </summary>
    ''' <param name="sender">The <see cref="gridTanks"/>.</param>
    ''' <param name="e">
    ''' The <see cref="UnboundValueEventArgs"/> defining the row and column for which the value is being provided.
    ''' </param>
    Private Sub gridTanks_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) _
        Handles gridTanks.GetUnboundValue
        ' Column indexes are looked up by name on every call, so they remain correct after columns
        ' are moved.
        Dim iSpecsCol As Integer = gridTanks.Cols("SpecificationsCol").Index
        Dim iBaseCol As Integer = gridTanks.Cols("BaselineSpecCol").Index

        ' Rows without a bound tank, such as header or new-row lines, get no unbound value.
        Dim dl As DieselTank = GetBoundRowItem(Of DieselTank)(gridTanks, e.Row)
        If dl Is Nothing Then Return

        If e.Col = iSpecsCol Then
            Dim ds = dl.Specifications
            ' One specification shows its StringID, and several show a count, so three show "3
            ' Specification Options". With none, the value is left as the grid supplied it.
            If ds.Count = 1 Then
                e.Value = ds(0).StringID
            ElseIf ds.Count > 1 Then
                e.Value = ds.Count & " Specification Options"
            End If

        ElseIf e.Col = iBaseCol Then
            e.Value = dl.BaselineSpecification
        End If
    End Sub

    ''' <summary>
    ''' Handles preparation for editing the selected cell.
    ''' </summary>
    ''' <param name="sender">The object that called this event.</param>
    ''' <param name="e">The event arguments that detail the cell to be edited.</param>
    Private Sub gridTanks_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridTanks.BeforeEdit
        Dim iSpecsCol As Integer = gridTanks.Cols("SpecificationsCol").Index
        Dim iBaseCol As Integer = gridTanks.Cols("BaselineSpecCol").Index

        Dim dt As DieselTank = GetBoundRowItem(Of DieselTank)(gridTanks, e.Row)
        If dt Is Nothing Then
            ' A row with no bound tank, such as the new-row line, may not open the specifications
            ' or baseline editor. Other columns may still start editing.
            e.Cancel = (e.Col = iSpecsCol OrElse e.Col = iBaseCol)
            Return
        End If

        If iSpecsCol = e.Col Then
            ' One editor serves both specification columns. SelectBaselineSpec tells it which of
            ' the two is being edited.
            _specEditor.DieselTank = dt
            _specEditor.SelectBaselineSpec = False

        ElseIf iBaseCol = e.Col Then
            _specEditor.DieselTank = dt
            _specEditor.SelectBaselineSpec = True

        End If
    End Sub

    ''' <summary>
    ''' Handles grabbing input focus for the <see cref="_specEditor"/>.
    ''' </summary>
    ''' <param name="sender">The drop-down control <see cref="cddcSpecs"/> raising this event.</param>
    ''' <param name="e">The event arguments.</param>
    ''' <remarks>
    ''' Grabbing the focus guarantees that the mouse wheel scroll events are being picked up
    ''' by the <see cref="_specEditor"/> and not the parent form one.
    ''' </remarks>
    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        _specEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Handles setting the grid text based on the drop-down text if the specs or baseline were
    ''' edited.
    ''' </summary>
    ''' <param name="sender">The droo-down control whose drop-down was closed.</param>
    ''' <param name="e">The event arguments.</param>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) _
        Handles cddcSpecs.DropDownClosed

        Dim iRow As Integer = gridTanks.Row
        Dim iCol As Integer = gridTanks.Col
        Dim iEditInitSpecsCol As Integer = gridTanks.Cols("SpecificationsCol").Index
        Dim iEditBaseSpecCol As Integer = gridTanks.Cols("BaselineSpecCol").Index

        If iCol = iEditInitSpecsCol OrElse iCol = iEditBaseSpecCol Then
            ' The same logic that fills the grid cell is run for the current cell, so the
            ' drop-down shows the same text as the grid after an edit. Only the two specification
            ' columns take this step.
            Dim args As New UnboundValueEventArgs(iRow, iCol, Nothing)
            gridTanks_GetUnboundValue(gridTanks, args)
            cddcSpecs.Value = args.Value
        End If
    End Sub

    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer,
                                    valGet As Func(Of DieselTank, ValT),
                                    specSet As Action(Of DieselTank, ValT))
        UtilFuncs.DoCopyDown(GetBoundRowItem(Of DieselTank)(gridTanks, gridTanks.Row),
                             myMicrogrid.DieselTanks, gridTanks.Selection, forCol, li,
                             valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        ' With no tank in the current row there is nothing to copy down.
        Dim fl = GetBoundRowItem(Of DieselTank)(gridTanks, gridTanks.Row)
        If fl Is Nothing Then Return

        Dim sel = gridTanks.Selection
        Dim iSpecsCol As Integer = gridTanks.Cols("SpecificationsCol").Index
        Dim iBaseCol As Integer = gridTanks.Cols("BaselineSpecCol").Index
        Dim iInitQtyCol As Integer = gridTanks.Cols("InitialQuantity").Index
        Dim iRetrCol As Integer = gridTanks.Cols("RetrofitCost").Index
        Dim iNotesCol As Integer = gridTanks.Cols("Notes").Index
        ' The copy source is found by its position in the tank list, and only tanks after that
        ' index are affected.
        Dim li As Integer = myMicrogrid.DieselTanks.IndexOf(fl)

        ' SingleStep lets every value copied by this click be undone as one step. The same pack is
        ' captured by every setter below.
        Dim up As New UndoPack("Copy all selected items from " & fl.GetTypeAndIDString &
                               " down to all tanks below.", ICompoundUndoable.BehaviorType.Sequential)


        ' The specifications are copied down only when the selection spans their column.
        If sel.c1 <= iSpecsCol AndAlso sel.c2 >= iSpecsCol Then
            UtilFuncs.CopySpecsDown(Of DieselTankSpec, DieselTank)(myMicrogrid.DieselTanks, li, True, up)
        End If

        ' The baseline specification is copied down only when the selection spans its column.
        If sel.c1 <= iBaseCol AndAlso sel.c2 >= iBaseCol Then
            UtilFuncs.CopyBaselineSpecDown(Of DieselTankSpec, DieselTank)(myMicrogrid.DieselTanks, li, up)
        End If

        ' Copy down the remaining data for each of the rows
        DoCopyDown(iRetrCol, li, Function(spec) spec.RetrofitCost, _
                   Sub(spec, val) spec.RetrofitCost(up) = val)
        DoCopyDown(iInitQtyCol, li, Function(spec) spec.InitialQuantity, _
                   Sub(spec, val) spec.InitialQuantity(up) = val)
        DoCopyDown(iNotesCol, li, Function(spec) spec.Notes, _
                   Sub(spec, val) spec.Notes(up) = val)
        UndoStack.Push(up)
    End Sub

    Private Sub cmsTanks_Opening(sender As Object, e As CancelEventArgs) Handles cmsTanks.Opening
        ' The menu is cancelled whenever copying down is not allowed for the grid.
        e.Cancel = Not CheckShouldCopyDown(Me, gridTanks)

        If Not e.Cancel Then
            Dim sel = gridTanks.Selection
            ' The menu opens only when the selection reaches a column to the right of the StringID
            ' column.
            Dim iNotesCol As Integer = gridTanks.Cols("StringID").Index
            If sel.c2 <= iNotesCol Then e.Cancel = True
        End If
    End Sub
#End Region

#Region " HELPER METHODS "

    ''' <summary>
    ''' Handles rebinding the <see cref="gridTanks"/>.
    ''' </summary>
    Private Sub RebindTankGrid()
        RebindGrid(gridTanks, myMicrogrid.DieselTanks, EMPTY_TANK_SRC, AddressOf list_SortApplied(Of DieselTank))
    End Sub


    Private Sub gridTanks_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridTanks.BeforeDragRow
        e.Cancel = True
        Dim iFixedRows As Integer = gridTanks.Rows.Fixed
        ' The grid's own row drag is cancelled and the move is made on the tank list instead,
        ' which raises MovedDieselTank. Grid rows count the fixed header rows, so with one fixed
        ' row, dragging grid row 3 to position 1 moves list item 2 to index 0.
        myMicrogrid.DieselTanks.Move(e.Row - iFixedRows, e.Position - iFixedRows)
    End Sub

    Private Sub gridTanks_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridTanks.BeforeSort
        Call BeforeGridSort(Of DieselTank)(gridTanks, _tankSortUndo, "diesel tank", gridTanks.Cols(e.Col).Caption)
    End Sub
    Private Sub gridTanks_AfterSort(sender As Object, e As SortColEventArgs) Handles gridTanks.AfterSort
        Call AfterGridSort(Of DieselTank)(gridTanks, _tankSortUndo)
    End Sub

#Region " UPDATE ALL ERROR INDICATORS "

    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        ' The base indicators are updated first, and the row errors are merged into the same log.
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)       ' Make sure we have a log

        With errLog
            ' Each bound row is checked with the same test the wizard uses, so the grid and the
            ' wizard agree on what counts as an error.
            .Merge(C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of DieselTank)(gridTanks,
                                                                Function(dt As DieselTank) MyDataTester.Test(dt)))
        End With

        Return errLog
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' The row error marks are cleared only after the base form has cleared its own indicators.
        ClearRowErrors(Me.gridTanks, True, False)
    End Sub

#End Region

#End Region

#Region " DATA TESTING "

    ''' <summary>
    ''' Creates the tester used to check the diesel tanks of the given <paramref name="mg"/>.
    ''' </summary>
    ''' <param name="mg">The <see cref="Microgrid"/> whose diesel tanks are to be tested.</param>
    ''' <returns>The tester for the diesel tanks.</returns>
    Public Shared Function CreateDataTester(mg As Microgrid) As IWizardGridEntryTester
        ' This lets the wizard test a microgrid's tanks without opening the form.
        Return New MyDataTester(mg)
    End Function

    ''' <summary>
    ''' Tests the <see cref="DieselTank"/>s of a <see cref="Microgrid"/> for errors and open tasks.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _mg As Microgrid

        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub

        ''' <summary>
        ''' This overload takes a manager and reports usability errors for every tank of the
        ''' microgrid given at construction.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _mg)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim errLog As New Log()
            For i As Integer = 0 To mg.DieselTanks.Count - 1
                Dim tankLog As Log = Test(mg.DieselTanks(i))
                ' The tank's index in the list is used as the row to navigate to, at column 0.
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                ' Each tank's log is tagged with the grid's name and row, so an entry in the
                ' wizard can lead back to the matching grid row.
                UpdateUserData(tankLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridTanks", nav))
                errLog.Merge({tankLog})
            Next
            Return errLog
        End Function

        Public Shared Function Test(dt As DieselTank) As Log
            Return dt.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' This overload takes no manager and reports open to-do notes. The overload that takes a
        ''' manager reports usability errors instead.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim taskLog As New Log()
            For i As Integer = 0 To mg.DieselTanks.Count - 1
                Dim tankLog As Log = TaskTest(mg.DieselTanks(i))
                Dim nav As New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                UpdateUserData(tankLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridTanks", nav))
                taskLog.Merge({tankLog})
            Next
            Return taskLog
        End Function

        Public Shared Function TaskTest(dt As DieselTank) As Log
            Return dt.CheckNotesForToDos(Nothing, True)
        End Function
    End Class

#End Region

End Class
