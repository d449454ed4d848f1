Imports System.Text
Imports Common.Collections

''' <summary>
''' The part of a solution that belongs to one <see cref="Model"/>: the roadmap of suboptions chosen
''' for each of the model's technology options (local and shared), and the model's responses. It is
''' built against the <see cref="SharedUpgradeConfiguration"/> of the whole solution.
''' </summary>
Public Class ModelUpgradeConfiguration
    Inherits ResponseSet
    Implements IUpgradeMapProvider(Of ModelTechnologyOption, ModelTechnologySuboption, ModelTechnologyArea, ModelTechnologyVariable)

    ''' <summary>The model this configuration upgrades.</summary>
    Public Property Model As Model

    ''' <summary>The system-level configuration this one was built against.</summary>
    Public ReadOnly Property SharedUpgrades As SharedUpgradeConfiguration
        Get
            Return _sharedUpgs
        End Get
    End Property

    Public Overrides ReadOnly Property Owner As IEntity
        Get
            Return Me.Model
        End Get
    End Property

    Public Overrides ReadOnly Property TimeframeProvider As ITimeframeProvider Implements IUpgradeMapProvider.TimeframeProvider
        Get
            Return Me.Model
        End Get
    End Property

#Region "Upgrades"

    ''' <summary>
    ''' Records the roadmap of an option. Options keep the order in which they were added.
    ''' </summary>
    Public Sub AddUpgrade(tecOpt As ModelTechnologyOption, improv As IReadOnlyDateRangeMap(Of ModelTechnologySuboption))
        ' Only an option's first roadmap appends it to _order. A later call for the same option
        ' replaces the map but keeps the option's first position. For example, adding A, then B,
        ' then A again leaves the order A, B, with A holding the second map.
        If Not _upgrades.ContainsKey(tecOpt) Then _order.Add(tecOpt)
        _upgrades(tecOpt) = improv
    End Sub

    ''' <summary>
    ''' Returns the dictionary field itself, so callers see later additions. The options' insertion
    ''' order is kept in _order and exposed by GetAllOptions, not by this dictionary.
    ''' </summary>
    Public ReadOnly Property Upgrades As IReadOnlyDictionary(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) Implements IUpgradeMapProvider(Of ModelTechnologyOption, ModelTechnologySuboption, ModelTechnologyArea, ModelTechnologyVariable).Upgrades
        Get
            Return _upgrades
        End Get
    End Property

    ''' <summary>The roadmap of the given option, or Nothing where the option has none.</summary>
    Public ReadOnly Property SuboptionRoadmap(ofOpt As ModelTechnologyOption) As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) Implements IUpgradeMapProvider(Of ModelTechnologyOption, ModelTechnologySuboption, ModelTechnologyArea, ModelTechnologyVariable).Roadmap
        Get
            ' A Nothing option skips the lookup, and an option without a roadmap leaves map as
            ' Nothing. Both cases return Nothing instead of throwing.
            Dim map As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) = Nothing
            If ofOpt IsNot Nothing Then _upgrades.TryGetValue(ofOpt, map)
            Return map
        End Get
    End Property

    Public Function GetUpgradeMap(tecOpt As ModelTechnologyOption) As IReadOnlyDateRangeMap(Of ModelTechnologySuboption) Implements IUpgradeMapProvider(Of ModelTechnologyOption, ModelTechnologySuboption, ModelTechnologyArea, ModelTechnologyVariable).GetUpgradeMap
        Return SuboptionRoadmap(tecOpt)
    End Function

    Public Function GetUpgradeMaps() As IReadOnlyDictionary(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) Implements IUpgradeMapProvider(Of ModelTechnologyOption, ModelTechnologySuboption, ModelTechnologyArea, ModelTechnologyVariable).GetUpgradeMaps
        Return _upgrades
    End Function

    Public Function GetBaseUpgradeMap(tecOpt As TechnologyOption) As IReadOnlyDateRangeMap(Of TechnologySuboption) Implements IUpgradeMapProvider.GetBaseUpgradeMap
        ' TryCast turns an option that is not a ModelTechnologyOption into Nothing, and
        ' SuboptionRoadmap answers that with Nothing, so foreign options get Nothing here rather
        ' than an exception.
        Dim map = SuboptionRoadmap(TryCast(tecOpt, ModelTechnologyOption))
        If map Is Nothing Then Return Nothing
        ' Wraps the stored map in a view typed by the base suboption class, so callers working
        ' with base types can read it.
        Return New DateRangeMapBaseView(Of ModelTechnologySuboption, TechnologySuboption)(map)
    End Function

    Public Function GetBaseUpgradeMaps() As IReadOnlyDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption)) Implements IUpgradeMapProvider.GetBaseUpgradeMaps
        ' Filled by walking _order, so the base-typed dictionary lists options in the order they
        ' were first added; each stored roadmap is wrapped in a base view.
        Dim outDict As New UIDDictionary(Of TechnologyOption, IReadOnlyDateRangeMap(Of TechnologySuboption))(_upgrades.Count)
        For Each opt In _order
            outDict.Add(opt, New DateRangeMapBaseView(Of ModelTechnologySuboption, TechnologySuboption)(_upgrades(opt)))
        Next
        Return outDict
    End Function

    Public Function GetAllOptions() As IReadOnlyList(Of ModelTechnologyOption) Implements IUpgradeMapProvider(Of ModelTechnologyOption, ModelTechnologySuboption, ModelTechnologyArea, ModelTechnologyVariable).GetAllOptions
        ' Returns the _order list itself rather than a snapshot.
        Return _order
    End Function

    Public Function GetAllBaseOptions() As IReadOnlyList(Of TechnologyOption) Implements IUpgradeMapProvider.GetAllBaseOptions
        Return New ListBaseView(Of ModelTechnologyOption, TechnologyOption)(_order)
    End Function

    Public Function GetAllAreas() As IReadOnlyList(Of ModelTechnologyArea) Implements IUpgradeMapProvider(Of ModelTechnologyOption, ModelTechnologySuboption, ModelTechnologyArea, ModelTechnologyVariable).GetAllAreas
        Return Me.Model.TechnologyAreas
    End Function

    Public Function GetAllBaseAreas() As IReadOnlyList(Of TechnologyArea) Implements IUpgradeMapProvider.GetAllBaseAreas
        Return New ListBaseView(Of ModelTechnologyArea, TechnologyArea)(Me.Model.TechnologyAreas)
    End Function

    ''' <summary>
    ''' The whole range over which <paramref name="subOpt"/> is in use around
    ''' <paramref name="aroundDR"/>; throws where another suboption is in use there.
    ''' </summary>
    Public Overridable Function GetFullDateRange(subOpt As TechnologySuboption, aroundDR As DateRange) As DateRange Implements IUpgradeMapProvider.GetFullDateRange
        ' The roadmap is fetched through the suboption's own option, so subOpt.Option must be a
        ' model option that has a roadmap here.
        Dim upgMap = Me.GetBaseUpgradeMap(subOpt.Option)
        ' The entry found for aroundDR pairs a date range (Key) with the suboption in use there
        ' (Value).
        Dim drPair = upgMap.FindItem(aroundDR, False)
        ' The test is by reference, so a different object that stands for the same suboption also
        ' fails the check.
        If drPair.Value IsNot subOpt Then Throw New ApplicationError("Attempt to get full date range for a suboption in a date range for which the supplied suboption is not in use.")
        Return drPair.Key
    End Function

    ''' <summary>The grouping of time periods is that of the solution's shared configuration.</summary>
    Public Function GetGroupedTimePeriods() As IReadOnlyDateRangeMap(Of DateRange()) Implements IUpgradeMapProvider.GetGroupedTimePeriods
        ' Without a shared configuration there is no grouping, and Nothing is returned.
        Return If(_sharedUpgs Is Nothing, Nothing, _sharedUpgs.GetGroupedTimePeriods())
    End Function

#End Region

#Region "Copying, text and references"

    Public Overrides Sub CopyAllData(from As ResponseSet)
        Dim fromMod As ModelUpgradeConfiguration = TryCast(from, ModelUpgradeConfiguration)
        ' The type is checked before anything is copied, so a wrong argument leaves this
        ' configuration untouched.
        If fromMod Is Nothing Then Throw New ArgumentException("An argument of type """ & from.GetType().Name & """ was passed into the ModelUpgradeConfiguration CopyAllData method.  A ModelUpgradeConfiguration is expected.")

        MyBase.CopyAllData(from)
        ' Copies go through AddUpgrade, which keeps the source's order and replaces roadmaps of
        ' options already present; options only this configuration has are kept. The roadmap
        ' objects are stored as they are, not duplicated.
        For Each opt In fromMod._order
            Me.AddUpgrade(opt, fromMod._upgrades(opt))
        Next
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As ResponseSet
        Return New ModelUpgradeConfiguration(Me, copyUID)
    End Function

    Public Overrides Sub ResolveAllReferences()
        ' Every ID read from an archive is first mapped through the model's ResolveID before it is
        ' looked up.
        Dim idRes = Function(id As Guid) Me.Model.ResolveID(id)
        ResolveConReferences(Me.Model.Constraints, idRes)
        ResolveSuboptDepReferences(Me.Model.NecessitationSuboptionDependencies, idRes)
        ResolveSuboptDepReferences(Me.Model.ObviationSuboptionDependencies, idRes)

        ' _upgs2Resolve is Nothing when Deserialize found no roadmaps or an earlier call matched
        ' them all.
        If _upgs2Resolve Is Nothing Then Return
        ' Walking backwards lets RemoveAt drop the current entry without shifting the entries
        ' still to be visited.
        For index As Integer = _upgs2Resolve.Count - 1 To 0 Step -1
            Dim it = _upgs2Resolve(index)
            Dim optID As Guid = Me.Model.ResolveID(it.First)
            Dim opt As ModelTechnologyOption = Nothing
            ' Local options are tried first, then shared ones. An ID found in neither is skipped
            ' and stays in the pending list, so a later call can try it again.
            If Not Me.Model.LocalTechnologyOptions.TryGetItem(optID, opt) Then
                Dim shOpt As SharedModelTechnologyOption = Nothing
                If Not Me.Model.SharedTechnologyOptions.TryGetItem(optID, shOpt) Then Continue For
                opt = shOpt
            End If
            ' Sized to the archived entry count and compares suboptions by unique ID.
            Dim roadmap As New DateRangeMap(Of ModelTechnologySuboption)(it.Second.Count, UniquelyIdentifiedComparer(Of ModelTechnologySuboption).INSTANCE)
            For Each ent In it.Second
                Dim subOpt As TechnologySuboption = Nothing
                ' Suboption IDs are resolved through the option itself; a suboption it doesn't
                ' know is dropped, so the rebuilt roadmap can have fewer ranges than the archive.
                ' A found suboption must be a ModelTechnologySuboption for the DirectCast to
                ' succeed.
                If opt.Suboptions.TryGetItem(opt.ResolveID(ent.Value), subOpt) Then roadmap.AddLastNoConflict(ent.Key, DirectCast(subOpt, ModelTechnologySuboption), False)
            Next
            ' If the option already had a roadmap, this one replaces it and keeps the option's
            ' position.
            AddUpgrade(opt, roadmap)
            _upgs2Resolve.RemoveAt(index)
        Next
        ' Emptied lists become Nothing so the early return above applies on the next call;
        ' unresolved leftovers stay pending.
        If _upgs2Resolve.Count = 0 Then _upgs2Resolve = Nothing
    End Sub

    ''' <summary>Writes a banner with the model's name followed by the roadmap of every option.</summary>
    Public Overridable Function WriteUpgrades(Optional leadTabs As Integer = 1,
                                              Optional bufWdth As Integer = 100,
                                              Optional outTxt As StringBuilder = Nothing) As StringBuilder
        If outTxt Is Nothing Then outTxt = New StringBuilder(2000)
        Dim headBuff As String = ComputeBuffer(String.Empty, String.Empty, leadTabs, "="c, bufWdth)
        ' The banner is a rule of '=' characters, the line "= Upgrades for" with the model's
        ' StringID, then the same rule, each indented by leadTabs.
        outTxt.AppendLine.Append(TAB_LIST(leadTabs)).AppendLine(headBuff).Append(TAB_LIST(leadTabs)).Append("= Upgrades for ").AppendLine(Model.StringID).Append(TAB_LIST(leadTabs)).AppendLine(headBuff)
        WriteRoadmaps(leadTabs, bufWdth, outTxt)
        Return outTxt
    End Function

    Public Overrides Function WriteText(Optional leadTabs As Integer = 1,
                                        Optional bufWdth As Integer = 100,
                                        Optional outTxt As StringBuilder = Nothing) As StringBuilder
        If outTxt Is Nothing Then outTxt = New StringBuilder(2000)
        Dim headBuff As String = ComputeBuffer(String.Empty, String.Empty, leadTabs, "="c, bufWdth)
        ' Same banner as WriteUpgrades, but titled "= Solution for".
        outTxt.AppendLine.Append(TAB_LIST(leadTabs)).AppendLine(headBuff).Append(TAB_LIST(leadTabs)).Append("= Solution for ").AppendLine(Model.StringID).Append(TAB_LIST(leadTabs)).AppendLine(headBuff)
        WriteRoadmaps(leadTabs, bufWdth, outTxt)
        ' The roadmaps are written first and the same builder is then handed to the base class, so
        ' its output follows them.
        Return MyBase.WriteText(leadTabs, bufWdth, outTxt)
    End Function

    Private Sub WriteRoadmaps(leadTabs As Integer, bufWdth As Integer, outTxt As StringBuilder)
        ' With no options, neither the "Upgrades:" header nor the trailing blank line is written.
        If _order.Count = 0 Then Return
        outTxt.Append(TAB_LIST(leadTabs)).AppendLine("Upgrades:")
        For Each opt In _order
            ' Options come in _order, each as a heading one tab deeper than "Upgrades:".
            outTxt.Append(TAB_LIST(leadTabs + 1)).Append(Common.Entities.UtilFuncs.TypeNameUpper(opt, "{0} ""{1}""")).AppendLine(":")
            For Each rng In _upgrades(opt)
                ' Each line pairs a date range with the StringID of the suboption used over it,
                ' two tabs deeper than leadTabs.
                WriteLine(outTxt, leadTabs + 2, rng.Key.ToString(), rng.Value.StringID, " "c, bufWdth)
            Next
        Next
        outTxt.AppendLine()
    End Sub

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Writes the model's GUID as "ModelID" (read back by the solution that holds this one) and
    ''' each roadmap as option GUID with a map from date range to suboption GUID.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Written after the base data so the holding solution can find which model this
        ' configuration belongs to.
        into.AddGuid("ModelID", Me.Model.GUID)

        ' No UpgradeData node is written when there are no roadmaps.
        If _order.Count > 0 Then
            Dim exportUpgs As New List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid)))(_order.Count)
            For Each opt In _order
                ' Suboptions are replaced by their GUIDs so the archive holds only IDs;
                ' ResolveAllReferences turns them back into objects.
                Dim subOptMap As New DateRangeMap(Of Guid)(_upgrades(opt).Count, True)
                For Each ent In _upgrades(opt)
                    subOptMap.AddLastNoConflict(ent.Key, ent.Value.GUID, False)
                Next
                ' Each option is stored as its GUID paired with its GUID roadmap, in _order.
                exportUpgs.Add(New Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))(opt.GUID, subOptMap))
            Next
            into.AddObject("UpgradeData", exportUpgs)
        End If

        Return errLog
    End Function

    ''' <summary>The roadmaps read here are matched to the model's options by <see cref="ResolveAllReferences"/>.</summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Only stores the raw ID pairs; the roadmaps stay empty until ResolveAllReferences is
        ' called with Model set.
        _upgs2Resolve = Common.Serialization.UtilFuncs.ExtractObject(Of IList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid))))(from, "UpgradeData", Nothing, Nothing, "", "")
        Return errLog
    End Function

#End Region

    Public Sub New(forModel As Model, sharedUpgrades As SharedUpgradeConfiguration)
        ' Starts with no roadmaps; they come from AddUpgrade, CopyAllData or ResolveAllReferences.
        Me.Model = forModel
        _sharedUpgs = sharedUpgrades
    End Sub

    Public Sub New(copy As ModelUpgradeConfiguration, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        Me.Model = copy.Model
        _sharedUpgs = copy._sharedUpgs
        For Each opt In copy._order
            ' The new configuration shares the copy's roadmap objects but has its own dictionary
            ' and order list.
            Me.AddUpgrade(opt, copy._upgrades(opt))
        Next
        ' The pending list is copied into a new list, so resolving one configuration does not
        ' remove entries from the other.
        If copy._upgs2Resolve IsNot Nothing Then _upgs2Resolve = New List(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid)))(copy._upgs2Resolve)
    End Sub

    Private _sharedUpgs As SharedUpgradeConfiguration
    ''' <summary>
    ''' AddUpgrade is the only writer of _upgrades and _order, so _order holds each key of _upgrades
    ''' exactly once, in first-add order.
    ''' </summary>
    Private ReadOnly _upgrades As New UIDDictionary(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption))
    Private ReadOnly _order As New List(Of ModelTechnologyOption)
    ''' <summary>Roadmaps read from an archive and not yet matched to the model's options.</summary>
    Private _upgs2Resolve As IList(Of Pair(Of Guid, IReadOnlyDateRangeMap(Of Guid)))

End Class
