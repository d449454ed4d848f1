Imports System.Drawing.Drawing2D
Imports Common.Events
Imports Common.Identified
Imports Northwoods.Go

Partial Public Class ucDiagram

#Region "Necessitation Dependencies"

    ''' <summary>
    ''' Dependencies are not drawn; their own value changes reach the diagram, like those of the
    ''' node groups, through the affiliated value events with this control as listener.
    ''' </summary>
    Private Sub AddAllDependencyHandlers(mg As Microgrid)
        ' With no microgrid loaded there is nothing to hook, so the call does nothing.
        If mg Is Nothing Then Exit Sub
        For Each dep As MicrogridNecessitationDependency In mg.NecessitationDependencies
            UtilFuncs.AddAllAffiliatedValueEvents(Of ucDiagram, MicrogridNecessitationDependency)(dep, Me)
        Next
    End Sub

    ''' <summary>
    ''' Must use the same type arguments and listener as AddAllDependencyHandlers so that the
    ''' handlers attached there are the ones detached here.
    ''' </summary>
    Private Sub RemoveAllDependencyHandlers(mg As Microgrid)
        If mg Is Nothing Then Exit Sub
        For Each dep As MicrogridNecessitationDependency In mg.NecessitationDependencies
            UtilFuncs.RemoveAllAffiliatedValueEvents(Of ucDiagram, MicrogridNecessitationDependency)(dep, Me)
        Next
    End Sub

    ''' <summary>
    ''' The change is recorded for undo before the new dependency is hooked, so later value changes
    ''' on it reach this control.
    ''' </summary>
    Private Sub myMicrogrid_AddedNecessitationDependency(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridNecessitationDependency)) _
        Handles myMicrogrid.AddedNecessitationDependency
        PushUndo(args)
        UtilFuncs.AddAllAffiliatedValueEvents(Of ucDiagram, MicrogridNecessitationDependency)(args.Item, Me)
    End Sub

    ''' <summary>
    ''' The removal is recorded for undo first, then the dependency is unhooked so it no longer
    ''' sends value events to this control.
    ''' </summary>
    Private Sub myMicrogrid_RemovedNecessitationDependency(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridNecessitationDependency)) _
        Handles myMicrogrid.RemovedNecessitationDependency
        PushUndo(args)
        UtilFuncs.RemoveAllAffiliatedValueEvents(Of ucDiagram, MicrogridNecessitationDependency)(args.Item, Me)
    End Sub

    ''' <summary>
    ''' Site dependencies are only recorded for undo. No value events are attached to them here, so
    ''' the matching removal handler has nothing to unhook.
    ''' </summary>
    Private Sub mySite_AddedNecessitationDependency(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency)) _
        Handles mySite.AddedNecessitationDependency
        PushUndo(args)
    End Sub

    Private Sub mySite_RemovedNecessitationDependency(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency)) _
        Handles mySite.RemovedNecessitationDependency
        PushUndo(args)
    End Sub

#End Region

#Region "Highlight All Lines"

    ''' <summary>
    ''' Hovering previews the highlight only while the button is unchecked. When it is checked, the
    ''' lines stay highlighted.
    ''' </summary>
    Private Sub tsbHighlightLines_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightLines.MouseEnter
        If Not tsbHighlightLines.Checked Then Me.HighlightAllLines(Color.Yellow)
    End Sub

    ''' <summary>
    ''' Leaving clears the preview only when unchecked, so a checked button keeps its highlight
    ''' after the pointer leaves.
    ''' </summary>
    Private Sub tsbHighlightLines_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightLines.MouseLeave
        If Not tsbHighlightLines.Checked Then Me.HighlightAllLines(Color.Empty)
    End Sub

    ''' <summary>
    ''' Checking keeps the yellow highlight, and unchecking clears it with Color.Empty, whatever the
    ''' pointer is doing.
    ''' </summary>
    Private Sub tsbHighlightLines_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightLines.CheckedChanged
        Me.HighlightAllLines(If(tsbHighlightLines.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' The two selectors pick the lines of the microgrid and of a realization, so the same
    ''' highlight reaches both.
    ''' </summary>
    Private Sub HighlightAllLines(withColor As Color)
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.Lines,
                                       Function(real) real.Lines,
                                       "Lines")
    End Sub

#End Region

#Region "Variable Selection and Summary Panels"

    ''' <summary>
    ''' A block's value is the entity or design option it lists; a design option lights up the
    ''' elements of its current realization.
    ''' </summary>
    Private Sub ucVar_VariableBlockEntered(sender As Object, args As SingleValueEventArgs(Of Object)) _
        Handles ucVarSel.VariableBlockEntered, ucVarSummary.VariableBlockEntered
        ' Values that are not uniquely identified are ignored, so blocks without a diagram element
        ' do nothing.
        Dim item As IUniquelyIdentified = TryCast(args.Value, IUniquelyIdentified)
        If item IsNot Nothing Then HighlightDiagramElement(item, Color.Yellow, DashStyle.Solid)
    End Sub

    Private Sub ucVar_VariableBlockExited(sender As Object, args As SingleValueEventArgs(Of Object)) _
        Handles ucVarSel.VariableBlockExited, ucVarSummary.VariableBlockExited
        Dim item As IUniquelyIdentified = TryCast(args.Value, IUniquelyIdentified)
        ' Color.Empty undoes the yellow highlight set on entry, with the same dash style.
        If item IsNot Nothing Then HighlightDiagramElement(item, Color.Empty, DashStyle.Solid)
    End Sub

    ''' <summary>
    ''' Scrolls the diagram to the block's entity, or to the current realization of its design option.
    ''' </summary>
    Private Sub ucVar_VariableBlockDoubleClicked(sender As Object, args As SingleValueEventArgs(Of Object)) _
        Handles ucVarSel.VariableBlockDoubleClicked, ucVarSummary.VariableBlockDoubleClicked
        Dim theGoObjects As IEnumerable(Of GoObject)
        ' A design option is tested before the general identified case. It resolves to the objects
        ' of its current realization in ucDesOptSelector rather than to a search by its own
        ' identity.
        Dim dopt As IComplexOption = TryCast(args.Value, IComplexOption)
        If dopt IsNot Nothing Then
            theGoObjects = GetGoObjects(ucDesOptSelector.GetCurrentRealization(dopt))
        Else
            Dim item As IUniquelyIdentified = TryCast(args.Value, IUniquelyIdentified)
            ' Any other value ends the handler without scrolling.
            If item Is Nothing Then Return
            theGoObjects = FindGoObjects({item})
        End If
        ' Scrolling is skipped when nothing was found, so ComputeBounds is only given a non-empty
        ' set.
        If theGoObjects.Any() Then
            ' The view scrolls to the combined bounds of all found objects, padded by DEF_PAD, at
            ' medium speed.
            ScrollRectIntoView(UtilFuncs.ComputeBounds(theGoObjects), DEF_PAD, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
        End If
    End Sub

#End Region

End Class
