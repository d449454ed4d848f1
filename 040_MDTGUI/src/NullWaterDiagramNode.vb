' Diagram node for an empty slot in a water network. It wraps a WaterNetwork.BlankNode and keeps
' its position and background colour in step with that entity and its complex option through event
' handlers. It also hides the usual delete, disconnect and property features. Dragging an item
' over it runs a two-stage check: IsDropEnabled refuses when any attached link's entity belongs to
' a complex option, then every neighbour across the node's links is asked whether it would accept
' the same item, and any error from either stage turns the effect to None. Dropping a bus, switch
' or transformer hands the work to the inherited DoMGDropReplacement; a bus drop then also ties
' any pump on the new bus's lines to that bus, recording each change in the returned undo pack.
Imports Northwoods.Go
Imports C1.Win
Imports C1.C1Command
Imports C1.Util.Licensing
Imports C1.C1Excel
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports Common
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports MDT
Imports MDT.Entities

''' <summary>
''' Represents the water node portion of a 
''' <see cref="WaterNetwork.BlankNode"/> on a diagram.
''' </summary>
Public Class NullWaterDiagramNode : Inherits MDTWaterNode

#Region "Properties"

  ''' <summary>
  ''' Wrapped entity; assigning this WithEvents field in each constructor hooks its ChangedLocation
  ''' event, which keeps this node's Location in step with the entity.
  ''' </summary>
  Private WithEvents myBlnkNode As WaterNetwork.BlankNode
  ''' <summary>
  ''' Complex option of the wrapped blank node, set only by the constructor that takes an existing
  ''' BlankNode; while set, its colour changes are copied to BackColor.
  ''' </summary>
  Private WithEvents myCompOpt As IComplexOption
  ''' <summary>
  ''' Tooltip text given to the constructor; when non-empty it takes precedence over the blank
  ''' node's notes.
  ''' </summary>
  Private _toolTipTxt As String

  ''' <summary>
  ''' The EmptyNode resource name is returned only while the UseNullDiagramNodeImage user setting is
  ''' on.
  ''' </summary>
  Public Overrides Function GetImageString() As String
    If Not My.Settings.UseNullDiagramNodeImage Then Return String.Empty
    Return NameOf(My.Resources.EmptyNode)
  End Function

  ''' <summary>
  ''' Always True, marking this node as a placeholder rather than a real asset.
  ''' </summary>
  Public Overrides ReadOnly Property IsBlank As Boolean
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property BlankNode As WaterNetwork.BlankNode
    Get
      Return myBlnkNode
    End Get
  End Property

#End Region

  ''' <summary>
  ''' The point, site realization, unit system and HTML flag are all ignored; the text comes only
  ''' from the constructor's tooltip or, failing that, the blank node's Notes.
  ''' </summary>
  Public Overrides Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing,
                                           Optional unitSys As Common.Units.Managed.System = Nothing,
                                           Optional inHtml As Boolean = True) As String
    If Not String.IsNullOrEmpty(_toolTipTxt) Then Return _toolTipTxt
    Return BlankNode.Notes
  End Function
  ''' <summary>
  ''' Returns an entry with empty strings and no values, so the node exposes no properties to
  ''' display or edit.
  ''' </summary>
  Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
    Return New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
  End Function
  Public Overrides Sub OnMoveComplete(Optional ByVal undos As IUndoPack = Nothing)
    ' Read before the base class completes the move, so the default undo description names both
    ' the entity's previous point and the node's current Location; a pack supplied by the caller
    ' is used as given and gets no description from here.
    Dim oldPt As PointF = BlankNode.Location
    If undos Is Nothing Then
      undos = New UndoPack("Move empty node on the diagram from """ & _
                                      oldPt.ToString & """ to """ & Location.ToString & """.")
    End If
    MyBase.OnMoveComplete(undos)
  End Sub
  ''' <summary>
  ''' Adds nothing and reports a count of 0, so the context menu offers no delete entry for this
  ''' node.
  ''' </summary>
  Public Overrides Function LoadDeleteItemContextMenuEntries(into As GoContextMenu) As Integer
    Return 0
  End Function
  ''' <summary>
  ''' Likewise adds no disconnect entries.
  ''' </summary>
  Public Overrides Function LoadDisconnectableMenuEntries(into As GoContextMenu) As Integer
    Return 0
  End Function
  ''' <summary>
  ''' Left empty, so a delete request leaves the blank node in the network.
  ''' </summary>
  Public Overrides Sub DeleteEntity(undos As IUndoPack)
  End Sub

  ''' <summary>
  ''' The first MDTGoLink whose entity sits in a complex option refuses the drop, because the node
  ''' then marks a gap in that option. Links of other types are skipped, and a node with no links
  ''' allows everything.
  ''' </summary>
  Public Overrides ReadOnly Property IsDropEnabled As Pair(Of DragDropEffects, Log)
    Get
      For Each lnk In Me.Links
        Dim mgLnk = TryCast(lnk, MDTGoLink)
        If mgLnk IsNot Nothing Then
          If mgLnk.EntityIsInComplexOption Then Return UtilFuncs.MakeNonePair("This null node cannot be dropped on because it represents a gap in a complex design option.")
        End If
      Next
      Return MDTGoNode.AllowAllPair
    End Get
  End Property

  ''' <summary>
  ''' Builds a refusal pair with a fixed message; nothing in this class calls it.
  ''' </summary>
  Protected Shared Function GetRejectAllMethods() As Pair(Of DragDropEffects, Log)

    Return UtilFuncs.MakeNonePair("Nothing can be dropped onto a null diagram node.")

  End Function

  Private Function FindTerminalAsset(node As IGoNode, link As IGoLink) As IWaterEntity
    Dim pipeLnk = TryCast(link, WaterPipeDiagramLink)
    If pipeLnk Is Nothing Then Return Nothing
    Dim otherNode = TryCast(GoLink.GetOtherNode(link, node), MDTGoNode)
    If otherNode Is Nothing Then Return Nothing
    Dim otherEntity = TryCast(otherNode.GetEntity(), IWaterEntity)
    If otherEntity Is Nothing Then Return Nothing
    If IsTerminalAsset(otherEntity) Then Return otherEntity

    For Each nextLnk In otherNode.Links
      If nextLnk Is link Then Continue For
      Dim term As IWaterEntity = FindTerminalAsset(otherNode, nextLnk)
      If term IsNot Nothing Then Return term
    Next

    Return Nothing

  End Function

  Private Function IsTerminalAsset(Of T)(asset As T) As Boolean
    Return False
  End Function

  Private Function FindBus(n As IWaterEntity) As Bus

    Dim busN = TryCast(n, IBusEntity)
    If busN Is Nothing Then Return Nothing
    Return busN.Bus

  End Function

  ''' <summary>
  ''' Each public overload passes a lambda that calls the neighbour's own overload for the same item
  ''' type, so the null node accepts an item only when every linked neighbour would accept it as
  ''' well.
  ''' </summary>
  Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function

  Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
    Dim undos As UndoPack
    Dim newBus As IMicrogridEntity
    ' The factory lambda builds the bus for whatever microgrid it is handed, and Busses is the
    ' collection the replacement goes into. Item1 is the new entity and Item2 the undo pack, which
    ' DirectCast requires to be an UndoPack.
    With Me.DoMGDropReplacement(Of Bus)(onto, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Busses)
      newBus = .Item1
      undos = DirectCast(.Item2, UndoPack)
    End With
    'Connect any pumps to the new bus, as the name implies. The SNH has been updated
    'with the new bus, so this can be done with only loading the links on screen.
    Dim links As Common.Collections.IList(Of Line) = MDT.UtilFuncs.FindAllLines(TryCast(newBus, IMicrogridNode))
    For Each nextLink In links
      ' Either end may hold the bus and either end the pump. For a line whose FirstNode is a pump
      ' and SecondNode is the bus, the first TryCast gives Nothing, so If falls through and
      ' busLink is the bus while pumpLink comes from the first end. Lines lacking a bus or a pump
      ' are skipped, and when both ends are buses the first end is used.
      Dim busLink = If(TryCast(nextLink.FirstNode, Bus), TryCast(nextLink.SecondNode, Bus))
      If busLink Is Nothing Then Continue For
      Dim pumpLink = If(TryCast(nextLink.FirstNode, WaterPump), TryCast(nextLink.SecondNode, WaterPump))
      If pumpLink Is Nothing Then Continue For
      ' Both sides of the pump and bus relation are set, each recorded in the drop's undo pack
      ' alongside the replacement itself.
      pumpLink.Bus(undos) = busLink
      busLink.LoadSections.Add(pumpLink, undos)
    Next

    ' A bus drop creates no Line, so the middle element is Nothing.
    Return (newBus, Nothing, undos)
  End Function

  Public Overrides Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
    ' Same replacement path as a bus, but into the Switches collection, with no follow-up wiring
    ' and the tuple passed through uncast.
    With Me.DoMGDropReplacement(Of Switch)(onto, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Switches)
      Return (.Item1, Nothing, .Item2)
    End With
  End Function

  Public Overrides Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function

  Public Overrides Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As (IMicrogridEntity, Line, IUndoPack)
    ' Transformer counterpart, using the Transformers collection.
    With Me.DoMGDropReplacement(Of Transformer)(onto, Function(mg As Microgrid) droppable.MakeItem(mg), onto.Microgrid.Transformers)
      Return (.Item1, Nothing, .Item2)
    End With
  End Function

  Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function

  Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  ''' <summary>
  ''' A diesel tank is refused outright, without consulting IsDropEnabled or any neighbour.
  ''' </summary>
  Public Overrides Function IsDropEffectAllowed(droppable As DieselTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return UtilFuncs.MakeNonePair("A diesel tank cannot be dropped onto a null diagram node.")
  End Function

  Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As WaterPumpDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return Me.IsDropEffectAllowed(droppable, evt, Function(n, d, e) n.IsDropEffectAllowed(d, e))
  End Function
  ''' <summary>
  ''' A refusal from IsDropEnabled returns at once with its log. Otherwise the log is seeded from
  ''' that result and merged with every neighbour's log, and any error yields None, else Scroll,
  ''' Copy and Move together. Example: with two pipe links where one neighbour rejects the item, the
  ''' merged log holds that error and the effect is None.
  ''' </summary>
  Private Overloads Function IsDropEffectAllowed(Of DropRepT As DroppableDiagramItemRep)(droppable As DropRepT, evt As DragEventArgs,
                                                                            gadeFunc As Func(Of MDTGoNode, DropRepT, DragEventArgs,
                                                                                                 Pair(Of DragDropEffects, Log))) _
                                                                            As Pair(Of DragDropEffects, Log)
    Dim dropEnabled As Pair(Of DragDropEffects, Log) = Me.IsDropEnabled
    If dropEnabled.Second.HasErrors Then Return UtilFuncs.MakeNonePair(dropEnabled.Second)

    Dim gdeLog As New Log(dropEnabled)
    gdeLog.Merge(GetDropEffectErrors(Of DropRepT)(droppable, evt, gadeFunc))

    Return Common.Util.UtilFuncs.MakePair(Of DragDropEffects, Log)(If(gdeLog.HasErrors, DragDropEffects.None, DragDropEffects.Scroll Or DragDropEffects.Copy Or DragDropEffects.Move), gdeLog)
  End Function

  ''' <summary>
  ''' Only MDTGoLink links are consulted, with the node at the far end of each one asked through
  ''' getEffsFunc; all logs are merged, so every neighbour's errors are reported, not just the
  ''' first.
  ''' </summary>
  Private Function GetDropEffectErrors(Of DropRepT As DroppableDiagramItemRep)(droppable As DropRepT, evt As DragEventArgs,
                                                                             getEffsFunc As Func(Of MDTGoNode, DropRepT, DragEventArgs,
                                                                                                  Pair(Of DragDropEffects, Log))) _
                                                                             As Log

    Dim rtn As New Log

    For Each lnk In Me.Links
      Dim mgLnk = TryCast(lnk, MDTGoLink)
      If mgLnk IsNot Nothing Then
        Dim otherNode = TryCast(GoLink.GetOtherNode(lnk, Me), MDTGoNode)
        If mgLnk IsNot Nothing Then
          ' Each neighbour gets a fresh DragEventArgs with the same data, position and effects but
          ' key state 0, so setting Effect inside a neighbour's check leaves evt untouched.
          Dim de As New DragEventArgs(evt.Data, 0, evt.X, evt.Y, evt.AllowedEffect, evt.Effect)
          Dim keff As Pair(Of DragDropEffects, Log) = getEffsFunc(otherNode, droppable, de)
          rtn.Merge(keff.Second)
        End If
      End If
    Next

    Return rtn
  End Function

  ''' <summary>
  ''' Call this once a node has been replaced by dropping something on it.
  ''' </summary>
  ''' <param name="onto">The view we are operating on.</param>
  ''' <param name="toDrop">The new node that is being dropped onto this one.</param>
  ''' <param name="undos">The undos for this operation.</param>
  Private Sub ExecuteReplacement(onto As ucDiagram, toDrop As IMicrogridNode, undos As IUndoPack)
    For Each lnk In Me.Links
      Dim line As Line = MakeElectricalLink(onto, lnk, toDrop, undos)
      If ThisIsFirstNode(line) Then
        line.FirstNode(undos) = toDrop
      Else
        line.SecondNode(undos) = toDrop
      End If
      line.ResetToDefaultName(undos)
    Next
  End Sub
  Private Sub ExecuteReplacement(toDrop As IWaterNode, undos As IUndoPack)
    For Each lnk In Me.Links
      Dim wtrLnk = TryCast(lnk, WaterPipeDiagramLink)
      If wtrLnk IsNot Nothing Then
        If ThisIsFirstNode(wtrLnk) Then
          wtrLnk.Pipe.FirstNode(undos) = toDrop
        Else
          wtrLnk.Pipe.SecondNode(undos) = toDrop
        End If
      End If
    Next

  End Sub
  ''' <summary>
  ''' Makes a link for the given diagram link in the microgrid.
  ''' </summary>
  ''' <param name="onto">The view we are operating on.</param>
  ''' <param name="fromLnk">The link that needs a corresponding MGLink.</param>
  ''' <param name="dropNode">The node to use as one of the terminal nodes for the new link (Optional).</param>
  ''' <param name="undos">The <see cref="IUndoPack"/> for this operation.</param>
  Private Function MakeElectricalLink(onto As ucDiagram, fromLnk As IGoLink, dropNode As IMicrogridNode, undos As IUndoPack) As Line
    Dim elecLnk = TryCast(fromLnk, ElectricLineDiagramLink)
    If elecLnk IsNot Nothing Then Return elecLnk.Line
    Return Nothing
  End Function

  ''' <summary>
  ''' Answers whether or not this node represents the first node of the given link.
  ''' </summary>
  ''' <param name="ofLink">The line link to get the answer from.</param>
  ''' <returns>True iff the given line link is on its first node.</returns>
  Private Shared Function ThisIsFirstNode(ofLink As ElectricLineDiagramLink) As Boolean
    Return ThisIsFirstNode(ofLink.Line)
  End Function
  Private Shared Function ThisIsFirstNode(ofLine As Line) As Boolean
    If ofLine.HasFirstNode Then Return False
    Return ofLine.HasSecondNode
  End Function
  Private Shared Function ThisIsFirstNode(ofLink As WaterPipeDiagramLink) As Boolean
    Dim line As WaterPipe = ofLink.Pipe
    If line.HasFirstNode Then Return False
    Return line.HasSecondNode
  End Function

  ''' <summary>
  ''' Sequential compound pack whose description names the type and ID of the item being dropped.
  ''' </summary>
  Protected Function MakeReplaceWithOtherUndoPack(fromNode As IStringIdentified) As UndoPack
    Return New UndoPack("Drop new " & Common.Entities.UtilFuncs.GetTypeAndIDString(fromNode) & " onto null node", ICompoundUndoable.BehaviorType.Sequential)
  End Function

  Private Sub myBlnkNode_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) _
      Handles myBlnkNode.ChangedLocation
    ' Returns early when the node already sits at the new point, so Location is not reassigned
    ' needlessly.
    If args.NewValue = Location Then Return
    Location = args.NewValue
  End Sub
  Private Sub myCompOpt_ChangedColor(sender As IComplexOption,
                                           args As ModifiedValueWithUndoEventArgs(Of Color)) _
      Handles myCompOpt.ChangedColor
    ' Background follows the complex option's colour as it changes.
    Me.BackColor = args.NewValue
  End Sub

  Public Sub New(forMG As WaterNetwork, onView As MDTGoView, Optional ByVal toolTip As String = "", Optional ByVal [readOnly] As Boolean = False)
    MyBase.New(New WaterNetwork.BlankNode(forMG), onView, [readOnly])
    ' The new blank node was created inline in the MyBase.New call, so it is only reachable
    ' through GetEntity and is fetched back and cast here.
    myBlnkNode = DirectCast(Me.GetEntity(), WaterNetwork.BlankNode)

    Me.Initialize()
    ' Label is locked so the placeholder's text cannot be edited on the diagram.
    Label.Editable = False
    _toolTipTxt = toolTip
  End Sub
  Public Sub New(forMG As WaterNetwork, onView As MDTGoView, loc As PointF, Optional ByVal toolTip As String = "", Optional ByVal [readOnly] As Boolean = False)
    ' Same as the constructor above, except the new blank node starts at loc.
    MyBase.New(New WaterNetwork.BlankNode(forMG, loc), onView, [readOnly])
    myBlnkNode = DirectCast(Me.GetEntity(), WaterNetwork.BlankNode)

    Me.Initialize()
    Label.Editable = False
    _toolTipTxt = toolTip
  End Sub
  Public Sub New(blnkNode As WaterNetwork.BlankNode, onView As MDTGoView, Optional ByVal toolTip As String = "", Optional ByVal [readOnly] As Boolean = False)
    MyBase.New(blnkNode, onView, [readOnly])
    ' Wraps an existing blank node; only this overload hooks the complex option and colours the
    ' node.
    myBlnkNode = blnkNode

    Me.Initialize()
    Label.Editable = False
    _toolTipTxt = toolTip

    myCompOpt = blnkNode.ComplexOption
    ' With no complex option the back colour is Color.Empty.
    Me.BackColor = If(myCompOpt Is Nothing, Color.Empty, myCompOpt.Color)
  End Sub

End Class
