' Builds the diagram nodes that stand for microgrid and water-network entities, and spreads out
' parallel links between two nodes. CreateIconNode wraps node creation in a document transaction:
' it asks MakeDiagramMGNode or MakeDiagramWNNode for a node, hooks the node's property-change
' event, then adds the node to gvDiagram.Document. MakeDiagramMGNode tests the entity against each
' known type in turn. On a results diagram, it also pulls the matching specification and
' statistics from _mgr. Anything it cannot match becomes a placeholder from MakeNullDiagramNode,
' which hooks location changes through AddNullNodeHandlers. ManageDuplicateLinePorts works on
' links already in the diagram, moving links that share both end ports onto neighbouring ports.
#Region " Imports "

Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Northwoods.Go
Imports Northwoods.Go.Layout

Imports MDT.WaterNetwork

Imports Common.Collections.ExtensionMethods
Imports Common.Collections

#End Region

Partial Public Class ucDiagram
    Inherits MDTUserControl

#Region " Definitions and Properties "

#End Region

#Region " Members "

#End Region

#Region " Methods "

    ''' <summary>
    ''' 'Flip' the ports of the two nodes connected by 'link' associated
    ''' when their are more than one link between the same nodes. We do this
    ''' to reduce clutter in the diagram. It results in the links being
    ''' fanned out.
    ''' </summary>
    Private Sub ManageDuplicateLinePorts(ByVal link As IGoLink, ByVal taboo As ICollection(Of IGoLink))

        ' Returning early for a link already in taboo, and adding it otherwise, means a caller
        ' that passes the same collection for many links handles each passed link at most once;
        ' only the link passed in is recorded, not the parallel links it moves.
        If taboo.Contains(link) Then Return
        taboo.Add(link)

        ' A port with at most one link cannot carry a parallel link, so there is nothing to fan
        ' out.
        If link.ToPort.LinksCount <= 1 OrElse link.FromPort.LinksCount <= 1 Then Return

        ' Collects every link attached to both the from-port and the to-port, including link
        ' itself and links running the opposite way; gathering them first means the reassignment
        ' loop below changes ports only after the ports' link collections have been enumerated.
        ' ToPort.LinksCount is an upper bound, used as the capacity.
        Dim multipleLinks = New Common.Collections.List(Of IGoLink)(link.ToPort.LinksCount)
        For Each srcLink In link.FromPort.Links
            For Each dstLink In link.ToPort.Links
                If dstLink Is srcLink Then
                    multipleLinks.Add(dstLink)
                    Exit For
                End If
            Next
        Next

        ' Only link itself joins these two ports, so there are no parallel links to spread.
        If multipleLinks.Count < 2 Then Return

        ' flip is the port offset for the next parallel link; it alternates sign and grows (1, -1,
        ' 2, -2, 3, ...) so links fan out on both sides of the original.
        Dim flip = 1

        Dim srcNode = DirectCast(link.FromNode, MDTGoNode)
        Dim dstNode = DirectCast(link.ToNode, MDTGoNode)
        Dim srcPort = DirectCast(link.FromPort, GoPort)
        Dim dstPort = DirectCast(link.ToPort, GoPort)
        ' The original ports' UserFlags serve as port positions 0 to 7 on each node; they are read
        ' once so every offset is measured from the original link's ports.
        Dim srcPortUserFlags = srcPort.UserFlags
        Dim dstPortUserFlags = dstPort.UserFlags

        For Each lnk In multipleLinks

            ' The original link keeps its ports; only the other parallel links move.
            If lnk Is link Then Continue For

            ' Fan in the same direction going either clock or counter clockwise.

            Dim fromPortIdx = (srcPortUserFlags + flip) Mod 8
            ' The destination offset is subtracted so both ends turn the same way round their
            ' nodes. Example: source flags 2 and destination flags 6 give ports 3 and 5 for the
            ' first parallel link, then 1 and 7, then 4 and 4.
            Dim toPortIdx = (dstPortUserFlags - flip) Mod 8

            ' VB Mod keeps the sign of the dividend, so (0 - 1) Mod 8 is -1; adding 8 wraps it to
            ' 7.
            If fromPortIdx < 0 Then fromPortIdx = 8 + fromPortIdx
            If toPortIdx < 0 Then toPortIdx = 8 + toPortIdx

            Dim fromPort = srcNode.GetPort(fromPortIdx)
            Dim toPort = dstNode.GetPort(toPortIdx)

            ' A parallel link may run from dstNode back to srcNode; its ends are then swapped so
            ' the new source-side port stays on srcNode and the new destination-side port stays on
            ' dstNode.
            Dim linkToPortIsSrcPort = lnk.ToPort Is srcPort

            lnk.ToPort = If(linkToPortIsSrcPort, fromPort, toPort)
            lnk.FromPort = If(linkToPortIsSrcPort, toPort, fromPort)

            ' Trace: 1 becomes -1; -1 becomes -2, then 2; 2 becomes -2; -2 becomes -3, then 3.
            If flip < 0 Then flip -= 1
            flip *= -1

        Next

    End Sub


    ''' <summary>
    ''' Overload for microgrid entities; the WaterNetwork.GNode overload below follows the same
    ''' steps with MakeDiagramWNNode.
    ''' </summary>
    Private Function CreateIconNode(ByVal entity As Microgrid.GNode) As MDTGoNode

        ' Starts a new transaction. Finishes when object reconfigured.
        Dim doc = gvDiagram.Document
        doc.StartTransaction()

        ' Make a new MDTGoNode of the right class
        Dim newnode = MakeDiagramMGNode(entity)
        ' Property changes the node reports for its entity are routed to
        ' node_EntityPropertyChanged.
        AddHandler newnode.EntityPropertyChanged, AddressOf node_EntityPropertyChanged

        ' Add it to the graph (to establish Diagram and Microgrid)
        doc.Add(newnode)
        ' Finishing after doc.Add records the insertion as one transaction named after the node's
        ' Text.
        doc.FinishTransaction("inserted node " + newnode.Text)

        ' The returned node is already part of the document.
        Return newnode

    End Function

    ''' <summary>
    ''' Same sequence as the microgrid overload; which overload runs depends on the GNode type the
    ''' caller passes.
    ''' </summary>
    Private Function CreateIconNode(ByVal entity As WaterNetwork.GNode) As MDTGoNode

        ' Starts a new transaction. Finishes when object reconfigured.
        Dim doc = gvDiagram.Document
        doc.StartTransaction()

        ' Make a new MDTGoNode of the right class
        Dim newnode = MakeDiagramWNNode(entity)
        AddHandler newnode.EntityPropertyChanged, AddressOf node_EntityPropertyChanged

        ' Add it to the graph (to establish Diagram and Microgrid)
        doc.Add(newnode)
        doc.FinishTransaction("inserted node " + newnode.Text)

        Return newnode

    End Function

    ''' <summary>
    ''' Picks the diagram node class from the runtime type of mgNode.MGNode. On a results diagram,
    ''' each branch also fetches statistics from _mgr; otherwise the statistics argument stays
    ''' Nothing, and isResults tells the node constructor which case it is in.
    ''' </summary>
    Private Function MakeDiagramMGNode(ByVal mgNode As Microgrid.GNode) As MDTGoNode

        Dim diagramNode As MDTGoNode

        Dim isResults = Me.IsResultsDiagram

        Select Case True

            Case TypeOf mgNode.MGNode Is Bus
                Dim bus = DirectCast(mgNode.MGNode, Bus)
                Dim busStatistics As BusStatistics
                ' busStatistics is left Nothing unless this is a results diagram.
                If isResults Then busStatistics = _mgr.BusRealization(bus).BusStatistics
                diagramNode = New BusDiagramNode(bus, gvDiagram, isResults, busStatistics)

            Case Else

                ' Each MakeMGNode call gets one entity type, its specification and statistics
                ' lookups, and a constructor; a Nothing result sends the chain on to the next
                ' type. The first match wins, so the order of these checks decides the node class
                ' for an entity that fits more than one.
                Dim switchNode = Me.MakeMGNode(Of Switch, SwitchSpec, UnreliableOperableStatistics) _
                               (mgNode.MGNode, mgNode,
                                    Function(rlz, ent) rlz.GetSwitchSpecification(ent),
                                    Function(rlz, ent) rlz.SwitchStatistics(ent),
                                    Function(e, v, r, sp, st) New SwitchDiagramNode(e, v, r, sp, st))
                If switchNode IsNot Nothing Then Return switchNode

                Dim meterNode = Me.MakeMGNode(Of Transformer, TransformerSpec, CapacityLimitedUnreliableOperablePowerflowStatistics) _
                               (mgNode.MGNode, mgNode,
                                    Function(rlz, ent) rlz.GetTransformerSpecification(ent),
                                    Function(rlz, ent) rlz.TransformerStatistics(ent),
                                    Function(e, v, r, sp, st) New TransformerDiagramNode(e, v, r, sp, st))
                If meterNode IsNot Nothing Then Return meterNode

                ' Generators, batteries, UPS units and inverters are looked up through the
                ' realization of the bus the entity belongs to; switches, transformers and tanks
                ' use the top-level realization.
                Dim generatorNode = Me.MakeMGNode(Of DieselGenerator, DieselGeneratorSpec, FuelBasedGeneratorStatistics) _
                                 (mgNode.MGNode, mgNode,
                                    Function(rlz, ent) rlz.BusRealization(ent.Bus).GetDieselGeneratorSpecification(ent),
                                    Function(rlz, ent) rlz.BusRealization(ent.Bus).DieselGeneratorStatistics(ent),
                                    Function(e, v, r, sp, st) New DieselGeneratorDiagramNode(e, v, r, sp, st))
                If generatorNode IsNot Nothing Then Return generatorNode

                ' Load sections are built directly, with statistics from their bus's realization
                ' and no specification lookup.
                If TypeOf mgNode.MGNode Is LoadSection Then
                    Dim asection = DirectCast(mgNode.MGNode, LoadSection)
                    Dim nsection As LoadSectionStatistics
                    If isResults Then nsection = _mgr.BusRealization(asection.Bus).LoadSectionStatistics(asection)
                    diagramNode = New LoadSectionDiagramNode(asection, gvDiagram, isResults, nsection)
                    Return diagramNode
                End If

                Dim propaneGeneratorNode = Me.MakeMGNode(Of PropaneGenerator, PropaneGeneratorSpec, FuelBasedGeneratorStatistics) _
                                         (mgNode.MGNode, mgNode,
                                            Function(rlz, ent) rlz.BusRealization(ent.Bus).GetPropaneGeneratorSpecification(ent),
                                            Function(rlz, ent) rlz.BusRealization(ent.Bus).PropaneGeneratorStatistics(ent),
                                            Function(e, v, r, sp, st) New PropaneGeneratorDiagramNode(e, v, r, sp, st))
                If propaneGeneratorNode IsNot Nothing Then Return propaneGeneratorNode

                Dim dieselTankNode = Me.MakeMGNode(Of DieselTank, DieselTankSpec, DieselTankStatistics) _
                                    (mgNode.MGNode, mgNode,
                                       Function(rlz, ent) rlz.GetDieselTankSpecification(ent),
                                       Function(rlz, ent) rlz.DieselTankStatistics(ent),
                                       Function(e, v, r, sp, st) New DieselTankDiagramNode(e, v, r, sp, st))
                If dieselTankNode IsNot Nothing Then Return dieselTankNode

                Dim propaneTankNode = Me.MakeMGNode(Of PropaneTank, PropaneTankSpec, PropaneTankStatistics) _
                                    (mgNode.MGNode, mgNode,
                                       Function(rlz, ent) rlz.GetPropaneTankSpecification(ent),
                                       Function(rlz, ent) rlz.PropaneTankStatistics(ent),
                                       Function(e, v, r, sp, st) New PropaneTankDiagramNode(e, v, r, sp, st))
                If propaneTankNode IsNot Nothing Then Return propaneTankNode

                Dim ng_Generator = Me.MakeMGNode(Of NaturalGasGenerator, NaturalGasGeneratorSpec, FuelBasedGeneratorStatistics) _
                                 (mgNode.MGNode, mgNode,
                                    Function(rlz, ent) rlz.BusRealization(ent.Bus).GetNaturalGasGeneratorSpecification(ent),
                                    Function(rlz, ent) rlz.BusRealization(ent.Bus).NaturalGasGeneratorStatistics(ent),
                                    Function(e, v, r, sp, st) New NaturalGasGeneratorDiagramNode(e, v, r, sp, st))
                If ng_Generator IsNot Nothing Then Return ng_Generator

                Dim solarNode = Me.MakeMGNode(Of SolarGenerator, SolarGeneratorSpec, RenewableGeneratorStatistics) _
                              (mgNode.MGNode, mgNode,
                                 Function(rlz, ent) rlz.BusRealization(ent.Bus).GetSolarGeneratorSpecification(ent),
                                 Function(rlz, ent) rlz.BusRealization(ent.Bus).SolarGeneratorStatistics(ent),
                                 Function(e, v, r, sp, st) New SolarGeneratorDiagramNode(e, v, r, sp, st))
                If solarNode IsNot Nothing Then Return solarNode

                Dim batteryNode = Me.MakeMGNode(Of Battery, BatterySpec, BatteryStatistics) _
                                (mgNode.MGNode, mgNode,
                                   Function(rlz, ent) rlz.BusRealization(ent.Bus).GetBatterySpecification(ent),
                                   Function(rlz, ent) rlz.BusRealization(ent.Bus).BatteryStatistics(ent),
                                   Function(e, v, r, sp, st) New BatteryDiagramNode(e, v, r, sp, st))
                If batteryNode IsNot Nothing Then Return batteryNode

                Dim windNode = Me.MakeMGNode(Of WindGenerator, WindGeneratorSpec, RenewableGeneratorStatistics) _
                             (mgNode.MGNode, mgNode,
                                Function(rlz, ent) rlz.BusRealization(ent.Bus).GetWindGeneratorSpecification(ent),
                                Function(rlz, ent) rlz.BusRealization(ent.Bus).WindGeneratorStatistics(ent),
                                Function(e, v, r, sp, st) New WindGeneratorDiagramNode(e, v, r, sp, st))
                If windNode IsNot Nothing Then Return windNode

                Dim hydroNode = Me.MakeMGNode(Of HydroGenerator, HydroGeneratorSpec, RenewableGeneratorStatistics) _
                              (mgNode.MGNode, mgNode,
                                 Function(rlz, ent) rlz.BusRealization(ent.Bus).GetHydroGeneratorSpecification(ent),
                                 Function(rlz, ent) rlz.BusRealization(ent.Bus).HydroGeneratorStatistics(ent),
                                 Function(e, v, r, sp, st) New HydroGeneratorDiagramNode(e, v, r, sp, st))
                If hydroNode IsNot Nothing Then Return hydroNode

                Dim upsNode = Me.MakeMGNode(Of UninterruptiblePowerSupply, UPSSpec, BatteryStatistics) _
                            (mgNode.MGNode, mgNode,
                               Function(rlz, ent) rlz.BusRealization(ent.Bus).GetUPSSpecification(ent),
                               Function(rlz, ent) rlz.BusRealization(ent.Bus).UPSStatistics(ent),
                               Function(e, v, r, sp, st) New UPSDiagramNode(e, v, r, sp, st))
                If upsNode IsNot Nothing Then Return upsNode

                ' Plain nodes take their statistics straight from _mgr.
                If TypeOf mgNode.MGNode Is Node Then
                    Dim gnode = DirectCast(mgNode.MGNode, Node)
                    Dim nodeStatistics As NodeStatistics
                    If isResults Then nodeStatistics = _mgr.NodeStatistics(gnode)
                    diagramNode = New NodeDiagramNode(gnode, gvDiagram, isResults, nodeStatistics)
                    Return diagramNode
                End If

                Dim inverterNode = Me.MakeMGNode(Of Inverter, InverterSpec, UnreliableStatistics) _
                                 (mgNode.MGNode, mgNode,
                                    Function(rlz, ent) rlz.BusRealization(ent.Bus).GetInverterSpecification(ent),
                                    Function(rlz, ent) rlz.BusRealization(ent.Bus).InverterStatistics(ent),
                                    Function(e, v, r, sp, st) New InverterDiagramNode(e, v, r, sp, st))
                If inverterNode IsNot Nothing Then Return inverterNode


                If TypeOf mgNode.MGNode Is ThermalLoad Then
                    Dim thermalloadNode = DirectCast(mgNode.MGNode, ThermalLoad)
                    ' Initialised explicitly, but it stays Nothing outside results diagrams, like
                    ' the other statistics locals.
                    Dim loadNodeState As ThermalLoadStatistics = Nothing
                    If isResults Then loadNodeState = _mgr.ThermalLoadStatistics(thermalloadNode)
                    diagramNode = New ThermalLoadDiagramNode(thermalloadNode, gvDiagram, isResults, loadNodeState)
                    Return diagramNode
                End If

                ' No branch matched, so a placeholder is built, read-only on results diagrams and
                ' with the tooltip argument left at its empty default. A blank node is wrapped
                ' itself; any other entity is represented by myMicrogrid.
                If TypeOf mgNode.MGNode Is Microgrid.BlankNode Then
                    diagramNode = MakeNullDiagramNode(DirectCast(mgNode.MGNode, Microgrid.BlankNode), , isResults)
                Else
                    diagramNode = MakeNullDiagramNode(myMicrogrid, , isResults)

                End If

        End Select

        ' Only the Bus branch and the placeholder branch reach this point; every other match has
        ' already returned.
        Return diagramNode

    End Function

    ''' <summary>
    ''' Water-network entities only get placeholders: a blank node is wrapped directly and anything
    ''' else is represented by myMicrogrid. readOnly keeps its default of False here, whatever the
    ''' diagram type.
    ''' </summary>
    Private Function MakeDiagramWNNode(ByVal wnNode As WaterNetwork.GNode) As MDTGoNode

        Dim diagramNode As MDTGoNode

        If TypeOf wnNode.WNNode Is WaterNetwork.BlankNode Then
            diagramNode = MakeNullDiagramNode(DirectCast(wnNode.WNNode, WaterNetwork.BlankNode))
        Else
            diagramNode = MakeNullDiagramNode(myMicrogrid)

        End If
        Return diagramNode

    End Function


    ''' <summary>
    ''' The four overloads differ only in what the placeholder is bound to and whether it is a
    ''' NullDiagramNode or a NullWaterDiagramNode; each registers the location handler before
    ''' returning.
    ''' </summary>
    Private Function MakeNullDiagramNode(ByVal forMG As Microgrid, Optional ByVal toolTip As String = "", Optional ByVal [readOnly] As Boolean = False) As NullDiagramNode
        Dim ndn = New NullDiagramNode(forMG, gvDiagram, toolTip, [readOnly])
        AddNullNodeHandlers(ndn)
        Return ndn
    End Function

    Private Function MakeNullDiagramNode(ByVal forWN As WaterNetwork, Optional ByVal toolTip As String = "", Optional ByVal [readOnly] As Boolean = False) As NullWaterDiagramNode
        Dim ndn = New NullWaterDiagramNode(forWN, gvDiagram, toolTip, [readOnly])
        AddNullNodeHandlers(ndn)
        Return ndn
    End Function

    Private Function MakeNullDiagramNode(ByVal forBN As Microgrid.BlankNode, Optional ByVal toolTip As String = "", Optional ByVal [readOnly] As Boolean = False) As NullDiagramNode
        Dim ndn = New NullDiagramNode(forBN, gvDiagram, toolTip, [readOnly])
        AddNullNodeHandlers(ndn)
        Return ndn
    End Function

    Private Function MakeNullDiagramNode(ByVal forBN As WaterNetwork.BlankNode, Optional ByVal toolTip As String = "", Optional ByVal [readOnly] As Boolean = False) As NullWaterDiagramNode
        Dim ndn = New NullWaterDiagramNode(forBN, gvDiagram, toolTip, [readOnly])
        AddNullNodeHandlers(ndn)
        Return ndn
    End Function

    Private Sub AddNullNodeHandlers(ByVal forNode As NullDiagramNode)
        ' DirectCast requires the node's BlankNode to be a SiteNodeEntity and throws
        ' InvalidCastException otherwise; its ChangedLocation event is then routed to
        ' node_ChangedLocation.
        AddHandler DirectCast(forNode.BlankNode, SiteNodeEntity).ChangedLocation, AddressOf node_ChangedLocation
    End Sub

#End Region

End Class
