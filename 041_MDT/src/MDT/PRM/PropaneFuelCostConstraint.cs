using System;
using System.ComponentModel;
using System.Linq;
using Common.Collections;
using Common.Entities;
using Common.Identified;
using Common.Logging;
using Common.Serialization;
using Common.Util;

using DRANONO;
using static DRANONO.ResponseFunction;


namespace MDT.PRM
{
  /// <summary>
  /// A <see cref="PropaneFuelCostConstraint"/> 
  /// implements a <see cref="MicrogridCostConstraint"/>
  /// that measures the propane fuel cost.
  /// </summary>
  /// <remarks>
  /// Created on 5/20/2020.
  /// </remarks>
  [TypeName("propane fuel cost metric")]
  [DisplayName("Propane Fuel Cost")]
  public class PropaneFuelCostConstraint
  : MicrogridCostConstraint
  {
    #region Properties...

    /// <summary>
    /// Gets the type name of this object.  Overridden to do a dynamic lookup of our
    /// type in the type registry.
    /// </summary>
    public override string TypeName { get { return Common.Util.UtilFuncs.GetTypeName<PropaneFuelCostConstraint>(this, "Name"); } }


    /// <summary>
    /// Gets a string indicator for the preferred format for printing this. Required to be
    /// overridden by implementers.  It indicates the preferred curreny format to use
    /// when formatting currency.
    /// </summary>
    /// <value>
    /// $#,##0.##
    /// </value>
    public override string PreferredFormat => "$#,##0.##";


    #endregion // Properties


    #region Constructors

    /// <summary>
    /// This is the copy constructor and is very similar to the 
    /// <see cref="IModelEntity.Clone(Boolean)"/>
    /// method except that it copies the values from an existing object into this new one. 
    /// </summary>
    /// <remarks>Created 5/20/2020.</remarks>
    /// <param name="copy">The item to be copied.</param>
    /// <param name="forMG">The Microgrid into which this will be copied.</param>
    /// <param name="copyUID">Indicates if the UID from 
    /// the <paramref name="copy"/> should be copied to this copy.  
    /// If true, then this new instance will have the same UID as the 
    /// <paramref name="copy"/>. If false, then this new instance will 
    /// have a brand-new UID.</param>
    public PropaneFuelCostConstraint(PropaneFuelCostConstraint copy, Microgrid forMG, bool copyUID)
        : base(copy, forMG, copyUID)
    { }


    /// <summary>
    /// This is the copy constructor and is very similar to the 
    /// <see cref="IModelEntity.Clone(Model, Boolean)"/>
    /// method except that it copies the values from an existing object into this new one. 
    /// </summary>
    /// <remarks>Created 5/20/2020.</remarks>
    /// <param name="copy">The item to be copied.</param>
    /// <param name="copyUID">Indicates if the UID from 
    /// the <paramref name="copy"/> should be copied to this copy.  
    /// If true, then this new instance will have the same UID as the 
    /// <paramref name="copy"/>. If false, then this new instance will 
    /// have a brand-new UID.</param>
    public PropaneFuelCostConstraint(PropaneFuelCostConstraint copy, bool copyUID)
      : base(copy, copyUID)
    { }


    /// <summary>Constructs a new <see cref="PropaneFuelCostConstraint"/> 
    /// based upon <paramref name="forProto"/> using default values where not
    /// indicated.</summary>
    /// <remarks>Created 5/20/2020.</remarks>
    /// <param name="forProto">The prototype. Cannot be null.</param>
    /// <param name="forMG">The Microgrid. Cannot be null.</param>
    /// <exception cref="ArgumentNullException">Thrown when one or more required
    /// arguments are null.</exception>
    public PropaneFuelCostConstraint(MicrogridConstraint.Prototype forProto, 
                                     Microgrid forMG)
      : base(forProto, forMG)
    {
      // Set some flags appropriately for configuration objects
      this.EvaluationMode = EvaluationModeEnum.Internal;
      // These four settings make the metric produce one single value per evaluation. Cumulative
      // and period responses are switched off, so only the single value from Evaluate is used.
      this.UseCumulativeResponses = false;
      this.UsePeriodResponses = false;
      this.UseSingleValueResponse = true;
    }


    /// <summary>Constructs an instance using specified values for fields
    /// that do not have sufficient defaults.</summary>
    /// <remarks>Created 5/20/2020.</remarks>
    /// <param name="forMG">The current microgrid. Cannot be null.</param>
    /// <param name="name">The name to use.  Cannot be null.</param>
    public PropaneFuelCostConstraint(Microgrid forMG, string name)
        : base(forMG, name, "Gal/Hour of Outage")
    {
      // Set some flags appropriately for configuration objects
      this.EvaluationMode = EvaluationModeEnum.Internal;
      // The flag set matches the prototype constructor, so both construction paths behave the same
      // in evaluation. The units passed to the base here are overwritten by Deserialize whenever
      // the metric is read from an archive.
      this.UseCumulativeResponses = false;
      this.UsePeriodResponses = false;
      this.UseSingleValueResponse = true;
    }


    /// <summary>
    /// Constructor defaulting fields that support such a default.
    /// </summary>
    /// <remarks>
    /// Created 5/20/2020
    /// </remarks>
    /// <param name="forMG">The current microgrid. Does not take ownership.  Cannot be null.</param>
    public PropaneFuelCostConstraint(Microgrid forMG) 
      : this(forMG, "Propane Fuel Used")
    { }


    #endregion // Constructors

    #region Clone Methods

    /// <summary>
    /// Creates a copy of this metric for the given model.
    /// </summary>
    /// <param name="forModel">The model into which this will be copied.</param>
    /// <param name="copyUID">True to keep the UID of this in the copy.</param>
    /// <returns>The copy.</returns>
    public override IModelEntity Clone(Model forModel, bool copyUID)
    {
      // Copying into another model is delegated to MetricHelpers. The microgrid overload below
      // instead builds the copy directly through the copy constructor.
      return MetricHelpers.CloneForModel(this, forModel, copyUID);
    }


    /// <summary>
    /// Creates a copy of this metric for the given microgrid.
    /// </summary>
    /// <param name="forMG">The microgrid into which this will be copied.</param>
    /// <param name="copyUID">True to keep the UID of this in the copy.</param>
    /// <returns>The copy.</returns>
    public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
    {
      // The copy constructor adds no state of its own, so the base copy carries every field.
      // copyUID decides whether the copy keeps this UID or gets a new one.
      return new PropaneFuelCostConstraint(this, forMG, copyUID);
    }

    #endregion // Clone Methods

    #region Evaluation Methods

    /// <summary>
    /// A function which evaluates the data in the upgrade configuration for this
    /// entity. 
    /// </summary>
    /// <param name="upgConfig">The upgrade configuration. Cannot be null.</param>
    /// <param name="installResp">True to install the response into the evaluted resource bundle.</param>
    /// <returns>The average propane fuel cost per hour of outage.</returns>
    public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
    {
      // Some simplifications
      SiteUpgradeConfiguration siteConfig = upgConfig as SiteUpgradeConfiguration;
      // upgConfig must be a SiteUpgradeConfiguration. Otherwise the cast above gives null and this
      // line throws before any cost is computed.
      SiteRealization siteRlzn = siteConfig.RealizedSite;
      Microgrid mg = Microgrid;
      // Delivery counts come from the site-level propane refueler statistics, not from this
      // microgrid's realization.
      RefuelerStatistics refuelerStats = siteRlzn.SiteStatistics.PropaneRefuelerStats;
      // Outage durations come from the power utility statistics, which makes outage hours the
      // denominator of the result.
      PowerUtilityStatistics utilStats = siteRlzn.PowerUtilityStatistics;

      // Sum up the number of delivery fees            
      double numRefuels = refuelerStats.PerOutageDeliveries.Sum;
      // Each delivery is charged the site's flat delivery charge. For example, a charge of 150
      // with 4 deliveries summed over all outages gives 600.
      double deliveryCost = siteRlzn.Site.PropaneDeliveryCharge * numRefuels;
      // Consumption is summed over this microgrid's realization only. It is priced per unit below,
      // and the result is added to the delivery total.
      double totalPropaneConsumption = siteRlzn[mg].GridStatistics.PropaneUse.Sum;

      // Total Propane Fuel Cost: # of Deliveries * Delivery Cost + Total Propane Used
      double totalFuelCost = (siteRlzn.Site.PropaneFuelCost * totalPropaneConsumption) + deliveryCost;

      // Get the total outage time
      double totalOutageTime = utilStats.OutageDuration.Sum;
      // Worked example: 400 units at a fuel cost of 2.5 gives 1000. Adding 600 for deliveries
      // gives 1600. Over 32 outage hours the result is 1600 / 32 = 50 per hour of outage.
      double averageFuelUse;
      // Only an exact zero outage total is caught here. That case returns 0 instead of dividing by
      // zero, which would give infinity or NaN for a double.
      if (totalOutageTime == 0)
      {
        // We have no outage so obviously no propane fuel was ever consumed.
        averageFuelUse = 0;
      }
      else
      {
        // The total cost, fuel plus deliveries, is spread over the summed outage hours of all
        // outages, not averaged per outage.
        averageFuelUse = totalFuelCost / totalOutageTime;
      }

      // Indicate installing the response and return the evaluation
      GC.KeepAlive(this);
      // The value is wrapped as this metric's response. It is installed into the evaluated bundle
      // only when installResp is true.
      return Module1.CreateAndInstallResponse(upgConfig, averageFuelUse, this, installResp);
    }

    #endregion

    #region Duplicates Check methods

    /// <summary>
    /// Query if, within the owner microgrid's
    /// <see cref="Microgrid.Constraints">metrics</see>, there is 
    /// another metric which is also a <see cref="PropaneFuelCostConstraint"/>.
    /// </summary>
    /// <remarks>
    /// Created 5/20/2020.
    /// </remarks>
    /// <param name="errLog">Where to log information about issues creating this
    /// item, for example if some fields are invalid or are missing.  May be
    /// null if the caller does not care about such issues (but the issues are noted
    /// in the log).  If errors are noted then this method does not do all of the work
    /// that it needs to do.</param>
    /// <returns>
    /// Null if the item does not appear to belong --OR-- the input
    /// log if it does.
    /// </returns>
    public virtual Log CheckForDuplicates(Log errLog)
    {
      // The duplicate search is shared with other metrics. This type supplies its own
      // DUPLICATE_CONS code and log manager, so the message shown is the propane fuel one.
      return MetricHelpers.CheckForDuplicates(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
    }

    #endregion

    #region Implementation of IEntity

    /// <summary>
    /// Gets an estimate of the number of log entries that could be generated by the
    /// calling CheckUsability().  This does not need to be exact but should be within 
    /// a factor of 3 or so in most cases. Good guesses lead to small speed increases.
    /// </summary>
    /// <remarks>
    /// Created 5/20/2020.
    /// </remarks>
    /// <feedback>
    /// Unused.
    /// </feedback>
    /// <param name="into">Where to add the log entry prototypes.  Cannot be null.</param>
    public override void GetEntryPrototypes(List<LogEntryPrototype> into)
    {
      // Our base first and then all our entries...
      base.GetEntryPrototypes(into);

      // Constraint entries in each of the following categories
      into.AddRange(LOGENTMGR.AllPrototypes);

      // No more allocations
      GC.KeepAlive(this);
    }

    #endregion // Entry Protos and Log Registration

    #region Validity Check Methods

    /// <summary>
    /// Checks the value validity.  Updates the constraint state value 
    /// for this metric (which also mark it as valid).  We are checkng to see if
    /// this is a minimized metric. If so, everything is fine.
    /// Otherwise we report the issue but it is not a fatal state.
    /// </summary>
    /// <remarks>Created 5/20/2020.</remarks>
    /// <param name="errLog">
    /// Where to log information about issues creating this
    /// item, for example if some fields are invalid or are missing.  May be
    /// null if the caller does not care about such issues (but the issues are noted
    /// in the log).  If errors are noted then this method does not do all of the work
    /// that it needs to do.
    /// </param>
    /// <returns>
    /// Null if no errors were detected --OR-- the input
    /// log if problems were noted.
    /// </returns>
    public override Log CheckImprovementType(Log errLog)
    {
      // We want the propane fuel cost  to be minimized
      return MetricHelpers.CheckImprovementType(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MAXIMIZE, LOGENTMGR);
    }

    #endregion // Validity Check Methods


    #region Verification methods

    /// <summary>
    /// Query if this object is currently usable.  It first ensures 100% 
    /// validity and then it verifies that there are no conflicting 
    /// metrics that have been defined.  This function may 
    /// change the <see cref="IModelEntity.State"/> of this 
    /// object from whatever it currently is to something else reflective
    /// of the current status.
    /// </summary>
    /// <remarks>Created 5/20/2020.</remarks>
    /// <param name="errLog">
    /// Where to log information about issues creating this
    /// item, for example if some fields are invalid or are missing.  May be
    /// null if the caller does not care about such issues (but the issues are noted
    /// in the log).  If errors are noted then this method does not do all of the work
    /// that it needs to do.
    /// </param>
    /// <returns>
    /// Null if the called object is valid --OR-- the input
    /// log if invalid.
    /// </returns>
    public override Log VerifyUsability(Log errLog)
    {
      // Base verification runs first, and its result log is passed into the duplicate check. When
      // the base finds nothing it returns null, and the duplicate check then starts from a null
      // log.
      return CheckForDuplicates(base.VerifyUsability(errLog));
    }

    #endregion // Verification methods

    #region Deserialization method and required types

    /// <summary>
    /// Called to deserialize the object from the specified archive node using 
    /// the indicated type tag and version.  This version adds a version number 
    /// since this is the mutable state and we may change how this is stored.  
    /// It will also allow users to migrate past files.
    /// </summary>
    /// <remarks>Created 5/20/2020.</remarks>
    /// <param name="typeTag">
    /// Unused at this level since we know the type tag.
    /// </param>
    /// <param name="from">Where to read data from.</param>
    /// <param name="forAppVersion">
    /// The application version for objects which were written out before
    /// the version was put onto every object.  May be null.
    /// </param>
    /// <param name="errLog">
    /// Where to log information about issues creating this
    /// item, for example if some fields are invalid or are missing.  May be
    /// null if the caller does not care about such issues (but the issues are noted
    /// in the log).  If errors are noted then this method does not do all of the work
    /// that it needs to do.
    /// </param>
    /// <returns>
    /// Null if the item does not appear to belong --OR-- the input
    /// log if it does.
    /// </returns>
    /// <exception cref="InvalidOperationException">Thrown when this object has
    /// already performed a deserialization previously.  Derived classes that support 
    /// multiple deserializations must override this method to not throw this exception.
    /// </exception>
    public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion,
                                    Log errLog)
    {
      // The base reads the archive first. Units is assigned only afterwards, so any units string
      // stored in the archive is replaced by the fixed dollars-per-outage-hour text.
      Log nVal = base.Deserialize(typeTag, from, forAppVersion, errLog);

      // Set fields...
      Units = "$/Hour of Outage";

      // The base result is returned unchanged. Setting Units adds no log entries of its own.
      return nVal;
    }

    #endregion // Deserialization method and required types

    #region Implementation of IModelEntity

    /// <summary>
    /// Query if this object is equal to the specified other object.  Thinking of
    /// implementers having different capabilities, one object may not be able to
    /// reach all of the state information in the other, which limits the checks
    /// that can be applied.  In that case the comparison becomes what can I 
    /// check and the caller has to decide what to do with the potentially endless 
    /// number of things that are not checked.
    /// </summary>
    /// <remarks>
    /// Created 5/20/2020.
    /// </remarks>
    /// <param name="other">The other object to check for equality against.  Can be
    /// null in which case this object will return false.</param>
    /// <param name="idMap">[in,out] On input a dicitonary
    /// containing guid keys.  If the other GUID is in there, then
    /// the value instead of the other object's GUID should be
    /// used.  Can be null if it is known the GUIDs will match
    /// and it is desired to save a dictionary allocation. On
    /// output, this parameter will contain a GUID in the other
    /// object -> GUID in this object mapping so the caller will
    /// have some indication of the objects that were mapped.</param>
    /// <returns>
    /// True if the other object and this are equal; false if not.
    /// </returns>
    public override bool Equals(IEntity other, GUIDMapManager idMap)
    {
      // The same instance is equal without consulting the base or the GUID map.
      if (ReferenceEquals(other, this))
        return true;
      // The base comparison decides all shared state and may record GUID mappings in idMap. A
      // false result there ends the check before the type test.
      if (!base.Equals(other, idMap))
        return false;
      // This class adds no fields, so the only extra condition is that other is this type or
      // derives from it, as the as-cast accepts subclasses.
      bool nVal = !ReferenceEquals(other as PropaneFuelCostConstraint, null);

      // KeepAlive holds this instance reachable until the result is computed.
      GC.KeepAlive(this);
      // True only when the reference check, the base comparison and the type test all pass.
      return nVal;
    }

    #endregion // Implementation of IModelEntity

    #region Overrides of Object

    /// <summary>
    /// Query if this object is equal to the given object.  Satisfies the 
    /// general contract of a subclass overriding Equals.  This function is determined by the GUID
    /// alone and no other field, thus a copy of an item will still compare as equals.
    /// Items are only equal to identical object instances.
    /// </summary>
    /// <remarks>
    /// Created 5/20/2020.
    /// </remarks>
    /// <param name="other">The other object to compare against.</param>
    /// <returns>
    /// True if the given object is equal to this; false if not.
    /// </returns>
    public override bool Equals(object other)
    {
      // We are equals if we are the same reference
      if (ReferenceEquals(other, this))
        return true;

      // We should only call into the base if the runtime types match.  This distinguishes
      // between things like different cast types which break expectations of people.
      PropaneFuelCostConstraint asPFC = other as PropaneFuelCostConstraint;
      // Null or an object of another type yields false before == is reached. The same reference is
      // accepted before falling back to ==.
      return !ReferenceEquals(asPFC, null) &&
             (ReferenceEquals(this, asPFC) || this == asPFC);
    }

    #endregion // Overrides of Object

    #region Implementation of IUniquelyIdentifier

    /// <summary>
    /// Query if this object is equal to the given object, sans GUID.  Satisfies 
    /// the general contract of implementing IUniquelyIdentified method.  
    /// This function compares using all field except
    /// those related to a GUID.  Thus a copy of an item will still 
    /// compare as equal.
    /// </summary>
    /// <remarks>
    /// Created 5/20/2020.
    /// </remarks>
    /// <param name="other">The other object to compare against.</param>
    /// <returns>
    /// True if the given object is equal to this; false if not.
    /// </returns>
    public override bool NonGUIDEquals(IUniquelyIdentified other)
    {
      // The same instance is equal regardless of any GUID-related fields.
      if (ReferenceEquals(other, this))
        return true;
      // The base compares every non-GUID field. This type adds none, so only the type test
      // follows.
      if (!base.NonGUIDEquals(other))
        return false;

      // The runtime types must match as well.
      bool nVal = other is PropaneFuelCostConstraint;

      // KeepAlive holds this instance reachable until the type test result is returned.
      GC.KeepAlive(this);
      // True only when the base fields match and other is this type or a subclass of it.
      return nVal;
    }

    #endregion // Implementation of IUniquelyIdentifier


    #region Instance vars

    /// <summary>
    ///  The known log entries for this type. Never null.
    /// </summary>
    private static LogEntryManager<int> LOGENTMGR;

    #endregion // Instance vars


    #region Static Constructor

    /// <summary>
    /// Static initializer to cache the log entries that are used by this type as well
    /// as any other type-related stuff.
    /// </summary>
    static PropaneFuelCostConstraint()
    {
      // Here are all of our possible log entries. We are describing this so it can 
      // be shown to the user if they care.
      LOGENTMGR = new LogEntryManager<int>(typeof(PropaneFuelCostConstraint), false);

      // Duplicate Metric.
      LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(
                                                   LogCategories.Error | LogCategories.Error,
                                                   "{0} of {1} duplicates {2}.",
                                                   "The propane fuel metric can only be expressed once.  " +
                                                   "Putting another metric of the exact " +
                                                   "same type could create a conflict and would " +
                                                   "result in double counting the value.",
                                                   new string[] {
           "The type and name of this metric.",
           "The type and name of the owner of this metric.",
           "The type and name of the duplicate of this metric."
                                                   }));

      // Bad Improvement Type
      LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(
                                                   LogCategories.Error,
                                                   "{0} of {1} has the unusual improvement type of {2}.",
                                                   "The propane fuel consumption metric is expected to be a minimization " +
                                                   "or seek value metric.  A desire to maximize propane fuel consumption " +
                                                   "is unusual.  If this is the intent, then this warning can " +
                                                   "be safely ignored.",
                                                   new string[] {
           "The type and name of this metric.",
           "The type and name of the owner of this metric.",
           "The specified, unusual improvement type for this metric."
                                                   }));
    }

    /// <summary>
    /// Adds the strings that are known to this because of its log entry definitions so
    /// that the information can be displayed.
    /// </summary>
    /// <param name="reg">Where to put the given info.  Cannot be null.</param>
    public static void RegisterAllLogEntries(LogEntryRegistry<int, string> reg)
    {
      // The general Constraint entries are registered first, then this type's two prototypes. The
      // registry therefore holds both sets after one call.
      Constraint.RegisterAllLogEntries(reg);

      // LOGENTMGR is filled by the static constructor, which has already run by the time this
      // static method executes.
      LOGENTMGR.RegisterAllEntries<String>(reg);
    }

    #endregion // Static Constructor

    #region Enumerations

    /// <summary>
    /// Values that represent error types for this type.
    /// </summary>
    private enum ERRS
    {
      /// <summary>
      /// The metric is duplicated in the Constraints of the current microgrid.
      /// It should be shared across all microgrids in the model and not stored in each Microgrid.
      /// </summary>
      /// <remarks>
      /// Created 1/26/2016.
      /// </remarks>
      DUPLICATE_CONS = 0,

      /// <summary>
      /// The improvement type is something we may not expect.
      /// </summary>
      /// <remarks>
      /// Created 1/26/2016.
      /// </remarks>
      BAD_IMP_TYPE = 1
    }

    #endregion // Enumerations
  }
}
