' Represents one term of a suboption dependency: a keyed list of references to existing
' TechnologySuboption objects, owned by a SuboptionDependency. Validation methods check the list
' against selection state and write entries to a Log from message prototypes that the shared
' constructor defines. Serialization writes only suboption IDs. Deserialize and the copy
' constructors leave the list empty and park the IDs in _toResolve. ResolveSuboptionReferences
' must then fill the list from a lookup collection, and VerifyAllTermsResolved reports whatever
' could not be found. Equality comes in three forms: by suboption keys, by mapped IDs, and
' ignoring GUIDs.
Imports Common.Logging
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Serialization
Imports Common.Exceptions
Imports Common.Databinding
Imports Common.Events
Imports Common.Util
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' The base type from which all dependency terms are derived.
''' Multiple terms are combined together to make a dependency,
''' and a dependency will either be non-existent (no terms), active
''' (terms exist and the prerequisites are met), or inactive (at least 1
''' term but the prerequisites are not met).
''' Dependencies and terms are supposed to be immutable, therefore
''' they are effectively completely set up onces terms are applied.
''' </summary>
''' <remarks>Dependencies and terms should not be edited once calculations are applied or more
''' detrimental memory usage and CPU loads just for handling updates will result</remarks>
<TypeNameAttribute("suboption dependency term")>
Public Class SuboptionDependencyTerm
    Inherits Common.Entities.Entity

    ''' <summary>
    ''' Each list operation (adding, removing, moving) has four notifications: one while it is
    ''' happening, one after the change, one on completion and one on cancellation.
    ''' </summary>
    Public Event AddingSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifyingListEventArgs(Of TechnologySuboption))
    Public Event AfterAddingSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifyingListEventArgs(Of TechnologySuboption))
    Public Event AddedSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifiedListWithUndoEventArgs(Of TechnologySuboption))
    Public Event AddSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifyListCanceledEventArgs(Of TechnologySuboption))
    Public Event RemovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifyingListEventArgs(Of TechnologySuboption))
    Public Event AfterRemovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifyingListEventArgs(Of TechnologySuboption))
    Public Event RemovedSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifiedListWithUndoEventArgs(Of TechnologySuboption))
    Public Event RemoveSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, ModifyListCanceledEventArgs(Of TechnologySuboption))
    Public Event MovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, MovingListItemEventArgs(Of TechnologySuboption))
    Public Event AfterMovingSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, MovingListItemEventArgs(Of TechnologySuboption))
    Public Event MovedSuboption As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, MovedListItemWithUndoEventArgs(Of TechnologySuboption))
    Public Event MoveSuboptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SuboptionDependencyTerm, MoveListItemCanceledEventArgs(Of TechnologySuboption))

    ''' <summary>
    ''' Holds the log entry prototypes keyed by ERRS values; the shared constructor fills it before
    ''' any instance can log.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(SuboptionDependencyTerm), False)

    ''' <summary>
    ''' Each member keys exactly one prototype registered in Shared Sub New; a new member needs a
    ''' matching prototype there.
    ''' </summary>
    Private Enum ERRS
        NO_SO_TERMS
        UNRESOLVED_TERMS
        UNUSABLE_SO_TERMS
    End Enum

    ''' <summary>
    ''' Placeholders {0} to {2} in each format line up with the three argument descriptions that
    ''' follow it, and with the three strings the logging calls below pass.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_SO_TERMS) = MakePrototype(LogCategories.Error,
            "{0} of {1} of {2} has no selected suboption terms.",
            "The terms of a dependency must specify the suboption terms that are it's contents and at least 1 of them must be selected.",
            New String() {"The type and name of the suboption dependency term.",
                          "The type and name of the suboption dependency to which the term belongs.",
                          "The type and name of the owner of the suboption dependency to which the term belongs."})
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_TERMS) = MakePrototype(LogCategories.Error,
            "{0} of {1} was unable to resolve suboptions with the following UIDs:" & Environment.NewLine & "{2}",
            "When storing a suboption dependency term, identifiers for the suboptions referenced are stored so that they can be located when loading.  This typically occurs during serialization and deserialization but can occur at other times in the program as well.  When one or more of the stored identifiers cannot be resolved to actual suboptions this error occurs.",
            New String() {"The type and name of the suboption dependency term.",
                          "The type and name of the suboption dependency to which the term belongs.",
                          "A list of the identifiers that could not be resolved."})
        ' Unlike the other two prototypes this is a warning, so unusable elements are reported
        ' less severely than missing or unresolved ones.
        LOGENTMGR.Prototype(ERRS.UNUSABLE_SO_TERMS) = MakePrototype(LogCategories.Warning,
            "{0} of {1} has the following suboption element(s) that are unselected or belong to unselected options:{2}",
            "All elements of a suboption dependency term must specify selected suboptions of currently selected options.  Either delete the elements, the entire term, the entire dependency, or change the selection status of the offending options and suboptions to correct this problem.",
            New String() {"The type and name of the suboption dependency term.",
                          "The type and name of the suboption dependency to which the term belongs.",
                          "A list of the suboption elements that belong to unselected options."})
        LOGENTMGR.AssertEntityType(GetType(SuboptionDependencyTerm))
    End Sub

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Base prototypes are added before this class's, so a caller's list holds both.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Shared members cannot be overridden, so Shadows is used and the base registration is called
    ''' explicitly before this class's own entries.
    ''' </summary>
    Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Exposes the list only through the keyed interface, with suboptions keyed by Guid.
    ''' </summary>
    Public ReadOnly Property Suboptions() As IKeyedCollectionWithUndo(Of Guid, TechnologySuboption)
        Get
            Return mySuboptions
        End Get
    End Property

    ''' <summary>
    ''' Starts with capacity 8 and is declared WithEvents so its list events can be handled here;
    ''' constructors create it and then tie it through TieAllCollections.
    ''' </summary>
    Private WithEvents mySuboptions As UIDObservableKeyedBindingListWithUndo(Of TechnologySuboption)

    ''' <summary>
    ''' The dependency this term belongs to; its names and its Owner's names are used in every log
    ''' message, so the checks below need it set.
    ''' </summary>
    Protected WithEvents mySuboptDep As SuboptionDependency

    Public ReadOnly Property SuboptionDependency() As SuboptionDependency
        Get
            Return mySuboptDep
        End Get
    End Property

    ''' <summary>
    ''' Passes as soon as one referenced suboption is selected; an empty list or a list with no
    ''' selected entries adds NO_SO_TERMS. For example, three referenced suboptions that are all
    ''' unselected produce one entry. The log passed through ValidateLog is returned so calls can be
    ''' chained on it.
    ''' </summary>
    Public Overridable Function CheckHasSuboptions(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim nonZeroSuboptions As Boolean = False
        For Each subopt In mySuboptions
            If subopt.IsSelected Then
                nonZeroSuboptions = True
                Exit For
            End If
        Next

        If Not nonZeroSuboptions Then LOGENTMGR.AddEntryIf(ERRS.NO_SO_TERMS, errLog, Me, TMODriver.LogEntryRegistry,
                                                           FirstCharUpper(GetTypeAndIDString),
                                                           mySuboptDep.GetTypeAndIDString,
                                                           mySuboptDep.Owner.GetTypeAndIDString)

        Return errLog
    End Function

    ''' <summary>
    ''' An empty result from CreateUnselectedElementErrorList means nothing is unusable, including
    ''' the case of an empty list (that case is left to CheckHasSuboptions), so nothing is logged.
    ''' </summary>
    Public Overridable Function CheckAllSuboptsUsable(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim unusableSuboptions As String = CreateUnselectedElementErrorList()
        If String.IsNullOrEmpty(unusableSuboptions) Then Return errLog

        LOGENTMGR.AddEntryIf(ERRS.UNUSABLE_SO_TERMS, errLog, Me, TMODriver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString),
                             mySuboptDep.GetTypeAndIDString,
                             unusableSuboptions)

        Return errLog
    End Function

    ''' <summary>
    ''' When the owning dependency is not selected, the base checks and both suboption checks are
    ''' skipped entirely. Otherwise all three write into the same log, in order.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Not mySuboptDep.IsSelected Then Return errLog

        MyBase.VerifyUsability(errLog)

        CheckHasSuboptions(errLog)
        CheckAllSuboptsUsable(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' The clone keeps the source's dependency. Its suboption list stays empty until
    ''' ResolveSuboptionReferences is called on it.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity

        Dim cln As New SuboptionDependencyTerm(Me, copyUID)

        Return cln
    End Function

    ''' <summary>
    ''' Same as Clone, but the copy is attached to the given dependency instead of the source's.
    ''' </summary>
    Public Overloads Overridable Function Clone(forSuboptDep As SuboptionDependency, Optional copyUID As Boolean = False) As IEntity

        Dim cln As New SuboptionDependencyTerm(Me, forSuboptDep, copyUID)

        Return cln
    End Function

    ''' <summary>
    ''' The dependency link is cleared before the base detach runs.
    ''' </summary>
    Public Overrides Sub Detach()
        mySuboptDep = Nothing
        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' Non-terms and Nothing fail the TryCast and give False; real terms are compared with the =
    ''' operator, that is, by base entity equality and suboption keys.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        'check for self-reference
        If obj Is Me Then Return True

        'typecheck, casts, and check for nothing
        Dim other As SuboptionDependencyTerm = TryCast(obj, SuboptionDependencyTerm)

        Return other IsNot Nothing AndAlso Me = other

    End Function

    ''' <summary>
    ''' Comparing the counts first is a cheap early exit before the base comparison and the
    ''' element-by-element ID comparison through idMap.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

        If other Is Me Then Return True

        Dim soOther As SuboptionDependencyTerm = TryCast(other, SuboptionDependencyTerm)
        If soOther Is Nothing Then Return False

        If mySuboptions.Count <> soOther.mySuboptions.Count Then Return False

        Return MyBase.Equals(other, idMap) AndAlso
            IDListEquality(Of TechnologySuboption, TechnologySuboption)(mySuboptions, soOther.mySuboptions, idMap)

    End Function

    ''' <summary>
    ''' Ignores GUIDs on both the term and its suboptions; elements are compared with the
    ''' NonGUIDComparer.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

        If other Is Me Then Return True

        Dim soOther As SuboptionDependencyTerm = TryCast(other, SuboptionDependencyTerm)
        If soOther Is Nothing Then Return False

        If mySuboptions.Count <> soOther.mySuboptions.Count Then Return False

        Return MyBase.NonGUIDEquals(other) AndAlso
            ItemListEquality(Of TechnologySuboption, TechnologySuboption)(mySuboptions, soOther.mySuboptions, IUniquelyIdentified.NonGUIDComparer(Of TechnologySuboption).INSTANCE)

    End Function

    ''' <summary>
    ''' Two terms are equal when the base entities match and both lists hold the same suboption
    ''' keys; the suboptions' contents are not compared. For example, two terms that both reference
    ''' suboptions A and B are equal even if A differs elsewhere.
    ''' </summary>
    Public Shared Operator =(o1 As SuboptionDependencyTerm, o2 As SuboptionDependencyTerm) As Boolean

        'handles check object reference equality, 
        'if both sides are nothing or both sides are the same object
        If o1 Is o2 Then Return True

        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False

        If o1.mySuboptions.Count <> o2.mySuboptions.Count Then Return False

        Return KeyOnlyEquality(Of Guid, TechnologySuboption, TechnologySuboption)(o1.mySuboptions, o2.mySuboptions, Function(id) GuidExtractor(id))
    End Operator

    ''' <summary>
    ''' Defined as the exact negation of =, so the two operators cannot disagree.
    ''' </summary>
    Public Shared Operator <>(o1 As SuboptionDependencyTerm, o2 As SuboptionDependencyTerm) As Boolean
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' Only the referenced suboptions' IDs are written, under "SuboptionIDs"; the suboptions
    ''' themselves are not stored here. The entry is skipped when the list is empty.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        If Not IsNullOrEmpty(mySuboptions) Then into.AddObject("SuboptionIDs", ExtractUIDs(mySuboptions, True))

        Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    End Function

    ''' <summary>
    ''' ClearAllData runs first so nothing from earlier contents survives. The suboption list is
    ''' left empty; the stored IDs go into _toResolve for ResolveSuboptionReferences to use later.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        ClearAllData()

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _toResolve = ExtractIDList(from, "SuboptionIDs", GUID.ToString, Nothing, "")

        Return errLog
    End Function

    ''' <summary>
    ''' IDs still waiting to be turned into list entries. Deserialize and the copy constructor set
    ''' it; after resolution it holds only the IDs that were not found, or Nothing if every ID was
    ''' found.
    ''' </summary>
    Private _toResolve As System.Collections.Generic.ICollection(Of Guid)

    ''' <summary>
    ''' Each pending ID is passed through resolveFunc and then looked up in terms. Hits are added to
    ''' the list; misses are kept in their original, unmapped form. For example, with pending IDs
    ''' {A, B, C} and terms holding the mapped A and C, two suboptions are added, _toResolve becomes
    ''' {B}, and the result is 1. A second call retries only B. The result is 0 when nothing is
    ''' pending.
    ''' </summary>
    Public Function ResolveSuboptionReferences(Of SuboptT As TechnologySuboption)(terms As Common.Collections.IReadOnlyKeyedCollection(Of Guid, SuboptT),
                                                                                  Optional resolveFunc As Converter(Of Guid, Guid) = Nothing) As Integer
        If _toResolve Is Nothing Then Return 0

        Dim unresolved As Common.Collections.LinkedList(Of Guid) = Nothing

        ' NullConverter is put in place of a missing converter, so resolveFunc is never invoked as
        ' Nothing.
        If resolveFunc Is Nothing Then resolveFunc = AddressOf NullConverter(Of Guid, Guid)

        For Each raw In _toResolve
            Dim mapped = resolveFunc(raw)

            Dim term As SuboptT = Nothing
            If terms.TryGetItem(mapped, term) Then
                ' The list's events are suspended around each add, so loading references does not
                ' go through the normal add notifications.
                mySuboptions.SuspendEvents()
                mySuboptions.Add(term)
                mySuboptions.ResumeEvents()
            Else
                If unresolved Is Nothing Then unresolved = New Common.Collections.LinkedList(Of Guid)
                ' The raw ID is kept instead of the mapped one, so a later retry maps it again and
                ' error messages show the stored identifier.
                unresolved.AddLast(raw)
            End If

        Next

        _toResolve = unresolved

        Return If(_toResolve Is Nothing, 0, _toResolve.Count)
    End Function

    ''' <summary>
    ''' This only makes sense after ResolveSuboptionReferences; before that, every ID read by
    ''' Deserialize is still pending and would be reported.
    ''' </summary>
    Public Function VerifyAllTermsResolved(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim unresolved As String = CreateUnresolvedTermErrorList()

        If String.IsNullOrEmpty(unresolved) Then Return errLog

        LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TERMS, errLog, Me, TMODriver.LogEntryRegistry,
                             FirstCharUpper(GetTypeAndIDString),
                             mySuboptDep.GetTypeAndIDString,
                             unresolved)

        Return errLog
    End Function

    ''' <summary>
    ''' Writes one tab-indented line per pending ID. The prototype already puts a newline before
    ''' {2}, so the list starts on its own line. The 128 characters per entry only sizes the buffer.
    ''' </summary>
    Protected Function CreateUnresolvedTermErrorList() As String
        If _toResolve Is Nothing OrElse _toResolve.Count = 0 Then Return String.Empty

        Dim sb As New System.Text.StringBuilder(_toResolve.Count * 128)
        For Each id In _toResolve
            sb.Append(vbTab).AppendLine(id.ToString)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' An element is flagged if it is unselected, if its Option is unselected, or if its Option is
    ''' a ModelTechnologyOption whose Model is unselected. Each flagged element begins with a
    ''' newline, because the UNUSABLE_SO_TERMS format ends in ":{2}" with no line break.
    ''' </summary>
    Protected Function CreateUnselectedElementErrorList() As String
        If mySuboptions Is Nothing OrElse mySuboptions.Count = 0 Then Return String.Empty

        Dim sb As New System.Text.StringBuilder(mySuboptions.Count * 128)
        For Each elem In mySuboptions
            Dim selected As Boolean = True
            If TypeOf elem.Option Is ModelTechnologyOption Then
                selected = CType(elem.Option, ModelTechnologyOption).Model.IsSelected
            End If
            If Not selected OrElse Not elem.IsSelected OrElse Not elem.Option.IsSelected Then sb.AppendLine().Append(vbTab).Append("-"c).Append(elem.GetTypeAndIDString(True))
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' This is given to the collection tie as the item factory; it always throws, so the list can
    ''' only reference suboptions that already exist.
    ''' </summary>
    Private Function OnCreateSuboptions() As TechnologySuboption
        Throw New ApplicationError("Suboptions cannot be created by dependency terms." & _
                                   "  Dependency terms can only reference those already in existence.")
    End Function

    ''' <summary>
    ''' Every constructor calls this right after creating mySuboptions, binding the list to this
    ''' entity under the names "Suboptions" and "Suboption".
    ''' </summary>
    Private Sub TieAllCollections()
        'no notification is generated to any owner collection actions here as you can only reference what already exists
        TieObservableCollectionOfEntityWithUndo(Me, mySuboptions, "Suboptions", "Suboption",
                             Function() OnCreateSuboptions())
    End Sub

    ''' <summary>
    ''' Uses an empty name.
    ''' </summary>
    Public Sub New(subOpt As SuboptionDependency)
        Me.New(subOpt, String.Empty)
    End Sub

    Public Sub New(subOpt As SuboptionDependency, name As String)
        MyBase.New(name, True, True)

        mySuboptions = New UIDObservableKeyedBindingListWithUndo(Of TechnologySuboption)(8, SortType.Default)
        TieAllCollections()

        mySuboptDep = subOpt
    End Sub

    ''' <summary>
    ''' The source's suboptions are not copied into the new list; only their IDs are taken into
    ''' _toResolve. The new term therefore has no suboptions until ResolveSuboptionReferences runs
    ''' against a collection of suboptions.
    ''' </summary>
    Public Sub New(copy As SuboptionDependencyTerm, forSubopt As SuboptionDependency, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        mySuboptions = New UIDObservableKeyedBindingListWithUndo(Of TechnologySuboption)(8, SortType.Default)
        TieAllCollections()

        mySuboptDep = forSubopt
        _toResolve = ExtractUIDs(copy.mySuboptions, True)
    End Sub

    ''' <summary>
    ''' Keeps the source's owning dependency.
    ''' </summary>
    Public Sub New(copy As SuboptionDependencyTerm, Optional copyUID As Boolean = False)
        Me.New(copy, copy.mySuboptDep, copyUID)
    End Sub
End Class
