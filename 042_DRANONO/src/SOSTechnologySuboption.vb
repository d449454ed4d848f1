Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Identified
Imports Common.Undoing

''' <summary>
''' Describes a technology function that can effect one or more responses
''' of a <see cref="SystemOfSystems"/>.
''' </summary>
<TypeNameAttribute("system of systems technology suboption")>
Public Class SOSTechnologySuboption : Inherits TechnologySuboption : Implements ISOSEntity

#Region " Events "

  Public Event AddingVariant As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifyingListEventArgs(Of SOSTechnologySuboptionVariant))
  Public Event AfterAddingVariant As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifyingListEventArgs(Of SOSTechnologySuboptionVariant))
  Public Event AddedVariant As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifiedListWithUndoEventArgs(Of SOSTechnologySuboptionVariant))
  Public Event AddVariantCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifyListCanceledEventArgs(Of SOSTechnologySuboptionVariant))
  Public Event RemovingVariant As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifyingListEventArgs(Of SOSTechnologySuboptionVariant))
  Public Event AfterRemovingVariant As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifyingListEventArgs(Of SOSTechnologySuboptionVariant))
  Public Event RemovedVariant As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifiedListWithUndoEventArgs(Of SOSTechnologySuboptionVariant))
  Public Event RemoveVariantCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologySuboption, ModifyListCanceledEventArgs(Of SOSTechnologySuboptionVariant))

#End Region

#Region " Variable Declarations "
  Private _vars2Resolve As Common.Collections.ICollection(Of Guid)
#End Region

#Region " Protected Fields "

  ''' <summary>
  ''' Provides access to the <see cref="SystemOfSystems"/> to which
  ''' this <see cref="SOSTechnologySuboption"/> applies.
  ''' </summary>
  Protected WithEvents mySOS As SystemOfSystems

  ''' <summary>
  ''' Provides access to the parent <see cref="SOSTechnologyOption"/>.
  ''' </summary>
  Protected WithEvents mySOSOption As SOSTechnologyOption

  ''' <summary>
  ''' Provides access to the bridge technologies that provide alternative implementations
  ''' of this suboption.
  ''' </summary>
  Protected WithEvents myVariants As UIDObservableKeyedBindingListWithUndo(Of SOSTechnologySuboptionVariant)

#End Region

#Region " Self-Referencers "

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SOSTechnologySuboption)(Me, "Name")
    End Get
  End Property

#End Region

#Region " Self-Facade "

  ''' <inheritdoc cref="ISOSEntity.SystemOfSystems"/>
  Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  ''' <inheritdoc/>
  ''' <remarks> In addition to the base check, this implementation also considers a
  ''' <see cref="SharedModelTechnologySuboption"/> to be the same technology if its parent is the same technology. </remarks>
  Public Overrides Function IsSameTechnology(other As TechnologySuboption) As Boolean
    ' Besides the base check, a shared-model suboption counts as the same technology when its
    ' Parent does. The test recurses through Me, so a chain of shared-model parents is followed
    ' up to the first one that is not shared-model.
    If MyBase.IsSameTechnology(other) Then Return True

    Dim otherSharedModelSubcption = TryCast(other, SharedModelTechnologySuboption)
    If otherSharedModelSubcption Is Nothing Then Return False

    Return Me.IsSameTechnology(otherSharedModelSubcption.Parent)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function IsPresent(inConfig As SOSUpgradeConfiguration, inDr As DateRange) As Boolean
    ' Looks up the suboption that the configuration installs for this option over inDr, then
    ' compares that suboption's technology with this one.
    Dim map As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = inConfig.GetUpgradeMap(SOSOption)
    Dim valueAtDr As SOSTechnologySuboption = map.FindItem(inDr, False).Value
    Return Me.IsSameTechnology(valueAtDr)
  End Function

  ''' <summary>
  ''' Provides access to the parent <see cref="SOSTechnologyOption"/>.
  ''' </summary>
  Public ReadOnly Property SOSOption As SOSTechnologyOption
    Get
      Return mySOSOption
    End Get
  End Property

  ''' <inheritdoc/>
  Public Overrides ReadOnly Property ParentSuboption As TechnologySuboption
    Get
      ' An SOS suboption is top level, so it never has a parent suboption.
      Return Nothing
    End Get
  End Property

  ''' <inheritdoc cref="TechnologySuboption.Variants"/>
  Public ReadOnly Property SOSVariants As IKeyedCollectionWithUndo(Of Guid, SOSTechnologySuboptionVariant)
    Get
      Return myVariants
    End Get
  End Property

  ''' <summary>
  ''' Creates a new <see cref="SOSTechnologySuboptionVariant"/> of this <see cref="SOSTechnologySuboption"/>.
  ''' </summary>
  Public Overrides Function CreateVariant(name As String) As TechnologySuboption
    ' References are resolved at once, so the new variant can be used before it is added to any
    ' list.
    Dim newVar = New SOSTechnologySuboptionVariant(Me, name)
    newVar.ResolveAllReferences()
    Return newVar
  End Function

  ''' <summary>
  ''' Provides access to the <see cref="TechnologySuboption"/>s that are variants of this
  ''' <see cref="TechnologySuboption"/>.
  ''' </summary>
  Public Overrides ReadOnly Property Variants As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
    Get
      Return _baseVariantView
    End Get
  End Property
  Private ReadOnly _baseVariantView As KeyedCollectionBaseView(Of Guid, SOSTechnologySuboptionVariant, TechnologySuboption)

  ''' <summary>
  ''' Provides access to the <see cref="TechnologySuboption"/>s that compete with this <see cref="TechnologySuboption"/>
  ''' to become its peer's variant.
  ''' </summary>
  Public Overrides ReadOnly Property SiblingVariants As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
    Get
      ' It is not a variant, so nothing competes with it for the variant slot.
      Return TechnologySuboption.EMPTY_SUBOPT_LIST
    End Get
  End Property

#End Region

#Region " Validation "

  ''' <summary>
  ''' Checks a technology suboption that is selected but is not slated to effect
  ''' any responses yet does effect a response.  If one is found, then an entry is made to
  ''' the specified <paramref name="errLog"/>.
  ''' </summary>
  ''' <remarks>
  ''' When making the entry, we specify that the validation error does not invalidate
  ''' the states of the object.
  ''' </remarks>
  Public Overridable Function CheckHasEffects(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    'Only validate suboptions that are selected on active options.
    If Not IsSelected OrElse Not [Option].IsSelected Then Return errLog
    ' Nothing is logged when the suboption already has effects or when the SOS has no responses
    ' at all.
    If HasEffects OrElse Not mySOS.HasResponses Then Return errLog

    Dim hasDirRes = mySOS.HasDirectResponses(False)
    Dim hasIndirRes = mySOS.HasIndirectResponses(False)

    ' An entry is made only when both the direct and the indirect response queries, each called
    ' with False, report none.
    If (Not hasDirRes AndAlso Not hasIndirRes) Then _
      errLog.AddEntry(LogCategories.Error,
                      Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString(True)) & " is not slated to affect any responses.",
                      Nothing)

    Return errLog
  End Function

  ''' <summary>
  ''' Performs a check on this Suboption to make sure it has effects, adding entries to the errLog for any problems found.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' Unselected suboptions, or ones on unselected options, return before the base checks run,
    ' so those checks are skipped as well.
    ValidateLog(errLog)

    'Only validate suboptions that are selected on active options.
    If Not IsSelected OrElse Not [Option].IsSelected Then Return errLog

    'Ensure common checks pass
    Call MyBase.VerifyUsability(errLog)

    'Ensure SOS suboptions have effects.
    CheckHasEffects(errLog)
    Return errLog
  End Function

#End Region

#Region " Reference Resolution "

  ''' <summary>
  ''' Resolves all references to and from this <see cref="SOSTechnologySuboption"/>.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    ' Constraint effects refer to SOS constraints, so their IDs are resolved through the SOS's
    ' ID map rather than the option's.
    Dim resolveSOSID As Converter(Of Guid, Guid) = Function(id As Guid) mySOS.ResolveID(id)
    Me.ResolveConEffectEntities(mySOS.EffectedConstraints, resolveSOSID)

    'Now resolve the bridge buy variants
    If _vars2Resolve Is Nothing Then Exit Sub
    ' _vars2Resolve is filled only by the copy constructor and Deserialize. A suboption built
    ' from an option alone leaves it Nothing and has no variants to resolve.
    For Each var As Guid In _vars2Resolve
      Dim bridge As SOSTechnologySuboption = Nothing
      ' Each saved GUID is mapped through the option's ID map, then looked up among the option's
      ' suboptions. DirectCast throws if the suboption found is not an
      ' SOSTechnologySuboptionVariant.
      ResolveReference(mySOSOption.SOSSuboptions, myOption.ResolveID(var), bridge, Me)
      'Add this suboption as the bridge buy variant.
      myVariants.Add(DirectCast(bridge, SOSTechnologySuboptionVariant))
    Next
  End Sub

  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()

    ' Events are suspended around the clear so that the variant handlers below do not raise
    ' per-item removal events or build undo packs for the emptied list.
    myVariants.SuspendEvents()
    DetachEntities(myVariants)
    myVariants.Clear()
    myVariants.ResumeEvents()
  End Sub

  ''' <inheritdoc/>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New SOSTechnologySuboption(Me, copyUID)
  End Function

  Public Overrides Function Clone(forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
    Dim sosOpt = TryCast(forOpt, SOSTechnologyOption)
    If sosOpt Is Nothing Then
      Throw New ApplicationError("The TechnologyOption argument to the " &
              "Clone( TechnologyOption, TimeframeProvider, Boolean) method for an " &
                  "SOSTechnologySuboption must be a SOSTechnologyOption.  Received a " & forOpt.GetType().Name & ".")
    End If

    Return New SOSTechnologySuboption(Me, sosOpt, copyUID)
  End Function


  ''' <summary>
  ''' This opertation is not allowed on an <see cref="SOSTechnologySuboption"/>.
  ''' </summary>
  ''' <remarks>
  ''' This operation cannot be called for any instance of an <see cref="SOSTechnologySuboption"/>
  ''' because cloning them requires knowledge of the <see cref="SOSTechnologyOption"/>
  ''' to which they belong.  This signature does not allow specification of that <see cref="SOSTechnologyOption"/>.
  ''' </remarks>
  Public Overridable Overloads Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
    ' This overload always throws, because a suboption cannot be cloned without its owning
    ' option.
    Throw New ApplicationError("The Clone(SystemOfSystems, Boolean) method cannot be used for a system of " &
              "systems technology suboption because it requires knowledge of its owning option.  Please use the Clone(TechnologyOption, TimeframeProvider, Boolean) method instead.")
  End Function

  ''' <inheritdoc/>
  Public Overrides Sub Detach()
    ' The SOS and option references are cleared before the base detach runs.
    mySOS = Nothing
    mySOSOption = Nothing
    MyBase.Detach()
  End Sub

#End Region

#Region " Useful over-rideables "

  ''' <inheritdoc/>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim c As SOSTechnologySuboption = TryCast(obj, SOSTechnologySuboption)
    If c Is Nothing Then Return False

    ' Value equality goes through the = operator: the base fields must match, and the variant
    ' lists must match by UID.
    Return Me = c
  End Function

  ''' <inheritdoc/>
  Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim c As SOSTechnologySuboption = TryCast(other, SOSTechnologySuboption)
    If c Is Nothing Then Return False

    If Not MyBase.Equals(other, idMap) Then Return False

    ' idMap lets variant GUIDs differ between the two instances, for example when comparing with
    ' a copy.
    Return IDListEquality(myVariants, c.myVariants, idMap)
  End Function

  ''' <inheritdoc/>
  Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim c As SOSTechnologySuboption = TryCast(other, SOSTechnologySuboption)
    If c Is Nothing Then Return False

    If Not MyBase.NonGUIDEquals(other) Then Return False

    ' Variants are compared by content, ignoring GUIDs.
    Return ItemListEquality(myVariants, c.myVariants, IUniquelyIdentified.NonGUIDComparer(Of SOSTechnologySuboptionVariant).INSTANCE)
  End Function

#End Region

#Region " Operators "

  ''' <inheritdoc/>
  Public Shared Operator =(o1 As SOSTechnologySuboption, o2 As SOSTechnologySuboption) As Boolean
    ' This also covers both operands being Nothing.
    If o1 Is o2 Then Return True

    ' The casts make this comparison use the TechnologySuboption operator, so it does not
    ' recurse into this one.
    If (CType(o1, TechnologySuboption) = CType(o2, TechnologySuboption)) = False Then Return False
    If Not ItemListEquality(o1.myVariants, o2.myVariants, UniquelyIdentifiedComparer(Of SOSTechnologySuboptionVariant).INSTANCE) Then Return False
    Return True
  End Operator

  ''' <inheritdoc/>
  Public Shared Operator <>(o1 As SOSTechnologySuboption, o2 As SOSTechnologySuboption) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region

#Region " IEntity Implementation "

  ''' <inheritdoc/>
  ''' <exception cref="ApplicationError"> If the <paramref name="typeTag"/> is not a barebones string indicating the
  ''' type of entity for which data is being serialized. </exception>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Only the variants' UIDs are written here, and the key is left out when there are none. The
    ' variants themselves are stored as suboptions of the option and are linked again in
    ' ResolveAllReferences.
    If Not myVariants.IsNullOrEmpty() Then into.AddObject("Variants", myVariants.ExtractUIDs(True))

    Return errLog
  End Function

  ''' <inheritdoc/>
  ''' <exception cref="ApplicationError"> If the <paramref name="typeTag"/> is not a barebones string indicating the
  ''' type of entity for which data is being deserialized. </exception>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' When the "Variants" key is missing, the result is an empty list rather than Nothing, so
    ' ResolveAllReferences simply adds nothing.
    _vars2Resolve = from.ExtractObject(Of Common.Collections.ICollection(Of Guid))("Variants",
                                                                            New Common.Collections.List(Of Guid),
                                                                            Nothing, StringID, "")

    Return errLog
  End Function

#End Region

#Region " Event Handlers "

#Region " Variant Event Handlers "

  Private Sub myVariants_AddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.AddingItem
    ' AddingVariantEvent is the event's backing delegate. It is Nothing when no one subscribes,
    ' and then building the context string is skipped.
    If AddingVariantEvent Is Nothing Then Exit Sub
    args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & "."
    RaiseEvent AddingVariant(Me, args)
  End Sub

  Private Sub myVariants_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.AfterAddingItem
    RaiseEvent AfterAddingVariant(Me, args)
  End Sub

  ''' <summary>
  ''' Each variant is locked as soon as it joins the list. AddedVariant is raised only when an
  ''' undo pack was created.
  ''' </summary>
  Private Sub myVariants_AddedItem(sender As Object, args As ModifiedListEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.AddedItem
    RaisePropertyChanged(NameOf(Variants))

    'Lock the variant once it is added to the variant.
    args.Item.Lock()

    Dim up As IUndoPack = CreateUndoableListInsert(myVariants, AddedVariantEvent, args, Me, "")
    If up Is Nothing Then Exit Sub
    RaiseEvent AddedVariant(Me, New ModifiedListWithUndoEventArgs(Of SOSTechnologySuboptionVariant)(args, up))
  End Sub

  Private Sub myVariants_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.AddItemCanceled
    RaiseEvent AddVariantCanceled(Me, args)
  End Sub

  Private Sub myVariants_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.RemovingItem
    ' When nobody listens for RemovingVariant, the context string is not built.
    If RemovingVariantEvent Is Nothing Then Exit Sub
    args.Context = "Removal of " & args.Item.GetTypeAndIDString() & " from " & GetTypeAndIDString() & "."
    RaiseEvent RemovingVariant(Me, args)
  End Sub

  Private Sub myVariants_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.AfterRemovingItem
    RaiseEvent AfterRemovingVariant(Me, args)
  End Sub

  Private Sub myVariants_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.RemovedItem
    RaisePropertyChanged(NameOf(Variants))

    ' RemovedVariant is raised only when the checked removal yields an undo pack.
    Dim up As IUndoPack = CreateCheckedUndoableListRemove(myVariants, RemovedVariantEvent, args, Me, "")
    If up Is Nothing Then Exit Sub
    RaiseEvent RemovedVariant(Me, New ModifiedListWithUndoEventArgs(Of SOSTechnologySuboptionVariant)(args, up))
  End Sub

  Private Sub myVariants_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of SOSTechnologySuboptionVariant)) Handles myVariants.RemoveItemCanceled
    RaiseEvent RemoveVariantCanceled(Me, args)
  End Sub

  Private Sub myVariants_CreateNewItem(forList As Object, ByRef item As SOSTechnologySuboptionVariant) Handles myVariants.CreateNewItem
    ' The temporary name is built from StringID and is generated against the names already in
    ' myVariants.
    item = New SOSTechnologySuboptionVariant(Me, Identified.UtilFuncs.GenerateTempName(Of SOSTechnologySuboptionVariant)(StringID, 1, myVariants, False, False))
  End Sub

#End Region

#Region " SOS Event Handlers "

  ''' <summary>
  ''' Keeps the rule that a suboption with variants always affects the SOS cost constraint: the
  ''' removal is cancelled with a validation error instead of going ahead.
  ''' </summary>
  Private Sub me_RemovingConstraintEffects(sender As TechnologySuboption, args As SingleValueCancelEventArgs(Of Constraint)) Handles Me.RemovingConstraintEffects

    'Ensure we are not removing the cost constraint from a suboption that has bridge buy variants.
    Dim costCon As SOSCostConstraint = mySOS.CostConstraint
    ' If the SOS has no cost constraint, there is nothing to guard.
    If costCon Is Nothing Then Exit Sub

    'Is this the cost constraint?
    If args.Value.GUIDEquals(costCon) AndAlso myVariants.Count > 0 Then _
      args.CancelWithReason("Cost constraint effects cannot be removed for " & GetTypeAndIDString() & " because it has " &
      "bridge buy variants.  A suboption with bridge buy variants must effect the cost constraint.", LogCategories.Error)
  End Sub

  ''' <summary>
  ''' Variants are removed before OnConstraintRemoved runs, and both steps record into the same
  ''' undo pack as the constraint removal.
  ''' </summary>
  Private Sub mySOS_RemovedConstraint(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySOS.RemovedConstraint
    'If the cost con has been removed, then we must remove our bridge buy variants.
    Dim costCon As SOSCostConstraint = TryCast(args.Item, SOSCostConstraint)
    ' Variants exist only while the SOS has a cost constraint, so removing that constraint
    ' removes every variant. The RemovingItem handler is detached for the loop and reattached
    ' afterwards, so per-variant RemovingVariant events are not raised.
    If costCon IsNot Nothing AndAlso myVariants.Count > 0 Then

      'Remove the variant removing handler first since we do not need guards
      'that check for the cost constraint.
      RemoveHandler myVariants.RemovingItem, AddressOf myVariants_RemovingItem

      'Now remove the variants themselves
      Dim up As IUndoPack = args.UndoPack
      ' When several variants go at once, their removals are grouped in one pack with ALL
      ' behaviour and nested in the constraint's pack, so a single undo restores every variant
      ' together with the cost constraint.
      If myVariants.Count > 1 AndAlso up.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
        up = New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
        args.UndoPack.Add(up)
      End If
      ' The loop ends only because removing a variant from the option raises RemovedSuboption,
      ' and that handler takes it out of myVariants; removing straight from myVariants would
      ' leave it among the option's suboptions.
      While myVariants.Count > 0
        mySOSOption.SOSSuboptions.Remove(myVariants(0), up)
      End While

      'Re-add the removing handler
      AddHandler myVariants.RemovingItem, AddressOf myVariants_RemovingItem
    End If

    'Finally, remove the reference to this technology from the cost constraint.
    OnConstraintRemoved(args.Item, args.UndoPack)
  End Sub

#End Region

#Region " SOS Option Event Handlers "

  ''' <summary>
  ''' Variants are added to this list by following the option's suboption list, so a variant
  ''' becomes ours only after it has been added to the option and its ParentSOSSuboption is this
  ''' instance.
  ''' </summary>
  Private Sub mySOSOption_AddedSuboption(sender As SOSTechnologyOption, args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)) Handles mySOSOption.AddedSuboption
    Dim sub1 As SOSTechnologySuboption = args.Item

    'If the suboption is not a variant, then
    'we bail out early.
    Dim bridgeBuy As SOSTechnologySuboptionVariant = TryCast(sub1, SOSTechnologySuboptionVariant)
    If bridgeBuy Is Nothing Then Exit Sub

    'If this variant belongs to me, then
    'add it to my variants.
    If bridgeBuy.ParentSOSSuboption Is Me Then myVariants.Add(bridgeBuy, args.UndoPack)
  End Sub

  ''' <summary>
  ''' This runs for every suboption removed from the option, not only variants. Matching is by
  ''' GUID, and the option's undo pack is reused.
  ''' </summary>
  Private Sub mySOSOption_RemovedSuboption(sender As SOSTechnologyOption, args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)) Handles mySOSOption.RemovedSuboption
    myVariants.Remove(args.Item.GUID, args.UndoPack)
  End Sub

#End Region

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Creates a new <see cref="SOSTechnologySuboption"/> for the <paramref name="tecOpt"/>
  ''' which manages technology effecting responses of the <paramref name="tecOpt"/>'s
  ''' <see cref="SystemOfSystems"/>.
  ''' </summary>
  Public Sub New(tecOpt As SOSTechnologyOption)
    Me.New(tecOpt, String.Empty)
  End Sub

  ''' <summary>
  ''' Creates a new <see cref="SOSTechnologySuboption"/> for the <paramref name="tecOpt"/>
  ''' which manages technology effecting responses of the <paramref name="tecOpt"/>'s
  ''' <see cref="SystemOfSystems"/>.
  ''' </summary>
  Public Sub New(tecOpt As SOSTechnologyOption, name As String)
    MyBase.New(tecOpt, tecOpt.SystemOfSystems, tecOpt.SystemOfSystems, name)
    ' The list starts with capacity 8 and keeps its items sorted in ascending order.
    myVariants = New UIDObservableKeyedBindingListWithUndo(Of SOSTechnologySuboptionVariant)(8, SortType.Default)
    _baseVariantView = New KeyedCollectionBaseView(Of Guid, SOSTechnologySuboptionVariant, TechnologySuboption)(myVariants)

    'Store a reference to the parent option.
    mySOSOption = tecOpt
    ' mySOS is always taken from the option, so the two cannot point at different systems of
    ' systems.
    mySOS = mySOSOption.SystemOfSystems
  End Sub

  ''' <summary>
  ''' Instantiates a <see cref="SOSTechnologySuboption"/> identical to <paramref name="copy"/>.
  ''' </summary>
  ''' <remarks>
  ''' <note type="note">
  ''' Circular references to parent and to other referenced entities is not made here.
  ''' The assumption is that proper updating of these references is handled by the owning
  ''' container when is performing the copy operation.
  ''' </note>
  ''' </remarks>
  Public Sub New(copy As SOSTechnologySuboption, forTecOpt As SOSTechnologyOption, Optional copyUID As Boolean = True)
    MyBase.New(copy, forTecOpt, forTecOpt.SystemOfSystems, forTecOpt.SystemOfSystems, copyUID)
    myVariants = New UIDObservableKeyedBindingListWithUndo(Of SOSTechnologySuboptionVariant)(8, SortType.Default)
    _baseVariantView = New KeyedCollectionBaseView(Of Guid, SOSTechnologySuboptionVariant, TechnologySuboption)(myVariants)

    'Store a reference to the SOS + SOS Option
    mySOSOption = forTecOpt
    mySOS = mySOSOption.SystemOfSystems

    'Store bridge buy variants to as To-Do items to be resolved later.
    _vars2Resolve = New Common.Collections.List(Of Guid)(copy.myVariants.Count)
    For Each var In copy.myVariants
      _vars2Resolve.Add(var.GUID)
    Next
  End Sub

  ''' <summary>
  ''' Instantiates a <see cref="SOSTechnologySuboption"/> identical to <paramref name="copy"/>.
  ''' </summary>
  ''' <remarks>
  ''' <note type="note">
  ''' Circular references to parent and to other referenced entities is not made here.
  ''' The assumption is that proper updating of these references is handled by the owning
  ''' container when is performing the copy operation.
  ''' </note>
  ''' </remarks>
  Public Sub New(copy As SOSTechnologySuboption, Optional copyUID As Boolean = False)
    ' The clone goes into the same option as the original.
    Me.New(copy, copy.mySOSOption, copyUID)
  End Sub

#End Region

End Class
