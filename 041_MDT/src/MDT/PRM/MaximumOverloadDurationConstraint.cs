using System.Collections.Generic;
using System.ComponentModel;
using Common.Logging;
using Common.Serialization;
using DRANONO;

namespace MDT.PRM
{
    /// <summary>
    /// Provides a constraint for the actual average maximum overload duration of a resilient microgrid expression.
    /// </summary>
    [DisplayName("Maximum Overload Duration")]
    public class MaximumOverloadDurationConstraint : MicrogridPowerflowConstraint
    {
        /// <summary>
        /// The type name associated with the average overload duration constraints.
        /// </summary>
        public const string TYPE_NAME = "maximum overload duration";

        /// <summary>
        /// The logging system for MaximumOverloadDurationConstraint.
        /// </summary>
        public static LogEntryManager<int> LOGENTMGR;

        /// <summary>
        /// Enumerates the errors that can occur while checking this instance and any sub-entities of it.
        /// </summary>
        public enum ERRS
        {
            /// <summary>
            /// Duplicate constraint.
            /// </summary>
            DUPLICATE_CONS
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
            // Values are hours shown with up to two decimals, e.g. 3.456 displays as "3.46 Hrs".
            get { return "0.## Hrs"; }
        }

        /// <summary>
        /// Creates a copy of this constraint for the given model.
        /// </summary>
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            return Module1.CloneMaximumOverloadDurationConstraint(this, forModel, copyUID);
        }

        /// <summary>
        /// Creates a copy of this constraint for the given microgrid.
        /// </summary>
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            return new MaximumOverloadDurationConstraint(this, forMG, copyUID);
        }

        /// <summary>
        /// Adds all log entry prototypes of this type to the supplied list.
        /// </summary>
        public override void GetEntryPrototypes(Common.Collections.List<LogEntryPrototype> into)
        {
            base.GetEntryPrototypes(into);
            // The base prototypes are added first, so this type's entries follow the inherited
            // ones in the list.
            into.AddRange(LOGENTMGR.AllPrototypes);
        }

        /// <summary>
        /// Registers all log entries of this type with the supplied registry.
        /// </summary>
        public static void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
        {
            // The base registration runs first. This type's entries are then added to the same
            // registry.
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries<string>(reg);
        }

        /// <summary>
        /// Checks whether this constraint is expressed more than once.
        /// </summary>
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // The error code and this type's manager are passed on so that a duplicate is logged
            // with this type's own message.
            return Module1.ValidateMaximumOverloadDurationDuplicates(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Verifies that this constraint can be used.
        /// </summary>
        public override Log VerifyUsability(Log errLog)
        {
            // The base checks run first, and the log they return is handed to the duplicate check,
            // so both sets of entries reach the caller.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }

        /// <summary>
        /// Evaluates the maximum asset overload duration of the realized microgrid.
        /// </summary>
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            SiteUpgradeConfiguration siteConfig = Module1.AsSiteUpgradeConfiguration(upgConfig);
            Microgrid microgrid = Microgrid;
            // The statistic is used as it is, in hours, with no scaling or substitution before it
            // becomes the response.
            double overloadDuration = siteConfig.RealizedSite[microgrid].GridStatistics.MaximumAssetOverloadDuration;
            return Module1.CreateAndInstallResponse(upgConfig, overloadDuration, this, installResp);
        }

        /// <summary>
        /// Runs once, before the type is first used, so LOGENTMGR holds its prototype before any
        /// entry is listed or registered.
        /// </summary>
        static MaximumOverloadDurationConstraint()
        {
            LOGENTMGR = new LogEntryManager<int>(typeof(MaximumOverloadDurationConstraint), false);
            // The three argument descriptions line up with {0}, {1} and {2} in the message text,
            // so keep them in that order.
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(
                LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The average overload duration metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[]
                {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));
        }

        //
        // CONSTRUCTION
        // Satisfy GEN-012.  If you modify any construction patterns, make sure you
        // update all constructions in this and any derived class.
        //

        /// <summary>
        /// Initializes a new instance of the MaximumOverloadDurationConstraint class.  All other non-initializing constructors
        /// MUST call this constructor. A constructor like this is useful for XML reading.
        /// </summary>
        public MaximumOverloadDurationConstraint(MaximumOverloadDurationConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) { }

        /// <summary>
        /// Initializes the MaximumOverloadDurationConstraint as a clone of a copy.
        /// </summary>
        /// <param name="copy">The MaximumOverloadDurationConstraint that this is a copy of.</param>
        /// <param name="copyUID">Whether or not to copy the UID of the MaximumOverloadDurationConstraint.</param>
        public MaximumOverloadDurationConstraint(MaximumOverloadDurationConstraint copy, bool copyUID)
            : base(copy, copyUID) { }

        /// <summary>
        /// Initializes a new instance of the MaximumOverloadDurationConstraint class.
        /// </summary>
        public MaximumOverloadDurationConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG)
            : base(forProto, forMG)
        {
            // Only a single value response is produced, with a default limit of 2 hours and an
            // objective of 0. The named constructor sets the same values, so keep both in step.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            SingleValueLimit = 2;
            SingleValueObjective = 0;
        }

        /// <summary>
        /// Initializes a new instance of the MaximumOverloadDurationConstraint class.
        /// </summary>
        public MaximumOverloadDurationConstraint(Microgrid forMG, string name)
            : base(forMG, name, "Hrs")
        {
            // These are the same defaults as the prototype-based constructor. A change here must
            // be made there too.
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            SingleValueLimit = 2;
            SingleValueObjective = 0;
        }

        /// <summary>
        /// Initializes a new instance of the MaximumOverloadDurationConstraint class. Create a prototype Constraint upon which to
        /// build the rest of this object.  This constructor is reached through reflect calls
        /// through PrototypeSearchKit.  All publicly visible prototyped types need this
        /// constructor.
        /// </summary>
        public MaximumOverloadDurationConstraint(Microgrid forMG)
            : this(forMG, "Maximum Overload Duration") { }
    }
}
