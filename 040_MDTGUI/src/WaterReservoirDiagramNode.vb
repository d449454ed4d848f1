' Shows a WaterReservoir as a node on the water diagram and keeps the two in step. Moving the
' entity moves the node, and renaming the node renames the entity. The node supplies a tooltip, a
' property view, an editor form and a delete operation, and each of these reads or changes the
' reservoir it was built for. Its route-table overloads accept links to the other water node types
' and reject links to electrical node types. Its drop overloads accept every water drop rep.
Imports System.ComponentModel
Imports System.Text
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Units
Imports Common.Util
Imports Northwoods.Go

Public Class WaterReservoirDiagramNode
	Inherits MDTWaterNode

#Region "Fields"

	''' <summary>
	''' WithEvents lets myWV_ChangedLocation receive the reservoir's moves. The handler is wired on
	''' assignment in the constructor.
	''' </summary>
	Private WithEvents myWR As WaterReservoir

#End Region

#Region "Properties"

	'Don't update GUI with state setting
	Public Property [Statistics] As WaterReservoirStatistics

    ''' <summary>
    ''' Gives read access to the reservoir passed to the constructor.
    ''' </summary>
    Public ReadOnly Property WaterReservoir As WaterReservoir
		Get
			Return Me.myWR
		End Get
	End Property

    Public Overrides ReadOnly Property IsWaterNode As Boolean
        Get
            Return True
        End Get
	End Property

#End Region

#Region "Methods"

	Public Overrides Function GetImageString() As String
		Return "Reservoir"
	End Function

    ''' <summary>
    ''' Starts from an empty root PropertyEntry and lets the reservoir fill in its own entries,
    ''' using the optional SiteRealization.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        Dim baseEntry As New PropertyEntry("", Nothing, "", "", Nothing)
        Me.myWR.LoadPropertyEntries(baseEntry, sr)
        Return baseEntry
	End Function

    ''' <summary>
    ''' After the base indicators are created, one extra StatlessIndicator is added, but only when
    ''' no statistics were supplied and the node is read-only. Otherwise nothing is added here.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(ByVal forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        If Me.Statistics Is Nothing Then
            If Me.IsReadOnly Then Me.AddIndicator(New StatlessIndicator(Me.ComputeNextIndicatorLocation()))
        End If
    End Sub

    Public Overrides Sub DeleteEntity(ByVal undos As Common.Undoing.IUndoPack)
        ' The reservoir is removed through its network's Reservoirs collection, so the undo pack
        ' records the removal.
        If Me.myWR IsNot Nothing Then Me.myWR.WaterNetwork.Reservoirs.Remove(Me.myWR, undos)
	End Sub

	Public Overrides Function GetEditor(ByVal sfUtils As SubformUtilities) As System.Windows.Forms.Form
        If Me.myWR Is Nothing Then Return Nothing
        ' The editor lists every reservoir of the owning network, with this reservoir preselected.
        Dim fm As New frmWaterReservoirs(Me.myWR.WaterNetwork, Nothing, sfUtils) With {.InitialSelection = Me.myWR, .ShowToolBar = True}
        fm.MinimumSize = New Size(800, 900)
        fm.Text = "Edit Reservoirs of Water Network " & Me.myWR.WaterNetwork.StringID
        Return fm
	End Function

    ''' <summary>
    ''' Any non-empty default tooltip wins and is returned unchanged. Otherwise the text is built
    ''' from the bold type-and-ID line, then the load table (HTML only, without the tier column),
    ''' then the complex option the node belongs to, if any.
    ''' </summary>
    Public Overrides Function GetTooltipText(ByVal dgPt As System.Drawing.PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional ByVal inHtml As Boolean = True) As String
        Dim baseTT As String = Me.GetDefaultTooltipText(dgPt, realSite, unitSys, inHtml)
        If Not String.IsNullOrEmpty(baseTT) Then Return baseTT
        If Me.myWR Is Nothing Then Return String.Empty
        Dim id As IComplexOption = Me.EntityComplexOption
        Dim ttText As String = HTML.Bold(Me.myWR.GetTypeAndIDString().EachWordUpper(), inHtml)
        ttText &= HTML.Newline(inHtml)
        If inHtml Then ttText &= Me.BuildHTMLReservoirTooltipTable(False)
        If id IsNot Nothing Then ttText &= HTML.Newline(inHtml) & "Part of " & id.GetTypeAndIDString().EachWordUpper()
        Return ttText
	End Function

    ''' <summary>
    ''' Reports zero entries, so no parameter-study items are offered for a reservoir.
    ''' </summary>
    Public Overrides Function LoadParameterStudyContextMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
        Return 0
	End Function

#Region "Route Table"

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterPumpDiagramNode) As Log
		Return EMPTY_LOG
	End Function

    ''' <summary>
    ''' A reservoir may link to another reservoir but not to itself.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As WaterReservoirDiagramNode) As Log
        If other Is Me Then Return GetRejectSelfConnectLog(Me)
		Return EMPTY_LOG
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterValveDiagramNode) As Log
		Return EMPTY_LOG
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterTankDiagramNode) As Log
		Return EMPTY_LOG
	End Function

    ''' <summary>
    ''' The complex-option check runs first, and any error from it stops the test. Only a clean
    ''' result falls through to the base rule.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As MDTGoNode) As Log
        Dim test As Log = TestConnectionForComplexOptions(Me, other)
		If test.HasErrors Then Return test
        Return MyBase.CanBeConnectedTo(other)
	End Function

    ''' <summary>
    ''' Each electrical node type, starting here, is rejected through the same helper.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As BusDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As NodeDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As DieselGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As InverterDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As LoadSectionDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As NaturalGasGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SolarGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SwitchDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As TransformerDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As UPSDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WindGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As HydroGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
	End Function
#End Region

    ''' <summary>
    ''' Every water drop rep may be dropped onto this node without restriction.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterPumpDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
		Return AllowAllPair()
	End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterValveDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
		Return AllowAllPair()
	End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterTankDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
		Return AllowAllPair()
	End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterReservoirDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
		Return AllowAllPair()
	End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterJunctionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
		Return AllowAllPair()
	End Function

	Public Overrides ReadOnly Property IsDropEnabled() As Pair(Of System.Windows.Forms.DragDropEffects, Log)
		Get
			Return AllowAllPair()
		End Get
	End Property

	''' <summary>
	''' Copies the edited label text into the reservoir's StringID so that the entity takes the name
	''' shown on the node.
	''' </summary>
	Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
		Me.myWR.StringID = Me.Label.Text
	End Sub

	''' <summary>
	''' Reports zero entries, so no disconnect items are added to the context menu.
	''' </summary>
	Public Overrides Function LoadDisconnectableMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
		Return 0
	End Function

    ''' <summary>
    ''' Returns an empty string when there are no load data sets. Otherwise the header row holds a
    ''' blank corner cell, an optional Tier column, Base Head in the reservoir's units, and Min,
    ''' Average and Max. Only the first load data set becomes a row.
    ''' </summary>
    Private Function BuildHTMLReservoirTooltipTable(Optional ByVal includeTierCol As Boolean = True) As String
        If Me.myWR.LoadDataSets.Count = 0 Then Return String.Empty
        Dim retval As New StringBuilder(1024)
        retval.AppendLine("<table border=""2"">")
        retval.AppendLine("<tr>")
        retval.Append("<th></th>")
        If includeTierCol Then retval.Append("<th><b>Tier</b></th>")
        retval.Append("<th><b>Base Head (").Append(Me.myWR.BaseHeadUnits.ToUnitString(True)).Append(")</b></th>").Append("<th><b>Min</b></th>").Append("<th><b>Average</b></th>").AppendLine("<th><b>Max</b></th>").AppendLine("</tr>")

        Dim ldt As LoadDataWithTier = Me.myWR.LoadDataSets.FirstOrDefault()
        If ldt IsNot Nothing Then
            ' A data set with no tier gets an empty tier cell rather than failing.
            Dim tierName As String = If(ldt.LoadTier Is Nothing, String.Empty, ldt.LoadTier.StringID)
            WriteTableRow(ldt.StringID, tierName, Me.myWR.BaseHead, ldt.LoadValues, retval, includeTierCol)
        End If
        retval.AppendLine("</table>")
        Return retval.ToString()
	End Function

    ''' <summary>
    ''' Writes one row, mapping the tuple's First, Second and Third to the Min, Average and Max
    ''' columns. The "0.00#" format gives at least two and at most three decimals: 5 becomes "5.00"
    ''' and 12.3456 becomes "12.346".
    ''' </summary>
    Private Sub WriteTableRow(ByVal label As String, ByVal tier As String, ByVal baseHead As Double, ByVal loadDat As Common.Tuples.Tuple(Of Double, Double, Double), ByVal into As StringBuilder, Optional ByVal includeTierCol As Boolean = True)
        into.AppendLine("<tr>")
        into.Append("<td><b>").Append(label).Append("</b></td>")
        If includeTierCol Then into.Append("<td>").Append(tier).Append("</td>")
        into.Append("<td><center>")
        into.Append(baseHead.ToString("0.00#"))
        into.Append("</center></td>")
        into.Append("<td><center>")
        into.Append(loadDat.First.ToString("0.00#"))
        into.Append("</center></td>")
        into.Append("<td><center>")
        into.Append(loadDat.Second.ToString("0.00#"))
        into.Append("</center></td>")
        into.Append("<td><center>")
        into.Append(loadDat.Third.ToString("0.00#"))
        into.Append("</center></td>")
        into.AppendLine("</tr>")
	End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Follows the reservoir's location onto the node. The comparison skips the assignment when the
    ''' node is already at the new point.
    ''' </summary>
    Private Sub myWV_ChangedLocation(ByVal sender As ILocated, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of System.Drawing.PointF)) Handles myWR.ChangedLocation
		If args.NewValue <> Me.Location Then
			Me.Location = args.NewValue
		End If
	End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The reservoir and statistics are stored before Initialize runs, so members that Initialize
    ''' may reach see them instead of Nothing. Assigning myWR also connects the ChangedLocation
    ''' handler.
    ''' </summary>
    Public Sub New(ByVal forWR As WaterReservoir, ByVal onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False, Optional ByVal stats As WaterReservoirStatistics = Nothing)
        MyBase.New(forWR, onView, [readOnly])
        Me.myWR = forWR
        Me.Statistics = stats
		Me.Initialize()
    End Sub

#End Region

End Class
