' Shows every realization of a water network design option in a grid and lets the user pick which
' ones are included, where included is the inverse of the option's taboo state. The grid is bound
' to a copy of the option's unfiltered realization list. Its Included and StringID columns are
' unbound, so they are read from and written to the option on demand. Taboo changes come back as
' events from the option; each one refreshes the Included column and pushes its undo pack onto the
' form's undo stack. Grid edits and bulk check or uncheck all go through the option, never
' straight into the grid.
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Events
Imports DRANONO.GUI.Controls

Public Class frmWaterDesOptRealizations
    Inherits MDTWaterNetForm

#Region "Controls"

    Private WithEvents myDesOpt As WaterNetworkDesignOption
    ''' <summary>
    ''' Holds every realization so that rows are hidden by visibility only and are never removed
    ''' from the bound data.
    ''' </summary>
    Private _masterList As IReadOnlyList(Of IComplexOptionRealization)

#End Region ' Controls

#Region "Form Methods"

    ''' <inheritdocs />
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridReals, True, True)

            ShowMainMenu = False
            ShowToolBar = True
            ShowStatusBar = False

            _masterList = myDesOpt.Enumerate(True) ' Always enumerate with unfiltered rows so you can always add back a filtered row if it was cut out by filtering.

            ' A separate BindingList is filled from the master list and becomes the grid's data
            ' source, so the grid never binds to the option's own list.
            Dim asList As New System.ComponentModel.BindingList(Of IComplexOptionRealization)
            For Each real As IComplexOptionRealization In _masterList
                asList.Add(real)
            Next
            gridReals.DataSource = asList

            tsbEditCopy.Visible = False
            tsbEditCut.Visible = False
            tsbEditPaste.Visible = False
            tssEditItems.Visible = False

            tsbFileNew.Visible = False
            tsbFileOpen.Visible = False
            tsbFilePrint.Visible = False
        End If
    End Sub
    ''' <inheritdocs />
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing the WithEvents field detaches the Handles-bound handlers, so the option stops
        ' calling into the closed form.
        myDesOpt = Nothing
    End Sub

#End Region ' Form Methods

#Region "Grid Methods"

    ' Special: Set GetUnboundValue event:
    Private Sub gridReals_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridReals.GetUnboundValue
        ' Only the two unbound columns get values here. The row test skips fixed header rows: with
        ' one fixed row, row 0 gets nothing and row 1 maps to the first bound realization.
        Dim colTaboo As Integer = gridReals.Cols("Included").Index
        Dim colName As Integer = gridReals.Cols("StringID").Index
        If e.Col = colTaboo OrElse e.Col = colName Then
            If e.Row >= gridReals.Rows.Fixed AndAlso e.Row < gridReals.Rows.Count Then
                Dim real As WaterNetworkDesignOptionRealization = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterNetworkDesignOptionRealization)(gridReals, e.Row)
                If e.Col = colTaboo Then
                    ' The value is negated, so a taboo realization shows as an unchecked box.
                    e.Value = Not myDesOpt.IsTaboo(real)
                Else
                    e.Value = real.StringID
                End If
            End If
        End If
    End Sub

    Private Sub gridReals_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridReals.SetUnboundValue
        If e.Row >= gridReals.Rows.Fixed AndAlso e.Row < gridReals.Rows.Count Then
            Dim colTaboo As Integer = gridReals.Cols("Included").Index
            If e.Col = colTaboo Then
                Dim real As WaterNetworkDesignOptionRealization = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterNetworkDesignOptionRealization)(gridReals, e.Row)
                If real IsNot Nothing Then
                    ' Checking the box sets taboo to False. The option then raises its added or
                    ' removed taboo event, and the handlers below repaint the column.
                    myDesOpt.IsTaboo(real) = Not CBool(e.Value)
                End If
            End If
        End If
    End Sub

    Private Sub gridReals_SelChange(sender As Object, e As EventArgs) Handles gridReals.SelChange
        Dim selReals As IReadOnlyCollection(Of WaterNetworkDesignOptionRealization) = C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of WaterNetworkDesignOptionRealization)(gridReals, False)
        ' Cleared first, so an empty or multiple selection leaves the details blank under the
        ' plain "Details" title.
        rtbDetails.Text = String.Empty

        If selReals.Count = 1 Then
            rtbDetails.Text = selReals.First.WriteText(0, 100, Nothing, False, False).ToString
            cspRealDetails.Text = "Details of " & selReals.First.StringID
        Else
            cspRealDetails.Text = "Details"
        End If
    End Sub

#End Region ' Grid Methods

#Region "Taboo Methods"
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
    Private Sub btnFinish_Click(sender As Object, e As EventArgs) Handles btnFinish.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub
    Private Sub myDesOpt_AddedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String)) Handles myDesOpt.AddedTabooRealization
        gridReals.Cols("Included").Invalidate()
        ' Each accepted taboo change lands on the undo stack, and the column is invalidated so the
        ' grid reads the new state.
        myUndoStack.Push(args.UndoPack)
        Me(False, True, True, True) = True
    End Sub
    Private Sub myDesOpt_AfterAddingTabooRealization(sender As IComplexOption, args As ModifyingListEventArgs(Of String)) Handles myDesOpt.AfterAddingTabooRealization
        entity_AfterChangingProp(sender, args)
    End Sub
    Private Sub myDesOpt_AddTabooRealizationCanceled(sender As IComplexOption, args As ModifyListCanceledEventArgs(Of String)) Handles myDesOpt.AddTabooRealizationCanceled
        ' A vetoed change leaves the taboo state as it was, and only the reasons are shown.
        DisplayCancellationReasons(args, True)
    End Sub
    Private Sub myDesOpt_AfterRemovingTabooRealization(sender As IComplexOption, args As ModifyingListEventArgs(Of String)) Handles myDesOpt.AfterRemovingTabooRealization
        entity_AfterChangingProp(sender, args)
    End Sub
    Private Sub myDesOpt_RemovedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String)) Handles myDesOpt.RemovedTabooRealization
        gridReals.Cols("Included").Invalidate()
        myUndoStack.Push(args.UndoPack)
        Me(False, True, True, True) = True
    End Sub
    Private Sub myDesOpt_RemoveTabooRealizationCanceled(sender As IComplexOption, args As ModifyListCanceledEventArgs(Of String)) Handles myDesOpt.RemoveTabooRealizationCanceled
        DisplayCancellationReasons(args, True)
    End Sub
    Private Sub tsbCheckAll_Click(sender As Object, e As EventArgs) Handles tsbCheckAll.Click
        ' False means no realization is taboo, so every box becomes checked; Uncheck All passes
        ' True instead.
        ChangeAllTabooStates(False)
    End Sub
    Private Sub tsItemUncheckAll_Click(sender As Object, e As EventArgs) Handles tsItemUncheckAll.Click
        ChangeAllTabooStates(True)
    End Sub
    Private Sub tsbHideDeselected_Click(sender As Object, e As EventArgs) Handles tsbHideDeselected.Click
        FilterSelected(True)
    End Sub
    ''' <summary>
    ''' When showSelOnly is True, rows whose realization is taboo are hidden; otherwise every data
    ''' row is shown again. EndUpdate sits in Finally, so grid repainting resumes even if the loop
    ''' throws.
    ''' </summary>
    Private Sub FilterSelected(showSelOnly As Boolean)
        gridReals.BeginUpdate()
        Try
            If showSelOnly Then
                With gridReals.Rows
                    For i As Integer = .Fixed To .Count - 1
                        Dim real As WaterNetworkDesignOptionRealization = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of WaterNetworkDesignOptionRealization)(gridReals, i)
                        .Item(i).Visible = Not myDesOpt.IsTaboo(real)
                    Next
                End With
            Else
                With gridReals.Rows
                    For i As Integer = .Fixed To .Count - 1
                        .Item(i).Visible = True
                    Next
                End With
            End If
        Finally
            gridReals.EndUpdate()
        End Try
    End Sub

    Private Sub ChangeAllTabooStates(toVal As Boolean)
        ' A bulk change discards the current taboo states rather than keeping them.
        ChangeAllTabooStates(New TabooAllFilter(toVal), False)
    End Sub

    Private Sub ChangeAllTabooStates(tester As IRealizationTabooFilter, Optional keepCurrentTaboo As Boolean = True)
        If Not keepCurrentTaboo Then
            ' All rows are unhidden before taboo states are replaced, so a row hidden as taboo
            ' does not stay hidden after it becomes included.
            FilterSelected(False)
        End If
        gridReals.BeginUpdate()
        Try
            ' The filter can raise many per-realization events; wrapping it in Begin/EndUpdate
            ' lets the grid repaint once at the end.
            myDesOpt.ApplyTabooFilter(tester, keepCurrentTaboo)
        Finally
            gridReals.EndUpdate()
        End Try
    End Sub

#End Region ' Taboo Methods

#Region "Subclass Instance"

    Public Sub New(wnOpt As WaterNetworkDesignOption, parent As Form, utils As SubformUtilities)
        ' The base form gets the option's water network, or Nothing when no option is given.
        MyBase.New(If(wnOpt Is Nothing, Nothing, wnOpt.WaterNetwork), parent, utils)
        InitializeComponent()
        ' The option is assigned after InitializeComponent, which attaches the option event
        ' handlers once the grid they invalidate exists.
        myDesOpt = wnOpt
    End Sub
#End Region

End Class
