' Holds one evaluated site-wide upgrade configuration and turns it into a tree of result entries
' for the result view. A SiteRealization built by applying this configuration's upgrades to the
' main site is cached in _realizedSite. LoadPropertyEntries reads that realization's statistics
' and adds entries in a fixed order: power utility statistics, response function groups,
' unassigned selected constraints, variable selections, metric values, dependencies, refueling,
' load, thermal and mission service, then each model configuration's microgrid and water network
' entries. When loading from an archive, Deserialize must run before ResolveAllReferences.
' Deserialize creates an empty realization and keeps the input node, and ResolveAllReferences
' later applies the upgrades and reads the statistics from that node.
Imports System.Drawing
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Util

Imports DRANONO
Imports DRANONO.ResultViewManager

Public Class SiteUpgradeConfiguration
    Inherits SOSUpgradeConfiguration
#Region "Members"
    ''' <summary>
    ''' Key under which Serialize writes the RNG state string and Deserialize reads it back.
    ''' </summary>
    Private Const RNG_STATE_TAG As String = "RNG State"
    ''' <summary>
    ''' Cached realization that several paths fill: ValidateRealizedSite on first read of
    ''' RealizedSite, Deserialize, or the copy constructor, which shares the source's instance.
    ''' </summary>
    Private _realizedSite As SiteRealization
    ''' <summary>
    ''' Holds the archive node only between Deserialize and ResolveAllReferences, which reads the
    ''' statistics from it and then clears it.
    ''' </summary>
    Private _storedNode As IInputArchiveNode = Nothing
#End Region

#Region "Properties"
    ''' <summary>
    ''' The state of the Random Number Generator when the Site Upgrade Configuration was evaluated
    ''' </summary>
    Public Property RandomNumberGeneratorState As String
    ''' <summary>
    ''' DirectCast throws InvalidCastException if the base SystemOfSystems is not a Site, so every
    ''' member that uses MainSite depends on that cast.
    ''' </summary>
    Public ReadOnly Property MainSite As Site
        Get
            Return DirectCast(SystemOfSystems, Site)
        End Get
    End Property
    ''' <summary>
    ''' The <see cref="SiteRealization"></see> that represents the latest upgrades of the main site
    ''' </summary>
    Public Property RealizedSite As SiteRealization
        Get
            ' The first read builds the realization from the current upgrades and caches it.
            ' Setting Nothing makes the next read rebuild it.
            Return ValidateRealizedSite()
        End Get
        Set(value As SiteRealization)
            _realizedSite = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Loads the entries that represents this upgrade configuration for the MDT result view
    ''' </summary>
    ''' <param name="pe"></param>
    ''' <param name="solInfo"></param>
    Public Sub LoadPropertyEntries(pe As PropertyEntry, solInfo As SolutionInfo)
        ' Reading RealizedSite here builds the realization if none exists yet, so the statistics
        ' below are never read from an empty field.
        Dim db As SiteRealization = RealizedSite
        Dim ss As SiteStatistics = db.SiteStatistics
        Dim pus As PowerUtilityStatistics = db.PowerUtilityStatistics

        ' Load values and site statistics aggregated over all time are added only when more than
        ' one model upgrade configuration exists.
        Dim multidate As Boolean = ModelUpgradeConfigs.Count > 1

        Dim ssPe As PropertyEntry = pe.AddSubProperty(MainSite.StringID & " Site Level Results")
        Dim pusPe As PropertyEntry = ssPe.AddSubProperty("Power Utility Statistics")
        pus.LoadPropertyEntries(pusPe, db)

        ' Output resulting response function values
        Dim solverResults As SolverRunInfo = solInfo?.RunInfo
        ' When solInfo is Nothing, the null-conditional gives Nothing and the whole response
        ' function section is skipped.
        If solverResults IsNot Nothing Then
            ' Tracking IUniquelyIdentified objects captures both constraints and semi-continuous variables
            Dim included As UIDHashSet(Of IUniquelyIdentified) = New UIDHashSet(Of IUniquelyIdentified)(15)
            ' First include those from specified response functions groups
            For Each respFuncGroup As ResponseFunctionGroup In solverResults.Solver.ResponseFunctionGroups
                Dim grpPe As PropertyEntry = ssPe.AddSubProperty("Group """ & respFuncGroup.StringID & """ Metrics",
                                                                 "", "Response Function Groups")
                For Each rf As ResponseFunction In respFuncGroup.ResponseFunctions
                    Dim rfCast As Constraint = TryCast(rf, Constraint)
                    ' Only selected Constraint instances are shown; other response function types
                    ' in a group are ignored.
                    If rfCast IsNot Nothing AndAlso rfCast.IsSelected Then
                        included.Add(rfCast)
                        Dim imrf As IMDTConstraint = TryCast(rfCast, IMDTConstraint)
                        If imrf IsNot Nothing Then
                            ' The entry is loaded against whichever set owns the constraint, this
                            ' one or a model configuration, so its values come from the right
                            ' place; the result is Nothing when no set owns it.
                            Dim respSet As ResponseSet = FindResponseSet(rfCast)
                            imrf.LoadPropertyEntries(respSet, grpPe, , True, KnownColor.LightGreen, KnownColor.MistyRose)
                        End If
                    End If
                Next rf
            Next respFuncGroup

            ' Second, include selected sgnfcnt variables/constraints that have not found membership in the response function group
            ' Empty group will contain any such response functions
            Dim uncatSgnfcntEnts As New UIDHashSet(Of Constraint)(15)
            ' This set's own selected constraints that no group has already shown go under
            ' "Unassigned Site Metrics", so nothing selected is shown twice here or left out.
            For Each gf As Constraint In Constraints
                If gf.IsSelected AndAlso Not included.Contains(DirectCast(gf, IUniquelyIdentified)) Then _
                    uncatSgnfcntEnts.Add(gf)
            Next gf
            If uncatSgnfcntEnts.Count > 0 Then
                Dim uncatPe As PropertyEntry = ssPe.AddSubProperty("Unassigned Site Metrics", "", "Metric Values")
                For Each sgnfcntEnt As Constraint In uncatSgnfcntEnts
                    Dim imrf As IMDTConstraint = TryCast(sgnfcntEnt, IMDTConstraint)
                    If imrf IsNot Nothing Then _
                        imrf.LoadPropertyEntries(Me, uncatPe, , True, KnownColor.LightGreen, KnownColor.MistyRose)
                Next sgnfcntEnt
            End If
        End If

        ' Output Variable Values
        For Each kvp As KeyValuePair(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) In Upgrades
            ' Only the first entry of each date range map is shown, and that suboption's notes are
            ' converted to HTML for the description.
            pe.AddSubProperty(
                    kvp.Key.StringID, kvp.Value.First.Value,
                    "Variable Selections", , , Common.Util.UtilFuncs.HTMLify(kvp.Value.First.Value.Notes, True))
        Next kvp
        ' Every constraint of this set is listed again under "Metric Values", whether selected or
        ' not. DirectCast throws if one does not implement IMDTConstraint.
        For Each sgnfcntEnt As Constraint In Constraints
            DirectCast(sgnfcntEnt, IMDTConstraint).LoadPropertyEntries(Me, ssPe, "Metric Values",
                                        True, KnownColor.LightGreen, KnownColor.MistyRose)
        Next sgnfcntEnt

        ' Output Response functions for site-level which have input dependencies
        For Each depn As SuboptionDependency In SuboptionDependencies
            Dim res As Response = [Response](depn)
            Dim firstResPair = res.PeriodValues.First
            Dim resValue As Double = firstResPair.Value
            ' This flag decides the entry's text, colour and description: "Satisfied" in green
            ' with the plain description, or "Unsatisfied" in pink with the HTML violation
            ' analysis. Analyze runs in both cases.
            Dim fullySatisfied As Boolean = depn.IsFullyFeasible(res, True)

            Dim dependStyle As PropertyStyle = New PropertyStyle("", depn.PreferredFormat,
                    If(fullySatisfied, System.Drawing.Color.LightGreen, System.Drawing.Color.MistyRose),
                    depn.Units)

            Dim satisfyStr As String = If(fullySatisfied, "Satisfied", "Unsatisfied")
            Dim violationAnalysis As SuboptionDependency.ViolationAnalysis = depn.Analyze(Me)
            Dim depnDescStr As String = If(fullySatisfied, depn.Describe(), violationAnalysis.ToHTMLString())
            pe.AddSubProperty(depn.StringID, satisfyStr, "Dependencies", , dependStyle, depnDescStr)
        Next depn

        ' Refueler statistics are added only for fuels the site actually has generators for, and
        ' the null-conditional skips them when the statistics object is absent.
        If db.HasDieselGenerators Then
            ' Diesel Refueler statistics
            ss.DieselRefuelerStats?.LoadPropertyEntries(db.PowerUtilityStatistics, ssPe, "Diesel Refueling Statistics")
        End If

        If db.HasPropaneGenerators Then
            ' Propane Refueler statistics
            ss.PropaneRefuelerStats?.LoadPropertyEntries(db.PowerUtilityStatistics, ssPe, "Propane Refueling Statistics")
        End If

        If multidate Then
            ' Output Load Values
            UtilFuncs.GetLoadProperties(ssPe, db.Site.FixedLoadValues, db.Site.UsedLoadTiers, Function(lt As LoadTier) db.Site.FixedLoadValues(lt), , "Load")

            ' Output LoadService
            ss.LoadLoadServicePropertyEntries(db.PowerUtilityStatistics, ssPe)
        End If

        ' The thermal section is added only when the realized site has at least one thermal load.
        If db.Site.ThermalLoads.Count > 0 Then
            ' Output Thermal Load Service
            ss.ThermalStats.LoadServicePropertyEntries(db.PowerUtilityStatistics, ssPe, "Thermal Load Service")
        End If

        ' Output Mission Service
        GetAllMissionServiceProperties(db.MissionStatistics, db.PowerUtilityStatistics, ssPe, "Mission Service")
        GetAllMissionFunctionServiceProperties(db.MissionFunctionStatistics, db.PowerUtilityStatistics, ssPe, "Mission Function Service")

        If multidate Then
            ' Output Power Utility statistics for site level, aggregated over all time
            ss.LoadPropertyEntries(ssPe, pus)
        End If

        ' For microgrids and water networks load the info at the site level
        For Each muc As ModelUpgradeConfiguration In ModelUpgradeConfigs.Values
            ' Each model configuration's microgrid and water network entries are attached to the
            ' top-level entry pe, not to the site-level entry.
            UtilFuncs.LoadMicrogridUpgradeConfigurationPropertyEntries(muc, pe, Me)
            UtilFuncs.LoadWaterNetworkUpgradeConfigurationPropertyEntries(muc, pe, Me)
        Next muc
    End Sub

    Public ReadOnly Property IsEvaluated As Boolean
        Get
            ' Reads the field directly, so it never builds a realization. If _realizedSite has
            ' not been set by the copy constructor, Deserialize or RealizedSite, it returns False.
            Return _realizedSite?.SiteStatistics IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' Uses the field directly, so no realization is built here; it must already exist.
    ''' </summary>
    Public Sub ConvertAllResultUnits(fromSys As Units.Managed.System, toSys As Units.Managed.System)
        _realizedSite.ConvertAllResultUnits(fromSys, toSys)
    End Sub
    ''' <summary>
    ''' Goes through the copy constructor, so the clone shares this instance's realization object.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As ResponseSet
        Return New SiteUpgradeConfiguration(Me, copyUID)
    End Function

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' Base data goes first, then the realization's statistics, then the RNG state under its
        ' tag.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        _realizedSite.SaveStatistics(into)
        into.AddString(RNG_STATE_TAG, RandomNumberGeneratorState)
        Return errLog
    End Function
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' On Deserialize, we create a new realized site
        _realizedSite = New SiteRealization(MainSite)

        ' Store the InputArchiveNode for statistics
        _storedNode = from

        ' A missing RNG state tag yields String.Empty, and any problem is logged under the label
        ' "Solution " followed by the evaluation number.
        RandomNumberGeneratorState = Common.Serialization.UtilFuncs.ExtractString(from, RNG_STATE_TAG, String.Empty, errLog, "Solution " & EvaluationNumber)

        Return errLog
    End Function
    Public Overrides Sub ResolveAllReferences()
        ' The base references are resolved before the upgrades are applied, and the statistics are
        ' loaded into the fresh realization only after the upgrades are applied.
        MyBase.ResolveAllReferences()
        ' Apply Upgrades
        UtilFuncs.ApplyUpgrades(Me, _realizedSite)
        ' Load statistics
        _realizedSite.LoadStatistics(_storedNode, New Common.Logging.Log)
        ' Reset the node as it is not needed anymore
        _storedNode = Nothing
    End Sub
    ''' <summary>
    ''' Adds nothing when the dictionary is Nothing or empty; otherwise it adds one child per
    ''' mission under a single heading.
    ''' </summary>
    Private Sub GetAllMissionServiceProperties(mStats As IReadOnlyDictionary(Of Mission, MissionStatistics),
                                               puStats As UnreliableStatistics, pe As PropertyEntry,
                                               Optional ssName As String = "Mission Service Levels")
        If Not mStats.IsNullOrEmpty() Then
            Dim ssPe As PropertyEntry = pe.AddSubProperty(ssName)
            For Each kvp As KeyValuePair(Of Mission, MissionStatistics) In mStats
                Dim mPe As PropertyEntry = ssPe.AddSubProperty(kvp.Key.StringID)
                kvp.Value.LoadPropertyEntries(puStats, mPe, "Mission")
            Next kvp
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as the mission version, keyed by mission function.
    ''' </summary>
    Private Sub GetAllMissionFunctionServiceProperties(mStats As IReadOnlyDictionary(Of MissionFunction, MissionFunctionStatistics),
                                                       puStats As UnreliableStatistics, pe As PropertyEntry,
                                                       Optional ssName As String = "Mission Function Service Levels")
        If Not mStats.IsNullOrEmpty() Then
            Dim ssPe As PropertyEntry = pe.AddSubProperty(ssName)
            For Each kvp As KeyValuePair(Of MissionFunction, MissionFunctionStatistics) In mStats
                Dim mPe As PropertyEntry = ssPe.AddSubProperty(kvp.Key.StringID)
                kvp.Value.LoadPropertyEntries(puStats, mPe, "Mission Function")
            Next kvp
        End If
    End Sub
    ''' <summary>
    ''' Matches by reference identity: this set's own constraints are checked first, then each model
    ''' configuration's in turn. It returns Nothing when no set holds the function.
    ''' </summary>
    Private Function FindResponseSet(respFunc As ResponseFunction) As ResponseSet
        For Each rf As Constraint In Constraints
            If rf Is respFunc Then Return Me
        Next rf
        For Each kvp As ModelUpgradeConfiguration In ModelUpgradeConfigs.Values
            For Each rf As Constraint In kvp.Constraints
                If rf Is respFunc Then Return kvp
            Next rf
        Next kvp
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds the realization from this configuration and MainSite only when none is cached; later
    ''' calls return the same instance.
    ''' </summary>
    Private Function ValidateRealizedSite() As SiteRealization
        If _realizedSite Is Nothing Then
            _realizedSite = UtilFuncs.ApplyUpgrades(Me, MainSite)
        End If
        Return _realizedSite
    End Function
#End Region

#Region "Constructors"
    Public Sub New(mainSite As Site)
        MyBase.New(mainSite)
    End Sub
    Public Sub New(copy As SiteUpgradeConfiguration, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        ' SiteRealization is a reference type, so the copy shares one realization: converting
        ' units through either object changes both.
        _realizedSite = copy._realizedSite
    End Sub
#End Region

End Class
