using System;
using System.Linq;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;

using Common;
using Common.Util;
using Common.Events;
using Common.Logging;
using Common.Random;

using Common.Undoing;
using static Common.Events.UtilFuncs;
using UtilFuncs = Common.Util.UtilFuncs;
using UndoFuncs = Common.Undoing.UtilFuncs;

namespace Common.Distributions
{
  /// <summary>
  /// The fixed "distribution" for a deterministic value (ie a point in 1D-space).
  /// </summary>
  [Serializable, DisplayName("Fixed"), TypeName("fixed")]
  public partial class Fixed : IDistribution, INotifyPropertyChanged, IEquatable<Fixed>, IEquatable<double>, ISerializable, IDeserializationCallback, IDisposable
  {
    #region Events

    /// <summary>
    /// Raised as the fixed value is being changed.  This event is raised
    /// before the value is changed.
    /// </summary>
    public event EventHandler<Fixed, ModifyingValueEventArgs<double>> ChangingFixedValue;

    /// <summary>
    /// Forcibly raises the <see cref="ChangingFixedValue"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangingFixedValue(Fixed sender, ModifyingValueEventArgs<double> arg)
    {
      // A null list means no subscribers, and the call is skipped. The relay handler added in
      // every constructor normally makes the list non-null.
      if (ChangingFixedValue != null)
        ChangingFixedValue(sender, arg);
    }

    /// <summary>
    /// Raised as the fixed value has just been changed. This event is raised after the change has been
    /// made.
    /// </summary>
    public event EventHandler<Fixed, ModifyingValueEventArgs<double>> AfterChangingFixedValue;

    /// <summary>
    /// Forcibly raises the <see cref="AfterChangingFixedValue"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_AfterChangingFixedValue(Fixed sender, ModifyingValueEventArgs<double> arg)
    {
      // Raised after the field has been written, while the same args object is still in flight.
      if (AfterChangingFixedValue != null)
        AfterChangingFixedValue(sender, arg);
    }

    /// <summary>
    /// Raised as the fixed value has been changed. This event is raised after the change has been
    /// made.
    /// </summary>
    public event EventHandler<Fixed, ModifiedValueWithUndoEventArgs<double>> ChangedFixedValue;

    /// <summary>
    /// Forcibly raises the <see cref="ChangedFixedValue"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangedFixedValue(Fixed sender, ModifiedValueWithUndoEventArgs<double> arg)
    {
      // Carries the undo data, so listeners can record or reverse the change.
      if (ChangedFixedValue != null)
        ChangedFixedValue(sender, arg);
    }

    /// <summary>
    /// Raised when changing the fixed value has been canceled.
    /// This event is raised  only if a corresponding ChangingFixedValue has been raised prior
    /// to this event and the operation was subsequently vetoed by an event-handler
    /// to the ChangingFixedValue event by canceling it.
    /// </summary>
    public event EventHandler<Fixed, ModifyValueCanceledEventArgs<double>> ChangeFixedValueCanceled;

    /// <summary>
    /// Forcibly raises the <see cref="ChangeFixedValueCanceled"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangeFixedValueCanceled(Fixed sender, ModifyValueCanceledEventArgs<double> arg)
    {
      // Raised only after a ChangingFixedValue handler has vetoed the change, and the value is
      // left as it was.
      if (ChangeFixedValueCanceled != null)
        ChangeFixedValueCanceled(sender, arg);
    }

    /// <summary>
    /// Raised as a parameter is being changed.
    /// This event is raised prior to changing the parameter and gives
    /// protected event-handlers a chance to veto the request by cancelling it.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> ChangingParameter;

    /// <summary>
    /// Forcibly raises the <see cref="ChangingParameter"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
    {
      // Reached from the fixed-value relay as well as from direct callers. Subscribers see both.
      if (ChangingParameter != null)
        ChangingParameter(sender, arg);
    }

    /// <summary>
    /// Raised as a parameter has just been changed.
    /// This event is raised after the change has been made.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<double>> AfterChangingParameter;

    /// <summary>
    /// Forcibly raises the <see cref="AfterChangingParameter"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_AfterChangingParameter(IDistribution sender, ModifyingValueEventArgs<double> arg)
    {
      // Parameter-level after-change notice, fed by the fixed-value relay.
      if (AfterChangingParameter != null)
        AfterChangingParameter(sender, arg);
    }

    /// <summary>
    /// Raised as a parameter has been changed.
    /// This event is raised after the change has been made.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<double>> ChangedParameter;

    /// <summary>
    /// Forcibly raises the <see cref="ChangedParameter"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangedParameter(IDistribution sender, ModifiedValueWithUndoEventArgs<double> arg)
    {
      // Parameter-level changed notice, fed by the fixed-value relay with the undo args.
      if (ChangedParameter != null)
        ChangedParameter(sender, arg);
    }

    /// <summary>
    /// Raised when changing some parameter of the distribution
    /// has been canceled. This event is raised  only if a corresponding ChangingParameter has been
    /// raised prior to this event and the operation was subsequently vetoed by an event-handler
    /// to the ChangingParameter event by canceling it.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<double>> ChangeParameterCanceled;

    /// <summary>
    /// Forcibly raises the <see cref="ChangeParameterCanceled"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangeParameterCanceled(IDistribution sender, ModifyValueCanceledEventArgs<double> arg)
    {
      // Parameter-level cancel notice, fed by the fixed-value relay.
      if (ChangeParameterCanceled != null)
        ChangeParameterCanceled(sender, arg);
    }

    /// <summary>
    /// Raised as the unit is being changed. This is the  unit that describes the dimensions
    /// of the distribution.  For example, when representing the behavior of
    /// financial instruments, this value might be "%" to represent a percent. Or, when
    /// representing the behavior of lengths, this value might be "m" to indicate meters, etc.
    /// This event is raised prior to changing the unit and gives protected event-handlers a
    /// chance to veto the request by cancelling it.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<string>> ChangingUnits
    {
      // Delegate.Combine builds a new delegate, so existing invocation lists are never mutated.
      // KeepAlive holds this instance reachable until the field has been assigned.
      add { _ChangingUnits_event_ = (EventHandler<IDistribution,ModifyingValueEventArgs<string>>)System.Delegate.Combine(_ChangingUnits_event_, value); GC.KeepAlive(this); }
      // Removing a handler that was never added leaves the list unchanged. Removing the last one
      // sets the field back to null, which the fire method treats as having no subscribers.
      remove { _ChangingUnits_event_ = (EventHandler<IDistribution,ModifyingValueEventArgs<string>>)System.Delegate.Remove(_ChangingUnits_event_, value); GC.KeepAlive(this); }
    }
    /// <summary>
    /// Marked non-serialized so subscribers are not pulled into the serialized graph. After
    /// deserialization this field is null until handlers subscribe again.
    /// </summary>
    [NonSerialized]
    private EventHandler<IDistribution, ModifyingValueEventArgs<string>> _ChangingUnits_event_ = null;

    /// <summary>
    /// Forcibly raises the <see cref="ChangingUnits"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
    {
      // With no subscribers this is a no-op. A veto is possible only if a handler sets cancel on
      // the args.
      if (_ChangingUnits_event_ != null)
        _ChangingUnits_event_(sender, arg);
    }

    /// <summary>
    /// Raised as the unit just been changed. This is the  unit that describes the dimensions
    /// of the distribution.  For example, when representing the behavior of
    /// financial instruments, this value might be "%" to represent a percent. Or, when
    /// representing the behavior of lengths, this value might be "m" to indicate meters, etc.
    /// This event is raised after the change has been made.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifyingValueEventArgs<string>> AfterChangingUnits
    {
      // Same combine-and-keep-alive pattern as ChangingUnits.
      add { _AfterChangingUnits_event_ = (EventHandler<IDistribution,ModifyingValueEventArgs<string>>)System.Delegate.Combine(_AfterChangingUnits_event_, value); GC.KeepAlive(this); }
      remove { _AfterChangingUnits_event_ = (EventHandler<IDistribution,ModifyingValueEventArgs<string>>)System.Delegate.Remove(_AfterChangingUnits_event_, value); GC.KeepAlive(this); }
    }
    /// <summary>
    /// Same reason as the other non-serialized unit-event fields: subscribers are not serialized.
    /// </summary>
    [NonSerialized]
    private EventHandler<IDistribution, ModifyingValueEventArgs<string>> _AfterChangingUnits_event_ = null;

    /// <summary>
    /// Forcibly raises the <see cref="AfterChangingUnits"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_AfterChangingUnits(IDistribution sender, ModifyingValueEventArgs<string> arg)
    {
      // Raised after the units field has been replaced.
      if (_AfterChangingUnits_event_ != null)
        _AfterChangingUnits_event_(sender, arg);
    }

    /// <summary>
    /// Raised as the unit has been changed. This is the  unit that describes the dimensions
    /// of the distribution.  For example, when representing the behavior of
    /// financial instruments, this value might be "%" to represent a percent. Or, when
    /// representing the behavior of lengths, this value might be "m" to indicate meters, etc.
    /// This event is raised after the change has been made.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> ChangedUnits
    {
      // Same combine-and-keep-alive pattern as ChangingUnits.
      add { _ChangedUnits_event_ = (EventHandler<IDistribution,ModifiedValueWithUndoEventArgs<string>>)System.Delegate.Combine(_ChangedUnits_event_, value); GC.KeepAlive(this); }
      remove { _ChangedUnits_event_ = (EventHandler<IDistribution,ModifiedValueWithUndoEventArgs<string>>)System.Delegate.Remove(_ChangedUnits_event_, value); GC.KeepAlive(this); }
    }
    /// <summary>
    /// Not serialized, so ChangedUnits subscribers must subscribe again after deserialization.
    /// </summary>
    [NonSerialized]
    EventHandler<IDistribution, ModifiedValueWithUndoEventArgs<string>> _ChangedUnits_event_ = null;

    /// <summary>
    /// Forcibly raises the <see cref="ChangedUnits"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangedUnits(IDistribution sender, ModifiedValueWithUndoEventArgs<string> arg)
    {
      // Carries undo data for the units change.
      if (_ChangedUnits_event_ != null)
        _ChangedUnits_event_(sender, arg);
    }

    /// <summary>
    /// Raised when changing the unit has been cancelled. This is the  unit that
    /// describes the dimensions of the distribution.  For example, when representing the behavior of
    /// financial instruments, this value might be "%" to represent a percent. Or, when
    /// representing the behavior of lengths, this value might be "m" to indicate meters, etc.
    /// This event is raised  only if a corresponding ChangingUnits has been raised prior
    /// to this event and the operation was subsequently vetoed by an event-handler to the ChangingUnits
    /// event by canceling it.
    /// </summary>
    public virtual event EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> ChangeUnitsCanceled
    {
      // Same combine-and-keep-alive pattern as ChangingUnits.
      add { _ChangeUnitsCanceled_event_ = (EventHandler<IDistribution,ModifyValueCanceledEventArgs<string>>)System.Delegate.Combine(_ChangeUnitsCanceled_event_, value); GC.KeepAlive(this); }
      remove { _ChangeUnitsCanceled_event_ = (EventHandler<IDistribution,ModifyValueCanceledEventArgs<string>>)System.Delegate.Remove(_ChangeUnitsCanceled_event_, value); GC.KeepAlive(this); }
    }
    /// <summary>
    /// Not serialized, so cancel subscribers are lost across serialization.
    /// </summary>
    [NonSerialized]
    EventHandler<IDistribution, ModifyValueCanceledEventArgs<string>> _ChangeUnitsCanceled_event_ = null;

    /// <summary>
    /// Forcibly raises the <see cref="ChangeUnitsCanceled"/> event. Derived classes
    /// must call this method to raise the event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="arg"></param>
    protected void fire_ChangeUnitsCanceled(IDistribution sender, ModifyValueCanceledEventArgs<string> arg)
    {
      // Raised only after a ChangingUnits handler has vetoed the change.
      if (_ChangeUnitsCanceled_event_ != null)
        _ChangeUnitsCanceled_event_(sender, arg);
    }
    #endregion

    /// <summary>
    /// Raised after a change has been made that action should propagate to parent objects. Is directly
    /// raised by this object (is never relayed from a sub-object).
    /// </summary>
    public virtual event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Raises the <see cref="PropertyChanged"/> event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    protected virtual void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
      // The handler is copied to a local first so that an unsubscribe between the null check and
      // the call cannot leave a null delegate to invoke.
      PropertyChangedEventHandler handler = PropertyChanged;
      if (handler != null)
        handler(sender, e);
    }

    /// <summary>
    /// RaisePropertyChanged
    /// </summary>
    /// <param name="propName"></param>
    protected void RaisePropertyChanged(string propName) { raise_PropertyChanged(this, new PropertyChangedEventArgs(propName)); }


    /// <summary>
    /// The current error behavior for this object.
    /// </summary>
    [System.Text.Json.Serialization.JsonIgnore]
    public virtual IDistribution.ErrorBehavior CurrentErrorBehavior{ get { return _currBehavior; } set{ _currBehavior = value;} }

    #region Constructors

    /// <summary>
    /// Creates a fixed distribution holding <see cref="DEFAULT_FIXED_VALUE"/>.
    /// </summary>
    public Fixed() : this(DEFAULT_FIXED_VALUE) { }

    /// <summary>
    /// Creates a fixed distribution holding the given value.
    /// </summary>
    /// <param name="fixedValue"></param>
    public Fixed(double fixedValue)
    {
      // Overwrites the field initializer's default. Units stay null.
      _fixedValue = fixedValue;
      // These relays forward every fixed-value event to the matching generic parameter event.
      // Listeners that only know IDistribution therefore see FixedValue changes too. Every
      // constructor has to repeat these four subscriptions.
      ChangingFixedValue += me_ChangingFixedValue;
      AfterChangingFixedValue += me_AfterChangingFixedValue;
      ChangedFixedValue += me_ChangedFixedValue;
      ChangeFixedValueCanceled += me_ChangeFixedValueCanceled;
    }

    /// <summary>
    /// Creates a copy of another fixed distribution.
    /// </summary>
    /// <param name="copy"></param>
    public Fixed(Fixed copy)
    {
      // Only the value and units are copied. Outside subscribers, the undo manager and the error
      // behavior are not shared, so the copy starts with only its own relay handlers and a fresh
      // undo manager.
      _fixedValue = copy._fixedValue;
      _units = copy._units;
      ChangingFixedValue += me_ChangingFixedValue;
      AfterChangingFixedValue += me_AfterChangingFixedValue;
      ChangedFixedValue += me_ChangedFixedValue;
      ChangeFixedValueCanceled += me_ChangeFixedValueCanceled;
    }

    /// <summary>
    /// Creates a fixed distribution from serialized data.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    protected Fixed(SerializationInfo info, StreamingContext context)
    {
      // Rejected before any state is touched, so no half-built instance is left with handlers
      // attached.
      if (info == null)
        throw new ArgumentNullException("info");
      // Only the value is read back here. Units are never written by GetObjectData, so a
      // deserialized instance always starts with null units. Reset is virtual, so an override runs
      // before the derived constructor body.
      Reset(info.GetDouble("FixedValue"));
      ChangingFixedValue += me_ChangingFixedValue;
      AfterChangingFixedValue += me_AfterChangingFixedValue;
      ChangedFixedValue += me_ChangedFixedValue;
      ChangeFixedValueCanceled += me_ChangeFixedValueCanceled;
    }

    #endregion

    #region Representational Properties

    /// <summary>
    /// The Fixed Value.
    /// </summary>
    public double FixedValue
    {
      get { return _fixedValue; }
      // Each plain property assignment builds its own undo pack with an empty description. Callers
      // who want several changes grouped into one undo step must call set_FixedValue with a shared
      // pack instead.
      set { set_FixedValue(new UndoPack(""), value); }
    }

    /// <summary>
    /// Sets the value of the fixed variate.
    /// </summary>
    /// <param name="undos"></param>
    /// <param name="val"></param>
    public void set_FixedValue(IUndoPack undos, double val)
    {
      // An unchanged value returns before any event fires or any undo entry is recorded. NaN never
      // compares equal to itself, so assigning NaN always goes through the full change path, even
      // when the current value is already NaN.
      if (val == _fixedValue)
        return;

      // Make the change and raise the event.
      UndoManager.ExecuteUndoablePropertyChange(this,
        "Fixed Distribution", "FixedValue",
        ref _fixedValue, val, ResetFixedValue, fire_ChangingFixedValue,
        fire_AfterChangingFixedValue, fire_ChangedFixedValue,
        fire_ChangeFixedValueCanceled, p => RaisePropertyChanged(p), GetType().GetProperty(nameof(FixedValue), Type.EmptyTypes),
        "Fixed Value", UndoFuncs.BuildChangeDescription("fixed value", TypeName, _fixedValue, val), ref undos, null, true);
    }

    #endregion

    #region Object Members

    /// <summary>
    /// Evaluates the distribution (Fixed) and reports possible errors and exceptions.
    /// </summary>
    public virtual Log CheckDistribution() { return CheckDistribution(new Log()); }

    /// <summary>
    /// Returns a random number from this distribution.
    /// </summary>
    /// <param name="gen"></param>
    /// <returns></returns>
    public virtual double NextRandom(IRandomNumberGenerator gen) { return _fixedValue; }

    /// <summary>
    /// Returns a variate generator for this distribution.
    /// </summary>
    /// <param name="gen"></param>
    /// <returns></returns>
    public virtual IRandomNumberGenerator VariateGenerator(IRandomNumberGenerator gen) { return new detail.FixedVariateGenerator(_fixedValue); }

    /// <summary>
    /// Creates a deep-copy clone of this Fixed object.
    /// </summary>
    /// <returns></returns>
    public virtual IDistribution Clone() { return new Fixed(this); }
    #endregion

    #region IDistribution Members

    /// <summary>
    /// Indicates whether this distribution is capable of producing a random number.
    /// Always returns <see langword="true"/>.
    /// </summary>
    public virtual bool IsInvariant { get { return true; } }

    /// <summary>
    /// Indicates whether this distribution is discrete. Always returns <see langword="true"/>.
    /// </summary>
    public virtual bool IsDiscrete { get { return true; } }

    /// <summary>
    /// The fixed distribution's units
    /// </summary>
    public virtual string Units { get { return _units; } set { this[new UndoPack("")] = value; } }

    /// <summary>
    /// The fixed distribution's units
    /// </summary>
    public virtual string this[IUndoPack undos]
    {
      set
      {
        // A repeated value returns without raising events or recording an undo entry. Null
        // compared with null also counts as unchanged, so clearing units that are already null
        // does nothing.
        if (value == Units)
          return;

        // A property cannot be passed by ref, so the current units are copied into a local for the
        // undo manager. The stored field changes only through ResetUnits, which is passed as the
        // reset callback.
        string units = Units;
        UndoManager.ExecuteUndoablePropertyChange<IDistribution, string>(this, "Distribution", "Units",
          ref units, value, ResetUnits, fire_ChangingUnits, fire_AfterChangingUnits,
          fire_ChangedUnits, fire_ChangeUnitsCanceled, p => RaisePropertyChanged(p), GetType().GetProperty(nameof(Units), Type.EmptyTypes),
          "Units", UndoFuncs.BuildChangeDescription("units", TypeName, Units, value), ref undos, null, true);
      }
    }

    /// <summary>
    /// The type of this distribution as a .NET type name.
    /// </summary>
    public virtual string TypeName { get { return UtilFuncs.GetTypeName(this, "Name"); } }

    /// <summary>
    /// Returns a <see cref="System.String"/> that represents the current object,
    /// specifying a short descriptive name and the representative parameters
    /// of this distribution.
    /// </summary>
    /// <returns></returns>
    public override string ToString()
    {
      // Formats with the current culture, so the decimal separator depends on the thread's
      // culture. Units are not shown.
      return "Fixed[" + FixedValue.ToString() + "]";
    }

    /// <summary>
    /// Returns a <see cref="System.String"/> that represents <b>all</b> of the representational
    /// details of this distribution.
    /// </summary>
    /// <returns></returns>
    public virtual string ToDetailString(string delim)
    {
      // The type name comes first, followed by the value. Units are left out.
      return TypeName + ": Fixed Value=" + FixedValue.ToString();
    }

    /// <summary>
    /// Returns a <see cref="System.String"/> that represents <b>all</b> of the representational
    /// details of this distribution using standard list seperators (", ").
    /// </summary>
    /// <returns></returns>
    public virtual string ToDetailString() { return ToDetailString(", "); }

    /// <summary>
    /// Returns a <see cref="System.String"/> that represents the representative parameters
    /// of this distribution.
    /// </summary>
    /// <param name="delim"></param>
    /// <returns></returns>
    public virtual string ToShortDetailString(string delim)
    {
      // Short form, with the value formatted by the current culture.
      return "F[" + FixedValue.ToString() + "]";
    }

    /// <summary>
    /// Returns a <see cref="System.String"/> that represents the representative parameters
    /// of this distribution using standard list seperators  (", ").
    /// </summary>
    /// <returns></returns>
    public virtual string ToShortDetailString() { return ToShortDetailString(", "); }


    /// <summary>
    /// Returns a preferred display range, a Pair of doubles, for distributions which may have
    /// an infinite range. This value is used for graphing and other visual operations. The actual
    /// range of the distribution may exceed these values. The first Double is the lower bound
    /// and the second Double is the upper bound of the preferred display range.
    /// </summary>
    public virtual Pair<double, double> PreferredDisplayRange()
    {
      double x = FixedValue;
      // A single point has no width to draw, so one unit is padded on each side. For example, a
      // value of 5 gives the display range 4 to 6.
      return UtilFuncs.MakePair<double, double>(x - 1, x + 1);
    }

    /// <summary>
    /// Returns the probability density (mass) function evaluated at x.
    /// </summary>
    /// <param name="x"></param>
    /// <returns></returns>
    public virtual double PDF(double x) { return (x == _fixedValue ? 1.0 : 0.0); }

    /// <summary>
    /// Returns the cumulative distribution function evaluated at x, the probability P[X &lt; x].
    /// </summary>
    /// <param name="x"></param>
    /// <returns></returns>
    public virtual double CDF(double x) { return (x < _fixedValue ? 0.0 : 1.0); }

    /// <summary>
    /// Returns the complementary cumulative distribution function evaluated at x, the probability P[X &gt;= x].
    /// </summary>
    /// <param name="x"></param>
    /// <returns></returns>
    public virtual double CDF_C(double x) { return 1.0 - CDF(x); }

    /// <summary>
    /// Returns the quantile corresponding to the cumulative probability p of this distribution.
    /// A quantile represents the inverse of the CDF.
    /// </summary>
    /// <param name="p"></param>
    /// <returns></returns>
    public virtual double Quantile(double p) { return _fixedValue; }

    /// <summary>
    /// Returns the quantile corresponding to the cumulative probability 1 - p of this distribution.
    /// A quantile represents the inverse of the CDF.
    /// </summary>
    /// <param name="p"></param>
    /// <returns></returns>
    public virtual double Quantile_C(double p) 
    { return _fixedValue; }

    /// <summary>
    /// Returns the mean of this distribution.
    /// </summary>
    /// <returns></returns>
    public virtual double Mean() { return _fixedValue; }

    /// <summary>
    /// Returns the mode of this distribution.
    /// </summary>
    /// <returns></returns>
    public virtual double Mode() { return _fixedValue; }

    /// <summary>
    /// Returns the variance of this distribution.
    /// </summary>
    /// <returns></returns>
    public virtual double Variance() { return 0; }

    /// <summary>
    /// Returns the median of this distribution.
    /// </summary>
    /// <returns></returns>
    public virtual double Median()
    { return _fixedValue; }


    /// <summary>
    /// Returns the skewness of this distribution.
    /// For more information on skewness, see http://en.wikipedia.org/wiki/Skewness.
    /// </summary>
    /// <returns></returns>
    public virtual double Skewness() { return 0.0; }

    /// <summary>
    /// Returns the kurtosis of this distribution.
    /// For more information mean kurtosis, see http://mathworld.wolfram.com/Kurtosis.html.
    /// </summary>
    /// <returns></returns>
    public virtual double Kurtosis() { return double.PositiveInfinity; }

    /// <summary>
    /// Returns the excess kurtosis of this distribution.
    /// For more information on excess kurtosis, see http://en.wikipedia.org/wiki/Kurtosis.
    /// </summary>
    /// <returns></returns>
    public virtual double KurtosisExcess() { return double.PositiveInfinity; }

    /// <summary>
    /// Returns the standard deviation of the distribution.
    /// </summary>
    /// <returns></returns>
    public virtual double StandardDeviation() { return 0.0; }

    /// <summary>
    /// Returns the range over which this distribution is defined as a single
    /// pair (written as min:max). For example, for for the normal distribution,
    /// this method returns {-Double.MaxValue : Double.MaxValue}. The first Double
    /// is the minimum and the second Double is the maximum.
    /// </summary>
    /// <returns></returns>
    public virtual Pair<double, double> Range() { return UtilFuncs.MakePair(-double.MaxValue, double.MaxValue); }

    /// <summary>
    /// Returns the support over which this distribution is defined as a single pair.
    /// For many distributions, this function evaluates to
    /// Range for distributions of infinite order ({-Double.MaxValue : Double.MaxValue}), or
    /// Range. However for specialized distribution such as the lognormal,
    /// the support is {0, Double.MaxValue}. The first value in the Pair may possibly
    /// be <see cref="Double.NegativeInfinity"/>.
    /// The Second Double may possibly be <see cref="Double.PositiveInfinity"/>.
    /// </summary>
    /// <returns></returns>
    public virtual Pair<double, double> Support() { return UtilFuncs.MakePair(_fixedValue, _fixedValue); }

    /// <summary>
    /// Returns the risk (or Hazard) function for a distribution, Hazard(x) = f(x)/[1-F(x)],
    /// where f(x) is the PDF and F(x) is the cumulative probability (see also
    /// http://en.wikipedia.org/wiki/Hazard_rate).
    /// </summary>
    /// <param name="x"></param>
    /// <returns></returns>
    public virtual double Hazard(double x) { return PDF(x) / CDF_C(x); }

    /// <summary>
    /// Returns the cumulative hazard function (CHF) given a value x (see also
    /// http://en.wikipedia.org/wiki/Hazard_rate), evaluated as
    /// -log(1 - F(x)) where F(x) is the CDF of the distribution evaluated at x.
    /// </summary>
    /// <param name="x"></param>
    /// <returns></returns>
    public virtual double CHF(double x) { return -Math.Log(CDF_C(x)); }

    /// <summary>
    /// Returns the coefficient of variance of the distribution
    /// (see <see href="http://en.wikipedia.org/wiki/Coefficient_of_variation"/>).
    /// </summary>
    /// <returns></returns>
    public virtual double CoefficientOfVariation() { return 0; }

    /// <summary>
    /// Determines if the fixed value of this distribution equals a number.
    /// </summary>
    /// <param name="other"></param>
    /// <returns></returns>
    public virtual bool Equals(double other) { return _fixedValue == other; }

    /// <summary>
    /// Determines if this Fixed distribution is equal to another object.
    /// A value of <see langword="true"/> is returned only if the other value contains an IDistribution that
    /// is a Fixed type with the same fixed value.
    /// </summary>
    /// <param name="other"></param>
    /// <returns></returns>
    public virtual bool Equals(Fixed other) { return other != null && _fixedValue == other._fixedValue; }

    /// <summary>
    /// Determines if this Fixed distribution is equal to another object.
    /// A value of <see langword="true"/> is returned only if the other value contains an IDistribution that
    /// is a Fixed type with the same fixed value.
    /// </summary>
    /// <param name="other"></param>
    /// <returns></returns>
    public virtual bool Equals(IDistribution other)
    {
      // The as-cast gives null for any distribution that is not a Fixed or derived from it. Such
      // inputs, and null itself, compare unequal. The match then depends only on the fixed value,
      // and units are ignored.
      Fixed n = other as Fixed;
      return n != null && Equals(n);
    }

    #endregion

    #region Object Members

    /// <summary>
    /// Determines if this Fixed distribution is equal to another object.
    /// A value of <see langword="true"/> is returned only if the other value contains an IDistribution that
    /// is a Fixed type with the same fixed value.
    /// </summary>
    /// <param name="other"></param>
    /// <returns></returns>
    public override bool Equals(object other)
    {
      // Same rule as the IDistribution overload, so object-based containers and direct calls
      // agree. Two instances with equal values but different units compare equal.
      Fixed n = other as Fixed;
      return n != null && Equals(n);
    }
    #endregion

    #region ISerializable Members

    /// <summary>
    /// Fills SerializationInfo with the data needed to serialize an IDistribution.
    /// Implements the ISerializable interface.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    [System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // A null info would otherwise fail inside AddValue with a less descriptive exception.
      if (info == null)
        throw new ArgumentNullException("info");
      // The key has to match the one read in the serialization constructor. This is the only state
      // stored, so event subscribers, units, the undo manager and the error behavior are not
      // carried across.
      info.AddValue("FixedValue", FixedValue);
      // Keeps this instance reachable until the value has been written.
      GC.KeepAlive(this);
    }

    #endregion

    #region IDeserialization Members

    /// <summary>
    /// Finalizes the Fixed object when all objects making up the serialized object
    /// graph are reconstituted. 
    /// </summary>
    /// <param name="sender"></param>
    public virtual void OnDeserialization(object sender)
    {
      ChangingFixedValue -= me_ChangingFixedValue;
      ChangingFixedValue += me_ChangingFixedValue;
      AfterChangingFixedValue -= me_AfterChangingFixedValue;
      AfterChangingFixedValue += me_AfterChangingFixedValue;
      ChangedFixedValue -= me_ChangedFixedValue;
      ChangedFixedValue += me_ChangedFixedValue;
      ChangeFixedValueCanceled -= me_ChangeFixedValueCanceled;
      ChangeFixedValueCanceled += me_ChangeFixedValueCanceled;
    }

    #endregion

    #region IDisposable Members

    /// <summary>
    /// Releases the resources held by this object.
    /// </summary>
    /// <param name="disposing"></param>
    protected virtual void Dispose(bool disposing) { }

    /// <summary>
    /// Releases the resources held by this object.
    /// </summary>
    public void Dispose()
    {
      // Standard dispose pattern. Derived classes override Dispose(bool), and finalization is
      // suppressed because the resources have already been released.
      Dispose(true);
      // Safe to call even without a finalizer. It prevents a finalizer declared by a derived type
      // from running again.
      GC.SuppressFinalize(this);
    }

    #endregion

    #region Fields and Properties
    /// <summary>
    /// The default fixed value.
    /// </summary>
    public static double DEFAULT_FIXED_VALUE = 0.0;
    /// <summary>
    /// The initializer reads the static default each time an instance is built. DEFAULT_FIXED_VALUE
    /// is a writable static, so changing it affects every instance created afterwards through the
    /// parameterless constructor, but not existing ones.
    /// </summary>
    double _fixedValue = DEFAULT_FIXED_VALUE;

    /// <summary>
    /// The distribution's units
    /// </summary>
    string _units = null;

    /// <summary>
    /// The UndoManager that records and reverses or restores operations in the order they occur.
    /// For more information on the undo or redo model, see 
    /// http://msdn.microsoft.com/en-us/library/system.windows.input.applicationcommands.undo.aspx.
    /// </summary>
    [NonSerialized]
    DataManagement.UndoManager _undoManager = new Common.DataManagement.UndoManager();

    /// <summary>
    /// Returns the undo manager for this object. The UndoManager that records and reverses or
    /// restores operations in the order they occur. For more information on the undo or redo model,
    /// see http://msdn.microsoft.com/en-us/library/system.windows.input.applicationcommands.undo.aspx.
    /// </summary>
    protected DataManagement.UndoManager UndoManager { get { return _undoManager; } set { _undoManager = value; } }

    /// <summary>
    /// The current behavior in the face of errors.
    /// </summary>
    [NonSerialized]
    IDistribution.ErrorBehavior _currBehavior;
    #endregion

    #region Protected methods

    /// <summary>
    /// Resets all data members to reasonable values specified directly.
    /// </summary>
    /// <param name="fixedValue"></param>
    protected virtual void Reset(double fixedValue) { ResetFixedValue(fixedValue); }

    /// <summary>
    /// Resets the fixed value
    /// </summary>
    /// <param name="newVal"></param>
    protected void ResetFixedValue(double newVal) { _fixedValue = newVal; }

    /// <summary>
    /// Gets a list of critical points -- points of high density -- in the domain.
    /// </summary>
    /// <returns></returns>
    protected virtual IReadOnlyList<Pair<double, double>> CriticalPoints()
    {
      // Capacity is 1 because a point distribution has exactly one critical point. Its pair holds
      // the location and a weight of 1.0, matching the full probability mass that PDF reports
      // there.
      List<Pair<double, double>> l = new List<Pair<double, double>>(1);
      l.Add(UtilFuncs.MakePair(_fixedValue, 1.0));
      // Keeps this instance reachable until the list is built.
      GC.KeepAlive(this);
      return l;
    }

    /// <summary>
    /// Gets a list of critical points -- points of high density -- in the domain.
    /// </summary>
    /// <returns></returns>
    IReadOnlyList<Pair<double, double>> IContinuousDistribution.CriticalPoints() { return CriticalPoints(); }

    /// <summary>
    /// Resets the units
    /// </summary>
    /// <param name="u"></param>
    protected void ResetUnits(string u) { _units = u; }
    #endregion

    #region Event Relays

    /// <summary>
    /// Fixed-value changing is relayed as a parameter changing, with the same args object. A
    /// handler that cancels through either event therefore cancels the same request.
    /// </summary>
    void me_ChangingFixedValue(Fixed sender, ModifyingValueEventArgs<double> args) { fire_ChangingParameter(sender, args); }
    /// <summary>
    /// After-change relay, which passes the same args instance along.
    /// </summary>
    void me_AfterChangingFixedValue(Fixed sender, ModifyingValueEventArgs<double> args) { fire_AfterChangingParameter(sender, args); }
    /// <summary>
    /// Changed relay, which carries the undo args unchanged so parameter listeners see the same
    /// undo data.
    /// </summary>
    void me_ChangedFixedValue(Fixed sender, ModifiedValueWithUndoEventArgs<double> args) { fire_ChangedParameter(sender, args); }
    /// <summary>
    /// Cancel relay; raised only after a veto of the matching changing event.
    /// </summary>
    void me_ChangeFixedValueCanceled(Fixed sender, ModifyValueCanceledEventArgs<double> args) { fire_ChangeParameterCanceled(sender, args); }

    #endregion

    #region Search Sugar

    /// <summary>
    /// Conversion of Fixed to double.
    /// </summary>
    /// <param name="fixedDist"></param>
    /// <returns></returns>
    public static explicit operator double(Fixed fixedDist) { return fixedDist._fixedValue; }

    /// <summary>
    /// Multiplication math operator: Fixed * Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator *(Fixed lhs, Fixed rhs) { return new Fixed(lhs._fixedValue * rhs._fixedValue); }

    /// <summary>
    /// Multiplication math operator:  double * Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static double operator *(double lhs, Fixed rhs) { return lhs * rhs._fixedValue; }

    /// <summary>
    /// Multiplication math operator: Fixed * double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator *(Fixed lhs, double rhs) { return new Fixed(lhs._fixedValue * rhs); }

    /// <summary>
    /// Division math operator: Fixed / Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator /(Fixed lhs, Fixed rhs) { return new Fixed(lhs._fixedValue / rhs._fixedValue); }

    /// <summary>
    /// Division math operator:  double / Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static double operator /(double lhs, Fixed rhs) { return lhs / rhs._fixedValue; }

    /// <summary>
    /// Division math operator: Fixed / double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator /(Fixed lhs, double rhs) { return new Fixed(lhs._fixedValue / rhs); }

    /// <summary>
    /// Addition math operator:  Fixed + Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator +(Fixed lhs, Fixed rhs) { return new Fixed(lhs._fixedValue + rhs._fixedValue); }

    /// <summary>
    /// Addition math operator:  double + Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static double operator +(double lhs, Fixed rhs) { return lhs + rhs._fixedValue; }

    /// <summary>
    /// Addition math operator:  Fixed + double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator +(Fixed lhs, double rhs) { return new Fixed(lhs._fixedValue + rhs); }

    /// <summary>
    /// Subtraction math operator: Fixed - Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator -(Fixed lhs, Fixed rhs) { return new Fixed(lhs._fixedValue - rhs._fixedValue); }

    /// <summary>
    /// Subtraction math operator:  double - Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static double operator -(double lhs, Fixed rhs) { return lhs - rhs._fixedValue; }

    /// <summary>
    /// Subtraction math operator: Fixed - double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public static Fixed operator -(Fixed lhs, double rhs) { return new Fixed(lhs._fixedValue - rhs); }

    /// <summary>
    /// Multiplication Assignment math operator: Fixed *= double
    /// </summary>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public Fixed op_MultiplicationAssignment(double rhs) { _fixedValue *= rhs; return this; }

    /// <summary>
    /// Multiplication Assignment math operator:  Fixed *= double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    public static Fixed op_MultiplicationAssignment(Fixed lhs, double rhs) { lhs._fixedValue *= rhs; return lhs; }

    /// <summary>
    /// Division Assignment math operator: Fixed /= double
    /// </summary>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public Fixed op_DivisionAssignment(double rhs) { _fixedValue /= rhs; return this; }

    /// <summary>
    /// Division Assignment math operator:  Fixed /= double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    public static Fixed op_DivisionAssignment(Fixed lhs, double rhs) { lhs._fixedValue /= rhs; return lhs; }

    /// <summary>
    /// Addition Assignment math operator: Fixed += double
    /// </summary>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public Fixed op_AdditionAssignment(double rhs) { _fixedValue += rhs; return this; }

    /// <summary>
    /// Addition Assignment math operator:  Fixed += double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    public static Fixed op_AdditionAssignment(Fixed lhs, double rhs) { lhs._fixedValue += rhs; return lhs; }

    /// <summary>
    /// Subtraction Assignment math operator: Fixed -= double
    /// </summary>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public Fixed op_SubtractionAssignment(double rhs) { _fixedValue -= rhs; return this; }

    /// <summary>
    /// Subtraction Assignment math operator:  Fixed -= double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    public static Fixed op_SubtractionAssignment(Fixed lhs, double rhs) { lhs._fixedValue -= rhs; return lhs; }

    /// <summary>
    /// Assignment math operator: Fixed = double
    /// </summary>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public Fixed op_Assign(double rhs) { _fixedValue = rhs; return this; }

    /// <summary>
    /// Assignment math operator
    /// </summary>
    /// <param name="rhs"></param>
    /// <returns></returns>
    public Fixed op_Assign(Fixed rhs) { _fixedValue = rhs._fixedValue; return this; }

    /// <summary>
    /// Equal to binary operator:  double == Fixed
    /// </summary>
    /// <param name="rhs"></param>
    /// <param name="lhs"></param>
    /// <returns><see langword="true"/> if <paramref name="rhs"/> = <see cref="Fixed.FixedValue"/>.</returns>
    public static bool operator ==(double rhs, Fixed lhs) { return lhs is null ? false : lhs.Equals(rhs); }

    /// <summary>
    /// Equal to binary operator:  Fixed == double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns><see langword="true"/> if <paramref name="rhs"/> == 
    /// <see cref="Fixed.FixedValue"/>.</returns>
    public static bool operator ==(Fixed lhs, double rhs) { return lhs is null ? false : lhs.Equals(rhs); }

    /// <summary>
    /// Equal To binary operator: Fixed == Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns><see langword="true"/> if both left-hand <paramref name="lhs"/> and right-hand  
    /// <paramref name="rhs"/> are null, or are non-null Fixed distributions with
    /// <paramref name="lhs"/>.FixedValue = <paramref name="rhs"/>.FixedValue.</returns>
    public static bool operator ==(Fixed lhs, Fixed rhs) { return lhs is null ? rhs is null : lhs.Equals(rhs); }

    /// <summary>
    /// Not Equal to binary operator:  double != Fixed
    /// </summary>
    /// <param name="rhs"></param>
    /// <param name="lhs"></param>
    /// <returns><see langword="true"/> if <paramref name="rhs"/> != <see cref="Fixed.FixedValue"/>.</returns>
    public static bool operator !=(double rhs, Fixed lhs) { return !(lhs == rhs); }

    /// <summary>
    /// Not Equal to binary operator:  Fixed != double
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns><see langword="true"/> if <paramref name="rhs"/> != 
    /// <see cref="Fixed.FixedValue"/>.</returns>
    public static bool operator !=(Fixed lhs, double rhs) { return !(lhs == rhs); }

    /// <summary>
    /// Not Equal To binary operator: Fixed != Fixed
    /// </summary>
    /// <param name="lhs"></param>
    /// <param name="rhs"></param>
    /// <returns><see langword="true"/> unless both left-hand <paramref name="lhs"/> and right-hand  
    /// <paramref name="rhs"/> are null, or are non-null Fixed distributions with
    /// <paramref name="lhs"/>.FixedValue = <paramref name="rhs"/>.FixedValue.</returns>
    public static bool operator !=(Fixed lhs, Fixed rhs) { return !(lhs == rhs); }


    #endregion
  }
}
