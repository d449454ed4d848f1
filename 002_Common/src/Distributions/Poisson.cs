/*
 * Wraps a native Poisson distribution whose single parameter, the mean, is read back from it.
 * Setting the mean goes through the undo manager with this class's four mean events, and ResetMean
 * applies the value. A reset swaps the native object through the base and frees the cached
 * random-number distribution, so the next draw rebuilds it. AddParameterHandlers forwards each
 * mean event to the base's general parameter events. Serialization writes the mean, and the
 * deserializing constructor rebuilds the native object from it.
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
    /// The Poisson distribution of the count of events that occur at the given mean number per interval.
    /// </summary>
    [Serializable]
    [TypeName("poisson")]
    [DisplayName("Poisson")]
    public unsafe partial class Poisson : PoissonDistributionBase, IEquatable<Poisson>
    {
        /// <summary>
        /// Mean used by the parameterless constructor. It is a public static field that is not
        /// read-only, so later changes affect new instances.
        /// </summary>
        [NonSerialized]
        public static double DEFAULT_MEAN = 1.0;

        /// <summary>
        /// Cached native random distribution, built on first draw and deleted on every reset and on
        /// explicit disposal. Null means it is not built yet.
        /// </summary>
        [NonSerialized]
        private boost.random.poisson_distribution* _rngDist;

        #region Mean events

        /// <summary>
        /// The field target keeps subscribers out of the serialized state. AddParameterHandlers
        /// forwards each of the four mean events to the base's general events.
        /// </summary>
        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Poisson, ModifyingValueEventArgs<double>> ChangingMean;

        protected void fire_ChangingMean(Poisson sender, ModifyingValueEventArgs<double> arg)
        {
            ChangingMean?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Poisson, ModifyingValueEventArgs<double>> AfterChangingMean;

        protected void fire_AfterChangingMean(Poisson sender, ModifyingValueEventArgs<double> arg)
        {
            AfterChangingMean?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Poisson, ModifiedValueWithUndoEventArgs<double>> ChangedMean;

        protected void fire_ChangedMean(Poisson sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            ChangedMean?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Poisson, ModifyValueCanceledEventArgs<double>> ChangeMeanCanceled;

        protected void fire_ChangeMeanCanceled(Poisson sender, ModifyValueCanceledEventArgs<double> arg)
        {
            ChangeMeanCanceled?.Invoke(sender, arg);
        }

        #endregion

        /// <summary>
        /// Read from the native object on every get. A plain assignment goes through set_Mean with
        /// a fresh UndoPack.
        /// </summary>
        public double Mean
        {
            get { return Module1.PoissonMean(BoostImpl()); }
            set { set_Mean(new UndoPack(""), value); }
        }

        /// <summary>
        /// Exact equality returns early with no events. A NaN value never compares equal, so it
        /// always proceeds.
        /// </summary>
        public void set_Mean(IUndoPack undos, double val)
        {
            if (val == Mean)
                return;
            // The old value is passed by reference with the new one. For example, changing 1 to 4
            // builds its description from those two values.
            double oldVal = Mean;
            UndoManager.ExecuteUndoablePropertyChange<Poisson, double>(this, "Poisson Distribution", "Mean", ref oldVal, val, ResetMean,
                fire_ChangingMean, fire_AfterChangingMean, fire_ChangedMean, fire_ChangeMeanCanceled, RaisePropertyChanged,
                GetType().GetProperty("Mean", Type.EmptyTypes), "Mean",
                Common.Undoing.UtilFuncs.BuildChangeDescription<double>("mean", TypeName, Mean, val), ref undos, null, true);
        }

        public Poisson() : this(DEFAULT_MEAN)
        {
        }

        /// <summary>
        /// The base starts with a null pointer, and Reset creates the native object under the
        /// current error behavior. _rngDist is already null, so the delete inside Reset frees
        /// nothing.
        /// </summary>
        public Poisson(double mean) : base((boost.math.poisson_distribution*)null)
        {
            _rngDist = null;
            Reset(mean);
            AddParameterHandlers();
        }

        /// <summary>
        /// The base copy constructor duplicates the native distribution. The random distribution
        /// and the event subscribers are not copied.
        /// </summary>
        public Poisson(Poisson copy) : base(copy)
        {
            _rngDist = null;
            AddParameterHandlers();
        }

        /// <summary>
        /// Reads the "Mean" key written by GetObjectData. If anything throws before ok is set, the
        /// finally block disposes the base's resources and the exception propagates.
        /// </summary>
        protected Poisson(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            _rngDist = null;
            bool ok = false;
            try
            {
                if (info == null)
                    throw new ArgumentNullException("info");
                Reset(info.GetDouble("Mean"));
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
            // Each subscription is made once per instance, so each change reaches the general
            // events once.
            ChangingMean += me_ChangingMean;
            AfterChangingMean += me_AfterChangingMean;
            ChangedMean += me_ChangedMean;
            ChangeMeanCanceled += me_ChangeMeanCanceled;
        }

        private void me_ChangingMean(Poisson sender, ModifyingValueEventArgs<double> args) { fire_ChangingParameter(sender, args); }
        private void me_AfterChangingMean(Poisson sender, ModifyingValueEventArgs<double> args) { fire_AfterChangingParameter(sender, args); }
        private void me_ChangedMean(Poisson sender, ModifiedValueWithUndoEventArgs<double> args) { fire_ChangedParameter(sender, args); }
        private void me_ChangeMeanCanceled(Poisson sender, ModifyValueCanceledEventArgs<double> args) { fire_ChangeParameterCanceled(sender, args); }

        /// <summary>Replaces the native distribution with one of the given parameters.</summary>
        protected void Reset(double mean)
        {
            // The error scope comes from CurrentErrorBehavior and is disposed even when NewPoisson
            // throws.
            using (Module1.Errors(CurrentErrorBehavior))
            {
                Reset(Module1.NewPoisson(mean));
            }
        }

        /// <summary>
        /// base.Reset first deletes the old native object and stores impl. Then the cached random
        /// distribution is dropped, so the next draw rebuilds it from the new mean.
        /// </summary>
        protected override void Reset(boost.math.poisson_distribution* impl)
        {
            base.Reset(impl);
            Module1.delete(_rngDist, (ulong)sizeof(boost.random.poisson_distribution));
            _rngDist = null;
        }

        /// <summary>
        /// For example, ResetMean(4) builds a Poisson with mean 4 and then raises PropertyChanged
        /// for "Mean".
        /// </summary>
        protected void ResetMean(double newVal)
        {
            Reset(newVal);
            RaisePropertyChanged("Mean");
        }

        /// <summary>
        /// Runs the full check into a new, discarded log. The result is true only when the log
        /// holds no errors.
        /// </summary>
        public override bool IsUsable
        {
            get { return !CheckDistribution(new Log()).HasErrors; }
        }

        public Log CheckMean()
        {
            return CheckMean(new Log());
        }

        public Log CheckMean(Log errLog)
        {
            // The mean is read once into x, and the native parameter check then tests that value.
            double x = Mean;
            return DistributionChecks.Run(errLog, "Common::Distributions::Poisson::Mean", (fn, r) =>
            {
                DefaultPolicy pol;
                return Module1.CheckPoissonParameters(fn, x, r);
            });
        }

        /// <summary>
        /// The mean is the only parameter, so its check is the whole check.
        /// </summary>
        public override Log CheckDistribution(Log errLog)
        {
            return CheckMean(errLog);
        }

        protected override void VerifyUsable()
        {
            DistributionChecks.VerifyUsable(this);
        }

        /// <summary>The boost.random distribution that draws the variates, made on first use.</summary>
        private boost.random.poisson_distribution* RandomDistribution()
        {
            // Built lazily from the mean current at the first draw after a reset.
            if (_rngDist == null) _rngDist = Module1.NewPoissonRng(Mean);
            return _rngDist;
        }

        /// <summary>
        /// Checks usability first, then draws once with a stack-allocated generator in the base.
        /// </summary>
        public override double NextRandom(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            return NextVariate(RandomDistribution(), gen);
        }

        public override IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            return CreateVariateGenerator(RandomDistribution(), gen);
        }

        public override Pair<double, double> PreferredDisplayRange()
        {
            // An unusable distribution falls back to [0, 1] instead of asking for a quantile.
            // Otherwise the range runs from 0 to the point below which 99.5% of the probability
            // lies.
            if (!IsUsable)
                return Common.Util.UtilFuncs.MakePair(0.0, 1.0);
            return Common.Util.UtilFuncs.MakePair(0.0, Quantile(0.995));
        }

        public override IDistribution Clone()
        {
            return new Poisson(this);
        }

        public override string TypeName
        {
            get { return Common.Util.UtilFuncs.GetTypeName<Poisson>(this, "Name"); }
        }

        public override string ToString()
        {
            // The default instance gives "Poisson[1]".
            return "Poisson[" + Mean.ToString() + "]";
        }

        public override string ToShortDetailString(string delim)
        {
            // The default instance gives "P[1]".
            return "P[" + Mean.ToString() + "]";
        }

        public override string ToShortDetailString()
        {
            return ToShortDetailString(", ");
        }

        public override string ToDetailString(string delim)
        {
            // For example, TypeName followed by ": Mean=1".
            return TypeName + ": " + "Mean=" + Mean.ToString();
        }

        public override string ToDetailString()
        {
            return ToDetailString(", ");
        }

        /// <summary>
        /// Compares only the mean, by exact double equality.
        /// </summary>
        public virtual bool Equals(Poisson other)
        {
            if (Module1.IsNullReference(other))
                return false;
            return Mean == other.Mean;
        }

        /// <summary>
        /// The as cast gives null for other types, so a Poisson never equals another kind of
        /// distribution.
        /// </summary>
        public override bool Equals(IDistribution other)
        {
            Poisson that = other as Poisson;
            return !Module1.IsNullReference(that) && Equals(that);
        }

        public override bool Equals(object other)
        {
            Poisson that = other as Poisson;
            return !Module1.IsNullReference(that) && Equals(that);
        }

        /// <summary>
        /// Two nulls are equal. A null left side with a non-null right side is not.
        /// </summary>
        public static bool operator ==(Poisson lhs, Poisson rhs)
        {
            return Module1.IsNullReference(lhs) ? Module1.IsNullReference(rhs) : lhs.Equals(rhs);
        }

        public static bool operator !=(Poisson lhs, Poisson rhs)
        {
            return !(lhs == rhs);
        }

        /// <summary>
        /// Writes only the mean, under the key that the deserializing constructor reads.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (Module1.IsNullReference(info))
                throw new ArgumentNullException("info");
            info.AddValue("Mean", Mean);
        }

        public override void OnDeserialization(object sender)
        {
            // The deserializing constructor has already forwarded the parameter events.
        }

        /// <summary>
        /// On explicit disposal, the random distribution is freed first and the base is disposed in
        /// finally. The finalizer path disposes only the base.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    Module1.delete(_rngDist, (ulong)sizeof(boost.random.poisson_distribution));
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
