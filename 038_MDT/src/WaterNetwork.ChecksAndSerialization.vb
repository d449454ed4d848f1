Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports DRANONO

Partial Public Class WaterNetwork
  Inherits Model
  Implements ISiteEntity

  ''' <summary>Method for checking logical equality between this water network and another object</summary>
  ''' <param name="other">The object to compare against this water network.</param>
  ''' <returns>True if <paramref name="other"/> is logically equal to this water network. False if neither they are equal.</returns>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean Implements IUniquelyIdentified.NonGUIDEquals
    ' The same instance is equal without comparing any content.
    If other Is Me Then
      Return True
    End If

    ' Any object that is not a WaterNetwork, including Nothing, is unequal.
    Dim o1 As WaterNetwork = TryCast(other, WaterNetwork)
    If o1 Is Nothing Then
      Return False
    End If
    If Not MyBase.NonGUIDEquals(o1) Then
      Return False
    End If

    ' UnitSystem is compared by reference with Is. Two networks whose unit system objects are
    ' distinct but describe the same system are unequal. The cost constraint call below
    ' dereferences this network's myCostConstraint, so it must be non-Nothing and castable to
    ' WaterNetworkCostConstraint, or the comparison throws instead of returning False.
    Return o1.UnitSystem Is Me.UnitSystem AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of WaterPipe, WaterPipe)(o1.myPipes, Me.myPipes, NGC(Of WaterPipe)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of WaterPump, WaterPump)(o1.myPumps, Me.myPumps, NGC(Of WaterPump)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of WaterStorageTank, WaterStorageTank)(o1.myTanks, Me.myTanks, NGC(Of WaterStorageTank)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of WaterValve, WaterValve)(o1.myValves, Me.myValves, NGC(Of WaterValve)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of WaterReservoir, WaterReservoir)(o1.myReservoirs, Me.myReservoirs, NGC(Of WaterReservoir)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of WaterJunction, WaterJunction)(o1.myJunctions, Me.myJunctions, NGC(Of WaterJunction)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of TemporaryWaterJunction, TemporaryWaterJunction)(o1.TemporaryJunctions, Me.TemporaryJunctions, NGC(Of TemporaryWaterJunction)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(Of WaterNetworkDesignOption, WaterNetworkDesignOption)(o1.myDesOpts, Me.myDesOpts, NGC(Of WaterNetworkDesignOption)()) AndAlso
      DirectCast(Me.myCostConstraint, WaterNetworkCostConstraint).Equals(o1.myCostConstraint)
  End Function

  ''' <summary>Overriden == operator as a friend component here to allow access to private members of the two water networks.</summary>
  ''' <param name="o1">The first network to compare</param>
  ''' <param name="o2">The second network to compare</param>
  ''' <returns>True if equal. False if they have different name properties, units, or pipe, pump, valve, tank, reservoir, junction, temporary junction, or design option content.</returns>
  ''' <remarks>Note that "on-the-fly" demands, tiers and multipliers WOULD NOT be checked for equality by this function, because they are Not part of the water network itself But a response function 
  ''' computation applied to it... If two maps are the same except at one location in one junction two networks of the same nominal name might be different.</remarks>
  Public Overloads Shared Operator =(ByVal o1 As WaterNetwork, ByVal o2 As WaterNetwork) As Boolean
    If (o1 Is o2) Then Return True
    ' Both operands are dereferenced from here on. A single Nothing operand must therefore be
    ' rejected by this Model comparison, since the Is check above only covers both being Nothing
    ' or the same instance.
    If (DirectCast(o1, Model) = DirectCast(o2, Model)) = False Then Return False 'Compares guids and units
    ' Unlike NonGUIDEquals, the base check here is the Model = operator and the lists are compared
    ' with no comparer argument, so the two equality paths can disagree.
    Return (o1.UnitSystem Is o2.UnitSystem) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterPipe, WaterPipe)(o1.myPipes, o2.myPipes, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterPump, WaterPump)(o1.myPumps, o2.myPumps, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterStorageTank, WaterStorageTank)(o1.myTanks, o2.myTanks, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterValve, WaterValve)(o1.myValves, o2.myValves, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterReservoir, WaterReservoir)(o1.myReservoirs, o2.myReservoirs, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterJunction, WaterJunction)(o1.myJunctions, o2.myJunctions, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of TemporaryWaterJunction, TemporaryWaterJunction)(o1.TemporaryJunctions, o2.TemporaryJunctions, Nothing) AndAlso
           Common.Collections.UtilFuncs.ItemListEquality(Of WaterNetworkDesignOption, WaterNetworkDesignOption)(o1.myDesOpts, o2.myDesOpts, Nothing) AndAlso
           DirectCast(o1.myCostConstraint, WaterNetworkCostConstraint).Equals(o2.myCostConstraint)
  End Operator

  ''' <summary>Inverse of the = operator for two water networks.</summary>
  Public Overloads Shared Operator <>(ByVal o1 As WaterNetwork, ByVal o2 As WaterNetwork) As Boolean
    ' VB requires = and <> to be declared as a pair; defining <> through = keeps them consistent.
    Return Not (o1 = o2)
  End Operator

  ''' <inheritdoc />
  Public Overrides Sub ClearAllData()
    ' TemporaryJunctions and the system entity are not among the lists cleared here.
    MyBase.ClearAllData()
    ClearListWithDetach(Of Guid, WaterPipe)(myPipes)
    ClearListWithDetach(Of Guid, WaterPump)(myPumps)
    ClearListWithDetach(Of Guid, WaterStorageTank)(myTanks)
    ClearListWithDetach(Of Guid, WaterValve)(myValves)
    ClearListWithDetach(Of Guid, WaterReservoir)(myReservoirs)
    ClearListWithDetach(Of Guid, WaterJunction)(myJunctions)
    ClearListWithDetach(Of Guid, WaterNetworkDesignOption)(myDesOpts)
  End Sub

  ''' <inheritdoc/>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New WaterNetwork(Me, copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
    ' Nothing is rejected before the TryCast. TryCast of Nothing also yields Nothing, and the
    ' wrong-type message below calls forSOS.GetTypeAndIDString, which would then fail on a null
    ' reference.
    If forSOS Is Nothing Then Throw New ApplicationError("Attempt made to clone " + GetTypeAndIDString() + " for a null system of systems.")

    ' Only a Site is accepted as the owning system of systems.
    Dim forSite As Site = TryCast(forSOS, Site)
    If forSite Is Nothing Then Throw New ApplicationError("Attempt made to clone " + GetTypeAndIDString() + " for " + forSOS.GetTypeAndIDString() + " which Is Not a Site")

    Return New WaterNetwork(Me, forSite, copyUID)
  End Function

  ''' <inheritdoc/>
  Public Overloads Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
    Return New WaterNetwork(Me, forSite, copyUID)
  End Function

  ''' <summary>Confirms that the Map doesn't have errors in its content.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckPipes(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myPipes, errLog, Nothing)
  End Function

  ''' <summary>Confirms that the Water Network doesn't have errors in its pump entities.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckPumps(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myPumps, errLog, Nothing)
  End Function

  ''' <summary>Confirms that the Water Network doesn't have errors in any of its storage tank entities.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckTanks(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myTanks, errLog, Nothing)
  End Function

  ''' <summary>Confirms that the Water Network doesn't have errors in its pipe valve entities.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckValves(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myValves, errLog, Nothing)
  End Function

  ''' <summary>Confirms that the Map doesn't have errors in its 
  ''' reservoir entities.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckReservoirs(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myReservoirs, errLog, Nothing)
  End Function

  ''' <summary>Confirms that the Water Network doesn't have errors in its fire hydrant or actual junction entities.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckJunctions(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myJunctions, errLog, Nothing)
  End Function

  ''' <summary>Confirms that the Map has at least one demand OR has a scenario with at least one design demand set.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckHasDemands(Optional ByVal errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)

    ' An empty network is treated as having enough demand, so it gets no missing-demand entry.
    If IsEmpty Then Return errLog

    For Each junct As WaterJunction In myJunctions
      ' A junction whose demand is effectively zero does not count as having demand.
      If junct.HasDemand AndAlso Not junct.HasEffectivelyZeroDemand Then Return errLog
    Next

    ' Design options can supply the demand when no junction does.
    For Each desOpt As WaterNetworkDesignOption In myDesOpts
      If desOpt.HasDemands AndAlso Not desOpt.HasEffectivelyZeroDemand Then Return errLog
    Next

    ' Entry 0 is added only when neither a junction nor a design option returned early above.
    LOGENTMGR.AddEntryIf(ERRS.NO_DEMANDS, errLog, Me, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
    Return errLog
  End Function

  ''' <summary>Confirms that the Water Network doesn't have errors in its design options.</summary>
  ''' <param name="errLog">Optional External log</param>
  ''' <returns></returns>
  Public Overridable Function CheckDesignOptions(Optional ByVal errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myDesOpts, errLog, Nothing)
  End Function

  ''' <summary>Performs validation checks on whether the water network
  ''' has resources that will definitely cause it to be unusable with
  ''' current PelvaVio validation settings. Usable model definition here is
  ''' whether all required fields are present on model components
  ''' and per validation settings for that field being required (or not)</summary>
  ''' <param name="errLog">An existing log to store errors encountered in the verification effort.</param>
  ''' <returns>The passed log if it has error content added to it by this function, OR a new log with
  ''' error entries or no content at all. A log containing an entry with a usability error indicates
  ''' the water network is not usable.</returns>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' The reassignment keeps the log the base returns. The checks below discard their return
    ' values, so they report only by adding entries to this same log instance. Their order is the
    ' order their entries appear.
    errLog = MyBase.VerifyUsability(errLog)

    CheckPipes(errLog)
    CheckHasDemands(errLog)
    CheckPumps(errLog)
    CheckTanks(errLog)
    CheckValves(errLog)
    CheckReservoirs(errLog)
    CheckJunctions(errLog)
    CheckHasUsableTimePatterns(errLog)

    CheckDesignOptions(errLog)

    Return errLog
  End Function

  ''' <summary>
  ''' Getter returning true if this Map has no components in it, false if it has any Component
  ''' </summary>
  Public ReadOnly Property IsEmpty() As Boolean
    Get
      'NOTE: If code fails, remember to check that myPipes etc. are not null and that gui is not trying to get isEmpty without having assigned a blank copy of the WaterNetwork!
      Return myPipes.Count = 0 AndAlso
             myPumps.Count = 0 AndAlso
             myValves.Count = 0 AndAlso
             myTanks.Count = 0 AndAlso
             myReservoirs.Count = 0 AndAlso
             myJunctions.Count = 0 AndAlso
             myDesOpts.Count = 0
    End Get
  End Property

  ''' <summary>The limiting constraint on this Water Network</summary>
  Public Overridable ReadOnly Property CostConstraint() As MDTWaterNetworkCostConstraint
    Get
      Return myCostConstraint
    End Get
  End Property

  ''' <inheritdoc/>
  ''' <remarks>If the water network is also empty this function will return a log without errors as an empty water network
  ''' has all the response functions it needs by definition (because it isn't simulated)!</remarks>
  Public Overrides Function CheckHasResponseFunctions(Optional ByVal errLog As Log = Nothing) As Log
    ' An empty network skips the base check entirely and only gets a validated log back.
    If IsEmpty Then Return Common.Logging.UtilFuncs.ValidateLog(errLog)

    Return MyBase.CheckHasResponseFunctions(errLog)
  End Function

  ''' <summary>Collects and returns all LoadTiers from this water network's load containers.</summary>
  ''' <seealso cref="GetUsedLoadTiers(IEnumerable(Of ILoadContainer), ICollection(Of LoadTier))" />
  Public ReadOnly Property UsedLoadTiers As Common.Collections.IReadOnlyCollection(Of LoadTier)
    Get
      ' Without a driver instance this returns Nothing rather than an empty set, so callers must
      ' check for it.
      If Driver.INSTANCE Is Nothing Then Return Nothing

      Dim retval = New UIDHashSet(Of LoadTier)(Driver.INSTANCE.LoadTiers.Count)
      ' Only junctions are scanned for tiers. The capacity above is just the count of all tiers
      ' known to the driver.
      GetUsedLoadTiers(Junctions, retval)
      Return retval
    End Get
  End Property

  <System.ComponentModel.Description("The total cost of all non-variable assets And components of this water network")>
  Public ReadOnly Property FixedCost() As Decimal
    Get
      ' Only valves, pipes, pumps and design options are costed; tanks, reservoirs and junctions
      ' add nothing. The leading 0 keeps the sum Decimal. For example, valves 1200 + pipes 3500 +
      ' pumps 800 + one option at 500 gives 6000.
      Return 0 +
             ComputeTotalCapitalCost(Of WaterValveSpec)(Valves) +
             ComputeTotalCapitalPipeCost(Pipes) +
             ComputeTotalCapitalCost(Of WaterPumpSpec)(Pumps) +
             myDesOpts.Sum(Function(wndo) wndo.FixedCost)
    End Get
  End Property

  Public Shared ReadOnly Property FixedCostDescription As String
    Get
      ' The literal must match the property name FixedCost. If the property is renamed without
      ' updating this literal, the lookup no longer finds it.
      Return GetDisplayValue(GetType(WaterNetwork), "FixedCost")
    End Get
  End Property

  <System.ComponentModel.Description("The total volume of all non-variable assets And components of this water network")>
  Public ReadOnly Property FixedVolume() As Double
    Get
      ' Unlike FixedCost, design options are not included in the fixed volume.
      Return ComputeFixedVolume(Of WaterValveSpec)(Valves) +
             ComputeFixedPipeVolume(Pipes) +
             ComputeFixedVolume(Of WaterPumpSpec)(Pumps)
    End Get
  End Property

  Public Shared ReadOnly Property FixedVolumeDescription As String
    Get
      Return GetDisplayValue(GetType(WaterNetwork), "FixedVolume")
    End Get
  End Property

  <System.ComponentModel.Description("The total weight of all non-variable assets And components of this water network")>
  Public ReadOnly Property FixedWeight() As Double
    Get
      ' Design options are not included in the fixed weight either.
      Return ComputeFixedWeight(Pumps) + ComputeFixedWeight(Valves) + ComputeFixedPipeWeight(Pipes)
    End Get
  End Property

  Public Shared ReadOnly Property FixedWeightDescription As String
    Get
      Return GetDisplayValue(GetType(WaterNetwork), "FixedWeight")
    End Get
  End Property

  Public Sub MakeAllTemporaryJunctions()
    ' Only pumps and valves get temporary junctions.
    MakeAllTemporaryJunctions(Of WaterPump)(Pumps)
    MakeAllTemporaryJunctions(Of WaterValve)(Valves)
  End Sub

  Public Sub UninstallAllTemporaryJunctions()
    For Each tempJunct As TemporaryWaterJunction In TemporaryJunctions
      tempJunct.UninstallSelf(CType(Nothing, IUndoPack))
    Next
    ' The list is cleared after the loop, not inside it, because changing a collection while For
    ' Each enumerates it is not allowed for the standard collections.
    TemporaryJunctions.Clear()
  End Sub

  ''' <summary>Converts all PelvaVio Common Unit valued fields of all entities in this map to the unit
  ''' system <paramref name="toSys"/>.</summary>
  ''' <param name="toSys">The unit system to convert into.</param>
  ''' <param name="undos">An undo pack to add undo operations to, to support later un-doing
  ''' all unit conversions made.</param>
  Public Overridable Sub ConvertAllUnits(ByVal toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing)
    ' Converts from the network's current UnitSystem.
    ConvertAllUnits(UnitSystem, toSys, undos)
  End Sub

  Public Overridable Sub ConvertAllUnits(ByVal fromSys As Common.Units.Managed.System, ByVal toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing)
    ' Neither overload assigns _unitSys. Design options are not in the converted set.
    UtilFuncs.ConvertAllUnits(fromSys, toSys, undos, Pipes, Pumps, Valves, Reservoirs, Junctions, Tanks)
  End Sub

  ''' <summary>
  ''' Collection of data classes for removal of strong dependence on name strings.
  ''' </summary>
  ''' <returns></returns>
  Public Shared ReadOnly Property UnitSystemDataMap() As Common.Collections.Dictionary(Of Common.Units.Managed.System, String)
    Get
      ' Measurement units for valid supported imports/exports
      Dim retval = New Common.Collections.Dictionary(Of Common.Units.Managed.System, String)(2)

      ' Must be added in order of bulleted-list preference (WNTR is more of an EPANET thing, but is also the most extensible format, so it is preferred)
      retval.Add(Driver.Units.WNTR, Driver.Units.WNTR.Abbreviation)
      retval.Add(Driver.Units.US, Driver.Units.US.Abbreviation)

      Return retval
    End Get
  End Property

  ''' <summary>Gathers all input demand paths from this water network's
  ''' junctions and other similar locations without duplication.</summary>
  ''' <param name="into">A hash set to add entries to w/o duplicates.
  ''' If Nothing the function automatically constructs a hash set to gather into.</param>
  ''' <returns><paramref name="into"/> OR a newly created and populated
  ''' hash set if <paramref name="into"/> is nothing.</returns>
  ''' <remarks>Paths will be ABSOLUTE... at runtime the caller MUST
  ''' convert them to RELATIVE paths before further data storage.
  ''' <paramref name="into"/> will be populated with ABSOLUTE paths!</remarks>
  Public Function GatherAllStoredDemandPaths(Optional ByVal into As Common.Collections.HashSet(Of String) = Nothing) As Common.Collections.HashSet(Of String)
    ' The capacity is only an initial size. A caller-supplied set is filled and returned as the
    ' same instance, so results from several networks can accumulate.
    If into Is Nothing Then into = New Common.Collections.HashSet(Of String)(3)

    For Each junct As WaterJunction In myJunctions
      junct.GatherAllStoredLoadPaths(into)
    Next

    Return into
  End Function
  ''' <summary>Gathers all input reservoir factor to demand paths from this water network's
  ''' reservoir reservoirs and other similar locations without duplication.</summary>
  ''' <param name="into">A hash set to add entries to w/o duplicates.
  ''' If Nothing the function automatically constructs a hash set to gather into.</param>
  ''' <returns><paramref name="into"/> OR a newly created and populated
  ''' hash set if <paramref name="into"/> is nothing.</returns>
  ''' <remarks>Paths will be ABSOLUTE... at runtime the caller MUST
  ''' convert them to RELATIVE paths before further data storage.
  ''' <paramref name="into"/> will be populated with ABSOLUTE paths!</remarks>
  Public Function GatherAllStoredReservoirPaths(Optional ByVal into As Common.Collections.HashSet(Of String) = Nothing) As Common.Collections.HashSet(Of String)
    If into Is Nothing Then into = New Common.Collections.HashSet(Of String)(3)

    For Each res In myReservoirs
      Dim conf = res.StoredConfiguration
      ' Reservoirs without a stored configuration are skipped. The hash set drops file paths
      ' shared by several reservoirs.
      If conf IsNot Nothing Then into.Add(conf.FilePath)
    Next

    Return into
  End Function

#Region "Serialization"


  ''' <inheritdoc />
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    ' Base data is written first. Deserialize reads the entity lists in this same sequence, so
    ' keep the two methods in step when adding or reordering a list.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    'Serialize water system components
    Common.Entities.UtilFuncs.SerializeEntities(into, myPipes, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myPumps, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myTanks, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myValves, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myReservoirs, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myJunctions, typeTag, errLog)

    'Serialize design options
    Common.Entities.UtilFuncs.SerializeEntities(into, myDesOpts, typeTag, errLog)

    ' The system entity is optional and is written keyed by its GUID string.
    If _systemEnt IsNot Nothing Then
      into.AddChild(_systemEnt, typeTag, _systemEnt.GUID.ToString, errLog)
    End If

    ' The name is written as Nothing when no unit system is set.
    into.AddString(UNIT_SYS_TAG, _unitSys?.Name)

    Return errLog
  End Function

  ''' <inheritdoc />
  Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    'Deserialize water system components
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterPipe)(typeTag, from, errLog, myPipes, False, Me)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterPump)(typeTag, from, errLog, myPumps, False, Me)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterStorageTank)(typeTag, from, errLog, myTanks, False, Me)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterValve)(typeTag, from, errLog, myValves, False, Me)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterReservoir)(typeTag, from, errLog, myReservoirs, False, Me)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterJunction)(typeTag, from, errLog, myJunctions, False, Me)

    'Deserialize design options
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterNetworkDesignOption)(typeTag, from, errLog, myDesOpts, False, Me)

    Dim tmp As New Common.Collections.List(Of WaterSystemEntity)(1)
    Common.Entities.UtilFuncs.DeserializeEntities(Of WaterSystemEntity)(typeTag, from, errLog, tmp, False, Me)
    ' Only the first deserialized system entity is kept; any further ones are read and ignored.
    If tmp.Count > 0 Then
      _systemEnt = tmp(0)
    End If

    'delay resolution on unit system 
    _resDat = New ResolveData With {
    .UnitSystemName = ExtractString(from, UNIT_SYS_TAG, Driver.Units.WNTR.Name, errLog, StringID, "")
    }

    Return errLog
  End Function

  ''' <inheritdoc />
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    Common.Entities.UtilFuncs.ResolveAllReferences(myPipes, myTanks, myValves, myReservoirs, myDesOpts, myJunctions, myPumps)

    If _resDat IsNot Nothing Then
      If Not String.IsNullOrEmpty(_resDat.UnitSystemName) Then
        ' try/find the loaded system and use it to set our units
        For Each us As Common.Units.Managed.System In ALLOWED_UNIT_SYSTEMS
          ' The stored name is matched only against ALLOWED_UNIT_SYSTEMS. An unmatched or empty
          ' name leaves _unitSys as it was and the name stays in _resDat.
          If us.Name = _resDat.UnitSystemName Then
            _unitSys = us
            _resDat.UnitSystemName = Nothing
            Exit For
          End If
        Next
      End If

      ' _resDat is dropped only once IsFullyResolved reports true, so an unresolved unit system
      ' name survives for a later resolve pass.
      If _resDat.IsFullyResolved Then _resDat = Nothing
    End If
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myPipes, myPumps, myTanks, myValves, myReservoirs, myJunctions, myDesOpts)
    Return errLog
  End Function

#End Region

  Public Sub ClearStoreSpecificationCaches()
    UtilFuncs.ClearStoreSpecificationCaches(myPipes, myPumps, myValves, myTanks)

    ' Design options are not part of the helper call above and clear their own caches.
    For Each opt In myDesOpts
      opt.ClearStoreSpecificationCaches()
    Next
  End Sub

  Public Function GatherUnresolvedSpecifications(Optional ByVal specList As Common.Collections.IList(Of UnresolvedSpecInfo) = Nothing) As Common.Collections.IReadOnlyList(Of UnresolvedSpecInfo)
    ' A caller-supplied list is filled and returned as the same instance.
    If specList Is Nothing Then specList = New Common.Collections.List(Of UnresolvedSpecInfo)(24)

    UtilFuncs.GatherUnresolvedSpecifications(specList, myPipes, myPumps, myValves, myTanks)

    For Each opt In myDesOpts
      opt.GatherUnresolvedSpecifications(specList)
    Next

    Return specList
  End Function


  ''' <summary>
  ''' Function whose sole purpose is to reset the unitSystem variable in case of an undo of a system unit command.
  ''' </summary>
  Protected Sub ResetUnitSystem(ByVal value As Common.Units.Managed.System)
    'we are calling this function so that unit system is not changed again and we thus don't land in an infinite do-undo loop
    _unitSys = value
  End Sub

  ''' <summary>Event handler method that ensures pipe names are unique before they will be added to this water network.</summary>
  ''' <param name="sender">The water network that received the add event.</param>
  ''' <param name="args">The details of the event.</param>
  Private Sub me_AddingWaterPipe(ByVal sender As WaterNetwork, ByVal args As Common.Events.ModifyingListEventArgs(Of WaterPipe)) Handles Me.AddingWaterPipe
    'Check if another field has the same id
    ' this is an addable here, resolvables are done in resolve pipes
    If Not CheckIDUniqueness(args.Item.StringID, myPipes) Then
      ' Uniqueness is only enforced on add; a cancelled add leaves myPipes unchanged.
      args.CancelWithReason(args.Item.TypeName + " names must be unique And one with the name """ + args.Item.StringID + """ already exists in the water network.", LogCategories.Error)
      Return
    End If
  End Sub

  ''' <summary>Event handler that starts listening to when pipes change their string IDs.</summary>
  ''' <param name="sender">The water network that received the add.</param>
  ''' <param name="args">The event data.</param>
  ''' <remarks>Of note is the fact that pipes do not check that their new name is unique
  ''' so the water network doesn't start or stop conflicting pipe names! See
  ''' <see cref="me_AddingWaterPipe(WaterNetwork, ModifyingListEventArgs(Of WaterPipe))"/>
  ''' for more info/details.</remarks>
  Private Sub me_AddedWaterPipe(ByVal sender As WaterNetwork, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterPipe)) Handles Me.AddedWaterPipe
    ' Each added pipe gets the rename handler. The removal handler must detach it, or the network
    ' keeps receiving renames from pipes it no longer holds.
    AddHandler args.Item.ChangingStringID, AddressOf pipe_ChangingStringID
  End Sub

  ''' <summary>Event handler that stops listening to when pipes change their string IDs.</summary>
  ''' <param name="sender">The water network that received the removal.</param>
  ''' <param name="args">The event data.</param>
  ''' <remarks>Of note is the fact that pipes do not check that their new name is unique
  ''' so the water network doesn't start or stop conflicting pipe names! See
  ''' <see cref="me_AddingWaterPipe(WaterNetwork, ModifyingListEventArgs(Of WaterPipe))"/>
  ''' for more info/details.</remarks>
  Private Sub me_RemovedWaterPipe(ByVal sender As WaterNetwork, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of WaterPipe)) Handles Me.RemovedWaterPipe
    ' The handler is detached before OnDeleted, mirroring the AddHandler in me_AddedWaterPipe.
    RemoveHandler args.Item.ChangingStringID, AddressOf pipe_ChangingStringID
    args.Item.OnDeleted(args.UndoPack)
  End Sub

End Class
