' Defines an abstract site-level dependency made of one target term, an option entity plus a
' suboption, and an ordered, undoable, GUID-keyed list of dependency terms; subclasses supply only
' Describe. Target changes go through the undo manager, and the term list's own add, remove and
' move events are re-raised as dependency events, with undo packs attached once the change is
' done. Validation writes every problem into one shared log. Serialization writes the target under
' a fixed child tag and then the terms. After loading, ResolveAllReferences links each term to a
' microgrid of the owning site, and the protected FindEntity overloads let subclasses look
' entities up by GUID.
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Public MustInherit Class SiteDependency
  Inherits SiteEntity

  Public MustOverride Function Describe(Optional inHTML As Boolean = False) As String

  Public Event AddingDependencyTerm As EventHandler(Of SiteDependency, ModifyingListEventArgs(Of DependencyTerm))
  Public Event AfterAddingDependencyTerm As EventHandler(Of SiteDependency, ModifyingListEventArgs(Of DependencyTerm))
  Public Event AddedDependencyTerm As EventHandler(Of SiteDependency, ModifiedListWithUndoEventArgs(Of DependencyTerm))
  Public Event AddDependencyTermCanceled As EventHandler(Of SiteDependency, ModifyListCanceledEventArgs(Of DependencyTerm))

  Public Event RemovingDependencyTerm As EventHandler(Of SiteDependency, ModifyingListEventArgs(Of DependencyTerm))
  Public Event AfterRemovingDependencyTerm As EventHandler(Of SiteDependency, ModifyingListEventArgs(Of DependencyTerm))
  Public Event RemovedDependencyTerm As EventHandler(Of SiteDependency, ModifiedListWithUndoEventArgs(Of DependencyTerm))
  Public Event RemoveDependencyTermCanceled As EventHandler(Of SiteDependency, ModifyListCanceledEventArgs(Of DependencyTerm))

  Public Event MovingDependencyTerm As EventHandler(Of SiteDependency, MovingListItemEventArgs(Of DependencyTerm))
  Public Event AfterMovingDependencyTerm As EventHandler(Of SiteDependency, MovingListItemEventArgs(Of DependencyTerm))
  Public Event MovedDependencyTerm As EventHandler(Of SiteDependency, MovedListItemWithUndoEventArgs(Of DependencyTerm))
  Public Event MoveDependencyTermCanceled As EventHandler(Of SiteDependency, MoveListItemCanceledEventArgs(Of DependencyTerm))

  Public Event ChangingTargetOption As EventHandler(Of SiteDependency, ModifyingValueEventArgs(Of IEntity))
  Public Event AfterChangingTargetOption As EventHandler(Of SiteDependency, ModifyingValueEventArgs(Of IEntity))
  Public Event ChangedTargetOption As EventHandler(Of SiteDependency, ModifiedValueWithUndoEventArgs(Of IEntity))
  Public Event ChangeTargetOptionCanceled As EventHandler(Of SiteDependency, ModifyValueCanceledEventArgs(Of IEntity))

  Public Event ChangingTargetSuboption As EventHandler(Of SiteDependency, ModifyingValueEventArgs(Of Object))
  Public Event AfterChangingTargetSuboption As EventHandler(Of SiteDependency, ModifyingValueEventArgs(Of Object))
  Public Event ChangedTargetSuboption As EventHandler(Of SiteDependency, ModifiedValueWithUndoEventArgs(Of Object))
  Public Event ChangeTargetSuboptionCanceled As EventHandler(Of SiteDependency, ModifyValueCanceledEventArgs(Of Object))

#Region "Fields"
  ''' <summary>
  ''' Type.EmptyTypes selects the parameterless TargetOption, because a lookup by name alone would
  ''' be ambiguous with the indexed overload that takes an undo pack; the same holds for
  ''' SUBOPT_ENT_PROP.
  ''' </summary>
  Private Shared ReadOnly OPT_ENT_PROP As System.Reflection.PropertyInfo = GetType(SiteDependency).GetProperty("TargetOption", Type.EmptyTypes)
  Private Shared ReadOnly SUBOPT_ENT_PROP As System.Reflection.PropertyInfo = GetType(SiteDependency).GetProperty("TargetSuboption", Type.EmptyTypes)

  ''' <summary>
  ''' Shared by every instance and filled once by the shared constructor, keyed by the ERRS values
  ''' at the end of the class.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

  ''' <summary>
  ''' Child name that marks the target term in an archive; Deserialize relies on it to tell the
  ''' target apart from the ordinary terms, which are also DependencyTerm nodes.
  ''' </summary>
  Private Const TARGET_TERM_TAG As String = "TargetTerm"

  Private WithEvents myTarget As DependencyTerm
  Private WithEvents myTerms As UIDObservableKeyedBindingListWithUndo(Of DependencyTerm)

#End Region

#Region "Constructors"

  Shared Sub New()
    LOGENTMGR = New LogEntryManager(Of Integer)(GetType(SiteDependency))
    ' Each prototype has a message with numbered placeholders, an explanation, and one description
    ' per argument; the Check functions below pass the arguments in that same order, this
    ' dependency's type-and-ID first and then the site's.
    LOGENTMGR.Prototype(ERRS.NO_TARGET_OPT) = MakePrototype(LogCategories.Error, "{0}, of {1} does not have a defined target option.", "A dependency without a defined target option is incomplete.", {"The type and name of the dependency.", "The type and name of the microgrid owner of this dependency."})
    LOGENTMGR.Prototype(ERRS.NO_TARGET_SUBOPT) = MakePrototype(LogCategories.Error, "{0}, of {1} does not have a defined target suboption.", "A dependency without a defined target suboption is incomplete.", {"The type and name of the dependency.", "The type and name of the microgrid owner of this dependency."})
    LOGENTMGR.Prototype(ERRS.NO_TERMS) = MakePrototype(LogCategories.Error, "{0}, of {1} does not have any terms defined.", "A dependency without any defined terms is incomplete.", {"The type and name of the dependency.", "The type and name of the microgrid owner of this dependency."})
    LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error, "{0} has not been added to the Microgrid.", "This can happen when a dependency instance is created but not explicitly added to a microgrid.", {"The type and name of this microgrid dependency."})

    LOGENTMGR.AssertEntityType(GetType(SiteDependency))
  End Sub

  Public Sub New(s As Site)
    Me.New(s, "")
  End Sub

  Public Sub New(s As Site, name As String)
    MyBase.New(s, name, True, True)
    ' Unsorted, so the list keeps insertion order and moves matter; 8 is only the starting
    ' capacity.
    myTerms = New UIDObservableKeyedBindingListWithUndo(Of DependencyTerm)(8, SortType.Unsorted)
    ' A new dependency always has a target term object, but its option and suboption start empty,
    ' which the Check functions report.
    myTarget = New DependencyTerm()
  End Sub

  Public Sub New(copy As MicrogridDependency)
    MyBase.New(copy, copy.Site, True)
    myTerms = New UIDObservableKeyedBindingListWithUndo(Of DependencyTerm)(8, SortType.Unsorted)
    myTarget = copy.TargetTerm
    copy.Terms.CopyTo(myTerms)
  End Sub

  Public Sub New(copy As SiteDependency, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Site, copyUID)
  End Sub

  ''' <summary>
  ''' Builds an independent copy for the given site: the target and each term are cloned, keeping
  ''' their GUIDs only when copyUID is True.
  ''' </summary>
  Public Sub New(copy As SiteDependency, forSite As Site, Optional copyUID As Boolean = False)
    MyBase.New(copy, forSite, copyUID)
    myTerms = New UIDObservableKeyedBindingListWithUndo(Of DependencyTerm)(8, SortType.Unsorted)
    myTarget = copy.myTarget.Clone(copyUID)
    myTerms = New UIDObservableKeyedBindingListWithUndo(Of DependencyTerm)()
    For Each t In copy.myTerms
      myTerms.Add(New DependencyTerm(t, copyUID))
    Next
  End Sub

#End Region

#Region "Properties"

#Region "Target"
  ''' <summary>
  ''' Exposes the target term object itself, so changes made through it skip the undo and change
  ''' events that the TargetOption and TargetSuboption setters raise.
  ''' </summary>
  Public ReadOnly Property TargetTerm As DependencyTerm
    Get
      Return myTarget
    End Get
  End Property
#Region "TargOption"
  <EventAffiliatedValue()>
  Public Property TargetOption As IEntity
    Get
      Return myTarget.OptionEntity
    End Get
    Set(value As IEntity)
      ' Wraps a plain assignment in a fresh pack so it is undoable alone; callers that group
      ' several edits into one undo step pass their own pack to the indexed overload.
      TargetOption(New UndoPack()) = value
    End Set
  End Property
  Public WriteOnly Property TargetOption(undos As IUndoPack) As IEntity
    Set(value As IEntity)
      ' Returning on the same reference keeps a no-op assignment from recording an undo entry or
      ' firing the change events.
      If (value Is TargetOption) Then Return
      ' Hands the undo manager the current and new value, a lambda that writes into the target
      ' term, the four target-option events, the PropertyChanged callback, the cached PropertyInfo
      ' and a readable description, all in one call.
      UndoManager.ExecuteUndoablePropertyChange(Of SiteDependency, IEntity)(Me, StringID, "TargetOption",
                                                                            myTarget.OptionEntity, value,
                                                                            Sub(v As IEntity) myTarget.OptionEntity = v, ChangingTargetOptionEvent, AfterChangingTargetOptionEvent, ChangedTargetOptionEvent, ChangeTargetOptionCanceledEvent,
                                                                            Sub(s As String) RaisePropertyChanged(s), OPT_ENT_PROP, "Target Option",
                                                                            Common.Undoing.UtilFuncs.BuildChangeDescription(Of IEntity)("target option", TypeName, TargetOption, value), undos)
    End Set
  End Property
#End Region
#Region "Targ Suboption"
  <EventAffiliatedValue()>
  Public Property TargetSuboption() As Object
    Get
      Return myTarget.SuboptionEntity
    End Get
    Set(value As Object)
      TargetSuboption(New UndoPack()) = value
    End Set
  End Property
  Public WriteOnly Property TargetSuboption(undos As IUndoPack) As Object
    Set(value As Object)
      ' Is compares references, so only the very same object returns early; a different object
      ' holding an equal value still goes through the undo path.
      If (value Is TargetSuboption) Then Return
      UndoManager.ExecuteUndoablePropertyChange(Of SiteDependency, Object)(Me, StringID, "TargetSuboption",
                                                                            myTarget.SuboptionEntity, value,
                                                                            Sub(v As Object) myTarget.SuboptionEntity = v, ChangingTargetSuboptionEvent, AfterChangingTargetSuboptionEvent, ChangedTargetSuboptionEvent, ChangeTargetSuboptionCanceledEvent,
                                                                            Sub(s As String) RaisePropertyChanged(s), SUBOPT_ENT_PROP, "Target Suboption",
                                                                            Common.Undoing.UtilFuncs.BuildChangeDescription(Of Object)("target suboption", TypeName, TargetSuboption, value), undos)
    End Set
  End Property
#End Region
#End Region

  ''' <summary>
  ''' Exposed through the undoable keyed interface, so edits made by callers raise the list events
  ''' handled further down in this class.
  ''' </summary>
  Public ReadOnly Property Terms As IKeyedCollectionWithUndo(Of Guid, DependencyTerm)
    Get
      Return myTerms
    End Get
  End Property

#End Region

#Region "Functions"

  ''' <summary>
  ''' Base prototypes come first, then this class's four.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Shadows the base registration: Entity's entries are registered first, then this class's, into
  ''' the same registry.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(Of String)(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub

  Public Overridable Function CheckHasTargetOption(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' A missing target term and a target term without an option are reported the same way, as one
    ' NO_TARGET_OPT entry.
    If (TargetOrOptionIsNothing) Then LOGENTMGR.AddEntryIf(ERRS.NO_TARGET_OPT, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), CType(mySite, Entity).GetTypeAndIDString())
    Return errLog
  End Function
  Public Overridable Function CheckHasTargetSuboption(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Returns early when the option is missing, so an incomplete target yields a single option
    ' error instead of an option error plus a suboption error.
    If (TargetOrOptionIsNothing) Then Return errLog
    If (myTarget.SuboptionEntity Is Nothing) Then LOGENTMGR.AddEntryIf(ERRS.NO_TARGET_SUBOPT, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), CType(mySite, Entity).GetTypeAndIDString())
    Return errLog
  End Function
  Public Overridable Function CheckHasTerms(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    If (myTerms.Count = 0) Then LOGENTMGR.AddEntryIf(ERRS.NO_TERMS, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), CType(mySite, Entity).GetTypeAndIDString())
    Return errLog
  End Function
  Public Overridable Function CheckTerms(Optional errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myTerms, errLog)
  End Function

  ''' <summary>
  ''' Every check writes into the log returned by the base, in a fixed order: base, option,
  ''' suboption, term count, the target term's own checks, then each term.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    CheckHasTargetOption(errLog)
    CheckHasTargetSuboption(errLog)
    CheckHasTerms(errLog)
    myTarget.VerifyUsability(errLog)
    CheckTerms(errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Turns the suboption into readable text, for example an option that is not an ISpecifiedBase
  ''' but is an IComplexOption with suboption "Peak" gives "Peak", while an ISpecifiedBase option
  ''' treats the suboption as the Guid of one of its base specifications and shows that
  ''' specification's StringID.
  ''' </summary>
  Public ReadOnly Property SuboptionDisplayName As String
    Get
      If TargetOrOptionIsNothing Then Return String.Empty
      If TargetSuboption Is Nothing Then Return String.Empty

      Dim specBase = TryCast(TargetOption, ISpecifiedBase)
      If (specBase Is Nothing) AndAlso TypeOf (TargetOption) Is IComplexOption Then Return CStr(TargetSuboption)
      If specBase Is Nothing Then Return String.Empty
      Dim specID = CType(TargetSuboption, Guid)
      Dim spec As Specification = Nothing
      ' TryGetItem leaves spec as Nothing when no base specification has that ID, which the branch
      ' below turns into an empty string.
      specBase.BaseSpecifications.TryGetItem(specID, spec)

      If (spec Is Nothing) Then
        Return ""
      Else
        Return spec.StringID
      End If
    End Get
  End Property

#End Region

#Region "Equality"

  ''' <summary>
  ''' Delegates to the = operator after the reference and type checks, so the same fields decide
  ''' equality here and there.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If (obj Is Me) Then Return True
    Dim other As SiteDependency = TryCast(obj, SiteDependency)
    If (other Is Nothing) Then Return False
    Return (Me = other)
  End Function

  ''' <summary>
  ''' Compares base fields with the ID map, then the target term with null on either side allowed,
  ''' then the terms pairwise in list order.
  ''' </summary>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If (other Is Me) Then Return True
    If Not (MyBase.Equals(other, idMap)) Then Return False
    Dim dep As SiteDependency = TryCast(other, SiteDependency)
    If (dep Is Nothing) Then Return False
    If Not EqualsMaybeNull(myTarget, dep.myTarget) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myTerms, dep.myTerms) Then Return False
    Return True
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If (other Is Me) Then Return True
    If Not (MyBase.NonGUIDEquals(other)) Then Return False
    Dim dep As SiteDependency = TryCast(other, SiteDependency)
    If (dep Is Nothing) Then Return False
    If Not NonGUIDEqualsMaybeNull(myTarget, dep.myTarget) Then Return False
    ' The NonGUIDComparer compares terms by content and ignores their GUIDs, so a copy made with
    ' copyUID False can still be equal.
    If Not Common.Collections.UtilFuncs.ItemListEquality(myTerms, dep.myTerms, IUniquelyIdentified.NonGUIDComparer(Of DependencyTerm).INSTANCE) Then Return False
    Return True
  End Function

  Public Shared Operator =(o1 As SiteDependency, o2 As SiteDependency) As Boolean
    If (o1 Is o2) Then Return True
    ' Casting o2 to Entity makes this call the base class operator, so the base fields are checked
    ' first.
    If Not (o1 = CType(o2, Entity)) Then Return False
    If Not EqualsMaybeNull(o1.myTarget, o2.myTarget) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(o1.myTerms, o2.myTerms) Then Return False
    Return True
  End Operator

  Public Shared Operator <>(o1 As SiteDependency, o2 As SiteDependency) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region

#Region " Serialization "

  ''' <summary>
  ''' Writes base data, then the target as a named child, then the terms; Deserialize reads them
  ''' back and expects the target under TARGET_TERM_TAG.
  ''' </summary>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    into.AddChild(myTarget, typeTag, TARGET_TERM_TAG, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myTerms, typeTag, errLog)
    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Load the Target
    Dim nTarget = from.Child(TARGET_TERM_TAG)
    If nTarget IsNot Nothing Then
      ' Replaces the constructor's empty target term with the loaded one.
      myTarget = nTarget.Deserialize(Of DependencyTerm)(typeTag, errLog).First

      ' Load the terms; ignore the "Target".
      Dim fTerms = from.ChildrenOfType(GetType(DependencyTerm))
      ' Terms are read only when a target node is present, and they are appended in archive order.
      For Each n In fTerms
        If (n.Name <> TARGET_TERM_TAG) Then
          Dim p = n.Deserialize(Of DependencyTerm)(typeTag, errLog)
          myTerms.Add(p.First)
        End If
      Next
    End If

    Return errLog
  End Function

  ''' <summary>
  ''' Terms are linked before the base class resolves its own references.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    ResolveReferences(myTarget)
    For Each t In myTerms
      ResolveReferences(t)
    Next
    MyBase.ResolveAllReferences()
  End Sub
  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    If (myTarget IsNot Nothing) Then myTarget.VerifyAllReferencesResolved(errLog)
    Common.Entities.UtilFuncs.VerifyAllReferencesResolved(myTerms, errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' The ID is first mapped through the site's ID map, then each microgrid is searched in turn and
  ''' the first match wins; Nothing means no microgrid holds it.
  ''' </summary>
  Protected Function FindEntity(id As Guid) As IEntity
    id = mySite.ResolveID(id)
    For Each mg In mySite.Microgrids
      Dim currEnt = FindEntity(id, mg)
      If (currEnt IsNot Nothing) Then Return currEnt
    Next
    Return Nothing
  End Function
  ''' <summary>
  ''' Searches in a fixed order: design options, lines, switches, transformers, diesel and propane
  ''' tanks, then each bus's assets; the first collection holding the mapped ID decides the result.
  ''' </summary>
  Protected Function FindEntity(id As Guid, mg As Microgrid) As IEntity
    Dim mgID = mg.ResolveID(id)
    Dim e As MicrogridDesignOption = Nothing

    If (mg.DesignOptions.TryGetItem(mgID, e)) Then Return e
    Dim l As Line = Nothing
    If (mg.Lines.TryGetItem(mgID, l)) Then Return l
    Dim sw As Switch = Nothing
    If (mg.Switches.TryGetItem(mgID, sw)) Then Return sw
    Dim xfmr As Transformer = Nothing
    If (mg.Transformers.TryGetItem(mgID, xfmr)) Then Return xfmr
    Dim diesel As DieselTank = Nothing
    If (mg.DieselTanks.TryGetItem(mgID, diesel)) Then Return diesel
    Dim propane As PropaneTank = Nothing
    If (mg.PropaneTanks.TryGetItem(mgID, propane)) Then Return propane

    For Each b In mg.Busses
      ' Bus assets are looked up with each bus's own mapping of the incoming ID, not with the
      ' microgrid-mapped mgID.
      Dim bID = b.ResolveID(id)
      Dim assetEnt As IEntity = Nothing
      If (b.AllAssets.TryGetItem(bID, assetEnt)) Then Return TryCast(assetEnt, Entity)
    Next

    Return Nothing
  End Function
  ''' <summary>
  ''' Same pattern for a water network: the ID is mapped once by the network, then design options,
  ''' pipes, valves, pumps and tanks are tried in that order.
  ''' </summary>
  Protected Function FindEntity(id As Guid, wn As WaterNetwork) As IEntity
    id = wn.ResolveID(id)
    Dim e As WaterNetworkDesignOption = Nothing

    If (wn.DesignOptions.TryGetItem(id, e)) Then Return e
    Dim p As WaterPipe = Nothing
    If (wn.Pipes.TryGetItem(id, p)) Then Return p
    Dim v As WaterValve = Nothing
    If (wn.Valves.TryGetItem(id, v)) Then Return v
    Dim pm As WaterPump = Nothing
    If (wn.Pumps.TryGetItem(id, pm)) Then Return pm
    Dim tnk As WaterStorageTank = Nothing
    If (wn.Tanks.TryGetItem(id, tnk)) Then Return tnk

    Return Nothing
  End Function

#End Region

#Region "Helper Function"

  ''' <summary>
  ''' Builds "suboption of option", for example "Unspecified of X" when the suboption is Nothing;
  ''' the raw TargetSuboption is passed here, whereas the term version below passes the term's
  ''' display name.
  ''' </summary>
  Protected Function GetTargetTypeAndIDString(Optional inHTML As Boolean = False) As String

    If TargetOrOptionIsNothing Then Return "Unspecified"
    Dim targetOptionStr = GetItemTypeAndIDString(TargetOption, inHTML)
    Return String.Concat(GetItemTypeAndIDString(TargetSuboption, inHTML), " of ", targetOptionStr)

  End Function

  Protected Function GetTermTypeAndIDString(ofTerm As DependencyTerm, Optional inHTML As Boolean = False) As String

    If ofTerm Is Nothing Then Return "Unspecified"
    Dim termOptionStr = GetItemTypeAndIDString(ofTerm.OptionEntity, inHTML)
    Return String.Concat(GetItemTypeAndIDString(ofTerm.SuboptionDisplayName, inHTML), " of ", termOptionStr)

  End Function

  ''' <summary>
  ''' Prefers the shared type-and-ID text; a string that gives none is shown as it stands, and
  ''' anything else falls back to "Unspecified". inHTML only controls whether HTMLify is applied.
  ''' </summary>
  Protected Function GetItemTypeAndIDString(forEnt As Object, Optional inHTML As Boolean = False) As String
    If (forEnt Is Nothing) Then Return "Unspecified"

    Dim typeAndIDStr = Common.Entities.UtilFuncs.GetTypeAndIDString(forEnt)
    If Not String.IsNullOrEmpty(typeAndIDStr) Then Return If(inHTML, HTMLify(typeAndIDStr), typeAndIDStr)

    If TypeOf (forEnt) Is String Then Return If(inHTML, HTMLify(CStr(forEnt)), CStr(forEnt))
    Return "Unspecified"
  End Function

#End Region

#Region "Event Handlers"

#Region "Terms"
#Region "Adding"
  Private Sub myTerms_AddingItem(sender As Object, args As ModifyingListEventArgs(Of DependencyTerm)) Handles myTerms.AddingItem
    ' The cancel context is built only when someone listens, so an add with no handlers skips
    ' building that string.
    If (AddingDependencyTermEvent IsNot Nothing) Then
      DirectCast(args, ReasonedCancelEventArgs).Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of SiteDependency)(Me, "term")
      RaiseEvent AddingDependencyTerm(Me, args)
    End If
  End Sub
  Private Sub myTerms_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of DependencyTerm)) Handles myTerms.AfterAddingItem
    RaiseEvent AfterAddingDependencyTerm(Me, args)
  End Sub
  Private Sub myTerms_AddedItem(sender As Object, args As ModifiedListEventArgs(Of DependencyTerm)) Handles myTerms.AddedItem
    RaisePropertyChanged("DependencyTerms")
    ' When ResolveUndoPack gives no pack, no undo entry is recorded and AddedDependencyTerm is not
    ' raised, though PropertyChanged already was.
    Dim undos As IUndoPack = ResolveUndoPack(Of DependencyTerm)(Me.myTerms, AddedDependencyTermEvent)
    If (undos IsNot Nothing) Then
      ' The insert undo keeps the item and its index, so undoing takes the term back out of that
      ' position.
      undos.Add(New UndoableListInsert(Of DependencyTerm)(Me.myTerms, args.Item, args.Index, "Add term to " & Me.GetTypeAndIDString & "."))
      RaiseEvent AddedDependencyTerm(Me, New ModifiedListWithUndoEventArgs(Of DependencyTerm)(args, undos))
    End If
  End Sub
  Private Sub myTerms_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DependencyTerm)) Handles myTerms.AddItemCanceled
    RaiseEvent AddDependencyTermCanceled(Me, args)
  End Sub
#End Region

#Region "Removing"
  Private Sub myTerms_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of DependencyTerm)) Handles myTerms.RemovingItem
    If (RemovingDependencyTermEvent IsNot Nothing) Then
      DirectCast(args, ReasonedCancelEventArgs).Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of SiteDependency)(Me, "term")
      RaiseEvent RemovingDependencyTerm(Me, args)
    End If
  End Sub
  Private Sub myTerms_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of DependencyTerm)) Handles myTerms.AfterRemovingItem
    RaiseEvent AfterRemovingDependencyTerm(Me, args)
  End Sub
  Private Sub myTerms_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of DependencyTerm)) Handles myTerms.RemovedItem
    RaisePropertyChanged("DependencyTerms")
    ' Mirrors the add case: the removal undo keeps the removed item and its old index so it can be
    ' put back in the same place.
    Dim undos As IUndoPack = ResolveUndoPack(Of DependencyTerm)(Me.myTerms, RemovedDependencyTermEvent)
    If (undos IsNot Nothing) Then
      undos.Add(New CheckedUndoableListRemove(Of DependencyTerm)(Me.myTerms, args.Item, args.Index, "Remove term from " & Me.GetTypeAndIDString & "."))
      RaiseEvent RemovedDependencyTerm(Me, New ModifiedListWithUndoEventArgs(Of DependencyTerm)(args, undos))
    End If
  End Sub
  Private Sub myTerms_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of DependencyTerm)) Handles myTerms.RemoveItemCanceled
    RaiseEvent RemoveDependencyTermCanceled(Me, args)
  End Sub
#End Region

#Region "Moving"
  Private Sub myTerms_MovingItem(sender As Object, args As MovingListItemEventArgs(Of DependencyTerm)) Handles myTerms.MovingItem
    If (MovingDependencyTermEvent IsNot Nothing) Then
      ' Gives a readable context such as "Move of term in X from index 2 to 0." built from the old
      ' and new indexes.
      DirectCast(args, ReasonedCancelEventArgs).Context = "Move of term in " & Me.GetTypeAndIDString & " from index " & args.Index & " to " & args.NewIndex & "."
      RaiseEvent MovingDependencyTerm(Me, args)
    End If
  End Sub
  Private Sub myTerms_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of DependencyTerm)) Handles myTerms.AfterMovingItem
    RaiseEvent AfterMovingDependencyTerm(Me, args)
  End Sub
  Private Sub myTerms_MovedItem(sender As Object, args As MovedListItemEventArgs(Of DependencyTerm)) Handles myTerms.MovedItem
    RaisePropertyChanged("DependencyTerms")
    If (MovedDependencyTermEvent IsNot Nothing) Then
      ' The move undo pack is built only when MovedDependencyTerm has handlers; without them the
      ' move stays unrecorded here.
      Dim uPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of DependencyTerm)(Me, Me.myTerms, args)
      RaiseEvent MovedDependencyTerm(Me, New MovedListItemWithUndoEventArgs(Of DependencyTerm)(args, uPack))
    End If
  End Sub
  Private Sub myTerms_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of DependencyTerm)) Handles myTerms.MoveItemCanceled
    RaiseEvent MoveDependencyTermCanceled(Me, args)
  End Sub
#End Region

#Region "Creating"
  ''' <summary>
  ''' Supplies a blank term when the list is asked to create a new item, for example by a bound
  ''' grid's new row.
  ''' </summary>
  Private Sub myTerms_CreateNewItem(forList As Object, ByRef item As DependencyTerm) Handles myTerms.CreateNewItem
    item = New DependencyTerm()
  End Sub
#End Region
#End Region

#End Region

#Region "Helper Functions"

  Private ReadOnly Property TargetOrOptionIsNothing() As Boolean
    Get
      ' True when the target term is missing or has no option; the checks and display helpers
      ' treat both cases alike.
      Return (myTarget Is Nothing) OrElse (myTarget.OptionEntity Is Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Tries each microgrid of the site in turn and stops at the first for which the term reports its
  ''' references resolved; if none succeeds, every microgrid is tried.
  ''' </summary>
  Private Sub ResolveReferences(forDT As DependencyTerm)
    If (forDT Is Nothing) Then Return
    For Each mg In mySite.Microgrids
      If (forDT.ResolveAllReferences(mg)) Then Return
    Next
  End Sub

#End Region

  ''' <summary>
  ''' Keys into LOGENTMGR's prototypes; UNOWNED has a prototype but is not raised by any check in
  ''' this class.
  ''' </summary>
  Private Enum ERRS
    NO_TARGET_OPT
    NO_TARGET_SUBOPT
    NO_TERMS
    UNOWNED
  End Enum

End Class
