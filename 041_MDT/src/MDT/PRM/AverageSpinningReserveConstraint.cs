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
	/// Constrains the average spinning reserve at a given microgrid.  This necessarily comes from the
	/// grid.  By default, this has a limit at two thirds of the specified spinning reserve and an objective at
	/// the specified spinning reserve.
	/// </summary>
	[DisplayName("Spinning Reserve - Average Percentage")]
	public class AverageSpinningReserveConstraint : MicrogridOperationsConstraint
	{
		#region Member types

		/// <summary>
		/// DUPLICATE_CONS is sequence number 0 and BAD_IMP_TYPE is 1. Inserting a value ahead of
		/// them renumbers the entries already logged under these numbers.
		/// </summary>
		enum ERRS
		{
			DUPLICATE_CONS,
			BAD_IMP_TYPE
		}

		#endregion		// Member types
		#region Constants

		/// <summary>
		/// The name of this metric.
		/// </summary>
		private const string TYPE_NAME = "average spinning reserve percentage metric";

		#endregion		// Constants
		#region Log entry manager

		private static LogEntryManager<int>	LOGENTMGR = new LogEntryManager<int>( typeof(AverageSpinningReserveConstraint), false );

		/// <summary>
		/// Sets up the log entry prototypes for this metric.
		/// </summary>
		static AverageSpinningReserveConstraint ()
		{
			// These three descriptions match placeholders {0}, {1} and {2} of the duplicate
			// message, in that order.
			string[]	dupeArgs = new string[] {
				"The type and name of this metric.",
				"The type and name of the owner of this metric.",
				"The type and name of the duplicate of this metric." };

			// A duplicate is logged as an ERROR.
			LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} of {1} duplicates {2}.",
				"The average spinning reserve metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
				dupeArgs));

			// The third description names the improvement type that was found, filling {2} of the
			// warning.
			string[]	impTypeArgs = new string[] {
				"The type and name of this metric.",
				"The type and name of the owner of this metric.",
				"The specified, unusual improvement type for this metric." };

			// This is only a WARNING, because minimizing spinning reserve is unusual but allowed.
			LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning, "{0} of {1} has the unusual improvement type of {2}.",
				"The average spinning reserve metric is expected to be a maximization or seek value metric.  A desire to minimize spinning reserve is unusual.  If this is the intent, then this warning can be safely ignored.",
				impTypeArgs));
		}

		#endregion	// Log entry manager
		#region Static methods

		/// <summary>
		/// This is called to allow all of the necessary log entry prototypes to be registered
		/// so that their English form can be displayed.
		/// </summary>
		/// <param name="reg"></param>
		public new static void RegisterAllLogEntries (LogEntryRegistry<int, string> reg)
		{
			// Constraint's registration is called directly, then both of this type's entries are
			// added.
			Constraint.RegisterAllLogEntries(reg);

			LOGENTMGR.RegisterAllEntries(reg);
		}

		#endregion	// Static methods
		#region Validatable interface implementation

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
			return Module1.LogAverageSpinningReserveConstraint(errLog, this, (int)AverageSpinningReserveConstraint.ERRS.DUPLICATE_CONS, LOGENTMGR); 
		}

		/// <summary>
		/// Check that the improvement type is the expected one, logging a warning otherwise.
		/// </summary>
		/// <param name="errLog">The log to put any findings into.</param>
		/// <returns>The log or a new one with any findings.</returns>
		public override Log CheckImprovementType ( 
			Log		errLog )
		{
			// MINIMIZE is passed as the unusual improvement type. The warning carries
			// BAD_IMP_TYPE and this type's manager.
			return Module1.CheckSpinningReserveImprovementType(errLog, this, (int)AverageSpinningReserveConstraint.ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR); 
		}

		/// <summary>
		/// Any test that deals with consistency that can only occur after this has some context can be done here.
		/// </summary>
		/// <param name="errLog">The log to put any findings into.</param>
		/// <returns>The Log that was passed in.</returns>
		public override Log VerifyUsability ( 
			Log		errLog )
		{
			// Only the base checks and the duplicate check run here. CheckImprovementType is not
			// called from this method.
			return this.CheckForDuplicates(base.VerifyUsability(errLog)); 
		}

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
			// Base prototypes are added first, then both of this type's own.
			base.GetEntryPrototypes(into);

			into.AddRange(LOGENTMGR.AllPrototypes);
		}

		#endregion	// Validatable interface implementation
		#region Properties

		/// <summary>
		/// Get the preferred display format.
		/// </summary>
		public override string PreferredFormat
		{
			// The backslash escapes the percent sign, so a value already scaled by Evaluate prints
			// unchanged with "%".
			get { return @"0.##\%"; }
		}

		/// <summary>
		/// The typename property.
		/// </summary>
		public override string TypeName
		{
			get { return TYPE_NAME; }
		}

		#endregion	// Properties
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
			return Module1.CloneAverageSpinningReserveConstraint(this, forModel, copyUID);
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
			return new AverageSpinningReserveConstraint(this, forMG, copyUID);
		}

		#endregion	// Cloneable interface implementation
		#region TMOEvaluator interface implementation

		/// <summary>
		/// Evaluates the average spinning reserve for the microgrid.
		/// Note that spinning reserve has normalized values (0 to 1), but this is represented as
		/// a percentage in the constraint itself.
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
			// Reads the realization of this constraint's own microgrid, not site-wide statistics.
			GridStatistics				gridStats = siteUpgConfig.RealizedSite[this.Microgrid].GridStatistics;

			// The mean is normalized from 0 to 1 and scaled to percent, so 0.25 becomes 25.
			double	meanSpinningRes = gridStats.SpinningReserve.Mean * 100.0;

			Response	result = Module1.CreateAndInstallResponse(upgConfig, meanSpinningRes, this, installResp);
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
		public AverageSpinningReserveConstraint (
			AverageSpinningReserveConstraint	copy,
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
		public AverageSpinningReserveConstraint (
			AverageSpinningReserveConstraint	copy,  
			bool								copyUID ) 
			: base(copy, copyUID)
		{}

		/// <summary>
		/// Construct this from a prototype we automatically get from the model.
		/// </summary>
		/// <param name="forProto"></param>
		/// <param name="forMG"></param>
		public AverageSpinningReserveConstraint (
			MicrogridConstraint.Prototype	forProto,
			Microgrid						forMG )
			: base(forProto, forMG)
		{
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
			// The microgrid's spinning reserve is copied into the limits once, here. A later
			// change to forMG.SpinningReserve does not update this constraint. A null forMG fails
			// at this line.
			double	defSpinning = forMG.SpinningReserve * 100.0;
			// The limit is two thirds of the objective. A reserve of 0.15 gives an objective of 15
			// and a limit of 10.
			this.SingleValueLimit = defSpinning * 2.0/3.0;
			this.SingleValueObjective = defSpinning;
		}

		/// <summary>
		/// Construct this from the microgrid and name, using this as the default metric when the other stuff
		/// is missing.
		/// </summary>
		/// <param name="forMG"></param>
		public AverageSpinningReserveConstraint (
			Microgrid		forMG,
			string			name )
			: base(forMG, name, "%")
		{
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;

			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
			// Same derivation as the prototype constructor: objective = reserve × 100 and limit =
			// two thirds of that. 0.15 gives 15 and 10.
			double	defSpinning = forMG.SpinningReserve * 100.0;
			this.SingleValueLimit = defSpinning * 2.0/3.0;
			this.SingleValueObjective = defSpinning;
		}

		/// <summary>
		/// Construct this for the default case.
		/// </summary>
		/// <param name="forMG"></param>
		public AverageSpinningReserveConstraint (
			Microgrid	forMG )
			: this(forMG, "Spinning Reserve - Average Percentage")
		{}

		#endregion	// Construction
	}
}
