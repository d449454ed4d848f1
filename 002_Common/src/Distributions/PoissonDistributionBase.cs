/*
 * Owns the native Poisson distribution object along with the undo manager, the error behavior and
 * the units of a distribution. Every distribution function builds a native math wrapper from the
 * pointer and the current error behavior, so both take effect on the next call. Reset deletes the
 * old native object before storing the new one, so this class owns the pointer, and explicit
 * disposal frees it. Variates come either one at a time through a generator built on the stack, or
 * from BoostVariateGenerator, which owns a native generator until disposed.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Text.Json.Serialization;
using Common.DataManagement;
using Common.Events;
using Common.Logging;
using Common.Random;
using Common.Undoing;
using Common.Util;

namespace Common.Distributions
{
    /// <summary>
    /// Base of the Poisson distribution: holds the native distribution object and gives the
    /// distribution functions, moments, variates, units and parameter events that every
    /// distribution shares.
    /// </summary>
    [Serializable]
    public abstract partial class PoissonDistributionBase : PropertyChangedBase,
        IDistribution, ISerializable, IDeserializationCallback, IDisposable
    {
        /// <summary>
        /// One empty list shared by every instance and returned by CriticalPoints, so callers must
        /// treat it as read-only.
        /// </summary>
        [NonSerialized]
        private static List<Pair<double, double>> EMPTY_CRIT_PTS = new List<Pair<double, double>>();

        /// <summary>
        /// Native distribution owned by this object: Reset and Dispose delete it. It stays null
        /// when construction passed null until a subclass calls Reset.
        /// </summary>
        [NonSerialized]
        private unsafe boost.math.poisson_distribution* _boostImpl;

        /// <summary>
        /// Each constructor makes its own undo manager, so copies do not share undo history.
        /// </summary>
        [NonSerialized]
        private UndoManager _undoManager;

        /// <summary>
        /// Starts as Throw in the plain and deserializing constructors. The copy constructor takes
        /// the copied object's value.
        /// </summary>
        [NonSerialized]
        private IDistribution.ErrorBehavior _currBehavior;

        /// <summary>
        /// Units label. It is changed through the undoable indexer and applied by ResetUnits.
        /// </summary>
        private string _units;

        #region Constructor(s)

        /// <summary>
        /// Ignores info and context and leaves the native pointer null for the subclass to rebuild.
        /// context is typed ValueType, so a boxed StreamingContext is accepted.
        /// </summary>
        protected unsafe PoissonDistributionBase(SerializationInfo info, ValueType context)
        {
            _boostImpl = null;
            _undoManager = new UndoManager();
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }

        /// <summary>
        /// Takes ownership of impl, which may be null: later Reset or Dispose calls delete it.
        /// </summary>
        protected unsafe PoissonDistributionBase(boost.math.poisson_distribution* impl)
        {
            _boostImpl = impl;
            _undoManager = new UndoManager();
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }

        /// <summary>Copies the native distribution, the units and the error behavior of another.</summary>
        protected unsafe PoissonDistributionBase(PoissonDistributionBase copy) : this(Module1.NativeCopy(copy._boostImpl))
        {
            // The units and error behavior are copied after the native copy is made. The undo
            // manager stays new.
            _units = copy._units;
            _currBehavior = copy._currBehavior;
        }

        #endregion

        #region Events

        /// <summary>
        /// General parameter events. Subclasses forward their per-parameter events here.
        /// </summary>
        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter;
        protected void fire_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        { ChangingParameter?.Invoke(sender, arg); }

        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter;
        protected void fire_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        { AfterChangingParameter?.Invoke(sender, arg); }

        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter;
        protected void fire_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg)
        { ChangedParameter?.Invoke(sender, arg); }

        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled;
        protected void fire_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg)
        { ChangeParameterCanceled?.Invoke(sender, arg); }

        /// <summary>
        /// Units events, raised through the undo manager by the units indexer.
        /// </summary>
        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> ChangingUnits;
        protected void fire_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        { ChangingUnits?.Invoke(sender, arg); }

        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> AfterChangingUnits;
        protected void fire_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        { AfterChangingUnits?.Invoke(sender, arg); }

        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> ChangedUnits;
        protected void fire_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg)
        { ChangedUnits?.Invoke(sender, arg); }

        [field: NonSerialized]
        public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled;
        protected void fire_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg)
        { ChangeUnitsCanceled?.Invoke(sender, arg); }

        #endregion Events

        #region Properties

        /// <summary>
        /// NativeMath reads this on every call. A caller can switch it, for example to Ignore,
        /// around a single call and then restore it.
        /// </summary>
        [JsonIgnore]
        public virtual IDistribution.ErrorBehavior CurrentErrorBehavior
        {
            get { return _currBehavior; }
            set { _currBehavior = value; }
        }

        /// <summary>
        /// Assigning goes through the indexer with a new UndoPack.
        /// </summary>
        public virtual string Units
        {
            get { return _units; }
            set { this[new UndoPack("")] = value; }
        }

        /// <summary>
        /// Write-only indexer keyed by the undo pack. String == compares content, so an equal text,
        /// or null replacing null, raises nothing.
        /// </summary>
        public virtual string this[IUndoPack undos]
        {
            set
            {
                if (value == Units) { return; }
                string units = Units;
                UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>(this, "Distribution", "Units",
                    ref units, value, ResetUnits, fire_ChangingUnits, fire_AfterChangingUnits,
                    fire_ChangedUnits, fire_ChangeUnitsCanceled, RaisePropertyChanged,
                    GetType().GetProperty("Units", Type.EmptyTypes), "Units",
                    Common.Undoing.UtilFuncs.BuildChangeDescription<string>("units", TypeName, Units, value),
                    ref undos, null, true);
            }
        }

        /// <summary>
        /// These flags are fixed for this base: the distribution is discrete and not invariant.
        /// </summary>
        [JsonIgnore]
        public virtual bool IsDiscrete
        { get { return true; } }

        [JsonIgnore]
        public virtual bool IsInvariant
        { get { return false; } }

        [JsonIgnore]
        public abstract bool IsUsable
        { get; }

        [JsonIgnore]
        protected UndoManager UndoManager
        {
            get { return _undoManager; }
            set { _undoManager = value; }
        }

        #endregion Properties

        #region Distribution functions

        /// <summary>The native distribution object behind this one.</summary>
        protected unsafe boost.math.poisson_distribution* BoostImpl()
        {
            return _boostImpl;
        }

        /// <summary>The native functions of the distribution, reporting errors with the current behavior.</summary>
        private unsafe BoostMath NativeMath()
        {
            // Built per call, so it always uses the current pointer and the current error
            // behavior.
            return Module1.PoissonMath(_boostImpl, CurrentErrorBehavior);
        }

        public virtual double PDF(double x) { return NativeMath().Pdf(x); }
        public virtual double CDF(double x) { return NativeMath().Cdf(x); }
        public virtual double CDF_C(double x) { return NativeMath().CdfC(x); }
        public virtual double Quantile(double p) { return NativeMath().Quantile(p); }
        public virtual double Quantile_C(double q) { return NativeMath().QuantileC(q); }
        public virtual double Hazard(double x) { return NativeMath().Hazard(x); }
        public virtual double CHF(double x) { return NativeMath().Chf(x); }
        /// <summary>
        /// Explicit interface implementation, so this method is reached only through ICDF. It does
        /// not collide with a subclass Mean property, and CoefficientOfVariation casts to ICDF to
        /// reach it.
        /// </summary>
        double ICDF.Mean() { return NativeMath().Mean(); }
        public virtual double Median() { return NativeMath().Median(); }
        public virtual double Mode() { return NativeMath().Mode(); }
        public virtual double Variance() { return NativeMath().Variance(); }
        public virtual double StandardDeviation() { return NativeMath().StandardDeviation(); }
        public virtual double Skewness() { return NativeMath().Skewness(); }
        public virtual double Kurtosis() { return NativeMath().Kurtosis(); }
        public virtual double KurtosisExcess() { return NativeMath().KurtosisExcess(); }

        /// <summary>
        /// Standard deviation divided by mean. For a Poisson the variance equals the mean, so mean
        /// 4 gives standard deviation 2 and a coefficient of 0.5.
        /// </summary>
        public virtual double CoefficientOfVariation() { return StandardDeviation() / ((ICDF)this).Mean(); }

        public virtual Pair<double, double> Support() { return NativeMath().Support(); }

        public virtual Pair<double, double> Range() { return NativeMath().Range(); }

        /// <summary>
        /// By default the display range is the support. Subclasses may override it.
        /// </summary>
        public virtual Pair<double, double> PreferredDisplayRange()
        { return Support(); }

        public virtual IReadOnlyList<Pair<double, double>> CriticalPoints()
        { return EMPTY_CRIT_PTS; }

        #endregion Distribution functions

        #region Random variates

        public abstract double NextRandom(IRandomNumberGenerator gen);

        public abstract IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen);

        /// <summary>
        /// Draws with no shift, that is, a location of 0.
        /// </summary>
        protected unsafe double NextVariate(boost.random.poisson_distribution* rng, IRandomNumberGenerator gen)
        {
            return NextVariate(rng, gen, 0.0);
        }

        /// <summary>One variate of the random distribution drawn with the generator, shifted by location.</summary>
        protected unsafe double NextVariate(boost.random.poisson_distribution* rng, IRandomNumberGenerator gen, double location)
        {
            // A variate generator on the stack, as the native code makes one for a single draw.
            boost.random.poisson_generator g = new boost.random.poisson_generator { dist = *rng };
            // The distribution is copied by value into g, so drawing leaves the cached
            // distribution unchanged. The engine wrapping gen is released in finally even if the
            // draw throws.
            Module1.AllocRandomGenerator((RandomGeneratorRoot*)&g.engine, gen);
            try
            {
                // The location is added after the draw. For example, a draw of 3 with location 0.5
                // returns 3.5.
                return Module1.NextVariate(&g) + location;
            }
            finally
            {
                Module1.ReleaseEngineWrapper(&g.engine);
            }
        }

        protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.random.poisson_distribution* rng, IRandomNumberGenerator gen)
        {
            return CreateVariateGenerator(rng, gen, 0.0);
        }

        /// <summary>
        /// The returned generator keeps rng and gen, together with the location that it adds to
        /// each draw.
        /// </summary>
        protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.random.poisson_distribution* rng, IRandomNumberGenerator gen, double location)
        {
            return new BoostVariateGenerator(rng, gen, location);
        }

        #endregion Random variates

        #region Checks, strings and copies

        public abstract Log CheckDistribution(Log errLog);

        public virtual Log CheckDistribution()
        { return CheckDistribution(new Log()); }

        protected abstract void VerifyUsable();

        public override string ToString()
        { return TypeName; }

        public abstract IDistribution Clone();

        public abstract string TypeName
        { get; }

        public abstract string ToShortDetailString(string delim);

        public abstract string ToShortDetailString();

        public abstract string ToDetailString(string delim);

        public abstract string ToDetailString();

        public abstract bool Equals(IDistribution dist);

        #endregion Checks, strings and copies

        #region ISerializable Methods

        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public abstract void GetObjectData(SerializationInfo info, StreamingContext context);

        public abstract void OnDeserialization(object sender);

        #endregion ISerializable Methods

        #region Changes and disposal

        /// <summary>
        /// Deletes the current native object, then stores impl. Subclasses override this to drop
        /// caches built from the old object.
        /// </summary>
        protected virtual unsafe void Reset(boost.math.poisson_distribution* impl)
        {
            Module1.delete(_boostImpl, (ulong)sizeof(boost.math.poisson_distribution));
            _boostImpl = impl;
        }

        /// <summary>
        /// Applies the units directly with no events. It is the callback handed to the undo
        /// manager.
        /// </summary>
        protected void ResetUnits(string u)
        { _units = u; }

        /// <summary>
        /// Only explicit disposal frees the native object. The finalizer path does nothing here.
        /// </summary>
        protected virtual unsafe void Dispose(bool isDisposing)
        {
            if (isDisposing)
            {
                Module1.delete(_boostImpl, (ulong)sizeof(boost.math.poisson_distribution));
                _boostImpl = null;
            }
        }

        /// <summary>
        /// After disposing, suppresses finalization. KeepAlive keeps this object reachable until
        /// the native delete has finished.
        /// </summary>
        public void Dispose()
        { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

        #endregion Changes and disposal

        /// <summary>A generator whose every Next() is a variate of the distribution, shifted by a location.</summary>
        private class BoostVariateGenerator : IRandomNumberGenerator, IDisposable
        {
            /// <summary>
            /// Native generator owned by this wrapper. It is null after disposal.
            /// </summary>
            private unsafe boost.random.poisson_generator* _bvg;
            private double _location;

            /// <summary>
            /// The native generator is built from rng and gen when the wrapper is constructed.
            /// </summary>
            internal unsafe BoostVariateGenerator(boost.random.poisson_distribution* rng, IRandomNumberGenerator gen, double location)
            {
                _bvg = Module1.NewPoissonGenerator(rng, gen);
                _location = location;
            }

            public unsafe double Next() { return Module1.NextVariate(_bvg) + _location; }

            /// <summary>
            /// Variates have no fixed bounds to report, so Min and Max throw.
            /// </summary>
            public double Min
            { get { throw new NotSupportedException("Variate generators do not support the Min and Max functions."); } }

            public double Max
            { get { throw new NotSupportedException("Variate generators do not support the Min and Max functions."); } }

            protected virtual unsafe void Dispose(bool isDisposing)
            {
                // The null check makes a second Dispose call do nothing.
                if (isDisposing && _bvg != null)
                {
                    Module1.DeletePoissonGenerator(_bvg, 1u);
                    _bvg = null;
                }
            }

            public void Dispose()
            { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }
        }
    }
}
