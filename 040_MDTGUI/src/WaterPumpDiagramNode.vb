' Represents a water pump on the diagram by wrapping a WaterPump entity with its optional
' specification and statistics, and supplies the pump's tooltip, context menu, editor, deletion
' and result indicators. Connection checks are split by the type of the other node: water nodes go
' through CheckTooManyConnections, which caps a pump at two distinct neighbours. Electrical nodes
' are either rejected or checked with the bus and intermediate-asset rules. Drag and drop is
' decided in two steps: IsDropEffectAllowed picks the permitted effect, then ExecuteDrop either
' replaces the pump on its bus (Copy) or builds the dropped item beside it. Events raised by the
' pump keep the node's location and cached specification in step with the entity.
Imports System.ComponentModel
Imports System.Drawing
Imports Northwoods.Go
Imports Common
Imports Common.Util
Imports HTML = Common.Util.UtilFuncs.HTML


Public Class WaterPumpDiagramNode
    Inherits MDTWaterNode

#Region "Private Variables"

    ''' <summary>
    ''' Declared WithEvents so the ChangedLocation and PropertyChanged handlers below attach to it;
    ''' set once in the constructor, and setting it to Nothing in Dispose detaches those handlers.
    ''' </summary>
    Private WithEvents myWP As WaterPump
    ''' <summary>
    ''' Cached specification, re-derived whenever the pump reports a Specifications change; it is
    ''' Nothing unless the pump has exactly one specification.
    ''' </summary>
    Private WithEvents mySpec As WaterPumpSpec
    ''' <summary>
    ''' Results for the pump, read by CreateResultIndicators; Nothing means there are no results to
    ''' show.
    ''' </summary>
    Public Property Statistics As WaterPumpStatistics

    ''' <summary>
    ''' Shared by every instance, so one pen serves all pump nodes; the outer pen is twice as wide
    ''' as the inner one and both end in an arrow anchor.
    ''' </summary>
    Private Shared ReadOnly INNER_ARROW_PEN As Pen =
        New Pen(Color.DarkBlue) With {.EndCap = Drawing2D.LineCap.ArrowAnchor, .Width = 4}

    Private Shared ReadOnly OUTER_ARROW_PEN As Pen =
        New Pen(Color.Yellow) With {.EndCap = Drawing2D.LineCap.ArrowAnchor, .Width = 8}

#End Region

#Region "Properties"

    Public ReadOnly Property WaterPump As WaterPump
        Get
            Return Me.myWP
        End Get
    End Property

    Public Overrides ReadOnly Property IsWaterNode As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Specification As WaterPumpSpec
        Get
            Return Me.mySpec
        End Get
    End Property

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Returns the cached spec through the base Specification type, so callers can receive Nothing
    ''' when the pump does not have exactly one spec.
    ''' </summary>
    Public Overrides Function GetSpecification() As Specification
        Return Me.mySpec
    End Function

    Public Overrides Function GetImageString() As String
        Return "WaterPump"
    End Function

    ''' <summary>
    ''' The root entry has an empty name and no value and acts only as a container; the pump fills
    ''' it, and the optional site realization is passed through unchanged.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        Dim result As New PropertyEntry("", Nothing)

        Me.myWP.LoadPropertyEntries(result, sr)

        Return result
    End Function

    ''' <summary>
    ''' Adds the flow-reversal item only when exactly one item is selected, because the handler
    ''' always reverses this node's own pump and not every selected node.
    ''' </summary>
    Public Overrides Function GetContextMenu(view As GoView) As GoContextMenu
        Dim result As GoContextMenu = MyBase.GetContextMenu(view)

        If view.Selection.Count = 1 Then
            Dim reverseFlow As New System.Windows.Forms.MenuItem("Switch Flow Direction",
                Sub(s, e)
                    Me.ReverseFlow(s, e)
                End Sub)

            ' The separator is added only when NeedSeparator reports that the base menu already
            ' has entries to set the new item apart from.
            If NeedSeparator(result) Then
                result.MenuItems.Add("-")
            End If

            result.MenuItems.Add(reverseFlow)

        End If

        Return result

    End Function

    ''' <summary>
    ''' Builds the tooltip in layers: the shared voltage/spec text comes first, then bus, elevation,
    ''' flow source and a load table; the inHtml flag switches every line break and bold span
    ''' between HTML and plain text.
    ''' </summary>
    Public Overrides Function GetTooltipText(ByVal dgPt As PointF,
                                             Optional realSite As SiteRealization = Nothing,
                                             Optional unitSys As Common.Units.Managed.System = Nothing,
                                             Optional ByVal inHtml As Boolean = True) As String

        Dim baseResult As String = Me.ExtractVoltageSpecifiedTooltipText(Of WaterPump, WaterPumpSpec)(Me.WaterPump, dgPt, realSite, unitSys, inHtml)
        ' When the cursor is over a result indicator, the indicator text alone is returned and the
        ' pump details are left out.
        If Me.IsOnResultIndicator(dgPt) Then
            Return baseResult
        End If

        Dim myBus As Bus = Me.myWP.Bus

        If myBus Is Nothing Then
            baseResult &= HTML.Newline(inHtml) & "Not connected to an electrical bus"
        Else
            baseResult &= HTML.Newline(inHtml) & "Connected to bus " & HTML.Bold(myBus.StringID, inHtml)
        End If

        Dim eltUnit As String = Me.myWP.ElevationUnits.ToUnitString(inHtml)
        ' The "0.## " format keeps at most two decimals and a trailing space before the unit, so
        ' an elevation of 12.5 shows as "12.5 " and 3 shows as "3 ".
        baseResult &= HTML.Newline(inHtml) & HTML.Newline(inHtml) & HTML.Bold("Elevation: ", inHtml) & Me.myWP.Elevation.ToString("0.## ") & eltUnit
        baseResult &= HTML.Newline(inHtml) & HTML.Newline(inHtml)

        ' The flow-direction sentence depends on whether a source node has been chosen; without
        ' one, the tooltip says direction is still undetermined.
        Dim sourceNode As IWaterNode = Me.myWP.WaterSourceNode

        If sourceNode Is Nothing Then
            baseResult &= "A source node has not yet been assigned to determine flow direction through this pump."
        Else
            baseResult &= "Flow is coming from " & Common.Entities.UtilFuncs.GetTypeAndIDString(sourceNode)
        End If

        ' The load table is HTML-only; in plain-text mode the tooltip ends with a bare newline
        ' instead.
        Return baseResult & HTML.Newline(inHtml) & If(inHtml, UtilFuncs.BuildHTMLLoadTooltipTable(Me.myWP, True), String.Empty)

    End Function

    ''' <summary>
    ''' Menu-handler form: swaps the source to the pump's other end node through the property setter
    ''' and passes no undo pack, unlike the overload below.
    ''' </summary>
    Public Overloads Sub ReverseFlow(ByVal sender As Object, ByVal args As EventArgs)
        Me.myWP.WaterSourceNode = Me.myWP.OtherNode(Me.myWP.WaterSourceNode)
    End Sub

    ''' <summary>
    ''' Undo-aware form: leaves the direction change to the pump's own SwitchFlowDirection so it is
    ''' recorded in the supplied pack.
    ''' </summary>
    Public Overloads Sub ReverseFlow(undos As Undoing.IUndoPack)
        Me.myWP.SwitchFlowDirection(undos)
    End Sub

    ''' <summary>
    ''' Returns Nothing, without a form, when there is no pump or when the pump is not yet in a
    ''' water network; in the latter case an error log is shown first.
    ''' </summary>
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        If Me.myWP Is Nothing Then Return Nothing

        If Me.myWP.WaterNetwork Is Nothing Then
            Dim lg As New Logging.Log(Logging.LogCategories.Error, "Cannot edit a water pump until it has been built into a water network.")
            MMEditFailed.Show(lg)
            Return Nothing
        End If

        Dim wn As WaterNetwork = Me.myWP.WaterNetwork
        ' The editor covers every pump in the network and starts with this pump selected.
        Dim result As New frmWaterPumps(wn, Nothing, sfUtils) With {.InitialSelection = Me.myWP, .ShowToolBar = True}

        result.MinimumSize = New System.Drawing.Size(800, 900)
        result.Text = "Edit Water Pumps of " & wn.StringID

        Return result

    End Function

    ''' <summary>
    ''' Removes the pump from both places that hold it: its bus's load sections, if it has a bus,
    ''' and its network's pump list, if it is in a network. Both removals go into the same undo
    ''' pack, so one undo restores both.
    ''' </summary>
    Public Overrides Sub DeleteEntity(undos As Undoing.IUndoPack)

        If Me.myWP Is Nothing Then Return

        Dim myBus As Bus = Me.myWP.Bus
        If myBus IsNot Nothing Then myBus.LoadSections.Remove(Me.myWP, undos)

        If Me.myWP.WaterNetwork IsNot Nothing Then Me.myWP.WaterNetwork.Pumps.Remove(Me.myWP, undos)

    End Sub

    ''' <summary>
    ''' Base indicators are created first. Each added indicator then asks
    ''' ComputeNextIndicatorLocation for its place at the moment it is built, so the order of these
    ''' lines is the order in which they stack.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)

        ' With no statistics, only a read-only node gets a placeholder indicator; an editable node
        ' gets none.
        If Me.Statistics Is Nothing Then

            If Me.IsReadOnly Then Me.AddIndicator(New StatlessIndicator(Me.ComputeNextIndicatorLocation))
            Return

        Else
            Me.AddIndicator(New LoadServiceIndicator(Me.Statistics, Me.ComputeNextIndicatorLocation))
            ' The reliability and voltage indicators are optional and appear only when the
            ' statistics report those results.
            If Me.Statistics.HasReliabilityFailures Then Me.AddIndicator(New UnreliableIndicator(Me.Statistics, Me.ComputeNextIndicatorLocation))
            If Me.Statistics.HasVoltageResults Then Me.AddIndicator(New VoltageIndicator(Me.Statistics, Me.ComputeNextIndicatorLocation))
        End If

    End Sub

    ''' <summary>
    ''' Linking a pump to itself is rejected before any counting; for another pump, the usual
    ''' two-neighbour check applies.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As WaterPumpDiagramNode) As Logging.Log
        If other Is Me Then Return GetRejectSelfConnectLog(Me)
        ' TryCast yields Nothing when the other entity is not an IWaterNode, which turns off the
        ' already-connected shortcut and leaves only the neighbour count.
        Return Me.CheckTooManyConnections(TryCast(other.GetEntity, IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(other As WaterReservoirDiagramNode) As Logging.Log
        Return Me.CheckTooManyConnections(TryCast(other.GetEntity, IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(other As WaterJunctionDiagramNode) As Logging.Log
        Return Me.CheckTooManyConnections(TryCast(other.GetEntity, IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(other As WaterTankDiagramNode) As Logging.Log
        Return Me.CheckTooManyConnections(TryCast(other.GetEntity, IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(other As WaterValveDiagramNode) As Logging.Log
        Return Me.CheckTooManyConnections(TryCast(other.GetEntity, IWaterNode))
    End Function

    ''' <summary>
    ''' Complex-option rules are checked first; any error there ends the check before the base class
    ''' rules run.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Logging.Log

        Dim baseResult As Logging.Log = MDTGoNode.TestConnectionForComplexOptions(Me, other)
        If baseResult.HasErrors Then Return baseResult

        Return MyBase.CanBeConnectedTo(other)

    End Function

    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Logging.Log
        ' A pump may link to a bus subject to the shared bus-asset rules, applied to the wrapped
        ' pump.
        Return Me.TestBusAssetCanBeConnectedToBus(Me.myWP, other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Logging.Log
        ' Generators, batteries, load sections and plain nodes cannot be linked to a pump at all;
        ' each such overload returns the standard rejection.
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Logging.Log
        ' Inverters, switches and transformers sit between a bus and its assets, so these links go
        ' through the intermediate-asset check with the pump and the concrete device.
        Return Me.TestCanConnectBusAssetToIntermediate(Of WaterPump, Inverter)(Me.myWP, other.Inverter)
    End Function

    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Logging.Log
        Return Me.TestCanConnectBusAssetToIntermediate(Of WaterPump, Switch)(Me.myWP, other.Switch)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Logging.Log
        Return Me.TestCanConnectBusAssetToIntermediate(Of WaterPump, Transformer)(Me.myWP, other.Transformer)
    End Function

    ''' <summary>
    ''' Allowed when the UPS serves no load section yet or already serves this pump. For example, a
    ''' UPS already feeding another pump yields the "already attached to a different UPS" error.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Logging.Log

        If Me.myWP Is other.UPS.LoadSection OrElse
           other.UPS.LoadSection Is Nothing Then

            Return EMPTY_LOG

        End If

        Return MDT.UtilFuncs.MakeErrorLog("Cannot attach " & Me.myWP.GetTypeAndIDString &
                                          " to " & other.UPS.StringID &
                                          " because " & Me.myWP.StringID &
                                          " is already attached to a different UPS.")

    End Function

    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        ' Dropping another water item never limits the drop effect; the log from the neighbour
        ' count, with no target node, travels with the pair so a pump that already has two
        ' neighbours reports the error.
        Return UtilFuncs.MakeAllowAllPair(Me.CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterValveDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return UtilFuncs.MakeAllowAllPair(Me.CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterReservoirDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return UtilFuncs.MakeAllowAllPair(Me.CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterPumpDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return UtilFuncs.MakeAllowAllPair(Me.CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterJunctionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return UtilFuncs.MakeAllowAllPair(Me.CheckTooManyConnections())
    End Function

    ''' <summary>
    ''' A Copy drop means "replace this pump with a bus", so the UPS-path check runs first and can
    ''' block it; any other effect falls to the general test for the pump.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        If IsCopyAction(evt) Then
            Dim ucpTestLog As Logging.Log = Me.TestCanCopyOntoUPSPath(evt)
            If ucpTestLog.HasErrors Then Return UtilFuncs.MakeNonePair(ucpTestLog)
            Return Me.TestDropReplaceBusAssetWithNode(Me.myWP, droppable)
        End If
        Return Me.TestDropEffect(Me.myWP)
    End Function

    ''' <summary>
    ''' The pair returned comes from DropEnabledOnlyTest alone, which in turn depends on
    ''' IsDropEnabled.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        MyBase.IsDropEffectAllowed(droppable, evt)
        Return Me.DropEnabledOnlyTest
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        ' Every generator and battery drop shares one helper; the base implementation is passed as
        ' a lambda so the helper can call it after its own UPS-path check.
        Return Me.TestOtherBusAssetDropEffectAllowed(Of HydroGeneratorDropRep)(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return Me.TestOtherBusAssetDropEffectAllowed(Of WindGeneratorDropRep)(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return Me.TestOtherBusAssetDropEffectAllowed(Of SolarGeneratorDropRep)(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return Me.TestOtherBusAssetDropEffectAllowed(Of NaturalGasGeneratorDropRep)(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return Me.TestOtherBusAssetDropEffectAllowed(Of DieselGeneratorDropRep)(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return Me.TestOtherBusAssetDropEffectAllowed(Of PropaneGeneratorDropRep)(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        Return Me.TestOtherBusAssetDropEffectAllowed(Of BatteryDropRep)(droppable, evt, Function(toDrop, e) MyBase.IsDropEffectAllowed(toDrop, e))
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        ' A pump is itself held among the bus's load sections, so copy-replacing it with another
        ' load section is rejected as replacing with the same kind.
        If IsCopyAction(evt) Then Return Me.RejectReplaceWithSame(evt)
        Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Logging.Log)
        ' Non-copy drops use the base behaviour; copy drops are treated as replacing the pump with
        ' a node and must first pass the UPS-path check.
        If Not IsCopyAction(evt) Then Return MyBase.IsDropEffectAllowed(droppable, evt)

        Dim ucpTestLog As Logging.Log = Me.TestCanCopyOntoUPSPath(evt)
        If ucpTestLog.HasErrors Then Return UtilFuncs.MakeNonePair(ucpTestLog)
        Return Me.TestDropReplaceBusAssetWithNode(Me.myWP, droppable)
    End Function

    ''' <summary>
    ''' On Copy, the helper builds the new generator on the pump's bus, takes the pump out of
    ''' LoadSections and puts the generator in the target list. DeleteEntity then reuses the
    ''' returned undo pack, so replacement and removal undo together. This path reads the pump's bus
    ''' directly, so it assumes the pump is on a bus.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As HydroGeneratorDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of HydroGenerator, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b), Me.myWP.Bus.LoadSections, Me.myWP.Bus.HydroGenerators)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Same copy-replace sequence as the hydro overload, targeting the bus's solar generators; no
    ''' line is returned because the new item takes the pump's place on the bus.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As SolarGeneratorDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of SolarGenerator, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b), Me.myWP.Bus.LoadSections, Me.myWP.Bus.SolarGenerators)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Same copy-replace sequence, targeting the bus's natural gas generators.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As NaturalGasGeneratorDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of NaturalGasGenerator, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b), Me.myWP.Bus.LoadSections, Me.myWP.Bus.NaturalGasGenerators)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Same copy-replace sequence, targeting the bus's diesel generators.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As DieselGeneratorDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of DieselGenerator, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b), Me.myWP.Bus.LoadSections, Me.myWP.Bus.DieselGenerators)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Same copy-replace sequence, targeting the bus's propane generators.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As PropaneGeneratorDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of PropaneGenerator, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b), Me.myWP.Bus.LoadSections, Me.myWP.Bus.PropaneGenerators)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Same copy-replace sequence, targeting the bus's batteries.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As BatteryDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of Battery, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b), Me.myWP.Bus.LoadSections, Me.myWP.Bus.Batteries)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    ''' <summary>
    ''' Both branches produce a UPS plus an undo pack, and ManageUPSLoadSection is then run on that
    ''' result so the UPS's load-section link is settled in the same pack.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As UPSDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)

        Dim loadSecRes As (IMicrogridEntity, Line, Undoing.IUndoPack) = Nothing

        If evt.Effect = DragDropEffects.Copy Then

            ' Unlike the generator overloads, the copy branch creates its undo pack up front and
            ' hands it to the helper, and that same pack is the one returned.
            Dim lnRepUndos As Undoing.IUndoPack = MDTGoNode.MakeReplacementUndoPack(Me.myWP, droppable)
            Dim rollResults = Me.DoReplaceBusAssetWithOther(Of UninterruptiblePowerSupply, ILoadSection)(Me.myWP,
                                                                                                         Function(b As Bus) droppable.MakeItem(b),
                                                                                                         Me.myWP.Bus.LoadSections,
                                                                                                         Me.myWP.Bus.UninterruptiblePowerSupplies,
                                                                                                         lnRepUndos)

            Me.DeleteEntity(rollResults.Item2)
            loadSecRes = (rollResults.Item1, Nothing, lnRepUndos)

        Else

            ' Without Copy, a new UPS is created and added to the pump's bus; its undo pack
            ' replays the steps in sequence.
            Dim dropOnOtherUndos As Undoing.IUndoPack = MDTGoNode.MakeDropOnOtherUndoPack(droppable, Me.myWP, Undoing.ICompoundUndoable.BehaviorType.Sequential)
            loadSecRes = Me.DoDropOnOtherBusEntity(Of UninterruptiblePowerSupply, WaterPump)(onto,
                                                                                             Me.myWP,
                                                                                             Function(b As Bus) droppable.MakeItem(b),
                                                                                             Function(b As Bus, nu As UninterruptiblePowerSupply, u As Undoing.IUndoPack) b.UninterruptiblePowerSupplies.Add(nu, u),
                                                                                             dropOnOtherUndos)

        End If

        MDTGoNode.ManageUPSLoadSection(loadSecRes.Item1, loadSecRes.Item3)
        Return loadSecRes

    End Function

    ''' <summary>
    ''' Switches live on the microgrid, not on a bus: Copy builds one from the bus's microgrid and
    ''' adds it to the microgrid's switches, while other drops create it in the view's microgrid
    ''' beside the pump.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As SwitchDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)

        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of Switch, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b.Microgrid), Me.myWP.Bus.LoadSections, Me.myWP.Microgrid.Switches)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If

        Return MDTGoNode.DoDropOnOtherMG(onto, Me.myWP, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Switches)

    End Function

    ''' <summary>
    ''' Same split as the switch overload, using the microgrid's transformers.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As TransformerDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of Transformer, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b.Microgrid), Me.myWP.Bus.LoadSections, Me.myWP.Microgrid.Transformers)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If

        Return MDTGoNode.DoDropOnOtherMG(onto, Me.myWP, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Transformers)
    End Function

    ''' <summary>
    ''' On Copy, a bus replaces the pump. Otherwise a new bus is created next to the pump: it takes
    ''' the pump's voltage level, joins the microgrid, becomes the pump's bus, lists the pump as a
    ''' load section and gets a line to it. Every step is recorded in one pack, so a single undo
    ''' reverses the whole drop.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As BusDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)

        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of Bus, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b.Microgrid), Me.myWP.Bus.LoadSections, Me.myWP.Microgrid.Busses)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If

        Dim mg As Microgrid = MDTView.FindMicrogrid
        Dim newItem As Bus = droppable.MakeItem(mg)
        newItem.Location = UtilFuncs.ComputeDropLocation(newItem, Me.myWP, Me.MDTView)

        Dim busUndos = MDTGoNode.MakeDropOnOtherUndoPack(newItem, Me.myWP)
        MDTGoNode.AdoptVoltageLevel(Me.myWP, newItem, busUndos)

        mg.Busses.Add(newItem, busUndos)
        Me.myWP.Bus(busUndos) = newItem
        newItem.LoadSections.Add(Me.myWP, busUndos)
        Dim newLn = MDT.UtilFuncs.InstallLine(Me.myWP, newItem, busUndos)

        Return (newItem, newLn, busUndos)

    End Function

    ''' <summary>
    ''' On Copy, a microgrid node replaces the pump, with the same removal of the pump through
    ''' DeleteEntity; other effects use the base behaviour.
    ''' </summary>
    Public Overrides Function ExecuteDrop(ByVal onto As ucDiagram, ByVal droppable As NodeDropRep, ByVal evt As DragEventArgs) As (IMicrogridEntity, Line, Undoing.IUndoPack)
        If evt.Effect = DragDropEffects.Copy Then
            Dim replRes = Me.DoReplaceBusAssetWithOther(Of Node, ILoadSection)(Me.myWP, Function(b) droppable.MakeItem(b.Microgrid), Me.myWP.Bus.LoadSections, Me.myWP.Microgrid.Nodes)
            Me.DeleteEntity(replRes.Item2)
            Return (replRes.Item1, Nothing, replRes.Item2)
        End If
        Return MyBase.ExecuteDrop(onto, droppable, evt)
    End Function

    Public Overrides Sub ExecuteConnect(ByVal oNode As TransformerDiagramNode, ByVal connectingLink As MDTGoLink, Optional undos As Undoing.IUndoPack = Nothing)
        ' The lambdas tell the shared connect helper how to move the pump between buses: it is
        ' taken out of and added to a bus's LoadSections.
        Me.ExecuteBusAssetConnectToIntermediate(Of WaterPump)(Me.myWP, oNode, connectingLink, Function(b, a, u) b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub
    Public Overrides Sub ExecuteConnect(ByVal oNode As SwitchDiagramNode, ByVal connectingLink As MDTGoLink, Optional undos As Undoing.IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToIntermediate(Of WaterPump)(Me.myWP, oNode, connectingLink, Function(b, a, u) b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub
    Public Overrides Sub ExecuteConnect(ByVal oNode As InverterDiagramNode, ByVal connectingLink As MDTGoLink, Optional undos As Undoing.IUndoPack = Nothing)
        Me.ExecuteBusAssetConnectToIntermediate(Of WaterPump)(Me.myWP, oNode, connectingLink, Function(b, a, u) b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub
    Public Overrides Sub ExecuteConnect(ByVal oNode As BusDiagramNode, ByVal connectingLink As MDTGoLink, Optional undos As Undoing.IUndoPack = Nothing)
        ' In the bus version, the removal lambda tolerates a pump that has no bus yet and reports
        ' False instead of dereferencing Nothing.
        Me.ExecuteBusAssetConnectToBus(Of WaterPump)(Me.myWP, oNode, connectingLink, Function(b, a, u) b IsNot Nothing AndAlso b.LoadSections.Remove(a, u), Sub(b, a, u) b.LoadSections.Add(a, u), undos)
    End Sub

    ''' <summary>
    ''' A pump that belongs to a complex option refuses all drops; otherwise every effect is
    ''' allowed.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Logging.Log)
        Get
            If Not Me.myWP.IsInComplexOption Then Return MDTGoNode.AllowAllPair
            Return MDTGoNode.MakeNoDropOnOptionNode(Me.myWP)
        End Get
    End Property

    ''' <summary>
    ''' Adds no disconnect entries to the menu and reports zero added.
    ''' </summary>
    Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Label edits on the diagram are written back as the pump's identifier, so the entity follows
    ''' the visible name.
    ''' </summary>
    Protected Overrides Sub OnLabelChanged(oldLabel As String)

        Me.myWP.StringID = Me.Label.Text

    End Sub

#End Region

    ''' <summary>
    ''' Decides whether the pump may gain a link by counting the distinct water nodes at the far
    ''' ends of its pipes. A target already at the end of one of those pipes returns an empty log at
    ''' once, because linking it again adds no new neighbour.
    ''' </summary>
    Protected Function CheckTooManyConnections(Optional toConnTo As IWaterNode = Nothing) As Logging.Log
        Dim pipes As Common.Collections.IList(Of WaterPipe) = MDT.UtilFuncs.FindAllPipes(Me.myWP, True)
        Dim countDict As New Common.Databinding.UIDDictionary(Of IWaterNode, Integer)(8)
        For Each p As WaterPipe In pipes
            Dim fNode As IWaterNode = p.FirstNode
            Dim sNode As IWaterNode = p.SecondNode

            If toConnTo IsNot Nothing Then
                If (fNode Is toConnTo) OrElse (sNode Is toConnTo) Then Return EMPTY_LOG
            End If

            ' Pipe ends that are unset or are the pump itself are not counted, so only other nodes
            ' count as neighbours.
            If fNode IsNot Nothing AndAlso fNode IsNot Me.myWP Then
                If countDict.ContainsKey(fNode) Then
                    countDict(fNode) += 1
                Else
                    countDict.Add(fNode, 1)
                End If
            End If

            If sNode IsNot Nothing AndAlso sNode IsNot Me.myWP Then
                If countDict.ContainsKey(sNode) Then
                    countDict(sNode) += 1
                Else
                    countDict.Add(sNode, 1)
                End If
            End If
        Next

        ' During a relink, the far end of the pipe being moved is discounted. For example, with
        ' pipes to a reservoir and to a junction, relinking the junction pipe drops the junction's
        ' count from 1 to 0, leaving one neighbour, so the move is allowed.
        If (Me.MDTView.IsRelinking) Then

            Dim curLink As WaterPipeDiagramLink = TryCast(Me.MDTView.RelinkingInfo.Link, WaterPipeDiagramLink)
            Dim curBr As WaterPipe = If(curLink Is Nothing, Nothing, curLink.Pipe)
            If (curBr IsNot Nothing) AndAlso (pipes.Contains(curBr)) Then

                Dim nd As IWaterNode = If(curBr.FirstNode Is Me.myWP, curBr.SecondNode, curBr.FirstNode)
                countDict(nd) -= 1

            End If

        End If


        ' Only neighbours whose count is still above zero are counted, so a node discounted by a
        ' relink no longer counts.
        Dim counter As Integer = 0
        For Each kvp As KeyValuePair(Of IWaterNode, Integer) In countDict
            counter += If(kvp.Value > 0, 1, 0)
        Next

        ' Two or more distinct neighbours already present means no further connection, e.g.
        ' reservoir plus junction blocks a third node, while a single neighbour still allows one
        ' more.
        If counter >= 2 Then
            Return New Logging.Log(Logging.LogCategories.Error, "Water pumps can have only two connections. If more connections are desired, use a junction on one side and connect multiple pipes to it.")
        End If

        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' The base class is disposed first; clearing the WithEvents pump field then detaches its
    ''' handlers from this node.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        Me.myWP = Nothing
        Me.mySpec = Nothing

    End Sub

    Private Sub GetStatProperties(ByVal sr As SiteRealization, ByVal pe As PropertyEntry)

        Dim myStats As WaterPumpStatistics = Me.Statistics

    End Sub

    ''' <summary>
    ''' Blocks any copy drop across a UPS path before running the caller-supplied allowability test.
    ''' </summary>
    Private Function TestOtherBusAssetDropEffectAllowed(Of DropRepT As DroppableDiagramItemRep)(droppable As DropRepT,
                                                                                                 evt As DragEventArgs,
                                                                                                 allowFunc As Func(Of DropRepT, DragEventArgs, Pair(Of DragDropEffects, Logging.Log))) _
                                                                                                 As Pair(Of DragDropEffects, Logging.Log)

        Dim ucpTestLog As Logging.Log = Me.TestCanCopyOntoUPSPath(evt)
        If ucpTestLog.HasErrors Then Return UtilFuncs.MakeNonePair(ucpTestLog)
        Return Me.TestAllowability(Of DropRepT)(droppable, evt, allowFunc)

    End Function

    ''' <summary>
    ''' Applies only to Copy effects. It walks every path from the pump in its microgrid and fails
    ''' on the first one carrying a UPS, naming the node at the other end, or "&lt;undefined&gt;"
    ''' when that end is unset.
    ''' </summary>
    Private Function TestCanCopyOntoUPSPath(evt As DragEventArgs) As Logging.Log
        If Not UtilFuncs.GetSpecifiedEffect(evt) = DragDropEffects.Copy Then Return EMPTY_LOG

        'Checking for ups path
        Dim myPaths As Common.Collections.IReadOnlyList(Of Path) = MDT.UtilFuncs.FindAllPaths(Me.myWP.Microgrid, Me.myWP, False)
        For Each pth As Path In myPaths
            If pth.UPSs.Count > 0 Then
                Dim otherNode As IMicrogridNode = If(pth.Node1 Is Me.myWP, pth.Node2, pth.Node1)
                Dim otherName As String = If(otherNode Is Nothing, "<undefined>", Common.Entities.UtilFuncs.GetTypeAndIDString(otherNode))
                Return MDT.UtilFuncs.MakeErrorLog(Common.Util.UtilFuncs.FirstCharUpper(Me.AorAnEntityType) &
                                                  " cannot drop-replace " & Me.myWP.GetTypeAndIDString &
                                                  " because there is a UPS on the path connecting it to " & otherName & ".")

            End If

        Next

        Return EMPTY_LOG

    End Function

    ''' <summary>
    ''' Mirrors entity moves onto the node; the equality check skips assignment when the node is
    ''' already there, so an unchanged position causes no further move.
    ''' </summary>
    Private Sub myWP_ChangedLocation(ByVal sender As ILocated,
                                     ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) _
                                     Handles myWP.ChangedLocation

        If args.NewValue = Me.Location Then Return

        Me.Location = args.NewValue

    End Sub

    ''' <summary>
    ''' Reacts only while the node is in a document and only to Specifications changes; all other
    ''' property changes are ignored here.
    ''' </summary>
    Private Sub myWP_PropertyChanged(sender As Object,
                                     e As PropertyChangedEventArgs) _
                                     Handles myWP.PropertyChanged

        If Not Me.IsInDocument Then Return
        If e.PropertyName <> "Specifications" Then Return

        Dim spColl As Common.Databinding.IKeyedCollectionWithUndo(Of Guid, WaterPumpSpec) = Me.myWP.Specifications
        ' The cache holds a spec only when exactly one exists; zero or two specs both give
        ' Nothing. ResetText then refreshes the node's text.
        Me.mySpec = If(spColl.Count <> 1, Nothing, spColl.Item(0))
        Me.ResetText()

    End Sub


    ''' <summary>
    ''' The base constructor receives the entity first. Initialize runs only after the pump, spec
    ''' and statistics fields are set, so anything it reads from them sees the supplied values.
    ''' </summary>
    Public Sub New(ByVal forWP As WaterPump,
                   ByVal onView As MDTGoView,
                   Optional ByVal [readOnly] As Boolean = False,
                   Optional ByVal spec As WaterPumpSpec = Nothing,
                   Optional ByVal stats As WaterPumpStatistics = Nothing)
        MyBase.New(forWP, onView, [readOnly])

        Me.myWP = forWP
        Me.mySpec = spec
        Me.Statistics = stats

        Me.Initialize()

    End Sub


End Class
