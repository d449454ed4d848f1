#region Using Directives

using Common;
using Common.Collections;
using Common.Logging;
using Common.Serialization;
using DRANONO;

using Util = Common.Logging.UtilFuncs;
using System.ComponentModel;

#endregion

namespace MDT.PRM
{
	///////////////////////
	// EnergyAvailabilityConstraint

	/// <summary>
	/// This class represents a design objective or inequality constraint against
	/// the Energy Availability for a specific load tier.
	/// </summary>
	[DisplayName("Energy Availability")]
	public class EnergyAvailabilityConstraint : MicrogridLoadConstraint
	{

		#region Constants

		/// <summary>
		/// This gets the name of this entity type.
		/// </summary>
		public override string TypeName
		{
			get
			{
				return TYPE_NAME;
			}
		}

		/// <summary>
		/// This get the default format when converting the quantity to a string.
		/// </summary>
		public override string PreferredFormat
		{
			get
			{
				// The format shows up to six decimals with a literal percent sign. For example,
				// 99.9999123 displays as "99.999912%".
				return "0.######\\%";
			}
		}

		/// <summary>
		/// This identifies this entity as an energy availability constraint.
		/// </summary>
		const string TYPE_NAME = "energy availability metric"
			;

		#endregion

		#region Cloning

		/// <summary>
		/// This makes a copy of this object for the specified model.
		/// </summary>
		/// <param name="forModel">This is the model to copy this object for.</param>
		/// <param name="copyUID">Optionally indicates that this new object
		/// should copy the UID from this object.</param>
		/// <returns></returns>
		public override IModelEntity Clone(Model forModel, bool copyUID)
		{
			// Copying into a model is handed to Module1, while copying into a microgrid uses the
			// copy constructor directly.
			return global::Module1.CloneEnergyAvailabilityConstraint(this, forModel, copyUID);
		}

		/// <summary>
		/// This makes a copy of this object for the specified microgrid.
		/// </summary>
		/// <param name="forMG">This is the microgrid to copy this object for.</param>
		/// <param name="copyUID">Optionally indicates that this new object
		/// should copy the UID from this object.</param>
		/// <returns></returns>
		public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
		{
			return new EnergyAvailabilityConstraint(this, forMG, copyUID);
		}

		#endregion

		#region Log Entries

		#region Error Entries

		/// <summary>
		/// This enumerates the different log entries that can be returned from this class.
		/// </summary>
		enum ERRS
		{
			/// <summary>
			/// This identifies that this object targets the same load tier as some other
			/// energy availability metric.
			/// </summary>
			DUPLICATE_CONS = 0,
			/// <summary>
			/// This identifies that the improvement type may not be desirable
			/// since this metric should be a maximization or seek type stat.
			/// </summary>
			BAD_IMP_TYPE = 1,
		}

		/// <summary>
		/// This holds the log entry manager instance.
		/// </summary>
		static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(EnergyAvailabilityConstraint), false);

		/// <summary>
		/// This sets up the log entry prototypes for this class.
		/// </summary>
		static EnergyAvailabilityConstraint()
		{
			// Here a duplicate means another metric on the same load tier, not merely another
			// metric of this type. Prototypes are keyed by the ERRS values.
			LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Util.MakePrototype(LogCategories.Error
				, "{0} of {1} targets the same load tier as {2}."
				, "The energy availability for a particular load tier can only be measured by 1 metric.  Putting another metric of the exact same type could create a conflict and would result in double counting the value."
				, new string[]
				{
					"The type and name of this metric.",
					"The type and name of the owner of this metric.",
					"The type and name of the duplicate of this metric.",
				}));
			LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Util.MakePrototype(LogCategories.Warning
				, "{0} of {1} has the unusual improvement type of {2}."
				, "The energy availability metric is expected to be a maximization or seek value metric.  A desire to minimize energy availability is unusual.  If this is the intent, then this warning can be safely ignored."
				, new string[]
				{
					"The type and name of this metric.",
					"The type and name of the owner of this metric.",
					"The specified, unusual improvement type for this metric.",
				}));
		}

		/// <summary>
		/// This gets all the possible log entrires that this class can produce.
		/// </summary>
		/// <param name="into">This is the list to fill in with the possible log entries from this class.</param>
		public override void GetEntryPrototypes(List<LogEntryPrototype> into)
		{
			// The base prototypes are added first, so this class's entries follow the inherited
			// ones.
			base.GetEntryPrototypes(into);
			into.AddRange(LOGENTMGR.AllPrototypes);
		}

		/// <summary>
		/// This is called to register all the log entries prototypes that are in this class.
		/// </summary>
		/// <param name="reg">This is the registration object to register into.</param>
		public static new void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
		{
			// Registration goes through MicrogridLoadConstraint rather than TMO.Constraint, so the
			// load-constraint entries are registered before this class's own.
			MicrogridLoadConstraint.RegisterAllLogEntries(reg);
			LOGENTMGR.RegisterAllEntries(reg);
		}

		/// <summary>
		/// This checks for any duplicates of this entity and logs an error in the given Log
		/// if found.
		/// </summary>
		/// <param name="errLog">This is the Log to report duplicates to.</param>
		/// <returns>The Log container for results.</returns>
		public virtual Log CheckForDuplicates(Log errLog)
		{
			// The check compares load tiers, so several availability metrics may coexist as long
			// as each targets a different tier.
			return global::Module1.ValidateEnergyAvailabilityLoadTier(errLog
				, this
				, (int)ERRS.DUPLICATE_CONS
				, LOGENTMGR
				);
		}

		/// <summary>
		/// This checks with the owner to report any problems with this constraint.
		/// </summary>
		/// <param name="errLog">This is the list to report any problems to.</param>
		/// <returns>This is the errLog list.</returns>
		public override Log CheckImprovementType(Log errLog)
		{
			// MINIMIZE is passed as the unusual direction: minimizing availability gets the
			// BAD_IMP_TYPE warning.
			return global::Module1.ValidateEnergyAvailabilityImprovement(errLog
				, this
				, (int)ERRS.BAD_IMP_TYPE
				, DRANONO.ImprovementType.MINIMIZE
				, LOGENTMGR
				);
		}

		#endregion

		#region Implementation of IDataEntry

		/// <summary>
		/// This goes through and makes sure this entity is usable and's its data is valid.
		/// </summary>
		/// <param name="errLog">This is the log to record all the errors in.</param>
		/// <returns>The log containing the results of the check.</returns>
		public override Log VerifyUsability(Log errLog)
		{
			// The base checks run first, and the duplicate check then appends to the same log.
			return CheckForDuplicates(base.VerifyUsability(errLog));
		}

		#endregion

		#region Behavior customization and restrictions

		/// <summary>
		/// This gets the list of modeling phases that this constraint can be applied to.
		/// </summary>
		public override IReadOnlyCollection<MicrogridLoadConstraint.PHASE_ENUM> AllowedPhases
		{
			get
			{
				// Every instance returns the same static list.
				return PHASES;
			}
		}

		/// <summary>
		/// This gets the modeling phase that this constraint is applied to by default.
		/// </summary>
		public override MicrogridLoadConstraint.PHASE_ENUM DefaultPhase
		{
			get
			{
				// The default must stay one of the entries in PHASES. The constructors set the
				// same value explicitly.
				return MicrogridLoadConstraint.PHASE_ENUM.OVERALL;
			}
		}

		/// <summary>
		/// This identifies all the allowed phases that this can be evaluated at.
		/// </summary>
		static List<MicrogridLoadConstraint.PHASE_ENUM> PHASES
			= new List<MicrogridLoadConstraint.PHASE_ENUM>
						{
							MicrogridLoadConstraint.PHASE_ENUM.OVERALL,
							MicrogridLoadConstraint.PHASE_ENUM.POST_STARTUP,
							MicrogridLoadConstraint.PHASE_ENUM.STARTUP,
						};

		#endregion

		#endregion

		#region Evaluation

		/// <summary>
		/// Evaluates the energy availability (in percent) of this metric's load tier and phase on
		/// its microgrid, from the realized microgrid's statistics.
		/// </summary>
		public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
		{
			GridStatistics stats = Module1.AsSiteUpgradeConfiguration(upgConfig).RealizedSite[Microgrid].GridStatistics;

			// Without a load tier set, the driver's minimum-priority tier is used.
			int tier = ReferenceEquals(LoadTier, null) ? Driver.INSTANCE.MinimumPriorityLoadTier.Priority : LoadTier.Priority;

			// A tier the simulation served no load of had nothing to lose.
			double value = 1.0;
			if (tier <= stats.MaxLoadTier)
			{
				if (Phase == PHASE_ENUM.POST_STARTUP) value = stats.get_PostStartupEnergyAvailability(tier);
				else if (Phase != PHASE_ENUM.STARTUP) value = stats.get_TotalEnergyAvailability(tier);
				else
				{
					// Startup is what the whole outage has beyond its post-startup part.
					double served = stats.get_TotalLoadServed(tier).Sum - stats.get_PostStartupLoadServed(tier).Sum;
					double notServed = stats.get_TotalLoadNotServed(tier).Sum - stats.get_PostStartupLoadNotServed(tier).Sum;
					if (served + notServed > 0) value = served / (served + notServed);
				}
			}

			return Module1.CreateAndInstallResponse(upgConfig, value * 100.0, this, installResp);
		}

		#endregion

		#region Construction

		/// <summary>
		/// This creates a copy of the specified EnergyAvailabilityConstraint.
		/// </summary>
		/// <param name="copy">This is the EnergyAvailabilityConstraint to copy.</param>
		/// <param name="forMG">This is the microgrid that this copy corresponds to.</param>
		/// <param name="copyUID">Indicates if the UID should also be copied here.</param>
		public EnergyAvailabilityConstraint(EnergyAvailabilityConstraint copy, Microgrid forMG, bool copyUID)
			: base(copy, forMG, copyUID)
		{
			return;
		}

		/// <summary>
		/// This creates a copy of the specified EnergyAvailabilityConstraint.
		/// </summary>
		/// <param name="copy">This is the EnergyAvailabilityConstraint to copy.</param>
		/// <param name="copyUID">Indicates if the UID should also be copied here.</param>
		public EnergyAvailabilityConstraint(EnergyAvailabilityConstraint copy, bool copyUID)
			: base(copy, copyUID)
		{
			return;
		}

		/// <summary>
		/// This creates a new instance of a EnergyAvailabilityConstraint for the given model.
		/// </summary>
		/// <param name="forProto">This is the model entity prototype that this instance
		/// is tagged with.</param>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		public EnergyAvailabilityConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG) : base(forProto, forMG)
		{
			// Only one raw value is produced per evaluation, so cumulative and per-period
			// responses are turned off.
			EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
			// This value matches DefaultPhase, so both must be changed together.
			Phase = PHASE_ENUM.OVERALL;
		}

		/// <summary>
		/// This creates a new instance of a EnergyAvailabilityConstraint for the given model and
		/// with the specified name.
		/// </summary>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		/// <param name="name">This is the name for this object.</param>
		public EnergyAvailabilityConstraint(Microgrid forMG, string name) : base(forMG, name, "%")
		{
			EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
			// This value matches DefaultPhase and the prototype constructor, so all three must be
			// changed together.
			Phase = PHASE_ENUM.OVERALL;
		}

		/// <summary>
		/// This creates a new instance of a EnergyAvailabilityConstraint for the given model.
		/// </summary>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		public EnergyAvailabilityConstraint(Microgrid forMG) : this(forMG, "Energy Availability")
		{
			return;
		}

		#endregion

	} // end class EnergyAvailabilityConstraint

} // end namespace MDT.PRM
