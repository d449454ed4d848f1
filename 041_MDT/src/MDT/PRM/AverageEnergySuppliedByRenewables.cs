using MDT.PRM;
using System;
using System.Collections.Generic;
using System.Linq;
using Common.Collections;


namespace MDT.PRM
{
	using Common.Logging;
	using System.ComponentModel;
	using DRANONO;


	/// <summary>
	/// Constrains the percentage of load going to the active feeders that is served by renewables.
	/// This is exactly 1 minus the percentage of load served by diesel and natural gas generation.
	/// (Though other generation is good, it is not considered as part of this calculation.)
	/// </summary>
	[DisplayName("Average Energy Supplied by Renewables")]
	public class AverageEnergySuppliedByRenewables : MicrogridRenewableConstraint
	{
		#region Member types

		/// <summary>
		/// Each value, cast to int, is the sequence number of a log entry prototype in LOGENTMGR. A
		/// new value needs a matching set_Prototype call in the static constructor.
		/// </summary>
		public new enum ERRS
		{
			DUPLICATE_CONS
		}

		#endregion		// Member types
		#region Constants

		/// <summary>
		/// The name of this metric.
		/// </summary>
		public const string TYPE_NAME = "average energy supplied by renewables";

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
			// The backslash escapes the percent sign, so .NET formatting prints a literal "%"
			// instead of multiplying by 100. Evaluate already scales the value, so 60 shows as
			// "60%".
			get { return @"0.##\%"; }
		}

		#endregion	// Properties
		#region Log entry manager

		public static LogEntryManager<int>	LOGENTMGR = new LogEntryManager<int>( typeof(AverageEnergySuppliedByRenewables), false );

		/// <summary>
		/// Sets up the log entry prototypes for this metric.
		/// </summary>
		static AverageEnergySuppliedByRenewables ()
		{
			// These three descriptions match placeholders {0}, {1} and {2} of the message, in that
			// order.
			string[]	dupeArgs = new string[] {
				"The type and name of this metric.",
				"The type and name of the owner of this metric.",
				"The type and name of the duplicate of this metric." };

			// Registered as an ERROR under sequence number 0. The static constructor runs before
			// any instance exists, so the prototype is set before any verification can log it.
			LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} of {1} duplicates {2}.",
				"The average energy supplied by renewables metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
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
			return Module1.CloneAverageEnergySuppliedByRenewables(this, forModel, copyUID);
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
			return new AverageEnergySuppliedByRenewables(this, forMG, copyUID);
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
			// Constraint's registration is called directly, not the immediate base class's, and
			// then this type's entries are added.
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
			// This type's sequence number and its own manager are passed, so a logged duplicate
			// resolves against this type's prototypes.
			return Module1.LogAverageEnergySuppliedByRenewables(errLog, this, (int)AverageEnergySuppliedByRenewables.ERRS.DUPLICATE_CONS, LOGENTMGR); 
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
			// Base checks run first. The log they return is handed to the duplicate check, and
			// that result is returned.
			return this.CheckForDuplicates(base.VerifyUsability(errLog)); 
		}

		#endregion  // Validatable interface implementation
		#region TMOEvaluator interface implementation

		/// <summary>
		/// Evaluate the overall site's metric off of the statistics that it provides directly.
		/// This is exactly 1 minus the percentage of load served by diesel and natural gas generation.
		/// (Though other generation is good, it is not considered as part of this calculation.)
		/// When no load was served, the value is zero.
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

			double	renewEnergySupplied, supFossilFuel, totalSupplied;
			{
				double	supGas, supDiesel;

				// Only diesel and natural gas count as non-renewable. Any other generation falls
				// into the renewable share.
				supDiesel = siteStats.DieselEnergyGenerated.Sum;
				supGas = siteStats.NaturalGasEnergyGenerated.Sum;
				supFossilFuel = supGas + supDiesel;

				totalSupplied = siteStats.TotalLoadServed;
				// The exact-zero guard avoids dividing by zero, which would give NaN or infinity.
				// A tiny nonzero load still divides. The result is not clamped, so fossil supply
				// above the load served gives a negative share.
				if (totalSupplied == 0.0)
					renewEnergySupplied = 0.0;
				else
					renewEnergySupplied = 1.0 - (supFossilFuel / totalSupplied);
			}
			// This is a fraction scaled to percent. Diesel 300, gas 100 and load 1000 give 1 -
			// 400/1000 = 0.6, reported as 60.
			Response	result = Module1.CreateAndInstallResponse(upgConfig, renewEnergySupplied * 100.0, this, installResp);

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
		public AverageEnergySuppliedByRenewables (
			AverageEnergySuppliedByRenewables	copy,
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
		public AverageEnergySuppliedByRenewables (
			AverageEnergySuppliedByRenewables	copy,  
			bool								copyUID ) 
			: base(copy, copyUID)
		{}

		/// <summary>
		/// Construct this from a prototype we automatically get from the model.
		/// </summary>
		/// <param name="forProto"></param>
		/// <param name="forMG"></param>
		public AverageEnergySuppliedByRenewables (
			MicrogridConstraint.Prototype	forProto,
			Microgrid						forMG )
			: base(forProto, forMG)
		{
			// A single point value is scored. Cumulative and per-period responses are turned off.
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
			// Limit 0 and objective 100 span the whole percent range, with higher being better.
			// The named constructor below sets the same defaults, so keep the two in step.
			this.SingleValueLimit = 0.0;
			this.SingleValueObjective = 100.0;
		}

		/// <summary>
		/// Construct this for the default case.
		/// </summary>
		/// <param name="forMG"></param>
		public AverageEnergySuppliedByRenewables (
			Microgrid		forMG,
			string			name )
			: base(forMG, name, "%")
		{
			// Same defaults as the prototype constructor: a single point value, limit 0 and
			// objective 100.
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
			this.SingleValueLimit = 0.0;
			this.SingleValueObjective = 100.0;
		}

		/// <summary>
		/// Construct this for the default case.
		/// </summary>
		/// <param name="forMG"></param>
		public AverageEnergySuppliedByRenewables (
			Microgrid	forMG )
			: this(forMG, "Average Energy Supplied by Renewables")
		{}

		#endregion	// Construction
	}
}
