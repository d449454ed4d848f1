' Edits the driver's transformer specifications in a bound grid and keeps the grid, its validation
' and the undo stack in step with the driver. OnLoad binds gridSpecs to the driver's list, wires
' the failure-mode dropdown editor and the notes tie, and subscribes to every spec. OnFormClosed
' reverses this by rebinding to a shared empty list, unsubscribing, and then clearing myDriver, in
' that order. Driver add and remove events attach or detach per-spec handlers and push the
' driver's undo pack, while canceled changes show a failure message. Keyboard, context menu and
' drag handlers send copy, paste, delete, copy-down and drag-out through shared utility functions,
' and a generator toolstrip is shown on the first idle pass after each activation.
Imports MDT.UtilFuncs
Imports C1.Win.C1FlexGrid

Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Serialization.Extensions
Imports Common.Threading
Imports Common.Undoing
Imports Common.Wizard.GUI
Imports DRANONO.GUI.Controls.UtilFuncs
Imports C1Common

Partial Public Class frmTransformerSpecs
    Inherits MDTForm
    
#Region " CLASS VARIABLES "

    '''' <summary>Manages the construction of removal failure messages for the GUI</summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                      New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False,
                                                                      "Deletion Failed")

    ''' <summary>Manages the construction of addition failure messages for the GUI</summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                   New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False,
                                                                   "Addition Failed")

#End Region  'CLASS VARIABLES

#Region " NESTED CLASSES "

    ''' <summary>
    ''' Validates transformer specs for the wizard tree in two modes: the overload taking a manager
    ''' reports data-entry errors, and the one without reports outstanding tasks. Both read the
    ''' specs from the driver and name the "gridSpecs" grid and the "FailModes" column.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Public Overloads Overrides Function TestEntry(ByVal entry As WizardTreeEntry,
                                                      ByVal mgr As WizardTreeManager) As Log
            ' Always checks against the single Driver.INSTANCE, not a driver chosen by the caller.
            Return ErrorTest(entry, Driver.INSTANCE)
        End Function  'TestEntry for specifying data entry errors

        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry,
                                         ByVal drv As Driver) As Log
            ' TestSpecNoFailModes is the per-spec check handed to the shared unreliable-item
            ' tester, together with the grid name and the failure-mode column name.
            Return ErrorTestUnreliables(Of TransformerSpec)(entry, drv.TransformerSpecifications,
                                                            "gridSpecs", AddressOf TestSpecNoFailModes,
                                                            Nothing, "FailModes")
        End Function  'TestEntry for specifying data entry errors

        ''' <summary>
        ''' Starts from the general specification errors and then runs the transformer-specific
        ''' checks, so one returned Log holds every problem found for the spec.
        ''' </summary>
        Protected Shared Function TestSpecNoFailModes(ByVal spec As TransformerSpec) As Log
            Dim errors As Log = ErrorTestSpecification(spec, Nothing)

            ' Each of the four checks receives the same errors Log built above, so their findings
            ' collect after the general ones.
            spec.CheckCapacity(errors)
            spec.CheckImpedance(errors)
            spec.CheckType(errors)
            spec.CheckHasFailureModes(errors)

            Return errors
        End Function  'TestSpecNoFailModes

        ''' <summary>
        ''' Row-level check that UpdateRowErrorIndicators runs for each bound row; Nothing is passed
        ''' to VerifyUsability as the starting Log.
        ''' </summary>
        Public Shared Function Test(ByVal l As TransformerSpec) As Log
            Return l.VerifyUsability(Nothing)
        End Function  'Test

        Public Overloads Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, Driver.INSTANCE)
        End Function  'TestEntry for specifying task errors

        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry,
                                        ByVal drv As Driver) As Log
            ' Uses the same grid and failure-mode column as ErrorTest, but passes no per-spec test
            ' delegate.
            Return TaskTestUnreliables(Of TransformerSpec)(entry, drv.TransformerSpecifications,
                                                           "gridSpecs", Nothing, "FailModes")
        End Function  'TestEntry for specifying task errors

        ''' <summary>
        ''' Per-spec task check for to-do notes; the True flag goes to CheckNotesForToDos unchanged.
        ''' </summary>
        Public Shared Function TaskTest(ByVal l As TransformerSpec) As Log
            Return l.CheckNotesForToDos(Nothing, True)
        End Function  'Test

    End Class  'MyDataTester

#End Region  'NESTED CLASSES

#Region " CLASS PROPERTIES "

    ''' <summary>
    ''' Returns a fresh tester on each call; the tester has no fields and always reads
    ''' Driver.INSTANCE.
    ''' </summary>
    Public Shared Function CreateDataTester() As IWizardGridEntryTester
        Return New MyDataTester()
    End Function  'CreateDataTester

#End Region  'CLASS PROPERTIES

#Region " OBJECT PROPERTIES "

    ''' <summary>The driver whose transformer specifications this form edits.</summary>
    Protected WithEvents myDriver As Driver = Driver.INSTANCE

#End Region  'OBJECT PROPERTIES

#Region " CLASS VARIABLES "

    ''' <summary>
    ''' Placeholder binding source shared by every instance of the form, and nothing in this class
    ''' adds to it. OnLoad passes it as the empty source, and OnFormClosed binds the grid to it so
    ''' the grid lets go of the driver's list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TRANSPEC_SRC As New UIDObservableKeyedBindingList(Of TransformerSpec)

    '''' <summary>Maps column header text to column descriptions for the GUI to display.</summary>
    Private Shared ReadOnly TRANSPEC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From _
        {
            {"Capacity", GetDisplayValue(Of TransformerSpec)("Capacity")}
        }  'TRANSPEC_PROP_DESC

    ''' <summary>
    ''' Runs once, before the class's shared members are first used. It extends TRANSPEC_PROP_DESC
    ''' beyond its Capacity entry with the general specification, impedance and "FailModes"
    ''' descriptions, which HandleAllToolTip reads when the mouse moves over the grid.
    ''' </summary>
    Shared Sub New()
        AddSpecificationColumnDescriptions(TRANSPEC_PROP_DESC, "transformer")
        AddImpedanceColumnDescriptions(TRANSPEC_PROP_DESC, "transformer", Nothing)
        AddSpecificationFailureModeColumnDescription(TRANSPEC_PROP_DESC, "transformer", "FailModes")
    End Sub  'New

#End Region  'CLASS VARIABLES

#Region "Variables"

    '''' <summary>Prototype object to use when undoing the sorting of transformer specs.</summary>
    Private _specSortUndo As UndoableSort(Of TransformerSpec)

    ''' <summary>Used to edit failure modes in the grid.</summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes

    '''' <summary>The object used to tie note editing to the selected source row in the grid.</summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>Denotes whether the app needs to fire the Generate buttons idle code.</summary>
    Private _needGenBtn As Boolean = False

#End Region  'Variables

#Region " Initialization "

    ''' <summary>
    ''' Both constructors run InitializeComponent after the base constructor, so the grid, dropdown
    ''' and toolstrip that OnLoad uses exist before the form loads.
    ''' </summary>
    Public Sub New(parent As Form)
        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()
    End Sub  'New

    ''' <summary>
    ''' New constructor that passes in an existing SubFormUtilities
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="utils"></param>
    ''' <remarks></remarks>
    Public Sub New(parent As Form, utils As SubFormUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()
    End Sub  'New

    ''' <summary>
    ''' display error indicators and user instructions
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' The base indicators are updated first, and then the per-row results are merged into the
        ' same Log, so the caller receives one combined log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function  'UpdateAllErrorIndicators

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DefaultInitializeGrid(gridSpecs, True, True)
        ' Binds the grid to the driver's live list, passing the shared empty list as the empty
        ' source and list_SortApplied as the sort callback; OnFormClosed makes the matching call
        ' with the empty list.
        RebindGrid(Of TransformerSpec)(gridSpecs, myDriver.TransformerSpecifications,
                                       EMPTY_TRANSPEC_SRC, AddressOf list_SortApplied)
        ' The failure-mode dropdown hosts _fmEditor, and setting the dropdown as the "FailModes"
        ' column editor makes edits in that column go through it.
        cddcFailModes.DropDownForm = _fmEditor
        CType(gridSpecs.Cols("FailModes"), Column).Editor = cddcFailModes

        ' Only specs already in the list are subscribed here; specs added later get their handlers
        ' in myDriver_AddedTransformerSpecification.
        AddAllTransformerSpecHandlers()

        ' Linker for binding notes
        _notesBinder = New FlexGridNoteEditorTie(gridSpecs, "Notes")

        ' Impedance columns cleanup - requires notes linker above!
        MergeDownAllHeaderCells(gridSpecs, {"Resistance", "Reactance"})

        ' Lays out the Resistance and Reactance cells together as an impedance pair after their
        ' headers have been merged.
        MergeAndFormatImpedanceCells(gridSpecs, "Resistance", "Reactance")

    End Sub  'OnLoad

    ''' <summary>
    ''' Teardown runs roughly in the reverse order of OnLoad.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Returns the generator toolstrip to this form's top panel, because OnApplicationIdle
        ' positions it against the parent application form with PlaceToolStripRightMost.
        tsGenerator.Parent = MyBase.TopToolStripPanel

        ' Binding to the empty list as both source and empty source detaches the grid from the
        ' driver's specs before their handlers are removed.
        RebindGrid(Of TransformerSpec)(gridSpecs, EMPTY_TRANSPEC_SRC,
                                       EMPTY_TRANSPEC_SRC, AddressOf list_SortApplied)
        ' Must run before myDriver is cleared, because RemoveAllTransformerSpecHandlers does
        ' nothing when myDriver is Nothing and this form would stay subscribed to every spec.
        RemoveAllTransformerSpecHandlers()
        ' Clearing the WithEvents field also unhooks the driver event handlers declared with
        ' Handles myDriver.
        myDriver = Nothing

        ' Closes the failure-mode editor created by the field initializer and the notes tie
        ' created in OnLoad.
        _fmEditor.Close()
        _notesBinder.Close()
    End Sub  'OnFormClosed

#End Region  'Initialization

#Region "Data Handling"

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Also clears the row-level error marks on gridSpecs that UpdateRowErrorIndicators sets.
        ClearRowErrors(gridSpecs, True, False)
    End Sub  'ClearErrorIndicators

    ''' <summary>Adds handlers to all transformer specs.</summary>
    ''' <remarks></remarks>
    Protected Sub AddAllTransformerSpecHandlers()
        ' Guarded because OnFormClosed sets myDriver to Nothing; the 500 is passed to
        ' ExecuteForEach unchanged.
        If (Not myDriver Is Nothing) Then
            ExecuteForEach(myDriver.TransformerSpecifications, AddressOf AddTransformerSpecHandlers, 500)
        End If
    End Sub  'AddAllTransformerSpecHandlers

    ''' <summary>Adds handlers to the given transformerspec.</summary>
    ''' <param name="spec">The trasnsformer spec for which to add handlers.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddTransformerSpecHandlers(ByVal spec As TransformerSpec)
        ' A Nothing spec is ignored, so the driver event handlers can pass args.Item without
        ' checking it.
        If (Not spec Is Nothing) Then
            AddUnreliableHandlers(spec)
            ' RemoveTransformerSpecHandlers must undo exactly these two subscriptions, or a
            ' removed spec would keep calling into this form.
            AddAllAffiliatedValueEvents(Of frmTransformerSpecs, TransformerSpec)(spec, Me)
        End If
    End Sub  'AddTransformerSpecHandlers

    ''' <summary>Removes handlers from all transformer specs.</summary>
    ''' <remarks></remarks>
    Protected Sub RemoveAllTransformerSpecHandlers()
        ' Same guard and batch argument as AddAllTransformerSpecHandlers; once myDriver is
        ' Nothing, no spec is unsubscribed here.
        If (Not myDriver Is Nothing) Then
            ExecuteForEach(myDriver.TransformerSpecifications, AddressOf RemoveTransformerSpecHandlers, 500)
        End If
    End Sub  'RemoveAllTransformerSpecHandlers

    ''' <summary>Removes handlers from the given transformerspec.</summary>
    ''' <param name="spec">The transformer spec from which to remove handlers.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveTransformerSpecHandlers(ByVal spec As TransformerSpec)
        ' Mirrors AddTransformerSpecHandlers by removing the same two handler groups.
        If (Not spec Is Nothing) Then
            RemoveUnreliableHandlers(spec)
            RemoveAllAffiliatedValueEvents(Of frmTransformerSpecs, TransformerSpec)(spec, Me)
        End If
    End Sub  'RemoveTransformerSpecHandlers


#End Region  'Data Handling

#Region "Event Handlers"

    ''' <summary>
    ''' Undo special cases
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        ' Ends any cell edit still open in the grid once the base undo handling is done.
        gridSpecs.FinishEditing()
    End Sub  'OnAfterUndo

    ''' <summary>
    ''' Redo special cases
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        ' Same as after an undo: any open cell edit is ended after the base redo handling.
        gridSpecs.FinishEditing()
    End Sub  'OnAfterRedo

    Protected Overrides Sub OnApplicationIdle(e As System.EventArgs)
        MyBase.OnApplicationIdle(e)
        ' The flag set in me_Activated defers showing the generator toolstrip to the next idle
        ' pass, and clearing it makes this run once per activation.
        If _needGenBtn Then
            tsGenerator.Visible = True
            PlaceToolStripRightMost(tsGenerator, ParentAppForm())
            _needGenBtn = False
        End If
    End Sub  'OnApplicationIdle


    '''' <summary>
    '''' Mark all the used spec cells on the grid from the active microgrid
    '''' </summary>
    '''' <remarks></remarks>
    Private Sub HighlightAllUsedSpecRows()
        ' Collects the specs used by transformers, reached through the microgrid and mdo
        ' selectors, and marks their rows in the grid with the "Highlight" style.
        HighlightAllItemRows(Of TransformerSpec)(gridSpecs,
                                                 FindAllUsedMicrogridItemSpecifications(Of TransformerSpec, Transformer)(
                                                     Function(mg) mg.Transformers, Function(mdo) mdo.Transformers),
                                                 "Highlight")
    End Sub  'HighlightAllUsedSpecRows

    ''' <summary>Catches key down events and handles copy, paste, and delete for the grid.</summary>
    ''' <param name="sender">Event sender.</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks></remarks>
    Private Sub gridSpecs_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) _
        Handles gridSpecs.KeyDown

        ' Only Ctrl+C, Ctrl+V and Delete are acted on; any other key reaches the grid untouched.
        Dim ctrlDown As Boolean = e.Control
        Dim allSpecs As IKeyedCollectionWithUndo(Of Guid, TransformerSpec) = myDriver.TransformerSpecifications

        ' Copy claims the key only when at least one bound row is selected; with none, Handled
        ' stays False and the grid still sees Ctrl+C.
        If ctrlDown AndAlso e.KeyCode = Keys.C Then
            ' Copy
            Dim specs As IReadOnlyCollection(Of TransformerSpec) = GetSelectedBoundRowItems(Of TransformerSpec)(gridSpecs, True)
            If specs.Count > 0 Then
                CopyItemsToClipboard(specs, "Archive", Nothing, Nothing)
                e.Handled = True
                Exit Sub
            End If

        ElseIf ctrlDown AndAlso e.KeyCode = Keys.V Then
            ' Paste
            PasteItemsFromClipboard(Of Guid, TransformerSpec)(allSpecs, gridSpecs, True,
                                                              "Transformer Specifications",
                                                              String.Empty, MMPasteErrors)
            ' Paste always marks the key handled, whatever PasteItemsFromClipboard did.
            e.Handled = True
            Exit Sub

        ElseIf e.KeyCode = Keys.Delete Then
            ' Delete
            OnDeleteFromUnreliableGrid(Of TransformerSpec)(gridSpecs, allSpecs,
                                                           "Transformer Specification", String.Empty, Nothing,
                                                           "FailModes")
            ' Delete goes through the unreliable-grid helper with the "FailModes" column, as the
            ' testers do; no Exit Sub is needed because this is the last branch.
            e.Handled = True

        End If

    End Sub  'gridSpecs_KeyDown

    '''' <summary>Handles users clicking on a column header to sort the rows.</summary>
    '''' <param name="sender">Event sender.</param>
    '''' <param name="e">Event arguments.</param>
    '''' <remarks></remarks>
    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) _
        Handles gridSpecs.BeforeSort
        ' The clicked column's caption is passed to describe the sort, and _specSortUndo is the
        ' same field gridSpecs_AfterSort uses to finish it.
        BeforeGridSort(Of TransformerSpec)(gridSpecs, _specSortUndo, "transformer specification",
                                           gridSpecs.Cols(e.Col).Caption)
    End Sub  'gridSpecs_BeforeSort

    ''' <summary>Handles alerting the undo engine to the completion of a column sort.</summary>
    ''' <param name="sender">Event sender.</param>
    ''' <param name="e">Event arguments.</param>
    ''' <remarks></remarks>
    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        ' Completes the sort begun in gridSpecs_BeforeSort, using the same _specSortUndo field.
        AfterGridSort(Of TransformerSpec)(gridSpecs, _specSortUndo)
    End Sub  'gridSpecs_AfterSort

    '''' <summary>
    '''' add unlikely toDOs for test entries on transformer spec grid TAB
    '''' </summary>
    '''' <param name="errLog">A running record of the errors to be updated.</param>
    '''' <remarks>Never returns nothing!</remarks>
    Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)  ' replaces a Nothing Log with an empty, ready-to-use Log

        ' Each bound row is checked with MyDataTester.Test (VerifyUsability), and the result is
        ' merged into errLog.
        errLog.Merge(UpdateRowErrors(Of TransformerSpec)(gridSpecs, AddressOf MyDataTester.Test))

        Return errLog
    End Function  'UpdateRowErrorIndicators

#Region "Driver Event Handlers"

    Private Sub myDriver_AddedTransformerSpecification(ByVal sender As Driver,
                                                       ByVal args As ModifiedListWithUndoEventArgs(Of TransformerSpec)) _
        Handles myDriver.AddedTransformerSpecification
        ' The new spec gets the same handlers as the specs subscribed in OnLoad, so later edits to
        ' it are seen too.
        AddTransformerSpecHandlers(args.Item)

        ' On success the third index argument is True, while both cancellation handlers pass
        ' False; the other arguments match.
        Me(False, True, True, True) = True
        ' The driver's undo pack goes onto this form's stack so Undo can reverse the addition.
        Me.UndoStack.Push(args.UndoPack)
    End Sub  'myDriver_AddedTransformerSpecification

    Private Sub myDriver_AddTransformerSpecificationCanceled(ByVal sender As Driver,
                                                             ByVal args As ModifyListCanceledEventArgs(Of TransformerSpec)) _
        Handles myDriver.AddTransformerSpecificationCanceled
        ' Explains the refusal with the "Addition Failed" message manager; no undo pack is pushed
        ' because the list did not change.
        DisplayCancellationReasons(args, MMAddFailed)

        Me(False, True, False, True) = True
    End Sub  'myDriver_AddTransformerSpecificationCanceled

    Private Sub myDriver_RemovedTransformerSpecification(ByVal sender As Driver,
                                                         ByVal args As ModifiedListWithUndoEventArgs(Of TransformerSpec)) _
        Handles myDriver.RemovedTransformerSpecification
        ' Unsubscribes the removed spec so this form no longer reacts to its changes.
        RemoveTransformerSpecHandlers(args.Item)

        Me(False, True, True, True) = True
        ' Pushing the removal's undo pack lets Undo restore the spec.
        Me.UndoStack.Push(args.UndoPack)
    End Sub  'myDriver_RemovedTransformerSpecification

    Private Sub myDriver_RemoveTransformerSpecificationCanceled(ByVal sender As Driver,
                                                                ByVal args As ModifyListCanceledEventArgs(Of TransformerSpec)) _
        Handles myDriver.RemoveTransformerSpecificationCanceled
        ' Uses the "Deletion Failed" manager; as with a canceled addition, no undo pack is pushed.
        DisplayCancellationReasons(args, MMRemoveFailed)

        Me(False, True, False, True) = True
    End Sub  'myDriver_RemoveTransformerSpecificationCanceled

#End Region 'Driver Event Handlers

#Region "Grid Handlers"

    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' Supplies the display value for the "FailModes" cells; cddcFailModes_DropDownClosed also
        ' calls this handler to refresh the edited cell.
        GetUnboundFailureModeCellValue(Of TransformerSpec)(gridSpecs, e)
    End Sub  'gridSpecs_GetUnboundValue

    Private Sub gridSpecs_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridSpecs.BeforeEdit
        ' Passes _fmEditor to the shared spec-grid helper along with the cell about to be edited.
        SpecGridBeforeEdit(Of TransformerSpec)(gridSpecs, e, _fmEditor)
    End Sub  'gridSpecs_BeforeEdit

#End Region 'Grid Handlers

#Region "Dropdown Handlers"

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        ' Moves keyboard focus into the failure-mode editor as soon as the dropdown opens.
        _fmEditor.GrabFocus()
    End Sub  'cddcFailModes_DropDownOpened

    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        ' Reads the grid's current cell, which is the cell whose dropdown just closed.
        Dim row As Integer = gridSpecs.Row
        Dim col As Integer = gridSpecs.Col

        ' Only the "FailModes" column is refreshed. For example, if FailModes is column 9 and the
        ' cursor is in column 9, a new UnboundValueEventArgs is filled through
        ' gridSpecs_GetUnboundValue and its value is written back to the dropdown.
        If col = gridSpecs.Cols("FailModes").Index Then
            Dim vargs As New UnboundValueEventArgs(row, col, Nothing)
            gridSpecs_GetUnboundValue(gridSpecs, vargs)
            cddcFailModes.Value = vargs.Value
        End If
    End Sub  'cddcFailModes_DropDownClosed

#End Region 'Dropdown Handlers

#Region "Grid Tooltips & Dragging"

    Private Sub gridSpecs_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
        Handles gridSpecs.MouseMove

        ' With no button pressed, tooltips come from TRANSPEC_PROP_DESC; the numeric and flag
        ' arguments go to HandleAllToolTip unchanged.
        If (e.Button = Windows.Forms.MouseButtons.None) Then
            ' Tooltips!
            HandleAllToolTip(gridSpecs, TRANSPEC_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
        ElseIf (e.Button = Windows.Forms.MouseButtons.Left) Then
            ' Drag-drop
            If gridSpecs.HitTest(e.X, e.Y).Column = 0 Then
                ' A drag starts only from column 0, and the spec comes from the grid's current row
                ' rather than from the row under the mouse.
                Dim spec As TransformerSpec = GetBoundRowItem(Of TransformerSpec)(gridSpecs, gridSpecs.Row)
                ' Nothing is dragged when the current row has no bound spec.
                If (Not spec Is Nothing) Then
                    ' Raises drop object at current selection anchor cell
                    gridSpecs.DoDragDrop(New DataObject("DropNode", New TransformerDropRep(spec.StringID, spec)),
                                         DragDropEffects.Copy Or DragDropEffects.Link)
                End If
            End If
        End If

    End Sub  'gridSpecs_MouseMove

#End Region  'Grid Tooltips & Dragging

#Region "Copy/Paste/Copy Down"

    '''' <summary>
    '''' GUI copy function for transformer specifications
    '''' </summary>
    '''' <remarks></remarks>
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer,
                                  ByVal li As Integer,
                                  ByVal valGet As Func(Of TransformerSpec, ValT),
                                  ByVal specSet As Action(Of TransformerSpec, ValT))

        ' Adds the current row's spec, the driver's list and the current selection to the caller's
        ' column, start index and getter/setter pair before calling the shared DoCopyDown.
        UtilFuncs.DoCopyDown(Of TransformerSpec, ValT)(GetBoundRowItem(Of TransformerSpec)(gridSpecs, gridSpecs.Row),
                                                       Driver.INSTANCE.TransformerSpecifications,
                                                       gridSpecs.Selection, forCol,
                                                       li, valGet, specSet)
    End Sub  'DoCopyDown

    ''' <summary>
    ''' Copies the selected columns of the current spec down to the specs below it. Every setter
    ''' writes into one UndoPack, so a single Undo reverts the whole copy-down.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim curSpec As TransformerSpec = GetBoundRowItem(Of TransformerSpec)(gridSpecs, gridSpecs.Row)

        ' Without a bound spec on the current row there is no source, so nothing is copied or
        ' pushed.
        If (Not curSpec Is Nothing) Then
            Dim r As CellRange = gridSpecs.Selection
            Dim capacityCol As Integer = gridSpecs.Cols("Capacity").Index
            Dim opCostCol As Integer = gridSpecs.Cols("OperationalCost").Index
            Dim costCol As Integer = gridSpecs.Cols("Cost").Index
            Dim weightCol As Integer = gridSpecs.Cols("Weight").Index
            Dim volumeCol As Integer = gridSpecs.Cols("Volume").Index
            Dim failCol As Integer = gridSpecs.Cols("FailModes").Index
            Dim noteCol As Integer = gridSpecs.Cols("Notes").Index
            Dim resCol As Integer = gridSpecs.Cols("Resistance").Index
            Dim reacCol As Integer = gridSpecs.Cols("Reactance").Index
            Dim specs As IKeyedCollectionWithUndo(Of Guid, TransformerSpec) = Driver.INSTANCE.TransformerSpecifications
            ' The start position is the spec's index in the driver's collection, which is the list
            ' the copies are applied to.
            Dim curRow As Integer = specs.IndexOf(curSpec)
            ' The pack's description names the source spec, and the Sequential behavior type is
            ' passed as given.
            Dim pack As New UndoPack("Copy all selected items from " & curSpec.GetTypeAndIDString() &
                                         " down to all transformer specifications below.", ICompoundUndoable.BehaviorType.Sequential)

            ' Each call pairs a column index with a getter and a setter that writes through the
            ' property indexed by pack, so every change is recorded in the shared pack.
            DoCopyDown(Of Double)(capacityCol, curRow, Function(spec As TransformerSpec) spec.Capacity,
                                  Sub(spec As TransformerSpec, val As Double) spec.Capacity(pack) = val)
            DoCopyDown(Of Decimal)(opCostCol, curRow, Function(spec As TransformerSpec) spec.OperationalCost,
                                   Sub(spec As TransformerSpec, val As Decimal) spec.OperationalCost(pack) = val)
            DoCopyDown(Of Decimal)(costCol, curRow, Function(spec As TransformerSpec) spec.Cost,
                                   Sub(spec As TransformerSpec, val As Decimal) spec.Cost(pack) = val)
            DoCopyDown(Of Double)(weightCol, curRow, Function(spec As TransformerSpec) spec.Weight,
                                  Sub(spec As TransformerSpec, val As Double) spec.Weight(pack) = val)
            DoCopyDown(Of Double)(volumeCol, curRow, Function(spec As TransformerSpec) spec.Volume,
                                  Sub(spec As TransformerSpec, val As Double) spec.Volume(pack) = val)
            DoCopyDown(Of String)(noteCol, curRow, Function(spec As TransformerSpec) spec.Notes,
                                  Sub(spec As TransformerSpec, val As String) spec.Notes(pack) = val)
            DoCopyDown(Of Double)(resCol, curRow, Function(spec As TransformerSpec) spec.Resistance,
                                  Sub(spec As TransformerSpec, val As Double) spec.Resistance(pack) = val)
            DoCopyDown(Of Double)(reacCol, curRow, Function(spec As TransformerSpec) spec.Reactance,
                                  Sub(spec As TransformerSpec, val As Double) spec.Reactance(pack) = val)
            ' Failure modes use their own helper and are copied only when the selection spans
            ' their column. For example, with FailModes at column 5, a selection of columns 3 to 6
            ' includes them, but columns 3 to 4 does not.
            If (r.c1 <= failCol AndAlso r.c2 >= failCol) Then
                CopyFailureModesDown(Of TransformerSpec)(specs, curRow, True, pack)
            End If
            ' Pushed once, after all columns have been processed.
            UndoStack.Push(pack)
        End If
    End Sub  'cmsItemCopyDown_Click

#End Region  'Copy/Paste/Copy Down

#Region "Spec Generation"

    Private Sub tsbGenerateSpecs_Click(sender As Object, e As EventArgs) Handles tsbGenerateSpecs.Click
        ' Generator form typed with the transformer spec generator and its capacitated-impeding
        ' editor control.
        Dim frmGen As New frmGenerateSpecs(Of TransformerSpecGenerator, ucCapacitatedImpedingSpecGenerator)

        'Accept generated specs if the user clicks OK button
        If frmGen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Specs are generated only when the dialog returns OK; any other result generates
            ' nothing.
            frmGen.SpecificationGenerator.Generate()
        End If
        ' Disposed after either outcome, because a form shown with ShowDialog is not disposed when
        ' it closes.
        frmGen.Dispose()
    End Sub  'tsbGenerateSpecs_Click

    Private Sub me_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Only sets a flag; the toolstrip is shown and placed on the next idle pass in
        ' OnApplicationIdle.
        _needGenBtn = True
    End Sub  'me_Activated

    Private Sub me_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        ' Hides the generator toolstrip at once and returns it to this form's own top panel.
        tsGenerator.Visible = False
        tsGenerator.Parent = Me.tspTop
    End Sub  'me_Deactivate

#End Region  'Spec Generation

    Private Sub cmsSpecs_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSpecs.Opening
        ' The menu opens only when CheckShouldCopyDown allows it and the selection extends past
        ' the StringID column. For example, with StringID at column 1, a selection ending at
        ' column 1 cancels the menu, and one ending at column 4 lets it open.
        e.Cancel = Not CheckShouldCopyDown(Me, gridSpecs)

        If Not e.Cancel Then
            If gridSpecs.Selection.c2 <= gridSpecs.Cols("StringID").Index Then e.Cancel = True
        End If
    End Sub

#End Region 'Event Handlers

End Class  'frmTransformerSpecs
