/*
 * Models a triangular distribution over [Lower, Upper] that peaks at Mode. The three parameters
 * are not held in managed fields: they are read from a native Boost object reached through
 * BoostImpl() and the Module1 accessors. Each setter sends its change through
 * UndoManager.ExecuteUndoablePropertyChange, which is given a Reset callback and four
 * per-parameter fire_ methods. Private handlers, attached by the serialization and copy
 * constructors, relay those per-parameter events to generic parameter events. A cached native
 * sampler, _rngDist, is freed whenever the native distribution is reset and when the object is
 * disposed.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.ExceptionServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using Common.Distributions;
using Common.Events;
using Common.Undoing;
using Common.Util;

namespace Common.Distributions
{
    /// <summary>A Triangular Distribution.</summary>
    /// <remarks>
    /// <para>A Triangular random variate is one taken from a Triangular Distribution; 
    /// it is a continuous random variate which assumes values in some interval 
    /// [lower,upper], with a distribution exhibiting a triangular shape when 
    /// a functional form is plotted on a graph. Such a Distribution is useful naturally 
    /// to model uncertainty about an interval in which a value might fall (ie., the value 
    /// could be anywhere in an interval, &quot;triangularly&quot; distributed around its 
    /// (central) mode. One popular use of such a Distribution, for example, is in simulations 
    /// where there is no historical basis for computing empirical probabilities of outcomes and 
    /// a Triangular Distribution is a reasonable form of subjective probability for bounded
    /// (lower, upper) but variable quantities.</para>
    /// </remarks>
    [Serializable,TypeName("triangular"),DisplayName("Triangular")]
    public partial class Triangular : DistributionBase7, IEquatable<Triangular>
    {
        /// <summary>The default Lower.</summary>
        [NonSerialized]
        public static double DEFAULT_LOWER = -1.0;
        /// <summary>The default Mode.</summary>
        [NonSerialized]
        public static double DEFAULT_MODE = 0.0;
        /// <summary>The default Upper.</summary>
        [NonSerialized]
        public static double DEFAULT_UPPER = +1.0;

        /// <summary>
        /// Native pointer to a Boost random triangle_distribution used for drawing values; null
        /// means none is allocated. It is not serialized, every shown constructor starts it at
        /// null, and both Reset(impl) and ReleaseRandomGenerator free it and null it again.
        /// </summary>
        [NonSerialized]
        private unsafe boost.random.triangle_distribution* _rngDist;

        /// <summary>Issued when changing Lower.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyingValueEventArgs<double>> ChangingLower;
        /// <summary>
        /// Calls the ChangingLower subscribers synchronously, and skips the call when
        /// Module1.IsNullReference reports the event field as empty, which is how a C# event field
        /// looks with no subscribers. The same raise_/fire_ pairing repeats for all twelve events
        /// below, with fire_ as the protected member handed to the undo machinery as a delegate.
        /// </summary>
        private void raise_ChangingLower(Triangular sender, ModifyingValueEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangingLower)) this.ChangingLower(sender,arg); }
        protected void fire_ChangingLower(Triangular sender,ModifyingValueEventArgs<double> arg) {
            raise_ChangingLower(sender,arg);
        }
        /// <summary>Issued after changing Lower.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyingValueEventArgs<double>> AfterChangingLower;
        private void raise_AfterChangingLower(Triangular sender, ModifyingValueEventArgs<double> arg) { if (!Module1.IsNullReference(this.AfterChangingLower)) this.AfterChangingLower(sender,arg); }
        protected void fire_AfterChangingLower(Triangular sender,ModifyingValueEventArgs<double> arg) {
            raise_AfterChangingLower(sender,arg);
        }
        /// <summary>Issued when changed Lower.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifiedValueWithUndoEventArgs<double>> ChangedLower;
        private void raise_ChangedLower(Triangular sender, ModifiedValueWithUndoEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangedLower)) this.ChangedLower(sender,arg); }
        protected void fire_ChangedLower(Triangular sender,ModifiedValueWithUndoEventArgs<double> arg) {
            raise_ChangedLower(sender,arg);
        }
        /// <summary>Issued when change to Lower is cancelled.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyValueCanceledEventArgs<double>> ChangeLowerCanceled;
        private void raise_ChangeLowerCanceled(Triangular sender, ModifyValueCanceledEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangeLowerCanceled)) this.ChangeLowerCanceled(sender,arg); }
        protected void fire_ChangeLowerCanceled(Triangular sender,ModifyValueCanceledEventArgs<double> arg) {
            raise_ChangeLowerCanceled(sender,arg);
        }

        /// <summary>Issued when changing Mode.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyingValueEventArgs<double>> ChangingMode;
        private void raise_ChangingMode(Triangular sender, ModifyingValueEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangingMode)) this.ChangingMode(sender,arg); }
        protected void fire_ChangingMode(Triangular sender,ModifyingValueEventArgs<double> arg) {
            raise_ChangingMode(sender,arg);
        }
        /// <summary>Issued after changing Mode.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyingValueEventArgs<double>> AfterChangingMode;
        private void raise_AfterChangingMode(Triangular sender, ModifyingValueEventArgs<double> arg) { if (!Module1.IsNullReference(this.AfterChangingMode)) this.AfterChangingMode(sender,arg); }
        protected void fire_AfterChangingMode(Triangular sender,ModifyingValueEventArgs<double> arg) {
            raise_AfterChangingMode(sender,arg);
        }
        /// <summary>Issued when changed Mode.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifiedValueWithUndoEventArgs<double>> ChangedMode;
        private void raise_ChangedMode(Triangular sender, ModifiedValueWithUndoEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangedMode)) this.ChangedMode(sender,arg); }
        protected void fire_ChangedMode(Triangular sender,ModifiedValueWithUndoEventArgs<double> arg) {
            raise_ChangedMode(sender,arg);
        }
        /// <summary>Issued when change to Mode is cancelled.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyValueCanceledEventArgs<double>> ChangeModeCanceled;
        private void raise_ChangeModeCanceled(Triangular sender, ModifyValueCanceledEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangeModeCanceled)) this.ChangeModeCanceled(sender,arg); }
        protected void fire_ChangeModeCanceled(Triangular sender,ModifyValueCanceledEventArgs<double> arg) {
            raise_ChangeModeCanceled(sender,arg);
        }

        /// <summary>Issued when changing Upper.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyingValueEventArgs<double>> ChangingUpper;
        private void raise_ChangingUpper(Triangular sender, ModifyingValueEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangingUpper)) this.ChangingUpper(sender,arg); }
        protected void fire_ChangingUpper(Triangular sender,ModifyingValueEventArgs<double> arg) {
            raise_ChangingUpper(sender,arg);
        }
        /// <summary>Issued after changing Upper.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyingValueEventArgs<double>> AfterChangingUpper;
        private void raise_AfterChangingUpper(Triangular sender, ModifyingValueEventArgs<double> arg) { if (!Module1.IsNullReference(this.AfterChangingUpper)) this.AfterChangingUpper(sender,arg); }
        protected void fire_AfterChangingUpper(Triangular sender,ModifyingValueEventArgs<double> arg) {
            raise_AfterChangingUpper(sender,arg);
        }
        /// <summary>Issued when changed Upper.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifiedValueWithUndoEventArgs<double>> ChangedUpper;
        private void raise_ChangedUpper(Triangular sender, ModifiedValueWithUndoEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangedUpper)) this.ChangedUpper(sender,arg); }
        protected void fire_ChangedUpper(Triangular sender,ModifiedValueWithUndoEventArgs<double> arg) {
            raise_ChangedUpper(sender,arg);
        }
        /// <summary>Issued when change to Upper is cancelled.</summary>
        [field:NonSerialized]
        public event Common.Events.UtilFuncs.EventHandler<Triangular, ModifyValueCanceledEventArgs<double>> ChangeUpperCanceled;
        private void raise_ChangeUpperCanceled(Triangular sender, ModifyValueCanceledEventArgs<double> arg) { if (!Module1.IsNullReference(this.ChangeUpperCanceled)) this.ChangeUpperCanceled(sender,arg); }
        protected void fire_ChangeUpperCanceled(Triangular sender,ModifyValueCanceledEventArgs<double> arg) {
            raise_ChangeUpperCanceled(sender,arg);
        }

        /// <summary>Gets or sets lower.</summary>
        public unsafe double Lower
        {
            // The value comes from the native object on every read, so it always reflects the last
            // Reset rather than a cached copy.
            get
            {
                double o = Module1.TriangularLower(BoostImpl());
                // Keeps this instance reachable until the native read has returned, so
                // finalization cannot release the native object mid-call; the same call follows
                // each native access in this class.
                GC.KeepAlive((this));
                return o;
            }
            set {
                // A plain assignment wraps the change in a fresh UndoPack, so each property
                // assignment is recorded on its own rather than grouped with other changes.
                set_Lower(new UndoPack(""), value);
            }
        }
        /// <summary>
        /// Undo-aware setter; callers that pass their own pack can group several parameter changes
        /// into one undoable step.
        /// </summary>
        public void set_Lower(IUndoPack undos, double val) {
            // Exact comparison, so assigning the current value raises no events and records no
            // undo. A NaN argument never compares equal, so it always proceeds.
            if (val == Lower)
                return;
            double oldVal = Lower;
            // Hands over ResetLower as the action that rebuilds the distribution with the new
            // lower bound, plus the four fire_ methods for Lower and RaisePropertyChanged. The
            // description is built from Lower before the change, e.g. old -1 and new -2.
            UndoManager.ExecuteUndoablePropertyChange<Triangular, double>(this, "Triangular Distribution","Lower", ref oldVal, val, ResetLower, fire_ChangingLower, fire_AfterChangingLower, fire_ChangedLower, fire_ChangeLowerCanceled, RaisePropertyChanged, GetType().GetProperty("Lower", Type.EmptyTypes),"Lower",Common.Undoing.UtilFuncs.BuildChangeDescription<double>("lower",TypeName,Lower,val),ref undos, null, true);
        }

        /// <summary>Gets or sets mode.</summary>
        public unsafe double Mode
        {
            get {
                double o = Module1.TriangularMode(BoostImpl());
                GC.KeepAlive((this));
                return o;
            }
            set {
                set_Mode(new UndoPack(""), value);
            }
        }
        public void set_Mode(IUndoPack undos, double val) {
            if (val == Mode)
                return;
            double oldVal = Mode;
            // Same protocol as set_Lower, with ResetMode rebuilding the distribution around the
            // new mode and the Mode events raised.
            UndoManager.ExecuteUndoablePropertyChange<Triangular, double>(this, "Triangular Distribution","Mode", ref oldVal, val, ResetMode, fire_ChangingMode, fire_AfterChangingMode, fire_ChangedMode, fire_ChangeModeCanceled, RaisePropertyChanged, GetType().GetProperty("Mode", Type.EmptyTypes),"Mode",Common.Undoing.UtilFuncs.BuildChangeDescription<double>("mode",TypeName,Mode,val),ref undos, null, true);
        }

        /// <summary>Gets upper.</summary>
        public unsafe double Upper
        {
            get {
                double o = Module1.TriangularUpper(BoostImpl());
                GC.KeepAlive((this));
                return o;
            }
            set {
                set_Upper(new UndoPack(""), value);
            }
        }
        public void set_Upper(IUndoPack undos, double val) {
            if (val == Upper)
                return;
            double oldVal = Upper;
            // Same protocol as set_Lower, with ResetUpper rebuilding the distribution with the new
            // upper bound and the Upper events raised.
            UndoManager.ExecuteUndoablePropertyChange<Triangular, double>(this, "Triangular Distribution","Upper", ref oldVal, val, ResetUpper, fire_ChangingUpper, fire_AfterChangingUpper, fire_ChangedUpper, fire_ChangeUpperCanceled, RaisePropertyChanged, GetType().GetProperty("Upper", Type.EmptyTypes),"Upper",Common.Undoing.UtilFuncs.BuildChangeDescription<double>("upper",TypeName,Upper,val),ref undos, null, true);
        }

        public override Pair<double, double> PreferredDisplayRange()
        {
            // Pads the support by 10% of its width on each side. For the defaults -1 and 1, d is
            // 0.2 and the range is (-1.2, 1.2). For Lower 2 and Upper 12, it is (1, 13). When
            // Lower equals Upper, d is 0 and the range collapses to a point.
            double d = (Upper - Lower) * 0.1;
            Pair<double, double> o = Common.Util.UtilFuncs.MakePair<double, double>(Lower - d, Upper + d);
            GC.KeepAlive((this));
            return o;
        }

        /// <summary>
        /// The copy goes through the copy constructor, so the clone gets its own forwarding
        /// handlers and a null _rngDist of its own.
        /// </summary>
        public override IDistribution Clone() {
            return new Triangular(this);
        }

        /// <summary>Gets the name of the type.</summary>
        public override string TypeName
        {
            get{
                // This value also labels the undo descriptions and prefixes ToDetailString output.
                return Common.Util.UtilFuncs.GetTypeName<Triangular>(this,"Name");
            }
        }

        public override string ToString() {
            // The doubles are formatted by string concatenation with the current culture; with the
            // defaults this gives "Triangular[-1, 0, 1]".
            string o = "Triangular["+Lower+", "+Mode+", "+Upper+"]";
            GC.KeepAlive((this));
            return o;
        }

        public override string ToShortDetailString(string delim) {
            // Compact form; with the defaults and the ", " delimiter it reads "T[-1, 0, 1]".
            string o = "T["+Lower+delim+Mode+delim+Upper+"]";
            GC.KeepAlive((this));
            return o;
        }

        public override string ToShortDetailString() {
            return this.ToShortDetailString(", ");
        }

        public override string ToDetailString(string delim) {
            // With the defaults and ", " this reads the TypeName followed by ": Lower=-1, Mode=0,
            // Upper=1".
            string o = TypeName+": Lower="+Lower+delim+"Mode="+Mode+delim+"Upper="+Upper;
            GC.KeepAlive((this));
            return o;
        }

        public override string ToDetailString() {
            return this.ToDetailString(", ");
        }

        public virtual bool Equals(Triangular other) {
            bool o;
            if(Module1.IsNullReference(other)) {
                GC.KeepAlive((this));
                o = false;
            } else {
                // Exact double comparison of all three parameters read from the native objects, so
                // parameters that differ only by rounding make two instances unequal. A NaN
                // parameter never equals anything, including itself.
                o = (this.Lower==other.Lower && this.Mode==other.Mode && this.Upper==other.Upper);
                GC.KeepAlive((this));
            }
            return o;
        }

        /// <summary>
        /// Any IDistribution that is not a Triangular, or that is null, compares unequal.
        /// </summary>
        public override bool Equals(IDistribution other) {
            Triangular that = null;
            that = other as Triangular;
            return !Module1.IsNullReference(that) && this.Equals(that);
        }

        /// <summary>
        /// Same type filter as the IDistribution overload, so objects of other types are never
        /// equal to a Triangular.
        /// </summary>
        public override bool Equals(object other) {
            Triangular that = null;
            that = other as Triangular;
            return !Module1.IsNullReference(that) && this.Equals(that);
        }

        public static bool operator ==(Triangular lhs,Triangular rhs) {
            bool o;
            if(Module1.IsNullReference(lhs)) {
                // Two null references are equal, and a null left side never equals a non-null
                // right side.
                o = Module1.IsNullReference(rhs);
            } else {
                // A non-null left side defers to Equals(Triangular), which handles a null right
                // side by returning false.
                o = lhs.Equals(rhs);
            }
            return o;
        }

        public static bool operator !=(Triangular lhs,Triangular rhs) {
            // Defined as the negation of ==, so the null rules above apply unchanged.
            return (lhs == rhs) == false;
        }

        /// <summary>
        /// Writes only the three parameters, under the names that the serialization constructor
        /// reads back; renaming a key here breaks reading of existing data. Events and _rngDist are
        /// not written.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand,Flags=SecurityPermissionFlag.SerializationFormatter)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context) {
            if(Module1.IsNullReference(info)) throw new ArgumentNullException("info");
            info.AddValue("Lower",Lower);
            info.AddValue("Mode",Mode);
            info.AddValue("Upper",Upper);
        }

        public override void OnDeserialization(object sender) {
            // Detaching each forwarding handler before attaching it again leaves exactly one copy
            // of each. Removing a handler that was never attached is a no-op for a default event,
            // so this is safe whether or not the constructor already attached them.
            this.ChangingLower -= me_ChangingLower;
            this.AfterChangingLower -= me_AfterChangingLower;
            this.ChangedLower -= me_ChangedLower;
            this.ChangeLowerCanceled -= me_ChangeLowerCanceled;
            this.ChangingMode -= me_ChangingMode;
            this.AfterChangingMode -= me_AfterChangingMode;
            this.ChangedMode -= me_ChangedMode;
            this.ChangeModeCanceled -= me_ChangeModeCanceled;
            this.ChangingUpper -= me_ChangingUpper;
            this.AfterChangingUpper -= me_AfterChangingUpper;
            this.ChangedUpper -= me_ChangedUpper;
            this.ChangeUpperCanceled -= me_ChangeUpperCanceled;
            this.ChangingLower += me_ChangingLower;
            this.AfterChangingLower += me_AfterChangingLower;
            this.ChangedLower += me_ChangedLower;
            this.ChangeLowerCanceled += me_ChangeLowerCanceled;
            this.ChangingMode += me_ChangingMode;
            this.AfterChangingMode += me_AfterChangingMode;
            this.ChangedMode += me_ChangedMode;
            this.ChangeModeCanceled += me_ChangeModeCanceled;
            this.ChangingUpper += me_ChangingUpper;
            this.AfterChangingUpper += me_AfterChangingUpper;
            this.ChangedUpper += me_ChangedUpper;
            this.ChangeUpperCanceled += me_ChangeUpperCanceled;
        }

        /// <summary>A constructor.</summary>
        protected unsafe Triangular(SerializationInfo info, StreamingContext context) : base((info),(context)) {
            // Set before anything can throw, so the Dispose path triggered by a failure never
            // frees an uninitialised pointer.
            this._rngDist = null;
            bool failed = false;
            try {
                if(Module1.IsNullReference(info)) throw new ArgumentNullException("info");
                // Rebuilds the native distribution from the stored parameters, using the keys
                // written by GetObjectData.
                Reset(info.GetDouble("Lower"),info.GetDouble("Mode"),info.GetDouble("Upper"));
                // Connects the per-parameter events to the generic parameter events; the
                // connection itself is not serialized and has to be rebuilt here.
                this.ChangingLower += me_ChangingLower;
                this.AfterChangingLower += me_AfterChangingLower;
                this.ChangedLower += me_ChangedLower;
                this.ChangeLowerCanceled += me_ChangeLowerCanceled;
                this.ChangingMode += me_ChangingMode;
                this.AfterChangingMode += me_AfterChangingMode;
                this.ChangedMode += me_ChangedMode;
                this.ChangeModeCanceled += me_ChangeModeCanceled;
                this.ChangingUpper += me_ChangingUpper;
                this.AfterChangingUpper += me_AfterChangingUpper;
                this.ChangedUpper += me_ChangedUpper;
                this.ChangeUpperCanceled += me_ChangeUpperCanceled;
                // Reached only when every step above has succeeded, so the finally block disposes
                // the base only when an exception escaped part-way through.
                failed = true;
            } finally {
                if(!failed) base.Dispose(true);
            }
        }

        /// <summary>A constructor.</summary>
        public unsafe Triangular(Triangular copy) : base((copy)) {
            // The body copies nothing itself; whatever state carries over comes from the base
            // constructor given copy.
            this._rngDist = null;
            bool failed = false;
            try {
                // Gives the new instance its own forwarding handlers, since event subscriptions do
                // not carry over from copy.
                this.ChangingLower += me_ChangingLower;
                this.AfterChangingLower += me_AfterChangingLower;
                this.ChangedLower += me_ChangedLower;
                this.ChangeLowerCanceled += me_ChangeLowerCanceled;
                this.ChangingMode += me_ChangingMode;
                this.AfterChangingMode += me_AfterChangingMode;
                this.ChangedMode += me_ChangedMode;
                this.ChangeModeCanceled += me_ChangeModeCanceled;
                this.ChangingUpper += me_ChangingUpper;
                this.AfterChangingUpper += me_AfterChangingUpper;
                this.ChangedUpper += me_ChangedUpper;
                this.ChangeUpperCanceled += me_ChangeUpperCanceled;
                failed = true;
            } finally {
                // As in the serialization constructor, the base is disposed only if an exception
                // left the try block before the handlers were all attached.
                if(!failed) base.Dispose(true);
            }
        }

        /// <summary>
        /// Uses the public static defaults, which are writable, so changing DEFAULT_LOWER,
        /// DEFAULT_MODE or DEFAULT_UPPER alters every instance built afterwards.
        /// </summary>
        public Triangular() : this(DEFAULT_LOWER, DEFAULT_MODE, DEFAULT_UPPER) {
        }

        /// <summary>
        /// Runs whenever a new native distribution is installed. It also drops the cached sampler
        /// so that no sampler built for the old parameters is kept.
        /// </summary>
        protected override unsafe void Reset(boost.math.triangular_distribution* impl) {
            base.Reset(impl);
            Module1.@delete(this._rngDist, 64ul);
            this._rngDist = null;
        }

        /// <summary>
        /// Keeps the current Mode and Upper and replaces only Lower. For the defaults with a new
        /// value of -2, it rebuilds with (-2, 0, 1) and then announces a change to "Lower".
        /// </summary>
        protected void ResetLower(double newVal) {
            Reset(newVal, Mode, Upper);
            RaisePropertyChanged("Lower");
        }

        /// <summary>
        /// Keeps the current Lower and Upper and rebuilds around the new mode, then announces a
        /// change to "Mode".
        /// </summary>
        protected void ResetMode(double newVal) {
            Reset(Lower, newVal, Upper);
            RaisePropertyChanged("Mode");
        }

        /// <summary>
        /// Keeps the current Lower and Mode and rebuilds with the new upper bound, then announces a
        /// change to "Upper".
        /// </summary>
        protected void ResetUpper(double newVal) {
            Reset(Lower, Mode, newVal);
            RaisePropertyChanged("Upper");
        }

        /// <summary>
        /// This and the handlers that follow pass each per-parameter event, with its sender and
        /// arguments unchanged, to the matching generic parameter event. A listener on the generic
        /// events therefore hears about changes to Lower, Mode and Upper alike.
        /// </summary>
        private void me_ChangingLower(Triangular sender, ModifyingValueEventArgs<double> args) {
            this.fire_ChangingParameter(sender, args);
        }

        private void me_AfterChangingLower(Triangular sender, ModifyingValueEventArgs<double> args) {
            this.fire_AfterChangingParameter(sender, args);
        }

        private void me_ChangedLower(Triangular sender, ModifiedValueWithUndoEventArgs<double> args) {
            this.fire_ChangedParameter(sender, args);
        }

        private void me_ChangeLowerCanceled(Triangular sender, ModifyValueCanceledEventArgs<double> args) {
            this.fire_ChangeParameterCanceled(sender, args);
        }

        private void me_ChangingMode(Triangular sender, ModifyingValueEventArgs<double> args) {
            this.fire_ChangingParameter(sender, args);
        }

        private void me_AfterChangingMode(Triangular sender, ModifyingValueEventArgs<double> args) {
            this.fire_AfterChangingParameter(sender, args);
        }

        private void me_ChangedMode(Triangular sender, ModifiedValueWithUndoEventArgs<double> args) {
            this.fire_ChangedParameter(sender, args);
        }

        private void me_ChangeModeCanceled(Triangular sender, ModifyValueCanceledEventArgs<double> args) {
            this.fire_ChangeParameterCanceled(sender, args);
        }

        private void me_ChangingUpper(Triangular sender, ModifyingValueEventArgs<double> args) {
            this.fire_ChangingParameter(sender, args);
        }

        private void me_AfterChangingUpper(Triangular sender, ModifyingValueEventArgs<double> args) {
            this.fire_AfterChangingParameter(sender, args);
        }

        private void me_ChangedUpper(Triangular sender, ModifiedValueWithUndoEventArgs<double> args) {
            this.fire_ChangedParameter(sender, args);
        }

        private void me_ChangeUpperCanceled(Triangular sender, ModifyValueCanceledEventArgs<double> args) {
            this.fire_ChangeParameterCanceled(sender, args);
        }

        /// <summary>
        /// Frees the cached sampler and nulls the pointer, so a second call or a later Reset does
        /// not free it again.
        /// </summary>
        private unsafe void ReleaseRandomGenerator() {
            Module1.@delete(this._rngDist, 64ul);
            this._rngDist = null;
            GC.KeepAlive((this));
        }

        /// <summary>
        /// On the disposing path the sampler is freed first, and the finally block guarantees
        /// base.Dispose(true) even if freeing throws. The return keeps that path from also reaching
        /// base.Dispose(false).
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing) {
            if(disposing) {
                try {
                    ReleaseRandomGenerator();
                    return;
                } finally {
                    base.Dispose(true);
                }
            }
            // On the non-disposing path only the base is told to clean up; this method does not
            // free _rngDist there.
            base.Dispose(false);
        }
    }
}
