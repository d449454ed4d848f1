''' <summary>
''' Shows one WaterValve from the water network as a diagram node. It supplies the valve's tooltip,
''' property sheet, context menu, editor and result indicators. It decides which pipe connections
''' and palette drops are accepted, limiting a valve to two distinct neighbouring nodes. It also
''' keeps the node and the model in step: label edits rename the valve, model location changes move
''' the node, and spec changes refresh the text.
''' </summary>
Public Class WaterValveDiagramNode
    Inherits MDTWaterNode

#Region " Properties "

    ''' <summary>
    ''' The modelled valve; its PropertyChanged and ChangedLocation events drive the handlers
    ''' further down.
    ''' </summary>
    Private WithEvents myWV As WaterValve
    ''' <summary>
    ''' Spec handed in by the constructor; no handler for its events appears here.
    ''' </summary>
    Private WithEvents mySpec As WaterValveSpec

    ''' <summary>
    ''' Set by the constructor; CreateResultIndicators reads it to choose which indicator to add.
    ''' </summary>
    Public Property Statistics() As WaterValveStatistics

    Public ReadOnly Property WaterValve() As WaterValve
        Get
            Return myWV
        End Get
    End Property

    Public Overrides ReadOnly Property IsWaterNode() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region 'Properties

#Region " Public Methods "

    Public Overrides Function GetImageString() As String
        Return "Valve"
    End Function

    ''' <summary>
    ''' Starts from a blank root entry and lets the valve fill in its own rows, optionally for a
    ''' given site realization.
    ''' </summary>
    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        Dim ret As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        myWV.LoadPropertyEntries(ret, sr)
        Return ret
    End Function

    Public Overrides Function GetContextMenu(ByVal view As Northwoods.Go.GoView) As Northwoods.Go.GoContextMenu
        Dim ret As Northwoods.Go.GoContextMenu = MyBase.GetContextMenu(view)
        ' The direction switch is offered only when exactly one item is selected, because it acts
        ' on this node's valve.
        If (view.Selection.Count = 1) Then
            Dim flipDirH As New MenuItem("Switch Operation Direction", AddressOf ReverseOpDir)
            ' A "-" entry is added before the new item only when NeedSeparator says the base menu
            ' calls for one.
            If NeedSeparator(ret) Then
                ret.MenuItems.Add("-")
            End If
            ret.MenuItems.AddRange(New MenuItem() {flipDirH})
        End If
        Return ret
    End Function

    Public Overrides Function GetTooltipText(ByVal dgPt As PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional ByVal inHtml As Boolean = True) As String
        Dim ret As String = ExtractTooltipText(Of WaterValve)(myWV, dgPt, realSite, unitSys, inHtml)
        If Me.myWV Is Nothing Then
            Return String.Empty
        Else
            ' The elevation is printed with up to two decimals and a trailing space before the
            ' unit, e.g. 12.345 gives "12.35 " and then the unit string.
            Dim eu As String = myWV.ElevationUnits.ToUnitString(inHtml)
            ret &= HTML.Newline(inHtml, 1) & HTML.Bold("Elevation: ", inHtml) & myWV.Elevation.ToString("0.## ") & eu
            ' Two line breaks separate the elevation from the sentence about operating direction.
            ret &= HTML.Newline(inHtml, 1) & HTML.Newline(inHtml, 1)
            Dim srcNode As IWaterNode = myWV.OperationSourceNode
            If srcNode Is Nothing Then
                ret &= "A source node has not yet been assigned to determine the operational direction of this valve."
            Else
                ret &= "Operation is in the direction from " & Common.Entities.UtilFuncs.GetTypeAndIDString(srcNode)
            End If
            Return ret
        End If
    End Function

    Public Overrides Sub CreateResultIndicators(ByVal forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        ' With no statistics, a read-only node gets a statless marker. With statistics, only
        ' reliability failures add a marker. Any other case adds nothing beyond the base
        ' indicators.
        If ((Statistics Is Nothing) AndAlso (IsReadOnly)) Then
            AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation()))
        ElseIf Not Statistics Is Nothing AndAlso Statistics.HasReliabilityFailures Then
            AddIndicator(New UnreliableIndicator(Statistics, ComputeNextIndicatorLocation()))
        End If
    End Sub

#End Region 'Public Methods

#Region " Flow Defs "

    ''' <summary>
    ''' Reverses the user-specified flow direction of the pipes attached to this valve (valve itself will need set so operation runs correctly)
    ''' </summary>
    Public Sub ReverseFlow(ByVal sender As Object, ByVal args As System.EventArgs)
        myWV.SwitchFlowDirection(Nothing)
    End Sub

    ''' <summary>
    ''' Swaps the source/target of this valve - so operation works as desired
    ''' </summary>
    Public Sub ReverseOpDir(ByVal sender As Object, ByVal args As System.EventArgs)
        ' Moves the operation source to the valve's other end, reversing which way the valve
        ' operates.
        myWV.OperationSourceNode = myWV.OtherNode(myWV.OperationSourceNode)
    End Sub

#End Region 'Flow Defs

#Region " Delete / Edit "

    ''' <summary>
    ''' Removes the modeled water valve
    ''' </summary>
    Public Overrides Sub DeleteEntity(ByVal undos As Common.Undoing.IUndoPack)
        ' With no valve there is nothing to remove. Otherwise the valve is removed from its own
        ' network's Valves list, and the undo pack records the change.
        If Not (myWV Is Nothing) Then
            myWV.WaterNetwork.Valves.Remove(myWV, undos)
        End If
    End Sub

    Public Overrides Function GetEditor(ByVal sfUtils As SubformUtilities) As Form
        If (myWV Is Nothing) Then
            Return Nothing
        Else
            ' Opens the valve form on the whole network with this valve preselected and the
            ' toolbar visible.
            Dim ret As New frmWaterValves(myWV.WaterNetwork, Nothing, sfUtils) With {.InitialSelection = myWV, .ShowToolBar = True}
            Return ret
        End If
    End Function

#End Region 'Delete / Edit

#Region " Drop Rule Defs "

    ''' <summary>
    ''' General overload: any error from the complex-options test is returned at once. Otherwise the
    ''' base class decides.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Common.Logging.Log
        Dim badConn As Common.Logging.Log = TestConnectionForComplexOptions(Me, other, Nothing)
        If badConn.HasErrors Then
            Return badConn
        Else
            Return MyBase.CanBeConnectedTo(other)
        End If
    End Function

    ''' <summary>
    ''' This and the following electrical node types are rejected outright through the shared
    ''' unconnectable-types log.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As BusDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As NodeDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As BatteryDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As DieselGeneratorDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As InverterDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As LoadSectionDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As NaturalGasGeneratorDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SolarGeneratorDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SwitchDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As TransformerDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As UPSDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WindGeneratorDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As HydroGeneratorDiagramNode) As Common.Logging.Log
        Return MDTGoNode.GetRejectUnconnectableTypes(other, Me)
    End Function

    ''' <summary>
    ''' For water nodes only the connection limit applies. TryCast gives Nothing when the entity is
    ''' not an IWaterNode, and then the "already connected" shortcut in CheckTooManyConnections
    ''' cannot apply.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As WaterPumpDiagramNode) As Common.Logging.Log
        Return CheckTooManyConnections(TryCast(other.GetEntity(), IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterReservoirDiagramNode) As Common.Logging.Log
        Return CheckTooManyConnections(TryCast(other.GetEntity(), IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterJunctionDiagramNode) As Common.Logging.Log
        Return CheckTooManyConnections(TryCast(other.GetEntity(), IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterTankDiagramNode) As Common.Logging.Log
        Return CheckTooManyConnections(TryCast(other.GetEntity(), IWaterNode))
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterValveDiagramNode) As Common.Logging.Log
        ' A valve may not connect to itself. Any other valve is checked against the connection
        ' limit.
        If other Is Me Then
            Return GetRejectSelfConnectLog(Me)
        Else
            Return CheckTooManyConnections(TryCast(other.GetEntity(), IWaterNode))
        End If
    End Function

    ''' <summary>
    ''' A palette drop has no existing target node, so no argument is passed. The check then fails
    ''' whenever two distinct neighbours already exist, and the result is paired with allow-all
    ''' effects.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterPumpDropRep, ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return MakeAllowAllPair(CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterValveDropRep, ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return MakeAllowAllPair(CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterReservoirDropRep, ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return MakeAllowAllPair(CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterTankDropRep, ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return MakeAllowAllPair(CheckTooManyConnections())
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterJunctionDropRep, ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
        Return MakeAllowAllPair(CheckTooManyConnections())
    End Function

    Public Overrides ReadOnly Property IsDropEnabled() As Pair(Of DragDropEffects, Common.Logging.Log)
        Get
            ' Dropping onto a valve is always enabled; the per-type overloads above decide what
            ' happens after that.
            Return MDTGoNode.AllowAllPair()
        End Get
    End Property

    Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
        ' Copies the edited label into the valve's StringID, so renaming on the diagram renames
        ' the model.
        myWV.StringID = Label.Text
    End Sub

    Public Overrides Function LoadDisconnectableMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
        ' Returns 0, adding no disconnect entries to the menu.
        Return 0
    End Function

    ''' <summary>
    ''' Valves can have at most two connections because they are single-directional 
    ''' </summary>
    ''' <returns>The reject log if too many connections, or a blank log if everything is fine.</returns>
    Protected Function CheckTooManyConnections(Optional ByVal toConnTo As IWaterNode = Nothing) As Common.Logging.Log
        'count all connected pipes
        Dim connPipes As Common.Collections.IList(Of WaterPipe) = MDT.UtilFuncs.FindAllPipes(myWV, False)
        ' Maps each distinct neighbouring node to the number of pipes that reach it. Two pipes to
        ' the same junction count as one neighbour.
        Dim connNodes As New UIDDictionary(Of IWaterNode, Integer)(8)
        For Each p As WaterPipe In connPipes
            Dim tank1 As IWaterNode = p.FirstNode, tank2 As IWaterNode = p.SecondNode
            'if the one ur trying to conn to is connectedto this down one of the pipes, no prob
            If Not toConnTo Is Nothing Then
                If tank1 Is toConnTo OrElse tank2 Is toConnTo Then
                    Return MDTGoNode.EMPTY_LOG
                End If
            End If
            ' The valve's own end of each pipe is skipped, so only the far ends are counted.
            If Not tank1 Is Nothing AndAlso Not tank1 Is myWV Then
                If connNodes.ContainsKey(tank1) Then
                    connNodes(tank1) += 1
                Else
                    connNodes.Add(tank1, 1)
                End If
            End If
            If Not tank2 Is Nothing AndAlso Not tank2 Is myWV Then
                If connNodes.ContainsKey(tank2) Then
                    connNodes(tank2) += 1
                Else
                    connNodes.Add(tank2, 1)
                End If
            End If
        Next
        'testing the relinking case - this says which existing connection to disregard.
        If MDTView.IsRelinking Then
            Dim existPLink As WaterPipeDiagramLink = TryCast(MDTView.RelinkingInfo.Link, WaterPipeDiagramLink)
            Dim existPipe As WaterPipe = If(existPLink Is Nothing, Nothing, existPLink.Pipe)
            If Not existPipe Is Nothing AndAlso connPipes.Contains(existPipe) Then
                Dim pOther As IWaterNode = If(existPipe.FirstNode Is myWV, existPipe.SecondNode, existPipe.FirstNode)
                If Not pOther Is Nothing AndAlso connNodes.ContainsKey(pOther) Then
                    connNodes(pOther) -= 1
                End If
            End If
        End If
        ' Only nodes with a positive count are counted. Example: {A:1, B:1} gives 2 and returns
        ' the error log; {A:2} gives 1 and returns the empty log.
        Dim numConnNodes As Integer = 0
        For Each kv As KeyValuePair(Of IWaterNode, Integer) In connNodes
            numConnNodes += If(kv.Value > 0, 1, 0)
        Next
        Return If(numConnNodes >= 2, New Common.Logging.Log(Logging.LogCategories.Error, "Water valves can have only two connections. If more connections are desired, use a junction on one side and connect multiple pipes to it."), MDTGoNode.EMPTY_LOG)
    End Function

#End Region 'Drop Rule Defs

#Region "edit pipesegment methods"

    ''' <summary>
    ''' Finds the pipe segment whose user-set flow starts at this valve.
    ''' </summary>
    ''' <param name="connectedPipes">An optional list of the pipes connected to this valve. Pass in if you already figured this out before calling this method, to save time.</param>
    ''' <returns>The port associated with the pipe segment, or nothing</returns>
    Private Function FindStartPort(Optional ByVal connectedPipes As IList(Of WaterPipe) = Nothing) As MDTGoNodePort
        ' The pipe list is looked up only when the caller did not supply one.
        If connectedPipes Is Nothing Then
            connectedPipes = MDT.UtilFuncs.FindAllPipes(myWV, False)
        End If
        For Each p As WaterPipe In connectedPipes
            ' Returns the port of the first pipe whose FirstNode is this valve, or Nothing if no
            ' pipe starts here.
            If p.FirstNode Is myWV Then
                Return FindPort(p, p.FirstNode)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the pipe segment whose user-set flow ends at this valve.
    ''' </summary>
    ''' <param name="connectedPipes">An optional list of the pipes connected to this valve. Pass in if you already figured this out before calling this method, to save time.</param>
    ''' <returns>The port associated with the pipe segment, or nothing</returns>
    Private Function FindEndPort(Optional ByVal connectedPipes As IList(Of WaterPipe) = Nothing) As MDTGoNodePort
        If connectedPipes Is Nothing Then
            connectedPipes = MDT.UtilFuncs.FindAllPipes(myWV, False)
        End If
        For Each p As WaterPipe In connectedPipes
            ' Mirror of FindStartPort: returns the port of the first pipe whose SecondNode is this
            ' valve.
            If p.SecondNode Is myWV Then
                Return FindPort(p, p.SecondNode)
            End If
        Next
        Return Nothing
    End Function

    Private Function FindPort(ByVal p As WaterPipe, ByVal n As IWaterNode) As MDTGoNodePort
        ' Searches every port's links for the pipe link that draws p. The port is returned only
        ' when n is this node's own valve.
        For Each gp As MDTGoNodePort In Me.Ports
            For Each gl As Northwoods.Go.GoLink In gp.Links
                Dim pl As WaterPipeDiagramLink = TryCast(gl, WaterPipeDiagramLink)
                If (Not pl Is Nothing) AndAlso (pl.Pipe Is p) AndAlso (n Is myWV) Then
                    Return gp
                End If
            Next
        Next
        Return Nothing
    End Function

#End Region 'edit pipesegment methods

#Region " Change Event Handling "

    Private Sub myWV_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles myWV.PropertyChanged
        ' Only a change to the valve's Specifications resets the text, and only while the node is
        ' in a document.
        If Me.IsInDocument AndAlso e.PropertyName = "Specifications" Then
            ResetText()
        End If
    End Sub

    Private Sub myWV_ChangedLocation(ByVal sender As ILocated, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of PointF)) Handles myWV.ChangedLocation
        ' Follows the model's new location. The assignment is skipped when the node is already
        ' there.
        If (Not args.NewValue = Me.Location) Then
            Me.Location = args.NewValue
        End If
    End Sub

#End Region ' Change Event Handling

#Region "New and initialize"

    Public Sub New(ByVal forWV As WaterValve, ByVal onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False, Optional ByVal spec As WaterValveSpec = Nothing, Optional ByVal stats As WaterValveStatistics = Nothing)
        MyBase.New(forWV, onView, [readOnly])
        myWV = forWV
        mySpec = spec
        Statistics = stats
        ' Initialize runs last, after the valve, spec and statistics fields are set, so anything
        ' it reads from them is already in place.
        Initialize()
    End Sub

#End Region

#Region " Drawing "

    Private Shared ReadOnly INNER_ARROW_PEN As New Pen(Color.DarkBlue) With {.EndCap = Drawing2D.LineCap.ArrowAnchor, .Width = 4.0}
    Private Shared ReadOnly OUTER_ARROW_PEN As New Pen(Color.Goldenrod) With {.EndCap = Drawing2D.LineCap.ArrowAnchor, .Width = 8.0}

#End Region ' Drawing

End Class 'WaterValveDiagramNode
