Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.UtilFuncs
Imports Common.Logging
Imports Common.Math
Imports Common.Undoing
Imports Common.Util
Imports Common.Threading
Imports Common.Entities.GUI
Imports MDT
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
Public Class frmUPSs
    Inherits MDTBusForm

#Region " Error Messages "

    Protected Shared ReadOnly MMRemoveFailed As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, _
                                                                                  New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Logging.GUI.LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, _
                                                                              New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

#End Region '  Error Messages

#Region " Binding Sources "

    ''' <summary>
    ''' Provides an empty data source for the <see cref="gridUPSs"/> grid to allow for complete control 
    ''' over the addition and removal of items.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EMPTY_UPS_SRC As New UIDObservableKeyedBindingList(Of UninterruptiblePowerSupply)()

#End Region ' Binding Sources

#Region " Grid Column Properties "

    ''' <summary>
    ''' Shared by all instances of this form and filled once by the shared constructor. Keys must
    ''' match grid column names.
    ''' </summary>
    Private Shared ReadOnly UPS_PROP_DESC As Common.Collections.IDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String) From _
                                                                             {{"LoadSectionCol", UninterruptiblePowerSupply.LoadSectionDescription}}
    ' Add all the column properties passed in through other parameters to the dictionary.
    Shared Sub New()
        ' Add all the specified unreliable properties and the default 
        ' equipment column captions and their descriptions to the tool tip
        AddSpecifiedUnreliableColumnDescriptions(UPS_PROP_DESC, "UPS")
    End Sub

#End Region '  Grid Column Properties

#Region " Undoable Sort "

    ''' <summary>
    ''' Provides for undoing sort actions on the <see cref="gridUPSs"/> grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private _upsSortUndo As UndoableSort(Of UninterruptiblePowerSupply)

#End Region ' Undoable Sort

#Region " Spec Editors "

    Private ReadOnly _specEditor As New ucUPSSpecSelector(False)

    Private ReadOnly _fmEditor As New ucEditFailureModes()

    Private ReadOnly _fcEditor As New ucEditFragilityCurves()

    Private ReadOnly _sectSelector As New ucLoadSectionSelector(False)

#End Region ' Spec Editors

#Region " Select Item "

    Private _initSel As UninterruptiblePowerSupply = Nothing

#End Region  ' Select Item

#Region " Description Tie "

    Private _notesBinder As FlexGridNoteEditorTie

#End Region ' Description Tie

#Region " Constructors "

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus)
        MyBase.New(b)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus, ByVal parent As System.Windows.Forms.Form)
        MyBase.New(b, parent)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(ByVal b As Bus, ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        MyBase.New(b, parent, utils)
        InitializeComponent()
    End Sub

#End Region ' Constructors

#Region " Subform Setup "

#Region " Open Form "

    Public Overrides Property Bus As Bus
        Get
            Return MyBase.Bus
        End Get
        Set(ByVal value As Bus)
            ' Clear the bindings before the bus changes.
            RebindGrid(gridUPSs, EMPTY_UPS_SRC, EMPTY_UPS_SRC, AddressOf list_SortApplied)
            MyBase.Bus = value
            RebindGeneratorGrid()
        End Set
    End Property

    Public WriteOnly Property InitialSelection() As UninterruptiblePowerSupply
        Set(ByVal value As UninterruptiblePowerSupply)
            ' This is read only in OnLoad, so it must be set before the form loads. Later sets
            ' have no effect.
            _initSel = value
            Return
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' Let the base form do its OnLoad logic.
        MyBase.OnLoad(e)

        ' Initialize units grid for proper sizing
        DefaultInitializeGrid(gridUPSs, True, True)

        ' The grid is initialized before binding so sizing applies to the bound rows. The initial
        ' selection comes after binding because the row must exist.
        RebindGeneratorGrid()

        ' Select the initial item
        If Not _initSel Is Nothing Then
            SelectAndScrollToRow(gridUPSs, _initSel)
        End If

        ' Set the custom editors on the child form of the drop down controls.
        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor
        cddcLoadSect.DropDownForm = _sectSelector

        ' Set the drop down columns editor to be the control created for 
        ' this form.
        gridUPSs.Cols("LoadSectionCol").Editor = cddcLoadSect
        gridUPSs.Cols("FailModes").Editor = Me.cddcFailModes
        gridUPSs.Cols("FragCurves").Editor = Me.cddcFragCurves
        gridUPSs.Cols("SpecificationsCol").Editor = Me.cddcSpecs
        gridUPSs.Cols("BaselineSpecCol").Editor = Me.cddcSpecs

        '  Set the binding between the notes descriptions to the grid.
        _notesBinder = New FlexGridNoteEditorTie(gridUPSs, "Notes")

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clear the bindings so they do not slow down the deletion of this form.
        RebindGrid(gridUPSs, EMPTY_UPS_SRC, EMPTY_UPS_SRC, AddressOf list_SortApplied)
        ' Clear the spec editors so that they don't slow down the closing of the form.
        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        ' Clear the description fields so that they don't slow down closing.
        _notesBinder.Close()
    End Sub

#End Region ' Open Form

#Region " Add/Remove Handlers "

    ''' <summary>
    ''' Adds all the handlers to the <see cref="Bus"/> instance.
    ''' </summary>
    ''' <remarks>This setup allows one to simply quit defining all the different handles one needs.</remarks>
    Protected Overrides Sub AddBusHandlers()

        ' Let the base do its work first.
        MyBase.AddBusHandlers()

        ' Handlers are attached to every UPS already on the bus. Units added later get theirs in
        ' myBus_AddedUninterruptiblePowerSupply.
        If Me.myBus IsNot Nothing Then
            ExecuteForEach(Me.myBus.UninterruptiblePowerSupplies, _
                           Sub(b As UninterruptiblePowerSupply)
                               Me.AddUPSHandlers(b)
                               Return
                           End Sub, 500)
        End If

    End Sub

    ''' <summary>
    ''' Removes all handlers from the <see cref="Bus"/> instance.
    ''' </summary>
    ''' <remarks>This setup allows one to simply quit defining all the different handles one needs.</remarks>
    Protected Overrides Sub RemoveBusHandlers()

        ' Let the base do its work.
        MyBase.RemoveBusHandlers()

        If Me.myBus IsNot Nothing Then
            ExecuteForEach(Me.myBus.UninterruptiblePowerSupplies, _
                           Sub(b As UninterruptiblePowerSupply)
                               Me.RemoveUPSHandlers(b)
                               Return
                           End Sub, 500)
        End If

    End Sub

#End Region ' Add/Remove Handlers

#Region " Add/Remove Handlers by Entity "

    ''' <summary>
    ''' Nothing is done for a null unit.
    ''' </summary>
    Protected Overridable Sub AddUPSHandlers(ByVal ups As UninterruptiblePowerSupply)
        If Not ups Is Nothing Then
            Me.AddUnreliableHandlers(ups)
            Me.AddFragileHandlers(ups)
            AddAllAffiliatedValueEvents(ups, Me)
            ' AddUPSHandlers and RemoveUPSHandlers must pass the same exclusion list so that every
            ' handler added is later removed.
            AddAllListChangeEvents(ups, Me, {"Specification"})
        End If
    End Sub

    Protected Overridable Sub RemoveUPSHandlers(ByVal ups As UninterruptiblePowerSupply)
        If Not ups Is Nothing Then
            Me.RemoveUnreliableHandlers(ups)
            Me.RemoveFragileHandlers(ups)
            RemoveAllAffiliatedValueEvents(ups, Me)
            RemoveAllListChangeEvents(ups, Me, {"Specification"})
        End If
    End Sub

#End Region ' Add/Remove Handlers by Entity

#Region " Undo/Redo Methods "

    ' Any actions needed on form when an action is redone
    Protected Overrides Sub OnAfterRedo(ByVal e As Undoing.UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Need to end the edit start earlier after an undo
        gridUPSs.FinishEditing()
    End Sub

    ' Any actions needed on form when an action is undone
    Protected Overrides Sub OnAfterUndo(ByVal e As Undoing.UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Need to end the edit start earlier after an undo
        gridUPSs.FinishEditing()
    End Sub

#End Region ' Undo/Redo Methods

#Region " UPS List Change Handlers "

    Private Sub ups_AddedFailureMode(ByVal sender As IUnreliable(Of FailureMode),
                                     ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))

        ' Mark all forms of other entities in MDI parent as modified and
        ' display all changed values on those forms.
        Me.entity_ChangedProp_ForAll(Of IUnreliable(Of FailureMode))(sender, args)
        ' A newly added failure mode gets its own handlers so its later changes are tracked. A
        ' removed one has them detached.
        AddFailureModeHandlers(args.Item)

    End Sub

    Private Sub ups_RemovedFailureMode(ByVal sender As IUnreliable(Of FailureMode),
                                       ByVal args As ModifiedListWithUndoEventArgs(Of FailureMode))

        ' Mark all forms of other entities in MDI parent as modified and
        ' display all changed values on those forms.
        Me.entity_ChangedProp_ForAll(Of IUnreliable(Of FailureMode))(sender, args)
        RemoveFailureModeHandlers(args.Item)

    End Sub

#End Region ' UPS List Change Handlers

#Region " Commit Methods "

    ''' <summary>
    ''' Raised after a row drag moves a unit in the bus list.
    ''' </summary>
    Private Sub myBus_MovedMovedUninterruptiblePowerSupply(sender As Bus, args As MovedListItemWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles myBus.MovedUninterruptiblePowerSupply
        ' Mark all forms of other entities in MDI parent as modified and
        ' display all changed values on those forms.
        Me.entity_ChangedProp_ForAll(Of Bus)(sender, args)
    End Sub

    Private Sub myBus_MoveUninterruptiblePowerSupplyCanceled(sender As Bus, args As MoveListItemCanceledEventArgs(Of UninterruptiblePowerSupply)) Handles myBus.MoveUninterruptiblePowerSupplyCanceled
        Me.entity_ChangePropCanceled(Of Bus)(sender, args)
    End Sub

    ''' <summary>
    ''' Rebinds all the units in the order specified in the associated <see cref="Bus"/> to the grid.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RebindGeneratorGrid()
        ' Needs myBus to be set, since its unit list is read directly.
        RebindGrid(gridUPSs, myBus.UninterruptiblePowerSupplies, EMPTY_UPS_SRC, AddressOf list_SortApplied)
    End Sub

#End Region ' Commit Methods

#Region " cddcLoadSect Drop Down Handlers "
    Private Sub cddcLoadSect_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcLoadSect.BeforeDropDownOpen
        If Me.myBus Is Nothing Then
            e.Cancel = True
            Return
        End If
        ' The selector offers only this bus's load sections. The drop-down is canceled when there
        ' is no bus.
        Me._sectSelector.AllowedSections = Me.myBus.LoadSections
        Me._sectSelector.ShowOwnerColumn = False
        '  If this is happening, then a valid cell has been selected, so this is valid.
        Dim row As Integer = gridUPSs.Row
        ' The selector starts on the row item's current load section.
        Dim i As UninterruptiblePowerSupply = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, row)
        Me._sectSelector.SelectedLoadSection = i.LoadSection
    End Sub

    ''' <summary>
    ''' Sets focus in the drop down control child form after it appears.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cddcLoadSect_DropDownOpened(sender As Object, e As EventArgs) Handles cddcLoadSect.DropDownOpened
        ' Set the focus to begin typing into the search text of it's grid.
        Me._sectSelector.GrabFocus()
    End Sub

    Private Sub cddcLoadSects_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcLoadSect.DropDownClosed
        Dim loadSectCol As Integer = gridUPSs.Cols("LoadSectionCol").Index
        Dim targRow As Integer = gridUPSs.Row
        Dim targCol As Integer = gridUPSs.Col
        ' The closed editor's value is applied only when the current cell is still in the load
        ' section column.
        If targCol = loadSectCol Then
            Dim uce As UninterruptiblePowerSupply = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, targRow)
            If uce IsNot Nothing Then
                If targCol = loadSectCol Then
                    '  Update the text box on the drop-down
                    uce.LoadSection = Me._sectSelector.SelectedLoadSection
                    ' Update the values displayed in the grid.
                    Dim uva As New UnboundValueEventArgs(targRow, targCol, Nothing)
                    ' The display value is computed by calling the grid's own unbound-value
                    ' handler, so the editor shows exactly what the grid cell will show.
                    gridUPSs_GetUnboundValue(gridUPSs, uva)
                    Me.cddcLoadSect.Value = uva.Value
                End If
            End If
        End If
    End Sub

#End Region ' cddcLoadSect Drop Down Handlers

#Region " Row Re-ordering and Sorting Handlers "

    ''' <summary>
    ''' The grid's own row drag is canceled so the order always comes from the bus list. Grid rows
    ''' count the fixed header rows, so they are shifted to list indices. For example, with one
    ''' fixed row, dragging grid row 3 to position 1 moves list item 2 to index 0. The grid is
    ''' redrawn from the list's move event.
    ''' </summary>
    Private Sub gridUPSs_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridUPSs.BeforeDragRow
        ' Cancel the ordinary drag handling method.
        e.Cancel = True
        ' Get the starting index for the bound items past any fixed
        ' or frozen rows.
        Dim offset As Integer = gridUPSs.Rows.Fixed
        ' Reorder the units in the data source. (Caught by other handler
        ' procedure that updates the grid.)
        myBus.UninterruptiblePowerSupplies.Move(e.Row - offset, e.Position - offset)
    End Sub

    Private Sub gridUPSs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridUPSs.BeforeSort
        ' Prepare to undo a sort.
        BeforeGridSort(Of UninterruptiblePowerSupply)(gridUPSs, _upsSortUndo, "uninterruptible power supply", gridUPSs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridUPSs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridUPSs.AfterSort
        Me.AfterGridSort(Of UninterruptiblePowerSupply)(gridUPSs, _upsSortUndo)
    End Sub

#End Region ' Row Re-ordering and Sorting Handlers

#Region " Error Test Methods "

    ''' <summary>
    ''' Updates the error icons for the <see cref="gridUPSs"/> grid.
    ''' </summary>
    ''' <returns>A <see cref="Log"/> containing all the problems occurring 
    ''' when the tests were performed.</returns>
    ''' <remarks></remarks>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each bound row's error icon comes from a full usability check of its unit.
        Return errLog.Merge(UpdateRowErrors(Of UninterruptiblePowerSupply)(gridUPSs, AddressOf MyDataTester.Test, True, False))
    End Function

    ''' <summary>
    ''' Updates the error indicator icons contained in the <see cref="gridUPSs"/> grid.
    ''' </summary>
    ''' <returns>A <see cref="Log"/> containing any problems encountered 
    ''' during the test.</returns>
    ''' <remarks></remarks>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Let the base do its work first.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ' The base form's indicators are updated first, and their log is merged with the row
        ' results.
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the error indicator icons for all the data grid on this form.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ClearErrorIndicators()
        ' Let the base class clear its stuff.
        MyBase.ClearErrorIndicators()
        ' Row icons are cleared after the base form clears its own indicators.
        ClearRowErrors(Me.gridUPSs, True, False)
    End Sub

#End Region ' Error Test Methods

#Region " Commit Methods "

    Private Sub myBus_AddedUninterruptiblePowerSupply(sender As Bus, args As ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles myBus.AddedUninterruptiblePowerSupply
        ' The new unit is hooked up before the undo pack is pushed, so an undo that removes it
        ' goes through the matching removal handler.
        AddUPSHandlers(args.Item)
        Me(False, True, True, True) = True
        ' The undo pack carried by the bus event goes onto this form's stack, so the addition can
        ' be undone from here.
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myBus_AddUninterruptiblePowerSupplyCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of UninterruptiblePowerSupply)) Handles myBus.AddUninterruptiblePowerSupplyCanceled
        ' Display the the list of reasons the add was canceled to the user.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        ' A canceled add shows the reasons and pushes nothing onto the undo stack.
        Me(False, True, False, True) = True
        Return
    End Sub

    Private Sub myBus_RemovedUninterruptiblePowerSupply(sender As Bus, args As ModifiedListWithUndoEventArgs(Of UninterruptiblePowerSupply)) Handles myBus.RemovedUninterruptiblePowerSupply
        ' Handlers are detached from the removed unit and its undo pack is pushed, so undoing
        ' re-adds it through the added handler.
        RemoveUPSHandlers(args.Item)
        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myBus_RemoveBatteryCanceled(sender As Bus, args As ModifyListCanceledEventArgs(Of UninterruptiblePowerSupply)) Handles myBus.RemoveUninterruptiblePowerSupplyCanceled
        ' A canceled removal shows the reasons and pushes nothing onto the undo stack.
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub

#End Region ' Commit Methods

#Region " Handles Keystroke Events "

    Private Sub gridUPSs_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles gridUPSs.KeyDown
        Dim gridCtrlPressed As Boolean = e.Control
        If gridCtrlPressed AndAlso e.KeyCode = Keys.C Then
            '  Copy line items onto the clipboard
            CopySelectedItemsToClipboard(e)
        ElseIf gridCtrlPressed AndAlso e.KeyCode = Keys.V Then
            '  Paste content from clipboard onto grid.
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            ' Whole selected rows are deleted first. Only when no row was deleted do the selected
            ' cells get cleared instead.
            If 0 < DeleteSelectedItems(Of Guid, UninterruptiblePowerSupply)(gridUPSs, myBus.UninterruptiblePowerSupplies, _
                                                                            EachWordUpper(GetTypeName(Of UninterruptiblePowerSupply)("Name")), _
                                                                            myBus.GetTypeAndIDString(), Nothing, True) Then
                e.Handled = True
            Else
                Dim col As Integer = gridUPSs.Cols("LoadSectionCol").Index
                Dim targCells As CellRange = gridUPSs.Selection
                ' Clearing only the load section column and clearing several columns get different
                ' undo descriptions.
                Dim colSelected As Boolean = targCells.ContainsCol(col)
                Dim singlecol As Boolean = targCells.c1 = col AndAlso targCells.c2 = col
                Dim selitems As Common.Collections.IReadOnlyCollection(Of UninterruptiblePowerSupply) = GetSelectedBoundRowItems(Of UninterruptiblePowerSupply)(gridUPSs, False)
                Dim pack As UndoPack = Nothing
                ' The load section is cleared into the same undo pack that is then passed on for
                ' clearing specifications, failure modes and fragility curves, so one undo
                ' restores every cleared cell. The description names the plural case only when
                ' more than one item is selected.
                If colSelected Then
                    If singlecol Then
                        pack = New UndoPack(If(selitems.Count > 1, "Clear load section from multiple UPSs.", String.Empty))
                    Else
                        pack = New UndoPack(If(selitems.Count > 1, "Clear multiple properties from multiple UPSs.", String.Empty))
                    End If
                    For Each sel As UninterruptiblePowerSupply In selitems
                        ' Don't need to check for valid entry because clearing a load section is always valid.
                        sel.LoadSection(pack) = Nothing
                    Next
                    e.Handled = True
                End If
                ' The key stays handled when the load section was cleared above.
                e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of UPSSpec, UninterruptiblePowerSupply)(gridUPSs, myBus.UninterruptiblePowerSupplies, "Uninterruptible Power Supply", myBus.GetTypeAndIDString(), pack, "SpecificationsCol", "FailModes", "FragCurves") > 0 OrElse e.Handled
            End If
        End If
    End Sub

    ''' <summary>
    ''' For handling pastes from the clipboard.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub PasteSelectedItemsFromClipboard(e As System.Windows.Forms.KeyEventArgs)
        PasteItemsFromClipboard(Of Guid, UninterruptiblePowerSupply)(Me.myBus.UninterruptiblePowerSupplies, Me.gridUPSs, True, _
                                                                     EachWordUpper(GetTypeName(Of UninterruptiblePowerSupply)("Name")), _
                                                                     Me.myBus.GetTypeAndIDString(), MMPasteErrors, Me.myBus)
        ' A paste is always marked handled, so the grid's own paste never runs as well.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' For handling copying items on to the clipboard.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CopySelectedItemsToClipboard(e As System.Windows.Forms.KeyEventArgs)
        ' Only whole bound rows are copied. With nothing selected, the key is left unhandled for
        ' the grid to process.
        Dim sel As Common.Collections.IReadOnlyCollection(Of UninterruptiblePowerSupply) = GetSelectedBoundRowItems(Of UninterruptiblePowerSupply)(gridUPSs, True)
        If sel.Count > 0 Then
            CopyItemsToClipboard(Of UninterruptiblePowerSupply)(sel, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

#End Region  ' Handles Keystroke Events

#Region " Handles toolTip Events "

    Private Sub gridUPSs_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles gridUPSs.MouseMove
        ' Column tooltips come from UPS_PROP_DESC, keyed by grid column name.
        HandleAllToolTip(gridUPSs, UPS_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region  ' Handles toolTip Events

#Region " Handles GetUnboundValue Events "

    Private Sub gridUPSs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridUPSs.GetUnboundValue
        Dim specsCol As Integer = gridUPSs.Cols("SpecificationsCol").Index
        Dim fmCol As Integer = gridUPSs.Cols("FailModes").Index
        Dim loadSectCol As Integer = gridUPSs.Cols("LoadSectionCol").Index
        Dim baselineSpecCol As Integer = gridUPSs.Cols("BaselineSpecCol").Index
        Dim fragCol As Integer = gridUPSs.Cols("FragCurves").Index
        Dim ups As UninterruptiblePowerSupply = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, e.Row)
        If ups IsNot Nothing Then
            If e.Col = specsCol Then
                Dim specs As IKeyedCollectionWithUndo(Of Guid, UPSSpec) = ups.Specifications
                ' The cell shows the single spec's StringID for one spec, the count with
                ' "Specification Options" for two or more (for example "3 Specification Options"),
                ' and stays blank for none.
                Select Case specs.Count
                    Case 1
                        e.Value = specs(0).StringID
                    Case Is > 1
                        e.Value = specs.Count & " Specification Options"
                    Case Else
                        ' Leave it blank
                End Select
            ElseIf e.Col = fmCol Then
                e.Value = MakePluralPhrase("Failure Mode", ups.FailureModes.Count, False, True)
            ElseIf e.Col = loadSectCol Then
                e.Value = ups.LoadSection
            ElseIf e.Col = baselineSpecCol Then
                e.Value = ups.BaselineSpecification
            ElseIf e.Col = fragCol Then
                e.Value = MakePluralPhrase("Fragility", ups.FragilityCurves.Count, False, True)
            End If
        End If
    End Sub

#End Region  ' Handles GetUnboundValue Events

#Region " Handles BeforeEdit Events "

    Private Sub gridUPSs_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridUPSs.BeforeEdit
        Dim specsCol As Integer = gridUPSs.Cols("SpecificationsCol").Index
        Dim baselineSpecCol As Integer = gridUPSs.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridUPSs.Cols("FailModes").Index
        Dim fragInd As Integer = gridUPSs.Cols("FragCurves").Index
        Dim u As UninterruptiblePowerSupply = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, e.Row)
        If u Is Nothing Then
            ' With no bound item, as on the new-row line, editing the specification, baseline,
            ' failure mode and fragility columns is refused. Other columns may still begin an edit.
            e.Cancel = e.Col = specsCol OrElse e.Col = baselineSpecCol OrElse e.Col = fmCol OrElse e.Col = fragInd
        Else
            ' Both specification columns share cddcSpecs, so the editor must be told which one is
            ' being edited before it drops down.
            If specsCol = e.Col Then
                Me._specEditor.UninterruptiblePowerSupply = u
                Me._specEditor.SelectBaselineSpec = False
            ElseIf baselineSpecCol = e.Col Then
                Me._specEditor.UninterruptiblePowerSupply = u
                Me._specEditor.SelectBaselineSpec = True
            ElseIf fmCol = e.Col Then
                Me._fmEditor.Unreliable = u
            ElseIf e.Col = fragInd Then
                Me._fcEditor.Fragile = u
            End If
        End If
    End Sub

#End Region ' Handles BeforeEdit Events

#Region " Handles DropDownOpened Events "

    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As System.EventArgs) Handles cddcSpecs.DropDownOpened
        '  Set the focus to begin typing into the search text of it's grid.
        Me._specEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As System.EventArgs) Handles cddcFragCurves.DropDownOpened
        ' Set the focus to begin typing into the search text of it's grid.
        Me._fcEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim targRow As Integer = gridUPSs.Row
        Dim targCol As Integer = gridUPSs.Col
        ' The editor's value is refreshed only when the current cell is still the fragility
        ' column.
        If targCol = gridUPSs.Cols("FragCurves").Index Then
            '  Update the fragility curve column on  the corresponding grid
            Dim uva As New UnboundValueEventArgs(targRow, targCol, Nothing)
            gridUPSs_GetUnboundValue(gridUPSs, uva)
            Me.cddcFragCurves.Value = uva.Value
        End If
    End Sub

    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim targRow As Integer = gridUPSs.Row
        Dim targCol As Integer = gridUPSs.Col
        Dim specCol As Integer = gridUPSs.Cols("SpecificationsCol").Index
        Dim baselineCol As Integer = gridUPSs.Cols("BaselineSpecCol").Index
        ' Either specification column may have opened the shared editor, so both are checked.
        If targCol = specCol OrElse targCol = baselineCol Then
            '  Update either the spec drop down column or the baseline drop-down column on 
            '  the corresponding grid
            '  Update the drop down
            Dim uva As New UnboundValueEventArgs(targRow, targCol, Nothing)
            gridUPSs_GetUnboundValue(Me.gridUPSs, uva)
            Me.cddcSpecs.Value = uva.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        '  Set the focus to begin typing into the search text of it's grid.
        Me._fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim targRow As Integer = gridUPSs.Row
        Dim targCol As Integer = gridUPSs.Col
        ' The editor's value is refreshed only when the current cell is still the failure mode
        ' column.
        If targCol = gridUPSs.Cols("FailModes").Index Then
            '  Update the failure mode column for the corresponding grid
            Dim uva As New UnboundValueEventArgs(targRow, targCol, Nothing)
            gridUPSs_GetUnboundValue(gridUPSs, uva)
            Me.cddcFailModes.Value = uva.Value
        End If
    End Sub

#End Region ' Handles DropDownOpened Events

#Region " Handles Context Menu Events "

    ''' <summary>
    ''' Handles copying a given property down the column in the grid.
    ''' </summary>
    ''' <typeparam name="ValT"></typeparam>
    ''' <param name="forCol"></param>
    ''' <param name="li">The index in the bound list where copying down starts.</param>
    ''' <param name="valGet">The delegate that will be called to get the value to copy.</param>
    ''' <param name="specSet">The delegate that will be called on each item in the specified range to set the values.</param>
    ''' <remarks></remarks>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, _
                                    valGet As Func(Of UninterruptiblePowerSupply, ValT), _
                                    specSet As Action(Of UninterruptiblePowerSupply, ValT))
        UtilFuncs.DoCopyDown(Of UninterruptiblePowerSupply, ValT)(GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, Me.gridUPSs.Row), Me.myBus.UninterruptiblePowerSupplies, _
                   Me.gridUPSs.Selection, forCol, li, valGet, specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyDown.Click
        ' The current row's item is the source. Its position in the bus list is where copying down
        ' starts.
        Dim thisSpec As UninterruptiblePowerSupply = GetBoundRowItem(Of UninterruptiblePowerSupply)(gridUPSs, gridUPSs.Row)
        If Not thisSpec Is Nothing Then
            Dim targCells As CellRange = gridUPSs.Selection
            Dim specCol As Integer = gridUPSs.Cols("SpecificationsCol").Index
            Dim baselineSpecCol As Integer = gridUPSs.Cols("BaselineSpecCol").Index
            Dim loadSectCol As Integer = gridUPSs.Cols("LoadSectionCol").Index
            Dim failModeCol As Integer = gridUPSs.Cols("FailModes").Index
            Dim fragCurveCol As Integer = gridUPSs.Cols("FragCurves").Index
            Dim retroCostCol As Integer = gridUPSs.Cols("RetrofitCost").Index
            Dim descripCol As Integer = gridUPSs.Cols("Notes").Index

            Dim i As Integer = myBus.UninterruptiblePowerSupplies.IndexOf(thisSpec)

            ' Every copy-down step below records into this one pack, so a single undo reverts the
            ' whole copy.
            Dim pack As New UndoPack("Copy all selected items from " & thisSpec.GetTypeAndIDString() & " down to all UPSs below.", _
                                     ICompoundUndoable.BehaviorType.Sequential)

            ' Each property is copied only when its column falls within the selected column range,
            ' from c1 through c2.
            If targCells.c1 <= specCol AndAlso targCells.c2 >= specCol Then
                CopySpecsDown(Of UPSSpec, UninterruptiblePowerSupply)(myBus.UninterruptiblePowerSupplies, i, True, pack)
            End If
            If targCells.c1 <= baselineSpecCol AndAlso targCells.c2 >= baselineSpecCol Then
                CopyBaselineSpecDown(Of UPSSpec, UninterruptiblePowerSupply)(myBus.UninterruptiblePowerSupplies, i, pack)
            End If
            If targCells.c1 <= loadSectCol AndAlso targCells.c2 >= loadSectCol Then
                CopyLoadSectionDown(myBus.UninterruptiblePowerSupplies, i, pack)
            End If
            If targCells.c1 <= failModeCol AndAlso targCells.c2 >= failModeCol Then
                CopyFailureModesDown(Of UninterruptiblePowerSupply)(myBus.UninterruptiblePowerSupplies, i, True, pack)
            End If
            If targCells.c1 <= fragCurveCol AndAlso targCells.c2 >= fragCurveCol Then
                CopyFragilityCurvesDown(Of UninterruptiblePowerSupply)(myBus.UninterruptiblePowerSupplies, i, True, pack)
            End If
            ' These copies pass the column index and the starting list index to the shared helper
            ' along with getter and setter delegates. The setters write through the pack so they
            ' join the same undo.
            DoCopyDown(Of Decimal)(retroCostCol, i, Function(spec As UninterruptiblePowerSupply) spec.RetrofitCost, _
                                   Sub(spec As UninterruptiblePowerSupply, val As Decimal) spec.RetrofitCost(pack) = val)
            DoCopyDown(Of ILoadSection)(loadSectCol, i, Function(spec As UninterruptiblePowerSupply) spec.LoadSection, _
                                        Sub(spec As UninterruptiblePowerSupply, val As ILoadSection) spec.LoadSection(pack) = val)
            DoCopyDown(Of String)(descripCol, i, Function(spec As UninterruptiblePowerSupply) spec.Notes, _
                                  Sub(spec As UninterruptiblePowerSupply, val As String) spec.Notes(pack) = val)
            UndoStack.Push(pack)
        End If
    End Sub

    Private Sub cmsUPSs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsUPSs.Opening
        e.Cancel = Not CheckShouldCopyDown(Me, gridUPSs)
        If Not e.Cancel Then
            ' Only columns to the right of StringID can be copied down. A selection that ends at
            ' or before it leaves nothing to copy.
            If gridUPSs.Selection.c2 <= gridUPSs.Cols("StringID").Index Then
                ' Nothing is selected
                e.Cancel = True
            End If
        End If
    End Sub

#End Region '  Handles Context Menu Events

#Region " Test UPS "

    ''' <summary>
    ''' Provides a <see cref="DataTester"/> implementation specific to this form.
    ''' </summary>
    ''' <remarks></remarks>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _b As Bus

        ''' <summary>
        ''' Checks notes and the string ID, and that the unit has failure modes, specifications and
        ''' fragility curves. Used by ErrorTest.
        ''' </summary>
        Protected Shared Function TestUPSNoFailModes(ByVal ups As UninterruptiblePowerSupply) As Log
            Dim L As New Log()
            L.AddEntry(ups.CheckNotes())
            L.AddEntry(ups.CheckStringID())
            ups.CheckHasFailureModes(L)
            ups.CheckHasSpecifications(L)
            ups.CheckHasFragilityCurves(L)
            Return L
        End Function

        Public Shared Function Test(ByVal ups As UninterruptiblePowerSupply) As Log
            Return ups.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' The overload that takes a manager runs the error test against the bus passed to the
        ''' constructor.
        ''' </summary>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Logging.Log
            Return ErrorTest(entry, _b)
        End Function

        Public Shared Function ErrorTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal b As Bus) As Log
            Return DataTester.ErrorTestUnreliables(Of UninterruptiblePowerSupply)(entry, b.UninterruptiblePowerSupplies, "gridUPSs",
                                                                                  AddressOf TestUPSNoFailModes, Nothing, "FailModes")
        End Function

        Public Shared Function TaskTest(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal b As Bus) As Log
            Return DataTester.TaskTestUnreliables(Of UninterruptiblePowerSupply)(entry, b.UninterruptiblePowerSupplies, "gridUPSs", Nothing, "FailModes")
        End Function

        ''' <summary>
        ''' The overload without a manager runs the task test instead.
        ''' </summary>
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry) As Logging.Log
            Return TaskTest(entry, _b)
        End Function

        Public Shared Function TaskTest(ByVal ups As UninterruptiblePowerSupply) As Log
            ' Checks only the notes for to-do items.
            Return ups.CheckNotesForToDos(Nothing, True)
        End Function

        Public Sub New(ByVal b As Bus)
            _b = b
        End Sub

    End Class

    ''' <summary>
    ''' The tester keeps the given bus and tests that bus's units.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal b As Bus) As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(b)
    End Function

#End Region ' Test UPS

#End Region ' Subform Setup

End Class
