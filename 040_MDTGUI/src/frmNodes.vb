' Binds a grid to the current microgrid's node list and turns grid gestures (drag-reorder, column
' sort, copy, paste, delete, copy-down) into operations on that list. The form then reacts to the
' microgrid's add, remove and move events by registering node handlers, flagging itself and
' pushing each undo pack onto the undo stack. Removing a node takes two steps: RemovingNode
' records the assets tied only to that node while it still exists, and RemovedNode uses that set
' to prompt about dangling assets and then clears it. Whenever the microgrid changes or the form
' closes, the grid is pointed at a shared empty list so it lets go of the old node list. A nested
' tester checks every node and tags each problem with its list index so the wizard can lead back
' to the matching grid row.
Imports MDT
Imports Common.Util
Imports System.ComponentModel
Imports Common.Wizard.GUI
Imports Common.Math
Imports Common.Units
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.Links
Imports Common.Undoing
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Geography
Imports Common.GUI.GoDiagram.GoImplementation
Imports Common.Math.Complex
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid

''' <summary>
''' Form used to edit the nodes in a microgrid.
''' </summary>
Public Class frmNodes
    Inherits MDTMicrogridForm

    ''' <summary>
    ''' Shared by all instances; the canceled-add and canceled-remove handlers use these to show why
    ''' an operation was refused, and the dangling-assets dialog is given more height than the other
    ''' two.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                          New Size(500, 125),
                                                          Nothing, "", "", -1, True, False,
                                                          "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                     New Size(500, 125),
                                                     Nothing, "", "", -1, True, False,
                                                     "Addition Failed")
    Protected Shared ReadOnly MMDanglingAssets As New Common.Logging.GUI.LogMessageManager(MDTForm.PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK,
                                                                     New Size(500, 350),
                                                                     Nothing, "", "", -1, True, False,
                                                                     "Dangling Assets")

#Region "Shared Variables"
    ''' <summary>
    ''' Shared empty placeholder that is bound whenever the grid must be detached from a real node
    ''' list, when the microgrid is swapped or the form closes.
    ''' </summary>
    Private Shared ReadOnly EMPTY_NODE_SRC As New UIDObservableKeyedBindingList(Of Node)
    ''' <summary>
    ''' Filled once by the shared constructor and read by the MouseMove handler to supply column
    ''' tooltips.
    ''' </summary>
    Private Shared ReadOnly NODE_PROP_DESC As Common.Collections.IDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String)


    Shared Sub New()
        UtilFuncs.AddEntityColumnDescriptions(NODE_PROP_DESC,
                                      "node")
    End Sub

#End Region

#Region "Member Variables"


    ''' <summary>
    ''' Passed to both the BeforeSort and AfterSort handlers, which bracket one column sort.
    ''' </summary>
    Private _nodeSortUndo As UndoableSort(Of Node)

    ''' <summary>
    ''' Set only by RemovingNode when no undo transaction is open, then read and reset to Nothing by
    ''' RemovedNode, so inside a transaction RemovedNode receives Nothing here.
    ''' </summary>
    Private _dangleList As Common.Collections.HashSet(Of Common.Entities.IEntity)

    Public Overrides Property Microgrid As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(ByVal value As Microgrid)
            ' Unbinds before the base class swaps the microgrid and rebinds afterwards, so the
            ' grid is not attached to the outgoing microgrid's node list during the swap.
            C1Common.FlexGrid.UtilFuncs.RebindGrid(gridNodes, EMPTY_NODE_SRC, EMPTY_NODE_SRC, AddressOf list_SortApplied)
            MyBase.Microgrid = value
            RebindNodeGrid()
        End Set
    End Property

    ''' <summary>
    ''' Read only in OnLoad, so it has to be set before the form loads to have any effect.
    ''' </summary>
    Private _initSel As Node = Nothing

    ''' <summary>
    ''' Allows you to specify a node which should be selected when the
    ''' form is loaded.
    ''' </summary>
    Public WriteOnly Property InitialSelection As Node
        Set(value As Node)
            _initSel = value
        End Set
    End Property

    ''' <summary>
    ''' Created in OnLoad and closed in OnFormClosed; it ties the Notes column to a note editor.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie
#End Region

#Region "Constructors"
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

    Public Sub New(mg As Microgrid,
                   parent As Form)
        MyBase.New(mg, parent)
        InitializeComponent()
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
    End Sub

    Public Sub New(mg As MicroGrid,
                   parent As Form,
                   utils As SubformUtilities)
        MyBase.New(mg, parent, utils)
        InitializeComponent()
    End Sub
#End Region

#Region "Base Class Methods"
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The grid is set up before binding, and the initial selection is applied after binding
        ' because the node's row has to exist before it can be found and scrolled to.
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridNodes,
                                                         True,
                                                         True)
        RebindNodeGrid()


        If Not _initSel Is Nothing Then
            UtilFuncs.SelectAndScrollToRow(Of Node)(gridNodes, _initSel)

        End If
        _notesBinder = New FlexGridNoteEditorTie(gridNodes,
                                                 "Notes")
        ' The two voltage columns are merged and formatted after binding, once the columns exist.
        UtilFuncs.MergeDownAllHeaderCells(gridNodes, "RealVoltage", "ReactiveVoltage")
        UtilFuncs.MergeAndFormatVoltageCells(gridNodes, "RealVoltage", "ReactiveVoltage")
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Points the grid at the empty placeholder so it no longer holds the microgrid's node list
        ' once the form is closed.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridNodes, EMPTY_NODE_SRC, EMPTY_NODE_SRC, AddressOf list_SortApplied)
        _notesBinder.Close()
    End Sub

    Protected Overrides Sub AddMicrogridHandlers()
        MyBase.AddMicrogridHandlers()

        If (Not myMicrogrid Is Nothing) Then
            ' Every existing node gets its value handlers here, while nodes added later get them
            ' in the AddedNode handler.
            Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Nodes, AddressOf AddNodeHandlers, 500)
        End If
    End Sub

    Protected Overrides Sub RemoveMicrogridHandlers()
        MyBase.RemoveMicrogridHandlers()
        If (Not myMicrogrid Is Nothing) Then
            Common.Threading.UtilFuncs.ExecuteForEach(myMicrogrid.Nodes, AddressOf RemoveNodeHandlers, 500)
        End If
    End Sub
    ''' <summary>
    ''' Adds entity handlers for a node.
    ''' </summary>
    ''' <param name="n">The node for which handlers should be added.</param>
    Protected Overridable Sub AddNodeHandlers(ByVal n As Node)
        ' Registers this form for the node's value-change events so edits made anywhere are seen
        ' here.
        UtilFuncs.AddAllAffiliatedValueEvents(n, Me)

    End Sub

    Protected Overridable Sub RemoveNodeHandlers(ByVal n As Node)
        UtilFuncs.RemoveAllAffiliatedValueEvents(n, Me)
    End Sub

    Protected Overrides Sub OnAfterRedo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterRedo(e)
        ' Ends any open cell edit so the editor does not keep showing a value the redo has just
        ' replaced.
        gridNodes.FinishEditing()
    End Sub


    Protected Overrides Sub OnAfterUndo(ByVal e As UndoableEventArgs)
        MyBase.OnAfterUndo(e)
        ' Same reason as after redo: an open editor would otherwise still hold the value from
        ' before the undo.
        gridNodes.FinishEditing()
    End Sub
#End Region

#Region "Entity-specific Event Handlers"

#Region "Node"
#Region "Grid Events"

#Region "Node Movement"
    Private Sub myMicrogrid_MovedNode(sender As Microgrid, args As MovedListItemWithUndoEventArgs(Of Node)) Handles myMicrogrid.MovedNode
        ' A move is treated like a property change on the microgrid and goes through the shared
        ' changed-property handler.
        entity_ChangedProp_ForAll(sender, args)
    End Sub

    Private Sub myMicrogrid_MoveNodeCanceled(sender As Microgrid, args As MoveListItemCanceledEventArgs(Of Node)) Handles myMicrogrid.MoveNodeCanceled
        entity_ChangePropCanceled(sender, args)
    End Sub

    ''' <summary>
    ''' Ensures the node grid is populated properly.
    ''' </summary>
    Private Sub RebindNodeGrid()

        ' Reads myMicrogrid.Nodes directly, so a microgrid has to be set before this runs.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(gridNodes, myMicrogrid.Nodes, EMPTY_NODE_SRC, AddressOf list_SortApplied)
    End Sub

    Private Sub gridNodes_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridNodes.BeforeDragRow
        'This is done to take sorting into account.
        e.Cancel = True
        ' The grid's own row drag is cancelled and the move is made in the node list instead, so
        ' list order stays the model. Grid rows include fixed header rows: with one fixed row,
        ' dragging grid row 3 to position 1 moves list index 2 to index 0.
        Dim fixd = gridNodes.Rows.Fixed
        myMicrogrid.Nodes.Move(e.Row - fixd,
                               e.Position - fixd)
    End Sub

    Private Sub gridNodes_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridNodes.BeforeSort
        ' The sort's description is built from the word "node" and the caption of the sorted
        ' column.
        UtilFuncs.BeforeGridSort(gridNodes, _nodeSortUndo, "node", gridNodes.Cols(e.Col).Caption)
    End Sub

    Private Sub gridNodes_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridNodes.AfterSort
        AfterGridSort(gridNodes, _nodeSortUndo)
    End Sub

    Public Overloads Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Base-class errors are gathered first, then the row errors are merged into the same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each bound node is checked with MyDataTester.Test, which is its VerifyUsability result,
        ' and the per-row results are merged into the log.
        Return errLog.Merge(UpdateRowErrors(Of Node)(gridNodes,
                                                     Function(e As Node) MyDataTester.Test(e)))
    End Function
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' Clears the grid's row error marks so stale indicators do not linger after the base
        ' indicators are cleared.
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridNodes, True, False)
    End Sub
#End Region

#Region "Adding and Removing Nodes"
    Private Sub myMicrogrid_AddedNode(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Node)) Handles myMicrogrid.AddedNode
        AddNodeHandlers(args.Item)
        ' The add, remove and canceled handlers set the same indexer; only the third argument
        ' differs, True after a completed change and False after a cancellation.
        Me(False, True, True, True) = True
        ' Pushing the pack lets the addition be undone.
        UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMicrogrid_AddNodeCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of Node)) Handles myMicrogrid.AddNodeCanceled
        DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True, False, True) = True
    End Sub

    Private Sub myMicrogrid_RemovingNode(sender As Microgrid, args As ModifyingListEventArgs(Of Node)) Handles myMicrogrid.RemovingNode
        ' The unique-asset scan builds every path in the microgrid, and it has to run now because
        ' the node is still present; during a transaction it is skipped.
        If Not myUndoStack.InTransaction Then
            _dangleList = MDT.UtilFuncs.GetUniqueAssets(myMicrogrid.BuildAllPaths(),
                                             args.Item)
        End If
    End Sub

    Private Sub myMicrogrid_RemovedNode(ByVal sender As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Node)) Handles myMicrogrid.RemovedNode
        RemoveNodeHandlers(args.Item)
        Me(False, True, True, True) = True
        ' Receives the removal's own undo pack together with the asset set captured before the
        ' node was removed.
        UtilFuncs.PromptForAssetRemoval(args.Item, args.UndoPack, _dangleList, MMDanglingAssets)
        ' When the stack does not take the pack, the form is flagged so an error check runs later.
        If Not UndoStack.Push(args.UndoPack) Then
            Me.NeedsErrorCheck = True
        End If
        ' Reset so a later removal cannot reuse this removal's asset set.
        _dangleList = Nothing
    End Sub

    Private Sub myMicrogrid_RemoveNodeCanceled(sender As Microgrid, args As ModifyListCanceledEventArgs(Of Node)) Handles myMicrogrid.RemoveNodeCanceled
        DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True, False, True) = True
    End Sub
#End Region

#Region "Mouse Events"
    Private Sub gridNodes_MouseMove(sender As Object, e As MouseEventArgs) Handles gridNodes.MouseMove
        ' Column tooltips come from the property descriptions filled in by the shared constructor.
        C1Common.UtilFuncs.HandleAllToolTip(gridNodes, NODE_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub
#End Region

#Region "Key Events"
    Private Sub gridNodes_KeyDown(sender As Object, e As KeyEventArgs) Handles gridNodes.KeyDown
        ' Ctrl+C copies and Ctrl+V pastes; Delete acts whether or not modifier keys are held.
        Dim ctrl As Boolean = e.Control
        If (ctrl AndAlso e.KeyCode = Keys.C) Then

            CopySelectedItemsToClipboard(e)
        ElseIf (ctrl AndAlso e.KeyCode = Keys.V) Then
            PasteSelectedItemsFromClipboard(e)
        ElseIf (e.KeyCode = Keys.Delete) Then

            DeleteSelectedItems(e)
        End If
    End Sub


    Private Sub DeleteSelectedItems(e As KeyEventArgs)

        ' The key counts as handled only when at least one node was actually deleted, so a Delete
        ' that removes nothing is passed on.
        e.Handled = UtilFuncs.DeleteSelectedItems(Of Guid, Node)(gridNodes,
                                                                 Me.myMicrogrid.Nodes,
                                                                 Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of Node)("Name")),
                                                                 myMicrogrid.GetTypeAndIDString,
                                                                 Nothing,
                                                                 False) > 0
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        UtilFuncs.PasteItemsFromClipboard(Of Guid, Node)(Me.myMicrogrid.Nodes,
                                                         Me.gridNodes,
                                                         True,
                                                         Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of Node)("Name")),
                                                         myMicrogrid.GetTypeAndIDString,
                                                         MMPasteErrors,
                                                         myMicrogrid)
        ' Paste always marks the key handled, whatever the paste produced.
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selItems = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of Node)(gridNodes, True)
        ' With no bound rows selected the key is left unhandled and nothing goes on the clipboard.
        If selItems.Count > 0 Then
            UtilFuncs.CopyItemsToClipboard(selItems, "Archive", Nothing, Nothing)
            e.Handled = True
        End If

    End Sub
#End Region


#End Region

#Region "Custom-Coded Context Menu"
    Private Sub DoCopyDown(Of ValT)(ByVal forCol As Integer,
                                     ByVal li As Integer,
                                     ByVal valGet As Func(Of Node, ValT),
                                     ByVal specSet As Action(Of Node, ValT))

        ' The item in the grid's current row is the source whose value is copied into the selected
        ' rows below it.
        Dim clickedItem = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Node)(gridNodes, gridNodes.Row)

        ' The column index limits the copy to one column, and li is the source's position in the
        ' node list.
        UtilFuncs.DoCopyDown(clickedItem, Me.myMicrogrid.Nodes, gridNodes.Selection, forCol, li, valGet, specSet)

    End Sub

    Private Sub cmsItemCopyDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemCopyDown.Click
        Dim nextNode As Node = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Node)(gridNodes, gridNodes.Row)

        If Not nextNode Is Nothing Then
            Dim sel = gridNodes.Selection
            Dim nCol = gridNodes.Cols.Item("Notes").Index
            Dim voltRealCol = gridNodes.Cols.Item("RealVoltage").Index
            Dim voltRCol = gridNodes.Cols.Item("ReactiveVoltage").Index
            ' The position comes from the node list rather than the grid row, so it reflects list
            ' order regardless of how the grid is sorted.
            Dim clickedIndex As Integer = Me.myMicrogrid.Nodes.IndexOf(nextNode)
            Dim undoPack = New UndoPack(String.Format("Copy all selected items from {0} down to all nodes below.",
                                                      nextNode.GetTypeAndIDString),
                                                      ICompoundUndoable.BehaviorType.Sequential)

            ' All three setters write into one sequential undo pack, so copying Notes, RealVoltage
            ' and ReactiveVoltage down is undone as a single step.
            DoCopyDown(nCol, clickedIndex, Function(n As Node) n.Notes, Sub(n As Node, val As String) n.Notes(undoPack) = val)
            DoCopyDown(voltRealCol, clickedIndex, Function(n As Node) n.RealVoltage, Sub(n As Node, val As Double) n.RealVoltage(undoPack) = val)
            DoCopyDown(voltRCol, clickedIndex, Function(n As Node) n.ReactiveVoltage, Sub(n As Node, val As Double) n.ReactiveVoltage(undoPack) = val)
            UndoStack.Push(undoPack)

        End If
    End Sub

    Private Sub cmsNodes_Opening(sender As Object, e As CancelEventArgs) Handles cmsNodes.Opening
        ' The menu also stays closed when the selection's rightmost column is at or left of
        ' StringID. Example: with StringID at column 1, a selection over columns 0 to 1 has c2 = 1
        ' and is refused, while 1 to 3 is allowed because the ID is never copied.
        e.Cancel = Not UtilFuncs.CheckShouldCopyDown(Me, gridNodes)
        If Not e.Cancel Then
            ' can't copy down ID
            If gridNodes.Selection.c2 <= gridNodes.Cols.Item("StringID").Index Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region
#End Region

#End Region

#Region "Standalone Methods"
    ''' <summary>
    ''' Lets a wizard check a microgrid's nodes without this form being open.
    ''' </summary>
    Public Shared Function CreateDataTester(mg As Microgrid) As IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function
#End Region

    ''' <summary>
    ''' Runs two checks over every node: an error check through VerifyUsability and a task check for
    ''' to-do items in the notes. Each result is tagged with the node's list index so the wizard can
    ''' navigate back to the grid.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _mg As Microgrid
        Public Overrides Function TestEntry(entry As WizardTreeEntry,
                                            mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _mg)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim errLog = New Log


            ' iIn is the node's list index; it is placed in the navigation data under the name
            ' "gridNodes" so a logged problem points to the matching row.
            For iIn = 0 To mg.Nodes.Count - 1
                Dim nLog As Log = Test(mg.Nodes(iIn))
                Dim navData As New UtilFuncs.C1FlexGridRowColNavigation(iIn, Nothing, 0)
                UpdateUserData(nLog,
                               entry,
                               New Pair(Of String, UtilFuncs.BasicNavigation)("gridNodes",
                                                                    navData))
                errLog.Merge(nLog)
            Next
            Return errLog
        End Function

        ''' <summary>
        ''' Also used by the form's row error indicators, so the wizard and the grid report the same
        ''' errors.
        ''' </summary>
        Public Shared Function Test(n As Node) As Log

            Return n.VerifyUsability(Nothing)

        End Function

        ''' <summary>
        ''' Same walk as ErrorTest, but each node is checked for to-do items in its notes instead of
        ''' for usability.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, mg As Microgrid) As Log
            Dim errLog = New Log

            For iIn = 0 To mg.Nodes.Count - 1
                Dim nLog As Log = TaskTest(mg.Nodes(iIn))
                Dim navData As New UtilFuncs.C1FlexGridRowColNavigation(iIn, Nothing, 0)
                UpdateUserData(nLog,
                               entry,
                               New Pair(Of String, UtilFuncs.BasicNavigation)("gridNodes",
                                                                    navData))
                errLog.Merge(nLog)
            Next

            Return errLog
        End Function

        ''' <summary>
        ''' The overload without a manager runs the task check, while the overload with a manager
        ''' runs the error check.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _mg)
        End Function

        Public Shared Function TaskTest(n As Node) As Log

            ' Looks for to-do items in the node's notes; the returned log holds what was found.
            Return n.CheckNotesForToDos(Nothing, True)

        End Function

        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub
    End Class
End Class
