' Defines the abstract base for nodes in a system-of-systems structure tree. Each node holds a
' keyed list of referenced models, a map from model GUID to assigned quantity, a keyed list of
' child echelons, and links to its parent node and its system of systems. Changes to the two lists
' arrive through the lists' own events, which this class re-raises as node events and turns into
' undo records. The quantity indexer raises its own changing, changed and canceled events and
' records property-change undos. Copying and deserialization store model IDs and the parent ID
' first, so ResolveAllReferences must run afterwards to turn those IDs into objects, remap
' quantity keys and drop quantities for models the node does not hold.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel

Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util


''' <summary>
''' StructureNode is the base class for a node in the system structure that includes system of systems, echelons and possibly eventually missions.
''' </summary>
''' <remarks></remarks>
<TypeName("structure node")>
Public MustInherit Class StructureNode
  Inherits Common.Entities.Entity
  Implements ISOSEntity


#Region " Events "

  ''' <summary>
  ''' Each owned-model and subechelon operation below has a group of four events in the same order:
  ''' the -ing event before the list changes, an After- event relayed from the list, the -ed event
  ''' carrying the undo pack built for the change, and a Canceled event relayed when the list
  ''' reports a veto.
  ''' </summary>
  Public Event AddingOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Model))
  Public Event AfterAddingOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Model))
  Public Event AddedOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifiedListWithUndoEventArgs(Of Model))
  Public Event AddOwnedModelCanceled As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyListCanceledEventArgs(Of Model))

  Public Event RemovingOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Model))
  Public Event AfterRemovingOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Model))
  Public Event RemovedOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifiedListWithUndoEventArgs(Of Model))
  Public Event RemoveOwnedModelCanceled As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyListCanceledEventArgs(Of Model))

  ''' <summary>
  ''' Quantity events carry the model as the dependent key plus the old and new Integer values, and
  ''' are raised from the two-argument OwnedModelQuantity setter rather than from a list.
  ''' </summary>
  Public Event ChangingOwnedModelQuantity As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingDependentValueEventArgs(Of Model, Integer))
  Public Event AfterChangingOwnedModelQuantity As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingDependentValueEventArgs(Of Model, Integer))
  Public Event ChangedOwnedModelQuantity As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifiedDependentValueWithUndoEventArgs(Of Model, Integer))
  Public Event ChangeOwnedModelQuantityCanceled As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyDependentValueCanceledEventArgs(Of Model, Integer))

  Public Event MovingOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MovingListItemEventArgs(Of Model))
  Public Event AfterMovingOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MovingListItemEventArgs(Of Model))
  Public Event MovedOwnedModel As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MovedListItemWithUndoEventArgs(Of Model))
  Public Event MoveOwnedModelCanceled As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MoveListItemCanceledEventArgs(Of Model))

  ''' <summary>
  ''' Subechelon events mirror the owned-model groups; the node itself handles AddingSubechelon to
  ''' enforce unique names among siblings.
  ''' </summary>
  Public Event AddingSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Echelon))
  Public Event AfterAddingSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Echelon))
  Public Event AddedSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifiedListWithUndoEventArgs(Of Echelon))
  Public Event AddSubechelonCanceled As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyListCanceledEventArgs(Of Echelon))

  Public Event RemovingSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Echelon))
  Public Event AfterRemovingSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyingListEventArgs(Of Echelon))
  Public Event RemovedSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifiedListWithUndoEventArgs(Of Echelon))
  Public Event RemoveSubechelonCanceled As Common.Events.UtilFuncs.EventHandler(Of StructureNode, ModifyListCanceledEventArgs(Of Echelon))

  Public Event MovingSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MovingListItemEventArgs(Of Echelon))
  Public Event AfterMovingSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MovingListItemEventArgs(Of Echelon))
  Public Event MovedSubechelon As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MovedListItemWithUndoEventArgs(Of Echelon))
  Public Event MoveSubechelonCanceled As Common.Events.UtilFuncs.EventHandler(Of StructureNode, MoveListItemCanceledEventArgs(Of Echelon))

#End Region '  Events

#Region " Fields "

  ''' <summary>
  ''' Reflection handle for the one-argument OwnedModelQuantity(Model) indexer, chosen by its single
  ''' Model parameter so the (Model, IUndoPack) overload is not picked; UndoablePropertyChange
  ''' records use it with the model as index argument.
  ''' </summary>
  Private Shared ReadOnly MOD_QTY_PROP As System.Reflection.PropertyInfo = GetType(StructureNode).GetProperty("OwnedModelQuantity", New Type() {GetType(Model)})
  ''' <summary>
  ''' Identity-only key object, used to file the undo pack of the latest owned-model removal in
  ''' UndoManager.LastUndoPack.
  ''' </summary>
  Private Shared ReadOnly REM_MOD_TAG As Object = New Object

#End Region

#Region " Initialization "

  ''' <summary>
  ''' VB runs shared field initializers, including LOGENTMGR's, before this body, so the manager
  ''' exists when each ERRS value's message format, explanation and parameter descriptions are
  ''' stored here, before any instance logs an entry.
  ''' </summary>
  Shared Sub New()
    ' The two placeholders are filled in CheckHasSubordinates with the capitalised type name and
    ' FullPath, in that order.
    LOGENTMGR.Prototype(ERRS.NO_SUBORDINATES) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} ""{1}"" has no subechelons and no models assigned to it.", "This node in the structure has no sub-nodes or models assigned to it.  As a result, there can be no contribution to response functions in this node from sub-nodes or models.  It is still possible for this node to have a meaningful impact on an optimization but only if the response functions are externally evaluated.", New String() {"The type of the structure node.", "The full path of the structure node in the overall structure."})
    LOGENTMGR.Prototype(ERRS.MOD_QTY_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.[Error], "{0} model quantity values must be greater than or equal to 0.", "Structures cannot be given negative quantities of assigned models.  0 is a legitimate entry though it is effectively the same as not declaring any assignment at all.", New String() {"The type of the structure node."})
    LOGENTMGR.Prototype(ERRS.MOD_QTY_EQ_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} model quantity values should be greater than 0.", "This is only a warning because 0 is a legitimate entry though it is effectively the same as not declaring any assignment at all.  There may be a minor performance hit for unnecessary inputs.", New String() {"The type and name of the structure node."})
    LOGENTMGR.Prototype(ERRS.QTY_FOR_UNASSIGNED_MODEL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.[Error], "{0} has an assigned quantity for {1} of {2}.  However, {1} is not on record as being part of {0}.", "You cannot assign a model quantity to a structure node until you have indicated that the model is part of it. To fix this issue, add the model as a contained model of this structure node.  Then reset the quantity to the desired value.", New String() {"The type and name of the structure node.", "The type and name of the model.", "The assigned quantity of the model to the node."})
    LOGENTMGR.Prototype(ERRS.QTY_GT_TOTAL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.[Error], "The quantity of {0} assigned to {1} is greater than the total number available in the owning {2}.", "The number of the specified model assigned to this node is greater than the total number defined in the system of systems.  The number in the system of systems is the total number available for assignment to all structure nodes.  To fix this error, reduce the number assigned to this node.", New String() {"The type and name of the over assigned model.", "The type and name of this structure node.", "The type of the system of systems."})
    ' The six placeholders match the six trailing arguments passed in CheckModelQuantity: model,
    ' node type name, summed commitment, SOS total, this node's quantity and FullPath.
    LOGENTMGR.Prototype(ERRS.ASSN_GT_TOTAL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.[Error], "The total commitment of {0} among all {1}s ({2}) is greater than the total quantity of that model in the system of systems ({3}) in part because of the assignment of {4} to {1} ""{5}"".", "The number of the specified model assigned to all node including this one is greater than the total number defined in the system of systems.  The number in the system of systems is the total number available for assignment to all structure nodes.  To fix this error, reduce the number assigned to this node or any others to which it is assigned.", New String() {"The type and name of the over assigned model.", "The type of this structure node.", "The total number of assignments of the model over all nodes.", "The total number of models specified in the system of systems (the number available for assignment to nodes).", "The number of assignments of the model to this node.", "The full path of this node in the structure."})
    LOGENTMGR.AssertEntityType(GetType(StructureNode))
  End Sub

  ''' <summary>
  ''' Default constructor (used for deserialization).
  ''' </summary>
  ''' <param name="forSOS"></param>
  ''' <remarks></remarks>
  Protected Sub New(forSOS As SystemOfSystems, name As String)
    ' Constructor for a node created directly under a system of systems, so it starts with no
    ' parent node and an empty parent ID.
    MyBase.New(name, True, True)

    ' Assigning the WithEvents list fields attaches the Handles methods below, so list events
    ' reach this node from here on; both lists start with capacity 8 and default sorting.
    myModels = New UIDObservableKeyedBindingListWithUndo(Of Model)(8, SortType.Default)
    _modelQtys = New Common.Collections.Dictionary(Of Guid, Integer)
    mySubechelons = New UIDObservableKeyedBindingListWithUndo(Of Echelon)(8, SortType.Default)

    _parentID = Guid.Empty
    myParentNode = Nothing
    mySOS = forSOS

    InitializeAllBools()
  End Sub

  ''' <summary>
  ''' Default constructor (not used for deserialization).
  ''' </summary>
  ''' <param name="forParent">The parent node for this new structure node.</param>
  ''' <remarks>Derived classes that instantiate this class for deserialization should also
  ''' call the appropriate constructors for their new members.</remarks>
  Protected Sub New(forParent As StructureNode, name As String)
    ' Constructor for a node placed under an existing parent; the system of systems is taken from
    ' that parent rather than passed in.
    MyBase.New(name, True, True)

    myModels = New UIDObservableKeyedBindingListWithUndo(Of Model)(8, SortType.Default)
    _modelQtys = New Common.Collections.Dictionary(Of Guid, Integer)
    mySubechelons = New UIDObservableKeyedBindingListWithUndo(Of Echelon)(8, SortType.Default)

    _parentID = Guid.Empty
    ' The parent's GUID is copied into _parentID so that Serialize writes it and
    ' ResolveAllReferences can find the parent again after loading.
    myParentNode = forParent
    mySOS = myParentNode.SystemOfSystems
    If (myParentNode IsNot Nothing) Then _parentID = myParentNode.GUID

    InitializeAllBools()
  End Sub

  ''' <summary>
  ''' Copy constructor for a system of systems.
  ''' </summary>
  ''' <param name="copy"></param>
  ''' <param name="copyUID"></param>
  ''' <remarks></remarks>
  Protected Sub New(copy As StructureNode, Optional copyUID As Boolean = True)
    ' The source's parent node is passed as the forParent argument, so the copy keeps the same
    ' parent node as the source.
    Me.New(copy, copy.myParentNode, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor for copying the content of a SOSEntity when a new parent is defined.
  ''' </summary>
  ''' <param name="copy">The model to copy.</param>
  ''' <param name="forParent">The parent to which the copy will belong.</param>
  ''' <remarks>Derived classes that instantiate this class for deserialization should also
  ''' call the appropriate constructors for their new members.</remarks>
  Protected Sub New(copy As StructureNode, forParent As StructureNode, Optional copyUID As Boolean = True)
    ' Builds fresh lists and maps instead of sharing the source's, then fills them from the source
    ' so edits to the copy leave the source untouched.
    MyBase.New(copy, copyUID)

    myModels = New UIDObservableKeyedBindingListWithUndo(Of Model)(8, SortType.Default)
    _modelQtys = New Common.Collections.Dictionary(Of Guid, Integer)
    mySubechelons = New UIDObservableKeyedBindingListWithUndo(Of Echelon)(8, SortType.Default)

    _parentID = Guid.Empty
    myParentNode = forParent
    ' System-of-systems choice: with no parent, a node that is itself a SystemOfSystems points to
    ' itself, any other node takes the source's SOS; with a parent, both the SOS and the parent ID
    ' come from that parent.
    If (myParentNode Is Nothing) Then
      If TypeOf Me Is SystemOfSystems Then
        mySOS = DirectCast(Me, SystemOfSystems)
      Else
        mySOS = copy.SystemOfSystems
      End If
    Else
      mySOS = myParentNode.SystemOfSystems
      _parentID = myParentNode.GUID
    End If

    ' Models are not copied into myModels here; only their UIDs are kept, and ResolveAllReferences
    ' later looks them up in the SOS model list, so the copy references the models of whatever SOS
    ' it ends up in.
    _modToResolve = Common.Identified.UtilFuncs.ExtractUIDs(Of Model)(copy.myModels, True)

    ' Subechelons are deep-cloned with this new node as their parent, and the ID map is updated
    ' when UIDs are not copied.
    DuplicateAll(copy.mySubechelons, mySubechelons, copyUID)

    ' Replaces the empty map created above with a copy of the source's quantities; its keys are
    ' still the source's model GUIDs until ResolveAllReferences remaps them through
    ' mySOS.ResolveID.
    _modelQtys = New Common.Collections.Dictionary(Of Guid, Integer)(copy._modelQtys.AsReadOnlyDictionary())

    InitializeAllBools()
  End Sub

  ''' <summary>
  ''' Each concrete node type supplies its own copy attached to forSOS; note copyUID defaults to
  ''' False here, whereas the copy constructors default it to True.
  ''' </summary>
  Public Overloads MustOverride Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone

  Private Sub InitializeAllBools()
  End Sub

#End Region ' Initialization

#Region " Properties "

#Region " IEntry Properties "

  ''' <summary>
  ''' Gets a string that represents this entity's type in a manner appropriate for logs. Two different entities
  '''  in a common log, which are the same type but not duplicates, should receive the same value in a call
  '''  to this function.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' The name is produced by the shared helper from this instance and the "Name" member rather
      ' than from the runtime type's name.
      Return Common.Util.UtilFuncs.GetTypeName(Of StructureNode)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Base prototypes are appended first, then every prototype registered in this class's shared
  ''' constructor.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers the base Entity entries before this class's, into the same registry.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(Of String)(reg)

    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

#End Region ' IEntry Properties

#Region " ISOSEntity Properties "

  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  ''' <summary>
  ''' Nothing at the root of the tree; FullPath, Depth and GetFullTypeAndIDPath all stop their
  ''' recursion there.
  ''' </summary>
  Public ReadOnly Property ParentNode As StructureNode
    Get
      Return myParentNode
    End Get
  End Property

#End Region ' ISOSEntity Properties

#Region " Owned Model Event Handlers "

  ''' <summary>
  ''' Returns early when nobody subscribes to AddingOwnedModel, so the Context string is built only
  ''' when a listener can read it.
  ''' </summary>
  Private Sub myModels_AddingItem(sender As Object, args As ModifyingListEventArgs(Of Model)) Handles myModels.AddingItem
    If (AddingOwnedModelEvent Is Nothing) Then Exit Sub
    ' Context gives listeners and any cancel message a readable description of the pending change.
    args.Context = "Ownership of " & args.Item.GetTypeAndIDString & " taken by " & TypeName & " """ & FullPath & """"

    RaiseEvent AddingOwnedModel(Me, args)
  End Sub

  Private Sub myModels_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of Model)) Handles myModels.AfterAddingItem
    RaiseEvent AfterAddingOwnedModel(Me, args)
  End Sub

  ''' <summary>
  ''' PropertyChanged for "Models" is raised before the undo work. When ResolveUndoPack yields no
  ''' pack, no undo is recorded and AddedOwnedModel is not raised.
  ''' </summary>
  Private Sub myModels_AddedItem(sender As Object, args As ModifiedListEventArgs(Of Model)) Handles myModels.AddedItem
    RaisePropertyChanged("Models")

    Dim undo As IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of Model)(myModels, AddedOwnedModelEvent)
    If (undo Is Nothing) Then Exit Sub

    ' The insert record keeps the list, item and index of the insertion together with a
    ' description for the undo history.
    undo.Add(New UndoableListInsert(Of Model)(myModels, args.Item, args.Index, "Ownership of " & args.Item.GetTypeAndIDString & " taken by " & TypeName & " """ & FullPath & """"))

    RaiseEvent AddedOwnedModel(Me, New ModifiedListWithUndoEventArgs(Of Model)(args, undo))
  End Sub

  Private Sub myModels_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of Model)) Handles myModels.AddItemCanceled
    RaiseEvent AddOwnedModelCanceled(Me, args)
  End Sub

  Private Sub myModels_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of Model)) Handles myModels.RemovingItem
    ' Same early exit as the add handler: the removal Context is built only when
    ' RemovingOwnedModel has subscribers.
    If (RemovingOwnedModelEvent Is Nothing) Then Exit Sub
    args.Context = "Ownership of " & args.Item.GetTypeAndIDString & " relinquished by " & TypeName & " """ & FullPath & """"

    RaiseEvent RemovingOwnedModel(Me, args)
  End Sub

  Private Sub myModels_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of Model)) Handles myModels.AfterRemovingItem
    RaiseEvent AfterRemovingOwnedModel(Me, args)
  End Sub

  ''' <summary>
  ''' Unlike the add handler, the pack is resolved without the event delegate and the removal record
  ''' is added unconditionally. The pack is then filed under REM_MOD_TAG and passed with
  ''' RemovedOwnedModel, whose handler in this class drops the model's quantity and appends that
  ''' change to the same pack.
  ''' </summary>
  Private Sub myModels_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of Model)) Handles myModels.RemovedItem
    RaisePropertyChanged("Models")

    Dim undo As IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of Model)(myModels)
    undo.Add(New CheckedUndoableListRemove(Of Model)(myModels, args.Item, args.Index, "Ownership of " & args.Item.GetTypeAndIDString & " relinquished by " & TypeName & " """ & FullPath & """"))
    UndoManager.LastUndoPack(REM_MOD_TAG) = undo

    RaiseEvent RemovedOwnedModel(Me, New ModifiedListWithUndoEventArgs(Of Model)(args, undo))
  End Sub

  Private Sub myModels_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of Model)) Handles myModels.RemoveItemCanceled
    RaiseEvent RemoveOwnedModelCanceled(Me, args)
  End Sub

  Private Sub myModels_MovingItem(sender As Object, args As MovingListItemEventArgs(Of Model)) Handles myModels.MovingItem
    If (MovingOwnedModelEvent Is Nothing) Then Exit Sub
    args.Context = "Move of " & args.Item.GetTypeAndIDString & " in " & GetTypeAndIDString & " from index " & CStr(args.Index) & " to " & CStr(args.NewIndex) & " in the list of those owned."

    RaiseEvent MovingOwnedModel(Me, args)
  End Sub

  Private Sub myModels_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of Model)) Handles myModels.AfterMovingItem
    RaiseEvent AfterMovingOwnedModel(Me, args)
  End Sub

  ''' <summary>
  ''' PropertyChanged is raised even with no listeners, but the move undo pack is built only when
  ''' MovedOwnedModel has subscribers.
  ''' </summary>
  Private Sub myModels_MovedItem(sender As Object, args As MovedListItemEventArgs(Of Model)) Handles myModels.MovedItem
    RaisePropertyChanged("Models")
    If (MovedOwnedModelEvent Is Nothing) Then Exit Sub

    Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of Model)(Me, myModels, args)
    RaiseEvent MovedOwnedModel(Me, New MovedListItemWithUndoEventArgs(Of Model)(args, undo))
  End Sub

  Private Sub myModels_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of Model)) Handles myModels.MoveItemCanceled
    RaiseEvent MoveOwnedModelCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Blocks the binding list's create-new-item path: models are never created by a node, only
  ''' referenced from those the system of systems already holds.
  ''' </summary>
  Private Sub myModels_CreateNewItem(forList As Object, ByRef item As Model) Handles myModels.CreateNewItem
    Throw New ApplicationError(Common.Util.UtilFuncs.FirstCharUpper(TypeName) & "s cannot create models.  They can only reference the ones known to the system of systems.")
  End Sub

#End Region ' Owned Model Event Handlers

#Region " Subechelon Methods and Properties "

  Private Sub mySubechelons_AddingItem(sender As Object, args As ModifyingListEventArgs(Of Echelon)) Handles mySubechelons.AddingItem
    ' Because me_AddingSubechelon handles this event on the node itself, the subscriber check
    ' passes for any constructed node, so the name-uniqueness check runs on every subechelon add.
    If (AddingSubechelonEvent Is Nothing) Then Exit Sub
    args.Context = "Addition of " & args.Item.GetTypeAndIDString & " to " & TypeName & " """ & FullPath & """"

    RaiseEvent AddingSubechelon(Me, args)
  End Sub

  Private Sub mySubechelons_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of Echelon)) Handles mySubechelons.AfterAddingItem
    RaiseEvent AfterAddingSubechelon(Me, args)
  End Sub

  ''' <summary>
  ''' Hooks the new child's rename event so its name stays unique among siblings; the matching
  ''' RemoveHandler runs when the child is removed.
  ''' </summary>
  Private Sub mySubechelons_AddedItem(sender As Object, args As ModifiedListEventArgs(Of Echelon)) Handles mySubechelons.AddedItem
    RaisePropertyChanged("Echelons")
    AddHandler args.Item.ChangingStringID, AddressOf subEchelon_ChangingStringID

    ' Passing AddedSubechelonEvent lets the helper decide whether an undo pack is needed; with no
    ' pack the method exits before recording undo or raising AddedSubechelon.
    Dim undo As IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of Echelon)(mySubechelons, AddedSubechelonEvent)
    If (undo Is Nothing) Then Exit Sub

    undo.Add(New UndoableListInsert(Of Echelon)(mySubechelons, args.Item, args.Index, "Add " & args.Item.GetTypeAndIDString & " to " & TypeName & " """ & FullPath & """"))

    RaiseEvent AddedSubechelon(Me, New ModifiedListWithUndoEventArgs(Of Echelon)(args, undo))
  End Sub

  Private Sub mySubechelons_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of Echelon)) Handles mySubechelons.AddItemCanceled
    RaiseEvent AddSubechelonCanceled(Me, args)
  End Sub

  Private Sub mySubechelons_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of Echelon)) Handles mySubechelons.RemovingItem
    If (RemovingSubechelonEvent Is Nothing) Then Exit Sub
    args.Context = "Removal of " & args.Item.GetTypeAndIDString & " from " & TypeName & " """ & FullPath & """"

    RaiseEvent RemovingSubechelon(Me, args)
  End Sub

  Private Sub mySubechelons_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of Echelon)) Handles mySubechelons.AfterRemovingItem
    RaiseEvent AfterRemovingSubechelon(Me, args)
  End Sub

  Private Sub mySubechelons_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of Echelon)) Handles mySubechelons.RemovedItem
    _modelQtys.Remove(args.Item.GUID)

    ' Detaching the rename handler keeps a removed echelon from being checked against this list
    ' and from holding a reference back to this node.
    RemoveHandler args.Item.ChangingStringID, AddressOf subEchelon_ChangingStringID
    RaisePropertyChanged("Echelons")

    Dim undo As IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of Echelon)(mySubechelons, RemovedSubechelonEvent)
    If (undo Is Nothing) Then Exit Sub

    undo.Add(New CheckedUndoableListRemove(Of Echelon)(mySubechelons, args.Item, args.Index, "Remove " & args.Item.GetTypeAndIDString & " from " & TypeName & " """ & FullPath & """"))

    RaiseEvent RemovedSubechelon(Me, New ModifiedListWithUndoEventArgs(Of Echelon)(args, undo))
  End Sub

  Private Sub mySubechelons_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of Echelon)) Handles mySubechelons.RemoveItemCanceled
    RaiseEvent RemoveSubechelonCanceled(Me, args)
  End Sub

  Private Sub mySubechelons_MovingItem(sender As Object, args As MovingListItemEventArgs(Of Echelon)) Handles mySubechelons.MovingItem
    If (MovingSubechelonEvent Is Nothing) Then Exit Sub
    ' The move description is produced by a shared helper from this node and the move arguments,
    ' rather than built inline as for owned models.
    args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of Echelon)(Me, args)

    RaiseEvent MovingSubechelon(Me, args)
  End Sub

  Private Sub mySubechelons_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of Echelon)) Handles mySubechelons.AfterMovingItem
    RaiseEvent AfterMovingSubechelon(Me, args)
  End Sub

  Private Sub mySubechelons_MovedItem(sender As Object, args As MovedListItemEventArgs(Of Echelon)) Handles mySubechelons.MovedItem
    ' PropertyChanged fires for every move; the complementary-move undo pack is created only when
    ' MovedSubechelon has listeners.
    RaisePropertyChanged("Echelons")
    If (MovedSubechelonEvent Is Nothing) Then Exit Sub

    Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of Echelon)(Me, mySubechelons, args)
    RaiseEvent MovedSubechelon(Me, New MovedListItemWithUndoEventArgs(Of Echelon)(args, undo))

  End Sub

  Private Sub mySubechelons_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of Echelon)) Handles mySubechelons.MoveItemCanceled
    RaiseEvent MoveSubechelonCanceled(Me, args)
  End Sub

  Private Sub mySubechelons_CreateNewItem(forList As Object, ByRef item As Echelon) Handles mySubechelons.CreateNewItem
    ' A new echelon is parented to this node and named from the base text "Subechelon", checked
    ' against the current subechelon list.
    item = New Echelon(Me, Common.Identified.UtilFuncs.GenerateTempName(Of Echelon)("Subechelon", 1, mySubechelons, False, False))
  End Sub

  ''' <summary>
  ''' The collection of subechelons owned by this one.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property Subechelons As IKeyedCollectionWithUndo(Of Guid, Echelon)
    Get
      ' Exposes the live list, so adds, removes and moves made through it run the handlers above,
      ' including the name check and undo recording.
      Return mySubechelons
    End Get
  End Property

  ''' <summary>
  ''' Checks the notes in this strucutre node for embedded to-do statements.
  ''' </summary>
  ''' <param name="toDoLog"></param>
  ''' <param name="ignoreCase"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckNodeNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    ' Checks only this node's own notes; subechelon notes are handled by
    ' CheckSubechelonNotesForToDos.
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks the notes in the subordinate echelons for embedded TODO entries.
  ''' </summary>
  ''' <param name="toDoLog">The log to update.</param>
  ''' <param name="ignoreCase"></param>
  ''' <returns>The log containing any newly derived entries from the process.</returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckSubechelonNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(mySubechelons, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Base entity notes are scanned first and the same log is then passed on, so subechelon to-dos
  ''' end up in one log after this node's.
  ''' </summary>
  Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
    Return CheckSubechelonNotesForToDos(toDoLog, ignoreCase)
  End Function

#End Region ' Subechelon Methods and Properties

#Region " Owned Model Methods and Properties "

  ''' <summary>
  ''' The collection of models owned by this one.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property OwnedModels As IKeyedCollectionWithUndo(Of Guid, Model)
    Get
      ' Exposes the live model list; removals through it trigger quantity cleanup in
      ' me_RemovedOwnedModel.
      Return myModels
    End Get
  End Property

  ''' <summary>
  ''' In this base class the hook only returns a validated log and adds no entries; derived nodes
  ''' override it to require models where needed.
  ''' </summary>
  Public Overridable Function CheckHasOwnedModels(Optional errLog As Log = Nothing) As Log
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

  ''' <summary>
  ''' This is a key function that should be called in useability tests in all classes.
  '''  This one ensures that when the structure is "leaf-most", there are models in it
  '''  that actually do something.  A base structure node has no restriction, but derived classes
  '''  should override this function to ensure their condition is satisfied.  Overrides should
  '''  always call this implementation first and then add their own logic or just replace this one
  '''  entirely. 
  ''' </summary>
  ''' <param name="errLog"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function CheckOwnedModels(Optional errLog As Log = Nothing) As Log
    Return CheckHasOwnedModels(errLog)
  End Function

  ''' <summary>
  ''' Example: a freshly created node with zero models and zero subechelons logs a NO_SUBORDINATES
  ''' warning with its capitalised type name and full path; one model or one subechelon is enough to
  ''' suppress it.
  ''' </summary>
  Public Overridable Function CheckHasSubordinates(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    If ((myModels.Count = 0) AndAlso (mySubechelons.Count = 0)) Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_SUBORDINATES, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(TypeName), FullPath)

    Return errLog
  End Function

#End Region ' Owned Model Methods and Properties

  ''' <summary>
  ''' Gets the hierarchy path to this node in the structure of systems.  Note that
  ''' the path will always start with the system of systems.  This function does not
  ''' return the parent node to this one.  To do that, use the ParentNode property.
  ''' </summary>
  ''' <returns>The path to this node.</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property FullPath As String
    Get
      ' Recursion up the parent chain joins StringIDs with "/", e.g. a root "Fleet" with child
      ' "North" and grandchild "A" gives "Fleet/North/A".
      If (myParentNode Is Nothing) Then Return StringID
      Return myParentNode.FullPath & "/" & StringID
    End Get
  End Property

  ''' <summary>
  ''' Same walk as FullPath, but each segment is the type-and-ID string instead of the bare
  ''' StringID.
  ''' </summary>
  Public Overloads Function GetFullTypeAndIDPath() As String
    If (myParentNode Is Nothing) Then Return GetTypeAndIDString()
    Return myParentNode.GetFullTypeAndIDPath() & "/" & GetTypeAndIDString()
  End Function

  ''' <summary>
  ''' Passes the format string to every ancestor, so all segments of the path share one formatting.
  ''' </summary>
  Public Overloads Function GetFullTypeAndIDPath(format As String) As String
    If (myParentNode Is Nothing) Then Return GetTypeAndIDString(format)
    Return myParentNode.GetFullTypeAndIDPath(format) & "/" & GetTypeAndIDString(format)
  End Function

  Public ReadOnly Property Depth As Integer
    Get
      ' Root nodes have depth 0; each step down adds one, so a grandchild of the root reports 2.
      If (myParentNode Is Nothing) Then Return 0
      Return myParentNode.Depth + 1
    End Get
  End Property

#Region " Owned Model Methods and Properties "

  ''' <summary>
  ''' Gets or sets the quantity of the specified model needed assign to this structure node.
  ''' </summary>
  ''' <param name="ofModel"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Default Public Property OwnedModelQuantity(ofModel As Model) As Integer
    Get
      ' Returns 0 when the model is not in OwnedModels, even if the quantity map still holds an
      ' entry for it, and also when the model is owned but has no entry; a quantity is reported
      ' only for an owned model with a stored value.
      If (Not OwnedModels.ContainsKey(ofModel.GUID)) Then Return 0

      Dim prev As Integer = 0
      If (Not _modelQtys.TryGetValue(ofModel.GUID, prev)) Then Return 0

      Return prev
    End Get
    Set(value As Integer)
      ' Public setter wraps the change in a new UndoPack described with the current and new
      ' quantity, then delegates to the two-argument setter, which does the work.
      Dim undos As UndoPack = New UndoPack("Change of quantity for " & ofModel.GetTypeAndIDString & " from " & CStr(OwnedModelQuantity(ofModel)) & " to " & CStr(value) & " in " & TypeName & " """ & FullPath & """.")
      OwnedModelQuantity(ofModel, undos) = value
    End Set
  End Property

  ''' <summary>
  ''' Internal set accessor for the owned model quantity.
  ''' </summary>
  ''' <param name="ofModel"></param>
  ''' <param name="undos"></param>
  ''' <remarks></remarks>
  Default Public WriteOnly Property OwnedModelQuantity(ofModel As Model, undos As IUndoPack) As Integer
    Set(value As Integer)
      ' Flow: read the current value through the getter, raise ChangingOwnedModelQuantity (this
      ' node's own handler cancels negative values), then either record the undo and store the
      ' value, or raise the canceled event and leave the map unchanged.
      Dim prevVal As Integer = OwnedModelQuantity(ofModel)
      Dim args As ModifyingDependentValueEventArgs(Of Model, Integer) = New ModifyingDependentValueEventArgs(Of Model, Integer)(prevVal, value, ofModel, "Model quantity change", False)
      RaiseEvent ChangingOwnedModelQuantity(Me, args)

      If (Not args.Cancel) Then
        ' The undo record stores old and new values with the model as index argument for
        ' MOD_QTY_PROP, so replaying it goes through the one-argument indexer.
        undos.Add(New UndoablePropertyChange(Me, MOD_QTY_PROP, prevVal, value, MakeOwnedModelQuantityUndoDesc(ofModel, prevVal, value), New Object() {ofModel}))

        ' Zero removes the entry instead of storing it, so the map holds only nonzero quantities;
        ' e.g. setting 3 then 0 leaves no entry, and the getter reports 0 either way.
        If (value = 0) Then
          _modelQtys.Remove(ofModel.GUID)
        Else
          _modelQtys(ofModel.GUID) = value
        End If

        RaiseEvent ChangedOwnedModelQuantity(Me, New ModifiedDependentValueWithUndoEventArgs(Of Model, Integer)(args, undos))
        ' PropertyChanged is raised after ChangedOwnedModelQuantity, so event listeners see the
        ' new value before bindings refresh.
        RaisePropertyChanged("OwnedModelQuantity")
      Else
        RaiseEvent ChangeOwnedModelQuantityCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of Model, Integer)(args))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Checks run in a fixed order: a negative quantity logs an error and stops; then the owned/zero
  ''' consistency checks; then, only for owned models with nonzero quantity, comparison with the
  ''' system-of-systems totals.
  ''' </summary>
  Public Overridable Function CheckModelQuantity(ofModel As Model, Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    Dim qty As Integer = OwnedModelQuantity(ofModel)
    If (qty < 0) Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.MOD_QTY_LT_0, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(TypeName))
      Return errLog
    End If

    Dim containsModel As Boolean = OwnedModels.ContainsKey(ofModel.GUID)
    If ((qty <> 0) AndAlso (Not containsModel)) Then LOGENTMGR.AddEntryIf(Of String)(ERRS.QTY_FOR_UNASSIGNED_MODEL, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString), ofModel.GetTypeAndIDString, qty.ToString)
    If ((qty = 0) AndAlso containsModel) Then LOGENTMGR.AddEntryIf(Of String)(ERRS.MOD_QTY_EQ_0, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString))

    ' The total comparisons below are meaningful only for a model that is both owned and given a
    ' nonzero quantity, so all other cases stop here.
    If ((Not containsModel) OrElse (qty = 0)) Then Return errLog

    ' Example: the system of systems reports 10 of a model and this node holds 4, so no
    ' QTY_GT_TOTAL; if the commitment summed over the tree is 11, ASSN_GT_TOTAL is logged with 11,
    ' 10 and 4.
    Dim total As Integer = mySOS(ofModel)
    If (qty > total) Then LOGENTMGR.AddEntryIf(Of String)(ERRS.QTY_GT_TOTAL, errLog, Me, TMODriver.LogEntryRegistry, ofModel.GetTypeAndIDString, GetTypeAndIDString, mySOS.TypeName)

    Dim commitment As Integer = mySOS.TotalCommitment(ofModel)
    If (commitment > total) Then LOGENTMGR.AddEntryIf(Of String)(ERRS.ASSN_GT_TOTAL, errLog, Me, TMODriver.LogEntryRegistry, ofModel.GetTypeAndIDString, TypeName, commitment, total, qty, FullPath)

    Return errLog
  End Function

  ''' <summary>
  ''' Tests a proposed value without storing it; only negative values produce an entry, which is
  ''' what the changing-quantity handler uses to veto a change.
  ''' </summary>
  Public Overridable Function TestModelQuantity(qty As Integer, Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    If (qty < 0) Then LOGENTMGR.AddEntryIf(Of String)(ERRS.MOD_QTY_LT_0, errLog, Me, TMODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(TypeName))

    Return errLog
  End Function

  ''' <summary>
  ''' Only models whose IsSelected flag is set are checked; unselected owned models add nothing to
  ''' the log.
  ''' </summary>
  Public Overridable Function CheckAllModelQuantities(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    For Each ownedModel As Model In Me.OwnedModels
      If (ownedModel.IsSelected) Then CheckModelQuantity(ownedModel, errLog)
    Next ownedModel

    Return errLog
  End Function

#End Region ' Owned Model Methods and Properties

#End Region ' Properties

#Region " Methods "

  ''' <summary>
  ''' Finds the specified node in this structure node.
  ''' </summary>
  ''' <param name="withID">The ID of the structure node to find.</param>
  ''' <returns>The structure node or Nothing if it is not found.</returns>
  ''' <remarks></remarks>
  Public Function FindStructureNode(withID As Guid, Optional throwIfNotFound As Boolean = False, Optional resolveID As Boolean = True) As StructureNode
    ' When resolveID is set, the ID is first mapped through this node's ID map. The search then
    ' tries this node, its direct children, and finally each child's subtree in list order,
    ' returning the first match; it returns Nothing on failure unless throwIfNotFound is set.
    If (resolveID) Then withID = Me.ResolveID(withID)

    If (withID = GUID) Then Return Me

    Dim tmp As Echelon = Nothing
    If (mySubechelons.TryGetItem(withID, tmp)) Then Return tmp
    For Each subEchelon As Echelon In mySubechelons
      tmp = subEchelon.FindSubechelon(withID, False, True)
      If (tmp IsNot Nothing) Then Return tmp
    Next subEchelon

    If (throwIfNotFound) Then Throw New ApplicationError("Unable to find a subechelon with Guid " & withID.ToString & " in " & TypeName & " """ & FullPath & """.")
    Return tmp
  End Function

  ''' <summary>
  ''' Same search as FindStructureNode but never matches this node itself, so the result is always
  ''' an Echelon below it.
  ''' </summary>
  Public Function FindSubechelon(withID As Guid, Optional throwIfNotFound As Boolean = False, Optional resolveID As Boolean = True) As Echelon
    If (resolveID) Then withID = Me.ResolveID(withID)
    Dim tmp As Echelon = Nothing
    If (mySubechelons.TryGetItem(withID, tmp)) Then Return tmp
    For Each subEchelon As Echelon In mySubechelons
      tmp = subEchelon.FindSubechelon(withID, False, True)
      If (tmp IsNot Nothing) Then Return tmp
    Next subEchelon

    If (throwIfNotFound) Then Throw New ApplicationError("Unable to find a subechelon with Guid " & withID.ToString & " in " & TypeName & " """ & FullPath & """.")
    Return tmp
  End Function

  ''' <summary>
  ''' Gets the total commitment of the specified model in this structure and all of its subordinate structures.
  ''' </summary>
  ''' <param name="ofModel"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function TotalCommitment(ofModel As Model) As Integer
    ' Adds this node's quantity to each subechelon's recursive total, e.g. 2 here, 3 in a child
    ' and 1 in a grandchild give 6.
    Dim total As Integer = OwnedModelQuantity(ofModel)

    For Each subEchelon As Echelon In Subechelons
      total += subEchelon.TotalCommitment(ofModel)
    Next subEchelon

    Return total
  End Function

  ''' <summary>
  ''' Base hook adds no entries; derived classes override it to demand subechelons where their rules
  ''' need them.
  ''' </summary>
  Public Overridable Function CheckHasEchelons(Optional errLog As Log = Nothing) As Log
    Return Common.Logging.UtilFuncs.ValidateLog(errLog)
  End Function

  ''' <summary>
  ''' Runs the hook first, then verifies every subechelon into the same log.
  ''' </summary>
  Public Overridable Function CheckEchelons(Optional errLog As Log = Nothing) As Log
    errLog = CheckHasEchelons(errLog)
    Return Common.Entities.UtilFuncs.VerifyEntities(Subechelons, errLog, Nothing)
  End Function

  ''' <summary>
  ''' Base checks run first, then echelons, owned models, selected model quantities and the
  ''' subordinate warning, all written into the one log.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)

    CheckEchelons(errLog)
    CheckOwnedModels(errLog)
    CheckAllModelQuantities(errLog)
    CheckHasSubordinates(errLog)    ' Generates only warning

    Return errLog
  End Function

  Public Overrides Sub Detach()
    ' Clearing the WithEvents SOS field also detaches mySOS_RemovedModel, so a detached node no
    ' longer reacts to model removals in its former system of systems.
    mySOS = Nothing

    MyBase.Detach()
  End Sub

  ''' <summary>
  ''' Must run after deserialization or copying and requires mySOS to be set. Order matters: parent
  ''' first, then owned models from the saved IDs, then subechelons recursively, and only then the
  ''' quantity map, which is filtered against the now-filled model list.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    ' The parent is looked up by the stored ID through the system of systems, searching its whole
    ' tree without throwing.
    myParentNode = mySOS.FindStructureNode(_parentID, False, True)

    If (_modToResolve IsNot Nothing) Then
      For Each uid As Guid In _modToResolve
        Dim tmp As Model = Nothing
        ' Each saved UID is mapped through the SOS ID map before lookup, so a copy picks up the
        ' mapped model; unresolved IDs are skipped and successful ones are added through the list,
        ' which runs its add handlers.
        If (UtilFuncs.ResolveReference(Of Guid, Model, Model)(mySOS.Models, mySOS.ResolveID(uid), tmp, Me)) Then
          Me.myModels.Add(tmp)
        End If
      Next uid
    End If

    Common.Entities.UtilFuncs.ResolveAllReferences(mySubechelons)

    ' A new dictionary is built because keys cannot be rewritten in place; e.g. an entry keyed by
    ' source model GUID A that the map sends to B becomes (B, same quantity).
    Dim newMods As Common.Collections.Dictionary(Of Guid, Integer) = New Common.Collections.Dictionary(Of Guid, Integer)(_modelQtys.Count)
    For Each entry As KeyValuePair(Of Guid, Integer) In _modelQtys
      newMods.Add(mySOS.ResolveID(entry.Key), entry.Value)
    Next entry
    _modelQtys = newMods

    ' Remove any entries that do not exist in the list of models this structure actually contains.
    Dim toRemove As Common.Collections.List(Of Guid) = New Common.Collections.List(Of Guid)(_modelQtys.Count)
    For Each entry As KeyValuePair(Of Guid, Integer) In _modelQtys
      If (Not myModels.ContainsKey(entry.Key)) Then toRemove.Add(entry.Key)
    Next entry
    For Each uid As Guid In toRemove
      _modelQtys.Remove(uid)
    Next uid

    ' Clearing the pending IDs keeps a later call from adding the same models a second time.
    _modToResolve = Nothing
  End Sub

  ''' <summary>
  ''' Clears this node's maps and then, recursively, those of every subechelon.
  ''' </summary>
  Public Overrides Sub ClearIDMaps()
    MyBase.ClearIDMaps()

    Common.Entities.UtilFuncs.ClearAllIDMaps(mySubechelons)
  End Sub

  ''' <summary>
  ''' Events on both lists are suspended around the clear, and contained entities are detached
  ''' before the lists are emptied; quantities are cleared afterwards and base data last.
  ''' </summary>
  Public Overrides Sub ClearAllData()
    myModels.SuspendEvents()
    mySubechelons.SuspendEvents()

    Common.Entities.UtilFuncs.DetachEntities(myModels, mySubechelons)
    myModels.Clear()

    mySubechelons.Clear()

    myModels.ResumeEvents()
    mySubechelons.ResumeEvents()

    _modelQtys.Clear()

    MyBase.ClearAllData()
  End Sub

#Region " Equality / Duplicate Functions "

  ''' <summary>
  ''' Equality operator for base structure node.
  ''' </summary>
  ''' <param name="o1"></param>
  ''' <param name="o2"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Operator =(o1 As StructureNode, o2 As StructureNode) As Boolean
    ' Same reference, or both Nothing, counts as equal. Otherwise the checks go from cheap to
    ' costly: Entity-level equality, parent presence and parent identity, list and map sizes, then
    ' the model lists by UID, the subechelon lists by item equality, and finally the quantity
    ' maps.
    If (DirectCast(o1, Object) Is DirectCast(o2, Object)) Then Return True
    If (Not (CType(o1, Entity) = CType(o2, Entity))) Then Return False

    ' One cannot be inherited from the other in that the parent is a derived class and the child is the base class.
    ' However, children of the same parent must fall into the same type in the class heirarchy.
    If ((o1.myParentNode Is Nothing) <> (o2.myParentNode Is Nothing)) Then Return False
    ' Parents are compared only at Entity level, so this comparison does not walk into the
    ' parents' own lists.
    If ((o1.myParentNode IsNot Nothing) AndAlso (Not (CType(o1.myParentNode, Entity) = CType(o2.myParentNode, Entity)))) Then Return False

    ' Structure Nodes hold much of the overhead for the system so they are often the easiest places to establish
    '  that two objects are not duplicates of one another, and they don't include anything that is pointed to by
    '  subordinates.
    If ((o1._modelQtys.Count <> o2._modelQtys.Count) OrElse (o1.myModels.Count <> o2.myModels.Count) OrElse (o1.mySubechelons.Count <> o2.mySubechelons.Count)) Then Return False

    If (Not Common.Collections.UtilFuncs.ItemListEquality(Of Model, Model)(o1.myModels, o2.myModels, UniquelyIdentifiedComparer(Of Model).INSTANCE)) Then Return False
    If (Not Common.Collections.UtilFuncs.ItemListEquality(Of Echelon, Echelon)(o1.mySubechelons, o2.mySubechelons, Nothing)) Then Return False

    If (Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of Guid, Integer, Integer)(o1._modelQtys, o2._modelQtys, Nothing)) Then Return False

    Return True
  End Operator

  ''' <summary>
  ''' Inequality operator for base structure node.
  ''' </summary>
  ''' <param name="o1"></param>
  ''' <param name="o2"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Operator <>(o1 As StructureNode, o2 As StructureNode) As Boolean
    Return Not (o1 = o2)
  End Operator

  ''' <summary>
  ''' Any non-StructureNode argument, Nothing included, returns False; otherwise the = operator
  ''' decides.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If (obj Is Me) Then Return True

    Dim tmp As StructureNode = TryCast(obj, StructureNode)
    If (tmp Is Nothing) Then Return False
    Return (Me = tmp)
  End Function

  ''' <summary>
  ''' Compares through an ID map so a copy can match its source. The mapped GUID of this node's
  ''' parent must equal the other's parent GUID, models are compared as mapped ID lists, subechelons
  ''' item by item with the same map, and quantity keys are translated through the map.
  ''' </summary>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If (DirectCast(Me, IEntity) Is other) Then Return True

    Dim tmp As StructureNode = TryCast(other, StructureNode)
    If (tmp Is Nothing) Then Return False

    If (Not MyBase.Equals(other, idMap)) Then Return False

    If ((myParentNode Is Nothing) <> (tmp.myParentNode Is Nothing)) Then Return False
    If ((myParentNode IsNot Nothing) AndAlso (idMap(myParentNode) <> tmp.myParentNode.GUID)) Then Return False

    If ((_modelQtys.Count <> tmp._modelQtys.Count) OrElse (myModels.Count <> tmp.myModels.Count) OrElse (mySubechelons.Count <> tmp.mySubechelons.Count)) Then Return False
    If (Not Common.Entities.UtilFuncs.IDListEquality(Of Model, Model)(Me.myModels, tmp.myModels, idMap)) Then Return False
    If (Not Common.Entities.UtilFuncs.ItemListEquality(Of Echelon, Echelon)(Me.mySubechelons, tmp.mySubechelons, idMap, True)) Then Return False

    If (Not Common.Entities.UtilFuncs.ItemDictionaryEquality(Of Integer, Integer)(Me._modelQtys, tmp._modelQtys, idMap, Nothing)) Then Return False

    Return True
  End Function

  ''' <summary>
  ''' Compares content while ignoring GUIDs: parent presence only, sizes, and the model and
  ''' subechelon lists using comparers that skip GUIDs.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
    If (DirectCast(Me, IUniquelyIdentified) Is other) Then Return True

    Dim tmp As StructureNode = TryCast(other, StructureNode)
    If (tmp Is Nothing) Then Return False

    If (Not MyBase.NonGUIDEquals(other)) Then Return False

    If ((myParentNode Is Nothing) <> (tmp.myParentNode Is Nothing)) Then Return False

    If ((_modelQtys.Count <> tmp._modelQtys.Count) OrElse (myModels.Count <> tmp.myModels.Count) OrElse (mySubechelons.Count <> tmp.mySubechelons.Count)) Then Return False
    If (Not Common.Collections.UtilFuncs.ItemListEquality(Of Model, Model)(Me.myModels, tmp.myModels, IUniquelyIdentified.NonGUIDComparer(Of Model).INSTANCE)) Then Return False
    If (Not Common.Collections.UtilFuncs.ItemListEquality(Of Echelon, Echelon)(Me.mySubechelons, tmp.mySubechelons, IUniquelyIdentified.NonGUIDComparer(Of Echelon).INSTANCE)) Then Return False

    ' Quantities are matched by model content. For each entry, the first model in the other node
    ' equal ignoring GUIDs supplies the key to look up there; e.g. "Truck" with GUID A and
    ' quantity 5 matches "Truck" with GUID B only if the other node stores 5 under B.
    For Each entry As KeyValuePair(Of Guid, Integer) In _modelQtys
      ' The indexer lookup relies on every quantity key naming a held model, which
      ' ResolveAllReferences enforces.
      Dim mod1 As Model = myModels(entry.Key)
      Dim matchUID As Guid = Guid.Empty
      For Each mod2 As Model In tmp.myModels
        If (mod2.NonGUIDEquals(mod1)) Then
          matchUID = mod2.GUID
          Exit For
        End If
      Next mod2
      If (matchUID = Guid.Empty) Then Return False
      Dim qty2 As Integer = 0
      If ((Not tmp._modelQtys.TryGetValue(matchUID, qty2)) OrElse (entry.Value <> qty2)) Then Return False
    Next entry

    Return True
  End Function

#End Region ' Equality / Duplicate Functions

#Region " ISOSEntity Methods "

#End Region ' ISOSEntity Methods

#Region " Protected Methods "

  ''' <summary>
  ''' Cancels the add with an error-level reason when the collection already holds an entity with
  ''' the same string ID, so the list never gets a duplicate name.
  ''' </summary>
  Protected Sub me_AddingEntity(Of EntityT As IEntity)(e As EntityT, into As IReadOnlyKeyedCollection(Of Guid, EntityT), cancel As ReasonedCancelEventArgs)
    If (Not Common.Identified.UtilFuncs.CheckIDUniqueness(Of EntityT)(DirectCast(e, IStringIdentified), into)) Then cancel.CancelWithReason("Cannot add " & e.GetTypeAndIDString() & " to " & GetTypeAndIDString() & ".  A " & e.TypeName & " by that name already exists.", LogCategories.[Error])
  End Sub

  ''' <summary>
  ''' Checks that who is really of type T before casting, then applies the shared rename rule
  ''' against the given collection.
  ''' </summary>
  Protected Sub entity_ChangingStringID(Of KeyT, T As {Class, IStringIdentified})(who As IStringIdentified, inCol As IReadOnlyKeyedCollection(Of KeyT, T), tag As String, args As ModifyingValueEventArgs(Of String))
    VerifyType(Of IStringIdentified, T)(who)
    VerifyChangingStringID(Of KeyT, T)(DirectCast(who, T), inCol, tag, args)
  End Sub

  ''' <summary>
  ''' Sets the Context to "&lt;tag&gt; name change" and cancels when another item in inCol already
  ''' uses the new name; who is passed so its own current name is not treated as a clash, e.g.
  ''' renaming "A" to "B" is refused while a sibling "B" exists.
  ''' </summary>
  Protected Sub VerifyChangingStringID(Of KeyT, T As {Class, IStringIdentified})(who As T, inCol As IReadOnlyKeyedCollection(Of KeyT, T), tag As String, args As ModifyingValueEventArgs(Of String))
    args.Context = tag & " name change"
    If (Not Common.Identified.UtilFuncs.CheckIDUniqueness(Of T)(args.NewValue, who, inCol)) Then args.CancelWithReason(tag & " names must be unique and one with the name """ & args.NewValue & """ already exists in " & TypeName & " """ & FullPath & """.", LogCategories.[Error])
  End Sub

#Region " Event Handlers "

  ''' <summary>
  ''' Vetoes negative quantities: for -1 TestModelQuantity logs MOD_QTY_LT_0 and CancelIfErrors
  ''' cancels; 0 and positive values pass.
  ''' </summary>
  Private Sub me_ChangingOwnedModelQuantity(who As StructureNode, args As ModifyingDependentValueEventArgs(Of Model, Integer)) Handles Me.ChangingOwnedModelQuantity
    args.CancelIfErrors(TestModelQuantity(args.NewValue, Nothing))
  End Sub

  ''' <summary>
  ''' When an owned model is removed, its quantity entry is dropped and a change from the old value
  ''' to 0 is added to the removal's own undo pack, so both changes sit in one pack.
  ''' </summary>
  Private Sub me_RemovedOwnedModel(who As StructureNode, args As ModifiedListWithUndoEventArgs(Of Model)) Handles Me.RemovedOwnedModel
    Dim prev As Integer = 0
    If (Not _modelQtys.TryGetValue(args.Item.GUID, prev)) Then Exit Sub

    _modelQtys.Remove(args.Item.GUID)
    args.UndoPack.Add(New UndoablePropertyChange(Me, MOD_QTY_PROP, prev, 0, MakeOwnedModelQuantityUndoDesc(args.Item, prev, 0), New Object() {args.Item}))
  End Sub

  ''' <summary>
  ''' Keeps nodes consistent with the system of systems: a model removed there is also removed here,
  ''' using the SOS's undo pack so both removals share one pack.
  ''' </summary>
  Private Sub mySOS_RemovedModel(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
    If (myModels.ContainsKey(args.Item.GUID)) Then myModels.Remove(args.Item, args.UndoPack)
  End Sub

  ''' <summary>
  ''' Routes a child's rename through the generic check against this node's subechelon list with the
  ''' "Subechelon" tag.
  ''' </summary>
  Private Sub subEchelon_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    entity_ChangingStringID(Of Guid, Echelon)(who, mySubechelons, "Subechelon", args)
  End Sub

  ''' <summary>
  ''' The list's add arguments serve as the cancel target, so a duplicate name stops the add before
  ''' the list changes.
  ''' </summary>
  Private Sub me_AddingSubechelon(who As StructureNode, args As ModifyingListEventArgs(Of Echelon)) Handles Me.AddingSubechelon
    me_AddingEntity(Of Echelon)(args.Item, mySubechelons, args)
  End Sub

#End Region ' Event Handlers

#End Region ' Protected Methods

#End Region ' Methods

#Region " Private Methods "

  ''' <summary>
  ''' Clones each echelon with this node as parent and adds it to the target list in source order.
  ''' </summary>
  Private Sub DuplicateAll(from As Common.Collections.IReadOnlyCollection(Of Echelon), into As Common.Collections.IKeyedCollection(Of Guid, Echelon), copyUID As Boolean)
    For Each subEchelon As Echelon In from
      Dim copy As Echelon = subEchelon.Clone(Me, copyUID)
      into.Add(copy)

      ' When new UIDs are generated, the copy's own ID map is absorbed and the original GUID is
      ' mapped to the copy's, so references resolved later land on the copy instead of the
      ' original.
      If (Not copyUID) Then
        ' This is a copy, so we need to update the ID map here in addition to any functions within
        '  the copy so that any pointing to it from external sources (which will be resolved later)
        '  will otherwise resolve to the copy rather than attempting to resolve again to the 
        '  original.
        IDMapManager.AbsorbFrom(copy)
        IDMapManager(subEchelon.GUID) = copy.GUID
      End If
    Next subEchelon
  End Sub

#End Region ' Private Methods

#Region " Serialization and Deserialization "

  ''' <summary>
  ''' Writes the base entity data, the parent ID and the subechelons; model IDs and quantities are
  ''' written only when non-empty, and models are stored as UIDs rather than as objects.
  ''' </summary>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    into.AddGuid("ParentNodeID", _parentID)
    Common.Entities.UtilFuncs.SerializeEntities(Of Echelon)(into, mySubechelons, typeTag, errLog)

    If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of Model)(myModels)) Then into.AddObject("ModelIDs", Common.Identified.UtilFuncs.ExtractUIDs(Of Model)(myModels, True))
    If (Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of KeyValuePair(Of Guid, Integer))(_modelQtys)) Then into.AddObject("ModelQuantities", _modelQtys)

    Return errLog
  End Function

  ''' <summary>
  ''' Reads the parent ID, subechelons, quantities (an empty dictionary when absent) and the model
  ''' ID list; the parent and models stay unresolved until ResolveAllReferences runs.
  ''' </summary>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    _parentID = Common.Serialization.UtilFuncs.ExtractGuid(from, "ParentNodeID", FullPath)
    Common.Entities.UtilFuncs.DeserializeEntities(Of Echelon)(typeTag, from, errLog, mySubechelons, True, Me, String.Empty)

    _modelQtys = Common.Serialization.UtilFuncs.ExtractObject(Of Common.Collections.IDictionary(Of Guid, Integer))(from, "ModelQuantities", New Common.Collections.Dictionary(Of Guid, Integer), Nothing, FullPath, "")
    _modToResolve = UtilFuncs.ExtractIDList(from, "ModelIDs", FullPath, Nothing, "")

    Return errLog
  End Function

#End Region ' Serialization and Deserialization

#Region " Helper Functions "

  ''' <summary>
  ''' Builds the undo description shared by the quantity setter and the removal handler, e.g. "from
  ''' 4 to 0".
  ''' </summary>
  Protected Function MakeOwnedModelQuantityUndoDesc(ofModel As Model, oldVal As Integer, newVal As Integer) As String
    Return "Change of owned model quantity for " & ofModel.GetTypeAndIDString() & " in " & GetTypeAndIDString() & " from " & CStr(oldVal) & " to " & CStr(newVal) & "."
  End Function

#End Region ' Helper Functions

#Region " Private Enumerations "

  Private Enum Bools As Byte
    USE_RELIABILITY = 0
    USE_FUNCTIONS
    USE_RESOURCES
  End Enum

  ''' <summary>
  ''' Keys into LOGENTMGR's prototype table, numbered 0 to 5 in declaration order and filled in the
  ''' shared constructor.
  ''' </summary>
  Private Enum ERRS As Integer
    NO_SUBORDINATES = 0
    MOD_QTY_LT_0
    MOD_QTY_EQ_0
    QTY_FOR_UNASSIGNED_MODEL
    QTY_GT_TOTAL
    ASSN_GT_TOTAL
  End Enum

#End Region ' Private Enumerations

#Region " Private Member Variables "

  ''' <summary>
  ''' One manager is shared by all structure nodes, so prototypes are registered once per type
  ''' rather than per instance.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(StructureNode), False)

#End Region ' Private Member Variables

#Region " Private Properties "

  ''' <summary>
  ''' The system of systems to which this echelon is attached.
  ''' </summary>
  ''' <remarks></remarks>
  Protected WithEvents mySOS As SystemOfSystems

  ''' <summary>
  ''' Models (platforms) owned at this echelon in the structure.
  ''' </summary>
  ''' <remarks></remarks>
  Private WithEvents myModels As UIDObservableKeyedBindingListWithUndo(Of Model)

  ''' <summary>
  ''' Model quantities needed at this echelon.
  ''' </summary>
  ''' <remarks>
  ''' This list is "real" numbers.
  ''' </remarks>
  Private _modelQtys As Common.Collections.IDictionary(Of Guid, Integer)

  ''' <summary>
  ''' Subechelons depending upon this one.
  ''' </summary>
  ''' <remarks></remarks>
  Private WithEvents mySubechelons As UIDObservableKeyedBindingListWithUndo(Of Echelon)

  ''' <summary>
  ''' Models that were defined the last time this was serialized, but have not yet been resolved.
  ''' </summary>
  ''' <remarks></remarks>
  Private _modToResolve As System.Collections.Generic.ICollection(Of Guid)

  ''' <summary>
  ''' The parent ID until we can resolve it.
  ''' </summary>
  ''' <remarks></remarks>
  Private _parentID As Guid

  ''' <summary>
  ''' The parent node to this one in the structure.  This is Nothing for the SOS and 
  '''  needs to be set for all derived classes.
  ''' </summary>
  ''' <remarks>Well, it's complicated.  This needs to be protected (Protected WithEvents
  '''  myParentNode As StructureNode) for the SystemOfSystems and protected (and cast as 
  '''  the type of the parent element) in the derived classes to point to the current
  '''  parent.</remarks>
  Protected WithEvents myParentNode As StructureNode

#End Region ' Private Properties

End Class
