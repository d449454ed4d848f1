#pragma warning disable CS1591  // needed here due to Autogenerator stuff for property changed bases

using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Text.Json.Serialization;
using Common.Random;
using Common.DataManagement;
using Common.Events;
using Common.Logging;
using Common.Undoing;
using Common.Util;



namespace Common.Distributions
{
  /// <summary>
  /// A concrete class that implements some of the funcitonality
  /// of a generic <see cref="IDistribution"/>.  Most classes derived
  /// from this class do not provide support for continuous probability
  /// distribution functions.
  /// </summary>
  [Serializable]
  public abstract partial class DistributionBase8 : PropertyChangedBase, IDistribution, ISerializable, IDeserializationCallback, IDisposable
  {

#region IDistribution Event and Delegate Definitions

    /// <summary>
    /// Fire this event when one of this distribution's values is about to be changed.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> _ChangingParameter_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter
    {
      add
      {
        // Delegate.Combine builds a new invocation list. Adding the same handler twice makes it
        // run twice.
        _ChangingParameter_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Combine(_ChangingParameter_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        // Delegate.Remove takes out only the last occurrence of a handler. Removing a handler that
        // was never added does nothing.
        _ChangingParameter_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Remove(_ChangingParameter_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
    {
      // With no subscribers, raising the event does nothing and does not throw.
      if (!(_ChangingParameter_event_ is null))
      {
        // Handlers run in the order they were added. An exception from one handler stops the rest
        // from running and passes up to the caller.
        _ChangingParameter_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="ChangingParameter"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
    {
      raise_ChangingParameter(sender, arg);
    }

    /// <summary>
    /// Fire this event after one of this distribution's values has been changed to the value it
    /// will have when this event returns.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> _AfterChangingParameter_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter
    {
      add
      {
        _AfterChangingParameter_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Combine(_AfterChangingParameter_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        _AfterChangingParameter_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>>)System.Delegate.Remove(_AfterChangingParameter_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
    {
      if (!(_AfterChangingParameter_event_ is null))
      {
        _AfterChangingParameter_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="AfterChangingParameter"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
    {
      raise_AfterChangingParameter(sender, arg);
    }

    /// <summary>
    /// Fire this event after one of the distribution's values has been changed and
    /// provides an <see cref="IUndoPack"/> object that can be used to undo the change.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> _ChangedParameter_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter
    {
      add
      {
        _ChangedParameter_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>>)System.Delegate.Combine(_ChangedParameter_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        _ChangedParameter_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>>)System.Delegate.Remove(_ChangedParameter_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg)
    {
      if (!(_ChangedParameter_event_ is null))
      {
        _ChangedParameter_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="ChangedParameter"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg)
    {
      raise_ChangedParameter(sender, arg);
    }

    /// <summary>
    /// Fire this event when some action has caused a change to a distribution's value
    /// to be canceled.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> _ChangeParameterCanceled_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled
    {
      add
      {
        _ChangeParameterCanceled_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>>)System.Delegate.Combine(_ChangeParameterCanceled_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        _ChangeParameterCanceled_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>>)System.Delegate.Remove(_ChangeParameterCanceled_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg)
    {
      if (!(_ChangeParameterCanceled_event_ is null))
      {
        _ChangeParameterCanceled_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="ChangeParameterCanceled"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg)
    {
      raise_ChangeParameterCanceled(sender, arg);
    }

    /// <summary>
    /// Fire this event when the specified distribution's units are about to be changed.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> _ChangingUnits_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> ChangingUnits
    {
      add
      {
        _ChangingUnits_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Combine(_ChangingUnits_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        _ChangingUnits_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Remove(_ChangingUnits_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
    {
      if (!(_ChangingUnits_event_ is null))
      {
        _ChangingUnits_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="ChangingUnits"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
    {
      raise_ChangingUnits(sender, arg);
    }

    /// <summary>
    /// Fire this event after one of a distribution's values has been changed to the value it
    /// will have when this event returns.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> _AfterChangingUnits_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>> AfterChangingUnits
    {
      add
      {
        _AfterChangingUnits_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Combine(_AfterChangingUnits_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        _AfterChangingUnits_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>>)System.Delegate.Remove(_AfterChangingUnits_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
    {
      if (!(_AfterChangingUnits_event_ is null))
      {
        _AfterChangingUnits_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="AfterChangingUnits"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
    {
      raise_AfterChangingUnits(sender, arg);
    }

    /// <summary>
    /// Fire this event after one of the distribution's values has been changed and
    /// provides an <see cref="IUndoPack"/> object that can be used to undo the change.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> _ChangedUnits_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> ChangedUnits
    {
      add
      {
        _ChangedUnits_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>>)System.Delegate.Combine(_ChangedUnits_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        _ChangedUnits_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>>)System.Delegate.Remove(_ChangedUnits_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg)
    {
      if (!(_ChangedUnits_event_ is null))
      {
        _ChangedUnits_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="ChangedUnits"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg)
    {
      raise_ChangedUnits(sender, arg);
    }

    /// <summary>
    /// Fire this event when some action has caused a change to a distribution's value
    /// to be canceled.
    /// </summary>
    [NonSerialized]
    private Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> _ChangeUnitsCanceled_event_;
    /// <inheritdoc />
    public virtual event Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled
    {
      add
      {
        _ChangeUnitsCanceled_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>>)System.Delegate.Combine(_ChangeUnitsCanceled_event_, value);
        GC.KeepAlive(this);
      }
      remove
      {
        _ChangeUnitsCanceled_event_ = (Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>>)System.Delegate.Remove(_ChangeUnitsCanceled_event_, value);
        GC.KeepAlive(this);
      }
    }

    private void raise_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg)
    {
      if (!(_ChangeUnitsCanceled_event_ is null))
      {
        _ChangeUnitsCanceled_event_(sender, arg);
      }
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Helper method that calls the <see cref="ChangeUnitsCanceled"/> event handler 
    /// (if it's not null).
    /// </summary>
    /// <param name="sender">The object to pass as the sender parameter to the event handler.</param>
    /// <param name="arg">The object to pass as the argument parameter to the event handler.</param>
    protected void fire_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg)
    {
      raise_ChangeUnitsCanceled(sender, arg);
    }
#endregion

    /// <summary>
    /// The error mode is not serialized, so every new or deserialized instance starts out throwing
    /// on domain errors.
    /// </summary>
    [NonSerialized]
    private IDistribution.ErrorBehavior _currBehavior = IDistribution.ErrorBehavior.Throw;
    /// <summary>
    /// The current error behavior to use when a function encounters a domain error.
    /// </summary>
    [JsonIgnore]
    public virtual IDistribution.ErrorBehavior CurrentErrorBehavior
    {
      get
      {
        // Derived types can override this, so the stored mode is not necessarily the one in
        // effect.
        IDistribution.ErrorBehavior result = _currBehavior;  return result;
      }
      set
      {
        _currBehavior = value;
      }
    }

    /// <summary>
    /// Due to the definition of this class, it doesn't know what a pleasing range of
    /// values would be when charting this distribution's density function, so
    /// this member function returns <see cref="Support"/>.
    /// </summary>
    /// <returns>
    /// A <see cref="Pair{T1,T2}"/> object containing the min and max of a pleasing range
    /// of values useful to a user when charting this distribution's density function.
    /// </returns>
    public virtual Pair<double, double> PreferredDisplayRange()
    {
      // The display range is the full support; a derived type with infinite support should
      // override this to give a range that can be charted.
      Pair<double, double> result = Support();  return result;
    }

    /// <summary>
    /// An empty list of critical points.
    /// </summary>
    [NonSerialized]
    private static List<Pair<double, double>> EMPTY_CRIT_PTS = new List<Pair<double, double>>();
    /// <summary>
    /// Because the definition of this class doesn't know details about this distribution,
    /// it cannot know the critical points, so it returns an empty list.
    /// </summary>
    /// <returns>
    /// An (empty) <see cref="IReadOnlyList{T}"/> collection of <see cref="Pair{T1,T2}"/>
    /// providing pleasing (x,y) coordinates useful as centers of gratuitous lighting effects
    /// in a chart of this distribution's density function.
    /// </returns>
    public virtual IReadOnlyList<Pair<double, double>> CriticalPoints()
    {
      // Always returns the same shared empty instance, never null.
      IReadOnlyList<Pair<double, double>> result = EMPTY_CRIT_PTS;  return result;
    }

    /// <summary>
    /// Does some simplistic checks to verify this distribution, returns
    /// a log of results.
    /// <para>
    /// Derived classes often override this function to do more specific
    /// verification and reporting.
    /// </para>
    /// </summary>
    /// <returns>A new <see cref="Log"/> object containing results</returns>
    public virtual Log CheckDistribution()
    {
      // Each call starts a new log; use the overload to add results to an existing one.
      Log result = CheckDistribution(new Log());  return result;
    }

    /// <summary>
    /// The units in which a value of this distribution is expressed.
    /// </summary>
    public virtual string Units
    {
      get
      {
        // Null until units are set, because the field has no initializer.
        string result = _units;  return result;
      }
      set { this[new UndoPack("")] = value; }
    }
    /// <summary>
    /// Sets the <see cref="IDistribution.Units"/> of this distribution.
    /// </summary>
    /// <param name="undos">
    /// The <see cref="IUndoPack"/> object into which undo objects will be added in order to undo
    /// the effect of this function;
    /// if no undo objects are created, no undo actions will occur when this method returns.
    /// </param>
    /// <returns>This distribution</returns>
    public virtual string this[IUndoPack undos]
    {
      set
      {
        // An unchanged value returns before anything happens, so no change events fire and no undo
        // step is added to undos.
        if (value == Units)
          return;
        // Seeded with the current units so the undo manager holds the old value; ResetUnits is
        // what writes the new value into _units.
        var newValue = Units;
        // The change description is built from Units before the change runs, so it names the old
        // and new units in that order. ResetUnits and the four fire_ helpers are passed as
        // callbacks, so the undo manager decides when the value is written and which events are
        // raised.
        UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>(this, "Distribution", nameof(Units), ref newValue, value,
          ResetUnits, fire_ChangingUnits, fire_AfterChangingUnits, fire_ChangedUnits, fire_ChangeUnitsCanceled, RaisePropertyChanged,
          GetType().GetProperty(nameof(Units), Type.EmptyTypes), nameof(Units), Undoing.UtilFuncs.BuildChangeDescription("units", TypeName, Units, value),
          ref undos, null, true);
      }
    }
    /// <summary>
    /// True if this distribution is a discrete distribution (that is, it only has integer values in its domain);
    /// false if it's continuous.
    /// </summary>
    [JsonIgnore]
    public virtual bool IsDiscrete
    { get { bool result = false;  return result; } }

    /// <summary>
    /// True if this distribution is entirely concentrated at a single point; false otherwise.
    /// </summary>
    [JsonIgnore]
    public abstract bool IsInvariant { get; }

    /// <summary>
    /// Provides a string representation of this distribution.  Currently returns
    /// the distribution's type name.
    /// </summary>
    /// <returns>The distribution's type name.</returns>
    public override string ToString()
    {
      string result = TypeName;  return result;
    }

    [JsonIgnore]
    protected DataManagement.UndoManager UndoManager
    {
      get
      {
        DataManagement.UndoManager result = _undoManager;  return result;
      }
      set
      {
        _undoManager = value;
      }
    }
    /// <summary>
    /// Not serialized, so each deserialized instance starts with a new, empty undo history.
    /// </summary>
    [NonSerialized]
    private UndoManager _undoManager = new UndoManager();

    /// <summary>
    /// Replaces the <see cref="IDistribution.Units"/> of this distribution
    /// with the specified value.
    /// <para>
    /// This function is really only intended to be called by the <see cref="DistributionBase8.Units"/>
    /// indexer, but might be useful under certain circumstances.
    /// </para>
    /// </summary>
    /// <param name="u">The new units string for this distribution.</param>
    protected void ResetUnits(string u)
    {
      // Writes the field directly, so no events are raised and no undo step is recorded.
      _units = u;
    }

    private string _units;

    /// <summary>
    /// Rebuilds nothing from info. The error mode goes back to Throw and a new undo manager is
    /// created, because those fields are not serialized; units stay null.
    /// </summary>
    protected DistributionBase8(SerializationInfo info, StreamingContext context)
      :base()
    {
    }

    #region Disposable Support

    /// <summary>
    /// The new instance takes ownership of impl, and Reset frees it later.
    /// </summary>
    protected unsafe DistributionBase8(boost.math.DistributionImpl* impl) : base()
    {
      _boostImpl = impl;
    }

    /// <inheritdoc />
    public void Dispose()
    {
      // Releases the resources of derived types before finalization is turned off.
      Dispose(true);
      GC.SuppressFinalize(this);
      GC.KeepAlive(this);
    }
    /// <inheritdoc />
    protected virtual void Dispose(bool disposing)
    {
      // Only the explicit Dispose path reaches DisposeDerived. The base class does not free
      // _boostImpl here.
      if (disposing)
      {
        // Dispose derived managed IDisposable objects.
        DisposeDerived();
      }
    }

    [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
    public abstract void GetObjectData(SerializationInfo info, StreamingContext context);
    public abstract void OnDeserialization(object sender);

#endregion

    /// <summary>
    /// Calculates a next random variate.  Derived classes must implement this function.
    /// </summary>
    /// <param name="gen">
    /// The <see cref="IRandomNumberGenerator"/> object
    /// providing the uniform random deviates used to generate the next random variate.
    /// </param>
    /// <returns>A random variate</returns>
    public abstract double NextRandom(IRandomNumberGenerator gen);

    /// <summary>
    /// Checks this distribution's parameters, adding messages to the specified <see cref="Log"/> object.
    /// </summary>
    /// <param name="errLog">The log container to use to record results of the check.</param>
    /// <returns>The specified <see cref="Log"/> object</returns>
    public abstract Log CheckDistribution(Log errLog);

    /// <inheritdoc />
    [JsonIgnore]
    public abstract bool IsUsable { get; }

    /// <summary>
    /// Returns a clone of this distribution derived classes.
    /// </summary>
    public abstract IDistribution Clone();

    /// <inheritdoc />
    public abstract string TypeName { get; }

    /// <inheritdoc />
    public abstract IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen);

    public abstract string ToShortDetailString(string delim);
    public abstract string ToShortDetailString();
    public abstract string ToDetailString(string delim);
    public abstract string ToDetailString();

    /// <summary>
    /// Verifies that this distribution is usable.  Derived classes must implement this function.
    /// </summary>
    protected abstract void VerifyUsable();

    /// <summary>
    /// Compares this distribution with the specified one.  Derived classes must implement this function.
    /// </summary>
    /// <param name="dist">The distribution to compare with.</param>
    /// <returns>True if both distributions are equal; false otherwise.</returns>
    public abstract bool Equals(IDistribution dist);

    /// <summary>
    /// Not serialized, so a deserialized instance starts with no native core.
    /// </summary>
    [NonSerialized]
    private unsafe boost.math.DistributionImpl* _boostImpl = null;

    /// <summary>
    /// Resets the pointer to the managed boost implementation core.  Takes ownership of the
    /// passed pointer.
    /// If the boost impl core has already been allocated is will be deallocated automatically
    /// prior to resetting to the passed value.
    /// <para>
    /// No argument validation is performed in the base implementation to verify parameter
    /// values complying with the requirements of the impl.
    /// </para>
    /// </summary>
    /// <param name="impl">The new boost impl pointer to be used henceforth.</param>
    protected virtual unsafe void Reset(boost.math.DistributionImpl* impl)
    {
      // Frees the core this instance currently owns before adopting the new pointer, so each
      // instance owns at most one core at a time. The first call frees the null set by the field
      // initializer. Passing the pointer already held frees it and then keeps the dangling
      // pointer.
      Module1.delete(_boostImpl, 16ul);
      // From here on this instance owns impl; the caller must not free it or hand it to another
      // distribution.
      _boostImpl = impl;
    }

    protected unsafe double NextRandomFromEngine(boost.RngDistribution* rng, IRandomNumberGenerator gen)
    {
      // Same as asking for a shift of zero; the engine's variates are returned as they are.
      double result = NextRandomFromEngine(rng, gen, 0d);  return result;
    }
    protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.RngDistribution* rng, IRandomNumberGenerator gen)
    {
      // Builds a generator with a shift of zero.
      IRandomNumberGenerator result = CreateVariateGenerator(rng, gen, 0d);  return result;
    }

    protected unsafe IRandomNumberGenerator CreateVariateGenerator(boost.RngDistribution* rng, IRandomNumberGenerator gen, double location)
    {
      // The generator takes the location given here, so every value it returns is shifted by that
      // amount.
      return new BoostRandomGenerator(rng, gen, location);
    }

    /// <summary>
    /// A boost::variate_generator wrapped in an <see cref="IRandomNumberGenerator"/>, containing a shift.
    /// </summary>
    private partial class BoostRandomGenerator : IRandomNumberGenerator, IDisposable
    {

      public unsafe double Next()
      {
        // Every variate is shifted by _location. For example, an engine value of 2.5 with a
        // location of 10 returns 12.5; the overloads without a location pass 0, so their values
        // come out unshifted.
        double result = Module1.GenerateVariate(_bvg) + _location;  return result;
      }
      public virtual double op_FunctionCall()
      {
        double result = Next();  return result;
      }

      public double Min
      {
        get
        {
          // A variate generator has no fixed range to report, so asking for a bound always throws.
          throw new NotSupportedException("Variate generators do not support the Min and Max functions.");
        }
      }

      public double Max
      {
        get
        {
          // Throws for the same reason as Min; callers must not assume either bound exists.
          throw new NotSupportedException("Variate generators do not support the Min and Max functions.");
        }
      }

      private unsafe boost.random.VariateGenerator* _bvg;
      private double _location;
      private unsafe void disposeInternal()
      {
        // Nothing is freed when no native generator is held. The pointer is cleared after
        // freeing.
        if (this._bvg != null)
        {
          Module1.DeleteUniformGenerator(this._bvg, 1u);
          this._bvg = null;
        }
        // Keeps this object reachable until the native call returns, so a finalizer cannot run
        // while _bvg is in use.
        GC.KeepAlive(this);
      }

      /// <inheritdoc />
      protected virtual void Dispose(bool disposing)
      {
        // The native generator is released only on an explicit Dispose call; nothing is freed on
        // the finalizer path.
        if (disposing)
        {
          // Release the native variate generator.
          disposeInternal();
        }
      }
      /// <inheritdoc />
      public void Dispose()
      {
        // Frees the native generator first, then turns off finalization because nothing is left to
        // release.
        Dispose(true);
        GC.SuppressFinalize(this);
        GC.KeepAlive(this);
      }
    }
  }
}
