Imports Common.Logging
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' The drop rules of the diagram nodes: which items of the palette may be dropped on a node, and
''' what dropping them there builds. A drop with Shift held (a copy) replaces the node's entity
''' with the dropped item; any other drop adds the item beside the entity and links them.
''' </summary>
Partial Public MustInherit Class MDTGoNode

#Region "Drop Tests"

    ''' <summary>
    ''' Whether this node takes drops at all: a read-only node takes none.
    ''' </summary>
    Public Overridable ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            ' A read-only node refuses with ReadOnlyString as its log, and DropEnabledOnlyTest
            ' passes that refusal on unchanged, so no overload that goes through it lets a drop
            ' onto a read-only node.
            If IsReadOnly Then Return UtilFuncs.MakeNonePair(ReadOnlyString)
            ' Otherwise every effect is allowed with the shared empty log; DropEnabledOnlyTest
            ' then narrows the effect to the one it is asked for and keeps this log.
            Return AllowAllPair()
        End Get
    End Property

    ''' <summary>
    ''' Switches and transformers can be dropped on any microgrid node: they are added beside it
    ''' and linked to it.
    ''' </summary>
    Public Overridable Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' TypeOf is False when GetEntity returns Nothing, so a node with no entity refuses like a
        ' node of the wrong kind. A microgrid node still refuses when it is read-only, through
        ' DropEnabledOnlyTest.
        If TypeOf GetEntity() Is IMicrogridNode Then Return DropEnabledOnlyTest()
        ' The refusal is a None pair carrying an error log that names both kinds.
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Same test as for switches; the transformer overload of ExecuteDrop makes the same
        ' IMicrogridNode cast before building.
        If TypeOf GetEntity() Is IMicrogridNode Then Return DropEnabledOnlyTest()
        Return RejectUnconnectable(droppable)
    End Function

    ' Every other item is refused here; the node classes override the overloads of the items
    ' they accept.

    Public Overridable Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Refused in the base. An override that allows bus drops can leave execution to the bus
        ' overload of ExecuteDrop below, which builds the bus and its line.
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Node drops are refused the same way, while the node overload of ExecuteDrop below still
        ' builds a node for an override that allows it.
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As DieselTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As PropaneTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As ThermalLoadDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As WaterJunctionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As WaterPumpDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As WaterValveDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As WaterTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    Public Overridable Function IsDropEffectAllowed(droppable As WaterReservoirDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return RejectUnconnectable(droppable)
    End Function

    ''' <summary>
    ''' Shared by every refusing overload and by the rule helpers of this class. With an item phrase
    ''' of "a bus" and a node phrase of "a battery", the log reads "A bus cannot be connected to a
    ''' battery."
    ''' </summary>
    Private Function RejectUnconnectable(droppable As DroppableDiagramItemRep) As Pair(Of DragDropEffects, Log)
        ' MakeNonePair pairs DragDropEffects.None with the log, the same shape IsDropEnabled uses
        ' for a read-only refusal.
        Return UtilFuncs.MakeNonePair(GetRejectUnconnectableTypes(Me, droppable))
    End Function

#End Region

#Region "Drop Execution"

    ' Microgrid-level items dropped on a microgrid node are added to the target microgrid beside
    ' the node and linked to it by a new line.

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' The drop needs a microgrid node to link to. For any other entity, or none, the
        ' all-Nothing tuple tells the caller that nothing was built and that no undo pack exists.
        Dim onEnt As IMicrogridNode = TryCast(GetEntity(), IMicrogridNode)
        If onEnt Is Nothing Then Return (Nothing, Nothing, Nothing)
        ' The lambda adapts MakeItem to the Func(Of Microgrid, Bus) the helper expects. It is
        ' called with onto.Microgrid, the diagram's microgrid, and the bus joins that microgrid's
        ' Busses. No pack is passed, so the helper opens a Sequential "Drop new … onto …" pack. If
        ' the dropped-on entity is a bus asset, the new bus takes its voltage and the asset moves
        ' into the new bus before the line between them is installed.
        Return DoDropOnOtherMG(Of Bus, IMicrogridNode)(onto, onEnt, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Busses)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim onEnt As IMicrogridNode = TryCast(GetEntity(), IMicrogridNode)
        If onEnt Is Nothing Then Return (Nothing, Nothing, Nothing)
        ' Same flow, with the new node placed in the diagram microgrid's Nodes collection and
        ' linked by a new line.
        Return DoDropOnOtherMG(Of Node, IMicrogridNode)(onto, onEnt, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Nodes)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim onEnt As IMicrogridNode = TryCast(GetEntity(), IMicrogridNode)
        If onEnt Is Nothing Then Return (Nothing, Nothing, Nothing)
        ' evt is not read here, so this overload adds the switch beside the node whatever keys are
        ' held. A copy-replace needs an override that calls ExecuteDropOrReplaceMG instead.
        Return DoDropOnOtherMG(Of Switch, IMicrogridNode)(onto, onEnt, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim onEnt As IMicrogridNode = TryCast(GetEntity(), IMicrogridNode)
        If onEnt Is Nothing Then Return (Nothing, Nothing, Nothing)
        ' The returned tuple holds the new transformer, the line joining it to the dropped-on
        ' entity, and the undo pack recording both the add and the line.
        Return DoDropOnOtherMG(Of Transformer, IMicrogridNode)(onto, onEnt, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers)
    End Function

    ' The other items build nothing unless the node class overrides their overload.

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' Nothing is added or recorded; callers receive Nothing for the entity, the line and the
        ' pack.
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As WindGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' Load sections, like inverters and UPSs, are built nowhere in the base, so the
        ' all-Nothing tuple leaves the diagram and the undo history unchanged.
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As InverterDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As UPSDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return (Nothing, Nothing, Nothing)
    End Function

    ' Tanks and thermal loads are joined by fuel or thermal lines, not electrical ones, so these
    ' drops return no line.
    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As DieselTankDropRep, evt As DragEventArgs) As (IMicrogridEntity, IUndoPack)
        ' This two-element tuple (entity, pack) has no line slot. Here both are Nothing, so no
        ' tank is built.
        Return (Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As PropaneTankDropRep, evt As DragEventArgs) As (IMicrogridEntity, IUndoPack)
        Return (Nothing, Nothing)
    End Function

    Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As ThermalLoadDropRep, evt As DragEventArgs) As (IMicrogridEntity, IUndoPack)
        ' A thermal load is likewise not built in the base; the result has the same two-element
        ' shape as the tank overloads.
        Return (Nothing, Nothing)
    End Function

#End Region

End Class
