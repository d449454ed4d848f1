' Represents one propane generator on a microgrid diagram, holding the generator entity, an
' optional single specification and optional simulation statistics. Connection and drop requests
' arrive in two stages: CanBeConnectedTo and IsDropEffectAllowed only judge whether an action is
' permitted, returning a Log or an effect/log pair, and ExecuteConnect and ExecuteDrop then carry
' it out through shared helpers that record every change in an undo pack. A Copy-effect drop
' generally replaces the generator with the dropped asset, while other effects add the asset next
' to it or defer to the fossil-generator base class. Entity events keep the label text, the cached
' specification and the node position in step with the model.
Imports System.ComponentModel
Imports Common
Imports Common.Databinding
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports MDT.Entities
Imports Northwoods.Go
Imports TMO_AC.Entities

''' <summary>
''' Any case not specific to propane falls through to the fossil-generator base through MyBase
''' calls.
''' </summary>
Public Class PropaneGeneratorDiagramNode
    Inherits FossilGeneratorDiagramNode

#Region "Static Fields"

    'Evil duplication has alas occured.
    Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider

    ''' <summary>
    ''' Shared by every propane generator node. It is used only to report that a tank dropped on a
    ''' generator inside a complex option still goes into the microgrid.
    ''' </summary>
    Protected Shared ReadOnly MMDroppedOnMG As New LogMessageManager(
        PROTO_PROVIDER,
        GraphicalMessageManager.Style.OK,
        New Size(450, 100),
        Nothing,
        "The following messages were reported while dropping on a propane generator:",
        "",
        -1,
        True,
        False,
        "Diagram Modification")

    ''' <summary>
    ''' Shared yes/no prompt for thermal-load drops inside a complex option. Its LastResponse is
    ''' read even when WillShow is false, so a suppressed prompt reuses whatever answer it last
    ''' recorded.
    ''' </summary>
    Protected Shared ReadOnly MMInstallOnCDOOrMG As New LogMessageManager(
        PROTO_PROVIDER,
        GraphicalMessageManager.Style.OK,
        New Size(450, 100),
        Nothing,
        "The following messages were reported while dropping on a propane generator:",
        "",
        -1,
        True,
        False,
        "Diagram Modification")

#End Region

#Region "Properties"

    ''' <summary>
    ''' Assigned once in the constructor and cleared in Dispose. Because it is WithEvents, setting
    ''' it to Nothing also detaches the Handles myPGen handlers below.
    ''' </summary>
    Private WithEvents myPGen As PropaneGenerator

    ''' <summary>
    ''' Starts as the constructor's spec argument. Later it is recomputed only when the generator
    ''' raises a Specifications change while the node is in a document.
    ''' </summary>
    Private WithEvents mySpec As PropaneGeneratorSpec

#Region "Results"

    ''' <summary>
    ''' Nothing means no simulation results exist for this node, which CreateResultIndicators treats
    ''' as its own case.
    ''' </summary>
    Public Property Statistics As FuelBasedGeneratorStatistics

#End Region

    Public ReadOnly Property PropaneGenerator As PropaneGenerator
        Get
            Return myPGen
        End Get
    End Property

#End Region

#Region "Shapes and Text"

    ''' <summary>
    ''' Builds an unnamed root entry and lets the generator fill in its own property entries,
    ''' passing the optional realization through unchanged.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim ret As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        PropaneGenerator.LoadPropertyEntries(ret, sr)
        Return ret
    End Function

    ''' <summary>
    ''' Base indicators come first, and each AddIndicator asks ComputeNextIndicatorLocation for its
    ''' position, so the order of these calls sets the visual stacking.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        ' Without statistics, a marker appears only on read-only views. An editable view shows no
        ' result marker at all.
        If Statistics Is Nothing Then 'if null stats
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation))
            End If
        Else
            If Statistics.HasReliabilityFailures Then
                AddIndicator(New UnreliableIndicator(Statistics, ComputeNextIndicatorLocation))
            End If
            AddIndicator(New FossilGeneratorStatIndicator(Statistics, Driver.Units.Gallon, ComputeNextIndicatorLocation))
            ' Looks up the realizations of the generator's own microgrid and bus in the chosen
            ' solution, so the comparison below is made against that microgrid only.
            Dim realMG = forSol.RealizedSite.MicrogridRealization(myPGen.Microgrid)
            Dim realBus = realMG.BusRealization(myPGen.Bus)
            Dim totalRealization = realMG.TotalPropaneEnergyProduced
            Dim statUsed = Statistics.Energy.Sum
            Dim totalAvailable = realMG.FixedPropaneGeneration
            Dim selectedSpec = realBus.PropaneGeneratorSpecification(myPGen)
            ' A generator with no selected specification in this bus realization counts as having
            ' zero capacity.
            Dim maxPossible = If(selectedSpec Is Nothing, 0, selectedSpec.Capacity)
            ' Both ratios fall back to 0 when their denominator is 0, so a microgrid without
            ' propane production or fixed generation gives 0 instead of a division result.
            Dim possibleUse = If(totalAvailable = 0, 0, maxPossible / totalAvailable)
            ' Example: a 100 kW spec against 400 of fixed propane generation gives possibleUse
            ' 0.25. Statistics summing to 300 out of 1000 total produced gives actualUse 0.3.
            ' Since 0.3 >= 0.25, the indicator's flag is true.
            Dim actualUse = If(totalRealization = 0, 0, statUsed / totalRealization)
            ' Both ratios are rounded to three decimals before comparing, so values that agree to
            ' three places count as meeting the expected share.
            AddIndicator(New PerformanceIndicator(GetGeneratorUsagePerformanceMsg("propane", actualUse, possibleUse), ComputeNextIndicatorLocation,
                                                  Math.Round(actualUse, 3) >= Math.Round(possibleUse, 3)))
            If Statistics.HasVoltageResults Then
                AddIndicator(New VoltageIndicator(Statistics, ComputeNextIndicatorLocation))
            End If
        End If
    End Sub

    Public ReadOnly Property Specification As PropaneGeneratorSpec
        Get
            Return mySpec
        End Get
    End Property

    Public Overrides Function GetSpecification() As Specification
        Return mySpec
    End Function

    Public Overrides Function GetLabelText() As String
        ' Example: a generator shown as "PG1" with a 60 kW spec gets a two-line label, "PG1" then
        ' "(60 kW)". Without a spec, only the name appears.
        Return myPGen.ToString() & If(mySpec Is Nothing, String.Empty, vbCrLf & "(" & mySpec.Capacity & " kW)")
    End Function

    Public Overrides Function GetImageString() As String
        Return "PropaneGen"
    End Function

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing,
                                             Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' Delegates to the shared voltage-aware tooltip builder, typed to this generator and spec
        ' pair.
        Return ExtractVoltageSpecifiedTooltipText(Of PropaneGenerator, PropaneGeneratorSpec)(myPGen, dgPt, realSite, unitSys, inHtml)
    End Function

#End Region

#Region "Connecting Functions"

#Region "Deletion"

    ''' <summary>
    ''' Deletion removes the generator from its owning bus's collection and records the change in
    ''' the supplied undo pack. It does nothing once the node has been disposed and myPGen is
    ''' cleared.
    ''' </summary>
    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        If myPGen Is Nothing Then Return
        myPGen.Bus.PropaneGenerators.Remove(myPGen, undos)
    End Sub

#End Region

#Region "Parameter Study"
    ''' <summary>
    ''' Opens the editor for all propane generators of the generator's bus, with this one
    ''' preselected, rather than an editor for the single generator.
    ''' </summary>
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        If myPGen Is Nothing Then Return Nothing
        Dim ret = New frmPropaneGens(myPGen.Bus, Nothing, sfUtils) With {
            .InitialSelection = myPGen,
            .ShowToolBar = True
        }
        ret.Text = "Edit Propane Generators of Bus " & myPGen.Bus.StringID
        Return ret
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        If myPGen Is Nothing Then Return Nothing
        Return GetParameterStudySelectionControlForBusEntity(myPGen, "Propane Generator", sfUtils, type)
    End Function

#End Region

#Region "Basic Connect functions"

    ''' <summary>
    ''' Runtime-type dispatch for the general overload. Thermal loads and propane tanks get the
    ''' dedicated thermal-line and fuel-line tests, and every other type goes to the base rules.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        If TypeOf other Is ThermalLoadDiagramNode Then
            Return TestForThermalLineConnection(other)
        ElseIf TypeOf other Is PropaneTankDiagramNode Then
            Return TestForPropaneFuelLineConnection(other)
        Else
            Return MyBase.CanBeConnectedTo(other)
        End If
    End Function

    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        Return TestBusAssetCanBeConnectedToBus(myPGen, other)
    End Function

    ''' <summary>
    ''' Nodes, batteries, other propane generators, load sections, UPS units and the other generator
    ''' types below are refused outright through GetRejectUnconnectableTypes.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As PropaneGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <summary>
    ''' A generator may hold any number of tanks, keyed by tank GUID. Only a second link to the same
    ''' tank is an error.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As PropaneTankDiagramNode) As Log
        If myPGen.Tanks.ContainsKey(other.PropaneTank.GUID) Then Return MDT.UtilFuncs.MakeErrorLog(FirstCharUpper(other.PropaneTank.GetTypeAndIDString) & " is already connected to " & myPGen.GetTypeAndIDString & ".")
        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' A generator may have at most one thermal load. A relink in progress is always allowed. With
    ''' no current load, any load is accepted. Otherwise the message says either that this very load
    ''' is already linked or that another load already occupies the single slot.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As ThermalLoadDiagramNode) As Log
        If IsRelinkingThermalLoad() Then Return EMPTY_LOG
        Dim otherTL = myPGen.ThermalLoad
        If myPGen.ThermalLoad Is Nothing Then Return EMPTY_LOG
        If other.ThermalLoad Is otherTL Then Return MDT.UtilFuncs.MakeErrorLog(FirstCharUpper(myPGen.GetTypeAndIDString()) & " is already connected to " & otherTL.GetTypeAndIDString() & ".")
        Return MDT.UtilFuncs.MakeErrorLog(FirstCharUpper(myPGen.GetTypeAndIDString()) & " is already connected to " & myPGen.ThermalLoad.GetTypeAndIDString() & " and cannot be connected to more than one.")
    End Function

    ''' <summary>
    ''' Inverters, switches and transformers sit between a bus asset and its bus, so they use the
    ''' intermediate-connection test with the same False flag.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myPGen, other.Inverter, False)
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
        Return TestCanConnectBusAssetToIntermediate(myPGen, other.Switch, False)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(myPGen, other.Transformer, False)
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

#End Region

#Region "IsAllowed"

    ''' <summary>
    ''' A Copy drop would mean replacing the generator with a tank, which is refused. Any other
    ''' effect is allowed as the evt specifies, and adds the tank as a fuel source.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As PropaneTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return If(IsCopyAction(evt), MakeNoReplaceAllowedPair(droppable), GetAllowedDropLog(UtilFuncs.GetSpecifiedEffect(evt)))
    End Function

    ''' <summary>
    ''' Mirrors the single-thermal-load rule from CanBeConnectedTo: a thermal load can only be
    ''' dropped while the generator has none.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As ThermalLoadDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        If IsCopyAction(evt) Then Return MakeNoReplaceAllowedPair(droppable)
        If myPGen.ThermalLoad Is Nothing Then Return GetAllowedDropLog(UtilFuncs.GetSpecifiedEffect(evt))
        Return UtilFuncs.MakeNonePair(myPGen.GetTypeAndIDString & " is already connected to " & myPGen.ThermalLoad.GetTypeAndIDString) ' object is already connected TL.
    End Function

    ''' <summary>
    ''' A Copy drop asks whether a bus may replace this generator. Other effects go to the
    ''' generator-specific TestDropEffect instead of the base class.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return If(IsCopyAction(evt), TestDropReplaceBusAssetWithNode(myPGen, droppable), TestDropEffect(myPGen))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Other generation and storage assets go through TestAllowability, with the base
        ' implementation supplied as the fallback check.
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    ''' <summary>
    ''' Replacing a propane generator with another propane generator is rejected. Non-copy drops of
    ''' one on another follow the base rules.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return If(IsCopyAction(evt), RejectReplaceWithSame(evt), MyBase.IsDropEffectAllowed(droppable, evt))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestAllowability(droppable, evt, AddressOf MyBase.IsDropEffectAllowed)
    End Function

    ''' <summary>
    ''' A Copy drop of a node is tested as replacing this bus asset with a node. Other effects use
    ''' the base rules.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return If(IsCopyAction(evt), TestDropReplaceBusAssetWithNode(myPGen, droppable), MyBase.IsDropEffectAllowed(droppable, evt))
    End Function

#End Region

#Region "ExecuteDrop"

    ''' <summary>
    ''' Switches are built on the microgrid and stored in the microgrid's Switches collection, not
    ''' on the bus. Copy replaces the generator with the new switch. Otherwise the switch is created
    ''' in the target diagram's microgrid through DoDropOnOtherMG.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            ' The replace helper returns the new entity and the undo pack. The Line slot of the
            ' result is always Nothing for a replacement.
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b.Microgrid), myPGen.Bus.PropaneGenerators, myPGen.Microgrid.Switches, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return DoDropOnOtherMG(Of Switch, PropaneGenerator)(onto, myPGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Same pattern as the switch drop, using the microgrid's Transformers collection.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b.Microgrid), myPGen.Bus.PropaneGenerators, myPGen.Microgrid.Transformers, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return DoDropOnOtherMG(Of Transformer, PropaneGenerator)(onto, myPGen, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Generators, batteries and load sections are made from the bus itself. On Copy, the new asset
    ''' goes into the matching bus collection in place of this generator. Other effects defer to the
    ''' base class.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WindGeneratorDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b), myPGen.Bus.PropaneGenerators, myPGen.Bus.WindGenerators, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b), myPGen.Bus.PropaneGenerators, myPGen.Bus.SolarGenerators, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b), myPGen.Bus.PropaneGenerators, myPGen.Bus.HydroGenerators, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b), myPGen.Bus.PropaneGenerators, myPGen.Bus.NaturalGasGenerators, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b), myPGen.Bus.PropaneGenerators, myPGen.Bus.DieselGenerators, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b), myPGen.Bus.PropaneGenerators, myPGen.Bus.Batteries, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b), myPGen.Bus.PropaneGenerators, myPGen.Bus.LoadSections, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' The notice is only informational: the new tank always goes into the target diagram's
    ''' microgrid, even when the generator is part of a complex option.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As PropaneTankDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, IUndoPack)
        If EntityIsInComplexOption Then MMDroppedOnMG.Show(New Log(LogCategories.Information, "The resulting propane tank will be installed in the microgrid and not the complex design option."))
        Dim mg = onto.Microgrid
        Dim newTank = droppable.MakeItem(mg)
        ' Places the new tank relative to the generator on the diagram view before anything is
        ' added to the model.
        newTank.Location = UtilFuncs.ComputeDropLocation(newTank, myPGen, onto.gvDiagram)
        ' The undo pack is Sequential, and the tank is added to the microgrid before it is linked
        ' to the generator, so both steps are recorded in that order.
        Dim undos = MakeDropOnOtherUndoPack(newTank, myPGen, ICompoundUndoable.BehaviorType.Sequential)
        mg.PropaneTanks.Add(newTank, undos)
        myPGen.Tanks.Add(newTank, undos)
        Return (newTank, undos)
    End Function

    ''' <summary>
    ''' Creates a thermal load next to the generator and makes it the generator's single thermal
    ''' load. It asks whether the load should join the complex option when the generator sits in
    ''' one.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As ThermalLoadDropRep, evt As DragEventArgs) _
        As (IMicrogridEntity, IUndoPack)
        Dim mg = onto.Microgrid
        Dim newTherm = droppable.MakeItem(mg)
        newTherm.Location = UtilFuncs.ComputeDropLocation(newTherm, myPGen, onto.gvDiagram)
        Dim undos = MakeDropOnOtherUndoPack(newTherm, myPGen, ICompoundUndoable.BehaviorType.Sequential)
        ' EntityComplexOption is cast directly to MicrogridDesignOption, and Nothing here means
        ' the generator is not inside a complex option, so no prompt is needed.
        Dim cDesignOpt = DirectCast(EntityComplexOption, MicrogridDesignOption)
        Dim newTLInComplex As Boolean = False
        If cDesignOpt IsNot Nothing Then
            If MMInstallOnCDOOrMG.WillShow Then _
                MMInstallOnCDOOrMG.Show(New Log(LogCategories.Information, "Would you like the resulting thermal load to be part of the complex option (if no, it will be installed directly onto the microgrid)?"))
            ' Only a YES response places the load in the complex option. Any other response,
            ' including an earlier answer reused while the prompt is suppressed, installs it on
            ' the microgrid.
            newTLInComplex = (MMInstallOnCDOOrMG.LastResponse = GraphicalMessageManager.OperationResult.YES)
        End If
        If newTLInComplex Then
            cDesignOpt.ThermalLoads.Add(newTherm, undos)
        Else
            mg.ThermalLoads.Add(newTherm, undos)
        End If
        ' The generator's thermal-load link is set through the undo-aware property, after the load
        ' already belongs to its collection.
        myPGen.ThermalLoad(undos) = newTherm
        ' Applies the configuration stored with the drop representation to the new load, within
        ' the same undo pack.
        ApplyStoredConfiguration(droppable, newTherm, undos)
        Return (newTherm, undos)
    End Function

    ''' <summary>
    ''' Nodes use DoReplaceWithOtherMG rather than the bus-asset replace helper, and the new node
    ''' lands in the microgrid's Nodes collection.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) _
        As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceWithOtherMG(myPGen, Function(mg) droppable.MakeItem(mg), myPGen.Bus.PropaneGenerators, myPGen.Microgrid.Nodes, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

    ''' <summary>
    ''' A bus built on the microgrid replaces the generator on Copy. Other effects defer to the base
    ''' drop handling.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) _
            As (IMicrogridEntity, Line, IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim ret = DoReplaceBusAssetWithOther(myPGen, Function(b) droppable.MakeItem(b.Microgrid), myPGen.Bus.PropaneGenerators, myPGen.Microgrid.Busses, Nothing)
            Return (ret.Item1, Nothing, ret.Item2)
        Else
            Return MyBase.ExecuteDrop(onto, droppable, evt)
        End If
    End Function

#End Region
#End Region

#Region "Connect"

    ''' <summary>
    ''' The only propane-specific part is the pair of lambdas, which remove and add a propane
    ''' generator on a given bus with the given undos. The shared helper decides when to call each
    ''' one.
    ''' </summary>
    Public Overrides Sub ExecuteConnect(oNode As TransformerDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(myPGen, oNode, connectingLink, Function(b, g, u) b.PropaneGenerators.Remove(g, u), Sub(b, g, u) b.PropaneGenerators.Add(g, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As SwitchDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(myPGen, oNode, connectingLink, Function(b, g, u) b.PropaneGenerators.Remove(g, u), Sub(b, g, u) b.PropaneGenerators.Add(g, u), undos)
    End Sub

    Public Overrides Sub ExecuteConnect(oNode As InverterDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToIntermediate(myPGen, oNode, connectingLink, Function(b, g, u) b.PropaneGenerators.Remove(g, u), Sub(b, g, u) b.PropaneGenerators.Add(g, u), undos)
    End Sub

    ''' <summary>
    ''' Direct bus connections use the bus-connection helper with the same remove and add lambdas.
    ''' </summary>
    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ExecuteBusAssetConnectToBus(myPGen, oNode, connectingLink, Function(b, g, u) b.PropaneGenerators.Remove(g, u), Sub(b, g, u) b.PropaneGenerators.Add(g, u), undos)
    End Sub

#End Region

#Region "Overrides"

    ''' <summary>
    ''' A generator inside a complex option accepts no drops at all. Otherwise the base rules
    ''' decide.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled() As Pair(Of DragDropEffects, Log)
        Get
            Return If(myPGen.IsInComplexOption, MakeNoDropOnOptionNode(myPGen), MyBase.IsDropEnabled)
        End Get
    End Property

    ''' <summary>
    ''' In-place label edits are written back as the generator's StringID, so the label text becomes
    ''' the entity's identifier.
    ''' </summary>
    Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
        myPGen.StringID = Label.Text
    End Sub

    ''' <summary>
    ''' Clearing both WithEvents fields after base disposal unhooks the entity and spec handlers, so
    ''' later model events no longer reach this node.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        myPGen = Nothing
        mySpec = Nothing
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Handles when the propane generator within this diagram changes.
    ''' </summary>
    ''' <param name="sender">The object sending this event.</param>
    ''' <param name="e">The (property changed) event data.</param>
    ''' <remarks>Should probably schedule some updates within the control.</remarks>
    Private Sub myDGen_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles myPGen.PropertyChanged
        ' Only a change to Specifications matters, and it is ignored while the node is not in a
        ' document.
        If Not IsInDocument OrElse Not e.PropertyName = NameOf(myPGen.Specifications) Then Exit Sub
        Dim specs = myPGen.Specifications
        ' The specification is cached only when exactly one exists. With zero or several, it
        ' becomes Nothing and the label drops its capacity line.
        mySpec = If(specs.Count = 1, specs(0), Nothing)
        ResetText()
    End Sub

    ''' <summary>
    ''' Handles when the associated propane generator specification changes.
    ''' </summary>
    ''' <param name="sender">The object sending this event.</param>
    ''' <param name="e">The (property changed) event data.</param>
    Private Sub mySpec_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ' Any property change on the spec, such as its capacity, rebuilds the label text.
        ResetText()
    End Sub
    ''' <summary>
    ''' Moving the entity moves the node. The inequality test avoids writing back a position the
    ''' node already has.
    ''' </summary>
    Private Sub myDGen_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myPGen.ChangedLocation
        If args.NewValue <> Location Then Location = args.NewValue
    End Sub
#End Region

#Region "Constructor"

    ''' <summary>
    ''' The base constructor runs first with the generator. Then the fields are stored, and
    ''' Initialize is called only after the generator, spec and statistics are in place. The spec is
    ''' taken as given rather than derived from the generator's Specifications.
    ''' </summary>
    Public Sub New(ByVal forDGen As PropaneGenerator, onView As MDTGoView, Optional [readOnly] As Boolean = False,
                   Optional spec As PropaneGeneratorSpec = Nothing, Optional stats As FuelBasedGeneratorStatistics = Nothing)
        MyBase.New(forDGen, onView, [readOnly])
        myPGen = forDGen
        mySpec = spec
        Statistics = stats
        Initialize()
    End Sub

#End Region


End Class
