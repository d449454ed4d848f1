Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' The helpers the node classes build their connection and drop rules from: the standard
''' answers and messages, the bus-asset and intermediate-asset tests, and the model changes made
''' by drops, replacements and connections, each recorded in one undo pack.
''' </summary>
Partial Public MustInherit Class MDTGoNode

#Region "Standard Answers"

    ''' <summary>Every drop effect allowed, with the shared empty log.</summary>
    Public Shared Function AllowAllPair() As Pair(Of DragDropEffects, Log)
        Return Common.Util.UtilFuncs.MakePair(DragDropEffects.All, EMPTY_LOG)
    End Function

    ''' <summary>
    ''' A drop with Shift held asks for a copy, which replaces the node's entity with the
    ''' dropped item.
    ''' </summary>
    Public Shared Function IsCopyAction(evt As DragEventArgs) As Boolean
        Return UtilFuncs.GetSpecifiedEffect(evt) = DragDropEffects.Copy
    End Function

    Protected Shared Function GetAllowedDropLog(effect As DragDropEffects, Optional l As Log = Nothing) As Pair(Of DragDropEffects, Log)
        Return Common.Util.UtilFuncs.MakePair(effect, If(l, EMPTY_LOG))
    End Function

    ''' <summary>
    ''' The drop is allowed with the given effects only when <see cref="IsDropEnabled"/> allows
    ''' drops at all; otherwise its refusal is returned.
    ''' </summary>
    Protected Function DropEnabledOnlyTest(Optional allowedEffect As DragDropEffects = DragDropEffects.All) As Pair(Of DragDropEffects, Log)
        Dim enabled As Pair(Of DragDropEffects, Log) = IsDropEnabled
        If enabled.First = DragDropEffects.None Then Return enabled
        Return GetAllowedDropLog(allowedEffect, enabled.Second)
    End Function

    ''' <summary>
    ''' A copy of an item of this node's own type would replace the entity with the same kind, so
    ''' it is refused; any other drop only needs the node to take drops.
    ''' </summary>
    Protected Function CanCopyOrReplaceOnSameTest(evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then Return RejectReplaceWithSame(evt)
        Return DropEnabledOnlyTest()
    End Function

    Protected Function RejectReplaceWithSame(evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeNonePair(Common.Util.UtilFuncs.FirstCharUpper(AorAnEntityType) & " cannot be drop-replaced with another " &
                                      EntityType & ".")
    End Function

    Protected Function MakeNoReplaceAllowedPair(droppable As DroppableDiagramItemRep) As Pair(Of DragDropEffects, Log)
        Dim ent As IEntity = GetEntity()
        Return UtilFuncs.MakeNonePair(Common.Util.UtilFuncs.FirstCharUpper(droppable.AorAnEntityType) & " cannot drop-replace " &
                                      If(ent Is Nothing, AorAnEntityType, ent.GetTypeAndIDString()) & ".")
    End Function

    Public Shared Function MakeNoDropOnOptionNode(ent As IEntity) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeNonePair(Common.Util.UtilFuncs.FirstCharUpper(ent.GetTypeAndIDString()) &
                                      " is not enabled for dropping because it is part of a design option.")
    End Function

    Public Shared Function GetRejectUnconnectableTypes(node1 As MDTGoNode, node2 As MDTGoNode) As Log
        Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(node1.AorAnEntityType) & " cannot be connected to " &
                                          node2.AorAnEntityType & ".")
    End Function

    Public Shared Function GetRejectUnconnectableTypes(node As MDTGoNode, droppable As DroppableDiagramItemRep) As Log
        Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(droppable.AorAnEntityType) & " cannot be connected to " &
                                          node.AorAnEntityType & ".")
    End Function

    Public Shared Function GetRejectSelfConnectLog(node As MDTGoNode) As Log
        Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(node.AorAnEntityType) & " cannot be connected directly to itself.")
    End Function

    Public Shared Function GetRejectSameTypeConnectLog(node As MDTGoNode) As Log
        Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(node.AorAnEntityType) & " cannot be connected directly to another of its kind.")
    End Function

    ''' <summary>
    ''' Entities of two different complex design options cannot be joined: each option's
    ''' realizations are chosen on their own, so the link would exist in only some of them.
    ''' </summary>
    Public Shared Function TestConnectionForComplexOptions(thisNode As MDTGoNode, other As MDTGoNode, Optional errLog As Log = Nothing) As Log
        Dim result As New Log
        Dim myOpt As IComplexOption = thisNode.EntityComplexOption
        Dim otherOpt As IComplexOption = If(other Is Nothing, Nothing, other.EntityComplexOption)
        If myOpt IsNot Nothing AndAlso otherOpt IsNot Nothing AndAlso myOpt IsNot otherOpt Then
            result.AddEntry(LogCategories.Error,
                            Common.Util.UtilFuncs.FirstCharUpper(thisNode.GetEntity().GetTypeAndIDString()) & " of " & myOpt.GetTypeAndIDString() &
                            " cannot be connected to " & other.GetEntity().GetTypeAndIDString() & " of " & otherOpt.GetTypeAndIDString() &
                            " because they belong to different complex design options.", Nothing)
        End If
        If errLog IsNot Nothing Then errLog.Merge(result)
        Return result
    End Function

#End Region

#Region "Undo Packs"

    Private Shared Function DescribeItem(item As Object) As String
        Dim asRep As DroppableDiagramItemRep = TryCast(item, DroppableDiagramItemRep)
        If asRep IsNot Nothing Then Return asRep.AorAnEntityType
        Dim asEnt As IEntity = TryCast(item, IEntity)
        If asEnt IsNot Nothing Then Return asEnt.GetTypeAndIDString()
        Return If(item Is Nothing, "nothing", item.ToString())
    End Function

    ''' <summary>The pack of a drop that adds a new item beside an existing one and links them.</summary>
    Public Shared Function MakeDropOnOtherUndoPack(dropped As Object, droppedOn As Object,
                                                   Optional behav As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Sequential) As UndoPack
        Return New UndoPack("Drop new " & DescribeItem(dropped) & " onto " & DescribeItem(droppedOn), behav)
    End Function

    ''' <summary>The pack of a drop that creates an item the dropped-on one uses, such as a load.</summary>
    Public Shared Function MakeDropCreateUndoPack(created As Object, forItem As Object,
                                                  Optional behav As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Sequential) As UndoPack
        Return New UndoPack("Create new " & DescribeItem(created) & " for " & DescribeItem(forItem), behav)
    End Function

    ''' <summary>The pack of a copy drop that replaces one item with another.</summary>
    Public Shared Function MakeReplacementUndoPack(replaced As Object, replacement As Object) As UndoPack
        Return New UndoPack("Replace " & DescribeItem(replaced) & " with " & DescribeItem(replacement), ICompoundUndoable.BehaviorType.Sequential)
    End Function

#End Region

#Region "Bus Asset and Intermediate Tests"

    ''' <summary>All the paths of the entity's microgrid, built fresh.</summary>
    Private Shared Function PathsOf(ent As IMicrogridEntity) As IEnumerable(Of Path)
        If ent Is Nothing OrElse ent.Microgrid Is Nothing Then Return New System.Collections.Generic.List(Of Path)
        Return ent.Microgrid.BuildAllPaths(False)
    End Function

    ''' <summary>
    ''' The bus a drop or connection on an intermediate asset lands on: a bus asset's own bus,
    ''' otherwise the single bus the asset connects to, or Nothing when there is none or several.
    ''' </summary>
    Protected Shared Function FindLandingBus(onEnt As IMicrogridEntity) As Bus
        If onEnt Is Nothing Then Return Nothing
        Dim asBus As Bus = TryCast(onEnt, Bus)
        If asBus IsNot Nothing Then Return asBus
        Dim busEnt As IBusEntity = TryCast(onEnt, IBusEntity)
        If busEnt IsNot Nothing AndAlso busEnt.Bus IsNot Nothing Then Return busEnt.Bus
        Return MDT.UtilFuncs.FindSinglyConnectedBus(Of IMicrogridEntity)(onEnt, PathsOf(onEnt))
    End Function

    ''' <summary>
    ''' The busses a bus asset reaches through the microgrid's paths (lines); the bus that owns the
    ''' asset counts only when a path joins them (strict), so an asset not yet linked may be.
    ''' </summary>
    Private Shared Function BussesOnPaths(asset As IUniquelyIdentified, pths As IEnumerable(Of Path)) As ICollection(Of Bus)
        Return MDT.UtilFuncs.FindAllConnectedBusses(MDT.UtilFuncs.FindAllPaths(asset, pths), True)
    End Function

    ''' <summary>
    ''' A bus asset joins one bus. It may be linked to the bus unless it is already connected to
    ''' that bus or to another one.
    ''' </summary>
    Protected Function TestBusAssetCanBeConnectedToBus(Of AssetT As {IBusEntity, IMicrogridNode})(asset As AssetT, other As BusDiagramNode) As Log
        If asset Is Nothing OrElse other Is Nothing Then Return EMPTY_LOG
        Dim toBus As Bus = other.Bus
        Dim connected As ICollection(Of Bus) = BussesOnPaths(asset, PathsOf(asset))
        If connected IsNot Nothing AndAlso connected.Contains(toBus) Then
            Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(asset.GetTypeAndIDString()) & " is already connected to " & toBus.GetTypeAndIDString() & ".")
        End If
        If connected IsNot Nothing AndAlso connected.Count > 0 Then
            Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(asset.GetTypeAndIDString()) & " is already connected to " &
                                              connected.First().GetTypeAndIDString() & " and can be connected to only one bus.")
        End If
        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' A terminal bus asset may be linked to an intermediate asset (switch, transformer,
    ''' inverter) when it is not yet connected to a bus and the intermediate is not already on
    ''' the path of another terminal asset; with allowReplaceWithSame, an existing terminal asset
    ''' of the same type does not block it.
    ''' </summary>
    Protected Function TestCanConnectBusAssetToIntermediate(Of AssetT As {IBusEntity, IMicrogridNode}, IntT As IMicrogridEntity)(
                        asset As AssetT, intermediate As IntT, Optional allowReplaceWithSame As Boolean = True) As Log
        If asset Is Nothing OrElse intermediate Is Nothing Then Return EMPTY_LOG
        Dim pths As IEnumerable(Of Path) = PathsOf(asset)
        Dim connected As ICollection(Of Bus) = BussesOnPaths(asset, pths)
        If connected IsNot Nothing AndAlso connected.Count > 0 Then
            Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(asset.GetTypeAndIDString()) & " is already connected to " &
                                              connected.First().GetTypeAndIDString() & " and can be connected to only one bus.")
        End If
        For Each term As IMicrogridNode In MDT.UtilFuncs.FindConnectedTerminalAssets(Of IMicrogridEntity)(intermediate, pths, asset)
            If allowReplaceWithSame AndAlso term.GetType() Is asset.GetType() Then Continue For
            Return MDT.UtilFuncs.MakeErrorLog("Cannot connect " & asset.GetTypeAndIDString() & " to " & intermediate.GetTypeAndIDString() &
                                              " because " & intermediate.StringID & " is already on the path of " & term.GetTypeAndIDString() & ".")
        Next
        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' Two intermediate assets may be linked unless both are already on paths of terminal assets,
    ''' which the link would join into one path with two terminals.
    ''' </summary>
    Protected Function TestCanConnectIntermediateToIntermediate(other As MDTGoNode) As Log
        If other Is Me Then Return GetRejectSelfConnectLog(Me)
        Dim myEnt As IMicrogridEntity = TryCast(GetEntity(), IMicrogridEntity)
        Dim otherEnt As IMicrogridEntity = TryCast(other.GetEntity(), IMicrogridEntity)
        If myEnt Is Nothing OrElse otherEnt Is Nothing Then Return EMPTY_LOG
        Dim pths As IEnumerable(Of Path) = PathsOf(myEnt)
        Dim myTerms As IEnumerable(Of IMicrogridNode) = MDT.UtilFuncs.FindConnectedTerminalAssets(Of IMicrogridEntity)(myEnt, pths)
        Dim otherTerms As IEnumerable(Of IMicrogridNode) = MDT.UtilFuncs.FindConnectedTerminalAssets(Of IMicrogridEntity)(otherEnt, pths)
        If myTerms.Any() AndAlso otherTerms.Any() Then
            Return MDT.UtilFuncs.MakeErrorLog("Cannot connect " & myEnt.GetTypeAndIDString() & " to " & otherEnt.GetTypeAndIDString() &
                                              " because both are already on paths of terminal assets (" & myTerms.First().GetTypeAndIDString() &
                                              " and " & otherTerms.First().GetTypeAndIDString() & ").")
        End If
        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' An intermediate asset may be linked to a bus it is not yet linked to; an inverter joins a
    ''' single bus.
    ''' </summary>
    Protected Function CheckIntermediateAssetCanBeConnectedToBus(Of IntT As IMicrogridNode)(intermediate As IntT, other As BusDiagramNode) As Log
        If intermediate Is Nothing OrElse other Is Nothing Then Return EMPTY_LOG
        Dim toBus As Bus = other.Bus
        For Each lnInfo As Pair(Of Line, Boolean) In MDT.UtilFuncs.FindAttachedLines(intermediate)
            If lnInfo.First.OtherNode(intermediate) Is toBus Then
                Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(intermediate.GetTypeAndIDString()) & " is already connected to " &
                                                  toBus.GetTypeAndIDString() & ".")
            End If
        Next
        If TypeOf intermediate Is Inverter Then
            Dim connected As IReadOnlyCollection(Of Bus) = MDT.UtilFuncs.FindAllConnectedBusses(Of IMicrogridEntity)(intermediate, PathsOf(intermediate))
            If connected IsNot Nothing AndAlso connected.Count > 0 Then
                Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(intermediate.GetTypeAndIDString()) & " is already connected to " &
                                                  connected.First().GetTypeAndIDString() & " and can be connected to only one bus.")
            End If
        End If
        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' A bus asset dropped on an intermediate asset goes onto the one bus the intermediate
    ''' connects to, so that bus must exist.
    ''' </summary>
    Protected Function TestConnectedToSingleBus(Of IntT As IMicrogridEntity)(intermediate As IntT, dropType As String, Optional dtIsAcronym As Boolean = False) As Pair(Of DragDropEffects, Log)
        Dim enabled As Pair(Of DragDropEffects, Log) = IsDropEnabled
        If enabled.First = DragDropEffects.None Then Return enabled
        If FindLandingBus(intermediate) Is Nothing Then
            Return UtilFuncs.MakeNonePair(Common.Util.UtilFuncs.FirstCharUpper(Common.Util.UtilFuncs.MakeAorAnPhrase(dropType, dtIsAcronym)) &
                                          " cannot be dropped on " & intermediate.GetTypeAndIDString() & " because it is not connected to a single bus.")
        End If
        Return AllowAllPair()
    End Function

    ''' <summary>
    ''' A terminal bus asset dropped on this intermediate asset either replaces it (copy), taking
    ''' its place on the bus it connects to, or is added beside it and linked to it; both need
    ''' the intermediate to connect to a single bus. A linked asset also needs the intermediate
    ''' to be off the paths of other terminal assets, unless allowOnAssetPath; loads (isLoad) may
    ''' share a path that holds a UPS.
    ''' </summary>
    Protected Function TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable As DroppableDiagramItemRep, evt As DragEventArgs, dropType As String,
                                                                          Optional isLoad As Boolean = False,
                                                                          Optional allowOnAssetPath As Boolean = False) As Pair(Of DragDropEffects, Log)
        Dim enabled As Pair(Of DragDropEffects, Log) = IsDropEnabled
        If enabled.First = DragDropEffects.None Then Return enabled
        Dim myEnt As IMicrogridEntity = TryCast(GetEntity(), IMicrogridEntity)
        If myEnt Is Nothing Then Return RejectUnconnectable(droppable)
        Dim dropPhrase As String = Common.Util.UtilFuncs.FirstCharUpper(Common.Util.UtilFuncs.MakeAorAnPhrase(dropType, droppable.EntityTypeIsAcronym))
        If FindLandingBus(myEnt) Is Nothing Then
            Return UtilFuncs.MakeNonePair(dropPhrase & " cannot be dropped on " & myEnt.GetTypeAndIDString() & " because it is not connected to a single bus.")
        End If
        If IsCopyAction(evt) OrElse allowOnAssetPath Then Return AllowAllPair()
        Dim pths As IEnumerable(Of Path) = PathsOf(myEnt)
        For Each term As IMicrogridNode In MDT.UtilFuncs.FindConnectedTerminalAssets(Of IMicrogridEntity)(myEnt, pths)
            If isLoad AndAlso TypeOf term Is UninterruptiblePowerSupply Then Continue For
            Return UtilFuncs.MakeNonePair(dropPhrase & " cannot be linked to " & myEnt.GetTypeAndIDString() & " because " & myEnt.StringID &
                                          " is already on the path of " & term.GetTypeAndIDString() & ".")
        Next
        Return AllowAllPair()
    End Function

    ''' <summary>True when the entity is on a path that holds a terminal asset, or on a path related to one.</summary>
    Protected ReadOnly Property IsOnAssetPathOrRelated As Boolean
        Get
            Dim myEnt As IMicrogridEntity = TryCast(GetEntity(), IMicrogridEntity)
            If myEnt Is Nothing Then Return False
            Dim terms As IEnumerable(Of IMicrogridNode) = MDT.UtilFuncs.FindConnectedOrRelatedTerminalAssets(Of IMicrogridEntity)(myEnt, PathsOf(myEnt))
            Return terms IsNot Nothing AndAlso terms.Any()
        End Get
    End Property

    ''' <summary>
    ''' Replacing a bus asset with a bus or node keeps the asset's links; it only needs the node
    ''' to take drops.
    ''' </summary>
    Protected Function TestDropReplaceBusAssetWithNode(Of AssetT As IBusEntity)(asset As AssetT, droppable As DroppableDiagramItemRep) As Pair(Of DragDropEffects, Log)
        Return DropEnabledOnlyTest()
    End Function

    ''' <summary>
    ''' A bus or node linked to a bus asset becomes its bus, so the asset must not be connected to
    ''' a bus already.
    ''' </summary>
    Protected Function TestDropEffect(Of AssetT As {IBusEntity, IMicrogridNode})(asset As AssetT) As Pair(Of DragDropEffects, Log)
        Dim enabled As Pair(Of DragDropEffects, Log) = IsDropEnabled
        If enabled.First = DragDropEffects.None Then Return enabled
        Dim connected As ICollection(Of Bus) = BussesOnPaths(asset, PathsOf(asset))
        If connected IsNot Nothing AndAlso connected.Count > 0 Then
            Return UtilFuncs.MakeNonePair(Common.Util.UtilFuncs.FirstCharUpper(asset.GetTypeAndIDString()) & " is already connected to " &
                                          connected.First().GetTypeAndIDString() & " and can be connected to only one bus.")
        End If
        Return AllowAllPair()
    End Function

    ''' <summary>
    ''' Copies (replacements) of this bus asset with another one are allowed whenever the node
    ''' takes drops; any other drop is left to allowFunc, the rule of the base class.
    ''' </summary>
    Protected Function TestAllowability(Of DropRepT As DroppableDiagramItemRep)(droppable As DropRepT, evt As DragEventArgs,
                                                                                allowFunc As Func(Of DropRepT, DragEventArgs, Pair(Of DragDropEffects, Log))) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then Return DropEnabledOnlyTest()
        Return allowFunc(droppable, evt)
    End Function

#End Region

#Region "Fuel and Thermal Links"

    ''' <summary>
    ''' A thermal load links to one fossil generator, and a fossil generator serves one thermal
    ''' load; while a link is being re-attached the generator side is not checked.
    ''' </summary>
    Protected Function TestForThermalLineConnection(other As MDTGoNode) As Log
        Dim loadNode As ThermalLoadDiagramNode = If(TryCast(Me, ThermalLoadDiagramNode), TryCast(other, ThermalLoadDiagramNode))
        Dim genNode As MDTGoNode = If(TypeOf Me Is ThermalLoadDiagramNode, other, Me)
        If loadNode Is Nothing OrElse genNode Is Nothing OrElse genNode Is loadNode Then Return GetRejectUnconnectableTypes(Me, other)
        Dim genLoad As ThermalLoad
        Dim gen As IEntity = genNode.GetEntity()
        Select Case True
            Case TypeOf genNode Is DieselGeneratorDiagramNode : genLoad = DirectCast(genNode, DieselGeneratorDiagramNode).DieselGenerator.ThermalLoad
            Case TypeOf genNode Is PropaneGeneratorDiagramNode : genLoad = DirectCast(genNode, PropaneGeneratorDiagramNode).PropaneGenerator.ThermalLoad
            Case TypeOf genNode Is NaturalGasGeneratorDiagramNode : genLoad = DirectCast(genNode, NaturalGasGeneratorDiagramNode).NaturalGasGenerator.ThermalLoad
            Case Else : Return MDT.UtilFuncs.MakeErrorLog("Thermal loads can only be connected to fossil generators.")
        End Select
        If genLoad Is Nothing OrElse ThermalLoadDiagramNode.IsRelinkingGenerator Then Return EMPTY_LOG
        If genLoad Is loadNode.ThermalLoad Then
            Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(gen.GetTypeAndIDString()) & " is already connected to " & genLoad.GetTypeAndIDString() & ".")
        End If
        Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(gen.GetTypeAndIDString()) & " is already connected to " & genLoad.GetTypeAndIDString() &
                                          " and cannot be connected to more than one.")
    End Function

    ''' <summary>
    ''' A fuel tank links to generators burning its fuel: diesel tanks to diesel generators,
    ''' propane tanks to propane generators; a tank joins each generator once.
    ''' </summary>
    Protected Function TestForDieselFuelLineConnection(other As MDTGoNode) As Log
        Dim tank As IUniquelyIdentified, genNode As MDTGoNode
        If TypeOf Me Is DieselTankDiagramNode OrElse TypeOf Me Is PropaneTankDiagramNode Then
            tank = TryCast(GetEntity(), IUniquelyIdentified) : genNode = other
        Else
            tank = TryCast(other.GetEntity(), IUniquelyIdentified) : genNode = Me
        End If
        Dim dGen As DieselGeneratorDiagramNode = TryCast(genNode, DieselGeneratorDiagramNode)
        Dim pGen As PropaneGeneratorDiagramNode = TryCast(genNode, PropaneGeneratorDiagramNode)
        Dim hasTank As Boolean
        If TypeOf tank Is DieselTank AndAlso dGen IsNot Nothing Then
            hasTank = dGen.DieselGenerator.Tanks.ContainsKey(tank.GUID)
        ElseIf TypeOf tank Is PropaneTank AndAlso pGen IsNot Nothing Then
            hasTank = pGen.PropaneGenerator.Tanks.ContainsKey(tank.GUID)
        Else
            Return GetRejectUnconnectableTypes(Me, other)
        End If
        If Not hasTank Then Return EMPTY_LOG
        Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(Common.Entities.UtilFuncs.GetTypeAndIDString(tank)) & " is already connected to " &
                                          genNode.GetEntity().GetTypeAndIDString() & ".")
    End Function

    Protected Function TestForPropaneFuelLineConnection(other As MDTGoNode) As Log
        Return TestForDieselFuelLineConnection(other)
    End Function

#End Region

#Region "Model Changes"

    ''' <summary>
    ''' Moves a bus asset into another bus's collection of its kind, recorded in undos.
    ''' </summary>
    Protected Shared Sub MoveBusEntity(ent As IBusEntity, toBus As Bus, undos As IUndoPack)
        If ent Is Nothing OrElse toBus Is Nothing OrElse ent.Bus Is toBus Then Return
        Dim fromBus As Bus = ent.Bus
        Select Case True
            Case TypeOf ent Is Battery : MoveBetween(Of Battery)(ent, fromBus, toBus, Function(b) b.Batteries, undos)
            Case TypeOf ent Is DieselGenerator : MoveBetween(Of DieselGenerator)(ent, fromBus, toBus, Function(b) b.DieselGenerators, undos)
            Case TypeOf ent Is PropaneGenerator : MoveBetween(Of PropaneGenerator)(ent, fromBus, toBus, Function(b) b.PropaneGenerators, undos)
            Case TypeOf ent Is NaturalGasGenerator : MoveBetween(Of NaturalGasGenerator)(ent, fromBus, toBus, Function(b) b.NaturalGasGenerators, undos)
            Case TypeOf ent Is SolarGenerator : MoveBetween(Of SolarGenerator)(ent, fromBus, toBus, Function(b) b.SolarGenerators, undos)
            Case TypeOf ent Is WindGenerator : MoveBetween(Of WindGenerator)(ent, fromBus, toBus, Function(b) b.WindGenerators, undos)
            Case TypeOf ent Is HydroGenerator : MoveBetween(Of HydroGenerator)(ent, fromBus, toBus, Function(b) b.HydroGenerators, undos)
            Case TypeOf ent Is Inverter : MoveBetween(Of Inverter)(ent, fromBus, toBus, Function(b) b.Inverters, undos)
            Case TypeOf ent Is UninterruptiblePowerSupply : MoveBetween(Of UninterruptiblePowerSupply)(ent, fromBus, toBus, Function(b) b.UninterruptiblePowerSupplies, undos)
            Case TypeOf ent Is ILoadSection : MoveBetween(Of ILoadSection)(ent, fromBus, toBus, Function(b) b.LoadSections, undos)
            Case Else : ent.Bus(undos) = toBus
        End Select
    End Sub

    Private Shared Sub MoveBetween(Of T)(ent As Object, fromBus As Bus, toBus As Bus, colOf As Func(Of Bus, IKeyedCollectionWithUndo(Of Guid, T)), undos As IUndoPack)
        Dim item As T = DirectCast(ent, T)
        If fromBus IsNot Nothing Then colOf(fromBus).Remove(item, undos)
        colOf(toBus).Add(item, undos)
    End Sub

    ''' <summary>The new entity takes the voltage level of the one it is dropped on.</summary>
    Public Shared Sub AdoptVoltageLevel(fromEnt As IVoltageNode, toEnt As IVoltageNode, undos As IUndoPack)
        If fromEnt Is Nothing OrElse toEnt Is Nothing Then Return
        toEnt.Voltage(undos) = fromEnt.Voltage
    End Sub

    ''' <summary>
    ''' Links a bus asset to the bus of the node it was connected to: the asset leaves its old
    ''' bus's collection and joins the new bus's, both recorded in undos.
    ''' </summary>
    Protected Sub ExecuteBusAssetConnectToBus(Of AssetT As IBusEntity)(asset As AssetT, busNode As BusDiagramNode, connectingLink As MDTGoLink,
                                                                        removeFunc As Func(Of Bus, AssetT, IUndoPack, Boolean),
                                                                        addFunc As Action(Of Bus, AssetT, IUndoPack),
                                                                        Optional undos As IUndoPack = Nothing)
        If asset Is Nothing OrElse busNode Is Nothing Then Return
        MoveToBus(asset, busNode.Bus, removeFunc, addFunc, undos)
    End Sub

    ''' <summary>
    ''' Links a bus asset to an intermediate asset: the asset moves to the bus the intermediate
    ''' connects to, when there is a single one.
    ''' </summary>
    Protected Sub ExecuteBusAssetConnectToIntermediate(Of AssetT As IBusEntity)(asset As AssetT, intNode As MDTGoNode, connectingLink As MDTGoLink,
                                                                                 removeFunc As Func(Of Bus, AssetT, IUndoPack, Boolean),
                                                                                 addFunc As Action(Of Bus, AssetT, IUndoPack),
                                                                                 Optional undos As IUndoPack = Nothing)
        If asset Is Nothing OrElse intNode Is Nothing Then Return
        Dim intEnt As IMicrogridEntity = TryCast(intNode.GetEntity(), IMicrogridEntity)
        Dim busEnt As IBusEntity = TryCast(intEnt, IBusEntity)
        Dim toBus As Bus = If(busEnt IsNot Nothing AndAlso busEnt.Bus IsNot Nothing, busEnt.Bus,
                              MDT.UtilFuncs.FindSinglyConnectedBus(MDT.UtilFuncs.FindAllPaths(intEnt, PathsOf(intEnt)), asset))
        MoveToBus(asset, toBus, removeFunc, addFunc, undos)
    End Sub

    Private Shared Sub MoveToBus(Of AssetT As IBusEntity)(asset As AssetT, toBus As Bus,
                                                          removeFunc As Func(Of Bus, AssetT, IUndoPack, Boolean),
                                                          addFunc As Action(Of Bus, AssetT, IUndoPack),
                                                          undos As IUndoPack)
        Dim fromBus As Bus = asset.Bus
        If toBus Is Nothing OrElse toBus Is fromBus Then Return
        If fromBus IsNot Nothing Then removeFunc(fromBus, asset, undos)
        addFunc(toBus, asset, undos)
    End Sub

    ''' <summary>
    ''' Links an intermediate asset (switch, inverter, UPS) to a bus: a bus-owned intermediate
    ''' joins that bus, and so does every terminal bus asset on its paths.
    ''' </summary>
    Protected Sub ExecuteConnectIntermediateToBus(Of IntT As IMicrogridEntity)(intermediate As IntT, busNode As BusDiagramNode, connectingLink As MDTGoLink,
                                                                                 Optional undos As IUndoPack = Nothing)
        If intermediate Is Nothing OrElse busNode Is Nothing Then Return
        Dim toBus As Bus = busNode.Bus
        MoveBusEntity(TryCast(intermediate, IBusEntity), toBus, undos)
        For Each term As IMicrogridNode In MDT.UtilFuncs.FindConnectedTerminalBusAssets(MDT.UtilFuncs.FindAllPaths(intermediate, PathsOf(intermediate)))
            MoveBusEntity(TryCast(term, IBusEntity), toBus, undos)
        Next
    End Sub

    ''' <summary>
    ''' Puts a new entity in the place of an old one: it takes the old one's location and lines,
    ''' joins its collection, and the old one leaves its collection, all recorded in undos.
    ''' </summary>
    Private Shared Function ReplaceEntity(Of NewT As IMicrogridNode, OldT As IMicrogridNode)(old As OldT, newEnt As NewT,
                                                                                            fromCol As IKeyedCollectionWithUndo(Of Guid, OldT),
                                                                                            intoCol As IKeyedCollectionWithUndo(Of Guid, NewT),
                                                                                            undos As IUndoPack) As (RealEntity As IMicrogridEntity, UndoPack As IUndoPack)
        If undos Is Nothing Then undos = MakeReplacementUndoPack(old, newEnt)
        newEnt.Location(undos) = old.Location
        AdoptVoltageLevel(TryCast(old, IVoltageNode), TryCast(newEnt, IVoltageNode), undos)
        Dim lines As System.Collections.Generic.List(Of Pair(Of Line, Boolean)) = MDT.UtilFuncs.FindAttachedLines(old)
        intoCol.Add(newEnt, undos)
        MDT.UtilFuncs.ReconnectAllLines(newEnt, lines, undos)
        fromCol.Remove(old, undos)
        Return (newEnt, undos)
    End Function

    ''' <summary>
    ''' Replaces a bus asset with a new item made for the asset's bus.
    ''' </summary>
    Protected Function DoReplaceBusAssetWithOther(Of NewT As IMicrogridNode, OldT As {IBusEntity, IMicrogridNode})(old As OldT,
                                                        makeFunc As Func(Of Bus, NewT),
                                                        fromCol As IKeyedCollectionWithUndo(Of Guid, OldT),
                                                        intoCol As IKeyedCollectionWithUndo(Of Guid, NewT),
                                                        Optional undos As IUndoPack = Nothing) As (RealEntity As IMicrogridEntity, UndoPack As IUndoPack)
        Return ReplaceEntity(old, makeFunc(old.Bus), fromCol, intoCol, undos)
    End Function

    ''' <summary>
    ''' Replaces an entity with a new item made for the entity's microgrid.
    ''' </summary>
    Protected Function DoReplaceWithOtherMG(Of NewT As IMicrogridNode, OldT As IMicrogridNode)(old As OldT,
                                                        makeFunc As Func(Of Microgrid, NewT),
                                                        fromCol As IKeyedCollectionWithUndo(Of Guid, OldT),
                                                        intoCol As IKeyedCollectionWithUndo(Of Guid, NewT),
                                                        Optional undos As IUndoPack = Nothing) As (RealEntity As IMicrogridEntity, UndoPack As IUndoPack)
        Return ReplaceEntity(old, makeFunc(old.Microgrid), fromCol, intoCol, undos)
    End Function

    ''' <summary>
    ''' A copy replaces the entity with the new item; any other drop adds the item beside it and
    ''' links them.
    ''' </summary>
    Protected Function ExecuteDropOrReplaceMG(Of NewT As IMicrogridNode, OldT As IMicrogridNode)(evt As DragEventArgs, onto As ucDiagram, old As OldT,
                                                        makeFunc As Func(Of Microgrid, NewT),
                                                        fromCol As IKeyedCollectionWithUndo(Of Guid, OldT),
                                                        intoCol As IKeyedCollectionWithUndo(Of Guid, NewT),
                                                        Optional undos As IUndoPack = Nothing) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceWithOtherMG(old, makeFunc, fromCol, intoCol, undos)
            Return (res.RealEntity, Nothing, res.UndoPack)
        End If
        Return DoDropOnOtherMG(onto, old, makeFunc, intoCol, undos)
    End Function

    ''' <summary>
    ''' Adds a new microgrid-level item to the target microgrid next to the entity dropped on,
    ''' and links the two by a new line.
    ''' </summary>
    Public Shared Function DoDropOnOtherMG(Of NewT As IMicrogridNode, OnT As IMicrogridNode)(onto As ucDiagram, onEnt As OnT,
                                                        makeFunc As Func(Of Microgrid, NewT),
                                                        intoCol As IKeyedCollectionWithUndo(Of Guid, NewT),
                                                        Optional undos As IUndoPack = Nothing) As (IMicrogridEntity, Line, IUndoPack)
        Dim newEnt As NewT = makeFunc(onto.Microgrid)
        newEnt.Location = UtilFuncs.ComputeDropLocation(newEnt, onEnt, onto.gvDiagram)
        If undos Is Nothing Then undos = MakeDropOnOtherUndoPack(newEnt, onEnt)
        intoCol.Add(newEnt, undos)
        ' A new bus or node linked to a bus asset becomes that asset's bus, at its voltage.
        Dim asBus As Bus = TryCast(newEnt, Bus)
        Dim busEnt As IBusEntity = TryCast(onEnt, IBusEntity)
        If asBus IsNot Nothing AndAlso busEnt IsNot Nothing Then
            AdoptVoltageLevel(TryCast(onEnt, IVoltageNode), asBus, undos)
            MoveBusEntity(busEnt, asBus, undos)
        End If
        Dim ln As Line = MDT.UtilFuncs.InstallLine(onEnt, newEnt, undos)
        Return (newEnt, ln, undos)
    End Function

    ''' <summary>
    ''' Adds a new bus asset beside the entity dropped on, on the bus that entity connects to,
    ''' and links the two by a new line. With no single bus to land on nothing is made.
    ''' </summary>
    Protected Function DoDropOnOtherBusEntity(Of NewT As {IBusEntity, IMicrogridNode}, OnT As IMicrogridNode)(onto As ucDiagram, onEnt As OnT,
                                                        makeFunc As Func(Of Bus, NewT),
                                                        addFunc As Action(Of Bus, NewT, IUndoPack),
                                                        Optional undos As IUndoPack = Nothing) As (IMicrogridEntity, Line, IUndoPack)
        Dim toBus As Bus = FindLandingBus(onEnt)
        If toBus Is Nothing Then Return (Nothing, Nothing, undos)
        Dim newEnt As NewT = makeFunc(toBus)
        newEnt.Location = UtilFuncs.ComputeDropLocation(newEnt, onEnt, onto.gvDiagram)
        If undos Is Nothing Then undos = MakeDropOnOtherUndoPack(newEnt, onEnt)
        AdoptVoltageLevel(TryCast(toBus, IVoltageNode), TryCast(newEnt, IVoltageNode), undos)
        addFunc(toBus, newEnt, undos)
        Dim ln As Line = MDT.UtilFuncs.InstallLine(onEnt, newEnt, undos)
        Return (newEnt, ln, undos)
    End Function

    ''' <summary>
    ''' Puts a new microgrid-level item in the place of this placeholder node: it takes the
    ''' node's location and the lines ending at the placeholder.
    ''' </summary>
    Protected Function DoMGDropReplacement(Of NewT As IMicrogridNode)(onto As ucDiagram, makeFunc As Func(Of Microgrid, NewT),
                                                                      intoCol As IKeyedCollectionWithUndo(Of Guid, NewT)) As (IMicrogridEntity, IUndoPack)
        Dim newEnt As NewT = makeFunc(onto.Microgrid)
        Dim undos As New UndoPack("Drop new " & newEnt.GetTypeAndIDString() & " onto null node", ICompoundUndoable.BehaviorType.Sequential)
        newEnt.Location(undos) = Location
        intoCol.Add(newEnt, undos)
        Dim blank As IMicrogridNode = TryCast(GetEntity(), IMicrogridNode)
        If blank IsNot Nothing Then MDT.UtilFuncs.ReconnectAllLines(newEnt, MDT.UtilFuncs.FindAttachedLines(blank), undos)
        Return (newEnt, undos)
    End Function

    ''' <summary>
    ''' A UPS protects one load section on its path: a new UPS takes the single load section its
    ''' paths lead to, and a new load section is taken by a UPS on its paths that has none yet.
    ''' </summary>
    Public Shared Sub ManageUPSLoadSection(newEnt As IMicrogridEntity, undos As IUndoPack)
        If newEnt Is Nothing OrElse newEnt.Microgrid Is Nothing Then Return
        Dim pths As IEnumerable(Of Path) = MDT.UtilFuncs.FindAllPaths(newEnt, PathsOf(newEnt))
        Dim ups As UninterruptiblePowerSupply = TryCast(newEnt, UninterruptiblePowerSupply)
        If ups IsNot Nothing Then
            If ups.LoadSection IsNot Nothing Then Return
            Dim loads As New System.Collections.Generic.List(Of ILoadSection)
            For Each term As IMicrogridNode In MDT.UtilFuncs.FindConnectedTerminalAssets(pths)
                Dim ls As ILoadSection = TryCast(term, ILoadSection)
                If ls IsNot Nothing Then loads.Add(ls)
            Next
            If loads.Count = 1 Then ups.LoadSection(undos) = loads(0)
            Return
        End If
        Dim load As ILoadSection = TryCast(newEnt, ILoadSection)
        If load Is Nothing Then Return
        For Each pth As Path In pths
            For Each pathUps As UninterruptiblePowerSupply In pth.UPSs
                If pathUps.LoadSection Is Nothing Then
                    pathUps.LoadSection(undos) = load
                    Return
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Gives a new load section the stored tier load configuration the palette item carries, as
    ''' its load data.
    ''' </summary>
    Public Shared Sub ApplyStoredConfiguration(droppable As LoadSectionDropRep, toDrop As LoadSection, Optional undos As IUndoPack = Nothing)
        If droppable Is Nothing OrElse toDrop Is Nothing Then Return
        Dim stc As StoredTierLoadConfiguration = droppable.StoredTierLoadConfiguration
        If stc Is Nothing Then Return
        If undos Is Nothing Then undos = New UndoPack("Apply stored configuration to " & toDrop.GetTypeAndIDString())
        stc.LoadConfigurationData(Nothing, True)
        stc.GivePeriodAndInterval(toDrop, undos, True)
        toDrop.LoadDataSets.Add(stc.MakeLoadDataWithTier(toDrop, Nothing, Nothing), undos)
    End Sub

    Public Shared Sub ApplyStoredConfiguration(droppable As ThermalLoadDropRep, toDrop As ThermalLoad, Optional undos As IUndoPack = Nothing)
        If droppable Is Nothing OrElse toDrop Is Nothing Then Return
        UtilFuncs.ApplyStoredConfiguration(droppable, toDrop, undos)
    End Sub

    Public Shared Sub ApplyStoredConfiguration(droppable As WaterJunctionDropRep, toDrop As WaterJunction, Optional undos As IUndoPack = Nothing)
        If droppable Is Nothing OrElse toDrop Is Nothing Then Return
        UtilFuncs.ApplyStoredConfiguration(droppable, toDrop, undos)
    End Sub

#End Region

#Region "Results"

    ''' <summary>
    ''' The performance tooltip of a generator: the share of its kind's energy it produced
    ''' against the share of its kind's capacity it holds.
    ''' </summary>
    Protected Function GetGeneratorUsagePerformanceMsg(genKind As String, usedShare As Double, capableShare As Double) As String
        Dim msg As String = "Produced " & usedShare.ToString("P1") & " of the " & genKind & " energy of the microgrid with " &
                            capableShare.ToString("P1") & " of its " & genKind & " generating capacity."
        If Math.Round(usedShare, 3) < Math.Round(capableShare, 3) Then
            msg &= "<br>This generator was used less than its share of the capacity."
        End If
        Return msg
    End Function

#End Region

End Class
