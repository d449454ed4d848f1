Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports DRANONO

''' <summary>
''' Dictates the load being managed for a particular location
''' </summary>
Partial Public Class Microgrid
  Inherits Model
  Implements ISiteEntity

#Region "Spinning Reserve"

#End Region

  ''' <inheritdoc cref="TMO.Entity.LoadPropertyEntries"/>
  Public Overridable Overloads Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISiteEntity.LoadPropertyEntries
    ' Fixed cost, weight and volume are always listed, even when zero, unlike the generation
    ' blocks below.
    pe.AddSubProperty("Fixed Cost", FixedCost, "Cost", UtilFuncs.GetDisplayValue(Me, NameOf(FixedCost)), PropertyEntry.COST_STYLE, Nothing, Nothing)
    pe.AddSubProperty("Fixed Weight", FixedWeight, "Weight", UtilFuncs.GetDisplayValue(Me, NameOf(FixedWeight)), PropertyEntry.WEIGHT_STYLE, Nothing, Nothing)
    pe.AddSubProperty("Fixed Volume", FixedVolume, "Volume", UtilFuncs.GetDisplayValue(Me, NameOf(FixedVolume)), PropertyEntry.VOLUME_STYLE, Nothing, Nothing)

    Dim fixedDiesel = FixedDieselGeneration
    Dim minPossibleDiesel = MinPossibleDieselGeneration
    Dim maxPossibleDiesel = MaxPossibleDieselGeneration
    ' A fuel's entries appear only when its fixed or maximum possible generation is above zero.
    ' A nonzero minimum alone does not make the block appear. All three values are read once
    ' into locals and reused for the display.
    If fixedDiesel > 0 OrElse maxPossibleDiesel > 0 Then
      pe.AddSubProperty("Fixed", fixedDiesel, "Diesel Generation", UtilFuncs.GetDisplayValue(Me, NameOf(FixedDieselGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Min Possible", minPossibleDiesel, "Diesel Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MinPossibleDieselGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Possible", maxPossibleDiesel, "Diesel Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MaxPossibleDieselGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
    End If

    Dim fixedPropane = FixedPropaneGeneration
    Dim minPossiblePropane = MinPossiblePropaneGeneration
    Dim maxPossiblePropane = MaxPossiblePropaneGeneration
    If fixedPropane > 0 OrElse maxPossiblePropane > 0 Then
      pe.AddSubProperty("Fixed", fixedPropane, "Propane Generation", UtilFuncs.GetDisplayValue(Me, NameOf(FixedPropaneGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Min Possible", minPossiblePropane, "Propane Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MinPossiblePropaneGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Possible", maxPossiblePropane, "Propane Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MaxPossiblePropaneGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
    End If

    Dim fixedNaturalGas = FixedNaturalGasGeneration
    Dim minPossibleNaturalGas = MinPossibleNaturalGasGeneration
    Dim maxPossibleNaturalGas = MaxPossibleNaturalGasGeneration
    If fixedNaturalGas > 0 OrElse maxPossibleNaturalGas > 0 Then
      pe.AddSubProperty("Fixed", fixedNaturalGas, "Natural Gas Generation", UtilFuncs.GetDisplayValue(Me, NameOf(FixedNaturalGasGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Min Possible", minPossibleNaturalGas, "Natural Gas Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MinPossibleNaturalGasGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Possible", maxPossibleNaturalGas, "Natural Gas Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MaxPossibleNaturalGasGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
    End If

    Dim fixedSolar = FixedSolarGeneration
    Dim minPossibleSolar = MinPossibleSolarGeneration
    Dim maxPossibleSolar = MaxPossibleSolarGeneration
    If fixedSolar > 0 OrElse maxPossibleSolar > 0 Then
      pe.AddSubProperty("Fixed", fixedSolar, "Solar Generation", UtilFuncs.GetDisplayValue(Me, NameOf(FixedSolarGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Min Possible", minPossibleSolar, "Solar Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MinPossibleSolarGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Possible", maxPossibleSolar, "Solar Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MaxPossibleSolarGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
    End If

    Dim fixedWind = FixedWindGeneration
    Dim maxPossibleWind = MaxPossibleWindGeneration
    ' Wind and hydro differ from the other fuels in two ways. Their minimum is read only inside
    ' the block, so it is not evaluated when the block is skipped. Their fixed entry also goes
    ' under the "Generation" group with the fuel in its own label, not as "Fixed" under the fuel
    ' group.
    If fixedWind > 0 OrElse maxPossibleWind > 0 Then
      Dim minPossibleWind = MinPossibleWindGeneration
      pe.AddSubProperty("Fixed Wind Generation", fixedWind, "Generation", UtilFuncs.GetDisplayValue(Me, NameOf(FixedWindGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Min Possible", minPossibleWind, "Wind Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MinPossibleWindGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Possible", maxPossibleWind, "Wind Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MaxPossibleWindGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
    End If

    Dim fixedHydro = FixedHydroGeneration
    Dim maxPossibleHydro = MaxPossibleHydroGeneration
    If fixedHydro > 0 OrElse maxPossibleHydro > 0 Then
      Dim minPossibleHydro = MinPossibleHydroGeneration
      pe.AddSubProperty("Fixed Hydro Generation", fixedHydro, "Generation", UtilFuncs.GetDisplayValue(Me, NameOf(FixedHydroGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Min Possible", minPossibleHydro, "Hydro Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MinPossibleHydroGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
      pe.AddSubProperty("Max Possible", maxPossibleHydro, "Hydro Generation", UtilFuncs.GetDisplayValue(Me, NameOf(MaxPossibleHydroGeneration)), PropertyEntry.POWER_STYLE, Nothing, Nothing)
    End If

    ' Only the tiers returned by UsedLoadTiers(False) are listed. The load for each tier is
    ' looked up through FixedLoadValues(tier) as the entries are built.
    UtilFuncs.GetLoadProperties(pe, FixedLoadValues, UsedLoadTiers(False), Function(lt As LoadTier) FixedLoadValues(lt), Nothing, "Load")

    If myBusses.Count > 0 Then
      For Each aBus In myBusses
        ' A bus is listed by its StringID only, with no value, under "Busses".
        pe.AddSubProperty(aBus.StringID, Nothing, "Busses", "", Nothing, Nothing, Nothing)
      Next
    End If
  End Sub
#Region "To-Do"

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckMicrogridNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    ' Covers only the microgrid's own notes. The child collections are checked by the separate
    ' methods below.
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckDesignOptionNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myDesOpts, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckDieselTankNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myDieselTanks, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckPropaneTankNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myPropaneTanks, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the Microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckThermalLoadNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myThermLoads, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckLineNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myLines, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckBusNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myBusses, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckNodeNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myNodes, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckSwitchNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(mySwitches, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckTransformerNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myTransformers, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckDependencyNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myNecDeps, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overridable Function CheckNodeGroupNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
    Return Common.Entities.UtilFuncs.CheckNotesForToDos(myGroups, toDoLog, ignoreCase)
  End Function

  ''' <summary>
  ''' Checks all of the microgrid's string fields for to-do items. Useful for checking for data-filling completion issues.
  ''' </summary>
  Public Overrides Function CheckNotesForToDos(Optional toDoLog As Common.Logging.Log = Nothing, Optional ignoreCase As Boolean = True) As Common.Logging.Log
    ' The log returned by the first call is kept and passed to every later call, whose return
    ' values are discarded. Those later calls must therefore add to the instance they receive,
    ' and the base class check runs last on that same log.
    toDoLog = CheckLineNotesForToDos(toDoLog, ignoreCase)
    CheckNodeNotesForToDos(toDoLog, ignoreCase)
    CheckThermalLoadNotesForToDos(toDoLog, ignoreCase)
    CheckBusNotesForToDos(toDoLog, ignoreCase)
    CheckSwitchNotesForToDos(toDoLog, ignoreCase)
    CheckTransformerNotesForToDos(toDoLog, ignoreCase)
    CheckNodeGroupNotesForToDos(toDoLog, ignoreCase)
    CheckDesignOptionNotesForToDos(toDoLog, ignoreCase)
    CheckDieselTankNotesForToDos(toDoLog, ignoreCase)
    CheckPropaneTankNotesForToDos(toDoLog, ignoreCase)
    CheckDependencyNotesForToDos(toDoLog, ignoreCase)
    Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
  End Function

#End Region

  ''' <summary>
  ''' Gets whether or not this object is equal to another object.
  ''' </summary>
  ''' <param name="obj">The other object to compare to.</param>
  ''' <returns>True if they are both of the same class (or both have the
  ''' same name) and have all the same properties.</returns>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other = TryCast(obj, Microgrid)
    ' Falls back to the = operator, so this overload gives no GUID mapping. An object of any
    ' other type yields False through TryCast rather than an exception.
    Return other IsNot Nothing AndAlso Me = other
  End Function

  ''' <summary>
  ''' Gets whether or not this Microgrid is "equal" to another Microgrid, following rules of permissiveness of sorts.
  ''' </summary>
  ''' <param name="other">The other Entity</param>
  ''' <returns>True if they are equal, or both null; False otherwise</returns>
  Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim that As Microgrid = TryCast(other, Microgrid)
    If that Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    ' The base class is compared first, then the two scalar settings, then each child list.
    ' AndAlso stops at the first mismatch, so the cheap scalar checks run before the list
    ' comparisons. The cost constraint may be Nothing on either side here, as in the other two
    ' comparisons, which pass it to a helper that accepts Nothing.
    Return _
      _spinReserve = that._spinReserve AndAlso
      _minRunningFossilGens = that._minRunningFossilGens AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of Line, Line)(that.myLines, myLines, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of Node, Node)(that.myNodes, myNodes, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of Bus, Bus)(that.myBusses, myBusses, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of Switch, Switch)(that.mySwitches, mySwitches, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of Transformer, Transformer)(that.myTransformers, myTransformers, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of ThermalLoad, ThermalLoad)(that.myThermLoads, myThermLoads, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of MicrogridDesignOption, MicrogridDesignOption)(that.myDesOpts, myDesOpts, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of DieselTank, DieselTank)(that.myDieselTanks, myDieselTanks, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of PropaneTank, PropaneTank)(that.myPropaneTanks, myPropaneTanks, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of MicrogridNecessitationDependency, MicrogridNecessitationDependency)(that.myNecDeps, myNecDeps, idMap, True) AndAlso
      Common.Entities.UtilFuncs.ItemListEquality(Of MicrogridNodeGroup, MicrogridNodeGroup)(that.myGroups, myGroups, idMap, True) AndAlso
      ((myCostConstraint Is Nothing AndAlso that.myCostConstraint Is Nothing) OrElse
       (myCostConstraint IsNot Nothing AndAlso myCostConstraint.Equals(that.myCostConstraint, idMap)))
  End Function

  ''' <summary>
  ''' Gets whether or not this Microgrid is "equal" to another Microgrid, following rules of permissiveness
  ''' of sorts. The properties that are compared do not include the GUID. Put another way, all examination is performed
  ''' on the underlying properties which cumulatively comprise this entity.
  ''' </summary>
  ''' <param name="other">The other Entity to compare to</param>
  ''' <returns>True if they are equal, or both null; False otherwise</returns>
  Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean Implements IUniquelyIdentified.NonGUIDEquals
    If other Is Me Then Return True
    Dim that = TryCast(other, Microgrid)
    If that Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    ' Each child list uses the NGC comparer for its own type, so items are matched on their
    ' contents and not on their GUIDs.
    Return _
      _spinReserve = that._spinReserve AndAlso
      _minRunningFossilGens = that._minRunningFossilGens AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myLines, myLines, NGC(Of Line)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myNodes, myNodes, NGC(Of Node)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myBusses, myBusses, NGC(Of Bus)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.mySwitches, mySwitches, NGC(Of Switch)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myTransformers, myTransformers, NGC(Of Transformer)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myThermLoads, myThermLoads, NGC(Of ThermalLoad)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myDesOpts, myDesOpts, NGC(Of MicrogridDesignOption)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myDieselTanks, myDieselTanks, NGC(Of DieselTank)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myPropaneTanks, myPropaneTanks, NGC(Of PropaneTank)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myNecDeps, myNecDeps, NGC(Of MicrogridNecessitationDependency)()) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(that.myGroups, myGroups, NGC(Of MicrogridNodeGroup)()) AndAlso
      Common.Identified.UtilFuncs.NonGUIDEqualsMaybeNull(that.myCostConstraint, myCostConstraint)
  End Function

  Public Shared Operator =(o1 As Microgrid, o2 As Microgrid) As Boolean
    If o1 Is o2 Then Return True
    ' If o1 and o2 are the same reference, including both Nothing, the result is True before any
    ' field is read. Otherwise the Model part is compared through the base operator, and the
    ' microgrid's own fields follow.
    If Not (CType(o1, Model) = CType(o2, Model)) Then Return False
    ' Child lists are compared with a Nothing comparer here, while the idMap overload uses GUID
    ' mapping and NonGUIDEquals uses NGC comparers. The three comparisons can disagree on the
    ' same pair of microgrids.
    Return _
      o1._spinReserve = o2._spinReserve AndAlso
      o1._minRunningFossilGens = o2._minRunningFossilGens AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myLines, o1.myLines, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myNodes, o1.myNodes, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myBusses, o1.myBusses, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.mySwitches, o1.mySwitches, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myTransformers, o1.myTransformers, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myThermLoads, o1.myThermLoads, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myDesOpts, o1.myDesOpts, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myDieselTanks, o1.myDieselTanks, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myPropaneTanks, o1.myPropaneTanks, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myNecDeps, o1.myNecDeps, Nothing) AndAlso
      Common.Collections.UtilFuncs.ItemListEquality(o2.myGroups, o1.myGroups, Nothing) AndAlso
      Common.Identified.UtilFuncs.NonGUIDEqualsMaybeNull(o1.myCostConstraint, o2.myCostConstraint)
  End Operator

  Public Shared Operator <>(o1 As Microgrid, o2 As Microgrid) As Boolean
    ' VB requires = and <> to be declared together. This is kept as the exact negation so the
    ' two can never disagree.
    Return Not (o1 = o2)
  End Operator

#Region "Cloning & Initialization"

  ''' <summary>
  ''' The base data is cleared first, then all eleven child lists. This is the same set that the
  ''' equality checks compare and that CheckNotesForToDos visits. A new child list needs adding in
  ''' each of those places to stay consistent.
  ''' </summary>
  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()

    UtilFuncs.ClearListWithDetach(myLines)
    UtilFuncs.ClearListWithDetach(myBusses)
    UtilFuncs.ClearListWithDetach(myNodes)
    UtilFuncs.ClearListWithDetach(mySwitches)
    UtilFuncs.ClearListWithDetach(myTransformers)
    UtilFuncs.ClearListWithDetach(myDieselTanks)
    UtilFuncs.ClearListWithDetach(myPropaneTanks)
    UtilFuncs.ClearListWithDetach(myDesOpts)
    UtilFuncs.ClearListWithDetach(myNecDeps)
    UtilFuncs.ClearListWithDetach(myGroups)
    UtilFuncs.ClearListWithDetach(myThermLoads)
  End Sub

  ''' <inheritdoc cref="TMO.Entity.Clone"/>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    ' With the default copyUID of False, the clone does not take this microgrid's UID.
    Return New Microgrid(Me, copyUID)
  End Function

  ''' <inheritdoc cref="TMO.Model.Clone"/>
  Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
    ' The null check must come before the Site check, because the second message calls
    ' forSOS.GetTypeAndIDString. Any system of systems that is not a Site is rejected with
    ' ApplicationError rather than being cloned.
    If forSOS Is Nothing Then Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for a null system of systems.")
    Dim targetSite = TryCast(forSOS, Site)
    If targetSite Is Nothing Then Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " & forSOS.GetTypeAndIDString() & " which is not a Site")
    Return New Microgrid(Me, targetSite, copyUID)
  End Function

  ''' <inheritdoc cref="TMO.Model.Clone"/>
  Public Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
    ' This overload passes forSite straight to the constructor with no null check of its own.
    Return New Microgrid(Me, forSite, copyUID)
  End Function

#End Region

#Region "Data Verification"

  Public Overridable Function CheckDesignOptions(Optional errLog As Log = Nothing) As Log
    ' Every design option is verified into the same log. With no log passed in, the returned log
    ' is the one to read.
    Return Common.Entities.UtilFuncs.VerifyEntities(myDesOpts, errLog, Nothing)
  End Function

  Public Overridable Function CheckDieselTanks(Optional errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myDieselTanks, errLog, Nothing)
  End Function

  Public Overridable Function CheckPropaneTanks(Optional errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myPropaneTanks, errLog, Nothing)
  End Function

  Public Overridable Function CheckThermalLoads(Optional errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myThermLoads, errLog, Nothing)
  End Function

  Public Overridable Function CheckLines(Optional errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myLines, errLog, Nothing)
  End Function

  Public Overridable Function CheckNodes(Optional errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myNodes, errLog, Nothing)
  End Function

  ''' <summary>
  ''' Checks all of the paths.
  ''' </summary>
  ''' <param name="errLog">Optional. The errors log.</param>
  Public Overridable Function CheckPaths(Optional errLog As Log = Nothing) As Log
    ' Callers should use the returned log rather than the argument they passed in.
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' Paths are rebuilt on every call with BuildAllPaths(False). Every path is verified, and the
    ' loop never stops early, so all usability errors end up in one log.
    For Each pt In BuildAllPaths(False)
      pt.VerifyUsability(errLog)
    Next
    Return errLog
  End Function

  ''' <summary>
  ''' Checks all Voltage Areas
  ''' </summary>
  ''' <param name="errLog">Optional. The errors log.</param>
  ''' <returns>The errors log.</returns>
  Public Overridable Function CheckVoltageAreas(Optional errLog As Log = Nothing) As Log
    Common.Logging.UtilFuncs.ValidateLog(errLog)
    ' Voltage areas are rebuilt on each call. Every area is verified even after one reports an
    ' error.
    For Each va In BuildAllVoltageAreas()
      va.VerifyUsability(errLog)
    Next
    Return errLog
  End Function

  Public Overridable Function CheckBusses(Optional errLog As Log = Nothing) As Log
    Return Common.Entities.UtilFuncs.VerifyEntities(myBusses, errLog, Nothing)
  End Function

#End Region

End Class
