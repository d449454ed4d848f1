using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using Common.Logging;
using Common.Util;
using Common.Curves;
using Common.Exceptions;
using Common.Undoing;
using Common.Events;
using Common.DataManagement;
using static Common.Util.UtilFuncs;
using static Common.Events.UtilFuncs;
using static Common.Logging.UtilFuncs;
using static Common.Undoing.UtilFuncs;
using static Module1;

namespace Common.Distributions {
    /// <summary>
    /// Abstract base class for common part of distribution curves
    /// </summary>
    /// <remarks>
    /// Most of the derived types should not have any state except the Distribution parameter.
    /// </remarks>
    public abstract class DistributionCurve : PropertyChangedBase, ICurve {
        #region Abstract Methods
        /// <summary>
        /// Return the name of the type
        /// </summary>
        public abstract string TypeName { get; }
        /// <summary>
        /// Return the value of the curve at the specified value
        /// </summary>
        /// <param name="atVal">Value to compute the curve at</param>
        /// <returns>Value of the curve at the passed in value</returns>
        public abstract double Sample(double atVal);
        /// <summary>
        /// Create a duplicate of this curve
        /// </summary>
        public abstract ICurve Clone();
        #endregion
        #region ICurve Properties

        #region ChangingLowerBound Event
        /// <summary>
        /// Handler lists are excluded from serialization, so a deserialized curve starts with no
        /// subscribers.
        /// </summary>
        [field: NonSerialized]
        private EventHandler<ICurve, ModifyingValueEventArgs<double>>? _ChangingLowerBound_event_;
        /// <summary>
        /// Triggered when the lower bound of the distribution is about to be changed
        /// </summary>
        /// <remarks>
        /// Not actually used because this wrapper for distributions doesn't actually change
        /// the lower bound of the distribution.
        /// </remarks>
        public virtual event EventHandler<ICurve, ModifyingValueEventArgs<double>> ChangingLowerBound {
            add {
                // Delegate.Combine treats a null list as empty. The first handler added becomes
                // the whole list.
                _ChangingLowerBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                                            System.Delegate.Combine(_ChangingLowerBound_event_, value);
                // GC.KeepAlive keeps this instance reachable until this point. The same call
                // closes every accessor and raise method in this class.
                GC.KeepAlive(this);
            }
            remove {
                // Delegate.Remove returns null when the last handler is removed. Removing a
                // handler that was never added leaves the list unchanged.
                _ChangingLowerBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                            System.Delegate.Remove(_ChangingLowerBound_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangingLowerBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            // The null check avoids invoking the field when no handler is attached. Handlers run
            // in the order they were added, on the calling thread.
            if (!IsNullReference(_ChangingLowerBound_event_))
                _ChangingLowerBound_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangingLowerBound.
        /// </summary>
        protected void fire_ChangingLowerBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            // Derived classes raise the event through this method because the backing field is
            // private.
            raise_ChangingLowerBound(sender, arg);
        }

        #endregion
        #region AfterChangingLowerBound Event

        [field: NonSerialized]
        private EventHandler<ICurve, ModifyingValueEventArgs<double>>? _AfterChangingLowerBound_event_;
        /// <summary>
        /// Triggered after the lower bound of the distribution has been changed.
        /// </summary>
        /// <remarks>
        /// Not actually used because this wrapper for distributions doesn't actually change
        /// the lower bound of the distribution.
        /// </remarks>
        public virtual event EventHandler<ICurve, ModifyingValueEventArgs<double>> AfterChangingLowerBound {
            add {
                _AfterChangingLowerBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                                            System.Delegate.Combine(_AfterChangingLowerBound_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _AfterChangingLowerBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                            System.Delegate.Remove(_AfterChangingLowerBound_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_AfterChangingLowerBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            if (!IsNullReference(_AfterChangingLowerBound_event_))
                _AfterChangingLowerBound_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event AfterChangingLowerBound.
        /// </summary>
        protected void fire_AfterChangingLowerBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            raise_AfterChangingLowerBound(sender, arg);
        }

        #endregion
        #region ChangedLowerBound Event

        [field: NonSerialized]
        private EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>>? _ChangedLowerBound_event_;
        /// <summary>
        /// Triggered after the lower bound of the distribution has been changed
        /// </summary>
        /// <remarks>
        /// Not actually used because this wrapper for distributions doesn't actually change
        /// the lower bound of the distribution.
        /// </remarks>
        public virtual event EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>> ChangedLowerBound {
            add {
                _ChangedLowerBound_event_ = (EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>>)
                                            System.Delegate.Combine(_ChangedLowerBound_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangedLowerBound_event_ = (EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>>)
                            System.Delegate.Remove(_ChangedLowerBound_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangedLowerBound(ICurve sender, ModifiedValueWithUndoEventArgs<double> arg) {
            if (!IsNullReference(_ChangedLowerBound_event_))
                _ChangedLowerBound_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangedLowerBound.
        /// </summary>
        protected void fire_ChangedLowerBound(ICurve sender, ModifiedValueWithUndoEventArgs<double> arg) {
            raise_ChangedLowerBound(sender, arg);
        }

        #endregion
        #region ChangeLowerBoundCanceled Event
        /// <summary>
        /// Listed for ICurve. It is never raised here because bound changes throw before any
        /// cancelable step.
        /// </summary>
        [field: NonSerialized]
        private EventHandler<ICurve, ModifyValueCanceledEventArgs<double>>? _ChangeLowerBoundCanceled_event_;
        /// <summary>
        /// Triggered when an attempt to change the lower bound of the distribution has been canceled
        /// </summary>
        public virtual event EventHandler<ICurve, ModifyValueCanceledEventArgs<double>> ChangeLowerBoundCanceled {
            add {
                _ChangeLowerBoundCanceled_event_ = (EventHandler<ICurve, ModifyValueCanceledEventArgs<double>>)
                                            System.Delegate.Combine(_ChangeLowerBoundCanceled_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangeLowerBoundCanceled_event_ = (EventHandler<ICurve, ModifyValueCanceledEventArgs<double>>)
                            System.Delegate.Remove(_ChangeLowerBoundCanceled_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangeLowerBoundCanceled(ICurve sender, ModifyValueCanceledEventArgs<double> arg) {
            if (!IsNullReference(_ChangeLowerBoundCanceled_event_))
                _ChangeLowerBoundCanceled_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangeLowerBoundCanceled.
        /// </summary>
        protected void fire_ChangeLowerBoundCanceled(ICurve sender, ModifyValueCanceledEventArgs<double> arg) {
            raise_ChangeLowerBoundCanceled(sender, arg);
        }
        #endregion
        #region ChangingUpperBound Event

        [field: NonSerialized]
        private EventHandler<ICurve, ModifyingValueEventArgs<double>>? _ChangingUpperBound_event_;
        /// <summary>
        /// Triggered when the upper bound of the distribution is about to be changed
        /// </summary>
        /// <remarks>
        /// Not actually used because this wrapper for distributions doesn't actually change
        /// the upper bound of the distribution.
        /// </remarks>
        public virtual event EventHandler<ICurve, ModifyingValueEventArgs<double>> ChangingUpperBound {
            add {
                _ChangingUpperBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                                            System.Delegate.Combine(_ChangingUpperBound_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangingUpperBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                            System.Delegate.Remove(_ChangingUpperBound_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangingUpperBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            if (!IsNullReference(_ChangingUpperBound_event_))
                _ChangingUpperBound_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangingUpperBound.
        /// </summary>
        protected void fire_ChangingUpperBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            raise_ChangingUpperBound(sender, arg);
        }

        #endregion
        #region AfterChangingUpperBound Event

        [field: NonSerialized]
        private EventHandler<ICurve, ModifyingValueEventArgs<double>>? _AfterChangingUpperBound_event_;
        /// <summary>
        /// Triggered after the upper bound of the distribution has been changed.
        /// </summary>
        /// <remarks>
        /// Not actually used because this wrapper for distributions doesn't actually change
        /// the upper bound of the distribution.
        /// </remarks>
        public virtual event EventHandler<ICurve, ModifyingValueEventArgs<double>> AfterChangingUpperBound {
            add {
                _AfterChangingUpperBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                                            System.Delegate.Combine(_AfterChangingUpperBound_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _AfterChangingUpperBound_event_ = (EventHandler<ICurve, ModifyingValueEventArgs<double>>)
                            System.Delegate.Remove(_AfterChangingUpperBound_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_AfterChangingUpperBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            if (!IsNullReference(_AfterChangingUpperBound_event_))
                _AfterChangingUpperBound_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event AfterChangingUpperBound.
        /// </summary>
        protected void fire_AfterChangingUpperBound(ICurve sender, ModifyingValueEventArgs<double> arg) {
            raise_AfterChangingUpperBound(sender, arg);
        }

        #endregion
        #region ChangedUpperBound Event

        [field: NonSerialized]
        private EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>>? _ChangedUpperBound_event_;
        /// <summary>
        /// Triggered after the upper bound of the distribution has been changed
        /// </summary>
        /// <remarks>
        /// Not actually used because this wrapper for distributions doesn't actually change
        /// the upper bound of the distribution.
        /// </remarks>
        public virtual event EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>> ChangedUpperBound {
            add {
                _ChangedUpperBound_event_ = (EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>>)
                                            System.Delegate.Combine(_ChangedUpperBound_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangedUpperBound_event_ = (EventHandler<ICurve, ModifiedValueWithUndoEventArgs<double>>)
                            System.Delegate.Remove(_ChangedUpperBound_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangedUpperBound(ICurve sender, ModifiedValueWithUndoEventArgs<double> arg) {
            if (!IsNullReference(_ChangedUpperBound_event_))
                _ChangedUpperBound_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangedUpperBound.
        /// </summary>
        protected void fire_ChangedUpperBound(ICurve sender, ModifiedValueWithUndoEventArgs<double> arg) {
            raise_ChangedUpperBound(sender, arg);
        }

        #endregion
        #region ChangeUpperBoundCanceled Event
        /// <summary>
        /// As with the lower bound, this is never raised from this class, because the upper-bound
        /// setters throw.
        /// </summary>
        [field: NonSerialized]
        private EventHandler<ICurve, ModifyValueCanceledEventArgs<double>>? _ChangeUpperBoundCanceled_event_;
        /// <summary>
        /// Triggered when an attempt to change the upper bound of the distribution has been canceled
        /// </summary>
        public virtual event EventHandler<ICurve, ModifyValueCanceledEventArgs<double>> ChangeUpperBoundCanceled {
            add {
                _ChangeUpperBoundCanceled_event_ = (EventHandler<ICurve, ModifyValueCanceledEventArgs<double>>)
                                            System.Delegate.Combine(_ChangeUpperBoundCanceled_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangeUpperBoundCanceled_event_ = (EventHandler<ICurve, ModifyValueCanceledEventArgs<double>>)
                            System.Delegate.Remove(_ChangeUpperBoundCanceled_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangeUpperBoundCanceled(ICurve sender, ModifyValueCanceledEventArgs<double> arg) {
            if (!IsNullReference(_ChangeUpperBoundCanceled_event_))
                _ChangeUpperBoundCanceled_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangeUpperBoundCanceled.
        /// </summary>
        protected void fire_ChangeUpperBoundCanceled(ICurve sender, ModifyValueCanceledEventArgs<double> arg) {
            raise_ChangeUpperBoundCanceled(sender, arg);
        }
        #endregion
        #endregion
        #region IDistributionCurve Properties

        #region ChangingDistribution Event

        /// <summary>
        /// The distribution events use DistributionCurve as the sender type. They are not virtual,
        /// unlike the bound events declared for ICurve.
        /// </summary>
        [field: NonSerialized]
        private EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>>? _ChangingDistribution_event_;
        /// <summary>
        /// Triggered when the distribution is about to be changed.
        /// </summary>
        public event EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>> ChangingDistribution {
            add {
                _ChangingDistribution_event_ = (EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>>)
                                            System.Delegate.Combine(_ChangingDistribution_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangingDistribution_event_ = (EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>>)
                            System.Delegate.Remove(_ChangingDistribution_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangingDistribution(DistributionCurve sender, ModifyingValueEventArgs<IDistribution> arg) {
            if (!IsNullReference(_ChangingDistribution_event_))
                _ChangingDistribution_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangingDistribution.
        /// </summary>
        protected void fire_ChangingDistribution(DistributionCurve sender, ModifyingValueEventArgs<IDistribution> arg) {
            raise_ChangingDistribution(sender, arg);
        }

        #endregion
        #region AfterChangingDistribution Event

        [field: NonSerialized]
        private EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>>? _AfterChangingDistribution_event_;
        /// <summary>
        /// Triggered after the distribution has changed
        /// </summary>
        public event EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>> AfterChangingDistribution {
            add {
                _AfterChangingDistribution_event_ = (EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>>)
                                            System.Delegate.Combine(_AfterChangingDistribution_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _AfterChangingDistribution_event_ = (EventHandler<DistributionCurve, ModifyingValueEventArgs<IDistribution>>)
                            System.Delegate.Remove(_AfterChangingDistribution_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_AfterChangingDistribution(DistributionCurve sender, ModifyingValueEventArgs<IDistribution> arg) {
            if (!IsNullReference(_AfterChangingDistribution_event_))
                _AfterChangingDistribution_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event AfterChangingDistribution.
        /// </summary>
        protected void fire_AfterChangingDistribution(DistributionCurve sender, ModifyingValueEventArgs<IDistribution> arg) {
            raise_AfterChangingDistribution(sender, arg);
        }

        #endregion
        #region ChangedDistribution Event

        /// <summary>
        /// The arguments carry undo information, so handlers can add to the undo pack of the change
        /// that raised the event.
        /// </summary>
        [field: NonSerialized]
        private EventHandler<DistributionCurve, ModifiedValueWithUndoEventArgs<IDistribution>>? _ChangedDistribution_event_;
        /// <summary>
        /// Triggered after the distribution has changed
        /// </summary>
        public event EventHandler<DistributionCurve, ModifiedValueWithUndoEventArgs<IDistribution>> ChangedDistribution {
            add {
                _ChangedDistribution_event_ = (EventHandler<DistributionCurve, ModifiedValueWithUndoEventArgs<IDistribution>>)
                                            System.Delegate.Combine(_ChangedDistribution_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangedDistribution_event_ = (EventHandler<DistributionCurve, ModifiedValueWithUndoEventArgs<IDistribution>>)
                            System.Delegate.Remove(_ChangedDistribution_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangedDistribution(DistributionCurve sender, ModifiedValueWithUndoEventArgs<IDistribution> arg) {
            if (!IsNullReference(_ChangedDistribution_event_))
                _ChangedDistribution_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangedDistribution.
        /// </summary>
        protected void fire_ChangedDistribution(DistributionCurve sender, ModifiedValueWithUndoEventArgs<IDistribution> arg) {
            raise_ChangedDistribution(sender, arg);
        }

        #endregion
        #region ChangeDistributionCanceled Event

        /// <summary>
        /// Raised by the undo manager when a ChangingDistribution handler cancels the swap. In that
        /// case _dist keeps the previous distribution.
        /// </summary>
        [field: NonSerialized]
        private EventHandler<DistributionCurve, ModifyValueCanceledEventArgs<IDistribution>>? _ChangeDistributionCanceled_event_;
        /// <summary>
        /// Triggered when an attempt to change the distribution has been canceled
        /// </summary>
        public event EventHandler<DistributionCurve, ModifyValueCanceledEventArgs<IDistribution>> ChangeDistributionCanceled {
            add {
                _ChangeDistributionCanceled_event_ = (EventHandler<DistributionCurve, ModifyValueCanceledEventArgs<IDistribution>>)
                                            System.Delegate.Combine(_ChangeDistributionCanceled_event_, value);
                GC.KeepAlive(this);
            }
            remove {
                _ChangeDistributionCanceled_event_ = (EventHandler<DistributionCurve, ModifyValueCanceledEventArgs<IDistribution>>)
                            System.Delegate.Remove(_ChangeDistributionCanceled_event_, value);
                GC.KeepAlive(this);
            }
        }

        private void raise_ChangeDistributionCanceled(DistributionCurve sender, ModifyValueCanceledEventArgs<IDistribution> arg) {
            if (!IsNullReference(_ChangeDistributionCanceled_event_))
                _ChangeDistributionCanceled_event_(sender, arg);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Fires underlying event ChangeDistributionCanceled.
        /// </summary>
        protected void fire_ChangeDistributionCanceled(DistributionCurve sender, ModifyValueCanceledEventArgs<IDistribution> arg) {
            raise_ChangeDistributionCanceled(sender, arg);
        }
        #endregion
        /// <summary>
        /// Retrieves or sets the distribution for this curve.
        /// </summary>
        public IDistribution Distribution {
            get {
                // Returns the reference itself, which may be null for a curve built without a
                // distribution.
                return _dist;
            }
            set {
                // Assigning through the property gives each change its own new undo pack. Call
                // set_Distribution directly to group this change with other undoable operations.
                set_Distribution(new UndoPack(""), value);
            }
        }

        /// <summary>
        /// Sets a new distribution for this curve.
        /// </summary>
        public virtual void set_Distribution(UndoPack undos, IDistribution dist) {
            // Detach from the current distribution before the change, so that the distribution
            // being replaced stops forwarding its property changes to this curve.
            try {
                if (!IsNullReference(_dist)) {
                    _dist.PropertyChanged -= OnDistributionPropertyChanged;
                }
                // A new UndoManager is created for each call. The undo history is carried by the
                // undo pack passed in, not by this manager.
                UndoManager undoManager = new UndoManager();
                // Passed by ref so that the undo manager receives the value held before the swap
                // and can record it for undo.
                IDistribution oldDist = Distribution;
                IUndoPack undoPack = undos;
                // The undo manager performs the swap through ResetDistribution and raises the
                // Changing, AfterChanging, Changed or Canceled events through the fire_ methods
                // passed here. Undo and redo later use the same callback to restore a
                // distribution.
                undoManager.ExecuteUndoablePropertyChange<DistributionCurve, IDistribution>(this, "DistributionCurve", "Distribution",
                    ref oldDist, dist, ResetDistribution,
                    fire_ChangingDistribution, fire_AfterChangingDistribution, fire_ChangedDistribution, fire_ChangeDistributionCanceled,
                    RaisePropertyChanged, GetType().GetProperty("Distribution", Type.EmptyTypes), "Distribution",
                    BuildChangeDescription("Distribution", TypeName, Distribution, dist), ref undoPack, null, true);
                // Re-attach to whatever _dist holds once the change is finished. That is the new
                // distribution if the change went through, or the previous one if a
                // ChangingDistribution handler canceled it. Either way, exactly one distribution
                // is subscribed.
                if (!IsNullReference(_dist)) {
                    _dist.PropertyChanged += OnDistributionPropertyChanged;
                }
            } finally {
                GC.KeepAlive(this);
            }
        }

        #endregion
        #region ICurve Members to Implement

        /// <summary>
        /// Retrieves or sets the lower bound of the supported range of values for survival time.
        /// </summary>
        public virtual double LowerBound {
            get {
                try {
                    // The bounds come from the distribution's support pair, with First as the
                    // lower end. A curve without a distribution reports 0.
                    return IsNullReference(_dist) ? 0 : _dist.Support().First;
                } finally {
                    GC.KeepAlive(this);
                }
            }
            set {
                // Bounds belong to the distribution and can only be changed on it. Every bound
                // setter on this curve throws, so the bound-change events are never raised from
                // this class.
                throw new ApplicationError("Cannot modify the lower bound of a distribution through the curve interface.");
            }
        }

        /// <summary>
        /// Sets a new lower bound of the supported range of values for survival time.
        /// </summary>
        /// <param name="undos">Pack of undos to add this operation to.</param>
        /// <param name="val">New lower bound to use</param>
        public virtual void set_LowerBound(IUndoPack undos, double val) {
            // This throws before anything is recorded in undos, so the pack is left unchanged.
            throw new ApplicationError("Cannot modify the lower bound of a distribution through the curve interface.");
        }

        /// <summary>
        /// Retrieves or sets the upper bound of the supported range of values for survival time.
        /// </summary>
        public virtual double UpperBound {
            get {
                try {
                    // Second of the support pair is the upper end. This falls back to 0 when there
                    // is no distribution, so an empty curve has lower and upper bounds that are
                    // both 0.
                    return IsNullReference(_dist) ? 0 : _dist.Support().Second;
                } finally {
                    GC.KeepAlive(this);
                }
            }
            set {
                throw new ApplicationError("Cannot modify the upper bound of a distribution through the curve interface.");
            }
        }

        /// <summary>
        /// Sets a new upper bound of the supported range of values for survival time.
        /// </summary>
        /// <param name="undos">Value to add the undo information for this operation to.</param>
        /// <param name="val">New upper bound to use</param>
        public virtual void set_UpperBound(IUndoPack undos, double val) {
                // This is the undoable upper-bound setter of ICurve.UpperBound(undos). Like the
                // other bound setters, it always throws.
                throw new ApplicationError("Cannot modify the upper bound of a distribution through the curve interface.");
        }

        /// <summary>
        /// Retrieves a pair of values corresponding to the <see cref="LowerBound">lower</see>
        /// and <see cref="UpperBound">upper</see> bounds of the range of values for which the
        /// distribution curve should be shown under normal circustmances.
        /// </summary>
        public virtual Pair<double, double> PreferredDisplayRange() {
            try {
                // An empty curve yields the pair (0, 0), which matches the 0 bounds reported
                // above.
                return IsNullReference(_dist) ? MakePair(0.0, 0.0) : _dist.PreferredDisplayRange();
            } finally {
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Checks the receiving distribution curve for internal flaws and appends any errors encountered
        /// to a specified Common.Logging.Log instance
        /// </summary>
        /// <param name="errLog">Log to write the found problems to.</param>
        /// <returns>The log holding the found problems.</returns>
        /// <remarks>
        /// Always assume that this method indeed has the side effect of writing messages
        /// to the log.
        /// </remarks>
        public virtual Log CheckCurve(Log errLog) {
            try {
                // Without a distribution, a new Log is returned and errLog is not written to.
                // Callers that read errLog afterwards should use the returned log.
                return IsNullReference(_dist) ? new Log() : _dist.CheckDistribution(errLog);
            } finally {
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Checks the receiving distribution curve for internal flaws and appends any errors encountered
        /// to a Common.Logging.Log instance.
        /// </summary>
        /// <returns>The log holding the found problems.</returns>
        public Log CheckCurve() {
            try {
                // This overload lets the distribution supply its own log. A new Log is returned
                // when there is no distribution.
                return IsNullReference(_dist) ? new Log() : _dist.CheckDistribution();
            } finally {
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Returns a collection of (address,value) pairs corresponding to significant (local and global)
        /// quantities of this distribution.
        /// </summary>
        /// <remarks>This information will probably be of use when drawing a distribution curve,
        /// wherein significant values can be used to generate tic marks or optimize the number
        /// of points in the distribution curve that need to be plotted.</remarks>
        public virtual IReadOnlyList<Pair<double, double>> CriticalPoints() {
            try {
                // Returns a new empty list when there is no distribution, so callers can iterate
                // without a null check.
                return IsNullReference(_dist) ? new List<Pair<double, double>>() : _dist.CriticalPoints();
            } finally {
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Readonly property to determine the character of a distribution
        /// </summary>
        /// <returns>If the receiving distribution has only discrete probabilities.</returns>
        public virtual bool IsDiscrete {
            // Marshals the bool as a single byte for unmanaged callers, instead of the default
            // four-byte representation.
            [return: MarshalAs(UnmanagedType.U1)]
            get {
                try {
                    // A curve without a distribution is reported as continuous.
                    return IsNullReference(_dist) ? false : _dist.IsDiscrete;
                } finally {
                    GC.KeepAlive(this);
                }
            }
        }

        #endregion
        #region ICurve Members provided by the base class

        /// <summary>
        /// Property-like method to reset the distribution for this distribution curve.
        /// </summary>
        protected void ResetDistribution(IDistribution dist) { _dist = dist; }

        #endregion

        /// <summary>
        /// Constructs a distribution curve without a distribution.
        /// </summary>
        public DistributionCurve() {
            // With no distribution, the bounds report 0, the display range is (0, 0), the critical
            // points list is empty and IsDiscrete is false.
            _dist = null;
        }

        /// <summary>
        /// Constructs a distribution curve for the specified distribution.
        /// </summary>
        /// <param name="dist">Distribution to use for this Common.Distributions.DistributionCurve
        /// instance.</param>
        public DistributionCurve(IDistribution dist) {
            // Unlike set_Distribution, this constructor does not attach
            // OnDistributionPropertyChanged to the distribution. Property changes of dist are
            // forwarded only after a distribution has been set through set_Distribution.
            _dist = dist;
        }

        /// <summary>
        /// Constructs a distribution curve from serialized data.
        /// </summary>
        /// <param name="info">Information needed to construct the base type of the object.</param>
        /// <param name="context">Streaming context for the serialization.</param>
        public DistributionCurve(SerializationInfo info, ValueType context) {
        }

        /// <summary>
        /// Constructs a distribution curve based on another distribution curve.
        /// </summary>
        /// <param name="copy">Original distribution curve for the copy.</param>
        public DistributionCurve(DistributionCurve copy) {
            // Only the reference is copied. Both curves then point to the same distribution
            // instance.
            _dist = copy._dist;
        }

        /// <summary>
        /// Null means no distribution. Every member that reads this field checks for null first.
        /// </summary>
        private IDistribution _dist;

        /// <summary>
        /// Re-raises the distribution's property change under the same property name, so listeners
        /// bound to the curve see changes made to the distribution's parameters.
        /// </summary>
        private void OnDistributionPropertyChanged(Object sender, System.ComponentModel.PropertyChangedEventArgs args) {
            RaisePropertyChanged(args.PropertyName);
            GC.KeepAlive(this);
        }
    }

    /// <summary>
    /// Represents a distribution curve displaying cumulative dsitribution function quantities.
    /// </summary>
    [TypeName("CDF curve")]
    public class CDFCurve : DistributionCurve {
        /// <summary>
        /// Returns the <see cref="T:Common.Util.TypeNameAttribute">type name</see> of this class
        /// instance.
        /// </summary>
        public override string TypeName {
            get {
                // The name comes from the TypeName attribute on this class, so it reads "CDF
                // curve".
                return GetTypeName<CDFCurve>(this, "Name");
            }
        }

        /// <summary>
        /// Returns the value of the CDF at a particular value.
        /// </summary>
        /// <param name="atVal">Value to evaluate the CDF at.</param>
        /// <returns>Value of the CDF at the specified survival time.</returns>
        public override double Sample(double atVal) {
            try {
                // A curve without a distribution samples as 0 everywhere instead of throwing.
                if (IsNullReference(Distribution))
                    return 0;
                // The distribution may be shared with other curves and callers. The error behavior
                // is switched to Ignore only for this one evaluation, and the previous setting is
                // put back afterwards.
                var oldError = Distribution.CurrentErrorBehavior;
                Distribution.CurrentErrorBehavior = IDistribution.ErrorBehavior.Ignore;
                double _ret_ = IsNullReference(Distribution) ? 0 : Distribution.CDF(atVal);
                // Restoring here leaves the distribution's error behavior as the caller found it
                // after a normal return.
                Distribution.CurrentErrorBehavior = oldError;
                return _ret_;
            } finally {
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Returns a copy of this distribution curve.
        /// </summary>
        /// <returns>The cloned distribution curve.</returns>
        public override ICurve Clone() {
            // The copy constructor copies the distribution reference, so the clone and the
            // original share one distribution object. Changing the parameters of that distribution
            // affects both curves.
            return new CDFCurve(this);
        }

        /// <summary>
        /// Constructs a CDF curve from serialized data.
        /// </summary>
        /// <param name="info">Information necessary to reconstruct this particular instance.</param>
        /// <param name="context">Streaming context for the deserialization.</param>
        public CDFCurve(SerializationInfo info, ValueType context) : base(info, context) { }

        /// <summary>
        /// Constructs a CDF curve based upon the specified CDF curve.
        /// </summary>
        /// <param name="copy">CDF curve to use as a basis.</param>
        public CDFCurve(CDFCurve copy) : base(copy) { }

        /// <summary>
        /// Constructs an CDF curve for the specified distribution
        /// </summary>
        /// <param name="dist">Distribution for this CDF curve.</param>
        public CDFCurve(IDistribution dist) : base(dist) { }

        /// <summary>
        /// Constructs an CDF curve without an underlying distribution.
        /// </summary>
        public CDFCurve() : base() { }
    }

}
