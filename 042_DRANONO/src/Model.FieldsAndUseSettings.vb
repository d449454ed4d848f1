' Sets up the shared metadata for the Model entity and keeps its "use" switches consistent with
' the collections they govern. The shared constructor registers one message prototype per ERRS
' code with LOGENTMGR and puts the built-in cost and probability constraint prototypes into
' CON_PROTOS. Handlers for the Changing events of the use flags check a proposed value and warn
' how many items would be lost. Handlers for the Changed events then clear those collections when
' a flag is turned off, using the event's undo pack so the clear can be reversed along with the
' flag. The private MatchOrder helpers reorder keyed lists while a removal handler is detached,
' and AdoptUseSettings copies use flags from a system of systems.
Option Strict On
Option Explicit On

Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Util

Partial Public Class Model
	Inherits Entity

#Region "Fields and Constants"

	''' <summary>
	''' Properties are looked up by name once per type. Type.EmptyTypes restricts the match to a
	''' non-indexed property. If no property of that name exists, GetProperty returns Nothing and
	''' the field stays Nothing.
	''' </summary>
	Private Shared ReadOnly START_DATE_PROP As PropertyInfo = GetType(Model).GetProperty("StartDate", Type.EmptyTypes)
	Private Shared ReadOnly USE_SUBOPT_DEPS_PROP As PropertyInfo = GetType(Model).GetProperty("UseSuboptionDependencies", Type.EmptyTypes)
	Private Shared ReadOnly USE_TEC_OPTS_PROP As PropertyInfo = GetType(Model).GetProperty("UseTechnologyOptions", Type.EmptyTypes)
	Private Shared ReadOnly USE_TEC_AREAS_PROP As PropertyInfo = GetType(Model).GetProperty("UseTechnologyAreas", Type.EmptyTypes)
	''' <summary>
	''' The field name and the property name differ here: this holds NumTimeIntervals.
	''' </summary>
	Private Shared ReadOnly NUM_INCS_PROP As PropertyInfo = GetType(Model).GetProperty("NumTimeIntervals", Type.EmptyTypes)
	Private Shared ReadOnly TIME_UNITS_PROP As PropertyInfo = GetType(Model).GetProperty("TimeUnits", Type.EmptyTypes)
	Private Shared ReadOnly UTIL_PROP As PropertyInfo = GetType(Model).GetProperty("Utilization", Type.EmptyTypes)
	Private Shared ReadOnly SELECTED_PROP As PropertyInfo = GetType(Model).GetProperty("IsSelected", Type.EmptyTypes)

	''' <summary>
	''' The built-in cost constraint is minimized. Its units string is empty and it is evaluated
	''' internally rather than by an external evaluator.
	''' </summary>
	Private Shared ReadOnly COST_CON_PROTO As New ConstraintPrototype(GetType(ModelCostConstraint),
																	  "Cost", "", ImprovementType.MINIMIZE,
																	  ResponseFunction.EvaluationModeEnum.Internal)

	''' <summary>
	''' The built-in total probability constraint is maximized. It uses a fraction unit label and is
	''' also evaluated internally.
	''' </summary>
	Private Shared ReadOnly PROB_CON_PROTO As New ConstraintPrototype(GetType(ModelProbabilityConstraint),
																	  "Total Probability", "% (Fraction)", ImprovementType.MAXIMIZE,
																	  ResponseFunction.EvaluationModeEnum.Internal)

	''' <summary>
	''' Shared registry of constraint prototypes, compared through their string IDs. The shared
	''' constructor fills it with the two prototypes above.
	''' </summary>
	Private Shared ReadOnly CON_PROTOS As New StringIDObservableKeyedBindingList(Of ConstraintPrototype)(StringIdentifiedComparer(Of ConstraintPrototype).INSTANCE, 0, SortType.Default)

	''' <summary>
	''' Message manager keyed by Integer codes from ERRS. Model is passed as the owning type, which
	''' the shared constructor later checks with AssertEntityType.
	''' </summary>
	Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Model), False)

#End Region

#Region "Construction"

	''' <summary>
	''' Runs once before Model is first used. VB runs the shared field initializers above before
	''' this body, so the prototype objects already exist when they are added and hooked below.
	''' </summary>
	Shared Sub New()
		' Each prototype gets a category, a format string, a longer explanation and one
		' description per placeholder. Here there are three placeholders ({0} model, {1} owner,
		' {2} owner start date) and three descriptions, in the same order.
		LOGENTMGR.Prototype(ERRS.STRT_DT_BEFORE_SOS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "The start date for {0} cannot be before the start date of the owning {1} ({2}).", "The start date of a model must be at or after the start date of its owner which is typically a system of systems.", New String() {"The type and name of the model.", "The type and name of the models owner.", "The start date of the models owner.  This is the earliest date that can serve as the start date of the model in question."})
		' Four placeholders, {0} through {3}, each matched by one of the four descriptions. Anyone
		' filling in this message must pass arguments in that order.
		LOGENTMGR.Prototype(ERRS.STRT_DT_BAD_INCS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "The start date for {0} must be an integral number of system of system time units ({1}) away from the start date of the owning {2} ({3}).", "The start date of a model must be an integral number of SOS time increments away from the SOS start date in order that shared upgrades start at the boundaries of the model's time frame.", New String() {"The type and name of the model.", "The time units defined for the owning system of systems.", "The type and name of the models owner.", "The start date of the models owner.  This is the earliest date that can serve as the start date of the model in question."})
		LOGENTMGR.Prototype(ERRS.INCOMPAT_TM_UNITS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "The time units for {0} ({1}) must be compatible with those of {2} ({3}). That means that they must be less than or equal to in duration and evenly divisible into the SOS units.", "Because the SOS imposes technologies onto models, it must be the case that that can only happen on model time frame boundaries.  In order to enforce that, the model time units must not be greater than the SOS time units and the model time units cannot be weeks.  All other unit types will evenly divide into the larger types.", New String() {"The type and name of the model.", "The time units defined for the model.", "The type and name of the models owning system of systems.", "The time units defined for the owning system of systems."})
		LOGENTMGR.Prototype(ERRS.STRT_DT_AFTER_SOS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "The start date for {0} cannot be after the end date of the owning {1} ({2}).", "The start date of a model must be before end date of its owner which is typically a system of systems.", New String() {"The type and name of the model.", "The type and name of the models owner.", "The end date of the models owner.  The start date of the model in question must be before this date."})
		' No placeholders, so the argument-description array is empty. The same holds for the
		' other messages with fixed text.
		LOGENTMGR.Prototype(ERRS.USE_REL_NOT_FUNCS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "Reliability can only be used in a model that is also using functions.", "Since all aspects of reliability are tied to functions, it is an error to specify that the model should treat aspects of reliability without using functions.  To use reliability, set the model to use functions.", New String() {})
		LOGENTMGR.Prototype(ERRS.NOT_USING_OPTS_OR_VARS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "Either technology options or technology variables must be used by a model (or both).  Cannot choose to use neither.", "Without options or variables, there is nothing for TMO to solve.  You must choose to use one or both and must define at least 1 of whichever you choose.", New String() {})
		' The format string uses {0} but the description array is empty. The placeholder count and
		' the description count do not have to agree for registration.
		LOGENTMGR.Prototype(ERRS.BAD_UNITS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} are not acceptable units for modeling durations.", "The supplied units are not usable as the time discretization units for modeling durations.  Only a small subset of all possible time units are allowed.", New String() {})
		LOGENTMGR.Prototype(ERRS.NUM_INTERVALS_LE_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "Model durations must be at least 1 increment.", "The supplied number of increments is less than 1. TMO requires at least 1 increment to perform any optimization.", New String() {})
		LOGENTMGR.Prototype(ERRS.NUM_INTERVALS_GT_MAX) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "Model durations cannot be greater than {0} increments.", "The supplied number of increments is greater than the maximum allowable number.  Please reduce the number of increments to get rid of this error.", New String() {"The maximum allowable number of time increments."})
		' The largest message, with six placeholders {0}–{5} and six descriptions. The end dates
		' are inserted as {3} and {5}.
		LOGENTMGR.Prototype(ERRS.TIMEFRAME_OVERRUNS_SOS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "The modeling time frame for {0} runs past the end of the bounding time frame set in the containing {1}.  The current {2} end date is {3} and the current {4} end date is {5}.", "The time frame defined for a model must be a subset of the time frame defined for the containing system of systems.  The time frame currently defined runs past the end of that of the system of systems.  To correct this error, either change the start date of the model or the number of time increments.", New String() {"The type and name of the model.", "The type and name of the models owner.", "The type of the model.", "The current end date of the models time frame.", "The name of the models owner.", "The current end date of the model owners time frame."})
		LOGENTMGR.Prototype(ERRS.UTIL_OUT_OF_RANGE) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "Model utilization values must be in the range (0, 1].", "The supplied utilization value is outside the allowable range.  Utilization values are percentages expressed as fractions and cannot be equal to 0.", New String() {})
		' Registered as a warning rather than an error, like the other "configured but none
		' defined" messages. Validation code can report these without blocking.
		LOGENTMGR.Prototype(ERRS.USE_REL_NO_COMPS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} is configured to use reliability but no components are defined.", "Components organized into function equations are the only means of accounting reliability using TMOs internal reliability module.  If you are computing reliability measures externally or if this is your intention for some other reason, then you can safely ignore this warning.", New String() {"The type and name of the model."})
		LOGENTMGR.Prototype(ERRS.USE_FUNCS_NO_FUNCS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} is configured to use functions but none are defined.", "The ""Use Functions"" feature is enabled but no functions have been defined in the model.  If you do not intend to use TMO functions, then you should disable the feature.  It will simplify the operations of TMO.  Otherwise, if this is your intention, you can safely ignore this warning.", New String() {"The type and name of the model."})
		LOGENTMGR.Prototype(ERRS.NO_OPTS_OR_VARS_DEF) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} must have at least 1 local or shared technology option or variable defined.", "There are no technology options or variables defined in the model.  TMO cannot perform any optimization until some have been defined since they serve as the design variables.  To fix this error, add options or variables to the model.", New String() {"The type and name of the model."})
		LOGENTMGR.Prototype(ERRS.NO_SEL_OPTS_OR_VARS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} must have at least 1 technology option or variable selected.  All defined options and variables are deselected.", "A deselected option or variable is effectively out of the problem.  The selection feature allows one to temporarily ignore the option or variable as if it weren't there.  If all options and variables are unselected, it is as if none are defined.  No optimization can be performed.  To fix this error, either mark some options or variables as selected or add more options or variables to the model that are selected.", New String() {"The type and name of the model."})
		LOGENTMGR.Prototype(ERRS.TEC_AREA_EXCLUSIVE_VIOL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "Exclusive {0} contains a reference to {1} which is also referenced by {2}.  This is a violation of the exclusivity requirement.", "A technology area in this model that is marked exclusive shares an option or variable with another area.  Because the area is marked as exclusive, this is an error.  Exclusive technology areas cannot share options and variables with other areas.", New String() {"The type and name of the offending area.", "The type and name of the option or variable that is shared and should not be.", "The type and name of the other area that shares the option or variable."})
		LOGENTMGR.Prototype(ERRS.NO_RESP_FUNCS) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "There must be at least 1 response function defined in {0}.", "There are no selected response functions of any kind currently in the model.  Response functions include constraints, resources, suboption dependencies, function performance measures, and function reliability measures.  Without any of these, there are no goals for the optimizer to seek and thus no optimization can be done.", New String() {"The type and name of the model."})
		LOGENTMGR.Prototype(ERRS.NO_COST_CONSTRAINT) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} does not have a cost constraint or it is not selected.  This will result in a total disregard for cost in an optimization.", "The model is not using the pre-defined cost constraint.  This is not required but is recommended since cost is so ubiquitous as an objective in the optimization problems solved by TMO.  Also, there are some features such as bridge-buying that depend on the cost constraint.", New String() {"The type and name of the model."})
		LOGENTMGR.Prototype(ERRS.NO_PROB_CONSTRAINT) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} does not have a total probability constraint (or it is not selected) but does have imperfect probabilities.  This will result in a total disregard for suboption probabilities in an optimization with the exception of respect for impossible selections (0% usability probability).", "The model is not using the pre-defined total probability constraint.  This is not required but is recommended since the model has some use probabilities that are greater than 0 and less than 1 or some implementation probabilities that are less than 1.  If you don't include this constraint, then those probabilities will not get any attention in the optimization. i.e. there will be no response function to which they contribute.", New String() {"The type and name of the model."})
		' Warning prototypes from here to CUTSET_REMOVAL describe removal side effects. Two
		' placeholders: the owner and the count being removed.
		LOGENTMGR.Prototype(ERRS.COMPS_WILL_BE_REMOVED) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} contains {1} components that will be removed if you continue this change.  All input pertaining to those components will also be removed.", "Since components are only used to effect reliability in TMO, disabling reliability results in the removal of all components.  This warning is indicating this side effect so that you may reconsider the action.", New String() {"The type and name of the model.", "The number of components that will be removed."})
		LOGENTMGR.Prototype(ERRS.EQ_MODS_WILL_BE_REMOVED) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} contains {1} equation modifications that will be removed if you continue this change.  All input pertaining to those modifications will also be removed.", "Since equation modifications are only used to modify the components in function equations in TMO, and since disabling reliability removes all components, disabling reliability also results in the removal of all equation modifications.  This warning is indicating this side effect so that you may reconsider the action.  This message will be repeated for each suboption that has equation modifications.", New String() {"The type and name of the suboption containing the equation modifications.", "The number of equation modifications that will be removed."})
		LOGENTMGR.Prototype(ERRS.REL_MEAS_WILL_BE_REMOVED) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} contains {1} reliability measures that will be removed if you continue this change.", "Disabling reliability obviates the need for reliability measures.  Doing so will result in the removal of any defined reliability measures.  This warning is indicating this side effect so that you may reconsider the action.  This message will be repeated for each function that has reliability measures.", New String() {"The type and name of the function containing the reliability measures.", "The number of reliability measures that will be removed."})
		LOGENTMGR.Prototype(ERRS.NEC_MANY_SUBOPTS_OF_OPT) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} has the same target suboption as {1} and both have terms that necessitate suboptions of {2}.  Because suboptions of an option are mutually exclusive, this is an impossible requirement.", "When two necessitation suboption dependencies target the same suboption and each has terms that require different suboptions of the same option, the dependency cannot be satisfied.  This is because the suboptions of an option are mutually exclusive.  Consider the following scenario: Option 1 has suboption A and Option 2 has suboptions B and C.  You have created 2 necessitation dependencies as follows.  1) A requires B. 2) A requires C.  Because B and C can never be on the roadmap at the same time, the dependencies cannot both be satisfied.  This only applies to dependencies with hard limit stiffnesses.", New String() {"The type and name of the 1st suboption dependency.", "The type and name of the 2nd suboption dependency.", "The type and name of the option from which multiple suboptions are required."})
		LOGENTMGR.Prototype(ERRS.OBV_ALL_SUBOPTS_OF_OPT) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "All usable suboptions of {0} are obviated in the period {1} by hard dependencies.  A suboption must be chosen for each option in all periods.  Therefore, this is an impossible requirement.", "A usable suboption is one that is selected, whose parent option is selected, and whose usability probability is greater than 0 in the period in question.  A set of obviation dependencies exist that require the absence of all usable suboptions of an option.  Since a suboption must be chosen for all options at all times, these requirements cannot be satisfied.", New String() {"The type and name of the option for which all usable suboptions are obviated.", "The period of time in which the violation occurs."})
		LOGENTMGR.Prototype(ERRS.CUTSET_REMOVAL) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} contains {1} {2} cutsets that will be removed if you continue this change.  All input pertaining to those cutsets will also be removed.", "Certain actions such as disabling reliability will result in the removal of all functions and corresponding equation cutsets.  This warning is indicating exactly how many and what kind of cutsets will be removed.", New String() {"The type and name of function owning the cutsets.", "The number of cutsets that will be removed.", "The kind of cutsets being reported on (simple, parallel, etc.)."})
		' Runs after all prototypes are registered, checking the manager against the Model type it
		' was built for.
		LOGENTMGR.AssertEntityType(GetType(Model))
		' The cost prototype is added before the probability prototype, so with the list's default
		' sort this is their insertion order.
		CON_PROTOS.Add(COST_CON_PROTO)
		CON_PROTOS.Add(PROB_CON_PROTO)
		' Handlers are attached after both prototypes are in CON_PROTOS. A change to either
		' prototype's string ID is then seen by prototype_ChangingStringID, which receives the
		' event from the registry's members.
		AddHandler COST_CON_PROTO.ChangingStringID, AddressOf prototype_ChangingStringID
		AddHandler PROB_CON_PROTO.ChangingStringID, AddressOf prototype_ChangingStringID
	End Sub

#End Region

#Region "Properties"

	''' <summary>
	''' Vetoes or annotates a proposed change to UseTechnologyAreas before it is applied.
	''' </summary>
	Private Sub me_ChangingUseTechnologyAreas(sender As Model, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseTechnologyAreas
		' TestUseTechnologyAreas is given the proposed value and Nothing as its second argument.
		' Any error-level entries it returns cancel the change.
		args.CancelIfErrors(TestUseTechnologyAreas(args.NewValue, Nothing))

		' Once cancelled, no removal warnings are added, so the caller sees only the validation
		' errors.
		If args.Cancel Then Exit Sub

		' The count is read before the change, so the warning reports exactly what the Changed
		' handler would remove. For example, with 3 areas the text reads "... contains 3
		' technology areas that will be removed ...".
		If myTecAreas.Count > 0 Then
			' The warning is attached to the event args rather than logged directly, so the party
			' raising the change can show it and decide whether to proceed.
			args.AddEntry($"{FirstCharUpper(GetTypeAndIDString())} contains {myTecAreas.Count} technology areas that will be removed if you continue this change.  All input pertaining to those areas will also be removed.", LogCategories.Warning)
		End If
	End Sub
	''' <summary>
	''' Same check-then-warn pattern as the technology-areas handler, applied to
	''' UseTechnologyOptions.
	''' </summary>
	Private Sub me_ChangingUseTechnologyOptions(sender As Model, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseTechnologyOptions
		args.CancelIfErrors(TestUseTechnologyOptions(args.NewValue, Nothing))

		If args.Cancel Then Exit Sub

		' Local and shared options are counted separately, so the user can get up to two warnings.
		' One appears for each non-empty list.
		If myLocalTecOpts.Count > 0 Then
			args.AddEntry($"{FirstCharUpper(GetTypeAndIDString())} contains {myLocalTecOpts.Count} local technology options that will be removed if you continue this change.  All input pertaining to those options will also be removed.", LogCategories.Warning)
		End If
		If mySharedTecOpts.Count > 0 Then
			' The message is split across two interpolated strings joined with &. Together they
			' form the same sentence as the local-options warning.
			args.AddEntry($"{FirstCharUpper(GetTypeAndIDString())} contains {mySharedTecOpts.Count} shared technology options that will be removed if you continue this change.  All " &
						  $"input pertaining to those options will also be removed.", LogCategories.Warning)
		End If
	End Sub
	''' <summary>
	''' Same pattern again for UseSuboptionDependencies, covering both kinds of dependency list.
	''' </summary>
	Private Sub me_ChangingUseSuboptionDependencies(sender As Model, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingUseSuboptionDependencies
		args.CancelIfErrors(TestUseSuboptionDependencies(args.NewValue, Nothing))

		If args.Cancel Then Exit Sub

		' Necessitation and obviation dependencies are held in separate lists. Each non-empty list
		' produces its own warning with its own count.
		If myNecSuboptDeps.Count > 0 Then
			args.AddEntry($"{FirstCharUpper(GetTypeAndIDString())} contains {myNecSuboptDeps.Count} necessitation suboption dependencies that " &
						  $"will be removed if you continue this change.  All input pertaining to those dependencies will also be removed.", LogCategories.Warning)
		End If
		If myObvSuboptDeps.Count > 0 Then
			args.AddEntry($"{FirstCharUpper(GetTypeAndIDString())} contains {myObvSuboptDeps.Count} obviation suboption dependencies that will " &
						  $"be removed if you continue this change.  All input pertaining to those dependencies will also be removed.", LogCategories.Warning)
		End If
	End Sub
	''' <summary>
	''' Applies the removal side effect after UseSuboptionDependencies has actually changed.
	''' </summary>
	Private Sub me_ChangedUseSuboptionDependencies(sender As Model, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles Me.ChangedUseSuboptionDependencies
		' Only turning the flag off removes anything. Turning it on leaves both lists untouched.
		If args.NewValue = False Then
			' Passing args.UndoPack records the removals in the same undo unit as the flag change.
			' Undoing the flag then restores the dependencies too.
			myNecSuboptDeps.Clear(args.UndoPack)
			myObvSuboptDeps.Clear(args.UndoPack)
		End If
	End Sub
	''' <summary>
	''' Turning UseTechnologyOptions off clears the local list first and then the shared list. Both
	''' clears go into the same undo pack.
	''' </summary>
	Private Sub me_ChangedUseTechnologyOptions(sender As Model, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles Me.ChangedUseTechnologyOptions
		If args.NewValue = False Then
			myLocalTecOpts.Clear(args.UndoPack)
			mySharedTecOpts.Clear(args.UndoPack)
		End If
	End Sub

	''' <summary>
	''' Turning UseTechnologyAreas off clears every technology area under the same undo pack as the
	''' flag change.
	''' </summary>
	Private Sub me_ChangedUseTechnologyAreas(sender As Model, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles Me.ChangedUseTechnologyAreas
		If args.NewValue = False Then
			myTecAreas.Clear(args.UndoPack)
		End If
	End Sub

#End Region

#Region "Utilities"

	''' <summary>
	''' Reorders l2 to follow the item order of a keyed collection. Items are compared with
	''' comparer, which falls back to EqualityComparer(Of T).Default when none is given.
	''' </summary>
	Private Shared Sub MatchOrder(Of T As IUniquelyIdentified)(order As IReadOnlyKeyedCollection(Of Guid, T), l2 As ObservableKeyedBindingList(Of Guid, T), Optional hMeth As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) = Nothing, Optional comparer As IEqualityComparer(Of T) = Nothing)
		If comparer Is Nothing Then
			comparer = EqualityComparer(Of T).Default
		End If
		' Reordering can remove items from l2. Detaching hMeth from RemovingItem first keeps that
		' handler from treating the reshuffle as real removals, for example by vetoing it or
		' running removal side effects.
		If hMeth IsNot Nothing Then
			RemoveHandler l2.RemovingItem, hMeth
		End If
		' order must also implement Common.Collections.IReadOnlyCollection(Of T). DirectCast
		' throws InvalidCastException if it does not.
		Common.Collections.UtilFuncs.MatchOrder(Of T)(DirectCast(order, Common.Collections.IReadOnlyCollection(Of T)), l2, comparer)
		' hMeth is reattached only if it was supplied. When hMeth is Nothing, l2's handlers are
		' never touched.
		If hMeth IsNot Nothing Then
			AddHandler l2.RemovingItem, hMeth
		End If
	End Sub

	''' <summary>
	''' Overload that takes the target order as a sequence of Guid keys instead of items, so no item
	''' comparer is needed.
	''' </summary>
	Private Shared Sub MatchOrder(Of T As IUniquelyIdentified)(order As IEnumerable(Of Guid), l2 As ObservableKeyedBindingList(Of Guid, T), Optional hMeth As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of T)) = Nothing)
		' The same detach, reorder and reattach sequence as the other overload, protecting hMeth
		' from removals caused by the reorder.
		If hMeth IsNot Nothing Then
			RemoveHandler l2.RemovingItem, hMeth
		End If
		UtilFuncs.MatchOrder(Of T)(order, l2)
		If hMeth IsNot Nothing Then
			AddHandler l2.RemovingItem, hMeth
		End If
	End Sub

	''' <summary>
	''' Copies the system of systems' technology-area and technology-option flags onto this model.
	''' UseSuboptionDependencies is not copied.
	''' </summary>
	Private Sub AdoptUseSettings(fromSOS As SystemOfSystems)
		' Assigning through the properties, rather than the backing fields, lets the validation
		' and clearing handlers above run. Areas are set before options.
		UseTechnologyAreas = fromSOS.UseTechnologyAreas
		UseTechnologyOptions = fromSOS.UseTechnologyOptions
	End Sub

#End Region

End Class
