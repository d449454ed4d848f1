Imports Northwoods.Go
Imports Northwoods.Go.Layout


Imports MDT

Imports Microsoft.VisualBasic.CompilerServices

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports C1.Win.C1FlexGrid

Imports MDT.MDTElectricNode

Imports Util
Imports Util.Displaying

''' <summary>
''' A subclass of <see cref="MDTGoNode"/> that wants to represent a specified unreliable fragile site node.
''' </summary>
Public Class TransformerDiagramNode
    Inherits MDTElectricNode

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the transformer for which this represents.
    ''' </summary>
    Private WithEvents myTrans As Transformer

    ''' <summary>
    ''' Gets or sets the transformer's specification.
    ''' </summary>
    Private WithEvents mySpec As TransformerSpec

    ''' <summary>
    ''' Gets or sets transformed results to display.
    ''' </summary>
    Public Property Statistics As CapacityLimitedUnreliableOperablePowerflowStatistics

    ''' <summary>
    ''' Gets the transformer.
    ''' </summary>
    Public ReadOnly Property Transformer As Transformer
        Get
            Return myTrans
        End Get
    End Property

    ''' <summary>
    ''' Gets the specification
    ''' </summary>
    Public ReadOnly Property Specification As TransformerSpec
        Get
            Return mySpec
        End Get
    End Property

#End Region


#Region "Methods"

    ''' <summary>
    ''' Gets the specification
    ''' </summary>
    Public Overrides Function GetSpecification() As Specification
        Return mySpec
    End Function

    ''' <summary> 
    ''' Gets the properties to display. 
    ''' </summary> 
    ''' <param name="sr"> The particular site realization we want to display. If it is <c>Nothing</c> the 
    ''' base site realization should be used </param> 
    ''' <returns> Gets a collection of all of the property entries to display </returns> 
    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        ' This root entry is empty and is filled by the transformer for the given realization, or
        ' for the base site when sr is Nothing.
        Dim rv As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        myTrans.LoadPropertyEntries(rv, sr)
        Return rv
    End Function

    ''' <summary>
    ''' Creates the result indicators for this node.
    ''' </summary>
    ''' <param name="forSol">The configuration of upgrades to configure for</param>
    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        ' The base indicators are added first. Each later indicator asks
        ' ComputeNextIndicatorLocation for its place, so the call order decides the layout.
        MyBase.CreateResultIndicators(forSol)
        If Statistics Is Nothing Then
            ' Without statistics, only read-only nodes get a stateless marker. Editable nodes show
            ' no result indicators at all.
            If IsReadOnly Then AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation))
            Return
        End If
        ' The order reliability, capacity, powerflow fixes the positions of the markers. Each one
        ' appears only if its kind of result exists.
        If Statistics.HasReliabilityFailures Then AddIndicator(New UnreliableIndicator(Statistics, ComputeNextIndicatorLocation))
        If Statistics.HasCapacityOverloads Then AddIndicator(New CapacityLimitedIndicator(Statistics, ComputeNextIndicatorLocation))
        ' True is passed only for the powerflow marker.
        If Statistics.HasPowerflowResults Then AddIndicator(New PowerflowIndicator(Statistics, ComputeNextIndicatorLocation, True))
    End Sub

    Public Overrides Function GetImageString() As String
        Return "Transformer"
    End Function

    ''' <summary>
    ''' Gets the string to display in the label before inserting line breaks.
    ''' </summary>
    ''' <returns>A string containing each of the properties of the 
    ''' transformer to display</returns>
    Public Overrides Function GetLabelText() As String
        ' The second line is present only when a spec is known. For example, a capacity of 500
        ' adds a line reading "(500 kVA)" after a CRLF.
        Return myTrans.ToString + If(mySpec Is Nothing, String.Empty, vbCrLf + "(" & mySpec.Capacity & " kVA)")
    End Function

    ''' <summary>
    ''' Returns the tooltip text to display for this node.
    ''' </summary>
    ''' <param name="dgPt">The current document graphic point</param>
    ''' <param name="realSite">The specific site realization 
    ''' to display. If it is <c>Nothing</c> then the base 
    ''' unrealized site will be used.</param>
    ''' <param name="unitSys">The particular system to get the string for. If <c>null</c>, the currently 
    ''' selected system will be used</param>
    ''' <param name="inHtml">Whether to return the tooltip as HTML</param>
    ''' <returns>The tooltip text to use.</returns>
    Public Overrides Function GetTooltipText(dgPt As PointF,
                                             Optional realSite As SiteRealization = Nothing,
                                             Optional unitSys As Units.Managed.System = Nothing,
                                             Optional inHtml As Boolean = True) As String
        ' The newline is HTML or plain depending on inHtml, and it must match the format of the
        ' extracted tooltip text.
        Dim nl As String = HTML.Newline(inHtml, 1)
        Dim start As String = ExtractTooltipText(myTrans, dgPt, realSite, unitSys, inHtml)

        ' Transformed voltages are appended only when the settings compute powerflow. The two
        ' newlines leave a blank line between the sections.
        If Driver.INSTANCE.PRMSettings.WillComputePowerflow Then
            start += nl & nl & MakeTransformedVoltageString(inHtml)
        End If
        Return start
    End Function

    ''' <summary>
    ''' Deletes the item corresponding to this node.
    ''' </summary>
    ''' <param name="undos">The undos to use.</param>
    Public Overrides Sub DeleteEntity(undos As Common.Undoing.IUndoPack)
        ' After Dispose clears myTrans, deleting does nothing.
        If myTrans Is Nothing Then Return
        ' Removal goes through the owning microgrid's collection with the given undos, so the
        ' delete can be undone.
        myTrans.Microgrid.Transformers.Remove(myTrans, undos)
    End Sub

    ''' <summary>
    ''' Gets the form to display to edit this property.
    ''' </summary>
    ''' <param name="sfUtils">The subform utilities for browsing a different editor</param>
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        ' A disposed node offers no editor.
        If (myTrans Is Nothing) Then Return Nothing
        ' The editor lists all transformers in the microgrid, with this one preselected and the
        ' toolbar shown.
        Return New frmTransformers(myTrans.Microgrid, Nothing, sfUtils) With {.InitialSelection = myTrans, .ShowToolBar = True}
    End Function

    Protected Overrides Function GetParameterStudySelectionControl(sfUtils As SubformUtilities, type As MDTGoNode.PARAM_STUDY_TYPE) As Form
        ' A disposed node offers no parameter-study control.
        If (myTrans Is Nothing) Then Return Nothing
        Return GetParameterStudySelectionControlForEntity(myTrans, EntityType, sfUtils, type)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' All generator and battery drops go through one shared test. The test is told the dropped
        ' entity's type and is given False for both flags.
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, False, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, False, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, False, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, False, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, False, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, False, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, False, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' Bus drops are unrestricted unless this transformer is on an asset path or related to
        ' one.
        If Not IsOnAssetPathOrRelated Then Return AllowAllPair()
        Dim ConnectAssetInString As String = "Cannot connect " & droppable.AorAnEntityType & " to " & AorAnEntityType & " that is on an asset path."
        Dim ReplaceAssetOnPathWithBusString As String = "Cannot replace " & AorAnEntityType & " on an asset path with " & droppable.AorAnEntityType & "."
        ' The Copy effect means replace, so the message explains the refused replacement. Any
        ' other effect explains the refused connection.
        Dim Message As String = If(UtilFuncs.GetSpecifiedEffect(evt) = DragDropEffects.Copy, ReplaceAssetOnPathWithBusString, ConnectAssetInString)
        Return MakeNonePair(Message)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' Same rule as for busses: unrestricted off an asset path, refused on one, with the
        ' message chosen by effect.
        If Not IsOnAssetPathOrRelated Then Return AllowAllPair()
        Dim ConnectAssetInString As String = "Cannot connect " & droppable.AorAnEntityType & " to " & AorAnEntityType & " that is on an asset path."
        Dim ReplaceAssetOnPathWithBusString As String = "Cannot replace " & AorAnEntityType & " on an asset path with " & droppable.AorAnEntityType & "."
        Dim Message As String = If(UtilFuncs.GetSpecifiedEffect(evt) = DragDropEffects.Copy, ReplaceAssetOnPathWithBusString, ConnectAssetInString)
        Return MakeNonePair(Message)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' Load sections use the same shared test as generators. The only difference is True in the
        ' fourth argument instead of False.
        Return TestDropLinkOrReplaceIntermediateWithTerminalBusAsset(droppable, evt, droppable.EntityType, True, False)
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' A copy drop replaces the transformer with a UPS. That is allowed only when every
        ' terminal asset it reaches is a load section. If it reaches none, the loop does nothing
        ' and the drop is allowed once a single connected bus is found.
        If IsCopyAction(evt) Then
            'Can only replace with UPS if not attached to a line going onto something other than a load section.
            Dim pths As IList(Of Path) = myTrans.Microgrid.BuildAllPaths(False)
            For Each n As IMicrogridNode In FindConnectedTerminalAssets(myTrans, pths, Nothing)
                ' The first asset that is not a load section refuses the drop, and the message
                ' names that asset.
                If Not TypeOf n Is LoadSection Then Return MakeNonePair("A UPS cannot be dropped onto " & myTrans.GetTypeAndIDString & " because " & myTrans.StringID & " is on a path that contains a non-load section asset """ & Common.Entities.UtilFuncs.GetTypeAndIDString(n) & """")
            Next
            If FindSinglyConnectedBus(FindAllPaths(myTrans, pths), Nothing) Is Nothing Then Return MakeNonePair("A UPS cannot be dropped onto " & myTrans.GetTypeAndIDString & " because " & myTrans.StringID & " is not connected to a single bus.")
            Return AllowAllPair()
        Else
            ' Passing True marks "UPS" as an acronym, so the message reads "an UPS" style article
            ' instead of "a".
            Return TestBusAssetDrop("UPS", True)
        End If
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' A copy drop means replacing this transformer with the inverter. A plain drop means
        ' attaching an inverter through it to a single bus.
        If IsCopyAction(evt) Then
            'Dropping an inverter on a transformer is valid if only singly connected to one bus and there are no inverters attached
            Dim pths As IList(Of Path) = myTrans.Microgrid.BuildAllPaths(False)
            Dim assetsOnDownstreamPath As IEnumerable(Of IMicrogridNode) = FindConnectedTerminalAssets(myTrans, pths, Nothing)
            Dim pathsToCheck As IReadOnlyList(Of Path) = FindAllPaths(myTrans, pths)
            ' When terminal assets hang off this transformer, the rule is that no path through it
            ' may already carry an inverter. When there are none, the rule is about how many
            ' busses it touches.
            If assetsOnDownstreamPath.Count > 0 Then
                For Each pth As Path In pathsToCheck
                    Dim i As Inverter = pth.Inverter
                    ' One path that has an inverter is enough to refuse the whole replacement.
                    If pth.HasInverter Then Return MakeNonePair("Cannot replace " & myTrans.GetTypeAndIDString & " with " & droppable.AorAnEntityType &
                                                                " because it is part of a path that already has " & droppable.AorAnEntityType & " on it.")
                Next
            Else
                ' With no terminal assets, the number of connected busses is checked. Two or more
                ' busses are refused because the replacement would not know which bus to sit on.
                Dim connectedBusses = FindAllConnectedBusses(myTrans, pths)
                Dim b As Bus = If(connectedBusses.Count = 1, connectedBusses.First, Nothing)
                If b Is Nothing AndAlso connectedBusses.Count > 1 Then Return MakeNonePair("Cannot replace " & myTrans.GetTypeAndIDString & " with " & droppable.AorAnEntityType &
                                                                                           " because it is connected to multiple busses.")
            End If
            If FindSinglyConnectedBus(myTrans, False) Is Nothing Then Return MakeNonePair("Cannot replace " & myTrans.GetTypeAndIDString & " with " & droppable.AorAnEntityType &
                                                                                       " because it is not connected to a single bus.")
            Return AllowAllPair()
        Else
            ' "Inverter" is not an acronym, so the default article is used.
            Return TestBusAssetDrop("Inverter", False)
        End If
    End Function

    ''' <summary>
    ''' Gets whether a given entity can be dropped on this item.
    ''' </summary>
    ''' <param name="droppable">The item to be dropped</param>
    ''' <param name="evt">The arguments specifying the drop event</param>
    ''' <returns>An indicator as to what drops are allowed and why not</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' A copy drop of a transformer onto a transformer would replace it with the same type, so
        ' it is always refused. Other effects go to the base check.
        If IsCopyAction(evt) Then Return RejectReplaceWithSame(evt) Else Return MyBase.IsDropEffectAllowed(droppable, evt)
    End Function

    ''' <summary>
    ''' Makes sure that this node can be connected to another. 
    ''' </summary>
    ''' <param name="other">The node for which we are checking</param>
    ''' <returns>Whether this connection is allowed.</returns>
    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Common.Logging.Log
        ' The complex-option check runs first, and only its errors end the test here. Otherwise
        ' the base class result is returned on its own.
        Dim complexResult As Common.Logging.Log = TestConnectionForComplexOptions(Me, other, Nothing)
        If complexResult.HasErrors Then Return complexResult
        Return MyBase.CanBeConnectedTo(other)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a bus.
    ''' </summary>
    ''' <param name="other">The node representing the bus that 
    ''' this might be connected to</param>
    ''' <returns>An indication of whether the bus and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Common.Logging.Log
        ' Bus links use the shared intermediate-asset rule for this transformer.
        Return CheckIntermediateAssetCanBeConnectedToBus(myTrans, other)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' diesel generator .
    ''' </summary>
    ''' <param name="other">The node representing a diesel generator 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the diesel generator and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Common.Logging.Log
        ' Generators, batteries and load sections all use the same terminal-to-intermediate test
        ' with False.
        Return TestCanConnectBusAssetToIntermediate(Of DieselGenerator, Transformer)(other.DieselGenerator, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' propane generator .
    ''' </summary>
    ''' <param name="other">The node representing a propane generator 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the propane generator and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As PropaneGeneratorDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(Of PropaneGenerator, Transformer)(other.PropaneGenerator, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' natural gas generator .
    ''' </summary>
    ''' <param name="other">The node representing a natural gas generator 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the natural gas generator and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(Of NaturalGasGenerator, Transformer)(other.NaturalGasGenerator, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' wind generator .
    ''' </summary>
    ''' <param name="other">The node representing a wind generator 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the wind generator and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As WindGeneratorDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(Of WindGenerator, Transformer)(other.WindGenerator, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' solar generator .
    ''' </summary>
    ''' <param name="other">The node representing a solar generator 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the solar generator and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As SolarGeneratorDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(Of SolarGenerator, Transformer)(other.SolarGenerator, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' hydro generator .
    ''' </summary>
    ''' <param name="other">The node representing a hydro generator 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the hydro generator and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As HydroGeneratorDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(Of HydroGenerator, Transformer)(other.HydroGenerator, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' battery .
    ''' </summary>
    ''' <param name="other">The node representing a battery 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the battery and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(Of Battery, Transformer)(other.Battery, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    '''  load section.
    ''' </summary>
    ''' <param name="other">The node representing a load section 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the load section and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As LoadSectionDiagramNode) As Common.Logging.Log
        Return TestCanConnectBusAssetToIntermediate(Of LoadSection, Transformer)(other.LoadSection, myTrans, False)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' Switch.
    ''' </summary>
    ''' <param name="other">The node representing a switch 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the switch and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As SwitchDiagramNode) As Common.Logging.Log
        ' Switches, inverters and UPS nodes are all intermediate assets, so they share one test.
        Return TestCanConnectIntermediateToIntermediate(other)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' transformer.
    ''' </summary>
    ''' <param name="other">The node representing a transformer 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the transformer and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Common.Logging.Log
        ' A transformer linked to itself is refused before the general
        ' intermediate-to-intermediate test runs.
        If other Is Me Then Return GetRejectSelfConnectLog(Me)
        Return TestCanConnectIntermediateToIntermediate(other)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' inverter.
    ''' </summary>
    ''' <param name="other">The node representing a inverter 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the inverter and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Common.Logging.Log
        Return TestCanConnectIntermediateToIntermediate(other)
    End Function

    ''' <summary>
    ''' Gets whether a node can be connected to this node representing a 
    ''' UPS.
    ''' </summary>
    ''' <param name="other">The node representing a UPS 
    ''' that this might be connected to</param>
    ''' <returns>An indication of whether the UPS and this 
    ''' node can be connected.</returns>
    Public Overrides Function CanBeConnectedTo(other As UPSDiagramNode) As Common.Logging.Log
        Return TestCanConnectIntermediateToIntermediate(other)
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As BusDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Return DoDropOnOtherMG(Of Bus, Transformer)(onto, myTrans,
                                                    Function(mg) droppable.MakeItem(mg), onto.Microgrid.Busses, Nothing)
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As NodeDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Return DoDropOnOtherMG(Of Node, Transformer)(onto, myTrans,
                                                     Function(mg) droppable.MakeItem(mg), onto.Microgrid.Nodes, Nothing)
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As SwitchDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        ' Copy replaces this transformer with a switch in the same microgrid. That path creates no
        ' line, so the Line slot of the result is Nothing.
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of Switch, Transformer) _
                                                            (myTrans, Function(mg) droppable.MakeItem(mg),
                                                             myTrans.Microgrid.Transformers, myTrans.Microgrid.Switches, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            ' Any other effect drops a new switch into the diagram's microgrid, linked to this
            ' transformer.
            Return DoDropOnOtherMG(Of Switch, Transformer)(onto, myTrans,
                                                           Function(mg) droppable.MakeItem(mg), onto.Microgrid.Switches, Nothing)
        End If
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As TransformerDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        ' There is no replace branch here, because IsDropEffectAllowed refuses a copy drop of a
        ' transformer. This always adds a new linked transformer.
        Return DoDropOnOtherMG(Of Transformer, Transformer)(onto, myTrans,
                                                            Function(mg) droppable.MakeItem(mg), onto.Microgrid.Transformers, Nothing)
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As DieselGeneratorDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        ' The bus is looked up before the branch, but only the copy branch uses it. The
        ' replacement generator is built on it and filed in its DieselGenerators collection.
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of DieselGenerator, Transformer) _
                                                        (myTrans, Function(mg) droppable.MakeItem(b),
                                                         myTrans.Microgrid.Transformers, b.DieselGenerators, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            ' On a plain drop, DoDropOnOtherBusEntity supplies the bus. It both builds the
            ' generator on it and adds it to the bus collection with the undo pack.
            Return DoDropOnOtherBusEntity(Of DieselGenerator, Transformer) _
                           (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.DieselGenerators.Add(i, u), Nothing)
        End If

    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As PropaneGeneratorDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of PropaneGenerator, Transformer) _
                                                            (myTrans, Function(mg) droppable.MakeItem(b),
                                                             myTrans.Microgrid.Transformers, b.PropaneGenerators, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of PropaneGenerator, Transformer) _
                           (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.PropaneGenerators.Add(i, u), Nothing)
        End If
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As NaturalGasGeneratorDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of NaturalGasGenerator, Transformer) _
                                               (myTrans, Function(mg) droppable.MakeItem(b),
                                                myTrans.Microgrid.Transformers, b.NaturalGasGenerators, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            ' The plain drop builds the generator directly from GeneratorName on the supplied bus,
            ' rather than through MakeItem.
            Return DoDropOnOtherBusEntity(Of NaturalGasGenerator, Transformer) _
                           (onto, myTrans, Function(bb) New NaturalGasGenerator(bb, droppable.GeneratorName), Function(bb, i, u) bb.NaturalGasGenerators.Add(i, u), Nothing)
        End If
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As WindGeneratorDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of WindGenerator, Transformer) _
                                               (myTrans, Function(mg) droppable.MakeItem(b),
                                                myTrans.Microgrid.Transformers, b.WindGenerators, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of WindGenerator, Transformer) _
                           (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.WindGenerators.Add(i, u), Nothing)
        End If
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As HydroGeneratorDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of HydroGenerator, Transformer) _
                                                            (myTrans, Function(mg) droppable.MakeItem(b),
                                                             myTrans.Microgrid.Transformers, b.HydroGenerators, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of HydroGenerator, Transformer) _
                           (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.HydroGenerators.Add(i, u), Nothing)
        End If
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As SolarGeneratorDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of SolarGenerator, Transformer) _
                                                            (myTrans, Function(mg) droppable.MakeItem(b),
                                                             myTrans.Microgrid.Transformers, b.SolarGenerators, Nothing)

            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of SolarGenerator, Transformer) _
                           (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.SolarGenerators.Add(i, u), Nothing)
        End If
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As LoadSectionDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        ' Load section drops build their own undo pack, so the drop, the stored configuration and
        ' the UPS handling all land in one undoable unit.
        Dim rv As (IMicrogridEntity, Line, Common.Undoing.IUndoPack) = Nothing
        Dim upac As Common.Undoing.IUndoPack = Nothing
        If evt.Effect = DragDropEffects.Copy Then
            ' The pack is made before the replacement and passed into it, so the replacement
            ' records into the same pack that is returned.
            upac = MakeReplacementUndoPack(myTrans, droppable)
            ' The replacement is typed on ILoadSection and filed in the bus's LoadSections. Only
            ' the new entity is kept from its result, because upac is already held.
            rv = (DoReplaceWithOtherMG(Of ILoadSection, Transformer) _
                  (myTrans, Function(mg) droppable.MakeItem(b),
                   myTrans.Microgrid.Transformers, b.LoadSections, upac).Item1, Nothing, upac)
        Else
            ' The pack uses Explicit compound behaviour and is handed to the drop, which records
            ' its steps into it.
            upac = MakeDropOnOtherUndoPack(droppable, myTrans, Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)
            rv = DoDropOnOtherBusEntity(Of LoadSection, Transformer) _
                           (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.LoadSections.Add(i, u), upac)
        End If
        Dim droppedLS As LoadSection = rv.Item1
        ' The stored configuration is applied after the load section exists, and it is recorded in
        ' the same pack as the drop.
        ApplyStoredConfiguration(droppable, droppedLS, upac)

        ' UPS handling runs last, after the new load section is configured.
        ManageUPSLoadSection(rv.Item1, upac)
        Return rv
    End Function


    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As BatteryDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        If evt.Effect = DragDropEffects.Copy Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of Battery, Transformer) _
                                                    (myTrans, Function(mg) droppable.MakeItem(b),
                                                     myTrans.Microgrid.Transformers, b.Batteries, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        Else
            Return DoDropOnOtherBusEntity(Of Battery, Transformer) _
                           (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.Batteries.Add(i, u), Nothing)
        End If
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As UPSDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim rv As (IMicrogridEntity, Line, Common.Undoing.IUndoPack) = Nothing
        If IsCopyAction(evt) Then
            Dim pths As IList(Of Path) = myTrans.Microgrid.BuildAllPaths(False)
            ' Only paths that pass through this transformer are used to pick the bus for the
            ' replacement UPS.
            Dim pathsToCheck As IReadOnlyList(Of Path) = FindAllPaths(myTrans, pths)
            'If we have more than 1 path we will use find singly connected bus to make sure we get a connected bus, otherwise bus will be nothing 
            Dim b As Bus = FindSinglyConnectedBus(pathsToCheck, Nothing)
            ' The pack is made before the replacement so the later UPS handling can record into it
            ' through rv.Item3.
            Dim upac As Common.Undoing.IUndoPack = MakeReplacementUndoPack(myTrans, droppable)
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) = DoReplaceWithOtherMG(Of UninterruptiblePowerSupply, Transformer) _
                                                    (myTrans, Function(mg) droppable.MakeItem(b),
                                                     myTrans.Microgrid.Transformers, b.UninterruptiblePowerSupplies, upac)
            rv = (doIt.Item1, Nothing, doIt.Item2)

        Else
            Dim upac As Common.Undoing.IUndoPack = MakeDropOnOtherUndoPack(droppable, myTrans, Common.Undoing.ICompoundUndoable.BehaviorType.Sequential)
            rv = DoDropOnOtherBusEntity(Of UninterruptiblePowerSupply, Transformer) _
                                   (onto, myTrans, Function(b) droppable.MakeItem(b),
                                    Function(bb, i, u) bb.UninterruptiblePowerSupplies.Add(i, u), upac)
        End If

        ' This runs for both branches. It uses the pack each branch returned, so the follow-up
        ' changes undo together with the drop.
        ManageUPSLoadSection(rv.Item1, rv.Item3)
        Return rv
    End Function

    ''' <summary>
    ''' Executes the drop action when an entity is dropped on this node
    ''' </summary>
    ''' <param name="onto">The diagram onto which the entity is to be dropped</param>
    ''' <param name="droppable">The representation of the entity to drop</param>
    ''' <param name="evt">The event arguments for the drop action</param>
    Public Overrides Function ExecuteDrop(onto As ucDiagram,
                                          droppable As InverterDropRep,
                                          evt As DragEventArgs) As (IMicrogridEntity, Line, Common.Undoing.IUndoPack)
        Dim b As Bus = FindSinglyConnectedBus(myTrans, False)
        ' The copy branch returns early, so the plain drop at the end runs only for non-copy
        ' effects.
        If IsCopyAction(evt) Then
            Dim doIt As (IMicrogridEntity, Common.Undoing.IUndoPack) =
                    DoReplaceWithOtherMG(Of Inverter, Transformer)(myTrans, Function(mg) droppable.MakeItem(b),
                                                         myTrans.Microgrid.Transformers, b.Inverters, Nothing)
            Return (doIt.Item1, Nothing, doIt.Item2)
        End If
        Return DoDropOnOtherBusEntity(Of Inverter, Transformer) _
                                   (onto, myTrans, Function(bb) droppable.MakeItem(bb), Function(bb, i, u) bb.Inverters.Add(i, u), Nothing)
    End Function

    ''' <summary>
    ''' Executes the connect action when an link is drawn from this node to a node representing a bus.
    ''' </summary>
    ''' <param name="oNode">The other node to connect to</param>
    ''' <param name="connectingLink">The link that is being drawn.</param>
    ''' <param name="undos">The undos to link the two values</param>
    Public Overrides Sub ExecuteConnect(oNode As BusDiagramNode, connectingLink As MDTGoLink, Optional undos As Common.Undoing.IUndoPack = Nothing)
        ' Linking to a bus goes through the shared intermediate-asset routine, with the given
        ' undos.
        ExecuteConnectIntermediateToBus(myTrans, oNode, connectingLink, undos)
    End Sub

    ''' <summary>
    ''' Gets whether the result of dragging a node onto this node will do anything, this should also 
    ''' return what type of operation will be done for copy and not copy.
    ''' </summary>
    Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Common.Logging.Log)
        Get
            ' A transformer that is not in its microgrid's Transformers collection accepts no
            ' drops. The caller gets the option-node refusal instead.
            If Not myTrans.Microgrid.Transformers.Contains(myTrans) Then Return MakeNoDropOnOptionNode(myTrans)
            Return MyBase.IsDropEnabled
        End Get
    End Property

    ''' <summary>
    ''' Loads the disconnectable menu entries for breaking links (if 
    ''' there are any).
    ''' </summary>
    ''' <param name="into">The GUI element into which we are loading 
    ''' menu elements</param>
    ''' <returns>The number of menu elements we added.</returns>
    Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
        'Nothing to load here. We want to use the copy / replace
        Return 0
    End Function

    ''' <summary>
    ''' Tests whether this element is connected to a single bus.
    ''' </summary>
    ''' <param name="dropType">A string representing what is being dropped.</param>
    ''' <param name="dtIsAcronym">Whether the dropType is an acronym and we need to use AN insteady of A.</param>
    ''' <returns>The effect and the error, if any.</returns>
    Protected Function TestBusAssetDrop(dropType As String, Optional dtIsAcronym As Boolean = False) As Pair(Of DragDropEffects, Common.Logging.Log)
        ' This succeeds only when the transformer is connected to exactly one bus. dtIsAcronym
        ' only changes the article in the message.
        Return TestConnectedToSingleBus(myTrans, dropType, dtIsAcronym)
    End Function

    ''' <summary>
    ''' Called when the label is changed to populate the StringID.
    ''' </summary>
    ''' <param name="oldLabel">The old label value.</param>
    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' Editing the label writes straight through to the transformer's StringID, so the label
        ' text becomes the identifier.
        myTrans.StringID = Label.Text
    End Sub

    ''' <summary>
    ''' Disposes of this instance. This actually releases resources. 
    ''' </summary>
    ''' <param name="disposing">Whether this is being disposed</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Assigning Nothing to a WithEvents field unhooks its Handles methods from the old object,
        ' so the transformer and its spec stop calling into this disposed node.
        myTrans = Nothing
        mySpec = Nothing
    End Sub


    ''' <summary>
    ''' Makes a string with the tranformed voltages
    ''' </summary>
    ''' <param name="inHtml">A value indicating if the string should be in html format or not</param>
    ''' <returns>A string listing the transformed voltages.</returns>
    Private Function MakeTransformedVoltageString(Optional inHtml As Boolean = True) As String

        ' One line is produced per transformed voltage. An empty sequence yields the bold heading
        ' alone.
        Dim transfromedVoltages As IEnumerable(Of Numerics.Complex) = myTrans.TransformedVoltages()
        Dim nl As String = HTML.Newline(inHtml, 1)
        Dim t As String = HTML.Tab(inHtml, 1)
        Dim rv As String = HTML.Bold("Transforming Voltages:", inHtml) & nl

        For Each v As Numerics.Complex In transfromedVoltages
            ' Each voltage sits on its own tab-indented line, and each line ends with a newline in
            ' the requested format.
            rv &= t & VoltageString(v, "No", "No", Nothing) & nl
        Next

        Return rv
    End Function


    ''' <summary>
    ''' When the transformer's specifications change, update the specification to display.
    ''' </summary>
    ''' <param name="sender">The object that initiated the event.</param>
    ''' <param name="e">The arguments for the changes.</param>
    Private Sub myTrans_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles myTrans.PropertyChanged
        ' A node that is not in a document ignores property changes, so it never resets its text
        ' while it is not placed on a diagram.
        If Not IsInDocument Then Return
        If e.PropertyName = "Specifications" Then
            Dim specs As Databinding.IKeyedCollectionWithUndo(Of Guid, TransformerSpec) = myTrans.Specifications
            ' mySpec is set only when the transformer has exactly one specification. With zero or
            ' several it becomes Nothing, and the label then drops its kVA line (see
            ' GetLabelText).
            mySpec = If(specs.Count = 1, specs(0), Nothing)
            ResetText()
        End If
    End Sub

    ''' <summary>
    ''' When the spec changes, repopulate the name.
    ''' </summary>
    ''' <param name="sender">The object that initiated the event.</param>
    ''' <param name="e">The arguments for the changes.</param>
    Private Sub mySpec_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
        ResetText()
    End Sub

    Private Sub myTrans_ChangedLocation(sender As ILocated, args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myTrans.ChangedLocation
        ' The location is assigned only when it differs, so a value already in sync causes no
        ' further set on the node.
        If Not args.NewValue = Location Then Location = args.NewValue
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of this node.
    ''' </summary>
    ''' <param name="forTrans">The transformer for which this
    '''  represents.</param>
    ''' <param name="onView">The view to draw it on.</param>
    ''' <param name="readOnly">Whether this node is read only.</param>
    Public Sub New(forTrans As Transformer,
                   onView As MDTGoView,
                   Optional [readOnly] As Boolean = False,
                   Optional spec As TransformerSpec = Nothing,
                   Optional stats As CapacityLimitedUnreliableOperablePowerflowStatistics = Nothing)


        ' While MyBase.New runs, myTrans, mySpec and Statistics are still Nothing. Any override
        ' the base constructor calls sees them unset.
        MyBase.New(forTrans, onView, [readOnly])
        myTrans = forTrans
        mySpec = spec
        Statistics = stats
        ' The fields are assigned before Initialize, so anything Initialize triggers reads the
        ' real transformer, spec and statistics.
        Initialize()
    End Sub

#End Region

End Class
