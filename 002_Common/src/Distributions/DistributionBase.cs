/*
 * Abstract base for probability distributions, holding the state and plumbing shared by every
 * concrete distribution. Derived classes supply sampling, validation, cloning, formatting,
 * equality and serialization, and this class holds a native implementation pointer, an undo
 * manager, the current error behaviour and the units string. A units change goes through the
 * indexer into UndoManager.ExecuteUndoablePropertyChange, which is handed ResetUnits as the raw
 * writer, the four fire_ units helpers and RaisePropertyChanged. The parameter events are declared
 * here, but only derived classes raise them, through the protected fire_ helpers. Native memory is
 * released by Reset when swapping implementations, by Dispose through DestroyImplementation, and
 * by the nested Bernoulli generator wrapper's own Dispose.
 */
using Common.Events;
using Common.Logging;
using Common.Random;
using Common.Undoing;
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using Common.Util;
using Common.DataManagement;
using System.Text.Json.Serialization;
using static Common.Events.UtilFuncs;

namespace Common.Distributions
{
    [Serializable]
	public abstract partial class DistributionBase :
        PropertyChangedBase,
        IDistribution,
        ISerializable,
        IDeserializationCallback,
        IDisposable
	{
		// METHODS /////////////////////////////////////////////
		public abstract Double NextRandom( IRandomNumberGenerator gen );
		/// <summary>
		/// Derived classes record problems into errLog; the parameterless overload further down
		/// supplies a fresh Log, so callers can either collect into a shared log or get a new one.
		/// </summary>
		public abstract Log CheckDistribution( Log errLog );
        [JsonIgnore]
		public abstract Boolean IsUsable { get; }
		/// <summary>
		/// Returns an independent distribution of the same kind, as declared by IDistribution.
		/// </summary>
		public abstract IDistribution Clone( );
		public abstract String TypeName { get; }
		/// <summary>
		/// Wraps gen into a generator that yields variates of this distribution instead of raw
		/// numbers; for Bernoulli-backed types the CreateVariateGenerator helpers below build that
		/// wrapper.
		/// </summary>
		public abstract IRandomNumberGenerator VariateGenerator( IRandomNumberGenerator gen );
		//
		public abstract String ToShortDetailString( String delim );
		public abstract String ToShortDetailString( );
		public abstract String ToDetailString( String delim );
		public abstract String ToDetailString( );
        //
        [System.Security.Permissions.SecurityPermission( System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter )]
        public abstract void GetObjectData( SerializationInfo info, StreamingContext context );  // GetObjectData must be implemented in the most-derived class.
        public abstract void OnDeserialization( Object sender ); // OnDeserialization must be implemented in the most-derived class.
		//
		// Helpers
		protected abstract void VerifyUsable( );
		/// <summary>
		/// Typed equality between distributions, declared separately from Object.Equals.
		/// </summary>
		public abstract Boolean Equals(IDistribution dist);


		// EVENTS /////////////////////////////////////////////
        [field: NonSerialized] private EventHandler<IDistribution, ModifyingValueEventArgs<double>> _ChangingParameter_event_;
		/// <summary>
		/// A virtual event with explicit accessors, so a derived class can override subscription
		/// while firing still goes through fire_ChangingParameter.
		/// </summary>
		public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter
		{
			add
			{
				// Delegate.Combine returns value itself when the field is still null, so the first
				// subscription needs no special case.
				_ChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Combine( _ChangingParameter_event_, value );
				// Keeps this object reachable until the accessor finishes, matching the pattern
				// used throughout the class.
				GC.KeepAlive( this );
			}
			remove
			{
				// Delegate.Remove leaves the chain unchanged when value was never added, so
				// removing an unknown handler is harmless.
				_ChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Remove( _ChangingParameter_event_, value );
				GC.KeepAlive( this );
			}
		}
        private void raise_ChangingParameter( IDistribution sender, ModifyingValueEventArgs<double> arg )
		{
			// Invokes the handler chain only when Module1.IsNullReference does not report the
			// field as null, so raising with no subscribers does nothing.
			if (! Module1.IsNullReference( _ChangingParameter_event_ ))
				_ChangingParameter_event_( sender, arg );
			GC.KeepAlive( this );
		}
        /// <summary>
        /// Derived classes call this before a parameter changes; it is the only route to the
        /// private raise method because a field-backed event cannot be invoked from a subclass.
        /// </summary>
        protected void fire_ChangingParameter( IDistribution sender, ModifyingValueEventArgs<double> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_ChangingParameter( sender, arg );
        }

        /// <summary>
        /// Same storage and accessor pattern as ChangingParameter; raised through
        /// fire_AfterChangingParameter once a new parameter value has been written.
        /// </summary>
        [field: NonSerialized] private EventHandler<IDistribution, ModifyingValueEventArgs<double>> _AfterChangingParameter_event_;
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter
		{
			add
			{
				_AfterChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Combine( _AfterChangingParameter_event_, value );
				GC.KeepAlive( this );
			}
			remove
			{
				_AfterChangingParameter_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Remove( _AfterChangingParameter_event_, value );
				GC.KeepAlive( this );
			}
		}
        private void raise_AfterChangingParameter( IDistribution sender, ModifyingValueEventArgs<double> arg )
		{
			if (! Module1.IsNullReference( _AfterChangingParameter_event_ ))
				_AfterChangingParameter_event_( sender, arg );
			GC.KeepAlive( this );
		}
        protected void fire_AfterChangingParameter( IDistribution sender, ModifyingValueEventArgs<double> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_AfterChangingParameter( sender, arg );
        }

        /// <summary>
        /// Carries ModifiedValueWithUndoEventArgs, so handlers of the completed-change event
        /// receive the undo information rather than only old and new values.
        /// </summary>
        [field: NonSerialized] private EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> _ChangedParameter_event_;
        public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter
		{
			add
			{
				_ChangedParameter_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>>)System.Delegate.Combine( _ChangedParameter_event_, value );
				GC.KeepAlive( this );
			}
			remove
			{
				_ChangedParameter_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>>)System.Delegate.Remove( _ChangedParameter_event_, value );
				GC.KeepAlive( this );
			}
		}
        private void raise_ChangedParameter( IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg )
		{
			if (! Module1.IsNullReference( _ChangedParameter_event_ ))
				_ChangedParameter_event_( sender, arg );
			GC.KeepAlive( this );
		}
        protected void fire_ChangedParameter( IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_ChangedParameter( sender, arg );
        }

        /// <summary>
        /// Raised when a pending parameter change is abandoned, giving listeners that saw
        /// ChangingParameter a matching end notification.
        /// </summary>
        [field: NonSerialized] private EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> _ChangeParameterCanceled_event_;
        public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled
        {
            add
            {
                _ChangeParameterCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>>)System.Delegate.Combine( _ChangeParameterCanceled_event_, value );
                GC.KeepAlive( this );
            }
            remove
            {
                _ChangeParameterCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>>)System.Delegate.Remove( _ChangeParameterCanceled_event_, value );
                GC.KeepAlive( this );
            }
        }
        private void raise_ChangeParameterCanceled( IDistribution sender, ModifyValueCanceledEventArgs<double> arg )
		{
			if (! Module1.IsNullReference( _ChangeParameterCanceled_event_ ))
				_ChangeParameterCanceled_event_( sender, arg );
			GC.KeepAlive( this );
		}
        protected void fire_ChangeParameterCanceled( IDistribution sender, ModifyValueCanceledEventArgs<double> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_ChangeParameterCanceled( sender, arg );
        }

        /// <summary>
        /// The four units events mirror the four parameter events but carry String values; the
        /// Units indexer hands their fire_ helpers to the undo manager.
        /// </summary>
        [field: NonSerialized] private EventHandler<IDistribution, ModifyingValueEventArgs<String>> _ChangingUnits_event_;
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<String>> ChangingUnits
		{
			add
			{
				_ChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<String>>)System.Delegate.Combine( _ChangingUnits_event_, value );
				GC.KeepAlive( this );
			}
			remove
			{
				_ChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<String>>)System.Delegate.Remove( _ChangingUnits_event_, value );
				GC.KeepAlive( this );
			}
		}
        private void raise_ChangingUnits( IDistribution sender, ModifyingValueEventArgs<String> arg )
		{
			if (! Module1.IsNullReference( _ChangingUnits_event_ ))
				_ChangingUnits_event_( sender, arg );
			GC.KeepAlive( this );
		}
        protected void fire_ChangingUnits( IDistribution sender, ModifyingValueEventArgs<String> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_ChangingUnits( sender, arg );
        }

        [field: NonSerialized] private EventHandler<IDistribution, ModifyingValueEventArgs<String>> _AfterChangingUnits_event_;
        public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<String>> AfterChangingUnits
		{
			add
			{
				_AfterChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<String>>)System.Delegate.Combine( _AfterChangingUnits_event_, value );
				GC.KeepAlive( this );
			}
			remove
			{
				_AfterChangingUnits_event_ = (EventHandler<IDistribution, ModifyingValueEventArgs<String>>)System.Delegate.Remove( _AfterChangingUnits_event_, value );
				GC.KeepAlive( this );
			}
		}
        private void raise_AfterChangingUnits( IDistribution sender, ModifyingValueEventArgs<String> arg )
		{
			if (! Module1.IsNullReference( _AfterChangingUnits_event_ ))
				_AfterChangingUnits_event_( sender, arg );
			GC.KeepAlive( this );
		}
        protected void fire_AfterChangingUnits( IDistribution sender, ModifyingValueEventArgs<String> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_AfterChangingUnits( sender, arg );
        }

        [field: NonSerialized] private EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<String>> _ChangedUnits_event_;
        public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<String>> ChangedUnits
		{
			add
			{
				_ChangedUnits_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<String>>)System.Delegate.Combine( _ChangedUnits_event_, value );
				GC.KeepAlive( this );
			}
			remove
			{
				_ChangedUnits_event_ = (EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<String>>)System.Delegate.Remove( _ChangedUnits_event_, value );
				GC.KeepAlive( this );
			}
		}
        private void raise_ChangedUnits( IDistribution sender, ModifiedValueWithUndoEventArgs<String> arg )
		{
			if (! Module1.IsNullReference( _ChangedUnits_event_ ))
				_ChangedUnits_event_( sender, arg );
			GC.KeepAlive( this );
		}
        protected void fire_ChangedUnits( IDistribution sender, ModifiedValueWithUndoEventArgs<String> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_ChangedUnits( sender, arg );
        }

        [field: NonSerialized] private EventHandler<IDistribution, ModifyValueCanceledEventArgs<String>> _ChangeUnitsCanceled_event_;
        public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<String>> ChangeUnitsCanceled
        {
            add
            {
                _ChangeUnitsCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<String>>)System.Delegate.Combine( _ChangeUnitsCanceled_event_, value );
                GC.KeepAlive( this );
            }
            remove
            {
                _ChangeUnitsCanceled_event_ = (EventHandler<IDistribution, ModifyValueCanceledEventArgs<String>>)System.Delegate.Remove( _ChangeUnitsCanceled_event_, value );
                GC.KeepAlive( this );
            }
        }
        private void raise_ChangeUnitsCanceled( IDistribution sender, ModifyValueCanceledEventArgs<String> arg )
		{
			if (! Module1.IsNullReference( _ChangeUnitsCanceled_event_ ))
				_ChangeUnitsCanceled_event_( sender, arg );
			GC.KeepAlive( this );
		}
        protected void fire_ChangeUnitsCanceled( IDistribution sender, ModifyValueCanceledEventArgs<String> arg )
        {
            // We "fire" the "virtual event" here, and use the above method as thunk.
            raise_ChangeUnitsCanceled( sender, arg );
        }


        // PROPERTIES ////////////////////////////////////////////
        [NonSerialized] private unsafe boost.math.DistributionImpl* _boostImpl;
        //
        [field: NonSerialized] private Common.DataManagement.UndoManager _undoManager;
        /// <summary>
        /// NonSerialized, so a deserialized instance gets its value from the serialization
        /// constructor, which sets Throw.
        /// </summary>
        [NonSerialized] private IDistribution.ErrorBehavior _currBehavior;
        //
        //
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

        //
        //
        public virtual Pair<Double,Double> PreferredDisplayRange( )
        {
            // By default the display range is the distribution's full support; derived types with
            // unbounded support can override this to give a finite window.
            return Support( );
        }
        //
        public virtual IReadOnlyList< Pair<Double,Double> > CriticalPoints( )
        {
            // Returns one shared empty list for all instances, so nothing is allocated per call;
            // it is exposed only as IReadOnlyList.
            return DistributionBase.EMPTY_CRIT_PTS;
        }
        //
        public virtual Log CheckDistribution( )
        {
            // Convenience overload that starts from an empty Log and returns whatever the abstract
            // overload produces.
            return CheckDistribution( new Log( ) );
        }
        //
        private String _units;
        public virtual String Units
        {
            get 
            {
                return _units;
            }
            // Every plain assignment becomes an undoable change with a new, empty UndoPack, so the
            // indexer below holds the only change logic.
            set { this[new UndoPack("")] = value; }
        }

        /// <summary>
        /// Setter-only indexer keyed by an undo pack, letting callers group a units change with
        /// other undoable changes in one pack.
        /// </summary>
        public virtual String this [IUndoPack undos]
        {
            set 
            {
                // Uses string value equality, so assigning "m" when Units is already "m", or null
                // over null, returns at once with no events and no undo entry.
                if ( value == this.Units )
                    return;
                else
                {
                    // Copies the old value into a local because the manager takes it by ref; for
                    // "m" changed to "km", val starts as "m" and value is "km".
                    String val = this.Units;

                    // ResetUnits is passed as the direct writer, so the manager can set or restore
                    // _units without re-entering this indexer and recording another undo step.
                    UndoManager.ExecuteUndoablePropertyChange<IDistribution,String>( 
                        this,
                        "Distribution",
                        "Units",
                        ref val,
                        value,
                        ResetUnits,
                        this.fire_ChangingUnits,
                        this.fire_AfterChangingUnits,
                        this.fire_ChangedUnits,
                        this.fire_ChangeUnitsCanceled,
                        this.RaisePropertyChanged,
                        this.GetType( ).GetProperty( "Units", Type.EmptyTypes ),  // Reflection is damn-nice here.
                        "Units",
                        Common.Undoing.UtilFuncs.BuildChangeDescription<System.String>( "units", TypeName, Units, value ),
                        ref undos,
                        null,
                        true );
                }
            }
        }

		//
		//
        [JsonIgnore]
        public virtual Boolean IsDiscrete
        {
            // Continuous by default; a discrete distribution overrides this to return true.
            get
            {
                return false;
            }
        }
		//
		//
        [JsonIgnore]
        public virtual Boolean IsInvariant
        {
            // Get-only auto-property; the constructors here never assign it, so in this class it
            // reads false unless a derived class overrides it.
            get;
        }
		//
        public override String ToString()
        {
            // Uses the type name alone, so two distributions of the same kind with different
            // parameters print the same.
            return TypeName;
        }

        // Since only the most-derived class must implement ISerializable, I am probably doing this wrong but
        // I did not find anything in the documentation for how "friends" of the most-derived class could handle
        // the undo manager in a more appropriate way.
        [JsonIgnore]
        protected Common.DataManagement.UndoManager UndoManager
        {
		    get
            {
                // The backing field is NonSerialized; both constructors create a fresh manager, so
                // undo history does not survive serialization.
                return _undoManager;
            }
		    set
            {
                _undoManager = value;
            }
        }


		// CLASS METHODS
        protected virtual unsafe void Reset( boost.math.DistributionImpl*impl )
        {
            // The previous native implementation is deleted before the pointer is replaced, so
            // this object owns impl from here on.
            Module1.delete( _boostImpl, 8ul );

            _boostImpl = impl;
        }
        //
        protected unsafe Double NextVariate( boost.random.bernoulli_distribution*rng, IRandomNumberGenerator gen )
        {
            // Delegates to the three-argument overload with a location of 0.0, so the Bernoulli
            // outcome is not shifted.
            return NextVariate( rng, gen, 0.0 );
        }
        //
        protected unsafe IRandomNumberGenerator CreateVariateGenerator( boost.random.bernoulli_distribution*rng, IRandomNumberGenerator gen )
        {
            // With a location of 0.0 the returned generator yields 0 or 1.
            return CreateVariateGenerator( rng, gen, 0.0 );
        }
        //
        protected unsafe IRandomNumberGenerator CreateVariateGenerator( boost.random.bernoulli_distribution*rng, IRandomNumberGenerator gen, Double location )
        {
            // The caller owns the returned wrapper and must Dispose it to release its native
            // Bernoulli generator.
            return new BoostVariateGenerator( rng, gen, location );
        }

        
        // Helper class for allowing Boost distributions to handle RNGs generally.
        private partial class BoostVariateGenerator : IRandomNumberGenerator, IDisposable
        {
            /// <summary>
            /// Native generator owned by this wrapper; it is set to null once released so a second
            /// release is skipped.
            /// </summary>
            private unsafe boost.random.bernoulli_generator*_bvg;

			/// <summary>
			/// Offset added to every draw, turning the 0/1 outcome into location or location + 1.
			/// </summary>
			private Double _location;
            //
            public unsafe Double Next( )
            {
                // Maps the native boolean draw to 1 or 0 and adds the offset, so with _location
                // 3.0 a true draw gives 4.0 and a false draw gives 3.0.
                return (Module1.InvokeVariateGenerator( _bvg ) ? 1 : 0) + _location;
            }
            //
            [System.Runtime.CompilerServices.SpecialName]
            public virtual Double  op_FunctionCall( )
            {
                // Function-call form of Next, so the wrapper can also be invoked like a callable
                // generator object.
                return Next( );
            }
            //
            public Double Min
            {
                get
                {
                    // The wrapper reports no bounds, so code that handles generators in general
                    // must not query Min or Max on one.
                    throw new NotSupportedException( "Variate generators do not support the Min and Max functions." );
                }
            }
            //
            public Double Max
            {
                get
                {
                    throw new NotSupportedException( "Variate generators do not support the Min and Max functions." );
                }
            }


            // Dispose pattern
            private unsafe void ReleaseGenerator( )
            {
                // The null check and the reset below make repeated Dispose calls harmless.
                if ( _bvg!=null)
                {
                    Module1.DeleteBernoulliGenerator( _bvg, 1u );
                    _bvg = null;
                }

                GC.KeepAlive( this );  // because finializer/destructor might use a class member and cause a benign AccessViolationException
            }

            /// <summary>
            /// Releases the native generator only when disposing is true; a call with false
            /// releases nothing here.
            /// </summary>
            protected virtual void Dispose( [MarshalAs( UnmanagedType.U1 )] Boolean disposing )
            {
                if ( disposing )
                {
                    ReleaseGenerator( );
                }
            }

            public void Dispose()
            {
                // Releases the native generator, then suppresses finalization because nothing is
                // left to clean up.
                Dispose( true );
                GC.SuppressFinalize( this );  // "Destructor" for class!
                GC.KeepAlive( this );  // because finializer/destructor might use a class member and cause a benign AccessViolationException
            }
        }


		// CONSTRUCTORS
        protected void ResetUnits( String u )
        {
            // Writes the field directly with no events, no undo record and no property-change
            // notification; the undo manager uses it to apply and revert units changes.
            _units = u;
        }
        //
        protected unsafe DistributionBase( SerializationInfo info, ValueType context )
        {
            // Serialization constructor: it sets no units and no native implementation, and
            // creates a fresh undo manager with the Throw error behaviour.
            _boostImpl = null; // Derived classes will need to initialize/configure this later.
            _undoManager = new UndoManager( );
            _currBehavior = IDistribution.ErrorBehavior.Throw;
            //
            return;
        }
        //
        protected unsafe DistributionBase( boost.math.DistributionImpl* impl )
        {
            // Takes ownership of impl, which Reset or DestroyImplementation later frees.
            _boostImpl = impl;
            _undoManager = new UndoManager( );
            _currBehavior = IDistribution.ErrorBehavior.Throw;
        }


		// DESTRUCTORS
		// Destructor pattern
        protected virtual void Dispose( [MarshalAs( UnmanagedType.U1 )] Boolean disposing )
        {
            // Native cleanup happens only on the disposing path, through DestroyImplementation; a
            // call with false leaves the implementation alone.
            if ( disposing )
            {
                DestroyImplementation( );
            }
        }

        //
        public void Dispose()
        {
            // Public entry point that runs the disposing path and then suppresses finalization.
            Dispose( true );
            GC.SuppressFinalize( this );  // "Destructor" for class!
            GC.KeepAlive( this );  // because finializer/destructor might use a class member and cause a benign AccessViolationException
        }
        
        
        // Do not serialize.
        [NonSerialized]  private static List< Pair<Double,Double> > EMPTY_CRIT_PTS = new List<Pair<double,double>>( );
    }
    
}
