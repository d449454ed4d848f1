' Presents one solar generator on a microgrid diagram. It wraps a SolarGenerator and an optional
' specification, and supplies the node's label, image key, tooltip, editor, property entries and
' result indicators. It also decides which links and drag-drop actions the node accepts. A drop
' with the Copy effect replaces the generator in its bus's SolarGenerators collection with a new
' item of the dropped type; other drops go to the base class or to the other-microgrid helpers.
' Event handlers on the generator and its specification keep the label text and node location in
' step. The constructor assigns the fields before calling Initialize.
Imports Common
Imports Common.Undoing
Imports MDT.DirectMode
Imports Common.Databinding
Imports Common.Units
Imports Common.Events
Imports Common.Util
Imports Common.Identified
Imports Common.Logging
Imports Northwoods.Go
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Represents a solar generator on a diagram.
''' </summary>
Public Class SolarGeneratorDiagramNode

    Inherits MDTElectricNode

#Region " Properties "

#Region " Base "

    ''' <summary>
    ''' Declared WithEvents so the handlers below follow this generator's PropertyChanged and
    ''' ChangedLocation events. Dispose sets it to Nothing, which also detaches those handlers, so
    ''' members that check it for Nothing return early after disposal.
    ''' </summary>
    Private WithEvents mySGen As SolarGenerator
    ''' <summary>
    ''' The specification whose capacity appears in the label. It may be Nothing. The Specifications
    ''' handler reassigns it whenever the generator's collection changes, and reassigning a
    ''' WithEvents field moves the PropertyChanged handler to the new object.
    ''' </summary>
    Private WithEvents mySpec As SolarGeneratorSpec
    ''' <summary>
    ''' Simulation results for this generator. Nothing means no results, and CreateResultIndicators
    ''' then adds at most a stateless marker.
    ''' </summary>
    Public Property Statistics As RenewableGeneratorStatistics

#End Region

#Region " Provided "

    Public ReadOnly Property SolarGenerator As SolarGenerator
        Get
            Return mySGen
        End Get
    End Property

#End Region

#Region " Required "

    ''' <summary>
    ''' Creates an empty root entry and lets the generator fill in its own rows. The optional site
    ''' realization is passed through so realized values can be included when one is given.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        Dim pe As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        mySGen.LoadPropertyEntries(pe, sr)
        Return pe
    End Function

    ''' <summary>
    ''' Adds indicators in a fixed order: base indicators, then reliability, usage, solar
    ''' performance and voltage. Each one gets its position from ComputeNextIndicatorLocation when
    ''' it is added, so changing the order of the calls changes where they appear.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(ByVal forSol As SiteUpgradeConfiguration)

        MyBase.CreateResultIndicators(forSol)

        If Statistics Is Nothing Then
            ' Without statistics, only a read-only node gets the StatlessIndicator. An editable
            ' node gets no extra indicator.
            If IsReadOnly Then
                ' Reflect the lack of failure data.
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation))
            End If
        Else
            ' The reliability indicator is added only when the statistics record failures, so it
            ' does not take up a slot otherwise.
            If Statistics.HasReliabilityFailures Then AddIndicator(New UnreliableIndicator(Statistics, ComputeNextIndicatorLocation()))

            ' Add a generator usage indicator.
            AddIndicator(New GeneratorStatIndicator(Statistics, ComputeNextIndicatorLocation))

            ' Add a threshold indicator for the solar generation
            Dim mgr As MicrogridRealization = forSol.RealizedSite.MicrogridRealization(mySGen.Microgrid)
            ' Looks up this generator's bus in the solution's realized microgrid, which is where
            ' the spec chosen for this generator can be found.
            Dim b As BusRealization = mgr.BusRealization(mySGen.Bus)
            ' The microgrid-wide solar energy total is the denominator for this generator's share,
            ' computed two lines below.
            Dim totalSolarEnergyProduced As Double = mgr.TotalSolarEnergyProduced
            ' Sums the per-period energy values recorded for this generator.
            Dim totalSGenEnergyProduced As Double = Statistics.Energy.Sum
            ' Fixed solar generation in the realized microgrid is the denominator for the capacity
            ' share on the next lines.
            Dim solarGenerationAvailable As Double = mgr.FixedSolarGeneration
            ' When this bus has no specification for the generator, the null-conditional
            ' yields Nothing instead of calling Capacity, so sgenPotential falls back to 0 in
            ' that case.
            Dim sgenPotential As Double = If(b.SolarGeneratorSpecification(mySGen)?.Capacity, 0)
            ' The share of solar capacity this generator could supply. For example, a 50 kW spec
            ' against 200 fixed gives 0.25. A zero denominator gives 0 instead of dividing by
            ' zero.
            Dim solarUtilizationOpportunity As Double = If(solarGenerationAvailable = 0, 0, sgenPotential / solarGenerationAvailable)
            ' The share of solar energy this generator actually produced. For example, 300 out of
            ' 1200 gives 0.25. When the microgrid produced no solar energy, the share is 0.
            Dim solarGenerationUsed As Double = If(totalSolarEnergyProduced = 0, 0, totalSGenEnergyProduced / totalSolarEnergyProduced)
            ' Passes when actual use meets the opportunity after both are rounded to three places,
            ' so tiny floating-point gaps do not fail it. For example, 0.2496 rounds to 0.250,
            ' which meets an opportunity of 0.25. Math.Round here uses the default
            ' round-half-to-even rule.
            AddIndicator(New PerformanceIndicator(MyBase.GetGeneratorUsagePerformanceMsg("solar", solarGenerationUsed, solarUtilizationOpportunity), ComputeNextIndicatorLocation(), Math.Round(solarGenerationUsed, 3) >= Math.Round(solarUtilizationOpportunity, 3)))

            ' Add a voltage indicator if we have voltage results
            If Statistics.HasVoltageResults Then AddIndicator(New VoltageIndicator(Statistics, ComputeNextIndicatorLocation))
        End If

    End Sub

    ''' <summary>
    ''' Read-only view of the current spec, which may be Nothing when the generator has zero or
    ''' several specifications.
    ''' </summary>
    Public ReadOnly Property Specification As SolarGeneratorSpec
        Get
            Return mySpec
        End Get
    End Property

    Public Overrides Function GetSpecification() As Specification
        ' Returns the same field as Specification, typed as the general base so shared node code
        ' can read it.
        Return mySpec
    End Function

    Public Overrides Function GetLabelText() As String
        ' The name goes on the first line, with capacity on a second line only when a spec is set.
        ' For example, a generator named SG1 with a 50 kW spec shows "SG1", a line break, then
        ' "(50 kW)". The capacity uses the default string conversion, with no unit conversion.
        Return mySGen.ToString & If(mySpec Is Nothing, String.Empty, vbCrLf & "(" & mySpec.Capacity & " kW)")
    End Function

    Public Overrides Function GetImageString() As String
        ' Fixed key that selects the image used to draw this node.
        Return "PV"
    End Function

    Public Overrides Function GetTooltipText(ByVal dgPt As PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' Tooltip text comes from the shared voltage-aware helper. The realized site and unit
        ' system are passed through so results can be shown in the chosen units.
        Return ExtractVoltageSpecifiedTooltipText(mySGen, dgPt, realSite, unitSys, inHtml)
    End Function

    ''' <summary>
    ''' Deletes a solar generator from the Microgrid.
    ''' </summary>
    Public Overrides Sub DeleteEntity(ByVal undos As IUndoPack)
        ' Removal goes through the owning bus's collection with the undo pack, so it can be
        ' undone. The call does nothing once the generator reference has been cleared.
        If mySGen IsNot Nothing Then mySGen.Bus.SolarGenerators.Remove(mySGen, undos)
    End Sub

    Public Overrides Function GetEditor(ByVal sfUtils As SubformUtilities) As Form
        ' No editor is offered after disposal.
        If mySGen Is Nothing Then Return Nothing
        Dim b As Bus = mySGen.Bus
        ' Opens the editor for all solar generators on the same bus, with this generator selected
        ' first and the toolbar shown. The title uses the bus's string id.
        Return New frmSolarGens(b, Nothing, sfUtils) With {
            .InitialSelection = mySGen,
            .ShowToolBar = True,
            .Text = "Edit Solar Generators of Bus " & b.StringId
       }
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(ByVal sfUtils As SubformUtilities, ByVal type As MDTGoNode.PARAM_STUDY_TYPE) As Form
        If mySGen Is Nothing Then Return Nothing
        ' Parameter-study selection is delegated to the shared bus-entity helper, with the display
        ' name "Solar Generator" and the requested study type.
        Return GetParameterStudySelectionControlForBusEntity(mySGen, "Solar Generator", sfUtils, type)
    End Function

#Region " Connectability "

#Region " CanBeConnectedTo "

    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        ' Disallow connections to a complex option's representative diagram node.
        Dim r As Log = TestConnectionForComplexOptions(Me, other)
        If r.HasErrors Then Return r
        Return MyBase.CanBeConnectedTo(other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        ' A bus is the one direct link target. The shared helper checks that this generator may
        ' attach to that bus.
        Return TestBusAssetCanBeConnectedToBus(mySGen, other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        ' Direct links between two bus assets are refused. The same rejection is used for every
        ' other asset node type below, including another solar generator.
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As InverterDiagramNode) As Log
        ' Inverters, switches and transformers are intermediates. The shared helper checks whether
        ' the generator can sit behind the specific element.
        Return TestCanConnectBusAssetToIntermediate(mySGen, other.Inverter)
    End Function

    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SwitchDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(mySGen, other.Switch)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As TransformerDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(mySGen, other.Transformer)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As UPSDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As HydroGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

#End Region

#Region " IsDropEffectAllowed "

    ''' <summary>
    ''' A copy-drop of a bus asks whether the generator can be replaced by a bus. Any other drop
    ''' effect is decided by TestDropEffect on the generator alone.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then Return TestDropReplaceBusAssetWithNode(mySGen, droppable)
        Return TestDropEffect(mySGen)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' TestAllowability receives the base method as a delegate, so any case it does not settle
        ' itself can fall back to the base class's rules.
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Replacing a solar generator with another solar generator is refused, since a copy-drop
        ' here would be a replacement with the same type.
        If IsCopyAction(evt) Then Return RejectReplaceWithSame(evt)
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' A copy-drop of a node checks whether the generator can be replaced by a node; a plain
        ' drop uses the base rules.
        If IsCopyAction(evt) Then Return TestDropReplaceBusAssetWithNode(mySGen, droppable)
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

#End Region

#Region " Do Drop "

    ''' <summary>
    ''' Switches belong to the microgrid, not to a bus, so the new switch is made from the bus's
    ''' microgrid and added to the microgrid's Switches. The generator is taken out of its bus's
    ''' SolarGenerators.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b.Microgrid),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Microgrid.Switches)
            ' A replacement makes no connecting line, so the Line slot is Nothing. The new entity
            ' and the undo pack come from the helper's result.
            Return (item.Item1, Nothing, item.Item2)
        Else
            ' A non-copy drop goes through the other-microgrid helper, which makes the switch in
            ' the target diagram's microgrid.
            Return DoDropOnOtherMG(onto,
                                   mySGen,
                                   Function(mg) droppable.MakeItem(mg),
                                   onto.Microgrid.Switches)
        End If
    End Function

    ''' <summary>
    ''' Same pattern as the switch drop, using the microgrid's Transformers collection.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b.Microgrid),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Microgrid.Transformers)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return DoDropOnOtherMG(onto,
                                   mySGen,
                                   Function(mg) droppable.MakeItem(mg),
                                   onto.Microgrid.Transformers)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As HydroGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' Generators, batteries and load sections belong to a bus, so the new item is made from
        ' the bus itself and added to that bus's collection for its type.
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Bus.HydroGenerators)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As WindGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Bus.WindGenerators)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Bus.NaturalGasGenerators)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As DieselGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Bus.DieselGenerators)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Bus.PropaneGenerators)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Bus.Batteries)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, ByVal droppable As LoadSectionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Bus.LoadSections)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceWithOtherMG(mySGen,
                                            Function(mg) droppable.MakeItem(mg),
                                            mySGen.Bus.SolarGenerators,
                                            mySGen.Microgrid.Nodes)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As ValueTuple(Of IMicrogridEntity, Line, IUndoPack)
        ' A bus is made from the generator's microgrid and added to its Busses, replacing the
        ' generator.
        If evt.Effect = DragDropEffects.Copy Then
            ' This is a direct mode replacement.
            Dim item = DoReplaceBusAssetWithOther(mySGen,
                                                  Function(b) droppable.MakeItem(b.Microgrid),
                                                  mySGen.Bus.SolarGenerators,
                                                  mySGen.Microgrid.Busses)
            Return (item.Item1, Nothing, item.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

#End Region

#Region " ExecuteConnect "

    Public Overrides Sub ExecuteConnect(ByVal oNode As TransformerDiagramNode, ByVal connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' The remove and add lambdas act on a bus's SolarGenerators. This lets the shared helper
        ' move the generator between buses while it connects through the intermediate, and every
        ' step is recorded in the optional undo pack.
        ExecuteBusAssetConnectToIntermediate(mySGen,
                                            oNode,
                                            connectingLink,
                                            Function(b, o, u) b.SolarGenerators.Remove(o, u),
                                            Sub(b, o, u) b.SolarGenerators.Add(o, u),
                                            undos)
    End Sub

    Public Overrides Sub ExecuteConnect(ByVal oNode As SwitchDiagramNode, ByVal connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(mySGen,
                                             oNode,
                                             connectingLink,
                                             Function(b, o, u) b.SolarGenerators.Remove(o, u),
                                             Sub(b, o, u) b.SolarGenerators.Add(o, u),
                                             undos)
    End Sub

    Public Overrides Sub ExecuteConnect(ByVal oNode As InverterDiagramNode, ByVal connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(mySGen,
                                             oNode,
                                             connectingLink,
                                             Function(b, o, u) b.SolarGenerators.Remove(o, u),
                                             Sub(b, o, u) b.SolarGenerators.Add(o, u),
                                             undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' Connecting straight to a bus uses the bus helper with the same remove and add lambdas,
        ' so only the collection type is specific to this class.
        ExecuteBusAssetConnectToBus(mySGen,
                                    oNode,
                                    connectingLink,
                                    Function(b, o, u) b.SolarGenerators.Remove(o, u),
                                    Sub(b, o, u) b.SolarGenerators.Add(o, u),
                                    undos)
    End Sub

#End Region

#End Region

#End Region

    ''' <summary>
    '''  If we are part of a complex option, do not let dropping (or replacing) happen.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            ' A generator that belongs to a complex option refuses all drops and replacements,
            ' whatever the base class would allow.
            If mySGen.IsInComplexOption Then Return MakeNoDropOnOptionNode(mySGen)
            Return MyBase.IsDropEnabled
        End Get
    End Property

#End Region

#Region " Event Handlers "

    Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
        ' Label edits made on the diagram are written back as the generator's string id, so the
        ' model and the node keep the same name.
        mySGen.StringId = Label.Text
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base class is disposed first. Then both WithEvents fields are cleared, which
        ' detaches their handlers, and members that check for Nothing become no-ops.
        MyBase.Dispose(disposing)
        mySGen = Nothing
        mySpec = Nothing
    End Sub

    Private Sub mySGen_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles mySGen.PropertyChanged
        ' Only changes to Specifications are handled, and only while the node is in a document. A
        ' node that is not in a document keeps its current spec.
        If IsInDocument AndAlso e.PropertyName = "Specifications" Then
            ' Handle a copy of the specification.
            Dim specs As IKeyedCollectionWithUndo(Of Guid, SolarGeneratorSpec) = mySGen.Specifications
            ' With exactly one spec, the node adopts it. With zero or several, the spec is cleared
            ' and the label shows only the name.
            If specs.Count = 1 Then
                mySpec = specs(0)
            Else
                mySpec = Nothing
            End If
            ' The label is rebuilt so that the capacity line matches the new spec, or is dropped
            ' when there is none.
            ResetText()
        End If
    End Sub

    Private Sub mySpec_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ' Any change to the spec, such as a new capacity, rebuilds the label text.
        ResetText()
    End Sub

    Private Sub mySGen_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles mySGen.ChangedLocation
        ' The location is set only when it differs from the new value. This avoids redundant
        ' updates when the node's own move is what changed the generator's location.
        If args.NewValue <> Location Then Location = args.NewValue
    End Sub

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The spec and statistics are optional; both default to Nothing. The read-only flag goes to
    ''' the base class and later decides whether CreateResultIndicators shows the stateless marker.
    ''' </summary>
    Public Sub New(ByVal forSGen As SolarGenerator, ByVal onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional spec As SolarGeneratorSpec = Nothing, Optional stats As RenewableGeneratorStatistics = Nothing)
        MyBase.New(forSGen, onView, [readOnly])
        mySGen = forSGen
        mySpec = spec
        Statistics = stats
        Initialize()
    End Sub

#End Region

End Class
