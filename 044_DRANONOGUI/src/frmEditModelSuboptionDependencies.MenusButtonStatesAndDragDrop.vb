' Drives the context menus, buttons and drag-and-drop of the form's four grids: necessitation and
' obviation dependencies, each paired with a grid of terms for the selected dependency. The menu
' Opening handlers and the Manage functions derive enabled state and singular or plural captions
' from selected row counts and from the model's technology option counts. A drag starts only while
' Ctrl is held, which sets the shared _inDragMode flag. DragOver accepts only the matching item
' type, and DragDrop routes a single item or a list to the Drop methods. The Copy menu items reuse
' those Drop methods through DuplicateItems, so dropping and copying add items to the model the
' same way.
Imports System.ComponentModel
Imports DRANONO
Imports Common.Exceptions
Imports Common.Identified.UtilFuncs
Imports C1.Win.C1FlexGrid

Partial Public Class frmEditModelSuboptionDependencies
    Inherits TMOModelForm

    ''' <summary>
    ''' Runs each time the necessitation dependency menu opens, so every item's state and caption
    ''' reflects the selection at that moment rather than at the last selection change.
    ''' </summary>
    Private Sub cmsNecDeps_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsNecDeps.Opening
        ' The count drives several rules below: delete and copy need at least one row, while edit
        ' and view need exactly one, since they act on a single dependency.
        Dim numSelectedRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridNecSuboptDep, False)

        'Enable/disable add/delete operations
        '------------------------------------
        cmsItemDelNecDep.Enabled = numSelectedRows > 0

        'Enable/disable edit operations
        '------------------------------------
        cmsItemEditNecSrcSubopt.Enabled = numSelectedRows = 1

        'Enable/disable copy operations
        '------------------------------------
        cmsItemCopyNecDep.Enabled = numSelectedRows > 0

        'Enable/disable view operations
        '------------------------------------
        cmsItemViewNecDepDesc.Enabled = numSelectedRows = 1

        'Enable add operations
        '------------------------------------
        cmsItemAddNecDep.Enabled = (myModel.LocalTechnologyOptions.Count + myModel.SharedTechnologyOptions.Count) > 1

        'Copy with/without headers operations
        '------------------------------------
        cmsItemNecDepCopyWithHead.Enabled = gridNecSuboptDep.Rows.Count > gridNecSuboptDep.Rows.Fixed
        ' Rows.Count includes the fixed header rows, so both copy items stay disabled until at
        ' least one data row exists beyond them.
        cmsItemNecDepCopyWithoutHead.Enabled = gridNecSuboptDep.Rows.Count > gridNecSuboptDep.Rows.Fixed

        'Edit operations text
        '----------------------
        If numSelectedRows <> 1 Then
            'Plural text
            cmsItemDelNecDep.Text = "Delete Dependencies"
            ' Any count other than one, including zero, gets the plural caption; with 3 rows
            ' selected the item reads "Copy Dependencies".
            cmsItemCopyNecDep.Text = "Copy Dependencies"
        Else
            'Singular text
            cmsItemDelNecDep.Text = "Delete Dependency"
            cmsItemCopyNecDep.Text = "Copy Dependency"
        End If

        ' May return Nothing, and both branches below guard against that before touching the
        ' dependency.
        Dim selDep As NecessitationModelSuboptionDependency = GetSelectedNecDep()
        With cmsItemNecDepShowAllMsgs
            ' Enabled only when a dependency is selected and the model tester reports at least one
            ' message for it; an empty result leaves nothing to show.
            .Enabled = selDep IsNot Nothing AndAlso Not MyModelDataTester.Test(selDep).IsEmpty
            .Text = "Show All"
            If selDep IsNot Nothing Then
                ' With a selected dependency whose StringID is D1, the caption becomes Show All
                ' "D1" Messages; with none it stays Show All Messages.
                .Text &= " """ & selDep.StringID & """"
            End If
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Same pattern as the dependency menu, applied to the terms grid of the selected necessitation
    ''' dependency.
    ''' </summary>
    Private Sub cmsNecDepTerms_Opening(sender As Object, e As CancelEventArgs) Handles cmsNecDepTerms.Opening
        ' Counts rows selected in the terms grid, not the dependency grid; the dependency grid is
        ' counted separately below for the add item.
        Dim numSelectedRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridNecTerms, False)

        'Enable/disable terms operations
        '--------------------------------------
        cmsItemDelNecDepTerms.Enabled = numSelectedRows > 0

        'Enable/disable edit terms operations
        '--------------------------------------
        cmsItemEditNecDepTermElems.Enabled = numSelectedRows = 1

        'Enable copy operations
        '----------------------
        cmsItemCopyNecTerm.Enabled = numSelectedRows > 0

        'Copy with/without headers operations
        '------------------------------------
        cmsItemNecDepTermCopyWithHead.Enabled = gridNecTerms.Rows.Count > gridNecTerms.Rows.Fixed
        ' As in the dependency menu, copying with or without headers needs at least one row beyond
        ' the fixed rows.
        cmsItemNecDepTermCopyWithoutHead.Enabled = gridNecTerms.Rows.Count > gridNecTerms.Rows.Fixed

        'Enable/disable add operation
        '--------------------------------------
        Dim numSelectedDeps As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridNecSuboptDep, False)
        ' A new term belongs to one dependency, so adding is allowed only when exactly one
        ' dependency row is selected, even if terms are selected.
        cmsItemAddNecDepTerm.Enabled = numSelectedDeps = 1

        ' Zero or several selected terms give the plural captions; exactly one gives the singular.
        If numSelectedRows <> 1 Then
            cmsItemDelNecDepTerms.Text = "Delete Terms"
            cmsItemCopyNecTerm.Text = "Copy Terms"
        Else
            cmsItemDelNecDepTerms.Text = "Delete Term"
            cmsItemCopyNecTerm.Text = "Copy Term"
        End If

        ' The Show All item below follows the same Nothing guard and caption rule as the
        ' dependency menu, but for the selected term.
        Dim selTerm As SuboptionDependencyTerm = GetSelectedNecDepTerm()
        With cmsItemNecTermShowAllMsgs
            ' A term with no messages from the model tester leaves the item disabled, as does
            ' having no term selected.
            .Enabled = selTerm IsNot Nothing AndAlso Not MyModelDataTester.Test(selTerm).IsEmpty
            .Text = "Show All"
            If selTerm IsNot Nothing Then
                .Text &= " """ & selTerm.StringID & """"
            End If
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Obviation counterpart of the necessitation dependency menu; the rules are the same but act
    ''' on the obviation grid and collection.
    ''' </summary>
    Private Sub cmsObvDeps_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsObvDeps.Opening
        Dim numSelectedRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridObvSuboptDep, False)

        'Enable/disable add/delete operations
        '------------------------------------
        cmsItemDelObvDep.Enabled = numSelectedRows > 0

        'Enable/disable edit operations
        '------------------------------------
        cmsItemEditObvSrcSubopt.Enabled = numSelectedRows = 1

        'Enable/disable copy operations
        '------------------------------------
        cmsItemCopyObvDep.Enabled = numSelectedRows > 0

        'Enable/disable view operations
        '------------------------------------
        cmsItemViewObvDepDesc.Enabled = numSelectedRows = 1

        'Enable add operations
        '------------------------------------
        cmsItemAddObvDep.Enabled = (myModel.LocalTechnologyOptions.Count + myModel.SharedTechnologyOptions.Count) > 1

        'Copy with/without headers operations
        '------------------------------------
        cmsItemObvDepCopyWithHead.Enabled = gridObvSuboptDep.Rows.Count > gridObvSuboptDep.Rows.Fixed
        cmsItemObvDepCopyWithoutHead.Enabled = gridObvSuboptDep.Rows.Count > gridObvSuboptDep.Rows.Fixed

        'Edit operations text
        '----------------------
        If numSelectedRows <> 1 Then
            'Plural text
            cmsItemDelObvDep.Text = "Delete Dependencies"
            cmsItemCopyObvDep.Text = "Copy Dependencies"
        Else
            'Singular text
            cmsItemDelObvDep.Text = "Delete Dependency"
            cmsItemCopyObvDep.Text = "Copy Dependency"
        End If

        ' Nothing when no single obviation dependency is selected, which disables Show All and
        ' drops the quoted ID from its caption.
        Dim selDep As ObviationModelSuboptionDependency = GetSelectedObvDep()
        With cmsItemObvDepShowAllMsgs
            .Enabled = selDep IsNot Nothing AndAlso Not MyModelDataTester.Test(selDep).IsEmpty
            .Text = "Show All"
            If selDep IsNot Nothing Then
                .Text &= " """ & selDep.StringID & """"
            End If
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Obviation counterpart of the necessitation terms menu, reading selection from the obviation
    ''' terms and dependency grids.
    ''' </summary>
    Private Sub cmsObvDepTerms_Opening(sender As Object, e As CancelEventArgs) Handles cmsObvDepTerms.Opening
        Dim numSelectedRows As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridObvTerms, False)

        'Enable/disable terms operations
        '--------------------------------------
        cmsItemDelObvDepTerms.Enabled = numSelectedRows > 0

        'Enable/disable edit terms operations
        '--------------------------------------
        cmsItemEditObvDepTermElems.Enabled = numSelectedRows = 1

        'Enable copy operations
        '----------------------
        cmsItemCopyObvTerm.Enabled = numSelectedRows > 0

        'Copy with/without headers operations
        '------------------------------------
        cmsItemObvDepTermCopyWithHead.Enabled = gridObvTerms.Rows.Count > gridObvTerms.Rows.Fixed
        cmsItemObvDepTermCopyWithoutHead.Enabled = gridObvTerms.Rows.Count > gridObvTerms.Rows.Fixed

        'Enable/disable add operation
        '--------------------------------------
        Dim numSelectedDeps As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridObvSuboptDep, False)
        ' As for necessitation terms, a new term needs exactly one obviation dependency to attach
        ' to.
        cmsItemAddObvDepTerm.Enabled = numSelectedDeps = 1

        If numSelectedRows <> 1 Then
            cmsItemDelObvDepTerms.Text = "Delete Terms"
            cmsItemCopyObvTerm.Text = "Copy Terms"
        Else
            cmsItemDelObvDepTerms.Text = "Delete Term"
            cmsItemCopyObvTerm.Text = "Copy Term"
        End If

        ' Supplies the term used for the Show All messages item; Nothing disables it.
        Dim selTerm As SuboptionDependencyTerm = GetSelectedObvDepTerm()
        With cmsItemObvTermShowAllMsgs
            .Enabled = selTerm IsNot Nothing AndAlso Not MyModelDataTester.Test(selTerm).IsEmpty
            .Text = "Show All"
            If selTerm IsNot Nothing Then
                .Text &= " """ & selTerm.StringID & """"
            End If
            .Text &= " Messages"
        End With
    End Sub

    ''' <summary>
    ''' Keeps the delete-terms button in step with each selection change in the necessitation terms
    ''' grid.
    ''' </summary>
    Private Sub gridNecTerms_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridNecTerms.SelChange
        ManageDeleteNecTermsButton()
    End Sub

    ''' <summary>
    ''' Keeps the delete-terms button in step with each selection change in the obviation terms
    ''' grid.
    ''' </summary>
    Private Sub gridObvTerms_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridObvTerms.SelChange
        ManageDeleteObvTermsButton()
    End Sub

    ''' <summary>
    ''' Each Manage function sets its button's Enabled state and returns that state, so a caller can
    ''' both refresh the button and act on the result.
    ''' </summary>
    Private Function ManageAddObvSuboptDepButton() As Boolean
        ' A dependency links two suboptions, so adding needs more than one technology option
        ' across local and shared together; 1 local plus 1 shared gives 2 and enables it, a single
        ' option disables it.
        btnAddNewObvDep.Enabled = (myModel.LocalTechnologyOptions.Count + myModel.SharedTechnologyOptions.Count) > 1
        Return btnAddNewObvDep.Enabled
    End Function

    ''' <summary>
    ''' The description can be shown only for a single selected obviation dependency; Nothing from
    ''' the lookup disables the button.
    ''' </summary>
    Private Function ManageViewObvDescButton() As Boolean
        btnViewObvDesc.Enabled = GetSelectedObvDep() IsNot Nothing
        Return btnViewObvDesc.Enabled
    End Function

    ''' <summary>
    ''' Delete works on any number of selected obviation dependencies, so one selected row is
    ''' enough.
    ''' </summary>
    Private Function ManageDeleteObvSuboptDepButton() As Boolean
        btnDelObvDeps.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridObvSuboptDep, False) > 0
        Return btnDelObvDeps.Enabled
    End Function

    ''' <summary>
    ''' Also called from the obviation terms SelChange handler; one selected term enables deletion.
    ''' </summary>
    Private Function ManageDeleteObvTermsButton() As Boolean
        btnDelObvDepTerms.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridObvTerms, False) > 0
        Return btnDelObvDepTerms.Enabled
    End Function

    ''' <summary>
    ''' Same technology option rule as the obviation add button, counting local and shared options
    ''' together.
    ''' </summary>
    Private Function ManageAddNecSuboptDepButton() As Boolean
        btnAddNewNecDep.Enabled = (myModel.LocalTechnologyOptions.Count + myModel.SharedTechnologyOptions.Count) > 1
        Return btnAddNewNecDep.Enabled
    End Function

    ''' <summary>
    ''' Enabled only when the lookup finds a selected necessitation dependency.
    ''' </summary>
    Private Function ManageViewNecDescButton() As Boolean
        btnViewNecDesc.Enabled = GetSelectedNecDep() IsNot Nothing
        Return btnViewNecDesc.Enabled
    End Function

    ''' <summary>
    ''' Enabled when at least one necessitation dependency row is selected.
    ''' </summary>
    Private Function ManageDeleteNecSuboptDepButton() As Boolean
        btnDelNecDeps.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridNecSuboptDep, False) > 0
        Return btnDelNecDeps.Enabled
    End Function

    ''' <summary>
    ''' Called from the necessitation terms SelChange handler; at least one selected term enables
    ''' deletion.
    ''' </summary>
    Private Function ManageDeleteNecTermsButton() As Boolean
        btnDelNecDepTerms.Enabled = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridNecTerms, False) > 0
        Return btnDelNecDepTerms.Enabled
    End Function

    ''' <summary>
    ''' Passes the dependency grid along with the terms grid so the editor can work out which
    ''' dependency owns the terms.
    ''' </summary>
    Private Sub cmsItemEditObvDepTermElems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemEditObvDepTermElems.Click
        EditSuboptDepTerms(gridObvSuboptDep, gridObvTerms)
    End Sub

    ''' <summary>
    ''' Necessitation counterpart, passing that pair's dependency and terms grids.
    ''' </summary>
    Private Sub cmsItemEditNecDepTermElems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemEditNecDepTermElems.Click
        EditSuboptDepTerms(gridNecSuboptDep, gridNecTerms)
    End Sub

    ''' <summary>
    ''' Shared by drag-and-drop and the Copy menu item: it adds the given dependency to the model's
    ''' necessitation collection, first replacing it with a fresh copy when the effect is Copy.
    ''' </summary>
    Private Sub DropNecDep(dropped As NecessitationModelSuboptionDependency, effect As DragDropEffects)
        ' Any effect other than Copy adds the very instance passed in, without cloning or renaming
        ' it.
        If effect = DragDropEffects.Copy Then
            ' Clones into this form's model so the copy belongs to it, even when the source came
            ' from a different model.
            dropped = DirectCast(dropped.Clone(myModel, False), NecessitationModelSuboptionDependency)
            ' References are resolved right after cloning so the copy points at objects reachable
            ' from its new owner before it joins the collection.
            dropped.ResolveAllReferences()
            ' The ID is regenerated by GenerateTempName against the destination collection, so a
            ' copy does not simply repeat the StringID of the dependency it came from.
            dropped.StringID = GenerateTempName(dropped.StringID, 1, myModel.NecessitationSuboptionDependencies, True, False)
        End If

        ' Adding to the model collection is what puts the item into the model; this method never
        ' touches the grid directly.
        myModel.NecessitationSuboptionDependencies.Add(dropped)
    End Sub

    ''' <summary>
    ''' Adds a term to the currently selected necessitation dependency, cloning it when the effect
    ''' is Copy; used for drops and the Copy Term menu item.
    ''' </summary>
    Private Sub DropNecDepTerm(dropped As SuboptionDependencyTerm, effect As DragDropEffects)
        ' The target is always the selected dependency, whichever row the mouse is over when the
        ' term is dropped.
        Dim selDep As NecessitationModelSuboptionDependency = GetSelectedNecDep()

        ' With no single dependency selected there is nowhere to put the term; the terms DragOver
        ' handler refuses the drop in that state, so reaching this throw means the caller skipped
        ' that check.
        If selDep Is Nothing Then
            Throw New ApplicationError("An attempt to drop " & dropped.GetTypeAndIDString() &
                                       " on the grid was made while no single dependency is selected.")
        End If

        ' Only Copy clones and renames; otherwise the original term is added as it is.
        If effect = DragDropEffects.Copy Then
            ' The clone takes the selected dependency as its owner rather than the model, since
            ' terms live inside a dependency.
            dropped = DirectCast(dropped.Clone(selDep, False), SuboptionDependencyTerm)
            dropped.ResolveAllReferences()

            ' After the general resolve, suboption references are resolved again against the
            ' suboptions of every local technology option in the model; shared options are not
            ' searched here.
            For Each sharedTechOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                dropped.ResolveSuboptionReferences(sharedTechOpt.ModelSuboptions, Nothing)
            Next sharedTechOpt

            ' Renamed against the selected dependency's own terms, since term IDs are compared
            ' within one dependency.
            dropped.StringID = GenerateTempName(dropped.StringID, 1, selDep.SuboptionTerms, True, False)
        End If

        ' Adding to SuboptionTerms is what attaches the term; the grid is not updated here.
        selDep.SuboptionTerms.Add(dropped)
    End Sub

    ''' <summary>
    ''' Used when the drag data holds one term rather than a list.
    ''' </summary>
    Private Sub DropSingleNecTerm(e As DragEventArgs)
        Dim t As SuboptionDependencyTerm =
            DirectCast(e.Data.GetData(GetType(SuboptionDependencyTerm)), SuboptionDependencyTerm)
        ' Passes the allowed effect rather than the chosen effect; drags started from these grids
        ' allow only Copy, so such drops always clone.
        DropNecDepTerm(t, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Used when the drag data holds a list; each term goes through DropNecDepTerm in list order,
    ''' so each is cloned and renamed separately.
    ''' </summary>
    Private Sub DropMultipleNecTerms(e As DragEventArgs)
        Dim terms As Common.Collections.LinkedList(Of SuboptionDependencyTerm) =
            DirectCast(e.Data.GetData(GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))), Common.Collections.LinkedList(Of SuboptionDependencyTerm))

        ' An empty list adds nothing; if the selection is lost partway, the next call throws and
        ' terms already added stay.
        For Each term As SuboptionDependencyTerm In terms
            DropNecDepTerm(term, e.AllowedEffect)
        Next term
    End Sub

    ''' <summary>
    ''' Single-dependency path of a drop on the necessitation dependency grid.
    ''' </summary>
    Private Sub DropSingleNecDep(e As DragEventArgs)
        Dim d As NecessitationModelSuboptionDependency =
            DirectCast(e.Data.GetData(GetType(NecessitationModelSuboptionDependency)), NecessitationModelSuboptionDependency)
        DropNecDep(d, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' List path; each dependency is copied and renamed in turn, so the later ones are named
    ''' against a collection that already holds the earlier ones.
    ''' </summary>
    Private Sub DropMultipleNecDeps(e As DragEventArgs)
        Dim deps As Common.Collections.LinkedList(Of NecessitationModelSuboptionDependency) =
            DirectCast(e.Data.GetData(GetType(Common.Collections.LinkedList(Of NecessitationModelSuboptionDependency))), Common.Collections.LinkedList(Of NecessitationModelSuboptionDependency))

        For Each d As NecessitationModelSuboptionDependency In deps
            DropNecDep(d, e.AllowedEffect)
        Next d
    End Sub

    ''' <summary>
    ''' Obviation counterpart of DropNecDep, adding to the model's obviation collection and cloning
    ''' on Copy.
    ''' </summary>
    Private Sub DropObvDep(dropped As ObviationModelSuboptionDependency, effect As DragDropEffects)
        If effect = DragDropEffects.Copy Then
            dropped = DirectCast(dropped.Clone(myModel, False), ObviationModelSuboptionDependency)
            dropped.ResolveAllReferences()
            dropped.StringID = GenerateTempName(dropped.StringID, 1, myModel.ObviationSuboptionDependencies, True, False)
        End If

        myModel.ObviationSuboptionDependencies.Add(dropped)
    End Sub

    ''' <summary>
    ''' Obviation counterpart of DropNecDepTerm, adding to the selected obviation dependency and
    ''' throwing when none is selected.
    ''' </summary>
    Private Sub DropObvDepTerm(dropped As SuboptionDependencyTerm, effect As DragDropEffects)
        Dim selDep As ObviationModelSuboptionDependency = GetSelectedObvDep()

        If selDep Is Nothing Then
            Throw New ApplicationError("An attempt to drop " & dropped.GetTypeAndIDString() &
                                       " on the grid was made while no single dependency is selected.")
        End If

        ' Only Copy clones and renames; any other effect adds the original term.
        If effect = DragDropEffects.Copy Then
            dropped = DirectCast(dropped.Clone(selDep, False), SuboptionDependencyTerm)
            dropped.ResolveAllReferences()

            ' As for necessitation terms, suboption references are resolved against each local
            ' technology option's suboptions.
            For Each sharedTechOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                dropped.ResolveSuboptionReferences(sharedTechOpt.ModelSuboptions, Nothing)
            Next sharedTechOpt

            dropped.StringID = GenerateTempName(dropped.StringID, 1, selDep.SuboptionTerms, True, False)
        End If

        selDep.SuboptionTerms.Add(dropped)
    End Sub

    ''' <summary>
    ''' Single-term path of a drop on the obviation terms grid.
    ''' </summary>
    Private Sub DropSingleObvTerm(e As DragEventArgs)
        Dim t As SuboptionDependencyTerm =
            DirectCast(e.Data.GetData(GetType(SuboptionDependencyTerm)), SuboptionDependencyTerm)
        DropObvDepTerm(t, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' List path for obviation terms; each one goes through DropObvDepTerm separately.
    ''' </summary>
    Private Sub DropMultipleObvTerms(e As DragEventArgs)
        Dim terms As Common.Collections.LinkedList(Of SuboptionDependencyTerm) =
            DirectCast(e.Data.GetData(GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))), Common.Collections.LinkedList(Of SuboptionDependencyTerm))

        For Each term As SuboptionDependencyTerm In terms
            DropObvDepTerm(term, e.AllowedEffect)
        Next term
    End Sub

    ''' <summary>
    ''' Single-dependency path of a drop on the obviation dependency grid.
    ''' </summary>
    Private Sub DropSingleObvDep(e As DragEventArgs)
        Dim d As ObviationModelSuboptionDependency =
            DirectCast(e.Data.GetData(GetType(ObviationModelSuboptionDependency)), ObviationModelSuboptionDependency)
        DropObvDep(d, e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' List path for obviation dependencies, copying each one in turn.
    ''' </summary>
    Private Sub DropMultipleObvDeps(e As DragEventArgs)
        Dim deps As Common.Collections.LinkedList(Of ObviationModelSuboptionDependency) =
            DirectCast(e.Data.GetData(GetType(Common.Collections.LinkedList(Of ObviationModelSuboptionDependency))), Common.Collections.LinkedList(Of ObviationModelSuboptionDependency))

        For Each d As ObviationModelSuboptionDependency In deps
            DropObvDep(d, e.AllowedEffect)
        Next d
    End Sub

    ''' <summary>
    ''' The drag flag is one field shared by all four grids; the hand cursor is set only on the grid
    ''' that received the Ctrl key.
    ''' </summary>
    Private Sub EnterDragMode(forGrid As C1FlexGrid)
        _inDragMode = True
        forGrid.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Clears the shared flag and restores the cursor; called on Ctrl release and after every drop,
    ''' so a finished drop needs Ctrl pressed again before the next drag.
    ''' </summary>
    Private Sub ExitDragMode(forGrid As C1FlexGrid)
        _inDragMode = False
        forGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Handles drops on the necessitation terms grid; DragOver has already rejected drops with no
    ''' selected dependency or with data of another type.
    ''' </summary>
    Private Sub gridNecTerms_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridNecTerms.DragDrop
        'Determine whether pieces were dragged to the grid.
        'First, establish whether the data can be or should be copied.
        'Only copy data here, do not move it to avoid confusion.

        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
        ' The single type is tested before the list type, so data offering both is treated as a
        ' single term.
        Dim eleType As Type = GetType(SuboptionDependencyTerm)

        'Inspect for a single type 
        If e.Data.GetDataPresent(eleType) Then
            'Handle a single object
            DropSingleNecTerm(e)

        ElseIf e.Data.GetDataPresent(listType) Then
            'Handle a list
            DropMultipleNecTerms(e)
        End If

        ' Drag mode ends after the drop even when neither format matched and nothing was added.
        ExitDragMode(gridNecTerms)
    End Sub

    ''' <summary>
    ''' Handles drops on the necessitation dependency grid, accepting one dependency or a list of
    ''' them.
    ''' </summary>
    Private Sub gridNecSuboptDep_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridNecSuboptDep.DragDrop
        'Determine whether pieces were dragged to the grid.
        'First, establish whether the data can be or should be copied.
        'Only copy data here, do not move it to avoid confusion.

        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of NecessitationModelSuboptionDependency))
        Dim eleType As Type = GetType(NecessitationModelSuboptionDependency)

        'Inspect for a single type
        If e.Data.GetDataPresent(eleType) Then
            'Handle a single object
            DropSingleNecDep(e)

        ElseIf e.Data.GetDataPresent(listType) Then
            'Handle a list
            DropMultipleNecDeps(e)
        End If

        ExitDragMode(gridNecSuboptDep)
    End Sub

    ''' <summary>
    ''' Handles drops on the obviation terms grid; terms go into the selected obviation dependency.
    ''' </summary>
    Private Sub gridObvTerms_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridObvTerms.DragDrop
        'Determine whether pieces were dragged to the grid.
        'First, establish whether the data can be or should be copied.
        'Only copy data here, do not move it to avoid confusion.

        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
        Dim eleType As Type = GetType(SuboptionDependencyTerm)

        'Inspect for a single type 
        If e.Data.GetDataPresent(eleType) Then
            'Handle a single object
            DropSingleObvTerm(e)

        ElseIf e.Data.GetDataPresent(listType) Then
            'Handle a list
            DropMultipleObvTerms(e)
        End If

        ExitDragMode(gridObvTerms)
    End Sub

    ''' <summary>
    ''' Handles drops on the obviation dependency grid, accepting one dependency or a list of them.
    ''' </summary>
    Private Sub gridObvSuboptDep_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridObvSuboptDep.DragDrop
        'Determine whether pieces were dragged to the grid.
        'First, establish whether the data can be or should be copied.
        'Only copy data here, do not move it to avoid confusion.

        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of ObviationModelSuboptionDependency))
        Dim eleType As Type = GetType(ObviationModelSuboptionDependency)

        'Inspect for a single type 
        If e.Data.GetDataPresent(eleType) Then
            'Handle a single object
            DropSingleObvDep(e)

        ElseIf e.Data.GetDataPresent(listType) Then
            'Handle a list
            DropMultipleObvDeps(e)
        End If

        ExitDragMode(gridObvSuboptDep)
    End Sub

    ''' <summary>
    ''' Signals Copy for either accepted format and None for anything else, so a drag of terms or of
    ''' obviation dependencies shows as refused here.
    ''' </summary>
    Private Sub gridNecSuboptDep_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridNecSuboptDep.DragOver
        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of NecessitationModelSuboptionDependency))
        Dim eleType As Type = GetType(NecessitationModelSuboptionDependency)

        ' Either the list type or the single type is enough to accept; DragDrop then decides which
        ' path to take.
        If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(eleType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub gridObvSuboptDep_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridObvSuboptDep.DragOver
        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of ObviationModelSuboptionDependency))
        Dim eleType As Type = GetType(ObviationModelSuboptionDependency)

        If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(eleType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Adds one check to the dependency-grid rule: terms can be dropped only while a necessitation
    ''' dependency is selected.
    ''' </summary>
    Private Sub gridNecTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridNecTerms.DragOver
        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
        Dim eleType As Type = GetType(SuboptionDependencyTerm)

        ' This check runs before the data type is examined, which keeps DropNecDepTerm from
        ' reaching its no-selection throw.
        If GetSelectedNecDep() Is Nothing Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(eleType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Obviation counterpart: terms are accepted only while an obviation dependency is selected.
    ''' </summary>
    Private Sub gridObvTerms_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles gridObvTerms.DragOver
        'Determine what type was dragged
        Dim listType As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
        Dim eleType As Type = GetType(SuboptionDependencyTerm)

        If GetSelectedObvDep() Is Nothing Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        If e.Data.GetDataPresent(listType) OrElse e.Data.GetDataPresent(eleType) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' One handler for all four grids; the sender decides which grid gets the cursor change and the
    ''' delete count.
    ''' </summary>
    Private Sub grid_KeyDown(sender As Object, e As KeyEventArgs) Handles gridNecSuboptDep.KeyDown, gridNecTerms.KeyDown, gridObvSuboptDep.KeyDown, gridObvTerms.KeyDown
        Dim castSender As C1FlexGrid = DirectCast(sender, C1FlexGrid)

        ' Holding Ctrl turns on drag mode, so the next mouse press on any grid starts a drag
        ' instead of an ordinary click.
        If e.KeyCode = Keys.ControlKey Then
            EnterDragMode(castSender)
        End If

        'For the deletion: count the rows, set up to prepare to delete each of them, and report on progress.
        If e.KeyCode = Keys.Delete Then
            ' Counts the selected rows before the deletion runs so the progress tracker and bar
            ' start with the right total; the deletion itself happens elsewhere.
            Dim count = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(castSender, True)
            ' With 4 rows selected, both the operation tracker and the progress bar are reset to a
            ' total of 4 with nothing done yet.
            _opProg.Reset(count, 0)
            ResetGeneralProgressBar(count, 0, 0, True, 0, "Deleting")
        End If

    End Sub

    ''' <summary>
    ''' Releasing Ctrl leaves drag mode on the grid that received the key.
    ''' </summary>
    Private Sub grid_KeyUp(sender As Object, e As KeyEventArgs) Handles gridNecSuboptDep.KeyUp, gridNecTerms.KeyUp, gridObvSuboptDep.KeyUp, gridObvTerms.KeyUp
        Dim castSender As C1FlexGrid = DirectCast(sender, C1FlexGrid)

        If e.KeyCode = Keys.ControlKey Then
            ExitDragMode(castSender)
        End If
    End Sub

    ''' <summary>
    ''' A press outside drag mode is left to the grid's normal selection handling.
    ''' </summary>
    Private Sub gridNecTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridNecTerms.MouseDown
        If Not _inDragMode Then
            Exit Sub
        End If

        ' The drag data is the bound items of the selected rows, offered for Copy only; the
        ' DragDrop handlers accept either a single item or a list of them.
        gridNecTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SuboptionDependencyTerm)(gridNecTerms, True),
                                DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Starts a drag of the selected necessitation dependencies, but only while Ctrl has put the
    ''' form into drag mode.
    ''' </summary>
    Private Sub gridNecSuboptDep_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridNecSuboptDep.MouseDown
        If Not _inDragMode Then
            Exit Sub
        End If

        gridNecSuboptDep.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of NecessitationModelSuboptionDependency)(gridNecSuboptDep, True),
                                DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Starts a drag of the selected obviation terms while in drag mode.
    ''' </summary>
    Private Sub gridObvTerms_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridObvTerms.MouseDown
        If Not _inDragMode Then
            Exit Sub
        End If

        gridObvTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SuboptionDependencyTerm)(gridObvTerms, True),
                                DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Starts a drag of the selected obviation dependencies while in drag mode.
    ''' </summary>
    Private Sub gridObvSuboptDep_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridObvSuboptDep.MouseDown
        If Not _inDragMode Then
            Exit Sub
        End If

        gridObvSuboptDep.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ObviationModelSuboptionDependency)(gridObvSuboptDep, True),
                                DragDropEffects.Copy)
    End Sub

    ''' <summary>
    ''' Copy reuses DropNecDep as the callback for each selected dependency, so menu copies and drag
    ''' drops add items the same way.
    ''' </summary>
    Private Sub cmsItemCopyNecDep_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyNecDep.Click
        DuplicateItems(Of NecessitationModelSuboptionDependency)(gridNecSuboptDep, AddressOf DropNecDep)
    End Sub

    ''' <summary>
    ''' Copies the selected obviation dependencies through DropObvDep.
    ''' </summary>
    Private Sub cmsItemCopyObvDep_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyObvDep.Click
        DuplicateItems(Of ObviationModelSuboptionDependency)(gridObvSuboptDep, AddressOf DropObvDep)
    End Sub

    ''' <summary>
    ''' Copies the selected obviation terms through DropObvDepTerm, which adds them to the selected
    ''' obviation dependency.
    ''' </summary>
    Private Sub cmsItemCopyObvTerm_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyObvTerm.Click
        DuplicateItems(Of SuboptionDependencyTerm)(gridObvTerms, AddressOf DropObvDepTerm)
    End Sub

    ''' <summary>
    ''' Copies the selected necessitation terms through DropNecDepTerm, which adds them to the
    ''' selected necessitation dependency.
    ''' </summary>
    Private Sub cmsItemCopyNecTerm_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemCopyNecTerm.Click
        DuplicateItems(Of SuboptionDependencyTerm)(gridNecTerms, AddressOf DropNecDepTerm)
    End Sub

    ''' <summary>
    ''' Shared by both dependency grids; only a left double click on the TargetSuboption column
    ''' opens an editor, and other columns or buttons do nothing here.
    ''' </summary>
    Private Sub gridSuboptDep_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecSuboptDep.MouseDoubleClick, gridObvSuboptDep.MouseDoubleClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'Bring up the dialog box for editing.
            Dim gridView As C1FlexGrid = DirectCast(sender, C1FlexGrid)
            ' Hit-tests the click point to find the grid cell under the mouse.
            Dim hti As HitTestInfo = gridView.HitTest(e.X, e.Y)
            ' A negative column means the click fell outside every column, so there is no column
            ' name to read.
            If hti.Column < 0 Then Exit Sub
            Dim colName As String = gridView.Cols(hti.Column).Name

            ' The column is matched by its Name rather than its index, so reordering columns does
            ' not change which one opens the editor.
            If colName = "TargetSuboption" Then
                Dim d As SuboptionDependency = GetSuboptDep(gridView, hti.Row)

                EditTargetSuboption(d)
            End If
        End If
    End Sub

End Class
