' Shows one water junction as a node on the network diagram and keeps the node in step with it.
' The junction is held in a WithEvents field, so its data-set and location events reset the node's
' icon and move the node. The property grid, tooltip and editor form all read the junction
' directly, and the optional statistics decide which result indicator is added. Connection checks
' reject the electrical node types listed below and allow the water node types. Every water drop
' representation listed here may be dropped onto the node.
Imports Northwoods.Go
Imports Common.Entities
Imports Common.Logging
Imports Common.Util.UtilFuncs.HTML
Imports Common.Util.DirectedGraph
Imports Common.Identified.UtilFuncs
Imports Common.Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
Imports Common.Units.Managed
Imports Common.Events
Imports Common.Entities.EntityEvents.UtilFuncs
Imports Common.Tuples
Imports Common.Util.UtilFuncs
Imports System.Text
Public Class WaterJunctionDiagramNode
  Inherits MDTWaterNode

  ''' <summary>
  ''' Assigned once in the constructor; WithEvents wires the two handlers near the end of the class
  ''' to this junction's events.
  ''' </summary>
  Private WithEvents myWJ As WaterJunction
  ''' <summary>
  ''' Nothing means no results are known; CreateResultIndicators then adds a stat-less indicator,
  ''' but only for read-only nodes.
  ''' </summary>
  Public Property Statistics As WaterJunctionStatistics

  Public ReadOnly Property WaterJunction As WaterJunction
    Get
      Return myWJ
    End Get
  End Property
  Public Overrides ReadOnly Property IsWaterNode As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Builds an unnamed root entry and lets the junction fill in its entries; the site realization
  ''' is passed on unchanged.
  ''' </summary>
  Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
    Dim root As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
    myWJ.LoadPropertyEntries(root, sr)
    Return root
  End Function

  ''' <summary>
  ''' Base indicators are added first, so any location computed here for a new indicator comes after
  ''' them.
  ''' </summary>
  Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
    MyBase.CreateResultIndicators(forSol)

    ' Three cases: no statistics (marker only when read-only), statistics with demand results
    ' (service indicator), and statistics without demand results (nothing added).
    If Statistics Is Nothing Then
      If IsReadOnly Then AddIndicator(New StatlessIndicator(Me.ComputeNextIndicatorLocation()))
    ElseIf Statistics.HasDemandResults Then
      Me.AddIndicator(New WaterDemandServiceIndicator(Statistics, Me.ComputeNextIndicatorLocation()))
    End If
  End Sub

  Public Overrides Function GetImageString() As String
    ' The AddedLoadDataSet and RemovedLoadDataSet handlers call ResetImage, so this choice is made
    ' again when demand data sets change.
    If Not myWJ.HasDemand Then Return "Junction"

    Return "WaterLoad"
  End Function

  Public Overrides Function GetEditor(sfUtils As SubformUtilities) As System.Windows.Forms.Form
    ' With no junction there is nothing to edit, and the caller gets Nothing instead of a form.
    If myWJ Is Nothing Then Return Nothing

    ' Opens the editor for the whole network's junctions with this one preselected, rather than an
    ' editor for a single junction.
    Dim edit As New frmWaterJunctions(myWJ.WaterNetwork, Nothing, sfUtils) With {.InitialSelection = myWJ, .ShowToolBar = True}
    edit.MinimumSize = New System.Drawing.Size(800, 900)
    edit.Text = "Edit Junctions of Water Network " & myWJ.WaterNetwork.StringID
    Return edit
  End Function

  Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
    ' Text from the base class takes precedence; the junction-specific tooltip is built only when
    ' that text is empty.
    Dim myStr As String = GetDefaultTooltipText(dgPt, realSite, unitSys, inHtml)
    If Not String.IsNullOrEmpty(myStr) Then Return myStr
    If myWJ Is Nothing Then Return String.Empty

    myStr = Bold(EachWordUpper(myWJ.GetTypeAndIDString()), inHtml)
    Dim elevStr As String = myWJ.ElevationUnits.ToUnitString(inHtml)
    ' The "0.## " format keeps up to two decimals and a trailing space before the unit, e.g. 12
    ' gives "12 " and 12.3 gives "12.3 ".
    myStr = myStr & Newline(inHtml, 1) & Bold("Elevation: ", inHtml) & myWJ.Elevation.ToString("0.## ") & elevStr
    Dim cpx As IComplexOption = Me.EntityComplexOption
    ' The complex-option line appears only when the node belongs to one.
    If cpx IsNot Nothing Then myStr = myStr & Newline(inHtml, 1) & "Part of " & EachWordUpper(cpx.GetTypeAndIDString)

    ' The table is written as HTML markup, so it is left out of plain text. With no demand data
    ' sets it is empty, and only the line break is added.
    myStr = myStr & Newline(inHtml, 1) & If(inHtml, BuildHTMLJunctionTooltipTable(), String.Empty)
    Return myStr
  End Function

  ''' <summary>
  ''' Returning 0 means no parameter-study entries are added to the menu.
  ''' </summary>
  Public Overrides Function LoadParameterStudyContextMenuEntries(into As GoContextMenu) As Integer
    Return 0
  End Function

  Public Overrides Sub DeleteEntity(undos As Common.Undoing.IUndoPack)
    ' The junction is removed through its network's collection, with the undo pack passed along
    ' for undo.
    If myWJ IsNot Nothing Then myWJ.WaterNetwork.Junctions.Remove(myWJ, undos)
  End Sub

#Region "Connections"
  ''' <summary>
  ''' Water-to-water connections return the empty log, which allows them.
  ''' </summary>
  Public Overrides Function CanBeConnectedTo(other As WaterPumpDiagramNode) As Log
    Return EMPTY_LOG
  End Function
  Public Overrides Function CanBeConnectedTo(other As WaterJunctionDiagramNode) As Log
    ' Only a connection to this same node is refused; other junctions are allowed.
    If other Is Me Then Return GetRejectSelfConnectLog(Me)

    Return EMPTY_LOG
  End Function
  Public Overrides Function CanBeConnectedTo(other As WaterValveDiagramNode) As Log
    Return EMPTY_LOG
  End Function
  Public Overrides Function CanBeConnectedTo(other As WaterTankDiagramNode) As Log
    Return EMPTY_LOG
  End Function
  Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
    ' The complex-option check runs first, and its errors are returned before the base rules are
    ' consulted.
    Dim xpiResults = TestConnectionForComplexOptions(Me, other, Nothing)
    If xpiResults.HasErrors Then Return xpiResults

    Return MyBase.CanBeConnectedTo(other)
  End Function
  Public Overrides Function CanBeConnectedTo(other As BusDiagramNode) As Log
    ' Each electrical node type below gets the same rejection log, built with the other node first
    ' and this node second.
    Return GetRejectUnconnectableTypes(other, Me)
  End Function
  Public Overrides Function CanBeConnectedTo(other As NodeDiagramNode) As Log
    Return GetRejectUnconnectableTypes(other, Me)
  End Function
  Public Overrides Function CanBeConnectedTo(other As BatteryDiagramNode) As Log
    Return GetRejectUnconnectableTypes(other, Me)
  End Function
  Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
    Return GetRejectUnconnectableTypes(other, Me)
  End Function
  Public Overrides Function CanBeConnectedTo(other As InverterDiagramNode) As Log
    Return GetRejectUnconnectableTypes(other, Me)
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
    Return GetRejectUnconnectableTypes(other, Me)
  End Function
  Public Overrides Function CanBeConnectedTo(other As TransformerDiagramNode) As Log
    Return GetRejectUnconnectableTypes(other, Me)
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

#Region "Drag & Drop"

  ''' <summary>
  ''' Every water drop representation is allowed, so any water item can be dropped onto a junction.
  ''' </summary>
  Public Overrides Function IsDropEffectAllowed(droppable As WaterPumpDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
    Return AllowAllPair()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As WaterValveDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
    Return AllowAllPair()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As WaterTankDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
    Return AllowAllPair()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As WaterJunctionDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
    Return AllowAllPair()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As WaterReservoirDropRep, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Log)
    Return AllowAllPair()
  End Function

  Public Overrides ReadOnly Property IsDropEnabled As Common.Util.Pair(Of DragDropEffects, Log)
    Get
      Return AllowAllPair()
    End Get
  End Property

#End Region

  Protected Overrides Sub OnLabelChanged(oldLabel As String)
    ' A label edit on the diagram is written into the junction's StringID, which keeps the two
    ' names the same.
    myWJ.StringID = Me.Label.Text
  End Sub

  ''' <summary>
  ''' Returning 0 adds no disconnect entries to the menu.
  ''' </summary>
  Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
    Return 0
  End Function

#Region "Helper Methods: Tooltips"

  ''' <summary>
  ''' Produces one header row and one row per demand data set; e.g. two data sets give three rows.
  ''' The tooltip uses the default, so the Tier column is included.
  ''' </summary>
  Private Function BuildHTMLJunctionTooltipTable(Optional includeTierCol As Boolean = True) As String
    Dim myDemands = myWJ.LoadDataSets
    If myDemands.Count = 0 Then Return String.Empty

    ' Units appear only in the Base Demand header; the Min, Average and Max columns carry no unit
    ' text.
    Dim baseDemUnits = myWJ.DemandUnits
    Dim tableString As New StringBuilder(1024)
    tableString.AppendLine("<table border=""2"">")
    tableString.AppendLine("<tr>")
    tableString.Append("<th></th>")
    If includeTierCol Then tableString.Append("<th><b>Tier</b></th>")
    tableString.Append("<th><b>Base Demand</b> (")
        tableString.Append(baseDemUnits.ToUnitString(True))
        tableString.Append(")</th>")
        tableString.Append("<th><b>Min</b></th>")
    tableString.Append("<th><b>Average</b></th>")
    tableString.AppendLine("<th><b>Max</b></th>")
    tableString.AppendLine("</tr>")

    For Each load As WaterDemand In myDemands
      ' A demand without a tier still gets an empty Tier cell, so the columns stay aligned with
      ' the header.
      Dim tierText As String = If(load.LoadTier Is Nothing, String.Empty, load.LoadTier.StringID)
      WriteTableRow(load.StringID, tierText, load.BaseDemand, load.LoadValues, tableString, includeTierCol)
    Next
    tableString.AppendLine("</table>")
    Return tableString.ToString()
  End Function
  ''' <summary>
  ''' includeTierCol must match the flag used for the header, or the cells shift one column.
  ''' </summary>
  Private Sub WriteTableRow(label As String, tier As String, baseDem As Double, loadDat As Common.Tuples.Tuple(Of Double, Double, Double), into As StringBuilder, Optional includeTierCol As Boolean = True)
    into.AppendLine("<tr>")
    into.Append("<td><b>").Append(label).Append("</b></td>")
    If includeTierCol Then into.Append("<td>").Append(tier).Append("</td>")
    into.Append("<td><center>")
    ' "0.###" keeps up to three decimals, e.g. 2 gives "2" and 1.23456 gives "1.235".
    into.Append(baseDem.ToString("0.###"))
    into.Append("</center></td>")
    into.Append("<td><center>")
    ' First, Second and Third fill the Min, Average and Max columns, in that order.
    into.Append(loadDat.First.ToString("0.###"))
    into.Append("</center></td>")
    into.Append("<td><center>")
    into.Append(loadDat.Second.ToString("0.###"))
    into.Append("</center></td>")
    into.Append("<td><center>")
    into.Append(loadDat.Third.ToString("0.###"))
    into.Append("</center></td>")
    into.AppendLine("</tr>")
  End Sub

#End Region

#Region "EventHandlers: WaterJunction"
  ''' <summary>
  ''' Both data-set events are routed here because adding or removing demand can change the icon
  ''' chosen by GetImageString.
  ''' </summary>
  Private Sub myWJ_ChangedDefaultState(sender As ILoadContainer, args As System.EventArgs) Handles myWJ.AddedLoadDataSet, myWJ.RemovedLoadDataSet
    ResetImage()
  End Sub
  Private Sub myWJ_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myWJ.ChangedLocation
    ' The node moves only when the junction's new location differs from where the node already is.
    If args.NewValue <> Location Then Location = args.NewValue 'Move node without stirring up too much trouble
  End Sub
#End Region

#Region "Construction"
  ''' <summary>
  ''' The base class gets the junction first; Initialize runs last, once the junction field and the
  ''' statistics are already assigned.
  ''' </summary>
  Public Sub New(forWR As WaterJunction, onView As MDTGoView, Optional [readOnly] As Boolean = False, Optional stats As WaterJunctionStatistics = Nothing)
    MyBase.New(forWR, onView, [readOnly])
    myWJ = forWR
    Statistics = stats

    Initialize()
  End Sub
#End Region

End Class
