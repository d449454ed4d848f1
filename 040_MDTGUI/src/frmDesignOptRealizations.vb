' Shows every realization of a microgrid design option in a grid and lets the user include or
' exclude each one by toggling its taboo state on the option. At load the grid is bound to a list
' copied from the option's enumeration; the "Included" and "StringID" columns are unbound and are
' read and written through the option's IsTaboo and the row item. Taboo changes made by a checkbox
' or by a toolbar filter return as events from the option, which invalidate the Included column,
' push undo packs and flag the form as needing a save. The option is supplied in the constructor,
' must be set before load, and is released on close.
Imports System.ComponentModel
Imports Common.Events
Imports Common.Events.UndoPackEventArgs

Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Application.GUI
Imports DRANONO.GUI.Controls.UtilFuncs
Imports Common.Windows
Imports MDT.GUI.Controls

Public Class frmDesignOptRealizations
    Inherits MDTMicrogridForm

# Region " Fields "

    ''' <summary>
    ''' Get the design option owning the realizations viewed in this form.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents myDesOpt As MicrogridDesignOption

    ''' <summary>
    ''' Realizations from the option's enumeration, captured once at load; the grid works on a copy
    ''' of these, so items the option gains later do not appear as rows.
    ''' </summary>
    Private _masterList As Common.Collections.IReadOnlyList(Of IComplexOptionRealization)

# End Region

# Region " Methods Framework-Level "

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Me.DesignMode Then Exit Sub

        'Set defaults
        DefaultInitializeGrid(Me.gridReals, True, True)
        Me.ShowMainMenu = False
        Me.ShowToolBar = True
        Me.ShowStatusBar = False

        ' Needs myDesOpt to be set, which the constructor does before the form can load.
        Me._masterList = Me.myDesOpt.Enumerate(True)

        'Populate grid
        Dim bindingList As New System.ComponentModel.BindingList(Of IComplexOptionRealization)
        For Each item As IComplexOptionRealization In Me._masterList
            bindingList.Add(item)
        Next
        ' Each grid row from Rows.Fixed onward maps to one list item, which GetBoundRowItem
        ' resolves in the handlers below.
        Me.gridReals.DataSource = bindingList

        ' These file and clipboard buttons do not apply to this form and are hidden.
        tsbEditCopy.Visible = False
        tsbEditCut.Visible = False
        tsbEditPaste.Visible = False
        tssEditItems.Visible = False
        tsbFileNew.Visible = False
        tsbFileOpen.Visible = False
        tsbFilePrint.Visible = False

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        'Unhook events
        Me.myDesOpt = Nothing
    End Sub

# End Region

# Region " Methods GUI-Level "

# Region " gridReals "

    ''' <summary>
    ''' Supplies the two unbound columns on demand; other columns and fixed header rows exit early.
    ''' Included is the inverse of taboo: a taboo realization shows as unchecked and a non-taboo one
    ''' as checked.
    ''' </summary>
    Private Sub gridReals_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridReals.GetUnboundValue
        Dim colInc As Integer = Me.gridReals.Cols("Included").Index
        Dim colName As Integer = Me.gridReals.Cols("StringID").Index
        If e.Col <> colInc AndAlso e.Col <> colName Then Exit Sub
        If e.Row < Me.gridReals.Rows.Fixed OrElse e.Row >= Me.gridReals.Rows.Count Then Exit Sub

        Dim row As MicrogridDesignOptionRealization = GetBoundRowItem(Of MicrogridDesignOptionRealization)(Me.gridReals, e.Row)

        If e.Col = colInc Then
            e.Value = Not Me.myDesOpt.IsTaboo(row)
        Else 'e.Col = colName
            e.Value = row.StringID
        End If
    End Sub

    ''' <summary>
    ''' Writes a checkbox edit back to the option: checked (True) sets IsTaboo to False. The grid is
    ''' not refreshed here; the option's Added/Removed taboo events invalidate the column.
    ''' </summary>
    Private Sub gridReals_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridReals.SetUnboundValue
        If e.Row < Me.gridReals.Rows.Fixed OrElse e.Row >= Me.gridReals.Rows.Count Then Exit Sub

        Dim colInc As Integer = Me.gridReals.Cols("Included").Index
        If e.Col <> colInc Then Exit Sub

        Dim row As MicrogridDesignOptionRealization = GetBoundRowItem(Of MicrogridDesignOptionRealization)(Me.gridReals, e.Row)

        If row Is Nothing Then Exit Sub

        Me.myDesOpt.IsTaboo(row) = Not CBool(e.Value)
    End Sub

    ''' <summary>
    ''' The details pane is filled only when exactly one realization is selected; with zero or
    ''' several it is cleared and the header reverts to "Details".
    ''' </summary>
    Private Sub gridReals_SelChange(sender As Object, e As System.EventArgs) Handles gridReals.SelChange

        Dim selectedItems As Common.Collections.IReadOnlyCollection(Of MicrogridDesignOptionRealization) = GetSelectedBoundRowItems(Of MicrogridDesignOptionRealization)(Me.gridReals, False)

        Me.rtbDetails.Text = String.Empty
        If selectedItems.Count = 1 Then
            Me.rtbDetails.Text = selectedItems.First.WriteText(0, 100, Nothing, False, False).ToString()
            Me.cspRealDetails.Text = "Details of " & selectedItems.First.StringID
        Else
            Me.cspRealDetails.Text = "Details"
        End If
    End Sub
# End Region

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnFinish_Click(sender As Object, e As EventArgs) Handles btnFinish.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs after the option marks a realization taboo. Invalidating makes the grid call
    ''' GetUnboundValue again so the checkbox reflects the new state, and the undo pack lets the
    ''' change be reverted.
    ''' </summary>
    Private Sub myDesOpt_AddedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String)) Handles myDesOpt.AddedTabooRealization

        'Ensure the grid is properly invalidated
        Me.gridReals.Cols("Included").Invalidate()

        'Push Undo Onto Stack
        Me.myUndoStack.Push(args.UndoPack)

        'Ensure the form is flagged as needing a save.
        Me(False, True, True, True) = True

    End Sub

    ''' <summary>
    ''' The option refused the change; its reasons are shown to the user and the checkbox keeps its
    ''' old value on the next redraw.
    ''' </summary>
    Private Sub myDesOpt_AddTabooRealizationCanceled(sender As IComplexOption, args As ModifyListCanceledEventArgs(Of String)) Handles myDesOpt.AddTabooRealizationCanceled
        Me.DisplayCancellationReasons(args, True)
    End Sub

    ''' <summary>
    ''' Both before-and-after taboo events go to the shared entity_AfterChangingProp handler.
    ''' </summary>
    Private Sub myDesOpt_AfterAddingTabooRealization(sender As IComplexOption, args As ModifyingListEventArgs(Of String)) Handles myDesOpt.AfterAddingTabooRealization
        Me.entity_AfterChangingProp(sender, args)
    End Sub

    Private Sub myDesOpt_AfterRemovingTabooRealization(sender As IComplexOption, args As ModifyingListEventArgs(Of String)) Handles myDesOpt.AfterRemovingTabooRealization
        Me.entity_AfterChangingProp(sender, args)
    End Sub

    Private Sub myDesOpt_RemovedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String)) Handles myDesOpt.RemovedTabooRealization

        'Ensure the grid is properly invalidated
        Me.gridReals.Cols("Included").Invalidate()

        'Push Undo Onto Stack
        Me.myUndoStack.Push(args.UndoPack)

        'Ensure the form is flagged as needing a save.
        Me(False, True, True, True) = True


    End Sub

    Private Sub myDesOpt_RemoveTabooRealizationCanceled(sender As IComplexOption, args As ModifyListCanceledEventArgs(Of String)) Handles myDesOpt.RemoveTabooRealizationCanceled
        Me.DisplayCancellationReasons(args, True)
    End Sub

#Region "Menu Click"
    ''' <summary>
    ''' A TabooAllFilter built with False marks every realization non-taboo, and the existing taboo
    ''' set is not kept.
    ''' </summary>
    Private Sub tsbCheckAll_Click(sender As Object, e As EventArgs) Handles tsbCheckAll.Click
        Me.ChangeAllTabooStates(False)
    End Sub

    Private Sub tsItemUncheckAll_Click(sender As Object, e As EventArgs) Handles tsItemUncheckAll.Click
        Me.ChangeAllTabooStates(True)
    End Sub

    ''' <summary>
    ''' Combines the diesel and propane filters under one name; keepCurrentTaboo is True, so
    ''' realizations already excluded stay excluded.
    ''' </summary>
    Private Sub tsItemUnusedTanks_Click(sender As Object, e As EventArgs) Handles tsItemUnusedTanks.Click
        Me.ChangeAllTabooStates(New CompoundTabooFilter("Unused Propane or Diesel Tanks",
                                                        New MicrogridDesignOption.UnusedDieselTanksTabooFilter,
                                                        New MicrogridDesignOption.UnusedPropaneTanksTabooFilter), True)
    End Sub

    Private Sub tsItemUncheckIncompletePaths_Click(sender As Object, e As EventArgs) Handles tsItemUncheckIncompletePaths.Click
        Me.ChangeAllTabooStates(New MicrogridDesignOption.IncompletePathTabooFilter, True)
    End Sub

    Private Sub tsItemUncheckTanklessGenerators_Click(sender As Object, e As EventArgs) Handles tsItemUncheckTanklessGenerators.Click
        Me.ChangeAllTabooStates(New CompoundTabooFilter("Tankless Propane or Diesel Generators",
                                                        New MicrogridDesignOption.TanklessDieselGeneratorTabooFilter,
                                                        New MicrogridDesignOption.TanklessPropaneGeneratorTabooFilter), True)
    End Sub

    ''' <summary>
    ''' Hidden rows are shown again only when ChangeAllTabooStates runs with keepCurrentTaboo False.
    ''' </summary>
    Private Sub tsbHideDeselected_Click(sender As Object, e As EventArgs) Handles tsbHideDeselected.Click
        Me.FilterSelected(True)
    End Sub
#End Region

    ''' <summary>
    ''' With showSelOnly True, hides every taboo row; otherwise makes all rows visible. Drawing is
    ''' suspended for the loop, and EndUpdate sits in Finally so the grid repaints even if a lookup
    ''' throws.
    ''' </summary>
    Private Sub FilterSelected(showSelOnly As Boolean)
        Me.gridReals.BeginUpdate()
        Try
            With Me.gridReals.Rows
                If showSelOnly Then
                    For r As Integer = .Fixed To .Count - 1
                        Dim row As MicrogridDesignOptionRealization = GetBoundRowItem(Of MicrogridDesignOptionRealization)(Me.gridReals, r)
                        .Item(r).Visible = Not (Me.myDesOpt.IsTaboo(row))
                    Next r
                Else
                    For r As Integer = .Fixed To .Count - 1
                        .Item(r).Visible = True
                    Next r
                End If
            End With
        Finally
            Me.gridReals.EndUpdate()
        End Try

    End Sub

    Private Sub ChangeAllTabooStates(toVal As Boolean)
        'Tester tests every row
        Me.ChangeAllTabooStates(New TabooAllFilter(toVal), False)
    End Sub
    ''' <summary>
    ''' When the current taboo set is discarded, all rows are unhidden first, so realizations that
    ''' become included are not left invisible. Drawing stays suspended while the option applies the
    ''' filter, since every change it makes raises an event that invalidates the Included column.
    ''' </summary>
    Private Sub ChangeAllTabooStates(tester As IRealizationTabooFilter,
                                     Optional keepCurrentTaboo As Boolean = True)

        If Not keepCurrentTaboo Then Me.FilterSelected(False)

        Me.gridReals.BeginUpdate()

        Try
            Me.myDesOpt.ApplyTabooFilter(tester, keepCurrentTaboo)
        Finally
            Me.gridReals.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' A bus design option added to the option flags the form for the save check, with no grid
    ''' update.
    ''' </summary>
    Private Sub myDesOpt_AddedBusDesignOption(ByVal sender As MicrogridDesignOption, ByVal args As ModifiedListWithUndoEventArgs(Of BusDesignOption)) Handles myDesOpt.AddedBusDesignOption
        Me.NeedsSaveCheck = True
    End Sub


# End Region

# Region " Construction "

    ''' <summary>
    ''' The null-conditional passes Nothing to the base form when mgOpt is Nothing. Assigning
    ''' myDesOpt after InitializeComponent attaches all its Handles handlers.
    ''' </summary>
    Public Sub New(mgOpt As MicrogridDesignOption, parent As Form, utils As SubformUtilities)
        MyBase.New(mgOpt?.Microgrid, parent, utils)
        Me.InitializeComponent()
        Me.myDesOpt = mgOpt
    End Sub

#End Region

End Class
