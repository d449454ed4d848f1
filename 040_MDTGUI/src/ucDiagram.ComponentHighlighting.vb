' Handles the component buttons on the diagram's tool strip and a few diagram-level link
' operations. For each component kind, hovering over an unchecked button previews a yellow
' highlight and leaving removes it, while checking the button holds the highlight until it is
' unchecked. Dragging some buttons with the left mouse button starts a drop of a new component,
' and double-clicking them scrolls the view to every item of that kind. The highlight and scroll
' helpers gather items from myMicrogrid and from the realization that ucDesOptSelector currently
' shows for each design option, then pass them to HighlightDiagramElements or ScrollRectIntoView.
' Link removal keeps gvDiagram.Document and the GUID-keyed _existingGoObjects map in step.
Imports MDT.GUI.Util
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Logging
Imports Northwoods.Go
Imports Common.Entities
Imports C1.Win.C1Chart.Extended
Imports C1.C1Excel
Imports System.Windows
Imports Common.Tuples
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports C1.Win.C1FlexGrid
Imports Common.Entities.GUI
Imports Common.Entities.Tasks
Imports Common.Events
Imports System.Drawing


Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region "Members"

#End Region
#Region "Properties"

#End Region
#Region "Unique Drag and Drop Events"

    ''' <summary>
    ''' Starts a component drag only while a microgrid is loaded, the diagram is not a results
    ''' diagram, and the left button is down, so hovering or dragging with another button does
    ''' nothing here.
    ''' </summary>
    Private Sub tsbHighlightLoads_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightLoads.MouseMove
        If myMicrogrid IsNot Nothing AndAlso Not Me.IsResultsDiagram AndAlso e.Button = MouseButtons.Left Then
            ' The second type argument is the object placed on the drag, and "Load Section"
            ' becomes the single argument of its constructor.
            Me.PerformDragDrop(Of ILoadSection, LoadSectionDropRep)(tsbHighlightLoads, "Load Section")
        End If
    End Sub
    ''' <summary>
    ''' Scrolls to every load section in the microgrid and in the shown realizations, then unchecks
    ''' the button.
    ''' </summary>
    Private Sub tsbHighlightLoads_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightLoads.DoubleClick
        If myMicrogrid IsNot Nothing Then Me.ScrollMGOnDoubleClick(myMicrogrid.LoadSections(False), Function(mdor) mdor.LoadSections)

        ' If the button was checked, unchecking it raises CheckedChanged, which removes the held
        ' highlight with Color.Empty.
        tsbHighlightLoads.Checked = False
    End Sub
    ''' <summary>
    ''' This button has both a drag handler here and hover/check highlight handlers further down, so
    ''' one mouse gesture can trigger both.
    ''' </summary>
    Private Sub tsbHighlightDieselTanks_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightDieselTanks.MouseMove
        If myMicrogrid IsNot Nothing AndAlso Not Me.IsResultsDiagram AndAlso e.Button = MouseButtons.Left Then
            Me.PerformDragDrop(Of DieselTank, DieselTankDropRep)(tsbHighlightDieselTanks, "Diesel Tank")
        End If
    End Sub
    Private Sub tsbHighlightDieselTanks_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightDieselTanks.DoubleClick
        ' Microgrid-level diesel tanks form the master list, and each realization contributes its
        ' own through the extractor lambda.
        If myMicrogrid IsNot Nothing Then Me.ScrollMGOnDoubleClick(myMicrogrid.DieselTanks, Function(mdor) mdor.DieselTanks)

        tsbHighlightDieselTanks.Checked = False
    End Sub
    Private Sub tsbHighlightPropaneTanks_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightPropaneTanks.MouseMove
        If myMicrogrid IsNot Nothing AndAlso Not Me.IsResultsDiagram AndAlso e.Button = MouseButtons.Left Then
            Me.PerformDragDrop(Of PropaneTank, PropaneTankDropRep)(tsbHighlightPropaneTanks, "Propane Tank")
        End If
    End Sub
    Private Sub tsbHighlightPropaneTanks_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightPropaneTanks.DoubleClick
        If myMicrogrid IsNot Nothing Then Me.ScrollMGOnDoubleClick(myMicrogrid.PropaneTanks, Function(mdor) mdor.PropaneTanks)

        tsbHighlightPropaneTanks.Checked = False
    End Sub
    Private Sub tsbHighlightThermLoads_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbHighlightThermLoads.MouseMove
        If myMicrogrid IsNot Nothing AndAlso Not Me.IsResultsDiagram AndAlso e.Button = MouseButtons.Left Then
            Me.PerformDragDrop(Of ThermalLoad, ThermalLoadDropRep)(tsbHighlightThermLoads, "Thermal Load")
        End If
    End Sub
    Private Sub tsbHighlightThermLoads_DoubleClick(sender As Object, e As EventArgs) Handles tsbHighlightThermLoads.DoubleClick
        If myMicrogrid IsNot Nothing Then Me.ScrollMGOnDoubleClick(myMicrogrid.ThermalLoads, Function(mdor) mdor.ThermalLoads)

        tsbHighlightThermLoads.Checked = False
    End Sub
    ''' <summary>
    ''' Scrolls the diagram so that all items of one kind are in view. The master list is combined
    ''' with the items of the current realization of each design option, and the view scrolls to the
    ''' combined bounds of their diagram objects.
    ''' </summary>
    Private Sub ScrollMGOnDoubleClick(Of ItemT As {ILocated, IUniquelyIdentified}) _
        (masterList As IReadOnlyCollection(Of ItemT),
         realExtractor As Func(Of MicrogridDesignOptionRealization, IReadOnlyCollection(Of ItemT)))

        ' combList starts from the master list, and non-empty realization extracts are added to it
        ' in the loop below.
        Dim combList As New MultiCollectionView(Of ItemT)(masterList)
        For Each mdo As MicrogridDesignOption In myMicrogrid.DesignOptions
            Dim rzn = Me.ucDesOptSelector.GetCurrentRealization(mdo)
            ' A missing realization and the empty realization are both skipped, so a design option
            ' with nothing selected adds no items.
            If rzn IsNot Nothing AndAlso Not rzn.IsTheEmptyRealization Then
                Dim extract = realExtractor(rzn)
                ' Empty extracts are not added, so the combined view only holds collections that
                ' have items.
                If extract.Count > 0 Then combList.Add(extract)
            End If
        Next

        ' With no items at all there is nothing to frame, so the scroll is skipped rather than
        ' computing bounds over an empty set.
        If Not combList.IsNullOrEmpty Then
            ' The go objects found for the items are reduced to one bounding rectangle, and the
            ' view scrolls at medium speed to bring it into view.
            ScrollRectIntoView(ComputeBounds(Me.FindGoObjects(combList)), Nothing, ViewSizeAndScroller.SpeedEnum.Medium)
        End If
    End Sub
    Private Sub ScrollWNOnDoubleClick(Of ItemT As {ILocated, IUniquelyIdentified}) _
        (masterList As IReadOnlyCollection(Of ItemT),
         realExtractor As Func(Of WaterNetworkDesignOptionRealization, IReadOnlyCollection(Of ItemT)))

    End Sub
    ''' <summary>
    ''' Builds a drop representation of type DropRepT and runs a drag-and-drop from the button's
    ''' tool strip, resetting the default path cache around the drag.
    ''' </summary>
    Private Sub PerformDragDrop(Of ItemT As IStringIdentified, _
                                DropRepT) _
                               (forItem As ToolStripButton, nameRoot As String)

        ' DropRepT must have a public constructor that takes exactly one String; without one the
        ' method returns silently and no drag starts.
        Dim constr = GetType(DropRepT).GetConstructor({GetType(String)})
        If constr Is Nothing Then Exit Sub

        ' For example, the diesel tank button passes "Diesel Tank", so the drop representation is
        ' built with that name root.
        Dim dropRep As DropRepT = DirectCast(constr.Invoke(New Object() {nameRoot}), DropRepT)
        ' The first element of the reset result shows whether this call actually reset the cache,
        ' and it decides the cleanup after the drop.
        Dim namesWereReset = myMicrogrid.ResetDefaultPathCache(True).First
        ' DoDragDrop blocks until the drop completes or is cancelled. The cache clearing below
        ' therefore happens after the drop target has used it. The drop target must accept the
        ' "DropNode" data format and the Copy or Link effect. The drag starts from the button's tool
        ' strip: Mono's ToolStripItem.DoDragDrop starts none and returns at once.
        forItem.GetCurrentParent().DoDragDrop(New DataObject("DropNode", dropRep), DragDropEffects.Copy Or DragDropEffects.Link)
        ' The cache is cleared only when this call reset it, so a drag that found no reset to do
        ' leaves the cache as it was.
        If namesWereReset Then myMicrogrid.ClearDefaultPathCache()
    End Sub

#End Region
#Region "Highlight All Switches"
    ''' <summary>
    ''' Hover preview: an unchecked button highlights all switches while the pointer is over it. A
    ''' checked button already holds the highlight, so enter and leave both leave it alone.
    ''' </summary>
    Private Sub tsbHighlightSwitches_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightSwitches.MouseEnter
        If Not tsbHighlightSwitches.Checked Then
            Me.HighlightAllSwitches(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightSwitches_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightSwitches.MouseLeave
        If Not tsbHighlightSwitches.Checked Then
            Me.HighlightAllSwitches(Color.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The checked state is the persistent toggle: checking paints yellow and unchecking clears
    ''' with Color.Empty, whatever the hover handlers did before.
    ''' </summary>
    Private Sub tsbHighlightSwitches_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightSwitches.CheckedChanged
        Me.HighlightAllSwitches(If(tsbHighlightSwitches.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' Switches hang directly off the microgrid and off each realization, so the microgrid-level
    ''' collector is used.
    ''' </summary>
    Private Sub HighlightAllSwitches(withColor As Color)
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.Switches,
                                       Function(real) real.Switches,
                                       "Switches")
    End Sub
#End Region 'Done
#Region "Highlight All Inverters"
    Private Sub tsbHighlightInverters_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightInverters.MouseEnter
        If Not tsbHighlightInverters.Checked Then
            Me.HighlightAllInverters(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightInverters_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightInverters.MouseLeave
        If Not tsbHighlightInverters.Checked Then
            Me.HighlightAllInverters(Color.Empty)
        End If
    End Sub

    Private Sub tsbHighlightInverters_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightInverters.CheckedChanged
        Me.HighlightAllInverters(If(tsbHighlightInverters.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' Inverters belong to buses, so the bus-level collector walks every bus instead of reading one
    ''' microgrid list.
    ''' </summary>
    Private Sub HighlightAllInverters(withColor As Color)
        Me.HighlightAllBusAssets(withColor,
                                 Function(b) b.Inverters,
                                 Function(real) real.Inverters,
                                 "Inverters")
    End Sub
#End Region
#Region "Highlight All UPSs"
    Private Sub tsbHighlightUPSs_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightUPSs.MouseEnter
        If Not tsbHighlightUPSs.Checked Then
            Me.HighlightAllUPSs(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightUPSs_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightUPSs.MouseLeave
        If Not tsbHighlightUPSs.Checked Then
            Me.HighlightAllUPSs(Color.Empty)
        End If
    End Sub

    Private Sub tsbHighlightUPSs_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightUPSs.CheckedChanged
        Me.HighlightAllUPSs(If(tsbHighlightUPSs.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' Passes "UPSs", which the tooltip choice in HighlightAllBusAssets sends to the UPS button.
    ''' </summary>
    Private Sub HighlightAllUPSs(withColor As Color)
        Me.HighlightAllBusAssets(withColor,
                                 Function(b) b.UninterruptiblePowerSupplies,
                                 Function(real) real.UninterruptiblePowerSupplies,
                                 "UPSs")
    End Sub
#End Region
#Region "Highlight All Nodes and Busses"
    ''' <summary>
    ''' Nodes and busses have separate buttons, each with its own hover and check handling, and the
    ''' two highlights can be shown together.
    ''' </summary>
    Private Sub tsbHighlightNodes_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightNodes.MouseEnter
        If Not tsbHighlightNodes.Checked Then
            Me.HighlightAllNodes(Color.Yellow)
        End If
    End Sub
    Private Sub tsbHighlightBusses_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightBusses.MouseEnter
        If Not tsbHighlightBusses.Checked Then
            Me.HighlightAllBusses(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightNodes_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightNodes.MouseLeave
        If Not tsbHighlightNodes.Checked Then
            Me.HighlightAllNodes(Color.Empty)
        End If
    End Sub
    Private Sub tsbHighlightBusses_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightBusses.MouseLeave
        If Not tsbHighlightBusses.Checked Then
            Me.HighlightAllBusses(Color.Empty)
        End If
    End Sub

    Private Sub tsbHighlightBusses_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightBusses.CheckedChanged
        Me.HighlightAllBusses(If(tsbHighlightBusses.Checked, Color.Yellow, Color.Empty))
    End Sub
    Private Sub tsbHighlightNodes_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightNodes.CheckedChanged
        Me.HighlightAllNodes(If(tsbHighlightNodes.Checked, Color.Yellow, Color.Empty))
    End Sub

    Private Sub HighlightAllNodes(withColor As Color)
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.Nodes,
                                       Function(real) real.Nodes,
                                       "Nodes")
    End Sub
    Private Sub HighlightAllBusses(withColor As Color)
        ' Realizations supply UniqueBusses rather than Busses, while the microgrid side uses its
        ' plain Busses list.
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.Busses,
                                       Function(real) real.UniqueBusses,
                                       "Busses")
    End Sub

    ''' <summary>
    ''' Collects one kind of bus-attached asset from every bus of the microgrid and from the current
    ''' realization of each design option, updates the matching button's tooltip with the count, and
    ''' highlights them. Nothing happens when no microgrid is loaded.
    ''' </summary>
    Private Sub HighlightAllBusAssets(Of T As IUniquelyIdentified) _
        (withColor As Color,
         getBusAssets As Func(Of Bus, IEnumerable(Of T)),
         getRealizationAssets As Func(Of MicrogridDesignOptionRealization, IEnumerable(Of T)),
         assetType As String)

        If myMicrogrid IsNot Nothing Then
            ' 10 is only an initial capacity; the list grows as bus and realization assets are
            ' copied into it.
            Dim assets As New List(Of T)(10)
            For Each bus As Bus In myMicrogrid.Busses
                ' CopyTo here gathers each bus's assets into the single list, so the result spans
                ' all buses.
                getBusAssets(bus).CopyTo(assets)
            Next
            For Each mdo As MicrogridDesignOption In myMicrogrid.DesignOptions
                Dim rzn = Me.ucDesOptSelector.GetCurrentRealization(mdo)
                ' Unlike the scroll helper, the empty realization is not skipped here; only a
                ' missing realization is.
                If rzn IsNot Nothing Then
                    getRealizationAssets(rzn).CopyTo(assets)
                End If
            Next
            ' "Inverters" picks the inverter button and "Load Sections" picks the load button. Any
            ' other string, "UPSs" included, falls through to the UPS button, so a new asset kind
            ' would write its count onto that tooltip.
            Dim tsb As ToolStripButton = If(assetType = "Inverters", tsbHighlightInverters, If(assetType = "Load Sections", tsbHighlightLoads, tsbHighlightUPSs))
            ' For example, two buses with one inverter each plus one inverter in a shown
            ' realization gives "Highlight All Inverters (3)". The count is refreshed on every
            ' hover and check change.
            tsb.ToolTipText = "Highlight All " & assetType & " (" & CStr(assets.Count) & ")"
            ' Converting the list to IEnumerable(Of IUniquelyIdentified) lets one highlight
            ' routine serve every asset type. The same call with Color.Empty removes the
            ' highlight.
            Me.HighlightDiagramElements(CType(assets, IEnumerable(Of IUniquelyIdentified)), withColor, Drawing2D.DashStyle.Solid)
        End If
    End Sub
    ''' <summary>
    ''' Same as HighlightAllBusAssets, but for assets listed on the microgrid itself. It starts from
    ''' the microgrid's list, adds each current realization's assets, and leaves every tooltip
    ''' unchanged.
    ''' </summary>
    Private Sub HighlightAllMicrogridAssets(Of T As IUniquelyIdentified) _
        (withColor As Color,
         getMGAssets As Func(Of Microgrid, IEnumerable(Of T)),
         getRealizationAssets As Func(Of MicrogridDesignOptionRealization, IEnumerable(Of T)),
         assetType As String)

        If myMicrogrid IsNot Nothing Then
            ' The list constructor copies the microgrid assets, so adding realization assets never
            ' changes the microgrid's own collection.
            Dim assets As New List(Of T)(getMGAssets(myMicrogrid))
            For Each mdo As MicrogridDesignOption In myMicrogrid.DesignOptions
                Dim rzn = Me.ucDesOptSelector.GetCurrentRealization(mdo)
                If rzn IsNot Nothing Then
                    getRealizationAssets(rzn).CopyTo(assets)
                End If
            Next
            Me.HighlightDiagramElements(CType(assets, IEnumerable(Of IUniquelyIdentified)), withColor, Drawing2D.DashStyle.Solid)
        End If
    End Sub

#End Region 'Done
#Region "Highlight All Diesel Tanks"
    Private Sub tsbHighlightDieselTanks_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightDieselTanks.MouseEnter
        If Not tsbHighlightDieselTanks.Checked Then
            Me.HighlightAllDieselTanks(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightDieselTanks_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightDieselTanks.MouseLeave
        If Not tsbHighlightDieselTanks.Checked Then
            Me.HighlightAllDieselTanks(Color.Empty)
        End If
    End Sub

    Private Sub tsbHighlightDieselTanks_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightDieselTanks.CheckedChanged
        Me.HighlightAllDieselTanks(If(tsbHighlightDieselTanks.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' Diesel tank highlighting reads the same microgrid and realization lists that the
    ''' double-click scroll uses.
    ''' </summary>
    Private Sub HighlightAllDieselTanks(withColor As Color)
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.DieselTanks,
                                       Function(real) real.DieselTanks,
                                       "Diesel Tanks")
    End Sub
#End Region
#Region "Highlight All Propane Tanks"
    Private Sub tsbHighlightPropaneTanks_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightPropaneTanks.MouseEnter
        If Not tsbHighlightPropaneTanks.Checked Then
            Me.HighlightAllPropaneTanks(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightPropaneTanks_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightPropaneTanks.MouseLeave
        If Not tsbHighlightPropaneTanks.Checked Then
            Me.HighlightAllPropaneTanks(Color.Empty)
        End If
    End Sub

    Private Sub tsbHighlightPropaneTanks_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightPropaneTanks.CheckedChanged
        Me.HighlightAllPropaneTanks(If(tsbHighlightPropaneTanks.Checked, Color.Yellow, Color.Empty))
    End Sub

    Private Sub HighlightAllPropaneTanks(withColor As Color)
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.PropaneTanks,
                                       Function(real) real.PropaneTanks,
                                       "Propane Tanks")
    End Sub
#End Region
#Region "Highlight All Thermal Loads"
    Private Sub tsbHighlightThermLoads_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightThermLoads.MouseEnter
        If Not tsbHighlightThermLoads.Checked Then
            Me.HighlightAllThermalLoads(Color.Yellow)
        End If
    End Sub
    Private Sub tsbHighlightThermLoads_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightThermLoads.MouseLeave
        If Not tsbHighlightThermLoads.Checked Then
            Me.HighlightAllThermalLoads(Color.Empty)
        End If
    End Sub
    Private Sub tsbHighlightThermLoads_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightThermLoads.CheckedChanged
        Me.HighlightAllThermalLoads(If(tsbHighlightThermLoads.Checked, Color.Yellow, Color.Empty))
    End Sub
    ''' <summary>
    ''' Thermal loads are read from the microgrid and realization collections, not per bus.
    ''' </summary>
    Private Sub HighlightAllThermalLoads(withColor As Color)
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.ThermalLoads,
                                       Function(real) real.ThermalLoads,
                                       "Thermal Loads")
    End Sub
#End Region ' Done
#Region "Highlight All Transformers"
    Private Sub tsbHighlightTransformers_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightTransformers.MouseEnter
        If Not tsbHighlightTransformers.Checked Then
            Me.HighlightAllTransformers(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightTransformers_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightTransformers.MouseLeave
        If Not tsbHighlightTransformers.Checked Then
            Me.HighlightAllTransformers(Color.Empty)
        End If
    End Sub

    Private Sub tsbHighlightTransformers_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightTransformers.CheckedChanged
        Me.HighlightAllTransformers(If(tsbHighlightTransformers.Checked, Color.Yellow, Color.Empty))
    End Sub

    Private Sub HighlightAllTransformers(withColor As Color)
        Me.HighlightAllMicrogridAssets(withColor,
                                       Function(m) m.Transformers,
                                       Function(real) real.Transformers,
                                       "Transformers")
    End Sub
#End Region
#Region "Highlight All Loads"
    Private Sub tsbHighlightLoads_MouseEnter(sender As Object, e As EventArgs) Handles tsbHighlightLoads.MouseEnter
        If Not tsbHighlightLoads.Checked Then
            Me.HighlightAllLoads(Color.Yellow)
        End If
    End Sub

    Private Sub tsbHighlightLoads_MouseLeave(sender As Object, e As EventArgs) Handles tsbHighlightLoads.MouseLeave
        If Not tsbHighlightLoads.Checked Then
            Me.HighlightAllLoads(Color.Empty)
        End If
    End Sub

    Private Sub tsbHighlightLoads_CheckedChanged(sender As Object, e As EventArgs) Handles tsbHighlightLoads.CheckedChanged
        Me.HighlightAllLoads(If(tsbHighlightLoads.Checked, Color.Yellow, Color.Empty))
    End Sub

    ''' <summary>
    ''' Load sections are bus-attached here, while the double-click scroll reads them from the
    ''' microgrid with LoadSections(False).
    ''' </summary>
    Private Sub HighlightAllLoads(withColor As Color)
        Me.HighlightAllBusAssets(withColor,
                                 Function(b) b.LoadSections,
                                 Function(real) real.LoadSections,
                                 "Load Sections")
    End Sub
#End Region

#Region "Test Functions"

    ''' <summary>
    ''' Returns the log from the path's own usability check, called with Nothing as its argument.
    ''' </summary>
    Private Function TestPath(pth As Path) As Log
        Return pth.VerifyUsability(Nothing)
    End Function
    ''' <summary>
    ''' Returns the log from the voltage area's own usability check, called with Nothing as its
    ''' argument.
    ''' </summary>
    Private Function TestVoltageArea(va As VoltageArea) As Log
        Return va.VerifyUsability(Nothing)
    End Function

#End Region

#Region "Link/Node Removal"

    ''' <summary>
    ''' Removes the diagram link drawn for forLine and returns True, or returns False and changes
    ''' nothing when no link has that object. Null-node endpoints left with no other link are
    ''' removed too, so no placeholder node is left dangling.
    ''' </summary>
    Private Function RemoveGoLink(forLine As IUniquelyIdentified) As Boolean

        Dim theLink As GoLink = Nothing

        ' Linear scan over the tracked objects. The match is by reference (Is), so an equal but
        ' distinct object is not found.
        For Each gLink As GoLink In _existingGoObjects.Values.OfType(Of GoLink)
            If gLink.UserObject Is forLine Then
                theLink = gLink
                Exit For
            End If
        Next
        Dim retVal As Boolean = (theLink IsNot Nothing)
        If theLink IsNot Nothing Then

            Dim fromNode As IGoNode = theLink.FromNode
            Dim toNode As IGoNode = theLink.ToNode

            ' This check must run before the link is removed, while the endpoint's link count
            ' still includes theLink. A count of 1 whose only entry is theLink means the node
            ' would be left unconnected.
            If (TypeOf fromNode Is NullDiagramNode) AndAlso (fromNode.Links.Count = 1) AndAlso (fromNode.Links.First Is theLink) Then
                ' The endpoint's UserObject must implement IUniquelyIdentified, or DirectCast
                ' throws before anything is removed.
                Me.RemoveGoNode(DirectCast(fromNode.UserObject, IUniquelyIdentified))
            End If

            ' Same rule for the other endpoint. Real component nodes are kept even when this was
            ' their last link.
            If (TypeOf toNode Is NullDiagramNode) AndAlso (toNode.Links.Count = 1) AndAlso (toNode.Links.First Is theLink) Then
                Me.RemoveGoNode(DirectCast(toNode.UserObject, IUniquelyIdentified))
            End If

            ' The link leaves the GoDiagram document first, then its tracking entry is dropped by
            ' the line's GUID, so both stay consistent.
            gvDiagram.Document.Remove(theLink)
            _existingGoObjects.Remove(forLine.GUID)

        End If

        Return retVal
    End Function

#End Region

    ''' <summary>
    ''' A link the user draws in the view is passed on to ApplyNewLink. DirectCast assumes the
    ''' created object is a GoLink and throws otherwise.
    ''' </summary>
    Private Sub gvDiagram_LinkCreated(sender As Object, e As GoSelectionEventArgs) Handles gvDiagram.LinkCreated
        Me.ApplyNewLink(DirectCast(e.GoObject, GoLink))
    End Sub

End Class
