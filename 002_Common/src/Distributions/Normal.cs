/*
 * Wraps a native normal distribution whose mean and standard deviation are read back from it
 * rather than stored in fields. Changing a parameter goes through the undo manager with this
 * class's per-parameter events, and the undo manager is given ResetMean or ResetStandardDeviation
 * to apply the value. Each reset builds a new native object and frees the cached random-number
 * distribution, so the next draw rebuilds it with the new parameters. AddParameterHandlers
 * forwards every per-parameter event to the general parameter events. Serialization writes the two
 * parameters, and the deserializing constructor rebuilds the native object from them.
 */
using System;
using System.ComponentModel;
using System.Runtime.ExceptionServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Common.Events;
using Common.Logging;
using Common.Random;
using Common.Undoing;
using Common.Util;
using boost.math.policies;

namespace Common.Distributions
{
    /// <summary>
    /// The normal (Gaussian) distribution of the given mean and standard deviation.
    /// </summary>
    [Serializable]
    [TypeName("normal")]
    [DisplayName("Normal")]
    public unsafe partial class Normal : DistributionBase6, IEquatable<Normal>
    {
        /// <summary>
        /// Mean used by the parameterless constructor. It is a public static field that is not
        /// read-only, so changing it affects every instance constructed afterwards.
        /// </summary>
        [NonSerialized]
        public static double DEFAULT_MEAN = 0.0;

        /// <summary>
        /// Standard deviation used by the parameterless constructor. With the default mean this
        /// gives N[0, 1].
        /// </summary>
        [NonSerialized]
        public static double DEFAULT_STANDARD_DEVIATION = 1.0;

        /// <summary>
        /// Cached native random distribution, built on first draw by RandomDistribution from the
        /// current parameters. Null means it is not built yet. Reset and Dispose delete it and set
        /// it back to null, so a draw never uses parameters older than the native distribution.
        /// </summary>
        [NonSerialized]
        private boost.random.normal_distribution* _rngDist;

        #region Mean events

        /// <summary>
        /// The field target puts NonSerialized on the event's backing delegate, so subscribers are
        /// not part of the serialized state. AddParameterHandlers subscribes one forwarding handler
        /// to each of the four mean events.
        /// </summary>
        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifyingValueEventArgs<double>> ChangingMean;

        /// <summary>
        /// With no subscribers, the null-conditional invoke does nothing. The same holds for every
        /// fire_ method here.
        /// </summary>
        protected void fire_ChangingMean(Normal sender, ModifyingValueEventArgs<double> arg)
        {
            ChangingMean?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifyingValueEventArgs<double>> AfterChangingMean;

        protected void fire_AfterChangingMean(Normal sender, ModifyingValueEventArgs<double> arg)
        {
            AfterChangingMean?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifiedValueWithUndoEventArgs<double>> ChangedMean;

        protected void fire_ChangedMean(Normal sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            ChangedMean?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifyValueCanceledEventArgs<double>> ChangeMeanCanceled;

        protected void fire_ChangeMeanCanceled(Normal sender, ModifyValueCanceledEventArgs<double> arg)
        {
            ChangeMeanCanceled?.Invoke(sender, arg);
        }

        #endregion

        #region StandardDeviation events

        /// <summary>
        /// The standard-deviation events follow the same four-event pattern as the mean events, and
        /// each is forwarded by AddParameterHandlers.
        /// </summary>
        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifyingValueEventArgs<double>> ChangingStandardDeviation;

        protected void fire_ChangingStandardDeviation(Normal sender, ModifyingValueEventArgs<double> arg)
        {
            ChangingStandardDeviation?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifyingValueEventArgs<double>> AfterChangingStandardDeviation;

        protected void fire_AfterChangingStandardDeviation(Normal sender, ModifyingValueEventArgs<double> arg)
        {
            AfterChangingStandardDeviation?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifiedValueWithUndoEventArgs<double>> ChangedStandardDeviation;

        protected void fire_ChangedStandardDeviation(Normal sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            ChangedStandardDeviation?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Normal, ModifyValueCanceledEventArgs<double>> ChangeStandardDeviationCanceled;

        protected void fire_ChangeStandardDeviationCanceled(Normal sender, ModifyValueCanceledEventArgs<double> arg)
        {
            ChangeStandardDeviationCanceled?.Invoke(sender, arg);
        }

        #endregion

        /// <summary>
        /// Reads the parameter from the native object on every get. A plain assignment goes through
        /// set_Mean with a new UndoPack made for that single change.
        /// </summary>
        public double Mean
        {
            get { return Module1.NormalMean(BoostImpl()); }
            set { set_Mean(new UndoPack(""), value); }
        }

        /// <summary>
        /// Returns early on exact equality, so assigning the current value raises no events. The
        /// test is exact: a value computed as 0.1 + 0.2 differs from a stored 0.3 and counts as a
        /// change. A NaN value never compares equal, so it always proceeds.
        /// </summary>
        public void set_Mean(IUndoPack undos, double val)
        {
            if (val == Mean)
                return;
            // Captures the current value before the change and passes it by reference together
            // with the new value. The description is built from the current Mean and val, for
            // example 0 changing to 2.5.
            double oldVal = Mean;
            UndoManager.ExecuteUndoablePropertyChange<Normal, double>(this, "Normal Distribution", "Mean", ref oldVal, val, ResetMean,
                fire_ChangingMean, fire_AfterChangingMean, fire_ChangedMean, fire_ChangeMeanCanceled, RaisePropertyChanged,
                GetType().GetProperty("Mean", Type.EmptyTypes), "Mean",
                Common.Undoing.UtilFuncs.BuildChangeDescription<double>("mean", TypeName, Mean, val), ref undos, null, true);
        }

        public double StandardDeviation
        {
            get { return Module1.NormalStandardDeviation(BoostImpl()); }
            set { set_StandardDeviation(new UndoPack(""), value); }
        }

        /// <summary>
        /// Same flow as set_Mean. ResetStandardDeviation applies the value, and the display name is
        /// "Standard Deviation".
        /// </summary>
        public void set_StandardDeviation(IUndoPack undos, double val)
        {
            if (val == StandardDeviation)
                return;
            double oldVal = StandardDeviation;
            UndoManager.ExecuteUndoablePropertyChange<Normal, double>(this, "Normal Distribution", "StandardDeviation", ref oldVal, val, ResetStandardDeviation,
                fire_ChangingStandardDeviation, fire_AfterChangingStandardDeviation, fire_ChangedStandardDeviation, fire_ChangeStandardDeviationCanceled, RaisePropertyChanged,
                GetType().GetProperty("StandardDeviation", Type.EmptyTypes), "Standard Deviation",
                Common.Undoing.UtilFuncs.BuildChangeDescription<double>("standard deviation", TypeName, StandardDeviation, val), ref undos, null, true);
        }

        /// <summary>
        /// Reads the two static defaults at construction time.
        /// </summary>
        public Normal() : this(DEFAULT_MEAN, DEFAULT_STANDARD_DEVIATION)
        {
        }

        /// <summary>
        /// The base is given a null native pointer. Reset then creates the native object from the
        /// arguments under the current error behavior. _rngDist is null at that point, so the
        /// delete inside Reset has nothing to free.
        /// </summary>
        public Normal(double mean, double standardDeviation) : base((boost.math.normal_distribution*)null)
        {
            _rngDist = null;
            Reset(mean, standardDeviation);
            // Each constructor hooks up the forwarding once, so each parameter event reaches the
            // general events exactly once.
            AddParameterHandlers();
        }

        /// <summary>
        /// The native distribution comes through base(copy). The random distribution is not shared
        /// and is rebuilt on the copy's first draw. Subscribers of copy are not carried over: only
        /// the forwarding handlers are added.
        /// </summary>
        public Normal(Normal copy) : base(copy)
        {
            _rngDist = null;
            AddParameterHandlers();
        }

        /// <summary>
        /// Reads back the "Mean" and "StandardDeviation" values that GetObjectData writes, so the
        /// key names must match.
        /// </summary>
        protected Normal(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            _rngDist = null;
            // ok becomes true only after every step succeeds. If a null info, a missing key or a
            // native error throws, the finally block disposes the base's resources and the
            // exception keeps propagating.
            bool ok = false;
            try
            {
                if (info == null)
                    throw new ArgumentNullException("info");
                Reset(info.GetDouble("Mean"), info.GetDouble("StandardDeviation"));
                AddParameterHandlers();
                ok = true;
            }
            finally
            {
                if (!ok)
                    base.Dispose(true);
            }
        }

        /// <summary>Forwards the events of each parameter to the general parameter events.</summary>
        private void AddParameterHandlers()
        {
            ChangingMean += me_ChangingMean;
            AfterChangingMean += me_AfterChangingMean;
            ChangedMean += me_ChangedMean;
            ChangeMeanCanceled += me_ChangeMeanCanceled;
            ChangingStandardDeviation += me_ChangingStandardDeviation;
            AfterChangingStandardDeviation += me_AfterChangingStandardDeviation;
            ChangedStandardDeviation += me_ChangedStandardDeviation;
            ChangeStandardDeviationCanceled += me_ChangeStandardDeviationCanceled;
        }

        /// <summary>
        /// Each forwarder passes the same sender and arguments, unchanged, to the matching general
        /// parameter event.
        /// </summary>
        private void me_ChangingMean(Normal sender, ModifyingValueEventArgs<double> args) { fire_ChangingParameter(sender, args); }
        private void me_AfterChangingMean(Normal sender, ModifyingValueEventArgs<double> args) { fire_AfterChangingParameter(sender, args); }
        private void me_ChangedMean(Normal sender, ModifiedValueWithUndoEventArgs<double> args) { fire_ChangedParameter(sender, args); }
        private void me_ChangeMeanCanceled(Normal sender, ModifyValueCanceledEventArgs<double> args) { fire_ChangeParameterCanceled(sender, args); }
        private void me_ChangingStandardDeviation(Normal sender, ModifyingValueEventArgs<double> args) { fire_ChangingParameter(sender, args); }
        private void me_AfterChangingStandardDeviation(Normal sender, ModifyingValueEventArgs<double> args) { fire_AfterChangingParameter(sender, args); }
        private void me_ChangedStandardDeviation(Normal sender, ModifiedValueWithUndoEventArgs<double> args) { fire_ChangedParameter(sender, args); }
        private void me_ChangeStandardDeviationCanceled(Normal sender, ModifyValueCanceledEventArgs<double> args) { fire_ChangeParameterCanceled(sender, args); }

        /// <summary>Replaces the native distribution with one of the given parameters.</summary>
        protected void Reset(double mean, double standardDeviation)
        {
            // The Module1.Errors scope is built from CurrentErrorBehavior. The using block
            // disposes it even when NewNormal throws.
            using (Module1.Errors(CurrentErrorBehavior))
            {
                Reset(Module1.NewNormal(mean, standardDeviation));
            }
        }

        /// <summary>
        /// base.Reset runs first, so Mean and StandardDeviation already report the new values when
        /// the random distribution is next rebuilt.
        /// </summary>
        protected override void Reset(boost.math.normal_distribution* impl)
        {
            base.Reset(impl);
            Module1.delete(_rngDist, (ulong)sizeof(boost.random.normal_distribution));
            _rngDist = null;
        }

        /// <summary>
        /// Keeps the current standard deviation, which is read from the old native object before it
        /// is replaced. For example, ResetMean(3) on N[0, 1] calls NewNormal(3, 1) and then raises
        /// PropertyChanged for "Mean".
        /// </summary>
        protected void ResetMean(double newVal)
        {
            Reset(newVal, StandardDeviation);
            RaisePropertyChanged("Mean");
        }

        /// <summary>
        /// Keeps the current mean. For example, ResetStandardDeviation(2) on N[0, 1] builds N[0,
        /// 2].
        /// </summary>
        protected void ResetStandardDeviation(double newVal)
        {
            Reset(Mean, newVal);
            RaisePropertyChanged("StandardDeviation");
        }

        /// <summary>
        /// Runs the full check into a new log that is then discarded. The result is true only when
        /// that log holds no errors.
        /// </summary>
        public override bool IsUsable
        {
            get { return !CheckDistribution(new Log()).HasErrors; }
        }

        public Log CheckMean()
        {
            return CheckMean(new Log());
        }

        /// <summary>
        /// Copies Mean into x once, so the check inside the lambda uses that one value. The
        /// qualified name passed to DistributionChecks.Run labels the check.
        /// </summary>
        public Log CheckMean(Log errLog)
        {
            double x = Mean;
            return DistributionChecks.Run(errLog, "Common::Distributions::Normal::Mean", (fn, r) =>
            {
                DefaultPolicy pol;
                return Module1.CheckLocation(fn, x, r, &pol);
            });
        }

        public Log CheckStandardDeviation()
        {
            return CheckStandardDeviation(new Log());
        }

        /// <summary>
        /// Same pattern as CheckMean, but it uses the scale check on the standard deviation.
        /// </summary>
        public Log CheckStandardDeviation(Log errLog)
        {
            double x = StandardDeviation;
            return DistributionChecks.Run(errLog, "Common::Distributions::Normal::StandardDeviation", (fn, r) =>
            {
                DefaultPolicy pol;
                return Module1.CheckScale(fn, x, r, &pol);
            });
        }

        /// <summary>
        /// Both checks write to the same errLog, mean first. The result is whatever
        /// CheckStandardDeviation returns.
        /// </summary>
        public override Log CheckDistribution(Log errLog)
        {
            CheckMean(errLog);
            return CheckStandardDeviation(errLog);
        }

        /// <summary>
        /// NextRandom and VariateGenerator call this before they touch the random distribution.
        /// </summary>
        protected override void VerifyUsable()
        {
            DistributionChecks.VerifyUsable(this);
        }

        /// <summary>The boost.random distribution that draws the variates, made on first use.</summary>
        private boost.random.normal_distribution* RandomDistribution()
        {
            // Builds the random distribution lazily from the parameters current at the first draw
            // after any reset.
            if (_rngDist == null) _rngDist = Module1.NewNormalRng(Mean, StandardDeviation);
            return _rngDist;
        }

        /// <summary>
        /// Checks usability, then draws once through the base's stack-allocated generator.
        /// </summary>
        public override double NextRandom(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            return NextVariate(RandomDistribution(), gen);
        }

        /// <summary>
        /// Checks usability, then wraps the cached random distribution and gen in a generator from
        /// the base.
        /// </summary>
        public override IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            return CreateVariateGenerator(RandomDistribution(), gen);
        }

        /// <summary>
        /// Four standard deviations on each side of the mean. For example, mean 10 and standard
        /// deviation 2 give [2, 18].
        /// </summary>
        public override Pair<double, double> PreferredDisplayRange()
        {
            double mean = Mean;
            double radius = 4.0 * StandardDeviation;
            return Common.Util.UtilFuncs.MakePair(mean - radius, mean + radius);
        }

        /// <summary>
        /// Goes through the copy constructor, so the clone has no event subscribers except the
        /// forwarders.
        /// </summary>
        public override IDistribution Clone()
        {
            return new Normal(this);
        }

        public override string TypeName
        {
            get { return Common.Util.UtilFuncs.GetTypeName<Normal>(this, "Name"); }
        }

        public override string ToString()
        {
            // The default instance gives "Normal[0, 1]". Numbers are formatted with
            // double.ToString.
            return "Normal[" + Mean.ToString() + ", " + StandardDeviation.ToString() + "]";
        }

        public override string ToShortDetailString(string delim)
        {
            // With the default delimiter, the default instance gives "N[0, 1]".
            return "N[" + Mean.ToString() + delim + StandardDeviation.ToString() + "]";
        }

        public override string ToShortDetailString()
        {
            return ToShortDetailString(", ");
        }

        public override string ToDetailString(string delim)
        {
            // For example, TypeName followed by ": Mean=0, Standard Deviation=1".
            return TypeName + ": " + "Mean=" + Mean.ToString() + delim + "Standard Deviation=" + StandardDeviation.ToString();
        }

        public override string ToDetailString()
        {
            return ToDetailString(", ");
        }

        /// <summary>
        /// Compares only the two parameters, by exact double equality. A NaN parameter never
        /// compares equal, so such an instance is not equal even to itself.
        /// </summary>
        public virtual bool Equals(Normal other)
        {
            if (Module1.IsNullReference(other))
                return false;
            return Mean == other.Mean && StandardDeviation == other.StandardDeviation;
        }

        /// <summary>
        /// The as cast yields null for any other type, so a Normal never equals a distribution of a
        /// different class.
        /// </summary>
        public override bool Equals(IDistribution other)
        {
            Normal that = other as Normal;
            return !Module1.IsNullReference(that) && Equals(that);
        }

        public override bool Equals(object other)
        {
            Normal that = other as Normal;
            return !Module1.IsNullReference(that) && Equals(that);
        }

        /// <summary>
        /// Two nulls are equal, and a null left side with a non-null right side is not. Otherwise
        /// Equals decides, and it returns false for a null right side.
        /// </summary>
        public static bool operator ==(Normal lhs, Normal rhs)
        {
            return Module1.IsNullReference(lhs) ? Module1.IsNullReference(rhs) : lhs.Equals(rhs);
        }

        public static bool operator !=(Normal lhs, Normal rhs)
        {
            return !(lhs == rhs);
        }

        /// <summary>
        /// Writes only the two parameters under the keys that the deserializing constructor reads.
        /// Events and the random distribution are not written.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (Module1.IsNullReference(info))
                throw new ArgumentNullException("info");
            info.AddValue("Mean", Mean);
            info.AddValue("StandardDeviation", StandardDeviation);
        }

        public override void OnDeserialization(object sender)
        {
            // The deserializing constructor has already forwarded the parameter events.
        }

        /// <summary>
        /// On explicit disposal, the random distribution is freed first and the base is disposed in
        /// finally, so the base runs even if the delete throws. The finalizer path disposes only
        /// the base.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    Module1.delete(_rngDist, (ulong)sizeof(boost.random.normal_distribution));
                    _rngDist = null;
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }
    }
}
