' Defines how a Site, a system of systems restricted to microgrid models, builds its state, keeps
' its microgrid list in step with its models, and deep-copies another site. Base-class model
' events flow from me_AddingModel, which filters, to me_AddedModel and me_RemovedModel, which
' maintain myMicrogrids through AssignModel and OnModelRemoved. The copy constructor clones
' resources first and then the mission, function, dependency and group entities through
' DuplicateResources and DuplicateAll, recording old-to-new GUIDs in IDMapManager while name
' checking is suspended. Log message prototypes keyed by ERRS are registered once, in the shared
' constructor.
Imports MDT.XForm.UndoRedo
Imports Backpack = Common.Backpack
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.UtilFuncs
Imports Common.Reflection
Imports Common.Units
Imports Common.Util
Imports Common.Util.Convert
Imports Common.Util.UtilFuncs
Imports NotImplExc = Common.Backpack.NotImplementedException
Imports System.Reflection
Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports TMO = DRANONO

Partial Public Class Site
  Inherits TMO.SystemOfSystems

#Region "Types"
  ''' <summary>
  ''' Keys for the log prototypes registered in the shared constructor. The LT_0 members flag costs
  ''' or charges below zero.
  ''' </summary>
  Private Enum ERRS
    NO_MGS
    DIESEL_COST_LT_0
    DIESEL_DEL_CHG_LT_0
    PROPANE_COST_LT_0
    PROPANE_DEL_CHG_LT_0
    NAT_GAS_COST_LT_0
  End Enum
#End Region 'Types

#Region "Fields"

  ''' <summary>
  ''' Shared by all sites and keyed by the ERRS values as integers. It holds one message prototype
  ''' per code.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As Common.Logging.LogEntryManager(Of Integer) = _
  New Common.Logging.LogEntryManager(Of Integer)(GetType(Site), False)
  ''' <summary>
  ''' Cached once per type. Type.EmptyTypes selects the non-indexed property of that name, and
  ''' GetProperty yields Nothing if no such public property exists.
  ''' </summary>
  Private Shared ReadOnly DIESEL_DEL_CHRG_PROP As PropertyInfo = _
        GetType(Site).GetProperty("DieselDeliveryCharge", Type.EmptyTypes)
  Private Shared ReadOnly DIESEL_FUEL_COST_PROP As PropertyInfo = _
        GetType(Site).GetProperty("DieselFuelCost", Type.EmptyTypes)
  Private Shared ReadOnly PROPANE_DEL_CHRG_PROP As PropertyInfo = _
        GetType(Site).GetProperty("PropaneDeliveryCharge", Type.EmptyTypes)
  Private Shared ReadOnly PROPANE_FUEL_COST_PROP As PropertyInfo = _
        GetType(Site).GetProperty("PropaneFuelCost", Type.EmptyTypes)
  Private Shared ReadOnly NAT_GAS_COST_PROP As PropertyInfo =
    GetType(Site).GetProperty("NaturalGasCost", Type.EmptyTypes)

#End Region 'Fields

#Region "Events"

#End Region 'Events

#Region "Methods"

  ''' <summary>
  ''' When into is Nothing, a new set with initial capacity 3 is created and returned. Because into
  ''' is ByRef, the caller's variable also ends up holding that set.
  ''' </summary>
  Private Function GatherAllWaterNetworkPaths(ByRef into As Common.Collections.HashSet(Of String),
                                              gatherMeth As Action(Of WaterNetwork, Common.Collections.HashSet(Of String))) As Common.Collections.HashSet(Of String)
    If into Is Nothing Then into = New Common.Collections.HashSet(Of String)(3)

    Return into
  End Function

  ''' <summary>
  ''' Retrieves items of a specified type from all microgrids within a site.
  ''' </summary>
  ''' <typeparam name="ObjT">The type of items to retrieve.</typeparam>
  ''' <param name="getFunc">The function used to extract items of type <typeparamref name="ObjT"/> from each microgrid.</param>
  ''' <returns>
  ''' An <see cref="UIDKeyedCollection{ObjT}"/> containing all items of type <typeparamref name="ObjT"/> 
  ''' collected from the microgrids within the site.
  ''' </returns>
  ''' <remarks>
  ''' This method iterates through all microgrids within the site and applies the provided extraction function 
  ''' (<paramref name="getFunc"/>) to retrieve items of type <typeparamref name="ObjT"/>. The results are combined 
  ''' into a single <see cref="UIDKeyedCollection{ObjT}"/>.
  ''' </remarks>
  Private Function GetMicrogridItems(Of ObjT As IUniquelyIdentified)(
                                getFunc As Func(Of Microgrid, Common.Collections.IReadOnlyKeyedCollection(Of Guid, ObjT))) As UIDKeyedCollection(Of ObjT)
    ' A fresh collection is built on each call, so an empty result comes back when the site has no
    ' microgrids.
    Dim toRet As New UIDKeyedCollection(Of ObjT)
    For Each m As Microgrid In myMicrogrids
      CopyTo(getFunc(m), toRet)
    Next

    Return toRet
  End Function

  Private Sub me_AddingModel(sender As TMO.SystemOfSystems,
                             args As ModifyingListEventArgs(Of TMO.Model)) Handles MyBase.AddingModel
    ' Both casts are tried so each kind of model can be checked separately below.
    Dim asMg = TryCast(args.Item, Microgrid), asWN = TryCast(args.Item, WaterNetwork)

    ' Anything that is neither a microgrid nor a water network is refused with an error-category
    ' reason.
    If asMg Is Nothing AndAlso asWN Is Nothing _
  Then args.CancelWithReason("Cannot add models that are not microgrids or water networks to Sites", LogCategories.Error)

    ' An empty water network is cancelled silently. A non-empty one is cancelled with a warning,
    ' so no water network reaches me_AddedModel through this path.
    If asWN IsNot Nothing Then
      If asWN.IsEmpty Then
        args.Cancel = True ' Do not attempt to add empty water networks; Ignore them
      Else
        'But if it's not empty--we have a problem
        args.CancelWithReason("Attempting to add a water network model to a version of the MDT that does not support them.  " +
                              "The water network will be ignored.", LogCategories.WARNING)
      End If
    End If
  End Sub

  Private Sub me_AddedModel(sender As TMO.SystemOfSystems,
                            args As ModifiedListWithUndoEventArgs(Of TMO.Model)) Handles MyBase.AddedModel
    ' Only models that passed me_AddingModel arrive here.
    AssignModel(args.Item)
  End Sub

  Private Sub me_RemovedModel(sender As TMO.SystemOfSystems,
                              args As ModifiedListWithUndoEventArgs(Of TMO.Model)) Handles MyBase.RemovedModel
    OnModelRemoved(args.Item)
  End Sub

  ''' <summary>
  ''' The Contains check keeps a microgrid listed once even if both the copy constructor loop and
  ''' the AddedModel handler see it.
  ''' </summary>
  Private Sub AssignModel(m As TMO.Model)
    Dim asMg As Microgrid = TryCast(m, Microgrid)

    If asMg IsNot Nothing AndAlso
     Not myMicrogrids.Contains(asMg) Then
      myMicrogrids.Add(asMg)
    End If
  End Sub

  ''' <summary>
  ''' Models that are not microgrids are ignored.
  ''' </summary>
  Private Sub OnModelRemoved(m As TMO.Model)
    Dim asMg = TryCast(m, Microgrid)

    If asMg IsNot Nothing Then myMicrogrids.Remove(asMg)
  End Sub

  Private Sub necDep_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    ' Passes this site, the owning collection and a display label to one shared helper, which
    ' nodeGroup_ChangingStringID reuses for groups.
    UtilFuncs.entity_ChangingStringID(Of Guid, SiteNecessitationDependency)(CType(who, SiteNecessitationDependency), Me, myNecDeps, "Dependency", args)
  End Sub

  Private Sub nodeGroup_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
    UtilFuncs.entity_ChangingStringID(Of Guid, SiteNodeGroup)(CType(who, SiteNodeGroup), Me, myGroups, "Group", args)
  End Sub

  Private Sub me_AddedConstraint(sender As TMO.SystemOfSystems,
                                 args As ModifiedListWithUndoEventArgs(Of TMO.SOSConstraint)) Handles MyBase.AddedConstraint
    ' Only the two site mission constraint types get a default target. Other constraint types pass
    ' through untouched.
    Dim asSmC = TryCast(args.Item, SiteMissionConstraint), asSmFC = TryCast(args.Item, SiteMissionFunctionConstraint)

    If asSmC IsNot Nothing Then
      ' The default applies only when exactly one candidate exists. With 0 or 2 missions the new
      ' constraint is left unassigned. The assignment is recorded in args.UndoPack so undoing the
      ' add also reverts it.
      Dim mis = Missions
      If mis.Count = 1 Then asSmC.Mission(args.UndoPack) = mis.First

    ElseIf asSmFC IsNot Nothing Then
      Dim mfs = MissionFunctions
      If mfs.Count = 1 Then asSmFC.MissionFunction(args.UndoPack) = mfs.First
    End If
  End Sub

  ''' <summary>
  ''' Clones through ISiteEntity.Clone, passing Me so each clone is built against this site rather
  ''' than the source site.
  ''' </summary>
  Private Sub DuplicateAll(Of ET As {Common.Entities.Entity, ISiteEntity})(
   from As Common.Collections.IReadOnlyCollection(Of ET), into As Common.Collections.IKeyedCollection(Of Guid, ET),
                                                                 copyUID As Boolean)
    For Each o As ET In from
      Dim oclone As ET = CType(CType(o, ISiteEntity).Clone(Me, copyUID), ET)
      into.Add(oclone)
      ' Registers the clone's identifiers with this site's map before the next clone is made, so
      ' later clones can resolve earlier ones.
      Me.IDMapManager.AbsorbFrom(oclone)
      ' With fresh GUIDs, the source entity's GUID is mapped to the clone's. For example, a source
      ' with GUID A whose clone gets GUID B stores A to B, letting references to A be redirected.
      If Not copyUID Then _
        Me.IDMapManager(CType(o, IUniquelyIdentified)) = oclone.GUID
    Next
  End Sub

  ''' <summary>
  ''' Same as DuplicateAll, but it uses Entity.Clone, which takes no owning site.
  ''' </summary>
  Private Sub DuplicateResources(Of ET As Common.Entities.Entity)(
   from As Common.Collections.IReadOnlyCollection(Of ET), into As Common.Collections.IKeyedCollection(Of Guid, ET),
                                                           copyUID As Boolean)
    For Each o As ET In from
      Dim oclone As ET = CType(o.Clone(copyUID), ET)
      into.Add(oclone)
      Me.IDMapManager.AbsorbFrom(oclone)
      If Not copyUID Then _
        Me.IDMapManager(o) = oclone.GUID
    Next
  End Sub

#End Region 'Methods

#Region "Constructors"

  Shared Sub New()
    ' NO_MGS takes no arguments, hence the empty parameter array. The other codes take one {0}
    ' argument, described as the site's type and name.
    LOGENTMGR.Prototype(ERRS.NO_MGS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "There must be at least 1 microgrid defined for a Site.",
      "No microgrid analysis and optimization can occur for a site that has no microgrids.  Please add at least 1 microgrid.",
      New String() {})
    LOGENTMGR.Prototype(ERRS.DIESEL_COST_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} cannot have a negative diesel fuel cost.",
      "Diesel fuel costs are constrained to be greater than or equal to 0.  Negative values are not allowed.",
      New String() {"The type and name of this site."})
    LOGENTMGR.Prototype(ERRS.DIESEL_DEL_CHG_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} cannot have a negative diesel delivery charge.",
      "Diesel delivery charges are constrained to be greater than or equal to 0.  Negative values are not allowed.",
      New String() {"The type and name of this site."})
    LOGENTMGR.Prototype(ERRS.PROPANE_COST_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} cannot have a negative propane fuel cost.",
      "Propane fuel costs are constrained to be greater than or equal to 0.  Negative values are not allowed.",
      New String() {"The type and name of this site."})
    LOGENTMGR.Prototype(ERRS.PROPANE_DEL_CHG_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} cannot have a negative propane delivery charge.",
      "Propane delivery charges are constrained to be greater than or equal to 0.  Negative values are not allowed.",
      New String() {"The type and name of this site."})
    LOGENTMGR.Prototype(ERRS.NAT_GAS_COST_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
      "{0} cannot have a negative natural gas cost.",
      "Natural gas costs are constrained to be greater than or equal to 0.  Negative values are not allowed.",
      New String() {"The type and name of this site."})
    ' Runs after all prototypes are registered, tying the manager to Site.
    LOGENTMGR.AssertEntityType(GetType(Site))
  End Sub

  Public Sub New()
    ' Starts with an empty name.
    Me.New(String.Empty)
  End Sub

  Public Sub New(name As String)
    MyBase.New(name)

    'Lists
    mySolarResources = New UIDObservableKeyedBindingListWithUndo(Of SolarResource)(8, Common.Collections.SortType.Ascending)
    ' Each entity list is created before TieAllCollections runs on them.
    myWindResources = New UIDObservableKeyedBindingListWithUndo(Of WindResource)(8, Common.Collections.SortType.Ascending)
    myHydroResources = New UIDObservableKeyedBindingListWithUndo(Of HydroResource)(8, Common.Collections.SortType.Ascending)

    myMissions = New UIDObservableKeyedBindingListWithUndo(Of Mission)(8, Common.Collections.SortType.Ascending)
    myMissionFuncs = New UIDObservableKeyedBindingListWithUndo(Of MissionFunction)(8, Common.Collections.SortType.Ascending)
    myGroups = New UIDObservableKeyedBindingListWithUndo(Of SiteNodeGroup)(8, Common.Collections.SortType.Ascending)
    myNecDeps = New UIDObservableKeyedBindingListWithUndo(Of SiteNecessitationDependency)(8, Common.Collections.SortType.Ascending)

    FullNames = Nothing
    _validateNames = True

    TieAllCollections()

    ' Must exist before Models.Add below, because the added-model handler calls AssignModel, which
    ' reads this list.
    myMicrogrids = New UIDObservableKeyedBindingListWithUndo(Of Microgrid)

    _utility = New PowerUtility(Me, "Local Utility")

    ' A site removes the cost and probability constraints and fixes the horizon at one time
    ' interval.
    If CostConstraint IsNot Nothing Then Constraints.Remove(CostConstraint)
    If ProbabilityConstraint IsNot Nothing Then Constraints.Remove(ProbabilityConstraint)
    NumTimeIntervals = 1
    UseTechnologyAreas = False

    ' Seeds a first microgrid so a new site does not start out breaking the NO_MGS rule. The add
    ' passes through me_AddingModel and me_AddedModel, which list it in myMicrogrids.
    If myMicrogrids.Count = 0 Then Models.Add(New Microgrid(Me, "Microgrid 1"))
  End Sub

  Public Sub New(copy As Site, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)

    'Lists
    mySolarResources = New UIDObservableKeyedBindingListWithUndo(Of SolarResource)(8, Common.Collections.SortType.Ascending)
    myWindResources = New UIDObservableKeyedBindingListWithUndo(Of WindResource)(8, Common.Collections.SortType.Ascending)
    myHydroResources = New UIDObservableKeyedBindingListWithUndo(Of HydroResource)(8, Common.Collections.SortType.Ascending)

    myMissions = New UIDObservableKeyedBindingListWithUndo(Of Mission)(8, Common.Collections.SortType.Ascending)
    myMissionFuncs = New UIDObservableKeyedBindingListWithUndo(Of MissionFunction)(8, Common.Collections.SortType.Ascending)
    myGroups = New UIDObservableKeyedBindingListWithUndo(Of SiteNodeGroup)(8, Common.Collections.SortType.Ascending)
    myNecDeps = New UIDObservableKeyedBindingListWithUndo(Of SiteNecessitationDependency)(8, Common.Collections.SortType.Ascending)

    FullNames = Nothing
    _validateNames = True

    TieAllCollections()

    myMicrogrids = New UIDObservableKeyedBindingListWithUndo(Of Microgrid)

    ' Records every microgrid already present in Models after the base copy.
    For Each mdl As TMO.Model In Models
      AssignModel(mdl)
    Next

    ' The utility is copied with the same copyUID choice as everything else, while fuel prices are
    ' plain value assignments.
    _utility = New PowerUtility(copy._utility, copyUID)
    _dieselDeliveryCharge = copy._dieselDeliveryCharge
    _dieselFuelCost = copy._dieselFuelCost
    _propaneDeliveryCharge = copy._propaneDeliveryCharge
    _propaneFuelCost = copy._propaneFuelCost
    _natGasCost = copy._natGasCost

    'Note the use of the suspend/resume--these are necessary to make sure that none
    'of the content is checked or coerced while the site is in an inconsistent state
    'as it is being built.
    SuspendNameChecking()
    Try
      'Note that the order here is significant or the add with id checks will fail.
      DuplicateResources(copy.myHydroResources, myHydroResources, copyUID)
      DuplicateResources(copy.myWindResources, myWindResources, copyUID)

      DuplicateResources(copy.mySolarResources, mySolarResources, copyUID)

      DuplicateAll(copy.myMissions, myMissions, copyUID)
      DuplicateAll(copy.myMissionFuncs, myMissionFuncs, copyUID)
      DuplicateAll(copy.myNecDeps, myNecDeps, copyUID)
      DuplicateAll(copy.myGroups, myGroups, copyUID)

    Finally
      ' Name checking resumes even if a duplication throws.
      ResumeNameChecking()
    End Try

    ' Repeats the new-site setup, because these settings may have come over from the copied base
    ' state.
    If CostConstraint IsNot Nothing Then Constraints.Remove(CostConstraint)
    If ProbabilityConstraint IsNot Nothing Then Constraints.Remove(ProbabilityConstraint)
    NumTimeIntervals = 1
  End Sub

#End Region 'Constructors

End Class
