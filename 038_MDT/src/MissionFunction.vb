' Keeps a mission's load equation as a live tree of operator nodes (AND, OR, M-of-N, NOT) whose
' leaves hold load sections, and re-raises the tree's add and remove notifications as this
' entity's own events along with undo data. For saving, and for copying to another site, the tree
' is flattened into a Tree(Of MissionNodeData) holding type names, M values and GUIDs. That flat
' tree waits in _resDat until ResolveAllReferences rebuilds live nodes by looking each GUID up on
' the site's busses, so Deserialize must come before ResolveAllReferences. Handlers on site,
' microgrid and bus events prune leaves whose load section is removed, and they add those removals
' to the caller's undo pack.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Linq

Imports Common
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Entities

Imports DRANONO

''' <summary>
''' A site entity whose load tree says which combination of load sections must be served for the
''' mission.
''' </summary>
<TypeName("mission function")>
Public Class MissionFunction : Inherits SiteEntity

  ''' <summary>
  ''' Archive key under which Serialize writes the flattened load tree and Deserialize reads it
  ''' back.
  ''' </summary>
  Private Const LOAD_TREE_TAG As String = "LoadTree"

  ''' <summary>
  ''' The load tree's AddingChild/AfterAddingChild/AddedChild/AddChildCanceled notifications,
  ''' re-raised with this entity as sender, for the root and for every nested operator node that has
  ''' been hooked.
  ''' </summary>
  Public Event AddingLoadSectionNode As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifyingTreeNodeEventArgs(Of Object))
  Public Event AfterAddingLoadSectionNode As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifyingTreeNodeEventArgs(Of Object))
  Public Event AddedLoadSectionNode As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifiedTreeNodeWithUndoEventArgs(Of Object))
  Public Event AddLoadSectionNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifyTreeNodeCanceledEventArgs(Of Object))
  ''' <summary>
  ''' Removal counterparts of the events above; they are re-raised from the same nodes.
  ''' </summary>
  Public Event RemovingLoadSectionNode As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifyingTreeNodeEventArgs(Of Object))
  Public Event AfterRemovingLoadSectionNode As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifyingTreeNodeEventArgs(Of Object))
  Public Event RemovedLoadSectionNode As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifiedTreeNodeWithUndoEventArgs(Of Object))
  Public Event RemoveLoadSectionNodeCanceled As Common.Events.UtilFuncs.EventHandler(Of MissionFunction, ModifyTreeNodeCanceledEventArgs(Of Object))

	''' <summary>
	''' Creates an entity with no site and an empty name, so no site handlers are hooked.
	''' </summary>
	Public Sub New()
		Me.New(Nothing, String.Empty)
		Me.myLoadTree.CheckForMultipleChildren = False
	End Sub

	Public Sub New(ByVal s As Site)
		Me.New(s, String.Empty)
		myLoadTree.CheckForMultipleChildren = False
	End Sub

	''' <summary>
	''' Main constructor. Each constructor leaves CheckForMultipleChildren False on the root it ends
	''' up with.
	''' </summary>
	Public Sub New(ByVal s As Site, ByVal name As String)
		MyBase.New(s, name, True, True)
		Me.myLoadTree = New AndNode()
		Me._resDat = Nothing
		Me._redoDisabled = False
		AddSiteHandlers()
		Me.myLoadTree.CheckForMultipleChildren = False
	End Sub

  ''' <summary>
  ''' Copies the entity for the copy's own site, so the branch in the next constructor that clones
  ''' the tree applies whenever that site matches mySite.
  ''' </summary>
  Public Sub New(ByVal copy As MissionFunction, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.Site, copyUID)
  End Sub

  ''' <summary>
  ''' Copies the entity for forSite. A clone can share the load sections only when both entities are
  ''' on the same site; otherwise the tree is flattened to GUIDs and rebuilt later by
  ''' ResolveAllReferences.
  ''' </summary>
  Public Sub New(ByVal copy As MissionFunction, ByVal forSite As Site, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, forSite, copyUID)
		Me.myLoadTree = New AndNode()
		Me._resDat = Nothing
		Me._redoDisabled = False
    ' Same site: the cloned tree can point at the same load sections. The clone's root is hooked
    ' through WithEvents, so only nested operator nodes need AddHandler.
    If copy.Site Is mySite Then
      Me.myLoadTree = CType(copy.myLoadTree.Clone, AndNode)
      For Each child As ITreeNode(Of Object) In CType(Me.myLoadTree, ITreeNode(Of Object)).ChildNodes
        Dim childOp As DRANONO.OperatorNode = TryCast(child, DRANONO.OperatorNode)
        If childOp IsNot Nothing Then AddAllChildNodeHandlers(childOp)
      Next
    Else 'will have to be resolved.
      ' Different site: _resDat keeps the copy's tree as GUID data, and myLoadTree stays an empty
      ' AND until it is resolved.
      _resDat = New ResolveData With {.DataTree = copy.MakeResolveDataTree()}
    End If
    AddSiteHandlers()
		Me.myLoadTree.CheckForMultipleChildren = False
  End Sub

#Region "Properties"

#Region "Load Equation"
  ''' <summary>
  ''' The load tree.
  ''' </summary>
  Private WithEvents myLoadTree As AndNode

  ''' <summary>
  ''' The live root. Edits made through it fire the tree events that this class forwards and records
  ''' for undo.
  ''' </summary>
  Public ReadOnly Property TopNode() As AndNode
    Get
      Return myLoadTree
    End Get
  End Property

  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return GetTypeName(Of MissionFunction)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Adds one load directly under the root. Because the root is an AND, the load becomes a required
  ''' term.
  ''' </summary>
  Public Function AddAndedLoad(ByVal load As ILoadSection) As AndNode
    myLoadTree.AddChild(load)
    Return myLoadTree
  End Function

  ''' <summary>
  ''' Needs at least two loads and ANDs all of them together under the root.
  ''' </summary>
  Public Function AddAndedLoads(ByVal load1 As ILoadSection, ByVal load2 As ILoadSection, ByVal ParamArray loads() As ILoadSection) As AndNode
    Return LoadNodeChildren(Of AndNode)(myLoadTree, load1, load2, loads)
  End Function

  ''' <summary>
  ''' Fills the new AND before attaching it, so toNode's AddChild reports a single insertion of the
  ''' finished subtree.
  ''' </summary>
  Public Function AddAndedLoads(ByVal toNode As DRANONO.ExpressionNode, ByVal load1 As ILoadSection, ByVal load2 As ILoadSection, ByVal ParamArray loads() As ILoadSection) As AndNode
    Dim newAndNode As AndNode = LoadNodeChildren(Of AndNode)(New AndNode(toNode), load1, load2, loads)
    toNode.AddChild(newAndNode)
    Return newAndNode
  End Function

  ''' <summary>
  ''' Places a new OR group of two or more loads under the root, where it becomes one term of the
  ''' top-level AND.
  ''' </summary>
  Public Function AddOredLoads(ByVal load1 As ILoadSection, ByVal load2 As ILoadSection, ByVal ParamArray loads() As ILoadSection) As OrNode
    Return Me.AddOredLoads(myLoadTree, load1, load2, loads)
  End Function

  Public Function AddOredLoads(ByVal toNode As DRANONO.ExpressionNode, ByVal load1 As ILoadSection, ByVal load2 As ILoadSection, ByVal ParamArray loads() As ILoadSection) As OrNode
    Dim newOrNode As OrNode = LoadNodeChildren(Of OrNode)(New OrNode(toNode), load1, load2, loads)
    toNode.AddChild(newOrNode)
    Return newOrNode
  End Function


#End Region

#End Region

  ''' <summary>
  ''' Adds this class's registered log entry prototypes after those of the base.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Needs no setup when placed on a site.
  ''' </summary>
  Public Overrides Sub Install(ByVal into As Site, Optional ByVal undos As Undoing.IUndoPack = Nothing)
    'nothing to do
  End Sub

	Private Enum ERRS
		MISSING_NODE
	End Enum

#Region "Load Tree equation"
	''' <summary>
	''' Flattened tree that is waiting to be turned back into live nodes. Deserialize sets it, and
	''' the copy constructor sets it for cross-site copies.
	''' </summary>
	Private _resDat As ResolveData

	''' <summary>
	''' Set True only around the RemoveSelf call in the cascade removal, so the undo entry built in
	''' myLoadTree_RemovedChild during that call gets redo disabled.
	''' </summary>
	Private _redoDisabled As Boolean

	''' <summary>
	''' Holds the flattened tree between loading or copying and resolution.
	''' </summary>
	Private Class ResolveData
		Public DataTree As New Tree(Of MissionNodeData)
	End Class

	''' <summary>
	''' Flattens myLoadTree beneath a dummy "AndNode" that stands in for the root, so only the
	''' root's children are written out. For example, a root holding A and OR(B,C) becomes
	''' AndNode{LoadSection A, OrNode{LoadSection B, LoadSection C}}, with each load identified by
	''' its GUID.
	''' </summary>
	Private Function MakeResolveDataTree() As Tree(Of MissionNodeData)
    Dim into As New Tree(Of MissionNodeData)
    Dim topData As New MissionNodeData With {.NodeType = "AndNode", .M = 0, .GUID = Guid.Empty} 'This is a dummy top node
    Dim mainTop As ITreeNode(Of MissionNodeData) = into.AddChild(topData)
		MakeNodes(Me.myLoadTree, mainTop)
		Return (into)
	End Function

	''' <summary>
	''' Depth-first copy. When MakeNode returns an empty pair, recursion stops and that node's whole
	''' subtree is left out.
	''' </summary>
	Private Shared Sub MakeNodes(ByVal from As ITreeNode(Of Object), ByVal into As ITreeNode(Of MissionNodeData))
		For Each child As ITreeNode(Of Object) In from
			Dim newParentChildPair As Pair(Of ITreeNode(Of Object), ITreeNode(Of MissionNodeData)) = MakeNode(child, into)
			If newParentChildPair.First IsNot Nothing Then MakeNodes(newParentChildPair.First, newParentChildPair.Second)
		Next
	End Sub

  ''' <summary>
  ''' An expression node records its TypeName and its M, with an empty GUID. A load section leaf
  ''' records its TypeName and GUID with M = 0. Any other node yields Nothing.
  ''' </summary>
  Private Shared Function MakeNode(ByVal from As ITreeNode(Of Object), ByVal into As ITreeNode(Of MissionNodeData)) As Pair(Of ITreeNode(Of Object), ITreeNode(Of MissionNodeData))
    Dim exprNode As DRANONO.ExpressionNode = TryCast(from, DRANONO.ExpressionNode)
    If exprNode IsNot Nothing Then
      Return(MakePair(from, into.AddChild(New MissionNodeData With {.NodeType = exprNode.TypeName, .M = M(exprNode), .GUID = Guid.Empty})))
    End If

		Dim toRet As Pair(Of ITreeNode(Of Object), ITreeNode(Of MissionNodeData))
		Dim loadSec As ILoadSection = TryCast(from.Value, ILoadSection)
    If loadSec IsNot Nothing Then
      toRet = MakePair(from, into.AddChild(New MissionNodeData With {.NodeType = loadSec.TypeName, .M = 0, .GUID = loadSec.GUID}))
    Else
      toRet = Nothing
    End If
		Return toRet
	End Function

  ''' <summary>
  ''' Only M-of-N nodes carry an M; for every other operator 0 is written.
  ''' </summary>
  Private Shared Function M(ByVal en As DRANONO.ExpressionNode) As Integer
    Dim mofn As DRANONO.MofNNode = TryCast(en, DRANONO.MofNNode)
    If mofn IsNot Nothing Then
      Return mofn.M
    Else
      Return 0
    End If
  End Function

	''' <summary>
	''' Rebuilds the live tree from _resDat. It expects the dummy top written by MakeResolveDataTree
	''' to be the first child of the data tree. Assigning the WithEvents field moves this class's
	''' Handles handlers onto the new root.
	''' </summary>
	Private Sub ResolveMFTreeReferences()
    If _resDat Is Nothing Then Exit Sub
    If _resDat.DataTree Is Nothing Then Exit Sub
    Dim dummyTop As ITreeNode(Of MissionNodeData) = _resDat.DataTree.ChildNodes(0) 'Get rid of the dummy AndNode
    Dim parent As MissionNodeData = dummyTop.Value
    Me.myLoadTree = New AndNode() With {.CheckForMultipleChildren = False}
    ReadAndInstallNodes(dummyTop, Me.myLoadTree)
	End Sub

  ''' <summary>
  ''' Installs each child of the data node under the given live node. Operator nodes are then filled
  ''' recursively, while load leaves and unknown types are not descended into.
  ''' </summary>
  Private Sub ReadAndInstallNodes(ByVal fromNode As ITreeNode(Of MissionNodeData), ByVal into As ITreeNode(Of Object))
    Dim change As ValueTuple(Of ITreeNode(Of Object), Boolean)
    For Each newChild As ITreeNode(Of MissionNodeData) In fromNode
      change = ReadNode(newChild)
      If change.Item1 IsNot Nothing Then into.AddChild(change.Item1)
      If change.Item2 Then ReadAndInstallNodes(newChild, change.Item1)
    Next
  End Sub

  ''' <summary>
  ''' Maps a stored type name back to a node. A load section becomes an undoable leaf that holds the
  ''' section found by GUID, which is Nothing if the lookup fails. An M-of-N node gets its saved M
  ''' back. Unknown names return Nothing and are skipped by the caller.
  ''' </summary>
  Private Function ReadNode(ByVal fromNode As ITreeNode(Of MissionNodeData)) As ValueTuple(Of ITreeNode(Of Object), Boolean)
    Dim nodeTypeS As String = fromNode.Value.NodeType
    If nodeTypeS = GetTypeName(Of LoadSection)("Name") Then
      Dim id As Guid = fromNode.Value.GUID
      Dim ls As ILoadSection = Me.ResolveLoadSection(id)
      Dim toRet As New ObservableTreeNodeWithUndo(Of Object)
      toRet.Value = CType(ls, Object)
      Return ValueTuple.Create(CType(toRet, ITreeNode(Of Object)), False)
    End If
    If nodeTypeS = GetTypeName(Of AndNode)("Name") Then Return ValueTuple.Create(CType(New AndNode(), ITreeNode(Of Object)), True)
    If nodeTypeS = GetTypeName(Of OrNode)("Name") Then Return ValueTuple.Create(CType(New OrNode(), ITreeNode(Of Object)), True)
    If nodeTypeS = GetTypeName(Of MofNNode)("Name") Then Return ValueTuple.Create(CType(New MofNNode(fromNode.Value.M), ITreeNode(Of Object)), True)
    If nodeTypeS = GetTypeName(Of NotNode)("Name") Then Return ValueTuple.Create(CType(New NotNode(), ITreeNode(Of Object)), True)
		Return ValueTuple.Create(Of ITreeNode(Of Object), Boolean)(Nothing, False)
	End Function

  ''' <summary>
  ''' Scans every bus of every microgrid on the site. Each bus maps the stored GUID to its local ID
  ''' before the lookup, and the first bus holding that ID wins. Busses without load sections are
  ''' skipped before ResolveID.
  ''' </summary>
  Private Function ResolveLoadSection(ByVal id As Guid) As ILoadSection
    Dim actualID As Guid
    Dim loadSec As ILoadSection = Nothing
    For Each mg As Microgrid In Me.mySite.Microgrids
      For Each aBus As Bus In mg.Busses
        If aBus.LoadSections.Count = 0 Then Continue For
        actualID = aBus.ResolveID(id)
        If aBus.LoadSections.TryGetItem(actualID, loadSec) Then Return loadSec
      Next
    Next
    Return Nothing
  End Function


#End Region

#Region "Serialization"

  ''' <summary>
  ''' Writes the flattened tree only when it is not empty, so an archive without a load tree is
  ''' possible and Deserialize must cope with the missing tag.
  ''' </summary>
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Serialization.IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    If Not IsNullOrEmpty(Me.MakeResolveDataTree()) Then _
      into.AddObject(LOAD_TREE_TAG, Me.MakeResolveDataTree)
    Return errLog
  End Function

  ''' <summary>
  ''' Only stores the data tree here. Live nodes are built in ResolveAllReferences, once the site's
  ''' load sections can be looked up.
  ''' </summary>
  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    Me._resDat = New ResolveData With {.DataTree = Common.Serialization.UtilFuncs.ExtractObject(Of Tree(Of MissionNodeData))(from, LOAD_TREE_TAG, Nothing, Nothing, StringID, "No Loads")}
    Return errLog
  End Function

  ''' <summary>
  ''' The base references resolve first, then the load tree is rebuilt against the site.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    Me.ResolveMFTreeReferences()
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    Return errLog
  End Function

#End Region


	''' <summary>
	''' Runs the tree's own usability check first, then walks every node so water junctions can
	''' report missing demands.
	''' </summary>
	Public Overrides Function VerifyUsability(Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log

		errLog = MyBase.VerifyUsability(errLog)
		Me.myLoadTree.VerifyUsability(Me, errLog)
		TestAllNodes(Me.myLoadTree, errLog)
		Return (errLog)
	End Function

	''' <summary>
	''' Depth-first walk. When a node holds a water junction it is checked and its children are not
	''' visited.
	''' </summary>
	Private Shared Sub TestAllNodes(ByVal ofNode As ITreeNode(Of Object), ByVal errLog As Log)
		Dim nodeValue As Object = ofNode.Value
		If nodeValue IsNot Nothing Then
			Dim wj As WaterJunction = TryCast(nodeValue, WaterJunction)
			If wj IsNot Nothing Then
				wj.CheckHasDemandsForMission(errLog)
				Return
			End If
		End If
		For Each child As ITreeNode(Of Object) In ofNode
			TestAllNodes(child, errLog)
		Next
  End Sub

#Region "Site Events"

  ''' <summary>
  ''' Does nothing without a site. Otherwise it hooks every microgrid, and through each one every
  ''' bus, so that later removals prune the tree.
  ''' </summary>
  Private Sub AddSiteHandlers()
    If Me.mySite Is Nothing Then Return
    For Each mg As Microgrid In Me.mySite.Microgrids
      AddMicrogridHandlers(mg)
    Next
  End Sub

  ''' <summary>
  ''' Unlike AddSiteHandlers, it has no guard for a missing site, so mySite must be set.
  ''' </summary>
  Private Sub RemoveSiteHandlers()
    For Each mg As Microgrid In Me.mySite.Microgrids
      RemoveMicrogridHandlers(mg)
    Next
  End Sub

  ''' <summary>
  ''' Hooks microgrids added after construction, so removals of their busses and sections are seen
  ''' too.
  ''' </summary>
  Private Sub mySite_AddedMicrogrid(ByVal s As DRANONO.SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.AddedModel
    Dim mg As Microgrid = TryCast(args.Item, Microgrid)
    If mg IsNot Nothing Then AddMicrogridHandlers(mg)
  End Sub

  Private Sub AddMicrogridHandlers(ByVal mg As Microgrid)
    AddHandler mg.AddedBus, AddressOf Me.mg_AddedBus
    AddHandler mg.RemovedBus, AddressOf Me.mg_RemovedBus
    For Each b As Bus In mg.Busses
      AddBusHandlers(b)
    Next
  End Sub

  Private Sub RemoveMicrogridHandlers(ByVal mg As Microgrid)
    RemoveHandler mg.AddedBus, AddressOf Me.mg_AddedBus
    RemoveHandler mg.RemovedBus, AddressOf Me.mg_RemovedBus
    For Each b As Bus In mg.Busses
      RemoveBusHandlers(b)
    Next
  End Sub

  ''' <summary>
  ''' Only load section removal is watched at bus level. Added sections don't change the tree until
  ''' a node refers to them.
  ''' </summary>
  Private Sub AddBusHandlers(ByVal b As Bus)
    AddHandler b.RemovedLoadSection, AddressOf Me.bus_RemovedLoadSection
  End Sub

  Private Sub RemoveBusHandlers(ByVal b As Bus)
    RemoveHandler b.RemovedLoadSection, AddressOf Me.bus_RemovedLoadSection
  End Sub

  ''' <summary>
  ''' Models other than microgrids are ignored.
  ''' </summary>
  Private Sub mySite_RemovedMicrogrid(ByVal s As DRANONO.SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.RemovedModel
    Dim mg As Microgrid = TryCast(args.Item, Microgrid)
    If mg IsNot Nothing Then OnMicrogridRemoved(mg, args.UndoPack)
  End Sub

  ''' <summary>
  ''' Collects the prunings for every bus of the microgrid into one sequential pack, then adds that
  ''' pack to the caller's pack, so one undo restores them together. The undos argument must not be
  ''' Nothing.
  ''' </summary>
  Private Sub OnMicrogridRemoved(ByVal mg As Microgrid, ByVal undos As IUndoPack)
    If mg Is Nothing Then Return
    Dim myUndos As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
    For Each b As Bus In mg.Busses
      OnBusRemoved(b, myUndos)
    Next
    undos.Add(myUndos)
    RemoveMicrogridHandlers(mg)
  End Sub

  Private Sub mg_RemovedBus(ByVal mg As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Bus))
    OnBusRemoved(args.Item, args.UndoPack)
  End Sub

  Private Sub mg_AddedBus(ByVal mg As Microgrid, ByVal args As ModifiedListWithUndoEventArgs(Of Bus))
    AddBusHandlers(args.Item)
  End Sub

  ''' <summary>
  ''' Prunes the tree for each section on the bus, then unhooks the bus so no further events arrive
  ''' from it.
  ''' </summary>
  Private Sub OnBusRemoved(ByVal b As Bus, ByVal undos As IUndoPack)
    If b Is Nothing Then Return
    For Each ls As ILoadSection In b.LoadSections
      OnLoadSectionRemoved(ls, undos)
    Next
    RemoveBusHandlers(b)
  End Sub

  Private Sub bus_RemovedLoadSection(ByVal b As Bus, ByVal args As ModifiedListWithUndoEventArgs(Of ILoadSection))
    OnLoadSectionRemoved(args.Item, args.UndoPack)
  End Sub

  Private Sub OnLoadSectionRemoved(ByVal ls As ILoadSection, ByVal undos As IUndoPack)
    OnLoadSectionRemoved(Me.myLoadTree, ls, undos)
  End Sub

  ''' <summary>
  ''' Matches leaves by reference. Matches are collected first and removed afterwards, because
  ''' removing while enumerating ChildNodes would change the collection. The walk then descends into
  ''' the children that remain. For example, removing A from AND{A, OR{A,B}} leaves AND{OR{B}}.
  ''' </summary>
  Private Sub OnLoadSectionRemoved(ByVal searchIn As ITreeNode(Of Object), ByVal ls As ILoadSection, ByVal undos As IUndoPack)
    Dim toRemove As New List(Of ITreeNode(Of Object))(searchIn.ChildNodes.Count)
    For Each child As ITreeNode(Of Object) In searchIn.ChildNodes
      If TryCast(child.Value, ILoadSection) Is ls Then toRemove.Add(child)
    Next
    Dim undoableSelf As ITreeNodeWithUndo(Of Object)
    For Each child As ITreeNode(Of Object) In toRemove
      undoableSelf = TryCast(child, ITreeNodeWithUndo(Of Object))
      If undoableSelf IsNot Nothing Then
        ' Undoable nodes record their removal in the caller's pack, with redo disabled through
        ' _redoDisabled. Other nodes are removed with no undo.
        Me._redoDisabled = True
        undoableSelf.RemoveSelf(undos)
        Me._redoDisabled = False
      Else
        child.RemoveSelf()
      End If
    Next
    For Each child As ITreeNode(Of Object) In searchIn.ChildNodes
      OnLoadSectionRemoved(child, ls, undos)
    Next
  End Sub

#End Region

#Region "Event Handlers/Handling"

  ''' <summary>
  ''' The removal context is built only when AddingLoadSectionNode has a subscriber. The root
  ''' reaches this handler through Handles, and nested operator nodes reach it through AddHandler.
  ''' </summary>
  Private Sub myLoadTree_AddingChild(ByVal sender As ITreeNode(Of Object), ByVal args As ModifyingTreeNodeEventArgs(Of Object)) Handles myLoadTree.AddingChild
    If AddingLoadSectionNodeEvent Is Nothing Then Exit Sub
    args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Me, GetNodeText(args.Item))
    RaiseEvent AddingLoadSectionNode(Me, args)
  End Sub

  Private Sub myLoadTree_AfterAddingChild(ByVal sender As ITreeNode(Of Object), ByVal args As ModifyingTreeNodeEventArgs(Of Object)) Handles myLoadTree.AfterAddingChild
    RaiseEvent AfterAddingLoadSectionNode(Me, args)
  End Sub

  ''' <summary>
  ''' Hooks a newly added operator subtree, so edits deeper in it are also forwarded.
  ''' AddedLoadSectionNode is raised only when an undo pack was created.
  ''' </summary>
  Private Sub myLoadTree_AddedChild(ByVal sender As ITreeNode(Of Object), ByVal args As ModifiedTreeNodeEventArgs(Of Object)) Handles myLoadTree.AddedChild
    MyBase.RaisePropertyChanged("MissionFunctions")
    Dim undos As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableTreeNodeInsert(Of Object)(args, Me.GetTypeAndIDString, Function(n As ITreeNode(Of Object)) GetNodeText(n), "")
    Dim opNode As DRANONO.OperatorNode = TryCast(args.Item, DRANONO.OperatorNode)
    If opNode IsNot Nothing Then
      AddAllChildNodeHandlers(opNode)
    End If
    If undos IsNot Nothing Then RaiseEvent AddedLoadSectionNode(Me, New ModifiedTreeNodeWithUndoEventArgs(Of Object)(args, undos))
  End Sub

  Private Sub myLoadTree_AddChildCanceled(ByVal sender As ITreeNode(Of Object), ByVal args As ModifyTreeNodeCanceledEventArgs(Of Object)) Handles myLoadTree.AddChildCanceled
    RaiseEvent AddLoadSectionNodeCanceled(Me, args)
  End Sub

  Private Sub myLoadTree_RemovingChild(ByVal sender As ITreeNode(Of Object), ByVal args As ModifyingTreeNodeEventArgs(Of Object)) Handles myLoadTree.RemovingChild
    If RemovingLoadSectionNodeEvent Is Nothing Then Exit Sub
    args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Me, GetNodeText(args.Item))
    RaiseEvent RemovingLoadSectionNode(Me, args)
  End Sub

  Private Sub myLoadTree_AfterRemovingChild(ByVal sender As ITreeNode(Of Object), ByVal args As ModifyingTreeNodeEventArgs(Of Object)) Handles myLoadTree.AfterRemovingChild
    RaiseEvent AfterRemovingLoadSectionNode(Me, args)
  End Sub

  ''' <summary>
  ''' Applies _redoDisabled to the new undo entry and unhooks the removed operator subtree, so nodes
  ''' outside the tree no longer report here.
  ''' </summary>
  Private Sub myLoadTree_RemovedChild(ByVal sender As ITreeNode(Of Object), ByVal args As ModifiedTreeNodeEventArgs(Of Object)) Handles myLoadTree.RemovedChild
    MyBase.RaisePropertyChanged("MissionFunctions")
    Dim undoData As ValueTuple(Of IUndoPack, IUndoable) = Common.Entities.UtilFuncs.CreateUndoableTreeNodeRemove(Of Object)(args, Me.GetTypeAndIDString, Function(n As ITreeNode(Of Object)) GetNodeText(n), "")
    Dim undos As IUndoPack = undoData.Item1
    Dim undo As IUndoable = undoData.Item2
    If undo IsNot Nothing Then undo.Disabled(IUndoable.Action.Redo) = _redoDisabled
    Dim opNode As DRANONO.OperatorNode = TryCast(args.Item, DRANONO.OperatorNode)
    If opNode IsNot Nothing Then
      RemoveAllChildNodeHandlers(opNode)
    End If
    If undos IsNot Nothing Then RaiseEvent RemovedLoadSectionNode(Me, New ModifiedTreeNodeWithUndoEventArgs(Of Object)(args, undos))
  End Sub

  Private Sub myLoadTree_RemoveChildCanceled(ByVal sender As ITreeNode(Of Object), ByVal args As ModifyTreeNodeCanceledEventArgs(Of Object)) Handles myLoadTree.RemoveChildCanceled
    RaiseEvent RemoveLoadSectionNodeCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Recursively hooks this operator node and every nested operator node to the same handlers used
  ''' for the root.
  ''' </summary>
  Private Sub AddAllChildNodeHandlers(ByVal opNode As DRANONO.OperatorNode)
    AddHandler opNode.AddingChild, AddressOf Me.myLoadTree_AddingChild
    AddHandler opNode.AfterAddingChild, AddressOf Me.myLoadTree_AfterAddingChild
    AddHandler opNode.AddedChild, AddressOf Me.myLoadTree_AddedChild
    AddHandler opNode.AddChildCanceled, AddressOf Me.myLoadTree_AddChildCanceled
    AddHandler opNode.RemovingChild, AddressOf Me.myLoadTree_RemovingChild
    AddHandler opNode.AfterRemovingChild, AddressOf Me.myLoadTree_AfterRemovingChild
    AddHandler opNode.RemovedChild, AddressOf Me.myLoadTree_RemovedChild
    AddHandler opNode.RemoveChildCanceled, AddressOf Me.myLoadTree_RemoveChildCanceled
    For Each child As ITreeNode(Of Object) In CType(opNode, ITreeNode(Of Object)).ChildNodes
      Dim childOp As DRANONO.OperatorNode = TryCast(child, DRANONO.OperatorNode)
      If childOp IsNot Nothing Then AddAllChildNodeHandlers(childOp)
    Next
  End Sub

  ''' <summary>
  ''' Mirror of AddAllChildNodeHandlers; it unhooks the whole subtree.
  ''' </summary>
  Private Sub RemoveAllChildNodeHandlers(ByVal opNode As DRANONO.OperatorNode)
    RemoveHandler opNode.AddingChild, AddressOf Me.myLoadTree_AddingChild
    RemoveHandler opNode.AfterAddingChild, AddressOf Me.myLoadTree_AfterAddingChild
    RemoveHandler opNode.AddedChild, AddressOf Me.myLoadTree_AddedChild
    RemoveHandler opNode.AddChildCanceled, AddressOf Me.myLoadTree_AddChildCanceled
    RemoveHandler opNode.RemovingChild, AddressOf Me.myLoadTree_RemovingChild
    RemoveHandler opNode.AfterRemovingChild, AddressOf Me.myLoadTree_AfterRemovingChild
    RemoveHandler opNode.RemovedChild, AddressOf Me.myLoadTree_RemovedChild
    RemoveHandler opNode.RemoveChildCanceled, AddressOf Me.myLoadTree_RemoveChildCanceled
    For Each child As ITreeNode(Of Object) In CType(opNode, ITreeNode(Of Object)).ChildNodes
      Dim childOp As DRANONO.OperatorNode = TryCast(child, DRANONO.OperatorNode)
      If childOp IsNot Nothing Then RemoveAllChildNodeHandlers(childOp)
    Next
  End Sub

#End Region

  ''' <summary>
  ''' Adds load1, load2 and then the rest in order, and returns the same node.
  ''' </summary>
  Private Shared Function LoadNodeChildren(Of NodeT As ExpressionNode)(ByVal toNode As NodeT, ByVal load1 As ILoadSection, ByVal load2 As ILoadSection, ByVal ParamArray loads() As ILoadSection) As NodeT
    toNode.AddChild(load1)
    toNode.AddChild(load2)
    toNode.AddChildren(loads)
    Return toNode
  End Function

#Region "Reading"

  ''' <summary>
  ''' A load leaf shows its type and ID, and an operator shows its type name in quotes with each
  ''' word capitalized. Any other node shows its value's ToString, or Nothing when it has no value.
  ''' </summary>
  Private Function GetNodeText(ByVal n As ITreeNode(Of Object)) As String
    Dim loadSec As ILoadSection = TryCast(n.Value, ILoadSection)
    If loadSec IsNot Nothing Then Return loadSec.GetTypeAndIDString
    Dim exprNode As ExpressionNode = TryCast(n, ExpressionNode)
    If exprNode IsNot Nothing Then Return """" & Common.Util.UtilFuncs.EachWordUpper(exprNode.TypeName) & """"
    Return n.Value?.ToString
  End Function

#End Region

#Region "Cloning"

  ''' <summary>
  ''' Copies for the same site, so the clone shares the load sections through a cloned tree.
  ''' </summary>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New MissionFunction(Me, copyUID)
  End Function

  ''' <summary>
  ''' A clone for another site gets its tree back only after ResolveAllReferences runs on it.
  ''' </summary>
  Public Overloads Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
    Return New MissionFunction(Me, forSite, copyUID)
  End Function

#End Region

#Region "Equality"

  ''' <summary>
  ''' Delegates to operator =, after the reference and type checks.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As MissionFunction = TryCast(obj, MissionFunction)
    If other Is Nothing Then Return False
    Return Me = other
  End Function

  ''' <summary>
  ''' Requires base equality under the GUID map and then the same tree structure, comparing node
  ''' values with FixedEqualityComparer(Of Object).TRUE_INSTANCE.
  ''' </summary>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim mfOther As MissionFunction = TryCast(other, MissionFunction)
    If mfOther Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    Return Me.myLoadTree.Equals(mfOther.myLoadTree, FixedEqualityComparer(Of Object).TRUE_INSTANCE)
  End Function

  ''' <summary>
  ''' Same as above, except base equality ignores GUIDs.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim mfOther As MissionFunction = TryCast(other, MissionFunction)
    If mfOther Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Return Me.myLoadTree.Equals(mfOther.myLoadTree, FixedEqualityComparer(Of Object).TRUE_INSTANCE)
  End Function

  ''' <summary>
  ''' The reference check covers two Nothing operands. After that, Entity equality is checked,
  ''' followed by tree equality.
  ''' </summary>
  Public Shared Operator =(ByVal o1 As MissionFunction, ByVal o2 As MissionFunction) As Boolean
    If o1 Is o2 Then Return True
    If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
    Return o1.myLoadTree.Equals(o2.myLoadTree, FixedEqualityComparer(Of Object).TRUE_INSTANCE)
  End Operator

  Public Shared Operator <>(ByVal o1 As MissionFunction, ByVal o2 As MissionFunction) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region

#Region "To String"

#Region "Constants/Statics"
  ''' <summary>
  ''' Log entry manager keyed by this type. GetEntryPrototypes and RegisterAllLogEntries use it.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MissionFunction), False)

  ''' <summary>
  ''' Registers the base Entity entries before this class's own.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub
#End Region

  ''' <summary>
  ''' Returns a string that represents the current object.
  ''' </summary>
  ''' <returns>A string that represents the current object.</returns>
  Public Overrides Function ToString() As String
    ' Appends the tree's equation to StringID, wrapped in parentheses when the root says it needs
    ' them.
    Dim before As String = If(myLoadTree.RequiresParens, "(", "")
    Dim after As String = If(myLoadTree.RequiresParens, ")", "")
    Return Me.StringID & before & myLoadTree.WriteEquation.ToString & after
  End Function

#End Region


End Class
