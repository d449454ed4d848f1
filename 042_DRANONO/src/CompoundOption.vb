' An abstract entity that holds a keyed, undo-aware list of CompoundOptionTerm entities and counts
' as present in a solution only when every one of its terms is present. Both constructors wire the
' term list to undo and change events. When a term is added, its rename event is hooked so that a
' new name already used by another term is cancelled, and removing the term unhooks it.
' Verification, equality, serialization, ID-map clearing, to-do note checks and reference
' resolution each combine the base Entity behaviour with the same operation over the terms.
' Derived classes supply the owner and take ownership of cloned terms.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Identified

<TypeName("compound option")>
Public MustInherit Class CompoundOption
    Inherits Entity
    Implements IIsPresentInSolution
    Implements IOwned

#Region "-General-"

#Region "IOwned Implementation"
    ''' <summary>
    ''' Derived classes decide which entity owns this option, which is why the copy constructor
    ''' leaves ownership of cloned terms to them.
    ''' </summary>
    Public MustOverride ReadOnly Property Owner As IEntity Implements IOwned.Owner
#End Region

#Region "Events"
    ''' <summary>
    ''' The twelve events follow one pattern for add, remove and move: before, after, done with
    ''' undo, and canceled. All share the "CompoundTerm" suffix that TieAllCollections passes when
    ''' wiring the collection, and this class itself handles AddedCompoundTerm and
    ''' RemovedCompoundTerm below.
    ''' </summary>
    Public Event AddingCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifyingListEventArgs(Of CompoundOptionTerm))

    Public Event AfterAddingCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifyingListEventArgs(Of CompoundOptionTerm))

    Public Event AddedCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifiedListWithUndoEventArgs(Of CompoundOptionTerm))

    Public Event AddCompoundTermCanceled As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifyListCanceledEventArgs(Of CompoundOptionTerm))

    Public Event RemovingCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifyingListEventArgs(Of CompoundOptionTerm))

    Public Event AfterRemovingCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifyingListEventArgs(Of CompoundOptionTerm))

    Public Event RemovedCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifiedListWithUndoEventArgs(Of CompoundOptionTerm))

    Public Event RemoveCompoundTermCanceled As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, ModifyListCanceledEventArgs(Of CompoundOptionTerm))

    Public Event MovingCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, MovingListItemEventArgs(Of CompoundOptionTerm))

    Public Event AfterMovingCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, MovingListItemEventArgs(Of CompoundOptionTerm))

    Public Event MovedCompoundTerm As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, MovedListItemWithUndoEventArgs(Of CompoundOptionTerm))

    Public Event MoveCompoundTermCanceled As Common.Events.UtilFuncs.EventHandler(Of CompoundOption, MoveListItemCanceledEventArgs(Of CompoundOptionTerm))
#End Region

#Region "Type Name"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

#End Region

#Region "Logging"

    ''' <summary>
    ''' Integer values of these codes are the keys under which LOGENTMGR stores its prototypes.
    ''' </summary>
    Private Enum ERRS As Integer
        NO_TERMS
        DUPLICATE_TERM
        NO_APPLICABLE_TIMES
    End Enum

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Shared by every instance, so prototypes are built once per type rather than per object.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(CompoundOption), False)

    ''' <summary>
    ''' Runs once before the type is first used and fills each ERRS prototype with a message format,
    ''' an explanation and one description per placeholder. The last step checks that the manager
    ''' was made for CompoundOption.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_TERMS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "There must be at least 1 term in {0}.", "Every compound option must have at least 1 term.", "The type and name of the compound option.")
        LOGENTMGR.Prototype(ERRS.DUPLICATE_TERM) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} of {1} duplicates {2}.", "Two terms within the compound option are the same and thus redundant.  This is explicitly forbidden because having such terms can effect the calculations done to decide how badly violated a compound option is.", "The type and name of one of the offending terms.", "The type and name of the compound option.", "The type and name of the other of the offending terms.")
        LOGENTMGR.Prototype(ERRS.NO_APPLICABLE_TIMES) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.WARNING, "{0} has no times at which it is applicable.", "This warning indicates that all modeling time periods have been removed from the list of times of applicability of this compound option.  This effectively renders this dependency moot.  If that is the intent, then this warning can be safely ignored. ", "The type and name of the compound option.")

        LOGENTMGR.AssertEntityType(GetType(CompoundOption))
    End Sub

    ''' <summary>
    ''' Shadows the Entity version, so it registers the base entries first and then adds this
    ''' class's prototypes to the same registry.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' TieAllCollections must run in every constructor because each instance has its own myTerms
    ''' field that needs wiring. The field initializer has already created it by the time the
    ''' constructor body runs.
    ''' </summary>
    Public Sub New(ByVal name As String)
        MyBase.New(name, True, True)
        'Objects that are subordinate entities don't care to and should not copy ownership IDs
        TieAllCollections()
    End Sub

    ''' <summary>
    ''' Wires the new list before filling it, so the clones are added through the tied collection.
    ''' Each term is cloned with this object as its new parent, and copyUID decides whether the
    ''' clones keep the source GUIDs.
    ''' </summary>
    Public Sub New(ByVal copy As CompoundOption, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, copyUID)
        'Objects that are subordinate entities don't care to and should not copy ownership IDs
        TieAllCollections()

        For Each copyTerm As CompoundOptionTerm In copy.myTerms
            'We do not assume ownership of the clones, this gets done in the derived classes AFTER setting their own owners
            myTerms.Add(DirectCast(copyTerm.Clone(Me, copyUID), CompoundOptionTerm))
        Next
    End Sub

#End Region

#Region "Presence in solution"
    ''' <summary>
    ''' Returns False at the first absent term and stops checking the rest. An option with no terms
    ''' returns True, because the loop never runs; VerifyUsability reports that case separately
    ''' through CheckHasTerms.
    ''' </summary>
    Public Function IsPresent(inConfig As SOSUpgradeConfiguration, inDr As DateRange) As Boolean Implements IIsPresentInSolution.IsPresent
        For Each term As CompoundOptionTerm In CompoundTerms
            If Not term.IsPresent(inConfig, inDr) Then
                Return False
            End If
        Next
        'All terms are present
        Return True
    End Function
#End Region

#End Region

#Region " Id Maps "

    ''' <summary>
    ''' Clears this entity's maps and then those of each term, so no stale mapping stays in the
    ''' children.
    ''' </summary>
    Public Overrides Sub ClearIDMaps()
        MyBase.ClearIDMaps()
        Common.Entities.UtilFuncs.ClearAllIDMaps(myTerms)
    End Sub

#End Region

#Region "Name dictionary"
    ''' <summary>
    ''' Checks only this entity's own notes, without the terms; CheckNotesForToDos is the variant
    ''' that covers both.
    ''' </summary>
    Public Overridable Function CheckSuboptDepNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function
    Public Overridable Function CheckTermNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTerms, toDoLog, ignoreCase)
    End Function
    ''' <summary>
    ''' Passes the log returned by the base check into the term check, so one log gathers entries
    ''' for the option and all its terms.
    ''' </summary>
    Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        Return CheckTermNotesForToDos(toDoLog, ignoreCase)
    End Function
#End Region

#Region "Terms"

#Region "Collections"

    Private Sub TieAllCollections()
        ' The factory lambda creates new terms with this option as parent and a temporary name
        ' that GenerateTempName builds from "Compound Term", starting at 1 and checked against
        ' myTerms.
        Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Me, myTerms, NameOf(CompoundTerms), "CompoundTerm", Function() New CompoundOptionTerm(Me, GenerateTempName("Compound Term", 1, myTerms, False, False)))
    End Sub


    ''' <summary>
    ''' Returns the live collection rather than a copy, so callers add, remove and move terms
    ''' directly, with undo.
    ''' </summary>
    Public ReadOnly Property CompoundTerms As IKeyedCollectionWithUndo(Of Guid, CompoundOptionTerm)
        Get
            Return myTerms
        End Get
    End Property
    ''' <summary>
    ''' WithEvents lets the Handles clauses in this class attach to the collection.
    ''' </summary>
    Private WithEvents myTerms As New UIDObservableKeyedBindingListWithUndo(Of CompoundOptionTerm)(8, SortType.Default)

#End Region


#End Region

#Region "Term names should all be unique"

    ''' <summary>
    ''' Each added term is watched for renames, so the uniqueness rule in depTerm_ChangingStringID
    ''' covers every term in the list.
    ''' </summary>
    Private Sub me_AddedCompoundTerm(sender As Object, args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm)) Handles Me.AddedCompoundTerm
        AddHandler args.Item.ChangingStringID, AddressOf depTerm_ChangingStringID
    End Sub

    ''' <summary>
    ''' Unhooking matters. Without it, a removed term would still have its renames checked against
    ''' this list, and its event would keep a reference to this option.
    ''' </summary>
    Private Sub me_RemovedCompoundTerm(sender As Object, args As ModifiedListWithUndoEventArgs(Of CompoundOptionTerm)) Handles Me.RemovedCompoundTerm
        RemoveHandler args.Item.ChangingStringID, AddressOf depTerm_ChangingStringID
    End Sub

    ''' <summary>
    ''' Runs before a term's name changes. If CheckIDUniqueness reports that another term in myTerms
    ''' already uses the new value, the change is cancelled with an error that names the clash and
    ''' this option, and the old name stays.
    ''' </summary>
    Private Sub depTerm_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
        args.Context = "Compound option term name change"
        If Not CheckIDUniqueness(args.NewValue, who, myTerms) Then
            args.CancelWithReason("Compound option term names must be unique and one with the name """ & args.NewValue & """ already exists in " & GetTypeAndIDString() & ".", LogCategories.Error)
        End If
    End Sub

#End Region

#Region "Violation type"

    Public Enum ViolationType As Byte
        Missing
        IncorrectlyPresent
    End Enum
#End Region

#Region "Verification"

    ''' <summary>
    ''' Logs the NO_TERMS entry only when the list is empty, passing this option's type and ID as
    ''' the message argument.
    ''' </summary>
    Public Overridable Function CheckHasTerms(Optional errLog as Log = Nothing) as Log
        ValidateLog( errLog )
        if myTerms.Count = 0 then
            LOGENTMGR.AddEntryIf(ERRS.NO_TERMS, errLog, Me, TMODriver.LogEntryRegistry, GetTypeAndIDString())
        End If
        Return errLog 
    End Function

    ''' <summary>
    ''' Each term verifies itself into the shared log.
    ''' </summary>
    Public Overridable Function CheckTerms(Optional errLog as Log = Nothing) as Log
        Return VerifyEntities(myTerms, errLog)
    End Function

    ''' <summary>
    ''' In this class, this and CheckElementsAreSelected only validate the log and return it;
    ''' overrides can add their own checks.
    ''' </summary>
    Public Overridable Function CheckTermsAreSelected(Optional errLog as Log = Nothing) as Log
        ValidateLog( errLog )
        Return errLog
    End Function

    Public Overridable Function CheckElementsAreSelected(forTerm As CompoundOptionTerm, Optional errLog as Log = Nothing) as Log
        ValidateLog( errLog )
        Return errLog
    End Function

    ''' <summary>
    ''' Starting j at i + 1 checks each unordered pair once. With 3 terms, that gives (0,1), (0,2)
    ''' and (1,2), three comparisons. With 0 or 1 terms, nothing is compared.
    ''' </summary>
    Public Overridable Function CheckForDuplicateTerms(Optional errLog as Log = Nothing) as Log
        ValidateLog( errLog )
        'Assurance that I will not try to compare terms to themselves
        For i As Integer = 0 To myTerms.Count - 1
            For j As Integer = i + 1 To myTerms.Count - 1
                CheckForDuplicateTerms(myTerms(i), myTerms(j), errLog)
            Next j
        Next i
        Return errLog
    End Function

    ''' <summary>
    ''' Two terms are duplicates when their Dependents match on GUID keys alone, as extracted by
    ''' GuidExtractor, even though the terms themselves differ. The entry names term1 with a
    ''' capitalised first letter, then this option, then term2.
    ''' </summary>
    Public Overridable Function CheckForDuplicateTerms(term1 As CompoundOptionTerm, term2 As CompoundOptionTerm, Optional errLog as Log = Nothing) as Log
        If term1.GUIDEquals(term2) Then
            'If the GUIDs are the same, then they represent the same deliverable, no need to run more checks, surely they are identical in other ways if the GUID is the same because otherwise we would have other problems.
        Else
            'Any duplication of elements should be caught in the pre-existing duplication checks, so no need to catch it here as well.
            'elements (and types) are different, but is the SET of elements the same

            If KeyOnlyEquality(term1.Dependents, term2.Dependents, Function(t As IIsPresentInSolution) GuidExtractor(t)) Then
                LOGENTMGR.AddEntryIf(ERRS.DUPLICATE_TERM, errLog, Me, TMODriver.LogEntryRegistry,
                                                        Common.Util.UtilFuncs.FirstCharUpper(term1.GetTypeAndIDString()), GetTypeAndIDString(), term2.GetTypeAndIDString())
            End If
        End If
        Return errLog
    End Function

#Region "Overloads for one or 2 items checking against whole list"
    ''' <summary>
    ''' This loop also compares the term with itself, but the GUIDEquals branch of the pair overload
    ''' skips that case, so no false duplicate is logged.
    ''' </summary>
    Public Overridable Function CheckForDuplicateTerms(term As CompoundOptionTerm, Optional errLog as Log = Nothing) as Log
        ValidateLog( errLog )
        'Assurance that I will not try to compare terms to themselves
        For Each otherTerm As CompoundOptionTerm In CompoundTerms
            CheckForDuplicateTerms(term, otherTerm, errLog)
        Next
        Return errLog
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Every check writes to the same log, in this order: base usability, non-empty list, each
    ''' term's own verification, then pairwise duplicates. Later checks still run after earlier ones
    ''' log errors.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog as Log = Nothing) as Log
        ValidateLog( errLog )
        MyBase.VerifyUsability(errLog)
        CheckHasTerms(errLog)
        CheckTerms(errLog)
        CheckForDuplicateTerms(errLog)

        Return errLog 
    End Function


#Region "Equality"

    ''' <summary>
    ''' Any CompoundOption argument is handed to the = operator, which compares the Entity part and
    ''' the terms without an ID map.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        'If the types are the same, then cast and call the type-safe version of equals, otherwise, not the same type, might try something more esoteric for comparing different types, but for now, no match
        Dim other As CompoundOption = TryCast(obj, CompoundOption)
        If Not other Is Nothing Then
            Return Me = other
        End If

        Return False
    End Function

    ''' <summary>
    ''' Comparing the counts first is a cheap early exit before the element-by-element comparison,
    ''' which uses idMap to match GUIDs across the two options. The base fields are compared last.
    ''' </summary>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        End If

        Dim other_comp_opt As CompoundOption = TryCast(other, CompoundOption)
        If other_comp_opt Is Nothing Then Return False

        If Not myTerms.Count = other_comp_opt.myTerms.Count Then Return False

        If Not Common.Entities.UtilFuncs.ItemListEquality(myTerms, other_comp_opt.myTerms, idMap, True) Then Return False

        Return MyBase.Equals(other, idMap)
    End Function

    ''' <summary>
    ''' Terms are compared with NonGUIDComparer, so two options whose terms differ only in GUIDs can
    ''' still be equal here.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        End If

        Dim other_comp_opt As CompoundOption = TryCast(other, CompoundOption)
        If other_comp_opt Is Nothing Then Return False

        If Not myTerms.Count = other_comp_opt.myTerms.Count Then Return False

        If Not Common.Collections.UtilFuncs.ItemListEquality(myTerms, other_comp_opt.myTerms, IUniquelyIdentified.NonGUIDComparer(Of CompoundOptionTerm).INSTANCE) Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>
    ''' The reference test also makes two Nothing operands equal. Otherwise, both the Entity-level
    ''' operator and an element-by-element term match with no comparer must succeed.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal o1 As CompoundOption, ByVal o2 As CompoundOption) As Boolean
        'If refs are the same, then they are the same
        If o1 Is o2 Then Return True

        If Not DirectCast(o1, Entity) = DirectCast(o2, Entity) Then Return False

        If Not o1.myTerms.Count = o2.myTerms.Count Then Return False

        If Not Common.Collections.UtilFuncs.ItemListEquality(o1.myTerms, o2.myTerms, Nothing) Then Return False

        Return True
    End Operator

    ''' <summary>
    ''' Defined as the exact negation of =, so the two operators always agree.
    ''' </summary>
    Public Overloads Shared Operator <>(ByVal o1 As CompoundOption, ByVal o2 As CompoundOption) As Boolean
        Return Not o1 = o2
    End Operator

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Terms are written after the base fields into the same node, and Deserialize reads them back
    ''' in that same order.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog as Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        SerializeEntities(into, myTerms, typeTag, errLog)
        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog as Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        DeserializeEntities(typeTag, from, errLog, myTerms, False, Me)
        Return errLog
    End Function

#End Region

#Region "Resolution"
    ''' <summary>
    ''' Base references are resolved first, then each term resolves its own references.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        Common.Entities.UtilFuncs.ResolveAllReferences(myTerms)
    End Sub

    ''' <summary>
    ''' When no converter is given, NullConverter is used, so callers may omit it. The result is the
    ''' sum of the counts that each term reports. For example, three terms resolving 2, 0 and 1
    ''' references return 3.
    ''' </summary>
    Protected Overridable Function ResolveSuboptionTermReferences(Of TermT As TechnologySuboption)(termList As IReadOnlyKeyedCollection(Of Guid, TermT), Optional resolveFunc As Converter(Of Guid, Guid) = Nothing) As Integer
        If resolveFunc Is Nothing Then
            resolveFunc = AddressOf NullConverter
        End If
        Dim numResolvedRefs As Integer = 0


        For Each term As CompoundOptionTerm In myTerms
            numResolvedRefs = numResolvedRefs + term.ResolveTermReferences(termList, resolveFunc)
        Next

        Return numResolvedRefs
    End Function

    ''' <summary>
    ''' Works the same way as ResolveSuboptionTermReferences, except that terms are resolved against
    ''' a keyed list of compound options rather than technology suboptions.
    ''' </summary>
    Protected Overridable Function ResolveCompoundOptionTermReferences(Of TermT As CompoundOption)(termList As IReadOnlyKeyedCollection(Of Guid, TermT), Optional resolveFunc As Converter(Of Guid, Guid) = Nothing) As Integer
        If resolveFunc Is Nothing Then
            resolveFunc = AddressOf NullConverter
        End If
        Dim numResolvedRefs As Integer = 0


        For Each term As CompoundOptionTerm In myTerms
            numResolvedRefs = numResolvedRefs + term.ResolveTermReferences(termList, resolveFunc)
        Next

        Return numResolvedRefs
    End Function

#End Region

End Class
