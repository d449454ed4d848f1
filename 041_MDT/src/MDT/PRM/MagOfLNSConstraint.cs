#region USINGS
using System;
using System.ComponentModel;
using System.Linq;
using Common.Variant;
using Common.Serialization;
using Common.Logging;
using Common.Collections;
using DRANONO;
using DRANONO;
using MDT.Entities;
using DRANONO;
using Common.Entities;
using Common.Messaging;
using MDT.PRM.Logging;
using MDT.RP;
using DRANONO;
using DRANONO;
using Common.Exceptions;
using DRANONO;
using DRANONO;
using ADODB;
#endregion

namespace MDT.PRM
{
    /// <summary>
    /// A constraint that enforced requirements for the magnitude of load not served.
    /// </summary>
    [DisplayName("Magnitude of LNS")]
    public class MagOfLNSConstraint : MicrogridLoadConstraint
    {
        #region ERROR AND WARNING CODES

        /// <summary>
        /// The numeric values of these members are the log codes given to LOGENTMGR (0 and 1 by C#
        /// default). Reordering them changes the codes of existing entries.
        /// </summary>
        private enum ERRS
        {
            #region Error and Warning Codes
                        DUPLICATE_CONS  /*!< Duplicate metric error. */
            ,BAD_IMP_TYPE    /*!< Bad improvement type warning. */
            #endregion
        };

        #endregion

        #region CONSTANTS

        private const string TYPE_NAME = "magnitude of load not served metric";   /*!< A user-friendly name for the type of constraint. */

        /// <summary>
        /// A log entry manager for this class.  This will define the log code and 
        /// message format to be associated with each log entry that is defined in
        /// and originates from this class.
        /// </summary>
        private static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(MagOfLNSConstraint), false);

        /// <summary>
        /// List of phases that are allows for a load not served magnitude constraint.
        /// </summary>
        /// 
        /// \sa    MicrogridLoadConstraint::PHASE_ENUM
        /// 
        /// \date  5/9/2017
        private static List<PHASE_ENUM> PHASES = new List<PHASE_ENUM>();

        #endregion

        #region Properties

        /// <summary>
        /// Returns the fitness metric formatting for this kind of metric
        /// </summary>
        /// <remarks>
        /// This should match both the display unit format and the 
        /// priority unit format for simple import and export usage
        /// </remarks>
       /// \return System.String
        /// \date 8/10/2017
        public override string TypeName
        {
            get { return TYPE_NAME; }
        }

        /// <summary>
        /// Gets the preferred rendering in double.ToString() format for accessing the 
        /// recorded value.
        /// </summary>
        /// 
        /// \returns A string designating the preferred format when rendering the measured
        /// value.
       /// \return System.String
        /// \date 8/9/2017
        public override string PreferredFormat
        {
            get
            {
                // A thousands separator and at most two decimals are shown. Example: 1234.567
                // renders as "1,234.57".
                return "#,##0.##"; 
            }
        }


        #endregion

        #region METODS

        /// <summary>
        /// Clones this constraint.
        /// </summary>
       /// \param forModel The model
       /// \param copyUID true to copy uid
       /// \return IModelEntity
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            // Cloning into a model goes through Module1, while cloning into a microgrid uses the
            // copy constructor directly.
            IModelEntity clone = Module1.CloneMagOfLNSConstraint(this, forModel, copyUID);

            return clone;
        }

        /// <summary>
        /// Clones this constraint.
        /// </summary>
       /// \param forMG The for mg
       /// \param copyUID true to copy uid
       /// \return IMicrogridEntity
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            IMicrogridEntity clone = new MagOfLNSConstraint(this, forMG, copyUID);

            return clone;
        }

        /// <summary>
        /// Gets the entry prototypes for the given list.
        /// </summary>
       /// \param [in,out] into The into
        public override void GetEntryPrototypes(List<LogEntryPrototype> into)
        {
            // Base prototypes come first, then this class's two entries are appended.
            base.GetEntryPrototypes(into);
            into.AddRange(LOGENTMGR.AllPrototypes);
        }
        #endregion

        #region LOGGING METHODS

       /// \param reg
        public static void RegisterAllLogEntries(LogEntryRegistry<int, String> reg)
        {
            // MicrogridLoadConstraint entries are registered before this class's own.
            MicrogridLoadConstraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries(reg);
        }

        /// <summary>
        /// Tests this constraint for duplicates.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // Duplicates are judged per load tier. The DUPLICATE_CONS message names another metric
            // of this type that targets the same tier.
            return Module1.ValidateMagOfLNSLoadTier(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Checks improvement type.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public override Log CheckImprovementType(Log errLog)
        {
            // Maximization is the improvement type treated as unusual, matching the warning that
            // calls a wish to maximize load not served unusual.
            return Module1.ValidateMagOfLNSImprovement(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MAXIMIZE, LOGENTMGR);
        }

        /// <summary>
        /// Override for verifying the constraint.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public override Log VerifyUsability(Log errLog)
        {
            // Base verification runs first, and the per-tier duplicate check adds to the log the
            // base returns.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }
        #endregion

        #region OVERRIDES

        /// <summary>
        /// Evaluates the upgrade configuration to determine the fitness or degree to which
        /// the given configuration satisfies the constraint (or meets the metric).  The 
        /// evaluation results are optionally recorded in the configuration passed in.
        /// </summary>
       /// \param [in,out] upgConfig The upgrade configuration
       /// \param [in,out] installResp true to install resp
       /// \return Response
       /// \date 8/11/2017
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            // Pick apart necessary Stats objects
            var stats = upgConfig as SiteUpgradeConfiguration;

            // We'll just need a simple SiteStatistics object to compute what we want.

            SiteRealization realizedSite = stats.RealizedSite;

            // upgConfig must be a SiteUpgradeConfiguration. For any other type the "as" cast
            // leaves stats null and the access above throws.
            var statistics = realizedSite.SiteStatistics;
            var puStatistics = realizedSite.PowerUtilityStatistics;

            //Find which tier you need
            int tierOfInt;
            // Without a load tier set, the driver's minimum-priority tier is used, so the metric
            // always has a tier priority to query.
            if (ReferenceEquals(LoadTier, null)) tierOfInt = Driver.INSTANCE.MinimumPriorityLoadTier.Priority;
            else tierOfInt = LoadTier.Priority;

            double value, outTime;

            ///Outage Data
            var lnsOO = statistics.get_OutagesOnlyLoadNotServed(tierOfInt);
            // The mean outage duration, not the total, is used. It is multiplied by the number of
            // LNS entries below to estimate total outage time.
            var outageDur = puStatistics.OutageDuration.Mean;
            var count = lnsOO.Count;
            // SumOfEthereum is the total load not served across the outage-only entries for the
            // chosen tier.
            double SumOfEthereum = (lnsOO.Sum);

            // Total outage time, guarded against a divide by zero below
            outTime = count * outageDur;

            // If there are no entries, or the mean duration is zero, outTime is 0 and the value is
            // reported as 0 rather than infinity or NaN. Example: 4 entries summing 200 with a
            // mean duration of 5 give 200 / (4 * 5) = 10.
            if (outTime == 0)
            {
                value = 0;
            }
            else
            {
                // Average magnitude per hour of outage
                value = (SumOfEthereum / outTime);
            }

            // The value is wrapped in a Response, which is also recorded in upgConfig when
            // installResp is true.
            return (Module1.CreateAndInstallResponse(upgConfig, value, this, installResp));
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the default phase to be associated with any load not served magnitude 
        /// constraint created.
        /// </summary>
        /// 
        /// \sa    MicrogridLoadConstraint::PHASE_ENUM
        /// \sa    MicrogridLoadConstraint::AllowedPhases
        /// 
        /// \date  5/9/2017
        ///
        /// \returns    PHASE_ENUM
        /// 
        /// ### r The default phase value.
        public override PHASE_ENUM DefaultPhase
        {
            get { return PHASE_ENUM.OVERALL; }
        }

        /// <summary>
        /// Gets a collection of phase values that are allowed for load not served constraints.
        /// </summary>
        /// 
        /// \sa    MicrogridLoadConstraint::PHASE_ENUM
        /// \sa    MicrogridLoadConstraint::DefaultPhase
        /// 
        /// \date  5/9/2017
        ///
        /// \returns    IReadOnlyCollection&lt;PHASE_ENUM&gt;
        /// 
        /// ### r A collection of the allowed phase values.
        public override IReadOnlyCollection<PHASE_ENUM> AllowedPhases
        {
            // PHASES is filled once in the static constructor and is shared by every instance of
            // this class.
            get { return PHASES; }
        }

        #endregion

        #region SERIALIZATION

       /// \param typeTag The type tag
       /// \param [in,out] from The from
       /// \param forAppVersion The for application version
       /// \param [in,out] errLog The error log
       /// \return Log
        public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion, Log errLog)
        {
            Log ret = base.Deserialize(typeTag, from, forAppVersion, errLog);
            // Units is set after base deserialization, so "kWh/Hour of Outage" always replaces any
            // unit text restored from the archive.
            Units = "kWh/Hour of Outage";
            return ret;
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Static constructor that defines the log entry prototypes and allowed phases of this class.
        /// </summary>
        static MagOfLNSConstraint()
        {
            // Static field initializers run before this body, so LOGENTMGR and PHASES already
            // exist. The placeholders {0} to {2} match the three argument descriptions in order.
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                "{0} of {1} targets the same load tier as {2}.",
                "The magnitude of load not served for a particular load tier can only be measured by 1 metric.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));

            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The magnitude of load not served metric is expected to be a minimization or seek value metric.  A desire to maximize load not served is unusual.  If this is the intent, then this warning can be safely ignored.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The specified, unusual improvement type for this metric."
                }));

            // OVERALL is the only allowed phase for this metric. It is added once, since the
            // static constructor runs once per type.
            PHASES.Add(PHASE_ENUM.OVERALL);
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
       /// \param copy The copy
       /// \param forMG The for mg
       /// \param copyUID true to copy uid
        public MagOfLNSConstraint(MagOfLNSConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) { }

        /// <summary>
        /// Copy constructor.
        /// </summary>
       /// \param copy The copy
       /// \param copyUID true to copy uid
        public MagOfLNSConstraint(MagOfLNSConstraint copy, bool copyUID) : base(copy, copyUID) { }

        /// <summary>
        /// Constructor.
        /// </summary>
       /// \param forProto The for proto
       /// \param forMG The for mg
        public MagOfLNSConstraint(Prototype forProto, Microgrid forMG) : base(forProto, forMG)
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            // The phase starts at OVERALL, the only member of PHASES. Each evaluation yields one
            // value, and Min mode means a lower magnitude counts as better.
            Phase = PHASE_ENUM.OVERALL;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
       /// \param forMG The for mg
       /// \param name The name
        public MagOfLNSConstraint(Microgrid forMG, String name) : base(forMG, name, "kWh/Hour of Outage")
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            // These defaults match the prototype constructor; here the "kWh/Hour of Outage" unit
            // is passed to the base constructor.
            Phase = PHASE_ENUM.OVERALL;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
       /// \param forMG The for mg
        public MagOfLNSConstraint(Microgrid forMG) : this(forMG, "Magnitude of LNS") { }

        #endregion
    }
}
