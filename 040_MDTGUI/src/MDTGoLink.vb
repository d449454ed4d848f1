' Provides the shared behaviour of diagram links drawn on an MDTGoView. This covers construction
' between two MDTGoNode ports, highlighting, error and indicator icons painted at the midpoint of
' the link's path, right-click menus, the edit dialog opened on double-click, and answers to
' drag-and-drop. Derived classes supply the entity, its type name, its editor and its deletion
' through MustOverride members. Most other members are Overridable hooks that by default add
' nothing, return Nothing or reject the drop. GetContextMenu calls the Load...ContextMenuEntries
' methods in a fixed order, and LoadMergeLinesContextMenuEntries stores a route that the merge
' handler later consumes. Relinking state is held both here and on the owning view, so the two
' must be set and cleared together.
Imports C1.Win.Calendar
Imports Common
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Collections
Imports Common.Entities
Imports Common.Databinding
Imports Microgrid
Imports Common.Units
Imports Northwoods.Go
Imports Northwoods.Go.Layout
Imports Northwoods.Go.Auto
Imports DRANONO
Imports DRANONO.Entities
Imports Common.Units.Managed
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Util.UtilFuncs
Imports System.Windows.Forms

''' <summary>
''' Base class for any link, both microgrid and water links.
''' </summary>
''' <remarks>
''' This defines common behaviors for all link types which get changed only in
''' minor ways and will not be impacted by changes to a new domain.
''' Link types for <see cref="MDTSolution">MDT</see> will not all need link implementations
''' (especially for future domains unknown at the moment) whereas nodes always  will
''' have at least one implementation.  Thus, this "common" node code appears here instead
''' of as a node base class (i.e. MDTGoNode).
''' Everything else that needs to be shared with a similar implementation in a new domain
''' goes in <see cref="MDTGoObject"/>, say if a shape change is the only difference between
''' how the link is rendered in GUI.
''' </remarks>
Public MustInherit Class MDTGoLink : Inherits GoLink
	Implements IHighlightable, IDisposable, IHasEntity, IHasLocation

	''' <summary>
	''' Side of one grid cell, in diagram units, used by PositionAllIndicators. Each indicator is
	''' placed at a multiple of this from the top-left corner of the indicator box, whatever the
	''' indicator's own size.
	''' </summary>
	Public Const DEF_INDICATOR_SIDE As Integer = 12
	''' <summary>
	''' Shared and writable, not ReadOnly. The constructor copies this value and DEFAULT_ORTHO into
	''' each new link, so changing them affects only links built afterwards.
	''' </summary>
	Public Shared DEFAULT_STYLE As GoStrokeStyle = GoStrokeStyle.RoundedLine
	Public Shared DEFAULT_ORTHO As Boolean = True

	''' <summary>
	''' Type name used in user-facing text: the AorAn phrases, the drop rejection messages and
	''' GetRejectAllMethods.
	''' </summary>
	Public MustOverride ReadOnly Property EntityType As String

	Public MustOverride Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry

	''' <summary>
	''' Records its changes into undos when one is given. The parameterless overload and the menu
	''' handler both pass Nothing.
	''' </summary>
	Public MustOverride Sub DeleteEntity(undos As Common.Undoing.IUndoPack)

	''' <summary>
	''' May return Nothing. The members of this class check the result, directly or through TryCast,
	''' before using the entity.
	''' </summary>
	Public MustOverride Function GetEntity() As IEntity Implements IHasEntity.GetEntity

	''' <summary>
	''' Stores the view and the read-only flag, joins the two nodes, and applies the fixed look
	''' shared by all links.
	''' </summary>
	Public Sub New(nodeA As MDTGoNode, nodeB As MDTGoNode, onView As MDTGoView, [readOnly] As Boolean)
		MDTView = onView
		IsReadOnly = [readOnly]
		' The link starts at port 6 of nodeA and ends at port 2 of nodeB, so swapping the
		' arguments reverses the link's From and To ends.
		FromPort = nodeA.GetPort(6)
		ToPort = nodeB.GetPort(2)
		Orthogonal = DEFAULT_ORTHO
		Curviness = 3
		Style = DEFAULT_STYLE
		PenColor = Color.Black 'Links will always be black.
		PenWidth = 1
		BrushColor = Color.Black
		' The highlight stroke is 4 wider than the pen, so with PenWidth 1 it is 5 wide.
		HighlightPenWidth = PenWidth + 4
	End Sub

	''' <summary>
	''' Called by OnDoubleClick, which shows the form modally and disposes it afterwards. Returning
	''' Nothing leaves the double-click unhandled.
	''' </summary>
	Protected MustOverride Function ExtractEditor(sfUtils As SubformUtilities) As Form

	''' <summary>
	''' The base implementation has no editor. OnDoubleClick uses ExtractEditor, not this method.
	''' </summary>
	Public Overridable Function GetEditor(sfUtils As SubformUtilities) As Form
		Return Nothing
	End Function

	''' <summary>
	''' Shared by all links. OnDoubleClick checks WillShow before building the read-only message, so
	''' the text is only built when it will be displayed.
	''' </summary>
	Protected Shared ReadOnly MMEditFailed As LogMessageManager = _
	  New LogMessageManager(GraphicalMessageManager.Style.OK, _
	   New Size(500, 125), Nothing, , , , True, False, "Cannot Edit Link")

	Public Property IsReadOnly() As Boolean

	''' <summary>
	''' Set by OnInitialDelinking and cleared by ShutDownRelinkingOperation. Both also write the
	''' same value to MDTView.RelinkingInfo.
	''' </summary>
	Protected Property RelinkingInfo() As RelinkInfo = Nothing

	''' <summary>
	''' Snapshot of a relink in progress: the node kept, the node detached and the link involved,
	''' plus an undo pack that collects the relink's changes.
	''' </summary>
	Public Class RelinkInfo

		Public Property RemainingNode As MDTGoNode
		Public Property DisconnectedNode As MDTGoNode
		Public Property Link As MDTGoLink
		''' <summary>
		''' Created once per RelinkInfo and read-only, so each relink starts with its own empty
		''' sequential pack.
		''' </summary>
		Public ReadOnly Property UndoPack As IUndoPack = New Common.Undoing.UndoPack(ICompoundUndoable.BehaviorType.Sequential)

		Public ReadOnly Property RemainingEntity As IEntity
			Get
				' Both entity accessors return Nothing when the matching node has not been set.
				Return If(RemainingNode Is Nothing, Nothing, RemainingNode.GetEntity)
			End Get
		End Property

		Public ReadOnly Property DisconnectedEntity As IEntity
			Get
				Return If(DisconnectedNode Is Nothing, Nothing, DisconnectedNode.GetEntity)
			End Get
		End Property

	End Class

	Protected Overridable Sub OnInitialDelinking(remNode As MDTGoNode, link As MDTGoLink)
		' The detached node is taken as FromNode when that is set, otherwise ToNode. It becomes
		' Nothing if that end is not an MDTGoNode. remNode is not compared against it.
		Dim detNode = TryCast(If(link.FromNode, link.ToNode), MDTGoNode)
		RelinkingInfo = MakeRelinkInfo(remNode, detNode, link)
		' The view receives the same instance, so the view and the link see one shared relink
		' state.
		MDTView.RelinkingInfo = RelinkingInfo
	End Sub

	''' <summary>
	''' Overridable factory, so a derived link can return a subclass of RelinkInfo carrying extra
	''' data.
	''' </summary>
	Protected Overridable Function MakeRelinkInfo(remNode As MDTGoNode, detNode As MDTGoNode, link As MDTGoLink) As RelinkInfo
		Return New RelinkInfo With {.RemainingNode = remNode, .DisconnectedNode = detNode, .Link = link}
	End Function

	''' <summary>
	''' Set by the constructor. The menu builders, layout handlers and merge code use it without a
	''' Nothing check, so it must be set before they run.
	''' </summary>
	Public Property MDTView() As MDTGoView
		Get
			Return m_MDTView
		End Get
		Set(ByVal value As MDTGoView)
			m_MDTView = value
		End Set
	End Property
	Private m_MDTView As MDTGoView

	''' <summary>
	''' Indicator statuses including data availability, task items and results.
	''' </summary>
	Public ReadOnly Property DiagramIndicators As IReadOnlyList(Of DiagramIndicator)
		Get
			' Returns the internal list itself, typed read-only. Changes made through AddIndicator
			' and RemoveIndicator show through to any caller holding it.
			Return _dgIndicators
		End Get
	End Property

	''' <summary>
	''' False when there is no entity or when the entity is not an IGridComponent.
	''' </summary>
	Public Overridable ReadOnly Property EntityIsInComplexOption As Boolean
		Get
			Dim ent = TryCast(GetEntity(), IGridComponent)
			Return ent IsNot Nothing AndAlso ent.IsInComplexOption
		End Get
	End Property

	Public Overridable ReadOnly Property EntityComplexOption As IComplexOption
		Get
			Dim ent = TryCast(GetEntity(), IGridComponent)
			Return If(ent Is Nothing, Nothing, ent.ComplexOption)
		End Get
	End Property

	''' <summary>
	''' Defaults to False. This value decides the article chosen by AorAn and AorAnEntityType.
	''' </summary>
	Public Overridable ReadOnly Property EntityTypeIsAcronym As Boolean
		Get
			Return False
		End Get
	End Property

#Region "Highlight"

	''' <summary>
	''' Maps straight onto GoLink's highlight pen color; no separate copy is kept.
	''' </summary>
	Public Property HighlightColor As Color Implements IHighlightable.HighlightColor
		Get
			Return MyBase.HighlightPenColor
		End Get
		Set(ByVal value As Color)
			MyBase.HighlightPenColor = value
		End Set
	End Property
	''' <summary>
	''' Maps onto GoLink.Highlight, so setting this repaints the link using the highlight pen.
	''' </summary>
	Public Property IsHighlighted As Boolean Implements IHighlightable.IsHighlighted
		Get
			Return Highlight
		End Get
		Set(ByVal value As Boolean)
			Highlight = value
		End Set
	End Property

#End Region

#Region "Indicators"
	''' <summary>
	''' Kept separately from _dgIndicators so EntityChangedNotes can update this indicator's tasks
	''' or remove it.
	''' </summary>
	Private _taskIndicator As TasksIndicator = Nothing
	''' <summary>
	''' Initial capacity only; the list grows if more indicators are added.
	''' </summary>
	Private ReadOnly _dgIndicators As New List(Of DiagramIndicator)(6)

	''' <summary>
	''' Convenience overload that deletes without recording undo information.
	''' </summary>
	Public Overridable Sub DeleteEntity()
		DeleteEntity(Nothing)
	End Sub

	''' <summary>
	''' The base does nothing; derived links can add result indicators for the given configuration.
	''' </summary>
	Public Overridable Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
	End Sub
	Public Overridable Sub CreateInputIndicators()
		' The ?. operator makes tasks Nothing when there is no entity. IsNullOrEmpty covers both
		' Nothing and an empty result, so no indicator is added in either case. Point.Empty is
		' only a starting location, because PositionAllIndicators moves the indicator on every
		' paint.
		Dim tasks = GetEntity()?.CheckNotesForToDos(, True)
		If Not Common.Logging.UtilFuncs.IsNullOrEmpty(tasks) Then
			_taskIndicator = New TasksIndicator(tasks, Point.Empty)
			AddIndicator(_taskIndicator)
		End If
	End Sub

	''' <summary>
	''' Set from outside this class. Paint shows its icon instead of the other indicators when
	''' HasVisibleErrorIndicator is True.
	''' </summary>
	Public Property ErrorLog As Log
	Public ReadOnly Property HasVisibleErrorIndicator() As Boolean
		Get
			If Common.Logging.UtilFuncs.IsNullOrEmpty(ErrorLog) Then
				Return False
			End If
			' Only Warning and more serious categories make the icon visible. A log holding only
			' lesser entries, or no log at all, lets the indicator list be painted instead.
			Return ErrorLog.MostSeriousEntryCategory >= LogCategories.Warning
		End Get
	End Property

#End Region

	''' <summary>
	''' Lets the link be picked within 9 units of its stroke, which is much wider than the 1-unit
	''' pen.
	''' </summary>
	Public Overrides ReadOnly Property PickMargin As Single
		Get
			Return 9
		End Get
	End Property

#Region "Context Menu"
	''' <summary>
	''' Adds the entry to make a complex option from the selection.
	''' </summary>
	Public Overridable Function LoadMakeComplexOptionContextMenuEntries(into As GoContextMenu) As Integer
		' A read-only link offers no entries that would change the model.
		If IsReadOnly Then
			Return 0
		End If
		' The cast throws if the menu belongs to a view that is not an MDTGoView.
		Dim parentView = CType(into.View, MDTGoView)
		If parentView.Selection.Count < 2 Then
			Return 0
		End If
		'Any complex option items in selection?
		If parentView.SelectionContainsComplexElements Then
			Return 0
		End If

		' Adds a divider only when the menu already has items and does not already end in one. The
		' returned count includes only the real entry, not the divider.
		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		into.MenuItems.Add(New MenuItem("Make Complex Option", AddressOf MakeComplexOption))
		Return 1
	End Function

	Public Overridable Function LoadUnmakeComplexOptionContextMenuEntries(into As GoContextMenu) As Integer
		If IsReadOnly Then
			Return 0
		End If
		' The entry appears only when the entity is a grid component that already belongs to a
		' complex option.
		Dim asset = TryCast(GetEntity(), IGridComponent)
		If asset Is Nothing Then
			Return 0
		End If
		If Not asset.IsInComplexOption Then
			Return 0
		End If
		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		Dim menuItem As New MenuItem("Unmake Complex Option", AddressOf UnmakeComplexOption)
		into.MenuItems.Add(menuItem)
		Return 1
	End Function

	Public Overridable Function LoadParameterStudyContextMenuEntries(into As GoContextMenu) As Integer
		If IsReadOnly Then
			Return 0
		End If
		Dim ent = GetEntity()
		Dim gmc = TryCast(ent, IGridComponent)
		If gmc Is Nothing Then
			Return 0
		End If

		' A component outside any complex option gets one direct item. A component inside one gets
		' a submenu with one item for the entity type and one for the whole option. Both items
		' share a single handler, which can tell them apart through the sender MenuItem.
		Dim asDO = Not gmc.IsInComplexOption
		Dim menuItem As MenuItem = Nothing

		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		If asDO Then
			menuItem = New MenuItem("Perform Parameter Study", AddressOf PerformParameterStudy)
		Else
			menuItem = New MenuItem("Perform Parameter Study")
			' The submenu text is the entity's TypeName with each word capitalised.
			menuItem.MenuItems.Add(New MenuItem(EachWordUpper(ent.TypeName), AddressOf PerformParameterStudy))
			menuItem.MenuItems.Add(New MenuItem("Complex Design Option", AddressOf PerformParameterStudy))
		End If
		into.MenuItems.Add(menuItem)
		Return 1
	End Function

	Public Overridable Function LoadAlignmentContextMenuEntries(into As GoContextMenu) As Integer
		Return 0
	End Function

	''' <summary>
	''' The route to look at in order to merge all selected lines if possible when
	''' generating the context menu.
	''' </summary>
	Private _lineMergeRoute As MDT.UtilFuncs.Route = Nothing
	''' <summary>
	''' Offers merging only when the selected lines form one unbranched chain. It collects the
	''' distinct selected lines and every node they touch. It gives up if the selection holds
	''' anything other than lines, text, node diagram nodes or empty buses, or if any two of these
	''' nodes are joined by more than one path. It then traces the chain end to end and requires the
	''' route to contain exactly the selected nodes and lines. The route is kept for
	''' MergeAllSelectedLines.
	''' </summary>
	Public Overridable Function LoadMergeLinesContextMenuEntries(into As GoContextMenu) As Integer
		' Cleared first, so a route from an earlier menu is never left behind when this call
		' returns early.
		_lineMergeRoute = Nothing
		If IsReadOnly Then
			Return 0
		End If
		Dim sel = MDTView.Selection
		If sel.Count < 2 Then
			Return 0
		End If
		' A UIDHashSet is used so that two diagram links showing the same Line are counted once.
		Dim lines = New UIDHashSet(Of Line)(24)
		For Each selObj In MDTView.Selection
			Dim goLnk = TryCast(selObj, ElectricLineDiagramLink)
			If goLnk IsNot Nothing Then
				lines.Add(goLnk.Line)
			End If
		Next
		' At least two distinct Line entities are needed; two selected links of one Line do not
		' qualify.
		If lines.Count < 2 Then
			Return 0
		End If
		'Get all connection nodes of lines and items selected, ensuring
		'that everything selected can be represented as a node.
		Dim connNodes As New UIDHashSet(Of IMicrogridNode)(24)
		' This pass rejects the whole selection on the first object that cannot be represented as
		' a node. Lines and text are skipped because they are handled separately or carry no
		' topology.
		For Each gg In sel
			Dim ll = TryCast(gg, ElectricLineDiagramLink)
			If ll IsNot Nothing Then
				Continue For
			End If
			Dim t = TryCast(gg, Northwoods.Go.GoText)
			If t IsNot Nothing Then
				Continue For
			End If
			Dim dn = TryCast(gg, NodeDiagramNode)
			If dn IsNot Nothing Then
				connNodes.Add(dn.Node)
				Continue For
			End If
			Dim bn = TryCast(gg, BusDiagramNode)
			If bn Is Nothing Then
				Return 0
			End If
			' Only an empty bus can be absorbed by the merge; a bus with attached items cancels
			' it.
			If Not bn.Bus.IsEmpty Then
				Return 0
			End If
			connNodes.Add(bn.Bus)
		Next
		'Add nodes represented by the lines in the selection.
		For Each lnk In lines
			' Line endpoints go into the same set, so shared nodes collapse. For example, lines
			' A-B and B-C give the nodes {A, B, C}.
			connNodes.Add(lnk.FirstNode)
			connNodes.Add(lnk.SecondNode)
		Next

		'Get the local paths relevant to these lines and nodes.
		Dim mg = MDTView.FindMicrogrid
		' The graph and every path over the whole microgrid are rebuilt each time the menu opens,
		' so the check always reflects the current topology.
		Dim g = mg.BuildGraph
		Dim paths = mg.BuildAllPaths(g, False)
		Dim nodes = New List(Of IMicrogridNode)(connNodes)
		For i = 0 To nodes.Count - 1
			Dim node1 = nodes(i)
			For j = i + 1 To nodes.Count - 1
				Dim node2 = nodes(j)
				Dim bs = FindPaths(node1, node2, paths, Nothing)
				' More than one path between any pair means the nodes are joined by alternative
				' routes, so there is no single chain to merge.
				If bs.Count > 1 Then
					Return 0
				End If
			Next
		Next
		'Pick two nodes each of which connects with only one line in the selection,
		'then perform a trace from one of them to the other.  This will
		'trace all connected lines in the selection, we can then check to see
		'if this route is connected to all lines and nodes in the selection.
		Dim startNode As IMicrogridNode = Nothing, endNode As IMicrogridNode = Nothing
		' connNodes cannot be empty here, because at least two lines contributed their endpoints.
		Dim firstNode = nodes.First
		Dim firstGNode = g(firstNode)
		' A first node with exactly one edge is already an end of the chain, so it becomes the
		' start.
		If firstGNode.AllEdges.Count = 1 Then
			startNode = firstGNode.MGNode
		End If
		' Each edge is traced outward through the selected nodes and lines. If the first node is
		' an end, its single trace gives endNode. If it sits mid-chain, the first trace gives
		' startNode and the second gives endNode, and the loop stops there.
		For Each edge In firstGNode.AllEdges
			Dim nextGNode = TraceFrom(firstGNode, edge, g, connNodes, lines, Nothing)
			If startNode Is Nothing Then
				startNode = nextGNode.MGNode
			ElseIf endNode Is Nothing Then
				endNode = nextGNode.MGNode
				Exit For
			End If
		Next
		'Now check the result of the trace.
		_lineMergeRoute = TraceBetweenNodes(startNode, endNode, g)
		' The route must contain every selected node and line exactly once. For example, lines
		' A-B, B-C and C-D with nodes A to D need 4 + 3 = 7 route items.
		If _lineMergeRoute Is Nothing OrElse _lineMergeRoute.Items.Count <> (connNodes.Count + lines.Count) Then
			Return 0
		End If

		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		Dim menuItem As New MenuItem("Merge Lines, Remove Nodes", AddressOf MergeAllSelectedLines)
		into.MenuItems.Add(menuItem)
		Return 1
	End Function

	''' <summary>
	''' There is no read-only check, because zooming does not change the model.
	''' </summary>
	Public Overridable Function LoadScrollContextMenuEntries(into As GoContextMenu) As Integer
		If MDTView.Selection.Count < 2 Then
			Return 0
		End If
		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		Dim menuItem As New MenuItem("Zoom Selection", AddressOf ScrollSelectionIntoView)
		into.MenuItems.Add(menuItem)
		Return 1
	End Function

	''' <summary>
	''' Always offered, even on read-only links, because highlighting is display-only.
	''' </summary>
	Public Overridable Function LoadHightlightMenuEntries(into As GoContextMenu) As Integer
		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		Dim menuItem As New MenuItem("Toggle Highlight", AddressOf ToggleLinkHighlight)
		into.MenuItems.Add(menuItem)
		Return 1
	End Function

	Public Overridable Function LoadDefaultLineMenuEntries(into As GoContextMenu) As Integer
		Return 0
	End Function

	Public Overridable Function LoadDeleteItemContextMenuEntries(into As GoContextMenu) As Integer
		If IsReadOnly Then
			Return 0
		End If
		Dim ent = GetEntity()
		Dim gmc = TryCast(ent, IGridComponent)
		If gmc Is Nothing Then
			Return 0
		End If

		Dim asDO = Not gmc.IsInComplexOption
		Dim menuItem As MenuItem = Nothing

		' Deletes either the entity itself or, when it belongs to a complex option, that whole
		' option.
		If asDO Then
			menuItem = New MenuItem("Delete " & EachWordUpper(ent.TypeName), AddressOf DeleteEntity)
		Else
			menuItem = New MenuItem("Delete Complex Option", AddressOf DeleteComplexOption)
		End If
		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		into.MenuItems.Add(menuItem)
		Return 1
	End Function

	''' <summary>
	''' Context menu item to show a properties editor for data contained in <see cref="Link"/>.
	''' </summary>
	''' <returns>Always <c>1</c>, one menu entry was added.</returns>
	Public Overridable Function LoadDisplayPropertiesContextMenuEntries(into As GoContextMenu) As Integer
		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		Dim menuItem As New MenuItem("Properties", AddressOf DisplayProperties)
		into.MenuItems.Add(menuItem)
		Return 1
	End Function

	''' <summary>
	''' The call order sets the menu layout, and NeedSeparator inside each loader puts dividers only
	''' between groups. Building the menu here is also what refreshes the stored merge route before
	''' its handler can run.
	''' </summary>
	Public Overrides Function GetContextMenu(view As GoView) As GoContextMenu
		Dim cm As New GoContextMenu(view)
		LoadParameterStudyContextMenuEntries(cm)
		LoadDeleteItemContextMenuEntries(cm)
		LoadUnmakeComplexOptionContextMenuEntries(cm)
		LoadMakeComplexOptionContextMenuEntries(cm)
		LoadAlignmentContextMenuEntries(cm)
		LoadScrollContextMenuEntries(cm)
		LoadMergeLinesContextMenuEntries(cm)
		LoadDefaultLineMenuEntries(cm)
		LoadHightlightMenuEntries(cm)
		LoadLayoutContextMenuEntries(cm)
		LoadDisplayPropertiesContextMenuEntries(cm)
		Return cm
	End Function

#End Region

	''' <summary>
	''' Requires an editable link and at least two selected objects. Each item calls a private
	''' event-shaped handler, which forwards to the matching Overridable parameterless method.
	''' </summary>
	Public Overridable Function LoadLayoutContextMenuEntries(into As GoContextMenu) As Integer
		If IsReadOnly Then
			Return 0
		End If
		If MDTView.Selection.Count < 2 Then
			Return 0
		End If
		If NeedSeparator(into) Then
			into.MenuItems.Add("-")
		End If
		Dim layout As New MenuItem("Layout Selection")
		into.MenuItems.Add(layout)
		layout.MenuItems.Add(New MenuItem("Tree", AddressOf LayoutSelectionTree))
		layout.MenuItems.Add(New MenuItem("Force Directed", AddressOf LayoutSelectionForceDirected))
		layout.MenuItems.Add(New MenuItem("Layered Digraph", AddressOf LayoutSelectionLayeredDigraph))
		Return 1
	End Function

	''' <summary>
	''' The left mouse button was double-clicked here.
	''' The selected object brings up a dialog so the user can edit the selected object.
	''' </summary>
	''' <param name="evt">the current input event</param>
	''' <param name="view">the GoView in which the mouse event occurred</param>
	''' <returns>true if the event was handled, false to go up the containment chain</returns>
	Public Overrides Function OnDoubleClick(ByVal evt As Northwoods.Go.GoInputEventArgs, ByVal view As GoView) As Boolean
		' On a read-only link the double-click is consumed by returning True, so nothing else
		' handles it, and a message is shown if the manager allows.
		If IsReadOnly Then
			If MMEditFailed.WillShow Then
				Dim msg = MakeErrorLog(ReadOnlyString)
				MMEditFailed.Show(msg)
			End If
			Return True
		End If

		Dim subformUtils = GetParentSubformUtilites(view)
		' The Using block disposes the editor after the modal dialog closes. A Nothing editor
		' returns False, so the event goes up the containment chain.
		Using editForm As Form = ExtractEditor(subformUtils)
			If editForm Is Nothing Then
				Return False
			End If

			' The size is fixed before positioning because SetEditorPosition clamps the form on
			' screen using its width and height.
			editForm.AutoSize = False
			editForm.Size = New System.Drawing.Size(650, 350)

			SetEditorPosition(editForm)
			' Positioning is applied again when the form loads, and the handler is detached once
			' the dialog has closed.
			AddHandler editForm.Load, AddressOf editForm_Load
			editForm.ShowDialog()
			RemoveHandler editForm.Load, AddressOf editForm_Load
		End Using
		Return True
	End Function

#Region "dragging"

	''' <summary>
	''' Every base overload rejects its droppable kind with a message naming both types. The
	''' overload is chosen by the static type of droppable, and derived links can override the ones
	''' they accept.
	''' </summary>
	Public Overridable Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function
	Public Overridable Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function
	Public Overridable Function IsDropEffectAllowed(droppable As DieselTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As WaterJunctionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As WaterValveDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As WaterPumpDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function

	Public Overridable Function IsDropEffectAllowed(droppable As WaterTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(droppable)
	End Function
	''' <summary>
	''' The base creates nothing for any droppable kind and returns Nothing.
	''' </summary>
	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As BatteryDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As BusDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As SwitchDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As TransformerDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As DieselGeneratorDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As WindGeneratorDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function
	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As HydroGeneratorDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As SolarGeneratorDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function


	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As LoadSectionDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As NodeDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As DieselTankDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As InverterDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As UPSDropRep, evt As DragEventArgs) As IMicrogridEntity
		Return Nothing
	End Function

	''' <summary>
	''' The water kinds return IWaterEntity instead of IMicrogridEntity.
	''' </summary>
	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As WaterTankDropRep, evt As DragEventArgs) As IWaterEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As WaterValveDropRep, evt As DragEventArgs) As IWaterEntity
		Return Nothing
	End Function
	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As WaterPumpDropRep, evt As DragEventArgs) As IWaterEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As WaterJunctionDropRep, evt As DragEventArgs) As IWaterEntity
		Return Nothing
	End Function

	Public Overridable Function ExecuteDrop(onto As ucDiagram, droppable As WaterReservoirDropRep, evt As DragEventArgs) As IWaterEntity
		Return Nothing
	End Function

	Public Overridable Function TestUsability(Optional errLog As Log = Nothing) As Log
		Dim ent = GetEntity()
		' With no entity, the given log is passed through ValidateLog and no checks are run.
		' Otherwise the entity verifies itself into the same log.
		Return If(ent Is Nothing, Common.Logging.UtilFuncs.ValidateLog(errLog), ent.VerifyUsability(errLog))
	End Function

#End Region

	''' <summary>
	''' The base link is drawn first, so icons sit on top of it. The error icon and the indicators
	''' are never drawn together, and the error icon takes precedence.
	''' </summary>
	Public Overrides Sub Paint(ByVal g As Graphics, ByVal view As GoView)
		MyBase.Paint(g, view)
		If HasVisibleErrorIndicator Then
			Dim pt = GetIconPoint()
			' Offsetting by 8 centres the 16 by 16 icon on the path midpoint. For example, a
			' midpoint of (100, 50) gives an icon box of (92, 42, 16, 16), which IsOnErrorIcon
			' later tests against.
			Dim x = pt.X - 8
			Dim y = pt.Y - 8
			Dim bm = ErrorLog.IconImage(16, 16)
			g.DrawImage(bm, x, y)
			'Make Rectangle
			_errIconBox = New Rectangle(CInt(x), CInt(y), 16, 16)
		ElseIf _dgIndicators.Count > 0 Then
			' Positions are recomputed on every paint because the path midpoint moves whenever the
			' nodes move.
			PositionAllIndicators()
			For Each indicator In _dgIndicators
				indicator.Paint(g, System.Drawing.Point.Empty)
			Next
		End If
	End Sub

	''' <summary>
	''' Declared Default, so link(pt) evaluates this. Until an error icon has been painted the box
	''' is empty, and the result is False.
	''' </summary>
	Default Public ReadOnly Property IsOnErrorIcon(ByVal dgPt As PointF) As Boolean
		Get
			Return _errIconBox.Contains(CInt(dgPt.X), CInt(dgPt.Y))
		End Get
	End Property

	Public ReadOnly Property IsOnReliabilityIndicator(ByVal dgPt As PointF) As Boolean
		Get
			Return _relIconBox.Contains(CInt(dgPt.X), CInt(dgPt.Y))
		End Get
	End Property
	Private _relIconBox, _errIconBox As Rectangle

#Region "Data Binding"
	''' <summary>
	''' An editable link returns the shared EMPTY_LOG instance to every caller, so that object must
	''' not be written to. A read-only link returns a new error log.
	''' </summary>
	Public Overridable ReadOnly Property IsDropEnabled() As Log
		Get
			If Not IsReadOnly Then
				Return EMPTY_LOG
			End If
			Return MakeErrorLog(ReadOnlyString)
		End Get
	End Property
	Public ReadOnly Property AorAn As String
		Get
			' Picks "a" or "an" for EntityType, taking EntityTypeIsAcronym into account.
			Return Common.Util.UtilFuncs.AorAn(EntityType, EntityTypeIsAcronym)
		End Get
	End Property

	Public ReadOnly Property AorAnEntityType As String
		Get
			Return MakeAorAnPhrase(EntityType, EntityTypeIsAcronym)
		End Get
	End Property
	''' <summary>
	''' Display text for this link
	''' </summary>
	Public Overridable Function GetLabelText() As String
		' The label is the entity's StringID, or an empty string when there is no entity.
		Dim ent = GetEntity()
		Return If(ent Is Nothing, String.Empty, ent.StringID)
	End Function

	Public Overridable Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional unitSys As Units.Managed.System = Nothing, Optional inHtml As Boolean = True) As String
		' CInt rounds to the nearest integer, so (10.6, 3.2) becomes (11, 3) before the hit test.
		Dim pt = New Point(CInt(dgPt.X), CInt(dgPt.Y))
		Dim indicator = FindResultIndicator(pt)
		' An indicator under the point supplies its own tooltip; otherwise the link's default text
		' is used.
		If indicator IsNot Nothing Then
			Return indicator.GetTooltipText(realSite, unitSys, inHtml)
		End If
		Return GetDefaultTooltipText(unitSys, inHtml)
	End Function

	''' <summary>
	''' Adds nothing for an empty display set. A single spec is filled directly into the heading
	''' entry. Several specs each get a sub-entry named by their StringID. dispSpecs is enumerated
	''' several times, so a lazily built sequence is evaluated again each time.
	''' </summary>
	Protected Shared Sub AddSpecProps(Of SpecT As Specification)(allSpecs As IEnumerable(Of SpecT),
															  dispSpecs As IEnumerable(Of SpecT),
															  pe As PropertyEntry,
															  getPropFunc As Action(Of SpecT, PropertyEntry))
		If dispSpecs.Count = 0 Then
			Return
		End If
		Dim specsEntry = pe.AddSubProperty(GetSpecsLabel(Of SpecT, SpecT)(allSpecs, dispSpecs), Nothing, "Specification Information", "", Nothing, Nothing, Nothing)
		If dispSpecs.Count = 1 Then
			getPropFunc(dispSpecs.First, specsEntry)
			Return
		End If
		If dispSpecs.Count > 1 Then
			For Each spec In dispSpecs
				Dim specEntry = specsEntry.AddSubProperty(spec.StringID, Nothing, "", "", Nothing, Nothing, Nothing)
				getPropFunc(spec, specEntry)
			Next
		End If
	End Sub

	''' <summary>
	''' Chooses the heading from the two counts. All 1 and shown 1 gives Specification "X". All 3
	''' and shown 1 gives Chosen Specification "X". Shown 3 gives Specifications (3). Either count 0
	''' gives an empty string.
	''' </summary>
	Protected Shared Function GetSpecsLabel(Of SpecT, T As Entity)(allSpecs As IEnumerable(Of SpecT), dispSpecs As IEnumerable(Of T)) As String
		If allSpecs.Count = 0 OrElse dispSpecs.Count = 0 Then
			Return String.Empty
		ElseIf allSpecs.Count = 1 AndAlso dispSpecs.Count = 1 Then
			Return "Specification """ & dispSpecs.First.StringID & """"
		ElseIf dispSpecs.Count = 1 Then
			Return "Chosen Specification """ & dispSpecs.First.StringID & """"
		Else
			Return "Specifications (" & dispSpecs.Count & ")"
		End If
	End Function

#End Region

#Region "Helpers"

	Protected ReadOnly Property ReadOnlyString As String
		Get
			' Names the entity's type and ID when there is one, otherwise falls back to a generic
			' wording.
			If GetEntity() Is Nothing Then
				Return "The selected link is read only."
			Else
				Return "The link for " + GetEntity.GetTypeAndIDString() + " is read only."
			End If
		End Get
	End Property
	Protected ReadOnly Property NoEditComplexAssetString As String
		Get
			If GetEntity() Is Nothing Then
				Return "The selected link is part of a complex option and cannot be edited in this fashion."
			Else : Return "The link for " + GetEntity.GetTypeAndIDString() + " is part of a complex option and cannot be edited in this fashion."
			End If
		End Get
	End Property


#End Region

	''' <summary>
	''' Indicators are checked in list order, so where two overlap the first one added wins.
	''' </summary>
	Protected Function FindResultIndicator(onPt As Point) As DiagramIndicator
		For Each resultIndicator In _dgIndicators
			If resultIndicator.ContainsPoint(onPt) Then
				Return resultIndicator
			End If
		Next
		Return Nothing
	End Function

	Protected Function DropEnabledOnlyTest(allowedEffect As DragDropEffects) As Pair(Of DragDropEffects, Log)
		Dim log As Log = IsDropEnabled
		' The requested effect is allowed only when IsDropEnabled returns an empty log, that is,
		' when the link is not read-only. Otherwise the effect is None and the log explains why.
		Return MakePair(If(log.IsEmpty, allowedEffect, DragDropEffects.None), log)
	End Function

	Protected Function GetRejectAllMethods() As Pair(Of DragDropEffects, Log)
		Return GetRejectAllMethods(EntityType)
	End Function

	Protected Shared Function GetRejectAllMethods(entType As String) As Pair(Of DragDropEffects, Log)
		' Passes False for the acronym flag, so the article comes from the spelling of entType
		' alone.
		Return MakeNonePair("Nothing can be dropped onto " + MakeAorAnPhrase(entType, False) + ".")
	End Function

	Protected Shared Function GetRejectUnconnectableTypes(asset1 As DroppableDiagramItemRep,
														  asset2 As MDTGoLink) As Pair(Of DragDropEffects, Log)
		Return GetRejectUnconnectableTypes(asset1.EntityType, asset2.EntityType, asset1.EntityTypeIsAcronym, asset2.EntityTypeIsAcronym)
	End Function

	Protected Shared Function GetRejectUnconnectableTypes(assetType1 As String, assetType2 As String, Optional type1IsAcronym As Boolean = False, Optional type2IsAcronym As Boolean = False) As Pair(Of DragDropEffects, Log)
		' Produces text such as "A <type1> cannot be connected to a <type2>.", with the first
		' letter capitalised.
		Return MakeNonePair(FirstCharUpper(MakeAorAnPhrase(assetType1, type1IsAcronym)) + " cannot be connected to " +
							MakeAorAnPhrase(assetType2, type2IsAcronym) + ".")
	End Function

	''' <summary>
	''' One shared instance returned by IsDropEnabled and GetAllowedDropLog; nothing here ever adds
	''' entries to it.
	''' </summary>
	Protected Shared ReadOnly EMPTY_LOG As New Log

	Protected Shared Function GetAllowedDropLog(effect As DragDropEffects, Optional l As Log = Nothing) As Pair(Of DragDropEffects, Log)
		' A missing log is replaced by the shared empty log, so callers never receive Nothing.
		If l Is Nothing Then
			l = EMPTY_LOG
		End If
		Return MakePair(effect, l)
	End Function

	Protected Shared Function MakeNoDropOnOptionLine(mgNode As Common.Entities.Entity) As Log
		Return MakeErrorLog(FirstCharUpper(mgNode.GetTypeAndIDString) & " is not enabled for dropping because it is part of a design option.")
	End Function

	Protected Function MakeDropOnOtherUndoPack(fromNode As IStringIdentified, toNode As IStringIdentified) As UndoPack
		' A sequential pack whose description names both items by type and ID.
		Return New UndoPack("Drop new " + Common.Entities.UtilFuncs.GetTypeAndIDString(fromNode) + " onto " + Common.Entities.UtilFuncs.GetTypeAndIDString(toNode), ICompoundUndoable.BehaviorType.Sequential)
	End Function

	''' <summary>
	''' Lays the indicators out in a grid centred on the path midpoint, with rows of at most four.
	''' Five indicators get 3 per row and 2 rows, a 36 by 24 box. Around (100, 50) that gives x0 =
	''' 82 and y0 = 38, so the cells fall at (82,38), (94,38), (106,38), (82,50) and (94,50). Paint
	''' calls this only when the list is non-empty; with no indicators the row count would come from
	''' 0/0.
	''' </summary>
	Protected Sub PositionAllIndicators()
		Dim width = 0, height = 0
		For Each indictor In _dgIndicators
			width += indictor.Size.Width
			height += indictor.Size.Height
		Next
		Dim center = GetIconPoint()

		'Organize the indicators into a box with a max of four per row
		Dim maxPerRow = 0
		If _dgIndicators.Count <= 2 Then
			maxPerRow = _dgIndicators.Count
		ElseIf _dgIndicators.Count <= 4 Then
			maxPerRow = 2
		ElseIf _dgIndicators.Count <= 6 Then
			maxPerRow = 3
		Else
			maxPerRow = 4
		End If
		Dim numRows = CInt(Math.Ceiling(_dgIndicators.Count / maxPerRow))

		Dim x0 = CInt(center.X - (DEF_INDICATOR_SIDE * maxPerRow) / 2) 'Left-most edge of the box of indicators
		Dim y0 = CInt(center.Y - (DEF_INDICATOR_SIDE * numRows) / 2) 'Top-most edge of the box of indicators
		Dim r = 0, c = 0
		For Each ind In _dgIndicators
			ind.Location = New Point(x0 + c * DEF_INDICATOR_SIDE, y0 + r * DEF_INDICATOR_SIDE)
			c += 1
			If c >= maxPerRow Then
				c = 0
				r += 1
			End If
		Next
	End Sub

	Protected Sub AddIndicator(indicator As DiagramIndicator)
		_dgIndicators.Add(indicator)
		' Invalidating the views makes the new indicator appear on the next repaint.
		MyBase.InvalidateViews()
	End Sub

	Protected Sub RemoveIndicator(indicator As DiagramIndicator)
		_dgIndicators.Remove(indicator)
		MyBase.InvalidateViews()
	End Sub

	Protected Overridable Sub ShutDownRelinkingOperation()
		RelinkingInfo = Nothing
		' Clears both copies so the view and the link stay in agreement.
		MDTView.RelinkingInfo = Nothing
	End Sub

	Protected Overridable Function GetParameterStudySelectionControl(goView As GoView, sfUtils As SubformUtilities, type As MDTGoNode.PARAM_STUDY_TYPE) As Form
		Return Nothing
	End Function

	Protected Overridable Function GetDesignOptionForEntity() As IComplexOption
		Dim gmc = TryCast(GetEntity(), IGridComponent)
		Return If(gmc Is Nothing, Nothing, gmc.ComplexOption)
	End Function

	''' <summary>
	''' Keeps the task indicator in step with the entity's notes. No to-dos removes it. To-dos with
	''' no indicator yet create it through CreateInputIndicators, which queries GetEntity again.
	''' Otherwise the existing indicator's tasks are replaced in place.
	''' </summary>
	Protected Sub EntityChangedNotes(ent As IEntity)
		Dim tasks = ent.CheckEntityNotesForToDos(, True)
		If tasks.IsEmpty Then
			If _taskIndicator IsNot Nothing Then
				RemoveIndicator(_taskIndicator)
			End If
			_taskIndicator = Nothing
		Else
			If _taskIndicator Is Nothing Then
				CreateInputIndicators()
			Else
				_taskIndicator.Tasks = tasks
			End If
		End If
	End Sub

	Private Shared Function EndsInSeparator(cmi As ContextMenu) As Boolean
		If cmi.MenuItems.Count < 1 Then
			Return False
		End If
		' A divider is recognised only by its "-" text, which is how every divider in this class
		' is added.
		Return cmi.MenuItems(cmi.MenuItems.Count - 1).Text = "-"
	End Function

	Protected Shared Function NeedSeparator(cmi As ContextMenu) As Boolean
		' An empty menu returns False, [Delete] returns True, and [Delete, -] returns False.
		Return cmi.MenuItems.Count > 0 AndAlso Not EndsInSeparator(cmi)
	End Function

	Protected Shared ReadOnly Property WillComputePowerflow As Boolean
		Get
			' Read from the shared Driver settings on every access, so changes to the setting take
			' effect immediately.
			Return Driver.INSTANCE.PRMSettings.WillComputePowerflow
		End Get
	End Property

	Protected Overridable Function GetDefaultTooltipText(Optional unitSys As Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
		Dim ent = GetEntity()
		Dim r = If(ent Is Nothing, String.Empty, ent.StringID)
		If inHTML Then
			' With HTML on, a StringID such as L1 becomes "<html><b>L1</b></html>".
			r = "<html><b>" + r + "</b></html>"
		End If
		Return r
	End Function

#Region "ContextMenuHandlers"
	''' <summary>
	''' Acts on the view's whole selection, not only on this link.
	''' </summary>
	Protected Overridable Sub MakeComplexOption(sender As Object, args As EventArgs)
		Dim mi = TryCast(sender, MenuItem)
		If mi IsNot Nothing Then
			Dim view = TryCast(mi.GetContextMenu(), GoContextMenu).View
			If view IsNot Nothing Then
				CType(view, MDTGoView).MakeComplexOptionFromSelection()
			End If
		End If
	End Sub

	Protected Overridable Sub DisplayProperties(sender As Object, args As EventArgs)
		Dim mi = TryCast(sender, MenuItem)
		If mi Is Nothing Then
			Return
		End If
		Dim cm = TryCast(mi.GetContextMenu(), GoContextMenu)
		Dim view = TryCast(cm.View, MDTGoView)
		If view Is Nothing Then
			Return
		End If
		' Passes this link, not the selection, to the view's properties display.
		view.DisplayProperties(Me)
	End Sub

	''' <summary>
	''' Does nothing when the entity is not a grid component or belongs to no complex option.
	''' </summary>
	Protected Overridable Sub UnmakeComplexOption(sender As Object, args As EventArgs)
		Dim asset = TryCast(GetEntity(), IGridComponent)
		If asset Is Nothing Then
			Return
		End If
		Dim co = asset.ComplexOption
		If co Is Nothing Then
			Return
		End If
		co.Unmake(Nothing)
	End Sub

	Protected Overridable Sub DeleteComplexOption(sender As Object, args As EventArgs)
		Dim asset = TryCast(GetEntity(), IGridComponent)
		If asset Is Nothing Then
			Return
		End If
		Dim mInco = asset.ComplexOption
		If mInco Is Nothing Then
			Return
		End If
		Dim asMgOp = TryCast(mInco, MicrogridDesignOption)
		If asMgOp Is Nothing Then
			Return
		End If
		' Only a MicrogridDesignOption is removed, from its owning microgrid's list; other complex
		' option kinds are left alone.
		asMgOp.Microgrid.DesignOptions.Remove(asMgOp)
	End Sub

	Protected Overridable Sub DeleteEntity(sender As Object, args As EventArgs)
		' The sender is ignored, and the deletion is made without an undo pack.
		DeleteEntity(Nothing)
	End Sub

	Protected Overridable Sub PerformParameterStudy(sender As Object, args As EventArgs)
	End Sub

	Protected Overridable Sub ScrollSelectionIntoView(sender As Object, args As EventArgs)
		MDTView.ScrollSelectionIntoView()
	End Sub

	Protected Overridable Sub ToggleLinkHighlight(sender As Object, args As EventArgs)
		' The colour is reset to yellow on every toggle, replacing any colour set through
		' HighlightColor.
		IsHighlighted = Not IsHighlighted
		HighlightColor = Color.Yellow
	End Sub

	''' <summary>
	''' Uses the route stored while the menu was built. The kept Line is this link's entity; every
	''' other route line is removed and every intermediate node is deleted, all into one undo pack.
	''' The kept line's length becomes the sum of all route lines, and its ends are then moved to
	''' the route's two end nodes.
	''' </summary>
	Protected Overridable Sub MergeAllSelectedLines(sender As Object, args As EventArgs)
		If _lineMergeRoute Is Nothing Then 'Should not necessitate graph rebuild
			Return
		End If
		Dim lnkA = 0.0
		'Get the Line, remove the nodes.
		Dim lnk = TryCast(GetEntity(), Line)
		If lnk Is Nothing Then
			Return
		End If

		' Both route ends must have diagram nodes. If either does not, nothing is changed.
		Dim firstNode = FindDiagramNode(_lineMergeRoute.Items.FirstOrDefault)
		Dim lastNode = FindDiagramNode(_lineMergeRoute.Items.LastOrDefault)
		If firstNode Is Nothing OrElse lastNode Is Nothing Then
			Return
		End If
		Dim undos = New Common.Undoing.UndoPack("Merge all selected lines into a single line and remove all intermediate nodes.",
				  ICompoundUndoable.BehaviorType.Sequential)
		' Each item goes through both checks: a Line adds its length and is removed unless it is
		' the kept one, and any item with a diagram node other than the two ends is deleted.
		For Each itm In _lineMergeRoute.Items
			Dim lnkEnt = TryCast(itm, Line)
			If lnkEnt IsNot Nothing Then
				lnkA += lnkEnt.Length
				If lnkEnt Is lnk Then
					Continue For
				End If
				lnkEnt.Microgrid.Lines.Remove(lnkEnt, undos)
			End If
			Dim asDNode = FindDiagramNode(itm)
			If asDNode IsNot Nothing Then
				If (asDNode Is firstNode) OrElse (asDNode Is lastNode) Then
					Continue For
				End If
				asDNode.DeleteEntity(undos)
			End If
		Next
		' The total includes the kept line itself, so lengths 100, 250 and 50 give 400.
		lnk.Length(undos) = lnkA
		Dim nodeA = CType(firstNode.GetEntity, IMicrogridNode)
		Dim nodeB = CType(lastNode.GetEntity, IMicrogridNode)
		' When the kept line already joins the two ends, the method returns here, before the
		' rename.
		If lnk.Connects(nodeA, nodeB) Then
			Return
		End If
		' The kept line is reattached by its existing end where possible. For the middle line B-C
		' of the chain A-B-C-D, it touches neither A nor D, so both ends are set to A and D.
		If lnk.ConnectsTo(nodeA) Then
			lnk.OtherNode(nodeA, undos) = nodeB
		ElseIf lnk.ConnectsTo(nodeB) Then
			lnk.OtherNode(nodeB, undos) = nodeA
		Else
			lnk.FirstNode(undos) = nodeA
			lnk.SecondNode(undos) = nodeB
		End If
		lnk.ResetToDefaultName(undos)
	End Sub
#End Region

	''' <summary>
	''' Forwards to the Overridable overload with disposing True; the base overload does nothing.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
	End Sub

	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
	End Sub

#Region "Microgrid Layout"

	Protected Overridable Sub LayoutSelectionTree()
		' True is passed to the view for every layout kind.
		MDTView.LayoutSelectionTree(True)
	End Sub

	Private Sub LayoutSelectionTree(sender As Object, args As EventArgs)
		LayoutSelectionTree()
	End Sub

	Protected Overridable Sub LayoutSelectionForceDirected()
		MDTView.LayoutSelectionForceDirected(True)
	End Sub

	Private Sub LayoutSelectionForceDirected(sender As Object, args As EventArgs)
		LayoutSelectionForceDirected()
	End Sub

	Protected Overridable Sub LayoutSelectionLayeredDigraph()
		MDTView.LayoutSelectionLayeredDigraph(True)
	End Sub

	Private Sub LayoutSelectionLayeredDigraph(sender As Object, args As EventArgs)
		LayoutSelectionLayeredDigraph()
	End Sub

#End Region

	Private Function FindDiagramNode(ent As IMicrogridEntity) As MDTGoNode
		' Returns Nothing when the entity has no GoObject on the diagram, or when that object is
		' not an MDTGoNode.
		Return TryCast(MDTView.FindUCDiagram().FindGoObject(ent), MDTGoNode)
	End Function

	''' <summary>
	''' Counts selected link objects, not distinct Line entities, so two links showing one Line
	''' count twice.
	''' </summary>
	Protected Function CountSelectedLines() As Integer
		Dim num = 0
		For Each item As GoObject In MDTView.Selection
			If TypeOf item Is ElectricLineDiagramLink Then
				num += 1
			End If
		Next
		Return num
	End Function

	Private Function GetRejectUnconnectableTypes(droppable As DroppableDiagramItemRep) As Pair(Of DragDropEffects, Log)
		' Supplies this link as the second party in the rejection message.
		Return GetRejectUnconnectableTypes(droppable, Me)
	End Function

	''' <summary>
	''' Finds the point halfway along the path by length. For the points (0,0), (30,0) and (30,40),
	''' the total is 70 and the half is 35. The first segment (30) is used up, leaving 5, and the
	''' second segment gives t = 5/40, which yields (30, 5).
	''' </summary>
	Private Function GetIconPoint() As PointF
		Dim pts = MyBase.GetPath().PathData.Points

		'Figure out the 1/2 dist
		Dim halfDist As Double = 0
		For i = 1 To pts.Length - 1
			Dim p0 = pts(i - 1)
			Dim p1 = pts(i)
			Dim dx = p1.X - p0.X
			Dim dy = p1.Y - p0.Y
			halfDist += Math.Abs(Math.Sqrt(dx * dx + dy * dy))
		Next
		halfDist /= 2

		'Follow the path for that (x, y)
		For i = 1 To pts.Length - 1
			Dim p0 = pts(i - 1)
			Dim p1 = pts(i)
			Dim dx = p1.X - p0.X
			Dim dy = p1.Y - p0.Y
			Dim d = Math.Abs(Math.Sqrt(dx * dx + dy * dy))
			If d > halfDist Then
				Dim t = halfDist / d
				Dim x = dx * t + p0.X
				Dim y = dy * t + p0.Y
				Return New PointF(CSng(x), CSng(y))
			Else
				halfDist -= d
			End If
		Next

		' Reached when the path has fewer than two points or zero length. Nothing here is the
		' default PointF, (0, 0).
		Return Nothing
	End Function

	''' <summary>
	''' Opens the editor below and to the right of the mouse, shifted by half the link's bounds. It
	''' is then pulled back inside the primary screen's working area without going below 0. For a
	''' working area bottom of 1040, a form height of 350 and a Y of 900, the new Y is 690.
	''' </summary>
	Private Sub SetEditorPosition(editForm As Form)
		If editForm Is Nothing Then
			Return
		End If

		Dim at = Control.MousePosition
		at.Offset(CInt(Me.Width / 2), CInt(Me.Height / 2))

		Dim scrnBnds = My.Computer.Screen.WorkingArea

		'Correct for beyond the bottom of the screen
		If (at.Y + editForm.Height) > scrnBnds.Bottom Then
			at.Y = Math.Max(0, scrnBnds.Bottom - editForm.Height)
		End If

		'Correct for beyond the Right of the screen
		If (at.X + editForm.Width) > scrnBnds.Right Then
			at.X = Math.Max(0, scrnBnds.Right - editForm.Width)
		End If

		editForm.Location = at
	End Sub
	Private Sub editForm_Load(sender As Object, args As EventArgs)
		' Repositions using the loading form's own, now final, size.
		SetEditorPosition(TryCast(sender, Form))
	End Sub

#Region "Implements"

#Region "IHasLocation"
	''' <summary>
	''' Explicit interface implementation that exposes GoObject's Location.
	''' </summary>
	Private ReadOnly Property IHasLocation_Location As PointF Implements IHasLocation.Location
		Get
			Return Location
		End Get
	End Property
#End Region

#End Region

End Class
