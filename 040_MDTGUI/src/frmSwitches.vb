' Shows a microgrid's switches in an editable grid bound to the microgrid's switch list, and turns
' grid actions (row drags, sorts, deletes, pastes, copy-down and drop-down edits) into changes on
' that list or on single switches. The microgrid's add, remove and move events come back through
' handlers here. Those handlers attach or detach per-switch event handlers, set the form's flag
' property and push the change's undo pack onto the form's undo stack. Columns for failure modes,
' specifications, baseline specification and fragility curves are unbound: their text is computed
' on demand in GetUnboundValue. Their three drop-down editors are pointed at the current row's
' switch in BeforeEdit before they open. Changing the microgrid or closing the form first rebinds
' the grid to a shared empty list. A nested tester checks switches both for the wizard tree and
' for the grid's row error markers.
Imports MDT.GUI.C1Common.FlexGrid.UtilFuncs
Imports Common
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common.Entities
Imports Common.Databinding
Imports MDT.GUI.C1Common
Imports Common.Undoing
Imports MDT.GUI.C1Common.FlexGrid
Imports Common.Entities.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.Events
Imports Common.Collections
Imports Common.Databinding.GUI
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports Common.Serialization
Imports Common.Util
Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.Controls.UtilFuncs

Partial Public Class frmSwitches
    Inherits MDTMicrogridForm

#Region "Messagemanagers"

    ''' <summary>
    ''' Shared by every instance of the form and handed to DisplayCancellationReasons when the
    ''' microgrid cancels a removal or an addition of a switch.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

#End Region

    ''' <summary>
    ''' To use when <see cref="gridSwitches"/> has no data source
    ''' </summary>
    Private Shared ReadOnly EMPTY_SWTCH_SRC As New UIDObservableKeyedBindingList(Of Switch)

    ''' <summary>
    ''' Short names of properties (element-specific) to short, human-readable descriptions
    ''' </summary>
    Private Shared ReadOnly SWTCH_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
        {"DefaultState", Switch.DefaultStateDescription}
    }

    ''' <summary>
    ''' For undoing sorts applied to the grid by the user
    ''' </summary>
    Private _switchSortUndo As UndoableSort(Of Switch)

    ''' <summary>
    ''' Handles editing all switch specifications for <see cref="cddcSpecs"/>
    ''' </summary>
    Private ReadOnly _specEditor As New ucSwitchSpecSelector(False)

    ''' <summary>
    ''' Handles editing failure mode associations for <see cref="cddcFailModes"/>
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes

    ''' <summary>
    ''' Handles editing fragility curve associations for <see cref="cddcFragCurves"/>
    ''' </summary>
    Private ReadOnly _fcEditor As New ucEditFragilityCurves

#Region "Construct/Deconstruct"

    ''' <summary>
    ''' Used to set the initial selection when this form is opened 
    ''' (as opposed to selecting one already open).
    ''' </summary>
    Private _initSel As Switch = Nothing

    ''' <summary>
    ''' For tying behavior regarding bi-directional properties of 
    ''' both this and <see cref="Switch.Notes"/>
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Runs once for the type, before any instance exists. It passes SWTCH_PROP_DESC and the word
    ''' "switch" to AddSpecifiedUnreliableColumnDescriptions, so the dictionary later read by the
    ''' tooltip handler is complete before the first MouseMove.
    ''' </summary>
    Shared Sub New()
        AddSpecifiedUnreliableColumnDescriptions(SWTCH_PROP_DESC, "switch")
    End Sub

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Convenience constructor
    ''' </summary>
    ''' <param name="mg">The <see cref="Microgrid"/> containing
    ''' the sites to be displayed.</param>
    Public Sub New(mg As Microgrid)
        MyBase.New(mg)

        ' As in every constructor here, InitializeComponent runs after the base constructor, so
        ' the grid and drop-down controls exist only from this point. Binding the grid to the
        ' switch list waits until OnLoad.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' See <see cref="MDTForm(Form)"/>
    ''' </summary>
    ''' <param name="parent">See <see cref="MDTForm(Form)"/></param>
    Public Sub New(parent As Form)
        MyBase.New(parent)

        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Convenience constructor
    ''' </summary>
    ''' <param name="mg">The <see cref="Microgrid"/> containing
    ''' the sites to be displayed.</param>
    ''' <param name="parent">See <see cref="MDTForm(Form)"/></param>
    Public Sub New(mg As Microgrid, parent As Form)
        MyBase.New(mg, parent)

        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Convenience constructor
    ''' </summary>
    ''' <param name="parent">See <see cref="MDTForm(Form)"/></param>
    ''' <param name="utils"> See <see cref="SubformLauncher._target_utils"/></param>
    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Convenience constructor
    ''' </summary>
    ''' <param name="mg">The <see cref="Microgrid"/> containing
    ''' the sites to be displayed.</param>
    ''' <param name="parent">See <see cref="MDTForm(Form)"/></param>
    ''' <param name="utils"> See <see cref="SubformLauncher._target_utils"/></param>
    Public Sub New(mg As Microgrid, parent As Form, utils As SubformUtilities)
        MyBase.New(mg, parent, utils)

        Me.InitializeComponent()
    End Sub

#End Region

    ''' <inheritdoc/>
    Public Overrides Property Microgrid As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(value As Microgrid)
            ' The order matters. The grid is first detached onto the shared empty list, then the
            ' base property swaps the microgrid, and only then is the grid bound to the new
            ' microgrid's switches. The grid is never bound to the old list while the microgrid is
            ' being replaced.
            RebindGrid(Of Switch)(Me.gridSwitches, EMPTY_SWTCH_SRC, EMPTY_SWTCH_SRC, Sub(s, evt) Me.list_SortApplied(s, evt))
            MyBase.Microgrid = value
            RebindSwitchGrid()
        End Set
    End Property

    ''' <summary>
    ''' Creates a tester for the switches of <paramref name="mg"/>.
    ''' </summary>
    Public Shared Function CreateDataTester(mg As Microgrid) As IWizardGridEntryTester
        ' The tester keeps mg and checks that microgrid's switch list, independent of any open
        ' form.
        Return New MyDataTester(mg)
    End Function

    ''' <summary>
    ''' Sets the switch to select when this form is loaded.
    ''' </summary>
    Public WriteOnly Property InitialSelection As Switch
        Set(value As Switch)
            ' Only stored here. OnLoad reads it, so setting it after the form has loaded does not
            ' change the selection.
            _initSel = value
        End Set
    End Property

#Region "Event Handlers - Self"

    ''' <inheritdoc/>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The grid is initialized and bound before the initial switch is selected, because
        ' SelectAndScrollToRow works on the rows the grid is bound to.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSwitches, True, True)
        RebindSwitchGrid()

        If _initSel IsNot Nothing Then
            SelectAndScrollToRow(Of Switch)(Me.gridSwitches, _initSel)
        End If

        'Set up the flex grid
        Me.gridSwitches.Cols("DefaultState").DataMap = GetEnumDataMap(Of Switch.DefaultStateEnum)("Name")

        ' One spec editor serves both the specifications and the baseline specification columns.
        ' BeforeEdit tells the two apart through SelectBaselineSpec.
        Me.cddcSpecs.DropDownForm = _specEditor
        Me.cddcFailModes.DropDownForm = _fmEditor
        Me.cddcFragCurves.DropDownForm = _fcEditor

        Me.gridSwitches.Cols("FragCurves").Editor = Me.cddcFragCurves
        Me.gridSwitches.Cols("FailModes").Editor = Me.cddcFailModes
        Me.gridSwitches.Cols("SpecificationsCol").Editor = Me.cddcSpecs
        Me.gridSwitches.Cols("BaselineSpecCol").Editor = Me.cddcSpecs

        ' The notes tie is created only after the grid is bound and its columns are set up, and
        ' OnFormClosed closes it.
        Me._notesBinder = New FlexGridNoteEditorTie(Me.gridSwitches, "Notes")

    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Binding back to the empty list detaches the grid from the microgrid's switches before
        ' the editors and the notes tie are closed. This is the same unbinding step the Microgrid
        ' setter uses.
        RebindGrid(Of Switch)(Me.gridSwitches, EMPTY_SWTCH_SRC, EMPTY_SWTCH_SRC, Sub(s, evt) Me.list_SortApplied(s, evt))

        Me._specEditor.Close()
        Me._fcEditor.Close()
        Me._fmEditor.Close()
        Me._notesBinder.Close()

    End Sub

#End Region

    ''' <inheritdoc/>
    Protected Overrides Sub AddMicrogridHandlers()

        MyBase.AddMicrogridHandlers()

        ' The base handlers are added first. Per-switch handlers are then attached only when a
        ' microgrid is present.
        If Me.myMicrogrid Is Nothing Then Exit Sub

        ' AddSwitchHandlers is run for each switch in the list through ExecuteForEach. Switches
        ' added later get their handlers in myMicrogrid_AddedSwitch instead.
        Common.Threading.UtilFuncs.ExecuteForEach(Of Switch)(Me.myMicrogrid.Switches,
                          Sub(b As Switch)
                              AddSwitchHandlers(b)
                          End Sub, 500)
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Sub RemoveMicrogridHandlers()

        MyBase.RemoveMicrogridHandlers()

        ' Mirrors AddMicrogridHandlers, so every per-switch handler added there is taken off here.
        If Me.myMicrogrid Is Nothing Then Exit Sub

        Common.Threading.UtilFuncs.ExecuteForEach(Of Switch)(Me.myMicrogrid.Switches,
                          Sub(b As Switch)
                              RemoveSwitchHandlers(b)
                          End Sub, 500)
    End Sub

    ''' <summary>
    ''' Adds event handlers for important plus convenience events of 
    ''' an individual <see cref="Switch"/>.
    ''' </summary>
    ''' <param name="sw">The switch from which to add event handlers.</param>
    Protected Overridable Sub AddSwitchHandlers(sw As Switch)
        ' Each of these four steps has a counterpart in RemoveSwitchHandlers. Both methods pass
        ' the same "Specification" name list, so the two methods must be changed together. A
        ' Nothing switch is skipped in both.
        If sw Is Nothing Then Exit Sub

        AddUnreliableHandlers(sw)
        AddFragileHandlers(sw)
        UtilFuncs.AddAllListChangeEvents(Of frmSwitches, Switch)(sw, Me, {"Specification"})
        UtilFuncs.AddAllAffiliatedValueEvents(Of frmSwitches, Switch)(sw, Me)

    End Sub

    ''' <summary>
    ''' Removes event handlers for important plus convenience events of 
    ''' an individual <see cref="Switch"/>.
    ''' </summary>
    ''' <param name="sw">The switch from which to remove event handlers.</param>
    Protected Overridable Sub RemoveSwitchHandlers(sw As Switch)
        If sw Is Nothing Then Exit Sub

        RemoveUnreliableHandlers(sw)
        RemoveFragileHandlers(sw)
        UtilFuncs.RemoveAllListChangeEvents(Of frmSwitches, Switch)(sw, Me, {"Specification"})
        UtilFuncs.RemoveAllAffiliatedValueEvents(Of frmSwitches, Switch)(sw, Me)

    End Sub


#Region "Undo/Redo"

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)

        ' After the model is changed by redo, any open cell edit in the grid is ended, so an
        ' editor does not stay open on a value that no longer matches the data.
        Me.gridSwitches.FinishEditing()
    End Sub

    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)

        ' Same as after redo: any open cell edit is ended once the undo has changed the data.
        Me.gridSwitches.FinishEditing()
    End Sub

#End Region

#Region "Event Handlers - Microgrid"

    Private Sub myMicrogrid_MovedSwitch(sender As Microgrid, args As MovedListItemWithUndoEventArgs(Of Switch)) _
        Handles myMicrogrid.MovedSwitch

        ' A move within the switch list is handled like a property change of the microgrid,
        ' through the shared entity handler.
        Me.entity_ChangedProp_ForAll(Of Microgrid)(sender, args)

    End Sub

    Private Sub myMicrogrid_MoveSwitchCanceled(sender As Microgrid, args As MoveListItemCanceledEventArgs(Of Switch)) _
        Handles myMicrogrid.MoveSwitchCanceled

        ' A canceled move is handled through the shared canceled-change handler, with the
        ' microgrid as the entity.
        Me.entity_ChangePropCanceled(Of Microgrid)(sender, args)

    End Sub

#End Region

#Region "Event Handlers - Switch Grid"

    ''' <summary>
    ''' Sets all <see cref="Switch.List"/> to <see cref="Microgrid.Switches"/>
    ''' 
    ''' Needed to prevent the entire UI from exploding (C1FlexGrid threw exception) when
    ''' this form and <see cref="frmGraphicalEditor"/> (or another) each have DataSource bound to 
    ''' <see cref="Microgrid.Switches"/> and user toggles sorting off and on 
    ''' (from <see cref="RebindSwitchGrid"/>.
    ''' </summary>
    Private Sub RebindSwitchGrid()

        ' The grid is bound to the current microgrid's switches, with EMPTY_SWTCH_SRC as the empty
        ' fallback list, and list_SortApplied is hooked up as the sort callback.
        RebindGrid(Of Switch)(Me.gridSwitches,
                                       Me.myMicrogrid.Switches,
                                       EMPTY_SWTCH_SRC,
                                       Sub(s, evt) Me.list_SortApplied(s, evt))
    End Sub

    Private Sub gridSwitches_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridSwitches.BeforeDragRow
        ' prevent default sequential move since the list we are using 
        ' does not inherently support move.  Besides, we want undoability
        e.Cancel = True

        ' Grid rows include the fixed header rows, while list indices do not. With one fixed row,
        ' dragging grid row 3 to position 1 calls Move(2, 0). The list then raises MovedSwitch,
        ' which is how the grid and the undo chain learn of the move.
        Dim dr As Integer = Me.gridSwitches.Rows.Fixed

        'Since we canceled the internal moving of the row, explicitly initiate the move in the switch list.
        Me.myMicrogrid.Switches.Move(e.Row - dr, e.Position - dr)
    End Sub

    Private Sub gridSwitches_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSwitches.BeforeSort
        ' BeforeGridSort and AfterGridSort share _switchSortUndo and must run as a pair around
        ' each user sort. The column caption and the word "switch" are passed on for describing
        ' the sort.
        Call UtilFuncs.BeforeGridSort(Of Switch)(gridSwitches, Me._switchSortUndo, "switch", gridSwitches.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSwitches_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSwitches.AfterSort
        Call Me.AfterGridSort(Of Switch)(Me.gridSwitches, Me._switchSortUndo)
    End Sub

#End Region

#Region "Error Handling"

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Each bound row's switch is checked with MyDataTester.Test, that is VerifyUsability, and
        ' the row markers are updated. The resulting log is merged into errLog and returned.
        Call Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(Of Switch)(Me.gridSwitches, Function(e As Switch) MyDataTester.Test(e), True, False))
    End Function

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' The base indicators are updated first, then the row markers, with the same log passed
        ' through both calls.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        errLog = UpdateRowErrorIndicators(errLog)
        Return errLog
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Called with the same two flags as UpdateRowErrors, so clearing and setting work on the
        ' same kind of row markers.
        ClearRowErrors(Me.gridSwitches, True, False)
    End Sub

#End Region

#Region "Add/Remove Handling"

    Private Sub myMicrogrid_AddedSwitch(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Switch)) _
        Handles myMicrogrid.AddedSwitch

        ' The new switch must get its handlers before anything else, so its later edits reach this
        ' form like those of switches that were present at load.
        AddSwitchHandlers(args.Item)

        ' The form's indexed default property is set with these flags after a completed add or
        ' remove. The cancel handlers pass False in the third position instead.
        Me(False, True, True, True) = True
        ' The add's own undo pack goes onto this form's stack, so the addition can be undone from
        ' here.
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMicrogrid_AddSwitchCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of Switch)) _
            Handles myMicrogrid.AddSwitchCanceled

        ' The reasons from the cancel arguments are shown through the shared "Addition Failed"
        ' message manager.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)

        Me(False, True, False, True) = True
    End Sub

    Private Sub myMicrogrid_RemovedSwitch(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Switch)) _
        Handles myMicrogrid.RemovedSwitch

        ' Handlers come off the removed switch before the flags are set and its undo pack is
        ' pushed. Only RemoveSwitchHandlers' null check guards a missing item.
        RemoveSwitchHandlers(args.Item)

        Me(False, True, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMicrogrid_RemoveSwitchCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of Switch)) _
            Handles myMicrogrid.RemoveSwitchCanceled

        ' As for a canceled add, but shown through the "Deletion Failed" manager.
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)

        Me(False, True, False, True) = True
    End Sub

#End Region

#Region "Delete/Copy/Paste/CopyDown"

    Private Sub gridSwitches_KeyDown(sender As Object, e As KeyEventArgs) Handles gridSwitches.KeyDown

        ' Only the Control key is checked. Ctrl+C copies and Ctrl+V pastes. Delete deletes whether
        ' or not Control is held, because the Delete branch does not test the flag.
        Dim cRangeSelected As Boolean =
                e.Control

        If cRangeSelected AndAlso e.KeyCode = Keys.C Then
            CopySelectedItemsToClipboard(e)
        ElseIf cRangeSelected AndAlso e.KeyCode = Keys.V Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If

    End Sub

    Private Sub DeleteSelectedItems(e As KeyEventArgs)

        ' The three unbound column names are passed to the delete helper. The key counts as
        ' handled only when the helper returns a count above zero, so when nothing is deleted the
        ' Delete key still reaches the grid.
        e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of SwitchSpec, Switch)(Me.gridSwitches,
                                                                         Me.myMicrogrid.Switches,
                                                                    EachWordUpper(GetTypeName(Of Switch)("Name")),
                                                                         Me.myMicrogrid.GetTypeAndIDString,
                                                                         Nothing,
                                                                         "SpecificationsCol",
                                                                         "FailModes",
                                                                         "FragCurves") > 0

    End Sub


    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)

        ' Pasted switches go into the microgrid's Guid-keyed switch list. Paste problems are
        ' reported through MMPasteErrors, and the key is always marked handled, even when nothing
        ' is pasted.
        Call PasteItemsFromClipboard(Of Guid, Switch)(Me.myMicrogrid.Switches,
                                Me.gridSwitches,
                                True,
                                EachWordUpper(GetTypeName(Of Switch)("Name")),
                                Me.myMicrogrid.GetTypeAndIDString,
                                MMPasteErrors,
                                Me.myMicrogrid)

        e.Handled = True

    End Sub


    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        ' Only rows bound to a switch are collected. With an empty selection, Handled stays False
        ' and the grid keeps its own Ctrl+C handling.
        Dim switchs As IReadOnlyCollection(Of Switch) = GetSelectedBoundRowItems(Of Switch)(gridSwitches, True)

        If switchs.Count > 0 Then
            CopyItemsToClipboard(Of Switch)(switchs, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Copies the value of one column from the switch in the current row 
    ''' down to the selected switches below it.
    ''' </summary>
    ''' <param name="forCol">The column being copied down.</param>
    ''' <param name="li">The index of the source switch.</param>
    ''' <param name="valGet">Gets the value from a switch.</param>
    ''' <param name="specSet">Sets the value on a switch.</param>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer,
                                    li As Integer,
                                    valGet As Func(Of Switch, ValT),
                                    specSet As Action(Of Switch, ValT))

        ' The source switch is the one in the grid's current row. The current selection and the
        ' column index are passed on to UtilFuncs.DoCopyDown.
        Dim qSwitch As Switch = GetBoundRowItem(Of Switch)(Me.gridSwitches, Me.gridSwitches.Row)

        UtilFuncs.DoCopyDown(Of Switch, ValT)(qSwitch,
                                                Me.myMicrogrid.Switches,
                                                Me.gridSwitches.Selection,
                                                forCol,
                                                li,
                                                valGet,
                                                specSet)
    End Sub

    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        ' The source is the current row's switch. On the add-new row there is none, and nothing is
        ' copied.
        Dim sw As Switch = GetBoundRowItem(Of Switch)(Me.gridSwitches, Me.gridSwitches.Row)

        If sw Is Nothing Then Exit Sub

        Dim sels As Global.C1.Win.C1FlexGrid.CellRange = Me.gridSwitches.Selection
        Dim colSpec As Integer = Me.gridSwitches.Cols("SpecificationsCol").Index
        Dim colBaseSpec As Integer = Me.gridSwitches.Cols("BaselineSpecCol").Index
        Dim colFails As Integer = Me.gridSwitches.Cols("FailModes").Index
        Dim colFrags As Integer = Me.gridSwitches.Cols("FragCurves").Index
        Dim colDefStat As Integer = Me.gridSwitches.Cols("DefaultState").Index
        Dim colRetCost As Integer = Me.gridSwitches.Cols("RetrofitCost").Index
        Dim colNotes As Integer = Me.gridSwitches.Cols("Notes").Index

        ' The source position in the switch list, not the grid row, is what the copy-down helpers
        ' use.
        Dim forIndex As Integer = Me.myMicrogrid.Switches.IndexOf(sw)
        ' A single sequential undo pack collects every change below, so the whole copy-down is
        ' undone as one step once it is pushed at the end.
        Dim undos As New UndoPack("Copy all selected items from " &
                                  sw.GetTypeAndIDString & " down to all switches below.",
                                  ICompoundUndoable.BehaviorType.Sequential)

        ' Each list-valued column is copied only when its index lies inside the selection's c1..c2
        ' range. For example, a selection covering columns 2 to 5 with the specifications column
        ' at 3 copies the specifications.
        If sels.c1 <= colSpec AndAlso sels.c2 >= colSpec Then
            Call CopySpecsDown(Of SwitchSpec, Switch)(Me.myMicrogrid.Switches, forIndex, True, undos)
        End If
        If sels.c1 <= colBaseSpec AndAlso sels.c2 >= colBaseSpec Then
            Call CopyBaselineSpecDown(Of SwitchSpec, Switch)(Me.myMicrogrid.Switches, forIndex, undos)
        End If
        If sels.c1 <= colFails AndAlso sels.c2 >= colFails Then
            Call CopyFailureModesDown(Of Switch)(Me.myMicrogrid.Switches, forIndex, True, undos)
        End If
        If sels.c1 <= colFrags AndAlso sels.c2 >= colFrags Then
            Call CopyFragilityCurvesDown(Of Switch)(Me.myMicrogrid.Switches, forIndex, True, undos)
        End If

        ' The scalar columns are not range-checked here. The column index and the selection go to
        ' UtilFuncs.DoCopyDown. Each setter writes through the undoable property overload, so
        ' every change lands in undos.
        Call Me.DoCopyDown(colRetCost, forIndex, Function(spec As Switch) spec.RetrofitCost,
                           Sub(spec As Switch, val As Decimal)
                               spec.RetrofitCost(undos) = val
                           End Sub)
        Call Me.DoCopyDown(colDefStat, forIndex, Function(spec As Switch) spec.DefaultState,
                           Sub(spec As Switch, val As Switch.DefaultStateEnum)
                               spec.DefaultState(undos) = val
                           End Sub)
        Call Me.DoCopyDown(colNotes, forIndex, Function(spec As Switch) spec.Notes,
                           Sub(spec As Switch, val As String)
                               spec.Notes(undos) = val
                           End Sub)
        ' Pushed after all columns have been processed, so the pack holds every change made above.
        UndoStack.Push(undos)

    End Sub

    Private Sub cmsSwitches_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsSwitches.Opening
        ' The copy-down menu opens only when CheckShouldCopyDown allows it and the selection
        ' reaches past the StringID column. If StringID is column 2 and the selection ends at
        ' column 2, the menu is canceled.
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, Me.gridSwitches)
        If Not e.Cancel Then
            If Me.gridSwitches.Selection.c2 <= Me.gridSwitches.Cols("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Handles providing tooltips for <see cref="gridSwitches"/> cells.
    ''' </summary>
    Private Sub gridSwitches_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridSwitches.MouseMove

        ' Cell tooltips come from SWTCH_PROP_DESC, which the shared constructor has filled
        ' beforehand.
        C1Common.UtilFuncs.HandleAllToolTip(Me.gridSwitches, SWTCH_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)

    End Sub

#Region "Unbound Grid Handling"

    Private Sub gridSwitches_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSwitches.GetUnboundValue

        Dim colUnrelMach As Integer = Me.gridSwitches.Cols("FailModes").Index
        Dim colSpec As Integer = Me.gridSwitches.Cols("SpecificationsCol").Index
        Dim colBaseSpec As Integer = Me.gridSwitches.Cols("BaselineSpecCol").Index
        Dim colFrags As Integer = Me.gridSwitches.Cols("FragCurves").Index

        Dim spec As Switch = GetBoundRowItem(Of Switch)(Me.gridSwitches, e.Row)

        ' The add-new row has no switch, so its unbound cells keep the value they were given.
        If spec Is Nothing Then
            Exit Sub
        End If

        If e.Col = colUnrelMach Then
            ' The failure mode cell shows a count phrase built from the switch's FailureModes
            ' count, not the modes themselves.
            e.Value = MakePluralPhrase("Failure Mode", spec.FailureModes.Count, False, True)
        ElseIf e.Col = colSpec Then
            Dim specs As IKeyedCollectionWithUndo(Of Guid, SwitchSpec) = spec.Specifications

            ' One specification shows its StringID. Several show a count, so 3 gives "3
            ' Specification Options". With none, the value is left as it came in.
            If specs.Count = 1 Then
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                e.Value = specs.Count & " Specification Options"
            End If
        ElseIf e.Col = colBaseSpec Then
            ' The baseline cell gets the baseline specification object itself, not a string.
            e.Value = spec.BaselineSpecification
        ElseIf e.Col = colFrags Then
            e.Value = MakePluralPhrase("Fragility", spec.FragilityCurves.Count, False, True)
        End If

    End Sub

#End Region

#Region "Editor Manager Functionality"

    Private Sub gridSwitches_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridSwitches.BeforeEdit

        Dim colSpecs As Integer = Me.gridSwitches.Cols("SpecificationsCol").Index
        Dim colBaseSpecs As Integer = Me.gridSwitches.Cols("BaselineSpecCol").Index
        Dim colFails As Integer = Me.gridSwitches.Cols("FailModes").Index
        Dim colFrags As Integer = Me.gridSwitches.Cols("FragCurves").Index

        Dim sw As Switch = GetBoundRowItem(Of Switch)(Me.gridSwitches, e.Row)

        ' The add-new row has no bound switch. The columns whose editors need one are blocked
        ' there; the other columns stay editable.
        If sw Is Nothing Then
            e.Cancel = (e.Col = colSpecs OrElse e.Col = colBaseSpecs OrElse e.Col = colFails OrElse e.Col = colFrags)
        ElseIf Not colSpecs = e.Col Then
            If colBaseSpecs = e.Col Then
                Me._specEditor.Switch = sw
                Me._specEditor.SelectBaselineSpec = True
            ElseIf colFails = e.Col Then
                Me._fmEditor.Unreliable = sw
            ElseIf colFrags = e.Col Then
                Me._fcEditor.Fragile = sw
            End If
        Else
            ' The specifications column uses the same spec editor in non-baseline mode. The flag
            ' must be reset here, because the baseline column may have left it True.
            Me._specEditor.Switch = sw
            Me._specEditor.SelectBaselineSpec = False
        End If

    End Sub

    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        ' Focus moves into the editor when the drop-down opens, so it accepts keyboard input at
        ' once.
        Me._specEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        Me._fcEditor.GrabFocus()
    End Sub

    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        ' After the drop-down closes, the cell text is recomputed by calling GetUnboundValue
        ' directly with fresh arguments. The result is written into the editor, so the cell shows
        ' the updated summary instead of the text from before the edit.
        Dim row As Integer = Me.gridSwitches.Row
        Dim curCol As Integer = Me.gridSwitches.Col
        Dim specCol As Integer = Me.gridSwitches.Cols("SpecificationsCol").Index
        Dim baseSpecCol As Integer = Me.gridSwitches.Cols("BaselineSpecCol").Index

        ' The check is needed because cddcSpecs is the editor for both spec columns. The recompute
        ' runs only when one of them is the current column.
        If curCol = specCol OrElse
                curCol = baseSpecCol Then

            Dim args As New UnboundValueEventArgs(row, curCol, Nothing)
            gridSwitches_GetUnboundValue(Me.gridSwitches, args)
            Me.cddcSpecs.Value = args.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        Me._fmEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = Me.gridSwitches.Row
        Dim curCol As Integer = Me.gridSwitches.Col

        ' Same recompute pattern as for specifications, limited to the fragility curves column.
        If curCol = Me.gridSwitches.Cols("FragCurves").Index Then

            Dim args As New UnboundValueEventArgs(row, curCol, Nothing)
            gridSwitches_GetUnboundValue(Me.gridSwitches, args)
            Me.cddcFragCurves.Value = args.Value

        End If
    End Sub

    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed

        Dim row As Integer = Me.gridSwitches.Row
        Dim curCol As Integer = Me.gridSwitches.Col

        ' Same recompute pattern, limited to the failure modes column, so the count phrase shown
        ' matches the edited list.
        If curCol = Me.gridSwitches.Cols("FailModes").Index Then

            Dim args As New UnboundValueEventArgs(row, curCol, Nothing)
            gridSwitches_GetUnboundValue(Me.gridSwitches, args)
            Me.cddcFailModes.Value = args.Value

        End If
    End Sub

#End Region

#Region "Tester classes"

    ''' <summary>
    ''' Checks switches for the wizard tree, both errors and to-do tasks, and single switches for
    ''' grid row markers. Each instance method forwards to a shared method, together with the
    ''' microgrid given at construction.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        ''' <inheritdoc cref="_mg"/>
        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub

        ''' <summary>
        ''' Returns the <paramref name="mg"/>, if not <c>Nothing</c>, against which to check 
        ''' errors.
        ''' </summary>
        Private ReadOnly _mg As Microgrid

        ''' <inheritdoc/>
        Public Overloads Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            ' The error entry test for the wizard, run against the stored microgrid.
            Return MyDataTester.ErrorTest(entry, _mg)
        End Function

        ''' <inheritdoc cref="TestSwitchNoFailModes"/>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            ' The wizard error check covers the whole switch list. Each switch is checked with
            ' TestSwitchNoFailModes, and the grid name and the "FailModes" column name are passed
            ' along.
            Return DataTester.ErrorTestUnreliables(Of Switch)(
                                        entry,
                                        mg.Switches,
                                        "gridSwitches",
                                        AddressOf TestSwitchNoFailModes,
                                        Nothing,
                                        "FailModes")
        End Function

        ''' <summary>
        ''' Collects all five checks into one log. The notes and StringID checks return entries that
        ''' are added here, while the other three checks write into errLog themselves.
        ''' </summary>
        Protected Shared Function TestSwitchNoFailModes(sw As Switch) As Log
            Dim errLog As New Log
            errLog.AddEntry(sw.CheckNotes())
            errLog.AddEntry(sw.CheckStringID())
            sw.CheckHasSpecifications(errLog)
            sw.CheckHasFailureModes(errLog)
            sw.CheckHasFragilityCurves(errLog)
            Return errLog
        End Function

        ''' <inheritdoc cref="TestSwitchNoFailModes"/>
        Public Shared Function Test(sw As Switch) As Log
            ' Used for the row error markers. It calls VerifyUsability, not the five-check list
            ' used for the wizard.
            Return sw.VerifyUsability(Nothing)
        End Function

        ''' <inheritdoc/>
        Public Overloads Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            ' The task entry test for the wizard, run against the stored microgrid.
            Return MyDataTester.TaskTest(entry, _mg)
        End Function

        ''' <summary>
        ''' See <see cref="MyDataTester"/>.
        ''' <br></br><br></br>
        ''' Searches "ToDo" notes.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            ' Looks at the whole switch list, with the same grid and column names as the error
            ' test.
            Return DataTester.TaskTestUnreliables(Of Switch)(entry,
                                          mg.Switches,
                                          "gridSwitches",
                                          Nothing,
                                          "FailModes")
        End Function

        ''' <summary>
        ''' See <see cref="MyDataTester"/>.
        ''' <br></br>
        ''' Searches "To Do" notes.
        ''' </summary>
        Public Shared Function TaskTest(sw As Switch) As Log
            ' Checks one switch's notes for to-do text.
            Return sw.CheckNotesForToDos(Nothing, True)
        End Function

    End Class

#End Region

End Class
