' Lets the user pick busses of a microgrid from a grid of check boxes and hands them back through
' Selections when the dialog closes. RebuildBusGrid fills the grid on load, and again when
' TabooBusses or IncludedDesignOptions change after the window handle exists. Each row keeps its
' Bus object in the "Bus" column and a check in the "Selected" column. Clicks and check changes
' update the shared _selections set, and ResetSelectionChecks then redraws every check from that
' set, so the set, not the grid, decides what is checked.
Imports MDT.Common.BindingList
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Util
Imports MDT.Common
Imports MDT.Common.Databinding
Imports MDT.Common.Collections
Imports MDT.Common.Collections.UtilFuncs
Imports C1Common.FlexGrid

Public Class frmSelectBus
    Inherits Form


    Public Enum SelectionModeEnum
        [Single]
        Multiple
    End Enum

    Protected WithEvents myMicrogrid As Microgrid
    Public Property SelectionMode As SelectionModeEnum
        Get
            Return _selMode
        End Get
        Set(value As SelectionModeEnum)
            ' Setting the same mode again does nothing.
            If value = _selMode Then Return

            _selMode = value
            AssertSelectionMode()
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the form's own set. The setter copies the items, so a Nothing value
    ''' throws in the loop. It then collapses the tree and re-checks the rows, expanding the nodes
    ''' that hold selected busses.
    ''' </summary>
    Public Property Selections As Collections.IReadOnlyCollection(Of Bus)
        Get
            Return _selections
        End Get
        Set(value As Collections.IReadOnlyCollection(Of Bus))
            _selections.Clear()
            For Each n As Bus In value
                _selections.Add(n)
            Next
            C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridBusses, True)
            ResetSelectionChecks(True)
        End Set
    End Property

    Public Property TabooBusses As Collections.IReadOnlyCollection(Of Bus)
        Get
            Return _taboo
        End Get
        Set(value As Collections.IReadOnlyCollection(Of Bus))
            _taboo.Clear()
            For Each n As Bus In value
                _taboo.Add(n)
            Next
            ' Before the handle exists the grid is built later by OnLoad, so here only the set
            ' changes.
            If Me.IsHandleCreated Then
                RebuildBusGrid()
            End If
        End Set
    End Property

    Public Property IncludedDesignOptions As Collections.IReadOnlyCollection(Of MicrogridDesignOption)
        Get
            Return _includedOpts
        End Get
        Set(value As Collections.IReadOnlyCollection(Of MicrogridDesignOption))
            ' Skips both the copy and the rebuild when ItemListEquality reports that the new list
            ' matches the current one.
            If Common.Collections.UtilFuncs.ItemListEquality(value, _includedOpts, Nothing) Then Return
            _includedOpts.Clear()
            Common.Collections.UtilFuncs.CopyTo(value, _includedOpts)
            If Me.IsHandleCreated Then
                RebuildBusGrid()
            End If
        End Set
    End Property
    Private ReadOnly _includedOpts As New UIDHashSet(Of MicrogridDesignOption)(1)
    Private _selMode As SelectionModeEnum = SelectionModeEnum.Single

    Private _selections As New UIDHashSet(Of Bus)(25)
    Private _taboo As New UIDHashSet(Of Bus)(5)

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        RebuildBusGrid()
    End Sub

    ''' <summary>
    ''' Lists every bus of the microgrid, then adds busses reached through design option bus
    ''' options. Taboo busses are left out in both steps. The rows are then rewritten in place and
    ''' their checks are taken from _selections.
    ''' </summary>
    Protected Sub RebuildBusGrid()
        ' Now allow the ultimate selection to be made.
        Const colName As String = "Bus"
        With gridBusses
            .BeginUpdate()
            Try
                ' Construct the list of non-taboo busses
                Dim busses As New UIDHashSet(Of Bus)(myMicrogrid.Busses.Count)

                For Each n As Bus In myMicrogrid.Busses
                    If _taboo.Contains(n) Then Continue For
                    busses.Add(n)
                Next

                For Each dsgnOpt As MicrogridDesignOption In myMicrogrid.DesignOptions
                    ' An empty _includedOpts means every design option is used, not none.
                    If _includedOpts.Count > 0 AndAlso Not _includedOpts.Contains(dsgnOpt) Then Continue For
                    For Each op As BusDesignOption In dsgnOpt.BusOptions
                        ' Skips busses already in the list, so each bus gets only one row.
                        If busses.Contains(op.Bus) Then Continue For
                        If _taboo.Contains(op.Bus) Then Continue For
                        busses.Add(op.Bus)
                    Next
                Next

                '//Now have gridbusses fill in a list
                Dim r As Integer = .Rows.Fixed
                ' This trims rows left over from an earlier build and keeps the fixed rows. Any
                ' rows still missing are added by AddRowIfNeeded.
                .Rows.Count = busses.Count + .Rows.Fixed
                ' For example, with one fixed row and three busses, Count becomes 4 and the busses
                ' fill rows 1 to 3.
                Dim colIdx As Integer = .Cols(colName).Index
                For Each bus As Bus In busses
                    Dim row As Row = AddRowIfNeeded(r)
                    row(colIdx) = bus
                    ' Rows reused from an earlier build get their check reset here, so stale
                    ' checks do not survive.
                    UpdateCellCheck(r, bus)
                    r += 1
                Next
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    Private Function UpdateCellCheck(r As Integer, n As Bus) As Boolean
        Dim isSelected As Boolean = _selections.Contains(n)
        gridBusses.SetCellCheck(r, gridBusses.Cols("Selected").Index,
                                            If(isSelected, CheckEnum.Checked, CheckEnum.Unchecked))
        Return isSelected
    End Function

    ''' <summary>
    ''' In RebuildBusGrid the row count is set before this is called, so currRow stays below Count
    ''' there and the existing row is returned.
    ''' </summary>
    Private Function AddRowIfNeeded(currRow As Integer) As Row
        If currRow >= gridBusses.Rows.Count Then
            gridBusses.Rows.Add(gridBusses.Rows.Count - currRow + 1)
        End If
        Return gridBusses.Rows(currRow)
    End Function

    Private Sub ResetSelectionChecks(Optional makeSelsVisible As Boolean = False)
        ' UpdateCellCheck changes checks, so the handler is detached to keep those changes from
        ' feeding back into _selections. It is re-attached at the end.
        RemoveHandler gridBusses.CellChecked, AddressOf gridBusses_CellChecked

        Dim checkCol As Integer = gridBusses.Cols("Selected").Index
        Dim nameCol As Integer = gridBusses.Cols("Bus").Index
        With gridBusses
            Try
                .BeginUpdate()
                With gridBusses.Rows
                    For r As Integer = .Fixed To .Count - 1
                        Dim currBus As Bus = TryCast(.Item(r)(nameCol), Bus)
                        If currBus Is Nothing Then Continue For

                        ' Only Single mode scrolls. With several selected busses, each one would
                        ' move the view again.
                        If UpdateCellCheck(r, currBus) AndAlso makeSelsVisible Then
                            MakeVisible(r, _selMode = SelectionModeEnum.Single)
                        End If
                    Next
                End With
            Finally
                .EndUpdate()
            End Try

        End With

        AddHandler gridBusses.CellChecked, AddressOf gridBusses_CellChecked
    End Sub

    Private Sub AssertSelectionMode()
        Select Case _selMode
            Case SelectionModeEnum.Single
            Case SelectionModeEnum.Multiple
        End Select

    End Sub

    ''' <summary>
    ''' Turns a check change into a change of _selections, then redraws all checks from the set.
    ''' </summary>
    Private Sub gridBusses_CellChecked(sender As Object, e As RowColEventArgs) Handles gridBusses.CellChecked
        Dim selected As Boolean = gridBusses.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked
        Dim slctdNameCol As Integer = gridBusses.Cols("Bus").Index
        Dim nBus As Bus = TryCast(gridBusses(e.Row, slctdNameCol), Bus)
        If nBus Is Nothing Then Return

        If selected Then
            ' Clearing before the add leaves only the newly checked bus selected. The redraw below
            ' then unchecks the row that was selected before.
            If _selMode = SelectionModeEnum.Single Then
                _selections.Clear()
            End If
            _selections.Add(nBus)
        Else
            _selections.Remove(nBus)
        End If

        ResetSelectionChecks()
    End Sub


    ''' <summary>
    ''' Expands the row's node and, through recursion, every parent, so the row can be seen in the
    ''' tree.
    ''' </summary>
    Private Sub MakeVisible(r As Integer, Optional scroll As Boolean = False)
        Dim row As Row = gridBusses.Rows(r)
        If row.Node IsNot Nothing Then
            row.Node.Expanded = True
            If row.Node.Parent IsNot Nothing Then
                MakeVisible(row.Node.Parent.Row.Index, False)
            End If
        End If

        If scroll Then
            ' Puts the row about five rows below the top. Row 12 gives TopRow 7, and row 3 gives
            ' 0.
            gridBusses.TopRow = Math.Max(r - 5, 0)
        End If
    End Sub

    Private Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
        ' With the set emptied, the dialog closes as OK with no selection.
        _selections.Clear()
        btnOK_Click(btnOK, e)
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    Private Sub gridBusses_MouseClick(sender As Object, e As MouseEventArgs) Handles gridBusses.MouseClick
        OnCellClicked(e)
    End Sub

    Private Sub gridBusses_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gridBusses.MouseDoubleClick
        ' The click runs first, so the bus under the pointer is selected before the dialog closes.
        OnCellClicked(e)
        btnOK_Click(btnOK, EventArgs.Empty)
    End Sub

    Private Sub OnCellClicked(e As MouseEventArgs)
        ' HitTest with no argument tests the current mouse position, not e.
        Dim hti As HitTestInfo = gridBusses.HitTest()
        With gridBusses.Rows
            If hti.Row >= .Fixed AndAlso hti.Row < .Count Then
                Dim selectedCol As Integer = gridBusses.Cols("Selected").Index
                ' A click always checks, so clicking a checked row keeps it selected. The handler
                ' is called directly so that _selections follows the new check.
                gridBusses.SetCellCheck(hti.Row, selectedCol, CheckEnum.Checked)
                gridBusses_CellChecked(gridBusses, New RowColEventArgs(hti.Row, selectedCol))
            End If
        End With
    End Sub

    ''' <summary>
    ''' The microgrid is read by RebuildBusGrid on load, so it must not be Nothing.
    ''' </summary>
    Public Sub New(forMG As Microgrid)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMicrogrid = forMG

    End Sub
End Class
