Imports Common.Collections
Imports Common.Exceptions
Imports Common.Reflection
Imports Common.Util
Imports System.ComponentModel

''' <summary>
''' A log-entry registry encapsulates the list of known log entries for an entity.  An ASInstance must
''' have a LogEntryRegistry to insure that any instance file or log has access to the permissible list
''' of log entries.
''' </summary>
''' <typeparam name="IIDT">This is the type of the <see cref="InstanceID">instance ID</see> (by convention, an
''' integer type.)</typeparam>
''' <typeparam name="TagT">The <i>tag(s)</i> are identifiers to each log entry.  In various register and retrieve
''' API's, the name of the log entry to be retrieved (or added) is expected, and internally the registry looks up
''' the associated value.  By default (even if a name is not specified when creating the <see cref="LogEntryPrototype" />
''' object) the prototype has an associated unique tag (or the combination of the <see cref="Entity" /> type
''' name, the instance ID, and its <i>tag name</i>.)  This being the default tag mechanism, the tag name defaults to
''' the string representation of the ordinal index into the prototype list for that <see cref="Entity" /> type.  And
''' of course, if a name is explicitly given (as is frequently the case), the tag value reflects that name.  Note that
''' IIDT must (of course) provide for a unique tag value (of the given tag type.)
''' </typeparam>
''' <remarks>The registry maintains several maps:  it maps an Entity type and instance id to the associated
''' log entry tag value, and it maps a tag value to the associated <see cref="LogEntryPrototype" /> instance.  Since
''' the tag values are required to be unique, and there are too few instance ids to guarantee that these values map
''' uniquely to log entry prototype instances, there are also maps from the instance id values and defined tag values
''' to their entity types, so that the full key for a LogEntryPrototype has a (type, instance, tag) tuple, which is
''' guaranteed to be unique.  It is typically more common for two different entity types to use the same instance id
''' space than for the same entity instance ID to be used for two different entity types, so 'by convention', most
''' instance ID values are defined and thus unique for the range of entities that share a common thread of sequential
''' IDs.<br /><br />
'''
''' A LogEntryRegistry also maintains mappings from entity instances or tags to suspend logging.  This constitutes
''' a 'taboo' mechanism that allows more fine grained control of logging based on individual instances or entity types
''' (or both.)  The registry provides basic substrate support for managing a list of taboo tags, as well as taboo
''' objects and taboo types.  <br /><br />
'''
''' Taboos are useful for shaping the content of a log and are best consulted when an entity is in the process of
''' generating . Each <see cref="Entity" /> has  a registry that the enclosing <see cref="AppSolution" /> has assigned
''' to it (usually optionally via settings) that defines the taboos for the entity.  When the entity acts as the
''' issuer of log entries for another instance <b>F</b>, it has the opportunity to consult its taboo list; if the tag
''' is not present, there is a small amount of overhead in determining which log the entry is intended for (enter or
''' one of the two files of <b>F</b>).  The taboo list is thus a bit of a pre-filter for efficiency.  The log file also
''' establishes a filter on which types of log entries are subsequently written to which file.  The log processor or
''' user is then responsible for subsequently filtering the contents of a log file for processing or display.  At each
''' step of the logging process, the LogEntryRegistry is involved in determining which entries are to be rejected or
''' accepted based on the taboos of the <i>AppSolution</i>, the <i>Entity</i>, or the file (via its <see cref="Log" />.)
''' This process can be summaraized as follows:<br /><br />
'''
''' 1. Each Entity is associated with an <see cref="AppSolution" /> that shares a common <see name="LogEntryRegistry" />
'''    with the ASI itself and every other Entity that executes a run in the context of the same <i>AppSolution</i>.
'''    Since the same LogEntryRegistry is shared by all parties, the AppSolution level taboo list governs which
'''    log entries the registry will generate to be added to either file (<see cref="Log.Entr" /> or <see cref="Log.Elec" />.)
'''    This is the first filter step and is conducted by the <see cref="LogEntryRegistry(Of IIDT, TagT).AddEntry" /> API,
'''    which returns a flag indicating if the entry was accepted or rejected (i.e. a flag indicating if the entry
'''    is taboo.)<br /><br />
'''
''' 2. The <see cref="Log" /> is otherwise rather independent of which Entities or AppSolutions cause entries to be logged
'''    therein.  The log object has taboo APIs that are introduced down in the stem of the logging taxonomy since the
'''    log is meant to represent a cohesive set of log information relevant to a given entity.  So in principle, there are
'''    restrictions on the content of a log that are imposed independent of the issuer of any entry. (such as <b>F</b> does
'''    may not wish to logs entries in its Electronic Log, but it may want to be selective about which entries are logged
'''    in its Entry Log (and more taboo entries during testing for example than in production).
'''    <br /><br />
'''
''' 3. When an ASI(or any other entity?) consults the content of a given log (typically for the purposse of analysis)
'''    then the content of the log is further restricted by the presentational taboos of the invoking entity or process.<br /><br />
'''
''' Maintenance of taboo lists (for all three granularities) is a powerful debug and testing mechanism that is inherently
''' integrated into the logging runtime architecture.  Thus entries that are written to the Application Summary Log can
''' be maintained to an appropriately minimal level in a production environment for example, but voluminous debug entries
''' can be written in the Electronic Log and their content masked out easily when enabling the appropriate taboos to focus
''' on a particular run, or entity or file or type.  And taboo time-complexity is very low since the content of a log is
''' directly dependent on the issuer (so only on hash-table access to the LogEntryRegistry.Enter,Exit methods is involved).<br /><br />
'''
''' It should be noted that a <see cref="LogEntryPrototype" /> instance is not generated and added to the <see cref="Log" />
''' of an instance (entity A) until the registry detects that the issuer of the particular entry is an entity of type that
''' is of the given kind <b>F</b>.  And that entry only exists in the log for the other entity instance.  In this way, each
''' LogEntryPrototype is either directly contained (and usually is) in the log of the instance or entity it belongs to, or
''' none of the logs into which it may be written is <see cref="LogEntry.ENTER" />.
''' </remarks>
Public Class LogEntryRegistry(Of IIDT, TagT)

    ''' <summary>
    ''' For a global tag taboo, both the object and the type in the args are Nothing. A
    ''' reference taboo carries the object, and a type taboo carries the type. Both events fire
    ''' only when a taboo set actually changes.
    ''' </summary>
    Public Event AddedTaboo(who As LogEntryRegistry(Of IIDT, TagT), args As TabooEventArgs(Of TagT))
    Public Event RemovedTaboo(who As LogEntryRegistry(Of IIDT, TagT), args As TabooEventArgs(Of TagT))

    ''' <summary>
    ''' Absorb the other into this one.  After completion, any tags in the other not present in this
    ''' are added to this.  If <i>includeTaboos</i> is true, then the taboos of this one are augmented
    ''' with those of other (but prototypes are unchanged.)
    ''' <para />
    ''' This is typically used when starting running in a given <see cref="AppSolution" /> and the user
    ''' provides an application definition file to define instance definitions and static log entry
    ''' definitions -- these are loaded into this registry, but if for some reason the AppRunner
    ''' implemenation needs to start running before the application definition file has been loaded,
    ''' it can add its own prototypes here and then absorb the other file once it is loaded.
    ''' <para />
    ''' Similar logic/motivation covers situations where subsystem registries are created and absorbed
    ''' into central registries.
    ''' </summary>
    ''' <param name="other">What to absorb.</param>
    ''' <param name="includeTaboos">If true, the taboos of the other are added to the taboos of the 
    ''' current registry instance (via the <see cref="AddTabooTag" />, <see cref="AddTabooReference" />,
    ''' and <see cref="AddTabooType" /> APIs.
    ''' <para />
    ''' </param>
    Public Sub Absorb(other As LogEntryRegistry(Of IIDT, TagT), Optional includeTaboos As Boolean = False)

        ' Only tags new to this registry are taken, registered through RegisterEntry under the
        ' same type and iid. The prototype object from other is passed on by reference, so
        ' both registries then hold the same instance.
        For Each kvp In other._iidMap
            For Each it In kvp.Value
                ' A tag already here is skipped even if other has it under another type or
                ' iid. An iid already used here for that type with a different tag throws from
                ' RegisterEntry and stops the absorb part-way; entries already taken stay.
                If Not _entryMap.ContainsKey(it.Value) Then
                    RegisterEntry(kvp.Key, it.Key, other(it.Value))
                End If
            Next
        Next

        ' Taboos go through the Add APIs, so AddedTaboo fires once for each taboo new to this
        ' registry and duplicates are skipped.
        If includeTaboos Then

            For Each t in other._tabooTags
                AddTabooTag(t)
            Next

            For Each kvp in other._tabooRefs
                For Each t in kvp.Value
                    AddTabooReference(kvp.Key, t)
                Next
            Next

            For Each kvp in other._tabooTypes
                For Each t in kvp.Value
                    AddTabooType(kvp.Key, t)
                Next
            Next

        End If

    End Sub

    ''' <summary>
    ''' This registers a log entry for a specific entity type instance using a given instance id for
    ''' the given iid type.
    ''' </summary>
    ''' <param name="forEntTpe">The associated entity type.</param>
    ''' <param name="iid">The instance id of the entity type for which the association applies.</param>
    ''' <param name="tag">The tag yielding a unique value for the given log entry.</param>
    ''' <param name="forCat">The log entry category.</param>
    ''' <param name="tmplTxt">The template text to be used when formatting the log entry.</param>
    ''' <param name="description">The optional description of the log entry.</param>
    ''' <returns>The prototype object that was creating and registered.</returns>
    Public Overridable Function RegisterEntry(forEntTpe As Type, iid As IIDT, tag As TagT,
                                              forCat As LogCategories, tmplTxt As String,
                                              Optional description As String = "") As LogEntryPrototype

        Dim lep As New LogEntryPrototype(tag, forCat, tmplTxt, description)
        RegisterEntry(forEntTpe, iid, lep)
        Return lep

    End Function

    Public Overridable Function RegisterEntry(forEntTpe As Type, iid As IIDT, forCat As LogCategories,
                                              tmplTxt As String,
                                              Optional description As String = "") As LogEntryPrototype

        ' Requires a subclass that overrides GenerateNextTag; the base implementation throws
        ' ApplicationError.
        Return RegisterEntry(forEntTpe, iid, GenerateNextTag(forCat), forCat, tmplTxt, description)

    End Function

    Public Overridable Function RegisterEntry(forEntTpe As Type, iid As IIDT,
                                              lep As LogEntryPrototype) As TagT

        Dim ret As TagT = Nothing
        ' A missing tag, or one that IsA does not accept as TagT, is replaced by a generated
        ' one. That needs a GenerateNextTag override, and ResetTag changes the caller's
        ' prototype even if registration then fails.
        If lep.Tag Is Nothing OrElse Not Reflection.UtilFuncs.IsA(Of Object)(lep.Tag, GetType(TagT), False) Then
            lep.ResetTag(GenerateNextTag(lep.Category))
        End If
        ret = CType(lep.Tag, TagT)

        ' Tags are unique across the whole registry, not per type, so two types cannot share a
        ' tag. This is also why FindIssuerType can stop at its first match.
        If _entryMap.ContainsKey(ret) Then Throw New ApplicationError(
              "Attempt to register duplicate log entry tag " & ret.ToString & ".")

        ' The iid map is filled before _entryMap. A second registration of the same iid for
        ' the same type therefore makes Dictionary.Add throw before _entryMap or the tag list
        ' change. This keeps every tag held per type or per iid a key of _entryMap.
        GetEntityIDMap(forEntTpe, True).Add(iid, ret)
        _entryMap.Add(ret, lep)

        GetTagList(forEntTpe, True).Add(ret)

        Return ret

    End Function

    Default Public ReadOnly Property Prototype(forTag As TagT) As LogEntryPrototype
        Get
            ' The guard is needed because Dictionary.TryGetValue throws ArgumentNullException
            ' on a Nothing key. An unregistered tag also gives Nothing.
            If forTag Is Nothing Then
                Return Nothing
            End If
            Dim ret As LogEntryPrototype = Nothing
            _entryMap.TryGetValue(forTag, ret)
            Return ret
        End Get
    End Property

    Default Public ReadOnly Property Prototype(forEntTpe As Type, iid As IIDT) As LogEntryPrototype
        Get
            ' When the type or iid is unknown, Nothing is returned, even for a value-type TagT
            ' whose default, e.g. 0 for Integer, is itself a registered tag.
            Dim tagMap As Dictionary(Of IIDT, TagT) = GetEntityIDMap(forEntTpe)
            Dim tag As TagT = Nothing
            If tagMap Is Nothing OrElse Not tagMap.TryGetValue(iid, tag) Then Return Nothing
            Return Prototype(tag)
        End Get
    End Property

    Public Function GetTag(forEntityTpe As Type, iid As IIDT) As TagT

        ' Lookup is by exact type, so a type with entries registered only on its base class
        ' gives Nothing.
        Dim tagMap As Dictionary(Of IIDT, TagT) = GetEntityIDMap(forEntityTpe)
        If tagMap Is Nothing Then Return Nothing
        Dim ret As TagT = Nothing
        If Not tagMap.TryGetValue(iid, ret) Then Return Nothing
        Return ret

    End Function

    Public ReadOnly Property Prototypes() As IReadOnlyDictionary(Of TagT, LogEntryPrototype)
        Get
            ' This returns the live map, not a copy, so later registrations show through it.
            Return _entryMap
        End Get
    End Property

    Public ReadOnly Property Tags(forEntityTpe As Type) As IReadOnlyList(Of TagT)
        Get
            ' This returns the live per-type list in registration order, or Nothing for a type
            ' with no entries.
            Dim ret As List(Of TagT) = Nothing
            _entityMap.TryGetValue(forEntityTpe, ret)
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Dumps the content of the registry in human readable form.
    ''' </summary>
    Public Overridable Function Dump() As String

        Dim sw As New IO.StringWriter()
        Dump(sw)
        Return sw.ToString()

    End Function

    Public Overridable Sub Dump(into As IO.TextWriter)

        For Each kvp As KeyValuePair(Of Type, List(Of TagT)) In _entityMap
            WriteEntry(kvp.Key, kvp.Value, into)
            into.WriteLine()
        Next

    End Sub

    ''' <summary>
    ''' Prints a header "Log entries of &lt;type name&gt;:" and then one line per tag as
    ''' "&lt;tag&gt;: &lt;category&gt;: &lt;description&gt;". Without a description the line
    ''' ends with a colon after the category. Every tag in tagList must be registered here,
    ''' since its prototype is read directly.
    ''' </summary>
    Public Overridable Sub WriteEntry(entTpe As Type, tagList As IReadOnlyList(Of TagT), into As IO.TextWriter)

        into.Write("Log entries of ")
        into.Write(entTpe.Name)
        into.WriteLine(":"c)
        For Each t As TagT In tagList
            Dim lep As LogEntryPrototype = Prototype(t)
            If t IsNot Nothing Then
                into.Write(t.ToString())
                into.Write(": ")
            End If
            into.Write(lep.Category.ToString())
            If String.IsNullOrEmpty(lep.Description) Then
                into.WriteLine(":"c)
            Else
                into.Write(": ")
                into.WriteLine(lep.Description)
            End If
        Next

    End Sub

#Region "Taboo APIs"
    ' Taboos are to logs what breakpoints are to coding.  They allow for tracking which entries are actually
    ' added to an entity's entry log, execution log, or an instance's log class, based on filtering configured
    ' by the organization.  Taboos are prohibitions against the actual inclusion of log entries by an entity
    ' or an instance.  This is usfull to exclude certain log entries if desired.  All APIs dealing with taboos 
    ' for an instance probably ought to throw an exception if the instance and its logs have been sealed, since 
    ' taboos are lists of log entries that the entity should skip over because they are not desired.
    ''' <summary>
    ''' Add the indicated log entry to the taboo list or mapping.
    ''' </summary>
    ''' <param name="tag">The tag value to be added to the taboo tag list.</param>
    Public Overridable Sub AddTabooTag(tag As TagT)
        If Not _tabooTags.Contains(tag) Then
            _tabooTags.Add(tag)
            RaiseEvent AddedTaboo(Me, New TabooEventArgs(Of TagT)(tag, Nothing, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Remove the indicated log entry from the taboo list or mapping.
    ''' </summary>
    ''' <param name="tag">The tag value to be removed from the taboo tag list.</param>
    Public Overridable Sub RemoveTabooTag(tag As TagT)
        If _tabooTags.Remove(tag) Then RaiseEvent RemovedTaboo(Me, New TabooEventArgs(Of TagT)(tag, Nothing, Nothing))
    End Sub

    ''' <summary>
    ''' Add the indicated log entry to the taboo reference mapping.
    ''' </summary>
    ''' <param name="forEnt">The object for which logging should subsequently cease.</param>
    ''' <param name="tag">The tag to be added to the taboo list of the given object.</param>
    ''' <remarks>This object could be an entity or another object.  Reference equality rather than value
    ''' equality is used when comparing objects for taboos.</remarks>
    Public Overridable Sub AddTabooReference(forEnt As Object, tag As TagT)
        Dim tagSet As HashSet(Of TagT) = Nothing
        ' forEnt must not be Nothing, because the dictionary lookup throws
        ' ArgumentNullException on a null key.
        If Not _tabooRefs.TryGetValue(forEnt, tagSet) Then
            tagSet = New HashSet(Of TagT)(5)
            _tabooRefs.Add(forEnt, tagSet)
        End If
        If Not tagSet.Contains(tag) Then
            tagSet.Add(tag)
            RaiseEvent AddedTaboo(Me, New TabooEventArgs(Of TagT)(tag, forEnt, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Remove the indicated log entry from the taboo reference mapping.
    ''' </summary>
    ''' <param name="forEnt">The object to for which logging can now be resumed.</param>
    ''' <param name="tag">The tag to be removed from the taboo list of the given object.</param>
    Public Overridable Sub RemoveTabooReference(forEnt As Object, tag As TagT)
        Dim tagSet As HashSet(Of TagT) = Nothing
        If _tabooRefs.TryGetValue(forEnt, tagSet) AndAlso tagSet.Remove(tag) Then
            ' Empty sets are dropped, so every key left in _tabooRefs has at least one taboo.
            ' ClearTabooTagsForObjects relies on this to terminate.
            If tagSet.Count = 0 Then _tabooRefs.Remove(forEnt)
            RaiseEvent RemovedTaboo(Me, New TabooEventArgs(Of TagT)(tag, forEnt, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Add the indicated log entry tag to the taboo type mapping, where forTpe is the type of
    ''' the entity whose log entries are to cease (or the issuing party of a taboo log entry);
    ''' this filters out log entries from ASI's issued by an entity, or associated the entry
    ''' with an entity's log when the issuer is the AppSolution instance.
    ''' </summary>
    ''' <param name="forTpe">The entity type that determines which entities will be automatically prevented
    ''' from adding the indicated tag to any of its logs.</param>
    ''' <param name="tag">The tag that should be added to the list of always taboo tags for the indicated entity type.</param>
    Public Overridable Sub AddTabooType(forTpe As Type, tag As TagT)
        Dim tagSet As HashSet(Of TagT) = Nothing
        ' forTpe must not be Nothing, because the dictionary lookup throws on a null key.
        If Not _tabooTypes.TryGetValue(forTpe, tagSet) Then
            tagSet = New HashSet(Of TagT)(5)
            _tabooTypes.Add(forTpe, tagSet)
        End If
        If Not tagSet.Contains(tag) Then
            tagSet.Add(tag)
            RaiseEvent AddedTaboo(Me, New TabooEventArgs(Of TagT)(tag, Nothing, forTpe))
        End If
    End Sub

    ''' <summary>
    ''' Remove the indicated log entry from the taboo tag list.
    ''' </summary>
    ''' <param name="forTpe">The entity type from which the indicated log entry should be
    ''' allowed to be submitted to a log.</param>
    ''' <param name="tag">The log entry to be removed from the taboo tag list</param>
    Public Overridable Sub RemoveTabooType(forTpe As Type, tag As TagT)
        Dim tagSet As HashSet(Of TagT) = Nothing
        If _tabooTypes.TryGetValue(forTpe, tagSet) AndAlso tagSet.Remove(tag) Then
            ' Empty sets are dropped, so every key left in _tabooTypes has at least one taboo.
            ' ClearTabooTagsForTypes relies on this to terminate.
            If tagSet.Count = 0 Then _tabooTypes.Remove(forTpe)
            RaiseEvent RemovedTaboo(Me, New TabooEventArgs(Of TagT)(tag, Nothing, forTpe))
        End If
    End Sub

    ''' <summary>
    ''' This determines whether the given log entry should be taboo.  If it is not taboo, then it adds the
    ''' given entry to this log whose source represents the indicated instance by matching
    ''' its entity type.  It also fetches the log entry title from the list of well-known log entries
    ''' defined for that entity type if it is not already named.
    ''' </summary>
    ''' <param name="ent">The log entry to be added.</param>
    ''' <param name="into">The log into which it should be added.</param>
    ''' <returns>True if the entry was added to the log as a result of this call, false if it was rejected
    ''' because it is taboo.</returns>
    Public Overridable Function AddEntry(ent As LogEntry, into As Log) As Boolean

        ' Only the registry-wide tag list is consulted here; taboos set per type or per object
        ' do not stop the entry.
        If IsTaboo(ent.Tag) Then Return False

        into.AddEntry(ent)
        Return True

    End Function

    Public Overridable Function IsTaboo(tag As TagT) As Boolean
        ' A Nothing tag is never taboo, even if Nothing was added to the set.
        Return If(tag Is Nothing, False, _tabooTags.Contains(tag))
    End Function

    Public Overridable Function IsTaboo(tag As Object) As Boolean
        ' A tag that is not a TagT, including Nothing, is never taboo.
        Return If(TypeOf tag Is TagT, IsTaboo(CType(tag, TagT)), False)
    End Function

    Public Overridable Function IsTaboo(entType As Type, iid As IIDT) As Boolean
        Return IsTaboo(GetTag(entType, iid))
    End Function

    Public Overridable Function IsTaboo(tag As TagT, forEnt As object) As Boolean

        ' Checks go from widest scope to narrowest: the global tag list, then type taboos for
        ' the runtime type of forEnt, then taboos on that very object. A Nothing forEnt is
        ' never taboo.
        If tag Is Nothing OrElse forEnt Is Nothing Then Return False
        If IsTaboo(tag, forEnt.GetType()) Then Return True
        Dim tagSet As HashSet(Of TagT) = Nothing
        If Not _tabooRefs.TryGetValue(forEnt, tagSet) Then Return False
        Return tagSet.Contains(tag)

    End Function

    Public Overridable Function IsTaboo(tag As TagT, leud As LogEntryUserData) As Boolean

        ' With a Nothing IssuerType, only the global tag list is checked before the object
        ' lookup.
        If IsTaboo(tag, leud.IssuerType) Then Return True
        Dim tagSet As HashSet(Of TagT) = Nothing
        ' leud and leud.Issuer must not be Nothing, since the dictionary lookup throws
        ' ArgumentNullException on a null key.
        If Not _tabooRefs.TryGetValue(leud.Issuer, tagSet) Then Return False
        Return tagSet.Contains(tag)

    End Function

    Public Overridable Function IsTaboo(tag As Object, forEnt As Object) As Boolean
        Return If(TypeOf tag Is TagT, IsTaboo(CType(tag, TagT), forEnt), False)
    End Function

    Public Overridable Function IsTaboo(entType As Type, iid As IIDT, forEnt As Object) As Boolean
        Return IsTaboo(GetTag(entType, iid), forEnt)
    End Function

    Public Overridable Function IsTaboo(tag As TagT, forTpe As Type) As Boolean

        If tag Is Nothing Then Return False
        If IsTaboo(tag) Then Return True
        If forTpe Is Nothing Then Return False

        ' This is a linear scan rather than a hash lookup, because a taboo set on a type also
        ' covers every forTpe that IsA that type. Cost grows with the number of taboo types.
        For Each kvp In _tabooTypes
            If Reflection.UtilFuncs.IsA(forTpe, kvp.Key, False) AndAlso kvp.Value.Contains(tag) Then Return True
        Next

        Return False

    End Function

    Public Overridable Function IsTaboo(tag As Object, forTpe As Type) As Boolean
        Return If(TypeOf tag Is TagT, IsTaboo(CType(tag, TagT), forTpe), False)
    End Function

    Public Overridable Function IsTaboo(entType As Type, iid As IIDT, forTpe As Type) As Boolean
        Return IsTaboo(GetTag(entType, iid), forTpe)
    End Function

    Public Function GetTagMap(forEntType As Type) As IReadOnlyDictionary(Of IIDT, TagT)
        Dim ret As Dictionary(Of IIDT, TagT) = Nothing
        ' This returns the live iid-to-tag map for the exact type, or Nothing for a type with
        ' no entries.
        _iidMap.TryGetValue(forEntType, ret)
        Return ret
    End Function


    Public ReadOnly Property TabooTags() As IReadOnlyCollection(Of TagT)
        Get
            Return _tabooTags
        End Get
    End Property

    Public ReadOnly Property TabooTagsForTypes() As IReadOnlyDictionary(Of Type, IReadOnlyCollection(Of TagT))
        Get
            Return New DictionaryBaseView(Of Type, HashSet(Of TagT), IReadOnlyCollection(Of TagT))(_tabooTypes)
        End Get
    End Property

    Public ReadOnly Property TabooTagsForObjects() As IReadOnlyDictionary(Of Object, IReadOnlyCollection(Of TagT))
        Get
            Return New DictionaryBaseView(Of Object, HashSet(Of TagT), IReadOnlyCollection(Of TagT))(_tabooRefs)
        End Get
    End Property

    Public Function FindIssuerType(ofTag As TagT) As Type
        If ofTag Is Nothing Then Return Nothing
        ' This is linear over every registered type and iid. Since a tag is registered at most
        ' once, the first match is the only one.
        For Each kvp As KeyValuePair(Of Type, Dictionary(Of IIDT, TagT)) In _iidMap
            For Each t As TagT In kvp.Value.Values
                ' t is never Nothing here, as every stored tag is also a key of _entryMap.
                If t.Equals(ofTag) Then Return kvp.Key
            Next
        Next
        Return Nothing
    End Function

    Public Function FindIssuerType(ofTag As Object) As Type
        Return If(TypeOf ofTag Is TagT, FindIssuerType(CType(ofTag, TagT)), Nothing)
    End Function


#Region "Taboo Clearing APIs"
    ' If there is a lot of turnover in taboos, then it might be the case that taboos or tags no longer in
    ' use (or wrongly imposed) could be cleared or removed from a LogEntryRegistry.  Of course, these APIs 
    ' permit removing taboos at any time, not just previously added ones, but since the RemoveXXX APIs lead
    ' to events, it might be helpful clean up processing to have an API dedicated to 'restoring the previous' 
    ' state of an entity so that none of its tags are taboo.

    ''' <summary>
    ''' Runs through each of the three taboo collections and individually clears the taboos.
    ''' </summary>
    Public Sub ClearAllTaboos()

        ' Each clear raises RemovedTaboo for every taboo removed, in this order: global tags,
        ' then type taboos, then object taboos.
        ClearTabooTags()
        ClearTabooTagsForTypes()
        ClearTabooTagsForObjects()

    End Sub

    ''' <summary>
    ''' This clears the taboo list of tags.
    ''' </summary>
    Public Sub ClearTabooTags()

        ' Taking First on each pass avoids changing the set during enumeration. Going through
        ' RemoveTabooTag raises RemovedTaboo once per tag.
        While _tabooTags.Count > 0
            RemoveTabooTag(_tabooTags.First)
        End While

    End Sub

    ''' <summary>
    ''' This clears the mapping of taboo entity types (both removing an entity type from the map
    ''' and removing the entire entry to the entity type's tag list.)
    ''' </summary>
    Public Sub ClearTabooTagsForTypes()

        Dim kvp As KeyValuePair(Of Type, HashSet(Of TagT))
        Dim p As Pair(Of Type, HashSet(Of TagT))
        ' This loop ends only because RemoveTabooType drops a type's key once its set is
        ' empty. The copy avoids changing the set being enumerated.
        While _tabooTypes.Count > 0
            kvp = _tabooTypes.First()
            p = New Pair(Of Type, HashSet(Of TagT))(kvp.Key, New HashSet(Of TagT)(kvp.Value))
            For Each t As TagT In p.Second
                RemoveTabooType(p.First, t)
            Next
        End While

    End Sub

    ''' <summary>
    ''' This clears the mapping of taboo references (removing taboo tags from the taboo tag list for each
    ''' species of entities and removing the species from the taboo map.)
    ''' </summary>
    Public Sub ClearTabooTagsForObjects()

        Dim kvp As KeyValuePair(Of Object, HashSet(Of TagT))
        Dim p As Pair(Of Object, HashSet(Of TagT))
        ' This loop ends only because RemoveTabooReference drops an object's key once its set
        ' is empty. The set is copied first because each removal changes the live set, and
        ' enumerating a HashSet while it changes throws InvalidOperationException.
        While _tabooRefs.Count > 0
            kvp = _tabooRefs.First()
            p = New Pair(Of Object, HashSet(Of TagT))(kvp.Key, New HashSet(Of TagT)(kvp.Value))
            For Each t As TagT In p.Second
                RemoveTabooReference(p.First, t)
            Next
        End While

    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Returns a sub-list of the given list which is limited to those log entries whose category
    ''' is less than or equal to the cutoff.
    ''' </summary>
    ''' <param name="from">The collection to be filtered.</param>
    ''' <param name="cutoffCat">The cutoff or pivot point of the ignorability filter.  Those members
    ''' of groups that do not categorized as less than or equal to this value are rejected.</param>
    Public Function GetIgnorableEntries(from As IReadOnlyCollection(Of LogEntry),
                        Optional cutoffCat As LogCategories = LogCategories.Warning) As IReadOnlyList(Of LogEntry)

        ' An entry is kept when its category is at or below the cutoff in the enum's numeric
        ' order. Input order is kept, and an empty input gives an empty list.
        Dim ret As New List(Of LogEntry)(from.Count)
        For Each le As LogEntry In from
            If le.Category <= cutoffCat Then ret.Add(le)
        Next

        Return ret

    End Function

    ''' <summary>
    ''' This returns the common issuer if (and only if) all of the entries are non-nothing instance of
    ''' LogEntryUserData with a non-nothing reference to the same Entity.
    ''' </summary>
    ''' <param name="from">The collection in question.</param>
    ''' <returns>The common entity if the items in from all share a common, non-nothing entity, Nothing if
    ''' even one of them lacks a non-nothing instance of LogEntryUserData as its UserData.</returns>
    Public Function GetCommonEntity(from As IEnumerable(Of LogEntry)) As Object

        ' An empty input returns Nothing, as does any entry lacking LogEntryUserData or an
        ' Issuer. Issuers are compared by reference, not with Equals.
        Dim rc As Object = Nothing
        For Each tle As LogEntry In from
            Dim uc As LogEntryUserData = TryCast(tle.UserData, LogEntryUserData)
            If uc Is Nothing Then Return Nothing
            Dim ent As Object = uc.Issuer
            If ent Is Nothing Then Return Nothing
            If rc Is Nothing Then rc = ent
            If ent IsNot rc Then Return Nothing
            rc = ent
        Next

        Return rc
    End Function

    ''' <summary>
    ''' This returns the common class of the given set of entries if they all have the same, non-nothing TYPE
    ''' values.
    ''' </summary>
    ''' <param name="from">The collection in question.</param>
    ''' <returns>A list of one or more types if the items in from all share a common, non-nothing TYPE, an empty
    ''' list otherwise.</returns>
    Public Function GetCommonTypes(from As IReadOnlyCollection(Of LogEntry)) As IReadOnlyList(Of Type)

        ' Any entry that fails a check returns this list still empty, so an empty result means
        ' no common type; an empty input gives the same. Each entry needs a tag registered
        ' here, LogEntryUserData as its UserData, and either an IssuerType or a non-Nothing
        ' Issuer whose runtime type is used.
        Dim ret As New List(Of Type)(5)
        If from.Count = 0 Then Return ret
        Dim leastCast As Type = Nothing
        Dim curCast As Type = Nothing
        For Each tlb As LogEntry In from
            Dim tag As Object = tlb.Tag
            If tag Is Nothing Then Return ret
            Dim [ctype] As Type = FindIssuerType(tag)
            If [ctype] Is Nothing Then Return ret
            Dim userdata As Object = tlb.UserData
            If userdata Is Nothing Then Return ret
            Dim cdata As LogEntryUserData = TryCast(userdata, LogEntryUserData)
            If cdata Is Nothing Then Return ret
            Dim userType As Type = cdata.IssuerType
            If userType Is Nothing Then
                If cdata.Issuer IsNot Nothing Then
                    userType = cdata.Issuer.GetType()
                Else
                    Return ret
                End If
            End If

            ' leastCast ends as the most derived of the registered issuer types and curCast as
            ' the least derived of the actual issuer types. Each must stay on one inheritance
            ' chain, or the method gives up.
            If leastCast Is Nothing Then leastCast = [ctype]
            If curCast Is Nothing Then curCast = userType
            ' The actual issuer type must pass IsA against the registered issuer type of the
            ' tag, so an entry issued by a type unrelated to where its tag is registered ends
            ' the search with an empty list.
            If Not Reflection.UtilFuncs.IsA(userType, [ctype], False) Then Return ret
            'So, ctype is userType or is a base class of it
            If Reflection.UtilFuncs.IsA([ctype], leastCast, False) Then
                leastCast = [ctype]
            ElseIf Not Reflection.UtilFuncs.IsA(leastCast, [ctype], False) Then
                Return ret
            End If
            If Reflection.UtilFuncs.IsA(curCast, userType, False) Then
                curCast = userType
            ElseIf Not Reflection.UtilFuncs.IsA(userType, curCast, False) Then
                Return ret
            End If
            ' The widest actual issuer must still pass IsA against the narrowest registered
            ' type, so the range walked below holds at least curCast.
            If Not Reflection.UtilFuncs.IsA(curCast, leastCast, False) Then Return ret
        Next

        ret.Add(curCast)

        ' Walks from curCast toward Object and stops at the first base that fails IsA against
        ' leastCast. Example: tags registered on A, issuers of types C and D where D inherits
        ' C, C inherits B and B inherits A. Then curCast is C, leastCast is A, and the result
        ' is C, B, A.
        Dim curBase As Type = curCast.BaseType
        While curBase IsNot Nothing
            If Not Reflection.UtilFuncs.IsA(curBase, leastCast, False) Then Exit While
            ret.Add(curBase)
            curBase = curBase.BaseType
        End While
        Return ret

    End Function

    ''' <summary>
    ''' This method generates the next unique log entry id (within the set of registered log entries
    ''' for a given class.
    ''' </summary>
    ''' <remarks>This method, if supported, typically generates a sequence of values.  So in succession several
    ''' calls will produce entry identifiers 100, 101, 102, .... In this case, the main tag name would be a default
    ''' one (unique within the category parameter rather than among all log entries.</remarks>
    Protected Overridable Function GenerateNextTag(forCategory As LogCategories) As TagT
        ' Every RegisterEntry path without a usable tag ends here, so the base class supports
        ' only prototypes carrying an explicit TagT tag.
        Throw New ApplicationError(
            "In order to use the automatic tag generation, you must subclass the LogEntryRegistry and provide " &
            "appropriate overrides of the GenerateNextTag method.")
    End Function


    Protected ReadOnly Property PrototypeDictionary() As IReadOnlyDictionary(Of TagT, LogEntryPrototype)
        Get
            Return _entryMap
        End Get
    End Property

    ''' <summary>
    ''' This is recoverable from the registry using the GetTag for the target entity in combination with
    ''' a call to Prototype(tag).
    ''' </summary>
    Private ReadOnly _entryMap As New Dictionary(Of TagT, LogEntryPrototype)

    ''' <summary>
    ''' Maps a type to its tags in registration order; Tags and Dump read it.
    ''' </summary>
    Private ReadOnly _entityMap As New Dictionary(Of Type, List(Of TagT))
    ''' <summary>
    ''' Maps a type to its instance ids and their tags; each iid appears at most once per type.
    ''' </summary>
    Private ReadOnly _iidMap As New Dictionary(Of Type, Dictionary(Of IIDT, TagT))

    ''' <summary>
    ''' Returns a map from instance ids to log entry tags.
    ''' </summary>
    ''' <param name="entType">The type of entity for which a mapping into tags is requested.</param>
    ''' <param name="create">Supply true for this parameter if a new type-specific mapping should be
    ''' supported.</param>
    ''' <returns>Null if no mapping has been previously created for that type and create is false, the
    ''' corresponding mapping dictionary if one has been previously created, or if create is true, then
    ''' a new, empty mapping dictionary which is registered for the given type.</returns>
    Private Function GetEntityIDMap(entType As Type, Optional create As Boolean = False) As Dictionary(Of IIDT, TagT)
        Dim ret As Dictionary(Of IIDT, TagT) = Nothing
        ' A map is created only on request, so lookups for unknown types return Nothing
        ' without leaving empty maps behind.
        If Not _iidMap.TryGetValue(entType, ret) AndAlso create Then
            ret = New Dictionary(Of IIDT, TagT)(5)
            _iidMap.Add(entType, ret)
        End If
        Return ret
    End Function

    Private Function GetTagList(entType As Type, Optional create As Boolean = False) As List(Of TagT)
        Dim ret As List(Of TagT) = Nothing
        If Not _entityMap.TryGetValue(entType, ret) AndAlso create Then
            ret = New List(Of TagT)(5)
            _entityMap.Add(entType, ret)
        End If
        Return ret
    End Function

    ' Taboos are to logs what breakpoints are to coding.  They allow for tracking which entries are actually
    ' added to an entity's entry log, execution log, or an instance's log class, based on filtering configured
    ' by the organization.  Taboos are prohibitions against the actual inclusion of log entries by an entity
    ' or an instance.  This is usfull to exclude certain log entries if desired.  All APIs dealing with taboos 
    ' for an instance probably ought to throw an exception if the instance and its logs have been sealed, since 
    ' taboos are lists of log entries that the entity should skip over because they are not desired.
    Private ReadOnly _tabooTags As New HashSet(Of TagT)(10)
    ''' <summary>
    ''' Maps an object to the tags taboo for that object; a key is removed once its set empties.
    ''' </summary>
    Private ReadOnly _tabooRefs As New Dictionary(Of Object, HashSet(Of TagT))(10)
    ''' <summary>
    ''' Maps a type to its taboo tags, which IsTaboo also applies to every type that IsA it.
    ''' </summary>
    Private ReadOnly _tabooTypes As New Dictionary(Of Type, HashSet(Of TagT))(10)

End Class
