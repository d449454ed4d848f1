' A cutset built from terms that already exist in its function. It keeps those terms in an
' observable, undoable keyed list, plus a side table of per-term multiplicities in which a term
' with no entry counts once. Changes to the list are relayed as the cutset's own term events, with
' an undo record attached when an undo pack resolves, and removing a term also drops its
' multiplicity. Loading, and copying into another function, store only term GUIDs in a pending
' set. ResolveTermReferences must then run against the owning function's terms before
' VerifyAllTermsResolved reports any leftovers. Equality comes in GUID-exact, GUID-mapped and
' GUID-free forms, and each compares both the terms and their multiplicities.
Imports Common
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
''' Defines a cutset that has functional significance based on multiple already defined 
''' terms in the model (which represent edges or spots).  The cutsets behavior is determined
''' by a function related to the constituent terms.
''' </summary>
<TypeName("compound cutset")>
Public MustInherit Class CompoundCutset
    Inherits Cutset

    ''' <summary>
    ''' Keys for this class's log prototypes; the shared constructor registers one prototype per
    ''' value through LOGENTMGR.
    ''' </summary>
    Private Enum ERRS
        ''' <summary>
        ''' There should be at least 2 terms in a compound cutset.
        ''' </summary>
        LT_2_TERMS

        ''' <summary>
        ''' Data given for this compound cutset failed to resolve terms from given unique IDs.
        ''' </summary>
        UNRESOLVED_TERMS
    End Enum

#Region "Events"

    ''' <summary>
    ''' Each event re-raises the matching event of myTerms with this cutset as sender; Shadows hides
    ''' any same-named members of the base class. The "-ing" events fire before the change, and
    ''' handlers can read a Context string that is only built when a handler is attached.
    ''' </summary>
    Public Shadows Event AddingTerm As EventHandler(Of CompoundCutset, ModifyingListEventArgs(Of IEquationTerm))

    Public Shadows Event AfterAddingTerm As EventHandler(Of CompoundCutset, ModifyingListEventArgs(Of IEquationTerm))

    ''' <summary>
    ''' The "-ed" events carry the undo pack the change was recorded in, and are raised only when
    ''' such a pack resolves for the list.
    ''' </summary>
    Public Shadows Event AddedTerm As EventHandler(Of CompoundCutset, ModifiedListWithUndoEventArgs(Of IEquationTerm))

    Public Shadows Event AddTermCanceled As EventHandler(Of CompoundCutset, ModifyListCanceledEventArgs(Of IEquationTerm))

    Public Shadows Event RemovingTerm As EventHandler(Of CompoundCutset, ModifyingListEventArgs(Of IEquationTerm))

    Public Shadows Event AfterRemovingTerm As EventHandler(Of CompoundCutset, ModifyingListEventArgs(Of IEquationTerm))

    Public Shadows Event RemovedTerm As EventHandler(Of CompoundCutset, ModifiedListWithUndoEventArgs(Of IEquationTerm))

    Public Shadows Event RemoveTermCanceled As EventHandler(Of CompoundCutset, ModifyListCanceledEventArgs(Of IEquationTerm))

    Public Shadows Event MovingTerm As EventHandler(Of CompoundCutset, MovingListItemEventArgs(Of IEquationTerm))

    Public Shadows Event AfterMovingTerm As EventHandler(Of CompoundCutset, MovingListItemEventArgs(Of IEquationTerm))

    Public Shadows Event MovedTerm As EventHandler(Of CompoundCutset, MovedListItemWithUndoEventArgs(Of IEquationTerm))

    Public Shadows Event MoveTermCanceled As EventHandler(Of CompoundCutset, MoveListItemCanceledEventArgs(Of IEquationTerm))

#End Region 'Events

#Region "Log Entries"

    ''' <summary>
    ''' Holds the prototypes keyed by the ERRS values; they are filled in by the shared constructor
    ''' below.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(CompoundCutset), False)

    ''' <summary>
    ''' Appends this class's prototypes after the base class's, so a caller receives the whole
    ''' inherited set in a single list.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers the generic Entity entries first and then this class's own entries, all in the
    ''' same registry.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

    Shared Sub New()
        ' Warning rather than error: a cutset with one term still works as a simple term, but one
        ' with no terms is unusable.
        LOGENTMGR.Prototype(ERRS.LT_2_TERMS) = Logging.UtilFuncs.MakePrototype(
               LogCategories.Warning,
               "There should be at least 2 terms in {0}.",
               "Every compound cutset should have at least 2 terms. One with only 1 term is at best a simple term " +
               "and one with 0 is unusable.",
               New String() {"The type and name of the compound cutset."}
          )

        ' Argument {1} is the block built by CreateUnresolvedTermIDList, which puts one
        ' tab-indented GUID on each line.
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_TERMS) = Logging.UtilFuncs.MakePrototype(
               LogCategories.Error,
               "{0} was unable to resolve terms with the following UIDs:{1}",
               "Compound cutsets should reference multiple terms.  If any ID is stored but no such term can be " +
               "found, this error occurs." + Environment.NewLine + Environment.NewLine +
               "If you get this error, then there is generally something wrong with the input file.  Manually " +
               "editing input files can lead to such errors.",
               New String() {"The type and name of the compound cutset.",
                             "A list of the GUIDs of the referenced terms (which cannot be found)."}
          )

        ' Runs after both prototypes are assigned, so the check covers the full set.
        LOGENTMGR.AssertEntityType(GetType(CompoundCutset))
    End Sub

#End Region 'Log Entries

#Region "Properties & Fields"

    ''' <summary>
    ''' Exposes the same list as Terms, through the read-only keyed interface that the base class
    ''' expects.
    ''' </summary>
    Public Overrides ReadOnly Property TermSet() As IReadOnlyKeyedCollection(Of Guid, IEquationTerm)
        Get
            Return Terms
        End Get
    End Property

    Public ReadOnly Property Terms() As IKeyedCollectionWithUndo(Of Guid, IEquationTerm)
        Get
            Return myTerms
        End Get
    End Property

    ''' <summary>
    ''' The resolved terms, keyed by GUID. WithEvents wires the myTerms_* handlers below, which turn
    ''' list changes into this cutset's events and undo records.
    ''' </summary>
    Private WithEvents myTerms As UIDObservableKeyedBindingListWithUndo(Of IEquationTerm)

    ''' <summary>
    ''' Multiplicity per term GUID, kept only for counts other than 1. The SimpleTermCount setter
    ''' removes an entry when the count is set to 1, and an absent key reads as 1.
    ''' </summary>
    Private _qtys As IDictionary(Of Guid, Integer)

    ''' <summary>
    ''' GUIDs read by Deserialize or taken from a copy in another function, not yet matched to term
    ''' objects. After ResolveTermReferences it holds only the GUIDs that failed to match.
    ''' </summary>
    Private _toResolve As System.Collections.Generic.ICollection(Of Guid)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Counts every term once, then adds the extra copies held in _qtys. For example, terms A, B
    ''' and C with _qtys {A:4} give 4 + 3 - 1 = 6. The sum is taken as a Long and narrowed by CInt.
    ''' </summary>
    Public ReadOnly Property TotalTermCount() As Integer
        Get
            Return CInt(Common.Numeric.MathExt.Sum(_qtys.Values, 0L)) + myTerms.Count - _qtys.Count
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Public Overridable Function CheckHasTerms(Optional errLog As Log = Nothing) As Log

        Logging.UtilFuncs.ValidateLog(errLog)

        ' The explicit zero check matters because pending quantity entries alone can reach the
        ' total. For example, an empty list with _qtys {X:3} gives 3 + 0 - 1 = 2.
        If myTerms.Count = 0 OrElse TotalTermCount < 2 Then
            LOGENTMGR.AddEntryIf(ERRS.LT_2_TERMS, errLog, Me, DRANONODriver.LogEntryRegistry, GetTypeAndIDString)
        End If

        Return errLog

    End Function

    ''' <summary>
    ''' Overridable hook for subclasses that need stricter checks on their terms; the base version
    ''' only applies the count rule.
    ''' </summary>
    Public Overridable Function CheckTerms(Optional errLog As Log = Nothing) As Log

        'Default behavior for all compound cutsets is just to check that it has 1 or more terms
        '(and at least 2 total terms).
        Return CheckHasTerms(errLog)

    End Function


    Public Overrides Function ContainsTerm(termID As Guid) As Boolean
        Return Terms.ContainsKey(termID)
    End Function

    ''' <summary>
    ''' Returns Nothing when the term is missing and throwIfNotFound is False. When it is True, it
    ''' throws an ArgumentException that names both this cutset and its function.
    ''' </summary>
    Public Overrides Function FindTerm(termID As Guid, Optional throwIfNotFound As Boolean = False) As IEquationTerm

        Dim rVal As IEquationTerm = Nothing

        If myTerms.TryGetItem(termID, rVal) Then
            Return rVal
        ElseIf throwIfNotFound Then
            Throw New ArgumentException("A term with GUID """ & termID.ToString & """ was not found in " & _
                                        GetTypeAndIDString() & " of " & [Function].GetTypeAndIDString & ".")
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' All compound cutsets require sets of other terms to complete them.  To verify
    ''' that these terms are found, this method can be called after deserialization and
    ''' having resolved the function itself.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overrides Function VerifyAllTermsResolved(Optional errLog As Log = Nothing) As Log

        Logging.UtilFuncs.ValidateLog(errLog)

        ' No pending GUIDs means every stored ID either matched a term or none was stored, so
        ' nothing is logged.
        If _toResolve Is Nothing OrElse _toResolve.Count = 0 Then Return errLog

        LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TERMS, errLog, DRANONODriver.LogEntryRegistry,
                 Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()),
                 Environment.NewLine & Environment.NewLine & CreateUnresolvedTermIDList())

        Return errLog

    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

        ' Base checks run first; the term-count warning is then added to the log the base
        ' returned.
        errLog = MyBase.VerifyUsability(errLog)

        CheckHasTerms(errLog)

        Return errLog

    End Function


    ''' <summary>
    ''' Identity short-circuits the check; otherwise it defers to the GUID-exact = operator.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        If obj Is Me Then Return True

        Dim other As CompoundCutset = TryCast(obj, CompoundCutset)

        If other Is Nothing Then
            Return False
        Else
            Return Me = other
        End If

    End Function

    ''' <summary>
    ''' Comparison for entities whose GUIDs differ but correspond through idMap. The cheap
    ''' term-count test runs before the base comparison and the mapped checks of quantities and term
    ''' IDs.
    ''' </summary>
    Public Overloads Overrides Function Equals([other] As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean

        If [other] Is Me Then Return True

        Dim otherCC As CompoundCutset = TryCast([other], CompoundCutset)

        If otherCC Is Nothing Then
            Return False
        ElseIf myTerms.Count <> otherCC.myTerms.Count Then
            Return False
        ElseIf Not MyBase.Equals([other], idMap) Then
            Return False
        ElseIf Not Entities.UtilFuncs.ItemDictionaryEquality(Of Integer, Integer)(_qtys, otherCC._qtys, idMap, Nothing) Then
            Return False
        Else
            Return IDListEquality(Of IEquationTerm, IEquationTerm)(myTerms, otherCC.myTerms, idMap)
        End If

    End Function

    ''' <summary>
    ''' Equality here assumes both cutsets have terms with the EXACT same string IDs (or at least the set of terms 
    ''' referenced to deep equality match).
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Overloads Function NonGUIDEquals([other] As IUniquelyIdentified) As Boolean

        If [other] Is Me Then Return True

        Dim otherCC As CompoundCutset = TryCast([other], CompoundCutset)

        If otherCC Is Nothing Then
            Return False
        ElseIf Not myTerms.Count = otherCC.myTerms.Count Then
            Return False
        ElseIf Not MyBase.NonGUIDEquals(other) Then
            Return False
        ElseIf Not _qtys.Count = otherCC._qtys.Count Then
            Return False
        ElseIf Not ItemListEquality(Of IEquationTerm, IEquationTerm)(myTerms, otherCC.myTerms, _
                                        IUniquelyIdentified.NonGUIDComparer(Of IEquationTerm).INSTANCE) Then
            Return False
        Else 'Significantly more complicated here... need to compare the composition of each cutset.

            ' For each explicit count here, the loop finds the content-equal term in the other
            ' cutset and compares counts, reading a missing entry there as 1. For example, {A:3}
            ' against another cutset whose matching term A' is stored as {A':3} is equal, but A'
            ' with no entry (count 1) is not.
            For Each kvp As KeyValuePair(Of Guid, Integer) In _qtys

                Dim mine As IEquationTerm = myTerms(kvp.Key)
                Dim otherID As Guid = Guid.Empty

                For Each item As IEquationTerm In otherCC.myTerms
                    If item.NonGUIDEquals(mine) Then
                        otherID = item.GUID
                        Exit For
                    End If
                Next

                If otherID = Guid.Empty Then
                    Return False
                End If

                Dim otherQty As Integer = 0
                If Not otherCC._qtys.TryGetValue(otherID, otherQty) Then otherQty = 1

                If Not kvp.Value = otherQty Then
                    Return False
                End If

            Next

            Return True

        End If


    End Function

    ''' <summary>
    ''' GUID-exact equality: the base entity fields, the same number of terms, identical GUID-keyed
    ''' quantity tables, and term lists compared by unique ID.
    ''' </summary>
    Public Shared Operator =(o1 As CompoundCutset, o2 As CompoundCutset) As Boolean

        If Not DirectCast(o1, Entity) = DirectCast(o2, Entity) Then
            Return False
        ElseIf Not o1.myTerms.Count = o2.myTerms.Count Then
            Return False
        ElseIf Not Collections.UtilFuncs.ItemDictionaryEquality(Of Guid, Integer, Integer)(o1._qtys, o2._qtys, Nothing) Then
            Return False
        Else
            Return ItemListEquality(Of IEquationTerm, IEquationTerm)(o1.myTerms, o2.myTerms, _
                                                                     UniquelyIdentifiedComparer(Of IEquationTerm).INSTANCE)
        End If

    End Operator

    ''' <summary>
    ''' Returns the opposite of <c>o1 = o2</c>
    ''' </summary>
    ''' <param name="o1"></param>
    ''' <param name="o2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator <>(o1 As CompoundCutset, o2 As CompoundCutset) As Boolean
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' Only term GUIDs are written, not the terms themselves, since the terms belong to the
    ''' function. Each key is omitted when its collection is empty, and the base data is written
    ''' last.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        'For the list of term IDs, we'll just save the set of terms from the function that are used to
        'manage and define this cutset:
        If Not IsNullOrEmpty(myTerms) Then
            into.AddObject("TermIDs", ExtractUIDs(myTerms, True))
        End If

        If Not IsNullOrEmpty(_qtys) Then
            into.AddObject("TermQtys", _qtys)
        End If

        Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        ' Clearing first keeps terms and counts from an earlier state out of the loaded object.
        ClearAllData() 'Clear all before beginning.

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Since compound cutsets depend on other terms, it is not likely that the terms have
        'been resolved yet.  As such, the UID list read can be defined and upon a "full init"
        'can be expected to resolve.
        _toResolve = UtilFuncs.ExtractIDList(from, "TermIDs", GUID.ToString, Nothing, "")

        ' A missing TermQtys key yields an empty dictionary, so every term counts once.
        _qtys = Common.Serialization.UtilFuncs.ExtractObject(Of IDictionary(Of Guid, Integer))(from, "TermQtys", New Dictionary(Of Guid, Integer)(), Nothing, GUID.ToString, "")

        Return errLog

    End Function

    ''' <summary>
    ''' Resolves the terms still held only as GUIDs (after loading, or after a copy into another
    ''' function) against <paramref name="terms"/>. GUIDs that find no term stay pending, so
    ''' <see cref="CreateUnresolvedTermIDList"/> still reports them.
    ''' </summary>
    Public Overrides Sub ResolveTermReferences(Of TermT As IEquationTerm)(terms As IReadOnlyKeyedCollection(Of Guid, TermT),
                                                                          Optional resolveFunc As Converter(Of Guid, Guid) = Nothing)
        ' Nothing is pending, so no lookup or count move is needed.
        If _toResolve Is Nothing OrElse _toResolve.Count = 0 Then Return
        ' Without a converter, each stored GUID is looked up through Util.UtilFuncs.NullConverter.
        If resolveFunc Is Nothing Then resolveFunc = AddressOf Util.UtilFuncs.NullConverter(Of Guid, Guid)

        Dim unresolved As New System.Collections.Generic.List(Of Guid)
        For Each uid As Guid In _toResolve
            Dim trm As TermT = Nothing
            ' The converter maps a stored GUID to the GUID in the target collection, for example
            ' the old-to-new ID map after a copy into another function.
            If terms.TryGetItem(resolveFunc(uid), trm) Then
                ' A count stored under the old GUID follows the term to its resolved GUID.
                Dim qty As Integer
                If trm.GUID <> uid AndAlso _qtys.TryGetValue(uid, qty) Then
                    _qtys.Remove(uid)
                    _qtys(trm.GUID) = qty
                End If
                ' The membership check keeps a GUID listed twice from adding the same term twice
                ' to the keyed list.
                If Not myTerms.ContainsKey(trm.GUID) Then myTerms.Add(trm)
            Else
                unresolved.Add(uid)
            End If
        Next
        ' Only the misses remain pending, so a later call can retry them and
        ' VerifyAllTermsResolved can report them.
        _toResolve = unresolved
    End Sub

#Region "Private & Protected"

    ''' <summary>
    ''' Getter: 0 for a term that is not in this cutset, 1 when no explicit count is stored,
    ''' otherwise the stored count.
    ''' </summary>
    Protected Overrides Property SimpleTermCount(ofTerm As IEquationTerm) As Integer
        Get
            If Not myTerms.ContainsKey(ofTerm.GUID) Then
                Return 0 '-- Not one of my terms.
            Else
                Dim rVal As Integer = 0

                If Not _qtys.TryGetValue(ofTerm.GUID, rVal) Then
                    Return 1
                Else
                    Return rVal
                End If
            End If

        End Get
        Set(value As Integer)

            ' Throws if the term is not in myTerms, so counts can only be set for terms this
            ' cutset references.
            VerifyEquationTerm(ofTerm, "set")

            ' A count of 1 is stored as a missing entry, which keeps TotalTermCount and the
            ' equality checks consistent. Every other value, 0 included, is stored explicitly.
            If value = 1 Then
                _qtys.Remove(ofTerm.GUID)
            Else
                _qtys(ofTerm.GUID) = value
            End If

        End Set
    End Property


    ''' <summary>
    ''' Returns String.Empty when nothing is pending. Otherwise each GUID goes on its own line,
    ''' preceded by a tab, for the UNRESOLVED_TERMS message.
    ''' </summary>
    Protected Overridable Function CreateUnresolvedTermIDList() As String

        If _toResolve Is Nothing OrElse _toResolve.Count = 0 Then Return String.Empty

        Dim rVal As New Text.StringBuilder(512)

        For Each uid As Guid In _toResolve
            rVal.Append(vbTab).AppendLine(uid.ToString)
        Next

        Return rVal.ToString

    End Function

#Region "Functional Methods"
#Region "Private"
#Region "myTerms"
    Private Sub myTerms_AddingItem(sender As Object, args As ModifyingListEventArgs(Of IEquationTerm)) Handles myTerms.AddingItem

        ' With no handler attached, the context string is never built and the event is not raised.
        If AddingTermEvent Is Nothing Then Return

        args.Context = "Addition of term """ & args.Item.StringID & """ to " & GetTypeAndIDString() & "."

        RaiseEvent AddingTerm(Me, args)

    End Sub

    Private Sub myTerms_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of IEquationTerm)) Handles myTerms.AfterAddingItem
        RaiseEvent AfterAddingTerm(Me, args)
    End Sub

    Private Sub myTerms_AddedItem(sender As Object, args As ModifiedListEventArgs(Of IEquationTerm)) Handles myTerms.AddedItem

        ' The property change is raised even when no undo pack is available.
        RaisePropertyChanged("Terms")

        ' When no undo pack resolves, the method returns early, so AddedTerm is not raised for
        ' this addition.
        Dim undo As IUndoPack = Databinding.ResolveUndoPack(myTerms, AddedTermEvent)

        If undo Is Nothing Then Return

        ' The undo record re-inserts or removes the term at the same index in myTerms.
        undo.Add(New UndoableListInsert(Of IEquationTerm)(myTerms, args.Item, args.Index,
                                                          "Add term """ & args.Item.StringID & """"))

        RaiseEvent AddedTerm(Me, New ModifiedListWithUndoEventArgs(Of IEquationTerm)(args, undo))

    End Sub

    Private Sub myTerms_AddItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of IEquationTerm)) Handles myTerms.AddItemCanceled
        RaiseEvent AddTermCanceled(Me, args)
    End Sub

    Private Sub myTerms_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of IEquationTerm)) Handles myTerms.RemovingItem

        ' As with adding, the removal context is only composed when a handler is attached.
        If RemovingTermEvent Is Nothing Then Return

        args.Context = "Removal of term """ & args.Item.StringID & """ from " & GetTypeAndIDString() & "."

        RaiseEvent RemovingTerm(Me, args)

    End Sub

    Private Sub myTerms_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of IEquationTerm)) Handles myTerms.AfterRemovingItem
        RaiseEvent AfterRemovingTerm(Me, args)
    End Sub

    Private Sub myTerms_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of IEquationTerm)) Handles myTerms.RemovedItem

        RaisePropertyChanged("Terms")

        ' RemovedTerm is raised only when an undo pack resolves. The _qtys cleanup in
        ' me_RemovedTerm runs through that event, so it depends on this pack too.
        Dim undo As IUndoPack = Databinding.ResolveUndoPack(myTerms, RemovedTermEvent)

        If undo Is Nothing Then Return

        ' The record restores the removed term at its original index when undone.
        undo.Add(New CheckedUndoableListRemove(Of IEquationTerm)(myTerms, args.Item, args.Index,
                                                                 "Remove term """ & args.Item.StringID & """"))

        RaiseEvent RemovedTerm(Me, New ModifiedListWithUndoEventArgs(Of IEquationTerm)(args, undo))

    End Sub

    Private Sub myTerms_RemoveItemCanceled(sender As Object, args As ModifyListCanceledEventArgs(Of IEquationTerm)) Handles myTerms.RemoveItemCanceled
        RaiseEvent RemoveTermCanceled(Me, args)
    End Sub

    Private Sub myTerms_MovingItem(sender As Object, args As MovingListItemEventArgs(Of IEquationTerm)) Handles myTerms.MovingItem

        If MovingTermEvent Is Nothing Then Return

        args.Context = "Move of " & args.Item.StringID & " in " & GetTypeAndIDString() & " from index " & _
                               args.Index & " to " & args.NewIndex & "."

        RaiseEvent MovingTerm(Me, args)

    End Sub

    Private Sub myTerms_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of IEquationTerm)) Handles myTerms.AfterMovingItem
        RaiseEvent AfterMovingTerm(Me, args)
    End Sub

    Private Sub myTerms_MovedItem(sender As Object, args As MovedListItemEventArgs(Of IEquationTerm)) Handles myTerms.MovedItem

        ' As with add and remove, a move raises a property change for "Terms".
        RaisePropertyChanged("Terms")

        ' No undo pack means no undo record and no MovedTerm event; the property change above has
        ' already been raised.
        Dim undo As IUndoPack = Databinding.ResolveUndoPack(myTerms, MovedTermEvent)

        If undo Is Nothing Then Return

        ' The list's Move method is called by reflection both to redo and to undo the move.
        Dim moveItemMethod As System.Reflection.MethodInfo = myTerms.GetType().GetMethod("Move")

        ' The two argument arrays hold the same index pair in opposite order, so one call reverses
        ' the other.
        undo.Add(New UndoableComplimentaryMethodCall(myTerms, moveItemMethod, moveItemMethod, _
                                                     New Object() {args.Index, args.OldIndex}, _
                                                     New Object() {args.OldIndex, args.Index}, _
                                                     "Move equation term " & args.Item.StringID & _
                                                     " in " & GetTypeAndIDString() & " from index " & _
                                                     args.OldIndex & " to " & args.Index & "."))

        RaiseEvent MovedTerm(Me, New MovedListItemWithUndoEventArgs(Of IEquationTerm)(args, undo))

    End Sub

    Private Sub myTerms_MoveItemCanceled(sender As Object, args As MoveListItemCanceledEventArgs(Of IEquationTerm)) Handles myTerms.MoveItemCanceled
        RaiseEvent MoveTermCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' An exception is thrown to disable the behavior of add by index.
    ''' </summary>
    ''' <param name="forList"></param>
    ''' <param name="item"></param>
    ''' <remarks></remarks>
    Private Sub myTerms_CreateNewItem(forList As Object, ByRef item As IEquationTerm) Handles myTerms.CreateNewItem
        ' Blocks the list's create-new-item path, for example a new row from a bound grid, because
        ' a cutset may only reference terms that already exist.
        Throw New ApplicationError("Equation terms cannot be created by compound cutsets. Cutsets can only reference those already in existence.")
    End Sub
#End Region 'myTerms

    ''' <summary>
    ''' Occurs as the listener for removal of original terms from a compound cutset to enable transparent removal of
    ''' terms.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub me_RemovedTerm(who As CompoundCutset, args As ModifiedListWithUndoEventArgs(Of IEquationTerm)) Handles Me.RemovedTerm

        Dim qty As Integer = 0

        ' A term stored with a count of 1 has no entry, so there is nothing to drop or to undo.
        If Not _qtys.TryGetValue(args.Item.GUID, qty) Then Return

        _qtys.Remove(args.Item.GUID)

        ' Records the count change from qty to 0 for this term in the same undo pack as the
        ' removal, so undoing brings back both the term and its multiplicity.
        args.UndoPack.Add(New UndoablePropertyChange(Me, TERM_CT_PROP, qty, 0, args.Item))

    End Sub

    ''' <summary>
    ''' Guards the SimpleTermCount setter; op is only used to word the error message.
    ''' </summary>
    Private Sub VerifyEquationTerm(term As IEquationTerm, op As String)

        If Not myTerms.ContainsKey(term.GUID) Then
            Throw New ApplicationError("Attempt to " & op & " the term count of a term with ID """ & term.GUID.ToString _
                                       & """ that is not one of the terms known to " & GetTypeAndIDString() & ".")
        End If

    End Sub

#End Region 'Private

#Region "Protected"
#Region "Constructors"
    Protected Sub New(forFunc As [Function])
        MyClass.New(forFunc, String.Empty)
    End Sub

    ''' <summary>
    ''' Starts with an empty term list (initial capacity 8, default sort) and no explicit counts.
    ''' </summary>
    Protected Sub New(forFunc As [Function], name As String)
        MyBase.New(forFunc, name)
        myTerms = New UIDObservableKeyedBindingListWithUndo(Of IEquationTerm)(8, SortType.Default)
        _qtys = New Dictionary(Of Guid, Integer)()
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <remarks></remarks>
    Protected Sub New(copy As CompoundCutset, Optional copyUID As Boolean = False)
        ' Copies within the same function, so the terms are shared directly rather than left
        ' pending.
        Me.New(copy, copy.Function, copyUID)
    End Sub

    ''' <summary>
    ''' Limited assignment constructor used for copy-pasting in the same or different function (hence we need the
    ''' lesser "forFunc"). In the copy, this cutset must already be made so that the terms can be resolved (so order
    ''' of operations is important).
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="forFunc"></param>
    ''' <remarks></remarks>
    Protected Sub New(copy As CompoundCutset, forFunc As [Function], Optional copyUID As Boolean = False)
        MyBase.New(copy, forFunc, copyUID)

        myTerms = New UIDObservableKeyedBindingListWithUndo(Of IEquationTerm)(8, SortType.Default)

        ' Within the same function the same term objects are shared. For a different function only
        ' the GUIDs are kept, and ResolveTermReferences must then be called with the target
        ' function's terms.
        If forFunc Is copy.Function Then
            For Each term As IEquationTerm In copy.myTerms
                myTerms.Add(term)
            Next
        Else
            _toResolve = ExtractUIDs(copy.myTerms, True)
        End If

        ' The counts are copied into a new dictionary, so later edits to either cutset's counts
        ' don't reach the other. The keys still use the source GUIDs until ResolveTermReferences
        ' moves them.
        _qtys = New Dictionary(Of Guid, Integer)(copy._qtys.AsReadOnlyDictionary())
    End Sub
#End Region 'Constructors
#End Region 'Protected

#End Region 'Functional Methods

#End Region 'Private & Protected


#End Region 'Methods

End Class
