using MDT.PRM;
using System;
using System.Collections.Generic;
using System.Linq;


namespace MDT.PRM
{
	using Common.Logging;
	using System.ComponentModel;
	using DRANONO;


	/// <summary>
	/// Constrains the average amount of renewable energy that is spilled (curtailed) at any microgrid.
	/// </summary>
	[DisplayName("Average Renewable Energy Spilled")]
	public class AverageRenewableEnergySpilledConstraint : MicrogridRenewableConstraint
	{
		#region Member types

		/// <summary>
		/// This enum is private, as nested types default to private. Each value, cast to int, is a
		/// sequence number in LOGENTMGR.
		/// </summary>
		enum ERRS
		{
			DUPLICATE_CONS
		}

		#endregion		// Member types
		#region Constants

		/// <summary>
		/// The name of this metric.
		/// </summary>
		private const string TYPE_NAME = "average renewable energy spilled metric";

		#endregion		// Constants
		#region Properties

		/// <summary>
		/// The typename property.
		/// </summary>
		public override string TypeName
		{
			get { return TYPE_NAME; }
		}

		/// <summary>
		/// Get the preferred display format.
		/// </summary>
		public override string PreferredFormat
		{
			// This format has group separators and no unit text, so 12345.678 shows as "12,345.68"
			// under a culture using those separators.
			get { return "#,##0.##"; }
		}

		#endregion	// Properties
		#region Log entry manager

		/// <summary>
		/// Private, so only this type's prototypes and registration use it.
		/// </summary>
		private static LogEntryManager<int>	LOGENTMGR = new LogEntryManager<int>( typeof(AverageRenewableEnergySpilledConstraint), false );

		/// <summary>
		/// Sets up the log entry prototypes for this metric.
		/// </summary>
		static AverageRenewableEnergySpilledConstraint ()
		{
			// These three descriptions match placeholders {0}, {1} and {2} of the message, in that
			// order.
			string[]	dupeArgs = new string[] {
				"The type and name of this metric.",
				"The type and name of the owner of this metric.",
				"The type and name of the duplicate of this metric." };

			// Registered as an ERROR under sequence number 0, before any instance exists.
			LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} of {1} duplicates {2}.",
				"The average renewable energy spilled metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
				dupeArgs));
		}

		#endregion	// Log entry manager
		#region Cloneable interface implementation

		/// <summary>
		/// This duplicates this entity.
		/// </summary>
		/// <param name="forModel">The model that the clone will be for.</param>
		/// <param name="copyUID">True if the clone should have the same UID as the original
		/// or false if a new UID should be assigned to the clone.</param>
		/// <returns>The duplicate entity</returns>
		public override IModelEntity Clone (
			Model		forModel,
			bool		copyUID )
		{
			// Model-level cloning goes through Module1. Microgrid-level cloning uses the copy
			// constructor below.
			return Module1.CloneAverageRenewableEnergySpilledConstraint(this, forModel, copyUID);
		}

		/// <summary>
		/// This duplicates this entity.
		/// </summary>
		/// <param name="forMG">The MicroGrid that the clone will be for.</param>
		/// <param name="copyUID">True if the clone should have the same UID as the original
		/// or false if a new UID should be assigned to the clone.</param>
		/// <returns>The duplicate entity</returns>
		public override IMicrogridEntity Clone (
			Microgrid	forMG,
			bool		copyUID )
		{ 
			return new AverageRenewableEnergySpilledConstraint(this, forMG, copyUID);
		}

		#endregion	// Cloneable interface implementation
		#region Validatable interface implementation

		/// <summary>
		/// This English readable list of log entry prototypes that can be returned by the 
		/// verification process.  This list is used to explain the verification entries
		/// knowing only the category and sequence number when historical data has been
		/// purged.  This is used in the display process.
		/// </summary>
		/// <param name="into">The list to put them into.</param>
		public override void GetEntryPrototypes (
			Common.Collections.List<LogEntryPrototype>		into )
		{
			// Base prototypes are added first, then this type's own.
			base.GetEntryPrototypes(into);

			into.AddRange(LOGENTMGR.AllPrototypes);
		}

		/// <summary>
		/// This is called to allow all of the necessary log entry prototypes to be registered
		/// so that their English form can be displayed.
		/// </summary>
		/// <param name="reg"></param>
		public new static void RegisterAllLogEntries (LogEntryRegistry<int, string> reg)
		{
			// Constraint's registration is called directly, then this type's entries are added.
			Constraint.RegisterAllLogEntries(reg);

			LOGENTMGR.RegisterAllEntries(reg);
		}


		/// <summary>
		/// Check if this constraint duplicates another constraint on the microgrid or sos level.
		/// If so, that can cause a logical error, and an error is logged.
		/// </summary>
		/// <param name="errLog"></param>
		public virtual Log CheckForDuplicates (
			Log		errLog )
		{
			// This type's sequence number and manager are passed, so the entry resolves against
			// this type's prototypes.
			return Module1.LogAverageRenewableEnergySpilledConstraint(errLog, this, (int)AverageRenewableEnergySpilledConstraint.ERRS.DUPLICATE_CONS, LOGENTMGR); 
		}


		/// <summary>
		/// Any test that deals with consistency that can only occur after this has some context can be done here.
		/// No improvement/objective type validation is needed here.
		/// </summary>
		/// <param name="errLog">The log to put any findings into.</param>
		/// <returns>The Log that was passed in.</returns>
		public override Log VerifyUsability ( 
			Log		errLog )
		{
			// Base checks run first, and the log they return is passed to the duplicate check.
			return this.CheckForDuplicates(base.VerifyUsability(errLog)); 
		}

		#endregion  // Validatable interface implementation
		#region TMOEvaluator interface implementation

		/// <summary>
		/// Evaluate the overall site's metric off of the statistics that it provides directly.
		/// </summary>
		/// <param name="upgConfig">The upgrade configuration that was executed.</param>
		/// <param name="installResp">Whether or not a valid response is put on the solution evaluation</param>
		/// <returns>A constructed response from the resources.</returns>
		public override Response Evaluate ( 
			SOSUpgradeConfiguration		upgConfig,
			bool						installResp )
		{
			// The cast throws InvalidCastException unless the configuration is a
			// SiteUpgradeConfiguration.
			SiteUpgradeConfiguration	siteUpgConfig = (SiteUpgradeConfiguration)upgConfig;
			// These are site-wide statistics, not the statistics of this constraint's microgrid.
			SiteStatistics				siteStats = siteUpgConfig.RealizedSite.SiteStatistics;

			double	aveRenewEnergySpilled;
			{
				double	aveWindSpilled = siteStats.WindEnergySpilled.Mean;
				double	aveSolarSpilled = siteStats.SolarEnergySpilled.Mean;
				double	aveHydroSpilled = siteStats.HydroEnergySpilled.Mean;

				// The three per-source means are added together. Wind 200, solar 150 and hydro 50
				// give 400.
				aveRenewEnergySpilled = aveSolarSpilled + aveWindSpilled + aveHydroSpilled;
			}
			// Reported unscaled, in the kWh unit given by the named constructor.
			Response	result = Module1.CreateAndInstallResponse(upgConfig, aveRenewEnergySpilled, this, installResp);

			// Keeps this instance reachable until the response has been created.
			GC.KeepAlive(this);  return result;
		}

		#endregion      // TMOEvaluator interface implementation
		#region Construction

		/// <summary>
		/// This copy constructor is used in the duplication process.  
		/// </summary>
		/// <param name="copy"></param>
		/// <param name="forMG">The microgrid that contains the constraint.</param>
		/// <param name="copyUID">True to copy the UID (should be only done when it leaves a microgrid).</param>
		public AverageRenewableEnergySpilledConstraint (
			AverageRenewableEnergySpilledConstraint	copy,
			Microgrid							forMG,
			bool								copyUID )
			: base(copy, forMG, copyUID)
		{}

		/// <summary>
		/// This copy constructor duplicates an entity that belongs to no microgrid.  It is used in
		/// the duplication process.
		/// One can also force the UID to be copied, which only makes sense when it is
		/// being moved from on microgrid to another microgrid.
		/// </summary>
		/// <param name="copy">Another structure that this is a copy of</param>
		/// <param name="copyUID">True if the UID is to be copied and not regenerated</param>
		public AverageRenewableEnergySpilledConstraint (
			AverageRenewableEnergySpilledConstraint	copy,  
			bool								copyUID ) 
			: base(copy, copyUID)
		{}

		/// <summary>
		/// Construct this from a prototype we automatically get from the model.
		/// </summary>
		/// <param name="forProto"></param>
		/// <param name="forMG"></param>
		public AverageRenewableEnergySpilledConstraint (
			MicrogridConstraint.Prototype	forProto,
			Microgrid						forMG )
			: base(forProto, forMG)
		{
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
			// The limit of 1000 sits above the objective of 0, so less spill scores better. The
			// named constructor repeats these defaults.
			this.SingleValueLimit = 1000.0;
			this.SingleValueObjective = 0.0;
		}

		/// <summary>
		/// Construct this from the microgrid and name, using this as the default metric when the other stuff
		/// is missing.
		/// </summary>
		/// <param name="forMG"></param>
		public AverageRenewableEnergySpilledConstraint (
			Microgrid		forMG,
			string			name )
			: base(forMG, name, "kWh")
		{
			// Same defaults as the prototype constructor: a single point value, limit 1000 and
			// objective 0.
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
			this.SingleValueLimit = 1000.0;
			this.SingleValueObjective = 0.0;
		}

		/// <summary>
		/// Construct this for the default case.
		/// </summary>
		/// <param name="forMG"></param>
		public AverageRenewableEnergySpilledConstraint (
			Microgrid	forMG )
			: this(forMG, "Average Renewable Energy Spilled")
		{}

		#endregion	// Construction
	}
}
