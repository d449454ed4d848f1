Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.GUI
Imports C1Common.FlexGrid
Imports Common.GUI.Util
Imports Common.Util
Imports System.ComponentModel

Imports C1.Win.C1FlexGrid
Imports Common

Partial Public Class frmEditSOSSuboptionDependencies
  Inherits TMOSOSForm

#Region " Static Definitions' "

#Region " Message Manager' "

  ''' <summary>
  ''' <see cref="LogMessageManager">Manager</see> for messages when deleting
  ''' a dependency fails.
  ''' </summary>
  Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")

  ''' <summary>
  ''' <see cref="LogMessageManager">Manager</see> for messages when adding
  ''' a dependency fails.
  ''' </summary>
  Protected Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Addition Failed")

  ''' <summary>
  ''' <see cref="LogMessageManager">Manager</see> for messages when adding
  ''' a dependency term fails.
  ''' </summary>
  Protected Shared ReadOnly MMCantAddTerm As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Term Addition Failed")

#End Region

#Region " Empty Sources' "

  ''' <summary>
  ''' Empty data source for the grid of necessitation suboption dependencies.
  ''' </summary>
  Private Shared ReadOnly EMPTY_NEC_SUBOPT_SRC As New UIDObservableKeyedBindingList(Of NecessitationSOSSuboptionDependency)

  ''' <summary>
  ''' Empty data source for the grid of obviation suboption dependencies.
  ''' </summary>
  Private Shared ReadOnly EMPTY_OBV_SUBOPT_SRC As New UIDObservableKeyedBindingList(Of ObviationSOSSuboptionDependency)

  ''' <summary>
  ''' Empty data source for either grid of dependency terms.
  ''' </summary>
  Private Shared ReadOnly EMPTY_DEP_TERM_SRC As New UIDObservableKeyedBindingList(Of SuboptionDependencyTerm)

#End Region

#Region " Grid Source Property Descriptors' "

  ''' <summary>Property descriptor for the target suboption of a
  ''' suboption dependency.</summary>
  Private Shared ReadOnly TARGET_SUBOPT_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(SuboptionDependency))("TargetSuboption")

#End Region

#Region " Property Descriptor Text' "

  ''' <summary>
  ''' Holds the string descriptions for each property of
  ''' <see cref="SOSSuboptionDependency">suboption dependency</see>
  ''' objects for use with tooltips.
  ''' </summary>
  Private Shared ReadOnly DEP_PROP_DESCS As IReadOnlyDictionary(Of String, String) =
    New Dictionary(Of String, String)(7) from { _
      {"StringID", "The name of the dependency."}, _
      {"IsSelected", "Whether or not this dependency is selected for " & _
                     "inclusion in the model."}, _
      {"TargetSuboption", "The suboption for which a dependency is being " & _
                          "defined."}, _
      {"TargetOption", "The option to which the target suboption belongs."}, _
      {"RelativeImportance", "The importance of the dependency relative to " & _
                             "all other responses."}, _
      {"Stiffness", "How strictly to enforce compliance for this " & _
                    "dependency."}, _
      {"Applicability", "Modify the time periods for which this dependency " & _
                        "must be applied."}, _
      {"Notes", "Any user supplied notes associated with the constraint."} _
    }

  ''' <summary>
  ''' Holds the string descriptions for each property of
  ''' <see cref="SuboptionDependencyTerm">'or'ed information</see>
  ''' for use with tooltips.
  ''' </summary>
  Private Shared ReadOnly TERM_PROP_DESCS As IReadOnlyDictionary(Of String, String) =
    New Dictionary(Of String, String)(2) from {
      {"StringID", "The name of the dependency term."},
      {"Notes", "Any user supplied notes associated with the dependency term."}
    }

#End Region

#Region " Relative Importance Combo String' "

  ''' <summary>
  ''' Builds the relative importance list once for the whole type. The result starts with a pipe and
  ''' holds one entry per tenth from 0 to 10, e.g. "|0|0.1|0.2|...|9.9|10".
  ''' </summary>
  Shared Sub New()
    ' The loop is inclusive at both ends, so it makes 101 entries, not 100.
    For i As Integer = 0 To 100
      ' Each value is i / 10.0, so i = 25 gives "2.5". Whole values lose the decimal, so i = 10
      ' gives "1", not "1.0". ToString uses the current culture, so the decimal separator follows
      ' the user's locale.
      REL_IMPS_COMBO_STR &= "|" & (i / 10.0).ToString()
    Next
  End Sub

#End Region

#End Region

#Region " Active Fields / Properties' "

  ''' <summary>
  ''' Whether or not the user is holding a key down
  ''' to initiate a drag and drop operation.
  ''' </summary>
  Private _inDragMode As Boolean = False

#Region " Grids' "

#End Region

#Region " Backing Fields' "

  ''' <summary>
  ''' Tells how much of the delete operation has completed.
  ''' </summary>
  Private ReadOnly _opProg As New CountProgressStore(0, 0)

#End Region

#End Region

#Region " Form Events' "

#Region " Data Modification' "

#Region " Necessitation Dependency Terms' "

  Private Sub cmsItemEditNecDepTermElems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemEditNecDepTermElems.Click

    ' This menu item and a double click on the "Elements (or'ed)" cell both lead to the same edit.
    EditSuboptDepTerms(gridNecSuboptDep, gridNecTerms)

  End Sub

#End Region

#End Region
#Region " Drag and Drop' "

#Region " Dropping' "

  ''' <summary>
  ''' Adds a drop necessitation suboption dependency to the <see cref="SystemOfSystems">model</see>.
  ''' </summary>
  Private Sub DropNecDep(ByVal dropped As NecessitationSOSSuboptionDependency, effect As DragDropEffects)

    ' If we are copying the prev choice, *clone* the choice and use *that* for
    ' subsequent checking, inclusion.
    If effect = DragDropEffects.Copy Then
      ' If copying, also generate a temp name.
      dropped = DirectCast(dropped.Clone(mySOS, False), NecessitationSOSSuboptionDependency)
      ' References are resolved on the clone before it is renamed and added. Only a copy is
      ' renamed; a dependency dropped without Copy keeps its own StringID.
      dropped.ResolveAllReferences()
      ' The new name starts from the source's name and is checked against the collection the copy
      ' is about to join.
      dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of NecessitationSOSSuboptionDependency)(dropped.StringID, 1, mySOS.NecessitationSuboptionDependencies, True, False)
    End If

    ' Finally add the dropped dependency to the model.
    mySOS.NecessitationSuboptionDependencies.Add(dropped)

    Return
  End Sub

  ''' <summary>
  ''' Adds a dropped necessitation dependency term (cloning if copying) to
  ''' the selected necessitation dependency.
  ''' </summary>
  Private Sub DropNecDepTerm(
              ByVal dropped As SuboptionDependencyTerm,
              effect As DragDropEffects
            )

    ' Find out which suboption dependency was dropped upon.
    Dim dropOn As NecessitationSOSSuboptionDependency = GetSelectedNecDep()

    ' The term DragOver handlers set DragDropEffects.None when no dependency is selected. A drop
    ' therefore cannot reach this throw, but the duplicate menu path still can.
    If dropOn Is Nothing Then
      Throw New ApplicationError("An attempt to drop " &
        dropped.GetTypeAndIDString() &
        " on the grid was made while no single dependency is selected.")
    End If

    ' Clone the term if copying.
    If effect = DragDropEffects.Copy Then
      ' If we are copying the prev choice, *clone* the choice and use *that* for
      ' subsequent checking, inclusion.

      ' If copying, also generate a temp name.
      dropped = DirectCast(dropped.Clone(dropOn, False), SuboptionDependencyTerm)
      dropped.ResolveAllReferences()
      ' Term references to suboptions are resolved against the suboptions of every technology
      ' option in this model, not only the option of the selected dependency.
      For Each opt As SOSTechnologyOption In mySOS.TechnologyOptions
        ' Nothing is passed as the second argument on every pass.
        dropped.ResolveSuboptionReferences(Of SOSTechnologySuboption)(opt.SOSSuboptions, Nothing)
      Next
      ' The temp name only has to be unique among the target dependency's own terms. Terms in
      ' other dependencies are not checked.
      dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of SuboptionDependencyTerm)(dropped.StringID, 1,
                                                dropOn.SuboptionTerms, True, False)
    End If

    ' Do not check whether all terms share the same target suboption.
    ' Do not force the SOS to be the current suboption's SOS. This would happen
    ' if the user were to load a prev, partial uncert model with two Strategies
    ' in addition to current one.
    dropOn.SuboptionTerms.Add(dropped)

  End Sub

  ''' <summary>
  ''' Adds a necessitation suboption term to the selected necessitation
  ''' dependency.
  ''' </summary>
  Private Sub DropSingleNecTerm(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    Dim droppedGenericObj As Object = e.Data.GetData(GetType(SuboptionDependencyTerm))

    ' Add the dependency term.
    DropNecDepTerm(DirectCast(droppedGenericObj, SuboptionDependencyTerm), e.AllowedEffect)

  End Sub

  ''' <summary>
  ''' Adds a list of necessitation suboption terms to the selected
  ''' necessitation dependency.
  ''' </summary>
  Private Sub DropMultipleNecTerms(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    ' For purposes of casting, Common.Collections.LinkedList(Of SuboptionDependencyTerm) has the same
    ' type as Collections.LinkedList(Of SuboptionDependencyTerm).
    Dim representingType As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    ' This runs only after the DragDrop handler has confirmed that the list format is present.
    ' Without that check GetData could return Nothing, and the For Each would fail on it.
    Dim droppedGenericObj As Common.Collections.LinkedList(Of SuboptionDependencyTerm) = DirectCast(e.Data.GetData(representingType), Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    ' Each term goes through DropNecDepTerm one at a time. The second copy is named against a
    ' collection that already holds the first, so two copies of the same term get different names.
    For Each term As SuboptionDependencyTerm In droppedGenericObj
      DropNecDepTerm(term, e.AllowedEffect)
    Next

  End Sub

  ''' <summary>
  ''' Adds one necessitation dependency taken from the drag data.
  ''' </summary>
  Private Sub DropSingleNecDep(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    Dim representingType As Type = GetType(NecessitationSOSSuboptionDependency)
    Dim droppedGenericObj As NecessitationSOSSuboptionDependency = DirectCast(e.Data.GetData(representingType), NecessitationSOSSuboptionDependency)
    ' AllowedEffect is passed, not Effect. Drags started in this form allow only Copy, so they
    ' always clone.
    DropNecDep(droppedGenericObj, e.AllowedEffect)

  End Sub

  ''' <summary>
  ''' Adds each necessitation dependency in a dragged list.
  ''' </summary>
  Private Sub DropMultipleNecDeps(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    ' For purposes of casting, Common.Collections.LinkedList(Of SuboptionDependencyTerm) has the same
    ' type as Collections.LinkedList(Of SuboptionDependencyTerm).
    Dim representingType As Type = GetType(Common.Collections.LinkedList(Of NecessitationSOSSuboptionDependency))
    Dim droppedGenericObj As Common.Collections.LinkedList(Of NecessitationSOSSuboptionDependency) = DirectCast(e.Data.GetData(representingType), Common.Collections.LinkedList(Of NecessitationSOSSuboptionDependency))
    ' Dependencies are added in list order with no rollback. If one add throws, the ones before it
    ' stay in the model.
    For Each dep As NecessitationSOSSuboptionDependency In droppedGenericObj
      DropNecDep(dep, e.AllowedEffect)
    Next

  End Sub

  ''' <summary>
  ''' Adds a drop obviation suboption dependency to the <see cref="SystemOfSystems">model</see>.
  ''' </summary>
  Private Sub DropObvDep(ByVal dropped As ObviationSOSSuboptionDependency, effect As DragDropEffects)

    ' If we are copying the prev choice, *clone* the choice and use *that* for
    ' subsequent checking, inclusion.
    If effect = DragDropEffects.Copy Then
      ' If copying, also generate a temp name.
      dropped = DirectCast(dropped.Clone(mySOS, False), ObviationSOSSuboptionDependency)
      ' References are resolved on the clone before it is renamed and added to the model.
      dropped.ResolveAllReferences()
      dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of ObviationSOSSuboptionDependency)(dropped.StringID, 1, mySOS.ObviationSuboptionDependencies, True, False)
    End If

    ' Finally add the dropped dependency to the model.
    mySOS.ObviationSuboptionDependencies.Add(dropped)

    Return
  End Sub

  ''' <summary>
  ''' Adds a dropped obviation dependency term (cloning if copying) to
  ''' the selected obviation dependency.
  ''' </summary>
  Private Sub DropObvDepTerm(
              ByVal dropped As SuboptionDependencyTerm,
              effect As DragDropEffects
            )

    ' Find out which suboption dependency was dropped upon.
    Dim dropOn As ObviationSOSSuboptionDependency = GetSelectedObvDep()

    ' The term DragOver handler refuses drops when no dependency is selected, so only the
    ' duplicate path can reach this throw.
    If dropOn Is Nothing Then
      Throw New ApplicationError("An attempt to drop " &
        dropped.GetTypeAndIDString() &
        " on the grid was made while no single dependency is selected.")
    End If

    ' Clone the term if copying.
    If effect = DragDropEffects.Copy Then
      ' If we are copying the prev choice, *clone* the choice and use *that* for
      ' subsequent checking, inclusion.

      ' If copying, also generate a temp name.
      dropped = DirectCast(dropped.Clone(dropOn, False), SuboptionDependencyTerm)
      dropped.ResolveAllReferences()
      ' Term references are resolved against the suboptions of every technology option in the
      ' model.
      For Each opt As SOSTechnologyOption In mySOS.TechnologyOptions
        dropped.ResolveSuboptionReferences(Of SOSTechnologySuboption)(opt.SOSSuboptions, Nothing)
      Next
      ' The temp name only has to be unique among the selected obviation dependency's own terms.
      dropped.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of SuboptionDependencyTerm)(dropped.StringID, 1,
                                                dropOn.SuboptionTerms, True, False)
    End If

    ' Do not check whether all terms share the same target suboption.
    ' Do not force the SOS to be the current suboption's SOS. This would happen
    ' if the user were to load a prev, partial uncert model with two Strategies
    ' in addition to current one.
    dropOn.SuboptionTerms.Add(dropped)

  End Sub

  ''' <summary>
  ''' Adds an obviation suboption term to the selected obviation
  ''' dependency.
  ''' </summary>
  Private Sub DropSingleObvTerm(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    Dim droppedGenericObj As Object = e.Data.GetData(GetType(SuboptionDependencyTerm))

    ' Add the dependency term.
    DropObvDepTerm(DirectCast(droppedGenericObj, SuboptionDependencyTerm), e.AllowedEffect)

  End Sub

  ''' <summary>
  ''' Adds a list of obviation suboption terms to the selected obviation
  ''' dependency.
  ''' </summary>
  Private Sub DropMultipleObvTerms(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    ' For purposes of casting, Common.Collections.LinkedList(Of SuboptionDependencyTerm) has the same
    ' type as Collections.LinkedList(Of SuboptionDependencyTerm).
    Dim representingType As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    Dim droppedGenericObj As Common.Collections.LinkedList(Of SuboptionDependencyTerm) = DirectCast(e.Data.GetData(representingType), Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    ' Terms are added one at a time, so each copy is named against the terms already added.
    For Each term As SuboptionDependencyTerm In droppedGenericObj
      DropObvDepTerm(term, e.AllowedEffect)
    Next

  End Sub

  ''' <summary>
  ''' Adds one obviation dependency taken from the drag data.
  ''' </summary>
  Private Sub DropSingleObvDep(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    Dim representingType As Type = GetType(ObviationSOSSuboptionDependency)
    Dim droppedGenericObj As ObviationSOSSuboptionDependency = DirectCast(e.Data.GetData(representingType), ObviationSOSSuboptionDependency)
    DropObvDep(droppedGenericObj, e.AllowedEffect)

  End Sub

  ''' <summary>
  ''' Adds each obviation dependency in a dragged list.
  ''' </summary>
  Private Sub DropMultipleObvDeps(ByVal e As DragEventArgs)
    ' Get the data for the dropped object(s).
    ' For purposes of casting, Common.Collections.LinkedList(Of SuboptionDependencyTerm) has the same
    ' type as Collections.LinkedList(Of SuboptionDependencyTerm).
    Dim representingType As Type = GetType(Common.Collections.LinkedList(Of ObviationSOSSuboptionDependency))
    Dim droppedGenericObj As Common.Collections.LinkedList(Of ObviationSOSSuboptionDependency) = DirectCast(e.Data.GetData(representingType), Common.Collections.LinkedList(Of ObviationSOSSuboptionDependency))
    ' Dependencies are added in list order with no rollback. If one add throws, the ones before it
    ' stay in the model.
    For Each dep As ObviationSOSSuboptionDependency In droppedGenericObj
      DropObvDep(dep, e.AllowedEffect)
    Next

  End Sub

  ''' <summary>
  ''' Exits drag mode and restores the grid's default cursor.
  ''' </summary>
  Private Sub ExitDragMode(forGrid As C1FlexGrid)
    ' There is one drag flag for all four grids. Leaving drag mode on any grid turns it off for
    ' all of them.
    _inDragMode = False
    forGrid.Cursor = Cursors.Default
  End Sub

#End Region

#Region " Dragging' "

#Region " Necessitation Dependency Terms' "

  ''' <summary>
  ''' Necterms dragged/copied to <see cref="gridNecTerms">?</see>
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid"/> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridNecTerms_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridNecTerms.DragDrop
    ' Get type of the potentially dragged data to compare with e.Data.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    Dim ELEM_TYPE As Type = GetType(SuboptionDependencyTerm)

    ' Check if a single value & multiple values were dropped and dispatch to
    ' the appropriate method for handling.
    If e.Data.GetDataPresent(ELEM_TYPE) Then
      ' The single-item format is tested first. If both formats are present, only the single item
      ' is dropped.
      DropSingleNecTerm(e)
    ElseIf e.Data.GetDataPresent(LINKED_ELEM_TYPE) Then
      ' If neither format is present, nothing is added, but drag mode is still exited below.
      DropMultipleNecTerms(e)
    End If
    ' Finally, exit drag mode.
    ExitDragMode(gridNecTerms)
  End Sub

#End Region
#Region " Necessitation Suboption Dependencies' "

  ''' <summary>
  ''' Necdeps dragged/copied to <see cref="gridNecSuboptDep">?</see>
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid"/> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridNecSuboptDep_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridNecSuboptDep.DragDrop
    ' Get type of the potentially dragged data to compare with e.Data.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of NecessitationSOSSuboptionDependency))
    Dim ELEM_TYPE As Type = GetType(NecessitationSOSSuboptionDependency)

    ' Check if a single value & multiple values were dropped and dispatch to
    ' the appropriate method for handling.
    If e.Data.GetDataPresent(ELEM_TYPE) Then
      DropSingleNecDep(e)
    ElseIf e.Data.GetDataPresent(LINKED_ELEM_TYPE) Then
      DropMultipleNecDeps(e)
    End If
    ' Finally, exit drag mode.
    ExitDragMode(gridNecSuboptDep)
  End Sub

#End Region

#Region " Obviation Dependency Terms' "

  ''' <summary>
  ''' Obvterms dragged/copied to <see cref="gridObvTerms">?</see>
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid"/> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridObvTerms_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridObvTerms.DragDrop
    ' Get type of the potentially dragged data to compare with e.Data.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    Dim ELEM_TYPE As Type = GetType(SuboptionDependencyTerm)

    ' Check if a single value & multiple values were dropped and dispatch to
    ' the appropriate method for handling.
    If e.Data.GetDataPresent(ELEM_TYPE) Then
      DropSingleObvTerm(e)
    ElseIf e.Data.GetDataPresent(LINKED_ELEM_TYPE) Then
      DropMultipleObvTerms(e)
    End If
    ' Finally, exit drag mode.
    ExitDragMode(gridObvTerms)
  End Sub

#End Region
#Region " Obviation Suboption Dependencies' "

  ''' <summary>
  ''' Obvdeps dragged/copied to <see cref="gridObvSuboptDep">?</see>
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid"/> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridObvSuboptDep_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles gridObvSuboptDep.DragDrop
    ' Get type of the potentially dragged data to compare with e.Data.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of ObviationSOSSuboptionDependency))
    Dim ELEM_TYPE As Type = GetType(ObviationSOSSuboptionDependency)

    ' Check if a single value & multiple values were dropped and dispatch to
    ' the appropriate method for handling.
    If e.Data.GetDataPresent(ELEM_TYPE) Then
      DropSingleObvDep(e)
    ElseIf e.Data.GetDataPresent(LINKED_ELEM_TYPE) Then
      DropMultipleObvDeps(e)
    End If
    ' Finally, exit drag mode.
    ExitDragMode(gridObvSuboptDep)
  End Sub

#End Region

#End Region


  ''' <summary>
  ''' Drag for necessitation dependencies (dragged to <see cref="gridNecSuboptDep">?</see>).
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridNecSuboptDep_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridNecSuboptDep.DragOver
    ' Disallow false drag and drops.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of NecessitationSOSSuboptionDependency))
    Dim ELEM_TYPE As Type = GetType(NecessitationSOSSuboptionDependency)

    ' Copy is offered whatever keys are held, so every accepted drop into a dependency grid is
    ' treated as a copy.
    If e.Data.GetDataPresent(LINKED_ELEM_TYPE) OrElse
       e.Data.GetDataPresent(ELEM_TYPE) Then

      ' This must match the Copy effect allowed by DoDragDrop in the MouseDown handlers, or the
      ' drop is refused.
      e.Effect = DragDropEffects.Copy

    Else

      ' Any other data format shows the no-drop cursor and never raises DragDrop.
      e.Effect = DragDropEffects.None

    End If

  End Sub

  ''' <summary>
  ''' Drag for obviation dependencies (dragged to <see cref="gridObvSuboptDep">?</see>).
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridObvSuboptDep_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridObvSuboptDep.DragOver
    ' Disallow false drag and drops.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of ObviationSOSSuboptionDependency))
    Dim ELEM_TYPE As Type = GetType(ObviationSOSSuboptionDependency)

    ' Same acceptance rule as the necessitation grid: either a single obviation dependency or a
    ' list of them.
    If e.Data.GetDataPresent(LINKED_ELEM_TYPE) OrElse
       e.Data.GetDataPresent(ELEM_TYPE) Then

      e.Effect = DragDropEffects.Copy

    Else

      e.Effect = DragDropEffects.None

    End If

  End Sub

  ''' <summary>
  ''' The necterms dragged to <see cref="gridNecTerms">?</see> may be
  ''' - multiple necterms from <see cref="gridNecTerms">?</see>
  ''' - dragged from the nec deps operators tabs. (always single)
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridNecTerms_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridNecTerms.DragOver
    ' Disallow false drag and drops.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    Dim ELEM_TYPE As Type = GetType(SuboptionDependencyTerm)

    ' If there's no selected dependency to
    ' add the term to, return.
    If GetSelectedNecDep() Is Nothing Then
      ' This refuses the drop before the data format is checked, so terms can never be dropped
      ' without a target dependency.
      e.Effect = DragDropEffects.None
      Return
    End If

    If e.Data.GetDataPresent(LINKED_ELEM_TYPE) OrElse
       e.Data.GetDataPresent(ELEM_TYPE) Then

      ' Terms are accepted whether they come as a single item or as a list.
      e.Effect = DragDropEffects.Copy

    Else

      e.Effect = DragDropEffects.None

    End If

  End Sub

  ''' <summary>
  ''' The obvterms dragged to <see cref="gridObvTerms">?</see> may be
  ''' - multiple obvterms from <see cref="gridObvTerms">?</see>
  ''' - dragged from the nec deps operators tabs. (always single)
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="DragEventArgs"/> for the specified event.</param>
  Private Sub gridObvTerms_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles gridObvTerms.DragOver
    ' Disallow false drag and drops.
    Dim LINKED_ELEM_TYPE As Type = GetType(Common.Collections.LinkedList(Of SuboptionDependencyTerm))
    Dim ELEM_TYPE As Type = GetType(SuboptionDependencyTerm)

    ' If there's no selected dependency to
    ' add the term to, return.
    If GetSelectedObvDep() Is Nothing Then
      ' Obviation terms also need a selected obviation dependency before any drop is offered.
      e.Effect = DragDropEffects.None
      Return
    End If

    If e.Data.GetDataPresent(LINKED_ELEM_TYPE) OrElse
       e.Data.GetDataPresent(ELEM_TYPE) Then

      e.Effect = DragDropEffects.Copy

    Else

      e.Effect = DragDropEffects.None

    End If

  End Sub

  ''' <summary>
  ''' Handles that the user is entering drag mode to move rows or
  ''' selecting multiple opvs from across multiple rows.
  ''' </summary>
  ''' <param name="sender">The sender of the event.</param>
  ''' <param name="e">The forwarded event parameters.</param>
  Private Sub grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
          Handles gridNecTerms.KeyDown, gridNecSuboptDep.KeyDown,
                  gridObvTerms.KeyDown, gridObvSuboptDep.KeyDown
    ' Only the four grids are wired to this handler, so the cast always holds.
    Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)

    ' Enter drag mode when the control key goes down.
    If e.KeyCode = Keys.ControlKey Then
      ' Holding Control arms the drag, and releasing it in grid_KeyUp disarms it.
      EnterDragMode(grid)
    End If
    ' Get total # of rows, set total iterations for grid progress bar.
    If (e.KeyCode = Keys.Delete) Then
      ' Get the total number of deleted rows, sans the fixed first row.
      Dim totalRowCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(grid, True)
      ' The store and the progress bar are both sized to the same selected-row count, so progress
      ' reported through _opProg lines up with the bar.
      _opProg.Reset(totalRowCount, 0)
      ResetGeneralProgressBar(totalRowCount, 0, 0, True, 0, "Deleting")
    End If
  End Sub

  ''' <summary>
  ''' Handles that the user is exiting drag mode to move rows or
  ''' selecting multiple opvs from across multiple rows.
  ''' </summary>
  ''' <param name="sender">The sender of the event.</param>
  ''' <param name="e">The forwarded event parameters.</param>
  Private Sub grid_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) _
          Handles gridNecTerms.KeyUp, gridNecSuboptDep.KeyUp,
                  gridObvTerms.KeyUp, gridObvSuboptDep.KeyUp
    ' Only the Control key matters here; other key releases leave drag mode unchanged.
    Dim grid As C1FlexGrid = DirectCast(sender, C1FlexGrid)

    ' Exit drag mode if the control key went up.
    If e.KeyCode = Keys.ControlKey Then ExitDragMode(grid)
  End Sub

  ''' <summary>
  ''' The necterms dragged from gridNecTerms may be
  ''' - multiple necterms from gridNecTerms
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="MouseEventArgs"/> for the specified event.</param>
  Private Sub gridNecTerms_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecTerms.MouseDown
    ' Only process the drag-n-drop if in drag mode.
    If Not _inDragMode Then Return

    ' Just drag... drop handler method will figure how many were selected to drop.
    gridNecTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SuboptionDependencyTerm)(gridNecTerms, True), DragDropEffects.Copy)
  End Sub

  ''' <summary>
  ''' The necdeps dragged from <see cref="gridNecSuboptDep">?</see> may be
  ''' - multiple necdeps from <see cref="gridNecSuboptDep">?</see>
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="MouseEventArgs"/> for the specified event.</param>
  Private Sub gridNecSuboptDep_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecSuboptDep.MouseDown
    ' Only process the drag-n-drop if in drag mode.
    If Not _inDragMode Then Return

    ' Just drag... drop handler method will figure how many were selected to drop.
    gridNecSuboptDep.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of NecessitationSOSSuboptionDependency)(gridNecSuboptDep, True), DragDropEffects.Copy)
  End Sub

  ''' <summary>
  ''' The obvterms dragged from gridObvTerms may be
  ''' - multiple obvterms from gridObvTerms
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="MouseEventArgs"/> for the specified event.</param>
  Private Sub gridObvTerms_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridObvTerms.MouseDown
    ' Only process the drag-n-drop if in drag mode.
    If Not _inDragMode Then Return

    ' Just drag... drop handler method will figure how many were selected to drop.
    gridObvTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SuboptionDependencyTerm)(gridObvTerms, True), DragDropEffects.Copy)
  End Sub

  ''' <summary>
  ''' The obvdeps dragged from <see cref="gridObvSuboptDep">?</see> may be
  ''' - multiple obvdeps from <see cref="gridObvSuboptDep">?</see>
  ''' </summary>
  ''' <param name="sender">The <see cref="C1.Win.C1FlexGrid">grid</see> raising the event.</param>
  ''' <param name="e">The <see cref="MouseEventArgs"/> for the specified event.</param>
  Private Sub gridObvSuboptDep_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridObvSuboptDep.MouseDown
    ' Only process the drag-n-drop if in drag mode.
    If Not _inDragMode Then Return

    ' Just drag... drop handler method will figure how many were selected to drop.
    gridObvSuboptDep.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ObviationSOSSuboptionDependency)(gridObvSuboptDep, True), DragDropEffects.Copy)
  End Sub

  ''' <summary>
  ''' Puts the grid into drag mode with a hand cursor and sets a flag
  ''' indicating to the form that things dropped on the <paramref name="grid">grid</paramref> should
  ''' be copied or cloned when added to the model.
  ''' </summary>
  Private Sub EnterDragMode(grid As C1FlexGrid)
    ' While this flag is set, the next MouseDown on any grid starts a drag of that grid's selected
    ' rows instead of a normal click.
    _inDragMode = True
    grid.Cursor = Cursors.Hand
  End Sub

#End Region
#Region " Copied/Pasted Method Events' "

#Region " Necessitation Dependencies' "

  Private Sub cmsItemCopyNecDep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyNecDep.Click
    ' Duplicating reuses the drop routine as its add step, so duplicates follow the same cloning
    ' and naming rules as dropped items.
    DuplicateItems(Of NecessitationSOSSuboptionDependency)(gridNecSuboptDep, AddressOf DropNecDep)
  End Sub

  Private Sub cmsItemCopyObvDep_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyObvDep.Click
    DuplicateItems(Of ObviationSOSSuboptionDependency)(gridObvSuboptDep, AddressOf DropObvDep)
  End Sub

#End Region
#Region " Obviation Dependencies' "

  Private Sub cmsItemCopyObvTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyObvTerm.Click
    ' Terms are duplicated into whichever obviation dependency is selected when each one is added.
    DuplicateItems(Of SuboptionDependencyTerm)(gridObvTerms, AddressOf DropObvDepTerm)
  End Sub

#End Region
#Region " Necessitation Dependency Terms' "

  Private Sub cmsItemCopyNecTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyNecTerm.Click
    ' Terms are duplicated into whichever necessitation dependency is selected when each one is
    ' added.
    DuplicateItems(Of SuboptionDependencyTerm)(gridNecTerms, AddressOf DropNecDepTerm)
  End Sub

#End Region

#End Region
#Region " Grid Cell Double Click Events' "

  ''' <summary>
  ''' Delegates to <see cref="EditTargetSuboption"/> when the target
  ''' suboption cell is clicked on a suboption dependency grid.
  ''' </summary>
  Private Sub gridSuboptDep_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecSuboptDep.MouseDoubleClick, gridObvSuboptDep.MouseDoubleClick
    ' Right and middle double clicks do nothing.
    If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return

    Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
    ' The hit row is passed as a grid row, fixed rows included, to GetSuboptDep.
    Dim ht As C1.Win.C1FlexGrid.HitTestInfo = grid.HitTest(e.X, e.Y)
    ' This column is matched by Name, which is the bound property name. The term grids below match
    ' by Caption instead.
    If ht.Column >= 0 AndAlso grid.Cols(ht.Column).Name = "TargetSuboption" Then
      EditTargetSuboption(GetSuboptDep(grid, ht.Row))
    End If
  End Sub

  ''' <summary>
  ''' Delegates to <see cref="EditSuboptDepTerms"/> when the 'or'ed ops
  ''' cell is clicked on a necessitation suboption dependency term grid.
  ''' </summary>
  Private Sub gridNecDepTerm_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecTerms.MouseDoubleClick
    If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return

    Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridNecTerms.HitTest(e.X, e.Y)
    ' The caption must match exactly. Renaming the column caption turns off this double click.
    If ht.Column >= 0 AndAlso gridNecTerms.Cols(ht.Column).Caption = "Elements (or'ed)" Then
      EditSuboptDepTerms(gridNecSuboptDep, gridNecTerms)
    End If
  End Sub

  ''' <summary>
  ''' Delegates to <see cref="EditSuboptDepTerms"/> when the 'or'ed ops
  ''' cell is clicked on a obviation suboption dependency term grid.
  ''' </summary>
  Private Sub gridObvDepTerm_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridObvTerms.MouseDoubleClick
    If e.Button <> System.Windows.Forms.MouseButtons.Left Then Return

    Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridObvTerms.HitTest(e.X, e.Y)
    ' Same exact caption match as the necessitation term grid.
    If ht.Column >= 0 AndAlso gridObvTerms.Cols(ht.Column).Caption = "Elements (or'ed)" Then
      EditSuboptDepTerms(gridObvSuboptDep, gridObvTerms)
    End If
  End Sub

#End Region
#Region " Copy to Excels' "

#Region " Necessitation Dependency' "

  Private Sub cmsItemNecDepCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepCopyWithHead.Click
    ' Copies the grid with all header rows and columns, so it pastes into a spreadsheet with its
    ' labels.
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridNecSuboptDep, ClipboardCopyModeEnum.DataAndAllHeaders)
  End Sub

  Private Sub cmsItemNecDepCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepCopyWithoutHead.Click
    ' Copies cell values only, with no header rows or columns.
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridNecSuboptDep, ClipboardCopyModeEnum.DataOnly)
  End Sub

#End Region
#Region " Necessitation Dependency Terms' "

  Private Sub cmsItemNecDepTermCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepTermCopyWithHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridNecTerms, ClipboardCopyModeEnum.DataAndAllHeaders)
  End Sub

  Private Sub cmsItemNecDepTermCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepTermCopyWithoutHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridNecTerms, ClipboardCopyModeEnum.DataOnly)
  End Sub

#End Region
#Region " Obviation Dependency' "

  Private Sub cmsItemObvDepCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepCopyWithHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridObvSuboptDep, ClipboardCopyModeEnum.DataAndAllHeaders)
  End Sub

  Private Sub cmsItemObvDepCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepCopyWithoutHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridObvSuboptDep, ClipboardCopyModeEnum.DataOnly)
  End Sub

#End Region
#Region " Obviation Dependency Terms' "

  Private Sub cmsItemObvDepTermCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepTermCopyWithHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridObvTerms, ClipboardCopyModeEnum.DataAndAllHeaders)
  End Sub

  Private Sub cmsItemObvDepTermCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepTermCopyWithoutHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(gridObvTerms, ClipboardCopyModeEnum.DataOnly)
  End Sub

#End Region

#End Region
#Region " Show All Messages' "

#Region " Necessitation Dependency' "

  ''' <summary>
  ''' Runs the data tester on demand for the selected dependency only, and shows every message it
  ''' reports.
  ''' </summary>
  Private Sub cmsItemNecDepShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepShowAllMsgs.Click
    ' Try to get the choice to be tested, exit if not.
    Dim necDep As NecessitationSOSSuboptionDependency = GetSelectedNecDep()
    ' With no single selection, this returns silently and no message window opens.
    If necDep Is Nothing Then Return

    ' Update message header for field being "explained".
    MMShowAllMessages.HeaderText = "The following are all reported messages of " & necDep.GetTypeAndIDString()

    ' Display the results to the user.
    MMShowAllMessages.Show(MySOSDataTester.Test(necDep))
  End Sub

#End Region
#Region " Necessitation Dependency Terms' "

  Private Sub cmsItemNecTermShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecTermShowAllMsgs.Click
    ' Try to get the choice to be tested, exit if not.
    Dim necDepTerm As SuboptionDependencyTerm = GetSelectedNecDepTerm()
    ' With no single term selected, no messages are shown.
    If necDepTerm Is Nothing Then Return

    ' Update message header for field being "explained".
    MMShowAllMessages.HeaderText = "The following are all reported messages of " & necDepTerm.GetTypeAndIDString()

    ' Display the results to the user.
    MMShowAllMessages.Show(MySOSDataTester.Test(necDepTerm))
  End Sub

#End Region
#Region " Obviation Dependency' "

  Private Sub cmsItemObvDepShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepShowAllMsgs.Click
    ' Try to get the choice to be tested, exit if not.
    Dim obvDep As ObviationSOSSuboptionDependency = GetSelectedObvDep()
    If obvDep Is Nothing Then Return

    ' Update message header for field being "explained".
    MMShowAllMessages.HeaderText = "The following are all reported messages of " & obvDep.GetTypeAndIDString()

    ' Display the results to the user.
    MMShowAllMessages.Show(MySOSDataTester.Test(obvDep))
  End Sub

#End Region
#Region " Obviation Dependency Terms' "

  Private Sub cmsItemObvTermShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvTermShowAllMsgs.Click
    ' Try to get the choice to be tested, exit if not.
    Dim obvDepTerm As SuboptionDependencyTerm = GetSelectedObvDepTerm()
    If obvDepTerm Is Nothing Then Return

    ' Update message header for field being "explained".
    MMShowAllMessages.HeaderText = "The following are all reported messages of " & obvDepTerm.GetTypeAndIDString()

    ' Display the results to the user.
    MMShowAllMessages.Show(MySOSDataTester.Test(obvDepTerm))
  End Sub

#End Region

#End Region

  ''' <summary>
  ''' e.Row and e.Position are grid row numbers that include the fixed header rows. Subtracting
  ''' Rows.Fixed turns them into list indexes. With one fixed row, dragging grid row 3 to position 1
  ''' moves list item 2 to index 0.
  ''' </summary>
  Private Sub gridNecSuboptDep_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridNecSuboptDep.BeforeDragRow
    'solving C1Grid bug: first need to cancel the drag event.
    e.Cancel = True

    'then perform the grid row move:
    Dim curIndex As Integer = (e.Row - gridNecSuboptDep.Rows.Fixed)
    ' The grid's own move is cancelled, so the model list is the only thing that reorders. Grid
    ' row order and list order stay the same.
    Dim newIndex As Integer = (e.Position - gridNecSuboptDep.Rows.Fixed)
    mySOS.NecessitationSuboptionDependencies.Move(curIndex, newIndex)
  End Sub

  ''' <summary>
  ''' Terms are reordered inside the dependency that is currently selected, not in a list owned by
  ''' the grid.
  ''' </summary>
  Private Sub gridNecTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridNecTerms.BeforeDragRow
    'solving C1Grid bug: first need to cancel the drag event.
    e.Cancel = True

    'then perform the grid row move:
    Dim nec As NecessitationSOSSuboptionDependency = GetSelectedNecDep()

    ' If no single dependency is selected, the drag is still cancelled and nothing moves.
    If (Not nec Is Nothing) Then
      Dim curIndex As Integer = (e.Row - gridNecTerms.Rows.Fixed)
      Dim newIndex As Integer = (e.Position - gridNecTerms.Rows.Fixed)
      nec.SuboptionTerms.Move(curIndex, newIndex)
    End If
  End Sub

  Private Sub gridObvSuboptDep_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridObvSuboptDep.BeforeDragRow
    'solving C1Grid bug: first need to cancel the drag event.
    e.Cancel = True

    'then perform the grid row move:
    Dim curIndex As Integer = (e.Row - gridObvSuboptDep.Rows.Fixed)
    Dim newIndex As Integer = (e.Position - gridObvSuboptDep.Rows.Fixed)
    mySOS.ObviationSuboptionDependencies.Move(curIndex, newIndex)
  End Sub

  Private Sub gridObvTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridObvTerms.BeforeDragRow
    'solving C1Grid bug: first need to cancel the drag event.
    e.Cancel = True

    'then perform the grid row move:
    Dim obv As ObviationSOSSuboptionDependency = GetSelectedObvDep()

    If (Not obv Is Nothing) Then
      Dim curIndex As Integer = (e.Row - gridObvTerms.Rows.Fixed)
      Dim newIndex As Integer = (e.Position - gridObvTerms.Rows.Fixed)
      obv.SuboptionTerms.Move(curIndex, newIndex)
    End If
  End Sub

#End Region

#Region " Constructors' "

  ''' <summary>
  ''' This constructor passes no model to the base and only builds the controls.
  ''' </summary>
  Protected Sub New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' The base constructor receives the model, parent and utilities before InitializeComponent runs.
  ''' Base state is set before the controls are created and the WithEvents handlers are attached.
  ''' </summary>
  Public Sub New(ByVal model As SystemOfSystems, ByVal parent As Form, ByVal utils As TMOForm.Utilities)
    MyBase.New(model, parent, utils)
    InitializeComponent()
  End Sub

#End Region

End Class
