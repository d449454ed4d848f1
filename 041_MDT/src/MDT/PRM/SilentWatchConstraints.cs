using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.Versioning;
using Common.Collections;
using Common.Exceptions;
using Common.Logging;
using Common.Utilities;
using DRANONO;

namespace MDT.PRM
{
    /// <summary>Time that the microgrid waits without any missions pending, but also without going into OffMode.
    /// This constraint is used for, you guessed it, constraining upgrades based on how much idle time there is.
    /// The more the time spent in silent watch the worse the microgrid is failing to do its job.
    /// </summary>
    [DisplayName("Silent Watch - Total Time Percentage"), SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "This is a significant class.")]
    public class SilentWatchConstraint : MicrogridOperationsConstraint
    {
        /// <summary>
        /// TypeName returns this text. It should stay the same for every instance of this class.
        /// </summary>
        private const string TYPE_NAME = "silent watch total time percentage metric";

        /// <summary>Identifies log entries specific to this type of model entity.</summary>
        private enum ERRS
        {
            /// <summary>#0: "{0} of {1} duplicates {2}."
            ///
            /// The silent watch percentage metric can only be expressed once.  Putting another metric of the exact same
            /// type could create a conflict and would result in double counting the value.
            ///
            /// {0} = The type and name of this metric.
            /// {1} = The type and name of the owner of this metric.
            /// {2} = The type and name of the duplicate of this metric.</summary>
            DUPLICATE_CONS = 0,

            /// <summary>#1: "{0} of {1} has the unusual improvement type of {2}."
            ///
            /// The silent watch percentage metric is expected to be a maximization or seek value metric.  A desire
            /// to minimize silent watch is unusual.  If this is the intent, then this warning can be safely ignored.</summary>
            BAD_IMP_TYPE
        }

        /// <summary>
        /// This manager holds the prototypes for the ERRS entries, keyed by each entry's int value.
        /// It is filled once in the static constructor below.
        /// </summary>
        private static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(SilentWatchConstraint), false);

        /// <summary>
        /// A static constructor runs before the type is first used. The prototypes are therefore in
        /// place before any instance logs an entry or RegisterAllLogEntries reads them.
        /// </summary>
        static SilentWatchConstraint()
        {
            // The keys are the ERRS values cast to int: DUPLICATE_CONS is 0, and BAD_IMP_TYPE
            // takes 1 implicitly. A new ERRS member needs its own value and its own set_Prototype
            // call here.
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The silent watch percentage metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.\r\n\r\n{0} = The type and name of this metric.\r\n{1} = The type and name of the owner of this metric.\r\n{2} = The type and name of the duplicate of this metric.",
                new string[0]));
            // The three parameter descriptions line up with the {0}, {1} and {2} slots of the
            // message text, in that order.
            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The silent watch percentage metric is expected to be a maximization or seek value metric.  A desire to minimize silent watch is unusual.  If this is the intent, then this warning can be safely ignored.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The specified, unusual improvement type for this metric." }));
        }

        /// <summary>Registers log entries for this and its ancestor model entities.</summary>
        /// <param name="reg">The log entry registry to be populated with appropriate log entry keys and their formats.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "'reg' is revalidated by UtilFuncs methods.")]
        public static new void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
        {
            // Static methods are not virtual, and 'new' hides the inherited one. A caller must
            // name this class for its entries to be registered. Ancestor entries are added first,
            // through Constraint, and then this class's own entries.
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries(reg);
        }

        // This is a subclass instance data extractor constructor.
        // This is a copy constructor that allows a Microgrid to be initialized
        // with a new subclass instance using a model from another Microgrid.
        // Subclasses that have custom instance data that must be copied need to
        // implement both copy constructors.  Copy constructors, unfortunately, are
        // not automatically supplied when a class it declared.
        // Implementing copy constructors is easy and follows the same pattern every time.
        /// <summary>Initializes a new subclass instance using a model from another Microgrid.  The new model must
        /// have been produced with some instantiations of the Clone methods below.</summary>
        /// <param name="copy">The model from which a new subclass instance is to be produced.  The new instance will
        /// be initialized with the same instance data as this model, and it will have a structure entirely parallel
        /// to this model for all directly contained ModelEntity subclass members.</param>
        /// <param name="forMG">A Microgrid to which ownership of the new subclass instance will be granted.  This
        /// Microgrid will not have the Model instantiated yet.</param>
        /// <param name="copyUID">Indicates whether this model and its entire owned tree of Model objects are being
        /// produced as part of a copy operation through the Clone() or CloneUsing() method.  When True, the UIDs of
        /// all copied TModel objects must be retained.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchConstraint(SilentWatchConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) {}

        /// <summary>Produces a new instance as a copy of a previously existing instance.</summary>
        /// <param name="copy">The constraint instance to be copied.</param>
        /// <param name="copyUID">Whether to preserve UIDs (True) which is only used when being initially loaded from a
        /// file or to assign new UIDs (False).</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New instances are automatically/implicitly registered by TMO.")]
        public SilentWatchConstraint(SilentWatchConstraint copy, bool copyUID) : base(copy, copyUID) {}

        // This is a designated constructor from prototype and a host Microgrid.
        // This is the constructor used by Microgrid when it creates new subclass
        // instances when asked.
        // Every instantiable ModelEntity subclass has to have a constructor that takes
        // these two arguments.  When Microgrid needs a new entity in order to fulfill
        // an AddEntity request, it uses any active dynamically loadable entity libraries
        // and interrogates those to find entities that are subclasses of the correct,
        // given category.  It then looks for a Prototype subclass extracted from the
        // found ModelEntity subclass that has a matching Code value.  If found,
        // it invokes that constructor with the designated arguments in order to
        // produce an instance without loading the model from a file.
        /// <summary>Creates a new instance from a prototype and its owning Microgrid.</summary>
        /// <param name="forProto">The prototype defining the operating mode.</param>
        /// <param name="forMG">The Microgrid to which this operating mode belongs.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG) : base(forProto, forMG)
        {
            // These values always have to be set; regardless of what the proper model file says.
            EvaluationMode          = ResponseFunction.EvaluationModeEnum.Internal;
            // These lines run after the base constructor, so they override whatever the base
            // assigned. Only the single value response stays enabled, and cumulative and period
            // responses are switched off.
            UseCumulativeResponses  = false;
            UsePeriodResponses      = false;
            UseSingleValueResponse  = true;
        }

        /// <summary>Creates a new instance from some (assumed) well known information.  This is the primary
        /// constructors used when TMO is building a new model from parts dynamically.
        /// This version makes the values for the Authority and LimitType correct already.</summary>
        /// <param name="forMG">The owning Microgrid.</param>
        /// <param name="name">The name that the users sees for this constraint.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchConstraint(Microgrid forMG, string name) : base(forMG, name, "%")
        {
            // These values always have to be set; regardless of what the proper model file says.
            EvaluationMode          = ResponseFunction.EvaluationModeEnum.Internal;
            // The same fixed settings as the prototype constructor. Here the base also receives
            // "%" as the units of this metric.
            UseCumulativeResponses  = false;
            UsePeriodResponses      = false;
            UseSingleValueResponse  = true;
        }

        /// <summary>Creates a new instance from some (assumed) well known information.  This is the primary
        /// constructors used when TMO is building a new model from parts dynamically using the standard
        /// display name.</summary>
        /// <param name="forMG">The owning Microgrid.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchConstraint(Microgrid forMG) : this(forMG, "Silent Watch - Total Time Percentage")
        {}

        /// <summary>Evaluation is not available for this constraint.  Non-PRIDAVIK protected request must fail for
        /// this constraint.</summary>
        /// <param name="upgConfig">The upgrade configuration to evaluate.  Unused.</param>
        /// <param name="installResp">Whether to install the response.  Unused.</param>
        /// <returns>Never returns; always throws.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "Assume 'upgConfig' is valid.")]
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            // Every call fails, whatever the arguments are, so neither argument is ever read.
            // Construction, cloning and verification still work; only evaluation is refused.
            throw new ApplicationError(
                "Silent watch constraints cannot be used in the non-PRIDAVIK version " +
                    "of the MDT.");
        }

        #region Overridden methods

        /// <summary>Checks the owning Microgrid for other metrics that duplicate this one.</summary>
        /// <param name="errLog">Accumulates errors that prevent usage if not null.</param>
        /// <returns>Informational and error messages as a logging object.</returns>
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // Other silent watch metrics of the same microgrid duplicate this one; each is
            // reported under DUPLICATE_CONS.
            return global::Module1.CheckDuplicateSilentWatchConstraints(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>Reports if an improvement type does not make sense with the constraint type.  Any causes of
        /// dissonance are logged as input warnings as they can be applied, just unexpectedly.  Not invalid.</summary>
        /// <param name="errLog">Any existing log to which any encountered errors should be entered.</param>
        /// <returns>Any add'l errors entered into the passed log, or a new log if none given and appropriate, which
        /// would be the case only if the argument log is null and if this constraint is bad; null if everything is
        /// fine.</returns>
        public override Log CheckImprovementType(Log errLog)
        {
            // This is unusual.  It probably means that the user has the constraint sidewise, but that's not a
            // problem.  It's just not normal, which needs to be reported: only MINIMIZE is reported, as an
            // input warning.
            return global::Module1.CheckSilentWatchImprovementType(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR);
        }

        /// <summary>See inherited summary.  Verifies if this constraint has all the proper inputs for use in
        /// upgrade protection computations, System Value computations, or other tests, and that it has no
        /// duplicates.</summary>
        /// <param name="errLog">Accumulates errors that prevent usage if not null.</param>
        /// <returns>Informational and error messages as a logging object.</returns>
        public override Log VerifyUsability(Log errLog)
        {
            // The base checks run first, and their log is handed on to the duplicate search.
            // Duplicate entries therefore follow the base messages, and the search runs even when
            // the base has already logged errors.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }

        /// <summary>The format string that should be used when converting a System Value relative to this
        /// constraint to a string.</summary>
        public override String PreferredFormat { get => "0.##\\%"; }

        /// <summary>The string identifying the type of model entity implemented by a particular subclass.  This
        /// string can take whatever form is necessary, but considering its use this should probably remain a
        /// fairly short string.  Any subclasses that are implementing a concrete entity class branch must reimplement
        /// this property override.  It should always return the same string for a given subclass.</summary>
        public override String TypeName => TYPE_NAME;

        /// <summary>Returns a deep copy of this instance, according to the model, but owned by the new containing tree.
        /// The Microgrid will be left uninstantiated.</summary>
        /// <param name="forModel">The new Model tree that will own the cloned instance.</param>
        /// <param name="copyUID">Specify true to keep all UIDs of copied model entities the same (as used when saving
        /// a model entity to a file).  Specify false to assign new UIDs as needed (as used when a copy is desired).</param>
        /// <returns>A detached (owned by the new TMO.Model tree), but complete, copy of this instance.  The Microgrid has
        /// not been instantiated for this new copy.</returns>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New instances are automatically/implicitly registered by TMO.")]
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            // The 'as' cast yields null when forModel is not a Microgrid, and that null is passed
            // to the copy constructor as the owner.
            var newClone = new SilentWatchConstraint(this, forModel as Microgrid, copyUID);

            // This keeps the source instance reachable until its copy has been built.
            GC.KeepAlive(this);

            return newClone;
        }

        /// <summary>Returns a new instance of the implementing subclass as a deep copy of this instance, but owned
        /// and instantiated by another Microgrid.  The new clone is also instantiated (instantiates its model too).</summary>
        /// <param name="forMG">The new Microgrid that will instantiate the cloned instance.  The Microgrid must
        /// already be currently instantiated.</param>
        /// <param name="copyUID">Specify true to keep all UIDs of copied model entities the same (as used when saving
        /// a model entity to a file).  Specify false to assign new UIDs as needed (as used when a copy is desired).</param>
        /// <returns>A attached (owned by forMG), but detached (from any physical file); but complete, copy of this
        /// instance.  The new clone is also instantiated.</returns>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New instances are automatically/implicitly registered by TMO.")]
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            // The class declares no instance fields of its own, so the base copy constructor
            // carries all the state. Both Clone overloads share this constructor.
            var newClone = new SilentWatchConstraint(this, forMG, copyUID);

            return newClone;
        }

        /// <summary>Gets LogEntryPrototypes for all log entries that can be produced by this ModelEntity
        /// subclass or any ancestors of it.</summary>
        /// <param name="into">Gets filled with LogEntryPrototypes, one for each log entry that can be produced.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "'into' existence is asserted.")]
        public override void GetEntryPrototypes(List<LogEntryPrototype> into)
        {
            // Ancestor prototypes are added before this class's, so 'into' lists them first.
            // Nothing here clears 'into', so the prototypes are appended to whatever it already
            // holds.
            base.GetEntryPrototypes(into);
            into.AddRange(LOGENTMGR.AllPrototypes);
        }

        #endregion
    }



    /// <summary>Identifies the mean duration (length of time spent in each period) in silent watch.</summary>
    [DisplayName("Silent Watch - Average Duration"), SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "This is a significant class.")]
    public class SilentWatchMeanDurationConstraint : MicrogridOperationsConstraint
    {
        /// <summary>
        /// TypeName returns this text. It should stay the same for every instance of this class.
        /// </summary>
        private const string TYPE_NAME = "silent watch average duration metric";

        /// <summary>Identifies log entries specific to this type of model entity.</summary>
        private enum ERRS
        {
            /// <summary>#0: "{0} of {1} duplicates {2}."
            ///
            /// The silent watch mean duration metric can only be expressed once.  Putting another metric
            /// of the exact same type could create a conflict and would result in double counting the value.</summary>
            DUPLICATE_CONS = 0,

            /// <summary>#1: "{0} of {1} has the unusual improvement type of {2}."
            ///
            /// The silent watch mean duration metric is expected to be a maximization or seek value metric.  A desire
            /// to minimize mean duration of silent watch is unusual.  If this is the intent, then this warning can be
            /// safely ignored.</summary>
            BAD_IMP_TYPE
        }

        /// <summary>
        /// This manager plays the same role for this class as in SilentWatchConstraint. It is
        /// separate, so its keys 0 and 1 do not collide with that class's entries.
        /// </summary>
        private static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(SilentWatchMeanDurationConstraint), false);

        /// <summary>
        /// This runs before first use of the type, so both prototypes exist before any entry is
        /// logged or registered.
        /// </summary>
        static SilentWatchMeanDurationConstraint()
        {
            // The keys are the ERRS values cast to int, with BAD_IMP_TYPE taking 1 implicitly. The
            // three descriptions fill {0}, {1} and {2} in order.
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The silent watch mean duration metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric." }));
            // Minimizing is filed as an input warning, not a building rule, because the setting
            // can still be applied.
            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The silent watch mean duration metric is expected to be a maximization or seek value metric.  A desire to minimize silent watch is unusual.  If this is the intent, then this warning can be safely ignored.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The specified, unusual improvement type for this metric." }));
        }

        /// <summary>Registers log entries for this and its ancestor model entities.</summary>
        /// <param name="reg">The log entry registry to be populated with appropriate log entry keys and their formats.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "'reg' is revalidated by UtilFuncs methods.")]
        public static new void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
        {
            // The inherited method is hidden, not overridden, so callers must name this class.
            // Constraint's entries are registered first, then this class's.
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries(reg);
        }

        // This is a subclass instance data extractor constructor.
        // This is a copy constructor that allows a Microgrid to be initialized
        // with a new subclass instance using a model from another Microgrid.
        // Subclasses that have custom instance data that must be copied need to
        // implement both copy constructors.  Copy constructors, unfortunately, are
        // not automatically supplied when a class it declared.
        // Implementing copy constructors is easy and follows the same pattern every time.
        /// <summary>Initializes a new subclass instance using a model from another Microgrid.  The new model must
        /// have been produced with some instantiations of the Clone methods below.</summary>
        /// <param name="copy">The model from which a new subclass instance is to be produced.  The new instance will
        /// be initialized with the same instance data as this model, and it will have a structure entirely parallel
        /// to this model for all directly contained ModelEntity subclass members.</param>
        /// <param name="forMG">A Microgrid to which ownership of the new subclass instance will be granted.  This
        /// Microgrid will not have the Model instantiated yet.</param>
        /// <param name="copyUID">Indicates whether this model and its entire owned tree of Model objects are being
        /// produced as part of a copy operation through the Clone() or CloneUsing() method.  When True, the UIDs of
        /// all copied TMO.Model objects must be retained.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchMeanDurationConstraint(SilentWatchMeanDurationConstraint copy, Microgrid forMG, bool copyUID)
            : base(copy, forMG, copyUID) {}

        /// <summary>Produces a new instance as a copy of a previously existing instance.</summary>
        /// <param name="copy">The constraint instance to be copied.</param>
        /// <param name="copyUID">Whether to preserve UIDs (True) which is only used when being initially loaded from a
        /// file or to assign new UIDs (False).</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New instances are automatically/implicitly registered by TMO.")]
        public SilentWatchMeanDurationConstraint(SilentWatchMeanDurationConstraint copy, bool copyUID)
            : base(copy, copyUID) {}

        // This is a designated constructor from prototype and a host Microgrid.
        // This is the constructor used by Microgrid when it creates new subclass
        // instances when asked.
        // Every instantiable ModelEntity subclass has to have a constructor that takes
        // these two arguments.  When Microgrid needs a new entity in order to fulfill
        // an AddEntity request, it uses any active dynamically loadable entity libraries
        // and interrogates those to find entities that are subclasses of the correct,
        // given category.  It then looks for a Prototype subclass extracted from the
        // found ModelEntity subclass that has a matching Code value.  If found,
        // it invokes that constructor with the designated arguments in order to
        // produce an instance without loading the model from a file.
        /// <summary>Creates a new instance from a prototype and its owning Microgrid.</summary>
        /// <param name="forProto">The prototype defining the operating mode.</param>
        /// <param name="forMG">The Microgrid to which this operating mode belongs.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchMeanDurationConstraint(MicrogridConstraint.Prototype forProto, Microgrid forMG) : base(forProto, forMG)
        {
            // These values always have to be set; regardless of what the proper model file says.
            EvaluationMode          = ResponseFunction.EvaluationModeEnum.Internal;
            // These lines run after the base constructor and override its values. Only the single
            // value response stays enabled.
            UseCumulativeResponses  = false;
            UsePeriodResponses      = false;
            UseSingleValueResponse  = true;
        }

        /// <summary>Creates a new instance from some (assumed) well known information.  This is the primary
        /// constructors used when TMO is building a new model from parts dynamically.
        /// This version makes the values for the Authority and LimitType correct already.</summary>
        /// <param name="forMG">The owning Microgrid.</param>
        /// <param name="name">The name that the users sees for this constraint.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchMeanDurationConstraint(Microgrid forMG, string name) : base(forMG, name, "hrs")
        {
            // These values always have to be set; regardless of what the proper model file says.
            EvaluationMode          = ResponseFunction.EvaluationModeEnum.Internal;
            // The same fixed settings as the prototype constructor. Here the base receives "hrs"
            // as the units, and PreferredFormat appends them to the formatted number.
            UseCumulativeResponses  = false;
            UsePeriodResponses      = false;
            UseSingleValueResponse  = true;
        }

        /// <summary>Creates a new instance from some (assumed) well known information.  This is the primary
        /// constructors used when TMO is building a new model from parts dynamically using the standard
        /// display name.</summary>
        /// <param name="forMG">The owning Microgrid.</param>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New is responsible for registering new Model objects with their containing entities.")]
        public SilentWatchMeanDurationConstraint(Microgrid forMG) : this(forMG, "Silent Watch - Mean Duration")
        {}

        /// <summary>Evaluation is not available for this constraint.  Non-PRIDAVIK protected request must fail for
        /// this constraint.</summary>
        /// <param name="upgConfig">The upgrade configuration to evaluate.  Unused.</param>
        /// <param name="installResp">Whether to install the response.  Unused.</param>
        /// <returns>Never returns; always throws.</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "Assume 'upgConfig' is valid.")]
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            // Every call fails, whatever the arguments are. Construction, cloning and verification
            // still work; only evaluation is refused.
            throw new ApplicationError(
                "Silent watch constraints cannot be used in the non-PRIDAVIK version of " +
                    "the MDT.");
        }

        #region Overridden methods

        /// <summary>The string identifying the type of model entity implemented by a particular subclass.  This
        /// string can take whatever form is necessary, but considering its use this should probably remain a
        /// fairly short string.  Any subclasses that are implementing a concrete entity class branch must reimplement
        /// this property override.  It should always return the same string for a given subclass.</summary>
        public override String TypeName => TYPE_NAME;

        /// <summary>Checks the owning Microgrid for other metrics that duplicate this one.</summary>
        /// <param name="errLog">Accumulates errors that prevent usage if not null.</param>
        /// <returns>Informational and error messages as a logging object.</returns>
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // Other metrics of this exact type in the same microgrid duplicate this one; each is
            // reported under DUPLICATE_CONS.
            return MetricHelpers.CheckForDuplicates(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>Reports if an improvement type does not make sense with the constraint type.  Any causes of
        /// dissonance are logged as input warnings as they can be applied, just unexpectedly.  Not invalid.</summary>
        /// <param name="errLog">Any existing log to which any encountered errors should be entered.</param>
        /// <returns>Any add'l errors entered into the passed log, or a new log if none given and appropriate, which
        /// would be the case only if the argument log is null and if this constraint is bad; null if everything is
        /// fine.</returns>
        public override Log CheckImprovementType(Log errLog)
        {
            // This is unusual.  It probably means that the user has the constraint sidewise, but that's not a
            // problem.  It's just not normal, which needs to be reported: only MINIMIZE is reported, as an
            // input warning.
            return MetricHelpers.CheckImprovementType(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR);
        }

        /// <summary>See inherited summary.  Verifies if this constraint has all the proper inputs for use in
        /// upgrade protection computations, System Value computations, or other tests, and that it has no
        /// duplicates.</summary>
        /// <param name="errLog">Accumulates errors that prevent usage if not null.</param>
        /// <returns>Informational and error messages as a logging object.</returns>
        public override Log VerifyUsability(Log errLog)
        {
            // The base checks run first, and the duplicate search appends to their log. Duplicates
            // are checked even when the base already found errors.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }

        /// <summary>Returns a deep copy of this instance, according to the model, but owned by the new containing tree.
        /// The Microgrid will be left uninstantiated.</summary>
        /// <param name="forModel">The new Model tree that will own the cloned instance.</param>
        /// <param name="copyUID">Specify true to keep all UIDs of copied model entities the same (as used when saving
        /// a model entity to a file).  Specify false to assign new UIDs as needed (as used when a copy is desired).</param>
        /// <returns>A detached (owned by the new TMO.Model tree), but complete, copy of this instance.  The Microgrid has
        /// not been instantiated for this new copy.</returns>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New instances are automatically/implicitly registered by TMO.")]
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            // 'as' gives null when forModel is not a Microgrid, and that null reaches the copy
            // constructor as the owner.
            var newClone = new SilentWatchMeanDurationConstraint(this, forModel as Microgrid, copyUID);

            // This keeps the source instance reachable until its copy has been built.
            GC.KeepAlive(this);

            return newClone;
        }

        /// <summary>Returns a new instance of the implementing subclass as a deep copy of this instance, but owned
        /// and instantiated by another Microgrid.  The new clone is also instantiated (instantiates its model too).</summary>
        /// <param name="forMG">The new Microgrid that will instantiate the cloned instance.  The Microgrid must
        /// already be currently instantiated.</param>
        /// <param name="copyUID">Specify true to keep all UIDs of copied model entities the same (as used when saving
        /// a model entity to a file).  Specify false to assign new UIDs as needed (as used when a copy is desired).</param>
        /// <returns>A attached (owned by forMG), but detached (from any physical file); but complete, copy of this
        /// instance.  The new clone is also instantiated.</returns>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", Justification = "New instances are automatically/implicitly registered by TMO.")]
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            // No instance fields are declared here, so the base copy constructor carries all the
            // state.
            var newClone = new SilentWatchMeanDurationConstraint(this, forMG, copyUID);

            return newClone;
        }

        /// <summary>The format string that should be used when converting a System Value relative to this
        /// constraint to a string.</summary>
        public override String PreferredFormat { get => "#,##0.## " + Units; }

        /// <summary>Gets LogEntryPrototypes for all log entries that can be produced by this ModelEntity
        /// subclass or any ancestors of it.</summary>
        /// <param name="into">Gets filled with LogEntryPrototypes, one for each log entry that can be produced.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "'into' existence is asserted.")]
        public override void GetEntryPrototypes(List<LogEntryPrototype> into)
        {
            // Ancestor prototypes go in first, then this class's two. 'into' is appended to, not
            // cleared.
            base.GetEntryPrototypes(into);
            into.AddRange(LOGENTMGR.AllPrototypes);
        }

        #endregion
    }
}
