using System;
using System.Collections.Generic;
using System.ComponentModel;
using Common;
using Common.Collections;
using Common.Identified;
using Common.Logging;
using Common.Util;
using DRANONO;
using Common.Units.Managed;
using Common.Units.Managed;
using RENDAVAN;
using Common.Entities;
using Common.Units.Managed;
using Common.Units.Managed;
using DRANONO;
using MDT;
using PRM;

namespace MDT.PRM
{
	/// <summary>
	/// Outage durations are shown in hours (see PreferredFormat), so a lower value is better, and
	/// CheckImprovementType expects MINIMIZE.
	/// </summary>
	[Common.Util.TypeName( "maximum mission outage duration" ), DisplayName( "Maximum Mission Outage Duration" )]
	public class MaximumMissionOutageDurationConstraint : SiteMissionConstraint
	{
		#region Logging Logic

		#region Local Vocabulary
		/// <summary>
		/// Members are cast to int and used as log entry keys in LOGENTMGR. Reordering them changes
		/// the keys the prototypes are registered under.
		/// </summary>
		private enum ERRS
		{
			DUPLICATE_CONS,
			BAD_IMP_TYPE
		}
		#endregion

		#region Member Variables
		/// <summary>
		/// One manager per metric class, shared by all instances and filled once by the static
		/// constructor, so the registration methods work before any instance exists.
		/// </summary>
		private static Common.Logging.LogEntryManager<int> LOGENTMGR;
		#endregion

		#region Properties
		public override string TypeName
		{
			get
			{
				return Common.Util.UtilFuncs.GetTypeName<MaximumMissionOutageDurationConstraint>( this, "Name" );
			}
		}

		public override string PreferredFormat
		{
			get
			{
				// At most two decimals with a literal suffix. For example, 12.5 shows as "12.5
				// Hrs" and 3 as "3 Hrs".
				return "0.## Hrs";
			}
		}
		#endregion

		#region Public Methods

		public override DRANONO.ISOSEntity Clone( DRANONO.SystemOfSystems forSOS, bool copyUID )
		{
			return MetricHelpers.CloneForSOS( this, forSOS, copyUID );
		}

		public override ISiteEntity Clone( Site forSite, bool copyUID )
		{
			return new MaximumMissionOutageDurationConstraint( this, forSite, copyUID );
		}

		public override void GetEntryPrototypes( Common.Collections.List<Common.Logging.LogEntryPrototype> into )
		{
			base.GetEntryPrototypes( into );
			// Base prototypes go first, then this class's DUPLICATE_CONS and BAD_IMP_TYPE entries.
			into.AddRange( LOGENTMGR.AllPrototypes );
			// Keeps this instance reachable until the prototypes have been copied.
			System.GC.KeepAlive( this );
		}
		
		public static void RegisterAllLogEntries( LogEntryRegistry<int, string> reg )
		{
			Constraint.RegisterAllLogEntries( reg );
			// Base entries are registered before this class's own.
			LOGENTMGR.RegisterAllEntries( reg );
		}

		/// <summary>
		/// Checks for other metrics that target the same load tier as
		/// this constraint.  Any problems found are logged to the 
		/// given error log. 
		/// </summary>
		/// <param name="errLog">The error log to log all encountered errors to.</param>
		/// <returns>The given error log.</returns>
		public virtual Log CheckForDuplicates( Log errLog )
		{
			return MetricHelpers.CheckForDuplicates( errLog, this, ( int )ERRS.DUPLICATE_CONS, LOGENTMGR );
		}

		public override Log CheckImprovementType( Log errLog )
		{
			// MINIMIZE is passed as the expected direction for an outage duration. The opposite
			// direction is reported through the BAD_IMP_TYPE warning.
			return this.CheckImprovementType( errLog, ( int )ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR );
		}

		/// <summary>
		/// Verifies the validity of the constraint for calculation usage.
		/// Any problems found are logged to the given error log. 
		/// </summary>
		/// <param name="errLog">The error log to log all encountered errors to.</param>
		/// <returns>The given error log.</returns>
		public override Log VerifyUsability( Log errLog )
		{
			// Base checks run first and write to the same log. The duplicate check then adds to
			// that log, which is returned.
			return CheckForDuplicates( base.VerifyUsability( errLog ) );
		}
		#endregion
		#endregion

		public override DRANONO.Response Evaluate( DRANONO.SOSUpgradeConfiguration upgConfig, bool installResp )
		{
			var realSite = Module1.AsSiteUpgradeConfiguration( upgConfig ).RealizedSite;
			MissionStatistics ms = realSite.get_MissionStatistics( Mission );

			// Starting from zero lets any non-negative duration replace it. If DropData is
			// empty, the response is zero hours.
			double mooMax = 0.0;
			// Only the Max of each entry's statistics counts, and the double in First is not read.
			// For example, maxima of 2.5, 7 and 4 give 7.
			foreach ( Pair<double, MinMaxMeanStat> moo in ms.DropData )
			{
				mooMax = Math.Max( moo.Second.Max, mooMax );
			}
			System.GC.KeepAlive( this );

			DRANONO.Response resp = new DRANONO.Response( mooMax );
			// The response is stored on the configuration for this constraint only when
			// installResp is true. Otherwise it is just returned.
			if ( installResp )
			{
				upgConfig.set_Response( this, resp );
			}

			return resp;
		}

		public override bool Equals( IEntity other, GUIDMapManager idMap )
		{
			if ( object.ReferenceEquals( other, this ) )
			{
				return true;
			}

			if ( !base.Equals( other, idMap ) )
			{
				return false;
			}

			// The base comparison covers all shared state. This class adds no fields, so only the
			// type remains to check.
			bool returnValue = (other as MaximumMissionOutageDurationConstraint) != null;
			System.GC.KeepAlive( this );
			return returnValue;
		}

		public override bool Equals(object other)
		{
			if ( object.ReferenceEquals( other, this ))
			{
				return true;
			}

			// A null or a different type fails the cast and gives false before == is applied.
			MaximumMissionOutageDurationConstraint comp = other as MaximumMissionOutageDurationConstraint;
			return object.ReferenceEquals( comp, null ) == false && (this == comp);
		}

		public override bool NonGUIDEquals( IUniquelyIdentified other )
		{
			if ( object.ReferenceEquals( other, this ) )
			{
				return true;
			}

			if ( !(base.NonGUIDEquals( other ) ) )
			{
				return false;
			}

			bool returnValue = (other as MaximumMissionOutageDurationConstraint) != null;
			System.GC.KeepAlive( this );
			return returnValue;
		}

		#region Constructors
		static MaximumMissionOutageDurationConstraint()
		{
			// Runs before any static member is used, so LOGENTMGR is set when
			// RegisterAllLogEntries or GetEntryPrototypes reads it.
			LOGENTMGR = new Common.Logging.LogEntryManager<int>( typeof( MaximumMissionOutageDurationConstraint ), false );

			string[] dupArgs = new string[]
			{
				"The type and name of this metric.",
				"The type and name of the owner of this metric.",
				"The type and name of the duplicate of this metric."
			};
			// The {0}, {1} and {2} placeholders match dupArgs in order. DUPLICATE_CONS is logged
			// as an error, while BAD_IMP_TYPE below is only a warning.
			LOGENTMGR.set_Prototype( ( int )ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype( LogCategories.Error,
				"{0} of {1} targets the same load tier as {2}.",
				"The energy availability for a particular load tier can only be measured by 1 metric.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
				dupArgs ) );

			string[] impArgs = new string[]
			{
				"The type and name of this metric.",
				"The type and name of the owner of this metric.",
				"The specified, unusual improvement type for this metric."
			};
			LOGENTMGR.set_Prototype( ( int )ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype( LogCategories.Warning,
				"{0} of {1} has the unusual improvement type of {2}.",
				"The energy availability metric is expected to be a maximization or seek value metric.  A desire to minimize energy availability is unusual.  If this is the intent, then this warning can be safely ignored.",
				impArgs ) );
		}

		/// <summary>
		/// Copies any class of MaximumMissionOutageDurationConstraint
		/// </summary>
		/// <param name="copyUID">A boolean indicating if the Global ID of this object should be copied to the new copy</param>
		public MaximumMissionOutageDurationConstraint( MaximumMissionOutageDurationConstraint copy, Site forSite, bool copyUID )
			: base( copy, forSite, copyUID )
		{
		}

		/// <summary>
		/// Copies any class of MaximumMissionOutageDurationConstraint
		/// </summary>
		/// <param name="copyUID">A boolean indicating if the Global ID of this object should be copied to the new copy</param>
		public MaximumMissionOutageDurationConstraint( MaximumMissionOutageDurationConstraint copy, bool copyUID )
			: base( copy, copyUID )
		{
		}

		/// <summary>
		/// Construct from a proto type
		/// </summary>
		public MaximumMissionOutageDurationConstraint( SiteConstraint.Prototype forProto, Site forSite )
			: base( forProto, forSite )
		{
			// Set after the base constructor, so these override anything the prototype set: one
			// binned value per evaluation, with no cumulative or period responses.
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
		}

		/// <summary>
		/// Base constructor
		/// </summary>
		/// <param name="forSite">Site this constraint is associated with.</param>
		/// <param name="name">Name of the constraint.</param>
		public MaximumMissionOutageDurationConstraint( Site forSite, string name )
			: base( forSite, name, "%" )
		{
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
		}

		/// <summary>
		/// The default constructor that uses the name "Maximum Mission Outage Duration"
		/// </summary>
		public MaximumMissionOutageDurationConstraint( Site forSite )
			: this( forSite, "Maximum Mission Outage Duration" )
		{
		}
		#endregion
	}
}
