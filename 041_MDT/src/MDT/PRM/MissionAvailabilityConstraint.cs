using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Numerics;
using Common.Identified;
using Common.Units.Managed;
using DRANONO;
using Common;
using PRM;
using Common.Collections;
using RENDAVAN;
using Common.Logging;
using DRANONO;
using Common.Util;
using Common.Entities;

namespace MDT.PRM
{
	[Common.Util.TypeName( "mission availability metric" ), DisplayName( "Mission Availability" )]
	public class MissionAvailabilityConstraint : SiteMissionConstraint
	{
		#region Logging Logic

		#region Local Vocabulary
		/// <summary>
		/// Members are cast to int as log entry keys. Their order fixes the keys the prototypes
		/// below are registered under.
		/// </summary>
		private enum ERRS
		{
			DUPLICATE_CONS,
			BAD_IMP_TYPE
		}
		#endregion

		#region Member Variables
		/// <summary>
		/// Shared by all instances and filled once by the static constructor.
		/// </summary>
		private static Common.Logging.LogEntryManager<int> LOGENTMGR;
		#endregion

		#region Member Methods
		public static void RegisterAllLogEntries( LogEntryRegistry<int, string> reg )
		{
			// Base entries are registered before this class's own.
			SiteMissionConstraint.RegisterAllLogEntries( reg );
			LOGENTMGR.RegisterAllEntries( reg );
		}

		/// <summary>
		/// Copies all log entry prototypes into the given list.
		/// </summary>
		/// <param name="into">The list to add the prototypes to.</param>
		public override void GetEntryPrototypes( Common.Collections.List<Common.Logging.LogEntryPrototype> into )
		{
			base.GetEntryPrototypes( into );
			// Base prototypes go first, then this class's two entries.
			into.AddRange( LOGENTMGR.AllPrototypes );
			// Keeps this instance reachable until the prototypes have been copied.
			System.GC.KeepAlive( this );
		}
		#endregion
		#endregion

		#region Properties
		public override string TypeName
		{
			get { return Common.Util.UtilFuncs.GetTypeName<MissionAvailabilityConstraint>( this, "Name" ); }
		}

		public override string PreferredFormat
		{
			// The backslash makes % a literal character. A bare % in a .NET custom format would
			// multiply by 100 again, on top of the scaling in Evaluate.
			get { return "0.######\\%"; }
		}
		#endregion

		#region Methods

		public override DRANONO.ISOSEntity Clone( DRANONO.SystemOfSystems forSOS, bool copyUID )
		{
			return MetricHelpers.CloneForSOS( this, forSOS, copyUID );
		}

		public override ISiteEntity Clone( Site forSite, bool copyUID )
		{
			return new MissionAvailabilityConstraint( this, forSite, copyUID );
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
			// MAXIMIZE is passed as the expected direction for availability. The opposite direction
			// is reported through the BAD_IMP_TYPE warning.
			return this.CheckImprovementType( errLog, ( int )ERRS.BAD_IMP_TYPE, ImprovementType.MAXIMIZE, LOGENTMGR );
		}

		/// <summary>
		/// Verifies the validity of the constraint for calculation usage.
		/// Any problems found are logged to the given error log. 
		/// </summary>
		/// <param name="errLog">The error log to log all encountered errors to.</param>
		/// <returns>The given error log.</returns>
		public override Log VerifyUsability( Log errLog )
		{
			// Base checks run first on the same log, then the duplicate check adds to it before it
			// is returned.
			return CheckForDuplicates( base.VerifyUsability( errLog ) );
		}
		#endregion

		public override DRANONO.Response Evaluate( DRANONO.SOSUpgradeConfiguration upgConfig, bool installResp )
		{
			double mofr = Module1.AsSiteUpgradeConfiguration( upgConfig ).RealizedSite.get_MissionStatistics( Mission ).TotalAvailability;
			
			System.GC.KeepAlive( this );
			// Scales the availability to a percentage. For example, a TotalAvailability of 0.9975
			// becomes 99.75, shown as "99.75%".
			DRANONO.Response resp = new DRANONO.Response( mofr * 100.0 );
			// The response is stored on the configuration only when installResp is true. Otherwise
			// the caller just gets it back.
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

			// The base comparison covers all shared state, and this class adds no fields, so only
			// the type is checked here.
			bool returnValue = (other as MissionAvailabilityConstraint) != null;
			System.GC.KeepAlive( this );
			return returnValue;
		}

		public override bool Equals( object other )
		{
			if ( object.ReferenceEquals( other, this ) )
			{
				return true;
			}

			// A null or a different type fails the cast and yields false before == runs.
			MissionAvailabilityConstraint comp = other as MissionAvailabilityConstraint;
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

			bool returnValue = (other as MissionAvailabilityConstraint) != null;
			System.GC.KeepAlive( this );
			return returnValue;
		}

		#region Constructors

		static MissionAvailabilityConstraint()
		{
			// Runs before any static member is used, so LOGENTMGR is ready for
			// RegisterAllLogEntries and GetEntryPrototypes.
			LOGENTMGR = new Common.Logging.LogEntryManager<int>( typeof( MissionAvailabilityConstraint ), false );

			string[] dupArgs = new string[]
			{
				"The type and name of this metric.",
				"The type and name of the owner of this metric.",
				"The type and name of the duplicate of this metric."
			};
			// The placeholders {0} to {2} take dupArgs in order. This entry is an error, and
			// BAD_IMP_TYPE below is a warning.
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
		/// Copy constructor
		/// </summary>
		/// <param name="copyUID">A boolean indicating if the Global ID of this object should be copied to the new copy</param>
		public MissionAvailabilityConstraint( MissionAvailabilityConstraint copy, Site forSite, bool copyUID )
			: base( copy, forSite, copyUID )
		{
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="copyUID">A boolean indicating if the Global ID of this object should be copied to the new copy</param>
		public MissionAvailabilityConstraint( MissionAvailabilityConstraint copy, bool copyUID )
			: base( copy, copyUID )
		{
		}

		/// <summary>
		/// Construct from a proto type
		/// </summary>
		public MissionAvailabilityConstraint( SiteConstraint.Prototype forProto, Site forSite )
			: base( forProto, forSite )
		{
			// Set after the base constructor, so these override the prototype's settings: a single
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
		public MissionAvailabilityConstraint( Site forSite, string name )
			: base( forSite, name, "%" )
		{
			// Same response settings as the prototype constructor, so both ways of building a new
			// metric behave alike.
			this.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
			this.UseCumulativeResponses = false;
			this.UsePeriodResponses = false;
			this.UseSingleValueResponse = true;
		}

		/// <summary>
		/// The default constructor that uses the name "Mission Availability"
		/// </summary>
		public MissionAvailabilityConstraint( Site forSite )
			: this( forSite, "Mission Availability" )
		{
		}
		#endregion Constructors
	}
}
