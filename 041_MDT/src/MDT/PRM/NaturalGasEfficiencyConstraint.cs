using System;
using System.Collections.Generic;
using System.ComponentModel;
using Common;
using Common.Collections;
using Common.Logging;
using Common.Serialization;
using DRANONO;
using static MDT.PRM.NaturalGasEfficiencyConstraint;

namespace MDT.PRM
{
    /// <summary>
    /// Provides a constraint for the actual percent generator efficiency of a resilient microgrid expression.
    /// </summary>
    [DisplayName("Natural Gas Generator Efficiency")]
    public class NaturalGasEfficiencyConstraint : MicrogridEfficiencyConstraint
    {
        /// <summary>
        /// The type name associated with the natural gas generator efficency constraints.
        /// </summary>
        private const string TYPE_NAME = "natural gas generator efficiency metric";

        /// <summary>
        /// The logging system for NaturalGasEfficiencyConstraint.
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
            // The backslash makes % a literal sign. An unescaped % in a .NET format string would
            // multiply the value by 100 again. Evaluate already returns percent, so 42 shows as
            // "42%".
            get { return "0.##\\%"; }
        }

        /// <summary>
        /// Creates a copy of this constraint for the given model.
        /// </summary>
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            return Module1.CloneNaturalGasEfficiencyConstraint(this, forModel, copyUID);
        }

        /// <summary>
        /// Creates a copy of this constraint for the given microgrid.
        /// </summary>
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            return new NaturalGasEfficiencyConstraint(this, forMG, copyUID);
        }

        /// <summary>
        /// Adds all log entry prototypes of this type to the supplied list.
        /// </summary>
        public override void GetEntryPrototypes(Common.Collections.List<LogEntryPrototype> into)
        {
            // The base prototypes come first, then the duplicate and improvement type entries of
            // this type.
            base.GetEntryPrototypes(into);
            into.AddRange(LOGENTMGR.AllPrototypes);
        }

        /// <summary>
        /// Registers all log entries of this type with the supplied registry.
        /// </summary>
        public static void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
        {
            // The base entries are registered before this type's two entries.
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries<string>(reg);
        }

        /// <summary>
        /// Checks whether this constraint is expressed more than once.
        /// </summary>
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // The error code and this type's manager are passed so that a duplicate is reported
            // with the efficiency message.
            return Module1.ReportDuplicateNaturalGasEfficiencyConstraints(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Warns if this constraint is set to minimize efficiency.
        /// </summary>
        public override Log CheckImprovementType(Log errLog)
        {
            // Minimize is the direction treated as unusual for efficiency. It is registered as a
            // warning, so the setting is flagged, not rejected.
            return Module1.ReportBadNaturalGasEfficiencyImprovementType(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR);
        }

        /// <summary>
        /// Verifies that this constraint can be used.
        /// </summary>
        public override Log VerifyUsability(Log errLog)
        {
            // The base checks run first, and their log is handed on to the duplicate check.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }

        /// <summary>
        /// Evaluates the average natural gas generator efficiency of the realized microgrid in percent.
        /// </summary>
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            SiteUpgradeConfiguration siteConfig = Module1.AsSiteUpgradeConfiguration(upgConfig);
            Microgrid microgrid = Microgrid;
            double efficiency = siteConfig.RealizedSite[microgrid].GridStatistics.AverageNaturalGasGeneratorEfficiency;
            // A negative statistic is not reported as a value. SingleValueObjective divided by 100
            // takes its place, and the scaling below turns it back into a percent.
            if (efficiency < 0)
            {
                efficiency = SingleValueObjective / 100;
            }
            // The statistic is a fraction and the response is in percent, e.g. 0.375 becomes 37.5.
            return Module1.CreateAndInstallResponse(upgConfig, efficiency * 100, this, installResp);
        }

        /// <summary>
        /// Reads this constraint from the supplied archive node and restores its units.
        /// </summary>
        public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion, Log errLog)
        {
            Log result = base.Deserialize(typeTag, from, forAppVersion, errLog);
            // Units are assigned after the base read so that "%" holds whatever units the archive
            // carried.
            Units = "%";
            return result;
        }

        static NaturalGasEfficiencyConstraint()
        {
            // Runs once per type before first use. Both prototypes must be set before
            // GetEntryPrototypes or RegisterAllLogEntries reads them.
            LOGENTMGR = new LogEntryManager<int>(typeof(NaturalGasEfficiencyConstraint), false);
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(
                LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The natural gas efficiency metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[]
                {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));
            // This is logged as a warning rather than an error, so minimizing efficiency stays
            // allowed but is flagged.
            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(
                LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The natural gas efficiency metric is expected to be a maximization or seek value metric.  A desire to minimize efficiency is unusual.  If this is the intent, then this warning can be safely ignored.",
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
        /// Initializes a new instance of the NaturalGasEfficiencyConstraint class.  All other non-initializing constructors
        /// MUST call this constructor. A constructor like this is useful for XML reading.
        /// </summary>
        public NaturalGasEfficiencyConstraint(NaturalGasEfficiencyConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) { }

        /// <summary>
        /// Initializes the NaturalGasEfficiencyConstraint as a clone of a copy.
        /// </summary>
        /// <param name="copy">The NaturalGasEfficiencyConstraint that this is a copy of.</param>
        /// <param name="copyUID">Whether or not to copy the UID of the NaturalGasEfficiencyConstraint.</param>
        public NaturalGasEfficiencyConstraint(NaturalGasEfficiencyConstraint copy, bool copyUID)
            : base(copy, copyUID) { }

        /// <summary>
        /// Initializes a new instance of the NaturalGasEfficiencyConstraint class.
        /// </summary>
        public NaturalGasEfficiencyConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG)
            : base(forProto, forMG)
        {
            // Only a single value response is used. The limit and objective keep the values the
            // base gives them. The named constructor sets the same flags.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Initializes a new instance of the NaturalGasEfficiencyConstraint class.
        /// </summary>
        public NaturalGasEfficiencyConstraint(Microgrid forMG, string name)
            : base(forMG, name, "%")
        {
            // These flags match the prototype-based constructor, so change both together.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Initializes a new instance of the NaturalGasEfficiencyConstraint class. Create a prototype Constraint upon which to
        /// build the rest of this object.  This constructor is reached through reflect calls
        /// through PrototypeSearchKit.  All publicly visible prototyped types need this
        /// constructor.
        /// </summary>
        public NaturalGasEfficiencyConstraint(Microgrid forMG)
            : this(forMG, "Natural Gas Generator Efficiency") { }
    }
}
