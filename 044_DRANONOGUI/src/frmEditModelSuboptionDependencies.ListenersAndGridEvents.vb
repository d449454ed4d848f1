' Keeps the suboption-dependency editor's grids in step with the model and turns grid gestures
' into model edits, for two parallel sets of grids: necessitation and obviation. AddModelListeners
' walks every existing dependency, and the Add/Remove helper pairs attach and detach value-change
' and list-change handlers on each dependency and on each of its terms; each Add must be matched
' by a Remove with the same names and flags. Column sorts are split across BeforeSort and
' AfterSort, which share a pending UndoableSort field per grid, so BeforeSort must run before
' AfterSort for the same sort. Button clicks and menu items open chooser or editor dialogs, apply
' the result, and then set NeedsChecks so the form rechecks and redisplays. Row lookup helpers map
' grid rows back to bound dependency or term objects, and treat anything but a single selected row
' as no selection.
#Region " Option Statements "

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region " Imports "

Imports C1.Win.C1FlexGrid

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports C1Common

#End Region

Partial Public Class frmEditModelSuboptionDependencies
    Inherits TMOModelForm

    '************************************************************
    ' Grids for Necessitation Dependencies
    '************************************************************

    '************************************************************
    ' Grids for Obviation Dependencies
    '************************************************************

#Region " Shared Constants "

#End Region

#Region " Sorting "

#End Region

#Region " Model Changes - Add / Remove Child Event Handlers "

    ''' <summary>
    ''' Calls the base listeners first, then hooks each dependency currently in both model lists.
    ''' When myModel is Nothing, only the base listeners are added.
    ''' </summary>
    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()

        If (myModel IsNot Nothing) Then
            '****************************************************************************************************
            ' Hook up suboption dependencies and the terms that comprise them.
            '****************************************************************************************************
            For Each necDep As NecessitationModelSuboptionDependency In myModel.NecessitationSuboptionDependencies
                AddNecDepHandlers(necDep)
            Next

            For Each obvDep As ObviationModelSuboptionDependency In myModel.ObviationSuboptionDependencies
                AddObvDepHandlers(obvDep)
            Next

            ' Subscribes to list changes on the model's two dependency collections, named by these
            ' strings. The flag pattern is passed through as given.
            AddAllListChangeEvents(myModel, {"NecessitationSuboptionDependency", "ObviationSuboptionDependency"}, False, False, False, True, True, True, False, False, False)
        End If ' model not-nothing
    End Sub


    ''' <summary>
    ''' Tests every row of the dependency grid and of the term grid with MyModelDataTester and
    ''' merges the two logs. The tab icon then shows the most serious category, or no image (-1)
    ''' when both grids are clean. The image index is the category's enum value, so the tab image
    ''' list must follow the order of that enum. For example, if only a term row logs an entry,
    ''' retLog is not empty and ImageIndex becomes that entry's category value.
    ''' </summary>
    Private Function UpdateNecDepRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Dim retLog As Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of NecessitationModelSuboptionDependency)(gridNecSuboptDep, Function(r) MyModelDataTester.Test(r), True, False)
        retLog.Merge({C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SuboptionDependencyTerm)(gridNecTerms, Function(r) MyModelDataTester.Test(r), True, False)})

        tpNecessitate.ImageIndex = If(retLog.IsEmpty, -1, CInt(retLog.MostSeriousEntryCategory))
        Return errLog.Merge({retLog})
    End Function

    ''' <summary>
    ''' Same as the necessitation version, but applied to the obviation grids and the obviation tab
    ''' icon.
    ''' </summary>
    Private Function UpdateObvDepRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Dim retLog As Log = C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of ObviationModelSuboptionDependency)(gridObvSuboptDep, Function(r) MyModelDataTester.Test(r), True, False)
        retLog.Merge({C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of SuboptionDependencyTerm)(gridObvTerms, Function(r) MyModelDataTester.Test(r), True, False)})

        tpObviate.ImageIndex = If(retLog.IsEmpty, -1, CInt(retLog.MostSeriousEntryCategory))
        Return errLog.Merge({retLog})
    End Function


    ''' <summary>
    ''' Attaches handlers for every term the dependency holds right now, for changes to its term
    ''' list, and for the five named properties. RemoveSuboptDepHandlers must list the same
    ''' properties; a name added here but not there leaves a handler attached after removal. Does
    ''' nothing for Nothing.
    ''' </summary>
    Private Sub AddSuboptDepHandlers(ByVal sod As ModelSuboptionDependency)
        If (sod IsNot Nothing) Then
            '****************************************************************************************************
            ' Add suboption-dependency handlers.
            ' >>>>>>NOTE<<<<<< Terms are managed by the grid below...
            '****************************************************************************************************
            AddAllDependencyTermHandlers(sod)
            AddAllListChangeEvents(sod, {"DependencyTerm"})
            AddAllValueChangeEvents(sod, {"TargetSuboption", "StringID", "Notes", "IsSelected", "PeriodResponseData"})
        End If ' sod not-nothing
    End Sub

    ''' <summary>
    ''' Mirror of AddSuboptDepHandlers: detaches term handlers first, then the dependency's own list
    ''' and value handlers.
    ''' </summary>
    Private Sub RemoveSuboptDepHandlers(ByVal sod As ModelSuboptionDependency)
        If (sod IsNot Nothing) Then
            '****************************************************************************************************
            ' Remove suboption-dependency handlers.
            ' >>>>>>NOTE<<<<<< Terms are managed by the grid below...
            '****************************************************************************************************
            RemoveAllDependencyTermHandlers(sod)
            RemoveAllListChangeEvents(sod, {"DependencyTerm"})
            RemoveAllValueChangeEvents(sod, {"TargetSuboption", "StringID", "Notes", "IsSelected", "PeriodResponseData"})
        End If ' sod not-nothing
    End Sub


    ''' <summary>
    ''' Typed wrappers: both dependency kinds share the attach and detach logic of their common base
    ''' type.
    ''' </summary>
    Private Sub AddNecDepHandlers(ByVal necDep As NecessitationModelSuboptionDependency)
        AddSuboptDepHandlers(necDep)
    End Sub

    Private Sub RemoveNecDepHandlers(ByVal necDep As NecessitationModelSuboptionDependency)
        RemoveSuboptDepHandlers(necDep)
    End Sub


    Private Sub AddObvDepHandlers(ByVal obvDep As ObviationModelSuboptionDependency)
        AddSuboptDepHandlers(obvDep)
    End Sub

    Private Sub RemoveObvDepHandlers(ByVal obvDep As ObviationModelSuboptionDependency)
        RemoveSuboptDepHandlers(obvDep)
    End Sub


    ''' <summary>
    ''' Watches a term's StringID and Notes, plus its Suboption list with every flag set.
    ''' RemoveDependencyTermHandlers must pass the identical flag set.
    ''' </summary>
    Private Sub AddDependencyTermHandlers(ByVal dt As SuboptionDependencyTerm)
        If (dt IsNot Nothing) Then
            AddAllValueChangeEvents(dt, {"StringID", "Notes"})
            AddListChangeEvents(dt, "Suboption", True, True, True, True, True, True, True, True, True)
        End If ' dt is not nothing
    End Sub

    ''' <summary>
    ''' Covers only the terms present when called. Terms added later need their own
    ''' AddDependencyTermHandlers call.
    ''' </summary>
    Private Sub AddAllDependencyTermHandlers(ByVal sod As SuboptionDependency)
        If (sod IsNot Nothing) Then
            For Each dt As SuboptionDependencyTerm In sod.SuboptionTerms
                AddDependencyTermHandlers(dt)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Must stay symmetric with AddDependencyTermHandlers: same property names, same nine flags.
    ''' </summary>
    Private Sub RemoveDependencyTermHandlers(ByVal dt As SuboptionDependencyTerm)
        If (dt IsNot Nothing) Then
            RemoveAllValueChangeEvents(dt, {"StringID", "Notes"})
            RemoveListChangeEvents(dt, "Suboption", True, True, True, True, True, True, True, True, True)
        End If ' dt is not nothing
    End Sub

    ''' <summary>
    ''' Detaches handlers for the terms present now. A term already removed from the list is not
    ''' reached here.
    ''' </summary>
    Private Sub RemoveAllDependencyTermHandlers(ByVal sod As SuboptionDependency)
        If (sod IsNot Nothing) Then
            For Each dt As SuboptionDependencyTerm In sod.SuboptionTerms
                RemoveDependencyTermHandlers(dt)
            Next
        End If
    End Sub

#End Region

#Region " Grid Events "

    '****************************************************************************************************
    ' NECESSITATION
    '****************************************************************************************************

    Private Sub gridNecSuboptDep_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridNecSuboptDep.BeforeSort
        ' Runs only when the grid is bound to a sortable list. The undo record is created here,
        ' before the list is reordered, and finished in AfterSort, which reads this field. Its
        ' description has the form: Sort necessitation dependency list by "<column caption>"
        ' (<order>).
        Dim necDeps As ISortable(Of NecessitationModelSuboptionDependency) = TryCast(gridNecSuboptDep.DataSource, ISortable(Of NecessitationModelSuboptionDependency))
        If (necDeps IsNot Nothing) Then
            ' Setup the sort
            Me._necDepSortUndo = New UndoableSort(Of NecessitationModelSuboptionDependency)(necDeps, "Sort necessitation dependency list by """ & gridNecSuboptDep.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")

            ' Setup custom sorts for all of the grid columns.
            Dim colTargetOption As Integer = gridNecSuboptDep.Cols("TargetOption").Index

            ' Setup custom sorts
            If (e.Col = colTargetOption) Then
                ' The TargetOption column is sorted by TargetOptionComparer with a stable sort.
                ' Handled stops the grid's own sort, and AfterSort is then called directly so the
                ' undo entry is still pushed on this path.
                necDeps.Sort(New TargetOptionComparer(Of NecessitationModelSuboptionDependency)(e.Order), SortType.Stable)
                e.Handled = True ' prevents standard sort
                gridNecSuboptDep_AfterSort(sender, e) ' handle here.
            End If
        End If
    End Sub

    Private Sub gridNecSuboptDep_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridNecSuboptDep.AfterSort
        ' Stores the list's comparer after sorting as the new state and pushes the pending undo.
        ' It relies on _necDepSortUndo having been set by BeforeSort for this same sort.
        Dim necDeps As ISortable(Of NecessitationModelSuboptionDependency) = TryCast(gridNecSuboptDep.DataSource, ISortable(Of NecessitationModelSuboptionDependency))
        If (necDeps IsNot Nothing) Then
            ' Track the change and push it onto the undo stack.
            Me._necDepSortUndo.NewComparer = necDeps.Comparer
            UndoStack.Push(Me._necDepSortUndo)
        End If ' ndDeps not nothing
    End Sub


    '****************************************************************************************************
    ' OBVIATION
    '****************************************************************************************************

    Private Sub gridObvSuboptDep_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridObvSuboptDep.BeforeSort
        ' Obviation counterpart of the necessitation BeforeSort: same two-step undo through
        ' _obvDepSortUndo and the same custom TargetOption sort.
        Dim obvDeps As ISortable(Of ObviationModelSuboptionDependency) = TryCast(gridObvSuboptDep.DataSource, ISortable(Of ObviationModelSuboptionDependency))
        If (obvDeps IsNot Nothing) Then
            ' Setup the sort
            Me._obvDepSortUndo = New UndoableSort(Of ObviationModelSuboptionDependency)(obvDeps, "Sort obviation dependency list by """ & gridObvSuboptDep.Cols(e.Col).Caption & """ (" & e.Order.ToString() & ")")

            ' Setup custom sorts for all of the grid columns.
            Dim colTargetOption As Integer = gridObvSuboptDep.Cols("TargetOption").Index

            ' Setup custom sorts
            If (e.Col = colTargetOption) Then
                obvDeps.Sort(New TargetOptionComparer(Of ObviationModelSuboptionDependency)(e.Order), SortType.Stable)
                e.Handled = True ' prevents standard sort
                gridObvSuboptDep_AfterSort(sender, e) ' handle here.
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes and pushes the obviation sort undo that BeforeSort set up.
    ''' </summary>
    Private Sub gridObvSuboptDep_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridObvSuboptDep.AfterSort
        Dim obvDeps As ISortable(Of ObviationModelSuboptionDependency) = TryCast(gridObvSuboptDep.DataSource, ISortable(Of ObviationModelSuboptionDependency))
        If (obvDeps IsNot Nothing) Then
            ' Track the change and push it onto the undo stack.
            Me._obvDepSortUndo.NewComparer = obvDeps.Comparer
            UndoStack.Push(Me._obvDepSortUndo)
        End If ' obvDeps not nothing
    End Sub


    '****************************************************************************************************
    ' BOTH
    '****************************************************************************************************

    Private Sub gridSuboptDep_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridNecSuboptDep.CellButtonClick, gridObvSuboptDep.CellButtonClick
        ' Shared by both dependency grids. The column name decides the action, and clicks in other
        ' columns do nothing.
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        If (grid.Cols(e.Col).Name = "TargetSuboption") Then
            Me.EditTargetSuboption(Me.GetSuboptDep(grid, e.Row))
        ElseIf (grid.Cols(e.Col).Name = "Applicability") Then
            ' The applicability editor works on this dependency directly, so its
            ' PeriodResponseData listener is removed for the whole time the dialog is open.
            Dim sod As ModelSuboptionDependency = Me.GetSuboptDep(grid, e.Row)

            ' Remove dep change events so notes editor doesn't trigger change events.
            RemoveAllValueChangeEvents(sod, {"PeriodResponseData"})

            ' Do the edit.  Always commit to undo stack because there is never an action that disables the ApplicabilityEditMode.
            Dim formUndoStack As New Common.Undoing.UndoStack
            ' The dialog records its edits on a private undo stack. Only on OK are its redos
            ' dropped and its entries merged into the form's stack, so steps undone inside the
            ' dialog are not carried over.
            Dim notesResult As DialogResult
            ' Gets the form's own change detector and saver, but the separate undo stack.
            Using notesEditor As New frmEditSuboptionDependencyApplicability(sod, New TMOForm.Utilities(formUndoStack, MyChangeDetector, myChangeSaver))
                notesResult = notesEditor.ShowDialog()
            End Using

            If (notesResult = DialogResult.OK) Then
                formUndoStack.ClearRedos()
                UndoStack.Merge(formUndoStack)
            End If

            '**************************************************
            ' Add back value change events.
            '**************************************************
            ' Parent can't be subject to undo stack but child objects could be (such as its Notes and ID properties and the PeriodResponseData)
            ' We always want to track those.
            AddAllValueChangeEvents(sod, {"PeriodResponseData"})
            ' Set after the dialog closes, whether or not it returned OK, and after the listener
            ' has been restored.
            Me.NeedsChecks(False, True, True, True) = True

        End If ' sender = TargetSuboption
    End Sub

#End Region

#Region " Subopt Dep Buttons "

    ''' <summary>
    ''' Context-menu path. GetSelectedNecDep returns Nothing unless exactly one row is selected, and
    ''' EditTargetSuboption then does nothing.
    ''' </summary>
    Private Sub cmsItemEditNecSrcSubopt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemEditNecSrcSubopt.Click
        EditTargetSuboption(Me.GetSelectedNecDep())
    End Sub

    Private Sub cmsItemEditObvSrcSubopt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemEditObvSrcSubopt.Click
        EditTargetSuboption(Me.GetSelectedObvDep())
    End Sub

    ''' <summary>
    ''' Opens a single-select chooser seeded with the current target (or Nothing when there is
    ''' none). The chooser also gets the GUID of every variant of every local option's suboptions,
    ''' in the argument position that EditSuboptDepTerms uses for its exclusion list. On OK the
    ''' chosen suboption becomes the new target.
    ''' </summary>
    Private Sub EditTargetSuboption(ByVal sod As ModelSuboptionDependency)
        If (sod IsNot Nothing) Then
            ' Establish list of suboptions to choose from.
            Dim incSuboptions As List(Of Guid)

            ' Establish incumbent options list
            If (sod.TargetSuboption IsNot Nothing) Then
                incSuboptions = New List(Of Guid)(1)
                incSuboptions.Add(sod.TargetSuboption.GUID)
            Else
                incSuboptions = Nothing
            End If

            ' Throwaway utilities: whatever the chooser records goes to an unused undo stack with
            ' null detection and saving. The only edit kept is the assignment made after OK.
            Dim dontCareUT As TMOForm.Utilities = New TMOForm.Utilities(New Common.Undoing.UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver)

            ' Gather variants of other options.
            Dim allVariants As New List(Of Guid)(5)
            For Each opt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                For Each subopt As TechnologySuboption In opt.Suboptions
                    For Each [variant] As TechnologySuboption In subopt.Variants
                        allVariants.Add([variant].GUID)
                    Next ' variant 
                Next ' subopt 
            Next ' opt 

            ' Show dialog.
            Using chooser As New frmChooseSuboptions(mySOS, sod.Model, incSuboptions, allVariants, System.Windows.Forms.SelectionMode.One, dontCareUT)
                If (chooser.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                    ' Do the edit
                    Dim selSubopts As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = chooser.SelectedSuboptions
                    ' Selection mode One allows at most one item. An empty selection makes
                    ' FirstOrDefault return Nothing, which clears the target.
                    sod.TargetSuboption = selSubopts.FirstOrDefault
                    Me.NeedsChecks(False, True, True, True) = True
                End If
            End Using
        End If ' sod not nothing
    End Sub

#End Region

#Region " Dep Terms Button and Menu Events "


    Private Sub depGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecSuboptDep.MouseMove, gridObvSuboptDep.MouseMove
        ' Tooltips over the dependency grids come from DEP_PROP_DESCS. The numeric and boolean
        ' arguments are the same as in the term-grid header case.
        C1Common.UtilFuncs.HandleAllToolTip(CType(sender, C1FlexGrid), DEP_PROP_DESCS, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridNecTerms_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridNecTerms.CellButtonClick
        '********************************************************************************
        ' Ellipsis button clicked on necessitation term
        ' Build a list of options we can choose from.
        '********************************************************************************
        Me.EditSuboptDepTerms(Me.gridNecSuboptDep, Me.gridNecTerms)
    End Sub

    Private Sub gridObvTerms_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridObvTerms.CellButtonClick
        '********************************************************************************
        ' Ellipsis button clicked on an obviation term
        ' Build a list of options we can choose from.
        '********************************************************************************
        Me.EditSuboptDepTerms(Me.gridObvSuboptDep, Me.gridObvTerms)
    End Sub


    ''' <summary>
    ''' Acts only when exactly one dependency and exactly one term are selected; otherwise nothing
    ''' happens. It builds a GUID list for the chooser's exclusion argument. With the target in
    ''' option A and local options A, B and C, the list holds A's option GUID followed by the
    ''' variant GUIDs of B's and C's suboptions. With no target, it holds the variants of all three.
    ''' </summary>
    Private Sub EditSuboptDepTerms(ByVal sodGrid As C1FlexGrid, ByVal termGrid As C1FlexGrid)
        Dim sod As ModelSuboptionDependency = Me.GetSelectedSuboptDep(sodGrid)
        If (sod IsNot Nothing) Then
            Dim selTerm As SuboptionDependencyTerm = Me.GetSelectedDepTerm(termGrid)
            If (selTerm IsNot Nothing) Then
                ' Establish list of suboptions to choose from: Exclude those already used in the sod, 
                ' and all those of sod parent option (use target suboption to determine which option to exclude).
                Dim incSuboptions As New List(Of Guid)(1)
                If (sod.TargetSuboption IsNot Nothing) Then
                    incSuboptions.Add(sod.TargetSuboption.Option.GUID) ' it doesn't matter WHICH suboption of incumbent target option is selected.
                End If

                For Each opt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                    If (sod.TargetSuboption Is Nothing) OrElse (opt.GUIDEquals(sod.TargetSuboption.Option) = False) Then
                        For Each subopt As TechnologySuboption In opt.Suboptions
                            For Each [variant] As TechnologySuboption In subopt.Variants
                                incSuboptions.Add([variant].GUID)
                            Next
                        Next
                    End If ' opt is not sod parent
                Next
                ' The term's current suboptions become the chooser's initial selection, sized to
                ' the term's count.
                Dim termSubopts As New List(Of Guid)(selTerm.Suboptions.Count)
                For Each subopt As TechnologySuboption In selTerm.Suboptions
                    termSubopts.Add(subopt.GUID)
                Next

                ' Same throwaway utilities as in EditTargetSuboption. The real undo record is the
                ' UndoPack built below.
                Dim dontCareUT As TMOForm.Utilities = New TMOForm.Utilities(New Common.Undoing.UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver)
                Using suboptChooser As New frmChooseSuboptions(mySOS, sod.Model, termSubopts, incSuboptions, System.Windows.Forms.SelectionMode.MultiExtended, dontCareUT)
                    If (suboptChooser.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        ' Do the edit
                        Dim selSubopts As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = suboptChooser.SelectedSuboptions
                        ' Clearing the list and re-adding every chosen suboption are recorded in
                        ' one sequential pack, pushed only after all adds. A single undo therefore
                        ' brings back the term's previous list.
                        Dim newSubopts As UndoPack = New UndoPack("Edit the contents of " & selTerm.GetTypeAndIDString() & " of " & sod.GetTypeAndIDString() & ".", ICompoundUndoable.BehaviorType.Sequential)
                        selTerm.Suboptions.Clear(newSubopts)
                        For Each subopt As TechnologySuboption In selSubopts
                            selTerm.Suboptions.Add(subopt, newSubopts)
                        Next ' subopt
                        UndoStack.Push(newSubopts)
                        ' Each suboption of a term takes its own grid column, so the columns are
                        ' resized to fit the new contents.
                        termGrid.AutoSizeCols()
                    End If ' Subopt chooser Ok
                End Using ' subopt chooser
            End If ' for a single selected term
        End If ' for a single dependency
    End Sub

    ''' <summary>
    ''' Chooses one of three tooltip sources: the unnamed header column, the normal header and
    ''' row-header descriptions, or the suboption under the cursor in a term cell.
    ''' </summary>
    Private Sub termGrid_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecTerms.MouseMove, gridObvTerms.MouseMove
        Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
        Dim mouseRowIndex As Integer = grid.MouseRow(), mouseColIndex As Integer = grid.MouseCol()

        Dim isColHead As Boolean = C1Common.FlexGrid.UtilFuncs.IsColumnHeader(grid, mouseColIndex, mouseRowIndex)
        Dim isRowHead As Boolean = C1Common.FlexGrid.UtilFuncs.IsRowHeader(grid, mouseColIndex, mouseRowIndex)

        ' An unnamed column header past index 0 gets a fixed explanation. It is set only when it
        ' differs from the current tooltip, so repeated mouse moves do not reassign it.
        If (isColHead AndAlso String.IsNullOrEmpty(grid.Cols(mouseColIndex).Name) AndAlso (mouseColIndex > 0)) Then
            ' If its our dummy column, use the gnarly tooltip that explains how these rows work.
            Dim anyToolTip As String = "The ""or'ed"" elements of the dependency equation"
            If (Me.toolTip.GetToolTip(grid) <> anyToolTip) Then
                Me.toolTip.SetToolTip(grid, anyToolTip)
            End If ' need to rebuild it
        ElseIf (isColHead OrElse isRowHead) Then
            ' The in-row tool tip
            C1Common.UtilFuncs.HandleAllToolTip(grid, TERM_PROP_DESCS, Me.toolTip, 13, e, True, False, True, 8, True)
        Else
            ' Terms
            Dim sodTerm As SuboptionDependencyTerm = Me.GetDepTerm(grid, mouseRowIndex)
            ' Maps the grid column to a suboption index: one column past the fixed columns is
            ' skipped. With Fixed = 1, mouse column 3 gives ix = 1, the term's second suboption.
            ' Columns to the left give a negative ix.
            Dim ix As Integer = (mouseColIndex - grid.Cols.Fixed - 1)
            If (sodTerm IsNot Nothing) AndAlso (ix >= 0) AndAlso (ix < sodTerm.Suboptions.Count) Then
                Dim dependentSuboption As TechnologySuboption = sodTerm.Suboptions(ix)
                Dim tt As String = Util.UtilFuncs.FirstCharUpper(dependentSuboption.GetTypeAndIDString(True))
                Me.toolTip.SetToolTip(grid, tt)
            Else
                ' Clears the tooltip over empty cells, over columns beyond the term's suboption
                ' count, or where no term is bound.
                Me.toolTip.SetToolTip(grid, Nothing)
            End If
        End If ' which type of tooltip
    End Sub

#End Region

#Region " Support Procedures "

    ''' <summary>
    ''' Generic handler given to RebindGrid, so one method serves any sortable list type.
    ''' </summary>
    Private Sub list_SortApplied_ForChecks(Of T)(ByVal who As ISortable(Of T), ByVal args As System.EventArgs)
        Me.NeedsChecks(False, True, True, False) = True ' Changes in data ordering doesn't require an update to data consistency checks but definitely requires a redisplay
    End Sub


    ''' <summary>
    ''' Works for either dependency grid, because both dependency kinds are bound as
    ''' ModelSuboptionDependency.
    ''' </summary>
    Private Function GetSuboptDep(ByVal fromGrid As C1FlexGrid, ByVal row As Integer) As ModelSuboptionDependency
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ModelSuboptionDependency)(fromGrid, row)
    End Function

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected. Otherwise it uses the grid's current
    ''' row.
    ''' </summary>
    Private Function GetSelectedSuboptDep(ByVal fromGrid As C1FlexGrid) As ModelSuboptionDependency
        If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False) <> 1) Then
            Return Nothing
        End If
        Return Me.GetSuboptDep(fromGrid, fromGrid.Row)
    End Function

    Private Function GetDepTerm(ByVal fromGrid As C1FlexGrid, ByVal row As Integer) As SuboptionDependencyTerm
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependencyTerm)(fromGrid, row)
    End Function

    ''' <summary>
    ''' Same single-selection rule as GetSelectedSuboptDep, applied to a term grid.
    ''' </summary>
    Private Function GetSelectedDepTerm(ByVal fromGrid As C1FlexGrid) As SuboptionDependencyTerm
        If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(fromGrid, False) <> 1) Then
            Return Nothing
        End If
        Return Me.GetDepTerm(fromGrid, fromGrid.Row)
    End Function

#End Region

#Region " Necessitates Tab "

    Private Function GetNecDep(ByVal row As Integer) As NecessitationModelSuboptionDependency
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of NecessitationModelSuboptionDependency)(gridNecSuboptDep, row)
    End Function

    ''' <summary>
    ''' Typed form of GetSelectedSuboptDep, fixed to the necessitation grid.
    ''' </summary>
    Private Function GetSelectedNecDep() As NecessitationModelSuboptionDependency
        If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridNecSuboptDep, False) <> 1) Then
            Return Nothing
        End If
        Return Me.GetNecDep(gridNecSuboptDep.Row)
    End Function


    Private Function GetObvDep(ByVal row As Integer) As ObviationModelSuboptionDependency
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ObviationModelSuboptionDependency)(gridObvSuboptDep, row)
    End Function

    ''' <summary>
    ''' Typed form of GetSelectedSuboptDep, fixed to the obviation grid.
    ''' </summary>
    Private Function GetSelectedObvDep() As ObviationModelSuboptionDependency
        If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridObvSuboptDep, False) <> 1) Then
            Return Nothing
        End If
        Return Me.GetObvDep(gridObvSuboptDep.Row)
    End Function


    Private Function GetNecDepTerm(ByVal row As Integer) As SuboptionDependencyTerm
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependencyTerm)(gridNecTerms, row)
    End Function

    ''' <summary>
    ''' Single-selection lookup on the necessitation term grid.
    ''' </summary>
    Private Function GetSelectedNecDepTerm() As SuboptionDependencyTerm
        If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridNecTerms, False) <> 1) Then
            Return Nothing
        End If
        Return Me.GetNecDepTerm(gridNecTerms.Row)
    End Function

    ''' <summary>
    ''' CType throws if the grid is bound to something that is not this list type.
    ''' </summary>
    Private Function GetNecDepGridDataSource() As IList(Of NecessitationModelSuboptionDependency)
        Return CType(gridNecSuboptDep.DataSource, IList(Of NecessitationModelSuboptionDependency))
    End Function

    ''' <summary>
    ''' Binds the term grid to the selected dependency's terms. With no selection or several
    ''' selected rows, it binds to the shared EMPTY_DEP_TERM_SRC instead. Sort notifications go to
    ''' list_SortApplied_ForChecks.
    ''' </summary>
    Private Sub RebindNecTermsGrid()
        Dim necDep As NecessitationModelSuboptionDependency = Me.GetSelectedNecDep()
        Dim src As IList(Of SuboptionDependencyTerm) = EMPTY_DEP_TERM_SRC
        ' Reads as "necDep is not Nothing".
        If (necDep Is Nothing = False) Then
            src = necDep.SuboptionTerms
        End If
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SuboptionDependencyTerm)(
            Me.gridNecTerms,
            src,
            EMPTY_DEP_TERM_SRC,
            AddressOf list_SortApplied_ForChecks)
    End Sub

    ''' <summary>
    ''' Casts the necessitation term grid's source and throws on a mismatched type.
    ''' </summary>
    Private Function GetNecTermsGridDataSource() As IList(Of SuboptionDependencyTerm)
        Return CType(gridNecTerms.DataSource, IList(Of SuboptionDependencyTerm))
    End Function

#End Region

#Region " Obviates Tab "

    Private Function GetObvDepTerm(ByVal row As Integer) As SuboptionDependencyTerm
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of SuboptionDependencyTerm)(gridObvTerms, row)
    End Function

    ''' <summary>
    ''' Single-selection lookup on the obviation term grid.
    ''' </summary>
    Private Function GetSelectedObvDepTerm() As SuboptionDependencyTerm
        If (C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridObvTerms, False) <> 1) Then
            Return Nothing
        End If
        Return Me.GetObvDepTerm(gridObvTerms.Row)
    End Function

    ''' <summary>
    ''' Casts the obviation dependency grid's source and throws on a mismatched type.
    ''' </summary>
    Private Function GetObvDepGridDataSource() As IList(Of ObviationModelSuboptionDependency)
        Return CType(gridObvSuboptDep.DataSource, IList(Of ObviationModelSuboptionDependency))
    End Function

#End Region

End Class
