Option Strict On

Imports Common
Imports Common.Undoing
Imports Northwoods.Go
Imports MDT
Imports MDT.GUI.UtilFuncs
Imports Common.Collections
Imports Common.Util
Imports Common.Logging
Imports Common.Entities
Imports Common.Identification
Imports Common.Units
Imports Common.Units.Conversion
Imports MDT.Entities
Imports MDT.GUI.Icons

''' <summary>
''' Diagram node for one Switch. It decides which equipment may be dropped on or connected to
''' the switch, carries out replacements and connections with undo, and keeps the picture, label
''' and spec in step with the switch's events.
''' </summary>
Public Class SwitchDiagramNode
    Inherits MDTElectricNode

#Region "Member Variables"

    Private WithEvents mySwitch As Switch
    Private WithEvents mySpec As SwitchSpec

    ''' <summary>
    ''' Nothing means no results have been computed for this switch. CreateResultIndicators
    ''' relies on that to choose between the no-results indicator and the reliability check.
    ''' </summary>
    Public Property Statistics As UnreliableOperableStatistics

#End Region 'Member Variables

#Region "Properties"

    Public ReadOnly Property [Switch] As Switch
        Get
            Return Me.mySwitch
        End Get
    End Property

    ''' <summary>
    ''' Load the properties into the given base group.
    ''' </summary>
    ''' <param name="sr">What site (if any) are the properties for</param>
    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        Dim baseGroup As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        Me.mySwitch.LoadPropertyEntries(baseGroup, sr)
        Return baseGroup
    End Function

    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)

        MyBase.CreateResultIndicators(forSol)

        ' With no statistics, only a read-only diagram gets an indicator. An editable diagram
        ' shows nothing for this switch.
        If Me.Statistics Is Nothing Then
            'Then we may have no results computed to indicate on, unless we're in read-only mode...
            If Me.IsReadOnly Then
                'Then put an indicator on that says we have no results:
                Me.AddIndicator(New StatlessIndicator(Me.ComputeNextIndicatorLocation()))
            End If
        Else
            ' A warning is added only when the statistics report reliability failures. A
            ' switch with clean results gets no indicator beyond what the base added.
            If Me.Statistics.HasReliabilityFailures Then
                Me.AddIndicator(New UnreliableIndicator(Me.Statistics, Me.ComputeNextIndicatorLocation()))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the specification.
    ''' </summary>
    Public ReadOnly Property Specification As SwitchSpec
        Get
            Return Me.mySpec
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Public Overrides Function GetSpecification() As Specification
        Return Me.mySpec
    End Function

    ''' <summary>
    ''' Gets the image string.
    ''' </summary>
    Public Overrides Function GetImageString() As String
        Return SwitchDiagramNode.GetImageString(Me.mySwitch)
    End Function

    ''' <summary>
    ''' Gets the tooltip text.
    ''' </summary>
    Public Overrides Function GetTooltipText(dgPt As PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        Return ExtractTooltipText(Of Switch)(Me.mySwitch, dgPt, realSite, unitSys, inHtml)
    End Function

    ''' <summary>
    ''' Only the switch is removed, through the given undo pack so the removal can be undone.
    ''' Busses on either side stay in the microgrid. Nothing is done when no switch is attached.
    ''' </summary>
    Public Overrides Sub DeleteEntity(ByVal undos As IUndoPack)
        'Then also remove the switch:
        If Me.mySwitch IsNot Nothing Then Me.mySwitch.Microgrid.Switches.Remove(Me.mySwitch, undos)
    End Sub

    ''' <summary>
    ''' Gets the editor for this class.
    ''' </summary>
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As System.Windows.Forms.Form
        If Me.mySwitch Is Nothing Then Return Nothing
        ' The editor lists every switch in the microgrid, with this one preselected, rather
        ' than opening on this switch alone.
        Return New frmSwitches(Me.mySwitch.Microgrid, Nothing, sfUtils) With {.InitialSelection = Me.mySwitch, .ShowToolBar = True}
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As System.Windows.Forms.Form
        If Me.mySwitch Is Nothing Then Return Nothing

        Return MyBase.GetParameterStudySelectionControlForEntity(Me.mySwitch, NameOf(Switch), sfUtils, type)
    End Function


#Region "Determining Allowed Drop Types"

#Region "Asset Drops"

    'Not allowed by default:
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' Busses may be dropped here only while the switch is off every asset path. Otherwise
        ' both replacing (copy) and connecting (move) are refused, each with its own message.
        If Not Me.IsOnAssetPathOrRelated Then Return MDTGoNode.AllowAllPair() 'Then we're not connected to an asset, so we can be dropped on with busses...

        Dim ifMove = "Cannot connect a bus to a switch that is on an asset path."
        Dim ifCopy = "Cannot replace a switch on an asset path with a bus."

        Return MakeNonePair(If(GetSpecifiedEffect(evt) = System.Windows.Forms.DragDropEffects.Copy, ifCopy, ifMove))

    End Function

    'Not allowed by default:
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' Same rule as for busses: nodes are refused whenever the switch is on an asset path
        ' or related to one.
        If Not Me.IsOnAssetPathOrRelated Then Return MDTGoNode.AllowAllPair() 'Then we're not connected to an asset, so we can be dropped on with nodes...

        Dim ifMove = "Cannot connect a node to a switch that is on an asset path."
        Dim ifCopy = "Cannot replace a switch on an asset path with a node."

        Return MakeNonePair(If(GetSpecifiedEffect(evt) = System.Windows.Forms.DragDropEffects.Copy, ifCopy, ifMove))

    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As LoadSectionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Load Section", True, False)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As DieselGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Diesel Generator", False, False)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As PropaneGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Propane Generator", False, False)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As NaturalGasGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Natural Gas Generator", False, False)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WindGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Wind Generator", False, False)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As HydroGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Hydro Generator", False, False)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As SolarGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Solar Generator", False, False)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As BatteryDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Battery", False, False)
    End Function

#End Region 'Asset Drops

    Public Overrides Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' Replacing a switch with another switch is refused. A move of a switch onto this one
        ' is left to the base rules.
        If MDTGoNode.IsCopyAction(evt) Then
            Return Me.RejectReplaceWithSame(evt)
        Else
            Return MyBase.IsDropEffectAllowed(droppable, evt)
        End If
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As UPSDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        'We need to make sure the path meets our criterion here:
        If MDTGoNode.IsCopyAction(evt) Then
            'Then the path can only be allowed to have a UPS if all load-sections are reliable:
            Dim paths = Me.mySwitch.Microgrid.BuildAllPaths(False)
            ' A UPS may replace the switch only if every terminal asset reachable through its
            ' paths is a LoadSection. The first asset of any other type rejects the drop and
            ' is named in the message. The UPS also needs a single bus to sit on.
            For Each asset In FindConnectedTerminalAssets(Me.mySwitch, paths)
                If Not TypeOf asset Is LoadSection Then Return UtilFuncs.MakeNonePair("A UPS cannot be dropped onto " + Me.mySwitch.GetTypeAndIDString + " because " + Me.mySwitch.StringID + " is on a path that contains a non-load section asset """ + asset.GetTypeAndIDString + """")
            Next
            If FindSinglyConnectedBus(FindAllPaths(Me.mySwitch, paths)) Is Nothing Then Return UtilFuncs.MakeNonePair("A UPS cannot be dropped onto " + Me.mySwitch.GetTypeAndIDString + " because " + Me.mySwitch.StringID + " is not connected to a single bus.")
            'Otherwise, we're ok:
            Return MDTGoNode.AllowAllPair()
        Else
            Return Me.TestBusAssetDrop("UPS", True) 'Then we are a bus phase asset, so make sure our bus allows it...
        End If
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As InverterDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        'We need to make sure the path meets our criterion here:
        If MDTGoNode.IsCopyAction(evt) Then
            'Then the path can only be allowed to have an Inverter if none of the connected busses have a DG:
            Dim paths = Me.mySwitch.Microgrid.BuildAllPaths(False)
            Dim assets = FindConnectedTerminalAssets(Of Switch)(Me.mySwitch, paths)
            Dim pathsOfSw = FindAllPaths(Me.mySwitch, paths)

            ' When terminal assets are reachable, the replacement is refused if any path
            ' through this switch already has an inverter. When none are reachable, the only
            ' refusal is for a switch touching several busses.
            If assets.Count > 0 Then
                'Then we have to ensure that none of our paths already have an inverter:
                For Each path In pathsOfSw
                    Dim theInv = path.Inverter
                    If path.HasInverter Then Return UtilFuncs.MakeNonePair("Cannot replace " + Me.mySwitch.GetTypeAndIDString + " with an inverter because it is part of a path that already has an inverter on it.")
                Next
            Else
                'Then this is just going to be a new secondary bus, the same as a normal drop:
                Dim oldBus = FindAllConnectedBusses(Of Switch)(Me.mySwitch, paths)
                ' The first operand is Nothing whenever the count is above one, so this
                ' rejects exactly when more than one bus is connected. Zero busses or one bus
                ' fall through and are allowed.
                If If(oldBus.Count = 1, oldBus.First(), Nothing) Is Nothing AndAlso oldBus.Count > 1 Then
                    'Then this switch joins several busses --- this can't be replaced:
                    Return MakeNonePair("Cannot replace " + Me.mySwitch.GetTypeAndIDString + " with an inverter because it is connected to multiple busses.")
                End If
            End If
            If FindSinglyConnectedBus(Me.mySwitch, False) Is Nothing Then Return MakeNonePair("Cannot replace " + Me.mySwitch.GetTypeAndIDString + " with an inverter because it is not connected to a single bus.")

            'If the above fails, then we're ok:
            Return MDTGoNode.AllowAllPair()
        Else
            ' A move of an inverter is judged by the single-bus test, with the drop type not
            ' treated as an acronym.
            Return Me.TestBusAssetDrop("Inverter", False)
        End If
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterPumpDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return Me.TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, "Water Pump", True, False)
    End Function

#End Region 'Determining Allowed Drop Types

#Region "Connect Tests"

    Public Overrides Function CanBeConnectedTo(ByVal other As MDTGoNode) As Log
        ' Complex-option rules are checked first. The base connection test runs only when they
        ' produce no errors, so their messages take precedence.
        Dim baseRez = MDTGoNode.TestConnectionForComplexOptions(Me, other)
        If baseRez.HasErrors Then
            Return baseRez
        Else
            Return MyBase.CanBeConnectedTo(other)
        End If
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As DieselGeneratorDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.DieselGenerator, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As PropaneGeneratorDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.PropaneGenerator, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As NaturalGasGeneratorDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.NaturalGasGenerator, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WindGeneratorDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.WindGenerator, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SolarGeneratorDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.SolarGenerator, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As HydroGeneratorDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.HydroGenerator, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As BatteryDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.Battery, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As LoadSectionDiagramNode) As Log
        Return Me.TestCanConnectBusAssetToIntermediate(other.LoadSection, Me.mySwitch, allowReplaceWithSame:=False)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As BusDiagramNode) As Log
        Return Me.CheckIntermediateAssetCanBeConnectedToBus(Me.mySwitch, other)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SwitchDiagramNode) As Log
        ' Connecting a switch to itself is refused before the intermediate-to-intermediate
        ' rules are consulted.
        If other Is Me Then Return MDTGoNode.GetRejectSelfConnectLog(Me)
        Return Me.TestCanConnectIntermediateToIntermediate(other)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As TransformerDiagramNode) As Log
        Return Me.TestCanConnectIntermediateToIntermediate(other)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As InverterDiagramNode) As Log
        Return Me.TestCanConnectIntermediateToIntermediate(other)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As UPSDiagramNode) As Log
        Return Me.TestCanConnectIntermediateToIntermediate(other)
    End Function

#End Region 'Connect Tests

#Region "Execute Drop"

    Public Overrides Function ExecuteDrop(onto As ucDiagram, ByVal droppable As BusDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return MDTGoNode.DoDropOnOtherMG(Of Bus, Switch)(onto, Me.mySwitch, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Busses)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, ByVal droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return MDTGoNode.DoDropOnOtherMG(Of Node, Switch)(onto, Me.mySwitch, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Nodes)
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, ByVal droppable As SwitchDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Return MDTGoNode.DoDropOnOtherMG(Of Switch, Switch)(onto, Me.mySwitch, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches)
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As TransformerDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        ' Copy replaces this switch with a transformer in the switch's own microgrid. Any
        ' other effect connects a new transformer in the target diagram's microgrid.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of Transformer, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(mg), Me.mySwitch.Microgrid.Switches, Me.mySwitch.Microgrid.Transformers)
            ' A replacement creates no new link, so the line slot of the result is Nothing.
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MDTGoNode.DoDropOnOtherMG(Of Transformer, Switch)(onto, Me.mySwitch, Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers)
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As DieselGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)

        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        ' Copy swaps the switch for a diesel generator on that bus. Any other effect adds the
        ' generator to a bus on the far side of the switch through DoDropOnOtherBusEntity.
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of DieselGenerator, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.DieselGenerators)
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MyBase.DoDropOnOtherBusEntity(Of DieselGenerator, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.DieselGenerators.Add(ig, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As PropaneGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)

        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of PropaneGenerator, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.PropaneGenerators)
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MyBase.DoDropOnOtherBusEntity(Of PropaneGenerator, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.PropaneGenerators.Add(ig, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As NaturalGasGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)

        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of NaturalGasGenerator, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.NaturalGasGenerators)
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MyBase.DoDropOnOtherBusEntity(Of NaturalGasGenerator, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.NaturalGasGenerators.Add(ig, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As WindGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of WindGenerator, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.WindGenerators)
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MyBase.DoDropOnOtherBusEntity(Of WindGenerator, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.WindGenerators.Add(ig, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As HydroGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of HydroGenerator, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.HydroGenerators)
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MyBase.DoDropOnOtherBusEntity(Of HydroGenerator, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.HydroGenerators.Add(ig, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As SolarGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of SolarGenerator, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.SolarGenerators)
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MyBase.DoDropOnOtherBusEntity(Of SolarGenerator, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.SolarGenerators.Add(ig, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of Battery, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.Batteries)
            Return (newRez.Item1, Nothing, newRez.Item2)
        Else
            Return MyBase.DoDropOnOtherBusEntity(Of Battery, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.Batteries.Add(ig, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As UPSDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'This deletion only deletes the switch, not the opposite bus, so this just leaves the bus in by itself by default, and the path will be available again...

        Dim rez As (IMicrogridEntity, Line, IUndoPack) = Nothing

        ' One undo pack is created up front and passed to both the drop and
        ' ManageUPSLoadSection. Undoing it then reverses the new UPS and any load-section
        ' change together.
        Dim undos As IUndoPack = Nothing
        If MDTGoNode.IsCopyAction(evt) Then
            undos = MDTGoNode.MakeReplacementUndoPack(Me.mySwitch, droppable)
            'Then we are actually changing the microgrid here with what the user actually wants:
            'Determine on which bus the UPS is connected to:
            Dim ps = Me.mySwitch.Microgrid.BuildAllPaths(False)
            ' Paths are rebuilt with prophetic items included so the bus is found from the
            ' current paths of this switch.
            Dim path = FindAllPaths(Me.mySwitch, ps)

            ' The bus is taken from the switch's paths, and the UPS is created and registered
            ' on that bus.
            Dim bus = FindSinglyConnectedBus(path)
            Dim newRez = Me.DoReplaceWithOtherMG(Of UninterruptiblePowerSupply, Switch)(Me.mySwitch,
                                    Function(mg) droppable.MakeItem(bus), Me.mySwitch.Microgrid.Switches, bus.UninterruptiblePowerSupplies, undos)
            rez = (newRez.Item1, Nothing, newRez.Item2)
        Else
            undos = MDTGoNode.MakeDropOnOtherUndoPack(droppable, Me.mySwitch)
            'Then we are just making a change to the bus for the UPS:
            rez = MyBase.DoDropOnOtherBusEntity(Of UninterruptiblePowerSupply, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.UninterruptiblePowerSupplies.Add(ig, u), undos)
        End If

        ' Runs for both copy and move, because either branch produces a new UPS whose
        ' relationship with load sections must be enforced.
        MDTGoNode.ManageUPSLoadSection(rez.Item1, undos)

        Return rez

    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As InverterDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'Here, we check whether we already have an inverter, else, we do the normal drop-on-bus:
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...
        If MDTGoNode.IsCopyAction(evt) Then
            Dim newRez = MyBase.DoReplaceWithOtherMG(Of Inverter, Switch)(Me.mySwitch,
                                                        Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.Inverters)
            Return (newRez.Item1, Nothing, newRez.Item2)
        End If

        'Now, drop it onto the secondary bus:
        Return MyBase.DoDropOnOtherBusEntity(Of Inverter, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.Inverters.Add(ig, u))

    End Function

    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As LoadSectionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        'This deletion only deletes the switch, not the opposite bus, so this just leaves the bus in by itself by default, and the path will be available again...
        'Here, we check whether we should connect, create a new bus, or replace the switch an existing DG of the same type...
        Dim sBus = MDT.UtilFuncs.FindSinglyConnectedBus(Of Switch)(Me.mySwitch) 'Make whatever switch we're ontop of is not on the same bus...

        Dim rez As (IMicrogridEntity, Line, IUndoPack) = Nothing

        Dim undos As IUndoPack = Nothing
        If evt.Effect = System.Windows.Forms.DragDropEffects.Copy Then
            ' The replacement undo pack is reused by ApplyStoredConfiguration and
            ' ManageUPSLoadSection below, so a single undo removes the section and its
            ' configuration.
            undos = MDTGoNode.MakeReplacementUndoPack(Me.mySwitch, droppable)
            'Then we are actually changing the microgrid here with what the user actually wants:
            Dim newRez = Me.DoReplaceWithOtherMG(Of ILoadSection, Switch)(Me.mySwitch,
                                    Function(mg) droppable.MakeItem(sBus), Me.mySwitch.Microgrid.Switches, sBus.LoadSections, undos)
            rez = (newRez.Item1, Nothing, newRez.Item2)
        Else
            undos = MDTGoNode.MakeDropOnOtherUndoPack(droppable, Me.mySwitch)
            'Then we are just making a change to the bus for the load section:
            rez = MyBase.DoDropOnOtherBusEntity(Of LoadSection, Switch)(onto, Me.mySwitch, Function(b) droppable.MakeItem(b), Function(b, ig, u) b.LoadSections.Add(ig, u), undos)
        End If
        'Apply any stored configurations:
        Dim lsItem = DirectCast(rez.Item1, LoadSection)
        ' DirectCast throws if the drop produced something other than a LoadSection. A Nothing
        ' result passes through as Nothing.
        MDTGoNode.ApplyStoredConfiguration(droppable, lsItem, undos)

        'Enforce the cannot co-exist relationship with the UPS if it was just created:
        MDTGoNode.ManageUPSLoadSection(rez.Item1, undos)

        Return rez

    End Function

    Public Overrides Sub ExecuteConnect(ByVal oNode As BusDiagramNode, ByVal connectingLink As MDTGoLink, Optional ByVal undos As Undoing.IUndoPack = Nothing)
        ' The base routine makes the switch-to-bus connection, recorded in the given undo pack
        ' when one is passed.
        Me.ExecuteConnectIntermediateToBus(Me.mySwitch, oNode, connectingLink, undos)
    End Sub

#End Region 'Execute Drop

#Region "Specific Types"

    Public Overrides ReadOnly Property IsDropEnabled As Util.Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Get
            ' A node whose switch is no longer in its microgrid's Switches list takes no
            ' drops, even while it is still drawn.
            If Not Me.mySwitch.Microgrid.Switches.Contains(Me.mySwitch) Then Return MakeNoDropOnOptionNode(Me.mySwitch)

            Return MyBase.IsDropEnabled
        End Get
    End Property

    Public Overrides Function LoadDisconnectableMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
        ' Switches offer no disconnect entries, so nothing is added to the menu and the count
        ' is zero.
        Return 0 'We are switches, we can't be disconnected.
    End Function

    Protected Function TestBusAssetDrop(ByVal dropType As String, Optional ByVal dtIsAcronym As Boolean = False) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        ' Asset drops by move are allowed only when the switch connects to a single bus that
        ' accepts the asset. The type name is used in the message.
        Return Me.TestConnectedToSingleBus(Me.mySwitch, dropType, dtIsAcronym)
    End Function

#End Region 'Specific Types

#End Region 'Methods

#Region "Helper Functions"

    Protected Shared Overloads Function GetImageString(ByVal forSW As Switch) As String
        ' A missing switch is drawn as closed. Otherwise the picture follows IsNormallyOpen,
        ' not the current operating state.
        If forSW Is Nothing Then Return "ClosedSwitch"
        Return If(forSW.IsNormallyOpen, "OpenSwitch", "ClosedSwitch")
    End Function

#End Region 'Helper Functions

#Region "Event Handlers"

    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' An edit to the diagram label renames the switch, so the entity's ID always matches
        ' what the diagram shows.
        Me.mySwitch.StringID = Me.Label.Text
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Clearing the WithEvents fields detaches their handlers. Later switch or spec events
        ' then no longer reach this disposed node.
        Me.mySwitch = Nothing
        Me.mySpec = Nothing
    End Sub

    Private Sub mySwitch_ChangedDefaultState(sender As Switch, args As Common.Events.ModifiedValueWithUndoEventArgs(Of Switch.DefaultStateEnum)) Handles mySwitch.ChangedDefaultState
        ' The image depends on the default state, so it is rebuilt whenever that state
        ' changes.
        Me.ResetImage()
    End Sub

    Private Sub mySwitch_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles mySwitch.PropertyChanged
        ' Spec changes are only tracked while the node is in a document. Changes made before
        ' it is added are not picked up here.
        If Me.IsInDocument AndAlso e.PropertyName = NameOf(Switch.Specifications) Then
            ' A spec is kept only when the switch has exactly one. Zero or several
            ' specifications leave the node with no spec. Reassigning the WithEvents field
            ' moves the PropertyChanged handler to the new spec.
            Me.mySpec = If(Me.mySwitch.Specifications.Count = 1, Me.mySwitch.Specifications(0), Nothing)
            Me.ResetText()
        End If
    End Sub

    Private Sub mySpec_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ' The node's text reflects the spec, so any change to the spec's properties refreshes
        ' it.
        Me.ResetText()
    End Sub

    Private Sub mySwitch_ChangedLocation(sender As ILocated, args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles mySwitch.ChangedLocation
        ' The location is assigned only when it differs, so an event carrying the node's
        ' current location leaves the node untouched.
        If args.NewValue <> Me.Location Then Me.Location = args.NewValue
    End Sub


#End Region 'Event Handlers

#Region "Constructors"

    Public Sub New(ByVal forSwitch As Switch, ByVal onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False, Optional ByVal spec As SwitchSpec = Nothing, Optional ByVal stats As UnreliableOperableStatistics = Nothing)
        ' While MyBase.New runs, mySwitch and mySpec are still Nothing. Any override the base
        ' calls then sees Nothing, and GetImageString handles that by returning the closed
        ' image.
        MyBase.New(forSwitch, onView, [readOnly])

        ' Assigning the WithEvents field here is what hooks the switch's default-state,
        ' property and location events to this node.
        Me.mySwitch = forSwitch
        Me.mySpec = spec

        Me.Statistics = stats

        ' Initialize runs only after the switch, spec and statistics are set, so anything it
        ' reaches through this class sees them rather than Nothing.
        Me.Initialize()
    End Sub

#End Region 'Constructors

End Class
