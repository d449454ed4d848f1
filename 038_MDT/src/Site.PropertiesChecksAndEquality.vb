' Provides the site's aggregate queries over its microgrids, resources, missions and dependencies,
' along with its validation, note scanning, equality and clearing logic. Most aggregate properties
' walk myMicrogrids and either stop at the first match or combine one value from each microgrid.
' Validation and note-scanning entry points call the base class first and then pass one shared Log
' to every narrower check, so all entries end up in a single log. Each Check method reads a stored
' cost field and passes it to its matching Test method. The three equality paths differ only in
' how nested items are matched: through an ID map, through a comparer that ignores GUIDs, or
' through plain item equality.
Imports System.ComponentModel
Imports System.Numerics

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Tuples
Imports Common.Util

Partial Public Class Site
    Inherits DRANONO.SystemOfSystems

#Region "Fields"

#End Region ' Fields

#Region "Properties"

#Region "Temp Properties"

    ''' <summary>
    ''' Decides whether option names must carry more context because some short name is used twice.
    ''' The answer is cached in FullNames, which is tested with Is Nothing and read through .Value.
    ''' Only the first read scans. Each later read returns the cached answer without scanning again.
    ''' </summary>
    Public ReadOnly Property NeedFullOptionNames As Boolean
        Get
            ' An unset cache means no scan has run yet. Either branch below writes FullNames
            ' before it returns, so the full scan runs at most once per cached value.
            If FullNames Is Nothing Then

                'Useful Data and iteration control
                Dim allIDs As New HashSet(Of String)(24)

                ' The same allIDs set is passed to every check for every microgrid. A name
                ' recorded while checking one collection is therefore visible to every later
                ' check, across component kinds and across microgrids.
                For Each m In Me.myMicrogrids
                    ' The checks run in a fixed order, and the first one that reports a duplicate
                    ' sets the cache and returns True. Later collections are then never visited,
                    ' so allIDs may stay partly filled.
                    If TestDuplicateName(Of Switch)(m.Switches, allIDs) Then
                        FullNames = True
                        Return True
                    End If
                    If TestDuplicateName(Of Transformer)(m.Transformers, allIDs) Then
                        FullNames = True
                        Return True
                    End If
                    If TestDuplicateName(Of DieselTank)(m.DieselTanks, allIDs) Then
                        FullNames = True
                        Return True
                    End If
                    If TestDuplicateName(Of PropaneTank)(m.PropaneTanks, allIDs) Then
                        FullNames = True
                        Return True
                    End If
                    If TestDuplicateName(Of Line)(m.Lines, allIDs) Then
                        FullNames = True
                        Return True
                    End If
                    ' Generators, storage and inverters hang off the microgrid's busses rather
                    ' than the microgrid itself. Each bus is checked in turn against the same
                    ' shared set.
                    For Each b In m.Busses
                        If TestDuplicateName(Of DieselGenerator)(b.DieselGenerators, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of PropaneGenerator)(b.PropaneGenerators, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of NaturalGasGenerator)(b.NaturalGasGenerators, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of SolarGenerator)(b.SolarGenerators, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of WindGenerator)(b.WindGenerators, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of HydroGenerator)(b.HydroGenerators, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of Battery)(b.Batteries, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of UninterruptiblePowerSupply)(b.UninterruptiblePowerSupplies, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                        If TestDuplicateName(Of Inverter)(b.Inverters, allIDs) Then
                            FullNames = True
                            Return True
                        End If
                    Next

                    ' A design option with EnumeratedSize of 1 or less is skipped and never added
                    ' to allIDs, so it cannot cause a clash. For example, two microgrids that each
                    ' have an option with StringID "A" and size 2 return True on the second one;
                    ' with size 1, neither is recorded.
                    For Each mgDesOp In m.DesignOptions
                        If mgDesOp.EnumeratedSize > 1 Then
                            If allIDs.Contains(mgDesOp.StringID) Then
                                FullNames = True
                                Return True
                            Else
                                allIDs.Add(mgDesOp.StringID)
                            End If
                        End If
                    Next
                Next
                ' This is reached only when no check found a duplicate, including when there are
                ' no microgrids at all. In that case False is cached.
                FullNames = False
                Return False
            Else
                Return FullNames.Value
            End If
        End Get
    End Property

#End Region 'Temp Properties

#Region "Load Info"

#Region "Thermal Loads"

    Public ReadOnly Property ThermalLoads As IReadOnlyKeyedCollection(Of Guid, ThermalLoad)
        Get
            ' Gathers the thermal loads of every microgrid into one keyed view. The lambda picks
            ' each microgrid's ThermalLoads collection for GetMicrogridItems.
            Return GetMicrogridItems(Of ThermalLoad)(Function(m) m.ThermalLoads)
        End Get
    End Property


#End Region ' Thermal Loads

    ''' <summary> Gets the aggregated fixed load profile
    '''           loads of all tiers on this site. </summary>
    Public ReadOnly Property AggregatedFixedLoadProfile As Dictionary(Of Double, Double)
        Get
            ' The profile is recomputed from this site's LoadSections on every read, so callers
            ' that need it more than once should keep the result.
            Return UtilFuncs.ComputeAggregatedLoadProfile(Me.LoadSections)
        End Get
    End Property

    ''' <summary> Gets the aggregated fixed load profile
    '''           loads of all tiers on this site for the given
    '''           tier. </summary>
    Public ReadOnly Property AggregatedFixedLoadProfile(ofTier As LoadTier) As Dictionary(Of Double, Double)
        Get
            ' Same computation as the parameterless overload, but the tier is passed through so
            ' only sections of that tier contribute.
            Return UtilFuncs.ComputeAggregatedLoadProfile(Me.LoadSections, ofTier)
        End Get
    End Property

    ''' <summary> Gets the <see cref="Tuple"/> containing the minimum, maximum, and
    '''           mean values of average fixed load values for this site
    '''           or said Double.NaN for any of these values if there
    '''           are no loads of the given type on this site. </summary>
    <Description("The statistics (min, max, average) of all fixed loads on all microgrids of this site aggregated over all tiers.")>
    Public ReadOnly Property FixedLoadValues As Tuple(Of Double, Double, Double)
        Get
            ' Statistics are recomputed from the site's LoadSections on each access. Nothing is
            ' cached here.
            Return UtilFuncs.ComputeLoadStats(Me.LoadSections)
        End Get
    End Property

    ''' <summary> Gets the <see cref="Tuple"/> containing the minimum, maximum, and
    '''           mean values of average fixed load values for this site
    '''           or said Double.NaN for any of these values if there
    '''           are no loads of the given type on this site. </summary>
    Public ReadOnly Property FixedLoadValues(ofTier As LoadTier) As Tuple(Of Double, Double, Double)
        Get
            Return UtilFuncs.ComputeLoadStats(Me.LoadSections, ofTier)
        End Get
    End Property

    ''' <summary>
    ''' Returns True as soon as any microgrid has at least one thermal load. It returns False when
    ''' there are no microgrids.
    ''' </summary>
    Public ReadOnly Property HasThermalLoads As Boolean
        Get
            For Each m In Me.myMicrogrids
                If m.ThermalLoads.Count > 0 Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Short-circuits on the first microgrid that reports a load of the tier. An empty site yields
    ''' False.
    ''' </summary>
    Public ReadOnly Property HasLoadOfType(tier As LoadTier) As Boolean
        Get
            For Each mg In Me.myMicrogrids
                If mg.HasLoadOfType(tier) Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary> Gets the load tiers used by at least one load of one
    '''           microgrid in this site. </summary>
    Public ReadOnly Property UsedLoadTiers As IReadOnlyCollection(Of LoadTier)
        Get
            ' Without a driver instance there is no tier list to size the set from, so the caller
            ' gets Nothing instead of an empty collection.
            If Driver.INSTANCE Is Nothing Then Return Nothing
            ' The capacity is sized to the number of tiers the driver knows about. The UID-keyed
            ' set stops a tier that several microgrids use from appearing twice.
            Dim result As New UIDHashSet(Of LoadTier)(Driver.INSTANCE.LoadTiers.Count)
            For Each mg In Me.myMicrogrids
                ' GetUsedLoadTiers adds into the shared result set for each microgrid, so the set
                ' is filled as the loop runs.
                GetUsedLoadTiers(mg.LoadSections, result)
            Next
            Return result
        End Get
    End Property

#End Region

    ''' <summary> Gets the <see cref="PowerUtility"/> that supplies
    '''           power to this site. </summary>
    Public ReadOnly Property PowerUtility As PowerUtility
        Get
            Return _utility
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            ' The type name is built by the shared helper, which is given this instance and the
            ' string "Name".
            Return Common.Util.UtilFuncs.GetTypeName(Of Site)(Me, "Name")
        End Get
    End Property

    ''' <summary> All Microgrids within this site.</summary>
    Public ReadOnly Property Microgrids As IKeyedCollectionWithUndo(Of Guid, Microgrid)
        Get
            ' Returns the live collection field, not a copy. Adding or removing through this
            ' property changes the site itself.
            Return myMicrogrids
        End Get
    End Property

    ''' <summary>
    ''' True once any microgrid reports fragility. False for a site with no microgrids.
    ''' </summary>
    Public ReadOnly Property HasAnyFragility As Boolean
        Get
            For Each m In Me.myMicrogrids
                If m.HasAnyFragility Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True once any microgrid reports failure modes. False for a site with no microgrids.
    ''' </summary>
    Public ReadOnly Property HasAnyFailureModes As Boolean
        Get
            For Each m In Me.myMicrogrids
                If m.HasAnyFailureModes Then Return True
            Next
            Return False
        End Get
    End Property

#Region "Resources"

    ''' <summary> Gets the <see cref="IKeyedCollectionWithUndo(Of Guid, WindResource)"/>
    '''           containing all <see cref="WindResource"/> Instances in the Simulation.. </summary>
    '''<remarks> Used to access this class's wind Resources List. </remarks>
    Public ReadOnly Property WindResources As IKeyedCollectionWithUndo(Of Guid, WindResource)
        Get
            ' Hands out the site's own collection, so edits made through it act on the site's wind
            ' resources directly. The hydro and solar properties below do the same.
            Return myWindResources
        End Get
    End Property

    ''' <summary> Gets the <see cref="IKeyedCollectionWithUndo(Of Guid, HydroResource)"/>
    '''           containing all <see cref="HydroResource"/> Instances in the Simulation.. </summary>
    '''<remarks> Used to access this class's Hydro Resources List. </remarks>
    Public ReadOnly Property HydroResources As IKeyedCollectionWithUndo(Of Guid, HydroResource)
        Get
            Return myHydroResources
        End Get
    End Property

    ''' <summary> Gets the <see cref="IKeyedCollectionWithUndo(Of Guid, SolarResource)"/>
    '''           containing all <see cref="SolarResource"/> Instances in the Simulation.. </summary>
    '''<remarks> Used to access this class's Solar Resources List. </remarks>
    Public ReadOnly Property SolarResources As IKeyedCollectionWithUndo(Of Guid, SolarResource)
        Get
            Return mySolarResources
        End Get
    End Property

#End Region

    ''' <summary> All Missions within this site.</summary>
    Public ReadOnly Property Missions As IKeyedCollectionWithUndo(Of Guid, Mission)
        Get
            Return myMissions
        End Get
    End Property

    ''' <summary> All MissionFunctions within this site.</summary>
    Public ReadOnly Property MissionFunctions As IKeyedCollectionWithUndo(Of Guid, MissionFunction)
        Get
            Return myMissionFuncs
        End Get
    End Property

    ''' <summary> All NecessitationDependencies within this site.</summary>
    Public ReadOnly Property NecessitationDependencies As IKeyedCollectionWithUndo(Of Guid, SiteNecessitationDependency)
        Get
            Return myNecDeps
        End Get
    End Property

    ''' <summary> Gets the site node groups of this site. </summary>
    '''<remarks> Gets the <see cref="IKeyedCollectionWithUndo(Of Guid, SiteNodeGroup)"/>
    '''           containing all <see cref="SiteNodeGroup"/> Instances in the Site.. </remarks>
    Public ReadOnly Property NodeGroups As IKeyedCollectionWithUndo(Of Guid, SiteNodeGroup)
        Get
            Return myGroups
        End Get
    End Property

#End Region

#Region "Methods"

#Region "Other"

    ''' <summary>
    ''' Multiplies the search-space sizes of the microgrids. BigInteger keeps the product from
    ''' overflowing when many large sizes combine.
    ''' </summary>
    Public Overridable Overloads Function ComputeSizeOfSearchSpace() As BigInteger
        ' A site with no microgrids has no search space, so the answer is 0 and not the
        ' multiplicative identity 1.
        If myMicrogrids.Count = 0 Then Return 0
        Dim result As BigInteger = 1
        For Each m In myMicrogrids
            Dim mSize As BigInteger = m.ComputeSizeOfSearchSpace()
            ' A microgrid whose size is 0 or less is skipped, so it acts as a factor of 1. For
            ' example, sizes 3, 0 and 4 give 12; if every microgrid reports 0, the result is 1.
            If mSize > 0 Then result *= mSize
        Next
        Return result
    End Function

#End Region 'Other

#Region "Reporting"

#Region "GetRegistries"

    ''' <summary>
    ''' The base prototypes are added first and this class's prototypes are appended after them, so
    ''' the list keeps base-to-derived order.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' This is Shared because registration happens per type rather than per instance. The base
    ''' entries are registered before the site's own entries in the same registry.
    ''' </summary>
    Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        DRANONO.SystemOfSystems.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

#End Region 'GetRegistries

#Region "Checks - Singular"

#Region "Site"

    Public Overrides Function CheckHasModels(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The test reads MyBase.Models. When it is empty, an entry is logged whose text argument
        ' is the site's type-and-ID string with its first character uppercased.
        If MyBase.Models.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_MGS, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper())
        Return errLog
    End Function

#Region "Econ"

    ''' <summary>
    ''' The check reads the stored field. The Test method beside it takes the value as a parameter,
    ''' so a candidate value can be validated before it is assigned.
    ''' </summary>
    Public Overridable Function CheckDieselFuelCost(Optional errLog As Log = Nothing) As Log
        Return TestDieselFuelCost(_dieselFuelCost, errLog)
    End Function

    Public Overridable Function TestDieselFuelCost(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Only strictly negative values are logged, so zero passes. NaN also passes, because any
        ' comparison with NaN is False. The same rule holds for every cost and charge test below.
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.DIESEL_COST_LT_0, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper())
        Return errLog
    End Function

    Public Overridable Function CheckDieselDeliveryCharge(Optional errLog As Log = Nothing) As Log
        Return TestDieselDeliveryCharge(_dieselDeliveryCharge, errLog)
    End Function

    ''' <summary>
    ''' Works the same way as TestDieselFuelCost, but logs the delivery-charge entry.
    ''' </summary>
    Public Overridable Function TestDieselDeliveryCharge(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.DIESEL_DEL_CHG_LT_0, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper())
        Return errLog
    End Function

    Public Overridable Function CheckPropaneFuelCost(Optional errLog As Log = Nothing) As Log
        Return TestPropaneFuelCost(_propaneFuelCost, errLog)
    End Function

    ''' <summary>
    ''' Works the same way as the diesel tests, but logs the propane fuel-cost entry.
    ''' </summary>
    Public Overridable Function TestPropaneFuelCost(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.PROPANE_COST_LT_0, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper())
        Return errLog
    End Function

    Public Overridable Function CheckPropaneDeliveryCharge(Optional errLog As Log = Nothing) As Log
        Return TestPropaneDeliveryCharge(_propaneDeliveryCharge, errLog)
    End Function

    ''' <summary>
    ''' Works the same way as the other cost tests, but logs the propane delivery-charge entry.
    ''' </summary>
    Public Overridable Function TestPropaneDeliveryCharge(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.PROPANE_DEL_CHG_LT_0, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper())
        Return errLog
    End Function

    Public Overridable Function CheckNaturalGasCost(Optional errLog As Log = Nothing) As Log
        Return TestNaturalGasCost(_natGasCost, errLog)
    End Function

    ''' <summary>
    ''' Works the same way as the other cost tests, but logs the natural-gas cost entry.
    ''' </summary>
    Public Overridable Function TestNaturalGasCost(potential As Double, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If potential < 0 Then LOGENTMGR.AddEntryIf(ERRS.NAT_GAS_COST_LT_0, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper())
        Return errLog
    End Function

#End Region 'Econ

#End Region 'Site

#End Region 'Checks - Singular

#Region "Checks - Plural"

#Region "Checks - Notes"


    Public Overridable Function CheckDependencyNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        ' The CType to IEnumerable(Of SiteNecessitationDependency) fixes the element type given to
        ' the generic note checker. The note-check methods below use the same pattern for their
        ' own collections.
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(myNecDeps, IEnumerable(Of SiteNecessitationDependency)),
                                  toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckSiteNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Me.CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function


    Public Overridable Function CheckMicrogridNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        ' Scans the notes of the base class's Models, cast to microgrids, rather than
        ' myMicrogrids.
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(Me.Models, IEnumerable(Of Microgrid)),
                                  toDoLog, ignoreCase)
    End Function


    Public Overridable Function CheckSolarResourceNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(mySolarResources, IEnumerable(Of SolarResource)),
                                  toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckWindResourceNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(myWindResources, IEnumerable(Of WindResource)),
                                  toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckHydroResourceNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(myHydroResources, IEnumerable(Of HydroResource)),
                                  toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckMissionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(Missions, IEnumerable(Of Mission)),
                                  toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckMissionFunctionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(MissionFunctions, IEnumerable(Of MissionFunction)),
                                  toDoLog, ignoreCase)
    End Function

    Public Overridable Function CheckNodeGroupNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(CType(myGroups, IEnumerable(Of SiteNodeGroup)), toDoLog, ignoreCase)
    End Function

    Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        CheckMicrogridNotesForToDos(toDoLog, ignoreCase)
        ' The power utility is optional here. Its notes are scanned only when one is set.
        If _utility IsNot Nothing Then
            _utility.CheckNotesForToDos(toDoLog, ignoreCase)
        End If
        CheckWindResourceNotesForToDos(toDoLog, ignoreCase)
        CheckHydroResourceNotesForToDos(toDoLog, ignoreCase)
        CheckSolarResourceNotesForToDos(toDoLog, ignoreCase)
        CheckMissionNotesForToDos(toDoLog, ignoreCase)
        CheckMissionFunctionNotesForToDos(toDoLog, ignoreCase)
        CheckNodeGroupNotesForToDos(toDoLog, ignoreCase)
        CheckDependencyNotesForToDos(toDoLog, ignoreCase)
        Return toDoLog
    End Function

#End Region 'Checks - Notes

#Region "Checks - Plural"

    Public Overridable Function CheckNodeGroups(Optional errLog As Log = Nothing) As Log
        ' Node groups are verified through the shared entity helper. The Nothing third argument is
        ' passed through unchanged.
        Return Common.Entities.UtilFuncs.VerifyEntities(myGroups, errLog, Nothing)
    End Function

#End Region 'Checks - Plural

#Region "Verify Usability"


    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        ' As with the note scan, the base result is taken as the log, and every later check adds
        ' to that same instance without reassigning it.
        errLog = MyBase.VerifyUsability(errLog)
        If _utility IsNot Nothing Then _utility.VerifyUsability(errLog)
        ' Verifies the six resource, mission and dependency collections in one call, in the order
        ' given, into the shared log.
        Common.Entities.UtilFuncs.VerifyEntities(errLog, myWindResources, mySolarResources, myHydroResources,
                       myMissions, myMissionFuncs, myNecDeps)
        CheckNodeGroups(errLog)

        ' The cost and charge checks run last, each through its Check/Test pair, so their entries
        ' follow the entity entries in the log.
        CheckDieselDeliveryCharge(errLog)
        CheckDieselFuelCost(errLog)
        CheckPropaneDeliveryCharge(errLog)
        CheckPropaneFuelCost(errLog)
        CheckNaturalGasCost(errLog)
        Return errLog
    End Function

#End Region 'Verify Usability

#End Region 'Checks

#End Region 'Reporting

#Region "Cloning"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Delegates to the copy constructor. copyUID is passed through to choose whether the copy
        ' keeps this site's unique ID.
        Return New Site(Me, copyUID)
    End Function


    ''' <summary>
    ''' Identity returns at once. Any other Site is compared through the = operator, so this method
    ''' and the operator always agree, and a non-Site argument gives False.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As Site = TryCast(obj, Site)
        Return other IsNot Nothing AndAlso Me = other
    End Function

    ''' <summary>
    ''' This variant compares nested items through idMap, so entities whose GUIDs differ but are
    ''' mapped to each other can still match. The base comparison runs first and stops early on a
    ''' mismatch.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim o As Site = TryCast(other, Site)
        If o Is Nothing Then Return False
        If Not MyBase.Equals(o, idMap) Then Return False
        ' The five cost fields are compared exactly, with no tolerance. The utility is compared
        ' with the <> operator instead of the ID map.
        If o._dieselDeliveryCharge <> Me._dieselDeliveryCharge OrElse
            o._dieselFuelCost <> Me._dieselFuelCost OrElse
            o._propaneDeliveryCharge <> Me._propaneDeliveryCharge OrElse
            o._propaneFuelCost <> Me._propaneFuelCost OrElse
            o._natGasCost <> Me._natGasCost OrElse
            o._utility <> Me._utility Then Return False

        ' AndAlso stops at the first collection that differs. Each call gets the ID map and the
        ' flag True.
        Return Common.Entities.UtilFuncs.ItemListEquality(myWindResources, o.myWindResources, idMap, True) AndAlso
             Common.Entities.UtilFuncs.ItemListEquality(mySolarResources, o.mySolarResources, idMap, True) AndAlso
             Common.Entities.UtilFuncs.ItemListEquality(myHydroResources, o.myHydroResources, idMap, True) AndAlso
             Common.Entities.UtilFuncs.ItemListEquality(myMissions, o.myMissions, idMap, True) AndAlso
             Common.Entities.UtilFuncs.ItemListEquality(myMissionFuncs, o.myMissionFuncs, idMap, True) AndAlso
             Common.Entities.UtilFuncs.ItemListEquality(myNecDeps, o.myNecDeps, idMap, True)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim o As Site = TryCast(other, Site)
        If o Is Nothing Then Return False
        ' The utility check is arranged around nulls. When the other site has no utility, the two
        ' count as equal only if this site has none either; otherwise the other site's utility
        ' does the NonGUIDEquals comparison.
        If Not MyBase.NonGUIDEquals(o) OrElse
             o._dieselDeliveryCharge <> Me._dieselDeliveryCharge OrElse
             o._dieselFuelCost <> Me._dieselFuelCost OrElse
             o._propaneDeliveryCharge <> Me._propaneDeliveryCharge OrElse
             o._propaneFuelCost <> Me._propaneFuelCost OrElse
             o._natGasCost <> Me._natGasCost OrElse
             If(o._utility Is Nothing, Me._utility IsNot Nothing, Not o._utility.NonGUIDEquals(Me._utility)) Then Return False

        ' Each collection pair is compared with a comparer that ignores GUIDs, so two sites built
        ' separately with the same contents can be equal.
        Return Common.Collections.UtilFuncs.ItemListEquality(myWindResources, o.myWindResources, IUniquelyIdentified.NonGUIDComparer(Of WindResource).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(mySolarResources, o.mySolarResources, IUniquelyIdentified.NonGUIDComparer(Of SolarResource).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(myHydroResources, o.myHydroResources, IUniquelyIdentified.NonGUIDComparer(Of HydroResource).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(myMissions, o.myMissions, IUniquelyIdentified.NonGUIDComparer(Of Mission).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(myMissionFuncs, o.myMissionFuncs, IUniquelyIdentified.NonGUIDComparer(Of MissionFunction).INSTANCE) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(myNecDeps, o.myNecDeps, IUniquelyIdentified.NonGUIDComparer(Of SiteNecessitationDependency).INSTANCE)
    End Function


    Public Shared Overloads Operator =(o1 As Site, o2 As Site) As Boolean
        ' Reference identity, including both operands being Nothing, is equal without comparing
        ' any fields.
        If o1 Is o2 Then Return True
        ' The casts send the comparison to the base class's operator, so inherited state is
        ' checked before the site's own fields.
        If Not CType(o1, DRANONO.SystemOfSystems) = CType(o2, DRANONO.SystemOfSystems) Then Return False

        ' The cost fields must match exactly. The utility goes through EqualsMaybeNull, which is
        ' given Nothing as its last argument, so a missing utility on either side is passed to
        ' that helper rather than dereferenced here.
        If o1._dieselDeliveryCharge <> o2._dieselDeliveryCharge OrElse
            o1._dieselFuelCost <> o2._dieselFuelCost OrElse
            o1._propaneDeliveryCharge <> o2._propaneDeliveryCharge OrElse
            o1._propaneFuelCost <> o2._propaneFuelCost OrElse
            o1._natGasCost <> o2._natGasCost OrElse
            Not Common.Util.UtilFuncs.EqualsMaybeNull(o1._utility, o2._utility, Nothing) Then Return False

        ' The collections are compared with a Nothing comparer argument, and AndAlso stops at the
        ' first list that differs.
        Return Common.Collections.UtilFuncs.ItemListEquality(o1.myWindResources, o2.myWindResources, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.mySolarResources, o2.mySolarResources, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myHydroResources, o2.myHydroResources, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myMissions, o2.myMissions, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myMissionFuncs, o2.myMissionFuncs, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myNecDeps, o2.myNecDeps, Nothing)
    End Operator
    Public Shared Overloads Operator <>(o1 As Site, o2 As Site) As Boolean
        ' Defined as the exact negation of =, so the two operators can never disagree.
        Return Not o1 = o2
    End Operator

#End Region 'Cloning

#Region "Clear"

    ''' <summary>
    ''' The base data is cleared first. Then each of the site's eight collections is emptied through
    ''' the detaching helper instead of a plain Clear.
    ''' </summary>
    Public Overrides Sub ClearAllData()
        MyBase.ClearAllData()
        UtilFuncs.ClearListWithDetach(myMicrogrids)
        UtilFuncs.ClearListWithDetach(myGroups)
        UtilFuncs.ClearListWithDetach(myNecDeps)
        UtilFuncs.ClearListWithDetach(myMissions)
        UtilFuncs.ClearListWithDetach(myMissionFuncs)
        UtilFuncs.ClearListWithDetach(myWindResources)
        UtilFuncs.ClearListWithDetach(mySolarResources)
        UtilFuncs.ClearListWithDetach(myHydroResources)

    End Sub

#End Region 'Clear

    ''' <summary>
    ''' Starts at -1, so a site with no microgrids reports -1. For example, microgrid maxima of 2
    ''' and 5 give 5.
    ''' </summary>
    Public ReadOnly Property MaxLoadTierPriority As Integer
        Get
            Dim maxTier = -1
            For Each mg In Microgrids
                Dim newMaxTier = mg.MaxLoadTierPriority
                If newMaxTier > maxTier Then maxTier = newMaxTier
            Next
            Return maxTier
        End Get
    End Property
    ''' <summary>
    ''' Starts at Integer.MaxValue, so a site with no microgrids reports that value. For example,
    ''' per-microgrid values of 3 and 1 give 1. Each microgrid's value is taken as it reports it.
    ''' </summary>
    Public ReadOnly Property MinNonZeroTierPriority As Integer
        Get
            Dim minNonZero = Integer.MaxValue
            For Each mg In Microgrids
                Dim newMinNonZero = mg.MinNonZeroTierPriority
                If newMinNonZero < minNonZero Then minNonZero = newMinNonZero
            Next
            Return minNonZero
        End Get
    End Property
#End Region 'Methods

End Class
