' A dialog that lists unresolved specification items in a grid, lets the user tick the ones to
' accept, and exposes those ticks through Selections once it closes. The constructor wraps the
' items in a bindable list, and OnLoad binds it, sorts it by issue and colors the rows whose issue
' is Different. Check state is not kept on the items: the grid's unbound selection column reads
' and writes a dictionary, and the select and deselect buttons fill that dictionary for every
' item. While the form is visible it listens to the driver for canceled spec additions and shows a
' failure message.
Imports Common.Events
Imports Common.Util
Imports C1Common.FlexGrid
Imports Common.Identified
Imports System.Text
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging.GUI

Public Class frmChooseUnresolvedSpecs

#Region " Fields "


    ''' <summary>
    ''' The wrapper built in the constructor; it is also the grid's data source, so the select
    ''' buttons walk the same items the grid shows.
    ''' </summary>
    Private _unresolved As IEnumerable(Of UnresolvedSpecInfo)

    ''' <summary>
    ''' Keyed by reference identity, so two items that compare equal still keep separate ticks; 24
    ''' is only the starting capacity. An item that was never touched has no entry, and readers
    ''' treat a missing entry as not selected.
    ''' </summary>
    Private _selDict As Dictionary(Of UnresolvedSpecInfo, Boolean) = New Dictionary(Of UnresolvedSpecInfo, Boolean)(24, ReferenceEqualityComparer(Of UnresolvedSpecInfo).INSTANCE)

    ''' <summary>
    ''' Assigning this WithEvents field attaches the driver handler and assigning Nothing detaches
    ''' it, so the closed form stops receiving driver events.
    ''' </summary>
    Private WithEvents myDriver As Driver = Driver.INSTANCE


#End Region 'Fields

#Region " Log_Entry_Prototypes "
    Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider()
    ''' <summary>
    ''' message manager for failure to add <see cref="DieselGeneratorSpec"/> to library. 
    ''' </summary>
    Protected Shared ReadOnly MMAddFailed As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

#End Region 'Log_Entry_Prototypes

#Region " Properties "

    ''' <summary>
    ''' A read-only view of the live dictionary, so it can have fewer entries than there are items;
    ''' a missing key means unselected.
    ''' </summary>
    Public ReadOnly Property Selections As System.Collections.Generic.IReadOnlyDictionary(Of UnresolvedSpecInfo, Boolean)
        Get
            Return _selDict
        End Get
    End Property

#End Region 'Properties

#Region " Event Handlers "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Dim issueCol = gridUnresolved.Cols("Issue").Index

        gridUnresolved.DataSource = _unresolved
        gridUnresolved.AutoSizeCols()

        ' Sorting after binding groups the rows by issue, and coloring runs after the sort so it
        ' sees the final row order.
        gridUnresolved.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, issueCol)

        ColorAllRows()
    End Sub

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        ' Reattaches the driver each time the form is shown, because OnFormClosed clears it.
        If Visible Then myDriver = Driver.INSTANCE
        MyBase.OnVisibleChanged(e)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        myDriver = Nothing
        MyBase.OnFormClosed(e)
    End Sub
#End Region 'Event Handlers

#Region " Methods "

    ''' <summary>
    ''' The loop starts at .Fixed to skip header rows; only Different items get the style, and the
    ''' other rows keep the default.
    ''' </summary>
    Private Sub ColorAllRows()
        Dim resolvedSpecStyle = gridUnresolved.Styles("DifferentStyle")
        With gridUnresolved.Rows
            For i As Integer = .Fixed To .Count - 1
                Dim curItem = GetBoundRowItem(Of UnresolvedSpecInfo)(.Item(i))
                If curItem.Issue = UnresolvedSpecInfo.IssueEnum.Different Then
                    .Item(i).Style = resolvedSpecStyle
                End If
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Adds or overwrites an entry for every item, then Invalidate makes the grid repaint and
    ''' re-read the ticks through GetUnboundValue.
    ''' </summary>
    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        For Each item In _unresolved
            If Not _selDict.ContainsKey(item) Then
                _selDict.Add(item, True)
            Else
                _selDict(item) = True 'modify selection dictionary to mark selected
            End If
        Next item
        gridUnresolved.Invalidate()
    End Sub

    Private Sub btnDeselectAll_Click(sender As Object, e As EventArgs) Handles btnDeselectAll.Click

        For Each item In _unresolved
            If Not _selDict.ContainsKey(item) Then
                _selDict.Add(item, False)
            Else
                _selDict(item) = False 'modify selection dictionary to mark deselected
            End If
        Next item
        gridUnresolved.Invalidate()
    End Sub

    ''' <summary>
    ''' Supplies the unbound columns from the row's bound item. An item with no dictionary entry
    ''' shows unchecked, because isChecked stays False when TryGetValue finds no key.
    ''' </summary>
    Private Sub gridUnresolved_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridUnresolved.GetUnboundValue
        Dim selCol = gridUnresolved.Cols("SelectedCol").Index
        Dim specifiedEntityCol = gridUnresolved.Cols("SpecifiedEntityCol").Index
        Dim guidCol = gridUnresolved.Cols("GUID").Index

        Dim curItem = GetBoundRowItem(Of UnresolvedSpecInfo)(gridUnresolved, e.Row)
        If curItem IsNot Nothing Then
            If e.Col = specifiedEntityCol Then
                e.Value = curItem.SpecifiedEntity.StringID
            ElseIf e.Col = guidCol Then
                e.Value = curItem.Specification.GUID
            ElseIf e.Col = selCol Then
                Dim isChecked As Boolean = False
                _selDict.TryGetValue(curItem, isChecked)
                e.Value = isChecked 'pull from selection dictionary
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the user's checkbox toggle, converted with CBool, under the row's item.
    ''' </summary>
    Private Sub gridUnresolved_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridUnresolved.SetUnboundValue
        Dim selCol = gridUnresolved.Cols("SelectedCol").Index
        If e.Col = selCol Then
            Dim curItem = GetBoundRowItem(Of UnresolvedSpecInfo)(gridUnresolved, e.Row)
            If curItem IsNot Nothing Then
                _selDict(curItem) = CBool(e.Value) 'put new selection value in dictionary
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the tip when the mouse is not over a bound row or the item has no differences, so an
    ''' earlier tip does not linger. The tip is rebuilt on every move.
    ''' </summary>
    Private Sub gridUnresolved_MouseMove(sender As Object, e As MouseEventArgs) Handles gridUnresolved.MouseMove
        Dim item As UnresolvedSpecInfo = _
            GetBoundRowItem(Of UnresolvedSpecInfo)(gridUnresolved, gridUnresolved.MouseRow)
        If item Is Nothing OrElse Not item.HasDifferences Then
            toolTip.SetToolTip(gridUnresolved, "")
        Else
            toolTip.SetToolTip(gridUnresolved, MakeDifferencesTip(item))
        End If


    End Sub

    ''' <summary>
    ''' Builds an HTML table with one row per difference, using First as our value and Second as
    ''' theirs. For example, a difference "Rating" with (500, Nothing) gives the row Rating | 500 |
    ''' an empty cell.
    ''' </summary>
    Private Function MakeDifferencesTip(item As UnresolvedSpecInfo) As String
        Dim sb As New StringBuilder(1024) 'preallocate room for 1024 characters

        sb.AppendLine("<table border=""2"">") 'write table tag with a border 2 pixels (should make this an option)

        sb.AppendLine("<tr>") 'table row
        sb.Append("<th><b>Property</b></th>") 'header for property name column
        sb.Append("<th><b>Yours</b></th>") 'header for our value
        sb.Append("<th><b>Theirs</b></th>") 'header for the other value
        sb.AppendLine("</tr>") 'end of table row

        For Each de In item.Differences
            Dim name As String = de.Key
            Dim ourValue As String = de.Value.First?.ToString
            Dim theirValue As String = de.Value.Second?.ToString

            ourValue = If(ourValue, "")
            theirValue = If(theirValue, "")

            sb.AppendLine("<tr>") 'table row
            sb.Append("<th>" & name & "</th>") 'property name cell
            sb.Append("<th>" & ourValue & "</th>") 'our value cell
            sb.Append("<th>" & theirValue & "</th>") 'other value cell
            sb.AppendLine("</tr>") 'end of table row
        Next

        sb.AppendLine("</table>") 'end of table
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Setting DialogResult before Close lets the caller of ShowDialog tell OK from Cancel before
    ''' reading Selections.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Selects everything first, so the dictionary is complete before the dialog closes as OK.
    ''' </summary>
    Private Sub btnSelAllAndExit_Click(sender As Object, e As EventArgs) Handles btnSelAllAndExit.Click
        btnSelectAll_Click(sender, e)
        btnOk_Click(sender, e)
    End Sub

    Private Sub myDriver_AddDieselGeneratorSpecificationCanceled(sender As Driver, args As ModifyListCanceledEventArgs(Of DieselGeneratorSpec)) Handles myDriver.AddDieselGeneratorSpecificationCanceled
        ' The shared manager takes the log from the event arguments each time, right before it is
        ' shown.
        MMAddFailed.Log = args.Log
        MMAddFailed.Show()
    End Sub

    Public Sub New(unresolved As IEnumerable(Of UnresolvedSpecInfo))

        ' This call is required by the designer.
        InitializeComponent()
        ' The grid binds to this wrapper rather than to the caller's sequence.
        _unresolved = New ObservableBindingList(Of UnresolvedSpecInfo)(unresolved, 0, SortType.Default)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region ' Methods
End Class
