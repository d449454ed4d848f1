using System;
using System.Collections.Generic;
using System.ComponentModel;
using Common;
using Common.Logging;
using Common.Serialization;
using DRANONO;
using static MDT.PRM.NaturalGasUtilizationConstraint;

namespace MDT.PRM
{
    /// <summary>
    /// Provides a constraint for the actual percent generator utilization of a resilient microgrid expression.
    /// </summary>
    [DisplayName("Natural Gas Generator Utilization")]
    public class NaturalGasUtilizationConstraint : MicrogridEfficiencyConstraint
    {
        /// <summary>
        /// The type name associated with the natural gas generator utilization constraints.
        /// </summary>
        private const string TYPE_NAME = "natural gas generator utilization metric";

        /// <summary>
        /// The logging system for NaturalGasUtilizationConstraint.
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
            // The escaped % is printed as a sign and does not multiply by 100, since Evaluate
            // already returns percent. For example, 65.4 shows as "65.4%".
            get { return "0.##\\%"; }
        }

        /// <summary>
        /// Creates a copy of this constraint for the given model.
        /// </summary>
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            return Module1.CloneNaturalGasUtilizationConstraint(this, forModel, copyUID);
        }

        /// <summary>
        /// Creates a copy of this constraint for the given microgrid.
        /// </summary>
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            return new NaturalGasUtilizationConstraint(this, forMG, copyUID);
        }

        /// <summary>
        /// Adds all log entry prototypes of this type to the supplied list.
        /// </summary>
        public override void GetEntryPrototypes(Common.Collections.List<LogEntryPrototype> into)
        {
            // The inherited prototypes are listed before this type's duplicate and improvement
            // type entries.
            base.GetEntryPrototypes(into);
            into.AddRange(LOGENTMGR.AllPrototypes);
        }

        /// <summary>
        /// Registers all log entries of this type with the supplied registry.
        /// </summary>
        public static void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
        {
            // The base entries are registered before this type's own two entries.
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries<string>(reg);
        }

        /// <summary>
        /// Checks whether this constraint is expressed more than once.
        /// </summary>
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // The error code and this type's manager are passed so that a duplicate is reported
            // with the utilization message.
            return Module1.ReportDuplicateNaturalGasUtilizationConstraints(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Warns if this constraint is set to minimize utilization.
        /// </summary>
        public override Log CheckImprovementType(Log errLog)
        {
            // Minimize is the direction flagged for utilization. The entry is a warning, so the
            // setting is kept.
            return Module1.ReportBadNaturalGasUtilizationImprovementType(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR);
        }

        /// <summary>
        /// Verifies that this constraint can be used.
        /// </summary>
        public override Log VerifyUsability(Log errLog)
        {
            // The base checks run first, and the log they return is passed to the duplicate check.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }

        /// <summary>
        /// Evaluates the average natural gas generator utilization of the realized microgrid in percent.
        /// </summary>
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            SiteUpgradeConfiguration siteConfig = Module1.AsSiteUpgradeConfiguration(upgConfig);
            Microgrid microgrid = Microgrid;
            double utilization = siteConfig.RealizedSite[microgrid].GridStatistics.AverageNaturalGasGeneratorUtilization;
            // A negative statistic is not reported. SingleValueObjective divided by 100 is used in
            // its place and is scaled back to percent below.
            if (utilization < 0)
            {
                utilization = SingleValueObjective / 100;
            }
            // Utilization is a fraction here and is reported in percent, e.g. 0.8 becomes 80.
            return Module1.CreateAndInstallResponse(upgConfig, utilization * 100, this, installResp);
        }

        /// <summary>
        /// Reads this constraint from the supplied archive node and restores its units.
        /// </summary>
        public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion, Log errLog)
        {
            Log result = base.Deserialize(typeTag, from, forAppVersion, errLog);
            // Assigned after base.Deserialize so that "%" replaces any units read from the
            // archive.
            Units = "%";
            return result;
        }

        static NaturalGasUtilizationConstraint()
        {
            // Runs once per type before first use, so both prototypes are in place before any
            // listing or registration.
            LOGENTMGR = new LogEntryManager<int>(typeof(NaturalGasUtilizationConstraint), false);
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(
                LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The natural gas utilization metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[]
                {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));
            // Registered as a warning, not an error, so minimizing utilization is allowed but
            // flagged.
            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(
                LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The natural gas utilization metric is expected to be a maximization or seek value metric.  A desire to minimize utilization is unusual.  If this is the intent, then this warning can be safely ignored.",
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
        /// Initializes a new instance of the NaturalGasUtilizationConstraint class.  All other non-initializing constructors
        /// MUST call this constructor. A constructor like this is useful for XML reading.
        /// </summary>
        public NaturalGasUtilizationConstraint(NaturalGasUtilizationConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) { }

        /// <summary>
        /// Initializes the NaturalGasUtilizationConstraint as a clone of a copy.
        /// </summary>
        /// <param name="copy">The NaturalGasUtilizationConstraint that this is a copy of.</param>
        /// <param name="copyUID">Whether or not to copy the UID of the NaturalGasUtilizationConstraint.</param>
        public NaturalGasUtilizationConstraint(NaturalGasUtilizationConstraint copy, bool copyUID)
            : base(copy, copyUID) { }

        /// <summary>
        /// Initializes a new instance of the NaturalGasUtilizationConstraint class.
        /// </summary>
        public NaturalGasUtilizationConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG)
            : base(forProto, forMG)
        {
            // Only a single value response is used, with the base limit and objective. The named
            // constructor sets the same flags.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Initializes a new instance of the NaturalGasUtilizationConstraint class.
        /// </summary>
        public NaturalGasUtilizationConstraint(Microgrid forMG, string name)
            : base(forMG, name, "%")
        {
            // These match the prototype-based constructor's flags, so change them together.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
        }

        /// <summary>
        /// Initializes a new instance of the NaturalGasUtilizationConstraint class. Create a prototype Constraint upon which to
        /// build the rest of this object.  This constructor is reached through reflect calls
        /// through PrototypeSearchKit.  All publicly visible prototyped types need this
        /// constructor.
        /// </summary>
        public NaturalGasUtilizationConstraint(Microgrid forMG)
            : this(forMG, "Natural Gas Generator Utilization") { }
    }
}
