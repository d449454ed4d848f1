' Shows the entries of a Log in a C1FlexGrid through the BindingList _source, optionally capped at
' MaxEntries rows plus one row that counts the hidden entries. The Log setter is the only place
' that fills _source from scratch, and RebuildSource reuses it. The AddedEntry and RemovedEntry
' handlers keep _source in step with the log and fall back to a rebuild once the cap is involved.
' Row heights, and column widths except the last column, are re-fitted only while _autoSize is
' True, and several members switch it off for a moment to batch that work.
Imports Common.Collections
Imports Common.Util.UtilFuncs
Imports C1Common.FlexGrid.UtilFuncs
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel

Public Class LogEntryGrid
    Inherits C1FlexGrid

    ''' <summary>
    ''' Shared empty list that is bound while _source is being filled, so the grid does not react to
    ''' each Add.
    ''' </summary>
    Private Shared ReadOnly EMPTY_LE_LIST As New BindingList(Of LogEntry)

    Private WithEvents myLog As Log
    Private _source As New BindingList(Of LogEntry)

    ''' <summary>
    ''' -1 means uncapped; any other value is the most log entries copied into _source.
    ''' </summary>
    Private _maxEntries As Integer = -1
    Private _autoSize As Boolean = True
    Private _initialized As Boolean = False

    Public Sub New()
        Me.New(Nothing, -1)
    End Sub

    Public Sub New(l As Log, Optional maxEntries As Integer = -1)
        ' Autosizing stays off while the designer columns are built and the first log is loaded,
        ' so OnLoad sizes everything once at the end.
        _autoSize = False
        Me.InitializeComponent()

        Me._maxEntries = maxEntries
        Me.LogEntryBindingSource.DataSource = Me._source
        Me.Log = l
        'note: DO NOT MODIFY STUFF IN DESIGNER or YOU GET EVIL DUPLICATE COLUMN PROBLEMS!!!!
        Me._autoSize = True

        AddHandler MouseDown, AddressOf ManageRightClickSelection

        OnLoad()
    End Sub

    Public Sub New(maxEntries As Integer)
        Me.New(Nothing, maxEntries)
    End Sub


    '--------------------------------------------------------------------------

    Public Function GetSelectedEntries() As IReadOnlyCollection(Of LogEntry)
        Return C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of LogEntry)(Me, True)
    End Function

    '--------------------------------------------------------------------------

    <Category("Behavior")>
    Public Property AutoSizeColumns As Boolean
        Get
            Return _autoSize
        End Get
        Set(value As Boolean)
            Dim wasAutoSize As Boolean = Me._autoSize
            Me._autoSize = value

            ' Only a change from False to True re-fits columns at once; turning it off leaves the
            ' current widths.
            If _autoSize AndAlso Not wasAutoSize Then
                AutoSizeCols()
            End If
        End Set
    End Property

    <Category("Behavior")>
    Public Property MaxEntries As Integer
        Get
            Return Me._maxEntries
        End Get
        Set(value As Integer)
            Dim wasFull As Boolean = Me.Full
            Me._maxEntries = value
            ' A rebuild is only needed when capped and full before or after the change; otherwise
            ' every entry is already shown.
            If Me.myLog IsNot Nothing AndAlso (wasFull OrElse Me.Full) Then Me.RebuildSource()
        End Set
    End Property

    <Category("Appearance")>
    Public Property ShowTagColumn As Boolean
        Get
            ' The column's presence is the state, so AddTagColumn and RemoveTagColumn are the only
            ' switches.
            Return Cols.Contains("Tag")
        End Get
        Set(value As Boolean)
            If value = Me.ShowTagColumn Then Return
            If value Then
                Me.AddTagColumn()
            Else
                Me.RemoveTagColumn()
            End If
        End Set
    End Property

    <Browsable(False)>
    Public Property Log As Log
        Get
            Return Me.myLog
        End Get
        Set(value As Log)
            ' Assigning the same log is a no-op, which is why RebuildSource goes through Nothing
            ' first.
            If value Is Me.myLog Then Return
            Me.myLog = value

            ' The read lock is held for the whole fill and released in Finally, including on the
            ' early Return below.
            If Not Me.myLog Is Nothing Then Me.myLog.LockForReading(-1)

            Dim oldAutoSize As Boolean = Me._autoSize
            Me._autoSize = False
            Try
                Me.BeginUpdate()
                Me._source.Clear()
                If Me.myLog Is Nothing Then Return 'check AFTER clear so that grid is empty if it is passed null


                Dim bMax As Integer = Me.CurrentMax
                Dim count As Integer = Me.myLog.Count
                Dim srcAdded As Integer = 0

                'to reduce time spent reallocating array, temporarily clear DataSource
                Me.DataSource = EMPTY_LE_LIST
                For Each c As LogCategories In LogEntry.Categories
                    For Each le As LogEntry In Me.myLog.Entries(c)
                        ' Exit For leaves only the inner loop, but the condition stays true, so
                        ' each later category stops at its first entry. Stopping requires more
                        ' than one entry to remain, because a lone leftover takes the row the
                        ' count line would use. With a cap of 5 and 6 entries all 6 are shown;
                        ' with 7 entries, 5 are shown plus a line counting 2.
                        If Me._source.Count >= bMax AndAlso count - srcAdded > 1 Then Exit For
                        Me._source.Add(le)
                        srcAdded += 1
                    Next
                Next
                Me.DataSource = Me._source

                If srcAdded < count Then
                    Dim numShort As Integer = count - srcAdded
                    ' The count passed for the verb is swapped (2 for a single entry, 1
                    ' otherwise), so the verb's form is the opposite of the noun's.
                    Me._source.Add(New LogEntry(LogCategories.Information, MakePluralPhrase("entry", numShort, False, True) & " " &
                                                                           PluralizeIf("remain", If(numShort = 1, 2, 1), False, True) & " unshown."))
                End If
                If oldAutoSize Then
                    Me.AutoSizeRows()
                    ' The last column is left out of column autosizing.
                    Me.AutoSizeCols(0, Me.Cols.Count - 2, 0) 'exclude spacer and last col
                End If
            Finally
                Me._autoSize = oldAutoSize
                Me.EndUpdate()
                If Not Me.myLog Is Nothing Then Me.myLog.ReleaseReadingLock()
            End Try
        End Set
    End Property

    <Browsable(False)>
    Default Public ReadOnly Property EntryAt(loc As Point) As LogEntry 'note: unlike index locator, DEF'S IN GRID COORDINATES
        Get
            Dim hti As HitTestInfo = Me.HitTest(loc.X, loc.Y)
            Dim r As Integer = hti.Row
            If r >= Me.Rows.Count OrElse r < 0 Then
                Return Nothing
            Else
                Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LogEntry)(Me, r)
            End If
        End Get
    End Property

    <Browsable(False)>
    Default Public ReadOnly Property EntryAt(index As Integer) As LogEntry
        Get
            ' The index is a position in _source, not a grid row, and it can land on the appended
            ' count line.
            Return Me._source(index)
        End Get
    End Property

    '--------------------------------------------------------------------------

    Protected ReadOnly Property CurrentMax As Integer
        Get
            ' -1 with no log; when uncapped, the cap is the log's own count.
            If Me.myLog Is Nothing Then Return -1
            Return If(Me._maxEntries = -1, Me.myLog.Count, Me._maxEntries)
        End Get
    End Property

    Protected ReadOnly Property Full As Boolean
        Get
            If Me._maxEntries = -1 Then Return False
            ' _source.Count includes any count line, so a capped grid with hidden entries is
            ' always Full.
            Return Me._source.Count >= Me.CurrentMax
        End Get
    End Property

    Protected Sub RebuildSource()
        Dim l As Log = Me.myLog
        ' Clearing to Nothing and back forces the Log setter to refill from scratch with the
        ' current cap.
        Me.Log = Nothing
        Me.Log = l
    End Sub


    Protected Overrides Sub OnAfterResizeColumn(e As RowColEventArgs)
        MyBase.OnAfterResizeColumn(e)
        ' A new Message column width changes how text wraps, so row heights must be recomputed.
        If e.Col = Me.Cols("Message").Index AndAlso Me._autoSize Then Me.AutoSizeRows()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        If Me._autoSize Then Me.AutoSizeRows()
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)

        Dim hti As HitTestInfo = Me.HitTest(e.X, e.Y)
        ' A click on the fixed header rows or below the last row clears the current cell, so
        ' nothing stays selected.
        If hti.Row < Me.Rows.Fixed OrElse hti.Row >= Me.Rows.Count Then
            Me.Row = -1
            Me.Col = -1
        End If
    End Sub

    Protected Overrides Sub OnGridChanged(sender As Object, e As GridChangedEventArgs)
        MyBase.OnGridChanged(sender, e)

        If Me._autoSize AndAlso e.GridChangedType = GridChangedTypeEnum.CellChanged Then
            Me.AutoSizeRow(e.r1)
        End If
    End Sub

    Protected Sub AddTagColumn()
        Me.BeginUpdate()
        Try
            ' Inserted at index 2 and then counted into Frozen, so it scrolls with the two leading
            ' frozen columns; RemoveTagColumn undoes both.
            Dim newC As Column = Me.Cols.Insert(2)
            newC.Name = "Tag"
            newC.Caption = "Tag"
            newC.DataType = GetType(Object)
            newC.AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None

            If Me._autoSize Then Me.AutoSizeCol(newC.Index)

            Me.Cols.Frozen += 1
        Finally
            Me.EndUpdate()
        End Try
    End Sub

    Protected Function RemoveTagColumn() As Boolean
        If Not Me.Cols.Contains("Tag") Then Return False
        Me.BeginUpdate()
        Try
            Me.Cols.Remove("Tag")
            Me.Cols.Frozen -= 1
        Finally
            Me.EndUpdate()
        End Try
        Return True
    End Function

    Protected Friend Sub OnLoad()
        Me.BeginUpdate()
        Try
            If Me.Cols.Contains("IconImage") Then
                With Me.Cols("IconImage")
                    .DataType = GetType(Bitmap)
                    .AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None
                End With
            End If
            If Cols.Contains("Message") Then
                Me.Cols("Message").AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None
            End If

            Me.Styles.Normal.WordWrap = True 'needed for AutoSizeRows to work

            ' Sets the frozen count that AddTagColumn and RemoveTagColumn later adjust by one.
            ManageRowIndices(Me, -1, -1, Integer.MinValue)

            Me.Cols.Frozen = If(ShowTagColumn, 3, 2)

            If Me._autoSize Then
                Me.AutoSizeRows()
                Dim lastR As Integer = Me.Cols.Count - 2
                ' Same range as in the Log setter, so the last column is never autosized.
                Me.AutoSizeCols(0, lastR, 0)
            End If

            ' The grid starts with no current cell.
            Me.Row = -1
            Me.Col = -1
        Finally
            Me.EndUpdate()
        End Try
    End Sub

    Private Sub myLog_AddedEntry(who As Log, e As LogEntryEventArgs) Handles myLog.AddedEntry
        ' Ignores events whose sender is not the current log.
        If Not who Is Me.myLog Then Return
        If Not Me.Full Then Me._source.Add(e.Entry)
        ' Reaching the cap, or already being at it, triggers a rebuild so the count line is
        ' recomputed. With a cap of 5 and 4 shown, the fifth entry is appended and then a rebuild
        ' shows exactly 5 with no count line.
        If Me.Full Then Me.RebuildSource()
    End Sub

    Private Sub myLog_RemovedEntry(who As Log, e As LogEntryEventArgs) Handles myLog.RemovedEntry
        If Not who Is Me.myLog Then Return
        Dim oldFull As Boolean = Me.Full
        ' Removing an entry that is not shown leaves _source unchanged.
        Me._source.Remove(e.Entry)
        ' When the grid was full, a hidden entry may now fit and the count line is stale, so the
        ' whole list is refilled.
        If oldFull Then Me.RebuildSource()
    End Sub
End Class
