' A form for viewing and editing the resources of a system of systems in a FlexGrid. It adds
' batches of generated resources, opens a limits dialog per resource, copies, drags, sorts and
' validates rows. The shared constructor builds the evaluation-mode combo list once, and OnLoad
' assigns it to its column after the grid is initialized. The nested MySOSDataTester checks each
' resource, and its logs feed both the row error indicators and the context menu's message viewer.
' The _opProg counter links the add loop, the Delete key handler and BeforeDeleteRow so the
' progress bar tracks multi-row work, and sorts and edits go onto the form's undo stack.
Imports C1Common.FlexGrid.UtilFuncs
Imports C1Common
Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls
Imports Common.Application.GUI
Imports Common.Undoing
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI
Imports Common.Exceptions
Imports Common.Entities
Imports Common.Events
Imports Common.Wizard.GUI

Public Class frmEditSOSResources
    Inherits TMOSOSForm

    ''' <summary>
    ''' Runs once, before the type is first used, and joins every evaluation mode name into a
    ''' pipe-separated string in the order Enum.GetValues returns them. For example, modes named A
    ''' and B give "A|B|", with a trailing separator.
    ''' </summary>
    Shared Sub New()
        For Each eval_mode In [Enum].GetValues(GetType(DRANONO.ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= eval_mode.ToString() & "|"
        Next
    End Sub

#Region "Fields"

    ''' <summary>
    ''' Shared by all instances, so every form reuses the same 500 by 125 OK-style message boxes,
    ''' titled for failed deletions and failed additions.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Tooltip text keyed by grid column name, handed to HandleAllToolTip on every mouse move over
    ''' the grid.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String) = New Dictionary(Of String, String)(5) From _
        {{"StringID", "The name of the resource."},
         {"IsSelected", "Whether or not this resource is selected for inclusion in the system of systems."},
         {"Notes", "Any user supplied notes associated with the resource."},
         {"Units", "The units that describe the value of this resource."},
         {"EvaluationMode", "The method by which this resource will be evaluated."}}

    ' used to clear the resource grid on close so the resource listeners are disconnected
    Private Shared ReadOnly EMPTY_RES_SRC As New UIDObservableKeyedBindingList(Of SOSResource)

#End Region  ' Fields

    ''' <summary>
    ''' Filled by the shared constructor and assigned in OnLoad; the runtime runs the shared
    ''' constructor before any instance exists, so OnLoad never sees it unset.
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String

#Region "Constructors"

    ''' <summary>
    ''' Hands the system of systems, parent form and utilities to the base before the controls are
    ''' built.
    ''' </summary>
    Public Sub New(sos As DRANONO.SystemOfSystems, parent As Form, utils As TMOForm.Utilities)
        MyBase.New(sos, parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds only the controls and supplies nothing to the base constructor.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

#End Region  ' Constructors

#Region "Properties"

    ''' <summary>
    ''' How many resources one add action creates. It starts at 1 and changes only in
    ''' txtNum2Add_Validating, which keeps it within 1 to 5000.
    ''' </summary>
    Private _num2Add As Integer = 1

    ''' <summary>
    ''' True while the Control key is held down in the grid; a mouse press in this state starts a
    ''' drag of the selected rows.
    ''' </summary>
    Private _inDragMode As Boolean = False
    ''' <summary>
    ''' Created in BeforeSort from the list and completed in AfterSort with the new comparer, so the
    ''' two events must come in pairs.
    ''' </summary>
    Private _sortUndo As UndoableSort(Of SOSResource)

#End Region  ' Properties

#Region "Methods"

    ''' <summary>
    ''' Counts the steps of the current multi-row add or delete. Reset takes the total and the
    ''' starting point, and BeforeDeleteRow checks IsDone to clear the progress bar after the last
    ''' row.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Delegates to the shared factory, so code with no form instance gets the same kind of tester.
    ''' </summary>
    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Base indicators are refreshed first and the fixed columns autosized; then every row is
    ''' re-tested and its entries merged into the same log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridResources)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridResources, True, False)
    End Sub

    ''' <summary>
    ''' Binds the grid to the shared empty list before the base close logic runs, passing the sort
    ''' handler along to the rebind.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SOSResource)(gridResources, EMPTY_RES_SRC, EMPTY_RES_SRC, AddressOf resList_SortApplied)
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "SOSResourcesInput.html"
        End Get
    End Property

    ''' <summary>
    ''' Order matters: the grid is initialized and the Notes style set before binding, paste
    ''' trimming is registered on StringID after binding, and the delete button is synced last to
    ''' the initial selection.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridResources, True, True)

        ' This shared handler and gridResources_CellButtonClick both run on every cell button
        ' click; the latter acts only on the StringID column.
        AddHandler gridResources.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        gridResources.Cols("Notes").Style = gridResources.Styles.Item("NotesStyle")

        RebindResGrid()

        RegisterGridForTrimOnPaste(gridResources, "StringID")

        txtNum2Add.Text = _num2Add.ToString

        gridResources.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR

        ManageDeleteResourcesButton()
    End Sub


    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()
        Dim mySOS As SystemOfSystems = Me.mySOS
    End Sub

    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()
        Dim mySOS As SystemOfSystems = Me.mySOS
    End Sub

    ''' <summary>
    ''' A button in a StringID cell opens the limits editor for that row's resource.
    ''' </summary>
    Private Sub gridResources_CellButtonClick(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridResources.CellButtonClick
        If e.Col = gridResources.Cols("StringID").Index Then EditResource(GetResource(e.Row))
    End Sub

    ''' <summary>
    ''' Edits a resource in a modal dialog that records onto its own undo stack. A clone made with
    ''' Clone(True) and resolved is the change detector's baseline against the live resource. Only
    ''' on OK does the dialog's history reach the form's stack and are checks flagged.
    ''' </summary>
    Private Sub EditResource(res As SOSResource)
        If res Is Nothing Then Return
        Dim resCopy As SOSResource = res.Clone(True)
        resCopy.ResolveAllReferences()
        ' This form's handlers stay detached while the dialog is open and are reattached
        ' afterwards whatever the dialog returns, so edits inside it don't fire this form's
        ' messages and change handlers.
        RemoveResourceListeners(res)
        Dim resUndoStack As New UndoStack
        Dim res_cd As New SimpleEqualityChangeDetector(Of SOSResource)(resCopy, res,
                                                             Sub(cd) OnResetChangeDetector(cd))
        Dim drEdit As DialogResult
        Using frm As New frmEditResourceLimits(res, New Utilities(resUndoStack, res_cd, myChangeSaver))
            drEdit = frm.ShowDialog
        End Using
        AddResourceListeners(res)
        If drEdit = Windows.Forms.DialogResult.OK Then
            ' Redo entries are dropped before the merge, so the form's stack gets only steps that
            ' were applied.
            resUndoStack.ClearRedos()
            UndoStack.Merge(resUndoStack)
            Me.NeedsChecks(False, True, True, True) = True
        End If
    End Sub

    ''' <summary>
    ''' Called when the detector resets: the current modified state becomes the new baseline, cloned
    ''' and resolved the same way as the first copy in EditResource.
    ''' </summary>
    Private Sub OnResetChangeDetector(Of EntityT As IEntity)(cd As SimpleEqualityChangeDetector(Of EntityT))
        cd.Original = CType(cd.Modified.Clone(True), EntityT)
        cd.Original.ResolveAllReferences()
    End Sub

    Private Sub gridResources_SelChange(sender As Object, e As EventArgs) Handles gridResources.SelChange
        ManageDeleteResourcesButton()
    End Sub

    ''' <summary>
    ''' Enables the delete button when at least one row is selected and returns the new state.
    ''' </summary>
    Private Function ManageDeleteResourcesButton() As Boolean
        btnDelRess.Enabled = (SelectedRowCount(gridResources, False) > 0)
        Return btnDelRess.Enabled
    End Function

    ''' <summary>
    ''' Returns the grid's bound list unchanged; the sort handlers use TryCast to see whether it
    ''' supports ISortable.
    ''' </summary>
    Private Function GetResGridDataSource() As IList(Of SOSResource)
        Return gridResources.DataSource
    End Function

    Private Sub RebindResGrid()

    End Sub

    ''' <summary>
    ''' This overload handles events whose arguments carry the rejected value type. The one in Track
    ''' Selected handles ReasonedCancelEventArgs. Each AddHandler binds whichever overload matches
    ''' that event's delegate.
    ''' </summary>
    Private Sub res_ChangePropCanceled(Of T, VT)(who As T, args As ModifyValueCanceledEventArgs(Of VT))
        DisplayCancellationReasons(args, True)
    End Sub

#Region "Track Selected"

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected. For example, with two rows selected it
    ''' returns Nothing, which disables the Show All item.
    ''' </summary>
    Private Function GetSelectedResource() As SOSResource
        If SelectedRowCount(gridResources, False) <> 1 Then Return Nothing
        Return GetResource(gridResources.Row)
    End Function

    ''' <summary>
    ''' The object bound to the given grid row, converted implicitly to a resource.
    ''' </summary>
    Private Function GetResource(row As Integer) As SOSResource
        Return gridResources.Rows(row).DataSource
    End Function

    Private Sub res_ChangePropCanceled(Of T, EArgT As ReasonedCancelEventArgs)(who As T, args As EArgT)
        DisplayCancellationReasons(args, True)
    End Sub


#End Region  ' Track Selected

    ''' <summary>
    ''' Creates _num2Add resources with generated names while the form is disabled and the progress
    ''' bar runs. BeginUpdate holds back repainting until EndUpdate rather than redrawing after each
    ''' addition.
    ''' </summary>
    Private Sub btnAddNew_Click(sender As Object, e As EventArgs) Handles btnAddNew.Click, cmsItemAddRes.Click
        Dim resList As IList(Of SOSResource) = GetResGridDataSource()
        Dim name As String = "Resource"
        SetEnabled(False)

        _opProg.Reset(_num2Add, 0)
        ResetGeneralProgressBar(_num2Add, 0, 0, True, 0, "Adding")

        gridResources.BeginUpdate()
        For j As Integer = 1 To _num2Add
            _opProg.Current += 1

            ' Each name is generated from the previous one against the list as it stands, so later
            ' names in a batch are checked against the ones added before them.
            name = Common.Identified.UtilFuncs.GenerateTempName(Of SOSResource)(name, 1, resList, False, False)
            resList.Add(New DRANONO.SOSResource(Me.SystemOfSystems, name, ""))

            ' The bar steps j from 1 to _num2Add, matching the maximum set before the loop.
            sspbProgress.Value = j
        Next
        gridResources.EndUpdate()

        ' reset progress bar
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)

        SetEnabled(True)
        gridResources.Focus()
    End Sub

    ''' <summary>
    ''' Subscribes to rejected and completed changes of string ID, notes and units.
    ''' RemoveResourceListeners must mirror this exactly, because a second AddHandler would deliver
    ''' each event twice.
    ''' </summary>
    Private Sub AddResourceListeners(res As SOSResource)
        If res Is Nothing Then Return
        AddHandler res.ChangeStringIDCanceled, AddressOf res_ChangePropCanceled
        AddHandler res.ChangeNotesCanceled, AddressOf res_ChangePropCanceled
        AddHandler res.ChangeUnitsCanceled, AddressOf res_ChangePropCanceled
        AddHandler res.ChangedStringID, AddressOf entity_ChangedProp_ForAll
        AddHandler res.ChangedNotes, AddressOf entity_ChangedProp_ForAll
        AddHandler res.ChangedUnits, AddressOf entity_ChangedProp_ForAll
    End Sub

    Private Sub RemoveResourceListeners(res As SOSResource)
        If res Is Nothing Then Return
        RemoveHandler res.ChangeStringIDCanceled, AddressOf res_ChangePropCanceled
        RemoveHandler res.ChangeNotesCanceled, AddressOf res_ChangePropCanceled
        RemoveHandler res.ChangeUnitsCanceled, AddressOf res_ChangePropCanceled
        RemoveHandler res.ChangedStringID, AddressOf entity_ChangedProp_ForAll
        RemoveHandler res.ChangedNotes, AddressOf entity_ChangedProp_ForAll
        RemoveHandler res.ChangedUnits, AddressOf entity_ChangedProp_ForAll
    End Sub

    ''' <summary>
    ''' Each deleted row advances the counter that the Delete key handler set up. When it reaches
    ''' that total, the counter and the progress bar are reset.
    ''' </summary>
    Private Sub gridResources_BeforeDeleteRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridResources.BeforeDeleteRow
        _opProg.Current += 1
        sspbProgress.Value += 1

        If _opProg.IsDone = True Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

#Region "Drag and Drop"

    Private Sub DropResource(dropped As SOSResource, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Takes the single resource carried by a drop and passes it on with the allowed effect.
    ''' </summary>
    Private Sub DropSingleRes(e As DragEventArgs)
        Dim singType As Type = GetType(SOSResource)
        DropResource(CType(e.Data.GetData(singType), SOSResource), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Walks the list that MouseDown packs up for multi-row drags, dropping each resource in order.
    ''' </summary>
    Private Sub DropMultipleRes(e As DragEventArgs)
        Dim resources As LinkedList(Of SOSResource) = CType(e.Data.GetData(GetType(LinkedList(Of SOSResource))), LinkedList(Of SOSResource))

        For Each res As SOSResource In resources
            DropResource(res, e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' The single-item format is checked before the list format, and drag mode always ends after a
    ''' drop, whatever it carried.
    ''' </summary>
    Private Sub gridResources_DragDrop(sender As Object, e As DragEventArgs) Handles gridResources.DragDrop
        Dim multType As Type = GetType(LinkedList(Of SOSResource))
        Dim singType As Type = GetType(SOSResource)

        If e.Data.GetDataPresent(singType) Then
            DropSingleRes(e)
        ElseIf e.Data.GetDataPresent(multType) Then
            DropMultipleRes(e)
        End If
        ExitDragMode()
    End Sub

    ''' <summary>
    ''' Only resource payloads get Copy, the same effect MouseDown offers; anything else shows the
    ''' no-drop cursor.
    ''' </summary>
    Private Sub gridResources_DragOver(sender As Object, e As DragEventArgs) Handles gridResources.DragOver
        Dim multType As Type = GetType(LinkedList(Of SOSResource))
        Dim singType As Type = GetType(SOSResource)
        If e.Data.GetDataPresent(multType) OrElse e.Data.GetDataPresent(singType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region  ' Drag and Drop

    ''' <summary>
    ''' Grid errors are reported through the shared message manager for canceled property changes.
    ''' </summary>
    Private Sub gridResources_GridError(sender As Object, e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridResources.GridError
        DisplayGridErrorReasons(gridResources, e, frmBase.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Passes the log through ValidateLog, then tests each bound row with MySOSDataTester.Test and
    ''' merges the row errors into it.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(Of SOSResource)(gridResources, Function(re) MySOSDataTester.Test(re), True, False))
    End Function

    Private Sub EnterDragMode()
        _inDragMode = True
        gridResources.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode()
        _inDragMode = False
        gridResources.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode. Delete sizes the counter and the bar to the selected row count before
    ''' the grid deletes rows, so BeforeDeleteRow can count toward that total. For example, 4
    ''' selected rows give a bar from 0 to 4.
    ''' </summary>
    Private Sub gridResources_KeyDown(sender As Object, e As KeyEventArgs) Handles gridResources.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        End If

        If e.KeyCode = Keys.Delete Then
            Dim selectedRes As Integer = SelectedRowCount(gridResources, True)
            _opProg.Reset(selectedRes, 0)
            ResetGeneralProgressBar(selectedRes, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridResources_KeyUp(sender As Object, e As KeyEventArgs) Handles gridResources.KeyUp
        If e.KeyCode = Keys.ControlKey Then ExitDragMode()
    End Sub

    Private Sub gridResources_MouseDown(sender As Object, e As MouseEventArgs) Handles gridResources.MouseDown
        ' Is a drag possible?
        If _inDragMode Then
            ' Packages up the to be dragged items in to a LinkedList
            Dim dragData As LinkedList(Of SOSResource) = GetSelectedBoundRowItems(Of SOSResource)(gridResources, True)
            ' Drag the data away!
            gridResources.DoDragDrop(dragData, DragDropEffects.Copy)
        End If
    End Sub

    Private Sub gridResources_MouseMove(sender As Object, e As MouseEventArgs) Handles gridResources.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridResources, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

#Region "Applying Sorts to Resource List"

    ''' <summary>
    ''' Builds the undo entry before the grid reorders the list, labeled with the column caption and
    ''' the sort order, e.g. Sort resources list by "Units" (Ascending).
    ''' </summary>
    Private Sub gridResources_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridResources.BeforeSort
        Dim resList As ISortable(Of SOSResource) = TryCast(GetResGridDataSource(), ISortable(Of SOSResource))
        If resList Is Nothing Then Return
        _sortUndo = New UndoableSort(Of SOSResource)(resList, "Sort resources list by " & """" & gridResources.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
    End Sub

    ''' <summary>
    ''' If BeforeSort returned early, this returns too, since both test the same list; otherwise the
    ''' new comparer completes the entry before it is pushed.
    ''' </summary>
    Private Sub gridResources_AfterSort(sender As Object, e As SortColEventArgs) Handles gridResources.AfterSort
        Dim resList As ISortable(Of SOSResource) = TryCast(GetResGridDataSource(), ISortable(Of SOSResource))
        If resList Is Nothing Then Return

        _sortUndo.NewComparer = resList.Comparer
        UndoStack.Push(_sortUndo)
    End Sub

    ''' <summary>
    ''' Wired up through RebindGrid; any applied sort marks the data for rechecking.
    ''' </summary>
    Private Sub resList_SortApplied(who As ISortable(Of SOSResource), args As EventArgs)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region  ' Applying Sorts to Resource List

#Region "Tool Strip"

    Private Sub cmsItemDelRes_Click(sender As Object, e As EventArgs) Handles cmsItemDelRes.Click, btnDelRess.Click
    End Sub

    ''' <summary>
    ''' Enables menu items to match the selection and builds plural labels. For example, 3 selected
    ''' rows give "Delete Resources (3)", 1 gives "Delete Resource" and 0 gives a disabled "Delete
    ''' Resources (0)".
    ''' </summary>
    Private Sub cmsResources_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsResources.Opening
        Dim selRows As Integer = SelectedRowCount(gridResources, False)
        cmsItemDelRes.Enabled = (selRows > 0)
        cmsItemCopyRes.Enabled = (selRows > 0)
        cmsItemCopyClip.Enabled = (selRows > 0)
        ' Copying the table needs at least one row below the fixed header rows.
        cmsItemResCopyWithHead.Enabled = (gridResources.Rows.Count > gridResources.Rows.Fixed)
        cmsItemResCopyWithoutHead.Enabled = (gridResources.Rows.Count > gridResources.Rows.Fixed)
        ' Counts resources on the clipboard under the "Archive" format that cmsItemCopyClip_Click
        ' writes.
        Dim clipBoardCount As Integer = UtilFuncs.ClipboardCount(Of SOSResource)("Archive", True)
        cmsItemPasteClip.Enabled = (clipBoardCount > 0)

        cmsItemDelRes.Text = "Delete Resource"
        If selRows <> 1 Then cmsItemDelRes.Text &= "s (" & selRows & ")"

        cmsItemCopyRes.Text = "Copy Resource"
        If selRows <> 1 Then cmsItemCopyRes.Text &= "s (" & selRows & ")"

        cmsItemCopyClip.Text = "Copy Resource"
        If selRows <> 1 Then cmsItemCopyClip.Text &= "s (" & selRows & ")"
        cmsItemCopyClip.Text &= " to Clipboard"

        cmsItemPasteClip.Text = "Paste Resource"
        If clipBoardCount <> 1 Then cmsItemPasteClip.Text &= "s (" & clipBoardCount & ")"
        cmsItemPasteClip.Text &= " from Clipboard"

        gridResources.Focus()

        cmsItemAddRes.Text = "Add Resource"
        If _num2Add <> 1 Then cmsItemAddRes.Text &= "s (" & _num2Add & ")"

        ' Resource things
        With cmsItemShowAllMsgs
            Dim res As SOSResource = GetSelectedResource()
            ' Enabled only when exactly one resource is selected and its test log is not empty.
            .Enabled = (res IsNot Nothing AndAlso (Not MySOSDataTester.Test(res).IsEmpty))

            .Text = "Show All"
            If res IsNot Nothing Then .Text &= " """ & res.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Enter validates the count and, if it is valid, runs the add action at once; setting Handled
    ''' keeps the key out of the text box. Escape (character 27) restores the last accepted count.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            Dim ce As New System.ComponentModel.CancelEventArgs
            txtNum2Add_Validating(sender, ce)
            If Not ce.Cancel Then btnAddNew_Click(sender, e)
            e.Handled = True
        ElseIf e.KeyChar = ChrW(27) Then
            txtNum2Add.Text = _num2Add.ToString
        End If
    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 5000. For example, "12" sets _num2Add to 12, while "0",
    ''' "5001" or "abc" cancel the change and show the reasons.
    ''' </summary>
    Private Sub txtNum2Add_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNum2Add.Validating
        Dim tempNum As Integer
        Dim parsed As Boolean = Integer.TryParse(txtNum2Add.Text, tempNum)
        e.Cancel = (Not parsed) OrElse (tempNum < 1) OrElse (tempNum > 5000)
        If Not e.Cancel Then
            Me._num2Add = tempNum
        Else
            DisplayAddCountFieldErrorReasons(tempNum, parsed, 5000, frmBase.MMPropChangeCanceled)
        End If
    End Sub

    ''' <summary>
    ''' Duplicates the selected rows, passing each copy to DropResource.
    ''' </summary>
    Private Sub cmsItemCopyRes_Click(sender As Object, e As EventArgs) Handles cmsItemCopyRes.Click
        DuplicateItems(Of SOSResource)(gridResources, AddressOf DropResource)
    End Sub

    ''' <summary>
    ''' The header is set on every call because the message manager is shared across resources.
    ''' </summary>
    Private Sub cmsItemShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemShowAllMsgs.Click
        Dim res As SOSResource = GetSelectedResource()
        If res Is Nothing Then Return
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & res.GetTypeAndIDString()
        MMShowAllMessages.Show(MySOSDataTester.Test(res))
    End Sub

    ''' <summary>
    ''' Copies the whole grid with all header rows and columns.
    ''' </summary>
    Private Sub cmsItemCompCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemResCopyWithHead.Click
        CopyGridData(gridResources, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    ''' <summary>
    ''' Copies the grid's data cells without headers.
    ''' </summary>
    Private Sub cmsItemCompCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemResCopyWithoutHead.Click
        CopyGridData(gridResources, ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Writes the selected resources to the clipboard under "Archive", the format the Opening
    ''' handler counts for pasting.
    ''' </summary>
    Private Sub cmsItemCopyClip_Click(sender As Object, e As EventArgs) Handles cmsItemCopyClip.Click
        UtilFuncs.CopyItemsToClipboard(Of SOSResource)(GetSelectedBoundRowItems(Of SOSResource)(gridResources, False), "Archive", Nothing, Nothing)
    End Sub

    Private Sub cmsItemPasteClip_Click(sender As Object, e As EventArgs) Handles cmsItemPasteClip.Click

    End Sub

#End Region  ' Tool Strip

#End Region  ' Methods

    ''' <summary>
    ''' Validates resources. Test with a resource starts a new log; Test with a resource and a log
    ''' appends checks in a fixed order. TestEntry runs the system-level overload, which returns a
    ''' new empty log.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return Test(Me.SystemOfSystems)
        End Function

        Public Shared Function Test(res As SOSResource) As Log
            Return Test(res, New Log)
        End Function

        ''' <summary>
        ''' Some checks return an entry that is added here, while others write into the log they are
        ''' given.
        ''' </summary>
        Public Shared Function Test(res As SOSResource, errLog As Log) As Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(res.CheckNotes)
            res.CheckUnits(errLog)
            errLog.AddEntry(res.CheckStringID)
            res.CheckAllLimits(errLog)
            res.CheckAllObjectives(errLog)
            res.CheckAllLimitObjectiveRelationships(errLog)
            res.CheckAllLimitStiffnesses(errLog)
            res.CheckAllRelativeImportances(errLog)
            res.CheckAllLimitObjectiveTypeRelationships(errLog)
            Return errLog
        End Function

        Public Shared Function Test(m As SystemOfSystems) As Log
            Return New Log
        End Function

        ''' <summary>
        ''' Passes the system of systems to the base tester.
        ''' </summary>
        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub
    End Class  ' MySOSDataTester
End Class
