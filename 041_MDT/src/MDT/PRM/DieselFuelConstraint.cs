#region Using Directives

using System;
using Common;
using Common.Collections;
using Common.Logging;
using Common.Serialization;
using DRANONO;
using System.ComponentModel;

using Util = Common.Logging.UtilFuncs;

#endregion

namespace MDT.PRM
{

	///////////////////////
	// DieselFuelConstraint

	/// <summary>
	/// This class represents a design objective or inequality constraint against
	/// the average diesel fuel used for a microgrid.
	/// </summary>
	[DisplayName("Diesel Fuel Used")]
	public class DieselFuelConstraint : MicrogridFuelConstraint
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
				// The format uses thousands separators and up to two decimals, so 12345.678
				// displays as "12,345.68". No percent scaling is applied to this metric.
				return "#,##0.##";
			}
		}

		/// <summary>
		/// This identifies this entity as a diesel fuel required constraint.
		/// </summary>
		const string TYPE_NAME = "diesel fuel used metric"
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
			return global::Module1.CloneDieselFuelConstraint(this, forModel, copyUID);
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
			return new DieselFuelConstraint(this, forMG, copyUID);
		}

		#endregion

		#region Log Entries

		#region Warning Entries

		/// <summary>
		/// This enumerates the different log entries that can be returned from this class.
		/// </summary>
		enum ERRS
		{
			/// <summary>
			/// This identifies that this object duplicates some other diesel fuel usage metric.
			/// </summary>
			DUPLICATE_CONS = 0,
			/// <summary>
			/// This identifies that the improvement type may not be desirable
			/// since this metric should be a minimization or seek type stat.
			/// </summary>
			BAD_IMP_TYPE = 1,
		}

		/// <summary>
		/// This holds the log entry manager instance.
		/// </summary>
		static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(DieselFuelConstraint), false);

		/// <summary>
		/// This sets up the log entry prototypes for this class.
		/// </summary>
		static DieselFuelConstraint()
		{
			// Prototypes are keyed by the ERRS values, so renumbering the enum changes which
			// message each check reports. A duplicate is an error, while the improvement type is
			// only a warning.
			LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Util.MakePrototype(LogCategories.Error
				, "{0} of {1} duplicates {2}."
				, "The diesel fuel metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value."
				, new string[]
				{
					"The type and name of this metric.",
					"The type and name of the owner of this metric.",
					"The type and name of the duplicate of this metric.",
				}));
			LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Util.MakePrototype(LogCategories.Warning
				, "{0} of {1} has the unusual improvement type of {2}."
				, "The diesel fuel consumption metric is expected to be a minimization or seek value metric.  A desire to maximize diesel fuel consumption is unusual.  If this is the intent, then this warning can be safely ignored."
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
			return global::Module1.LogDieselFuelConstraint(errLog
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
			// Unlike the efficiency metrics, this one expects minimization, so MAXIMIZE is passed as
			// the unusual direction and gets the BAD_IMP_TYPE warning.
			return global::Module1.ValidateDieselFuelImprovement(errLog
				, this
				, (int)ERRS.BAD_IMP_TYPE
				, DRANONO.ImprovementType.MAXIMIZE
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
		/// This evaluates the diesel fuel used per hour of outage for the given
		/// upgrade configuration and returns the response.
		/// </summary>
		/// <returns>This is the response for this constraint.</returns>
		public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
		{
			// The cast throws InvalidCastException for any configuration that is not a
			// SiteUpgradeConfiguration.
			SiteUpgradeConfiguration siteConfig = (SiteUpgradeConfiguration)upgConfig;
			double total, outageSec;
			Microgrid my = Microgrid;
			SiteRealization site = siteConfig.RealizedSite;
			PowerUtilityStatistics utStats = site.PowerUtilityStatistics;
			GridStatistics stats = site[my].GridStatistics;
			// The outage duration comes from the site's utility statistics, while diesel use comes
			// from this microgrid's own grid statistics.
			outageSec = utStats.OutageDuration.Sum;
			// With no outage, the division would give NaN or infinity, so the metric reports zero
			// instead. The test is for exact zero, so any positive duration is divided.
			if (outageSec == 0.0)
			{
				total = 0.0;
			}
			else
			{
				// Summed diesel use is divided by summed outage duration, so 120 over 8 gives 15.
				total = stats.DieselUse.Sum / outageSec;
			}
			// The ratio is returned unscaled, unlike the percent metrics that multiply by 100.
			return Module1.CreateAndInstallResponse(siteConfig, total, this, installResp);
		}

		#endregion

		#endregion

		#region Construction

		/// <summary>
		/// This creates a copy of the specified DieselFuelConstraint.
		/// </summary>
		/// <param name="copy">This is the DieselFuelConstraint to copy.</param>
		/// <param name="forMG">This is the microgrid that this copy corresponds to.</param>
		/// <param name="copyUID">Indicates if the UID should also be copied here.</param>
		public DieselFuelConstraint(DieselFuelConstraint copy, Microgrid forMG, bool copyUID)
			: base(copy, forMG, copyUID)
		{
			return;
		}

		/// <summary>
		/// This creates a copy of the specified DieselFuelConstraint.
		/// </summary>
		/// <param name="copy">This is the DieselFuelConstraint to copy.</param>
		/// <param name="copyUID">Indicates if the UID should also be copied here.</param>
		public DieselFuelConstraint(DieselFuelConstraint copy, bool copyUID)
			: base(copy, copyUID)
		{
			return;
		}

		/// <summary>
		/// This creates a new instance of a DieselFuelConstraint for the given model.
		/// </summary>
		/// <param name="forProto">This is the model entity prototype that this instance
		/// is tagged with.</param>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		public DieselFuelConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG) : base(forProto, forMG)
		{
			// Only one raw value is produced per evaluation, so cumulative and per-period
			// responses are turned off.
			EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
		}

		/// <summary>
		/// This creates a new instance of a DieselFuelConstraint for the given model and
		/// with the specified name.
		/// </summary>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		/// <param name="name">This is the name for this object.</param>
		public DieselFuelConstraint(Microgrid forMG, string name) : base(forMG, name, "Gal/Hour of Outage")
		{
			EvaluationMode = DRANONO.ResponseFunction.EvaluationModeEnum.Internal;
			UseCumulativeResponses = false;
			UsePeriodResponses = false;
			UseSingleValueResponse = true;
		}

		/// <summary>
		/// This creates a new instance of a DieselFuelConstraint for the given model.
		/// </summary>
		/// <param name="forMG">This is the microgrid to build this instance for.</param>
		public DieselFuelConstraint(Microgrid forMG) : this(forMG, "Diesel Fuel Used")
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
			// The units are overwritten after the base load, so the archived unit string is never
			// kept.
			errLog = base.Deserialize(typeTag, from, forAppVersion, errLog);
			Units = "Gal/Hour of Outage";
			return errLog;
		}

		#endregion

	} // end class DieselFuelConstraint

} // end namespace MDT.PRM
