using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Text.Json.Serialization;
using Common.Events;
using Common.Logging;
using Common.Random;
using Common.Undoing;

namespace Common.Distributions
{
	/// <summary>
	/// Base class for Boost-based distributions which wraps up a common set of methods for events, computation of the random variate, etc.
	/// Allows us to template out a lot of parameter/event boilerplate that we could not if not using classes.
	/// </summary>
	[Serializable]
	public abstract partial class DistributionBase3 : Util.PropertyChangedBase, IDistribution, ISerializable, IDeserializationCallback, IDisposable
	{
		/// <summary>
		/// Computes a single, stochastic sample from this distribution given a  random number generator.
		/// </summary>
		/// <param name="gen">The generator to sample from.</param>
		/// <returns>A random value distributed as per this distribution.</returns>
		public abstract double NextRandom(IRandomNumberGenerator gen);

		/// <summary>
		/// Checks whether this distribution has any "strange" issues with it -- i.e., badly set parameters
		/// or situations that, while technically legal, are often unintentional (e.g., a negative mean triangular distribution).
		/// </summary>
		/// <param name="errLog">The log to which to write any issues discovered.</param>
		/// <returns>The (moved) errLog log passed in, for convenience.</returns>
		public abstract Log CheckDistribution(Log errLog);

		/// <summary>
		/// Determines if this distribution is credible.  This is left to the implementing class, and
		/// may or may not be based on a distribution looking "reasonable" or it abstractly being usable.
		/// </summary>
		[JsonIgnore]
		public abstract bool IsUsable { get; }

		/// <summary>
		/// Creates a clone of this distribution that is as close as possible.
		/// </summary>
		/// <returns>An IDistribution object that is equivalent to this distribution as far as possible.</returns>
		public abstract IDistribution Clone();

		/// <summary>
		/// Gets the concrete type name of this distribution for use in reporting and change descriptions, etc.
		/// </summary>
		public abstract string TypeName { get; }

		/// <summary>
		/// Given a random number generator, this generates a new one that samples from this distribution.
		/// For example, an IRandom object, "r", will have some sequence of next values.  A uniform distribution
		/// differs from this by returning values uniformly distributed between given minimum and maximum values.
		/// </summary>
		/// <param name="gen">The generator of initial (preferably 0-1 uniform distributed) variates.</param>
		/// <returns>A generator that is sampling from this distribution.</returns>
		public abstract IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen);

		/// <summary>
		/// Computes a detailed, but short, description of this distribution with defining parameters separated by the given delimiter.
		/// A "short" description is just about as long as is good for output to a CSV column, so 100 or so characters.  For shorter, see the overload with
		/// no delimiter argument.
		/// </summary>
		/// <param name="delim">The string delimiter.</param>
		/// <returns>A detailed string description of this distribution.</returns>
		public abstract string ToShortDetailString(string delim);

		/// <summary>
		/// Computes a detailed, but short, description of this distribution.
		/// A "short" description is just about as long as is good for output to a CSV column,
		/// so fewer than 100 characters or so.
		/// </summary>
		/// <returns>A detailed string description of this distribution.</returns>
		public abstract string ToShortDetailString();

		/// <summary>
		/// Provides a detailed string description of this distribution with defining parameters separated by the given delimiter.
		/// </summary>
		/// <param name="delim">The string delimiter.</param>
		/// <returns>Detailed string description of this distribution.</returns>
		public abstract string ToDetailString(string delim);

		/// <summary>
		/// Provides a detailed string description of this distribution.
		/// </summary>
		/// <returns>Detailed string description of this distribution.</returns>
		public abstract string ToDetailString();

		/// <summary>
		/// Serialization of class information -- implementing classes must serialize
		/// the members defined in this base class.
		/// </summary>
		[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
		public abstract void GetObjectData(SerializationInfo info, StreamingContext context);

		/// <summary>
		/// Implementations must finish their deserialization here.
		/// </summary>
		/// <param name="sender">The object that initiated the callback.</param>
		public abstract void OnDeserialization(object sender);

		/// <summary>
		/// Verifies that this distribution is usable, throwing if not.
		/// </summary>
		/// <exception cref="Exceptions.ArgumentException">If distribution not usable.</exception>
		protected abstract void VerifyUsable();

		/// <summary>
		/// Determines if this object is equal to the given one.
		/// </summary>
		/// <param name="dist">The (non-null) distribution to compare against this one.</param>
		/// <returns>True if they are equal, false if not.</returns>
		public abstract bool Equals(IDistribution dist);

		/// <summary>
		/// Event signature for a modifying event on changing a numeric value.  For example, the parameters
		/// of the distributions call this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg) {
			// A class with no subscribers raises nothing. The event field is not serialized, so a
			// deserialized object starts with no subscribers.
			if (ChangingParameter != null) {
				// Handlers run synchronously in subscription order. An exception from one handler
				// stops the rest and propagates to the caller of fire_ChangingParameter.
				ChangingParameter(sender, arg);
			}
		}
		/// <summary>
		/// Fires the <see cref="ChangingParameter"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg) {
			// The sender is passed through unchanged, so handlers may receive null when the caller
			// does not know it.
			raise_ChangingParameter(sender, arg);
			// GC.KeepAlive keeps this object reachable until every handler has returned. The same
			// call appears after each of the other fire_ helpers.
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Event signature for an <i>after-the-fact</i> event on modifying a numeric value.  For example, the parameters
		/// of the distributions call this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg) {
			// Same pattern as ChangingParameter: the event is raised only when at least one
			// handler is attached.
			if (AfterChangingParameter != null) {
				AfterChangingParameter(sender, arg);
			}
		}
		/// <summary>
		/// Fires the <see cref="AfterChangingParameter"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg) {
			raise_AfterChangingParameter(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Event signature for a <i>post-the-fact</i> event on modifying a numeric value.  For example, the parameters
		/// of the distributions call this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg) {
			// Handlers of the changed event receive args that carry undo information.
			if (ChangedParameter != null) {
				ChangedParameter(sender, arg);
			}
		}

		/// <summary>
		/// Fires the <see cref="ChangedParameter"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg) {
			raise_ChangedParameter(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Event signature for a <i>post-the-fact cancel-prep</i> event on modifying a numeric value.  For example, the parameters
		/// of the distributions call this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg) {
			// Cancel handlers run only when a change was canceled by the undo mechanism's
			// protocol.
			if (ChangeParameterCanceled != null) {
				ChangeParameterCanceled(sender, arg);
			}
		}
		/// <summary>
		/// Fires the <see cref="ChangeParameterCanceled"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg) {
			raise_ChangeParameterCanceled(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Event signature for a modifying event on changing a string value.  For example, the units
		/// of the distribution calls this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> ChangingUnits;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg) {
			// The units events mirror the parameter events but carry string values.
			if (ChangingUnits != null) {
				ChangingUnits(sender, arg);
			}
		}

		/// <summary>
		/// Fires the <see cref="ChangingUnits"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg) {
			raise_ChangingUnits(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Event signature for an <i>after-the-fact</i> event on modifying a string value.  For example, the units
		/// of the distribution calls this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> AfterChangingUnits;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg) {
			// The after-changing units stage, raised through the same null check.
			if (AfterChangingUnits != null) {
				AfterChangingUnits(sender, arg);
			}
		}

		/// <summary>
		/// Fires the <see cref="AfterChangingUnits"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg) {
			raise_AfterChangingUnits(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Event signature for a <i>post-the-fact</i> event on modifying a string value.  For example, the units
		/// of the distribution calls this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> ChangedUnits;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg) {
			// The post-change units stage. Its args carry the undo data for the units edit.
			if (ChangedUnits != null) {
				ChangedUnits(sender, arg);
			}
		}

		/// <summary>
		/// Fires the <see cref="ChangedUnits"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg) {
			raise_ChangedUnits(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Event signature for a <i>post-the-fact cancel-prep</i> event on modifying a string value.  For example, the units
		/// of the distribution calls this.
		/// </summary>
		[field: NonSerialized] // Don't serialize event callbacks
		public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled;

		/// <summary>
		/// Raises the event, calling all registered event handlers.  Allows us to catch the event
		/// and handle it so that no one else need worry about it.
		/// </summary>
		/// <param name="sender">Distribution raising the event (this).</param>
		/// <param name="arg">Event args.</param>
		private void raise_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg) {
			// The canceled units stage, raised only when subscribers exist.
			if (ChangeUnitsCanceled != null) {
				ChangeUnitsCanceled(sender, arg);
			}
		}
		/// <summary>
		/// Fires the <see cref="ChangeUnitsCanceled"/> event.  Utility notifies anyone interested in this event.  Convenience event
		/// for derived classes.
		/// </summary>
		/// <param name="sender">The sending object (calling the event), if known, else null.</param>
		/// <param name="arg">Event args (not-null).</param>
		protected void fire_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg) {
			raise_ChangeUnitsCanceled(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// Which exception behavior should be used, mostly for derived classes to query on a per-sample basis.
		/// Provided just as a nice, safe location to put it that is consistent across all distribution classes.
		/// </summary>
		[JsonIgnore]
		public virtual IDistribution.ErrorBehavior CurrentErrorBehavior { get => _currBehavior; set => _currBehavior = value; }

		/// <summary>
		/// A pair of values representing the minimum and maximum limits preferred for displaying this distribution.
		/// Defaults to the support of this distribution; override to provide a more useful range.
		/// </summary>
		/// <returns>The preferred display range.</returns>
		/// <seealso cref="CriticalPoints"/>
		public virtual Util.Pair<double, double> PreferredDisplayRange() => Support();

		/// <summary>
		/// List of values of interest for this distribution, like the min and max of a uniform distribution and the start and end of a step distribution.
		/// For distributions with no inherent divisions, like a normal distribution, the list returned is
		/// empty.
		/// </summary>
		/// <returns>A collection of values representing points of interest.</returns>
		public virtual IReadOnlyList<Util.Pair<double, double>> CriticalPoints() => EMPTY_CRIT_PTS;

		/// <summary>
		/// Checks issues with distribution that are "strange", but not necessarily illegal or even bad.
		/// </summary>
		/// <returns>Log of things to report to the user, might be "all clear".</returns>
		public virtual Log CheckDistribution() => CheckDistribution(new Log());

		/// <summary>
		/// Gets the units in which this distribution's quantity is measured (like "lbs" or "$" or "ozs").
		/// </summary>
		public virtual string Units { get => _units; set => this[new UndoPack("")] = value; }

		/// <summary>
		/// Sets the name of the units on this distribution's quantity measured, like "lbs" or "$".
		/// </summary>
		public virtual string this[IUndoPack undos] {
			set {
				// Equal strings end the setter here, so no event runs, no property-changed notice
				// is raised and no undo entry is recorded. The comparison is by value and uses the
				// virtual Units, so an override that reports a different value changes what counts
				// as a no-op.
				if (value == Units) { return; } // Setting to same value does not need a change event.
				// This snapshot of the current units is the value an undo brings back.
				string units = Units;
				// The old value is copied into a local because the undo manager takes it by ref;
				// the Units getter can be overridden, so the field itself is not passed.
				// ResetUnits is the setter the manager calls to apply the value on execute, undo
				// and redo. The four fire_ helpers run the changing, after-changing, changed and
				// canceled stages in order. The description is built from the old Units and the
				// new value before either is applied.
				UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>(this, "Distribution", nameof(Units), ref units, value, this.ResetUnits,
								  fire_ChangingUnits, fire_AfterChangingUnits, fire_ChangedUnits, fire_ChangeUnitsCanceled,
								  RaisePropertyChanged, GetType().GetProperty(nameof(Units), Type.EmptyTypes),
								  nameof(Units), Undoing.UtilFuncs.BuildChangeDescription<string>("units", TypeName, Units, value), ref undos, null, true);

			}
		}

		/// <summary>
		/// Continuous by default. Discrete distributions override this.
		/// </summary>
		[JsonIgnore]
		public virtual bool IsDiscrete => false;

		/// <summary>
		/// A get-only auto property with no initializer, so it stays false unless a derived class
		/// overrides it.
		/// </summary>
		[JsonIgnore]
		public virtual bool IsInvariant { get; }

		/// <summary>
		/// TypeName is abstract, so ToString always shows the concrete type name and never the
		/// parameters. Use ToDetailString for those.
		/// </summary>
		public override string ToString() => this.TypeName;

		#region To Implement in Derived

		/// <summary>
		/// Undo manager to which derived classes register all of their undoable actions.
		/// </summary>
		[JsonIgnore]
		protected DataManagement.UndoManager UndoManager { get => _undoManager; set => _undoManager = value; }
		/// <summary>
		/// When derived classes change their implementation, they must call this function to replace the implementation pointer;
		/// the previous native implementation is deleted.
		/// </summary>
		/// <param name="impl">The new implementation math-library pointer with which to replace the current one.</param>
		protected virtual unsafe void Reset(boost.math.cauchy_distribution* impl) {
			// The current native implementation is deleted before the new pointer is stored. The
			// object then always owns exactly one implementation. Passing the pointer it already
			// holds would delete that pointer and then store it again.
			Module1.delete(_boostImpl, 16ul); _boostImpl = impl; 
		} 
		
		/// <summary>
		/// Simple utility function to draw a random variate from the given native generator.
		/// This variant uses a location of zero.
		/// </summary>
		/// <param name="rng">The native random engine used in generating the variate.</param>
		/// <param name="gen">The random number generator being used in variate generation.</param>
		/// <returns>A random value distributed as per this distribution.</returns>
		protected unsafe double SampleFromNative(boost.random.cauchy_distribution *rng, IRandomNumberGenerator gen) => SampleFromNative(rng, gen, 0d);
		/// <summary>
		/// Simple utility function to create a generator that samples from this distribution through the given native generator.
		/// This variant uses a location of zero.
		/// </summary>
		/// <param name="rng">The native random engine used in generating variates.</param>
		/// <param name="gen">The random number generator being used in variate generation.</param>
		/// <returns>A generator that is sampling from this distribution.</returns>
		protected unsafe IRandomNumberGenerator CreateGeneratorNative(boost.random.cauchy_distribution *rng, IRandomNumberGenerator gen) => CreateGeneratorNative(rng, gen, 0d);
		/// <summary>
		/// Simple utility function to create a generator that samples from this distribution through the given native generator.
		/// This variant takes a location specifically.
		/// </summary>
		/// <param name="rng">The native random engine used in generating variates.</param>
		/// <param name="gen">The random number generator being used in variate generation.</param>
		/// <param name="location">The offset added to each variate.</param>
		/// <returns>A generator that is sampling from this distribution.</returns>
		protected unsafe IRandomNumberGenerator CreateGeneratorNative(boost.random.cauchy_distribution *rng, IRandomNumberGenerator gen, double location) => new BoostVariateGenerator(rng, gen, location);

		#endregion // To Implement in Derived

		#region Utility Funcs

		/// <summary>
		/// Used by the Undo mechanism to cleanly set the units name on this class.
		/// </summary>
		/// <param name="u">The new units name to set.</param>
		protected void ResetUnits(string u) { _units = u; }

		#endregion // Utility Funcs

		#region Construction and Finalization

		/// <summary>
		/// The serialization constructor starts with no native implementation. The derived class
		/// must call Reset to supply one. The undo manager and the error behavior are rebuilt here
		/// because those fields are not serialized.
		/// </summary>
		protected unsafe DistributionBase3(SerializationInfo info, System.ValueType context) { _boostImpl = null; _undoManager = new DataManagement.UndoManager(); _currBehavior = IDistribution.ErrorBehavior.Throw; }
		/// <summary>
		/// This object takes ownership of impl. Reset deletes it later.
		/// </summary>
		protected unsafe DistributionBase3(boost.math.cauchy_distribution* impl) { _boostImpl = impl; _undoManager = new DataManagement.UndoManager(); _currBehavior = IDistribution.ErrorBehavior.Throw; }

		/// <summary>
		/// Standard IDisposable pattern implementation that frees up native resources.
		/// </summary>
		/// <param name="disposing">True to call from dispose, false to call it from finalize.</param>
		protected virtual void Dispose(bool disposing)
		{
			// Native resources are released only on an explicit Dispose. Called with disposing
			// false, this method does nothing.
			if (disposing) {
				// Derived classes supply ReleaseNativeResources. An override of Dispose(bool)
				// should call this base version so that the release still happens.
				ReleaseNativeResources();
			}
		}

		/// <summary>
		/// Public Dispose method that calls the full, protected Dispose and suppresses finalization.
		/// Serves to clean up this object now instead of when the GC runs.
		/// </summary>
		public void Dispose()
		{
			// The full dispose runs first. Finalization is suppressed only after it returns, so an
			// exception leaves the object finalizable.
			Dispose(true);
			// Finalization is skipped because the resources have already been released.
			GC.SuppressFinalize(this);
			// This keeps the object alive until SuppressFinalize has completed.
			GC.KeepAlive(this);
		}

		#endregion // Construction and Finalization

		#region Data Members

		/// <summary>
		/// This is the only base-class field that is serialized. Units is null until it is set.
		/// </summary>
		private string _units;
		/// <summary>
		/// A raw native pointer cannot be serialized, so it is rebuilt through Reset after
		/// deserialization.
		/// </summary>
		[NonSerialized]
		private unsafe boost.math.cauchy_distribution *_boostImpl;
		/// <summary>
		/// Undo history is not persisted. A new, empty manager is created in each constructor.
		/// </summary>
		[NonSerialized]
		private DataManagement.UndoManager _undoManager;
		/// <summary>
		/// This field is not persisted, and both constructors reset it to Throw.
		/// </summary>
		[NonSerialized]
		private IDistribution.ErrorBehavior _currBehavior;
		/// <summary>
		/// This one shared empty list is returned by every CriticalPoints call that is not
		/// overridden. It is exposed as IReadOnlyList, but callers that cast it back to List and
		/// add items would change the result for every distribution.
		/// </summary>
		[NonSerialized]
		private static List<Util.Pair<double, double>> EMPTY_CRIT_PTS = new List<Util.Pair<double, double>>();

		/// <summary>
		/// Random number generator that draws from a native variate source, shifted by a location.
		/// </summary>
		private partial class BoostVariateGenerator : IRandomNumberGenerator, IDisposable
		{
			/// <summary>
			/// This generator owns this native variate source and frees it on Dispose.
			/// </summary>
			private unsafe boost.random.cauchy_generator *_bvg;
			/// <summary>
			/// Each native draw is shifted by this offset. For example, with a location of 5 and a
			/// raw draw of 1.2, Next returns 6.2. The two-argument factory methods pass 0, which
			/// leaves draws unshifted.
			/// </summary>
			private double _location;

			/// <summary>
			/// Each call advances the native variate source, so repeated calls give different
			/// values.
			/// </summary>
			public unsafe double Next() => Module1.NextVariate(_bvg) + _location;

			/// <summary>
			/// This is a functor-style alias for Next, with the same effect on the stream.
			/// </summary>
			public virtual double op_FunctionCall() => Next();

			/// <summary>
			/// A shifted variate source has no fixed bounds to report, so Min and Max throw instead
			/// of returning values.
			/// </summary>
			public double Min => throw new NotSupportedException("Variate generators do not support the Min and Max functions.");
			/// <summary>
			/// Like Min, this always throws NotSupportedException. Callers must not rely on bounds
			/// for these generators.
			/// </summary>
			public double Max => throw new NotSupportedException("Variate generators do not support the Min and Max functions.");
			
			#region Dispose and Finalize

			/// <summary>
			/// Frees the native variate source, if any.
			/// </summary>
			private unsafe void FreeVariateSource()
			{
				// The null check skips the native delete when no source is held. _bvg is
				// cleared afterwards, so a second Dispose finds no source to delete.
				if (_bvg != null) { Module1.DeleteCauchyGenerator(_bvg, 1u); _bvg = null; }
				// This keeps the generator reachable until the native delete has returned.
				GC.KeepAlive(this);
			}

			/// <summary>
			/// Standard IDisposable pattern implementation that frees up native resources.
			/// </summary>
			/// <param name="disposing">True to call from dispose, false to call it from finalize.</param>
			protected virtual void Dispose(bool disposing)
			{
				// The variate source is freed only on an explicit Dispose. The finalizer path
				// (disposing false) frees nothing.
				if (disposing) { FreeVariateSource(); }
			}

			/// <summary>
			/// Public Dispose method that calls the full, protected Dispose and suppresses finalization.
			/// Serves to clean up this object now instead of when the GC runs.
			/// </summary>
			public void Dispose()
			{
				// Dispose(true) frees the native variate source.
				Dispose(true);
				// After the source is freed, the finalizer is no longer needed.
				GC.SuppressFinalize(this);
				// This keeps the generator alive until SuppressFinalize has completed.
				GC.KeepAlive(this);
			}

			#endregion // Dispose and Finalize
		}

		#endregion // Data Members

	} // end class DistributionBase3

} // end namespace Common.Distributions
