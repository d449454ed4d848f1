Imports Common.Entities
Imports Common.Undoing
Imports Northwoods.Go

''' <summary>
''' The context menu of the diagram nodes and the parameter studies started from it.
''' </summary>
Partial Public MustInherit Class MDTGoNode

#Region "Context Menu"

    ''' <summary>
    ''' The call order fixes the menu order; separators come only through NeedSeparator. Each
    ''' loader returns how many entries it added.
    ''' </summary>
    Public Overrides Function GetContextMenu(view As GoView) As GoContextMenu
        Dim cm As New GoContextMenu(view)
        LoadParameterStudyContextMenuEntries(cm)
        LoadDeleteItemContextMenuEntries(cm)
        LoadDisconnectableMenuEntries(cm)
        LoadUnmakeComplexOptionContextMenuEntries(cm)
        LoadMakeComplexOptionContextMenuEntries(cm)
        LoadScrollContextMenuEntries(cm)
        LoadLayoutContextMenuEntries(cm)
        LoadDisplayPropertiesContextMenuEntries(cm)
        Return cm
    End Function

    Private Shared Function EndsInSeparator(cmi As Menu) As Boolean
        If cmi.MenuItems.Count < 1 Then Return False
        Return cmi.MenuItems(cmi.MenuItems.Count - 1).Text = "-"
    End Function

    ''' <summary>
    ''' True only when the menu already has entries and the last one is not "-", so a separator
    ''' is never first and never doubled.
    ''' </summary>
    Public Shared Function NeedSeparator(cmi As Menu) As Boolean
        Return cmi.MenuItems.Count > 0 AndAlso Not EndsInSeparator(cmi)
    End Function

    ''' <summary>
    ''' Outside a complex option a single entry studies the entity; inside one, two sub-items
    ''' study the entity as an element of the option or the option itself.
    ''' </summary>
    Public Overridable Function LoadParameterStudyContextMenuEntries(into As GoContextMenu) As Integer
        If IsReadOnly Then Return 0
        Dim ent As IEntity = GetEntity()
        Dim gmc As IGridComponent = TryCast(ent, IGridComponent)
        If gmc Is Nothing Then Return 0
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        Dim item As MenuItem
        If Not gmc.IsInComplexOption Then
            item = New MenuItem("Perform Parameter Study", AddressOf PerformParameterStudy)
        Else
            item = New MenuItem("Perform Parameter Study")
            item.MenuItems.Add(New MenuItem(Common.Util.UtilFuncs.EachWordUpper(ent.TypeName), AddressOf PerformParameterStudy))
            item.MenuItems.Add(New MenuItem("Complex Design Option", AddressOf PerformParameterStudy))
        End If
        into.MenuItems.Add(item)
        Return 1
    End Function

    ''' <summary>
    ''' Inside a complex option the entry deletes the whole option instead of the entity.
    ''' </summary>
    Public Overridable Function LoadDeleteItemContextMenuEntries(into As GoContextMenu) As Integer
        If IsReadOnly Then Return 0
        Dim ent As IEntity = GetEntity()
        If ent Is Nothing Then Return 0
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        If EntityIsInComplexOption Then
            into.MenuItems.Add(New MenuItem("Delete Complex Option", AddressOf DeleteComplexOption))
        Else
            into.MenuItems.Add(New MenuItem("Delete " & Common.Util.UtilFuncs.EachWordUpper(ent.TypeName), AddressOf DeleteEntityClicked))
        End If
        Return 1
    End Function

    ''' <summary>
    ''' A bus asset that cannot be cut off from its bus by an open switch is offered a switch on
    ''' each of its paths.
    ''' </summary>
    Public Overridable Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
        If IsReadOnly Then Return 0
        Dim busEnt As IBusEntity = TryCast(GetEntity(), IBusEntity)
        If busEnt Is Nothing OrElse busEnt.Bus Is Nothing OrElse MDT.UtilFuncs.IsDisconnectable(busEnt) Then Return 0
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        into.MenuItems.Add(New MenuItem("Make Disconnectable", AddressOf MakeDisconnectable))
        Return 1
    End Function

    Public Overridable Function LoadMakeComplexOptionContextMenuEntries(into As GoContextMenu) As Integer
        If IsReadOnly OrElse MDTView Is Nothing Then Return 0
        If MDTView.Selection.Count < 2 OrElse MDTView.SelectionContainsComplexElements Then Return 0
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        into.MenuItems.Add(New MenuItem("Make Complex Option", AddressOf MakeComplexOption))
        Return 1
    End Function

    Public Overridable Function LoadUnmakeComplexOptionContextMenuEntries(into As GoContextMenu) As Integer
        If IsReadOnly OrElse Not EntityIsInComplexOption Then Return 0
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        into.MenuItems.Add(New MenuItem("Unmake Complex Option", AddressOf UnmakeComplexOption))
        Return 1
    End Function

    Public Overridable Function LoadScrollContextMenuEntries(into As GoContextMenu) As Integer
        If MDTView Is Nothing OrElse MDTView.Selection.Count < 2 Then Return 0
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        into.MenuItems.Add(New MenuItem("Zoom Selection", Sub(s, e) MDTView.ScrollSelectionIntoView()))
        Return 1
    End Function

    Public Overridable Function LoadLayoutContextMenuEntries(into As GoContextMenu) As Integer
        If IsReadOnly OrElse MDTView Is Nothing OrElse MDTView.Selection.Count < 2 Then Return 0
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        Dim layout As New MenuItem("Layout Selection")
        into.MenuItems.Add(layout)
        layout.MenuItems.Add(New MenuItem("Tree", Sub(s, e) MDTView.LayoutSelectionTree(True)))
        layout.MenuItems.Add(New MenuItem("Force Directed", Sub(s, e) MDTView.LayoutSelectionForceDirected(True)))
        layout.MenuItems.Add(New MenuItem("Layered Digraph", Sub(s, e) MDTView.LayoutSelectionLayeredDigraph(True)))
        Return 1
    End Function

    Public Overridable Function LoadDisplayPropertiesContextMenuEntries(into As GoContextMenu) As Integer
        If NeedSeparator(into) Then into.MenuItems.Add("-")
        into.MenuItems.Add(New MenuItem("Properties", Sub(s, e) MDTView?.DisplayProperties(Me)))
        Return 1
    End Function

#End Region

#Region "Context Menu Handlers"

    Private Sub DeleteEntityClicked(sender As Object, args As EventArgs)
        Dim ent As IEntity = GetEntity()
        DeleteEntity(New UndoPack("Delete " & If(ent Is Nothing, EntityType, ent.GetTypeAndIDString()) & " from the diagram."))
    End Sub

    Private Sub DeleteComplexOption(sender As Object, args As EventArgs)
        Dim mgOpt As MicrogridDesignOption = TryCast(EntityComplexOption, MicrogridDesignOption)
        If mgOpt IsNot Nothing Then mgOpt.Microgrid.DesignOptions.Remove(mgOpt)
    End Sub

    Private Sub UnmakeComplexOption(sender As Object, args As EventArgs)
        Dim co As IComplexOption = EntityComplexOption
        If co IsNot Nothing Then co.Unmake(Nothing)
    End Sub

    Private Sub MakeComplexOption(sender As Object, args As EventArgs)
        MDTView?.MakeComplexOptionFromSelection()
    End Sub

    Private Sub MakeDisconnectable(sender As Object, args As EventArgs)
        Dim busEnt As IBusEntity = TryCast(GetEntity(), IBusEntity)
        If busEnt IsNot Nothing Then MDT.UtilFuncs.MakeDisconnectable(busEnt)
    End Sub

#End Region

#Region "Parameter Studies"

    ''' <summary>
    ''' The study type follows the menu item: the top-level item studies the entity, and of the
    ''' two sub-items of an entity in a complex option, "Complex Design Option" studies the option
    ''' and the other the entity as an element of it.
    ''' </summary>
    Protected Overridable Sub PerformParameterStudy(sender As Object, args As EventArgs)
        Dim item As MenuItem = TryCast(sender, MenuItem)
        If item Is Nothing Then Exit Sub
        Dim type As PARAM_STUDY_TYPE = PARAM_STUDY_TYPE.SIMPLE_DESIGN_ELEMENT
        If TypeOf item.Parent Is MenuItem Then
            type = If(item.Text = "Complex Design Option", PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION, PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION_ELEMENT)
        End If
        Dim editUtils As SubformUtilities = UtilFuncs.GetParentSubformUtilites(MDTView)
        ' The study gets a fresh undo stack and shares only the solver runner with the editing
        ' session, so nothing done in the study lands on the diagram's undo history.
        Dim studyUtils As New SubformUtilities(New UndoStack(), Nothing, Nothing, If(editUtils Is Nothing, Nothing, editUtils.SolverRunner))
        Using frm As Form = GetParameterStudySelectionControl(studyUtils, type)
            If frm Is Nothing Then Exit Sub
            frm.AutoSize = False
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>The parameter study form of the node's entity; Nothing when it has none.</summary>
    Protected Overridable Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        Dim ent As IEntity = GetEntity()
        If ent Is Nothing Then Return Nothing
        Return GetParameterStudySelectionControlForEntity(ent, EntityType, sfUtils, type)
    End Function

    Protected Function GetParameterStudySelectionControlForEntity(ent As IEntity, entType As String, sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        Return GetParameterStudySelectionControlForEntity(ent, MDTView, ent, entType, New ParameterStudyConfig(), sfUtils, type)
    End Function

    Protected Function GetParameterStudySelectionControlForBusEntity(ent As IEntity, entType As String, sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        Return GetParameterStudySelectionControlForEntity(ent, MDTView, ent, entType, New ParameterStudyConfig(), sfUtils, type)
    End Function

    ''' <summary>
    ''' Builds the parameter study form for an entity shown on a diagram view. The study starts
    ''' from the realizations the diagram currently shows for the microgrid's design options; a
    ''' study of the complex design option varies the option the entity belongs to.
    ''' </summary>
    Public Shared Function GetParameterStudySelectionControlForEntity(ent As IEntity, view As MDTGoView, node As Object, entType As String,
                                                                      psc As ParameterStudyConfig, sfUtils As SubformUtilities,
                                                                      type As PARAM_STUDY_TYPE) As Form
        If ent Is Nothing Then Return Nothing
        Dim diag As ucDiagram = If(view Is Nothing, Nothing, view.FindUCDiagram())
        Dim mgEnt As IMicrogridEntity = TryCast(ent, IMicrogridEntity)
        If diag IsNot Nothing AndAlso mgEnt IsNot Nothing AndAlso mgEnt.Microgrid IsNot Nothing Then
            For Each mdo As MicrogridDesignOption In mgEnt.Microgrid.DesignOptions
                psc.SelectedRealizations(mdo) = diag.ucDesOptSelector.GetCurrentRealization(mdo)
            Next
        End If

        Dim studied As Object = node
        Dim title As String = "Parameter Study for " & Common.Util.UtilFuncs.EachWordUpper(entType) & " " & ent.StringID
        Select Case type
            Case PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION
                Dim co As IComplexOption = TryCast(ent, IGridComponent)?.ComplexOption
                If co Is Nothing Then Return Nothing
                studied = co
                title = "Parameter Study for Complex Design Option " & co.StringID
        End Select
        Dim frm As New frmParameterStudy(studied, psc, sfUtils, type = PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION_ELEMENT)
        frm.Text = title
        Return frm
    End Function

#End Region

End Class
