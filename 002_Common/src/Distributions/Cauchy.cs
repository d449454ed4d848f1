/*
 * Represents a Cauchy distribution whose parameters live in a native object reached through
 * BoostImpl() and read back through Module1 on every access. Location and Scale changes go through
 * UndoManager.ExecuteUndoablePropertyChange, which is handed the ResetLocation/ResetScale
 * callbacks and the fire_ hooks for the changing, after-changing, changed and canceled events.
 * Each of those eight specific events is forwarded by a me_ handler to the base class's generic
 * parameter events; the constructors wire this forwarding, and OnDeserialization rewires it. A
 * separate native sampling object, _rngDist, is freed whenever the base resets the native
 * distribution and when the object is disposed. Mean, variance, skewness and kurtosis throw
 * instead of returning a value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.Serialization;
using System.Security.Permissions;
using boost.math;
using boost.random;
using Common.Events;
using Common.Undoing;
using Common.Util;
using static Common.Events.UtilFuncs;
using UndoFuncs = Common.Undoing.UtilFuncs;
using UtilFuncs = Common.Util.UtilFuncs;

namespace Common.Distributions
{
	[Serializable]
	[TypeName("cauchy")]
	[DisplayName("Cauchy")]
	public partial class Cauchy : DistributionBase3, IEquatable<Cauchy>
	{
		/// <summary>
		/// Backing delegates for the eight public events. They are not serialized, so after
		/// deserialization they are empty until the forwarding handlers are attached again.
		/// </summary>
		[NonSerialized]
		private EventHandler<Cauchy, ModifyingValueEventArgs<double>> _ChangingLocation_event_;

		[NonSerialized]
		private EventHandler<Cauchy, ModifyingValueEventArgs<double>> _AfterChangingLocation_event_;

		[NonSerialized]
		private EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>> _ChangedLocation_event_;

		[NonSerialized]
		private EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>> _ChangeLocationCanceled_event_;

		[NonSerialized]
		private EventHandler<Cauchy, ModifyingValueEventArgs<double>> _ChangingScale_event_;

		[NonSerialized]
		private EventHandler<Cauchy, ModifyingValueEventArgs<double>> _AfterChangingScale_event_;

		[NonSerialized]
		private EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>> _ChangedScale_event_;

		[NonSerialized]
		private EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>> _ChangeScaleCanceled_event_;

		/// <summary>
		/// Native sampling object for this distribution. The constructors set it to null;
		/// Reset(impl) and ReleaseRandomEngine free it through Module1.delete and set it back to
		/// null, so it never points at memory that has already been freed.
		/// </summary>
		[NonSerialized]
		private unsafe boost.random.cauchy_distribution* _rngDist;

		/// <summary>
		/// Each accessor rebuilds the invocation list with Delegate.Combine or Delegate.Remove.
		/// Removing a handler that is not attached leaves the list unchanged, which lets
		/// OnDeserialization detach before it attaches.
		/// </summary>
		public event EventHandler<Cauchy, ModifyingValueEventArgs<double>> ChangingLocation
		{
			add
			{
				_ChangingLocation_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Combine(_ChangingLocation_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_ChangingLocation_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Remove(_ChangingLocation_event_, value);
				GC.KeepAlive(this);
			}
		}

		public event EventHandler<Cauchy, ModifyingValueEventArgs<double>> AfterChangingLocation
		{
			add
			{
				_AfterChangingLocation_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Combine(_AfterChangingLocation_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_AfterChangingLocation_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Remove(_AfterChangingLocation_event_, value);
				GC.KeepAlive(this);
			}
		}

		public event EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>> ChangedLocation
		{
			add
			{
				_ChangedLocation_event_ = (EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>>)Delegate.Combine(_ChangedLocation_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_ChangedLocation_event_ = (EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>>)Delegate.Remove(_ChangedLocation_event_, value);
				GC.KeepAlive(this);
			}
		}

		public event EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>> ChangeLocationCanceled
		{
			add
			{
				_ChangeLocationCanceled_event_ = (EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>>)Delegate.Combine(_ChangeLocationCanceled_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_ChangeLocationCanceled_event_ = (EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>>)Delegate.Remove(_ChangeLocationCanceled_event_, value);
				GC.KeepAlive(this);
			}
		}

		public event EventHandler<Cauchy, ModifyingValueEventArgs<double>> ChangingScale
		{
			add
			{
				_ChangingScale_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Combine(_ChangingScale_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_ChangingScale_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Remove(_ChangingScale_event_, value);
				GC.KeepAlive(this);
			}
		}

		public event EventHandler<Cauchy, ModifyingValueEventArgs<double>> AfterChangingScale
		{
			add
			{
				_AfterChangingScale_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Combine(_AfterChangingScale_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_AfterChangingScale_event_ = (EventHandler<Cauchy, ModifyingValueEventArgs<double>>)Delegate.Remove(_AfterChangingScale_event_, value);
				GC.KeepAlive(this);
			}
		}

		public event EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>> ChangedScale
		{
			add
			{
				_ChangedScale_event_ = (EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>>)Delegate.Combine(_ChangedScale_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_ChangedScale_event_ = (EventHandler<Cauchy, ModifiedValueWithUndoEventArgs<double>>)Delegate.Remove(_ChangedScale_event_, value);
				GC.KeepAlive(this);
			}
		}

		public event EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>> ChangeScaleCanceled
		{
			add
			{
				_ChangeScaleCanceled_event_ = (EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>>)Delegate.Combine(_ChangeScaleCanceled_event_, value);
				GC.KeepAlive(this);
			}
			remove
			{
				_ChangeScaleCanceled_event_ = (EventHandler<Cauchy, ModifyValueCanceledEventArgs<double>>)Delegate.Remove(_ChangeScaleCanceled_event_, value);
				GC.KeepAlive(this);
			}
		}

		/// <summary>
		/// There is no managed copy of the parameter: each read goes to the native object.
		/// </summary>
		public unsafe double Location
		{
			get
			{
				double result;
				result = Module1.CauchyLocation(BoostImpl());
				// Keeps this instance reachable until the native call has returned, so
				// finalization cannot release the native object while it is being read.
				GC.KeepAlive(this);
				return result;
			}
			set
			{
				// Each plain assignment creates an undo pack of its own, so it is recorded as a
				// separate undoable step.
				set_Location(new UndoPack(""), value);
			}
		}

		/// <summary>
		/// Changes Location and records the change in the caller's undo pack, so several changes
		/// can be grouped into one step.
		/// </summary>
		public void set_Location(IUndoPack undos, double value)
		{
			// An equal value returns at once, with no events and no undo entry. A NaN never
			// compares equal, so assigning NaN always goes through the full change.
			if (value == Location)
				return;
			var oldVal = Location;
			// ResetLocation is the callback that applies the value. The description is built from
			// the current and new values, for example location 0 to 2.
			UndoManager.ExecuteUndoablePropertyChange<Cauchy, double>(this, "Cauchy Distribution", "Location", ref oldVal, value, ResetLocation, fire_ChangingLocation, fire_AfterChangingLocation, fire_ChangedLocation, fire_ChangeLocationCanceled, RaisePropertyChanged, GetType().GetProperty("Location", Type.EmptyTypes), "Location", UndoFuncs.BuildChangeDescription("location", this.TypeName, Location, value), ref undos, null, true);
			GC.KeepAlive(this);
		}

		public unsafe double Scale
		{
			get
			{
				double result;
				result = Module1.CauchyScale(BoostImpl());
				GC.KeepAlive(this);
				return result;
			}
			set
			{
				// Goes through the undo-pack indexer below, exactly as set_Location does for
				// Location.
				this[new UndoPack("")] = value;
			}
		}

		/// <summary>
		/// Changes Scale, recording the change in the given undo pack; a plain assignment to Scale
		/// comes here with an undo pack of its own. The same-value check and undo flow as for
		/// Location apply.
		/// </summary>
		public double this[IUndoPack undos]
		{
			set
			{
				if (value == Scale)
					return;
				var oldVal = Scale;
				UndoManager.ExecuteUndoablePropertyChange<Cauchy, double>(this, "Cauchy Distribution", "Scale", ref oldVal, value, ResetScale, fire_ChangingScale, fire_AfterChangingScale, fire_ChangedScale, fire_ChangeScaleCanceled, RaisePropertyChanged, GetType().GetProperty("Scale", Type.EmptyTypes), "Scale", UndoFuncs.BuildChangeDescription("scale", this.TypeName, Scale, value), ref undos, null, true);
				GC.KeepAlive(this);
			}
		}

		[NonSerialized]
		public static double DEFAULT_LOCATION = 0d;

		[NonSerialized]
		public static double DEFAULT_SCALE = 1d;

		/// <summary>
		/// Shows three scale widths on each side of the location. For example, location 2 and scale
		/// 0.5 give the range 0.5 to 3.5.
		/// </summary>
		public override Pair<double, double> PreferredDisplayRange()
		{
			double loc;
			double scale;
			loc = Location;
			scale = 3 * Scale;
			var ret = UtilFuncs.MakePair(loc - scale, loc + scale);
			GC.KeepAlive(this);
			return ret;
		}

		public override IDistribution Clone()
		{
			return new Cauchy(this);
		}

		public override string TypeName
		{
			get
			{
				string val;
				val = UtilFuncs.GetTypeName<Cauchy>(this, "Name");
				return val;
			}
		}

		/// <summary>
		/// The moments throw NotSupportedException rather than return NaN, so code that handles
		/// distributions generically must catch the exception or avoid these calls for Cauchy.
		/// </summary>
		public override double Mean()
		{
			throw new NotSupportedException("The Cauchy distribution does not have a mean: the only possible return value is NaN.");
		}

		public override double Variance()
		{
			throw new NotSupportedException("The Cauchy distribution does not have a variance: the only possible return value is NaN.");
		}

		public override double Skewness()
		{
			throw new NotSupportedException("The Cauchy distribution does not have a skewness: the only possible return value is NaN.");
		}

		public override double Kurtosis()
		{
			throw new NotSupportedException("The Cauchy distribution does not have a kurtosis: the only possible return value is NaN.");
		}

		public override double KurtosisExcess()
		{
			throw new NotSupportedException("The Cauchy distribution does not have a kurtosis: the only possible return value is NaN.");
		}

		/// <summary>
		/// The numbers are formatted with the current culture. With location 0 and scale 1 the
		/// result is "Cauchy[0, 1]".
		/// </summary>
		public override string ToString()
		{
			string val;
			double scale;
			double loc;
			scale = Scale;
			loc = Location;
			val = "Cauchy[" + loc + ", " + scale + "]";
			GC.KeepAlive(this);
			return val;
		}

		/// <summary>
		/// The caller picks the separator. With ";" and the values 0 and 1, the result is "C[0;1]".
		/// </summary>
		public override string ToShortDetailString(string delim)
		{
			string val;
			double scale;
			double loc;
			scale = Scale;
			loc = Location;
			val = "C[" + loc + delim + scale + "]";
			GC.KeepAlive(this);
			return val;
		}

		public override string ToShortDetailString()
		{
			return ToShortDetailString(", ");
		}

		/// <summary>
		/// With the default separator and the values 0 and 1, the result is the type name followed
		/// by ": Location=0, Scale=1".
		/// </summary>
		public override string ToDetailString(string delim)
		{
			string val;
			double scale;
			double loc;
			scale = Scale;
			loc = Location;
			val = TypeName + ": Location=" + loc + delim + "Scale=" + scale;
			GC.KeepAlive(this);
			return val;
		}

		public override string ToDetailString()
		{
			return ToDetailString(", ");
		}

		/// <summary>
		/// Compares both parameters with exact double equality, as read from the native object.
		/// Distributions whose parameters differ only by rounding are unequal, and a NaN parameter
		/// never matches.
		/// </summary>
		public virtual bool Equals(Cauchy other)
		{
			bool flag;
			if (other is null)
			{
				GC.KeepAlive(this);
				flag = false;
			}
			else
			{
				flag = Location == other.Location && Scale == other.Scale;
				GC.KeepAlive(this);
			}
			return flag;
		}

		/// <summary>
		/// Any other distribution type, or null, gives false through the as-cast.
		/// </summary>
		public override bool Equals(IDistribution other)
		{
			Cauchy oth = null;
			oth = other as Cauchy;
			return oth != null && this.Equals(oth);
		}

		public override bool Equals(object other)
		{
			Cauchy oth = null;
			oth = other as Cauchy;
			return oth != null && this.Equals(oth);
		}

		public static bool operator ==(Cauchy lhs, Cauchy rhs)
		{
			// Handles a null left operand: two nulls are equal, and null against an instance is
			// not.
			return lhs is null ? rhs is null : lhs.Equals(rhs);
		}

		public static bool operator !=(Cauchy lhs, Cauchy rhs)
		{
			return !(lhs == rhs);
		}

		/// <summary>
		/// Writes only Location and Scale, under the same names that the serialization constructor
		/// reads back.
		/// </summary>
		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.SerializationFormatter)]
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			if (info == null)
			{
				throw new ArgumentNullException("info");
			}
			info.AddValue("Location", Location);
			info.AddValue("Scale", Scale);
			GC.KeepAlive(this);
		}

		public override void OnDeserialization(object sender)
		{
			// The handler fields are not serialized. The serialization constructor may already
			// have wired the forwarding from the specific events to the generic parameter events,
			// so each handler is detached before it is attached, leaving it attached once.
			ChangingLocation -= me_ChangingLocation;
			AfterChangingLocation -= me_AfterChangingLocation;
			ChangedLocation -= me_ChangedLocation;
			ChangeLocationCanceled -= me_ChangeLocationCanceled;
			ChangingScale -= me_ChangingScale;
			AfterChangingScale -= me_AfterChangingScale;
			ChangedScale -= me_ChangedScale;
			ChangeScaleCanceled -= me_ChangeScaleCanceled;
			ChangingLocation += me_ChangingLocation;
			AfterChangingLocation += me_AfterChangingLocation;
			ChangedLocation += me_ChangedLocation;
			ChangeLocationCanceled += me_ChangeLocationCanceled;
			ChangingScale += me_ChangingScale;
			AfterChangingScale += me_AfterChangingScale;
			ChangedScale += me_ChangedScale;
			ChangeScaleCanceled += me_ChangeScaleCanceled;
		}

		/// <summary>
		/// After the base handles the new native distribution, the sampling object built for the
		/// old parameters is freed. This keeps it from sampling with stale parameters.
		/// </summary>
		protected override unsafe void Reset(boost.math.cauchy_distribution* impl)
		{
			base.Reset(impl);
			Module1.delete(_rngDist, 16UL);
			_rngDist = null;
		}

		private unsafe void ReleaseRandomEngine()
		{
			Module1.delete(_rngDist, 16UL);
			_rngDist = null;
			GC.KeepAlive(this);
		}

		/// <summary>
		/// When disposing, base.Dispose(true) sits in a finally block, so the base cleanup still
		/// runs if releasing the sampling object throws. On the finalizer path only
		/// base.Dispose(false) runs here.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
				try
				{
					ReleaseRandomEngine();
				}
				finally
				{
					base.Dispose(true);
				}
			else
				base.Dispose(false);
		}

		/// <summary>
		/// The raise_ methods do nothing when no handler is attached, so firing an event with no
		/// subscribers is harmless.
		/// </summary>
		private void raise_ChangingLocation(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			if (_ChangingLocation_event_ != null)
				_ChangingLocation_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		private void raise_AfterChangingLocation(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			if (_AfterChangingLocation_event_ != null)
				_AfterChangingLocation_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		private void raise_ChangedLocation(Cauchy sender, ModifiedValueWithUndoEventArgs<double> arg)
		{
			if (_ChangedLocation_event_ != null)
				_ChangedLocation_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		private void raise_ChangeLocationCanceled(Cauchy sender, ModifyValueCanceledEventArgs<double> arg)
		{
			if (_ChangeLocationCanceled_event_ != null)
				_ChangeLocationCanceled_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		private void raise_ChangingScale(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			if (_ChangingScale_event_ != null)
				_ChangingScale_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		private void raise_AfterChangingScale(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			if (_AfterChangingScale_event_ != null)
				_AfterChangingScale_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		private void raise_ChangedScale(Cauchy sender, ModifiedValueWithUndoEventArgs<double> arg)
		{
			if (_ChangedScale_event_ != null)
				_ChangedScale_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		private void raise_ChangeScaleCanceled(Cauchy sender, ModifyValueCanceledEventArgs<double> arg)
		{
			if (_ChangeScaleCanceled_event_ != null)
				_ChangeScaleCanceled_event_.Invoke(sender, arg);
			GC.KeepAlive(this);
		}

		/// <summary>
		/// The fire_ methods are the hooks passed to UndoManager for each stage of a parameter
		/// change. They only delegate to the matching raise_ method.
		/// </summary>
		protected void fire_ChangingLocation(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			raise_ChangingLocation(sender, arg);
		}

		protected void fire_AfterChangingLocation(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			raise_AfterChangingLocation(sender, arg);
		}

		protected void fire_ChangedLocation(Cauchy sender, ModifiedValueWithUndoEventArgs<double> arg)
		{
			raise_ChangedLocation(sender, arg);
		}

		protected void fire_ChangeLocationCanceled(Cauchy sender, ModifyValueCanceledEventArgs<double> arg)
		{
			raise_ChangeLocationCanceled(sender, arg);
		}

		protected void fire_ChangingScale(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			raise_ChangingScale(sender, arg);
		}

		protected void fire_AfterChangingScale(Cauchy sender, ModifyingValueEventArgs<double> arg)
		{
			raise_AfterChangingScale(sender, arg);
		}

		protected void fire_ChangedScale(Cauchy sender, ModifiedValueWithUndoEventArgs<double> arg)
		{
			raise_ChangedScale(sender, arg);
		}

		protected void fire_ChangeScaleCanceled(Cauchy sender, ModifyValueCanceledEventArgs<double> arg)
		{
			raise_ChangeScaleCanceled(sender, arg);
		}

		/// <summary>
		/// Rebuilds the native distribution with the new location and the current scale, then
		/// raises PropertyChanged. Scale must be read before Reset, while the old object is still
		/// in place.
		/// </summary>
		protected void ResetLocation(double newVal)
		{
			Reset(newVal, Scale);
			RaisePropertyChanged("Location");
		}

		/// <summary>
		/// This is the mirror of ResetLocation: it keeps the current location, applies the new
		/// scale, then notifies.
		/// </summary>
		protected void ResetScale(double newVal)
		{
			Reset(Location, newVal);
			RaisePropertyChanged("Scale");
		}

		/// <summary>
		/// The me_ handlers forward each specific event to the base's generic parameter events, so
		/// a listener there sees changes to either parameter through one set of events.
		/// </summary>
		private void me_ChangingLocation(Cauchy sender, ModifyingValueEventArgs<double> args)
		{
			fire_ChangingParameter(sender, args);
		}

		private void me_AfterChangingLocation(Cauchy sender, ModifyingValueEventArgs<double> args)
		{
			fire_AfterChangingParameter(sender, args);
		}

		private void me_ChangedLocation(Cauchy sender, ModifiedValueWithUndoEventArgs<double> args)
		{
			fire_ChangedParameter(sender, args);
		}

		private void me_ChangeLocationCanceled(Cauchy sender, ModifyValueCanceledEventArgs<double> args)
		{
			fire_ChangeParameterCanceled(sender, args);
		}

		private void me_ChangingScale(Cauchy sender, ModifyingValueEventArgs<double> args)
		{
			fire_ChangingParameter(sender, args);
		}

		private void me_AfterChangingScale(Cauchy sender, ModifyingValueEventArgs<double> args)
		{
			fire_AfterChangingParameter(sender, args);
		}

		private void me_ChangedScale(Cauchy sender, ModifiedValueWithUndoEventArgs<double> args)
		{
			fire_ChangedParameter(sender, args);
		}

		private void me_ChangeScaleCanceled(Cauchy sender, ModifyValueCanceledEventArgs<double> args)
		{
			fire_ChangeParameterCanceled(sender, args);
		}

		/// <summary>
		/// The fail flag stays true until every step has succeeded. If reading the values, the
		/// Reset call or the wiring throws, the finally block calls base.Dispose(true) so that
		/// partly built state is released.
		/// </summary>
		protected unsafe Cauchy(SerializationInfo info, ValueType context) : base(info, context)
		{
			_rngDist = null;
			bool fail = true;
			try
			{
				// This check runs after base(info, context) has already received info.
				if (info is null)
					throw new ArgumentNullException("info");
				// Reads the two values stored by GetObjectData and builds the native distribution
				// from them before any handler is attached.
				Reset(info.GetDouble("Location"), info.GetDouble("Scale"));
				ChangingLocation += me_ChangingLocation;
				AfterChangingLocation += me_AfterChangingLocation;
				ChangedLocation += me_ChangedLocation;
				ChangeLocationCanceled += me_ChangeLocationCanceled;
				ChangingScale += me_ChangingScale;
				AfterChangingScale += me_AfterChangingScale;
				ChangedScale += me_ChangedScale;
				ChangeScaleCanceled += me_ChangeScaleCanceled;
				fail = false;
			}
			finally
			{
				if (fail)
					base.Dispose(true);
			}
		}

		/// <summary>
		/// Apart from setting the sampling pointer to null, this body only attaches the forwarding
		/// handlers. It uses the same fail flag and base.Dispose(true) cleanup as the serialization
		/// constructor.
		/// </summary>
		public unsafe Cauchy(Cauchy copy) : base(copy)
		{
			_rngDist = null;
			bool fail = true;
			try
			{
				ChangingLocation += me_ChangingLocation;
				AfterChangingLocation += me_AfterChangingLocation;
				ChangedLocation += me_ChangedLocation;
				ChangeLocationCanceled += me_ChangeLocationCanceled;
				ChangingScale += me_ChangingScale;
				AfterChangingScale += me_AfterChangingScale;
				ChangedScale += me_ChangedScale;
				ChangeScaleCanceled += me_ChangeScaleCanceled;
				fail = false;
			}
			finally
			{
				if (fail)
					base.Dispose(true);
			}
		}

		/// <summary>
		/// Uses the static defaults as they stand when the constructor runs. The fields are public
		/// and not readonly, so code elsewhere can change them; unchanged, they give location 0 and
		/// scale 1.
		/// </summary>
		public Cauchy() : this(DEFAULT_LOCATION, DEFAULT_SCALE)
		{
		}
	}
}
