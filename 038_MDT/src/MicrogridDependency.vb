' Defines the abstract base for microgrid dependencies: a target term, made of an option entity
' and an optional suboption, plus an ordered, undoable list of dependency terms. Changes to the
' target go through the undo manager, which raises before, after, done and canceled events. Add,
' remove and move events from the term list are relayed as dependency-level events, with undo
' records attached. VerifyUsability chains the completeness checks into one log, using message
' prototypes registered once in the shared constructor. The target is serialized under a fixed tag
' and the terms as sibling nodes; after loading, ResolveAllReferences binds each term's references
' against the owning microgrid.
Imports Common
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Identified
Imports Common.Collections

''' <summary>
''' Derived classes supply Describe; this base owns the target term and the term list, relays their
''' changes as events and validates that both are filled in.
''' </summary>
Public MustInherit Class MicrogridDependency
    Inherits MicrogridEntity

#Region "Events"

    ''' <summary>
    ''' Each list action has four events: one before the change (which may be canceled), one just
    ''' after the pre-change stage, one after the change carrying an undo pack, and one when the
    ''' change is canceled. All four are raised from the myTerms handlers at the end of the class.
    ''' </summary>
    Public Event AddingDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingListEventArgs(Of DependencyTerm))
    Public Event AfterAddingDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingListEventArgs(Of DependencyTerm))
    Public Event AddedDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifiedListWithUndoEventArgs(Of DependencyTerm))
    Public Event AddDependencyTermCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyListCanceledEventArgs(Of DependencyTerm))

    ''' <summary>
    ''' Removal events follow the same four-stage pattern as the adding events, fed by the myTerms
    ''' removal handlers.
    ''' </summary>
    Public Event RemovingDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingListEventArgs(Of DependencyTerm))
    Public Event AfterRemovingDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingListEventArgs(Of DependencyTerm))
    Public Event RemovedDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifiedListWithUndoEventArgs(Of DependencyTerm))
    Public Event RemoveDependencyTermCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyListCanceledEventArgs(Of DependencyTerm))

    ''' <summary>
    ''' Move events carry both the old and new index; the completed-move event also carries an undo
    ''' pack built for the move.
    ''' </summary>
    Public Event MovingDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, MovingListItemEventArgs(Of DependencyTerm))
    Public Event AfterMovingDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, MovingListItemEventArgs(Of DependencyTerm))
    Public Event MovedDependencyTerm As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, MovedListItemWithUndoEventArgs(Of DependencyTerm))
    Public Event MoveDependencyTermCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, MoveListItemCanceledEventArgs(Of DependencyTerm))

    ''' <summary>
    ''' Target option events are not raised directly here; their backing delegate fields are handed
    ''' to the undo manager, which raises them around the change.
    ''' </summary>
    Public Event ChangingTargetOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingValueEventArgs(Of IEntity))
    Public Event AfterChangingTargetOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingValueEventArgs(Of IEntity))
    Public Event ChangedTargetOption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifiedValueWithUndoEventArgs(Of IEntity))
    Public Event ChangeTargetOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyValueCanceledEventArgs(Of IEntity))

    ''' <summary>
    ''' The suboption is typed as Object because, depending on the option, it may be a boxed Guid
    ''' key or a plain string (see SuboptionDisplayName).
    ''' </summary>
    Public Event ChangingTargetSuboption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingValueEventArgs(Of Object))
    Public Event AfterChangingTargetSuboption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyingValueEventArgs(Of Object))
    Public Event ChangedTargetSuboption As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifiedValueWithUndoEventArgs(Of Object))
    Public Event ChangeTargetSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of MicrogridDependency, ModifyValueCanceledEventArgs(Of Object))

#End Region

#Region "Fields"

    ''' <summary>
    ''' The underlying field for the <see cref="TargetTerm"/> property.
    ''' </summary>
    Private WithEvents myTarget As DependencyTerm
    ''' <summary>
    ''' The underlying field for the <see cref="Terms"/> property.
    ''' </summary>
    Private WithEvents myTerms As New UIDObservableKeyedBindingListWithUndo(Of DependencyTerm)(8, CType(1, SortType))

    ''' <summary>
    ''' The <a href="https://msdn.microsoft.com/en-us/library/system.reflection.propertyinfo.aspx">property reflection information</a>
    ''' for the <see cref="TargetOption"/> property
    ''' in order to make undoable change from changing underlying type.
    ''' </summary>
    Private Shared ReadOnly OPT_ENT_PROP As System.Reflection.PropertyInfo = GetType(MicrogridDependency).GetProperty("TargetOption", Type.EmptyTypes)

    ''' <summary>
    ''' The <a href="https://msdn.microsoft.com/en-us/library/system.reflection.propertyinfo.aspx">property reflection information</a>
    ''' for the <see cref="TargetSuboption"/> property
    ''' in order to make undoable change from changing underlying type.
    ''' </summary>
    Private Shared ReadOnly SUBOPT_ENT_PROP As System.Reflection.PropertyInfo = GetType(MicrogridDependency).GetProperty("TargetSuboption", Type.EmptyTypes)

    ''' <summary>
    ''' This object manages all log entry prototypes for instances
    ''' of this class.
    ''' </summary>
    ''' <remarks>
    ''' The log entry list should be kept short.
    ''' </remarks>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = _
        New LogEntryManager(Of Integer)(GetType(MicrogridDependency), False)

#End Region

#Region "Constants"

    ''' <summary>
    ''' The tag for the term specified as the target of a dependency.
    ''' </summary>
    Private Const TARGET_TERM_TAG As String = "TargetTerm"

    ''' <summary>
    ''' Keys into LOGENTMGR; each value selects one of the message prototypes registered in the
    ''' shared constructor.
    ''' </summary>
    Private Enum ERRS As Integer
        NO_TARGET_OPT = 0
        NO_TARGET_SUBOPT = 1
        NO_TERMS = 2
        UNOWNED = 3
    End Enum

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Runs once per type, so every instance shares these four prototypes. The {0} and {1}
    ''' placeholders are filled by the check methods with this dependency's type-and-ID string and
    ''' that of its microgrid.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_TARGET_OPT) = MakePrototype(CType(9, LogCategories), _
            "{0}, of {1} does not have a defined target option.", _
            "A dependency without a defined target option is incomplete.", _
            New String() {"The type and name of the dependency.", "The type and name of the microgrid owner of this dependency."})
        LOGENTMGR.Prototype(ERRS.NO_TARGET_SUBOPT) = MakePrototype(CType(9, LogCategories), _
            "{0}, of {1} does not have a defined target suboption.", _
            "A dependency without a defined target suboption is incomplete.", _
            New String() {"The type and name of the dependency.", "The type and name of the microgrid owner of this dependency."})
        LOGENTMGR.Prototype(ERRS.NO_TERMS) = MakePrototype(CType(9, LogCategories), _
            "{0}, of {1} does not have any terms defined.", _
            "A dependency without any defined terms is incomplete.", _
            New String() {"The type and name of the dependency.", "The type and name of the microgrid owner of this dependency."})
        ' Unlike the other three prototypes, this one has a single placeholder, matching the
        ' single argument that CheckIsOwned passes.
        LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(CType(9, LogCategories), _
            "{0} has not been added to the Microgrid.", _
            "This can happen when a dependency instance is created but not explicitly added to a microgrid.", _
            New String() {"The type and name of this microgrid dependency."})
        LOGENTMGR.AssertEntityType(GetType(MicrogridDependency))
    End Sub

    ''' <summary>
    ''' The target starts as an empty term, so TargetOption and TargetSuboption read Nothing until
    ''' they are set. The term list comes from the field initializer.
    ''' </summary>
    Public Sub New(ByVal mg As Microgrid)
        MyBase.New(mg)
        myTarget = New DependencyTerm()
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal name As String)
        MyBase.New(mg, name)
        myTarget = New DependencyTerm()
    End Sub

    ''' <summary>
    ''' Copies into the same microgrid as the source. copyUID decides whether the copy keeps the
    ''' source's unique IDs.
    ''' </summary>
    Public Sub New(ByVal copy As MicrogridDependency, Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    ''' <summary>
    ''' The base constructor runs first, then the field initializer, and then this body replaces
    ''' both fields.
    ''' </summary>
    Public Sub New(ByVal copy As MicrogridDependency, ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, forMG, copyUID)
        ' The target is cloned rather than shared, so later edits to the copy's target leave the
        ' source untouched.
        myTarget = DirectCast(copy.myTarget.Clone(copyUID), DependencyTerm)
        ' Reassigning a WithEvents field detaches the handlers from the initializer-created list
        ' and attaches them to this new one. That keeps the Handles clauses below working on the
        ' copy's list.
        myTerms = New UIDObservableKeyedBindingListWithUndo(Of DependencyTerm)()
        For Each dt As DependencyTerm In copy.myTerms
            ' Each term is rebuilt through the DependencyTerm copy constructor, so the two
            ' dependencies never share term instances.
            myTerms.Add(New DependencyTerm(dt, copyUID))
        Next
    End Sub

#End Region

#Region "Properties"

#Region "Dependency"

    ''' <summary>
    ''' Gets the target term of the dependency, the
    ''' optionally specified option and suboption
    ''' determine whether or not the dependency is
    ''' active.
    ''' </summary>
    Public ReadOnly Property TargetTerm As DependencyTerm
        Get
            Return myTarget
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the option of the target term.
    ''' </summary>
    <EventAffiliatedValue()>
    Public Property TargetOption As IEntity
        Get
            ' Reads straight through to the target term, so a change made on TargetTerm directly
            ' is visible here, but it bypasses the undo and event path of the setter.
            Return myTarget.OptionEntity
        End Get
        Set(ByVal value As IEntity)
            ' The plain setter supplies a freshly created pack and defers to the indexed setter,
            ' so the change still goes through the single undoable path.
            TargetOption(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the option of the target term, recording the change in <paramref name="undos"/>.
    ''' </summary>
    Public WriteOnly Property TargetOption(ByVal undos As IUndoPack) As IEntity
        Set(ByVal value As IEntity)
            ' The comparison uses reference identity, so assigning the same instance again is a
            ' no-op and raises no events.
            If value Is TargetOption Then Return
            ' Passes the current and new values, a lambda that writes the target term, the four
            ' event delegates, the property-changed callback and the reflection info. The undo
            ' manager uses these to apply the change, notify listeners and record a reversal in
            ' undos.
            UndoManager.ExecuteUndoablePropertyChange(Of MicrogridDependency, IEntity)(
                Me, StringID, NameOf(TargetOption),
                myTarget.OptionEntity, value, Sub(v) myTarget.OptionEntity = v, _
                ChangingTargetOptionEvent, AfterChangingTargetOptionEvent, ChangedTargetOptionEvent, ChangeTargetOptionCanceledEvent, _
                Sub(s) RaisePropertyChanged(s), OPT_ENT_PROP, "Target Option", _
                Common.Undoing.UtilFuncs.BuildChangeDescription(Of IEntity)("target option", TypeName, TargetOption, value), undos, , True)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the suboption of the target term.
    ''' </summary>
    <EventAffiliatedValue()>
    Public Property TargetSuboption As Object
        Get
            Return myTarget.SuboptionEntity
        End Get
        Set(ByVal value As Object)
            TargetSuboption(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the suboption of the target term, recording the change in <paramref name="undos"/>.
    ''' </summary>
    Public WriteOnly Property TargetSuboption(ByVal undos As IUndoPack) As Object
        Set(ByVal value As Object)
            ' For a boxed value type, Is compares boxes, not values. So only the exact same object
            ' short-circuits; an equal but separately boxed Guid still goes through the full
            ' change.
            If value Is TargetSuboption Then Return
            UndoManager.ExecuteUndoablePropertyChange(Of MicrogridDependency, Object)(
                Me, StringID, NameOf(TargetSuboption),
                myTarget.SuboptionEntity, value, Sub(v) myTarget.SuboptionEntity = v, _
                ChangingTargetSuboptionEvent, AfterChangingTargetSuboptionEvent, ChangedTargetSuboptionEvent, ChangeTargetSuboptionCanceledEvent, _
                Sub(s) RaisePropertyChanged(s), SUBOPT_ENT_PROP, "Target Suboption", _
                Common.Undoing.UtilFuncs.BuildChangeDescription(Of Object)("target suboption", TypeName, TargetSuboption, value), undos, , True)
        End Set
    End Property

    ''' <summary>
    ''' Gets the dependency terms.
    ''' </summary>
    Public ReadOnly Property Terms As IKeyedCollectionWithUndo(Of Guid, DependencyTerm)
        Get
            ' Exposed as the keyed, undo-aware interface. Edits made through it fire the myTerms
            ' events handled below.
            Return myTerms
        End Get
    End Property

#End Region

#End Region

#Region "Functions"

    ''' <summary>
    ''' Describes the dependency.
    ''' </summary>
    Public MustOverride Function Describe(Optional ByVal inHTML As Boolean = False) As String

    ''' <inheritdoc />
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        ' The base prototypes are added first, then this class's four, so a caller collecting
        ' prototypes up the hierarchy gets all of them in one list.
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers all log entry prototypes flagged for
    ''' registration. This function is automatically
    ''' called by the Driver is started with debugging
    ''' enabled, or it can be manually called by an
    ''' external mechanism.
    ''' </summary>
    Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Registers the base Entity entries before this class's own entries in the same registry.
        Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Ensures this dependency has defined the option term for its target.
    ''' </summary>
    Public Overridable Function CheckHasTargetOption(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Reports when the target term is missing or has no option entity; a suboption alone does
        ' not count.
        If TargetOrOptionIsNothing Then _
            LOGENTMGR.AddEntryIf(ERRS.NO_TARGET_OPT, errLog, Me, Driver.LogEntryRegistry, _
                        GetTypeAndIDString(), myMicrogrid.GetTypeAndIDString())
        Return errLog
    End Function

    ''' <summary>
    ''' Ensures this dependency has defined the suboption term for its target.
    ''' </summary>
    Public Overridable Function CheckHasTargetSuboption(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' When no option is set, this check adds nothing. That way a missing option produces only
        ' the NO_TARGET_OPT entry, not a second entry for the suboption.
        If TargetOrOptionIsNothing Then
            Return errLog
        ElseIf myTarget.SuboptionEntity Is Nothing Then
            LOGENTMGR.AddEntryIf(ERRS.NO_TARGET_SUBOPT, errLog, Me, Driver.LogEntryRegistry, _
                        GetTypeAndIDString(), myMicrogrid.GetTypeAndIDString())
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Ensures this dependency has defined at least one
    ''' dependency term.
    ''' </summary>
    Public Overridable Function CheckHasTerms(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' An empty term list is the only case reported here; the contents of each term are checked
        ' by CheckTerms.
        If myTerms.Count = 0 Then _
            LOGENTMGR.AddEntryIf(ERRS.NO_TERMS, errLog, Me, Driver.LogEntryRegistry, _
                        GetTypeAndIDString(), myMicrogrid.GetTypeAndIDString())
        Return errLog
    End Function

    ''' <summary>
    ''' Ensures the validity of the dependency terms.
    ''' </summary>
    Public Overridable Function CheckTerms(Optional ByVal errLog As Log = Nothing) As Log
        ' Hands each term to the shared entity verifier, which writes any problems into errLog.
        Return Common.Entities.UtilFuncs.VerifyEntities(myTerms, errLog)
    End Function

    ''' <summary>
    ''' Ensures the dependency has been added to the 
    ''' view of the correct dependency type on the <see cref="Microgrid"/> 
    ''' of which it is an owned child.
    ''' </summary>
    Public Overrides Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Ownership is tested only against the microgrid's NecessitationDependencies keyed by this
        ' GUID. A dependency held anywhere else on the microgrid is still reported as unowned.
        If Not Microgrid.NecessitationDependencies.ContainsKey(Me.GUID) Then
            ' FirstCharUpper is applied because the type-and-ID string opens the message, where
            ' the other prototypes put it after wording.
            LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))
        End If
        Return errLog
    End Function

    ''' <inheritdoc/>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' The log returned by the base is reused for every following check. Their return values
        ' are ignored, so they all write into this one shared instance.
        errLog = MyBase.VerifyUsability(errLog)
        CheckHasTargetOption(errLog)
        CheckHasTargetSuboption(errLog)
        CheckHasTerms(errLog)
        ' The target term validates itself after the presence checks, so a missing option and any
        ' problems inside the term both appear in the same log.
        myTarget.VerifyUsability(errLog)
        CheckTerms(errLog)
        CheckIsOwned(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Gets the display name of the target suboption from
    ''' the <see cref="ISpecifiedBase.BaseSpecifications"/>
    ''' or the <see cref="IComplexOption"/>.
    ''' </summary>
    Public ReadOnly Property SuboptionDisplayName As String
        Get
            ' Both guards return an empty string rather than a placeholder, so callers can test
            ' for "no display name" with String.IsNullOrEmpty.
            If TargetOrOptionIsNothing Then Return String.Empty
            If TargetSuboption Is Nothing Then Return String.Empty
            Dim specBase As ISpecifiedBase =
                TryCast(TargetOption, ISpecifiedBase)
            If specBase IsNot Nothing Then
                ' When the option is an ISpecifiedBase, the suboption must be a boxed Guid.
                ' Unboxing any other type throws InvalidCastException. Example: option is a
                ' specified base and suboption holds key K; if BaseSpecifications contains K, the
                ' matching spec's StringID is returned, otherwise the result is empty.
                Dim key As Guid = CType(TargetSuboption, Guid)
                Dim spec As Specification = Nothing
                If Not specBase.BaseSpecifications.TryGetItem(key, spec) Then Return String.Empty
                Return spec.StringID
            ElseIf TypeOf TargetOption Is IComplexOption Then
                ' For complex options the suboption is shown as its own string conversion.
                Return CStr(TargetSuboption)
            Else
                Return String.Empty
            End If
        End Get
    End Property

#Region "Object Handling"

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As MicrogridDependency = TryCast(obj, MicrogridDependency)
        ' Delegates to the = operator, so the object overload and the operator agree on what
        ' counts as equal.
        Return other IsNot Nothing _
                AndAlso Me = other
    End Function

    ''' <summary>
    ''' Determines if the target term and dependency terms
    ''' are equal.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' Base entity equality, which receives the GUID map, is checked before the target and the
        ' terms.
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim omd As MicrogridDependency = TryCast(other, MicrogridDependency)
        If omd Is Nothing Then Return False
        ' EqualsMaybeNull lets two dependencies whose target is Nothing compare as equal on that
        ' part.
        If Not EqualsMaybeNull(myTarget, omd.myTarget) Then _
            Return False
        ' Terms are compared item by item in list order, so the same terms in a different order
        ' are not equal.
        Return Common.Collections.UtilFuncs.ItemListEquality(myTerms, omd.myTerms)
    End Function

    ''' <summary>
    ''' Ensure the correct elements count between the target and dependency
    ''' terms and checks for equality between corresponding elements.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim omd As MicrogridDependency = TryCast(other, MicrogridDependency)
        If omd Is Nothing Then Return False
        If Not NonGUIDEqualsMaybeNull(myTarget, omd.myTarget) Then _
            Return False
        ' The NonGUID comparer compares terms without their GUIDs, so two copies made without
        ' copyUID can still match.
        Return Common.Collections.UtilFuncs.ItemListEquality(myTerms, omd.myTerms, IUniquelyIdentified.NonGUIDComparer(Of DependencyTerm).INSTANCE)
    End Function

    ''' <summary>
    ''' Uses <see cref="Equals"/> to determine equality.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As MicrogridDependency, ByVal o2 As MicrogridDependency) As Boolean
        If o1 Is o2 Then Return True
        ' Casting to Entity calls the base class's equality operator, so the entity-level fields
        ' are compared before the dependency-specific ones.
        If Not CType(o1, Entity) = CType(o2, Entity) Then Return False
        If Not EqualsMaybeNull(o1.myTarget, o2.myTarget) Then _
            Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(o1.myTerms, o2.myTerms)
    End Operator

    ''' <summary>
    ''' Uses the logical not of <see cref="op_Equality"/>.
    ''' </summary>
    Public Shared Operator <>(ByVal o1 As MicrogridDependency, ByVal o2 As MicrogridDependency) As Boolean
        Return Not o1 = o2
    End Operator

#End Region

#Region "Serialization"

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        'the target term and the terms are always serialized
        into.AddChild(myTarget, typeTag, TARGET_TERM_TAG, errLog)
        ' The terms are written as DependencyTerm nodes beside the target node. That is why
        ' Deserialize must skip the tagged one.
        Common.Entities.UtilFuncs.SerializeEntities(into, myTerms, typeTag, errLog)
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        'the target term and the terms are always deserialized
        Dim tNode As IInputArchiveNode = from.Child(TARGET_TERM_TAG)
        ' Without a target node, neither the target nor the terms are read, and this instance
        ' keeps the terms it already had.
        If tNode IsNot Nothing Then
            ' Deserialize returns a sequence; only its first element is used as the target.
            myTarget = tNode.Deserialize(Of DependencyTerm)(typeTag, errLog).First
            Dim termNodes As Common.Collections.IReadOnlyCollection(Of IInputArchiveNode) =
                from.ChildrenOfType(GetType(DependencyTerm), False)
            ' Deserialized terms are appended to whatever is already in myTerms. Each Add also
            ' fires the myTerms add events and their handlers.
            For Each curChild As IInputArchiveNode In termNodes
                ' The target node is itself a DependencyTerm, so without this skip it would be
                ' added to the term list a second time.
                If curChild.Name = TARGET_TERM_TAG Then Continue For
                Dim nextItm As DependencyTerm =
                    curChild.Deserialize(Of DependencyTerm)(typeTag, errLog).First
                myTerms.Add(nextItm)
            Next
        End If
        Return errLog
    End Function

    ''' <summary>
    ''' Resolves all entity references of the target and dependency terms
    ''' of the <see cref="Microgrid"/>.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        ' Resolves the target first, then each term in list order, then the base entity.
        ResolveReferences(myTarget)
        For Each dt As DependencyTerm In myTerms
            ResolveReferences(dt)
        Next
        MyBase.ResolveAllReferences()
    End Sub

    ''' <summary>
    ''' Ensures all entity references of the dependency terms
    ''' are resolved.
    ''' </summary>
    Public Overrides Function VerifyAllReferencesResolved(
        Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' Runs after the base check and writes unresolved term references into the same log.
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(myTerms, errLog)
        Return errLog
    End Function

#End Region

#Region "Helper"

    ''' <summary>
    ''' Determines the entity of the specified ID.
    ''' </summary>
    ''' <param name="id">The ID of the entity to find.</param>
    Protected Function FindEntity(ByVal id As Guid) As IEntity
        ' The ID is first mapped through the microgrid. The collections are then searched in a
        ' fixed order (design options, lines, switches, transformers, diesel tanks, propane tanks)
        ' and the first hit wins.
        Dim key As Guid = myMicrogrid.ResolveID(id)
        Dim obj As MicrogridDesignOption = Nothing
        If myMicrogrid.DesignOptions.TryGetItem(key, obj) Then Return obj
        Dim l As Line = Nothing
        If myMicrogrid.Lines.TryGetItem(key, l) Then Return l
        Dim s As [Switch] = Nothing
        If myMicrogrid.Switches.TryGetItem(key, s) Then Return s
        Dim t As Transformer = Nothing
        If myMicrogrid.Transformers.TryGetItem(key, t) Then Return t
        Dim ds As DieselTank = Nothing
        If myMicrogrid.DieselTanks.TryGetItem(key, ds) Then Return ds
        Dim ps As PropaneTank = Nothing
        If myMicrogrid.PropaneTanks.TryGetItem(key, ps) Then Return ps
        ' Bus assets are searched last. Each bus maps the ID through its own ResolveID, so the key
        ' can differ from bus to bus.
        For Each bs As Bus In myMicrogrid.Busses
            Dim b As Bus = bs
            Dim bid As Guid = b.ResolveID(id)
            Dim part As IEntity = Nothing
            ' Returns on the first bus whose assets contain the key. If that asset is not an
            ' Entity, the cast gives Nothing and the remaining buses are not searched.
            If b.AllAssets.TryGetItem(bid, part) Then Return TryCast(part, Entity)
        Next
        Return Nothing
    End Function

    Protected Function GetTargetTypeAndIDString(Optional ByVal inHTML As Boolean = False) As String
        ' Example: option O with suboption Nothing gives "Unspecified of " followed by O's
        ' type-and-ID string. If the option itself is missing, the result is just "Unspecified".
        If TargetOrOptionIsNothing Then Return "Unspecified"
        Dim optStr As String = GetItemTypeAndIDString(TargetOption, inHTML)
        Dim suboptStr As String = _
            GetItemTypeAndIDString(TargetSuboption, inHTML)
        Return suboptStr & " of " & optStr
    End Function

    Protected Function GetTermTypeAndIDString(
        ByVal ofTerm As DependencyTerm,
        Optional ByVal inHTML As Boolean = False) As String
        ' Uses the same "suboption of option" layout as GetTargetTypeAndIDString, so descriptions
        ' of the target and of the terms read alike.
        If ofTerm Is Nothing Then Return "Unspecified"
        Dim optStr As String = GetItemTypeAndIDString(ofTerm.OptionEntity, inHTML)
        Dim suboptStr As String = _
            GetItemTypeAndIDString(ofTerm.SuboptionDisplayName, inHTML)
        Return suboptStr & " of " & optStr
    End Function

    Protected Function GetItemTypeAndIDString(ByVal forEnt As Object, Optional ByVal inHTML As Boolean = False) As String
        If forEnt Is Nothing Then Return "Unspecified"
        ' The entity formatter is tried first. Only when it returns an empty result is the value
        ' used directly as a string, and any other type falls back to "Unspecified".
        Dim optStr As String = Common.Entities.UtilFuncs.GetTypeAndIDString(forEnt)
        If Not String.IsNullOrEmpty(optStr) Then _
            Return If(inHTML, HTMLify(optStr, True), optStr)
        Dim optionStr As String = TryCast(forEnt, String)
        If optionStr IsNot Nothing Then Return If(inHTML, HTMLify(optionStr, True), optionStr)
        Return "Unspecified"
    End Function

    Private ReadOnly Property TargetOrOptionIsNothing As Boolean
        Get
            ' Short-circuits so OptionEntity is never read from a missing target.
            Return myTarget Is Nothing OrElse myTarget.OptionEntity Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Resolves all entity references of the
    ''' <see cref="DependencyTerm"/>
    ''' of the <see cref="Microgrid"/>.
    ''' </summary>
    ''' <param name="forDT">The term to resolve entity references on.</param>
    Private Sub ResolveReferences(ByVal forDT As DependencyTerm)
        ' Skipping Nothing lets ResolveAllReferences run safely on a dependency whose target was
        ' never set.
        If forDT Is Nothing Then Exit Sub
        forDT.ResolveAllReferences(myMicrogrid)
    End Sub

#End Region

#Region "Event Handlers"

#Region "DependencyTerm Handling"

#Region "Adding"

    Private Sub myTerms_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DependencyTerm)) _
        Handles myTerms.AddingItem
        ' With no subscribers, the context string is not built and nothing is raised.
        If AddingDependencyTermEvent Is Nothing Then Exit Sub
        ' The context is attached to the shared args before raising, so subscribers see which
        ' dependency the term is being added to.
        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of MicrogridDependency)(Me, "term")
        RaiseEvent AddingDependencyTerm(Me, args)
    End Sub

    Private Sub myTerms_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DependencyTerm)) _
        Handles myTerms.AfterAddingItem
        RaiseEvent AfterAddingDependencyTerm(Me, args)
    End Sub

    Private Sub myTerms_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of DependencyTerm)) _
        Handles myTerms.AddedItem
        ' The change notice is raised even when no undo pack is found.
        RaisePropertyChanged("DependencyTerms")
        ' When no pack can be resolved, no insert record is kept and AddedDependencyTerm is not
        ' raised.
        Dim AddPack As IUndoPack = ResolveUndoPack(myTerms, AddedDependencyTermEvent)
        If AddPack IsNot Nothing Then
            ' The insert record keeps the list, item and index so the add can be reversed at the
            ' same position.
            AddPack.Add(New UndoableListInsert(Of DependencyTerm)(myTerms, args.Item, args.Index, "Add term to " & GetTypeAndIDString() & "."))
            RaiseEvent AddedDependencyTerm(Me, New ModifiedListWithUndoEventArgs(Of DependencyTerm)(args, AddPack))
        End If
    End Sub

    Private Sub myTerms_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of DependencyTerm)) _
        Handles myTerms.AddItemCanceled
        RaiseEvent AddDependencyTermCanceled(Me, args)
    End Sub

#End Region

#Region "Removing"

    Private Sub myTerms_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DependencyTerm)) _
        Handles myTerms.RemovingItem
        If RemovingDependencyTermEvent Is Nothing Then Exit Sub
        ' As with adding, the removal context is built only when someone is listening.
        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of MicrogridDependency)(Me, "term")
        RaiseEvent RemovingDependencyTerm(Me, args)
    End Sub

    Private Sub myTerms_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of DependencyTerm)) _
        Handles myTerms.AfterRemovingItem
        RaiseEvent AfterRemovingDependencyTerm(Me, args)
    End Sub

    Private Sub myTerms_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of DependencyTerm)) _
        Handles myTerms.RemovedItem
        RaisePropertyChanged("DependencyTerms")
        Dim RemovePack As IUndoPack = ResolveUndoPack(myTerms, RemovedDependencyTermEvent)
        If RemovePack IsNot Nothing Then
            ' A checked remove record is used here, while adding uses a plain insert record.
            RemovePack.Add(New CheckedUndoableListRemove(Of DependencyTerm)(myTerms, args.Item, args.Index, "Remove term from " & GetTypeAndIDString() & "."))
            RaiseEvent RemovedDependencyTerm(Me, New ModifiedListWithUndoEventArgs(Of DependencyTerm)(args, RemovePack))
        End If
    End Sub

    Private Sub myTerms_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of DependencyTerm)) _
        Handles myTerms.RemoveItemCanceled
        RaiseEvent RemoveDependencyTermCanceled(Me, args)
    End Sub

#End Region

#Region "Moving"

    Private Sub myTerms_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of DependencyTerm)) _
        Handles myTerms.MovingItem
        If MovingDependencyTermEvent Is Nothing Then Exit Sub
        ' Example: moving a term from index 2 to 0 gives a context ending "from index 2 to 0.".
        args.Context = "Move of term in " & GetTypeAndIDString() & " from index " & args.Index & " to " & args.NewIndex & "."
        RaiseEvent MovingDependencyTerm(Me, args)
    End Sub

    Private Sub myTerms_AfterMovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of DependencyTerm)) _
        Handles myTerms.AfterMovingItem
        RaiseEvent AfterMovingDependencyTerm(Me, args)
    End Sub

    Private Sub myTerms_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of DependencyTerm)) _
        Handles myTerms.MovedItem
        RaisePropertyChanged("DependencyTerms")
        ' When no one listens to MovedDependencyTerm, the early exit means no undo pack is created
        ' for the move.
        If MovedDependencyTermEvent Is Nothing Then Exit Sub
        ' The shared helper builds the undo pack for the move from this dependency, the list and
        ' the move args.
        Dim pack As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Me, myTerms, args)
        RaiseEvent MovedDependencyTerm(Me, New MovedListItemWithUndoEventArgs(Of DependencyTerm)(args, pack))
    End Sub

    Private Sub myTerms_MoveItemCanceled(ByVal sender As Object, ByVal args As MoveListItemCanceledEventArgs(Of DependencyTerm)) _
        Handles myTerms.MoveItemCanceled
        RaiseEvent MoveDependencyTermCanceled(Me, args)
    End Sub

    Private Sub myTerms_CreateNewItem(ByVal forList As Object, ByRef item As DependencyTerm) _
        Handles myTerms.CreateNewItem
        ' Supplies a blank term whenever the list asks for a new item, so new entries start with
        ' no option or suboption.
        item = New DependencyTerm
    End Sub

#End Region

#End Region

#End Region

#End Region

End Class
