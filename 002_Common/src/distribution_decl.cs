/*
 * Wraps a native Bernoulli distribution in a managed, serializable class with one parameter, the
 * success fraction, which is read from native state and changed only through the undo manager. A
 * write to SuccessFraction goes through the indexer. The indexer hands the old and new values, an
 * apply callback and four event raisers to UndoManager.ExecuteUndoablePropertyChange. Private
 * handlers, subscribed by the shown constructors and re-subscribed by OnDeserialization, forward
 * each per-property event to the base class's generic parameter events. A cached native pointer,
 * _rngDist, is freed whenever the base implementation is reset or the object is disposed, and
 * three small fixed-size structs at the end are only passed by pointer to Module1 release
 * routines.
 */
#pragma warning disable 1591

namespace Common
{
    namespace Distributions
    {
        [global::System.Serializable]
        [global::System.ComponentModel.DisplayName(@"Bernoulli")]
        [global::Common.Util.TypeName(@"bernoulli")]
        public unsafe partial class Bernoulli : global::Common.Distributions.DistributionBase, global::System.IEquatable<global::Common.Distributions.Bernoulli>
        {
            /// <summary>
            /// The indexer raises this event through fire_ChangingSuccessFraction. The explicit
            /// accessors store subscribers in a private field, and each ends with
            /// GC.KeepAlive(this) so the object stays reachable, and its finalizer cannot run,
            /// until the accessor has finished.
            /// </summary>
            public event global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>> ChangingSuccessFraction
            {
                add
                {
                    // Delegate.Combine returns the new handler itself when the field is still
                    // null, and leaves the list unchanged when the handler is null, so the first
                    // subscription needs no special case.
                    _ChangingSuccessFraction_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>)global::System.Delegate.Combine(_ChangingSuccessFraction_event_, value);
                    global::System.GC.KeepAlive(this);
                }
                remove
                {
                    // Delegate.Remove drops the last matching entry in the invocation list.
                    // Removing a handler that was never added leaves the field as it was, and
                    // removing the only handler sets it back to null.
                    _ChangingSuccessFraction_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>)global::System.Delegate.Remove(_ChangingSuccessFraction_event_, value);
                    global::System.GC.KeepAlive(this);
                }
            }
            /// <summary>
            /// Excluded from default field serialization. GetObjectData writes only the success
            /// fraction anyway, so subscribers never travel with a serialized instance.
            /// </summary>
            [global::System.NonSerialized]
            private global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>> _ChangingSuccessFraction_event_;
            private void raise_ChangingSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyingValueEventArgs<global::System.Double> arg)
            {
                // With no subscribers the field is null, and calling Invoke on it would throw
                // NullReferenceException.
                if ((object)_ChangingSuccessFraction_event_ != null)
                {
                    // Handlers run in subscription order. An exception from one stops the rest and
                    // propagates to the caller, which for these raisers is the undo manager call
                    // in the indexer.
                    _ChangingSuccessFraction_event_.Invoke(sender, arg);
                }
                // Keeps the object alive until every handler has returned, so the native state
                // that handlers may read through SuccessFraction is not finalized mid-call.
                global::System.GC.KeepAlive(this);
            }
            /// <summary>
            /// The protected entry point for derived classes. The indexer wraps it in a lambda
            /// instead of passing the private raiser.
            /// </summary>
            protected void fire_ChangingSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyingValueEventArgs<global::System.Double> arg)
            {
                raise_ChangingSuccessFraction(sender, arg);
            }
            /// <summary>
            /// Same shape as ChangingSuccessFraction and the same argument type. It is handed to
            /// the undo manager as a separate raiser.
            /// </summary>
            public event global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>> AfterChangingSuccessFraction
            {
                add
                {
                    _AfterChangingSuccessFraction_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>)global::System.Delegate.Combine(_AfterChangingSuccessFraction_event_, value);
                    global::System.GC.KeepAlive(this);
                }
                remove
                {
                    _AfterChangingSuccessFraction_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>)global::System.Delegate.Remove(_AfterChangingSuccessFraction_event_, value);
                    global::System.GC.KeepAlive(this);
                }
            }
            [global::System.NonSerialized]
            private global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>> _AfterChangingSuccessFraction_event_;
            private void raise_AfterChangingSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyingValueEventArgs<global::System.Double> arg)
            {
                if ((object)_AfterChangingSuccessFraction_event_ != null)
                {
                    _AfterChangingSuccessFraction_event_.Invoke(sender, arg);
                }
                global::System.GC.KeepAlive(this);
            }
            protected void fire_AfterChangingSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyingValueEventArgs<global::System.Double> arg)
            {
                raise_AfterChangingSuccessFraction(sender, arg);
            }
            /// <summary>
            /// Differs from the two events above only in its argument type,
            /// ModifiedValueWithUndoEventArgs, which is what the undo manager passes for the
            /// completed change.
            /// </summary>
            public event global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>> ChangedSuccessFraction
            {
                add
                {
                    _ChangedSuccessFraction_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>>)global::System.Delegate.Combine(_ChangedSuccessFraction_event_, value);
                    global::System.GC.KeepAlive(this);
                }
                remove
                {
                    _ChangedSuccessFraction_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>>)global::System.Delegate.Remove(_ChangedSuccessFraction_event_, value);
                    global::System.GC.KeepAlive(this);
                }
            }
            [global::System.NonSerialized]
            private global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>> _ChangedSuccessFraction_event_;
            private void raise_ChangedSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double> arg)
            {
                if ((object)_ChangedSuccessFraction_event_ != null)
                {
                    _ChangedSuccessFraction_event_.Invoke(sender, arg);
                }
                global::System.GC.KeepAlive(this);
            }
            protected void fire_ChangedSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double> arg)
            {
                raise_ChangedSuccessFraction(sender, arg);
            }
            /// <summary>
            /// Uses ModifyValueCanceledEventArgs. Its private handler forwards it to the base
            /// class's generic canceled event.
            /// </summary>
            public event global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>> ChangeSuccessFractionCanceled
            {
                add
                {
                    _ChangeSuccessFractionCanceled_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>>)global::System.Delegate.Combine(_ChangeSuccessFractionCanceled_event_, value);
                    global::System.GC.KeepAlive(this);
                }
                remove
                {
                    _ChangeSuccessFractionCanceled_event_ = (global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>>)global::System.Delegate.Remove(_ChangeSuccessFractionCanceled_event_, value);
                    global::System.GC.KeepAlive(this);
                }
            }
            [global::System.NonSerialized]
            private global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>> _ChangeSuccessFractionCanceled_event_;
            private void raise_ChangeSuccessFractionCanceled(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double> arg)
            {
                if ((object)_ChangeSuccessFractionCanceled_event_ != null)
                {
                    _ChangeSuccessFractionCanceled_event_.Invoke(sender, arg);
                }
                global::System.GC.KeepAlive(this);
            }
            protected void fire_ChangeSuccessFractionCanceled(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double> arg)
            {
                raise_ChangeSuccessFractionCanceled(sender, arg);
            }
            /// <summary>
            /// The parameterless constructor reads this field each time it runs. Because it is a
            /// public static non-readonly field, reassigning it changes the starting value of every
            /// instance created afterwards.
            /// </summary>
            [global::System.NonSerialized]
            public static global::System.Double DEFAULT_SUCCESS_FRACTION = 0.5;
            /// <summary>
            /// A native pointer owned by this object. Both shown constructors start it at null.
            /// Reset(impl) and Dispose delete it and null it again, so the same address is never
            /// handed to Module1.delete twice.
            /// </summary>
            [global::System.NonSerialized]
            private boost.random.bernoulli_distribution* _rngDist;
            /// <summary>
            /// No managed copy of the value is kept. The getter asks Module1 for it from the object
            /// returned by BoostImpl(), so the native implementation is the only source of truth.
            /// </summary>
            public global::System.Double SuccessFraction
            {
                get
                {
                    global::System.Double result = global::Module1.GetSuccessFraction(this.BoostImpl());
                    global::System.GC.KeepAlive(this);
                    return result;
                }
                set
                {
                    // A plain assignment becomes an undoable change by building a fresh undo pack
                    // and going through the indexer. Callers that want several changes grouped
                    // pass their own pack to the indexer directly.
                    this[new global::Common.Undoing.UndoPack("")] = value;
                }
            }
            /// <summary>
            /// The only write path for the success fraction. The undo pack is passed by reference
            /// to the undo manager, which may use or modify it.
            /// </summary>
            public global::System.Double this[global::Common.Undoing.IUndoPack undos]
            {
                set
                {
                    // Example: the current value is 0.5 and 0.5 is assigned, so the setter returns
                    // with no undo entry, no events and no property-changed notification. NaN
                    // compares unequal to everything, so assigning NaN never takes this return.
                    if (value == SuccessFraction)
                    {
                        return;
                    }
                    // Captures the old value before the call. It is passed by reference and also
                    // used to build the change description.
                    global::System.Double actual = SuccessFraction;
                    // Passes ResetSuccessFraction as the routine that applies a value, the four
                    // fire_ methods as event raisers, RaisePropertyChanged for notification, and
                    // the PropertyInfo found by reflection for "SuccessFraction". Renaming the
                    // property without updating that string makes GetProperty return null. The
                    // description text comes from BuildChangeDescription with the type name and
                    // the old and new values.
                    UndoManager.ExecuteUndoablePropertyChange<global::Common.Distributions.Bernoulli, global::System.Double>(this, "Bernoulli Distribution", "SuccessFraction", ref actual, value, new global::Common.Util.UtilFuncs.UnarySub<global::System.Double>((global::System.Double obj) => ResetSuccessFraction(obj)), new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>((global::Common.Distributions.Bernoulli _0, global::Common.Events.ModifyingValueEventArgs<global::System.Double> _1) => this.fire_ChangingSuccessFraction(_0, _1)), new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>((global::Common.Distributions.Bernoulli _0, global::Common.Events.ModifyingValueEventArgs<global::System.Double> _1) => this.fire_AfterChangingSuccessFraction(_0, _1)), new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>>((global::Common.Distributions.Bernoulli _0, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double> _1) => this.fire_ChangedSuccessFraction(_0, _1)), new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>>((global::Common.Distributions.Bernoulli _0, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double> _1) => this.fire_ChangeSuccessFractionCanceled(_0, _1)), new global::Common.Util.UtilFuncs.UnarySub<global::System.String>((global::System.String propertyName) => RaisePropertyChanged(propertyName)), this.GetType().GetProperty("SuccessFraction", global::System.Type.EmptyTypes), "Success Fraction", global::Common.Undoing.UtilFuncs.BuildChangeDescription<global::System.Double>("success fraction", this.TypeName, actual, value), ref undos, (global::System.Collections.Generic.IEqualityComparer<global::System.Double>)null, true);
                    global::System.GC.KeepAlive(this);
                }
            }
            /// <summary>
            /// Delegates to UtilFuncs.GetTypeName with this instance and the key "Name".
            /// ToDetailString and the change description in the indexer both use the result.
            /// </summary>
            public override global::System.String TypeName
            {
                get
                {
                    return global::Common.Util.UtilFuncs.GetTypeName<global::Common.Distributions.Bernoulli>(this, "Name");
                }
            }
            /// <summary>
            /// Example: a success fraction of 0.3 gives "Bernoulli[0.3]". Double.ToString uses the
            /// current culture, so the decimal separator can differ, as in "Bernoulli[0,3]".
            /// </summary>
            public override global::System.String ToString()
            {
                global::System.String result = "Bernoulli[" + SuccessFraction.ToString() + "]";
                global::System.GC.KeepAlive(this);
                return result;
            }
            /// <summary>
            /// Example: a success fraction of 0.3 gives "B[0.3]", with the same culture-dependent
            /// formatting as ToString.
            /// </summary>
            public override global::System.String ToShortDetailString(global::System.String delim)
            {
                global::System.String result = "B[" + SuccessFraction.ToString() + "]";
                global::System.GC.KeepAlive(this);
                return result;
            }
            /// <summary>
            /// Supplies ", " as the default delimiter and returns whatever the delimiter overload
            /// produces.
            /// </summary>
            public override global::System.String ToShortDetailString()
            {
                return ToShortDetailString(", ");
            }
            /// <summary>
            /// Prefixes the text with TypeName. For example, if TypeName returns "Bernoulli" and
            /// the value is 0.3, the result is "Bernoulli: Success Fraction=0.3".
            /// </summary>
            public override global::System.String ToDetailString(global::System.String delim)
            {
                global::System.String result = TypeName + ": Success Fraction=" + SuccessFraction.ToString();
                global::System.GC.KeepAlive(this);
                return result;
            }
            public override global::System.String ToDetailString()
            {
                return ToDetailString(", ");
            }
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            public override global::System.Boolean Equals(global::System.Object other)
            {
                global::Common.Distributions.Bernoulli other_as_t = null;
                other_as_t = other as global::Common.Distributions.Bernoulli;
                return !(ReferenceEquals(other_as_t, null)) && Equals(other_as_t);
            }
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            public override global::System.Boolean Equals(global::Common.Distributions.IDistribution other)
            {
                global::Common.Distributions.Bernoulli other_as_t = null;
                other_as_t = other as global::Common.Distributions.Bernoulli;
                return !(ReferenceEquals(other_as_t, null)) && Equals(other_as_t);
            }
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            public static global::System.Boolean operator ==(global::Common.Distributions.Bernoulli lhs, global::Common.Distributions.Bernoulli rhs)
            {
                return ReferenceEquals(lhs, null) ? ReferenceEquals(rhs, null) : lhs.Equals(rhs);
            }
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            public static global::System.Boolean operator !=(global::Common.Distributions.Bernoulli lhs, global::Common.Distributions.Bernoulli rhs)
            {
                return !(lhs == rhs);
            }
            [global::System.Security.Permissions.SecurityPermission(global::System.Security.Permissions.SecurityAction.LinkDemand, Flags = global::System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
            public override void GetObjectData(global::System.Runtime.Serialization.SerializationInfo info, global::System.Runtime.Serialization.StreamingContext context)
            {
                // The check sits before any use of info, so a null argument fails with
                // ArgumentNullException rather than NullReferenceException.
                if ((object)info == null)
                {
                    throw new global::System.ArgumentNullException("info");
                }
                info.AddValue("SuccessFraction", this.SuccessFraction);
                global::System.GC.KeepAlive(this);
            }
            public override void OnDeserialization(global::System.Object sender)
            {
                this.ChangingSuccessFraction -= new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_ChangingSuccessFraction);
                this.ChangingSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_ChangingSuccessFraction);
                this.AfterChangingSuccessFraction -= new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_AfterChangingSuccessFraction);
                this.AfterChangingSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_AfterChangingSuccessFraction);
                this.ChangedSuccessFraction -= new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>>(me_ChangedSuccessFraction);
                this.ChangedSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>>(me_ChangedSuccessFraction);
                this.ChangeSuccessFractionCanceled -= new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>>(me_ChangeSuccessFractionCanceled);
                this.ChangeSuccessFractionCanceled += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>>(me_ChangeSuccessFractionCanceled);
            }
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            public virtual global::System.Boolean Equals(global::Common.Distributions.Bernoulli other)
            {
                return !((object)(other) == null) && (this.SuccessFraction == other.SuccessFraction);
            }
            /// <summary>
            /// A fixed pair that does not depend on the success fraction. Every instance returns
            /// 0.9 and 1.1.
            /// </summary>
            public override global::Common.Util.Pair<global::System.Double, global::System.Double> PreferredDisplayRange()
            {
                return global::Common.Util.UtilFuncs.MakePair<global::System.Double, global::System.Double>(0.9, 1.1);
            }
            /// <summary>
            /// Returns a new instance through the copy constructor, which gives the clone its own
            /// event subscriptions and a null _rngDist.
            /// </summary>
            public override global::Common.Distributions.IDistribution Clone()
            {
                return new global::Common.Distributions.Bernoulli(this);
            }
            /// <summary>
            /// Runs the base reset first, then deletes the cached native pointer, so no object
            /// built for the replaced implementation remains. Nulling it afterwards keeps a later
            /// Reset or Dispose from deleting the same pointer again.
            /// </summary>
            protected unsafe override void Reset(boost.math.DistributionImpl* impl)
            {
                base.Reset(impl);
                global::Module1.delete(_rngDist, 8ul);
                _rngDist = null;
            }
            /// <summary>
            /// The apply routine handed to the undo manager. It rebuilds the native state with the
            /// new value and then raises the property-changed notification for "SuccessFraction",
            /// in that order, so listeners reading SuccessFraction already see the new value.
            /// </summary>
            protected void ResetSuccessFraction(global::System.Double newVal)
            {
                Reset(newVal);
                RaisePropertyChanged("SuccessFraction");
            }
            /// <summary>
            /// Each of these four handlers forwards one per-property event to the matching generic
            /// parameter event of the base class, so listeners on any distribution parameter also
            /// hear success-fraction changes.
            /// </summary>
            private void me_ChangingSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyingValueEventArgs<global::System.Double> args)
            {
                fire_ChangingParameter(sender, args);
            }
            private void me_AfterChangingSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyingValueEventArgs<global::System.Double> args)
            {
                fire_AfterChangingParameter(sender, args);
            }
            private void me_ChangedSuccessFraction(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double> args)
            {
                fire_ChangedParameter(sender, args);
            }
            private void me_ChangeSuccessFractionCanceled(global::Common.Distributions.Bernoulli sender, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double> args)
            {
                fire_ChangeParameterCanceled(sender, args);
            }
            /// <summary>
            /// Restores an instance from the single "SuccessFraction" entry written by
            /// GetObjectData. Event subscribers are not restored, and only the internal forwarders
            /// are attached here.
            /// </summary>
            protected unsafe Bernoulli(global::System.Runtime.Serialization.SerializationInfo info, global::System.ValueType context) : base(info, context)
            {
                // Stays false until the last step succeeds. If anything in the try block throws,
                // the finally block disposes the base part, because the half-built object is never
                // returned to the caller.
                bool ctor_ok = false;
                try
                {
                    _rngDist = null;
                    // The check is inside the try, so a null info still reaches the finally and
                    // releases base resources before the exception leaves the constructor.
                    if ((object)info == null)
                    {
                        throw new global::System.ArgumentNullException("info");
                    }
                    // Applies the stored value directly, without the undo manager, so restoring an
                    // instance creates no undo entry and raises none of the four events.
                    Reset(info.GetDouble("SuccessFraction"));
                    // Subscribes the forwarders once. OnDeserialization later removes and re-adds
                    // them, which keeps the count at one.
                    this.ChangingSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_ChangingSuccessFraction);
                    this.AfterChangingSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_AfterChangingSuccessFraction);
                    this.ChangedSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>>(me_ChangedSuccessFraction);
                    this.ChangeSuccessFractionCanceled += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>>(me_ChangeSuccessFractionCanceled);
                    ctor_ok = true;
                }
                finally
                {
                    if (!ctor_ok)
                    {
                        base.Dispose(true);
                    }
                }
            }
            /// <summary>
            /// Copies base state through the base constructor. Starting _rngDist at null means the
            /// copy never shares the source's native pointer, so disposing one cannot free memory
            /// the other still holds.
            /// </summary>
            public unsafe Bernoulli(global::Common.Distributions.Bernoulli copy) : base(copy)
            {
                bool ctor_ok = false;
                try
                {
                    _rngDist = null;
                    this.ChangingSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_ChangingSuccessFraction);
                    this.AfterChangingSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyingValueEventArgs<global::System.Double>>(me_AfterChangingSuccessFraction);
                    this.ChangedSuccessFraction += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifiedValueWithUndoEventArgs<global::System.Double>>(me_ChangedSuccessFraction);
                    this.ChangeSuccessFractionCanceled += new global::Common.Events.UtilFuncs.EventHandler<global::Common.Distributions.Bernoulli, global::Common.Events.ModifyValueCanceledEventArgs<global::System.Double>>(me_ChangeSuccessFractionCanceled);
                    ctor_ok = true;
                }
                finally
                {
                    if (!ctor_ok)
                    {
                        base.Dispose(true);
                    }
                }
            }
            /// <summary>
            /// Chains to the single-value constructor with DEFAULT_SUCCESS_FRACTION, which is 0.5
            /// unless the static field has been reassigned.
            /// </summary>
            public Bernoulli() : this(DEFAULT_SUCCESS_FRACTION)
            {
            }
            [global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions()]
            protected unsafe override void Dispose([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)] global::System.Boolean disposing)
            {
                if (disposing)
                {
                    try
                    {
                        {
                            // Nulling right after the delete means a second Dispose or a later
                            // Reset passes null instead of a freed pointer.
                            global::Module1.delete(_rngDist, 8ul);
                            _rngDist = null;
                            global::System.GC.KeepAlive(this);
                        }
                    }
                    finally
                    {
                        // Placed in a finally block so the base resources are released even if
                        // deleting _rngDist throws.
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
}
namespace std
{
    /// <summary>
    /// A 32-byte sequential block whose contents managed code never reads. It exists so native
    /// pointers of this size can be typed and passed to ReleaseNative.
    /// </summary>
    [global::System.Runtime.InteropServices.StructLayout(global::System.Runtime.InteropServices.LayoutKind.Sequential, Size = 32)]
    [global::System.Runtime.CompilerServices.NativeCppClass]
    [global::System.Runtime.CompilerServices.UnsafeValueType()]
    internal unsafe struct NativeBlock32
    {
        /// <summary>
        /// The only declared field is 8 bytes. The Size of 32 in the layout attribute reserves the
        /// remaining space.
        /// </summary>
        private global::System.Int64 __m_l;
        /// <summary>
        /// Hands the pointer to Module1.ReleaseNativeBlock. After this call the caller must not use
        /// the pointer again.
        /// </summary>
        public static void ReleaseNative(NativeBlock32* block)
        {
            global::Module1.ReleaseNativeBlock(block);
        }
    }
}
namespace Common
{
    namespace Distributions
    {
        namespace detail
        {
            /// <summary>
            /// An 8-byte native object held only by pointer. Its single field fills the declared
            /// size exactly.
            /// </summary>
            [global::System.Runtime.InteropServices.StructLayout(global::System.Runtime.InteropServices.LayoutKind.Sequential, Size = 8)]
            [global::System.Runtime.CompilerServices.NativeCppClass]
            internal unsafe struct rng_engine_wrapper
            {
                private global::System.Int64 owner_;
                /// <summary>
                /// Passes the pointer to Module1.ReleaseEngineWrapper, which owns its release.
                /// </summary>
                public static void ReleaseEngine(rng_engine_wrapper* wrapper)
                {
                    global::Module1.ReleaseEngineWrapper(wrapper);
                }
            }
        }
    }
}
/// <summary>
/// Another 8-byte opaque native object in the global namespace. Managed code only hands pointers to
/// it to Module1.FreeRandomGeneratorHandle.
/// </summary>
[global::System.Runtime.InteropServices.StructLayout(global::System.Runtime.InteropServices.LayoutKind.Sequential, Size = 8)]
[global::System.Runtime.CompilerServices.NativeCppClass]
internal unsafe struct RandomGeneratorRoot
{
    private global::System.Int64 _M_Object;
    /// <summary>
    /// After this call the handle must be treated as released.
    /// </summary>
    public static void ReleaseHandle(RandomGeneratorRoot* handle)
    {
        global::Module1.FreeRandomGeneratorHandle(handle);
    }
}
#pragma warning restore 1591
