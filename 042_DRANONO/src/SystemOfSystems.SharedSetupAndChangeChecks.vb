' Sets up the data that every SystemOfSystems shares and checks or reacts to changes on one
' instance. The shared constructor registers the error message prototypes, builds the list of
' allowed time units, fills the constraint prototype list and blocks renaming of those prototypes.
' TieAllCollections links each owned entity collection to undo support and to a factory that makes
' new items with generated names. Changing handlers run the matching Test function and cancel on
' errors or add warnings. Changed and Added handlers then update the constraint category lists, or
' clear collections through the same UndoPack, so one undo reverses both steps.
Imports Common.Collections
Imports Common.Util
Imports Common.Events
Imports Common.Identified
Imports Common.Time
Imports Common.Entities

Partial Public Class SystemOfSystems
   Inherits StructureNode
   Implements IDisposable, ITimeframeProvider

   ''' <summary>
   ''' One prototype object is shared by all instances: a cost constraint that is minimized and
   ''' evaluated internally.
   ''' </summary>
   Private Shared ReadOnly COST_CON_PROTO As _
      New ConstraintPrototype(GetType(SOSCostConstraint), _
                              "Cost", _
                              "", _
                              ImprovementType.MINIMIZE, _
                              ResponseFunction.EvaluationModeEnum.Internal)
   ''' <summary>
   ''' Shared prototype for the total probability constraint. It is maximized, and the unit text
   ''' marks the value as a fraction.
   ''' </summary>
   Private Shared ReadOnly PROB_CON_PROTO As _
      New ConstraintPrototype(GetType(SOSProbabilityConstraint), _
                              "Total Probability", _
                              "% (Fraction)", _
                              ImprovementType.MAXIMIZE, _
                              ResponseFunction.EvaluationModeEnum.Internal)

   ''' <summary>
   ''' Keyed by string ID through StringIdentifiedComparer. The shared constructor fills it with the
   ''' two prototypes above, so it depends on their names staying fixed.
   ''' </summary>
   Private Shared ReadOnly CON_PROTOS As _
      New Common.Databinding.StringIDObservableKeyedBindingList(Of ConstraintPrototype)(StringIdentifiedComparer(Of ConstraintPrototype).INSTANCE, _
                                                                                         0, _
                                                                                         Common.Collections.SortType.Default)

   ''' <summary>
   ''' Property handles are looked up by name once per type. Type.EmptyTypes picks the parameterless
   ''' property, and GetProperty returns Nothing if the name no longer matches a property.
   ''' </summary>
   Private Shared ReadOnly START_DATE_PROP As Reflection.PropertyInfo = GetType(SystemOfSystems).GetProperty("StartDate", Type.EmptyTypes)
   Private Shared ReadOnly NUM_INCS_PROP As Reflection.PropertyInfo = GetType(SystemOfSystems).GetProperty("NumTimeIntervals", Type.EmptyTypes)
   Private Shared ReadOnly TIME_UNITS_PROP As Reflection.PropertyInfo = GetType(SystemOfSystems).GetProperty("TimeUnits", Type.EmptyTypes)
   ''' <summary>
   ''' Multiplicity takes a Model index, so the parameter type array selects that indexed property
   ''' and not a parameterless one.
   ''' </summary>
   Private Shared ReadOnly MULTIPLICITY_PROP As Reflection.PropertyInfo = GetType(SystemOfSystems).GetProperty("Multiplicity", New Type() {GetType(Model)})

   ''' <summary>
   ''' Handles for the three feature switches whose Changing and Changed handlers appear near the
   ''' end of this class.
   ''' </summary>
   Private Shared ReadOnly USE_SUBOPT_DEPS_PROP As Reflection.PropertyInfo = GetType(SystemOfSystems).GetProperty("UseSuboptionDependencies", Type.EmptyTypes)
   Private Shared ReadOnly USE_TEC_OPTS_PROP As Reflection.PropertyInfo = GetType(SystemOfSystems).GetProperty("UseTechnologyOptions", Type.EmptyTypes)
   Private Shared ReadOnly USE_TEC_AREAS_PROP As Reflection.PropertyInfo = GetType(SystemOfSystems).GetProperty("UseTechnologyAreas", Type.EmptyTypes)

   ''' <summary>
   ''' Log entry manager shared by all instances, with message prototypes keyed by Integer codes
   ''' from ERRS.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As New Common.Logging.LogEntryManager(Of Integer)(GetType(SystemOfSystems), False)

   ''' <summary>
   ''' Runs once, before the type is first used. It must finish registering the prototypes and
   ''' handlers before any instance reports these errors or adds a constraint.
   ''' </summary>
   Shared Sub New()
      ' The {0}, {1} and {2} placeholders in the short message match, in order, the three argument
      ' descriptions in the string array. The long text explains the conflict for the user.
      LOGENTMGR.Prototype(ERRS.NEC_MANY_SUBOPTS_OF_OPT) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error, _
         "{0} has the same target suboption as {1} and both have terms that necessitate suboptions of {2}.  Because suboptions of an option are mutually exclusive, this is an impossible requirement.", _
         "When two necessitation suboption dependencies target the same suboption and each has terms that require different suboptions of the same option, the dependency cannot be satisfied.  This is because the suboptions of an option are mutually exclusive.  Consider the following scenario: Option 1 has suboption A and Option 2 has suboptions B and C.  You have created 2 necessitation dependencies as follows.  1) A requires B. 2) A requires C.  Because B and C can never be on the roadmap at the same time, the dependencies cannot both be satisfied.  This only applies to dependencies with hard limit stiffnesses.", _
         New String() {"The type and name of the 1st suboption dependency.", _
                       "The type and name of the 2nd suboption dependency.", _
                       "The type and name of the option from which multiple suboptions are required."})
      ' Two placeholders: {0} is the option and {1} is the period in which all of its usable
      ' suboptions are obviated.
      LOGENTMGR.Prototype(ERRS.OBV_ALL_SUBOPTS_OF_OPT) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error, _
         "All usable suboptions of {0} are obviated in the period {1} by hard dependencies.  A suboption must be chosen for each option in all periods.  Therefore, this is an impossible requirement.", _
         "A usable suboption is one that is selected, whose parent option is selected, and whose usability probability is greater than 0 in the period in question.  A set of obviation dependencies exist that require the absence of all usable suboptions of an option.  Since a suboption must be chosen for all options at all times, these requirements cannot be satisfied.", _
         New String() {"The type and name of the option for which all usable suboptions are obviated.", _
                       "The period of time in which the violation occurs."})
      ' One placeholder, filled with the type and name of this system of systems when no response
      ' function is selected.
      LOGENTMGR.Prototype(ERRS.NO_RESP_FUNCS) = Common.Logging.UtilFuncs.MakePrototype(Common.Logging.LogCategories.Error, _
         "There must be at least 1 response function defined in {0}.", _
         "There are no selected response functions of any kind currently in the system of systems.  Response functions include constraints, resources, suboption dependencies, function performance measures, and function reliability measures.  Without any of these, there are no goals for the optimizer to seek and thus no optimization can be done.", _
         New String() {"The type and name of the system of systems."})
      LOGENTMGR.AssertEntityType(GetType(SystemOfSystems))

      ' Six units are added after this line. The 2 given to the constructor is only the starting
      ' capacity.
      Dim units As New Common.Collections.List(Of TimeAccumulation.Units)(2)
      units.Add(TimeAccumulation.Units.Days)
      units.Add(TimeAccumulation.Units.Weeks)
      units.Add(TimeAccumulation.Units.Months)
      units.Add(TimeAccumulation.Units.QuarterYears)
      units.Add(TimeAccumulation.Units.Years)
      units.Add(TimeAccumulation.Units.FiveYears)
      ' The list is ordered from shortest to longest unit, Days through FiveYears. It is assigned
      ' once here, because the field is ReadOnly.
      ALLOWED_DURATION_UNITS = units

      ' The prototypes are added before the rename handlers are attached. The handlers then cancel
      ' every StringID change, which keeps each prototype's key in CON_PROTOS equal to its name.
      CON_PROTOS.Add(COST_CON_PROTO)
      CON_PROTOS.Add(PROB_CON_PROTO)
      AddHandler COST_CON_PROTO.ChangingStringID, AddressOf prototype_ChangingStringID
      AddHandler PROB_CON_PROTO.ChangingStringID, AddressOf prototype_ChangingStringID
   End Sub

   ''' <summary>
   ''' The parameterless constructor passes the fixed name "SOS 1" to the constructor that takes a
   ''' name.
   ''' </summary>
   Public Sub New()
      Me.New("SOS 1")
   End Sub

   Private Sub TieAllCollections()
      ' Each call ties one owned collection to this entity with undo support, under a plural and a
      ' singular display name. It also passes a factory for new items. The factory builds the item
      ' with this SOS as owner and a name from the base "Area", counted from 1 and checked against
      ' the items already in myTecAreas.
      Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, SystemOfSystems, SOSTechnologyArea)(Me,
                                                                                          myTecAreas, _
                                                                                          "TechnologyAreas",
                                                                                          "TechnologyArea",
                                                                                          Function() New SOSTechnologyArea(Me,
                                                                                                         Common.Identified.UtilFuncs.GenerateTempName(Of SOSTechnologyArea)("Area", 1, myTecAreas, False, False)))
      ' Same pattern for compound options, with names generated from "Compound Option" against
      ' myCompOpts.
      Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, SystemOfSystems, SOSCompoundOption)(Me,
                                                                                     myCompOpts, _
                                                                                     "CompoundOptions",
                                                                                     "CompoundOption",
                                                                                     Function() New SOSCompoundOption(Me,
                                                                                                                      Common.Identified.UtilFuncs.GenerateTempName(Of SOSCompoundOption)("Compound Option", 1, myCompOpts, False, False)))

      ' Obviation dependencies get generated names checked against myObvSuboptDeps, so a new one
      ' does not reuse an existing name.
      Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, SystemOfSystems, ObviationSOSSuboptionDependency)(Me,
                                                                                                         myObvSuboptDeps, _
                                                                                                         "ObviationSuboptionDependencies",
                                                                                                         "ObviationSuboptionDependency",
                                                                                                         Function() New ObviationSOSSuboptionDependency(Me,
                                                                                                                                                        Common.Identified.UtilFuncs.GenerateTempName(Of ObviationSOSSuboptionDependency)("Obviation Dependency", 1, myObvSuboptDeps, False, False)))
      ' Necessitation dependencies use their own collection for name generation, so an obviation
      ' and a necessitation dependency can have the same generated number.
      Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, SystemOfSystems, NecessitationSOSSuboptionDependency)(Me,
                                                                                                         myNecSuboptDeps, _
                                                                                                         "NecessitationSuboptionDependencies",
                                                                                                         "NecessitationSuboptionDependency",
                                                                                                         Function() New NecessitationSOSSuboptionDependency(Me,
                                                                                                                                                        Common.Identified.UtilFuncs.GenerateTempName(Of NecessitationSOSSuboptionDependency)("Necessitation Dependency", 1, myNecSuboptDeps, False, False)))

      ' Models are tied last, and new ones get names generated from "Model" against myModels.
      Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, SystemOfSystems, Model)(Me,
                                                                               myModels, _
                                                                               "Models",
                                                                               "Model",
                                                                               Function() New Model(Me,
                                                                                                    Common.Identified.UtilFuncs.GenerateTempName(Of Model)("Model", 1, myModels, False, False)))

   End Sub

   Private Sub SynchronizeWCLists()
   End Sub

   ''' <summary>
   ''' This always throws. A weakest condition matrix needs an asset, so a generic factory call has
   ''' nothing to build it from.
   ''' </summary>
   Private Function OnCreateWCMatrix() As WeakestConditionMatrix
      Throw New Common.Exceptions.ApplicationError("Weakest condition matrices cannot be created without a reference to an asset.  The SOS automatically creates them in sync with the creation of assets.")
   End Function

   ''' <summary>
   ''' Each rename handler forwards to entity_ChangingStringID with the collection that owns that
   ''' kind of entity and a label for messages. The name check therefore runs only against items of
   ''' the same kind.
   ''' </summary>
   Private Sub model_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      entity_ChangingStringID(Of Guid, Model)(who, myModels, "Model", args)
   End Sub

   Private Sub tecOpt_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      entity_ChangingStringID(Of Guid, SOSTechnologyOption)(who, myTecOpts, "Technology option", args)
   End Sub

   Private Sub tecArea_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      entity_ChangingStringID(Of Guid, SOSTechnologyArea)(who, myTecAreas, "Technology area", args)
   End Sub

   Private Sub compOpt_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      entity_ChangingStringID(Of Guid, SOSCompoundOption)(who, myCompOpts, "Compound option", args)
   End Sub

   Private Sub necSubOptDep_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      entity_ChangingStringID(Of Guid, NecessitationSOSSuboptionDependency)(who, myNecSuboptDeps, "Necessitation Suboption Dependency", args)
   End Sub

   Private Sub obvSubOptDep_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      entity_ChangingStringID(Of Guid, ObviationSOSSuboptionDependency)(who, myObvSuboptDeps, "Obviation Suboption Dependency", args)
   End Sub

   ''' <summary>
   ''' Constraint names are checked against myCons, which holds both user-defined and predefined
   ''' constraints.
   ''' </summary>
   Private Sub con_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      entity_ChangingStringID(Of Guid, SOSConstraint)(who, myCons, "Constraint", args)
   End Sub

   ''' <summary>
   ''' The proposed date goes to TestStartDate with Nothing as the second argument. Any error it
   ''' reports cancels the change, so the stored start date stays as it was.
   ''' </summary>
   Private Sub me_ChangingStartDate(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of Date)) _
      Handles Me.ChangingStartDate
      args.CancelIfErrors(TestStartDate(args.NewValue, Nothing))
   End Sub

   ''' <summary>
   ''' The arguments also carry the Model being changed, but only the new integer is passed to
   ''' TestMultiplicity. The check therefore cannot depend on which model is changed.
   ''' </summary>
   Private Sub me_ChangingMultiplicity(who As SystemOfSystems, args As ModifyingDependentValueEventArgs(Of Model, Integer)) _
      Handles Me.ChangingModelMultiplicty
      args.CancelIfErrors(TestMultiplicity(args.NewValue, Nothing))
   End Sub

   ''' <summary>
   ''' Same validate-then-cancel pattern for the number of time intervals.
   ''' </summary>
   Private Sub me_ChangingNumTimeIntervals(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of Integer)) _
      Handles Me.ChangingNumTimeIntervals
      args.CancelIfErrors(TestNumTimeIntervals(args.NewValue, Nothing))
   End Sub

   ''' <summary>
   ''' The unit is validated by TestTimeUnits before it takes effect.
   ''' </summary>
   Private Sub me_ChangingTimeUnits(who As ITimeframeProvider, args As ModifyingValueEventArgs(Of TimeAccumulation.Units)) _
      Handles Me.ChangingTimeUnits
      args.CancelIfErrors(TestTimeUnits(args.NewValue, Nothing))
   End Sub

   ''' <summary>
   ''' At most one cost constraint and one total probability constraint may exist. For example,
   ''' adding a second SOSCostConstraint while CostConstraint is set is cancelled with an error that
   ''' names the existing one. Any other constraint goes to the general add checks against myCons.
   ''' </summary>
   Private Sub me_AddingConstraint(who As SystemOfSystems, args As ModifyingListEventArgs(Of SOSConstraint)) _
      Handles Me.AddingConstraint
      If TypeOf args.Item Is SOSCostConstraint AndAlso CostConstraint IsNot Nothing Then
         args.CancelWithReason("Only 1 cost constraint can be present in the system of systems and one with the name """ + CostConstraint.StringID + """ already exists.", Common.Logging.LogCategories.Error)
      ElseIf TypeOf args.Item Is SOSProbabilityConstraint AndAlso ProbabilityConstraint IsNot Nothing Then
         args.CancelWithReason("Only 1 total probability constraint can be present in the system of systems and one with the name """ + ProbabilityConstraint.StringID + """ already exists.", Common.Logging.LogCategories.Error)
      Else
         me_AddingEntity(args.Item, myCons, args)
      End If
   End Sub

   ''' <summary>
   ''' Sorts each added constraint into category lists. A cost constraint goes to the predefined and
   ''' effective lists and its GUID is stored. A probability constraint goes to the predefined and
   ''' non-effective lists. Any other constraint is user-defined and effective. For example, a new
   ''' user constraint ends up in myUserDefCons and myEffCons only.
   ''' </summary>
   Private Sub me_AddedConstraint(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) _
      Handles Me.AddedConstraint
      If TypeOf args.Item Is SOSCostConstraint Then
         myPreDefCons.Add(args.Item)
         myEffCons.Add(args.Item)
         _costConID = args.Item.GUID
      ElseIf TypeOf args.Item Is SOSProbabilityConstraint Then
         myPreDefCons.Add(args.Item)
         myNonEffCons.Add(args.Item)
         _probConID = args.Item.GUID
      Else
         myUserDefCons.Add(args.Item)
         myEffCons.Add(args.Item)
      End If
   End Sub

   ''' <summary>
   ''' Removal uses the GUID on all four lists without checking the type. Each constraint was added
   ''' to only two of them, and the calls for the other two lists find nothing to remove.
   ''' </summary>
   Private Sub me_RemovedConstraint(who As SystemOfSystems, args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) _
      Handles Me.RemovedConstraint
      Dim id As Guid = args.Item.GUID
      myEffCons.Remove(id)
      myNonEffCons.Remove(id)
      myPreDefCons.Remove(id)
      myUserDefCons.Remove(id)
      ' Setting the stored ID back to Guid.Empty clears the record of a cost or probability
      ' constraint once it is gone.
      If TypeOf args.Item Is SOSCostConstraint Then
         _costConID = Guid.Empty
      ElseIf TypeOf args.Item Is SOSProbabilityConstraint Then
         _probConID = Guid.Empty
      End If
   End Sub

   ''' <summary>
   ''' Shared handler attached only to the two prototypes in the shared constructor. It cancels
   ''' every rename with an error.
   ''' </summary>
   Private Shared Sub prototype_ChangingStringID(proto As IStringIdentified, args As ModifyingValueEventArgs(Of String))
      args.CancelWithReason("System of system prototypes cannot be renamed.", Common.Logging.LogCategories.Error)
   End Sub

   ''' <summary>
   ''' Clones each entity in from and adds the clone to into. Duplicate handles the GUID mapping for
   ''' each item.
   ''' </summary>
   Private Sub DuplicateAll(Of ET As {Entity, ISOSEntity})(from As Common.Collections.IReadOnlyCollection(Of ET), _
                                                           into As Common.Collections.IKeyedCollection(Of Guid, ET), _
                                                           copyUID As Boolean)
      For Each ent1 As ET In from
         Dim ent2 As ET = Duplicate(Of ET)(copyUID, ent1)
         into.Add(ent2)
      Next
   End Sub

   ''' <summary>
   ''' Clone(Me, copyUID) makes a copy owned by this SOS. When copyUID is False, the old GUID is
   ''' mapped to the clone's GUID in IDMapManager and the clone is absorbed into the map. When
   ''' copyUID is True, nothing is recorded.
   ''' </summary>
   Private Function Duplicate(Of ET As {Entity, ISOSEntity})(copyUID As Boolean, ByVal ent As ET) As ET
      Dim ent2 As ET = CType(DirectCast(ent, ISOSEntity).Clone(Me, copyUID), ET)

      If Not (copyUID) Then
         IDMapManager(ent.GUID) = ent2.GUID
         IDMapManager.AbsorbFrom(ent2)
      End If
      Return ent2
   End Function

   ''' <summary>
   ''' Same cloning as the simpler overload. In addition, the clone of the item whose GUID equals
   ''' uid2Match has its GUID written to uid2Assign. If no item matches, uid2Assign keeps its value,
   ''' and if several match, the last one wins. For example, passing the old cost constraint's GUID
   ''' yields the GUID of its copy.
   ''' </summary>
   Private Sub DuplicateAll(Of ET As {Entity, ISOSEntity})(from As Common.Collections.IReadOnlyCollection(Of ET), _
                                                           into As Common.Collections.IKeyedCollection(Of Guid, ET), _
                                                           copyUID As Boolean, _
                                                           uid2Match As Guid, _
                                                           ByRef uid2Assign As Guid)
      For Each ent1 As ET In from
         Dim ent2 As ET = CType(DirectCast(ent1, ISOSEntity).Clone(Me, copyUID), ET)
         into.Add(ent2)
         If ent1.GUID = uid2Match Then
            uid2Assign = ent2.GUID
         End If
         ' This overload absorbs the clone before recording the old-to-new mapping, which is the
         ' reverse of the order in Duplicate.
         If Not (copyUID) Then
            IDMapManager.AbsorbFrom(ent2)
            IDMapManager(ent1.GUID) = ent2.GUID
         End If
      Next
   End Sub

   ''' <summary>
   ''' Runs the test first. Only if the change was not cancelled and the switch is being turned off
   ''' does it warn how many technology areas will be removed. The warning does not cancel the
   ''' change, and turning the switch on adds no entry.
   ''' </summary>
   Private Sub me_ChangingUseTechnologyAreas(sender As SystemOfSystems, _
                                             args As ModifyingValueEventArgs(Of Boolean)) _
      Handles Me.ChangingUseTechnologyAreas
      args.CancelIfErrors(TestUseTechnologyAreas(args.NewValue, Nothing))
      If Not args.Cancel AndAlso Not args.NewValue Then
         If myTecAreas.Count > 0 Then
            args.AddEntry(Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " contains " _
                          + CStr(myTecAreas.Count) + " technology areas that will be removed if you continue this change.  All input pertaining to those areas will also be removed.", _
                          Common.Logging.LogCategories.Warning)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Same pattern for local technology options. The count is taken from myTecOpts at the time of
   ''' the proposed change.
   ''' </summary>
   Private Sub me_ChangingUseTechnologyOptions(sender As SystemOfSystems, _
                                               args As ModifyingValueEventArgs(Of Boolean)) _
      Handles Me.ChangingUseTechnologyOptions
      args.CancelIfErrors(TestUseTechnologyOptions(args.NewValue, Nothing))
      If Not args.Cancel AndAlso Not args.NewValue Then
         If myTecOpts.Count > 0 Then
            args.AddEntry(Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " contains " _
                          + CStr(myTecOpts.Count) + " local technology options that will be removed if you continue this change.  All input pertaining to those options will also be removed.", _
                          Common.Logging.LogCategories.Warning)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Two separate warnings can be added, one for each kind of dependency that still has items. For
   ''' example, 3 necessitation and 0 obviation dependencies produce only the first warning.
   ''' </summary>
   Private Sub me_ChangingUseSuboptionDependencies(sender As SystemOfSystems, _
                                                   args As ModifyingValueEventArgs(Of Boolean)) _
      Handles Me.ChangingUseSuboptionDependencies
      args.CancelIfErrors(TestUseSuboptionDependencies(args.NewValue, Nothing))
      If Not args.Cancel AndAlso Not args.NewValue Then
         If myNecSuboptDeps.Count > 0 Then
            args.AddEntry(Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " contains " _
                          + CStr(myNecSuboptDeps.Count) + " necessitation suboption dependencies that will be removed if you continue this change.  All input pertaining to those dependencies will also be removed.", _
                          Common.Logging.LogCategories.Warning)
         End If
         If myObvSuboptDeps.Count > 0 Then
            args.AddEntry(Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()) + " contains " _
                          + CStr(myObvSuboptDeps.Count) + " obviation suboption dependencies that will be removed if you continue this change.  All input pertaining to those dependencies will also be removed.", _
                          Common.Logging.LogCategories.Warning)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Runs after the switch has changed. When it is turned off, both dependency collections are
   ''' cleared into the event's UndoPack, so undoing the switch also restores the dependencies.
   ''' Turning it on leaves the collections unchanged.
   ''' </summary>
   Private Sub me_ChangedUseSuboptionDependencies(sender As SystemOfSystems, _
                                                  args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
            Handles Me.ChangedUseSuboptionDependencies
      If Not args.NewValue Then
         myNecSuboptDeps.Clear(args.UndoPack)
         myObvSuboptDeps.Clear(args.UndoPack)
      End If
   End Sub

   ''' <summary>
   ''' Clears local technology options into the UndoPack only when the switch is turned off.
   ''' </summary>
   Private Sub me_ChangedUseTechnologyOptions(sender As SystemOfSystems, _
                                               args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
            Handles Me.ChangedUseTechnologyOptions
      If Not args.NewValue Then
         myTecOpts.Clear(args.UndoPack)
      End If
   End Sub

   ''' <summary>
   ''' Clears technology areas into the UndoPack only when the switch is turned off, matching the
   ''' warning given in the Changing step.
   ''' </summary>
   Private Sub me_ChangedUseTechnologyAreas(sender As SystemOfSystems, _
                                               args As ModifiedValueWithUndoEventArgs(Of Boolean)) _
            Handles Me.ChangedUseTechnologyAreas
      If Not args.NewValue Then
         myTecAreas.Clear(args.UndoPack)
      End If
   End Sub

   ''' <summary>
   ''' Reorders l2 to follow order. If no comparer is given, the default equality comparer is used.
   ''' The given handler is detached from RemovingItem during the reorder, so removals made while
   ''' reordering do not trigger it, and it is attached again afterward.
   ''' </summary>
   Private Shared Sub MatchOrder(Of T As IUniquelyIdentified)(order As IReadOnlyKeyedCollection(Of Guid, T), _
                                                              l2 As Common.Databinding.ObservableKeyedBindingList(Of Guid, T), _
                                                              Optional hMeth As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) = Nothing, _
                                                              Optional comparer As System.Collections.Generic.IEqualityComparer(Of T) = Nothing)
      If comparer Is Nothing Then
         comparer = EqualityComparer(Of T).Default
      End If
      If hMeth IsNot Nothing Then
         RemoveHandler l2.RemovingItem, hMeth
      End If
      Common.Collections.UtilFuncs.MatchOrder(Of T)(order, l2, comparer)
      If hMeth IsNot Nothing Then
         AddHandler l2.RemovingItem, hMeth
      End If
   End Sub

   ''' <summary>
   ''' Overload that takes a plain sequence of GUIDs as the order and uses no comparer. The handler
   ''' is detached and reattached in the same way.
   ''' </summary>
   Private Shared Sub MatchOrder(Of T As IUniquelyIdentified)(order As IEnumerable(Of Guid), _
                                                              l2 As Common.Databinding.ObservableKeyedBindingList(Of Guid, T), _
                                                              Optional hMeth As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) = Nothing)
      If hMeth IsNot Nothing Then
         RemoveHandler l2.RemovingItem, hMeth
      End If
      UtilFuncs.MatchOrder(Of T)(order, l2)
      If hMeth IsNot Nothing Then
         AddHandler l2.RemovingItem, hMeth
      End If
   End Sub

   ''' <summary>
   ''' numThings starts at 0 and nothing changes it, so the outcome depends only on _selOpts. If any
   ''' options are selected, the shared configuration is set to Nothing. Otherwise a configuration
   ''' is created if none exists, and an existing one is kept.
   ''' </summary>
   Private Sub ResetSharedSharedUpgrades()
      Dim numThings As Integer = 0
      If _selOpts.Count > 0 OrElse numThings > 0 Then
         _sharedSharedConfig = Nothing
      Else
         If _sharedSharedConfig Is Nothing Then
            _sharedSharedConfig = New SharedUpgradeConfiguration(Me)
         End If
      End If
   End Sub

   Private Sub InitializeAllBools()
   End Sub

End Class
