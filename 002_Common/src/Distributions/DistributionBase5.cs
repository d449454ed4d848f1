/*
 * Abstract base for distributions that may wrap a native boost gamma_distribution object. It
 * supplies change events, units handling, an error-behaviour setting and native cleanup, while
 * derived classes provide sampling, checking, cloning, text output and serialization. Eight
 * private delegate fields back the parameter and units events, and each event is raised through a
 * private raise_ method wrapped by a protected fire_ method. Changing Units goes through the
 * undo-pack indexer, which hands UndoManager the old and new values, ResetUnits as the writer, and
 * the four units fire_ methods plus RaisePropertyChanged as callbacks. Reset and Dispose release
 * native state, and the nested BoostVariateGenerator exposes a native gamma generator as an
 * IRandomNumberGenerator whose samples are shifted by a location.
 */
using Common.DataManagement;
using Common.Events;
using Common.Logging;
using Common.Random;
using Common.Undoing;
using Common.Util;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Text.Json.Serialization;
using static Common.Events.UtilFuncs;

namespace Common.Distributions
{
    [Serializable]
    public abstract partial class DistributionBase5 : PropertyChangedBase, IDistribution, ISerializable, IDeserializationCallback, IDisposable
    {
        /// <summary>
        /// Backing delegates for the eight events below. They are NonSerialized, so subscribers are
        /// not written out with the distribution and the fields start null after deserialization. A
        /// null field means the event has no subscribers.
        /// </summary>
        [NonSerialized]
        private EventHandler<IDistribution, ModifyingValueEventArgs<double>> _ChangingParameter_event_;
        [NonSerialized]
        private EventHandler<IDistribution, ModifyingValueEventArgs<double>> _AfterChangingParameter_event_;
        [NonSerialized]
        private EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> _ChangedParameter_event_;
        [NonSerialized]
        private EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> _ChangeParameterCanceled_event_;
        [NonSerialized]
        private EventHandler<IDistribution, ModifyingValueEventArgs<string>> _ChangingUnits_event_;
        [NonSerialized]
        private EventHandler<IDistribution, ModifyingValueEventArgs<string>> _AfterChangingUnits_event_;
        [NonSerialized]
        private EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> _ChangedUnits_event_;
        [NonSerialized]
        private EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> _ChangeUnitsCanceled_event_;


        /// <summary>
        /// Native distribution object owned by this instance. Reset deletes the current one before
        /// storing a replacement, and the serialization constructor leaves it null.
        /// </summary>
        [NonSerialized]
        private unsafe global::boost.math.gamma_distribution* _boostImpl;


        /// <summary>
        /// Per-instance undo manager, not serialized. Both constructors create a new one, so a
        /// deserialized instance does not share a manager with the instance it was saved from.
        /// </summary>
        [NonSerialized]
        private DataManagement.UndoManager _undoManager;

        /// <summary>
        /// Not serialized. Both constructors start it at Throw, so deserialized instances also
        /// begin at Throw whatever the saved instance used.
        /// </summary>
        [NonSerialized]
        private IDistribution.ErrorBehavior _currBehavior;


        /// <summary>
        /// Units text. ResetUnits writes it directly, and that method is the writer handed to the
        /// undo manager when Units changes.
        /// </summary>
        private string _units;

        public abstract double NextRandom(global::Common.Random.IRandomNumberGenerator gen);

        public abstract Log CheckDistribution(Log errLog);

        [JsonIgnore]
        public abstract bool IsUsable
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get;
        }

        public abstract IDistribution Clone();

        public abstract string TypeName { get; }

        public abstract IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen);

        public abstract string ToShortDetailString(string delim);

        public abstract string ToShortDetailString();

        public abstract string ToDetailString(string delim);

        public abstract string ToDetailString();
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public abstract void GetObjectData(SerializationInfo info, StreamingContext context);

        public abstract void OnDeserialization(object sender);

        protected abstract void VerifyUsable();

        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool Equals(IDistribution dist);

        /// <summary>
        /// Subscribing combines the handler into the field's invocation list, and unsubscribing
        /// removes its last occurrence. Removing a handler that was never added leaves the list
        /// unchanged, and removing the only one sets the field back to null. GC.KeepAlive keeps
        /// this instance reachable until the accessor finishes.
        /// </summary>
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter
        {
            add
            {
                _ChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Combine(_ChangingParameter_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _ChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Remove(_ChangingParameter_event_, value);
                GC.KeepAlive(this);

            }
        }

        /// <summary>
        /// Invokes every subscribed handler in subscription order and does nothing when the field
        /// holds no handlers. A handler that throws stops the handlers after it, and the exception
        /// reaches the caller.
        /// </summary>
        [SpecialName]
        private void raise_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        {
            if (!global::Module1.IsNullReference(this._ChangingParameter_event_))
            {
                this._ChangingParameter_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        /// <summary>
        /// Protected entry point through which derived classes raise ChangingParameter. Its
        /// signature matches EventHandler, so it can also be passed as a delegate, as the units
        /// path does with its own fire_ methods.
        /// </summary>
        protected void fire_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        {
            raise_ChangingParameter(sender, arg);
        }

        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter
        {
            add
            {
                _AfterChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Combine(_AfterChangingParameter_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _AfterChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Remove(_AfterChangingParameter_event_, value);
                GC.KeepAlive(this);

            }
        }

        [SpecialName]
        private void raise_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        {
            if (!global::Module1.IsNullReference(this._AfterChangingParameter_event_))
            {
                this._AfterChangingParameter_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        protected void fire_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
        {
            raise_AfterChangingParameter(sender, arg);
        }

        /// <summary>
        /// Its argument type carries undo data alongside the changed value, unlike the
        /// ChangingParameter and AfterChangingParameter arguments.
        /// </summary>
        public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter
        {
            add
            {
                _ChangedParameter_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>>)System.Delegate.Combine(_ChangedParameter_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _ChangedParameter_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>>)System.Delegate.Remove(_ChangedParameter_event_, value);
                GC.KeepAlive(this);

            }
        }

        [SpecialName]
        private void raise_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            if (!global::Module1.IsNullReference(this._ChangedParameter_event_))
            {
                this._ChangedParameter_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        protected void fire_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            raise_ChangedParameter(sender, arg);
        }

        public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled
        {
            add
            {
                _ChangeParameterCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>>)System.Delegate.Combine(_ChangeParameterCanceled_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _ChangeParameterCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>>)System.Delegate.Remove(_ChangeParameterCanceled_event_, value);
                GC.KeepAlive(this);

            }
        }

        [SpecialName]
        private void raise_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg)
        {
            if (!global::Module1.IsNullReference(this._ChangeParameterCanceled_event_))
            {
                this._ChangeParameterCanceled_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        protected void fire_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg)
        {
            raise_ChangeParameterCanceled(sender, arg);
        }

        /// <summary>
        /// The four units events mirror the parameter events but carry string values. The undo-pack
        /// indexer hands their fire_ methods to UndoManager instead of calling them itself.
        /// </summary>
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<string>> ChangingUnits
        {
            add
            {
                _ChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Combine(_ChangingUnits_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _ChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Remove(_ChangingUnits_event_, value);
                GC.KeepAlive(this);

            }
        }

        [SpecialName]
        private void raise_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        {
            if (!global::Module1.IsNullReference(this._ChangingUnits_event_))
            {
                this._ChangingUnits_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        protected void fire_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        {
            raise_ChangingUnits(sender, arg);
        }

        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<string>> AfterChangingUnits
        {
            add
            {
                _AfterChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Combine(_AfterChangingUnits_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _AfterChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Remove(_AfterChangingUnits_event_, value);
                GC.KeepAlive(this);

            }
        }

        [SpecialName]
        private void raise_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        {
            if (!global::Module1.IsNullReference(this._AfterChangingUnits_event_))
            {
                this._AfterChangingUnits_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        protected void fire_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
        {
            raise_AfterChangingUnits(sender, arg);
        }

        public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> ChangedUnits
        {
            add
            {
                _ChangedUnits_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>>)System.Delegate.Combine(_ChangedUnits_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _ChangedUnits_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>>)System.Delegate.Remove(_ChangedUnits_event_, value);
                GC.KeepAlive(this);

            }
        }

        [SpecialName]
        private void raise_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg)
        {
            if (!global::Module1.IsNullReference(this._ChangedUnits_event_))
            {
                this._ChangedUnits_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        protected void fire_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg)
        {
            raise_ChangedUnits(sender, arg);
        }

        public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled
        {
            add
            {
                _ChangeUnitsCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>>)System.Delegate.Combine(_ChangeUnitsCanceled_event_, value);
                GC.KeepAlive(this);

            }
            remove
            {
                _ChangeUnitsCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>>)System.Delegate.Remove(_ChangeUnitsCanceled_event_, value);
                GC.KeepAlive(this);

            }
        }

        [SpecialName]
        private void raise_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg)
        {
            if (!global::Module1.IsNullReference(this._ChangeUnitsCanceled_event_))
            {
                this._ChangeUnitsCanceled_event_.Invoke(sender, arg);
            }
            GC.KeepAlive(this);

        }

        protected void fire_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg)
        {
            raise_ChangeUnitsCanceled(sender, arg);
        }

        /// <summary>
        /// Only stored here. Setting it raises no events and records no undo step.
        /// </summary>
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

        /// <summary>
        /// Defaults to the distribution's full support from Support(). Derived classes may override
        /// it to return a different range.
        /// </summary>
        public virtual Pair<double, double> PreferredDisplayRange()
        {
            return Support();
        }

        /// <summary>
        /// A single list shared by every instance that does not override CriticalPoints, so it must
        /// stay empty.
        /// </summary>
        [NonSerialized]
        private static List<Pair<double, double>> EMPTY_CRIT_PTS = new List<Pair<double, double>>();

        /// <summary>
        /// Default of no critical points. Every instance returns the same shared list as a
        /// read-only view.
        /// </summary>
        public virtual IReadOnlyList<Pair<double, double>> CriticalPoints()
        {
            return EMPTY_CRIT_PTS;
        }

        /// <summary>
        /// Checks into a new Log and returns whatever the abstract overload returns.
        /// </summary>
        public virtual Log CheckDistribution()
        {
            return CheckDistribution(new Log());
        }

        public virtual string Units
        {
            get
            {
                return _units;
            }
            // Wraps a plain assignment in a fresh UndoPack and forwards it to the indexer. A
            // simple property set therefore still goes through the undo manager.
            set { this[new UndoPack("")] = value; }
        }

        /// <summary>
        /// Set-only indexer keyed by an undo pack. It lets a caller choose the pack that a units
        /// change is passed along with.
        /// </summary>
        public virtual string this[IUndoPack undos]
        {
            set
            {
                // Equal text is a no-op: no events fire, UndoManager is not called, and no
                // PropertyChanged is raised. The comparison is string equality, so null equals
                // null.
                if (value == Units)
                {
                    GC.KeepAlive(this);
                }
                else
                {
                    // The old value is captured before the call because the manager receives it by
                    // ref.
                    string oldValue = Units;
                    // Passes the owner, the category and property names, the old and new values,
                    // ResetUnits as the field writer, the Changing, AfterChanging, Changed and
                    // Canceled firers, RaisePropertyChanged, the Units PropertyInfo, and a
                    // description built from TypeName and the old and new units. Units is read
                    // before the write, so the description holds the old value. The undos argument
                    // is passed by ref, so the manager may replace the caller's pack.
                    UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>(this, "Distribution", "Units", ref oldValue, value, new Util.UtilFuncs.UnarySub<string>(ResetUnits), new EventHandler<IDistribution, ModifyingValueEventArgs<string>>(fire_ChangingUnits), new EventHandler<IDistribution, ModifyingValueEventArgs<string>>(fire_AfterChangingUnits), new EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>>(fire_ChangedUnits), new EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>>(fire_ChangeUnitsCanceled), new Util.UtilFuncs.UnarySub<string>(base.RaisePropertyChanged), this.GetType().GetProperty("Units", Type.EmptyTypes), "Units", Undoing.UtilFuncs.BuildChangeDescription("units", TypeName, Units, value), ref undos, null, true);
                    GC.KeepAlive(this);
                }
            }
        }

        /// <summary>
        /// Continuous by default; derived classes may override this.
        /// </summary>
        [JsonIgnore]
        public virtual bool IsDiscrete
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return false;
            }
        }

        [JsonIgnore]
        public virtual bool IsInvariant
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get;
        }

        /// <summary>
        /// Prints only the type name, so two instances with different parameters print the same
        /// text.
        /// </summary>
        public override string ToString()
        {
            return TypeName;
        }

        /// <summary>
        /// Protected so derived classes work with the same manager that the Units indexer uses.
        /// </summary>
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
        /// Takes ownership of impl. The held object is deleted before the new pointer is stored, so
        /// impl must never be the pointer already held, because that object would already be freed.
        /// </summary>
        protected virtual unsafe void Reset(boost.math.gamma_distribution* impl)
        {
            global::Module1.delete(_boostImpl, 16ul);
            _boostImpl = impl;
        }

        /// <summary>
        /// Samples with no shift by calling the overload with location 0.0.
        /// </summary>
        protected unsafe double NextGammaVariate(gamma_rng* rng, IRandomNumberGenerator gen)
        {
            return NextGammaVariate(rng, gen, 0.0);
        }

        /// <summary>
        /// Builds a generator with no shift by calling the overload with location 0.0.
        /// </summary>
        protected unsafe IRandomNumberGenerator CreateVariateGenerator(gamma_rng* rng, IRandomNumberGenerator gen)
        {
            return CreateVariateGenerator(rng, gen, 0.0);
        }

        /// <summary>
        /// Wraps rng in a BoostVariateGenerator that adds location to each native sample. For
        /// example, a location of 2.0 turns a raw sample of 0.7 into 2.7.
        /// </summary>
        protected unsafe IRandomNumberGenerator CreateVariateGenerator(gamma_rng* rng, IRandomNumberGenerator gen, double location)
        {
            return new BoostVariateGenerator(rng, gen, location);
        }

        /// <summary>
        /// Raw writer with no events and no undo step. It is the callback handed to the undo
        /// manager by the units indexer.
        /// </summary>
        protected void ResetUnits(string u)
        {
            _units = u;
        }

        /// <summary>
        /// Serialization constructor. It reads nothing from info, leaves native state null, and
        /// sets a new undo manager and Throw behaviour.
        /// </summary>
        protected unsafe DistributionBase5(SerializationInfo info, ValueType context)
        {
            _boostImpl = null;
            _undoManager = new UndoManager();
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }

        /// <summary>
        /// Takes ownership of impl, which Reset deletes when it is replaced.
        /// </summary>
        protected unsafe DistributionBase5(boost.math.gamma_distribution* impl)
        {
            _boostImpl = impl;
            //The undo manager isn't part of the state that needs to be serialized.
            _undoManager = new UndoManager();
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }

        /// <summary>
        /// Native cleanup runs only on the disposing path, through DestroyImpl.
        /// </summary>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {

                if (disposing)
                {
                    DestroyImpl();
                }

        }

        public void Dispose()
        {
            Dispose(true);
            // Cleanup is already done, so the runtime is told not to run this object's finalizer.
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        private partial class BoostVariateGenerator : IRandomNumberGenerator, IDisposable
        {
            /// <summary>
            /// Native gamma generator owned by this wrapper and deleted by DestroyGenerator.
            /// _location is added to every sample.
            /// </summary>
            private unsafe boost.random.gamma_generator* _generator;
            private double _location;

            /// <summary>
            /// Draws one native sample and adds _location to it.
            /// </summary>
            public unsafe double Next()
            {
                return global::Module1.SampleVariate(_generator) + _location;
            }

            /// <summary>
            /// Call-style form that returns the same result as Next.
            /// </summary>
            [SpecialName]
            public virtual double op_FunctionCall()
            {
                return Next();
            }

            /// <summary>
            /// These generators have no bounds to report, so Min and Max always throw
            /// NotSupportedException.
            /// </summary>
            public double Min
            {
                get
                {
                    throw new NotSupportedException("Variate generators do not support the Min and Max functions.");
                }
            }

            public double Max
            {
                get
                {
                    throw new NotSupportedException("Variate generators do not support the Min and Max functions.");
                }
            }

            private unsafe void DestroyGenerator()
            {
                // The pointer is set to null after deletion, so a second Dispose skips the delete
                // instead of freeing the generator twice.
                if (_generator != null)
                {
                    global::Module1.DeleteGammaGenerator(_generator, 1u);
                    _generator = null;
                }
                GC.KeepAlive(this);
            }

            /// <summary>
            /// Like the outer class, this releases the native generator only when disposing is
            /// true.
            /// </summary>
            protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
            {

                    if (disposing)
                    {
                        DestroyGenerator();
                    }

            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
                GC.KeepAlive(this);
            }
        }
    }
}
