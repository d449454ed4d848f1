using System;

using Common.Events;
using Common.Util;
using static Common.Events.UtilFuncs;


namespace Common.Distributions {
    /// <summary>
    /// The core Misc-Dist distribution type, facilitating parameterized distributions based on literal
    /// values. This base type provides the majority of the required functionality, including undoable
    /// changes and change events.
    /// </summary>
    /// <seealso cref="Common.Distributions.IDistribution"/>
    /// <seealso cref="Common.Distributions.DiscreteDist"/>
    public abstract partial class DistributionBase6 : PropertyChangedBase, IDistribution {
        /// <summary>
        /// The eight handler fields are NonSerialized, so subscribers never travel with a
        /// serialized distribution; after deserialization every event starts with no handlers and
        /// listeners must subscribe again.
        /// </summary>
        [NonSerialized()]
        private EventHandler<IDistribution,ModifyingValueEventArgs<double>> _ChangingParameter_event_;
        [NonSerialized()]
        private EventHandler<IDistribution,ModifyingValueEventArgs<double>> _AfterChangingParameter_event_;
        [NonSerialized()]
        private EventHandler<IDistribution,ModifiedValueWithUndoEventArgs<double>> _ChangedParameter_event_;
        [NonSerialized()]
        private EventHandler<IDistribution,ModifyValueCanceledEventArgs<double>> _ChangeParameterCanceled_event_;
        [NonSerialized()]
        private EventHandler<IDistribution,ModifyingValueEventArgs<string>> _ChangingUnits_event_;
        [NonSerialized()]
        private EventHandler<IDistribution,ModifyingValueEventArgs<string>> _AfterChangingUnits_event_;
        [NonSerialized()]
        private EventHandler<IDistribution,ModifiedValueWithUndoEventArgs<string>> _ChangedUnits_event_;
        [NonSerialized()]
        private EventHandler<IDistribution,ModifyValueCanceledEventArgs<string>> _ChangeUnitsCanceled_event_;

        /// <summary>
        /// Event raised before a member of this distribution is changed (when the value was
        /// identified as one supported by this distribution).
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifyingValueEventArgs<double>> ChangingParameter {
            // Delegate combination builds a new invocation list and assigns it back, so the add is
            // not atomic; concurrent subscriptions from two threads can lose one handler.
            add {
                    _ChangingParameter_event_ = _ChangingParameter_event_ + value;
                    // GC.KeepAlive keeps this instance reachable until the accessor finishes, so
                    // the object cannot be finalized while the handler field is being replaced.
                    GC.KeepAlive(this);
            }
            // Removing a handler that was never added leaves the list unchanged, and removing the
            // last handler sets the field back to null, which the fire method checks for.
            remove {
                    _ChangingParameter_event_ = _ChangingParameter_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="ChangingParameter"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg) {
                // Raising with no subscribers does nothing. The handlers run synchronously and in
                // order, and an exception thrown by one stops the handlers after it and propagates
                // to the caller of the change.
                if (_ChangingParameter_event_ is not null) _ChangingParameter_event_(sender, arg);
                GC.KeepAlive(this);
        }
        /// <summary>
        /// Event raised just after a member of this distribution is changed (when the value was identified as
        /// one supported by this distribution). Note that this event is raised before the actual member value is
        /// changed.
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifyingValueEventArgs<double>> AfterChangingParameter {
            add {
                    _AfterChangingParameter_event_ = _AfterChangingParameter_event_ + value;
                    GC.KeepAlive(this);
            }
            remove {
                    _AfterChangingParameter_event_ = _AfterChangingParameter_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="AfterChangingParameter"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg) {
                // This runs after every ChangingParameter handler has been called and before the
                // new value is stored, so a handler here still sees the old value.
                if (_AfterChangingParameter_event_ is not null) _AfterChangingParameter_event_(sender, arg);
                GC.KeepAlive(this);
        }
        /// <summary>
        /// Event raised after a member of this distribution is changed (when the value was identified as
        /// one supported by this distribution). 
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifiedValueWithUndoEventArgs<double>> ChangedParameter {
            add {
                    _ChangedParameter_event_ = _ChangedParameter_event_ + value;
                    GC.KeepAlive(this);
            }
            remove {
                    _ChangedParameter_event_ = _ChangedParameter_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="ChangedParameter"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg) {
                // ChangedParameter carries undo data, so handlers here can record or replay the
                // change after the value has been stored.
                if (_ChangedParameter_event_ is not null) _ChangedParameter_event_(sender, arg);
                GC.KeepAlive(this);
        }
        /// <summary>
        /// Event raised when a value was not modified for some reason, after
        /// receiving and processing a <see cref="ChangedParameter"/> event.
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled {
            add {
                    _ChangeParameterCanceled_event_ = _ChangeParameterCanceled_event_ + value;
                    GC.KeepAlive(this);
            }
            remove {
                    _ChangeParameterCanceled_event_ = _ChangeParameterCanceled_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="ChangeParameterCanceled"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg) {
                // The canceled event is the only notice a listener gets when a change it saw
                // announced is not applied, so listeners that prepared for the change should undo
                // that work here.
                if (_ChangeParameterCanceled_event_ is not null) _ChangeParameterCanceled_event_(sender, arg);
                GC.KeepAlive(this);
        }
        /// <summary>
        /// Event raised before any distribution units are changed.
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifyingValueEventArgs<string>> ChangingUnits {
            // The unit events mirror the parameter events but carry string values; they are raised
            // through the Units indexer setter.
            add {
                    _ChangingUnits_event_ = _ChangingUnits_event_ + value;
                    GC.KeepAlive(this);
            }
            remove {
                    _ChangingUnits_event_ = _ChangingUnits_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="ChangingUnits"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg) {
                // A ChangingUnits handler that vetoes the change, through the event arguments,
                // should lead to ChangeUnitsCanceled rather than AfterChangingUnits and
                // ChangedUnits.
                if (_ChangingUnits_event_ is not null) _ChangingUnits_event_(sender, arg);
                GC.KeepAlive(this);
        }
        /// <summary>
        /// Event raised before any distribution units are changed. This event fires only
        /// after the change is known to be well-received (i.e., by a handler receiving a
        /// <see cref="ChangingUnits"/> Event). Note that this event is raised before the actual member value is
        /// changed.
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifyingValueEventArgs<string>> AfterChangingUnits {
            add {
                    _AfterChangingUnits_event_ = _AfterChangingUnits_event_ + value;
                    GC.KeepAlive(this);
            }
            remove {
                    _AfterChangingUnits_event_ = _AfterChangingUnits_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="AfterChangingUnits"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg) {
                // As with parameters, this runs before ResetUnits stores the value, so Units still
                // returns the old text here.
                if (_AfterChangingUnits_event_ is not null) _AfterChangingUnits_event_(sender, arg);
                GC.KeepAlive(this);
        }
        /// <summary>
        /// Event raised when distribution units have been changed.
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifiedValueWithUndoEventArgs<string>> ChangedUnits {
            add {
                    _ChangedUnits_event_ = _ChangedUnits_event_ + value;
                    GC.KeepAlive(this);
            }
            remove {
                    _ChangedUnits_event_ = _ChangedUnits_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="ChangedUnits"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg) {
                // This is raised after ResetUnits has stored the new text, so reading Units in a
                // handler returns the new value.
                if (_ChangedUnits_event_ is not null) _ChangedUnits_event_(sender, arg);
                GC.KeepAlive(this);
        }
        /// <summary>
        /// Event raised when a value was not modified for some reason, after
        /// receiving and processing a <see cref="ChangedUnits"/> event.
        /// </summary>
        public virtual event EventHandler<IDistribution,ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled {
            add {
                    _ChangeUnitsCanceled_event_ = _ChangeUnitsCanceled_event_ + value;
                    GC.KeepAlive(this);
            }
            remove {
                    _ChangeUnitsCanceled_event_ = _ChangeUnitsCanceled_event_ - value;
                    GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raises event <see cref="ChangeUnitsCanceled"/>.
        /// </summary>
        /// <param name="sender">The object throwing the event.</param>
        /// <param name="arg">The event instance data.</param>
        protected void fire_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg) {
                // Handlers that reacted to ChangingUnits should restore their state here, because
                // the stored units stay unchanged.
                if (_ChangeUnitsCanceled_event_ is not null) _ChangeUnitsCanceled_event_(sender, arg);
                GC.KeepAlive(this);
        }
    }
}
