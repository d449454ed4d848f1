' Handles the grid, menu and button events that edit the obviation and necessitation suboption
' dependencies and their terms. A single selected row in a dependency grid drives the matching
' terms grid: selection changes rebind it, rebuild its element columns and refresh button states.
' The GetSelected helpers return Nothing unless exactly one row is selected, so every editor
' silently does nothing otherwise. Suboption choices go through frmChooseSuboptions, which gets a
' throwaway Utilities so its own edits never reach the form's UndoStack. Term edits are wrapped in
' one UndoPack, and the obviation grid records its sorts on the form's UndoStack.
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports Common.Identified
Imports Common.Application
Imports Common.Collections
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Util
Imports Common.GUI.Util
Imports Common.Entities
Imports Common.Controls.GUI
Imports Common.Identified.GUI

Partial Public Class frmEditSOSSuboptionDependencies
    Inherits TMOSOSForm

#Region "Declarations"

#End Region  ' Declarations

#Region "Grid Event Methods - General"

    ''' <summary>
    ''' Records a sort of the obviation grid as an undoable step. The comparer is read after the
    ''' sort so it is the new one. The same _obvDepSortUndo object gets the new comparer on every
    ''' sort before it is pushed. A data source that is not ISortable records nothing.
    ''' </summary>
    Private Sub gridObvSuboptDep_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridObvSuboptDep.AfterSort
        Dim list = TryCast(gridObvSuboptDep.DataSource, ISortable(Of ObviationSOSSuboptionDependency))
        If list Is Nothing Then Return
        _obvDepSortUndo.NewComparer = list.Comparer
        UndoStack.Push(_obvDepSortUndo)
    End Sub

    Private Sub cmsItemEditNecSrcSubopt_Click(sender As Object, e As EventArgs) Handles cmsItemEditNecSrcSubopt.Click
        EditTargetSuboption(GetSelectedNecDep())
    End Sub

    Private Sub cmsItemEditObvSrcSubopt_Click(sender As Object, e As EventArgs) Handles cmsItemEditObvSrcSubopt.Click
        EditTargetSuboption(GetSelectedObvDep())
    End Sub

    ''' <summary>
    ''' Lets the user replace the target suboption of the selected dependency. Nothing happens
    ''' without exactly one selected row or when the dialog is cancelled. The change is not pushed
    ''' on the form's UndoStack here; only NeedsErrorCheck is raised.
    ''' </summary>
    Private Sub EditTargetSuboption(ByVal sod As SOSSuboptionDependency)
        If sod Is Nothing Then Return

        ' The current target's GUID is passed as the chooser's first list, and every variant of
        ' every option as its second. With no target, the first list is Nothing.
        Dim option1Choices As List(Of Guid) = Nothing
        If sod.TargetSuboption IsNot Nothing Then
            option1Choices = New List(Of Guid)(1)
            option1Choices.Add(sod.TargetSuboption.GUID)
        End If

        ' A fresh UndoStack with null detector and saver keeps the chooser's internal edits apart
        ' from the form's undo history.
        Dim utils As New Utilities(
            New UndoStack, New NullChangeDetector, New NullChangeSaver)

        ' 5 is only the starting capacity; the list grows to hold all variants.
        Dim variantChoices As New List(Of Guid)(5)
        For Each opt In mySOS.TechnologyOptions
            For Each subopt In opt.Suboptions
                For Each var In subopt.Variants
                    variantChoices.Add(var.GUID)
                Next
            Next
        Next

        Using chooser As New frmChooseSuboptions(
            mySOS, sod.SystemOfSystems, option1Choices, variantChoices, SelectionMode.One, utils)

            If chooser.ShowDialog() <> DialogResult.OK Then Return

            Dim sList = chooser.SelectedSuboptions
            ' FirstOrDefault makes an empty selection clear the target to Nothing rather than
            ' fail.
            sod.TargetSuboption = sList.FirstOrDefault

            Me.NeedsErrorCheck = True  ' Make changes are saved.
        End Using
    End Sub

    ''' <summary>
    ''' Shared by both dependency grids; tips come from DEP_PROP_DESCS.
    ''' </summary>
    Private Sub depGrid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridObvSuboptDep.MouseMove, gridNecSuboptDep.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(DirectCast(sender, C1FlexGrid), DEP_PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridNecTerms_CellButtonClick(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridNecTerms.CellButtonClick
        EditSuboptDepTerms(sodGrid:=gridNecSuboptDep, termGrid:=gridNecTerms)
    End Sub

    Private Sub gridObvTerms_CellButtonClick(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridObvTerms.CellButtonClick
        EditSuboptDepTerms(gridObvSuboptDep, gridObvTerms)
    End Sub

    ''' <summary>
    ''' Replaces the elements of the selected term in either grid pair. It needs exactly one
    ''' selected dependency and one selected term. For example, with options A, B and C and a target
    ''' suboption in A, the chooser's second list is A's GUID followed by the variants of B and C.
    ''' The term's current suboptions are passed as its first list.
    ''' </summary>
    Private Sub EditSuboptDepTerms(ByVal sodGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal termGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim sod As SOSSuboptionDependency = GetSelectedSuboptDep(sodGrid)
        If sod Is Nothing Then Return
        ' Get the SubDepTerm whose Elements button is clicked.
        Dim term As SuboptionDependencyTerm = GetSelectedDepTerm(termGrid)
        If term Is Nothing Then Return

        Dim variants1Choices As New List(Of Guid)(1)
        ' The list starts with the GUID of the target's own option and then holds variants of
        ' every other option. Variants of the target's own option are never added. With no
        ' target, no option is left out.
        If sod.TargetSuboption IsNot Nothing Then variants1Choices.Add(sod.TargetSuboption.Option.GUID)
        For Each opt As SOSTechnologyOption In mySOS.TechnologyOptions
            If sod.TargetSuboption Is Nothing OrElse Not opt.GUIDEquals(sod.TargetSuboption.Option) Then
                For Each subopt As TechnologySuboption In opt.Suboptions
                    For Each opt2 As TechnologySuboption In subopt.Variants
                        variants1Choices.Add(opt2.GUID)
                    Next
                Next
            End If
        Next

        ' Sized exactly to the term's current element count.
        Dim variants2Choices As New List(Of Guid)(term.Suboptions.Count)
        For Each opt As TechnologySuboption In term.Suboptions
            variants2Choices.Add(opt.GUID)
        Next

        Dim utils As New Utilities(
            New UndoStack, New NullChangeDetector, New NullChangeSaver)

        Using chooser As New frmChooseSuboptions(
            mySOS, sod.SystemOfSystems,
            variants2Choices, variants1Choices,
            SelectionMode.MultiExtended, utils)

            If chooser.ShowDialog() <> DialogResult.OK Then Return

            Dim sList = chooser.SelectedSuboptions
            ' Clearing and re-adding are recorded in order in one Sequential pack, so a single
            ' undo restores the term's previous elements.
            Dim upack As New UndoPack(
                "Edit the contents of " & term.GetTypeAndIDString() & " of " &
                sod.GetTypeAndIDString() & ".", ICompoundUndoable.BehaviorType.Sequential)
            term.Suboptions.Clear(upack)
            For Each s In sList
                term.Suboptions.Add(s, upack)
            Next
            UndoStack.Push(upack)
            ' The element count may have changed, so the columns are resized to the new contents.
            termGrid.AutoSizeCols()

        End Using

    End Sub

    ''' <summary>
    ''' Picks one of three tooltips: fixed text for unnamed element column headers, property
    ''' descriptions for other headers, or the type and id of the suboption under the mouse in a
    ''' data cell.
    ''' </summary>
    Private Sub termGrid_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridNecTerms.MouseMove, gridObvTerms.MouseMove
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        Dim mouseRow As Integer = grid.MouseRow
        Dim mouseCol As Integer = grid.MouseCol
        Dim isColHeader As Boolean = C1Common.FlexGrid.UtilFuncs.IsColumnHeader(grid, mouseCol, mouseRow)
        Dim isRowHeader As Boolean = C1Common.FlexGrid.UtilFuncs.IsRowHeader(grid, mouseCol, mouseRow)
        ' Show the "or'ed elements" tool tip for the column headers of the unnamed element columns.
        If isColHeader AndAlso String.IsNullOrEmpty(grid.Cols(mouseCol).Name) AndAlso mouseCol > 0 Then
            Dim ttDesc = "The ""or'ed"" elements of the dependency equation"
            ' Setting the tip only when the text differs avoids resetting it on every mouse move.
            If toolTip.GetToolTip(grid) <> ttDesc Then toolTip.SetToolTip(grid, ttDesc)
            Return
        End If

        ' If a data field, show the generic data property tool tip.
        If isColHeader OrElse isRowHeader Then
            C1Common.UtilFuncs.HandleAllToolTip(grid, TERM_PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
            Return
        End If

        ' If a "contents" grid, show subopt type & id of the subopt and return.
        Dim term As SuboptionDependencyTerm = GetDepTerm(grid, mouseRow)
        ' Element columns start just after the first column past the fixed ones. For example, with
        ' Cols.Fixed = 1 and the mouse in column 3, col is 1, so term.Suboptions(1), the second
        ' element, is shown. Columns past the term's element count, or rows without a term, clear
        ' the tip.
        Dim col As Integer = mouseCol - grid.Cols.Fixed - 1
        If term IsNot Nothing AndAlso col >= 0 AndAlso col < term.Suboptions.Count Then
            Dim subopt As TechnologySuboption = term.Suboptions(col)
            toolTip.SetToolTip(grid, FirstCharUpper(subopt.GetTypeAndIDString(True)))
        Else
            toolTip.SetToolTip(grid, Nothing)  ' Remove the last tip.
        End If

    End Sub

#End Region  ' Grid Event Methods - General

#Region "Grid Object Methods - General"

    ''' <summary>
    ''' Handed to RebindGrid as the sort callback for the terms grids. A sort only flags the form
    ''' for an error check.
    ''' </summary>
    Private Sub list_SortApplied_ForChecks(Of T)(
        ByVal who As Common.Collections.ISortable(Of T), ByVal args As EventArgs)

        Me.NeedsErrorCheck = True  ' Make changes are saved.

    End Sub

    Private Function GetSuboptDep(fromGrid As C1FlexGrid, row As Integer) As SOSSuboptionDependency
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SOSSuboptionDependency)(fromGrid, row)
    End Function

    ''' <summary>
    ''' Zero or several selected rows give Nothing; otherwise the item bound to the current row is
    ''' returned.
    ''' </summary>
    Private Function GetSelectedSuboptDep(fromGrid As C1FlexGrid) As SOSSuboptionDependency
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False) <> 1 Then Return Nothing
        Return GetSuboptDep(fromGrid, fromGrid.Row)
    End Function

    Private Function GetDepTerm(fromGrid As C1FlexGrid, row As Integer) As SuboptionDependencyTerm
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependencyTerm)(fromGrid, row)
    End Function

    Private Function GetSelectedDepTerm(fromGrid As C1FlexGrid) As SuboptionDependencyTerm
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False) <> 1 Then Return Nothing
        Return GetDepTerm(fromGrid, fromGrid.Row)
    End Function

#End Region  ' Grid Object Methods - General

#Region "Grid Object Methods - Nec Dep"

    Private Function GetNecDep(ByVal row As Integer) As NecessitationSOSSuboptionDependency
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NecessitationSOSSuboptionDependency)(Me.gridNecSuboptDep, row)
    End Function

    Private Function GetSelectedNecDep() As NecessitationSOSSuboptionDependency
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridNecSuboptDep, False) <> 1 Then Return Nothing
        Return GetNecDep(Me.gridNecSuboptDep.Row)
    End Function

    Private Function GetObvDep(ByVal row As Integer) As ObviationSOSSuboptionDependency
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ObviationSOSSuboptionDependency)(Me.gridObvSuboptDep, row)
    End Function

    Private Function GetSelectedObvDep() As ObviationSOSSuboptionDependency
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridObvSuboptDep, False) <> 1 Then Return Nothing
        Return GetObvDep(Me.gridObvSuboptDep.Row)
    End Function

    Private Function GetNecDepTerm(ByVal row As Integer) As SuboptionDependencyTerm
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependencyTerm)(Me.gridNecTerms, row)
    End Function

    Private Function GetSelectedNecDepTerm() As SuboptionDependencyTerm
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridNecTerms, False) <> 1 Then
            Return Nothing
        End If
        Return GetNecDepTerm(Me.gridNecTerms.Row)
    End Function

    Private Function GetNecDepGridDataSource() As IList(Of NecessitationSOSSuboptionDependency)
        Return DirectCast(Me.gridNecSuboptDep.DataSource, IList(Of NecessitationSOSSuboptionDependency))
    End Function

    ''' <summary>
    ''' Shows the terms of the single selected necessitation dependency. Without one,
    ''' EMPTY_DEP_TERM_SRC is bound so the grid shows no terms instead of a previous dependency's.
    ''' </summary>
    Private Sub RebindNecTermsGrid()
        Dim selNecSOD As NecessitationSOSSuboptionDependency = GetSelectedNecDep()
        Dim dataSrc As IList(Of SuboptionDependencyTerm) = EMPTY_DEP_TERM_SRC
        If selNecSOD IsNot Nothing Then dataSrc = selNecSOD.SuboptionTerms
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridNecTerms, dataSrc, EMPTY_DEP_TERM_SRC,
            AddressOf Me.list_SortApplied_ForChecks)
    End Sub

    Private Function GetNecTermsGridDataSource() As IList(Of SuboptionDependencyTerm)
        Return DirectCast(Me.gridNecTerms.DataSource, IList(Of SuboptionDependencyTerm))
    End Function

#End Region  ' Grid Object Methods - Nec Dep

#Region "Grid Object Methods - Obv Dep"

    Private Function GetObvDepTerm(ByVal row As Integer) As SuboptionDependencyTerm
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependencyTerm)(Me.gridObvTerms, row)
    End Function

    Private Function GetSelectedObvDepTerm() As SuboptionDependencyTerm
        If C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridObvTerms, False) <> 1 Then
            Return Nothing
        End If
        Return GetObvDepTerm(Me.gridObvTerms.Row)
    End Function

    Private Function GetObvDepGridDataSource() As IList(Of ObviationSOSSuboptionDependency)
        Return DirectCast(Me.gridObvSuboptDep.DataSource, IList(Of ObviationSOSSuboptionDependency))
    End Function

    ''' <summary>
    ''' Same as RebindNecTermsGrid, for the obviation grids.
    ''' </summary>
    Private Sub RebindObvTermsGrid()
        Dim selObvSOD As ObviationSOSSuboptionDependency = GetSelectedObvDep()
        Dim dataSrc As IList(Of SuboptionDependencyTerm) = EMPTY_DEP_TERM_SRC
        If selObvSOD IsNot Nothing Then dataSrc = selObvSOD.SuboptionTerms
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Me.gridObvTerms, dataSrc, EMPTY_DEP_TERM_SRC,
            AddressOf Me.list_SortApplied_ForChecks)
    End Sub

    Private Function GetObvTermsGridDataSource() As IList(Of SuboptionDependencyTerm)
        Return DirectCast(Me.gridObvTerms.DataSource, IList(Of SuboptionDependencyTerm))
    End Function

#End Region  ' Grid Object Methods - Obv Dep

#Region "Grid & Object Methods"

    ''' <summary>
    ''' Sets the terms grid's column count from the widest term. The layout is the fixed columns,
    ''' one more column, the element columns, and the OPTN column last.
    ''' </summary>
    Private Sub RebuildDepTermsGridCols(sod As SuboptionDependency, termGrid As C1FlexGrid)
        Dim dataSource As IReadOnlyKeyedCollection(Of Guid, SuboptionDependencyTerm) = Nothing
        If sod IsNot Nothing Then dataSource = sod.SuboptionTerms
        ' Starts at 1 so at least one element column exists even with no dependency or no terms.
        ' For example, with Cols.Fixed = 1 and terms of 2 and 3 elements, the result is 3 + 1 + 1
        ' + 1 = 6.
        Dim minColCount As Integer = 1
        If dataSource IsNot Nothing Then
            For Each term In dataSource
                minColCount = Math.Max(minColCount, term.Suboptions.Count)
            Next
        End If

        ' Minimum columns = most elements in any term + fixed columns + 1 for fixed option + 1 for OPTN col.
        minColCount = minColCount + termGrid.Cols.Fixed + 1 + 1

        ' Populate suboption columns, and remove any extra ones.
        If minColCount = termGrid.Cols.Count Then Return  ' Exit. Columns already set properly.

        ' If the count already matches, the early return above also skips the autosize.
        With termGrid.Cols
            If .Count < minColCount Then
                ' Insert columns before OPTN column.
                Dim OPTNIdx = .Count - 1
                ' With 5 columns and a target of 6, one column is inserted at index 4 and OPTN
                ' moves to 5. The loop's range, OPTNIdx to minColCount - 2, covers exactly the
                ' inserted columns.
                .InsertRange(OPTNIdx, minColCount - .Count)
                For i = OPTNIdx To minColCount - 2
                    With .Item(i)
                        .Caption = "Elements (or'ed)"
                        .AllowEditing = False
                        .AllowSorting = False
                        .AllowFiltering = AllowFiltering.None
                    End With
                Next
            Else
                ' Delete extra columns before the OPTN column.
                .RemoveRange(minColCount - 1, .Count - minColCount)
            End If
            ' Resize all the equation elements to prepare for multiple elements.
            termGrid.AutoSizeCols(.Fixed + 1, .Count - 2, 2)
        End With
    End Sub

    Private Sub RebuildObvTermsGridCols()
        RebuildDepTermsGridCols(Me.GetSelectedObvDep(), Me.gridObvTerms)
    End Sub

    Private Sub RebuildNecTermsGridCols()
        RebuildDepTermsGridCols(Me.GetSelectedNecDep(), Me.gridNecTerms)
    End Sub

    ''' <summary>
    ''' Fills the two computed columns of both dependency grids. TargetOption shows the option that
    ''' owns the target suboption, and stays empty with no target.
    ''' </summary>
    Private Sub gridSuboptDep_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridNecSuboptDep.GetUnboundValue, gridObvSuboptDep.GetUnboundValue
        Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)
        Dim target As SOSSuboptionDependency = GetSuboptDep(grid, e.Row)
        If target Is Nothing Then Return
        With grid.Cols
            If e.Col = .Item("TargetOption").Index Then
                Dim targetSubopt As TechnologySuboption = target.TargetSuboption
                If targetSubopt IsNot Nothing Then e.Value = targetSubopt.Option

            ElseIf e.Col = .Item("Applicability").Index Then
                ' A datum with RelativeImportance 0 counts as not applying. All zero gives "None",
                ' a mix gives "Partial", and none zero gives "Full". A dependency with no period
                ' data also shows "Full".
                Dim atLeastOnePar As Boolean = False
                Dim atLeastOneFull As Boolean = False
                For Each datum In target.PeriodResponseData
                    If datum.Value.RelativeImportance = 0 Then
                        atLeastOnePar = True
                    Else
                        atLeastOneFull = True
                    End If
                Next
                If atLeastOnePar Then
                    If atLeastOneFull Then
                        e.Value = "Partial"
                    Else
                        e.Value = "None"
                    End If
                Else
                    e.Value = "Full"
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' All four grids report their errors through one handler with the property-change-canceled
    ''' message.
    ''' </summary>
    Private Sub grid_GridError(sender As Object, e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridNecSuboptDep.GridError, gridObvSuboptDep.GridError, gridNecTerms.GridError, gridObvTerms.GridError
        DisplayGridErrorReasons(DirectCast(sender, C1FlexGrid), e, Common.Application.GUI.frmBase.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Everything tied to the obviation selection is refreshed together: the terms group box, the
    ''' terms grid binding, its columns, and the button states.
    ''' </summary>
    Private Sub gridObvSuboptDep_SelChange(sender As Object, e As EventArgs) Handles gridObvSuboptDep.SelChange
        Me.gbObvDepTerms.StringIdentified = Me.GetSelectedObvDep()
        Me.RebindObvTermsGrid()
        Me.RebuildObvTermsGridCols()
        Me.ManageAddObvTermsButton()
        Me.ManageDeleteObvSuboptDepButton()
        Me.ManageViewObvDescButton()
        Me.NeedsErrorCheck = True  ' Make changes are saved.
    End Sub

    ''' <summary>
    ''' Needs one selected dependency and more than one technology option. With a single option and
    ''' a target set, EditSuboptDepTerms would offer only that option's GUID and no variants from
    ''' other options.
    ''' </summary>
    Private Function ManageAddObvTermsButton() As Boolean
        Me.btnAddNewObvDepTerm.Enabled =
            Me.GetSelectedObvDep() IsNot Nothing AndAlso Me.mySOS.TechnologyOptions.Count > 1
        Return Me.btnAddNewObvDepTerm.Enabled
    End Function

#End Region  ' Grid & Object Methods

#Region "Button Event Methods - General"

    Private Sub btnViewObvDesc_Click(sender As Object, e As EventArgs) Handles btnViewObvDesc.Click, cmsItemViewObvDepDesc.Click
        Dim sod As ObviationSOSSuboptionDependency = GetSelectedObvDep()
        If sod Is Nothing Then Return
        ShowDescription(sod)
    End Sub

    Private Sub btnViewNecDesc_Click(sender As Object, e As EventArgs) Handles btnViewNecDesc.Click, cmsItemViewNecDepDesc.Click
        Dim sod As NecessitationSOSSuboptionDependency = GetSelectedNecDep()
        If sod Is Nothing Then Return
        ShowDescription(sod)
    End Sub

    ''' <summary>
    ''' Shows the dependency's full description in a read-only dialog. The autosized label sits in
    ''' an autoscrolling panel, so long text scrolls.
    ''' </summary>
    Private Sub ShowDescription(selDep As SuboptionDependency)
        Dim label As New C1SuperLabel()
        Dim panel As New Panel()

        Using diag As New BasicDialog(Of Panel)(panel, True, True)

            diag.Size = New Size(800, 400)
            diag.Text = TypeNameUpper(selDep, "{0} ""{1}""") & " Description"
            diag.RejectButton.Visible = False
            diag.AcceptButton.Text = "Close"
            ' Centers the Close button. For example, a width of 800 and a button width of 75 give
            ' 362.5, which CInt rounds to 362.
            diag.AcceptButton.Left = CInt(diag.Width / 2 - diag.AcceptButton.Width / 2)
            ' Making the accept button the cancel button lets Escape close the dialog as well.
            diag.CancelButton = diag.AcceptButton

            panel.Controls.Add(label)
            panel.AutoScroll = True
            panel.BackColor = SystemColors.Info

            label.AutoSize = True
            label.BackColor = SystemColors.Info
            label.Text = selDep.Describe(True)

            diag.ShowDialog()
        End Using

    End Sub

    ''' <summary>
    ''' Adds a new obviation dependency only after the user picks a target. Cancelling discards
    ''' newSOD, so nothing is added.
    ''' </summary>
    Private Sub btnAddNewObvDep_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddNewObvDep.Click, cmsItemAddObvDep.Click
        ' Add item to data source list (this updates grids).

        ' Create a unique new item.
        Dim list = GetObvDepGridDataSource()
        Dim namePrefix As String = "Obviates Suboption Dependency"
        Dim iCounter As Integer = 1
        ' The name starts from namePrefix with counter 1 and is generated against the names
        ' already in the list.
        Dim newName As String = GenerateTempName(namePrefix, iCounter, list, False, False)

        Dim newSOD As New ObviationSOSSuboptionDependency(Me.SystemOfSystems, newName)

        Dim subopSelUtils As New Utilities(New UndoStack, New NullChangeDetector, New NullChangeSaver)
        Dim variantChoices As New List(Of Guid)(5)
        For Each opt In mySOS.TechnologyOptions
            For Each subopt In opt.Suboptions
                For Each var In subopt.Variants
                    variantChoices.Add(var.GUID)
                Next
            Next
        Next
        ' No preselection; every variant of every option is offered. mySOS is passed for both
        ' system arguments, where the edit methods pass the dependency's SystemOfSystems as the
        ' second.
        Using chooser As New frmChooseSuboptions(mySOS, mySOS, Nothing, variantChoices, SelectionMode.One, subopSelUtils)
            If chooser.ShowDialog() <> DialogResult.OK Then Return
            Dim sList = chooser.SelectedSuboptions
            ' An empty selection leaves the new dependency with no target, and it is still added.
            newSOD.TargetSuboption = sList.FirstOrDefault
            list.Add(newSOD)
        End Using
    End Sub

#End Region  ' Button Event Methods - General

End Class
