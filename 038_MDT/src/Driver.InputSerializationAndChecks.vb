' Reads and writes the Driver's input model to and from an archive, checks that the loaded input
' is usable for a chosen analysis, and builds an isolated, cloned copy of the model to hand to a
' solver run. Serialize and Deserialize send the "INPUT" and "OUTPUT" tags to the matching save
' and load methods. Loading rebuilds the load tiers, site, solvers, settings and logging taboo
' lists, then resolves references. All checks add their messages to one shared Log, which is
' passed down from method to method. The shared helpers at the end register the file formats,
' serializers, importers and exporters, keyed by operation strings such as "OPEN INPUT", and
' locate the data folder.
Imports MDT.Serialization
Imports MDT.TypeExtensions

Imports Common
Imports Common.Collections
Imports Common.Containers
Imports Common.Collections.UtilFuncs
Imports Common.StringMath
Imports Common.Parsers
Imports Common.Serialization
Imports Common.IO
Imports Common.Units
Imports Common.Units.UnitConversion
Imports Common.Logging
Imports Common.FileIO
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Structures
Imports Common.Reflection
Imports Common.Numeric
Imports Common.Numeric.UtilFuncs
Imports Common.Databinding

Partial Public NotInheritable Class Driver
    Inherits Entity

#Region "General"

#Region "Format Management and De/Serialization"

    ''' <summary>
    ''' Equals is called on typeTag, so it must not be Nothing; errLog is passed on as given to the
    ''' save method, and that method's returned Log becomes the result.
    ''' </summary>
    Public Overrides Function Serialize(ByVal typeTag As Object, into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log

        Dim result As Log

        ' For a String tag this is an exact, case-sensitive match, so "input" or "Input" falls
        ' through to the exception below.
        If typeTag.Equals("INPUT") Then
            result = SaveInputData(into, forAppVersion, errLog)
        ElseIf typeTag.Equals("OUTPUT") Then
            result = SaveOutputData(into, forAppVersion, errLog)
        Else
            ' Any tag other than the two recognized ones throws instead of adding an entry to the
            ' log.
            Throw New ApplicationError("Driver.Serialize: unrecognized data type """ & typeTag.ToString & """.")
        End If

        Return result

    End Function

    ''' <summary>
    ''' De-serialize everything in this object except for the serialization of the LogEntryRegistry and simulation results.
    ''' </summary>
    ''' <param name="typeTag"></param>
    ''' <param name="from"></param>
    ''' <param name="forAppVersion"></param>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    Public Overrides Function Deserialize(ByVal typeTag As Object, from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log

        'its possible that the Driver is not empty....suppose Deserialize is called a second time...should we clean up the current data here?  Or append/overwrite existing data with what is being deserialized?

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        ' The Log returned by LoadInput or LoadOutput is not used here; the caller gets back the
        ' errLog instance held by this method after ValidateLog.
        If typeTag.Equals("INPUT") Then
            LoadInput(from, forAppVersion, errLog)
        ElseIf typeTag.Equals("OUTPUT") Then
            LoadOutput(from, forAppVersion, errLog)
        Else
            Throw New ApplicationError("Driver.Deserialize: unrecognized data type """ & typeTag.ToString & """.")
        End If

        '-----clear the fitness normalizer at the very end of deserialization---
        If Solver IsNot Nothing Then
            ' This step runs after either branch, so it applies to input and output loads alike;
            ' each level is checked for Nothing because a solver may have no assessor, and an
            ' assessor may have no normalizer.
            Dim finalFitnessAssesor = Solver.FitnessAssessor
            If finalFitnessAssesor IsNot Nothing Then
                Dim finalNormalizer = finalFitnessAssesor.Normalizer
                If finalNormalizer IsNot Nothing Then
                    finalNormalizer.ClearAllData()
                End If
            End If
        End If

        Return errLog

    End Function
    ''' <summary>
    ''' Loads the site before the solver, PRM settings and MSC, because those three are deserialized
    ''' with mySite as an extra argument. Children are located by type with ChildrenOfType, so they
    ''' can be read back in any order.
    ''' </summary>
    Public Function LoadInput(from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log

        ' The fixed "INPUT" tag goes to the base class and to every child, whatever tag the caller
        ' used.
        Dim tag = "INPUT"

        '---deserialize base class-----------------------
        errLog = MyBase.Deserialize(tag, from, forAppVersion, errLog)
        ' Supplies a default name when the base class restored none, for example when the stored
        ' ID is empty.
        If String.IsNullOrEmpty(StringID) Then StringID = "MDT Driver"

        '---import load tiers---------------------
        myLoadTiers.Clear()
        ' The list was cleared just before this call, so loading a second time replaces the tiers
        ' instead of appending them to the old ones.
        Common.Entities.UtilFuncs.DeserializeEntities(Of LoadTier)(tag, from, errLog, myLoadTiers, False)

        '-----deserialize the site----------------------
        Dim newSiteRes = from.ChildrenOfType(GetType(Site)).First.Deserialize(Of Site)(tag, errLog)
        ' Unlike the solver, PRM and MSC nodes below, the presence of a Site node is not checked
        ' before First is taken.
        Me.Site = newSiteRes.First

        '-----deserialize the main solver--------------
        Dim sNodes = from.ChildrenOfType(GetType(Solver))
        ' When the archive has no solver node, Me.Solver keeps whatever value it held before this
        ' call.
        If sNodes.Count > 0 Then
            Dim sr = sNodes.First().Deserialize(Of Solver)(tag, errLog, mySite)
            Me.Solver = sr.First
        End If


        '-----deserialize the main prm settings--------------
        Dim pNodes = from.ChildrenOfType(GetType(PRMSettings))
        ' As with the solver, a missing PRMSettings node leaves the current PRMSettings untouched.
        If pNodes.Count > 0 Then
            Dim pr = pNodes.First().Deserialize(Of PRMSettings)(tag, errLog, mySite)
            Me.PRMSettings = pr.First
        End If

        '-----deserialize the main MSC--------------
        Dim msNodes = from.ChildrenOfType(GetType(MicrogridSizingCapability))
        ' Count is used here as a Boolean, so any nonzero count is True. A missing MSC node gives
        ' a new MicrogridSizingCapability built on the site, so the MSC is replaced on every load.
        If msNodes.Count Then
            Dim msr = msNodes.First().Deserialize(Of MicrogridSizingCapability)(tag, errLog, mySite)
            Me.MicrogridSizingCapability = msr.First
        Else
            Me.MicrogridSizingCapability = New MicrogridSizingCapability(mySite)
        End If

        ' The taboo lists are reset before they are reloaded, so an archive with no taboo entries
        ' leaves them empty rather than keeping earlier values.
        ResetLoggingTabooLists()
        ' Each collection is applied only when ExtractObject returns something; the two Nothing
        ' arguments are passed on to ExtractObject.
        Dim tabooTags = ExtractObject(Of System.Collections.Generic.ICollection(Of String))(from, TABOO_TAGS_TAG, Nothing, Nothing)
        If tabooTags IsNot Nothing Then
            For Each tabooTag In tabooTags
                LogEntryRegistry.AddTabooTag(tabooTag)
            Next
        End If
        ' Every string in each list is registered against its key type. For example, {TypeA: ["x",
        ' "y"]} results in two AddTabooType calls for TypeA.
        Dim tabooTypeTags = ExtractObject(Of Dictionary(Of Type, List(Of String)))(from, TABOO_TYPE_TAGS_TAG, Nothing, Nothing)
        If tabooTypeTags IsNot Nothing Then
            For Each kvp In tabooTypeTags
                For Each typeTag In kvp.Value
                    LogEntryRegistry.AddTabooType(kvp.Key, typeTag)
                Next
            Next
        End If

        ' This runs only after every child is in place, so a reference can point to an object from
        ' any part of the archive.
        ResolveAllReferences()
        ' When StoreResolveErrors is False, unresolved-reference messages go to a throwaway Log.
        ' They then never reach the caller and cannot block the serialized marks below.
        Dim refErrLog = If(StoreResolveErrors, errLog, New Log())
        VerifyAllReferencesResolved(refErrLog)

        '---if it was all successful then mark it all as serialized
        If errLog.Count = 0 Then
            ' The six parts are marked only when errLog is empty. A single entry from the base
            ' class, a child, or a stored resolve error leaves all of them unmarked.
            MarkSiteSerialized()
            MarkSolverSerialized()
            MarkMSCSerialized()
            MarkParamStudySerialized()
            MarkPRMSerialized()
            MarkWNTRSerialized()
        End If

        Return errLog

    End Function

    ''' <summary>
    ''' Writes the base class, site, main solver, PRM settings, load tiers, MSC and taboo tags, in
    ''' that order. Each single child is keyed by its GUID string, so mySite, mySolver,
    ''' myPRMSettings and myMSC must all be non-null when this is called.
    ''' </summary>
    Public Function SaveInputData(into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log

        Dim tag = "INPUT"

        '---serialize base class-----------------------
        errLog = MyBase.Serialize(tag, into, forAppVersion, errLog)

        '---serialize the site---
        into.AddChild(mySite, tag, mySite.GUID.ToString, errLog)

        '---serialize the solvers---
        into.AddChild(mySolver, tag, mySolver.GUID.ToString, errLog)

        '---serialize the PRM Settings --
        into.AddChild(myPRMSettings, tag, myPRMSettings.GUID.ToString, errLog)

        '---serialize load tiers-------------------------
        Common.Entities.UtilFuncs.SerializeEntities(into, myLoadTiers, tag, errLog)

        '---serialize MSC---
        into.AddChild(myMSC, tag, myMSC.GUID.ToString, errLog)

        '---serialize the log tags---
        If Not LogEntryRegistry.TabooTags Is Nothing AndAlso LogEntryRegistry.TabooTags.Count > 0 Then
            ' The tags are copied into a plain List(Of String), and LoadInput reads them back as
            ' an ICollection(Of String).
            into.AddObject(TABOO_TAGS_TAG, New List(Of String)(LogEntryRegistry.TabooTags))
        End If
        If Not LogEntryRegistry.TabooTagsForTypes Is Nothing AndAlso LogEntryRegistry.TabooTagsForTypes.Count > 0 Then

            ' The capacity is set to the registry's entry count, and each value list is copied.
            ' The archive therefore holds a Dictionary(Of Type, List(Of String)) in exactly the
            ' shape LoadInput extracts with TABOO_TYPE_TAGS_TAG.
            Dim tabooTypeTags = New Dictionary(Of Type, List(Of String))(LogEntryRegistry.TabooTagsForTypes.Count)
            For Each kvp In LogEntryRegistry.TabooTagsForTypes
                tabooTypeTags.Add(kvp.Key, New List(Of String)(kvp.Value))
            Next
            into.AddObject(TABOO_TYPE_TAGS_TAG, tabooTypeTags)
        End If

        ' The specification database is synchronized after the archive is written, and its
        ' messages are added to the same errLog that is returned.
        SynchronizeSpecificationsDB(errLog)

        Return errLog

    End Function

    ''' <summary>
    ''' Synchronizes the 18 specification categories one after another. All of them share one Log,
    ''' so a failure in one category is recorded without stopping the categories that follow.
    ''' </summary>
    Public Function SynchronizeSpecificationsDB(Optional errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        SynchronizeLineSpecs(errLog)
        SynchronizeSwitchSpecs(errLog)
        SynchronizeDieselGeneratorSpecs(errLog)
        SynchronizeDieselTankSpecs(errLog)
        SynchronizePropaneTankSpecs(errLog)
        SynchronizeNaturalGasGeneratorSpecs(errLog)
        SynchronizePropaneGeneratorSpecs(errLog)
        SynchronizeSolarGeneratorSpecs(errLog)
        SynchronizeWindGeneratorSpecs(errLog)
        SynchronizeHydroGeneratorSpecs(errLog)
        SynchronizeBatterySpecs(errLog)
        SynchronizeInverterSpecs(errLog)
        SynchronizeUPSSpecs(errLog)
        SynchronizeTransformerSpecs(errLog)
        SynchronizeWaterPipeSpecs(errLog)
        SynchronizeWaterPumpSpecs(errLog)
        SynchronizeWaterTankSpecs(errLog)
        SynchronizeWaterValveSpecs(errLog)

        Return errLog

    End Function

#End Region

#Region "VerifyUsability"

    ''' <summary>
    ''' Each Check method below follows this pattern: VerifyEntities checks one specification
    ''' collection, and the lambda reports whether a given spec is unused, for VerifyEntities to
    ''' use.
    ''' </summary>
    Public Function CheckLineSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myLineSpecs, errLog, Function(s) IsLineSpecNotUsed(s))
    End Function

    Public Function CheckSwitchSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(mySwitchSpecs, errLog, Function(s) IsSwitchSpecNotUsed(s))
    End Function

    Public Function CheckDieselGeneratorSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myDGenSpecs, errLog, Function(s) IsDieselGeneratorSpecNotUsed(s))
    End Function

    Public Function CheckDieselTankSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myDTankSpecs, errLog, Function(s) IsDieselTankSpecNotUsed(s))
    End Function

    Public Function CheckPropaneTankSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myPTankSpecs, errLog, Function(s) IsPropaneTankSpecNotUsed(s))
    End Function

    Public Function CheckNaturalGasGeneratorSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myNGGenSpecs, errLog, Function(s) IsNaturalGasGeneratorSpecNotUsed(s))
    End Function

    Public Function CheckPropaneGeneratorSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myPGenSpecs, errLog, Function(s) IsPropaneGeneratorSpecNotUsed(s))
    End Function

    Public Function CheckWindGeneratorSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myWGenSpecs, errLog, Function(s) IsWindGeneratorSpecNotUsed(s))
    End Function

    Public Function CheckHydroGeneratorSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myHGenSpecs, errLog, Function(s) IsHydroGeneratorSpecNotUsed(s))
    End Function

    Public Function CheckSolarGeneratorSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(mySGenSpecs, errLog, Function(s) IsSolarGeneratorSpecNotUsed(s))
    End Function

    Public Function CheckBatterySpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myBatSpecs, errLog, Function(s) IsBatterySpecNotUsed(s))
    End Function

    Public Function CheckInverterSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myInvSpecs, errLog, Function(s) IsInverterSpecNotUsed(s))
    End Function

    Public Function CheckUninterruptiblePowerSupplySpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myUPSSpecs, errLog, Function(s) IsUPSSpecNotUsed(s))
    End Function

    Public Function CheckTransformerSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myTransSpecs, errLog, Function(s) IsTransformerSpecNotUsed(s))
    End Function

    Public Function CheckWaterPipeSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myWtrPipeSpecs, errLog, Function(s) IsWaterPipeSpecNotUsed(s))
    End Function

    Public Function CheckWaterPumpSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myWtrPumpSpecs, errLog, Function(s) IsWaterPumpSpecNotUsed(s))
    End Function

    Public Function CheckWaterTankSpecifications(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myWtrTankSpecs, errLog, Function(s) IsWaterTankSpecNotUsed(s))
    End Function

    Public Function CheckWaterValveSpecifications(Optional errLog As Log = Nothing) As Log

        ' This is the last of the per-category checks; CheckAllSpecifications calls all 18 in the
        ' same order that SynchronizeSpecificationsDB uses.
        Return Common.Entities.UtilFuncs.VerifyEntities(myWtrValveSpecs, errLog, Function(s) IsWaterValveSpecNotUsed(s))
    End Function

    ''' <summary>
    ''' Runs every specification check against one shared Log. The first problem found does not end
    ''' the pass, so the caller receives every issue at once.
    ''' </summary>
    Public Function CheckAllSpecifications(Optional errLog As Log = Nothing) As Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        CheckLineSpecifications(errLog)
        CheckSwitchSpecifications(errLog)
        CheckDieselGeneratorSpecifications(errLog)
        CheckDieselTankSpecifications(errLog)
        CheckPropaneTankSpecifications(errLog)
        CheckNaturalGasGeneratorSpecifications(errLog)
        CheckPropaneGeneratorSpecifications(errLog)
        CheckSolarGeneratorSpecifications(errLog)
        CheckWindGeneratorSpecifications(errLog)
        CheckHydroGeneratorSpecifications(errLog)
        CheckBatterySpecifications(errLog)
        CheckInverterSpecifications(errLog)
        CheckUninterruptiblePowerSupplySpecifications(errLog)
        CheckTransformerSpecifications(errLog)
        CheckWaterPipeSpecifications(errLog)
        CheckWaterPumpSpecifications(errLog)
        CheckWaterTankSpecifications(errLog)
        CheckWaterValveSpecifications(errLog)
        Return errLog

    End Function

    ''' <summary>
    ''' Blocks the base overload so that every caller must state an analysis type through the
    ''' overload below.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        Throw New ApplicationError("Cannot call the Log only overload of the VerifyUsability function on the Driver class.")
    End Function

    ''' <summary>
    ''' ISLANDED checks PRM, Site, the solver (only when includeSolver is set) and all specs.
    ''' PARAMETER_STUDY checks PRM, Site, ParameterStudySolver and all specs. SIZING checks the MSC
    ''' and, when includeSolver is set, MSCSolver. Any other value checks only the base class and
    ''' the load tiers.
    ''' </summary>
    Public Overloads Function VerifyUsability(aType As AnalysisTypeEnum, includeSolver As Boolean, Optional errLog As Log = Nothing) As Log

        errLog = MyBase.VerifyUsability(errLog)

        If aType = AnalysisTypeEnum.ISLANDED OrElse aType = AnalysisTypeEnum.PARAMETER_STUDY Then

            If Not PRMSettings Is Nothing Then PRMSettings.VerifyUsability(errLog)
            If Not Site Is Nothing Then Site.VerifyUsability(errLog)
            Select Case aType

                Case AnalysisTypeEnum.ISLANDED
                    If includeSolver AndAlso Not Solver Is Nothing Then Solver.VerifyUsability(errLog)

                Case AnalysisTypeEnum.PARAMETER_STUDY
                    ' includeSolver is not consulted here, so the parameter-study solver is
                    ' checked even when it is False.
                    If Not ParameterStudySolver Is Nothing Then ParameterStudySolver.VerifyUsability(errLog)

            End Select

            CheckAllSpecifications(errLog)

        ElseIf aType = AnalysisTypeEnum.SIZING Then

            If Not MicrogridSizingCapability Is Nothing Then MicrogridSizingCapability.VerifyUsability(errLog)
            If includeSolver AndAlso Not MSCSolver Is Nothing Then MSCSolver.VerifyUsability(errLog)

        End If

        ' Load tiers are checked for every analysis type, after the type-specific checks.
        CheckLoadTiers(errLog)

        Return errLog

    End Function

#End Region

    ''' <summary>
    ''' Builds a solver, PRM settings and MSC that all work on a cloned Site, so the analysis can
    ''' change them without touching the Driver's own objects. The Boolean passed to Site.Clone is
    ''' True only for PARAMETER_STUDY.
    ''' </summary>
    Public Function GetCurrentRunInfo(ByVal type As AnalysisTypeEnum) As SolverRunInfo

        ' Commitments are validated on the original site before it is cloned, and again on the
        ' clone after the empty water networks are removed.
        mySite.ValidateAllModelCommittments()

        'clone (and resolve) the system and the solvers
        Dim clonedSite = CType(mySite.Clone(type = AnalysisTypeEnum.PARAMETER_STUDY), Site)
        clonedSite.ResolveAllReferences()

        'make sure all water networks which occur only among empty ports in the Site are removed before analysis
        'there may be situations, mainly involving grouping invisible and connected-port referenced water networks
        'where this created an infinite loop which takes place in and after analysis. This is a cleaner solution
        'than trying to protect the remainder of the code from an infinite loop bug triggered by this situation
        RemoveEmptyWaterNetworks(clonedSite)

        'Ensure that new committments created during analysis setup are maintained through until the end of analysis
        'not sure if we need to do this (since generally the work gets done through cloned copies of the system which are
        'then setup for analysis. Keeping this in in case its important for future analysis setup steps)
        clonedSite.ValidateAllModelCommittments()

        ' Both clones are built against clonedSite rather than mySite, so their references resolve
        ' into the copy.
        Dim clonedPRMSettings = CType(myPRMSettings.Clone(clonedSite, False), PRMSettings)
        clonedPRMSettings.ResolveAllReferences()

        Dim clonedMSC = CType(myMSC.Clone(clonedSite, False), MicrogridSizingCapability)
        clonedMSC.ResolveAllReferences()

        '---clone the appropriate solver---
        Dim aSolver As DRANONO.SolverInterface = Nothing
        ' ISLANDED clones mySolver with False, while PARAMETER_STUDY clones myParamStudySolver
        ' with True; both are tied to clonedSite.
        If type = AnalysisTypeEnum.ISLANDED OrElse type = AnalysisTypeEnum.PARAMETER_STUDY Then
            Dim toSim As DRANONO.SolverInterface = Nothing
            If type = AnalysisTypeEnum.ISLANDED Then
                toSim = mySolver.Clone(clonedSite, False)
            ElseIf type = AnalysisTypeEnum.PARAMETER_STUDY Then
                toSim = myParamStudySolver.Clone(clonedSite, True)
            End If
            toSim.ResolveAllReferences()

            ' For example, a search-space size of 1 gives the wrapper, which reuses the clone's
            ' evaluator and fitness assessor. A size of 2 or more uses the cloned solver directly.
            If clonedSite.ComputeSizeOfSearchSpace() = 1 Then
                'a singular search space is present, so wrap the solver in a IslandedSingularSearchSpaceSolver
                Dim ssSolver = New IslandedSingularSearchSpaceSolver(clonedSite,
                                                                     toSim.Evaluator,
                                                                     toSim.FitnessAssessor)
                aSolver = ssSolver
                ' The clone's RNG seed and response groups are copied into the wrapper so it
                ' behaves like the solver it replaces.
                ssSolver.RandomSeed = ExtractRngSeed(toSim)
                aSolver.CopyResponseGroups(toSim)

            Else
                aSolver = toSim
            End If

            ' This test uses the original solver, not the clone. A solver that does not implement
            ' IMDTSolver falls back to the shared UtilFuncs loaders for technology options and
            ' dependencies.
            Dim solv As IMDTSolver = Nothing
            If type = AnalysisTypeEnum.ISLANDED Then
                solv = TryCast(mySolver, IMDTSolver)
            ElseIf type = AnalysisTypeEnum.PARAMETER_STUDY Then
                solv = TryCast(myParamStudySolver, IMDTSolver)
            End If

            If solv Is Nothing Then

                'load all solver dependencies
                UtilFuncs.LoadAllTechnologyOptions(clonedSite)
                UtilFuncs.LoadAllDependencies(clonedSite)

            Else
                solv.LoadTechnologyOptions(clonedSite)
                solv.LoadDependencies(clonedSite)
            End If
        ElseIf type = AnalysisTypeEnum.SIZING Then
            ' Sizing clones the MSC solver against clonedMSC.SystemOfSystems rather than
            ' clonedSite, and it skips the technology and dependency loading done above.
            aSolver = myMSCSolver.Clone(clonedMSC.SystemOfSystems, False)
            aSolver.ResolveAllReferences()
        End If

        ' ID maps are cleared only after every ResolveAllReferences call above has finished.
        clonedSite.ClearIDMaps()
        aSolver.ClearIDMaps()

        Return New SolverRunInfo(aSolver, clonedPRMSettings, clonedMSC)

    End Function

    ''' <summary>
    ''' True only when fmt belongs to the INP importer's format group.
    ''' </summary>
    Public Shared Function IsWaterFormat(ByVal fmt As FileFormat) As Boolean

        Return INPImporter.FORMAT_GROUP.Formats.Contains(fmt)

    End Function

    ''' <summary>
    ''' Clears every registered serializer and then rebuilds the format groups, serializers,
    ''' importers and exporters from scratch, so calling this again starts from the same state.
    ''' </summary>
    Public Shared Sub ResetSerializers()

        Dim binDisp As Type = GetType(BinaryDispatcher)
        Dim jsonDisp As Type = GetType(JSONDispatcher)

        SerializerUtils.ClearAllSerializers()

        ' The backup format is read and written with the binary dispatcher, and it is offered in
        ' both the binary group and the "OPEN INPUT" group.
        Dim modelBinFormat = New FileFormat("MDT Binary Model File", ".mbf")
        Dim backupFormat = New FileFormat("MDT Backup File", ".bak")
        Dim modelBinGroup = New FileFormatGroup("MDT Binary Model Files", modelBinFormat, backupFormat)

        Dim modelJSONFormat = New FileFormat("MDT JSON Model File", ".mjf")
        Dim modelGroup = New FileFormatGroup("MDT Files", modelBinFormat, backupFormat, modelJSONFormat)

        Dim outputsBinFormat = New FileFormat("MDT Binary Output File", ".mof")
        Dim outputsJSONFormat = New FileFormat("MDT JSON Output File", ".mof")
        Dim outputsGroup = New FileFormatGroup("MDT Output Files", outputsBinFormat, outputsJSONFormat)

        ' "SAVE INPUT" receives the binary and JSON model formats one by one, while "OPEN INPUT"
        ' receives the combined group that also contains the backup format.
        FileFormatManager.AddGroup(CObj("SAVE INPUT"), modelBinFormat)
        FileFormatManager.AddGroup(CObj("SAVE INPUT"), modelJSONFormat)
        FileFormatManager.AddGroup("OPEN INPUT", modelGroup)
        FileFormatManager.AddGroup("SAVE OUTPUT", outputsGroup)
        FileFormatManager.AddGroup("OPEN OUTPUT", outputsGroup)
        FileFormatManager.AddGroup("INPUT", MDTProjectImporterExporter.FORMAT_GROUP)
        FileFormatManager.AddGroup("INPUT", ReNCATResultsImporter.FORMAT_GROUP)
        FileFormatManager.AddGroup("INPUT", OpenDSSImporter.FORMAT_GROUP)
        FileFormatManager.AddGroup("INPUT", PandaPowerImporter.FORMAT_GROUP)
        FileFormatManager.AddGroup("INPUT", WindmillTextImporter.FORMAT_GROUP)
        FileFormatManager.AddGroup("OUTPUT", MDTProjectImporterExporter.FORMAT_GROUP)

        ' Each pair of operation key and format gets a dispatcher type: binary formats use
        ' BinaryDispatcher and JSON formats use JSONDispatcher.
        SerializerUtils.RegisterSerializer("SAVE INPUT", modelBinFormat, binDisp)
        SerializerUtils.RegisterSerializer("SAVE INPUT", modelJSONFormat, jsonDisp)
        SerializerUtils.RegisterSerializer("SAVE OUTPUT", outputsBinFormat, binDisp)
        SerializerUtils.RegisterSerializer("SAVE OUTPUT", outputsJSONFormat, jsonDisp)
        SerializerUtils.RegisterSerializer("OPEN INPUT", modelBinFormat, binDisp)
        SerializerUtils.RegisterSerializer("OPEN INPUT", modelJSONFormat, jsonDisp)
        SerializerUtils.RegisterSerializer("OPEN OUTPUT", outputsBinFormat, binDisp)
        SerializerUtils.RegisterSerializer("OPEN OUTPUT", outputsJSONFormat, jsonDisp)
        SerializerUtils.RegisterSerializer("OPEN INPUT", backupFormat, binDisp)
        SerializerUtils.RegisterSerializer("SAVE INPUT", backupFormat, binDisp)

        ' INPImporter is registered twice, once for INP_FORMAT and once for its JSON_FORMAT.
        ImporterUtils.RegisterImporter("INPUT",
                                       MDTProjectImporterExporter.PROJ_FORMAT,
                                       GetType(MDTProjectImporterExporter))
        ImporterUtils.RegisterImporter("INPUT",
                                       INPImporter.INP_FORMAT,
                                       GetType(INPImporter))
        ImporterUtils.RegisterImporter("INPUT",
                                       ReNCATResultsImporter.JSON_FORMAT,
                                       GetType(ReNCATResultsImporter))
        ImporterUtils.RegisterImporter("INPUT",
                                       PandaPowerImporter.JSON_FORMAT,
                                       GetType(PandaPowerImporter))
        ImporterUtils.RegisterImporter("INPUT",
                                       INPImporter.JSON_FORMAT,
                                       GetType(INPImporter))
        ImporterUtils.RegisterImporter("INPUT",
                                       OpenDSSImporter.DSS_FORMAT,
                                       GetType(OpenDSSImporter))
        ImporterUtils.RegisterImporter("INPUT",
                                       WindmillTextImporter.TXT_FORMAT,
                                       GetType(WindmillTextImporter))

        ' MDTProjectImporterExporter is the only exporter registered, under the "OUTPUT" key.
        ExporterUtils.RegisterExporter("OUTPUT",
                                       MDTProjectImporterExporter.PROJ_FORMAT,
                                       GetType(MDTProjectImporterExporter))

    End Sub

    ''' <summary>
    ''' Returns the subfolder path whether or not it already existed. Directory.CreateDirectory also
    ''' creates any missing parent folders.
    ''' </summary>
    Public Shared Function MakeDataDirectory(fldrName As String) As String

        Dim dataDir = System.IO.Path.Combine(GetDataDirectory(), fldrName)
        If Not System.IO.Directory.Exists(dataDir) Then
            System.IO.Directory.CreateDirectory(dataDir)
        End If
        Return dataDir

    End Function

    Public Shared Function GetDataDirectory() As String

        ' GetDirectoryName drops the last segment of the all-users application-data path, so data
        ' folders sit one level above the path that property returns.
        Return System.IO.Path.GetDirectoryName(My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData)

    End Function


#End Region

End Class
