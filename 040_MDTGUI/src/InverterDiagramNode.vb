' Puts an Inverter entity on the microgrid diagram as a node. The node holds the inverter, an
' optional single InverterSpec and optional reliability statistics. It supplies the diagram with
' properties, a tooltip, an editor form and result indicators. Connection checks and drop checks
' are passed to shared helper routines that take the inverter and the other party. Drops either
' replace the inverter when the drag effect is Copy, or attach a new entity next to it. WithEvents
' handlers keep the node's spec, text and position in step with the inverter, and Dispose drops
' those references.
Imports MDT
Imports C1.Win.Command
Imports Common.Entities
Imports Common.Util
Imports Common.Identified
Imports Common.Collections
Imports C1.Win.C1FlexGrid
Imports Common.Undoing
Imports Common.Logging
Imports Common.Graphing
Imports Common
Imports Northwoods.Go
Imports C1.Win.C1SuperTooltip
Imports Common.Structures
Imports System.ComponentModel
Imports Common.Units.Managed
Imports Common.Drawing
Imports System.ComponentModel.DataAnnotations

Public Class InverterDiagramNode
    Inherits MDTElectricNode

    ''' <summary>
    ''' Optional reliability results for this inverter. It is Nothing when the constructor got no
    ''' statistics, and CreateResultIndicators uses that case to pick which indicator to add.
    ''' </summary>
    Public Property Statistics As UnreliableStatistics

    Public ReadOnly Property Inverter As Inverter
        Get
            Return myInverter
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so the handlers at the end of the class receive the inverter's
    ''' PropertyChanged and ChangedLocation events. Dispose sets it to Nothing, which also detaches
    ''' those handlers.
    ''' </summary>
    Private WithEvents myInverter As Inverter
    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        ' Builds an empty root entry with no name and no values. The inverter then fills it with
        ' its own entries, using the optional site realization when one is given.
        Dim ret As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        myInverter.LoadPropertyEntries(ret, sr)
        Return ret
    End Function

    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        ' The base indicators are created first, so the next indicator location is computed after
        ' them.
        MyBase.CreateResultIndicators(forSol)
        ' There are four cases. With no statistics on a read-only node, a stateless indicator is
        ' added. With no statistics on an editable node, nothing is added. With statistics that
        ' have reliability failures, an unreliable indicator is added. With statistics that have
        ' no failures, nothing is added.
        If Statistics Is Nothing Then
            If IsReadOnly Then
                AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
            End If
        ElseIf Statistics.HasReliabilityFailures Then
            AddIndicator(New UnreliableIndicator(Statistics, ComputeNextIndicatorLocation))
        End If
    End Sub
    ''' <summary>
    ''' Either the spec passed to the constructor or the inverter's only spec. It is Nothing
    ''' whenever the inverter has zero specs or more than one. Declared WithEvents so that any
    ''' change to the spec refreshes the node text.
    ''' </summary>
    Private WithEvents mySpec As InverterSpec

    Public ReadOnly Property Specification As InverterSpec
        Get
            Return mySpec
        End Get
    End Property

    Public Overrides Function GetSpecification() As Specification
        ' Exposes the same field as Specification through the base-class contract, so callers may
        ' receive Nothing.
        Return mySpec
    End Function

    Public Overrides Function GetImageString() As String
        ' Fixed image key shared by every inverter node, whatever its spec.
        Return "Inverter"
    End Function

    'ADD ANY CUSTOM CONSTRUCTOR BEHAVIOR AT END OF CONSTRUCTOR
    Public Sub New(forInv As Inverter, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional spec As InverterSpec = Nothing, Optional stats As UnreliableStatistics = Nothing)
        ' The base constructor receives the entity and the read-only flag, and this class keeps
        ' its own typed reference as well.
        MyBase.New(forInv, onView, [readOnly])
        ' The fields are assigned before Initialize runs, so the inverter, spec and statistics are
        ' already set during that call.
        Me.myInverter = forInv
        Me.mySpec = spec
        Me.Statistics = stats
        Initialize() 'DO NOT DELETE OR MOVE!
        'ADD ANY CUSTOM CONSTRUCTOR BEHAVIOR BELOW
    End Sub

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
        ' The tooltip comes from the shared helper for entities with a voltage, applied to the
        ' inverter at the diagram point.
        Return ExtractVoltageSpecifiedTooltipText(myInverter, dgPt, realSite, unitSys, inHtml)
    End Function

    Public Overrides Sub DeleteEntity(undos As IUndoPack)
        ' Removal goes through the owning bus's inverter collection and is recorded in the given
        ' undo pack, so it can be undone. It does nothing once Dispose has cleared the inverter.
        If myInverter IsNot Nothing Then myInverter.Bus.Inverters.Remove(myInverter, undos)
    End Sub

    'Gets control linking to backend object for editing
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        ' After Dispose there is no entity to edit, so no form is returned.
        If myInverter Is Nothing Then Return Nothing
        Dim b = myInverter.Bus
        ' Opens the inverter form for the whole bus with this inverter preselected, rather than a
        ' form for a single inverter.
        Dim ret As New frmInverters(b, Nothing, sfUtils) With {.InitialSelection = myInverter, .ShowToolBar = True}
        ret.Text = "Edit Inverters of Bus " & b.StringID
        Return ret
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As PARAM_STUDY_TYPE) As Form
        If myInverter Is Nothing Then Return Nothing
        ' Uses the shared selection form for bus entities, labelled with the entity type name.
        Return GetParameterStudySelectionControlForBusEntity(myInverter, "Inverter", sfUtils, type)
    End Function

#Region "Connection"


    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        ' The complex-option gate runs first, and any error from it ends the check. Only a clean
        ' result falls through to the base-class rule.
        Dim decGate = TestConnectionForComplexOptions(Me, other)
        If decGate.HasErrors Then Return decGate
        Return MyBase.CanBeConnectedTo(other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
        ' A bus link follows the rules for intermediate assets and is judged from the inverter's
        ' side.
        Return CheckIntermediateAssetCanBeConnectedToBus(myInverter, other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
        ' Plain nodes are rejected as a type that cannot connect.
        Return GetRejectUnconnectableTypes(other, Me)

    End Function

    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        ' Generators, loads and storage are terminal bus assets. Each check passes the terminal
        ' asset first and the inverter second.
        Return TestCanConnectBusAssetToIntermediate(other.DieselGenerator, myInverter)
    End Function

    Public Overrides Function CanBeConnectedTo(other As PropaneGeneratorDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(other.PropaneGenerator, myInverter)
    End Function

    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
        ' An inverter is also rejected as a partner for another inverter.
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(other.LoadSection, myInverter)
    End Function
    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(other.NaturalGasGenerator, myInverter)
    End Function
    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(other.SolarGenerator, myInverter)
    End Function

    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(other.Battery, myInverter)
    End Function


    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Log
        ' Switches, transformers and UPS units are intermediate devices like the inverter, so
        ' these share the intermediate-to-intermediate check.
        Return TestCanConnectIntermediateToIntermediate(other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
        Return TestCanConnectIntermediateToIntermediate(other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Log
        Return TestCanConnectIntermediateToIntermediate(other)
    End Function

    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(other.WindGenerator, myInverter)
    End Function
    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Log
        Return TestCanConnectBusAssetToIntermediate(other.HydroGenerator, myInverter)
    End Function
#End Region

#Region "Drop"
    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Copying an inverter onto an inverter would be a replacement with the same type, so it is
        ' rejected. Every other effect defers to the base class.
        If IsCopyAction(evt) Then Return RejectReplaceWithSame(evt)

        Return MyBase.IsDropEffectAllowed(droppable, evt)

    End Function
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As DieselGeneratorDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Each terminal-asset drop either links the asset or replaces the inverter with it,
        ' checked by one helper keyed on the dropped entity type.
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As PropaneGeneratorDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As NaturalGasGeneratorDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType)
    End Function
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WindGeneratorDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType)
    End Function
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As HydroGeneratorDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType)
    End Function
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As SolarGeneratorDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As LoadSectionDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' The load section is the only terminal asset that passes True for the helper's trailing
        ' optional argument.
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, True)
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As BatteryDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType)
    End Function


    Public Overrides Function IsDropEffectAllowed(ByVal droppable As BusDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Dropping a bus is allowed only while the inverter has no bus. Otherwise the rejection
        ' message names the inverter and the bus it already uses.
        Dim bus = myInverter.Bus
        If bus Is Nothing Then Return AllowAllPair()
        Return MakeNonePair(Common.Util.UtilFuncs.FirstCharUpper(AorAnEntityType) & " can only be connected one bus.  " & myInverter.StringID & " is already connected to " & bus.GetTypeAndIDString() & ".")
    End Function
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As UPSDropRep,
                                                  ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)

        ' A Copy drop means replacing the inverter with a UPS. The check builds every path in the
        ' microgrid and keeps those that pass through this inverter.
        If IsCopyAction(evt) Then
            Dim allPaths = myInverter.Microgrid.BuildAllPaths()
            Dim closedPaths = MDT.UtilFuncs.FindAllPaths(myInverter, allPaths)
            ' An inverter on a load-section path can always be replaced.
            If MDT.UtilFuncs.IsOnLoadSectionPath(closedPaths) Then Return AllowAllPair()

            Dim connTerms = MDT.UtilFuncs.FindConnectedTerminalAssets(closedPaths)
            ' If the inverter is off every load-section path but still reaches terminal assets,
            ' the drop is refused. For example, an inverter feeding only a solar generator gives
            ' one connected terminal and is refused. An isolated inverter gives none and falls
            ' through to be allowed.
            If connTerms.Count > 0 Then
                Return MakeNonePair("Cannot drop-replace " & myInverter.GetTypeAndIDString() & " with " & droppable.AorAnEntityType &
                                    " because " & myInverter.StringID & " is not on a load section path.")
            End If
        End If

        ' Move and link drops of a UPS are always allowed.
        Return AllowAllPair()
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As SwitchDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        ' The bus is looked up before the branch even though only the Copy branch uses it.
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Replacement removes the inverter from its bus's inverter list and adds the new
            ' switch to the microgrid's switch collection. A replacement creates no link, so the
            ' Line part of the result is Nothing.
            Dim res = DoReplaceWithOtherMG(Of Switch, Inverter)(myInverter, Function(mg) localDrop.MakeItem(mg), myBus.Inverters, myInverter.Microgrid.Switches)
            Return (res.Item1, Nothing, res.Item2)
        Else
            ' Any non-Copy effect places the switch through the drop-on-other helper, and the new
            ' switch goes into the target diagram's microgrid.
            Return DoDropOnOtherMG(Of Switch, Inverter)(onto, myInverter, Function(mg) localDrop.MakeItem(mg), onto.Microgrid.Switches)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As TransformerDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Same pattern as the switch drop, using the microgrid's transformer collection.
            Dim res = DoReplaceWithOtherMG(Of Transformer, Inverter)(myInverter, Function(mg) localDrop.MakeItem(mg), myBus.Inverters, myInverter.Microgrid.Transformers)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherMG(Of Transformer, Inverter)(onto, myInverter, Function(mg) localDrop.MakeItem(mg), onto.Microgrid.Transformers)
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As DieselGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Terminal assets belong to a bus. The factory ignores the microgrid argument and
            ' builds the generator on the inverter's bus, which then holds the replacement.
            Dim res = DoReplaceWithOtherMG(Of DieselGenerator, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.DieselGenerators)
            Return (res.Item1, Nothing, res.Item2)
        Else
            ' In the non-Copy case the helper is given a factory from a bus and an adder taking
            ' bus, item and undo pack. The helper decides which bus is used.
            Return DoDropOnOtherBusEntity(Of DieselGenerator, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.DieselGenerators.Add(i, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As PropaneGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Same replace-or-attach pattern as the diesel drop, for propane generators.
            Dim res = DoReplaceWithOtherMG(Of PropaneGenerator, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.PropaneGenerators)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of PropaneGenerator, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.PropaneGenerators.Add(i, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Same pattern, for natural gas generators.
            Dim res = DoReplaceWithOtherMG(Of NaturalGasGenerator, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.NaturalGasGenerators)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of NaturalGasGenerator, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.NaturalGasGenerators.Add(i, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As WindGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Same pattern, for wind generators.
            Dim res = DoReplaceWithOtherMG(Of WindGenerator, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.WindGenerators)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of WindGenerator, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.WindGenerators.Add(i, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As HydroGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Same pattern, for hydro generators.
            Dim res = DoReplaceWithOtherMG(Of HydroGenerator, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.HydroGenerators)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of HydroGenerator, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.HydroGenerators.Add(i, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As SolarGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Same pattern, for solar generators.
            Dim res = DoReplaceWithOtherMG(Of SolarGenerator, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.SolarGenerators)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of SolarGenerator, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.SolarGenerators.Add(i, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As LoadSectionDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)

        Dim res As (IMicrogridEntity, Line, IUndoPack) = Nothing
        Dim ls As LoadSection = Nothing
        Dim undo As IUndoPack = Nothing
        If evt.Effect = DragDropEffects.Copy Then
            ' Unlike the other terminal drops, an undo pack is made up front in both branches. The
            ' same pack is then passed to the follow-up steps, so the whole drop is undone as one
            ' action.
            undo = MakeReplacementUndoPack(myInverter, localDrop)
            Dim res2 = DoReplaceWithOtherMG(Of ILoadSection, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.LoadSections, undo)
            res = (res2.Item1, Nothing, res2.Item2)
            'replace falls through to doing all the other stuff as well
        Else
            undo = MakeDropOnOtherUndoPack(localDrop, myInverter)
            res = DoDropOnOtherBusEntity(Of LoadSection, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b),
                                                                   Function(b, i, u) b.LoadSections.Add(i, u),
                                                                   undo)
        End If

        ' Both branches reach this point. The new load section receives the stored configuration
        ' from the dragged item, and UPS handling is applied to it within the same undo pack.
        ls = res.Item1
        ApplyStoredConfiguration(localDrop, ls, undo)
        ManageUPSLoadSection(res.Item1, undo)

        Return res
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As BatteryDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim myBus = MDT.UtilFuncs.FindSinglyConnectedBus(myInverter)
        If evt.Effect = DragDropEffects.Copy Then
            ' Same pattern as the generator drops, for batteries.
            Dim res = DoReplaceWithOtherMG(Of Battery, Inverter)(myInverter, Function(mg) localDrop.MakeItem(myBus), myBus.Inverters, myBus.Batteries)
            Return (res.Item1, Nothing, res.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of Battery, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.Batteries.Add(i, u))
        End If
    End Function

    Public Overrides Function ExecuteDrop(onto As GUI.ucDiagram, droppable As UPSDropRep, evt As System.Windows.Forms.DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
        Dim localDrop = droppable
        Dim ret As (IMicrogridEntity, Line, IUndoPack) = Nothing
        If evt.Effect = DragDropEffects.Copy Then
            Dim undo = MakeReplacementUndoPack(myInverter, localDrop)
            ' The UPS replacement uses the inverter's Bus property directly instead of the
            ' singly-connected-bus lookup, and uses the bus-asset replace helper.
            Dim res = DoReplaceBusAssetWithOther(Of UninterruptiblePowerSupply, Inverter)(myInverter, Function(b) localDrop.MakeItem(b), myInverter.Bus.Inverters, myInverter.Bus.UninterruptiblePowerSupplies, undo)
            ret = (res.Item1, Nothing, res.Item2)
        Else
            Dim undo = MakeDropOnOtherUndoPack(localDrop, myInverter)
            ret = DoDropOnOtherBusEntity(Of UninterruptiblePowerSupply, Inverter)(onto, myInverter, Function(b) localDrop.MakeItem(b), Function(b, i, u) b.UninterruptiblePowerSupplies.Add(i, u), undo)
        End If
        ' UPS load-section handling runs for both branches, using the undo pack returned by
        ' whichever branch ran.
        ManageUPSLoadSection(ret.Item1, ret.Item3)
        Return ret
    End Function


    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As IUndoPack = Nothing)
        ' Connecting to a bus uses the shared intermediate-to-bus routine and records the change
        ' in the optional undo pack.
        ExecuteConnectIntermediateToBus(myInverter, oNode, connectingLink, undos)
    End Sub

#Region "Drop-Disable"

    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
        Get
            ' An inverter inside a complex option accepts no drops at all, and the reason explains
            ' why. Otherwise the base class decides.
            If myInverter.IsInComplexOption Then Return MakeNoDropOnOptionNode(myInverter)
            Return MyBase.IsDropEnabled
        End Get
    End Property

#End Region

#End Region

#Region "Disconnect"
    Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
        ' Adds no disconnect entries to the menu and reports a count of zero.
        Return 0

    End Function
#End Region

#Region "Helper Functions"

    Protected Function TestBusAssetDrop(dropType As String, Optional dtIsAcronym As Boolean = False) As Pair(Of DragDropEffects, Log)
        ' Checks that the inverter is connected to exactly one bus. The drop type text and the
        ' acronym flag only shape the message.
        Return TestConnectedToSingleBus(myInverter, dropType, dtIsAcronym)
    End Function

    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' A label edit on the diagram renames the inverter's StringID. The sync runs one way, from
        ' label to entity.
        myInverter.StringID = Label.Text
    End Sub

#End Region

#Region "Property Synchronization"

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base class is disposed first, then both WithEvents references are cleared so this
        ' node stops receiving inverter and spec events.
        MyBase.Dispose(disposing)
        myInverter = Nothing
        mySpec = Nothing
    End Sub
    Private Sub myInverter_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles myInverter.PropertyChanged
        ' Reacts only while the node is in a document and only to a change in the Specifications
        ' list. One spec is adopted, while zero or several specs leave none. For example, two
        ' specs set mySpec to Nothing. Assigning the WithEvents field also moves the change
        ' handler to the new spec.
        If IsInDocument AndAlso e.PropertyName = NameOf(myInverter.Specifications) Then
            Dim specs = myInverter.Specifications
            mySpec = If(specs.Count = 1, specs(0), Nothing)
            ResetText()
        End If
    End Sub

    Private Sub mySpec_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ' Any spec property change may affect the displayed text, so the text is rebuilt without
        ' checking which property changed.
        ResetText()
    End Sub

    Private Sub myInverter_ChangedLocation(sender As ILocated, args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myInverter.ChangedLocation
        ' Moves the node to the inverter's new location only when they differ, which avoids a
        ' redundant assignment when the node is already there.
        If args.NewValue <> Location Then
            Location = args.NewValue
        End If
    End Sub

#End Region

End Class
