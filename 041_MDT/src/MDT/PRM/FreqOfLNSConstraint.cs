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
    /// A constraint that enforced requirements for the frequency of load not served.
    /// </summary>
    [DisplayName("Frequency of LNS")]
    public class FreqOfLNSConstraint : MicrogridLoadConstraint
    {
        #region ERROR AND WARNING CODES

        /// <summary>
        /// The numeric values of these members are the log codes given to LOGENTMGR (0 and 1 by C#
        /// default). Reordering them changes the codes of existing entries.
        /// </summary>
        private enum ERRS
        {
            #region Error and Warning Codes
            DUPLICATE_CONS
            ,BAD_IMP_TYPE
            #endregion
        };

        #endregion
        #region CONSTANTS

        private const string TYPE_NAME = "frequency of load not served metric";   /*!< A user-friendly name for the type of constraint. */
        
        /// <summary>
        /// A log entry manager for this class.  This will define the log code and 
        /// message format to be associated with each log entry that is defined in
        /// and originates from this class.
        /// </summary>
        private static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(FreqOfLNSConstraint), false);

        /// <summary>
        /// List of phases that are allowed for a load not served frequency constraint.
        /// </summary>
        /// 
        /// \sa    MicrogridLoadConstraint::PHASE_ENUM
        /// 
        /// \date  5/9/2017
        private static List<PHASE_ENUM> PHASES = new List<PHASE_ENUM>();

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
            return Module1.ValidateFreqOfLNSLoadTier(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Checks improvement type.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public override Log CheckImprovementType(Log errLog)
        {
            // Maximization is the improvement type treated as unusual, matching the warning that
            // calls a wish to maximize load-not-served frequency unusual.
            return Module1.ValidateFreqOfLNSImprovement(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MAXIMIZE, LOGENTMGR);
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
        /// Evaluates the percentage of utility outages in which this metric's load tier lost
        /// load on its microgrid (in the phase chosen), from the realized site's statistics.
        /// </summary>
       /// \param [in,out] upgConfig The upgrade configuration
       /// \param [in] installResp true to install resp
       /// \return Response
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            SiteRealization realizedSite = Module1.AsSiteUpgradeConfiguration(upgConfig).RealizedSite;
            var gridStats = realizedSite[Microgrid].GridStatistics;

            // Without a load tier set, the driver's minimum-priority tier is used.
            int tierOfInt = ReferenceEquals(LoadTier, null) ? Driver.INSTANCE.MinimumPriorityLoadTier.Priority : LoadTier.Priority;

            // The load not served holds a sample for each outage that lost load.
            double outages = realizedSite.PowerUtilityStatistics.OutageDuration.Count, withLNS = 0;
            if (tierOfInt <= gridStats.MaxLoadTier)
                withLNS = (Phase == PHASE_ENUM.POST_STARTUP ? gridStats.get_PostStartupLoadNotServed(tierOfInt) : gridStats.get_TotalLoadNotServed(tierOfInt)).Count;

            return Module1.CreateAndInstallResponse(upgConfig, outages == 0 ? 0 : withLNS / outages * 100, this, installResp);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the default phase to be associated with any load not served frequency 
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
            // New metrics default to the average phase, which is one of the two entries in PHASES.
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
        /// Gets the preferred rendering in double.ToString() format for accessing the recorded value.
        /// </summary>
        ///
        /// <returns>A string designating the preferred format when rendering the measured value.</returns>
        public override string PreferredFormat
        {
            // A thousands separator and at most two decimals are shown. Example: 1234.567 renders
            // as "1,234.57".
            get { return "#,##0.##"; }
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
            IModelEntity clone = Module1.CloneFreqOfLNSConstraint(this, forModel, copyUID);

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
            IMicrogridEntity clone = new FreqOfLNSConstraint(this, forMG, copyUID);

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

        /// <summary>
        /// Deserialize from the archive node that was created by a call to Serialize.
        /// </summary>
        /// 
        /// \date  7/13/2017
        ///
        /// \param          typeTag         Information describing the type.
        /// \param [in,out] from            Object to be deserialized.
        /// \param          forAppVersion   The for application version.
        /// \param [in,out] errLog          Information describing the error.
        /// 
        /// \returns Log error logger for this function.
        public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion, Log errLog)
        {
            Log ret = base.Deserialize(typeTag, from, forAppVersion, errLog);
            // Units is set after base deserialization, so this fixed label always wins over any
            // unit text restored from the archive.
            Units = "% utility outages with LNS";
            return ret;
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Static constructor that defines the log entry prototypes and allowed phases of this class.
        /// </summary>
        static FreqOfLNSConstraint()
        {
            // Static field initializers run before this body, so LOGENTMGR and PHASES already
            // exist. The placeholders {0} to {2} match the three argument descriptions in order.
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                "{0} of {1} targets the same load tier as {2}.",
                "The frequency of load not served for a particular load tier can only be measured by 1 metric.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));

            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The frequency of load not served metric is expected to be a minimization or seek value metric.  A desire to maximize frequency of load not served is unusual.  If this is the intent, then this warning can be safely ignored.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The specified, unusual improvement type for this metric."
                }));

            // The static constructor runs once per type, so each allowed phase is added only once.
            // Only OVERALL and POST_STARTUP are allowed.
            PHASES.Add(PHASE_ENUM.OVERALL);
            PHASES.Add(PHASE_ENUM.POST_STARTUP);
        }
        
        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="copy"></param>
        /// <param name="forMG"></param>
        /// <param name="copyUID"></param>
       public FreqOfLNSConstraint(FreqOfLNSConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="copy"></param>
        /// <param name="copyUID"></param>
        public FreqOfLNSConstraint(FreqOfLNSConstraint copy, bool copyUID) : base(copy, copyUID) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="forProto"></param>
        /// <param name="forMG"></param>
        public FreqOfLNSConstraint(Prototype forProto, Microgrid forMG) : base(forProto, forMG)
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            Phase = PHASE_ENUM.OVERALL;
            // This base constructor takes no unit, so the label is set here to match the one the
            // name constructor passes on.
            Units = "% utility outages with LNS";
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="forMG"></param>
        /// <param name="name"></param>
        public FreqOfLNSConstraint(Microgrid forMG, String name) : base(forMG, name, "% utility outages with LNS")
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            // The unit arrives through the base constructor. The starting phase is the same
            // OVERALL that DefaultPhase returns.
            Phase = PHASE_ENUM.OVERALL;
            
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="forMG"></param>
        public FreqOfLNSConstraint(Microgrid forMG) : this(forMG, "Frequency of LNS") { }

        #endregion
    }
}
