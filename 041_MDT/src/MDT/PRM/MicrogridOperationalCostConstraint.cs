using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using Common.Entities;
using Common.Identified;
using Common.Logging;
using DRANONO;
using Util = global::Common.Logging.UtilFuncs;
using INumStat = global::DRANONO.INumericStatistic;
using ISerialGUIArchivable = Common.GUI.ISerialGUIArchivable;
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
	#region Microgrid Operational Cost Constraint

	/// <summary>The operational cost of a microgrid.</summary>
	[DisplayName("Operational Cost"), Common.Util.TypeName("microgrid operational cost metric")]
	public class MicrogridOperationalCostConstraint : MicrogridCostConstraint
	{
		#region Error Reporting

		/// <summary>The errors that may occur in this class.</summary>
		private enum ERRS
		{
			/// <summary>The metric would be duplicating another.</summary>
			DUPLICATE_CONS = 0,

			/// <summary>The improvement type of this constraint is suspect.</summary>
			BAD_IMP_TYPE = 1,
		}

		/// <summary>The log-entry manager for this class.</summary>
		private static readonly LogEntryManager LOGENTMGR;

		#endregion Error Reporting

		#region Attributes & Associates

		public override string TypeName => global::Common.Util.UtilFuncs.GetTypeName<MicrogridOperationalCostConstraint>(this, "Name");

		/// <summary>
		/// Example: 1234567.891 shows as "$1,234,567.89" and 0 as "$0". The decimals are optional
		/// and the thousands are grouped.
		/// </summary>
		public override string PreferredFormat => "$#,##0.##";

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
			return new MicrogridOperationalCostConstraint(this, forMG, copyUID);
		}

		/// <summary>
		/// Appends, to <paramref name="into" />, all of the log-entry prototypes used by this entity.
		/// </summary>
		/// <param name="into">The collection into which to place all of the prototypes.</param>
		public override void GetEntryPrototypes(Common.Collections.List<LogEntryPrototype> into)
		{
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

		/// <summary>Verifies and possibly corrects the improvement object.</summary>
		/// <param name="errLog">The log to which all remarks shall be written.</param>
		/// <returns><paramref name="errLog" />.</returns>
		public override Log CheckImprovementType(Log errLog)
		{
			// Minimize is the expected direction for this cost. The opposite improvement type is
			// reported under BAD_IMP_TYPE (1), using the warning prototype.
			return this.CheckImprovementType(errLog, (int) ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR);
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

		/// <summary>Deserializes an object from an archive.</summary>
		/// <param name="typeTag">
		/// A type tag that potentially was serialized with this object and that helps to identify what type of thing was
		/// originally serialized into <paramref name="from" />.
		/// </param>
		/// <param name="from">The node from which all info shall be extracted.</param>
		/// <param name="forAppVersion">
		/// The version of the shell application for which <paramref name="from" /> was generated.
		/// </param>
		/// <param name="errLog">The log to which errors are to be written.</param>
		/// <returns>
		/// <paramref name="errLog" />.  If this number is different from that given to when invoked, then an error occurred
		/// while loading.
		/// </returns>
		/// <exception cref="global::Common.Util.UserException">
		/// Any issue preventing the reliable serialization of the instance.
		/// </exception>
		public override Log Deserialize(object typeTag, Common.Serialization.IInputArchiveNode from, Version forAppVersion, Log errLog)
		{
			// Base loading must come first, so that the units assignment below overrides whatever
			// the archive held. Loaded metrics then always carry the same units the named
			// constructor sets.
			Log ret = base.Deserialize(typeTag, from, forAppVersion, errLog);

			//	Fix a dimension issue
			Units = "Dollars/Year";

			// The log comes back from the base load unchanged; the units assignment adds no
			// entries to it.
			return ret;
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
			// exact type.
			return !ReferenceEquals(other as MicrogridOperationalCostConstraint, null);
		}

		/// <summary>Tells whether this instance equals another.</summary>
		/// <param name="other">The object to test.</param>
		public override bool Equals(object other)
		{
			// The casts make == bind to the operator declared for the base type. Because && binds
			// tighter than ||, a reference match skips the rest.
			return ReferenceEquals(other, this) ||
			       !ReferenceEquals(other as MicrogridOperationalCostConstraint, null) &&
			       (MicrogridCostConstraint) this == (MicrogridCostConstraint) other;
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
			return !ReferenceEquals(other as MicrogridOperationalCostConstraint, null);
		}
		#region Construction

		/// <summary>Initializes a new instance of the <see cref="MicrogridOperationalCostConstraint" /> class.</summary>
		/// <param name="copy">The instance being copied.</param>
		/// <param name="forMG">The microgrid that this clone shall reference.</param>
		/// <param name="copyUID">
		/// Whether or not this copy retains the same UID as <paramref name="copy" />.
		/// </param>
		public MicrogridOperationalCostConstraint(MicrogridOperationalCostConstraint copy, Microgrid forMG, bool copyUID)
			: base(copy, forMG, copyUID)
		{
		}

		/// <summary>Initializes a new instance of the <see cref="MicrogridOperationalCostConstraint" /> class.</summary>
		/// <param name="copy">The instance being copied.</param>
		/// <param name="copyUID">
		/// Whether or not this copy retains the same UID as <paramref name="copy" />.
		/// </param>
		/// <remarks>
		/// This copy constructor retains the the same owners.  If <paramref name="copy" /> is not owned by an entity, then
		/// this copy will not be either.
		/// </remarks>
		public MicrogridOperationalCostConstraint(MicrogridOperationalCostConstraint copy, bool copyUID)
			: base(copy, copyUID)
		{
		}

		/// <summary>Initializes a new instance of the <see cref="MicrogridOperationalCostConstraint" /> class.</summary>
		/// <param name="forProto">The prototype for this constraint.</param>
		/// <param name="forMG">The microgrid that will own this instance.</param>
		public MicrogridOperationalCostConstraint(Prototype forProto, Microgrid forMG)
			: base(forProto, forMG)
		{
			// Only the representative design point is evaluated, as one single value. No default
			// limit or objective is set here.
			EvaluationMode = ResponseEvaluationMode.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
		}

		/// <summary>Initializes a new instance of the <see cref="MicrogridOperationalCostConstraint" /> class.</summary>
		/// <param name="forMG">The microgrid that will own this instance.</param>
		/// <param name="name">The name for this instance.</param>
		public MicrogridOperationalCostConstraint(Microgrid forMG, string name)
			: base(forMG, name, "Dollars/Year")
		{
			// These settings repeat those of the prototype constructor; keep the two in step.
			EvaluationMode = ResponseEvaluationMode.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
		}

		/// <summary>Initializes a new instance of the <see cref="MicrogridOperationalCostConstraint" /> class.</summary>
		/// <param name="forMG">The microgrid that will own this instance.</param>
		public MicrogridOperationalCostConstraint(Microgrid forMG)
			: this(forMG, "Operational Cost")
		{
		}
		#endregion Construction
		/// <summary>
		/// Evaluates the operational cost of the realized microgrid: each part's operating time
		/// times the operational cost of its chosen specification.
		/// </summary>
		public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
		{
			MicrogridRealization mgr = Module1.AsSiteUpgradeConfiguration(upgConfig).RealizedSite[Microgrid];
			return Module1.CreateAndInstallResponse(upgConfig, OperationalCost(mgr), this, installResp);
		}

		/// <summary>The operational cost of a realized microgrid.</summary>
		internal static double OperationalCost(MicrogridRealization mgr)
		{
			double opCost = 0.0;
			foreach (Switch s in mgr.Switches)
			{
				SwitchSpec spec = mgr.GetSwitchSpecification(s);
				UnreliableOperableStatistics stats = mgr.get_SwitchStatistics(s);
				AddSwitchCost(ref spec, ref stats, ref opCost);
			}
			foreach (var p in mgr.AllTransformerInfo.Values) { var spec = p.First; var stats = p.Second; AddTransformerCost(ref spec, ref stats, ref opCost); }
			foreach (BusRealization br in mgr.BusRealizations)
			{
				foreach (var p in br.AllDieselGeneratorInfo.Values) { var spec = p.First; var stats = p.Second; AddDieselGeneratorCost(ref spec, ref stats, ref opCost); }
				foreach (var p in br.AllNaturalGasGeneratorInfo.Values) { var spec = p.First; var stats = p.Second; AddNaturalGasGeneratorCost(ref spec, ref stats, ref opCost); }
				foreach (var p in br.AllSolarGeneratorInfo.Values) { var spec = p.First; var stats = p.Second; AddSolarGeneratorCost(ref spec, ref stats, ref opCost); }
				foreach (var p in br.AllWindGeneratorInfo.Values) { var spec = p.First; var stats = p.Second; AddWindGeneratorCost(ref spec, ref stats, ref opCost); }
				foreach (var p in br.AllHydroGeneratorInfo.Values) { var spec = p.First; var stats = p.Second; AddHydroGeneratorCost(ref spec, ref stats, ref opCost); }
				foreach (var p in br.AllBatteryInfo.Values) { var spec = p.First; var stats = p.Second; AddBatteryCost(ref spec, ref stats, ref opCost); }
				foreach (var p in br.AllUPSInfo.Values) { var spec = p.First; var stats = p.Second; AddUPSCost(ref spec, ref stats, ref opCost); }
				foreach (var p in br.AllInverterInfo.Values) { var spec = p.First; var stats = p.Second; AddInverterCost(ref spec, ref stats, ref opCost); }
			}
			return opCost;
		}
		/// <summary>
		/// Adds the operating duration sum of the statistics times the spec's per-unit operational
		/// cost to opCost. Null statistics leave opCost unchanged. The decimal cost is converted to
		/// double before the multiply, so the result is a double.
		/// </summary>
		private static void AddSwitchCost(ref SwitchSpec spec, ref UnreliableOperableStatistics stats,
			ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				// Example: a duration sum of 120 and a cost of 2.5 add 300.
				additVal = stats.OperatingDuration.Sum * (double) cost;

				// opCost is written only once, after the addition, at the end of the branch.
				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to a transformer and its powerflow statistics.
		/// </summary>
		private static void AddTransformerCost(ref TransformerSpec spec,
			ref CapacityLimitedUnreliableOperablePowerflowStatistics stats, ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to a diesel generator.
		/// </summary>
		private static void AddDieselGeneratorCost(ref DieselGeneratorSpec spec, ref FuelBasedGeneratorStatistics stats,
			ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to a natural gas generator; it shares the fuel-based
		/// statistics type with the diesel helper.
		/// </summary>
		private static void AddNaturalGasGeneratorCost(ref NaturalGasGeneratorSpec spec, ref FuelBasedGeneratorStatistics stats,
			ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to a solar generator.
		/// </summary>
		private static void AddSolarGeneratorCost(ref SolarGeneratorSpec spec, ref RenewableGeneratorStatistics stats,
			ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to a wind generator.
		/// </summary>
		private static void AddWindGeneratorCost(ref WindGeneratorSpec spec, ref RenewableGeneratorStatistics stats,
			ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to a hydro generator.
		/// </summary>
		private static void AddHydroGeneratorCost(ref HydroGeneratorSpec spec, ref RenewableGeneratorStatistics stats,
			ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to a battery.
		/// </summary>
		private static void AddBatteryCost(ref BatterySpec spec, ref BatteryStatistics stats, ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost; a UPS takes battery statistics.
		/// </summary>
		private static void AddUPSCost(ref UPSSpec spec, ref BatteryStatistics stats, ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}

		/// <summary>
		/// Same rule as AddSwitchCost, applied to an inverter.
		/// </summary>
		private static void AddInverterCost(ref InverterSpec spec, ref UnreliableOperableStatistics stats,
			ref double opCost)
		{
			if (!ReferenceEquals(stats, null))
			{
				double additVal;
				decimal cost = spec.OperationalCost;

				additVal = stats.OperatingDuration.Sum * (double) cost;

				double opCostTemp = opCost;
				opCostTemp += additVal;
				opCost = opCostTemp;
			}
		}
		/// <summary>
		/// This runs once before the type is first used, so both prototypes exist before any check
		/// can report against them.
		/// </summary>
		static MicrogridOperationalCostConstraint()
		{
			LOGENTMGR = new LogEntryManager(typeof(MicrogridOperationalCostConstraint), false);

			// The doubled braces leave literal {0}, {1} and {2} placeholders, which the three
			// trailing descriptions name in order.
			LogEntryPrototype proto = Util.MakePrototype(LogCats.Error,
				$"{{0}} of {{1}} duplicates {{2}}.", "The heating fuel deferred metric can only be expressed " +
				"once.  Putting another metric of the exact same type could create a conflict and would result in " +
				"double counting the value.",
				"The type and name of this metric.", "The type and name of the owner of this metric.",
				"The type and name of the duplicate of this metric.");
			// Stored under the index that CheckForDuplicates reports.
			LOGENTMGR.set_Prototype((int) ERRS.DUPLICATE_CONS, proto);

			// This entry is filed as a warning, while the duplicate entry is filed as ambiguous.
			proto = Util.MakePrototype(LogCats.Warning,
				$"{{0}} of {{1}} has the unusual improvement type of {{2}}.", "The heating fuel deferred " +
				"metric is expected to be a minimization or seek value metric.  A desire to minimize deferred " +
				"heating fuel is unusual.  If this is the intent, then this warning can be safely ignored.",
				"The type and name of this metric.", "The type and name of the owner of this metric.",
				"The specified, unusual improvement type for this metric.");
			// Stored under the index that CheckImprovementType passes.
			LOGENTMGR.set_Prototype((int) ERRS.BAD_IMP_TYPE, proto);
		}
	}
	#endregion Microgrid Operational Cost Constraint
}
