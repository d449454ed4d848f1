/*
 * Abstract base for a real-valued distribution that owns a pointer to a native triangular
 * distribution and leaves sampling, validation, formatting and serialization to subclasses.
 * Subclasses either pass the native object to the constructor or, after deserialization, attach
 * one through Reset. Reset frees the previously held object before storing the new one. Units
 * changes go from the Units setter through the undo-pack indexer into the UndoManager, which
 * applies the value with ResetUnits and raises events through the fire_ helpers. Random variates
 * come from BoostVariateGenerator wrappers, which must be disposed separately from the
 * distribution itself.
 */
using System;
using System.Collections.Generic;
using System.Text.Json.Serialization;
using System.Runtime.Serialization;
using System.Security.Permissions;

using Common.Util;
using Common.DataManagement;
using Common.Events;
using Common.Undoing;
using Common.Logging;
using Common.Random;
using static Common.Events.UtilFuncs;

namespace Common.Distributions
{
    // An unmanaged real-valued distribution.
    [Serializable]
    public abstract unsafe partial class DistributionBase7 : PropertyChangedBase, IDistribution, ISerializable, IDeserializationCallback, IDisposable
    {
        /// <summary>
        /// One shared empty list is returned by the default CriticalPoints, so no list is allocated
        /// per call.
        /// </summary>
        [NonSerialized]
        static private List<Pair<double,double>> EMPTY_CRIT_PTS = new List<Pair<double, double>>();
        #region Events

        /// <summary>
        /// Every event field is NonSerialized, so subscribers are not written out and a
        /// deserialized instance starts with no handlers.
        /// </summary>
        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter;
        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter;
        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter;
        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled;

        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<string>> ChangingUnits;
        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<string>> AfterChangingUnits;
        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> ChangedUnits;
        [field: NonSerialized]
        public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled;

        /// <summary>
        /// Each fire_ helper uses a null-conditional invoke, so raising an event with no
        /// subscribers does nothing; these are the callbacks handed to the undo manager.
        /// </summary>
        protected void fire_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        {
            ChangingParameter?.Invoke(sender, arg);
        }

        protected void fire_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        {
            AfterChangingParameter?.Invoke(sender, arg);
        }

        protected void fire_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            ChangedParameter?.Invoke(sender, arg);
        }

        protected void fire_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg)
        {
            ChangeParameterCanceled?.Invoke(sender, arg);
        }

        protected void fire_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        {
            ChangingUnits?.Invoke(sender, arg);
        }

        protected void fire_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        {
            AfterChangingUnits?.Invoke(sender, arg);
        }

        protected void fire_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg)
        {
            ChangedUnits?.Invoke(sender, arg);
        }

        protected void fire_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg)
        {
            ChangeUnitsCanceled?.Invoke(sender, arg);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Not serialized; both constructors create a fresh UndoManager, so undo history does not
        /// survive a serialization round trip.
        /// </summary>
        [NonSerialized]
        DataManagement.UndoManager _undoManager;
        [JsonIgnore]
        protected UndoManager UndoManager
        {
            get
            {
                return _undoManager;
            }
            set
            {
                _undoManager = value;
            }
        }

        /// <summary>
        /// Defaults to Throw and is reset to Throw by both constructors, since the field is not
        /// serialized.
        /// </summary>
        [NonSerialized]
        IDistribution.ErrorBehavior _currBehavior = IDistribution.ErrorBehavior.Throw;
        [JsonIgnore]
        public virtual IDistribution.ErrorBehavior CurrentErrorBehavior
        {
            get
            {
                return _currBehavior;
            }
            set
            {
                _currBehavior = value;
            }
        }

        #endregion

        #region Public Methods
        /// <summary>
        /// The default display range is whatever Support() returns; subclasses can override it to
        /// narrow or widen the plotted range.
        /// </summary>
        public virtual Pair<double,double> PreferredDisplayRange()
        {
            return Support();
        }

        public virtual IReadOnlyList<Pair<double, double>> CriticalPoints()
        {
            return EMPTY_CRIT_PTS;
        }

        /// <summary>
        /// Creates a new empty Log, lets the abstract overload append its findings, and returns
        /// that same log.
        /// </summary>
        public virtual Log CheckDistribution()
        {
            return CheckDistribution(new Log());
        }

        public abstract double NextRandom(IRandomNumberGenerator gen);

        public abstract Log CheckDistribution(Log errLog);

        #endregion

        #region Abstract Definitions

        [JsonIgnore]
        public abstract bool IsUsable { get; }

        public abstract IDistribution Clone();

        public abstract string ToShortDetailString(string delim);

        public abstract string ToShortDetailString();

        public abstract string ToDetailString(string delim);

        public abstract string ToDetailString();

        protected abstract void VerifyUsable();

        public abstract bool Equals(IDistribution dist);

        #endregion

        #region Public Properties
        string _units;
        /// <summary>
        /// Setting Units builds a new UndoPack with an empty string and routes through the indexer,
        /// so a plain assignment is still recorded as an undoable change.
        /// </summary>
        public virtual string Units { get { return _units; } set { this[new UndoPack("")] = value; } }
        public virtual string this[IUndoPack undos]
        {
            set
            {
                // Assigning the current value returns early, so no undo entry is recorded and no
                // events are raised.
                if (value == Units)
                    return;
                // Copied into a local because the undo call takes the old value by ref.
                string units = Units;
                // Changes go through the undo manager, which calls
                // ResetUnits to apply or revert a value and raises the units events around it. The
                // description is built while Units still holds the old value.
                UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>(this, "Distribution", nameof(Units),
                    ref units, value, ResetUnits, fire_ChangingUnits, fire_AfterChangingUnits, fire_ChangedUnits, fire_ChangeUnitsCanceled, RaisePropertyChanged, this.GetType().GetProperty(nameof(Units), Type.EmptyTypes), nameof(Units), Undoing.UtilFuncs.BuildChangeDescription("units", TypeName, Units, value), ref undos, null, true);
            }
        }

        /// <summary>
        /// The base reports a continuous distribution; discrete subclasses override this.
        /// </summary>
        [JsonIgnore]
        public virtual bool IsDiscrete { get { return false; } }

        /// <summary>
        /// Get-only with no assignment here, so it reads false unless a subclass overrides it.
        /// </summary>
        [JsonIgnore]
        public virtual bool IsInvariant { get; }
        public abstract string TypeName { get; }
        public override string ToString()
        {
            return TypeName;
        }

        /// <summary>
        /// Native object owned by this instance; not serialized, so it is null after
        /// deserialization until Reset supplies one.
        /// </summary>
        [NonSerialized]
        private unsafe boost.math.triangular_distribution* _boostImpl = null;

        /// <summary>
        /// Hands the current pointer to Module1.delete before storing the new one, so the caller
        /// passes ownership of impl to this instance and must not free it.
        /// </summary>
        protected virtual unsafe void Reset(boost.math.triangular_distribution* impl)
        {
            Module1.delete(_boostImpl, 24ul);
            _boostImpl = impl;
        }

        public abstract IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen);

        /// <summary>
        /// Forwards to the three-argument overload with a location of 0, so the variate is not
        /// shifted.
        /// </summary>
        protected unsafe double NextVariate(boost.random.triangle_distribution* rng, IRandomNumberGenerator gen)
        {
            return NextVariate(rng, gen, 0);
        }

        /// <summary>
        /// Same as the three-argument form with location 0.
        /// </summary>
        protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.random.triangle_distribution* rng, IRandomNumberGenerator gen)
        {
            return CreateVariateGenerator(rng, gen, 0);
        }

        /// <summary>
        /// The returned generator wraps the native generator; the caller should dispose it to
        /// release the native handle.
        /// </summary>
        protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.random.triangle_distribution* rng, IRandomNumberGenerator gen, double location)
        {
            return new BoostVariateGenerator(rng, gen, location);
        }

        private partial class BoostVariateGenerator : IRandomNumberGenerator, IDisposable
        {
            unsafe boost.random.triangle_generator* _bvg;
            double _location;

            public unsafe double Next()
            {
                // Each draw is shifted by the stored location: a native variate of 1.5 with
                // location 10 returns 11.5.
                return Module1.NextVariate(_bvg) + _location;
            }

            /// <summary>
            /// Lets the generator be called like a function; it returns the same value as Next.
            /// </summary>
            [System.Runtime.CompilerServices.SpecialName]
            public virtual double op_FunctionCall()
            {
                return Next();
            }

            /// <summary>
            /// A variate generator has no fixed range to report, so Min and Max throw.
            /// </summary>
            public double Min => throw new NotSupportedException("Variate generators do not support the Min and Max functions.");

            public double Max => throw new NotSupportedException("Variate generators do not support the Min and Max functions.");

            unsafe void DisposeHandles()
            {
                // The pointer is set to null after deletion, so a second dispose skips the native
                // call.
                if (_bvg != null)
                {
                    Module1.DeleteTriangularGenerator(_bvg, 1u);
                    _bvg = null;
                }
            }

            protected virtual void Dispose(bool disposing)
            {
                // The native handle is released only on the explicit Dispose path; a call with
                // disposing false does nothing.
                if (disposing)
                    DisposeHandles();
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }
        }

        /// <summary>
        /// Writes the backing field directly, without undo or events; the undo manager calls it to
        /// apply or revert a units value.
        /// </summary>
        protected void ResetUnits(string u)
        {
            _units = u;
        }

        #endregion

        #region Serialization
        /// <summary>
        /// The LinkDemand requires immediate callers to hold the serialization formatter
        /// permission.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public abstract void GetObjectData(SerializationInfo info, StreamingContext context);

        public abstract void OnDeserialization(Object sender);
        #endregion

        #region IDisposable
        /// <summary>
        /// Deserialization constructor: restores the non-serialized fields to their defaults,
        /// leaving no native object attached.
        /// </summary>
        protected unsafe DistributionBase7(SerializationInfo info, StreamingContext context)
        {
            _boostImpl = null;
            _undoManager = new UndoManager();
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }

        /// <summary>
        /// Takes ownership of impl, which Reset later frees when it is replaced.
        /// </summary>
        protected unsafe DistributionBase7(boost.math.triangular_distribution* impl)
        {
            _boostImpl = impl;
            _undoManager = new UndoManager();
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }

        protected virtual void Dispose(bool disposing)
        {
            // releaseUnmanaged runs only when disposing is true.
            if (disposing)
                releaseUnmanaged();
        }

        public void Dispose()
        {
            Dispose(true);
            // Suppresses finalization because disposal has already run.
            GC.SuppressFinalize(this);
        }

        #endregion
    }

}
