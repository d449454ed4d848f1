Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.InteropServices
Imports Common.Entities
Imports Common.Logging
Imports Common.Undoing
Imports Northwoods.Go

''' <summary>
''' A link between a fossil generator node and a thermal load node. It has no entity of its own: the
''' pairing lives in the generator's ThermalLoad property.
''' </summary>
Public Class ThermalLoadDiagramLink : Inherits MDTGoLink

    ''' <summary>
    ''' Extra information needed for the relink operation that is specific to 
    ''' thermal links.
    ''' </summary>
    Private Class TLRelinkInfo : Inherits MDTGoLink.RelinkInfo

        Public Property GeneratorNode As MDTGoNode
        Public Property ThermalLoadNode As ThermalLoadDiagramNode
        ''' <summary>
        ''' True when the remaining node is not a thermal load node, so the dragged end is the load
        ''' end.
        ''' </summary>
        Public Property MovingFromLoad As Boolean

        Public ReadOnly Property ThermalLoad As ThermalLoad
            Get
                Return ThermalLoadNode?.ThermalLoad
            End Get
        End Property

        ''' <summary>
        ''' Each typed accessor returns Nothing unless GeneratorNode is that node type.
        ''' </summary>
        Public ReadOnly Property FossilGeneratorNode As FossilGeneratorDiagramNode
            Get
                Return TryCast(GeneratorNode, FossilGeneratorDiagramNode)
            End Get
        End Property

        Public ReadOnly Property DieselGeneratorNode As DieselGeneratorDiagramNode
            Get
                Return TryCast(GeneratorNode, DieselGeneratorDiagramNode)
            End Get
        End Property

        Public ReadOnly Property NaturalGasGeneratorNode As NaturalGasGeneratorDiagramNode
            Get
                Return TryCast(GeneratorNode, NaturalGasGeneratorDiagramNode)
            End Get
        End Property

        Public ReadOnly Property PropaneGeneratorNode As PropaneGeneratorDiagramNode
            Get
                Return TryCast(GeneratorNode, PropaneGeneratorDiagramNode)
            End Get
        End Property

        Public ReadOnly Property Generator As IEntity
            Get
                Return GeneratorNode?.GetEntity()
            End Get
        End Property

        Public ReadOnly Property DieselGenerator As DieselGenerator
            Get
                Return DieselGeneratorNode?.DieselGenerator
            End Get
        End Property

        Public ReadOnly Property NaturalGasGenerator As NaturalGasGenerator
            Get
                Return NaturalGasGeneratorNode?.NaturalGasGenerator
            End Get
        End Property

        Public ReadOnly Property PropaneGenerator As PropaneGenerator
            Get
                Return PropaneGeneratorNode?.PropaneGenerator
            End Get
        End Property

    End Class


    'info for the relink operation.
    Private _rli As TLRelinkInfo = Nothing


    Public Sub New(nodeA As MDTGoNode, nodeB As MDTGoNode, onView As MDTGoView, [readOnly] As Boolean)
        MyBase.New(nodeA, nodeB, onView, [readOnly])
        PenColor = Color.Red
        Pen.Width = 3
        Pen.DashStyle = Drawing2D.DashStyle.Solid

        'this needs to observe itself because there's
        'the possibility we need to detect relinking
        AddObserver(Me)
        Selectable = True
    End Sub

    Public Overrides ReadOnly Property EntityType As String
        Get
            Return "thermal link"
        End Get
    End Property

    ''' <summary>
    ''' Callers reach the two ends through Generator and ThermalLoad instead.
    ''' </summary>
    Public Overrides Function GetEntity() As IEntity
        'not abstracting a single underlying entity.
        Return Nothing
    End Function

    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        ' Deleting the link only clears ThermalLoad on the first matching generator type. The load
        ' entity itself stays in the microgrid.
        If Me.ThermalLoad Is Nothing Then Exit Sub
        Dim dg As DieselGenerator = Me.DieselGenerator
        If dg IsNot Nothing Then
            dg.ThermalLoad = Nothing
            Exit Sub
        End If
        Dim ng As NaturalGasGenerator = Me.NaturalGasGenerator
        If ng IsNot Nothing Then
            ng.ThermalLoad = Nothing
            Exit Sub
        End If
        Dim pg As PropaneGenerator = Me.PropaneGenerator
        If pg IsNot Nothing Then
            pg.ThermalLoad = Nothing
            Exit Sub
        End If
    End Sub

    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        'Since the fuel consumption can vary depending on scenario, we can't give a single value for the link.
        Return Nothing
    End Function

#Region "Allowed Drop Functions"

    ''' <summary>
    ''' A thermal link accepts no dropped item of any kind.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselTankDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

#End Region

    ''' <summary>
    ''' Gets the thermal load on this link.
    ''' </summary>
    Public ReadOnly Property ThermalLoad As ThermalLoad
        Get
            Return Me.ThermalLoadNode?.ThermalLoad
        End Get
    End Property

    ''' <summary>
    ''' Gets the generator on this link
    ''' </summary>
    Public ReadOnly Property Generator As IEntity
        Get
            ' Checked in the order diesel, natural gas, propane. This is Nothing when the fossil
            ' node is none of the three.
            Dim dg As DieselGenerator = Me.DieselGenerator
            If dg IsNot Nothing Then
                Return dg
            ElseIf Me.NaturalGasGenerator IsNot Nothing Then
                Return Me.NaturalGasGenerator
            Else
                Return Me.PropaneGenerator
            End If
        End Get
    End Property

    Public ReadOnly Property DieselGenerator As DieselGenerator
        Get
            ' FossilGeneratorNode may be another subclass, in which case this cast gives Nothing.
            Return TryCast(Me.FossilGeneratorNode, DieselGeneratorDiagramNode)?.DieselGenerator
        End Get
    End Property

    Public ReadOnly Property NaturalGasGenerator As NaturalGasGenerator
        Get
            Return TryCast(Me.FossilGeneratorNode, NaturalGasGeneratorDiagramNode)?.NaturalGasGenerator
        End Get
    End Property

    Public ReadOnly Property PropaneGenerator As PropaneGenerator
        Get
            Return TryCast(Me.FossilGeneratorNode, PropaneGeneratorDiagramNode)?.PropaneGenerator
        End Get
    End Property

    Protected Overrides Function ExtractEditor(sfUtils As SubformUtilities) As Form
        Return GetEditor(sfUtils)
    End Function

    Protected Overrides Function GetDefaultTooltipText(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Dim gen As IEntity = Me.Generator
        Dim ld As ThermalLoad = Me.ThermalLoad
        ' Placeholders keep the tooltip meaningful on a half-connected link, e.g. "Thermal
        ' Conductor Connecting <no generator> to ...".
        Dim genName As String = If(gen Is Nothing, "<no generator>", gen.GetTypeAndIDString())
        Dim loadName As String = If(ld Is Nothing, "<no load>", ld.GetTypeAndIDString())

        Return $"Thermal Conductor Connecting {genName} to {loadName}"
    End Function

    Protected Overrides Sub OnObservedChanged(observed As GoObject, subhint As Integer,
                                              oldI As Integer, oldVal As Object, oldRect As RectangleF,
                                              newI As Integer, newVal As Object, newRect As RectangleF)

        'Note that I'm not calling the base class for the time being.  I might have to in the future, but at the moment I don't think that's the case.

        If observed Is Me AndAlso (subhint = GoObject.ChangedEndPoint OrElse subhint = GoObject.ChangedRemoveEndPoint) Then

            'Figure out what port was changed
            'If the initial relink operation is in progress (the user has selected to 
            'move the end that is currently linked, then we make a note that the original generator
            'is now disconnected.  

            Dim oldEnd = TryCast(oldVal, GoPort)
            ' For endpoint hints the old and new values are ports. Either side may be unconnected.
            Dim newEnd = TryCast(newVal, GoPort)

            ' The same port on both sides means the end did not move.
            If oldEnd IsNot newEnd Then
                Dim oldEndNode = TryCast(oldEnd?.Node, MDTGoNode)
                Dim newEndNode = TryCast(newEnd?.Node, MDTGoNode)

                ' First event of a drag: the end came loose and no relink info exists yet, so
                ' relink tracking starts.
                If newEndNode Is Nothing AndAlso _rli Is Nothing Then
                    'initial removal of link.

                    Me.OnInitialDelinking(oldEndNode, TryCast(observed, MDTGoLink))

                ElseIf oldEndNode IsNot newEndNode AndAlso newEndNode IsNot Nothing AndAlso
                   _rli IsNot Nothing AndAlso oldEndNode Is Nothing Then
                    'The previous check is to make sure that the link's end point has been relinked to another node.
                    'Note that we need only concern ourselves with the situation in which a thermal load is being moved
                    'to a different generator.  Other situations are not possible.
                    Dim gen = newEndNode.GetEntity()
                    ' If the end lands back on the original generator, no entity changes and the
                    ' relink state stays open.
                    If gen IsNot _rli.Generator Then
                        Dim load = TryCast(newEndNode.GetEntity(), ThermalLoad)
                        ' Dropped onto the load it already had: end the relink with no entity
                        ' changes.
                        If load Is _rli.ThermalLoad Then
                            ShutDownRelinkingOperation()
                            Exit Sub
                        End If
                        'At this point we know we can switch the thermal load around.  (Perhaps add it as an allowable option for the other object, which
                        'we already know to pass all of the appropriate tests for thermal load compatibility.
                        'we need to make sure that we make whatever changes need to be made on the resultant entity.
                        'If the user wishes to move a thermal load TL from generator G to generator H, then we need to
                        'make sure that G is permitted to have a thermal load other than TL, and that H is permitted to have
                        'a thermal load other than the thermal load that is already connected to it.  So, this situation
                        'will alter the entities significantly.

                        'Get the generators in order.
                        Dim dg1 = TryCast(_rli.Generator, DieselGenerator)
                        ' A generator is exactly one of these types, so at most one of each triple
                        ' is non-null.
                        Dim ng1 = TryCast(_rli.Generator, NaturalGasGenerator)
                        Dim pg1 = TryCast(_rli.Generator, PropaneGenerator)
                        Dim dg2 = TryCast(gen, DieselGenerator)
                        Dim ng2 = TryCast(gen, NaturalGasGenerator)
                        Dim pg2 = TryCast(gen, PropaneGenerator)

                        ' Every ThermalLoad setter call below records into this one pack, so the
                        ' whole reassignment is undone as a unit.
                        Dim undos = New UndoPack(ICompoundUndoable.BehaviorType.Sequential)

                        'Start by removing the load from both generators (since we know that generators can only be fuel consumers, they are required to have 0-1 loads)

                        If dg1 IsNot Nothing Then dg1.ThermalLoad(undos) = Nothing
                        ' Clearing first keeps the generator from holding two loads during the
                        ' reassignment.
                        If ng1 IsNot Nothing Then ng1.ThermalLoad(undos) = Nothing
                        If pg1 IsNot Nothing Then pg1.ThermalLoad(undos) = Nothing

                        If _rli.MovingFromLoad Then
                            'The user is actually just moving this end from one load to another.
                            undos.Description = $"Remove {_rli.ThermalLoad.GetTypeAndIDString()} from {_rli.Generator.GetTypeAndIDString()} add it to {gen.GetTypeAndIDString()}."
                            ' The original generator keeps its link, which now points at the load
                            ' the end was dropped on.
                            If dg1 IsNot Nothing Then dg1.ThermalLoad(undos) = load
                            If ng1 IsNot Nothing Then ng1.ThermalLoad(undos) = load
                            If pg1 IsNot Nothing Then pg1.ThermalLoad(undos) = load
                        Else
                            'The user is actually switching the loads.
                            undos.Description = $"Remove {_rli.ThermalLoad.GetTypeAndIDString()} from {_rli.Generator.GetTypeAndIDString()} add it to {gen.GetTypeAndIDString()}."

                            'Now add the original load to the new generator.
                            If dg2 IsNot Nothing Then dg2.ThermalLoad(undos) = _rli.ThermalLoad
                            ' The load taken from the first generator goes to the generator the
                            ' end landed on.
                            If ng2 IsNot Nothing Then ng2.ThermalLoad(undos) = _rli.ThermalLoad
                            If pg2 IsNot Nothing Then pg2.ThermalLoad(undos) = _rli.ThermalLoad
                        End If

                        ' Relink flags are cleared only after all entity changes are recorded.
                        ShutDownRelinkingOperation()
                    End If 'gen isn't _rli.generator

                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Requires _rli to be set, since it is read before being cleared. The base call runs first.
    ''' </summary>
    Protected Overrides Sub ShutDownRelinkingOperation()
        MyBase.ShutDownRelinkingOperation()
        ' Set through the type, so this flag is shared by every thermal load node.
        ThermalLoadDiagramNode.IsRelinkingGenerator = False
        Dim fgn = _rli.FossilGeneratorNode
        If fgn IsNot Nothing Then fgn.IsRelinkingThermalLoad = False
        _rli = Nothing
    End Sub

    ''' <summary>
    ''' Builds the relink state while one end is detached. remNode is the end that stays connected.
    ''' </summary>
    Protected Overrides Function MakeRelinkInfo(remNode As MDTGoNode, detNode As MDTGoNode, link As MDTGoLink) As MDTGoLink.RelinkInfo
        ' assume that remNode is a generator

        _rli = New TLRelinkInfo With {.RemainingNode = remNode, .DisconnectedNode = detNode, .GeneratorNode = remNode, .Link = link}
        ' When remNode is the load node, gen stays Nothing here and AssignGeneratorNode searches
        ' the link ends.
        Dim gen As Entity = TryCast(remNode.GetEntity(), DieselGenerator)
        If gen Is Nothing Then
            gen = TryCast(remNode.GetEntity(), NaturalGasGenerator)
        End If
        If gen Is Nothing Then
            gen = TryCast(remNode.GetEntity(), PropaneGenerator)
        End If

        ' If remNode is a generator this is Nothing. That makes MovingFromLoad True.
        _rli.ThermalLoadNode = TryCast(remNode, ThermalLoadDiagramNode)
        _rli.MovingFromLoad = _rli.ThermalLoad Is Nothing

        ' Must run before reading FossilGeneratorNode, because it may replace GeneratorNode.
        AssignGeneratorNode(gen)

        Dim fgn = _rli.FossilGeneratorNode
        If fgn IsNot Nothing Then fgn.IsRelinkingThermalLoad = True
        ' Fall back to whichever link end holds a thermal load, From first.
        If _rli.ThermalLoadNode Is Nothing Then _rli.ThermalLoadNode = TryCast(FromNode, ThermalLoadDiagramNode)
        If _rli.ThermalLoadNode Is Nothing Then _rli.ThermalLoadNode = TryCast(ToNode, ThermalLoadDiagramNode)
        ' Only set when a load node was found, so ShutDownRelinkingOperation always clears it.
        If _rli.ThermalLoadNode IsNot Nothing Then ThermalLoadDiagramNode.IsRelinkingGenerator = True

        Return _rli
    End Function

    ''' <summary>
    ''' Searches the link ends in this order: diesel From, diesel To, natural gas From, natural gas
    ''' To, propane From, propane To. It stops at the first match. If gen is already set,
    ''' GeneratorNode stays as remNode.
    ''' </summary>
    Private Sub AssignGeneratorNode(ByRef gen As Entity)
        If gen Is Nothing Then
            gen = TryCast(Me.FromNode, DieselGeneratorDiagramNode)?.DieselGenerator
            If gen IsNot Nothing Then _rli.GeneratorNode = DirectCast(Me.FromNode, MDTGoNode)
        End If
        If gen Is Nothing Then
            gen = TryCast(Me.ToNode, DieselGeneratorDiagramNode)?.DieselGenerator
            If gen IsNot Nothing Then _rli.GeneratorNode = DirectCast(Me.ToNode, MDTGoNode)
        End If
        If gen Is Nothing Then
            gen = TryCast(Me.FromNode, NaturalGasGeneratorDiagramNode)?.NaturalGasGenerator
            If gen IsNot Nothing Then _rli.GeneratorNode = DirectCast(Me.FromNode, MDTGoNode)
        End If
        If gen Is Nothing Then
            gen = TryCast(Me.ToNode, NaturalGasGeneratorDiagramNode)?.NaturalGasGenerator
            If gen IsNot Nothing Then _rli.GeneratorNode = DirectCast(Me.ToNode, MDTGoNode)
        End If
        If gen Is Nothing Then
            gen = TryCast(Me.FromNode, PropaneGeneratorDiagramNode)?.PropaneGenerator
            If gen IsNot Nothing Then _rli.GeneratorNode = DirectCast(Me.FromNode, MDTGoNode)
        End If
        If gen Is Nothing Then
            gen = TryCast(Me.ToNode, PropaneGeneratorDiagramNode)?.PropaneGenerator
            If gen IsNot Nothing Then _rli.GeneratorNode = DirectCast(Me.ToNode, MDTGoNode)
        End If
    End Sub

    ''' <summary>
    ''' From end is checked first. Nothing when neither end is a fossil generator node.
    ''' </summary>
    Public ReadOnly Property FossilGeneratorNode As FossilGeneratorDiagramNode
        Get
            Return If(TryCast(Me.FromNode, FossilGeneratorDiagramNode),
                      TryCast(Me.ToNode, FossilGeneratorDiagramNode))
        End Get
    End Property

    ''' <summary>
    ''' From end is checked first. Nothing when neither end is a thermal load node.
    ''' </summary>
    Public ReadOnly Property ThermalLoadNode As ThermalLoadDiagramNode
        Get
            Return If(TryCast(Me.FromNode, ThermalLoadDiagramNode),
                      TryCast(Me.ToNode, ThermalLoadDiagramNode))
        End Get
    End Property

End Class
