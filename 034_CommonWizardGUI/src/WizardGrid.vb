' Shows the entries of a WizardTreeManager as a tree outline in a C1FlexGrid, and turns grid
' activity into entry-level events. Grid row i shows entry i: column 1 holds the entry object and
' column 0 holds the icon from its last test log. Edits go through the manager. Its AddedEntry and
' RemovedEntry notifications insert or remove the matching row, while bulk loads detach those
' handlers and rebuild every row at once. Selection changes pass through OnBeforeSelChange and
' OnAfterSelChange, which move the selection to an entry found by the manager and track the
' current entry. Mouse and drag handlers work out whether the pointer is over an entry's icon and
' raise the matching events.
Imports Common.Events
Imports Common.Util
Imports Common.Events.UtilFuncs
Imports Common.Logging
Imports Common.Collections
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Exceptions
Imports System.ComponentModel

Partial Public Class WizardGrid
    Inherits C1FlexGrid

    Public Event ChangingEntry As EventHandler(Of WizardGrid, ModifyingValueEventArgs(Of WizardTreeEntry))
    Public Event ChangedEntry As EventHandler(Of WizardGrid, ModifiedValueEventArgs(Of WizardTreeEntry))
    Public Event EntryClicked As EventHandler(Of WizardGrid, SingleValueEventArgs(Of WizardTreeEntry))
    Public Event MouseEnterErrorIcon As EventHandler(Of WizardGrid, SingleValueEventArgs(Of WizardTreeEntry))
    Public Event MouseLeaveErrorIcon As EventHandler(Of WizardGrid, SingleValueEventArgs(Of WizardTreeEntry))
    Public Event MouseDragHoverEntry As EventHandler(Of WizardGrid, SingleValueEventArgs(Of WizardTreeEntry))
    Public Event EntryDoubleClicked As EventHandler(Of WizardGrid, SingleValueEventArgs(Of WizardTreeEntry))
    Public Event ErrorIconClicked As EventHandler(Of WizardGrid, SingleValueEventArgs(Of WizardTreeEntry))
    Public Event ErrorIconDoubleClicked As EventHandler(Of WizardGrid, SingleValueEventArgs(Of WizardTreeEntry))

    Public Event AddedEntry As EventHandler(Of WizardGrid, ModifiedListEventArgs(Of WizardTreeEntry))
    Public Event RemovedEntry As EventHandler(Of WizardGrid, ModifiedListEventArgs(Of WizardTreeEntry))

    ''' <summary>
    ''' Source of all entries. The grid mirrors its order row for row, and its list events arrive
    ''' through the Handles clauses below.
    ''' </summary>
    Protected WithEvents myManager As New WizardTreeManager
    ''' <summary>
    ''' Cached current entry, updated only in OnAfterSelChange. CurrentEntry returns this value
    ''' rather than reading Me.Row.
    ''' </summary>
    Private _currWizEntry As WizardTreeEntry = Nothing
    Private _rowStyles As New Common.Collections.Dictionary(Of Integer, C1.Win.C1FlexGrid.CellStyle)
    ''' <summary>
    ''' Re-entrancy guard. OnAfterSelChange clears it while it sets Me.Row itself, so both selection
    ''' handlers skip that nested change.
    ''' </summary>
    Private _processSelChng As Boolean = True
    ''' <summary>
    ''' Entry whose icon the pointer was last over, or Nothing. OnMouseMove uses it to pair enter
    ''' and leave events.
    ''' </summary>
    Private _currIconEntry As WizardTreeEntry = Nothing
    Private _retainFocus As Boolean = False
    ''' <summary>
    ''' Entry under the pointer during a drag. It is the target of the timed MouseDragHoverEntry
    ''' event.
    ''' </summary>
    Private _hoverEntry As WizardTreeEntry = Nothing
    Private WithEvents myHoverTimer As New Timer

    <Browsable(False)>
    Public ReadOnly Property Manager() As WizardTreeManager
        Get
            Return myManager
        End Get
    End Property

    ''' <summary>
    ''' The add and remove handlers are detached while reading, so rows are not inserted one at a
    ''' time during the bulk read. The Finally block reattaches them even if the read throws,
    ''' although LoadTheGrid is then skipped. On success the whole grid is rebuilt from Entries.
    ''' </summary>
    Public Sub Reload(ByVal fromFile As String, Optional ByVal append As Boolean = False)
        RemoveHandler myManager.AddedEntry, AddressOf myManager_AddedEntry
        RemoveHandler myManager.RemovedEntry, AddressOf myManager_RemovedEntry
        Try
            myManager.ReadEntries(fromFile, append)
        Finally
            AddHandler myManager.AddedEntry, AddressOf myManager_AddedEntry
            AddHandler myManager.RemovedEntry, AddressOf myManager_RemovedEntry
        End Try
        LoadTheGrid()
    End Sub

    ''' <summary>
    ''' Same detach, read and rebuild sequence as the file overload, reading from a TextReader
    ''' instead.
    ''' </summary>
    Public Sub Reload(ByVal fromText As System.IO.TextReader, Optional ByVal append As Boolean = False)
        RemoveHandler myManager.AddedEntry, AddressOf myManager_AddedEntry
        RemoveHandler myManager.RemovedEntry, AddressOf myManager_RemovedEntry
        Try
            myManager.ReadEntries(fromText, append)
        Finally
            AddHandler myManager.AddedEntry, AddressOf myManager_AddedEntry
            AddHandler myManager.RemovedEntry, AddressOf myManager_RemovedEntry
        End Try
        LoadTheGrid()
    End Sub

    ''' <summary>
    ''' Keeps an optional entry present only while cond is true, and returns the index for the next
    ''' entry so calls can be chained. For example, with index 3, cond True and ent Nothing, the
    ''' entry is inserted at 3 and the call returns 4. With cond False and ent set, the entry is
    ''' removed, ent becomes Nothing, and the call returns 3. The tester is reassigned whenever the
    ''' entry remains.
    ''' </summary>
    Public Overridable Function AddRemoveEntryIf(ByVal cond As Boolean, ByRef ent As WizardTreeEntry, ByVal caption As String, ByVal depth As Integer, ByVal index As Integer, Optional ByVal content As String = "", Optional ByVal tester As IWizardGridEntryTester = Nothing) As Integer
        If cond AndAlso ent Is Nothing Then
            ent = InsertEntry(caption, content, depth, index, Nothing, tester)
        End If
        If Not cond AndAlso ent IsNot Nothing Then
            RemoveEntry(ent)
            ent = Nothing
        End If
        If ent IsNot Nothing Then
            Me(ent) = tester
        End If
        If ent Is Nothing Then
            Return index
        Else
            Return 1 + index
        End If
    End Function

    Public Function InsertEntry(ByVal caption As String, ByVal content As String, ByVal depth As Integer, ByVal index As Integer, Optional ByVal tag As Object = Nothing, Optional ByVal tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
        Return myManager.InsertEntry(caption, content, depth, index, tag, tester)
    End Function

    Public Function InsertEntry(ByVal entry As WizardTreeEntry, ByVal index As Integer, Optional ByVal tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
        Return myManager.InsertEntry(entry, index, tester)
    End Function

    Public Function AddEntry(ByVal ent As WizardTreeEntry, Optional ByVal tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
        Return myManager.AddEntry(ent, tester)
    End Function

    Public Function AddEntry(ByVal caption As String, ByVal content As String, ByVal treeDepth As Integer, Optional ByVal tag As Object = Nothing, Optional ByVal tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
        Return myManager.AddEntry(caption, content, treeDepth, tag, tester)
    End Function

    Public Function RemoveEntries(ByVal entries As IEnumerable(Of WizardTreeEntry)) As Integer
        Return myManager.RemoveEntries(entries)
    End Function

    Public Function RemoveEntry(ByVal ent As WizardTreeEntry) As Boolean
        Return myManager.RemoveEntry(ent)
    End Function

    Public Function RemoveEntry(ByVal atIndex As Integer) As Boolean
        Return myManager.RemoveEntry(atIndex)
    End Function

    ''' <summary>
    ''' Depths with no registered style fall back to Styles.Normal. The constructor registers depths
    ''' 0 to 9, so depth 10 gets Normal unless SetRowStyle is called for it.
    ''' </summary>
    Public Function GetRowStyle(ByVal depth As Integer) As C1.Win.C1FlexGrid.CellStyle
        Dim thestyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        If _rowStyles.TryGetValue(depth, thestyle) Then
            Return thestyle
        Else
            Return Styles.Normal
        End If
    End Function

    ''' <summary>
    ''' If the grid already has a style named like basedOn, that existing style is reused and
    ''' basedOn's settings are not copied. In both cases every node row already at that level is
    ''' restyled, and InstallEntry picks the style up for rows added later.
    ''' </summary>
    Public Function SetRowStyle(ByVal forDepth As Integer, ByVal basedOn As C1.Win.C1FlexGrid.CellStyle) As C1.Win.C1FlexGrid.CellStyle
        Dim rowStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        If Styles.Contains(basedOn.Name) Then
            rowStyle = Styles(basedOn.Name)
        Else
            rowStyle = Styles.Add(basedOn.Name, basedOn)
        End If
        _rowStyles(forDepth) = rowStyle
        For Each rowEnum As C1.Win.C1FlexGrid.Row In Rows
            If rowEnum.IsNode AndAlso rowEnum.Node.Level = forDepth Then
                rowEnum.Style = rowStyle
            End If
        Next
        Return rowStyle
    End Function

    ''' <summary>
    ''' Finds or creates the named style, maps the depth to it, and restyles existing node rows at
    ''' that level. BeginUpdate and EndUpdate around the row loop hold back repainting until all
    ''' rows are done.
    ''' </summary>
    Public Function SetRowStyle(ByVal forDepth As Integer, ByVal name As String) As C1.Win.C1FlexGrid.CellStyle
        Dim cstyle As C1.Win.C1FlexGrid.CellStyle = Nothing
        Dim stylealreadyContainsname As Boolean = Styles.Contains(name)
        BeginUpdate()
        Try
            If stylealreadyContainsname Then
                cstyle = Styles(name)
            Else
                cstyle = Styles.Add(name)
            End If
            _rowStyles(forDepth) = cstyle
            For Each rowenum As C1.Win.C1FlexGrid.Row In Rows
                If rowenum.IsNode AndAlso rowenum.Node.Level = forDepth Then
                    rowenum.Style = cstyle
                End If
            Next
        Finally
            EndUpdate()
        End Try
        Return cstyle
    End Function

    ''' <summary>
    ''' A negative index from the manager means there is no next entry, and the selection stays
    ''' where it is. Setting Me.Row otherwise goes through the selection-change handlers.
    ''' </summary>
    Public Sub MoveToNextWizardEntry()
        Dim curr As Integer = Me.Manager.GetNextEntryIndex(Me.Row)
        If curr >= 0 Then
            Me.Row = curr
        End If
    End Sub

    Public Sub MoveToPreviousWizardEntry()
        Dim curr As Integer = Me.Manager.GetPreviousEntryIndex(Me.Row)
        If curr >= 0 Then
            Me.Row = curr
        End If
    End Sub

    <Browsable(False)>
    Public Property CurrentEntry As WizardTreeEntry
        Get
            Return _currWizEntry
        End Get
        Set(ByVal value As WizardTreeEntry)
            ' Assigning Me.Row sends the change through OnBeforeSelChange and OnAfterSelChange,
            ' and those handlers update the cached entry. The index from GetIndexOf is passed on
            ' unchecked, including a negative one.
            If Me.CurrentEntry IsNot value Then
                Dim index As Integer = myManager.GetIndexOf(value)
                Me.Row = index
            End If
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property Entries() As Common.Collections.IReadOnlyList(Of WizardTreeEntry)
        Get
            Return myManager.Entries
        End Get
    End Property

    Public Function PeekAhead(ByVal from As WizardTreeEntry) As WizardTreeEntry
        Return myManager.GetNextEntry(from)
    End Function

    Public Function PeekBack(ByVal from As WizardTreeEntry) As WizardTreeEntry
        Return myManager.GetPreviousEntry(from)
    End Function

    ''' <summary>
    ''' Prefixes the captions of the ancestor nodes, joined by "/". For example, an entry "C" under
    ''' "B" under a root "A" gives "A/B/C". Each parent's row index is used directly as an index
    ''' into Entries, which relies on rows and entries sharing the same order.
    ''' </summary>
    Public Function GetFullPath(ByVal ofWizEnt As WizardTreeEntry) As String
        Dim curr As C1.Win.C1FlexGrid.Row = Me.GetRowOf(ofWizEnt)
        Dim retstr As String = ofWizEnt.Caption
        If Not curr.IsNode Then
            Return retstr
        Else
            Dim parentNode As Node = curr.Node.Parent
            Do While parentNode IsNot Nothing
                retstr = Me.Entries(parentNode.Row.Index).Caption & "/" & retstr
                parentNode = parentNode.Parent
            Loop
            Return retstr
        End If
    End Function

    <Browsable(False)>
    Public ReadOnly Property FirstEntry As WizardTreeEntry
        Get
            Return myManager.GetFirstEntry
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property LastEntry As WizardTreeEntry
        Get
            Return myManager.GetLastEntry
        End Get
    End Property

    ''' <summary>
    ''' A negative index from the manager is treated as not found and gives Nothing.
    ''' </summary>
    Public Function GetRowOf(ByVal entry As WizardTreeEntry) As C1.Win.C1FlexGrid.Row
        Dim index As Integer = myManager.GetIndexOf(entry)
        If index < 0 Then
            Return Nothing
        Else
            Return Rows(index)
        End If
    End Function

    Public Function GetSubEntries(ByVal ofEnt As WizardTreeEntry) As Common.Collections.IReadOnlyList(Of WizardTreeEntry)
        Return myManager.GetSubEntries(ofEnt)
    End Function

    Public Function GetSubEntryRange(ByVal ofEnt As WizardTreeEntry) As Range(Of Integer)
        Return myManager.GetSubEntryRange(ofEnt)
    End Function

    Default Public Property Tester(ByVal ofEntry As WizardTreeEntry) As IWizardGridEntryTester
        Get
            Return myManager(ofEntry)
        End Get
        Set(ByVal value As IWizardGridEntryTester)
            myManager(ofEntry) = value
        End Set
    End Property

    ''' <summary>
    ''' Runs every test in the manager, then refreshes each row's column 0 icon from that entry's
    ''' last log at 13x13. Rows whose entry has no log are cleared. Rows without an entry in column
    ''' 1 are skipped.
    ''' </summary>
    Public Function TestAllEntries() As Common.Logging.Log
        Dim retlog As Log = myManager.TestAllEntries(Nothing)
        For i = 0 To Me.Rows.Count - 1
            Dim ent As WizardTreeEntry = TryCast(Me.Item(i, 1), WizardTreeEntry)
            If ent Is Nothing Then Continue For
            Dim ilog As Log = myManager.LastTestLog(ent)
            Dim img As Image = Nothing
            If ilog IsNot Nothing Then
                img = ilog.IconImage(13, 13)
            End If
            Me.SetCellImage(i, 0, img)
        Next
        Return retlog
    End Function

    ''' <summary>
    ''' Runs one entry's test and shows its log icon in column 0 of that entry's row.
    ''' </summary>
    Public Function TestEntry(ByVal entry As WizardTreeEntry) As Log
        Dim retlog As Log = myManager.TestEntry(entry)
        Dim currentRow As C1.Win.C1FlexGrid.Row = Me.GetRowOf(entry)
        Me.SetCellImage(currentRow.Index, 0, retlog.IconImage(13, 13))
        Return retlog
    End Function

    Public ReadOnly Property LastTestLog(ByVal ofEnt As WizardTreeEntry) As Log
        Get
            Return myManager.LastTestLog(ofEnt)
        End Get
    End Property

    ''' <summary>
    ''' The getter passes True and the setter passes False as the manager's index argument. Setting
    ''' the value with update True, the default, re-runs all tests so the icons match the new
    ''' setting.
    ''' </summary>
    Public Property EnableTesting(Optional ByVal update As Boolean = True) As Boolean
        Get
            Return myManager.EnableTesting(True)
        End Get
        Set(ByVal value As Boolean)
            myManager.EnableTesting(False) = value
            If update Then
                TestAllEntries()
            End If
        End Set
    End Property

    Public Sub ClearErrorIndicators()
        For i = 0 To Rows.Count - 1
            SetCellImage(i, 0, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Detaches the row handlers while clearing, so LoadTheGrid can resize the grid to match the
    ''' now-cleared entry list in one step.
    ''' </summary>
    Public Sub ClearEntries()
        RemoveHandler myManager.AddedEntry, AddressOf myManager_AddedEntry
        RemoveHandler myManager.RemovedEntry, AddressOf myManager_RemovedEntry
        myManager.ClearEntries()
        AddHandler myManager.AddedEntry, AddressOf myManager_AddedEntry
        AddHandler myManager.RemovedEntry, AddressOf myManager_RemovedEntry
        LoadTheGrid()
    End Sub

    <Bindable(True), Category("Behavior"), Description("Whether or not to retain focus when the selection changes.  This only has an effect if the action taken due to a selection change moves focus away from this grid.")> Public Property RetainFocusOnChange As Boolean
        Get
            Return _retainFocus
        End Get
        Set(ByVal value As Boolean)
            ' Read by OnAfterSelChange, which reactivates the form and refocuses the grid after
            ' ChangedEntry when this is set.
            If value <> _retainFocus Then
                _retainFocus = value
            End If
        End Set
    End Property

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Handles right-click selection before the base grid processes the press.
        C1Common.FlexGrid.UtilFuncs.ManageRightClickSelection(Me, e)
        'SelectionMode selects rows after a right click crashing ... thus:  I just draw
        'a selection around the selected row.
        Try
            MyBase.OnMouseDown(e)
        Catch ex As ArgumentException
            'some rows/cells are out of view...otherwise, rethrow
            If (ex.Message = "Value does not fall within the expected range") Then
                'ignore
            Else
                'rethrow!!!
                Throw
            End If
        End Try
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The base handling runs first. A release over an entry raises exactly one of
        ' ErrorIconClicked or EntryClicked. Rows with no entry, such as fixed rows, raise nothing.
        MyBase.OnMouseUp(e)
        Dim onIcon As Boolean = IsMouseOnIcon(e)
        Dim entry As WizardTreeEntry = GetEntryAt(Me.MouseRow)
        If entry IsNot Nothing Then
            If onIcon Then
                RaiseEvent ErrorIconClicked(Me, New SingleValueEventArgs(Of WizardTreeEntry)(entry))
            Else
                RaiseEvent EntryClicked(Me, New SingleValueEventArgs(Of WizardTreeEntry)(entry))
            End If
        End If
    End Sub

    Protected Overrides Sub OnAfterSelChange(ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        MyBase.OnAfterSelChange(e)
        ' Skipped while this method sets Me.Row itself, so the nested selection change neither
        ' recurses nor raises a second ChangedEntry.
        If _processSelChng Then
            Dim old As WizardTreeEntry = _currWizEntry

            ' An invalid range clears the current entry and reports the change from old to
            ' Nothing, even when old was already Nothing.
            If Not e.NewRange.IsValid Then
                _currWizEntry = Nothing
                RaiseEvent ChangedEntry(Me, New ModifiedValueEventArgs(Of WizardTreeEntry)(old, _currWizEntry))
                Return
            End If

            ' The manager searches forward from the selected row for the first available entry. No
            ' event is raised when that entry is already current.
            Dim curr As WizardTreeEntry = myManager.GetFirstAvailable(Me.GetCurrentEntry(), WizardTreeManager.MoveDirection.Forward)
            If curr Is _currWizEntry Then Return
            _currWizEntry = curr
            Dim gridrow As C1.Win.C1FlexGrid.Row = GetRowOf(_currWizEntry)
            ' Expands and reveals the node, then moves the selection onto the found entry's row
            ' with the guard off. The found row can differ from the clicked one.
            If gridrow IsNot Nothing Then
                'expand nodes and move the old fashioned way :|
                If gridrow.IsNode Then
                    gridrow.Node.EnsureVisible()
                    gridrow.Node.Expanded = True
                End If
                _processSelChng = False
                Me.Row = gridrow.Index
                _processSelChng = True
            End If
            RaiseEvent ChangedEntry(Me, New ModifiedValueEventArgs(Of WizardTreeEntry)(old, _currWizEntry))
            ' Selection listeners may move focus elsewhere. With RetainFocusOnChange set, the
            ' owning form is reactivated and the grid takes focus back.
            If _retainFocus Then
                Dim myForm As Form = Me.FindForm
                If myForm IsNot Nothing Then
                    myForm.Activate()
                End If
                Me.Focus()
            End If
        End If
    End Sub

    Protected Overrides Sub OnBeforeSelChange(ByVal e As C1.Win.C1FlexGrid.RangeEventArgs)
        MyBase.OnBeforeSelChange(e)
        If _processSelChng Then

            If Not e.NewRange.IsValid Then
                RaiseEvent ChangingEntry(Me, New ModifyingValueEventArgs(Of WizardTreeEntry)(_currWizEntry, Nothing, "", False))
                Return
            End If

            ' The target is resolved the same forward way as in OnAfterSelChange, so the change is
            ' judged by the entry it will actually land on.
            Dim newWizRow As Integer = myManager.GetFirstAvailableIndex(e.NewRange.r1, WizardTreeManager.MoveDirection.Forward)
            Dim currWE As WizardTreeEntry = GetEntryAt(newWizRow)
            ' Cancels when the target resolves to the current row, to the current entry, or to no
            ' entry at all.
            e.Cancel = (newWizRow = Me.Row) OrElse (currWE Is _currWizEntry) OrElse (currWE Is Nothing)

            ' ChangingEntryEvent is the event's backing delegate, so the arguments are only built
            ' when someone listens. A listener can veto the move by setting Cancel.
            If Not (e.Cancel) AndAlso ChangingEntryEvent IsNot Nothing Then
                Dim moving As New ModifyingValueEventArgs(Of WizardTreeEntry)(_currWizEntry, currWE, "", False)
                RaiseEvent ChangingEntry(Me, moving)
                e.Cancel = moving.Cancel
            ElseIf currWE IsNot Nothing Then
                'expand nodes here as the after sel change event is not triggered
                'if the new selected row is the same as the current row.
                Dim gridrow As C1.Win.C1FlexGrid.Row = GetRowOf(currWE)
                ' This branch runs whenever ChangingEntry was not raised and the target has an
                ' entry. That includes a cancelled re-selection of the current entry, where
                ' OnAfterSelChange does not run.
                gridrow.Node.EnsureVisible()
                gridrow.Node.Expanded = True
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim rowIdx As Integer = Me.MouseRow
        Dim colIdx As Integer = Me.MouseCol
        Dim entry As WizardTreeEntry = GetEntryAt(rowIdx)
        Dim onIcon As Boolean = IsMouseOnIcon(e)

        ' Leaving the icon means moving to another row's entry or off the icon area of the same
        ' row.
        If _currIconEntry IsNot Nothing Then
            If (entry IsNot _currIconEntry) OrElse Not onIcon Then
                'leaving icon
                RaiseEvent MouseLeaveErrorIcon(Me, New SingleValueEventArgs(Of WizardTreeEntry)(_currIconEntry))
            End If
        End If
        ' Entering is reported only for an entry other than the tracked one. For example, moving
        ' from A's icon straight to B's icon raises leave for A and then enter for B, while moving
        ' within A's icon raises nothing.
        If _currIconEntry IsNot entry Then
            'on tooltip
            If onIcon Then
                RaiseEvent MouseEnterErrorIcon(Me, New SingleValueEventArgs(Of WizardTreeEntry)(entry))
            End If
        End If
        ' The tracked entry is kept only while the pointer is on an icon, so moving away and back
        ' onto the same icon raises enter again.
        _currIconEntry = If(onIcon, entry, Nothing)
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Same icon-versus-entry split as OnMouseUp, applied to double clicks.
        MyBase.OnMouseDoubleClick(e)
        Dim entry As WizardTreeEntry = GetEntryAt(Me.MouseRow)
        If entry IsNot Nothing Then
            Dim args As New SingleValueEventArgs(Of WizardTreeEntry)(entry)
            If IsMouseOnIcon(e) Then
                RaiseEvent ErrorIconDoubleClicked(Me, args)
            Else
                RaiseEvent EntryDoubleClicked(Me, args)
            End If
        End If
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Only Up is redirected to the manager's previous-entry lookup, and it is marked handled
        ' before the base handling runs. Down and other keys go through the grid's own navigation
        ' and OnBeforeSelChange.
        If e.KeyCode = Keys.Up Then
            Me.MoveToPreviousWizardEntry()
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnDragOver(ByVal e As System.Windows.Forms.DragEventArgs)
        MyBase.OnDragOver(e)
        ' Any drop effect is accepted. This method only tracks which entry is under the pointer.
        e.Effect = DragDropEffects.All
        Dim oldent As WizardTreeEntry = _hoverEntry
        Dim htinfo As C1.Win.C1FlexGrid.HitTestInfo = HitTest()
        Dim newRow As Integer = htinfo.Row
        Dim entry As WizardTreeEntry = GetEntryAt(newRow)

        ' Taken together these branches just set _hoverEntry to the entry under the pointer, or to
        ' Nothing.
        If entry Is Nothing Then
            _hoverEntry = Nothing
        ElseIf _hoverEntry Is Nothing Then
            _hoverEntry = entry
        ElseIf _hoverEntry IsNot entry Then
            _hoverEntry = entry
        End If

        ' The timer restarts whenever the hovered entry changes, so MouseDragHoverEntry fires only
        ' after 100 ms over one entry and then on every tick while the pointer stays there.
        If myHoverTimer.Enabled Then
            'stop there and re-start the timer
            If oldent IsNot _hoverEntry Then
                myHoverTimer.Stop()
                If _hoverEntry IsNot Nothing Then
                    myHoverTimer.Start()
                End If
            End If
        ElseIf _hoverEntry IsNot Nothing Then
            myHoverTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Clearing the entry and stopping the timer ensures no hover event fires after the drag leaves
    ''' the grid.
    ''' </summary>
    Protected Overrides Sub OnDragLeave(ByVal e As System.EventArgs)
        _hoverEntry = Nothing
        myHoverTimer.Stop()
    End Sub

    ''' <summary>
    ''' A tick can arrive just after the hover was cleared, so the entry is checked before the event
    ''' is raised.
    ''' </summary>
    Private Sub myHoverTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles myHoverTimer.Tick
        If _hoverEntry IsNot Nothing Then
            RaiseEvent MouseDragHoverEntry(Me, New SingleValueEventArgs(Of WizardTreeEntry)(_hoverEntry))
        End If
    End Sub

    Private Overloads Function IsMouseOnIcon(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Return IsMouseOnIcon(e.Location)
    End Function

    ''' <summary>
    ''' Row and column come from MouseRow and MouseCol, not from mouseLoc. Only row-header cells of
    ''' entries that have a test log count as icons.
    ''' </summary>
    Private Overloads Function IsMouseOnIcon(ByVal mouseLoc As System.Drawing.Point) As Boolean
        Dim rowIdx As Integer = Me.MouseRow
        Dim colIdx As Integer = Me.MouseCol
        Dim entry As WizardTreeEntry = GetEntryAt(rowIdx)
        If Not C1Common.FlexGrid.UtilFuncs.IsRowHeader(Me, colIdx, rowIdx) Then
            Return False
        End If
        If entry Is Nothing Then
            Return False
        End If
        If myManager.LastTestLog(entry) Is Nothing Then
            Return False
        End If
        ' The icon is taken as vertically centred and left-aligned, with 2 pixels of slack on the
        ' right. Without an image it is assumed to be 13x13. For example, a 21-pixel cell gives an
        ' offset of 4, so the box spans top+4 to top+17 and left to left+15.
        Dim cellrect As Rectangle = Me.GetCellRect(rowIdx, colIdx)
        Dim img As Image = Me.GetCellImage(rowIdx, colIdx)
        Dim iheight As Integer = If(img Is Nothing, 13, img.Height)
        Dim iwidth As Integer = If(img Is Nothing, 13, img.Width)
        Dim offset As Integer = CInt(Math.Max(cellrect.Height - iheight, 0) / 2)
        Dim isInside As Boolean = mouseLoc.X >= cellrect.Left AndAlso _
                mouseLoc.X <= cellrect.Left + iwidth + 2 AndAlso _
                mouseLoc.Y >= cellrect.Top + offset AndAlso _
                mouseLoc.Y <= cellrect.Top + offset + iheight
        Return isInside
    End Function

#Region "Helpers"

    ''' <summary>
    ''' Sizes the grid to the entry count and installs each row from the entry at the same index. It
    ''' then sets Row to -1 to leave no row selected.
    ''' </summary>
    Private Sub LoadTheGrid()
        Me.Rows.Count = Entries.Count
        For i = 0 To Entries.Count - 1
            InstallEntry(Me.Rows(i))
        Next
        Me.AutoSizeRows()
        Me.Row = -1
    End Sub

    Private Function GetCurrentEntry() As WizardTreeEntry
        Return GetEntryAt(Me.Row)
    End Function

    ''' <summary>
    ''' Indices below the fixed rows or past the last row, including -1, give Nothing instead of
    ''' throwing.
    ''' </summary>
    Private Function GetEntryAt(ByVal rowIndex As Integer) As WizardTreeEntry
        With Me.Rows
            If rowIndex < .Fixed OrElse rowIndex >= .Count Then
                Return Nothing
            End If
        End With
        Return CType(Me.Item(rowIndex, 1), WizardTreeEntry)
    End Function

    ''' <summary>
    ''' The row is inserted at the manager's index, keeping row i paired with entry i, before the
    ''' event is forwarded to the grid's listeners.
    ''' </summary>
    Private Sub myManager_AddedEntry(ByVal sender As WizardTreeManager, ByVal args As ModifiedListEventArgs(Of WizardTreeEntry)) Handles myManager.AddedEntry
        InstallEntry(Me.Rows.Insert(args.Index))
        RaiseEvent AddedEntry(Me, args)
    End Sub

    ''' <summary>
    ''' Removes the row at the same index as the removed entry, keeping rows aligned with Entries.
    ''' </summary>
    Private Sub myManager_RemovedEntry(ByVal sender As WizardTreeManager, ByVal args As ModifiedListEventArgs(Of WizardTreeEntry)) Handles myManager.RemovedEntry
        Me.Rows.Remove(args.Index)
        RaiseEvent RemovedEntry(Me, args)
    End Sub

    ''' <summary>
    ''' The manager must already hold the entry at this row's index. The row becomes a tree node at
    ''' the entry's depth, gets that depth's style, and stores the entry in column 1, which is read
    ''' back by GetEntryAt.
    ''' </summary>
    Private Sub InstallEntry(ByVal r As C1.Win.C1FlexGrid.Row)
        Dim index As Integer = r.Index
        Dim correspondingEntry As WizardTreeEntry = Entries(index)
        r.IsNode = True
        r.Node.Level = correspondingEntry.Depth
        r.Style = GetRowStyle(correspondingEntry.Depth)
        Me.Item(index, 1) = correspondingEntry
    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
        ' Registers named styles for depths 0 to 9. Deeper entries use Styles.Normal through
        ' GetRowStyle.
        SetRowStyle(0, "TreeDepth0")
        SetRowStyle(1, "TreeDepth1")
        SetRowStyle(2, "TreeDepth2")
        SetRowStyle(3, "TreeDepth3")
        SetRowStyle(4, "TreeDepth4")
        SetRowStyle(5, "TreeDepth5")
        SetRowStyle(6, "TreeDepth6")
        SetRowStyle(7, "TreeDepth7")
        SetRowStyle(8, "TreeDepth8")
        SetRowStyle(9, "TreeDepth9")
        ' Column 1 holds the entry objects, and the 20-pixel column 0 fits the 13-pixel test
        ' icons.
        Me.Cols(1).DataType = GetType(WizardTreeEntry)
        Me.Cols(0).Width = 20
        ' myHoverTimer is declared WithEvents, so this assignment moves the Tick handler onto the
        ' new 100 ms timer.
        myHoverTimer = New Timer() With {.Interval = 100}
    End Sub

    ''' <summary>
    ''' Reads the setup file before loading, without detaching the row handlers. LoadTheGrid then
    ''' sizes and fills the grid from the loaded entries.
    ''' </summary>
    Public Sub New(ByVal setupFile As String)
        Me.New()
        myManager.ReadEntries(setupFile, False)
        LoadTheGrid()
    End Sub

    ''' <summary>
    ''' Same as the file constructor, reading from a TextReader.
    ''' </summary>
    Public Sub New(ByVal tr As System.IO.TextReader)
        Me.New()
        myManager.ReadEntries(tr, False)
        LoadTheGrid()
    End Sub


End Class
