namespace Common.Distributions
{
   #pragma warning disable 1591

   using System;
   using System.ComponentModel;
   using System.Runtime.CompilerServices;
   using System.Runtime.ExceptionServices;
   using System.Runtime.InteropServices;
   using System.Runtime.Serialization;
   using System.Security.Permissions;
   using boost;
   using Common.Undoing;
   using Common.Util;
   using static Common.Util.UtilFuncs; // just to make life easier
   using static Common.Events.UtilFuncs;
   using Common.Events;

   [SerializableAttribute]
   [TypeNameAttribute("uniform")]
   [DisplayName("Uniform")]
   public partial class Uniform : DistributionBase8, IEquatable<Uniform>
   {

   /**
    * <summary>Holds the default lower value for the distribution.</summary>
    */

   [NonSerializedAttribute]
   public static double DEFAULT_LOWER = -1.0;


   /**
    * <summary>Holds the default upper value for the distribution</summary>
    */

   [NonSerializedAttribute]
   public static double DEFAULT_UPPER = 1.0;


   [NonSerializedAttribute]
   private unsafe RngDistribution* _rngDist;
    #pragma warning restore 1591

    #region INSTRUMENTATION

    #pragma warning disable 1591
      public event EventHandler<Uniform,ModifyingValueEventArgs<System.Double>> ChangingLower;
      // Called automatically when field value changes.

      [SpecialName]
      private void raise_ChangingLower(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(ChangingLower,null))
            ChangingLower(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_ChangingLower(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         raise_ChangingLower(sender,arg);
      }

      public event EventHandler<Uniform,ModifyingValueEventArgs<System.Double>> AfterChangingLower; // Called automatically when field value changes.

      [SpecialName]
      private void raise_AfterChangingLower(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(AfterChangingLower,null))
            AfterChangingLower(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_AfterChangingLower(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         raise_AfterChangingLower(sender,arg);
      }

      public event EventHandler<Uniform,ModifiedValueWithUndoEventArgs<System.Double>> ChangedLower; // Called automatically when field value changes.

      [SpecialName]
      private void raise_ChangedLower(Uniform sender,ModifiedValueWithUndoEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(ChangedLower,null))
            ChangedLower(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_ChangedLower(Uniform sender,ModifiedValueWithUndoEventArgs<System.Double> arg)
      {
         raise_ChangedLower(sender,arg);
      }

      public event EventHandler<Uniform,ModifyValueCanceledEventArgs<System.Double>> ChangeLowerCanceled; // Called automatically when field value changes.

      [SpecialName]
      private void raise_ChangeLowerCanceled(Uniform sender,ModifyValueCanceledEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(ChangeLowerCanceled,null))
            ChangeLowerCanceled(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_ChangeLowerCanceled(Uniform sender,ModifyValueCanceledEventArgs<System.Double> arg)
      {
         raise_ChangeLowerCanceled(sender,arg);
      }

      public event EventHandler<Uniform,ModifyingValueEventArgs<System.Double>> ChangingUpper; // Called automatically when field value changes.

      [SpecialName]
      private void raise_ChangingUpper(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(ChangingUpper,null))
            ChangingUpper(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_ChangingUpper(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         raise_ChangingUpper(sender,arg);
      }

      public event EventHandler<Uniform,ModifyingValueEventArgs<System.Double>> AfterChangingUpper; // Called automatically when field value changes.

      [SpecialName]
      private void raise_AfterChangingUpper(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(AfterChangingUpper,null))
            AfterChangingUpper(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_AfterChangingUpper(Uniform sender,ModifyingValueEventArgs<System.Double> arg)
      {
         raise_AfterChangingUpper(sender,arg);
      }

      public event EventHandler<Uniform,ModifiedValueWithUndoEventArgs<System.Double>> ChangedUpper; // Called automatically when field value changes.

      [SpecialName]
      private void raise_ChangedUpper(Uniform sender,ModifiedValueWithUndoEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(ChangedUpper,null))
            ChangedUpper(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_ChangedUpper(Uniform sender,ModifiedValueWithUndoEventArgs<System.Double> arg)
      {
         raise_ChangedUpper(sender,arg);
      }

      public event EventHandler<Uniform,ModifyValueCanceledEventArgs<System.Double>> ChangeUpperCanceled; // Called automatically when field value changes.

      [SpecialName]
      private void raise_ChangeUpperCanceled(Uniform sender,ModifyValueCanceledEventArgs<System.Double> arg)
      {
         if (!ReferenceEquals(ChangeUpperCanceled,null))
            ChangeUpperCanceled(sender,arg);

         GC.KeepAlive(this); // just to make sure
         return;
      }

      protected void fire_ChangeUpperCanceled(Uniform sender,ModifyValueCanceledEventArgs<System.Double> arg)
      {
         raise_ChangeUpperCanceled(sender,arg);
      }

      #endregion

/**
 * <summary>
 * Lower range of the Distribution. This corresponds to the A parameter for
 * the uniform_real_distribution.
 * </summary>
 */

      public unsafe double Lower
{
   get
   {
      try
      {
         double retval = Module1.GetUniformLower(BoostImpl());
         GC.KeepAlive(this);
         return retval;
      }
      finally
      {
      }
   }
   set
   {
      // Each assignment through the property gets its own fresh undo pack, so a plain assignment
      // is never grouped with other changes.
      set_Lower(new UndoPack(""), value);
   }
}


      public unsafe void set_Lower(IUndoPack undos, double val)
      {
         // Setting Lower to its current value returns here, so no events fire and no undo entry is
         // recorded; NaN never compares equal, so it always goes through.
         if ( val == Lower ) return;

         // The value before the change is captured here because the undo manager needs it to
         // restore the bound on undo.
         double currVal = Lower;
         // The undo manager runs the change: ResetLower applies the new value and the four fire_
         // handlers raise the changing, after-changing, changed and canceled events. The
         // description is built from Lower before ResetLower runs, so it shows both the old and
         // the new value.
         UndoManager.ExecuteUndoablePropertyChange<Uniform, double>(this, "Uniform Distribution","Lower",ref currVal, val, new UnarySub<double>(this.ResetLower), new EventHandler<Uniform,ModifyingValueEventArgs<double>>(this.fire_ChangingLower), new EventHandler<Uniform,ModifyingValueEventArgs<double>>(this.fire_AfterChangingLower), new EventHandler<Uniform,ModifiedValueWithUndoEventArgs<double>>(this.fire_ChangedLower), new EventHandler<Uniform,ModifyValueCanceledEventArgs<double>>(this.fire_ChangeLowerCanceled), new UnarySub<string>(base.RaisePropertyChanged), GetType().GetProperty("Lower", Type.EmptyTypes), "Lower", Common.Undoing.UtilFuncs.BuildChangeDescription<double>("lower",TypeName,Lower,val), ref undos, null, true);
         GC.KeepAlive(this);
      }

/**
 * <summary>
 * Upper range of the Distribution. This corresponds to the B parameter for
 * the uniform_real_distribution.
 * </summary>
 */

      public unsafe double Upper
{
   get
   {
      try
      {
         double retval = Module1.GetUniformUpper(BoostImpl());
         GC.KeepAlive(this);
         return retval;
      }
      finally
      {
      }
   }
   set
   {
      this[new UndoPack("")] = value;
   }
}


      /// <summary>
      /// Changes Upper, recording the change into the given undo pack; a plain assignment to Upper
      /// comes here with an undo pack of its own.
      /// </summary>
      public double this[IUndoPack undos] {
         
         set{
         // This matches set_Lower: assigning the current value returns early, with no events and
         // no undo entry.
         if ( value == Upper ) return;

         double currVal = Upper;
         // This follows the same order as the Lower change, with ResetUpper applying the value;
         // the description uses the old Upper.
         UndoManager.ExecuteUndoablePropertyChange<Uniform, double>(this, "Uniform Distribution","Upper",ref currVal, value, new UnarySub<double>(this.ResetUpper), new EventHandler<Uniform,ModifyingValueEventArgs<double>>(this.fire_ChangingUpper), new EventHandler<Uniform,ModifyingValueEventArgs<double>>(this.fire_AfterChangingUpper), new EventHandler<Uniform,ModifiedValueWithUndoEventArgs<double>>(this.fire_ChangedUpper), new EventHandler<Uniform,ModifyValueCanceledEventArgs<double>>(this.fire_ChangeUpperCanceled), new UnarySub<string>(base.RaisePropertyChanged), GetType().GetProperty("Upper", Type.EmptyTypes), "Upper", Common.Undoing.UtilFuncs.BuildChangeDescription<double>("upper",TypeName,Upper,value), ref undos, null, true);
         GC.KeepAlive(this);
         }
      }
      public override Pair<double, double> PreferredDisplayRange() {
         // x% of the size added to the upper and lower
         double padding = 0.10 * (Upper - Lower);
         Pair<double, double> retval = MakePair<double, double>(Lower-padding, Upper+padding);
         GC.KeepAlive(this);
         return retval;
      }

/**
 * <summary>
 * This method is responsible for making a deep copy of this object and returning
 * it to the caller.
 * </summary>
 */

      public override IDistribution Clone()
      {
         // The copy constructor registers its own internal handlers but does not copy subscribers
         // of this instance's events.
         return new Uniform(this);
      }


/**
 * <summary>This property retrieves the type name of the object.</summary>
 * <value>The name of the type of this object.</value>
 */

      public override string TypeName {
         get{
            return GetTypeName<Uniform>(this, "Name"); 
         }
      }

/**
 * <summary>
 * This method returns a copy of a pretty string that describes this object.
 * </summary>
 * <returns>A string that describes this object (might look like: 
 * U[lower,upper] ).</returns>
 */

      public override string ToString()
{
   try
   {
      string retval = "Uniform["+Lower.ToString()+", "+Upper.ToString()+"]";
      GC.KeepAlive(this);
      return retval;
   }
   finally
   {
   }
}


/**
 * <summary>
 * This method returns a copy of a string that describes the object.
 * </summary>
 * <param name="delim">The delimiter to use between the values of the 
 * distribution.</param>
 * <returns>A copy of a string that describes the object. Gets the 
 * distributions in a form like: U[lower,upper].</returns>
 */

      public override string ToShortDetailString(string delim)
{
   try
   {
      string retval = "U["+Lower.ToString()+delim+Upper.ToString()+"]";
      GC.KeepAlive(this);
      return retval;
   }
   finally
   {
   }
}

/**
 * <summary>
 * This method returns a copy of a string that describes the object.
 * </summary>
 * <returns>A copy of a string that describes the object. Gets the distribution
 * in a form like: U[lower,upper].</returns>
 */

      public override string ToShortDetailString()
{
   try
   {
      string retval = ToShortDetailString(", ");

      return retval;
   }
   finally
   {
   }
}


/**
 * <summary>
 * This method returns a copy of a string that describes the object with
 * the specified delimiter.
 * </summary>
 * <returns>A copy of a string that describes the object. Gets the distribution
 * in a form like: TypeName: Lower=-1, Upper=1 .</returns>
 */

      public override string ToDetailString(string delim)
{
   try
   {
      string retval = TypeName+": Lower="+Lower.ToString()+delim+"Upper="+Upper.ToString();
      GC.KeepAlive(this);
      return retval;
   }
   finally
   {
   }
}


/**
 * <summary>
 * This method returns a copy of a string that describes the object.
 * </summary>
 * <returns>A copy of a string that describes the object. Gets the distribution
 * in a form like: TypeName: Lower=-1, Upper=1 .</returns>
 */

      public override string ToDetailString()
{
   try
   {
      string retval = ToDetailString(", ");

      return retval;
   }
   finally
   {
   }
}


/**
 * <summary>
 * This method will return true if the two objects are semantically equal (i.e.
 * have equivalent distributions.
 * </summary>
 * <param name="other">The object to be compared against.</param>
 * <returns>True if the two objects are semantically equal, false otherwise.</returns>
 */

      [return:MarshalAs(UnmanagedType.U1)]
      public virtual bool Equals(Uniform other)
{
   if (other == null)
   {
      GC.KeepAlive(this);
      return false;
   }

   // The bounds are compared exactly as doubles, so two distributions whose bounds differ only by
   // rounding are unequal, and a NaN bound makes an instance unequal even to itself.
   bool retval = Lower == other.Lower && Upper == other.Upper;
   GC.KeepAlive(this);
   return retval;
}


/**
 * <summary>
 * This method will return true if the two objects are semantically equal (i.e.
 * have equivalent distributions.
 * </summary>
 * <param name="other">The object to be compared against.</param>
 * <returns>True if the two objects are semantically equal, false otherwise.</returns>
 */

      [return:MarshalAs(UnmanagedType.U1)]
      public override bool Equals(IDistribution other) {
         Uniform temp = other as Uniform;

         // A non-Uniform argument, or null, gives false rather than an exception.
         return (temp != null) && Equals(temp);
      }

/**
 * <summary>
 * This method will return true if the two objects are semantically equal (i.e.
 * have equivalent distributions.
 * </summary>
 * <param name="other">The object to be compared against.</param>
 * <returns>True if the two objects are semantically equal, false otherwise.</returns>
 */

      [return:MarshalAs(UnmanagedType.U1)]
      public override bool Equals(object other) {
         Uniform temp = other as Uniform;

         return (temp != null) && Equals(temp);
      }

/**
 * <summary>
 * This method will return true if the two objects are semantically equal (i.e.
 * have equivalent distributions.
 * </summary>
 * <param name="lhs">The left hand side of the == operator.</param>
 * <param name="rhs">The right hand side of the == operator.</param>
 *
 * <returns>True if the two objects are semantically equal, false otherwise.</returns>
 */

      [return:MarshalAs(UnmanagedType.U1)]
      public static bool operator == (Uniform lhs, Uniform rhs) {
         // A null left side is equal only to a null right side; otherwise Equals(Uniform) handles
         // a null right side and returns false.
         return ReferenceEquals(lhs, null) ? ReferenceEquals(rhs, null) : lhs.Equals(rhs);
      }

/**
 * <summary>
 * This method will return true if the two objects are semantically different
 * (i.e. not have equivalent distributions.
 * </summary>
 * <param name="lhs">The left hand side of the == operator.</param>
 * <param name="rhs">The right hand side of the == operator.</param>
 *
 * <returns>True if the two objects are semantically different, false otherwise.</returns>
 */

      [return:MarshalAs(UnmanagedType.U1)]
      public static bool operator != (Uniform lhs, Uniform rhs) {
         return !(lhs == rhs);
      }

/**
 * <summary>
 * This method will store the necessary data to rebuild the object so it can
 * be serialized.
 * </summary>
 * <param name="info">The SerializationInfo that is holds the values that have
 * been stored so far in the instantation of the class.</param>
 * <param name="context">The streaming context container that specifies the
 * source and destination of the streaming.</param>
 */

      [SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)]
      public override void GetObjectData(SerializationInfo info, StreamingContext context) {
         if (info == null)
            throw new ArgumentNullException("info");


         // Only the two bounds are stored; the native sampler and event subscribers are rebuilt on
         // load.
         info.AddValue("Lower",Lower);

         info.AddValue("Upper",Upper);

         GC.KeepAlive(this);
      }

      public override void OnDeserialization(object sender) {
         // After loading, the per-bound events are wired again so that each change is forwarded to
         // the general parameter events. The deserializing constructor already adds these
         // handlers, so each one is removed first and stays attached only once.
         ChangingLower -= me_ChangingLower; ChangingLower += me_ChangingLower;
         AfterChangingLower -= me_AfterChangingLower; AfterChangingLower += me_AfterChangingLower;
         ChangedLower -= me_ChangedLower; ChangedLower += me_ChangedLower;
         ChangeLowerCanceled -= me_ChangeLowerCanceled; ChangeLowerCanceled += me_ChangeLowerCanceled;
         ChangingUpper -= me_ChangingUpper; ChangingUpper += me_ChangingUpper;
         AfterChangingUpper -= me_AfterChangingUpper; AfterChangingUpper += me_AfterChangingUpper;
         ChangedUpper -= me_ChangedUpper; ChangedUpper += me_ChangedUpper;
         ChangeUpperCanceled -= me_ChangeUpperCanceled; ChangeUpperCanceled += me_ChangeUpperCanceled;
      }

      protected unsafe override void Reset(boost.math.DistributionImpl* impl)
      {

         // The base class swaps the implementation first; the cached sampler is then freed and
         // nulled so that it is rebuilt from the new parameters.
         base.Reset(impl);

         // This will reset all of the cached implementations when a parameter
         // of the distribution changes.

         Module1.delete(_rngDist, 16UL);
         // Nulling the pointer after the delete keeps a later Reset or Dispose from referring to
         // the freed sampler.
         _rngDist = null;
      }

      protected void ResetLower(double newVal)
      {
         // Both bounds are needed to rebuild the implementation, so the unchanged Upper is read
         // from the current state.
         Reset(newVal,Upper);
         RaisePropertyChanged("Lower");
      }

      protected void ResetUpper(double newVal)
      {
         // The unchanged Lower is read from the current state for the same reason.
         Reset(Lower,newVal);
         RaisePropertyChanged("Upper");
      }

      /// <summary>
      /// These forwarders turn every bound-specific event into the matching generic parameter event
      /// of the base class.
      /// </summary>
      private void me_ChangingLower(Uniform sender,ModifyingValueEventArgs<System.Double> args) {
         fire_ChangingParameter(sender,args);
      }

      private void me_AfterChangingLower(Uniform sender,ModifyingValueEventArgs<System.Double> args) {
         fire_AfterChangingParameter(sender,args);
      }

      private void me_ChangedLower(Uniform sender,ModifiedValueWithUndoEventArgs<System.Double> args) {
         fire_ChangedParameter(sender,args);
      }

      private void me_ChangeLowerCanceled(Uniform sender,ModifyValueCanceledEventArgs<System.Double> args) {
         fire_ChangeParameterCanceled(sender,args);
      }

      private void me_ChangingUpper(Uniform sender,ModifyingValueEventArgs<System.Double> args) {
         fire_ChangingParameter(sender,args);
      }

      private void me_AfterChangingUpper(Uniform sender,ModifyingValueEventArgs<System.Double> args) {
         fire_AfterChangingParameter(sender,args);
      }

      private void me_ChangedUpper(Uniform sender,ModifiedValueWithUndoEventArgs<System.Double> args) {
         fire_ChangedParameter(sender,args);
      }

      private void me_ChangeUpperCanceled(Uniform sender,ModifyValueCanceledEventArgs<System.Double> args) {
         fire_ChangeParameterCanceled(sender,args);
      }


      protected unsafe Uniform(SerializationInfo info, ValueType context)
         : base(info, (StreamingContext)context) {
         // The pointer is cleared before anything that can throw, so that Dispose, when the
         // constructor fails, sees no sampler.
         _rngDist = null;
         #pragma warning restore 1591
         bool success = false;
         try
         {
            if (info == null)
               throw new ArgumentNullException("info");



            // This line initializes all of the implementation objects and cached objects.
            Reset(info.GetDouble("Lower"), info.GetDouble("Upper"));


            // Connect internal event handlers to actual event handlers.
            ChangingLower += me_ChangingLower;
            AfterChangingLower += me_AfterChangingLower;
            ChangedLower += me_ChangedLower;
            ChangeLowerCanceled += me_ChangeLowerCanceled;
            ChangingUpper += me_ChangingUpper;
            AfterChangingUpper += me_AfterChangingUpper;
            ChangedUpper += me_ChangedUpper;
            ChangeUpperCanceled += me_ChangeUpperCanceled;

            success = true;
         }
         finally
         {
            // If reading the bounds or wiring the handlers throws, the base resources are released
            // here because the half-built object is never returned to the caller.
            if (!success)
               base.Dispose(true);
         }
      }
      #pragma warning disable 1591

      /// <summary>
      /// The base copy constructor is relied on to copy the parameters; this constructor only
      /// resets the sampler cache and wires the handlers.
      /// </summary>
      public unsafe Uniform(Uniform copy)
         : base (copy)
      {
         #pragma warning restore 1591
         // The copy starts without a cached sampler, so it never shares a native pointer with the
         // source.
         _rngDist = null;
         bool success = false;
         try
         {


            // Connect internal event handlers to actual event handlers.
            ChangingLower += me_ChangingLower;
            AfterChangingLower += me_AfterChangingLower;
            ChangedLower += me_ChangedLower;
            ChangeLowerCanceled += me_ChangeLowerCanceled;
            ChangingUpper += me_ChangingUpper;
            AfterChangingUpper += me_AfterChangingUpper;
            ChangedUpper += me_ChangedUpper;
            ChangeUpperCanceled += me_ChangeUpperCanceled;

            success = true;
         }
         finally
         {
            if ( !success )
               base.Dispose(true);
         }
      }

/**
 * <summary>
 * This method is the default constructor for the distribution.
 * </summary>
 */

      public Uniform() : this(DEFAULT_LOWER, DEFAULT_UPPER) {
      }
      private unsafe void ReleaseRngDistribution() {
         Module1.delete(_rngDist, 16UL);
         _rngDist = null;

         GC.KeepAlive(this);
         return;
      }

      [HandleProcessCorruptedStateExceptions]
      protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing) {
         if ( disposing) {
            try
            {
               // The sampler is freed before the base disposes, because the sampler belongs to
               // this class; the finally block makes sure the base is still disposed if freeing
               // throws.
               ReleaseRngDistribution();
            }
            finally
            {
               base.Dispose(true);
            }
         } else {
            // When called from the finalizer, the native sampler is not freed here and only the
            // base cleanup runs.
            base.Dispose(false);
         }
      }
   #pragma warning restore 1591
   } // Uniform
} // Common.Distributions
