using System;
using System.Collections.Generic;
using System.ComponentModel;
using Common;
using Common.Serialization;
using Common.Collections;
using Common.Logging;
using DRANONO;
using static MDT.PRM.NaturalGasFuelConstraint;

namespace MDT.PRM
{
    /// <summary>
    /// Provides a constraint for the actual natural gas used per hour of outage of a resilient microgrid expression.
    /// </summary>
    [DisplayName("Natural Gas Used")]
    public class NaturalGasFuelConstraint : MicrogridFuelConstraint
    {
        /// <summary>
        /// The type name associated with the natural gas used constraints.
        /// </summary>
        private const string TYPE_NAME = "natural gas used metric";

        /// <summary>
        /// The logging system for NaturalGasFuelConstraint.
        /// </summary>
        private static LogEntryManager<int> LOGENTMGR;

        /// <summary>
        /// Enumerates the errors that can occur while checking this instance and any sub-entities of it.
        /// </summary>
        private enum ERRS
        {
            /// <summary>
            /// Duplicate constraint.
            /// </summary>
            DUPLICATE_CONS,

            /// <summary>
            /// Bad improvement type.
            /// </summary>
            BAD_IMP_TYPE
        }

        /// <summary>
        /// Gets the type name of this constraint.
        /// </summary>
        public override string TypeName
        {
            get { return TYPE_NAME; }
        }

        /// <summary>
        /// Gets the preferred display format of values of this constraint.
        /// </summary>
        public override string PreferredFormat
        {
            // Rates are plain numbers with thousands separators and up to two decimals, e.g.
            // 12345.678 shows as "12,345.68".
            get { return "#,##0.##"; }
        }

        /// <summary>
        /// Creates a copy of this constraint for the given model.
        /// </summary>
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            return Module1.CloneNaturalGasFuelConstraint(this, forModel, copyUID);
        }

        /// <summary>
        /// Creates a copy of this constraint for the given microgrid.
        /// </summary>
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            return new NaturalGasFuelConstraint(this, forMG, copyUID);
        }

        /// <summary>
        /// Adds all log entry prototypes of this type to the supplied list.
        /// </summary>
        public override void GetEntryPrototypes(Common.Collections.List<LogEntryPrototype> into)
        {
            // The base prototypes come first, then this type's duplicate and improvement type
            // entries.
            base.GetEntryPrototypes(into);
            into.AddRange(LOGENTMGR.AllPrototypes);
        }

        /// <summary>
        /// Registers all log entries of this type with the supplied registry.
        /// </summary>
        public static void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
        {
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries<string>(reg);
        }

        /// <summary>
        /// Checks whether this constraint is expressed more than once.
        /// </summary>
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // The error code and this type's manager are passed so that a duplicate is reported
            // with the fuel message.
            return Module1.ReportDuplicateNaturalGasFuelConstraints(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Warns if this constraint is set to maximize natural gas consumption.
        /// </summary>
        public override Log CheckImprovementType(Log errLog)
        {
            // Maximize is the unusual direction for gas consumption. The check is registered as a
            // warning, so it flags the setting without rejecting it.
            return Module1.ReportBadNaturalGasFuelImprovementType(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MAXIMIZE, LOGENTMGR);
        }

        /// <summary>
        /// Verifies that this constraint can be used.
        /// </summary>
        public override Log VerifyUsability(Log errLog)
        {
            // The base checks run first, and their log is passed on to the duplicate check.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }

        /// <summary>
        /// Evaluates the natural gas used by the realized microgrid per hour of utility outage.
        /// </summary>
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            SiteUpgradeConfiguration siteConfig = Module1.AsSiteUpgradeConfiguration(upgConfig);
            Microgrid microgrid = Microgrid;
            SiteRealization site = siteConfig.RealizedSite;
            // Outage hours are site-wide, from the utility statistics. Gas use comes from this
            // microgrid's own statistics.
            PowerUtilityStatistics utilityStats = site.PowerUtilityStatistics;
            GridStatistics gridStats = site[microgrid].GridStatistics;
            // Both terms are sums rather than averages, so the rate is total gas over total outage
            // time.
            double outageHours = utilityStats.OutageDuration.Sum;
            double fuelRate;
            // With no outage the rate is set to 0. Dividing by zero in double arithmetic would
            // yield NaN or infinity as the response.
            if (outageHours == 0)
            {
                fuelRate = 0;
            }
            else
            {
                // For example, 1,200 MBTU used over 48 outage hours gives 25 MBTU per hour of
                // outage.
                fuelRate = gridStats.NaturalGasUse.Sum / outageHours;
            }
            // The rate is reported unscaled, in the constraint's units.
            return Module1.CreateAndInstallResponse(upgConfig, fuelRate, this, installResp);
        }

        /// <summary>
        /// Reads this constraint from the supplied archive node and restores its units.
        /// </summary>
        public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion, Log errLog)
        {
            Log result = base.Deserialize(typeTag, from, forAppVersion, errLog);
            // Units are assigned after the base read so that this unit string replaces whatever
            // the archive carried.
            Units = "MBTU/Hour of Outage";
            return result;
        }

        static NaturalGasFuelConstraint()
        {
            // Runs once before the type is first used, so both prototypes exist before they are
            // listed or registered.
            LOGENTMGR = new LogEntryManager<int>(typeof(NaturalGasFuelConstraint), false);
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(
                LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The natural gas fuel metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[]
                {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));
            // A warning rather than an error, so a maximizing setting is still accepted.
            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(
                LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The natural gas fuel consumption metric is expected to be a minimization or seek value metric.  A desire to maximize natural gas consumption is unusual.  If this is the intent, then this warning can be safely ignored.",
                new string[]
                {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The specified, unusual improvement type for this metric."
                }));
        }

        //
        // CONSTRUCTION
        // Satisfy GEN-012.  If you modify any construction patterns, make sure you
        // update all constructions in this and any derived class.
        //

        /// <summary>
        /// Initializes a new instance of the NaturalGasFuelConstraint class.  All other non-initializing constructors
        /// MUST call this constructor. A constructor like this is useful for XML reading.
        /// </summary>
        public NaturalGasFuelConstraint(NaturalGasFuelConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) { }

        /// <summary>
        /// Initializes the NaturalGasFuelConstraint as a clone of a copy.
        /// </summary>
        /// <param name="copy">The NaturalGasFuelConstraint that this is a copy of.</param>
        /// <param name="copyUID">Whether or not to copy the UID of the NaturalGasFuelConstraint.</param>
        public NaturalGasFuelConstraint(NaturalGasFuelConstraint copy, bool copyUID)
            : base(copy, copyUID) { }

        /// <summary>
        /// Initializes a new instance of the NaturalGasFuelConstraint class.
        /// </summary>
        public NaturalGasFuelConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG)
            : base(forProto, forMG)
        {
            // Only a single value response is used. The limit and objective are left as the base
            // sets them. The named constructor sets the same flags.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Initializes a new instance of the NaturalGasFuelConstraint class.
        /// </summary>
        public NaturalGasFuelConstraint(Microgrid forMG, string name)
            : base(forMG, name, "MBTU/Hour of Outage")
        {
            // These flags match the prototype-based constructor, so keep the two in step.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Initializes a new instance of the NaturalGasFuelConstraint class. Create a prototype Constraint upon which to
        /// build the rest of this object.  This constructor is reached through reflect calls
        /// through PrototypeSearchKit.  All publicly visible prototyped types need this
        /// constructor.
        /// </summary>
        public NaturalGasFuelConstraint(Microgrid forMG)
            : this(forMG, "Natural Gas Used") { }
    }
}
