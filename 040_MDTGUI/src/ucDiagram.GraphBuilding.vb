Imports Northwoods.Go
Imports System.Drawing.Drawing2D

''' <summary>
''' Diagram panel control. </summary>
Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region " Diagram-specific Methods and Functions "

    ''' <summary>
    ''' Loads all go objects associated with a given realization into a list that's returned to the caller. </summary>
    ''' <param name="real">The design option realization that owns the objects of interest.</param>
    ''' <returns>A list containing all go objects associated with the a given realization.</returns>
    Private Function GetGoObjects(ByVal real As MicrogridDesignOptionRealization) As Common.Collections.ICollection(Of GoObject)

        Dim list As New Common.Collections.List(Of GoObject)(20)

        ' -- create animations for entities present in the option realization --

        If real.BusRealizations IsNot Nothing Then
            For Each busReal As BusDesignOptionRealization In real.BusRealizations
                Dim bus As Bus = busReal.Bus
                ' Buses already in the base microgrid are skipped, so only buses that the
                ' option itself adds are collected.
                If bus IsNot Nothing AndAlso Not myMicrogrid.Busses.Contains(bus) Then _
                    AddIfNotNull(FindGoObject(bus), list)
                LoadGoObjects(Of DieselGenerator)(busReal.DieselGeneratorSelections.Keys, list)
                LoadGoObjects(Of PropaneGenerator)(busReal.PropaneGeneratorSelections.Keys, list)
                LoadGoObjects(Of NaturalGasGenerator)(busReal.NaturalGasGeneratorSelections.Keys, list)
                LoadGoObjects(Of SolarGenerator)(busReal.SolarGeneratorSelections.Keys, list)
                LoadGoObjects(Of WindGenerator)(busReal.WindGeneratorSelections.Keys, list)
                LoadGoObjects(Of HydroGenerator)(busReal.HydroGeneratorSelections.Keys, list)
                LoadGoObjects(Of Battery)(busReal.BatterySelections.Keys, list)
                LoadGoObjects(Of UninterruptiblePowerSupply)(busReal.UPSSelections.Keys, list)
                LoadGoObjects(Of Inverter)(busReal.InverterSelections.Keys, list)
            Next
        End If

        ' Nodes and thermal loads are plain collections, while the other entities come from
        ' selection maps, so only their keys are used.
        LoadGoObjects(Of [Node])(real.Nodes, list)
        LoadGoObjects(Of [Switch])(real.SwitchSelections.Keys, list)
        LoadGoObjects(Of [Transformer])(real.TransformerSelections.Keys, list)
        LoadGoObjects(Of [Line])(real.LineSelections.Keys, list)
        LoadGoObjects(Of [ThermalLoad])(real.ThermalLoads, list)
        ' Tanks are collected only when they are shown, matching CreateAllNodesAndLines, which
        ' adds tank nodes to the graph only under the same flags.
        If ShowDieselTanks Then LoadGoObjects(Of DieselTank)(real.DieselTankSelections.Keys, list)
        If ShowPropaneTanks Then LoadGoObjects(Of PropaneTank)(real.PropaneTankSelections.Keys, list)

        Return list
    End Function

    ''' <summary>
    ''' Colors all diagram elements associated with the given realization with a color
    ''' to indicate the difference between two realizations that are being compared.
    ''' </summary>
    ''' <param name="real">The realization to highlight</param>
    ''' <param name="hlColor">The color with which we highlight</param>
    Private Sub ColorAllDiagramElements(ByVal real As MicrogridDesignOptionRealization,
                                        ByVal hlColor As Color)
        If real IsNot Nothing Then
            If real.BusRealizations IsNot Nothing Then
                For Each busReal As BusDesignOptionRealization In real.BusRealizations
                    Dim bus As Bus = busReal.Bus
                    If bus IsNot Nothing AndAlso Not myMicrogrid.Busses.Contains(bus) Then ColorDiagramElement(bus, hlColor, 1)
                    ColorDiagramElements(Of DieselGenerator, DieselGeneratorSpec)(busReal.DieselGeneratorSelections, hlColor, 1)
                    ColorDiagramElements(Of PropaneGenerator, PropaneGeneratorSpec)(busReal.PropaneGeneratorSelections, hlColor, 1)
                    ColorDiagramElements(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(busReal.NaturalGasGeneratorSelections, hlColor, 1)
                    ColorDiagramElements(Of SolarGenerator, SolarGeneratorSpec)(busReal.SolarGeneratorSelections, hlColor, 1)
                    ColorDiagramElements(Of WindGenerator, WindGeneratorSpec)(busReal.WindGeneratorSelections, hlColor, 1)
                    ColorDiagramElements(Of HydroGenerator, HydroGeneratorSpec)(busReal.HydroGeneratorSelections, hlColor, 1)
                    ColorDiagramElements(Of Battery, BatterySpec)(busReal.BatterySelections, hlColor, 1)
                    ColorDiagramElements(Of UninterruptiblePowerSupply, UPSSpec)(busReal.UPSSelections, hlColor, 1)
                    ColorDiagramElements(Of Inverter, InverterSpec)(busReal.InverterSelections, hlColor, 1)
                    ColorDiagramElements(busReal.LoadSections, hlColor)
                Next
            End If

            ColorDiagramElements(real.Nodes, hlColor)
            ColorDiagramElements(Of [Switch], SwitchSpec)(real.SwitchSelections, hlColor, 1)
            ColorDiagramElements(Of Transformer, TransformerSpec)(real.TransformerSelections, hlColor, 1)
            ColorDiagramElements(Of [Line], LineSpec)(real.LineSelections, hlColor, 1)
            ColorDiagramElements(Of DieselTank, DieselTankSpec)(real.DieselTankSelections, hlColor, 1)
            ColorDiagramElements(Of PropaneTank, PropaneTankSpec)(real.PropaneTankSelections, hlColor, 1)
            ColorDiagramElements(real.ThermalLoads, hlColor)

            '  -- tank highlighting is a special case. We highlight the node itself and any connected lines --
            For Each dt As KeyValuePair(Of DieselTank, DieselTankSpec) In real.DieselTankSelections
                Dim dtgo As GoObject = Nothing
                ' TryGetValue is used because tanks are only drawn when ShowDieselTanks or
                ' ShowPropaneTanks is set.
                If _existingGoObjects.TryGetValue(dt.Key.GUID, dtgo) Then
                    Dim nodeGo As GoNode = TryCast(dtgo, GoNode)
                    If nodeGo IsNot Nothing Then ColorDiagramElements(nodeGo.Links, hlColor)
                End If
            Next
            For Each dt As KeyValuePair(Of PropaneTank, PropaneTankSpec) In real.PropaneTankSelections
                Dim dtgo As GoObject = Nothing
                If _existingGoObjects.TryGetValue(dt.Key.GUID, dtgo) Then
                    Dim nodeGo As GoNode = TryCast(dtgo, GoNode)
                    If nodeGo IsNot Nothing Then ColorDiagramElements(nodeGo.Links, hlColor)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Colors all diagram elements associated with the given realization with a color
    ''' to indicate the difference between two realizations that are being compared.
    ''' </summary>
    ''' <param name="real">The  realization to highlight</param>
    ''' <param name="hlColor">The color with which we highlight</param>
    Private Sub ColorAllDiagramElements(ByVal real As IComplexOptionRealization,
                                        ByVal hlColor As Color)
        ' Realizations of any other type are ignored, with no change to the diagram.
        Dim microgridRealization = TryCast(real, MicrogridDesignOptionRealization)
        If microgridRealization IsNot Nothing Then
            ColorAllDiagramElements(microgridRealization, hlColor)
        End If
    End Sub

    ''' <summary>
    ''' Highlights all diagram elements associated with the given dependency
    ''' during hover-over events.
    ''' </summary>
    ''' <param name="dep">The dependency to highlight</param>
    ''' <param name="hlColor">The color with which we highlight</param>
    ''' <param name="penStyle">The type of pen with which to draw the outline of the highlight</param>
    Private Sub HighlightAllDiagramElements(ByVal dep As MicrogridDependency,
                                            ByVal hlColor As Color,
                                            Optional ByVal penStyle As DashStyle = DashStyle.Solid)
        'first handle the highlighting of the target option of the dependency
        HighlightDiagramElement(dep.TargetOption, hlColor, penStyle)

        ' -- for all terms in the dependency function, highlight the option --
        For Each dt As DependencyTerm In dep.Terms
            HighlightDiagramElement(dt.OptionEntity, hlColor, penStyle)
        Next
    End Sub

    ''' <summary>
    ''' Highlights all diagram elements associated with the given realization
    ''' during hover-over events.
    ''' </summary>
    ''' <param name="real">The realization to highlight</param>
    ''' <param name="hlColor">The color with which we highlight</param>
    ''' <param name="penStyle">The type of pen with which to draw the outline of the highlight</param>
    Private Sub HighlightAllDiagramElements(ByVal real As IComplexOptionRealization,
                                            ByVal hlColor As Color,
                                            Optional ByVal penStyle As DashStyle = DashStyle.Solid)
        ' Realizations of any other type are ignored, with no change to the diagram.
        Dim microgridRealization = TryCast(real, MicrogridDesignOptionRealization)
        If microgridRealization IsNot Nothing Then
            HighlightAllDiagramElements(microgridRealization, hlColor, penStyle)
        End If
    End Sub

    ''' <summary>
    ''' Highlights all diagram elements associated with the given realization
    ''' during hover-over events.
    ''' </summary>
    ''' <param name="real">The realization to highlight</param>
    ''' <param name="hlColor">The color with which we highlight</param>
    ''' <param name="penStyle">The type of pen with which to draw the outline of the highlight</param>
    Private Sub HighlightAllDiagramElements(ByVal real As MicrogridDesignOptionRealization,
                                            ByVal hlColor As Color,
                                            Optional ByVal penStyle As DashStyle = DashStyle.Solid)

        If real.BusRealizations IsNot Nothing Then
            For Each busReal As BusDesignOptionRealization In real.BusRealizations
                Dim bus As Bus = busReal.Bus
                If bus IsNot Nothing AndAlso Not myMicrogrid.Busses.Contains(bus) Then HighlightDiagramElement(bus, hlColor, penStyle)
                HighlightDiagramElements(Of DieselGenerator, DieselGeneratorSpec)(busReal.DieselGeneratorSelections, hlColor, penStyle)
                HighlightDiagramElements(Of PropaneGenerator, PropaneGeneratorSpec)(busReal.PropaneGeneratorSelections, hlColor, penStyle)
                HighlightDiagramElements(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(busReal.NaturalGasGeneratorSelections, hlColor, penStyle)
                HighlightDiagramElements(Of SolarGenerator, SolarGeneratorSpec)(busReal.SolarGeneratorSelections, hlColor, penStyle)
                HighlightDiagramElements(Of WindGenerator, WindGeneratorSpec)(busReal.WindGeneratorSelections, hlColor, penStyle)
                HighlightDiagramElements(Of HydroGenerator, HydroGeneratorSpec)(busReal.HydroGeneratorSelections, hlColor, penStyle)
                HighlightDiagramElements(Of Battery, BatterySpec)(busReal.BatterySelections, hlColor, penStyle)
                HighlightDiagramElements(Of UninterruptiblePowerSupply, UPSSpec)(busReal.UPSSelections, hlColor, penStyle)
                HighlightDiagramElements(Of Inverter, InverterSpec)(busReal.InverterSelections, hlColor, penStyle)
                HighlightDiagramElements(busReal.LoadSections, hlColor, penStyle)
            Next
        End If

        HighlightDiagramElements(real.Nodes, hlColor, penStyle)
        HighlightDiagramElements(Of [Switch], SwitchSpec)(real.SwitchSelections, hlColor, penStyle)
        HighlightDiagramElements(Of Transformer, TransformerSpec)(real.TransformerSelections, hlColor, penStyle)
        HighlightDiagramElements(Of [Line], LineSpec)(real.LineSelections, hlColor, penStyle)
        HighlightDiagramElements(Of DieselTank, DieselTankSpec)(real.DieselTankSelections, hlColor, penStyle)
        HighlightDiagramElements(Of PropaneTank, PropaneTankSpec)(real.PropaneTankSelections, hlColor, penStyle)
        HighlightDiagramElements(real.ThermalLoads, hlColor, penStyle)

        ' -- tank highlighting is a special case. We highlight the node itself and any connected lines --
        For Each dt As KeyValuePair(Of DieselTank, DieselTankSpec) In real.DieselTankSelections
            Dim dtgo As GoObject = Nothing
            ' Same lookup as in ColorAllDiagramElements. Tanks that are not drawn have no
            ' entry and get no link highlight.
            If _existingGoObjects.TryGetValue(dt.Key.GUID, dtgo) Then
                Dim nodeGo As GoNode = TryCast(dtgo, GoNode)
                If nodeGo IsNot Nothing Then HighlightDiagramElements(nodeGo.Links, hlColor, penStyle)
            End If
        Next
        For Each dt As KeyValuePair(Of PropaneTank, PropaneTankSpec) In real.PropaneTankSelections
            Dim dtgo As GoObject = Nothing
            If _existingGoObjects.TryGetValue(dt.Key.GUID, dtgo) Then
                Dim nodeGo As GoNode = TryCast(dtgo, GoNode)
                If nodeGo IsNot Nothing Then HighlightDiagramElements(nodeGo.Links, hlColor, penStyle)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the contents of the graph; this does not reset any selections/options/etc.
    ''' </summary>
    Private Sub ClearGraph()
        ' -- clear the document --
        gvDiagram.BeginUpdate()
        ' EndUpdate is in Finally so the view resumes updating even if Clear throws.
        Try
            gvDiagram.Document.Clear()
            ' The lookup is emptied together with the document so no GUID maps to an object
            ' that has been removed.
            _existingGoObjects.Clear()
        Finally
            gvDiagram.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the graph, using the current selections and options.
    ''' </summary>
    Private Sub RebuildGraph(Optional ByVal mgGraph As Microgrid.Graph = Nothing,
                             Optional ByVal wnGraph As WaterNetwork.Graph = Nothing)

        ' Clearing first empties _existingGoObjects, so BuildGraph creates new objects instead
        ' of finding ones removed from the document.
        ClearGraph()
        BuildGraph(mgGraph, wnGraph)

        ' -- redraw confidence intervals from grid view --
        ReApplyAllHighlights()
        ResetHighlightButtonText()
        ReApplyDesignOptionComboHighlights()

        ' The flags are reset only after the build and the highlights have run.
        NeedsVariableSummaryReload = True
        NeedsRebuild = False ' reset the flag
        NeedsErrorCheck = False
        _repositionOnRebuild = False

        ColorAllComplexOptions()

    End Sub

    ''' <summary>
    ''' Resets the propeties grid, maintaining expansion state.
    ''' </summary>
    Private Sub ResetPropertiesGrid()
        ' -- save --
        Dim expanded As Common.Collections.Dictionary(Of String, Boolean) =
                pgProperties.GetNodeExpansionStates(False, True)

        ' The expansion states are stored before the selection is cleared, since the reset
        ' below rebuilds the grid rows.
        pgProperties.StoredExpansionStates = expanded

        ' -- reset --
        Dim obj = pgProperties.SelectedObject
        ' Assigning Nothing first makes the next assignment a real change even when obj is the
        ' same object.
        pgProperties.SelectedObject = Nothing
        pgProperties.SelectedObject = obj
    End Sub

    ''' <summary>
    ''' PointF is a value type, so the snapshot does not follow later moves. It must be taken
    ''' before ClearGraph, which empties _existingGoObjects. It includes every keyed object, so
    ''' group boxes and lines are included too.
    ''' </summary>
    Private Function SnapshotLocations() As Common.Collections.IReadOnlyDictionary(Of Guid, System.Drawing.PointF)
        Dim result As New Common.Collections.Dictionary(Of Guid, System.Drawing.PointF)(_existingGoObjects.Count)
        For Each kvp As KeyValuePair(Of Guid, GoObject) In _existingGoObjects
            result.Add(kvp.Key, kvp.Value.Location)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds the content of the graph using the current selections and options.
    ''' </summary>
    ''' <param name="mgGraph">An optional argument to pass a pre-constructed microgrid diagram structure.</param>
    ''' <param name="wnGraph">An optional argument to pass a pre-constructed water network diagram structure.</param>
    ''' <param name="prevLocs">The set of previous locations, used to identify objects that we want to re-use.</param>
    Private Sub BuildGraph(Optional ByVal mgGraph As Microgrid.Graph = Nothing,
                           Optional ByVal wnGraph As WaterNetwork.Graph = Nothing,
                           Optional ByVal prevLocs As Common.Collections.IReadOnlyDictionary(Of Guid, System.Drawing.PointF) = Nothing)

        Dim doc As GoDocument = gvDiagram.Document

        ' -- build node groups --
        DrawAllNodeGroups()

        ' -- create new nodes and lines for the diagram --
        CreateAllNodesAndLines(mgGraph, wnGraph)

        ' -- fix line ports --
        AdjustLinePorts()

        ' -- duplicate line port fix --
        ManageDuplicateLinePorts()

        ReloadGroupBoxPropertiesTab()

        ' The extent is updated after all objects are added, so it covers the whole diagram.
        gvDiagram.UpdateExtent()

        ' -- handle real time error checking after object has been created --
        If My.Settings.RealTimeErrorCheck Then UpdateAllErrorIndicators()

    End Sub

    ''' <summary>
    ''' Draws all the node groups
    ''' </summary>
    Private Sub DrawAllNodeGroups()
        If myMicrogrid IsNot Nothing Then
            Dim RealTime As Boolean = IsResultsDiagram

            For Each ng As MicrogridNodeGroup In myMicrogrid.NodeGroups
                Dim box As New MDTGoGroupBox(ng, gvDiagram, RealTime)
                ' Indexer assignment replaces an entry with the same GUID instead of throwing,
                ' unlike the Add used for nodes and lines.
                _existingGoObjects(ng.GUID) = box
                gvDiagram.Document.Add(box)
                AddHandler box.EntityPropertyChanged, AddressOf box_EntityPropertyChanged
                AddHandler box.DoubleClicked, AddressOf box_DoubleClicked
            Next

            ' -- draw each site node group --
            For Each SNG As SiteNodeGroup In mySite.NodeGroups
                Dim box As New MDTGoGroupBox(SNG, gvDiagram, RealTime)
                _existingGoObjects(SNG.GUID) = box
                gvDiagram.Document.Add(box)
                AddHandler box.EntityPropertyChanged, AddressOf box_EntityPropertyChanged
                AddHandler box.DoubleClicked, AddressOf box_DoubleClicked
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gets the MDTGONode corresponding to the given GNode. If none exists yet, then creates one.
    ''' </summary>
    ''' <param name="Node"></param>
    ''' <param name="createIfNeeded">Whether to create a new one if it doesn't exist.</param>
    ''' <returns></returns>
    Private Function GetGoNode(ByVal node As Microgrid.GNode,
                               Optional ByVal createIfNeeded As Boolean = True) As MDTGoNode
        ' A missing graph node is passed on with createIfNeeded as the flag to create a new
        ' blank node, so with the default True a null node is added to the document.
        If node Is Nothing Then Return GetGoNode(DirectCast(Nothing, IGridComponent), createIfNeeded)
        ' A graph node without an entity gets a blank node assigned back onto it, so it has a
        ' GUID to key on. Later calls for the same GNode then find the same diagram object
        ' instead of making another.
        If node.MGNode Is Nothing Then node.MGNode = New Microgrid.BlankNode(myMicrogrid)
        Dim GoNode As GoObject = FindGoObject(TryCast(node.MGNode, IGridComponent))
        If GoNode Is Nothing Then
            Dim makeEmpty As Boolean = False
            If createIfNeeded AndAlso Not makeEmpty Then
                GoNode = CreateIconNode(node)
                ' Add throws if this GUID is already a key, so this relies on FindGoObject
                ' having found nothing for node.MGNode just above.
                _existingGoObjects.Add(node.MGNode.GUID, GoNode)
            ElseIf makeEmpty Then
                GoNode = GetGoNode(MDT.Microgrid.GNode.MakeEmpty(node.MGNode), createIfNeeded)
            End If
        End If
        Return TryCast(GoNode, MDTGoNode)
    End Function

    Private Function GetGoNode(ByVal node As IGridComponent,
                               Optional ByVal createNewBlankIfNeeded As Boolean = False) As MDTGoNode
        If node Is Nothing Then
            If createNewBlankIfNeeded = False Then Return Nothing
            Dim doc = gvDiagram.Document
            ' The insertion is wrapped in one document transaction so it is recorded as a
            ' single change.
            doc.StartTransaction()
            Dim nullNode = MakeNullDiagramNode(myMicrogrid, "", False)
            doc.Add(nullNode)
            doc.FinishTransaction("inserted null node ")
            ' The null node is added to the document but not to _existingGoObjects, so every
            ' call with a Nothing node adds another one.
            Return nullNode ' If we create a empty node just return it without searching
        End If
        Dim GoNode As GoObject = FindGoObject(node)
        Return TryCast(GoNode, MDTGoNode)
    End Function

    Private Function GetLink(ByVal nodeA As MDTGoNode, ByVal nodeB As MDTGoNode, ByVal edge As Microgrid.GEdge) As GoLink
        ' Links are keyed by the line's GUID. An edge is met once from its Node1 (out-edges)
        ' and once from its Node2 (in-edges), and only the first visit creates a link. On the
        ' second visit the nodeA and nodeB arguments are not used.
        If Not _existingGoObjects.ContainsKey(edge.Line.GUID) Then
            _existingGoObjects.Add(edge.Line.GUID, CreateElectricLine(nodeA, nodeB, edge))
        End If
        Dim Link = _existingGoObjects.Item(edge.Line.GUID)
        ' DirectCast throws if the object stored under the line's GUID is not a GoLink.
        Return DirectCast(Link, GoLink)
    End Function

    Private Function FindLinks(ByVal attachedTo1 As MDTGoNode, ByVal attachedTo2 As MDTGoNode) As _
        Common.Collections.IReadOnlyCollection(Of IGoLink)
        Dim in1 As GoNodeLinkEnumerator = attachedTo1.Links
        Dim in2 As GoNodeLinkEnumerator = attachedTo2.Links
        ' The result holds every link of either node, not only links between them. A link
        ' joining the two nodes is listed twice, so the count can reach in1.Count + in2.Count.
        Dim result As New Common.Collections.List(Of IGoLink)(in1.Count + in2.Count)
        result.AddRange(in1)
        result.AddRange(in2)
        Return result
    End Function

    Private Function MakeVoltageAreaGraph() As Microgrid.Graph
        ' _mgr takes precedence. The complex-options checkbox only matters when there is no
        ' _mgr. Returns Nothing when neither _mgr nor myMicrogrid is set.
        If _mgr Is Nothing Then
            If myMicrogrid Is Nothing Then Return Nothing
            Return If(cbShowComplexOptions.Checked, myMicrogrid.BuildTransformerBrokenGraph(ucDesOptSelector.GetCurrentMGRealizations()), myMicrogrid.BuildTransformerBrokenGraph())
        End If
        Return _mgr.BuildGraph(False)
    End Function

    Private Function MakeDefaultMGGraph() As Microgrid.Graph
        ' _mgr takes precedence. Realizations from the selector are included only when the
        ' complex-options checkbox is checked. Returns Nothing when neither source is set.
        If _mgr Is Nothing Then
            If myMicrogrid Is Nothing Then Return Nothing
            Return If(cbShowComplexOptions.Checked, myMicrogrid.BuildGraph(ucDesOptSelector.GetCurrentMGRealizations()), myMicrogrid.BuildGraph())
        End If
        Return _mgr.BuildGraph(True)
    End Function


    ''' <summary>
    ''' This basically creates the visual map
    ''' </summary>
    Private Sub CreateAllNodesAndLines(Optional ByVal mgGraph As Microgrid.Graph = Nothing,
                                       Optional ByVal wnGraph As WaterNetwork.Graph = Nothing)
        If mgGraph Is Nothing Then mgGraph = MakeDefaultMGGraph()
        If mgGraph IsNot Nothing OrElse wnGraph IsNot Nothing Then
            If mgGraph IsNot Nothing Then
                For Each Node As Microgrid.GNode In mgGraph
                    Dim Bo As MDTGoNode = GetGoNode(Node)
                    ' Both out-edges and in-edges are visited. GetLink keeps each line to a
                    ' single link.
                    For Each ger As Microgrid.GEdge In Node.OutEdges
                        Dim other As MDTGoNode = GetGoNode(ger.Node2)
                        GetLink(Bo, other, ger)
                    Next
                    For Each ger As Microgrid.GEdge In Node.InEdges
                        Dim other As MDTGoNode = GetGoNode(ger.Node1)
                        GetLink(other, Bo, ger)
                    Next
                Next

                ' Tanks and thermal loads are added after all grid nodes and lines exist.
                If ShowDieselTanks Then LoadDieselTanksToGraph()
                If ShowPropaneTanks Then LoadPropaneTanksToGraph()
                LoadThermalLoadsToGraph()
            End If

            ' Layout runs once, after all objects are added.
            PerformLayout()
        End If
    End Sub

    ''' <summary>
    ''' Validates that a node that has negative location is redrawn differently depending on it's node type
    ''' </summary>
    ''' <param name="ofNode">node to be validated.</param>
    ''' <param name="nearNode">node near the one that we are validating.</param>
    Private Sub ValidateNodeLocation(ByVal ofNode As MDTGoNode, ByVal nearNode As MDTGoNode) 'Validates the location
        Dim mdtNode = TryCast(ofNode.GetEntity(), INode)
        Dim nearNodeEntity = TryCast(nearNode.GetEntity(), INode)
        ' Only a coordinate of exactly -1 counts as unplaced. For example, (-1, 40) is moved
        ' to a drop location near nearNode, while (-2, -2) keeps its location.
        If mdtNode.Location.X = -1 OrElse mdtNode.Location.Y = -1 Then 'Check to see if the node location is (-1,-1), which means it has not been moved
            ofNode.Location = UtilFuncs.ComputeDropLocation(mdtNode, nearNodeEntity, gvDiagram)
            Return
        End If
    End Sub

    'Haven't found a way to use tmo methodss to get around the diagram
    'so I'll use a more primitive way. Keep track of the nodes in the graph using goticons then read from them whe neede
    Private Sub CreateAllNodesAndLines(ByVal fromNode As Microgrid.GNode, ByVal taboo As Common.Collections.HashSet(Of Microgrid.GNode))
        If Not taboo.Contains(fromNode) Then
            ' The node is marked before its edges are followed, so cycles end the recursion.
            ' Every node reachable through in- or out-edges is visited once. Recursion depth
            ' grows with the longest path found.
            taboo.Add(fromNode)
            Dim bo As MDTGoNode = GetGoNode(fromNode)
            For Each ger As Microgrid.GEdge In fromNode.InEdges
                Dim other As MDTGoNode = GetGoNode(ger.Node1)
                ' The link is made before recursing. GetLink skips edges already created from
                ' the other end.
                GetLink(other, bo, ger)
                CreateAllNodesAndLines(ger.Node1, taboo)
            Next

            For Each ger As Microgrid.GEdge In fromNode.OutEdges
                Dim other As MDTGoNode = GetGoNode(ger.Node2)
                GetLink(bo, other, ger)
                CreateAllNodesAndLines(ger.Node2, taboo)
            Next
        End If
    End Sub


#End Region

End Class
