' Represents one hydro generator of a microgrid bus as a diagram node, wrapping a HydroGenerator
' entity and, when it has exactly one, that generator's specification. The node builds its label,
' tooltip and property entries from the entity, and it adds result indicators from the optional
' RenewableGeneratorStatistics and the chosen solution's site realization. Connection and drop
' checks mostly hand off to shared base helpers. A copy drop replaces this generator with the
' dropped kind of asset; other drops go to the base class. Event handlers keep the specification,
' label text and location in step with the entity, and Dispose drops both entity references.
Imports System.ComponentModel
Imports MDT.GUI.StandardToolBar

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon

Imports Northwoods.Go

Imports Common
Imports Common.Units.Conversions
Imports Common.Undoing
Imports Common.Logging
Imports Common.Databinding
Imports Common.Entities

<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
Public Class HydroGeneratorDiagramNode
    Inherits MDTElectricNode

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below subscribe to this entity, and assigning
    ''' Nothing in Dispose detaches them again.
    ''' </summary>
    Private WithEvents myHGen As HydroGenerator
    ''' <summary>
    ''' Set by the constructor and replaced whenever the generator's Specifications change: it
    ''' becomes the sole specification when there is exactly one, otherwise Nothing.
    ''' </summary>
    Private WithEvents mySpec As HydroGeneratorSpec

    ''' <summary>
    ''' May be Nothing, for example before results exist; CreateResultIndicators chooses its
    ''' indicators on this.
    ''' </summary>
    Public Property [Statistics] As RenewableGeneratorStatistics

    Public ReadOnly Property HydroGenerator() As HydroGenerator
        Get
            Return myHGen
        End Get
    End Property

    ''' <summary>
    ''' Builds an unnamed root entry and lets the entity fill in its own properties, using the
    ''' realization when one is given.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim entry As New PropertyEntry("", Nothing)

        myHGen.LoadPropertyEntries(entry, sr)

        Return entry
    End Function

    ''' <summary>
    ''' Base indicators are added first, then this node's own, each placed with
    ''' ComputeNextIndicatorLocation at the moment it is added, so the order of the AddIndicator
    ''' calls below sets their order.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)

        ' Without statistics, a read-only node shows a single indicator marking missing
        ' statistics, and an editable node adds nothing more.
        If Statistics Is Nothing Then
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation))
            End If
        Else
            ' The reliability warning comes before the general statistics indicator only when the
            ' statistics report reliability failures.
            If Statistics.HasReliabilityFailures Then
                AddIndicator(New UnreliableIndicator(Statistics, ComputeNextIndicatorLocation))
            End If

            AddIndicator(New GeneratorStatIndicator(Statistics, ComputeNextIndicatorLocation))

            ' Results are looked up from the microgrid down to this generator's bus, because the
            ' specification actually used is recorded per bus realization.
            Dim microgridRealization As MicrogridRealization = forSol.RealizedSite.MicrogridRealization(myHGen.Microgrid)
            Dim busRealization As BusRealization = microgridRealization.BusRealization(myHGen.Bus)

            ' Compares this generator's share of the hydro energy produced with its share of the
            ' fixed hydro capacity.
            Dim totalEnergyProduced As Double = microgridRealization.TotalHydroEnergyProduced
            Dim genEnergyProduced As Double = Statistics.Energy.Sum
            Dim totalFixedGeneration As Double = microgridRealization.FixedHydroGeneration
            Dim genSpec As HydroGeneratorSpec = busRealization.HydroGeneratorSpecification(myHGen)
            ' With no specification in this realization, capacity counts as 0, so its capable
            ' share is 0.
            Dim genCapacity As Double = If(genSpec Is Nothing, 0, genSpec.Capacity)

            ' Zero total fixed generation yields 0 rather than dividing by zero; for example 50
            ' capacity against 200 total gives 0.25.
            Dim genPercentCapable As Double = If(totalFixedGeneration = 0, 0, genCapacity / totalFixedGeneration)
            ' Zero total energy likewise yields 0; for example 300 of 1000 produced gives 0.3.
            Dim gotPercentGenerated As Double = If(totalEnergyProduced = 0, 0, genEnergyProduced / totalEnergyProduced)
            ' Both shares are rounded to three decimals before comparing, so 0.3 against 0.25
            ' passes, and when both divisors are zero, 0 >= 0 also passes.
            AddIndicator(New PerformanceIndicator(GetGeneratorUsagePerformanceMsg("hydro", gotPercentGenerated, genPercentCapable), Me.ComputeNextIndicatorLocation, Math.Round(gotPercentGenerated, 3) >= Math.Round(genPercentCapable, 3)))

            ' The voltage indicator is added only when the statistics carry voltage results.
            If Statistics.HasVoltageResults Then
                AddIndicator(New VoltageIndicator(Statistics, ComputeNextIndicatorLocation))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets a handle on this node's <see cref="HydroGeneratorSpec">specification</see>, if any
    ''' </summary>
    Public ReadOnly Property Specification As HydroGeneratorSpec
        Get
            Return mySpec
        End Get
    End Property

    Public Overrides Function GetSpecification() As Specification
        Return mySpec
    End Function

    Public Overrides Function GetLabelText() As String
        ' Appends the capacity on a second line only when a specification is set, e.g. the entity
        ' text, a line break, then "(50 kW)".
        Return myHGen.ToString & If(mySpec Is Nothing, String.Empty, vbCrLf & "(" & mySpec.Capacity & " kW)")
    End Function

    Public Overrides Function GetImageString() As String
        Return "HydroGenerator"
    End Function

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' The tooltip uses the shared voltage-aware builder, given this node's entity.
        Return ExtractVoltageSpecifiedTooltipText(myHGen, dgPt, realSite, unitSys, inHtml)
    End Function

    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        ' Removes the generator from its bus's hydro generator collection, recording the change in
        ' the undo pack; with no entity nothing happens.
        If myHGen IsNot Nothing Then myHGen.Bus.HydroGenerators.Remove(myHGen, undos)
    End Sub

    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        ' Without an entity there is nothing to edit.
        If myHGen Is Nothing Then Return Nothing

        Dim b As Bus = myHGen.Bus
        ' Opens the editor for all hydro generators of the bus, preselecting this one and naming
        ' the bus in the title.
        Return New frmHydroGens(b, Nothing, sfUtils) With {
            .InitialSelection = myHGen,
            .ShowToolBar = True,
            .Text = "Edit Hydro Generators of Bus " & b.StringID
        }
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        If myHGen Is Nothing Then Return Nothing

        Return GetParameterStudySelectionControlForBusEntity(myHGen, "Hydro Generator", sfUtils, type)
    End Function

    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        ' Complex-option conflicts are checked first; only if that log has no errors does the
        ' general base check decide.
        Dim sp = TestConnectionForComplexOptions(Me, other, Nothing)
        Return If(sp.HasErrors, sp, MyBase.CanBeConnectedTo(other))
    End Function

    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        ' A bus is the one direct target whose validity depends on the generator itself rather
        ' than a blanket rule.
        Return TestBusAssetCanBeConnectedToBus(myHGen, other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        ' Links to nodes and to other bus assets (batteries, generators, load sections, UPS units)
        ' are refused outright; only buses and the intermediate inverter, switch and transformer
        ' are tested for real.
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        ' Inverters, switches and transformers go through the intermediate test with this node's
        ' entity and the other node's entity.
        Return TestCanConnectBusAssetToIntermediate(myHGen, other.Inverter, False)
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
        Return TestCanConnectBusAssetToIntermediate(myHGen, other.Switch, False)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myHGen, other.Transformer, False)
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

    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' A copy-style bus drop means replacing this generator with a bus, so it is tested as a
        ' replacement; any other bus drop uses the general drop test for this entity.
        If IsCopyAction(evt) Then Return TestDropReplaceBusAssetWithNode(myHGen, droppable)
        Return TestDropEffect(myHGen)
    End Function

#Region "Permit whatever when copying; same object does not need to make such restrictions. "
    'The following exist so that a copy will succeed, but dragging will not be enabled. Incidentally it will possibly enable the visibility of the Compare command for connection as well as potential other features. 
    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' For asset kinds that may replace this generator, TestAllowability receives the base
        ' check as a callback.
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' Copying a hydro generator onto a hydro generator would replace it with the same kind, so
        ' it is refused; a plain move falls back to the base rules.
        If IsCopyAction(evt) Then Return RejectReplaceWithSame(evt)
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' A copy of a node onto this generator is tested as a replacement of the generator by the
        ' node.
        If IsCopyAction(evt) Then Return TestDropReplaceBusAssetWithNode(myHGen, droppable)
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function
#End Region
#Region "Everything executing a drop must be figured down from the simplest 'other' out because there is the possibility that any of the code below will need to call the function that handles the more subordinate item being dropped. "
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WindGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' A copy drop replaces the generator: the new item is built from the bus and moved from
        ' the hydro generator collection into the matching bus collection, and the result carries
        ' no line.
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of WindGenerator, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b), myHGen.Bus.HydroGenerators, myHGen.Bus.WindGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        ' Any other effect is handled as an ordinary drop by the base class.
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of SolarGenerator, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b), myHGen.Bus.HydroGenerators, myHGen.Bus.SolarGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of NaturalGasGenerator, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b), myHGen.Bus.HydroGenerators, myHGen.Bus.NaturalGasGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of DieselGenerator, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b), myHGen.Bus.HydroGenerators, myHGen.Bus.DieselGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of PropaneGenerator, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b), myHGen.Bus.HydroGenerators, myHGen.Bus.PropaneGenerators, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of Battery, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b), myHGen.Bus.HydroGenerators, myHGen.Bus.Batteries, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of ILoadSection, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b), myHGen.Bus.HydroGenerators, myHGen.Bus.LoadSections, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' Switches belong to the microgrid, not the bus, so the factory gets the bus's
            ' microgrid and the new item goes into the microgrid's switch collection.
            Dim res = Me.DoReplaceBusAssetWithOther(Of Switch, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b.Microgrid), myHGen.Bus.HydroGenerators, myHGen.Microgrid.Switches, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        ' A non-copy switch drop is placed on the target diagram's microgrid rather than replacing
        ' this generator.
        Return DoDropOnOtherMG(Of Switch, HydroGenerator)(onto, myHGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches, Nothing)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = Me.DoReplaceBusAssetWithOther(Of Transformer, HydroGenerator)(myHGen, Function(b) droppable.MakeItem(b.Microgrid), myHGen.Bus.HydroGenerators, myHGen.Microgrid.Transformers, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        ' Transformers follow the same pattern as switches: microgrid collection for a
        ' replacement, target diagram's microgrid otherwise.
        Return DoDropOnOtherMG(Of Transformer, HydroGenerator)(onto, myHGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers, Nothing)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' Buses and nodes are created from the microgrid and go into its collections through
            ' the microgrid-level replacement helper.
            Dim res = DoReplaceWithOtherMG(Of Bus, HydroGenerator)(myHGen, Function(mg) droppable.MakeItem(mg), myHGen.Bus.HydroGenerators, myHGen.Microgrid.Busses, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim res = DoReplaceWithOtherMG(Of Node, HydroGenerator)(myHGen, Function(mg) droppable.MakeItem(mg), myHGen.Bus.HydroGenerators, myHGen.Microgrid.Nodes, Nothing)
            Return (res.Item1, Nothing, res.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

#End Region

#Region "Connnections need to be put into order of most delegated out of things.  "
    Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' The remove and add lambdas let the shared helper move this generator between bus hydro
        ' collections through the intermediate, with undo recording.
        ExecuteBusAssetConnectToIntermediate(myHGen, oNode, connectingLink, Function(b, a, u) b.HydroGenerators.Remove(a, u), Sub(b, a, u) b.HydroGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(myHGen, oNode, connectingLink, Function(b, a, u) b.HydroGenerators.Remove(a, u), Sub(b, a, u) b.HydroGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(myHGen, oNode, connectingLink, Function(b, a, u) b.HydroGenerators.Remove(a, u), Sub(b, a, u) b.HydroGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' Connecting straight to a bus uses the same remove and add lambdas with the bus-specific
        ' helper.
        ExecuteBusAssetConnectToBus(myHGen, oNode, connectingLink, Function(b, a, u) b.HydroGenerators.Remove(a, u), Sub(b, a, u) b.HydroGenerators.Add(a, u), undos)
    End Sub

#End Region

    ''' <summary>
    ''' Is drop enabled for nodes that are in the option? No. Otherwise normal rules apply.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled As Util.Pair(Of DragDropEffects, Log)
        Get
            ' Generators inside a complex option get a no-drop result from MakeNoDropOnOptionNode,
            ' whatever the base would allow.
            Return If(myHGen.IsInComplexOption, MakeNoDropOnOptionNode(myHGen), MyBase.IsDropEnabled)
        End Get
    End Property

    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' Editing the label renames the entity, so the diagram text becomes the generator's
        ' identifier.
        myHGen.StringID = Label.Text
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Base disposal runs first; the references are cleared afterwards, which also detaches the
        ' WithEvents handlers.
        MyBase.Dispose(disposing)
        myHGen = Nothing
        mySpec = Nothing
    End Sub

    Private Sub myHGen_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles myHGen.PropertyChanged
        ' Reacts only while the node is in a document and only to a change of the Specifications
        ' list.
        If IsInDocument AndAlso e.PropertyName = "Specifications" Then
            Dim specs = myHGen.Specifications
            ' One specification is tracked; zero or several leave none, and the label then drops
            ' its capacity line.
            mySpec = If(specs.Count = 1, specs(0), Nothing)
            ResetText()
        End If
    End Sub

    Private Sub mySpec_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ' Any change on the tracked specification, such as its capacity, refreshes the label text.
        ResetText()
    End Sub

    Private Sub myHGen_ChangedLocation(sender As ILocated, args As Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myHGen.ChangedLocation
        ' The node moves only when the entity's new location differs, so an unchanged value does
        ' not set Location again.
        If args.NewValue <> Location Then
            Location = args.NewValue
        End If
    End Sub

    ''' <summary>
    ''' The entity is stored before Initialize runs, so anything Initialize calls already sees the
    ''' entity, specification and statistics.
    ''' </summary>
    Public Sub New(forWGen As HydroGenerator, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional spec As HydroGeneratorSpec = Nothing, Optional stats As RenewableGeneratorStatistics = Nothing)
        MyBase.New(forWGen, onView, [readOnly])
        myHGen = forWGen
        mySpec = spec
        [Statistics] = stats

        Initialize()
    End Sub

End Class
