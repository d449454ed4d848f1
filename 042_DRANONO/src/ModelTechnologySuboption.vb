Imports System.Diagnostics.CodeAnalysis
Imports Common
Imports Common.CONSTANTS
Imports Common.DATERANGE_CONSTANTS
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
''' <summary>
''' This is a top-level model suboption. It keeps its bridge-buy variants in step with its owning
''' option and with the model's cost constraint.
''' </summary>
<TypeName("model technology suboption")>
Public Class ModelTechnologySuboption
  Inherits TechnologySuboption
  Implements IModelEntity

#Region "Class Details"

  ''' <summary>
  ''' The values key the log prototypes set up in the shared constructor.
  ''' </summary>
  Private Enum ERRS
    NO_AFFECTED_RESP_FUNCS
    TOO_MANY_COMPS
    NEGATIVE_COMPS
  End Enum

#End Region ' Class Details

#Region "Variable Declarations"

  ''' <summary>
  ''' An empty list of model technology suboptions
  ''' </summary>
  Protected Shared ReadOnly EMPTY_MODEL_SUBOPT_LIST As New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboption)(8, SortType.Default)

  ''' <summary>
  ''' The IDs of the variants that remain to be resolved
  ''' </summary>
  Private _vars2Resolve As System.Collections.Generic.ICollection(Of Guid)

#End Region ' Variable Declarations

#Region "Events"

#Region "Variants"

  ''' <summary>
  ''' Occurs on adding a new variant to me
  ''' </summary>
  Public Event AddingVariant As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifyingListEventArgs(Of ModelTechnologySuboptionVariant))
  ''' <summary>
  ''' This is raised after an addition proceeds, and no context is set here.
  ''' </summary>
  Public Event AfterAddingVariant As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifyingListEventArgs(Of ModelTechnologySuboptionVariant))
  ''' <summary>
  ''' This carries the undo pack. It is raised only when one was created.
  ''' </summary>
  Public Event AddedVariant As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifiedListWithUndoEventArgs(Of ModelTechnologySuboptionVariant))
  Public Event AddVariantCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifyListCanceledEventArgs(Of ModelTechnologySuboptionVariant))

  ''' <summary>
  ''' Occurs on removing a variant from me
  ''' </summary>
  Public Event RemovingVariant As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifyingListEventArgs(Of ModelTechnologySuboptionVariant))
  ''' <summary>
  ''' This is raised after a removal proceeds, and no context is set here.
  ''' </summary>
  Public Event AfterRemovingVariant As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifyingListEventArgs(Of ModelTechnologySuboptionVariant))
  ''' <summary>
  ''' This carries the undo pack. It is raised only when one was created.
  ''' </summary>
  Public Event RemovedVariant As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifiedListWithUndoEventArgs(Of ModelTechnologySuboptionVariant))
  Public Event RemoveVariantCanceled As Common.Events.UtilFuncs.EventHandler(Of ModelTechnologySuboption, ModifyListCanceledEventArgs(Of ModelTechnologySuboptionVariant))

#End Region ' Variants

#End Region ' Events

#Region "Properties"

#Region "Private"

  ''' <summary>
  ''' The model that owns me
  ''' </summary>
  Protected WithEvents myModel As Model

  ''' <summary>
  ''' The system of systems that ultimately owns me
  ''' </summary>
  Protected WithEvents mySOS As SystemOfSystems

  ''' <summary>
  ''' The model technology option that owns me
  ''' </summary>
  Protected WithEvents myModelOption As ModelTechnologyOption

  ''' <summary>
  ''' The collection of variants of me
  ''' </summary>
  Protected WithEvents myVariants As UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboptionVariant)

#End Region ' Private

#End Region ' Properties

#Region "Public"

#Region "Logging"

  ''' <summary>
  ''' The log prototypes for me
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(ModelTechnologySuboption), False)

  ''' <summary>
  ''' Runs once per type. It fills the prototypes keyed by ERRS before any instance logs.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NO_AFFECTED_RESP_FUNCS) = MakePrototype(LogCategories.Warning, "{0} of {1}  is not slated to affect any responses.", "All response functions in the problem are marked for internal evaluation and none are affected by this suboption.  Therefore, this suboption can have no impact if chosen in a solution.", {"The type and name of the technology suboption including the option type and name.", "The type and name of the model to which this option belongs."})
    LOGENTMGR.Prototype(ERRS.TOO_MANY_COMPS) = MakePrototype(LogCategories.Error, "Addition of {0} of component ""{1}"" to {2} will result in a quantity of {3} which is greater than the number contained by {4} ({5}).", "Adding the supplied number of components to the indicated equation modification will result in an over commitment of that component type according to the number of them specified in the model.", {"The number of the components being added.", "The name of the component for which some quantity is being added.", "The type and name of the cutset to which components are to be added.", "The quantity that would result if the specified number of components were added.", "The total number of the component defined in the model."})
    LOGENTMGR.Prototype(ERRS.NEGATIVE_COMPS) = MakePrototype(LogCategories.Error, "Removal of {0} of component ""{1}"" from {2} will result in a quantity of {3} which is negative.", "Removing the supplied number of components from the indicated equation modification will result in a negative number of them used by the equation modification.", {"The number of the components being removed.", "The name of the component for which some quantity is being removed.", "The type and name of the cutset from which components are to be removed.", "The quantity that would result if the specified number of components were removed."})
    LOGENTMGR.AssertEntityType(GetType(ModelTechnologySuboption))
  End Sub

  ''' <summary>
  ''' Base prototypes come first, then this class's own, all into the same list.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Registers all log entries that I might make.
  ''' </summary>
  ''' <param name="reg">The log entry registry</param>
  Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    ' The base registers its entries first, because this method shadows rather than overrides.
    TechnologySuboption.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

#End Region ' Logging

#Region "Property Accessors"

  ''' <summary>
  ''' Gets my type name
  ''' </summary>
  Public Overrides ReadOnly Property TypeName As String
    Get
      ' The type name is read from the TypeName attribute on this class.
      Return GetTypeName(Of ModelTechnologySuboption)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Gets the parent suboption of me
  ''' </summary>
  Public Overrides ReadOnly Property ParentSuboption As TechnologySuboption
    Get
      ' This is always Nothing here. A suboption of this class is not itself a variant of
      ' another.
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Gets the variants of me
  ''' </summary>
  Public ReadOnly Property ModelVariants As IKeyedCollectionWithUndo(Of Guid, ModelTechnologySuboptionVariant)
    Get
      ' This returns the live list, not a copy, so changes made through it raise the variant
      ' events and undo packs.
      Return myVariants
    End Get
  End Property

#End Region ' Property Accessors

#End Region ' Public

#Region "Functions"

#Region "Protected"

  ''' <summary>
  ''' Creates a variant of me
  ''' </summary>
  ''' <param name="name">name of variant to create</param>
  Public Overrides Function CreateVariant(ByVal name As String) As TechnologySuboption
    Dim var As New ModelTechnologySuboptionVariant(Me, name)
    ' A new variant resolves its references at once, so it is usable before being added to any
    ' list.
    var.ResolveAllReferences()
    Return var
  End Function

#End Region ' Protected

#Region "Public"

#Region "Collection View"

  Private ReadOnly _baseVariantView As KeyedCollectionBaseView(Of Guid, ModelTechnologySuboptionVariant, TechnologySuboption)

  ''' <summary>
  ''' Gets the read only view of the suboption variants of me
  ''' </summary>
  Public Overrides ReadOnly Property Variants As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
    Get
      Return _baseVariantView
    End Get
  End Property

  ''' <summary>
  ''' Gets the read only view of the the sibling suboption variants of me
  ''' </summary>
  Public Overrides ReadOnly Property SiblingVariants As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
    Get
      ' This is always the shared empty list, so this class reports no siblings.
      Return EMPTY_SUBOPT_LIST
    End Get
  End Property

#End Region ' Collection View

#Region "Access"

  ''' <summary>
  ''' Determines if I am present in a given upgrade configuration during a given date range.  I am present if a suboption in my option that is being effected is substituted for me in the given configuration or if I am the only suboption being effected and none is substituted for me.
  ''' </summary>
  ''' <param name="inConfig">The system of systems upgrade configuration to consider</param>
  ''' <param name="inDr">The date range to consider</param>
  ''' <returns>True if present, false if not</returns>
  Public Overrides Function IsPresent(ByVal inConfig As SOSUpgradeConfiguration, ByVal inDr As DateRange) As Boolean
    ' Presence is decided by which suboption the configuration's upgrade map holds for my option
    ' over the given range. It is then compared as the same technology, not by reference.
    Dim uc As ModelUpgradeConfiguration = inConfig(Model)
    Dim sosOptUMap As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) = uc.GetUpgradeMap(ModelOption)
    Dim sosOpt As ModelTechnologySuboption = sosOptUMap.FindItem(inDr, False).Value
    Return IsSameTechnology(sosOpt)
  End Function

#End Region ' Access

#End Region ' Public

#End Region ' Functions

#Region "Interfaces"

#Region "IModelEntity"

  ''' <summary>
  ''' Gets the model that owns me
  ''' </summary>
  Public ReadOnly Property Model As Model Implements IModelEntity.Model
    Get
      Return myModel
    End Get
  End Property

  ''' <summary>
  ''' Gets my system of systems
  ''' </summary>
  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

#End Region ' IModelEntity

#End Region ' Interfaces

#Region "General Type Specific Content"

#Region "Properties"

#Region "Public"

#Region "Property Accessors"

  ''' <summary>
  ''' Gets the model option that owns me
  ''' </summary>
  Public ReadOnly Property ModelOption As ModelTechnologyOption
    Get
      Return myModelOption
    End Get
  End Property

#End Region 'Property Accessors
#End Region 'Public

#End Region 'Properties

#Region "Functions"

#Region "Private"

  ''' <summary>
  ''' Ensures that I have effects on something if I am selected
  ''' </summary>
  ''' <param name="errLog">The error log to receive any generated messages</param>
  ''' <returns>The error log</returns>
  ''' <remarks>If I have no effects and there are responses defined, but no response functions affected by any other choices that can effect them, this method logs an error.</remarks>
  Public Overridable Function CheckHasEffects(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    'Return without effect unless I am selected
    If Not IsSelected OrElse Not [Option].IsSelected Then Return errLog

    'Ignore this option if I have effects or there are no responses
    If HasEffects OrElse Not myModel.HasResponses Then Return errLog

    'Check if there are any responses that don't have other choices that can effect them.
    Dim hasDirectResponses As Boolean = myModel.HasDirectResponses
    Dim hasIndirectResponses As Boolean = myModel.HasIndirectResponses
    ' The warning is logged only when the model has neither direct nor indirect responses.
    ' Message argument {0} is my type and ID with the first letter upper case, and {1} is the
    ' model's.
    If Not hasDirectResponses AndAlso Not hasIndirectResponses Then LOGENTMGR.AddEntryIf(ERRS.NO_AFFECTED_RESP_FUNCS, errLog, TMODriver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString(True)), myModel.GetTypeAndIDString)
    Return errLog

  End Function

  ''' <summary>
  ''' Verifies whether or not I can be used.  I can be used only if the model in which I aam used has response functions that are affected by me.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    'Return without effect unless I am selected
    If Not IsSelected OrElse Not [Option].IsSelected Then Return errLog

    'Check the base
    MyBase.VerifyUsability(errLog)

    'Check that I have an effect
    CheckHasEffects(errLog)

    'That's all
    Return errLog
  End Function

#End Region ' Private

#Region "Public"

#Region "Clone"

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New ModelTechnologySuboption(Me, copyUID)
  End Function

  ''' <summary>
  ''' Clones me for a model
  ''' </summary>
  ''' <param name="forModel">The new model to which I belong</param>
  ''' <param name="copyUID">True to copy the existing UID, false to get a clean one</param>
  ''' <returns>The cloned object</returns>
  Public Overridable Overloads Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
    ' This overload always throws, because a model suboption cannot be built without its owning
    ' option.
    Throw New ApplicationError("The Clone(Model, Boolean) method cannot be used for a model technology suboption because it requires knowledge of its owning option.  Please use the Clone(TechnologyOption, Boolean) method instead.")
  End Function

  Public Overrides Function Clone(ByVal forOpt As TechnologyOption, Optional ByVal copyUID As Boolean = False) As TechnologySuboption
    Dim modOpt As ModelTechnologyOption = TryCast(forOpt, ModelTechnologyOption)
    ' Model suboptions need a model option as owner, so any other option type is rejected.
    If modOpt Is Nothing Then Throw New ApplicationError("The TechnologyOption argument to the Clone( TechnologyOption, Boolean) method for a ModelTechnologySuboption must be a ModelTechnologyOption.  Received a " & forOpt.GetType.Name & ".")
    ' The target option's model is passed as the time provider for the copy.
    Return New ModelTechnologySuboption(Me, modOpt, modOpt.Model, copyUID)
  End Function

#End Region ' Clone

#Region "Maps"

  Public Overrides Sub ClearIDMaps()
    MyBase.ClearIDMaps()
    ' Variant ID maps are cleared along with the base ones.
    ClearAllIDMaps(myVariants)
  End Sub

#End Region ' Maps

#Region "Checking"

  ''' <summary>
  ''' Checks the notes of my variants for ToDos
  ''' </summary>
  ''' <param name="toDoLog">The log to receive ToDos</param>
  ''' <param name="ignoreCase">True to ignore case, false to honor it</param>
  ''' <returns>The toDoLog</returns>
  Public Overridable Function CheckVariantNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myVariants, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks my notes, variants for ToDos
  ''' </summary>
  ''' <param name="toDoLog">The log to receive ToDos</param>
  ''' <param name="ignoreCase">True to ignore case, false to honor it</param>
  ''' <returns>The toDoLog</returns>
  Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    ' My own notes are checked first, then my variants' notes into the same log.
    toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
    CheckVariantNotesForToDos(toDoLog, ignoreCase)
    Return toDoLog
  End Function

#End Region ' Checking

#Region "Resolving"

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    ' Constraint effects are resolved against my model's constraints, through my model's ID map.
    ResolveConEffectEntities(myModel.Constraints, Function(id As Guid) myModel.ResolveID(id))
    ' The list is filled by Deserialize or by the copy constructor. It holds only IDs, so
    ' variants are attached here once the option's suboptions exist. When it is Nothing there is
    ' nothing to attach.
    If _vars2Resolve IsNot Nothing Then
      For Each varID In _vars2Resolve
        Dim var As ModelTechnologySuboption = Nothing
        ' The ID is mapped through the option and then looked up among the option's model
        ' suboptions, so a copy binds to the variants in its own option.
        ResolveReference(myModelOption.ModelSuboptions, myOption.ResolveID(varID), var, Me)
        myVariants.Add(var)
      Next varID
    End If
  End Sub

#End Region ' Resolving

#Region "Detaching"

  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()
    ' Events are suspended so that detaching and clearing the variants raises no per-item change
    ' or undo events.
    myVariants.SuspendEvents()
    DetachEntities(myVariants)
    myVariants.Clear()
    myVariants.ResumeEvents()
  End Sub

  Public Overrides Sub Detach()
    ' Setting these WithEvents fields to Nothing also unhooks their Handles methods, so a
    ' detached suboption stops reacting to its model and option.
    myModel = Nothing
    myModelOption = Nothing
    mySOS = Nothing
    MyBase.Detach()
  End Sub

#End Region ' Detaching

#Region "Compare"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim casObj As ModelTechnologySuboption = TryCast(obj, ModelTechnologySuboption)
    ' This defers to the = operator, which compares base state and the variant lists.
    Return casObj IsNot Nothing AndAlso Me = casObj
  End Function

  Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    'Trivially true
    If other Is Me Then Return True

    'Compare as technology suboption
    Dim vOther As ModelTechnologySuboption = TryCast(other, ModelTechnologySuboption)

    'Fail if nothing
    If vOther Is Nothing Then Return False

    'Fail if base fails
    If Not MyBase.Equals(other, idMap) Then Return False

    'Compare contents of variants
    Return IDListEquality(myVariants, vOther.myVariants, idMap)

  End Function

  Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
    'Trivially true
    If other Is Me Then Return True

    'Compare as technology
    Dim vOther As ModelTechnologySuboption = TryCast(other, ModelTechnologySuboption)

    'Fail if nothing
    If vOther Is Nothing Then Return False

    'Fail if base fails
    If Not MyBase.NonGUIDEquals(other) Then Return False

    'Compare contents of variants
    Return ItemListEquality(myVariants, vOther.myVariants, IUniquelyIdentified.NonGUIDComparer(Of ModelTechnologySuboptionVariant).INSTANCE)

  End Function

  Public Shared Operator =(ByVal o1 As ModelTechnologySuboption, ByVal o2 As ModelTechnologySuboption) As Boolean
    If o1 Is o2 Then Return True
    ' The cast selects the base operator for the inherited fields.
    If Not CType(o1, TechnologySuboption) = CType(o2, TechnologySuboption) Then Return False
    ' Variant lists are compared item by item with a UID comparer. Equals(IEntity,
    ' GUIDMapManager) instead maps IDs, and NonGUIDEquals ignores GUIDs.
    If Not ItemListEquality(o1.myVariants, o2.myVariants, UniquelyIdentifiedComparer(Of ModelTechnologySuboptionVariant).INSTANCE) Then Return False
    Return True
  End Operator

  Public Shared Operator <>(ByVal o1 As ModelTechnologySuboption, ByVal o2 As ModelTechnologySuboption) As Boolean
    Return Not o1 = o2
  End Operator

#End Region ' Compare

#Region "Serialization"

  ''' <summary>
  ''' Serializes me
  ''' </summary>
  ''' <param name="typeTag">The serialized type tag for this object</param>
  ''' <param name="into">The output archive node into which I am to be stored</param>
  ''' <param name="forAppVersion">The version of the application for which we are serializing data</param>
  ''' <param name="errLog">A log to which errors are to be logged</param>
  ''' <returns>The error log to which errors were written</returns>
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log

    'Let the base do it first
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    '''''''variants
    If myVariants.Count > 0 Then
      ' The key is written only when there are variants. Deserialize must tolerate its absence.
      into.AddObject("Variants", ExtractUIDs(myVariants, True))
    End If

    'Return any errors
    Return errLog

  End Function

  ''' <summary>
  ''' Deserializes me
  ''' </summary>
  ''' <param name="typeTag">The serialized type tag for this object</param>
  ''' <param name="from">The input archive node from which I am to be loaded</param>
  ''' <param name="forAppVersion">The version of the application for which we are deserializing data</param>
  ''' <param name="errLog">A log to which errors are to be logged</param>
  ''' <returns>The error log to which errors were written</returns>
  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    'Load the base
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    '''''''variants
    _vars2Resolve = ExtractIDList(from, "Variants", StringID, Nothing, "")

    'Return any errors
    Return errLog

  End Function

#End Region ' Serialization

#End Region

#End Region 'Functions

#Region "Child Events"

  Private Sub myVariants_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.AddingItem
    'Cancel if no handlers
    If AddingVariantEvent Is Nothing Then Exit Sub

    'Set context and raise
    args.Context = "Addition of " & args.Item.GetTypeAndIDString & " to " & GetTypeAndIDString() & "."
    ' Exiting early when nothing listens avoids building the context string. Handlers may cancel
    ' the addition through args.
    RaiseEvent AddingVariant(Me, args)
  End Sub

  Private Sub myVariants_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.AfterAddingItem
    RaiseEvent AfterAddingVariant(Me, args)
  End Sub

  ''' <summary>
  ''' The added variant is locked before the undo step is recorded.
  ''' </summary>
  Private Sub myVariants_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.AddedItem
    RaisePropertyChanged(NameOf(Variants))

    'Lock the item
    args.Item.Lock()

    'Add an undo
    Dim udp As IUndoPack = CreateUndoableListInsert(myVariants, AddedVariantEvent, args, Me, "")
    ' The undo pack may be Nothing. In that case AddedVariant is not raised, though the property
    ' change already was.
    If udp IsNot Nothing Then
      RaiseEvent AddedVariant(Me, New ModifiedListWithUndoEventArgs(Of ModelTechnologySuboptionVariant)(args, udp))
    End If

  End Sub

  Private Sub myVariants_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.AddItemCanceled
    RaiseEvent AddVariantCanceled(Me, args)
  End Sub

  Private Sub myVariants_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.RemovingItem
    'Cancel if no handlers
    If RemovingVariantEvent Is Nothing Then Exit Sub

    'Set context and raise
    args.Context = "Removal of " & args.Item.GetTypeAndIDString & " from " & GetTypeAndIDString() & "."
    RaiseEvent RemovingVariant(Me, args)
  End Sub

  Private Sub myVariants_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.AfterRemovingItem
    RaiseEvent AfterRemovingVariant(Me, args)
  End Sub

  Private Sub myVariants_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.RemovedItem
    RaisePropertyChanged(NameOf(Variants))

    'Add an undo
    Dim udp As IUndoPack = CreateCheckedUndoableListRemove(myVariants, RemovedVariantEvent, args, Me, "")
    ' As for additions, RemovedVariant is raised only when an undo pack was created.
    If udp IsNot Nothing Then
      RaiseEvent RemovedVariant(Me, New ModifiedListWithUndoEventArgs(Of ModelTechnologySuboptionVariant)(args, udp))
    End If

  End Sub

  Private Sub myVariants_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of ModelTechnologySuboptionVariant)) Handles myVariants.RemoveItemCanceled
    RaiseEvent RemoveVariantCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Creates and new item for myVariants
  ''' </summary>
  Private Sub myVariants_CreateNewItem(ByVal forList As Object, ByRef item As ModelTechnologySuboptionVariant) Handles myVariants.CreateNewItem
    ' A temporary name is generated against the existing variants.
    item = New ModelTechnologySuboptionVariant(Me, GenerateTempName(Of ModelTechnologySuboptionVariant)(StringID, 1, myVariants, False, False))
  End Sub

#End Region 'Child Events

#Region "Event observers and overridables"

  ''' <summary>
  ''' When we remove cost constraint effects, ensure that no cost constraint effects remain on me if I have bridge buy variants
  ''' </summary>
  Private Sub me_RemovingConstraintEffects(ByVal sender As TechnologySuboption, ByVal args As SingleValueCancelEventArgs(Of Constraint)) Handles Me.RemovingConstraintEffects

    'If we don't have a cost constraint do nothing
    Dim costC As ModelCostConstraint = myModel.CostConstraint
    ' Without a cost constraint on the model, no removal is blocked.
    If costC Is Nothing Then Exit Sub

    'If the constraint whose effects are being removed is not the cost constraint, do nothing
    If Not args.Value.GUIDEquals(costC) Then Exit Sub

    'At this point, args.Value is equal to the cost constraint.  If we have bridge-buy variants, then we must cancel removing this effect
    If myVariants.Count > 0 Then args.CancelWithReason("Cost constraint effects cannot be removed for " & GetTypeAndIDString() & " because it has bridge buy variants.  A suboption with bridge buy variants must effect the cost constraint.", LogCategories.Error)

  End Sub

  ''' <summary>
  ''' When a model constraint has been removed, if it was the cost constraint and I have variants (I am a bridge buy suboption,) remove the variants
  ''' </summary>
  Private Sub myModel_RemovedConstraint(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) Handles myModel.RemovedConstraint

    'If the constraint removed is not a cost constraint, or we have no variants, skip this
    If TypeOf args.Item Is ModelCostConstraint AndAlso myVariants.Count > 0 Then

      'Detach myself from events
      RemoveHandler myVariants.RemovingItem, AddressOf myVariants_RemovingItem

      'Get an udp to use
      Dim udp As IUndoPack = args.UndoPack
      ' Records whether a load pack was pushed here, so that exactly that one is popped
      ' afterwards.
      Dim loadCompound As Boolean = False

      'When our options have multiple suboptions, it is possible that we will have contributions from multiple suboptions.  We therefore need a load pack into which we can load the unresolve event for each such suboption
      If myVariants.Count > 1 AndAlso udp.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
        Dim lp As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
        udp.PushLoadPack(lp)
        loadCompound = True
      End If

      'Remove the variants
      Do While myVariants.Count > 0
        ' Each removal from the option raises its RemovedSuboption event, which takes the
        ' variant out of myVariants, so index 0 always holds the next one. The loop relies on
        ' that cascade to shrink the list.
        myModelOption.ModelSuboptions.Remove(myVariants(0), udp)
      Loop

      'Reattach the unresolve handler
      AddHandler myVariants.RemovingItem, AddressOf myVariants_RemovingItem
      ' Pops only the pack this handler pushed, and only after the RemovingItem handler is back.
      ' The caller's pack is then left as it came in.
      If loadCompound Then udp.PopLoadPack()
    End If

    'Process the constraint removal
    OnConstraintRemoved(args.Item, args.UndoPack)
  End Sub

  Private Sub myModelOption_AddedSuboption(ByVal sender As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption)) Handles myModelOption.AddedSuboption
    ' Every suboption added to my option arrives here. Only variants whose ParentModelSuboption
    ' is this instance join myVariants, and they share the caller's undo pack.
    Dim item As ModelTechnologySuboption = args.Item, var As ModelTechnologySuboptionVariant = TryCast(item, ModelTechnologySuboptionVariant)

    'If the added suboption is not a variant of me, just return
    If var Is Nothing Then Exit Sub

    'Only if the added variant is a real variant of me, add it
    If var.ParentModelSuboption Is Me Then myVariants.Add(var, args.UndoPack)
  End Sub

  Private Sub myModelOption_RemovedSuboption(ByVal sender As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption)) Handles myModelOption.RemovedSuboption
    ' This is called for every suboption removed from my option, not only my variants. The
    ' lookup is by GUID.
    myVariants.Remove(args.Item.GUID, args.UndoPack)
  End Sub

#End Region 'Event observers and overridables

#Region "Construction and Destruction"

  Public Sub New(ByVal tecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider)
    Me.New(tecOpt, outerTimeProvider, String.Empty)
  End Sub

  Public Sub New(ByVal tecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider, ByVal name As String)
    MyBase.New(tecOpt, tecOpt.Model, outerTimeProvider, name)

    'Initialize empty variants
    myVariants = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboptionVariant)(8, SortType.Default)
    ' The view wraps the same list and therefore always reflects current variants, exposed as
    ' the base type.
    _baseVariantView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboptionVariant, TechnologySuboption)(myVariants)

    'Store the link to my model option and various parents
    Me.myModelOption = tecOpt
    ' The model comes from the option, so suboption and option always share one model.
    Me.myModel = myModelOption.Model
    Me.mySOS = tecOpt.SystemOfSystems
  End Sub

  ''' <summary>
  ''' Variant IDs are copied, not the variants themselves. The new suboption has no variants until
  ''' ResolveAllReferences binds the IDs against forTecOpt.
  ''' </summary>
  Public Sub New(ByVal copy As ModelTechnologySuboption, ByVal forTecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = True)
    MyBase.New(copy, forTecOpt, forTecOpt.Model, outerTimeProvider, copyUID)

    'Initialize empty variants
    myVariants = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboptionVariant)(8, SortType.Default)
    ' Same as the other constructor. The view must wrap the new list.
    _baseVariantView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboptionVariant, TechnologySuboption)(myVariants)

    'Store the link to my model option and various parents
    Me.myModelOption = forTecOpt
    ' As above, the model and system of systems follow the owning option.
    Me.myModel = myModelOption.Model
    Me.mySOS = forTecOpt.SystemOfSystems

    'Copy the other's variant ids.
    _vars2Resolve = ExtractUIDs(copy.myVariants, True)
  End Sub

  Public Sub New(ByVal copy As ModelTechnologySuboption, Optional copyUID As Boolean = False)
    ' The copy keeps the source's option and time provider. Here copyUID defaults to False,
    ' unlike the three-argument constructor.
    Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
  End Sub

#End Region ' Construction and Destruction

#End Region ' General Type Specific Content

End Class
