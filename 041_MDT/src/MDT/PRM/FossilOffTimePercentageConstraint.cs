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
    /// A constraint that enforced requirements for the amount of fossil-off time.
    /// </summary>
    [DisplayName("Fossil-Off Time Percentage")]
    public class FossilOffTimePercentageConstraint : MicrogridOperationsConstraint
    {
        #region ERROR AND WARNING CODES

        /// <summary>
        /// The numeric values of these members are the log codes given to LOGENTMGR. By C# default
        /// DUPLICATE_CONS is 0 and BAD_IMP_TYPE is 1, so reordering or inserting members changes
        /// the codes of existing entries.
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

        private const string TYPE_NAME = "fossil-off time percentage metric";   /*!< A user-friendly name for the type of constraint. */

        /// <summary>
        /// A log entry manager for this class.  This will define the log code and 
        /// message format to be associated with each log entry that is defined in
        /// and originates from this class.
        /// </summary>
        private static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(FossilOffTimePercentageConstraint), false);

        #endregion

        #region LOGGING METHODS

       /// \param reg
        public static void RegisterAllLogEntries(LogEntryRegistry<int, String> reg)
        {
            // The parent's entries are registered before this class's own, so one call puts both
            // sets in the registry.
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries(reg);
        }

        /// <summary>
        /// Tests this constraint for duplicates.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // The validator receives this metric, the DUPLICATE_CONS code and this class's
            // manager, so a reported duplicate uses the message defined in the static constructor.
            return Module1.ValidateFossilOffTimeDuplicates(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Checks improvement type.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public override Log CheckImprovementType(Log errLog)
        {
            // Minimization is the improvement type treated as unusual here. This matches the
            // BAD_IMP_TYPE message, which calls a wish to minimize fossil-off time unusual.
            return Module1.ValidateFossilOffTimeImprovement(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR);
        }

        /// <summary>
        /// Override for verifying the constraint.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public override Log VerifyUsability(Log errLog)
        {
            // Base verification runs first and its log is handed on, so the duplicate check adds
            // to whatever the base already reported.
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
       /// \param [in] installResp true to install resp
       /// \return Respnse
       /// \date 12/1/2016
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            //Pick apart necessary Stats Objects
            SiteUpgradeConfiguration conf = upgConfig as SiteUpgradeConfiguration;
            Microgrid myGrid = Microgrid; double value;

            // upgConfig must be a SiteUpgradeConfiguration. For any other type the "as" cast
            // leaves conf null and this access throws.
            SiteRealization realizedSite = conf.RealizedSite;

            var allOutages = realizedSite.PowerUtilityStatistics.OutageDuration;
            // Durations of all recorded outages are summed here; the total is the denominator
            // below.
            double outageTime = allOutages.Sum;

            // Statistics are taken for this constraint's own microgrid, not for the whole site.
            var mRealization = realizedSite[myGrid];
            var mGridStats = mRealization.GridStatistics;

            // Divide by 0 Produces infinity - avoid for sanity sake
            if (outageTime == 0)
            {
                // With no outage time there is nothing to measure against, so 0 is reported
                // instead of infinity or NaN.
                value = 0;
            }
            else
            {
                // The mean fossil-off time is taken as a share of the total outage time and scaled
                // to a percentage. Example: a mean of 12 against a total of 40 gives 12 / 40 * 100
                // = 30.
                value = (mGridStats.FossilOffTime.Mean) / (outageTime) * 100;
            }

            // The value is wrapped in a Response, which is also recorded in upgConfig when
            // installResp is true.
            return (Module1.CreateAndInstallResponse(upgConfig, value, this, installResp));
        }
        #endregion

        #region Properties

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
            // The percent sign is escaped so it prints literally. An unescaped % would make .NET
            // multiply the already scaled value by 100. Example: 61.375 renders as "61.38%".
            get
            {
                /// Ex. 61.38%
                return @"0.##\%";
            }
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
            IModelEntity clone = Module1.CloneFossilOffTimePercentageConstraint(this, forModel, copyUID);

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
            IMicrogridEntity clone = new FossilOffTimePercentageConstraint(this, forMG, copyUID);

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

        #region Constructors

        /// <summary>
        /// Static constructor that defines the log entry prototypes of this class.
        /// </summary>
        static FossilOffTimePercentageConstraint()
        {
            // Static field initializers run before this body, so LOGENTMGR already exists here.
            // Placeholders {0}, {1} and {2} line up in order with the three argument descriptions.
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The fossil-off time percentage metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));

            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The fossil-off time percentage metric is expected to be a maximization or seek value metric.  A desire to minimize fossil-off time is unusual.  If this is the intent, then this warning can be safely ignored.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The specified, unusual improvement type for this metric."
                }));
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
       /// \param copy The copy
       /// \param forMG The for mg
       /// \param copyUID true to copy uid
        public FossilOffTimePercentageConstraint(FossilOffTimePercentageConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) { }

        /// <summary>
        /// Copy constructor.
        /// </summary>
       /// \param copy The copy
       /// \param copyUID true to copy uid
        public FossilOffTimePercentageConstraint(FossilOffTimePercentageConstraint copy, bool copyUID) : base(copy, copyUID) { }

        /// <summary>
        /// Constructor.
        /// </summary>
       /// \param forProto The for proto
       /// \param forMG The for mg
        public FossilOffTimePercentageConstraint(Prototype forProto, Microgrid forMG) : base(forProto, forMG)
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            // Each evaluation yields one value; cumulative and per-period responses are switched
            // off. Max mode means a higher fossil-off percentage counts as better.
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
       /// \param forMG The for mg
       /// \param name The name
        public FossilOffTimePercentageConstraint(Microgrid forMG, String name) : base(forMG, name, "%")
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            // These defaults match the prototype constructor; here the "%" unit is passed to the
            // base constructor.
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
       /// \param forMG The for mg
        public FossilOffTimePercentageConstraint(Microgrid forMG) : this(forMG, "Fossil-Off Time Percentage") { }

        #endregion
    }
}
