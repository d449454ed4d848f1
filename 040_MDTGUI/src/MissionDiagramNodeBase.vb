' Provides the shared behaviour for iconic nodes on the mission diagram. Each node has a fixed,
' immovable icon with top and bottom ports and an editable label wired back to the node, with an
' error badge and a column of result indicators painted over the icon. Subclasses are built by the
' constructor and must then call Initialize, which sizes the icon, adds ports, observes the label
' and lets the subclass create its indicators. Drag and drop is handled by one IsDropEffectAllowed
' and one ExecuteDrop overload per drop representation type; the defaults here refuse the drop and
' create nothing, so a subclass opts in per type. Tree edits go through shared helpers that use
' the undo-aware calls when an undo pack is given.
Imports System.Resources
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' A node in the Go Diagram oriented around MDT Connectivity Diagram Nodes
''' </summary>
''' 
Public MustInherit Class MissionDiagramNodeBase
  Inherits GoIconicNode
  ''' <summary>
  ''' The standard size for the GoNodeIcons
  ''' </summary>
  ''' 
  Public Shared ReadOnly ICON_SIZE As New SizeF(40, 40)
  Private Shared ReadOnly NULL_LOC As New PointF(-1, -1)
  ''' <summary>
  ''' Shared empty log returned by the default drop checks and by every successful check here, so
  ''' callers all receive this one instance rather than a new Log each time.
  ''' </summary>
  Protected Shared ReadOnly EMPTY_LOG As Log = New Log

  ''' <summary>
  ''' Side of the square zone the ports are laid out in; with the 40-pixel icon the zone and the
  ''' icon coincide, which makes the offset corrections in AddAllPorts zero.
  ''' </summary>
  Private Const PORT_SIDE As Integer = 40
  ''' <summary>
  ''' Port ids, stored in each port's UserFlags by AddPort and matched by GetPort.
  ''' </summary>
  Public Const TopPort As Integer = 0
  Public Const BottomRightPort As Integer = 1
  Public Const BottomPort As Integer = 2
  Public Const BottomLeftPort As Integer = 3

  ''' <summary>
  ''' Width of a result indicator column in pixels; ComputeNextIndicatorLocation places the first
  ''' indicator this far in from the icon's right edge.
  ''' </summary>
  Public Const DEF_INDICATOR_SIDE As Integer = 12

  ''' <summary>
  ''' View supplied at construction; FindDiagram starts its search for the owning diagram from this
  ''' view's parent control.
  ''' </summary>
  Private myView As GoView

  ''' <summary>
  ''' Problems found for this node; when it holds a Warning or worse, Paint draws its icon image
  ''' over the node.
  ''' </summary>
  Public Property ErrorLog() As Log

  ''' <summary>
  ''' Hit test for the 16 by 16 error badge drawn at the icon's top-left corner, taking a point in
  ''' document coordinates. The box is half-open: with the icon at (100, 50), the point (115.5, 50)
  ''' is on the badge but (116, 50) is not.
  ''' </summary>
  Default Public ReadOnly Property IsOnErrorIcon(ByVal dgPt As PointF) As Boolean
    Get
      Dim myLoc As PointF = Icon.Location
      Dim dx As Single = dgPt.X - myLoc.X
      Dim dy As Single = dgPt.Y - myLoc.Y
      Return (dx >= 0 AndAlso dx < 16 AndAlso dy >= 0 AndAlso dy < 16)
    End Get
  End Property

  ''' <summary>
  ''' Image key passed to the base Initialize; overrides are read during Initialize, so any field
  ''' they depend on must be set before it runs.
  ''' </summary>
  Public Overridable Function GetImageString() As String
    Return "EmptyNode"
  End Function

  Public Overridable Function GetLabelText() As String
    Return ""
  End Function

  ''' <summary>
  ''' Tooltip of the result indicator under the point, using the owning diagram's SiteRealization
  ''' when the diagram can be found and Nothing otherwise; empty when no indicator lies under the
  ''' point.
  ''' </summary>
  Public Overridable Function GetTooltipText(ByVal dgPt As PointF, Optional ByVal inHtml As Boolean = True) As String
    Return ResultIndicatorTooltipText(dgPt, FindDiagram()?.SiteRealization, inHtml)
  End Function

  ''' <summary>
  ''' Creates the port through CreatePort, so it adds nothing and returns Nothing while the node is
  ''' still initializing. The port observes this node, accepts maxLinks links, is tagged with id for
  ''' GetPort, and is centred at iconoffset from the selection object's position, with links
  ''' attaching at the linkspot side in both directions.
  ''' </summary>
  Public Function AddPort(ByVal id As Integer, ByVal iconoffset As SizeF, ByVal linkspot As Integer,
                          Optional ByVal maxLinks As Integer = 1) As GoPort
    Dim port As GoPort = CreatePort()
    If port IsNot Nothing Then
      ' CreatePort overrides must return an MDTGoNodePort, or this cast throws.
      Dim defNodePort As MDTGoNodePort = DirectCast(port, MDTGoNodePort)
      defNodePort.AddObserver(Me)
      defNodePort.DrawSelf = True
      defNodePort.MaxLinks = maxLinks
      port.UserFlags = id
      Dim pl As PointF = SelectionObject.Position
      port.Center = New PointF(pl.X + iconoffset.Width, pl.Y + iconoffset.Height)
      port.FromSpot = linkspot
      port.ToSpot = linkspot
      Add(port)
    End If
    Return port
  End Function

  ''' <summary>
  ''' Returns the first port whose UserFlags equals id, or Nothing when none matches or the match is
  ''' not an MDTGoNodePort.
  ''' </summary>
  Public ReadOnly Property [GetPort](ByVal id As Integer) As MDTGoNodePort
    Get
      For Each p As IGoPort In Ports
        If p.UserFlags = id Then Return TryCast(p, MDTGoNodePort)
      Next
      Return Nothing
    End Get
  End Property

  Public MustOverride ReadOnly Property TreeNode As ITreeNode(Of Object)

  ''' <summary>
  ''' Tests the usability of this node.  Any usability problems will be returned in the resultant Common.Log.
  ''' </summary>
  ''' 
  Public Overridable Function TestUsability() As Log
    ' Default reports no problems, returning a new empty log on each call.
    Return New Log
  End Function

  ''' <summary>
  ''' Removes this node's tree node from its parent through the shared DeleteEntity, recording undo
  ''' steps when undos is given.
  ''' </summary>
  Public Overridable Sub DeleteEntity(ByVal undos As IUndoPack)
    DeleteEntity(TreeNode, undos)
  End Sub

  ''' <summary>
  ''' Returns Nothing when no view was supplied or no ancestor control is a ucMissionDiagram.
  ''' </summary>
  Public Function FindDiagram() As ucMissionDiagram
    Return FindDiagram(myView?.Parent)
  End Function

  ''' <summary>
  ''' Walks up the Parent chain starting with over itself and returns the first ucMissionDiagram
  ''' found.
  ''' </summary>
  Public Function FindDiagram(ByVal over As Control) As ucMissionDiagram
    If over Is Nothing Then
      Return Nothing
    Else
      Dim diag As ucMissionDiagram = TryCast(over, ucMissionDiagram)
      If diag IsNot Nothing Then
        Return diag
      Else
        Return FindDiagram(over.Parent)
      End If
    End If
  End Function

  ''' <summary>
  ''' Default drop checks, one per drop representation type, refuse the drop with
  ''' DragDropEffects.None and the shared empty log; subclasses override the types they accept.
  ''' </summary>
  Public Overridable Function IsDropEffectAllowed(ByVal droppable As AndNodeDropRep, ByVal evt As DragEventArgs,
                                                  ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return Common.Util.UtilFuncs.MakePair(DragDropEffects.None, EMPTY_LOG)
  End Function

  Public Overridable Function IsDropEffectAllowed(ByVal droppable As OrNodeDropRep, ByVal evt As DragEventArgs,
                                                  ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return Common.Util.UtilFuncs.MakePair(DragDropEffects.None, EMPTY_LOG)
  End Function

  Public Overridable Function IsDropEffectAllowed(ByVal droppable As NotNodeDropRep, ByVal evt As DragEventArgs,
                                                  ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return Common.Util.UtilFuncs.MakePair(DragDropEffects.None, EMPTY_LOG)
  End Function

  Public Overridable Function IsDropEffectAllowed(ByVal droppable As MofNNodeDropRep, ByVal evt As DragEventArgs,
                                                  ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return Common.Util.UtilFuncs.MakePair(DragDropEffects.None, EMPTY_LOG)
  End Function

  Public Overridable Function IsDropEffectAllowed(ByVal droppable As MissionFunctionNodeDropRep, ByVal evt As DragEventArgs,
                                                  ByVal multiple As Boolean) As Pair(Of DragDropEffects, Log)
    Return Common.Util.UtilFuncs.MakePair(DragDropEffects.None, EMPTY_LOG)
  End Function

  Public Overridable Function IsDropEffectAllowed(ByVal droppable As LoadSectionNodeDropRep,
                                                  ByVal evt As DragEventArgs, ByVal multiple As Boolean) _
    As Pair(Of DragDropEffects, Log)
    Return Common.Util.UtilFuncs.MakePair(DragDropEffects.None, EMPTY_LOG)
  End Function

  Public Overridable Function IsDropEffectAllowed(ByVal droppable As WaterLoadNodeDropRep,
                                                  ByVal evt As DragEventArgs, ByVal multiple As Boolean) _
    As Pair(Of DragDropEffects, Log)
    Return Common.Util.UtilFuncs.MakePair(DragDropEffects.None, EMPTY_LOG)
  End Function

  ''' <summary>
  ''' Default drop actions create nothing and return Nothing; an override returns the tree node it
  ''' added.
  ''' </summary>
  Public Overridable Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As AndNodeDropRep,
                                          ByVal evt As DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) _
    As ITreeNode(Of Object)
    Return Nothing
  End Function

  Public Overridable Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As OrNodeDropRep,
                                          ByVal evt As DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) _
    As ITreeNode(Of Object)
    Return Nothing
  End Function

  Public Overridable Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As NotNodeDropRep,
                                          ByVal evt As DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) _
    As ITreeNode(Of Object)
    Return Nothing
  End Function

  Public Overridable Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As MofNNodeDropRep,
                                          ByVal evt As DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) _
    As ITreeNode(Of Object)
    Return Nothing
  End Function

  Public Overridable Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As MissionFunctionNodeDropRep,
                                          ByVal evt As DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) _
    As ITreeNode(Of Object)
    Return Nothing
  End Function

  Public Overridable Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As LoadSectionNodeDropRep,
                                          ByVal evt As DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) _
    As ITreeNode(Of Object)
    Return Nothing
  End Function

  Public Overridable Function ExecuteDrop(ByVal onto As ucMissionDiagram, ByVal droppable As WaterLoadNodeDropRep,
                                          ByVal evt As DragEventArgs, Optional ByVal undos As IUndoPack = Nothing) _
    As ITreeNode(Of Object)
    Return Nothing
  End Function


  ''' <summary>
  ''' Draws over the base node: first the error badge at the icon's top-left when
  ''' HasVisibleErrorIndicator holds, then every result indicator, each given the icon's top-left as
  ''' a whole-pixel origin that its own location is offset from.
  ''' </summary>
  Public Overrides Sub Paint(g As Graphics, view As GoView)
    MyBase.Paint(g, view)

    ' foreground : the image
    Dim origin As PointF
    Dim iconLoc As Point
    If HasVisibleErrorIndicator Then
      origin = Icon.Location
      Dim bitmp As Bitmap = ErrorLog.IconImage(16, 16)
      g.DrawImage(bitmp, origin.X, origin.Y)
    End If

    ' foreground, after the outline, which is drawn in a different pen thickness, depending on usability.
    origin = Icon.Location
    iconLoc = New Point(origin.X, origin.Y)
    For Each indctr As DiagramIndicator In _dgIndicators
      indctr.Paint(g, iconLoc)
    Next
  End Sub

  ''' <summary>
  ''' True only for a non-empty ErrorLog whose most serious entry is at least a Warning; a Nothing
  ''' or empty log shows no badge.
  ''' </summary>
  Public ReadOnly Property HasVisibleErrorIndicator() As Boolean
    Get
      If ErrorLog Is Nothing Then
        Return False
      ElseIf ErrorLog.IsEmpty Then
        Return False
      Else
        Return (ErrorLog.MostSeriousEntryCategory >= LogCategories.Warning)
      End If
    End Get
  End Property

  ''' <summary>
  ''' Called once at the end of Initialize; overrides add indicators with AddIndicator, placing each
  ''' at ComputeNextIndicatorLocation.
  ''' </summary>
  Public Overridable Sub CreateResultIndicators()
    ' Do Nothing by default
  End Sub

  ''' <summary>
  ''' Translates the document point into icon-relative coordinates, rounded to whole pixels, and
  ''' asks each indicator whether it contains that point.
  ''' </summary>
  Public ReadOnly Property IsOnResultIndicator(ByVal dgPt As PointF) As Boolean
    Get
      Dim myLoc As PointF = Icon.Location
      Dim onPt As New Point(dgPt.X - myLoc.X, dgPt.Y - myLoc.Y)
      For Each indctr As DiagramIndicator In _dgIndicators
        If indctr.ContainsPoint(onPt) Then Return True
      Next
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Indicators in creation order; the order fixes their stacking in ComputeNextIndicatorLocation
  ''' and, where they overlap, which one the hit tests find first. Capacity 6 is only an initial
  ''' size.
  ''' </summary>
  Private ReadOnly _dgIndicators As New Common.Collections.List(Of DiagramIndicator)(6)

  ''' <summary>
  ''' Invalidates the views so the new indicator is painted without waiting for another change.
  ''' </summary>
  Protected Sub AddIndicator(ByVal indicator As DiagramIndicator)
    _dgIndicators.Add(indicator)
    InvalidateViews()
  End Sub

  ''' <summary>
  ''' onPt is in document coordinates; it is shifted by the icon's location before testing, and the
  ''' first indicator containing it is returned, or Nothing.
  ''' </summary>
  Protected Function FindResultIndicator(ByVal onPt As Point) As DiagramIndicator
    Dim myLoc As PointF = Icon.Location
    Dim checkPt As New Point(onPt.X - myLoc.X, onPt.Y - myLoc.Y)
    For Each indctr As DiagramIndicator In _dgIndicators
      If indctr.ContainsPoint(checkPt) Then Return indctr
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Lays indicators out in two columns from the icon's top edge. The first goes at the top-right,
  ''' x = icon width - 12 (28 for a 40-wide icon); each later one sits directly below the previous
  ''' one, until the fourth, which restarts at (0, 0) and then stacks downward in the same way. Call
  ''' it before adding the new indicator, since it reads the current count.
  ''' </summary>
  Protected Function ComputeNextIndicatorLocation() As Point
    Dim width As Single = Icon.Width
    Dim x As Integer
    Dim y As Integer
    If _dgIndicators.Count = 0 Then
      x = width - DEF_INDICATOR_SIDE
      y = 0
    ElseIf _dgIndicators.Count = 3 Then
      x = 0
      y = 0
    Else
      Dim lastIndic As DiagramIndicator = _dgIndicators.Last
      x = lastIndic.Location.X
      y = lastIndic.Location.Y + lastIndic.Size.Height
    End If
    Return New Point(x, y)
  End Function

  ''' <summary>
  ''' Detaches contNode from its parent, using the undo-aware RemoveChild when the parent supports
  ''' it; a node with no parent is left as is. contNode itself must not be Nothing, since its
  ''' ParentNode is read directly.
  ''' </summary>
  Protected Shared Sub DeleteEntity(ByVal contNode As ITreeNode(Of Object), Optional ByVal undos As IUndoPack = Nothing)
    Dim parNode As ITreeNode(Of Object) = contNode.ParentNode
    If parNode IsNot Nothing Then
      Dim own As ITreeNodeWithUndo(Of Object) = TryCast(parNode, ITreeNodeWithUndo(Of Object))
      If own Is Nothing Then
        parNode.RemoveChild(contNode)
      Else
        own.RemoveChild(contNode, undos)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Forwards edits of the label's text to OnLabelChanged only once the node is in a document, so
  ''' text set while the node is being built is not pushed back to the entity. Every notification
  ''' still reaches the base class.
  ''' </summary>
  Protected Overrides Sub OnObservedChanged(ByVal observed As GoObject, ByVal subhint As Integer, ByVal oldI As Integer,
                                            ByVal oldVal As Object, ByVal oldRect As RectangleF, ByVal newI As Integer,
                                            ByVal newVal As Object, ByVal newRect As RectangleF)
    If observed Is Label AndAlso subhint = GoText.ChangedText AndAlso IsInDocument Then
      OnLabelChanged(newVal.ToString)
    End If
    MyBase.OnObservedChanged(observed, subhint, oldI, oldVal, oldRect, newI, newVal, newRect)
  End Sub

  Protected Overridable Sub OnLabelChanged(ByVal txt As String)
    ' Default is to do nothing, override to update entity's name with new label
  End Sub

  ''' <summary>
  ''' Order matters: the base Initialize builds the icon and label from GetImageString and
  ''' GetLabelText. The icon is then sized before the ports are placed from the selection object's
  ''' position, and the label is observed so its edits reach OnObservedChanged. Indicators come last
  ''' because their placement reads the icon width.
  ''' </summary>
  Protected Overridable Overloads Sub Initialize()
    Initialize(Nothing, Me.GetImageString, GetLabelText)
    Icon.Size = ICON_SIZE
    AddAllPorts()
    Label.AddObserver(Me)
    CreateResultIndicators()
  End Sub

  ''' <summary>
  ''' Adds newNode under prntNode, recording undo steps only when undos is given, and returns
  ''' newNode itself rather than anything AddChild returns.
  ''' </summary>
  Protected Shared Function AddNewChildNode(ByVal prntNode As ITreeNodeWithUndo(Of Object), ByVal newNode As ITreeNode(Of Object),
                                            ByVal undos As IUndoPack) As ITreeNode(Of Object)
    If undos Is Nothing Then
      prntNode.AddChild(newNode)
    Else
      prntNode.AddChild(newNode, undos)
    End If
    Return newNode
  End Function

  Protected Overrides Function CreatePort() As GoPort
    ' Don't create any ports here, just limit the places that can be attached to.
    ' We will add ports on initialization
    If Not Initializing Then Return New MDTGoNodePort(False)
    Return Nothing
  End Function

  ''' <summary>
  ''' Replaces the default label with one bound to forEnt, placing the label's top middle at the
  ''' icon's centre. The label is editable only when the node is not read-only and wraps at twice
  ''' the icon width (80). It is observed so its edits reach OnLabelChanged, and it cannot be
  ''' dragged apart from the node.
  ''' </summary>
  Protected Sub AddLabel(ByVal forEnt As IEntity)
    Label = New MDTGoNode.MyLabel(forEnt)
    With Label
      .SetSpotLocation(GoObject.MiddleTop, Icon, GoObject.Middle)
      .Editable = Not IsReadOnly
      .Multiline = True
      .Wrapping = True
      .WrappingWidth = 2 * ICON_SIZE.Width
      .Alignment = GoObject.Middle
      .AddObserver(Me)
    End With
    DraggableLabel = False
  End Sub

  ''' <summary>
  ''' Allows a load section only on nodes the shared helper classes as mission-function-level
  ''' operators; otherwise refuses with a message for the user.
  ''' </summary>
  Protected Shared Function CheckIsMissionFunctionNodeForLoadSection(ByVal n As ITreeNode(Of Object)) As Pair(Of DragDropEffects, Log)
    If Not MDT.UtilFuncs.IsMissionFunctionLevelOperatorNode(n) Then
      Return UtilFuncs.MakeNonePair(
        "Load Sections can only be dropped onto Mission Function top nodes or other operator nodes that lead directly back to a Mission Function.")
    Else
      Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End If
  End Function

  ''' <summary>
  ''' Same pattern one level up: only mission-level operator nodes accept a mission function.
  ''' </summary>
  Protected Shared Function CheckIsMissionNodeForMissionFunction(ByVal n As ITreeNode(Of Object)) As Pair(Of DragDropEffects, Log)
    If Not MDT.UtilFuncs.IsMissionLevelOperatorNode(n) Then
      Return UtilFuncs.MakeNonePair(
        "Mission Functions can only be dropped onto Mission top nodes or other operator nodes that lead directly back to a Mission.")
    Else
      Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
    End If
  End Function

  ''' <summary>
  ''' Refuses the drop when any entry enumerated from inNode already holds obj as its value; the
  ''' comparison is by reference, so an equal but distinct object is not caught.
  ''' </summary>
  Protected Function CheckForDuplicates(Of ItemT As {Class, IEntity})(ByVal inNode As ITreeNode(Of Object), ByVal obj As ItemT) As Pair(Of DragDropEffects, Log)
    For Each val As ITreeNode(Of Object) In inNode
      If val.Value Is obj Then
        Return UtilFuncs.MakeNonePair(
          $"Cannot drop {obj.GetTypeAndIDString} here because it is already contained in this node.")
      End If
    Next
    Return UtilFuncs.MakeAllowAllPair(EMPTY_LOG)
  End Function

  ''' <summary>
  ''' Adds the top and bottom ports. With PORT_SIDE and the icon both 40, halfPZ is 20 and both
  ''' corrections are 0, so the top port is centred at (20, 0) and the bottom one at (20, 40) from
  ''' the selection object's position.
  ''' </summary>
  Protected Overridable Sub AddAllPorts()
    Dim portZone As Integer = PORT_SIDE
    Dim halfPZ As Integer = portZone / 2
    Dim halfWidth As Single = (portZone - ICON_SIZE.Width) / 2
    Dim halfHeight As Single = (portZone - ICON_SIZE.Height) / 2
    AddPort(TopPort, New SizeF(halfPZ - halfWidth, -halfHeight), GoObject.MiddleTop)
    AddPort(BottomPort, New SizeF(halfPZ - halfWidth, portZone - halfHeight), GoObject.MiddleBottom)
  End Sub


  ''' <summary>
  ''' The point is rounded with CInt before the indicator search.
  ''' </summary>
  Private ReadOnly Property ResultIndicatorTooltipText(ByVal dgPt As PointF, Optional ByVal realSite As SiteRealization = Nothing,
                                               Optional ByVal inHtml As Boolean = True) As String
    Get
      Dim onPt As New Point(CInt(dgPt.X), CInt(dgPt.Y))
      Dim myIndic As DiagramIndicator = FindResultIndicator(onPt)
      If myIndic IsNot Nothing Then
        Return myIndic.GetTooltipText(realSite, Nothing, inHtml)
      Else
        Return String.Empty
      End If
    End Get
  End Property

  ''' <summary>
  ''' Fixes the node in place. Initialize is not called here, so each subclass sets its own fields
  ''' first and then calls it.
  ''' </summary>
  Public Sub New(ByVal onView As GoView)
    Me.Movable = False
    Me.Resizable = False
    Me.Reshapable = False
    Me.ResizesRealtime = False
    myView = onView
  End Sub

End Class
