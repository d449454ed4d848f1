Imports MDT.Serialization
Imports MDT.ClassExtensions
Imports Logging
Imports MDT.Identified
Imports Common.Identified
Imports Common.Entities
Imports Common.Serialization
Imports Common.Events
Imports Common
Imports System.Numerics

Partial Public Class Bus
  Inherits Node
#Region "Property Entries"
  ''' <summary>
  ''' Adds property entries for this bus to the given property entry tree.
  ''' </summary>
  ''' <param name="pe">The property entry that will be the parent of all the entries
  ''' added to it that encompass the information for this bus.</param>
  Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
    ' The base entries are added first, so the bus entries follow the node's own entries.
    MyBase.LoadPropertyEntries(pe, sr)

    pe.AddSubProperty("Fixed Cost", FixedCost, "Cost", UtilFuncs.GetDisplayValue(Me, "FixedCost"), PropertyEntry.COST_STYLE)
    pe.AddSubProperty("Fixed Weight", FixedWeight, "Weight", UtilFuncs.GetDisplayValue(Me, "FixedWeight"), PropertyEntry.WEIGHT_STYLE)
    pe.AddSubProperty("Fixed Volume", FixedVolume, "Volume", UtilFuncs.GetDisplayValue(Me, "FixedVolume"), PropertyEntry.VOLUME_STYLE)

    ' Each generation total is listed only when it is positive. Zero or negative totals add no
    ' entry.
    Dim totalFixedDGeneration As Double = FixedDieselGeneration
    If totalFixedDGeneration > 0 Then
      pe.AddSubProperty("Total Diesel Generation", totalFixedDGeneration, "Generation", UtilFuncs.GetDisplayValue(Me, "FixedDieselGeneration"), PropertyEntry.POWER_STYLE)
    End If
    Dim totalFixedPGeneration As Double = FixedPropaneGeneration
    If totalFixedPGeneration > 0 Then
      pe.AddSubProperty("Total Propane Generation", totalFixedPGeneration, "Generation", UtilFuncs.GetDisplayValue(Me, "FixedPropaneGeneration"), PropertyEntry.POWER_STYLE)
    End If
    Dim totalFixedNGGeneration As Double = FixedNaturalGasGeneration
    If totalFixedNGGeneration > 0 Then
      pe.AddSubProperty("Total Natural Gas Generation", totalFixedNGGeneration, "Generation", UtilFuncs.GetDisplayValue(Me, "FixedNaturalGasGeneration"), PropertyEntry.POWER_STYLE)
    End If
    Dim totalFixedSGeneration As Double = FixedSolarGeneration
    If totalFixedSGeneration > 0 Then
      pe.AddSubProperty("Total Solar Generation", totalFixedSGeneration, "Generation", UtilFuncs.GetDisplayValue(Me, "FixedSolarGeneration"), PropertyEntry.POWER_STYLE)
    End If
    Dim totalFixedWGeneration As Double = FixedWindGeneration
    If totalFixedWGeneration > 0 Then
      pe.AddSubProperty("Total Wind Generation", totalFixedWGeneration, "Generation", UtilFuncs.GetDisplayValue(Me, "FixedWindGeneration"), PropertyEntry.POWER_STYLE)
    End If
    Dim totalFixedHGeneration As Double = FixedHydroGeneration
    If totalFixedHGeneration > 0 Then
      pe.AddSubProperty("Total Hydro Generation", totalFixedHGeneration, "Generation", UtilFuncs.GetDisplayValue(Me, "FixedHydroGeneration"), PropertyEntry.POWER_STYLE)
    End If
    ' The tuple holds min, average and max in First, Second and Third order, as read below.
    Dim minMaxAvg As Common.Tuples.Tuple(Of Double, Double, Double) = FixedLoadValues
    ' This parent entry has no value of its own. It only groups the aggregated min, average and
    ' max.
    Dim loadPE As PropertyEntry = pe.AddSubProperty("Aggregated", Nothing, "Load",
                                                    "Statistics for loads of all tiers aggregated into a single profile.")
    loadPE.AddSubProperty("Min", minMaxAvg.First, "", "", PropertyEntry.POWER_STYLE)
    loadPE.AddSubProperty("Average", minMaxAvg.Second, "", "", PropertyEntry.POWER_STYLE)
    loadPE.AddSubProperty("Max", minMaxAvg.Third, "", "", PropertyEntry.POWER_STYLE)
    Dim usedTiers As Common.Collections.IReadOnlyCollection(Of LoadTier) = UsedLoadTiers
    ' With a single tier, only the tier's name is added, because a per-tier breakdown would
    ' repeat the aggregated figures. With no tiers, nothing is added.
    If usedTiers.Count = 1 Then
      loadPE.AddSubProperty("Tier (Only)", usedTiers.First.ToString)
    ElseIf usedTiers.Count > 1 Then
      For Each ldTier In UsedLoadTiers
        Dim tierPE As PropertyEntry = pe.AddSubProperty(ldTier.StringID, loadPE, "Load")
        ' minMaxAvg is reused for each tier, so the aggregated values are not needed after this
        ' point.
        minMaxAvg = Me.FixedLoadValues(ldTier)
        tierPE.AddSubProperty("Min", minMaxAvg.First, "", "", PropertyEntry.POWER_STYLE)
        tierPE.AddSubProperty("Average", minMaxAvg.Second, "", "", PropertyEntry.POWER_STYLE)
        tierPE.AddSubProperty("Max", minMaxAvg.Third, "", "", PropertyEntry.POWER_STYLE)
      Next
    End If

    LoadAssets(sr, LoadSections, pe, "Load Section")
    LoadAssets(sr, Inverters, pe, "Inverter")
    LoadAssets(sr, Batteries, pe, "Battery")
    LoadAssets(sr, DieselGenerators, pe, "Diesel Generator")
    LoadAssets(sr, PropaneGenerators, pe, "Propane Generator")
    LoadAssets(sr, NaturalGasGenerators, pe, "Natural Gas Generator")
    LoadAssets(sr, SolarGenerators, pe, "Solar Generator")
    LoadAssets(sr, WindGenerators, pe, "Wind Generator")
    LoadAssets(sr, HydroGenerators, pe, "Hydro Generator")
    LoadAssets(sr, UninterruptiblePowerSupplies, pe, "UPS", "Assets", True)

    ' Statistics are added only when a site realization is given and it has entries for this
    ' microgrid and this bus. The ?. yields Nothing when the bus has no realization.
    Dim mgRealize As MicrogridRealization = If(sr Is Nothing, Nothing, sr(Microgrid))
    Dim busRealize As BusStatistics = If(mgRealize Is Nothing, Nothing, mgRealize.BusRealization(Me)?.BusStatistics)
    If busRealize IsNot Nothing Then
      busRealize.LoadPropertyEntries(pe, sr, Me)
    End If
  End Sub

  ''' <summary>
  ''' Lists the assets of one kind on this bus under a "<paramref name="label"/>s" entry (the count),
  ''' one sub-entry per asset giving its name and type. Nothing is added for a kind the bus does not
  ''' hold. <paramref name="sr"/> is accepted for the callers' sake; the listing does not depend on it.
  ''' </summary>
  Private Shared Sub LoadAssets(Of T As IEntity)(sr As SiteRealization, assets As IEnumerable(Of T), pe As PropertyEntry,
                                                label As String, Optional category As String = "Assets",
                                                Optional labelIsAcronym As Boolean = False)
    Dim items As New List(Of T)(assets)
    If items.Count = 0 Then Return
    Dim plural As String = Common.Util.UtilFuncs.Pluralize(label, labelIsAcronym, False)
    Dim kindPE As PropertyEntry = pe.AddSubProperty(plural, items.Count, category, "The " & plural & " on this bus.")
    For Each item In items
      kindPE.AddSubProperty(item.StringID, item.TypeName, category)
    Next
  End Sub
#End Region

#Region "Equality"

  ''' <summary>
  ''' Checks if the given object is a bus equivalent to this one, using the
  ''' overloaded = operator.
  ''' </summary>
  ''' <param name="obj">The bus to compare to.</param>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    ' TryCast yields Nothing both for a non-Bus object and for Nothing, and either case returns
    ' False.
    Dim b As Bus = TryCast(obj, Bus)
    ' This uses the overloaded = operator below, which compares components in order without an
    ' ID map.
    Return b IsNot Nothing AndAlso Me = b
  End Function

  ''' <summary>
  ''' Checks to see if the given entity is equivalent to this. Besides the base
  ''' comparison, the priority and all the components of the buses must match.
  ''' This overload gets included in the general equality check.
  ''' </summary>
  ''' <param name="other">The entity to compare to.</param>
  ''' <param name="idMap">Maps the IDs used when comparing the components.</param>
  Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    ' The base comparison runs first, so a mismatch in inherited state returns before any
    ' component list is walked.
    If Not MyBase.Equals(other, idMap) Then Return False
    Dim o As Bus = TryCast(other, Bus)
    ' Both component lists are compared through idMap, so components with different GUIDs that
    ' the map pairs up still count as equal. Priority and all ten lists must match.
    If o Is Nothing OrElse Not (o._priority = _priority AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myBats, myBats, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myDGens, myDGens, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myPGens, myPGens, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myNGGens, myNGGens, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myHGens, myHGens, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.mySGens, mySGens, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myWGens, myWGens, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myInverters, myInverters, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myUPSs, myUPSs, idMap, True) AndAlso
                                 Common.Entities.UtilFuncs.ItemListEquality(o.myLoadSects, myLoadSects, idMap, True)) Then Return False
    Return True
  End Function

  ''' <summary>
  ''' Checks equivalence of all properties that aren't the GUID. In other words,
  ''' two elements that use different GUIDs but everything else matches are considered
  ''' equivalent.
  ''' </summary>
  ''' <param name="other">The item to compare to.</param>
  ''' <returns>True if the this and the given have the same non-guid properties,
  ''' false otherwise.</returns>
  Public Overrides Overloads Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Dim o As Bus = TryCast(other, Bus)
    ' Each list is compared with an NGC comparer built for its own element type, so component
    ' GUIDs are ignored here, just as the bus's own GUID is.
    If o Is Nothing OrElse Not (o._priority = _priority AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myBats, myBats, NGC(Of Battery)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myDGens, myDGens, NGC(Of DieselGenerator)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myPGens, myPGens, NGC(Of PropaneGenerator)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myNGGens, myNGGens, NGC(Of NaturalGasGenerator)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myHGens, myHGens, NGC(Of HydroGenerator)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.mySGens, mySGens, NGC(Of SolarGenerator)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myWGens, myWGens, NGC(Of WindGenerator)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myInverters, myInverters, NGC(Of Inverter)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myUPSs, myUPSs, NGC(Of UninterruptiblePowerSupply)()) AndAlso
                                  Common.Collections.UtilFuncs.ItemListEquality(o.myLoadSects, myLoadSects, NGC(Of ILoadSection)())) Then Return False
    Return True
  End Function
  ''' <summary>
  ''' This method checks to see if two busses are equivalent.
  ''' </summary>
  ''' <term> Two busses are equal if they have all their variables equal
  ''' to those in the other bus and they have the same components in the same order.</term>
  Public Overloads Shared Operator =(o1 As Bus, o2 As Bus) As Boolean
    ' This also covers both arguments being Nothing.
    If o1 Is o2 Then Return True
    ' The casts make Node's = operator compare the inherited state; writing o1 = o2 here would
    ' call this operator again and recurse without end.
    If Not (CType(o1, Node) = CType(o2, Node)) Then Return False
    ' Nothing is passed for the comparer, unlike NonGUIDEquals, which passes a per-type
    ' comparer.
    If Not (o1._priority = o2._priority AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myBats, o2.myBats, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myDGens, o2.myDGens, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myPGens, o2.myPGens, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myNGGens, o2.myNGGens, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myHGens, o2.myHGens, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.mySGens, o2.mySGens, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myWGens, o2.myWGens, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myInverters, o2.myInverters, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myUPSs, o2.myUPSs, Nothing) AndAlso
            Common.Collections.UtilFuncs.ItemListEquality(o1.myLoadSects, o2.myLoadSects, Nothing)) Then Return False
    Return True
  End Operator

  ''' <summary>
  ''' Overload for the <> operator necessary be Visual Basic.
  ''' </summary>
  Public Overloads Shared Operator <>(o1 As Bus, o2 As Bus) As Boolean
    ' In Visual Basic, Not binds looser than =, so this negates the whole bus comparison rather
    ' than o1.
    Return Not o1 = o2
  End Operator
#End Region

  ''' <summary>
  ''' Serializes this bus into the given serialization parent node.
  ''' </summary>
  ''' <param name="into">The node that will be the serialized form of this
  ''' bus.</param>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                      forAppVersion As Version,
                                      Optional errLog As Logging.Log = Nothing) As Logging.Log
    ' The base node is written first, and Deserialize reads the base first as well.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    'In serializing the components of the bus, it is important to
    'maintain the order and type of them.
    Common.Entities.UtilFuncs.SerializeEntities(into, myLoadSects, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myDGens, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myNGGens, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myPGens, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, mySGens, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myWGens, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myHGens, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myBats, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myInverters, typeTag, errLog)
    Common.Entities.UtilFuncs.SerializeEntities(into, myUPSs, typeTag, errLog)
    'The tags of the constituent elements of the bus are named the same, so
    'the priority must be set apart under a specific tag.
    into.AddInt32(PRIORITY_TAG, _priority)
    Return errLog
  End Function

  ''' <summary>
  ''' Deserializes the given element into this.
  ''' </summary>
  ''' <seealso cref="Serialize"/>
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                        forAppVersion As Version,
                                        Optional errLog As Logging.Log = Nothing) As Logging.Log
    ' The base is read before any component lists, mirroring Serialize.
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' Only the load section list gets a type list, holding WaterPump. The other lists pass False
    ' in that position.
    Dim noPumpTypes As New Common.Collections.List(Of Type)
    noPumpTypes.Add(GetType(WaterPump))
    ' Name checking is suspended while the component lists are refilled from the archive, and
    ' the Finally block resumes it even if a read throws, so the bus is never left with checking
    ' switched off.
    SuspendNameChecking()
    Try
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myLoadSects,
                                    noPumpTypes, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myDGens, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myNGGens, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myPGens, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, mySGens, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myWGens, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myHGens, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myBats, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myInverters, False, New Object() {Me})
      Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myUPSs, False, New Object() {Me})
    Finally
      ResumeNameChecking()
    End Try
    ' Priority is read after the components under its own tag, with 0 passed as the fallback
    ' value.
    _priority = Common.Serialization.UtilFuncs.ExtractInt32(from, PRIORITY_TAG, 0, errLog, StringID, "")
    Return errLog
  End Function

  Private Function SerializeLoadSections(typeTag As Object, into As IOutputArchiveNode,
                                         forAppVersion As Version,
                                         Optional errLog As Logging.Log = Nothing) As ICollection(Of Guid)
    Dim ret As New List(Of Guid)(24)
    Common.Entities.UtilFuncs.SerializeEntities(into, Me.myLoadSects, typeTag, errLog)
    Return ret
  End Function


  ''' <summary>
  ''' Called to resolve all the references referenced from the components of
  ''' this collection.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' All ten component lists are resolved, including propane generators, even though they come
    ' last here.
    Common.Entities.UtilFuncs.ResolveAllReferences(New IEnumerable(Of IEntity)() {myLoadSects,
                                                                  myDGens,
                                                                  myNGGens,
                                                                  mySGens,
                                                                  myWGens,
                                                                  myHGens,
                                                                  myBats,
                                                                  myInverters,
                                                                  myUPSs,
                                                                  myPGens})
  End Sub

  Private Function ResolvePump(pid As Guid) As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Verifies that all references in this bus are resolved (nonnull).
  ''' </summary>
  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    ' The same ten lists as in ResolveAllReferences are verified, and errors are added to
    ' errLog.
    Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, New IEnumerable(Of IEntity)() {myLoadSects,
                                                                               myDGens,
                                                                               myNGGens,
                                                                               mySGens,
                                                                               myWGens,
                                                                               myHGens,
                                                                               myBats,
                                                                               myInverters,
                                                                               myUPSs,
                                                                               myPGens})
    Return errLog
  End Function

  ''' <summary>
  ''' Clears the specification caches of the sources to this bus.
  ''' </summary>
  Public Sub ClearStoreSpecificationCaches()
    ' Load sections are not part of this list, so their specification caches are left untouched.
    UtilFuncs.ClearStoreSpecificationCaches(New IEnumerable(Of ISpecifiedBase)() {myDGens,
                                                                                  myNGGens,
                                                                                  mySGens,
                                                                                  myWGens,
                                                                                  myHGens,
                                                                                  myBats,
                                                                                  myInverters,
                                                                                  myUPSs,
                                                                                  myPGens})
  End Sub

  ''' <summary>
  ''' Gathers the list of unresolved specifications in this bus.
  ''' </summary>
  ''' <param name="specList">The list of specifications that will be populated. If it is not given
  ''' then a new list will be returned by this function.</param>
  ''' <returns>The list of unresolved specifications for this bus.</returns>
  Public Function GatherUnresolvedSpecifications(
      Optional specList As Common.Collections.IList(Of UnresolvedSpecInfo) = Nothing) As Common.Collections.IReadOnlyList(Of UnresolvedSpecInfo)
    ' When a list is passed in, results are appended to it, and that same list is returned.
    If specList Is Nothing Then specList = New Common.Collections.List(Of UnresolvedSpecInfo)(24)
    ' Load sections are not searched for unresolved specifications.
    UtilFuncs.GatherUnresolvedSpecifications(specList,
                                             New IEnumerable(Of ISpecifiedBase)() {myDGens,
                                             myNGGens,
                                             myPGens,
                                             mySGens,
                                             myWGens,
                                             myHGens,
                                             myBats,
                                             myInverters,
                                             myUPSs})

    Return specList
  End Function

  ''' <summary>
  ''' This sets the priority directly, with no undo pack or event.
  ''' </summary>
  Protected Sub ResetPriority(toVal As Integer)
    _priority = toVal
  End Sub

  ''' <summary>
  ''' Handles the event of a load section being added (before it actually is added
  ''' to the bus).
  ''' </summary>
  Private Sub me_AddingLoadSection(sender As Bus, args As ModifyingListEventArgs(Of ILoadSection)) Handles Me.AddingLoadSection
    ' This runs before the item is added, so cancelling leaves the list unchanged. The name is
    ' checked only against other load sections on this bus, and not at all while _validateNames
    ' is false.
    If _validateNames AndAlso Not Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myLoadSects) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", Common.Logging.LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Handles the event of a load section being added to this bus.
  ''' </summary>
  Private Sub me_AddedLoadSection(sender As Object, args As ModifiedListWithUndoEventArgs(Of ILoadSection)) Handles Me.AddedLoadSection
    ' The rename handler lets the bus check renames after the section is on it. The removal
    ' handler must detach the same AddressOf target, or renames of a removed section would still
    ' reach this bus.
    AddHandler args.Item.ChangingStringID, AddressOf loadSection_ChangingStringID
    AddLoadSectionHandlers(args.Item)
    ' Aggregated load statistics depend on the set of load sections, so the cached values are
    ' dropped whenever one is added.
    ClearLoadStatCache()

    'Also set the voltage of the load section.
    If UtilFuncs.VoltageCompare(args.Item.Voltage, Complex.Zero) Then
      args.Item.Voltage(args.UndoPack) = Voltage
    End If
  End Sub

  ''' <summary>
  ''' Handles the event of a load section being removed from this bus.
  ''' </summary>
  Private Sub me_RemovedLoadSection(sender As Object, args As ModifiedListWithUndoEventArgs(Of ILoadSection)) Handles Me.RemovedLoadSection
    RemoveHandler args.Item.ChangingStringID, AddressOf loadSection_ChangingStringID
    RemoveLoadSectionHandlers(args.Item)
    ' Handlers are detached and the cache is cleared before OnDeleted is called with the same
    ' undo pack as the removal.
    ClearLoadStatCache()
    args.Item.OnDeleted(args.UndoPack)
  End Sub

  ''' <summary>
  ''' Handles the event of a diesel generator being added (before it actually is added
  ''' to the bus).
  ''' </summary>
  Private Sub me_AddingDieselGenerator(sender As Bus, args As ModifyingListEventArgs(Of DieselGenerator)) Handles Me.AddingDieselGenerator
    ' As with load sections, this checks uniqueness against the bus's diesel generators only,
    ' before the add.
    If _validateNames AndAlso Not Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myDGens) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", Common.Logging.LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Handles the event of a diesel generator being added to this bus.
  ''' </summary>
  Private Sub me_AddedDieselGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselGenerator)) Handles Me.AddedDieselGenerator
    ' Generators get only the rename handler. Unlike load sections, no cache is cleared and no
    ' voltage is set.
    AddHandler args.Item.ChangingStringID, AddressOf dieselGen_ChangingStringID
  End Sub

  ''' <summary>
  ''' Handles the event of a diesel generator being removed from this bus.
  ''' </summary>
  Private Sub me_RemovedDieselGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselGenerator)) Handles Me.RemovedDieselGenerator
    ' The handler is detached before OnDeleted, so the deleted generator's renames no longer
    ' reach this bus.
    RemoveHandler args.Item.ChangingStringID, AddressOf dieselGen_ChangingStringID
    args.Item.OnDeleted(args.UndoPack)
  End Sub

  ''' <summary>
  ''' Handles the event of a natural gas generator being added (before it actually is added
  ''' to the bus).
  ''' </summary>
  Private Sub me_AddingNaturalGasGenerator(sender As Bus, args As ModifyingListEventArgs(Of NaturalGasGenerator)) Handles Me.AddingNaturalGasGenerator
    ' As with load sections, this checks uniqueness against the bus's natural gas generators
    ' only, before the add.
    If _validateNames AndAlso Not Common.Identified.UtilFuncs.CheckIDUniqueness(args.Item.StringID, myNGGens) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the bus.", Common.Logging.LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Handles the event of a natural gas generator being added to this bus.
  ''' </summary>
  Private Sub me_AddedNaturalGasGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator)) Handles Me.AddedNaturalGasGenerator
    AddHandler args.Item.ChangingStringID, AddressOf natGasGen_ChangingStringID
  End Sub

  ''' <summary>
  ''' Handles the event of a natural gas generator being removed from this bus.
  ''' </summary>
  Private Sub me_RemovedNaturalGasGenerator(sender As Object, args As ModifiedListWithUndoEventArgs(Of NaturalGasGenerator)) Handles Me.RemovedNaturalGasGenerator
    ' The handler is detached before OnDeleted is called with the removal's undo pack.
    RemoveHandler args.Item.ChangingStringID, AddressOf natGasGen_ChangingStringID
    args.Item.OnDeleted(args.UndoPack)
  End Sub
End Class
