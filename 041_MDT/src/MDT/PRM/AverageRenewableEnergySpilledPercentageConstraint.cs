using System;
using System.ComponentModel;
using Common.Entities;
using Common.Identified;
using Common.Logging;
using DRANONO;
using Util = global::Common.Logging.UtilFuncs;
using INumStat = global::DRANONO.INumericStatistic;
using IStat = global::DRANONO.IStatistic;
using LogCats = global::Common.Logging.LogCategories;
using LogEntryPrototype = global::Common.Logging.LogEntryPrototype;
using LogEntryManager = global::Common.Logging.LogEntryManager<int>;
using LogEntryRegistry = global::Common.Logging.LogEntryRegistry<int, string>;
using LogMask = global::Common.Logging.LogMask;
using MapManager = global::Common.Entities.GUIDMapManager;
using MMSS = global::MDT.MinMaxSumStat;
using ResponseEvaluationMode = global::DRANONO.ResponseFunction.EvaluationModeEnum;
using SOSConfiguration = global::DRANONO.SOSUpgradeConfiguration;
using SOSStatistics = global::DRANONO.SOSNodeStatistics;
using SPrototype = global::Common.Logging.SelectiveLogPrototype;
using SRSP = global::DRANONO.StandardResponseStatType;
using StatAccessMask = global::DRANONO.StatisticAccessMask;

namespace MDT.PRM
{
	#region Average Renewable Energy Spilled Percentage Constraint

	/// <summary>The average renewable energy spilled percentage of a microgrid.</summary>
	[DisplayName("Average Renewable Energy Spilled Percentage"), Common.Util.TypeName("average renewable energy spilled percentage metric")]
	public class AverageRenewableEnergySpilledPercentageConstraint : MicrogridRenewableConstraint
	{
		#region Error Reporting

		/// <summary>The errors that may occur in this class.</summary>
		private enum ERRS
		{
			/// <summary>The metric would be duplicating another.</summary>
			DUPLICATE_CONS = 0
		}

		/// <summary>The log-entry manager for this class.</summary>
		private static readonly LogEntryManager LOGENTMGR;

		#endregion Error Reporting

		#region Attributes & Associates

		public override string TypeName => global::Common.Util.UtilFuncs.GetTypeName<AverageRenewableEnergySpilledPercentageConstraint>(
			this, "Name");

		/// <summary>
		/// The backslash makes % a literal sign, because an unescaped % in a .NET format string
		/// multiplies the value by 100. Evaluate already scales to percent, so 12.345 shows as
		/// "12.35%" and 7 as "7%".
		/// </summary>
		public override string PreferredFormat => "0.##\\%";
		
		#endregion Attributes & Associates

		#region IEntity Interface

		/// <summary>Clones this instance.</summary>
		/// <param name="forModel">The model that this clone shall reference.</param>
		/// <param name="copyUID">Whether or not this copy retains the same UID as <paramref name="copy" />.</param>
		/// <returns>A clone of this instance.</returns>
		public override IModelEntity Clone(global::DRANONO.Model forModel, bool copyUID)
		{
			return MetricHelpers.CloneForModel(this, forModel, copyUID);
		}

		/// <summary>Clones this instance.</summary>
		/// <param name="forMG">The microgrid that this clone shall reference.</param>
		/// <param name="copyUID">Whether or not this copy retains the same UID as <paramref name="copy" />.</param>
		/// <returns>A clone of this instance.</returns>
		public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
		{
			// Goes through the copy constructor that takes a microgrid, so the clone references
			// forMG.
			return new AverageRenewableEnergySpilledPercentageConstraint(this, forMG, copyUID);
		}

		/// <summary>
		/// Appends, to <paramref name="into" />, all of the log-entry prototypes used by this entity.
		/// </summary>
		/// <param name="into">The collection into which to place all of the prototypes.</param>
		public override void GetEntryPrototypes(Common.Collections.List<LogEntryPrototype> into)
		{
			// Base prototypes are appended first, then this class's own, so into ends up holding
			// both.
			base.GetEntryPrototypes(into);
			into.AddRange(LOGENTMGR.AllPrototypes);
			// Keeps this instance reachable up to this point.
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Registers all log-entry prototypes given in <see cref="GetEntryPrototypes" /> with <paramref name="reg" />.
		/// </summary>
		/// <param name="reg">The registry into which to register all prototypes.</param>
		public static void RegisterAllLogEntries(LogEntryRegistry reg)
		{
			// Base registration runs as well, so a registry filled only through this class still
			// holds the entries registered by Constraint.
			Constraint.RegisterAllLogEntries(reg);
			LOGENTMGR.RegisterAllEntries(reg);
		}
		#endregion IEntity Interface

		#region Manipulation & Inquiry

		/// <summary>
		/// Checks to ensure that this constraint does not duplicate any existing constraints with the same target.
		/// </summary>
		/// <param name="errLog">The log to which all remarks shall be documented.</param>
		/// <returns><paramref name="errLog" />.</returns>
		public virtual Log CheckForDuplicates(Log errLog)
		{
			// This code must match the index under which the static constructor stores the
			// duplicate prototype; both use DUPLICATE_CONS (0).
			return MetricHelpers.CheckForDuplicates(errLog, this, (int) ERRS.DUPLICATE_CONS, LOGENTMGR);
		}

		/// <summary>Verify that an object may be used.</summary>
		/// <remarks>
		/// Things checked by this function include the completeness of the data and dependencies to ensure that they
		/// don't cause duplicate-entry conflicts.
		/// </remarks>
		/// <param name="errLog">The error text to which problems shall be written.</param>
		/// <returns><paramref name="errLog" />.</returns>
		public override Log VerifyUsability(Log errLog)
		{
			// Base checks run first, and the duplicate check appends to the same log, so every
			// finding lands in errLog.
			return CheckForDuplicates(base.VerifyUsability(errLog));
		}

		/// <summary>Evaluates the node-stat response of this function.</summary>
		/// <param name="upgConfig">
		/// The configuration of an SOS model on whose behalf the evaluation is being performed.
		/// </param>
		/// <param name="installResp">Whether or not to install the response in <paramref name="upgConfig" />.</param>
		/// <returns>
		/// The response created as the ealuation is performed.  The <see cref="Response.Function" /> of the return
		/// value shall reference this instance.
		/// </returns>
		public override Response Evaluate(SOSConfiguration upgConfig, bool installResp)
		{
			#region Preparation

			// Every input below comes from the realized site's statistics, and only the Sum of
			// each statistic is used.
			SiteStatistics mainStats = Module1.AsSiteUpgradeConfiguration(upgConfig).RealizedSite.SiteStatistics;

			#endregion Preparation

			#region Evaluation
			
			double ret, solSpilledStats, windSpilledStats, hydroSpilledStats, solGenStats, windGenStats, hydroGenStats;

			windSpilledStats = mainStats.WindEnergySpilled.Sum;
			solSpilledStats = mainStats.SolarEnergySpilled.Sum;
			hydroSpilledStats = mainStats.HydroEnergySpilled.Sum;
			windGenStats = mainStats.WindGenerated.Sum;
			solGenStats = mainStats.SolarGenerated.Sum;
			// Despite its name, this holds total renewable generation: hydro plus solar plus wind.
			// It is the denominator of the percentage.
			hydroGenStats = mainStats.HydroGenerated.Sum + (solGenStats + windGenStats);

			// This is the spilled share of all renewable generation, scaled to percent. Example:
			// spilled solar 10, wind 20 and hydro 0, against generated hydro 100, solar 150 and
			// wind 50, gives 30 / 300 * 100 = 10. With zero total generation, the double division
			// gives NaN when nothing spilled, or positive infinity when something did.
			ret = (solSpilledStats + windSpilledStats + hydroSpilledStats) /
			      hydroGenStats * 100;

			GC.KeepAlive(this);

			#endregion Evaluation

			// The raw percentage is handed on, and installResp decides whether the response is
			// installed in upgConfig.
			return Module1.CreateAndInstallResponse(upgConfig, ret, this, installResp);
		}

		#endregion Manipulation & Inquiry

		/// <summary>Tells whether this instance equals another.</summary>
		/// <param name="other">The object to test.</param>
		/// <param name="idMap">
		/// The map to use if <paramref name="other" /> is not from the same parent model.
		/// </param>
		public override bool Equals(IEntity other, MapManager idMap)
		{
			if (ReferenceEquals(other, this))
				return true;
			if (!base.Equals(other, idMap))
				return false;
			// Base equality has already passed, so the result now turns only on other being this
			// exact type. A different constraint type with equal base fields is not equal.
			return !ReferenceEquals(other as AverageRenewableEnergySpilledPercentageConstraint, null);
		}

		/// <summary>Tells whether this instance equals another.</summary>
		/// <param name="other">The object to test.</param>
		public override bool Equals(object other)
		{
			// The casts make == bind to the operator declared for the base type. Because && binds
			// tighter than ||, a reference match skips the rest.
			return ReferenceEquals(other, this) ||
			       !ReferenceEquals(other as AverageRenewableEnergySpilledPercentageConstraint, null) &&
			       (MicrogridRenewableConstraint) this == (MicrogridRenewableConstraint) other;
		}

		/// <summary>Tells whether this instance equals another.</summary>
		/// <remarks>This method does not test the UIDs of the two objects being compared.</remarks>
		/// <param name="other">The object to test.</param>
		public override bool NonGUIDEquals(IUniquelyIdentified other)
		{
			if (ReferenceEquals(other, this))
				return true;
			if (!base.NonGUIDEquals(other))
				return false;
			// Same rule as the IEntity overload, but UIDs are left out of the comparison.
			return !ReferenceEquals(other as AverageRenewableEnergySpilledPercentageConstraint, null);
		}
		#region Construction

		/// <summary>
		/// Initializes a new instance of the <see cref="AverageRenewableEnergySpilledPercentageConstraint" /> class.
		/// </summary>
		/// <param name="copy">The instance being copied.</param>
		/// <param name="forMG">The microgrid that this clone shall reference.</param>
		/// <param name="copyUID">
		/// Whether or not this copy retains the same UID as <paramref name="copy" />.
		/// </param>
		public AverageRenewableEnergySpilledPercentageConstraint(AverageRenewableEnergySpilledPercentageConstraint copy, Microgrid forMG,
			bool copyUID)
			: base(copy, forMG, copyUID)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AverageRenewableEnergySpilledPercentageConstraint" /> class.
		/// </summary>
		/// <param name="copy">The instance being copied.</param>
		/// <param name="copyUID">
		/// Whether or not this copy retains the same UID as <paramref name="copy" />.
		/// </param>
		/// <remarks>
		/// This copy constructor retains the the same owners.  If <paramref name="copy" /> is not owned by an entity, then
		/// this copy will not be either.
		/// </remarks>
		public AverageRenewableEnergySpilledPercentageConstraint(AverageRenewableEnergySpilledPercentageConstraint copy, bool copyUID)
			: base(copy, copyUID)
		{
		}

		/// <summary>Initializes a new instance of the <see cref="AverageRenewableEnergySpilledPercentageConstraint" /> class.</summary>
		/// <param name="forProto">The prototype for this constraint.</param>
		/// <param name="forMG">The microgrid that will own this instance.</param>
		public AverageRenewableEnergySpilledPercentageConstraint(Prototype forProto, Microgrid forMG)
			: base(forProto, forMG)
		{
			// Only the representative design point is evaluated, as one single value, which is
			// what Evaluate produces. Cumulative and period responses stay off.
			EvaluationMode = ResponseEvaluationMode.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
			// The default limit is 50 percent spilled and the objective is 0 percent, both in the
			// same percent units Evaluate returns.
			SingleValueLimit = 50;
			SingleValueObjective = 0;
		}

		/// <summary>Initializes a new instance of the <see cref="AverageRenewableEnergySpilledPercentageConstraint" /> class.</summary>
		/// <param name="forMG">The microgrid that will own this instance.</param>
		/// <param name="name">The name for this instance.</param>
		public AverageRenewableEnergySpilledPercentageConstraint(Microgrid forMG, string name)
			: base(forMG, name, "%")
		{
			// These defaults repeat those of the prototype constructor; keep the two in step.
			EvaluationMode = ResponseEvaluationMode.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
			SingleValueLimit = 50;
			SingleValueObjective = 0;
		}

		/// <summary>Initializes a new instance of the <see cref="AverageRenewableEnergySpilledPercentageConstraint" /> class.</summary>
		/// <param name="forMG">The microgrid that will own this instance.</param>
		public AverageRenewableEnergySpilledPercentageConstraint(Microgrid forMG)
			: this(forMG, "Average Renewable Energy Spilled Percentage")
		{
		}
		#endregion Construction
		/// <summary>
		/// This runs once before the type is first used, so LOGENTMGR and its prototype exist
		/// before any instance can report a duplicate.
		/// </summary>
		static AverageRenewableEnergySpilledPercentageConstraint()
		{
			LOGENTMGR = new LogEntryManager(typeof(AverageRenewableEnergySpilledPercentageConstraint), false);

			// The doubled braces in the interpolated string leave literal {0}, {1} and {2}
			// placeholders. The three trailing descriptions name them in that order.
			LogEntryPrototype proto = Util.MakePrototype(LogCats.Error,
				$"{{0}} of {{1}} duplicates {{2}}.", "The average renewable energy spilled metric can only be " +
				"expressed once.  Putting another metric of the exact same type could create a conflict and would " +
				"result in double counting the value.",
				"The type and name of this metric.", "The type and name of the owner of this metric.",
				"The type and name of the duplicate of this metric.");
			// Stored under the same index that CheckForDuplicates reports.
			LOGENTMGR.set_Prototype((int) ERRS.DUPLICATE_CONS, proto);
		}
	}
	#endregion Average Renewable Energy Spilled Percentage Constraint
}
