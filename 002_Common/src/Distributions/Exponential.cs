/*
 * Models a shifted exponential distribution: the rate lives in a native distribution object, and
 * the shift is kept in the managed _location field, so Lambda is read back from native code and
 * Location from the field. Each parameter setter goes through the undo manager, which is handed
 * ResetLambda or ResetLocation to rebuild the native object. Every rebuild also frees the cached
 * sampler, and RandomDistribution recreates it on the next draw. The density, distribution and
 * quantile functions shift their argument or result by Location around the unshifted native ones.
 * Checks on both parameters gate sampling through VerifyUsable, and serialization stores only
 * Lambda and Location.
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
    /// The exponential distribution of rate lambda, shifted to start at the given location: the
    /// variate is location plus an exponential variate of mean 1/lambda.
    /// </summary>
    [Serializable]
    [TypeName("exponential")]
    [DisplayName("Exponential")]
    public unsafe partial class Exponential : DistributionBase4, IEquatable<Exponential>, ICDF
    {
        [NonSerialized]
        public static double DEFAULT_LAMBDA = 1.0;

        [NonSerialized]
        public static double DEFAULT_LOCATION = 0.0;

        /// <summary>
        /// Cached sampler that draws unshifted variates from Lambda. It is null until the first
        /// draw and again after each Reset, and it is never serialized, so every copy or
        /// deserialized object builds its own.
        /// </summary>
        [NonSerialized]
        private boost.random.exponential_distribution* _rngDist;

        /// <summary>Where the distribution starts; the native distribution starts at zero.</summary>
        private double _location;

        #region Lambda events

        /// <summary>
        /// Lambda change events, each with a protected raiser that set_Lambda hands to the undo
        /// manager; AddParameterHandlers also forwards all four to the general parameter events.
        /// </summary>
        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifyingValueEventArgs<double>> ChangingLambda;

        protected void fire_ChangingLambda(Exponential sender, ModifyingValueEventArgs<double> arg)
        {
            ChangingLambda?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifyingValueEventArgs<double>> AfterChangingLambda;

        protected void fire_AfterChangingLambda(Exponential sender, ModifyingValueEventArgs<double> arg)
        {
            AfterChangingLambda?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifiedValueWithUndoEventArgs<double>> ChangedLambda;

        protected void fire_ChangedLambda(Exponential sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            ChangedLambda?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifyValueCanceledEventArgs<double>> ChangeLambdaCanceled;

        protected void fire_ChangeLambdaCanceled(Exponential sender, ModifyValueCanceledEventArgs<double> arg)
        {
            ChangeLambdaCanceled?.Invoke(sender, arg);
        }

        #endregion

        #region Location events

        /// <summary>
        /// The same four events for Location, raised through set_Location.
        /// </summary>
        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifyingValueEventArgs<double>> ChangingLocation;

        protected void fire_ChangingLocation(Exponential sender, ModifyingValueEventArgs<double> arg)
        {
            ChangingLocation?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifyingValueEventArgs<double>> AfterChangingLocation;

        protected void fire_AfterChangingLocation(Exponential sender, ModifyingValueEventArgs<double> arg)
        {
            AfterChangingLocation?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifiedValueWithUndoEventArgs<double>> ChangedLocation;

        protected void fire_ChangedLocation(Exponential sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            ChangedLocation?.Invoke(sender, arg);
        }

        [field: NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Exponential, ModifyValueCanceledEventArgs<double>> ChangeLocationCanceled;

        protected void fire_ChangeLocationCanceled(Exponential sender, ModifyValueCanceledEventArgs<double> arg)
        {
            ChangeLocationCanceled?.Invoke(sender, arg);
        }

        #endregion

        /// <summary>
        /// Read from the native distribution each time, so it reflects the last successful Reset;
        /// the setter records its change in a new undo pack of its own.
        /// </summary>
        public double Lambda
        {
            get { return Module1.ExponentialLambda(BoostImpl()); }
            set { set_Lambda(new UndoPack(""), value); }
        }

        /// <summary>
        /// Returns without raising any event when the value is unchanged. A NaN never compares
        /// equal, so it always goes on to the undo manager, which gets ResetLambda as the apply
        /// step, the four raisers, a description built from the current and new values, and the old
        /// value by reference.
        /// </summary>
        public void set_Lambda(IUndoPack undos, double val)
        {
            if (val == Lambda)
                return;
            double oldVal = Lambda;
            UndoManager.ExecuteUndoablePropertyChange<Exponential, double>(this, "Exponential Distribution", "Lambda", ref oldVal, val, ResetLambda,
                fire_ChangingLambda, fire_AfterChangingLambda, fire_ChangedLambda, fire_ChangeLambdaCanceled, RaisePropertyChanged,
                GetType().GetProperty("Lambda", Type.EmptyTypes), "Lambda",
                Common.Undoing.UtilFuncs.BuildChangeDescription<double>("lambda", TypeName, Lambda, val), ref undos, null, true);
        }

        /// <summary>The mean, location shifted: setting it sets Lambda to 1 / (mean - Location).</summary>
        public new double Mean
        {
            // Example: with Location 2, setting Mean to 5 gives Lambda 1/3, and reading it back
            // adds 2 to the native mean.
            get { return base.Mean() + Location; }
            // A mean equal to Location divides by zero and yields an infinite Lambda; a mean below
            // Location gives a negative one.
            set { Lambda = 1.0 / (value - Location); }
        }

        /// <summary>
        /// Explicit ICDF implementation, so callers going through that interface also get the
        /// shifted mean rather than the base method.
        /// </summary>
        double ICDF.Mean() { return Mean; }

        /// <summary>
        /// Held only in the managed field; the native distribution has no location, so every
        /// shifted function adds or subtracts it.
        /// </summary>
        public double Location
        {
            get { return _location; }
            set { set_Location(new UndoPack(""), value); }
        }

        /// <summary>
        /// Same path as set_Lambda, with ResetLocation as the apply step.
        /// </summary>
        public void set_Location(IUndoPack undos, double val)
        {
            if (val == Location)
                return;
            double oldVal = Location;
            UndoManager.ExecuteUndoablePropertyChange<Exponential, double>(this, "Exponential Distribution", "Location", ref oldVal, val, ResetLocation,
                fire_ChangingLocation, fire_AfterChangingLocation, fire_ChangedLocation, fire_ChangeLocationCanceled, RaisePropertyChanged,
                GetType().GetProperty("Location", Type.EmptyTypes), "Location",
                Common.Undoing.UtilFuncs.BuildChangeDescription<double>("location", TypeName, Location, val), ref undos, null, true);
        }

        /// <summary>
        /// Reads the static defaults at construction time, so changing them affects only objects
        /// built later.
        /// </summary>
        public Exponential() : this(DEFAULT_LAMBDA, DEFAULT_LOCATION)
        {
        }

        public Exponential(double lambda) : this(lambda, DEFAULT_LOCATION)
        {
        }

        /// <summary>
        /// The base starts with no native distribution; Reset then creates it.
        /// </summary>
        public Exponential(double lambda, double location) : base((boost.math.DistributionImpl*)null)
        {
            // Cleared before Reset, which passes _rngDist to Module1.delete.
            _rngDist = null;
            Reset(lambda, location);
            // Each constructor path calls this exactly once, so every event is forwarded once.
            AddParameterHandlers();
        }

        /// <summary>
        /// The native state is copied through the base, but the sampler is not, so the two objects
        /// never share or double-free the same _rngDist.
        /// </summary>
        public Exponential(Exponential copy) : base(copy)
        {
            _rngDist = null;
            _location = copy._location;
            AddParameterHandlers();
        }

        /// <summary>
        /// Rebuilds from the two stored parameters. If reading them or Reset throws, ok stays false
        /// and the base releases its native resources before the exception propagates.
        /// </summary>
        protected Exponential(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            _rngDist = null;
            bool ok = false;
            try
            {
                if (info == null)
                    throw new ArgumentNullException("info");
                Reset(info.GetDouble("Lambda"), info.GetDouble("Location"));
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
            ChangingLambda += me_ChangingLambda;
            AfterChangingLambda += me_AfterChangingLambda;
            ChangedLambda += me_ChangedLambda;
            ChangeLambdaCanceled += me_ChangeLambdaCanceled;
            ChangingLocation += me_ChangingLocation;
            AfterChangingLocation += me_AfterChangingLocation;
            ChangedLocation += me_ChangedLocation;
            ChangeLocationCanceled += me_ChangeLocationCanceled;
        }

        /// <summary>
        /// Each forwarder passes the specific event on unchanged, so listeners to the general
        /// parameter events see both Lambda and Location changes.
        /// </summary>
        private void me_ChangingLambda(Exponential sender, ModifyingValueEventArgs<double> args) { fire_ChangingParameter(sender, args); }
        private void me_AfterChangingLambda(Exponential sender, ModifyingValueEventArgs<double> args) { fire_AfterChangingParameter(sender, args); }
        private void me_ChangedLambda(Exponential sender, ModifiedValueWithUndoEventArgs<double> args) { fire_ChangedParameter(sender, args); }
        private void me_ChangeLambdaCanceled(Exponential sender, ModifyValueCanceledEventArgs<double> args) { fire_ChangeParameterCanceled(sender, args); }
        private void me_ChangingLocation(Exponential sender, ModifyingValueEventArgs<double> args) { fire_ChangingParameter(sender, args); }
        private void me_AfterChangingLocation(Exponential sender, ModifyingValueEventArgs<double> args) { fire_AfterChangingParameter(sender, args); }
        private void me_ChangedLocation(Exponential sender, ModifiedValueWithUndoEventArgs<double> args) { fire_ChangedParameter(sender, args); }
        private void me_ChangeLocationCanceled(Exponential sender, ModifyValueCanceledEventArgs<double> args) { fire_ChangeParameterCanceled(sender, args); }

        /// <summary>Replaces the native distribution with one of the given parameters.</summary>
        protected void Reset(double lambda, double location)
        {
            // Native errors during creation follow the object's current error behavior. If
            // creation throws, neither the native object nor _location is replaced.
            using (Module1.Errors(CurrentErrorBehavior))
            {
                Reset(Module1.NewExponential(lambda));
            }
            // Set after the native rebuild; ResetLocation also goes through here and keeps the
            // rate by rereading Lambda first.
            _location = location;
        }

        /// <summary>
        /// Any change to the native distribution drops the cached sampler, which was built from the
        /// old Lambda; the next draw rebuilds it.
        /// </summary>
        protected override void Reset(boost.math.DistributionImpl* impl)
        {
            base.Reset(impl);
            Module1.delete(_rngDist, (ulong)sizeof(boost.random.exponential_distribution));
            _rngDist = null;
        }

        /// <summary>
        /// Apply step for the undo manager: rebuilds with the new rate and the current Location,
        /// then notifies bindings.
        /// </summary>
        protected void ResetLambda(double newVal)
        {
            Reset(newVal, Location);
            RaisePropertyChanged("Lambda");
        }

        protected void ResetLocation(double newVal)
        {
            // Lambda is read from the old native object before Reset replaces it, so only the
            // location changes.
            Reset(Lambda, newVal);
            RaisePropertyChanged("Location");
        }

        public override bool IsUsable
        {
            // Runs every parameter check into a fresh log, so each read repeats the native checks.
            get { return !CheckDistribution(new Log()).HasErrors; }
        }

        public Log CheckLambda()
        {
            return CheckLambda(new Log());
        }

        public Log CheckLambda(Log errLog)
        {
            // Copied before the callback, so the check sees the value at call time.
            double x = Lambda;
            return DistributionChecks.Run(errLog, "Common::Distributions::Exponential::Lambda", (fn, r) =>
            {
                // The default policy lives on the stack, and its address is valid only while this
                // callback runs.
                DefaultPolicy pol;
                return Module1.CheckLambda(fn, x, r, &pol);
            });
        }

        public Log CheckLocation()
        {
            return CheckLocation(new Log());
        }

        public Log CheckLocation(Log errLog)
        {
            double x = Location;
            return DistributionChecks.Run(errLog, "Common::Distributions::Exponential::Location", (fn, r) =>
            {
                DefaultPolicy pol;
                return Module1.CheckLocation(fn, x, r, &pol);
            });
        }

        public override Log CheckDistribution(Log errLog)
        {
            // Both checks run against the same errLog, so a bad Lambda does not hide a bad
            // Location; the returned log is the result of the second check.
            CheckLambda(errLog);
            return CheckLocation(errLog);
        }

        protected override void VerifyUsable()
        {
            DistributionChecks.VerifyUsable(this);
        }

        /// <summary>The boost.random distribution that draws the variates, made on first use.</summary>
        private boost.random.exponential_distribution* RandomDistribution()
        {
            // Built from Lambda only; the callers below pass Location so it can be added to each
            // draw.
            if (_rngDist == null) _rngDist = Module1.NewExponentialRng(Lambda);
            return _rngDist;
        }

        public override double NextRandom(IRandomNumberGenerator gen)
        {
            // Checked first, so no sampler is built from an invalid Lambda.
            VerifyUsable();
            return NextVariate(RandomDistribution(), gen, Location);
        }

        public override IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen)
        {
            VerifyUsable();
            // Same check and sampler as NextRandom, with Location passed for the shift.
            return CreateVariateGenerator(RandomDistribution(), gen, Location);
        }

        // The native distribution starts at zero: the functions of the variate are taken at
        // the distance from the location, and the location is added to the values.
        public override double PDF(double x) { return base.PDF(x - Location); }
        /// <summary>
        /// Example: with Location 2, CDF(3) is the native CDF at 1, and CDF(2) is the native CDF at
        /// 0.
        /// </summary>
        public override double CDF(double x) { return base.CDF(x - Location); }
        public override double CDF_C(double x) { return base.CDF_C(x - Location); }
        public override double Hazard(double x) { return base.Hazard(x - Location); }
        public override double CHF(double x) { return base.CHF(x - Location); }
        /// <summary>
        /// Example: Lambda 1 and Location 2 give the median Quantile(0.5) as ln 2 + 2, about 2.69.
        /// </summary>
        public override double Quantile(double p) { return base.Quantile(p) + Location; }
        public override double Quantile_C(double q) { return base.Quantile_C(q) + Location; }
        public override double Median() { return base.Median() + Location; }
        public override double Mode() { return base.Mode() + Location; }

        public override Pair<double, double> Support()
        {
            // Only the lower end is shifted; the upper end is passed through from the native
            // support as it is.
            Pair<double, double> s = base.Support();
            return Common.Util.UtilFuncs.MakePair(s.First + Location, s.Second);
        }

        public override Pair<double, double> Range()
        {
            Pair<double, double> s = base.Range();
            return Common.Util.UtilFuncs.MakePair(s.First + Location, s.Second);
        }

        public override Pair<double, double> PreferredDisplayRange()
        {
            if (!IsUsable)
                return Common.Util.UtilFuncs.MakePair(Location, Location + 1.0);
            // Shows up to the 99.5% quantile, which is about 5.3 for Lambda 1 and Location 0. The
            // fallback above avoids calling Quantile on parameters that fail the checks.
            return Common.Util.UtilFuncs.MakePair(Location, Quantile(0.995));
        }

        public override IDistribution Clone()
        {
            // The copy constructor shares no sampler with this object.
            return new Exponential(this);
        }

        public override string TypeName
        {
            get { return Common.Util.UtilFuncs.GetTypeName<Exponential>(this, "Name"); }
        }

        // The string forms give the mean, 1/Lambda: the parsers that read them back take the reciprocal.
        public override string ToString()
        {
            // Example: Lambda 0.25 and Location 1 give Exponential[4, 1]; the numbers use the
            // current culture's format.
            return "Exponential[" + (1.0 / Lambda).ToString() + ", " + Location.ToString() + "]";
        }

        public override string ToShortDetailString(string delim)
        {
            return "E[" + (1.0 / Lambda).ToString() + delim + Location.ToString() + "]";
        }

        public override string ToShortDetailString()
        {
            return ToShortDetailString(", ");
        }

        public override string ToDetailString(string delim)
        {
            // Unlike the short forms, this one shows Lambda itself rather than its reciprocal.
            return TypeName + ": " + "Lambda=" + Lambda.ToString() + delim + "Location=" + Location.ToString();
        }

        public override string ToDetailString()
        {
            return ToDetailString(", ");
        }

        /// <summary>
        /// Exact double comparison of both parameters; a NaN parameter makes an object unequal even
        /// to itself.
        /// </summary>
        public virtual bool Equals(Exponential other)
        {
            if (Module1.IsNullReference(other))
                return false;
            return Lambda == other.Lambda && Location == other.Location;
        }

        public override bool Equals(IDistribution other)
        {
            Exponential that = other as Exponential;
            // Any other distribution type, or null, is unequal.
            return !Module1.IsNullReference(that) && Equals(that);
        }

        public override bool Equals(object other)
        {
            Exponential that = other as Exponential;
            return !Module1.IsNullReference(that) && Equals(that);
        }

        public static bool operator ==(Exponential lhs, Exponential rhs)
        {
            // Two nulls are equal; a null and a non-null are not.
            return Module1.IsNullReference(lhs) ? Module1.IsNullReference(rhs) : lhs.Equals(rhs);
        }

        public static bool operator !=(Exponential lhs, Exponential rhs)
        {
            return !(lhs == rhs);
        }

        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (Module1.IsNullReference(info))
                throw new ArgumentNullException("info");
            // The keys match the names the deserializing constructor reads; the sampler is not
            // written and is rebuilt on demand.
            info.AddValue("Lambda", Lambda);
            info.AddValue("Location", Location);
        }

        public override void OnDeserialization(object sender)
        {
            // The deserializing constructor has already forwarded the parameter events.
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Frees the sampler before the base, with the base call in a finally so the base
                // is disposed even if the delete throws.
                try
                {
                    Module1.delete(_rngDist, (ulong)sizeof(boost.random.exponential_distribution));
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
