/*
 * Models a gamma distribution whose shape and scale are read from, and reset on, an implementation
 * held by the base class, with an unmanaged _rngDist block that is freed on each reset and on
 * dispose. Assigning Shape or Scale goes through set_Shape or set_Scale. These skip unchanged
 * values and hand the old value, the new value, a Reset callback and four event hooks to
 * UndoManager. Each shape and scale event is also forwarded to the generic parameter events by me_
 * handlers. The serialization constructor and the copy constructor subscribe those handlers, and
 * OnDeserialization subscribes them again. Only Shape and Scale are serialized, and events and the
 * _rngDist pointer are rebuilt or dropped rather than stored.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Text.Json;

using static Common.Events.UtilFuncs;
using Common.Events;
using Common.Undoing;
using static Common.Undoing.UtilFuncs;
using static Common.Util.UtilFuncs;
using Common.Util;
using Common.Logging;

namespace Common.Distributions
{

    [Serializable]
    [ DisplayName( "Gamma" ), TypeName( "gamma" ) ]
    unsafe public partial class Gamma : DistributionBase5, IEquatable<Gamma>
    {
        #region Construction

        /// <summary>
        /// The scale is read from the static DEFAULT_SCALE at the moment of each call, so assigning
        /// that public field changes the default for every later single-argument construction.
        /// </summary>
        public Gamma(double shape) : this(shape, DEFAULT_SCALE)
        {
            // deliberately empty
        }

        #endregion


        #region Operators & Equality

        /// <summary>
        /// Compares Shape and Scale with exact double equality, so parameters that differ only in
        /// the last bit make two instances unequal, and a NaN parameter never equals anything.
        /// </summary>
        [ return: MarshalAs( UnmanagedType.U1 ) ]
        public virtual bool Equals(Gamma other)
        {
            if (Module1.IsNullReference(other))
                return false;

            return( Shape == other.Shape && Scale == other.Scale );
        }

        [ return: MarshalAs( UnmanagedType.U1 ) ]
        public override bool Equals(IDistribution other)
        {
            // An IDistribution of another type fails the as-cast, so a Gamma never equals a
            // different distribution kind even with matching numbers.
            Gamma o = null;
            o = other as Gamma;
            return (!Module1.IsNullReference(o) && Equals(o));
        }

        [ return: MarshalAs( UnmanagedType.U1 ) ]
        public override bool Equals(object other)
        {
            Gamma o = null;
            o = other as Gamma;
            return (!Module1.IsNullReference(o) && Equals(o));
        }

        /// <summary>
        /// Two null references are equal, and a null left side with a non-null right side is
        /// unequal; otherwise the typed Equals decides, and that also returns false for a null
        /// right side.
        /// </summary>
        [ return: MarshalAs( UnmanagedType.U1 ) ]
        public static bool operator == (Gamma lhs, Gamma rhs)
        {
            if (Module1.IsNullReference(lhs)) return Module1.IsNullReference(rhs);
            return lhs.Equals(rhs);
        }

        [ return: MarshalAs( UnmanagedType.U1 ) ]
        public static bool operator != (Gamma lhs, Gamma rhs)
        {
            return ! (lhs == rhs);
        }

        #endregion


        #region Properties

        /// <summary>
        /// Used only by the single-argument constructor; being static and writable, a change here
        /// affects all later instances.
        /// </summary>
        [ NonSerialized ] public static double DEFAULT_SCALE = 1.0;

        /// <summary>
        /// Not backed by a field: every read asks Module1.ShapeOf for the value held by the object
        /// BoostImpl returns, so it reflects the latest Reset.
        /// </summary>
        public double Shape
        {
            get { return Module1.ShapeOf(BoostImpl()); }
            set { set_Shape(new UndoPack(string.Empty), value); }
        }

        /// <summary>
        /// Returns early when the value is unchanged, so no undo entry is recorded and no events
        /// fire; a NaN val never compares equal, so it always proceeds. toUndo captures the old
        /// shape before the change, and ResetShape is the callback that applies a value. The
        /// description is built while Shape still holds the old value, e.g. 2 to 3 gives
        /// BuildChangeDescription("shape", TypeName, 2, 3).
        /// </summary>
        public void set_Shape(IUndoPack undos, double val)
        {
            if (val == Shape)
                return;

            double toUndo = Shape;

            UndoManager.ExecuteUndoablePropertyChange<Gamma, double>(this,
                "Gamma Distribution", "Shape",
                ref toUndo, val, this.ResetShape,
                this.fire_ChangingShape, this.fire_AfterChangingShape, this.fire_ChangedShape, this.fire_ChangeShapeCanceled,
                this.RaisePropertyChanged, this.GetType().GetProperty("Shape", Type.EmptyTypes), "Shape",
                BuildChangeDescription("shape", TypeName, Shape, val), ref undos, null, true);
        }

        /// <summary>
        /// A plain assignment goes through set_Scale with an undo pack of its own.
        /// </summary>
        public double Scale
        {
            // Like Shape, this reads live from the implementation rather than from a stored field.
            get { return Module1.ScaleOf(BoostImpl()); }
            set { set_Scale(new UndoPack(string.Empty), value); }
        }

        /// <summary>
        /// Mirrors set_Shape for the scale: unchanged values return without an undo entry, the old
        /// scale is captured before the call, and ResetScale applies new values.
        /// </summary>
        public void set_Scale(IUndoPack undos, double val)
        {
            if (val == Scale)
                return;

            double toUndo = Scale;

            UndoManager.ExecuteUndoablePropertyChange<Gamma, double>(this,
                "Gamma Distribution", "Scale",
                ref toUndo, val, this.ResetScale,
                this.fire_ChangingScale, this.fire_AfterChangingScale, this.fire_ChangedScale, this.fire_ChangeScaleCanceled,
                this.RaisePropertyChanged, this.GetType().GetProperty("Scale", Type.EmptyTypes), "Scale",
                BuildChangeDescription("scale", TypeName, Scale, val), ref undos, null, true);
        }

        #region IDistribution Members

        /// <summary>
        /// When IsUsable is false, a fixed 0 to 1 range is returned without calling Mean or
        /// StandardDeviation. Otherwise the range is mean plus or minus three standard deviations,
        /// floored at zero because gamma values are non-negative. For example, a mean of 2 and a
        /// deviation of 1.5 give a radius of 4.5, so the range is max(-2.5, 0) = 0 to 6.5.
        /// </summary>
        override public Pair<double, double> PreferredDisplayRange()
        {
            if( !IsUsable )
                return MakePair(0.0, 1.0);

            double avg = Mean();
            double radius = 3.0 * StandardDeviation();
            return MakePair(Math.Max(avg - radius, 0.0), avg + radius);
        }

        override public IDistribution Clone()
        {
            // Goes through the copy constructor, so the clone gets its own passthrough handlers
            // but none of this instance's outside subscribers.
            return new Gamma(this);
        }

        #endregion

        override public string TypeName
        {
            get { return GetTypeName<Gamma>(this, "Name"); }
        }

        public override string ToString()
        {
            // Shape.ToString and Scale.ToString use the current culture, so the decimal separator
            // can differ between machines.
            return "Gamma[" + Shape.ToString() + ", "+Scale.ToString()+"]";
        }

        public override string ToDetailString(string delim)
        {
            return TypeName+": Shape=" + Shape.ToString() + delim + "Scale=" + Scale.ToString();
        }

        public override string ToDetailString()
        {
            return ToDetailString(", "); 
        }

        public override string ToShortDetailString(string delim)
        {
            return "G[" + Shape.ToString() + delim + Scale.ToString() + "]";
        }

        public override string ToShortDetailString()
        {
            return ToShortDetailString(", ");
        }
    #endregion

    #region Change actions, events, and search helpers
        /// <summary>
        /// Unmanaged block owned by this instance; Reset and delete_rngs both free it and set the
        /// pointer to null.
        /// </summary>
        [ NonSerialized ] gamma_rng* _rngDist;

        #region Change shape

        // change events
        [ NonSerialized ] private EventHandler<Gamma, ModifyingValueEventArgs<double>>       _ChangingShape_event_;             // ChangingValue event handler
        /// <summary>
        /// The four fields follow the order in which UndoManager is handed the matching fire_
        /// methods: changing, after-changing, changed and canceled.
        /// </summary>
        [ NonSerialized ] private EventHandler<Gamma, ModifyingValueEventArgs<double>>       _AfterChangingShape_event_;        // AfterChangingValue event handler
        [ NonSerialized ] private EventHandler<Gamma, ModifiedValueWithUndoEventArgs<double>> _ChangedShape_event_;              // ChangeValue event handler
        [ NonSerialized ] private EventHandler<Gamma, ModifyValueCanceledEventArgs<double>>  _ChangeShapeCanceled_event_;       // ChangeValueCanceled event handler

        /// <summary>
        /// Each accessor ends with GC.KeepAlive(this), which keeps the instance reachable until
        /// that point so it cannot be finalized while the accessor is still running.
        /// </summary>
        public event EventHandler<Gamma, ModifyingValueEventArgs<double>> ChangingShape
        {
            add
            {
                _ChangingShape_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _ChangingShape_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Handlers run only when at least one is subscribed; an exception from a handler
        /// propagates to the caller and skips the KeepAlive call.
        /// </summary>
        private void raise_ChangingShape(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_ChangingShape_event_))
            {
                _ChangingShape_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Protected wrapper passed to UndoManager as the changing hook; raise_ChangingShape stays
        /// private.
        /// </summary>
        protected void fire_ChangingShape(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            raise_ChangingShape(sender, arg);
        }

        public event EventHandler<Gamma, ModifyingValueEventArgs<double>> AfterChangingShape
        {
            add
            {
                _AfterChangingShape_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _AfterChangingShape_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Same null-guarded invoke as raise_ChangingShape, for the after-changing phase.
        /// </summary>
        private void raise_AfterChangingShape(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_AfterChangingShape_event_))
            {
                _AfterChangingShape_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        protected void fire_AfterChangingShape(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            raise_AfterChangingShape(sender, arg);
        }

        public event EventHandler<Gamma, ModifiedValueWithUndoEventArgs<double>> ChangedShape
        {
            add
            {
                _ChangedShape_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _ChangedShape_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Its event arguments carry undo information, unlike the changing events, which use
        /// ModifyingValueEventArgs.
        /// </summary>
        private void raise_ChangedShape(Gamma sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_ChangedShape_event_))
            {
                _ChangedShape_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        protected void fire_ChangedShape(Gamma sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            raise_ChangedShape(sender, arg);
        }

        public event EventHandler<Gamma, ModifyValueCanceledEventArgs<double>> ChangeShapeCanceled
        {
            add
            {
                _ChangeShapeCanceled_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _ChangeShapeCanceled_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raised for the canceled phase; UndoManager receives it through fire_ChangeShapeCanceled.
        /// </summary>
        private void raise_ChangeShapeCanceled(Gamma sender, ModifyValueCanceledEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_ChangeShapeCanceled_event_))
            {
                _ChangeShapeCanceled_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        protected void fire_ChangeShapeCanceled(Gamma sender, ModifyValueCanceledEventArgs<double> arg)
        {
            raise_ChangeShapeCanceled(sender, arg);
        }

        #endregion Change shape

        #region Change scale

        // change events
        [ NonSerialized ] private EventHandler<Gamma, ModifyingValueEventArgs<double>>       _ChangingScale_event_;            // ChangingValue event handler
        /// <summary>
        /// The scale fields match the shape fields one for one, so any change to the shape events
        /// has to be repeated here.
        /// </summary>
        [ NonSerialized ] private EventHandler<Gamma, ModifyingValueEventArgs<double>>       _AfterChangingScale_event_;       // AfterChangingValue event handler
        [ NonSerialized ] private EventHandler<Gamma, ModifiedValueWithUndoEventArgs<double>> _ChangedScale_event_;             // ChangeValue event handler
        [ NonSerialized ] private EventHandler<Gamma, ModifyValueCanceledEventArgs<double>>  _ChangeScaleCanceled_event_;      // ChangeValueCanceled event handler

        /// <summary>
        /// Same add/remove pattern as ChangingShape, including the GC.KeepAlive after each change
        /// to the delegate.
        /// </summary>
        public event EventHandler<Gamma, ModifyingValueEventArgs<double>> ChangingScale
        {
            add
            {
                _ChangingScale_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _ChangingScale_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Null-guarded invoke, so raising with no subscribers does nothing.
        /// </summary>
        private void raise_ChangingScale(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_ChangingScale_event_))
            {
                _ChangingScale_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        protected void fire_ChangingScale(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            raise_ChangingScale(sender, arg);
        }

        public event EventHandler<Gamma, ModifyingValueEventArgs<double>> AfterChangingScale
        {
            add
            {
                _AfterChangingScale_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _AfterChangingScale_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Invoked through fire_AfterChangingScale during an undoable scale change.
        /// </summary>
        private void raise_AfterChangingScale(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_AfterChangingScale_event_))
            {
                _AfterChangingScale_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        protected void fire_AfterChangingScale(Gamma sender, ModifyingValueEventArgs<double> arg)
        {
            raise_AfterChangingScale(sender, arg);
        }

        public event EventHandler<Gamma, ModifiedValueWithUndoEventArgs<double>> ChangedScale
        {
            add
            {
                _ChangedScale_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _ChangedScale_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raised with undo information once a scale change has been applied.
        /// </summary>
        private void raise_ChangedScale(Gamma sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_ChangedScale_event_))
            {
                _ChangedScale_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        protected void fire_ChangedScale(Gamma sender, ModifiedValueWithUndoEventArgs<double> arg)
        {
            raise_ChangedScale(sender, arg);
        }

        public event EventHandler<Gamma, ModifyValueCanceledEventArgs<double>> ChangeScaleCanceled
        {
            add
            {
                _ChangeScaleCanceled_event_ += value;
                GC.KeepAlive(this);
            }

            remove
            {
                _ChangeScaleCanceled_event_ -= value;
                GC.KeepAlive(this);
            }
        }

        /// <summary>
        /// Raised through fire_ChangeScaleCanceled for the canceled phase of a scale change.
        /// </summary>
        private void raise_ChangeScaleCanceled(Gamma sender, ModifyValueCanceledEventArgs<double> arg)
        {
            if (!Module1.IsNullReference(_ChangeScaleCanceled_event_))
            {
                _ChangeScaleCanceled_event_(sender, arg);
            }
            GC.KeepAlive(this);
        }

        protected void fire_ChangeScaleCanceled(Gamma sender, ModifyValueCanceledEventArgs<double> arg)
        {
            raise_ChangeScaleCanceled(sender, arg);
        }

        #endregion Change scale

        #region To-undo helpers

        /// <summary>
        /// Every reset of the implementation also discards _rngDist after the base class has
        /// swapped implementations, and sets the pointer to null so the freed block is no longer
        /// referenced.
        /// </summary>
        protected override void Reset(boost.math.gamma_distribution* impl)
        {
            base.Reset(impl);

            Module1.delete(_rngDist, 40UL);
            _rngDist = null;
        }
        
        /// <summary>
        /// UndoManager receives this as the apply callback; it rebuilds the implementation with the
        /// new shape and the current scale, then raises PropertyChanged for Shape.
        /// </summary>
        protected void ResetShape(double newVal)
        {
            this.Reset(newVal, this.Scale);
            RaisePropertyChanged("Shape");
        }

        /// <summary>
        /// Counterpart of ResetShape; the shape is read before the reset, so it is carried over
        /// unchanged.
        /// </summary>
        protected void ResetScale(double newVal)
        {
            this.Reset(this.Shape, newVal);
            RaisePropertyChanged("Scale");
        }

        #endregion To-undo helpers

        #region Change-event passthrus
        
        /// <summary>
        /// Subscribed to this instance's own ChangingShape event, so listeners of the generic
        /// parameter events also see shape changes.
        /// </summary>
        private void me_ChangingShape(Gamma sender, ModifyingValueEventArgs<double> args)
        {
            fire_ChangingParameter(sender, args);
        }

        private void me_AfterChangingShape(Gamma sender, ModifyingValueEventArgs<double> args)
        {
            fire_AfterChangingParameter(sender, args);
        }

        private void me_ChangedShape(Gamma sender, ModifiedValueWithUndoEventArgs<double> args)
        {
            fire_ChangedParameter(sender, args);
        }

        private void me_ChangeShapeCanceled(Gamma sender, ModifyValueCanceledEventArgs<double> args)
        {
            fire_ChangeParameterCanceled(sender, args);
        }

        /// <summary>
        /// The scale passthroughs call the same generic fire_ methods as the shape ones, so a
        /// parameter listener receives both kinds of change and has to tell them apart from the
        /// event arguments.
        /// </summary>
        private void me_ChangingScale(Gamma sender, ModifyingValueEventArgs<double> args)
        {
            fire_ChangingParameter(sender, args);
        }

        private void me_AfterChangingScale(Gamma sender, ModifyingValueEventArgs<double> args)
        {
            fire_AfterChangingParameter(sender, args);
        }

        private void me_ChangedScale(Gamma sender, ModifiedValueWithUndoEventArgs<double> args)
        {
            fire_ChangedParameter(sender, args);
        }

        private void me_ChangeScaleCanceled(Gamma sender, ModifyValueCanceledEventArgs<double> args)
        {
            fire_ChangeParameterCanceled(sender, args);
        }

        #endregion Change-event passthrus

        #endregion Change actions, events, and helpers

        #region Serialization

        /// <summary>
        /// base(info, context) runs before the null check, so this check only protects the Reset
        /// call below. The keys read here must match those written by GetObjectData. On any failure
        /// the base resources are disposed and the exception is rethrown, so a half-built instance
        /// does not keep them.
        /// </summary>
        protected Gamma(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            try
            {
                if (Module1.IsNullReference(info))
                    throw new ArgumentNullException("info");

                this.Reset(info.GetDouble("Shape"), info.GetDouble("Scale"));

                // The events are NonSerialized, so the passthroughs have to be attached again
                // after the object is read back.
                ChangingShape += me_ChangingShape;
                AfterChangingShape += me_AfterChangingShape;
                ChangedShape += me_ChangedShape;
                ChangeShapeCanceled += me_ChangeShapeCanceled;
                ChangingScale += me_ChangingScale;
                AfterChangingScale += me_AfterChangingScale;
                ChangedScale += me_ChangedScale;
                ChangeScaleCanceled += me_ChangeScaleCanceled;
            }
            catch
            {
                base.Dispose(true);
                throw;
            }
        }

        /// <summary>
        /// Writes only Shape and Scale; event handlers and _rngDist are NonSerialized and are not
        /// part of the stream.
        /// </summary>
        [ SecurityPermission( SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter ) ]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            if (Module1.IsNullReference(info))
                throw new ArgumentNullException("info");

            info.AddValue("Shape", Shape);
            info.AddValue("Scale", Scale);
            GC.KeepAlive(this);
        }

        override public void OnDeserialization(object sender)
        {
            // This removes any handlers the serialization constructor already added before
            // subscribing them, so each parameter event is forwarded once.
            ChangingShape -= me_ChangingShape;
            // Removing a handler that is not subscribed leaves the delegate unchanged, so this
            // remove-then-add order works whether or not the constructor already attached it.
            AfterChangingShape -= me_AfterChangingShape;
            ChangedShape -= me_ChangedShape;
            ChangeShapeCanceled -= me_ChangeShapeCanceled;
            ChangingScale -= me_ChangingScale;
            AfterChangingScale -= me_AfterChangingScale;
            ChangedScale -= me_ChangedScale;
            ChangeScaleCanceled -= me_ChangeScaleCanceled;
            ChangingShape += me_ChangingShape;
            AfterChangingShape += me_AfterChangingShape;
            ChangedShape += me_ChangedShape;
            ChangeShapeCanceled += me_ChangeShapeCanceled;
            ChangingScale += me_ChangingScale;
            AfterChangingScale += me_AfterChangingScale;
            ChangedScale += me_ChangedScale;
            ChangeScaleCanceled += me_ChangeScaleCanceled;
        }

        #endregion Serialization


        #region Control protocol

        #region Construction

        #region Copying

        /// <summary>
        /// Handlers subscribed on copy are not carried over; only this instance's passthroughs are
        /// attached. As in the serialization constructor, a failure disposes the base resources and
        /// rethrows.
        /// </summary>
        public Gamma(Gamma copy) : base(copy)
        {
            try
            {
                ChangingShape += me_ChangingShape;
                AfterChangingShape += me_AfterChangingShape;
                ChangedShape += me_ChangedShape;
                ChangeShapeCanceled += me_ChangeShapeCanceled;
                ChangingScale += me_ChangingScale;
                AfterChangingScale += me_AfterChangingScale;
                ChangedScale += me_ChangedScale;
                ChangeScaleCanceled += me_ChangeScaleCanceled;
            }
            catch
            {
                base.Dispose(true);
                throw;
            }
        }

        #endregion Copying

        #endregion Construction

        #region Destruction (IDisposable & ~this)

        /// <summary>
        /// Called only from Dispose(true).
        /// </summary>
        void delete_rngs()
        {
            // The pointer is nulled, so a second Dispose does not free the same block again.
            Module1.delete(_rngDist, 40UL);
            _rngDist = null;
            GC.KeepAlive(this);
        }

        /// <summary>
        /// On the disposing path, base.Dispose(true) sits in a finally block, so the base class is
        /// still cleaned up if freeing _rngDist throws. On the finalizer path only
        /// base.Dispose(false) runs, and _rngDist is not touched here.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if( disposing )
            {
                try
                {
                    // Release un-managed, common-impl and sub-class resources
                    delete_rngs();
                }
                finally
                {
                    // Release un-managed & managed base-class resources
                    base.Dispose(true);
                }
            }
            else
                base.Dispose(false);
        }

        #endregion Destruction

        #endregion Control protocol
    }
}
