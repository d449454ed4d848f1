#region Using Directives

using System;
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
	// DieselUtilizationConstraint

	/// <summary>
	/// This class represents a design objective or inequality constraint against
	/// the diesel generator utilization for a TMO model.
	/// </summary>
	[DisplayName("Diesel Generator Utilization")]
	public class DieselUtilizationConstraint : MicrogridEfficiencyConstraint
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
				// The backslash makes the percent sign a literal with no extra multiplication by
				// 100. Evaluate already scales, so 64.5 displays as "64.5%".
				return "0.##\\%";
			}
		}

		/// <summary>
		/// This identifies this entity as a diesel utilization constraint.
		/// </summary>
		const string TYPE_NAME = "diesel generator utilization metric"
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
			return global::Module1.CloneDieselUtilizationConstraint(this, forModel, copyUID);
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
			return new DieselUtilizationConstraint(this, forMG, copyUID);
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
			/// This identifies that this object duplicates some other diesel utilization metric.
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
		static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(DieselUtilizationConstraint), false);

		/// <summary>
		/// This sets up the log entry prototypes for this class.
		/// </summary>
		static DieselUtilizationConstraint()
		{
			// Prototypes are keyed by the ERRS values, so renumbering the enum changes which
			// message each check reports. A duplicate is an error, while an unusual improvement
			// type is a warning.
			LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Util.MakePrototype(LogCategories.Error
				, "{0} of {1} duplicates {2}."
				, "The diesel utilization metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value."
				, new string[]
				{
					"The type and name of this metric.",
					"The type and name of the owner of this metric.",
					"The type and name of the duplicate of this metric.",
				}));
			LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Util.MakePrototype(LogCategories.Warning
				, "{0} of {1} has the unusual improvement type of {2}."
				, "The diesel utilization metric is expected to be a maximization or seek value metric.  A desire to minimize utilization is unusual.  If this is the intent, then this warning can be safely ignored."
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
			// Registration covers the TMO.Constraint entries before this class's own. The method
			// hides the base one with "new" because static methods cannot be overridden.
			DRANONO.Constraint.RegisterAllLogEntries(reg);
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
			return global::Module1.ValidateDieselUtilizationDuplicates(errLog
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
			// MINIMIZE is passed as the unusual direction: a desire to minimize utilization gets the
			// BAD_IMP_TYPE warning.
			return global::Module1.ValidateDieselUtilizationImprovement(errLog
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

		#region Response Evaluation

		/// <summary>
		/// This evaluates the diesel generator utilization for the given upgrade
		/// configuration and returns the response.
		/// </summary>
		/// <returns>This is the response for this constraint.</returns>
		public override Response Evaluate(SOSUpgradeConfiguration upgConfig
			, bool installResp)
		{
			// The cast throws InvalidCastException for any configuration that is not a
			// SiteUpgradeConfiguration.
			SiteUpgradeConfiguration siteConfig = (SiteUpgradeConfiguration)upgConfig;
			double val;
			Microgrid my = Microgrid;
			SiteRealization site = siteConfig.RealizedSite;
			GridStatistics stats = site[my].GridStatistics;
			val = stats.AverageDieselGeneratorUtilization;
			// We should check for a no outage condition.
			if (val < 0.0)
			{
				// The objective is stored in percent, so it is divided by 100 here to cancel the
				// scaling below. With an objective of 70, val becomes 0.7 and the response is
				// exactly 70.
				val = SingleValueObjective / 100.0;
			}
			// The fraction becomes a percent here, so 0.645 is reported as 64.5.
			return Module1.CreateAndInstallResponse(siteConfig, val * 100.0, this, installResp);
		}

		#endregion

		#endregion

		#region Construction

		/// <summary>
		/// This creates a copy of the specified DieselUtilizationConstraint.
		/// </summary>
		/// <param name="copy">This is the DieselUtilizationConstraint to copy.</param>
		/// <param name="forMG">This is the microgrid that this copy corresponds to.</param>
		/// <param name="copyUID">Indicates if the UID should also be copied here.</param>
		public DieselUtilizationConstraint(DieselUtilizationConstraint copy, Microgrid forMG, bool copyUID)
			: base(copy, forMG, copyUID)
		{
			return;
		}

		/// <summary>
		/// This creates a copy of the specified DieselUtilizationConstraint.
		/// </summary>
		/// <param name="copy">This is the DieselUtilizationConstraint to copy.</param>
		/// <param name="copyUID">Indicates if the UID should also be copied here.</param>
		public DieselUtilizationConstraint(DieselUtilizationConstraint copy, bool copyUID)
			: base(copy, copyUID)
		{
			return;
		}

		/// <summary>
		/// This creates a new instance of a DieselUtilizationConstraint for the given model.
		/// </summary>
		/// <param name="forProto">This is the model entity prototype that this instance
		/// is tagged with.</param>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		public DieselUtilizationConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG)
			: base(forProto, forMG)
		{
			// Only one raw value is produced per evaluation, so cumulative and per-period
			// responses are turned off.
			EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
		}

		/// <summary>
		/// This creates a new instance of a DieselUtilizationConstraint for the given model and
		/// with the specified name.
		/// </summary>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		/// <param name="name">This is the name for this object.</param>
		public DieselUtilizationConstraint(Microgrid forMG, string name) : base(forMG, name, "%")
		{
			// The units are passed as "%" to match the value Evaluate returns after scaling by
			// 100.
			EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
		}

		/// <summary>
		/// This creates a new instance of a DieselUtilizationConstraint for the given model.
		/// </summary>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		public DieselUtilizationConstraint(Microgrid forMG) : this(forMG, "Diesel Generator Utilization")
		{
			return;
		}

		#endregion

		#region Serialization

		/// <summary>
		/// This is called to deserialize this object from the given input archive node.
		/// </summary>
		/// <param name="typeTag">This is the tag for this instance.</param>
		/// <param name="from">This is the archive node to get the data from.</param>
		/// <param name="forAppVersion">This is the application version information.</param>
		/// <param name="errLog">This is the list to log errors to.</param>
		public override Log Deserialize(object typeTag, IInputArchiveNode from
			, Version forAppVersion, Log errLog)
		{
			// The units are forced back to "%" after loading, so the archived unit cannot disagree
			// with the scaled value.
			errLog = base.Deserialize(typeTag, from, forAppVersion, errLog);
			Units = "%";
			return errLog;
		}

		#endregion

	} // end class DieselUtilizationConstraint

} // end namespace MDT.PRM
