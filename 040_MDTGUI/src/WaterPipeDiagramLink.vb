Option Strict On
Imports MDT.GUI.ucDiagramTools

Imports C1.Win.C1FlexGrid
Imports System.ComponentModel

Imports Common
Imports Common.Entities
Imports Common.Databinding
Imports Common.Logging
Imports Common.Units.Managed
Imports Common.Util
Imports Common.Undoing

Imports System.Windows.Forms
Imports Common.Application.GUI

Imports Northwoods.Go

Imports MDT.GUI.MDTGoNode
Imports System.Reflection
Imports System.Drawing.Drawing2D

'''<summary>Diagram link for plumbing pipes.</summary>
Public Class WaterPipeDiagramLink
    Inherits MDTGoLink

#Region " Fields "

    ''' <summary>
    ''' Customary length of drawn direction or operation arrows.
    ''' </summary>
    Private Const MARKER_LEN As Integer = 25

    ''' <summary>Pipe model to be represented.</summary>
    Private WithEvents myPipe As WaterPipe

    ''' <summary>Result statistics.</summary>
    Public Property Statistics As WaterPipeStatistics

    ''' <summary>The result specification selected for the pipe pursuant to the results of the plumbing and reliability solver.</summary>
    Public Property Specification As WaterPipeSpec

#End Region

#Region " Properties "

    ''' <summary>Reference to pipe model represented by this link.</summary>
    Public ReadOnly Property Pipe As WaterPipe
        Get
            Return myPipe
        End Get
    End Property

    Public Overrides ReadOnly Property EntityType() As String
        Get
            ' The entity type text comes from the WaterPipe type's "Name" entry, not from this
            ' link's class.
            Return Common.Util.UtilFuncs.GetTypeName(GetType(WaterPipe), "Name")
        End Get
    End Property

    ''' <summary>
    ''' These pens are shared by every link instance. The ArrowAnchor end cap puts the arrowhead at
    ''' the second point passed to DrawLine.
    ''' </summary>
    Private Shared ReadOnly VALVE_OP_PEN As New Pen(Brushes.Red, 8) With {.EndCap = LineCap.ArrowAnchor}

    Private Shared ReadOnly FLOW_DIR_PEN As New Pen(Brushes.Blue, 8) With {.EndCap = LineCap.ArrowAnchor}

    Private Shared ReadOnly OUTLINE_PEN As New Pen(Brushes.Black, 10) With {.EndCap = LineCap.ArrowAnchor}
#End Region

#Region " Events and Event Handlers "

    Public Overrides Function GetContextMenu(view As GoView) As GoContextMenu
        Return MyBase.GetContextMenu(view)
    End Function

    Public Overrides Function GetEntity() As IEntity

        Return myPipe

    End Function

    ''' <summary>Deletes the pipe represented by this link, by removing it from the owning AC model's pipes collection.</summary>
    ''' <param name="undos">The undo pack collecting bottom-level undo items.</param>
    Public Overrides Sub DeleteEntity(undos As IUndoPack)

        ' With no pipe there is nothing to delete. The removal is recorded in the given undo pack.
        If myPipe IsNot Nothing Then
            myPipe.WaterNetwork.Pipes.Remove(myPipe, undos)
        End If

    End Sub

    ''' <summary>Opens the pipe editor with the pipe represented by this link selected.</summary>
    ''' <param name="sfUtils">Utilities for opening subform GUIs from master forms.</param>
    ''' <returns>a pipe GUI</returns>
    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As System.Windows.Forms.Form
        ' With no pipe there is no editor to open, and callers get Nothing.
        If myPipe Is Nothing Then Return Nothing

        Dim dial As New frmWaterPipes(myPipe.WaterNetwork, Nothing, sfUtils) With {.InitialSelection = myPipe, .ShowToolBar = True}
        dial.MinimumSize = New Drawing.Size(900, 400)

        Return dial
    End Function

    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim chart As New PropertyEntry("", Nothing)

        ' Unlike GetEditor, this assumes a pipe is set.
        myPipe.LoadPropertyEntries(chart, sr)

        Return chart
    End Function

    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)

        MyBase.CreateResultIndicators(forSol)

        ' Without statistics, only a read-only link gets a stat-less marker. With statistics, a
        ' marker appears only when there are reliability failures.
        If Statistics Is Nothing Then
            If Me.IsReadOnly Then
                AddIndicator(New StatlessIndicator(Point.Empty))
            End If
        Else
            If Statistics.HasReliabilityFailures Then
                AddIndicator(New UnreliableIndicator(Statistics, Point.Empty))
            End If
        End If

    End Sub

    Protected Overrides Sub PerformParameterStudy(ByVal sender As Object, ByVal args As EventArgs)
        Dim m As System.Windows.Forms.MenuItem = TryCast(sender, System.Windows.Forms.MenuItem)
        If m Is Nothing Then Return 'first check that this is indeed connected with a menu item

        ' An item placed directly on the context menu means a simple design element study.
        Dim type As MDTGoNode.PARAM_STUDY_TYPE = PARAM_STUDY_TYPE.SIMPLE_DESIGN_ELEMENT
        Dim goContext As GoContextMenu = TryCast(m.Parent, GoContextMenu)
        If goContext Is Nothing Then
            type = PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION

            'would this be a child of a design option?
            If m.Text IsNot Nothing AndAlso Not m.Text.Equals("Complex Design Option") Then
                type = PARAM_STUDY_TYPE.COMPLEX_DESIGN_OPTION_ELEMENT
            End If

            ' Climb one level so the context menu, and through it the view, can still be found.
            m = TryCast(m.Parent, MenuItem)
            If m IsNot Nothing Then goContext = TryCast(m.Parent, GoContextMenu)
        End If

        'not every GoContextMenu need be connected to the same GoView
        Dim goView As GoView = If(goContext Is Nothing, Nothing, GoContextMenu.FindView(m))

        'extract subform utilities from view
        Dim parentSFUtils As SubformUtilities = UtilFuncs.GetParentSubformUtilites(goView)
        ' A fresh undo stack keeps the study's edits apart from the parent's history. Only the
        ' parent's solver runner is shared.
        Dim sfUtils As New SubformUtilities(New Common.Undoing.UndoStack, Nothing, Nothing, parentSFUtils.SolverRunner)
        ' The Using block disposes the form once the modal dialog closes. A Nothing form means
        ' there is nothing to show.
        Using form As System.Windows.Forms.Form = Me.GetParameterStudySelectionControl(goView, sfUtils, type)
            If form Is Nothing Then Return
            form.AutoSize = False
            form.ShowDialog()
        End Using 'disposes the form
    End Sub

    Protected Overrides Function GetParameterStudySelectionControl(goView As GoView, sfUtils As SubformUtilities, type As MDTGoNode.PARAM_STUDY_TYPE) As Form
        If myPipe Is Nothing Then Return Nothing

        Return MDTGoNode.GetParameterStudySelectionControlForEntity(myPipe, MDTView, myPipe, Me.EntityType, New ParameterStudyConfig(), sfUtils, type)
    End Function

    ''' <summary>Blocks any drop from a BusDropRep.</summary>
    ''' <param name="droppable">BusDropRep to evaluate.</param>
    ''' <param name="evt">The DragEventArgs associated with the drop.</param>
    ''' <returns>Prohibit drop.</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Electrical items cannot be dropped on a water pipe.
        Return GetRejectAllMethods()
    End Function

    ''' <summary>Blocks any drop from a SwitchDropRep.</summary>
    ''' <param name="droppable">SwitchDropRep to evaluate.</param>
    ''' <param name="evt">The DragEventArgs associated with the drop.</param>
    ''' <returns>Prohibit drop.</returns>
    Public Overrides Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As DieselTankDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return GetRejectAllMethods()
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterJunctionDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        ' Water items are accepted as drop targets on a pipe.
        Return UtilFuncs.MakeAllowAllPair("")
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterValveDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return UtilFuncs.MakeAllowAllPair("")
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterPumpDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair("")
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WaterTankDropRep, evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return UtilFuncs.MakeAllowAllPair("")
    End Function

    ''' <summary>
    ''' Drops on the link create no entity here, and Nothing is returned for every water drop type.
    ''' </summary>
    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WaterJunctionDropRep, evt As System.Windows.Forms.DragEventArgs) As IWaterEntity
        Return Nothing
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WaterPumpDropRep, evt As System.Windows.Forms.DragEventArgs) As IWaterEntity
        Return Nothing
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WaterTankDropRep, evt As System.Windows.Forms.DragEventArgs) As IWaterEntity
        Return Nothing
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WaterValveDropRep, evt As System.Windows.Forms.DragEventArgs) As IWaterEntity
        Return Nothing
    End Function

    Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As WaterReservoirDropRep, evt As System.Windows.Forms.DragEventArgs) As IWaterEntity
        Return Nothing
    End Function

    Public Overrides Function LoadMergeLinesContextMenuEntries(into As GoContextMenu) As Integer
        ' Pipes add no merge-lines menu entries, so zero entries are reported.
        Return 0
    End Function

    ''' <summary>Paints the link's Go representation, including valve and pump operation arrows.</summary>
    ''' <param name="g">The graphics object to be used for rendering.</param>
    ''' <param name="view">The view which is doing the painting.</param>
    Public Overrides Sub Paint(g As Graphics, view As GoView)
        'GoView is Diagram Window being shown on the screen in which the object is being drawn
        'paint arrows indicating pump flow direction or valve operation direction if applicable
        DrawValveOperationDirection(g)
        ' The arrows are painted before the base link, so the link's own line is drawn over them.
        DrawPumpFlowDirection(g)

        MyBase.Paint(g, view)
    End Sub

    ''' <summary>Opens the design option editor if the pipe belongs to a complex option, otherwise the pipe editor.</summary>
    ''' <param name="sfUtils">Utilities for opening subform GUIs from master forms.</param>
    Protected Overrides Function ExtractEditor(sfUtils As SubformUtilities) As System.Windows.Forms.Form
        ' A complex option that is missing or is not a water network design option yields no
        ' editor.
        If EntityIsInComplexOption Then
            Dim complexOption As IComplexOption = EntityComplexOption
            If complexOption Is Nothing Then Return Nothing

            Dim designOption As WaterNetworkDesignOption = TryCast(complexOption, WaterNetworkDesignOption)
            If designOption Is Nothing Then Return Nothing

            Dim dial As New frmWaterDesignOptions(designOption.WaterNetwork, Nothing, sfUtils)
            dial.Height = 800
            dial.InitialSelection = designOption
            dial.ShowToolBar = True
            dial.MinimumSize = New Drawing.Size(900, 800)
            ' The editor opens on the design option and then moves to this pipe inside it.
            dial.NavigateTo(GetEntity())
            Return dial
        Else
            Return GetEditor(sfUtils)
        End If
    End Function

    Protected Overrides Sub OnObservedChanged(observed As GoObject, subhint As Integer, oldI As Integer, oldVal As Object, oldRect As RectangleF, newI As Integer, newVal As Object, newRect As RectangleF)
        If observed Is Me AndAlso (subhint = 1302 OrElse subhint = 1303) Then
            Dim oldPort As GoPort = TryCast(oldVal, GoPort)
            Dim newPort As GoPort = TryCast(newVal, GoPort)
            If oldPort IsNot newPort Then
                Dim oldNode As MDTGoNode = If(oldPort Is Nothing, Nothing, TryCast(oldPort.Node, MDTGoNode))
                Dim newNode As MDTGoNode = If(newPort Is Nothing, Nothing, TryCast(newPort.Node, MDTGoNode))

                ' A port lost its node while no relinking is in progress. This is the first stage
                ' of delinking, so it is handed off and nothing else runs.
                If newNode Is Nothing AndAlso RelinkingInfo Is Nothing Then
                    OnInitialDelinking(oldNode, TryCast(observed, MDTGoLink))
                    Return
                End If

                ' Relinking is in progress and the end has landed on a different, real node.
                If oldNode IsNot newNode AndAlso newNode IsNot Nothing AndAlso RelinkingInfo IsNot Nothing Then
                    ' When the end moved straight from one node to another, relinking ends without
                    ' any reconnect.
                    If oldNode IsNot Nothing Then
                        ShutDownRelinkingOperation()
                        Return
                    End If

                    Dim isFirstNode As Boolean = newNode.GetEntity() Is myPipe.FirstNode
                    Dim isSecondNode As Boolean = newNode.GetEntity() Is myPipe.SecondNode
                    Dim isPipeNode As Boolean = isFirstNode OrElse isSecondNode

                    ' The end was free and is dropped on a node that is neither of the pipe's
                    ' current ends. The pipe is connected to that node and relinking then ends.
                    If oldNode Is Nothing AndAlso Not isPipeNode Then
                        ReConnectToNode(newNode)
                        ShutDownRelinkingOperation()
                        Return
                    End If

                    ' Dropping back on the node it was detached from simply ends relinking, with
                    ' no new connection.
                    If newNode Is RelinkingInfo.DisconnectedNode Then
                        ShutDownRelinkingOperation()
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region " Constructor(s) "

    ''' <summary>An override that provides a detailed custom tooltip for pipes.</summary>
    ''' <param name="unitSys">The unit system to use to generate the string.</param>
    ''' <param name="inHTML">Whether or not to render in HTML or plain text.</param>
    ''' <returns>A detailed tooltip string for pipes.</returns>
    Protected Overrides Function GetDefaultTooltipText(Optional unitSys As Common.Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
        Dim str As String = MyBase.GetDefaultTooltipText(unitSys, inHTML)

        If unitSys Is Nothing Then
            ' With no unit system given, the network's unit system is used. This, like the rest of
            ' the method, requires a pipe to be set.
            unitSys = Me.myPipe.WaterNetwork.UnitSystem
        End If
        Dim lenUnitStr As String = unitSys.Length.ToUnitString

        'add the link separator and length information
        str = str & If(inHTML, "<html>", "") & Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) & Common.Util.UtilFuncs.HTML.Tab(inHTML, 1) &
                    Common.Util.UtilFuncs.HTML.Bold("Length: ", inHTML) & myPipe.Length & " " & lenUnitStr & If(inHTML, "</html>", "")

        'add member spec to link tooltip if applicable
        Dim specSet As IKeyedCollectionWithUndo(Of Guid, WaterPipeSpec) = myPipe.Specifications
        ' Zero specs shows a notice, exactly one shows its ID (index 0), and more shows only the
        ' count.
        Dim specCount As Integer = specSet.Count
        Dim complexOption As IComplexOption = Me.EntityComplexOption
        str = str & Common.Util.UtilFuncs.HTML.Newline(inHTML, 1)
        If specCount = 0 Then 'no specs selected 
            str = str & Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) & Common.Util.UtilFuncs.HTML.Bold("No Specifications Selected", inHTML)
        ElseIf specCount = 1 Then 'default spec selected by normal means
            str = str & Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) & Common.Util.UtilFuncs.HTML.Bold("Specification: ", inHTML) & specSet(0).StringID
        Else 'there must be a complex option defined, and the reliability solver was not run
            str = str & Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) & specCount & " Possible Specifications"
        End If
        ' The owning complex option is named only when the pipe belongs to one.
        If complexOption IsNot Nothing Then
            str = str & Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) & Common.Util.UtilFuncs.HTML.Newline(inHTML, 1) & _
                "Part of " & (Common.Util.UtilFuncs.EachWordUpper(complexOption.GetTypeAndIDString))
        End If

        Return str
    End Function

    ''' <summary>Draws valve operation direction.</summary>
    ''' <param name="g">The graphics object into which to draw.</param>
    Private Sub DrawValveOperationDirection(g As Graphics)
        Dim firstNodeIsValve As Boolean = TypeOf Pipe.FirstNode Is WaterValve
        Dim secondNodeIsValve As Boolean = TypeOf Pipe.SecondNode Is WaterValve
        ' An operation arrow is drawn at a valve end only when the pipe's other end is that
        ' valve's operation source. Both ends can qualify, and then both arrows are drawn.
        Dim firstNodeHasOperation As Boolean = firstNodeIsValve AndAlso Pipe.SecondNode Is DirectCast(Pipe.FirstNode, WaterValve).OperationSourceNode
        Dim secondNodeHasOperation As Boolean = secondNodeIsValve AndAlso Pipe.FirstNode Is DirectCast(Pipe.SecondNode, WaterValve).OperationSourceNode
        If firstNodeHasOperation Then DrawFirstNodeOpArrow(g, VALVE_OP_PEN)
        If secondNodeHasOperation Then DrawSecondNodeOpArrow(g, VALVE_OP_PEN)
    End Sub

    ''' <summary>Draws pump flow direction.</summary>
    ''' <param name="g">The graphics object into which to draw.</param>
    Private Sub DrawPumpFlowDirection(g As Graphics)
        Dim firstNodeIsPump As Boolean = TypeOf Pipe.FirstNode Is WaterPump
        Dim secondNodeIsPump As Boolean = TypeOf Pipe.SecondNode Is WaterPump
        ' A flow arrow is drawn at a pump end only when the pipe's other end is that pump's water
        ' source. The arrow points into the pump.
        Dim firstNodeHasFlow As Boolean = firstNodeIsPump AndAlso Pipe.SecondNode Is DirectCast(Pipe.FirstNode, WaterPump).WaterSourceNode
        Dim secondNodeHasFlow As Boolean = secondNodeIsPump AndAlso Pipe.FirstNode Is DirectCast(Pipe.SecondNode, WaterPump).WaterSourceNode
        If firstNodeHasFlow Then DrawFirstNodeOpArrow(g, FLOW_DIR_PEN)
        If secondNodeHasFlow Then DrawSecondNodeOpArrow(g, FLOW_DIR_PEN)
    End Sub

    ' draws an arrow of predefined length in the direction oriented away from the first node
    Private Sub DrawFirstNodeOpArrow(g As Graphics, p As Pen)
        Dim path As GraphicsPath = Me.GetPath
        Dim pathVertexesCount As Integer = path.PointCount
        ' With fewer than two points there is no segment to take a direction from, so no arrow is
        ' drawn.
        If pathVertexesCount < 2 Then Return

        Dim pt0 As PointF = path.PathPoints(0)
        Dim pt1 As PointF = path.PathPoints(1)
        Dim dX As Single = pt1.X - pt0.X
        Dim dY As Single = pt1.Y - pt0.Y
        Dim pathFirstSegLen As Double = Math.Sqrt(dX * dX + dY * dY)
        If pathFirstSegLen = 0 Then Return

        'exclude case where link doesn't need to be changed
        If pathFirstSegLen = MARKER_LEN Then
            'do nothing, pt1 is now the 'pointy' tail of the arrow
        Else 'need to create a new pt1 based on the actual shape of the path
            ' The first segment is scaled to MARKER_LEN along its own direction. For example, dX =
            ' 60 and dY = 80 give a length of 100 and a ratio of 0.25, so the marker point is pt0
            ' + (15, 20), 25 long. A segment shorter than 25 gives a ratio above 1, so the arrow
            ' reaches past the segment's end.
            Dim lenRatio As Double = MARKER_LEN / pathFirstSegLen
            Dim delX As Single = CSng(dX * lenRatio)
            Dim delY As Single = CSng(dY * lenRatio)
            pt1 = New PointF(pt0.X + delX, pt0.Y + delY)
        End If

        ' Swapping puts the marker point first, so the pen's arrow cap lands on the path's start,
        ' at the first node. For a valve or pump there, the arrow points into it from the other
        ' end.
        Common.Util.UtilFuncs.Swap(pt0, pt1) 'for drawing, the order of operations is that the arrowhead is at the end of the given pair
        g.DrawLine(p, pt0, pt1)
    End Sub

    ' draws an arrow of predefined length in the direction oriented away from the second node
    Private Sub DrawSecondNodeOpArrow(g As Graphics, p As Pen)
        Dim path As GraphicsPath = Me.GetPath
        Dim pathVertexesCount As Integer = path.PointCount
        ' With fewer than two points there is no segment to take a direction from, so no arrow is
        ' drawn.
        If pathVertexesCount < 2 Then Return

        Dim pt0 As PointF = path.PathPoints(pathVertexesCount - 2)
        Dim pt1 As PointF = path.PathPoints(pathVertexesCount - 1)
        Dim dX As Single = pt1.X - pt0.X
        Dim dY As Single = pt1.Y - pt0.Y
        Dim pathLastSegLen As Double = Math.Sqrt(dX * dX + dY * dY)
        If pathLastSegLen = 0 Then Return

        'exclude case where link doesn't need to be changed
        If pathLastSegLen = MARKER_LEN Then
            'do nothing, pt0 is now the 'pointy' tail of the arrow
        Else 'need to create a new pt0 based on the actual shape of the path
            ' This mirrors the first-node case but measures back from the path's end. A last
            ' segment of dX = 60 and dY = 80 moves pt0 to pt1 - (15, 20). The arrow cap stays on
            ' pt1, at the second node.
            Dim lenRatio As Double = MARKER_LEN / pathLastSegLen
            Dim delX As Single = CSng(dX * lenRatio)
            Dim delY As Single = CSng(dY * lenRatio)
            pt0 = New PointF(pt1.X - delX, pt1.Y - delY)
        End If

        g.DrawLine(p, pt0, pt1)
    End Sub

    ''' <summary>
    ''' Tests if this link connects to a node that can dictate direction of power flow
    ''' </summary>
    ''' <remarks>
    ''' Linking a pipe to a directional node is presently not supported (drag and drop), but this property reserves the right to
    ''' use that functionality in the future
    ''' </remarks>
    Private ReadOnly Property ConnectsToDirectionalNode() As Boolean
        Get
            Return MDT.UtilFuncs.IsDirectionalNode(Pipe.FirstNode) OrElse MDT.UtilFuncs.IsDirectionalNode(Pipe.SecondNode)
        End Get
    End Property

    ''' <summary>
    ''' Reconnects the new link (this) to a recently re-joined old node (the node dropped upon while relinking is in effect)
    ''' </summary>
    ''' <param name="newNode"></param>
    ''' <remarks>
    ''' The old node should have been already disconnected from this link in the OnLinkRelabeled event handler
    ''' </remarks>
    Private Sub ReConnectToNode(ByVal newNode As MDTGoNode)
        'bundle the required transaction into a command
        DispatchConnect(newNode, RelinkingInfo.RemainingNode)
    End Sub

    Private Sub DispatchConnect(ByVal newNode As MDTGoNode, ByVal keptNode As MDTGoNode)
        Dim nodeType As Type = newNode.GetType()
        Dim linkType As Type = GetType(MDTGoLink)
        Dim undoPackType As Type = GetType(IUndoPack)
        ' The ExecuteConnect overload is looked up at run time from the new node's actual type.
        ' This lets a node-type-specific overload be chosen. When no match is found, nothing is
        ' connected and no error is raised.
        Dim method As MethodInfo = GetType(MDTGoNode).GetMethod("ExecuteConnect", New Type() {nodeType, linkType, undoPackType})

        ' The undo pack argument is Nothing, so this connect passes no undo pack.
        Dim args As Object() = New Object() {newNode, Me, Nothing}

        If method IsNot Nothing Then
            ' The method is invoked on the node that stays connected, with the new node as its
            ' argument.
            method.Invoke(keptNode, args)
        End If

    End Sub

    Public Sub New(ByVal forPipe As WaterPipe, ByVal nodeA As MDTGoNode, ByVal nodeB As MDTGoNode, ByVal onView As MDTGoView, ByVal [readOnly] As Boolean, _
                   Optional spec As WaterPipeSpec = Nothing, Optional stats As WaterPipeStatistics = Nothing, Optional forSol As SiteUpgradeConfiguration = Nothing)
        MyBase.New(nodeA, nodeB, onView, [readOnly])

        ' Make sure that the link appears Blue, thin (3 pixels wide), and with a solid line in the diagram
        PenColor = Color.Blue
        Me.Pen.Width = 3.0F
        Me.Pen.DashStyle = DashStyle.Solid

        ' The pipe is stored both here and as the Go UserObject, so either can be used to reach
        ' it.
        myPipe = forPipe
        Me.Specification = spec
        Me.Statistics = stats
        UserObject = forPipe
        CreateResultIndicators(forSol) ' the pipe needs to be given default success indicators because otherwise there can be no search results set for the pipe links

        ' Add this object as observer of WaterPipeDiagramLink for purposes of deferring ObservedChanged events
        Me.AddObserver(Me)
        ' The highlight is drawn 6 pixels wider than the link's pen width.
        HighlightPenWidth = Me.PenWidth + 6
    End Sub

#End Region 'Constructor(s)

End Class 'end class
