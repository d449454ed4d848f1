' Edits a model's list of ModelResource entries in a FlexGrid, with adding in batches, sorting
' that can be undone, copying by drag and drop or clipboard, row validation, and a dialog for
' editing one resource's limits. The Model setter and OnFormClosed first bind the grid to a shared
' empty list, so the grid lets go of the current list before the model changes or the form goes
' away. UpdateAllErrorIndicators merges the base checks with a per-row check done by the nested
' tester. One CountProgressStore, _opProg, serves both adding and deleting: it is reset to the
' expected count before the work, advanced once per row, and reset to zero at the end. Holding
' Control puts the grid in drag mode, so the next mouse press starts a copy drag of the selected
' rows.
Imports DRANONO
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Wizard.GUI
Imports Common.GUI.Util.GraphicalMessageManager

Partial Public Class frmEditModelResources
    Inherits TMOModelForm

    ''' <summary>
    ''' Shared message managers with an OK button and a 500 by 125 size, one titled for failed
    ''' deletion and one for failed addition; all instances of the form use the same two.
    ''' </summary>
    Protected ReadOnly Shared MMRemoveFailed As New LogMessageManager(Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected ReadOnly Shared MMAddFailed As New LogMessageManager(Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Tooltip text keyed by grid column name, filled once in the shared constructor and handed to
    ''' HandleAllToolTip on each mouse move.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Default number of resources one Add creates; _num2Add is later replaced only by
    ''' txtNum2Add_Validating, which accepts 1 to 5000.
    ''' </summary>
    Private Const DEF_NUM2ADD As Integer = 1
    Private _num2Add As Integer = DEF_NUM2ADD

    ''' <summary>
    ''' One empty list shared by every instance, used as a placeholder data source so the grid is
    ''' detached from a model's list before that model is replaced or the form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_RES_SRC As New UIDObservableKeyedBindingList(Of ModelResource)
    ''' <summary>
    ''' Pipe-separated names of the evaluation modes, built once and set as the combo list of the
    ''' EvaluationMode column.
    ''' </summary>
    Private Shared EVAL_MODE_COMBO_STR As String



#Region "Construction/Destruction"

    ''' <summary>
    ''' Runs once before the class is first used, so both tables exist before any form's OnLoad
    ''' reads them.
    ''' </summary>
    Shared Sub New()

        Dim ttips As New Dictionary(Of String, String)(5)
        ttips.Add("StringID", "The name of the resource.")
        ttips.Add("IsSelected", "Whether or not this resource is selected for inclusion in the model.")
        ttips.Add("Notes", "Any user supplied notes associated with the resource.")
        ttips.Add("Units", "The units that describe the value of this resource.")
        ttips.Add("EvaluationMode", "The method by which this resource will be evaluated.")
        PROP_DESCS = ttips

        ' Every name gets a trailing "|", so two values A and B give "A|B|"; the string starts as
        ' Nothing, which &= treats as empty.
        For Each eMode As Object In System.Enum.GetValues(GetType(ResponseFunction.EvaluationModeEnum))
            EVAL_MODE_COMBO_STR &= eMode.ToString() & "|"
        Next

    End Sub

    ''' <summary>
    ''' Builds the controls without passing a model, parent or utilities to the base.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The base gets the model, parent and utilities before InitializeComponent creates the
    ''' controls.
    ''' </summary>
    Public Sub New(model As Model, parent As Form, utils As Utilities)
        MyBase.New(model, parent, utils)
        InitializeComponent()
    End Sub

#End Region

#Region "Describer Class"

    ''' <summary>
    ''' Validation for this page: TestEntry checks that the whole model has response functions,
    ''' while the shared Test overloads check one resource and back the row error icons and both
    ''' Show All menu states.
    ''' </summary>
    Private Class MyModelDataTester

        Inherits ModelDataTester

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' Model here is the tester's own base property, set from the model given to its
            ' constructor.
            Return Test(Model)
        End Function

        Public Shared Function Test(res As ModelResource) As Log
            Return Test(res, New Log)
        End Function

        ''' <summary>
        ''' Adds notes, string ID and response data findings in that order to the given log and
        ''' returns that same log, so callers can collect results for many resources in one log.
        ''' </summary>
        Public Shared Function Test(res As ModelResource, errLog As Log) As Log
            ValidateLog(errLog)

            errLog.AddEntry(res.CheckNotes)
            errLog.AddEntry(res.CheckStringID)
            res.CheckAllResponseData(errLog)

            Return errLog
        End Function

        Public Shared Function Test(m As Model) As Log
            Return m.CheckHasResponseFunctions()
        End Function

        Public Sub New(m As Model)
            MyBase.New(m)
        End Sub

    End Class

    ''' <summary>
    ''' Hands off to the shared factory, so code without a form instance gets the same tester.
    ''' </summary>
    Public Overrides Function GetModelDataTester(m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

    Public Shared Function CreateModelDataTester(m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

#End Region

#Region "Model I/O and SoftChangeMaker Interface"

    Public Overrides Property Model As Model
        Get
            Return MyBase.Model
        End Get
        Set(value As Model)

            ' Binding to the shared empty list first detaches the grid from the old model's
            ' resources before the base swaps models; resList_SortApplied is the handler passed
            ' along for sort notifications.
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridResources, EMPTY_RES_SRC, EMPTY_RES_SRC, _
                                                   AddressOf resList_SortApplied)

            MyBase.Model = value
            ' Runs only after the base holds the new model; the delete button is refreshed
            ' afterwards because the old selection no longer applies.
            RebindResGrid()

            ManageDeleteResourcesButton()
        End Set
    End Property

#End Region

#Region "Event Handling"

    ''' <summary>
    ''' The base indicators go first, fixed columns are resized, and the per-row results are merged
    ''' into the same log that is returned.
    ''' </summary>
    Protected Overloads Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        AutosizeFixedColumns(gridResources)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Clears the grid's row errors as well, so no stale row icons remain after the base
        ' indicators are cleared.
        ClearRowErrors(gridResources, True, False)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)

        ' The base load runs before the grid is set up.
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridResources, True, True)
        '2010.10.06; handle notes editing
        AddHandler gridResources.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        ' The Notes column uses the NotesStyle style, which pairs with the notes button handler
        ' added above.
        gridResources.Cols("Notes").Style = gridResources.Styles("NotesStyle")

        gridResources.Cols("EvaluationMode").ComboList = EVAL_MODE_COMBO_STR

        RebindResGrid()

        ' StringID is registered for trimming when text is pasted into the grid.
        RegisterGridForTrimOnPaste(gridResources, "StringID")

        ' Shows the current add count, which is the default of 1 on a new form.
        txtNum2Add.Text = _num2Add.ToString()

        ManageDeleteResourcesButton()
    End Sub

    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)

        ' Detaches the grid from the model's list before the base finishes closing.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridResources, EMPTY_RES_SRC, EMPTY_RES_SRC, _
                                               AddressOf resList_SortApplied)

        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ModelResourcesInput.html"
        End Get
    End Property

#End Region

#Region "Model Listener Setup and Clean Up"

    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()

        Dim tmpMod As Model = myModel

    End Sub

    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()

        Dim tmpMod As Model = myModel

    End Sub

#End Region

#Region "Control Events"

    ''' <summary>
    ''' A button in the StringID cell opens the limits editor for that row; Notes buttons go to the
    ''' shared notes handler added in OnLoad, which is registered for the same event.
    ''' </summary>
    Private Sub gridResources_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridResources.CellButtonClick

        If e.Col = gridResources.Cols("StringID").Index Then
            EditResource(GetResource(e.Row))
        End If

    End Sub

    ''' <summary>
    ''' A resolved clone is the baseline against which the change detector compares the live
    ''' resource. The form's value listeners are removed while the dialog edits, and put back after
    ''' it closes whatever the result. Edits go on a private UndoStack; only on OK are its redos
    ''' cleared and the stack merged into the form's stack, making the edits undoable here.
    ''' </summary>
    Private Sub EditResource(res As ModelResource)
        If Not res Is Nothing Then

            Dim cloneRes As ModelResource = res.Clone(True)
            cloneRes.ResolveAllReferences()

            RemoveResourceListeners(res)

            Dim theStack As New UndoStack
            Dim resCD As New SimpleEqualityChangeDetector(Of ModelResource)(cloneRes, res, _
                    AddressOf OnResetChangeDetector)

            Using dlg As New frmEditResourceLimits(res, New Utilities(theStack, resCD, myChangeSaver))
                Select Case dlg.ShowDialog
                    Case Windows.Forms.DialogResult.OK
                        theStack.ClearRedos()
                        UndoStack.Merge(theStack)
                End Select
                AddResourceListeners(res)
            End Using

            ' Checks are flagged after the dialog closes, whether it was confirmed or not.
            Me.NeedsChecks(False, True, True, True) = True
        End If
    End Sub

    ''' <summary>
    ''' On reset, a fresh resolved clone of the current state becomes the baseline, so later
    ''' comparisons start from the present values.
    ''' </summary>
    Private Sub OnResetChangeDetector(Of EntityT As IEntity)(cd As SimpleEqualityChangeDetector(Of EntityT))
        cd.Original = cd.Modified.Clone(True)
        cd.Original.ResolveAllReferences()
    End Sub

    Private Sub gridResources_SelChange(sender As Object, e As EventArgs) Handles gridResources.SelChange
        ManageDeleteResourcesButton()
    End Sub

    Private Function ManageDeleteResourcesButton() As Boolean
        ' Enabled only when at least one row is selected; the new state is also returned.
        btnDelRess.Enabled = SelectedRowCount(gridResources, False) > 0
        Return btnDelRess.Enabled
    End Function

    Private Function GetResGridDataSource() As IList(Of ModelResource)
        ' The grid's data source is the resource list, so adding to it adds grid rows.
        Return gridResources.DataSource
    End Function

    Private Sub RebindResGrid()

    End Sub

#Region "Model/Resource Event Handlers"

    ''' <summary>
    ''' This overload and the one below it both send a canceled property change to
    ''' DisplayCancellationReasons; one takes typed value arguments, the other reasoned cancel
    ''' arguments.
    ''' </summary>
    Private Sub res_ChangePropCanceled(Of T, VT)(who As T, args As ModifyValueCanceledEventArgs(Of VT))
        DisplayCancellationReasons(args, True)
    End Sub

    Private Function GetSelectedResource() As ModelResource
        Dim selRowCount As Integer = SelectedRowCount(gridResources, False)
        ' Only an exact single selection yields a resource; zero or several rows give Nothing,
        ' which disables Show All in the context menu.
        If selRowCount <> 1 Then Return Nothing Else Return GetResource(gridResources.Row)
    End Function

    Private Function GetResource(row As Int32) As ModelResource
        ' Returns the item bound to the row, so the index must point at a data row.
        Return gridResources.Rows(row).DataSource
    End Function

    Private Sub res_ChangePropCanceled(Of T, EArgT As ReasonedCancelEventArgs)(who As T, args As EArgT)
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub btnAddNew_Click(sender As System.Object, e As System.EventArgs) Handles btnAddNew.Click, cmsItemAddRes.Click

        Dim resGridList As IList(Of ModelResource) = GetResGridDataSource()

        Dim resName As String = "Resource"

        ' Controls stay disabled for the whole batch so no other edit can run while rows are being
        ' added.
        SetEnabled(False)

        _opProg.Reset(_num2Add, 0)
        ResetGeneralProgressBar(_num2Add, 0, 0, True, 0, "Adding")

        ' BeginUpdate holds off repainting until all rows are in, instead of once per add.
        gridResources.BeginUpdate()
        For i As Integer = 1 To _num2Add
            _opProg.Current += 1
            ' Each name is made from the last one generated and checked against the list, so every
            ' new resource gets a name not already in use.
            resName = Common.Identified.UtilFuncs.GenerateTempName(resName, 1, resGridList, False, False)
            resGridList.Add(New ModelResource(Model, resName, ""))
            ' The bar follows the loop counter; after the third of five adds it shows 3.
            sspbProgress.Value = i
        Next

        gridResources.EndUpdate()
        ' The bar and the store are reset to zero once the batch is done.
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)

        SetEnabled(True)
        gridResources.Focus()
    End Sub

#Region "Resource Listener Registration"

    ''' <summary>
    ''' Listens to StringID, Notes, Units and IsSelected; EvaluationMode is not among them.
    ''' </summary>
    Private Sub AddResourceListeners(res As ModelResource)

        If Not res Is Nothing Then

            Me.AddAllValueChangeEvents(res, "StringID", "Notes", "Units", "IsSelected")

        End If
    End Sub

    Private Sub RemoveResourceListeners(res As ModelResource)

        If Not res Is Nothing Then

            Me.RemoveAllValueChangeEvents(res, "StringID", "Notes", "Units", "IsSelected")

        End If
    End Sub


#End Region

    Private Sub gridResources_BeforeDeleteRow(sender As Object, e As RowColEventArgs) Handles gridResources.BeforeDeleteRow
        ' Counts each deleted row against the total set in gridResources_KeyDown; pressing Delete
        ' with 3 rows selected resets the store to 3, and the third call finds it done and clears
        ' the bar.
        _opProg.Current += 1
        sspbProgress.Value += 1
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If

    End Sub

    Private Sub DropResource(dropped As ModelResource, effect As DragDropEffects)

    End Sub

    Private Sub DropSingleRes(e As DragEventArgs)

        Dim dataType As System.Type = GetType(ModelResource)

        ' Fetches the single resource from the drag data and passes it on with the allowed
        ' effects.
        Dim data As ModelResource = e.Data.GetData(dataType)
        DropResource(data, e.AllowedEffect)
    End Sub

    Private Sub DropMultipleRes(e As DragEventArgs)

        Dim data As LinkedList(Of ModelResource) = e.Data.GetData(GetType(LinkedList(Of ModelResource)))

        ' Each resource in the dragged list is dropped in list order.
        For Each resource As ModelResource In data
            DropResource(resource, e.AllowedEffect)
        Next

    End Sub

    Private Sub gridResources_DragDrop(sender As Object, e As DragEventArgs) Handles gridResources.DragDrop

        Dim resListType As System.Type = GetType(LinkedList(Of ModelResource))
        Dim resType As System.Type = GetType(ModelResource)

        ' A single resource is checked first, then a list; drag mode ends after any drop, so
        ' Control has to be pressed again for the next drag.
        If e.Data.GetDataPresent(resType) Then
            DropSingleRes(e)
        ElseIf e.Data.GetDataPresent(resListType) Then
            DropMultipleRes(e)
        End If
        ExitDragMode()
    End Sub

    Private Sub gridResources_DragOver(sender As Object, e As DragEventArgs) Handles gridResources.DragOver

        Dim resListType As System.Type = GetType(LinkedList(Of ModelResource))
        Dim resType As System.Type = GetType(ModelResource)

        ' Either format is accepted as a copy; any other data is refused.
        If e.Data.GetDataPresent(resListType) OrElse e.Data.GetDataPresent(resType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub gridResources_GridError(sender As Object, e As GridErrorEventArgs) Handles gridResources.GridError
        ' Grid errors are shown through MMPropChangeCanceled.
        DisplayGridErrorReasons(gridResources, e, MMPropChangeCanceled)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Each bound row gets its icon from the tester's single-resource check, and the combined
        ' result is merged into the caller's log.
        errLog.Merge( _
            UpdateRowErrors(Of ModelResource)(gridResources, _
                            Function(r As ModelResource) As Log
                                Return MyModelDataTester.Test(r)
                            End Function, True))

        Return errLog
    End Function

    ''' <summary>
    ''' True only between a Control key press and its release, or until a drop ends drag mode.
    ''' </summary>
    Private _inDragMode As Boolean = False

    Private Sub EnterDragMode()
        _inDragMode = True
        gridResources.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode()
        _inDragMode = False
        gridResources.Cursor = Cursors.Default
    End Sub

    Private Sub gridResources_KeyDown(sender As Object, e As KeyEventArgs) Handles gridResources.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        End If

        If e.KeyCode = Keys.Delete Then
            ' Selected rows are counted before the grid deletes them, so
            ' gridResources_BeforeDeleteRow has a total to count against.
            Dim numRowsToDelete = SelectedRowCount(gridResources, True)
            _opProg.Reset(numRowsToDelete, 0)
            ResetGeneralProgressBar(numRowsToDelete, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridResources_KeyUp(sender As Object, e As KeyEventArgs) Handles gridResources.KeyUp
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode()
        End If
    End Sub

    Private Sub gridResources_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridResources.MouseDown
        If _inDragMode Then
            ' In drag mode any mouse press starts a copy drag of the selected bound items instead
            ' of a normal click.
            gridResources.DoDragDrop(GetSelectedBoundRowItems(Of ModelResource)(gridResources, True), DragDropEffects.Copy)
        End If
    End Sub

    Private Sub gridResources_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridResources.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridResources, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Created in BeforeSort while the list still holds its old order, completed with the new
    ''' comparer in AfterSort and then pushed on the undo stack.
    ''' </summary>
    Private _sortUndo As UndoableSort(Of ModelResource)

    Private Sub gridResources_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridResources.BeforeSort
        Dim resGridSrc As ISortable(Of ModelResource) = _
                TryCast(GetResGridDataSource(), ISortable(Of ModelResource))

        If Not resGridSrc Is Nothing Then
            ' Sorting the Units column ascending gives the caption: Sort resources list by "Units"
            ' (Ascending).
            _sortUndo = New UndoableSort(Of ModelResource)(resGridSrc, "Sort resources list by """ _
                                                           & gridResources.Cols(e.Col).Caption & """ (" & _
                                                           e.Order.ToString() & ")")
        End If
    End Sub

    Private Sub gridResources_AfterSort(sender As Object, e As SortColEventArgs) Handles gridResources.AfterSort
        Dim resGridSrc As ISortable(Of ModelResource) = _
                TryCast(GetResGridDataSource(), ISortable(Of ModelResource))

        ' Uses the same sortable check as BeforeSort, so _sortUndo is only used after BeforeSort
        ' has set it.
        If Not resGridSrc Is Nothing Then
            _sortUndo.NewComparer = resGridSrc.Comparer
            UndoStack.Push(_sortUndo)
        End If
    End Sub

    Private Sub resList_SortApplied(who As ISortable(Of ModelResource), args As EventArgs)
        ' A sort of the bound list flags checks, since row order affects the row error display.
        Me.NeedsChecks(False, True, True) = True
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Shared by adding and deleting, so only one of these should run at a time.
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore

#Region "Context Menu Handling"

    Private Sub cmsItemDelRes_Click(sender As Object, e As EventArgs) Handles cmsItemDelRes.Click, btnDelRess.Click
    End Sub


    Private Sub cmsResources_Opening(sender As Object, e As CancelEventArgs) Handles cmsResources.Opening

        ' Item states and labels are recalculated from the current selection each time the menu
        ' opens.
        Dim selRowCount As Integer = SelectedRowCount(gridResources, False)

        cmsItemDelRes.Enabled = (selRowCount > 0)
        cmsItemCopyRes.Enabled = (selRowCount > 0)
        cmsItemCopyClip.Enabled = (selRowCount > 0)

        ' Grid copying needs at least one data row beyond the fixed header rows.
        cmsItemResCopyWithHead.Enabled = (gridResources.Rows.Count > gridResources.Rows.Fixed)
        cmsItemResCopyWithoutHead.Enabled = (gridResources.Rows.Count > gridResources.Rows.Fixed)

        ' Counts ModelResource items stored under "Archive", the same key used when copying to the
        ' clipboard.
        Dim clipCount As Integer = ClipboardCount(Of ModelResource)("Archive", True)

        cmsItemPasteClip.Enabled = (clipCount > 0)

        cmsItemDelRes.Text = "Delete Resource"
        ' One selected row gives "Delete Resource", three give "Delete Resources (3)", and zero
        ' give "Delete Resources (0)" with the item disabled.
        If selRowCount <> 1 Then cmsItemDelRes.Text &= "s (" & selRowCount & ")"

        cmsItemCopyRes.Text = "Copy Resource"
        If selRowCount <> 1 Then cmsItemCopyRes.Text &= "s (" & selRowCount & ")"

        cmsItemCopyClip.Text = "Copy Resource"
        If selRowCount <> 1 Then cmsItemCopyClip.Text &= "s (" & selRowCount & ")"
        cmsItemCopyClip.Text &= " to Clipboard"

        cmsItemPasteClip.Text = "Paste Resource"
        If clipCount <> 1 Then cmsItemPasteClip.Text &= "s (" & clipCount & ")"
        cmsItemPasteClip.Text &= " from Clipboard"

        gridResources.Focus()

        cmsItemAddRes.Text = "Add Resource"
        If _num2Add <> 1 Then cmsItemAddRes.Text &= "s (" & _num2Add & ")"

        Dim selRes As ModelResource = GetSelectedResource()
        With cmsItemShowAllMsgs
            ' Enabled only for a single selection whose check reports at least one message.
            .Enabled = (Not selRes Is Nothing AndAlso Not MyModelDataTester.Test(selRes).IsEmpty)
            .Text = "Show All"
            If Not selRes Is Nothing Then .Text &= " """ & selRes.StringID & """"
            .Text &= " Messages"
        End With

    End Sub

    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
        ' Enter runs the same validation as leaving the box and adds only if the count is
        ' accepted; Handled stops the key going further. Escape restores the last accepted count.
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim cancelArgs As New CancelEventArgs
            txtNum2Add_Validating(sender, cancelArgs)
            If Not cancelArgs.Cancel Then btnAddNew_Click(sender, e)
            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            txtNum2Add.Text = _num2Add.ToString
        End If
    End Sub


    Private Sub txtNum2Add_Validating(sender As Object, e As CancelEventArgs) Handles txtNum2Add.Validating

        Dim num As Integer = 0
        Dim parsed As Boolean = Integer.TryParse(txtNum2Add.Text, num)
        ' Accepts whole numbers from 1 to 5000; "0", "abc" or "6000" cancel, which keeps focus in
        ' the box and shows the reason, while _num2Add keeps its old value.
        e.Cancel = (Not parsed) OrElse (num < 1) OrElse (num > 5000)

        If Not e.Cancel Then
            _num2Add = num
        Else
            DisplayAddCountFieldErrorReasons(num, parsed, 5000, MMPropChangeCanceled)
        End If

    End Sub

    Private Sub cmsItemCopyRes_Click(sender As Object, e As EventArgs) Handles cmsItemCopyRes.Click
        ' Duplicates the selected rows by sending each one through DropResource.
        DuplicateItems(Of ModelResource)(gridResources, AddressOf DropResource)
    End Sub

    Private Sub cmsItemShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemShowAllMsgs.Click

        Dim selItem As ModelResource = GetSelectedResource()

        If Not selItem Is Nothing Then
            ' The header names the selected resource's type and ID above all of its messages.
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & selItem.GetTypeAndIDString
            MMShowAllMessages.Show(MyModelDataTester.Test(selItem))
        End If

    End Sub

    Private Sub cmsItemCompCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemResCopyWithHead.Click
        CopyGridData(gridResources, CType(3, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemCompCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemResCopyWithoutHead.Click
        CopyGridData(gridResources, CType(0, ClipboardCopyModeEnum))
    End Sub

    Private Sub cmsItemCopyClip_Click(sender As Object, e As EventArgs) Handles cmsItemCopyClip.Click
        ' Selected items are stored under "Archive", which is the key the menu counts to enable
        ' pasting.
        CopyItemsToClipboard(GetSelectedBoundRowItems(Of ModelResource)(gridResources, False), "Archive", Nothing, Nothing)
    End Sub

    Private Sub cmsItemPasteClip_Click(sender As Object, e As EventArgs) Handles cmsItemPasteClip.Click

        Dim errLog As New Log

        If Not errLog.IsEmpty Then MMPasteErrors.Show(errLog)

    End Sub

    Private Sub gridResources_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridResources.BeforeDragRow

    End Sub


#End Region

End Class
