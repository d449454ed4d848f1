/*
 * Provides the base for distributions that hold a native binomial_distribution object: it owns
 * that pointer, an UndoManager and an error-behavior setting, and it makes units changes undoable.
 * Assigning Units goes through the IUndoPack indexer. The indexer hands ResetUnits, the four
 * protected fire_ units callbacks and RaisePropertyChanged to
 * UndoManager.ExecuteUndoablePropertyChange, which then drives the units events and change
 * notification. The parameter events use the same add/raise/fire pattern, and subclasses raise
 * them through the protected fire_ methods. Sampling helpers wrap a native random distribution in
 * a nested generator that adds a fixed location to each draw, and both classes free native state
 * in Dispose.
 */
using System.Runtime.Serialization;
using System;
using Common.Util;
using Common.Undoing;
using Common.DataManagement;
using Common.Logging;
using Common.Events;
using static Common.Events.UtilFuncs;
using System.Text.Json.Serialization;
using System.Collections.Generic;
using Common.Random;
using System.Security.Permissions;
using static Common.Util.UtilFuncs;

namespace Common.Distributions
{
    
    [Serializable]
    public abstract partial class DistributionBase2 : PropertyChangedBase, IDistribution, ISerializable, IDeserializationCallback, IDisposable
    {
    
        /// <summary>
        /// These eight private delegate fields back the custom event accessors below. They are
        /// NonSerialized, so a deserialized instance starts with no subscribers.
        /// </summary>
        [NonSerialized]
        private EventHandler<IDistribution , ModifyingValueEventArgs<double>> _ChangingParameter_event_;
    
        [NonSerialized]
        private EventHandler<IDistribution , ModifyingValueEventArgs<double>> _AfterChangingParameter_event_;
    
        [NonSerialized]
        private EventHandler<IDistribution , ModifiedValueWithUndoEventArgs<double>> _ChangedParameter_event_;
    
        [NonSerialized]
        private EventHandler<IDistribution , ModifyValueCanceledEventArgs<double>> _ChangeParameterCanceled_event_;
    
        [NonSerialized]
        private EventHandler<IDistribution , ModifyingValueEventArgs<string>> _ChangingUnits_event_;
    
        [NonSerialized]
        private EventHandler<IDistribution , ModifyingValueEventArgs<string>> _AfterChangingUnits_event_;
    
        [NonSerialized]
        private EventHandler<IDistribution , ModifiedValueWithUndoEventArgs<string>> _ChangedUnits_event_;
    
        [NonSerialized]
        private EventHandler<IDistribution , ModifyValueCanceledEventArgs<string>> _ChangeUnitsCanceled_event_;
    
        /// <summary>
        /// This is the native distribution object owned by this instance. Reset frees the current
        /// object before storing a replacement, and the deserialization constructor leaves the
        /// pointer null.
        /// </summary>
        [NonSerialized]
        private unsafe boost.math.binomial_distribution* _boostImpl;
    
        /// <summary>
        /// Not serialized, so each constructor creates a fresh UndoManager and undo history never
        /// travels with a serialized distribution.
        /// </summary>
        [NonSerialized]
        private UndoManager _undoManager;
    
        /// <summary>
        /// Both constructors set this to Throw, and it is not serialized, so a deserialized
        /// instance returns to Throw whatever value was set before.
        /// </summary>
        [NonSerialized]
        private IDistribution.ErrorBehavior _currBehavior;
    
        /// <summary>
        /// Holds the current units text. Only ResetUnits writes it, and ResetUnits is the store
        /// callback used by the undoable change in the indexer.
        /// </summary>
        private string _units;
    
        /// <summary>
        /// Each accessor replaces the backing field with a new delegate. Delegate.Combine on a null
        /// field simply yields the added handler, and Delegate.Remove of a handler that was never
        /// added leaves the list as it was.
        /// </summary>
        public virtual event EventHandler<IDistribution , ModifyingValueEventArgs<double>> ChangingParameter
        {
            add
            {
                _ChangingParameter_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<double>>)(System.Delegate.Combine(_ChangingParameter_event_ , value));
                // KeepAlive keeps this instance reachable until the accessor has finished, and the
                // same call closes every accessor and raise method below.
                System.GC.KeepAlive(this);
            }
            remove
            {
                _ChangingParameter_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<double>>)(System.Delegate.Remove(_ChangingParameter_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        /// <summary>
        /// Invokes the handler list only when Module1.IsNullReference reports it as set, so raising
        /// with no subscribers does nothing. A multicast delegate runs its handlers in subscription
        /// order on the calling thread.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_ChangingParameter(IDistribution sender , ModifyingValueEventArgs<double> arg)
        {
            if ( !(Module1.IsNullReference(_ChangingParameter_event_)) )
            {
                _ChangingParameter_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        /// <summary>
        /// This is the protected entry point for raising ChangingParameter. The paired raise_
        /// method is private, so subclasses must raise the event through this method.
        /// </summary>
        protected void fire_ChangingParameter(IDistribution sender , ModifyingValueEventArgs<double> arg)
        {
            raise_ChangingParameter(sender , arg);
        }
        public virtual event EventHandler<IDistribution , ModifyingValueEventArgs<double>> AfterChangingParameter
        {
            add
            {
                _AfterChangingParameter_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<double>>)(System.Delegate.Combine(_AfterChangingParameter_event_ , value));
                System.GC.KeepAlive(this);
            }
            remove
            {
                _AfterChangingParameter_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<double>>)(System.Delegate.Remove(_AfterChangingParameter_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_AfterChangingParameter(IDistribution sender , ModifyingValueEventArgs<double> arg)
        {
            if ( !(Module1.IsNullReference(_AfterChangingParameter_event_)) )
            {
                _AfterChangingParameter_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        protected void fire_AfterChangingParameter(IDistribution sender , ModifyingValueEventArgs<double> arg)
        {
            raise_AfterChangingParameter(sender , arg);
        }
        /// <summary>
        /// Unlike the Changing and AfterChanging events, this event carries
        /// ModifiedValueWithUndoEventArgs, so handlers receive the undo-aware arguments.
        /// </summary>
        public virtual event EventHandler<IDistribution , ModifiedValueWithUndoEventArgs<double>> ChangedParameter
        {
            add
            {
                _ChangedParameter_event_ = (EventHandler< IDistribution , ModifiedValueWithUndoEventArgs<double>>)(System.Delegate.Combine(_ChangedParameter_event_ , value));
                System.GC.KeepAlive(this);
            }
            remove
            {
                _ChangedParameter_event_ = (EventHandler< IDistribution , ModifiedValueWithUndoEventArgs<double>>)(System.Delegate.Remove(_ChangedParameter_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_ChangedParameter(IDistribution sender , ModifiedValueWithUndoEventArgs<double> arg)
        {
            if ( !(Module1.IsNullReference(_ChangedParameter_event_)) )
            {
                _ChangedParameter_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        protected void fire_ChangedParameter(IDistribution sender , ModifiedValueWithUndoEventArgs<double> arg)
        {
            raise_ChangedParameter(sender , arg);
        }
        /// <summary>
        /// This event has its own argument type, ModifyValueCanceledEventArgs, separate from the
        /// three other parameter events.
        /// </summary>
        public virtual event EventHandler<IDistribution , ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled
        {
            add
            {
                _ChangeParameterCanceled_event_ = (EventHandler< IDistribution , ModifyValueCanceledEventArgs<double>>)(System.Delegate.Combine(_ChangeParameterCanceled_event_ , value));
                System.GC.KeepAlive(this);
            }
            remove
            {
                _ChangeParameterCanceled_event_ = (EventHandler< IDistribution , ModifyValueCanceledEventArgs<double>>)(System.Delegate.Remove(_ChangeParameterCanceled_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_ChangeParameterCanceled(IDistribution sender , ModifyValueCanceledEventArgs<double> arg)
        {
            if ( !(Module1.IsNullReference(_ChangeParameterCanceled_event_)) )
            {
                _ChangeParameterCanceled_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        protected void fire_ChangeParameterCanceled(IDistribution sender , ModifyValueCanceledEventArgs<double> arg)
        {
            raise_ChangeParameterCanceled(sender , arg);
        }
        /// <summary>
        /// Raised through fire_ChangingUnits, which the Units indexer passes to
        /// ExecuteUndoablePropertyChange as the first of its four event callbacks.
        /// </summary>
        public virtual event EventHandler<IDistribution , ModifyingValueEventArgs<string>> ChangingUnits
        {
            add
            {
                _ChangingUnits_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<string>>)(System.Delegate.Combine(_ChangingUnits_event_ , value));
                System.GC.KeepAlive(this);
            }
            remove
            {
                _ChangingUnits_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<string>>)(System.Delegate.Remove(_ChangingUnits_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_ChangingUnits(IDistribution sender , ModifyingValueEventArgs<string> arg)
        {
            if ( !(Module1.IsNullReference(_ChangingUnits_event_)) )
            {
                _ChangingUnits_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        protected void fire_ChangingUnits(IDistribution sender , ModifyingValueEventArgs<string> arg)
        {
            raise_ChangingUnits(sender , arg);
        }
        public virtual event EventHandler<IDistribution , ModifyingValueEventArgs<string>> AfterChangingUnits
        {
            add
            {
                _AfterChangingUnits_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<string>>)(System.Delegate.Combine(_AfterChangingUnits_event_ , value));
                System.GC.KeepAlive(this);
            }
            remove
            {
                _AfterChangingUnits_event_ = (EventHandler< IDistribution , ModifyingValueEventArgs<string>>)(System.Delegate.Remove(_AfterChangingUnits_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_AfterChangingUnits(IDistribution sender , ModifyingValueEventArgs<string> arg)
        {
            if ( !(Module1.IsNullReference(_AfterChangingUnits_event_)) )
            {
                _AfterChangingUnits_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        protected void fire_AfterChangingUnits(IDistribution sender , ModifyingValueEventArgs<string> arg)
        {
            raise_AfterChangingUnits(sender , arg);
        }
        public virtual event EventHandler<IDistribution , ModifiedValueWithUndoEventArgs<string>> ChangedUnits
        {
            add
            {
                _ChangedUnits_event_ = (EventHandler< IDistribution , ModifiedValueWithUndoEventArgs<string>>)(System.Delegate.Combine(_ChangedUnits_event_ , value));
                System.GC.KeepAlive(this);
            }
            remove
            {
                _ChangedUnits_event_ = (EventHandler< IDistribution , ModifiedValueWithUndoEventArgs<string>>)(System.Delegate.Remove(_ChangedUnits_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_ChangedUnits(IDistribution sender , ModifiedValueWithUndoEventArgs<string> arg)
        {
            if ( !(Module1.IsNullReference(_ChangedUnits_event_)) )
            {
                _ChangedUnits_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        /// <summary>
        /// The Units indexer passes this method to ExecuteUndoablePropertyChange as its
        /// changed-units callback, after the changing and after-changing callbacks.
        /// </summary>
        protected void fire_ChangedUnits(IDistribution sender , ModifiedValueWithUndoEventArgs<string> arg)
        {
            raise_ChangedUnits(sender , arg);
        }
        public virtual event EventHandler<IDistribution , ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled
        {
            add
            {
                _ChangeUnitsCanceled_event_ = (EventHandler< IDistribution , ModifyValueCanceledEventArgs<string>>)(System.Delegate.Combine(_ChangeUnitsCanceled_event_ , value));
                System.GC.KeepAlive(this);
            }
            remove
            {
                _ChangeUnitsCanceled_event_ = (EventHandler< IDistribution , ModifyValueCanceledEventArgs<string>>)(System.Delegate.Remove(_ChangeUnitsCanceled_event_ , value));
                System.GC.KeepAlive(this);
            }
        }
        [System.Runtime.CompilerServices.SpecialName]
        private void raise_ChangeUnitsCanceled(IDistribution sender , ModifyValueCanceledEventArgs<string> arg)
        {
            if ( !(Module1.IsNullReference(_ChangeUnitsCanceled_event_)) )
            {
                _ChangeUnitsCanceled_event_.Invoke(sender , arg);
            }
            System.GC.KeepAlive(this);
        }
        protected void fire_ChangeUnitsCanceled(IDistribution sender , ModifyValueCanceledEventArgs<string> arg)
        {
            raise_ChangeUnitsCanceled(sender , arg);
        }
        /// <summary>
        /// Plain read and write of the stored behavior with no validation and no events. JsonIgnore
        /// keeps it out of JSON output.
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
        /// One static list is shared by every instance and returned by each default CriticalPoints
        /// call. NonSerialized has no effect here, because static fields are never part of instance
        /// serialization.
        /// </summary>
        [System.NonSerialized]
        private static List<Pair<double , double>> EMPTY_CRIT_PTS = new List<Pair<double , double>>();
    
        /// <summary>
        /// Defaults to the result of Support(), so a subclass that does not override this method
        /// displays exactly its support.
        /// </summary>
        public virtual Pair<double, double> PreferredDisplayRange()
        {
            return Support();
        }
            
        /// <summary>
        /// The default reports no critical points. Callers receive the shared empty list typed as
        /// IReadOnlyList.
        /// </summary>
        public virtual IReadOnlyList<Pair<double , double>> CriticalPoints()
        {
            return EMPTY_CRIT_PTS;
        }
        
        /// <summary>
        /// Starts from a new, empty Log and delegates to the abstract overload, so the results are
        /// collected in that fresh log.
        /// </summary>
        public virtual Log CheckDistribution()
        {
            return CheckDistribution((new Log()));
        }
            
        /// <summary>
        /// The getter reads the field directly. The setter wraps each assignment in a new UndoPack
        /// built from an empty string and routes it through the indexer.
        /// </summary>
        public virtual string Units
        {
            get
            {
                return _units;
            }
            set { this[new UndoPack("")] = value; }
        }
        /// <summary>
        /// This is the undo-aware units setter. Assigning the current value skips UndoManager
        /// entirely, so no events fire and no undo entry is made. For example, if Units is "kg",
        /// assigning "kg" does nothing, while assigning "g" records a change from "kg" to "g".
        /// </summary>
        public virtual string this[IUndoPack undos]
        {
            set
            {
                if ( value == Units )
                {
                    System.GC.KeepAlive(this);
                }
                else
                {
                    // The old value is copied into a local because ExecuteUndoablePropertyChange
                    // takes it by reference.
                    string oldUnits = Units;
                    // Arguments are evaluated before the call runs, so the description is built
                    // while Units still returns the old value, for example from "units", TypeName,
                    // "kg" and "g". ResetUnits is the only way the new value gets stored.
                    UndoManager.ExecuteUndoablePropertyChange<IDistribution , string>(this , "Distribution" , "Units" , ref oldUnits , value , ResetUnits , fire_ChangingUnits , fire_AfterChangingUnits , fire_ChangedUnits , fire_ChangeUnitsCanceled , RaisePropertyChanged , GetType().GetProperty("Units" , System.Type.EmptyTypes) , "Units" , Common.Undoing.UtilFuncs.BuildChangeDescription("units" , TypeName , Units , value) , ref undos , null , true);
                    System.GC.KeepAlive(this);
                }
            }
        }
        
        /// <summary>
        /// Draws one value from this distribution, using gen as the source of randomness.
        /// </summary>
        public abstract double NextRandom(IRandomNumberGenerator gen);
        
        public abstract Log CheckDistribution(Log errLog);
        
        [JsonIgnore]
        public virtual bool IsDiscrete
        {
            get
            {
                return false;
            }
        }
        [JsonIgnore]
        public abstract bool IsUsable
        {
            get;
        }
        
        /// <summary>
        /// This is a get-only auto-property that nothing here assigns, so its value stays false.
        /// </summary>
        [JsonIgnore]
        public virtual bool IsInvariant
        {
            get;
        }
        
        public abstract IDistribution Clone();
        /// <summary>
        /// Displays the distribution by its TypeName alone. The detail strings come from the
        /// ToDetailString overloads.
        /// </summary>
        public override string ToString()
        {
            return TypeName;
        }
            
        public abstract string TypeName
        {
            get;
        }
        /// <summary>
        /// Returns a reusable generator tied to gen. The protected CreateVariateGenerator helpers
        /// below build one from a native random distribution.
        /// </summary>
        public abstract IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen);
        
        public abstract string ToShortDetailString(string delim);
        
        public abstract string ToShortDetailString();
        
        public abstract string ToDetailString(string delim);
        
        public abstract string ToDetailString();
        /// <summary>
        /// Protected, so subclasses can route their own parameter changes through the same undo
        /// manager or swap it for another.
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
        /// Frees the object currently held with Module1.delete and then takes ownership of impl. A
        /// caller must therefore pass a different object, because passing the pointer already held
        /// would store memory that was just freed.
        /// </summary>
        protected virtual unsafe void Reset(boost.math.binomial_distribution* impl)
        {
            Module1.delete(_boostImpl , 16ul);
            _boostImpl = impl;
        }
            
        /// <summary>
        /// Assigns the field directly with no events and no undo entry. Units changes should
        /// therefore go through the indexer, which calls this method as its store step.
        /// </summary>
        protected void ResetUnits(string u)
        {
            _units = u;
        }
            
        /// <summary>
        /// Takes ownership of impl, creates a fresh undo manager and starts with the Throw error
        /// behavior.
        /// </summary>
        protected unsafe DistributionBase2(boost.math.binomial_distribution* impl)
        {
            _boostImpl = impl;
            _undoManager = (new UndoManager());
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }
            
        /// <summary>
        /// Serialization is left entirely to subclasses. The LinkDemand requires callers that link
        /// to this method to hold the SerializationFormatter permission.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
        public abstract void GetObjectData(SerializationInfo info , StreamingContext context);
        public abstract void OnDeserialization(object sender);
        /// <summary>
        /// Subclasses implement this check on whether the distribution is usable. IsUsable is
        /// exposed separately as an abstract property.
        /// </summary>
        protected abstract void VerifyUsable();
        private partial class LocatedVariateGenerator : IRandomNumberGenerator, IDisposable
        {
            /// <summary>
            /// This native generator is owned by the enclosing generator instance and is set to
            /// null once it has been released.
            /// </summary>
            private unsafe boost.random.binomial_generator* _bvg;
            /// <summary>
            /// The offset added to every sample. It is zero when the two-argument helpers create
            /// the generator.
            /// </summary>
            private double _location;
            /// <summary>
            /// Returns one native sample shifted by the location. For example, with a location of
            /// 2.5 and a sample of 3, Next returns 5.5.
            /// </summary>
            public unsafe double Next()
            {
                return (Module1.SampleVariate(_bvg) + _location);
            }
            /// <summary>
            /// Makes calling the generator like a function equivalent to calling Next.
            /// </summary>
            [System.Runtime.CompilerServices.SpecialName]
            public virtual double op_FunctionCall()
            {
                return Next();
            }
    
            /// <summary>
            /// Min and Max always throw NotSupportedException, so callers must not rely on them to
            /// find bounds.
            /// </summary>
            public double Min
            {
                get
                {
                    throw (new System.NotSupportedException("Variate generators do not support the Min and Max functions."));
                }
            }
            public double Max
            {
                get
                {
                    throw (new System.NotSupportedException("Variate generators do not support the Min and Max functions."));
                }
            }
            /// <summary>
            /// The null check makes a second release harmless, so Dispose can safely be called more
            /// than once.
            /// </summary>
            private unsafe void ReleaseGenerator()
            {
                if ( _bvg != null )
                {
                    // The generator state is handed to the native delete, and _bvg is cleared
                    // afterwards.
                    Module1.DeleteBinomialGenerator(_bvg , 1u);
                    _bvg = null;
                }
                System.GC.KeepAlive(this);
            }
            /// <summary>
            /// Native state is freed only on the disposing path. Calling this with false releases
            /// nothing.
            /// </summary>
            protected virtual void Dispose(bool disposing)
            {
                if ( disposing )
                {
                    ReleaseGenerator();
                }
            }
            /// <summary>
            /// Releases the generator and suppresses finalization.
            /// </summary>
            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
                System.GC.KeepAlive(this);
            }
        }
        
        /// <summary>
        /// Samples with a location of zero, so the native value is returned unshifted.
        /// </summary>
        protected unsafe double SampleBoost(boost.random.binomial_distribution* rng , IRandomNumberGenerator gen)
        {
            return SampleBoost(rng , gen , 0.0d);
        }
            
        /// <summary>
        /// Creates a generator with a location of zero, so its draws come out unshifted.
        /// </summary>
        protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.random.binomial_distribution* rng , IRandomNumberGenerator gen)
        {
            return CreateVariateGenerator(rng , gen , 0.0d);
        }
            
        /// <summary>
        /// Returns a new LocatedVariateGenerator that belongs to the caller. The caller should
        /// dispose it, since Dispose is what frees its native generator.
        /// </summary>
        protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.random.binomial_distribution* rng , IRandomNumberGenerator gen , double location)
        {
            return (new DistributionBase2.LocatedVariateGenerator(rng , gen , location));
        }
            
        /// <summary>
        /// The SerializationInfo and context are ignored here. The instance starts with no native
        /// object, an empty undo manager and the Throw behavior. Restoring state is left to
        /// subclasses and the abstract OnDeserialization.
        /// </summary>
        protected unsafe DistributionBase2(SerializationInfo info , System.ValueType context)
        {
            _boostImpl = null;
            _undoManager = (new UndoManager());
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }
            
        /// <summary>
        /// Calls ReleaseBoostImpl only when disposing is true. Calling this with false frees
        /// nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if ( disposing )
            {
                ReleaseBoostImpl();
            }
        }
        /// <summary>
        /// Releases the native object and suppresses finalization for this instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
            System.GC.KeepAlive(this);
        }
            
        /// <summary>
        /// Each subclass defines its own equality between distributions.
        /// </summary>
        public abstract bool Equals(IDistribution dist);
    }
    
}
