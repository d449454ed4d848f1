' Edits a model's obviation and necessitation suboption dependencies through two master/detail
' grid pairs, with buttons and context-menu items that add, delete and describe dependencies and
' terms. Selecting a row in a dependency grid rebinds its terms grid, resizes the term columns to
' the widest term, and refreshes button states. New dependencies and terms are chosen in a
' frmChooseSuboptions dialog and added to the model's lists. Model and dependency events then push
' undo packs and flag checks. Pressing Delete primes a shared progress counter (_opProg), which
' BeforeDeleteRow advances; once the batch is done, AfterDeleteRow refreshes the
' selection-dependent UI.
Imports C1.Win.C1FlexGrid
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Collections
Imports Common.Undoing

Partial Public Class frmEditModelSuboptionDependencies
    Inherits TMOModelForm


#Region "Declarations"

#Region "Constants"

#End Region 'Constants

#Region "Instance Objects"

#Region "UI Components"
#End Region 'UI Components

#Region "Non-UI"
#End Region 'Non-UI

#End Region 'Instance Objects

#End Region 'Declarations


#Region "Methods"

#Region "Grid Handling"

#Region "Terms Grids"

    ''' <summary>
    ''' Binds gridObvTerms to the selected obviation dependency's terms. With no selection it binds
    ''' EMPTY_DEP_TERM_SRC instead, so the grid never keeps showing a previous dependency's terms.
    ''' list_SortApplied_ForChecks is passed to RebindGrid as the sort callback.
    ''' </summary>
    Private Sub RebindObvTermsGrid()
        Dim selObvDep As ObviationModelSuboptionDependency = GetSelectedObvDep()
        Dim obvDepTerms As IList(Of SuboptionDependencyTerm) = EMPTY_DEP_TERM_SRC
        If (selObvDep IsNot Nothing) Then obvDepTerms = selObvDep.SuboptionTerms
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of SuboptionDependencyTerm)(gridObvTerms, obvDepTerms, EMPTY_DEP_TERM_SRC, AddressOf list_SortApplied_ForChecks)
    End Sub

    ''' <summary>
    ''' Assumes the grid is bound to an IList(Of SuboptionDependencyTerm), which RebindObvTermsGrid
    ''' ensures by binding either real terms or the empty source.
    ''' </summary>
    Private Function GetObvTermsGridDataSource() As IList(Of SuboptionDependencyTerm)
        Return gridObvTerms.DataSource
    End Function

    ''' <summary>
    ''' Column layout is: the fixed columns, one column at index Fixed, one suboption column per
    ''' suboption of the widest term (at least one), and a trailing padding column. With Fixed=1 and
    ''' a widest term of 3 suboptions, neededCols = 3+1+2 = 6. With no dependency, or no terms, one
    ''' suboption column is still kept.
    ''' </summary>
    Private Sub RebuildDepTermsGridCols(ByVal sod As SuboptionDependency, ByVal termGrid As C1FlexGrid)
        Dim terms As IReadOnlyKeyedCollection(Of Guid, SuboptionDependencyTerm) = Nothing
        If (sod IsNot Nothing) Then terms = sod.SuboptionTerms

        ' Count the columns after accounting for the addition of at least one term column
        Dim neededCols As Integer = 1
        If (terms IsNot Nothing) Then
            For Each term As SuboptionDependencyTerm In terms
                neededCols = Math.Max(neededCols, term.Suboptions.Count)
            Next term
        End If
        neededCols += termGrid.Cols.Fixed + 2 ' One more for the scroll bar (so as to cover for extra columns that weren't AutoSized), the other for the unit column

        ' When the count already matches, nothing is inserted, removed or auto-sized.
        If (neededCols <> termGrid.Cols.Count) Then
            Dim cols As ColumnCollection = termGrid.Cols
            If (cols.Count < neededCols) Then
                ' New columns go in just before the last (padding) column, so the padding column
                ' stays last.
                Dim optionsStart As Integer = cols.Count - 1  ' -1 is to account for stupid right padding col
                cols.InsertRange(optionsStart, neededCols - cols.Count)
                ' Visits exactly the inserted columns. For example, growing from 4 to 6 columns
                ' inserts 2 at index 3, and the loop covers indices 3..4 while padding moves to 5.
                For coli = optionsStart To neededCols - 2 ' -1 is to account for the stupid right padding col -- The -2 instead of -1 is to account for the last term column not having an "Or" after it
                    Dim c As Column = cols(coli)
                    c.Caption = "Elements (or'ed)"
                    c.AllowEditing = False
                    c.AllowSorting = False
                    c.AllowFiltering = AllowFiltering.None
                Next coli
            Else
                ' Removes surplus columns from neededCols-1 onward, leaving the padding column
                ' last. For example, shrinking from 6 to 4 columns removes indices 3 and 4, and
                ' padding moves to 3.
                cols.RemoveRange(neededCols - 1, cols.Count - neededCols)
            End If
            ' Auto-sizes from the first suboption column (Fixed+1, matching sodStart in
            ' gridTerms_GetUnboundValue) up to the column before padding, with 2 pixels of extra
            ' space.
            termGrid.AutoSizeCols(cols.Fixed - 1 + 2, cols.Count - 2, 2)
        End If
    End Sub

    Private Sub RebuildObvTermsGridCols()
        RebuildDepTermsGridCols(GetSelectedObvDep, gridObvTerms)
    End Sub

    Private Sub RebuildNecTermsGridCols()
        RebuildDepTermsGridCols(GetSelectedNecDep, gridNecTerms)
    End Sub


#End Region 'Terms Grids


    ''' <summary>
    ''' Supplies the unbound cells of both dependency grids. Rows without a dependency leave e.Value
    ''' unset.
    ''' </summary>
    Private Sub gridSuboptDep_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridNecSuboptDep.GetUnboundValue, gridObvSuboptDep.GetUnboundValue
        Dim grid As C1FlexGrid = sender
        Dim sod As ModelSuboptionDependency = GetSuboptDep(grid, e.Row)
        If (sod Is Nothing) Then Return

        With grid.Cols
            If (e.Col = .Item("TargetOption").Index) Then
                Dim suboptDep As SuboptionDependency = sod
                Dim dependentSuboptions As TechnologySuboption = suboptDep.TargetSuboption
                ' With no target suboption assigned, the TargetOption cell stays blank.
                If (dependentSuboptions Is Nothing) Then
                Else
                    e.Value = dependentSuboptions.Option
                End If
            ElseIf (e.Col = .Item("Applicability").Index) Then
                ' This slot is specifically intended for obviation suboption dependencies since it checks if the sod is a full, partial,
                ' or no obvious obviation
                Dim containsNone As Boolean = False
                Dim containsNonNone As Boolean = False

                ' Classifies the dependency by its per-period RelativeImportance. All zeros gives
                ' "None", no zeros gives "Full", and a mix (e.g. one period 0, another 0.5) gives
                ' "Partial". Empty PeriodResponseData leaves containsNone False, so it shows
                ' "Full".
                For Each prd As KeyValuePair(Of DateRange, ResponseData) In CType(sod, ResponseFunction).PeriodResponseData
                    If (prd.Value.RelativeImportance = 0) Then
                        containsNone = True
                    Else
                        containsNonNone = True
                    End If
                Next prd

                If (containsNone) Then
                    If (containsNonNone) Then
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
    ''' All four grids share this handler, which reports grid errors via DisplayGridErrorReasons
    ''' using the MMPropChangeCanceled message box.
    ''' </summary>
    Private Sub grid_GridError(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.GridErrorEventArgs) Handles gridNecSuboptDep.GridError, gridNecTerms.GridError, gridObvSuboptDep.GridError, gridObvTerms.GridError
        DisplayGridErrorReasons(sender, e, Common.Application.GUI.frmBase.MMPropChangeCanceled)
    End Sub
#End Region 'Grid Handling


#Region "Grid Manipulation"

#Region "Obv"

    ''' <summary>
    ''' Re-labels the terms group box with the selected dependency and rebinds and re-columns the
    ''' terms grid. It then re-evaluates the button states and requests a new error check. Other
    ''' handlers in this file call it directly to refresh after deletions.
    ''' </summary>
    Private Sub gridObvSuboptDep_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridObvSuboptDep.SelChange
        gbObvDepTerms.StringIdentified = GetSelectedObvDep()
        RebindObvTermsGrid()
        RebuildObvTermsGridCols()
        ManageAddObvTermsButton()
        ManageDeleteObvSuboptDepButton()

        ManageViewObvDescButton()

        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Term creation needs a selected dependency and more than one technology option across local
    ''' and shared options. Returns the new Enabled state for callers.
    ''' </summary>
    Private Function ManageAddObvTermsButton() As Boolean
        btnAddNewObvDepTerm.Enabled = (GetSelectedObvDep() IsNot Nothing) AndAlso (myModel.LocalTechnologyOptions.Count + myModel.SharedTechnologyOptions.Count > 1)
        Return btnAddNewObvDepTerm.Enabled
    End Function

    ''' <summary>
    ''' Shared by the button and its context-menu item. Does nothing without a selection.
    ''' </summary>
    Private Sub btnViewObvDesc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewObvDesc.Click, cmsItemViewObvDepDesc.Click
        Dim selDep As ObviationModelSuboptionDependency = GetSelectedObvDep()
        If (selDep Is Nothing) Then Return

        ShowDescription(selDep)
    End Sub

    Private Sub btnViewNecDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewNecDesc.Click, cmsItemViewNecDepDesc.Click
        Dim selDep As NecessitationModelSuboptionDependency = GetSelectedNecDep()
        If (selDep Is Nothing) Then Return

        ShowDescription(selDep)
    End Sub

    ''' <summary>
    ''' Shows the HTML from Describe(True) in a WebBrowser inside a modal BasicDialog that is
    ''' disposed by the Using block. The title comes from TypeNameUpper with the format {0} "{1}".
    ''' </summary>
    Private Sub ShowDescription(ByVal selDep As SuboptionDependency)
        Dim ie As New WebBrowser
        Using bd As New BasicDialog(Of WebBrowser)(ie, True, True)
            bd.Size = New System.Drawing.Size(800, 400)
            bd.Text = Common.Entities.UtilFuncs.TypeNameUpper(selDep, "{0} ""{1}""") & " Description"
            bd.RejectButton.Visible = False
            bd.AcceptButton.Text = "Close"
            ' Centres the single remaining button horizontally in the dialog.
            bd.AcceptButton.Left = bd.Width / 2 - bd.AcceptButton.Width / 2
            ' Makes Escape close the dialog through the same button.
            bd.CancelButton = bd.AcceptButton
            ie.Dock = DockStyle.Fill
            ie.DocumentText = selDep.Describe(True)
            bd.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The temporary name is generated against the grid's current list, starting at 1. The
    ''' dependency object exists before the dialog, but it is only added on OK, so a cancelled
    ''' dialog discards it.
    ''' </summary>
    Private Sub btnAddNewObvDep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewObvDep.Click, cmsItemAddObvDep.Click
        Dim origDeps As IList(Of ObviationModelSuboptionDependency) = GetObvDepGridDataSource()
        Dim newDepName As String = Common.Identified.UtilFuncs.GenerateTempName("Obviates Suboption Dependency", 1, origDeps, False, False)
        Dim newDep As New ObviationModelSuboptionDependency(Model, newDepName)

        ' Gives the chooser its own fresh UndoStack with null change detection and saving,
        ' separate from this form's UndoStack.
        Dim ut As New TMOForm.Utilities(New UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver)
        Dim suboptionsToDisable As New Common.Collections.List(Of Guid)(5)
        ' Every variant of every local option's suboptions is passed to the chooser as disabled.
        ' Shared options' suboptions are not added to this list.
        For Each localOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
            For Each localSuboption As TechnologySuboption In localOpt.Suboptions
                For Each [variant] As TechnologySuboption In localSuboption.Variants
                    suboptionsToDisable.Add([variant].GUID)
                Next [variant]
            Next localSuboption
        Next localOpt

        Using cso As New frmChooseSuboptions(mySOS, myModel, Nothing, suboptionsToDisable, System.Windows.Forms.SelectionMode.One, ut)
            If (cso.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                Dim selSubopts As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = cso.SelectedSuboptions
                ' Single-select mode, so the first selected suboption becomes the target. If none
                ' was selected, FirstOrDefault leaves TargetSuboption as Nothing.
                newDep.TargetSuboption = selSubopts.FirstOrDefault
                origDeps.Add(newDep)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' A term is only meaningful relative to a target, so this refuses to add one and shows an
    ''' error log until the dependency has a target suboption.
    ''' </summary>
    Private Sub btnAddNewObvDepTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewObvDepTerm.Click, cmsItemAddObvDepTerm.Click
        Dim selObvDep As ObviationModelSuboptionDependency = GetSelectedObvDep()
        If (selObvDep Is Nothing) Then Return
        If (selObvDep.TargetSuboption Is Nothing) Then
            MMCantAddTerm.Show(New Log(LogCategories.Error, "Terms cannot be added to " & selObvDep.GetTypeAndIDString & " until a target suboption has been assigned."))
            Return
        End If

        Dim origTerms As IList(Of SuboptionDependencyTerm) = GetObvTermsGridDataSource()
        Dim newTermName As String = Common.Identified.UtilFuncs.GenerateTempName("Term", 1, origTerms, False, False)
        Dim newTerm As New SuboptionDependencyTerm(selObvDep, newTermName)
        ' Disables the target suboption's own option GUID. It also disables the variants of every
        ' other local option; the target's own option is skipped in that loop.
        Dim suboptionsToDisable As New List(Of Guid)(1) From {selObvDep.TargetSuboption.Option.GUID}
        For Each locOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
            If (Not locOpt.GUIDEquals(selObvDep.TargetSuboption.Option)) Then
                For Each locoSO As TechnologySuboption In locOpt.Suboptions
                    For Each [variant] As TechnologySuboption In locoSO.Variants
                        suboptionsToDisable.Add([variant].GUID)
                    Next [variant]
                Next locoSO
            End If
        Next locOpt

        Dim ut As New TMOForm.Utilities(New UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver)

        ' Multi-select, so one term can hold several suboptions (shown in columns headed "Elements
        ' (or'ed)").
        Using cso As New frmChooseSuboptions(mySOS, myModel, Nothing, suboptionsToDisable, System.Windows.Forms.SelectionMode.MultiExtended, ut)
            If (cso.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                For Each newSO As TechnologySuboption In cso.SelectedSuboptions
                    newTerm.Suboptions.Add(newSO)
                Next newSO
                ' The term is filled with its suboptions before it joins the dependency. Its
                ' per-suboption handlers are only attached in soDep_AddedDependencyTerm, so these
                ' additions do not run depTerm_AddRemoveSuboption.
                selObvDep.SuboptionTerms.Add(newTerm)
            End If
        End Using
    End Sub


#End Region 'Obv

#Region "Nec"

    ''' <summary>
    ''' Necessitation counterpart of gridObvSuboptDep_SelChange, with the same order of steps.
    ''' </summary>
    Private Sub gridNecSuboptDep_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridNecSuboptDep.SelChange
        gbNecDepTerms.StringIdentified = GetSelectedNecDep()
        RebindNecTermsGrid()
        RebuildNecTermsGridCols()
        ManageAddNecTermsButton()
        ManageDeleteNecSuboptDepButton()

        ManageViewNecDescButton()

        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Same rule as ManageAddObvTermsButton, applied to the necessitation selection.
    ''' </summary>
    Private Function ManageAddNecTermsButton() As Boolean
        btnAddNewNecDepTerm.Enabled = (GetSelectedNecDep IsNot Nothing) AndAlso (myModel.LocalTechnologyOptions.Count + myModel.SharedTechnologyOptions.Count > 1)
        Return btnAddNewNecDepTerm.Enabled
    End Function

    ''' <summary>
    ''' Mirrors btnAddNewObvDep_Click for necessitation dependencies, including the disabled local
    ''' variants and the single-select chooser.
    ''' </summary>
    Private Sub btnAddNewNecDep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewNecDep.Click, cmsItemAddNecDep.Click
        Dim origDeps As IList(Of NecessitationModelSuboptionDependency) = GetNecDepGridDataSource()
        Dim newDepName As String = Common.Identified.UtilFuncs.GenerateTempName("Necessitates Suboption Dependency", 1, origDeps, False, False)
        Dim newDep As New NecessitationModelSuboptionDependency(Model, newDepName)

        Dim ut As New TMOForm.Utilities(New UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver)
        Dim suboptionsToDisable As New Common.Collections.List(Of Guid)(5)
        For Each localOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
            For Each localSuboption As TechnologySuboption In localOpt.Suboptions
                For Each [variant] As TechnologySuboption In localSuboption.Variants
                    suboptionsToDisable.Add([variant].GUID)
                Next [variant]
            Next localSuboption
        Next localOpt

        Using cso As New frmChooseSuboptions(mySOS, myModel, Nothing, suboptionsToDisable, System.Windows.Forms.SelectionMode.One, ut)
            If (cso.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                Dim selSubopts As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = cso.SelectedSuboptions
                newDep.TargetSuboption = selSubopts.FirstOrDefault
                origDeps.Add(newDep)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Mirrors btnAddNewObvDepTerm_Click. It requires a target suboption and disables the target's
    ''' option plus the variants of all other local options.
    ''' </summary>
    Private Sub btnAddNewNecDepTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewNecDepTerm.Click, cmsItemAddNecDepTerm.Click
        Dim selNecDep As NecessitationModelSuboptionDependency = GetSelectedNecDep()
        If (selNecDep Is Nothing) Then Return
        If (selNecDep.TargetSuboption Is Nothing) Then
            MMCantAddTerm.Show(New Log(LogCategories.Error, "Terms cannot be added to " & selNecDep.GetTypeAndIDString & " until a target suboption has been assigned."))
            Return
        End If

        Dim origTerms As IList(Of SuboptionDependencyTerm) = GetNecTermsGridDataSource()
        Dim newTermName As String = Common.Identified.UtilFuncs.GenerateTempName("Term", 1, origTerms, False, False)
        Dim newTerm As New SuboptionDependencyTerm(selNecDep, newTermName)
        Dim suboptionsToDisable As New List(Of Guid)(1)
        suboptionsToDisable.Add(selNecDep.TargetSuboption.Option.GUID)
        For Each locOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
            If (Not locOpt.GUIDEquals(selNecDep.TargetSuboption.Option)) Then
                For Each locoSO As TechnologySuboption In locOpt.Suboptions
                    For Each [variant] As TechnologySuboption In locoSO.Variants
                        suboptionsToDisable.Add([variant].GUID)
                    Next [variant]
                Next locoSO
            End If
        Next locOpt

        Dim ut As New TMOForm.Utilities(New UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver)

        Using cso As New frmChooseSuboptions(mySOS, myModel, Nothing, suboptionsToDisable, System.Windows.Forms.SelectionMode.MultiExtended, ut)
            If (cso.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                For Each newSO As TechnologySuboption In cso.SelectedSuboptions
                    newTerm.Suboptions.Add(newSO)
                Next newSO
                selNecDep.SuboptionTerms.Add(newTerm)
            End If
        End Using
    End Sub


#End Region 'Nec

    Private Function GetSuboptions(ByVal ofOpt As ModelTechnologyOption) As IReadOnlyKeyedCollection(Of Guid, ModelTechnologySuboption)
        Return ofOpt.ModelSuboptions
    End Function

    ''' <summary>
    ''' Term-grid columns from Fixed+1 onward map to the term's suboptions by position. Earlier
    ''' columns, and columns past the term's suboption count, stay blank. With Fixed=1, column 3
    ''' shows the term's second suboption.
    ''' </summary>
    Private Sub gridTerms_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridNecTerms.GetUnboundValue, gridObvTerms.GetUnboundValue
        Dim grid As C1FlexGrid = sender
        Dim sodt As SuboptionDependencyTerm = GetDepTerm(grid, e.Row)
        If (sodt Is Nothing) Then Return

        Dim sodStart As Integer = grid.Cols.Fixed + 1
        Dim termIndex As Integer = e.Col - sodStart
        If (termIndex >= 0) Then
            If (termIndex < sodt.Suboptions.Count) Then
                e.Value = sodt.Suboptions(termIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any term's suboption count can change the widest term, so both terms grids are re-columned,
    ''' not just the visible one. The undo pack goes onto the form's UndoStack.
    ''' </summary>
    Private Sub depTerm_AddRemoveSuboption(ByVal who As SuboptionDependencyTerm, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of TechnologySuboption))
        RebuildNecTermsGridCols()
        RebuildObvTermsGridCols()
        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = True
    End Sub

    ''' <summary>
    ''' Hooks the new term so that later suboption edits on it reach this form, then records the
    ''' undo pack and flags checks.
    ''' </summary>
    Private Sub soDep_AddedDependencyTerm(ByVal who As SuboptionDependency, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
        RebuildNecTermsGridCols()
        RebuildObvTermsGridCols()
        AddDependencyTermHandlers(args.Item)

        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = True
    End Sub

    ''' <summary>
    ''' Unhooks the removed term before recording the undo pack.
    ''' </summary>
    Private Sub soDep_RemovedDependencyTerm(ByVal who As SuboptionDependency, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
        RebuildNecTermsGridCols()
        RebuildObvTermsGridCols()
        RemoveDependencyTermHandlers(args.Item)

        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = True
    End Sub

    ''' <summary>
    ''' Records the target change for undo. Unlike the other handlers here, it assigns False to
    ''' NeedsChecks.
    ''' </summary>
    Private Sub soDep_ChangedTargetSuboption(ByVal who As SuboptionDependency, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of TechnologySuboption))
        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = False
    End Sub

    ''' <summary>
    ''' args.Index is a list index, so the fixed rows are added to get the grid row. The cursor is
    ''' placed on the new dependency's StringID column.
    ''' </summary>
    Private Sub myModel_AddedObviationSuboptionDependency(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency)) Handles myModel.AddedObviationSuboptionDependency
        gridObvSuboptDep.Row = args.Index + gridObvSuboptDep.Rows.Fixed
        gridObvSuboptDep.Col = gridObvSuboptDep.Cols.Item("StringID").Index
        AddObvDepHandlers(args.Item)

        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = True
    End Sub

    ''' <summary>
    ''' Unhooks the removed dependency and records the undo pack.
    ''' </summary>
    Private Sub myModel_RemovedObviationSuboptionDependency(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency)) Handles myModel.RemovedObviationSuboptionDependency
        RemoveObvDepHandlers(args.Item)

        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = True
    End Sub

    ''' <summary>
    ''' Necessitation counterpart: selects the new row at its StringID cell, hooks it and records
    ''' the undo pack.
    ''' </summary>
    Private Sub myModel_AddedNecessitationSuboptionDependency(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of NecessitationModelSuboptionDependency)) Handles myModel.AddedNecessitationSuboptionDependency
        gridNecSuboptDep.Row = args.Index + gridNecSuboptDep.Rows.Fixed
        gridNecSuboptDep.Col = gridNecSuboptDep.Cols.Item("StringID").Index
        AddNecDepHandlers(args.Item)

        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = True
    End Sub

    ''' <summary>
    ''' Unhooks the removed necessitation dependency and records the undo pack.
    ''' </summary>
    Private Sub myModel_RemovedNecessitationSuboptionDependency(ByVal who As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of NecessitationModelSuboptionDependency)) Handles myModel.RemovedNecessitationSuboptionDependency
        RemoveNecDepHandlers(args.Item)

        UndoStack.Push(args.UndoPack)
        NeedsChecks(False, True, True) = True
    End Sub

    ''' <summary>
    ''' Adding or removing a technology option can change whether dependencies may be added, so both
    ''' add buttons are re-evaluated.
    ''' </summary>
    Private Sub myModel_AddRemoveTechnologyOption(ByVal sender As Model, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles myModel.AddedTechnologyOption, myModel.RemovedTechnologyOption
        ManageAddNecSuboptDepButton()
        ManageAddObvSuboptDepButton()
    End Sub

    ''' <summary>
    ''' Each deleted row, in any of the four grids, advances _opProg and the status progress bar by
    ''' one. When the count primed on Delete is reached, both are reset to zero.
    ''' </summary>
    Private Sub gridSuboptDep_BeforeDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridNecSuboptDep.BeforeDeleteRow, gridNecTerms.BeforeDeleteRow, gridObvSuboptDep.BeforeDeleteRow, gridObvTerms.BeforeDeleteRow
        With _opProg
            .Current += 1
            sspbProgress.Value += 1
        End With
        If (_opProg.IsDone) Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the selection-dependent UI only once the whole batch has been deleted, not once
    ''' per row.
    ''' </summary>
    Private Sub gridNecSuboptDep_AfterDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridNecSuboptDep.AfterDeleteRow
        If (_opProg.IsDone) Then
            gridNecSuboptDep_SelChange(gridNecSuboptDep, EventArgs.Empty)
        End If
    End Sub

    Private Sub gridObvSuboptDep_AfterDeleteRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridObvSuboptDep.AfterDeleteRow
        If (_opProg.IsDone) Then
            gridObvSuboptDep_SelChange(gridObvSuboptDep, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Pressing Delete primes _opProg and the progress bar with the number of selected rows, before
    ''' the grid starts firing BeforeDeleteRow.
    ''' </summary>
    Private Sub gridSuboptDep_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridNecSuboptDep.KeyDown, gridNecTerms.KeyDown, gridObvSuboptDep.KeyDown, gridObvTerms.KeyDown
        If (e.KeyCode = Keys.Delete) Then
            Dim deletions As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(sender, True)
            _opProg.Reset(deletions, 0)
            ResetGeneralProgressBar(deletions, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Repeats the priming for the terms grids, setting the same count again.
    ''' </summary>
    Private Sub gridTerms_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridNecTerms.KeyDown, gridObvTerms.KeyDown
        If (e.KeyCode = Keys.Delete) Then
            Dim deletions As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(sender, True)
            _opProg.Reset(deletions, 0)
            ResetGeneralProgressBar(deletions, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' DeleteSelectedItems returns the number removed, and the UI is only refreshed when that is
    ''' positive.
    ''' </summary>
    Private Sub btnDelObvDeps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelObvDeps.Click, cmsItemDelObvDep.Click
        If (DeleteSelectedItems(Of ObviationModelSuboptionDependency)(gridObvSuboptDep, myModel.ObviationSuboptionDependencies, False) > 0) Then
            gridObvSuboptDep_SelChange(gridObvSuboptDep, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' No explicit refresh follows here; the term-removal event handler rebuilds the term columns.
    ''' </summary>
    Private Sub btnDelObvDepTerms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelObvDepTerms.Click, cmsItemDelObvDepTerms.Click
        Dim selDep As ObviationModelSuboptionDependency = GetSelectedObvDep()
        If (selDep IsNot Nothing) Then DeleteSelectedItems(Of SuboptionDependencyTerm)(gridObvTerms, selDep.SuboptionTerms, False)
    End Sub

    Private Sub btnDelNecDeps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelNecDeps.Click, cmsItemDelNecDep.Click
        If (DeleteSelectedItems(Of NecessitationModelSuboptionDependency)(gridNecSuboptDep, myModel.NecessitationSuboptionDependencies, False) > 0) Then
            gridNecSuboptDep_SelChange(gridNecSuboptDep, EventArgs.Empty)
        End If
    End Sub

    Private Sub btnDelNecDepTerms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelNecDepTerms.Click, cmsItemDelNecDepTerms.Click
        Dim selDep As NecessitationModelSuboptionDependency = GetSelectedNecDep()
        If (selDep IsNot Nothing) Then DeleteSelectedItems(Of SuboptionDependencyTerm)(gridNecTerms, selDep.SuboptionTerms, False)
    End Sub

#End Region 'Grid Manipulation

#End Region 'Methods

End Class
