Imports Common
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Entities
Imports Common.Entities.UtilFuncs
Imports Common.Events
Imports Common.Databinding
Imports Common.Databinding.UtilFuncs
Imports Common.Identified
Imports Common.Reflection.UtilFuncs
Imports Common.Serialization
Imports Common.Serialization.UtilFuncs
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Logging
Imports DRANONO

''' <summary>A class to represent a mission.</summary>
<Common.Util.TypeName("mission")>
Public Class Mission
  Inherits SiteEntity

#Region "Events"

  ''' <summary>
  ''' An event raised when the priority of this mission is about to be changed.
  ''' </summary>
  Public Event ChangingPriority As Events.UtilFuncs.EventHandler(Of Mission, ModifyingValueEventArgs(Of Integer))
  ''' <summary>
  ''' An event raised immediately after the priority of this mission has been changed.
  ''' </summary>
  Public Event AfterChangingPriority As Events.UtilFuncs.EventHandler(Of Mission, ModifyingValueEventArgs(Of Integer))
  ''' <summary>
  ''' An event raised when the priority of this mission has been changed.
  ''' </summary>
  Public Event ChangedPriority As Events.UtilFuncs.EventHandler(Of Mission, ModifiedValueWithUndoEventArgs(Of Integer))
  ''' <summary>
  ''' An event raised when changing the priority of this mission has been canceled.
  ''' </summary>
  Public Event ChangePriorityCanceled As Events.UtilFuncs.EventHandler(Of Mission, ModifyValueCanceledEventArgs(Of Integer))

  ''' <summary>
  ''' An event raised when a mission function node is about to be added to this mission.
  ''' </summary>
  Public Event AddingMissionFunctionNode As Events.UtilFuncs.EventHandler(Of Mission, ModifyingTreeNodeEventArgs(Of Object))
  ''' <summary>
  ''' An event raised immediately after a mission function node has been added to this mission.
  ''' </summary>
  Public Event AfterAddingMissionFunctionNode As Events.UtilFuncs.EventHandler(Of Mission, ModifyingTreeNodeEventArgs(Of Object))
  ''' <summary>
  ''' An event raised when a mission function node has been added to this mission.
  ''' </summary>
  Public Event AddedMissionFunctionNode As Events.UtilFuncs.EventHandler(Of Mission, ModifiedTreeNodeWithUndoEventArgs(Of Object))
  ''' <summary>
  ''' An event raised when adding a mission function node to this mission has been canceled.
  ''' </summary>
  Public Event AddMissionFunctionNodeCanceled As Events.UtilFuncs.EventHandler(Of Mission, ModifyTreeNodeCanceledEventArgs(Of Object))

  ''' <summary>
  ''' An event raised when a mission function node is about to be removed from this mission.
  ''' </summary>
  Public Event RemovingMissionFunctionNode As Events.UtilFuncs.EventHandler(Of Mission, ModifyingTreeNodeEventArgs(Of Object))
  ''' <summary>
  ''' An event raised immediately after a mission function node has been removed from this mission.
  ''' </summary>
  Public Event AfterRemovingMissionFunctionNode As Events.UtilFuncs.EventHandler(Of Mission, ModifyingTreeNodeEventArgs(Of Object))
  ''' <summary>
  ''' An event raised when a mission function node has been removed from this mission.
  ''' </summary>
  Public Event RemovedMissionFunctionNode As Events.UtilFuncs.EventHandler(Of Mission, ModifiedTreeNodeWithUndoEventArgs(Of Object))
  ''' <summary>
  ''' An event raised when removing a mission function node from this mission has been canceled.
  ''' </summary>
  Public Event RemoveMissionFunctionNodeCanceled As Events.UtilFuncs.EventHandler(Of Mission, ModifyTreeNodeCanceledEventArgs(Of Object))

#End Region

#Region "Private Methods and Properties"

  ''' <summary>
  ''' The field initializer gives every mission an empty top node. Deserialization and cross-site
  ''' copies replace it once references are resolved.
  ''' </summary>
  Private WithEvents myMFTree As New AndNode()       'The internal representation of the mission (which may be just when loaded if external references cannot be resolved immediately).

  Private _priority As Integer        'The priority of this mission.

  Private Class ResolveData
    Public DataTree As New Tree(Of Pair(Of String, Guid))
  End Class
  ''' <summary>
  ''' Holds saved tree data only between loading or cross-site copying and the resolution of
  ''' references. Otherwise it is Nothing.
  ''' </summary>
  Private _resDat As ResolveData = Nothing

#Region "Handle Tree"

  'Handles being notified that a node is about to be added to a GUI displayed tree (propagating event notification to owner).
  Private Sub myMFTree_AddingChild(sender As ITreeNode(Of Object), args As ModifyingTreeNodeEventArgs(Of Object)) Handles myMFTree.AddingChild
    TestAddingChild(args)
    'Raise event indicating that a new mission function node is about to be added to the mission.
    If AddingMissionFunctionNodeEvent IsNot Nothing Then
      args.Context = MakeAdditionContext(Of Mission)(Me, GetNodeText(args.Item))
      RaiseEvent AddingMissionFunctionNode(Me, args)
    End If
  End Sub

  'Handles being notified that a node was just added to a GUI displayed tree (propagating event notification to owner).
  Private Sub myMFTree_AfterAddingChild(sender As ITreeNode(Of Object), args As ModifyingTreeNodeEventArgs(Of Object)) Handles myMFTree.AfterAddingChild
    'Simply pass on the corresponding event.
    RaiseEvent AfterAddingMissionFunctionNode(Me, args)
  End Sub

  'Handles being notified that a node was added to a GUI displayed tree (propagating event notification to owner).
  Private Sub myMFTree_AddedChild(sender As ITreeNode(Of Object), args As ModifiedTreeNodeEventArgs(Of Object)) Handles myMFTree.AddedChild
    'Wrap the base event args with an undo pack and raise a "mission function added" event.
    RaisePropertyChanged("MissionFunctions")
    ' PropertyChanged is raised even when no undo pack is produced. The mission-level Added
    ' event is raised only when one is.
    Dim undo As IUndoPack = Entities.UtilFuncs.CreateUndoableTreeNodeInsert(args, GetTypeAndIDString(),
                                                                            Function(n As ITreeNode(Of Object)) GetNodeText(n), "")
    ' Hooks the whole added subtree, so additions deeper down are also checked by
    ' TestAddingChild and reported as mission changes.
    AddAllSubNodeHandlers(args.Item)
    If undo IsNot Nothing Then RaiseEvent AddedMissionFunctionNode(Me, New ModifiedTreeNodeWithUndoEventArgs(Of Object)(args, undo))
  End Sub

  'Handles being notified that a node form a GUI displayed tree cannot be added (propagating event notification to owner).
  Private Sub myMFTree_AddChildCanceled(sender As ITreeNode(Of Object), args As ModifyTreeNodeCanceledEventArgs(Of Object)) Handles myMFTree.AddChildCanceled
    'Simply pass on the corresponding event.
    RaiseEvent AddMissionFunctionNodeCanceled(Me, args)
  End Sub

  'Handles being notified that a node is about to be removed from a GUI displayed tree (propagating event notification to owner).
  Private Sub myMFTree_RemovingChild(sender As ITreeNode(Of Object), args As ModifyingTreeNodeEventArgs(Of Object)) Handles myMFTree.RemovingChild
    'Raise event indicating that a mission function node is about to be remove from the mission.
    If RemovingMissionFunctionNodeEvent IsNot Nothing Then
      args.Context = Entities.UtilFuncs.MakeRemovalContext(Of Mission)(Me, GetNodeText(args.Item))
      RaiseEvent RemovingMissionFunctionNode(Me, args)
    End If
  End Sub

  'Handles being notified that a node was just removed from a GUI displayed tree (propagating event notification to owner).
  Private Sub myMFTree_AfterRemovingChild(sender As ITreeNode(Of Object), args As ModifyingTreeNodeEventArgs(Of Object)) Handles myMFTree.AfterRemovingChild
    'Simply pass on the corresponding event.
    RaiseEvent AfterRemovingMissionFunctionNode(Me, args)
  End Sub

  'Handles being notified that a child node was just removed from a GUI displayed tree (propagating event notification to owner).
  Private Sub myMFTree_RemovedChild(sender As ITreeNode(Of Object), args As ModifiedTreeNodeEventArgs(Of Object)) Handles myMFTree.RemovedChild
    'Wrap the base event args with an undo pack and raise a "mission function removed" event.
    RaisePropertyChanged("MissionFunctions")
    Dim _undo As IUndoPack = Entities.UtilFuncs.CreateUndoableTreeNodeRemove(args, GetTypeAndIDString(),
                                                                             Function(n As ITreeNode(Of Object)) GetNodeText(n), "").Item1
    ' Unhooks the removed subtree so that later edits to it no longer reach this mission.
    RemoveAllSubNodeHandlers(args.Item)
    If _undo IsNot Nothing Then RaiseEvent RemovedMissionFunctionNode(Me, New ModifiedTreeNodeWithUndoEventArgs(Of Object)(args, _undo))
  End Sub

  'Handles being notified that a child node from a GUI displayed tree cannot be removed (propagating event notification to owner).
  Private Sub myMFTree_RemoveChildCanceled(sender As ITreeNode(Of Object), args As ModifyTreeNodeCanceledEventArgs(Of Object)) Handles myMFTree.RemoveChildCanceled
    'Simply pass on the corresponding event.
    RaiseEvent RemoveMissionFunctionNodeCanceled(Me, args)
  End Sub

  'Tests the indicated mission node to ensure it can be added to this mission.
  Private Sub TestAddingChild(args As ModifyingTreeNodeEventArgs(Of Object))

    'Cancel adding for missions appearing in mission nodes
    Dim item As ITreeNode(Of Object) = args.Item
    ' A node that is a mission's top node is refused. Using this mission's own node would make
    ' the tree contain itself.
    Dim otherMissionNode As Mission = FindMissionOfTopNode(item)
    If otherMissionNode IsNot Nothing Then
      If otherMissionNode Is Me Then

        'Trying to put this mission in under itself would cause inifinite recursion.
        args.CancelWithReason(GetTypeAndIDString() & " cannot be added as a node under itself.", LogCategories.Information)
      Else

        'Cannot include other missions in a mission.
        args.CancelWithReason("Missions cannot be added as nodes under other missions. " & FirstCharUpper(otherMissionNode.GetTypeAndIDString()) & " cannot be added as a node under " & GetTypeAndIDString() & ".", LogCategories.Information)
      End If

      'Cancel adding any other non-mission-function, non-mission operator node.
    ElseIf item.ParentNode IsNot Nothing AndAlso Not (IsMissionFunctionTopNode(item) OrElse IsMissionFunctionLevelOperatorNode(item)) Then
      Dim msg As String = GetNodeText(item)
      args.CancelWithReason(FirstCharUpper(msg) & " cannot be added to " & GetTypeAndIDString() & ". Only mission function or operator nodes containing only mission functions or operators can be added to a mission.", LogCategories.Information)
    End If

    'Cancel adding any non-mission function node to this mission.
    If IsA(Of ITreeNode(Of Object))(item, GetType(OperatorNode), False) AndAlso Not IsOperatorNodeContainingOnlyMissionFunctions(item) Then
      ' This check is separate from the chain above. It applies to any operator node, including
      ' one that has no parent yet.
      args.CancelWithReason("Only mission function or operator nodes containing only mission functions can be added to " & GetTypeAndIDString() & ".  The supplied node contains non mission function elements.", LogCategories.Information)
    End If
  End Sub

  'Handles being notified a mission function was removed from the mission (propagating removal where appropriate).
  Private Sub mySite_RemovedMissionFunction(sender As Site, args As ModifiedListWithUndoEventArgs(Of MissionFunction)) Handles mySite.RemovedMissionFunction
    ' Keeps the tree free of functions the site no longer has, and uses the site's undo pack so
    ' both removals undo together.
    OnMissionFunctionRemoved(args.Item, args.UndoPack)
  End Sub

#End Region

#End Region

#Region "Public Properties And Methods"

#Region "Properties"

#Region "Type Name"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
    End Get
  End Property

#End Region

#Region "Add Mission Functions"

  ''' <summary>
  ''' Adds the indicated mission functions and'd to a top level and'ing node for the
  ''' mission (note this and-node is separate from the standard missions).
  ''' </summary>
  ''' <param name="mf1">The first mission function to be added.</param>
  ''' <param name="mf2">The second mission function to be added.</param>
  ''' <param name="mfs">Any other mission functions to be added.</param>
  Public Function AddAndedFunctions(mf1 As MissionFunction, mf2 As MissionFunction, ParamArray mfs() As MissionFunction) As AndNode
    ' Adds straight into the mission's own top node and returns that node. Unlike the overloads
    ' that take toNode, no new node is created.
    Return LoadNodeChildren(Of AndNode)(myMFTree, mf1, mf2, mfs)
  End Function
  ''' <summary>
  ''' Adds the indicated mission functions to a new and'ing node (and'd with 
  ''' all other elements of toNode) added to toNode.
  ''' </summary>
  ''' <param name="toNode">The node to which mission functions should be added.</param>
  ''' <param name="mf1">The first mission function to be added.</param>
  ''' <param name="mf2">The second mission function to be added.</param>
  ''' <param name="mfs">Any other mission functions to be added.</param>
  ''' <exception cref="NullReferenceException">Thrown if the supplied mission function node is Nothing.</exception>
  Public Function AddAndedFunctions(toNode As ExpressionNode,
                                    mf1 As MissionFunction, mf2 As MissionFunction,
                                    ParamArray mfs() As MissionFunction) As AndNode
    ' The new node is filled before it is added to toNode. The AddingChild check then sees a
    ' complete subtree, and the AddedChild handling hooks all of it.
    Dim m = LoadNodeChildren(Of AndNode)(New AndNode(toNode), mf1, mf2, mfs)
    toNode.AddChild(m)
    Return m
  End Function

  ''' <summary>
  ''' Adds the indicated mission functions or'd to a top level or'ing node for the
  ''' mission (note this or-node is separate from the standard missions).
  ''' </summary>
  ''' <param name="mf1">The first mission function to be added.</param>
  ''' <param name="mf2">The second mission function to be added.</param>
  ''' <param name="mfs">Any other mission functions to be added.</param>
  Public Function AddOredFunctions(mf1 As MissionFunction, mf2 As MissionFunction, ParamArray mfs() As MissionFunction) As OrNode
    ' Unlike the and'ed overload, this creates a new or'ing node beneath the top node.
    Return AddOredFunctions(myMFTree, mf1, mf2, mfs)
  End Function
  ''' <summary>
  ''' Adds the indicated mission functions to a new or'ing node (or'd with 
  ''' all other elements of toNode) added to toNode.
  ''' </summary>
  ''' <param name="toNode">The node to which the new mission functions should be added.</param>
  ''' <param name="mf1">The first mission function to be added.</param>
  ''' <param name="mf2">The second mission function to be added.</param>
  ''' <param name="mfs">Any other mission functions to be added.</param>
  ''' <exception cref="NullReferenceException">Thrown if the supplied mission function node is Nothing.</exception>
  Public Function AddOredFunctions(toNode As ExpressionNode,
                                   mf1 As MissionFunction, mf2 As MissionFunction,
                                   ParamArray mfs() As MissionFunction) As OrNode
    Dim m = LoadNodeChildren(Of OrNode)(New OrNode(toNode), mf1, mf2, mfs)
    toNode.AddChild(m)
    Return m
  End Function

#End Region

#Region "Mission Function List"

  ''' <summary>
  ''' Gets an and'ing of the elements in the mission - can be used to add elements.
  ''' Changes with add/remove.
  ''' </summary>
  Public ReadOnly Property MissionFunctions As AndNode
    Get
      Return myMFTree
    End Get
  End Property

#End Region

#Region "Priority"

  ''' <summary>
  ''' The priority of this mission (in case we need to shed loads).
  ''' </summary>
  <EventAffiliatedValue()>
  <System.ComponentModel.Description("The priority of this bus relative to others (may play a role in load shedding).")>
  Public Property Priority As Integer
    Get
      Return _priority
    End Get
    Set(value As Integer)
      ' The plain setter passes its own new pack. A caller that needs this change to undo
      ' together with other changes should use the overload that takes a pack.
      Me.Priority(New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property Priority(undos As IUndoPack) As Integer
    Set(value As Integer)
      ' An equal value returns early, so no undo entry, events or property-changed notice are
      ' produced. The old value and the description are taken before ResetPriority changes the
      ' field.
      If value <> Priority Then UndoManager.ExecuteUndoablePropertyChange(Me, StringID, PRIORITY_TAG, _priority, value,
                                                                          Sub(v) ResetPriority(v),
                                                                          ChangingPriorityEvent, AfterChangingPriorityEvent,
                                                                          ChangedPriorityEvent, ChangePriorityCanceledEvent,
                                                                          Sub(s) RaisePropertyChanged(s), PRIORITY_PROP,
                                                                          "priority change", BuildChangeDescription(PRIORITY_TAG, Me, Priority, value), undos,
                                                                          Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Gets a description of the Priority tag for this mission.
  ''' </summary>
  Public Shared ReadOnly Property PriorityDescription As String
    Get
      Return UtilFuncs.GetDisplayValue(GetType(Bus), PRIORITY_TAG)
    End Get
  End Property

#End Region

#End Region

  ''' <summary>
  ''' Creates and returns a deep copy of this mission.
  ''' </summary>
  ''' <param name="copyUID">Indicates whether or not the unique id should be copied.</param>
  ''' <returns>A deep copy of this mission.</returns>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New Mission(Me, copyUID)
  End Function

  ''' <summary>
  ''' Does nothing - only here to satisfy SiteEntity inheritance.
  ''' </summary>
  ''' <param name="into">The site into which to install (ignored).</param>
  ''' <param name="undos">An optional parameter that acts as a stack of undo's.
  ''' If supplied then the UID of the returned IUndoable is pushed on to the
  ''' pack and no IUndoable object is returned.</param>
  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
  End Sub

  ''' <summary>
  ''' Creates and returns a deep copy of this mission for the indicated site.
  ''' </summary>
  ''' <param name="forSite">The site to which the cloned mission should belong.</param>
  ''' <param name="copyUID">Indicates whether or not the unique id should be copied.</param>
  ''' <returns>A deep copy of this node.</returns>
  Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
    Return New Mission(Me, forSite, copyUID)
  End Function

  ''' <summary>
  ''' Ensures that this mission is ready to be added to a schedule.
  ''' </summary>
  ''' <param name="errLog">An optional parameter to accumulate error messages.  If
  ''' supplied, any additional errors encountered are appended to the supplied collection.</param>
  ''' <returns>A collection of error messages or Nothing if no error was encountered.</returns>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)

    myMFTree.VerifyUsability(Me, errLog)
    ' Each mission function is verified once. TestAllNodes does not descend below a mission
    ' function.
    TestAllNodes(myMFTree, errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Tests whether this mission is equal to another.
  ''' </summary>
  ''' <param name="obj">The object to compare with this mission.</param>
  ''' <returns>True if obj is a mission equal to this one and false otherwise.</returns>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim otherMission = TryCast(obj, Mission)
    ' Delegates to the = operator, so an entity difference, a different priority or a different
    ' tree makes the result False.
    Return otherMission IsNot Nothing AndAlso Me = otherMission
  End Function

  ''' <summary>
  ''' Tests whether this node is equal to the indicated object.
  ''' </summary>
  ''' <param name="other">The entity to which to compare for equality with this one.</param>
  ''' <param name="idMap">A mapping from the external ids of the other entity to internal ids of entities all within the same test collection.</param>
  ''' <returns>True if this is equal to other and false otherwise.</returns>
  Public Overrides Function Equals(other As IEntity, idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then
      Return True
    ElseIf TryCast(other, Mission) Is Nothing Then
      Return False
    ElseIf Not (MyBase.Equals(other, idMap)) Then
      Return False
    End If

    Dim om = DirectCast(other, Mission)
    ' The tree comparison here uses the GUID comparer; idMap is used only by the base
    ' comparison.
    Return _priority = om._priority AndAlso
           myMFTree.Equals(om.myMFTree, MissionNodeComparer.GUID_INSTANCE)
  End Function

  ''' <summary>
  ''' Tests two objects (neither of which will be this) of the same runtime type for 
  ''' equality ignoring any difference in the GUIDs.
  ''' </summary>
  ''' <param name="other">The other object to test for equality.</param>
  ''' <returns>True if other is equal to this in all but GUID and false otherwise.</returns>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then
      Return True
    ElseIf TryCast(other, Mission) Is Nothing Then
      Return False
    ElseIf Not MyBase.NonGUIDEquals(other) Then
      Return False
    End If

    Dim om = DirectCast(other, Mission)
    ' The non-GUID comparer lets trees match when their mission functions are equal apart from
    ' their GUIDs.
    Return _priority = om._priority AndAlso
           myMFTree.Equals(om.myMFTree, MissionNodeComparer.NON_GUID_INSTANCE)
  End Function

  ''' <summary>
  ''' Determines if two missions are equal.
  ''' </summary>
  ''' <param name="o1">The first mission to compare.</param>
  ''' <param name="o2">The second mission to compare.</param>
  ''' <returns>True if both are the same.</returns>
  Public Overloads Shared Operator =(o1 As Mission, o2 As Mission) As Boolean

    'If both are Nothing, then they are the same.
    If o1 Is o2 Then
      ' Also covers both operands being Nothing.
      Return True

      'Otherwise if they differ as entities, they're different.
    ElseIf Not (CType(o1, Entity) = CType(o2, Entity)) Then
      Return False

      'Otherwise the mission specific values are compared for equality.
    Else
      Return o1._priority = o2._priority AndAlso
             o1.myMFTree.Equals(o2.myMFTree, MissionNodeComparer.GUID_INSTANCE)
    End If
  End Operator

  ''' <summary>
  ''' Determines if two missions are different.
  ''' </summary>
  ''' <param name="o1">The first mission to compare.</param>
  ''' <param name="o2">The second mission to compare.</param>
  ''' <returns>True if both are not the same.</returns>
  Public Overloads Shared Operator <>(o1 As Mission, o2 As Mission) As Boolean
    Return Not o1 = o2
  End Operator

#End Region

#Region "Friend Methods And Properties"

  ''' <summary>
  ''' Serializes this object to the indicated serialization info.
  ''' </summary>
  ''' <param name="typeTag">
  ''' The tag to be used to identify the type of this entity within a collection 
  ''' of entities.
  ''' </param>
  ''' <param name="into">The node to which this object should be serialized.</param>
  ''' <param name="forAppVersion">The version of application for which serialization is occuring.</param>
  ''' <param name="errLog">An optional parameter to accumulate error messages.  If
  ''' supplied, any additional errors encountered are appended to the supplied collection.</param>
  ''' <returns>A collection of error messages or Nothing if no error was encountered.</returns>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    'Serialize the mission tree.
    Dim _missionTree As Tree(Of Pair(Of String, Guid)) = MakeResolveDataTree()
    If Not IsNullOrEmpty(_missionTree) Then
      into.AddObject(MISSION_TREE_TAG, _missionTree)
    End If

    'Serialize any other properties.
    into.AddInt32(PRIORITY_TAG, _priority)

    Return errLog
  End Function
  Private Const MISSION_TREE_TAG = "MissionTree"
  ''' <summary>
  ''' This string is both the saved tag and the name PRIORITY_PROP uses to look up the property.
  ''' It must stay equal to the property's name. The lookup passes EmptyTypes to pick the plain
  ''' Priority rather than the indexed overload that takes an undo pack; without that, the name
  ''' alone would match both.
  ''' </summary>
  Private Const PRIORITY_TAG = "Priority"

  ''' <summary>
  ''' An enumeration of the possible errors that can be encountered while deserializing.
  ''' </summary>
  Private Enum ERRS
    MISSING_NODE
    PRIORITY_LT_0
  End Enum

  ''' <summary>
  ''' Deserializes a mission from the indicated serialization info object.
  ''' </summary>
  ''' <param name="typeTag">
  ''' The tag to be used to identify the type of this entity within a collection of entities.
  ''' </param>
  ''' <param name="from">
  ''' The node from which this object should be deserialized.
  ''' </param>
  ''' <param name="forAppVersion">The version of application for which serialization is occuring.</param>
  ''' <param name="errLog">An optional parameter to accumulate error messages.  If
  ''' supplied, any additional errors encountered are appended to the supplied collection.</param>
  ''' <returns>A collection of error messages or Nothing if no error was encountered.</returns>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    'Setup a collection to accumulate data for resolving later. 
    'Deserialize and hold onto the and / or / mof tree for later.
    'We're not guaranteed that all elements that may be under the mission tree are presently available so
    '  we will create the tree later after elements have been deserialized and are hopefully available.
    _resDat = New ResolveData() With {.DataTree = ExtractObject(Of Tree(Of Pair(Of String, Guid)))(from, MISSION_TREE_TAG, Nothing, Nothing, StringID, "No Missions")}

    ' A missing priority loads as 0.
    _priority = ExtractInt32(from, PRIORITY_TAG, 0, errLog, StringID, "")

    Return errLog
  End Function

  ''' <summary>
  ''' This routine resolves all references (from this object to other objects in the 
  ''' network of serialized objects) possible at the time of this call.  This
  ''' routine will be called one or more additional times before any subsequent 
  ''' deserialization that would depend on resolved references.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    'Take care to resolve references in the proper order.  You can't add all and'd functions for instance to
    '  a component until that component has missions and at least one mission has to be added before any node
    '  can be added to it.  Missing references will cause problems at this stage. 

    'Resolve references in the mission tree.
    ResolveMFTreeReferences()
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Makes a resolve data tree from the internal and node so that it's fully resolvable in
  ''' a smae node (ex: serialization or copy).
  ''' </summary>
  Private Function MakeResolveDataTree() As Tree(Of Pair(Of String, Guid))
    Dim retVal As New Tree(Of Pair(Of String, Guid))

    'Add a new node to the serialization mission tree.
    Dim and_node_serialized As Pair(Of String, Guid) = MakePair("AndNode", Guid.Empty)
    ' The saved tree always starts with one wrapper node for the top and'ing node, even when the
    ' mission has no functions. ResolveMFTreeReferences relies on this layout.
    Dim r As ITreeNode(Of Pair(Of String, Guid)) = retVal.AddChild(and_node_serialized)

    'Make nodes under the root node.
    MakeNodes(myMFTree, r)

    Return retVal
  End Function
  ''' <summary>
  ''' Given a from tree that represents the mission, this function 
  ''' recursively loads the elements of the from mission into the into tree.
  ''' </summary>
  ''' <param name="from">The tree node from which to extract the mission.</param>
  ''' <param name="into">The node to which any mission function node should
  ''' be added.</param>
  Private Shared Sub MakeNodes(from As ITreeNode(Of Object), into As ITreeNode(Of Pair(Of String, Guid)))
    'Add any children to the root of the mission, recursively calling this function.
    For Each child In from
      Dim resDat = MakeNode(child, into)
      If resDat.First IsNot Nothing Then MakeNodes(resDat.First, resDat.Second)
    Next
  End Sub
  ''' <summary>
  ''' Given a node from which to extract mission function data and the node to which
  ''' this data should be added (along with the appropriate node types), this function 
  ''' creates a single node and places it under 'into'.  This function does not recurse
  ''' on 'from'.
  ''' </summary>
  ''' <param name="from">The tree node from which to extract the mission.  'from'
  ''' is never manipulated by this function (it's only used to extract data).</param>
  ''' <param name="into">The node to which any mission function nodes should
  ''' be added (along with the appropriate node types).  At most a single node
  ''' is added to into.</param>
  ''' <returns>The 'from' and 'to' nodes, respectively, equivalent to those added.  
  ''' Note that the returned pair will have the from node
  ''' set to nothing if no node was handled and similarly the second tuple item
  ''' will be Nothing if no node was added to 'into'.</returns>
  Private Shared Function MakeNode(from As ITreeNode(Of Object),
                                   into As ITreeNode(Of Pair(Of String, Guid))) As Pair(Of ITreeNode(Of Object), ITreeNode(Of Pair(Of String, Guid)))
    'Test for forms that can be loaded or saved.
    Dim eNode = TryCast(from, ExpressionNode)
    If eNode IsNot Nothing Then
      ' Operator nodes are stored by type name alone with an empty GUID. Returning 'from' makes
      ' MakeNodes recurse into their children.
      Dim fName As Pair(Of String, Guid) = MakePair(eNode.TypeName, Guid.Empty)
      Return MakePair(from, into.AddChild(fName))
    End If

    'Ensure the data holds.
    Dim mFn As MissionFunction = TryCast(from.Value, MissionFunction)
    If mFn IsNot Nothing Then
      ' Mission functions are stored by type name and GUID. A Nothing 'from' makes them leaves
      ' in the saved tree.
      Dim mfName As Pair(Of String, Guid) = MakePair(mFn.TypeName, mFn.GUID)
      Return New Pair(Of ITreeNode(Of Object), ITreeNode(Of Pair(Of String, Guid)))(Nothing,
                                                                        into.AddChild(mfName))
    End If

    Return Nothing
  End Function

  ''' <summary>
  ''' If resolve data is not nothing, this function reads it and creates nodes in this
  ''' instance's top and node.  The mission function tree is read.
  ''' </summary>
  Private Sub ResolveMFTreeReferences()
    ' Nothing is built for a mission that was constructed normally, was copied within the same
    ' site, or was loaded without a saved tree. In those cases the current tree is left as it
    ' is.
    If _resDat Is Nothing OrElse _resDat.DataTree Is Nothing Then
      Exit Sub
    End If

    'Note that all and'd mission functions will be read as child nodes to the node representing the
    '  top and node for the mission.  If not, than the top node wasn't written and the mission is just
    '  empty.  We only care about the children.
    Dim topNode1 As ITreeNode(Of Pair(Of String, Guid)) = _resDat.DataTree.ChildNodes(0)
    ' Assigning the WithEvents field moves every Handles-clause handler from the old tree to the
    ' new one. Nested operator nodes then get their handlers as they are added below.
    ' ResolveAllReferences may run more than once, and each run builds a fresh tree from the
    ' same saved data, so an earlier run's nodes are dropped rather than duplicated.
    myMFTree = New AndNode() With {.CheckForMultipleChildren = False}

    'Read the node(s) under the top node into the new mission tree.
    ReadAndInstallNodes(topNode1, myMFTree)
  End Sub
  ''' <summary>
  ''' Given the node in a from tree, reads the node and any children and 
  ''' installs the result into the indicated into tree.
  ''' </summary>
  ''' <param name="fromNode">The node from which to read mission function data.</param>
  ''' <param name="into">The node to which mission function nodes should
  ''' be added (along with the appropriate node types).  Nodes are added
  ''' as children to into if appropriate. Note 'into' mustn't be nothing.</param>
  Private Sub ReadAndInstallNodes(fromNode As ITreeNode(Of Pair(Of String, Guid)), into As ITreeNode(Of Object))
    'Add any children to the root of the mission function.
    For Each child In fromNode
      ' Each node is added to its parent before its own children are read. That way the
      ' AddedChild handling hooks a new operator node before its children arrive, and every
      ' later addition also goes through TestAddingChild.
      Dim childInstall = ReadNode(child)

      'Add the node to the destination if appropriate.
      If childInstall.Item1 IsNot Nothing Then into.AddChild(childInstall.Item1)

      'If there's anything following this node, then the same type should've been returned.
      If childInstall.Item2 Then ReadAndInstallNodes(child, childInstall.Item1)
    Next
  End Sub
  ''' <summary>
  ''' Given the node in a from tree, reads the node and returns a pair consisting of the node 
  ''' constructed plus a flag indicating if there may be more nodes following this one
  ''' (which will only be the case with an operator node).
  ''' </summary>
  ''' <param name="fromNode">The node from which to read mission function data.</param>
  ''' <returns>The node as described above.</returns>
  Private Function ReadNode(fromNode As ITreeNode(Of Pair(Of String, Guid))) As ValueTuple(Of ITreeNode(Of Object), Boolean)
    Dim TType As String = fromNode.Value.First

    'Test for forms that can be loaded or saved.
    Select Case TType
      ' These names must match the TypeName values MakeNode wrote. Changing a type's name would
      ' make saved trees fail to load.
      Case Common.Util.UtilFuncs.GetTypeName(Of MissionFunction)("Name")
        ' The saved GUID is mapped through the site before the lookup, because a mission
        ' function's ID after loading need not equal the ID that was written.
        Dim srcID As Guid = fromNode.Value.Second, resID As Guid = mySite.ResolveID(srcID)
        Dim mF As MissionFunction = mySite.MissionFunctions(resID)
        ' Mission function leaves are wrapped in an undo-capable node, so
        ' OnMissionFunctionRemoved can later remove them through the site's undo pack.
        Dim otn As New ObservableTreeNodeWithUndo(Of Object)
        otn.Value = mF
        Return (otn, False)

      Case Common.Util.UtilFuncs.GetTypeName(Of AndNode)("Name")
        Return (New AndNode(), True)

      Case Common.Util.UtilFuncs.GetTypeName(Of OrNode)("Name")
        Return (New OrNode(), True)

      Case Common.Util.UtilFuncs.GetTypeName(Of MofNNode)("Name")
        Return (New MofNNode(), True)

    End Select

    ' An unrecognised name yields no node, and ReadAndInstallNodes then drops that entry along
    ' with everything saved beneath it.
    Return (Nothing, False)
  End Function

  ''' <summary>
  ''' Sets the priority to the indicated value - used for do / undo.
  ''' </summary>
  Protected Sub ResetPriority(toVal As Integer)
    ' Writes the field directly so that do and undo do not go back through the Priority setter,
    ' which would record yet another change.
    _priority = toVal
    'No need to validate since validity enforced by property set routine prior to call.
  End Sub

#End Region

#Region "Private Methods and Properties"

  ''' <summary>
  ''' Builds a reference to the Mission.Priority PropertyInfo to enhance
  ''' performance of undo building in the priority property get section.
  ''' </summary>
  Private Shared ReadOnly PRIORITY_PROP As System.Reflection.PropertyInfo = (GetType(Mission)) _
    .GetProperty(PRIORITY_TAG, System.Type.EmptyTypes)

  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Mission), False)

#Region "Add And'ing / Or'ing / Mof'ing"

  'Handles loading and / or / mof actions into a mission function location.
  Private Shared Function LoadNodeChildren(Of NodeT As ExpressionNode)(toNode As NodeT, mf1 As MissionFunction, mf2 As MissionFunction, ParamArray mfs() As MissionFunction) As NodeT
    ' With no extra functions in mfs, only mf1 and mf2 are added.
    toNode.AddChild(mf1)
    toNode.AddChild(mf2)
    toNode.AddChildren(mfs)
    Return toNode
  End Function

#End Region

#Region "Node Handlers"

  'Gets a string appropriate for display (user or serialization) describing the node containing
  '  the indicated node n.
  Private Function GetNodeText(n As ITreeNode(Of Object)) As String
    ' Mission functions show their type and ID. Operator nodes show their quoted type name with
    ' each word capitalised. Anything else falls back to its value's text, or Nothing when the
    ' value is Nothing.
    Dim mF As MissionFunction = TryCast(n.Value, MissionFunction)
    If mF IsNot Nothing Then
      Return mF.GetTypeAndIDString
    End If

    'Test for forms that can be loaded or saved.
    Dim expnRep As ExpressionNode = TryCast(n, ExpressionNode)
    If expnRep IsNot Nothing Then Return """" & EachWordUpper(expnRep.TypeName) & """"
    Return n.Value?.ToString()
  End Function

  'Verifies the usability of every mission function found in the indicated node and the nodes under it.
  Private Shared Sub TestAllNodes(ofNode As ITreeNode(Of Object), errLog As Log)
    ' A node holding a mission function is verified and ends the descent. Any other node,
    ' including one with no value, passes on to its children.
    Dim obj As Object = ofNode.Value
    If obj IsNot Nothing Then
      Dim missionFunction As MissionFunction = TryCast(obj, MissionFunction)
      If missionFunction IsNot Nothing Then
        missionFunction.VerifyUsability(errLog)
        Return
      End If
    End If

    'Test all child nodes.
    For Each child In ofNode
      TestAllNodes(child, errLog)
    Next
  End Sub

#End Region

#Region "Handle Removal of Mission Function"

  'Tests the indicated node to see if it contains the indicated mission function.  If so, it passes the
  '  node navigation on through the function's site observation.
  Private Sub OnMissionFunctionRemoved(mf As MissionFunction, undos As IUndoPack)
    OnMissionFunctionRemoved(myMFTree, mf, undos)
  End Sub

  'Tests the indicated node to see if it contains the indicated mission function.  If so, it passes the
  '  node navigation on through the function's site observation.
  Private Sub OnMissionFunctionRemoved(searchIn As ITreeNode(Of Object), mf As MissionFunction, undos As IUndoPack)

    'Test all nodes under the indicated node.
    Dim nodesToRemove As New List(Of ITreeNode(Of Object))(searchIn.ChildNodes.Count)
    ' Matches are collected first and removed afterwards, so the collection being enumerated is
    ' not changed during the loop.
    For Each child In searchIn.ChildNodes
      If child.Value Is mf Then nodesToRemove.Add(child)
    Next

    'Try to remove the node directly from the node containing it (or its parent if it can't be removed).
    For Each nodeToRemove In nodesToRemove
      ' Undo-capable nodes are removed with the site's pack, so undoing the mission function
      ' removal also restores these nodes. Other nodes are removed with no undo.
      Dim undoTree As ITreeNodeWithUndo(Of Object) = TryCast(nodeToRemove, ITreeNodeWithUndo(Of Object))
      If undoTree IsNot Nothing Then undoTree.RemoveSelf(undos)
      If undoTree Is Nothing Then nodeToRemove.RemoveSelf()
    Next

    'Try to remove and references to this mission function for all child nodes. 
    For Each child In searchIn.ChildNodes
      ' This pass runs after the removals, so it only descends into children that were kept.
      OnMissionFunctionRemoved(child, mf, undos)
    Next
  End Sub

#End Region

#End Region

#Region "Host Node Handlers"

  'Tests when a node is being added that this node can support accepting the node and
  '  if it cannot, cancels the add.
  Private Sub subNode_AddingChild(sender As ITreeNode(Of Object), args As ModifyingTreeNodeEventArgs(Of Object))
    TestAddingChild(args)
  End Sub

  'When a child is removed from this node, we no longer need to watch that node.
  Private Sub subNode_RemovedChild(sender As ITreeNode(Of Object), args As ModifiedTreeNodeEventArgs(Of Object))
    RemoveAllSubNodeHandlers(args.Item)
  End Sub

  'When a new node is added or loaded, add this node to the collection
  '  of nodes for which we need to handle relevant events.
  'This version traverses the entire loaded or added tree.
  Private Sub AddAllSubNodeHandlers(n As ITreeNode(Of Object))
    ' Only operator nodes can hold children, so recursion stops at mission function leaves,
    ' which get no handlers.
    Dim opN As OperatorNode = TryCast(n, OperatorNode)
    If opN IsNot Nothing Then
      AddSubNodeHandlers(opN)
      For Each cN As ITreeNode(Of Object) In n.ChildNodes
        AddAllSubNodeHandlers(cN)
      Next
    End If
  End Sub
  'When a node is removed, remove it from the collection of nodes for which
  '  we need to handle relevant events.
  'This version traverses the entire removed node.
  Private Sub RemoveAllSubNodeHandlers(n As ITreeNode(Of Object))
    Dim opN As OperatorNode = TryCast(n, OperatorNode)
    If opN IsNot Nothing Then
      RemoveSubNodeHandlers(opN)
      For Each cN As ITreeNode(Of Object) In n.ChildNodes
        RemoveAllSubNodeHandlers(cN)
      Next
    End If
  End Sub
  'Adds this object to the collection of objects for which relevant events
  '  must be handled.
  Private Sub AddSubNodeHandlers(opNode As OperatorNode)
    ' Nested operator nodes forward only these five events. Removing and After events come only
    ' from the top node. Keep this list in step with RemoveSubNodeHandlers: a handler added
    ' twice runs twice, and one never removed keeps forwarding after the node leaves the
    ' mission.
    AddHandler opNode.AddingChild, AddressOf subNode_AddingChild
    AddHandler opNode.AddedChild, AddressOf myMFTree_AddedChild
    AddHandler opNode.AddChildCanceled, AddressOf myMFTree_AddChildCanceled
    AddHandler opNode.RemovedChild, AddressOf myMFTree_RemovedChild
    AddHandler opNode.RemoveChildCanceled, AddressOf myMFTree_RemoveChildCanceled
  End Sub
  'Removes this object from the collection of objects for which relevant events
  '  must be handled.
  Private Sub RemoveSubNodeHandlers(opNode As OperatorNode)
    RemoveHandler opNode.AddingChild, AddressOf subNode_AddingChild
    RemoveHandler opNode.AddedChild, AddressOf myMFTree_AddedChild
    RemoveHandler opNode.AddChildCanceled, AddressOf myMFTree_AddChildCanceled
    RemoveHandler opNode.RemovedChild, AddressOf myMFTree_RemovedChild
    RemoveHandler opNode.RemoveChildCanceled, AddressOf myMFTree_RemoveChildCanceled
  End Sub

#End Region

#Region "New"

  Public Sub New()
    Me.New(Nothing, String.Empty)
    myMFTree.CheckForMultipleChildren = False
  End Sub
  Public Sub New(s As Site)
    Me.New(s, String.Empty)
    myMFTree.CheckForMultipleChildren = False
  End Sub

  Public Sub New(s As Site, name As String)
    MyBase.New(s, name, True, True)
    myMFTree.CheckForMultipleChildren = False
  End Sub

  Public Sub New(copy As Mission, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Site, copyUID)
    myMFTree.CheckForMultipleChildren = False
  End Sub
  ''' <summary>
  ''' Within one site the tree can be cloned directly. For another site, the mission functions
  ''' must be looked up by GUID among that site's own mission functions. So the tree is stored as
  ''' resolve data and stays empty until ResolveAllReferences runs.
  ''' </summary>
  Public Sub New(copy As Mission, forSite As Site, Optional copyUID As Boolean = False)
    MyBase.New(copy, forSite, copyUID)
    _priority = copy._priority

    'Copy the mission tree.
    If copy.Site Is mySite Then
      myMFTree = DirectCast(copy.myMFTree.Clone(), AndNode)
      For Each cN As ITreeNode(Of Object) In myMFTree.ChildNodes
        AddAllSubNodeHandlers(cN)
      Next
    Else
      'Make the missing reference to the tree to be resolved.
      _resDat = New ResolveData With {.DataTree = copy.MakeResolveDataTree()}
    End If

    ' Set after any replacement of the tree, because a tree assigned from a clone does not carry
    ' the setting made on the field-initialised tree.
    myMFTree.CheckForMultipleChildren = False
  End Sub
#End Region

End Class
