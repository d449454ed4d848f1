' Represents one term of a compound option: a set of existing dependents, each with a desired
' presence, present or absent, in a solution. IsPresent reports True when any dependent's actual
' presence matches its desired presence. Dependents desired absent are held in a set, and changes
' to that set go through an indexer that raises cancelable events and records undo steps.
' Deserializing and copying store only UIDs in a pending ResolveData, so ResolveTermReferences
' must be called against the available terms before the collections fill. VerifyAllTermsResolved
' then logs whatever is still unresolved.
Imports UID = System.Guid

Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Exceptions
Imports Common.Entities
Imports Common


''' <summary> Defines an object which is used as an expression of whether or not a compound option is present in a solution. 
''' In other words, having a dependency on one of these objects is the same as saying that the dependent object may or 
''' may not be present in the final solution based on whether or not this is present. </summary>
''' <remarks> We will use 3 thicknesses as an example implementation.  It should be like saying.  Create Liner of thickness
''' either 1, 2, or 3 '' and given name? ''.  You should be able to chooose the suboption you want to create a dependency 
''' on and then say whether the entry is required or not
''' </remarks>
<TypeNameAttribute("compound option term")>
Public Class CompoundOptionTerm
  Inherits Entity
  Implements IIsPresentInSolution

  Public Event AddingDependent As EventHandler(Of CompoundOptionTerm, ModifyingListEventArgs(Of IIsPresentInSolution))
  Public Event AfterAddingDependent As EventHandler(Of CompoundOptionTerm, ModifyingListEventArgs(Of IIsPresentInSolution))
  Public Event AddedDependent As EventHandler(Of CompoundOptionTerm, ModifiedListWithUndoEventArgs(Of IIsPresentInSolution))
  Public Event AddDependentCanceled As EventHandler(Of CompoundOptionTerm, ModifyListCanceledEventArgs(Of IIsPresentInSolution))

  Public Event RemovingDependent As EventHandler(Of CompoundOptionTerm, ModifyingListEventArgs(Of IIsPresentInSolution))
  Public Event AfterRemovingDependent As EventHandler(Of CompoundOptionTerm, ModifyingListEventArgs(Of IIsPresentInSolution))
  Public Event RemovedDependent As EventHandler(Of CompoundOptionTerm, ModifiedListWithUndoEventArgs(Of IIsPresentInSolution))
  Public Event RemoveDependentCanceled As EventHandler(Of CompoundOptionTerm, ModifyListCanceledEventArgs(Of IIsPresentInSolution))

  Public Event MovingDependent As EventHandler(Of CompoundOptionTerm, MovingListItemEventArgs(Of IIsPresentInSolution))
  Public Event AfterMovingDependent As EventHandler(Of CompoundOptionTerm, MovingListItemEventArgs(Of IIsPresentInSolution))
  Public Event MovedDependent As EventHandler(Of CompoundOptionTerm, MovedListItemWithUndoEventArgs(Of IIsPresentInSolution))
  Public Event MoveDependentCanceled As EventHandler(Of CompoundOptionTerm, MoveListItemCanceledEventArgs(Of IIsPresentInSolution))

  ''' <summary>
  ''' Raised by the two-argument DesiredPresence setter in this order: Changing, then AfterChanging.
  ''' After that comes either ChangeDesiredPresenceCanceled if a handler set Cancel, or
  ''' ChangedDesiredPresence with the undo pack once the set has been updated.
  ''' </summary>
  Public Event ChangingDesiredPresence As EventHandler(Of CompoundOptionTerm, ModifyingDependentValueEventArgs(Of IIsPresentInSolution, Boolean))
  Public Event AfterChangingDesiredPresence As EventHandler(Of CompoundOptionTerm, ModifyingDependentValueEventArgs(Of IIsPresentInSolution, Boolean))
  Public Event ChangedDesiredPresence As EventHandler(Of CompoundOptionTerm, ModifiedDependentValueWithUndoEventArgs(Of IIsPresentInSolution, Boolean))
  Public Event ChangeDesiredPresenceCanceled As EventHandler(Of CompoundOptionTerm, ModifyDependentValueCanceledEventArgs(Of IIsPresentInSolution, Boolean))

  ''' <summary>
  ''' Holds this class's log entry prototypes, keyed by ERRS values; only UNRESOLVED_TERMS gets a
  ''' prototype, in the shared constructor.
  ''' </summary>
  Private ReadOnly Shared LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(CompoundOptionTerm), False)
  ''' <summary>
  ''' NO_TERMS is 0, so UNRESOLVED_TERMS is 1 and UNUSABLE_TERMS is 2.
  ''' </summary>
  Private Enum ERRS As Integer
    NO_TERMS = 0
    UNRESOLVED_TERMS
    UNUSABLE_TERMS
  End Enum
  ''' <summary>
  ''' Reflection handle for the DesiredPresence indexer that returns Boolean and takes a single
  ''' IIsPresentInSolution index. The lookup matches on index types, so it picks the read/write
  ''' one-argument overload rather than the write-only two-argument one. It is passed to
  ''' UndoablePropertyChange with the dependent as the index value.
  ''' </summary>
  Private Shared ReadOnly DES_PRES_PROP As System.Reflection.PropertyInfo = GetType(CompoundOptionTerm).GetProperty(
    "DesiredPresence",
    GetType(Boolean), New Type() {GetType(IIsPresentInSolution)})

  ''' <summary>
  ''' Pending UID lists: IsPresentList holds dependents still to add and NotPresentEntries holds
  ''' those desired absent. ResolveTermReferences shrinks both to the IDs it could not find.
  ''' </summary>
  Private Class ResolveData
    Public Property IsPresentList As System.Collections.Generic.ICollection(Of UID)
    Public Property NotPresentEntries As System.Collections.Generic.ICollection(Of UID)

    ''' <summary>
    ''' True when both lists are null or empty, meaning nothing is left to resolve.
    ''' </summary>
    Public ReadOnly Property IsFullyResolved As Boolean
      Get
        Return Common.Collections.UtilFuncs.IsNullOrEmpty(IsPresentList) AndAlso
          Common.Collections.UtilFuncs.IsNullOrEmpty(NotPresentEntries)
      End Get
    End Property
  End Class

#Region "Properties, Fields, and Child Access"

#Region "Dependents Handling"

  ''' <summary>
  ''' Keyed by UID; dependents are only referenced here, never created (see OnCreateDependent).
  ''' </summary>
  Private WithEvents myDeps As New UIDObservableKeyedBindingListWithUndo(Of IIsPresentInSolution)(8, SortType.Default)

  Public ReadOnly Property Dependents As IKeyedCollectionWithUndo(Of UID, IIsPresentInSolution)
    Get
      Return myDeps
    End Get
  End Property

  ''' <summary> The set of Dependents which are NOT present in the design </summary>
  ''' <remarks> No setter sets the items referenced based on UID </remarks>
  Private WithEvents myPresentStatus As New Common.Collections.HashSet(Of IIsPresentInSolution)(4, UniquelyIdentifiedComparer(Of IIsPresentInSolution).INSTANCE)

  ''' <summary>
  ''' Exposes the absent set as UIDs. The setter replaces the whole set, resolving each UID against
  ''' the current Dependents, and silently drops UIDs not found there, so dependents must be in
  ''' place before this is assigned. Assigning Nothing just empties the set. This path raises no
  ''' DesiredPresence events and records no undo.
  ''' </summary>
  Public Property DesiredNotPresentMap As IEnumerable(Of UID)
    Get
      Return Identified.UtilFuncs.ExtractUIDs(myPresentStatus, True)
    End Get
    Set(value As IEnumerable(Of UID))
      myPresentStatus.Clear()

      If value Is Nothing Then Return

      For Each id As UID In value
        Dim item As IIsPresentInSolution = Nothing
        If myDeps.TryGetItem(id, item) Then
          myPresentStatus.Add(item)
        End If
      Next
    End Set
  End Property


  ''' <summary> Gets or sets a flag determining if the item is included in the configuration </summary>
  ''' <param name="forDep">The dependent to query about</param>
  ''' <value>True to include forDep in the final configuration, False otherwise</value>
  ''' <returns>True if forDep is desired to be part of the config, False otherwise</returns>
  Default Public Property DesiredPresence(forDep As IIsPresentInSolution) As Boolean
    Get
      ' A dependent counts as desired present unless it is in the absent set, so any dependent
      ' never marked absent reads True.
      Return Not myPresentStatus.Contains(forDep)
    End Get
    Set(value As Boolean)
      ' Routes through the undo-aware setter with a new pack, so even a plain assignment raises
      ' the full event sequence and hands its undo step to ChangedDesiredPresence listeners.
      Me(forDep, New UndoPack("")) = value
    End Set
  End Property

  Default Public WriteOnly Property DesiredPresence(
      forDep As IIsPresentInSolution,
      undos As IUndoPack) As Boolean
    Set(value As Boolean)
      ' Comparing with the current value first means assigning an unchanged value raises no events
      ' and records no undo.
      Dim old As Boolean = Me(forDep)
      If old = value Then Return

      ' Precondition: forDep must be non-null here, and its Owner must be non-null further down,
      ' since both are dereferenced to build the descriptions.
      Dim ev As ModifyingDependentValueEventArgs(Of IIsPresentInSolution, Boolean) =
        New ModifyingDependentValueEventArgs(Of IIsPresentInSolution, Boolean)(
          old, value, forDep,
          "Changing desired presence of " & forDep.GetTypeAndIDString(), False)
      Dim undoAct As UndoablePropertyChange

      ' Both pre-change events are raised before Cancel is checked, so a handler of either one can
      ' veto the change.
      RaiseEvent ChangingDesiredPresence(Me, ev)
      RaiseEvent AfterChangingDesiredPresence(Me, ev)

      If ev.Cancel Then
        RaiseEvent ChangeDesiredPresenceCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of IIsPresentInSolution, Boolean)(ev))
        Return
      End If

      ' The undo step is built and recorded before the set changes; it names DES_PRES_PROP with
      ' forDep as the index, plus the old and new values.
      undoAct = New UndoablePropertyChange(
        Me,
        DES_PRES_PROP,
        old, value,
        "Change of desired presence for " & forDep.GetTypeAndIDString() &
        " of " & forDep.Owner.GetTypeAndIDString() &
        " from """ & old & """ to """ & value & """.",
        forDep)
      ' A caller may pass Nothing; a new pack is then used so the undo step and the Changed event
      ' always have one.
      If undos Is Nothing Then undos = New UndoPack("")
      undos.Add(undoAct)

      ' True removes forDep from the absent set and False adds it, which keeps the getter's Not
      ' Contains in step.
      If value Then
        myPresentStatus.Remove(forDep)
      Else
        myPresentStatus.Add(forDep)
      End If
      RaiseEvent ChangedDesiredPresence(Me, New ModifiedDependentValueWithUndoEventArgs(Of IIsPresentInSolution, Boolean)(old, value, forDep, undos))
      RaisePropertyChanged("DesiredPresence")
    End Set
  End Property

  ''' <summary> Gets if the current Scenario situation depends on this compound option </summary>
  ''' <param name="inConfig">The DG/DR configuration to check against</param>
  ''' <param name="inDr">The Date range to check against</param>
  ''' <returns>True if the current situation depends on this option.  False otherwise</returns>
  Public Function IsPresent(inConfig As SOSUpgradeConfiguration, inDr As DateRange) As Boolean Implements IIsPresentInSolution.IsPresent
    ' Returns True at the first dependent whose actual presence equals its desired presence.
    ' Example: A is desired present and B desired absent. If A is present, the result is True. If
    ' A and B are both absent, B matches and gives True. Only when A is absent and B present is
    ' the result False. With no dependents the result is False.
    For Each dep In Dependents
      If dep.IsPresent(inConfig, inDr) = (Not myPresentStatus.Contains(dep)) Then Return True
    Next
    Return False
  End Function
#End Region

  Protected WithEvents myCompOpt As CompoundOption
  Public ReadOnly Property CompoundOption As CompoundOption
    Get
      Return myCompOpt
    End Get
  End Property

  ''' <summary>
  ''' The owning compound option serves as this term's owner; it becomes Nothing after Detach.
  ''' </summary>
  Public ReadOnly Property Owner As IEntity Implements IOwned.Owner
    Get
      Return Me.CompoundOption
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Appends this class's prototypes after those of the base entity.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub


  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of CompoundOptionTerm)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Registers the base Entity entries first, then this class's own.
  ''' </summary>
  Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(reg)

    LOGENTMGR.RegisterAllEntries(reg)
  End Sub


  ''' <summary>
  ''' Supplied to the collection tie as the creation callback. Any attempt to create a dependent
  ''' through it throws, so dependents can only reference suboptions that already exist.
  ''' </summary>
  Private Function OnCreateDependent() As IIsPresentInSolution
    Throw New ApplicationError("Suboptions cannot be created by dependency terms.  " &
                               "Dependency terms can only reference those already in existence.")
  End Function

#Region "Data Tie In"
  Private Sub TieAllCollections()
    ' Ties myDeps into the entity's collection handling under the names "Dependencies" and
    ' "Dependent"; each instance constructor calls this before storing the owner.
    TieObservableCollectionOfEntityWithUndo(Of UID, CompoundOptionTerm, IIsPresentInSolution)(Me, myDeps, "Dependencies",
                                                                                             "Dependent", AddressOf OnCreateDependent)
  End Sub
#End Region

#Region "VerifyUsability"
  Public Overridable Function CheckHasDependents(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    Dim hasDeps As Boolean = myDeps.Count > 0

    Return errLog
  End Function

  Public Overridable Function CheckAllDependentsUsable(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Runs the base checks, then this class's dependent checks, all writing into the same log, which
  ''' is returned.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    MyBase.VerifyUsability(errLog)

    CheckHasDependents(errLog)
    CheckAllDependentsUsable(errLog)

    Return errLog
  End Function

#End Region

#Region "Cloning"
  ''' <summary>
  ''' The copy keeps the same owner; its dependents arrive only as pending UIDs until
  ''' ResolveTermReferences runs.
  ''' </summary>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New CompoundOptionTerm(Me, copyUID)
  End Function

  ''' <summary>
  ''' Use this overload when the owning compound option has itself been copied, so the clone belongs
  ''' to the new owner.
  ''' </summary>
  Public Overloads Overridable Function Clone(forCompOpt As CompoundOption, Optional copyUID As Boolean = False) As IEntity
    Return New CompoundOptionTerm(Me, forCompOpt, copyUID)
  End Function

  Public Overrides Sub Detach()
    ' The owner reference is cleared before the base detach runs.
    myCompOpt = Nothing
    MyBase.Detach()
  End Sub
#End Region

#Region "Equality and Comparison"
  ''' <summary>
  ''' Delegates to the = operator, so dependents are compared here by UID only.
  ''' </summary>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim term As CompoundOptionTerm = TryCast(obj, CompoundOptionTerm)
    If term Is Nothing Then Return False
    Return Me = term
  End Function

  ''' <summary>
  ''' Count checks come first as a cheap rejection before the base comparison and the item
  ''' comparisons; dependents are then compared with IDListEquality using idMap.
  ''' </summary>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim o2 As CompoundOptionTerm = TryCast(other, CompoundOptionTerm)
    If o2 Is Nothing Then Return False

    If myDeps.Count <> o2.myDeps.Count Then Return False
    If myPresentStatus.Count <> o2.myPresentStatus.Count Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    If Not ItemSetEquality(myPresentStatus, o2.myPresentStatus) _
      Then Return False
    Return IDListEquality(myDeps, o2.myDeps, idMap)
  End Function

  ''' <summary>
  ''' Same structure as the idMap overload, but dependents are compared with the NonGUIDComparer
  ''' instead of by UID.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim o2 As CompoundOptionTerm = TryCast(other, CompoundOptionTerm)
    If o2 Is Nothing Then Return False

    If myDeps.Count <> o2.myDeps.Count Then Return False
    If myPresentStatus.Count <> o2.myPresentStatus.Count Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False

    If Not ItemSetEquality(myPresentStatus, o2.myPresentStatus) Then Return False

    Return ItemListEquality(myDeps, o2.myDeps, IUniquelyIdentified.NonGUIDComparer(Of IIsPresentInSolution).INSTANCE)
  End Function

  ''' <summary>
  ''' Compares base entity state, then the absent set, then the dependents' UIDs through
  ''' KeyOnlyEquality; counts are checked first so mismatches fail fast.
  ''' </summary>
  Public Shared Operator =(ByVal o1 As CompoundOptionTerm, ByVal o2 As CompoundOptionTerm) As Boolean
    If o1 Is o2 Then Return True

    'This is done because nulls are validly passed in and compared
    If Not CType(o1, Entity) = CType(o2, Entity) Then Return False 'see above nullity dependence
    If o1.myDeps.Count <> o2.myDeps.Count Then Return False
    If o1.myPresentStatus.Count <> o2.myPresentStatus.Count Then Return False
    If Not ItemSetEquality(o1.myPresentStatus, o2.myPresentStatus) Then Return False
    Return KeyOnlyEquality(o1.myDeps, o2.myDeps, Function(dep As IIsPresentInSolution) GuidExtractor(dep))
  End Operator

  Public Shared Operator <>(ByVal o1 As CompoundOptionTerm, ByVal o2 As CompoundOptionTerm) As Boolean
    Return Not o1 = o2
  End Operator
#End Region

#Region "Serialization and Deserialization"

  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As Serialization.IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' Dependents and the absent set are written as UID lists under DependencyIDs and
    ' NonPresentIDs, each omitted when empty; the base data is written after them.
    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myDeps) Then into.AddObject("DependencyIDs", Identified.UtilFuncs.ExtractUIDs(myDeps, True))
    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myPresentStatus) Then into.AddObject("NonPresentIDs", Identified.UtilFuncs.ExtractUIDs(myPresentStatus, True))
    Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ' Existing data is cleared first. The UIDs read are only parked in _resDat, so Dependents and
    ' the absent set stay empty until ResolveTermReferences finds the referenced objects.
    ClearAllData()
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    _resDat = New ResolveData With {
                  .IsPresentList = UtilFuncs.ExtractIDList(from, "DependencyIDs", GUID.ToString(), Nothing, ""),
                  .NotPresentEntries = UtilFuncs.ExtractIDList(from, "NonPresentIDs", GUID.ToString(), Nothing, "All entries presence required")}
    Return errLog
  End Function

#End Region

  ''' <summary>
  ''' Pending references from deserialization or copying; Nothing when no resolution is outstanding.
  ''' </summary>
  Private _resDat As ResolveData = Nothing
  Public Function ResolveTermReferences(Of TermT As IIsPresentInSolution) _
    (terms As IReadOnlyKeyedCollection(Of UID, TermT), Optional resolveFunc As Converter(Of UID, UID) = Nothing) As Integer
    ' Returns 0 when nothing is pending; a pending record with no IDs left is discarded and also
    ' returns 0.
    If _resDat Is Nothing Then Return 0

    If _resDat.IsFullyResolved Then
      _resDat = Nothing
      Return 0
    End If

    Dim unresolvedList As Common.Collections.List(Of Guid) = Nothing
    Dim subtotal As Integer

    ' When no mapping is supplied, NullConverter is used as resolveFunc.
    If resolveFunc Is Nothing Then resolveFunc = AddressOf NullConverter(Of UID, UID)

    ' Each dependency UID is mapped through resolveFunc and looked up in terms. Found items are
    ' added to myDeps with its events suspended around the Add. The original, unmapped UID of each
    ' miss is kept, so a later call maps and retries it.
    If _resDat.IsPresentList IsNot Nothing Then
      For Each id As UID In _resDat.IsPresentList
        Dim term As TermT = Nothing

        If terms.TryGetItem(resolveFunc(id), term) Then
          myDeps.SuspendEvents()
          myDeps.Add(term)
          myDeps.ResumeEvents()
        Else
          If unresolvedList Is Nothing Then unresolvedList = New Common.Collections.List(Of Guid)
          unresolvedList.Add(id)
        End If

      Next
    End If

    ' The pending list is replaced by the misses alone, so each retry looks up only what is still
    ' missing.
    _resDat.IsPresentList = unresolvedList
    unresolvedList = Nothing
    subtotal = If(_resDat.IsPresentList Is Nothing, 0, _resDat.IsPresentList.Count)

    ' UIDs for the absent set are resolved the same way, looked up in terms rather than in myDeps.
    If _resDat.NotPresentEntries IsNot Nothing Then
      For Each id As Guid In _resDat.NotPresentEntries
        Dim term As TermT = Nothing
        If terms.TryGetItem(resolveFunc(id), term) Then
          myPresentStatus.Add(term)
        Else
          If unresolvedList Is Nothing Then unresolvedList = New Common.Collections.List(Of Guid)
          unresolvedList.Add(id)
        End If
      Next
    End If
    _resDat.NotPresentEntries = unresolvedList

    Dim uTerms As Integer = If(_resDat.NotPresentEntries Is Nothing, 0, _resDat.NotPresentEntries.Count)

    If _resDat.IsFullyResolved Then _resDat = Nothing

    ' Returns how many UIDs are still unresolved across both lists. Example: with three dependency
    ' UIDs and one absent UID, where one dependency is missing from terms, subtotal is 1 and
    ' uTerms is 0. The call returns 1, and _resDat keeps that single UID for a later call.
    Return subtotal + uTerms
  End Function

  ''' <summary>
  ''' Adds one UNRESOLVED_TERMS entry when the error list is non-empty; otherwise the log is
  ''' returned untouched.
  ''' </summary>
  Public Function VerifyAllTermsResolved(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    'Unresolved Term Notice
    Dim txtList As String = CreateUnresolvedTermErrorList()
    If String.IsNullOrEmpty(txtList) Then Return errLog
    ' The arguments fill the prototype's placeholders: {0} is this term with its first letter
    ' capitalized, {1} is the owning compound option, which must be set, and {2} is the UID list.
    LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TERMS, errLog, Me, DRANONODriver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()), myCompOpt.GetTypeAndIDString(), txtList)

    Return errLog
  End Function

  ''' <summary>
  ''' Builds one tab-indented UID per line from the pending dependency list only; returns an empty
  ''' string when nothing is pending.
  ''' </summary>
  Protected Function CreateUnresolvedTermErrorList() As String
    If _resDat Is Nothing OrElse _resDat.IsFullyResolved Then Return String.Empty

    Dim sb As New System.Text.StringBuilder(1024)

    If Not Common.Collections.UtilFuncs.IsNullOrEmpty(_resDat.IsPresentList) Then
      For Each id As UID In _resDat.IsPresentList
        sb.Append(vbTab).AppendLine(id.ToString())
      Next
    End If

    Return sb.ToString()
  End Function

  Protected Function CreateUnselectedElementErrorList() As String
    If myDeps Is Nothing OrElse myDeps.Count = 0 Then Return String.Empty
    Dim sb As New System.Text.StringBuilder(myDeps.Count * 128)

    Return sb.ToString()
  End Function

#Region "Constructors"

  ''' <summary>
  ''' Registers the message, description and placeholder meanings for the unresolved-UID entry, then
  ''' checks the manager against this type.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.UNRESOLVED_TERMS) = MakePrototype(LogCategories.Error,
      "{0} of {1} was unable to resolve suboptions with the following UIDs:" & Environment.NewLine & "{2}",
      "When storing a suboption dependency term, identifiers for the suboptions referenced are stored so that they can be located when loading.  " &
      "This typically occurs during serialization and deserialization but can occur at other times in the program as well.  " &
      "When one or more of the stored identifiers cannot be resolved to actual suboptions this error occurs.",
      New String() {"The type and name of the suboption dependency term.",
                    "The type and name of the suboption dependency to which the term belongs.",
                    "A list of the identifiers that could not be resolved."})
    LOGENTMGR.AssertEntityType(GetType(CompoundOptionTerm))
  End Sub

  Public Sub New(compOpt As CompoundOption)
    Me.New(compOpt, String.Empty)
  End Sub

  ''' <summary>
  ''' The collections are tied before the owner is stored.
  ''' </summary>
  Public Sub New(compOpt As CompoundOption, name As String)
    MyBase.New(name, True, True)
    TieAllCollections()
    myCompOpt = compOpt
  End Sub

  ''' <summary> Constructs a deep copy of the suboption term provided. </summary>
  ''' <param name="copy">The CompoundOptionTerm to copy</param>
  ''' <param name="compOpt">An already copied CompoundOption to "own" the temrs new child</param>
  ''' <param name="copyUID">Whether or not to copy the UID from copy</param>
  ''' <remarks>This constructor is used in the event that the term is being deep copied to a new dependent.</remarks>
  Public Sub New(copy As CompoundOptionTerm, compOpt As CompoundOption, Optional copyUID As Boolean = False)
    ' Only base data is copied directly. The source's dependents and absent set are captured as
    ' UID lists in _resDat, so the new term stays empty until ResolveTermReferences runs, where
    ' resolveFunc can map old UIDs to those of the copies.
    MyBase.New(copy, copyUID)
    TieAllCollections()
    myCompOpt = compOpt
    _resDat = New ResolveData With {
                  .IsPresentList = Identified.UtilFuncs.ExtractUIDs(copy.myDeps, True),
                  .NotPresentEntries = Identified.UtilFuncs.ExtractUIDs(copy.myPresentStatus, True)}
  End Sub

  ''' <summary> Constructs a deep copy of the suboption term provided. </summary>
  ''' <param name="copy">The CompoundOptionTerm to copy</param>
  ''' <param name="copyUID">Whether or not to copy the UID from copy</param>
  ''' <remarks>This constructor is used in the event that the term is being deep copied to a new eset.</remarks>
  Public Sub New(copy As CompoundOptionTerm, Optional copyUID As Boolean = False)
    ' Keeps the source's owner, for copies that stay with the same compound option.
    Me.New(copy, copy.myCompOpt, copyUID)
  End Sub

#End Region

End Class
