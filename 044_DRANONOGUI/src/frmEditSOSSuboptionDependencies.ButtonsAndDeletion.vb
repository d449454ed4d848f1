' Handles the add, delete and context-menu actions of a form that edits necessitation and
' obviation suboption dependencies of a system of systems. Each kind is shown in a dependency grid
' paired with a grid of its terms. New dependencies and terms are built from a modal suboption
' chooser and then added to the model's collections. The model's add, remove and change events
' come back into handlers here, which reposition the grids, hook or unhook per-item handlers, push
' each event's undo pack onto the form's UndoStack and flag checks. Keyboard deletes share the
' _opProg counter and the status progress bar: KeyDown sets the expected row count,
' BeforeDeleteRow advances it, and AfterDeleteRow refreshes the selection once the counter reports
' done.
Option Explicit On
Option Infer Off
Option Strict On

Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Collections
Imports Common.Commands.ExecutableEventExtensions
Imports Common.Eventing.EventExtensions
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports DRANONO.Commands
Imports DRANONO.Identified
Imports DRANONO.Systems
Imports TMOForm.Utilities


Partial Public Class frmEditSOSSuboptionDependencies
    Inherits TMOSOSForm

#Region " Add new stuff buttons "

    ''' <summary>
    ''' Creates one obviation term for the selected dependency from suboptions picked in a chooser.
    ''' Nothing happens when no dependency is selected. A dependency without a target suboption gets
    ''' an information message instead, because the exclusion list below is built from the target's
    ''' option. The term is added to sd.SuboptionTerms only if the user confirms the dialog; on
    ''' cancel the built term is simply dropped.
    ''' </summary>
    Private Sub btnAddNewObvDepTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnAddNewObvDepTerm.Click, cmsItemAddObvDepTerm.Click

        Dim sd As ObviationSOSSuboptionDependency = GetSelectedObvDep()
        If sd Is Nothing Then Return

        If sd.TargetSuboption Is Nothing Then
            MMCantAddTerm.Show(New Log(LogCategories.Information, _
                "Terms cannot be added to " + sd.GetTypeAndIDString() + _
                " until a target suboption has been assigned."))
            'this message box needs to stay!
            Return
        End If

        Dim sdts As IList(Of SuboptionDependencyTerm) = GetObvTermsGridDataSource()

        ' The name is generated against the terms already in the terms grid, so it doesn't collide
        ' with them.
        Dim newTermName As String = _
          GenerateTempName(Of SuboptionDependencyTerm)("Term", 1, sdts, False, False)

        Dim newTerm As New SuboptionDependencyTerm(sd, newTermName)
        ' The chooser's exclusions are the target's own option GUID plus the GUID of every variant
        ' under every other option; variants of the target's option are not listed one by one. The
        ' capacity of 1 only sizes the list initially, and it grows as variants are added.
        Dim exclusions As New List(Of Guid)(1)
        exclusions.Add(sd.TargetSuboption.Option.GUID)
        For Each opt As SOSTechnologyOption In mySOS.TechnologyOptions
            If Not opt.GUIDEquals(sd.TargetSuboption.Option) Then
                For Each subopt As TechnologySuboption In opt.Suboptions
                    For Each varnt As TechnologySuboption In subopt.Variants
                        exclusions.Add(varnt.GUID)
                    Next
                Next
            End If
        Next
        ' The chooser gets a fresh UndoStack with null change detection and saving, so whatever it
        ' records stays off this form's UndoStack.
        Dim utils As New Utilities(New UndoStack, New NullChangeDetector, _
          New NullChangeSaver)
        Using f As New frmChooseSuboptions(mySOS, mySOS, Nothing, exclusions, _
          Windows.Forms.SelectionMode.MultiExtended, utils)
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then 'ShowDialog borrows the SOS
                Dim selected As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) _
                  = f.SelectedSuboptions
                ' Every confirmed suboption goes into the term before the term is attached to the
                ' dependency, so the term joins the dependency already holding its suboptions.
                For Each by As TechnologySuboption In selected
                    newTerm.Suboptions.Add(by)
                Next
                'no need to catch ItemAlreadyInCollectionException because
                'it's a new dep term that can't already be in a collection.
                sd.SuboptionTerms.Add(newTerm)
            End If 'user didn't cancel
        End Using 'dispose frmChooseSuboption

    End Sub 'btnAddNewObvDepTerm_Click

    ''' <summary>
    ''' Selecting another necessitation dependency retargets the terms group box, rebinds the terms
    ''' grid and rebuilds its columns for that dependency, then refreshes the three buttons whose
    ''' state depends on the selection. The delete paths call this with EventArgs.Empty to reuse the
    ''' same refresh after rows disappear.
    ''' </summary>
    Private Sub gridNecSuboptDep_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles gridNecSuboptDep.SelChange
        gbNecDepTerms.StringIdentified = GetSelectedNecDep()
        RebindNecTermsGrid()
        RebuildNecTermsGridCols()
        ManageAddNecTermsButton()
        ManageDeleteNecSuboptDepButton()
        ManageViewNecDescButton()
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Adding a term needs a selected dependency and more than one technology option; with a single
    ''' option the button stays disabled.
    ''' </summary>
    Private Function ManageAddNecTermsButton() As Boolean
        btnAddNewNecDepTerm.Enabled = GetSelectedNecDep() IsNot Nothing AndAlso _
          mySOS.TechnologyOptions.Count > 1
        Return btnAddNewNecDepTerm.Enabled
    End Function

    ''' <summary>
    ''' Creates a necessitation dependency whose target is the one suboption chosen in a
    ''' single-selection chooser, with every variant of every option excluded. If the dialog is
    ''' confirmed with nothing selected, FirstOrDefault leaves TargetSuboption Nothing, and later
    ''' term additions for that dependency are refused with the MMCantAddTerm message. The
    ''' dependency is added to the grid's data source list only on OK.
    ''' </summary>
    Private Sub btnAddNewNecDep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnAddNewNecDep.Click, cmsItemAddNecDep.Click
        Dim nsds As IList(Of NecessitationSOSSuboptionDependency) = GetNecDepGridDataSource()
        Dim newName As String = _
            Common.Identified.UtilFuncs.GenerateTempName(Of NecessitationSOSSuboptionDependency) _
                ("Necessitates Suboption Dependency", 1, nsds, False, False)
        Dim nsd As New NecessitationSOSSuboptionDependency(SystemOfSystems, newName)
        Dim utils As New Utilities(New UndoStack, New NullChangeDetector, _
          New NullChangeSaver)

        ' The capacity of 5 is only an initial size; one GUID is added for each variant found.
        Dim exclusions As New List(Of Guid)(5)
        For Each opt As SOSTechnologyOption In mySOS.TechnologyOptions
            For Each subopt As TechnologySuboption In opt.Suboptions
                For Each varnt As TechnologySuboption In subopt.Variants
                    exclusions.Add(varnt.GUID)
                Next
            Next
        Next
        Using f As New frmChooseSuboptions(mySOS, mySOS, Nothing, _
            exclusions, Windows.Forms.SelectionMode.One, utils)
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then 'ShowDialog borrows the SOS
                Dim selected As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) _
                = f.SelectedSuboptions

                nsd.TargetSuboption = selected.FirstOrDefault()
                'no need to catch ItemAlreadyInCollectionException because
                'it's a new dependency that can't already be in a collection.
                nsds.Add(nsd)
            End If
        End Using
    End Sub

    Private Sub btnAddNewNecDepTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnAddNewNecDepTerm.Click, cmsItemAddNecDepTerm.Click

        Dim sd As NecessitationSOSSuboptionDependency = GetSelectedNecDep()
        If sd Is Nothing Then Return

        If sd.TargetSuboption Is Nothing Then
            MMCantAddTerm.Show(New Log(LogCategories.Information, _
                "Terms cannot be added to " + sd.GetTypeAndIDString() + _
                " until a target suboption has been assigned."))
            'this message box needs to stay!
            Return
        End If

        Dim sdts As IList(Of SuboptionDependencyTerm) = GetNecTermsGridDataSource()

        Dim newTermName As String = _
          GenerateTempName(Of SuboptionDependencyTerm)("Term", 1, sdts, False, False)

        Dim newTerm As New SuboptionDependencyTerm(sd, newTermName)
        Dim exclusions As New List(Of Guid)(1)
        exclusions.Add(sd.TargetSuboption.Option.GUID)
        For Each opt As SOSTechnologyOption In mySOS.TechnologyOptions
            If Not opt.GUIDEquals(sd.TargetSuboption.Option) Then
                For Each subopt As TechnologySuboption In opt.Suboptions
                    For Each varnt As TechnologySuboption In subopt.Variants
                        exclusions.Add(varnt.GUID)
                    Next
                Next
            End If
        Next
        Dim utils As New Utilities(New UndoStack, New NullChangeDetector, _
          New NullChangeSaver)
        Using f As New frmChooseSuboptions(mySOS, mySOS, Nothing, exclusions, _
          Windows.Forms.SelectionMode.MultiExtended, utils)
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then 'ShowDialog borrows the SOS
                Dim selected As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) _
                  = f.SelectedSuboptions
                For Each by As TechnologySuboption In selected
                    newTerm.Suboptions.Add(by)
                Next
                'no need to catch ItemAlreadyInCollectionException because
                'it's a new dep term that can't already be in a collection.
                sd.SuboptionTerms.Add(newTerm)
            End If 'user didn't cancel
        End Using 'dispose frmChooseSuboption

    End Sub

#End Region 'Add new stuff buttons

#Region " General term grid "

    ''' <summary>
    ''' Gets the suboptions that can be target of a dependency (ie remove all the master options)
    ''' </summary>
    Private Function GetSuboptions(ByVal ofOpt As SOSTechnologyOption) As _
    IReadOnlyKeyedCollection(Of Guid, SOSTechnologySuboption)
        ' Returns the option's SOSSuboptions collection directly, with no filtering here.
        Return ofOpt.SOSSuboptions
    End Function


    ''' <summary>
    ''' Supplies each unbound cell of both term grids with a suboption. The row picks the term
    ''' through GetDepTerm, and the column picks a position within that term's Suboptions, counting
    ''' from one column past the fixed columns.
    ''' </summary>
    Private Sub gridTerms_GetUnboundValue(ByVal sender As Object, _
    ByVal e As UnboundValueEventArgs) _
    Handles gridNecTerms.GetUnboundValue, gridObvTerms.GetUnboundValue
        'need to get the subopt corresponding to the row and col.
        'the row corresponds to the SOSDepTerm. fixed row number corresponds to the 
        '"And" title. Cols other than fixed are supopts.
        Dim g As C1FlexGrid = CType(sender, C1FlexGrid)

        Dim t As SuboptionDependencyTerm = GetDepTerm(g, e.Row)
        ' Rows for which GetDepTerm returns Nothing get no value.
        If Not t Is Nothing Then
            ' With one fixed column, column 2 gives index 0 and column 3 gives index 1, while
            ' column 1 gives -1 and is skipped. Columns beyond a term's suboption count leave
            ' e.Value unset, so a term with fewer suboptions shows blank cells in the extra
            ' columns.
            Dim sIndex As Integer = e.Col - g.Cols.Fixed - 1
            If sIndex >= 0 AndAlso sIndex < t.Suboptions.Count Then
                Dim sub_opt As TechnologySuboption = t.Suboptions(sIndex)
                e.Value = sub_opt
            End If
        End If
    End Sub 'gridTerms_GetUnboundValue

    ''' <summary>
    ''' A change to a term's suboptions can change how many suboption columns a term grid needs, so
    ''' both term grids are rebuilt whichever dependency kind owns the term. The event's undo pack
    ''' then goes onto the form's UndoStack, so the change can be undone from this form.
    ''' </summary>
    Private Sub depTerm_AddRemoveSuboption(ByVal who As SuboptionDependencyTerm, _
    ByVal args As ModifiedListWithUndoEventArgs(Of TechnologySuboption))
        RebuildNecTermsGridCols()
        RebuildObvTermsGridCols()
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' The new term's own handlers are hooked through AddDependencyTermHandlers, so later events
    ''' from that term are handled by the form too.
    ''' </summary>
    Private Sub soDep_AddedDependencyTerm(ByVal who As SuboptionDependency, _
    ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
        RebuildNecTermsGridCols()
        RebuildObvTermsGridCols()
        AddDependencyTermHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' Detaching the removed term's handlers keeps it from driving grid rebuilds or undo pushes
    ''' once it has left the dependency.
    ''' </summary>
    Private Sub soDep_RemovedDependencyTerm(ByVal who As SuboptionDependency, _
    ByVal args As ModifiedListWithUndoEventArgs(Of SuboptionDependencyTerm))
        RebuildNecTermsGridCols()
        RebuildObvTermsGridCols()
        RemoveDependencyTermHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    ''' <summary>
    ''' A target change only needs an undo entry and re-checking; no grid is rebuilt here.
    ''' </summary>
    Private Sub soDep_ChangedTargetSuboption(ByVal who As SuboptionDependency, _
    ByVal args As ModifiedValueWithUndoEventArgs(Of TechnologySuboption))
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

#End Region 'General term grid

#Region " Dep term grids "


    ''' <summary>
    ''' Moves the cursor onto the new dependency's row by offsetting the collection index by the
    ''' fixed header rows. For example, index 0 with one fixed row lands on row 1, in the StringID
    ''' column. The dependency's handlers are then hooked and the undo pack recorded.
    ''' </summary>
    Private Sub mySOS_AddedObviationSuboptionDependency(ByVal who As SystemOfSystems, _
    ByVal args As ModifiedListWithUndoEventArgs(Of ObviationSOSSuboptionDependency)) _
    Handles mySOS.AddedObviationSuboptionDependency
        gridObvSuboptDep.Row = args.Index + gridObvSuboptDep.Rows.Fixed
        gridObvSuboptDep.Col = gridObvSuboptDep.Cols("StringID").Index
        AddObvDepHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_RemovedObviationSuboptionDependency(ByVal who As SystemOfSystems, _
    ByVal args As ModifiedListWithUndoEventArgs(Of ObviationSOSSuboptionDependency)) _
    Handles mySOS.RemovedObviationSuboptionDependency
        ' Mirrors the add handler: the removed dependency's handlers are detached before its undo
        ' pack is pushed.
        RemoveObvDepHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_AddedNecessitationSuboptionDependency(ByVal who As SystemOfSystems, _
    ByVal args As ModifiedListWithUndoEventArgs(Of NecessitationSOSSuboptionDependency)) _
    Handles mySOS.AddedNecessitationSuboptionDependency
        ' Same row arithmetic as the obviation add: the collection index plus the fixed rows,
        ' landing in the StringID column.
        gridNecSuboptDep.Row = args.Index + gridNecSuboptDep.Rows.Fixed
        gridNecSuboptDep.Col = gridNecSuboptDep.Cols("StringID").Index
        AddNecDepHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True
    End Sub

    Private Sub mySOS_RemovedNecessitationSuboptionDependency(ByVal who As SystemOfSystems, _
    ByVal args As ModifiedListWithUndoEventArgs(Of NecessitationSOSSuboptionDependency)) _
    Handles mySOS.RemovedNecessitationSuboptionDependency
        RemoveNecDepHandlers(args.Item)
        UndoStack.Push(args.UndoPack)
        Me.NeedsChecks(False, True, True, True) = True

    End Sub

#End Region 'Dep term grids

#Region "Add/Remove Suboption dependency and enabled states"

    Private Sub mySOS_AddRemoveTechnologyOption(ByVal sender As SystemOfSystems, _
    ByVal args As ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)) _
    Handles mySOS.AddedTechnologyOption, mySOS.RemovedTechnologyOption
        ' Adding dependencies needs more than one technology option, so both add buttons are
        ' re-evaluated whenever an option is added or removed.
        ManageAddNecSuboptDepButton()
        ManageAddObvSuboptDepButton()
    End Sub

#Region "deletion of Necessitation and Obviation Dependencies"

#Region "Delete KeyDown Event processing"
    ''' <summary>
    ''' Shared by all four grids: each row about to be deleted advances _opProg and the status
    ''' progress bar by one. The total must already have been set by the Delete KeyDown handler.
    ''' Once _opProg reports done, both are reset to zero with an empty caption, which ends the
    ''' batch.
    ''' </summary>
    Private Sub gridSuboptDep_BeforeDeleteRow(ByVal sender As Object, ByVal e As RowColEventArgs) _
    Handles gridNecSuboptDep.BeforeDeleteRow, gridObvSuboptDep.BeforeDeleteRow, _
        gridNecTerms.BeforeDeleteRow, gridObvTerms.BeforeDeleteRow

        _opProg.Current += 1
        sspbProgress.Value += 1

        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If

    End Sub 'gridSuboptDep_BeforeDeleteRow

    ''' <summary>
    ''' Runs after each deleted row, but refreshes the dependency selection only when the batch
    ''' counter reports done. That way the terms grid and buttons are rebuilt for the finished batch
    ''' rather than for rows still being deleted.
    ''' </summary>
    Private Sub gridNecSuboptDep_AfterDeleteRow(ByVal sender As Object, ByVal e As RowColEventArgs) _
    Handles gridNecSuboptDep.AfterDeleteRow

        If _opProg.IsDone Then
            gridNecSuboptDep_SelChange(gridNecSuboptDep, EventArgs.Empty)
        End If

    End Sub

    Private Sub gridObvSuboptDep_AfterDeleteRow(ByVal sender As Object, ByVal e As RowColEventArgs) _
    Handles gridObvSuboptDep.AfterDeleteRow

        If _opProg.IsDone Then
            gridObvSuboptDep_SelChange(gridObvSuboptDep, EventArgs.Empty)
        End If

    End Sub

    ''' <summary>
    ''' On the Delete key, counts the selected rows of the sending grid and primes _opProg and the
    ''' progress bar with that total under the caption "Deleting". With three rows selected, the
    ''' following BeforeDeleteRow calls step the counter to 1, 2 and 3.
    ''' </summary>
    Private Sub gridSuboptDep_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
    Handles gridNecSuboptDep.KeyDown, gridNecTerms.KeyDown, _
            gridObvSuboptDep.KeyDown, gridObvTerms.KeyDown
        If e.KeyCode = Keys.Delete Then

            Dim count As Integer = SelectedRowCount(CType(sender, C1FlexGrid), True)
            _opProg.Reset(count, 0)
            ResetGeneralProgressBar(count, 0, 0, True, 0, "Deleting")
        End If

    End Sub 'gridSuboptDep_KeyDown

    Private Sub gridTerms_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
    Handles gridNecTerms.KeyDown, gridObvTerms.KeyDown
        ' Primes _opProg and the bar with the sending term grid's selected-row count, in the same
        ' way as the handler above.
        If e.KeyCode = Keys.Delete Then
            Dim count As Integer = SelectedRowCount(CType(sender, C1FlexGrid), True)
            _opProg.Reset(count, 0)
            ResetGeneralProgressBar(count, 0, 0, True, 0, "Deleting")
        End If

    End Sub 'gridTerms_KeyDown

#End Region 'Delete KeyDown Event processing

#Region "Delete buttons and context menu events"

    ''' <summary>
    ''' DeleteSelectedItems works on the grid's selected dependencies in the model's collection and
    ''' returns a count. The selection handler is re-run only when that count is above zero, so the
    ''' terms grid and buttons follow the remaining selection.
    ''' </summary>
    Private Sub btnDelObvDeps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnDelObvDeps.Click, cmsItemDelObvDep.Click
        Dim count As Integer = DeleteSelectedItems(Of ObviationSOSSuboptionDependency) _
          (gridObvSuboptDep, mySOS.ObviationSuboptionDependencies, False)
        If count > 0 Then gridObvSuboptDep_SelChange(gridObvSuboptDep, EventArgs.Empty)
    End Sub 'btnDelObvDeps_Click

    Private Sub btnDelObvDepTerms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnDelObvDepTerms.Click, cmsItemDelObvDepTerms.Click

        ' Terms are deleted from the selected dependency's SuboptionTerms; with no selected
        ' dependency there is no collection to delete from, so nothing happens.
        Dim sd As ObviationSOSSuboptionDependency = GetSelectedObvDep()
        If sd Is Nothing Then Return

        Dim count As Integer = DeleteSelectedItems(Of SuboptionDependencyTerm) _
          (gridObvTerms, sd.SuboptionTerms, False)
    End Sub 'btnDelObvDepTerms_Click

    Private Sub btnDelNecDeps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnDelNecDeps.Click, cmsItemDelNecDep.Click
        Dim count As Integer = DeleteSelectedItems(Of NecessitationSOSSuboptionDependency) _
          (gridNecSuboptDep, mySOS.NecessitationSuboptionDependencies, False)
        If count > 0 Then gridNecSuboptDep_SelChange(gridNecSuboptDep, EventArgs.Empty)
    End Sub 'btnDelNecDeps_Click

    Private Sub btnDelNecDepTerms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnDelNecDepTerms.Click, cmsItemDelNecDepTerms.Click

        Dim sd As NecessitationSOSSuboptionDependency = GetSelectedNecDep()
        If sd Is Nothing Then Return

        Dim count As Integer = DeleteSelectedItems(Of SuboptionDependencyTerm) _
          (gridNecTerms, sd.SuboptionTerms, False)
    End Sub 'btnDelNecDepTerms_Click


#End Region 'Delete buttons and context menu events

#Region "Context menus"

    ''' <summary>
    ''' Delete and copy need at least one selected row. Editing the source and viewing the
    ''' description need exactly one. Adding needs more than one technology option, and both
    ''' copy-all items need at least one non-fixed row.
    ''' </summary>
    Private Sub cmsNecDeps_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles cmsNecDeps.Opening
        Dim selRowCount As Integer = SelectedRowCount(gridNecSuboptDep, False)
        cmsItemDelNecDep.Enabled = selRowCount > 0
        cmsItemEditNecSrcSubopt.Enabled = selRowCount = 1
        cmsItemCopyNecDep.Enabled = selRowCount > 0
        cmsItemViewNecDepDesc.Enabled = selRowCount = 1
        cmsItemAddNecDep.Enabled = mySOS.TechnologyOptions.Count > 1
        cmsItemNecDepCopyWithHead.Enabled = gridNecSuboptDep.Rows.Count > gridNecSuboptDep.Rows.Fixed
        cmsItemNecDepCopyWithoutHead.Enabled = gridNecSuboptDep.Rows.Count > gridNecSuboptDep.Rows.Fixed

        ' Labels switch to singular only for exactly one selected row, so zero selected rows still
        ' reads as plural.
        If selRowCount <> 1 Then
            cmsItemDelNecDep.Text = "Delete Dependencies"
            cmsItemCopyNecDep.Text = "Copy Dependencies"
        Else
            cmsItemDelNecDep.Text = "Delete Dependency"
            cmsItemCopyNecDep.Text = "Copy Dependency"
        End If

        ' The Show All item is enabled only when the data tester returns a non-empty result for
        ' the selected dependency. Its text names that dependency, for example Show All "Dep 1"
        ' Messages; with no selection it reads Show All Messages.
        Dim nsd As NecessitationSOSSuboptionDependency = GetSelectedNecDep()
        With cmsItemNecDepShowAllMsgs
            .Enabled = nsd IsNot Nothing AndAlso _
             Not MySOSDataTester.Test(nsd).IsEmpty
            .Text = "Show All"
            If nsd IsNot Nothing Then
                .Text += " """ + nsd.StringID + """"
            End If
            .Text += " Messages"
        End With

    End Sub 'cmsNecDeps_Opening

    ''' <summary>
    ''' The term menu follows the same count rules over the terms grid. Adding a term instead looks
    ''' at the dependency grid and needs exactly one selected dependency there.
    ''' </summary>
    Private Sub cmsNecDepTerms_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles cmsNecDepTerms.Opening
        Dim selTermsCount As Integer = SelectedRowCount(gridNecTerms, False)
        cmsItemDelNecDepTerms.Enabled = selTermsCount > 0
        cmsItemEditNecDepTermElems.Enabled = selTermsCount = 1
        cmsItemCopyNecTerm.Enabled = selTermsCount > 0
        cmsItemNecDepTermCopyWithHead.Enabled = gridNecTerms.Rows.Count > gridNecTerms.Rows.Fixed
        cmsItemNecDepTermCopyWithoutHead.Enabled = gridNecTerms.Rows.Count > gridNecTerms.Rows.Fixed


        Dim selDepCount As Integer = SelectedRowCount(gridNecSuboptDep, False)
        cmsItemAddNecDepTerm.Enabled = selDepCount = 1

        If selTermsCount <> 1 Then
            cmsItemDelNecDepTerms.Text = "Delete Terms"
            cmsItemCopyNecTerm.Text = "Copy Terms"
        Else
            cmsItemDelNecDepTerms.Text = "Delete Term"
            cmsItemCopyNecTerm.Text = "Copy Term"
        End If

        ' Same Show All logic as for dependencies, driven by the selected term's test result and
        ' StringID.
        Dim term As SuboptionDependencyTerm = GetSelectedNecDepTerm()
        With cmsItemNecTermShowAllMsgs
            .Enabled = term IsNot Nothing AndAlso _
             Not MySOSDataTester.Test(term).IsEmpty
            .Text = "Show All"
            If term IsNot Nothing Then
                .Text += " """ + term.StringID + """"
            End If
            .Text += " Messages"
        End With

    End Sub 'cmsNecDepTerms_Opening

    ''' <summary>
    ''' Obviation counterpart of the necessitation dependency menu, with the same selection-count
    ''' and option-count rules.
    ''' </summary>
    Private Sub cmsObvDeps_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles cmsObvDeps.Opening
        Dim selRowCount As Integer = SelectedRowCount(gridObvSuboptDep, False)
        cmsItemDelObvDep.Enabled = selRowCount > 0
        cmsItemEditObvSrcSubopt.Enabled = selRowCount = 1
        cmsItemCopyObvDep.Enabled = selRowCount > 0
        cmsItemViewObvDepDesc.Enabled = selRowCount = 1
        cmsItemAddObvDep.Enabled = mySOS.TechnologyOptions.Count > 1
        cmsItemObvDepCopyWithHead.Enabled = gridObvSuboptDep.Rows.Count > gridObvSuboptDep.Rows.Fixed
        cmsItemObvDepCopyWithoutHead.Enabled = gridObvSuboptDep.Rows.Count > gridObvSuboptDep.Rows.Fixed

        If selRowCount <> 1 Then
            cmsItemDelObvDep.Text = "Delete Dependencies"
            cmsItemCopyObvDep.Text = "Copy Dependencies"
        Else
            cmsItemDelObvDep.Text = "Delete Dependency"
            cmsItemCopyObvDep.Text = "Copy Dependency"
        End If

        Dim nsd As ObviationSOSSuboptionDependency = GetSelectedObvDep()
        With cmsItemObvDepShowAllMsgs
            .Enabled = nsd IsNot Nothing AndAlso _
             Not MySOSDataTester.Test(nsd).IsEmpty
            .Text = "Show All"
            If nsd IsNot Nothing Then
                .Text += " """ + nsd.StringID + """"
            End If
            .Text += " Messages"
        End With

    End Sub 'cmsObvDeps_Opening

    ''' <summary>
    ''' Obviation counterpart of the necessitation term menu; adding a term needs exactly one
    ''' selected obviation dependency.
    ''' </summary>
    Private Sub cmsObvDepTerms_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles cmsObvDepTerms.Opening
        Dim selTermsCount As Integer = SelectedRowCount(gridObvTerms, False)
        cmsItemDelObvDepTerms.Enabled = selTermsCount > 0
        cmsItemEditObvDepTermElems.Enabled = selTermsCount = 1
        cmsItemCopyObvTerm.Enabled = selTermsCount > 0
        cmsItemObvDepTermCopyWithHead.Enabled = gridObvTerms.Rows.Count > gridObvTerms.Rows.Fixed
        cmsItemObvDepTermCopyWithoutHead.Enabled = gridObvTerms.Rows.Count > gridObvTerms.Rows.Fixed


        Dim selDepCount As Integer = SelectedRowCount(gridObvSuboptDep, False)
        cmsItemAddObvDepTerm.Enabled = selDepCount = 1

        If selTermsCount <> 1 Then
            cmsItemDelObvDepTerms.Text = "Delete Terms"
            cmsItemCopyObvTerm.Text = "Copy Terms"
        Else
            cmsItemDelObvDepTerms.Text = "Delete Term"
            cmsItemCopyObvTerm.Text = "Copy Term"
        End If

        Dim term As SuboptionDependencyTerm = GetSelectedObvDepTerm()
        With cmsItemObvTermShowAllMsgs
            .Enabled = term IsNot Nothing AndAlso _
             Not MySOSDataTester.Test(term).IsEmpty
            .Text = "Show All"
            If term IsNot Nothing Then
                .Text += " """ + term.StringID + """"
            End If
            .Text += " Messages"
        End With

    End Sub 'cmsObvDepTerms_Opening

#End Region 'Context menus

    ''' <summary>
    ''' Only the delete button depends on term selection, so nothing else is refreshed here.
    ''' </summary>
    Private Sub gridNecTerms_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles gridNecTerms.SelChange
        ManageDeleteNecTermsButton()
    End Sub

    Private Sub gridObvTerms_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles gridObvTerms.SelChange
        ManageDeleteObvTermsButton()
    End Sub

#End Region ' deletion of Necessitation and Obviation Sub dependencies

#Region "Enabled states"
    ''' <summary>
    ''' Each Manage function sets its control's Enabled from the current state and returns that
    ''' value, so a caller can also use it as a test. The add-dependency buttons need more than one
    ''' technology option.
    ''' </summary>
    Private Function ManageAddObvSuboptDepButton() As Boolean
        btnAddNewObvDep.Enabled = mySOS.TechnologyOptions.Count > 1
        Return btnAddNewObvDep.Enabled
    End Function

    ''' <summary>
    ''' Viewing the description needs a selected dependency, as GetSelectedObvDep reports it.
    ''' </summary>
    Private Function ManageViewObvDescButton() As Boolean
        btnViewObvDesc.Enabled = GetSelectedObvDep() IsNot Nothing
        Return btnViewObvDesc.Enabled
    End Function

    ''' <summary>
    ''' Counts selected rows with the same False flag the context menus use, so the button and the
    ''' menu item agree.
    ''' </summary>
    Private Function ManageDeleteObvSuboptDepButton() As Boolean
        btnDelObvDeps.Enabled = SelectedRowCount(gridObvSuboptDep, False) > 0
        Return btnDelObvDeps.Enabled
    End Function

    Private Function ManageDeleteObvTermsButton() As Boolean
        btnDelObvDepTerms.Enabled = SelectedRowCount(gridObvTerms, False) > 0
        Return btnDelObvDepTerms.Enabled
    End Function

    Private Function ManageAddNecSuboptDepButton() As Boolean
        btnAddNewNecDep.Enabled = mySOS.TechnologyOptions.Count > 1
        Return btnAddNewNecDep.Enabled
    End Function

    Private Function ManageViewNecDescButton() As Boolean
        btnViewNecDesc.Enabled = GetSelectedNecDep() IsNot Nothing
        Return btnViewNecDesc.Enabled
    End Function

    Private Function ManageDeleteNecSuboptDepButton() As Boolean
        btnDelNecDeps.Enabled = SelectedRowCount(gridNecSuboptDep, False) > 0
        Return btnDelNecDeps.Enabled
    End Function

    Private Function ManageDeleteNecTermsButton() As Boolean
        btnDelNecDepTerms.Enabled = SelectedRowCount(gridNecTerms, False) > 0
        Return btnDelNecDepTerms.Enabled
    End Function
#End Region 'Enabled states
#End Region

#Region "Copy/Paste"
    ''' <summary>
    ''' Editing a term's elements is delegated to EditSuboptDepTerms, which is given the obviation
    ''' dependency grid and its terms grid.
    ''' </summary>
    Private Sub cmsItemEditObvDepTermElems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmsItemEditObvDepTermElems.Click
        EditSuboptDepTerms(gridObvSuboptDep, gridObvTerms)
    End Sub 'cmsItemEditObvDepTermElems_Click

#End Region 'Copy/Paste

End Class
