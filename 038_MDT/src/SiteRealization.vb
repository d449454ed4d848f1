' Represents the simulated results for one site: it holds per-microgrid realizations, site-level
' and power-utility statistics, and statistics keyed by mission and mission function, and it can
' save and load them through an archive node. The constructor builds one microgrid realization per
' site microgrid, and later calls rely on that set already existing. SaveStatistics and
' LoadStatistics write and read the same tags in the same sequence. Mission keys are stored as
' GUIDs and mapped back to the site's objects on load. LoadPropertyEntries turns the loaded
' statistics into a tree of display entries, with one child entry per microgrid.
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Units.Conversions
Imports Common.Units.Managed
Imports Common.Util

Public Class SiteRealization
    Inherits BasicUniquelyIdentified

#Region "Member-Variables"

    ''' <summary>
    ''' These four tags are the archive keys shared by SaveStatistics and LoadStatistics; changing
    ''' one means statistics already saved under the old tag are no longer found on load.
    ''' </summary>
    Private Const SITE_STATS_TAG As String = "SiteStatistics"
    Private Const POW_UTIL_STATS_TAG As String = "PowerUtilityStatistics"
    Private Const MISSION_STATS_TAG As String = "MissionStatistics"
    Private Const MISSION_FUNC_STATS_TAG As String = "MissionFunctionStatistics"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set once by the constructor; the indexer, resource properties and mission lookups all
    ''' resolve through this site.
    ''' </summary>
    Public Property Site As Site

    ''' <summary>
    ''' Neither statistics object is created by the constructor; both stay Nothing until assigned or
    ''' read by LoadStatistics, and LoadPropertyEntries dereferences both.
    ''' </summary>
    Public Property SiteStatistics As SiteStatistics

    Public Property PowerUtilityStatistics As PowerUtilityStatistics

    Private ReadOnly _microgrids As UIDKeyedCollection(Of MicrogridRealization)
    Public ReadOnly Property MicrogridRealizations As IKeyedCollection(Of Guid, MicrogridRealization)
        Get
            Return _microgrids
        End Get
    End Property

    ''' <summary>
    ''' Looks up by the microgrid's GUID and yields Nothing when no realization has that GUID;
    ''' passing Nothing for ofMG fails on the GUID access.
    ''' </summary>
    Default Public ReadOnly Property MicrogridRealization(ByVal ofMG As Microgrid) As MicrogridRealization
        Get
            Dim value As MicrogridRealization = Nothing
            Me._microgrids.TryGetItem(ofMG.GUID, value)
            Return value
        End Get
    End Property

    ''' <summary>
    ''' Makes a hash code for this realization based on the hash codes of its components.
    ''' </summary>
    ''' <returns></returns>
    Public Function MakeRealizationHash() As Integer
        ' Folds each microgrid realization's hash into a running value in collection order, so a
        ' site with no microgrids hashes to 0.
        Dim curHash As Integer = 0
        For Each mgr In _microgrids
            curHash = Util.UtilFuncs.HashCombine(curHash, mgr.MakeRealizationHash())
        Next

        Return curHash
    End Function

    ''' <summary>
    ''' This and the following Has* properties are true as soon as any microgrid realization reports
    ''' the generator type, and false when there are no microgrid realizations.
    ''' </summary>
    Public ReadOnly Property HasRenewableGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasRenewableGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasSolarGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasSolarGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasWindGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasWindGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasHydroGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasHydroGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasFossilGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasFossilGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasDieselGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasDieselGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasPropaneGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasPropaneGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property HasNaturalGasGenerators() As Boolean
        Get
            For Each mgr In Me.MicrogridRealizations
                If mgr.HasNaturalGasGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public Sub ConvertAllResultUnits(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System)
    End Sub

    ''' <summary>
    ''' Typed as the base dictionary but filled with a UIDDictionary by the constructor and by
    ''' ResolveMissionStatistics.
    ''' </summary>
    Private _missionStats As Collections.Dictionary(Of Mission, MissionStatistics)
    Public ReadOnly Property MissionStatistics As IReadOnlyDictionary(Of Mission, MissionStatistics)
        Get
            Return _missionStats
        End Get
    End Property
    ''' <summary>
    ''' Reads and writes straight through the dictionary indexer, so a mission absent from the
    ''' dictionary follows that indexer's missing-key behaviour on get, and a set adds or replaces
    ''' the entry.
    ''' </summary>
    Public Property MissionStatistics(ByVal forM As Mission) As MissionStatistics
        Get
            Return Me._missionStats(forM)
        End Get
        Set(ByVal value As MissionStatistics)
            Me._missionStats(forM) = value
        End Set
    End Property

    Private _missionFuncStats As Collections.Dictionary(Of MissionFunction, MissionFunctionStatistics)
    Public ReadOnly Property MissionFunctionStatistics As IReadOnlyDictionary(Of MissionFunction, MissionFunctionStatistics)
        Get
            Return _missionFuncStats
        End Get
    End Property
    Public Property MissionFunctionStatistics(ByVal forMF As MissionFunction) As MissionFunctionStatistics
        Get
            Return Me._missionFuncStats(forMF)
        End Get
        Set(ByVal value As MissionFunctionStatistics)
            Me._missionFuncStats(forMF) = value
        End Set
    End Property

    ''' <summary>
    ''' The three resource properties pass through to the site's collections rather than keeping
    ''' their own.
    ''' </summary>
    Public ReadOnly Property WindResources As IReadOnlyKeyedCollection(Of Guid, WindResource)
        Get
            Return Me.Site.WindResources
        End Get
    End Property

    Public ReadOnly Property HydroResources As IReadOnlyKeyedCollection(Of Guid, HydroResource)
        Get
            Return Me.Site.HydroResources
        End Get
    End Property

    Public ReadOnly Property SolarResources As IReadOnlyKeyedCollection(Of Guid, SolarResource)
        Get
            Return Me.Site.SolarResources
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Adds the power-utility duration and operating entries first, then thermal service levels
    ''' only when the site has thermal loads. Per-load-tier values follow, then site-wide load
    ''' service only when the site has more than one microgrid. Each microgrid realization then
    ''' fills a fresh blank entry, receiving this realization as context, and that entry is attached
    ''' as a sub-property.
    ''' </summary>
    Public Overridable Sub LoadPropertyEntries(ByVal pe As PropertyEntry)
        'things common to microgrid and site

        Dim pow_util_stats As PowerUtilityStatistics = Me.PowerUtilityStatistics

        pow_util_stats.LoadUnreliableStatProperties(Me.Site.PowerUtility, Nothing,
                                                    pe, UtilFuncs.DBTOrDeployment(False) & " Durations")
        pow_util_stats.LoadOperatingPropertyEntries(pe, "Operating Statistics")

        If Me.Site.HasThermalLoads Then
            Dim thermal_stats = Me.SiteStatistics.ThermalStats
            thermal_stats.LoadServicePropertyEntries(pow_util_stats, pe, "Service Levels")
        End If

        'things particular to microgrid or site
        UtilFuncs.GetLoadProperties(pe, Me.Site.FixedLoadValues, Me.Site.UsedLoadTiers,
                                    Function(lt) Me.Site.FixedLoadValues(lt), Nothing, "Load")

        If Me.Site.Microgrids.Count > 1 Then
            Me.SiteStatistics.LoadLoadServicePropertyEntries(pow_util_stats, pe)
        End If

        For Each mgr In MicrogridRealizations
            Dim mgPrp As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
            mgr.LoadPropertyEntries(mgPrp, Me)

            pe.AddSubProperty(mgPrp)
        Next

    End Sub

    ''' <summary>
    ''' Writes site and utility statistics, then lets each microgrid realization write into the same
    ''' node, and finally the mission dictionaries. The mission dictionaries are written only when
    ''' non-empty, with their keys replaced by GUIDs through ExtractStats.
    ''' </summary>
    Public Overridable Function SaveStatistics(ByVal into As IOutputArchiveNode, Optional ByVal errLog As Log = Nothing) As Log
        Call Logging.UtilFuncs.ValidateLog(errLog)

        into.AddObject(SITE_STATS_TAG, Me.SiteStatistics)
        into.AddObject(POW_UTIL_STATS_TAG, Me.PowerUtilityStatistics)

        For Each mgr In Me._microgrids
            mgr.SaveStatistics(into, errLog)
        Next

        If Not Collections.UtilFuncs.IsNullOrEmpty(Me._missionStats) Then into.AddObject(MISSION_STATS_TAG,
                                                                                         ExtractStats(_missionStats))
        If Not Collections.UtilFuncs.IsNullOrEmpty(Me._missionFuncStats) Then into.AddObject(MISSION_FUNC_STATS_TAG,
                                                                                            ExtractStats(
                                                                                                _missionFuncStats))
        Return errLog
    End Function

    ''' <summary>
    ''' The microgrid realizations must already exist, because this loops over the current
    ''' collection and does not create any from the archive.
    ''' </summary>
    Public Overridable Function LoadStatistics(ByVal from As IInputArchiveNode,
                                               Optional ByVal errLog As Log = Nothing) As Log
        Call Logging.UtilFuncs.ValidateLog(errLog)

        Me.SiteStatistics = Serialization.UtilFuncs.ExtractObject(Of SiteStatistics)(from, SITE_STATS_TAG, Nothing, errLog,
                                                                       "Microgrid Realization",
                                                                       "No Site Statistics Recorded")
        Dim curVers As New Version(1, 1, 1025, 0)

        ' The utility statistics are read untyped so that other statistics types can be accepted.
        ' An object that is already PowerUtilityStatistics is used as is; otherwise it is wrapped,
        ' checking UnreliableOperableStatistics before IUnreliableStatistics so the operable
        ' overload is chosen when it applies. If none matches, the property stays Nothing.
        Dim tmp = Serialization.UtilFuncs.ExtractObject(from, POW_UTIL_STATS_TAG, Nothing, errLog, "Site Realization",
                                          "No Power Utility Statistics Recorded")
        Me.PowerUtilityStatistics = TryCast(tmp, PowerUtilityStatistics)

        If Me.PowerUtilityStatistics Is Nothing Then
            Dim puOS = TryCast(tmp, UnreliableOperableStatistics)
            If puOS IsNot Nothing Then
                Me.PowerUtilityStatistics = New PowerUtilityStatistics(puOS)
            Else
                Dim puS = TryCast(tmp, IUnreliableStatistics)
                If puS IsNot Nothing Then Me.PowerUtilityStatistics = New PowerUtilityStatistics(puS)
            End If
        End If

        For Each mgr In Me._microgrids
            mgr.LoadStatistics(from, errLog)
        Next

        ' A missing mission tag yields Nothing, which the resolver treats as nothing to load.
        Dim msr = Serialization.UtilFuncs.ExtractObject(Of Collections.Dictionary(Of Guid, MissionStatistics))(from,
                                                                                                 MISSION_STATS_TAG,
                                                                                                 Nothing, Nothing,
                                                                                                 "Site Realization",
                                                                                                 "No Mission Statistics Recorded")
        ResolveMissionStatistics(msr)

        Dim msfr = Serialization.UtilFuncs.ExtractObject(Of Collections.Dictionary(Of Guid, MissionFunctionStatistics))(from,
            MISSION_FUNC_STATS_TAG, Nothing, Nothing, "Site Realization", "No Mission Function Statistics Recorded")
        ResolveMissionFunctionStatistics(msfr)

        Return errLog
    End Function

    ''' <summary>
    ''' Replaces the mission dictionary only when the archive has entries; for a Nothing or empty
    ''' archive the existing dictionary, such as the constructor's empty one, is kept. Each GUID is
    ''' resolved through Site.Missions, so the site must contain every archived mission.
    ''' </summary>
    Private Sub ResolveMissionStatistics(ByVal archive As Collections.Dictionary(Of Guid, MissionStatistics))
        If archive Is Nothing OrElse archive.Count = 0 Then Exit Sub

        _missionStats = New UIDDictionary(Of Mission, MissionStatistics)(archive.Count)
        For Each stPair In archive
            Dim curMission = Me.Site.Missions(stPair.Key)
            Me._missionStats.Add(curMission, stPair.Value)
        Next
    End Sub

    ''' <summary>
    ''' Mirrors ResolveMissionStatistics for mission functions, resolving each GUID through
    ''' Site.MissionFunctions.
    ''' </summary>
    Private Sub ResolveMissionFunctionStatistics(ByVal archive As Collections.Dictionary(Of Guid, MissionFunctionStatistics))
        If archive Is Nothing OrElse archive.Count = 0 Then Exit Sub

        Me._missionFuncStats = New UIDDictionary(Of MissionFunction, MissionFunctionStatistics)(archive.Count)
        For Each stPair In archive
            Dim curMF = Me.Site.MissionFunctions(stPair.Key)
            Me._missionFuncStats.Add(curMF, stPair.Value)
        Next
    End Sub

    ''' <summary>
    ''' Re-keys a dictionary by each key's GUID so it can be archived; for example, two missions
    ''' become two GUID entries with the same statistics values. It returns Nothing for an empty
    ''' input, a case SaveStatistics avoids by checking emptiness first.
    ''' </summary>
    Private Shared Function ExtractStats(Of AssetT As IUniquelyIdentified, StatT)(ByVal dict _
        As Collections.Dictionary(Of AssetT, StatT)) As Collections.Dictionary(Of Guid, StatT)
        If dict.Count = 0 Then Return Nothing
        Dim retval As New Collections.Dictionary(Of Guid, StatT)(dict.Count)
        For Each curPair In dict
            retval.Add(curPair.Key.GUID, curPair.Value)
        Next
        Return retval
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Creates one microgrid realization per site microgrid, keyed by GUID in the realization
    ''' collection. It presizes both mission dictionaries to the site's mission and mission-function
    ''' counts, leaving them empty.
    ''' </summary>
    Public Sub New(ByVal fromSite As Site)
        MyBase.New(fromSite, True)
        Me.Site = fromSite
        Me._microgrids = New UIDKeyedCollection(Of MicrogridRealization)
        For Each mg In fromSite.Microgrids
            _microgrids.Add(New MicrogridRealization(mg))
        Next
        Me._missionStats = New UIDDictionary(Of Mission, MissionStatistics)(fromSite.Missions.Count)
        Me._missionFuncStats = New UIDDictionary(Of MissionFunction, MissionFunctionStatistics)(
            fromSite.MissionFunctions.Count)
    End Sub

#End Region

End Class
