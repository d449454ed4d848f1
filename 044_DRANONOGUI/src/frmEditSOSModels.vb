' Provides the wizard page for editing the list of models in a system of systems, shown in a grid
' bound to mySOS.Models. The list itself is changed by adding, deleting, dragging, duplicating,
' pasting and sorting; each change then comes back through mySOS events, which push undo entries,
' attach or detach per-model listeners and flag rechecks. The multiplicity column is unbound and
' is read from and written to the system of systems. MySOSDataTester validates the model list and
' each model, and both the wizard and the grid's row error indicators use it. Editing one model
' opens a modal frmModelWizardMain with its own undo stack, which is merged into the page's undo
' stack only when the dialog returns OK.
Imports System.ComponentModel
Imports Common.Events
Imports Common.Logging
Imports Common.Collections
Imports Common.Logging.GUI
Imports Common.Databinding
Imports Common.Wizard.GUI
Imports Common.Undoing
Imports C1.Win.C1FlexGrid
Imports Common.Identified
Imports C1Common.FlexGrid
Imports Common.Entities
Imports Common.GUI.Util
Imports Common.Util
Imports DRANONO.GUI.Controls

''' <summary>
''' The grid reads and writes through the bound list, but list changes are handled in the mySOS
''' event handlers, so state such as listeners and undo entries is updated there rather than in grid
''' events.
''' </summary>
Public Class frmEditSOSModels
#Region "Private Classes"

    ''' <summary>
    ''' A <see cref="SOSDataTester"/> to do data validation for <see cref="SystemOfSystems.Models"/>.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        ''' <summary>
        ''' Validates the system of systems held by the base tester, using the shared routine that
        ''' the grid also uses.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return Test(SystemOfSystems, entry)
        End Function

        ''' <summary>
        ''' Starts with the check that the system of systems has models, then merges in each model's
        ''' own log; each model's log is tagged with its index i in Models before it is merged.
        ''' </summary>
        Public Overloads Shared Function Test(sos As SystemOfSystems, entry As WizardTreeEntry) As Log
            Dim ret As Log = sos.CheckHasModels(Nothing)

            For i = 0 To sos.Models.Count - 1
                Dim modelLog As Log = Test(sos.Models(i))
                DataTester.UpdateUserData(modelLog, entry, i)
                ret.Merge(modelLog)
            Next

            Return ret
        End Function

        ''' <summary>
        ''' Returns the model's usability log, with the multiplicity check appending its messages to
        ''' that same log.
        ''' </summary>
        Public Overloads Shared Function Test(m As Model) As Log
            Dim ret As Log = m.VerifyUsability(Nothing)
            m.SystemOfSystems.CheckMultiplicity(m, ret)
            Return ret
        End Function

        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub
    End Class

    ''' <summary>
    ''' Sorts models by their multiplicity in the owning system of systems, which is not a property
    ''' of Model itself and so needs its own comparer.
    ''' </summary>
    Private Class MultiplicityComparer
        Implements IDirectionAwareComparer(Of Model)

        Private _sortDir As SortFlags

        Public ReadOnly Property Direction As ListSortDirection Implements IDirectionAwareComparer(Of Model).Direction
            Get
                ' Any flag value other than Descending is reported as Ascending.
                Return If(_sortDir = SortFlags.Descending, ListSortDirection.Descending, ListSortDirection.Ascending)
            End Get
        End Property

        Public Function Compare(x As Model, y As Model) As Integer Implements IComparer(Of Model).Compare
            Dim xMult = x.SystemOfSystems.Multiplicity(x)
            Dim yMult = y.SystemOfSystems.Multiplicity(y)

            ' The sign factor flips the natural order, for example x=3 and y=5 gives CompareTo <
            ' 0, which stays negative (x first) ascending and becomes positive (y first)
            ' descending.
            Return If(_sortDir = SortFlags.Descending, -1, 1) * xMult.CompareTo(yMult)
        End Function

        Public Sub New(sortDir As SortFlags)
            _sortDir = sortDir
        End Sub
    End Class

#End Region

#Region "Private Constants"

    ''' <summary>
    ''' The <see cref="GraphicalMessageManager"/> to use when denying model
    ''' removal.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' The <see cref="GraphicalMessageManager"/> to use when denying model
    ''' addition.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Column header descriptions used for the model grid tooltips.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String) =
        New Dictionary(Of String, String)(8) From {{"StringID", "The name of the model."},
                                                   {"ModMult", "The number of instances of this model type that exist in the system of systems."},
                                                   {"NumTimeIntervals", "The total duration in the supplied units of this model."},
                                                   {"TimeUnits", "The time units of the modeling duration."},
                                                   {"Utilization", "The fraction of the total duration for which this model will be in use."},
                                                   {"StartDate", "The date at which the duration of this model begins."},
                                                   {"EndDate", "The date at which the duration of this model ends."},
                                                   {"Notes", "Any user supplied notes associated with the model."}}

    ''' <summary>
    ''' Shared empty list used as a placeholder data source, so the grid can be unbound from
    ''' mySOS.Models without being left with no source.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_SRC As New UIDObservableKeyedBindingList(Of Model)

#End Region

#Region "Private Member Variables"

    ''' <summary>
    ''' Number of new models to add on user request.
    ''' </summary>
    Private _num2Add As Integer = 1

    ''' <summary>
    ''' Whether or not to drag models over yet.
    ''' </summary>
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' A <see cref="UndoableSort(Of Model)"/> to register when sorting
    ''' models/ models are sorted.
    ''' </summary>
    Private _sortUndo As UndoableSort(Of Model)

    ''' <summary>
    ''' The <see cref="CountProgressStore"/> for adding/removing models
    ''' </summary>
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

    ''' <summary>
    ''' Collection of <see cref="UndoableBulkEdit"/>s that need their warnings turned off
    ''' when this form is closed.
    ''' </summary>
    Private ReadOnly _warningUndos As New LinkedList(Of UndoableBulkEdit)

    ''' <summary>
    ''' The <see cref="Model"/> that is being edited.
    ''' </summary>
    ''' <remarks>
    ''' This member is set in the <see cref="EditModel"/> method, and is updated
    ''' whenever the user navigates within the <see cref="frmModelWizardMain"/>.
    ''' </remarks>
    Private _editModel As Model = Nothing

#End Region

    ''' <summary>
    ''' Shared factory so callers can get this page's tester without creating the form.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Base indicators come first; the fixed columns are then autosized before the per-row errors
    ''' are merged into the same log and returned.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridModels)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the base indicators first, then the grid's row errors.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridModels, True, False)
    End Sub

    ''' <summary>
    ''' locTag is a zero-based model index; fixed header rows are added to get the grid row, for
    ''' example tag 2 with one fixed row selects row 3.
    ''' </summary>
    Public Overrides Function NavigateTo(locTag As Object) As Boolean
        Try
            Dim row As Integer = CInt(locTag)
            row += gridModels.Rows.Fixed

            ' An index past the last row fails navigation instead of throwing.
            If row >= gridModels.Rows.Count Then Return False
            gridModels.Row = row
            gridModels.Focus()
        Catch
            ' A tag that CInt cannot convert, or any grid error, is reported as a failed
            ' navigation.
            Return False
        End Try

        Return True
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Grid setup must run before RebindModelGrid so that the column styles and combo list
        ' exist when data is attached.
        DefaultInitializeGrid(gridModels, True, True)
        AddHandler gridModels.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        gridModels.Cols("Notes").Style = gridModels.Styles("NotesStyle")

        Dim units As String = String.Empty

        ' Builds the pipe-separated combo list from the allowed units; each entry gets a trailing
        ' pipe, so two units give "A|B|".
        For Each val As Object In DRANONO.SystemOfSystems.ALLOWED_DURATION_UNITS
            units &= val.ToString & "|"
        Next

        gridModels.Cols("TimeUnits").ComboList = units
        ' EndDate is shaded gray to set it apart from the other columns.
        gridModels.Cols("EndDate").Style.BackColor = Color.LightGray

        RebindModelGrid()

        ' Shows the current add count, which starts at 1.
        txtNum2Add.Text = _num2Add.ToString

        ' These columns have pasted text trimmed before it is applied.
        RegisterGridForTrimOnPaste(gridModels, "StringID",
                                               "ModMult",
                                               "NumTimeIntervals",
                                               "TimeUnits",
                                               "Utilization",
                                               "StartDate",
                                               "Weight")

        ' The edit button starts disabled unless exactly one data row is selected.
        ManageEditModelButton()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Turns off warnings on collected bulk-edit undos so they do not fire after the form is
        ' gone.
        For Each item In _warningUndos
            item.WarningEnabled = False
        Next

        ' Rebinding to the shared empty list detaches the grid from mySOS.Models and its sort
        ' callback before the base close logic runs.
        RebindGrid(gridModels, EMPTY_MOD_SRC, EMPTY_MOD_SRC, AddressOf modelList_SortApplied)

        MyBase.OnFormClosed(e)
    End Sub

    Private Function ManageEditModelButton() As Boolean
        ' Enabled only when GetSelectedModel finds exactly one selected data row.
        btnEditModel.Enabled = GetSelectedModel() IsNot Nothing
        Return btnEditModel.Enabled
    End Function

    Private Function GetModelGridDataSource() As IList(Of Model)
        ' Throws if the data source is not an IList(Of Model).
        Return DirectCast(gridModels.DataSource, IList(Of Model))
    End Function

    Private Sub mySOS_ChangedMultiplicity(who As SystemOfSystems, args As ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)) Handles mySOS.ChangedModelMultiplicty
        ' Only the affected row is repainted, so its unbound ModMult value is fetched again; the
        ' list index is shifted by the fixed rows.
        gridModels.Rows(who.Models.IndexOf(args.Dependent) + gridModels.Rows.Fixed).Invalidate()
        NeedsChecks(False, True, True, False) = True
        ' The system of systems supplies the undo pack; pushing it here makes the multiplicity
        ' edit undoable from this page.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub mySOS_ChangeMultiplicityCanceled(who As SystemOfSystems, args As ModifyDependentValueCanceledEventArgs(Of Model, Integer)) Handles mySOS.ChangeModelMultiplicityCanceled
        DisplayCancellationReasons(args, True)
    End Sub

    Private Sub RebindModelGrid()
        ' Binds the grid to the live model list, with modelList_SortApplied as the callback run
        ' when a sort is applied.
        RebindGrid(gridModels, mySOS.Models, EMPTY_MOD_SRC, AddressOf modelList_SortApplied)
    End Sub

    Private Sub gridModels_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridModels.BeforeDragRow
        ' The grid's own row move is cancelled and the move is done on mySOS.Models instead, so
        ' the list stays the single source of order; for example, with one fixed row, dragging
        ' grid row 3 to position 1 calls Move(2, 0).
        e.Cancel = True
        Dim fixed = gridModels.Rows.Fixed
        Dim rowIndex As Integer = e.Row - fixed
        Dim position As Integer = e.Position - fixed

        mySOS.Models.Move(rowIndex, position)
    End Sub

    Private Sub gridModels_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModels.GetUnboundValue
        ' ModMult is unbound: its value lives in the system of systems keyed by model, so each
        ' cell read looks it up.
        If e.Col = gridModels.Cols("ModMult").Index Then
            Dim m = GetModel(e.Row)
            e.Value = mySOS.Multiplicity(m)
        End If
    End Sub

    Private Sub gridModels_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridModels.SetUnboundValue
        ' Writing a cell sets the multiplicity on the system of systems, which then raises either
        ' the changed or the canceled event handled above.
        If e.Col = gridModels.Cols("ModMult").Index Then
            Dim m = GetModel(e.Row)
            mySOS.Multiplicity(m) = CInt(e.Value)
        End If
    End Sub

    Private Sub gridModels_SelChange(sender As Object, e As EventArgs) Handles gridModels.SelChange
        ManageEditModelButton()
    End Sub

    Private Function GetSelectedModel() As Model
        With gridModels
            ' A selection starting in the header rows yields no model.
            If .RowSel < .Rows.Fixed Then Return Nothing
            ' Multiple selection also yields Nothing, so edit actions apply to one model only.
            If SelectedRowCount(gridModels, False) <> 1 Then Return Nothing
            Return GetModel(.RowSel)
        End With
    End Function

    Private Sub btnAddNew_Click(sender As Object, e As EventArgs) Handles btnAddNew.Click, cmsItemAddModel.Click
        ' New models are added to the live list; each add raises mySOS.AddedModel, which attaches
        ' listeners and pushes an undo.
        Dim list = mySOS.Models
        Dim baseName As String = GetType(Model).Name

        SetEnabled(False)
        ' The progress counter is set to the batch size so that mySOS_AddedModel can tell when the
        ' last model of the batch has been added.
        _opProg.Reset(_num2Add, 0)
        ResetGeneralProgressBar(_num2Add, 0, 0, True, 0, "Adding")
        ' BeginUpdate/EndUpdate stop the grid from repainting after every add in large batches (up
        ' to 5000).
        gridModels.BeginUpdate()

        For i = 1 To _num2Add
            ' Incremented before Add, so during the final add the counter has reached the batch
            ' size and the handler moves the selection to that row.
            _opProg.Current += 1
            ' Each name is generated from the previous one, so the batch gets a run of distinct
            ' names that do not clash with existing models.
            Dim name As String = GenerateTempName(baseName, 1, list, False, False)
            list.Add(New Model(mySOS, name))
            baseName = name
            sspbProgress.Value = i
        Next

        gridModels.EndUpdate()
        ' Clears the progress bar and the counter once the batch ends, then re-enables the form.
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        SetEnabled(True)
        gridModels.Focus()
    End Sub

    Private Sub gridModels_BeforeDeleteRow(sender As Object, e As RowColEventArgs) Handles gridModels.BeforeDeleteRow
        ' Counts one step per deleted row toward the total primed in gridModels_KeyDown when
        ' Delete is pressed.
        _opProg.Current += 1
        sspbProgress.Value += 1

        ' After the last row of the batch, the counter and the progress bar are cleared.
        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' Adds the appropriate event handlers to the passed <see cref="Model"/>.
    ''' </summary>
    ''' <param name="m">The <see cref="Model"/> to add the handlers to</param>
    Private Sub AddModelListeners(m As Model)
        ' Null is allowed and ignored, because callers pass wizard old and new values that may be
        ' Nothing.
        If m Is Nothing Then Return
        ' This property list must match RemoveModelListeners exactly, or listeners will be left
        ' attached or detached twice.
        AddAllValueChangeEvents(m, "StringID",
                                   "Notes",
                                   "TimeUnits",
                                   "NumTimeIntervals",
                                   "Utilization",
                                   "StartDate",
                                   "IsSelected")

        ' These three properties are registered with an explicit type argument, separately from
        ' the list above.
        AddAllValueChangeEvents(Of Model)(m, "UseTechnologyOptions")
        AddAllValueChangeEvents(Of Model)(m, "UseTechnologyAreas")
        AddAllValueChangeEvents(Of Model)(m, "UseSuboptionDependencies")

    End Sub

    ''' <summary>
    ''' Removes the appropriate event handlers from the passed
    ''' <see cref="Model"/>.
    ''' </summary>
    ''' <param name="m">The <see cref="Model"/> to remove the handlers from</param>
    Private Sub RemoveModelListeners(m As Model)
        ' Mirrors AddModelListeners; null is ignored.
        If m Is Nothing Then Return

        ' Same property names as AddModelListeners, in the same groups.
        RemoveAllValueChangeEvents(m, "StringID",
                                      "Notes",
                                      "TimeUnits",
                                      "NumTimeIntervals",
                                      "Utilization",
                                      "StartDate",
                                      "IsSelected")

        RemoveAllValueChangeEvents(Of Model)(m, "UseTechnologyOptions")
        RemoveAllValueChangeEvents(Of Model)(m, "UseTechnologyAreas")
        RemoveAllValueChangeEvents(Of Model)(m, "UseSuboptionDependencies")
    End Sub

    Private Function GetModel(row As Integer) As Model
        ' Maps a grid row, fixed rows included, to its bound model.
        Return GetBoundRowItem(Of Model)(gridModels, row)
    End Function

    Private Sub gridModels_GridError(sender As Object, e As GridErrorEventArgs) Handles gridModels.GridError
        ' Shows why the grid refused an edit, using the shared property-change-canceled message
        ' manager.
        DisplayGridErrorReasons(gridModels, e, MMPropChangeCanceled)
    End Sub

    Private Sub mySOS_AddedModel(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedModel
        ' Each newly added model gets change listeners so its property edits reach this page.
        AddModelListeners(args.Item)

        ' During a batch add, only the last model's add moves the cursor, to its StringID cell,
        ' ready for renaming.
        If _opProg.IsDone Then
            gridModels.Row = gridModels.Rows.Fixed + args.Index
            gridModels.Col = gridModels.Cols("StringID").Index
        End If

        NeedsChecks(False, True, True, True) = True
        ' Records the add so it can be undone.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub btnEditModel_Click(sender As Object, e As EventArgs) Handles btnEditModel.Click, cmsItemEditModel.Click
        ' Does nothing when zero or several rows are selected, because GetSelectedModel then
        ' returns Nothing.
        EditModel(GetSelectedModel())
    End Sub

    Private Sub mySOS_AddModelCanceled(who As SystemOfSystems, args As ModifyListCanceledEventArgs(Of Model)) Handles mySOS.AddModelCanceled
        ' Shows why the system of systems refused the add, in the "Addition Failed" box.
        DisplayCancellationReasons(args, MMAddFailed, True)
    End Sub

    Private Sub mySOS_RemovedModel(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
        ' Detaches listeners from the removed model before recording the undo.
        RemoveModelListeners(args.Item)
        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_RemoveModelCanceled(who As SystemOfSystems, args As ModifyListCanceledEventArgs(Of Model)) Handles mySOS.RemoveModelCanceled
        ' Shows the refusal reasons in the "Deletion Failed" box.
        DisplayCancellationReasons(args, MMRemoveFailed, True)
        ' Rebinding makes the grid show mySOS.Models again after the refused removal, and the row
        ' errors are then recomputed for the rebound rows.
        RebindModelGrid()
        UpdateRowErrors(Of Model)(gridModels, AddressOf MySOSDataTester.Test, True, False)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' errLog goes through ValidateLog before the row errors are merged into it.
        ValidateLog(errLog)

        ' Uses the same per-model test as the data tester, so the grid marks match the wizard's
        ' validation messages.
        Return errLog.Merge(UpdateRowErrors(Of Model)(gridModels, AddressOf MySOSDataTester.Test, True, False))
    End Function

    ''' <summary>
    ''' Drops the passed <see cref="Model"/> according to the passed effect.
    ''' </summary>
    ''' <param name="dropped">The <see cref="Model"/> that was dragged onto this <see cref="gridModels"/>.</param>
    ''' <param name="effect">The <see cref="DragDropEffects"/> that specifies how to handle the dropped <see cref="Model"/>.</param>
    ''' <remarks>Either moves or clones the dropped <see cref="Model"/> as specified by <paramref name="effect"/>.</remarks>
    Private Sub DropModel(dropped As Model, effect As DragDropEffects)
        ' A plain move keeps multiplicity 1; only a copy carries over the source model's
        ' multiplicity.
        Dim mult = 1

        ' For a copy, the multiplicity is read from the source before cloning, because the clone
        ' is a new key in the system of systems; the clone is made for mySOS, its references are
        ' resolved, and it is given a name that is unique among the models.
        If effect = DragDropEffects.Copy Then
            mult = mySOS.Multiplicity(dropped)
            dropped = dropped.Clone(mySOS, False)
            dropped.ResolveAllReferences()
            dropped.StringID = GenerateTempName(dropped.StringID, 1, mySOS.Models, True, False)
        End If

        Dim origCount = mySOS.Models.Count
        ' Add may be refused by the system of systems, which raises AddModelCanceled and leaves
        ' the list unchanged.
        mySOS.Models.Add(dropped)

        ' Multiplicity is set only if the list actually grew, for example copying a model with
        ' multiplicity 4 gives the clone multiplicity 4, and a refused add sets nothing.
        If (mySOS.Models.Count > origCount) Then
            mySOS.Multiplicity(dropped) = mult
        End If
    End Sub

    ''' <summary>
    ''' Drops a single <see cref="Model"/> in <paramref name="e"/> into the
    ''' grid according to the <see cref="DragDropEffects"/>.
    ''' </summary>
    ''' <param name="e">The <see cref="DragEventArgs"/> describing the drop</param>
    ''' <remarks>Either moves or clones the dropped <see cref="Model"/> as specified by <paramref name="e"/>.</remarks>
    Private Sub DropSingleModel(e As DragEventArgs)
        Dim modType As Type = GetType(Model)
        ' The allowed effect, not the effect chosen in DragOver, decides between copying and
        ' adding the dropped instance itself.
        Dim droppedModel As Model = e.Data.GetData(modType)
        DropModel(droppedModel, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Drops multiple <see cref="Model"/>s in <paramref name="e"/> into the
    ''' grid according to the <see cref="DragDropEffects"/>.
    ''' </summary>
    ''' <param name="e">The <see cref="DragEventArgs"/> describing the drop</param>
    ''' <remarks>Either moves or clones the dropped <see cref="Model"/> as specified by <paramref name="e"/>.</remarks>
    Private Sub DropMultipleModels(e As DragEventArgs)
        Dim llType As Type = GetType(LinkedList(Of Model))

        Dim llitems As LinkedList(Of Model) = e.Data.GetData(llType)

        ' Each model goes through DropModel in list order, so each one is copied, named and given
        ' its multiplicity on its own.
        For Each item In llitems
            DropModel(item, e.AllowedEffect)
        Next item
    End Sub

    Private Sub EnterDragMode()
        ' Drag mode is on while Ctrl is held, and in it a mouse press starts a drag instead of a
        ' selection.
        _inDragMode = True
        gridModels.Cursor = Cursors.Hand
    End Sub

    Private Sub ExitDragMode()
        ' Restores normal selection behavior and the normal cursor.
        _inDragMode = False
        gridModels.Cursor = Cursors.Default
    End Sub

    Private Sub gridModels_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridModels.CellButtonClick
        ' The StringID cell button opens the model editor; other cell buttons, such as Notes, are
        ' handled by the shared handler added in OnLoad.
        If e.Col = gridModels.Cols("StringID").Index Then
            EditModel(GetModel(e.Row))
        End If
    End Sub

    Private Sub gridModels_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridModels.MouseDoubleClick
        ' Only left double-clicks on the StringID column open the editor.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        Dim ht = gridModels.HitTest(e.X, e.Y)

        If ht.Column = gridModels.Cols("StringID").Index Then
            EditModel(GetModel(ht.Row))
        End If
    End Sub

    ''' <summary>
    ''' Handles the <see cref="frmModelWizardMain.SelectedModelChanged"/> event of the
    ''' <see cref="frmModelWizardMain"/> opened by <see cref="EditModel"/>.
    ''' Maintains the appropriate registrations of <see cref="Model"/> listeners and
    ''' sets the newly selected <see cref="Model"/> in the model grid.
    ''' </summary>
    ''' <param name="sender">The <see cref="frmModelWizardMain"/> raising the event.</param>
    ''' <param name="args">A <see cref="ModifiedValueEventArgs(Of Model)"/> containing the event data.</param>
    Private Sub modWizFrm_SelectedModelChanged(sender As Object, args As ModifiedValueEventArgs(Of Model))
        ' The model the wizard left gets its listeners back, and the one it now shows loses them,
        ' matching what EditModel does for the first model.
        AddModelListeners(args.OldValue)
        RemoveModelListeners(args.NewValue)
        ' Tracked so that EditModel can reattach listeners to whichever model was showing when the
        ' dialog closed.
        _editModel = args.NewValue

        Dim newModel As Model = args.NewValue
        ' Reference equality finds the exact instance the wizard shows, not an equal model
        ' elsewhere in the list.
        Dim idx As Integer = mySOS.Models.IndexOf(newModel, ReferenceEqualityComparer(Of Model).INSTANCE)
        ' A model not found in the list clears the grid row instead of pointing at a wrong row.
        gridModels.Row = If(idx = -1, -1, idx + gridModels.Rows.Fixed)
    End Sub

    Private Sub EditModel(m As Model)
        If m Is Nothing Then Return

        ' The model is detached while the wizard edits it, and tmpUndo collects the wizard's
        ' changes apart from the page's undo stack.
        RemoveModelListeners(m)
        _editModel = m
        Dim tmpUndo As New UndoStack

        Dim res As DialogResult

        Using modWizFrm As New frmModelWizardMain(m,
                                                  New Utilities(tmpUndo,
                                                                MyChangeDetector,
                                                                myChangeSaver),
                                                  False)

            'Handle the selected model changing so that the listeners can be reshuffled and so
            'the model grid will stay up-to-date with whichever model is currently selected,
            'which the user may edit within the modWizFrm.
            AddHandler modWizFrm.SelectedModelChanged, AddressOf modWizFrm_SelectedModelChanged
            ' Modal; SelectedModelChanged may switch the edited model several times before this
            ' returns.
            res = modWizFrm.ShowDialog()

            ' Unhooked before disposal so that the form holds no handler on this page.
            RemoveHandler modWizFrm.SelectedModelChanged, AddressOf modWizFrm_SelectedModelChanged
        End Using

        ' Reattaches listeners to the last model shown in the wizard, which may not be the model
        ' originally passed in.
        AddModelListeners(_editModel)
        _editModel = Nothing

        ' On OK, redos are dropped and the wizard's undos are merged into the page stack; on any
        ' other result they are discarded.
        If res = DialogResult.OK Then
            tmpUndo.ClearRedos()
            UndoStack.Merge(tmpUndo)
        End If

        ' Rechecks are flagged whatever the dialog result, since the model may have changed.
        NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub OnResetChangeDetector(cd As SimpleEqualityChangeDetector(Of Model))
        ' Makes Original a separate clone with resolved references, so later edits to Modified do
        ' not also change the baseline.
        cd.Original = cd.Modified.Clone(True)
        cd.Original.ResolveAllReferences()
    End Sub

    Private Sub gridModels_DragDrop(sender As Object, e As DragEventArgs) Handles gridModels.DragDrop
        Dim llType As Type = GetType(LinkedList(Of Model))
        Dim modType As Type = GetType(Model)

        ' A single model is checked first; a linked list of models is the multi-model form.
        If e.Data.GetDataPresent(modType) Then
            DropSingleModel(e)
        ElseIf e.Data.GetDataPresent(llType) Then
            DropMultipleModels(e)
        End If

        ' Drag mode is cleared after a drop whether or not the data was accepted.
        ExitDragMode()
    End Sub

    Private Sub gridModels_DragOver(sender As Object, e As DragEventArgs) Handles gridModels.DragOver
        Dim llType As Type = GetType(LinkedList(Of Model))
        Dim modType As Type = GetType(Model)

        ' Only model data is accepted, and always as Copy, so drops are cloned by DropModel.
        If e.Data.GetDataPresent(llType) OrElse e.Data.GetDataPresent(modType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub gridModels_KeyDown(sender As Object, e As KeyEventArgs) Handles gridModels.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode()
        ElseIf e.KeyCode = Keys.Delete Then
            'Prepare for model deletion
            Dim numSel = SelectedRowCount(gridModels, True)
            _opProg.Reset(numSel, 0)
            ResetGeneralProgressBar(numSel, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    Private Sub gridModels_KeyUp(sender As Object, e As KeyEventArgs) Handles gridModels.KeyUp
        ' Releasing Ctrl leaves drag mode.
        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode()
        End If
    End Sub

    Private Sub gridModels_MouseDown(sender As Object, e As MouseEventArgs) Handles gridModels.MouseDown
        ' Pressing the mouse in drag mode starts a copy-only drag of the selected models.
        If _inDragMode Then
            gridModels.DoDragDrop(GetSelectedBoundRowItems(Of Model)(gridModels, True),
                                  DragDropEffects.Copy)
        End If
    End Sub

    Private Sub gridModels_MouseMove(sender As Object, e As MouseEventArgs) Handles gridModels.MouseMove
        ' Shows the column description from PROP_DESCS for the column under the mouse.
        C1Common.UtilFuncs.HandleAllToolTip(gridModels, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridModels_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridModels.BeforeSort
        ' Sorting is recorded for undo only when the data source supports ISortable.
        Dim sortable = TryCast(gridModels.DataSource, ISortable(Of Model))

        If sortable Is Nothing Then Return
        ' Captures the list before sorting, with a description naming the column and the order.
        _sortUndo = New UndoableSort(Of Model)(sortable, "Sort models list by """ & gridModels.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
        Dim mmInd As Integer = gridModels.Cols("ModMult").Index

        ' The grid cannot sort the unbound ModMult column itself, so the list is sorted with
        ' MultiplicityComparer and the grid's own sort is marked handled.
        If e.Col = mmInd Then
            sortable.Sort(New MultiplicityComparer(e.Order), CType(2, SortType))
            e.Handled = True
            ' Called directly so that the sort undo is completed and pushed the same way as for
            ' bound columns.
            gridModels_AfterSort(sender, e)
        End If
    End Sub

    Private Sub gridModels_AfterSort(sender As Object, e As SortColEventArgs) Handles gridModels.AfterSort
        Dim sortable = TryCast(gridModels.DataSource, ISortable(Of Model))

        If sortable IsNot Nothing Then
            ' Stores the comparer now on the list, so the undo entry records both the old and the
            ' new ordering.
            _sortUndo.NewComparer = sortable.Comparer
            UndoStack.Push(_sortUndo)
        End If
    End Sub

    Private Sub modelList_SortApplied(who As ISortable(Of Model), args As EventArgs)
        ' Any applied sort flags the page for rechecks.
        NeedsChecks(False, True, True, False) = True
    End Sub

    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress
        ' Enter runs the same validation as leaving the box and adds models only if it passes; the
        ' key is marked handled so the Enter character is not processed further.
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim validateArgs As New CancelEventArgs()
            txtNum2Add_Validating(sender, validateArgs)

            If Not validateArgs.Cancel Then
                btnAddNew_Click(sender, e)
            End If

            e.Handled = True
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            ' Escape throws away the typed text and shows the last accepted count.
            txtNum2Add.Text = _num2Add.ToString()
        End If
    End Sub
    Private Sub txtNum2Add_Validating(sender As Object, e As CancelEventArgs) Handles txtNum2Add.Validating
        Dim parsed As Integer = 0
        Dim res As Boolean = Integer.TryParse(txtNum2Add.Text, parsed)

        ' Accepts whole numbers from 1 to 5000; "0" and "abc" are both rejected, and for "abc"
        ' parsed stays 0 with res False.
        e.Cancel = Not res OrElse parsed < 1 OrElse parsed > 5000

        If Not e.Cancel Then
            ' Only a valid value replaces the stored add count.
            _num2Add = parsed
        Else
            DisplayAddCountFieldErrorReasons(parsed, res, 5000, MMPropChangeCanceled)
        End If
    End Sub

    Private Sub cmsItemDelModel_Click(sender As Object, e As EventArgs) Handles btnDelModels.Click, cmsItemDelModel.Click
        ' Removes the selected rows' models from mySOS.Models; removal events or cancellations
        ' then come back through the mySOS handlers.
        DeleteSelectedItems(gridModels, mySOS.Models, False)
    End Sub

    Private Sub cmsModels_Opening(sender As Object, e As CancelEventArgs) Handles cmsModels.Opening
        ' Menu items are enabled from the current selection, and the counts are put in the labels,
        ' for example 3 selected gives "Delete Models (3)".
        Dim selModCount As Integer = SelectedRowCount(gridModels, False)
        cmsItemDelModel.Enabled = selModCount > 0
        cmsItemCopyModel.Enabled = selModCount > 0
        cmsItemCopyClip.Enabled = selModCount > 0
        cmsItemModelCopyWithHead.Enabled = gridModels.Rows.Count > gridModels.Rows.Fixed
        cmsItemModelCopyWithoutHead.Enabled = gridModels.Rows.Count > gridModels.Rows.Fixed
        ' Counts models stored on the clipboard under the same "Archive" key used by the copy
        ' command.
        Dim userDefCopyClip As Integer = UtilFuncs.ClipboardCount(Of Model)("Archive", True)
        cmsItemPasteClip.Enabled = userDefCopyClip > 0

        cmsItemDelModel.Text = "Delete Model"
        ' Pluralized for any count other than one, including 0, which gives "Delete Models (0)" on
        ' the disabled item.
        If selModCount <> 1 Then cmsItemDelModel.Text &= "s (" & selModCount & ")"

        cmsItemCopyModel.Text = "Copy Model"
        If selModCount <> 1 Then cmsItemCopyModel.Text &= "s (" & selModCount & ")"

        cmsItemCopyClip.Text = "Copy Model"
        If selModCount <> 1 Then cmsItemCopyClip.Text &= "s (" & selModCount & ")"
        cmsItemCopyClip.Text &= " to Clipboard"

        cmsItemPasteClip.Text = "Paste Model"
        If userDefCopyClip <> 1 Then cmsItemPasteClip.Text &= "s (" & userDefCopyClip & ")"
        cmsItemPasteClip.Text &= " from Clipboard"

        gridModels.Focus()

        cmsItemAddModel.Text = "Add Model"
        If _num2Add <> 1 Then cmsItemAddModel.Text &= "s (" & _num2Add & ")"

        Dim m As Model = GetSelectedModel()

        With cmsItemShowAllMsgs
            ' Enabled only for a single selected model that has at least one validation message.
            .Enabled = m IsNot Nothing AndAlso Not MySOSDataTester.Test(m).IsEmpty
            .Text = "Show All"
            If m IsNot Nothing Then .Text &= " """ & m.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

    Private Sub cmsItemCopyModel_Click(sender As Object, e As EventArgs) Handles cmsItemCopyModel.Click
        ' Duplicates the selected models through DropModel, so each copy gets a unique name and
        ' the source's multiplicity when the effect is Copy.
        DuplicateItems(Of Model)(gridModels, Sub(d, evt) DropModel(d, evt))
    End Sub

    Private Sub cmsItemModelCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemModelCopyWithHead.Click
        ' Copies the grid contents as text, with headers.
        CopyGridData(gridModels, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemModelCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemModelCopyWithoutHead.Click
        ' Same as above, but without headers.
        CopyGridData(gridModels, ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemShowAllMsgs.Click
        Dim m As Model = GetSelectedModel()

        If m IsNot Nothing Then
            ' Shows every validation message for the selected model, from the same test that
            ' drives the grid indicators.
            MMShowAllMessages.HeaderText = "The following are all reported messages of " & m.GetTypeAndIDString()
            MMShowAllMessages.Show(MySOSDataTester.Test(m))
        End If
    End Sub

    Private Sub cmsItemUserDefCopyClip_Click(sender As Object, e As EventArgs) Handles cmsItemCopyClip.Click
        ' Stores the selected models under the "Archive" key, the same key that the paste command
        ' and the menu counts read.
        UtilFuncs.CopyItemsToClipboard(Of Model)(GetSelectedBoundRowItems(Of Model)(gridModels, False), "Archive", Nothing, Nothing)
    End Sub

    Private Sub cmsItemPasteClip_Click(sender As Object, e As EventArgs) Handles cmsItemPasteClip.Click
        ' Pastes into the live model list, so each added model triggers the usual add handling;
        ' any problems are gathered in a new log and shown afterward.
        Dim errLog As Log = UtilFuncs.PasteItemsFromClipboard(Of Model)(mySOS.Models, New Log(), True, mySOS)

        If Not errLog.IsEmpty() Then MMPasteErrors.Show(errLog)
    End Sub

    ''' <summary>
    ''' Builds only the form's controls, with no system of systems attached.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The base constructor gets the system of systems, parent form and utilities before the
    ''' controls are built.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems, parent As Form, utils As Utilities)
        MyBase.New(sos, parent, utils)

        InitializeComponent()
    End Sub
End Class
