' Shows and edits the pipes of a water network in a FlexGrid bound to the network's pipe list,
' with drop-down editors for specifications, baseline specification, failure modes, fragility
' curves and the two end nodes. OnLoad binds the grid and attaches the editors to their columns.
' BeforeEdit loads the current row's pipe into the matching editor, and each DropDownClosed
' handler writes the choice back or re-reads the cell text through gridPipes_GetUnboundValue.
' Network add, remove and move events subscribe or unsubscribe per-pipe handlers and push the
' network's undo packs onto this form's stack. Keyboard copy, paste and delete, drag-to-reorder
' and the copy-down menu all change the network list or pipes directly, so their changes come back
' as events. The shared tooltip dictionary is rewritten on load, on network change and on
' unit-system change, and a nested tester supplies the wizard's error and to-do checks.
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Entities
Imports Common.Undoing
Imports Common.Entities.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.UtilFuncs
Imports Common.Wizard.GUI
Imports Common.Threading
Imports Common.GUI.Util
Imports Common.Util
Imports C1Common
Imports System.ComponentModel
Imports UnitSystem = Common.Units.Managed.System
Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.Controls.UtilFuncs

Partial Public Class frmWaterPipes
    Inherits MDTWaterNetForm

    ''' <summary>
    ''' Used by the remove-canceled handler to show why a deletion was refused, as an OK-style
    ''' dialog of 500 by 125. It is shared by all instances of the form.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As LogMessageManager = _
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
            New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' Counterpart of MMRemoveFailed, used by the add-canceled handler to show why an addition was
    ''' refused.
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As LogMessageManager =
        New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK,
            New System.Drawing.Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

    ''' <summary>
    ''' Empty list bound to the grid whenever it must let go of a network's pipes: before the
    ''' network changes and when the form closes. RebindPipeGrid also passes it as the second
    ''' source.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PIPE_SRC As New UIDObservableKeyedBindingList(Of WaterPipe)()

    ''' <summary>
    ''' Column name to tooltip text, read by gridPipes_MouseMove. Because it is Shared, rewriting
    ''' the Length entry from any instance changes the tooltip in every open instance.
    ''' </summary>
    Private Shared ReadOnly PIPE_PROP_DESC As Common.Collections.IDictionary(Of String, String) =
        New Common.Collections.Dictionary(Of String, String) From {
            {"FirstNodeCol", WaterPipe.FirstNodeDescription},
            {"SecondNodeCol", WaterPipe.SecondNodeDescription},
            {"Length", WaterPipe.LengthDescription(Nothing)}}

    ''' <summary>
    ''' Handed to both BeforeGridSort and AfterGridSort, so it links the two halves of a single grid
    ''' sort.
    ''' </summary>
    Private _pipeSortUndo As UndoableSort(Of WaterPipe)
    ''' <summary>
    ''' A single editor serves both SpecificationsCol and BaselineSpecCol through cddcSpecs.
    ''' BeforeEdit picks the mode through SelectBaselineSpec before each edit.
    ''' </summary>
    Private ReadOnly _specEditor As New ucPipeSpecSelector(False)
    ''' <summary>
    ''' Receives the row's pipe through Unreliable in BeforeEdit.
    ''' </summary>
    Private ReadOnly _fmEditor As New ucEditFailureModes()
    ''' <summary>
    ''' Receives the row's pipe through Fragile in BeforeEdit.
    ''' </summary>
    Private ReadOnly _fcEditor As New ucEditFragilityCurves()
    ''' <summary>
    ''' Shared by both node columns through the single cddcNodes control. OnLoad sets it to single
    ''' selection, and its network is set again whenever the form's network changes.
    ''' </summary>
    Private ReadOnly _nodeEditor As New ucWaterNodeSelector()
    ''' <summary>
    ''' Read only once, in OnLoad after binding, so a value set later is not applied to the grid.
    ''' </summary>
    Private _initSel As WaterPipe = Nothing
    ''' <summary>
    ''' Created in OnLoad for the Notes column and closed in OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Runs once for the type, before first use, adding the descriptions of the specification,
    ''' failure-mode and fragility columns under the noun "pipe" to the shared tooltip dictionary.
    ''' </summary>
    Shared Sub New()
        AddSpecifiedUnreliableColumnDescriptions(PIPE_PROP_DESC, "pipe")
    End Sub

    ''' <summary>
    ''' Gives the wizard a tester tied to one network, so its checks read that network's pipes.
    ''' </summary>
    Public Shared Function CreateDataTester(wn As WaterNetwork) As IWizardGridEntryTester
        Return New MyDataTester(wn)
    End Function

    ''' <summary>
    ''' TestEntry with a manager runs the error checks, and TestEntry without one runs the to-do
    ''' checks. The shared Test also feeds the grid's row error indicators.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        ''' <summary>
        ''' Runs TestPipeNoFailModes over every pipe in the network, reporting against the
        ''' "gridPipes" grid and the "FailModes" column.
        ''' </summary>
        Public Shared Function ErrorTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            Return ErrorTestUnreliables(entry,
                wn.Pipes,
                "gridPipes",
                AddressOf TestPipeNoFailModes,
                Nothing,
                "FailModes")
        End Function

        ''' <summary>
        ''' Every check runs even when an earlier one fails, so a pipe reports all of its problems
        ''' at once. CheckNotes and CheckStringID return entries that are added here, while the
        ''' other checks append into result themselves.
        ''' </summary>
        Protected Shared Function TestPipeNoFailModes(p As WaterPipe) As Log
            Dim result As Log = New Log()
            result.AddEntry(p.CheckNotes())
            result.AddEntry(p.CheckStringID())
            p.CheckHasFailureModes(result)
            p.CheckHasSpecifications(result)
            p.CheckHasFirstNode(result)
            p.CheckHasSecondNode(result)
            p.CheckNodesNotSame(result)
            p.CheckLength(result)
            Return result
        End Function

        ''' <summary>
        ''' Full usability check of one pipe. UpdateRowErrorIndicators calls it for each row.
        ''' </summary>
        Public Shared Function Test(p As WaterPipe) As Common.Logging.Log
            Return p.VerifyUsability(Nothing)
        End Function

        ''' <summary>
        ''' The manager argument is not used; the stored network is checked.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _wn)
        End Function

        Private ReadOnly _wn As WaterNetwork

        ''' <summary>
        ''' The overload without a manager runs the to-do checks rather than the error checks.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _wn)
        End Function

        ''' <summary>
        ''' Mirrors ErrorTest without a per-pipe callback.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, wn As WaterNetwork) As Log
            Return TaskTestUnreliables(entry,
                wn.Pipes,
                "gridPipes",
                Nothing,
                "FailModes")
        End Function

        ''' <summary>
        ''' Per-pipe to-do check, limited to the pipe's notes.
        ''' </summary>
        Public Shared Function TaskTest(p As WaterPipe) As Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>
        ''' The network is read-only, so one tester always checks the network it was created for.
        ''' </summary>
        Public Sub New(wn As WaterNetwork)
            _wn = wn
        End Sub
    End Class

    ''' <summary>
    ''' The base indicators are updated first, and the row results are then merged into the same
    ''' log, so the returned log holds both.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Must be set before the form loads to take effect.
    ''' </summary>
    Public WriteOnly Property InitialSelection() As WaterPipe
        Set(ib As WaterPipe)
            _initSel = ib
        End Set
    End Property

    ''' <summary>
    ''' Clears the base indicators first, then the row errors on gridPipes.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridPipes, True, False)
    End Sub

#Region "Grid events"

    ''' <summary>
    ''' Every constructor forwards to the matching base constructor and then builds the designer
    ''' controls. The grid stays unbound until OnLoad.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(wn As WaterNetwork)
        MyBase.New(wn)
        InitializeComponent()
    End Sub

    Public Sub New(wn As WaterNetwork, parent As Form)
        MyBase.New(wn, parent)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(wn As WaterNetwork, parent As Form, utils As SubformUtilities)
        MyBase.New(wn, parent, utils)
        InitializeComponent()
    End Sub

    Public Overrides Property WaterNetwork As WaterNetwork
        Get
            Return MyBase.WaterNetwork
        End Get
        Set(value As WaterNetwork)
            ' Binding the empty list first keeps the grid off the old network's pipes while the
            ' base switches networks.
            RebindGrid(gridPipes, EMPTY_PIPE_SRC, EMPTY_PIPE_SRC, AddressOf list_SortApplied)
            MyBase.WaterNetwork = value
            ' Binds to the new network's pipes; this reads myWaterNet.Pipes.
            RebindPipeGrid()
            ' With no network, the null-conditional passes Nothing, so the unit-free description
            ' is used.
            PIPE_PROP_DESC("Length") = WaterPipe.LengthDescription(value?.UnitSystem)
            ' Uses myWaterNet, which the base setter has just updated.
            _nodeEditor.WaterNetwork = myWaterNet
        End Set
    End Property

    ''' <summary>
    ''' Order matters: the grid is initialised and bound before the initial selection and
    ''' auto-sizing, since both need the rows to exist. The editors are attached to the columns
    ''' afterwards.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        PIPE_PROP_DESC("Length") = WaterPipe.LengthDescription(myWaterNet?.UnitSystem)
        DefaultInitializeGrid(gridPipes, True, True)
        RebindPipeGrid()
        If _initSel IsNot Nothing Then SelectAndScrollToRow(gridPipes, _initSel)

        Dim firstNodeCol As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridPipes.Cols("SecondNodeCol").Index
        gridPipes.AutoSizeCol(firstNodeCol)
        gridPipes.AutoSizeCol(secondNodeCol)
        ' Shows the InitialStatus enum values by their names.
        gridPipes.Cols("InitialStatus").DataMap = GetEnumDataMap(Of WaterPipe.Status)("Name")

        cddcSpecs.DropDownForm = _specEditor
        cddcFailModes.DropDownForm = _fmEditor
        cddcFragCurves.DropDownForm = _fcEditor
        _nodeEditor.SelectionMode = ucWaterNodeSelector.SelectionModeEnum.Single
        cddcNodes.DropDownForm = _nodeEditor
        _nodeEditor.WaterNetwork = myWaterNet

        ' The same controls serve two columns each: cddcSpecs for specifications and baseline,
        ' cddcNodes for both ends. BeforeEdit configures them for the column being edited.
        gridPipes.Cols("FragCurves").Editor = cddcFragCurves
        gridPipes.Cols("FailModes").Editor = cddcFailModes
        gridPipes.Cols("SpecificationsCol").Editor = cddcSpecs
        gridPipes.Cols("FirstNodeCol").Editor = cddcNodes
        gridPipes.Cols("SecondNodeCol").Editor = cddcNodes
        gridPipes.Cols("BaselineSpecCol").Editor = cddcSpecs

        _notesBinder = New FlexGridNoteEditorTie(gridPipes, "Notes")
    End Sub

    ''' <summary>
    ''' After the base closes, the grid is bound to the empty list, then every editor and the notes
    ''' tie are closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        RebindGrid(gridPipes, EMPTY_PIPE_SRC, EMPTY_PIPE_SRC, AddressOf list_SortApplied)
        _specEditor.Close()
        _fmEditor.Close()
        _fcEditor.Close()
        _nodeEditor.Close()
        _notesBinder.Close()
    End Sub

    ' So this form only takes care of events from the network and from pipes
    ' themselves
    Protected Overrides Sub AddWaterNetHandlers()
        ' Base subscriptions come first, then the per-pipe ones.
        MyBase.AddWaterNetHandlers()

        ' Subscribe to every pipe in the network
        If myWaterNet IsNot Nothing Then
            ExecuteForEach(Of WaterPipe)(myWaterNet.Pipes, AddressOf AddPipeHandlers, 500)
            ' Subscribes this form to the network's UnitSystem value changes.
            AddAllValueChangeEvents(myWaterNet, Me, "UnitSystem")
        End If

    End Sub

    Protected Overrides Sub RemoveWaterNetHandlers()
        MyBase.RemoveWaterNetHandlers()

        If myWaterNet IsNot Nothing Then
            ' Mirrors AddWaterNetHandlers, unsubscribing every pipe and the UnitSystem events.
            ExecuteForEach(Of WaterPipe)(myWaterNet.Pipes, AddressOf RemovePipeHandlers, 500)
            RemoveAllValueChangeEvents(myWaterNet, Me, "UnitSystem")
        End If

    End Sub

    ' Now, these are the handlers we add to each PIPE that we are subscribed to.
    Protected Overridable Sub AddPipeHandlers(p As WaterPipe)
        ' Must stay one-to-one with RemovePipeHandlers so that a removed pipe or a detached
        ' network stops raising events into this form. It runs for existing pipes and for each
        ' newly added one.
        If p Is Nothing Then Return
        MyBase.AddUnreliableHandlers(p)
        MyBase.AddFragileHandlers(p)
        AddAllListChangeEvents(p, Me, "Specification")
        AddAllAffiliatedValueEvents(p, Me)
    End Sub

    ''' <summary>
    ''' Undoes exactly the subscriptions made in AddPipeHandlers.
    ''' </summary>
    Protected Overridable Sub RemovePipeHandlers(p As WaterPipe)
        If p Is Nothing Then Return
        RemoveUnreliableHandlers(p)
        RemoveFragileHandlers(p)
        RemoveAllListChangeEvents(p, Me, "Specification")
        RemoveAllAffiliatedValueEvents(p, Me)
    End Sub

    Protected Overrides Sub OnAfterRedo(e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Once the base has applied the redo, any cell edit still open in the grid is ended.
        gridPipes.FinishEditing()
    End Sub
    Protected Overrides Sub OnAfterUndo(e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Same as after redo: ends any open cell edit once the undo has been applied.
        gridPipes.FinishEditing()
    End Sub

    ''' <summary>
    ''' The design options are copied again at each opening, so the editor sees the network's
    ''' current options.
    ''' </summary>
    Private Sub cddcNodes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcNodes.DropDownOpened
        _nodeEditor.IncludedDesignOptions = myWaterNet.DesignOptions
        _nodeEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Acts only when the current cell is a node column. The first selected node is written to the
    ''' pipe; with nothing selected, FirstOrDefault gives Nothing and the node is cleared. The
    ''' display text is then read back into the control, and the row is redrawn.
    ''' </summary>
    Private Sub cddcNodes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcNodes.DropDownClosed
        Dim firstNodeIndex As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeIndex As Integer = gridPipes.Cols("SecondNodeCol").Index

        Dim row As Integer = gridPipes.Row
        Dim col As Integer = gridPipes.Col

        If (col = firstNodeIndex OrElse col = secondNodeIndex) Then
            Dim pipe As WaterPipe = gridPipes.GetBoundRowItem(Of WaterPipe)(row)
            Dim args As UnboundValueEventArgs
            If pipe IsNot Nothing Then
                If col = firstNodeIndex Then
                    pipe.FirstNode = _nodeEditor.Selections.FirstOrDefault()
                ElseIf col = secondNodeIndex Then
                    pipe.SecondNode = _nodeEditor.Selections.FirstOrDefault()
                End If
                ' Reuses the unbound-value handler, so the control shows exactly what the cell
                ' will show.
                args = New UnboundValueEventArgs(row, col, Nothing)
                gridPipes_GetUnboundValue(gridPipes, args)
                cddcNodes.Value = args.Value
                gridPipes.Rows(row).Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A moved pipe is passed to the generic property-changed handler for the network.
    ''' </summary>
    Private Sub myWaterNet_MovedWaterPipe(sender As WaterNetwork, args As MovedListItemWithUndoEventArgs(Of WaterPipe)) Handles myWaterNet.MovedWaterPipe
        entity_ChangedProp_ForAll(Of WaterNetwork)(sender, args)
    End Sub

    Private Sub myWaterNet_MoveWaterPipeCanceled(sender As WaterNetwork, args As MoveListItemCanceledEventArgs(Of WaterPipe)) Handles myWaterNet.MoveWaterPipeCanceled
        ' A refused move is passed to the generic change-canceled handler.
        Me.entity_ChangePropCanceled(Of WaterNetwork)(sender, args)
    End Sub

    Private Sub myWaterNet_ChangedUnitSystem(sender As WaterNetwork, args As ModifiedValueWithUndoEventArgs(Of UnitSystem)) Handles myWaterNet.ChangedUnitSystem
        ' Keeps the shared Length tooltip in step with the new unit system.
        PIPE_PROP_DESC("Length") = WaterPipe.LengthDescription(myWaterNet?.UnitSystem)
    End Sub

    ''' <summary>
    ''' Needs a non-Nothing network, because it reads myWaterNet.Pipes.
    ''' </summary>
    Private Sub RebindPipeGrid()
        RebindGrid(gridPipes,
                   myWaterNet.Pipes,
                   EMPTY_PIPE_SRC,
                   AddressOf list_SortApplied)
    End Sub

    Private Sub gridPipes_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridPipes.BeforeDragRow
        ' The grid's own row move is cancelled and the network list is reordered instead. Grid
        ' rows become list indices by subtracting the fixed rows: with one header row, dragging
        ' grid row 3 to row 1 moves list item 2 to 0.
        e.Cancel = True
        Dim firstRow As Integer = gridPipes.Rows.Fixed
        myWaterNet.Pipes.Move(e.Row - firstRow, e.Position - firstRow)
    End Sub

    Private Sub gridPipes_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPipes.BeforeSort
        ' The column caption and the noun "pipe" are passed along with the grid and the sort
        ' record.
        BeforeGridSort(Of WaterPipe)(gridPipes, _pipeSortUndo, "pipe", gridPipes.Cols(e.Col).Caption)
    End Sub

    Private Sub gridPipes_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridPipes.AfterSort
        ' Completes the sort started in gridPipes_BeforeSort, using the same record.
        Me.AfterGridSort(Of WaterPipe)(gridPipes, _pipeSortUndo)
    End Sub


    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Use this to easily reuse logs from redundant checks.
        ValidateLog(errLog)
        ' Each bound pipe is checked with MyDataTester.Test, and the row results are merged into
        ' the given log.
        Return errLog.Merge(UpdateRowErrors(gridPipes, Function(e As WaterPipe) MyDataTester.Test(e), True, False))
    End Function

#End Region

#Region "Network Events"

    Private Sub myWaterNet_AddedWaterPipe(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterPipe)) Handles myWaterNet.AddedWaterPipe
        ' The new pipe is subscribed before the network's undo pack is pushed, so this form's
        ' stack can undo the addition.
        AddPipeHandlers(args.Item)
        ' The canceled handlers set this same indexed property with the third argument False.
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myWaterNet_AddWaterPipeCanceled(sender As WaterNetwork, args As ModifyListCanceledEventArgs(Of WaterPipe)) Handles myWaterNet.AddWaterPipeCanceled
        ' Shows the network's reasons for refusing the addition, using MMAddFailed.
        Me.DisplayCancellationReasons(args, MMAddFailed, True)
        Me(False, True, False, True) = True
    End Sub
    Private Sub myWaterNet_RemovedWaterPipe(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterPipe)) Handles myWaterNet.RemovedWaterPipe
        ' The pipe is unsubscribed first, then the removal's undo pack is pushed.
        RemovePipeHandlers(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
    End Sub
    Private Sub myWaterNet_RemoveWaterPipeCanceled(sender As WaterNetwork, args As ModifyListCanceledEventArgs(Of WaterPipe)) Handles myWaterNet.RemoveWaterPipeCanceled
        ' Shows the network's reasons for refusing the removal, using MMRemoveFailed.
        Me.DisplayCancellationReasons(args, MMRemoveFailed, True)
        Me(False, True, False, True) = True
    End Sub
    ''' <summary>
    ''' Delete first tries to remove whole selected pipes. Only when none are removed does it clear
    ''' the node cells, then the specifications, failure modes and fragility curves inside the
    ''' selection.
    ''' </summary>
    Private Sub gridPipes_KeyDown(sender As Object, e As KeyEventArgs) Handles gridPipes.KeyDown
        Dim ctrl As Boolean = e.Control
        If ctrl AndAlso e.KeyCode = Keys.C Then
            ' Copy all selected pipes to the clipboard
            CopySelectedItemsToClipboard(e)

        ElseIf ctrl AndAlso e.KeyCode = Keys.V Then
            ' Paste all items from the clipboard into the grid if
            ' the paste "makes sense", i.e. if no important info is lost
            PasteSelectedItemsFromClipboard(e)

        ElseIf e.KeyCode = Keys.Delete Then
            ' First delete selected pipes
            If DeleteSelectedItems(Of Guid, WaterPipe)(gridPipes, myWaterNet.Pipes,
                                                       EachWordUpper(GetTypeName(Of WaterPipe)("Name")),
                                                       myWaterNet.GetTypeAndIDString,
                                                       Nothing,
                                                       True) > 0 Then
                ' Whole pipes were removed, so no cell-level clearing is done.
                e.Handled = True
            Else
                ' At this point, no pipes have been deleted.  So let's delete nodes here.

                Dim firstNodeIndex As Integer = gridPipes.Cols("FirstNodeCol").Index
                Dim secondNodeIndex As Integer = gridPipes.Cols("SecondNodeCol").Index
                Dim selection As CellRange = gridPipes.Selection
                Dim firstNodeSelected As Boolean = selection.ContainsCol(firstNodeIndex)
                Dim secondNodeSelected As Boolean = selection.ContainsCol(secondNodeIndex)
                Dim nodeSelected As Boolean = firstNodeSelected OrElse secondNodeSelected
                ' True only when the selection starts at FirstNodeCol and ends at SecondNodeCol.
                ' The undo text then names the node columns; otherwise a generic label is used.
                Dim allSelected As Boolean = selection.c1 = firstNodeIndex AndAlso selection.c2 = secondNodeIndex
                Dim selPipes As IReadOnlyCollection(Of WaterPipe) = gridPipes.GetSelectedBoundRowItems(Of WaterPipe)(False)
                Dim up As UndoPack = Nothing

                If nodeSelected Then
                    If Not allSelected Then
                        ' With a single selected pipe, the description is left empty.
                        up = New UndoPack(If(selPipes.Count > 1, "Clear multiple properties from multiple pipes.", String.Empty))
                    Else
                        Dim theString As String
                        If firstNodeSelected AndAlso secondNodeSelected Then
                            theString = "both nodes"
                        ElseIf firstNodeSelected Then
                            theString = "first node"
                        Else
                            theString = "second node"
                        End If
                        up = New UndoPack(If(selPipes.Count > 1, "Clear " & theString & " from multiple pipes.", String.Empty))
                    End If

                    ' Every clear goes into up, so the clears across all selected pipes undo as
                    ' one step.
                    For Each p As WaterPipe In selPipes
                        If firstNodeSelected Then
                            p.FirstNode(up) = Nothing
                        End If
                        If secondNodeSelected Then
                            p.SecondNode(up) = Nothing
                        End If
                    Next
                    e.Handled = True
                End If

                ' Then delete selected specifications, failure modes, or fragility curves.
                e.Handled = OnDeleteFromSpecifiedUnreliableGrid(Of WaterPipeSpec, WaterPipe)(gridPipes,
                                                                                       myWaterNet.Pipes,
                                                                                       "Pipe",
                                                                                       myWaterNet.GetTypeAndIDString,
                                                                                       up,
                                                                                       "SpecificationsCol",
                                                                                       "FailModes",
                                                                                       "FragCurves") > 0 OrElse e.Handled
            End If
        End If
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        ' Pastes into the network's pipe list through the grid and reports problems through
        ' MMPasteErrors. The key is marked handled whatever the outcome.
        PasteItemsFromClipboard(Of Guid, WaterPipe)(myWaterNet.Pipes,
                                                             gridPipes,
                                                             True,
                                                             EachWordUpper(GetTypeName(Of WaterPipe)("Name")),
                                                             myWaterNet.GetTypeAndIDString,
                                                             MMPasteErrors,
                                                             myWaterNet)
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        ' The key is marked handled only when pipes are selected, so Ctrl+C on an empty selection
        ' passes on to the grid.
        Dim p As IReadOnlyCollection(Of WaterPipe) = gridPipes.GetSelectedBoundRowItems(Of WaterPipe)(True)
        If p.Count > 0 Then
            CopyItemsToClipboard(p, "Archive", Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub gridPipes_MouseMove(sender As Object, e As MouseEventArgs) Handles gridPipes.MouseMove
        ' Tooltips come from the shared PIPE_PROP_DESC, so they reflect the latest Length
        ' description.
        HandleAllToolTip(gridPipes, PIPE_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Supplies the text of the unbound columns. The drop-down closed handlers also call it
    ''' directly to set their control values, so all of them show the same text.
    ''' </summary>
    Private Sub gridPipes_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridPipes.GetUnboundValue
        Dim firstNodeCol As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridPipes.Cols("SecondNodeCol").Index
        Dim specCol As Integer = gridPipes.Cols("SpecificationsCol").Index
        Dim fmCol As Integer = gridPipes.Cols("FailModes").Index
        Dim specBaseCol As Integer = gridPipes.Cols("BaselineSpecCol").Index
        Dim fcCol As Integer = gridPipes.Cols("FragCurves").Index

        Dim p As WaterPipe = gridPipes.GetBoundRowItem(Of WaterPipe)(e.Row)
        ' Rows with no pipe behind them stay blank.
        If p Is Nothing Then Return
        If e.Col = firstNodeCol Then
            e.Value = p.FirstNode
        ElseIf e.Col = secondNodeCol Then
            e.Value = p.SecondNode
        ElseIf e.Col = specCol Then
            Dim specs As IKeyedCollectionWithUndo(Of Guid, WaterPipeSpec) = p.Specifications
            ' One specification shows its StringID, and three show "3 Specification Options". With
            ' none, Value is left unset.
            If specs.Count = 1 Then
                e.Value = specs(0).StringID
            ElseIf specs.Count > 1 Then
                e.Value = specs.Count & " Specification Options"
            End If
        ElseIf e.Col = fmCol Then
            e.Value = MakePluralPhrase("Failure Mode", p.FailureModes.Count, False, True)
        ElseIf e.Col = specBaseCol Then
            e.Value = p.BaselineSpecification
        ElseIf e.Col = fcCol Then
            e.Value = MakePluralPhrase("Fragility", p.FragilityCurves.Count, False, True)
        End If

    End Sub

    ''' <summary>
    ''' Loads the row's pipe into the editor for the column about to be edited. Both specification
    ''' columns use one editor, told through SelectBaselineSpec which mode applies.
    ''' </summary>
    Private Sub gridPipes_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridPipes.BeforeEdit
        Dim specCol As Integer = gridPipes.Cols("SpecificationsCol").Index
        Dim specBaseCol As Integer = gridPipes.Cols("BaselineSpecCol").Index
        Dim fmCol As Integer = gridPipes.Cols("FailModes").Index
        Dim firstNodeCol As Integer = gridPipes.Cols("FirstNodeCol").Index
        Dim secondNodeCol As Integer = gridPipes.Cols("SecondNodeCol").Index
        Dim fcCol As Integer = gridPipes.Cols("FragCurves").Index

        Dim p As WaterPipe = gridPipes.GetBoundRowItem(Of WaterPipe)(e.Row)

        If p Is Nothing Then
            ' With no pipe behind the row, editing is blocked for the spec, baseline, failure mode,
            ' fragility and both node columns, since their dropdowns need a pipe to work on.
            e.Cancel = e.Col = specCol OrElse e.Col = specBaseCol OrElse e.Col = fmCol OrElse e.Col = fcCol OrElse e.Col = firstNodeCol OrElse e.Col = secondNodeCol
        Else
            If specCol = e.Col Then
                _specEditor.WaterPipe = p
                _specEditor.SelectBaselineSpec = False
            ElseIf specBaseCol = e.Col Then
                _specEditor.WaterPipe = p
                _specEditor.SelectBaselineSpec = True
            ElseIf fmCol = e.Col Then
                _fmEditor.Unreliable = p
            ElseIf firstNodeCol = e.Col Then
                ' Capacity one matches single selection. The list stays empty when the pipe has no
                ' first node, so the editor opens with nothing selected.
                Dim nodes As New Common.Collections.List(Of IWaterNode)(1)
                If p IsNot Nothing AndAlso p.HasFirstNode Then
                    nodes.Add(p.FirstNode)
                End If
                _nodeEditor.SetIncludeValues(True, True, True, True, True)
                _nodeEditor.Selections = nodes
            ElseIf secondNodeCol = e.Col Then
                ' Same as the first node, for the second node.
                Dim nodes As New Common.Collections.List(Of IWaterNode)(1)
                If p IsNot Nothing AndAlso p.HasSecondNode Then
                    nodes.Add(p.SecondNode)
                End If
                _nodeEditor.SetIncludeValues(True, True, True, True, True)
                _nodeEditor.Selections = nodes
            ElseIf fcCol = e.Col Then
                _fcEditor.Fragile = p
            End If
        End If

    End Sub

    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        ' Gives keyboard focus to the editor as soon as it opens.
        _specEditor.GrabFocus()
    End Sub

    Private Sub cddcFragCurves_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFragCurves.DropDownOpened
        _fcEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' The editor was given the pipe itself, so the cell text is read back from the pipe rather
    ''' than from the editor.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridPipes.Row
        Dim col As Integer = gridPipes.Col
        Dim specCol As Integer = gridPipes.Cols("SpecificationsCol").Index
        Dim specBaseCol As Integer = gridPipes.Cols("BaselineSpecCol").Index
        If col = specCol OrElse col = specBaseCol Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridPipes_GetUnboundValue(gridPipes, args)
            cddcSpecs.Value = args.Value
        End If
    End Sub

    Private Sub cddcFailModes_DropDownOpened(sender As Object, e As EventArgs) Handles cddcFailModes.DropDownOpened
        _fmEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Refreshes the failure-mode count text from the pipe after editing.
    ''' </summary>
    Private Sub cddcFailModes_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFailModes.DropDownClosed
        Dim row As Integer = gridPipes.Row
        Dim col As Integer = gridPipes.Col
        If col = gridPipes.Cols("FailModes").Index Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridPipes_GetUnboundValue(gridPipes, args)
            cddcFailModes.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the fragility count text from the pipe after editing.
    ''' </summary>
    Private Sub cddcFragCurves_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcFragCurves.DropDownClosed
        Dim row As Integer = gridPipes.Row
        Dim col As Integer = gridPipes.Col
        If col = gridPipes.Cols("FragCurves").Index Then
            Dim args As New UnboundValueEventArgs(row, col, Nothing)
            gridPipes_GetUnboundValue(gridPipes, args)
            cddcFragCurves.Value = args.Value
        End If
    End Sub

    ''' <summary>
    ''' Takes its source from the current row's pipe and hands the whole selection to
    ''' UtilFuncs.DoCopyDown, which decides whether forCol is in range.
    ''' </summary>
    Private Sub DoCopyDown(Of ValT)(forCol As Integer, li As Integer, valGet As Func(Of WaterPipe, ValT), specSet As Action(Of WaterPipe, ValT))
        UtilFuncs.DoCopyDown(gridPipes.GetBoundRowItem(Of WaterPipe)(gridPipes.Row),
                   myWaterNet.Pipes,
                   gridPipes.Selection,
                   forCol, li, valGet, specSet)
    End Sub

    ''' <summary>
    ''' The current row's pipe is the source. Each selected list column is copied down from its
    ''' index, and the scalar columns go through DoCopyDown, which checks the selection itself.
    ''' Every change lands in one pack that is pushed once, so a single undo reverts the whole copy
    ''' down.
    ''' </summary>
    Private Sub cmsItemCopyDown_Click(sender As Object, e As EventArgs) Handles cmsItemCopyDown.Click
        Dim up As UndoPack ' for the whole copying process
        Dim p As WaterPipe = gridPipes.GetBoundRowItem(Of WaterPipe)(gridPipes.Row)
        If p IsNot Nothing Then
            Dim sel As CellRange = gridPipes.Selection
            Dim specCol As Integer = gridPipes.Cols("SpecificationsCol").Index
            Dim specBaseCol As Integer = gridPipes.Cols("BaselineSpecCol").Index
            Dim fmCol As Integer = gridPipes.Cols("FailModes").Index
            Dim fcCol As Integer = gridPipes.Cols("FragCurves").Index
            Dim firstNodeCol As Integer = gridPipes.Cols("FirstNodeCol").Index
            Dim secondNodeCol As Integer = gridPipes.Cols("SecondNodeCol").Index
            Dim retrofitCostCol As Integer = gridPipes.Cols("RetrofitCost").Index
            Dim lengthCol As Integer = gridPipes.Cols("Length").Index
            Dim notesCol As Integer = gridPipes.Cols("Notes").Index
            ' The source's position in the network list, where the copying starts.
            Dim li As Integer = myWaterNet.Pipes.IndexOf(p)
            up = New UndoPack("Copy all selected items from " & p.GetTypeAndIDString() & " down to all pipes below.", ICompoundUndoable.BehaviorType.Sequential)

            ' A column is copied when it lies inside the selection: with c1 4, c2 7 and specCol 5,
            ' then 4 <= 5 and 7 >= 5 hold.
            If sel.c1 <= specCol AndAlso sel.c2 >= specCol Then
                CopySpecsDown(Of WaterPipeSpec, WaterPipe)(myWaterNet.Pipes, li, True, up)
            End If

            If sel.c1 <= specBaseCol AndAlso sel.c2 >= specBaseCol Then
                CopyBaselineSpecDown(Of WaterPipeSpec, WaterPipe)(myWaterNet.Pipes, li, up)
            End If

            If sel.c1 <= fmCol AndAlso sel.c2 >= fmCol Then
                CopyFailureModesDown(Of WaterPipe)(myWaterNet.Pipes, li, True, up)
            End If

            If sel.c1 <= fcCol AndAlso sel.c2 >= fcCol Then
                CopyFragilityCurvesDown(Of WaterPipe)(myWaterNet.Pipes, li, True, up)
            End If
            ' Each setter writes through the indexed property with up, so the change is recorded
            ' in the shared pack.
            DoCopyDown(retrofitCostCol, li,
                       Function(spec As WaterPipe) spec.RetrofitCost,
                       Sub(spec As WaterPipe, val As Decimal) spec.RetrofitCost(up) = val)
            DoCopyDown(lengthCol, li,
                       Function(spec As WaterPipe) spec.Length,
                       Sub(spec As WaterPipe, val As Double) spec.Length(up) = val)
            DoCopyDown(firstNodeCol, li,
                           Function(spec As WaterPipe) spec.FirstNode,
                           Sub(spec As WaterPipe, val As IWaterNode) spec.FirstNode(up) = val)
            DoCopyDown(secondNodeCol, li,
                           Function(spec As WaterPipe) spec.SecondNode,
                           Sub(spec As WaterPipe, val As IWaterNode) spec.SecondNode(up) = val)
            DoCopyDown(notesCol, li,
                           Function(spec As WaterPipe) spec.Notes,
                           Sub(spec As WaterPipe, val As String) spec.Notes(up) = val)
            ' Pushed only when a source pipe exists, since up is created in this branch.
            UndoStack.Push(up)
        End If
    End Sub

    Private Sub cmsPipes_Opening(sender As Object, e As CancelEventArgs) Handles cmsPipes.Opening
        ' The menu opens only when CheckShouldCopyDown allows it.
        e.Cancel = Not CheckShouldCopyDown(Me, gridPipes)
        If e.Cancel Then Return
        ' Also cancelled when the selection ends at or before StringID. With StringID at index 1,
        ' a selection with c2 of 1 cancels the menu.
        If gridPipes.Selection.c2 <= gridPipes.Cols("StringID").Index Then
            e.Cancel = True
            Return
        End If
    End Sub
#End Region

End Class
