Imports System.Linq.Expressions
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization
Imports DRANONO

Partial Public Class Site : Inherits SystemOfSystems

#Region "Core"

  ''' <summary>
  ''' Gather all stored data paths into the specified set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredDataPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    ' Every gatherer adds to this one set, so a path that appears under two profile kinds is kept
    ' only once. The capacity of 16 is only a starting size.
    If into Is Nothing Then into = New HashSet(Of String)(16)
    Call GatherAllStoredSolarPaths(into)
    Call GatherAllStoredDemandPaths(into)
    Call GatherAllStoredWindPaths(into)
    Call GatherAllStoredHydroPaths(into)
    Call GatherAllStoredReservoirPaths(into)
    Call GatherAllStoredLoadPaths(into)
    Call GatherAllStoredThermalPaths(into)
    Return into
  End Function

  ''' <summary>
  ''' Gathers the filenames of the solar profiles and stores them in the set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredSolarPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    Return GatherAllMicrogridPaths(into, Sub(mg, i) mg.GatherAllStoredSolarPaths(i))
  End Function

  ''' <summary>
  ''' Gathers the filenames of the wind profiles and stores them in the set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredWindPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    Return GatherAllMicrogridPaths(into, Sub(mg, i) mg.GatherAllStoredWindPaths(i))
  End Function

  ''' <summary>
  ''' Gathers the filenames of the hydro profiles and stores them in the set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredHydroPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    Return GatherAllMicrogridPaths(into, Sub(mg, i) mg.GatherAllStoredHydroPaths(i))
  End Function

  ''' <summary>
  ''' Gathers the filenames of the load profiles and stores them in the set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredLoadPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    Return GatherAllMicrogridPaths(into, Sub(mg, i) mg.GatherAllStoredLoadPaths(i))
  End Function

  ''' <summary>
  ''' Gathers the filenames of the thermal profiles and stores them in the set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredThermalPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    Return GatherAllMicrogridPaths(into, Sub(mg, i) mg.GatherAllStoredThermalPaths(i))
  End Function

  ''' <summary>
  ''' Gathers the filenames of the demand profiles and stores them in the set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredDemandPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    ' Nothing is added at site level. The set passed in comes back unchanged, or a new empty set
    ' when none was given.
    If into Is Nothing Then Return New HashSet(Of String)()
    Return into
  End Function

  ''' <summary>
  ''' Gathers the filenames of the reservoir profiles and stores them in the set.
  ''' </summary>
  ''' <param name="into">Where to store the paths.  Leave Nothing to create new set.</param>
  Public Function GatherAllStoredReservoirPaths(Optional into As HashSet(Of String) = Nothing) As HashSet(Of String)
    ' Nothing is added at site level. The set passed in comes back unchanged, or a new empty set
    ' when none was given.
    If into Is Nothing Then Return New HashSet(Of String)()
    Return into
  End Function


  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    'Check that we have something to serialize.  This is the spot in the model where we know everything has been
    'constrained against the comittments.  This error handling can not occur during committment recalculation.
    ValidateAllModelCommittments()

    ' The base data is written first, then the utility, the entity collections and the fuel
    ' prices. Deserialize reads the collections back in the same sequence: resources first, then
    ' missions, mission functions, groups and dependencies.
    Dim newEL = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' The utility node is keyed by its GUID string. Deserialize takes the first PowerUtility child
    ' it finds.
    Call into.AddChild(_utility, typeTag, _utility.GUID.ToString(), newEL)

    Call Common.Entities.UtilFuncs.SerializeEntities(into, myWindResources, typeTag, newEL)
    Call Common.Entities.UtilFuncs.SerializeEntities(into, mySolarResources, typeTag, newEL)
    Call Common.Entities.UtilFuncs.SerializeEntities(into, myHydroResources, typeTag, newEL)

    Call Common.Entities.UtilFuncs.SerializeEntities(into, myMissions, typeTag, newEL)
    Call Common.Entities.UtilFuncs.SerializeEntities(into, myMissionFuncs, typeTag, newEL)
    Call Common.Entities.UtilFuncs.SerializeEntities(into, myGroups, typeTag, newEL)
    Call Common.Entities.UtilFuncs.SerializeEntities(into, myNecDeps, typeTag, newEL)

    Call into.AddDouble(DIESEL_COST_TAG, _dieselFuelCost)
    Call into.AddDouble(DIESEL_DEL_CHRG_TAG, _dieselDeliveryCharge)
    Call into.AddDouble(PROPANE_COST_TAG, _propaneFuelCost)
    Call into.AddDouble(PROPANE_DEL_CHRG_TAG, _propaneDeliveryCharge)
    Call into.AddDouble(NAT_GAS_COST_TAG, _natGasCost)

    Return newEL
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    Dim newEL = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Any cost or probability constraint still in Constraints after the base load is taken out
    ' here, so a loaded site never carries either one in that list.
    If CostConstraint IsNot Nothing Then Call Constraints.Remove(CostConstraint)
    If ProbabilityConstraint IsNot Nothing Then Call Constraints.Remove(ProbabilityConstraint)

    ' First throws when the archive holds no PowerUtility child, so a site archive must always
    ' contain one. Any further utility nodes are ignored.
    Dim util As IReadOnlyCollection(Of IInputArchiveNode) = from.ChildrenOfType(GetType(PowerUtility))
    _utility = util.First.Deserialize(Of PowerUtility)(typeTag, newEL, Me).First

    ' Name checking is suspended while stored entities are loaded, so items from the archive are
    ' added without the uniqueness tests in the Adding handlers. The Finally turns checking back
    ' on even when a load throws.
    SuspendNameChecking()
    Try
      Call Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, newEL, myWindResources, False)
      Call Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, newEL, mySolarResources, False)
      Call Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, newEL, myHydroResources, False)

      ' These entity types are built with the site as owner, so Me is passed in. Resources are
      ' built without one.
      Call Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, newEL, myMissions, False, Me)
      Call Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, newEL, myMissionFuncs, False, Me)
      Call Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, newEL, myGroups, False, Me)
      Call Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, newEL, myNecDeps, False, Me)
    Finally
      ResumeNameChecking()
    End Try

    ' Each price is read back by the tag Serialize wrote it under, with 0.0 passed as the fallback
    ' for that tag.
    _dieselFuelCost = ExtractDouble(from, DIESEL_COST_TAG, 0.0#, newEL, StringID)
    _dieselDeliveryCharge = ExtractDouble(from, DIESEL_DEL_CHRG_TAG, 0.0#, newEL, StringID)
    _propaneFuelCost = ExtractDouble(from, PROPANE_COST_TAG, 0.0#, newEL, StringID)
    _propaneDeliveryCharge = ExtractDouble(from, PROPANE_DEL_CHRG_TAG, 0.0#, newEL, StringID)
    _natGasCost = ExtractDouble(from, NAT_GAS_COST_TAG, 0.0#, newEL, StringID)

    ' Every loaded site ends with technology areas switched off, whatever the base load left.
    UseTechnologyAreas = False
    Return newEL
  End Function

  Public Overrides Sub ResolveAllReferences()
    Call MyBase.ResolveAllReferences()
    ' The utility can be Nothing before a site has been loaded, hence the guard. The same holds in
    ' VerifyAllReferencesResolved.
    If _utility IsNot Nothing Then _utility.ResolveAllReferences()
    Call Common.Entities.UtilFuncs.ResolveAllReferences(myWindResources, mySolarResources, myHydroResources,
                                        myMissions, myMissionFuncs,
                                        myGroups, myNecDeps)
  End Sub

  Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyAllReferencesResolved(errLog)
    If _utility IsNot Nothing Then _utility.VerifyAllReferencesResolved(errLog)
    Call Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myWindResources, mySolarResources, myHydroResources,
                                               myMissions, myMissionFuncs,
                                               myGroups, myNecDeps)
    Return errLog
  End Function

  Public Sub ClearStoreSpecificationCaches()
    ' The caches live in each microgrid. With no microgrids this does nothing.
    For Each mg In myMicrogrids
      Call mg.ClearStoreSpecificationCaches()
    Next
  End Sub

  Public Function GatherUnresolvedSpecifications(Optional specList As IList(Of UnresolvedSpecInfo) = Nothing) As IReadOnlyList(Of UnresolvedSpecInfo)
    ' A caller can pass one list to collect from several sources. The same list is returned. The
    ' capacity of 24 is only a starting size.
    If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)
    For Each mg In myMicrogrids
      Call mg.GatherUnresolvedSpecifications(specList)
    Next
    Return specList
  End Function

  ''' <summary>
  ''' Resets the diesel fuel cost from a memento.
  ''' </summary>
  ''' <param name="toVal">The value to reset to.</param>
  Protected Sub ResetDieselFuelCost(toVal As Double)
    _dieselFuelCost = toVal
  End Sub

  ''' <summary>
  ''' Resets the diesel delivery charge from a memento.
  ''' </summary>
  ''' <param name="toVal">The value to reset to.</param>
  Protected Sub ResetDieselDeliveryCharge(toVal As Double)
    _dieselDeliveryCharge = toVal
  End Sub

  ''' <summary>
  ''' Resets the propane fuel cost from a memento.
  ''' </summary>
  ''' <param name="toVal">The value to reset to.</param>
  Protected Sub ResetPropaneFuelCost(toVal As Double)
    _propaneFuelCost = toVal
  End Sub

  ''' <summary>
  ''' Resets the propane delivery charge from a memento.
  ''' </summary>
  ''' <param name="toVal">The value to reset to.</param>
  Protected Sub ResetPropaneDeliveryCharge(toVal As Double)
    _propaneDeliveryCharge = toVal
  End Sub

  ''' <summary>
  ''' Resets the natural gas cost from a memento.
  ''' </summary>
  ''' <param name="toVal">The value to reset to.</param>
  Protected Sub ResetNaturalGasCost(toVal As Double)
    _natGasCost = toVal
  End Sub

  ''' <summary>
  ''' Corrects ownership if ownership has been mangled.
  ''' </summary>
  ''' <param name="ofMod">The model of interest.</param>
  Protected Sub CorrectOwnership(ofMod As DRANONO.Model)
    ' Ownership is only ever raised, never lowered. With a multiplicity of 3 and a total
    ' commitment of 2, the model is added to OwnedModels if absent and its owned quantity is set
    ' to 3, not to the shortfall of 1. A commitment of 3 or more leaves everything as it is.
    Dim shdOwn = Multiplicity(ofMod)
    If TotalCommitment(ofMod) < shdOwn Then
      If Not OwnedModels.Contains(ofMod) Then Call OwnedModels.Add(ofMod)
      OwnedModelQuantity(ofMod) = shdOwn
    End If
  End Sub

  Protected Overrides Sub myModels_CreateNewItem(forList As Object, ByRef item As DRANONO.Model)
    If forList Is myMicrogrids Then
      ' This handles the generic model-list request. Only the microgrid list gets a new item; for
      ' any other list, item is left unchanged.
      item = New Microgrid(Me, GenerateTempName(Of Microgrid)("Microgrid", 1, myMicrogrids, False, False))
    End If
  End Sub

#End Region


#Region "Tied Collections"

  Private Sub TieAllCollections()
    ' Each collection gets undo support and a factory. New items get a temporary name that is
    ' generated against that same collection, starting from 1.
    Call Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Site, SolarResource)(Me, mySolarResources, NameOf(SolarResources), NameOf(SolarResource), Function() New SolarResource(GenerateTempName(Of SolarResource)("Solar Resource", 1, mySolarResources, False, False)))
    Call Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Site, WindResource)(Me, myWindResources, NameOf(WindResources), NameOf(WindResource), Function() New WindResource(GenerateTempName(Of WindResource)("Wind Resource", 1, myWindResources, False, False)))
    Call Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Site, HydroResource)(Me, myHydroResources, NameOf(HydroResources), NameOf(HydroResource), Function() New HydroResource(GenerateTempName(Of HydroResource)("Hydro Resource", 1, myHydroResources, False, False)))

    Call Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Site, Mission)(Me, myMissions, NameOf(Missions), NameOf(Mission), Function() New Mission(Me, GenerateTempName(Of Mission)("Mission", 1, myMissions, False, False)))
    Call Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Site, MissionFunction)(Me, myMissionFuncs, NameOf(MissionFunctions), NameOf(MissionFunction), Function() New MissionFunction(Me, GenerateTempName(Of MissionFunction)("Mission Function", 1, myMissionFuncs, False, False)))
    Call Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Site, SiteNodeGroup)(Me, myGroups, NameOf(NodeGroups), NameOf(NodeGroup), Function() New SiteNodeGroup(Me, GenerateTempName(Of SiteNodeGroup)("Node Group", 1, myGroups, False, False)))
    Call Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, Site, SiteNecessitationDependency)(Me, myNecDeps, NameOf(NecessitationDependencies), "NecessitationDependency", Function() New SiteNecessitationDependency(Me, GenerateTempName(Of SiteNecessitationDependency)("Dependency", 1, myNecDeps, False, False)))

  End Sub

  ''' <summary>
  ''' into is ByRef, so a caller passing Nothing gets the new set in its own variable as well as in
  ''' the return value. Because the set is a HashSet, a profile file used by several microgrids is
  ''' listed once. With no microgrids the set comes back empty.
  ''' </summary>
  Private Function GatherAllMicrogridPaths(ByRef into As HashSet(Of String), gatherMeth As Action(Of Microgrid, HashSet(Of String))) As HashSet(Of String)
    If into Is Nothing Then into = New HashSet(Of String)(3)
    For Each mg In myMicrogrids
      gatherMeth(mg, into)
    Next
    Return into
  End Function


  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddingSolarResource(sender As Site, args As ModifyingListEventArgs(Of SolarResource)) Handles Me.AddingSolarResource
    ' A duplicate name cancels the add with a reason, but only while name checking is on. During
    ' deserialization this test is skipped.
    If _validateNames AndAlso
       Not CheckIDUniqueness(args.Item.StringID, mySolarResources) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the site.")
    End If
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddedSolarResource(sender As Object, args As ModifiedListWithUndoEventArgs(Of SolarResource)) Handles Me.AddedSolarResource
    ' The rename handler is attached only while the item is in the list. A later rename is then
    ' checked against the same collection.
    AddHandler args.Item.ChangingStringID, AddressOf solarResource_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_RemovedSolarResource(sender As Object, args As ModifiedListWithUndoEventArgs(Of SolarResource)) Handles Me.RemovedSolarResource
    ' Detaching the handler stops a removed resource's renames from being checked against this
    ' site, and drops the item's reference back to the site.
    RemoveHandler args.Item.ChangingStringID, AddressOf solarResource_ChangingStringID
  End Sub

  Private Sub solarResource_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    ' Renames are tested against solar resources only. A wind resource may share the name.
    Call UtilFuncs.entity_ChangingStringID(Of Guid, SolarResource)(who, Me, mySolarResources, "Solar Resource", args)
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddingWindResource(sender As Site, args As ModifyingListEventArgs(Of WindResource)) Handles Me.AddingWindResource
    If _validateNames AndAlso
       Not CheckIDUniqueness(args.Item.StringID, myWindResources) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the site.")
    End If
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddedWindResource(sender As Object, args As ModifiedListWithUndoEventArgs(Of WindResource)) Handles Me.AddedWindResource
    AddHandler args.Item.ChangingStringID, AddressOf windResource_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_RemovedWindResource(sender As Object, args As ModifiedListWithUndoEventArgs(Of WindResource)) Handles Me.RemovedWindResource
    RemoveHandler args.Item.ChangingStringID, AddressOf windResource_ChangingStringID
  End Sub

  Private Sub windResource_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    Call UtilFuncs.entity_ChangingStringID(Of Guid, WindResource)(who, Me, myWindResources, "Wind Resource", args)
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddingHydroResource(sender As Site, args As ModifyingListEventArgs(Of HydroResource)) Handles Me.AddingHydroResource
    If _validateNames AndAlso
       Not CheckIDUniqueness(args.Item.StringID, myHydroResources) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the site.")
    End If
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddedHydroResource(sender As Object, args As ModifiedListWithUndoEventArgs(Of HydroResource)) Handles Me.AddedHydroResource
    AddHandler args.Item.ChangingStringID, AddressOf hydroResource_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_RemovedHydroResource(sender As Object, args As ModifiedListWithUndoEventArgs(Of HydroResource)) Handles Me.RemovedHydroResource
    RemoveHandler args.Item.ChangingStringID, AddressOf hydroResource_ChangingStringID
  End Sub

  Private Sub hydroResource_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    Call UtilFuncs.entity_ChangingStringID(Of Guid, HydroResource)(who, Me, myHydroResources, "Hydro Resource", args)
  End Sub


  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddingMission(sender As Site, args As ModifyingListEventArgs(Of Mission)) Handles Me.AddingMission
    If _validateNames AndAlso
       Not CheckIDUniqueness(args.Item.StringID, myMissions) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the site.")
    End If
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddedMission(sender As Object, args As ModifiedListWithUndoEventArgs(Of Mission)) Handles Me.AddedMission
    AddHandler args.Item.ChangingStringID, AddressOf mission_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_RemovedMission(sender As Object, args As ModifiedListWithUndoEventArgs(Of Mission)) Handles Me.RemovedMission
    RemoveHandler args.Item.ChangingStringID, AddressOf mission_ChangingStringID
  End Sub

  Private Sub mission_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    Call UtilFuncs.entity_ChangingStringID(Of Guid, Mission)(who, Me, myMissions, "Mission", args)
  End Sub


  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddingMissionFunction(sender As Site, args As ModifyingListEventArgs(Of MissionFunction)) Handles Me.AddingMissionFunction
    If _validateNames AndAlso
       Not CheckIDUniqueness(args.Item.StringID, myMissionFuncs) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the site.")
    End If
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddedMissionFunction(sender As Object, args As ModifiedListWithUndoEventArgs(Of MissionFunction)) Handles Me.AddedMissionFunction
    AddHandler args.Item.ChangingStringID, AddressOf missionFunc_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_RemovedMissionFunction(sender As Object, args As ModifiedListWithUndoEventArgs(Of MissionFunction)) Handles Me.RemovedMissionFunction
    RemoveHandler args.Item.ChangingStringID, AddressOf missionFunc_ChangingStringID
  End Sub

  Private Sub missionFunc_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    Call UtilFuncs.entity_ChangingStringID(Of Guid, MissionFunction)(who, Me, myMissionFuncs, "Mission Function", args)
  End Sub


  Private Sub myMicrogrids_CreateNewItem(sender As Object, ByRef item As Microgrid) Handles myMicrogrids.CreateNewItem
    item = New Microgrid(Me, GenerateTempName(Of Microgrid)("Microgrid", 1, myMicrogrids, False, False))
  End Sub

  ''' <remarks>When a model is added to the microgrid, also make sure it is in the site.  That way one can add microgrids that work by adding a single model and the site is adjusted to match.</remarks>
  Private Sub myMicrogrids_AddedItem(sender As Object, args As ModifiedListEventArgs(Of Microgrid)) Handles myMicrogrids.AddedItem
    ' This keeps mySOS.Models in step with the microgrid list. The Contains guard stops a
    ' microgrid that is already a model from being added twice.
    If Not mySOS.Models.Contains(args.Item) Then Call mySOS.Models.Add(args.Item)
  End Sub

  ''' <remarks>When a model is removed from the microgrid, also make sure it is removed from the site.  That way one can remove microgrids by deleting a single model and the site is adjusted to match.  It also prevents errors when users delete models from the site without un-checking them in the microgrid.</remarks>
  Private Sub myMicrogrids_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of Microgrid)) Handles myMicrogrids.RemovedItem
    ' The Contains guard means removing a microgrid that is no longer among the models does
    ' nothing.
    If mySOS.Models.Contains(args.Item) Then Call mySOS.Models.Remove(args.Item)
  End Sub


  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddingNodeGroup(sender As Site, args As ModifyingListEventArgs(Of SiteNodeGroup)) Handles Me.AddingNodeGroup
    If _validateNames AndAlso
       Not CheckIDUniqueness(args.Item.StringID, myGroups) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the site.")
    End If
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddedNodeGroup(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNodeGroup)) Handles Me.AddedNodeGroup
    AddHandler args.Item.ChangingStringID, AddressOf nodeGroup_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_RemovedNodeGroup(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNodeGroup)) Handles Me.RemovedNodeGroup
    RemoveHandler args.Item.ChangingStringID, AddressOf nodeGroup_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddingNecessitationDependency(sender As Site, args As ModifyingListEventArgs(Of SiteNecessitationDependency)) Handles Me.AddingNecessitationDependency
    If _validateNames AndAlso
       Not CheckIDUniqueness(args.Item.StringID, myNecDeps) Then
      args.CancelWithReason(args.Item.TypeName & " names must be unique and one with the name """ & args.Item.StringID & """ already exists in the microgrid.")
    End If
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_AddedNecessitationDependency(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency)) Handles Me.AddedNecessitationDependency
    AddHandler args.Item.ChangingStringID, AddressOf necDep_ChangingStringID
  End Sub

  ''' <remarks>All work is done by TieObservableCollectionOfEntityWithUndo</remarks>
  Private Sub me_RemovedNecessitationDependency(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency)) Handles Me.RemovedNecessitationDependency
    RemoveHandler args.Item.ChangingStringID, AddressOf necDep_ChangingStringID

    ' Of all the collections here, only dependencies get OnDeleted when removed. It receives the
    ' undo pack so the deletion can be reversed along with the removal.
    Call args.Item.OnDeleted(args.UndoPack)
  End Sub


#End Region

End Class
