' Holds, for one system of systems, a sorted map from each technology option to a date-range map
' giving the suboption in use over each period, and exposes it through the upgrade-provider
' interface both in SOS-typed form and as base-typed views. The map starts as a shared empty
' sentinel and is replaced by a real sorted list, ordered by a SpecificOrderComparer over an
' option list, on the first add. Deserialize stores only GUID pairs in a pending resolve record.
' ResolveAllReferences must run afterwards, once the SOS's options exist, to turn those GUIDs into
' objects and drop the record. Serialize writes the GUIDs back out, and WriteText prints the map
' as indented, right-aligned text.
Imports System.Text
Imports Common
Imports Common.Util

'''<summary>Base class for components that describe the set of upgrades available to a unit/SOS/organization.</summary>
Public Class SharedUpgradeConfiguration
    Inherits Common.Identified.BasicUniquelyIdentified
    Implements Serialization.ISerializable, IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable), IConfiguration

    '''<summary>Base class for more specific upgrade description objects - placed most SOS specific references here.</summary>
    Public Sub New(sos As SystemOfSystems)
        Me.SystemOfSystems = sos
        ' Starts on the shared EMPTY_UPGS sentinel rather than a list of its own, so the shared
        ' object must never receive entries; every add path below swaps it out first.
        _upgrades = EMPTY_UPGS
    End Sub

    '''<summary>Clone constructor.</summary>
    Public Sub New(copy As SharedUpgradeConfiguration, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        SystemOfSystems = copy.SystemOfSystems
        ' The sentinel is checked by identity, so an empty copy keeps sharing it and its first
        ' AddUpgrade still allocates a private list instead of writing into the shared one.
        If copy._upgrades Is EMPTY_UPGS Then
            _upgrades = EMPTY_UPGS
        Else : Dim copyUpg As Common.Collections.IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) = copy._upgrades
            ' The new list takes the copy's entries but builds its own comparer from this SOS's
            ' SelectedTechnologyOptions, with the UID comparer as second argument. The map values
            ' are the copy's map objects, passed straight into the constructor.
            _upgrades = New Common.Collections.SortedList(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption))(copyUpg, New Common.Collections.SpecificOrderComparer(Of SOSTechnologyOption)(SystemOfSystems.SelectedTechnologyOptions, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE))
        End If
    End Sub

    '''<summary>Basic segment of blank spaces to lead object string values - one per tab planned.</summary>
    Public Const ZERO_TABS As String = ""
    ''' <summary>
    ''' Widths grow by four spaces per level after the first, so the spacing is not a multiple of
    ''' ONE_TAB.
    ''' </summary>
    Public Const ONE_TAB As String = "     "
    Public Const TWO_TABS As String = "         "
    Public Const THREE_TABS As String = "             "
    Public Const FOUR_TABS As String = "                 "
    Public Const FIVE_TABS As String = "                     "
    Public Const SIX_TAB As String = "                         "
    Public Const SEVEN_TABS As String = "                             "
    Public Const EIGHT_TABS As String = "                                 "
    Public Const NINE_TABS As String = "                                     "
    Public Const TEN_TABS As String = "                                         "
    ''' <summary>
    ''' Index n holds the prefix for n tabs, so only indices 0 through 10 exist; WriteText indexes
    ''' leadTabs + 2, which limits leadTabs to 8.
    ''' </summary>
    Public Shared ReadOnly TAB_LIST As Collections.IReadOnlyList(Of String)
    Shared Sub New()
        ' Entries are added in ascending order so that the list position equals the tab count the
        ' constants describe.
        Dim tmp As New Collections.List(Of String)(11)
        With tmp
            .Add(ZERO_TABS)
            .Add(ONE_TAB)
            .Add(TWO_TABS)
            .Add(THREE_TABS)
            .Add(FOUR_TABS)
            .Add(FIVE_TABS)
            .Add(SIX_TAB)
            .Add(SEVEN_TABS)
            .Add(EIGHT_TABS)
            .Add(NINE_TABS)
            .Add(TEN_TABS)
        End With
        TAB_LIST = tmp
    End Sub

    '''<summary>SOS to which this upgrade configuration is tied.</summary>
    Public Property SystemOfSystems As SystemOfSystems

    '''<summary>Grouped time periods for time-dependent data.</summary>
    Public Function GetGroupedTimePeriods() As IReadOnlyDateRangeMap(Of DateRange()) Implements IConfiguration.GetGroupedTimePeriods, IUpgradeMapProvider.GetGroupedTimePeriods
        ' Returns Nothing through both interfaces, so callers of either get no grouped periods
        ' from this class.
        Return Nothing
    End Function

    Public ReadOnly Property TimeframeProvider As ITimeframeProvider Implements IConfiguration.TimeframeProvider, IUpgradeMapProvider.TimeframeProvider
        Get
            ' The owning SOS itself serves as the timeframe provider.
            Return Me.SystemOfSystems
        End Get
    End Property

    '''<summary>Adds an upgrade mapping for a specific technology option.</summary>
    Public Sub AddUpgrade(tecOpt As SOSTechnologyOption, improv As IReadOnlyDateRangeMap(Of SOSTechnologySuboption))
        ' On the first add the sentinel is replaced by a list presized to the number of selected
        ' options. Its comparer orders keys by their place in SelectedTechnologyOptions, with the
        ' UID comparer as second argument.
        If _upgrades Is EMPTY_UPGS Then
            _upgrades = New Common.Collections.SortedList(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption))(SystemOfSystems.SelectedTechnologyOptions.Count, New Common.Collections.SpecificOrderComparer(Of SOSTechnologyOption)(SystemOfSystems.SelectedTechnologyOptions, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE))
        End If
        ' The given map object is stored as is, so later changes made through another reference to
        ' it show up here. This path does not call VerifySOS.
        _upgrades.Add(tecOpt, improv)
    End Sub
    ''' <summary>
    ''' Keyed by option; each value maps date ranges to the suboption in effect. Either the shared
    ''' EMPTY_UPGS or a list owned by this instance.
    ''' </summary>
    Private _upgrades As Common.Collections.SortedList(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption))

    '''<summary>Listing of all upgrades provided by a particular technology option.</summary>
    Public ReadOnly Property Upgrades As Collections.IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).Upgrades
        Get
            ' Exposes the live list, which may be the shared empty sentinel, with no copy made.
            Return _upgrades
        End Get
    End Property

    '''<summary>Tries to get the upgrade map for the given technology option - will return null if no map present.</summary>
    Public Function GetUpgradeMap(forTecOpt As SOSTechnologyOption) As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetUpgradeMap
        Dim thisMap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = Nothing
        ' TryGetValue leaves thisMap as Nothing when the option has no entry, so a missing option
        ' gives Nothing rather than an exception.
        _upgrades.TryGetValue(forTecOpt, thisMap)
        Return thisMap
    End Function

    Public Function GetBaseUpgradeMap(forTecOpt As TechnologyOption) As IReadOnlyDateRangeMap(Of TechnologySuboption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetBaseUpgradeMap
        ' DirectCast requires forTecOpt to really be an SOSTechnologyOption; a plain
        ' TechnologyOption makes it throw an InvalidCastException.
        Dim map As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = GetUpgradeMap(DirectCast(forTecOpt, SOSTechnologyOption))
        If (map Is Nothing) Then Return Nothing
        ' Wraps the stored map in a view typed on the base suboption class, leaving the underlying
        ' map unchanged.
        Return New DateRangeMapBaseView(Of SOSTechnologySuboption, TechnologySuboption)(map)
    End Function

    Public Function GetUpgradeMaps() As Collections.IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetUpgradeMaps
        Return _upgrades
    End Function

    Public Function GetBaseUpgradeMaps() As Collections.IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetBaseUpgradeMaps
        ' Builds a new dictionary on each call, sized to the current option count; only the
        ' per-option maps are shared, each wrapped in a base-typed view.
        Dim outDict As New Databinding.UIDDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption))(_upgrades.Count)
        For Each upgP As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In _upgrades
            outDict.Add(upgP.Key, New DateRangeMapBaseView(Of SOSTechnologySuboption, TechnologySuboption)(upgP.Value))
        Next
        Return outDict
    End Function

    Public Function GetAllAreas() As Collections.IReadOnlyList(Of SOSTechnologyArea) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetAllAreas
        ' Areas come from the SOS, not from the upgrade list, so areas with no upgrades are
        ' included too.
        Return Me.SystemOfSystems.TechnologyAreas
    End Function
    Public Function GetAllBaseAreas() As Collections.IReadOnlyList(Of TechnologyArea) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetAllBaseAreas
        Return New Collections.ListBaseView(Of SOSTechnologyArea, TechnologyArea)(Me.SystemOfSystems.TechnologyAreas)
    End Function

    ''' <summary>
    ''' Finds the whole date range in which subOpt is active around aroundDR, by looking it up in
    ''' the map of the option that owns subOpt.
    ''' </summary>
    Public Overridable Function GetFullDateRange(subOpt As TechnologySuboption, aroundDR As DateRange) As DateRange Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetFullDateRange
        '...gets the base upgrade map for the suboption's root option
        Dim map As IReadOnlyDateRangeMap(Of TechnologySuboption) = GetBaseUpgradeMap(subOpt.Option)
        '...gets the date range and suboption specified in the base upgrade map for the given aroundDR range.
        Dim check As KeyValuePair(Of DateRange, TechnologySuboption) = map.FindItem(aroundDR, False)
        '...ensures that the suboption found in the map is the same as the given suboption.
        If check.Value IsNot subOpt Then Throw New ApplicationError("Attempt to get full date range for a suboption in a date range for which the supplied suboption is not in use.")
        ' The check above compares by reference, so an equal but distinct suboption object also
        ' causes the ApplicationError.
        Return check.Key
    End Function

    Public Function GetAllOptions() As Collections.IReadOnlyList(Of SOSTechnologyOption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetAllOptions
        ' Keys come back in the list's comparer order, not in insertion order.
        Return _upgrades.ReadOnlyKeys
    End Function
    Public Function GetAllBaseOptions() As Collections.IReadOnlyList(Of TechnologyOption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).GetAllBaseOptions
        Return New Collections.ListBaseView(Of SOSTechnologyOption, TechnologyOption)(_upgrades.ReadOnlyKeys)
    End Function

    ''' <summary>
    ''' The suboption roadmap for the given option, if it exists.
    ''' </summary>
    Default Public ReadOnly Property SuboptionRoadmap(ofOpt As SOSTechnologyOption) As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) Implements IUpgradeMapProvider(Of SOSTechnologyOption, SOSTechnologySuboption, SOSTechnologyArea, SOSTechnologyVariable).Roadmap
        Get
            ' Works the same way as GetUpgradeMap: Nothing for an option without a roadmap.
            Dim map As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = Nothing
            Me._upgrades.TryGetValue(ofOpt, map)
            Return map
        End Get
    End Property

    ''' <summary>
    ''' Copies all parameter data from the given configuration into this one.
    ''' </summary>
    Public Overridable Sub CopyAllData(from As SharedUpgradeConfiguration)
        ' Goes through AddUpgrade so that a target still on the sentinel gets its own list. The
        ' source's map objects end up shared by both configurations, and entries already in this
        ' instance are kept.
        For Each repPair As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In from.Upgrades
            Me.AddUpgrade(repPair.Key, repPair.Value)
        Next
    End Sub

    '----------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------

    '''<summary>Writes all contents of the object to the given output buffer, prepending all lines with the given number of leading tabs.</summary>
    Public Overridable Function WriteText(Optional leadTabs As Integer = 1, Optional bufWdth As Integer = 100, Optional outTxt As System.Text.StringBuilder = Nothing) As System.Text.StringBuilder
        ' A new builder with room for 2000 characters is made only when the caller gives none, so
        ' callers can chain several objects into one buffer.
        If (outTxt Is Nothing) Then outTxt = New System.Text.StringBuilder(2000)

        ' An empty configuration writes nothing at all, not even the header.
        If (Me._upgrades.Count > 0) Then
            outTxt.Append(TAB_LIST(leadTabs)).AppendLine("Upgrades:")
            For Each upg As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In Me._upgrades
                ' Option lines sit one level deeper than the header and are formatted by
                ' TypeNameUpper using the "{0} ""{1}""" pattern, then end with a colon.
                outTxt.Append(TAB_LIST(leadTabs + 1)).Append(Common.Entities.UtilFuncs.TypeNameUpper(upg.Key, "{0} ""{1}""")).AppendLine(":")
                For Each rng As KeyValuePair(Of DateRange, SOSTechnologySuboption) In upg.Value
                    ' Each range goes on its own line: the date range text on the left and the
                    ' suboption StringID pushed to the right edge of bufWdth. For example, with a
                    ' 13-character tab prefix, a 21-character range and an 8-character ID at width
                    ' 100, there are 58 spaces of padding.
                    WriteLine(outTxt, leadTabs + 2, rng.Key.ToString, rng.Value.StringID, " "c, bufWdth)
                Next
            Next
            outTxt.AppendLine()
        End If

        Return outTxt
    End Function

    '''<summary>Resolves all references contained by this object.</summary>
    ''' <remarks>This function will call all of the resolve methods contained in this object.</remarks>
    Public Sub ResolveAllReferences()
        ' A deserialized configuration needs this call before its upgrades are usable, because
        ' Deserialize fills only the pending GUID data.
        ResolveAllSuboptionReferences()
    End Sub

    '''<summary>Given a collection of suboptions and a list of suboption references, will return a list of said suboptions.</summary>
    Public Overridable Function ResolveSuboptionReferences(subOptList As Collections.IReadOnlyKeyedCollection(Of Guid, SOSTechnologySuboption), toResolve As IReadOnlyDateRangeMap(Of Guid), Optional resolveFunc As Converter(Of Guid, Guid) = Nothing) As DateRangeMap(Of SOSTechnologySuboption)
        ' Nothing, not an empty map, is returned for missing or empty inputs, so callers must
        ' allow for a Nothing value.
        If (subOptList Is Nothing) OrElse (subOptList.Count = 0) Then Return Nothing
        If (toResolve Is Nothing) OrElse (toResolve.Count = 0) Then Return Nothing
        ' Without a converter, GUIDs pass through Util.UtilFuncs.NullConverter before lookup.
        If (resolveFunc Is Nothing) Then resolveFunc = AddressOf Util.UtilFuncs.NullConverter(Of Guid, Guid)

        Dim resolvedMap As New DateRangeMap(Of SOSTechnologySuboption)(toResolve.Count, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)
        For Each itemPair As KeyValuePair(Of DateRange, Guid) In toResolve
            Dim subOpt As SOSTechnologySuboption = Nothing
            ' A suboption GUID not found in subOptList is skipped without error, so the result can
            ' have fewer ranges than toResolve, down to an empty map.
            If Not subOptList.TryGetItem(resolveFunc.Invoke(itemPair.Value), subOpt) Then Continue For
            resolvedMap.Add(itemPair.Key, subOpt)
        Next
        Return resolvedMap
    End Function

    '''<summary>Given a collection of options, will resolve all suboption references contained by this object.</summary>
    '''<remarks>Will attempt to resolve all suboptions that contain unresolved references. Will remove references once resolved, leaving component in a state where its references have been resolved.</remarks>
    Public Overridable Sub ResolveSuboptionReferences(optList As Collections.IReadOnlyKeyedCollection(Of Guid, SOSTechnologyOption))
        ' Returns early when nothing is pending. ValidateResolveData also nulls an empty pending
        ' list and may discard _resData on the way.
        If (_resData Is Nothing) OrElse ValidateResolveData(Of IReadOnlyDateRangeMap(Of Guid))(_resData._upgs2Resolve) Then Return

        ' Walks backwards so RemoveAt on a resolved entry does not shift the entries still to be
        ' visited.
        For index As Integer = _resData._upgs2Resolve.Count - 1 To 0 Step -1
            Dim it As Common.Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid)) = _resData._upgs2Resolve(index)
            '...first, resolve the option
            Dim realOptID As Guid = Me.SystemOfSystems.ResolveID(it.First)
            Dim realOpt As SOSTechnologyOption = Nothing
            ' Options not yet present in optList stay in the pending list, so a later call can
            ' resolve them.
            If Not optList.TryGetItem(realOptID, realOpt) Then Continue For
            '...then, resolve and set each of the suboptions
            If (_upgrades Is EMPTY_UPGS) Then _upgrades = New Common.Collections.SortedList(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption))(SystemOfSystems.SelectedTechnologyOptions.Count, New Common.Collections.SpecificOrderComparer(Of SOSTechnologyOption)(optList, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE))
            ' Suboption GUIDs are resolved against this option's own suboptions using the option's
            ' ResolveID. If the pending map is empty, the value stored is Nothing.
            _upgrades.Add(realOpt, ResolveSuboptionReferences(realOpt.SOSSuboptions, it.Second, AddressOf realOpt.ResolveID))

            '...remove existing references
            _resData._upgs2Resolve.RemoveAt(index)
        Next

        ' After the loop, this clears the pending list only if every entry was resolved, and then
        ' drops _resData.
        ValidateResolveData(Of IReadOnlyDateRangeMap(Of Guid))(_resData._upgs2Resolve)
    End Sub

    '''<summary>Resolves unresolved suboption references.</summary>
    Public Overridable Sub ResolveAllSuboptionReferences()
        ' Resolves against every technology option of the SOS.
        ResolveSuboptionReferences(Me.SystemOfSystems.TechnologyOptions)
    End Sub

    '''<summary>Clones this object.</summary>
    '''<remarks>Does not clone the resolve data, if any is present - clones object in completely resolved state.</remarks>
    Public Overridable Function Clone(Optional copyUID As Boolean = False) As SharedUpgradeConfiguration
        ' Delegates to the SOS so it can choose the concrete type; the clone constructor copies no
        ' pending resolve data.
        Return Me.SystemOfSystems.CloneSharedConfig(Me, copyUID)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else : Dim o As SharedUpgradeConfiguration = TryCast(obj, SharedUpgradeConfiguration)
            ' TryCast makes a non-SharedUpgradeConfiguration or Nothing compare unequal before the
            ' operator runs.
            Return (o IsNot Nothing) AndAlso (Me = o)
        End If
    End Function
    Public Shared Operator =(o1 As SharedUpgradeConfiguration, o2 As SharedUpgradeConfiguration) As Boolean
        ' Covers two references to the same object, including both being Nothing.
        If o1 Is o2 Then Return True
        ' Configurations with different GUIDs are unequal even when their upgrades match.
        If Not o1.GUIDEquals(o2) Then Return False

        ' The key sets must match first, which guarantees the indexer below finds every key of o1
        ' in o2.
        If Not Collections.UtilFuncs.KeyOnlyEquality(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption), IReadOnlyDateRangeMap(Of SOSTechnologySuboption))(o1._upgrades, o2._upgrades) Then Return False
        For Each opt As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In o1._upgrades
            Dim suboptMap1 As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = opt.Value
            Dim suboptMap2 As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = o2._upgrades(opt.Key)
            ' The date-range maps are compared entry by entry, with suboptions matched by UID
            ' comparer rather than by reference.
            If Not Collections.UtilFuncs.ItemDictionaryEquality(Of DateRange, SOSTechnologySuboption, SOSTechnologySuboption)(suboptMap1, suboptMap2, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE) Then Return False
        Next

        Return True
    End Operator
    Public Shared Operator <>(o1 As SharedUpgradeConfiguration, o2 As SharedUpgradeConfiguration) As Boolean
        Return Not (o1 = o2)
    End Operator

    '----------------------------------------------------------------------------------------------------------------
    '  Implementing ISerializable.
    '----------------------------------------------------------------------------------------------------------------
    Public Event Deserializing As Serialization.ISerializable.DeserializingEventHandler Implements Serialization.ISerializable.Deserializing
    Public Event Serializing As Serialization.ISerializable.SerializingEventHandler Implements Serialization.ISerializable.Serializing
    Public Overridable Function Serialize(typeTag As Object, into As Serialization.IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Logging.Log = Nothing) As Logging.Log Implements Serialization.ISerializable.Serialize
        '...validate the input log.
        Logging.UtilFuncs.ValidateLog(errLog)

        ' Handlers see the archive node before any field is written.
        RaiseEvent Serializing(Me, New Serialization.SerializeEventArgs(into, typeTag, forAppVersion, errLog))

        Call into.AddGuid("GUID", Me.GUID)
        ' Only the SOS GUID is stored, not the SOS; Deserialize does not read this value back.
        Call into.AddGuid("SOSID", Me.SystemOfSystems.GUID)

        Dim exportUpgs As Common.Collections.List(Of Common.Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))) = Nothing
        ' Checking for the sentinel or an empty list leaves exportUpgs as Nothing, so no
        ' UpgradeData node is written.
        If (Me._upgrades IsNot EMPTY_UPGS) AndAlso (Me._upgrades.Count > 0) Then
            exportUpgs = New Common.Collections.List(Of Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid)))(Me._upgrades.Count)
            For Each itPair As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In Me._upgrades
                Dim subOptMap As New DateRangeMap(Of Guid)(itPair.Value.Count, True)
                For Each subOptPair As KeyValuePair(Of DateRange, SOSTechnologySuboption) In itPair.Value
                    ' Each suboption is reduced to its GUID, keeping the ranges in the order the
                    ' source map yields them.
                    subOptMap.AddLastNoConflict(subOptPair.Key, subOptPair.Value.GUID, False)
                Next
                ' Each option is stored as a pair of its GUID and the GUID map; this is the shape
                ' Deserialize reads into _upgs2Resolve.
                exportUpgs.Add(New Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))(itPair.Key.GUID, subOptMap))
            Next
        End If
        If Not Collections.UtilFuncs.IsNullOrEmpty(exportUpgs) Then Call into.AddObject("UpgradeData", exportUpgs)

        Return errLog
    End Function
    Public Overridable Function Deserialize(typeTag As Object, [from] As Serialization.IInputArchiveNode, forAppVersion As System.Version, Optional errLog As Logging.Log = Nothing) As Logging.Log Implements Serialization.ISerializable.Deserialize
        '...validate the input log.
        Logging.UtilFuncs.ValidateLog(errLog)

        RaiseEvent Deserializing(Me, New Serialization.DeserializeEventArgs([from], typeTag, forAppVersion, errLog))

        ' The UID is reset from the archive so that references saved against this GUID still
        ' match.
        Me.ResetUID(Serialization.UtilFuncs.ExtractGuid([from], "GUID", [from].Name))
        _resData = New ResolveData
        ' _upgrades is not touched here; the raw GUID pairs wait in _resData until
        ' ResolveSuboptionReferences turns them into objects.
        _resData._upgs2Resolve = Serialization.UtilFuncs.ExtractObject(Of Collections.IList(Of Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))))([from], "UpgradeData", Nothing, Nothing, "", "")
        ' When no UpgradeData was read, the list is Nothing and the record is dropped at once, so
        ' the object counts as fully resolved.
        If _resData.IsFullyResolved Then _resData = Nothing
        Return errLog
    End Function

    '''<summary>Verifies the given entities all belong to the same SOS to which this component is linked.</summary>
    Protected Sub VerifySOS(ParamArray entities() As ISOSEntity)
        ' Compares by reference: an entity whose SOS is an equal but different object still fails.
        Dim localSOS As SystemOfSystems = Me.SystemOfSystems
        For Each entity As ISOSEntity In entities
            ' The first entity from another SOS stops the loop with an ApplicationError naming
            ' both systems; an empty argument list passes.
            If (entity.SystemOfSystems IsNot localSOS) Then Throw New ApplicationError("An attempt was made to add upgrades or responses for an entity of type """ & entity.GetType.Name & """ named """ & entity.StringID & " which belongs to " & entity.SystemOfSystems.GetTypeAndIDString & " to an upgrade configuration that was built for " & localSOS.GetTypeAndIDString & ".")
        Next
    End Sub

    '----------------------------------------------------------------------------------------------------------------
    '  Text printing utility members
    '----------------------------------------------------------------------------------------------------------------

    '''<summary>Computes the buffer necessary to print the given bracketting, left-to-right text.</summary>
    Protected Shared Function ComputeBuffer(leadingText As String, trailingText As String, Optional bufChar As Char = " "c, Optional bufWdth As Integer = 100) As String
        ' Padding is the width left after both texts. For example, width 100 with 30 and 40
        ' characters gives 30 fill characters.
        Dim numChars As Integer = bufWdth - leadingText.Length - trailingText.Length
        ' Floors at one so the two texts stay apart even when they overflow: 30 and 75 characters
        ' at width 100 would give -5, but one space is used.
        If (numChars < 1) Then numChars = 1
        Return New String(bufChar, numChars)
    End Function
    '''<summary>Computes the buffer necessary to print the given bracketting, left-to-right text.</summary>
    Protected Shared Function ComputeBuffer(leadingText As String, trailingText As String, withLeadingTabs As String, Optional bufChar As Char = " "c, Optional bufWdth As Integer = 100) As String
        ' Same as the overload above, but the tab prefix also counts toward the width, so the
        ' whole line, indentation included, fills bufWdth.
        Dim numChars As Integer = bufWdth - leadingText.Length - trailingText.Length - withLeadingTabs.Length
        If (numChars < 1) Then numChars = 1
        Return New String(bufChar, numChars)
    End Function

    '''<summary>Computes the buffer necessary to print the given bracketting, left-to-right text.</summary>
    Protected Shared Function ComputeBuffer(leadingText As String, trailingText As String, numLeadingTabs As Integer, Optional bufChar As Char = " "c, Optional bufWdth As Integer = 100) As String
        ' Turns a tab count into its prefix through TAB_LIST, so numLeadingTabs must be between 0
        ' and 10.
        Return ComputeBuffer(leadingText, trailingText, TAB_LIST(numLeadingTabs), bufChar, bufWdth)
    End Function

    '''<summary>Adds the given text, bracketting it with the given amount of space between it to fill the given buffer width.</summary>
    '''<returns>Returns the original string builder.</returns>
    Protected Shared Function WriteLine(outTxt As System.Text.StringBuilder, leadingTabs As String, leadingText As String, trailingText As String, Optional bufChar As Char = " "c, Optional bufWdth As Integer = 100) As System.Text.StringBuilder
        ' Writes tabs, left text, padding and right text, then a line break, and returns the same
        ' builder so calls can be chained.
        Return outTxt.Append(leadingTabs).Append(leadingText).Append(ComputeBuffer(leadingText, trailingText, leadingTabs, bufChar, bufWdth)).AppendLine(trailingText)
    End Function

    '''<summary>Adds the given text, bracketting it with the given amount of space between it to fill the given buffer width.</summary>
    '''<returns>Returns the original string builder.</returns>
    Protected Shared Function WriteLine(outTxt As System.Text.StringBuilder, numLeadingTabs As Integer, leadingText As String, trailingText As String, Optional bufChar As Char = " "c, Optional bufWdth As Integer = 100) As System.Text.StringBuilder
        ' Tab-count form of the overload above; numLeadingTabs must index TAB_LIST.
        Return WriteLine(outTxt, TAB_LIST(numLeadingTabs), leadingText, trailingText, bufChar, bufWdth)
    End Function

    ''' <summary>
    ''' Takes the list ByRef so that setting it to Nothing clears the field that was passed, here
    ''' _resData._upgs2Resolve, which IsFullyResolved then sees. It requires _resData to be
    ''' non-Nothing and returns True when no pending entries remain.
    ''' </summary>
    Private Function ValidateResolveData(Of T)(ByRef list2Clear As Collections.IList(Of Util.Pair(Of Guid, T))) As Boolean
        If (list2Clear Is Nothing) OrElse (list2Clear.Count = 0) Then
            list2Clear = Nothing
            ' Drops the whole record once its only list is gone, so _resData being Nothing marks a
            ' fully resolved object.
            If (_resData.IsFullyResolved) Then _resData = Nothing
        End If
        Return (list2Clear Is Nothing)
    End Function

#Region " Loading data resolve helper "
    ''' <summary>
    ''' Holds the references read by Deserialize until they can be matched to live objects.
    ''' </summary>
    Private Class ResolveData

        Public Sub New()
        End Sub

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' The record is resolved exactly when its one pending list has been set to
                ' Nothing.
                Return (_upgs2Resolve Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' ByRef, so the caller's field is both emptied and set to Nothing, which makes
        ''' IsFullyResolved true.
        ''' </summary>
        Private Shared Sub Clear(Of T)(ByRef cont As Collections.IList(Of Util.Pair(Of Guid, T)))
            If (cont IsNot Nothing) Then
                cont.Clear()
                cont = Nothing
            End If
        End Sub
        Public Sub Clear()
            Clear(_upgs2Resolve)
        End Sub

        ''' <summary>
        ''' Each pair holds an option GUID and a date-range map of suboption GUIDs, as written by
        ''' Serialize.
        ''' </summary>
        Public _upgs2Resolve As Collections.IList(Of Util.Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid)))

    End Class
    ''' <summary>
    ''' Nothing whenever no deserialized references are pending.
    ''' </summary>
    Private _resData As ResolveData = Nothing
#End Region

    ''' <summary>
    ''' One empty list shared by every instance and recognised by identity with Is; created without
    ''' an ordering comparer, since no entries are ever added to it.
    ''' </summary>
    Private Shared ReadOnly EMPTY_UPGS As New Common.Collections.SortedList(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption))
End Class
