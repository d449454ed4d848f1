/*
 * Defines an abstract base for probability distributions that may wrap an unmanaged Boost.Math
 * distribution through a raw pointer, while derived types supply sampling, checks, cloning and
 * text output. Units is the one value stored here, and writes to it go through the undo-pack
 * indexer. That indexer hands the old and new value, a setter callback and the before, after,
 * changed and canceled event raisers to the UndoManager. The native pointer, undo manager, error
 * behavior and every event are marked non-serialized, and both constructors set up a fresh undo
 * manager with Throw behavior. A nested generator adds a fixed location to variates from a native
 * Boost generator and frees that generator on Dispose.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Security.Permissions;
using System.Text.Json.Serialization;
using Common.DataManagement;
using Common.Events;
using Common.Logging;
using Common.Random;
using Common.Util;
using Common.Undoing;

namespace Common.Distributions
{
[Serializable]
public abstract partial class DistributionBase4 : PropertyChangedBase,
    IDistribution, ISerializable, IDeserializationCallback, IDisposable
{
/// <summary>
/// For curves that do not define any critical points, this
/// array is returned when CriticalPoints() is called.
/// </summary>
[NonSerialized]
private static List<Pair<double, double>> EMPTY_CRIT_PTS =
    new List<Pair<double, double>>();

/// <summary>
/// Native distribution this object owns; the serialization constructor leaves it null, and Reset
/// deletes whatever is held before storing a new pointer.
/// </summary>
[NonSerialized]
private unsafe boost.math.DistributionImpl* _boostImpl;

/// <summary>
/// Built anew in each constructor instead of being serialized; the Units indexer uses whichever
/// manager is set when a change happens.
/// </summary>
[NonSerialized]
private UndoManager _undoManager;

/// <summary>
/// Not serialized, so a deserialized object starts at Throw whatever was set before.
/// </summary>
[NonSerialized]
private IDistribution.ErrorBehavior _currBehavior;

/// <summary>
/// Assigned only in ResetUnits, which is the setter callback given to the UndoManager, so units
/// never change outside undo tracking.
/// </summary>
private string _units;

#region Constructor(s)

/// <summary>
/// Reads nothing from info and leaves the native pointer null; restoring state is up to derived
/// types.
/// </summary>
protected unsafe DistributionBase4( SerializationInfo info, ValueType context )
{
    _boostImpl = null;
    _undoManager = new UndoManager();
    _currBehavior = IDistribution.ErrorBehavior.Throw;
}

/// <summary>
/// Constructs a new distribution object around the unmanaged distribution
/// which is managed by Boost.Math. Not all derived types will take this
/// argument. It is mostly a convenience for those that simply specify a
/// distribution name and its parameters.
/// </summary>
/// <param name="impl">The pointer to the unmanaged memory that
/// contains the concrete Boost distribution.</param>
protected unsafe DistributionBase4( boost.math.DistributionImpl* impl )
{
    // The object takes over this pointer: a later Reset deletes it before storing the replacement.
    _boostImpl = impl;
    _undoManager = new UndoManager();
    _currBehavior = IDistribution.ErrorBehavior.Throw;
}

#endregion

#region IDistribution Methods

#region Events

/// <summary>
/// Each event has a private raise_ that invokes handlers only when some are attached, and a
/// protected fire_ wrapper. Because fire_ is protected, the parameter events can be raised only
/// from this class or a derived type, and nothing here raises them. Handlers are dropped on
/// serialization.
/// </summary>
[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>>
               ChangingParameter;
private void raise_ChangingParameter( IDistribution sender,
                                      ModifyingValueEventArgs<double> arg )
{ ChangingParameter?.Invoke(sender, arg); }
protected void fire_ChangingParameter( IDistribution sender,
                                       ModifyingValueEventArgs<double> arg )
{ raise_ChangingParameter(sender, arg); }

[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<double>>
               AfterChangingParameter;
private void raise_AfterChangingParameter( IDistribution sender,
                                           ModifyingValueEventArgs<double> arg )
{ AfterChangingParameter?.Invoke(sender, arg); }
protected void fire_AfterChangingParameter( IDistribution sender,
                                            ModifyingValueEventArgs<double> arg )
{ raise_AfterChangingParameter(sender, arg); }

[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>>
               ChangedParameter;
private void raise_ChangedParameter( IDistribution sender,
                                     ModifiedValueWithUndoEventArgs<double> arg )
{ ChangedParameter?.Invoke(sender, arg); }
protected void fire_ChangedParameter( IDistribution sender,
                                      ModifiedValueWithUndoEventArgs<double> arg )
{ raise_ChangedParameter(sender, arg); }

[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>>
               ChangeParameterCanceled;
private void raise_ChangeParameterCanceled( IDistribution sender,
                                            ModifyValueCanceledEventArgs<double> arg )
{ ChangeParameterCanceled?.Invoke(sender, arg); }
protected void fire_ChangeParameterCanceled( IDistribution sender,
                                             ModifyValueCanceledEventArgs<double> arg )
{ raise_ChangeParameterCanceled(sender, arg); }

/// <summary>
/// The four units fire_ methods are passed as delegates to ExecuteUndoablePropertyChange, which
/// decides when each is raised.
/// </summary>
[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>>
               ChangingUnits;
private void raise_ChangingUnits( IDistribution sender,
                                  ModifyingValueEventArgs<string> arg )
{ ChangingUnits?.Invoke(sender, arg); }
protected void fire_ChangingUnits( IDistribution sender,
                                   ModifyingValueEventArgs<string> arg )
{ raise_ChangingUnits(sender, arg); }

[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyingValueEventArgs<string>>
               AfterChangingUnits;
private void raise_AfterChangingUnits( IDistribution sender,
                                       ModifyingValueEventArgs<string> arg )
{ AfterChangingUnits?.Invoke(sender, arg); }
protected void fire_AfterChangingUnits( IDistribution sender,
                                        ModifyingValueEventArgs<string> arg )
{ raise_AfterChangingUnits(sender, arg); }

[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>>
               ChangedUnits;
private void raise_ChangedUnits( IDistribution sender,
                                 ModifiedValueWithUndoEventArgs<string> arg )
{ ChangedUnits?.Invoke(sender, arg); }
protected void fire_ChangedUnits( IDistribution sender,
                                  ModifiedValueWithUndoEventArgs<string> arg )
{ raise_ChangedUnits(sender, arg); }

[field: NonSerialized]
public virtual event Common.Events.UtilFuncs.EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>>
               ChangeUnitsCanceled;
private void raise_ChangeUnitsCanceled( IDistribution sender,
                                        ModifyValueCanceledEventArgs<string> arg )
{ ChangeUnitsCanceled?.Invoke(sender, arg); }
protected void fire_ChangeUnitsCanceled( IDistribution sender,
                               ModifyValueCanceledEventArgs<string> arg )
{ raise_ChangeUnitsCanceled(sender, arg); }

#endregion Events

/// <summary>
/// Excluded from JSON as well as from binary serialization, so it is never persisted.
/// </summary>
[JsonIgnore]
public virtual IDistribution.ErrorBehavior CurrentErrorBehavior
{
    get { return _currBehavior; }
    set { _currBehavior = value; }
}

#region Random variates methods

public abstract double NextRandom( IRandomNumberGenerator gen );

public abstract IRandomNumberGenerator VariateGenerator( IRandomNumberGenerator gen );

#endregion

/// <summary>
/// Defaults to the whole support; derived types can narrow it for display.
/// </summary>
public virtual Pair<double, double> PreferredDisplayRange()
{ return Support(); }

/// <summary>
/// Returns one shared static empty list, so callers get an empty result rather than null.
/// </summary>
public virtual IReadOnlyList<Pair<double, double>> CriticalPoints()
{ return EMPTY_CRIT_PTS; }

public abstract Log CheckDistribution( Log errLog );

/// <summary>
/// Starts a fresh Log and returns whatever the abstract overload returns.
/// </summary>
public virtual Log CheckDistribution()
{ return CheckDistribution(new Log()); }

#region Properties

public virtual string Units
{ get { return _units; } set { this[new UndoPack("")] = value; } }

/// <summary>
/// Units are written through this indexer so every change goes through undo tracking; a plain
/// assignment to Units comes here with an undo pack of its own.
/// </summary>
public virtual string this[IUndoPack undos]
{
    set
    {
        // An equal value returns at once, so no events fire and no undo entry is made; setting "m"
        // when Units is already "m" does nothing.
        if (value == Units) { return; }
        // The old value is copied to a local because it is passed by ref. The call also gets the
        // reflected Units property, the name used for RaisePropertyChanged, and a description
        // built from TypeName and the old and new units.
        string units = Units;
        UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>( this, "Distribution", "Units",
            ref units, value, ResetUnits, fire_ChangingUnits, fire_AfterChangingUnits,
            fire_ChangedUnits, fire_ChangeUnitsCanceled, RaisePropertyChanged,
            GetType().GetProperty("Units", Type.EmptyTypes), "Units",
            Common.Undoing.UtilFuncs.BuildChangeDescription<string>("units", TypeName, Units, value),
            ref undos, null, true );
    }
}

/// <summary>
/// Defaults to false; derived types may override.
/// </summary>
[JsonIgnore]
public virtual bool IsDiscrete
{ get { return false; } }

[JsonIgnore]
public virtual bool IsInvariant
{ get { return false; } }

[JsonIgnore]
public abstract bool IsUsable
{ get; }

#endregion Properties

#region Methods

public override string ToString()
{ return TypeName; }

public abstract IDistribution Clone();

public abstract string TypeName
{ get; }

public abstract string ToShortDetailString( string delim );

public abstract string ToShortDetailString();

public abstract string ToDetailString( string delim );

public abstract string ToDetailString();

#endregion Methods

#endregion IDistribution Methods

#region ISerializable Methods

/// <summary>
/// The immediate caller must hold serialization-formatter permission.
/// </summary>
[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
public abstract void GetObjectData( SerializationInfo info, StreamingContext context );

public abstract void OnDeserialization( object sender );

#endregion ISerializable Methods

#region Protected Methods/Properties

/// <summary>
/// The setter lets a derived type swap in another manager, which later units changes then record
/// into.
/// </summary>
[JsonIgnore]
protected UndoManager UndoManager
{
    get { return _undoManager; }
    set { _undoManager = value; }
}

protected abstract void VerifyUsable();

/// <summary>
/// The held pointer is deleted before the new one is stored, so impl must not be the pointer
/// already held.
/// </summary>
protected virtual unsafe void Reset( boost.math.DistributionImpl* impl )
{
    Module1.delete(_boostImpl, 8);
    _boostImpl = impl;
}

public abstract bool Equals(IDistribution dist);

/// <summary>
/// The returned generator adds location to each raw variate: with location 2, a raw 0.5 becomes
/// 2.5.
/// </summary>
protected unsafe IRandomNumberGenerator CreateVariateGenerator( boost.random.exponential_distribution* rng, IRandomNumberGenerator gen, double location )
{
    return new ShiftedVariateGenerator(rng, gen, location);
}

/// <summary>
/// Used by the UndoManager both to apply and to revert a change; it writes the field directly and
/// raises no events.
/// </summary>
protected void ResetUnits( string u )
{ _units = u; }

#endregion Protected Methods/Properties

#region Finalizer/dispose methods

/// <summary>
/// Releases resources only when isDisposing is true; a false call releases nothing.
/// </summary>
protected virtual void Dispose( bool isDisposing )
{ if (isDisposing) { disposeImpl(); } }

/// <summary>
/// KeepAlive keeps the object reachable until release finishes, and SuppressFinalize stops a later
/// finalizer run.
/// </summary>
public void Dispose()
{ Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }

#endregion Finalizer/dispose methods

#region Private Details

private partial class ShiftedVariateGenerator :
    IRandomNumberGenerator, IDisposable
{
    /// <summary>
    /// Native generator that produces the unshifted variates; set to null once released.
    /// </summary>
    private unsafe boost.random.VariateGenerator* _bvg;
    /// <summary>
    /// Constant added to every variate Next returns.
    /// </summary>
    private double _location;

    public unsafe double Next() { return Module1.NextVariate(_bvg) + _location; }

    /// <summary>
    /// Gives the same result as Next under the special name op_FunctionCall.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    public virtual double op_FunctionCall() { return Next(); }

    /// <summary>
    /// Min and Max always throw NotSupportedException, so callers must not ask this generator for
    /// its range.
    /// </summary>
    public double Min
    { get { throw new NotSupportedException("Variate generators do not support the Min and Max functions."); } }

    public double Max
    { get { throw new NotSupportedException("Variate generators do not support the Min and Max functions."); } }

    private unsafe void disposeImpl()
    {
        // The field is cleared before deletion, so a second Dispose finds null and deletes
        // nothing.
        var generator =_bvg;
        _bvg = null;
        if (generator != null) Module1.DeleteExponentialGenerator(generator, 1u);
        // Keeps this object alive until the native delete has returned.
        GC.KeepAlive(this);
    }

    protected virtual void Dispose( bool isDisposing )
    { if (isDisposing) { disposeImpl(); } }

    public void Dispose()
    { Dispose(true); GC.SuppressFinalize(this); GC.KeepAlive(this); }
}

#endregion Private Details

}
}
