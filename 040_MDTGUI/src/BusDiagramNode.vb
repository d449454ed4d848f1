Imports System.ComponentModel
Imports Common.Entities
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' Diagram node for one Bus. Bus assets (generators, batteries, loads, inverters and UPSs) hang
''' off the bus, either directly or through intermediate assets; other busses and nodes join it by
''' lines. Assets dropped on the bus are added to it and linked to it.
''' </summary>
Public Class BusDiagramNode
    Inherits MDTElectricNode

#Region "Fields and Properties"

    ''' <summary>
    ''' Mirrors one Bus on the diagram. It builds the node's properties, tooltip, editor and result
    ''' indicators from that bus. It checks which links and drops are allowed and carries them out
    ''' through undo packs. Connection tests and executions dispatch on the other node's type:
    ''' terminal assets and intermediate assets (switches, transformers, inverters, UPSs) each use
    ''' their own helpers. Drop handlers build a new asset through the palette item's MakeItem and
    ''' add it to the matching collection of myBus. Changes to the bus's location and StringID flow
    ''' back into the node through WithEvents handlers.
    ''' </summary>
    Private WithEvents myBus As Bus

    ''' <summary>
    ''' Nothing means no results are available, which changes the indicators CreateResultIndicators
    ''' adds.
    ''' </summary>
    Public Property Statistics As BusStatistics

    ''' <summary>
    ''' Returns the same object as myBus, so it reads Nothing once Dispose has run.
    ''' </summary>
    Public ReadOnly Property Bus As Bus
        Get
            Return myBus
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(forBus As Bus, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional stats As BusStatistics = Nothing)
        ' Any base-class code that runs inside MyBase.New sees myBus and Statistics as Nothing,
        ' because this class sets them only after the base constructor returns.
        MyBase.New(forBus, onView, [readOnly])
        myBus = forBus
        Statistics = stats
        ' Initialize runs after the bus and statistics are set, so everything it calls sees them.
        Initialize()
    End Sub

#End Region

#Region "Base Class Overrides"

    Public Overrides Function GetImageString() As String
        ' The same constant key is returned for every bus node, whatever the bus's state.
        Return "Bus"
    End Function

    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        ' A blank root entry with no name or value; the bus adds its own entries beneath it, and
        ' sr is passed along unchanged.
        Dim pe As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        myBus.LoadPropertyEntries(pe, sr)
        Return pe
    End Function

    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        ' The base indicators are added first, so ComputeNextIndicatorLocation places the ones
        ' below after them.
        MyBase.CreateResultIndicators(forSol)
        ' Without statistics only a read-only node shows that results are missing.
        If Statistics Is Nothing Then
            If IsReadOnly Then AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
            Return
        End If
        ' The load-service indicator needs at least one load section on the bus, even when
        ' statistics exist. For example, a bus with two load sections and voltage results gets the
        ' load-service indicator, then the voltage indicator.
        If myBus.LoadSections.Count > 0 Then AddIndicator(New LoadServiceIndicator(Statistics, ComputeNextIndicatorLocation()))
        If Statistics.HasVoltageResults Then AddIndicator(New VoltageIndicator(Statistics, ComputeNextIndicatorLocation()))
    End Sub

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing,
                                             Optional unitSys As Common.Units.Managed.System = Nothing,
                                             Optional inHtml As Boolean = True) As String
        ' The tooltip is built by the generic voltage-specified helper, with Bus as the entity
        ' type and Specification as the spec type; the point, realization, unit system and HTML
        ' flag pass through unchanged.
        Return ExtractVoltageSpecifiedTooltipText(Of Bus, Specification)(myBus, dgPt, realSite, unitSys, inHtml)
    End Function

    ''' <summary>
    ''' The bus leaves its microgrid, recorded in the undo pack; a disposed node removes nothing.
    ''' </summary>
    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        If myBus IsNot Nothing Then myBus.Microgrid.Busses.Remove(myBus, undos)
    End Sub

    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        ' After Dispose there is no bus to edit, so callers get Nothing instead of a form.
        If myBus Is Nothing Then Return Nothing
        Return New frmBusWizardMain(myBus, sfUtils)
    End Function

    Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
        ' No disconnect entries are added for a bus; the menu is left untouched and zero is
        ' returned.
        Return 0
    End Function

    ''' <summary>
    ''' A bus that belongs only to a design option takes no drops.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            ' The test is membership in the microgrid's own bus list. A bus not found there gets
            ' the no-drop result built from the bus, whatever the base class would allow.
            If Not myBus.Microgrid.Busses.Contains(myBus) Then Return MakeNoDropOnOptionNode(myBus)
            Return MyBase.IsDropEnabled
        End Get
    End Property

    ''' <summary>Editing the label on the diagram renames the bus.</summary>
    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' The label's new text becomes the bus's StringID as it stands; oldLabel is not used.
        myBus.StringID = Label.Text
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Base disposal runs while myBus still refers to the bus.
        MyBase.Dispose(disposing)
        ' Clearing the WithEvents field detaches its handlers.
        myBus = Nothing
    End Sub

#End Region

#Region "Connection Tests"

    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        ' Complex-option conflicts are checked before the type-specific rules.
        Dim test As Log = TestConnectionForComplexOptions(Me, other, Nothing)
        ' Only errors stop the check here. If the complex-option log holds just warnings, the
        ' method returns the base log instead, and those warnings are not passed on.
        If test.HasErrors Then Return test
        Return MyBase.CanBeConnectedTo(other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        ' Linking a bus to itself is refused. Any other bus may be linked with no further checks,
        ' and the shared empty log is returned.
        If other Is Me Then Return GetRejectSelfConnectLog(Me)
        Return EMPTY_LOG
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        ' Terminal assets (batteries, each generator kind and load sections) all use one rule,
        ' applied to the other node's entity and this bus.
        Return TestBusAssetCanBeConnectedToBus(other.Battery, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(other.DieselGenerator, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As PropaneGeneratorDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(other.PropaneGenerator, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(other.NaturalGasGenerator, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(other.SolarGenerator, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(other.WindGenerator, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(other.HydroGenerator, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(other.LoadSection, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
        ' An intermediate asset sits between a bus and terminal assets, so it uses the
        ' intermediate-asset check instead of the terminal one.
        Return CheckIntermediateAssetCanBeConnectedToBus(other.Switch, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return CheckIntermediateAssetCanBeConnectedToBus(other.Transformer, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        Return CheckIntermediateAssetCanBeConnectedToBus(other.Inverter, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Log
        Return CheckIntermediateAssetCanBeConnectedToBus(other.UPS, Me)
    End Function

#End Region

#Region "Connection Execution"

    ' A bus asset linked to this bus joins it; an intermediate asset linked to it brings the
    ' terminal assets on its paths to this bus.

    Public Overrides Sub ExecuteConnect(oNode As BatteryDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' Terminal assets go to MoveBusEntity with myBus as the target; the connecting link is not
        ' used for them.
        MoveBusEntity(oNode.Battery, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As DieselGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        MoveBusEntity(oNode.DieselGenerator, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As PropaneGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        MoveBusEntity(oNode.PropaneGenerator, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As NaturalGasGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        MoveBusEntity(oNode.NaturalGasGenerator, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As SolarGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        MoveBusEntity(oNode.SolarGenerator, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As WindGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        MoveBusEntity(oNode.WindGenerator, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As HydroGeneratorDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        MoveBusEntity(oNode.HydroGenerator, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As LoadSectionDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        MoveBusEntity(oNode.LoadSection, myBus, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' Intermediate assets receive this node and the connecting link, unlike terminal assets,
        ' which receive only the bus.
        ExecuteConnectIntermediateToBus(oNode.Switch, Me, connectingLink, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteConnectIntermediateToBus(oNode.Transformer, Me, connectingLink, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteConnectIntermediateToBus(oNode.Inverter, Me, connectingLink, undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As UPSDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteConnectIntermediateToBus(oNode.UPS, Me, connectingLink, undos)
    End Sub

#End Region

#Region "Drop Tests"

    ''' <summary>A bus cannot be drop-replaced with another bus; a new bus may be linked to it.</summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' The shared same-type test on the drag decides whether a bus dropped here may copy or
        ' replace.
        Return CanCopyOrReplaceOnSameTest(evt)
    End Function

    ''' <summary>
    ''' Replacing a bus with a node would leave its assets without a bus, so only a linked node
    ''' is allowed.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' A copy-type drag asks to replace this node and is refused, naming the droppable. Any
        ' other drag passes only when the node accepts drops at all, so an option-only bus still
        ' refuses it.
        If IsCopyAction(evt) Then Return MakeNoReplaceAllowedPair(droppable)
        Return DropEnabledOnlyTest()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestBusAssetDrop(droppable, evt)
    End Function

    ''' <summary>
    ''' Bus assets dropped on the bus are added to it; they cannot replace it.
    ''' </summary>
    Private Function TestBusAssetDrop(droppable As DroppableDiagramItemRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Same rule as for a node drop: a copy-type drag means replacement and is refused; any
        ' other drag depends on whether the node accepts drops.
        If IsCopyAction(evt) Then Return MakeNoReplaceAllowedPair(droppable)
        Return DropEnabledOnlyTest()
    End Function

#End Region

#Region "Drop Execution"

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' Each bus-asset drop passes a factory that builds the item for myBus through the palette
        ' item. It also passes an adder that puts the item into the bus collection of its type
        ' under the drop's undo pack.
        Return DoDropOnOtherBusEntity(Of DieselGenerator, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.DieselGenerators.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return DoDropOnOtherBusEntity(Of PropaneGenerator, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.PropaneGenerators.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return DoDropOnOtherBusEntity(Of NaturalGasGenerator, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.NaturalGasGenerators.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return DoDropOnOtherBusEntity(Of SolarGenerator, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.SolarGenerators.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WindGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return DoDropOnOtherBusEntity(Of WindGenerator, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.WindGenerators.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return DoDropOnOtherBusEntity(Of HydroGenerator, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.HydroGenerators.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return DoDropOnOtherBusEntity(Of Battery, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.Batteries.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' The undo pack is created here, before the drop, so the drop and the configuration step
        ' below can share it.
        Dim undos As IUndoPack = MakeDropOnOtherUndoPack(droppable, myBus)
        ' Unlike the other asset drops, the pack made above is passed in explicitly.
        Dim res As (IMicrogridEntity, Line, IUndoPack) = DoDropOnOtherBusEntity(Of LoadSection, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.LoadSections.Add(i, u), undos)
        ' The stored configuration of the palette item goes into the same undo step as the drop.
        ApplyStoredConfiguration(droppable, TryCast(res.Item1, LoadSection), undos)
        Return res
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As InverterDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return DoDropOnOtherBusEntity(Of Inverter, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.Inverters.Add(i, u))
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As UPSDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim res As (IMicrogridEntity, Line, IUndoPack) = DoDropOnOtherBusEntity(Of UninterruptiblePowerSupply, Bus)(onto, myBus, Function(b) droppable.MakeItem(b), Sub(b, i, u) b.UninterruptiblePowerSupplies.Add(i, u))
        ' The UPS and the undo pack returned by the drop are passed on, so any load-section
        ' changes join the same undo step as the drop.
        ManageUPSLoadSection(res.Item1, res.Item3)
        Return res
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' A bus dropped on a bus goes through the microgrid drop-or-replace helper. It receives
        ' the drag event, this bus, and both this bus's microgrid bus list and the diagram
        ' microgrid's bus list.
        Return ExecuteDropOrReplaceMG(Of Bus, Bus)(evt, onto, myBus, Function(mg) droppable.MakeItem(mg), myBus.Microgrid.Busses, onto.Microgrid.Busses)
    End Function

#End Region

#Region "Property Change Handling"

    ''' <summary>
    ''' Keeps the node's position in step with the bus's stored location when the bus reports a
    ''' move.
    ''' </summary>
    Private Sub myBus_ChangedLocation(sender As ILocated, args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myBus.ChangedLocation
        ' Assigns only when the point differs, so an equal location changes nothing.
        If args.NewValue <> Location Then Location = args.NewValue
    End Sub

    Private Sub myBus_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles myBus.PropertyChanged
        ' Only StringID changes reset the text, and only while the node is in a document; every
        ' other property change is ignored here.
        If IsInDocument AndAlso e.PropertyName = "StringID" Then ResetText()
    End Sub

#End Region

End Class
