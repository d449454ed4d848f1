' Wraps a diesel generator as a diagram node: it labels the node with the generator's capacity,
' builds result indicators from simulation statistics, and decides which links and drag-drops are
' permitted before carrying them out. The constructor stores the generator, an optional
' specification and statistics, then calls Initialize. Each CanBeConnectedTo or
' IsDropEffectAllowed overload only returns a verdict; the matching ExecuteConnect or ExecuteDrop
' then changes the model and records each change in an IUndoPack. Event handlers keep the
' specification, label and location in step with the model object, and Dispose clears both
' references.
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataStructures
Imports Common.Events
Imports Common.Identified
Imports Common.Logging.GUI.ucLogEntryViewer
Imports Common.Logging
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports MDT.UtilFuncs
Imports Common.GUI.Undoing
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Northwoods.Go
Imports System.Linq

''' <summary>
''' Node for one DieselGenerator; fuel-generator behaviour it does not override comes from
''' FossilGeneratorDiagramNode.
''' </summary>
Public Class DieselGeneratorDiagramNode
    Inherits FossilGeneratorDiagramNode

#Region "Members"

    ''' <summary>
    ''' Declared WithEvents so the PropertyChanged and ChangedLocation handlers below follow
    ''' whichever generator is assigned; set in the constructor and cleared in Dispose.
    ''' </summary>
    Private WithEvents myDGen As DieselGenerator

    ''' <summary>
    ''' Specification shown in the label; it is replaced whenever the generator's Specifications
    ''' property changes, and being WithEvents, its own property changes also refresh the label.
    ''' </summary>
    Private WithEvents mySpec As DieselGeneratorSpec

    ''' <summary>
    ''' Shared by every instance, so both message managers below draw log entry prototypes from one
    ''' provider.
    ''' </summary>
    Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider()

    ''' <summary>
    ''' OK-style notice, used when a dropped tank cannot go into the complex design option the
    ''' generator belongs to.
    ''' </summary>
    Protected Shared ReadOnly MMDroppedOnMG As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.OK, New Size(450, 100), Nothing, "The following messages were reported while dropping on a diesel generator:", "", -1, True, False, "Diagram Modification")

    ''' <summary>
    ''' Yes/No prompt; ExecuteDrop for thermal loads reads its LastResponse to pick the target
    ''' collection.
    ''' </summary>
    Protected Shared ReadOnly MMInstallOnCDOOrMG As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(450, 100), Nothing, "The following messages were reported while dropping on a diesel generator:", "", -1, True, False, "Diagram Modification")

#End Region

#Region "Properties"

    ''' <summary>
    ''' Simulation results for this generator; Nothing means no results, which
    ''' CreateResultIndicators treats separately.
    ''' </summary>
    Public Property Statistics As FuelBasedGeneratorStatistics

    Public ReadOnly Property DieselGenerator As DieselGenerator
        Get
            Return Me.myDGen
        End Get
    End Property

    ''' <summary>
    ''' Builds an empty root entry and lets the generator fill in its own entries, optionally for a
    ''' given site realization.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim pe As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)

        Me.DieselGenerator.LoadPropertyEntries(pe, sr)

        Return pe
    End Function

    ''' <summary>
    ''' Indicators are stacked in call order, since each one is placed at the location
    ''' ComputeNextIndicatorLocation returns at that moment; the base class adds its indicators
    ''' first.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        ' Without statistics, only a read-only node gets a placeholder indicator; an editable node
        ' gets none.
        If IsNothing(Me.Statistics) Then
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
            End If
        Else
            'create an indicator for the statistics collected (Note: measurementType is in annual fuel consumption/annual fuel delivery where fuel delivery is in gallons)
            If Me.Statistics.HasReliabilityFailures Then
                AddIndicator(New UnreliableIndicator(Me.Statistics, ComputeNextIndicatorLocation()))
            End If
            AddIndicator(New FossilGeneratorStatIndicator(Me.Statistics, Driver.Units.Gallon, ComputeNextIndicatorLocation()))
            'compare usage and capacity factor, should be usage measured as Q/P ends up H/year (P/Q capacity factor ends up with Q/H = P)
            Dim mgRealization = forSol.RealizedSite.MicrogridRealization(Me.myDGen.Microgrid)
            Dim bRealization = mgRealization.BusRealization(Me.myDGen.Bus)
            Dim dsTotal As Double = mgRealization.TotalDieselEnergyProduced
            Dim measuredQ As Double = Me.Statistics.Energy.Sum
            Dim percentPossibleGen As Double = mgRealization.FixedDieselGeneration
            Dim spec = bRealization.DieselGeneratorSpecification(Me.myDGen)
            ' If the bus realization has no specification for this generator, capacity counts as
            ' 0, which makes theoGenCap 0.
            Dim capacityP As Double = If(spec Is Nothing, 0, spec.Capacity)
            ' Both ratios guard against a zero divisor and use 0 instead, so no Infinity or NaN
            ' reaches the indicator. Example: capacity 200 and FixedDieselGeneration 1000 give
            ' theoGenCap 0.2.
            Dim theoGenCap As Double = If(percentPossibleGen = 0, 0, capacityP / percentPossibleGen) 'what would the generator be at in terms of capacity if it were at full potential (e.g. dsTotal) (theoretically)
            ' Example: a measured energy sum of 300 against a microgrid diesel total of 1000 gives
            ' genUsage 0.3.
            Dim genUsage As Double = If(dsTotal = 0, 0, measuredQ / dsTotal)
            ' Both ratios are rounded to 3 decimals before comparing, so float noise cannot flip
            ' the result. With the numbers above, 0.3 >= 0.2 passes; 0.2004 and 0.1996 both round
            ' to 0.200 and also pass.
            AddIndicator(New PerformanceIndicator(GetGeneratorUsagePerformanceMsg("diesel", genUsage, theoGenCap), ComputeNextIndicatorLocation(), (Math.Round(genUsage, 3) >= Math.Round(theoGenCap, 3))))

            ' create an indicator for the voltage
            If Statistics.HasVoltageResults Then AddIndicator(New VoltageIndicator(Statistics, ComputeNextIndicatorLocation))
        End If
    End Sub

    Public ReadOnly Property Specification As DieselGeneratorSpec
        Get
            Return Me.mySpec
        End Get
    End Property

#End Region

#Region "Overriden methods"

    Public Overrides Function GetSpecification() As Specification
        Return Me.mySpec
    End Function

    Public Overrides Function GetLabelText() As String
        ' Label is the generator's text, plus a second line with the capacity when a specification
        ' is set, e.g. "DG1" then "(150 kW)"; without a specification it is the text alone.
        Return myDGen.ToString() & If(IsNothing(mySpec), String.Empty, vbCrLf & "(" & mySpec.Capacity & " kW)")
    End Function

    Public Overrides Function GetImageString() As String
        Return "DieselGenerator"
    End Function

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' Tooltip text comes from the shared helper for voltage-specified assets, typed to the
        ' diesel generator and its specification.
        Return ExtractVoltageSpecifiedTooltipText(Of DieselGenerator, DieselGeneratorSpec)(myDGen, dgPt, realSite, unitSys, inHtml)
    End Function

    ''' <summary>
    ''' Deletion removes the generator from its bus's collection and records the removal in undos;
    ''' with no generator it does nothing.
    ''' </summary>
    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        If Not IsNothing(myDGen) Then
            myDGen.Bus.DieselGenerators.Remove(myDGen, undos)
        End If
    End Sub

    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        If myDGen Is Nothing Then Return Nothing
        ' Opens the bus-wide diesel generator editor with this generator preselected.
        Dim frm As New frmDieselGens(myDGen.Bus, Nothing, sfUtils) With {.InitialSelection = myDGen, .ShowToolBar = True}
        frm.Text = "Edit Diesel Generators of Bus " & myDGen.Bus.StringID
        Return frm
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(ByVal sfUtils As SubformUtilities, ByVal type As PARAM_STUDY_TYPE) As System.Windows.Forms.Form
        If (myDGen Is Nothing) Then Return Nothing
        Return GetParameterStudySelectionControlForBusEntity(myDGen, "Diesel Generator", sfUtils, type)
    End Function

    ''' <summary>
    ''' Thermal loads and diesel tanks need link-specific tests; every other generic node type is
    ''' left to the base class.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        If TypeOf (other) Is ThermalLoadDiagramNode Then
            Return TestForThermalLineConnection(other)
        ElseIf TypeOf (other) Is DieselTankDiagramNode Then
            Return TestForDieselFuelLineConnection(other)
        Else
            Return MyBase.CanBeConnectedTo(other)
        End If
    End Function

    ''' <summary>
    ''' Bus links are judged by the shared bus-asset test using this generator.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(myDGen, other)
    End Function

    ''' <summary>
    ''' Node types a generator may not link to all get the same rejection log, here and in the
    ''' overloads below that call GetRejectUnconnectableTypes.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <summary>
    ''' A tank may link once: allowed when its GUID is not yet among the generator's Tanks,
    ''' otherwise an error naming both.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As DieselTankDiagramNode) As Log
        'only allow connection if this node is not already connected
        If Not myDGen.Tanks.ContainsKey(other.DieselTank.GUID) Then Return EMPTY_LOG
        Return MakeErrorLog(FirstCharUpper(other.DieselTank.GetTypeAndIDString()) & " is already connected to " & myDGen.GetTypeAndIDString() & ".")
    End Function

    ''' <summary>
    ''' At most one thermal load per generator. A relink is always allowed; otherwise a link is
    ''' allowed only when no load is set, and the error text differs when the other node is the
    ''' current load.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As ThermalLoadDiagramNode) As Log
        'the link that called this is a thermal line, so no need to check the line
        If (Me.IsRelinkingThermalLoad) Then Return EMPTY_LOG
        Dim oldTL As ThermalLoad = myDGen.ThermalLoad
        'only allow connection if this node and other node are not connected
        If IsNothing(myDGen.ThermalLoad) Then Return EMPTY_LOG
        If other.ThermalLoad Is oldTL Then Return MakeErrorLog(FirstCharUpper(myDGen.GetTypeAndIDString()) & " is already connected to " & oldTL.GetTypeAndIDString() & ".")
        Return MakeErrorLog(FirstCharUpper(myDGen.GetTypeAndIDString) & " is already connected to " & myDGen.ThermalLoad.GetTypeAndIDString & " and cannot be connected to more than one.")
    End Function

    ''' <summary>
    ''' Inverters, switches and transformers all use the intermediate-connection helper with the
    ''' same False flag.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myDGen, other.Inverter, False)
    End Function

    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As PropaneGeneratorDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myDGen, other.Switch, False)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myDGen, other.Transformer, False)
    End Function
    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function
    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

#End Region

    ''' <summary>
    ''' A copy action (replace) is refused for tanks; any other effect is allowed as requested.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As DieselTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then Return MakeNoReplaceAllowedPair(droppable)
        Return GetAllowedDropLog(GetSpecifiedEffect(evt))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As ThermalLoadDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then Return MakeNoReplaceAllowedPair(droppable)
        ' A thermal load can be dropped only while the generator has none.
        If myDGen.ThermalLoad Is Nothing Then Return GetAllowedDropLog(GetSpecifiedEffect(evt))
        Return MakeNonePair(myDGen.GetTypeAndIDString() & " is already connected to " & myDGen.ThermalLoad.GetTypeAndIDString())
    End Function

    ''' <summary>
    ''' Copying a bus onto the generator is a replace request checked by the bus-asset replace test;
    ''' other effects use the general drop test for this generator.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then Return TestDropReplaceBusAssetWithNode(myDGen, droppable)
        Return TestDropEffect(myDGen)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' The lambda hands the base implementation to TestAllowability, so the helper can fall
        ' back on it; the same pattern repeats for the overloads below that call TestAllowability.
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    ''' <summary>
    ''' Copy-dropping a diesel generator here is refused through RejectReplaceWithSame; moves go to
    ''' the base class.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then
            Return RejectReplaceWithSame(evt)
        End If
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    ''' <summary>
    ''' Propane generators are refused the same way on copy rather than going through
    ''' TestAllowability.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then
            Return RejectReplaceWithSame(evt)
        End If
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function
    ''' <summary>
    ''' Copying a node onto the generator is a replace request; other effects go to the base class.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then
            Return TestDropReplaceBusAssetWithNode(myDGen, droppable)
        End If
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    ''' <summary>
    ''' Copy means replace: the generator leaves its bus's collection and a new switch is made for
    ''' the bus's microgrid. The With block turns the helper's pair into the triple with no Line.
    ''' Other effects add the switch to the target diagram's microgrid.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b.Microgrid), myDGen.Bus.DieselGenerators, myDGen.Microgrid.Switches, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return DoDropOnOtherMG(onto, myDGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Same as the switch case, with transformers in the microgrid's Transformers collection.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b.Microgrid), myDGen.Bus.DieselGenerators, myDGen.Microgrid.Transformers, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return DoDropOnOtherMG(onto, myDGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Bus-level assets like wind generators are built on the bus itself, not the microgrid, and
    ''' take the generator's place in that bus's collection.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WindGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b), myDGen.Bus.DieselGenerators, myDGen.Bus.WindGenerators, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b), myDGen.Bus.DieselGenerators, myDGen.Bus.SolarGenerators, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b), myDGen.Bus.DieselGenerators, myDGen.Bus.HydroGenerators, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b), myDGen.Bus.DieselGenerators, myDGen.Bus.NaturalGasGenerators, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b), myDGen.Bus.DieselGenerators, myDGen.Bus.Batteries, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b), myDGen.Bus.DieselGenerators, myDGen.Bus.LoadSections, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function
    ''' <summary>
    ''' Returns the tank and undos only, without a Line. The tank always goes to the microgrid,
    ''' never into a complex option; the user is only told when the generator is in one.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As DieselTankDropRep, evt As DragEventArgs) As (IMicrogridEntity, IUndoPack)
        If EntityIsInComplexOption Then
            MMDroppedOnMG.Show(New Log(LogCategories.Information, "The resulting diesel tank will be installed in the microgrid and not the complex design option."))
        End If
        Dim mg As Microgrid = onto.Microgrid
        Dim newDT As DieselTank = droppable.MakeItem(mg)
        ' The new tank is placed relative to this generator in the diagram view.
        newDT.Location = UtilFuncs.ComputeDropLocation(newDT, myDGen, onto.gvDiagram)
        ' The undo pack is made before the two adds so both are recorded in it and undone in
        ' sequence.
        Dim undos As IUndoPack = MakeDropOnOtherUndoPack(newDT, myDGen, ICompoundUndoable.BehaviorType.Sequential)
        mg.DieselTanks.Add(newDT, undos)
        ' The tank is registered in the microgrid before it is linked to the generator.
        myDGen.Tanks.Add(newDT, undos)
        Return (newDT, undos)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As ThermalLoadDropRep, evt As DragEventArgs) As (IMicrogridEntity, IUndoPack)
        'create a new thermal load
        Dim mg As Microgrid = onto.Microgrid
        ' The thermal load is built for the target diagram's microgrid and placed next to the
        ' generator.
        Dim newTL As ThermalLoad = droppable.MakeItem(mg)
        newTL.Location = UtilFuncs.ComputeDropLocation(newTL, myDGen, onto.gvDiagram)
        Dim undos As IUndoPack = MakeDropOnOtherUndoPack(newTL, myDGen, ICompoundUndoable.BehaviorType.Sequential)

        'see if the thermal load will be placed in a complex option
        Dim cdo = DirectCast(Me.EntityComplexOption, MicrogridDesignOption)
        Dim addToCdo As Boolean = False
        If Not cdo Is Nothing Then
            'prompt user to see which option
            If MMInstallOnCDOOrMG.WillShow Then MMInstallOnCDOOrMG.Show(New Log(LogCategories.Information, "Would you like the resulting thermal load to be part of the complex option (if no, it will be installed directly onto the microgrid)?"))
            ' The stored LastResponse decides placement even when the prompt is not shown this
            ' time; any answer other than Yes leaves the load on the microgrid.
            addToCdo = (MMInstallOnCDOOrMG.LastResponse = GraphicalMessageManager.OperationResult.Yes)
        End If
        'add the thermal load to the appropriate collection
        If addToCdo Then
            cdo.ThermalLoads.Add(newTL, undos)
        Else
            mg.ThermalLoads.Add(newTL, undos)
        End If
        'then set the thermal load for this diesel generator node
        myDGen.ThermalLoad(undos) = newTL
        ' Stored configuration is applied after the load is attached, in the same undo pack.
        ApplyStoredConfiguration(droppable, newTL, undos)
        Return (newTL, undos)
    End Function

    ''' <summary>
    ''' A copied node replaces the generator through the microgrid-level helper and joins the
    ''' microgrid's Nodes.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceWithOtherMG(myDGen, Function(mg) droppable.MakeItem(mg), myDGen.Bus.DieselGenerators, myDGen.Microgrid.Nodes, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' A copied bus replaces the generator and is added to the microgrid's Busses.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            With DoReplaceBusAssetWithOther(myDGen, Function(b) droppable.MakeItem(b.Microgrid), myDGen.Bus.DieselGenerators, myDGen.Microgrid.Busses, Nothing) : Return (.Item1, Nothing, .Item2)
            End With
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' The helper receives remove and add lambdas for a bus's DieselGenerators, so it can move this
    ''' generator between busses and record each step in undos; the same holds for the switch,
    ''' inverter and bus variants below.
    ''' </summary>
    Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(Of DieselGenerator)(Me.myDGen, oNode, connectingLink,
                                                                 Function(b, a, u) b.DieselGenerators.Remove(a, u),
                                                                 Sub(b, a, u) b.DieselGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(Of DieselGenerator)(Me.myDGen, oNode, connectingLink,
                                                                 Function(b, a, u) b.DieselGenerators.Remove(a, u),
                                                                 Sub(b, a, u) b.DieselGenerators.Add(a, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(Of DieselGenerator)(Me.myDGen, oNode, connectingLink,
                                                                 Function(b, a, u) b.DieselGenerators.Remove(a, u),
                                                                 Sub(b, a, u) b.DieselGenerators.Add(a, u), undos)
    End Sub
    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToBus(Me.myDGen, oNode, connectingLink,
                                                                 Function(b, a, u) b.DieselGenerators.Remove(a, u),
                                                                 Sub(b, a, u) b.DieselGenerators.Add(a, u), undos)
    End Sub

#Region "Test and Execute methods"

    ''' <summary>
    ''' Nothing can be dropped on a generator that sits in a complex option; otherwise the base rule
    ''' applies.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled() As Pair(Of DragDropEffects, Log)
        Get
            If myDGen.IsInComplexOption Then Return MakeNoDropOnOptionNode(myDGen)
            Return MyBase.IsDropEnabled
        End Get
    End Property

#End Region

#Region "Event Handling"

    'once the label has finished changing, make sure our contained object's label segment is properly updated
    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        'update the stringID of the entity
        myDGen.StringID = Me.Label.Text
    End Sub

    'when this node is disposed, dispose of its view's medium export ability and clean up node's children and links
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Setting the WithEvents fields to Nothing also detaches their event handlers after base
        ' disposal.
        MyBase.Dispose(disposing)
        'remove circular references for garbage collection
        myDGen = Nothing
        mySpec = Nothing
    End Sub

    'update label and Spec if necessary
    Private Sub myDGen_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles myDGen.PropertyChanged
        ' Ignored until the node is in a document. Exactly one specification becomes mySpec; zero
        ' or several give Nothing, so the label then shows no capacity.
        If IsInDocument Then
            If e.PropertyName = "Specifications" Then
                With myDGen.Specifications
                    mySpec = If(.Count = 1, .Item(0), Nothing)
                End With
                ResetText()
            End If
        End If
    End Sub
    Private Sub mySpec_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ' Any specification property change rebuilds the label, so an edited capacity shows up.
        ResetText()
    End Sub

    Private Sub myDGen_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myDGen.ChangedLocation
        ' Location is copied from the model only when it differs, avoiding a redundant set on the
        ' node.
        If args.NewValue <> Me.Location Then Me.Location = args.NewValue
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Fields are assigned after the base constructor and before Initialize, so Initialize runs
    ''' with generator, specification and statistics in place.
    ''' </summary>
    Public Sub New(forDGen As DieselGenerator, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional spec As DieselGeneratorSpec = Nothing, Optional stats As FuelBasedGeneratorStatistics = Nothing)
        MyBase.New(forDGen, onView, [readOnly])
        Me.myDGen = forDGen
        Me.mySpec = spec
        Me.Statistics = stats
        Me.Initialize()
    End Sub

#End Region

End Class
