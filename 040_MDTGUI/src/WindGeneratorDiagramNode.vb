' Shows one wind generator as a node on the microgrid diagram and links it to its entity, its
' current specification and its optional simulation statistics. The generator and spec fields are
' WithEvents, so changes to the entity update the node's label, spec and location. Connection
' checks and drag-and-drop follow the same pattern throughout: each overload picks a shared helper
' or the base class, depending on the type of the other node or the dropped item. A copy drop
' replaces this generator with a new entity, and any other drop or connect moves or re-wires it.
' Undo packs are passed on to those helpers.
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Databinding
Imports Common.Distributions.GUI
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Identified
Imports Common.Undoing
Imports Common.Util
Imports MDT.Util

Public Class WindGeneratorDiagramNode
    Inherits MDTElectricNode

#Region "Private Variables"

    ''' <summary>
    ''' Held WithEvents so the Handles clauses below attach to whichever generator this field
    ''' currently refers to.
    ''' </summary>
    Private WithEvents myWGen As WindGenerator
    ''' <summary>
    ''' Reassigning this field moves the PropertyChanged subscription to the new spec, so the label
    ''' follows the active spec's changes.
    ''' </summary>
    Private WithEvents mySpec As WindGeneratorSpec
    ''' <summary>
    ''' Result statistics for this generator, or Nothing when no results are shown;
    ''' CreateResultIndicators branches on whether it is set.
    ''' </summary>
    Public Property Statistics As RenewableGeneratorStatistics

#End Region

#Region "Public Properties"

    Public ReadOnly Property WindGenerator As WindGenerator
        Get
            Return myWGen
        End Get
    End Property

    ''' <summary>
    ''' Builds an empty root entry and lets the generator fill it, so the property list comes
    ''' entirely from the entity, optionally for a given site realization.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim pe As New PropertyEntry(String.Empty, Nothing, String.Empty, String.Empty, Nothing, Nothing, Nothing)

        myWGen.LoadPropertyEntries(pe, sr)

        Return pe
    End Function

    ''' <summary>
    ''' After the base indicators, adds a stat-less marker for read-only nodes without statistics,
    ''' or else reliability, bounds and a usage-performance indicator, each placed at the next free
    ''' indicator slot.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        If statistics Is Nothing Then
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation))
            End If
        Else
            'Determine whether bounds are obeyed
            If statistics.HasReliabilityFailures Then
                AddIndicator(New UnreliableIndicator(statistics, ComputeNextIndicatorLocation))
            End If

            'Add indicator for bounds
            AddIndicator(New GeneratorStatIndicator(statistics, ComputeNextIndicatorLocation))

            'A summary performance
            Dim rSite As MicrogridRealization = forSol.RealizedSite.MicrogridRealization(myWGen.Microgrid)
            ' The bus realization can be Nothing, which leaves the spec and capacity at Nothing
            ' and 0 below.
            Dim bz As BusRealization = rSite.BusRealization(myWGen.Bus)
            Dim totWindGen As Double = rSite.TotalWindEnergyProduced
            ' Energy this generator produced according to its own statistics, summed over all
            ' entries.
            Dim totWindGenToHeight As Double = statistics.Energy.Sum
            Dim mgFixedRenewGen As Double = rSite.FixedWindGeneration

            Dim wSpec As WindGeneratorSpec = If(bz Is Nothing, Nothing, bz.WindGeneratorSpecification(myWGen))
            Dim wCapacity As Double = If(wSpec Is Nothing, 0, wSpec.Capacity)
            ' Capacity share of the microgrid's fixed wind generation, forced to 0 when that total
            ' is 0 so no division by zero occurs.
            Dim solarFractionOfGen As Double = If(mgFixedRenewGen = 0, 0, wCapacity / mgFixedRenewGen)
            ' Energy share of the microgrid's total wind output, also 0 when the total is 0.
            ' Example: 250 of 1000 gives 0.25.
            Dim solarFractionOfHeightChangeGen As Double = If(totWindGen = 0, 0, totWindGenToHeight / totWindGen)

            ' Passes when the energy share is at least the capacity share after rounding both to
            ' three places. Example: capacity 30 of fixed 100 gives 0.3, energy 0.25 is less than
            ' that, so the indicator fails.
            AddIndicator(New PerformanceIndicator(GetGeneratorUsagePerformanceMsg("wind", solarFractionOfHeightChangeGen, solarFractionOfGen), ComputeNextIndicatorLocation, Math.Round(solarFractionOfHeightChangeGen, 3) >= Math.Round(solarFractionOfGen, 3)))

        End If
    End Sub

    Public ReadOnly Property Specification As WindGeneratorSpec
        Get
            Return mySpec
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same spec as the typed Specification property, through the base class's untyped
    ''' accessor.
    ''' </summary>
    Public Overrides Function GetSpecification() As Specification
        Return mySpec
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Takes an optional spec and optional statistics so the same node can be built for plain
    ''' editing or for showing results.
    ''' </summary>
    Public Sub New(forWGen As WindGenerator, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional spec As WindGeneratorSpec = Nothing, Optional stats As RenewableGeneratorStatistics = Nothing)

        MyBase.New(forWGen, onView, [readOnly])

        myWGen = forWGen
        mySpec = spec
        Statistics = stats

        ' Runs after the fields are set, so any override reached during initialization sees the
        ' generator, spec and statistics.
        Initialize()
    End Sub


    Public Overrides Function GetLabelText() As String
        ' Appends the spec capacity in kW on a second line only when a single spec is active;
        ' otherwise the label is just the generator's text.
        Return myWGen.ToString & If(mySpec Is Nothing, String.Empty, vbCrLf & "(" & mySpec.Capacity & " kW)")
    End Function

    Public Overrides Function GetImageString() As String
        Return "WindGenerator"
    End Function

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' Defers to the shared tooltip helper, typed by entity and spec, which can use the
        ' realized site and unit system when they are given.
        Return ExtractVoltageSpecifiedTooltipText(Of WindGenerator, WindGeneratorSpec)(myWGen, dgPt, realSite, unitSys, inHtml)
    End Function

    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        ' Removes the entity from its bus's wind generator collection and records the removal in
        ' the undo pack.
        If myWGen IsNot Nothing Then myWGen.Bus.WindGenerators.Remove(myWGen, undos)
    End Sub

    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        If myWGen Is Nothing Then Return Nothing
        Dim bus As Bus = myWGen.Bus
        ' Opens the editor for all wind generators on this generator's bus, with this generator
        ' preselected.
        Dim wgfrm As New frmWindGens(bus, Nothing, sfUtils) With {.InitialSelection = myWGen, .ShowToolBar = True}
        wgfrm.Text = "Edit Wind Generators of Bus " + bus.StringID
        Return wgfrm
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        If myWGen Is Nothing Then Return Nothing
        ' Builds the parameter-study picker for this bus asset, using the entity type name with
        ' each word capitalised as its caption.
        Return GetParameterStudySelectionControlForBusEntity(myWGen, Common.Util.UtilFuncs.EachWordUpper(EntityType), sfUtils, type)
    End Function

    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        ' Complex-option rules are checked first, and any error returns at once without consulting
        ' the base class.
        Dim ret As Log = TestConnectionForComplexOptions(Me, other, Nothing)
        If ret.HasErrors Then Return ret

        Return MyBase.CanBeConnectedTo(other)
    End Function

    ''' <summary>
    ''' Whether the generator can attach to a bus is left to the shared bus-asset test.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(myWGen, other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        ' Nodes, batteries, generators, load sections and UPS nodes are rejected through the
        ' shared unconnectable-type log.
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        ' Inverters, switches and transformers are intermediates between this asset and a bus, so
        ' all three go through the same test with the same False argument.
        Return TestCanConnectBusAssetToIntermediate(myWGen, other.Inverter, False)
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

    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myWGen, other.Switch, False)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myWGen, other.Transformer, False)
    End Function

    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function
    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <summary>
    ''' A copy drag of a bus onto this node asks whether the generator can be replaced; a move only
    ''' tests whether the generator accepts a drop.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then
            'we are copying the droppable not moving it
            Return TestDropReplaceBusAssetWithNode(myWGen, droppable)
        Else
            Return TestDropEffect(myWGen)
        End If
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Other asset types go through TestAllowability, which receives the base check as a
        ' callback so the base rule is available inside the shared test.
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Copying a wind generator onto a wind generator is rejected as a replace with the same
        ' type; moving it follows the base rule.
        If IsCopyAction(evt) Then
            Return RejectReplaceWithSame(evt)
        Else
            Return MyBase.IsDropEffectAllowed(droppable, evt)
        End If
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' A copy drop of a node is tested as replacing this bus asset with a node.
        If IsCopyAction(evt) Then
            Return TestDropReplaceBusAssetWithNode(myWGen, droppable)
        Else
            Return MyBase.IsDropEffectAllowed(droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' A Copy effect means replace: the new switch is built for the generator's microgrid,
        ' added to the microgrid's switches, and the generator leaves its bus. The Line slot of
        ' the result is always Nothing.
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of Switch, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b.Microgrid), myWGen.Bus.WindGenerators, myWGen.Microgrid.Switches, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            ' Any other effect builds the switch in the diagram's own microgrid, which can differ
            ' from the generator's.
            Return DoDropOnOtherMG(Of Switch, WindGenerator)(onto, myWGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches, Nothing)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of Transformer, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b.Microgrid), myWGen.Bus.WindGenerators, myWGen.Microgrid.Transformers, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherMG(Of Transformer, WindGenerator)(onto, myWGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers, Nothing)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' Bus-level assets are built from the generator's bus and go into that bus's
            ' collection, unlike switches and transformers, which go into microgrid collections.
            Dim res = DoReplaceBusAssetWithOther(Of HydroGenerator, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b), myWGen.Bus.WindGenerators, myWGen.Bus.HydroGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of SolarGenerator, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b), myWGen.Bus.WindGenerators, myWGen.Bus.SolarGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of NaturalGasGenerator, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b), myWGen.Bus.WindGenerators, myWGen.Bus.NaturalGasGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of DieselGenerator, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b), myWGen.Bus.WindGenerators, myWGen.Bus.DieselGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of PropaneGenerator, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b), myWGen.Bus.WindGenerators, myWGen.Bus.PropaneGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of Battery, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b), myWGen.Bus.WindGenerators, myWGen.Bus.Batteries, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceBusAssetWithOther(Of ILoadSection, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b), myWGen.Bus.WindGenerators, myWGen.Bus.LoadSections, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' A node replacement goes through the microgrid-level helper and lands in the
            ' microgrid's node collection, not in a bus collection.
            Dim res = DoReplaceWithOtherMG(Of Node, WindGenerator)(myWGen, Function(mg) droppable.MakeItem(mg), myWGen.Bus.WindGenerators, myWGen.Microgrid.Nodes, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' A new bus is made in the generator's microgrid and added to its bus list while the
            ' generator is removed from its current bus.
            Dim res = DoReplaceBusAssetWithOther(Of Bus, WindGenerator)(myWGen, Function(b) droppable.MakeItem(b.Microgrid), myWGen.Bus.WindGenerators, myWGen.Microgrid.Busses, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' The remove and add lambdas let the shared helper move the generator between buses' wind
        ' generator collections, with undo recording, without knowing the asset type.
        ExecuteBusAssetConnectToIntermediate(Of WindGenerator)(myWGen, oNode, connectingLink, Function(b, a, u) b.WindGenerators.Remove(a, u), Sub(b, a, u) b.WindGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(Of WindGenerator)(myWGen, oNode, connectingLink, Function(b, a, u) b.WindGenerators.Remove(a, u), Sub(b, a, u) b.WindGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(Of WindGenerator)(myWGen, oNode, connectingLink, Function(b, a, u) b.WindGenerators.Remove(a, u), Sub(b, a, u) b.WindGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' Connecting straight to a bus uses the bus variant of the helper with the same remove and
        ' add callbacks.
        ExecuteBusAssetConnectToBus(Of WindGenerator)(myWGen, oNode, connectingLink, Function(b, a, u) b.WindGenerators.Remove(a, u), Sub(b, a, u) b.WindGenerators.Add(a, u), undos)
    End Sub

    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            ' Generators inside a complex option accept no drops, and the reason goes in the
            ' returned log.
            If myWGen.IsInComplexOption Then
                Return MakeNoDropOnOptionNode(myWGen)
            Else
                Return MyBase.IsDropEnabled
            End If
        End Get
    End Property


#End Region

#Region "Private Functions"

    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' Edits to the diagram label are written back as the generator's identifier, so the label
        ' edit renames the entity.
        myWGen.StringID = Me.Label.Text
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Setting the WithEvents fields to Nothing detaches their handlers, so this node no longer
        ' reacts to the entity or spec once disposed.
        myWGen = Nothing
        mySpec = Nothing
    End Sub

    Private Sub myWGen_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles myWGen.PropertyChanged
        ' Reacts only while the node is in a document, and only to changes of the specifications
        ' collection.
        If IsInDocument AndAlso e.PropertyName = NameOf(myWGen.Specifications) Then
            Dim specs As IKeyedCollectionWithUndo(Of Guid, WindGeneratorSpec) = myWGen.Specifications
            ' A spec is tracked only when there is exactly one; with none or several the field
            ' becomes Nothing and the label drops its capacity line.
            mySpec = If(specs.Count = 1, specs(0), Nothing)
            ResetText()
        End If
    End Sub

    ''' <summary>
    ''' Any spec property change, capacity included, refreshes the label text.
    ''' </summary>
    Private Sub mySpec_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ResetText()
    End Sub

    Private Sub myWGen_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myWGen.ChangedLocation
        ' Copies the entity's new position to the node only when it differs, so an unchanged
        ' location is not assigned again.
        If args.NewValue <> [Location] Then
            [Location] = args.NewValue
        End If
    End Sub

#End Region

End Class
