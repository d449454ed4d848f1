' Shows a site's missions, mission functions and load sections in grids, and draws the mission
' selected in the missions grid as a tree diagram in a GoDiagram view. Assigning Site moves event
' subscriptions from the old site's missions, mission functions, microgrids, buses, design options
' and load sections to the new site's, then rebinds the grids. Model changes, selection changes
' and drops only set NeedsGraphRebuild. The next application-idle pass clears the document,
' rebuilds nodes and links from the mission's logic tree, lays them out and zooms to fit. When a
' SiteRealization is set, the nodes carry statistics, and Delete and toolbar drags do nothing.
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Databinding
Imports Common.Entities.GUI
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports C1Common.FlexGrid
Imports DRANONO
Imports Northwoods.Go
Imports Northwoods.Go.Layout
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip

Partial Public Class ucMissionDiagram : Inherits MDTUserControl

	''' <summary>
	''' One shared empty list per grid type. RebindGrid receives it as its second argument, next to
	''' the site's live collection.
	''' </summary>
	Private Shared ReadOnly EMPTY_MISS_SRC As New UIDObservableKeyedBindingList(Of Mission)()
	Private Shared ReadOnly EMPTY_MISS_FUNC_SRC As New UIDObservableKeyedBindingList(Of MissionFunction)()
	Private Shared ReadOnly EMPTY_LOAD_SECT_SRC As New UIDObservableKeyedBindingList(Of LoadSection)()
	Private Shared ReadOnly EMPTY_WTR_JUNCT_SRC As New UIDObservableKeyedBindingList(Of WaterJunction)()

	''' <summary>
	''' Header tooltip text for each grid, keyed by column name and read by HandleAllToolTip in the
	''' MouseMove handlers. The shared constructor adds further entries to each dictionary.
	''' </summary>
	Private Shared ReadOnly MISS_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From _
	{
		{"Priority", "The relative importance of this mission compared to others."}
	}
	''' <summary>
	''' Starts empty, so its only entries are the ones the shared constructor adds.
	''' </summary>
	Private Shared ReadOnly MISS_FUNC_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String)()

	Private Shared ReadOnly LS_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From _
	{
		{"Priority", "The priority rating of this load section."},
		{"Bus", "The bus to which this load section belongs."},
		{"Microgrid", "The microgrid to which this load section belongs."}
	}

	Private Shared ReadOnly WJ_PROP_DESC As IDictionary(Of String, String) = New Dictionary(Of String, String) From _
	{
		{"Priority", "The priority rating of this load section."},
		{"WaterNetwork", "The water network to which this junction belongs."}
	}

	''' <summary>
	''' Runs once, before the class is first used. Each call fills one description dictionary,
	''' passing the entity noun to use in the generated text.
	''' </summary>
	Shared Sub New()
		UtilFuncs.AddEntityColumnDescriptions(MISS_PROP_DESC, "mission")
		UtilFuncs.AddEntityColumnDescriptions(MISS_FUNC_PROP_DESC, "mission function")
		UtilFuncs.AddEntityColumnDescriptions(LS_PROP_DESC, "load section")
		UtilFuncs.AddEntityColumnDescriptions(WJ_PROP_DESC, "water junction")
	End Sub

	''' <summary>
	''' WithEvents hooks the Handles clauses below (added and removed missions, mission functions
	''' and models) automatically whenever the field is assigned. Subscriptions to the site's nested
	''' entities are made by hand in AddSiteHandlers and RemoveSiteHandlers.
	''' </summary>
	Protected WithEvents mySite As Site
	Private _sr As SiteRealization
	''' <summary>
	''' Starts True, so the first idle pass builds the graph. Handlers set it, and OnApplicationIdle
	''' clears it after a rebuild, so any number of changes within one idle period cost a single
	''' rebuild.
	''' </summary>
	Public Property NeedsGraphRebuild() As Boolean = True

	'NOTE: I made the currMission property private because I was having problems with
	'			it not always getting updated when the grid sel changed. We'll have to be
	' careful if we want to make it public again. I don't think it's used externally,
	' though, right now.
	Private WithEvents currMission As Mission = Nothing
	''' <summary>
	''' Both are created in OnLoad: _mfNotesBinder on gridMissions and _missNotesBinder on
	''' gridMissionFuncs, each on that grid's Notes column. They are only stored here.
	''' </summary>
	Private _mfNotesBinder As FlexGridNoteEditorTie
	Private _missNotesBinder As FlexGridNoteEditorTie
	''' <summary>
	''' Created in OnLoad and used for animated scrolling and for cancelling it on Escape. It is
	''' Nothing until the control has loaded.
	''' </summary>
	Private _viewScrollMgr As UtilFuncs.ViewScrollManager

	Public Sub New()
		' This call is required by the Windows Form Designer.
		Me.InitializeComponent()
	End Sub

#Region " Properties "

	Public Property Site() As Site
		Set(value As Site)
			' The setter acts only on a different reference. The order matters: RemoveSiteHandlers
			' reads mySite, so it must run before the assignment, or the old site's entities would
			' keep calling into this control. With Nothing, the old handlers come off and
			' RebindAllGrids returns at once.
			If value IsNot mySite Then
				RemoveSiteHandlers()
				mySite = value
				AddSiteHandlers()
				RebindAllGrids()
			End If
		End Set
		Get
			Return mySite
		End Get
	End Property

	''' <summary>
	''' Merges the row errors of the missions and mission functions grids into the log, refreshes
	''' the error logs of every diagram node, then lets the base class finish with the combined log.
	''' </summary>
	Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		'Get all the log data.
		errLog = UpdateRowErrorIndicators(errLog)
		UpdateAllNodeErrorIndicators()
		Return MyBase.UpdateAllErrorIndicators(errLog)
	End Function

	Public Property SiteRealization As SiteRealization
		Get
			Return _sr
		End Get
		Set(value As SiteRealization)
			' Assigns Site first, from the realization's own site or Nothing, so the grids and
			' subscriptions follow the realization. _sr is stored only afterwards, so
			' IsResultsDiagram still reflects the previous realization while the Site setter runs.
			Site = If(value?.Site, Nothing)
			_sr = value
			OnSiteRealizationChanged()
		End Set
	End Property
	Private ReadOnly Property IsResultsDiagram As Boolean
		Get
			' True whenever any realization is set. It hides the load nodes panel, and it blocks
			' Delete in the diagram and drags from the node toolbar buttons.
			Return SiteRealization IsNot Nothing
		End Get
	End Property
#End Region

	Public Function GetObjectAtPoint(docPt As PointF, Optional docObjects As Boolean = True, _
											Optional viewObjects As Boolean = True, _
											Optional selectableOnly As Boolean = True, _
											Optional groupBoxes As Boolean = False) As GoObject
		' Returns the first object PickObjects finds at the point, or Nothing when nothing is
		' there.
		Return GetObjectsAtPoint(docPt, docObjects, viewObjects, selectableOnly, groupBoxes).FirstOrDefault()
	End Function
	Public Function GetObjectsAtPoint(docPt As PointF, Optional docObjects As Boolean = True, _
											 Optional viewObjects As Boolean = True, _
											 Optional selectableOnly As Boolean = True, _
											 Optional groupBoxes As Boolean = False) As IGoCollection
		' Asks the view for up to 10 objects at the document point, filtered by the document, view
		' and selectable flags.
		Return gvMain.PickObjects(docObjects, viewObjects, docPt, selectableOnly, Nothing, 10)
	End Function

	Public Sub SetToolTip(content As String)
		' Updates only when the text differs, because this is called on every mouse move over the
		' diagram and the grids. It does nothing while no tooltip component is set.
		If toolTip IsNot Nothing AndAlso toolTip.GetToolTip(Me) <> content Then toolTip.SetToolTip(Me, content)
	End Sub
	Public Sub ResetToolTip(newTip As C1SuperTooltip)
		' The control's tooltips follow the cursor from here on, including drop-feedback messages
		' during DragOver.
		toolTip = newTip
		toolTip.FollowCursor = True
	End Sub

	Protected Overrides Sub OnLoad(e As EventArgs)
		MyBase.OnLoad(e)

		' The four grids are set up before the notes binders and the scroll manager are attached
		' to them.
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridMissions, True, True)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridMissionFuncs, True, True)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridLoadSections, True, True)
		DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridWaterJunctions, True, True)

		_mfNotesBinder = New FlexGridNoteEditorTie(gridMissions, "Notes")
		_missNotesBinder = New FlexGridNoteEditorTie(gridMissionFuncs, "Notes")
		_viewScrollMgr = New UtilFuncs.ViewScrollManager(gvMain, Me.components)

		'Design time only design view setting, so make sure the water splitter panel isn't visible.
		cspLoadsAndJunctions.Panels.Remove(cspWaterLoads)
		' A realization may be assigned before the control loads. Calling this again brings the
		' panel visibility into line with that realization and requests a rebuild.
		OnSiteRealizationChanged()
	End Sub

#Region " Tooltip and Validation Methods "

	Protected Overrides Sub OnApplicationIdle()
		MyBase.OnApplicationIdle()

		' The flag is cleared only after RebuildGraph returns. If the rebuild throws outside its
		' own Try block, the flag stays set and the next idle pass tries again.
		If NeedsGraphRebuild Then
			RebuildGraph()
			NeedsGraphRebuild = False
		End If
	End Sub

	Private Sub gvMain_MouseDown(sender As Object, e As MouseEventArgs) Handles gvMain.MouseDown
		' Ctrl plus a left press starts a panning tool anchored at the last input point, with
		' AutoPan off. If panning is already the current tool, no new one is created. gvMain_KeyUp
		' resets the cursor once Ctrl is released.
		If e.Button = MouseButtons.Left AndAlso Control.ModifierKeys = Keys.Control Then
			Dim dragged As Boolean = TypeOf gvMain.Tool Is GoToolPanning

			If Not dragged Then gvMain.Tool = New GoToolPanning(gvMain) With {.AutoPan = False,
																					.Origin = gvMain.LastInput.ViewPoint}
		End If
	End Sub

#End Region

	Protected Sub OnSiteRealizationChanged()
		' The load nodes panel, and with it dragging load sections into the diagram, is offered
		' only when no results are shown.
		cspLoadNodes.Visible = Not IsResultsDiagram
		NeedsGraphRebuild = True
	End Sub

#Region " Site Level Handlers "

	''' <summary>
	''' Does nothing when mySite is Nothing.
	''' </summary>
	Protected Sub RebindAllGrids()
		' The missions and mission functions grids bind straight to the site's lists. Load
		' sections come from mySite.LoadSections(True) through RebindLoadSectionsGrid.
		If mySite Is Nothing Then Return
		gridMissions.RebindGrid(mySite.Missions, EMPTY_MISS_SRC, Sub(s, evt) list_SortApplied(s, evt))
		gridMissionFuncs.RebindGrid(mySite.MissionFunctions, EMPTY_MISS_FUNC_SRC, Sub(s, evt) list_SortApplied(s, evt))
		RebindLoadSectionsGrid()
		RebindWaterJunctionsGrid()
	End Sub

	Protected Overridable Sub AddSiteHandlers()
		' Subscribes to missions, then microgrids (including their buses, design options and load
		' sections), then mission functions. RemoveSiteHandlers undoes the same three groups.
		If mySite IsNot Nothing Then
			AddAllMissionHandlers()

			AddAllMicrogridHandlers()
			AddAllMissionFunctionHandlers()
		End If
	End Sub

	Protected Overridable Sub AddAllMicrogridHandlers()
		' Each microgrid gets its own bus, design option and list-change subscriptions.
		' RemoveAllMicrogridHandlers walks the same list to take them off again.
		For Each mg As Microgrid In mySite.Microgrids
			AddMicrogridHandlers(mg)
		Next
	End Sub
	Protected Overridable Sub RemoveAllMicrogridHandlers()
		For Each mg As Microgrid In mySite.Microgrids
			RemoveMicrogridHandlers(mg)
		Next
	End Sub

	Protected Overridable Sub AddAllWaterNetworkHandlers()

	End Sub
	Protected Overridable Sub RemoveAllWaterNetworkHandlers()

	End Sub

	Protected Overridable Sub AddWaterNetworkHandlers(ByVal wn As WaterNetwork)
		' When a junction is added or removed, the junctions grid is rebound and the junction's
		' value events are subscribed or unsubscribed.
		AddHandler wn.AddedWaterJunction, AddressOf wn_AddedJunction
		AddHandler wn.RemovedWaterJunction, AddressOf wn_RemovedJunction
	End Sub
	Protected Overridable Sub RemoveWaterNetworkHandlers(ByVal wn As WaterNetwork)
		RemoveHandler wn.AddedWaterJunction, AddressOf wn_AddedJunction
		RemoveHandler wn.RemovedWaterJunction, AddressOf wn_RemovedJunction
	End Sub

	Protected Overridable Sub AddMicrogridHandlers(mg As Microgrid)
		' The existing buses and design options are subscribed first. The four list events then
		' keep subscriptions in step with buses and design options added or removed later.
		AddAllBusHandlers(mg)
		AddAllDesignOptionHandlers(mg)
		AddHandler mg.AddedBus, AddressOf mg_AddedBus
		AddHandler mg.RemovedBus, AddressOf mg_RemovedBus
		AddHandler mg.AddedDesignOption, AddressOf mg_AddedDesignOption
		AddHandler mg.RemovedDesignOption, AddressOf mg_RemovedDesignOption
	End Sub

	Protected Overridable Sub AddAllDesignOptionHandlers(mg As Microgrid)
		For Each mdo As MicrogridDesignOption In mg.DesignOptions
			AddDesignOptionHandlers(mdo)
		Next
	End Sub

	Protected Overridable Sub AddDesignOptionHandlers(mdo As MicrogridDesignOption)
		AddAllBusDesignOptionHandlers(mdo)
	End Sub
	Protected Overridable Sub AddAllBusDesignOptionHandlers(mdo As MicrogridDesignOption)
		For Each bdo As BusDesignOption In mdo.BusOptions
			AddBusDesignOptionHandlers(bdo)
		Next
	End Sub
	Protected Overridable Sub AddBusDesignOptionHandlers(bdo As BusDesignOption)
		' AddAllBusHandlers subscribes only the buses in the microgrid's Busses list. A bus option
		' whose bus is outside that list gets its bus subscribed here; buses in the list are
		' skipped so they are not subscribed twice. Each bus option also raises load section
		' events of its own, and they go to the same handlers as the bus events.
		If Not bdo.Microgrid.Busses.Contains(bdo.Bus) Then AddBusHandlers(bdo.Bus)

		AddHandler bdo.AddedLoadSection, AddressOf bus_AddedLoadSection
		AddHandler bdo.RemovedLoadSection, AddressOf bus_RemovedLoadSection
	End Sub
	Protected Overridable Sub RemoveAllBusDesignOptionHandlers(mdo As MicrogridDesignOption)
		For Each bdo As BusDesignOption In mdo.BusOptions
			RemoveBusDesignOptionHandlers(bdo)
		Next
	End Sub
	Protected Overridable Sub RemoveBusDesignOptionHandlers(bdo As BusDesignOption)
		' Uses the same membership test as AddBusDesignOptionHandlers, so both must keep the same
		' rule for the subscriptions to be removed exactly.
		If Not bdo.Microgrid.Busses.Contains(bdo.Bus) Then RemoveBusHandlers(bdo.Bus)

		RemoveHandler bdo.AddedLoadSection, AddressOf bus_AddedLoadSection
		RemoveHandler bdo.RemovedLoadSection, AddressOf bus_RemovedLoadSection
	End Sub

	Protected Overridable Sub RemoveMicrogridHandlers(mg As Microgrid)
		RemoveAllBusHandlers(mg)
		RemoveAllDesignOptionHandlers(mg)
		RemoveHandler mg.AddedBus, AddressOf mg_AddedBus
		RemoveHandler mg.RemovedBus, AddressOf mg_RemovedBus
		RemoveHandler mg.AddedDesignOption, AddressOf mg_AddedDesignOption
		RemoveHandler mg.RemovedDesignOption, AddressOf mg_RemovedDesignOption
	End Sub

	Protected Sub mg_AddedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus))
		' Keeps bus subscriptions in step with the microgrid's bus list. The sibling handlers do
		' the same for design options.
		AddBusHandlers(args.Item)
	End Sub
	Protected Sub mg_RemovedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus))
		RemoveBusHandlers(args.Item)
	End Sub
	Protected Sub mg_AddedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption))
		AddDesignOptionHandlers(args.Item)
	End Sub
	Protected Sub mg_RemovedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption))
		RemoveDesignOptionHandlers(args.Item)
	End Sub

	Protected Overridable Sub RemoveAllDesignOptionHandlers(mg As Microgrid)
		For Each mdo As MicrogridDesignOption In mg.DesignOptions
			RemoveDesignOptionHandlers(mdo)
		Next
	End Sub
	Protected Overridable Sub RemoveDesignOptionHandlers(mdo As MicrogridDesignOption)
		RemoveAllBusDesignOptionHandlers(mdo)
	End Sub

	Protected Overridable Sub AddAllMissionHandlers()
		' Subscribes every mission currently in mySite.Missions. Missions added or removed later
		' are handled by mySite_AddedMission and mySite_RemovedMission.
		Common.Threading.UtilFuncs.ExecuteForEach(mySite.Missions, Sub(b As Mission) AddMissionHandlers(b), 500)
	End Sub

	Protected Overridable Sub AddAllMissionFunctionHandlers()
		Common.Threading.UtilFuncs.ExecuteForEach(mySite.MissionFunctions, Sub(b As MissionFunction) AddMissionFunctionHandlers(b), 500)
	End Sub

	Protected Overridable Sub AddMissionHandlers(m As Mission)
		' Besides the value events, the mission's whole logic tree is walked to subscribe each
		' M-of-N node. Node add and remove events go to mf_AddedTreeNode and mf_RemovedTreeNode,
		' which also cover the subtree that came or went. The canceled and after events share
		' generic handlers.
		UtilFuncs.AddAllAffiliatedValueEvents(m, Me)
		AddAllMofNNodeHandlers(m.MissionFunctions)

		AddHandler m.AddedMissionFunctionNode, AddressOf mf_AddedTreeNode
		AddHandler m.AddMissionFunctionNodeCanceled, AddressOf entity_ChangePropCanceled
		AddHandler m.AfterAddingMissionFunctionNode, AddressOf entity_AfterChangingProp
		AddHandler m.RemovedMissionFunctionNode, AddressOf mf_RemovedTreeNode
		AddHandler m.RemoveMissionFunctionNodeCanceled, AddressOf entity_ChangePropCanceled
		AddHandler m.AfterRemovingMissionFunctionNode, AddressOf entity_AfterChangingProp
	End Sub

	Protected Overridable Sub AddLoadSectionHandlers(ls As ILoadSection)
		' Listens to the load section's value changes except StringID and Notes. Priority changes
		' are wired separately, to entity_ChangedProp_ForAll.
		UtilFuncs.AddAllValueChangeEvents(ls, Me, {"StringID", "Notes"})
		AddHandler ls.ChangedPriority, AddressOf entity_ChangedProp_ForAll
		AddHandler ls.ChangePriorityCanceled, AddressOf entity_ChangePropCanceled
	End Sub
	Protected Overridable Sub RemoveLoadSectionHandlers(ls As ILoadSection)
		UtilFuncs.RemoveAllValueChangeEvents(ls, Me, {"StringID", "Notes"})
		RemoveHandler ls.ChangedPriority, AddressOf entity_ChangedProp_ForAll
		RemoveHandler ls.ChangePriorityCanceled, AddressOf entity_ChangePropCanceled
	End Sub

	Protected Overridable Sub AddWaterJunctionHandlers(wj As WaterJunction)
		' Same exclusion list as for load sections. RemoveWaterJunctionHandlers must pass the same
		' names.
		UtilFuncs.AddAllValueChangeEvents(wj, Me, {"StringID", "Notes"})
	End Sub

	Protected Overridable Sub RemoveWaterJunctionHandlers(wj As WaterJunction)
		UtilFuncs.RemoveAllValueChangeEvents(wj, Me, {"StringID", "Notes"})
	End Sub

	Protected Overridable Sub AddMissionFunctionHandlers(mf As MissionFunction)
		' Mirrors AddMissionHandlers, except that it walks the function's TopNode tree and uses
		' the load section node events.
		UtilFuncs.AddAllAffiliatedValueEvents(mf, Me)
		AddAllMofNNodeHandlers(mf.TopNode)
		AddHandler mf.AddedLoadSectionNode, AddressOf mf_AddedTreeNode
		AddHandler mf.AddLoadSectionNodeCanceled, AddressOf entity_ChangePropCanceled
		AddHandler mf.AfterAddingLoadSectionNode, AddressOf entity_AfterChangingProp
		AddHandler mf.RemovedLoadSectionNode, AddressOf mf_RemovedTreeNode
		AddHandler mf.RemoveLoadSectionNodeCanceled, AddressOf entity_ChangePropCanceled
		AddHandler mf.AfterRemovingLoadSectionNode, AddressOf entity_AfterChangingProp
	End Sub

	Protected Sub AddAllMofNNodeHandlers(inNode As ITreeNode(Of Object))
		' Depth-first over the node and all its descendants, subscribing ChangedM on each M-of-N
		' node. AddHandler does not check for duplicates, so calling this twice on one subtree
		' without removing first makes ChangedM handled twice.
		Dim mofn As MofNNode = TryCast(inNode, MofNNode)
		If mofn IsNot Nothing Then AddHandler mofn.ChangedM, AddressOf mOfNNode_ChangedM

		For Each cnode As ITreeNode(Of Object) In inNode.ChildNodes
			AddAllMofNNodeHandlers(cnode)
		Next
	End Sub
	Protected Sub RemoveAllMofNNodeHandlers(inNode As ITreeNode(Of Object))
		' Same depth-first walk as the add version. It must reach every node that was subscribed,
		' or removed M-of-N nodes keep calling mOfNNode_ChangedM.
		Dim mofn As MofNNode = TryCast(inNode, MofNNode)
		If mofn IsNot Nothing Then RemoveHandler mofn.ChangedM, AddressOf mOfNNode_ChangedM

		For Each cnode As ITreeNode(Of Object) In inNode.ChildNodes
			RemoveAllMofNNodeHandlers(cnode)
		Next
	End Sub
	Protected Sub mf_AddedTreeNode(mf As Entities.Entity, args As ModifiedTreeNodeWithUndoEventArgs(Of Object))
		' Reports the change first, then subscribes any M-of-N nodes in the inserted subtree so
		' later M edits trigger a rebuild.
		entity_ChangedProp_ForAll(mf, args)
		AddAllMofNNodeHandlers(args.Item)
	End Sub
	Protected Sub mf_RemovedTreeNode(mf As Entities.Entity, args As ModifiedTreeNodeWithUndoEventArgs(Of Object))
		entity_ChangedProp_ForAll(mf, args)
		RemoveAllMofNNodeHandlers(args.Item)
	End Sub

	Protected Overrides Sub OnUndoStackChanged()
		' Undo and redo can change any entity shown here. The diagram is therefore rebuilt on the
		' next idle pass, and the load sections grid repaints to show current values.
		MyBase.OnUndoStackChanged()
		NeedsGraphRebuild = True
		gridLoadSections.Invalidate()
	End Sub

	Protected Overridable Sub RemoveSiteHandlers()
		' Must run while mySite still refers to the old site. The Site setter calls it before
		' assigning.
		If mySite IsNot Nothing Then
			RemoveAllMissionHandlers()

			RemoveAllMicrogridHandlers()
			RemoveAllMissionFunctionHandlers()
		End If
	End Sub

	Protected Overridable Sub AddAllBusHandlers(inMG As Microgrid)
		For Each cBus As Bus In inMG.Busses
			AddBusHandlers(cBus)
		Next
	End Sub
	Protected Overridable Sub AddBusHandlers(b As Bus)
		' Subscribes the load sections already on the bus, then listens for sections added or
		' removed later.
		For Each ls As ILoadSection In b.LoadSections
			AddLoadSectionHandlers(ls)
		Next
		AddHandler b.AddedLoadSection, AddressOf bus_AddedLoadSection
		AddHandler b.RemovedLoadSection, AddressOf bus_RemovedLoadSection
	End Sub
	Protected Overridable Sub RemoveBusHandlers(b As Bus)
		For Each ls As ILoadSection In b.LoadSections
			RemoveLoadSectionHandlers(ls)
		Next
		RemoveHandler b.AddedLoadSection, AddressOf bus_AddedLoadSection
		RemoveHandler b.RemovedLoadSection, AddressOf bus_RemovedLoadSection
	End Sub
	Protected Overridable Sub RemoveAllBusHandlers(inMG As Microgrid)
		For Each cBus As Bus In inMG.Busses
			RemoveBusHandlers(cBus)
		Next
	End Sub

	Protected Overridable Sub RemoveAllMissionHandlers()
		' Walks the same list, with the same call, as AddAllMissionHandlers.
		Common.Threading.UtilFuncs.ExecuteForEach(mySite.Missions, Sub(b As Mission) RemoveMissionHandlers(b), 500)
	End Sub

	Protected Overridable Sub RemoveAllMissionFunctionHandlers()
		Common.Threading.UtilFuncs.ExecuteForEach(mySite.MissionFunctions, Sub(b As MissionFunction) RemoveMissionFunctionHandlers(b), 500)
	End Sub

	Protected Overridable Sub RemoveMissionHandlers(m As Mission)
		UtilFuncs.RemoveAllAffiliatedValueEvents(m, Me)
		RemoveAllMofNNodeHandlers(m.MissionFunctions)

		RemoveHandler m.AddedMissionFunctionNode, AddressOf mf_AddedTreeNode
		RemoveHandler m.AddMissionFunctionNodeCanceled, AddressOf entity_ChangePropCanceled
		RemoveHandler m.AfterAddingMissionFunctionNode, AddressOf entity_AfterChangingProp
		RemoveHandler m.RemovedMissionFunctionNode, AddressOf mf_RemovedTreeNode
		RemoveHandler m.RemoveMissionFunctionNodeCanceled, AddressOf entity_ChangePropCanceled
		RemoveHandler m.AfterRemovingMissionFunctionNode, AddressOf entity_AfterChangingProp
	End Sub

	Protected Overridable Sub RemoveMissionFunctionHandlers(mf As MissionFunction)
		UtilFuncs.RemoveAllAffiliatedValueEvents(mf, Me)
		RemoveAllMofNNodeHandlers(mf.TopNode)
		RemoveHandler mf.AddedLoadSectionNode, AddressOf mf_AddedTreeNode
		RemoveHandler mf.AddLoadSectionNodeCanceled, AddressOf entity_ChangePropCanceled
		RemoveHandler mf.AfterAddingLoadSectionNode, AddressOf entity_AfterChangingProp
		RemoveHandler mf.RemovedLoadSectionNode, AddressOf mf_RemovedTreeNode
		RemoveHandler mf.RemoveLoadSectionNodeCanceled, AddressOf entity_ChangePropCanceled
		RemoveHandler mf.AfterRemovingLoadSectionNode, AddressOf entity_AfterChangingProp
	End Sub

#End Region

	Private Sub tsbCopyDiagramToClipboard_Click(sender As Object, e As EventArgs) Handles tsbCopyDiagramToClipboard.Click
		' Copies the contents of the document's default layer to the clipboard as one bitmap. A
		' failure is reported in a message box and does not escape the click handler.
		Try
			Clipboard.SetImage(gvMain.GetBitmapFromCollection(gvMain.Document.Layers.Default()))
		Catch ex As Exception
			MsgBox("There was an error copying the mission diagram to the clipboard. " + Environment.NewLine + Environment.NewLine + "Details:" + Environment.NewLine + ex.Message, MsgBoxStyle.Exclamation, "MDT - Copying Mission Diagram")
		End Try
	End Sub

	Private Sub ucMissionEditor_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
		' Escape stops an animated scroll started by the zoom buttons.
		If e.KeyChar = Chr(Keys.Escape) Then _viewScrollMgr.Cancel()
	End Sub

	Private Sub wn_AddedJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction))
		' The grid is rebound before the new junction is subscribed.
		RebindWaterJunctionsGrid()
		AddWaterJunctionHandlers(args.Item)
	End Sub
	Private Sub wn_RemovedJunction(sender As WaterNetwork, args As ModifiedListWithUndoEventArgs(Of WaterJunction))
		RebindWaterJunctionsGrid()
		RemoveWaterJunctionHandlers(args.Item)
	End Sub
	''' <summary>
	''' Also wired to the load section events of bus design options, which is why the sender is
	''' typed as the general entity interface.
	''' </summary>
	Private Sub bus_AddedLoadSection(sender As Entities.IEntity, args As ModifiedListWithUndoEventArgs(Of ILoadSection))
		RebindLoadSectionsGrid()
		AddLoadSectionHandlers(args.Item)
	End Sub
	Private Sub bus_RemovedLoadSection(sender As Entities.IEntity, args As ModifiedListWithUndoEventArgs(Of ILoadSection))
		RebindLoadSectionsGrid()
		RemoveLoadSectionHandlers(args.Item)
	End Sub

#Region " UnbindingSavingRows "

	Private Sub RebindLoadSectionsGrid()
		' All grid rebinds for load sections go through here, so the bus, microgrid and model
		' handlers share one data source.
		gridLoadSections.RebindGrid(Of ILoadSection)(mySite.LoadSections(True),
															  EMPTY_LOAD_SECT_SRC,
															  Sub(s, evt) list_SortApplied(s, evt))
	End Sub
	Private Sub RebindWaterJunctionsGrid()

	End Sub

#End Region

	Private Sub UpdateAllNodeErrorIndicators()
		' For each diagram node, TestUsability returns a log. A log that is a different object
		' from the node's current one replaces it, with an empty log stored as Nothing, and the
		' view is repainted. When the same object comes back, nothing changes and nothing is
		' repainted.
		For Each mgo As GoObject In gvMain.Document
			Dim objAsNode As MissionDiagramNodeBase = TryCast(mgo, MissionDiagramNodeBase)
			If objAsNode IsNot Nothing Then
				Dim nxtNodeErrLog As Log = objAsNode.TestUsability()
				If nxtNodeErrLog IsNot objAsNode.ErrorLog Then
					objAsNode.ErrorLog = If(nxtNodeErrLog.IsEmpty, Nothing, nxtNodeErrLog)
					gvMain.Invalidate()
				End If
			End If
		Next
	End Sub

	Private Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
		Common.Logging.UtilFuncs.ValidateLog(errLog)
		' Each grid checks its rows with the given test, marks failing rows, and returns a log
		' that is merged into the result.
		errLog.Merge(gridMissions.UpdateRowErrors(Of Mission)(AddressOf TestMission, True, False))
		errLog.Merge(gridMissionFuncs.UpdateRowErrors(Of MissionFunction)(AddressOf TestMissionFunction, True, False))
		Return errLog
	End Function
	Private Shared Function TestMission(m As Mission) As Log
		' Row test for the missions grid; the function below is the same check for mission
		' functions.
		Return m.VerifyUsability(Nothing)
	End Function
	Private Shared Function TestMissionFunction(mf As MissionFunction) As Log
		Return mf.VerifyUsability(Nothing)
	End Function

#Region " Site Handlers "
	Private Sub mySite_AddedMissionFunction(sender As Site, args As ModifiedListWithUndoEventArgs(Of MissionFunction)) Handles mySite.AddedMissionFunction
		' All four site list handlers do the same three steps: subscribe or unsubscribe the item,
		' request an error check, and push the event's undo pack onto this control's undo stack.
		AddMissionFunctionHandlers(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
	End Sub
	Private Sub mySite_RemovedMissionFunction(sender As Site, args As ModifiedListWithUndoEventArgs(Of MissionFunction)) Handles mySite.RemovedMissionFunction
		RemoveMissionFunctionHandlers(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
	End Sub
	Private Sub mySite_AddedMission(sender As Site, args As ModifiedListWithUndoEventArgs(Of Mission)) Handles mySite.AddedMission
		AddMissionHandlers(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
	End Sub
	Private Sub mySite_RemovedMission(sender As Site, args As ModifiedListWithUndoEventArgs(Of Mission)) Handles mySite.RemovedMission
		RemoveMissionHandlers(args.Item)
		NeedsErrorCheck = True
		UndoStack.Push(args.UndoPack)
	End Sub
#End Region

#Region " Mission Diagram Handlers "
	Private Sub gvMain_KeyUp(sender As Object, e As KeyEventArgs) Handles gvMain.KeyUp
		' Ctrl+A with no other modifier selects the whole diagram. Any key released while Ctrl is
		' up restores the arrow cursor, which ends the look left by Ctrl-drag panning.
		If e.Control AndAlso Not e.Shift AndAlso Not e.Alt AndAlso e.KeyCode = Keys.A Then
			gvMain.SelectAll()
		ElseIf Not e.Control Then
			gvMain.Cursor = Cursors.Arrow
			MyBase.Cursor = gvMain.Cursor
		End If

		' Delete removes diagram nodes only when no results are shown.
		If e.KeyCode = Keys.Delete AndAlso Not IsResultsDiagram Then
			DeleteSelectedItems()
			NeedsGraphRebuild = True
		End If
	End Sub
	''' <summary>
	''' This checks whether any of the node's tree ancestors belongs to a selected diagram
	''' node, walking up the tree until the root is reached.
	''' </summary>
	Private Shared Function HasParentInList(node As MissionDiagramNodeBase, selList As GoSelection) As Boolean
		' A Nothing node has no ancestors. Ancestors are compared by reference, with one pass over
		' the selection per level. For example, a node three levels deep with 5 selected items
		' needs at most 15 comparisons.
		If node Is Nothing Then Return False
		Dim nodeParent As ITreeNode(Of Object) = node.TreeNode.ParentNode
		While nodeParent IsNot Nothing
			For Each n As MissionDiagramNodeBase In selList
				If n IsNot Nothing AndAlso n.TreeNode Is nodeParent Then Return True
			Next
			nodeParent = nodeParent.ParentNode
		End While
		Return False
	End Function
	Private Sub DeleteSelectedItems()
		Dim selList As GoSelection = gvMain.Selection
		' A selected node with a selected ancestor is dropped from the list, so each subtree is
		' deleted once, through its topmost selected node. Selecting an AND node and its two
		' children leaves one item.
		Dim toDelete As New List(Of MissionDiagramNodeBase)(selList.Count)
		For Each obj As GoObject In selList
			Dim n As MissionDiagramNodeBase = TryCast(obj, MissionDiagramNodeBase)
			If n IsNot Nothing AndAlso Not HasParentInList(n, selList) Then toDelete.Add(n)
		Next

		Dim undo As UndoPack = Nothing
		Dim currMission As Mission = gridMissions.GetSelectedBoundRowItem(Of Mission)()
		' A compound undo pack, titled after the mission selected in the grid, is made only for
		' two or more nodes. A single node is deleted with Nothing as its undo pack.
		If toDelete.Count > 1 Then undo = New UndoPack("Delete " & toDelete.Count & " items from " & currMission.GetTypeAndIDString(), ICompoundUndoable.BehaviorType.Sequential)
		For Each n In toDelete
			n.DeleteEntity(undo)
		Next
	End Sub
#End Region

#Region " Drag Button Operators "

	Private Sub tsbAnd_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbAnd.MouseMove
		' A left-button move over a toolbar button starts a drag carrying a new drop rep of the
		' given type. The other three buttons do the same with their own types.
		If e.Button = MouseButtons.Left Then PerformDragDrop(Of AndNode, AndNodeDropRep)(tsbAnd)
	End Sub
	Private Sub tsbOr_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbOr.MouseMove
		If e.Button = MouseButtons.Left Then PerformDragDrop(Of OrNode, OrNodeDropRep)(tsbOr)
	End Sub
	Private Sub tsbMofN_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbMofN.MouseMove
		If e.Button = MouseButtons.Left Then PerformDragDrop(Of MofNNode, MofNNodeDropRep)(tsbMofN)
	End Sub
	Private Sub tsbNot_MouseMove(sender As Object, e As MouseEventArgs) Handles tsbNot.MouseMove
		If e.Button = MouseButtons.Left Then PerformDragDrop(Of NotNode, NotNodeDropRep)(tsbNot)
	End Sub
	Private Sub PerformDragDrop(Of ItemT, DropRepT)(forItem As ToolStripButton)
		' Nothing happens in a results view. The drop rep is built through its parameterless
		' constructor, and a type without one starts no drag. The data travels under the
		' "DropNode" format that gvMain_DragOver and gvMain_DragDrop read.
		If Not IsResultsDiagram Then
			Dim ctor As System.Reflection.ConstructorInfo = GetType(DropRepT).GetConstructor(Type.EmptyTypes)
			If ctor IsNot Nothing Then
				Dim data As DropRepT = CType(ctor.Invoke({}), DropRepT)
				' From the button's tool strip: Mono's ToolStripItem.DoDragDrop starts no drag.
				forItem.GetCurrentParent().DoDragDrop(New DataObject("DropNode", data), DragDropEffects.Copy Or DragDropEffects.Link)
			End If
		End If
	End Sub

#End Region

#Region " Drag Nodes "

	Private Sub gvMain_DragDrop(sender As Object, e As DragEventArgs) Handles gvMain.DragDrop
		' A single rep under "DropNode" is dropped without a compound undo pack. A list under
		' "DropNodes" is dropped in order into one sequential pack, so one undo reverts the whole
		' drop. Either kind requests a rebuild.
		Dim dropRep As MissionNodeDropRep = TryCast(e.Data.GetData("DropNode"), MissionNodeDropRep)

		If dropRep IsNot Nothing Then
			dropRep.DoDrop(Me, e)
			NeedsGraphRebuild = True
		Else
			Dim dropReps As List(Of MissionNodeDropRep) = TryCast(e.Data.GetData("DropNodes"), List(Of MissionNodeDropRep))
			If dropReps IsNot Nothing Then
				Dim undoPack As New UndoPack("Drop multiple nodes onto mission diagram.", ICompoundUndoable.BehaviorType.Sequential)
				For Each dr As MissionNodeDropRep In dropReps
					dr.DoDrop(Me, e, undoPack)
				Next
				NeedsGraphRebuild = True
			End If
		End If
	End Sub
	Private Sub gvMain_DragOver(sender As Object, e As DragEventArgs) Handles gvMain.DragOver
		' The effect stays None unless the payload is a drop rep or a list of them. For a list,
		' only its first rep is asked, with True passed to signal that several are coming. Any
		' error in the returned log rejects the drop, and the log is shown as an HTML table in the
		' tooltip.
		e.Effect = DragDropEffects.None
		Dim dropRep As MissionNodeDropRep = TryCast(e.Data.GetData("DropNode"), MissionNodeDropRep)
		Dim dropReps As List(Of MissionNodeDropRep) = TryCast(e.Data.GetData("DropNodes"), List(Of MissionNodeDropRep))
		If dropRep IsNot Nothing OrElse dropReps IsNot Nothing Then
			Dim objAtPt As GoObject = GetObjectAtPoint(gvMain.LastInput.DocPoint)
			If dropReps IsNot Nothing Then dropRep = dropReps.FirstOrDefault()
			If dropRep IsNot Nothing Then
				Dim effectAndMsg As Pair(Of DragDropEffects, Log) = dropRep.IsDropEffectAllowed(objAtPt, e, dropReps IsNot Nothing)
				e.Effect = If(effectAndMsg.Second.HasErrors, DragDropEffects.None, UtilFuncs.GetSpecifiedEffect(e))
				SetToolTip(Common.Logging.UtilFuncs.HTMLTabularLogData(effectAndMsg.Second, False, False, 8, True))
			End If
		End If
	End Sub

#End Region

#Region " Missions Grids "
	Private Sub gridMissionFuncs_KeyDown(sender As Object, e As KeyEventArgs) Handles gridMissionFuncs.KeyDown
		' Ctrl+C copies the selected functions, and only when at least one is selected. Ctrl+V
		' pastes into the site's list and reports problems through MMPasteErrors. Delete removes
		' the selected rows, using a display name built from the type name. Paste and Delete
		' always mark the key as handled.
		Dim ctrlKey As Boolean = e.Control
		If ctrlKey AndAlso e.KeyCode = Keys.C Then
			Dim selectedNodes As IReadOnlyCollection(Of MissionFunction) = gridMissionFuncs.GetSelectedBoundRowItems(Of MissionFunction)(True)
			If selectedNodes.Count > 0 Then
				UtilFuncs.CopyItemsToClipboard(selectedNodes, "Archive", Nothing, Nothing)
				e.Handled = True
			End If
		ElseIf ctrlKey AndAlso e.KeyCode = Keys.V Then
			UtilFuncs.PasteItemsFromClipboard(mySite.MissionFunctions, gridMissionFuncs, True, "Mission Function", mySite.GetTypeAndIDString(), MMPasteErrors, mySite)
			e.Handled = True
		ElseIf e.KeyCode = Keys.Delete Then
			UtilFuncs.DeleteSelectedItems(gridMissionFuncs, mySite.MissionFunctions, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of MissionFunction)("Name")), mySite.GetTypeAndIDString(), Nothing, True)
			e.Handled = True
		End If
	End Sub

	Private Sub gridMissions_KeyDown(sender As Object, e As KeyEventArgs) Handles gridMissions.KeyDown
		' Same key handling as the mission functions grid, applied to the site's missions.
		Dim ctrlKey As Boolean = e.Control
		If ctrlKey AndAlso e.KeyCode = Keys.C Then
			Dim selectedNodes As IReadOnlyCollection(Of Mission) = gridMissions.GetSelectedBoundRowItems(Of Mission)(True)
			If selectedNodes.Count > 0 Then
				UtilFuncs.CopyItemsToClipboard(selectedNodes, "Archive", Nothing, Nothing)
				e.Handled = True
			End If
		ElseIf ctrlKey AndAlso e.KeyCode = Keys.V Then
			UtilFuncs.PasteItemsFromClipboard(mySite.Missions, gridMissions, True, "Mission", mySite.GetTypeAndIDString(), MMPasteErrors, mySite)
			e.Handled = True
		ElseIf e.KeyCode = Keys.Delete Then
			UtilFuncs.DeleteSelectedItems(gridMissions, mySite.Missions, Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.GetTypeName(Of Mission)("Name")), mySite.GetTypeAndIDString(), Nothing, True)
			e.Handled = True
		End If
	End Sub

	Private Sub gridMissions_SelChange(sender As Object, e As EventArgs) Handles gridMissions.SelChange
		' Assigning the WithEvents field moves the ChangedStringID subscription to the newly
		' selected mission, so the panel title follows renames of whichever mission is selected.
		currMission = gridMissions.GetSelectedBoundRowItem(Of Mission)()
		ResetMissionPanelText()
		NeedsGraphRebuild = True
	End Sub

	Private Sub ResetMissionPanelText()
		' For example, "Diagram" with no mission selected, or "Diagram of " followed by the
		' mission's type and ID string.
		Dim text As String = "Diagram"
		If currMission IsNot Nothing Then text += " of " & currMission.GetTypeAndIDString()
		cspDiagram.Text = text
	End Sub

	Private Sub tsbMissFuncOnly_Click(sender As Object, e As EventArgs) Handles tsbMissFuncOnly.Click
		' The button's Checked state is read during the rebuild by RebuildGraph, MakeNode and
		' MakeAllNodes, so this only has to request one.
		NeedsGraphRebuild = True
	End Sub

#Region " Graphs "
	Private Function MakeNode(forNode As Collections.ITreeNode(Of Object)) As MissionDiagramNodeBase
		' Tries the logic node types first (AND, OR, M-of-N, NOT), then the node's Value as a
		' mission function, then as a load section. Anything else returns Nothing, and
		' MakeAllNodes then skips that node and its whole subtree.
		Dim asAndNode As AndNode = TryCast(forNode, AndNode)
		If asAndNode IsNot Nothing Then
			Return New AndDiagramNode(asAndNode, gvMain)
		Else
			Dim asOrNode As OrNode = TryCast(forNode, OrNode)
			If asOrNode IsNot Nothing Then
				Return New OrDiagramNode(asOrNode, gvMain)
			Else
				Dim asMofNNode As MofNNode = TryCast(forNode, MofNNode)
				If asMofNNode IsNot Nothing Then
					Return New MofNDiagramNode(asMofNNode, gvMain)
				Else
					Dim asNotNode As NotNode = TryCast(forNode, NotNode)
					If asNotNode IsNot Nothing Then
						Return New NotDiagramNode(asNotNode, gvMain)
					Else
						Dim asMF As MissionFunction = TryCast(forNode.Value, MissionFunction)
						If asMF IsNot Nothing Then
							' The statistics are Nothing when no realization is set. The last
							' argument is False in mission-function-only mode.
							Dim asMFStatistics As MissionFunctionStatistics = SiteRealization?.MissionFunctionStatistics(asMF)
							Return New MissionFunctionDiagramNode(asMF, forNode, gvMain,
																		 asMFStatistics,
																		 Not tsbMissFuncOnly.Checked)
						Else
							Dim asLS As ILoadSection = TryCast(forNode.Value, ILoadSection)
							If asLS IsNot Nothing Then
								Dim lsStats As LoadSectionStatistics = Nothing
								' Statistics are looked up through microgrid, then bus, then load
								' section realization. A missing link at any step leaves lsStats
								' as Nothing, and the node is drawn without statistics.
								If SiteRealization IsNot Nothing Then
									Dim mgReal As MicrogridRealization = SiteRealization.MicrogridRealization(asLS.Microgrid)
									Dim busReal As BusRealization = mgReal?.BusRealization(asLS.Bus)
									lsStats = busReal?.LoadSectionStatistics(asLS)
								End If
								Return New LoadSectionMissionDiagramNode(asLS, forNode, gvMain, lsStats)
							Else
								Return Nothing
							End If
						End If
					End If
				End If
			End If
		End If
	End Function
	Private Function MakeAndInstallNode(forNode As Collections.ITreeNode(Of Object)) As MissionDiagramNodeBase
		Return InstallNode(MakeNode(forNode))
	End Function
	Private Function InstallNode(forNode As MissionDiagramNodeBase) As MissionDiagramNodeBase
		' Tolerates Nothing, so MakeAndInstallNode can pass MakeNode's result straight through.
		If forNode IsNot Nothing Then gvMain.Document.Add(forNode)
		Return forNode
	End Function

	Private Sub mOfNNode_ChangedM(sender As MofNNode, args As ModifiedValueWithUndoEventArgs(Of Integer))
		' A change of M alters what the node shows, so it is reported like any property change and
		' the diagram is redrawn.
		entity_ChangedProp_ForAll(sender, args)
		NeedsGraphRebuild = True
	End Sub

	Private Sub RebuildGraph()
		' The graph is cleared first, so no selected mission leaves an empty diagram.
		ClearGraph()

		Dim mission As Mission = gridMissions.GetSelectedBoundRowItem(Of Mission)()
		If mission Is Nothing Then Exit Sub

		gvMain.Document.StartTransaction()

		' In mission-function-only mode, the tree walk starts from AllMissionFunctions. Otherwise
		' it starts from the mission's own logic tree. The mission node itself is always built
		' over mission.MissionFunctions.
		Dim topNode As AndNode = If(tsbMissFuncOnly.Checked, mission.MissionFunctions.AllMissionFunctions, mission.MissionFunctions)
		Dim masterMissionStatistics As MissionStatistics = SiteRealization?.MissionStatistics(mission)
		' An exception while building nodes leaves whatever was built so far. The transaction is
		' still finished, and the partial diagram is laid out.
		Try

			Dim masterMissNode As MissionDiagramNodeBase = InstallNode(New MissionDiagramNode(mission, mission.MissionFunctions, gvMain, masterMissionStatistics, True))


			MakeAllNodes(topNode, masterMissNode)
		Catch ex As Exception
			'Ignore errors - just don't display the diagram.
		End Try
		gvMain.Document.FinishTransaction("rebuilt")
		TreeLayout()
		' Node error logs can only be computed after the nodes exist, which is why this runs last.
		UpdateAllNodeErrorIndicators()
	End Sub
	Private Sub MakeAllNodes(bn As ITreeNode(Of Object), dn As MissionDiagramNodeBase)
		' A mission function node has no diagram children of its own tree node. Outside
		' function-only mode, the children of the function's TopNode are linked directly under the
		' function's diagram node, and TopNode itself is not drawn.
		Dim asMF As MissionFunction = TryCast(bn.Value, MissionFunction)
		If asMF IsNot Nothing Then
			If Not tsbMissFuncOnly.Checked Then MakeAllNodes(asMF.TopNode, dn)
		Else
			For Each childNode As ITreeNode(Of Object) In bn.ChildNodes
				Dim cdn As MissionDiagramNodeBase = MakeAndInstallNode(childNode)

				If cdn IsNot Nothing Then
					Dim lnk As New GoLink()
					' Each link runs from the parent's port with UserFlags 2 to the child's port
					' with UserFlags 0. The child's subtree is built only after its link is in
					' place.
					lnk.FromPort = GetPort(dn, 2)
					lnk.ToPort = GetPort(cdn, 0)
					gvMain.Document.LinksLayer.Add(lnk)

					MakeAllNodes(childNode, cdn)
				End If
			Next
		End If
	End Sub

	Private Sub TreeLayout()
		Dim view As GoView = gvMain
		If view IsNot Nothing Then
			' Centers the root icon horizontally. For example, a view 800 wide with an icon 40
			' wide gives 400 - 20 = 380, and the layout places the root at (380, 50).
			Dim midHoriz As Single = CSng((gvMain.Width / 2.0 - MissionDiagramNodeBase.ICON_SIZE.Width / 2.0))

			' A downward tree (angle 90) with 70-unit spacing, subtrees centered and children
			' sorted in descending order. Port spots are left as the nodes set them, and alternate
			' levels copy the root settings.
			Dim layout As New GoLayoutTree()
			layout.SetsPortSpot = False
			layout.SetsChildPortSpot = False
			layout.Path = GoLayoutTreePath.Destination
			layout.Arrangement = GoLayoutTreeArrangement.Vertical
			layout.ArrangementOrigin = New System.Drawing.PointF(midHoriz, 50)
			layout.ArrangementSpacing = New System.Drawing.SizeF(CSng(70), CSng(70))
			layout.Angle = 90.0F
			layout.Compaction = GoLayoutTreeCompaction.None
			layout.Alignment = GoLayoutTreeAlignment.CenterSubtrees
			layout.NodeIndent = 0.0F
			layout.Sorting = GoLayoutTreeSorting.Descending
			layout.AlternateDefaults.CopyInheritedPropertiesFrom(layout.RootDefaults)
			layout.Document = view.Document

			layout.Document.StartTransaction()

			layout.PerformLayout()

			layout.Document.FinishTransaction("Tree Layout")

			ZoomToFit()
		End If
	End Sub
	Private Sub ZoomToFit()
		gvMain.StartTransaction()
		' Bounds are recomputed from the current content so RescaleToFit sees the rebuilt graph
		' rather than the previous document size.
		gvMain.Document.Bounds = gvMain.Document.ComputeBounds()
		gvMain.RescaleToFit()
		gvMain.FinishTransaction("zoom to fit resizing document")
	End Sub

	Private Sub ClearGraph()
		' The Finally block makes EndUpdate run even if Clear throws, so the view is not left
		' suspended.
		gvMain.BeginUpdate()
		Try
			gvMain.Document.Clear()
		Finally
			gvMain.EndUpdate()
		End Try
	End Sub
	Private Function GetPort(fromNode As GoNode, id As Integer) As GoPort
		' Returns the first port whose UserFlags equals id, or Nothing. MakeAllNodes uses 2 for
		' the parent end of a link and 0 for the child end.
		For Each port As MDTGoNodePort In fromNode.Ports
			If port.UserFlags = id Then Return port
		Next
		Return Nothing
	End Function

#End Region

#End Region

#Region " Grids Handlers "

	Private Sub gvMain_MouseMove(sender As Object, e As MouseEventArgs) Handles gvMain.MouseMove
		' Tooltips are skipped while panning or when no tooltip component exists.
		If TypeOf gvMain.Tool Is GoToolPanning OrElse toolTip Is Nothing Then Exit Sub

		Dim docPt As PointF = gvMain.ConvertViewToDoc(e.Location)
		' Group boxes are included in the pick. Empty space clears the tooltip. Node tooltips are
		' shown only when no button is pressed; a press over an object leaves the tooltip
		' unchanged.
		Dim objs As IGoCollection = GetObjectsAtPoint(docPt, , , , True)

		If objs.Count = 0 Then
			SetToolTip("")
		ElseIf e.Button = MouseButtons.None Then
			Dim firstObj = objs.First()
			If Not PutTooltipOnNode(firstObj, e.Location) Then SetToolTip("")
		End If
	End Sub

#Region " Microgrid Sections "

	Private Sub gridMissions_MouseMove(sender As Object, e As MouseEventArgs) Handles gridMissions.MouseMove
		' The header tooltip is handled on the grid itself, and the control-level tooltip is then
		' always cleared.
		C1Common.UtilFuncs.HandleAllToolTip(gridMissions, MISS_PROP_DESC, toolTip,
																	  13, e, True, False, True, 8, True)
		If toolTip IsNot Nothing Then SetToolTip("")
	End Sub
	Private Sub gridMissionFuncs_MouseMove(sender As Object, e As MouseEventArgs) Handles gridMissionFuncs.MouseMove
		' A False return from HandleAllToolTip means no header tooltip was shown. A left-button
		' move then starts a drag of the selection: several rows as a list under "DropNodes", one
		' row under "DropNode", matching what gvMain_DragOver and gvMain_DragDrop read. Otherwise
		' both tooltips are cleared.
		If Not C1Common.UtilFuncs.HandleAllToolTip(gridMissionFuncs, MISS_FUNC_PROP_DESC, toolTip,
																		13, e, True, False, True, 8, True) Then
			Dim selMissFuncs As IReadOnlyCollection(Of MissionFunction) = gridMissionFuncs.GetSelectedBoundRowItems(Of MissionFunction)(True)
			Dim numSel As Integer = If(Common.Collections.UtilFuncs.IsNullOrEmpty(selMissFuncs), 0, selMissFuncs.Count)

			If numSel > 1 AndAlso e.Button = MouseButtons.Left Then
				Dim dropReps As New Collections.List(Of MissionNodeDropRep)(selMissFuncs.Count)
				For Each mf As MissionFunction In selMissFuncs
					dropReps.Add(New MissionFunctionNodeDropRep(mf))
				Next

				gridMissionFuncs.DoDragDrop(New DataObject("DropNodes", dropReps), DragDropEffects.Copy Or DragDropEffects.Link)
			ElseIf numSel = 1 AndAlso e.Button = MouseButtons.Left Then
				gridMissionFuncs.DoDragDrop(New DataObject("DropNode", New MissionFunctionNodeDropRep(selMissFuncs.First())),
									  DragDropEffects.Copy Or DragDropEffects.Link)
			Else
				If toolTip IsNot Nothing Then
					SetToolTip("")
					toolTip.SetToolTip(gridMissionFuncs, "")
				End If
			End If
		End If
	End Sub
	Private Sub gridLoadSections_MouseMove(sender As Object, e As MouseEventArgs) Handles gridLoadSections.MouseMove
		' Same drag logic as the mission functions grid, carrying load section drop reps.
		If Not C1Common.UtilFuncs.HandleAllToolTip(gridLoadSections, LS_PROP_DESC, toolTip,
																		13, e, True, False, True, 8, True) Then
			Dim selMissFuncs As IReadOnlyCollection(Of ILoadSection) = gridLoadSections.GetSelectedBoundRowItems(Of ILoadSection)(True)
			Dim numSel As Integer = If(Common.Collections.UtilFuncs.IsNullOrEmpty(selMissFuncs), 0, selMissFuncs.Count)

			If numSel > 1 AndAlso e.Button = MouseButtons.Left Then
				Dim dropReps As New Collections.List(Of MissionNodeDropRep)(selMissFuncs.Count)
				For Each ls As ILoadSection In selMissFuncs
					dropReps.Add(New LoadSectionNodeDropRep(ls))
				Next

				gridLoadSections.DoDragDrop(New DataObject("DropNodes", dropReps), DragDropEffects.Copy Or DragDropEffects.Link)
			ElseIf numSel = 1 AndAlso e.Button = MouseButtons.Left Then
				gridLoadSections.DoDragDrop(New DataObject("DropNode", New LoadSectionNodeDropRep(selMissFuncs.First())),
									  DragDropEffects.Copy Or DragDropEffects.Link)
			Else
				If toolTip IsNot Nothing Then
					SetToolTip("")
					toolTip.SetToolTip(gridLoadSections, "")
				End If
			End If
		End If
	End Sub
	Private Sub gridWaterJunctions_MouseMove(sender As Object, e As MouseEventArgs) Handles gridWaterJunctions.MouseMove
		' Same drag logic again, carrying water load drop reps for the selected junctions.
		If Not C1Common.UtilFuncs.HandleAllToolTip(gridWaterJunctions, WJ_PROP_DESC, toolTip,
																		13, e, True, False, True, 8, True) Then
			Dim selWJs As IReadOnlyCollection(Of WaterJunction) = gridWaterJunctions.GetSelectedBoundRowItems(Of WaterJunction)(True)
			Dim numSel As Integer = If(Common.Collections.UtilFuncs.IsNullOrEmpty(selWJs), 0, selWJs.Count)

			If numSel > 1 AndAlso e.Button = MouseButtons.Left Then
				Dim dropReps As New Collections.List(Of MissionNodeDropRep)(selWJs.Count)
				For Each ls As WaterJunction In selWJs
					dropReps.Add(New WaterLoadNodeDropRep(ls))
				Next

				gridWaterJunctions.DoDragDrop(New DataObject("DropNodes", dropReps), DragDropEffects.Copy Or DragDropEffects.Link)
			ElseIf numSel = 1 AndAlso e.Button = MouseButtons.Left Then
				gridWaterJunctions.DoDragDrop(New DataObject("DropNode", New WaterLoadNodeDropRep(selWJs.First())),
									  DragDropEffects.Copy Or DragDropEffects.Link)
			Else
				If toolTip IsNot Nothing Then
					SetToolTip("")
					toolTip.SetToolTip(gridWaterJunctions, "")
				End If
			End If
		End If
	End Sub
#End Region

	Private Function PutTooltipOnNode(onObj As GoObject, mousePt As Point) As Boolean
		' Returns True only when a tooltip was set. A non-node object returns False, and the
		' caller then clears the tooltip.
		Dim asNode As MissionDiagramNodeBase = TryCast(onObj, MissionDiagramNodeBase)

		If asNode Is Nothing Then
			Return False
		Else
			Dim docPt As PointF = gvMain.ConvertViewToDoc(mousePt)
			' A visible error indicator under the point takes priority over the node's normal
			' tooltip, and shows the node's error log as an HTML table.
			If asNode.HasVisibleErrorIndicator AndAlso asNode(docPt) Then
				SetToolTip(Common.Logging.UtilFuncs.HTMLTabularLogData(asNode.ErrorLog, False, True, 8, True))
				Return True
			Else
				Dim toolTipStr As String = asNode.GetTooltipText(docPt, True)
				SetToolTip(toolTipStr)
				' Empty or Nothing text counts as no tooltip.
				Return Not String.IsNullOrEmpty(toolTipStr)
			End If
		End If
	End Function

#End Region


	Private Sub currMission_ChangedStringID(sender As Identified.IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles currMission.ChangedStringID
		' Raised only by the mission currently held in currMission.
		ResetMissionPanelText()
	End Sub

	Private Sub tsbZoomFull_Click(sender As Object, e As EventArgs) Handles tsbZoomFull.Click
		ScrollFullGraphIntoView()
	End Sub

	Private Sub tsbZoomSelection_Click(sender As Object, e As EventArgs) Handles tsbZoomSelection.Click
		Dim sel As GoSelection = gvMain.Selection
		' Scrolls to the bounds of the selection, with 20 units of padding; nothing happens when
		' nothing is selected.
		If sel.Count > 0 Then ScrollRectIntoView(UtilFuncs.ComputeBounds(sel), New SizeF(20, 20))
	End Sub

	Private Sub ScrollFullGraphIntoView()
		Dim doc As GoDocument = gvMain.Document
		' Nothing happens for an empty document. The padding argument is left out, so it defaults
		' to a zero SizeF.
		If doc.Count > 0 Then ScrollRectIntoView(UtilFuncs.ComputeBounds(doc))
	End Sub

	Private Sub ScrollRectIntoView(rect As RectangleF, Optional padding As SizeF = Nothing)
		_viewScrollMgr.ScrollRectIntoView(rect, padding, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
	End Sub

	Private Sub mySite_AddedModel(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.AddedModel
		' Only microgrids matter here. The load sections grid is rebound and the microgrid's buses
		' and design options are subscribed; other model types are ignored. Removal mirrors this.
		Dim asMG As Microgrid = TryCast(args.Item, Microgrid)
		If asMG IsNot Nothing Then
			RebindLoadSectionsGrid()
			AddMicrogridHandlers(asMG)
		End If
	End Sub

	Private Sub mySite_RemovedModel(sender As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySite.RemovedModel
		Dim asMG As Microgrid = TryCast(args.Item, Microgrid)
		If asMG IsNot Nothing Then
			RebindLoadSectionsGrid()
			RemoveMicrogridHandlers(asMG)
		End If
	End Sub

	Private Sub gridLoadSections_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridLoadSections.GetUnboundValue
		' Column indexes are looked up by name on every call. Only the StringID, Bus and Microgrid
		' columns get values here, and rows not bound to a load section are left alone.
		Dim nameCol As Integer = gridLoadSections.Cols("StringID").Index
		Dim busCol As Integer = gridLoadSections.Cols("Bus").Index
		Dim mgCol As Integer = gridLoadSections.Cols("Microgrid").Index
		Dim asLS As ILoadSection = gridLoadSections.GetBoundRowItem(Of ILoadSection)(e.Row)

		If asLS IsNot Nothing Then
			If e.Col = nameCol Then
				e.Value = asLS.StringID

			ElseIf e.Col = busCol Then
				e.Value = asLS.Bus

			ElseIf e.Col = mgCol Then
				e.Value = asLS.Microgrid

			End If
		End If
	End Sub

	Private Sub gridLoadSections_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridLoadSections.SetUnboundValue
		Dim nameCol As Integer = gridLoadSections.Cols("StringID").Index
		Dim asLS As ILoadSection = gridLoadSections.GetBoundRowItem(Of ILoadSection)(e.Row)

		' Only the name column is written back. A Nothing value becomes an empty string; any other
		' value goes in through ToString.
		If asLS IsNot Nothing AndAlso e.Col = nameCol Then asLS.StringID = If(e.Value Is Nothing, "", e.Value.ToString())
	End Sub
End Class
