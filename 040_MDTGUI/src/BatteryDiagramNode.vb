' Presents one battery as a node on a microgrid diagram, labelled with its name and, when exactly
' one spec is selected, that spec's charge rate and energy capacity. The connection checks and
' drag/drop handlers decide which other node kinds this node may link to or be replaced by. Most
' of them pass the battery, its bus's Batteries collection and an undo pack to shared helpers in
' the base classes. WithEvents handlers keep the selected spec, the label and the node position in
' step with the battery, and a label edit writes back to the battery's StringID. The constructor
' stores the battery, spec and statistics before it calls Initialize.
Imports Common.Undoing
Imports System.ComponentModel
Imports Common
Imports Common.Entities
Imports Common.Collections
Imports Common.Serialization
Imports Common.JSON
Imports Common.Time
Imports Common.Equipment
Imports Common.Equipment.AssetManagement
Imports Common.Logging
Imports Northwoods.Go
Imports Northwoods.Go.Layout
Imports Common.Reflection
Imports Common.Units.Managed
Imports Common.Units.Converters
Imports Common.Identified
Imports Common.Entities.Locations
Imports Common.Networks
Imports Common.Events
Imports Common.Databinding
Imports MDT.UtilFuncs
Imports Common.Util

''' <summary>Diagram item for a battery within a microgrid</summary>
Public Class BatteryDiagramNode
	Inherits MDTElectricNode

#Region " Properties "

	''' <summary>
	''' Declared WithEvents so the handlers below follow the battery's changes; setting it to
	''' Nothing in Dispose detaches those handlers.
	''' </summary>
	Private WithEvents myBat As Battery

	''' <summary>
	''' The one spec shown in the label. It is replaced whenever the battery's Specifications
	''' change, and its own property changes trigger a label refresh.
	''' </summary>
	Private WithEvents mySpec As BatterySpec

	''' <summary>
	''' Optional analysis results for this battery; when this is Nothing, CreateResultIndicators
	''' adds at most a stat-less marker.
	''' </summary>
	Public Property Statistics As BatteryStatistics

	''' <summary>Get the battery for which this is the diagram item</summary>
	Public ReadOnly Property Battery As Battery
		Get
			Return Me.myBat
		End Get
	End Property
	''' <summary>Get the selected battery spec for which this is the diagram item</summary>
	Public ReadOnly Property Specification As BatterySpec
		Get
			Return Me.mySpec
		End Get
	End Property

#End Region ' Properties

#Region " Base Class Overrides "

	''' <summary>
	''' Builds an unnamed root entry and lets the battery fill in its own child entries, passing the
	''' optional site realization through.
	''' </summary>
	Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
		Dim mainNode As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
		Me.myBat.LoadPropertyEntries(mainNode, sr)
		Return mainNode
	End Function

	Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
		MyBase.CreateResultIndicators(forSol)

		' Without statistics, a read-only diagram gets a StatlessIndicator and an editable one
		' gets nothing more; either way, the indicators added by the base call stay.
		If (Me.Statistics Is Nothing) Then
			If (Me.IsReadOnly) Then Me.AddIndicator(New StatlessIndicator(Me.ComputeNextIndicatorLocation()))
			Return
		End If

		' Add the reliability failure and/or voltage compliance indicators
		If (Me.Statistics.HasReliabilityFailures) Then Me.AddIndicator(New UnreliableIndicator(Statistics, Me.ComputeNextIndicatorLocation()))
		' Both indicators can appear together. Each asks ComputeNextIndicatorLocation for its
		' position at the time it is added, so the voltage indicator's place depends on whether
		' the reliability one was added first.
		If (Me.Statistics.HasVoltageResults) Then Me.AddIndicator(New VoltageIndicator(Statistics, Me.ComputeNextIndicatorLocation()))
	End Sub

	Public Overrides Function GetSpecification() As Specification
		Return Me.mySpec
	End Function

	Public Overrides Function GetLabelText() As String
		' For example, a battery named Bat1 with a spec whose MaxChargeRate is 50 and
		' EnergyCapacity is 200 gives "Bat1", a line break, then "(50 kW, 200 kWh)"; with no spec
		' only the name is shown.
		Return Me.myBat.ToString() & If(Me.mySpec Is Nothing, String.Empty, vbCrLf & "(" & CType(Me.mySpec.MaxChargeRate, String) & " kW, " & CType(Me.mySpec.EnergyCapacity, String) & " kWh)")
	End Function

	Public Overrides Function GetImageString() As String
		Return "Battery"
	End Function

	Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' Delegates to the generic voltage-aware tooltip builder, typed for a battery and its
		' spec.
		Return Me.ExtractVoltageSpecifiedTooltipText(Of Battery, BatterySpec)(Me.myBat, dgPt, realSite, unitSys, inHtml)
	End Function

	Public Overrides Sub DeleteEntity(undos As IUndoPack)
		' Removes only the model entity, through its bus's Batteries collection, so the removal is
		' recorded in the given undo pack.
		If (Me.myBat IsNot Nothing) Then Me.myBat.Bus.Batteries.Remove(Me.myBat, undos)
	End Sub

	Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
		If (Me.myBat Is Nothing) Then Return Nothing

		' Opens the editor for every battery on the same bus, with this battery preselected and
		' the toolbar shown.
		Dim frmBats As frmBatteries = New frmBatteries(Me.myBat.Bus, Nothing, sfUtils) With {.InitialSelection = Me.myBat, .ShowToolBar = True}
		frmBats.Text = "Edit Batteries of Bus " & Me.myBat.Bus.StringID
		Return frmBats
	End Function

	Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As MDTGoNode.PARAM_STUDY_TYPE) As Form
		If (Me.myBat Is Nothing) Then Return Nothing
		' Delegates to the bus-entity helper, passing this battery and the node's entity type.
		Return Me.GetParameterStudySelectionControlForBusEntity(Me.myBat, Me.EntityType, sfUtils, type)
	End Function

	Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
		' The complex-option test runs first. If it reports errors, that log is returned and the
		' base class check is skipped.
		Dim log As Log = MDTGoNode.TestConnectionForComplexOptions(Me, other, Nothing)
		Return If(log.HasErrors, log, MyBase.CanBeConnectedTo(other))
	End Function

	Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
		' A battery links directly to a bus, so the shared bus-asset test decides.
		Return TestBusAssetCanBeConnectedToBus(Me.myBat, other)
	End Function

	Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
		Return MDTGoNode.GetRejectUnconnectableTypes(Me, other)
	End Function

	Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
		' A battery may not link straight to another bus asset such as a battery, generator, load
		' section or UPS; each case returns an error that points the user to an intermediate bus.
		Return MakeErrorLog("Batteries cannot be directly connected to each other.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
		Return MakeErrorLog("Diesel generators cannot be directly connected to batteries.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
		' Inverters, switches and transformers count as intermediates. They go through the shared
		' intermediate test, always with the flag set to False.
		Return TestCanConnectBusAssetToIntermediate(Me.myBat, other.Inverter, False)
	End Function

	Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Log
		Return MakeErrorLog("Load sections cannot be directly connected to batteries.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
		Return MakeErrorLog("Natural gas generators cannot be directly connected to batteries.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
		Return MakeErrorLog("Solar generators cannot be directly connected to batteries.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
		Return TestCanConnectBusAssetToIntermediate(Me.myBat, other.Switch, False)
	End Function

	Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
		Return TestCanConnectBusAssetToIntermediate(Me.myBat, other.Transformer, False)
	End Function

	Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Log
		Return MakeErrorLog("UPSs cannot be directly connected to batteries.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
		Return MakeErrorLog("Wind generators cannot be directly connected to batteries.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Log
		Return MakeErrorLog("Hydro generators cannot be directly connected to batteries.  Connect to an intermediate bus if necessary.")
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		' A copy drop means the dropped bus would replace this battery; any other drop effect is
		' tested as an ordinary drop onto the battery.
		If (IsCopyAction(evt)) Then Return Me.TestDropReplaceBusAssetWithNode(Me.myBat, droppable) Else Return Me.TestDropEffect(Me.myBat)
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		' A copy drop is checked as a replacement; any other drop is refused with a None effect
		' and the unconnectable-types log.
		If (IsCopyAction(evt)) Then Return Me.TestDropReplaceBusAssetWithNode(Me.myBat, droppable) Else Return MakeNonePair(GetRejectUnconnectableTypes(Me, droppable))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		' A battery dropped on a battery is always refused: as a copy because it would replace a
		' battery with a battery, and otherwise as a same-type connection.
		If (IsCopyAction(evt)) Then Return RejectReplaceWithSame(evt) Else Return MakeNonePair(GetRejectSameTypeConnectLog(Me))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		' The lambda wraps the base implementation, because MyBase can only be used inside this
		' class, so TestAllowability can fall back to the inherited rule when it needs to.
		Return Me.TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return Me.TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return Me.TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return Me.TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return Me.TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return Me.TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
	End Function

	Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return Me.TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
	End Function

	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		' On a copy the battery is replaced by a new switch. The switch is built from the
		' microgrid and stored in the microgrid's Switches, not in a bus collection, and no line
		' is returned. Other effects place the switch via DoDropOnOtherMG on the target diagram's
		' microgrid.
		If (evt.Effect = DragDropEffects.Copy) Then
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of Switch, Battery)(Me.myBat, Function(b) droppable.MakeItem(b.Microgrid), Me.myBat.Bus.Batteries, Me.myBat.Microgrid.Switches)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return DoDropOnOtherMG(onto, Me.myBat, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches, Nothing)
		End If
	End Function
	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' Same pattern as the switch case: the transformer is built from the microgrid and
			' kept in the microgrid's Transformers.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of Transformer, Battery)(Me.myBat, Function(b) droppable.MakeItem(b.Microgrid), Me.myBat.Bus.Batteries, Me.myBat.Microgrid.Transformers)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return DoDropOnOtherMG(onto, Me.myBat, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers, Nothing)
		End If
	End Function
	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WindGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' Generators are built from the battery itself and go into the same bus's collection,
			' so the new item takes the battery's place on that bus. Non-copy drops fall back to
			' the base class.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of WindGenerator, Battery)(Me.myBat, Function(b) droppable.MakeItem(b), Me.myBat.Bus.Batteries, Me.myBat.Bus.WindGenerators)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return MyBase.ExecuteDrop(onto, droppable, evt)
		End If
	End Function
	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' On a copy the battery on its bus is replaced by a solar generator; other drops use
			' the base class behaviour.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of SolarGenerator, Battery)(Me.myBat, Function(b) droppable.MakeItem(b), Me.myBat.Bus.Batteries, Me.myBat.Bus.SolarGenerators)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return MyBase.ExecuteDrop(onto, droppable, evt)
		End If
	End Function

	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' On a copy the battery on its bus is replaced by a hydro generator; other drops use
			' the base class behaviour.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of HydroGenerator, Battery)(Me.myBat, Function(b) droppable.MakeItem(b), Me.myBat.Bus.Batteries, Me.myBat.Bus.HydroGenerators)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return MyBase.ExecuteDrop(onto, droppable, evt)
		End If
	End Function
	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' On a copy the battery on its bus is replaced by a natural gas generator; other drops
			' use the base class behaviour.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of NaturalGasGenerator, Battery)(Me.myBat, Function(b) droppable.MakeItem(b), Me.myBat.Bus.Batteries, Me.myBat.Bus.NaturalGasGenerators)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return MyBase.ExecuteDrop(onto, droppable, evt)
		End If
	End Function
	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' On a copy the battery on its bus is replaced by a diesel generator; other drops use
			' the base class behaviour.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of DieselGenerator, Battery)(Me.myBat, Function(b) droppable.MakeItem(b), Me.myBat.Bus.Batteries, Me.myBat.Bus.DieselGenerators)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return MyBase.ExecuteDrop(onto, droppable, evt)
		End If
	End Function
	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' On a copy the battery on its bus is replaced by a propane generator; other drops use
			' the base class behaviour.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of PropaneGenerator, Battery)(Me.myBat, Function(b) droppable.MakeItem(b), Me.myBat.Bus.Batteries, Me.myBat.Bus.PropaneGenerators)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return MyBase.ExecuteDrop(onto, droppable, evt)
		End If
	End Function
	Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
		If (evt.Effect = DragDropEffects.Copy) Then
			' The load-section case uses the ILoadSection interface as the type argument, since
			' the bus's LoadSections collection holds that type.
			Dim replaced As (IMicrogridEntity, IUndoPack) = Me.DoReplaceBusAssetWithOther(Of ILoadSection, Battery)(Me.myBat, Function(b) droppable.MakeItem(b), Me.myBat.Bus.Batteries, Me.myBat.Bus.LoadSections)
			Return (replaced.Item1, Nothing, replaced.Item2)
		Else
			Return MyBase.ExecuteDrop(onto, droppable, evt)
		End If
	End Function

	Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
		' The remove and add lambdas tell the shared helper how to move the battery between buses'
		' Batteries collections, recording both steps in the undo pack.
		Me.ExecuteBusAssetConnectToIntermediate(Of Battery)(Me.myBat, oNode, connectingLink, Function(b, a, u) b.Batteries.Remove(a, u), Sub(b, a, u) b.Batteries.Add(a, u), undos)
	End Sub
	Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
		Me.ExecuteBusAssetConnectToIntermediate(Of Battery)(Me.myBat, oNode, connectingLink, Function(b, a, u) b.Batteries.Remove(a, u), Sub(b, a, u) b.Batteries.Add(a, u), undos)
	End Sub
	Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
		Me.ExecuteBusAssetConnectToIntermediate(Of Battery)(Me.myBat, oNode, connectingLink, Function(b, a, u) b.Batteries.Remove(a, u), Sub(b, a, u) b.Batteries.Add(a, u), undos)
	End Sub

	Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
		' Same remove and add delegates as the intermediate cases, but the helper attaches the
		' battery directly to the target bus.
		Me.ExecuteBusAssetConnectToBus(Of Battery)(Me.myBat, oNode, connectingLink, Function(b, a, u) b.Batteries.Remove(a, u), Sub(b, a, u) b.Batteries.Add(a, u), undos)
	End Sub

	Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
		Get
			' A battery inside a complex option accepts no drops; otherwise the base rule applies.
			If (Me.myBat.IsInComplexOption) Then Return MakeNoDropOnOptionNode(Me.myBat) Else Return MyBase.IsDropEnabled
		End Get
	End Property

	Protected Overrides Sub OnLabelChanged(oldLabel As String)
		' Writes a label edit back to the battery's StringID, so the model keeps the name typed on
		' the diagram.
		Me.myBat.StringID = Me.Label.Text
	End Sub

	Protected Overrides Sub Dispose(disposing As Boolean)
		' The base disposal runs first; clearing the WithEvents fields afterwards detaches the
		' handlers, so a disposed node stops reacting to battery or spec changes.
		MyBase.Dispose(disposing)
		Me.myBat = Nothing
		Me.mySpec = Nothing
	End Sub

#End Region ' Base Class Overrides

#Region " Property Change Handling "

	Private Sub myBat_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles myBat.PropertyChanged
		' Reacts only while the node is in a document and only to a change of the Specifications
		' property.
		If (Me.IsInDocument AndAlso e.PropertyName = "Specifications") Then
			Dim specs As IKeyedCollectionWithUndo(Of Guid, BatterySpec) = Me.myBat.Specifications
			' A spec is shown only when exactly one is selected. With zero or several, mySpec
			' becomes Nothing and the label falls back to the name alone.
			Me.mySpec = If(specs.Count = 1, specs(0), Nothing)
			Me.ResetText()
		End If
	End Sub

	Private Sub mySpec_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
		' Any change on the spec refreshes the text, because the label shows the spec's charge
		' rate and capacity.
		Me.ResetText()
	End Sub

	Private Sub myBat_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myBat.ChangedLocation
		' Moves the node to follow the battery's new location. The comparison skips the assignment
		' when the node already sits at that point.
		If (args.NewValue <> Me.Location) Then Me.Location = args.NewValue
	End Sub

#End Region ' Property Change Handling

#Region " Constructor "

	''' <summary>
	''' The spec and statistics are optional. Without a spec the label shows only the name, and
	''' without statistics no result indicators are added beyond the base ones and the stat-less
	''' marker.
	''' </summary>
	Public Sub New(forBat As Battery, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional spec As BatterySpec = Nothing, Optional stats As BatteryStatistics = Nothing)
		MyBase.New(forBat, onView, [readOnly])
		Me.myBat = forBat
		Me.mySpec = spec
		Me.Statistics = stats
		Me.Initialize()
	End Sub

#End Region ' Constructor


End Class
