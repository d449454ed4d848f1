/*
 * Wraps a native binomial distribution and exposes its success fraction and trial count as
 * properties. The properties read straight from the native object returned by BoostImpl, not from
 * managed fields. Each change goes through UndoManager, which gets a Reset callback that rebuilds
 * the native distribution, the per-property fire methods and RaisePropertyChanged. The
 * constructors attach private forwarders that pass each per-property event on to the base class's
 * generic parameter events, and OnDeserialization reattaches them. A second native object,
 * _rngDist, is released on dispose and whenever the math distribution is reset.
 */
namespace Common.Distributions
{
	/// <summary>
	/// Binomial distribution is a discrete
	/// probability distribution.  It describes the outcome of n
	/// trials in an experiment.  Each trial is independent and
	/// there are only two possible outcomes, success and failure
	/// with a probability of success.
	/// </summary>
	[global::System.Serializable]
	[global::Common.Util.TypeName("binomial")]
	[global::System.ComponentModel.DisplayName("Binomial")]
	public unsafe partial class Binomial : DistributionBase2, global::System.IEquatable<global::Common.Distributions.Binomial>
	{
		/// <summary>
		/// Defaults used by the parameterless constructor; they are mutable statics, so changing
		/// one affects only instances built afterwards.
		/// </summary>
		[global::System.NonSerialized]
		public static double DEFAULT_SUCCESS_FRACTION = 0.5;

		[global::System.NonSerialized]
		public static double DEFAULT_TRIALS = 1d;

		/// <summary>
		/// Native random-number binomial distribution owned by this instance; Reset(impl) and
		/// FreeRandomDistribution both free it with size 96 and set it to null, so null is its
		/// released state.
		/// </summary>
		[global::System.NonSerialized]
		private boost.random.binomial_distribution* _rngDist;

		/// <summary>
		/// The constructors subscribe forwarders to these events that re-raise each one as the
		/// matching generic parameter event of the base class.
		/// </summary>
		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>> ChangingSuccessFraction;

		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>> AfterChangingSuccessFraction;

		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifiedValueWithUndoEventArgs<double>> ChangedSuccessFraction;

		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyValueCanceledEventArgs<double>> ChangeSuccessFractionCanceled;

		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>> ChangingTrials;

		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>> AfterChangingTrials;

		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifiedValueWithUndoEventArgs<double>> ChangedTrials;

		[field: global::System.NonSerialized]
		public event global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyValueCanceledEventArgs<double>> ChangeTrialsCanceled;

		/// <summary>
		/// Raises the event only if it has handlers, so an empty invocation list is a no-op; these
		/// methods are handed to UndoManager as delegates rather than called directly here.
		/// </summary>
		protected void fire_ChangingSuccessFraction(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> arg)
		{
			ChangingSuccessFraction?.Invoke(sender, arg);
		}

		protected void fire_AfterChangingSuccessFraction(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> arg)
		{
			AfterChangingSuccessFraction?.Invoke(sender, arg);
		}

		protected void fire_ChangedSuccessFraction(Binomial sender, global::Common.Events.ModifiedValueWithUndoEventArgs<double> arg)
		{
			ChangedSuccessFraction?.Invoke(sender, arg);
		}

		protected void fire_ChangeSuccessFractionCanceled(Binomial sender, global::Common.Events.ModifyValueCanceledEventArgs<double> arg)
		{
			ChangeSuccessFractionCanceled?.Invoke(sender, arg);
		}

		protected void fire_ChangingTrials(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> arg)
		{
			ChangingTrials?.Invoke(sender, arg);
		}

		protected void fire_AfterChangingTrials(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> arg)
		{
			AfterChangingTrials?.Invoke(sender, arg);
		}

		protected void fire_ChangedTrials(Binomial sender, global::Common.Events.ModifiedValueWithUndoEventArgs<double> arg)
		{
			ChangedTrials?.Invoke(sender, arg);
		}

		protected void fire_ChangeTrialsCanceled(Binomial sender, global::Common.Events.ModifyValueCanceledEventArgs<double> arg)
		{
			ChangeTrialsCanceled?.Invoke(sender, arg);
		}

		/// <summary>
		/// The getter asks the native distribution each time, so the value is whatever the last
		/// Reset built. The setter wraps the change in a new, unnamed undo pack, so each plain
		/// assignment becomes its own undo step.
		/// </summary>
		public double SuccessFraction
		{
			get
			{
				return Module1.SuccessFractionOf(BoostImpl());
			}
			set
			{
				set_SuccessFraction(new global::Common.Undoing.UndoPack(""), value);
			}
		}

		/// <summary>
		/// Equal values return at once, with no events, no undo entry and no rebuild: setting 0.5
		/// when the value is already 0.5 does nothing. Because NaN never equals itself, a NaN value
		/// always goes through to UndoManager. The description is built from the current value and
		/// val before anything changes, and ResetSuccessFraction is the callback that applies the
		/// new value.
		/// </summary>
		public void set_SuccessFraction(global::Common.Undoing.IUndoPack undos, double val)
		{
			if (val != SuccessFraction)
			{
				double oldVal = SuccessFraction;
				// The undo pack is passed by ref, so UndoManager may replace the caller's pack.
				UndoManager.ExecuteUndoablePropertyChange<Binomial, double>(
					this,
					"Binomial Distribution",
					"SuccessFraction",
					ref oldVal,
					val,
					new global::Common.Util.UtilFuncs.UnarySub<double>(ResetSuccessFraction),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>>(fire_ChangingSuccessFraction),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>>(fire_AfterChangingSuccessFraction),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifiedValueWithUndoEventArgs<double>>(fire_ChangedSuccessFraction),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyValueCanceledEventArgs<double>>(fire_ChangeSuccessFractionCanceled),
					new global::Common.Util.UtilFuncs.UnarySub<string>(base.RaisePropertyChanged),
					GetType().GetProperty("SuccessFraction", global::System.Type.EmptyTypes),
					"Success Fraction",
					global::Common.Undoing.UtilFuncs.BuildChangeDescription<double>("success fraction", TypeName, SuccessFraction, val),
					ref undos,
					null,
					true);
			}
		}

		/// <summary>
		/// Like SuccessFraction, this is read from the native distribution on each access, and the
		/// setter likewise opens a fresh undo pack per assignment.
		/// </summary>
		public double Trials
		{
			get
			{
				return Module1.TrialsOf(BoostImpl());
			}
			set
			{
				set_Trials(new global::Common.Undoing.UndoPack(""), value);
			}
		}

		public void set_Trials(global::Common.Undoing.IUndoPack undos, double val)
		{
			if (val != Trials)
			{
				double oldVal = Trials;
				// The Trials setter comes here too, so every change has undo and events.
				UndoManager.ExecuteUndoablePropertyChange<Binomial, double>(
					this,
					"Binomial Distribution",
					"Trials",
					ref oldVal,
					val,
					new global::Common.Util.UtilFuncs.UnarySub<double>(ResetTrials),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>>(fire_ChangingTrials),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyingValueEventArgs<double>>(fire_AfterChangingTrials),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifiedValueWithUndoEventArgs<double>>(fire_ChangedTrials),
					new global::Common.Events.UtilFuncs.EventHandler<Binomial, global::Common.Events.ModifyValueCanceledEventArgs<double>>(fire_ChangeTrialsCanceled),
					new global::Common.Util.UtilFuncs.UnarySub<string>(base.RaisePropertyChanged),
					GetType().GetProperty("Trials", global::System.Type.EmptyTypes),
					"Trials",
					global::Common.Undoing.UtilFuncs.BuildChangeDescription<double>("trials", TypeName, Trials, val),
					ref undos,
					null,
					true);
			}
		}

		/// <summary>
		/// The range runs from zero to the trial count; for example, Trials of 10 gives the pair
		/// (0, 10).
		/// </summary>
		public override global::Common.Util.Pair<double, double> PreferredDisplayRange()
		{
			return global::Common.Util.UtilFuncs.MakePair<double, double>(0d, Trials);
		}

		/// <summary>
		/// Copies through the copy constructor, which also wires the new instance's event
		/// forwarders.
		/// </summary>
		public override IDistribution Clone()
		{
			return new Binomial(this);
		}

		public override string TypeName
		{
			get
			{
				return global::Common.Util.UtilFuncs.GetTypeName<Binomial>(this, "Name");
			}
		}

		/// <summary>
		/// The defaults print as "Binomial[0.5, 1]"; the numbers use double.ToString with the
		/// current culture, so the decimal separator can vary.
		/// </summary>
		public override string ToString()
		{
			return "Binomial[" + SuccessFraction.ToString() + ", " + Trials.ToString() + "]";
		}

		/// <summary>
		/// With delim ";" and the default values this gives "B[0.5;1]".
		/// </summary>
		public override string ToShortDetailString(string delim)
		{
			return "B[" + SuccessFraction.ToString() + delim + Trials.ToString() + "]";
		}

		public override string ToShortDetailString()
		{
			return ToShortDetailString(", ");
		}

		/// <summary>
		/// Puts a label before each value after TypeName, giving "Success Fraction=0.5, Trials=1"
		/// after the name for the defaults.
		/// </summary>
		public override string ToDetailString(string delim)
		{
			return TypeName + ": Success Fraction=" + SuccessFraction.ToString() + delim + "Trials=" + Trials.ToString();
		}

		public override string ToDetailString()
		{
			return ToDetailString(", ");
		}

		/// <summary>
		/// Compares both parameters with ==, so two instances whose parameter is NaN are never
		/// equal, and a null other is simply unequal.
		/// </summary>
		public virtual bool Equals(Binomial other)
		{
			if (Module1.IsNullReference(other))
			{
				return false;
			}
			return SuccessFraction == other.SuccessFraction && Trials == other.Trials;
		}

		/// <summary>
		/// The as cast yields null for any non-Binomial, so other distribution types compare
		/// unequal rather than throwing.
		/// </summary>
		public override bool Equals(IDistribution other)
		{
			Binomial binomial = other as Binomial;
			return !Module1.IsNullReference(binomial) && Equals(binomial);
		}

		public override bool Equals(object other)
		{
			Binomial binomial = other as Binomial;
			return !Module1.IsNullReference(binomial) && Equals(binomial);
		}

		/// <summary>
		/// Two nulls are equal and a null lhs with a non-null rhs is not; a non-null lhs defers to
		/// Equals, which handles a null rhs.
		/// </summary>
		public static bool operator ==(Binomial lhs, Binomial rhs)
		{
			if (Module1.IsNullReference(lhs))
			{
				return Module1.IsNullReference(rhs);
			}
			return lhs.Equals(rhs);
		}

		public static bool operator !=(Binomial lhs, Binomial rhs)
		{
			return !(lhs == rhs);
		}

		[global::System.Security.Permissions.SecurityPermission(global::System.Security.Permissions.SecurityAction.LinkDemand, Flags = global::System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
		public override void GetObjectData(global::System.Runtime.Serialization.SerializationInfo info, global::System.Runtime.Serialization.StreamingContext context)
		{
			if (Module1.IsNullReference(info))
			{
				throw new global::System.ArgumentNullException("info");
			}
			// These key names must match the GetDouble calls in the serialization constructor.
			info.AddValue("SuccessFraction", SuccessFraction);
			info.AddValue("Trials", Trials);
		}

		public override void OnDeserialization(object sender)
		{
			// The events are not serialized. The serialization constructor has already wired each
			// property event to the generic parameter events of the base class, so each handler is
			// removed before it is added and stays attached once.
			ChangingSuccessFraction -= me_ChangingSuccessFraction;
			AfterChangingSuccessFraction -= me_AfterChangingSuccessFraction;
			ChangedSuccessFraction -= me_ChangedSuccessFraction;
			ChangeSuccessFractionCanceled -= me_ChangeSuccessFractionCanceled;
			ChangingTrials -= me_ChangingTrials;
			AfterChangingTrials -= me_AfterChangingTrials;
			ChangedTrials -= me_ChangedTrials;
			ChangeTrialsCanceled -= me_ChangeTrialsCanceled;
			ChangingSuccessFraction += me_ChangingSuccessFraction;
			AfterChangingSuccessFraction += me_AfterChangingSuccessFraction;
			ChangedSuccessFraction += me_ChangedSuccessFraction;
			ChangeSuccessFractionCanceled += me_ChangeSuccessFractionCanceled;
			ChangingTrials += me_ChangingTrials;
			AfterChangingTrials += me_AfterChangingTrials;
			ChangedTrials += me_ChangedTrials;
			ChangeTrialsCanceled += me_ChangeTrialsCanceled;
		}

		/// <summary>
		/// Along with the base replacement of the native math distribution, this frees _rngDist and
		/// leaves it null.
		/// </summary>
		protected override void Reset(boost.math.binomial_distribution* impl)
		{
			base.Reset(impl);
			Module1.delete(_rngDist, 96ul);
			_rngDist = null;
		}

		/// <summary>
		/// Rebuilds the native distribution with the current trial count and the new fraction. The
		/// two-argument Reset is called with trials first everywhere here, so swapping the
		/// arguments would swap the parameters.
		/// </summary>
		protected void ResetSuccessFraction(double newVal)
		{
			Reset(Trials, newVal);
			RaisePropertyChanged("SuccessFraction");
		}

		/// <summary>
		/// Keeps the current success fraction and rebuilds with the new trial count, trials first
		/// as in the other Reset calls.
		/// </summary>
		protected void ResetTrials(double newVal)
		{
			Reset(newVal, SuccessFraction);
			RaisePropertyChanged("Trials");
		}

		/// <summary>
		/// These forwarders re-raise each per-property event through the base class's generic
		/// parameter events, so listeners on the base events see changes to either parameter.
		/// </summary>
		private void me_ChangingTrials(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> args)
		{
			fire_ChangingParameter(sender, args);
		}

		private void me_AfterChangingTrials(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> args)
		{
			fire_AfterChangingParameter(sender, args);
		}

		private void me_ChangedTrials(Binomial sender, global::Common.Events.ModifiedValueWithUndoEventArgs<double> args)
		{
			fire_ChangedParameter(sender, args);
		}

		private void me_ChangeTrialsCanceled(Binomial sender, global::Common.Events.ModifyValueCanceledEventArgs<double> args)
		{
			fire_ChangeParameterCanceled(sender, args);
		}

		private void me_ChangingSuccessFraction(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> args)
		{
			fire_ChangingParameter(sender, args);
		}

		private void me_AfterChangingSuccessFraction(Binomial sender, global::Common.Events.ModifyingValueEventArgs<double> args)
		{
			fire_AfterChangingParameter(sender, args);
		}

		private void me_ChangedSuccessFraction(Binomial sender, global::Common.Events.ModifiedValueWithUndoEventArgs<double> args)
		{
			fire_ChangedParameter(sender, args);
		}

		private void me_ChangeSuccessFractionCanceled(Binomial sender, global::Common.Events.ModifyValueCanceledEventArgs<double> args)
		{
			fire_ChangeParameterCanceled(sender, args);
		}

		/// <summary>
		/// _rngDist is cleared before anything can throw. If the null check, the GetDouble reads or
		/// Reset fail, the flag stays false and the finally block disposes the base part, so a
		/// half-built instance gives up its resources. Values are read under the keys written by
		/// GetObjectData, trials first.
		/// </summary>
		protected Binomial(global::System.Runtime.Serialization.SerializationInfo info, global::System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
			_rngDist = null;
			bool flag = false;
			try
			{
				if (Module1.IsNullReference(info))
				{
					throw new global::System.ArgumentNullException("info");
				}
				Reset(info.GetDouble("Trials"), info.GetDouble("SuccessFraction"));
				ChangingSuccessFraction += me_ChangingSuccessFraction;
				AfterChangingSuccessFraction += me_AfterChangingSuccessFraction;
				ChangedSuccessFraction += me_ChangedSuccessFraction;
				ChangeSuccessFractionCanceled += me_ChangeSuccessFractionCanceled;
				ChangingTrials += me_ChangingTrials;
				AfterChangingTrials += me_AfterChangingTrials;
				ChangedTrials += me_ChangedTrials;
				ChangeTrialsCanceled += me_ChangeTrialsCanceled;
				flag = true;
			}
			finally
			{
				if (!flag)
				{
					base.Dispose(true);
				}
			}
		}

		/// <summary>
		/// Uses the same cleanup pattern as the serialization constructor; here only the event
		/// wiring can fail after base(copy) has run.
		/// </summary>
		public Binomial(global::Common.Distributions.Binomial copy)
			: base(copy)
		{
			_rngDist = null;
			bool flag = false;
			try
			{
				ChangingSuccessFraction += me_ChangingSuccessFraction;
				AfterChangingSuccessFraction += me_AfterChangingSuccessFraction;
				ChangedSuccessFraction += me_ChangedSuccessFraction;
				ChangeSuccessFractionCanceled += me_ChangeSuccessFractionCanceled;
				ChangingTrials += me_ChangingTrials;
				AfterChangingTrials += me_AfterChangingTrials;
				ChangedTrials += me_ChangedTrials;
				ChangeTrialsCanceled += me_ChangeTrialsCanceled;
				flag = true;
			}
			finally
			{
				if (!flag)
				{
					base.Dispose(true);
				}
			}
		}

		/// <summary>
		/// Chains to the two-argument constructor with the static defaults, trials first: one trial
		/// with success fraction 0.5.
		/// </summary>
		public Binomial()
			: this(DEFAULT_TRIALS, DEFAULT_SUCCESS_FRACTION)
		{
		}

		/// <summary>
		/// Used by Dispose; because the pointer is nulled after freeing, a later call hands null
		/// rather than the freed address to Module1.delete.
		/// </summary>
		private void FreeRandomDistribution()
		{
			Module1.delete(_rngDist, 96ul);
			_rngDist = null;
		}

		/// <summary>
		/// When disposing, the finally block disposes the base even if freeing _rngDist throws, and
		/// the early return keeps the last line from disposing the base a second time. When not
		/// disposing, only the base is disposed and _rngDist is left as it is.
		/// </summary>
		[global::System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected override void Dispose([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					FreeRandomDistribution();
					return;
				}
				finally
				{
					base.Dispose(true);
				}
			}
			base.Dispose(disposing);
		}
	}
}
