using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

using Common.DataManagement;


namespace Common.Distributions {
	/// <summary>
	/// The base IDistribution implementation mostly facilitating serialization, undo, and event mechanism
	/// </summary>
	/// <seealso cref="Common.Distributions.IDistribution"/>
	/// <seealso cref="Common.Distributions.DiscreteDist"/>
	[Serializable()]
	public abstract partial class DistributionBase6 : Common.Util.PropertyChangedBase, IDistribution, ISerializable, IDeserializationCallback, IDisposable {
		/// <summary>
		/// The wrapped native distribution implementation.
		/// </summary>
		[NonSerialized()]
		private unsafe boost.math.normal_distribution* _boostImpl;
		/// <summary>
		/// The undo manager through which changes to this distribution are made undoable.
		/// </summary>
		[NonSerialized()]
		private UndoManager _undoManager;

		/// <summary>
		/// The error behavior is not serialized; both constructors set it to Throw, so a
		/// deserialized instance always starts by throwing, whatever behavior it had before.
		/// </summary>
		[NonSerialized()]
		private IDistribution.ErrorBehavior _currBehavior;
		/// <summary>
		/// The units text is the only field in this part that is not marked NonSerialized; the
		/// other fields are rebuilt by the constructors or by OnDeserialization.
		/// </summary>
		private string _units;

		/// <summary>
		/// Constructor provided specifically to serializers.
		/// </summary>
		/// <remarks>The implementation of this constructor is merely a place-holder, being explicit about
		/// the null impl. By-and-large classes deriving from this one are expected to define a serialization
		/// constructor that properly fills-out their members from the values described by the serialized
		/// information object, this one merely gets visibility rules appropriate (so the constructor should
		/// be protected virtual in derivatives).</remarks>
		/// <param name="info">The instance to read from to deserialize the object.</param>
		/// <param name="context">The serialization context (not used).</param>
		protected unsafe DistributionBase6(SerializationInfo info, ValueType context) { 
			// The native pointer cannot survive serialization. It stays null until the derived
			// type rebuilds it, normally in OnDeserialization, so native calls made before that
			// would use a null pointer.
			this._boostImpl = null; 
			// Each instance gets its own undo manager, so undo history is never shared with the
			// instance that was serialized or cloned.
			this._undoManager = new UndoManager();
			this._currBehavior = IDistribution.ErrorBehavior.Throw; 
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="impl">The C++ implementation to be wrapped (subsequently, when the distribution is
		/// disposed the original C++ entity should also be destroyed).</param>
		protected unsafe DistributionBase6(boost.math.normal_distribution* impl) {
			// This instance takes ownership of impl: Reset deletes the old pointer when a new one
			// is supplied, and disposal goes through DestroyImpl, so the caller must not free impl
			// itself.
			this._boostImpl = impl;
			this._undoManager = new UndoManager();
			this._currBehavior = IDistribution.ErrorBehavior.Throw;
		}

		#region IDist Members
		/// <summary>
		/// Gets a random variate from the current distribution.
		/// </summary>
		/// <param name="gen">The random number generator; this is likely to be one of the pseudo-random number
		/// generators in Misc-Dist, but may be any supported in this domain (otheriwse an exception will 
		/// occur).</param>
		/// <returns>A random number from the distribution, parameterized by this type's members.</returns>
		public abstract double NextRandom(Common.Random.IRandomNumberGenerator gen);
		/// <summary>
		/// Checks the numeric submissions to the distribution to determine if the distribution might
		/// cause errors in computations.
		/// </summary>
		/// <remarks>All errors and/or warnings should be logged via the provided instance, and not
		/// thrown with exceptions. In production use, invoking the method should not generate exceptions
		/// (though they <em>could</em> result during the development or testing stages.)</remarks>
		/// <param name="errLog">A log into which any arguments are logged.</param>
		/// <returns>A Log instance on which performed operations are logged; the instance provided, or a new
		/// instance on failure.</returns>
		public abstract Common.Logging.Log CheckDistribution(Common.Logging.Log errLog);
		/// <summary>
		/// Gets a flag indicates whether the distribution is 'usable' -- that is, its parameterization
		/// is legal such that it can be used; also verifies that the instance has not been disposed.
		/// </summary>
		/// <remarks>
		/// If/when this (abstract) method is overridden, note the basil class's members are responsible for
		/// checking remote resources (to verify that they are not disposed), and for doing a cheap evaluation
		/// of the parameters of the distribution - typically signs, reasonable fit for an LCR membership,
		/// discreteness, etc.
		/// </remarks>
		[System.Text.Json.Serialization.JsonIgnore()]
		public abstract bool IsUsable { get; } 
		/// <summary>
		/// Gets a clone of the current instance of the distribution type.
		/// </summary>
		/// <remarks>The clone instance is exacly the same as the cloned instance -- it derives from the
		/// same point (prior to cloning), and is independent of the original instance (so undos on either does not
		/// impact the other).</remarks>
		/// <returns>A new instance of the same distribution type as the current instance, initialized with values 
		/// in the current instance. Note that the returned clone is 'detatched' -- the idea of "same version" has
		/// no meaning in the new distribution, so timeline components using this type will receive a new version ID.</returns>
		public abstract IDistribution Clone();

		/// <summary>
		/// Gets a string equivalent essentially like a key used to identify the type in the distribution namespace.
		/// </summary>
		public abstract string TypeName { get; }
		/// <summary>
		/// Produce a random number generator of the same type as the provided generator -- i.e., the user function
		/// that describes the distribution's functionality would use this new instance of the generator to
		/// produce random variates.
		/// </summary>
		/// <param name="gen">The generator that will be used to produce variates (the same as is derived for
		/// this distribution by subseqent calls).</param>
		/// <returns>An instance of a random number generator of the same type as the provided instance, ready to
		/// produce variates using the provided generator, for this distribution.</returns>
		public abstract Common.Random.IRandomNumberGenerator VariateGenerator(Common.Random.IRandomNumberGenerator gen);
		/// <summary>
		/// Generic "detail" (arranged around a particular deliminator); usually useful for generic displays of
		/// the type's identification and parameterization (the values of the public properties).
		/// </summary>
		/// <param name="delim">The deliminator between members of the detailed string.</param>
		/// <returns>A description of the type, and its parameterization.</returns>
		public abstract string ToShortDetailString(string delim);
		/// <summary>
		/// Generic "detail" (arranged around ' ' as a deliminator); usually useful for generic displays of
		/// the type's identification and parameterization (the values of the public properties).
		/// </summary>
		/// <returns>A description of the type, and its parameterization.</returns>
		public abstract string ToShortDetailString();
		/// <summary>
		/// Generic "detail" (arranged around a particular deliminator); usually useful for generic displays of
		/// the type's identification and parameterization (the values of the public properties, 
		/// and other bits of state like errors, etc.)
		/// </summary>
		/// <param name="delim">The deliminator between members of the detailed string.</param>
		/// <returns>A description of the type, and its parameterization.</returns>
		public abstract string ToDetailString(string delim);
		/// <summary>
		/// Generic "detail" (arranged around ' ' as a deliminator); usually useful for generic displays of
		/// the type's identification and parameterization (the values of the public properties, and other bits
		/// of state like errors, etc.)
		/// </summary>
		/// <returns>A description of the type, and its parameterization.</returns>
		public abstract string ToDetailString();
		/// <summary>
		/// Implements the <see cref="ISerializable"/> interface and returns the data you need to
		/// serialize the current instance.
		/// </summary>
		/// <param name="info">A <see cref="SerializationInfo"/> instance that contains the data to be serialized.</param>
		/// <param name="context">A <see cref="StreamingContext"/> instance that contains the destination of the serialized stream.</param>
		/// <remarks>The exposed <c>protected instance</c> serialization constructor should always be implemented by
		/// the derived class as a 'placeholder', because of the way this method works.</remarks>
		[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags=System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
		public abstract void GetObjectData(SerializationInfo info, StreamingContext context);
		/// <summary>
		/// Invoke this method when the object is deserialized -- it allows Misc-Dist deserializable members
		/// (specifically the Boost impl) to reconstruct the impl (pointer) instance.
		/// </summary>
		/// <param name="sender">Not used.</param>
		public abstract void OnDeserialization(object sender);
		/// <summary>
		/// Verifies that the current instance's properties are usable - i.e., bad parameterizations (properties)
		/// do not result in exceptions, but instead the IDistribution properties are set to reflect the current
		/// state (and if not valid, the usable flag set to false). Implementing classes should check for error
		/// conditions (like strictly increasing numbers for uniform distributions, positive for scale
		/// parameters, non-zero for probability normalizing parameters, etc). This function is also responsible
		/// for creating (or updating) the instance that tabulates dependent properties to the distribution,
		/// 'current_props'.
		/// </summary>
		/// <exception cref="System.ObjectDisposedException">If the instance has been disposed.</exception>
		protected abstract void VerifyUsable();
		/// <summary>
		/// Tests for equality between the current instance and the provided instance; derived classes
		/// provide a complete accounting of the distribution. In addition to comparing
		/// the parameterizations, classes deriving from this should most likely involve the LCR membership,
		/// the Displayable settings, and possibly other "hidden" parameters of distributions.
		/// 
		/// This method is the deep state equivalent (that is, same point in time - if changes are subsequently
		/// made, then perhaps the two are no longer equal). 
		/// </summary>
		/// <param name="dist">The other distribution instance to which this one should be compared.</param>
		/// <returns><c>true</c> if the current instance should be considered an equivalent
		/// distribution to the provided instance, <c>false</c> otherwise.</returns>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public abstract bool Equals(IDistribution dist);
		#endregion
		/// <summary>
		/// Replaces the wrapped native implementation, deleting the previous one.
		/// </summary>
		/// <param name="impl">The new implementation to be wrapped.</param>
		protected virtual unsafe void Reset(boost.math.normal_distribution* impl) {
			// The old implementation is deleted before the new pointer is stored. Passing the
			// pointer that is already held would delete it and then keep the freed pointer, and
			// callers must drop any copies of the old pointer.
			Module1.delete(_boostImpl, 16ul);
			this._boostImpl = impl;
		}

		
		/// <summary>
		/// Wraps a boost random number generator in a 'normal' <see cref="Common.Random.IRandomNumberGenerator"/>
		/// framework type, usable tin a relatively straight-forward way by components of Misc-Dist.
		/// </summary>
		/// <param name="rng">The impl to be wrapped into the framework's idea of a random number generator.</param>
		/// <param name="gen">The random number generator being used in the normal Misc-Dist framework; the
		/// <see cref="Common.Random.IRandomNumberGenerator.ToString()"/> and clone methods will translate to
		/// the provided instance.</param>
		/// <returns>A random number generator instance that may be used to generate (pseudo) random variates from
		/// any boost distribution via the normal Misc-Dist framework.</returns>
		protected unsafe Common.Random.IRandomNumberGenerator CreateVariateGenerator(boost.random.normal_distribution* rng, Common.Random.IRandomNumberGenerator gen) { 
			// A location of 0.0 leaves the variates unchanged, so this overload returns the raw
			// output of the wrapped generator.
			return CreateVariateGenerator(rng, gen, 0.0);
		}

		/// <summary>
		/// Wraps a boost random number generator in a framework random number generator whose
		/// variates are displaced by the provided location.
		/// </summary>
		/// <param name="rng">The impl to be wrapped into the framework's idea of a random number generator.</param>
		/// <param name="gen">The random number generator being used in the normal Misc-Dist framework.</param>
		/// <param name="location">The displacement added to each variate.</param>
		/// <returns>A random number generator instance producing the displaced variates.</returns>
		protected unsafe Common.Random.IRandomNumberGenerator CreateVariateGenerator(boost.random.normal_distribution* rng, Common.Random.IRandomNumberGenerator gen, double location) { 
			// The returned generator owns its native state and frees it on Dispose, so callers
			// should dispose it once they have finished drawing variates.
			return new ShiftedVariateGenerator(rng, gen, location);
		}

		/// <summary>
		/// Wraps a boost variate generator into a Misc-Dist framework random number generator,
		/// adding a displacement to each variate produced.
		/// </summary>
		/// <seealso cref="Random.IRandomNumberGenerator"/>
		private partial class ShiftedVariateGenerator : Random.IRandomNumberGenerator, IDisposable {
			/// <summary>
			/// The native variate-generator state, freed by ReleaseGenerator when the wrapper is
			/// disposed.
			/// </summary>
			private unsafe boost.random.normal_generator* _bvg;
			private double _location;
			/// <summary>
			/// Gets the next double value from the boost random number generator.
			/// </summary>
			/// <returns>The next random variate from the implementation of the boost random number generator,
			/// adjusted by the provided displacement location.</returns>
			public unsafe double Next() { 
				// The shift is added after drawing. For example, a raw variate of 1.25 with a
				// location of 3.0 returns 4.25.
				return (Module1.NextVariate(this._bvg) + this._location);
			}
			/// <summary>
			/// Gets the next double value from the boost random number generator.
			/// </summary>
			/// <returns>The next random variate from the implementation of the boost random number generator,
			/// adjusted by the provided displacement location.</returns>
			public virtual double op_FunctionCall() { 
				// The function-call form draws from the same sequence as Next, so mixing the two
				// calls does not restart or skip the stream.
				return Next();
			}
			/// <summary>
			/// Not implemented for this kind of random number generator...
			/// </summary>
			public double Min { get { throw new NotSupportedException("Variate generators do not support the Min and Max functions."); } }
			/// <summary>
			/// Not implemented for this kind of random number generator...
			/// </summary>
			public double Max { get { throw new NotSupportedException("Variate generators do not support the Min and Max functions."); } }
			/// <summary>
			/// Deletes the wrapped boost variate generator, if any.
			/// </summary>
			private unsafe void ReleaseGenerator() { 
				// The null check skips the delete when there is no native state. The pointer is
				// cleared afterwards, so a second Dispose does not delete it again.
				if (this._bvg != null) {
					Module1.DeleteNormalGenerator(this._bvg, 1u);
					this._bvg = null;
				}
				System.GC.KeepAlive(this);
			}
			/// <summary>
			/// Cleans up the wrapped implementation.
			/// The <see cref="IDisposable"/> pattern.
			/// </summary>
			/// <param name="disposing">Indicates whether a deterministic or non-deterministic disposing is requested; true means deterministic.</param>
			protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing) { 
				// Native state is released only on explicit disposal. With no finalizer shown, a
				// wrapper that is never disposed does not free its generator.
				if (disposing)
					 ReleaseGenerator();
			}
			
			/// <summary>
			/// The <see cref="IDisposable"/> pattern's Dispose method.
			/// </summary>
			public void Dispose() { 
				// SuppressFinalize comes after the cleanup, so finalization is only skipped once
				// the resources have already been released.
				Dispose(true); 
				System.GC.SuppressFinalize(this); 
				System.GC.KeepAlive(this);
			}
		}

		#region support for generically accepting user 'external' events, like log reporting
		/// <summary>
		/// Gets or sets how Misc-Dist should handle errors in evaluating properties on this class.
		/// </summary>
		[System.Text.Json.Serialization.JsonIgnore()]
		public virtual Distributions.IDistribution.ErrorBehavior CurrentErrorBehavior {
			// The getter and setter only read and write the field, without events or undo, so
			// changing the error behavior cannot be undone.
			get { IDistribution.ErrorBehavior retVal = _currBehavior; return retVal; }
			set { _currBehavior = value; }
		}
		/// <summary>
		/// Gets the 'acceptable' range, generally considered as useful in graphical displays of distributions. 
		/// the method Support will give the full range... 
		/// </summary>
		/// <returns>A pair of values indicating the supported (acceptable) range of the
		/// current distribution.</returns>
		/// <seealso cref="Support"/>
		public virtual Util.Pair<double,double> PreferredDisplayRange() {
			// By default the display range is the full support, so derived types with unbounded
			// support should override this to give a finite range for displays.
			return Support();
		}

		#endregion

		#region implementations of the core and extra members of the IDistribution interface
		/// <summary>
		/// Gets the specified critical point(s) of the distribution (those points known as critical points
		/// regardless of the values of the configurable members of the distribution, e.g., for a 
		/// Lognormal(2.9,2) distribution, X=0 is a critical point).
		/// </summary>
		/// <returns>A list of points (possibly empty, or even null), identified as critical points.</returns>
		public virtual IReadOnlyList<Util.Pair<double, double>> CriticalPoints() {
			// Every instance that does not override this method returns the same shared list, so
			// callers must never change it.
			return EMPTY_CRIT_PTS;
		}
		/// <summary>
		/// This static list is shared by all distribution types; adding to it would give every
		/// non-overriding distribution those critical points.
		/// </summary>
		private static List<Util.Pair<double,double>> EMPTY_CRIT_PTS = new List<Util.Pair<double,double>>();
		/// <summary>
		/// Checks the numeric submissions to the distribution to determine if the distribution might
		/// cause errors in computations.
		/// </summary>
		/// <remarks>All errors and/or warnings should be logged via the provided instance, and not
		/// thrown with exceptions. In production use, invoking the method should not generate exceptions
		/// (though they <em>could</em> result during the development or testing stages.)</remarks>
		/// <returns>A new Log instance on which performed operations are logged.</returns>
		public virtual Logging.Log CheckDistribution() {
			// This convenience overload always starts from a new log, so earlier log entries are
			// never carried over.
			return CheckDistribution(new Logging.Log());
		}
		/// <summary>
		/// Gets the units for this distribution - just a bit of text conveyed by the distribution that
		/// might be used to display the range of values that the distribution supports (for example, 
		/// "inches" or "days").
		/// </summary>
		public virtual string Units { get { string retVal = _units; return retVal; } set { this[new Undoing.UndoPack("")] = value; } }
		/// <summary>
		/// Updates the type's hidden 'units' field -- no events are raised, nor are any changes set on the undo
		/// manager. The method is used by a setter that implements undo and event raising.
		/// </summary>
		/// <param name="u">The new value; this method assumes it is valid.</param>
		protected void ResetUnits(string u) {
			// This setter bypasses events and undo. It is passed to the undo manager as the apply
			// step, so running undo or redo does not fire the events again.
			_units = u;
		}
		/// <summary>
		/// Updates the units of the distribution (for example, for an LCR, 'days').
		/// </summary>
		/// <seealso cref="Common.Undoing.IUndoManagerIndexer"/>
		public virtual string this[Undoing.IUndoPack undos] {
			set { 
				// Assigning the current units again does nothing: no events, no undo entry and no
				// property-changed notice. The comparison is by string value and is
				// case-sensitive.
				if (value == Units) {GC.KeepAlive(this); return;} 
			
				// oldUnits holds the old value by reference for the undo manager, which needs it both
				// to build the undo step and to restore it on cancel.
				string oldUnits = Units;
				// The callbacks are given in the order the change runs: apply, changing,
				// after-changing, changed, canceled, and then property-changed.
				UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>(
					this, "Distribution", nameof(Units), ref oldUnits
					, value, this.ResetUnits, this.fire_ChangingUnits
					, this.fire_AfterChangingUnits, this.fire_ChangedUnits
					, this.fire_ChangeUnitsCanceled, this.RaisePropertyChanged,
					this.GetType().GetProperty(nameof(Units), Type.EmptyTypes), nameof(Units)
					, Undoing.UtilFuncs.BuildChangeDescription("units", TypeName, this.Units, value), ref undos
					, null, true);

				// KeepAlive keeps this instance reachable while the delegates bound to its methods
				// are in use.
				GC.KeepAlive(this);
			}
		}

		#region IDist Members
		/// <summary>
		/// Tests whether this distribution is a discrete distribution, based on the current parameter settings;
		/// if the distribution has a large number of maximum values supported, this will return false.
		/// </summary>
		[System.Text.Json.Serialization.JsonIgnore()]
		public virtual bool IsDiscrete { get { bool retVal = false; return retVal; } }
		/// <summary>
		/// Determines whether the current instance has invariant properties (i.e., the type is degenerate,
		/// and arguments that are allowed to change does not change the nature of the distribution).
		/// </summary>
		[System.Text.Json.Serialization.JsonIgnore()]
		public virtual bool IsInvariant { get; }

		/// <summary>
		/// Gets a string equivalent reliably used to identify the type in the distribution namespace.
		/// </summary>
		public override string ToString() {
			// ToString returns TypeName alone, so two instances with different parameters produce
			// the same text; use ToDetailString to tell them apart.
			return this.TypeName;
		}
		#endregion
		#endregion
		#region UndoManager instance
		/// <summary>
		/// Needed to get/set low-level undo manager behaviors by undoable items participating in
		/// distribution types (declared here to avoid multiple virtual declarations in deriving
		/// types).
		/// </summary>
		[System.Text.Json.Serialization.JsonIgnore()]
		protected UndoManager UndoManager { get { UndoManager retVal = _undoManager; return retVal; } set { _undoManager = value; } }
		#endregion


        /// <summary>
        /// Virtual <see cref="IDisposable"/> 'Dispose Pattern'.
        /// </summary>
        /// <param name="disposing">Indicates disposing was requested by the 'IDisposable' pattern, or by the
        /// object deconstructor</param>
        protected virtual void Dispose(bool disposing) {
			// The native implementation is destroyed only when disposal is explicit, so a
			// finalizer call with false leaves it in place.
			if (disposing)
				DestroyImpl();
        }
	
		/// <summary>
		/// Releases the resources held by this distribution (the <see cref="IDisposable"/> pattern).
		/// </summary>
		public void Dispose() { 
			// Dispose is sealed, so derived types add their own cleanup by overriding
			// Dispose(bool) and never replace this entry point.
			Dispose(true); 
			System.GC.SuppressFinalize(this); 
  			System.GC.KeepAlive(this);
		}
	}
}
