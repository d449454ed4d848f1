' Implements a list control that shows the operations of an undo stack, either its undos or its
' redos. The user picks how far to go by selecting a contiguous run from the top. A delegate bound
' at construction picks which collection is read. A stale flag keeps rebuilds down: stack changes,
' UndoStack and MaxShownOperations set it, and ReloadList rebuilds only when it is set. Active
' loading rebuilds on every change, while Lazy waits until the control is visible. Mouse moves and
' the wheel extend the selection; mouse up raises UndoableChosen and the owner performs the actual
' undo.
Imports Common.Collections
Imports Common.Events
Imports Common.Undoing
Imports Common.Util


Public Class ucUndoRedoList

#Region "Private Constants"
    ''' <summary>
    ''' Shared empty result returned when no stack is attached, so callers can enumerate and count
    ''' without null checks.
    ''' </summary>
    Private Shared ReadOnly EMPTY_UNDOS As New List(Of IUndoable)(0)
#End Region

#Region "Events"
    Public Event UndoableChosen(from As ucUndoRedoList, chosen As SingleValueEventArgs(Of IUndoable))

#End Region

#Region "Properties"
    Private WithEvents myUndoStack As UndoStack
    ''' <summary>
    ''' Last index SelectUpTo selected through; -1 means no run is in progress, so the next run
    ''' starts at item 0.
    ''' </summary>
    Private _prevIndex As Int32 = -1

    ''' <summary>
    ''' Returns the undos or redos of whichever stack is attached at call time; Friend so the owning
    ''' split button can read the same count to enable itself.
    ''' </summary>
    Friend _stackGet As Common.Util.UtilFuncs.NullaryFunction(Of IReadOnlyCollection(Of IUndoable))

    Private ReadOnly _labelStr As String

    ''' <summary>
    ''' True when the shown items may be out of date; starts True so the first ReloadList fills the
    ''' list.
    ''' </summary>
    Private _needReload As Boolean = True
    Private _maxShownOps As Int32 = -1

    Public Property LoadType As LoadType
        Get
            Return _loadType
        End Get
        Set(value As LoadType)
            If _loadType <> value Then
                _loadType = value
                ' Switching to Active, or changing while visible, reloads at once; ReloadList
                ' still does nothing unless the list is marked stale.
                If _loadType = GUI.LoadType.Active OrElse Me.Visible Then _
                    ReloadList()
            End If
        End Set
    End Property
    Private _loadType As LoadType
    Private _showPackTips As Boolean = False

    Public ReadOnly Property ListBox As ListBox
        Get
            Return lbItems
        End Get
    End Property

    Public Property UndoStack As UndoStack
        Get
            Return myUndoStack
        End Get
        Set(value As UndoStack)
            myUndoStack = value
            ' Marking stale first makes the reload below rebuild from the new stack; a hidden Lazy
            ' list waits until it is next shown.
            _needReload = True

            If _loadType = GUI.LoadType.Active OrElse Me.Visible Then _
                ReloadList()
        End Set
    End Property

    Public Property MaxShownOperations As Int32
        Get
            Return _maxShownOps
        End Get
        Set(value As Int32)
            If value <> _maxShownOps Then
                _maxShownOps = value
                ' Only marks the list stale; the new limit appears on the next reload, such as the
                ' next time the drop down opens.
                _needReload = True
            End If
        End Set
    End Property

    Public Property ShowTooltipOnUndoPacks As Boolean
        Get
            Return _showPackTips
        End Get
        Set(value As Boolean)
            _showPackTips = value
        End Set
    End Property
#End Region


#Region "Public Functions"
    Public Overridable Sub OnShown()
        Me.Focus()
        ' Reload precedes resize because the size is measured from the loaded items.
        ReloadList()
        ResizeList()
    End Sub

    Public Overridable Sub OnHidden()
        ClearListSelections()
    End Sub
#End Region

#Region "Private Functions"
    Private Sub lbItems_MouseMove(sender As Object, e As MouseEventArgs) Handles lbItems.MouseMove
        Dim index = lbItems.IndexFromPoint(e.Location)
        ' Hovering an item selects it and every item above it; below the last item IndexFromPoint
        ' gives -1, which selects them all.
        SelectUpTo(index)
        ManageActionCountLabel()

        'Manages the UndoPack tooltip subscription.
        If ShowTooltipOnUndoPacks AndAlso index >= 0 AndAlso index < lbItems.Items.Count Then
            Dim pack = TryCast(lbItems.Items(index), UndoPack)
            If pack IsNot Nothing Then
                Dim desc = UtilFuncs.LoadAllDescriptions(pack, True, Nothing, 0, 40, False)

                ' The tooltip takes the first value of the returned pair only when its second
                ' value exceeds 1, and is cleared otherwise so a previous pack's text does not
                ' linger.
                If desc.Second > 1 Then
                    toolTip.SetToolTip(lbItems, desc.First.ToString())
                Else
                    toolTip.SetToolTip(lbItems, String.Empty)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the selection equal to items 0..index by changing only the difference from _prevIndex.
    ''' From 2 to 5 it adds 3, 4 and 5, and the removal loop runs from 6 to 2, so not at all; from 4
    ''' back to 1 the add loop is empty and it removes 2, 3 and 4. An index of -1 means the last
    ''' item; on an empty list it stays -1 and nothing changes.
    ''' </summary>
    Private Sub SelectUpTo(index As Int32)
        If index = -1 Then index = lbItems.Items.Count - 1

        If index >= 0 AndAlso index <> _prevIndex Then
            With lbItems.SelectedIndices
                'Selects all the items from the previous index to the new index.
                Dim start = Math.Max(0, _prevIndex + 1)
                For k = start To index
                    .Add(k)
                Next

                'Deselects all the items from the new index to the previous index.
                Dim _end = Math.Min(_prevIndex, (lbItems.Items.Count - 1))
                start = index + 1
                For k = start To _end
                    .Remove(k)
                Next
            End With

            _prevIndex = index

        End If
    End Sub

    Private Sub lbItems_MouseDown(sender As Object, e As MouseEventArgs) Handles lbItems.MouseDown
        Dim index = lbItems.IndexFromPoint(e.Location)
        ' A press below all items selects the last item, matching what hovering there shows.
        If index < 0 Then index = lbItems.Items.Count - 1
        If index >= 0 Then
            lbItems.SetSelected(index, True)
        End If
    End Sub

    Private Sub lbItems_MouseUp(sender As Object, e As MouseEventArgs) Handles lbItems.MouseUp
        ' Ends the selection run so the next hover builds a fresh prefix from item 0.
        _prevIndex = -1

        Dim index = lbItems.IndexFromPoint(e.Location)
        If index < 0 Then index = lbItems.Items.Count - 1
        If index >= 0 Then
            'Disable updates so the event handlers aren't notified twice.
            RemoveHandler myUndoStack.Changed, AddressOf myUndoStack_Changed
            RaiseEvent UndoableChosen(Me, New SingleValueEventArgs(Of IUndoable)(DirectCast(lbItems.Items(index), IUndoable)))
            AddHandler myUndoStack.Changed, AddressOf myUndoStack_Changed

            _needReload = True
            ReloadList()
        End If
    End Sub

    Private Sub ucUndoRedoList_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Hiding drops the selection so the next opening starts with nothing selected.
        If Me.Visible Then
            ReloadList()
        Else
            ClearListSelections()
        End If
    End Sub

    ''' <summary>
    ''' Text is the stack label plus the selected count: three selected redos gives "Redo 3
    ''' Actions", and no selection clears it.
    ''' </summary>
    Private Function ManageActionCountLabel() As String
        With lbItems.SelectedItems
            If .Count = 0 Then
                labActCount.Text = String.Empty
            ElseIf .Count = 1 Then
                labActCount.Text = _labelStr & "1 Action"
            Else
                labActCount.Text = _labelStr & .Count & " Actions"
            End If
        End With
        Return labActCount.Text
    End Function

    Private Sub myUndoStack_Changed(arg As UndoStack, e As EventArgs) Handles myUndoStack.Changed
        'Cache the stack so that if the user needs to see it multiple times, there's no
        '  additional reload cost.
        _needReload = True

        'Only actually reload the list if it's currently shown.
        If Me.IsHandleCreated Then
            ' Invoke runs the check on the UI thread and waits; before the handle exists only the
            ' flag is set, and the next showing rebuilds.
            Me.Invoke(Sub() ReloadIfNeeded())
        End If
    End Sub
    Private Sub ReloadIfNeeded()
        ' Otherwise a Lazy list keeps the stale flag for VisibleChanged or OnShown to act on.
        If LoadType = GUI.LoadType.Active OrElse Me.Visible Then _
            ReloadList()
    End Sub

    Private Sub lbItems_MouseWheel(sender As Object, e As MouseEventArgs) Handles lbItems.MouseWheel
        Dim topInd = lbItems.TopIndex

        ' Scrolling extends the selection to follow the content, but only while the list can still
        ' scroll: not upward at the top, and not once the visible rows reach the last item.
        If topInd <> 0 OrElse e.Delta < 0 Then   'Handles iffyness when hitting the top of the list box.
            ' Rows that fit, counting a partial row: a 100-pixel client height with 13-pixel items
            ' gives 8.
            Dim visibleCount = CInt(Math.Ceiling(CDbl(lbItems.ClientSize.Height) / lbItems.ItemHeight))

            If topInd + visibleCount < lbItems.Items.Count Then
                ' One wheel notch is 120 units; at 3 lines per notch a downward notch (-120) gives
                ' -3, so v lands three font heights below the pointer and the selection extends to
                ' that row.
                Dim scrollLines = CInt(e.Delta * SystemInformation.MouseWheelScrollLines / 120)
                Dim v = e.Y - (lbItems.Font.Height * scrollLines)
                SelectUpTo(lbItems.IndexFromPoint(New Point(e.X, v)))

                ManageActionCountLabel()
            End If
        End If
    End Sub

    Private Sub ReloadList()
        If _needReload Then
            ' A negative limit means no limit.
            Dim maxOps = If(_maxShownOps < 0, Int32.MaxValue, _maxShownOps)
            lbItems.Items.Clear()

            Dim i As Int32 = 0
            ' Items keep the collection's enumeration order and only the first maxOps are added; a
            ' limit of 10 over 25 undos shows the first 10.
            For Each v In _stackGet()
                If i >= maxOps Then Exit For
                lbItems.Items.Add(v)
                i += 1
            Next

            _needReload = False
        End If
    End Sub

    Private Sub ResizeList()
        Const MIN_HEIGHT = 280
        Const MIN_WIDTH = 290

        Dim maxWidth = MIN_WIDTH
        ' Height fits every item plus the count label but never drops below 280: 30 items at font
        ' height 13 with a 20-pixel label gives 410.
        Dim maxheight = Math.Max(MIN_HEIGHT, Me.Font.Height * lbItems.Items.Count + labActCount.Height)

        Using g = Me.CreateGraphics()
            For Each v In lbItems.Items
                ' Measured through GetItemText so the width follows the descriptions the Format
                ' handler supplies, never below 290.
                Dim sz = g.MeasureString(lbItems.GetItemText(v), Me.Font)
                maxWidth = Math.Max(maxWidth, CInt(Math.Ceiling(sz.Width)))
            Next
        End Using

        Me.Width = maxWidth
        Me.Height = maxheight
    End Sub

    Private Sub lbItems_Format(sender As Object, e As ListControlConvertEventArgs) Handles lbItems.Format
        ' Each operation is listed by its description.
        Dim u = TryCast(e.ListItem, IUndoable)
        If u IsNot Nothing Then e.Value = u.Description
    End Sub

    Private Sub ClearListSelections()
        lbItems.ClearSelected()
        ' Resetting _prevIndex along with the selection keeps SelectUpTo's prefix bookkeeping in
        ' step with the list box.
        _prevIndex = -1
    End Sub

    ''' <summary>
    ''' Both getters read myUndoStack at call time, so replacing the stack needs no rebinding of
    ''' _stackGet.
    ''' </summary>
    Private Function GetUndos() As IReadOnlyCollection(Of IUndoable)
        If myUndoStack Is Nothing Then Return EMPTY_UNDOS
        Return myUndoStack.Undos
    End Function
    Private Function GetRedos() As IReadOnlyCollection(Of IUndoable)
        If myUndoStack Is Nothing Then Return EMPTY_UNDOS
        Return myUndoStack.Redos
    End Function
#End Region

#Region "Constructors"
    Public Sub New(forStack As UndoStack,
                   Optional which As StackType = GUI.StackType.Undo,
                   Optional maxShown As Int32 = -1,
                   Optional loadMeth As LoadType = Undoing.GUI.LoadType.Lazy,
                   Optional showPackTips As Boolean = False)
        ' InitializeComponent runs first so the list box and label exist; the fields are then set
        ' directly rather than through the properties, so these assignments trigger no reload.
        Me.InitializeComponent()
        myUndoStack = forStack
        _maxShownOps = maxShown
        _showPackTips = showPackTips

        ' The stack type picks both the collection read and the label prefix; _labelStr is
        ' read-only and assigned only here.
        Select Case which
            Case GUI.StackType.Undo
                _stackGet = AddressOf GetUndos
                _labelStr = "Undo "
            Case GUI.StackType.Redo
                _stackGet = AddressOf GetRedos
                _labelStr = "Redo "
        End Select

        _loadType = loadMeth
    End Sub
#End Region
End Class
